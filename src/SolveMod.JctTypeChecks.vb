' Holds the junction-type rules the solver consults while it builds legs and equations, along with
' the off-diagonal Jacobian terms. JacobianOffDiag maps each equation to its junction through
' JctNumOfEqn and reads leg flows, resistances and junction pressures from the shared JctObj,
' SolverLegObj and PipeObj arrays. JctAtLegEndPoint and JctCanSetLegPressure sort junctions by
' type, open state and control mode. Both lean on the JctIsPRV, JctIsPSV, JctIsFCV and pump
' predicates, which look at a control valve's active override before its configured valve type.
' JctDynPress turns the stagnation state at the pipe end nearest a junction into a dynamic
' pressure. Option Compare Text makes the string comparisons here case-insensitive.
Option Compare Text

Partial Module SolveMod

#Region "Public Declarations"
#End Region

#Region "Private Declarations"
#End Region

#Region "Diagnostics"
    ''' <summary>
    ''' For equation i, each variable leg at its junction links to a junction taken from one end of
    ''' that leg. When that junction has its own equation number, the leg's derivative term is added
    ''' into DF(i, Leg). Values are added to what DF already holds, so two legs reaching the same
    ''' junction sum into one cell.
    ''' </summary>
    Private Sub JacobianOffDiag(ByRef DF As Double(,))
        'Computes off-diagonal terms for jacobian 
        'LAST UPDATED 1/12/95
        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim LegVal As Integer
        Dim e As Double
        Dim LegIndex As Integer
        Dim Leg As Integer
        Dim i As Integer
        Dim j As Integer
        For i = 1 To NEQNS
            JctIndex = JctNumOfEqn(i) 'find jct# for this eqn
            For j = 1 To JctObj(JctIndex).NumLegsAtJct
                ' LegVal is the sign of the signed leg reference times the sign of the leg flow.
                ' Only the value 1 lets the choked branch below add a term.
                LegVal = Sign((JctObj(JctIndex).LegsAtJctSigned(j)))
                ' PipeIndex indexes SolverLegObj here, so it selects a leg.
                PipeIndex = JctObj(JctIndex).LegsAtJct(j)
                With SolverLegObj(PipeIndex)
                    LegVal = LegVal * Sign(.FlowLeg)
                    '============================================================================
                    If .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                        ' A positive signed reference picks the leg's FirstJctIndex and a negative
                        ' one its LastJctIndex, so LegIndex holds a junction index.
                        If JctObj(JctIndex).LegsAtJctSigned(j) > 0 Then
                            LegIndex = .FirstJctIndex
                        Else
                            LegIndex = .LastJctIndex
                        End If
                        Leg = JctObj(LegIndex).JctEqnNumber
                        ' Only a junction with a positive equation number has a column in DF;
                        ' otherwise this leg adds nothing.
                        If Leg > 0 Then
                            ' Legs with ChokeStatus of 1 or less, or with CriticalPressureStatus
                            ' 1, use the square-root term; the rest fall to the choked branch.
                            If .ChokeStatus <= 1 Or .CriticalPressureStatus = 1 Then
                                'Is jct on first leg side of leg?
                                If JctObj(JctIndex).LegsAtJctSigned(j) > 0 Then
                                    ' e is the pressure difference between the two junctions, with
                                    ' the leg's dPAddLeg taken off or added back depending on the
                                    ' sign of the reference.
                                    e = JctObj(JctIndex).OutputPressureStag - JctObj(LegIndex).OutputPressureStag - _
                                        .dPAddLeg()
                                Else
                                    e = JctObj(JctIndex).OutputPressureStag - JctObj(LegIndex).OutputPressureStag + _
                                        .dPAddLeg()
                                End If
                                ' 0.5/sqrt(|e|*R) is the derivative of sqrt(|e|/R) with respect to
                                ' the pressure difference; for e = 400 and RLeg = 1 the term is
                                ' 0.5/20 = 0.025. The guard skips a zero e or zero RLeg, which
                                ' would divide by zero.
                                If Math.Abs(e) > 0 And Math.Abs((SolverLegObj(PipeIndex)).RLeg) > 0 Then
                                    DF(i, Leg) = DF(i, Leg) + 0.5 / Sqrt(Math.Abs(e) * (SolverLegObj(PipeIndex)).RLeg)
                                End If
                            ElseIf LegVal = 1 Then 'positive flow
                                If Math.Abs((SolverLegObj(PipeIndex)).RLegChoke) > 0 Then
                                    DF(i, Leg) = DF(i, Leg) + 1 / (SolverLegObj(PipeIndex)).RLegChoke
                                End If
                            End If '# choke
                        End If '# leg
                        '============================================================================
                    Else
                        e = 0
                    End If
                End With
            Next j
        Next i
    End Sub
