' Restores general run information from archived records and carries out the flow-update stage of
' an iterative pipe-network solver. UnarchiveGeneralInfo parses one archive record, chosen by
' DataType, into module-level iteration totals, valve-change strings, optimization data and
' per-junction transient messages. UpdateFlow performs one flow iteration: it saves each leg's
' flow, recomputes it through CalcFlow_Arrow with relaxation and choke limits, tests convergence,
' fills dependent legs through UpdateDependentFlows, then hands flows to pipes and updates the
' iteration form and history. UpdateClosedLegPressures spreads known junction pressures onto
' closed, topping and zero-flow summed legs until nothing changes. Each of these routines uses
' SolverLegObj(...).LegDoneStatus as its own scratch flag and resets it at its start.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module SolveMod

    '---------------------------------------
    'Solution History variables
    '---------------------------------------

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************

    Public Sub UnarchiveGeneralInfo(ByRef DataType As Integer, ByRef ArchiveObj As clsString)

        Dim S As String
        Dim ReadPt As Integer
        Dim ErrorFlag, i, Len1 As Integer
        Dim JctIndex As Integer
        Dim TabDelim As Integer
        Dim ArchiveFileVersion As Integer
        Dim LenStr As String
        Dim SingleTemp As Single
        Dim ArchiveItems() As String
        Dim S1 As String
        Dim n, TimeRatioPos As Integer

        ' ReadPt is a 1-based character position into S, and every READMOD getter reads from it,
        ' so the fields of each case must be read in exactly the order they are laid out in the
        ' archived string.
        ReadPt = 1
        TabDelim = 0
        Select Case DataType
            Case 1

                S = ArchiveObj.Data
                READMOD.GetStringData(S, ReadPt, TabDelim, StartDateAndTime, ErrorFlag, True)
                READMOD.GetSingleData(S, ReadPt, TabDelim, Exec_Time, ErrorFlag)
                READMOD.GetIntegerData(S, ReadPt, TabDelim, ArchiveFileVersion, ErrorFlag)

                ' The archive version just read becomes the output form's warning level, after any
                ' earlier level has been cleared.
                FORMOutput.ClearWarningLevel()
                FORMOutput.WarningLevel = ArchiveFileVersion

                READMOD.GetLongData(S, ReadPt, TabDelim, TotalPIterations, ErrorFlag)
                READMOD.GetLongData(S, ReadPt, TabDelim, TotalTHIterations, ErrorFlag)
                READMOD.GetLongData(S, ReadPt, TabDelim, TotalFlowIterations, ErrorFlag)
                READMOD.GetLongData(S, ReadPt, TabDelim, TotalCIterations, ErrorFlag)
                READMOD.GetLongData(S, ReadPt, TabDelim, TotalOptimizationCalls, ErrorFlag)
                ' -1 stands for "not lowered"; only a positive value read with ErrorFlag 0
                ' replaces it, so a zero, negative or unreadable field keeps -1.
                FlowRelaxLoweredVal = -1
                READMOD.GetSingleData(S, ReadPt, TabDelim, SingleTemp, ErrorFlag)
                If SingleTemp > 0 And ErrorFlag = 0 Then
                    FlowRelaxLoweredVal = SingleTemp
                End If
                FlowTolLoweredVal = -1
                READMOD.GetSingleData(S, ReadPt, TabDelim, SingleTemp, ErrorFlag)
                If SingleTemp > 0 And ErrorFlag = 0 Then
                    FlowTolLoweredVal = SingleTemp
                End If

                ' A failed read leaves the version empty rather than partly filled; a good read is
                ' passed through AddFluidComma before it is stored.
                READMOD.GetStringData(S, ReadPt, TabDelim, VersionRunForArchive, ErrorFlag, True)
                If ErrorFlag <> 0 Then
                    VersionRunForArchive = ""
                Else
                    VersionRunForArchive = CommonStrings.AddFluidComma(VersionRunForArchive, True)
                End If

            Case 2
                S = ArchiveObj.Data
                ' Layout is a count, then for each entry a length followed by that many
                ' characters; the array is sized 0..count and slot 0 is unused.
                READMOD.GetIntegerData(S, ReadPt, TabDelim, NumSpecialValveChange, ErrorFlag)
                If NumSpecialValveChange > 0 Then
                    ReDim SpecialValveChange(NumSpecialValveChange)
                    For n = 1 To NumSpecialValveChange
                        READMOD.GetIntegerData(S, ReadPt, TabDelim, Len1, ErrorFlag)
                        ' Worked example: ReadPt 5 and Len1 3 take characters 5-7 and move ReadPt
                        ' to 9, skipping one separator character. A zero or negative length, or
                        ' one that runs past the end of S, leaves the entry unset and moves only
                        ' one character.
                        If Len1 > 0 And ReadPt + Len1 - 1 <= Len(S) Then
                            SpecialValveChange(n) = Mid(S, ReadPt, Len1)
                            ReadPt = ReadPt + Len1 + 1
                        Else
                            ReadPt = ReadPt + 1
                        End If
                    Next n
                End If
            Case 3

                S = ArchiveObj.Data
                ' The record is parsed only when automated sizing is in use and the optimize level
                ' is above zero; otherwise its data is ignored.
                If IsAutomatedSizingUsedAny() Then
                    If Optimization.OptimizationData.OptimizeLevel > 0 Then
                        Optimization.UnarchiveGeneralOptInfo(S)
                    End If
                End If
            Case 4
                ErrorFlag = 0
                ' Existing transient messages are cleared first, so that the list is rebuilt only
                ' from the archive items that follow.
                Solver3.ClearTransientMessagesByTime()
                With ArchiveObj
                    For n = 1 To .NumArrayItems
                        LenStr = .DataArray(n)

                        If Len(LenStr) > 0 Then
                            ' The time is taken as the last space-separated word before the
                            ' localized "seconds" text, or as the last word of the whole line if
                            ' that text is absent. For example, "valve shut at 12.5 seconds" gives
                            ' 12.5. String.IndexOf is case-sensitive, so Option Compare Text does
                            ' not apply to this search.
                            TimeRatioPos = LenStr.IndexOf(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "seconds", "", "", "", ""))
                            If TimeRatioPos < 0 Then TimeRatioPos = LenStr.Length
                            S1 = LenStr.Substring(0, TimeRatioPos).Trim
                            ArchiveItems = S1.Split(" "c)
                            S1 = ArchiveItems(ArchiveItems.GetLength(0) - 1)
                            SingleTemp = CommonNumbers.CSingle(S1, False, False)
                            ' DataArrayLongData holds a junction tag, not an index; a message
                            ' whose tag maps to no junction (index 0 or less) is dropped.
                            JctIndex = WORKMOD.JctIndexFromTag(CommonNumbers.CInteger(.DataArrayLongData(n), False))
                            If JctIndex > 0 Then
                                JctObj(JctIndex).AddTransientMessage(LenStr, SingleTemp)

                            End If
                        End If
                    Next
                End With

            Case 5

                S = ArchiveObj.Data
                ErrorFlag = 0
                ' The loop ends only when a read sets ErrorFlag. Each value read is a junction
                ' tag, and tags that are non-positive or unknown are skipped.
                Do Until ErrorFlag <> 0
                    READMOD.GetStringData(S, ReadPt, TabDelim, LenStr, ErrorFlag, True)
                    If ErrorFlag <> 0 Then
                        Exit Do
                    End If
                    JctIndex = CommonNumbers.CInteger(LenStr, False)
                    If JctIndex > 0 Then
                        i = WORKMOD.JctIndexFromTag(JctIndex)
                        If i > 0 Then JctObj(i).TransientDataExtrapolated = True
                    End If
                Loop

        End Select
    End Sub


    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************

    Private Sub UpdateClosedLegPressures()
        ' LocalLegObjConverged holds one state per leg: -1 means the leg is not a candidate or is
        ' finished, 0 means neither end is set yet, and 1 or 2 names the end already set.
        ' JctFinished collects leg indices; each leg is added at most once, so NumSolverLegObjs
        ' slots are enough.
        Dim LocalLegObjConverged(), JctFinished() As Integer
        Dim LegObjUpdated, JctObjIndex, TotalLegsSolved, LegObjIndexTemp, i As Integer
        Dim LegObjIndex, StraightPipeIndex As Integer
        Dim SetLegFlag, LegSetFlag As Integer
        '------------------------------------------------------------------

        ReDim LocalLegObjConverged(NumSolverLegObjs)
        ReDim JctFinished(NumSolverLegObjs)

        'determine NodeObjs that are set unconditionally by known pressure legs ---
        '============================================================================
        For LegObjIndex = 1 To NumSolverLegObjs
            ' Only closed legs, topping legs and summed legs whose flow is exactly zero become
            ' candidates (0). Every other leg starts at -1 and is never visited.
            If SolverLegObj(LegObjIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
                LocalLegObjConverged(LegObjIndex) = 0
            ElseIf SolverLegObj(LegObjIndex).LegType = CLegObject.legtypeEnum.legtypeTopping Then
                LocalLegObjConverged(LegObjIndex) = 0
            ElseIf SolverLegObj(LegObjIndex).LegType = CLegObject.legtypeEnum.legtypeSummed And SolverLegObj(LegObjIndex).FlowLeg = 0.0# Then
                LocalLegObjConverged(LegObjIndex) = 0
            Else
                LocalLegObjConverged(LegObjIndex) = -1
            End If
            SolverLegObj(LegObjIndex).LegDoneStatus = 0
        Next LegObjIndex

        TotalLegsSolved = 0
        ' This is a fixed-point loop: setting one leg can give its junction a known pressure that
        ' the next pass uses, so passes repeat until one pass changes nothing. It ends because
        ' each update moves a leg forward, from 0 to one end and then to -1.
        LegObjUpdated = -1
        Do Until LegObjUpdated = 0
            LegObjUpdated = 0
            For LegObjIndex = 1 To NumSolverLegObjs
                If LocalLegObjConverged(LegObjIndex) <> -1 Then
                    For StraightPipeIndex = 1 To 2
                        ' End 1 is the leg's first junction and end 2 its last; later type checks
                        ' use the same numbering.
                        JctObjIndex = SolverLegObj(LegObjIndex).JctIndexAtEndPoint(StraightPipeIndex)
                        LegSetFlag = 0
                        SetLegFlag = 0
                        ' A junction may pass pressure if JctCanSetLegPressure allows it, if its
                        ' SolutionStatus is 0 (the value this loop writes when a junction passes
                        ' pressure), if it is type 16 with SpecialConditionSolver 0, or if any
                        ' other leg at it is at -1. For type 27 with SpecialConditionSolver 3 or
                        ' more, that other leg must also pass ThreeWayValveCanPassPressure.
                        If JctCanSetLegPressure(LegObjIndex, JctObjIndex) Then
                            SetLegFlag = -1
                        ElseIf JctObj(JctObjIndex).SolutionStatus = 0 Then
                            SetLegFlag = -1
                        ElseIf JctObj(JctObjIndex).JctType = 16 And JctObj(JctObjIndex).SpecialConditionSolver = 0 Then
                            SetLegFlag = -1
                        Else
                            For i = 1 To JctObj(JctObjIndex).NumLegsAtJct  'see if all other legs from this junction have been checked
                                LegObjIndexTemp = JctObj(JctObjIndex).LegsAtJct(i)
                                If LegObjIndex <> LegObjIndexTemp AndAlso LocalLegObjConverged(LegObjIndexTemp) = -1 Then
                                    If JctObj(JctObjIndex).JctType = 27 And JctObj(JctObjIndex).SpecialConditionSolver >= 3 Then
                                        If ThreeWayValveCanPassPressure(LegObjIndex, LegObjIndexTemp, JctObjIndex) Then
                                            SetLegFlag = -1
                                            Exit For
                                        End If
                                    Else
                                        SetLegFlag = -1
                                        Exit For
                                    End If
                                End If
                            Next i
                        End If

                        ' The type checks below can only clear SetLegFlag; their empty branches
                        ' deliberately keep it. With SpecialConditionSolver 1, it survives only
                        ' for type 16 with more than one pipe, or for type 3 using reference
                        ' pressure.
                        If JctObj(JctObjIndex).SpecialConditionSolver = 1 Then
                            If JctObj(JctObjIndex).JctType = 16 And JctObj(JctObjIndex).NumberOfPipes > 1 Then
                            ElseIf JctObj(JctObjIndex).JctType = 3 Then
                                If JctObj(JctObjIndex).JFlowKnown.UseReferencePressure Then
                                Else
                                    SetLegFlag = 0
                                End If
                            Else
                                SetLegFlag = 0
                            End If

                        ElseIf JctObj(JctObjIndex).JctType = 9 And Not JctIsPDCV(JctObjIndex) Then
                            If JctObj(JctObjIndex).ModelStatus = 6 Then
                            ElseIf JctObj(JctObjIndex).ModelStatus = 2 Then
                            ElseIf JctObj(JctObjIndex).ModelStatus = 3 Or JctObj(JctObjIndex).ModelStatus = 4 Then
                                If IsObjClosedByItself(COMPDATA.objtypesEnum.objtypeJct, JctObj(JctObjIndex).Number, JctObj(JctObjIndex).JctClosedBy) Then
                                    SetLegFlag = 0
                                Else
                                    If JctObj(JctObjIndex).JControlValve.FailureActionInletSolver = 0 Or JctObj(JctObjIndex).JControlValve.AlwaysControl Then
                                    Else
                                        SetLegFlag = 0
                                    End If
                                End If
                            Else
                                SetLegFlag = 0
                            End If
                        ElseIf JctObj(JctObjIndex).JctType = 17 Then

                            ' Type 17 keeps the flag only when SpecialConditionSolver is 2 or the
                            ' pump is submerged, and the model status is not 5.
                            If JctObj(JctObjIndex).SpecialConditionSolver <> 2 And Not IsSubmergedPump(JctObjIndex) Then
                                SetLegFlag = 0
                            ElseIf JctObj(JctObjIndex).ModelStatus = 5 Then
                                SetLegFlag = 0
                            End If
                        ElseIf JctObj(JctObjIndex).JctType = 27 Then
                            ' For type 27, the leg's pipe at this junction (its first pipe at end
                            ' 1, its last pipe at end 2) is compared with the junction's pipes 2
                            ' and 3. Pipe 2 is blocked when SpecialConditionSolver is 3 or 1, and
                            ' pipe 3 when it is 4 or 1.
                            If StraightPipeIndex = 1 Then
                                If SolverLegObj(LegObjIndex).PipeIndex(1) = JctObj(JctObjIndex).PipeIndex(2) And (JctObj(JctObjIndex).SpecialConditionSolver = 3 Or JctObj(JctObjIndex).SpecialConditionSolver = 1) Then
                                    SetLegFlag = 0
                                ElseIf SolverLegObj(LegObjIndex).PipeIndex(1) = JctObj(JctObjIndex).PipeIndex(3) And (JctObj(JctObjIndex).SpecialConditionSolver = 4 Or JctObj(JctObjIndex).SpecialConditionSolver = 1) Then
                                    SetLegFlag = 0
                                End If
                            Else
                                If SolverLegObj(LegObjIndex).LastPipeIndex(False) = JctObj(JctObjIndex).PipeIndex(2) And (JctObj(JctObjIndex).SpecialConditionSolver = 3 Or JctObj(JctObjIndex).SpecialConditionSolver = 1) Then
                                    SetLegFlag = 0
                                ElseIf SolverLegObj(LegObjIndex).LastPipeIndex(False) = JctObj(JctObjIndex).PipeIndex(3) And (JctObj(JctObjIndex).SpecialConditionSolver = 4 Or JctObj(JctObjIndex).SpecialConditionSolver = 1) Then
                                    SetLegFlag = 0
                                End If

                            End If

                        ElseIf JctObj(JctObjIndex).JctType = 21 Then
                            If JctObj(JctObjIndex).SpecialConditionSolver <> 2 Then
                                SetLegFlag = 0
                            End If
                        End If
                        ' SetLegFlag holds -1 or 0 and the comparison gives True (-1) or False
                        ' (0), so this bitwise And is nonzero only when both hold. The second test
                        ' stops the same end from being set twice.
                        If SetLegFlag And (LocalLegObjConverged(LegObjIndex) <> StraightPipeIndex) Then
                            JctObj(JctObjIndex).SolutionStatus = 0
                            SetLegPressures(LegObjIndex, JctObjIndex, StraightPipeIndex, LegSetFlag)
                            ' If the other end was set earlier, this call completes the leg.
                            ' Unless LegSetFlag came back set, the leg goes into JctFinished and
                            ' is marked done, and either way it is then retired.
                            If LocalLegObjConverged(LegObjIndex) > 0 Then 'passing pressure
                                If Not LegSetFlag Then
                                    TotalLegsSolved += 1
                                    JctFinished(TotalLegsSolved) = LegObjIndex
                                    SolverLegObj(LegObjIndex).LegDoneStatus = -1
                                End If
                                LegSetFlag = -1
                            Else
                                ' Recording which end was set lets a later pass complete the leg
                                ' only from the opposite end.
                                LocalLegObjConverged(LegObjIndex) = StraightPipeIndex   'StraightPipeIndex = 1 or 2
                            End If
                            LegObjUpdated = -1
                        End If

                        ' A retired leg is skipped by later passes and counts as processed for the
                        ' junctions it touches, which lets their remaining legs proceed.
                        If LegSetFlag Then
                            LocalLegObjConverged(LegObjIndex) = -1
                            Exit For
                        End If
                    Next StraightPipeIndex
                End If
            Next LegObjIndex
        Loop

        ' Candidates that are still open when the loop ends are also added to JctFinished, so
        ' SetIsolatedLegsToNoSolution_Arrow receives both completed legs and legs the loop could
        ' not complete.
        For LegObjIndex = 1 To NumSolverLegObjs
            If LocalLegObjConverged(LegObjIndex) <> -1 And SolverLegObj(LegObjIndex).LegDoneStatus <> -1 Then
                TotalLegsSolved += 1
                JctFinished(TotalLegsSolved) = LegObjIndex
            End If
        Next LegObjIndex
        If TotalLegsSolved > 0 Then
            SetIsolatedLegsToNoSolution_Arrow(TotalLegsSolved, JctFinished)
        End If

    End Sub

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************

    Private Sub UpdateDependentFlows()
        Dim LegObjIndex, TotalLegsSolved, LegObjIndexTemp, EndPt, LegObjIndexInner, LegObjIndexAtJct As Integer
        Dim SignLegObjIndexInner As Integer
        Dim SumFlow As Double
        Dim Sign1 As Integer
        Dim AllFlowPositive As Boolean
        Dim Update As Boolean
        '----------------------------------------------------------------------

        TotalLegsSolved = 0
        ' Dependent legs of all three kinds start pending (0) and every other leg counts as known
        ' (-1). TotalLegsSolved only flags whether any dependent leg exists, so a network without
        ' one returns at once.
        For LegObjIndex = 1 To NumSolverLegObjs
            Select Case SolverLegObj(LegObjIndex).LegType
                Case CLegObject.legtypeEnum.legtypeDependent, CLegObject.legtypeEnum.legtypeDependentIndirect, CLegObject.legtypeEnum.legtypeDependentDirect
                    SolverLegObj(LegObjIndex).LegDoneStatus = 0
                    TotalLegsSolved = -1
                Case Else
                    SolverLegObj(LegObjIndex).LegDoneStatus = -1
            End Select
        Next LegObjIndex
        If Not TotalLegsSolved Then
            Exit Sub
        End If

        Update = True
        ' First pass group: each Dependent or DependentDirect leg copies the flow of the other leg
        ' at a PRV or control-discharge-pressure pump at its last junction, or at a PSV or
        ' control-suction-pressure pump at its first junction. Passes repeat while any flow is
        ' copied, so chains of direct legs resolve one link per pass.
        Do Until Not Update
            Update = False
            For LegObjIndex = 1 To NumSolverLegObjs
                With SolverLegObj(LegObjIndex)
                    If (.LegType = CLegObject.legtypeEnum.legtypeDependent Or .LegType = CLegObject.legtypeEnum.legtypeDependentDirect) And .LegDoneStatus = 0 Then
                        'Get Leg Obj
                        If JctIsPRV(.LastJctIndex) Then
                            ' The other leg is taken as LegsAtJct(1), or LegsAtJct(2) when slot 1
                            ' is this leg, so only the first two legs at such a junction are
                            ' considered.
                            LegObjIndexAtJct = JctObj(.LastJctIndex).LegsAtJct(1)
                            If LegObjIndexAtJct = LegObjIndex Then
                                LegObjIndexAtJct = JctObj(.LastJctIndex).LegsAtJct(2)
                            End If
                        ElseIf JctIsPSV(.FirstJctIndex) Then
                            LegObjIndexAtJct = JctObj(.FirstJctIndex).LegsAtJct(1)
                            If LegObjIndexAtJct = LegObjIndex Then
                                LegObjIndexAtJct = JctObj(.FirstJctIndex).LegsAtJct(2)
                            End If
                        ElseIf JctIsControlDischargePressurePump(.LastJctIndex) Then
                            LegObjIndexAtJct = JctObj(.LastJctIndex).LegsAtJct(1)
                            If LegObjIndexAtJct = LegObjIndex Then
                                LegObjIndexAtJct = JctObj(.LastJctIndex).LegsAtJct(2)
                            End If

                        ElseIf JctIsControlSuctionPressurePump(.FirstJctIndex) Then
                            LegObjIndexAtJct = JctObj(.FirstJctIndex).LegsAtJct(1)
                            If LegObjIndexAtJct = LegObjIndex Then
                                LegObjIndexAtJct = JctObj(.FirstJctIndex).LegsAtJct(2)
                            End If
                        Else
                            LegObjIndexAtJct = 0
                        End If
                        If LegObjIndexAtJct > 0 Then
                            ' A DependentDirect source must itself be done before its flow is
                            ' copied. Example: if leg 5 follows a PRV whose other leg 3 is
                            ' variable, leg 5 takes leg 3's FlowLeg on the first pass.
                            If (SolverLegObj(LegObjIndexAtJct).LegType <> CLegObject.legtypeEnum.legtypeDependentDirect) Or (SolverLegObj(LegObjIndexAtJct).LegType = CLegObject.legtypeEnum.legtypeDependentDirect And SolverLegObj(LegObjIndexAtJct).LegDoneStatus = -1) Then
                                .FlowLeg = SolverLegObj(LegObjIndexAtJct).FlowLeg
                                .LegDoneStatus = -1
                                Update = True
                            End If
                        End If
                    End If
                End With
            Next LegObjIndex
        Loop

        Update = True
        ' Second pass group: each DependentIndirect leg gets its flow from a mass balance at one
        ' of its end junctions. Passes repeat while any leg is solved.
        Do Until Not Update
            Update = False
            For LegObjIndex = 1 To NumSolverLegObjs
                With SolverLegObj(LegObjIndex)
                    If (.LegType = CLegObject.legtypeEnum.legtypeDependentIndirect) And (.LegDoneStatus = 0) Then
                        For EndPt = 1 To 2
                            LegObjIndexTemp = .JctIndexAtEndPoint(EndPt)
                            AllFlowPositive = True
                            With JctObj(LegObjIndexTemp)
                                ' Junctions of type 16 or 26 with SpecialCondition 0, and
                                ' junctions of type 2 or 4, are never used for this balance.
                                If .JctType = 16 And .SpecialCondition = 0 Then
                                    AllFlowPositive = False
                                ElseIf .JctType = 2 Then
                                    AllFlowPositive = False
                                ElseIf .JctType = 4 Then
                                    AllFlowPositive = False
                                ElseIf .JctType = 26 And .SpecialCondition = 0 Then
                                    AllFlowPositive = False
                                End If
                            End With
                            If AllFlowPositive Then
                                ' Here LegObjIndexTemp holds a junction index. A type 1 junction
                                ' with a nonzero FlowJct starts the sum with that flow.
                                If JctObj(LegObjIndexTemp).JctType = 1 And JctObj(LegObjIndexTemp).FlowJct <> 0.0# Then
                                    SumFlow = JctObj(LegObjIndexTemp).FlowJct
                                Else
                                    SumFlow = 0.0#
                                End If
                                Sign1 = 1
                                ' This leg supplies only Sign1, which stays 1 if the leg is not
                                ' found at the junction. Every other leg must be done, of a type
                                ' at or above legtypeDependent and not Topping, and the junction
                                ' must not be a PRV or PSV and must have PumpCtrlState of 4 or
                                ' less; otherwise this end is abandoned.
                                For LegObjIndexInner = 1 To JctObj(LegObjIndexTemp).NumLegsAtJct
                                    SignLegObjIndexInner = JctObj(LegObjIndexTemp).LegsAtJct(LegObjIndexInner)
                                    If LegObjIndex = SignLegObjIndexInner Then
                                        Sign1 = System.Math.Sign(JctObj(LegObjIndexTemp).LegsAtJctSigned(LegObjIndexInner))
                                    ElseIf SolverLegObj(SignLegObjIndexInner).LegDoneStatus = -1 Then  'for indirectly dependent legs, all connected legs must be done
                                        If SolverLegObj(SignLegObjIndexInner).LegType >= CLegObject.legtypeEnum.legtypeDependent And SolverLegObj(SignLegObjIndexInner).LegType <> CLegObject.legtypeEnum.legtypeTopping And (Not JctIsPRV(LegObjIndexTemp) And Not JctIsPSV(LegObjIndexTemp) And PumpCtrlState(LegObjIndexTemp) <= 4) Then
                                            SumFlow = SumFlow + SolverLegObj(SignLegObjIndexInner).FlowLeg * System.Math.Sign(JctObj(LegObjIndexTemp).LegsAtJctSigned(LegObjIndexInner))
                                        Else
                                            AllFlowPositive = False
                                            Exit For
                                        End If
                                    Else 'not done
                                        AllFlowPositive = False
                                        Exit For
                                    End If
                                Next LegObjIndexInner
                                If AllFlowPositive Then
                                    ' Choosing -Sign1 makes the signed sum at the junction zero.
                                    ' Example: FlowJct 0, leg signs +1 and -1 with flows 2.0 and
                                    ' 0.5 give SumFlow 1.5; with this leg's sign -1 its flow is
                                    ' 1.5, and 2.0 - 0.5 - 1.5 = 0. Once one end succeeds, the
                                    ' other end is not tried.
                                    .FlowLeg = SumFlow * -Sign1
                                    .LegDoneStatus = -1
                                    Update = True
                                    Exit For
                                End If
                            End If
                        Next EndPt
                    End If
                End With
            Next LegObjIndex
        Loop

    End Sub

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************

    Private Sub UpdateFlow(ByRef FlowConvergenceFlag As Boolean, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True, Optional ByRef ShowFormIterateMessages As Boolean = False, Optional ByRef RunSolverFlag As runsolverEnum = runsolverEnum.runsolverNewRun)

        Dim ABSResMaxVal As Single
        Dim AllConvergedByAbsFlag, AllConvergedByRelFlag As Boolean
        Dim LegObjIndex As Integer
        Dim FlowMaxRelInt As Integer
        Dim ResRelMaxVal As Single
        ' OldFlow is sized 0..NumSolverLegObjs with slot 0 unused; it keeps the previous
        ' iteration's flows for relaxation and the convergence tests.
        Dim OldFlow(NumSolverLegObjs) As Double
        Dim FlowChoked, ValveRangeLimited As Boolean
        Dim ResAbs As Double
        Dim FlowAbsMaxInt As Integer
        '---------------------------------------------------------------------------------------

        AllConvergedByAbsFlag = True
        AllConvergedByRelFlag = True
        FlowConvergenceFlag = False
        FlowChoked = False
        ABSResMaxVal = 0
        For LegObjIndex = 1 To NumSolverLegObjs
            SolverLegObj(LegObjIndex).LegDoneStatus = 0
            OldFlow(LegObjIndex) = SolverLegObj(LegObjIndex).FlowLeg ' save current flows
        Next LegObjIndex
        ' If the compressor or control valve update hits a range limit, summed leg types, known
        ' flows and flow groups are remapped and dependent flows refilled before any leg is
        ' recomputed.
        UpdateCompressorAndControlValveVolFlows(ValveRangeLimited)
        If ValveRangeLimited Then
            SetSummedLegTypesToVariable() 'added 102
            MapKnownFlows(False)
            MapFlowGroups() 'to switch the leg types - named "KnownLegsAtGroupObjsContinuousState" after 7-1-05
            UpdateDependentFlows() 'sets all dependent flows that only depend on variable flows
        End If

        For LegObjIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegObjIndex)
                ' As read after this call, ResAbs holds the leg's new flow and FlowChoked may be
                ' set.
                CalcFlow_Arrow(LegObjIndex, ResAbs, FlowChoked)
                ' Legs not choked and with a nonzero result are blended:
                ' (1-FlowRelax)*(Old-Res)+Res equals FlowRelax*Res+(1-FlowRelax)*Old. Example: Old
                ' 10, Res 6, FlowRelax 0.5 give 8. Dependent-or-higher types take the raw result,
                ' and closed-or-higher types with a zero result get 0.
                If .LegType >= CLegObject.legtypeEnum.legtypeDependent Then
                    .FlowLeg = ResAbs
                ElseIf ResAbs <> 0.0# And .ChokeStatus <= CLegObject.ChokeStatusEnum.NotChoked Then  'soft transfer to new leg flow based on solved energy
                    .FlowLeg = (1.0# - FlowRelax) * (OldFlow(LegObjIndex) - ResAbs) + ResAbs
                ElseIf .LegType >= CLegObject.legtypeEnum.legtypeClosed Then
                    .FlowLeg = 0.0#  'final answer - no flow for closed legs  - flow is stored in .FlowLeg
                Else
                    .FlowLeg = ResAbs
                End If

                'check if valve is choked
                ValveRangeLimited = False
                ' The choke check runs on the relaxed flow with 0.99 as its argument. When it
                ' limits the flow, the blend is redone only if old and limited flows share a sign.
                ' Example: Old 5 and limited -2 give -2 directly, with no blend across zero.
                ResAbs = .FlowLeg
                CheckChokedFlow(LegObjIndex, ResAbs, ValveRangeLimited, 0.99)
                If ValveRangeLimited Then
                    FlowChoked = True
                    UpdateTimer()
                    If ResAbs <> 0.0# And .ChokeStatus <= CLegObject.ChokeStatusEnum.NotChoked Then  'soft transfer to new leg flow based on solved energy
                        If ResAbs * .FlowLeg >= 0.0# Then 'same sign
                            .FlowLeg = (1.0# - FlowRelax) * (OldFlow(LegObjIndex) - ResAbs) + ResAbs
                        Else
                            .FlowLeg = ResAbs
                        End If
                    ElseIf .LegType = CLegObject.legtypeEnum.legtypeClosed Then
                        .FlowLeg = 0.0#  'final answer - no flow for closed legs  - flow is stored in .FlowLeg
                    Else
                        .FlowLeg = ResAbs
                    End If
                ' A leg already at CalculatedChoked or higher takes the checked value even when
                ' this check did not limit it.
                ElseIf .ChokeStatus >= CLegObject.ChokeStatusEnum.CalculatedChoked Then
                    .FlowLeg = ResAbs
                End If

                ' Flows smaller in size than FlowRateMinAllowed are raised to it with their sign
                ' kept, and an exact zero becomes positive.
                If System.Math.Abs(.FlowLeg) < FlowRateMinAllowed Then
                    If .FlowLeg >= 0.0# Then
                        .FlowLeg = FlowRateMinAllowed
                    Else
                        .FlowLeg = -FlowRateMinAllowed
                    End If
                End If
                If System.Math.Abs(.FlowLeg - OldFlow(LegObjIndex)) > AbsFlowTolerance Then AllConvergedByAbsFlag = False

                ' The relative test divides by the old flow only when it is nonzero; otherwise the
                ' plain change is compared with RelFlowTolerance.
                If System.Math.Abs(OldFlow(LegObjIndex)) > 0.0# Then
                    If System.Math.Abs((.FlowLeg - OldFlow(LegObjIndex)) / OldFlow(LegObjIndex)) > RelFlowTolerance Then
                        AllConvergedByRelFlag = False
                    End If
                ElseIf System.Math.Abs(.FlowLeg - OldFlow(LegObjIndex)) > RelFlowTolerance Then
                    AllConvergedByRelFlag = False
                End If

                ' Both maxima start at 0 and use >=, so ties go to the later leg, and the first
                ' leg always sets both indices whenever there is at least one leg.
                If System.Math.Abs(.FlowLeg - OldFlow(LegObjIndex)) >= ABSResMaxVal Then
                    ABSResMaxVal = System.Math.Abs(.FlowLeg - OldFlow(LegObjIndex))
                    FlowAbsMaxInt = LegObjIndex
                End If

                If System.Math.Abs(OldFlow(LegObjIndex)) > 0.0# Then
                    If System.Math.Abs((.FlowLeg - OldFlow(LegObjIndex)) / OldFlow(LegObjIndex)) >= ResRelMaxVal Then
                        ResRelMaxVal = System.Math.Abs((.FlowLeg - OldFlow(LegObjIndex)) / OldFlow(LegObjIndex))
                        FlowMaxRelInt = LegObjIndex
                    End If
                ElseIf System.Math.Abs(.FlowLeg - OldFlow(LegObjIndex)) >= ResRelMaxVal Then
                    ResRelMaxVal = System.Math.Abs(.FlowLeg - OldFlow(LegObjIndex))
                    FlowMaxRelInt = LegObjIndex
                End If

                ' Cancelling returns mid-sweep with FlowConvergenceFlag still False and only some
                ' legs updated.
                If CancelSolver() Then
                    Exit Sub
                End If
                UpdateFormIterateTime()
            End With
        Next LegObjIndex

        ' FlowType 0 tests the absolute change, 1 the relative change, 2 accepts either and 3
        ' needs both; any other value leaves the flag False.
        Select Case COMPDATA.SolutionData.FlowType
            Case 0
                FlowConvergenceFlag = AllConvergedByAbsFlag
            Case 1
                FlowConvergenceFlag = AllConvergedByRelFlag
            Case 2
                If AllConvergedByAbsFlag Or AllConvergedByRelFlag Then FlowConvergenceFlag = True
            Case 3
                If AllConvergedByAbsFlag And AllConvergedByRelFlag Then FlowConvergenceFlag = True
        End Select

        ' Any choke limit during the sweep forces at least one more iteration.
        If FlowChoked Then
            FlowConvergenceFlag = False
        End If
        ' Dependent flows are rebuilt from the new variable flows. Choked dependents are updated
        ' both before and after the flows are handed to pipes.
        UpdateDependentFlows()
        UpdateDependentChokedFlows() '9-29

        TransferLegFlowToPipe(0)
        UpdateDependentChokedFlows() '9-29

        ' Only the absolute maximum is scaled by Flow_Tol_Factor_Abs; the progress check, the form
        ' and the history all receive the scaled value.
        ABSResMaxVal = ABSResMaxVal * Flow_Tol_Factor_Abs
        CheckFlowSolutionProgress(ABSResMaxVal, ResRelMaxVal, ShowFormIterateMessages)

        If COMPDATA.SolutionData.ConcentrationBalance Then UpdateDynamicMixtureFlags()
        'Save history and possibly print message
        If UpdateIterations Then
            With FORMIterate
                ' The pressure, thermal and concentration residuals are read back from the form's
                ' own text boxes, so only the flow values change; the flow count shown is the run
                ' total plus this stage's iterations.
                UpdateFormIterate(TotalPIterations, TotalTHIterations, TotalFlowIterations + FlowIterations, TotalCIterations, CommonNumbers.CSingle(.TXT_P_Out_Abs.Text, False, False), CommonNumbers.CSingle(.TXT_TH_Out_Abs.Text, False, False), ABSResMaxVal, CommonNumbers.CSingle(.TXT_Concentration_Out_Abs.Text, False, False), CommonNumbers.CSingle(.TXT_P_Out_Rel.Text, False, False), CommonNumbers.CSingle(.TXT_TH_Out_Rel.Text, False, False), ResRelMaxVal, CommonNumbers.CSingle(.TXT_Concentration_Out_Rel.Text, False, False))
            End With
            If CancelSolver() = True Then
                Exit Sub
            End If

            If COMPDATA.SolutionData.KeepHistory = 1 Then
                ' History is a ring of 10000 slots: after slot 10000 writing restarts at slot 1
                ' over the oldest entry. At slot 1 the local P and TH values are left as that slot
                ' already held them.
                HistoryNumber += 1
                If HistoryNumber > 10000 Then HistoryNumber = 1
                With History(HistoryNumber)
                    .HType = "F"
                    .Flow_Total = TotalFlowIterations + FlowIterations
                    .P_Total = TotalPIterations
                    .TH_Total = TotalTHIterations
                    .C_Total = TotalCIterations
                    If HistoryNumber > 1 Then
                        .P_Local = History(HistoryNumber - 1).P_Local
                        .TH_Local = History(HistoryNumber - 1).TH_Local
                    End If
                    .MaxResAbs = ABSResMaxVal
                    .MaxResRel = ResRelMaxVal
                    ' Flow residuals belong to legs, so no junction is named (-1), and the first
                    ' pipe of each leg with the largest change is recorded instead.
                    .MaxJctAbs = -1
                    .MaxJctRel = -1
                    .MaxPipeAbs = PipeObj(SolverLegObj(FlowAbsMaxInt).PipeIndex(1)).Number
                    .MaxPipeRel = PipeObj(SolverLegObj(FlowMaxRelInt).PipeIndex(1)).Number
                End With
            End If

        End If
    End Sub

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    Public Sub UpdateFormIterate(ByRef P_Iter As Integer, ByRef TH_Iter As Integer, ByRef Q_Iter As Integer, ByRef C_Iter As Integer, ByVal Max_P_Out_Abs As Single, ByVal Max_TH_Out_Abs As Single, ByVal Max_Q_Out_Abs As Single, ByRef Max_C_Out_Abs As Single, ByVal Max_P_Out_Rel As Single, ByVal Max_TH_Out_Rel As Single, ByVal Max_Q_Out_Rel As Single, ByRef Max_C_Out_Rel As Single)
        Dim DisplayTime As Single

        ' LastDisplayTime stores the elapsed time shown here.
        DisplayTime = CurrentRunTime(StartTime)
        LastDisplayTime = DisplayTime

        With FORMIterate

            .TXT_Time.Text = TimeDisplay(DisplayTime, False, False, 2, -1)

            ' Pressure fields are always written. Flow, heat and concentration fields are written
            ' only when their balance is active, and heat also requires that heat transfer is
            ' modeled. "0.000E+00" shows 0.00123 as 1.230E-03.
            If COMPDATA.SolutionData.FlowBalance Then
                .TXT_Q_Out_Rel.Text = VB6.Format(Max_Q_Out_Rel, "0.000E+00")
                .TXT_Q_Out_Abs.Text = VB6.Format(Max_Q_Out_Abs, "0.000E+00")
                .TXT_Q_Iter.Text = ToSTR(Q_Iter)
            End If

            .TXT_P_Out_Rel.Text = VB6.Format(Max_P_Out_Rel, "0.000E+00")
            .TXT_P_Out_Abs.Text = VB6.Format(Max_P_Out_Abs, "0.000E+00")
            .TXT_P_Iter.Text = ToSTR(P_Iter)
            If COMPDATA.SolutionData.EnergyBalance And IsHeatTransferModeled() Then
                .TXT_TH_Out_Rel.Text = VB6.Format(Max_TH_Out_Rel, "0.000E+00")
                .TXT_TH_Out_Abs.Text = VB6.Format(Max_TH_Out_Abs, "0.000E+00")
                .TXT_TH_Iter.Text = ToSTR(TH_Iter)
            End If

            If COMPDATA.SolutionData.ConcentrationBalance Then
                .TXT_Concentration_Out_Rel.Text = Format(Max_C_Out_Rel, "0.000E+00")
                .TXT_Concentration_Out_Abs.Text = Format(Max_C_Out_Abs, "0.000E+00")
                .TXT_Concentration_Iter.Text = ToSTR(C_Iter)
            End If

        End With

        System.Windows.Forms.Application.DoEvents() 'display times, etc. If not, windows hangs for large models during inits. and long solves
    End Sub


End Module
