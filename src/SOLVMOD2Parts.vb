Option Strict Off
Option Explicit On

' The parts of SOLVMOD2 its callers need that the other SOLVMOD2 files do not hold.
Partial Module SOLVMOD2

    ''' <summary>
    ''' A pipe with back flow is marched from its end 2, so its internal results run from end 2 to
    ''' end 1. They are put in pipe order (point 0 at end 1, distances from end 1). A pipe is turned
    ''' only while its first point still matches end 2, so calling this again changes nothing.
    ''' </summary>
    Public Sub ReverseResultsForBackflowPipes()
        Dim PipeIndex As Integer, NumPoints As Integer, k As Integer
        Dim Swap As SolveMod.PipeResultsType
        Dim PipeLength As Single
        If SolveMod.InternalPipeResults Is Nothing Then Exit Sub
        For PipeIndex = 1 To MaxPipeIndex
            NumPoints = CInt(SolveMod.ActualPipeResultsSegments(PipeIndex))
            With PipeObj(PipeIndex)
                If .OutputFlowPipe < 0 And NumPoints > 0 Then
                    If Math.Abs(SolveMod.InternalPipeResults(PipeIndex, 0).Po - .OutputPressureStag(2)) < Math.Abs(SolveMod.InternalPipeResults(PipeIndex, 0).Po - .OutputPressureStag(1)) Then
                        PipeLength = SolveMod.InternalPipeResults(PipeIndex, NumPoints).X
                        For k = 0 To (NumPoints - 1) \ 2
                            Swap = SolveMod.InternalPipeResults(PipeIndex, k)
                            SolveMod.InternalPipeResults(PipeIndex, k) = SolveMod.InternalPipeResults(PipeIndex, NumPoints - k)
                            SolveMod.InternalPipeResults(PipeIndex, NumPoints - k) = Swap
                        Next k
                        For k = 0 To NumPoints
                            SolveMod.InternalPipeResults(PipeIndex, k).X = PipeLength - SolveMod.InternalPipeResults(PipeIndex, k).X
                        Next k
                    End If
                End If
            End With
        Next PipeIndex
    End Sub


#Region "Constants and enums of SOLVMOD2"

    ' Physical constants (US units).
    ''' <summary>Density of air at standard conditions (60 F, 14.696 psia), lbm/ft3.</summary>
    Public Const RHO_AIR As Double = 0.0763
    ''' <summary>One psi in lbf/ft2.</summary>
    Public Const OnePSIA As Double = 144.0#
    ''' <summary>Pounds mass in one slug.</summary>
    Public Const LBM_TO_SLUGS As Double = 32.17404
    ''' <summary>P [psia] / (T Z Rg [ft lbf/slug R]) times 1/this gives lbm/ft3: 1/(144 x 32.17404).</summary>
    Public Const CONVERT_RHO_FT_SLUG_TO_LBM_SCFT As Double = 0.0002158399718807119
    ''' <summary>The pressure units of the pressures kept here for junction pressure drops.</summary>
    Public Const CC_PA As String = "psia"
    Public Const ONE_FOOT_PER_SECOND_TO_MHGPD As Double = 1.0#

    ' SystemData.DatabaseSource kinds.
    Public Const AFT_DATABASE_SOURCE As Integer = 2
    Public Const DATABASE_ACCESS As Integer = 1
    Public Const FPROP_DATABASE_SOURCE As Integer = 4

    ''' <summary>The errors from FATAL_SOLVER_ERROR (-50) down stop the solver.</summary>
    Public Const CODE_BASE_ERROR As Integer = -50

    ' Spray and relief junction loss kinds and curve fits.
    Public Const SETPOINT_FLOW_TYPE As Integer = 1
    Public Const POLYNOMIAL_CURVE_FIT_TYPE As Integer = 0
    ''' <summary>Start index of the raw data sets' log-x interpolation.</summary>
    Public Const XLOG_LIN_INTERPOLATION_METHOD As Integer = 2
    ' Heat transfer models beyond GlobalMod.HeatTransferModelEnum.
    Public Const BEND_OVERALL_HT As Integer = 6
    Public Const PIPE_FINNED_TYPE As Integer = 7

    ' Pipe ends.
    Public Const PIPEENDINLET As Integer = 1
    Public Const PIPEENDOUTLET As Integer = 2

    ''' <summary>The equation of state parameter (Z) of the axial point results.</summary>
    Public Const EOS_ID As Integer = 14

    Public Enum EndType
        StartPoint = 1
        EndPoint = 2
    End Enum

    Public Enum LegParams
        FIRST = 1
        LAST = 2
    End Enum

    Public Enum LegDoneEnum
        NOT_DONE = 0
        SELF = 1
        ALL_DONE = 2
    End Enum

    Public Enum LegTypeEnum
        LegIsSimplePlusPumpPipe = CLegObject.legtypeEnum.legtypeSummed
    End Enum

    Public Enum SolverLegTypeEnum
        LegTypeClosed = CLegObject.legtypeEnum.legtypeClosed
    End Enum

    Public Enum FlowGroupType
        ClosedGroup = CLegObject.leggroupEnum.leggroupClosed
        FlowDependent = CLegObject.leggroupEnum.leggroupDependent
        VariableFlow = CLegObject.leggroupEnum.leggroupVariable
        InFlow = CLegObject.leggroupEnum.leggroupInflow
        OutFlow = CLegObject.leggroupEnum.leggroupOutflow
    End Enum

    ''' <summary>
    ''' JPump.ThermalEffType: how a compressor's heat is judged.
    ''' </summary>
    Public Enum IsothermalAdiabatic
        Adiabatic = 0
        Isothermal = 1
        Diabatic = 2
    End Enum

    ' Whether a known pressure is a stagnation pressure: the junctions keep it as a Boolean
    ' (JPresKnown.Stagnation, JPump.ControlPressureStagnation), True (-1) for stagnation.
    Public Enum TotalControl
        StaticControl = 0
        StagnationControl = -1
    End Enum

    Public Enum Stagnation
        Static_Known = 0
        Stagnation_Known = -1
    End Enum

    Public Const End_Known As Integer = Stagnation.Stagnation_Known

    ''' <summary>
    ''' Relief valve kinds, as ReliefValveType returns them (JReliefValve.ValveType): 1 in line,
    ''' 2 venting to the atmosphere, 3 to a closed system.
    ''' </summary>
    Public Enum ReliefValveTypeEnum
        PIPELINE_PUMP_TYPE = 1
        VENT_TO_ATMOSPHERE = 2
        CAPACITY_REGULATOR = 3
    End Enum

    Public Enum eSolutionStatus
        MCHPumpRunout = 11
    End Enum

    Public Enum eTagLang
        DisplayTag = 1
    End Enum

    Public Enum eOutputVariable
        DPJ = 3
        PumpEff = 0
    End Enum

    Public Enum ePSMMethodType
        [Static] = 1
        Mixing = 2
    End Enum

    Public Enum Gravity_Type
        GRAVITY = 0
        ROTATION = 1
    End Enum

    Public Enum GammaAccuracyEnum
        METHOD_1 = 1
        METHOD_2 = 2
    End Enum

    Public Enum FractionUnitsEnum
        MASS_FRACTIONS = 0
        MOLE_FRACTIONS = 1
    End Enum

    Public Enum ConcentrationTypeEnum
        ONLY_ABSOLUTE = 1
        ONLY_RELATIVE = 2
    End Enum

    Public Enum switchmassfractionEnum
        switchmassfraction = 1
        switchmolefraction = 2
    End Enum

    Public Enum AutoDetectEntryEnum
        AUTO_ENTRY_NEW = 0
        AUTO_ENTRY_SAVED = 1
    End Enum

    ''' <summary>
    ''' A pipe's HeatTransferModel in the terms of the pipe station setup.
    ''' </summary>
    Public Enum XferModelEnum
        XferType_ISO = 1
        XferType_INS = 2
        XferType_INS_PRES_NOT_CONSTANT = 5
        XferType_ISO_ADIABATIC = 0
    End Enum

    Public Enum Heat_Trans_Model_Enum
        hrConstantAmbientTemp = HeatTransferModelEnum.AMBIENT_PIPE_HEAT
    End Enum

    Public Enum NODEPARAMETERS
        Pressure = 1
        Temperature = 2
        velocity = 3
        MinPressure = 4
        pipeinputMaxPress = MaxMinEnum.RangeMaxEndpoint1
        pipeinputMinPress = MaxMinEnum.RangeMinEndPoint1
        pipeoutputMaxPress = MaxMinEnum.RangeMaxEndpoint2
        pipeoutputMinPress = MaxMinEnum.RangeMinEndPoint2
    End Enum

    ' Junction loss data of the pipe-end loss factors (KJct).
    Public Enum e_Loss
        NotUsed = 0
        LinearLoss = 1
        OrificeLoss = 2
        KvCvLoss = 3
        LookupTableLoss = 4
        Schedule80Valve = 5
        CheckFlapClosed = 6
    End Enum

    Public Enum e_iPipeEnd
        UpStream = 1
        PipeLeg = 1
        DownStream = 2
        BranchLeg = 3
    End Enum

    ' The column of JctConstant holding a junction's fixed K (SetJctLossData writes column 0)
    Public Enum e_JndataColIndex
        KData = 0
    End Enum

    Public Enum e_ExitStatus
        ExitNone = 0
        ExitKData = 1
    End Enum

    Public Enum e_SpecialConditionSolver
        scsNone = 0
        scsBackFlowPreventerShowsAsClosed = 5
    End Enum

    ''' <summary>What GetPumpSumOutputVars' first argument asks for: one junction's row.</summary>
    Public Enum ePumpSumType
        pumpsumSingleJct = 1
    End Enum

    Public Enum e_InterpolationType
        LinearInterpolation = 0
    End Enum

