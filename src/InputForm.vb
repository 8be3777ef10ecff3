''' <summary>
''' The Model Data window: the model's input in tables.
''' </summary>
Public Class InputForm
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
    End Sub

End Class
