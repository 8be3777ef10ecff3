' Solves the flow through a solver leg whose end junction pressures are fixed. LegCalcKnownDP
' picks the flow direction from the end pressures and returns zero when the net drive is zero.
' Single-pipe adiabatic or isothermal legs without a CdA solver at the exit junction go to
' LegCalcKnownDPSimplified. Every other leg is solved by guessing a flow, evaluating it with
' LegCalcKnownMdot, and bracketing or scaling the guess until the relative change in flow falls
' below 1e-6. Both paths set the leg's choke status and the pipes' choke flags through
' SetPipesChokeStatus, and the simplified path also writes the pipe's downstream-end outputs. They
' share solver state held in JctObj, SolverLegObj, PipeObj and COMPDATA, and report failure
' through SolverError.
Imports System.Math
Partial Module SOLVMOD2

#Region "      Leg Calculation: Solve Known DP"

    '***************************************************************************************************************************
    '***************************************************************************************************************************
    '***************************************************************************************************************************
    '********                                     L E G    C A L C U L A T I O N                                       ********
    '********                                         K N O W N     D P S O L V E                                     ********
    '********                             C A L C U L A T E     F L O W I N     T H E    L E G                            ********
    '***************************************************************************************************************************
    '***************************************************************************************************************************
    '***************************************************************************************************************************
    Private Function LegCalcKnownDP(ByVal Leg As Int32) As Double
        'USE DERMICH METHOD TO ITERATE FOR FLOWRATE FOR THE KNOWN DP LEG ITERATE UNTIL ACCURACY IS WITHIN SOLUTION PRECISION
        'AND THEN SAVE THE FLOWRATE RESULT

        Dim dP_Calc_Old As Double
        Dim dP As Double
        Dim dPNew As Double
        Dim dPPrev As Double
        ' PrevDPPrevX holds the current flow-rate guess throughout the iteration and becomes the
        ' returned magnitude.
        Dim PrevDPPrevX As Double
        Dim dPNewX As Double
        Dim dPOldX As Double
        Dim PrevAccuracy As Double
        Dim DeltaAccuracy, dP_Calc As Double
        Dim dPX As Double
        ' FlowRateNew/dPNewX and FlowRateOldX/dPOldX are the two bracket ends: guesses whose
        ' result fell below the target and guesses at or above it.
        Dim FlowRateNew As Double
        Dim FlowRateOld As Double
        Dim Remainder As Int32
        Dim FlowRateOldX As Double
        Dim Iterations As Double
        Dim FirstPipeInLeg_JctIndex, LastPipeInLeg_JctIndex As Int32
        Dim L As Int32
        Dim FlowDirectionLeg As Int32
        Dim NoConvergence As Boolean
        Dim FindLocalConvergence As Int32
        Dim BaseX As Double
        Dim BaseAccuracy As Double
        'Find Flowing Direction (returns +1 or -1)
        If JctObj(SolverLegObj(Leg).FirstJctIndex).OutputPressureStag + SolverLegObj(Leg).dPAddLeg >= JctObj(SolverLegObj(Leg).LastJctIndex).OutputPressureStag Or SolverLegObj(Leg).LegType >= LegTypeEnum.LegIsSimplePlusPumpPipe And SolverLegObj(Leg).FlowLeg > 0 Then
            ' The leg is forward when the first junction's pressure plus the added leg pressure is
            ' at least the last junction's. Because And binds tighter than Or, a pump-type leg
            ' with positive existing flow is also taken as forward whatever the pressures.
            ' Otherwise the ends are swapped and the sign is -1.
            FirstPipeInLeg_JctIndex = SolverLegObj(Leg).FirstJctIndex
            LastPipeInLeg_JctIndex = SolverLegObj(Leg).LastJctIndex
            FlowDirectionLeg = 1
        Else
            FirstPipeInLeg_JctIndex = SolverLegObj(Leg).LastJctIndex
            LastPipeInLeg_JctIndex = SolverLegObj(Leg).FirstJctIndex
            FlowDirectionLeg = -1
        End If

        Iterations = 0.0
        ' The loop converges at a relative flow change of 1e-6, and local stall detection is tried
        ' once the change is within 100 times that (1e-4).
        BaseAccuracy = 0.000001       ' set accuracy to 1/10000 of 1 %

        ' Stays -1 unless DetectLocalIteration sets it to -2, which ends the loop early.
        FindLocalConvergence = -1


        ' The pressure difference is taken from the upstream end chosen above. dP adds the leg's
        ' added pressure only to test for zero net drive.
        dPPrev = JctObj(FirstPipeInLeg_JctIndex).OutputPressureStag - JctObj(LastPipeInLeg_JctIndex).OutputPressureStag                'get specified pressure drop across the leg
        dP = dPPrev + SolverLegObj(Leg).dPAddLeg  '...take out any added leg pressure drop (including pump)

        ' Zero net drive means no flow, so the function returns 0 without touching the choke
        ' status.
        If dP = 0.0 Then
            LegCalcKnownDP = 0.0
            GoTo TheEnd
        End If

        PrevAccuracy = dP                'initialize the previous dp -- keep for pump and continuing methods
        ' The first guess is the flow magnitude the leg currently holds.
        PrevDPPrevX = Abs(SolverLegObj(Leg).FlowLeg) 'initialize the previous flowrate -- keep for pump and continuing methods


        'ATTEMPT  SIMPLER METHOD IF POSSIBLE
        If (COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_AdiabaticFlow Or COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_IsothermalFlow) _
                   And (SolverLegObj(Leg).NumPipes = 1) And JctObj(LastPipeInLeg_JctIndex).CdASolverExists = False Then
            ' NoConvergence comes back as the simplified solver's choked flag. When it is set, the
            ' leg's first pipe is passed to SetPipesChokeStatus.
            LegCalcKnownDP = LegCalcKnownDPSimplified(Leg, FirstPipeInLeg_JctIndex, LastPipeInLeg_JctIndex, NoConvergence)
            If NoConvergence = True Then
                SolverLegObj(Leg).ChokeStatus = ChokeParams.CHOKED_REGULAR
                SetPipesChokeStatus(Leg, SolverLegObj(Leg).PipeIndex(1), 0)
            Else
                SolverLegObj(Leg).ChokeStatus = ChokeParams.UNCHOKED
                SetPipesChokeStatus(Leg, 0, 0)
            End If
            GoTo TheEnd
        End If


        'SET INITIAL FLOWRATE STEP
        'ONLY TAKE CONVERGED FLOWRATE FROM PREVIOUS ITERATION IF LEG CONVERGED
        'IF PREVIOUSLY USED PRESSURE DRIVER METHOD AND NOT CONVERGE, LEG CONVERGENCE FLAG WILL NOT BE SET SO PRESSURE DRIVER METHOD WILL BE USED

        L = 0
        ' L becomes -1 only on convergence. The loop also ends on the iteration limit, a stop from
        ' DetectLocalIteration, a solver error or cancellation.
        Do Until L = -1 Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations

            Iterations += 1
            ' ErrorFlag is reset every pass, so a nonzero value reflects only this pass's call.
            Dim ErrorFlag As Int32 = 0
            'CALCULATE PRESSURE DROP FROM THIS GUESS
            Call LegCalcKnownMdot(Leg, FlowDirectionLeg * Abs(PrevDPPrevX), dPX, NoConvergence, ErrorFlag, 0.99F, True)

            ' This is the target drop the guessed flow must reproduce: the end pressure difference
            ' plus the leg's hydrostatic and added pressure, plus any compressor contribution at
            ' the guessed flow. For pump legs the target therefore moves with the guess.
            dP_Calc = dPPrev + SolverLegObj(Leg).LegDP_Hydro + SolverLegObj(Leg).AddedTYPressureInLeg
            If SolverLegObj(Leg).IsAPumpInLeg = True Then
                dP_Calc += CalcCompressorDPInLeg(Leg, PrevDPPrevX)
            End If
            ' Any solver error, not only a fatal one, abandons the leg with the function value
            ' still at its default 0.
            If SolverError <> SolverErrorEnum.NO_ERRORS Then GoTo TheEnd

            'TURN ER FLAG OFF IF NO ERROR
            If ErrorFlag <> 0 Then
                ' Remainder keeps the last nonzero ErrorFlag. After the loop it is the value
                ' passed to SetPipesChokeStatus when the leg ends choked.
                Remainder = ErrorFlag
                ErrorFlag = 0
            End If


            'IF FLOW HAS PASSED THROUGH A REMAINING CV PIPE OR CHANGE MADE TO OUTPUT FLOW RATES UNCONVERGED, RE-PASS ITERATION
            If NoConvergence = True Then
                ' dP_Calc_Old tracks the smallest guess whose evaluation did not converge, and
                ' later upward steps are capped against it.
                If dP_Calc_Old = 0.0 Then
                    dP_Calc_Old = PrevDPPrevX
                Else
                    If PrevDPPrevX < dP_Calc_Old Then dP_Calc_Old = PrevDPPrevX
                End If


                ' The guess steps halfway back toward the previous guess. On the first pass
                ' FlowRateOld is 0, so the guess simply halves; for example, 10 becomes 5.
                PrevDPPrevX = 0.5 * (PrevDPPrevX + FlowRateOld)

                ' With FlowRateOld at 0 the change is |0 - 5| / 5 = 1, so a first-pass halving
                ' never counts as converged.
                DeltaAccuracy = Abs((FlowRateOld - PrevDPPrevX) / PrevDPPrevX)
                ' Stall detection runs only when AutoDetectLocal is -1 and the change is already
                ' within 100 times the tolerance.
                If DeltaAccuracy < BaseAccuracy * 100.0 And AutoDetectLocal = -1 Then
                    DetectLocalIteration(FirstPipeInLeg_JctIndex, "Flow Rate", 308, DeltaAccuracy, BaseAccuracy, FindLocalConvergence, BaseX)
                    If SolverError <= SolverErrorEnum.FATAL_SOLVER_ERROR Then GoTo TheEnd
                    If FindLocalConvergence = -2 Then Exit Do
                End If

                If DeltaAccuracy < BaseAccuracy Then L = -1

            Else
                ' dPNew combines the first-pipe junction pressure, the dPX result of
                ' LegCalcKnownMdot and the added leg pressure. When it comes out below dP_Calc,
                ' the guess is grown.
                dPNew = JctObj(FirstPipeInLeg_JctIndex).OutputPressureStag - dPX + SolverLegObj(Leg).dPAddLeg

                ' Here the change is measured before the guess is updated, that is, between the
                ' previous guess and the current one.
                DeltaAccuracy = Abs((FlowRateOld - PrevDPPrevX) / PrevDPPrevX)
                If DeltaAccuracy < BaseAccuracy * 100.0 And AutoDetectLocal = -1 Then
                    DetectLocalIteration(FirstPipeInLeg_JctIndex, "Flow Rate", 308, DeltaAccuracy, BaseAccuracy, FindLocalConvergence, BaseX)
                    If SolverError <= SolverErrorEnum.FATAL_SOLVER_ERROR Then GoTo TheEnd
                    If FindLocalConvergence = -2 Then Exit Do
                End If

                If DeltaAccuracy < BaseAccuracy Then
                    L = -1
                Else
                    PrevAccuracy = dPNew
                    FlowRateOld = PrevDPPrevX
                    ' The guess becomes the low-side bracket end (result below target) or the
                    ' high-side end (at or above target), and each side keeps its most recent
                    ' guess.
                    If dPNew < dP_Calc Then
                        FlowRateNew = PrevDPPrevX
                        dPNewX = dPNew
                    Else
                        FlowRateOldX = PrevDPPrevX
                        dPOldX = dPNew
                    End If
                    ' Once both sides are set, the next guess is interpolated linearly toward the
                    ' target. Example: flow 10 gave 4 and flow 20 gave 8 with a target of 6, so
                    ' the next guess is 10 + 10 * (6 - 4) / (8 - 4) = 15.
                    If FlowRateNew > 0.0 And FlowRateOldX > 0.0 Then
                        PrevDPPrevX = FlowRateNew + (FlowRateOldX - FlowRateNew) * (dP_Calc - dPNewX) / (dPOldX - dPNewX)
                    Else
                        ' With no bracket and a zero target, the guess moves by fixed factors: up
                        ' 30% if dPNew is negative, otherwise halved.
                        If dP_Calc = 0.0 Then
                            If dPNew < 0.0 Then
                                PrevDPPrevX = 1.3 * PrevDPPrevX
                            Else
                                PrevDPPrevX = 0.5 * PrevDPPrevX
                            End If
                        Else
                            ' This scaling corresponds to a result growing with the square of
                            ' flow. Example: flow 10 giving 4 against a target of 16 scales to 10
                            ' / Sqrt(0.25) = 20. If that would pass a positive cap, the guess
                            ' instead steps halfway to the cap.
                            If dP_Calc_Old < Sign(dPNew / dP_Calc) * PrevDPPrevX / Sqrt(Abs(dPNew / dP_Calc)) And dP_Calc_Old > 0.0 Then
                                PrevDPPrevX = 0.5 * (PrevDPPrevX + dP_Calc_Old)
                            Else
                                ' Below target, the guess grows 30% if that stays under the cap.
                                ' With no cap set (dP_Calc_Old is 0) that test fails and the
                                ' square-root estimate is used. Above target, the guess is halved.
                                If dPNew < dP_Calc Then
                                    If 1.3 * PrevDPPrevX < dP_Calc_Old Then
                                        PrevDPPrevX = 1.3 * PrevDPPrevX
                                    Else
                                        PrevDPPrevX = Sign(dPNew / dP_Calc) * PrevDPPrevX / Sqrt(Abs(dPNew / dP_Calc))
                                    End If
                                Else
                                    PrevDPPrevX = 0.5 * PrevDPPrevX
                                End If
                            End If
                        End If
                    End If
                End If
                'SET FLOWRATE TO MINIMUM ALLOWED IF PREIOUS FLOWRATE BECOME TOO LOW
                If Abs(PrevDPPrevX) < FlowRateMinAllowed Then
                    ' Keeps the guess from collapsing toward zero, where the relative-change
                    ' division on the next pass would blow up.
                    PrevDPPrevX = FlowRateMinAllowed
                End If
            End If
            ' Cancellation exits with the function value still 0.
            If CancelSolver() = True Then GoTo TheEnd
        Loop

        ' Hitting the limit keeps the last guess as the result, and SetLocalIterationStrings
        ' records the unconverged flow at the first junction.
        If Iterations > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(FirstPipeInLeg_JctIndex, "Flow Rate", 208, DeltaAccuracy, BaseAccuracy)
        End If
        ' The returned sign is decided again from the end pressures alone, without the pump-leg
        ' clause used to choose the direction.
        With SolverLegObj(Leg)
            'Set Flow Direction
            If JctObj(.FirstJctIndex).OutputPressureStag + .dPAddLeg >= JctObj(.LastJctIndex).OutputPressureStag Then
                'Same Direction
                LegCalcKnownDP = PrevDPPrevX
            Else
                'Opposite Direction
                LegCalcKnownDP = -PrevDPPrevX
            End If

            'GO THROUGH ALL PIPES IN LEG AND SET PIPE CHOKE FLAGS SO PLOT CAN LIGHT UP PIPES LEADING INTO CHOKED PIPE
            dPX = Abs(dPX)
            ' No drop means unchoked, and a last evaluation without convergence means choked.
            ' Otherwise a non-positive low-side value dPNewX counts as choked.
            If dPX = 0.0 Then
                .ChokeStatus = ChokeParams.UNCHOKED
            ElseIf NoConvergence = True Then
                .ChokeStatus = ChokeParams.CHOKED_REGULAR
            Else
                If dPNewX > 0.0 Then
                    .ChokeStatus = ChokeParams.UNCHOKED
                Else
                    .ChokeStatus = ChokeParams.CHOKED_REGULAR
                End If
            End If
            ' A choked status survives only if some pass reported a nonzero ErrorFlag. Otherwise
            ' the pipe flags are cleared and the leg is forced unchoked.
            If Remainder > 0 And .ChokeStatus >= ChokeParams.CHOKED_REGULAR Then
                SetPipesChokeStatus(Leg, Remainder, 0)
            Else
                SetPipesChokeStatus(Leg, 0, 0)
                .ChokeStatus = ChokeParams.UNCHOKED
            End If

        End With

        If SolverError <= SolverErrorEnum.FATAL_SOLVER_ERROR Then GoTo TheEnd

