' Declares the shared record and code types used to report pipe and solver results, and gathers
' one pipe's heat-transfer outputs into display text. GetPipeHTResultStrings first chooses one
' temperature unit. It then requests thirteen values through GetPipeHTOutputVars and finds one
' shared minimum and maximum for them. Each value is either formatted against that range or, when
' it is a flag value, replaced by its special text; the extra pipe parameters come from
' GetPipeOutputVars. GetOuterSurfaceTemp reads the outermost wall temperature from the wall
' heat-transfer matrix by comparing HTResistanceOrder positions. Option Compare Text makes string
' comparisons in this file case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Module SolveMod
    ' //  Pipe history result decoding

    Public Structure HistoryInfo
        Dim HType As String
        Dim Flow_Total As Integer
        Dim TH_Total As Integer
        Dim TH_Local As Integer
        Dim P_Total As Integer
        Dim P_Local As Integer
        Dim C_Total As Integer
        Dim C_Local As Integer
        '  History leg error information
        Dim MaxResRel As Single
        ''' <summary>
        ''' MaxPipeRel and MaxJctRel sit alongside MaxResRel, and the Abs fields below mirror this
        ''' group with the same types. Like every field here they start at zero, so a HistoryInfo
        ''' that is never filled reports zeros rather than an error.
        ''' </summary>
        Dim MaxPipeRel As Integer
        Dim MaxJctRel As Integer
        Dim MaxResAbs As Single
        Dim MaxPipeAbs As Integer
        Dim MaxJctAbs As Integer
    End Structure

    ''' <summary>
    ''' Only the first member has an explicit value, and the rest count up from it: StaticOutlet is
    ''' 2, StagInlet is 3, and so on up to StagAverage at 8. Inserting a member in the middle
    ''' renumbers everything after it.
    ''' </summary>
    Public Enum pipeMagnitudeEnum
        pipeMagnitudeStaticInlet = 1
        pipeMagnitudeStaticOutlet
        pipeMagnitudeStagInlet
        pipeMagnitudeStagOutlet
        pipeMagnitudeMaximum
        pipeMagnitudeMinimum
        pipeMagnitudeStaticAverage
        pipeMagnitudeStagAverage
    End Enum


    ''' <summary>
    ''' These values are the indices into HTResistanceOrder in GetOuterSurfaceTemp. That function
    ''' compares the entries for External, Ins3OD, Ins2OD and Ins1OD, so those members must keep
    ''' their positions.
    ''' </summary>
    Public Enum wallBoundaryEnum
        wallBoundaryFluid = 0
        wallBoundaryPipeID = 1
        wallBoundaryPipeOD = 2
        wallBoundaryPipeIns1OD = 3
        wallBoundaryPipeIns2OD = 4
        wallBoundaryPipeIns3OD = 5
        wallBoundaryExternal = 6 'outer surface
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so the values do not line up with wallBoundaryEnum. For example,
    ''' wallNodePipe is 2 while wallBoundaryPipeID is 1, and one enum cannot be cast to the other.
    ''' </summary>
    Public Enum wallNodeEnum
        wallNodeFluid = 1
        wallNodePipe = 2
        wallNodePipeIns1 = 3
        wallNodePipeIns2 = 4
        wallNodePipeIns3 = 5
        wallNodeExternal = 6 'outer surface
    End Enum

    'used for stag pressure calcs.


    Public Structure PipeResultsType
        ''' <summary>
        ''' Every field is a Single, so Double results lose precision when stored here. Because this
        ''' is a structure, assigning a PipeResultsType to another variable copies all of its
        ''' fields.
        ''' </summary>
        Public X As Single
        Public T As Single
        Public T_o As Single
        Public p As Single
        Public Po As Single
        Public rho As Single
        Public Rho_o As Single
        Public M As Single
        Public V As Single
        Public H As Single
        Public Ho As Single
        Public ReNum As Single
        Public Q As Single
        Public Z As Single
        Public GAMMA As Single
        Public A As Single
        Public F As Single
        Public U_Total As Single
        Public HT_coeff As Single
        Public dp_hydro As Single
        Public dp_accel As Single
        Public dp_friction As Single
        Public dp_component As Single
        Public kt As Single
        Public mu As Single
        Public cp As Single
        Public wallTemp As Single

        Public InletPipeOutputType As Integer
    End Structure


    ''' <summary>
    ''' Odd values are diverging patterns and even values are converging ones. Each consecutive pair
    ''' shares a side (1 and 2 right, 3 and 4 left, 5 and 6 branch), so TEE_CONV_LEFT (4) is the
    ''' converging partner of TEE_DIV_LEFT (3).
    ''' </summary>
    Enum TeePatterns
        TEE_DIV_RIGHT = 1
        TEE_CONV_RIGHT = 2
        TEE_DIV_LEFT = 3
        TEE_CONV_LEFT = 4
        TEE_DIV_BRANCH = 5
        TEE_CONV_BRANCH = 6
    End Enum

    ''' <summary>
    ''' Only NO_ERRORS is zero and every other code is negative, grouped in bands that get more
    ''' severe further down. Because codes are compared by value, a new code must be placed in the
    ''' band matching its severity. Some numbers are not defined, for example -13, -14, -59, -78 and
    ''' -79.
    ''' </summary>
    Public Enum SolverErrorEnum
        ' Solver error constants
        NO_ERRORS = 0
        ' Continuing problems
        FLOWRATE_CONVERGENCE_ERROR = -1
        PRESSURE_CONVERGENCE_ERROR = -2
        CANCEL_SOLVER = -3
        TEMPERATURE_CONVERGENCE_ERROR = -4
        GENERAL_ERROR = -5
        TEMPERATURE_FROM_ENTHALPY_ERROR = -6
        HEAT_EXCHANGER_ERROR = -7
        PIPE_fluidVariablePropertiesHeatTransfer_ERROR = -8
        PIPE_HEAT_FLUX_ERROR = -9
        REDLICHKWONG_ERROR = -10
        MACH_NUMBER_ITERATION_ERROR = -11
        GENERALIZED_ENTHALPY_ERROR = -12
        LOG_MEAN_TEMP_PROBLEM = -15
        ENTHALPY_INTERPOLATION = -16
        MIXTURE_ENTHALPY_CONVERGENCE_ERROR = -17
        VOL_FLOW_PUMP_ERROR = -18
        VOL_FLOW_CONTROL_VALVE_ERROR = -19
        MATRIX_ERROR = -20
        ENTHALPY_CONVERGENCE_ERROR = -21
        REF_TEMPERATURE_ERROR = -22
        ENTHALPY_TABLE_LOOKUP_ERROR = -23
        COMPRESSIBILITY_FACTOR_ERROR = -24
        ADIABATIC_METHOD_ERROR = -25
        ISOTHERMAL_METHOD_ERROR = -26
        INCONSISTENT_TRANSIENT_ERROR = -27
        'reserved data error (-28)
        PIPE_COSTS_NOT_ALL_DEFINED = -30
        JCT_COSTS_NOT_ALL_DEFINED = -31
        OPTIMIZATION_SETUP_ERROR = -32
        OPTIMIZATION_SETUP_SIZE = -33
        UNARCHIVE_ERROR = -34
        PIPE_MATERIAL_NOT_IN_DB = -35
        RELIEF_VALVE_ITERATION_ERROR = -36
        TANK_LIQUIDLEVEL_ERROR = -37
        TANK_SURFACEPRESSURE_ERROR = -38
        MULTIFLUID_ERROR = -39
        GSC_SETUP_ERROR = -40
        FORCE_SET_ERROR = -41
        ' Thresholds, not codes: every code at or below them is a property error or a fatal error.
        PROPERTY_ERROR = -48
        FATAL_SOLVER_ERROR = -49
        '   Fatal errors
        STMCALC_ERROR = -50
        TRANSIENT_ITERATION_ERROR = -51
        BAYER_DLL_ERROR = -52
        DETERMINE_LEG_ERROR = -53
        OUT_FILE_PERMISSIONS_ERROR = -54
        FLUID_PROPERTY_ERROR = -55
        NO_REF_PRESSURE_ERROR = -56
        SOLUTION_CONTROL_ERROR = -57
        FRICTION_FACTOR_CONVERGENCE_ERROR = -58
        VACUUM_VALVE_TEMPERATURE_ERROR = -60
        PUMP_FOUR_QUAD_ITERATION_ERROR = -61
        ARTIFICIAL_TRANSIENT_ERROR = -62
        PUMP_INERTIA_ERROR = -63
        ACCUMULATOR_ITERATION_ERROR = -64
        PUMP_SPEED_ITERATION_ERROR = -65
        INTERIOR_FLOW_ERROR = -66
        LOCAL_LOSS_ROOT_ERROR = -67
        VACUUM_VALVE_ITERATION_ERROR = -68
        PIPE_SECTION_ERROR = -69
        TRANSIENT_INPUT_ERROR = -70
        NO_STEADY_SOLUTION_ERROR = -71
        IMPROPER_PARTIAL_PIPE = -72
        VALVE_JCT_NODES_ERROR = -73
        VALVE_ITERATION_ERROR = -74
        CAVITATION_ERROR = -75
        WEIR_ITERATION_ERROR = -76
        DUPLICATE_REF_PRESSURES = -77
        DGCM_VALVE_ITERATION_ERROR = -80
        DGCM_PUMP_ITERATION_ERROR = -81
        DGCM_GENCOMP_ITERATION_ERROR = -82
        DGCM_SPRAY_ERROR = -83
        DGCM_FOURQUAD_ITERATION_ERROR = -84
        DGCM_RELIEFVALVE_ITERATION_ERROR = -85
        CHKVLV_DECELERATION_OUTOFRANGE = -86
        ' Program errors
        PROTECTION_ERROR = -99
        ''' <summary>
        ''' The continuous and discrete groups share the same final digits, so each discrete code is
        ''' its continuous partner minus 100. For example, CONTINUOUS_ERROR_BOUND (-102) pairs with
        ''' DISCRETE_ERROR_BOUND (-202).
        ''' </summary>
        CONTINUOUS_ERROR = -100
        CONTINUOUS_ERROR_WK = -101
        CONTINUOUS_ERROR_BOUND = -102
        CONTINUOUS_ERROR_NCOLA1 = -103
        CONTINUOUS_ERROR_NCOLA2 = -104
        CONTINUOUS_INFEASIBLE_ERROR = -105
        NONPROGRESS_ERROR = -106
        DISCRETE_ERROR = -200
        DISCRETE_ERROR_WK = -201
        DISCRETE_ERROR_BOUND = -202
        DISCRETE_ERROR_NCOLA1 = -203
        DISCRETE_ERROR_NCOLA2 = -204
        DISCRETE_INFEASIBLE_ERROR = -205
        ''' <summary>
        ''' At -999 this code is far below every other code, so any check for "at or below" a
        ''' threshold also catches it.
        ''' </summary>
        IGNORE_LOCAL_ITERATION_ERROR = -999
    End Enum

    ''' <summary>
    ''' The values run contiguously from 0 to 12, thirteen in all, so they fit a zero-based array
    ''' with an upper bound of 12.
    ''' </summary>
    Public Enum ChempakConstants
        CP_PRESSURE = 0
        CP_TEMPERATURE = 1
        CP_DENSITY = 2
        CP_ENTHALPY = 3
        CP_ENTROPY = 4
        CP_SPECHEAT_P = 5
        CP_VISCOSITY = 6
        CP_CONDUCTIVITY = 7
        CP_COMP_FACTOR = 8
        CP_MOLWEIGHT = 9
        CP_SPECHEAT_V = 10
        CP_GAMMA = 11
        CP_BULKMODULUS = 12
    End Enum
    Public Enum ChempakErrorConstants
        CP_LOWTEMPERATURE_ERROR = 1
        CP_HIGHTEMPERATURE_ERROR = 2
        CP_LOWPRESSURE_ERROR = 3
        CP_HIGHPRESSURE_ERROR = 4
    End Enum
    ''' <summary>
    ''' SATURATED is below NO_SPECIAL, and the range values 1 to 4 put high before low.
    ''' ChempakErrorConstants puts low first, so for example HI_TEMP_RANGE and
    ''' CP_LOWTEMPERATURE_ERROR are both 1 but mean opposite ends.
    ''' </summary>
    Public Enum ChempakSpecialEnum
        SATURATED = -1
        NO_SPECIAL = 0
        HI_TEMP_RANGE = 1
        LO_TEMP_RANGE = 2
        HI_PRES_RANGE = 3
        LO_PRES_RANGE = 4
    End Enum

    ''' <summary>
    ''' runsolverResume is 0, so an Integer that is never set maps to a resume run.
    ''' </summary>
    Public Enum runsolverEnum
        runsolverResume = 0
        runsolverNewRun = 1
        runsolverArchive = 2
        runsolverGraph = 3
        RunSolverTransient = 4
    End Enum

    ''' <summary>
    ''' PumpCtrlStateNotPump is 0, so a state that is never set reads as not a pump.
    ''' </summary>
    Enum PumpCtrlStateEnum
        PumpCtrlStateNotPump = 0
        PumpCtrlStateNotControlled = 1
        PumpCtrlStateOff = 2
        PumpCtrlStatePressureNotExceeded = 3
        PumpCtrlStateFlow = 4
        PumpCtrlStatePressureExceeded = 5
        PumpCtrlStatePressureAlways = 6
    End Enum

    ''' <summary>
    ''' InletText and OutletText must accept indices 0 to 5. PipeParams, PipeParamUnits and
    ''' PipeParamValue are read from index 1 up to NumPipeParams. When NumPipeParams is 0, the final
    ''' loop is skipped and PipeParamValue is left unchanged.
    ''' </summary>
    Public Sub GetPipeHTResultStrings(ByRef PipeIndex As Integer, ByRef NumInsulations As Integer, ByRef InletText() As String, ByRef OutletText() As String, ByRef TAmb As String, ByRef LocalTemperatureUnits As String, ByVal NumPipeParams As Integer, ByVal PipeParams() As Integer, ByVal PipeParamUnits() As String, ByRef PipeParamValue() As Double)
        'Set InletText and OutletText (Inlet Temp, Film Coeff, dP, InsideNode, Iso1Node, Iso2Node, Iso3Node, OutsideNode, Iso1UTotal, Iso2UTotal,
        '   Iso3UTotal, OutletTemp, Film Coeff, dP, TAmb, U12345), and U6 (before InsideNode), and TAmb (after OutsideNode)
        'Set LocalTemperatureUnits

        Dim i As Integer
        ' The array covers indices 0 to MaxPipeIndex. After each output call, only the PipeIndex
        ' element is read.
        Dim PipeLocal() As Double = New Double((GlobalMod.MaxPipeIndex)) {}
        ' Slot 0 is never assigned. Slots 1 to 6 feed InletText: inlet temperature, inlet film
        ' coefficient, inside node, then the three insulation nodes. Slots 7 to 12 feed
        ' OutletText: outside node, the three insulation UTotal values, outlet temperature and
        ' outlet film coefficient. Slot 13 feeds TAmb.
        Dim SelectLocal(13) As Double
        Dim SpecialMax As Double
        Dim SpecialMin As Double

        ' This is the fallback unit. It is kept when NumPipeHTParamsUsed is 0 or when none of the
        ' display units passes UnitsExist.
        LocalTemperatureUnits = COMPDATA.ParameterData.PreferredUnits(7) 'absolute temperature set to Kelvin

        For i = 1 To COMPDATA.OutputData.NumPipeHTParamsUsed
            If CommonStrings.UnitsExist(COMPDATA.OutputData.DisplayOrderPipeHT(i).OutputDisplayUnits) Then
                'UPGRADE_WARNING: Couldn't resolve default property of object LocalTemperatureUnits. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                LocalTemperatureUnits = COMPDATA.OutputData.DisplayOrderPipeHT(i).OutputDisplayUnits
                Exit For
                ' use first valid select temperature units
            End If
        Next i

        ' The count is reset here and then raised only by the inlet loop, depending on which
        ' insulation node values are real numbers.
        NumInsulations = 0
        'UPGRADE_WARNING: Array has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BB4-BFC1-1C0BF4D5A777"'
        PipeLocal = New Double((GlobalMod.MaxPipeIndex)) {}
        ' Codes 2 to 14 are requested in order, and each result goes to SelectLocal at the code
        ' minus one. For example, code 8 (outside node) lands in SelectLocal(7).
        Call GetPipeHTOutputVars(PipeLocal, 2, LocalTemperatureUnits, PipeIndex) 'InletTemp
        SelectLocal(1) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 3, LocalTemperatureUnits, PipeIndex) 'Film Coeff In
        SelectLocal(2) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 4, LocalTemperatureUnits, PipeIndex) 'InsideNode
        SelectLocal(3) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 5, LocalTemperatureUnits, PipeIndex) 'Iso1Node
        SelectLocal(4) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 6, LocalTemperatureUnits, PipeIndex) 'Iso2Node
        SelectLocal(5) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 7, LocalTemperatureUnits, PipeIndex) 'Iso3Node
        SelectLocal(6) = PipeLocal(PipeIndex)
        'UPGRADE_WARNING: Array has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BB4-BFC1-1C0BF4D5A777"'
        PipeLocal = New Double((GlobalMod.MaxPipeIndex)) {}
        Call GetPipeHTOutputVars(PipeLocal, 8, LocalTemperatureUnits, PipeIndex) 'OutsideNode
        SelectLocal(7) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 9, LocalTemperatureUnits, PipeIndex) 'Iso1UTotal
        SelectLocal(8) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 10, LocalTemperatureUnits, PipeIndex) 'Iso2UTotal
        SelectLocal(9) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 11, LocalTemperatureUnits, PipeIndex) 'Iso3UTotal
        SelectLocal(10) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 12, LocalTemperatureUnits, PipeIndex) 'OutletTemp
        SelectLocal(11) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 13, LocalTemperatureUnits, PipeIndex) 'Film Coeff out
        SelectLocal(12) = PipeLocal(PipeIndex)

        Call GetPipeHTOutputVars(PipeLocal, 14, LocalTemperatureUnits, PipeIndex) 'TAmb
        SelectLocal(13) = PipeLocal(PipeIndex)

        ' One minimum and maximum taken over all thirteen values is passed to every
        ' FormattedNumber call below, so all of this pipe's numbers are shown with a consistent
        ' format.
        Call CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(SelectLocal, 13, SpecialMin, SpecialMax)

        'inlet side
        For i = 1 To 6
            ' A value at or below the flag threshold is treated as a marker and shown as text
            ' instead of a number. NumInsulations takes the highest real insulation slot it finds.
            ' For example, if slots 4 and 5 are real and slot 6 is a flag, it ends at 2; if only
            ' slot 6 is real, it ends at 3.
            If SelectLocal(i) > COMMON.GetSpecialOutputFlags(0, True) Then
                InletText(i - 1) = CommonNumbers.FormattedNumber(SelectLocal(i), SpecialMin, SpecialMax, COMPDATA.OutputData.Digits)
                If i = 4 Then
                    NumInsulations = 1
                End If
                If i = 5 Then
                    NumInsulations = 2
                End If
                If i = 6 Then
                    NumInsulations = 3
                End If
            Else
                InletText(i - 1) = COMMON.GetSpecialOutputText(SelectLocal(i))
            End If
        Next i
        'outlet side
        For i = 7 To 12
            If SelectLocal(i) > COMMON.GetSpecialOutputFlags(0, True) Then
                ' Subtracting 7 maps slots 7 to 12 onto OutletText indices 0 to 5.
                OutletText(i - 7) = CommonNumbers.FormattedNumber(SelectLocal(i), SpecialMin, SpecialMax, COMPDATA.OutputData.Digits)
            Else
                OutletText(i - 7) = COMMON.GetSpecialOutputText(SelectLocal(i))
            End If
        Next i
        'TAmb
        If SelectLocal(13) > COMMON.GetSpecialOutputFlags(0, True) Then
            ' TAmb is formatted with the same shared range as the other values.
            TAmb = CommonNumbers.FormattedNumber(SelectLocal(13), SpecialMin, SpecialMax, COMPDATA.OutputData.Digits)
        Else
            TAmb = COMMON.GetSpecialOutputText(SelectLocal(13))
        End If

        'UPGRADE_WARNING: Array has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BB4-BFC1-1C0BF4D5A777"'
        PipeLocal = New Double((GlobalMod.MaxPipeIndex)) {}
        ' Each extra parameter gets its own unit from PipeParamUnits. The result is read from the
        ' freshly zeroed array at PipeIndex.
        For i = 1 To NumPipeParams
            Call GetPipeOutputVars(PipeLocal, PipeParams(i), PipeParamUnits(i), PipeIndex, False, True, -1, False, 3)
            PipeParamValue(i) = PipeLocal(PipeIndex)
        Next i

    End Sub

    ''' <summary>
    ''' Location 2 reads the column of the last section (NumSections). Locations 0 and 1, and any
    ''' other value, read column 0, so initial and final locations give the same result here.
    ''' </summary>
    Private Function GetOuterSurfaceTemp(ByVal PipeIndex As Integer, ByVal Location As Integer) As Single
        'Return the temperature of the outermost surface (parent of boundary condition),
        '   in the current location (0=initial, 1=final, 2=transient)
        Dim SectionNum As Integer
        Dim WallBoundaryNumber As Integer
        Dim Temperature As Single

        If Location = 2 Then
            'Transient value
            SectionNum = GlobalMod.PipeObj(PipeIndex).PipeWallHT.NumSections
        Else
            'Steady state value
            SectionNum = 0
        End If
        ' -1 means no temperature has been found yet. A matrix value below zero also counts as not
        ' found, which passes control on to the next layer inward.
        Temperature = -1
        ' A layer is used only when its order entry is greater than the next inner layer's entry.
        ' For example, with Ins1OD, Ins2OD and Ins3OD all at 3 and External at 4, row 4 is read.
        ' If External were also 3, every test would fail and row 3 would be read through Ins1OD.
        If GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryExternal) > GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns3OD) Then
            Temperature = GlobalMod.PipeObj(PipeIndex).PipeWallHT.Matrix(GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryExternal), SectionNum)
        End If
        If Temperature < 0 And GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns3OD) > GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns2OD) Then
            Temperature = GlobalMod.PipeObj(PipeIndex).PipeWallHT.Matrix(GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns3OD), SectionNum)
        End If
        If Temperature < 0 And GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns2OD) > GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns1OD) Then
            Temperature = GlobalMod.PipeObj(PipeIndex).PipeWallHT.Matrix(GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns2OD), SectionNum)
        End If
        ' The Ins1OD row is the last resort and is read with no order test, so the result can
        ' still be negative when that entry is negative.
        If Temperature < 0 Then
            Temperature = GlobalMod.PipeObj(PipeIndex).PipeWallHT.Matrix(GlobalMod.PipeObj(PipeIndex).HTResistanceOrder(wallBoundaryEnum.wallBoundaryPipeIns1OD), SectionNum)
        End If

        'Set output value
        GetOuterSurfaceTemp = Temperature

    End Function

    ''' <summary>
    ''' JctIndex is never read, and the function returns False for any index.
    ''' </summary>
    Private Function JctIsInertialCheckValve(ByVal JctIndex As Integer) As Boolean
        'Return True if junction is a steady state inertial check valve, False otherwise.
        'Calls: NA.
        'Called by: GetJctMode.
        Dim ReturnValue As Boolean

        ReturnValue = False

        JctIsInertialCheckValve = ReturnValue
    End Function

End Module
