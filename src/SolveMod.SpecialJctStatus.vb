' Scans every junction once per solver pass and updates the state of junctions whose behaviour
' depends on the last solution: control valves (PRV, PSV and FCV kinds under junction type 9),
' relief valves, check valves and pressure-controlling pumps. For each junction it first picks the
' start and end legs. It then branches on junction type, calling the matching state-change test
' and rewriting ModelStatus, the junction state, SpecialConditionSolver and the valve failure
' fields when a change is found. Every change clears a shared DoEquations flag. Some changes also
' append user messages to SpecialValveChange or the junction's transient message list. After the
' loop, closed-leg pressures are refreshed once if a PRV or PSV failed on a closed leg, and the
' flag is returned.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module SolveMod
	
	
	'Declarations
	' -------------------------------------------------------------------------
	' Marker for Solver code (MODULES 50 thru 59)
	'
	'
	
	
	Private Function SpecialJctStatus(ByRef RunSolverFlag As runsolverEnum, Optional ByRef CurrentTimeStep As Integer = -1) As Boolean
		
		'Update the status of junctions that have special conditions.
		'These conditions include the following
		'  e.g. IF MAX mode and Model TANK
		
		'Returns TRUE if should redo the equations; FALSE if done.
		
		Dim Time As Single
		Dim IPipe As Integer
		Dim IJct As Integer
		' This local starts at 0 on each call and is assigned only on a new run or at transient
		' step 0. On every other call it stays 0, and the "= 0" tests below then let every control
		' valve, relief valve, check valve and pump take part. When a weakest valve is found, only
		' that one junction is examined among the control valves, and the relief, check and pump
		' branches are skipped.
		Dim WeakestControlValveIndex As Integer

		Dim StartLeg, EndLeg As Integer
		Dim LegNum As Integer
		Dim HtExit As Single
		' Reset to 0 before each valve branch, so a value left over from an earlier junction
		' cannot steer the fail-closed or fail-open choice. It is compared against 1 and 2 after
		' ControlValveStateChange runs.
		Dim FailedFlag As Integer
		Dim FailedCause As CVFailedCause
		' Set only in the PRV and PSV branches when the valve's end leg is closed and an inlet
		' failure action is applied. It decides whether UpdateClosedLegPressures runs once after
		' the loop.
		Dim CV_PSV_FCV As Boolean
		' Starts True and is set to False by every branch that changes a junction. The function
		' therefore returns True only when the whole scan changed nothing.
		Dim DoEquations As Boolean
        ' Counts the junctions appended to ClosedContValveList in this call. The list is grown by
        ' ReDim Preserve one slot at a time and filled from index 1, so index 0 is left unused.
        Dim NumClosedContValves As Integer
		Dim ClosedContValveList() As Integer
		
		'Start of SpecialJctStatus Program
		
		DoEquations = True
		
		' Converts the step index to an absolute time for event messages. For example, step 3 with
		' DeltaTime 0.5 and a start time of 10 gives 11.5. With the default step of -1, the time
		' is one DeltaTime before the start.
		Time = CurrentTimeStep * DeltaTime + COMPDATA.TransientControl.StartTimeSeconds

        'Currently still some kinks in Optimization XTS. Don't look at any valve status changes.
        If FORMMDI.APS_ANS_SizingMode > 1 And Optimization.OptimizationData.OptimizeLevel >= 4 Then
            ' In sizing mode above 1 with optimize level 4 or more, the function returns False at
            ' once. No junction is touched and no closed-leg update happens.
            Return False
        End If

        'This is just done once as the status of control valves goes from closed to failed closed
        If RunSolverFlag = runsolverEnum.runsolverNewRun OrElse RunSolverFlag = runsolverEnum.RunSolverTransient AndAlso CurrentTimeStep = 0 Then 'determine the weakest control valve
            ' AndAlso binds tighter than OrElse, so this runs on any new run, or on a transient
            ' run at step 0 only.
            WeakestControlValveIndex = WeakestControlValve()
        End If

        CV_PSV_FCV = False

		' Junctions are visited in index order from 1 through MaxJctIndex inclusive. Any junction
		' whose SpecialCondition is 5 is skipped entirely.
		For IJct = 1 To MaxJctIndex
            If JctObj(IJct).SpecialCondition <> 5 Then
                'Since we are now calling the check for all time steps we are going to get into alot of trouble with junctions controlling DP or junctions that are collection points. Since they probably don't need the dp checks just ignore them.

                FailedFlag = 0
                'NOTE: for PRV Closed does not mean zero flow. If in the normal direction,
                '   there is some leakage through the PRV. Thus we need BOTH the junction
                '   status and the CONTROL VALVE STATUS

                'Determine the leg with the junction and the other leg
                With JctObj(IJct)
                    ' A junction with one leg uses that leg as both start and end. The closed-leg
                    ' test below then looks at the junction's own leg.
                    If .NumLegsAtJct = 1 Then
                        StartLeg = .JctInWhichLeg

                        EndLeg = StartLeg
                    Else
                        ' The leg with a positive signed entry becomes StartLeg, and the other
                        ' becomes EndLeg. For example, signed entries (-4, 7) make StartLeg =
                        ' LegsAtJct(2) and EndLeg = LegsAtJct(1).
                        If .LegsAtJctSigned(1) > 0 Then
                            StartLeg = .LegsAtJct(1)
                            EndLeg = .LegsAtJct(2)
                        ElseIf .LegsAtJctSigned(2) > 0 Then
                            StartLeg = .LegsAtJct(2)
                            EndLeg = .LegsAtJct(1)
                        Else
                            ' Neither signed entry is positive, so the junction's own leg serves
                            ' as both start and end, as in the single-leg case.
                            StartLeg = .JctInWhichLeg 'this an error but we don't want to exit - we will repair later in the code
                            EndLeg = StartLeg
                        End If
                    End If
                    ' LegNum is read later only by the pump branch, which takes the start leg's
                    ' flow for CompressorDP.
                    LegNum = StartLeg
                End With

                ' Junction type 9 is tested as PRV, then PSV, then FCV. Each test also requires
                ' that no weakest valve was chosen or that this junction is the weakest one. A
                ' type 9 junction that fails all three tests falls to the regain-control check at
                ' the end.
                If JctObj(IJct).JctType = 9 Then
                    With JctObj(IJct)
                        ' The PRV path has two parts. If the end leg is closed while the valve
                        ' state is 0, the valve is failed immediately. Otherwise
                        ' ControlValveStateChange decides whether control was lost, and failing
                        ' that, ControlValveXTSRegainControl decides whether control was regained.
                        If JctIsPRV(IJct) And (WeakestControlValveIndex = IJct Or WeakestControlValveIndex = 0) Then
                            FailedFlag = 0
                            ' The end leg is closed and ValveState is 0, so the valve cannot
                            ' regulate and is forced into a failure state without calling
                            ' ControlValveStateChange.
                            If SolverLegObj(EndLeg).LegType = CLegObject.legtypeEnum.legtypeClosed And .JControlValve.ValveState = 0 Then
                                ' In a steady run, a junction already at ModelStatus above 2 only
                                ' has its status recomputed from JctClosedBy. DoEquations, the
                                ' list and SolverFailureState are left unchanged.
                                If .ModelStatus > 2 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                    .ModelStatus = GetStatusFromClosedBy(.JctClosedBy)
                                Else

                                    ' An always-controlling valve is marked inadequate with status
                                    ' 11, but DoEquations is not cleared and the junction is not
                                    ' listed. This change alone does not make the function return
                                    ' False.
                                    If .JControlValve.AlwaysControl Then
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 11
                                        .SpecialConditionSolver = 2
                                    Else
                                        ' The inlet failure action picks the outcome: 1 closes the
                                        ' valve (status 5), and 0 marks it inadequate (status 6).
                                        ' Any other value changes no state here, although
                                        ' SolverFailureState is still set to 1 below.
                                        If .JControlValve.FailureActionInletSolver = 1 Then 'CLOSE
                                            .PutJctState(jctstatusEnum.jctstatusClosed)
                                            .ModelStatus = 5
                                            .SpecialConditionSolver = 1
                                            ' Flags that a closed-leg failure happened, so
                                            ' UpdateClosedLegPressures runs after the loop.
                                            CV_PSV_FCV = True
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ' ReDim Preserve keeps the earlier entries. For
                                            ' example, the first append makes the array bounds 0
                                            ' to 1 and stores the junction at index 1.
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                        ElseIf .JControlValve.FailureActionInletSolver = 0 Then 'FAIL OPEN
                                            .PutJctState(jctstatusEnum.jctstatusInadequate)
                                            .ModelStatus = 6
                                            .SpecialConditionSolver = 2
                                            CV_PSV_FCV = True
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                        End If
                                    End If
                                    ' Records failure state 1 for every closed-leg failure that is
                                    ' not the steady ModelStatus > 2 case, including
                                    ' always-controlling valves.
                                    .JControlValve.SolverFailureState = 1
                                End If

                            Else
                                ' The final argument is passed as 0. FailedFlag and FailedCause
                                ' are read after this call to choose the action and the message.
                                If ControlValveStateChange(IJct, FailedFlag, FailedCause, 0) Then
                                    'Detected a change of state.

                                    If JctObj(IJct).JControlValve.AlwaysControl Then
                                        .ModelStatus = 11
                                        ' A transient message is added only in XTS transient runs,
                                        ' and only when the cause differs from the stored failure
                                        ' state. A valve that keeps failing for the same cause is
                                        ' reported once.
                                        If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                            .AddTransientMessage(BuildEventMessage(IJct, Time, "failed (pressure was added to achieve control pressure)"), Time)
                                        End If
                                    Else
                                        ' And binds tighter than Or, so this reads as (FailedFlag
                                        ' 2 with outlet action 1) or (FailedFlag 1 with inlet
                                        ' action 1), together with ValveState 0. For example,
                                        ' FailedFlag 2 with outlet action 1 closes the valve even
                                        ' if the inlet action is 0.
                                        If (FailedFlag = 2 And .JControlValve.FailureActionOutletSolver = 1 Or FailedFlag = 1 And .JControlValve.FailureActionInletSolver = 1) And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusClosed)
                                            .ModelStatus = 5
                                            .SpecialConditionSolver = 1
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                            ' The message uses the same rule as above: it is added
                                            ' only in XTS transient runs and only for a new
                                            ' failure cause.
                                            If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                .AddTransientMessage(BuildEventMessage(IJct, Time, "lost control and failed closed"), Time)
                                            End If
                                        ElseIf (FailedFlag = 2 And .JControlValve.FailureActionOutletSolver = 0 Or FailedFlag = 1 And .JControlValve.FailureActionInletSolver = 0) And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusInadequate)
                                            .ModelStatus = 6
                                            .SpecialConditionSolver = 2
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                            If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                'Must have switched to inadequate in a transient - let the user know
                                                .AddTransientMessage(BuildEventMessage(IJct, Time, "lost control and failed open"), Time)
                                            End If
                                        End If
                                    End If
                                    ' Storing the cause here suppresses a repeated message when
                                    ' the same cause is detected on later passes.
                                    .JControlValve.SolverFailureState = FailedCause

                                Else
                                    'See if control valve can regain control
                                    If ControlValveXTSRegainControl(IJct, Time) Then
                                        ' Control is regained: the junction returns to open with
                                        ' status 0, and its failure fields are cleared. This
                                        ' message is added in any analysis type, not only XTS.
                                        .PutJctState(jctstatusEnum.jctstatusOpen)
                                        .ModelStatus = 0
                                        .SpecialConditionSolver = 0
                                        DoEquations = False
                                        .JControlValve.SolverFailureState = 0
                                        .AddTransientMessage(BuildEventMessage(IJct, Time, "regained control"), Time)
                                    End If
                                End If
                            End If

                        ElseIf JctIsPSV(IJct) And (WeakestControlValveIndex = IJct Or WeakestControlValveIndex = 0) Then
                            'This is supposed to be a PSV junction.
                            'the system is not in position to calculate how much to open.
                            FailedFlag = 0
                            ' The PSV path mirrors the PRV path step for step, including the
                            ' closed-leg failure that sets CV_PSV_FCV.
                            If SolverLegObj(EndLeg).LegType = CLegObject.legtypeEnum.legtypeClosed And .JControlValve.ValveState = 0 Then
                                If .ModelStatus > 2 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                    .ModelStatus = GetStatusFromClosedBy(.JctClosedBy)
                                Else
                                    ' As for the PRV, the always-controlling case changes status
                                    ' to 11 without clearing DoEquations or listing the junction.
                                    If .JControlValve.AlwaysControl Then
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 11
                                        .SpecialConditionSolver = 2
                                    Else
                                        If .JControlValve.FailureActionInletSolver = 1 Then
                                            .PutJctState(jctstatusEnum.jctstatusClosed)
                                            .ModelStatus = 5
                                            .SpecialConditionSolver = 1
                                            CV_PSV_FCV = True
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                        ElseIf .JControlValve.FailureActionInletSolver = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusInadequate)
                                            .ModelStatus = 6
                                            .SpecialConditionSolver = 2
                                            CV_PSV_FCV = True
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                        End If
                                    End If
                                    ' Failure state 1 is recorded for each closed-leg failure
                                    ' outside the steady ModelStatus > 2 case.
                                    .JControlValve.SolverFailureState = 1
                                End If

                            Else
                                ' Same state-change test as the PRV. The outcome again depends on
                                ' FailedFlag together with the inlet and outlet failure actions.
                                If ControlValveStateChange(IJct, FailedFlag, FailedCause, 0) Then
                                    'Detected a change of state.

                                    If JctObj(IJct).JControlValve.AlwaysControl Then
                                        .ModelStatus = 11
                                        If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                            .AddTransientMessage(BuildEventMessage(IJct, Time, "failed (pressure was added to achieve control pressure)"), Time)
                                        End If
                                    Else
                                        ' The same precedence applies as in the PRV test:
                                        ' FailedFlag 2 uses the outlet action, and FailedFlag 1
                                        ' uses the inlet action.
                                        If (FailedFlag = 2 And .JControlValve.FailureActionOutletSolver = 1 Or FailedFlag = 1 And .JControlValve.FailureActionInletSolver = 1) And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusClosed)
                                            .ModelStatus = 5
                                            .SpecialConditionSolver = 1

                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                            If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                .AddTransientMessage(BuildEventMessage(IJct, Time, "lost control and failed closed"), Time)
                                            End If
                                        ElseIf (FailedFlag = 2 And .JControlValve.FailureActionOutletSolver = 0 Or FailedFlag = 1 And .JControlValve.FailureActionInletSolver = 0) And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusInadequate)
                                            .ModelStatus = 6
                                            .SpecialConditionSolver = 2

                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                            If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                .AddTransientMessage(BuildEventMessage(IJct, Time, "lost control and failed open"), Time)
                                            End If
                                        End If
                                    End If
                                    ' Saving FailedCause keeps later passes from repeating the
                                    ' same XTS message.
                                    .JControlValve.SolverFailureState = FailedCause

                                Else
                                    'See if control valve can regain control
                                    If ControlValveXTSRegainControl(IJct, Time) Then
                                        ' Regaining control reopens the junction, resets status,
                                        ' special condition and failure state to 0, and adds a
                                        ' message.
                                        .PutJctState(jctstatusEnum.jctstatusOpen)
                                        .ModelStatus = 0
                                        .SpecialConditionSolver = 0
                                        DoEquations = False
                                        .JControlValve.SolverFailureState = 0
                                        .AddTransientMessage(BuildEventMessage(IJct, Time, "regained control"), Time)
                                    End If
                                End If
                            End If

                        ElseIf JctIsFCV(IJct) And (WeakestControlValveIndex = IJct Or WeakestControlValveIndex = 0) Then
                            'This is supposed to be a FCV junction.
                            'the system is not in position to calculate how much to open.
                            FailedFlag = 0
                            ' The FCV path differs from the PRV and PSV paths in two ways.
                            ' Closed-leg failures here do not set CV_PSV_FCV, so they do not
                            ' trigger the closed-leg pressure update. The always-controlling case
                            ' sets only status 11, without changing the junction state.
                            If SolverLegObj(EndLeg).LegType = CLegObject.legtypeEnum.legtypeClosed And .JControlValve.ValveState = 0 Then
                                If .ModelStatus > 2 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                    .ModelStatus = GetStatusFromClosedBy(.JctClosedBy)
                                Else
                                    'Junction is on the closed leg
                                    If .JControlValve.AlwaysControl Then
                                        .ModelStatus = 11
                                    Else
                                        ' ValveState is tested again here. The enclosing branch
                                        ' already required it to be 0, so only the inlet action
                                        ' decides between closing (status 5) and inadequate
                                        ' (status 6).
                                        If .JControlValve.FailureActionInletSolver = 1 And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusClosed)
                                            .ModelStatus = 5
                                            .SpecialConditionSolver = 1
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                        ElseIf .JControlValve.FailureActionInletSolver = 0 And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusInadequate)
                                            .ModelStatus = 6
                                            .SpecialConditionSolver = 2
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                        End If
                                    End If
                                    .JControlValve.SolverFailureState = 1
                                End If

                            Else
                                ' The FCV uses the same state-change test, but the action chosen
                                ' below ignores FailedFlag.
                                If ControlValveStateChange(IJct, FailedFlag, FailedCause, 0) Then
                                    'Detected a change of state.

                                    If JctObj(IJct).JControlValve.AlwaysControl Then
                                        .ModelStatus = 11
                                        If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                            .AddTransientMessage(BuildEventMessage(IJct, Time, "failed (pressure was added to achieve control flow)"), Time)
                                        End If
                                    Else
                                        ' Only the inlet failure action is consulted, whatever
                                        ' FailedFlag is. For example, a flag of 2 with inlet
                                        ' action 1 still closes the valve.
                                        If .JControlValve.FailureActionInletSolver = 1 And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusClosed)
                                            .ModelStatus = 5
                                            .SpecialConditionSolver = 1
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                            If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                .AddTransientMessage(BuildEventMessage(IJct, Time, "lost control and failed closed"), Time)
                                            End If
                                        ElseIf .JControlValve.FailureActionInletSolver = 0 And .JControlValve.ValveState = 0 Then
                                            .PutJctState(jctstatusEnum.jctstatusInadequate)
                                            .ModelStatus = 6
                                            .SpecialConditionSolver = 2
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct
                                            If .JControlValve.SolverFailureState <> FailedCause And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                .AddTransientMessage(BuildEventMessage(IJct, Time, "lost control and failed open"), Time)
                                            End If
                                        End If
                                    End If
                                    ' The cause is stored so that later passes compare against it
                                    ' before adding another XTS message.
                                    .JControlValve.SolverFailureState = FailedCause


                                Else
                                    'See if control valve can regain control
                                    If ControlValveXTSRegainControl(IJct, Time) Then
                                        ' The FCV regains control with the same reset as the PRV
                                        ' and PSV: open state, status 0, cleared failure state and
                                        ' a message.
                                        .PutJctState(jctstatusEnum.jctstatusOpen)
                                        .ModelStatus = 0
                                        .SpecialConditionSolver = 0
                                        DoEquations = False
                                        .JControlValve.SolverFailureState = 0
                                        .AddTransientMessage(BuildEventMessage(IJct, Time, "regained control"), Time)
                                    End If
                                End If
                            End If

                        Else
                            ' This branch covers type 9 junctions that are not the weakest valve
                            ' or match none of the three kinds. They can only regain control here
                            ' and are never failed in this branch.
                            If ControlValveXTSRegainControl(IJct, Time) Then
                                .PutJctState(jctstatusEnum.jctstatusOpen)
                                .ModelStatus = 0
                                .SpecialConditionSolver = 0
                                DoEquations = False
                                .JControlValve.SolverFailureState = 0
                                .AddTransientMessage(BuildEventMessage(IJct, Time, "regained control"), Time)
                            End If
                        End If

                    End With
                ElseIf JctObj(IJct).JctType = 21 And (RunSolverFlag <> runsolverEnum.RunSolverTransient) And WeakestControlValveIndex = 0 Then

                    ' Relief valves are examined only outside transient runs and only when no
                    ' weakest control valve was chosen.
                    With JctObj(IJct).JReliefValve
                        ' Types 1 and 3 share identical handling. Type 2 also sets the junction's
                        ' stagnation pressure from P_Exit when the valve is reset to 0. Other
                        ' types are ignored.
                        Select Case .ValveType
                            Case 1, 3
                                ' HtExit is not assigned anywhere else in this function. Its value
                                ' after this call is what is formatted into the messages below.
                                If ReliefValveStateChange(IJct, HtExit) Then
                                    'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    Select Case .ValveState
                                        ' Case 1 is the ValveState read after
                                        ' ReliefValveStateChange returns True. It is reset to 0
                                        ' with ModelStatus 7, and the equations must be redone.
                                        Case 1                       'Change from OPEN to CLOSE
                                            'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            'If relief valve closed and pipe flow reversed, treat junction as closed and deliver no flow.
                                            'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().ModelStatus. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            JctObj(IJct).ModelStatus = 7
                                            'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            .ValveState = 0
                                            ' Clearing the flag makes the caller re-solve with the
                                            ' relief valve in its new state.
                                            DoEquations = False

                                            ' The relief junction is listed alongside the control
                                            ' valves changed in this pass.
                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct

                                            ' One message line is appended per change, and earlier
                                            ' lines in the shared SpecialValveChange array are
                                            ' preserved.
                                            NumSpecialValveChange += 1
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            ' The message wording follows how the valve senses
                                            ' pressure. An unbalanced valve reports a pressure
                                            ' difference, a remote-sensing valve reports the
                                            ' outlet of the remote pipe when RemoteLocationType is
                                            ' 2 and the inlet otherwise, and any other valve
                                            ' reports the pressure at the valve.
                                            If Not .Balanced Then
                                                SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure difference across valve when closed was yyyy", JctObj(IJct).NumberAndName(False, 1, True), CommonStrings.FormatStandard(HtExit, True) & " " & .CrackPressureUnits, "", "")
                                            ElseIf .UseRemoteSensing Then
                                                If .RemoteLocationType = 2 Then
                                                    SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the outlet of Pipe yyyy was zzzz", JctObj(IJct).NumberAndName(False, 1, True), .RemotePipeNumber, CommonStrings.FormatStandard(HtExit, True) & " " & .RemoteSetpointHighUnits, "")
                                                Else
                                                    SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the inlet of Pipe yyyy was zzzz", JctObj(IJct).NumberAndName(False, 1, True), .RemotePipeNumber, CommonStrings.FormatStandard(HtExit, True) & " " & .RemoteSetpointHighUnits, "")
                                                End If
                                            Else
                                                SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the valve when closed was yyyy", JctObj(IJct).NumberAndName(False, 1, True), CommonStrings.FormatStandard(HtExit, True) & " " & .CrackPressureUnits, "", "")
                                            End If

                                        ' Case 0 marks the junction with status 8 and only appends
                                        ' warnings. DoEquations is not cleared and the junction is
                                        ' not listed, so this outcome alone does not force another
                                        ' solve.
                                        Case 0                          'Change from CLOSE to OPEN
                                            JctObj(IJct).ModelStatus = 8
                                            ' Four lines are reserved at once and filled from the
                                            ' oldest slot up. For example, a count of 2 becomes 6,
                                            ' and slots 3 through 6 receive the warning, the two
                                            ' explanations and the pressure.
                                            NumSpecialValveChange += 4
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            SpecialValveChange(NumSpecialValveChange - 3) = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Unique solution not possible - Relief valve cycles.", "", "", "", "")
                                            ' The explanation lines are indented 15 spaces under
                                            ' the warning header line.
                                            SpecialValveChange(NumSpecialValveChange - 2) = Space(15) & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "If relief valve at Junction xxxx is closed the upstream pressure is higher than cracking pressure.", JctObj(IJct).NumberAndName(False, 1, True), "", "", "")
                                            SpecialValveChange(NumSpecialValveChange - 1) = Space(15) & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "But when the valve is open, the upstream pressure is lower than cracking pressure and the valve would close.", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange) = Space(15) & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure", "", "", "", "") & " = " & CommonStrings.FormatStandard(HtExit, True) & " " & .CrackPressureUnits

                                        ' Any other ValveState leaves the junction unchanged even
                                        ' though a state change was reported.
                                        Case Else
                                    End Select
                                End If
                            ' Type 2 follows the same two cases as types 1 and 3, with one extra
                            ' step when the valve is reset.
                            Case 2
                                If ReliefValveStateChange(IJct, HtExit) Then
                                    'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    Select Case .ValveState
                                        Case 1                       'Change from OPEN to CLOSE
                                            'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            'If relief valve closed and pipe flow reversed, treat junction as closed and deliver no flow.
                                            'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().ModelStatus. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            JctObj(IJct).ModelStatus = 7
                                            'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            .ValveState = 0
                                            ' The junction's output stagnation pressure is set to
                                            ' P_Exit before the next solve, which types 1 and 3 do
                                            ' not do.
                                            JctObj(IJct).OutputPressureStag = P_Exit(IJct)
                                            DoEquations = False

                                            NumClosedContValves += 1
                                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                                            ClosedContValveList(NumClosedContValves) = IJct

                                            NumSpecialValveChange += 1
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            If Not .Balanced Then
                                                SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure difference across valve when closed was yyyy", JctObj(IJct).NumberAndName(False, 1, True), CommonStrings.FormatStandard(HtExit, True) & " " & .CrackPressureUnits, "", "")
                                            ElseIf .UseRemoteSensing Then
                                                If .RemoteLocationType = 2 Then
                                                    SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the outlet of Pipe yyyy was zzzz", JctObj(IJct).NumberAndName(False, 1, True), .RemotePipeNumber, CommonStrings.FormatStandard(HtExit, True) & " " & .RemoteSetpointHighUnits, "")
                                                Else
                                                    SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the inlet of Pipe yyyy was zzzz", JctObj(IJct).NumberAndName(False, 1, True), .RemotePipeNumber, CommonStrings.FormatStandard(HtExit, True) & " " & .RemoteSetpointHighUnits, "")
                                                End If
                                            Else
                                                SpecialValveChange(NumSpecialValveChange) = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the valve when closed was yyyy", JctObj(IJct).NumberAndName(False, 1, True), CommonStrings.FormatStandard(HtExit, True) & " " & .CrackPressureUnits, "", "")
                                            End If

                                        ' As with types 1 and 3, this case only records status 8
                                        ' and four warning lines, leaving DoEquations as it was.
                                        Case 0                          'Change from CLOSE to OPEN
                                            JctObj(IJct).ModelStatus = 8
                                            NumSpecialValveChange += 4
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            SpecialValveChange(NumSpecialValveChange - 3) = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Unique solution not possible - Relief valve cycles.", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange - 2) = Space(15) & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "If relief valve at Junction xxxx is closed the upstream pressure is higher than cracking pressure.", JctObj(IJct).NumberAndName(False, 1, True), "", "", "")
                                            SpecialValveChange(NumSpecialValveChange - 1) = Space(15) & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "But when the valve is open, the upstream pressure is lower than cracking pressure and the valve would close.", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange) = Space(15) & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure", "", "", "", "") & " = " & CommonStrings.FormatStandard(HtExit, True) & " " & .CrackPressureUnits

                                        Case Else
                                    End Select
                                End If

                        End Select
                    End With


                ElseIf JctObj(IJct).JctType = 10 And (RunSolverFlag <> runsolverEnum.RunSolverTransient) And WeakestControlValveIndex = 0 Then
                    ' Check valves are examined under the same limits as relief valves: no
                    ' transient run and no weakest control valve.
                    With JctObj(IJct).JCheckValve
                        'UPGRADE_WARNING: Couldn't resolve default property of object CheckValveStateChange(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If CheckValveStateChange(IJct) Then
                            ' Only a change found while ValveState is 0 flips the state to 1, sets
                            ' status 5 and forces a re-solve. A change found in any other state
                            ' only adds the junction to the list.
                            If .ValveState = 0 Then
                                'UPGRADE_WARNING: Couldn't resolve default property of object .ValveState. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                .ValveState = 1
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().ModelStatus. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                JctObj(IJct).ModelStatus = 5
                                DoEquations = False
                            End If
                            ' The junction is listed for any reported change, including the case
                            ' where the state was not flipped.
                            NumClosedContValves += 1
                            ReDim Preserve ClosedContValveList(NumClosedContValves)
                            ClosedContValveList(NumClosedContValves) = IJct
                        End If

                    End With


                ElseIf JctObj(IJct).JctType = 17 And WeakestControlValveIndex = 0 Then
                    ' Pumps are checked in every run type, but only when no weakest control valve
                    ' was chosen.
                    With JctObj(IJct).JPump

                        ' Only PumpType 0 is examined. A pump enters control once per run: the
                        ' checks require IsPumpControlling to be False and JctClosedBy to be
                        ' empty.
                        If .PumpType = 0 Then
                            ' Discharge pressure control compares the junction's output stagnation
                            ' pressure plus the CompressorDP gain on the start leg's flow against
                            ' the control pressure.
                            If .IsControlDischargePressurePump And Not .IsPumpControlling AndAlso Len(JctObj(IJct).JctClosedBy) = 0 Then
                                If Not .SubmergedPump Then
                                    ' A non-submerged pump reads its second pipe, and a submerged
                                    ' pump reads its first. This pipe's flow feeds
                                    ' DynPressureInPipe_Arrow, which supplies the argument for
                                    ' PumpControlPressure.
                                    IPipe = JctObj(IJct).PipeIndex(2)
                                Else
                                    IPipe = JctObj(IJct).PipeIndex(1)
                                End If

                                ' ControlIfExceeded 1 starts control when the discharge pressure
                                ' rises above the control value, and 2 when it falls below. Other
                                ' values do nothing.
                                If .ControlIfExceeded = 1 Then
                                    ' Crossing the limit switches the pump to controlling and
                                    ' forces a re-solve. The junction pressure itself is left for
                                    ' the solver.
                                    If JctObj(IJct).OutputPressureStag + CompressorDP(IJct, SolverLegObj(LegNum).FlowLeg, False, -1, False, False, -1) > .PumpControlPressure(DynPressureInPipe_Arrow(IJct, IPipe, PipeObj(IPipe).OutputFlowPipe, False, False)) Then
                                        'Control pressure exceeded. Must reduce flow
                                        .IsPumpControlling = True
                                        DoEquations = False
                                        NumClosedContValves += 1
                                        ReDim Preserve ClosedContValveList(NumClosedContValves)
                                        ClosedContValveList(NumClosedContValves) = IJct
                                    End If
                                ' This is the lower-limit counterpart of the test above. It uses
                                ' the same pressure sum and the same pipe.
                                ElseIf .ControlIfExceeded = 2 Then
                                    If JctObj(IJct).OutputPressureStag + CompressorDP(IJct, SolverLegObj(LegNum).FlowLeg, False, -1, False, False, -1) < .PumpControlPressure(DynPressureInPipe_Arrow(IJct, IPipe, PipeObj(IPipe).OutputFlowPipe, False, False)) Then
                                        'Control pressure exceeded. Must reduce flow
                                        .IsPumpControlling = True
                                        DoEquations = False
                                        NumClosedContValves += 1
                                        ReDim Preserve ClosedContValveList(NumClosedContValves)
                                        ClosedContValveList(NumClosedContValves) = IJct
                                    End If
                                End If
                            ' Suction pressure control always uses the first pipe and compares the
                            ' output stagnation pressure alone, without adding CompressorDP.
                            ElseIf .IsControlSuctionPressurePump And Not .IsPumpControlling AndAlso Len(JctObj(IJct).JctClosedBy) = 0 Then

                                IPipe = JctObj(IJct).PipeIndex(1)
                                If .ControlIfExceeded = 1 Then
                                    If JctObj(IJct).OutputPressureStag > .PumpControlPressure(DynPressureInPipe_Arrow(IJct, IPipe, PipeObj(IPipe).OutputFlowPipe, False, False)) Then
                                        'Control pressure exceeded. Must reduce flow
                                        .IsPumpControlling = True
                                        DoEquations = False
                                        NumClosedContValves += 1
                                        ReDim Preserve ClosedContValveList(NumClosedContValves)
                                        ClosedContValveList(NumClosedContValves) = IJct
                                        ' Unlike discharge control, suction control also pins the
                                        ' junction pressure to the control value before the next
                                        ' solve.
                                        JctObj(IJct).OutputPressureStag = .PumpControlPressure(DynPressureInPipe_Arrow(IJct, IPipe, PipeObj(IPipe).OutputFlowPipe, False, False))
                                    End If
                                ElseIf .ControlIfExceeded = 2 Then
                                    'Control pressure exceeded. Must reduce flow
                                    If JctObj(IJct).OutputPressureStag < .PumpControlPressure(DynPressureInPipe_Arrow(IJct, IPipe, PipeObj(IPipe).OutputFlowPipe, False, False)) Then
                                        .IsPumpControlling = True
                                        ' For the lower limit, the pressure is pinned first, then
                                        ' the pump is flagged and listed, the reverse of the order
                                        ' used for the upper limit.
                                        JctObj(IJct).OutputPressureStag = .PumpControlPressure(DynPressureInPipe_Arrow(IJct, IPipe, PipeObj(IPipe).OutputFlowPipe, False, False))
                                        DoEquations = False
                                        NumClosedContValves += 1
                                        ReDim Preserve ClosedContValveList(NumClosedContValves)
                                        ClosedContValveList(NumClosedContValves) = IJct
                                    End If
                                End If
                            End If

                        End If
                    End With

                End If
            End If 'jct spec cond
        Next IJct

        'NOW - set closed sections for CVs that needed equations to be redone
        If CV_PSV_FCV Then

            ' Runs once after all junctions are processed, so every PRV or PSV closed-leg failure
            ' in this pass is reflected together.
            UpdateClosedLegPressures()
        End If

        ' A False result means at least one junction changed state in this pass (or the
        ' optimization early exit was taken). A True result means nothing changed.
        Return DoEquations

    End Function


	
End Module
