''' <summary>
''' The Output window's parameters: the parameters each output table can show (with their headers
''' and unit families), which are shown and in what order, and the general output lists.
''' </summary>
Public Module OUTPUT

    ''' <summary>Junction output parameter IDs (and the junction input texts) by meaning.</summary>
    Public Enum effIndexEnum
        ''' <summary>
        ''' Each value is an index into JctOutputParams, so a member selects the table entry with
        ''' that index. For instance, modelstatus = 59 is the slot SetUpOutputParamObjects names
        ''' "Status".
        ''' </summary>
        FromPTot = 1
        ToPtot = 2
        FromPStat = 3
        ToPStat = 4
        DeltaPseudoStatic = 5
        FromT = 12
        ToT = 13
        StagInEnthalpy = 17
        StagOutEnthalpy = 18
        ''' <summary>
        ''' FRICFAC and ToFF share 38, and the density and velocity pairs below share 48 and 49. VB
        ''' allows equal enum values, so both names of a pair reach the same slot: 38 "K Factor
        ''' Final", 48 "Density Restriction" and 49 "Velocity Restriction". Converting 38 back to a
        ''' name yields only one of the two.
        ''' </summary>
        FRICFAC = 38
        ToFF = 38
        FromDensity = 48
        ToDensity = 48
        FromVel = 49
        ToVel = 49
        modelstatus = 59
        ' pipe parameters
        FromPStatic = 8
        ''' <summary>
        ''' These two members index PipeOutputParams, not the junction table. There, 8 is "P Static
        ''' Inlet" and 11 is "P Stag. Inlet".
        ''' </summary>
        FromPStag = 11
        ' junction input texts
        jctType = 101
        ''' <summary>
        ''' IDs 101 to 106 sit above every numeric junction ID and are passed to AddParam as
        ''' JctOutputParams slots. COMPDATA.MAX_OUTPUT_PARAMS must therefore be at least 106, or
        ''' setting up the tables throws IndexOutOfRangeException.
        ''' </summary>
        BrCon = 102
        NameIndex = 103
        jctstatusindex = 104
        jctControldiscIndex = 105
        jctLinking = 106
    End Enum

    ''' <summary>Junction output parameters the output tables treat specially.</summary>
    Public Enum enumJctParamList
        ''' <summary>
        ''' Each value is a JctOutputParams slot: 38 is "K Factor Final", 50 "Mach # Restriction"
        ''' and 66 "K Factor". Slots 67 to 69 are the text-only composition entries, which
        ''' ExportTable writes as empty quoted cells.
        ''' </summary>
        Jct_Loss_Total = 38
        F_Subsonic = 50
        Jct_Loss_Multi = 66
        Jct_Comp_Analysis = 67
        Jct_CompW1T = 68
        Jct_CompW2T = 69
    End Enum

    ''' <summary>Output parameters of the sized pipes table.</summary>
    Public Enum OutParamTypeEnum
        ''' <summary>
        ''' IDs 1 to 8 are the only slots of PipeOptOutputParams that SetUpOutputParamObjects names.
        ''' Every other slot of that table keeps its "Sizing Parameter n" placeholder.
        ''' </summary>
        paramOptPipeDiameter = 1
        paramOptPipeContinuousDia = 2
        paramOptPipeArea = 3
        paramOptPipeDuctWidth = 4
        paramOptPipeContinuousDuctWidth = 5
        paramOptPipeDuctHeight = 6
        paramOptPipeContinuousDuctHeight = 7
        paramOptPipeCost = 8
    End Enum

    ' Pipe output parameter IDs
    Public Const PipeFlow As Integer = 1
    ''' <summary>
    ''' Each constant is both an index into PipeOutputParams and a ParamID in DisplayOrderPipe. The
    ''' constants skip 14, 15 and 35 to 37, yet SetUpOutputParamObjects still gives those slots
    ''' headers (the static and stagnation averages and the T Stag. entries). Those slots are
    ''' therefore reachable only by their bare number.
    ''' </summary>
    Public Const PipeFlowReverse As Integer = 2
    Public Const PipeFlowMax As Integer = 3
    Public Const PipeFlowMass As Integer = 4
    Public Const PipeVelocity As Integer = 5
    Public Const PipeVelocityEnd As Integer = 6
    Public Const PipeVelocityMid As Integer = 7
    Public Const PipeMinPressure As Integer = 8
    Public Const PipeMinPressureMid As Integer = 9
    Public Const PipeMinPressureEnd As Integer = 10
    Public Const PipeMaxPressure As Integer = 11
    Public Const PipeMaxPressureMid As Integer = 12
    Public Const PipeMaxPressureEnd As Integer = 13
    Public Const PipeBegPressureGage As Integer = 16
    Public Const PipeMaxPressureBeg As Integer = 17
    Public Const PipeMaxPressureDrop As Integer = 18
    Public Const PipeMaxSpecificFlow As Integer = 19
    Public Const PipeMinSpecificFlow As Integer = 20
    Public Const PipeAutoDetectSpecificFlow As Integer = 21
    Public Const PipeSpecificFlow As Integer = 22
    Public Const PipeFriction As Integer = 23
    Public Const PipePressureDrop As Integer = 24
    Public Const PipeSlope As Integer = 25
    Public Const PipeHydraulicGradeCont As Integer = 26
    Public Const PipeHydraulicGradeMax As Integer = 27
    Public Const PipeTempBeg As Integer = 28
    Public Const PipeTempEnd As Integer = 29
    Public Const PipeTempMid As Integer = 30
    Public Const PipeTempMin As Integer = 31
    Public Const PipeTempMinStatic As Integer = 32
    Public Const PipeHeatLoss As Integer = 33
    Public Const PipeHeatLossMid As Integer = 34
    ''' <summary>
    ''' The sequence jumps here from 34 to 38 because 35 to 37 are the stagnation temperature slots,
    ''' which have no constant.
    ''' </summary>
    Public Const PipeHeatLossEnd As Integer = 38
    Public Const PipeHLossBeg As Integer = 39
    Public Const PipeHLossEnd As Integer = 40
    Public Const PipeHLossCont As Integer = 41
    Public Const PipeHLossDiff As Integer = 42
    Public Const PipeDensity As Integer = 43
    Public Const PipeDensityEnd As Integer = 44
    Public Const PipeDensityMid As Integer = 45
    Public Const PipeDensityBegTot As Integer = 46
    Public Const PipeDensityEndTot As Integer = 47
    Public Const PipeDensityMidTot As Integer = 48
    Public Const PipeViscosity As Integer = 49
    Public Const PipeViscosityEnd As Integer = 50
    Public Const PipeViscosityCont As Integer = 51
    Public Const PipeThermalCondBeg As Integer = 52
    Public Const PipeThermalCondEnd As Integer = 53
    Public Const PipeThermalCondMid As Integer = 54
    Public Const PipeCPBeg As Integer = 55
    Public Const PipeCPEnd As Integer = 56
    Public Const PipeCPMid As Integer = 57
    Public Const PipeHeatFlux As Integer = 58
    Public Const PipeTemperaturePipeBegin As Integer = 59
    Public Const PipeTemperaturePipeEnd As Integer = 60
    Public Const PipeTemperaturePipeMid As Integer = 61
    Public Const PipeTemperaturePipeBeginCODE As Integer = 62
    Public Const PipeTemperaturePipeEndCODE As Integer = 63
    Public Const PipeTemperaturePipeMidCODE As Integer = 64
    Public Const PipeSpeedOfSoundBeg As Integer = 65
    Public Const PipeSpeedOfSoundEnd As Integer = 66
    Public Const PipeSpeedOfSoundMid As Integer = 67
    Public Const PipeOverallHTCoeff As Integer = 68
    Public Const PipeHeatRate As Integer = 69
    Public Const PipeUWetted As Integer = 70
    Public Const PipeMachNumberBegin As Integer = 71
    Public Const PipeMachNumberEnd As Integer = 72
    Public Const PipeMachNumberMid As Integer = 73
    Public Const PipeFanningBeg As Integer = 74
    Public Const PipeReynoldsBegin As Integer = 75
    Public Const PipeReynoldsEnd As Integer = 76
    Public Const PipeReynoldsMid As Integer = 77
    Public Const PipeHeatAddBeg As Integer = 78
    Public Const PipeHeatAddEnd As Integer = 79
    Public Const PipeCompressibilityBegin As Integer = 80
    Public Const PipeCompressibilityEnd As Integer = 81
    Public Const PipeCompressibilityMid As Integer = 82
    Public Const PipeRatioOfSpecificHeatsBegin As Integer = 83
    Public Const PipeRatioOfSpecificHeatsEnd As Integer = 84
    Public Const PipeRatioOfSpecificHeatsMid As Integer = 85
    Public Const PipeFrictionFactorBegin As Integer = 86
    Public Const PipeKFactor As Integer = 87
    Public Const PipeFrictionAndKFactorBeg As Integer = 88
    Public Const PipeLength As Integer = 89
    Public Const PipeDiameterBeg As Integer = 90
    Public Const PipeAreaBeg As Integer = 91
    Public Const PipeBeginAmbientTemp As Integer = 92
    Public Const PipeCostSpecificFlow As Integer = 93
    Public Const PipeSaturationLiquidTemperatureBeg As Integer = 94
    Public Const PipeSaturationLiquidTemperatureEnd As Integer = 95
    Public Const PipeSubCoolingBeg As Integer = 96
    Public Const PipeSubCoolingEnd As Integer = 97
    Public Const PipeSoundSpeed As Integer = 98
    Public Const PipeSolverLengthSensitivity As Integer = 99
    Public Const PipeElevationBegin As Integer = 100
    Public Const PipeElevationEnd As Integer = 101
    Public Const PipeDesignFactorSolverReduction As Integer = 102
    Public Const PipeDesignFactorPressureLoss As Integer = 103
    Public Const PipeDesignFactorHeatTransfer As Integer = 104
    Public Const PipeSpecificVolume As Integer = 105
    Public Const PipeSpecificVolumeEnd As Integer = 106
    Public Const PipeSpecificVolumeMid As Integer = 107
    Public Const PipeFlowAccPipe As Integer = 108
    Public Const PipeMassAccPipe As Integer = 109
    Public Const PipeModelStatus As Integer = 110
    Public Const PipeSolutionStatus As Integer = 111
    Public Const PipeSpecialCondition As Integer = 112
    Public Const PipeReynoldsHedstromBingham As Integer = 113
    Public Const PipeAmbientPressureDropBegin As Integer = 114
    Public Const PipeAmbientPressureDropEnd As Integer = 115
    ''' <summary>
    ''' 116 is the highest pipe ID passed to AddParam, so COMPDATA.MAX_OUTPUT_PARAMS must be at
    ''' least 116 for the pipe table to be filled.
    ''' </summary>
    Public Const PipeTempMidLiquid As Integer = 116

    ''' <summary>The "on" value of the output options.</summary>
    Public Const OUTPUT_YES As Integer = 1

    ''' <summary>For each object type (0 pipes, 1 junctions) the parameter shown in each column.</summary>
    Public OutputParameterOrder(1) As List(Of Integer)

    ''' <summary>
    ''' Replaces slot ID with a fresh parameter whose control name equals its header text,
    ''' discarding whatever NewParams put there. ID must lie within 0..MAX_OUTPUT_PARAMS. TextOnly
    ''' marks a column that ExportTable never fetches numbers for.
    ''' </summary>
    Private Sub AddParam(ByVal Params() As COMPDATA.COutputParam, ByVal ID As Integer, ByVal Name As String, ByVal UnitType As Integer, Optional ByVal TextOnly As Boolean = False)
        Params(ID) = New COMPDATA.COutputParam With {.Name = Name, .UnitType = UnitType, .TextOnlyOutput = TextOnly, .OutputCtrlName = Name}
    End Sub

    ''' <summary>
    ''' Builds a table of MAX_OUTPUT_PARAMS + 1 entries, index 0 included. Every slot starts as a
    ''' placeholder named after Prefix and its index, e.g. "Pipe Parameter 7". A lookup of an ID
    ''' that AddParam never set therefore gets a named object rather than Nothing.
    ''' </summary>
    Private Function NewParams(ByVal Prefix As String) As COMPDATA.COutputParam()
        Dim Params(COMPDATA.MAX_OUTPUT_PARAMS) As COMPDATA.COutputParam
        For i As Integer = 0 To COMPDATA.MAX_OUTPUT_PARAMS
            Params(i) = New COMPDATA.COutputParam With {.Name = Prefix & " " & i, .OutputCtrlName = Prefix & " " & i}
        Next
        ' The same Prefix is used for the steady and transient tables of one kind, so their
        ' placeholder names match.
        Return Params
    End Function

    ''' <summary>
    ''' Creates the output parameters of every table and the empty parameter lists of a new model;
    ''' the lists fill as parameters are chosen.
    ''' </summary>
    Public Sub SetUpOutputParamObjects()
        ' Both lists start empty here; SetDefaultOutputParameters later replaces them with lists
        ' built from the display order.
        For ObjType As Integer = 0 To 1
            OutputParameterOrder(ObjType) = New List(Of Integer)
        Next
        ' Every table is created before the AddParam calls below, which overwrite single slots.
        ' Calling NewParams after them would reset the named entries to placeholders.
        ' PipeHTOutputParams and the compressor, heat exchanger, slurry and transient valve and
        ' tank tables get no named entries in this method.
        COMPDATA.PipeOutputParams = NewParams("Pipe Parameter")
        COMPDATA.JctOutputParams = NewParams("Junction Parameter")
        COMPDATA.PipeHTOutputParams = NewParams("Heat Transfer Parameter")
        COMPDATA.PipeOptOutputParams = NewParams("Sizing Parameter")
        COMPDATA.JctTransOutputParams = NewParams("Junction Parameter")
        COMPDATA.PumpSumOutputParams = NewParams("Compressor Parameter")
        COMPDATA.PumpTransSumOutputParams = NewParams("Compressor Parameter")
        COMPDATA.ValveSumOutputParams = NewParams("Valve Parameter")
        COMPDATA.ValveTransSumOutputParams = NewParams("Valve Parameter")
        COMPDATA.HexSumOutputParams = NewParams("Heat Exchanger Parameter")
        COMPDATA.HexTransSumOutputParams = NewParams("Heat Exchanger Parameter")
        COMPDATA.TankSumOutputParams = NewParams("Tank Parameter")
        COMPDATA.TankTransSumOutputParams = NewParams("Tank Parameter")
        COMPDATA.SlurryOutputParams = NewParams("Slurry Parameter")
        COMPDATA.SlurryTransOutputParams = NewParams("Slurry Parameter")
        COMPDATA.PipeInternalParams = NewParams("Pipe Station Parameter")

        ' Pipe IDs 1 to 116 are filled without gaps. The last argument is stored unchanged in
        ' UnitType, so a header and its unit family must be changed together.
        AddParam(COMPDATA.PipeOutputParams, 1, "Vol. Flow Rate Inlet", 4)
        AddParam(COMPDATA.PipeOutputParams, 2, "Vol. Flow Rate Outlet", 4)
        AddParam(COMPDATA.PipeOutputParams, 3, "Vol. Flow Rate Average", 4)
        AddParam(COMPDATA.PipeOutputParams, 4, "Mass Flow Rate", 5)
        AddParam(COMPDATA.PipeOutputParams, 5, "Velocity Inlet", 3)
        AddParam(COMPDATA.PipeOutputParams, 6, "Velocity Outlet", 3)
        AddParam(COMPDATA.PipeOutputParams, 7, "Velocity Average", 3)
        AddParam(COMPDATA.PipeOutputParams, 8, "P Static Inlet", 6)
        AddParam(COMPDATA.PipeOutputParams, 9, "P Static Outlet", 6)
        AddParam(COMPDATA.PipeOutputParams, 10, "P Static Min", 6)
        AddParam(COMPDATA.PipeOutputParams, 11, "P Stag. Inlet", 6)
        AddParam(COMPDATA.PipeOutputParams, 12, "P Stag. Outlet", 6)
        AddParam(COMPDATA.PipeOutputParams, 13, "P Static Max", 6)
        AddParam(COMPDATA.PipeOutputParams, 14, "P Static Average", 6)
        AddParam(COMPDATA.PipeOutputParams, 15, "P Stag. Average", 6)
        AddParam(COMPDATA.PipeOutputParams, 16, "P Static Average Gauge", 6)
        AddParam(COMPDATA.PipeOutputParams, 17, "P Stag. Average Gauge", 6)
        AddParam(COMPDATA.PipeOutputParams, 18, "dP Static Total", 11)
        AddParam(COMPDATA.PipeOutputParams, 19, "Max Specific Flow", 6)
        AddParam(COMPDATA.PipeOutputParams, 20, "Min Specific Flow", 6)
        AddParam(COMPDATA.PipeOutputParams, 21, "Auto Detect Specific Flow", 6)
        AddParam(COMPDATA.PipeOutputParams, 22, "Specific Flow", 6)
        AddParam(COMPDATA.PipeOutputParams, 23, "Friction", 11)
        AddParam(COMPDATA.PipeOutputParams, 24, "dP Stag. Total", 11)
        AddParam(COMPDATA.PipeOutputParams, 25, "Slope", 31)
        AddParam(COMPDATA.PipeOutputParams, 26, "Hydraulic Grade Cont", 31)
        AddParam(COMPDATA.PipeOutputParams, 27, "Hydraulic Grade Max", 31)
        AddParam(COMPDATA.PipeOutputParams, 28, "T Static Inlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 29, "T Static Outlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 30, "T Static Average", 7)
        AddParam(COMPDATA.PipeOutputParams, 31, "T Static Min", 7)
        AddParam(COMPDATA.PipeOutputParams, 32, "T Static Min Static", 7)
        AddParam(COMPDATA.PipeOutputParams, 33, "Heat Loss Inlet", 21)
        AddParam(COMPDATA.PipeOutputParams, 34, "Heat Loss Average", 21)
        AddParam(COMPDATA.PipeOutputParams, 35, "T Stag. Inlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 36, "T Stag. Outlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 37, "T Stag. Average", 7)
        AddParam(COMPDATA.PipeOutputParams, 38, "Heat Loss Outlet", 21)
        AddParam(COMPDATA.PipeOutputParams, 39, "dH Inlet", 21)
        AddParam(COMPDATA.PipeOutputParams, 40, "dH Outlet", 21)
        AddParam(COMPDATA.PipeOutputParams, 41, "dH Continuous", 21)
        AddParam(COMPDATA.PipeOutputParams, 42, "dH Difference", 21)
        AddParam(COMPDATA.PipeOutputParams, 43, "Density Inlet", 8)
        AddParam(COMPDATA.PipeOutputParams, 44, "Density Outlet", 8)
        AddParam(COMPDATA.PipeOutputParams, 45, "Density Average", 8)
        AddParam(COMPDATA.PipeOutputParams, 46, "Density Inlet Tot", 8)
        AddParam(COMPDATA.PipeOutputParams, 47, "Density Outlet Tot", 8)
        AddParam(COMPDATA.PipeOutputParams, 48, "Density Average Tot", 8)
        AddParam(COMPDATA.PipeOutputParams, 49, "Viscosity Inlet", 9)
        AddParam(COMPDATA.PipeOutputParams, 50, "Viscosity Outlet", 9)
        AddParam(COMPDATA.PipeOutputParams, 51, "Viscosity Average", 9)
        AddParam(COMPDATA.PipeOutputParams, 52, "Thermal Cond Inlet", 12)
        AddParam(COMPDATA.PipeOutputParams, 53, "Thermal Cond Outlet", 12)
        AddParam(COMPDATA.PipeOutputParams, 54, "Thermal Cond Average", 12)
        AddParam(COMPDATA.PipeOutputParams, 55, "Cp Inlet", 17)
        AddParam(COMPDATA.PipeOutputParams, 56, "Cp Outlet", 17)
        AddParam(COMPDATA.PipeOutputParams, 57, "Cp Average", 17)
        AddParam(COMPDATA.PipeOutputParams, 58, "Heat Flux", 26)
        AddParam(COMPDATA.PipeOutputParams, 59, "T Pipe Wall Inlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 60, "T Pipe Wall Outlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 61, "T Pipe Wall Average", 7)
        AddParam(COMPDATA.PipeOutputParams, 62, "T Pipe Wall Inlet Code", 7)
        AddParam(COMPDATA.PipeOutputParams, 63, "T Pipe Wall Outlet Code", 7)
        AddParam(COMPDATA.PipeOutputParams, 64, "T Pipe Wall Average Code", 7)
        AddParam(COMPDATA.PipeOutputParams, 65, "Speed Of Sound Inlet", 3)
        AddParam(COMPDATA.PipeOutputParams, 66, "Speed Of Sound Outlet", 3)
        AddParam(COMPDATA.PipeOutputParams, 67, "Speed Of Sound Average", 3)
        AddParam(COMPDATA.PipeOutputParams, 68, "Overall HT Coefficient", 27)
        AddParam(COMPDATA.PipeOutputParams, 69, "Heat Rate", 25)
        AddParam(COMPDATA.PipeOutputParams, 70, "U Wetted", 27)
        ' The Mach, Reynolds, Z, Cp/Cv and factor rows all pass -1 as their unit family.
        AddParam(COMPDATA.PipeOutputParams, 71, "Mach # Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 72, "Mach # Outlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 73, "Mach # Average", -1)
        AddParam(COMPDATA.PipeOutputParams, 74, "Fanning Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 75, "Reynolds # Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 76, "Reynolds # Outlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 77, "Reynolds # Average", -1)
        AddParam(COMPDATA.PipeOutputParams, 78, "Heat Add Inlet", 25)
        AddParam(COMPDATA.PipeOutputParams, 79, "Heat Add Outlet", 25)
        AddParam(COMPDATA.PipeOutputParams, 80, "Z Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 81, "Z Outlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 82, "Z Average", -1)
        AddParam(COMPDATA.PipeOutputParams, 83, "Cp/Cv Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 84, "Cp/Cv Outlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 85, "Cp/Cv Average", -1)
        AddParam(COMPDATA.PipeOutputParams, 86, "Friction Factor Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 87, "K Factor", -1)
        AddParam(COMPDATA.PipeOutputParams, 88, "Friction and K Factor Inlet", -1)
        AddParam(COMPDATA.PipeOutputParams, 89, "Length", 0)
        AddParam(COMPDATA.PipeOutputParams, 90, "Hydraulic Diameter", 0)
        AddParam(COMPDATA.PipeOutputParams, 91, "Area", 1)
        AddParam(COMPDATA.PipeOutputParams, 92, "T Ambient", 7)
        AddParam(COMPDATA.PipeOutputParams, 93, "Cost Specific Flow", 20)
        AddParam(COMPDATA.PipeOutputParams, 94, "Saturation Liquid Temperature Inlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 95, "Saturation Liquid Temperature Outlet", 7)
        AddParam(COMPDATA.PipeOutputParams, 96, "Sub Cooling Inlet", 28)
        AddParam(COMPDATA.PipeOutputParams, 97, "Sub Cooling Outlet", 28)
        AddParam(COMPDATA.PipeOutputParams, 98, "Sound Travel Time", 13)
        AddParam(COMPDATA.PipeOutputParams, 99, "Solver Length Sensitivity", 0)
        AddParam(COMPDATA.PipeOutputParams, 100, "Elevation Inlet", 0)
        AddParam(COMPDATA.PipeOutputParams, 101, "Elevation Outlet", 0)
        AddParam(COMPDATA.PipeOutputParams, 102, "Design Factor Solver Reduction", -1)
        AddParam(COMPDATA.PipeOutputParams, 103, "Design Factor Pressure Loss", -1)
        AddParam(COMPDATA.PipeOutputParams, 104, "Design Factor Heat Transfer", -1)
        AddParam(COMPDATA.PipeOutputParams, 105, "Specific Volume Inlet", 29)
        AddParam(COMPDATA.PipeOutputParams, 106, "Specific Volume Outlet", 29)
        AddParam(COMPDATA.PipeOutputParams, 107, "Specific Volume Average", 29)
        AddParam(COMPDATA.PipeOutputParams, 108, "Volume Accumulated", 2)
        AddParam(COMPDATA.PipeOutputParams, 109, "Mass Accumulated", 30)
        ' Status, Solution Status and Special Condition are text-only, so ExportTable skips
        ' fetching values for them and writes an empty quoted cell.
        AddParam(COMPDATA.PipeOutputParams, 110, "Status", -1, True)
        AddParam(COMPDATA.PipeOutputParams, 111, "Solution Status", -1, True)
        AddParam(COMPDATA.PipeOutputParams, 112, "Special Condition", -1, True)
        AddParam(COMPDATA.PipeOutputParams, 113, "Reynolds # Hedstrom-Bingham", -1)
        AddParam(COMPDATA.PipeOutputParams, 114, "P Ambient Change Inlet", 11)
        AddParam(COMPDATA.PipeOutputParams, 115, "P Ambient Change Outlet", 11)
        AddParam(COMPDATA.PipeOutputParams, 116, "T Liquid Average", -1)

        ' The junction table passes named UnitsTypeEnum values for most rows, with bare numbers
        ' only for density, velocity, mass and volume. Its IDs are sparse: 7 to 11, 22 to 26, 31
        ' to 33, 37, 39 to 42 and 44 stay placeholders.
        AddParam(COMPDATA.JctOutputParams, 1, "P Static Inlet", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 2, "P Static Outlet", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 3, "P Stag. Inlet", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 4, "P Stag. Outlet", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 5, "dP Static Total", COMPDATA.UnitsTypeEnum.dpunits)
        AddParam(COMPDATA.JctOutputParams, 6, "dP Stag. Total", COMPDATA.UnitsTypeEnum.dpunits)
        AddParam(COMPDATA.JctOutputParams, 12, "T Static Inlet", COMPDATA.UnitsTypeEnum.tempunits)
        AddParam(COMPDATA.JctOutputParams, 13, "T Static Outlet", COMPDATA.UnitsTypeEnum.tempunits)
        AddParam(COMPDATA.JctOutputParams, 14, "T Stag. Inlet", COMPDATA.UnitsTypeEnum.tempunits)
        AddParam(COMPDATA.JctOutputParams, 15, "T Stag. Outlet", COMPDATA.UnitsTypeEnum.tempunits)
        AddParam(COMPDATA.JctOutputParams, 16, "T Static Inlet/Outlet", COMPDATA.UnitsTypeEnum.tempunits)
        AddParam(COMPDATA.JctOutputParams, 17, "H Static Inlet", COMPDATA.UnitsTypeEnum.enthalpyunits)
        AddParam(COMPDATA.JctOutputParams, 18, "H Static Outlet", COMPDATA.UnitsTypeEnum.enthalpyunits)
        AddParam(COMPDATA.JctOutputParams, 19, "H Stag. Inlet", COMPDATA.UnitsTypeEnum.enthalpyunits)
        AddParam(COMPDATA.JctOutputParams, 20, "H Stag. Outlet", COMPDATA.UnitsTypeEnum.enthalpyunits)
        AddParam(COMPDATA.JctOutputParams, 21, "dH", COMPDATA.UnitsTypeEnum.enthalpyunits)
        AddParam(COMPDATA.JctOutputParams, 27, "Net Mass Flow", COMPDATA.UnitsTypeEnum.massflowunits)
        AddParam(COMPDATA.JctOutputParams, 28, "Net Vol. Flow", COMPDATA.UnitsTypeEnum.volflowunits)
        AddParam(COMPDATA.JctOutputParams, 29, "Mass Flow Rate Thru Jct", COMPDATA.UnitsTypeEnum.massflowunits)
        AddParam(COMPDATA.JctOutputParams, 30, "Vol. Flow Rate Thru Jct", COMPDATA.UnitsTypeEnum.volflowunits)
        AddParam(COMPDATA.JctOutputParams, 34, "Sonic Area", COMPDATA.UnitsTypeEnum.areaunits)
        AddParam(COMPDATA.JctOutputParams, 35, "Heat Transfer Rate", COMPDATA.UnitsTypeEnum.heatrateunits)
        AddParam(COMPDATA.JctOutputParams, 36, "Elevation Inlet", COMPDATA.UnitsTypeEnum.lengthunits)
        ' Slot 38 is also enumJctParamList.Jct_Loss_Total and effIndexEnum.FRICFAC/ToFF, so
        ' renaming it changes what those members show.
        AddParam(COMPDATA.JctOutputParams, 38, "K Factor Final", -1)
        AddParam(COMPDATA.JctOutputParams, 43, "Cost", COMPDATA.UnitsTypeEnum.costunits)
        AddParam(COMPDATA.JctOutputParams, 45, "P Static Restriction", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 46, "T Static Restriction", COMPDATA.UnitsTypeEnum.tempunits)
        AddParam(COMPDATA.JctOutputParams, 47, "H Restriction", COMPDATA.UnitsTypeEnum.enthalpyunits)
        AddParam(COMPDATA.JctOutputParams, 48, "Density Restriction", 8)
        AddParam(COMPDATA.JctOutputParams, 49, "Velocity Restriction", 3)
        AddParam(COMPDATA.JctOutputParams, 50, "Mach # Restriction", -1)
        AddParam(COMPDATA.JctOutputParams, 51, "Elevation Outlet", COMPDATA.UnitsTypeEnum.lengthunits)
        AddParam(COMPDATA.JctOutputParams, 52, "dP Friction", COMPDATA.UnitsTypeEnum.dpunits)
        AddParam(COMPDATA.JctOutputParams, 53, "Restriction Variable 10", -1)
        AddParam(COMPDATA.JctOutputParams, 54, "Design Factor", -1)
        AddParam(COMPDATA.JctOutputParams, 55, "Mass Accumulated", 30)
        AddParam(COMPDATA.JctOutputParams, 56, "Volume Accumulated", 2)
        AddParam(COMPDATA.JctOutputParams, 57, "Mass Thru Jct", 30)
        AddParam(COMPDATA.JctOutputParams, 58, "Volume Thru Jct", 2)
        ' Slots 59 to 63 are text-only; 59 is the slot effIndexEnum.modelstatus points at.
        AddParam(COMPDATA.JctOutputParams, 59, "Status", -1, True)
        AddParam(COMPDATA.JctOutputParams, 60, "Solution Status", -1, True)
        AddParam(COMPDATA.JctOutputParams, 61, "Special Condition", -1, True)
        AddParam(COMPDATA.JctOutputParams, 62, "Junction State", -1, True)
        AddParam(COMPDATA.JctOutputParams, 63, "Control Valve Type", -1, True)
        AddParam(COMPDATA.JctOutputParams, 64, "P Ambient Inlet", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 65, "P Ambient Outlet", COMPDATA.UnitsTypeEnum.presoutunits)
        AddParam(COMPDATA.JctOutputParams, 66, "K Factor", -1)
        AddParam(COMPDATA.JctOutputParams, 67, "Composition Analysis", -1, True)
        AddParam(COMPDATA.JctOutputParams, 68, "Composition Inlet", -1, True)
        AddParam(COMPDATA.JctOutputParams, 69, "Composition Outlet", -1, True)
        ' These IDs come from effIndexEnum, so that enum and these headers must stay in step.
        AddParam(COMPDATA.JctOutputParams, effIndexEnum.jctType, "Junction Type", -1, True)
        AddParam(COMPDATA.JctOutputParams, effIndexEnum.BrCon, "Connected Pipes", -1, True)
        AddParam(COMPDATA.JctOutputParams, effIndexEnum.NameIndex, "Name", -1, True)
        AddParam(COMPDATA.JctOutputParams, effIndexEnum.jctstatusindex, "Junction Status", -1, True)
        AddParam(COMPDATA.JctOutputParams, effIndexEnum.jctControldiscIndex, "Design Case", -1, True)
        AddParam(COMPDATA.JctOutputParams, effIndexEnum.jctLinking, "Linking", -1, True)
        ' The loop runs over a one-element array and so fills only JctTransOutputParams. Every
        ' slot from 0 to MAX_OUTPUT_PARAMS, placeholders included, takes the steady junction
        ' table's entry, giving both junction tables the same headers and units. This block must
        ' follow the junction AddParam calls, or it would copy placeholders.
        For Each p As COMPDATA.COutputParam() In {COMPDATA.JctTransOutputParams}
            For i As Integer = 0 To COMPDATA.MAX_OUTPUT_PARAMS
                p(i) = COMPDATA.JctOutputParams(i)
            Next
        Next
        ' The sized and continuous diameters and the duct widths and heights all use the diameter
        ' unit family; only area and cost differ.
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeDiameter, "Sized Diameter", COMPDATA.UnitsTypeEnum.diamunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeContinuousDia, "Continuous Diameter", COMPDATA.UnitsTypeEnum.diamunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeArea, "Sized Area", COMPDATA.UnitsTypeEnum.areaunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeDuctWidth, "Sized Duct Width", COMPDATA.UnitsTypeEnum.diamunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeContinuousDuctWidth, "Continuous Duct Width", COMPDATA.UnitsTypeEnum.diamunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeDuctHeight, "Sized Duct Height", COMPDATA.UnitsTypeEnum.diamunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeContinuousDuctHeight, "Continuous Duct Height", COMPDATA.UnitsTypeEnum.diamunits)
        AddParam(COMPDATA.PipeOptOutputParams, OutParamTypeEnum.paramOptPipeCost, "Cost", COMPDATA.UnitsTypeEnum.costunits)
        ' The axial point parameters shown by default (their IDs as GetPipeInternalVars reads them)
        AddParam(COMPDATA.PipeInternalParams, 1, "Length", 0)
        ' Slots 6 and 7 of the axial point table keep their placeholders; only IDs 1 to 5, 8 and 9
        ' get headers.
        AddParam(COMPDATA.PipeInternalParams, 2, "T Static", 7)
        AddParam(COMPDATA.PipeInternalParams, 3, "T Stag.", 7)
        AddParam(COMPDATA.PipeInternalParams, 4, "P Static", 6)
        AddParam(COMPDATA.PipeInternalParams, 5, "P Stag.", 6)
        AddParam(COMPDATA.PipeInternalParams, 8, "Mach #", -1)
        AddParam(COMPDATA.PipeInternalParams, 9, "Velocity", 3)
        ' The valve and tank summary parameters shown by default (their IDs as GetValveSumOutputVars
        ' and GetTankSumOutputVars read them)
        AddParam(COMPDATA.ValveSumOutputParams, 1, "Mass Flow Rate", 5)
        ' Valve slot 3 is left as a placeholder.
        AddParam(COMPDATA.ValveSumOutputParams, 2, "dP Stag. Total", 11)
        AddParam(COMPDATA.ValveSumOutputParams, 4, "P Static Inlet", 6)
        AddParam(COMPDATA.ValveSumOutputParams, 5, "P Static Outlet", 6)
        ' The tank IDs are added out of numeric order, which does not matter because only the
        ' index decides the slot.
        AddParam(COMPDATA.TankSumOutputParams, 5, "Pressure", 6)
        AddParam(COMPDATA.TankSumOutputParams, 13, "Temperature", 7)
        AddParam(COMPDATA.TankSumOutputParams, 10, "Net Mass Flow", 5)
    End Sub

    ''' <summary>Adapts the slurry parameters to the slurry settings; slurry flow is not modelled here, so they stay as they are.</summary>
    Public Sub ChangeSlurryOutputParameters(ByVal Params() As COMPDATA.COutputParam)
    End Sub

    ''' <summary>The pipe, junction, axial point, valve summary and tank summary tables a new model shows.</summary>
    Public Sub SetDefaultOutputParameters()
        ' Each SetDisplayOrder call receives a display array, its used-count, the parameter table
        ' and the IDs in column order. The loops below read columns 1 to NumPipeParamsUsed and
        ' NumJctParamsUsed, so they rely on these calls having filled both. Every ID listed must
        ' be a slot AddParam named, or its column would carry a placeholder header.
        With COMPDATA.OutputData
            .SetDisplayOrder(.DisplayOrderPipe, .NumPipeParamsUsed, COMPDATA.PipeOutputParams,
                {PipeFlowMass, PipeFlow, PipeVelocity, PipeVelocityEnd, PipeMaxPressure, PipeMaxPressureMid, PipeMinPressure, PipeMinPressureMid,
                 PipeMaxPressureDrop, PipeTempBeg, PipeTempEnd, PipeMachNumberBegin, PipeMachNumberEnd})
            ' By the junction table, these columns are P Stag. Inlet, P Static Inlet, T Stag.
            ' Inlet and Mass Flow Rate Thru Jct, in that order.
            .SetDisplayOrder(.DisplayOrderJct, .NumJctParamsUsed, COMPDATA.JctOutputParams, {3, 1, 14, 29})
            ' Axial point columns, in order: Length, P Static, P Stag., T Static, T Stag.,
            ' Velocity, Mach #.
            .SetDisplayOrder(.DisplayOrderPipeInternal, .NumPipeInternalParamsUsed, COMPDATA.PipeInternalParams, {1, 4, 5, 2, 3, 9, 8})
            ' Valve columns: Mass Flow Rate, dP Stag. Total, P Static Inlet, P Static Outlet.
            .SetDisplayOrder(.DisplayOrderValveSum, .NumValveSumParamsUsed, COMPDATA.ValveSumOutputParams, {1, 2, 4, 5})
            ' Tank columns: Pressure (5), Temperature (13), Net Mass Flow (10).
            .SetDisplayOrder(.DisplayOrderTankSum, .NumTankSumParamsUsed, COMPDATA.TankSumOutputParams, {5, 13, 10})
            ' Fresh lists replace the old ones. List position k holds the ParamID of display
            ' column k + 1, because display columns start at 1. Only pipes and junctions get a
            ' list, and GetOutputParameterOrder reads the display arrays rather than these lists.
            OutputParameterOrder(0) = New List(Of Integer)
            OutputParameterOrder(1) = New List(Of Integer)
            ' Copies the pipe ParamIDs in column order; with the defaults the list holds 13 IDs,
            ' starting with PipeFlowMass.
            For i As Integer = 1 To .NumPipeParamsUsed
                OutputParameterOrder(0).Add(.DisplayOrderPipe(i).ParamID)
            Next
            ' The junction list becomes {3, 1, 14, 29} with the defaults.
            For i As Integer = 1 To .NumJctParamsUsed
                OutputParameterOrder(1).Add(.DisplayOrderJct(i).ParamID)
            Next
        End With
    End Sub

    ''' <summary>The column (from 1) of parameter ParamID in the pipe (0) or junction (1) table, 0 when not shown.</summary>
    Public Function GetOutputParameterOrder(ByVal ObjType As Integer, ByVal ParamID As Integer) As Integer
        ' Points at the display array and used-count of the chosen table, so a single loop serves
        ' both tables.
        Dim Items() As COMPDATA.COutputDisplayItem
        Dim NumUsed As Integer
        ' Any ObjType other than the junction value falls through to the pipe table, so an unknown
        ' type is answered from the pipe columns.
        If ObjType = COMPDATA.objtypesEnum.objtypeJct Then
            Items = COMPDATA.OutputData.DisplayOrderJct : NumUsed = COMPDATA.OutputData.NumJctParamsUsed
        Else
            Items = COMPDATA.OutputData.DisplayOrderPipe : NumUsed = COMPDATA.OutputData.NumPipeParamsUsed
        End If
        ' Scans the used columns linearly from 1, and the first match wins if an ID repeats. With
        ' the defaults, junction ParamID 14 returns 3 and ParamID 5 returns 0.
        For i As Integer = 1 To NumUsed
            If Items(i).ParamID = ParamID Then Return i
        Next
        Return 0
    End Function

    Public Function IsPipeOutputParameterUsed(ByVal ParamID As Integer) As Boolean
        ' A result of 0 means not shown, so any positive column counts as used.
        Return GetOutputParameterOrder(COMPDATA.objtypesEnum.objtypePipe, ParamID) > 0
    End Function

    Public Function IsJctOutputParameterUsed(ByVal ParamID As Integer) As Boolean
        ' Same test against the junction display order.
        Return GetOutputParameterOrder(COMPDATA.objtypesEnum.objtypeJct, ParamID) > 0
    End Function

    ''' <summary>The units parameter ParamID is shown in (its preferred units when not shown).</summary>
    Public Function GetOutputUnitsForType(ByVal ObjType As Integer, ByVal ParamID As Integer) As String
        ' A shown column answers with the units set on that column, so reported units always match
        ' the table's display. A ParamID outside 0..MAX_OUTPUT_PARAMS raises on the array access
        ' further down.
        Dim Col As Integer = GetOutputParameterOrder(ObjType, ParamID)
        If ObjType = COMPDATA.objtypesEnum.objtypeJct Then
            If Col > 0 Then Return COMPDATA.OutputData.DisplayOrderJct(Col).OutputDisplayUnits
            ' A hidden junction parameter answers with its table entry's DefaultUnits.
            Return COMPDATA.JctOutputParams(ParamID).DefaultUnits
        End If
        If Col > 0 Then Return COMPDATA.OutputData.DisplayOrderPipe(Col).OutputDisplayUnits
        ' The pipe branch mirrors the junction one, and every non-junction ObjType lands here.
        Return COMPDATA.PipeOutputParams(ParamID).DefaultUnits
    End Function

    ''' <summary>True when the solve carries temperatures (a gas always has them, unless the energy balance is off) or any pipe exchanges heat with its surroundings.</summary>
    Public Function IsHeatTransferModeled() As Boolean
        ' With the energy balance on, the pipe settings are not checked at all.
        If COMPDATA.SolutionData.EnergyBalance Then Return True
        If PipeObj Is Nothing Then Return False
        ' Starts at index 1 and passes over empty slots; a nonzero HeatTransferModel on a single
        ' pipe is enough. An array with no slots above 0 yields False.
        For i As Integer = 1 To UBound(PipeObj)
            If PipeObj(i) IsNot Nothing AndAlso PipeObj(i).HeatTransferModel <> 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>The output time step nearest to Time (seconds); RoundDown takes the step at or before it.</summary>
    Public Function GetNearestTimeStep(ByVal Time As Double, ByVal RoundDown As Boolean) As Integer
        With COMPDATA.TransientControl
            ' Guards the division below against a zero or negative step; such settings always
            ' answer step 0.
            If .TimeStepSeconds <= 0 Then Return 0
            ' One output step spans TimeStepSeconds times Frequency, with a Frequency below 1
            ' treated as 1. Example: start 0, step 0.5 s, Frequency 2 and Time 3.1 give 3.1 / 1.0
            ' = 3.1 output steps.
            Dim StepsDone As Double = (Time - .StartTimeSeconds) / (.TimeStepSeconds * Math.Max(.Frequency, 1))
            ' Floor gets a 1e-6 allowance so that a quotient such as 2.9999999, from
            ' floating-point error, still counts as step 3. Otherwise Math.Round rounds halves to
            ' even, so 2.5 gives 2 and 3.5 gives 4.
            Dim n As Integer = CInt(If(RoundDown, Math.Floor(StepsDone + 0.000001), Math.Round(StepsDone)))
            ' Clamps the result to 0 for times before the start and to TotalTimeSteps \ Frequency
            ' (integer division) at the top. For example, 10 steps at Frequency 3 allow at most
            ' step 3.
            Return Math.Max(0, Math.Min(n, .TotalTimeSteps \ Math.Max(.Frequency, 1)))
        End With
    End Function

    ''' <summary>The solution control settings used, for the general output list.</summary>
    Public Sub GeneralSolutionControlInfo(ByVal List1 As ListBox, ByVal FlowRelaxLowered As Double, ByVal FlowTolLowered As Double)
        With COMPDATA.SolutionData
            ' The leading blank item separates this block from what the list already holds; items
            ' are only appended, never cleared.
            List1.Items.Add("")
            List1.Items.Add("Solution Control:")
            List1.Items.Add("   Flow Relative Tolerance = " & ToSTR(.RelFlow))
            List1.Items.Add("   Pressure Relative Tolerance = " & ToSTR(.RelPressure))
            List1.Items.Add("   Temperature/Enthalpy Relative Tolerance = " & ToSTR(.RelTemperatureEnthalpy))
            List1.Items.Add("   Maximum Iterations = " & ToSTR(.MaxIterations))
            ' A value of 0 or less leaves the line out, so 0 means nothing to report.
            If FlowRelaxLowered > 0 Then List1.Items.Add("   Flow Relaxation Lowered To = " & ToSTR(FlowRelaxLowered))
            If FlowTolLowered > 0 Then List1.Items.Add("   Flow Tolerance Lowered To = " & ToSTR(FlowTolLowered))
        End With
    End Sub

    ''' <summary>The model's fluid, for the general output list.</summary>
    Public Sub GeneralFluidInfo_Arrow(ByVal List1 As ListBox)
        With COMPDATA.SystemData
            List1.Items.Add("")
            ' Writes one line per project fluid, starting at index 1; with no fluids, no fluid
            ' line appears.
            For i As Integer = 1 To .NumberOfProjectFluids
                List1.Items.Add("Fluid = " & .ProjectFluid(i).FluidName)
            Next
            ' A database source other than these three adds no property-data line.
            Select Case .DatabaseSource
                Case COMPDATA.DatabaseSourceEnum.PhysPropDB : List1.Items.Add("Fluid Property Data = Program fluid data")
                Case COMPDATA.DatabaseSourceEnum.AFTFluidPack : List1.Items.Add("Fluid Property Data = Mixture database")
                Case COMPDATA.DatabaseSourceEnum.ASMEDatabase : List1.Items.Add("Fluid Property Data = Steam tables")
            End Select
            ' The Z line appears only with the constant-Z state model, and the ratio line only
            ' with a fixed gamma.
            If .StateModel = COMPDATA.StateModelEnum.StateModelZConstant Then List1.Items.Add("Compressibility Factor (Z) = " & ToSTR(.CompressibilityFactorUser))
            If .GammaSource = COMPDATA.GammaSourceEnum.FixedGamma Then List1.Items.Add("Specific Heat Ratio = " & ToSTR(.GammaUser))
        End With
    End Sub

    ''' <summary>The model's physical constants, for the general output list.</summary>
    Public Sub GeneralSystemInfo(ByVal List1 As ListBox)
        With COMPDATA.SystemData
            ' Gravity is printed as a multiple of 32.17404 ft/sec2, so a stored 1.0 prints as
            ' 32.17404. Unlike the other blocks, this one adds no leading blank line.
            List1.Items.Add("Gravitational Acceleration = " & ToSTR(.Gravity * 32.17404) & " ft/sec2")
            List1.Items.Add("Atmospheric Pressure = " & ToSTR(.PAmbientPSIA) & " psia")
            ' Standard conditions print with the units stored next to each value, not converted.
            List1.Items.Add("Standard Conditions = " & ToSTR(.STPPressure) & " " & .STPPressureUnits & ", " & ToSTR(.STPTemperature) & " " & .STPTemperatureUnits)
        End With
    End Sub

    ''' <summary>Brings the Output window up to date once a run has filled it.</summary>
    Public Sub ArrangeFormOutput()
        ' Does nothing while the Output window object does not exist.
        If FORMOutput IsNot Nothing Then FORMOutput.ArrangeOutput()
    End Sub

    ''' <summary>
    ''' Writes the pipe and junction results as shown (parameters, order, units) to FileName:
    ''' values separated by Sep, texts between Quote.
    ''' </summary>
    Public Sub ExportOutput(ByVal FileName As String, ByVal Sep As String, ByVal Quote As String, ByVal Batch As Boolean)
        ' Writes pipes first, then a blank line, then junctions. WriteAllLines creates or
        ' overwrites FileName, so a previous export is replaced.
        Dim Lines As New List(Of String)
        ' Count is the upper bound of the object array, so rows run from 1 to UBound and slot 0 is
        ' never exported.
        ExportTable(Lines, "Pipes", UBound(PipeObj), COMPDATA.OutputData.DisplayOrderPipe, COMPDATA.OutputData.NumPipeParamsUsed, COMPDATA.PipeOutputParams, False, Sep, Quote)
        Lines.Add("")
        ' True selects the junction fetch and the "Jct" label inside ExportTable.
        ExportTable(Lines, "Junctions", UBound(JctObj), COMPDATA.OutputData.DisplayOrderJct, COMPDATA.OutputData.NumJctParamsUsed, COMPDATA.JctOutputParams, True, Sep, Quote)
        IO.File.WriteAllLines(FileName, Lines)
    End Sub

    Private Sub ExportTable(ByVal Lines As List(Of String), ByVal Title As String, ByVal Count As Integer, ByVal Items() As COMPDATA.COutputDisplayItem, ByVal NumUsed As Integer,
                            ByVal Params() As COMPDATA.COutputParam, ByVal Junctions As Boolean, ByVal Sep As String, ByVal Quote As String)
        ' The title line carries the table name between Quote marks.
        Lines.Add(Quote & Title & Quote)
        ' The header's first cell labels the object number column. Each following cell comes from
        ' HeaderSingle with the column's display units, so headers and values agree on units.
        Dim Header As String = Quote & If(Junctions, "Jct", "Pipe") & Quote
        For c As Integer = 1 To NumUsed
            Header = Header & Sep & Quote & Params(Items(c).ParamID).HeaderSingle(Items(c).OutputDisplayUnits) & Quote
        Next
        Lines.Add(Header)
        ' A jagged array indexed by column from 1, with slot 0 unused. A text-only column keeps
        ' Nothing, which the row loop turns into an empty quoted cell, so every row has as many
        ' cells as the header.
        Dim Values(NumUsed)() As Double
        For c As Integer = 1 To NumUsed
            ' Text-only columns are never fetched, so no numeric call sees their IDs.
            If Params(Items(c).ParamID).TextOnlyOutput Then Continue For
            ' Each numeric column gets Count + 1 slots and is filled by one call in the column's
            ' display units. The whole column is fetched at once, and rows are assembled
            ' afterwards.
            ReDim Values(c)(Count)
            If Junctions Then
                GetJctOutputVars(Values(c), Items(c).ParamID, Items(c).OutputDisplayUnits, 0)
            Else
                GetPipeOutputVars(Values(c), Items(c).ParamID, Items(c).OutputDisplayUnits, 0)
            End If
        Next
        For i As Integer = 1 To Count
            ' Each row starts with the object's Number, unquoted. Example with Sep "," and Quote a
            ' double quote: pipe 7 with one numeric and one text-only column writes 7, then its
            ' value, then "" (an empty quoted cell), separated by commas.
            Dim s As String = CStr(If(Junctions, JctObj(i).Number, PipeObj(i).Number))
            For c As Integer = 1 To NumUsed
                If Values(c) Is Nothing Then
                    ' Two Quote marks with nothing between them keep the cell count aligned with
                    ' the header.
                    s = s & Sep & Quote & Quote
                Else
                    ' Numbers are written through ToSTR without quotes.
                    s = s & Sep & ToSTR(Values(c)(i))
                End If
            Next
            ' One line per object, in array order rather than by Number.
            Lines.Add(s)
        Next
    End Sub

End Module
