''' <summary>
''' Valve loss kinds (LossType): 0 Cv, 1 constant K, 7 1/Kv.
''' </summary>
Public Class CValve

    Public Enum lossCalcMethodEnum
        lbyCvArray = 0
        Constant = 1
        lbyKv = 7
    End Enum

End Class
