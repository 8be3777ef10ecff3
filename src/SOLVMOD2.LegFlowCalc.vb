' Records the state at each march step of a pipe and computes leg flows, flow groups, junction
' pressure drops and enthalpy–temperature conversions for the network solver. All of the routines
' read and write the shared PipeObj, JctObj and SolverLegObj arrays. After each property or march
' call they check the global SolverError and stop early if it is set. Per pipe,
' SaveInternalPipeResults must be called with StepIndex 0 first, then with rising indices, because
' every later step reads the entry before it. CalcFlow_Arrow and UpdateLegWithKnownFlow share the
' quadratic law dP = RLeg·Flow²: the second fits RLeg from marched pressures and the first turns
' pressures back into a flow.
Imports System.Math
Partial Module SOLVMOD2


    ''' <summary>
    ''' Fills InternalPipeResults(Pipe, StepIndex) from one march point: fluid properties, velocity,
    ''' static enthalpy, density, the split of the pressure drop, heat-transfer values and wall
    ''' temperature. At X = 0 the pressure-drop terms are zero; at later points they are found
    ''' against the entry at StepIndex − 1.
    ''' </summary>
    Private Sub SaveInternalPipeResults(ByVal StepIndex As Long, ByRef X As Double, ByRef Pipe As Integer, ByVal mdot As Double, ByVal Po1 As Double, ByRef To1 As Double, ByRef Ho1 As Double,
                                       ByRef M1 As Double, ByRef T1 As Double, ByRef P1 As Double, ByRef Z1 As Double, ByRef DPHydroSegment As Double, ByRef F1 As Single,
                                       ByRef U1_Overall As Single, ByRef H1_internal As Single)
        Dim cp As Single, gamma As Double, a As Double, visc As Double, kt As Double, Re As Single
        Dim deltaV As Single, rhoAvg As Single, dph As Single, dfriction As Single, dpcomponent As Single, kfactor As Single, dx As Single, dele As Single
        Dim R_Pipe As Double = PipeObj(Pipe).OutputRg(1)

        ' P1, T1 and To1 are ByRef, so the limited values reach the caller. Po1 is ByVal, so only
        ' the stored copy is limited.
        P1 = PressureLimit(P1)
        Po1 = PressureLimit(Po1)
        T1 = TemperatureLimit(T1)
        To1 = TemperatureLimit(To1)


        If StepIndex = 0 Then ActualPipeResultsSegments(Pipe) = 0


        With InternalPipeResults(Pipe, StepIndex)

            ' The property call fills cp, gamma, Z1, the sonic speed a, visc, kt and Re. If it
            ' sets STMCALC_ERROR, the sub exits before any field of this entry is written.
            Call GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, cp, gamma, Z1, a, True, mdot, visc, kt, Re, False, False)

            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

            .cp = cp
            .GAMMA = gamma
            .A = a
            .mu = visc
            .kt = kt
            .ReNum = Re

            .X = X
            .T = T1
            .T_o = To1
            .p = P1
            .Po = Po1
            .M = M1
            ' Velocity is the Mach number times the sonic speed, with the sign taken from mdot
            ' through Sign, so reverse flow stores a negative V.
            .V = M1 * .A * Sign(mdot, True)

            ' Static enthalpy is the stagnation enthalpy minus V²/2 over the fixed constant.
            ' Example: V = 100 gives 0.5·10000/25036.85 ≈ 0.1997, so H = Ho1 − 0.1997. Below 1e-6
            ' the kinetic term is dropped.
            If Abs(.V) > 0.000001 Then
                .H = Ho1 - 0.5 * Math.Pow(.V, 2) / 25036.849038259825
            Else
                .H = Ho1
            End If
            .Ho = Ho1
            .Q = .V * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)

            ' With flow, density is |mdot/Q|; for example mdot = 2 and Q = 0.5 give rho = 4.
            ' Stagnation density scales this by (To/T)^(1/(gamma−1)); with gamma = 1.4 and To/T =
            ' 1.02 that is 1.02^2.5 ≈ 1.051. With zero mdot or Q, density comes from the state and
            ' equals the stagnation density.
            If (mdot <> 0) And (.Q <> 0) Then
                .rho = Abs(mdot / .Q)
                .Rho_o = CType(.rho * (To1 / T1) ^ (1 / (gamma - 1)), Single)
            Else
                .rho = rho(Pipe, P1, T1, PipeObj(Pipe).OutputRg(1), -1)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                    Exit Sub
                Else
                    .Rho_o = .rho
                End If
            End If

            .Z = Z1
            ' X = 0 is the first point of the pipe and has no earlier step, so every drop term is
            ' zero and the friction factor comes fresh from the Reynolds number. Methods 2–5 store
            ' the heat-transfer inputs, methods 6 and 7 zero them, and other methods leave the
            ' fields as they were.
            If X = 0 Then
                .dp_hydro = 0
                .dp_accel = 0
                .dp_friction = 0
                .dp_component = 0
                .F = f_factor(Pipe, mdot, .ReNum, False, -1, True)
                Select Case SolutionData.SolutionMethod
                    Case 2, 3, 4, 5
                        .U_Total = U1_Overall
                        .HT_coeff = H1_internal
                    Case 6, 7
                        .HT_coeff = 0
                        .U_Total = 0
                End Select
            Else
                ' Requires the entry at StepIndex − 1 to be saved already. deltaV holds Avg_S of
                ' the two velocities, not their difference; dele is the drop in velocity from the
                ' previous point to this one.
                deltaV = Avg_S(InternalPipeResults(Pipe, StepIndex - 1).V, .V)
                rhoAvg = Avg_S(InternalPipeResults(Pipe, StepIndex - 1).rho, .rho)
                dele = InternalPipeResults(Pipe, StepIndex - 1).V - .V
                kfactor = GetPipeKFactor(Pipe, -1.2201901E+20F)
                dx = .X - InternalPipeResults(Pipe, StepIndex - 1).X
                ' The stored friction factor takes out the component K spread over the pipe
                ' length: F = F1 − K·D/L. Example: F1 = 0.02, K = 0.5, D = 0.5 and L = 100 give
                ' 0.02 − 0.0025 = 0.0175.
                .F = F1 - kfactor * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / PipeObj(Pipe).LengthTotalFeet
                ' The hydrostatic term is stored with the opposite sign to the segment value
                ' passed in.
                .dp_hydro = -DPHydroSegment
                ' The acceleration term is the mass flux times the velocity drop, times the fixed
                ' factor, so a speed-up along the segment gives a negative value.
                .dp_accel = ((mdot / PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)) * dele * 0.0002158399718807119)
                ' The total friction loss uses F1, which still includes the component share, with
                ' the average density and the average velocity over dx.
                dfriction = (-rhoAvg * (deltaV ^ 2) / 2 * F1 * dx / PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) * 0.0002158399718807119)
                ' With no K or a zero-length step, all of dfriction is pipe friction. Otherwise
                ' dfriction is shared in proportion to F·dx/D and K·dx/L, and the two shares add
                ' back to dfriction. Example: F = 0.0175, dx = 10, D = 0.5 gives 0.35; K = 0.5
                ' with dx/L = 0.1 gives 0.05; dph = 0.4, so friction takes 87.5% and component
                ' 12.5%.
                If (kfactor = 0) Or (dx = 0) Then
                    .dp_friction = dfriction
                    .dp_component = 0
                Else
                    dph = .F * dx / PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) + kfactor * dx / PipeObj(Pipe).LengthTotalFeet
                    .dp_friction = (((.F * dx) / PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced)) / dph) * dfriction
                    .dp_component = ((kfactor * dx) / PipeObj(Pipe).LengthTotalFeet / dph) * dfriction
                End If
                .U_Total = U1_Overall
                .HT_coeff = H1_internal
            End If                          '"X=0"

            ' Wall temperature is To1 − U·(To1 − ambient)/h. Example: U = 2, To1 = 600, ambient
            ' 520 and h = 10 give 600 − 160/10 = 584. With h ≤ 0 the wall takes To1, and methods
            ' other than 2–5 store 0.
            Select Case SolutionData.SolutionMethod
                Case 2, 3, 4, 5
                    Dim dT As Single = .U_Total * (To1 - PipeObj(Pipe).AmbientTemperatureDegR)
                    If .HT_coeff > 0 Then
                        .wallTemp = To1 - dT / .HT_coeff
                    Else
                        .wallTemp = To1
                    End If
                Case Else
                    .wallTemp = 0
            End Select


            ' Keeps the highest step index written, so re-saving an earlier step does not shrink
            ' the count.
            ActualPipeResultsSegments(Pipe) = CLng(Maximum(StepIndex, ActualPipeResultsSegments(Pipe)))

        End With
    End Sub

    ''' <summary>
    ''' Sets the FlowGroup of StartLeg from the legs at its far junction, the end that is not
    ''' StartJct. NewGroupType starts at Unknown and is only ever lowered to the smallest group
    ''' value seen, so the order of the enum decides which group wins. Summed and SetInternal legs
    ''' that flow in are classified first by recursion. LegDone prevents revisits: SELF while the
    ''' leg is being walked and ALL_DONE once its group is stored.
    ''' </summary>
    Private Sub SetFlowGroup(ByRef StartLeg As Integer, ByRef StartJct As Integer, ByRef NewGroupType As Integer, ByRef LegDone() As Integer)

        Dim k As Integer, kJct As Integer, kLeg As Integer, iGroup As Integer
        ' In EXE_Mode, run-time errors are skipped and execution continues with the next
        ' statement.
        If EXE_Mode Then On Error Resume Next

        ' If the leg's last junction is the one it was entered from, the first junction is used
        ' instead. A zero index means no far junction, so the sub returns without setting a group
        ' or marking LegDone.
        kJct = SolverLegObj(StartLeg).LastJctIndex
        If kJct = StartJct Then kJct = SolverLegObj(StartLeg).FirstJctIndex
        If kJct = 0 Then Exit Sub

        NewGroupType = CLegObject.leggroupEnum.leggroupUnknown
        ' Marking SELF before any recursion means a loop back to this leg is skipped, since only
        ' NOT_DONE legs are examined.
        LegDone(StartLeg) = LegDoneEnum.SELF

        For k = 1 To JctObj(kJct).NumLegsAtJct
            kLeg = JctObj(kJct).LegsAtJct(k)
            If (kLeg <> StartLeg) And (LegDone(kLeg) = LegDoneEnum.NOT_DONE) Then
                ' A negative product of the leg's flow and the sign of its signed entry at the
                ' junction means flow into the node. Legs already in the Variable group go to the
                ' Else branch even when they flow in.
                If (SolverLegObj(kLeg).FlowLeg * Math.Sign(JctObj(kJct).LegsAtJctSigned(k)) < 0) And (SolverLegObj(kLeg).FlowGroup <> CLegObject.leggroupEnum.leggroupVariable) Then
                    ' flows into node
                    Select Case SolverLegObj(kLeg).LegType
                        Case CLegObject.legtypeEnum.legtypeDependentIndirect, CLegObject.legtypeEnum.legtypeDependentDirect
                            ' Dependent legs cap the group at Summed; any other inflowing leg
                            ' lowers it to its own current group.
                            If NewGroupType > CLegObject.leggroupEnum.leggroupSummed Then
                                NewGroupType = CLegObject.leggroupEnum.leggroupSummed
                            End If
                        Case Else
                            If NewGroupType > CType(SolverLegObj(kLeg).FlowGroup, Integer) Then
                                NewGroupType = CType(SolverLegObj(kLeg).FlowGroup, Integer)
                            End If
                    End Select
                Else
                    Select Case SolverLegObj(kLeg).LegType
                        Case CLegObject.legtypeEnum.legtypeClosed
                            ' No flow through leg, so no affect on setting group types
                        Case CLegObject.legtypeEnum.legtypeSetExternal
                            ' check flow direction in node
                            If SolverLegObj(kLeg).FlowLeg * Math.Sign(JctObj(kJct).LegsAtJctSigned(k)) < 0 Then

                                ' flows into node
                                If NewGroupType > CLegObject.leggroupEnum.leggroupClosed Then
                                    ' Any group value above Closed becomes Summed here; a value
                                    ' already at Closed or below is kept.
                                    NewGroupType = CLegObject.leggroupEnum.leggroupSummed
                                End If
                            End If


                        Case CLegObject.legtypeEnum.legtypeSummed, CLegObject.legtypeEnum.legtypeSetInternal

                            If SolverLegObj(kLeg).FlowLeg * Math.Sign(JctObj(kJct).LegsAtJctSigned(k)) < 0 Then

                                ' Recurses upstream through the inflowing leg, then lets that
                                ' leg's group lower this one.
                                Call SetFlowGroup(kLeg, kJct, iGroup, LegDone)

                                If NewGroupType > iGroup Then
                                    NewGroupType = iGroup
                                End If
                            End If
                        Case CLegObject.legtypeEnum.legtypeDependentIndirect, CLegObject.legtypeEnum.legtypeDependentDirect
                            If NewGroupType > CLegObject.leggroupEnum.leggroupSummed Then
                                NewGroupType = CLegObject.leggroupEnum.leggroupSummed
                            End If
                        Case CLegObject.legtypeEnum.legtypeVariable
                            If NewGroupType > CLegObject.leggroupEnum.leggroupSummed Then
                                NewGroupType = CLegObject.leggroupEnum.leggroupSummed
                            End If
                        Case Else
                    End Select
                End If
            End If
        Next k

        ' If no neighbour lowered the group, a junction holding only this leg makes it Summed.
        ' Otherwise the group follows StartLeg's own type, and types not listed, such as
        ' DependentDirect, stay Unknown.
        If NewGroupType = CLegObject.leggroupEnum.leggroupUnknown Then
            If JctObj(kJct).NumLegsAtJct = 1 Then
                NewGroupType = CLegObject.leggroupEnum.leggroupSummed
            Else
                Select Case SolverLegObj(StartLeg).LegType
                    Case CLegObject.legtypeEnum.legtypeClosed
                        NewGroupType = CLegObject.leggroupEnum.leggroupClosed

                    Case CLegObject.legtypeEnum.legtypeSetExternal
                        NewGroupType = CLegObject.leggroupEnum.leggroupSummed

                    Case CLegObject.legtypeEnum.legtypeSummed, CLegObject.legtypeEnum.legtypeSetInternal
                        NewGroupType = CLegObject.leggroupEnum.leggroupSummed

                    Case CLegObject.legtypeEnum.legtypeDependentIndirect
                        NewGroupType = CLegObject.leggroupEnum.leggroupDependent

                    Case CLegObject.legtypeEnum.legtypeVariable
                        NewGroupType = CLegObject.leggroupEnum.leggroupSetExternal
                    Case Else
                End Select
            End If
        End If

        SolverLegObj(StartLeg).FlowGroup = CType(NewGroupType, CLegObject.leggroupEnum)
        LegDone(StartLeg) = LegDoneEnum.ALL_DONE

    End Sub

    ''' <summary>
    ''' For each pipe, finds the stagnation-pressure drops across its bounding junctions: DP_In is
    ''' the DownJct pressure minus pipe end 1, and DP_Out is pipe end 2 minus the UpJct pressure. A
    ''' choked pipe takes GetChokedJctStagPressureDrop at the end chosen by the sign of its flow.
    ''' Other pipes get a value only where KJct returns nonzero.
    ''' </summary>
    Public Sub CalcFinalDP()        'Final DP among pipes' bounding jcts

        Dim kPipe As Integer, dP As Double
        Dim k As Integer
        Dim UpJct As Integer
        Dim DownJct As Integer
        Dim OtherPipeIndex As Integer
        Dim jLeg As Integer

        For kPipe = 1 To MaxPipeIndex
            Call GetPipeUpDownJcts(kPipe, DownJct, UpJct)
            If PipeObj(kPipe).OutputFlowPipe <> 0.0# Then
                DP_In(kPipe) = 0.0#
                DP_Out(kPipe) = 0.0#

                If PipeObj(kPipe).ChokeStatus = ChokeParams.CHOKED_REGULAR And PipeObj(kPipe).OutputFlowPipe < 0.0# Then
                    DP_In(kPipe) = GetChokedJctStagPressureDrop(kPipe)
                Else
                    If KJct(DownJct, kPipe, PipeObj(kPipe).OutputFlowPipe, 0, -1, 0) <> 0 Then
                        ' At a junction with exactly two pipes, DP_In is set only when the other
                        ' pipe is not under a regular choke; otherwise it stays 0.
                        If ((JctObj(DownJct).NumberOfPipes <> 2)) Then
                            DP_In(kPipe) = JctObj(DownJct).OutputPressureStag - PipeObj(kPipe).OutputPressureStag(1)
                        ElseIf (JctObj(DownJct).PipeIndex(1) = kPipe) Then
                            OtherPipeIndex = JctObj(DownJct).PipeIndex(2)
                            If PipeObj(OtherPipeIndex).ChokeStatus <> ChokeParams.CHOKED_REGULAR Then
                                DP_In(kPipe) = JctObj(DownJct).OutputPressureStag - PipeObj(kPipe).OutputPressureStag(1)
                            End If
                        Else
                            OtherPipeIndex = JctObj(DownJct).PipeIndex(1)
                            If PipeObj(OtherPipeIndex).ChokeStatus <> ChokeParams.CHOKED_REGULAR Then
                                DP_In(kPipe) = JctObj(DownJct).OutputPressureStag - PipeObj(kPipe).OutputPressureStag(1)
                            End If
                        End If
                    End If
                End If

                If PipeObj(kPipe).ChokeStatus = ChokeParams.CHOKED_REGULAR And PipeObj(kPipe).OutputFlowPipe >= 0.0# Then
                    DP_Out(kPipe) = GetChokedJctStagPressureDrop(kPipe)
                Else
                    If KJct(UpJct, kPipe, PipeObj(kPipe).OutputFlowPipe, 0, -1, 0) <> 0 Then
                        DP_Out(kPipe) = PipeObj(kPipe).OutputPressureStag(2) - JctObj(UpJct).OutputPressureStag
                    End If
                End If

                ' For junction types 9 (unless inadequate) and 17, DP_In is always the plain
                ' pressure difference, overriding the choke and KJct results above.
                If ((JctObj(DownJct).JctType = 9) And Not (JctObj(DownJct).GetJctState = jctstatusEnum.jctstatusInadequate)) Then
                    DP_In(kPipe) = JctObj(DownJct).OutputPressureStag - PipeObj(kPipe).OutputPressureStag(1)
                ElseIf JctObj(DownJct).JctType = 17 Then
                    DP_In(kPipe) = JctObj(DownJct).OutputPressureStag - PipeObj(kPipe).OutputPressureStag(1)
                End If
            Else
                ' Zero-flow pipes reset both drops to 0, except pipes in a DependentDirect leg,
                ' which keep their earlier values.
                jLeg = PipeObj(kPipe).PipeInWhichLeg
                If SolverLegObj(jLeg).LegType <> CLegObject.legtypeEnum.legtypeDependentDirect Then
                    DP_In(kPipe) = 0.0#
                    DP_Out(kPipe) = 0.0#
                End If
            End If
        Next kPipe

    End Sub
    ''' <summary>
    ''' Returns the reference enthalpy plus a departure term Rg·Tc·Pr·(B0 − Tr·dB0 + w·(B1 −
    ''' Tr·dB1)), always for fluid 1. dB_o and db_1 are the derivatives of Bo and b1 with respect to
    ''' Tr: 0.422·1.6 ≈ 0.675 and 0.172·4.2 ≈ 0.722. Example: Tr = 1, w = 0 and Pr = 0.1 give a
    ''' bracket of −0.339 − 0.675 = −1.014, so h1 = −0.1014·Rg·Tc.
    ''' </summary>
    Private Function CalcGeneralizedEnthalpy(ByVal T1 As Double, ByVal P1 As Double, ByVal Pipe As Integer) As Double

        Dim Bo As Single, b1 As Single, dB_o As Single, db_1 As Single, Pr As Single
        Dim h0 As Double, h1 As Double, w As Single, Tr As Single

        Dim Fluid As Integer = 1

        Pr = P1 / Pc_Prop(Fluid)
        w = SystemData.ProjectFluid(Fluid).AcentricFactor

        h0 = CalcRefEnthalpy(T1, Pipe)
        Tr = (T1 / Tc_Prop(Fluid))
        Bo = 0.083 - (0.422 / Tr ^ 1.6)
        b1 = 0.139 - (0.172 / Tr ^ 4.2)
        dB_o = (0.675 / Tr ^ 2.6)
        db_1 = (0.722 / Tr ^ 5.2)
        h1 = Rg_Prop(Fluid) * Tc_Prop(Fluid) * Pr * (Bo - Tr * dB_o + w * (b1 - Tr * db_1))
        CalcGeneralizedEnthalpy = h0 + h1

    End Function


    ''' <summary>
    ''' Inverts CalcGeneralizedEnthalpy by fixed-point iteration. It guesses the reference enthalpy
    ''' as H1, gets T0 from CalcRefTemp, evaluates the departure at T0 and sets the next guess to H1
    ''' minus the departure. It repeats until the guess settles or the iteration limit is passed.
    ''' </summary>
    Private Function CalcGeneralizedTemp(ByRef H1 As Double, ByRef P1 As Double, ByRef Pipe As Integer) As Double

        Dim Bo As Single, b1 As Single, dB_o As Single, db_1 As Single, Pr As Single
        Dim h0 As Double, h1Dep As Double, w As Single, Tr As Single, H0_Last As Double, iter As Long
        Dim T0 As Double, dT As Double, dtConv As Double
        Dim Fluid As Integer = 1

        Pr = P1 / Pc_Prop(Fluid)
        w = SystemData.ProjectFluid(Fluid).AcentricFactor
        H0_Last = H1
        iter = 0
        Do
            iter += 1
            h0 = H0_Last
            T0 = CalcRefTemp(H0_Last, P1, Pipe)
            ' A solver error leaves before the result is assigned, so the function returns 0.
            If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Function
            Tr = (T0 / Tc_Prop(Fluid))
            Bo = 0.083 - (0.422 / Tr ^ 1.6)
            b1 = 0.139 - (0.172 / Tr ^ 4.2)
            dB_o = (0.675 / Tr ^ 2.6)
            db_1 = (0.722 / Tr ^ 5.2)
            h1Dep = Rg_Prop(Fluid) * Tc_Prop(Fluid) * Pr * (Bo - Tr * dB_o + w * (b1 - Tr * db_1))
            H0_Last = H1 - h1Dep
            ' Guesses below 1, including negative ones, use an absolute change test of 1e-5;
            ' larger guesses use a relative change of 1e-6.
            If H0_Last < 1 Then
                dT = Abs(H0_Last - h0)
                dtConv = 0.00001
            Else
                dT = Abs((H0_Last - h0) / H0_Last)
                dtConv = 0.000001
            End If
        Loop Until (dT < dtConv) Or (iter > SolutionData.Max_Local_Iterations)
        ' T0 from the last pass is returned even when the error below is raised.
        CalcGeneralizedTemp = T0

        ' The error is raised only if the limit was passed and the last change is still over ten
        ' times the tolerance.
        If (iter > SolutionData.Max_Local_Iterations) And (dT > dtConv * 10) Then
            If EXE_Mode = False Then
            End If
            SolverError = SolverErrorEnum.GENERALIZED_ENTHALPY_ERROR
            Exit Function
        Else

            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Sets NewFlow for Leg. For Variable legs it comes from junction pressures and the leg
    ''' resistance, chosen by choke status; Closed and Topping legs get 0; all others keep FlowLeg.
    ''' With FlowLeg ≥ 0 the first junction is the target and the last is the source, and LastPipe
    ''' is the pipe touching the target.
    ''' </summary>
    Public Sub CalcFlow_Arrow(ByRef Leg As Integer, ByRef NewFlow As Double, ByRef ChokeStatusChange As Boolean)

        Dim k As Integer, kSource As Integer, kTarget As Integer, LastPipe As Integer, TargetPipe As Integer, TargetPipeEndpoint As Integer
        With SolverLegObj(Leg)

            If .FlowLeg >= 0.0# Then
                kTarget = .FirstJctIndex
                kSource = .LastJctIndex
                LastPipe = .PipeIndex(1)
            Else
                kTarget = .LastJctIndex
                kSource = .FirstJctIndex
                LastPipe = .LastPipeIndex(False)
            End If
            TargetPipeEndpoint = FindPipeEndpoint(LastPipe, kTarget)
            If .FlowLeg >= 0.0# Then
                TargetPipe = .LastPipeIndex(False)
            Else
                TargetPipe = .PipeIndex(1)
            End If


            NewFlow = .FlowLeg
            Dim dP As Double


            If .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                Select Case .ChokeStatus
                    Case Is <= ChokeParams.CHOKED_AT_MACH_1_JUNCTION
                        ' For a type-4 source junction without stagnation conditions, Po_From_Ho_P
                        ' updates the source stagnation pressure before it is read below.
                        If JctObj(kSource).JctType = 4 Then
                            If Not IsSourceJctStagnation(kSource) Then
                                k = Po_From_Ho_P(kSource, Leg)
                                If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                            End If
                        End If
                        ' At a PRV or a pump with control state 5 or more, the target pressure is
                        ' read from the adjoining pipe end instead of the junction. dPAddLeg is
                        ' added for nonnegative flow and subtracted for negative flow.
                        If (PumpCtrlState(kTarget) >= 5) Or (JctIsPRV(kTarget)) Then
                            dP = PipeObj(LastPipe).OutputPressureStag(TargetPipeEndpoint) - JctObj(kSource).OutputPressureStag + .dPAddLeg
                        ElseIf .FlowLeg >= 0 Then
                            dP = JctObj(kTarget).OutputPressureStag - JctObj(kSource).OutputPressureStag + .dPAddLeg
                        Else
                            dP = JctObj(kTarget).OutputPressureStag - JctObj(kSource).OutputPressureStag - .dPAddLeg
                        End If

                        ' Inverts dP = RLeg·Flow². Example: dP = 400, RLeg = 4 and FlowLeg = +3
                        ' give NewFlow = 10; with dP = −400 the product of signs gives −10, a
                        ' reversal. At zero flow the sign comes from dP alone.
                        If .FlowLeg <> 0 Then
                            NewFlow = Math.Sign(dP * .FlowLeg) * sqrt(Abs(dP / .RLeg))
                        Else
                            NewFlow = Math.Sign(dP) * sqrt(Abs(dP / .RLeg))
                        End If

                    Case ChokeParams.CHOKED_REGULAR
                        If JctObj(kSource).JctType = 4 Then
                            If Not IsSourceJctStagnation(kSource) Then
                                k = Po_From_Ho_P(kSource, Leg)
                                If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                            End If
                        End If

                        ' Under a regular choke, the flow is linear in the target stagnation
                        ' pressure over RLegChoke.
                        NewFlow = JctObj(kTarget).OutputPressureStag / .RLegChoke

                    Case Is >= ChokeParams.SET_FLOW_EXCEEDS_CHOKED_FLOW
                        NewFlow = .FlowLeg
                End Select



            ElseIf .LegType = CLegObject.legtypeEnum.legtypeClosed Then
                NewFlow = 0
            ElseIf .LegType = CLegObject.legtypeEnum.legtypeTopping Then
                NewFlow = 0
            Else
                NewFlow = .FlowLeg
            End If
        End With
    End Sub
    ''' <summary>
    ''' For a leg with known flow, updates the junction pressure at the unknown end, then refits
    ''' RLeg so the quadratic law reproduces FlowLeg. Variable and Closed legs are left untouched.
    ''' At zero flow, the far end takes the source-end pressure minus the hydrostatic drop.
    ''' </summary>
    Private Sub UpdateLegWithKnownFlow(ByRef Leg As Integer, ByVal UnknownPressureEndPoint As Integer, Optional ByVal UnknownPressureJctIndex As Integer = 0)

        Dim kFirst As Integer
        Dim kLast As Integer
        Dim kPipe As Integer
        Dim EndPoint As Integer
        Dim MaxDownStreamStagPressure As Double
        Dim FlowChange As Double
        Dim qLegByPQ As Double
        Dim OldKnownPressure As Double
        Dim FirstOrderMove As Integer
        Dim StartEndPoint As Integer
        Dim ActualJctPressure As Double
        Dim CalcVelocityHeads As Boolean
        Dim StagnationPressure As Double
        Dim PipeEndPoint As Integer
        Dim JctKindex As Integer
        Dim ChokeStatusChange As Boolean
        With SolverLegObj(Leg)
            If (.LegType = CLegObject.legtypeEnum.legtypeVariable) Or (.LegType = CLegObject.legtypeEnum.legtypeClosed) Then
            ElseIf .FlowLeg = 0.0# Then
                ' reset o/p pressure to equal pressure at leg's source end
                If UnknownPressureEndPoint = 2 Then
                    kFirst = .FirstJctIndex
                    kLast = .LastJctIndex
                    kPipe = .PipeIndex(1)
                    kPipe = .LastPipeIndex(False)
                Else
                    kFirst = .LastJctIndex
                    kLast = .FirstJctIndex
                    kPipe = .PipeIndex(1)
                End If
                JctObj(kLast).OutputPressureStag = JctObj(kFirst).OutputPressureStag - .LegDP_Hydro
                EndPoint = FindPipeEndpoint(kPipe, kLast)
                PipeObj(kPipe).OutputPressureStag(EndPoint) = JctObj(kLast).OutputPressureStag

            Else 'Jct pressure is source...

                ' kFirst is the upstream junction and kLast the downstream one for the current
                ' flow direction.
                If .FlowLeg > 0 Then
                    kFirst = .FirstJctIndex
                    kLast = .LastJctIndex
                    FirstOrderMove = 1
                Else
                    kFirst = .LastJctIndex
                    kLast = .FirstJctIndex
                    FirstOrderMove = -1
                End If

                ' And binds tighter than Or, so this means: end 1 is unknown, or the unknown
                ' junction is First with flow ≥ 0, or it is Last with flow < 0. Zero flow was
                ' handled above, so >= and > agree here.
                If (UnknownPressureEndPoint = 1) Or (UnknownPressureJctIndex = .FirstJctIndex And .FlowLeg >= 0 Or UnknownPressureJctIndex = .LastJctIndex And .FlowLeg < 0) Then
                    If .FlowLeg > 0 Then
                        kPipe = .PipeIndex(1)
                    Else
                        kPipe = .LastPipeIndex(False)
                    End If
                    EndPoint = FindPipeEndpoint(kPipe, kFirst)
                    ' For junction type 3, the stagnation temperature is recomputed with TStag
                    ' from the state at the pipe end.
                    If JctObj(kFirst).JctType = 3 Then
                        ' reset temp to pipe outlet temp.

                        JctObj(kFirst).OutputTemperatureStag = TStag(kPipe, Temperature_InFlowPipe(kFirst), PipeObj(kPipe).OutputPressureStatic(EndPoint), PipeObj(kPipe).OutputMachNumber(EndPoint),
                                                                     PipeObj(kPipe).OutputGamma(EndPoint), PipeObj(kPipe).OutputRg(EndPoint), -1)
                    ElseIf (JctIsPSV(kFirst)) And (JctObj(kFirst).GetJctState = jctstatusEnum.jctstatusOpen) Then
                        ' reset static pressure of supply jct
                        kPipe = JctObj(kFirst).PipeIndex(1)
                        EndPoint = FindPipeEndpoint(kPipe, kFirst)
                        AdjustKnownStaticPo_Jct(kFirst, kPipe, EndPoint)
                    ElseIf JctIsControlSuctionPressurePump(kFirst) Then
                        ' reset static pressure of supply jct
                        kPipe = JctObj(kFirst).PipeIndex(1)
                        EndPoint = FindPipeEndpoint(kPipe, kFirst)
                        AdjustKnownStaticPo_Jct(kFirst, kPipe, EndPoint)
                    End If

                    ' Saved before the march so it can be written back to certain control
                    ' junctions afterwards.
                    MaxDownStreamStagPressure = JctObj(kFirst).OutputPressureStag
                    kPipe = 0
                    Call SetPipesChokeStatus(Leg, 0, 0)

                    ' kPipe starts at 0, so at least one call runs; the loop ends when
                    ' FindUpPressure_KnownMdot hands back 0. A solver error returns before RLeg is
                    ' refitted.
                    Do
                        FlowChange = .FlowLeg
                        Call FindUpPressure_KnownMdot(+FlowChange, Leg, kPipe)
                        If SolverError <> SolverErrorEnum.NO_ERRORS Then
                            Exit Sub
                        End If
                    Loop Until kPipe = 0


                    ' Precedence again: an open PSV or FCV with flow ≥ 0, any flow pump, or a
                    ' suction-controlled pump with flow ≥ 0.
                    If ((JctIsPSV(kFirst) Or JctIsFCV(kFirst)) And ((JctObj(kFirst).GetJctState = jctstatusEnum.jctstatusOpen) And (.FlowLeg >= 0))) Or JctIsFlowPump(kFirst) Or JctIsControlSuctionPressurePump(kFirst) And (.FlowLeg >= 0) Then
                        ' safe to reset jp stag pressure to max downstream pressure without violating downstream min. pressure
                        JctObj(kFirst).OutputPressureStag = MaxDownStreamStagPressure
                    ElseIf (JctIsPRV(kFirst) And JctObj(kFirst).GetJctState = jctstatusEnum.jctstatusOpen And .FlowLeg < 0) Or (JctIsControlDischargePressurePump(kFirst) And .FlowLeg < 0) Then
                        ' this jct is a downstream pressure source. Must set output pressure of PRV leg whose
                        ' outlet is at this jct (i.e. last pipe of flow leg) to the above MaxDownstreamStagPressure, then
                        ' set this jct's p0 to original MaxDown...Pressure. Then, at end of FindFlowSolution, solver uses
                        ' last pipe of downstream leg attached to this jct as start for'downstream march'. This
                        ' start could be an existing pipe that contains this outlet pressure, or a Virtual Pipe to be created by
                        ' DownstreamMarch.
                        PipeObj(.LastPipeIndex(False)).OutputPressureStag(2) = JctObj(kFirst).OutputPressureStag
                        ' The marched pressure must go to the pipe end before this line restores
                        ' the junction, or the pipe would receive the restored value.
                        JctObj(kFirst).OutputPressureStag = MaxDownStreamStagPressure
                    End If

                    'Last cell can contain another result for output Po, lets use it
                    With JctObj(kLast)
                        If .JctType = 4 Then
                            If Not IsSourceJctStagnation(kLast) Then
                                'Replace PStag from arrow with PStag from Ho & Po
                                kPipe = .PipeIndex(1)
                                If kPipe = 0 Then kPipe = .PipeIndex(2)
                                EndPoint = FindPipeEndpoint(kPipe, kLast)
                                StagnationPressure = PStag(kPipe, .OutputPressureStatic, PipeObj(kPipe).OutputMachNumber(EndPoint),
                                                           PipeObj(kPipe).OutputGamma(EndPoint), PipeObj(kPipe).OutputRg(EndPoint),
                                                           PipeObj(kPipe).OutputTemperatureStag(EndPoint), PipeObj(kPipe).OutputTemperatureStatic(EndPoint), -1)
                                ' Moves halfway toward the stagnation pressure recomputed with
                                ' PStag; for example, 100 and 110 give 105.
                                .OutputPressureStag = .OutputPressureStag + 0.5 * (StagnationPressure - .OutputPressureStag)
                            End If
                        End If
                        ActualJctPressure = .OutputPressureStag
                    End With
                ElseIf (UnknownPressureEndPoint = 2) Or (UnknownPressureJctIndex = .LastJctIndex And .FlowLeg >= 0 Or UnknownPressureJctIndex = .FirstJctIndex And .FlowLeg < 0) Then
                    ' check for reversed flows and entering or exiting chokes.
                    PipeEndPoint = 0
                    Call SetPipesChokeStatus(Leg, 0, 0)
                    SolverLegObj(Leg).ChokeStatus = ChokeParams.UNCHOKED

                    'We know exit Po, reverse calculate inlet Po from MDot and Rleg
                    CalcVelocityHeads = True
                    ' Computes the pressure used on the unknown side from the known flow and exit
                    ' pressure, returning it in qLegByPQ and flagging any change in choke status.
                    LegCalcKnownMdot(Leg, .FlowLeg, qLegByPQ, ChokeStatusChange, JctKindex, 0.99, CalcVelocityHeads)
                    ActualJctPressure = qLegByPQ

                    ' A usable result must be positive with no change in choke status. PRV
                    ' junctions and pumps with control state 5 or more keep their pressure in both
                    ' outcomes.
                    If (qLegByPQ > 0) And (Not ChokeStatusChange) Then
                        'normal 'else' section
                        If (JctIsPRV(kLast)) Then
                        ElseIf (PumpCtrlState(kLast) >= 5) Then
                        Else
                            JctObj(kLast).OutputPressureStag = qLegByPQ
                        End If
                        SolverLegObj(Leg).ChokeStatus = ChokeParams.UNCHOKED

                    Else
                        ' relief valve or back-flow preventer is shutoff, so flow=0.
                        If (JctIsPRV(kLast)) Then
                        ElseIf (PumpCtrlState(kLast) >= 5) Then
                        Else
                            ' Otherwise the junction falls to the minimum allowed pressure, and
                            ' the leg is marked SET_FLOW_EXCEEDS_CHOKED_FLOW, a status under which
                            ' CalcFlow_Arrow keeps FlowLeg for Variable legs.
                            JctObj(kLast).OutputPressureStag = COMPDATA.SolutionData.PressureMinAllowed
                        End If
                        SolverLegObj(Leg).ChokeStatus = ChokeParams.SET_FLOW_EXCEEDS_CHOKED_FLOW
                    End If

                End If

                ' At an FCV or flow pump, the known upstream pressure is read from the end of its
                ' second pipe rather than from the junction.
                If JctIsFCV(kFirst) Or JctIsFlowPump(kFirst) Then


                    kPipe = JctObj(kFirst).PipeIndex(2)
                    StartEndPoint = FindPipeEndpoint(kPipe, kFirst)
                    OldKnownPressure = PipeObj(kPipe).OutputPressureStag(StartEndPoint)
                Else
                    OldKnownPressure = JctObj(kFirst).OutputPressureStag
                End If
                ' finally
                .RLeg = (OldKnownPressure + .dPAddLeg - ActualJctPressure) / .FlowLeg ^ 2
            End If                              'NEW FLOW = 0
        End With
    End Sub

End Module
