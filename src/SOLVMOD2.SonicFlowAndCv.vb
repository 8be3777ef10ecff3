' Helper routines for the gas solver: they size a sonic throat, compute valve flow from a Cv or Kv
' with expansion and Reynolds-number corrections, read specific heat and steam properties, and
' manage choke flags. FlowValveCv does most of the work. It reads the solved pressure, temperature
' and density on each side of a junction, picks that valve type's coefficients and returns a flow.
' Cv_or_Kv_From_ControlValveTable calls it once per table row to turn a known flow back into a Cv
' or Kv. On a steam-property failure SteamCalcProp sets the shared SolverError flag, and
' SonicFlowWithCvKv and FlowValveCv test that flag right after their density calls.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Partial Module SOLVMOD2

#Region "SolverSupportRoutines"

    ''' <summary>
    ''' Returns mdot*sqrt(To_1)/Po_1 divided by MachFunction at Mach 1, so the area grows with flow
    ''' and stagnation temperature and shrinks with stagnation pressure. For example, mdot=2,
    ''' To_1=400 (root 20), Po_1=100 and a MachFunction of 0.5 give 2*20/100/0.5 = 0.8.
    ''' </summary>
    Private Function SonicArea(ByVal PipeIndex As Integer, ByVal mdot As Double, ByVal To_1 As Double, ByVal Po_1 As Double, ByVal Z1 As Double, ByVal gamma1 As Double, ByVal Rg As Double) As Double
        'model flow as adiabatic with expansion at sonic conditions.  GFA Eqn 2.22
        'needed for setting choke section area (also can be used for orifices)
        'assumes Po_p >= 1.89 Pstatic.

        'inputs: mdot (lbm/sec)
        '        Z1 (lbm/lbm-mol)
        '        T_p (deg R)
        '        P_p (Pa)
        '        gamma1 (no units)
        '        Rg (ft-lbf/lbm-R)

        Dim ReturnValue As Double
        Dim W_p As Double

        Dim Pmix As Double
        Dim TMix As Double
        Dim Z As Double
        ' Flow direction does not matter here, so a negative mdot gives the same area as a
        ' positive one.
        mdot = Math.Abs(mdot)

        ' The third argument is the Mach number, so Pmix is the static pressure at sonic
        ' conditions for this stagnation pressure. It feeds the static temperature and
        ' compressibility used in the Mach function.
        Pmix = PStatic(-1, Po_1, 1.0, gamma1, Rg, 0.0#, 0.0#, -1)

        TMix = TStatic(PipeIndex, To_1, Pmix, 1, gamma1, Rg, -1)
        ' Z is evaluated at the sonic static state rather than at stagnation, so MachFunction gets
        ' the compressibility at the throat.
        Z = Z_Fluid(1, Pmix, TMix, Z1, False)

        W_p = mdot * Math.Sqrt(To_1) / Po_1 / MachFunction(1, gamma1, Z, Rg)
        ReturnValue = W_p

        SonicArea = ReturnValue

    End Function

    ''' <summary>
    ''' Returns the choked flow through a valve-type junction that is specified by Cv or Kv. The
    ''' result stays -1 when the junction type, loss type or control-valve status does not match a
    ''' branch below, or when the density call reports a steam error.
    ''' </summary>
    Private Function SonicFlowWithCvKv(ByVal jct As Integer, ByVal Pipe As Integer, ByVal To1 As Double, ByVal Po1 As Double, ByVal GAMMA As Double, ByVal Z1 As Double, ByVal Rg As Double, ByVal M1 As Double) As Double

        Dim ReturnValue As Double
        Dim DP_Orifice As Double
        Dim pipeid As Double
        Dim Cv, Cv1 As Single
        Dim N1 As Single
        Dim FP As Single
        Dim Xt As Single
        Dim FD, FL As Single
        Dim R As Single
        Dim Ts As Double
        Dim Ps_p As Double
        Dim VCS As Boolean
        Dim OPPSolver As Single

        Dim CvKeq As Single
        Dim DP_SC As Double
        Dim Km As Double

        Dim n As Single, temp As Double
        Dim Density As Double

        ' -1 is the "not applicable" result that callers receive when VCS stays False.
        ReturnValue = -1.0#
        VCS = False

        With JctObj(jct)
            If .JctType = GlobalMod.JunctionEnum.JVALVE Then
                ' Loss type 0 uses the stored loss value times its multiplier directly as Cv. Type
                ' 7 treats that product as Kv and converts it with Kv_To_Cv, so the formula below
                ' always works in Cv.
                If .JValve.LossType = 0 Then
                    VCS = True
                    Cv = .JValve.LossValue(GlobalMod.diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                    Xt = .JValve.XT(GlobalMod.diaChangeEnum.diaSolver)
                    FP = .JValve.FP
                    ' With a piping geometry factor other than 1, the solver's Xtp value replaces
                    ' the plain Xt.
                    If FP <> 1 Then
                        Xt = .JValve.XtpSolver
                    End If
                ElseIf .JValve.LossType = 7 Then
                    VCS = True
                    CvKeq = .JValve.LossValue(GlobalMod.diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                    Cv = UNITS.Kv_To_Cv(CvKeq)
                    Xt = .JValve.XT(GlobalMod.diaChangeEnum.diaSolver)
                    FP = .JValve.FP
                    If FP <> 1 Then
                        Xt = .JValve.XtpSolver
                    End If
                End If
            ElseIf .JctType = GlobalMod.JunctionEnum.JCHECKVALVE Then
                If .JCheckValve.LossType = 0 Then
                    VCS = True
                    Cv = .JCheckValve.LossValue(GlobalMod.diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    Xt = .JCheckValve.XtSolver
                    FP = .JCheckValve.FP
                    If FP <> 1 Then
                        Xt = .JCheckValve.XtpSolver
                    End If
                ElseIf .JCheckValve.LossType = 7 Then
                    VCS = True
                    CvKeq = .JCheckValve.LossValue(GlobalMod.diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    Cv = UNITS.Kv_To_Cv(CvKeq)
                    Xt = .JCheckValve.XtSolver
                    FP = .JCheckValve.FP
                    If FP <> 1 Then
                        Xt = .JCheckValve.XtpSolver
                    End If
                End If
            ElseIf .JctType = GlobalMod.JunctionEnum.JCONTROLVALVE Then
                ' Control valves take part only when modelled fully open or fully closed, and then
                ' they use the full-open Cv/Kv and Xt instead of a per-run loss value.
                If .JControlValve.LossType = 0 And (.ModelStatus = GlobalMod.ModelingStatus.FULLY_OPEN Or .ModelStatus = GlobalMod.ModelingStatus.FULLY_CLOSED) Then
                    VCS = True
                    Cv = .JControlValve.FullOpenLoss
                    Xt = .JControlValve.FullOpenXt
                    FP = .JControlValve.FP
                    If FP <> 1 Then
                        Xt = .JControlValve.XtpSolver
                    End If
                ElseIf .JControlValve.LossType = 7 And (.ModelStatus = GlobalMod.ModelingStatus.FULLY_OPEN Or .ModelStatus = GlobalMod.ModelingStatus.FULLY_CLOSED) Then
                    VCS = True
                    CvKeq = .JControlValve.FullOpenLoss
                    Cv = UNITS.Kv_To_Cv(CvKeq)
                    Xt = .JControlValve.FullOpenXt
                    FP = .JControlValve.FP
                    If FP <> 1 Then
                        Xt = .JControlValve.XtpSolver
                    End If
                End If
            ElseIf .JctType = GlobalMod.JunctionEnum.JRELIEFVALVE Then
                If .JReliefValve.LossType = 0 Then
                    VCS = True
                    Cv = .JReliefValve.LossValue(GlobalMod.diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                    Xt = .JReliefValve.XtSolver
                    FP = .JReliefValve.FP
                    If FP <> 1 Then
                        Xt = .JReliefValve.XtpSolver
                    End If
                ElseIf .JReliefValve.LossType = 7 Then
                    VCS = True
                    CvKeq = .JReliefValve.LossValue(GlobalMod.diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                    Cv = UNITS.Kv_To_Cv(CvKeq)
                    Xt = .JReliefValve.XtSolver
                    FP = .JReliefValve.FP
                    If FP <> 1 Then
                        Xt = .JReliefValve.XtpSolver
                    End If
                End If
            End If
        End With

        If VCS = True Then
            Cv1 = 63.3
            ' N1 scales Xt by the ratio of the gas's specific-heat ratio to 1.4. For gamma=1.4, N1
            ' is 1 and Xt is used unchanged.
            N1 = (GAMMA) / 1.4
            ' Static pressure and density come from the pipe state at Mach M1, not from stagnation
            ' values.
            Call GetPandTStatic(Pipe, Po1, To1, M1, GAMMA, Rg, Ps_p, Ts, -1)
            Density = rho(Pipe, Ps_p, Ts, Rg, Z1)
            ' The density call can set the shared SolverError. In that case the -1 sentinel is
            ' returned instead of a flow built on a bad density.
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                SonicFlowWithCvKv = ReturnValue
                Exit Function
            End If
            ' 0.667 is the expansion factor at the choked limit, matching FlowValveCv's choked
            ' branch. For example, Cv=10, FP=1 and N1*Xt*Ps_p*Density=3600 (root 60) give
            ' 10*0.667*63.3*60/3600, about 7.04.
            ReturnValue = Cv * 0.667 * Cv1 * FP * (N1 * Xt * Ps_p * Density) ^ 0.5 / 3600.0
        End If

        SonicFlowWithCvKv = ReturnValue
    End Function

    ''' <summary>
    ''' Computes flow through a valve from a given Cv. The sign of the first pipe's solved flow
    ''' decides which side is upstream. When Xt1 is positive it overrides the valve's Xt. The
    ''' function returns 0 when a needed pressure is zero or a steam error occurs.
    ''' </summary>
    Private Function FlowValveCv(ByRef JctIndex As Integer, ByRef Cv As Single, Optional ByRef Xt1 As Single = -1) As Double
        'no manipulation is being done in custom value if there is a manual ID the Cv was corrected when setup
        Dim gC, FP, FD, FL As Single
        Dim DP_Orifice As Double
        Dim pipeid As Single
        Dim Cv1 As Double
        Dim Qv As Double
        Dim Pi As Integer
        Dim IN1 As Single
        Dim ICKV As Double
        Dim IN7, S1, S2, S3, F, gK As Single
        Dim P2_p, IN3, IN5, IN6, gS As Double
        Dim Po1, Ts, Ps_p, Z1 As Double
        Dim PipeIndex, JPipeIndex, JPipeEndPoint As Integer
        Dim value As Single
        Dim BetaIn2, Beta1, Beta2, Xfr As Single
        Dim rho2, temp3, pressdif, xt As Double
        Dim Commentchar As Object
        Dim N1 As Double
        Dim R As Single
        Dim XC As Double
        Dim X As Double
        Dim NPipeEndPoint As Integer
        Dim ReturnValue As Double
        With JctObj(JctIndex)
            PipeIndex = JctObj(JctIndex).PipeIndex(1)
            ' Positive flow in the first pipe makes that pipe the inlet. P2_p/Po1 then describe
            ' the outlet, and Po1 ends up holding the outlet static pressure, not a stagnation
            ' value.
            If PipeObj(PipeIndex).OutputFlowPipe > 0 Then
                PipeIndex = JctObj(JctIndex).PipeIndex(1)
                ' A relief valve venting to atmosphere takes its outlet pressure from P_Exit.
                ' Otherwise the second pipe's stagnation pressure is converted to static at that
                ' pipe's end.
                If ReliefValveType(JctIndex) = ReliefEnum.TO_ATM Then
                    'to atm
                    P2_p = P_Exit(JctIndex)
                    Po1 = P2_p
                ElseIf .NumberOfPipes = 2 Then
                    'pressure sent to relief valve, either different pipe, inlet pressure or series flow 
                    NPipeEndPoint = JctObj(JctIndex).PipeIndex(2)
                    JPipeEndPoint = FindPipeEndpoint(NPipeEndPoint, JctIndex)
                    With PipeObj(NPipeEndPoint)
                        P2_p = .OutputPressureStag(JPipeEndPoint)
                        Po1 = PStatic(NPipeEndPoint, P2_p, .OutputMachNumber(JPipeEndPoint), .OutputGamma(JPipeEndPoint), .OutputRg(JPipeEndPoint), .OutputTemperatureStag(JPipeEndPoint), .OutputTemperatureStatic(JPipeEndPoint), -1)
                    End With
                Else
                    'error condition
                    P2_p = .OutputPressureStag
                    Po1 = P2_p
                End If
                ' A zero outlet pressure jumps to the exit with ReturnValue still at its default
                ' of 0.
                If P2_p = 0 Then GoTo ExitRoutine
                With PipeObj(PipeIndex)
                    JPipeEndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                    ' PressDif holds the inlet stagnation pressure here, and GetPandTStatic turns
                    ' it into the inlet static pressure Ps_p and temperature Ts.
                    PressDif = .OutputPressureStag(JPipeEndPoint)
                    Call GetPandTStatic(PipeIndex, PressDif, .OutputTemperatureStag(JPipeEndPoint), .OutputMachNumber(JPipeEndPoint), .OutputGamma(JPipeEndPoint), .OutputRg(JPipeEndPoint), Ps_p, Ts, -1)
                    rho2 = DensityFromPT(PipeIndex, JPipeEndPoint)
                    N1 = .OutputGamma(JPipeEndPoint) / 1.4
                End With
                If PressDif = 0 Then GoTo ExitRoutine
            Else
                ' Reverse or zero flow swaps roles: the second pipe (when present) becomes the
                ' inlet, and the first pipe supplies the outlet pressure.
                NPipeEndPoint = JctObj(JctIndex).PipeIndex(1)
                If .NumberOfPipes = 2 Then
                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                    JPipeEndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                    With PipeObj(PipeIndex)
                        PressDif = .OutputPressureStag(JPipeEndPoint)
                        rho2 = DensityFromPT(PipeIndex, JPipeEndPoint)
                        ' Po1 briefly carries the inlet stagnation temperature into GetPandTStatic
                        ' and is overwritten with the outlet static pressure further down.
                        Po1 = .OutputTemperatureStag(JPipeEndPoint)
                        Call GetPandTStatic(PipeIndex, PressDif, Po1, .OutputMachNumber(JPipeEndPoint), .OutputGamma(JPipeEndPoint), .OutputRg(JPipeEndPoint), Ps_p, Ts, -1)

                        N1 = .OutputGamma(JPipeEndPoint) / 1.4
                    End With
                Else
                    ' With only one pipe, the junction's own stagnation pressure and temperature
                    ' stand in directly for the inlet static values. PipeIndex=0 later selects the
                    ' density path that uses the first pipe.
                    NPipeEndPoint = JctObj(JctIndex).PipeIndex(1)
                    PressDif = .OutputPressureStag
                    Ps_p = PressDif
                    PipeIndex = 0
                    Po1 = .OutputTemperatureStag
                    Ts = Po1
                End If
                If PressDif = 0 Then GoTo ExitRoutine
                With PipeObj(NPipeEndPoint)
                    JPipeEndPoint = FindPipeEndpoint(NPipeEndPoint, JctIndex)
                    P2_p = .OutputPressureStag(JPipeEndPoint)
                    Po1 = PStatic(NPipeEndPoint, P2_p, .OutputMachNumber(JPipeEndPoint), .OutputGamma(JPipeEndPoint), .OutputRg(JPipeEndPoint), .OutputTemperatureStag(JPipeEndPoint), .OutputTemperatureStatic(JPipeEndPoint), -1)
                End With
                If P2_p = 0 Then GoTo ExitRoutine
                If PipeIndex > 0 Then
                    JPipeEndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                    rho2 = DensityFromPT(PipeIndex, JPipeEndPoint)
                Else
                    'use the pipe entering the reference side of relief valve for gamma
                    JPipeEndPoint = FindPipeEndpoint(NPipeEndPoint, JctIndex)
                    ' Density is computed from the inlet static state using the first pipe's gas,
                    ' and the gamma ratio also comes from that pipe.
                    rho2 = rho(NPipeEndPoint, Ps_p, Ts, -1, -1)
                    ' A steam-property failure leaves the function returning its default of 0.
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
                    N1 = PipeObj(NPipeEndPoint).OutputGamma(JPipeEndPoint) / 1.4
                End If
            End If

            ' Each valve type supplies Xt, FP, FD and FL. When the geometry factor is not 1, Xtp
            ' replaces Xt.
            If .JctType = JunctionEnum.JVALVE Then
                XT = .JValve.XT(GlobalMod.diaChangeEnum.diaSolver)
                FP = .JValve.FP
                FD = .JValve.FD
                FL = .JValve.FL * .JValve.FLMultiplier
                If FP <> 1 Then
                    XT = .JValve.XtpSolver
                End If
                ' pipeid is in inches: feet divided by 0.08333333 (1/12). The junction's own ID
                ' wins when set; otherwise the inlet pipe's ID is used, then the first pipe's.
                If .JValve.IDSolver > 0 Then
                    pipeid = .JValve.IDSolver * (.JValve.IDMultiplier) / 0.08333333
                ElseIf PipeIndex > 0 Then
                    pipeid = PipeObj(PipeIndex).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf NPipeEndPoint > 0 Then
                    pipeid = PipeObj(NPipeEndPoint).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                End If
            ElseIf .JctType = JunctionEnum.JCHECKVALVE Then
                XT = .JCheckValve.XtSolver
                FP = .JCheckValve.FP
                FD = .JCheckValve.FD
                FL = .JCheckValve.FL * .JCheckValve.FLMultiplier
                If FP <> 1 Then
                    XT = .JCheckValve.XtpSolver
                End If
                If .JCheckValve.IDSolver > 0 Then
                    pipeid = .JCheckValve.IDSolver * (.JCheckValve.IDMultiplier) / 0.08333333
                ElseIf PipeIndex > 0 Then
                    pipeid = PipeObj(PipeIndex).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf NPipeEndPoint > 0 Then
                    pipeid = PipeObj(NPipeEndPoint).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                End If
            ElseIf .JctType = JunctionEnum.JRELIEFVALVE Then
                XT = .JReliefValve.XtSolver
                FP = .JReliefValve.FP
                FD = .JReliefValve.FD
                FL = .JReliefValve.FL * .JReliefValve.FLMultiplier
                If FP <> 1 Then
                    XT = .JReliefValve.XtpSolver
                End If
                If .JReliefValve.IDSolver > 0 Then
                    pipeid = .JReliefValve.IDSolver * (.JReliefValve.IDMultiplier) / 0.08333333
                ElseIf PipeIndex > 0 Then
                    pipeid = PipeObj(PipeIndex).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf NPipeEndPoint > 0 Then
                    pipeid = PipeObj(NPipeEndPoint).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                End If
            ElseIf .JctType = JunctionEnum.JCONTROLVALVE Then
                XT = .JControlValve.FullOpenXt
                FP = .JControlValve.FP
                If FP <> 1 Then
                    XT = .JControlValve.XtpSolver
                End If
                ' Control valves carry no FD or FL here, so both are fixed at 1.
                FD = 1
                FL = 1
                If .JControlValve.IDSolver > 0 Then
                    pipeid = .JControlValve.IDSolver / 0.08333333
                ElseIf PipeIndex > 0 Then
                    pipeid = PipeObj(PipeIndex).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf NPipeEndPoint > 0 Then
                    pipeid = PipeObj(NPipeEndPoint).IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
                End If
            End If
            gS = 63.3
        End With
        ' FL divides S2 and sits under a square root in S1 below, so a zero FL is replaced by 1,
        ' and FD gets the same default.
        If FL = 0 Then FL = 1
        If FD = 0 Then FD = 1

        ' Pi picks the pipe whose Rg is read for IN7, preferring the first pipe when it was
        ' recorded.
        If NPipeEndPoint > 0 Then
            Pi = NPipeEndPoint
        Else
            Pi = PipeIndex
        End If
        ' Callers pass -1 to keep the valve's own Xt. Any positive value, such as a per-row Xt
        ' from the control-valve table, takes over.
        If Xt1 > 0 Then
            XT = Xt1
        End If
        ' XC is the fractional pressure drop across the valve. For example, Ps_p=100, Po1=70, N1=1
        ' and XT=0.5 give XC=0.3, which is under 0.5, so X=1-0.3/1.5=0.8. At XC equal to N1*XT the
        ' formula gives X=0.667, so both branches meet at the limit.
        XC = (Ps_p - Po1) / Ps_p
        If XC <= (N1 * XT) Then
            X = 1 - XC / (3 * N1 * XT)
        Else
            ' Past the limit the flow counts as choked. The factor is held at 0.667 and the ratio
            ' at N1*XT, so a further pressure drop adds no flow.
            X = (0.667)
            XC = N1 * XT
        End If
        ' Qv is the turbulent flow estimate. For low Reynolds numbers it serves only as the flow
        ' passed to ReynoldsValve.
        Qv = Cv * gS * FP * X * (Ps_p * XC * rho2) ^ 0.5 / 3600.0

        IN1 = ReynoldsValve(JctIndex, Qv)
        ' Below a valve Reynolds number of 10000, the flow is recomputed with a correction factor
        ' F that depends on Cv per squared inch of diameter, on FL and on the Reynolds number.
        If IN1 < 10000 Then
            ICKV = 645.0#
            IN3 = 13.7
            IN5 = 1.7
            IN6 = 890.0
            ' IN7 divides a fixed constant by the gas constant of the chosen pipe end, so the
            ' corrected flow below reflects the gas's molecular weight.
            IN7 = 1.9858532979618 / PipeObj(Pi).OutputRg(JPipeEndPoint)
            ' The threshold is 0.016*645 = 10.32 Cv per square inch. Above it, S3 falls with the
            ' square of Cv/d^2; at or below it, S3 grows from 1 with the 2/3 power.
            If Cv / (pipeid) ^ 2 > 0.016 * ICKV Then
                S3 = IN6 / (Cv / ((pipeid) ^ 2)) ^ 2
            Else
                S3 = 1 + IN5 * (Cv / (pipeid) ^ 2) ^ (2 / 3)
            End If
            S2 = 0.026 / FL * Math.Sqrt(S3 * IN1)
            ' S2 is capped at 1, so the correction can only reduce flow.
            If S2 > 1 Then S2 = 1
            ' Log10(IN1/10000) is negative in this branch, so S1 is below 1. It is used only when
            ' IN1 exceeds 10; otherwise S2 alone sets F.
            If IN1 > 10 Then
                S1 = 1 + 0.33 * Math.Sqrt(FL) / S3 ^ 0.25 * Math.Log10(IN1 / 10000)
                F = Minimum(S1, S2)
            Else
                F = S2
            End If
            ' Flow here scales with the square root of (Ps_p^2 - Po1^2)*IN7/Ts, so it depends on
            ' the difference of squared pressures rather than on XC and density.
            Qv = Cv * IN3 * F / ((Ts / ((Ps_p - Po1) * (Ps_p + Po1) * IN7)) ^ (1 / 2)) / 3600.0 'eqn 4.43 used (when complete) for isentropic processes
        End If
        ReturnValue = Qv
ExitRoutine:

        FlowValveCv = ReturnValue
    End Function


    ''' <summary>
    ''' Looks up one steam property from two known properties through CalcASME97Props, restricted to
    ''' the vapour phase. Each known value's units come from GetAppUnitsForStmCalc.
    ''' </summary>
    Private Function SteamCalcProp(ByRef KnownPropType1 As FLUID.stmcalcPropEnum, ByRef KnownPropType2 As FLUID.stmcalcPropEnum, ByRef FindPropType As FLUID.stmcalcPropEnum, ByRef KnownProp1 As Double, ByRef KnownProp2 As Double) As Double
        Dim ReturnValue As Double
        Dim errorNum As Integer
        Dim NumOfPoints As Integer
        Dim PropArray(1) As Integer
        Dim ValueArray(1) As Double
        Dim AppUnits1 As String
        Dim AppUnits2 As String
        Dim AllowPhase As FLUID.allowphaseEnum
        AppUnits1 = FLUID.GetAppUnitsForStmCalc(KnownPropType1)
        AppUnits2 = FLUID.GetAppUnitsForStmCalc(KnownPropType2)

        ' Only element 1 of the property and value arrays is used, matching the single point
        ' requested.
        PropArray(1) = FindPropType
        NumOfPoints = 1
        AllowPhase = FLUID.allowphaseEnum.allowphaseVaporOnly
        CalcASME97Props(KnownPropType1, KnownProp1, AppUnits1, KnownPropType2, KnownProp2, AppUnits2, 1, PropArray, ValueArray, AllowPhase, errorNum)
        ' Error codes 3 and 4 are treated as tolerance errors and return 0 without flagging. Any
        ' other nonzero code sets the shared SolverError and leaves the function returning 0.
        If errorNum = 3 Or errorNum = 4 Then
            'tolerance error
            ReturnValue = 0.0#
        ElseIf errorNum Then
            SolverError = SolverErrorEnum.STMCALC_ERROR
            Exit Function
        Else
            ReturnValue = ValueArray(1)
        End If

        SteamCalcProp = ReturnValue

    End Function

#End Region

#Region "ChokeStatusRegion"

    ''' <summary>
    ''' Returns False as soon as any solver leg is flagged with a set flow above choked flow, and
    ''' True when none is or there are no legs.
    ''' </summary>
    Public Function ChokeStatusOK() As Boolean
        Dim CLegIndex As Integer
        ChokeStatusOK = True
        For CLegIndex = 1 To NumSolverLegObjs
            If SolverLegObj(CLegIndex).ChokeStatus = ChokeParams.SET_FLOW_EXCEEDS_CHOKED_FLOW Then
                ChokeStatusOK = False ' (unique condition that may not be set error during iteration scheme but that as a whole is not possible to choke
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Resets every solver leg and every pipe from index 1 to MaxPipeIndex to UNCHOKED before a new
    ''' choke evaluation.
    ''' </summary>
    Public Sub ClearChokeStatus()
        Dim ckLeg As Integer
        Dim CPipe As Integer

        For ckLeg = 1 To NumSolverLegObjs
            SolverLegObj(ckLeg).ChokeStatus = ChokeParams.UNCHOKED
        Next ckLeg
        For CPipe = 1 To MaxPipeIndex
            PipeObj(CPipe).ChokeStatus = ChokeParams.UNCHOKED
        Next CPipe

    End Sub

    ''' <summary>
    ''' Demotes legs marked CHOKE_UNIQUE to CHOKED_REGULAR and leaves legs with any other status
    ''' unchanged.
    ''' </summary>
    Public Sub ClearChokeUniqueLegs()
        Dim CLegIndex As Integer
        For CLegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(CLegIndex)
                If .ChokeStatus = ChokeParams.CHOKE_UNIQUE Then .ChokeStatus = ChokeParams.CHOKED_REGULAR
            End With
        Next CLegIndex
    End Sub

#End Region

    ''' <summary>
    ''' Copies leg parameters field by field. In EXE_Mode, On Error Resume Next skips a failing
    ''' assignment and carries on with the remaining fields.
    ''' </summary>
    Public Sub CopyLegInfoFrom(ByRef FromLegIndex As Integer, ByRef ToLegIndex As Integer)
        'copies all unit parameters between legs (pipes and junctions)
        If EXE_Mode Then On Error Resume Next
        With SolverLegObj(ToLegIndex)
            .LegType = SolverLegObj(FromLegIndex).LegType
            .RLeg = SolverLegObj(FromLegIndex).RLeg
            .RLegChoke = SolverLegObj(FromLegIndex).RLegChoke
            .FlowLeg = SolverLegObj(FromLegIndex).FlowLeg
            .FlowLegUserUnits = SolverLegObj(FromLegIndex).FlowLegUserUnits
            .CompressorDPArray = SolverLegObj(FromLegIndex).CompressorDPArray
            .JetPumpDPArray = SolverLegObj(FromLegIndex).JetPumpDPArray
            .LegDP_Hydro = SolverLegObj(FromLegIndex).LegDP_Hydro
            .AddedTYPressureInLeg = SolverLegObj(FromLegIndex).AddedTYPressureInLeg
            .FlowGroup = SolverLegObj(FromLegIndex).FlowGroup
            .IsAPumpInLeg = SolverLegObj(FromLegIndex).IsAPumpInLeg
            .ChokeStatus = SolverLegObj(FromLegIndex).ChokeStatus
        End With
    End Sub

    ''' <summary>
    ''' Returns Cp after clamping the temperature. For a database source not handled below, it
    ''' returns the function's default of 0.
    ''' </summary>
    Public Function CP_Arrow(ByVal Pipe As Integer, ByVal T As Double, ByVal p As Double) As Single
        'returns Cp at pressure and temperature

        Dim ReturnValue As Single
        Dim Cp As Single
        Dim TLocal As Single
        Dim PLocal As Single
        Dim database As Integer
        Dim R As Integer
        Dim LowTRange, HighTRange As Integer
        Dim iNumValidDataSetPts, SplineDegree As Integer
        Dim a2, b2, c2, d2 As Double
        Dim Cp2 As Double
        Dim TGF As Single
        Dim ElementNum As Integer
        Dim TempUnits As Integer
        Dim Z1 As Double
        Dim Mix As Integer
        Dim value As Single
        Dim UnitType As Integer

        T = TemperatureLimit(T)
        database = SystemData.DatabaseSource

        Select Case database
            Case DatabaseEnum.ArrowInternal
                ElementNum = 1
                ' TGF is the temperature converted for the property fit of the first fluid
                ' element.
                TGF = GetTemperatureForProperty(T, Temp_Prop(ElementNum))
                Select Case SystemData.ProjectFluid(ElementNum).SpecificHeatCurveFitType
                    Case CurveFitEnum.POLY 'UserPolyCPCurveFit
                        Cp = 0
                        ' Evaluates the polynomial sum of con(R)*TGF^R from R=0 to Number. For
                        ' example, con=(1, 0.5) at TGF=2 gives 1+0.5*2=2. A fit type other than
                        ' POLY or INTERP leaves Cp at 0.
                        For R = 0 To cp_Prop(ElementNum).Number
                            Cp = Cp + cp_Prop(ElementNum).con(R) * TGF ^ R
                        Next R
                    Case CurveFitEnum.INTERP 'UserTabularSpecificHeatCPCurveFit
                        With SystemData.ProjectFluid(ElementNum)
                            'assumes data has previously been converted to Btu for spreadsheets and lbm-R
                            Cp = .RawDataSet.GetInterpolatedValue(TGF, 3, True, False) * UNITS.Convert_To_Btu_p_lbm_R(.SpecificHeatUnits)
                        End With
                End Select
                CP_Arrow = Cp
            Case DatabaseEnum.Chempak
                ' Pressure is clamped only for the Chempak and steam sources, since the internal
                ' fits depend on temperature alone.
                p = PressureLimit(p)
                ' Concentrations are set for this pipe before the property call, so the Cp
                ' reflects that pipe's mixture.
                Call Chempak.AFTSetConcentrations(NumberOfPureFluids, Pipe, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                CP_Arrow = Chempak.AFTGetChempakPropertyPT(5, p, T, 0, LowTRange, HighTRange, True, 1)
            Case DatabaseEnum.XSTEAM
                p = PressureLimit(p)
                CP_Arrow = SteamCalcProp(FLUID.stmcalcPropEnum.stmcalcPressure, FLUID.stmcalcPropEnum.stmcalcTemperature, FLUID.stmcalcPropEnum.stmcalcCp, p, T)
        End Select


    End Function

    ''' <summary>
    ''' Inverts FlowValveCv: it walks the open-percent table, computes the flow each row's Cv/Kv
    ''' would pass, and interpolates the Cv/Kv that gives the first pipe's solved flow. It returns 0
    ''' for other junction types or for tables with fewer than two Y points.
    ''' </summary>
    Public Function Cv_or_Kv_From_ControlValveTable(ByRef JctIndex As Integer) As Single
        'uses the same approach to that used in the userdefined gain control selection but just uses Cv or Kv from datatable as a function of provided pressure and temperature
        ' Cv = cFunc * (OpenPct pts)
        'need nomalized openpct table for thins to work properly.

        ' below mod on 28 Jan 2003 where NumValidXDataPoints used rather than NumValidYDataPoints
        'note: Cv_From_K_Arrow does exactly the same process when given the openpctinfo values

        Dim NumPts As Integer
        Dim ptr As Integer
        Dim i As Integer
        Dim Gi As Integer
        Dim Gf As Integer
        Dim k As Single, cv As Single
        Dim Gc As Integer, gxp As Double
        Dim Fi As Double, Ff As Double
        Dim Cv1 As Double
        Dim SetCv As Single
        Dim CvKv As Boolean
        Dim m As Boolean
        Dim CvByPoint As Single
        Dim PipeIndex As Integer
        Dim DP_Orifice As Single
        Dim N1 As Integer
        Dim gValue As Double

        With JctObj(JctIndex)
            If .JctType = JunctionEnum.JCONTROLVALVE Then
                If .JControlValve.OpenPctInfo.NumValidYDataPoints(1) > 1 Then   'OpenPctInfo is always normalized between 0 and 1
                    If .JControlValve.LossType = CvKvParams.KV_TYPE Then CvKv = True
                Else : Exit Function
                End If
            ElseIf .JctType = JunctionEnum.JVALVE Then
                If .JValve.OpenPctInfo.NumValidYDataPoints(1) > 1 Then   ' userOpenPctinfo is always normalized at this point 
                    If .JValve.LossType = CvKvParams.KV_TYPE Then CvKv = True
                Else : Exit Function
                End If
            Else
                Exit Function
            End If

            PipeIndex = .PipeIndex(1)
            ' Despite its name, DP_Orifice holds the magnitude of the first pipe's solved flow,
            ' which is the target for the search.
            DP_Orifice = Math.Abs(PipeObj(PipeIndex).OutputFlowPipe)
            i = -1
            With .SpecificJunctionType
                For Gc = 1 To .OpenPctInfo.NumDataPoints
                    ' Ff and gxp keep the previous row's Cv/Kv and flow, so after the loop the two
                    ' rows bracketing the target are in (Ff, gxp) and (Fi, Cv1).
                    Ff = Fi
                    gxp = Cv1
                    Fi = .OpenPctInfo.YValue(Gc, 1)
                    ' A zero Cv/Kv row is given zero flow without calling FlowValveCv.
                    If Fi = 0 Then
                        Cv1 = 0
                    Else
                        If .XtSolver > 0 Then
                            ' The row's Xt in column 3 is scaled by XtpSolver/XtSolver, carrying
                            ' the geometry-factor adjustment over to every row.
                            SetCv = .OpenPctInfo.YValue(Gc, 3) * .XtpSolver / .XtSolver
                        Else
                            If .OpenPctInfo.YValue(Gc, 3) > 0 Then
                                SetCv = .OpenPctInfo.YValue(Gc, 3)
                            Else : SetCv = -1.0#
                            End If
                        End If
                        ' A nonpositive Xt becomes -1, which tells FlowValveCv to keep the valve's
                        ' own Xt.
                        If SetCv <= 0 Then SetCv = -1.0#
                        If CvKv Then
                            ' A Kv row is converted to Cv only for the flow calculation. Fi stays
                            ' in Kv, so the interpolated result keeps the table's units.
                            CvByPoint = UNITS.Kv_To_Cv(Fi)
                            Cv1 = FlowValveCv(JctIndex, CvByPoint, SetCv)
                        Else
                            Cv1 = FlowValveCv(JctIndex, CSng(Fi), SetCv)
                        End If
                    End If
                    ' The search stops at the first row after the first whose flow exceeds the
                    ' target. If no row does, the last two rows processed are used.
                    If Cv1 > DP_Orifice And Gc > 1 Then
                        i = Gc
                        Exit For
                    End If
                Next Gc
            End With

            If i < 0 Then
                i = .SpecificJunctionType.OpenPctInfo.NumDataPoints - 1 'didn't cross so use last point
            End If
        End With

        ' Passes the target flow, the two bracketing flows and their Cv/Kv values to
        ' Interpolate_Y_Double to get the Cv or Kv at the target flow.
        Cv_or_Kv_From_ControlValveTable = Interpolate_Y_Double(DP_Orifice, gxp, Cv1, Ff, Fi)

        ' ** two points bound the required value (first point is greater, 2nd point is less than that value)
    End Function

    ''' <summary>
    ''' Gets a Cv from Cv_From_K_Arrow with the same Xt and estimate flag, then converts it to Kv.
    ''' </summary>
    Public Function Kv_From_K_Arrow(ByRef JctIndex As Integer, Optional ByRef Xt1 As Single = -1, Optional ByRef CvIsEstimated As Boolean = True) As Single
        Dim cv As Single

        cv = Cv_From_K_Arrow(JctIndex, Xt1, CvIsEstimated)

        Kv_From_K_Arrow = UNITS.Cv_To_Kv(cv)
    End Function



End Module
