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

    ''' <summary>
    ''' Takes the solver's coefficient for the valve's open position (a transient setting; the
    ''' first leg's).
    ''' </summary>
    Public Sub SetSolverLossValue(ByVal Value As Double)
        Cv1Solver = Value
    End Sub

End Class
