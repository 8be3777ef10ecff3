''' <summary>
''' The format of a graph set.
''' </summary>
Friend Class CGraphSetFormat

    ''' <summary>
    ''' A text annotation placed on a graph.
    ''' </summary>
    Friend Class Annotation
        Friend Text As String
        Friend Sub New(ByVal AnnotationText As String)
            Text = AnnotationText
        End Sub
    End Class

End Class
