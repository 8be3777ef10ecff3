' Computes rounded-edge tee loss coefficients, the net inflow and stagnation enthalpy flow at
' junctions, copies leg flows onto their pipes, posts completion on the iterate form, and iterates
' a pipe wall temperature profile through a series thermal resistance network.
' TeeStraightLossRounded reads the junction's three pipe slots and static densities, and it may
' raise small entries of the caller's FlowPipeTee array in place, so the caller sees the adjusted
' flows. TotalInFlow and TotalInFlowEnergy read PipeObj OutputFlowPipe, which
' TransferLegFlowToPipe writes, so their totals pick up leg flows once that transfer has run.
' CalcWallTemperatureProfile reads and rewrites the caller's TempProfile on every pass and reports
' an exhausted iteration count through SolverError.
Option Compare Text
Option Strict Off
Option Explicit On
Partial Module SolveMod

    '************************************************************
    ' Solver common variables used in this part of SolveMod
    '************************************************************

    ' Functions in this part of SolveMod
    '	TeeStraightLossRounded
    '	TotalInFlow
    '	TotalInFlowEnergy

    ' Routines in this part of SolveMod
    '	TransferCompleteToForm
    '	TransferLegFlowToPipe
    '	CalcWallTemperatureProfile

    Private Function TeeStraightLossRounded(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal Angle As Single) As Single
        '-----------------------------------------------------------------
        '	Rounded edges acknowledged.
        '	Pressure drop calculated from equations.

        '   This routine returns the "Loss Coefficient" [dimensionless] for the
        '       straight flow through the tee.
        '-----------------------------------------------------------------
        Const LoC As Double = 0.001
        ' Lower bound on the branch-to-reference flow ratio; wherever the ratio falls below it,
        ' the ratio and the matching FlowPipeTee entry are raised before any coefficient lookup.
        Dim MinFlowSplit As Single
        Dim AreaRatio, DensityRatio As Single
        Dim BranchFlowRatioOrig As Single
        Dim DensityRunOut As Single
        Dim KRC As Single, KRD As Single
        Dim VRBranch As Single, VRRun As Single
        Dim InletP, PipeRun, PipeBranch, PipeRunOut As Integer
        Dim K_Alpha As Single
        Dim RunOutDyn As Single
        Dim EndPoint, EndPointRunOut As Integer

        'Determine maximum flow split for converging flow
        If UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1 Then
            ' A user value is accepted only from 0 to 0.1 inclusive; anything outside that range,
            ' including a negative value, falls back to LoC = 0.001.
            MinFlowSplit = UserMinFlowSplit
        Else
            MinFlowSplit = LoC
        End If

        ' With LossType 2 the function returns 0 at once and skips every correlation below.
        If JctObj(JctIndex).JTeeWye.LossType = 2 Then
            'if user defined K, then all K's in tee are set to this value
            TeeStraightLossRounded = 0
        Else
            'Set Branch1, Branch2 and RunOut Pipes and Boundaries
            '   corresponding to these pipes:
            With JctObj(JctIndex)
                ' Junction slots 1, 2 and 3 are treated as inlet, run and branch, and
                ' FlowPipeTee(1), (2) and (3) are read against the densities and areas of those
                ' same pipes throughout.
                InletP = .PipeIndex(1)
                PipeRun = .PipeIndex(2)
                PipeBranch = .PipeIndex(3)
            End With
            ' Each pattern returns 0 for one pipe of the tee and computes a coefficient for the
            ' other two. A PipeIndex that matches none of a pattern's tests, or a Pattern outside
            ' 1 to 6, leaves the function at its default of 0.
            Select Case Pattern
                Case 1
                    '   In converge flow, losses are computed by calling
                    '   TeeStraightLoss if PipeIndex = PipeRun.
                    If PipeIndex = InletP Then
                        ' In pattern 1 the inlet gets no coefficient from this routine; the branch
                        ' uses diverging data with reversed flow, and the run is passed to
                        ' TeeStraightLoss.
                        TeeStraightLossRounded = 0
                    ElseIf PipeIndex = PipeBranch Then
                        'back flow diverging
                        'back flowing pipe
                        Angle = 180 - Angle
                        'limit the break angle for backwards flow
                        If Angle > 90 Then
                            ' Reversed flow uses the supplementary angle, capped at 90: a 45
                            ' degree branch becomes 135 and then 90, while 120 becomes 60. Angle
                            ' is ByVal, so the caller's value is not changed.
                            Angle = 90
                        End If
                        ' Here the inlet plays the run-out role, and the branch coefficient is
                        ' referenced to the inlet's flow per area and density.
                        PipeRunOut = InletP
                        EndPoint = FindPipeEndpoint(PipeRunOut, JctIndex)
                        ' Flow divided by reduced area and static density at the junction end of
                        ' the inlet; it is used as the numerator of the velocity ratio below.
                        VRBranch = FlowPipeTee(1) / (PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced) * SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPoint, FlowPipeTee(1)))
                        EndPoint = FindPipeEndpoint(InletP, JctIndex)
                        ' DensityRatio is inlet density over branch density, each taken at that
                        ' pipe's end at this junction.
                        DensityRatio = SOLVMOD2.DensityStaticInPipe(InletP, EndPoint, FlowPipeTee(1))
                        EndPoint = FindPipeEndpoint(PipeBranch, JctIndex)
                        DensityRatio /= SOLVMOD2.DensityStaticInPipe(PipeBranch, EndPoint, FlowPipeTee(3))
                        ' Branch flow over inlet flow, scaled by DensityRatio and made positive;
                        ' for example, branch 0.2, inlet 1 and equal densities give 0.2.
                        BranchFlowRatioOrig = Math.Abs(FlowPipeTee(3) / FlowPipeTee(1) * DensityRatio)
                        If BranchFlowRatioOrig < MinFlowSplit Then
                            BranchFlowRatioOrig = MinFlowSplit
                            ' Writes back into the caller's array and keeps the branch sign. For
                            ' example, with ratio 0.0005, MinFlowSplit 0.001, inlet -2 and
                            ' DensityRatio 1, a negative branch flow becomes -0.002. A branch flow
                            ' of exactly 0 stays 0 because its sign is 0.
                            FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(1) / DensityRatio)
                        End If
                        'UP to 1.
                        If BranchFlowRatioOrig > 1.0# Then
                            ' Keeps the ratio within 0 to 1 for the table lookup.
                            BranchFlowRatioOrig = 1.0#
                        End If
                        ' Branch area over run-out area, both at the solver-reduced diameter.
                        AreaRatio = PipeObj(PipeBranch).Area(diaChangeEnum.diaSolverReduced) / PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced)

                        ' Diverging coefficient for the given flow split, area ratio and capped
                        ' angle.
                        K_Alpha = TEEMod.TeeDivergeRoundData(BranchFlowRatioOrig, AreaRatio, Angle)

                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        ' Uses FlowPipeTee(3) after any raise above, so the raised branch flow
                        ' enters this velocity.
                        VRRun = FlowPipeTee(3) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * SOLVMOD2.DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(3)))
                        ' Near-zero branch velocity returns 0 rather than dividing by it.
                        If Math.Abs(VRRun) > 0.0000000001 Then
                            ' Rebases the coefficient from run-out velocity to this pipe's
                            ' velocity; for example, K_Alpha 0.5, VRBranch 4 and VRRun 2 give 0.5
                            ' × (4/2)^2 = 2.0.
                            TeeStraightLossRounded = K_Alpha * (VRBranch / VRRun) ^ 2
                        Else
                            TeeStraightLossRounded = 0
                        End If

                    ElseIf PipeIndex = PipeRun Then
                        'straight thru pipe - storage of pressure rise in straight thru array
                        TeeStraightLossRounded = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)
                    End If

                ' Pattern 2 has the inlet and the branch converging into the run; the run itself
                ' gets 0.
                Case 2
                    If PipeIndex = PipeRun Then
                        TeeStraightLossRounded = 0
                    Else
                        'converge noting: run is same as run in diverge.
                        PipeRunOut = PipeRun
                        ' The run is the run-out here, and DensityRatio is run density over branch
                        ' density.
                        EndPoint = FindPipeEndpoint(PipeRun, JctIndex)
                        DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRun, EndPoint, FlowPipeTee(2))
                        EndPoint = FindPipeEndpoint(PipeBranch, JctIndex)
                        DensityRatio /= SOLVMOD2.DensityStaticInPipe(PipeBranch, EndPoint, FlowPipeTee(3))

                        ' Unlike pattern 1, the split is referenced to the run flow
                        ' FlowPipeTee(2).
                        BranchFlowRatioOrig = Math.Abs(FlowPipeTee(3) / FlowPipeTee(2) * DensityRatio)
                        If BranchFlowRatioOrig < MinFlowSplit Then
                            BranchFlowRatioOrig = MinFlowSplit
                            FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(2) / DensityRatio)
                        End If
                        'UP to 1.
                        If BranchFlowRatioOrig > 1.0# Then
                            BranchFlowRatioOrig = 1.0#
                        End If
                        ' Area ratio against the run, which is the run-out in this pattern.
                        AreaRatio = PipeObj(PipeBranch).Area(diaChangeEnum.diaSolverReduced) / PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced)
                        ' The angle is capped but not reversed, unlike in pattern 4.
                        If Angle > 90 Then Angle = 90
                        ' Run-out dynamic pressure, shared by both coefficients below, which are
                        ' converted from a run-out reference to each pipe's own dynamic pressure.
                        RunOutDyn = DynPressureInPipe_Arrow(JctIndex, PipeRunOut, 0.0#, True, True)
                        'straight thru pipe recovery
                        If PipeIndex = InletP Then
                            ' Coefficient for the straight path from the inlet into the run.
                            KRC = TEEMod.TeeConvergeStraightRoundData(BranchFlowRatioOrig, AreaRatio, Angle)
                            ' An inlet flow of exactly zero returns 0 and skips the dynamic
                            ' pressure ratio.
                            If Not FlowPipeTee(1) = 0 Then
                                ' For example, KRC 0.3, run-out dynamic pressure 200 and inlet
                                ' dynamic pressure 100 give 0.3 × 200/100 = 0.6.
                                TeeStraightLossRounded = KRC * RunOutDyn / DynPressureInPipe_Arrow(JctIndex, InletP, 0.0#, True, True)
                            Else
                                TeeStraightLossRounded = 0
                            End If

                            'Points to recover in run-out
                        ElseIf PipeIndex = PipeBranch Then
                            ' Coefficient for the branch path into the run.
                            KRD = TEEMod.TeeConvergeBranchRoundData(BranchFlowRatioOrig, AreaRatio, Angle)
                            If Not FlowPipeTee(3) = 0 Then
                                TeeStraightLossRounded = KRD * RunOutDyn / DynPressureInPipe_Arrow(JctIndex, PipeBranch, 0.0#, True, True)
                            Else
                                TeeStraightLossRounded = 0
                            End If
                        End If
                    End If

                ' Pattern 3 has the run feeding the branch and the inlet. It mirrors pattern 1
                ' with the run as run-out and no angle reversal; the inlet is passed to
                ' TeeStraightLoss.
                Case 3
                    If PipeIndex = PipeRun Then
                        TeeStraightLossRounded = 0
                    ElseIf PipeIndex = PipeBranch Then
                        If Angle > 90 Then Angle = 90
                        PipeRunOut = PipeRun
                        EndPoint = FindPipeEndpoint(PipeRunOut, JctIndex)
                        ' Run flow per area and density; it becomes the numerator of the branch
                        ' velocity ratio.
                        VRBranch = FlowPipeTee(2) / (PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced) * SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPoint, FlowPipeTee(2)))
                        EndPoint = FindPipeEndpoint(PipeRun, JctIndex)
                        DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRun, EndPoint, FlowPipeTee(2))
                        EndPoint = FindPipeEndpoint(PipeBranch, JctIndex)
                        DensityRatio /= SOLVMOD2.DensityStaticInPipe(PipeBranch, EndPoint, FlowPipeTee(3))
                        ' Branch over run flow, scaled by run-to-branch density.
                        BranchFlowRatioOrig = Math.Abs(FlowPipeTee(3) / FlowPipeTee(2) * DensityRatio)

                        If BranchFlowRatioOrig < MinFlowSplit Then
                            BranchFlowRatioOrig = MinFlowSplit
                            ' As in pattern 1, a raised ratio also rewrites the caller's branch
                            ' flow, with its sign kept.
                            FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(2) / DensityRatio)
                        End If
                        'UP to 1.
                        If BranchFlowRatioOrig > 1.0# Then
                            BranchFlowRatioOrig = 1.0#
                        End If
                        AreaRatio = PipeObj(PipeBranch).Area(diaChangeEnum.diaSolverReduced) / PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced)

                        K_Alpha = TEEMod.TeeDivergeRoundData(BranchFlowRatioOrig, AreaRatio, Angle)

                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        ' Evaluated after any raise of FlowPipeTee(3).
                        VRRun = FlowPipeTee(3) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * SOLVMOD2.DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(3)))
                        If Math.Abs(VRRun) > 0.0000000001 Then
                            TeeStraightLossRounded = K_Alpha * (VRBranch / VRRun) ^ 2
                        Else
                            TeeStraightLossRounded = 0
                        End If
                    ElseIf PipeIndex = InletP Then
                        ' The inlet's coefficient comes from TeeStraightLoss, which receives the
                        ' angle as passed in.
                        TeeStraightLossRounded = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)
                    End If

                ' Pattern 4 has the run and the branch converging into the inlet, which gets 0
                ' itself. It mirrors pattern 2 with the inlet as run-out and the branch angle
                ' reversed.
                Case 4
                    If PipeIndex = InletP Then
                        TeeStraightLossRounded = 0
                    Else
                        'converge noting: run is same as run in diverge.
                        PipeRunOut = InletP

                        ' Supplementary angle for the reversed branch; for example, 60 becomes 120
                        ' and is then capped to 90 below.
                        Angle = 180 - Angle

                        'check for branch angles equal to or greater than 90 degrees
                        If Angle > 90 Then Angle = 90

                        EndPoint = FindPipeEndpoint(InletP, JctIndex)
                        DensityRatio = SOLVMOD2.DensityStaticInPipe(InletP, EndPoint, FlowPipeTee(1))
                        EndPoint = FindPipeEndpoint(PipeBranch, JctIndex)
                        DensityRatio /= SOLVMOD2.DensityStaticInPipe(PipeBranch, EndPoint, FlowPipeTee(3))

                        ' Branch over inlet flow, scaled by inlet-to-branch density.
                        BranchFlowRatioOrig = Math.Abs(FlowPipeTee(3) / FlowPipeTee(1) * DensityRatio)

                        If BranchFlowRatioOrig < MinFlowSplit Then
                            BranchFlowRatioOrig = MinFlowSplit
                            FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(1) / DensityRatio)
                        End If
                        'UP to 1.
                        If BranchFlowRatioOrig > 1.0# Then
                            BranchFlowRatioOrig = 1.0#
                        End If
                        AreaRatio = PipeObj(PipeBranch).Area(diaChangeEnum.diaSolverReduced) / PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced)

                        If Angle > 90 Then Angle = 90
                        ' Inlet dynamic pressure is the reference for both coefficients in this
                        ' pattern.
                        RunOutDyn = DynPressureInPipe_Arrow(JctIndex, PipeRunOut, 0.0#, True, True)
                        'straight thru pipe recovery
                        If PipeIndex = PipeRun Then
                            ' Coefficient for the straight path from the run into the inlet.
                            KRC = TEEMod.TeeConvergeStraightRoundData(BranchFlowRatioOrig, AreaRatio, Angle)
                            If Not FlowPipeTee(2) = 0 Then
                                ' Rebased to the run's dynamic pressure; a run flow of exactly
                                ' zero returns 0 instead.
                                TeeStraightLossRounded = KRC * RunOutDyn / DynPressureInPipe_Arrow(JctIndex, PipeRun, 0.0#, True, True)
                            Else
                                TeeStraightLossRounded = 0
                            End If

                            'Points to recover in run-out
                        ElseIf PipeIndex = PipeBranch Then
                            ' Coefficient for the branch path into the inlet.
                            KRD = TEEMod.TeeConvergeBranchRoundData(BranchFlowRatioOrig, AreaRatio, Angle)
                            If Not FlowPipeTee(3) = 0 Then
                                TeeStraightLossRounded = KRD * RunOutDyn / DynPressureInPipe_Arrow(JctIndex, PipeBranch, 0.0#, True, True)
                            Else
                                TeeStraightLossRounded = 0
                            End If
                        End If
                    End If

                ' Pattern 5 has the branch as run-out, with the inlet and the run each related to
                ' it; the branch itself gets 0.
                Case 5
                    If PipeIndex = PipeBranch Then
                        TeeStraightLossRounded = 0
                    Else
                        PipeRunOut = PipeBranch
                        ' The branch endpoint is kept in its own variable because EndPoint is
                        ' reused below for the pipe being evaluated.
                        EndPointRunOut = FindPipeEndpoint(PipeRunOut, JctIndex)
                        ' Branch flow per area and density, used as the numerator of the velocity
                        ' ratio.
                        VRBranch = FlowPipeTee(3) / (PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced) * SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3)))
                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)

                        '            If pipe run is an inlet pipe.

                        If PipeIndex = InletP Then
                            ' The floor works both ways on signed values. If this pipe's flow is
                            ' below MinFlowSplit times the branch flow, this pipe is raised;
                            ' otherwise, if the branch is below MinFlowSplit times this pipe, the
                            ' branch is raised. For example, inlet 0.0005, branch 1, MinFlowSplit
                            ' 0.001 and equal densities set the inlet to 0.001.
                            If FlowPipeTee(1) < MinFlowSplit * FlowPipeTee(3) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3)) / SOLVMOD2.DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(1))
                                FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(3) / DensityRatio)
                            ElseIf FlowPipeTee(3) < MinFlowSplit * FlowPipeTee(1) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(1)) / SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3))
                                FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(1) / DensityRatio)
                            End If

                            ' Density of this pipe, taken after any raise, so VRRun uses the
                            ' adjusted inlet flow.
                            DensityRunOut = SOLVMOD2.DensityStaticInPipe(InletP, EndPoint, FlowPipeTee(1))
                            VRRun = FlowPipeTee(1) / (PipeObj(InletP).Area(diaChangeEnum.diaSolverReduced) * DensityRunOut)
                        Else
                            ' The same two-way floor, applied to the run flow FlowPipeTee(2)
                            ' against the branch.
                            If FlowPipeTee(2) < MinFlowSplit * FlowPipeTee(3) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3)) / SOLVMOD2.DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(2))
                                FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(3) / DensityRatio)
                            ElseIf FlowPipeTee(3) < MinFlowSplit * FlowPipeTee(2) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(2)) / SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3))
                                FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(2) / DensityRatio)
                            End If
                            ' Run density and velocity, also taken after any raise.
                            DensityRunOut = SOLVMOD2.DensityStaticInPipe(PipeRun, EndPoint, FlowPipeTee(2))
                            VRRun = FlowPipeTee(2) / (PipeObj(PipeRun).Area(diaChangeEnum.diaSolverReduced) * DensityRunOut)
                        End If

                        'velocity ratios
                        If PipeIndex = InletP Then
                            ' MillerTeeBranchFlow is called with selector 2 and this pipe's flow
                            ' over the branch flow, both after any raise; a pipe that is neither
                            ' inlet nor run uses a ratio of 1.
                            K_Alpha = TEEMod.MillerTeeBranchFlow(2, FlowPipeTee(1) / FlowPipeTee(3))
                        ElseIf PipeIndex = PipeRun Then
                            K_Alpha = TEEMod.MillerTeeBranchFlow(2, FlowPipeTee(2) / FlowPipeTee(3))
                        Else
                            K_Alpha = TEEMod.MillerTeeBranchFlow(2, 1.0#)
                        End If

                        ' Only an exactly zero velocity is guarded here, unlike the 1e-10
                        ' threshold in patterns 1 and 3.
                        If VRRun <> 0.0# Then
                            'correction
                            TeeStraightLossRounded = K_Alpha * (VRBranch / VRRun) ^ 2
                        Else
                            TeeStraightLossRounded = 0.0#
                        End If
                    End If

                ' Pattern 6 repeats pattern 5 step for step, except that MillerTeeBranchFlow gets
                ' selector 4 instead of 2.
                Case 6
                    If PipeIndex = PipeBranch Then
                        TeeStraightLossRounded = 0.0#
                    Else
                        PipeRunOut = PipeBranch
                        EndPointRunOut = FindPipeEndpoint(PipeRunOut, JctIndex)
                        'ratio of diverging pipes (#2 diverging pipes across from run)
                        VRBranch = FlowPipeTee(3) / (PipeObj(PipeRunOut).Area(diaChangeEnum.diaSolverReduced) * SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3)))
                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)

                        'if runout is an inlet pipe.
                        If PipeIndex = InletP Then
                            ' Two-way signed floor between the inlet flow and the branch flow, as
                            ' in pattern 5.
                            If FlowPipeTee(1) < MinFlowSplit * FlowPipeTee(3) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3)) / SOLVMOD2.DensityStaticInPipe(InletP, EndPoint, FlowPipeTee(1))
                                FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(3) / DensityRatio)
                            ElseIf FlowPipeTee(3) < MinFlowSplit * FlowPipeTee(1) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(InletP, EndPoint, FlowPipeTee(1)) / SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3))
                                FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(1) / DensityRatio)
                            End If
                            DensityRunOut = SOLVMOD2.DensityStaticInPipe(InletP, EndPoint, FlowPipeTee(1))
                            VRRun = FlowPipeTee(1) / (PipeObj(InletP).Area(diaChangeEnum.diaSolverReduced) * DensityRunOut)
                        Else
                            ' Two-way signed floor between the run flow and the branch flow.
                            If FlowPipeTee(2) < MinFlowSplit * FlowPipeTee(3) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3)) / SOLVMOD2.DensityStaticInPipe(PipeRun, EndPoint, FlowPipeTee(2))
                                FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(3) / DensityRatio)
                            ElseIf FlowPipeTee(3) < MinFlowSplit * FlowPipeTee(2) Then
                                BranchFlowRatioOrig = MinFlowSplit
                                DensityRatio = SOLVMOD2.DensityStaticInPipe(PipeRun, EndPoint, FlowPipeTee(2)) / SOLVMOD2.DensityStaticInPipe(PipeRunOut, EndPointRunOut, FlowPipeTee(3))
                                FlowPipeTee(3) = Math.Sign(FlowPipeTee(3)) * BranchFlowRatioOrig * Math.Abs(FlowPipeTee(2) / DensityRatio)
                            End If

                            'Recover runout branch is an outlet pipe.
                            DensityRunOut = SOLVMOD2.DensityStaticInPipe(PipeRun, EndPoint, FlowPipeTee(2))
                            VRRun = FlowPipeTee(2) / (PipeObj(PipeRun).Area(diaChangeEnum.diaSolverReduced) * DensityRunOut)
                        End If

                        'velocity ratios
                        If PipeIndex = InletP Then
                            ' Selector 4 with this pipe's flow over the branch flow, read after
                            ' any adjustment.
                            K_Alpha = TEEMod.MillerTeeBranchFlow(4, FlowPipeTee(1) / FlowPipeTee(3))
                        ElseIf PipeIndex = PipeRun Then
                            K_Alpha = TEEMod.MillerTeeBranchFlow(4, FlowPipeTee(2) / FlowPipeTee(3))
                        Else
                            K_Alpha = TEEMod.MillerTeeBranchFlow(4, 1.0#)
                        End If
                        'correction
                        If VRRun <> 0.0# Then
                            ' For example, K_Alpha 1.2, VRBranch 3 and VRRun 6 give 1.2 × 0.25 =
                            ' 0.3.
                            TeeStraightLossRounded = K_Alpha * (VRBranch / VRRun) ^ 2
                        Else
                            TeeStraightLossRounded = 0.0#
                        End If
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' For each junction, sums its pipe flows with the sign flipped by each signed pipe index. It
    ''' adds the junction's net only when that net has the sign of Direction, so the result is the
    ''' total of the positive parts. A Direction of 0 always yields 0.
    ''' </summary>
    Private Function TotalInFlow(ByRef FlowType As Integer, ByVal Direction As Integer) As Single

        'finds the total inflowing flow at the junctions.
        Dim I, Q, PN As Integer
        ' Net flow of the junction in progress; it is reset for every junction.
        Dim F As Single
        TotalInFlow = 0
        For Q = 1 To MaxJctIndex
            F = 0
            For I = 1 To JctObj(Q).NumberOfPipes
                PN = JctObj(Q).PipeIndexSigned(I)
                ' FlowType 0 divides each flow by the static density at pipe end 2 for a positive
                ' index or end 1 for a negative one; any other FlowType sums the raw
                ' OutputFlowPipe values.
                If FlowType = 0 Then 'volumetric flow rate
                    If PN > 0 Then
                        F = F - CommonNumbers.Sign(PN, True) * PipeObj(Math.Abs(PN)).OutputFlowPipe / SOLVMOD2.DensityStaticInPipe(Math.Abs(PN), 2, -1.0E+20)
                    Else
                        F = F - CommonNumbers.Sign(PN, True) * PipeObj(Math.Abs(PN)).OutputFlowPipe / SOLVMOD2.DensityStaticInPipe(Math.Abs(PN), 1, -1.0E+20)
                    End If
                Else 'Mass Flow Rate
                    ' For example, pipe +3 with flow 5 and pipe -4 with flow 2 give F = -5 + 2 =
                    ' -3. Direction -1 then adds 3 to the total, while Direction +1 adds nothing.
                    F = F - Math.Sign(PN) * PipeObj(Math.Abs(PN)).OutputFlowPipe
                End If
            Next

            ' Only junctions whose net matches the requested direction contribute.
            If Math.Sign(Direction) * F > 0 Then
                TotalInFlow = TotalInFlow + Math.Sign(Direction) * F
            End If
        Next
    End Function

    ''' <summary>
    ''' Same per-junction net as TotalInFlow but weighted by stagnation enthalpy; it sums the
    ''' junction nets whose sign matches Direction.
    ''' </summary>
    Private Function TotalInFlowEnergy(ByVal Direction As Integer) As Single
        'finds the total inflowing flow at the junctions for turbines/adiabatic compression
        Dim I, Q, PN, PN2 As Integer
        Dim E As Single
        TotalInFlowEnergy = 0 : E = 0
        For Q = 1 To MaxJctIndex
            For I = 1 To JctObj(Q).NumberOfPipes
                PN = JctObj(Q).PipeIndexSigned(I)
                ' Picks which end of the pipe touches junction Q, so the enthalpy is read at that
                ' end.
                PN2 = FindPipeEndpoint(Math.Abs(PN), Q)
                If (JctObj(Q).PipeIndexSigned(I)) > 0 Then
                    ' A positive index subtracts flow times enthalpy and a negative index adds it;
                    ' a zero entry adds nothing.
                    E = E - PipeObj(Math.Abs(PN)).OutputFlowPipe * PipeObj(Math.Abs(PN)).OutputEnthalpyStag(PN2)
                ElseIf (JctObj(Q).PipeIndexSigned(I)) < 0 Then
                    E = E + PipeObj(Math.Abs(PN)).OutputFlowPipe * PipeObj(Math.Abs(PN)).OutputEnthalpyStag(PN2)
                End If
            Next
            ' For example, nets of -40 and +10 at two junctions give 40 for Direction -1 and 10
            ' for Direction +1.
            If Math.Sign(Direction) * E > 0 Then
                TotalInFlowEnergy = TotalInFlowEnergy + Math.Sign(Direction) * E
            End If
            ' Resets the accumulator so each junction is tested on its own net.
            E = 0
        Next
    End Function

    ''' <summary>
    ''' Switches the iterate form to its finished state and posts a completion message chosen by
    ''' CurrentOptimizationStatus.
    ''' </summary>
    Private Sub TransferCompleteToForm()
        Dim s As String

        With FORMIterate
            ' All three view buttons are enabled first and pause is disabled; batch mode then
            ' turns the view buttons back off.
            .BTN_ViewOutput.Enabled = True
            .BTN_ViewVisualResults.Enabled = True
            .BTN_ViewGraphs.Enabled = True
            .BTN_Pause.Enabled = False

            If BatchMode Then
                .BTN_ViewOutput.Enabled = False
                .BTN_ViewVisualResults.Enabled = False
                .BTN_ViewGraphs.Enabled = False
            End If
            ' Status 0, 1 and 2 set the title and message; any other status leaves the title and
            ' list unchanged.
            Select Case CurrentOptimizationStatus
                Case 0
                    .Text = "Solution Progress - Complete"
                    ' Each completion message is preceded by a blank list entry.
                    .LST_Message.Items.Add(" ")
                    ' Any special valve change swaps the success text for a prompt to check valve
                    ' status.
                    If NumSpecialValveChange > 0 Then
                        s = "Calculations complete. Check for control/check valve" & " status in General Output"
                        Solver3.AddMessageToIterateForm(s)
                    Else
                        s = "Calculations complete."
                        Solver3.AddMessageToIterateForm(s)
                    End If

                Case 1
                    .Text = "Solution Progress - Continuous Sizing Complete"
                    .LST_Message.Items.Add(" ")
                    If NumSpecialValveChange > 0 Then
                        s = "Calculations complete. Check for control/check valve status in General Output"
                        Solver3.AddMessageToIterateForm(s)
                    Else
                        s = "Continuous sizing calculations complete."
                        Solver3.AddMessageToIterateForm(s)
                    End If

                Case 2
                    .Text = "Solution Progress - Discrete Sizing Complete"
                    .LST_Message.Items.Add(" ")
                    If NumSpecialValveChange > 0 Then
                        s = "Calculations complete. Check for control/check valve status in General Output"
                        Solver3.AddMessageToIterateForm(s)
                    Else
                        s = "Discrete sizing calculations complete."
                        Solver3.AddMessageToIterateForm(s)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Copies each leg's flow onto every pipe in that leg. A Flag of 0 covers legs 1 to
    ''' NumSolverLegObjs; any other value covers only leg Flag.
    ''' </summary>
    Public Sub TransferLegFlowToPipe(ByRef Flag As Integer)

        Dim I, J, K As Integer
        Dim PipeIndex As Integer 'pipe index in an array

        'flag = 0 transfer all legs
        'flag <> 0 transfer leg flag
        If Flag = 0 Then
            I = 1
            J = NumSolverLegObjs
        Else
            I = Flag
            J = Flag
        End If

        'Transfer flow in the legs back to the pipes for the solver arrays.

        For K = I To J
            ' The For K bound is fixed when the loop starts, so reusing J as the inner counter
            ' does not change which legs are visited.
            With SolverLegObj(K)
                For J = 1 To .NumPipes
                    ' Each pipe gets the leg's flow with the sign of its signed entry; for
                    ' example, FlowLeg 3 with signed entry -7 stores -3 on the pipe at
                    ' PipeIndex(J).
                    PipeIndex = .PipeIndex(J)
                    'sign of pipe flows should agree.
                    PipeObj(PipeIndex).OutputFlowPipe = Math.Sign(.PipeIndexSigned(J)) * .FlowLeg

                Next 'J
            End With
        Next 'K
    End Sub

    ' Wall temperature profile across pipe wall
    Public Sub CalcWallTemperatureProfile(ByRef Pipe As Integer, ByVal mdot1 As Double, ByRef T1_Fluid As Double, ByRef P1_Fluid As Double, ByRef TAmb As Double, ByRef TempProfile() As Double, ByRef U_Overall As Single, ByRef hInternalLocal As Single)
        ' returns the temperature profile across the pipe wall with the last value set as the ambient temperature
        ' optionally returns the overall heat transfer across the wall of the pipe

        Dim j As Integer
        ' eps is the relative change in dT that ends the iteration, and MaxLoop caps the number of
        ' passes.
        Dim eps, Conv, dT, T_Old As Single
        ' Rth holds one resistance per slot, addressed through HTResistanceOrder; AreaSum is their
        ' running total for the current pass.
        Dim AreaSum, TAvg As Double, Rth(6) As Double
        Dim i, MaxLoop, itr As Integer
        Dim R, R_OUT As Single
        Dim R_OUT_WALL, KWall As Single

        eps = 0.0001
        MaxLoop = 1000

        ' mdot1 is ByVal, so taking its magnitude does not alter the caller's value.
        mdot1 = Math.Abs(mdot1) 'mass flow should be positive

        ' Each pass rebuilds the layer resistances using mean layer temperatures from the previous
        ' profile, sums them, then derives dT and a new profile. Passes repeat until dT changes by
        ' less than eps relatively or itr exceeds MaxLoop.
        With PipeObj(Pipe)
            'iterate on fluid to wall heat transfer and heat convection from wall to ambient
            itr = 0
            ' Conv starts at 1 to force at least one pass, and dT starts at 1, so the first
            ' convergence test compares against 1.
            Conv = 1
            dT = 1
            Do Until Conv < eps Or itr > MaxLoop
                ' Remembers the previous pass's dT for the convergence test.
                T_Old = dT
                itr = itr + 1

                'initialize
                AreaSum = 0.0#

                ' using Greek capital sigma notation for summation
                '∑((T_in - T_out)/R_n,total)
                'Note: summing equation of form (T_in - T_out)/R_n A_n,avg

                '1/HA = R/A = 1/(hA)

                'calculate the inside heat transfer coefficient
                If .HTResistance(1).Applied <> 0 Then
                    ' The inside film term is computed only when slot 1 is applied and h is
                    ' positive. It sets AreaSum rather than adding to it, because it is always the
                    ' first term of a pass.
                    hInternalLocal = hc_internal(Pipe, mdot1, T1_Fluid, P1_Fluid)
                    If hInternalLocal > 0 Then
                        Rth(.HTResistanceOrder(1)) = 1 / hInternalLocal / .HTResistance(.HTResistanceOrder(1)).HTAreaRatio 'Rth is the inside heat transfer from the fluid to the wall
                        AreaSum = Rth(.HTResistanceOrder(1))
                    End If
                End If

                ' Notes:
                ' existing code does not treat the case where the inside temperature model is off and
                '	temperatures need to be backed solved, e.g. heat transfer measurement for minimum
                '	external insulation thickness

                'Develop thermal resistance network
                Select Case .ResistanceGeometry
                    Case 0 'cylindrical geometry
                        ' Half the solver-reduced inside diameter; the resistances below are
                        ' referenced to this radius.
                        R = CSng(.IDFeet(diaChangeEnum.diaSolverReduced) / 2)  'pipe radius
                        R_OUT = R

                        '	This model represents the pipe and wall with cylinders which may have different
                        '	conductivity coefficients.

                        'pipe to outside of wall
                        For j = 2 To 5
                            ' Layers 2 to 5 are stacked outward from the bore, and R_OUT grows by
                            ' each applied layer's thickness.
                            If .HTResistance(.HTResistanceOrder(j)).Applied Then
                                ' Mean layer temperature from the previous pass; on the first pass
                                ' it uses whatever the caller put in TempProfile.
                                TAvg = CommonNumbers.Avg_D(TempProfile(j - 1), TempProfile(j))

                                R_OUT_WALL = R_OUT
                                'Built from thermal resistances for a cylindrical geometry
                                R_OUT = R_OUT_WALL + .HTResistance(.HTResistanceOrder(j))(diaChangeEnum.diaSolver)
                                ' A layer of zero thickness adds no resistance.
                                If R_OUT > R_OUT_WALL Then
                                    ' Gives R/k·ln(ro/ri); for example, R 0.1 with a layer from
                                    ' 0.1 to 0.2 and k 0.5 gives 0.1/0.5 × 0.693 ≈ 0.139, before
                                    ' the area ratio and design factor.
                                    KWall = .WallConductivity(.HTResistanceOrder(j), TAvg)
                                    If KWall > 0 Then
                                        'resistance rationalized to the pipe radius
                                        Rth(.HTResistanceOrder(j)) = R / KWall * Math.Log(R_OUT / R_OUT_WALL) / .HTResistance(.HTResistanceOrder(j)).HTAreaRatio / .DesignFactorHeatTransfer

                                        AreaSum = AreaSum + Rth(.HTResistanceOrder(j))
                                    End If
                                End If
                            End If
                        Next j

                        'Calculate heat transfer coefficient at the outside surface of the insulation or pipe if bare
                        If .HTResistance(.HTResistanceOrder(6)).Applied Then
                            ' Outer convection is 1/h scaled by R/R_OUT to refer it to the inner
                            ' radius; for example, R 0.1, R_OUT 0.2 and h 2 give 0.25, before the
                            ' other divisors.
                            If .AmbientConvectionCoef > 0 Then
                                Rth(.HTResistanceOrder(6)) = R / R_OUT / .AmbientConvectionCoef / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio / .DesignFactorHeatTransfer
                                AreaSum = AreaSum + Rth(.HTResistanceOrder(6))
                            End If
                        End If

                    ' In plane geometry each layer is thickness over conductivity, and the outer
                    ' film is 1/h, with no radius scaling.
                    Case 1 'plane geometry
                        'pipe to outside of wall
                        For j = 2 To 5
                            If .HTResistance(.HTResistanceOrder(j)).Applied Then
                                TAvg = CommonNumbers.Avg_D(TempProfile(j - 1), TempProfile(j))
                                KWall = .WallConductivity(.HTResistanceOrder(j), TAvg)
                                If KWall > 0 Then
                                    Rth(.HTResistanceOrder(j)) = .HTResistance(.HTResistanceOrder(j))(diaChangeEnum.diaSolver) / KWall / .HTResistance(.HTResistanceOrder(j)).HTAreaRatio / .DesignFactorHeatTransfer

                                    AreaSum = AreaSum + Rth(.HTResistanceOrder(j))
                                End If
                            End If
                        Next j

                        'Calculate heat transfer coeff at the outside surface of the insulation or pipe if bare
                        If .HTResistance(.HTResistanceOrder(6)).Applied Then
                            If .AmbientConvectionCoef > 0 Then
                                Rth(.HTResistanceOrder(6)) = (1 / .AmbientConvectionCoef) / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio / .DesignFactorHeatTransfer
                                AreaSum = AreaSum + Rth(.HTResistanceOrder(6))
                            End If
                        End If
                End Select

                'for average fluid to wall and for exit end of nodal inside temperature profile is calculated
                TempProfile(0) = T1_Fluid
                ' Slot 0 is fixed at the fluid temperature and slot 6 at ambient; only slots 1 to
                ' 5 are solved.
                TempProfile(6) = TAmb

                If AreaSum > 0.0# Then
                    ' Overall coefficient is the reciprocal of the summed resistances. With
                    ' HeatTransferModel 5 and a nonzero PipeHeatFluxWithConvection, the next block
                    ' replaces both dT and U_Overall.
                    U_Overall = CSng(1 / AreaSum)

                    ' the .PipeHeatFluxWithConvection overrides the solution for the temperature profile
                    ' The user has to specify the heat flux (or heat flow).
                    If .HeatTransferModel = 5 And Not (.PipeHeatFluxWithConvection = 0) Then
                        'if user specified the heat flux
                        ' this returns the flux at a surface where it is specified.  The specified surface
                        ' may not be the outside surface
                        dT = CSng((TAmb - T1_Fluid + (.PipeHeatFluxWithConvection / .AmbientConvectionCoef / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio / .DesignFactorHeatTransfer)) / AreaSum)

                        'U_Overall is calculated differently as the heat flux was specified
                        U_Overall = CSng(dT / (TAmb - T1_Fluid))
                    Else
                        'if user did not specify the heat flux
                        dT = CSng((TAmb - T1_Fluid) / AreaSum)
                    End If

                    'work back from exit end of nodal to calculate tube wall temperature profile
                    'AreaSum is the total resistance for the convection from fluid to wall with resistance in wall
                    i = 0
                    ' Walks outward from the fluid, adding dT·Rth for each applied slot. For
                    ' example, film 0.5, one layer 1.0 and outer film 0.5 give AreaSum 2, and with
                    ' fluid 100 and ambient 20, dT is -40, so slot 1 is 80 and slot 2 is 40. The
                    ' outer film then drops the last 20.
                    For j = 1 To 5
                        If .HTResistance(.HTResistanceOrder(j)).Applied Then
                            TempProfile(j) = TempProfile(i) + dT * Rth(.HTResistanceOrder(j))
                            i = j
                        Else
                            ' Unapplied slots are marked -1 and are never used as the base for the
                            ' next applied slot.
                            TempProfile(j) = -1
                        End If
                    Next j
                Else 'AreaSum > 0
                    ' With no resistance at all, U_Overall is set to 1e10, dT to 0, and every
                    ' applied slot takes the fluid temperature.
                    U_Overall = 1.0E+10
                    dT = 0.0#
                    For j = 1 To 5
                        If .HTResistance(.HTResistanceOrder(j)).Applied Then
                            TempProfile(j) = T1_Fluid
                        Else
                            TempProfile(j) = -1
                        End If
                    Next j
                End If 'AreaSum>0

                ' Relative change in dT between passes; a dT of 0 sets Conv to 0 and ends the
                ' loop.
                If dT <> 0 Then
                    Conv = Math.Abs((dT - T_Old) / dT)
                Else
                    Conv = 0.0#
                End If
            Loop

        End With 'Pipe
        ' Running out of passes sets the error, and the caller keeps the profile from the last
        ' pass.
        If itr > MaxLoop Then
            SolverError = SolverErrorEnum.PIPE_HEAT_FLUX_ERROR
        End If

    End Sub

End Module
