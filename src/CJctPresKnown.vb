''' <summary>
''' An assigned pressure junction: a fixed stagnation or static pressure and temperature.
''' </summary>
Public Class CJctPresKnown
    Inherits CJctTypeData

End Class
