''' <summary>
''' How a valve's loss is given (LossType of valve and check valve junctions).
''' </summary>
Public Class CValve
    Public Enum lossCalcMethodEnum
        Constant = 0
        lbyCvArray = 1
        lbyKv = 2
    End Enum
End Class
