''' <summary>
''' The floating guide that explains the current graph.
''' </summary>
Friend Class GuideFormGraph
    Inherits Form

    Friend Sub DeactivateGuide()
        Hide()
    End Sub

End Class
