''' <summary>
''' The Visual Report window: results drawn on the model's layout.
''' </summary>
Public Class VisualForm
    Inherits Form

    ''' <summary>The output time step shown (transient runs).</summary>
    Friend CurrentStep As Integer

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
    End Sub

End Class
