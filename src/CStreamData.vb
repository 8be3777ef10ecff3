''' <summary>
''' Where an assigned flow enters: Position 0 at the end of a pipe, 1 in the middle of a pipe.
''' </summary>
Public Class CStreamData
    Public Enum streamPositionEnum
        EndOfPipe = 0
        MiddleOfPipe = 1
    End Enum
End Class
