''' <summary>
''' A three-way valve junction: a common pipe and two legs, each with its own coefficient.
''' </summary>
Public Class CJctThreeWayValve
    Inherits CJctTypeData

    Public Cv1Solver As Double
    Public Cv2Solver As Double
    Public K1Solver As Double
    Public K2Solver As Double
    Public Kv1Solver As Double
    Public Kv2Solver As Double
    Public OutputMassFlowAcc1 As Double
    Public OutputMassFlowAcc2 As Double
    Public OutputVolFlowAcc1 As Double
    Public OutputVolFlowAcc2 As Double

End Class
