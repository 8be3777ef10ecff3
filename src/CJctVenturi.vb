''' <summary>
''' A venturi junction: LossType 0 discharge coefficient on FlowArea, 1 K.
''' </summary>
Public Class CJctVenturi
    Inherits CJctTypeData

End Class
