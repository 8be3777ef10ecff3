''' <summary>
''' A tank or reservoir junction: a fixed surface pressure and temperature.
''' </summary>
Public Class CJctTank
    Inherits CJctTypeData

    Public TankType As Integer
    Public IsReferencePressure As Boolean = True
    Public SurfacePressureSolver As Double
    Public TemperatureSolver As Double

End Class
