Option Compare Text

Partial Module SolveMod

#Region "Global Varibles Used in this module"

    'General

#End Region

#Region "multi-scenario output mode"
    'only ONE MSslurryOutput object used for multi-scenario output

    'global stores number of scenarios written as output

    'global array with index of scenarios written to output
#End Region

#Region "Solve Modes"

    'This overload is used by the Solver outer loop iterations
    Private Sub UpdateIsolatedRefPressures(ByVal NumIsolatedLegs As Integer, ByRef IsolatedLegList() As Integer)
        'This sub updates the pressure of each isolated leg from the reference pressure
        Dim CurrentJctIndex, NextJctIndex, CurrentPipeIndex, CurrentLegIndex As Integer
        Dim PressureInPipeSeqNum As Integer
        Dim LastPipeSeqNum As Integer
        Dim I As Integer
        Dim ReferencePressureNum As Integer
        Dim ReferencePressureIndex(NumSolverLegObjs) As Integer
        Dim N As Integer
        Dim NumberOfDoublyReferencedPipes As Integer
        Dim DoublyReferencedPipeIndex() As Integer
        Dim DuplicateIndex As Integer
        Dim NumHeaderLines, NumFooterLines As Integer
        Dim A5() As String
        Dim Error_Renamed As Integer
        Dim A As Single
        Dim Pipe1 As Integer, Pipe2 As Integer
        Dim Jct1 As Integer, Jct2 As Integer
        Dim IsolatedLegIndex As Integer
        Dim LastJctNum As Integer
        Dim WriteLine As Integer
        Dim PressureUpDown As Integer
        Dim JctHasAcceptableConnectivity As Integer
        Dim ReferencePressure As Double
        Dim InfoForm1 As InfoForm

        For I = 1 To NumSolverLegObjs
            ReferencePressureIndex(I) = 0
        Next
        NumberOfDoublyReferencedPipes = 0
        ' -1 forces the first pass. The outer loop repeats until a whole pass over the isolated
        ' legs sets no run pressure. Each set gives the run's pipes status 0, so later passes no
        ' longer treat them as stagnant.
        WriteLine = -1
        Do While WriteLine <> 0
            WriteLine = 0
            For I = 1 To NumIsolatedLegs 'loop over isolated legs
                IsolatedLegIndex = IsolatedLegList(I)
                'look for starting pressure of isolated leg
                CurrentJctIndex = SolverLegObj(IsolatedLegIndex).FirstJctIndex
                CurrentPipeIndex = SolverLegObj(IsolatedLegIndex).PipeIndex(1)
                PressureInPipeSeqNum = 1
                LastJctNum = SolverLegObj(IsolatedLegIndex).LastJctIndex
                ' If the leg starts at a solved junction and its first pipe is still stagnant
                ' (status 8), that junction supplies the reference for a run starting at pipe 1.
                If (JctObj(CurrentJctIndex).SolutionStatus = 0) And (PipeObj(CurrentPipeIndex).SolutionStatus = 8) Then
                    'found a reference pressure
                    ReferencePressureNum = 1
                    LastPipeSeqNum = 1
                    Error_Renamed = PressureInPipeSeqNum
                    PressureUpDown = FindPipeEndpoint(CurrentPipeIndex, CurrentJctIndex)
                    If JctObj(CurrentJctIndex).SpecificJunctionType.JctHasPipeValues Then
                        ' Moves the junction pressure to the elevation where this pipe connects.
                        ' For example, a junction at 10 ft with the pipe connecting at 4 ft adds
                        ' HToP * 6.
                        ReferencePressure = JctObj(CurrentJctIndex).OutputPressureStag + _
                                             HToP(CurrentPipeIndex, G, True, False) * _
                                            (JctObj(CurrentJctIndex).JctElevation(1) - JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number))
                    Else
                        ReferencePressure = JctObj(CurrentJctIndex).OutputPressureStag
                    End If
                Else
                    ' Run state: ReferencePressureNum is the run's first pipe and LastPipeSeqNum
                    ' its last pipe so far. Error_Renamed is the pipe holding the pressure (0
                    ' means none yet), and PressureUpDown is the end of that pipe it applies to.
                    ReferencePressureNum = 0
                    LastPipeSeqNum = 0
                    Error_Renamed = 0
                End If

                Do
                    If PipeObj(CurrentPipeIndex).SolutionStatus = 8 Then
                        'pipe in the isolated leg
                        If ReferencePressureNum = 0 Then
                            'set the reference pressure, specified pressure overrides solved value
                            ReferencePressureNum = PressureInPipeSeqNum
                        End If

                        ' Every stagnant pipe extends the end of the current run.
                        LastPipeSeqNum = PressureInPipeSeqNum
                        If UnitsExist(PipeObj(CurrentPipeIndex).ReferencePressureUnits) Then
                            'reference pressure specified by user
                            If Error_Renamed = 0 Then
                                'Start by setting the reference pressures. We start this process with the first
                                '   specified reference pressure. Any reference pressures found after this are
                                '   ignored. Only one reference pressure may be specified in a stagnant region and
                                '   any reference pressures specified downstream of a junction x npref (or, double-npref)
                                '   are redundant and their values should not be specified by the user.
                                Error_Renamed = PressureInPipeSeqNum
                                ' Type 0 is a head. It is converted to feet, then to pressure with
                                ' the pipe's own HToP. Other types go through ConvertPressure to
                                ' psia, with A as the ambient pressure at the specified pipe end.
                                If PipeObj(CurrentPipeIndex).ReferencePressureType = 0 Then
                                    ReferencePressure = PipeObj(CurrentPipeIndex).ReferencePressure * Convert_To_Feet(PipeObj(CurrentPipeIndex).ReferencePressureUnits) * PipeObj(CurrentPipeIndex).HToP
                                Else
                                    A = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, CurrentPipeIndex, PipeObj(CurrentPipeIndex).ReferencePressureLocation, 0, 0)
                                    ReferencePressure = ConvertPressure(PipeObj(CurrentPipeIndex).ReferencePressure, PipeObj(CurrentPipeIndex).ReferencePressureUnits, "psia", A)
                                End If
                                ' The pipe's own reference location, not a junction end, now tells
                                ' SetIsolatedPipeRunPressure which end carries the pressure.
                                PressureUpDown = PipeObj(CurrentPipeIndex).ReferencePressureLocation
                            Else
                                'a reference pressure has already been specified at a point upstream of the
                                '   location of the current reference pressure specification. And a reference
                                '   pressure can only be specified in one place so check to see if the current
                                '   reference pressure has been counted. If it has NOT been counted, it is one
                                '   of the erroneous reference pressures that is downstream of the first one
                                '   given (The one at index error_renamed) AND it is to be counted as a
                                '   duplicate.
                                DuplicateIndex = 0
                                For N = 1 To NumberOfDoublyReferencedPipes
                                    If DoublyReferencedPipeIndex(N) = CurrentPipeIndex Then
                                        DuplicateIndex = N
                                        Exit For
                                    End If
                                Next
                                If DuplicateIndex = 0 Then
                                    NumberOfDoublyReferencedPipes = NumberOfDoublyReferencedPipes + 1
                                    ' The list is 1-based, and ReDim Preserve grows it by one
                                    ' while keeping earlier entries. It lives across all outer
                                    ' passes, so the warning names each pipe once even when a leg
                                    ' is walked again.
                                    ReDim Preserve DoublyReferencedPipeIndex(NumberOfDoublyReferencedPipes)
                                    DoublyReferencedPipeIndex(NumberOfDoublyReferencedPipes) = CurrentPipeIndex
                                End If
                            End If
                        End If
                    Else
                        'Setting stagnant region pressure
                        If ReferencePressureNum > 0 Then
                            'see if we have specified the reference pressure
                            If Error_Renamed > 0 Then
                                'reference pressure has been specified, set stagnat region pressure
                                SetIsolatedPipeRunPressure(ReferencePressure, IsolatedLegIndex, Error_Renamed, PressureUpDown, ReferencePressureNum, LastPipeSeqNum)
                                'call routine again
                                WriteLine = -1
                            End If
                            ' If no pressure was known, the run is dropped for this pass. It can
                            ' still be solved in a later pass once a junction at its edge has a
                            ' pressure.
                            ReferencePressureNum = 0
                            LastPipeSeqNum = 0
                            Error_Renamed = 0
                        End If
                    End If
                    NextJctIndex = PipeObj(CurrentPipeIndex).GetOtherJctIndex(CurrentJctIndex)

                    If Not CanFlowGoThroughJct(NextJctIndex) Then
                        'Next junction is a terminator
                        If Error_Renamed > 0 Then
                            'reference pressure has been specified, set stagnat region pressure
                            SetIsolatedPipeRunPressure(ReferencePressure, IsolatedLegIndex, Error_Renamed, PressureUpDown, ReferencePressureNum, LastPipeSeqNum)

                            'call routine again to iterate in this isolated leg
                            WriteLine = -1
                        End If
                        ' A terminator always closes the run, whether or not it was solved.
                        ReferencePressureNum = 0
                        LastPipeSeqNum = 0
                        Error_Renamed = 0
                    ElseIf ReferencePressureNum > 0 Then
                        ' A junction can supply the pressure if it is solved (0), or if it was
                        ' solved from one side only and the current pipe is on the other side.
                        ' That means status 10 reached through its PipeIndex(1), or status 9
                        ' reached through its PipeIndex(2).
                        JctHasAcceptableConnectivity = 0
                        If JctObj(NextJctIndex).SolutionStatus = 0 Then
                            JctHasAcceptableConnectivity = -1
                        ElseIf JctObj(NextJctIndex).SolutionStatus = 10 And JctObj(NextJctIndex).PipeIndex(1) = CurrentPipeIndex Then
                            JctHasAcceptableConnectivity = -1
                        ElseIf JctObj(NextJctIndex).SolutionStatus = 9 And JctObj(NextJctIndex).PipeIndex(2) = CurrentPipeIndex Then
                            JctHasAcceptableConnectivity = -1
                        End If
                        If JctHasAcceptableConnectivity <> 0 Then
                            'set reference pressure for stagnant region in terms of
                            '   reference pressure at new junction, set the stagnant region
                            '   pressure, junction pressure, and junction location (i.e. up vs. down)
                            '   'Error_Renamed' is the pipe in the isolated leg at which the stagnant region of interest STARTS so set the next
                            '    previous reference pressure index to Error_Renamed.
                            If Error_Renamed > 0 Then
                                'a reference pressure was already specified in this stagnant region
                                DuplicateIndex = 0
                                ' The junction pressure takes over the run. The pipe at
                                ' Error_Renamed, which gave the earlier pressure, is therefore
                                ' listed as a duplicate.
                                Pipe1 = SolverLegObj(IsolatedLegIndex).PipeIndex(Error_Renamed)
                                For N = 1 To NumberOfDoublyReferencedPipes
                                    If DoublyReferencedPipeIndex(N) = Pipe1 Then
                                        DuplicateIndex = N
                                        Exit For
                                    End If
                                Next
                                If DuplicateIndex = 0 Then
                                    NumberOfDoublyReferencedPipes = NumberOfDoublyReferencedPipes + 1
                                    ReDim Preserve DoublyReferencedPipeIndex(NumberOfDoublyReferencedPipes)
                                    DoublyReferencedPipeIndex(NumberOfDoublyReferencedPipes) = Pipe1
                                End If
                            End If
                            ' The pressure now sits on the current pipe, the last of the run, at
                            ' the end touching the junction. The run is solved at once and its
                            ' state cleared.
                            Error_Renamed = PressureInPipeSeqNum
                            PressureUpDown = FindPipeEndpoint(CurrentPipeIndex, NextJctIndex)
                            If JctObj(NextJctIndex).SpecificJunctionType.JctHasPipeValues Then
                                ReferencePressure = JctObj(NextJctIndex).OutputPressureStag + _
                                                    HToP(CurrentPipeIndex, G, True, False) * _
                                                    (JctObj(NextJctIndex).JctElevation(1) - JctObj(NextJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number))
                            Else
                                ReferencePressure = JctObj(NextJctIndex).OutputPressureStag
                            End If
                            SetIsolatedPipeRunPressure(ReferencePressure, IsolatedLegIndex, Error_Renamed, PressureUpDown, ReferencePressureNum, LastPipeSeqNum)
                            WriteLine = -1
                            ReferencePressureNum = 0
                            LastPipeSeqNum = 0
                            Error_Renamed = 0
                        End If
                    End If
                    CurrentJctIndex = NextJctIndex

                    ' At a two-pipe junction the walk takes the other pipe. Otherwise it takes the
                    ' first other pipe that belongs to this leg. If none does, CurrentPipeIndex
                    ' stays 0 and the walk ends.
                    If NextJctIndex <> LastJctNum Then
                        If JctObj(NextJctIndex).NumberOfPipes = 2 Then
                            If JctObj(NextJctIndex).PipeIndex(1) = CurrentPipeIndex _
                            Then CurrentPipeIndex = JctObj(NextJctIndex).PipeIndex(2) _
                            Else CurrentPipeIndex = JctObj(NextJctIndex).PipeIndex(1)
                        Else
                            Pipe1 = CurrentPipeIndex
                            CurrentPipeIndex = 0
                            With JctObj(NextJctIndex)
                                For N = 1 To .NumberOfPipes
                                    If .PipeIndex(N) <> Pipe1 Then
                                        If PipeObj(.PipeIndex(N)).PipeInWhichLeg = IsolatedLegIndex Then
                                            CurrentPipeIndex = .PipeIndex(N)
                                            Exit For
                                        End If
                                    End If
                                Next N
                            End With
                        End If
                    ElseIf Error_Renamed > 0 Then
                        ' The leg's last junction also closes the run when a pressure is known.
                        SetIsolatedPipeRunPressure(ReferencePressure, IsolatedLegIndex, Error_Renamed, PressureUpDown, ReferencePressureNum, LastPipeSeqNum)
                        'call routine again
                        WriteLine = -1
                        'reference pressure has been specified, set stagnant region pressure
                        'Call routine to iterate within this isolated leg again
                        ReferencePressureNum = 0
                        LastPipeSeqNum = 0
                        Error_Renamed = 0
                    End If
                    ' This must match the pipe's position in SolverLegObj.PipeIndex, because
                    ' SetIsolatedPipeRunPressure reads the run back by these numbers.
                    PressureInPipeSeqNum = PressureInPipeSeqNum + 1
                Loop Until (NextJctIndex = LastJctNum) Or (CurrentPipeIndex = 0)
            Next
        Loop
        If NumberOfDoublyReferencedPipes > 0 Then
            NumHeaderLines = 3
            NumFooterLines = 2
            ' Rows are 1-based: two header lines and a blank, one line per pipe, then a blank and
            ' a closing line. For example, 2 pipes fill A5(1) to A5(7), with the pipes at rows 4
            ' and 5.
            ReDim A5(NumberOfDoublyReferencedPipes + NumHeaderLines + NumFooterLines)
            A5(1) = "Only one pressure may be specified in a stagnant region."
            A5(2) = "The following pipe(s) specify duplicate stagnant region pressures and will be ignored:"
            A5(3) = ""
            For N = 1 To NumberOfDoublyReferencedPipes
                ' A location of 1 is reported as upstream, and any other value as downstream.
                If PipeObj(DoublyReferencedPipeIndex(N)).ReferencePressureLocation = 1 Then
                    A5(N + NumHeaderLines) = PipeObj(DoublyReferencedPipeIndex(N)).NumberAndName(True, 3, True) & " - Pressure specified = " & PipeObj(DoublyReferencedPipeIndex(N)).ReferencePressure & " " & PipeObj(DoublyReferencedPipeIndex(N)).ReferencePressureUnits & " (upstream)"
                Else
                    A5(N + NumHeaderLines) = PipeObj(DoublyReferencedPipeIndex(N)).NumberAndName(True, 3, True) & " - Pressure specified = " & PipeObj(DoublyReferencedPipeIndex(N)).ReferencePressure & " " & PipeObj(DoublyReferencedPipeIndex(N)).ReferencePressureUnits & " (downstream)"
                End If
            Next N
            A5(NumberOfDoublyReferencedPipes + NumHeaderLines + 1) = ""
            A5(NumberOfDoublyReferencedPipes + NumHeaderLines + 2) = "Please remove the duplicate stagnant region pressure(s) from the respective pipe(s)."
            InfoForm1 = New InfoForm
            With InfoForm1
                .Text = "Duplicate Stagnant Region Pressures"
                .LBL_Header.Text = ""
                .ShowDataWithArray(0, 0, A5, NumberOfDoublyReferencedPipes + NumHeaderLines + NumFooterLines, True, True)
            End With
            ' The dialog is modal, so the solve waits until the user closes it. The error code is
            ' set afterwards in every case.
            InfoForm1.ShowDialog()

            SolverError = SolverErrorEnum.DUPLICATE_REF_PRESSURES
        End If
    End Sub
    '----------------------------------------------------------------------------------------------- 
    Private Sub SetIsolatedPipeRunPressure(ByVal SetPressure As Double, ByVal LegIndex As Integer, ByVal PressureInPipeSeqNum As Integer, _
                                           ByVal PressureUpDown As Integer, ByVal StartPipeRun As Integer, ByVal EndPipeRun As Integer)
        'Updates the pressure of the pipes and junctions in the stagnant region of the leg,
        '   starting from the pipe at PressureInPipeSeqNum.
        'The first pass works back toward StartPipeRun, the second pass works forward toward EndPipeRun.
        Dim CurrentPipeIndex, NextPipeIndex As Integer
        Dim SeqNum As Integer
        Dim PipeEndindx1, PipeEndindx2 As Integer
        Dim JctIndex As Integer
        Dim CurrentUpDown As Integer
        Dim I, N As Integer

        Dim CurrentPressure As Double

        ' Two passes start from the pipe that holds the reference pressure. Pass 1 walks backward
        ' (SeqNum falling) to StartPipeRun, using the junction at each pipe's leg-upstream end.
        ' Pass 2 walks forward to EndPipeRun, using the leg-downstream end. Both passes restart
        ' from SetPressure and PressureUpDown.
        For I = 1 To 2
            SeqNum = PressureInPipeSeqNum
            CurrentPressure = SetPressure
            CurrentUpDown = PressureUpDown
            Do
                CurrentPipeIndex = SolverLegObj(LegIndex).PipeIndex(SeqNum)
                ' A negative signed index means the pipe lies against the leg direction, so its
                ' end 2 is met first. After this swap, PipeEndindx1 is always the leg-upstream
                ' end.
                If SolverLegObj(LegIndex).PipeIndexSigned(SeqNum) > 0 Then
                    PipeEndindx1 = 1
                    PipeEndindx2 = 2
                Else
                    PipeEndindx1 = 2
                    PipeEndindx2 = 1
                End If

                If I = 1 Then
                    JctIndex = PipeObj(CurrentPipeIndex).JctIndexAtPipeEnd(PipeEndindx1)
                Else
                    JctIndex = PipeObj(CurrentPipeIndex).JctIndexAtPipeEnd(PipeEndindx2)
                End If

                ' Pass 1 has already written the reference pipe, so pass 2 leaves its pressures
                ' alone and only steps past it.
                If (I = 2) And (SeqNum = PressureInPipeSeqNum) Then
                ElseIf (CurrentUpDown = 1) Then
                    PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1) = CurrentPressure
                    PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2) = CurrentPressure + _
                                                                               HToP(CurrentPipeIndex, G, True, True) * _
                                                                               (PipeObj(CurrentPipeIndex).PipeElevationFeet(PipeEndindx1) - PipeObj(CurrentPipeIndex).PipeElevationFeet(PipeEndindx2))
                    PipeObj(CurrentPipeIndex).SolutionStatus = 0
                Else
                    PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1) = CurrentPressure - _
                                                                                HToP(CurrentPipeIndex, G, True, True) * _
                                                                                (PipeObj(CurrentPipeIndex).PipeElevationFeet(PipeEndindx1) - PipeObj(CurrentPipeIndex).PipeElevationFeet(PipeEndindx2))
                    PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2) = CurrentPressure
                    PipeObj(CurrentPipeIndex).SolutionStatus = 0
                End If
                If I = 1 Then
                    ' Status 9 or 10 marks a junction whose pressure is known from one side only.
                    ' UpdateIsolatedRefPressures accepts a 9 as a reference for the pipe at its
                    ' PipeIndex(2), and a 10 for the pipe at its PipeIndex(1). The other stagnant
                    ' run can then start from it in a later pass.
                    If SeqNum = StartPipeRun Then
                        'this is the first pipe in the current stagnant region. Any previously unsolved
                        'reference pressure junctions must have their status changed to 0 (solved).
                        If JctObj(JctIndex).SolutionStatus = 9 Then
                            'this junction is a previous case of entering a stagnant region.
                            'Since have just identified an upstream reference pressure, it
                            'is no longer an unsolved reference pressure junction and its
                            'status is changed to 0 (solved)
                            JctObj(JctIndex).SolutionStatus = 0
                        ElseIf JctObj(JctIndex).SolutionStatus = 8 And JctObj(JctIndex).NumberOfPipes = 2 Then
                            'this junction has only (is of type) 2 pipes and may be an unsolved reference
                            'pressure junction or perhaps a junctions for which flow CAN go through it.
                            'If flow cannot go through this junction it may be a previously unsolved reference
                            '   pressure junction, in which case it has just been solved and solution status = 0.
                            'If flow CAN go through this junction, the junction has never been an unsolved reference
                            '   pressure junction in the first place, so solution status unknown.
                            If CanFlowGoThroughJct(JctIndex) Then
                                'flow can go through this junction, solution status always is 0 (solved), always
                                JctObj(JctIndex).SolutionStatus = 0
                            ElseIf JctObj(JctIndex).PipeIndex(1) = CurrentPipeIndex Then
                                'entered a valve off line in the direction of flow, ie., flow cannot go through
                                JctObj(JctIndex).SolutionStatus = 9
                            Else
                                JctObj(JctIndex).SolutionStatus = 10
                            End If
                        Else
                            JctObj(JctIndex).SolutionStatus = 0
                        End If
                        If JctObj(JctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1) + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(JctIndex).JctElevation(1))
                        Else
                            JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1)
                        End If
                    Else
                        If JctObj(JctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1) + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(JctIndex).JctElevation(1))
                            CurrentPressure = JctObj(JctIndex).OutputPressureStag
                            ' Shifts the junction pressure to the elevation where the next pipe
                            ' connects. This happens only when that pipe is still inside the run.
                            If SeqNum - 1 >= StartPipeRun Then
                                CurrentPressure = CurrentPressure + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).JctElevation(1) - JctObj(JctIndex).PipeElevationFeet(PipeObj(SolverLegObj(LegIndex).PipeIndex(SeqNum - 1)).Number))
                            End If
                        Else
                            If JctObj(JctIndex).PipeIndex(2) = CurrentPipeIndex And JctObj(JctIndex).NumberOfPipes = 2 Then
                                JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1) + DP_JctHydro(JctIndex)
                                CurrentPressure = JctObj(JctIndex).OutputPressureStag
                            Else
                                JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx1) + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(JctIndex).JctElevation(1))
                                CurrentPressure = JctObj(JctIndex).OutputPressureStag
                            End If
                        End If
                        JctObj(JctIndex).SolutionStatus = 0
                        ' Moving backward, the next pipe meets this junction at its leg-downstream
                        ' end, so its known pressure is taken at end 2.
                        CurrentUpDown = 2
                    End If
                Else
                    If SeqNum = EndPipeRun Then
                        ' A junction at the far end already marked 10 has now been reached from
                        ' its second side, so it becomes fully solved.
                        If JctObj(JctIndex).SolutionStatus = 10 Then
                            JctObj(JctIndex).SolutionStatus = 0
                        ElseIf JctObj(JctIndex).SolutionStatus = 8 And JctObj(JctIndex).NumberOfPipes = 2 Then
                            If CanFlowGoThroughJct(JctIndex) Then
                                JctObj(JctIndex).SolutionStatus = 0
                            ElseIf JctObj(JctIndex).PipeIndex(1) = CurrentPipeIndex Then
                                JctObj(JctIndex).SolutionStatus = 9
                            Else
                                JctObj(JctIndex).SolutionStatus = 10
                            End If
                        Else
                            JctObj(JctIndex).SolutionStatus = 0
                        End If
                        If JctObj(JctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2) + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(JctIndex).JctElevation(1))
                        Else
                            JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2)
                        End If
                    Else
                        If JctObj(JctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2) + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(JctIndex).JctElevation(1))
                            CurrentPressure = JctObj(JctIndex).OutputPressureStag
                            ' Same elevation shift for the next pipe forward, again only while it
                            ' is inside the run.
                            If SeqNum + 1 <= EndPipeRun Then
                                CurrentPressure = CurrentPressure + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).JctElevation(1) - JctObj(JctIndex).PipeElevationFeet(PipeObj(SolverLegObj(LegIndex).PipeIndex(SeqNum + 1)).Number))
                            End If
                        Else
                            If JctObj(JctIndex).PipeIndex(1) = CurrentPipeIndex And JctObj(JctIndex).NumberOfPipes = 2 Then
                                JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2)
                                CurrentPressure = JctObj(JctIndex).OutputPressureStag + DP_JctHydro(JctIndex)
                            Else
                                JctObj(JctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndindx2) + HToP(CurrentPipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(JctIndex).JctElevation(1))
                                CurrentPressure = JctObj(JctIndex).OutputPressureStag + DP_JctHydro(JctIndex)
                            End If
                        End If
                        JctObj(JctIndex).SolutionStatus = 0
                        ' Moving forward, the next pipe meets this junction at its leg-upstream
                        ' end, so its known pressure is taken at end 1.
                        CurrentUpDown = 1
                    End If
                End If
                If I = 1 Then
                    SeqNum = SeqNum - 1
                Else
                    SeqNum = SeqNum + 1
                End If
            Loop Until SeqNum < StartPipeRun Or SeqNum > EndPipeRun
        Next I
    End Sub

