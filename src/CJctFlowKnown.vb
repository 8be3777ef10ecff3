''' <summary>
''' An assigned flow junction: flow in or out of the network, at Position 0 (in) or 1 (out).
''' </summary>
Public Class CJctFlowKnown
    Inherits CJctTypeData

    Public Flow As Double
    Public Position As Integer
    Public UseReferencePressure As Boolean

End Class
