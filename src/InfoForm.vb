''' <summary>
''' A dialog that lists information lines under a header: either to be read (OK) or with a
''' question to answer (OK/Cancel; Cancelled tells which).
''' </summary>
Public Class InfoForm
    Inherits Form

    Friend LBL_Header As New Label With {.Dock = DockStyle.Top, .Height = 20, .TextAlign = ContentAlignment.BottomLeft}
    Friend LST_Info As New AFTListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True, .IntegralHeight = False}
    Friend LBL_Question As New Label With {.Dock = DockStyle.Bottom, .Height = 40, .Visible = False}
    Friend WithEvents BTN_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Friend WithEvents BTN_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Visible = False}
    Friend WithEvents BTN_Help As New Button With {.Text = "&Help"}

    ''' <summary>The help topic callers give (0 none); Help opens the help overview.</summary>
    Friend HelpTopic As Integer
    ''' <summary>Whether the dialog was left with Cancel.</summary>
    Friend Cancelled As Boolean

    Public Sub New()
        Text = "Information"
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(520, 340)
        Padding = New Padding(8)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.AddRange(New Control() {BTN_Help, BTN_Cancel, BTN_OK})
        Controls.Add(LST_Info)
        Controls.Add(LBL_Header)
        Controls.Add(LBL_Question)
        Controls.Add(buttons)
        AcceptButton = BTN_OK
        CancelButton = BTN_OK
    End Sub

    ''' <summary>
    ''' Readies the dialog to show the list: at XPos, YPos on the screen (both 0: centred on its
    ''' owner), with the OK button only when OKOnly.
    ''' </summary>
    Friend Sub ShowData(ByVal XPos As Integer, ByVal YPos As Integer, ByVal OKOnly As Boolean)
        If XPos <> 0 Or YPos <> 0 Then
            StartPosition = FormStartPosition.Manual
            Location = New Point(XPos, YPos)
        End If
        If OKOnly Then
            BTN_Cancel.Visible = False
            CancelButton = BTN_OK
        Else
            ShowOKCancel()
        End If
    End Sub

    ''' <summary>
    ''' ShowData after adding Lines(1 to NumLines) to the list (after emptying it when ClearList).
    ''' </summary>
    Friend Sub ShowDataWithArray(ByVal XPos As Integer, ByVal YPos As Integer, ByVal Lines() As String, ByVal NumLines As Integer, ByVal OKOnly As Boolean, ByVal ClearList As Boolean)
        If ClearList Then LST_Info.Items.Clear()
        AddLines(Lines, NumLines)
        ShowData(XPos, YPos, OKOnly)
    End Sub

    ''' <summary>Shows the question with OK and Cancel buttons.</summary>
    Friend Sub ShowOKCancel()
        LBL_Question.Visible = LBL_Question.Text <> ""
        BTN_Cancel.Visible = True
        CancelButton = BTN_Cancel
    End Sub

    ''' <summary>ShowOKCancel after adding Lines(1 to NumLines) to the list.</summary>
    Friend Sub ShowOKCancelWithArray(ByVal Lines() As String, ByVal NumLines As Integer)
        AddLines(Lines, NumLines)
        ShowOKCancel()
    End Sub

    Private Sub AddLines(ByVal Lines() As String, ByVal NumLines As Integer)
        If Lines Is Nothing Then Exit Sub
        For i As Integer = 1 To Math.Min(NumLines, Lines.Length - 1)
            LST_Info.AFTListAdd(Lines(i))
        Next
    End Sub

    Friend Sub HideHelp()
        BTN_Help.Visible = False
    End Sub

    ''' <summary>
    ''' Writes the dialog to the batch run log instead of showing it: its title and header (when
    ''' WithHeader), then the lines.
    ''' </summary>
    Friend Sub PrintFormToBatchLog(ByVal WithHeader As Boolean)
        If WithHeader Then
            AddStringToBatchErrorArray(Text)
            If LBL_Header.Text <> "" Then AddStringToBatchErrorArray(LBL_Header.Text)
        End If
        For Each line As Object In LST_Info.Items
            AddStringToBatchErrorArray(CStr(line))
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        Cancelled = (DialogResult = DialogResult.Cancel And BTN_Cancel.Visible)
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub BTN_Help_Click(sender As Object, e As EventArgs) Handles BTN_Help.Click
        FORMMDI.MNU_HelpOverview()
    End Sub

End Class
