''' <summary>
''' The model's settings objects and the user's preferences.
''' </summary>
Public Module COMPDATA

    ''' <summary>Object kinds. Pipe 0, junction 1; the junction kinds that count components use the junction type numbers.</summary>
    Public Enum objtypesEnum
        ''' <summary>
        ''' Several names in this enum share a value (Jct and JctBranch are 1, Both and Tank are 2,
        ''' PumpSummary and JctFlowKnown are 3, SlurryOutput and IsoVlv are 8, HEX and Hexa are 15,
        ''' CntlVlv and JctControlValve are 9, JctPump and Pump are 17), so a Select Case on the
        ''' value cannot tell such pairs apart and the first matching Case wins.
        ''' </summary>
        objtypePipe = 0
        objtypeJct = 1
        objtypeBoth = 2
        objtypePumpSummary = 3
        objtypeValveSummary = 4
        objtypeHexSummary = 5
        objtypeTankSummary = 6
        objtypePipeOptOutput = 7
        objtypeSlurryOutput = 8
        objtypeHEX = 15
        objtypeHexa = 15
        objtypeJctBranch = 1
        objtypeTank = 2
        objtypeJctFlowKnown = 3
        ' The valve-summary output that ChkControlValveRange reads as the valve's open fraction
        objtypeValve = OutputDataTypeEnum.outDataDavg
        objtypeIsoVlv = 8
        objtypeCntlVlv = 9
        objtypeCV = 10
        objtypeJctControlValve = 9
        objtypeGasAccum = 12
        objtypeJctPump = 17
        objtypePump = 17
        objtypeSafetyVent = 21
        objtypeJctBalance = 30
    End Enum

    ''' <summary>Fluid property sources: 1 the program's own fluid data (curve fits and tables), 2 the mixture database, 4 steam.</summary>
    Public Enum DatabaseSourceEnum
        ''' <summary>
        ''' Each value has two or three names (1, 2 and 4), and DatabaseEnum below uses the same
        ''' three numbers, so a value converts between the two enums without changing its meaning.
        ''' </summary>
        PhysPropDB = 1
        DatabaseCustom = 1
        AFTFluidPack = 2
        DatabaseChempak = 2
        ProcessModelPros = 2
        ASMEDatabase = 4
    End Enum

    ''' <summary>The same property sources under the names the fluid code uses.</summary>
    Public Enum DatabaseEnum
        ArrowInternal = 1
        USE_USER_DEFINED = 1
        Chempak = 2
        USE_AFT_STANDARD = 2
        XSTEAM = 4
        USE_COST180 = 4
    End Enum

    ''' <summary>Mixture databases read through the mixture library.</summary>
    Public Enum DBRead
        ''' <summary>
        ''' Neither member is 0, so an Integer field left at its default 0 matches no member of this
        ''' enum.
        ''' </summary>
        dbExternal = 2
        dbSQLServer = 3
    End Enum

    Public Enum scaletableEnum
        scaletablePower = 1
        scaletableCv = 2
    End Enum

    Public Enum AmbientPressureVariationEnum
        ConstantPressure = 0
        SubZeroDensity = 1
        UseTable = 2
    End Enum

    Public Enum GammaSourceEnum
        CalculatedGamma = 0
        FixedGamma = 1
    End Enum

    Public Enum StateModelEnum
        StateModelIdealGas = 0
        StateModelZConstant = 1
        StateModelRedlichKwong = 2
        StateModelThreeParameter = 3
        StateModelTable = 4
    End Enum

    Public Enum EnthalpyModelEnum
        EnthalpyModelReference = 0
        EnthalpyModelGeneralized = 1
        EnthalpyModelTable = 2
    End Enum

    Public Enum ViscosityModelEnum
        UseFluidData = 0
        UseNSL = 5
    End Enum

    Public Enum unitstyleEnum
        unitstyleFractionalUnits = 0
        unitstyleWholeUnits = 1
    End Enum

    Public Enum MultiScenDisplayEnum
        ShowSingleScenOnly = 0
        ShowMultiScen = 1
    End Enum

    Public Enum enumMultiScenarioOutput
        multiscenoutNone = 0
        multiscenoutList = 1
        multiscenoutDotPlot = 2
    End Enum

    Public Enum enumHexDetailOutput
        hexdetailoutNone = 0
        ''' <summary>
        ''' All is -1, the number Visual Basic gives True as an Integer, so a switch stored as -1
        ''' reads as all; COutputData.HexDetail starts at -1.
        ''' </summary>
        hexdetailoutAll = -1
    End Enum

    Public Enum MultiScenErrorEnum
        multiscenerrorNone = 0
        multiscenerrorNoOutputFile = 1
        multiscenerrorXTSSteps = 2
        multiscenerrorXTSFrequency = 3
        multiscenerrorXTSStartTime = 4
        multiscenerrorXTSDeltaTime = 5
    End Enum

    ''' <summary>Indexes of ParameterData.PreferredUnits.</summary>
    Public Enum UnitsTypeEnum
        ''' <summary>
        ''' Only some families have names here; CParameterData.New also fills numbered slots
        ''' directly (2, 3, 8, 9, 12, 13 and 26 to 31), and those numbers must stay the same as this
        ''' list.
        ''' </summary>
        lengthunits = 0
        areaunits = 1
        volflowunits = 4
        massflowunits = 5
        presoutunits = 6
        tempunits = 7
        diamunits = 10
        dpunits = 11
        cpunits = 17
        costunits = 20
        enthalpyunits = 21
        heatrateunits = 25
    End Enum

    ''' <summary>Kinds of goal seek and sizing parameters.</summary>
    Public Enum ptypesEnum
        ptypeNone = 0
        ptypeFlow = 1
        ptypePressure = 2
        ptypeTemperature = 3
        ptypeEnergy = 4
    End Enum

    Public Enum DBCategoryEnum
        dbCategoryEngineering = 1
        dbCategoryCost = 2
        dbCategoryCEP = 3
    End Enum

    Public Enum globalmultEnum
        globalmultMaterial = 1
        globalmultInstallation = 2
        globalmultOperation = 3
        globalmultMaintenance = 4
    End Enum

    Public Class CWorkspacePref
        ''' <summary>
        ''' Declared with upper bound 100, so it holds 101 entries, indexes 0 to 100.
        ''' </summary>
        Public ColorArray(100) As Integer
        Public ColorKey As Integer
        Public ClosedPipeSymbol As String = "(C)"
        Public ClosedJctSymbol As String = "(C)"
    End Class

    Public Class CGeneralPref
        Public ShowTipAtStartup As Integer
        Public NumFlashes As Integer
        Public ExtrapolateData As Integer
    End Class

    Public Class CViscosityData
        Public ViscosityModel As Integer
    End Class

    ''' <summary>
    ''' Ambient pressure against elevation: the user's table and its copy in solver units (feet,
    ''' psia), interpolated linearly and held at the end values outside the table.
    ''' </summary>
    Public Class CAmbientPressureTable
        Public NumPoints As Integer
        ''' <summary>
        ''' The arrays are read from index 1 to NumPoints and entry 0 is never used, so they must be
        ''' at least NumPoints + 1 long; the one-element starting arrays fit only NumPoints 0.
        ''' </summary>
        Public Elevation() As Double = {0}
        Public Pressure() As Double = {0}
        Public ElevationUnits As String = "feet"
        Public PressureUnits As String = "psia"
        Private SolverElevation() As Double
        Private SolverPressure() As Double

        ''' <summary>
        ''' Rebuilds both solver copies from scratch, points 1 to NumPoints, leaving entry 0 at
        ''' zero. GetInterpolatedValueSolverUnits calls this only while SolverElevation is Nothing,
        ''' so after the user's table or its units change this must be called again or lookups keep
        ''' using the old copy.
        ''' </summary>
        Public Sub SetupArraysInSolverUnits(ByVal A As Integer, ByVal B As Integer, ByVal C As Integer)
            ReDim SolverElevation(NumPoints)
            ReDim SolverPressure(NumPoints)
            For i As Integer = 1 To NumPoints
                ' Elevations become feet by multiplying with the factor Convert_To_Feet returns
                ' for the table's length units.
                SolverElevation(i) = Elevation(i) * Convert_To_Feet(ElevationUnits)
                SolverPressure(i) = ConvertPressure(Pressure(i), PressureUnits, "", -1)
            Next
        End Sub

        ''' <summary>
        ''' Linear lookup in the solver copies, which must ascend in elevation. Example with points
        ''' (0 ft, 14.7) and (1000 ft, 14.2): elevation 500 reaches i = 2 and gives 14.7 + 500 ×
        ''' (14.2 − 14.7) / 1000 = 14.45; −50 gives 14.7; 2000 falls through the loop and gives
        ''' 14.2.
        ''' </summary>
        Public Function GetInterpolatedValueSolverUnits(ByVal Elev As Double) As Double
            If SolverElevation Is Nothing Then SetupArraysInSolverUnits(-1, -1, -1)
            ' An empty table gives 0 rather than a pressure.
            If NumPoints = 0 Then Return 0
            ' Or evaluates both sides, so SolverElevation(1) is read even when NumPoints is 1; the
            ' arrays always have that slot once NumPoints is at least 1.
            If NumPoints = 1 Or Elev <= SolverElevation(1) Then Return SolverPressure(1)
            For i As Integer = 2 To NumPoints
                If Elev <= SolverElevation(i) Then
                    ' Reaching index i means Elev is above SolverElevation(i − 1), so two equal
                    ' elevations in a row never produce a zero divisor here.
                    Return SolverPressure(i - 1) + (Elev - SolverElevation(i - 1)) * (SolverPressure(i) - SolverPressure(i - 1)) / (SolverElevation(i) - SolverElevation(i - 1))
                End If
            Next
            Return SolverPressure(NumPoints)
        End Function
    End Class

    ''' <summary>The fluid and the physical constants of the model (Analysis, System Properties).</summary>
    Public Class CSystemData
        Public DatabaseSource As Integer = DatabaseSourceEnum.PhysPropDB
        Public NumberOfProjectFluids As Integer = 1
        ' ProjectFluid(1 to NumberOfProjectFluids); entry 0 is unused.
        Public ProjectFluid As New List(Of CFluid)
        Public Gravity As Double = 1
        Public AccelerationSource As Integer
        Public GammaSource As Integer = GammaSourceEnum.CalculatedGamma
        Public GammaUser As Double
        Public GammaAccuracy As Integer = 1
        Public SonicSpeedAccuracy As Integer = 1
        Public InterpolationAccuracy As Integer = 1
        Public ReTransLam As Double = 2300
        Public ReTransTurb As Double = 4000
        Public ViscosityData As New CViscosityData
        ' 0 the model's viscosity model for all pipes, 1 each pipe's own
        Public VariableProperties As Integer
        ''' <summary>
        ''' 14.6959 psia is one standard atmosphere, the default used when the pressure does not
        ''' vary with elevation.
        ''' </summary>
        Public PAmbientPSIA As Double = 14.6959
        Public AmbientPressureVariation As Integer = AmbientPressureVariationEnum.ConstantPressure
        Public AmbientPressureTable As New CAmbientPressureTable
        Public AmbientPressSubZeroDenity_Lbm_p_ft3 As Double = 62.4
        Public EnthalpyModel As Integer = EnthalpyModelEnum.EnthalpyModelReference
        ' Redlich-Kwong needs the fluid's critical temperature and pressure (ProjectFluid TC/PC with units).
        Public StateModel As Integer = StateModelEnum.StateModelRedlichKwong
        Public CompressibilityFactorUser As Double = 1
        Public AltLossFactorMethod As Integer
        ''' <summary>
        ''' 0.0765 lbm/ft3 is the density of air at standard conditions, in line with the standard
        ''' air that the constructor loads.
        ''' </summary>
        Public Density As Double = 0.0765
        Public DensityUnits As String = "lbm/ft3"
        Public VaporPressureUnits As String = ""
        Public FractionUnitsType As Integer
        ''' <summary>
        ''' Standard conditions default to 14.6959 psia and 60 deg. F, and each value carries its
        ''' own units string.
        ''' </summary>
        Public STPPressure As Double = 14.6959
        Public STPPressureUnits As String = "psia"
        Public STPTemperature As Double = 60
        Public STPTemperatureUnits As String = "deg. F"

        ''' <summary>A new model's fluid is the program's standard air.</summary>
        Public Sub New()
            ' A Nothing placeholder takes entry 0, so the first real fluid sits at index 1 and
            ' matches NumberOfProjectFluids = 1.
            ProjectFluid.Add(Nothing)
            ' If the standard air cannot be loaded and Nothing comes back, an empty CFluid takes
            ' its place, so ProjectFluid(1) is never Nothing after construction.
            ProjectFluid.Add(If(FLUID.LoadStandardFluid("Air"), New CFluid))
        End Sub
    End Class

    ''' <summary>Solver controls: tolerances, iteration limits and methods (Analysis, Solution Control).</summary>
    Public Class CSolutionData
        ' 2 Mach number march (3 length march, 4 and 5 the two combined, 6 lumped adiabatic, 7 lumped isothermal)
        Public SolutionMethod As Integer = 2
        Public MatrixMethod As Integer
        Public FlowType As Integer = 1
        Public AbsFlow As Double = 0.0001
        Public AbsFlowType As Integer
        Public RelFlow As Double = 0.0001
        Public FlowUnits As String = "lbm/sec"
        Public PressureType As Integer = 1
        Public AbsPressure As Double = 0.0001
        Public AbsPressureType As Integer
        Public RelPressure As Double = 0.0001
        Public PressureUnits As String = "psia"
        Public TemperatureEnthalpyType As Integer = 1
        Public AbsTemperatureEnthalpy As Double = 0.0001
        Public RelTemperatureEnthalpy As Double = 0.0001
        Public TemperatureEnthalpyUnits As String = "Btu/lbm"
        Public ConcentrationType As Integer = 1
        Public AbsConcentration As Double = 0.0001
        Public RelConcentration As Double = 0.0001
        Public ConcentrationUnits As String = ""
        Public ConcentrationBalance As Boolean
        Public FlowBalance As Boolean = True
        Public EnergyBalance As Boolean = True
        Public MaxIterations As Integer = 50000
        Public Max_Local_Iterations As Integer = 100
        Public MaxLocalIterationRetries As Integer = 5
        Public ToleranceOnLocalIteration As Double = 0.00001
        Public SolverNonProgressIterations As Integer = 500
        Public MaxIterBetweenFlowChangeLowering As Integer = 1000
        Public RelaxationType As Integer
        Public ResistanceRelaxation As Double = 0.5
        Public ResistanceTol As Double = 0.0001
        Public CheckRelaxResistance As Boolean
        Public UseAutoRelaxWhenFixed As Boolean
        Public UseExhaustivePressureTolerance As Boolean
        Public UseImprovedStagStaticMethod As Boolean = True
        Public UseLumpedMethodToInitialize As Boolean
        Public DisableEnthalpyMatchLogic As Boolean
        Public KeepHistory As Boolean
        Public PressureMinAllowed As Double = 0.001
        Public LengthSegments As Double = 10
        Public LengthSegmentUnits As String = "feet"
        Public MachSize As Double = 0.01
        Public NumInternalSectionsForSimpliedMethods As Integer = 10
        Public NumHEXThermSections As Integer = 10
        Public IsothermalTemperature As Double = 70
        Public IsothermalTemperatureUnits As String = "deg. F"
        ''' <summary>
        ''' This is IsothermalTemperature in Rankine: 70 + 459.67 = 529.67. Nothing here derives it,
        ''' so a change to one field needs the same change to the other.
        ''' </summary>
        Public IsothermalTemperatureDegR As Double = 529.67
        Public MaxPressureLimit As Double = -99999
        Public MinPressureLimit As Double = -99999
        Public MaxMinPressureLimitUnits As String = "psia"
        Public MaxTemperatureLimit As Double = -99999
        Public MinTemperatureLimit As Double = -99999
        Public MaxMinTemperatureLimitUnits As String = "deg. F"
    End Class

    ''' <summary>One column of an output table: its parameter, units and grid column.</summary>
    Public Class COutputDisplayItem
        Public ParamID As Integer
        Public OutputDisplayUnits As String = ""
        Public GridColumn As Integer
    End Class

    ''' <summary>Output Control: the parameters shown, their order and units, and the output options.</summary>
    Public Class COutputData
        Public Title As String = ""
        Public TitleFileName As Integer = -1
        Public Digits As Integer = 4
        Public ItemsNumDecimal As Integer = 2
        Public UnitStyle As Integer
        Public WrapHeaders As Integer
        Public MultiScenDisplay As Integer
        Public TimeFormat As String = ""
        Public TimeFormatIndex As Integer
        Public IsThereOutput As Boolean
        Public OutputToPrinter As Integer
        Public OutputToFile As Integer
        Public AutoTransfer As Integer
        Public SaveModel As Integer
        ''' <summary>
        ''' These Integer switches default to -1, which CBool turns into True, so they start
        ''' switched on; the 0 defaults start off.
        ''' </summary>
        Public IterToler As Integer = -1
        Public ModFluid As Integer = -1
        Public OverallPTF As Integer
        Public BalanceDetail As Integer = -1
        Public PumpDetail As Integer = -1
        Public ValveDetail As Integer = -1
        Public HexDetail As Integer = -1
        Public TankDetail As Integer = -1
        Public ShowRegularValves As Integer = -1
        Public ShowControlValves As Integer = -1
        Public ShowCheckValves As Integer = -1
        Public ShowReliefValves As Integer = -1
        Public ShowThreeWayValves As Integer = -1
        Public ShowResultsDiagCol As Boolean
        Public ShowOptOnly As Integer
        Public ShowSubTotalsOnly As Integer
        Public DontShowZeroCost As Integer
        Public GroupPipeCosts As Integer
        Public HighlightOpt As Integer
        Public DetailedOptControls As Boolean
        Public DesignAlertBackColor As Color = Color.Red
        Public DesignAlertReverseColors As Boolean
        Public NumPipeParamsUsed As Integer
        Public DisplayOrderPipe() As COutputDisplayItem
        Public NumJctParamsUsed As Integer
        Public DisplayOrderJct() As COutputDisplayItem
        Public NumPipeHTParamsUsed As Integer
        Public DisplayOrderPipeHT() As COutputDisplayItem
        Public NumPipeInternalParamsUsed As Integer
        Public DisplayOrderPipeInternal() As COutputDisplayItem
        Public NumPipeOptParamsUsed As Integer
        Public DisplayOrderPipeOpt() As COutputDisplayItem
        Public NumJctTransParamsUsed As Integer
        Public DisplayOrderJctTrans() As COutputDisplayItem
        Public NumPumpTransSumParamsUsed As Integer
        Public DisplayOrderPumpTrans() As COutputDisplayItem
        Public NumValveSumParamsUsed As Integer
        Public DisplayOrderValveSum() As COutputDisplayItem
        Public NumValveTransSumParamsUsed As Integer
        Public DisplayOrderValveTrans() As COutputDisplayItem
        Public NumHexSumParamsUsed As Integer
        Public DisplayOrderHexSum() As COutputDisplayItem
        Public NumHexTransSumParamsUsed As Integer
        Public DisplayOrderHexTrans() As COutputDisplayItem
        Public NumTankSumParamsUsed As Integer
        Public DisplayOrderTankSum() As COutputDisplayItem
        Public NumTankTransSumParamsUsed As Integer
        Public DisplayOrderTankTrans() As COutputDisplayItem
        Public NumCostReportParamsUsed As Integer
        Public DisplayOrderCostReport() As COutputDisplayItem

        ''' <summary>
        ''' Each of the fourteen tables gets its own array of separate item objects, so an edit to
        ''' one table's columns never shows in another's.
        ''' </summary>
        Public Sub New()
            DisplayOrderPipe = NewDisplayOrder()
            DisplayOrderJct = NewDisplayOrder()
            DisplayOrderPipeHT = NewDisplayOrder()
            DisplayOrderPipeInternal = NewDisplayOrder()
            DisplayOrderPipeOpt = NewDisplayOrder()
            DisplayOrderJctTrans = NewDisplayOrder()
            DisplayOrderPumpTrans = NewDisplayOrder()
            DisplayOrderValveSum = NewDisplayOrder()
            DisplayOrderValveTrans = NewDisplayOrder()
            DisplayOrderHexSum = NewDisplayOrder()
            DisplayOrderHexTrans = NewDisplayOrder()
            DisplayOrderTankSum = NewDisplayOrder()
            DisplayOrderTankTrans = NewDisplayOrder()
            DisplayOrderCostReport = NewDisplayOrder()
        End Sub

        ''' <summary>
        ''' MAX_OUTPUT_PARAMS is the upper bound, giving 151 items, indexes 0 to 150, each filled so
        ''' that no slot is Nothing.
        ''' </summary>
        Private Shared Function NewDisplayOrder() As COutputDisplayItem()
            Dim Items(MAX_OUTPUT_PARAMS) As COutputDisplayItem
            For i As Integer = 0 To MAX_OUTPUT_PARAMS
                Items(i) = New COutputDisplayItem
            Next
            Return Items
        End Function

        ''' <summary>
        ''' Sets the shown parameters of one table: ParamIDs in column order with the units of
        ''' each (units of "" take the preferred units of the parameter's family).
        ''' </summary>
        Public Sub SetDisplayOrder(ByVal Items() As COutputDisplayItem, ByRef NumUsed As Integer, ByVal Params() As COutputParam, ByVal ParamIDs() As Integer)
            ' ParamIDs is zero-based, but the items are filled from index 1, so item 0 is left
            ' untouched. For example, ParamIDs {5, 2} gives Items(1) = parameter 5 in column 1 and
            ' Items(2) = parameter 2 in column 2. More than 150 IDs would run past the end of
            ' Items. Slots above NumUsed keep whatever they held, so readers must stop at NumUsed.
            NumUsed = ParamIDs.Length
            For i As Integer = 1 To NumUsed
                Items(i).ParamID = ParamIDs(i - 1)
                Items(i).GridColumn = i
                ' DefaultUnits reads the current preferences, so the units are fixed at the moment
                ' this runs; a later change of preferred units does not reach these items. A
                ' parameter with UnitType -1 gets "".
                Items(i).OutputDisplayUnits = Params(ParamIDs(i - 1)).DefaultUnits
            Next
        End Sub
    End Class

    ''' <summary>The units the user prefers for each kind of value, and the initial flow and pressure types.</summary>
    Public Class CParameterData
        ''' <summary>
        ''' Upper bound 40 gives 41 slots. The loop below first sets every slot to "", so families
        ''' given no units here (14 to 16, 18, 19, 22 to 24, and 32 to 40) read as "" and not as
        ''' Nothing.
        ''' </summary>
        Public PreferredUnits(40) As String
        Public FlowType As Integer = 1
        Public PressureType As Integer = 1

        Public Sub New()
            For i As Integer = 0 To 40
                PreferredUnits(i) = ""
            Next
            PreferredUnits(UnitsTypeEnum.lengthunits) = "feet"
            PreferredUnits(UnitsTypeEnum.areaunits) = "feet2"
            PreferredUnits(2) = "feet3"
            PreferredUnits(3) = "ft/sec"
            PreferredUnits(UnitsTypeEnum.volflowunits) = "ft3/sec"
            PreferredUnits(UnitsTypeEnum.massflowunits) = "lbm/sec"
            PreferredUnits(UnitsTypeEnum.presoutunits) = "psia"
            PreferredUnits(UnitsTypeEnum.tempunits) = "deg. F"
            PreferredUnits(8) = "lbm/ft3"
            PreferredUnits(9) = "lbm/ft-sec"
            PreferredUnits(UnitsTypeEnum.diamunits) = "inches"
            PreferredUnits(UnitsTypeEnum.dpunits) = "psid"
            PreferredUnits(12) = "Btu/hr-ft-R"
            PreferredUnits(13) = "seconds"
            PreferredUnits(17) = "Btu/lbm-R"
            PreferredUnits(UnitsTypeEnum.costunits) = "$"
            PreferredUnits(UnitsTypeEnum.enthalpyunits) = "Btu/lbm"
            PreferredUnits(UnitsTypeEnum.heatrateunits) = "Btu/sec"
            PreferredUnits(26) = "Btu/sec-ft2"
            PreferredUnits(27) = "Btu/hr-ft2-R"
            PreferredUnits(28) = "deg. R"
            PreferredUnits(29) = "ft3/lbm"
            PreferredUnits(30) = "lbm"
            PreferredUnits(31) = "psid/ft"
        End Sub
    End Class

    ''' <summary>Transient Control. Transient runs are off in this program; these are the new model's values.</summary>
    Public Class CTransientControl
        Public StartTimeSeconds As Double
        ''' <summary>
        ''' The defaults are consistent with each other: 10 s stop time / 0.1 s step = 100 steps,
        ''' matching TotalTimeSteps. Nothing here keeps them in step if one is changed.
        ''' </summary>
        Public StopTimeSeconds As Double = 10
        Public TimeStepSeconds As Double = 0.1
        Public TotalTimeSteps As Integer = 100
        Public Frequency As Integer = 1
        Public TimeUnits As String = "seconds"
        Public TimeStepUnits As String = "seconds"
        Public TimeFormat As String = "0.0###"
        Public DifferenceMethod As Integer
        Public MaxIterations As Integer = 100
        Public AbsoluteTolerance As Double = 0.001
        Public AbsoluteToleranceUnits As String = "feet"
        ''' <summary>
        ''' AbsoluteToleranceFt is AbsoluteTolerance expressed in feet; both are 0.001 because the
        ''' default units are already feet.
        ''' </summary>
        Public AbsoluteToleranceFt As Double = 0.001
    End Class

    ''' <summary>
    ''' One output parameter: its header in the forms the output tables use, its unit family
    ''' (an index of ParameterData.PreferredUnits, -1 for none) and whether its values are text.
    ''' </summary>
    Public Class COutputParam
        Public Name As String = ""
        Public UnitType As Integer = -1
        Public TextOnlyOutput As Boolean
        Public OutputCtrlName As String = ""

        ''' <summary>
        ''' This looks up ParameterData on every read, so it follows the user's current preferences.
        ''' UnitType must be -1 or an index from 0 to 40.
        ''' </summary>
        Public ReadOnly Property DefaultUnits() As String
            Get
                If UnitType < 0 Then Return ""
                Return ParameterData.PreferredUnits(UnitType)
            End Get
        End Property

        ''' <summary>The header on two lines: name, then the units in parentheses.</summary>
        Default Public ReadOnly Property Item(ByVal Units As String) As String
            Get
                ' A Nothing or blank units string gives the bare name. Otherwise the units are
                ' trimmed, so " ft/sec " gives the name, a line break, then "(ft/sec)".
                If Units Is Nothing OrElse Units.Trim = "" Then Return Name
                Return Name & vbCrLf & "(" & Units.Trim & ")"
            End Get
        End Property

        Public Function HeaderText(ByVal Units As String) As String
            Return Item(Units)
        End Function

        ''' <summary>The header on up to three lines: the name split at its middle space, then the units.</summary>
        Public Function HeaderText3Lines(ByVal Units As String) As String
            Dim s As String = Name
            Dim mid As Integer = s.Length \ 2
            Dim sp As Integer = s.IndexOf(" "c, mid)
            If sp < 0 Then sp = s.LastIndexOf(" "c)
            If sp > 0 Then s = s.Substring(0, sp) & vbCrLf & s.Substring(sp + 1)
            If Units Is Nothing OrElse Units.Trim = "" Then Return s
            Return s & vbCrLf & "(" & Units.Trim & ")"
        End Function

        ''' <summary>
        ''' The same header on one line, with the units in parentheses after a space, for places
        ''' that have room for only one line.
        ''' </summary>
        Public Function HeaderSingle(ByVal Units As String) As String
            If Units Is Nothing OrElse Units.Trim = "" Then Return Name
            Return Name & " (" & Units.Trim & ")"
        End Function

        Public ReadOnly Property HeaderNoUnits() As String
            Get
                Return Name
            End Get
        End Property
    End Class

    ''' <summary>A difference of one output value between two junctions, shown in the Output window.</summary>
    Public Class CJctDelta
        Public UpJct As Integer
        Public DownJct As Integer
        Public DeltaType As Integer
        Public JctDeltaUnits As String = ""
    End Class

    ''' <summary>
    ''' Used as an upper bound, so each display-order array has MAX_OUTPUT_PARAMS + 1 slots.
    ''' </summary>
    Public Const MAX_OUTPUT_PARAMS As Integer = 150

    Public WorkspacePref As CWorkspacePref
    Public GeneralPref As CGeneralPref
    ''' <summary>
    ''' Sized by Initialize to indexes 0 to 29.
    ''' </summary>
    Public NumberOfComponentTypes() As Integer

    Public SystemData As New CSystemData
    Public SolutionData As New CSolutionData
    Public OutputData As New COutputData
    Public ParameterData As New CParameterData
    Public TransientControl As New CTransientControl
    Public ScenarioMgr As New CScenarioManager
    Public DesignAlertMgr As New CDesignAlertManager
    Public RawDataManager As New CRawDataManager
    Public AddLossMgr As New CAddLossManager
    Public UniquePipeSet As CUniquePipeManager
    Public PipeCostDatabase As New CCostDatabase
    ''' <summary>
    ''' Starts with one ready object at index 0, so that element exists before any database is
    ''' loaded.
    ''' </summary>
    Public DatabaseObj() As CDatabaseObject = {New CDatabaseObject}
    Public NumJctDeltas As Integer
    ''' <summary>
    ''' JctDeltas(0) is a placeholder that NumJctDeltas does not count; SetNewModelDefaults puts
    ''' back exactly this state, with count 0 and one entry at index 0.
    ''' </summary>
    Public JctDeltas() As CJctDelta = {New CJctDelta}

    ' Output parameters of each table, indexed by parameter ID (filled by OUTPUT.SetUpOutputParamObjects)
    Public PipeOutputParams() As COutputParam
    Public JctOutputParams() As COutputParam
    Public PipeHTOutputParams() As COutputParam
    Public PipeOptOutputParams() As COutputParam
    Public JctTransOutputParams() As COutputParam
    Public PumpSumOutputParams() As COutputParam
    Public PumpTransSumOutputParams() As COutputParam
    Public ValveSumOutputParams() As COutputParam
    Public ValveTransSumOutputParams() As COutputParam
    Public HexSumOutputParams() As COutputParam
    Public HexTransSumOutputParams() As COutputParam
    Public TankSumOutputParams() As COutputParam
    Public TankTransSumOutputParams() As COutputParam
    Public SlurryOutputParams() As COutputParam
    Public SlurryTransOutputParams() As COutputParam
    Public PipeInternalParams() As COutputParam

    ''' <summary>
    ''' Preferences as a new installation has them, before the INI file is read.
    ''' </summary>
    Public Sub LoadModuleStartDefaults()
        ' Must run before Initialize, which writes WorkspacePref.ColorKey and would fail on a
        ' Nothing WorkspacePref.
        WorkspacePref = New CWorkspacePref
        GeneralPref = New CGeneralPref
    End Sub

    Public Sub Initialize()
        WorkspacePref.ColorKey = 50
        ' ReDim without Preserve, so every count goes back to zero each time this runs.
        ReDim NumberOfComponentTypes(29)
    End Sub

    ''' <summary>
    ''' The settings a new model gets: fresh settings objects, one scenario, no junction deltas,
    ''' and the default output parameters of the pipe and junction tables.
    ''' </summary>
    Public Sub SetNewModelDefaults()
        ' The settings objects are replaced, not cleared, so anything still holding the old
        ' instances stops seeing the model's settings. CSystemData's constructor loads standard
        ' air again. RawDataManager, AddLossMgr, PipeCostDatabase, UniquePipeSet and DatabaseObj
        ' are not replaced and keep their state.
        SystemData = New CSystemData
        SolutionData = New CSolutionData
        ' ParameterData is renewed before the output defaults are set at the end, so a
        ' DefaultUnits lookup made there sees the new model's units and not the last model's.
        ParameterData = New CParameterData
        OutputData = New COutputData
        TransientControl = New CTransientControl
        ScenarioMgr = New CScenarioManager
        DesignAlertMgr = New CDesignAlertManager
        NumJctDeltas = 0
        ReDim JctDeltas(0)
        JctDeltas(0) = New CJctDelta
        Optimization.SetNewModelDefaults()
        ' The parameter objects are built only the first time; later new models reuse them and
        ' only reset which parameters are shown.
        If PipeOutputParams Is Nothing Then OUTPUT.SetUpOutputParamObjects()
        OUTPUT.SetDefaultOutputParameters()
    End Sub

    ''' <summary>Prefix followed by the scenario's name, the last part of its path in the scenario tree.</summary>
    Public Function GetTrimmedScenarioName(ByVal PathName As String, ByVal Prefix As String) As String
        ' A Nothing path is treated as "". With no separator, LastIndexOfAny returns -1 and
        ' Substring(0) keeps the whole string. For example, "Base\Summer/Peak" with prefix
        ' "Scenario: " gives "Scenario: Peak".
        Dim s As String = If(PathName, "")
        Dim i As Integer = s.LastIndexOfAny({"\"c, "/"c})
        Return Prefix & s.Substring(i + 1)
    End Function

    ''' <summary>The preferred flow units for a flow type: 0 volumetric, otherwise mass.</summary>
    Public Function GetPreferredFlowUnits(ByVal FlowType As Integer) As String
        ' Only 0 selects volumetric units; 1 (the default) and any other value give the mass flow
        ' units.
        If FlowType = 0 Then Return ParameterData.PreferredUnits(UnitsTypeEnum.volflowunits)
        Return ParameterData.PreferredUnits(UnitsTypeEnum.massflowunits)
    End Function

    ''' <summary>The preferred pressure units; PressureType 0 static, 1 stagnation (both in the pressure family). Difference gives the dP units.</summary>
    Public Function GetPreferredPressureUnits(ByVal PressureType As Integer, ByVal Difference As Boolean) As String
        ' Difference is checked first, so it gives the dP units whatever PressureType is.
        If Difference Then Return ParameterData.PreferredUnits(UnitsTypeEnum.dpunits)
        Return ParameterData.PreferredUnits(UnitsTypeEnum.presoutunits)
    End Function

End Module
