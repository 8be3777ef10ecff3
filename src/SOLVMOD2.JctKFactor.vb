' Computes the loss coefficient that a junction applies to one pipe connected to it, and the fluid
' thermal conductivity for a pipe. KJct chooses a branch from the sign of mdot, whether the
' junction sits at the pipe's upstream or downstream end, and the junction type. Each branch reads
' shared state in JctObj, PipeObj and the static-pressure settings, and delegates to the K-factor
' helpers. The chosen coefficient is then clamped and scaled. kt takes its property source from
' SystemData.DatabaseSource and evaluates conductivity from a curve fit, a data table, a mixture
' property call or a steam routine.
Imports System.Math
Imports CodeBase.CConst
Imports CodeBase.CUnits
Imports CodeBase.CFluidDat
Imports CodeBase.CIfcLowBase
Imports CodeBase.CIfcTransfer
Imports CodeBase.GlobalMod
Imports CodeBase.SolveMod

Partial Module SOLVMOD2

    '*****************************************************************************
    Function KJct(ByRef jct As Integer, ByRef Pipe As Integer, ByVal mdot As Double, _
        Optional ByRef DP As Double = 0.0, Optional ByRef TimeStep As Long = -1, Optional ByRef KFactor As Single = 0.0) As Double

        ' Held as Single while it is built, then widened to Double on return. It starts at 0, so
        ' any type or condition that no branch handles contributes no loss.
        Dim k As Single
        ' Filled by PipeIndexAndEndPointForJctKFactor. Only LossPipe is read here: it is the pipe
        ' whose area and index feed the orifice, spray and FindKFactor calls, and it can differ
        ' from Pipe.
        Dim LossPipeEnd As Integer
        Dim LossPipe As Integer

        ' With ErrorTrap off, run-time errors propagate to the caller instead of reaching Error_.
        If ErrorTrap Then On Error GoTo Error_

        k = 0.0
        ' Must run before the Select blocks, because LossPipe is passed to most of the helper
        ' calls below.
        PipeIndexAndEndPointForJctKFactor(Pipe, jct, LossPipe, LossPipeEnd)

        ' Zero flow gives k = 0, and the final result is 0 whatever DesignFactor is.
        If mdot = 0.0 Then
            k = 0.0

        ElseIf mdot > 0.0 Then
            '      Flow at the jct is positive   ***********************************
            If PipeObj(Pipe).JctIndexAtPipeEnd(e_iPipeEnd.UpStream) = jct Then
                '       Jct is connected to the upstream end of the pipe
                Select Case JctObj(jct).JctType

                    ' Plain junctions take their coefficient from the KLJ_* helper that matches
                    ' this flow sign and pipe end. The same pattern repeats in the other three
                    ' blocks.
                    Case e_JunctionType.jctTypeJunction
                        k = KLJ_UpJctFlowPositive(Pipe)

                    ' Combining and dividing junctions add an extra term only when static-pressure
                    ' boundaries are available and this pipe has a positive upstream boundary
                    ' angle. The MomentumMixingLossUpstream flag picks which of the two upstream
                    ' formulas is used.
                    Case e_JunctionType.jctTypeCombining, e_JunctionType.jctTypeDividing
                        k = KLJ_UpJctFlowPositive(Pipe)
                        If PipeStaticPressureBoundaryAvailable AndAlso PipeObj(Pipe).StaticBoundaryAngle > 0.0 Then
                            If PipeObj(Pipe).MomentumMixingLossUpstream Then
                                k = k + GetKFactorForMomentumMixingUpstream(Pipe)       'ASCE 66 Reference Guide
                            Else
                                k = k + GetKFactorForStaticPressureUpstream(Pipe)       'ASCE 66 Reference Guide
                            End If
                        End If

                    ' A spray junction starts from the plain junction coefficient and adds a
                    ' discharge loss only when exactly one leg is open and SprayTypeJctIsOpen
                    ' reports the spray open.
                    Case e_JunctionType.jctTypeSpray
                        k = KLJ_UpJctFlowPositive(Pipe)
                        If JctObj(jct).NumOpenLegsAtJct = 1 And SprayTypeJctIsOpen(jct) Then
                            If JctObj(jct).JSpray.LossType = e_Loss.OrificeLoss Then
                                k += FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                ' The non-orifice spray term scales linearly with RSpray and
                                ' density and with the square of LossPipe's reduced area. For
                                ' example, doubling that area quadruples the added term, and
                                ' RSpray = 0 adds nothing.
                                k += JctObj(jct).JSpray.RSpray * 2.0 * 32.17404 * GetRhoAtSprayJct(jct) * PipeObj(LossPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2 / 0.0069444438888889
                            End If
                        End If

                    ' A control valve treated as a check valve gets its K from FindKFactor with
                    ' flow type 0. Any other control valve contributes only when its state is
                    ' Inadequate; in every other state k stays 0.
                    Case e_JunctionType.jctTypeControlValve
                        With JctObj(jct).JControlValve
                            If .ValveType = e_ValveType.vtypeCheck Then        'Back flow preventer is open
                                ' SpecialConditionSolver can force a zero coefficient here even
                                ' though flow is positive, without calling FindKFactor.
                                If JctObj(jct).SpecialConditionSolver = e_SpecialConditionSolver.scsBackFlowPreventerShowsAsClosed Then
                                    k = 0.0       'this happens when reverse flow got very small in prior iteration
                                Else
                                    k = FindKFactor(jct, e_ValveType.vtypeCheck, 0, mdot, LossPipe)   'note--this does not use 'k' given by the user!
                                End If
                            Else
                                'Not equal to a check valve
                                If JctObj(jct).GetJctState = jctstatusEnum.jctstatusInadequate Then
                                    ' Linear and NotUsed loss types fall back to the user's
                                    ' constant K. Orifice and Kv/Cv types convert the flow
                                    ' coefficient at the current mdot. Any other loss type leaves
                                    ' k at 0.
                                    If .LossType = e_Loss.LinearLoss Or .LossType = e_Loss.NotUsed Then
                                        k = JctConstant(jct, e_JndataColIndex.KData)
                                    ElseIf .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                        k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                    End If
                                End If
                            End If
                        End With

                    ' Generic components, heat exchangers and screens always go through
                    ' FindKFactor with their own loss type and flow type and the junction's loss
                    ' area.
                    Case e_JunctionType.jctTypeGenericComponent
                        With JctObj(jct).JGenComp
                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                        End With

                    Case e_JunctionType.jctTypeHeatExchanger
                        With JctObj(jct).JHeatExch
                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                        End With

                    ' The check valve converts Cv/Kv for orifice and Kv/Cv loss types, and uses
                    ' FindKFactor for every other type.
                    Case e_JunctionType.jctTypeCheckValve
                        With JctObj(jct).JCheckValve
                            If .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    Case e_JunctionType.jctTypeReliefValve
                        'do below same as for check valve w/out flap
                        With JctObj(jct).JReliefValve
                            ' Relief valves split by ValveType first and then by LossType. A
                            ' relief junction whose ValveType is none of the three listed keeps k
                            ' = 0.
                            Select Case .ValveType
                                Case e_ValveType.vtypeRelief, e_ValveType.vtypePressureRelief
                                    Select Case .LossType
                                        Case e_Loss.OrificeLoss, e_Loss.CheckFlapClosed, e_Loss.KvCvLoss, e_Loss.Schedule80Valve
                                            k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                        ' Linear and lookup-table losses use FindKFactor. Loss
                                        ' types not named in either Case fall to Case Else and
                                        ' give 0.
                                        Case e_Loss.LinearLoss, e_Loss.LookupTableLoss
                                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                        Case Else
                                            k = 0.0
                                    End Select

                                ' In this branch a check-type relief valve adds no coefficient.
                                Case e_ValveType.vtypeCheck        'Check valve option not selected in user interface, value converted to relief
                                    k = 0.0
                            End Select
                        End With

                    ' Orifice and venturi junctions use the dedicated orifice routine for
                    ' OrificeLoss and FindKFactor for everything else.
                    Case e_JunctionType.jctTypeOrifice
                        With JctObj(jct).JOrifice
                            If .LossType = e_Loss.OrificeLoss Then
                                k = FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    ' Overflow junctions contribute no loss in either flow direction.
                    Case e_JunctionType.jctTypeOverflow
                        k = 0.0

                    Case e_JunctionType.jctTypeScreen
                        With JctObj(jct).JScreen
                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                        End With

                    ' Tee losses depend on which pipe is asking and on TimeStep. This is the only
                    ' use of TimeStep, so its default of -1 passes straight through.
                    Case e_JunctionType.jctTypeTee
                        k = FindTeeLoss(jct, Pipe, TimeStep)

                    ' The three-way valve uses K1Solver for the pipe on its PipeLeg and K2Solver
                    ' for the pipe on its BranchLeg. Any other connected pipe keeps k = 0.
                    Case e_JunctionType.jctTypeThreeWayValve
                        If Pipe = JctObj(jct).PipeIndex(e_iPipeEnd.PipeLeg) Then
                            k = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(e_iPipeEnd.BranchLeg) Then
                            k = JctObj(jct).JThreeWayValve.K2Solver
                        End If

                    Case e_JunctionType.jctTypeValve               'A general flow control jct
                        With JctObj(jct).JValve
                            ' SpecialLossType routes an orifice-loss valve through
                            ' FindKFactorOrifice. Without it, OrificeLoss falls to the Cv/Kv
                            ' conversion, the same as KvCvLoss.
                            If .LossType = e_Loss.OrificeLoss And .SpecialLossType Then
                                k = FindKFactorOrifice(jct, mdot, LossPipe)
                            ElseIf .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    Case e_JunctionType.jctTypeVenturi
                        With JctObj(jct).JVenturi
                            If .LossType = e_Loss.OrificeLoss Then
                                k = FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    ' Junction types not listed in this block use the constant K entered for the
                    ' junction.
                    Case Else
                        k = JctConstant(jct, e_JndataColIndex.KData) 'A constant specified by the user
                End Select

            Else
                '       Jct is connected to the downstream end of the pipe
                Select Case JctObj(jct).JctType

                    ' This block has no Case Else. Types not listed, such as control valves,
                    ' generic components, heat exchangers, check valves, screens, venturis and
                    ' three-way valves, keep k = 0 at this pipe end.
                    Case e_JunctionType.jctTypeJunction
                        k = KLJ_DownJctFlowPositive(Pipe)

                    ' Here the downstream-angle term is subtracted rather than added, so k can go
                    ' negative. The clamp at the end of the function keeps it only for dividing
                    ' junctions.
                    Case e_JunctionType.jctTypeCombining, e_JunctionType.jctTypeDividing
                        k = KLJ_DownJctFlowPositive(Pipe)
                        If PipeStaticPressureBoundaryAvailable AndAlso PipeObj(Pipe).StaticBoundaryAngleDownstream > 0.0 Then
                            k -= GetKFactorForStaticPressureDownstream(Pipe)
                        End If

                    Case e_JunctionType.jctTypeSpray
                        k = KLJ_DownJctFlowPositive(Pipe)
                        If JctObj(jct).NumOpenLegsAtJct = 1 And SprayTypeJctIsOpen(jct) Then
                            If JctObj(jct).JSpray.LossType = e_Loss.OrificeLoss Then
                                k += FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k += JctObj(jct).JSpray.RSpray * 2.0 * 32.17404 * GetRhoAtSprayJct(jct) * PipeObj(LossPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2 / 0.0069444438888889
                            End If
                        End If

                    ' A flow boundary contributes its constant K only when its Position is the
                    ' downstream-junction setting. Otherwise k stays 0.
                    Case e_JunctionType.jctTypeFlowBoundary
                        With JctObj(jct).JFlowKnown
                            If .Position = CIfcTransfer.e_JctFlowPosition.jctFlowDownstreamJct Then
                                'has flow so existing loss coefficient is not deleted
                                k = JctConstant(jct, e_JndataColIndex.KData)
                            End If
                        End With

                    Case e_JunctionType.jctTypeReliefValve
                        'do below same as for check valve w/out flap
                        With JctObj(jct).JReliefValve
                            Select Case .ValveType
                                ' Orifice and Kv/Cv types are tested first. The <= comparison then
                                ' depends on the numeric order of e_Loss: every remaining value at
                                ' or below LookupTableLoss goes to FindKFactor, and anything above
                                ' it gives 0.
                                Case e_ValveType.vtypePressureRelief
                                    If .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                        k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                    ElseIf .LossType <= e_Loss.LookupTableLoss Then
                                        k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                    Else
                                        k = 0.0
                                    End If

                                Case e_ValveType.vtypeRelief
                                    k = 0.0

                                ' A check-type relief valve adds a loss only when the junction has
                                ' no equation number and its state is Open. In all other cases k
                                ' stays 0.
                                Case e_ValveType.vtypeCheck
                                    'are open value is processed elsewhere
                                    If JctObj(jct).JctEqnNumber = 0 And JctObj(jct).GetJctState = jctstatusEnum.jctstatusOpen Then
                                        If JctObj(jct).JReliefValve.LossType <= e_Loss.LookupTableLoss Then
                                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                        Else
                                            k = 0.0
                                        End If
                                    End If
                            End Select
                        End With


                    Case e_JunctionType.jctTypeOrifice
                        With JctObj(jct).JOrifice
                            ' Orifice and general valve junctions add a loss at this end only when
                            ' ExitType is ExitKData. Any other exit setting gives 0.
                            If .ExitType = e_ExitStatus.ExitKData Then              'exiting?
                                If .LossType = e_Loss.OrificeLoss Then
                                    k = FindKFactorOrifice(jct, mdot, LossPipe)
                                Else
                                    k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                End If
                            End If
                        End With

                    Case e_JunctionType.jctTypeTee
                        k = FindTeeLoss(jct, Pipe, TimeStep)

                    Case e_JunctionType.jctTypeValve              'A general flow control jct
                        With JctObj(jct).JValve
                            If .ExitType = e_ExitStatus.ExitKData Then
                                If .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                    k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                Else
                                    k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                End If
                            End If
                        End With


                End Select
            End If

        ElseIf mdot < 0.0 Then
            '     Flow at the jct is negative
            If PipeObj(Pipe).JctIndexAtPipeEnd(e_iPipeEnd.UpStream) = jct Then
                '       Jct is connected to the upstream end of the pipe
                Select Case JctObj(jct).JctType
                    ' This block mirrors the downstream-end, positive-flow block and uses the
                    ' upstream-end, negative-flow KLJ helper.
                    Case e_JunctionType.jctTypeJunction
                        k = KLJ_UpJctFlowNegative(Pipe)

                    Case e_JunctionType.jctTypeCombining, e_JunctionType.jctTypeDividing
                        k = KLJ_UpJctFlowNegative(Pipe)
                        ' With reversed flow the downstream-angle term is subtracted here, the
                        ' reverse of the positive-flow case at this end.
                        If PipeStaticPressureBoundaryAvailable AndAlso PipeObj(Pipe).StaticBoundaryAngleDownstream > 0.0 Then
                            k -= GetKFactorForStaticPressureDownstream(Pipe)
                        End If

                    Case e_JunctionType.jctTypeSpray
                        k = KLJ_UpJctFlowNegative(Pipe)
                        If JctObj(jct).NumOpenLegsAtJct = 1 And SprayTypeJctIsOpen(jct) Then
                            If JctObj(jct).JSpray.LossType = e_Loss.OrificeLoss Then
                                k += FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k += JctObj(jct).JSpray.RSpray * 2.0 * 32.17404 * GetRhoAtSprayJct(jct) * PipeObj(LossPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2 / 0.0069444438888889
                            End If
                        End If

                    Case e_JunctionType.jctTypeFlowBoundary
                        With JctObj(jct).JFlowKnown
                            If .Position = CIfcTransfer.e_JctFlowPosition.jctFlowDownstreamJct Then
                                'has flow so existing loss coefficient is not deleted
                                k = JctConstant(jct, e_JndataColIndex.KData)
                            End If
                        End With

                    ' Same relief-valve rules as for positive flow at a downstream end, including
                    ' the reliance on e_Loss ordering for the <= test.
                    Case e_JunctionType.jctTypeReliefValve
                        'do below same as for check valve w/out flap
                        With JctObj(jct).JReliefValve
                            Select Case .ValveType
                                Case e_ValveType.vtypePressureRelief
                                    If .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                        k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                    ElseIf .LossType <= e_Loss.LookupTableLoss Then
                                        k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                    Else
                                        k = 0.0
                                    End If

                                Case e_ValveType.vtypeRelief
                                    k = 0.0

                                Case e_ValveType.vtypeCheck
                                    'are open value is processed elsewhere
                                    If JctObj(jct).JctEqnNumber = 0 And JctObj(jct).GetJctState = jctstatusEnum.jctstatusOpen Then
                                        If .LossType <= e_Loss.LookupTableLoss Then
                                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                        Else
                                            k = 0.0
                                        End If
                                    End If
                            End Select
                        End With

                    Case e_JunctionType.jctTypeTee
                        k = FindTeeLoss(jct, Pipe, TimeStep)

                    ' The three-way valve uses the same leg mapping in all three blocks where it
                    ' appears.
                    Case e_JunctionType.jctTypeThreeWayValve
                        If Pipe = JctObj(jct).PipeIndex(e_iPipeEnd.PipeLeg) Then
                            k = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(e_iPipeEnd.BranchLeg) Then
                            k = JctObj(jct).JThreeWayValve.K2Solver
                        End If

                    ' Every other junction type keeps k = 0 when flow reverses at a pipe's
                    ' upstream end.
                    Case Else
                        '           Jct is not allowed to enter flows
                End Select

            Else
                '       Jct is connected to the downstream end of the pipe
                Select Case JctObj(jct).JctType
                    ' This block mirrors the upstream-end, positive-flow block, with the
                    ' negative-flow helpers applied to a downstream end.
                    Case e_JunctionType.jctTypeJunction
                        k = KLJ_DownJctFlowNegative(Pipe)

                    Case e_JunctionType.jctTypeCombining, e_JunctionType.jctTypeDividing
                        k = KLJ_DownJctFlowNegative(Pipe)
                        ' This uses the upstream boundary angle and adds the mixing or static
                        ' term, just as for positive flow at an upstream end.
                        If PipeStaticPressureBoundaryAvailable AndAlso PipeObj(Pipe).StaticBoundaryAngle > 0.0 Then
                            If PipeObj(Pipe).MomentumMixingLossUpstream Then
                                k = k + GetKFactorForMomentumMixingUpstream(Pipe)       'ASCE 66 Reference Guide
                            Else
                                k = k + GetKFactorForStaticPressureUpstream(Pipe)       'ASCE 66 Reference Guide
                            End If
                        End If

                    Case e_JunctionType.jctTypeSpray
                        k = KLJ_DownJctFlowNegative(Pipe)
                        If JctObj(jct).NumOpenLegsAtJct = 1 And SprayTypeJctIsOpen(jct) Then
                            If JctObj(jct).JSpray.LossType = e_Loss.OrificeLoss Then
                                k += FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k += JctObj(jct).JSpray.RSpray * 2.0 * 32.17404 * GetRhoAtSprayJct(jct) * PipeObj(LossPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2 / 0.0069444438888889
                            End If
                        End If

                    Case e_JunctionType.jctTypeControlValve
                        With JctObj(jct).JControlValve
                            ' Unlike the positive-flow branch, a check-type control valve here
                            ' always gives 0; no special condition or FindKFactor call is
                            ' consulted.
                            If .ValveType = e_ValveType.vtypeCheck Then        'Back flow preventer is open
                                k = 0.0
                            Else
                                If JctObj(jct).GetJctState = jctstatusEnum.jctstatusInadequate Then
                                    If .LossType = e_Loss.LinearLoss Or .LossType = e_Loss.NotUsed Then
                                        k = JctConstant(jct, e_JndataColIndex.KData)
                                    ElseIf .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                        k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                    End If
                                End If
                            End If
                        End With

                    Case e_JunctionType.jctTypeGenericComponent
                        With JctObj(jct).JGenComp
                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                        End With

                    Case e_JunctionType.jctTypeHeatExchanger
                        With JctObj(jct).JHeatExch
                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                        End With

                    Case e_JunctionType.jctTypeOrifice
                        With JctObj(jct).JOrifice
                            If .LossType = e_Loss.OrificeLoss Then
                                k = FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    Case e_JunctionType.jctTypeOverflow
                        k = 0.0

                    Case e_JunctionType.jctTypeScreen
                        With JctObj(jct).JScreen
                            k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                        End With

                    Case e_JunctionType.jctTypeReliefValve
                        'do below same as for check valve w/out flap
                        With JctObj(jct).JReliefValve
                            Select Case .ValveType
                                Case e_ValveType.vtypeRelief, e_ValveType.vtypePressureRelief
                                    ' Only OrificeLoss converts Cv/Kv here. Any other type at or
                                    ' below LookupTableLoss in enum order goes to FindKFactor.
                                    If .LossType = e_Loss.OrificeLoss Then
                                        k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                                    ElseIf .LossType <= e_Loss.LookupTableLoss Then
                                        k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                                    Else
                                        k = 0.0
                                    End If

                                Case e_ValveType.vtypeCheck
                                    k = 0.0
                            End Select
                        End With

                    Case e_JunctionType.jctTypeTee
                        k = FindTeeLoss(jct, Pipe, TimeStep)

                    Case e_JunctionType.jctTypeThreeWayValve
                        If Pipe = JctObj(jct).PipeIndex(e_iPipeEnd.PipeLeg) Then
                            k = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(e_iPipeEnd.BranchLeg) Then
                            k = JctObj(jct).JThreeWayValve.K2Solver
                        End If

                    Case e_JunctionType.jctTypeValve
                        'A general flow control jct
                        With JctObj(jct).JValve
                            ' The valve follows the same three-way split as the upstream-end,
                            ' positive-flow case.
                            If .LossType = e_Loss.OrificeLoss And .SpecialLossType Then
                                k = FindKFactorOrifice(jct, mdot, LossPipe)
                            ElseIf .LossType = e_Loss.OrificeLoss Or .LossType = e_Loss.KvCvLoss Then
                                k = K_From_Cv_Or_Kv_Arrow(jct, mdot)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    Case e_JunctionType.jctTypeVenturi
                        With JctObj(jct).JVenturi
                            If .LossType = e_Loss.OrificeLoss Then
                                k = FindKFactorOrifice(jct, mdot, LossPipe)
                            Else
                                k = FindKFactor(jct, .LossType, .FlowType, mdot, LossPipe, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        End With

                    ' Types not listed, including flow boundaries and check valves, fall back to
                    ' the user's constant K.
                    Case Else
                        k = JctConstant(jct, e_JndataColIndex.KData) 'A constant specified by the user
                End Select

            End If

        End If

        With JctObj(jct)
            ' Negative results are clamped to 0 for every type except tees and dividing junctions.
            ' For example, 0.3 minus a static term of 0.5 gives -0.2: a combining junction returns
            ' 0, and a dividing junction keeps -0.2.
            If k < 0.0 And Not .JctType = e_JunctionType.jctTypeTee And Not .JctType = e_JunctionType.jctTypeDividing Then        ' Disallow negative jct loss coefficients. Allowed for tees and diverging flows.
                k = 0.0
            End If
        End With

        ' The ByRef KFactor receives the clamped coefficient before DesignFactor is applied. With
        ' k = 2 and DesignFactor = 1.1, KFactor is 2 and the function returns 2.2.
        KFactor = k
        Return k * JctObj(jct).DesignFactor

' Reached only through On Error when ErrorTrap is set. KFactor is assigned just before the normal
' return, so after an error it keeps whatever value the caller passed in.
Error_:
        ' A tiny positive coefficient is returned instead of 0 or an error value.
        Return 1.0E-10
    End Function

    ''' <summary>
    ''' Returns conductivity as a Single. Both T and p are passed ByVal, so the limiting and
    ''' defaulting below never reach the caller.
    ''' </summary>
    Public Function kt(ByVal Pipe As Integer, ByVal T As Double, ByVal p As Double) As Single

        ' TC starts at 0. A DatabaseSource other than 1, 2 or 4, or a curve-fit type not handled
        ' in case 1, returns 0.
        Dim TC As Single
        Dim i As Integer
        Dim Y As Single
        Dim Temp_K As Single
        Dim Zi As Integer
        Dim Ierror As Integer
        Dim Zp As Integer

        ' A zero pressure is replaced with 15 before any property lookup.
        If p = 0.0 Then
            p = 15.0
        End If

        Ierror = 0
        '  4) System of units  -----------------------------------------------------------
        T = TemperatureLimit(T)
        '  5) Fluid type and temperature  ------------------------------------------------
        Select Case SystemData.DatabaseSource
            ' Case 1 reads the coefficients and table for fluid slot 1 only, whichever pipe is
            ' passed.
            Case 1
                '         System uses a database
                Zi = 1

                T = TemperatureLimit(T)
                ' The limited temperature is converted into the temperature scale that the fluid's
                ' property data expects, and both branches below evaluate at that value.
                Temp_K = GetTemperatureForProperty(T, Temp_Prop(Zi))

                Select Case CompData.SystemData.ProjectFluid(1).ThermalConductivityCurveFitType
                    Case ThermalConductivityType.tcfPolynomial                   '-3
                        Y = 0.0
                        ' Y is the sum over i = 0..Number of con(i) * Temp_K^i. For example, with
                        ' Number = 1, con = {0.1, 0.001} and Temp_K = 500, Y = 0.1 + 0.5 = 0.6.
                        For i = 0 To kt_Prop(Zi).Number
                            Y = Y + kt_Prop(Zi).con(i) * Temp_K ^ i
                        Next i

                    Case ThermalConductivityType.tcfUserDefinedArray               'user defined array
                        With CompData.SystemData.ProjectFluid(1)
                            ' The table is interpolated linearly at Temp_K. The result is then
                            ' multiplied by the factor that converts the table's stated units into
                            ' the units Convert_To_Btu_p_hr_ft_R names.
                            Y = .RawDataSet.GetInterpolatedValue(Temp_K, e_InterpolationType.LinearInterpolation, True, False)
                            Y = Y * Convert_To_Btu_p_hr_ft_R(.ThermalConductivityUnits)
                        End With
                End Select

                TC = Y

            Case 2
                ' Pressure is limited only for the mixture and steam sources; the case 1 data
                ' depend on temperature alone.
                p = PressureLimit(p)
                ' Concentrations must be set for this pipe before the property call, so that the
                ' mixture property reflects that pipe's composition.
                Chempak.AFTSetConcentrations(NumberOfPureFluids, Pipe, CompData.objtypesEnum.objtypePipe, CompData.SolutionData.ConcentrationBalance)
                ' Asks for the property type Tc at pressure p and temperature T in the English
                ' unit setting, and narrows the Double result to Single.
                TC = CSng(Chempak.AFTGetChempakPropertyPT(PropertyType.Tc, p, T, _
                    ProjectUnitSetting.EnglishCode, Zp, 0, True, 1))

            Case 4
                p = PressureLimit(p)
                ' The steam routine takes pressure and temperature as its two inputs and returns
                ' thermal conductivity, narrowed to Single.
                TC = CSng(SteamCalcProp(FLUID.stmcalcPropEnum.stmcalcPressure, FLUID.stmcalcPropEnum.stmcalcTemperature, FLUID.stmcalcPropEnum.stmcalcThermalConductivity, p, T))

        End Select
        Return TC
    End Function

End Module
