''' <summary>
''' A valve junction: loss by Cv/Kv, K or curve, optionally from an open-percentage table.
''' </summary>
Public Class CJctValve
    Inherits CJctTypeData

    Private mvarXT As Double = 0.72#

    ' The pressure differential ratio factor of the valve (Kind: which diameter; it does not
    ' depend on it)
    Public Property XT(Optional ByVal Kind As Integer = 0) As Double
        Get
            Return mvarXT
        End Get
        Set(ByVal value As Double)
            mvarXT = value
        End Set
    End Property
    Public SpecialLossType As Integer
    Public ValveSource As Integer
    Public OpenPctSolver As Double

    Public BackPressure As Double
    Public BackPressureUnits As String = ""
    Public BackTemperature As Double
    Public BackTemperatureUnits As String = ""

End Class
