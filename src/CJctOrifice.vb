''' <summary>
''' An orifice junction.
''' </summary>
Public Class CJctOrifice
    Inherits CJctTypeData

    Public OrificeType As Integer
    ''' <summary>
    ''' Back pressure and back temperature each keep their own units string beside the value.
    ''' </summary>
    Public BackPressure As Double
    Public BackPressureUnits As String = ""
    Public BackTemperature As Double
    Public BackTemperatureUnits As String = ""

End Class
