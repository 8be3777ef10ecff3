''' <summary>
''' The Output window: the results of a run in tables.
''' </summary>
Public Class OutputForm
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
    End Sub

End Class
