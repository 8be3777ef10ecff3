''' <summary>
''' A tee or wye junction: its kind (TYType), branch angle and loss model (LossType 2: no loss).
''' </summary>
Public Class CJctTeeWye
    Inherits CJctTypeData

    Public TYType As Integer
    Public Angle As Double

End Class
