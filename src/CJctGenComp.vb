''' <summary>
''' A general component junction: a loss by K or curve.
''' </summary>
Public Class CJctGenComp
    Inherits CJctTypeData

End Class
