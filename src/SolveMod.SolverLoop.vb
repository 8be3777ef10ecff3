' Runs a steady-state network solution as nested loops that share module-level state (SolverError,
' NEQNS, maxIter, COMPDATA, the Total*Iterations counters and the LocalIteration* arrays). Each
' flow iteration updates resistances and then runs a Newton pressure solve: it builds the function
' vector and the Jacobian, solves the linear system by the chosen elimination method and feeds the
' result to UpdatePressures. Flow balance, concentration and energy updates follow in that order.
' After the flow loop, an outflow-group pass re-solves concentration and energy. The outer loop
' then restores a lumped-method start or checks special junction states, rebuilding the model and
' repeating when needed. CheckPressures is the convergence test paired with SaveCurrentPressures
' when the exhaustive pressure tolerance is on.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod

	'******************************************************************************************************************
	'Purpose:        Contains the routines that get the equations ready for solution and
	'                actually solve the equations by Newton-Raphson

	'********************************************************************************************************************
	'ROUTINE:   Solver

	'DESCRIPTION:
	' This is the main routine that sets up the equations and solves them
    ''' <summary>
    ''' Runs flow iterations, each a Newton pressure solve followed by flow, concentration and
    ''' energy balances. The outer loop repeats while the lumped-method start or a junction state
    ''' change calls for a rerun. Callers read SolverError, ErrorFlag and SpecialJctsChanged
    ''' afterwards.
    ''' </summary>
    Public Sub Solver(Optional ByRef RunSolverFlag As runsolverEnum = runsolverEnum.runsolverNewRun, Optional ByRef ErrorFlag As Boolean = False, Optional ByRef IterationInfo As String = "", Optional ByRef CurrentTimeStep As Integer = -1, Optional ByRef SpecialJctsChanged As Boolean = False)
        'RunSolverFlag = runsolverNewRun         New Solver run
        '                runsolverResume         Continuing a run
        '                runsolverGraph          System Curve call

        '*****************************************************************************************************************
        'LOCAL VARIABLES:
        Dim i As Integer 'Counters
        ' VB locals start False, so the first test of the flow loop passes before any of the
        ' Solved* flags has been assigned.
        Dim SolvedPressure As Boolean 'Pressure solution converged
        Dim SolvedFlow As Boolean 'Does the flow balance eq.
        ' Filled by ReCalcFlowGroups. Its value after the outflow recalculation decides whether
        ' the extra concentration and energy pass runs.
        Dim SolvedFlowCheck As Boolean '
        ' Set by UpdateCompressorAndControlValveVolFlows. True triggers a remap of leg types,
        ' known flows, flow groups and dependent flows inside the outflow pass.
        Dim CompFlowsChanged As Boolean 'Compressor and control valve flows changed
        Dim SolvedC As Boolean 'Is concentration solution complete
        Dim SolvedEnergy As Boolean 'Solved TH equations
        ' Passed to RUpdate at the start of each flow iteration. When CheckRelaxResistance is on,
        ' a value above ResistanceTol keeps the flow loop going even after the flow balance has
        ' converged.
        Dim RMax As Double 'Largest Resistance change Ratio
        ' Counts Newton solves in one pressure loop. The loop runs while the count is at most
        ' maxIter, so a count above maxIter means the solve ran out of iterations.
        Dim PressureConvergenceIterations As Integer 'Iteration Counters
        Dim FlowIterations As Integer
        Dim InfoMessage As String
        'JacobianMat() needs to be indexed starting at 0
        Dim JacobianMat(,) As Double
        ' Holds the function values on entry to the elimination routine and is then handed to
        ' UpdatePressures as the solved correction vector.
        Dim FuncVector() As Double
        ' Read from MatrixMethod once per flow iteration; any value not listed in the Select Case
        ' falls back to standard Gauss elimination.
        Dim MethodUsed As Integer
        Dim ConcentrationIterations As Integer
        Dim EnthalpyIterations As Integer ' energy iterations
        ' Counts forced extra iterations caused by stored local-iteration records. It is reset on
        ' every outer pass and again before the outflow pass, and capped by
        ' MaxLocalIterationRetries.
        Dim LocalRetries As Integer
        ' These three snapshots let a system-curve (graph) call restore the global iteration
        ' totals on every exit path, so graph runs leave the counters as they found them.
        Dim SavedPressureConvergenceIterations As Integer
        Dim SavedEnthalpyIterations As Integer
        Dim SavedFlowIterations As Integer
        Dim LocalRetryMessage As String
        ' Number of local-iteration records left at the end of the flow loop. The outflow pass
        ' trims the record arrays back to this count on every pass, so earlier records stay and
        ' records from the previous pass are dropped.
        Dim IterationsToredtB4LocalTries As Integer
        Dim CheckResult As Integer
        Dim FlowIter As Integer

        ' Every later error test compares against NO_ERRORS, so the error state must be cleared
        ' before any update routine runs.
        SolverError = SolverErrorEnum.NO_ERRORS

        'Dimension equation matrix and vectors
        If NEQNS > 0 Then
            ' Arrays are only sized when there are pressure equations; with NEQNS = 0 the whole
            ' Newton block is skipped and the arrays stay unallocated.
            ReDim FuncVector(NEQNS) 'Function Values
            ReDim JacobianMat(NEQNS, NEQNS) 'Jacobian Matrix
        End If

        'If using lumped adiabatic method to initialize, then save actual method and
        'select lumped adiabatic
        If COMPDATA.SolutionData.UseLumpedMethodToInitialize And COMPDATA.SolutionData.SolutionMethod <= SolutionMethodEnum.SolutionMethodAdiabaticHomogeneousConstVelocity Then
            ' ActualMethodSelected keeps the user's method while the run starts with the const-Z
            ' approximate adiabatic method; -1 means no such start is pending. The test depends on
            ' the enum order of the solution methods.
            ActualMethodSelected = COMPDATA.SolutionData.SolutionMethod
            COMPDATA.SolutionData.SolutionMethod = SolutionMethodEnum.SolutionMethodConstZApproxAdiabatic
        Else
            ActualMethodSelected = -1
        End If

        'Dynamic two-phase mixture properties are neglected during the initialization steps
        'but included during the final solution
        SOLVMOD2.UpdateDynamicMixtureFlags()

        ' Output flag for the caller; it is only set True when a special junction state change
        ' forces a rebuild and rerun.
        SpecialJctsChanged = False

        ' Graph calls snapshot the totals here and restore them at the end, on the graph error
        ' path and after ProcessError.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            SavedPressureConvergenceIterations = TotalPIterations
            SavedEnthalpyIterations = TotalTHIterations
            SavedFlowIterations = TotalFlowIterations
        End If
        FlowIter = TotalFlowIterations

        'Start the equation solution if no errors were present in SetUp subroutine
        Do
            ' Each outer pass starts a fresh flow loop; FlowIter is reset here, so the final
            ' convergence test only sees the last pass.
            SolvedFlow = False
            FlowIter = 0
            LocalRetries = 0

            'Repeat this loop for the total number of iterations required
            'Ensure that the maximum iteration number has not been reached.
            Do While Not (SolvedPressure And SolvedFlow And SolvedEnergy And SolvedC) And FlowIter <= maxIter
                ' Local-iteration records are cleared every flow iteration, so the retry test at
                ' the bottom of this loop only sees records produced during this iteration.
                NumLocalIterationStored = 0
                Erase LocalIterationMsg
                Erase LocalIterationObj
                Erase LocalIterationCode
                Erase LocalIterationValue
                Erase LocalIterationTolerance

                FlowIter = FlowIter + 1

                'Initialize  Iteration parameters
                PressureConvergenceIterations = 0
                EnthalpyIterations = 0
                ConcentrationIterations = 0
                ' Resistances are updated before the Jacobian is built; RMax from this call is
                ' what the CheckRelaxResistance test later uses.
                RUpdate(False, RMax)
                If FlowIter = 1 Then
                    ' On the first flow iteration, frictionless variable-flow legs send control to
                    ' ProcessIterate. That ends a normal run at once with SolverError unchanged; a
                    ' graph run first restores the saved counters.
                    If FrictionlessVariableFlowLegsExist() Then GoTo ProcessIterate 'Quick fix for initial run with only a frictionless compressor
                End If
                ' An error from RUpdate goes to ProcessError, which also adds FlowIter to
                ' TotalFlowIterations.
                If SolverError <> SolverErrorEnum.NO_ERRORS Then GoTo ProcessError

                'Assume converged on the first call to UpdatePressures
                SolvedPressure = True
                SolvedEnergy = False
                SolvedC = False

                If NEQNS > 0 Then
                    ' From here on pressure convergence must come from UpdatePressures (or
                    ' CheckPressures), not from the default above.
                    SolvedPressure = False 'Assume not solved if we get here
                    'We want to go thru one complete iteration, before testing for convergence

                    'Updating of the control valve resistance must be done before calculating
                    'the jacobian and function vector
                    MethodUsed = COMPDATA.SolutionData.MatrixMethod 'Controls which method to use in solving equations

                    ' Choke status is refreshed before the first function vector and Jacobian, and
                    ' again after every pressure update so the next Newton step uses the current
                    ' status.
                    SOLVMOD2.UpdateCriticalPressureStatusInLegs() 'Update Choke status

                    If COMPDATA.SolutionData.UseExhaustivePressureTolerance Then
                        ' Paired with the CheckPressures call after the Newton loop, which can
                        ' overwrite SolvedPressure using the exhaustive tolerance test.
                        SaveCurrentPressures(0)
                    End If
                    'Solve Equations
                    Do While Not SolvedPressure And PressureConvergenceIterations <= maxIter

                        ' The loop stops on convergence reported by UpdatePressures or when this
                        ' count passes maxIter; an error from UpdatePressures leaves through
                        ' ProcessIterate instead.
                        PressureConvergenceIterations = PressureConvergenceIterations + 1

                        'Set up Function Vector
                        FVector(FuncVector)
                        'Set up Jacobian Matrix
                        JacobianDiag(JacobianMat)
                        'Add extra pressure sensitivities from all off-diagonal loops
                        JacobianOffDiag(JacobianMat)
                        'Solve for delta pressure vector
                        Dim RowOpsNeeded As Boolean
                        RowOpsNeeded = True
                        ' The function vector, the Jacobian diagonal and the off-diagonal loop
                        ' sensitivities must all be complete before elimination; the chosen
                        ' routine works on JacobianMat and FuncVector in place for NEQNS
                        ' equations.
                        Select Case MethodUsed
                            Case MatrixSolnMethodEnum.MatrixSolnMethodStandardGauss
                                GaussElimMod.GaussElimStandard(JacobianMat, FuncVector, NEQNS)
                            Case MatrixSolnMethodEnum.MatrixSolnMethodLUD
                                GaussElimMod.LUD(JacobianMat, FuncVector, NEQNS)
                            Case MatrixSolnMethodEnum.MatrixSolnMethodGaussJordan
                                GaussElimMod.GaussElimWithPivoting(JacobianMat, FuncVector, NEQNS)
                            Case Else
                                GaussElimMod.GaussElimStandard(JacobianMat, FuncVector, NEQNS)
                        End Select
                        ' Normal and graph runs differ only in the last flag passed to
                        ' UpdatePressures.
                        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                            UpdatePressures(FuncVector, SolvedPressure, PressureConvergenceIterations, FlowIter, True)
                        Else
                            UpdatePressures(FuncVector, SolvedPressure, PressureConvergenceIterations, FlowIter, False)
                        End If
                        RowOpsNeeded = False

                        'update choke status to be used in good equation.
                        SOLVMOD2.UpdateCriticalPressureStatusInLegs()

                        ' A pressure update error leaves through ProcessIterate, which skips the
                        ' ProcessError iteration count.
                        If SolverError <> SolverErrorEnum.NO_ERRORS Then

                            ' Graph calls, optimisation runs under gscAccessUse with calls made,
                            ' and active optimisation report failure through ErrorFlag. Every
                            ' other run records the elapsed time instead.
                            If RunSolverFlag = runsolverEnum.runsolverGraph _
                                Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) _
                                Or CurrentOptimizationStatus >= 1 Then
                                ErrorFlag = True
                            Else
                                Exec_Time = CurrentRunTime(StartTime)
                            End If

                            GoTo ProcessIterate
                        End If

                    Loop

                    ' Runs once after the Newton loop with CheckType 0, so every junction index is
                    ' compared, and its result replaces SolvedPressure for the flow loop test.
                    If COMPDATA.SolutionData.UseExhaustivePressureTolerance Then CheckPressures(SolvedPressure, PressureConvergenceIterations, EnthalpyIterations, FlowIter, True, 0)

                    'increment total number of iterations
                    TotalPIterations = TotalPIterations + PressureConvergenceIterations

                    ' More than maxIter Newton steps means the pressure solve failed; interactive
                    ' runs also get a message box and a reset of controlled discharge pressure
                    ' junctions.
                    If PressureConvergenceIterations > maxIter Then

                        If RunSolverFlag = runsolverEnum.runsolverGraph Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) Or CurrentOptimizationStatus >= 1 Then
                            ErrorFlag = True
                        Else
                            Exec_Time = CurrentRunTime(StartTime)

                            InfoMessage = "Did not converge on pressure solution in " & VB6.Format(maxIter, "####") & " iterations." & IterationInfo
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                            ShowMessage(InfoMessage, 64, -1)
                            ResetControlledDischargePressureJcts()
                        End If

                        ' The error code is set in every context; only the ErrorFlag and message
                        ' handling depend on the kind of run.
                        SolverError = SolverErrorEnum.PRESSURE_CONVERGENCE_ERROR
                        GoTo ProcessIterate
                    End If

                End If

                'Don't use the flow balance option
                If Not COMPDATA.SolutionData.FlowBalance Then
                    'Assume solution is correct for each iteration
                    SolvedFlow = True
                Else
                    ' Spray junction areas are refreshed before UpdateFlow, and again after
                    ' UpdateVolBalJcts when spray or GENBO junctions exist, so connected leg flows
                    ' follow the updated junction flows.
                    UpdateSprayJcts() 'Update spray jct area array if necessary

                    ' Normal runs pass True for both flags and runsolverNewRun; graph runs pass
                    ' False and runsolverResume, with SolvedFlow assumed True.
                    If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                        'is solution different from first iteration
                        UpdateFlow(SolvedFlow, FlowIter, True, True, runsolverEnum.runsolverNewRun)
                    Else
                        UpdateFlow(SolvedFlow, FlowIter, False, False, runsolverEnum.runsolverResume) 'SolvedFlow assumed TRUE for Graph

                    End If

                    UpdateVolBalJcts()

                    'Adjust the connected leg flow after the special jct flow is updated
                    If COMPDATA.NumberOfComponentTypes(JctTypeEnum.JctTypeSPRAY) + COMPDATA.NumberOfComponentTypes(JctTypeEnum.JctTypeGENBO) > 0 Then UpdateSprayJcts()

                    If SolverError <> SolverErrorEnum.NO_ERRORS Then
                        GoTo ProcessError
                    Else
                        'recalculate 'free' leg flows for flow balance eq.
                        SOLVMOD2.ReCalcFlowGroups(CLegObject.leggroupEnum.leggroupDependent, CLegObject.leggroupEnum.leggroupInflow, SolvedFlowCheck)
                        If SolverError <> SolverErrorEnum.NO_ERRORS Then
                            If RunSolverFlag = runsolverEnum.runsolverGraph Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) Or CurrentOptimizationStatus >= 1 Then
                                ErrorFlag = True
                            Else
                                Exec_Time = CurrentRunTime(StartTime)
                            End If
                            GoTo ProcessError
                        End If
                        If COMPDATA.SolutionData.CheckRelaxResistance Then
                            ' For example, with ResistanceTol = 0.01 and RMax = 0.05 a converged
                            ' flow balance is still marked unsolved, giving another flow
                            ' iteration.
                            If SolvedFlow And RMax > COMPDATA.SolutionData.ResistanceTol Then SolvedFlow = False
                        End If
                    End If
                End If

                If COMPDATA.SolutionData.ConcentrationBalance Then
                    ' Concentrations get one update per flow iteration; the flow loop itself
                    ' provides the repetition.
                    ConcentrationIterations = 1
                    If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                        SOLVMOD2.UpdateConcentrations(SolvedC, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, True, False)
                    Else
                        SOLVMOD2.UpdateConcentrations(SolvedC, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, False, False)
                    End If

                    ' The global concentration count grows by one per call, whatever count
                    ' UpdateConcentrations works with internally.
                    TotalCIterations = TotalCIterations + 1
                    If SolverError <> SolverErrorEnum.NO_ERRORS Then
                        If RunSolverFlag = runsolverEnum.runsolverGraph Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) Or CurrentOptimizationStatus >= 1 Then
                            ErrorFlag = True
                        Else
                            Exec_Time = CurrentRunTime(StartTime)
                        End If
                        GoTo ProcessError
                    End If
                Else
                    SolvedC = True
                End If

                ' Energy is not solved for the homogeneous constant velocity method; that case,
                ' like a disabled energy balance, marks energy as solved.
                If COMPDATA.SolutionData.EnergyBalance And COMPDATA.SolutionData.SolutionMethod <> SolutionMethodEnum.SolutionMethodHomogeneousConstantVelocity Then
                    EnthalpyIterations = 1
                    If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                        SOLVMOD2.UpdateEnthalpies(SolvedEnergy, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, CLegObject.leggroupEnum.leggroupInflow, True, False, True)
                    Else
                        SOLVMOD2.UpdateEnthalpies(SolvedEnergy, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, CLegObject.leggroupEnum.leggroupInflow, False, False, True)
                    End If
                    TotalTHIterations = TotalTHIterations + 1
                    If SolverError <> SolverErrorEnum.NO_ERRORS Then
                        If RunSolverFlag = runsolverEnum.runsolverGraph Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) Or CurrentOptimizationStatus >= 1 Then
                            ErrorFlag = True
                        Else
                            Exec_Time = CurrentRunTime(StartTime)
                        End If
                        GoTo ProcessError
                    End If

                Else
                    SolvedEnergy = True
                End If

                ' Pump pressure-rise arrays are refreshed only when compressors or fans are
                ' present.
                If COMPDATA.NumberOfComponentTypes(JctTypeEnum.JctTypeCMPR) + COMPDATA.NumberOfComponentTypes(JctTypeEnum.JctTypeFAN) > 0 Then UpdatePumpDPArrays()

                'Don't get out too quickly
                If FlowIter <= 1 Or EnthalpyIterations > 1 Then
                    'Assume not solved to guarantee
                    'at least two press. conv. iterations
                    SolvedFlow = False
                End If

                ' When everything has converged but local-iteration records were stored, one more
                ' flow iteration is forced, up to MaxLocalIterationRetries times per outer pass.
                ' With a limit of 3, at most three such retries occur.
                If (SolvedPressure And SolvedFlow And SolvedEnergy And SolvedC) AndAlso NumLocalIterationStored > 0 AndAlso LocalRetries < COMPDATA.SolutionData.MaxLocalIterationRetries Then
                    LocalRetries = LocalRetries + 1
                    SolvedFlow = False
                    ' The retry message is shown under different conditions depending on whether a
                    ' sizing mode is active: the gscAccess state with no sizing, the optimisation
                    ' level otherwise.
                    If FORMMDI.APS_ANS_SizingMode = APS_ANS_SizingModeEnum.APS_ANS_SizingModeNone Then
                        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse AndAlso (RunSolverFlag <> runsolverEnum.runsolverGraph) Then
                            LocalRetryMessage = "A local iteration parameter did not meet required tolerance. Retry #" + ToSTR(LocalRetries) & "."
                            AddMessageToIterateForm(LocalRetryMessage)
                        End If
                    Else
                        If OptimizationData.OptimizeLevel <= 2 AndAlso (RunSolverFlag <> runsolverEnum.runsolverGraph) Then
                            LocalRetryMessage = "A local iteration parameter did not meet required tolerance. Retry #" + ToSTR(LocalRetries) & "."
                            AddMessageToIterateForm(LocalRetryMessage)
                        End If
                    End If
                End If

                ' A failed GA in automated sizing ends the run through ProcessIterate without
                ' setting SolverError here.
                If IsAutomatedSizingUsedAny() AndAlso GAFailed AndAlso RunSolverFlag <> runsolverEnum.runsolverGraph Then
                    Exec_Time = CurrentRunTime(StartTime)
                    GoTo ProcessIterate
                End If

                ' Graph calls pump the message queue so a Cancel on FormCancelGlobal can be seen;
                ' cancelling sets ErrorFlag and restores the saved counters.
                If RunSolverFlag = runsolverEnum.runsolverGraph AndAlso FormCancelGlobal IsNot Nothing Then
                    System.Windows.Forms.Application.DoEvents()
                    If FormCancelGlobal.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                        ErrorFlag = True
                        GoTo ProcessGraphError
                    End If
                End If
            Loop

            ' Snapshot taken before the outflow recalculation so any records it adds can be
            ' detected.
            IterationsToredtB4LocalTries = NumLocalIterationStored
            If COMPDATA.SolutionData.FlowBalance Then
                ' Outflow groups are recalculated once after the flow loop; the first pass of the
                ' loop below relies on this result.
                SOLVMOD2.ReCalcFlowGroups(CLegObject.leggroupEnum.leggroupOutflow, CLegObject.leggroupEnum.leggroupOutflow, SolvedFlowCheck)
                If SolverError <> SolverErrorEnum.NO_ERRORS Then GoTo ProcessError
                ' New local-iteration records from that recalculation force the extra pass even
                ' when the flow groups reported a solution, unless the retry limit is reached.
                If NumLocalIterationStored > IterationsToredtB4LocalTries AndAlso LocalRetries < COMPDATA.SolutionData.MaxLocalIterationRetries Then
                    SolvedFlowCheck = True
                End If

                ' Concentration and energy are re-solved for the outflow group with counters and
                ' retries reset, since the outflow legs changed after their last update.
                If SolvedFlowCheck Then
                    SolvedEnergy = False
                    SolvedC = False
                    EnthalpyIterations = 0
                    ConcentrationIterations = 0
                    LocalRetries = 0

                    FlowIterations = 0

                    ' Ends when both solutions converge or a counter passes maxIter;
                    ' EnthalpyIterations grows by one per pass whenever the energy balance is
                    ' active.
                    Do While Not (SolvedEnergy And SolvedC) And EnthalpyIterations <= maxIter And ConcentrationIterations <= maxIter

                        FlowIterations = FlowIterations + 1
                        ' Each pass restarts from the snapshot count, and the arrays are trimmed
                        ' with ReDim Preserve (or erased at zero) so only records from the flow
                        ' loop remain.
                        NumLocalIterationStored = IterationsToredtB4LocalTries


                        If NumLocalIterationStored > 0 Then
                            ReDim Preserve LocalIterationMsg(NumLocalIterationStored)
                            ReDim Preserve LocalIterationObj(NumLocalIterationStored)
                            ReDim Preserve LocalIterationCode(NumLocalIterationStored)
                            ReDim Preserve LocalIterationValue(NumLocalIterationStored)
                            ReDim Preserve LocalIterationTolerance(NumLocalIterationStored)
                        Else
                            Erase LocalIterationMsg
                            Erase LocalIterationObj
                            Erase LocalIterationCode
                            Erase LocalIterationValue
                            Erase LocalIterationTolerance
                        End If

                        ' Each pass of this loop adds one to the global flow count, on top of the
                        ' FlowIter total added after it.
                        TotalFlowIterations = TotalFlowIterations + 1
                        'Make sure the flows through variable flow legs are correct
                        SOLVMOD2.UpdateCompressorAndControlValveVolFlows(CompFlowsChanged)

                        'If comp and ctl flows changed then recalc the leg types and variable flows
                        If CompFlowsChanged Then
                            SetSummedLegTypesToVariable()
                            MapKnownFlows(False)
                            SOLVMOD2.MapFlowGroups()
                            UpdateDependentFlows()

                        End If
                        ' The first pass uses the outflow recalculation done just before this
                        ' loop; later passes repeat it after the flows may have changed.
                        If FlowIterations > 1 Then
                            'recalculate 'free' leg flows for flow balance eq.
                            SOLVMOD2.ReCalcFlowGroups(CLegObject.leggroupEnum.leggroupOutflow, CLegObject.leggroupEnum.leggroupOutflow, SolvedFlowCheck)
                        End If

                        If COMPDATA.SolutionData.ConcentrationBalance Then
                            TotalCIterations = TotalCIterations + 1
                            If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                                SOLVMOD2.UpdateConcentrations(SolvedC, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, True, False)
                            Else
                                SOLVMOD2.UpdateConcentrations(SolvedC, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, False, False)
                            End If

                        Else
                            SolvedC = True
                        End If

                        If COMPDATA.SolutionData.EnergyBalance And ( _
                            COMPDATA.SolutionData.SolutionMethod <> SolutionMethodEnum.SolutionMethodHomogeneousConstantVelocity) Then
                            ' The count rises before UpdateEnthalpies, so the first pass of this
                            ' loop calls it with EnthalpyIterations = 1.
                            EnthalpyIterations = EnthalpyIterations + 1
                            If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                                SOLVMOD2.UpdateEnthalpies(SolvedEnergy, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, CLegObject.leggroupEnum.leggroupOutflow, True, False, True)
                            Else
                                SOLVMOD2.UpdateEnthalpies(SolvedEnergy, PressureConvergenceIterations, EnthalpyIterations, ConcentrationIterations, FlowIter, CLegObject.leggroupEnum.leggroupOutflow, False, False, True)
                            End If
                        Else
                            SolvedEnergy = True
                        End If


                        ' An error from either update leaves through ProcessError, which adds
                        ' FlowIter to TotalFlowIterations.
                        If SolverError <> SolverErrorEnum.NO_ERRORS Then
                            If RunSolverFlag = runsolverEnum.runsolverGraph Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) Or CurrentOptimizationStatus >= 1 Then
                                ErrorFlag = True
                            Else
                                Exec_Time = CurrentRunTime(StartTime)
                            End If
                            GoTo ProcessError
                        End If

                        ' Same retry rule as in the flow loop, but only records added since the
                        ' snapshot count, and it forces another pass by clearing SolvedEnergy.
                        If SolvedEnergy And SolvedC AndAlso NumLocalIterationStored > IterationsToredtB4LocalTries AndAlso LocalRetries < COMPDATA.SolutionData.MaxLocalIterationRetries Then
                            LocalRetries = LocalRetries + 1
                            SolvedEnergy = False
                            If FORMMDI.APS_ANS_SizingMode = APS_ANS_SizingModeEnum.APS_ANS_SizingModeNone Then
                                If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse AndAlso (RunSolverFlag <> runsolverEnum.runsolverGraph) Then
                                    LocalRetryMessage = "A local iteration parameter did not meet required tolerance. Retry #" + ToSTR(LocalRetries) & "."
                                    AddMessageToIterateForm(LocalRetryMessage)
                                End If
                            Else
                                If OptimizationData.OptimizeLevel <= 2 AndAlso (RunSolverFlag <> runsolverEnum.runsolverGraph) Then
                                    LocalRetryMessage = "A local iteration parameter did not meet required tolerance. Retry #" + ToSTR(LocalRetries) & "."
                                    AddMessageToIterateForm(LocalRetryMessage)
                                End If
                            End If
                        End If
                        'Ensure that the maximum iteration number has not
                        'been reached.
                    Loop

                End If 'SolvedFlowCheck Then
            End If 'COMPDATA.SolutionData.FlowBalance Then

            ' Closed legs get their pressures after all flows, concentrations and enthalpies are
            ' final for this pass.
            UpdateClosedLegPressures()

            ' Adds this pass's flow iterations to the running total; graph calls undo this when
            ' the counters are restored.
            TotalFlowIterations = TotalFlowIterations + FlowIter

            ' After a successful lumped start the user's method is restored and the sentinel
            ' reset. No Exit Do is reached on this branch, so the outer loop solves again with the
            ' real method.
            If COMPDATA.SolutionData.UseLumpedMethodToInitialize And ActualMethodSelected > -1 Then
                COMPDATA.SolutionData.SolutionMethod = ActualMethodSelected
                ActualMethodSelected = -1
                If FORMMDI.APS_ANS_SizingMode = APS_ANS_SizingModeEnum.APS_ANS_SizingModeNone Then
                    If OptimizationData.OptimizeLevel <= 2 AndAlso (RunSolverFlag <> runsolverEnum.runsolverGraph) Then
                        InfoMessage = "Model converged using Lumped Adiabatic method"
                        AddMessageToIterateForm(InfoMessage)
                    End If
                Else
                    If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse AndAlso (RunSolverFlag <> runsolverEnum.runsolverGraph) Then
                        InfoMessage = "Model converged using Lumped Adiabatic method"
                        AddMessageToIterateForm(InfoMessage)
                    End If
                End If
                SOLVMOD2.ClearChokeUniqueLegs()
            Else
                ' True means no rerun. If no status check runs, this default lets the Exit Do
                ' below leave the outer loop; a False result from SpecialJctStatus triggers the
                ' rebuild.
                Dim ChokedValvesChanged As Boolean = True
                ' Depends on the enum order of sizing modes: modes up to ADS check junction states
                ' here, the others use the optimisation-level branch below.
                If FORMMDI.APS_ANS_SizingMode <= APS_ANS_SizingModeEnum.APS_ANS_SizingModeADS Then
                    If SpecialJctsInModel And SOLVMOD2.ChokeStatusOK() Then
                        If RunSolverFlag = runsolverEnum.RunSolverTransient OrElse _
                           RunSolverFlag = runsolverEnum.runsolverGraph OrElse _
                           FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                            'Don't check for jct status during initial or final transient runs
                            InfoMessage = ""
                        Else
                            InfoMessage = "Checking for special junction states..."
                            AddMessageToIterateForm(InfoMessage)
                        End If
                        'If not graph type call or if state changes allowed and not a transient run
                        'then check for spec. jct status

                        If (RunSolverFlag = runsolverEnum.runsolverGraph And SystemCurveValveStateChangesAllowed) _
                        Or (RunSolverFlag <> runsolverEnum.runsolverGraph And Not (RunSolverFlag = runsolverEnum.RunSolverTransient And CurrentTimeStep > 0)) Then
                            ' Graph calls check only when system-curve state changes are allowed.
                            ' Transient runs check only at a time step of 0 or below (the default
                            ' is -1), so a transient run at step 5 keeps the default and exits.
                            ChokedValvesChanged = SpecialJctStatus(RunSolverFlag, CurrentTimeStep)
                        End If
                    End If

                ElseIf SpecialJctsInModel And OptimizationData.OptimizeLevel <= 2 AndAlso SOLVMOD2.ChokeStatusOK() Then
                    If RunSolverFlag = runsolverEnum.runsolverGraph OrElse _
                       FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                        InfoMessage = ""
                    Else
                        InfoMessage = "Checking for special junction states..."
                        AddMessageToIterateForm(InfoMessage)
                        'if not system curve run then allow valve state changes
                    End If
                    If RunSolverFlag <> runsolverEnum.runsolverGraph Or SystemCurveValveStateChangesAllowed Then
                        ' This branch always passes -1 as the time step, so no transient step
                        ' limit applies here.
                        ChokedValvesChanged = SpecialJctStatus(RunSolverFlag, -1)
                    End If
                End If

                ' A junction state change rebuilds the model before the next outer pass: leg
                ' status, isolated loops, configuration, reference pressure, known set flows, flow
                ' groups and dependent flows.
                If Not ChokedValvesChanged Then
                    SpecialJctsChanged = True
                    SetModelStatus(False, False, False)

                    'For analysis type steady in APS or ANS, then loop cks for branch legs
                    'do not alter leg status because the system curve is information for the user
                    'and the prevailing conditions are intended to be used by the user
                    If RunSolverFlag <> runsolverEnum.runsolverGraph And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady And FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then
                        ' Only steady, non-graph, non-gscAccessUse runs pass True to
                        ' DetermineLegStatus; every other run uses the False settings.
                        SetModelStatus(True, True, True)
                        DetermineLegStatus(True) 'Ensure that all sys open status jcts are connected (no branch leg cks)
                        DetermineIsolatedLoops()
                    Else
                        'Fix transient runs that end with a choke opening and go into a rerun
                        'Ensure that all sys open status jcts are connected (no branch leg cks)
                        SetModelStatus(True, False, True)
                        DetermineLegStatus(False)
                        DetermineIsolatedLoops()
                    End If

                    ChkConfig(False)

                    'Reset any controlled discharge pressure jcts before sys press check because
                    'isolated loops can generate a temporary control press change

                    CheckResult = ChkSysPress(True, False, False, True)
                    ' A result of 0 means no reference pressure was found; the run ends through
                    ' ProcessIterate with NO_REF_PRESSURE_ERROR.
                    If CheckResult = 0 Then
                        SolverError = SolverErrorEnum.NO_REF_PRESSURE_ERROR
                        GoTo ProcessIterate
                    End If

                    ' Controlled discharge pressure junctions are reset after the first system
                    ' pressure check and before known flows are rebuilt.
                    ResetControlledDischargePressureJcts()

                    For i = 1 To NumSolverLegObjs

                        With SolverLegObj(i)
                            If .LegType = CLegObject.legtypeEnum.legtypeSet _
                                Or .LegType = CLegObject.legtypeEnum.legtypeSetInternal _
                                Or .LegType = CLegObject.legtypeEnum.legtypeSetExternal Then
                                ' Legs of the three set types, indexed from 1 to NumSolverLegObjs,
                                ' get their known flow again from FindKnownFlowInLeg before
                                ' MapKnownFlows runs.
                                .FlowLeg = FindKnownFlowInLeg(i)
                            End If
                        End With
                    Next i

                    SOLVMOD2.ClearChokeStatus()
                    MapKnownFlows(False)
                    SOLVMOD2.MapFlowGroups()
                    ' Dependent flows are recomputed only when pumps or controlled pumps exist.
                    If COMPDATA.NumberOfComponentTypes(JctTypeEnum.JctTypePUMP) > 0 Or ControlledPumpsExist() Then
                        UpdateDependentFlows()
                    End If

                    CheckResult = ChkSysPress(False, False, False, False)
                    ' The second check aborts only if it returns 0 and has also set SolverError; a
                    ' 0 result with no error carries on.
                    If CheckResult = 0 AndAlso SolverError <> SolverErrorEnum.NO_ERRORS Then GoTo ProcessIterate
                    'check disjoined loop to find max min pressures

                    SOLVMOD2.CheckFlowGroupsForPressures()

                    If Not (RunSolverFlag = runsolverEnum.RunSolverTransient Or RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse) Then
                        InfoMessage = "Re-running Solver because one or more special junction states changed..."
                        AddMessageToIterateForm(InfoMessage)
                    End If
                End If

                ' Only this exit reaches the post-processing below; every error path jumps past it
                ' to the labels.
                If ChokedValvesChanged Then Exit Do
            End If

        Loop

        ' Post-processing runs on the final converged state: results for simplified methods,
        ' compressor BEP and reversal of backflow pipe results.
        SOLVMOD2.CalcInternalResultsForSimpliedMethods()

        If COMPDATA.NumberOfComponentTypes(JctTypeEnum.JctTypeCMPR) > 0 Then UpdateCompressorBEP(0)

        SOLVMOD2.ReverseResultsForBackflowPipes()

        ' FlowIter holds the count of the last outer pass only; the Exit Do is reached even after
        ' an exhausted flow loop, so exhaustion is flagged here.
        If FlowIter >= maxIter Then 'Did not converge on solution
            If RunSolverFlag = runsolverEnum.runsolverGraph Or (FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0) Or CurrentOptimizationStatus >= 1 Then
                ErrorFlag = True
            Else
                Exec_Time = CurrentRunTime(StartTime)

                InfoMessage = "Did not converge on Flow solution in " & VB6.Format(maxIter, "####") & " iterations." & IterationInfo
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                ShowMessage(InfoMessage, 64, -1)
            End If
            SolverError = SolverErrorEnum.FLOWRATE_CONVERGENCE_ERROR

        End If

        ' Normal completion restores the graph snapshot here because the jump below bypasses
        ' ProcessGraphError.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            TotalPIterations = SavedPressureConvergenceIterations
            TotalTHIterations = SavedEnthalpyIterations
            TotalFlowIterations = SavedFlowIterations
        End If
        GoTo ProcessEnd
