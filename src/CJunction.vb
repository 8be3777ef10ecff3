''' <summary>
''' Names of junction kinds and of the model status values of a junction (CJctCommon.ModelStatus).
''' </summary>
Public Class CJunction

    Public Enum jcttypeEnum
        ControlValveJct = 9
        SprayJct = 16
        ReliefValveJct = 21
    End Enum

    ' ModelStatus: 0 normal, 1 closed by the user, 2 failed closed, 3 opened by the user, 4 closed by
    ' the system, 5 auto start, 6 failed open, 7 cracked open, 8 indeterminate, 11 failed with added
    ' pressure
    Public Enum statusTypeEnum
        NormalStatus = 0
        ClosedStatus = 1
        FailedCloserStatus = 2
        OpenedManuallyStatus = 3
        ClosedBySystemStatus = 4
        AutoStartStatus = 5
        FailedOpenStatus = 6
        CrackedOpenStatus = 7
        indeterminentstatus = 8
        FailedAddedPressure = 11
    End Enum

End Class
