''' <summary>
''' The Visual Report window: results drawn on the model's layout.
''' </summary>
Public Class VisualForm
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
    End Sub

End Class
