Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Module SOLVMOD2
    'BAS Module SolveMod2
#Region "Computation Modules"

    '************************************************************************************************************************************
    'Subroutine LegCalcKnownMdot_dxdM_Hybrid:
    'This routine will find the downstream stagnation pressure, temperature, and mach number given the upstream conditions when modeling
    'flow with heat addition/subtraction and one or more of the following: pipe wall roughness, elevation change, friction coefficient.
    ' Assumes mass flow rate is constant through leg of pipe.
    'The calculation is step wise using step size derived from limiting Mach number and length increments.
    'When performing a length march along a leg, a Pressure is assumed for downstream and corresponding values of
    'M, To, and T may be calculated. Once M, T, and P are known at point 2, Po may be calculated and compared to that assumed.
    'Check to insure segment length is less than maximum length or that maximum mach does not occur above max length.
    'Do loop iterates until Po of section converges to Po assumed, then proceed to next section.

    'Inputs and outputs are all in consistent units. Input units and units are specific to those of ARROW!!!!!
    ' 1 English Engineering - Feet & Inches
    ' 2 English Engineering - Feet
    ' 3 metric kg-m-s-C - mm & m
    ' 4 metric kg-m-s-C - m
    ' 5 SI General- mm & m
    ' 6 SI General - m
    '************************************************************************************************************************************

    Private Sub LegCalcKnownMdot_dxdM_Hybrid(ByVal Pipe As Integer, ByVal Mdot_pipe As Double, ByRef M1 As Double, ByRef M2 As Double, ByRef gamma1 As Double, ByRef GAMMA2 As Double, ByRef CP1 As Single, ByRef Z1 As Double, ByRef Z2 As Double, ByRef Po_1 As Double, ByRef Po_2 As Double, ByRef To_1 As Double, ByRef To_2 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef Ho_1 As Double, ByRef Ho_2 As Double, ByRef P1 As Double, ByRef P2 As Double, ByRef DPHydro As Double, ByVal MaxMach As Double, Optional ByRef SaveInternalResults As Boolean = True)

        Dim DeltaElev As Double, RhoIDV2 As Double, Deltax_max As Double, rho1 As Double, rho2 As Double
        Dim DP_alloc As Double, DeltaP_RH As Double, RF As Single
        ' LastX holds the previous length iterate for the length-convergence test, and
        ' SegmentLengthOld holds the length a Po_2 estimate belonged to so Po_2 can be
        ' re-estimated for a shortened segment.
        Dim DeltaX As Double, LastX As Double, SegmentLengthOld As Double, dP_old As Double, pos As Double
        Dim dp_dx As Double, SegmentElev As Double
        Dim Mach_limit As Double, Limit_frac As Single, MachRate As Single
        Dim gammaPave As Double, fave As Double, fo_ave As Double, gammaTemp As Double, dM_dLogP_ave As Double, MachAve As Double, MAch1 As Double
        Dim LastLength As Single, DeltaESR As Double, DeltaP_Hydro As Double, HR1 As Double
        Dim IterationConvergenceFlag As Boolean, CountingLimitCase As Boolean, ZeroLengthSineLogic As Boolean
        Dim SolverMethodType As Integer, IterationType As Integer, phase As Integer, n_longer As Integer, NumOfCalcs As Integer
        Dim LengthDirection As Integer, CodeLineNumber As Integer, i2 As Integer
        Dim Count As Long, CurSeg As Long
        Dim ErrorPC As Double, LocalError As Double, status As Double
        Dim LocalErrorSinglePhase As Single, Local_PutilError As Single, MaxLocError As Single, MaxWallTemperature As Single
        Dim errorval As String
        'CWallTemperatureProfile is an array of calculated wall temperatures at the specific node points.****************************************************************************************
        Dim CWallTemperatureProfile(6) As Double
        'TotalLegLength is total distance that has been traversed so far.  ********************************************************************************************
        Dim TotalLegLength As Double = 0
        '**********************************************  To Set Concentrations Before any Calculations in DLL ********************************************************************************
        Chempak.AFTSetConcentrations(SolveMod.NumberOfPureFluids, Pipe, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)
        '**********************************************************************************************************************************************************************************
        '**************************************************  INitial Assignments ********************************************************************************
        Limit_frac = 0.9999999 'Maximum allowed advancement of march assuming 100% would not allow convergence 
        ' Mach_limit starts at MaxMach but is recomputed after every flow calculation: for
        ' HeatTransferModel 1 it becomes SONIC_MACH_NUMBER divided by the square root of GAMMA2,
        ' for the other models it returns to MaxMach.
        Mach_limit = MaxMach
        DPHydro = 0         'Used to initialize total leg delta P due to hydrostatic effects
        ' Deltax_max is never used to cap DeltaX; it only appears as a divisor in the DeltaESR
        ' elevation terms and as an argument to rho.
        Deltax_max = GlobalMod.PipeObj(Pipe).OutputRg(1)
        SolverMethodType = COMPDATA.SolutionData.SolutionMethod
        ' MachRate is the Mach increment per segment in Mach-step solving; a zero or negative
        ' configured size falls back to 0.01, so M1 = 0.30 gives a first guess M2 = 0.31.
        If COMPDATA.SolutionData.MachSize > 0 Then
            MachRate = COMPDATA.SolutionData.MachSize
        Else
            MachRate = 0.01
        End If
        ' LengthDirection multiplies RotationalAcceleration to form HR1 and stays +1 unless
        ' AccelerationSource is 1.
        LengthDirection = 1     'Default Positive slope down leg, assuming positive dx
        'Note following change is between end 1 as upstream and 2 downstream for the default pipe flow condition 
        If GlobalMod.PipeObj(Pipe).SinePipe = 0 Or COMPDATA.SystemData.Gravity = 0 Then
            ZeroLengthSineLogic = False
            DeltaESR = 0
            HR1 = 0
            DeltaElev = 0
        Else
            ZeroLengthSineLogic = True
            If Not COMPDATA.SystemData.AccelerationSource = 2 Then 'If Other Source then no compatibility issues here and if None no move required
                If COMPDATA.SystemData.AccelerationSource = 0 Then
                    ' Source 0 uses the system gravity as a constant HR1 for the whole leg.
                    HR1 = COMPDATA.SystemData.Gravity    'Initialize current gravitational constant along leg 
                ElseIf COMPDATA.SystemData.AccelerationSource = 1 Then
                    'This conditional loop sets the order to integrate.  Either down from 1 or up from 2.  
                    LengthDirection = -1   'Here assume the sense is going from downstream to upstream
                    ' For source 1, SegmentElev is the elevation of the end the flow enters (end 1
                    ' for non-negative flow, end 2 for reverse flow); each segment midpoint is
                    ' located from it before RotationalAcceleration is evaluated.
                    If Mdot_pipe >= 0 Then   'i.e. the limiting side is upstream
                        SegmentElev = GlobalMod.PipeObj(Pipe).PipeElevationFeet(1)
                    Else
                        SegmentElev = GlobalMod.PipeObj(Pipe).PipeElevationFeet(2)
                    End If
                End If

            End If

        End If

        '***************************************************************************************************************************************
        '************************************************* To Reconcile / check segment flow friction factors from solvdual.****************
        'Use this to get appropriate friction factor
        With GlobalMod.PipeObj(Pipe)
            ' RF adds the pipe K factor to the friction factor spread over the length as K*D/L, so
            ' RF*L/D equals f*L/D + K. Example: f = 0.02, K = 1.5, D = 0.5 ft, L = 100 ft gives RF
            ' = 0.02 + 0.0075 = 0.0275. The Reynolds number is taken at the inlet T1 and P1.
            RF = SolveMod.f_factor(Pipe, Mdot_pipe, Re_Arrow(Pipe, Mdot_pipe, T1, P1, False, False, 0, 0, 0, 0), False, -1, True) + SolveMod.GetPipeKFactor(Pipe, -1.2201901E+20F) * .IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) / .LengthTotalFeet
        End With

        ' The Mach-step length formulas divide by RF, so a leg with no friction and no K falls
        ' back to fixed-length mode 3.
        If RF = 0 And (SolverMethodType = 2 Or SolverMethodType = 4) Then SolverMethodType = 3

        CountingLimitCase = False
        ' Modes 3 and 5 fix the segment length up front. Modes 2 and 4 first try the whole leg (or
        ' a 1/NumCompSectionsMin piece for mode 4) at fixed length with CountingLimitCase set, so
        ' a first segment whose Mach rise exceeds MachRate is rebuilt as a Mach step.
        Select Case SolverMethodType
            Case 3, 5 'Constant Section Length
                With GlobalMod.PipeObj(Pipe)
                    If .NumCompSectionsMin > 0 Then
                        ' Example: a 100 ft leg with NumCompSectionsMin = 4 gives DeltaX = 25 ft
                        ' and four wall sections; with zero minimum sections the whole leg is one
                        ' segment.
                        DeltaX = .LengthTotalFeet / .NumCompSectionsMin
                        .PipeWallHT.CreateSections(.NumCompSectionsMin, False)
                        .NumCompSections = .NumCompSectionsMin
                    Else
                        DeltaX = .LengthTotalFeet
                        .PipeWallHT.CreateSections(1, False)
                        .NumCompSections = 1
                    End If
                    If SolveMod.SegmentLength > 0 And SolveMod.SegmentLength < .LengthTotalFeet Then DeltaX = SolveMod.SegmentLength 'NOTE THIS HAS NO UNITS CONVERSION 
                    LastLength = DeltaX
                End With
            Case 2, 4 'Constant (or Minimum) Mach_Number Delta
                With GlobalMod.PipeObj(Pipe)
                    If SolverMethodType = 4 And .NumCompSectionsMin > 0 Then
                        LastLength = .LengthTotalFeet / .NumCompSectionsMin
                    Else
                        LastLength = .LengthTotalFeet
                    End If
                    DeltaX = LastLength
                    .PipeWallHT.CreateSections(1, False)
                    .NumCompSections = 1
                End With
                ' Mach-step methods begin in fixed-length mode 3; CountingLimitCase marks that
                ' they must change to a Mach increment once M2 passes M1 + MachRate.
                SolverMethodType = 3
                CountingLimitCase = True
        End Select
        ' DP_alloc is the first guess of the stagnation pressure drop, gamma*M^2/2 times
        ' RF*DeltaX/D, and DeltaP_RH = Po_1 - DP_alloc is the first Po_2 guess. Example: gamma
        ' 1.4, M1 0.3, DeltaX 25, RF 0.02, D 0.5 gives 0.063 * 1 = 0.063. Without friction an
        ' assumed factor of 0.02 is used.
        If RF > 0 Then
            DP_alloc = gamma1 * M1 ^ 2 / 2 * (DeltaX * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced))
        Else
            DP_alloc = gamma1 * M1 ^ 2 / 2 * (DeltaX * 0.02 / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced))
        End If
        With GlobalMod.PipeObj(Pipe)
            ' Only models 2 and 5 keep a wall profile: node 0 is the limited fluid temperature,
            ' node 6 the ambient temperature, and nodes 1 to 5 come from
            ' CalcWallTemperatureProfile at the inlet state. CurSeg is still zero here.
            Select Case .HeatTransferModel
                Case 2, 5
                    .PipeWallHT(0, 0) = SolveMod.TemperatureLimit(T1)
                    .PipeWallHT(6, 0) = .AmbientTemperatureDegR
                    SolveMod.CalcWallTemperatureProfile(Pipe, Mdot_pipe, To_1, P1, .AmbientTemperatureDegR, CWallTemperatureProfile, MaxLocError, MaxWallTemperature)
                    For i2 = 1 To 5
                        .PipeWallHT(i2, CurSeg) = CWallTemperatureProfile(i2)
                    Next i2
            End Select
        End With

        ' The inlet state is stored as segment 0 at position 0, ahead of any marched segment.
        If SaveInternalResults Then             'Don't save if critical and Secondary (i.e last pass or single phase constant M(x) march calls)
            CurSeg = 0
            SaveInternalPipeResults(CurSeg, 0, Pipe, Mdot_pipe, Po_1, To_1, Ho_1, M1, T1, P1, Z1, DeltaP_Hydro, RF, MaxLocError, MaxWallTemperature)
        End If

        ' Outer loop: one pass per committed segment; it stops when M2 reaches Mach_limit or the
        ' marched length exceeds the leg length times Limit_frac.
        Do 'LMD loop
            ' Per-segment iteration state is reset; IterationType -1 tells DetectLocalIteration
            ' that no pattern has been seen yet for this segment.
            IterationConvergenceFlag = False
            phase = 0
            Count = 0
            IterationType = -1
            LastX = DeltaX
            If SolverMethodType = 3 Or SolverMethodType = 5 Then
                ' Fixed-length modes iterate on Po_2 and accept either a relative change below
                ' 0.00005 or an absolute change below 0.00001 in DP_alloc.
                DeltaP_RH = Po_1 - DP_alloc
                LocalError = 0.00005
                Local_PutilError = 0.00001
            Else
                ' Mach-step modes iterate on length with a tighter relative tolerance and no
                ' absolute fallback.
                M2 = M1 + MachRate 'Guess next value of M downstream
                LocalError = 0.00001
                Local_PutilError = 0
                ' In mode 4, when the guessed M2 is past the limit and the current length is
                ' either longer than LastLength or would run past the leg end, M2 is held just
                ' under the limit and the segment is redone in fixed-length mode 5, with DeltaX
                ' cut to LastLength or to the remaining length.
                If SolverMethodType = 4 And M2 > Mach_limit AndAlso (DeltaX > LastLength Or TotalLegLength + DeltaX > GlobalMod.PipeObj(Pipe).LengthTotalFeet / Limit_frac) Then
                    M2 = Mach_limit * 0.999
                    SolverMethodType = 5
                    LocalError = 0.00005
                    Local_PutilError = 0.000001
                    SegmentLengthOld = DeltaX
                    If DeltaX > LastLength Then
                        DeltaX = LastLength
                        n_longer = n_longer + 1
                        phase = 1
                        If TotalLegLength + DeltaX > GlobalMod.PipeObj(Pipe).LengthTotalFeet / Limit_frac Then
                            DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
                        End If
                    Else
                        DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
                        phase = 0
                    End If
                    ' Po_2 for the shortened length is interpolated along the old segment.
                    ' Example: TotalLegLength 80, SegmentLengthOld 30, new DeltaX 20, Po_1 100,
                    ' Po_2 88 gives an estimate of 92 at position 100.
                    DeltaP_RH = CommonNumbers.Interpolate_Y_Double(TotalLegLength + DeltaX, TotalLegLength, TotalLegLength + SegmentLengthOld, Po_1, Po_2) 'Estimate downstream Pt for this last length increment.
                    DP_alloc = Po_1 - DeltaP_RH

                    IterationConvergenceFlag = False
                    Count = 0
                    IterationType = -1
                End If
            End If

            ' n_longer counts how often this segment has been shortened or re-stepped; the limits
            ' of 1 and 2 in the switching branches below stop modes 4 and 5 from alternating
            ' without end.
            n_longer = 0
            NumOfCalcs = 0

            ' Inner loop: iterates one segment until it converges, exceeds the local iteration
            ' cap, or M2 passes the Mach limit.
            Do Until IterationConvergenceFlag Or Count > COMPDATA.SolutionData.Max_Local_Iterations Or M2 > Mach_limit 'Marching loop for finding next dP and DX - Assume M(x) and P(x) are linear
                Count = Count + 1
                If ZeroLengthSineLogic Then
                    ' DeltaElev takes the sign of the flow, so reverse flow climbs where forward
                    ' flow descends.
                    DeltaElev = System.Math.Sign(Mdot_pipe) * DeltaX * GlobalMod.PipeObj(Pipe).SinePipe
                    If COMPDATA.SystemData.AccelerationSource = 1 Then
                        ' pos is the elevation at the segment midpoint. Example: SegmentElev 10,
                        ' TotalLegLength 40, DeltaX 20, SinePipe 0.5 gives 10 + 50*0.5 = 35.
                        pos = SegmentElev + (TotalLegLength + DeltaX / 2) * GlobalMod.PipeObj(Pipe).SinePipe
                        HR1 = LengthDirection * (RotationalAcceleration(pos))
                    End If
                End If

                If SolverMethodType = 3 Or SolverMethodType = 5 Then
                    ' The length solver is used while M1 stays more than 0.01 + MachRate below the
                    ' limit and, in mode 5, for fewer than 10 passes; otherwise this pass solves
                    ' for Mach. With a limit of 1 and MachRate 0.01, the length solver runs while
                    ' M1 < 0.98.
                    If M1 < Mach_limit - 0.01 - MachRate And (NumOfCalcs < 10 Or SolverMethodType = 3) Then                    'Call sub routine to calculate P2 given M2
                        If DeltaP_RH < COMPDATA.SolutionData.PressureMinAllowed Then DeltaP_RH = COMPDATA.SolutionData.PressureMinAllowed
                        Po_2 = DeltaP_RH
                        dP_old = DP_alloc

                        ' The downstream state is computed for the assumed Po_2 over the fixed
                        ' DeltaX; a negative SolverError leaves the sub without committing the
                        ' segment.
                        PerformLengthMarchFlowCalc(Pipe, Mdot_pipe, M2, GAMMA2, CP1, Z2, Po_2, To_1, To_2, T1, T2, Ho_1, Ho_2, P1, P2, DeltaX, RF, MaxLocError, MaxWallTemperature, DeltaElev, HR1)
                        If SolveMod.SolverError < 0 Then GoTo NextSection
                        If ZeroLengthSineLogic Then
                            ' The elevation term is scaled by HR1 and DeltaElev and divided by the
                            ' average of T*Z over both ends.
                            DeltaESR = HR1 * DeltaElev / (CommonNumbers.Avg_D(T1 * Z1, T2 * Z2) * Deltax_max) * 0.00128506746
                        End If

                        If GlobalMod.PipeObj(Pipe).HeatTransferModel = 1 Then
                            Mach_limit = 1 / Sqrt(GAMMA2) * SONIC_MACH_NUMBER
                        Else
                            Mach_limit = MaxMach
                        End If

                        gammaPave = CommonNumbers.Avg_D(gamma1, GAMMA2)
                        MachAve = CommonNumbers.Avg_D(M1, M2)
                        'IF To1 or To2=0, only sublimated heat xfer at zero length result.  This 0 To temp should not be allowed otherwise. ************
                        If To_2 > 0 And To_1 > 0 Then
                            ' dp_dx is the log of Po_2/Po_1: minus gammaPave/2 times MachAve^2
                            ' times the sum of the log stagnation temperature ratio, the friction
                            ' length RF*DeltaX/D and the Z and gamma log ratios, minus the
                            ' elevation term. Example: gamma 1.4, M 0.3 and a sum of 0.5 give
                            ' -0.0315, so Po_2 = Po_1*0.969. A zero stagnation temperature
                            ' replaces the log with a relative difference.
                            dp_dx = -gammaPave / 2 * MachAve ^ 2 * (Log(To_2 / To_1) + DeltaX * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) + Log(Z2 / Z1) + Log(GAMMA2 / gamma1)) - DeltaESR
                        Else
                            dp_dx = -gammaPave / 2 * MachAve ^ 2 * ((To_2 - To_1) / (0.5 * (To_2 + To_1)) + DeltaX * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) + Log(Z2 / Z1) + Log(GAMMA2 / gamma1)) - DeltaESR
                        End If
                        DeltaP_RH = Po_1 * Exp(dp_dx)
                        If DeltaP_RH <= COMPDATA.SolutionData.PressureMinAllowed Then DeltaP_RH = COMPDATA.SolutionData.PressureMinAllowed   'Set to min allowed pressure
                        DP_alloc = Po_1 - DeltaP_RH

                        ' The relative change is guarded against a zero allocation; the absolute
                        ' change allows convergence when DP_alloc is tiny.
                        If DP_alloc = 0 Then
                            ErrorPC = 0
                        Else
                            ErrorPC = Abs((DP_alloc - dP_old) / DP_alloc)
                        End If
                        LocalErrorSinglePhase = Abs(DP_alloc - dP_old)
                        CodeLineNumber = 304
                        errorval = "Stagnation Pressure"
                        ' Within 100 times the tolerance, DetectLocalIteration may classify the
                        ' iteration; IterationType -2 leaves the inner loop with the current
                        ' values.
                        If ErrorPC < LocalError * 100 And SolveMod.AutoDetectLocal = True Then
                            DetectLocalIteration((0 - Pipe), "Stagnation Pressure", 304, ErrorPC, LocalError, IterationType, status)
                            If SolveMod.SolverError <= -5 Then GoTo NextSection
                            If IterationType = -2 Then Exit Do
                        End If
                        If ErrorPC < LocalError Or LocalErrorSinglePhase < Local_PutilError Then IterationConvergenceFlag = True
                    Else 'Call routine to return delta X given a desired mach # increment.
                        ' A zero M2 is replaced by M1 so the log ratios and the relaxation below
                        ' start from a finite value.
                        If M2 = 0 Then M2 = M1
                        MAch1 = M2      'Sets initial PerformMachMarchFlowCalc value so as to have a previous guess for the sub.
                        If ZeroLengthSineLogic Then
                            DeltaElev = System.Math.Sign(Mdot_pipe) * GlobalMod.PipeObj(Pipe).SinePipe * DeltaX
                            If COMPDATA.SystemData.AccelerationSource = 1 Then
                                pos = SegmentElev + (TotalLegLength + DeltaX / 2) * GlobalMod.PipeObj(Pipe).SinePipe
                                HR1 = LengthDirection * (RotationalAcceleration(pos))
                            End If
                        End If
                        ' gammaPave is still zero if no flow calculation has averaged it yet in
                        ' this call.
                        If gammaPave = 0 Then gammaPave = gamma1
                        PerformMachMarchFlowCalc(Pipe, Mdot_pipe, M2, gammaPave, CP1, Z2, Po_2, To_1, To_2, T1, T2, Ho_1, Ho_2, P1, P2, DeltaX, RF, MaxLocError, MaxWallTemperature, DeltaElev, HR1)
                        If SolveMod.SolverError <= -5 Then GoTo NextSection 'Inadequate progress in allowed interations
                        If GlobalMod.PipeObj(Pipe).HeatTransferModel = 1 Then
                            Mach_limit = 1 / Sqrt(GAMMA2) * SONIC_MACH_NUMBER
                        Else
                            Mach_limit = MaxMach
                        End If

                        gammaPave = CommonNumbers.Avg_D(gamma1, GAMMA2)
                        ' The coefficients are evaluated between M1 and M2 at gammaPave; fave
                        ' weights the temperature and Z logs, fo_ave the friction length,
                        ' gammaTemp the gamma log and dM_dLogP_ave the elevation term.
                        fave = F_To(M1, M2, gammaPave)
                        fo_ave = F_f(M1, M2, gammaPave)
                        gammaTemp = F_gamma(M1, M2, gammaPave)

                        dM_dLogP_ave = F_Gravity(M1, M2, gammaPave)

                        If ZeroLengthSineLogic Then
                            MachAve = CommonNumbers.Avg_D(M1, M2)
                            DeltaESR = dM_dLogP_ave * HR1 * DeltaElev / (CommonNumbers.Avg_D(T1 * Z1, T2 * Z2) * Deltax_max) * 0.00128506746
                        End If
                        'IF To1 or To2=0, only sublimated heat xfer at zero length result.  This 0 To temp should not be allowed otherwise. ************
                        If To_2 > 0 And To_1 > 0 Then                       'Temperature field functioning
                            ' Here dp_dx stands for the log of (M2/M1)^2, the sum of the
                            ' temperature, Z, gamma, friction and elevation contributions over the
                            ' fixed DeltaX.
                            dp_dx = fave * (Log(To_2 / To_1) + Log(Z2 / Z1)) + gammaTemp * Log(GAMMA2 / gamma1) + DeltaX * fo_ave * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) + DeltaESR
                        Else               'Temperature Field not functioning.
                            dp_dx = fave * ((To_2 - To_1) / (0.5 * (To_2 + To_1)) + Log(Z2 / Z1)) + gammaTemp * Log(GAMMA2 / gamma1) + DeltaX * fo_ave * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) + DeltaESR
                        End If
                        ' The new M2 is M1*sqrt(exp(dp_dx)), relaxed halfway from the previous
                        ' iterate. Example: M1 0.30, dp_dx 0.1, previous 0.31 gives a target of
                        ' 0.3154 and M2 = 0.3127. Values of 300 or more go straight to the limit
                        ' without evaluating Exp.
                        If dp_dx < 300 Then
                            M2 = MAch1 + 0.5 * (M1 * Sqrt(Exp(dp_dx)) - MAch1)
                        Else
                            M2 = Mach_limit
                        End If

                        If (M2 > Mach_limit) Then
                            M2 = Mach_limit
                        End If

                        ' Convergence is judged on the relative Mach change between successive
                        ' iterates.
                        ErrorPC = Abs((M2 - MAch1) / M2)
                        CodeLineNumber = 306
                        errorval = "Mach Number"
                        If ErrorPC < LocalError * 100 And SolveMod.AutoDetectLocal = True Then
                            DetectLocalIteration((0 - Pipe), "Mach Number", 306, ErrorPC, LocalError, IterationType, status)
                            If SolveMod.SolverError <= -5 Then GoTo NextSection
                            If IterationType = -2 Then Exit Do
                        End If
                        If ErrorPC < LocalError Then IterationConvergenceFlag = True
                        MAch1 = M2
                    End If
                Else
                    ' Mach-step modes hold M2 and solve for the length that produces it.
                    Select Case GlobalMod.PipeObj(Pipe).HeatTransferModel
                        Case 0, 1 ' Linear M(X)
                            PerformMachMarchFlowCalc(Pipe, Mdot_pipe, M2, GAMMA2, CP1, Z2, Po_2, To_1, To_2, T1, T2, Ho_1, Ho_2, P1, P2, DeltaX, RF, MaxLocError, MaxWallTemperature, DeltaElev, HR1)  'compute M2 & DP_dx given DeltaX guess.
                            If SolveMod.SolverError <= -5 Then GoTo NextSection
                            If GlobalMod.PipeObj(Pipe).HeatTransferModel = 1 Then
                                Mach_limit = 1 / Sqrt(GAMMA2) * SONIC_MACH_NUMBER
                            Else
                                Mach_limit = MaxMach
                            End If
                            gammaPave = CommonNumbers.Avg_D(gamma1, GAMMA2)
                            fave = F_To(M1, M2, gammaPave)
                            fo_ave = F_f(M1, M2, gammaPave)
                            gammaTemp = F_gamma(M1, M2, gammaPave)
                            dM_dLogP_ave = F_Gravity(M1, M2, gammaPave)
                            If ZeroLengthSineLogic Then
                                ' DeltaESR here uses SinePipe without DeltaX, so it is per unit
                                ' length and can sit next to the friction term in the divisor
                                ' below.
                                DeltaESR = dM_dLogP_ave * HR1 * System.Math.Sign(Mdot_pipe) * GlobalMod.PipeObj(Pipe).SinePipe / (CommonNumbers.Avg_D(T1 * Z1, T2 * Z2) * Deltax_max) * 0.00128506746
                            End If
                            'IF To1 or To2=0, only sublimated heat xfer at zero length result.  This 0 To temp should not be allowed otherwise. ************
                            If To_2 > 0 And To_1 > 0 Then                       'Temperature field functioning
                                If RF > 0 Then
                                    ' The length solves 2*ln(M2/M1) = temperature, Z and gamma
                                    ' terms + DeltaX*(fo_ave*RF/D + DeltaESR). Example: M1 0.30,
                                    ' M2 0.31, no other changes, fo_ave 1, RF 0.02, D 0.5 gives
                                    ' 0.0656/0.04 = 1.64 ft.
                                    DeltaX = (2 * Log(M2 / M1) - fave * (Log(To_2 / To_1) + Log(Z2 / Z1)) - gammaTemp * Log(GAMMA2 / gamma1)) / (fo_ave * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) + DeltaESR)
                                ElseIf DeltaESR = 0 Then
                                    DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
                                Else
                                    DeltaX = (2 * Log(M2 / M1) - fave * (Log(To_2 / To_1) + Log(Z2 / Z1)) - gammaTemp * Log(GAMMA2 / gamma1)) / DeltaESR
                                End If


                            Else               'Temperature Field not functioning.
                                DeltaX = (2 * Log(M2 / M1) - (fave * ((To_2 - To_1) / CommonNumbers.Avg_D(To_2, To_1) + Log(Z2 / Z1)) + gammaTemp * Log(GAMMA2 / gamma1))) / (fo_ave * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) + DeltaESR)
                            End If
                        Case 2, 3, 4, 5  'Linear dM_dX and dTo_dX
                            ' For models 2 to 5 the called routine returns DeltaX itself, with the
                            ' heat transfer to the wall included.
                            PerformMachMarchWithHeatTransferFlowCalc(Pipe, Mdot_pipe, M1, M2, gamma1, GAMMA2, CP1, Z1, Z2, Po_2, To_1, To_2, T1, T2, Ho_1, Ho_2, P1, P2, DeltaX, RF, MaxLocError, MaxWallTemperature, DeltaElev, ZeroLengthSineLogic, HR1)
                            'Check until convergence
                            If SolveMod.SolverError <= -5 Then GoTo NextSection
                            Mach_limit = MaxMach
                    End Select
                    ' A negative length is replaced by half the previous length, or by half its
                    ' own magnitude if there is none, and the loop iterates again.
                    If DeltaX < 0 Then
                        If LastX > 0 Then
                            DeltaX = LastX / 2
                        Else
                            DeltaX = Abs(DeltaX) / 2
                        End If
                    Else
                        ' Length convergence accepts either a relative or an absolute change below
                        ' tolerance.
                        ErrorPC = Abs((DeltaX - LastX) / DeltaX)
                        LocalErrorSinglePhase = Abs(DeltaX - LastX)
                        CodeLineNumber = 305
                        errorval = "Computing Section Length Change"
                        If ErrorPC < LocalError * 100 And SolveMod.AutoDetectLocal = True Then
                            DetectLocalIteration((0 - Pipe), "Computing Section Length Change", 305, ErrorPC, LocalError, IterationType, status)
                            If SolveMod.SolverError <= -5 Then GoTo NextSection
                            If IterationType = -2 Then Exit Do
                        End If
                        If ErrorPC < LocalError Or LocalErrorSinglePhase < Local_PutilError Then IterationConvergenceFlag = True
                        LastX = DeltaX
                    End If
                End If

                '********************************************************************KEY PART OF CODE**********************************************************************
                '**********If the mach number has exceeded the mach limit at last mach increment in the critical case, the length increment is
                'rebuilt from the mach increment.  Otherwise the section length or the mach increment is adjusted for the next pass.*******************'
                If CountingLimitCase And M2 > M1 + MachRate Then
