Partial Friend Class PopupDisplayForm

    Private mvarClosing As Boolean

    ''' <summary>
    ''' Under Mono, destroying the closing window raises LostFocus while it is still visible, and
    ''' the handler would close it again without end: once closing, focus changes are ignored.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        mvarClosing = True
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>A click beside the description (on its panel) closes the popup too.</summary>
    Private Sub Panel1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Panel1.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        If Not mvarClosing Then MyBase.OnLostFocus(e)
    End Sub

End Class