#End Region

#Region "Determine if jct can set leg pressure"
    ''' <summary>
    ''' Cases whose condition fails drop out of the Select to the closing Return 0. For example, a
    ''' spray junction with at most two pipes and a nonzero SpecialConditionSolver can be an
    ''' endpoint. Control valves have no case of their own and reach Case Else. Neither ByRef
    ''' argument is changed.
    ''' </summary>
    Private Function JctAtLegEndPoint(ByRef jct As Integer, ByRef IncludeClosed As Boolean) As Integer
        'Purpose is to locate specific types of junctions that can not be a leg endpoint
        'Returns 0 if jct is not a 'special' jct (i.e. can be a leg endpoint)
        'Returns -1 if the specified jct type can not be a leg endpoint

        '  5/26/04 Overhauled
        Dim i As Integer  'loop counter
        Dim nClosed As Integer '# of pipes at jct that are not closed
        Dim PipeIndex As Integer 'pipe index of pipe at jct
        With JctObj(jct)
            Select Case .JctType
                Case CJctCommon.jcttypeEnum.jctTypeXpointer
                    Return -1
                Case CJctCommon.jcttypeEnum.jctTypeValveAdjustableAreaOrifice, CJctCommon.jcttypeEnum.jctTypeCheckValve, CJctCommon.jcttypeEnum.jcttypeDeadEnd, CJctCommon.jcttypeEnum.jcttypeBMP, CJctCommon.jcttypeEnum.jcttypeRodBaffle, CJctCommon.jcttypeEnum.jctTypeFlash
                    Return -1
                Case CJctCommon.jcttypeEnum.jcttypeSpray
                    If .NumberOfPipes > 2 Then
                        Return -1 'cant set a leg pressure at a rupture jct
                    Else
                        If .SpecialConditionSolver = 0 Then
                            Return -1 'branch jct w/ 2 legs
                        End If
                    End If

                Case CJctCommon.jcttypeEnum.JctTypeMixing, CJctCommon.jcttypeEnum.jcttypeUserModel
                    'Right now don't include closed pipes
                    If IncludeClosed = False Then
                        ' Counts pipes whose PipeClosedBy is empty, skipping non-positive indices
                        ' from GetNthPipeIndex. More than two such pipes gives -1, so four pipes
                        ' with two counted returns 0 and three counted returns -1.
                        nClosed = 0
                        For i = 1 To .NumberOfPipes
                            PipeIndex = GetNthPipeIndex(jct, i, False)
                            If PipeIndex > 0 Then
                                If PipeObj(PipeIndex).PipeClosedBy = "" Then
                                    nClosed += 1
                                End If
                            End If
                        Next i
                        If nClosed > 2 Then
                            Return -1
                        End If
                        Return 0
                    Else
                        ' With IncludeClosed set, mixing and user-model junctions are always
                        ' rejected.
                        Return -1
                    End If
                Case CJctCommon.jcttypeEnum.jctTypeBranch
                    ' A branch junction with boundary flow is rejected whatever IncludeClosed is.
                    If .JBranch.IsThereBoundaryFlow Then
                        Return -1
                    Else
                        If IncludeClosed = False Then
                            nClosed = 0
                            For i = 1 To .NumberOfPipes
                                ' Unlike the mixing case, the pipe comes straight from the
                                ' junction's PipeIndex list.
                                PipeIndex = JctObj(jct).PipeIndex(i)
                                If PipeIndex > 0 Then
                                    If PipeObj(PipeIndex).PipeClosedBy = "" Then
                                        nClosed += 1
                                    End If
                                End If
                            Next i
                            If nClosed > 2 Then
                                Return -1
                            End If
                            Return 0
                        End If
                    End If
                    ' Reached only with IncludeClosed set: the branch is then judged by its total
                    ' pipe count, so two pipes pass and three fail.
                    If .NumberOfPipes > 2 Then
                        Return -1
                    End If
                Case CJctCommon.jcttypeEnum.jcttypeStart, CJctCommon.jcttypeEnum.jcttypePressureBoundary
                    If Is_Exit_Type(jct) Then
                        Return -1 'start and exits cant set a leg pressure
                    End If
                Case CJctCommon.jcttypeEnum.jctTypeVessel
                    Return -1
                Case CJctCommon.jcttypeEnum.jcttypeReliefValve
                    ' Relief valves are rejected when open-discharge and closed, when
                    ' atmospheric-discharge in any state, or when close-discharge and open.
                    Select Case .JReliefValve.ValveType
                        Case genericValve.valveTypes.valveOpenDischarge
                            If .GetJctState() = jctstatusEnum.jctstatusClosed Then
                                Return -1 'open discharge w/ 2 pipes, one is closed
                            End If
                        Case genericValve.valveTypes.valveAtmDischarge
                            Return -1
                        Case genericValve.valveTypes.valveCloseDischarge
                            If .GetJctState() = jctstatusEnum.jctstatusOpen Then
                                Return -1
                            End If
                    End Select
                Case CJctCommon.jcttypeEnum.jcttypePump
                    ' Pumps that control discharge or suction pressure, or that fix or control
                    ' flow, are rejected; any other pump falls through to 0.
                    If JctIsControlDischargePressurePump(jct) Then
                        Return -1
                    ElseIf JctIsControlSuctionPressurePump(jct) Then
                        Return -1
                    ElseIf JctIsFlowPump(jct) Then
                        Return -1
                    End If
                Case Else
                    ' Any remaining type, control valves included, is rejected when the
                    ' override-aware predicates below class it as a PRV, PSV or FCV.
                    If JctIsPRV(jct) Then
                        Return -1
                    ElseIf JctIsPSV(jct) Then
                        Return -1
                    ElseIf JctIsFCV(jct) Then
                        Return -1
                    End If
            End Select
        End With
        Return 0
    End Function
    ''' <summary>
    ''' The result starts False and only a matching case sets it True, so unlisted types such as
    ''' mixing or branch junctions return False. LegIndex matters only for control valves and pumps,
    ''' where it must be the leg holding the controlled pipe.
    ''' </summary>
    Friend Function JctCanSetLegPressure(ByRef LegIndex As Integer, ByRef JctIndex As Integer) As Boolean
        'Purpose is to identify jcts that can set leg pressure
        'Used by: Connector2
        'and when creating constant pres rel during (LooseJct.vb)
        JctCanSetLegPressure = False
        With JctObj(JctIndex)
            Select Case .JctType
                Case CJctCommon.jcttypeEnum.jctTypeTank, CJctCommon.jcttypeEnum.jctSOURCE
                    ' Tanks and sources qualify only when they are reference-pressure junctions.
                    JctCanSetLegPressure = .IsReferencePressure()
                Case CJctCommon.jcttypeEnum.jctTypeXpointer
                    JctCanSetLegPressure = True
                Case CJctCommon.jcttypeEnum.jctTypeCheckValve
                    JctCanSetLegPressure = True
                Case CJctCommon.jcttypeEnum.jcttypeSpray
                    ' A spray junction qualifies only while open and with ModelStatus 0.
                    If SprayJctIsOpen(JctIndex) And .ModelStatus = 0 Then
                        JctCanSetLegPressure = True
                    End If
                Case CJctCommon.jcttypeEnum.jcttypeStart, CJctCommon.jcttypeEnum.jcttypePressureBoundary
                    If Is_Exit_Type(JctIndex) And .GetJctState() = jctstatusEnum.jctstatusOpen Then
                        JctCanSetLegPressure = True
                    End If
                Case CJctCommon.jcttypeEnum.jcttypeReliefValve
                    If Is_Exit_Type(JctIndex) And .GetJctState() = jctstatusEnum.jctstatusOpen Then
                        JctCanSetLegPressure = True
                    End If
                Case CJctCommon.jcttypeEnum.jcttypeControlValve
                    ' A LegIndex of 0 or less is never accepted for a control valve, so the
                    ' PipeObj lookups run only for a real leg.
                    If LegIndex > 0 Then
                        If JctIsPRV(JctIndex) And .GetJctState() = jctstatusEnum.jctstatusOpen Then
                            ' An open PRV sets the leg containing its second pipe and an open PSV
                            ' the leg containing its first. Both also need ModelStatus 0 and a leg
                            ' that is not closed. An FCV matches neither test and stays False.
                            If LegIndex = PipeObj(.PipeIndex(2)).PipeInWhichLeg And .ModelStatus = 0 And _
                                Not SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
                                JctCanSetLegPressure = True
                            End If
                        ElseIf JctIsPSV(JctIndex) And .GetJctState() = jctstatusEnum.jctstatusOpen Then
                            If LegIndex = PipeObj(.PipeIndex(1)).PipeInWhichLeg And .ModelStatus = 0 And _
                                Not SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
                                JctCanSetLegPressure = True
                            End If
                        End If
                    End If
                Case CJctCommon.jcttypeEnum.jcttypePump
                    ' Pumps qualify only at control-pressure state or above. A discharge-pressure
                    ' pump then sets the leg holding pipe 2, and a suction-pressure pump the leg
                    ' holding pipe 1.
                    If PumpCtrlState(JctIndex) >= CJctPump.PumpCtrlStateEnum.pumpCtrlStateControlPressure Then
                        ' Only the legs holding pipe 1 or pipe 2 reach the inner discharge and
                        ' suction tests.
                        If LegIndex = PipeObj(.PipeIndex(2)).PipeInWhichLeg OrElse LegIndex = PipeObj(.PipeIndex(1)).PipeInWhichLeg Then
                            If JctIsControlDischargePressurePump(JctIndex) Then
                                If LegIndex = PipeObj(.PipeIndex(2)).PipeInWhichLeg Then
                                    JctCanSetLegPressure = True
                                End If
                            ElseIf JctIsControlSuctionPressurePump(JctIndex) Then
                                If LegIndex = PipeObj(.PipeIndex(1)).PipeInWhichLeg Then
                                    JctCanSetLegPressure = True
                                End If
                            End If
                        End If
                    End If
            End Select
        End With
    End Function
#End Region

#Region "Dynamic pressure determination"

    ''' <summary>
    ''' True for dead-end junctions and for closed atmospheric-discharge relief valves; every other
    ''' case keeps the initial False.
    ''' </summary>
    Private Function IsDeadEndType(ByRef JctIndex As Integer) As Boolean
        IsDeadEndType = False
        With JctObj(JctIndex)
            Select Case .JctType
                Case CJctCommon.jcttypeEnum.jcttypeDeadEnd
                    Return True
                Case CJctCommon.jcttypeEnum.jcttypeReliefValve
                    If .JReliefValve.ValveType = genericValve.valveTypes.valveAtmDischarge Then
                        If .GetJctState() = jctstatusEnum.jctstatusClosed Then
                            Return True
                        End If
                    End If
            End Select
        End With
    End Function

    ''' <summary>
    ''' Cross-pointers return 0, as does a check valve whose first pipe is regularly choked with
    ''' flow into the junction. Junctions with more than two pipes defer to
    ''' AverageJunctionDynamicPressure. Otherwise the result is stagnation minus static pressure at
    ''' the pipe end touching the junction, so 100 stagnation and 95 static give 5. EndPoint is both
    ''' input and output.
    ''' </summary>
    Friend Function JctDynPress(ByRef JctIndex As Integer, ByRef EndPoint As Integer) As Single
        'Returns dynamic pressure w/ jct treatment
        'Assumes jct is not a vessel or xpointer
        'Locates pipe endpoint closest to the jct
        '  8/17/04 Converted all to float (588-600)
        Dim maxpipe As Integer
        Dim maxPress As Single
        Dim DynPress As Single
        Dim Mach1 As Single
        Dim JMG1 As Single
        Dim Flow As Single
        Dim I As Integer
        Dim PipeIndex As Integer
        Dim PipeEndOpTempStag As Double
        Dim PipeEndOpPressStag As Double
        Dim PipeEndOpTempStatic As Double
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jctTypeXpointer Then
                JctDynPress = 0.0#
                Exit Function
            ' A check valve that fails the choke test goes on to the one- or two-pipe path even
            ' with more pipes, because the ElseIf keeps it out of the averaging branch.
            ElseIf .JctType = CJctCommon.jcttypeEnum.jctTypeCheckValve Then
                'Find check valve pipes
                maxpipe = .PipeIndex(1)
                'Is there flow into the check valve
                If PipeObj(maxpipe).ChokeStatus = ChokeParams.CHOKED_REGULAR And IsFlowIntoJct(JctIndex, maxpipe) Then
                    JctDynPress = 0.0#
                    Exit Function
                End If
            ElseIf .NumberOfPipes > 2 Then
                'This only applies to Mix, poolsteady jcts & prvs
                JctDynPress = AverageJunctionDynamicPressure(JctIndex)
                Exit Function
            End If

            maxPress = 0.0#
            DynPress = 0.0#
            Flow = 0.0#
            ' With a single pipe, the incoming EndPoint is ignored and replaced by that pipe's end
            ' at this junction.
            If .NumberOfPipes = 1 Then
                PipeIndex = .PipeIndex(1)
                EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                With PipeObj(PipeIndex)
                    Mach1 = .OutputMachNumber(EndPoint)
                    JMG1 = .OutputGamma(EndPoint)
                    Flow = Math.Abs(.OutputFlowPipe)
                    PipeEndOpPressStag = .OutputPressureStag(EndPoint)
                    PipeEndOpTempStag = .OutputTemperatureStag(EndPoint)
                    PipeEndOpTempStatic = .OutputTemperatureStatic(EndPoint)
                End With
            Else
                'Locate pipe to jct
                For I = 1 To (.NumberOfPipes)
                    PipeIndex = .PipeIndexSigned(I)
                    If EndPoint = 1 And PipeIndex > 0 Then
                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        With PipeObj(PipeIndex)
                            Mach1 = .OutputMachNumber(EndPoint)
                            JMG1 = .OutputGamma(EndPoint)
                            Flow = Math.Abs(.OutputFlowPipe)
                            PipeEndOpPressStag = .OutputPressureStag(EndPoint)
                            PipeEndOpTempStag = .OutputTemperatureStag(EndPoint)
                            PipeEndOpTempStatic = .OutputTemperatureStatic(EndPoint)
                        End With
                        Exit For
                    ElseIf EndPoint = 2 And PipeIndex < 0 Then
                        PipeIndex = Math.Abs(PipeIndex)
                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        With PipeObj(PipeIndex)
                            Mach1 = .OutputMachNumber(EndPoint)
                            JMG1 = .OutputGamma(EndPoint)
                            Flow = Math.Abs(.OutputFlowPipe)
                            PipeEndOpPressStag = .OutputPressureStag(EndPoint)
                            PipeEndOpTempStag = .OutputTemperatureStag(EndPoint)
                            PipeEndOpTempStatic = .OutputTemperatureStatic(EndPoint)
                        End With
                        Exit For
                    End If
                Next I
            End If
            ' Flow is a Single used as a Boolean, so any nonzero magnitude takes the PStatic
            ' branch. The gas constant is always read at end 1 of the pipe, whatever EndPoint is.
            If Flow Then
                JctDynPress = PipeEndOpPressStag - PStatic(PipeIndex, PipeEndOpPressStag, Mach1, JMG1, _
                                                        PipeObj(PipeIndex).OutputRg(1), PipeEndOpTempStag, _
                                                        PipeEndOpTempStatic, -1)
            Else
                JctDynPress = 0
            End If
        End With
    End Function

