''' <summary>
''' A spray discharge junction: flow out through a flow area (CdA) or a sprinkler K.
''' </summary>
Public Class CJctSpray
    Inherits CJctTypeData

    Public SprayCdA As Double
    Public SprinklerCdA As Double
    Public FlowOut As Double

    Public SprayType As Integer
    Public SpargerHolesSolver As Double = 1.0#
    Public CdASolver As Double
    Public SteadyCdA As Single
    Public LastCdA As Double
    Public ExitPressure As Double
    Public ExitPressureUnits As String = ""
    Public ExitPressureType As Integer
    Public ExitPressureSolver As Double
    Public ExitTemperature As Double
    Public ExitTemperatureUnits As String = ""

End Class
