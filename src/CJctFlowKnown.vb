''' <summary>
''' An assigned flow junction: flow in or out of the network, at Position 0 (in) or 1 (out).
''' </summary>
Public Class CJctFlowKnown
    Inherits CJctTypeData

    Public Flow As Double
    Public Position As Integer
    Public UseReferencePressure As Boolean

    Public SteadyFlow As Single
    Public FlowSolver As Double
    Public SlurryFlowMultiplier As Double = 1.0#
    Public TemperatureSolver As Double

End Class
