''' <summary>
''' A control valve junction: holds a pressure (ValveType 0 PRV, 1 PSV), a flow (2) or a pressure drop (3) at its set point PrSet.
''' </summary>
Public Class CJctControlValve
    Inherits CJctTypeData

    Public ValveType As Integer
    Public PrSet As Double
    Public AlwaysControl As Boolean
    Public FullOpenLoss As Double
    Public FullOpenXt As Double
    Public FullyOpenCV As Double
    Public OverrideState As Integer
    Public OverrideFunction As Integer
    Public OverrideControlSolver As Double
    Public FailureActionInletSolver As Integer
    Public FailureActionOutletSolver As Integer
    Public SolverFailureState As Integer
    Public TransientState As Integer
    Public ValveFailureTime As Single

    ''' <summary>
    ''' Whether the solver had to add pressure for the valve to hold its set point (the junction's
    ''' ModelStatus 11, "Failed - Had to add pressure", which an AlwaysControl valve takes).
    ''' </summary>
    Public ReadOnly Property ValveAddedPressure() As Boolean
        Get
            Return Parent IsNot Nothing AndAlso Parent.ModelStatus = 11
        End Get
    End Property

    ''' <summary>
    ''' Whether the valve lost control and failed closed or open (the junction's ModelStatus 5 or 6;
    ''' a steady run leaves a valve that failed closed at 3, closed by itself).
    ''' </summary>
    Public ReadOnly Property ValveFailed() As Boolean
        Get
            Return Parent IsNot Nothing AndAlso (Parent.ModelStatus = 5 Or Parent.ModelStatus = 6 Or (Parent.ModelStatus = 3 AndAlso IsObjClosedByItself(COMPDATA.objtypesEnum.objtypeJct, Parent.Number, Parent.JctClosedBy)))
        End Get
    End Property

    ''' <summary>
    ''' The loss factor K of the fully open valve: its K, or from its fully open Cv and the inlet
    ''' pipe's inner diameter d (inches) by K = 890.3 d^4 / Cv^2.
    ''' </summary>
    Public Function FullyOpenK(Optional ByVal JctIndex As Integer = 0, Optional ByVal Flow As Double = 0.0#) As Double
        If LossType = 1 Then Return FullOpenLoss
        If FullyOpenCV <= 0.0# Or Parent Is Nothing Then Return 0.0#
        Dim p As Integer = Parent.PipeIndex(1)
        If p < 1 Then Return 0.0#
        Return 890.3# * (12.0# * PipeObj(p).IDFeet(diaChangeEnum.diaSolver)) ^ 4 / FullyOpenCV ^ 2
    End Function

    ''' <summary>
    ''' Starts the valve's review for flow in Direction (0 forward) from its present control values.
    ''' </summary>
    Public Sub ReviewValveCondition(ByVal Direction As Integer)
        LastPressure = PressureControlSolver
        LastFlow = FlowControlSolver
    End Sub

    ''' <summary>
    ''' The pressure drop (psid) of the fully open valve at the given flow (lbm/sec), where the
    ''' valve's data give it (0 when they do not): K m^2 / (2 rho A^2) from FullyOpenK and the
    ''' inlet pipe's area and density at its end at the valve.
    ''' </summary>
    Public Function GetFullOpenDP(ByVal Flow As Single) As Double
        Dim p As Integer = Parent.PipeIndex(1)
        If p < 1 Then Return 0.0#
        Return FullyOpenK() * Flow ^ 2 * pCon / (2.0# * DensityStaticInPipe(p, 2, CDbl(Flow)) * PipeObj(p).Area(diaChangeEnum.diaSolver) ^ 2)
    End Function

    Public PressureControlSteady As Single
    Public PressureControlSolver As Double
    Public FlowControlSteady As Single
    Public FlowControlSolver As Double
    Public LastPressure As Double
    Public LastFlow As Double
    Public OverrideAtSteady As Integer
    Public UseDefaultFailureAction As Boolean
    Public FailureActionInlet As Integer
    Public FailureActionOutlet As Integer

    ''' <summary>
    ''' The set volumetric flow (ft3/s) of a flow control valve (Kind: which diameter; the set
    ''' point does not depend on it).
    ''' </summary>
    Public Function FlowControl(ByVal Kind As Integer) As Double
        Return FlowControlSteady
    End Function

    Default Public ReadOnly Property ControlFlowVol(ByVal Kind As Integer) As Double
        Get
            Return FlowControl(Kind)
        End Get
    End Property

    ''' <summary>
    ''' Starts a run with no override active.
    ''' </summary>
    Public Sub SetupOverrideData()
        OverrideControlSolver = 0.0#
    End Sub

End Class