' Reached by falling through or by the jump after the inner loop. The segment is rebuilt as a Mach
' step M1 to M1 + MachRate with a length from friction alone, capped at the leg length; clearing
' CountingLimitCase makes this happen once per leg.
DynamicIncrementSetUp:
                    CountingLimitCase = False
                    SolverMethodType = COMPDATA.SolutionData.SolutionMethod
                    With GlobalMod.PipeObj(Pipe)
                        If SolverMethodType = 4 Then LastLength = (.LengthTotalFeet) / .NumCompSections
                        M2 = M1 + MachRate
                        fo_ave = F_f(M1, M2, gamma1)
                        ' Example: M1 0.30, M2 0.31, fo_ave 1, RF 0.02, D 0.5 gives DeltaX =
                        ' 0.0656/0.04 = 1.64 ft.
                        DeltaX = 2 * Log(M2 / M1) / (fo_ave * RF / .IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced))
                        If DeltaX > .LengthTotalFeet Then
                            DeltaX = .LengthTotalFeet
                        End If
                        .PipeWallHT.CreateSections(1, True) 'Assume heat loss model if we followed the path into this case
                        n_longer = 0 'In case we are close to n_longer limit.  Some times causes non convergence
                    End With
                    n_longer = 0
                    IterationConvergenceFlag = False
                    Count = 0
                ElseIf TotalLegLength + DeltaX > GlobalMod.PipeObj(Pipe).LengthTotalFeet / Limit_frac And SolverMethodType = 2 And n_longer <= 2 And IterationConvergenceFlag Then
                    SegmentLengthOld = DeltaX
                    DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
                    DeltaP_RH = CommonNumbers.Interpolate_Y_Double(TotalLegLength + DeltaX, TotalLegLength, TotalLegLength + SegmentLengthOld, Po_1, Po_2)
                    DP_alloc = Po_1 - DeltaP_RH
                    IterationConvergenceFlag = False
                    Count = 0
                    IterationType = -1
                    If M1 < Mach_limit - MachRate Then
                        LocalError = 0.00005
                        Local_PutilError = 0.000001
                        M2 = M1
                    Else
                        LocalError = 0.00001
                        Local_PutilError = 0
                        M2 = M1 + MachRate
                        If M2 > Mach_limit Then
                            M2 = Mach_limit
                        End If
                    End If
                    SolverMethodType = 3
                    phase = 0
                ElseIf DeltaX < 0 And (SolverMethodType = 2 Or SolverMethodType = 4) And n_longer <= 2 Then
                    With GlobalMod.PipeObj(Pipe)
                        If SolverMethodType = 2 Then
                            LastLength = .LengthTotalFeet / 10
                        End If
                        DeltaX = LastLength
                        If TotalLegLength + DeltaX > .LengthTotalFeet / Limit_frac Then
                            DeltaX = .LengthTotalFeet - TotalLegLength
                        End If
                        RF = SolveMod.f_factor(Pipe, Mdot_pipe, Re_Arrow(Pipe, Mdot_pipe, T1, P1, False, False, 0, 0, 0, 0), False, -1, True) + SolveMod.GetPipeKFactor(Pipe, -1.2201901E+20F) * .IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced) / .LengthTotalFeet
                        DP_alloc = gamma1 * M1 ^ 2 / 2 * (DeltaX * RF / .IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced))
                    End With
                    DeltaP_RH = Po_1 - DP_alloc
                    IterationConvergenceFlag = False
                    Count = 0
                    IterationType = -1
                    LocalError = 0.00005
                    Local_PutilError = 0.000001
                    SolverMethodType = 5
                    phase = 0
                ElseIf IterationConvergenceFlag Then
                    ' After convergence, a mode 4 segment that is too long or past the leg end is
                    ' redone in mode 5 at the capped length; a mode 5 segment whose Mach rise
                    ' exceeds MachRate is redone in mode 4 at the interpolated length.
                    If SolverMethodType >= 4 And n_longer <= 1 Then
                        Select Case SolverMethodType
                            Case 4
                                If DeltaX > LastLength Or TotalLegLength + DeltaX > GlobalMod.PipeObj(Pipe).LengthTotalFeet / Limit_frac Then
                                    SolverMethodType = 5
                                    LocalError = 0.00005
                                    Local_PutilError = 0.000001
                                    SegmentLengthOld = DeltaX
                                    If DeltaX > LastLength Then
                                        DeltaX = LastLength
                                        n_longer = n_longer + 1
                                        phase = 1
                                        If TotalLegLength + DeltaX > GlobalMod.PipeObj(Pipe).LengthTotalFeet / Limit_frac Then
                                            DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
                                        End If
                                    Else
                                        DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
                                        phase = 0
                                    End If
                                    DeltaP_RH = CommonNumbers.Interpolate_Y_Double(TotalLegLength + DeltaX, TotalLegLength, TotalLegLength + SegmentLengthOld, Po_1, Po_2)
                                    DP_alloc = Po_1 - DeltaP_RH
                                    IterationConvergenceFlag = False
                                    Count = 0
                                    IterationType = -1
                                End If
                            Case 5
                                If M2 > M1 + MachRate Then
                                    SolverMethodType = 4
                                    LocalError = 0.00001
                                    Local_PutilError = 0.000001
                                    ' Example: M1 0.30, M2 0.33, MachRate 0.01, DeltaX 30 gives a
                                    ' length of 10 at M = 0.31.
                                    DeltaX = CommonNumbers.Interpolate_Y_Double(M1 + MachRate, M1, M2, 0, DeltaX)
                                    M2 = M1 + MachRate
                                    IterationConvergenceFlag = False
                                    Count = 0
                                    IterationType = -1
                                    n_longer = n_longer + 1
                                    phase = 1
                                ElseIf COMPDATA.SolutionData.SolutionMethod = 2 Then
                                    SolverMethodType = 2
                                End If
                        End Select
                    End If
                ElseIf Count > COMPDATA.SolutionData.Max_Local_Iterations AndAlso (SolverMethodType >= 4 And phase <= 1) Then
                    Select Case SolverMethodType
                        Case 4
                            SolverMethodType = 5
                            LocalError = 0.00005
                            Local_PutilError = 0.000001
                            DeltaX = LastLength
                            DP_alloc = gamma1 * M1 ^ 2 / 2 * (DeltaX * RF / GlobalMod.PipeObj(Pipe).IDFeet(GlobalMod.DiaChangeEnum.diaSolverReduced))
                            DeltaP_RH = Po_1 - DP_alloc
                        Case 5
                            SolverMethodType = 4
                            LocalError = 0.00001
                            Local_PutilError = 0.000001
                            M2 = M1 + MachRate
                    End Select
                    phase = 2
                    IterationConvergenceFlag = False
                    Count = 0
                    IterationType = -1
                    n_longer = 0
                End If
                ' Independent of the convergence tests, a segment gets at most 51 passes; the
                ' failure is recorded with values from GetSpecialOutputFlags and the inner loop is
                ' left.
                NumOfCalcs += 1
                If NumOfCalcs > 50 Then
                    CodeLineNumber = 321
                    errorval = "Leg March"
                    ErrorPC = COMMON.GetSpecialOutputFlags(3, False)
                    LocalError = COMMON.GetSpecialOutputFlags(3, False)
                    SetLocalIterationStrings((0 - Pipe), errorval, CodeLineNumber, ErrorPC, LocalError)
                    Exit Do
                End If

            Loop
            ' The limit case found after the inner loop jumps back into the rebuild block,
            ' restarting the inner loop for this segment.
            If CountingLimitCase And M2 > M1 + MachRate Then
                GoTo DynamicIncrementSetUp
            End If
            If Count > COMPDATA.SolutionData.Max_Local_Iterations Then
                SetLocalIterationStrings((0 - Pipe), errorval, CodeLineNumber, ErrorPC, LocalError)
            End If
            ' A supersonic M2 (above 1/sqrt(GAMMA2) for model 1, above 1 otherwise) leaves the sub
            ' without committing the segment, so the 2-side arguments hold the last iterate and
            ' the 1-side arguments the last committed segment.
            If (GlobalMod.PipeObj(Pipe).HeatTransferModel = 1) Then
                If M2 > 1 / Sqrt(GAMMA2) Then Exit Sub
            Else
                If M2 > 1 Then Exit Sub
            End If

            ' Hydrostatic change uses the mean density of both ends, DeltaX, SinePipe and HR1; it
            ' must run before the shift below while P1 and T1 still describe the segment inlet.
            If ZeroLengthSineLogic Then 'Has to be after section assignment and whatever else so as to leave primes correct.
                rho1 = rho(Pipe, P1, T1, Deltax_max, Z1)
                rho2 = rho(Pipe, P2, T2, Deltax_max, Z2)
                RhoIDV2 = (rho1 + rho2) / 2
                With GlobalMod.PipeObj(Pipe)
                    DeltaP_Hydro = RhoIDV2 * DeltaX * .SinePipe * 0.0069444438888889 * HR1    'Note hydrostatic head added to total leg backpressure
                End With
                DPHydro = DPHydro + DeltaP_Hydro
            End If

            ' Committing the segment: downstream values become the next inlet, so after a normal
            ' exit the 1-side and 2-side arguments hold the same outlet state.
            TotalLegLength = TotalLegLength + DeltaX
            LastX = 0
            gamma1 = GAMMA2
            Po_1 = Po_2
            To_1 = To_2
            Ho_1 = Ho_2
            M1 = M2
            Z1 = Z2
            T1 = T2
            P1 = P2
            '********************************   This stores interim flow conditions of leg in results array.
            '************************************************************************************************************************************************
            CurSeg = CurSeg + 1
            With GlobalMod.PipeObj(Pipe)
                .NumCompSections = CurSeg
                'computes temperature profiles at the wall and fluid interface
                Select Case .HeatTransferModel
                    Case 2, 5   'HAS ISO TEMPERATURE BOUNDARIES
                        ' Wall sections grow as the march needs them before node values are
                        ' written for this segment.
                        If CurSeg > .PipeWallHT.NumSections Then
                            .PipeWallHT.CreateSections(CurSeg, True)
                        End If
                        .PipeWallHT(0, CurSeg) = SolveMod.TemperatureLimit(T1) 'ensures that temperature never goes below absolute zero.
                        .PipeWallHT(6, CurSeg) = .AmbientTemperatureDegR
                        SolveMod.CalcWallTemperatureProfile(Pipe, Mdot_pipe, To_1, P1, .AmbientTemperatureDegR, CWallTemperatureProfile, MaxLocError, MaxWallTemperature)
                        For i2 = 1 To 5
                            .PipeWallHT(i2, CurSeg) = CWallTemperatureProfile(i2)
                        Next i2
                End Select
            End With
            If SaveInternalResults Then
                ' The shared results array is enlarged, with its contents preserved, when this leg
                ' has more segments than any stored so far.
                If CurSeg > SolveMod.MaxPipeResultsSegments Then
                    SolveMod.MaxPipeResultsSegments = CurSeg
                    ReDim Preserve SolveMod.InternalPipeResults(GlobalMod.MaxPipeIndex, SolveMod.MaxPipeResultsSegments)
                End If
                SaveInternalPipeResults(CurSeg, TotalLegLength, Pipe, Mdot_pipe, Po_2, To_2, Ho_2, M2, T2, P2, Z2, DeltaP_Hydro, RF, MaxLocError, MaxWallTemperature)
            End If
            'ERRORS STORED HERE MATCH RESULTS STORED ABOVE

            If (SolverMethodType = 3 Or SolverMethodType = 5) And TotalLegLength + DeltaX > GlobalMod.PipeObj(Pipe).LengthTotalFeet / Limit_frac Then
                DeltaX = GlobalMod.PipeObj(Pipe).LengthTotalFeet - TotalLegLength
            End If
        Loop Until M2 >= Mach_limit Or TotalLegLength > GlobalMod.PipeObj(Pipe).LengthTotalFeet * Limit_frac
' Error exits jump here; the segment being solved is not committed or stored.
NextSection:
    End Sub

#End Region

End Module
