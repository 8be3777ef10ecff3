''' <summary>
''' A valve junction: loss by Cv/Kv, K or curve, optionally from an open-percentage table.
''' </summary>
Public Class CJctValve
    Inherits CJctTypeData

    Public XT As Double
    Public SpecialLossType As Integer
    Public ValveSource As Integer
    Public OpenPctSolver As Double

End Class
