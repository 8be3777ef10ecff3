''' <summary>
''' The Workspace window, where the model's pipes and junctions are drawn.
''' </summary>
Partial Public Class WorkspaceForm
    Inherits Form

    ''' <summary>The drawing of the model; Selection holds the objects selected on it.</summary>
    Friend Class WorkspaceDiagram
        Public ReadOnly Selection As New List(Of Object)
    End Class

    Friend DiagramWS As New WorkspaceDiagram
    ''' <summary>The last edit, for Undo.</summary>
    Friend UndoFlag As editEnum
    ''' <summary>The pipe and junction being worked on (indexes into PipeObj and JctObj).</summary>
    Friend WorkspacePipeIndex As Integer
    Friend WorkspaceJctIndex As Integer

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Forgets the zoom and scroll position of the model shown before. The window keeps none yet
    ''' (it draws no model so far), so there is nothing to forget.
    ''' </summary>
    Friend Sub ClearLastView()
    End Sub

End Class
