' Provides a dialog for a Bayer liquor's name and its TA, TC, A, Cl, SO4 and TOC values. The
' caller first calls ShowEditFluid, which fills the boxes from an existing fluid and passes False
' to EnableTextBox for the name box, or ShowNewFluid, which passes True, and then displays the
' form. OK checks the name and each numeric box in turn, and it closes with DialogResult.OK only
' when every check passes. Cancel sets the public Cancelled flag. No values are written back into
' the fluid here.
Option Strict Off
Option Explicit On

Friend Class BayerLiquorEditForm
    Inherits System.Windows.Forms.Form
    '=================================================================================
    '   File:           BayerLiquorEditForm.vb
    '
    '   Abstract:       Edit the properties of a Bayer liquor. This form is used both for
    '   adding a new bayer liquor to the built in bayer liquor, or to view, and maybe
    '   edit, the properties of one of the traditional bayer liquor at a particular solids
    '   concentration. The solids concentration is not part of the bayer liquor properties.
    '
    '=================================================================================

    Public Cancelled As Boolean

    Private Enum BayerFormUsageEnum
        formusageNew = 0
        formusageEdit = 1
    End Enum
    ''' <summary>
    ''' Set by the two Show methods; the duplicate-name check in BTN_OK_Click applies only when this
    ''' is formusageNew.
    ''' </summary>
    Private FormUsage As BayerFormUsageEnum

    Public Sub ShowEditFluid(ByRef LocalFluid As CFluid)

        FormUsage = BayerFormUsageEnum.formusageEdit

        With LocalFluid

            '   Recover the current fluid name and set the text box.

            If Not EmptyString(.FluidName) Then TXT_FluidName.Text = .FluidName
            Call EnableTextBox(TXT_FluidName, False, True, False)

            ' Only positive values are copied, so a zero or negative property leaves that box with
            ' whatever text it already holds.
            If .BayerTA > 0 Then TXT_BayerTA.Text = ToSTR(.BayerTA)
            If .BayerTC > 0 Then TXT_BayerTC.Text = ToSTR(.BayerTC)
            If .BayerA > 0 Then TXT_BayerA.Text = ToSTR(.BayerA)
            If .BayerCl > 0 Then TXT_BayerCl.Text = ToSTR(.BayerCl)
            If .BayerSO4 > 0 Then TXT_BayerSO4.Text = ToSTR(.BayerSO4)
            If .BayerTOC > 0 Then TXT_BayerTOC.Text = ToSTR(.BayerTOC)

        End With

        CenterForm(Me)

    End Sub

    Public Sub ShowNewFluid()

        FormUsage = BayerFormUsageEnum.formusageNew
        Call EnableTextBox(TXT_FluidName, True, True, False)
        CenterForm(Me)

    End Sub
    Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click

        ' Load resets this flag to False, so closing the form any way other than this button
        ' leaves it False.
        Cancelled = True
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click
        ' The error trap is armed only when EXE_Mode is set; otherwise a runtime error here is not
        ' caught by this handler.
        If (EXE_Mode) Then On Error GoTo BTN_OKClick_Error

        Dim LocalOK As Boolean
        Dim ErrorString As String
        LocalOK = True
        ErrorString = ""

        If EmptyString(TXT_FluidName.Text) Then
            LocalOK = False
            ErrorString = "No name for the fluid was entered."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_FluidName
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If

        ' A positive index is taken to mean the name already exists. In edit mode the fluid keeps
        ' its own name, so the check is skipped to avoid rejecting that name.
        If GetCustomFluidIndex(TXT_FluidName.Text) > 0 And FormUsage = BayerFormUsageEnum.formusageNew Then
            LocalOK = False
            ErrorString = "The name of the fluid entered is already used. Please select a different name."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_FluidName
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If

        ' Only a negative result is rejected, so zero passes. The boxes are checked in a fixed
        ' order, so the user sees one message at a time and focus moves to the first failing box.
        If CSingle(TXT_BayerTA.Text, False, False) < 0 Then
            LocalOK = False
            ErrorString = "Please enter a valid 'TA' value."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_BayerTA
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If
        If CSingle(TXT_BayerTC.Text, False, False) < 0 Then
            LocalOK = False
            ErrorString = "Please enter a valid 'TC' value."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_BayerTC
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If

        If CSingle(TXT_BayerA.Text, False, False) < 0 Then
            LocalOK = False
            ErrorString = "Please enter a valid 'A' value."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_BayerA
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If
        If CSingle(TXT_BayerCl.Text, False, False) < 0 Then
            LocalOK = False
            ErrorString = "Please enter a valid 'CL' value."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_BayerCl
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If
        If CSingle(TXT_BayerSO4.Text, False, False) < 0 Then
            LocalOK = False
            ErrorString = "Please enter a valid 'SO4' value."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_BayerSO4
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If
        If CSingle(TXT_BayerTOC.Text, False, False) < 0 Then
            LocalOK = False
            ErrorString = "Please enter a valid 'TOC' value."
            MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
            With TXT_BayerTOC
                If .Enabled And .Visible Then .Focus()
            End With
            Exit Sub
        End If

        ' Every failed check exits early, so this is reached only after all checks have passed.
        If LocalOK Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If


        Exit Sub
BTN_OKClick_Error:

        ' Err.Description is added so that a conversion or lookup failure reaches the user as a
        ' message instead of an unhandled error.
        ErrorString = "An error occurred while checking the fluid properties: " & Err.Description
        MsgBox(ErrorString, MsgBoxStyle.Information, AFTAppName)
        Exit Sub

    End Sub


    Private Sub BayerLiquorEditForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Integer division by &H10000 drops the key code and keeps the modifier bits. For example,
        ' Control+K has KeyData &H20000 + 75, which gives 2 here.
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

        If Shift = 2 And (KeyCode = System.Windows.Forms.Keys.K Or KeyCode = System.Windows.Forms.Keys.K + 32) Then
        End If
    End Sub

    Private Sub BayerLiquorEditForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Resetting the flag on Load lets a reused instance start each showing as not cancelled.
        Call SetFonts(Me)
        Cancelled = False
    End Sub

End Class
