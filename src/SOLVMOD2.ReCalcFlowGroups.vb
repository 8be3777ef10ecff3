' Post-processing and iteration routines for a compressible-flow network solver, working on the
' shared PipeObj, JctObj and SolverLegObj arrays. ReCalcFlowGroups picks the legs in a given
' flow-group range and repeatedly calls UpdateLegWithKnownFlow with 0 on them. It stops revisiting
' a leg once the stagnation pressure and enthalpy at a chosen pipe end settle. ReinitializeChempak
' compares one object's output concentrations with the shared OldConcentration array and
' overwrites it, so each answer depends on the object checked before it. RestrictionMachNumber
' derives a junction's Mach number from its first pipe's end state, and
' CalcInternalResultsForSimpliedMethods fills interior pipe stations for solution methods 6 and 7
' from station 0.
Option Strict Off
Option Explicit On

Partial Module SOLVMOD2

    ''' <summary>
    ''' ChangeFlag comes back True when at least one leg was queued for solving, but it is reset to
    ''' False at the end when the model has only one solver leg.
    ''' </summary>
    Public Sub ReCalcFlowGroups(ByVal FlowGroupTypeMin As CLegObject.leggroupEnum, ByVal FlowGroupTypeMax As CLegObject.leggroupEnum, ByRef ChangeFlag As Boolean)

        'Review FlowGroups and see if Leg flows can be determined.

        'Set to 0 if the leg flows have not be solved for
        'Set to 1 if the leg flows are equal to zero
        'Set to -1 if the leg flows have already been solved for

        Dim LegSolved() As Integer
        Dim i, LegIndex, EndName, LegEndJctIndex, OtherEndJctIndex As Integer
        ' Limit is the relative tolerance that both the pressure and the enthalpy change must fall
        ' under before a leg counts as solved.
        Dim Limit, P2o, C2o, h2o_Other As Single

        Dim SaveLastEnd As Integer
        Dim LastPipe As Integer
        Dim PipeEndIndex As Integer
        Dim EnthalpyLimit As Single
        Dim InvalidConditionFlag As Boolean
        Dim RepeatFlag As Boolean
        Dim SaveRepeatFlag As Boolean
        Dim theJctObj As CLegObject

        Dim counter As Integer
        Dim jctIndex2 As Integer
        Dim theJctObj2 As CLegObject

        ' LegSolved is indexed 1 to NumSolverLegObjs like SolverLegObj, and element 0 is never
        ' used.
        ReDim LegSolved(NumSolverLegObjs)

        ' When both flags are set, a runtime error skips only the failing statement, and any
        ' variable it would have assigned keeps its earlier value.
        If EXE_Mode And ErrorTrap Then
            On Error Resume Next
        End If

        Limit = 0.0001
        ChangeFlag = False
        For LegIndex = 1 To NumSolverLegObjs
            theJctObj2 = SolverLegObj(LegIndex)
            ' A choke-dependent leg is always queued, whatever its type or group. For example,
            ' with the group range 2 to 3, a pipe-type leg in group 3 gets 0, one in group 4 gets
            ' 1 and one in group 1 gets -1. A closed leg that is not choke dependent gets 1.
            If (theJctObj2.LegType < CLegObject.legtypeEnum.legtypeClosed And theJctObj2.LegType >= CLegObject.legtypeEnum.legTypePipe And theJctObj2.FlowGroup >= FlowGroupTypeMin And theJctObj2.FlowGroup <= FlowGroupTypeMax) Or theJctObj2.ChokeStatus = ChokeParams.CHOKE_DEPENDENT Then
                ChangeFlag = True
                LegSolved(LegIndex) = 0
            ElseIf theJctObj2.FlowGroup > FlowGroupTypeMax Or theJctObj2.LegType = CLegObject.legtypeEnum.legtypeClosed Then
                LegSolved(LegIndex) = 1
            Else
                LegSolved(LegIndex) = -1
            End If
        Next LegIndex

        'set flag so we do not execute code when no flow groups
        'changed flag in the past.  If flags are not set there is no
        'need to loop through all circuits where no circuit would be
        'gathered with this flow group.

        If Not ChangeFlag Then Exit Sub

        'Recalc Any Branch Flows

        RepeatFlag = True
        ' Every update sets RepeatFlag, and only a leg marked -1 drops out of later passes. The
        ' loop therefore ends on the first pass in which no leg still marked 0 reaches an update.
        Do While RepeatFlag
            RepeatFlag = False

            For LegIndex = 1 To NumSolverLegObjs

                theJctObj = SolverLegObj(LegIndex)

                ' Legs marked 1 or -1 are skipped, so only queued legs are ever updated.
                If (theJctObj.LegType >= CLegObject.legtypeEnum.legTypePipe Or theJctObj.ChokeStatus = ChokeParams.CHOKE_DEPENDENT) And LegSolved(LegIndex) = 0 Then

                    For EndName = 1 To 2
                        LegEndJctIndex = theJctObj.JctIndexAtEndPoint(EndName)

                        InvalidConditionFlag = True

                        ' First case: a boundary pressure is known at this end and the leg is not
                        ' closed inside, so the update can start from this end.
                        If IsKnownPressureAtEndOfLeg(LegIndex, EndName) And Not LegClosedByInternalJct(LegIndex) Then

                            ' Convergence is judged at the opposite end. For end 1 that is the
                            ' last pipe at end 2; for end 2 it is the first pipe at end 1.
                            If EndName = 1 Then
                                SaveLastEnd = 2
                                LastPipe = theJctObj.LastPipeIndex
                            Else
                                SaveLastEnd = 1
                                LastPipe = theJctObj.PipeIndex(1)
                            End If

                            OtherEndJctIndex = theJctObj.JctIndexAtEndPoint(SaveLastEnd)
                            PipeEndIndex = SolveMod.FindPipeEndpoint(LastPipe, OtherEndJctIndex)

                            ' The pressure and enthalpy at the chosen pipe end are read before the
                            ' update, so the change it causes can be measured.
                            P2o = PipeObj(LastPipe).OutputPressureStag(PipeEndIndex)
                            h2o_Other = PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex)

                            UpdateLegWithKnownFlow(LegIndex, 0, OtherEndJctIndex)

                            ' The pass's previous RepeatFlag is kept so the NaN case below can
                            ' withdraw only this leg's request.
                            SaveRepeatFlag = RepeatFlag
                            RepeatFlag = True

                            ' This is the relative change in stagnation pressure. For example, 100
                            ' before and 100.005 after gives about 5e-5, which is under Limit.
                            C2o = (PipeObj(LastPipe).OutputPressureStag(PipeEndIndex) - P2o) / PipeObj(LastPipe).OutputPressureStag(PipeEndIndex)
                            ' If both the old and new pressures are zero, the ratio is 0/0 = NaN.
                            ' This leg's repeat request is then withdrawn so it alone cannot keep
                            ' the outer loop revisiting this leg.
                            If Single.IsNaN(C2o) Then
                                RepeatFlag = SaveRepeatFlag
                                Exit For
                            End If
                            ' This is the relative enthalpy change. If the new value is 0 but the
                            ' old one was not, it is set to 1, so the leg cannot pass as
                            ' converged.
                            If PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex) <> 0 Then
                                EnthalpyLimit = (PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex) - h2o_Other) / PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex)
                            Else
                                If PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex) = 0 And h2o_Other = 0 Then
                                    EnthalpyLimit = 0
                                Else
                                    EnthalpyLimit = 1
                                End If
                            End If

                            ' With enthalpy matching disabled, only the pressure change decides
                            ' convergence.
                            If SolutionData.DisableEnthalpyMatchLogic Then EnthalpyLimit = 0

                            ' InvalidConditionFlag is still True in this branch, so the two
                            ' tolerances alone decide whether the leg is marked solved.
                            If Math.Abs(C2o) < Limit And Math.Abs(EnthalpyLimit) < Limit And InvalidConditionFlag Then LegSolved(LegIndex) = -1

                            ' This leaves the EndName loop, so once end 1 triggers an update, end
                            ' 2 is not examined in the same pass.
                            Exit For

                        Else
                            ' Second case: the leg can be solved from its neighbours when any
                            ' other leg at this end's junction is already solved, and only the
                            ' first one found is acted on.
                            For counter = 1 To JctObj(LegEndJctIndex).NumLegsAtJct
                                jctIndex2 = JctObj(LegEndJctIndex).LegsAtJct(counter)
                                If LegSolved(jctIndex2) = -1 And Not (LegIndex = jctIndex2) Then
                                    ' The sign of FlowLeg selects the set of rules. When the other
                                    ' end's pressure is known, the comparison pipe is the one at
                                    ' this end.
                                    If theJctObj.FlowLeg >= 0 Then
                                        'this is the flow going away from me
                                        If EndName = 1 And IsKnownPressureAtEndOfLeg(LegIndex, 2) Then
                                            SaveLastEnd = 1
                                            LastPipe = theJctObj.PipeIndex(1)
                                        ElseIf EndName = 2 And IsKnownPressureAtEndOfLeg(LegIndex, 1) Then
                                            SaveLastEnd = 2
                                            LastPipe = theJctObj.LastPipeIndex
                                        Else
                                            'this is the flow into the junction
                                            i = EndName

                                            ' At flow-control valves, flow-controlled pumps and
                                            ' pumps in control state 4, the opposite end is used.
                                            ' Clearing InvalidConditionFlag keeps the leg at 0, so
                                            ' later passes revisit it.
                                            If JctIsFCV(LegEndJctIndex) Or JctIsFlowPump(LegEndJctIndex) Or PUMPMod.PumpCtrlState(LegEndJctIndex) = 4 Then
                                                'choose opposite of current end and note that the solved for leg will be solved for zero flow
                                                'the FCV could be bypassed
                                                i = OtherEndPoint(EndName)
                                                InvalidConditionFlag = False
                                            ElseIf JctIsPRV(LegEndJctIndex) And theJctObj.LastJctIndex = LegEndJctIndex Then
                                                'at the discharge side of a prv leg. the leg flow is always in the direction
                                                'of the flow direction.
                                                i = 1
                                                InvalidConditionFlag = False
                                            ElseIf JctIsPSV(LegEndJctIndex) And theJctObj.FirstJctIndex = LegEndJctIndex Then
                                                'at the inlet side of a psv.  the leg flow is always in the direction
                                                'of the flow direction.
                                                i = 2
                                                InvalidConditionFlag = False
                                            ElseIf JctIsControlDischargePressurePump(LegEndJctIndex) And theJctObj.LastJctIndex = LegEndJctIndex Then
                                                i = 1
                                                InvalidConditionFlag = False
                                            ElseIf JctIsControlDischargePressurePump(LegEndJctIndex) And theJctObj.FirstJctIndex = LegEndJctIndex Then
                                                i = 2
                                                InvalidConditionFlag = False
                                            ElseIf (LegClosedByInternalJct(LegIndex)) Then
                                                'this is a dead end that leads to a pressure.
                                                If theJctObj.FirstJctIndex = LegEndJctIndex Then
                                                    i = 2
                                                Else
                                                    i = 1
                                                End If
                                                InvalidConditionFlag = False
                                            End If

                                            ' i = 1 selects the last pipe at end 2 for comparison;
                                            ' any other value selects the first pipe at end 1.
                                            If i = 1 Then
                                                SaveLastEnd = 2
                                                LastPipe = theJctObj.LastPipeIndex
                                            Else
                                                SaveLastEnd = 1
                                                LastPipe = theJctObj.PipeIndex(1)
                                            End If
                                        End If
                                        ' OtherEndJctIndex is also the junction handed to
                                        ' UpdateLegWithKnownFlow and checked for open legs below.
                                        OtherEndJctIndex = theJctObj.JctIndexAtEndPoint(SaveLastEnd)
                                        PipeEndIndex = SolveMod.FindPipeEndpoint(LastPipe, OtherEndJctIndex)

                                        P2o = PipeObj(LastPipe).OutputPressureStag(PipeEndIndex)
                                        h2o_Other = PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex)
                                        UpdateLegWithKnownFlow(LegIndex, 0, OtherEndJctIndex)
                                    Else
                                        ' Negative FlowLeg: a known pressure at this same end
                                        ' makes the comparison happen at the opposite end.
                                        If EndName = 1 And IsKnownPressureAtEndOfLeg(LegIndex, 1) Then
                                            SaveLastEnd = 2
                                            LastPipe = theJctObj.LastPipeIndex
                                            OtherEndJctIndex = theJctObj.JctIndexAtEndPoint(SaveLastEnd)
                                        ElseIf EndName = 2 And IsKnownPressureAtEndOfLeg(LegIndex, 2) Then
                                            SaveLastEnd = 1
                                            LastPipe = theJctObj.PipeIndex(1)
                                            OtherEndJctIndex = theJctObj.JctIndexAtEndPoint(SaveLastEnd)
                                        ElseIf JctIsPRV(LegEndJctIndex) And theJctObj.LastJctIndex = LegEndJctIndex Then
                                            'at the discharge side of a prv
                                            'hence this is the high pressure end
                                            InvalidConditionFlag = False
                                            ' For the pressure-reducing and pressure-sustaining
                                            ' valve cases, the comparison point is this junction
                                            ' itself, and SaveLastEnd is not used.
                                            OtherEndJctIndex = theJctObj.LastJctIndex
                                            LastPipe = theJctObj.PipeIndex(theJctObj.NumPipes)
                                        ElseIf JctIsPSV(LegEndJctIndex) And theJctObj.FirstJctIndex = LegEndJctIndex Then
                                            'at the inlet side of a psv.
                                            'hence this is the high pressure end
                                            'high pressure end based on flow
                                            InvalidConditionFlag = False
                                            OtherEndJctIndex = theJctObj.FirstJctIndex
                                            LastPipe = theJctObj.PipeIndex(1)
                                        ElseIf theJctObj.FirstJctIndex = LegEndJctIndex Then
                                            'this is generated when the leg is flow u-shaped and originates from a pressure.
                                            SaveLastEnd = 2
                                            LastPipe = theJctObj.LastPipeIndex
                                            OtherEndJctIndex = theJctObj.JctIndexAtEndPoint(SaveLastEnd)
                                        Else
                                            SaveLastEnd = 1
                                            LastPipe = theJctObj.PipeIndex(1)
                                            OtherEndJctIndex = theJctObj.JctIndexAtEndPoint(SaveLastEnd)
                                        End If
                                        PipeEndIndex = SolveMod.FindPipeEndpoint(LastPipe, OtherEndJctIndex)

                                        P2o = PipeObj(LastPipe).OutputPressureStag(PipeEndIndex)
                                        h2o_Other = PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex)

                                        UpdateLegWithKnownFlow(LegIndex, 0, OtherEndJctIndex)
                                    End If

                                    ' A solver error raised inside UpdateLegWithKnownFlow aborts
                                    ' the whole routine, leaving any remaining legs untouched.
                                    If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

                                    ' Any update in this branch requests another pass.
                                    RepeatFlag = True

                                    ' A comparison junction with only one open leg is a dead end,
                                    ' so the leg is treated as converged at once (both changes 0).
                                    If JctObj(OtherEndJctIndex).NumOpenLegsAtJct = 1 Then
                                        C2o = 0
                                        EnthalpyLimit = 0
                                    Else
                                        C2o = (PipeObj(LastPipe).OutputPressureStag(PipeEndIndex) - P2o) / PipeObj(LastPipe).OutputPressureStag(PipeEndIndex)
                                        If PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex) <> 0 Then
                                            EnthalpyLimit = (PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex) - h2o_Other) / PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex)
                                        Else
                                            If PipeObj(LastPipe).OutputEnthalpyStag(PipeEndIndex) = 0 And h2o_Other = 0 Then
                                                EnthalpyLimit = 0
                                            Else
                                                EnthalpyLimit = 1
                                            End If
                                        End If
                                    End If

                                    If SolutionData.DisableEnthalpyMatchLogic Then EnthalpyLimit = 0

                                    ' The leg is marked solved only when both changes are under
                                    ' Limit and no valve or pump rule cleared
                                    ' InvalidConditionFlag.
                                    If Math.Abs(C2o) < Limit And Math.Abs(EnthalpyLimit) < Limit And InvalidConditionFlag Then LegSolved(LegIndex) = -1

                                    'note that this leg is originating from 1 end or 2 end.
                                    'we have an index to a know boundary pressure at 1  or 2 end.
                                    'the other end only has 1 unknown leg.  This leg can be solved for by just updating
                                    'the single unkown leg.

                                    Exit For
                                End If
                            Next

                        End If

                        ' Errors are checked after each end as well as after each leg, so no
                        ' further end or leg is processed once SolverError is set.
                        If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

                        ' A leg solved from end 1 does not go on to examine end 2.
                        If LegSolved(LegIndex) = -1 Then Exit For

                    Next EndName

                End If

                If SolverError <> SolverErrorEnum.NO_ERRORS Then
                    Exit Sub
                End If

            Next LegIndex

            ' UpdateTimer runs once per full pass over the legs, not once per leg.
            UpdateTimer()

        Loop

        ' With a single solver leg, the caller is told nothing changed, even if updates ran.
        If NumSolverLegObjs = 1 Then
            ChangeFlag = False
        End If

        ' Mixture flags are refreshed only when concentration balancing is active, after all leg
        ' updates are done.
        If SolutionData.ConcentrationBalance Then
            UpdateDynamicMixtureFlags()
        End If

    End Sub

    ''' <summary>
    ''' Index and ObjType select either a pipe or a junction. The result is True when any pure-fluid
    ''' concentration differs from the stored one by more than the tolerance.
    ''' </summary>
    Public Function ReinitializeChempak(ByRef Index As Integer, ByRef ObjType As objtypesEnum) As Boolean
        Dim i As Integer
        Dim ok As Boolean
        Dim c1 As Double
        Dim c2 As Double
        Dim tolerance As Single
        Dim Error_Renamed As Single
        Const TruncateZero As Double = 0.0000000001

        ' In this mode the function always answers True, and OldConcentration is left untouched.
        If UpdateChempakEveryCall Then
            ReinitializeChempak = True
            Exit Function
        End If

        ok = False
        tolerance = 0.00001
        For i = 1 To NumberOfPureFluids
            If ObjType = objtypesEnum.objtypePipe Then
                c2 = PipeObj(Index).OutputConc(i)
            Else
                c2 = JctObj(Index).OutputConc(i)
            End If
            c1 = OldConcentration(i)
            ' Values under 1e-10 count as zero, so tiny noise in both the old and new values gives
            ' no error.
            If c2 < TruncateZero Then
                If c1 < TruncateZero Then
                    Error_Renamed = 0
                Else
                    ' When the new value is effectively zero, the old value itself is the error.
                    ' For example, an old 0.001 exceeds 1e-5 and returns True.
                    Error_Renamed = Math.Abs(c1)
                End If
            ElseIf c2 > 0.0 Then
                ' This is the relative change. For example, 0.5 to 0.50001 gives about 2e-5, which
                ' is over 1e-5.
                Error_Renamed = Math.Abs((c2 - c1) / c2)
            Else
                Error_Renamed = Math.Abs(c1)
            End If
            ' The loop keeps going after a change is found, so every entry of OldConcentration is
            ' refreshed on each call.
            If Error_Renamed > tolerance Then
                ok = True
            End If
            OldConcentration(i) = c2
        Next
        ReinitializeChempak = ok
    End Function

    ''' <summary>
    ''' Z1 is also an output: it receives the compressibility at the pipe end, except when the first
    ''' check exits early.
    ''' </summary>
    Public Function RestrictionMachNumber(ByRef JctIndex As Integer, ByRef Z1 As Double) As Double
        Dim A_orifice, tolerance As Single
        Dim P1, T1, Flow, Gamma, Rg As Double
        Dim PipeIndex, EndPointIndex As Integer

        ' Junctions using special condition solver 1, or closed by anything, return the special
        ' output flag, and Z1 is not assigned.
        If JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
            RestrictionMachNumber = GetSpecialOutputFlags(3, False)
            Exit Function
        End If

        tolerance = 0.0001

        ' With database source 2, the property package gets this junction's concentrations before
        ' any property-dependent calls.
        If SystemData.DatabaseSource = 2 Then Chempak.AFTSetConcentrations(NumberOfPureFluids, JctIndex, objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)
        ' Only the junction's first connected pipe supplies the upstream state.
        PipeIndex = JctObj(JctIndex).PipeIndex(1)
        EndPointIndex = SolveMod.FindPipeEndpoint(PipeIndex, JctIndex)

        'Get flow area
        A_orifice = JctObj(JctIndex).CdASolver(True)

        ' When the pipe meets the junction at its end 1, the area from CdASolver is kept
        ' unchanged.
        If EndPointIndex = 1 Then
            'if end point is 1 then an error has occured.
        ElseIf A_orifice > 0 And PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR Then
            'convert from equivalent circle diameter to flow area for downstream of orifice
            A_orifice = FindSonicAreaForOutput(JctIndex, -1.0E+30F)
        End If

        ' Z1 is set before the pipe-count and zero-area checks, so callers still get it when the
        ' special flag is returned.
        Z1 = PipeObj(PipeIndex).OutputZ(EndPointIndex)

        If JctObj(JctIndex).NumberOfPipes <= 2 Then

            If A_orifice = 0 Then
                RestrictionMachNumber = GetSpecialOutputFlags(3, False)
                Exit Function
            End If

            With PipeObj(PipeIndex)

                'find the mach number at the restriction.
                P1 = .OutputPressureStag(EndPointIndex)
                T1 = .OutputTemperatureStag(EndPointIndex)
                Flow = .OutputFlowPipe
                Rg = .OutputRg(EndPointIndex)
                Gamma = .OutputGamma(EndPointIndex)

                ' The pipe's stagnation pressure and temperature, flow and the orifice area go
                ' into F_Trans, and its result goes with Z1, gamma and Rg into M_Trans.
                RestrictionMachNumber = M_Trans(F_Trans(P1, T1, Flow, A_orifice), Z1, Gamma, Rg)

            End With

        Else
            'user has a strange network with three pipes
            'leading to orifice junction.  Presently
            'no code has been developed to handle such
            'a situation.
            RestrictionMachNumber = GetSpecialOutputFlags(3, False)
        End If

    End Function

    ''' <summary>
    ''' This fills the interior stations of each flowing pipe, using the inlet values stored at
    ''' station 0 of InternalPipeResults.
    ''' </summary>
    Public Sub CalcInternalResultsForSimpliedMethods()

        Dim pipeIndex As Integer
        Dim Delta_f As Single
        Dim StepH As Single
        Dim Temp_Si As Double
        Dim Pres_Si As Double
        Dim M_FRED As Double
        Dim Gamma_SI As Double
        Dim Adu As Double
        Dim StepL As Double
        Dim GasMachNum As Double
        Dim Z_SI As Double
        Dim tempout As Double
        Dim T_So As Double
        Dim Pres_SO As Double
        Dim Ho As Double
        Dim StopMach As Double
        Dim StopI_Adu As Double
        Dim PressAdu As Double
        Dim PressStag As Double
        Dim TempAdu As Double
        Dim isothermSpeedAdu As Double
        Dim H_local As Double
        Dim Jh As Double
        Dim MachFlag As Boolean

        ' Only solution methods 6 (adiabatic Mach stepping) and 7 (isothermal Mach stepping) are
        ' handled; any other method returns at once.
        If SolutionData.SolutionMethod <> 6 And SolutionData.SolutionMethod <> 7 Then Exit Sub

        For pipeIndex = 1 To MaxPipeIndex
            With PipeObj(pipeIndex)
                ' GasMachNum actually holds the pipe flow. With zero flow the pipe is given one
                ' section, so no interior stations are written.
                GasMachNum = .OutputFlowPipe
                If GasMachNum = 0 Then
                    .NumCompSections = 1
                Else
                    'numCompSections = the internal steps that are output.
                    Delta_f = InternalPipeResults(pipeIndex, 0).F
                    ' All inlet values come from station 0, which must already be filled before
                    ' this runs.
                    Pres_SO = InternalPipeResults(pipeIndex, 0).p
                    Pres_Si = InternalPipeResults(pipeIndex, 0).Po
                    Temp_Si = InternalPipeResults(pipeIndex, 0).T
                    T_So = InternalPipeResults(pipeIndex, 0).T_o
                    M_FRED = InternalPipeResults(pipeIndex, 0).M
                    Gamma_SI = InternalPipeResults(pipeIndex, 0).GAMMA
                    Ho = InternalPipeResults(pipeIndex, 0).Ho
                    Z_SI = InternalPipeResults(pipeIndex, 0).z
                    tempout = T_So
                    H_local = Ho

                    ' This is the Fanno static-temperature ratio T/T* at the inlet Mach number,
                    ' used as the reference for the steps below.
                    Adu = (Gamma_SI + 1) / (2 + (Gamma_SI - 1) * (M_FRED ^ 2))

                    ' The friction factor is raised by the loss factor spread over the length
                    ' (K·D/L). For example, f = 0.02, K = 1, D = 0.5 ft and L = 100 ft give 0.025.
                    Delta_f = f_factor(pipeIndex, GasMachNum, Re_Arrow(pipeIndex, GasMachNum, Temp_Si, Pres_SO, False, False, 0, 0, 0, 0), False, -1, True) + GetPipeKFactor(pipeIndex, -1.2201901E+20F) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet

                    Dim grps As Integer
                    ' Only stations 1 to N-1 are computed here. For example, with N = 10, L = 100
                    ' ft, D = 0.5 ft and Delta_f = 0.025, step 3 lies at 30 ft, with fL/D = 1.5.
                    For grps = 1 To CInt(.NumCompSections - 1)

                        'actual part of the pipe traveled.
                        StepL = grps / .NumCompSections * .LengthTotalFeet
                        'fanno length
                        StepH = Delta_f * StepL / .IDFeet(diaChangeEnum.diaSolverReduced)
                        If GasMachNum = 0 Then
                            PressStag = Pres_Si
                            StopMach = 0
                            TempAdu = Temp_Si
                        Else
                            Select Case SolutionData.SolutionMethod
                                Case 6
                                    ' The Mach number at this station comes from the inlet Mach
                                    ' and the accumulated fL/D, using adiabatic flow.
                                    StopMach = MachAdiabaticFromfL_D(M_FRED, 2, Gamma_SI, StepH, MachFlag, -1)

                                    StopI_Adu = (Gamma_SI + 1) / (2 + (Gamma_SI - 1) * (StopMach ^ 2))
                                    ' This is the Fanno pressure relation: p scales with
                                    ' (1/M)·sqrt(T/T*) relative to the inlet.
                                    PressAdu = Pres_SO * M_FRED / StopMach * ((StopI_Adu / Adu) ^ 0.5)

                                    ' Static temperature scales by the ratio of the Fanno
                                    ' temperature ratios. tempout and H_local keep their inlet
                                    ' stagnation values T_So and Ho here.
                                    TempAdu = Temp_Si * StopI_Adu / Adu

                                Case 7
                                    ' Isothermal stepping keeps the static temperature at the
                                    ' inlet value.
                                    StopMach = MachIsothermalFromfL_D(M_FRED, 2, Gamma_SI, StepH, MachFlag, -1, 1)

                                    TempAdu = Temp_Si

                                    ' For isothermal flow, pressure times Mach number stays
                                    ' constant along the pipe.
                                    PressAdu = Pres_SO * M_FRED / StopMach
                                    ' In method 7, TStag receives PressAdu for this step.
                                    tempout = TStag(pipeIndex, TempAdu, PressAdu, StopMach, Gamma_SI, PipeObj(pipeIndex).OutputRg(1), -1)
                                    ' Static enthalpy plus the kinetic term is used as this
                                    ' station's stagnation enthalpy. The velocity is the local
                                    ' sonic speed times Mach, scaled by the code's fixed divisor.
                                    Jh = H_From_T(TempAdu, PressAdu, pipeIndex)
                                    isothermSpeedAdu = a_sonic(pipeIndex, TempAdu, PressAdu, Z_SI, Gamma_SI, PipeObj(pipeIndex).OutputRg(1))
                                    ' A steam-property failure ends the routine for all remaining
                                    ' pipes, not just this one.
                                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                                    H_local = Jh + 0.5 * ((isothermSpeedAdu * StopMach) ^ 2) / 25036.849038259825
                            End Select

                            ' Stagnation pressure is rebuilt from the static pressure and Mach
                            ' number for both methods.
                            PressStag = PStag(pipeIndex, PressAdu, StopMach, Gamma_SI, PipeObj(pipeIndex).OutputRg(1), tempout, TempAdu, -1)
                        End If

                        ' Each station is stored under index grps along with the distance StepL
                        ' and the effective friction value.
                        SaveInternalPipeResults(grps, StepL, pipeIndex, GasMachNum, PressStag, tempout, H_local, StopMach, TempAdu, PressAdu, Z_SI, 0, Delta_f, 0, 0)

                    Next

                End If
            End With
        Next pipeIndex
    End Sub

End Module
