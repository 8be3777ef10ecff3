''' <summary>
''' A heat exchanger junction: a loss, and heat added by HexType, optionally thermally linked to another exchanger.
''' </summary>
Public Class CJctHeatExch
    Inherits CJctTypeData

    Public HexType As Integer
    Public LinkThermalToHexNumber As Integer
    Public LinkThermalToHexIndex As Integer
    Public ParentJctIndex As Integer
    Public SecondInletTempSolver As Double
    Public OutputEnergyAcc As Double

End Class
