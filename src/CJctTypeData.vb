''' <summary>
''' The data every junction type shares (loss model, valve coefficients, areas, fluid), and the
''' base of the type classes CJctBranch, CJctTank, CJctValve, ...
''' </summary>
Public Class CJctTypeData

    ' Loss model: LossType 0 Cv/Kv, 1 K, 2 and 3 curve fits (CurveFitType 2: raw data file), 7 1/Kv
    Public LossType As Integer
    Private mvarLossValue As Double
    Private mvarLossValue2 As Double
    Public LossValueUser2 As Double
    Public LossMultiplierValue As Double = 1.0#
    Public CurveFitConstant(4) As Double
    Public CurveFitType As Integer
    Public FlowType As Integer
    Public FlowUnits As String = ""
    Public PressureType As Integer
    Public PressureUnits As String = ""
    Public BaseAreaType As Integer
    Public BaseAreaSqFt As Double
    Public K_In(0) As Double
    Public K_Out(0) As Double
    Public JctHasPipeValues As Boolean
    Public JctHasRestrictedArea As Integer
    Public BalanceEnergy As Boolean = True
    Public Stagnation As Boolean = True
    Public FluidName As String = ""
    Public ExitType As Boolean
    Public FlowArea As Double
    Public FlowAreaUnits As String = ""
    Public ControlType As Integer
    Public ControlValue As Double
    Public ControlUnits As String = ""

    ' Valve coefficients (the ISA gas sizing factors) and what the solver found
    Public CvKvFromTable As Boolean
    Public OpenPctInfo As New CRawDataSet
    Public FD As Double = 1.0#
    Public FL As Double = 0.9#
    Public FLMultiplier As Double = 1.0#
    Public FP As Double = 1.0#
    Public FR As Double = 1.0#
    Public ReV As Double
    Public IDMultiplier As Double = 1.0#
    Public IDSolver As Double
    Public LastCv As Double
    Public XtSolver As Double
    Public XtpSolver As Double
    Public IsChoked As Boolean
    Public RSpray As Double
    Public ValveState As Integer

    ' Results accumulated over time
    Public OutputMassFlowAcc As Double
    Public OutputVolFlowAcc As Double

    Public Property LossValue(Optional ByVal Kind As Integer = 0) As Double
        Get
            Return mvarLossValue
        End Get
        Set(ByVal value As Double)
            mvarLossValue = value
        End Set
    End Property

    Public Property LossValue2(Optional ByVal Kind As Integer = 0) As Double
        Get
            Return mvarLossValue2
        End Get
        Set(ByVal value As Double)
            mvarLossValue2 = value
        End Set
    End Property

    Public Property Loss(Optional ByVal Kind As Integer = 0) As Double
        Get
            Return mvarLossValue
        End Get
        Set(ByVal value As Double)
            mvarLossValue = value
        End Set
    End Property

    ''' <summary>
    ''' The open percentage at which the valve's table (open percentage against coefficient in
    ''' column CvColumn) reaches the coefficient Cv.
    ''' </summary>
    Public Function GetOpenPctFromCV(ByVal Cv As Double, Optional ByVal CvColumn As Integer = 1) As Double
        Return OpenPctInfo.GetXFromY(Cv, CvColumn)
    End Function

    ''' <summary>
    ''' The flow area from the table's area column at the opening where the coefficient is Cv.
    ''' </summary>
    Public Function GetAreaFromCV(ByVal Cv As Double, Optional ByVal CvColumn As Integer = 1, Optional ByVal AreaColumn As Integer = 2) As Double
        Return OpenPctInfo.GetInterpolatedValue(OpenPctInfo.GetXFromY(Cv, CvColumn), AreaColumn, True, False)
    End Function

    ''' <summary>
    ''' Whether the steady data agree with the transient data (always, with no transient runs).
    ''' </summary>
    Public Function SteadyTransientConsistent(ByVal Jct As CJctCommon, ByRef Message As String) As Boolean
        Return True
    End Function

    ' Areas of restricted-flow junctions, and whether the junction has transient data
    Public RestrictedArea As Double
    Public RestrictedAreaUnits As String = ""
    Public FlowAreaSolver As Double
    Public TransientExists As Boolean

    ' The junction this data belongs to
    Public Parent As CJctCommon

    ''' <summary>
    ''' The density (lbm/ft3) of the fluid in the Side-th connected pipe where it meets the
    ''' junction.
    ''' </summary>
    Public Function getDensity(ByVal Side As Integer) As Double
        If Parent Is Nothing Then Return 0.0#
        Dim p As Integer = Parent.PipeIndex(Side)
        If p < 1 Then Return 0.0#
        Return PipeObj(p).OutputRhoStatic(If(Parent.PipeIndexSigned(Side) > 0, 2, 1))
    End Function

End Class
