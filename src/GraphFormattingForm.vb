''' <summary>
''' The floating window for formatting the current graph; it highlights the graph being formatted.
''' </summary>
Friend Class GraphFormattingForm
    Inherits Form

    Friend WithEvents TimHighlite As New Timer With {.Interval = 300}

    Friend Sub TimHighliteStop()
        TimHighlite.Stop()
    End Sub

End Class
