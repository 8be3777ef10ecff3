' Pushes edited design-variable values of network junctions into the quantities the flow solver
' reads, then refreshes the solver's leg, known-flow and flow-group bookkeeping. The junction pass
' visits either one junction or indices 1 to MaxJctIndex. For junctions flagged dirty, it writes
' the solver-side input into FlowJct, the LossConst slot of JctConstant, set pressures, output
' temperatures or SpecialConditionSolver, and raises module-local change flags. After the pass,
' those flags choose between two paths unless FromUnArchive is set. A switch in any junction's
' special condition forces a full status rebuild through ClearModelStatus, SetModelStatus,
' ChkConfig and flow-group mapping; otherwise a lighter remap runs. Spray junctions are refreshed
' last when a relief valve or spray was touched.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraCharts
Imports System.Math
Imports C1.C1Report
Imports Arro.JctT

Partial Module SolveMod

    ''' <summary>
    ''' LocalJctIndex above zero limits the junction pass to that single index, while zero or a
    ''' negative value covers 1 to MaxJctIndex. SpecialJctChange set to True resets each visited
    ''' junction's solver special condition from its stored input and forces the full rebuild path.
    ''' FromUnArchive set to True skips both rebuild paths, but the per-junction writes and the
    ''' spray update still happen.
    ''' </summary>
    Public Sub UpdateSolverDataAffectedByDesignVariables(Optional ByVal LocalJctIndex As Integer = 0, Optional ByRef SpecialJctChange As Boolean = False, Optional ByRef FromUnArchive As Boolean = False)

        ' Holds a branch junction's FlowJct from before this pass, so the new boundary flow can be
        ' compared against it.
        Dim BoundaryFlow As Single
        ' Solver-side loss value that relief valves and plain valves hand to K_From_Cv_Or_Kv_Arrow
        ' for their K and Kv loss types.
        Dim ConstantValue As Single

        Dim I As Integer

        Dim J As Integer
        ' Upper bound of the junction loop, not a junction index.
        Dim jct As Integer
        ' Reused both as a loop counter over a junction's legs and as a solver leg index in the
        ' rebuild loops.
        Dim leg As Integer
        Dim p As Integer

        ' Accumulates the spray loss constant: CdA first, then multiplied by the hole count.
        Dim RSpray As Single
        ' In the SetDischargePressure and SetPressureChange pump cases, this holds the pump's
        ' ControlValueSolver so it can be compared before it overwrites DischargePressureSolver.
        Dim VenturiThroatDia As Single

        Dim JctSpecialConditionChange() As Boolean
        ' Sized 0 to MaxJctIndex with every entry False; it is read only in the spray loop at the
        ' end, indexed by junction number.
        ReDim JctSpecialConditionChange(MaxJctIndex)


        ' Closeness factor passed to NearRealNumbers in every flow and pressure comparison below;
        ' a new value that passes this test raises no ChangeToFlowLeg or ChangeToDischargePressure
        ' flag.
        Const Tol As Double = 0.99999

        ' These flags are gathered over the whole junction pass and consumed after it; none of
        ' them is read inside the loop.
        Dim ChangeToUpdateFlowGroups As Boolean
        ChangeToUpdateFlowGroups = False
        Dim ChangeToUpdateControlSettings As Boolean
        ChangeToUpdateControlSettings = False
        Dim ChangeToDischargePressure As Boolean
        ChangeToDischargePressure = False
        Dim ChangeToFlowLeg As Boolean
        ChangeToFlowLeg = False
        Dim ChangeToElevation As Boolean
        ChangeToElevation = False
        Dim arr As Integer
        Dim SimpleSpecialConditionChange As Boolean
        SimpleSpecialConditionChange = False
        Dim TankChange As Boolean
        TankChange = False
        Dim NeedChangeInFlowGroups As Boolean
        NeedChangeInFlowGroups = False

        ' Set when the branch junction touches at least one variable-type solver leg.
        Dim SetFlowFound As Boolean
        ' Holds the three-way valve's special condition before it is recomputed; after the pass it
        ' receives the ChkConfig result.
        Dim ConfigValue As Integer


        ' Example: LocalJctIndex = 7 runs the loop from 7 to 7, while 0 runs it from 1 to
        ' MaxJctIndex.
        If LocalJctIndex > 0 Then
            arr = LocalJctIndex
            jct = LocalJctIndex
        Else
            arr = 1
            jct = MaxJctIndex
        End If

        For J = arr To jct
            With JctObj(J)
                ' The elevation flag is read before the dirty test, so an elevation edit is noted
                ' even on a junction that is not dirty.
                If .GSCDesignVariableElevation = True Then
                    ChangeToElevation = True
                End If
            End With
            ' Only dirty junctions get the type-specific updates below; clean junctions go
            ' straight to the flag clearing and special-condition handling after the Select.
            If JctObj(J).GSCDesignVariableDirty Then
                Select Case JctObj(J).JctType
                    Case eJunctionObj.Branch
                        With JctObj(J).JBranch
                            BoundaryFlow = JctObj(J).FlowJct
                            ' Only a branch that is normally solved takes the new boundary flow; a
                            ' branch under any special condition keeps its current FlowJct, so the
                            ' comparison below sees no change.
                            If JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                JctObj(J).FlowJct = .BoundaryFlowSolver
                            End If

                            SetFlowFound = False
                            ' When the branch flow moved, its legs are scanned; if none is
                            ' legtypeVariable, the change must reach the set-flow legs, so
                            ' ChangeToFlowLeg is raised. Example: the old flow is 2.0, the new
                            ' flow is 3.0 and every leg is a set type, so the flag goes up.
                            If NearRealNumbers(BoundaryFlow, JctObj(J).FlowJct, Tol) = False Then
                                For leg = 1 To JctObj(J).NumLegsAtJct
                                    If SolverLegObj(JctObj(J).LegsAtJct(leg)).LegType = CLegObject.legtypeEnum.legtypeVariable Then
                                        SetFlowFound = True
                                        Exit For
                                    End If
                                Next leg

                                If SetFlowFound = False Then
                                    ChangeToFlowLeg = True
                                End If

                            End If
                        End With
                    Case eJunctionObj.CheckValve
                        With JctObj(J).JCheckValve
                            Select Case .LossType
                                Case eLossType.KLoss
                                    ' The pipe whose OutputFlowPipe feeds the Cv/Kv conversion is
                                    ' pipe 1 when its signed index is positive, otherwise pipe 2.
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)

                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    ' The converted K is scaled by the loss multiplier, just as in
                                    ' the Kv case below.
                                    JctConstant(J, LossConst) = K_From_Cv_Or_Kv_Arrow(J, PipeObj(p).OutputFlowPipe, .LossValue(diaChangeEnum.diaSolver), -1.0) * .LossMultiplierValue

                                Case eLossType.KvLoss
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)

                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    JctConstant(J, LossConst) = K_From_Cv_Or_Kv_Arrow(J, PipeObj(p).OutputFlowPipe, .LossValue(diaChangeEnum.diaSolver), -1.0) * .LossMultiplierValue

                                Case eLossType.LKValues
                                    ' Example: LossValue 2 with BaseAreaRatio 0.5 gives 2 / 0.25 =
                                    ' 8, and a multiplier of 1.5 makes LossConst 12.
                                    JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue

                            End Select
                        End With
                    Case eJunctionObj.ControlValve
                        With JctObj(J).JControlValve
                            Select Case .ValveType
                                Case eControlValveOptions.VolFlowRate
                                    ' The valve's solver-side value times getDensity(1) becomes
                                    ' the flow setpoint; only a setpoint that fails
                                    ' NearRealNumbers against FlowJct replaces the junction flow
                                    ' and raises ChangeToFlowLeg.
                                    .FlowControlSolver = (JctObj(J).JControlValve(diaChangeEnum.diaSolver) * .getDensity(1))
                                    If NearRealNumbers(JctObj(J).FlowJct, .FlowControlSolver, Tol) = False Then
                                        JctObj(J).FlowJct = .FlowControlSolver
                                        ChangeToFlowLeg = True
                                    End If
                                    ' A zero setpoint moves a normally solved junction to
                                    ' KnownFlow, and a nonzero setpoint on a KnownFlow junction
                                    ' moves it back; other special conditions are left alone.
                                    ' Either switch sets SimpleSpecialConditionChange, which
                                    ' selects the full rebuild after the loop.
                                    If JctObj(J).FlowJct = 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                        SimpleSpecialConditionChange = True
                                    ElseIf JctObj(J).FlowJct <> 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                        SimpleSpecialConditionChange = True
                                    End If
                                Case eControlValveOptions.PressureDrop
                                    ' When Stagnation is 1, the dynamic pressure of the downstream
                                    ' pipe (PipeIndex(2)) at its current flow is added to the set
                                    ' pressure. This case raises ChangeToDischargePressure whether
                                    ' or not the value moved.
                                    .PrSet = .PressureControlSolver

                                    If .Stagnation = 1 Then
                                        p = JctObj(J).PipeIndex(2)
                                        .PrSet = .PrSet + DynPressureInPipe_Arrow(J, p, PipeObj(p).OutputFlowPipe, False, True)
                                    End If

                                    ChangeToDischargePressure = True
                                    JctObj(J).OutputPressureStag = .PrSet
                                ' This case mirrors the pressure-drop case but adds the dynamic
                                ' pressure of pipe 1 and raises no change flag.
                                Case eControlValveOptions.PressureDown
                                    .PrSet = .PressureControlSolver

                                    If .Stagnation = 1 Then
                                        p = JctObj(J).PipeIndex(1)
                                        .PrSet = .PrSet + DynPressureInPipe_Arrow(J, p, PipeObj(p).OutputFlowPipe, False, True)
                                    End If

                                    JctObj(J).OutputPressureStag = .PrSet
                                Case eControlValveOptions.DischargeCoeff
                                    ' The control value goes into LossConst as is, with no area
                                    ' ratio or multiplier applied.
                                    JctConstant(J, LossConst) = .PressureControlSolver
                            End Select
                        End With
                    Case eJunctionObj.FlowKnown
                        With JctObj(J).JFlowKnown
                            Select Case .Position
                                ' An inflow junction takes FlowSolver with its sign; an outflow
                                ' junction takes it negated. For example, FlowSolver 3 gives
                                ' FlowJct -3.
                                Case eJctFlowKnownPositionOptions.InFlow
                                    If NearRealNumbers(JctObj(J).FlowJct, .FlowSolver, Tol) = False Then
                                        JctObj(J).FlowJct = .FlowSolver
                                        ChangeToFlowLeg = True
                                    End If
                                Case eJctFlowKnownPositionOptions.OutFlow
                                    If NearRealNumbers(JctObj(J).FlowJct, -.FlowSolver, Tol) = False Then
                                        JctObj(J).FlowJct = -.FlowSolver
                                        ChangeToFlowLeg = True
                                    End If
                            End Select
                            ' This is the same zero-flow switch as for control valves, tested on
                            ' the flow just written.
                            If JctObj(J).FlowJct = 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                SimpleSpecialConditionChange = True
                            ElseIf JctObj(J).FlowJct <> 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                SimpleSpecialConditionChange = True
                            End If

                            ' Both the stagnation and static output temperatures are clamped
                            ' through TemperatureLimit from the solver temperature.
                            If IsHeatTransferModeled() = True Then
                                Temperature_InFlowPipe(J) = .TemperatureSolver
                                JctObj(J).OutputTemperatureStag = TemperatureLimit(Temperature_InFlowPipe(J))
                                JctObj(J).OutputTemperatureStatic = TemperatureLimit(Temperature_InFlowPipe(J))
                            End If
                        End With
                    Case eJunctionObj.GenComponent
                        With JctObj(J).JGenComp
                            JctConstant(J, LossConst) = (JctObj(J).JGenComp(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                        End With
                    Case eJunctionObj.HeatExchngLoss
                        With JctObj(J).JHeatExch
                            JctConstant(J, LossConst) = (JctObj(J).JHeatExch(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                        End With
                    Case eJunctionObj.Orifice
                        With JctObj(J).JOrifice
                            ' Orifice types up to PressureCO use the L/K form divided by the
                            ' squared base area ratio; the types beyond it follow LossType.
                            If .OrificeType <= eJctOrificeTypeOptions.PressureCO Then
                                JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                            Else
                                Select Case .LossType
                                    Case 0 'K
                                        Dim OrificeAreaRatioToPipe As Single
                                        ' The area ratio times the pipe's reduced area equals
                                        ' FlowAreaSolver. For example, 0.02 / 0.08 = 0.25, and
                                        ' 0.25 × 0.08 = 0.02, so LossConst becomes reduced
                                        ' LossValue × FlowAreaSolver × multiplier. When the
                                        ' reduced LossValue is not positive, LossConst keeps its
                                        ' earlier value.
                                        OrificeAreaRatioToPipe = .FlowAreaSolver / PipeObj(JctObj(J).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced)
                                        If .LossValue(diaChangeEnum.diaSolverReduced) > 0 Then
                                            JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolverReduced) * OrificeAreaRatioToPipe * PipeObj(JctObj(J).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) * .LossMultiplierValue)
                                        End If
                                    Case 1 'L/K
                                        JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                                End Select

                            End If
                        End With
                    Case eJunctionObj.PressureKnown
                        With JctObj(J).JPresKnown
                            ' The set pressure always becomes the stagnation output; it becomes
                            ' the static output too unless IsSourceJctStagnation reports this
                            ' junction as a stagnation source.
                            JctObj(J).OutputPressureStag = .PressureSolver
                            If IsSourceJctStagnation(J) = False Then
                                JctObj(J).OutputPressureStatic = .PressureSolver
                            End If

                            ' Unlike the flow-known case, only the stagnation temperature is
                            ' written here.
                            If IsHeatTransferModeled() = True Then
                                Temperature_InFlowPipe(J) = .TemperatureSolver
                                JctObj(J).OutputTemperatureStag = TemperatureLimit(Temperature_InFlowPipe(J))
                            End If
                        End With

                    Case eJunctionObj.Pump
                        With JctObj(J).JPump
                            Select Case .PumpType
                                Case eJctPumpPumpTypeOptions.Impeller
                                    Select Case .ControlType
                                        Case ePumpControlTypeOptions.Speed
                                            ' A zero speed turns a normally solved pump to
                                            ' TurnedOff, and a nonzero speed on a TurnedOff pump
                                            ' returns it to NormalSolution.
                                            If .SpeedSolver = 0.0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                                JctObj(J).SpecialConditionSolver = SpecialConditions.TurnedOff
                                                SimpleSpecialConditionChange = True
                                            ElseIf .SpeedSolver <> 0.0 And JctObj(J).SpecialConditionSolver = SpecialConditions.TurnedOff Then
                                                JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                                SimpleSpecialConditionChange = True
                                            End If
                                        Case ePumpControlTypeOptions.ConstantFlow
                                            ' The control flow times getDensity(1) sets both
                                            ' ControlValueSolver and PumpFlowSolver.
                                            ' UpdateSolverControlPoint runs after the flow is
                                            ' settled and before the zero-flow switch.
                                            .ControlValueSolver = (.CompressorControlFlowVol * .getDensity(1))
                                            .PumpFlowSolver = .ControlValueSolver

                                            If NearRealNumbers(JctObj(J).FlowJct, .PumpFlowSolver, Tol) = False Then
                                                JctObj(J).FlowJct = .PumpFlowSolver
                                                ChangeToFlowLeg = True
                                            End If
                                            .UpdateSolverControlPoint()
                                            If .PumpFlowSolver = 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                                JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                                SimpleSpecialConditionChange = True
                                            ElseIf .PumpFlowSolver <> 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                                JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                                SimpleSpecialConditionChange = True
                                            End If

                                        Case ePumpControlTypeOptions.HeadOut
                                            ' The control value is copied into PumpFlowSolver
                                            ' without a density factor.
                                            .PumpFlowSolver = .ControlValueSolver

                                            If NearRealNumbers(JctObj(J).FlowJct, .PumpFlowSolver, Tol) = False Then
                                                JctObj(J).FlowJct = .PumpFlowSolver
                                                ChangeToFlowLeg = True
                                            End If
                                            .UpdateSolverControlPoint()
                                            If .PumpFlowSolver = 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                                JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                                SimpleSpecialConditionChange = True
                                            ElseIf .PumpFlowSolver <> 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                                JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                                SimpleSpecialConditionChange = True
                                            End If

                                        Case ePumpControlTypeOptions.SetDischargePressure
                                            ' The new control value is compared with the current
                                            ' DischargePressureSolver before overwriting it. If
                                            ' the assignment came first, the comparison would
                                            ' always find them equal and ChangeToDischargePressure
                                            ' would never rise.
                                            VenturiThroatDia = .ControlValueSolver
                                            If NearRealNumbers(VenturiThroatDia, .DischargePressureSolver, Tol) = False Then
                                                ChangeToDischargePressure = True

                                            End If
                                            .DischargePressureSolver = VenturiThroatDia
                                            .UpdateSolverControlPoint()

                                        Case ePumpControlTypeOptions.SetPressureChange
                                            VenturiThroatDia = .ControlValueSolver
                                            If NearRealNumbers(VenturiThroatDia, .DischargePressureSolver, Tol) = False Then
                                                ChangeToDischargePressure = True
                                            End If
                                            .DischargePressureSolver = VenturiThroatDia
                                            .UpdateSolverControlPoint()

                                        Case ePumpControlTypeOptions.SetSuctionPressure
                                            ' The suction setpoint also becomes the junction's
                                            ' stagnation output pressure; no change flag is raised
                                            ' for it.
                                            .SuctionPressureSolver = .ControlValueSolver
                                            JctObj(J).OutputPressureStag = .SuctionPressureSolver
                                            .UpdateSolverControlPoint()

                                        Case ePumpControlTypeOptions.SetSuctionStagnationPressure
                                            .SuctionPressureSolver = .ControlValueSolver
                                            JctObj(J).OutputPressureStag = .SuctionPressureSolver
                                            .UpdateSolverControlPoint()

                                    End Select
                                Case eJctPumpPumpTypeOptions.CentrifugalCompressor
                                    ' The solver design volumetric flow times getDensity(1)
                                    ' becomes the pump flow, followed by the same flow comparison
                                    ' and zero-flow switch as the other flow-controlled pumps.
                                    .PumpFlowSolver = (.CompressorDesignFlowVol(diaChangeEnum.diaSolver) * .getDensity(1))
                                    If NearRealNumbers(JctObj(J).FlowJct, .PumpFlowSolver, Tol) = False Then
                                        JctObj(J).FlowJct = .PumpFlowSolver
                                        ChangeToFlowLeg = True
                                    End If
                                    If .PumpFlowSolver = 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                        SimpleSpecialConditionChange = True
                                    ElseIf .PumpFlowSolver <> 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                        SimpleSpecialConditionChange = True
                                    End If
                                Case eJctPumpPumpTypeOptions.PositiveDisplacement
                                    ' PumpFlowSolver is used as already stored and is not
                                    ' recomputed here.
                                    If NearRealNumbers(JctObj(J).FlowJct, .PumpFlowSolver, Tol) = False Then
                                        JctObj(J).FlowJct = .PumpFlowSolver
                                        ChangeToFlowLeg = True
                                    End If
                                    If .PumpFlowSolver = 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                        SimpleSpecialConditionChange = True
                                    ElseIf .PumpFlowSolver <> 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                        SimpleSpecialConditionChange = True
                                    End If
                            End Select

                        End With

                    Case eJunctionObj.ReliefValve
                        With JctObj(J).JReliefValve
                            Select Case .LossType
                                Case eLossType.KLoss
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)

                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    ' For the K and Kv loss types, the converted value is stored
                                    ' without the loss multiplier; only the L/K type below applies
                                    ' it.
                                    ConstantValue = .LossValue(diaChangeEnum.diaSolver)
                                    JctConstant(J, LossConst) = K_From_Cv_Or_Kv_Arrow(J, PipeObj(p).OutputFlowPipe, ConstantValue, -1.0)
                                Case eLossType.KvLoss
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)
                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    ConstantValue = .LossValue(diaChangeEnum.diaSolver)
                                    JctConstant(J, LossConst) = K_From_Cv_Or_Kv_Arrow(J, PipeObj(p).OutputFlowPipe, ConstantValue, -1.0)
                                Case eLossType.LKValues
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)
                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                            End Select
                            ' Any dirty relief valve raises this flag, so UpdateSprayJcts runs
                            ' after the rebuild.
                            ChangeToUpdateControlSettings = True

                        End With

                    Case eJunctionObj.Tank
                        With JctObj(J).JTank
                            ' Any dirty tank raises TankChange, which is tested only in the
                            ' lighter refresh path.
                            TankChange = True
                            Dim ElevationChange As Boolean
                            ElevationChange = False
                            For I = 1 To JctObj(J).NumberOfPipes

                                p = JctObj(J).PipeIndex(I)

                                If ElevationChange = True Then
                                    PipeObj(p).SetEndElevationsToJcts()
                                End If

                                If PipeObj(p).SpecialConditionSolver = SpecialConditions.KnownFlow And PipeObj(p).SpecialCondition = SpecialConditions.NormalSolution Then
                                    leg = FindPipeEndpoint(p, J)

                                ElseIf (JctObj(J).PipeIndexSigned(I) > 0 And PipeObj(p).OutputFlowPipe > 0) Or (JctObj(J).PipeIndexSigned(I) < 0 And PipeObj(p).OutputFlowPipe < 0) Then


                                End If
                            Next I
                            ' The tank's solver surface pressure becomes the junction's stagnation
                            ' output pressure; when heat transfer is modeled, the solver
                            ' temperature is stored and then clamped.
                            JctObj(J).OutputPressureStag = .SurfacePressureSolver
                            If IsHeatTransferModeled() = True Then
                                JctObj(J).OutputTemperatureStag = .TemperatureSolver
                                JctObj(J).OutputTemperatureStag = TemperatureLimit(JctObj(J).OutputTemperatureStag)
                            End If


                        End With

                    Case eJunctionObj.Screen


                        With JctObj(J).JScreen
                            'these are all the same - no need for case statement now for pipe vs no pipe

                            Select Case .LossType
                                Case 1
                                    If .ScreenType < eJctScreenOptions.Pipe Then
                                        JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                                    Else
                                        JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                                    End If

                            End Select
                        End With
                    Case eJunctionObj.Spray

                        With JctObj(J).JSpray
                            ' RSpray starts at zero, so only the CdA loss type yields a nonzero
                            ' constant. Example: CdA 0.001 with 40 holes gives LossConst 0.04.
                            RSpray = 0
                            Select Case .LossType
                                Case eJctSprayLossValueOptions.CdA
                                    RSpray = .CdASolver

                            End Select
                            RSpray = RSpray * .SpargerHolesSolver
                            JctConstant(J, LossConst) = RSpray
                        End With
                        ' This is raised for every dirty spray junction, whatever its loss type.
                        ChangeToUpdateControlSettings = True

                    Case eJunctionObj.ThreeWayValve
                        With JctObj(J).JThreeWayValve

                            ' The current condition is saved so the only change reported is one
                            ' that actually happens.
                            ConfigValue = JctObj(J).SpecialConditionSolver


                            Select Case .LossType
                                Case eLossType.KLoss
                                    ' Both ports closed gives KnownFlow, Cv1 zero gives
                                    ' ExitPortClosed, Cv2 zero gives EntrancePortClosed, and
                                    ' otherwise NormalSolution; unlike the other types, this
                                    ' overwrites whatever condition was set before.
                                    If .Cv1Solver = 0 And .Cv2Solver = 0 Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                    ElseIf .Cv1Solver = 0 Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.ExitPortClosed
                                    ElseIf .Cv2Solver = 0 Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.EntrancePortClosed
                                    Else
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                    End If
                                Case eLossType.KvLoss
                                    If .Kv1Solver = 0 And .Kv2Solver = 0 Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                    ElseIf .Kv1Solver = 0 Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.ExitPortClosed
                                    ElseIf .Kv2Solver = 0 Then
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.EntrancePortClosed
                                    Else
                                        JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                    End If
                            End Select


                            ' Loss types other than K and Kv leave the condition untouched, so no
                            ' change is flagged for them.
                            If JctObj(J).SpecialConditionSolver <> ConfigValue Then
                                SimpleSpecialConditionChange = True
                            End If
                        End With
                    Case eJunctionObj.Valve
                        With JctObj(J).JValve
                            ' The L/K value is used directly with no area ratio; the multiplier is
                            ' applied once after the Select for all three loss types.
                            Select Case .LossType
                                Case eLossType.KLoss
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)
                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    ConstantValue = .LossValue(diaChangeEnum.diaSolver)

                                    JctConstant(J, LossConst) = K_From_Cv_Or_Kv_Arrow(J, PipeObj(p).OutputFlowPipe, ConstantValue, -1.0)
                                Case eLossType.KvLoss
                                    If JctObj(J).PipeIndexSigned(1) > 0 Then
                                        p = JctObj(J).PipeIndex(1)
                                    Else
                                        p = JctObj(J).PipeIndex(2)
                                    End If
                                    ConstantValue = .LossValue(diaChangeEnum.diaSolver)

                                    JctConstant(J, LossConst) = K_From_Cv_Or_Kv_Arrow(J, PipeObj(p).OutputFlowPipe, ConstantValue, -1.0)
                                Case eLossType.LKValues
                                    JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver))

                            End Select
                            JctConstant(J, LossConst) = JctConstant(J, LossConst) * .LossMultiplierValue

                            ' A negative constant marks a normally solved valve as KnownFlow; a
                            ' zero or positive constant returns a KnownFlow valve to
                            ' NormalSolution.
                            If JctConstant(J, LossConst) < 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution Then
                                JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow
                                SimpleSpecialConditionChange = True
                            ElseIf JctConstant(J, LossConst) >= 0 And JctObj(J).SpecialConditionSolver = SpecialConditions.KnownFlow Then
                                JctObj(J).SpecialConditionSolver = SpecialConditions.NormalSolution
                                SimpleSpecialConditionChange = True
                            End If
                        End With
                    Case eJunctionObj.Venturi

                        With JctObj(J).JVenturi
                            JctConstant(J, LossConst) = (.LossValue(diaChangeEnum.diaSolver) / Pow(JctObj(J).BaseAreaRatio, 2)) * .LossMultiplierValue
                        End With
                End Select
            End If
            ' Both flags are cleared on every visited junction, dirty or not, so a repeat call
            ' with no new edits does no type-specific work.
            JctObj(J).GSCDesignVariableElevation = False
            JctObj(J).GSCDesignVariableDirty = False
            ' The stored input condition is restored after the type updates, so for this junction
            ' it replaces any switch made above. Under the XTS transient analysis, the
            ' per-time-step condition is used.
            If SpecialJctChange = True Then
                Select Case FORMMDI.AnalysisType
                    Case analysisTypeEnum.analysisTypeTransientXTS
                        JctObj(J).SpecialConditionSolver = JctObj(J).SpecialConditionForTimeStep
                    Case Else
                        JctObj(J).SpecialConditionSolver = JctObj(J).SpecialCondition
                End Select

            End If
            ' A control valve whose model status is UnknownConfiguration forces the full rebuild
            ' even if it was not dirty.
            If JctObj(J).JctType = eJunctionObj.ControlValve Then
                If JctObj(J).ModelStatus = eGSModelStatusEnum.UnknownConfiguration Then
                    NeedChangeInFlowGroups = True
                End If
            End If

        Next J

        ' Full rebuild sequence: model statuses are cleared and set again, leg status is
        ' determined, ChkConfig runs, discharge-pressure junctions are reset, set-leg flows are
        ' reread from the junction flows, choke status is cleared, and finally known flows and
        ' flow groups are mapped and checked for pressures.
        If (SimpleSpecialConditionChange = True Or SpecialJctChange = True Or NeedChangeInFlowGroups = True) And FromUnArchive = False Then
            ClearModelStatus(True)
            ClearModelStatus(True)
            ' The special-valve change count is zeroed before the statuses are rebuilt.
            NumSpecialValveChange = 0

            SetModelStatus(False, False, False)
            SetModelStatus(True, False, True)
            DetermineLegStatus(False)

            ConfigValue = ChkConfig(False)
            ResetControlledDischargePressureJcts()
            For leg = 1 To NumSolverLegObjs
                With SolverLegObj(leg)
                    ' This path rereads legtypeSet and legtypeSetExternal legs; the lighter path
                    ' below also covers legtypeSetInternal.
                    If .LegType = CLegObject.legtypeEnum.legtypeSet Or .LegType = CLegObject.legtypeEnum.legtypeSetExternal Then
                        .FlowLeg = FindKnownFlowInLeg(leg)
                    End If
                End With
            Next leg
            ClearChokeStatus()
            MapKnownFlows(False)
            MapFlowGroups()

            CheckFlowGroupsForPressures()

        ElseIf FromUnArchive = False Then
            If TankChange = True Or ChangeToElevation = True Then


            End If
            ' In the lighter path, set-leg flows are reread and choke status is cleared only when
            ' some junction flow moved.
            If ChangeToFlowLeg = True Then

                For leg = 1 To NumSolverLegObjs
                    With SolverLegObj(leg)
                        If .LegType = CLegObject.legtypeEnum.legtypeSet Or .LegType = CLegObject.legtypeEnum.legtypeSetExternal Or .LegType = CLegObject.legtypeEnum.legtypeSetInternal Then
                            .FlowLeg = FindKnownFlowInLeg(leg)
                        End If
                    End With
                Next leg

                ClearChokeStatus()

            End If
            ' These remaps run on every non-archive call that takes this path, even when no
            ' junction was dirty.
            DetermineLegStatus(False)

            MapKnownFlows(False)
            MapFlowGroups()

            CheckFlowGroupsForPressures()
            ' Here the discharge-pressure reset follows the flow-group check, whereas the full
            ' path runs it before the leg flows are reread.
            If ChangeToDischargePressure = True Then
                ResetControlledDischargePressureJcts()
            End If

        End If

        ' This runs whatever FromUnArchive is, after either rebuild path.
        If ChangeToUpdateControlSettings = True Then
            UpdateSprayJcts()
        End If
        If ChangeToUpdateFlowGroups = True Then

            For J = 1 To MaxJctIndex

                ' This loop covers every junction from 1 to MaxJctIndex, not only the index passed
                ' in.
                If JctObj(J).JctType = eJunctionObj.Spray And JctSpecialConditionChange(J) = True Then
                    With JctObj(J).JSpray

                        If JctObj(J).JctEqnNumber <> 0 Then    'equation in junction
                            If .RSpray > 0 Then
                                ' Example: an RSpray of 0.04 with a DesignFactor of 1.1 becomes
                                ' 0.044; a zero or negative RSpray is left as it is.
                                .RSpray = .RSpray * JctObj(J).DesignFactor

                            End If

                        Else    'contains spray logic to calculate area, used actual pressure (sometimes pipe flow was far off for initial guess)
                            JctObj(J).OutputPressureStag = .ExitPressureSolver

                        End If
                    End With
                End If
            Next J
        End If

    End Sub

End Module