#End Region

#Region "Update Data for Current Analysis"

    ''' <summary>
    ''' Returns the row of the multi-scenario output whose object index and scenario both match, and
    ''' the first match wins. It returns 0 when nothing matches or for any other object type.
    ''' </summary>
    Private Function GetOutputRowForObjIndex(ByVal ObjType As COMPDATA.objtypesEnum, _
                                             ByVal ObjIndex As Integer, _
                                             ByVal SceanrioIndex As Integer) As Integer

        Dim i As Integer
        Dim RetVal As Integer = 0   'return value of function

        Select Case ObjType
            Case COMPDATA.objtypesEnum.objtypeSlurryOutput
                With MSSlurryOutput
                    'loop through each of the output rows and find the one with our matching object index
                    For i = 1 To .NumItems
                        If .CurrentScenarioObjIndex(i) = ObjIndex Then
                            If .ScenIndex(i) = SceanrioIndex Then
                                RetVal = i
                                Exit For
                            End If
                        End If
                    Next i
                End With
        End Select

        'set function to return value
        GetOutputRowForObjIndex = RetVal

    End Function

    Private Sub AutoVaryValveUpdate(ByVal LocalAutoVaryCurrentCycleTime_ms As Single)
    End Sub
    Private Sub AutoVaryValveSetup(ByVal JctIndex As Integer)
    End Sub
    Private Sub AutoVaryValveFinish()
    End Sub

    Private Sub AutoVaryWriteOutput(ByVal JctIndex As Integer, ByVal ThisIsThePrimaryValve As Boolean)
    End Sub

    ''' <summary>
    ''' With multi-scenario display set to 1, this is True only if the current scenario is among
    ''' those written to output, and False when none were written. In any other mode it is True
    ''' whenever output exists.
    ''' </summary>
    Public Function IsCurrentScenarioOutputDisplayed() As Boolean
        Dim RetVal As Boolean = False

        If COMPDATA.OutputData.MultiScenDisplay = 1 Then
            Dim i As Integer
            For i = 1 To MSOutputNumScenarios
                If MSOutputScenarioIndex(i) = COMPDATA.ScenarioMgr.CurrentNumber Then
                    RetVal = True
                End If
            Next i
        Else
            If COMPDATA.OutputData.IsThereOutput Then
                RetVal = True
            End If
        End If

        IsCurrentScenarioOutputDisplayed = RetVal

    End Function

    ''' <summary>
    ''' Clears the model status before setting it again. Each debug line logs Err.Description, which
    ''' shows whatever error the Err object holds after that step.
    ''' </summary>
    Public Sub ResetModelToOnCancel()
        ClearModelStatus(True)
        GraphicsChange = True
        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then
            WriteDebugLineToFile("ClearModelStatus Error = " & Err.Description, 0, "", 1, 0)
        End If
        SetModelStatus(False, False, True)
        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then
            WriteDebugLineToFile("SetModelStatus Error = " & Err.Description, 0, "", 1, 0)
        End If
    End Sub
#End Region

End Module
