''' <summary>
''' A tank or reservoir junction: a fixed surface pressure and temperature.
''' </summary>
Public Class CJctTank
    Inherits CJctTypeData

    Public TankType As Integer
    Public IsReferencePressure As Boolean = True
    Public SurfacePressureSolver As Double
    Public TemperatureSolver As Double

    Public SurfacePressure As Double
    Public SurfacePressureUnits As String = ""
    Public Temperature As Double
    Public TemperatureUnits As String = ""
    Public BalanceConcentration As Integer

End Class
