' Tells the user why the network cannot be solved, showing a message about the missing reference
' pressure above a grid of the affected junctions, with buttons to copy the grid, open help and
' close. Load writes the general message and sizes the grid. Setting IsSystemCurve or
' IsAfterSpecialJctChange to True afterwards swaps in a message for that situation. Because Load
' overwrites the label, those properties only take visible effect when set after the form has
' loaded. Filling the grid is left to the caller.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class PressureNotDefinedForm

    Private Sub BTN_Copy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Copy.Click

        ' Copies whatever rows the caller placed in the grid, so the junction list can be pasted
        ' elsewhere.
        CommonControls.CopyGridToClipboard(GRD_PressuresNotDefined)

    End Sub

    Private Sub PressureNotDefinedForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Dividing KeyData by &H10000 drops the key code and leaves the modifier bits, so Shift
        ' gives 1, Ctrl 2 and Alt 4; the test for 2 matches Ctrl with no other modifier.
        Dim Shift As Integer = eventArgs.KeyData \ &H10000
        If Shift = 2 And (KeyCode = System.Windows.Forms.Keys.K Or KeyCode = System.Windows.Forms.Keys.Add) Then
            'CTRL-K API PushPin
        ElseIf KeyCode = System.Windows.Forms.Keys.F1 Then
            ' F1 reuses the Help button handler, so both open the same topic.
            BTN_Help_Click(Me.BTN_Help, New System.EventArgs())
        End If
    End Sub

    Private Sub BTN_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Help.Click

        Dialog.Get_Help(536)

    End Sub

    Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click

        Me.Close()

    End Sub

    Private Sub BTN_Print_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Print.Click

    End Sub

    Private Sub PressureNotDefinedForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        ' Runs on every activation, so OK stays the default button and Enter closes the form each
        ' time it regains focus.
        VB6.SetDefault(BTN_OK, True)

    End Sub

    Private Sub PressureNotDefinedForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        CommonControls.SetFonts(Me)
        ' Passing False only clears the stored flag, because the setter changes the text only for
        ' True.
        IsSystemCurve = False

        LBL_Message.Text = AFTAppName & " requires a pressure to be defined somewhere in the network to be used as a reference point.  " & _
         "Additional reference pressures must also be supplied in certain cases, such as upstream of a PRV.  Below is a list of " & _
          "the junctions that do not have a reference pressure defined on the upstream side, downstream side or both.  Please click on OK and correct the problems.  Click the Help button for additional information."

        CommonControls.SizeGridGeneric(GRD_PressuresNotDefined, 10, 0, False, False)

    End Sub

    ''' <summary>
    ''' Reading returns the stored flag; writing True replaces the message with one about building a
    ''' pump/system curve.
    ''' </summary>
    Public Property IsSystemCurve() As Boolean
        Get
            IsSystemCurve = mvarIsSystemCurve
        End Get
        Set(ByVal Value As Boolean)
            Dim ls_Text As String

            mvarIsSystemCurve = Value

            If Value = True Then

                ls_Text = "The process of making a pump/system curve requires " & AFTAppName

                ls_Text = ls_Text & " to change pumps with curves to pumps with assigned flows. Click the Graph Data window Information button."

                ls_Text = ls_Text & " The system curve cannot be created because this mode configuration lacks a reference pressure."

                ls_Text = ls_Text & " Click the Help button for additional information."

                LBL_Message.Text = ls_Text


            End If

        End Set
    End Property


    Public Property IsAfterSpecialJctChange() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)
            Dim ls_Text As String

            'this was used to hack in a new message pointing out the effect of closing a valve.
            mvarIsSystemCurve = Value

            ' Both setters store into the same field, so after this runs IsSystemCurve reports the
            ' same value; False leaves the message unchanged.
            If Value = True Then
                ls_Text = AFTAppName & " has changed a junction state that has isolated part of the system."

                ls_Text = ls_Text & " This can happen, for example, when a valve closes or a pump starts operating in a " & _
                "controlled manner."

                ls_Text = ls_Text & " This new model configuration now is NOT defined beacuse there is one or more areas " & _
                "that do not have a reference pressure defined."

                ls_Text = ls_Text & " Below is a list of the junctions that do not have a reference pressure, defined on " & _
                "the upstream side, downstream side or both."

                ls_Text = ls_Text & " Please click OK and change the model to include the required reference pressures. " & _
                "Click the Help button for more information on this issue."

                LBL_Message.Text = ls_Text
            End If

        End Set

    End Property

    Private mvarIsSystemCurve As Boolean

    Private Sub PressureNotDefinedForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


    End Sub
End Class
