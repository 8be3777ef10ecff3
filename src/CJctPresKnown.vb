''' <summary>
''' An assigned pressure junction: a fixed stagnation or static pressure and temperature.
''' </summary>
Public Class CJctPresKnown
    Inherits CJctTypeData

    Public Pressure As Double
    Public PressureSteady As Single
    Public PressureSolver As Double
    Public LastPressure As Double
    Public Temperature As Double
    Public TemperatureUnits As String = ""
    Public TemperatureSolver As Double
    Public BalanceConcentration As Integer

End Class
