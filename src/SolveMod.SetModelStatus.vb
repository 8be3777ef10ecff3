Option Compare Text
Option Explicit On
Imports System.Math
Partial Module SolveMod
#Region "Used Globals"
#End Region
#Region "Fields Globals"
#End Region
#Region "Variables"
#End Region
End Module
#Region "LegPressureSolver"
#Region "Pressure Solver and Flow Direction In Legs Sub-Section"
Partial Module SolveMod
    ''' <summary>
    ''' Walks one leg from the end picked by LegEnd and passes junction results into each pipe
    ''' crossed. LegEnd 1 starts at the first pipe and heads for LastJctIndex; any other value
    ''' starts at the last pipe and heads for FirstJctIndex. AtEnd returns -1 when the caller should
    ''' stop calling for this leg, otherwise 0.
    ''' </summary>
    Public Sub SetLegPressures(ByRef Leg As Integer, ByRef InitialJctIndex As Integer, ByRef LegEnd As Integer, ByRef AtEnd As Integer)
        ' This sub routine sets the pressures at each junction in the given leg.
        Dim CJctIndex, OJctIndex, ThisPipeEndPoint, OPipeEndPoint, ThisPipeIndex, DO_Index As Integer
        Dim DeltaP, PumpZeroFlowPressure As Double
        Dim LegStartJctIndex, LegEndJctIndex, EndPipeIndex, k, PipeSign As Integer
        Dim ReliefValveType As Short
        ' Reset so that a stop flag left from an earlier call does not carry over.
        AtEnd = 0
        CJctIndex = InitialJctIndex
        With SolverLegObj(Leg)
            If LegEnd = 1 Then
                ThisPipeIndex = SolverLegObj(Leg).PipeIndex(1) 'start at the first leg pipe
                LegEndJctIndex = .LastJctIndex 'This is the last jct in the leg
            Else
                ThisPipeIndex = SolverLegObj(Leg).LastPipeIndex(False) 'start at the last leg pipe
                LegEndJctIndex = .FirstJctIndex 'This is the first jct in the leg
            End If
        End With
        'this loops stops when either the leg ends, or the pipeindex=0 indicating
        'that no more pipes are directly connected at the JctIndex.
        'This should not loop forever unless the code is messed up.
        Do
            'We need to find the junction at the other end of the pipe (ThisPipeIndex or OPipeIndex) which
            'is either the first or last pipe in this leg.
            OJctIndex = PipeObj(ThisPipeIndex).GetOtherJctIndex(CJctIndex)
            ' The walk stops before crossing a pipe when the current junction is closed and of
            ' type 9 or 10, or is a closed relief valve of type 1 or 2, or is type 17 with
            ' SpecialConditionSolver 1.
            If JctObj(CJctIndex).JctType = 9 And JctObj(CJctIndex).GetJctState = jctstatusEnum.jctstatusClosed Then
                Exit Do
            ElseIf JctObj(CJctIndex).JctType = 10 And JctObj(CJctIndex).GetJctState = jctstatusEnum.jctstatusClosed Then
                Exit Do
            ElseIf JctObj(CJctIndex).JctType = 21 And JctObj(CJctIndex).GetJctState = jctstatusEnum.jctstatusClosed Then
                ReliefValveType = JctObj(CJctIndex).JReliefValve.ValveType
                If ReliefValveType = 1 Or ReliefValveType = 2 Then
                    Exit Do
                End If
            ElseIf JctObj(CJctIndex).JctType = 17 And JctObj(CJctIndex).SpecialConditionSolver = 1 Then
                Exit Do
            End If
            'Check to see if anything special is going on at the other end of the pipe that we are about
            'to cross.  For example, see if there is an open pump or closed FCV.  For the compressor, se
            'DP to the outlet FPSV value.  Bypass OFCV and CV jctions for now...
            Select Case JctObj(CJctIndex).JctType
                Case 17
                    If PumpCtrlState(CJctIndex) <= 3 Then
                        ' For type 17 with PumpCtrlState up to 3, the rise follows the pipe's flow
                        ' sign and flips when the junction is the pipe's downstream end. Above 3,
                        ' the value from DP_FCV_or_PumpFlow is applied negated.
                        DeltaP = CompressorDP(CJctIndex, PipeObj(ThisPipeIndex).OutputFlowPipe, False, -1, False, False, -1) * Sign(PipeObj(ThisPipeIndex).OutputFlowPipe, True)
                        If PipeObj(ThisPipeIndex).DownstreamJctIndex = CJctIndex Then DeltaP = -DeltaP
                    Else
                        DeltaP = -DP_FCV_or_PumpFlow(CJctIndex, True)
                    End If
                Case Else
                    DeltaP = 0
            End Select
            ThisPipeEndPoint = FindPipeEndpoint(ThisPipeIndex, CJctIndex)
            OPipeEndPoint = FindPipeEndpoint(ThisPipeIndex, OJctIndex)
            With PipeObj(ThisPipeIndex)
                ' A closed pipe ends the walk. Only the 8, 9 and 10 statuses set by closed pipe
                ' ends are changed here.
                If .ModelStatus = 1 Then ' This is a closed pipe
                    'After passing through a closed pipe, set each pipe's initial guess to the appropriate value.
                    'This applies only to those ends whose initial guess is set by closed pipes, not fixed pressures.
                    If .SolutionStatus = 8 Then
                        ' Status 8 becomes 9 when the far junction is on endpoint 2, and 10
                        ' otherwise. A status of 10 reached from the start, or 9 reached from the
                        ' end, is cleared instead, and the caller is told to stop.
                        If OPipeEndPoint = 2 Then
                            .SolutionStatus = 9 '2-connected, needs a known F-P
                        Else
                            .SolutionStatus = 10
                        End If
                    ElseIf (.SolutionStatus = 10) And LegEnd = 1 Then
                        .SolutionStatus = 0 'There is a boundry J in the leg.  Do not overwrite this.
                        AtEnd = -1 'so the calling routine does not continue calling
                    ElseIf (.SolutionStatus = 9) And LegEnd = 2 Then
                        .SolutionStatus = 0
                        AtEnd = -1
                    End If 'these are only the values set by closed pipe ends.  No known pressures set here.
                    Call TransferJctResultsToPipe(CJctIndex, ThisPipeIndex, DeltaP, False, True)
                    Exit Do
                End If
            End With 'If a pipe is not closed, we must be leaving a junction
            ' The pipe just entered is open, so its guess status is cleared before the far
            ' junction is examined.
            PipeObj(ThisPipeIndex).SolutionStatus = 0
            'Find solution status of other end and set the PipeEndpoint solution status to be consistent.
            'Dont let the CJct & OJct boundary conditions change the initial guess.
            'If OJct is not boundary condition (P or F-P)
            If Not Solver3.CanFlowGoThroughJct(OJctIndex) Then
                If JctObj(OJctIndex).NumLegsAtJct = 1 Then
                    JctObj(OJctIndex).SolutionStatus = 0
                    Call TransferJctResultsToPipe(CJctIndex, ThisPipeIndex, DeltaP, True, False)
                ElseIf LegEnd = 1 Then
                    Call TransferJctResultsToPipe(CJctIndex, ThisPipeIndex, DeltaP, True, False)
                    With JctObj(OJctIndex)
                        'If OJct is at the end of a 2 pipe line and a 2-connected pressure was set
                        '(only do this for the end of the legs, not the beginning
                        If (.SolutionStatus = 8) And (.NumberOfPipes = 2) Then
                            If .PipeIndex(1) = ThisPipeIndex Then
                                .SolutionStatus = 9
                            Else
                                .SolutionStatus = 10
                            End If
                        ElseIf .SolutionStatus = 10 Then
                            'Modified on 5/11/12 because analysis was NEVER called for last pipe
                            'in this particular case.
                            If .PipeIndexSigned(1) < 0 Then
                                EndPipeIndex = .PipeIndex(1)
                            ElseIf .PipeIndexSigned(2) < 0 Then
                                EndPipeIndex = .PipeIndex(2)
                            End If
                            .SolutionStatus = 0 'This is not a fixed flow point.  Reset this to guess value
                            AtEnd = -1 'so the calling routine does not continue calling
                        End If
                    End With
                Else
                    Call TransferJctResultsToPipe(CJctIndex, ThisPipeIndex, DeltaP, False, False)
                    If JctObj(OJctIndex).SolutionStatus = 9 Then
                        If OPipeEndPoint = 1 Then
                            ' DP_In is the gap between the far junction's pressure and the near
                            ' junction's pressure carried across the pipe's hydrostatic head. The
                            ' sign of the head depends on which endpoint the far junction sits on.
                            ' Example: far 100, near 80 and head 5 give 15 when the far junction
                            ' is on endpoint 1, and 25 otherwise.
                            DP_In(ThisPipeIndex) = JctObj(OJctIndex).OutputPressureStag - (JctObj(CJctIndex).OutputPressureStag + PipeObj(ThisPipeIndex).PipeDP_Hydro)
                        Else
                            DP_In(ThisPipeIndex) = JctObj(OJctIndex).OutputPressureStag - (JctObj(CJctIndex).OutputPressureStag - PipeObj(ThisPipeIndex).PipeDP_Hydro)
                        End If
                        JctObj(OJctIndex).SolutionStatus = 0 'We can set this to zero since FindNextBoundaryJct will find this junction
                        AtEnd = -1 'so the calling routine does not continue calling
                    ElseIf (JctObj(OJctIndex).SolutionStatus = 8) And (JctObj(OJctIndex).NumberOfPipes = 2) Then
                        'resume the calculations in the next leg starting at OJct
                        If OPipeEndPoint = 1 Then
                            ' For status 8 on a two-pipe junction, DP_In holds the carried
                            ' pressure itself. The junction is then marked 10 or 9 by endpoint, so
                            ' the next leg resumes from it.
                            DP_In(ThisPipeIndex) = JctObj(CJctIndex).OutputPressureStag + PipeObj(ThisPipeIndex).PipeDP_Hydro
                            JctObj(OJctIndex).SolutionStatus = 10
                        Else
                            DP_In(ThisPipeIndex) = JctObj(CJctIndex).OutputPressureStag - PipeObj(ThisPipeIndex).PipeDP_Hydro
                            JctObj(OJctIndex).SolutionStatus = 9
                        End If
                    End If
                End If
                ' Even after the far junction is handled, the walk ends there if that junction is
                ' special, has status 5 or is closed.
                If (JctObj(OJctIndex).SpecialConditionSolver = 1 Or JctObj(OJctIndex).ModelStatus = 5 Or JctObj(OJctIndex).GetJctState() = jctstatusEnum.jctstatusClosed) Then
                    Exit Do
                End If
                'for example a PRV or concentration junction
            ElseIf Not IsKnownPressure(OJctIndex) Then
                Call TransferJctResultsToPipe(CJctIndex, ThisPipeIndex, DeltaP, True, False)
                'if ojct is on the last pipe of the leg, then set old guess to F-P
                'cannot alter guesses of any type of pump junctions
                If JctObj(OJctIndex).JctType = 27 And SolverLegObj(Leg).LegType = CLegObject.legtypeEnum.legtypeClosed Then
                ElseIf (LegEnd = 2 And OJctIndex = LegEndJctIndex) Then 'If OJct is the end of the leg
                    ' At the leg end reached from the last pipe, status 9 is cleared and stops the
                    ' caller. Status 8 on a two-pipe junction becomes 10, and any other status
                    ' becomes 0.
                    If JctObj(OJctIndex).SolutionStatus = 9 Then
                        JctObj(OJctIndex).SolutionStatus = 0
                        AtEnd = -1
                    ElseIf ((JctObj(OJctIndex).SolutionStatus = 8) And (JctObj(OJctIndex).NumberOfPipes = 2)) Then
                        JctObj(OJctIndex).SolutionStatus = 10
                    Else
                        JctObj(OJctIndex).SolutionStatus = 0
                    End If
                Else
                    JctObj(OJctIndex).SolutionStatus = 0
                End If
            Else
                Call TransferJctResultsToPipe(CJctIndex, ThisPipeIndex, DeltaP, False, True)
            End If
            ' The walk advances before the end test, so CJctIndex already names the leg end when
            ' the loop exits there.
            CJctIndex = OJctIndex
            If OJctIndex = LegEndJctIndex Then Exit Do
            'find the next pipe in the leg
            If JctObj(OJctIndex).NumberOfPipes = 2 Then 'Not sure this is necessary.  A 2 pipe jct would never be in a leg
                If JctObj(OJctIndex).PipeIndex(1) = ThisPipeIndex Then
                    ThisPipeIndex = JctObj(OJctIndex).PipeIndex(2)
                Else
                    ThisPipeIndex = JctObj(OJctIndex).PipeIndex(1)
                End If
            Else
                ' The pipe just crossed is remembered so the search does not return it. Only a
                ' pipe belonging to this same leg is taken.
                DO_Index = ThisPipeIndex
                ThisPipeIndex = 0
                With JctObj(OJctIndex)
                    For k = 1 To .NumberOfPipes
                        If (.PipeIndex(k) <> DO_Index) Then
                            If PipeObj(.PipeIndex(k)).PipeInWhichLeg = Leg Then
                                ThisPipeIndex = .PipeIndex(k)
                                Exit For
                            End If
                        End If
                    Next k
                End With
            End If
            If (ThisPipeIndex = 0) Then Exit Do 'PipeIndex will = 0 if we reach a dead end, safety check
        Loop Until (OJctIndex = LegEndJctIndex) Or (ThisPipeIndex = 0)
        'This should always end on the LastPipeIndex of the leg but if programming holes exist,
        'OJctIndex will continuously be the last junction of the leg.
        If ThisPipeIndex = 0 Then
            AtEnd = -1 'so the calling routine does not continue calling
        ElseIf (OJctIndex = LegEndJctIndex AndAlso PipeObj(ThisPipeIndex).SolutionStatus = 0) Then
            'This is the strange case where CJct was a 2-connected pressure junction.
            'The program skipped setting the solution status to 0 for the pipe containing
            'the OJctIndex.  It was skipped because the initial if statment bounces out
            'if one of the junctions is a knownpressure junction and 2-connected.
            AtEnd = -1
        End If
    End Sub
    ''' <summary>
    ''' Selects a leg's pipes and, depending on ObjectType, its junctions. Junctions are reached
    ''' pipe by pipe from FirstJctIndex, so this relies on PipeIndex(k) following the leg in order.
    ''' </summary>
    Private Sub SetLegSelected(ByRef LegIndex As Integer, ByRef ObjectType As Integer)
        Dim OPipeIndex, JctIndex As Integer
        Dim t, k, DO_Index As Integer
        Dim ThisPipeEndPoint As Integer = 0
        Dim CJctIndex As Integer = 0
        For k = 1 To SolverLegObj(LegIndex).NumPipes
            OPipeIndex = SolverLegObj(LegIndex).PipeIndex(k)
            If ObjectType <> CSelectedObject.objectEnum.objectTypeJunction Then
                'Do pipes first because only one loop
                PipeObj(OPipeIndex).Selected = True
            End If
            'Now do junctions
            Do
                ' ThisPipeEndPoint is not reset for each pipe. On the first pipe the loop runs
                ' twice, first taking the start junction and then the far end. On later pipes it
                ' runs once, stepping from the junction left by the previous pipe to that pipe's
                ' far end.
                If (ThisPipeEndPoint = 0) Then
                    ThisPipeEndPoint = 1 'set the endpoint connection to 1
                    CJctIndex = SolverLegObj(LegIndex).FirstJctIndex
                ElseIf PipeObj(OPipeIndex).UpstreamJctIndex = CJctIndex Then
                    ThisPipeEndPoint = 2 'set the endpoint to 2 because the jct is connected to the downstream end.
                    CJctIndex = PipeObj(OPipeIndex).DownstreamJctIndex
                Else
                    ThisPipeEndPoint = 2 'set the endpoint to 2 because it is already pointing at the jct.
                    CJctIndex = PipeObj(OPipeIndex).UpstreamJctIndex
                End If
                ' A missing junction at a far end stops the whole leg, not just this pipe.
                If (CJctIndex = 0) And (ThisPipeEndPoint = 2) Then Exit For 'the end of the leg was found
                If (CJctIndex > 0) And (ObjectType <> CSelectedObject.objectEnum.objectTypePipe) Then
                    If ObjectType = CSelectedObject.objectEnum.objectTypeSelectSet Then
                        JctObj(CJctIndex).Selected = True
                    Else
                        'Only set this if all pipes are selected
                        If JctObj(CJctIndex).NumLegsAtJct > 2 Then
                            'do nothing
                        ElseIf (JctObj(CJctIndex).JctType = 2 Or JctObj(CJctIndex).JctType = 4) And Not JctObj(CJctIndex).SystemCurveIsFixedFlow Then
                            'do nothing
                        ElseIf JctObj(CJctIndex).JctType = 1 Then
                            If (UnitsExist(JctObj(CJctIndex).JBranch.BoundaryFlowUnits) = True) And JctObj(CJctIndex).JBranch.BoundaryFlow <> 0 Then
                                'do nothing
                            Else
                                JctObj(CJctIndex).Selected = True
                            End If
                        Else
                            JctObj(CJctIndex).Selected = True
                        End If
                    End If
                End If
            Loop Until ThisPipeEndPoint = 2
        Next k
    End Sub
