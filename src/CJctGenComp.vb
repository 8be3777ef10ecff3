''' <summary>
''' A general component junction: a loss by K or curve.
''' </summary>
Public Class CJctGenComp
    Inherits CJctTypeData

    ' The loss factor (Kind: which diameter)
    Default Public ReadOnly Property LossFactor(ByVal Kind As Integer) As Double
        Get
            Return Loss(Kind)
        End Get
    End Property

End Class
