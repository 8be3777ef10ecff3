''' <summary>
''' A small window that tells the user to wait while a long step runs; Cancel stops it.
''' </summary>
Public Class CancelForm
    Inherits Form

    Private ReadOnly LBL_Message As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly BTN_Cancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(320, 110)
        ControlBox = False
        Controls.Add(LBL_Message)
        Controls.Add(BTN_Cancel)
    End Sub

    Public Sub ShowGenericMessage(ByVal Title As String, ByVal Message As String, ByVal ShowCancel As Boolean)
        Text = Title
        LBL_Message.Text = Message
        BTN_Cancel.Visible = ShowCancel
    End Sub

End Class