End Module
#End Region
#End Region
#Region "LegFlowSolver"
Partial Module SolveMod
#Region "SetModelStatus Sub-section"
    Public Sub SetModelStatus(ByRef RunningSolver As Boolean, Optional ByRef ShowFormIterateMessages As Boolean = False, Optional ByRef ResetLegs As Boolean = True)
        Dim PipeIndex, k, JctIndex, LegIndex, OPipeIndex, CPipeIndex, LegSide, AnalysisType As Integer
        Dim ModelStatus As Integer
        Dim ClosedBy As String
        Dim Debugging, WasClosedByUser, jctvalverror, Vert As Boolean
        Dim ClosedByUserFlag As Integer
        Dim TempSingle As Single
        Dim nClosedPipes As Integer
        Dim ReliefValveType As Short
        Dim Index1, Index2 As Integer
        ' Legs are rebuilt first because the closing logic below reads SolverLegObj and the legs
        ' at each junction.
        If ResetLegs = True Then Call DetermineLegsNew(Not RunningSolver, ShowFormIterateMessages)
        'Each variable has a value assigned to it representing the solution status.
        'this includes PipeObj.ModelStatus, JctObj.ModelStatus... etc.
        If NumSolverLegObjs = 0 Then
            ' With no legs, only the selected objects are updated, and SpecialConditionSolver -1
            ' leaves a status untouched.
            For k = 1 To NumberSelectedPipes
                FORMWorkspace.WorkspacePipeIndex = SelectPipeArray(k)
                With PipeObj(FORMWorkspace.WorkspacePipeIndex)
                    If .SpecialConditionSolver = 0 Then
                        .ModelStatus = 0
                        .PipeClosedBy = ""
                    ElseIf .SpecialConditionSolver <> -1 Then
                        .ModelStatus = 1
                        .PipeClosedBy = "P" & ToSTR(.Number)
                    End If
                End With
            Next k
            For k = 1 To NumberSelectedJunctions
                FORMWorkspace.WorkspaceJctIndex = SelectJctArray(k)
                With JctObj(FORMWorkspace.WorkspaceJctIndex)
                    If .SpecialConditionSolver = 0 Then
                        .ModelStatus = 0
                        .JctClosedBy = ""
                    ElseIf .SpecialConditionSolver = 2 Then
                        .ModelStatus = 2
                        .JctClosedBy = ""
                    ElseIf .SpecialConditionSolver <> -1 Then
                        .ModelStatus = 1
                        .JctClosedBy = "J" & ToSTR(.Number)
                    End If
                End With
            Next k
        Else
            'Set these to open to check for previously set modelstatus =1.
            For JctIndex = 1 To MaxJctIndex
                With JctObj(JctIndex)
                    ' Statuses 5, 6 and 7 survive the reset. Status 11 also survives for XTS
                    ' transients and whenever access is not gscAccessUse. Every other status goes
                    ' back to 0.
                    If .ModelStatus = 5 Or .ModelStatus = 6 Or .ModelStatus = 7 Then
                        'see below.
                    Else
                        'We need these checked again because the status may change and all junctions are not selected.
                        'For a selection set, only a portion of the modelstatus is being reset
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And .ModelStatus = 11 Then
                            'puts the false flow problem back in this section
                        ElseIf (FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse) And .ModelStatus = 11 Then
                        Else
                            .ModelStatus = 0
                        End If
                    End If
                    ' Type 11 junctions keep their closed-by tag.
                    If .JctType <> 11 Then .JctClosedBy = ""
                End With
            Next JctIndex
            For PipeIndex = 1 To MaxPipeIndex
                PipeObj(PipeIndex).ModelStatus = 0
                PipeObj(PipeIndex).PipeClosedBy = ""
            Next PipeIndex
            'Mark certain pipe and junction types.
            For JctIndex = 1 To MaxJctIndex
                With JctObj(JctIndex)
                    k = 0
                    If (.SpecialCondition = 2 And .JctType = 17) And .GetJctState() <> jctstatusEnum.jctstatusClosed Then
                        .ModelStatus = 2
                        'set this so the FindPathToBC code does not reset it
                    ElseIf (.SpecialCondition = 2 And .JctType <> 17) Then
                        .ModelStatus = 2
                    ElseIf .SpecialConditionSolver = 1 Or .ModelStatus = 5 Then
                        k = -1
                        ' OPipeIndex is reused here as the ModelStatus value written to the
                        ' junction further down, not as a pipe index. It is 1 by default, or 5
                        ' when the junction already has status 5.
                        OPipeIndex = 1
                        ' A type 16 junction with more than one pipe keeps k = 0, so its legs are
                        ' not closed here.
                        If (.JctType = 16) And .NumberOfPipes > 1 Then k = 0
                        If .ModelStatus = 5 Then OPipeIndex = .ModelStatus
                    ElseIf .JctType = 21 Then
                        ReliefValveType = .JReliefValve.ValveType
                        ' Relief valve type 1 closes its legs only at ModelStatus 0 with
                        ' SpecialConditionSolver 0 or 5. Type 2 closes them whenever ModelStatus
                        ' is 0. Type 3 never closes them here.
                        Select Case ReliefValveType
                            Case 1
                                If ((.ModelStatus = 0) And (.SpecialConditionSolver = 0 Or .SpecialConditionSolver = 5)) Then
                                    k = -1
                                    ' The value assigned here is 0, so the legs close while the
                                    ' junction's own status stays 0.
                                    OPipeIndex = .ModelStatus
                                End If
                            Case 2
                                If (.ModelStatus = 0) Then
                                    k = -1
                                    OPipeIndex = .ModelStatus
                                End If
                            Case 3
                        End Select
                    ElseIf (IsDeadEndType(JctIndex)) Then
                        k = -1
                        OPipeIndex = .ModelStatus
                    ElseIf (.JctType = 27 And (.SpecialConditionSolver <> 0)) Then 'Pump Junction connected to a closed pipe.
                        ' Only conditions 3 and 4 name a pipe whose leg is closed: condition 3
                        ' uses the pipe in slot 2, and condition 4 the pipe in slot 3.
                        Select Case .SpecialConditionSolver
                            Case 3 'cpumpoljctclosedupprpipe
                                PipeIndex = .PipeIndex(2)
                            'FORMDrawPipeJctProperties removed the upstream pipe indexes, leaving the downstream pipe indexe
                            'pump ojct closed_up pump
                            Case 4 'cpumpoljctclosedupstrpipe
                                PipeIndex = .PipeIndex(3)
                            'FORMDrawPipeJctProperties removed the upstream pipe indexes, leaving the downstream pipe indexe
                            'pump ojct closed_down pump
                            Case 1 'cpumpoljcthasclosedpipe
                                PipeIndex = 0
                            Case Else
                                PipeIndex = 0
                        End Select
                        If PipeIndex > 0 Then
                            ClosedBy = PipeObj(PipeIndex).PipeClosedBy & "J" & ToSTR(.Number)
                            LegIndex = PipeObj(PipeIndex).PipeInWhichLeg
                            If LegIndex > 0 Then Call CloseLegByUser(LegIndex, ClosedBy, ClosedByUserFlag)
                        End If
                    End If
                    If k <> 0 Then
                        If (JctObj(JctIndex).NumLegsAtJct > 0) Then
                            For LegSide = 1 To JctObj(JctIndex).NumLegsAtJct
                                LegIndex = JctObj(JctIndex).LegsAtJct(LegSide)
                                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                                If PipeIndex > 0 Then
                                    ClosedBy = PipeObj(PipeIndex).PipeClosedBy & "J" & ToSTR(.Number)
                                    Call CloseLegByUser(LegIndex, ClosedBy, ClosedByUserFlag)
                                End If
                                .ModelStatus = OPipeIndex 'update the 2nd time around which is important
                            Next LegSide
                        Else
                            ' A junction that sits inside a leg closes that leg. A junction in no
                            ' leg only tags itself.
                            LegIndex = JctObj(JctIndex).JctInWhichLeg
                            If LegIndex > 0 Then
                                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                                ClosedBy = PipeObj(PipeIndex).PipeClosedBy & "J" & ToSTR(.Number)
                                Call CloseLegByUser(LegIndex, ClosedBy, ClosedByUserFlag)
                                .ModelStatus = OPipeIndex
                            Else
                                .ModelStatus = OPipeIndex
                                .JctClosedBy = "J" & ToSTR(.Number)
                            End If
                        End If
                    End If
                End With 'JctObj(Jctindex)
            Next JctIndex
            For PipeIndex = 1 To MaxPipeIndex
                With PipeObj(PipeIndex)
                    ' A pipe closed by the user closes the leg containing it and gets status 1. A
                    ' pipe outside any leg only tags itself.
                    If .SpecialConditionSolver = 1 Then
                        LegIndex = PipeObj(PipeIndex).PipeInWhichLeg
                        'If the pipe is closed and an ojct is a deadend, it stays closed by user
                        If LegIndex > 0 Then
                            OPipeIndex = SolverLegObj(LegIndex).PipeIndex(1) 'first pipe
                            ClosedBy = .PipeClosedBy & "P" & ToSTR(.Number)
                            Call CloseLegByUser(LegIndex, ClosedBy, ClosedByUserFlag)
                            .ModelStatus = 1
                        Else
                            .ModelStatus = 1
                            .PipeClosedBy = "P" & ToSTR(.Number)
                        End If
                    End If
                End With
            Next PipeIndex
            'Close all remaining legs that contain a closed pipe and at least one
            'junction not open to any other legs.
            nClosedPipes = -1 'set to -1 so we enter the loop below
            ' Whole passes over every leg repeat until a pass closes nothing. Closing one leg can
            ' leave a neighbouring junction with a single open outlet, so all legs must be checked
            ' again.
            Do While nClosedPipes <> 0
                nClosedPipes = 0
                For LegIndex = 1 To NumSolverLegObjs
                    ' CPipeIndex picks the leg endpoint, 1 and then 2, and the loop exits after
                    ' both ends are checked.
                    CPipeIndex = 1 'the junction side CPipeIndex is 1
                    Do
                        JctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(CPipeIndex)
                        'I need JctIndex=0 also,  model deleted a pipe or jct.
                        If JctIndex > 0 Then
                            'If we have a series pump and fixed flow pump in leg adjacent a 2 connected pipe or jct
                            'removed due to changes in FCV code causing the loss of this point of control.  Leaving
                            'this section caused program to close legs which are not supposed to dead end.
                            If ((JctObj(JctIndex).JctType = 4 Or JctObj(JctIndex).JctType = 2) And JctObj(JctIndex).NumberOfPipes > 1 And Not JctObj(JctIndex).SystemCurveIsFixedFlow) Then
                                'go on with the other end of the leg
                            Else
                                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1) 'There is only one pipe adjacent this jct
                                If PipeIndex > 0 Then
                                    'check for closed pipe with open jct is contained in the first if statement else block.
                                    If PipeObj(PipeIndex).ModelStatus = 0 Then
                                        'PipeIndex is open, we are on the start of a dead-end leg
                                        'n only a leg with 1 pipe at least one open junction.
                                        Index2 = 0
                                        For k = 1 To JctObj(JctIndex).NumberOfPipes
                                            WasClosedByUser = False
                                            PipeIndex = JUNCTION.GetNthPipeIndex(JctIndex, k, WasClosedByUser)
                                            ' A pipe index of 0 is not counted.
                                            If PipeIndex > 0 AndAlso PipeObj(PipeIndex).ModelStatus = 0 Then Index2 += 1
                                        Next k
                                        'build this piece of code again to include all deadends
                                        If JctObj(JctIndex).JctType = 1 Then
                                            If JctObj(JctIndex).JBranch.IsThereBoundaryFlow Then Index2 += 1
                                        ElseIf (JctObj(JctIndex).JctType = 16) Then
                                            If (JctObj(JctIndex).SpecialConditionSolver = 0) Then Index2 += 1
                                        ElseIf (JctObj(JctIndex).JctType = 21) Then
                                            If JctObj(JctIndex).JReliefValve.ValveType = 3 AndAlso (JctObj(JctIndex).SpecialConditionSolver = 2 Or JctObj(JctIndex).ModelStatus = 7) Then
                                                Index2 += 1
                                            End If
                                        End If
                                        ' Index2 counts the open pipes at the junction plus any
                                        ' open supply at it. A count of exactly one means this leg
                                        ' is the junction's only outlet, so the leg dead-ends and
                                        ' is closed. Example: three pipes, two of them closed, and
                                        ' no boundary flow give Index2 = 1.
                                        If Index2 = 1 And JctObj(JctIndex).NumberOfPipes > 1 Then
                                            Call BuildClosedByTags(JctIndex, LegIndex, ClosedBy, nClosedPipes) 'nClosed =-1 so that true on return
                                            Call CloseLegByUser(LegIndex, ClosedBy, ClosedByUserFlag)
                                            ' Forces another full pass, since this closure may
                                            ' create a new dead end elsewhere.
                                            nClosedPipes = -1
                                        Else
                                            JctObj(JctIndex).JctClosedBy = ""
                                        End If
                                    Else
                                        'PipeIndex=0 and pipe dead-end is open or there are 2 connected pipes with one closed
                                        If JctObj(JctIndex).NumberOfPipes = 2 Then
                                            ' Index1 starts at 0, so a nonzero value after the
                                            ' call shows that tags were built and the leg should
                                            ' close.
                                            Index1 = 0 'set nclosed = 0 to properly calculate modelstatus & closedby strings
                                            Call BuildClosedByTags(JctIndex, LegIndex, ClosedBy, Index1)
                                            If Index1 <> 0 Then
                                                Call CloseLegByUser(LegIndex, ClosedBy, ClosedByUserFlag)
                                                nClosedPipes = -1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        CPipeIndex = CPipeIndex + 1
                        If (CPipeIndex = 3) Then Exit Do
                    Loop
                Next LegIndex
            Loop
            'Pick off junctions adjacent refer below.  This now contains the closing of most solitary and adjacent jcts.
            For LegIndex = 1 To NumSolverLegObjs
                CPipeIndex = 1 'the junction side is 1
                Do 'loops twice
                    JctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(CPipeIndex)
                    'I need JctIndex=0 also,  model deleted a pipe or jct.
                    If JctIndex > 0 AndAlso Len(JctObj(JctIndex).JctClosedBy) = 0 Then
                        'See Below, the pressure solver closes all series pumps without closing adjacent legs.
                        If ((JctObj(JctIndex).JctType = 4 Or JctObj(JctIndex).JctType = 2) And JctObj(JctIndex).NumberOfPipes > 1 And Not JctObj(JctIndex).SystemCurveIsFixedFlow) Then
                            ' Index2 becomes 1 as soon as one attached pipe has an empty closed-by
                            ' tag. It stays 0 when every pipe is closed or the junction has no
                            ' pipe.
                            Index2 = 0
                            For k = 1 To JctObj(JctIndex).NumberOfPipes
                                WasClosedByUser = False
                                PipeIndex = JUNCTION.GetNthPipeIndex(JctIndex, k, WasClosedByUser)
                                If PipeIndex > 0 Then
                                    If Len(PipeObj(PipeIndex).PipeClosedBy) = 0 Then
                                        Index2 = 1 'If each attached pipe is not closed then set to 1
                                        Exit For
                                    End If
                                End If
                            Next k
                            ' Only then is the junction closed, with its status taken from the
                            ' combined tags.
                            If Index2 = 0 Then
                                'All pipes are closed
                                Call BuildClosedByTags(JctIndex, LegIndex, ClosedBy, nClosedPipes)
                                JctObj(JctIndex).JctClosedBy = ClosedBy
                                JctObj(JctIndex).ModelStatus = GetStatusFromClosedBy(ClosedBy)
                            End If
                        End If
                    End If 'jctindex=0
                    CPipeIndex = CPipeIndex + 1
                    If CPipeIndex = 3 Then Exit Do
                Loop
            Next LegIndex
            'had to reset the junction and pipe model statuses to figure out dead-ends but reset the legs so
            'the initial pressure solver UPDATE LEGS call does not end up setting false flow bypass legs in
            'the active, output legs objects.  This causes the pressure solver to give the false flow bypass
            'pipes and junctions pressures which is wrong.
            'Reset openpipe and junction status's so FindSequence does not skip over these objects.
            If ResetLegs = True And RunningSolver = True Then Call DetermineLegsNew(False, False)
            If (GeneralDebugFlag = gendebugEnum.gendebugInterCancel) Then Call WriteDebugLineToFile("Leaving SetModelStatus Error = " & Err.Description, 0, "", 1, 0)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Flags the junctions that feed fluid into the network. Every entry is cleared first, so
    ''' junction types other than 1 to 4 are never sources.
    ''' </summary>
    Public Sub SetUpFluidSource()
        Dim J As Integer
        For J = 1 To MaxJctIndex
            JctFluidSource(J) = False
            Select Case JctObj(J).JctType
                Case 2
                    ' A type 2 or 4 junction is a source when it has fewer than two pipes or its
                    ' BalanceEnergy is not -1.
                    If JctObj(J).NumberOfPipes < 2 Or JctObj(J).JTank.BalanceEnergy <> -1 Then
                        JctFluidSource(J) = True
                    End If
                Case 4
                    If JctObj(J).NumberOfPipes < 2 Or JctObj(J).JPresKnown.BalanceEnergy <> -1 Then
                        JctFluidSource(J) = True
                    End If
                Case 3
                    If JctObj(J).JFlowKnown.Position = 0 Then
                        JctFluidSource(J) = True
                    End If
                ' Only positive boundary flow counts, so zero or negative boundary flow does not
                ' make a source.
                Case 1 : If JctObj(J).JBranch.BoundaryFlow > 0.0# Then JctFluidSource(J) = True
            End Select
        Next J
    End Sub
    ''' <summary>
    ''' Density is read at whichever end of PipeIndex touches JctIndex.
    ''' </summary>
    Public Function GetRhoAtJct(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Single
        Dim PipeEndPoint As Integer
        PipeEndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
        GetRhoAtJct = DensityStaticInPipe(PipeIndex, PipeEndPoint, -1.0E+20)
    End Function
    Private Function GetMuAtJct(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Single
    End Function
    ''' <summary>
    ''' Row Index of C_System becomes a unit vector for fluid nFluid, which must lie within 1 to
    ''' NumberOfPureFluids. Example: with three fluids, nFluid 2 gives 0, 1, 0.
    ''' </summary>
    Private Sub SetPureConcentration(ByRef Index As Integer, ByRef nFluid As Integer)
        Dim k As Integer
        For k = 1 To NumberOfPureFluids
            C_System(Index, k) = 0.0#                                            'false concentrations for inline additions
        Next k
        ' The clearing loop must run first, or stale fractions of other fluids would remain.
        C_System(Index, nFluid) = 1.0#                                               'Sets false conc.=1.
    End Sub
    ''' <summary>
    ''' eMolar divides each fraction by its molecular weight and eMass multiplies by it; the result
    ''' is then renormalized. Arrays are used from index 1. Example with eMolar: 0.5 and 0.5 with
    ''' weights 2 and 18 give 0.25 and 0.0278, which normalize to 0.9 and 0.1.
    ''' </summary>
    Private Sub SwitchMixtureFraction(ByVal MixType As Integer, ByRef OldFraction() As Single, ByRef NewFraction() As Single)
        Dim Sum As Single
        Dim k As Integer
        Sum = 0.0
        For k = 1 To NumberOfPureFluids
            ' Any other MixType leaves NewFraction as passed in, but it is still summed and
            ' normalized.
            Select Case MixType
                Case CSolutionType.eMolar
                    NewFraction(k) = OldFraction(k) / Mw_Prop(k)
                Case CSolutionType.eMass
                    NewFraction(k) = OldFraction(k) * Mw_Prop(k)
            End Select
            Sum = Sum + NewFraction(k)
        Next k
        'Renormalize volume or mass fractions.
        If Sum > 0 Then
            For k = 1 To NumberOfPureFluids
                NewFraction(k) = NewFraction(k) / Sum
            Next k
        End If
    End Sub
    ''' <summary>
    ''' Converts the curve-fit coefficients to internal units and stores them in
    ''' JctConstant(JctIndex, 0 to 4). Loss types and pressure types not handled here leave
    ''' JctConstant untouched.
    ''' </summary>
    Public Sub SetupJctVarLoss(ByRef JctIndex As Integer, ByRef LossType As Integer, ByRef FlowType As Integer, ByRef FlowUnits As String, ByRef PressureType As Integer, ByRef PressureUnits As String, ByRef CurveFitConstants() As Single)
        'this table determines what type of information the program gets from the dialog box
        'Loss Type       1       2           3           4           5           6           7           8
        '       K       Mass    Mass        Press       Press       Press
        '       A       Const   Const       Const       Const       Const
        '       B               Const       Const       Const       Const       Const
        '       C               Const       Const       Const       Const       Const
        'ExpBC                  K           K(F^K)      K(F^K)
        'ExpA    1       0       0           0           0           0           0           0
        If LossType = 2 Then
            ' Coefficient j multiplies flow to the power j, so it is divided by the flow
            ' conversion factor raised to j. Example: a factor of 2 and a quadratic coefficient of
            ' 8 store 2. FlowType 3 stores the values unchanged, and a FlowType outside 0 to 3
            ' writes nothing.
            For j As Integer = 0 To 2
                Select Case FlowType
                    Case 0 : JctConstant(JctIndex, j) = CurveFitConstants(j) / Pow(Convert_To_CFS(FlowUnits), j)
                    Case 1 : JctConstant(JctIndex, j) = CurveFitConstants(j) / Pow(Convert_To_lbm_s(FlowUnits), j)
                    Case 2 : JctConstant(JctIndex, j) = CurveFitConstants(j) / Pow(Convert_to_FPS(FlowUnits), j)
                    Case 3 : JctConstant(JctIndex, j) = CurveFitConstants(j)
                End Select
            Next
            ' Slot 4 holds the exponent used for slot 3, so it must be stored before slot 3 is
            ' converted.
            JctConstant(JctIndex, 4) = CurveFitConstants(4)
            Select Case FlowType
                Case 0 : JctConstant(JctIndex, 3) = CurveFitConstants(3) / Pow(Convert_To_CFS(FlowUnits), JctConstant(JctIndex, 4))
                Case 1 : JctConstant(JctIndex, 3) = CurveFitConstants(3) / Pow(Convert_To_lbm_s(FlowUnits), JctConstant(JctIndex, 4))
                Case 2 : JctConstant(JctIndex, 3) = CurveFitConstants(3) / Pow(Convert_to_FPS(FlowUnits), JctConstant(JctIndex, 4))
                Case 3 : JctConstant(JctIndex, 3) = CurveFitConstants(3)
            End Select
        ElseIf LossType = 3 Or LossType = 5 Or LossType = 8 Then
            Select Case PressureType
                Case 1
                    ' Here all five slots are treated as polynomial terms. Each one is
                    ' pressure-converted and divided by the flow factor raised to its own index,
                    ' including slots 3 and 4.
                    For j As Integer = 0 To 4
                        Select Case FlowType
                            Case 0 : JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1) / Pow(Convert_To_CFS(FlowUnits), j)
                            Case 1 : JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1) / Pow(Convert_To_lbm_s(FlowUnits), j)
                            Case 2 : JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1) / Pow(Convert_to_FPS(FlowUnits), j)
                            Case 3 : JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1)
                        End Select
                    Next
            End Select
        End If
    End Sub
End Module
#End Region
