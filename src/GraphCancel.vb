''' <summary>
''' The window that lets the user cancel a long graph generation.
''' </summary>
Friend Class GraphCancel
    Inherits CancelForm
End Class
