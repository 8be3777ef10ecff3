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

End Module
