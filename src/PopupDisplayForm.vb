''' <summary>
''' Dismisses the popup as soon as the user interacts with it or moves away. A click or mouse
''' release on the form, a click on either label, or loss of focus all close it.
''' </summary>
Friend Class PopupDisplayForm

    Private Sub PopupDisplayForm_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Click

        ' Only a form that is currently shown is closed here; the two label handlers close without
        ' this check.
        If Me.Visible Then Me.Close()

    End Sub

    Private Sub PopupDisplayForm_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.LostFocus

        If Me.Visible Then Me.Close()

    End Sub

    Private Sub PopupDisplayForm_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Me.Visible Then Me.Close()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDesc.Click

        Me.Close()

    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTitle.Click

        Me.Close()

    End Sub
End Class