#End Region

#Region "Routines of SOLVMOD2"

    ''' <summary>
    ''' The line y = A x + B through (X1, Y1) and (X2, Y2); a vertical line gives A = 0, B = Y1.
    ''' </summary>
    Public Sub GetStraightLineEqn(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef A As Double, ByRef B As Double)
        If X2 = X1 Then
            A = 0
            B = Y1
        Else
            A = (Y2 - Y1) / (X2 - X1)
            B = Y1 - A * X1
        End If
    End Sub

    ''' <summary>
    ''' Heat exchanger effectiveness from NTU and the capacity ratio Cr (Cmin/Cmax): type 1
    ''' parallel flow, any other counterflow (e-NTU relations).
    ''' </summary>
    Public Function CalcHexEffectiveness(ByVal HexType As Integer, ByVal NTU As Double, ByVal Capacity1 As Double, ByVal Capacity2 As Double, ByVal CapacityRatio As Double, ByVal CapacityMin As Double) As Double
        Dim Cr As Double = CapacityRatio
        If Cr <= 0 Or Cr > 1 Then
            Dim CMax As Double = Math.Max(Capacity1, Capacity2)
            Cr = If(CMax > 0, Math.Min(Capacity1, Capacity2) / CMax, 0)
        End If
        If HexType = 1 Then Return (1 - Math.Exp(-NTU * (1 + Cr))) / (1 + Cr)
        If Math.Abs(1 - Cr) < 0.000001 Then Return NTU / (1 + NTU)
        Return (1 - Math.Exp(-NTU * (1 - Cr))) / (1 - Cr * Math.Exp(-NTU * (1 - Cr)))
    End Function

    ''' <summary>
    ''' PtData(1..NumSegs+1): one axial point result of a pipe (ParamNum numbers the fields of
    ''' SolveMod.PipeResultsType from 1: distance, static and stagnation temperature and pressure,
    ''' density, stagnation density, Mach number, velocity, static and stagnation enthalpy,
    ''' Reynolds number, volumetric flow, Z, gamma, sonic velocity, friction, ...), converted to
    ''' Units where they are a length, temperature, pressure or velocity.
    ''' </summary>
    Public Sub GetPipeInternalVars(ByRef PtData() As Double, ByVal ParamNum As Integer, ByVal Units As String, ByVal PipeIndex As Integer, ByVal NumSegs As Integer)
        Dim k As Integer
        Dim v As Double
        For k = 0 To NumSegs
            With SolveMod.InternalPipeResults(PipeIndex, k)
                Select Case ParamNum
                    Case 1 : v = .X * CodeBase.UNITS.Convert_From_Feet(Units)
                    Case 2 : v = CodeBase.UNITS.ConvertTemperature(.T, "", Units)
                    Case 3 : v = CodeBase.UNITS.ConvertTemperature(.T_o, "", Units)
                    Case 4 : v = CodeBase.UNITS.ConvertPressure(.p, "", Units, -1)
                    Case 5 : v = CodeBase.UNITS.ConvertPressure(.Po, "", Units, -1)
                    Case 6 : v = .rho
                    Case 7 : v = .Rho_o
                    Case 8 : v = .M
                    Case 9 : v = .V * CodeBase.UNITS.Convert_From_FPS(Units)
                    Case 10 : v = .H
                    Case 11 : v = .Ho
                    Case 12 : v = .ReNum
                    Case 13 : v = .Q
                    Case 14 : v = .Z
                    Case 15 : v = .GAMMA
                    Case 16 : v = .A * CodeBase.UNITS.Convert_From_FPS(Units)
                    Case 17 : v = .F
                    Case 18 : v = .U_Total
                    Case 19 : v = .HT_coeff
                    Case 20 : v = .dp_hydro
                    Case 21 : v = .dp_accel
                    Case 22 : v = .dp_friction
                    Case 23 : v = .dp_component
                    Case 24 : v = .kt
                    Case 25 : v = .mu
                    Case 26 : v = .cp
                    Case 27 : v = CodeBase.UNITS.ConvertTemperature(.wallTemp, "", Units)
                    Case Else : v = 0
                End Select
            End With
            PtData(k + 1) = v
        Next k
    End Sub

#End Region

End Module
