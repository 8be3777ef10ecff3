Partial Friend Class ZoomForm

    ''' <summary>
    ''' Loads the preset list and the current zoom when the dialog is first shown as well: under Mono
    ''' without a window manager the dialog is never activated.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        Load_AllValues()
        MyBase.OnShown(e)
    End Sub

End Class
