''' <summary>
''' Model states of a junction (ModelStatus): 0 open, 1 closed.
''' </summary>
Public Class PipeComp
    Public Enum junctionModelStatusEnum
        openedStatus = 0
        closedStatus = 1
        FullyOpenStatus = 2
    End Enum
End Class
