''' <summary>
''' Where a junction's flow enters a pipe (Position).
''' </summary>
Public Class CIfcTransfer
    Public Enum e_JctFlowPosition
        jctFlowUpstreamJct = 0
        jctFlowDownstreamJct = 1
    End Enum
End Class
