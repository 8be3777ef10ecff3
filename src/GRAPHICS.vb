''' <summary>
''' Drawing of the workspace and the Visual Report.
''' </summary>
Public Module GRAPHICS

    Public Class CVisualOutput
        Public MaxVRImages As Integer
    End Class

    Public VisualOutput As New CVisualOutput

End Module
