''' <summary>
''' The Workspace window, where the model's pipes and junctions are drawn.
''' </summary>
Public Class WorkspaceForm
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
    End Sub

End Class