' Reached from flow, concentration and energy errors; it counts the failed pass, then falls
' through to ProcessIterate.
ProcessError:
        'Needed to be added to count up errors during a GA run
        TotalFlowIterations = TotalFlowIterations + FlowIter

ProcessIterate:
        ' Non-graph runs end here. Graph runs fall through and restore the saved totals, which
        ' undoes the count added at ProcessError.
        If RunSolverFlag <> runsolverEnum.runsolverGraph Then GoTo ProcessEnd

ProcessGraphError:

        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            TotalPIterations = SavedPressureConvergenceIterations
            TotalTHIterations = SavedEnthalpyIterations
            TotalFlowIterations = SavedFlowIterations
        End If
ProcessEnd:

    End Sub

    ''' <summary>
    ''' Tests pressure convergence by comparing each junction's stagnation output pressure with its
    ''' old value. Under standard relaxation it first relaxes the new value, then sets
    ''' PConvergenceFlag from the absolute and relative results according to PressureType. When
    ''' UpdateIterations is set, it also sends the largest errors and the form's tolerances to the
    ''' iterate form.
    ''' </summary>
    Private Sub CheckPressures(ByRef PConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef THIterations As Integer, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True, Optional ByRef CheckType As Integer = 0)
        Dim PAbsConvFlag As Boolean
        Dim PRelConvFlag As Boolean
        Dim Loop_Renamed As Integer
        Dim TempSinglePressure As Double
        Dim MaxPressureJunctionNumber As Integer
        Dim ConvAbsFlowTolerance As Single
        Dim ConvRelFlowTolerance As Single
        Dim ConvAbsEnergyTolerance As Single
        Dim ConvRelEnergyTolerance As Single
        Dim ConvAbsConcentrationTolerance As Single
        Dim MaxRelPressureErrorDp As Single
        Dim MaxRelPressureJunctionNumber As Integer
        Dim ConvRelConcentrationTolerance As Single
        Dim MaxPressureError As Single


        ' Both flags start True and any single junction outside its tolerance clears them for the
        ' whole call.
        PRelConvFlag = True
        PAbsConvFlag = True
        ' The running maxima start at zero (MaxRelPressureErrorDp by VB default), so only positive
        ' differences are recorded.
        MaxPressureError = 0.0!
        Dim StartJctNo, EndJctNo As Integer
        Dim NumLoopsToDo As Integer
        Dim arrJctNos() As Integer

        ' CheckType 0 checks every junction index from 1 to MaxJctIndex. Any other value checks
        ' only the junctions of the NEQNS equations, mapped through JctNumOfEqn. Element 0 of
        ' arrJctNos is never used.
        If CheckType = 0 Then
            'Loop over all Jcts for big iterations, or just over the solved equations
            StartJctNo = 1
            NumLoopsToDo = GlobalMod.MaxJctIndex
            ReDim arrJctNos(NumLoopsToDo)
            For Loop_Renamed = StartJctNo To NumLoopsToDo
                arrJctNos(Loop_Renamed) = Loop_Renamed
            Next Loop_Renamed
        Else
            StartJctNo = 1
            NumLoopsToDo = NEQNS
            ReDim arrJctNos(NumLoopsToDo)
            For Loop_Renamed = StartJctNo To NumLoopsToDo
                arrJctNos(Loop_Renamed) = JctNumOfEqn(Loop_Renamed)
            Next
        End If

        For Loop_Renamed = StartJctNo To NumLoopsToDo
            With GlobalMod.JctObj(arrJctNos(Loop_Renamed))
                If COMPDATA.SolutionData.RelaxationType = RelaxationTypeEnum.RelaxationTypeStandard Then
                    ' Blends old and new as (1 - r) * old + r * new; with PressureRelax = 0.5, old
                    ' 100 and new 120 the stored value becomes 110, and the difference tested
                    ' below is 10.
                    .OutputPressureStag = (1.0# - PressureRelax) * (.OldOutputPressureStag - .OutputPressureStag) + .OutputPressureStag
                End If
                ' Measured against the relaxed value when standard relaxation applies, so
                ' relaxation itself shrinks the reported change.
                TempSinglePressure = System.Math.Abs(.OldOutputPressureStag - .OutputPressureStag)
                If TempSinglePressure > AbsPressureTolerance Then
                    PAbsConvFlag = False
                End If
                ' The relative change divides by the current pressure, for example 0.5 / 1000 =
                ' 0.0005; a zero pressure falls back to comparing the absolute difference with the
                ' relative tolerance.
                If System.Math.Abs(.OutputPressureStag) > 0.0# Then
                    If System.Math.Abs(TempSinglePressure / .OutputPressureStag) > RelPressureTolerance Then
                        PRelConvFlag = False
                    End If
                Else
                    If TempSinglePressure > RelPressureTolerance Then
                        PRelConvFlag = False
                    End If
                End If

                If TempSinglePressure > MaxPressureError Then
                    ' Stores the position in arrJctNos, which equals the junction number only when
                    ' CheckType is 0.
                    MaxPressureJunctionNumber = Loop_Renamed
                    MaxPressureError = TempSinglePressure
                End If
                If System.Math.Abs(.OutputPressureStag) > 0.0# Then
                    If System.Math.Abs(TempSinglePressure / .OutputPressureStag) > MaxRelPressureErrorDp Then
                        MaxRelPressureJunctionNumber = Loop_Renamed
                        MaxRelPressureErrorDp = System.Math.Abs(TempSinglePressure / .OutputPressureStag)
                    End If
                Else
                    If TempSinglePressure > MaxRelPressureErrorDp Then
                        MaxRelPressureJunctionNumber = Loop_Renamed
                        MaxRelPressureErrorDp = TempSinglePressure
                    End If
                End If
            End With
        Next Loop_Renamed

        Select Case COMPDATA.SolutionData.PressureType
            Case PressureTypeEnum.PressureTypeAbs
                PConvergenceFlag = PAbsConvFlag

            Case PressureTypeEnum.PressureTypeRel
                PConvergenceFlag = PRelConvFlag

            ' As in UpdatePressures, the Or and And cases start from False. An unlisted
            ' PressureType leaves the caller's value untouched.
            Case PressureTypeEnum.PressureTypeOr
                PConvergenceFlag = False
                If (PAbsConvFlag Or PRelConvFlag) Then
                    PConvergenceFlag = True
                End If

            Case PressureTypeEnum.PressureTypeAnd
                PConvergenceFlag = False
                If (PAbsConvFlag And PRelConvFlag) Then
                    PConvergenceFlag = True
                End If
        End Select


        If UpdateIterations Then
            ' Only the absolute maximum is scaled by Pressure_Tol_Factor_Abs before display; the
            ' relative maximum is passed as computed.
            MaxPressureError = MaxPressureError * Pressure_Tol_Factor_Abs
            With GlobalMod.FORMIterate
                ' The flow, energy and concentration tolerances are read back from the form's own
                ' text boxes and passed to UpdateFormIterate unchanged with the pressure figures.
                ConvAbsFlowTolerance = CommonNumbers.CSingle(.TXT_Q_Out_Abs.Text, False, False)
                ConvRelFlowTolerance = CommonNumbers.CSingle(.TXT_Q_Out_Rel.Text, False, False)
                ConvAbsEnergyTolerance = CommonNumbers.CSingle(.TXT_TH_Out_Abs.Text, False, False)
                ConvRelEnergyTolerance = CommonNumbers.CSingle(.TXT_TH_Out_Rel.Text, False, False)
                ConvAbsConcentrationTolerance = CommonNumbers.CSingle(.TXT_Concentration_Out_Abs.Text, False, False)
                ConvRelConcentrationTolerance = CommonNumbers.CSingle(.TXT_Concentration_Out_Rel.Text, False, False)

                ' Pressure and flow counts passed here add the caller's in-progress counts to the
                ' running totals, because the totals are only updated after the current loop ends.
                UpdateFormIterate(TotalPIterations + PIterations, TotalTHIterations, TotalFlowIterations + FlowIterations, TotalCIterations, MaxPressureError, ConvAbsEnergyTolerance, ConvAbsFlowTolerance, ConvAbsConcentrationTolerance, MaxRelPressureErrorDp, ConvRelEnergyTolerance, ConvRelFlowTolerance, ConvRelConcentrationTolerance)


                ' A result of -1 from CancelSolver returns at once, before the message queue is
                ' pumped.
                If CancelSolver() = -1 Then Exit Sub
                System.Windows.Forms.Application.DoEvents()

            End With


        End If

    End Sub

End Module