TheEnd:
    End Function

    ''' <summary>
    ''' Decides from the method's fL/D functions whether the single pipe chokes, then iterates the
    ''' inlet Mach number until the pipe's total resistance is matched. It returns the flow
    ''' parameter Slope. All arguments are ByRef, and IsChoked is written on both branches.
    ''' </summary>
    Public Function LegCalcKnownDPSimplified(ByRef Leg As Int32, ByRef JctUp As Int32, ByRef JctDown As Int32, ByRef IsChoked As Boolean) As Double

        ' Both branches stop when the inlet Mach changes by less than AccuracyMethod1 (1e-5) or
        ' after maxit2 passes.
        Const maxit2 As Long = 500
        Dim AccuracyMethod1, dP, fric, KLDID As Single
        Dim fLD_up, fLD_dwn As Single
        Dim fLD_input, Slope, SlopeOld, Slope_Old, MachDwn As Double
        Dim PipeNumUp, PipeNumDwn, PipeIndex As Int32
        Dim F_input, avgFlow, M1_input, M2_input As Double
        Dim it As Long
        Dim TUp, TStatic_Dwn1, TStatic_Dwn2, TStatic_Up As Double
        Dim PUp, PStatic_Dwn1, PStatic_Dwn2, PStatic_Up As Double
        Dim GammaUp, ZUp, RgUp, Re As Double
        PipeIndex = SolverLegObj(Leg).PipeIndex(1)
        With SolverLegObj(Leg)
            ' The caller's upstream junction is mapped onto the pipe's ends, so reversed flow
            ' reads its properties from the pipe's downstream end.
            If JctUp = PipeObj(PipeIndex).JctIndexAtPipeEnd(PipeEndEnum.UpstreamPipeEnd) Then
                PipeNumUp = PipeEndEnum.UpstreamPipeEnd
                PipeNumDwn = PipeEndEnum.DownstreamPipeEnd
            Else
                PipeNumUp = PipeEndEnum.DownstreamPipeEnd
                PipeNumDwn = PipeEndEnum.UpstreamPipeEnd

            End If
        End With


        PUp = JctObj(JctUp).OutputPressureStag
        ' PStatic_Dwn1 starts as the downstream junction's stagnation pressure, and the stagnation
        ' temperature is carried unchanged from upstream.
        PStatic_Dwn1 = JctObj(JctDown).OutputPressureStag
        TUp = JctObj(JctUp).OutputTemperatureStag
        TStatic_Dwn1 = TUp
        With PipeObj(PipeIndex)
            GammaUp = .OutputGamma(PipeNumUp)
            ZUp = .OutputZ(PipeNumUp)
            RgUp = .OutputRg(PipeNumUp)
            ' F_input is the flow a Mach-1 exit would carry at the downstream pressure. M1_input
            ' is the inlet Mach for that flow at upstream conditions, and fLD_input is the
            ' method's fL/D from that Mach.
            F_input = .Area(diaChangeEnum.diaSolverReduced) * PStatic_Dwn1 * MachFunction(1.0#, GammaUp, ZUp, RgUp) / Sqrt(Abs(TStatic_Dwn1))
            M1_input = M_Trans(F_Trans(PUp, TUp, F_input, .Area(diaChangeEnum.diaSolverReduced)), ZUp, GammaUp, RgUp)
            If COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_AdiabaticFlow Then
                fLD_input = fL_D_Adiabatic(M1_input, GammaUp)
            ElseIf COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_IsothermalFlow Then
                fLD_input = fL_D_Isothermal(M1_input, GammaUp)
            End If


            ' Static exit conditions at Mach 1 feed the Reynolds number and friction factor for
            ' F_input.
            Call GetPandTStatic(PipeIndex, PStatic_Dwn1, TStatic_Dwn1, 1.0#, GammaUp, RgUp, PStatic_Dwn2, TStatic_Dwn2, -1.0#)

            Re = Re_Arrow(PipeIndex, F_input, TStatic_Dwn2, PStatic_Dwn2, False, False, 0.0, 0.0, 0.0, 0.0)

            ' The loss K is turned into an equivalent friction term as K * D / L, so KLDID = f * L
            ' / D + K is the pipe's total resistance.
            fric = f_factor(PipeIndex, F_input, Re, False, -1.0F, True) + GetPipeKFactor(PipeIndex, -1.2201901E+20F) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet
            KLDID = fric * .LengthTotalFeet / .IDFeet(diaChangeEnum.diaSolverReduced)

            'START AT LOW FLOWRATE TO TEST FOR CHOKING
            If .OutputMachNumber(PipeNumUp) <= M1_input Then
                M2_input = .OutputMachNumber(PipeNumUp)
            Else
                M2_input = M1_input / 2
            End If
            If M2_input = 0.0 Then M2_input = 0.1
        End With

        dP = 1.0
        AccuracyMethod1 = 0.00001
        it = 0

        ' The choked branch is taken when the pipe's resistance is below fLD_input, or whenever
        ' the downstream pressure is zero.
        If KLDID < fLD_input Or PStatic_Dwn1 = 0.0 Then
            With PipeObj(PipeIndex)
                While Not (dP < AccuracyMethod1 Or it > maxit2)

                    ' Each pass takes the flow from the current inlet Mach, the friction at that
                    ' flow, and then the inlet Mach whose fL/D to the choked exit Mach (1
                    ' adiabatic, 1/Sqrt(gamma) isothermal) equals KLDID.
                    it += 1
                    'Slope Calculation
                    SlopeOld = M2_input
                    Slope = .Area(diaChangeEnum.diaSolverReduced) * PUp * MachFunction(M2_input, GammaUp, ZUp, RgUp) / Sqrt(Abs(TUp))
                    Call GetPandTStatic(PipeIndex, PUp, TUp, M2_input, GammaUp, RgUp, PStatic_Up, TStatic_Up, -1.0#)

                    Re = Re_Arrow(PipeIndex, Slope, TStatic_Up, PStatic_Up, False, False, 0.0, 0.0, 0.0, 0.0)

                    fric = f_factor(PipeIndex, Slope, Re, False, -1.0F, True) + GetPipeKFactor(PipeIndex, -1.2201901E+20F) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet
                    KLDID = fric * .LengthTotalFeet / .IDFeet(diaChangeEnum.diaSolverReduced)
                    If COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_AdiabaticFlow Then
                        MachDwn = 1.0
                        M2_input = MachAdiabaticFromfL_D(MachDwn, 1, GammaUp, KLDID, IsChoked, M2_input)
                    ElseIf COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_IsothermalFlow Then
                        MachDwn = 1.0 / GammaUp ^ 0.5
                        M2_input = MachIsothermalFromfL_D(MachDwn, 1, GammaUp, KLDID, IsChoked, M2_input, 1.0#)
                    End If
                    dP = Abs(SlopeOld - M2_input)
                End While
                ' IsChoked is set True even if the Mach iteration ran out of passes.
                IsChoked = True
                ' The downstream pressure is back-solved by inverting the flow formula at the exit
                ' Mach, replacing the junction value.
                PStatic_Dwn1 = Slope * Sqrt(Abs(TStatic_Dwn1)) / (.Area(diaChangeEnum.diaSolverReduced) * MachFunction(MachDwn, GammaUp, ZUp, RgUp))
                Call GetPandTStatic(PipeIndex, PStatic_Dwn1, TStatic_Dwn1, MachDwn, GammaUp, RgUp, PStatic_Dwn2, TStatic_Dwn2, -1.0#)
            End With
        Else
            'NOT CHOKED
            IsChoked = False
            With PipeObj(PipeIndex)
                Slope = .Area(diaChangeEnum.diaSolverReduced) * PUp * MachFunction(M2_input, GammaUp, ZUp, RgUp) / Sqrt(Abs(TUp))
                ' Gives the exit Mach for the starting flow at the fixed downstream pressure.
                MachDwn = M_Trans(F_Trans(PStatic_Dwn1, TStatic_Dwn1, Slope, .Area(diaChangeEnum.diaSolverReduced)), ZUp, GammaUp, RgUp)

                While Not (dP < AccuracyMethod1 Or it > maxit2)

                    it += 1
                    'Slope Calculation
                    SlopeOld = M2_input
                    Call GetPandTStatic(PipeIndex, PUp, TUp, M2_input, GammaUp, RgUp, PStatic_Up, TStatic_Up, -1.0#)

                    Re = Re_Arrow(PipeIndex, Slope, TStatic_Up, PStatic_Up, False, False, 0.0, 0.0, 0.0, 0.0)
                    fric = f_factor(PipeIndex, Slope, Re, False, -1.0F, True) + GetPipeKFactor(PipeIndex, -1.2201901E+20F) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet
                    KLDID = fric * .LengthTotalFeet / .IDFeet(diaChangeEnum.diaSolverReduced)
                    If COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_AdiabaticFlow Then

                        fLD_up = fL_D_Adiabatic(M2_input, GammaUp)
                        fLD_dwn = fL_D_Adiabatic(MachDwn, GammaUp)

                    ElseIf COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_IsothermalFlow Then
                        fLD_up = fL_D_Isothermal(M2_input, GammaUp)
                        fLD_dwn = fL_D_Isothermal(MachDwn, GammaUp)
                    End If

                    Slope_Old = Slope
                    ' The flow is scaled by the square root of the fL/D available between inlet
                    ' and exit Mach over the pipe's resistance, and only half the step is taken.
                    ' Example: a ratio of 1.21 gives a full step of 1.1 times, relaxed to 1.05
                    ' times.
                    Slope = Slope * Pow((fLD_up - fLD_dwn) / KLDID, 0.5)
                    Slope = Slope_Old + 0.5 * (Slope - Slope_Old)
                    ' Both end Mach numbers are re-derived from the new flow, with the downstream
                    ' pressure held at the junction value.
                    M2_input = M_Trans(F_Trans(PUp, TUp, Slope, .Area(diaChangeEnum.diaSolverReduced)), ZUp, GammaUp, RgUp)
                    MachDwn = M_Trans(F_Trans(PStatic_Dwn1, TStatic_Dwn1, Slope, .Area(diaChangeEnum.diaSolverReduced)), ZUp, GammaUp, RgUp)

                    dP = Abs(SlopeOld - M2_input)
                End While
                Call GetPandTStatic(PipeIndex, PStatic_Dwn1, TStatic_Dwn1, MachDwn, GammaUp, RgUp, PStatic_Dwn2, TStatic_Dwn2, -1.0#)
            End With
        End If
        'CALCULATE FLOW RATE AT UPSTREAM END - BASED ON MACH NUMBER FROM ITERATION
        avgFlow = Slope
        ' Failure needs both the pass cap and a last Mach change above 1e-4, so a capped run
        ' within that looser bound is still accepted. On failure the outputs are left unwritten
        ' but Slope is still returned.
        If it > maxit2 And dP > AccuracyMethod1 * 10.0F Then
            If EXE_Mode = False Then
            End If
            If COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_AdiabaticFlow Then
                SolverError = SolverErrorEnum.ADIABATIC_METHOD_ERROR
            ElseIf COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethod_IsothermalFlow Then
                SolverError = SolverErrorEnum.ISOTHERMAL_METHOD_ERROR
            End If
        Else
            With PipeObj(PipeIndex)
                'ASSIGN PIPE OUTPUT VALUES TO THE SECOND JUNCTION
                .OutputMachNumber(PipeNumUp) = M2_input
                .OutputMachNumber(PipeNumDwn) = MachDwn
                .OutputTemperatureStag(PipeNumDwn) = TUp ' fixed
                .OutputEnthalpyStag(PipeNumDwn) = .OutputEnthalpyStag(PipeNumUp)   ' fixed
                .OutputPressureStag(PipeNumDwn) = PStatic_Dwn1 'change
                .OutputZ(PipeNumDwn) = .OutputZ(PipeNumUp) ' fixed
                .OutputGamma(PipeNumDwn) = .OutputGamma(PipeNumUp) ' fixed

                .OutputASonic(PipeNumDwn) = a_sonic(PipeIndex, TStatic_Dwn2, PStatic_Dwn2, .OutputZ(PipeNumDwn), .OutputGamma(PipeNumDwn), .OutputRg(PipeNumDwn))

                .OutputRhoStatic(PipeNumDwn) = rho(PipeIndex, PStatic_Dwn2, TStatic_Dwn2, .OutputRg(PipeNumDwn), .OutputZ(PipeNumDwn))
                ' A steam-calculation error from rho stops before the static temperature and
                ' pressure are written.
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo TheEnd
                .OutputTemperatureStatic(PipeNumDwn) = TStatic_Dwn2
                .OutputPressureStatic(PipeNumDwn) = PStatic_Dwn2
            End With

        End If

TheEnd:
        ' The flow parameter is returned on every path, including when SolverError was set.
        LegCalcKnownDPSimplified = Slope

    End Function

#End Region


End Module
