''' <summary>
''' A compressor or fan junction: PumpType 0 runs on its curve (configurations PumpConfig(1 to
''' NumConfigs), the current one CurrentConfig), 1 gives a fixed volumetric flow, 2 a fixed mass
''' flow. It may control its discharge or suction pressure or its flow (ControlType).
''' </summary>
Public Class CJctPump
    Inherits CJctTypeData

    ' What PumpCtrlState reports: up to 3 running on its curve, 4 controlling flow, 5 and above
    ' controlling a pressure
    Public Enum PumpCtrlStateEnum
        pumpCtrlStateNotPump = 0
        pumpCtrlStateCurve = 1
        pumpCtrlStateControlFlowRate = 4
        pumpCtrlStateControlPressure = 5
    End Enum

    Public PumpType As Integer
    Public PumpState As Integer
    Public PumpConfig(0) As CPumpConfiguration
    Public CurrentConfig As Integer
    Public PowerType As Integer
    Public PowerUnits As String = ""
    Public SpeedSolver As Double = 1.0#
    Public NumberParallelPumps As Integer = 1
    Public SubmergedPump As Boolean
    Public IntegralCheckValve As Boolean
    Public DesignFlowHead As Double
    Public DesignFlowHeadUnits As String = ""
    Public ControlPressureStagnation As Boolean
    Public ControlIfExceeded As Integer
    Public IsPumpControlling As Boolean
    Public CompressorBaseDensity As Double
    Public PolytropicConstant As Double
    Public ThermalEffType As Integer
    Public ThermalPercentage As Double
    Public NominalEfficiencyDecimal As Double = 1.0#
    Public EfficiencyDecimal As Double = 1.0#
    Public IdealPower As Double
    Public IdealStagEnthalpyRise As Double
    Public PowerBtups As Double
    Public OutputIdealPowerAcc As Double
    Public OutputShaftPowerAcc As Double
    Public OutputMotorPowerAcc As Double
    Public OutputOverallPowerAcc As Double

    Public Function get_PumpConfig(ByVal Index As Integer) As CPumpConfiguration
        Return PumpConfig(Index)
    End Function

    ''' <summary>The index in JctObj of the junction this compressor/fan belongs to.</summary>
    Public ReadOnly Property ParentJctIndex() As Integer
        Get
            For J As Integer = 1 To UBound(JctObj)
                If JctObj(J) IsNot Nothing AndAlso JctObj(J).JPump Is Me Then Return J
            Next
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Starts the solver's values from the steady speed; ForceUpdate also clears the operating point
    ''' found by an earlier run.
    ''' </summary>
    Public Sub InitializeSolverVariables(ByVal ForceUpdate As Boolean)
        Speed = SpeedSolver
        If ForceUpdate Then
            PumpFlowSolver = 0
            PressureRiseSolver = 0
            HeadRiseSolver = 0
        End If
    End Sub

    Public Function NumConfigs() As Integer
        Return UBound(PumpConfig)
    End Function

    Public Sub ClearConfigs()
        ReDim PumpConfig(0)
        CurrentConfig = 0
    End Sub

    Public Sub AddPumpConfig()
        ReDim Preserve PumpConfig(UBound(PumpConfig) + 1)
        PumpConfig(UBound(PumpConfig)) = New CPumpConfiguration
    End Sub

    ' The control kinds: ControlType 1 volumetric flow, 2 mass flow, 3 discharge pressure,
    ' 4 suction pressure (0 none)
    Public Function IsFixedFlowPump() As Boolean
        Return PumpType = 1 Or PumpType = 2
    End Function

    Public Function IsControlFlowPump() As Boolean
        Return PumpType = 0 And (ControlType = 1 Or ControlType = 2)
    End Function

    Public Function IsControlDischargePressurePump() As Boolean
        Return PumpType = 0 And ControlType = 3
    End Function

    Public Function IsControlSuctionPressurePump() As Boolean
        Return PumpType = 0 And (ControlType = 4 Or ControlType = 7)
    End Function

    ''' <summary>
    ''' Copies the type data of another junction's compressor, with fresh copies of its
    ''' configurations.
    ''' </summary>
    Public Sub CopyJctTypeFrom(ByVal Source As CJctCommon, ByVal Unused As Integer)
        Dim s As CJctPump = Source.JPump
        Dim i As Integer
        PumpType = s.PumpType
        PowerType = s.PowerType
        PowerUnits = s.PowerUnits
        FlowType = s.FlowType
        FlowUnits = s.FlowUnits
        PressureType = s.PressureType
        PressureUnits = s.PressureUnits
        ControlType = s.ControlType
        ControlValue = s.ControlValue
        ControlUnits = s.ControlUnits
        CurrentConfig = s.CurrentConfig
        ReDim PumpConfig(UBound(s.PumpConfig))
        For i = 1 To UBound(s.PumpConfig)
            PumpConfig(i) = s.PumpConfig(i).Copy()
        Next i
    End Sub

    ''' <summary>
    ''' The efficiency in percent of configuration Config at flow Flow (in the curve's flow
    ''' units), from its efficiency polynomial or its raw data (column 3).
    ''' </summary>
    Public Function CalcEfficiency(ByVal Config As Integer, ByVal Flow As Double, ByVal Density As Double, ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean) As Double
        Return CurveValue(Config, Flow, 3)
    End Function

    ''' <summary>
    ''' The power of configuration Config at flow Flow (in the power units), from the same curve
    ''' as the efficiency when the power is given instead of the efficiency.
    ''' </summary>
    Public Function CalcPower(ByVal Config As Integer, ByVal Flow As Double, ByVal Density As Double) As Double
        Return CurveValue(Config, Flow, 3)
    End Function

    Private Function CurveValue(ByVal Config As Integer, ByVal Flow As Double, ByVal Column As Integer) As Double
        If Config < 1 Or Config > UBound(PumpConfig) Then Return 0.0#
        With PumpConfig(Config)
            If .EffCurveFitType = PumpCurveTypeEnum.RawData Then
                Dim r As Integer = COMPDATA.RawDataManager.GetDataSetIndex(.RawDataFileName)
                If r < 1 Then Return 0.0#
                Return COMPDATA.RawDataManager(r).GetInterpolatedValue(Flow, Column, True, False)
            End If
            Return Poly(.EffCurveFitConstant, Flow)
        End With
    End Function

    ''' <summary>
    ''' The solved efficiency (as a decimal, when IsEfficiency) or power (Btu/s) the output asks
    ''' for: ideal, shaft or overall power; the motor is taken as ideal.
    ''' </summary>
    Public Function GetPowerEffValueAt(ByVal OutType As Integer, ByVal PipeIndex As Integer, ByVal ViscDataExist As Boolean, ByVal b1 As Boolean, ByVal IsEfficiency As Boolean, ByVal b3 As Boolean) As Double
        If IsEfficiency Then
            If OutType = pumpsumOutputEnum.pumpsumPumpEff Or OutType = pumpsumOutputEnum.pumpsumOverallEff Then Return EfficiencyDecimal
            Return 1.0#
        End If
        If OutType = pumpsumOutputEnum.pumpsumIdealPower Then Return IdealPower
        Return PowerBtups
    End Function

    Public Speed As Double = 1.0#
    Public SteadySpeed As Single = 1.0!
    Public SteadyFlowOnePump As Single
    Public SteadyPressureRise As Single
    Public SteadyPressureUpstream As Single
    Public SteadyPressureDownstream As Single
    Public PumpFlowSolver As Double
    Public PressureRiseSolver As Double
    Public HeadRiseSolver As Double
    Public DischargePressureSolver As Double
    Public SuctionPressureSolver As Double
    Public ControlValueSolver As Double
    Public CompressorControlFlowVol As Double
    Public PumpControlFlow As Double
    Public NumberSeriesPumps As Integer = 1
    Public SlurryFlowMultiplier As Double = 1.0#
    Public SlurryDerateMethod As Integer
    Public PumpCQ As Double = 1.0#
    Public PumpCH As Double = 1.0#
    Public PumpCE As Double = 1.0#
    Public UserPumpCQ As Double = 1.0#
    Public UserPumpCH As Double = 1.0#
    Public UserPumpCE As Double = 1.0#
    Public RefDensityType As Integer
    Public RefDensityUserValue As Double
    Public RefDensityUserUnits As String = ""
    Public OutputRhoStatic(2) As Double
    Public BEP_Flow As Double

    ''' <summary>
    ''' The design volumetric flow (ft3/s) of a fixed-flow compressor (Kind: which diameter; the
    ''' design flow does not depend on it).
    ''' </summary>
    Public Function CompressorDesignFlowVol(ByVal Kind As Integer) As Double
        Return DesignFlowHead
    End Function

    Public Function get_CompressorDesignFlowVol(ByVal Kind As Integer) As Double
        Return CompressorDesignFlowVol(Kind)
    End Function

    ''' <summary>
    ''' The stagnation pressure (psia) a pressure-controlling compressor holds: its discharge or
    ''' suction set point, plus the pipe's dynamic pressure DynPressure when the set point is a
    ''' static pressure.
    ''' </summary>
    Public Function PumpControlPressure(Optional ByVal DynPressure As Double = 0.0#) As Double
        Dim SetPoint As Double = If(IsControlSuctionPressurePump(), SuctionPressureSolver, DischargePressureSolver)
        If ControlPressureStagnation Then Return SetPoint
        Return SetPoint + DynPressure
    End Function

    Public Function get_PumpControlPressure(ByVal DynPressure As Double) As Double
        Return PumpControlPressure(DynPressure)
    End Function

    ''' <summary>
    ''' Takes the solver's set flow as the compressor's control point.
    ''' </summary>
    Public Sub UpdateSolverControlPoint()
        PumpControlFlow = PumpFlowSolver
    End Sub

    ''' <summary>
    ''' Values that follow the fluid density (none beyond the solver's flows in this program).
    ''' </summary>
    Public Sub UpdateDensityDependentValues()
    End Sub

    ' The curves of configuration Config at flow Flow (in the curve's units) and relative speed
    ' Speed, by the fan laws: head and pressure rise H(Q) = Speed^2 H1(Q / Speed)
    Public Function CalcHeadRise(ByVal Config As Integer, ByVal Flow As Double, ByVal Density As Double, ByVal Speed As Double) As Double
        If Config < 1 Or Config > NumConfigs() Or Speed <= 0.0# Then Return 0.0#
        Return Speed ^ 2 * Poly(PumpConfig(Config).CurveFitConstant, Flow / Speed)
    End Function

    Public Function CalcPressureRise(ByVal Config As Integer, ByVal Flow As Double, ByVal Density As Double, ByVal Speed As Double) As Double
        Return CalcHeadRise(Config, Flow, Density, Speed)
    End Function

    Public Function CalcNPSHR(ByVal Config As Integer, ByVal Flow As Double, ByVal Density As Double, ByVal Speed As Double) As Double
        If Config < 1 Or Config > NumConfigs() Or Speed <= 0.0# Then Return 0.0#
        Return Speed ^ 2 * Poly(PumpConfig(Config).NPSHCurveFitConstant, Flow / Speed)
    End Function

    ''' <summary>
    ''' Sets BEP_Flow: the flow of highest efficiency on configuration Config's efficiency
    ''' polynomial, searched from zero to the curve's largest flow (its runout or graph end).
    ''' </summary>
    Public Sub UpdateBEP(ByVal Config As Integer, ByVal Unused As Integer, ByVal Density As Double, ByVal Unused2 As Double)
        BEP_Flow = 0.0#
        If Config < 1 Or Config > NumConfigs() Then Exit Sub
        With PumpConfig(Config)
            Dim QMax As Double = Math.Max(.MaxGraphX, .RunoutFlow)
            If QMax <= 0.0# Then Exit Sub
            Dim k As Integer, Q As Double, E As Double, EBest As Double = Double.MinValue
            For k = 0 To 1000
                Q = QMax * k / 1000.0#
                E = Poly(.EffCurveFitConstant, Q)
                If E > EBest Then
                    EBest = E
                    BEP_Flow = Q
                End If
            Next k
        End With
    End Sub

    Private Shared Function Poly(ByVal c() As Double, ByVal x As Double) As Double
        Dim i As Integer, v As Double
        For i = UBound(c) To 0 Step -1
            v = v * x + c(i)
        Next i
        Return v
    End Function

End Class
