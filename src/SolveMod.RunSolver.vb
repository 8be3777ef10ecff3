' Drives one complete flow-solver run in the mode the caller picks. It checks the model, any Goal
' Seek and Control (GSC) input and any automated sizing or cost input, and prepares the solver
' data. It then calls Solver once (graph mode), once (steady), once or more per time step
' (transient), or repeatedly inside continuous and discrete optimization passes. Module-level
' state carries the outcome across phases: SolverError, CurrentOptimizationStatus (which lets a
' resume jump back into a phase), StartTime/Exec_Time and the TransOutFile output file. Control
' leaves through four labels, and the label taken decides whether output is kept, deleted or
' reported as an error.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.IO
Partial Module SolveMod
    ''' <summary>
    ''' Runs the Solver using the specified mode.  May also be refered to as the "Main Flow Calculation Driver".
    ''' </summary>
    ''' <param name="RunSolverFlag">Specifies the running mode for the Solver.</param>
    ''' <param name="ErrorFlag">Used when using Solver for evaluating reliefs and emulating real time.</param>
    ''' <param name="IterationInfo">Iterate information used for the Solver.</param>
    ''' <remarks>Called from a multitude of modules.</remarks>
    Public Sub RunSolver(RunSolverFlag As runsolverEnum, Optional ByRef ErrorFlag As Boolean = False, Optional ByRef IterationInfo As String = "")
        ' ObjectiveStatus is set by the optimizer calls. Every optimization Do loop below repeats
        ' while it is greater than 0, and a value of 3 ends the run through ExitErrorPoint.
        Dim ObjectiveStatus As Integer
        Dim Objective As Single
        Dim CurrentTime As Single
        Dim s As String
        Dim CheckDesignDelta As Boolean
        Dim Start As Integer
        Dim Finish As Integer
        ' Filled from index 1 upward by ReDim Preserve, so element 0 is never used.
        Dim PRVRecheck() As String
        Dim NumIterations As Integer
        Dim TransientAnalysis As Boolean
        ' Index of the current time step. The main loop starts it at Start - 1 and increments it
        ' before each pass.
        Dim IterCheck As Integer
        Dim OptimizeDoneFlag As Boolean
        Dim OptimizeFlag As Boolean
        Dim k As Integer
        Dim GAIndex As Integer
        Dim TempStr As String
        Dim TempStr2 As String
        Dim j As Integer
        Dim NumPRVRecheck As Integer
        Dim DoOutput As Boolean
        Dim temp As Integer
        Dim particularRepeatedMsg As String
        Dim TimerStart As Single
        Dim myInfoForm As InfoForm
        Dim myInfoForm2 As InfoForm

        ' Trace lines are written only when the general debug flag selects model-run debugging.
        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            WriteDebugLineToFile("Starting RunSolver", 0, "", 1, 0)
        End If

        ' Without the GSC feature, gscAccess is forced to unavailable so OptimizeFlag below stays
        ' False. Without XTS the run is forced to steady state.
        If Not GSCEnabled Then FORMMDI.gscAccess = gscAccessEnum.gscAccessUnavailable
        If Not XTSEnabled Then
            FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady
        End If
        ' Graph mode starts from erased solver arrays rather than leftovers from an earlier run.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            EraseSolverArrays()
        End If

        SetupSystemData()
        ' Steady state sets Start = Finish = 0, so the main Do loop makes exactly one pass with
        ' IterCheck = 0.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            'make sure this is OK for transient
            TransientAnalysis = False
            Start = 0
            Finish = 0
            SetupInitialSolverData(analysisTypeEnum.analysisTypeSteady, True)
        End If

        ' GSC optimization is active only when GSC access is set to Use and the run is not in
        ' graph mode. Automated sizing can still switch it off further down.
        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Or RunSolverFlag = runsolverEnum.runsolverGraph Then
            OptimizeFlag = False
        Else
            OptimizeFlag = True
            CheckDesignDelta = False
        End If

        If OptimizeFlag Then
            OptimizationUse = OptimizationUseEnum.OptimizationUseGSC
            ' SetupSolver returns problem text in s. The user may continue despite the listed
            ' problems, and only a Cancel aborts with GSC_SETUP_ERROR.
            If Not GSCManager.SetupSolver(s) Then
                myInfoForm = New InfoForm()
                With myInfoForm
                    .Text = "Goal Seek and Control Initialization Problems"
                    .LBL_Question.Text = "The information listed below describes potential problems with the Goal Seek and Control input data. Do you want to continue the run?"


                    AddStringArrayToListBox(.LST_Info, s, True)

                    .ShowOKCancel()
                    myInfoForm.ShowDialog()
                    ' Cancelled is Boolean, and with Option Strict Off it lands in the Integer
                    ' temp as -1 or 0, so the If below tests nonzero.
                    temp = .Cancelled
                End With
                If temp Then
                    SolverError = SolverErrorEnum.GSC_SETUP_ERROR
                    GoTo ExitErrorPoint
                End If

            End If

            ' Unlike the setup warnings above, these inconsistencies are always fatal. The list is
            ' shown, and the run then aborts without offering a choice.
            If Not GSCManager.CheckVariablesAndGoals(s) Then
                myInfoForm2 = New InfoForm()
                With myInfoForm2
                    .Text = "Goal Seek and Control Inconsistencies"
                    AddStringArrayToListBox(.LST_Info, s, True)
                    .ShowData(0, 0, True)
                End With
                myInfoForm2.ShowDialog()
                SolverError = SolverErrorEnum.GSC_SETUP_ERROR
                'Solver cannot run due to data errors in GSC input data.
                GoTo ExitErrorPoint

            End If
        End If

        'check remote sensed reliefs for correct paths

        NumPRVRecheck = 0
        ' Collects every relief valve that uses remote sensing but whose RemotePipeNumber no
        ' longer maps to a pipe index (PipeIndexFromTag returns 0).
        For j = 1 To NumberOfComponentTypes(CompType.ePRV)

            With JctReliefValve(j).JReliefValve
                If .UseRemoteSensing Then
                    If WORKMOD.PipeIndexFromTag(.RemotePipeNumber) = 0 Then

                        NumPRVRecheck = NumPRVRecheck + 1
                        ReDim Preserve PRVRecheck(NumPRVRecheck)
                        PRVRecheck(NumPRVRecheck) = JctReliefValve(j).NumberAndName(True, 3, False)

                    End If

                End If
            End With

        Next j

        ' All broken references are listed in one message before the run aborts, so the user can
        ' correct them together.
        If NumPRVRecheck > 0 Then
            TempStr = "The folowing Relief Valves use Remote Sensing, and refer to pipes that no longer exist:" & vbCrLf & vbCrLf
            For j = 1 To NumPRVRecheck
                TempStr = TempStr & "    " & PRVRecheck(j) & vbCrLf
            Next j
            TempStr = TempStr & vbCrLf & "Please make the necessary corrections."
            MsgBox(TempStr, MsgBoxStyle.Exclamation, "Relief Valve Remote Sensing Error")
            SolverError = SolverErrorEnum.GENERAL_ERROR
            GoTo ExitErrorPoint

        End If

        WkspGroups.SetObjectIndices()

        ' Automated sizing at optimize level 4 or higher takes over optimization and turns the GSC
        ' inner loop off. The continuous and discrete loops further down then do the optimizing.
        If IsAutomatedSizingUsedAny() Then
            If OptimizationData.OptimizeLevel >= 4 Then
                OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize
                OptimizeFlag = False
            End If
        End If

        ' These counters reset on every call, resume included. numErrorTraps counts passes through
        ' SolverLoopPoint, so the first pass makes it 1.
        numErrorTraps = 0
        TotalOptimizationCalls = 0
        NumSpecialValveChange = 0
        ' A cancel already pressed on an existing iterate form carries into this run.
        If Not FORMIterate Is Nothing Then
            SolverCancelFlag = FORMIterate.Cancelled
        Else
            SolverCancelFlag = False
        End If
        ' On resume, StartTime is moved back by Exec_Time so the elapsed time continues from the
        ' earlier run. Control then jumps to the phase saved in CurrentOptimizationStatus,
        ' skipping all setup. Any other status value falls through to a full setup.
        If RunSolverFlag = runsolverEnum.runsolverResume Then
            'Resuming
            StartTime = VB.Timer() - Exec_Time

            Select Case CurrentOptimizationStatus
                Case 0 'not yet started optimization
                    GoTo Set_Design_Point
                Case 1
                    GoTo ContinuousOptimLoop
                Case 2
                    GoTo DiscreteOptimLoop
            End Select
        End If

        ' The value -1 marks a fresh run, as opposed to a restart, for later checks.
        FlowRelaxLoweredVal = -1 'to initialize variable to indicate the new run (in contrast to restart) in ProtectCheck
        FlowTolLoweredVal = -1
        'not resuming
        StartTime = VB.Timer()
        'ProtectCheck time
        ProtectCheckTime = StartTime

        'reset cancel flag.
        If FORMIterate IsNot Nothing Then FORMIterate.Cancelled = False


        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            WriteDebugLineToFile("RunSolver: Starting loop", 0, "", 1, 0)
        End If
' Retry point. ExitErrorPoint comes back here once for VALVE_JCT_NODES_ERROR, and numErrorTraps is
' then 2, which blocks a second retry and keeps the output file from being created again.
SolverLoopPoint:
        numErrorTraps = numErrorTraps + 1
        SolverError = SolverErrorEnum.NO_ERRORS

        ' Full setup for normal runs. Each check reports through SolverError, and a nonzero value
        ' aborts through ExitErrorPoint.
        If Not RunSolverFlag = runsolverEnum.runsolverGraph Then
            IterationInfo = ""
            ' Pipe diameters and areas are reset for every pipe index from 1 to MaxPipeIndex
            ' before the model is set up again.
            For k = 1 To MaxPipeIndex

                PipeObj(k).ResetPipeIDandArea()

            Next k
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                SteadyTransientConsistent()
                If SolverError Then GoTo ExitErrorPoint
            End If
            CheckAllCPFluidsExist()

            If SolverError Then GoTo ExitErrorPoint
            'used for heating through coil pipes

            CheckReferenceProperties()

            If SolverError Then GoTo ExitErrorPoint

            SetupModelToRun(True, True, True)

            ' Setup errors from SetupModelToRun stop the run only when ErrorTrap is set.
            If SolverError <> SolverErrorEnum.NO_ERRORS And ErrorTrap Then GoTo ExitErrorPoint

            ' The output file is created only on the first pass, so a valve-node retry reuses the
            ' file already opened.
            If Not RunSolverFlag = runsolverEnum.runsolverGraph And numErrorTraps = 1 Then
                TransOutFile.CreateAndOpenFile()
                If SolverError Then GoTo ExitErrorPoint
            End If

            DetermineIsolatedLoops()
        Else
            ' Graph mode clears ErrorFlag and the model status, then runs a lighter
            ' SetupModelToRun (second argument False) without the normal-mode checks.
            ErrorFlag = False
            ClearModelStatus(True)
            SetupModelToRun(True, False, True)
            If SolverError <> SolverErrorEnum.NO_ERRORS And ErrorTrap Then GoTo ExitErrorPoint

        End If
        ' Automated sizing checks. The time they take is added to StartTime, so the elapsed run
        ' time measured from StartTime leaves it out. For example, 3 seconds of checking moves
        ' StartTime 3 seconds later.
        If IsAutomatedSizingUsedAny() Then
            'automated sizing or costing is on
            If OptimizationData.OptimizeLevel > 0 And Not RunSolverFlag = runsolverEnum.runsolverGraph Then
                TimerStart = VB.Timer()

                ' An optimization with no objective cost type cannot run, so it aborts here.
                If OptimizationData.NumObjectiveCostTypes = 0 Then

                    MsgBox("No objective has been set for the optimization. Please choose an objective from the Optimization Control on the Analysis Menu.", MsgBoxStyle.Critical, AFTAppName)
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo ExitErrorPoint

                End If

                Solver3.AddMessageToIterateForm("Checking Optimization Setup...")
                ' Each check returns an error code into SolverError, and any nonzero code aborts
                ' the run.
                SolverError = Solver3.CheckForUserPipeMaterials()
                If SolverError Then GoTo ExitErrorPoint

                SolverError = ChkPipeAndJctCostDBs()
                If SolverError Then GoTo ExitErrorPoint
                SetUniquePipes()
                SetPipeCosts()

                SortOutputByTag()
                TimerStart = VB.Timer()
                SolverError = CheckForPipeCosts(PipeIndexFromRow, True)
                If SolverError Then GoTo ExitErrorPoint

                SolverError = SetAndCheckJctCosts(JctIndexFromRow, True)
                If SolverError Then GoTo ExitErrorPoint

                ' Any failure of CheckModelSetup is reported as OPTIMIZATION_SETUP_ERROR, a code
                ' that ExitErrorPoint leaves out of its generic error message.
                SolverError = CheckModelSetup(PipeIndexFromRow, JctIndexFromRow, True)

                If SolverError Then
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR

                    GoTo ExitErrorPoint
                End If

                ' The non-critical check does not stop the run, whatever it returns.
                temp = CheckModelSetupNonCritical(PipeIndexFromRow, JctIndexFromRow, True)
                CheckCostReportConsistency()

                StartTime = StartTime + (VB.Timer() - TimerStart)

            End If
        ElseIf CostSettings.CostLevel >= 2 And Not RunSolverFlag = runsolverEnum.runsolverGraph Then

            ' Without automated sizing, cost level 2 or higher repeats the cost database and cost
            ' checks. It skips the objective and pipe-material checks, and its check time is
            ' likewise taken out of the run time.
            If Not ShowFullCostInfo() Then CheckOptCostConsistency()
            SolverError = ChkPipeAndJctCostDBs()
            If SolverError Then GoTo ExitErrorPoint
            SetUniquePipes()
            SetPipeCosts()
            SortOutputByTag()

            TimerStart = VB.Timer()

            SolverError = CheckForPipeCosts(PipeIndexFromRow, True)
            If SolverError Then GoTo ExitErrorPoint

            SolverError = SetAndCheckJctCosts(JctIndexFromRow, True)
            If SolverError Then GoTo ExitErrorPoint

            SolverError = CheckModelSetup(PipeIndexFromRow, JctIndexFromRow, True)

            If SolverError Then
                SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                GoTo ExitErrorPoint
            End If
            CheckCostReportConsistency()
            StartTime = StartTime + (VB.Timer() - TimerStart)

        End If

        ' ChkConfig reports problems interactively only in normal mode. A result of 0 leaves
        ' through ExitSolverRun, which shows no message itself and discards the output file.
        If Not RunSolverFlag = runsolverEnum.runsolverGraph Then
            temp = ChkConfig(True)
        Else
            temp = ChkConfig(False)
        End If
        If temp = 0 Then GoTo ExitSolverRun

        If Not RunSolverFlag = runsolverEnum.runsolverGraph Then
            TimerStart = VB.Timer()

            ' Pump curve check time is also left out of the run time. A failed system pressure
            ' check additionally marks that there is no output.
            temp = ChkPumpCurves()
            If temp = 0 Then GoTo ExitSolverRun
            StartTime = StartTime + (VB.Timer() - TimerStart)
            temp = ChkSysPress(True, False, False, False)
            If temp = 0 Then
                COMPDATA.OutputData.IsThereOutput = 0
                GoTo ExitSolverRun
            End If
            InitialGuess(True)
            If SolverError Then GoTo ExitErrorPoint
        Else
            ' In graph mode the initial guess comes before the pressure check, and errors go to
            ' ExitSolverErrorRun, which hands ErrorFlag back to the caller.
            InitialGuess(False)
            If SolverError Then GoTo ExitSolverErrorRun
            temp = ChkSysPress(False, ErrorFlag, True, False)
            If temp = 0 Then GoTo ExitSolverRun
        End If
        ' Known flows, flow groups, equation reduction, the mixture check and the flow-group
        ' pressure check all run after the initial guess and before any Solver call.
        MapKnownFlows(False)
        MapFlowGroups()

        ReduceEquations()

        CheckIfMixtureIsUniform()

        CheckFlowGroupsForPressures()


        ' Archive mode loads stored results into the solver after setup and returns without
        ' solving, closing files or sending messages.
        If RunSolverFlag = runsolverEnum.runsolverArchive Then
            ReadArchiveDataIntoSolver()
            Exit Sub
        End If

        If Not RunSolverFlag = runsolverEnum.runsolverGraph Then AdjHeadsEqual()
        ObjectiveStatus = 0
        If IsAutomatedSizingUsedAny() Then
            'automated sizing or costing
            If OptimizationData.OptimizeLevel >= 4 And Not RunSolverFlag = runsolverEnum.runsolverGraph Then

                ' DOT is initialized with 0 before counting design variables. Sizing with no pipes
                ' selected is refused, and Method 4 is refused when there are no constraints.
                InitializeDOT(0)
                If GetNumDesignVariables() = 0 Then
                    TempStr2 = "Cannot optimize. There are no pipes selected to optimize."
                    ShowMessage(TempStr2, 16 + 32, -1)
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo ExitErrorPoint
                End If
                If GetNumConstraints() = 0 And OptimizationData.Method = 4 Then
                    TempStr2 = "Cannot optimize. There are no constraints. The Modern Penalty Method requires at least one constraint."
                    ShowMessage(TempStr2, 16 + 32, -1)
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo ExitErrorPoint
                End If
            End If
            If Not RunSolverFlag = runsolverEnum.runsolverGraph Then
                TimerStart = VB.Timer()
                ' Any model-size failure is reported as OPTIMIZATION_SETUP_SIZE.
                SolverError = CheckModelSize()
                If SolverError Then
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_SIZE
                    GoTo ExitErrorPoint
                End If
                StartTime = StartTime + (VB.Timer() - TimerStart)
            End If

        ElseIf OptimizeFlag And Not RunSolverFlag = runsolverEnum.runsolverGraph Then

            ' Goal seek with no applied variable parameters has nothing to vary, so the run
            ' aborts.
            If GSCManager.NumAppliedUniqueVariables(False) = 0 Then
                TempStr2 = "Cannot perform goal seek. There are no variable parameters set."
                ShowMessage(TempStr2, 16 + 32, -1)
                SolverError = SolverErrorEnum.GSC_SETUP_ERROR
                GoTo ExitErrorPoint
            End If

        End If

' Also the resume target when no optimization phase had started (status 0).
Set_Design_Point:
        If OptimizeFlag Then
            OptimizeDoneFlag = False
            CurrentOptimizationStatus = 0
        End If
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            ' Graph mode makes one Solver call with iteration index -1. Any error or a set
            ' ErrorFlag leaves through ExitSolverErrorRun.
            Solver(RunSolverFlag, ErrorFlag, IterationInfo, -1, False)
            'error trapping within Solver2 already
            If SolverError <> SolverErrorEnum.NO_ERRORS Or ErrorFlag Then GoTo ExitSolverErrorRun
        Else
            'not following the graph
            Solver3.AddMessageToIterateForm("Running Solver...")
            ' Starting at Start - 1 makes the first increment land on Start. In steady state Start
            ' = Finish = 0, so one pass runs. In a transient run with DeltaTime 0.5, IterCheck 3
            ' solves at TransientStartTimeSeconds + 1.5.
            IterCheck = Start - 1
            Do
                If OptimizeFlag Then
                    ObjectiveStatus = 0
                    ClearBestObjective()
                End If

                'reset optimization counter only for first time through steady state loop or for transient
                IterCheck = IterCheck + 1
                ' NumIterations counts steps since the last output write. Relaxation parameters
                ' are refreshed for every step after step 0, and each step begins with one tank
                ' iteration.
                If TransientAnalysis Then
                    CurrentTime = TransientStartTimeSeconds + IterCheck * DeltaTime
                    NumIterations = NumIterations + 1
                    'added to update relaxation parameters according to NumIterations
                    If IterCheck > 0 Then SetRelaxationParams(True)


                    NumTransientIterations = 1
                    CheckDesignDelta = False
                End If
' Re-entry point when finite tanks have not converged. TotalOptimizationCalls is reset, so GSC
' starts over for each re-solve of the same step.
OptimizeLoop:
                TotalOptimizationCalls = 0


                'start automatic optimization GSC
                Do
                    'continuous optimization
                    If OptimizeFlag Then

                        ' The first pass only sets ObjectiveStatus to 1, so the loop goes on after
                        ' a baseline solve. Later passes let OptimizeContinuous choose new
                        ' variable values, push them into solver data, and reset relaxation and
                        ' the non-converged-solution tracking.
                        If TotalOptimizationCalls > 0 Then
                            ' On the second pass the status is cleared before the optimizer reads
                            ' it.
                            If TotalOptimizationCalls = 1 Then ObjectiveStatus = 0
                            'compares constraints and designvariables with previous iteration to estimate the objective value of the next iterate point
                            'OptimizeFlag is used like an index in this subroutine
                            Optimization.OptimizeContinuous(ObjectiveStatus, False)

                            If SolverError Then GoTo ExitOptimizeLoop
                            'set Variables to New Values
                            UpdateDesignVariables()
                            'condUse was put in for Goal Seek And Control only.
                            UpdateSolverDataAffectedByDesignVariables(0, CheckDesignDelta, False)
                            SetRelaxationParams(True)
                            'reset values for downstream substituted pressures (in case control valves opened 100%)
                            ResetControlledDischargePressureJcts()
                            NonConvergedFlowSolutionFound = False
                            'reset option resuming a non-converged flow solution since something was perturbed
                            NumTriesToFindNonConvergedFlowSolution = 0
                        Else
                            ' Without GSC, ObjectiveStatus is 0, so this inner loop makes exactly
                            ' one Solver call.
                            ObjectiveStatus = 1
                            'always need to update objectivestatus here to initialize objective for this Goal Seek iteration.
                        End If
                    Else
                        'without optimization or goal seek
                        ObjectiveStatus = 0
                    End If

                    ' Step 0 and steady runs use the caller's mode, and later transient steps use
                    ' the transient mode.
                    If TransientAnalysis And IterCheck > 0 Then
                        Solver(runsolverEnum.RunSolverTransient, False, "", IterCheck, CheckDesignDelta)
                    Else
                        Solver(RunSolverFlag, False, "", IterCheck, CheckDesignDelta)


                    End If

                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop


                    'initialize
                    If OptimizeFlag Then
                        ' After the first solve, DOT, RPRM and the GSC goals are initialized.
                        ' After later solves, a successful result is saved. A failed solve
                        ' restores the last saved output and clears the error so the search
                        ' continues, and only a cancel stops it.
                        If TotalOptimizationCalls = 0 Then 'initialize
                            InitializeDOT(IterCheck)
                            UpdateInitialRPRM()
                            GSCManager.InitializeGoals()
                            UpdateOptimizationParameters(True)
                        Else
                            If SolverError = SolverErrorEnum.NO_ERRORS Then SaveRecentOutputToTempVars()
                            UpdateOptimizationParameters(False)
                        End If
                        If SolverError Then
                            If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop
                            SolverError = SolverErrorEnum.NO_ERRORS
                            LoadRecentOutputFromTempVars()
                        End If

                        ' The iteration count and costs are pushed to the iterate form, and
                        ' DoEvents lets it repaint and register Cancel.
                        TotalOptimizationCalls = TotalOptimizationCalls + 1
                        'Objective = 2 is Cost_Annualized only
                        FORMIterate.TXT_Opt_Iter.Text = ToSTR(TotalOptimizationCalls)
                        FORMIterate.TXT_Cost.Text = GetObjectiveString(2)

                        FORMIterate.TXT_BestCost.Text = GetBestObjective(1)
                        My.Application.DoEvents()

                        ' Status 3 writes the log and ends the run as an error.
                        If ObjectiveStatus = 3 Then
                            WriteLog()
                            GoTo ExitErrorPoint
                        End If
                    End If
                Loop While ObjectiveStatus > 0

                'updates final automated sizing as goal seek and control variable
                If OptimizeFlag Then GSCManager.UpdateFinalValues()

                ' Control valve failure is reviewed at the current time on transient steps, and
                ' any error deletes the output file.
                If TransientAnalysis And Not RunSolverFlag = runsolverEnum.runsolverGraph Then
                    Solver3.ReviewControlValveFailure(CurrentTime)
                End If
                If SolverError Then
                    TransOutFile.CloseAndDeleteFile()
                    GoTo ExitOptimizeLoop
                End If
                ' Graph mode skips output. Steady state reviews valves at time -1, computes final
                ' DH, DP and DT, and writes the output once, after which the loop test ends the
                ' single pass.
                If RunSolverFlag = runsolverEnum.runsolverGraph Then
                    GoTo ExitLoopPoint3
                ElseIf Not TransientAnalysis Then 'call initial state
                    'this is to set control valves for 100% types and also for closures
                    Solver3.ReviewControlValveFailure(-1)
                    CalcFinalDH()
                    CalcFinalDP()
                    'probably should add this...so that final element dt is calculated.
                    CalcFinalDT()

                    Solver3.AddMessageToIterateForm("Writing output to file...")
                    TransOutFile.WriteCurrentOutput()
                    GoTo ExitLoopPoint3

                Else

                    ' Transient data is set up once, after the step-0 solve.
                    If IterCheck = 0 Then
                        SetupTransientData_Arrow()
                    End If
                    ' With difference method 1 and finite tanks, the tanks are updated after every
                    ' solve past step 0.
                    If IterCheck > 0 And TransientControl.DifferenceMethod = 1 And NumFiniteTanks > 0 Then TankUpdate(0)

                    'loop multiple solver calls until tank heads and pressures have converged

                    If IterCheck > 0 And ((Not FiniteTanksConverged() Or NumTransientIterations <= 1) And TransientControl.DifferenceMethod = 1) Then
                        ' Repeats the same step through OptimizeLoop until finite tanks converge.
                        ' The `<= 1` test forces at least one re-solve. The counter starts at 1
                        ' each step and is not reset by the jump, so with MaxIterations 10 the run
                        ' fails after the ninth unconverged solve.
                        NumTransientIterations = NumTransientIterations + 1

                        'show message here if numtransientiterations>maxiterations

                        If NumTransientIterations >= TransientControl.MaxIterations Then
                            TransOutFile.CloseAndDeleteFile()
                            SolverError = SolverErrorEnum.TRANSIENT_ITERATION_ERROR
                            GoTo ExitOptimizeLoop
                        End If
                        SetRelaxationParams(True)
                        GoTo OptimizeLoop
                    End If
                    ' Accumulated data is updated only once a step has converged.
                    If IterCheck > 0 Then UpdateAccumulatedData()

                    DoOutput = False
                    ' Output is written at step 0 and then every Frequency steps. With Frequency
                    ' 5, NumIterations reaches 5 at steps 5, 10 and so on, and is reset after each
                    ' write.
                    If NumIterations >= TransientControl.Frequency Or IterCheck = 0 Then
                        CalcFinalDH()
                        TransOutFile.WriteCurrentOutput()
                        NumIterations = 0
                        DoOutput = True
                    End If
                    If EventsExist Then UpdateEvents(CurrentTime)
                    ' Every step before the last advances the transient state. The last step only
                    ' updates tanks to CurrentTime + DeltaTime.
                    If IterCheck < Finish Then
                        TransientUpdate(CurrentTime, IterCheck, 0, Finish, True)
                        'reset values for downstream substituted pressures (in case control valves opened 100%)
                        ResetControlledDischargePressureJcts()
                    Else
                        TransientUpdateTank(0, CurrentTime, IterCheck, CurrentTime + DeltaTime, False, False, False, 0)
                    End If
                    'need to update tank, pump, fitting output if using tank heads
                    If DoOutput And IterCheck > 0 And NumFiniteTanks > 0 And TransientControl.DifferenceMethod = 1 Then TransOutFile.UpdateTankOutput(IterCheck)
                    If SolverError Then
                        TransOutFile.CloseAndDeleteFile()
                        GoTo ExitOptimizeLoop
                    End If
                    ' The iterate form shows the next step number only while one remains.
                    If IterCheck + 1 <= Finish Then UpdateFormIterateTimeStep(IterCheck + 1)

                End If

' Jumps to this label still evaluate the loop condition, and for steady and graph runs it ends the
' loop because IterCheck equals Finish (0).
ExitLoopPoint3:
            Loop While IterCheck < Finish
        End If
' Graph mode stops here, with no cost work, file closing or final messages.
Calc_Cost_Pressure:
        'Calculate Costs Here for Automated Sizing only.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then Exit Sub

        ' After the base solve, optimization parameters are refreshed. Level 4 and above record
        ' whether the initial design is feasible and what it costs, while level 2 stores only the
        ' original initial cost.
        If IsAutomatedSizingUsedAny() Then
            UpdateOptimizationParameters(True)

            If OptimizationData.OptimizeLevel >= 4 Then

                UpdateInitialRPRM()
                TempStr2 = "Initial design is"
                If ConstraintViolated(Objective, True) Then
                    TempStr2 &= " infeasible."
                    InitialObjectiveFeasible = False
                Else
                    TempStr2 &= " feasible."
                    InitialObjectiveFeasible = True
                End If

                InitialObjectiveValue = GetObjectiveValue(2, True)

                TempStr2 = TempStr2 & " Cost of initial design is " & GetObjectiveString(2) & " (" & CostSettings.UserCostUnits & ") ..."
                Solver3.AddMessageToIterateForm(TempStr2)

            ElseIf OptimizationData.OptimizeLevel = 2 Then
                'This gets original design cost for pass only.
                OriginalDesignInitalCost = CalcInitalCostOnly()

            End If

        End If
' Resume target for status 1. Runs when the level is 4 or higher with Method 3 or below (or a
' continuous-type GA), or when the level is exactly 4 with Method 4. The start message appears
' only on a fresh entry.
ContinuousOptimLoop:
        If IsAutomatedSizingUsedAny Then
            If (OptimizationData.OptimizeLevel >= 4 And (OptimizationData.Method <= 3 Or IsGAContinuousTypeMethod())) Or (OptimizationData.OptimizeLevel = 4 And OptimizationData.Method = 4) Then
                If CurrentOptimizationStatus = 0 Then Solver3.AddMessageToIterateForm("Performing continuous optimization...")
                OptimizeDoneFlag = False
                CurrentOptimizationStatus = 1

                ' Each pass: the optimizer proposes values, linked parameters and
                ' diameter-dependent arrays are rebuilt, choke status is cleared, and a new solve
                ' runs. Failed solves are tolerated except a cancel, and an infeasible end result
                ' sets CONTINUOUS_INFEASIBLE_ERROR, so the output file is deleted at
                ' ExitOptimizeLoop.
                Do
                    Optimization.OptimizeContinuous(ObjectiveStatus, OptimizeDoneFlag)

                    If SolverError Then GoTo ExitOptimizeLoop
                    'set Varaibles to New Values
                    UpdateLinkedParameters()
                    SetupSolverOnlyArrays_DiameterDependent()
                    SetRelaxationParams(True)
                    ClearChokeStatus()
                    Solver(runsolverEnum.runsolverNewRun, False, "", -1, False)
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop
                    UpdateOptimizationParameters(False)
                    If SolverError Then
                        If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop
                        SolverError = SolverErrorEnum.NO_ERRORS
                    End If
                    TotalOptimizationCalls = TotalOptimizationCalls + 1
                    FORMIterate.TXT_Opt_Iter.Text = ToSTR(TotalOptimizationCalls)
                    FORMIterate.TXT_Cost.Text = GetObjectiveString(2)
                    FORMIterate.TXT_BestCost.Text = GetBestObjective(1)
                    Application.DoEvents()
                    If ObjectiveStatus = 3 Then GoTo ExitErrorPoint

                Loop While ObjectiveStatus > 0
                'Latch whether original NLP (GRG2 solution) was feasible before violated constraints are changed
                If ConstraintViolated(Objective, False) Then
                    SolverError = SolverErrorEnum.CONTINUOUS_INFEASIBLE_ERROR
                    GoTo ExitOptimizeLoop
                End If
            End If
        End If
' Resume target for status 2, used only at level 5. On first entry it reports the continuous cost
' and initializes DOC for Method 4 or below and the GA otherwise. Method 4 announces a continuous
' phase first.
DiscreteOptimLoop:
        If IsAutomatedSizingUsedAny Then

            If OptimizationData.OptimizeLevel = 5 Then
                ObjectiveStatus = 0 ' reset objective status if optimize level = discrete

                'entering discrete optimization phase
                If CurrentOptimizationStatus <= 1 Then
                    If OptimizationData.Method <= 3 Or IsGAContinuousTypeMethod() Then
                        particularRepeatedMsg = "Continuous cost was... " & GetObjectiveString(2) & " (" & CostSettings.UserCostUnits & ")"
                        particularRepeatedMsg = particularRepeatedMsg & "  (Solver Calls = " & FORMIterate.TXT_Opt_Iter.Text & ", Time = " & FORMIterate.TXT_Time.Text & ") ..."
                        Solver3.AddMessageToIterateForm(particularRepeatedMsg)
                    End If
                    If OptimizationData.Method <> 4 Then
                        Solver3.AddMessageToIterateForm("Performing discrete optimization...")
                    Else
                        Solver3.AddMessageToIterateForm("Performing continuous optimization...")
                    End If
                    If OptimizationData.Method <= 4 Then InitializeDOC() Else InitializeGA()
                    Application.DoEvents()
                End If

                'if the level is discrete optimization then
                'optimization has been initiated
                CurrentOptimizationStatus = 2
                OptimizeDoneFlag = False
                GAIndex = 0

                Do
                    If OptimizationData.Method <= 4 Then
                        Optimization.OptimizeDiscrete(ObjectiveStatus, OptimizeDoneFlag)
                        If ObjectiveStatus = 0 And SolverError = SolverErrorEnum.NO_ERRORS Then

                            'the flag changes values depending on methods
                        End If


                        ' PenaltyPhase 1 marks the switch from the continuous part of Method 4 to
                        ' its discrete part. The message is shown once, and the phase then moves
                        ' to 2.
                        If PenaltyPhase = 1 Then
                            particularRepeatedMsg = "Continuous cost was... " & GetObjectiveString(2)
                            particularRepeatedMsg = particularRepeatedMsg & "  (Solver Calls = " & FORMIterate.TXT_Opt_Iter.Text & ", Time = " & FORMIterate.TXT_Time.Text & ") ..."
                            Solver3.AddMessageToIterateForm(particularRepeatedMsg)
                            Solver3.AddMessageToIterateForm("Performing discrete optimization...")
                            PenaltyPhase = 2
                        End If
                    ElseIf OptimizationData.Method >= 5 Then
                        ' GAIndex restarts at 0 on each entry into this loop.
                        OptimizeGA(ObjectiveStatus, GAIndex)
                    End If
                    If SolverError Then
                        If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop
                        SolverError = SolverErrorEnum.NO_ERRORS
                    End If

                    'set Varaibles to New Values
                    UpdateLinkedParameters()

                    SetupSolverOnlyArrays_DiameterDependent()

                    SetRelaxationParams(True)

                    ClearChokeStatus()

                    Solver(runsolverEnum.runsolverNewRun, False, "", -1, False)
                    'cancel solver run if the user hit the cancel button.
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop

                    UpdateOptimizationParameters(False)
                    ' Failed solves never stop the search unless cancelled. For Method 5 or a
                    ' continuous-type GA they also set GAFailed.
                    If SolverError Then
                        If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitOptimizeLoop
                        If OptimizationData.Method = 5 Or IsGAContinuousTypeMethod() Then

                            SolverError = SolverErrorEnum.NO_ERRORS
                            GAFailed = True
                        Else
                            SolverError = SolverErrorEnum.NO_ERRORS
                        End If
                    End If

                    TotalOptimizationCalls = TotalOptimizationCalls + 1
                    'Objective was previously set to 5 if method was GA only (not discrtese)
                    With FORMIterate
                        .TXT_Opt_Iter.Text = ToSTR(TotalOptimizationCalls)
                        .TXT_Cost.Text = GetObjectiveString(2)
                        ' Best cost uses objective type 1 while Method 4 is still in its
                        ' continuous phase (PenaltyPhase 0), and type 2 otherwise.
                        If OptimizationData.Method = 4 And PenaltyPhase = 0 Then
                            'only exceptation is using modern and just doing continuous phase - which is still objective type 1
                            .TXT_BestCost.Text = GetBestObjective(1)
                        Else
                            .TXT_BestCost.Text = GetBestObjective(2)
                        End If
                        Application.DoEvents()
                    End With
                Loop While ObjectiveStatus > 0

                ' An infeasible discrete result falls through to ExitOptimizeLoop with an error
                ' set, so the output file is deleted and the model reset.
                If ConstraintViolated(Objective, False) Then SolverError = SolverErrorEnum.DISCRETE_INFEASIBLE_ERROR

            End If

        End If

' Reached on normal completion and also by cancels and optimization failures. The branches below
' keep the output file only when SolverError is NO_ERRORS and the iterate form was not cancelled,
' and otherwise delete it and reset the model.
ExitOptimizeLoop:

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            WriteDebugLineToFile("RunSolver: Finishing up", 0, "", 1, 0)
        End If

        If IsAutomatedSizingUsedAny() Then
            If CostSettings.CostLevel > 0 Then
                CalcFinalCosts()
            End If
            SendFinalMessages()
            ' A successful sizing run at level 4 or higher copies optimized continuous data into
            ' every pipe, then writes output and the cost report and refreshes the min and max
            ' diameters. Other successful sizing runs compute final DH first.
            If OptimizationData.OptimizeLevel >= 4 And Not FORMIterate.Cancelled And SolverError = SolverErrorEnum.NO_ERRORS Then
                TransferContinuousDataToPipes()


                For k = 1 To MaxPipeIndex
                    PipeObj(k).UpdateOptimizedParams()
                Next
                TransOutFile.WriteCurrentOutput()

                TransOutFile.WriteCostReportData()
                'update min/max diameters

                FindMaxMinDia()

                TransOutFile.CloseFile(False)
            ElseIf Not FORMIterate.Cancelled And SolverError = SolverErrorEnum.NO_ERRORS Then
                CalcFinalDH()
                TransOutFile.WriteCurrentOutput()
                TransOutFile.WriteCostReportData()
                TransOutFile.CloseFile(False)
            Else
                TransOutFile.CloseAndDeleteFile()
                ResetModelToOnCancel()

            End If
        Else
            ' Steady output was already written inside the loop, so only costs (transient) and the
            ' cost report remain before the file is kept.
            If Not FORMIterate.Cancelled And SolverError = SolverErrorEnum.NO_ERRORS Then
                If TransientAnalysis And CostSettings.CostLevel > 0 Then
                    CalcFinalCosts()
                End If
                TransOutFile.WriteCostReportData()
                TransOutFile.CloseFile(False)
            Else
                TransOutFile.CloseAndDeleteFile()
                ResetModelToOnCancel()

            End If
            SendFinalMessages()
        End If
        'save results as initial guess, if applicable
        If SolverError = SolverErrorEnum.NO_ERRORS And OutputData.AutoTransfer = 1 And Not FORMIterate.Cancelled Then
            ' Results become the next initial guess only below optimize level 4, with AutoTransfer
            ' on and no error or cancel.
            If OptimizationData.OptimizeLevel < 4 Then SaveResultsAsInitialGuess(False)
        End If

        'set optimization control variable for resuming
        CurrentOptimizationStatus = 0

        'set default button on IterateForm
        With FORMIterate.BTN_ViewOutput
            If .Enabled And .Visible Then .Focus()
        End With

        'automatically close iterate form if no errors and user
        'asked for output to printer or file
        If SolverError <> SolverErrorEnum.CANCEL_SOLVER Then
            ' The iterate form closes itself on a timer after any run not cancelled. In batch mode
            ' StartTimer gets 1, and interactively it gets 5, but only when output goes to a
            ' printer or file.
            If Not BatchMode Then
                If OutputData.OutputToPrinter = 1 Or OutputData.OutputToFile = 1 Then
                    FORMIterate.UseTimer = True
                    FORMIterate.StartTimer(5)
                End If
            Else
                FORMIterate.UseTimer = True
                FORMIterate.StartTimer(1)
            End If
        End If
        ' The optimization file is closed when GSC or automated sizing was in use, and both
        ' branches do the same.
        If OptimizeFlag Then
            CloseOptFile()
        ElseIf IsAutomatedSizingUsedAny() Then
            CloseOptFile()
        End If
        Exit Sub
' A valve junction nodes error on the first pass turns the extended view off, clears Err and
' retries setup once from SolverLoopPoint.
ExitErrorPoint:
        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            WriteDebugLineToFile("RunSolver: Error occurred, cleaning up", 0, "", 1, 0)
        End If

        If SolverError = SolverErrorEnum.VALVE_JCT_NODES_ERROR And numErrorTraps <= 1 Then
            Err.Clear()
            FORMMDI.MNU_ViewExtended(False)
            GoTo SolverLoopPoint
        End If

        ' Otherwise the output file is deleted and the optimization status cleared, so a later
        ' resume starts from scratch.
        TransOutFile.CloseAndDeleteFile()
        CurrentOptimizationStatus = 0

        ' Cancel and setup errors get no generic message here. Other errors record Exec_Time and
        ' show the message, then either leave the iterate form open titled Error with Pause
        ' disabled, or close it in batch mode.
        If SolverError <> SolverErrorEnum.CANCEL_SOLVER AndAlso SolverError <> SolverErrorEnum.OPTIMIZATION_SETUP_ERROR AndAlso SolverError <> SolverErrorEnum.GSC_SETUP_ERROR Then

            Exec_Time = CurrentRunTime(StartTime)
            TempStr2 = "Error occurred while running Solver." & vbCrLf & GetErrorMessage(SolverError)
            ShowMessage(TempStr2, vbInformation, -1)
            If Not BatchMode Then
                Solver3.AddMessageToIterateForm("Error occurred running solver. " & GetErrorMessage(SolverError))
                FORMIterate.Text = "Error"
                FORMIterate.BTN_Pause.Enabled = False
                Application.DoEvents()
            Else
                FORMIterate.Close()
            End If

        End If
        If OptimizeFlag Then
            CloseOptFile()
        ElseIf IsAutomatedSizingUsedAny() Then
            CloseOptFile()
        End If


        Exit Sub

' Graph-mode failures report IterationInfo along with the error and return ErrorFlag = True to the
' caller, leaving files untouched.
ExitSolverErrorRun:
        TempStr2 = "Error occurred while running Solver." & IterationInfo & vbCrLf & GetErrorMessage(SolverError)
        ShowMessage(TempStr2, vbInformation, -1)
        ErrorFlag = True
        Exit Sub
' Reached when a configuration, pump-curve or system-pressure check fails. No message is shown
' here, the iterate form is closed and released, and the output file is deleted.
ExitSolverRun:

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            WriteDebugLineToFile("RunSolver: Exiting", 0, "", 1, 0)
        End If
        CurrentOptimizationStatus = 0
        Err.Clear()
        If FORMIterate IsNot Nothing Then
            FORMIterate.Close()
            FORMIterate = Nothing
        End If
        TransOutFile.CloseAndDeleteFile()
        If OptimizeFlag Then
            CloseOptFile()
        ElseIf IsAutomatedSizingUsedAny() Then
            CloseOptFile()
        End If

    End Sub
End Module
