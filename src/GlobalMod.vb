''' <summary>
''' Program-wide state: the application's names and flags, the demo option, the file names, the
''' model's pipe and junction objects and the primary windows.
''' </summary>
Public Module GlobalMod

    Public Enum gendebugEnum
        gendebugNone = 0
        gendebugStatup = 1
        gendebugFileRedirect = 2
        gendebugMatLib = 3
        gendebugModelRun = 4
        gendebugInterCancel = 5
    End Enum

    Public Enum copyproStateEnum
        copyproStateUnknown = 0
        copyproStateValid = 1
        copyproStateInvalid = 2
    End Enum

    Public Enum ModuleEnum
        ModuleNone = 0
        ModuleGSC = 1
        ModuleXTS = 2
        ModuleSSL = 3
        ModuleAPS = 4
        ModuleANS = 5
    End Enum

    Public Enum PrimaryWindowEnum
        WORKSPACE_WINDOW = 0
        MODEL_DATA_WINDOW = 1
        OUTPUT_WINDOW = 2
        GRAPH_RESULTS_WINDOW = 3
        VISUAL_REPORT_WINDOW = 4
    End Enum

    Public Enum unitsystemEnum
        unitsystemEnglish = 0
        unitsystemSI = 1
    End Enum

    Public Enum AnimationModeEnum
        AnimationModeStop = 0
        AnimationModePlay = 1
        AnimationModePause = 2
    End Enum

    ''' <summary>
    ''' Junction types; the numbers are those the solver compares with.
    ''' </summary>
    Public Enum JunctionTypeEnum
        jctBranch = 1
        jctTank = 2
        jctAssignedFlow = 3
        jctAssignedPressure = 4
        jctControlValve = 9
        jctPumpCompressor = 17
        jctReliefValve = 21
        ' The same types under the solver's other names (numbers as in JUNCTION); names of types
        ' this program does not have get numbers of 40 and above
        BRANCH = 1
        Boundary = 1
        JBranch = 1
        JUNCTION_TYPE_SPECIFIC_JUNCTION = 1
        TANK = 2
        JTank = 2
        Reservoir_Jct_Type = 2
        JUNCTION_TYPE_TANK = 2
        WellPoint = 2
        Source = 3
        JFlowKnown = 3
        JFlowBdy = 3
        JSource = 3
        [Exit] = 4
        JPresKnown = 4
        Fixed_Jct_Type = 4
        VALVE = 8
        JValve = 8
        Control = 9
        JControlValve = 9
        JCheckValve = 10
        Spray = 16
        PUMP = 17
        Compression_Jct_Type = 17
        ReliefValve = 21
        Relief = 21
        JRelief = 21
        Junction = 40
        WYE = 41
        Capillary = 42
        JRigContactLiq = 43
        JUNCTION_TYPE_FAN = 44
        JUNCTION_TYPE_HORSESHOE = 45
        JUNCTION_TYPE_FLARE_STACK = 46
    End Enum

    ' Application
    Public Const AppName As String = "CodeBase"
    Public Const AppNameVer As String = "CodeBase 1"
    Public Const AFTAppName As String = AppName
    Public Const AFTAppNameVer As String = AppNameVer
    Public AppLicenseNum As String = ""
    Public EXE_Mode As Boolean
    Public GeneralDebugFlag As gendebugEnum = gendebugEnum.gendebugNone
    Public ViewerVersion As Boolean = False
    Public EnableHPTFeatures As Boolean = False

    ' Demo: DEMO_TYPE_Normal is the full program; this edition always runs one of the demo options
    ' 1 to 3, chosen at start-up.
    Public Const DEMO_TYPE_Normal As Integer = 0
    Public DemoType As Integer = 1
    Public MaxAllowedPipes As Integer
    Public MaxAllowedJcts As Integer
    Public LimitRuns As Integer

    ' Modules and their licence tokens (all off in the demo)
    Public GSCEnabled, XTSEnabled, APSEnabled, ANSEnabled, SSLEnabled As Boolean
    Public KBaseEnabled As Boolean
    Public MeansCostDataAvailable As Boolean
    Public XTSTotkenState, GSCTotkenState, SSLTotkenState, APSTotkenState, ANSTotkenState As copyproStateEnum
    Public ChempakStatus As Integer

#Region "Solver globals"

    Public Enum analysisTypeEnum
        analysisTypeSteady = 0
        analysisTypeTransientXTS = 1
        analysisTypeTransientWH = 2
    End Enum

    ''' <summary>The folders of PathObj: PathArrow is the program's own folder.</summary>
    Public Enum PathEnum
        PathArrow = 0
    End Enum

    Public Enum gscAccessEnum
        gscAccessUnavailable = 0
        gscAccessUse = 1
    End Enum

    Public Enum TransObjTypeEnum
        TransObjTypePipe = 1
        TransObjTypeJct = 2
        TransObjTypePump = 3
        TransObjTypeValve = 4
        TransObjTypeTank = 5
        TransObjTypeHex = 6
        TransObjTypeOptPipe = 7
        TransObjTypePipeCostReport = 8
        TransObjTypeJctCostReport = 9
        TransObjTypeAddLossCostReport = 10
        TransObjTypeFluidPipeInfo = 11
        TransObjTypeFluidJctInfo = 12
        TransObjTypeGoal = 13
        TransObjTypeVariable = 14
    End Enum

    ''' <summary>
    ''' Leg choke states: up to 1 a leg is solved from its pressures, from 2 on it is choked.
    ''' </summary>
    Public Enum ChokeParams
        UNCHOKED = 0
        CHOKE_DEPENDENT = 1
        CHOKED_REGULAR = 2
        CHOKED_NATURAL = 3
        CHOKED_AT_MACH_1_JUNCTION = 4
        CHOKE_UNIQUE = 5
        CHOKE_INLET_PRESSURE = 6
        CHOKED = 7
        CHOKE_EXCEEDS_TWO = 8
        SET_FLOW_EXCEEDS_CHOKED_FLOW = 9
    End Enum

    Public Enum BaseAreaTypeEnum
        baseareaUpstream = 0
        baseareaDownstream = 1
    End Enum

    ''' <summary>
    ''' 0 is both "not used" (tolerance types) and volumetric flow (flow types); 1 is mass flow.
    ''' The tolerance types match eFlowTolType.
    ''' </summary>
    Public Enum FlowTypeEnum
        NONUSED = 0
        VolumeFlowRate = 0
        FlowVolumetric = 0
        TYPE_VOLFLOW = 0
        FlowMass = 1
        NoFlow = 0
        FlowRateFlow = 1
        flowtypQ = 1
        flowtypR = 2
        flowtypALL = 3
    End Enum

    Public Enum eFlowType
        VOLUMETRIC_FLOW = 0
        MASS_FLOW = 1
    End Enum

    Public Enum eFlowTolType
        ABSOLUTE = 1
        RELATIVE = 2
        ABSOLUTE_OR_RELATIVE = 3
        ABSOLUTE_AND_RELATIVE = 4
    End Enum

    Public Enum ConcTypeEnum
        ABSOLUTE = 1
        RELATIVE = 2
    End Enum

    Public Enum PressureTypeEnum
        NONUSED = 0
        PressureTypeAbs = 1
        PressureTypeRel = 2
        PressureTypeOr = 3
        PressureTypeAnd = 4
        TYPE_HGL = 5
        PIPE_PROFILE = 6
    End Enum

    ''' <summary>
    ''' The project fluid's data source, as SystemData.DatabaseSource holds it (the program's own
    ''' fluid data is 1).
    ''' </summary>
    Public Enum FluidSourceEnum
        fsJacketed = 1
    End Enum

    ''' <summary>
    ''' A pipe's HeatTransferModel: 0 adiabatic, 1 isothermal, 2 and 5 exchange with the ambient,
    ''' 3 a given heat flux, 4 a given heat rate.
    ''' </summary>
    Public Enum HeatTransferModelEnum
        ISOTHERMAL_TEMP = 1
        AMBIENT_PIPE_HEAT = 2
        HEAT_FLUX = 3
        HEAT_ADDITION = 4
        BARE_SURFACE_HEAT = 5
    End Enum

    ''' <summary>
    ''' Leg types from ActuatorValve on are closed, as CLegObject.legtypeEnum.legtypeClosed (8).
    ''' </summary>
    Public Enum LegTypesEnum
        ActuatorValve = 8
    End Enum

    Public Enum saverestoreEnum
        dataSave = 0
        dataRestore = 1
    End Enum

    Public Enum slurrymodeEnum
        slurrymodeNone = 0
        slurrymodeSettling = 1
    End Enum

    Public Enum PressureAmbientLocationEnum
        UsePipeIndex = 0
        UseElevation = 1
    End Enum

    Public Enum MaxMinEnum
        MaxFlag = 0
        MinFlag = 1
        RangeMinEndPoint1 = 1
        RangeMinEndPoint2 = 2
        RangeMaxEndpoint1 = 3
        RangeMaxEndpoint2 = 4
        RangeMinAvg = 5
        RangeMaxAvg = 6
        RangeMinPipe = 7
        RangeMaxPipe = 8
    End Enum

    ''' <summary>
    ''' Columns of the pump summary output; PumpSumOutputParams is indexed by these.
    ''' </summary>
    Public Enum pumpsumOutputEnum
        pumpsumName = 1
        pumpsumVolumeFlow = 2
        pumpsumMassFlow = 3
        pumpsumDP = 4
        pumpsumDPo = 5
        pumpsumDH = 6
        pumpsumCompRatio = 7
        pumpsumPStagIn = 8
        pumpsumPStagOut = 9
        pumpsumPStaticIn = 10
        pumpsumPStaticOut = 11
        pumpsumPumpEff = 12
        pumpsumOverallEff = 13
        pumpsumIdealPower = 14
        pumpsumShaftPower = 15
        pumpsumOverallPower = 16
        pumpsumMotorEff = 17
        pumpsumMotorPower = 18
        pumpsumVFDEff = 19
        pumpsumSpeed = 20
        pumpsumNPSHA = 21
        pumpsumNPSHR = 22
        pumpsumBEP = 23
        pumpsumBEPMass = 24
        pumpsumPctBEP = 25
        pumpsumPoly = 26
        pumpsumNumPumps = 27
        pumpsumImpellerInfo = 28
        pumpsumModel = 29
        pumpsumSteadyCurveType = 30
        pumpsumEnergyCost = 31
        pumpsumVolumeFlowAcc = 32
        pumpsumMassFlowAcc = 33
        pumpsumIdealPowerAcc = 34
        pumpsumShaftPowerAcc = 35
        pumpsumOverallPowerAcc = 36
        pumpsumMotorPowerAcc = 37
        SpecCondAndStatus = 38
        DesignType = 39
        PumpVelocity = 40
        PumpFlowCorFactor = 41
        PumpHeadCorFactor = 42
    End Enum

    Public Enum BatchRunTypeEnum
        ProjectFileList = 0
        SelectedScenarios = 1
        AutomaticVariation = 2
    End Enum

    ' Model size and the solver's state
    Public MaxPipeIndex As Integer
    Public MaxJctIndex As Integer
    ''' <summary>The Timer reading the run's elapsed time is measured from.</summary>
    Public StartTime As Single
    Public FORMIterate As IterateForm
    Public FormCancelGlobal As CancelForm
    Public NumberSelectedPipes As Integer
    Public NumberSelectedJunctions As Integer
    Public SystemCurveValveStateChangesAllowed As Boolean

    ' Batch runs
    Public BatchMode As Boolean
    Public BatchFileError As Boolean
    Public BatchRunTypeSelected As BatchRunTypeEnum
    Public NumberOfBatchFiles As Integer
    Public BatchFiles() As String
    Public FormBatchManager As BatchManagerForm
    Public AutoVaryBatchError As Boolean
    Public AutoVaryComplete As Boolean
    Public NumAutoVaryValves As Integer
    Public AutoVaryValveJctIndex() As Integer
    Public AutoVaryCurrentCycleTime_ms As Single
    Public AutoVaryValveSearchMinTime_ms As Single
    Public AutoVaryValveSearchMaxTime_ms As Single
    Public AutoVaryValveSearchIncrTime_ms As Single

    ' Output files
    Public ProjectPathName As String = ""
    Public OutputFileName As String = ""
    Public OutputFilePathName As String = ""
    Public OutputPDFFilePathName As String = ""

    ' Solver options (the program's standard choices)
    Public UseFilmReynolds As Boolean
    Public UseAlternateSmoothFriction As Boolean
    Public UseAltMomentumMixing As Boolean
    Public UseStaticPressureAtDeadTee As Boolean
    Public PipeStaticPressureBoundaryAvailable As Boolean
    Public SpecialValveCurve As Boolean
    ''' <summary>1 is the Dittus-Boelter correlation, any other value Sieder-Tate.</summary>
    Public NusseltCorrelation As Integer
    ''' <summary>Below 0 the solver uses its own minimum flow split.</summary>
    Public UserMinFlowSplit As Single = -1

    ' Standard and normal conditions of the project (psia, deg. R, lbm/ft3)
    Public STP_PRESSURE As Double
    Public STP_TEMPERATURE As Double
    Public STP_DENSITY As Double
    Public NORMAL_DENSITY As Double

    ''' <summary>
    ''' SolutionData.SolutionMethod: 2 to 5 march along the pipes, 6 lumped adiabatic, 7 lumped
    ''' isothermal. Members of other solution schemes have their own numbers.
    ''' </summary>
    Public Enum SolutionMethodEnum
        SolutionMethodHomogeneousConstantVelocity = 1
        SolutionMethodAdiabaticHomogeneousConstVelocity = 5
        SolutionMethodConstZApproxAdiabatic = 6
        SolutionMethod_AdiabaticFlow = 6
        SolutionMethod_IsothermalFlow = 7
        GRG_Setup_SPEC_Q = 20
        GRG_Setup_SPEC_Q_DP = 21
        GRG_Setup_SPEC_Q_P = 22
        GRG_Setup_SPEC_Q_TEMP = 23
        Simplified = 30
        Simplified_PressureShort = 31
        OrthogonalCollocationHighAccuracy = 40
    End Enum

    Public Enum sepTypeEnum
        septypeNone = 0
        SepTypeComma = 1
        sepTypeTab = 2
        septypeCRLF = 3
    End Enum

    Public Enum ObjSelectEnum
        ObjSelectAll = 0
        ObjSelectGroup = 1
    End Enum

    ''' <summary>The model's groups of pipes and junctions.</summary>
    Friend WkspGroups As New CGroupManager
    ''' <summary>Goal seek and control (off in this program).</summary>
    Public GSCManager As New CGSCManager

    ''' <summary>
    ''' The N-th junction (from 1) of a junction type in index order, or Nothing.
    ''' </summary>
    Private Function NthJctOfType(ByVal JctType As Integer, ByVal N As Integer) As CJctCommon
        Dim Count As Integer
        For J As Integer = 1 To MaxJctIndex
            If JctObj(J).JctType = JctType Then
                Count += 1
                If Count = N Then Return JctObj(J)
            End If
        Next
        Return Nothing
    End Function

    ' The N-th junction of each type, in junction index order (N from 1 to
    ' COMPDATA.NumberOfComponentTypes(type)).
    Public ReadOnly Property JctBranch(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(1, N)
        End Get
    End Property

    Public ReadOnly Property JctTank(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(2, N)
        End Get
    End Property

    Public ReadOnly Property JctFlowKnown(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(3, N)
        End Get
    End Property

    Public ReadOnly Property JctPressureKnown(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(4, N)
        End Get
    End Property

    Public ReadOnly Property JctControlValve(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(9, N)
        End Get
    End Property

    Public ReadOnly Property JctHeatExch(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(15, N)
        End Get
    End Property

    Public ReadOnly Property JctPump(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(17, N)
        End Get
    End Property

    Public ReadOnly Property JctReliefValve(ByVal N As Integer) As CJctCommon
        Get
            Return NthJctOfType(21, N)
        End Get
    End Property

    ''' <summary>
    ''' JctArray(1..NumJcts): the junctions of the whole model or of the group GroupName, only
    ''' those shown in the output when ShownOnly, only of JctType unless it is below 0.
    ''' </summary>
    Public Sub FillJctArray(ByVal SelectType As ObjSelectEnum, ByRef JctArray() As Integer, ByRef NumJcts As Integer, ByVal ShownOnly As Boolean, Optional ByVal GroupName As Object = -1, Optional ByVal JctType As Integer = -1)
        Dim Candidates As New List(Of Integer)
        If SelectType = ObjSelectEnum.ObjSelectGroup Then
            Dim g As Integer = WkspGroups.GetGroupNameIndex(CStr(GroupName))
            If g > 0 Then
                WkspGroups.Group(g).SetObjectIndices()
                For k As Integer = 1 To WkspGroups.Group(g).NumJcts
                    Candidates.Add(WkspGroups.Group(g).JctIndex(k))
                Next
            End If
        Else
            For J As Integer = 1 To MaxJctIndex
                Candidates.Add(J)
            Next
        End If
        NumJcts = 0
        ReDim JctArray(Candidates.Count)
        For Each J As Integer In Candidates
            If J > 0 AndAlso (Not ShownOnly OrElse JctObj(J).ShowInOutput) AndAlso (JctType < 0 OrElse JctObj(J).JctType = JctType) Then
                NumJcts += 1
                JctArray(NumJcts) = J
            End If
        Next
    End Sub

    ''' <summary>
    ''' PipeArray(1..NumPipes): the pipes of the whole model or of the group GroupName, only
    ''' those shown in the output when ShownOnly.
    ''' </summary>
    Public Sub FillPipeArray(ByVal SelectType As ObjSelectEnum, ByRef PipeArray() As Integer, ByRef NumPipes As Integer, ByVal ShownOnly As Boolean, Optional ByVal GroupName As Object = -1)
        Dim Candidates As New List(Of Integer)
        If SelectType = ObjSelectEnum.ObjSelectGroup Then
            Dim g As Integer = WkspGroups.GetGroupNameIndex(CStr(GroupName))
            If g > 0 Then
                WkspGroups.Group(g).SetObjectIndices()
                For k As Integer = 1 To WkspGroups.Group(g).NumPipes
                    Candidates.Add(WkspGroups.Group(g).PipeIndex(k))
                Next
            End If
        Else
            For P As Integer = 1 To MaxPipeIndex
                Candidates.Add(P)
            Next
        End If
        NumPipes = 0
        ReDim PipeArray(Candidates.Count)
        For Each P As Integer In Candidates
            If P > 0 AndAlso (Not ShownOnly OrElse PipeObj(P).ShowInOutput) Then
                NumPipes += 1
                PipeArray(NumPipes) = P
            End If
        Next
    End Sub

    ' Pipe end points: 1 the inlet end, 2 the outlet end, 0 the pipe as a whole.
    Public Const MID_PIPE As Integer = 0
    Public Const BEG_PIPE As Integer = 1
    Public Const END_PIPE As Integer = 2
    Public Const FROM_POINT As Integer = 1
    Public Const TO_POINT As Integer = 2

#End Region


    ' Files
    Public PathObj() As CPath
    Public HelpFilePath As String
    Public UserData_FileName As String
    Public NetworkAvailDBFileName As String
    Public UserAvailDBFileName As String
    Public DefInternalDBFile As String
    Public INI_FileName As String
    Public CustomToolbarFileName As String
    Public OptAFTFileName As String
    Public OptVRDFileName As String
    Public LayoutRead As Boolean
    Public CrcTest As clsCrc

    ' Project
    Public ProjectName As String = "Untitled"
    Public ProjectDir As String
    Public ModelSavedFlag As Boolean
    Public SettingOptimizationList As Boolean
    Public PipeObj() As CPipe
    Public JctObj() As CJctCommon
    Public AllJctTypeObj As CJctCommon
    Public GeneralPipeDataObj As CPipe
    ''' <summary>The indexes of the pipes and junctions selected in the workspace.</summary>
    Public SelectPipeArray() As Integer
    Public SelectJctArray() As Integer
    Public CurrentGraphSets As New List(Of CGraphSet)

    ' Objects
    Public StringObj As clsString
    Public LanguageObj As CLanguage
    Public AutoSaveObj As CAutoSave
    Public ObjectBackup As CBackup
    Public TransOutFile As CTransientOutput
    Public FormGlobalMesssage As CancelForm

    ' Windows
    Public FORMMDI As MDI_Form
    Public FORMMenus As MDI_Form
    Public FORMWorkspace As WorkspaceForm
    Public FORMInput As InputForm
    Public FORMOutput As OutputForm
    Public FORMGraph As GraphForm
    Public FormGraphTabber As GraphTabberForm
    Public FORMVisual As VisualForm
    Public FORMMDIControls As MDIControlsForm
    Friend FORMGraphFormatting As GraphFormattingForm
    Public FORMGraphChild As GraphForm

    ' Language groups
    ''' <summary>The groups of output texts, each translated as one set.</summary>
    Public Enum LangGroupEnum
        langgroupGENERAL = 0
        langgroupSOLUTION_INFO = 1
        langgroupSYSTEM_CHECKS = 2
        langgroupSYSTEM_PROPERTIES = 3
        langgroupOVERALL_VALUES = 4
        langgroupJCT_STATUS = 5
        langgroupJCT_TYPE = 6
        langgroupPIPE_SPECS = 7
        langgroupPUMP_INFO = 8
        langgroupVALVE_INFO = 9
        langgroupSPECIAL_VALVE_INFO = 10
        langgroupTANK_INFO = 11
        langgroupHEX_INFO = 12
        langgroupCOST_INFO = 13
        langgroupOPTIMIZATION = 14
        langgroupCONSTRAINTS = 15
    End Enum

    Public Enum CurveFitTypeEnum
        cfPolynomial_Natural = CurveFitEnum.POLY
        cfRawDataSet = CurveFitEnum.INTERP
        PumpCurveFitPolynomial = curvefittypeEnums.curvefittypePolynomial
        PumpCurveFitRawData = curvefittypeEnums.curvefittypeXYInterpolation
    End Enum

    ''' <summary>
    ''' Which of a pipe's diameters is meant: as entered, as the solver uses it (after sizing),
    ''' and the solver's flow diameter (the hydraulic diameter of a non-round pipe).
    ''' </summary>
    Public Enum diaChangeEnum
        diaInput = 0
        diaSolver = 1
        diaSolverReduced = 2
    End Enum

    ''' <summary>
    ''' The ends of a pipe as the per-end output arrays of CPipe index them.
    ''' </summary>
    Public Enum PipeEndEnum
        UpstreamPipeEnd = 1
        DownstreamPipeEnd = 2
        ' Seen from a junction: the end of the pipe the flow comes in by (its downstream end) and
        ' the end of the pipe it leaves by (its upstream end)
        fromNode = 2
        toNode = 1
        pipeendInput = 1
    End Enum

    ' Junction types (numbers as in JUNCTION)
    Public Enum JunctionEnum
        jctTypeBranch = 1
        JctTypeTank = 2
        JctTypeFlowKnown = 3
        JctTypePressureKnown = 4
        JVALVE = 8
        JCONTROLVALVE = 9
        jctTypeControlValve = 9
        JCHECKVALVE = 10
        jctTypeCheckValve = 10
        JctTypeSpray = 16
        Pump = 17
        jctTypePump = 17
        JctTypeThreeWayValve = 18
        JRELIEFVALVE = 21
        JctTypeReliefValve = 21
    End Enum

    ' The pipes of a valve
    Public Enum ValveLegEnum
        upstreamPipe = 1
        downstreamPipe = 2
    End Enum

    ' Compressor kinds beside the curve (JPump.PumpType 0) and the set flows and rises (1 to 5)
    Public Enum PumpTypes
        COMPRESSOR = 9
        FAN = 10
        PERCENT_INCREASE = 11
    End Enum

    ' A junction's state as the solver sees it
    Public Enum jctstatusEnum
        jctstatusOpen = 0
        jctstatusClosed = 1
        jctstatusInadequate = 2
    End Enum

    ' Model status of a control valve: 2 held fully closed, 6 held fully open (0 controlling)
    Public Enum ModelingStatus
        FULLY_CLOSED = 2
        FULLY_OPEN = 6
    End Enum

    ' Why a control valve could not control (JControlValve.SolverFailureState, 0 none)
    Public Enum CVFailedCause
        CVFailedNone = 0
        CVFailedInletAddPressureNeeded = 1
        CVFailedInletBacklowPressureDrops = 2
        CVFailedInletBacklowAddPressureNeeded = 3
        CVFailedOutletAddPressureNeeded = 4
        CVFailedOutletBackflowPressureDrops = 5
        CVFailedOutletBackflowAddPressureNeeded = 6
        CVFailedSonicWhenFullyOpen = 7
    End Enum

    ''' <summary>Where a curve graph takes its operating point units: the user's choice or the junction's own.</summary>
    Public Enum DBMParameterSourceEnum
        dbmUser = 0
        dbmJctDBM = 1
    End Enum

End Module