#End Region

#Region "Jct is a variety of types"

#Region "Type tests"

    ''' <summary>
    ''' True only for a branch junction whose legs all flow the same way relative to it. BranchFlow
    ''' is +1 when the first leg flows in (ends here with non-negative flow, or starts here with
    ''' negative flow) and -1 when it flows out. Any later leg flowing the other way resets it to 0
    ''' and ends the scan, so three legs all ending here with positive flow give True. A JctIndex of
    ''' 0 returns False at once.
    ''' </summary>
    Private Function JctIsBranchFlow(ByRef JctIndex As Integer) As Boolean
        JctIsBranchFlow = False
        If JctIndex = 0 Then Exit Function
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jctTypeBranch Then
                'Are all legs at jct flowing in the flow jct direction
                Dim Leg As Integer
                Dim BranchFlow As Integer = 0
                Dim i As Integer
                Dim LegI As CLegObject
                Leg = JctObj(JctIndex).LegsAtJct(1)
                LegI = SolverLegObj(Leg)
                If LegI.FirstJctIndex = JctIndex And LegI.FlowLeg >= 0.0# Then
                    BranchFlow = -1
                ElseIf LegI.FirstJctIndex = JctIndex And LegI.FlowLeg < 0.0# Then
                    BranchFlow = 1
                ElseIf LegI.LastJctIndex = JctIndex And LegI.FlowLeg >= 0.0# Then
                    BranchFlow = 1
                ElseIf LegI.LastJctIndex = JctIndex And LegI.FlowLeg < 0.0# Then
                    BranchFlow = -1
                End If
                ' A leg with neither end at this junction leaves BranchFlow unchanged.
                For i = 2 To .NumLegsAtJct
                    Leg = .LegsAtJct(i)
                    LegI = SolverLegObj(Leg)
                    If LegI.FirstJctIndex = JctIndex And LegI.FlowLeg >= 0.0# Then
                        If BranchFlow = 1 Then
                            BranchFlow = 0
                        End If
                    ElseIf LegI.FirstJctIndex = JctIndex And LegI.FlowLeg < 0.0# Then
                        If BranchFlow = -1 Then
                            BranchFlow = 0
                        End If
                    ElseIf LegI.LastJctIndex = JctIndex And LegI.FlowLeg >= 0.0# Then
                        If BranchFlow = -1 Then
                            BranchFlow = 0
                        End If
                    ElseIf LegI.LastJctIndex = JctIndex And LegI.FlowLeg < 0.0# Then
                        If BranchFlow = 1 Then
                            BranchFlow = 0
                        End If
                    End If
                    If BranchFlow = 0 Then Exit For
                Next i
                If BranchFlow <> 0 Then JctIsBranchFlow = True
            End If
        End With
    End Function

    ''' <summary>
    ''' Valves in the inadequate state never count. With an active override, only a high-flow
    ''' override makes the valve an FCV, whatever its ValveType; without one, the configured
    ''' PressureBased_FCV type decides.
    ''' </summary>
    Friend Function JctIsFCV(ByRef JctIndex As Integer) As Boolean
        'Purpose is to identify jcts that are fcvs
        JctIsFCV = False
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jcttypeControlValve And .GetJctState() <> jctstatusEnum.jctstatusInadequate Then
                Dim CV As CJctControlValve = .JControlValve
                If CV.OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                    Select Case CV.OverrideFunction
                        Case cvoverrideFunctionEnum.cvoverrideFunctionHighFlow
                            JctIsFCV = True
                    End Select
                Else
                    If CV.ValveType = cvcParams.PressureBased_FCV Then
                        JctIsFCV = True
                    End If
                End If
                CV = Nothing
            End If
        End With
    End Function

    ''' <summary>
    ''' Counts fixed-flow and control-flow pumps, but only when SpecialConditionSolver is 0.
    ''' </summary>
    Friend Function JctIsFlowPump(ByRef JctIndex As Integer) As Boolean

        JctIsFlowPump = False

        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jcttypePump And .SpecialConditionSolver = 0 Then
                Dim P As CJctPump = .JPump
                If P.IsFixedFlowPump Then
                    JctIsFlowPump = True
                ElseIf P.IsControlFlowPump Then
                    JctIsFlowPump = True
                End If
                P = Nothing
            End If
        End With
    End Function

    ''' <summary>
    ''' Pressure-controlling pumps, discharge or suction, always return True, while flow pumps do so
    ''' only when CheckPressureOnly is False. Unlike JctIsFlowPump, this ignores
    ''' SpecialConditionSolver.
    ''' </summary>
    Private Function JctIsControlOrFlowPump(ByRef JctIndex As Integer, Optional ByRef CheckPressureOnly As Boolean = False) As Boolean


        JctIsControlOrFlowPump = False
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jcttypePump Then
                Dim Pump As CJctPump = .JPump
                If Pump.IsFixedFlowPump And Not CheckPressureOnly Then
                    JctIsControlOrFlowPump = True
                ElseIf Pump.IsControlFlowPump And Not CheckPressureOnly Then
                    JctIsControlOrFlowPump = True
                ElseIf Pump.IsControlDischargePressurePump Then
                    JctIsControlOrFlowPump = True
                ElseIf Pump.IsControlSuctionPressurePump Then
                    JctIsControlOrFlowPump = True
                End If
                Pump = Nothing
            End If
        End With
    End Function

    ''' <summary>
    ''' Matches control valves of type DischargeTempBased_FCV without checking override or junction
    ''' state, unlike the PRV, PSV and FCV tests.
    ''' </summary>
    Friend Function JctIsPDCV(ByRef JctIndex As Integer) As Boolean
        'Purpose is to identify jcts that are pdcvs
        JctIsPDCV = False
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jcttypeControlValve Then
                If .JControlValve.ValveType = cvcParams.DischargeTempBased_FCV Then
                    JctIsPDCV = True
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Follows the same override-first rule as JctIsFCV: an active high-outlet-pressure override
    ''' makes a PRV, any other active override rules it out, and otherwise PressureBased_PRV
    ''' decides.
    ''' </summary>
    Friend Function JctIsPRV(ByRef JctIndex As Integer) As Boolean
        'Purpose is to identify jcts that are prvs
        JctIsPRV = False
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jcttypeControlValve And .GetJctState() <> jctstatusEnum.jctstatusInadequate Then
                Dim CV As CJctControlValve = .JControlValve
                If CV.OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                    Select Case CV.OverrideFunction
                        Case cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure
                            JctIsPRV = True
                    End Select
                Else
                    If CV.ValveType = cvcParams.PressureBased_PRV Then
                        JctIsPRV = True
                    End If
                End If
                CV = Nothing
            End If
        End With
    End Function
    ''' <summary>
    ''' Mirrors JctIsPRV with the low-inlet-pressure override, so a valve configured as a PRV but
    ''' with that override active counts as a PSV and not a PRV.
    ''' </summary>
    Friend Function JctIsPSV(ByRef JctIndex As Integer) As Boolean
        'Purpose is to identify jcts that are psvs
        JctIsPSV = False
        With JctObj(JctIndex)
            If .JctType = CJctCommon.jcttypeEnum.jcttypeControlValve And .GetJctState() <> jctstatusEnum.jctstatusInadequate Then
                Dim CV As CJctControlValve = .JControlValve
                If CV.OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                    Select Case CV.OverrideFunction
                        Case cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure
                            JctIsPSV = True
                    End Select
                Else
                    If CV.ValveType = cvcParams.PressureBased_PSV Then
                        JctIsPSV = True
                    End If
                End If
                CV = Nothing
            End If
        End With
    End Function

#End Region

#Region "Flow or pressure across a jct"

    Private Function JetPumpDP(ByRef jct As Integer) As Single

    End Function

#End Region


#End Region

End Module
