''' <summary>
''' A spray discharge junction: flow out through a flow area (CdA) or a sprinkler K.
''' </summary>
Public Class CJctSpray
    Inherits CJctTypeData

    Public SprayCdA As Double
    Public SprinklerCdA As Double
    Public FlowOut As Double

End Class
