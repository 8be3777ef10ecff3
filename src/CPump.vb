''' <summary>
''' Pump data kinds: PumpType values of a pump junction.
''' </summary>
Public Class CPump
    Public Enum pumpTypeEnum
        PumpCurve = 0
        FlowHead = 1
    End Enum
End Class
