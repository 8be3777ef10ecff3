''' <summary>
''' Junction helpers and the junction enums and constants the solver uses under their various names.
''' Junction type numbers: 1 branch, 2 tank, 3 assigned flow, 4 assigned pressure, 5 area change,
''' 6 bend, 7 tee/wye, 8 valve, 9 control valve, 10 check valve, 11 dead end, 12 orifice,
''' 13 venturi, 14 screen, 15 heat exchanger, 16 spray, 17 pump/compressor, 18 three-way valve,
''' 19 separator, 20 general component, 21 relief valve, 22 to 28 special junctions. Names of types
''' this program does not have get numbers of 40 and above, so no junction ever has them.
''' </summary>
Public Module JUNCTION

    Public Enum JctTypeEnum
        JctTypeBranch = 1
        JctTypeTank = 2
        TANK = 2
        JctTypeFlowKnown = 3
        known_flow_jun = 3
        PressureKnownJct = 4
        known_pr_jun = 4
        JCT_FIXED_HGL = 4
        TeeJct = 7
        JctTypeValve = 8
        TwoWayValve = 8
        VALVE = 8
        JCT_VALVE = 8
        JctTypeControlValve = 9
        CONTROL_VALVE = 9
        CHECK_VALVE = 10
        pipe_end = 11
        JctTypeOrifice = 12
        JctTypeHeatExch = 15
        HEATEXCHANGER = 15
        JctTypeSpray = 16
        Spray = 16
        JctTypePump = 17
        PUMP = 17
        JCT_PUMP = 17
        pump_jun = 17
        JctTypeCMPR = 17
        JctTypeFAN = 17
        THREEWAY_CONTROL_VALVE = 18
        JctTypeGENBO = 20
        JctTypeReliefValve = 21
        RELIEF_VALVE = 21
        reliefvalve = 21
        JCT_RELIEF_VALVE = 21
        JctTypeZeroDP = 22
        JctType45Available = 45
        JctType46Available = 46
        JctType47Available = 47
        CrudeBatchTrackingJct = 60
        ExternalBoundaryJct = 61
        JctTypeLump = 62
        SliderJct = 63
        ValveNoLoss_NotUsed = 64
        ValveOrificeJct_NotUsed = 65
        access_jun = 66
        summation = 67
        user_source_jun = 68
        special_jun = 69
        TypeDoublePipeHX = 70
    End Enum

    ' Junction type numbers under the solver's constant names
    Public Const JctTypeValve As Integer = 8
    Public Const JctTypeControlValve As Integer = 9
    Public Const JctTypeCheckValve As Integer = 10
    Public Const JctTypeReliefValve As Integer = 21
    Public Const JctType3WV As Integer = 18
    Public Const jtypeControlValve As Integer = 9
    Public Const jtypePump As Integer = 17
    Public Const JCT_CONTROL_VALVE As Integer = 9
    Public Const JCT_CHECK_VALVE As Integer = 10
    Public Const JCT_RELIEF_VALVE As Integer = 21
    Public Const JCT_PUMP As Integer = 17
    Public Const JCT_FITTING As Integer = 7
    Public Const REACTOR_POP_OFF_RELIEF_VALVE_JCT_TYPE As Integer = 71

    ' Model status of a junction or pipe (0 open), and valve states
    Public Const JCT_PIPE_OPEN As Integer = 0
    Public Const JCT_PIPE_CLOSED As Integer = 1
    Public Const OPEN_JUNCTION_STATUS As Integer = 0

    ' Relief valve types (JReliefValve.ValveType): 1 inline, 2 exit, 3 exit while open with one leg
    Public Const ValveTypeRelief As Integer = 1
    Public Const POP_OFF_VALVE As Integer = 2
    Public Const valvetypePressureRegulating As Integer = 1

    ' Compressor types (JPump.PumpType): 0 curve (speed dependent), 1 fixed volumetric flow,
    ' 2 fixed mass flow; control types (ControlType): 1 volumetric flow, 2 mass flow
    Public Const pumptypeSpeedDependant As Integer = 0
    Public Const pumpcontroltypestdnormflow As Integer = 1

    ' Control valve kinds: ValveType 2 controls flow, of the kind ControlType 0
    Public Const FixedControlValveSpecStdNormFlow As Integer = 2
    Public Const FlowControl As Integer = 0

    ' Control valve types: 0 pressure reducing, 1 pressure sustaining, 4 fully open, 5 temperature
    Public Const valvetypePRValve As Integer = 0
    Public Const valvetypePSValve As Integer = 1
    Public Const valvetypeFullOpen As Integer = 4
    Public Const valvetypeTCV As Integer = 5

    ' Loss types: relief valves 1 constant K, 2 curve; sprays 4 step; CurveFitType 2 raw data
    Public Const RELIEFVALVE_CONSTANT As Integer = 1
    Public Const RELIEFVALVE_FUNCTION_ARROW As Integer = 2
    Public Const SPRAY_STEP_FUNCTION As Integer = 4
    Public Const RAW_DATA_CURVE_FIT_TYPE As Integer = 2

    ' Assigned flow position (JFlowKnown.Position): 0 flow in, 1 flow out
    Public Const JctPositionToTheRight As Integer = 1

    Public Enum e_JunctionType
        jctTypeJunction = 1
        jctTypeCombining = 72
        jctTypeDividing = 73
        jctTypeFlowBoundary = 3
        jctTypeTee = 7
        jctTypeValve = 8
        jctTypeControlValve = 9
        jctTypeCheckValve = 10
        jctTypeOrifice = 12
        jctTypeVenturi = 13
        jctTypeScreen = 14
        jctTypeHeatExchanger = 15
        jctTypeSpray = 16
        jctTypeThreeWayValve = 18
        jctTypeGenericComponent = 20
        jctTypeReliefValve = 21
        jctTypeOverflow = 74
    End Enum

    Public Enum JunctionType
        BRANCH = 1
        BOUNDARY_NODE = 1
        Open_Jct = 1
        BRANCH_FRACTION_KNOWN = 75
        BRANCH_JCT_WITH_FLOW_CONTROL = 76
        MASS_FLOWSOLVED = 3
        PRESSURE_SOLVED = 4
        TEE = 7
        GATE_VALVE_AND_OTHER_CHOKED_JUNCTIONS = 8
        Throttle_Jct = 8
        Control_Valve_Jct = 9
        CHECK_REVERSE_FLOW_VALVE = 10
        ENTRANCE_WITH_LOSSES = 12
        HeatExch = 15
        Compressor_Jct = 17
        PUMP_JCT_TYPE = 17
        SAFE_RELIEF_VALVE = 21
        USERDEFINED_DP_JUNCTION = 22
        NATURAL_GAS_TABLE_JCT_TYPE = 77
    End Enum

    Public Enum enumJunctionType
        JunctionTypeControlValve = 9
        JunctionTypePressureControlledPump = 17
        JunctionTypeReliefValve = 21
        JunctionTypeChamber = 78
    End Enum

    Public Enum eJunctionObj
        Branch = 1
        Tank = 2
        FlowKnown = 3
        PressureKnown = 4
        Valve = 8
        ControlValve = 9
        CheckValve = 10
        Orifice = 12
        Venturi = 13
        Screen = 14
        HeatExchngLoss = 15
        Spray = 16
        Pump = 17
        ThreeWayValve = 18
        GenComponent = 20
        ReliefValve = 21
    End Enum

    Public Enum eJctType
        Flow_Joining_Junction = 1
        Diversion_Junction = 7
        Dead_End_Junction = 11
        Compressor_Or_Fan_Junction = 17
    End Enum

    Public Enum JctTypes
        PIPE_JUNCTION = 1
        FIXED_BOUNDARY = 4
        FLOW_BOUNDARY_FLOW_IN = 3
        FLOW_CONTROL_VALVE = 9
        DUMP_VALVE = 21
        ORIFICE = 12
        FLOW_ORIFICE = 79
        FLOW_VENTURI = 13
        SCREEN = 14
        SEPARATOR = 19
    End Enum

    Public Enum GlobalJctType
        TypeIQPump = 80
    End Enum

    ' Which connected pipe: 1 the pipe flowing in, 2 the pipe flowing out
    Public Enum JunctionLocationType
        Input = 1
        Output = 2
    End Enum

    Public Enum JctEndNumEnum
        j1 = 1
        j2 = 2
    End Enum

    Public Enum cvoverrideStateEnum
        cvoverrideStateNormal = 0
        cvoverrideStateOverrideActive = 1
    End Enum

    Public Enum cvoverrideFunctionEnum
        cvoverrideFunctionHighFlow = 1
        cvoverrideFunctionLowInletPressure = 2
        cvoverrideFunctionHighOutletPressure = 3
    End Enum

    ' Loss types of valves (LossType): 0 Cv/Kv, 1 K, 2 and 3 curve fits, 7 1/Kv
    Public Enum ValveLossTypeEnum
        valveLossKv = 0
        valveLossK = 1
        valveLossDCM = 2
        special = 3
    End Enum

    Public Enum CVLossTypeEnum
        cvLossKv = 0
        cvLossK = 1
    End Enum

    Public Enum PipeLossEstimateEnum
        FromValveCvKv = 0
        FromValveKvFull = 7
    End Enum

    Public Enum CvKvParams
        KV_TYPE = 7
    End Enum

    Public Enum CVCalcTypeEnum
        cvCalcTypeFullOpen = 0
        cvCalcTypeTable = 1
    End Enum

    ' Control valve types (JControlValve.ValveType): 0 pressure reducing, 1 pressure sustaining,
    ' 2 flow control, 3 pressure drop control
    Public Enum cvcParams
        PressureBased_PRV = 0
        PressureBased_PSV = 1
        PressureBased_FCV = 2
        DischargeTempBased_FCV = 3
    End Enum

    Public Enum compControlEnum
        ' NumberOfComponentTypes counts junctions by junction type: control valves are type 9,
        ' compressors/fans 17, separators 19
        controlControlValve = 9
        controlPump = 17
        controlPRV = 3
        controlPSV = 4
        controlJetPump = 5
        controlSeparator = 19
    End Enum

    ' Relief valve types
    Public Enum PRVTypeEnum
        Specified_Flow = 3
    End Enum

    Public Enum eReliefValveType
        PRV = 1
        BREAKPRV = 2
    End Enum

    Public Enum ReliefValveEnum
        RelieveFromOutside = 4
    End Enum

    Public Enum ReliefEnum
        TO_ATM = 2
    End Enum

    Public Enum e_ValveType
        vtypeCheck = 10
        vtypePressureRelief = 21
        vtypeRelief = 21
    End Enum

    Public Enum VALVETYPE
        Gate = 0
        Butterfly = 1
        ManualHandValve = 2
        ThreeWayValveBall = 3
        Relief = 4
    End Enum

    Public Enum ValveTypeEnum
        Burst = 1
        Spray = 3
    End Enum

    Public Enum valveSourceEnum
        valveSourceUser = 0
        valveSourceHandbook = 1
        valveSourceEquivLength = 2
    End Enum

    ' Valve states (ValveState): 0 open, 1 closed
    Public Enum RELIEFVALVESTATE
        Open = 0
        Closed = 1
    End Enum

    ' A control valve controls in ValveState 0, the state ClearModelStatus gives it
    Public Enum VALVESTATE
        Open = 0
        Closed = 1
        Controlling = 0
    End Enum

    Public Enum CValveState
        valveStateOpen = 0
        valveStateClosed = 1
    End Enum

    Public Enum VALVECODE
        vcOpen = 0
        vcClosed = 1
        vcClosing = 2
    End Enum

    Public Enum eValveEndStatus
        VALVE_OPEN_END = 0
        VALVE_CLOSED_END = 1
    End Enum

    Public Enum JuncStatusEnum
        JuncStatusOK = 0
        JuncStatusNoSolution = 8
    End Enum

    ' Pump and compressor enums
    ' Pump types (JPump.PumpType): 0 curve, 1 fixed flow, 2 fixed pressure rise
    Public Enum PumpTypeEnum
        PumpTypeCurve = 0
        CurveFit = 0
        Compressor = 0
        InputFlow = 1
        InputFlowHead = 2
        PsiInputHead = 2
        FractionInputHead = 3
        LbfInputHead = 4
        reduced_speed = 5
    End Enum

    Public Enum PumpType
        ConstantFlowPump = 2
        ElectricDriveCompressor = 6
    End Enum

    ' Pump control states as PumpCtrlState gives them
    Public Enum PumpCtrlEnum
        massflow = 4
    End Enum

    ' The control valve control type (JControlValve.ControlType) of a set volume flow
    Public Enum ControlEnum
        ControlFLOW = 0
    End Enum

    ' Pump control types (JPump.ControlType): 0 discharge pressure, 1 suction pressure, 2 flow
    Public Enum PumpControlTypeEnum
        ControlTypeFlowrate = 2
    End Enum

    ' JPump.PressureType: 0 head (feet of fluid), 1 pressure difference
    Public Enum PumpPressureTypes
        HEAD = 0
    End Enum

    Public Enum PumpCurveTypeEnum
        CurveFit = 0
        RawData = 2
    End Enum

    Public Enum PumpPowerTypeEnum
        Specify = 1
    End Enum

    Public Enum PowerTypeEnum
        TYPE_EFFICIENCY = 0
    End Enum

    Public Enum eCtrlStatePump
        CtrlStatePumpOpen = 0
        CtrlStatePumpClosed = 1
        CtrlStatePumpStandbyOpenNoFlow = 2
    End Enum

    Public Enum eCompFanType
        comptypePumpCurves = 0
    End Enum

    Public Enum ComponentClassEnum
        CompNamePump = 17
    End Enum

    Public Enum HeatExchModelEnum
        FlowRateModeled = 1
    End Enum

    Public Enum SprayParams
        TYPE_SPARGER = 2
    End Enum

    Public Enum JunctionSpecialConditionParams
        SPECIAL_SOLVER_SET = 5
    End Enum

    Public Enum JunctionSpecial
        XHE_On = 3
    End Enum

    ' Solver special conditions (SpecialConditionSolver)
    Public Enum SpecialConditions
        NormalSolution = 0
        KnownFlow = 1
        TurnedOff = 2
        EntrancePortClosed = 3
        ExitPortClosed = 4
    End Enum

    Public Enum SPECIALTYPE
        Normal = 0
        BackPressure = 5
        AdiabaticHX = 6
    End Enum

    ' Flow kind of a heat rate curve (JHeatExch.HeatRateFlowType)
    Public Enum FLOWTYPE
        VOLUMERATEFLOW = 0
        MASSRATEFLOW = 1
    End Enum

    ' Heat exchanger types (JHeatExch.HexType)
    Public Enum HEATEXCHANGERTYPE
        Adiabatic = 0
        AdiabaticSight = 1
        AdiabaticTee = 2
        Heater = 3
        Cooler = 4
        HeatRateHX = 5
        ElectricHX = 6
        ExhaustHeadHX = 7
        ShellTubeHX = 8
        DoublePipeHX = 9
        PlateHX = 10
        AirCooledHX = 11
        ConstantTempHX = 12
    End Enum

    Public Enum JHeatExchTypeEnum
        Parallel_Flow = 9
        Mixing_HeatBalance_Specified = 20
        Mixing_HeatBalance_Computed = 21
        Mixing_InputHeatRate = 22
        Mixing_Adiabatic = 23
    End Enum

    Public Enum HeatRateTypeEnum
        HeatRateCurveFit = 1
        RawData = 2
    End Enum

    ' Control valve types (JControlValve.ValveType) and control kinds (ControlType)
    Public Enum eControlValveOptions
        PressureDown = 0
        VolFlowRate = 2
        PressureDrop = 3
        DischargeCoeff = 6
    End Enum

    Public Enum VALVECONTROL
        FlowControl = 0
    End Enum

    ' Compressor types (JPump.PumpType) and control types (JPump.ControlType)
    Public Enum eJctPumpPumpTypeOptions
        Impeller = 0
        PositiveDisplacement = 1
        CentrifugalCompressor = 3
    End Enum

    Public Enum ePumpControlTypeOptions
        Speed = 0
        ConstantFlow = 1
        SetDischargePressure = 3
        SetSuctionPressure = 4
        HeadOut = 5
        SetPressureChange = 6
        SetSuctionStagnationPressure = 7
    End Enum

    Public Enum eJctFlowKnownPositionOptions
        InFlow = 0
        OutFlow = 1
    End Enum

    ' Screen types below Pipe take their loss from the handbook
    Public Enum eJctScreenOptions
        Pipe = 4
    End Enum

    Public Enum eJctSprayLossValueOptions
        CdA = 0
    End Enum

    ' Declared by the solver for junction data it does not use
    Public Enum JctSpecificType
        None = 0
    End Enum

    Public Enum eJctOrificeTypeOptions
        PressureCO = 1
    End Enum

    ''' <summary>
    ''' The index of the N-th pipe connected to junction JctIndex. IsEnd is set True when that pipe
    ''' flows into the junction (the junction is at the pipe's outlet end).
    ''' </summary>
    Public Function GetNthPipeIndex(ByVal JctIndex As Integer, ByVal N As Integer, ByRef IsEnd As Boolean) As Integer
        With JctObj(JctIndex)
            If N < 1 Or N > .NumberOfPipes Then Return 0
            IsEnd = .PipeIndexSigned(N) > 0
            Return .PipeIndex(N)
        End With
    End Function

    ''' <summary>
    ''' The colour that marks the junction the solver is working at.
    ''' </summary>
    Public Function GetHighlightColor() As Color
        Return Color.Red
    End Function

    ''' <summary>
    ''' The open area of a sharp orifice with loss factor K in a pipe of area PipeArea, from
    ''' K = (1 / (Cd * a) - 1)^2 with a the area ratio.
    ''' </summary>
    Public Function Orifice_Area_From_K(ByVal K As Double, ByVal PipeArea As Double, ByVal Cd As Double) As Double
        If K <= 0.0# Or Cd <= 0.0# Then Return PipeArea
        Return PipeArea / (Cd * (1.0# + Math.Sqrt(K)))
    End Function

    ''' <summary>
    ''' The English name of a junction type number (the key of the language text).
    ''' </summary>
    Public Function JunctionTypeText(ByVal JctType As Integer) As String
        Select Case JctType
            Case 1 : Return "Branch"
            Case 2 : Return "Tank"
            Case 3 : Return "Assigned Flow"
            Case 4 : Return "Assigned Pressure"
            Case 5 : Return "Area Change"
            Case 6 : Return "Bend"
            Case 7 : Return "Tee/Wye"
            Case 8 : Return "Valve"
            Case 9 : Return "Control Valve"
            Case 10 : Return "Check Valve"
            Case 11 : Return "Dead End"
            Case 12 : Return "Orifice"
            Case 13 : Return "Venturi"
            Case 14 : Return "Screen"
            Case 15 : Return "Heat Exchanger"
            Case 16 : Return "Spray Discharge"
            Case 17 : Return "Compressor/Fan"
            Case 18 : Return "Three-Way Valve"
            Case 19 : Return "Separator"
            Case 20 : Return "General Component"
            Case 21 : Return "Relief Valve"
            Case Else : Return "Junction"
        End Select
    End Function

    ''' <summary>
    ''' The English name of a tank type (JTank.TankType): 0 infinite reservoir, 1 finite tank.
    ''' </summary>
    Public Function GetTankTypeText(ByVal TankType As Integer) As String
        If TankType = 0 Then Return "Infinite Reservoir"
        Return "Finite Tank"
    End Function

    ''' <summary>
    ''' The English name of a heat exchanger type (JHeatExch.HexType).
    ''' </summary>
    Public Function HeatExchTypeText(ByVal HexType As Integer) As String
        Select Case HexType
            Case 0, 1, 2 : Return "Adiabatic"
            Case 3 : Return "Heater"
            Case 4 : Return "Cooler"
            Case 5 : Return "Heat Rate"
            Case 6 : Return "Electric"
            Case 7 : Return "Exhaust Head"
            Case 8 : Return "Shell and Tube"
            Case 9 : Return "Double Pipe"
            Case 10 : Return "Plate"
            Case 11 : Return "Air Cooled"
            Case Else : Return "Constant Temperature"
        End Select
    End Function

End Module
