''' <summary>
''' Model states of a junction (ModelStatus) whose junction flow starts at zero, as InitialGuess
''' reads them: 1 closed, 3 and 4 closed by an object (GetStatusFromClosedBy).
''' </summary>
Public Class PipeComp
    Public Enum junctionModelStatusEnum
        openedStatus = 3
        closedStatus = 1
        FullyOpenStatus = 4
    End Enum
End Class
