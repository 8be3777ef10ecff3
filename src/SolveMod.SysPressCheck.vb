Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Partial Module SolveMod
#Region "Dimensions"

    'Relaxation factor for iterating flow solution


    'Indicates whether the program is in the process of finding a solution

    ' 'whether the last GA pass the LastPhase is finished

    'Array holding in order the solver leg objects

#End Region

    ''' <summary>
    ''' To check the lowest flow change and track the number of iterations since the lowest flow change.
    ''' </summary>
    ''' <param name="MaxAbsFlowrateChange"></param>
    ''' <param name="MaxRelFlowrateChange"></param>
    ''' <param name="ShowFormIterateMessages"></param>
    ''' <remarks></remarks>
    Private Sub CheckFlowSolutionProgress(ByRef MaxAbsFlowrateChange As Single, ByRef MaxRelFlowrateChange As Single, ByRef ShowFormIterateMessages As Boolean)
        Dim RelaxMsg, FlowUnits As String
        Dim FlowDescriptor As String
        Dim Message As String
        Dim Spcs As String
        'Check to see whether lowest flow change has increased
        NumIterationsSinceFlowChangeLowered = NumIterationsSinceFlowChangeLowered + 1
        ' Either tolerance measure can count as progress, but only when the tolerance type uses
        ' it. An absolute-only run ignores relative changes and a relative-only run ignores
        ' absolute ones. A new low on either resets the stall counter.
        If MaxAbsFlowrateChange < LowestAbsFlowChange And COMPDATA.SolutionData.FlowType <> eFlowTolType.RELATIVE Then
            NumIterationsSinceFlowChangeLowered = 0
            LowestAbsFlowChange = MaxAbsFlowrateChange
        End If
        If MaxRelFlowrateChange < LowestRelFlowChange And COMPDATA.SolutionData.FlowType <> eFlowTolType.ABSOLUTE Then
            NumIterationsSinceFlowChangeLowered = 0
            LowestRelFlowChange = MaxRelFlowrateChange
        End If
        'Lower relaxation if flow change hasn't gone down recently
        If NumIterationsSinceFlowChangeLowered > COMPDATA.SolutionData.MaxIterBetweenFlowChangeLowering Then
            If COMPDATA.SolutionData.RelaxationType = eRelaxationType.AUTO_RELAX Or COMPDATA.SolutionData.UseAutoRelaxWhenFixed Then
                'Lower the relaxation and RelFlowTolerance
                If FlowRelax > 0.10001 Then
                    FlowRelax = 0.1!
                    RelaxMsg = "Flow rate relaxation lowered to 0.1"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.05001 Then
                    FlowRelax = 0.05!
                    RelaxMsg = "Flow rate relaxation lowered to 0.05"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.01001 Then
                    FlowRelax = 0.01!
                    RelaxMsg = "Flow rate relaxation lowered to 0.01"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.00501 Then
                    FlowRelax = 0.005!
                    RelaxMsg = "Flow rate relaxation lowered to 0.005"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.00101 Then
                    FlowRelax = 0.001!
                    RelaxMsg = "Flow rate relaxation lowered to 0.001"
                    FlowRelaxLoweredVal = FlowRelax
                Else
                    'Check if it is the last phase of GA
                    If IsAutomatedSizingUsedAny() = True Then
                        ' Hitting the relaxation floor during the last phase of a GA sizing run
                        ' marks that GA pass as failed.
                        If (Optimization.OptimizationData.Method = eOptimizeMethod.AMOGA Or Optimization.IsGAContinuousTypeMethod()) And CurrentOptimizationStatus = eOptimizeStatus.LAST_PHASE Then
                            GAFailed = True
                        End If
                        If NumIterationsSinceFlowChangeLowered > COMPDATA.SolutionData.SolverNonProgressIterations And CurrentOptimizationStatus >= eOptimizeStatus.NONE Then
                            SolverError = SolverErrorEnum.NONPROGRESS_ERROR
                            SetRelaxationParams(True)
                        End If
                    End If
                End If

                ' Len of an unset string is 0, so the label only changes when a step was actually
                ' taken.
                If Len(RelaxMsg) > 0 Then NumIterationsSinceFlowChangeLowered = 0
                If ShowFormIterateMessages And Len(RelaxMsg) > 0 Then
                    FORMIterate.LBL_Relaxation.Text = "Automatic: " & RelaxMsg
                    ' Lets the progress form repaint while the solver loop keeps the UI thread
                    ' busy.
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' The relative tolerance is held at no more than FlowRelax/100 and is only ever
                ' lowered. For example, FlowRelax 0.05 gives 0.0005. The 0.00001 slack stops a
                ' tolerance already at that value from being lowered again.
                If COMPDATA.SolutionData.FlowType <> eFlowTolType.ABSOLUTE Then
                    If RelFlowTolerance > (FlowRelax / 100 + 0.00001) Then
                        RelFlowTolerance = FlowRelax / CSingle(100)
                        If ShowFormIterateMessages Then
                            Message = "Relative flow tolerance lowered to " & VB6.Format(RelFlowTolerance, "0.0#####E+00") & " because relaxation was reduced automatically."
                            Solver3.AddMessageToIterateForm(Message)
                            FlowTolLoweredVal = RelFlowTolerance
                        End If

                        ' Indents the second line of the flow label under the first.
                        Spcs = Space(15)
                        ' The units label follows the project's flow type: volumetric or mass.
                        If COMPDATA.ParameterData.FlowType = eFlowType.VOLUMETRIC_FLOW Then
                            FlowDescriptor = "Vol. Flow Rate: "
                            FlowUnits = COMPDATA.ParameterData.PreferredUnits(4)
                        Else
                            FlowDescriptor = "Mass Flow Rate: "
                            FlowUnits = COMPDATA.ParameterData.PreferredUnits(5)
                        End If
                        If ShowFormIterateMessages Then
                            With FORMIterate.LBL_Flow
                                ' There is no ABSOLUTE case because this block is skipped for
                                ' absolute-only tolerance.
                                Select Case COMPDATA.SolutionData.FlowType
                                    Case eFlowTolType.RELATIVE
                                        .Text = FlowDescriptor & VB6.Format(RelFlowTolerance, "0.0#####E+00") & " Relative Change"
                                        .Text = .Text & vbNewLine & Spcs & "Not used (Absolute Change)" & FlowUnits & ")"
                                    Case eFlowTolType.ABSOLUTE_OR_RELATIVE
                                        .Text = FlowDescriptor & VB6.Format(COMPDATA.SolutionData.AbsFlow, "0.0#####E+00") & " " & COMPDATA.SolutionData.FlowUnits & " Absolute Change"
                                        .Text = .Text & vbNewLine & Spcs & "OR " & VB6.Format(RelFlowTolerance, "0.0#####E+00") & " Relative Change"
                                    Case eFlowTolType.ABSOLUTE_AND_RELATIVE
                                        .Text = FlowDescriptor & VB6.Format(COMPDATA.SolutionData.AbsFlow, "0.0#####E+00") & " " & COMPDATA.SolutionData.FlowUnits & " Absolute Change"
                                        .Text = .Text & vbNewLine & Spcs & "AND " & VB6.Format(RelFlowTolerance, "0.0#####E+00") & " Relative Change"
                                End Select
                            End With
                        End If
                    End If
                End If
            Else

                ' When relaxation is not automatic, a stall never changes relaxation or tolerance.
                ' It can only raise the non-progress error.
                If NumIterationsSinceFlowChangeLowered > COMPDATA.SolutionData.SolverNonProgressIterations And CurrentOptimizationStatus >= eOptimizeStatus.NONE Then
                    SolverError = SolverErrorEnum.NONPROGRESS_ERROR
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the recent pipe flow outputs from temp variables.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadRecentOutputFromTempVars()
        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        Dim LegIndex As Integer

        ' Junctions and pipes are restored before the legs, because leg flow is read back from the
        ' restored pipe output.
        For JctIndex = 1 To GlobalMod.MaxJctIndex
            GlobalMod.JctObj(JctIndex).LoadRecentOutputFromTempVars()
        Next
        For PipeIndex = 1 To GlobalMod.MaxPipeIndex
            GlobalMod.PipeObj(PipeIndex).LoadRecentOutputFromTempVars()
        Next PipeIndex

        For LegIndex = 1 To NumSolverLegObjs
            SolverLegObj(LegIndex).FlowLeg = 1
        Next

        For LegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                ' Leg flow comes from the leg's first pipe. The sign of PipeIndexSigned(1) turns
                ' pipe direction into leg direction: a signed index of -7 with pipe flow 3 gives
                ' leg flow -3.
                .FlowLeg = Math.Sign(.PipeIndexSigned(1)) * GlobalMod.PipeObj(.PipeIndex(1)).OutputFlowPipe
            End With
        Next


    End Sub
    ''' <summary>
    ''' Saves the recent pipe flow outputs to temp variables.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveRecentOutputToTempVars()
        Dim PipeIndex, JctIndex As Integer

        ' Counterpart of LoadRecentOutputFromTempVars. It saves the same junctions and pipes.
        For JctIndex = 1 To GlobalMod.MaxJctIndex
            GlobalMod.JctObj(JctIndex).SaveRecentOutputToTempVars()
        Next

        For PipeIndex = 1 To GlobalMod.MaxPipeIndex
            GlobalMod.PipeObj(PipeIndex).SaveRecentOutputToTempVars()
        Next
    End Sub

    ''' <summary>
    ''' Checks that pressure is known at all junctions.  Returns true if passed.
    ''' </summary>
    ''' <param name="ShowFormIterateMessages">The show form iterate messages.</param>
    ''' <param name="ErrorFlag">The error flag.</param>
    ''' <param name="IsSystemCurve">true/false flag indicating whether this is for a system curve (Optional)</param>
    ''' <param name="IsAfterSpecialJctChange">True/false flag indicating whether this is after a special junction changeed (Optional). If so, this fixes a bug in the routine where valves or pumps could be left out of a system curve when the system curve preferences default disables the valve or pump.</param>
    ''' <returns></returns>
    Private Function ChkSysPress(Optional ByRef ShowFormIterateMessages As Boolean = False, Optional ByRef ErrorFlag As Boolean = False, Optional ByRef IsSystemCurve As Boolean = False, Optional ByVal IsAfterSpecialJctChange As Boolean = False) As Boolean
        Dim PipeIndex As Integer
        Dim LegIndex, ArrayIndex, LegsAtJctIndex, EndPointIndex As Integer
        Dim NumPressureNotDefinedJcts, SideNum As Integer
        Dim Ch As Integer
        Dim JctIsDetermined() As Integer
        Dim ValveOpenEndIfClosed As Integer
        Dim PresNotDefForm As PressureNotDefinedForm
        Dim PresNotDefText(4) As String
        Dim ListIndex As Integer
        Dim ResultMessage As String
        Dim JctIndex As Integer
        Dim ToppingPumpSum As Integer
        Dim NumPressureUnknownJctInfo As Integer

        PresNotDefText(1) = "Upstream"
        PresNotDefText(2) = "Downstream"
        PresNotDefText(3) = "Both Sides"
        PresNotDefText(4) = "All Sides"

        ' Indexed by leg, not by junction, despite the name. 0 means the leg pressure is still
        ' unknown and -1 means it is known. Index 0 is unused.
        ReDim JctIsDetermined(NumSolverLegObjs)

        ' Stays True unless some leg is left without a known pressure.
        ChkSysPress = True


        ''''''''''''''''''''''''''''''''''''''''''''''''
        ' Look for junctions with known pressures
        ''''''''''''''''''''''''''''''''''''''''''''''''
        For JctIndex = 1 To GlobalMod.MaxJctIndex


            'PRVs or PSVs that are closed have a known pressure
            If GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_VALVE Then

                ' A PRV marks the leg holding its second pipe. A PSV marks the leg holding its
                ' first pipe.
                If JctIsPRV(JctIndex) Then
                    JctIsDetermined(GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(2)).PipeInWhichLeg) = -1
                ElseIf JctIsPSV(JctIndex) Then
                    JctIsDetermined(GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(1)).PipeInWhichLeg) = -1
                End If

                'Control suction and discharge pressure pumps that are shut down have a known pressure on upstream or downstream side,
                '   except when are being evaluated for sizing a portion of the system curve.
            ElseIf PUMPMod.PumpCtrlState(JctIndex) >= eCtrlStatePump.CtrlStatePumpClosed Then
                ' A discharge-pressure pump fixes its outlet leg. A submerged one fixes its inlet
                ' leg instead.
                If GlobalMod.JctObj(JctIndex).JPump.IsControlDischargePressurePump Then
                    If IsSubmergedPump(JctIndex) = False Then
                        JctIsDetermined(GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(2)).PipeInWhichLeg) = -1
                    Else
                        'pipe on inlet side is attached to another junction  but pipe on other the pipe is open ended is an error and not an option unless the pipe open ended has elevation set at water level
                        JctIsDetermined(GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(1)).PipeInWhichLeg) = -1
                    End If
                ElseIf GlobalMod.JctObj(JctIndex).JPump.IsControlSuctionPressurePump Then
                    ' A suction-pressure pump fixes its inlet leg.
                    JctIsDetermined(GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(1)).PipeInWhichLeg) = -1

                End If


                'All other junctions.  Leg has a known pressure if the junction has a known pressure.
            Else
                ' A result of -1 means this junction sets pressure for every leg attached to it.
                SideNum = CInt(JctCanSetLegPressure(eValveEndStatus.VALVE_OPEN_END, JctIndex))

                'set junction that has PressureKnown to -1 and the number of legs that are associated with the junction to -1
                'When there is a junction with fixed pressure (pressure turned ON in the junction dialog box with no checks for restricting conditions to exist)

                If SideNum = -1 Then
                    For LegsAtJctIndex = 1 To GlobalMod.JctObj(JctIndex).NumLegsAtJct
                        LegIndex = GlobalMod.JctObj(JctIndex).LegsAtJct(LegsAtJctIndex)


                        JctIsDetermined(LegIndex) = -1
                    Next LegsAtJctIndex
                End If
            End If
        Next JctIndex

        ''''''''''''''''''''''''''''''''''''''''''''''''
        ' Find any closed end points
        ''''''''''''''''''''''''''''''''''''''''''''''''
        'when none of the conditions are met find the endpoints that are closed.
        Ch = -1
        ' Known pressure is spread leg to leg until a full pass marks nothing new. Each pass only
        ' turns 0 into -1, so the loop ends after at most NumSolverLegObjs + 1 passes. Ch starts
        ' at -1 only to enter the loop.
        Do Until Ch = 0
            Ch = 0
            For LegIndex = 1 To NumSolverLegObjs
                If JctIsDetermined(LegIndex) = 0 Then

                    ' Look for at least 1 open end point on given leg object
                    For EndPointIndex = 1 To 2
                        JctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(EndPointIndex)

                        ' -1 means this end junction does not pass a neighbour's known pressure
                        ' into this leg. That applies to non-PDCV valves not in the inadequate
                        ' state, flow pumps, pumps at standby or beyond, exits and PRV-type relief
                        ' valves.
                        ValveOpenEndIfClosed = 0
                        'Check four conditions to determine if there is a known pressure at the junction
                        If GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_VALVE And (JctIsPDCV(JctIndex) = False And GlobalMod.JctObj(JctIndex).GetJctState <> GlobalMod.jctstatusEnum.jctstatusInadequate) Then
                            ValveOpenEndIfClosed = -1
                        ElseIf JctIsFlowPump(JctIndex) Or PUMPMod.PumpCtrlState(JctIndex) >= eCtrlStatePump.CtrlStatePumpStandbyOpenNoFlow Then  'Flow specified pumps always put in a closed end point.
                            ValveOpenEndIfClosed = -1
                        ElseIf Is_Exit_Type(JctIndex) Then
                            ValveOpenEndIfClosed = -1
                        ElseIf GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_RELIEF_VALVE Then
                            If GlobalMod.JctObj(JctIndex).JReliefValve.ValveType = eReliefValveType.PRV Or GlobalMod.JctObj(JctIndex).JReliefValve.ValveType = eReliefValveType.BREAKPRV Then
                                'Closed end point unless it is closed; note that releif valves are never adjacent to a PDCV, so message element doesn't need to check for that condition
                                ValveOpenEndIfClosed = -1
                            End If
                        End If


                        If ValveOpenEndIfClosed = 0 Then

                            For LegsAtJctIndex = 1 To GlobalMod.JctObj(JctIndex).NumLegsAtJct
                                ArrayIndex = GlobalMod.JctObj(JctIndex).LegsAtJct(LegsAtJctIndex)

                                ' Known pressure crosses the junction from another determined leg.
                                ' Legs with two closed ends are excluded as a source.
                                If ArrayIndex <> LegIndex And JctIsDetermined(ArrayIndex) = -1 And SolverLegObj(ArrayIndex).LegType < eLegType.LEGTYPE_HAS_TWO_CLOSED_END Then
                                    JctIsDetermined(LegIndex) = -1
                                    Ch = -1
                                    Exit For    'Go to next leg
                                End If
                                If GetToppingArrIndex(JctIndex, eValveEndStatus.VALVE_CLOSED_END) > 0 Then    'When junction is next to a topping pump, it is connected to an open pipe
                                    JctIsDetermined(LegIndex) = -1
                                    Ch = -1
                                    Exit For    'Go to next leg
                                End If

                                If SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
                                    JctIsDetermined(LegIndex) = -1
                                    Ch = -1
                                    Exit For    'Go to next leg
                                End If
                            Next LegsAtJctIndex
                        End If

                        'Search the second end point only if the first end point
                        '   did not determine the pressure.
                        If JctIsDetermined(LegIndex) = -1 Then
                            Exit For
                        End If

                    Next EndPointIndex
                End If
            Next LegIndex
        Loop

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'check for pressure unknown junctions in the system
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        NumPressureUnknownJctInfo = 0


        ' Legs with two closed ends are never required to have a known pressure.
        For LegIndex = 1 To NumSolverLegObjs
            If JctIsDetermined(LegIndex) = 0 And SolverLegObj(LegIndex).LegType < eLegType.LEGTYPE_HAS_TWO_CLOSED_END Then
                NumPressureUnknownJctInfo = NumPressureUnknownJctInfo + 1
            End If
        Next

        If NumPressureUnknownJctInfo > 0 Then


            ChkSysPress = False

            ' PresNotDef holds junction numbers, not indexes, in list order. ArrToppingPumpNums is
            ' indexed by junction index and holds the PresNotDefText code: 1 Upstream, 2
            ' Downstream, 3 Both Sides, 4 All Sides. A junction is listed at most once, so
            ' MaxJctIndex slots are enough.
            Dim PresNotDef(GlobalMod.MaxJctIndex), ArrToppingPumpNums(GlobalMod.MaxJctIndex) As Integer
            NumPressureNotDefinedJcts = 0
            For LegIndex = 1 To NumSolverLegObjs
                If JctIsDetermined(LegIndex) = 0 And SolverLegObj(LegIndex).LegType < eLegType.LEGTYPE_HAS_TWO_CLOSED_END Then
                    'This leg's junction's pressure is not known
                    For EndPointIndex = 1 To 2
                        ToppingPumpSum = 0
                        JctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(EndPointIndex)   'Get the junction number of this legs end point
                        If EndPointIndex = 1 Then   'get the PipeIndex for the end point
                            PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                        Else
                            PipeIndex = SolverLegObj(LegIndex).LastPipeIndex
                        End If
                        ' Only junctions that fix pressure on one side are listed here. SideNum 1
                        ' means the pipe flows into the junction, upstream. SideNum 2 means
                        ' downstream. SideNum is always set alongside ToppingPumpSum, so no value
                        ' from an earlier end is reused.
                        If GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_FIXED_HGL And Not GlobalMod.JctObj(JctIndex).IsReferencePressure Then
                            ToppingPumpSum = -1
                            If GlobalMod.JctObj(JctIndex).JFlowKnown.Position = eFixedHGLFlowPosition.FIXED_CHANNEL_OUTFLOW_SIDE Then
                                SideNum = 2
                            Else
                                SideNum = 1
                            End If
                        ElseIf GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_VALVE Then
                            If JctIsPRV(JctIndex) And IsPipeInFlow(JctIndex, PipeIndex) Then
                                ToppingPumpSum = -1
                                SideNum = 1
                            ElseIf JctIsPSV(JctIndex) And IsPipeInFlow(JctIndex, PipeIndex) = False Then
                                ToppingPumpSum = -1
                                SideNum = 2
                            ElseIf JctIsFCV(JctIndex) Then
                                If IsPipeInFlow(JctIndex, PipeIndex) Then
                                    ToppingPumpSum = -1
                                    SideNum = 1
                                Else
                                    ToppingPumpSum = -1
                                    SideNum = 2
                                End If
                            End If
                        ElseIf GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_PUMP Then
                            If JctIsFlowPump(JctIndex) Then
                                If IsPipeInFlow(JctIndex, PipeIndex) Then
                                    ToppingPumpSum = -1
                                    SideNum = 1
                                Else
                                    ToppingPumpSum = -1
                                    SideNum = 2
                                End If
                            ElseIf JctIsControlDischargePressurePump(JctIndex) And IsPipeInFlow(JctIndex, PipeIndex) Then
                                ToppingPumpSum = -1
                                SideNum = 1
                            ElseIf JctIsControlSuctionPressurePump(JctIndex) And IsPipeInFlow(JctIndex, PipeIndex) = False Then
                                ToppingPumpSum = -1
                                SideNum = 2
                            End If
                        ElseIf GlobalMod.JctObj(JctIndex).JctType = JctTypeEnum.JCT_RELIEF_VALVE Then
                            If GlobalMod.JctObj(JctIndex).JReliefValve.ValveType = eReliefValveType.PRV Then
                                If IsPipeInFlow(JctIndex, PipeIndex) Then
                                    ToppingPumpSum = -1
                                    SideNum = 1
                                Else
                                    ToppingPumpSum = -1
                                    SideNum = 2
                                End If
                            End If
                        End If
                        If ToppingPumpSum = -1 Then     'Pressure is not known
                            'First check if this junction already had a pressure unknown side
                            ' if so, the pressure is not known at this junction
                            If ArrToppingPumpNums(JctIndex) > 0 Then
                                ArrToppingPumpNums(JctIndex) = 3
                            Else
                                NumPressureNotDefinedJcts = NumPressureNotDefinedJcts + 1
                                PresNotDef(NumPressureNotDefinedJcts) = GlobalMod.JctObj(JctIndex).Number
                                ArrToppingPumpNums(JctIndex) = SideNum
                            End If

                        End If
                    Next EndPointIndex
                End If
            Next LegIndex
            ' If no one-sided junction was found, every end junction of an undetermined leg is
            ' listed and its hits counted.
            If NumPressureNotDefinedJcts = 0 Then   'Every jct is connected to at least two open ends on a reach

                For LegIndex = 1 To NumSolverLegObjs
                    If JctIsDetermined(LegIndex) = 0 And SolverLegObj(LegIndex).LegType < eLegType.LEGTYPE_HAS_TWO_CLOSED_END Then
                        For EndPointIndex = 1 To 2
                            JctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(EndPointIndex)   'Get the junction number of this legs end point
                            If ArrToppingPumpNums(JctIndex) = 0 Then
                                NumPressureNotDefinedJcts = NumPressureNotDefinedJcts + 1
                                PresNotDef(NumPressureNotDefinedJcts) = GlobalMod.JctObj(JctIndex).Number
                                ArrToppingPumpNums(JctIndex) = 1
                            Else
                                ArrToppingPumpNums(JctIndex) = ArrToppingPumpNums(JctIndex) + 1
                            End If
                        Next
                    End If
                Next

                'Then every jct with a number 3 is both sides and others are 4 (all sides)
                For JctIndex = 1 To GlobalMod.MaxJctIndex
                    ' A count of exactly 3 keeps "Both Sides". Every other value, including 1 and
                    ' 2, becomes "All Sides". Unlisted junctions are also set to 4 but are never
                    ' displayed.
                    If Not (ArrToppingPumpNums(JctIndex) = 3) And Not (ArrToppingPumpNums(JctIndex) = 4) Then
                        ArrToppingPumpNums(JctIndex) = 4
                    End If
                Next
            End If

            'call the sort routine and sort the array PresNotDef with ascending order so it will display in ascending order when error message is posted on the form
            CommonSort.Sort_Integer_Array(PresNotDef, NumPressureNotDefinedJcts)
            ' The list was sorted ascending by junction number so the grid reads in order.
            PresNotDefForm = New PressureNotDefinedForm

            With PresNotDefForm.GRD_PressuresNotDefined
                ' Row 0 is the header, so there is one more row than listed junctions.
                .Rows = NumPressureNotDefinedJcts + 1
                .Cols = 3
                .Row = 0
                .Col = 0 : .Text = "Jct"
                .Col = 1 : .Text = "Name"
                .Col = 2 : .Text = "Pressure Not" & vbNewLine & "Defined"

                'putting values in the grid
                For ListIndex = 1 To NumPressureNotDefinedJcts
                    ' The list holds junction numbers, so map each back to its index before
                    ' reading name and side code.
                    JctIndex = JctIndexFromTag(PresNotDef(ListIndex))

                    ResultMessage = ToSTR(PresNotDef(ListIndex)) & vbTab & GlobalMod.JctObj(JctIndex).Name & vbTab & PresNotDefText(ArrToppingPumpNums(JctIndex))
                    .Row = ListIndex : .Col = 0 : .Text = ToSTR(PresNotDef(ListIndex))
                    .Col = 1 : .Text = " " & GlobalMod.JctObj(JctIndex).Name
                    .Col = 2 : .Text = " " & PresNotDefText(ArrToppingPumpNums(JctIndex))
                Next ListIndex

                .FixedAlignment(0) = AlignmentSettings.flexAlignLeftBottom
                .FixedAlignment(1) = AlignmentSettings.flexAlignLeftBottom
                .FixedAlignment(2) = AlignmentSettings.flexAlignLeftBottom
            End With

            ' The progress form is closed before the modal dialog. ErrorFlag tells the caller the
            ' check failed.
            If ShowFormIterateMessages Then FORMIterate.Close()
            ErrorFlag = True
            PresNotDefForm.IsSystemCurve = IsSystemCurve
            PresNotDefForm.IsAfterSpecialJctChange = IsAfterSpecialJctChange
            ' Restores the default pointer so the dialog is not shown with a busy cursor.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            PresNotDefForm.ShowDialog(GlobalMod.FORMIterate)
        End If
    End Function

    ''' <summary>
    ''' Checksets the temp range of the pipes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChkTempRange()
        Dim PipeIndex As Integer
        Dim PipeInfo As String
        Dim MaxTempSet, MinTempSet As Single
        ' The range check runs only for a liquid from the fluid database whose properties depend
        ' on T and P.
        If COMPDATA.SystemData.DatabaseSource <> eDatabaseType.AFT_FLUID_DATABASE Then Exit Sub

        If COMPDATA.SystemData.ProjectFluid(1).FluidType <> eFluidType.AFT_FT_LIQUID Then Exit Sub 'Range check only for liquid.
        If COMPDATA.SystemData.ProjectFluid(1).IndependentVariableType <> eFluidIndependentVariableType.FLUID_DEPENDENT_ON_T_AND_P Then Exit Sub 'Range check only for T and P

        ' A limit of zero or less is treated as unset. It stays 0, and each check below also
        ' requires the limit to be above 0.
        If COMPDATA.SystemData.ProjectFluid(1).MaxTemp > 0 Then MaxTempSet = UNITS.ConvertTemperature(COMPDATA.SystemData.ProjectFluid(1).MaxTemp, COMPDATA.SystemData.ProjectFluid(1).TemperatureUnits, "")
        If COMPDATA.SystemData.ProjectFluid(1).MinTemp > 0 Then MinTempSet = UNITS.ConvertTemperature(COMPDATA.SystemData.ProjectFluid(1).MinTemp, COMPDATA.SystemData.ProjectFluid(1).TemperatureUnits, "")

        For PipeIndex = 1 To GlobalMod.MaxPipeIndex
            'let's not do this check for the closed pipe
            If Len(GlobalMod.PipeObj(PipeIndex).PipeClosedBy) = 0 Then

                ' The pipe number, padded with spaces, fills the placeholder in the warning text.
                PipeInfo = " " & ToSTR(GlobalMod.PipeObj(PipeIndex).Number) & " "
                ' Index 1 is the pipe inlet and index 2 the exit. Any range warning raises the
                ' output warning level to 3.
                If GlobalMod.PipeObj(PipeIndex).OutputTemperatureStag(1) > MaxTempSet And MaxTempSet > 0 Then
                    FORMOutput.WarningLevel = 3
                    FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Temperature at inlet of pipe xxxx is above max fluid temperature range.", PipeInfo))
                End If
                If GlobalMod.PipeObj(PipeIndex).OutputTemperatureStag(2) > MaxTempSet And MaxTempSet > 0 Then
                    FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Temperature at exit of pipe xxxx is above max fluid temperature range.", PipeInfo))
                    FORMOutput.WarningLevel = 3
                End If
                If GlobalMod.PipeObj(PipeIndex).OutputTemperatureStag(1) < MinTempSet And MinTempSet > 0 Then
                    FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Temperature at inlet of pipe xxxx is below min fluid temperature range.", PipeInfo))
                    FORMOutput.WarningLevel = 3

                End If
                If GlobalMod.PipeObj(PipeIndex).OutputTemperatureStag(2) < MinTempSet And MinTempSet > 0 Then
                    FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Temperature at exit of pipe xxxx is below min fluid temperature range.", PipeInfo))
                    FORMOutput.WarningLevel = 3

                End If
            End If
        Next

    End Sub

End Module
