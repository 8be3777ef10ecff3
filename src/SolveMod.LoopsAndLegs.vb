Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

    'Legend and notes
    '---------------------------------------------------------------------------------
    'convert ft water to psi - .4335 psi per ft water (or / 2.3066 for psi to ft)
    'convert inches of hg to psi - .4911543 per in of Hg  (or /2.0353823 for psi to in Hg)
    'convert inches of hg to in of water - in hg * 13.6

    Private Sub CheckForLoop(ByRef JctIndex As Integer, ByRef LegIndex As Integer, ByRef StartingJct As Integer, ByRef LoopFound As Boolean)
        'this routine is started with the In Calling variables being the jct at the start of the leg and the first leg to traverse
        'this is recursively called with a new leg each time
        'looking for the start jct- as soon as the loop is found the routine is stopped.

        Dim i As Integer
        Dim TestJct As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim NextLegIndex As Integer
        Dim JctInCheckedLegs As Boolean

        ' This status is never reset on the way back out, so each leg is entered at most once per
        ' search. That keeps the path depth within NumSolverLegObjs, the size of the path stacks.
        SolverLegObj(LegIndex).LegDoneStatus = 1
        NumLegsBeingChecked = NumLegsBeingChecked + 1
        ' Positions 1 to NumLegsBeingChecked always hold the current path in order, with the
        ' junction each leg was entered from.
        LegsBeingChecked(NumLegsBeingChecked) = LegIndex
        LegCheckedStartJctIndex(NumLegsBeingChecked) = JctIndex

        '  set testjct to the next jct in the loop, go to it and else for each leg at that jct-
        TestJct = SolverLegObj(LegIndex).GetOtherJctIndex(JctIndex)

        If TestJct = StartingJct Then
            LoopFound = True
            'found the loop get the loop legs
            For i = 1 To NumSolverLoopObjs
                ' tells if the formers legs are the same as latters
                If SolverLoopObj(i).CheckLoop(NumLegsBeingChecked, LegsBeingChecked) Then
                    ' CheckLoop matches the current path against a stored loop. This keeps a loop
                    ' only once when it is found again from another start junction or leg.
                    LoopFound = False  'loop is not new (is already in the solverloopobj table)
                    Exit For
                End If
            Next
            If LoopFound Then
                'set up the current loop
                NumSolverLoopObjs = NumSolverLoopObjs + 1
                ReDim Preserve SolverLoopObj(NumSolverLoopObjs)
                SolverLoopObj(NumSolverLoopObjs) = New CLoopObj
                'set is loop vs leg flags
                TestJct = StartingJct
                ' Walk the path from StartingJct. If a leg's endpoint 1 is the junction reached so
                ' far, the leg is stored with 1 and its endpoint 2 becomes the next junction.
                ' Otherwise it is stored with 2 and the walk continues from endpoint 1.
                ' StartingEndpoint reads these values back later.
                For k = 1 To NumLegsBeingChecked
                    j = 1
                    With SolverLegObj(LegsBeingChecked(k))
                        If .JctIndexAtEndPoint(j) = TestJct Then
                            SolverLoopObj(NumSolverLoopObjs).AddLeg(LegsBeingChecked(k), 1)
                            j = 2
                            TestJct = SolverLegObj(LegsBeingChecked(k)).JctIndexAtEndPoint(j)
                        Else
                            SolverLoopObj(NumSolverLoopObjs).AddLeg(LegsBeingChecked(k), 2)
                            j = 1
                            TestJct = SolverLegObj(LegsBeingChecked(k)).JctIndexAtEndPoint(j)
                        End If
                    End With
                Next
            End If
        Else

            JctInCheckedLegs = False
            ' Position 1 holds StartingJct, which the If above already handles. Reaching any other
            ' junction already on the path means a loop that does not pass through StartingJct, so
            ' it is not followed.
            For l = 2 To NumLegsBeingChecked
                If TestJct = LegCheckedStartJctIndex(l) Then
                    JctInCheckedLegs = True
                    'found a loop but not the one looking for- get out
                    Exit For
                End If
            Next
            'if not in the table of jcts being checked then loop into the jct
            If Not JctInCheckedLegs Then
                For i = 1 To JctObj(TestJct).NumLegsAtJct  'for each leg at the next jct- first checking if it has a leg done status ne 0 ' if 0 then check it for the loop
                    NextLegIndex = JctObj(TestJct).LegsAtJct(i)
                    ' Skipping the leg just walked stops an immediate walk back along it.
                    If SolverLegObj(NextLegIndex).LegDoneStatus = 0 And NextLegIndex <> LegIndex Then   'the legdone is 0 for the next leg in the loop its done. must get legdone set before calling this routine.
                        ' LoopFound is shared with the caller, so a result set in a deeper call is
                        ' what returns. The For loop still tries the remaining legs.
                        CheckForLoop(TestJct, NextLegIndex, StartingJct, LoopFound)
                    End If

                Next i
            End If

        End If

        ' Pop this leg so the caller's path is restored before it tries its next leg.
        LegsBeingChecked(NumLegsBeingChecked) = 0
        LegCheckedStartJctIndex(NumLegsBeingChecked) = 0
        NumLegsBeingChecked = NumLegsBeingChecked - 1
    End Sub

    ''' <summary>
    ''' LoopIndex 0 prints every loop; any other value prints only that loop.
    ''' </summary>
    Public Sub dbgPrintAllLoopObjs(Optional ByRef IncludeFullLegInfo As Boolean = False, Optional ByRef LoopIndex As Integer = 0)
        For i = If(LoopIndex = 0, 1, LoopIndex) To If(LoopIndex = 0, NumSolverLoopObjs, LoopIndex)
            SolverLoopObj(i).dbgPrintLoopInfo((IncludeFullLegInfo))
        Next
    End Sub
    Private Sub DetermineIsolatedLoops()
        'find all complete closed loops with no external connections. Or closed loop with external pressure boundaries.
        'first find all the closed loops
        Dim J As Integer
        Dim L As Integer
        Dim i As Integer
        Dim k As Integer
        Dim n As Integer
        Dim LoopFound As Boolean
        Dim NumSetPressurePumps As Integer
        Dim BoundaryIndex As Integer
        Dim NumBoundsAtJct As Integer
        Dim SetPressureFound As Integer
        Dim PressureBoundFound As Integer
        Dim IndexThens As Integer
        Dim CurrPumpJctIndex As Integer

        ClearSolverLoopObjs()

        For J = 1 To MaxJctIndex
            'pump can't  be looping back into itself- I think the loop has to have at least 3 pipes
            If JctObj(J).NumberOfPipes > 2 Then
                For IndexThens = 1 To JctObj(J).NumLegsAtJct
                    L = JctObj(J).LegsAtJct(IndexThens)
                    If SolverLegObj(L).LegType < 8 Then
                        'structure the jct as a possible start loop jct
                        CurrPumpJctIndex = J
                        LoopFound = False
                        ' Leg status and path stacks are reset for every start leg, so each search
                        ' begins with all legs unvisited.
                        For i = 1 To NumSolverLegObjs
                            SolverLegObj(i).LegDoneStatus = 0
                        Next
                        ReDim LegsBeingChecked(NumSolverLegObjs) 'keeps the legs currently checking (in the loop) stops infinite loops
                        ReDim LegCheckedStartJctIndex(NumSolverLegObjs) 'keeps the start junctions of the legs being checked. stops non pump loops from starting.
                        NumLegsBeingChecked = 0
                        ' J is both the entry junction and the target, so a loop is recorded only
                        ' when the walk returns to J.
                        CheckForLoop(J, L, CurrPumpJctIndex, LoopFound)

                    End If
                Next
            End If
        Next

        For i = 1 To NumSolverLoopObjs
            NumSetPressurePumps = 0
            BoundaryIndex = 0
            For J = 1 To MaxJctIndex  'clears the junctionDone flag without calling each time
                JctObj(J).JctDoneStatus = 0
            Next
            For k = 1 To SolverLoopObj(i).NumLegs
                L = SolverLoopObj(i)(k)
                With SolverLegObj(L)
                    ' StartingEndpoint holds the 1 or 2 stored when the loop was built, so J is
                    ' where this leg begins in loop direction.
                    J = .JctIndexAtEndPoint(SolverLoopObj(i).StartingEndpoint(k)) 'going in the loop direction the start of the leg (going the loop direction) jct
                    NumBoundsAtJct = 0
                    '2/15/2005 - logic here is flawed. If the pressure is known via a relief valve that is on the discharge of a pump, we never determined that this was a pressure boundary
                    '               Checking for pressure in this case is not needed - we have to look for the valve. Changing the code to check for all cases, and not just
                    '               pump to tank valve (type 31)
                    If JctObj(J).NumOpenLegsAtJct > 2 Then
                        For IndexThens = 1 To JctObj(J).NumLegsAtJct
                            CurrPumpJctIndex = JctObj(J).LegsAtJct(IndexThens) 'reuse as a temp variable
                            'don't need to follow this leg if it is an open end fill leg.
                            'used as an on off flag as well as a toggle so makes sure it is not part of the initial loop
                            If SolverLegObj(CurrPumpJctIndex).LegType < 8 And SolverLoopObj(i).LegPositionInLoop(CurrPumpJctIndex) = 0 Then
                                For n = 1 To NumSolverLegObjs
                                    SolverLegObj(n).LegDoneStatus = 0
                                Next
                                ' Loop legs are marked visited so the boundary search leaves only
                                ' through the side leg and cannot re-enter this loop.
                                For n = 1 To SolverLoopObj(i).NumLegs
                                    SolverLegObj(SolverLoopObj(i)(n)).LegDoneStatus = 1  'don't want to look in this loop into the adjacent loop
                                Next

                                ReDim LegsBeingChecked(NumSolverLegObjs)
                                ReDim LegCheckedStartJctIndex(NumSolverLegObjs)
                                NumLegsBeingChecked = 0

                                SetPressureFound = 0
                                PressureBoundFound = 0

                                CheckForBoundaries(J, CurrPumpJctIndex, SetPressureFound, PressureBoundFound)

                                ' NumSetPressurePumps is summed over all junctions of the loop and
                                ' reset only per loop.
                                If SetPressureFound > 0 Then
                                    NumSetPressurePumps = NumSetPressurePumps + 1  '             if Flow Bound exists then is not calcPressure Loop
                                End If

                                If PressureBoundFound > 0 Then
                                    ' BoundaryIndex counts junctions, not side legs: several
                                    ' boundaries at one junction add only 1. PressureJctIndex
                                    ' keeps the last boundary junction found.
                                    If NumBoundsAtJct = 0 Then
                                        BoundaryIndex = BoundaryIndex + 1
                                    End If
                                    NumBoundsAtJct = NumBoundsAtJct + 1
                                    With SolverLoopObj(i)
                                        .PressureJctIndex = J
                                    End With
                                End If
                            End If ' found the adjacent
                        Next
                    End If
                End With
            Next
            'figure out the loop number
            If BoundaryIndex = 0 Then
                SolverLoopObj(i).LoopType = CLoopObj.looptypeEnum.looptypeNoPressure
            ElseIf BoundaryIndex = 1 Then
                If NumSetPressurePumps = 1 Then
                    SolverLoopObj(i).LoopType = CLoopObj.looptypeEnum.looptypeSetPressure
                Else
                    SolverLoopObj(i).LoopType = CLoopObj.looptypeEnum.looptypeCalcPressure
                End If
            ElseIf BoundaryIndex = 2 Then
                SolverLoopObj(i).LoopType = CLoopObj.looptypeEnum.looptypeNotIsolated
            End If
        Next
    End Sub

    Public Function GetControlParameterValue(ByRef jct As Integer, ByRef CurrentTime As Single, ByRef SteadyValue As Single, Optional ByRef FlowType As Integer = -1, Optional ByRef PressureType As Integer = -1, Optional ByRef PressureTypeDiffential As Boolean = False, Optional ByRef ValveWithKData As Boolean = False, Optional ByRef AlwaysUseAbsolute As Boolean = False, Optional ByRef UseYCol As Integer = 1, Optional ByRef EventStartTimeOffset As Single = 0) As Double
        '
        ' 03/04/2008: Combined the duplicate code for event and transient control
        ' parameters. Also changed usage of
        ' GetInterpolatedValue to pass CurrentTime instead of CurrentTimeSecs*1000
        ' for event control (at this level of code we are using solver time,
        ' not sim time). Took advantage of the fact that FreeFormat functions now
        ' store their data in internal units, though it is still possible for
        ' the user to "screw this up" by creating a form with solver-level controls
        ' and "lying" to CRawDataSet.GetInterpolatedValueSolverUnits about
        ' whether the values are converted when GetInterpolatedValue is called.
        '
        ' This procedure may modify JctObj(jct).TransientDataExtrapolated,
        ' but it's up to calling code to handle it if JctObj(jct).TransientDataExtrapolated = True
        '
        Dim ControlParameter As Double
        Dim Extrapolated As Boolean
        Dim CurrPumpJctIndex As Integer
        Dim SetParameterVal As Single
        Dim SetTime As Single

        Extrapolated = False
        CurrPumpJctIndex = jct
        With JctObj(CurrPumpJctIndex)
            ' Column 1 is driven by TransientExists. Other columns are used only when that column
            ' varies in TransientData0. Anything else gives the steady value.
            If ((UseYCol = 1) And .TransientExists) Or ((UseYCol > 1) And .TransientData0.YDataVaries(UseYCol)) Then
                ' With AbsoluteTime 0 the curve is read at solver time. Otherwise time runs from
                ' EventStartTime plus EventStartTimeOffset, and TransEventFlag picks the first or
                ' second data set. Any other flag gives the steady value.
                If .AbsoluteTime = 0 Then
                    SetTime = CurrentTime
                    ' A repeating curve has its time wrapped into the data range, so extrapolation
                    ' is reported as False for it.
                    If .RepeatTransient(0) Then
                        SetTime = GetRepeatTransientTime(CurrentTime, .TransientData0)
                    End If
                    SetParameterVal = .TransientData0.GetInterpolatedValueSolverUnits(SetTime, UseYCol, AllowExtrapolation, .StartIndex, Extrapolated, ValveWithKData, False)
                    If .RepeatTransient(0) Then
                        Extrapolated = False
                    End If
                    ' A value at or below the flag from GetSpecialOutputFlags counts as no data.
                    ' The result then falls back to SteadyValue in both modes; in percent mode
                    ' this is done as a factor of 1.
                    If SetParameterVal <= GetSpecialOutputFlags(0, True) Then
                        If .PctDependentValues = 1 And Not AlwaysUseAbsolute Then
                            SetParameterVal = 1.0#
                        Else
                            SetParameterVal = SteadyValue
                        End If
                    End If
                    ' Percent mode scales the steady value: SteadyValue 50 with a curve value of
                    ' 0.8 gives 40.
                    If .PctDependentValues = 1 And Not AlwaysUseAbsolute Then
                        ControlParameter = SteadyValue * SetParameterVal
                    Else
                        ControlParameter = SetParameterVal
                    End If
                Else
                    SetTime = CurrentTime - .EventStartTime + EventStartTimeOffset
                    Select Case .TransEventFlag
                        Case 1
                            'do the first set
                            If .RepeatTransient(0) Then
                                SetTime = GetRepeatTransientTime(SetTime, .TransientData0)
                            End If
                            SetParameterVal = .TransientData0.GetInterpolatedValueSolverUnits(SetTime, UseYCol, AllowExtrapolation, .StartIndex, Extrapolated, ValveWithKData, False)
                            If .RepeatTransient(0) Then
                                Extrapolated = False
                            End If
                            If SetParameterVal <= GetSpecialOutputFlags(0, True) Then
                                If .PctDependentValues = 1 And Not AlwaysUseAbsolute Then
                                    SetParameterVal = 1.0#
                                Else
                                    SetParameterVal = SteadyValue
                                End If
                            End If
                            If .PctDependentValues = 1 And Not AlwaysUseAbsolute Then
                                ControlParameter = SteadyValue * SetParameterVal
                            Else
                                ControlParameter = SetParameterVal
                            End If
                        Case 2
                            'do the second set
                            If .RepeatTransient(1) Then
                                SetTime = GetRepeatTransientTime(SetTime, .TransientData1)
                            End If
                            SetParameterVal = .TransientData1.GetInterpolatedValueSolverUnits(SetTime, UseYCol, AllowExtrapolation, .StartIndex, Extrapolated, ValveWithKData, False)
                            If .RepeatTransient(1) Then
                                Extrapolated = False
                            End If
                            If SetParameterVal <= GetSpecialOutputFlags(0, True) Then
                                If .PctDependentValues = 1 And Not AlwaysUseAbsolute Then
                                    SetParameterVal = 1.0#
                                Else
                                    SetParameterVal = SteadyValue
                                End If
                            End If
                            If .PctDependentValues = 1 And Not AlwaysUseAbsolute Then
                                ControlParameter = SteadyValue * SetParameterVal
                            Else
                                ControlParameter = SetParameterVal
                            End If
                        Case Else
                            ControlParameter = SteadyValue
                    End Select
                End If
            Else
                ControlParameter = SteadyValue
            End If
            ' This flag is only ever set here, never cleared. Extrapolation after StopTimeSeconds
            ' is not reported.
            If Extrapolated And CurrentTime <= TransientControl.StopTimeSeconds Then
                .TransientDataExtrapolated = True
            End If
            GetControlParameterValue = ControlParameter
        End With
    End Function
    Private Function IsJctABoundary(ByRef JctIndex As Integer) As Boolean
        IsJctABoundary = False
        With JctObj(JctIndex)
            ' SpecialConditionSolver 1 rules out every kind of boundary, ahead of all type checks.
            If .SpecialConditionSolver = 1 Then
            ElseIf IsJctAPressTypeBoundary(JctIndex) Then
                IsJctABoundary = True
            ' Besides pressure boundaries, type 3 always counts. Type 1 counts only with a nonzero
            ' BoundaryFlow whose units exist.
            ElseIf .JctType = 3 Then
                IsJctABoundary = True
            ElseIf .JctType = 1 Then
                With .JBranch
                    If .BoundaryFlow <> 0# And UnitsExist(.BoundaryFlowUnits) Then
                        IsJctABoundary = True
                    End If
                End With
            End If
        End With
    End Function
    Public Function IsJctAPressTypeBoundary(ByRef JctIndex As Integer) As Boolean
        IsJctAPressTypeBoundary = False
        With JctObj(JctIndex)
            ' SpecialConditionSolver 1 rules out a pressure boundary before any type check.
            If .SpecialConditionSolver = 1 Then
            ElseIf .JctType = 2 Then
                IsJctAPressTypeBoundary = True
            ElseIf .JctType = 4 Then
                IsJctAPressTypeBoundary = True
            ElseIf (.JctType = 17) And IsSubmergedPump(JctIndex) Then
                IsJctAPressTypeBoundary = True
            ElseIf ((.JctType = 8) Or (.JctType = 12)) And Is_Exit_Type(JctIndex) Then
                IsJctAPressTypeBoundary = True
            ' Type 21 counts only as an exit that is not closed and whose SpecialCondition is not
            ' 5.
            ElseIf .JctType = 21 And Is_Exit_Type(JctIndex) And (.GetJctState <> jctstatusEnum.jctstatusClosed) And .SpecialCondition <> 5 Then
                IsJctAPressTypeBoundary = True
            ElseIf .JctType = 16 Then
                ' Type 16 counts only while SprayJctIsOpen reports it open.
                If SprayJctIsOpen(JctIndex) Then
                    IsJctAPressTypeBoundary = True
                End If
            End If
        End With
    End Function
    Private Sub SetupModelToRun(ByRef RunningSolver As Boolean, ByRef ShowFormIterateMessages As Boolean, ByRef ResetLegs As Boolean)
        SetSolverObjConnectionIndexes(objtypesEnum.objtypeBoth, 0)
        SetupTPLimits()
        SetupSolverOnlyArrays_Arrow(ShowFormIterateMessages)
        ResetControllingPumps()
        SetModelStatus(RunningSolver, ShowFormIterateMessages, ResetLegs)
        SetupSolutionControl()
        SetJctSpecificData(True, False, True)
        ' SetupSystemData runs only when DemoType is 2.
        If DemoType = 2 Then SetupSystemData()

        UpdatePumpData(True)
        DetermineLegStatus(ShowFormIterateMessages)
        DesignAlertMgr.ReMapAllObjectsAndSets()
        If ShowFormIterateMessages Then SetFormIterate()
        SetPipeOrientation()
    End Sub

    Private Function SolverParameterValue(ByRef ParamVal As Double, Optional ByRef FlowType As Integer = -1, Optional ByRef PressureType As Integer = -1, Optional ByRef PressureTypeDiffential As Boolean = False, Optional ByRef rho As Single = 0.0#, Optional ByRef TargetElevation As Single = 0.0#) As Double
        SolverParameterValue = ParamVal

        ' FlowType 0 takes precedence over PressureType. With both left at -1 the value passes
        ' through unchanged. rho defaults to 0, so a converted call made without rho returns 0.
        If FlowType = 0 Then
            SolverParameterValue = ParamVal * rho
        ElseIf PressureType = 0 Then
            If PressureTypeDiffential Then
                ' ParamVal 10 with rho 62.4 gives about 4.333.
                SolverParameterValue = ParamVal * rho * 0.0069444438888889
            Else
                ' Elevation is subtracted before scaling: ParamVal 110, TargetElevation 10 and rho
                ' 62.4 give 100 × 62.4 × pCon, about 1.347.
                SolverParameterValue = (ParamVal - TargetElevation) * rho * pCon
            End If
        End If
    End Function

    Public Function GetRepeatTransientTime(ByRef CurrentTime As Single, ByRef TransientData As CRawDataSet) As Single
        'do mod rather than remainder to handle floats(REM works for longs only)
        GetRepeatTransientTime = CurrentTime
        With TransientData
            ' The time is compared with MaxXSolver and wrapped over the span MaxXSolver - MinXSolver.
            ' With MinXSolver 2 and MaxXSolver 12, a time of 11 passes unchanged. Times at or
            ' below MaxXSolver, including negative ones, are never wrapped.
            If CurrentTime > .MaxXSolver Then
                GetRepeatTransientTime = Remainder(CurrentTime - .MinXSolver, .MaxXSolver - .MinXSolver) + .MinXSolver
            End If
        End With
    End Function
    Public Function NumberOfJctEventMessages() As Integer
        NumberOfJctEventMessages = 0
        For i = 1 To MaxJctIndex
            NumberOfJctEventMessages = NumberOfJctEventMessages + JctObj(i).NumTransientMessages
        Next i
    End Function

    Public Sub ClearSolverLegObjs()
        For Loopindex As Integer = 1 To NumSolverLegObjs
            SolverLegObj(Loopindex) = Nothing
        Next Loopindex
        ' After clearing, the array is Nothing and the count is 0, so the next leg built starts a
        ' new array.
        SolverLegObj = Nothing
        NumSolverLegObjs = 0
    End Sub
    Public Sub ClearSolverLoopObjs()
        For LoopIndex As Integer = 1 To NumSolverLoopObjs
            SolverLoopObj(LoopIndex) = Nothing
        Next LoopIndex
        SolverLoopObj = Nothing
        NumSolverLoopObjs = 0
    End Sub
    Private Sub CreateLegsRecursive(ByRef StartJctIndex As Integer, ByRef StartPipeIndex As Integer, ByRef PipeDone() As Boolean, ByRef JctDone() As Boolean, ByRef IncludeClosed As Boolean, ByRef ReverseLegFlag As Boolean)
        Dim PrevJctIndex As Integer
        Dim NextJctIndex As Integer
        Dim CurrSolveLegObjIndex As Integer
        Dim CurrPipeIndex As Integer
        Dim NextPipeIndex As Integer
        Dim i As Integer
        Dim NextPipeIsEnd As Boolean
        Dim AtLegEnd As Boolean
        Dim Loopindex As Integer
        Dim StartOnDifferentJct As Boolean
        Dim StartLegWithPump As Boolean

        NumSolverLegObjs = NumSolverLegObjs + 1
        ' The first leg starts a fresh array; later legs grow it and keep earlier ones. Index 0
        ' stays empty.
        If NumSolverLegObjs = 1 Then
            ReDim SolverLegObj(NumSolverLegObjs)
        Else
            ReDim Preserve SolverLegObj(NumSolverLegObjs)
        End If
        SolverLegObj(NumSolverLegObjs) = New CLegObject
        ' Recursive calls below append more legs and raise NumSolverLegObjs, so this leg keeps its
        ' own index for every later access.
        CurrSolveLegObjIndex = NumSolverLegObjs
        StartLegWithPump = False
        StartOnDifferentJct = False
        With SolverLegObj(CurrSolveLegObjIndex)
            If StartJctIndex > 0 Then
                .AddJct(JctObj(StartJctIndex).Number, StartJctIndex, 0)
                JctDone(StartJctIndex) = True
                ' Only a type 17 junction with PumpCtrlState of 3 or less counts as a pump in the
                ' leg.
                If JctObj(StartJctIndex).JctType = 17 And PumpCtrlState(StartJctIndex) <= 3 Then
                    .IsAPumpInLeg = True
                End If
            End If
            If StartPipeIndex > 0 Then
                ' With no start junction, the start pipe is taken in its own direction. A negative
                ' index records that the leg runs against the pipe's upstream-to-downstream sense.
                If PipeObj(StartPipeIndex).UpstreamJctIndex = StartJctIndex Or StartJctIndex = 0 Then
                    .AddPipe(PipeObj(StartPipeIndex).Number, StartPipeIndex)
                Else
                    .AddPipe(PipeObj(StartPipeIndex).Number, -StartPipeIndex)
                    StartOnDifferentJct = True
                End If
                PipeDone(StartPipeIndex) = True
                ' One closed pipe anywhere in the leg makes the whole leg closed.
                If Len(PipeObj(StartPipeIndex).PipeClosedBy) > 0 Then
                    .LegType = CLegObject.legtypeEnum.legtypeClosed
                End If
            End If
        End With

        PrevJctIndex = StartJctIndex
        CurrPipeIndex = StartPipeIndex

        ' We have a starting junction and pipe index for this leg. Now, enter the loop to determine the extent of the leg. Loop
        ' terminators are determined below.
        Do
            ' With no start pipe NextJctIndex is 0, so the loop runs once and the leg holds only
            ' the start junction.
            If CurrPipeIndex > 0 Then
                NextJctIndex = PipeObj(CurrPipeIndex).GetOtherJctIndex(PrevJctIndex)
            Else
                NextJctIndex = 0
            End If
            If NextJctIndex > 0 Then
                With JctObj(NextJctIndex)

                    SolverLegObj(CurrSolveLegObjIndex).AddJct(.Number, NextJctIndex, CurrPipeIndex)
                    JctDone(NextJctIndex) = True


                    If JctObj(NextJctIndex).JctType = 17 And PumpCtrlState(NextJctIndex) <= 3 Then
                        SolverLegObj(CurrSolveLegObjIndex).IsAPumpInLeg = True
                    End If
                    ' A leg ends where JctAtLegEndPoint reports an endpoint, or at a junction with
                    ' a single pipe. Otherwise it continues through the junction.
                    AtLegEnd = JctAtLegEndPoint(NextJctIndex, IncludeClosed) <> 0
                    If AtLegEnd = False And JctObj(NextJctIndex).NumberOfPipes = 1 Then
                        AtLegEnd = True
                    End If
                    If AtLegEnd = False Then
                        ' Now step through the pipes, checking for undone, closed, or open.
                        NextPipeIndex = 0
                        ' The first pipe that qualifies continues the leg. It must not be the pipe
                        ' just walked, must not be in any leg yet, and must be open unless
                        ' IncludeClosed is set.
                        For Loopindex = 1 To JctObj(NextJctIndex).NumberOfPipes
                            NextPipeIsEnd = False  ' don't check for pipes changing direction changing from pipe to a following pump head
                            i = GetNthPipeIndex(NextJctIndex, Loopindex, NextPipeIsEnd)
                            If i <> CurrPipeIndex And i > 0 Then
                                If Not PipeDone(i) Then
                                    If PipeObj(i).PipeClosedBy = "" Or IncludeClosed Then
                                        NextPipeIndex = i
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        If NextPipeIndex = 0 Then
                            AtLegEnd = True
                        Else
                            ' A pipe entered from its downstream end is stored negative. This also
                            ' sets StartOnDifferentJct, which enables the last pump check after
                            ' the walk.
                            If PipeObj(NextPipeIndex).UpstreamJctIndex = NextJctIndex Then
                                SolverLegObj(CurrSolveLegObjIndex).AddPipe(PipeObj(NextPipeIndex).Number, NextPipeIndex)
                            Else
                                SolverLegObj(CurrSolveLegObjIndex).AddPipe(PipeObj(NextPipeIndex).Number, -NextPipeIndex)
                                StartOnDifferentJct = True
                            End If
                            PipeDone(NextPipeIndex) = True
                            CurrPipeIndex = NextPipeIndex
                            If Len(PipeObj(NextPipeIndex).PipeClosedBy) > 0 Then
                                SolverLegObj(CurrSolveLegObjIndex).LegType = CLegObject.legtypeEnum.legtypeClosed
                            End If

                        End If
                    Else
                        For Loopindex = 1 To JctObj(NextJctIndex).NumberOfPipes
                            NextPipeIsEnd = True   'Check for pipes going into a junction (direction change)
                            i = GetNthPipeIndex(NextJctIndex, Loopindex, NextPipeIsEnd)
                            If Abs(i) <> CurrPipeIndex And i < 0 Then
                                i = Abs(i)
                                If Not PipeDone(i) Then
                                    If PipeObj(i).PipeClosedBy = "" Or IncludeClosed Then
                                        ' Each branch at a leg end starts its own leg from this
                                        ' junction. PipeDone is shared by reference, so a pipe
                                        ' taken here is not picked again by any leg in the same
                                        ' build. After the recursion AtLegEnd is still True, so
                                        ' this leg's walk ends.
                                        CreateLegsRecursive(NextJctIndex, i, PipeDone, JctDone, IncludeClosed, ReverseLegFlag)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End With
                PrevJctIndex = NextJctIndex
            End If

        Loop Until AtLegEnd Or NextJctIndex = 0

        With SolverLegObj(CurrSolveLegObjIndex)
            If Not StartLegWithPump Then
                If .NumPipes > 0 Then
                    ' The leg is reversed in three cases. First, when both end pipes are negative.
                    ' Second, when a negative end pipe's end junction is type 9 or 17, type 21
                    ' with ValveType 1 and SpecialCondition other than 5, or a single-pipe type 3
                    ' with JFlowKnown.Position 0. Third, if none of those apply, when any negative
                    ' pipe's junction is type 17.
                    If (.PipeIndexSigned(1) < 0 And .PipeIndexSigned(.NumPipes) < 0) Then
                        StartLegWithPump = True
                    End If

                    If .PipeIndexSigned(1) < 0 And Not StartLegWithPump Then
                        NextJctIndex = .JctIndexAtEndPoint(1)
                        If NextJctIndex > 0 Then
                            Select Case JctObj(NextJctIndex).JctType
                                Case 9, 17
                                    StartLegWithPump = True
                                Case 21
                                    If JctObj(NextJctIndex).JReliefValve.ValveType = 1 And JctObj(NextJctIndex).SpecialCondition <> 5 Then
                                        StartLegWithPump = True
                                    End If
                                Case 3
                                    If JctObj(NextJctIndex).JFlowKnown.Position = 0 And JctObj(NextJctIndex).NumberOfPipes = 1 Then
                                        StartLegWithPump = True
                                    End If
                                Case Else
                                    'no action
                            End Select
                        End If
                    End If

                    If .PipeIndexSigned(.NumPipes) < 0 And Not StartLegWithPump Then
                        NextJctIndex = .JctIndexAtEndPoint(2)
                        If NextJctIndex > 0 Then
                            Select Case JctObj(NextJctIndex).JctType
                                Case 9, 17
                                    StartLegWithPump = True
                                Case 21
                                    If JctObj(NextJctIndex).JReliefValve.ValveType = 1 And JctObj(NextJctIndex).SpecialCondition <> 5 Then
                                        StartLegWithPump = True
                                    End If
                                Case 3
                                    If JctObj(NextJctIndex).JFlowKnown.Position = 0 And JctObj(NextJctIndex).NumberOfPipes = 1 Then
                                        StartLegWithPump = True
                                    End If
                                Case Else
                                    'no action
                            End Select
                        End If
                    End If

                    'If we found that the reverse leg flag was true and we still have not determined whether to start the leg with a pump, check further
                    If StartOnDifferentJct And Not StartLegWithPump Then
                        For Loopindex = 1 To .NumPipes
                            If .PipeIndexSigned(Loopindex) < 0 Then
                                If .JctIndex(Loopindex) > 0 Then
                                    Select Case JctObj(.JctIndex(Loopindex)).JctType
                                        Case 17
                                            StartLegWithPump = True
                                    End Select
                                End If
                                If StartLegWithPump Then Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End With
        If StartLegWithPump Then
            SolverLegObj(CurrSolveLegObjIndex).ReverseLeg()
        End If

    End Sub
End Module
