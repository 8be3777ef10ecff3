' Walks every junction from 1 to MaxJctIndex and seeds the solver's starting state from each
' junction's user input. This includes the initial flow FlowJct, boundary pressures and
' temperatures in solver units, inflow temperatures and concentrations, pump curve constants in
' JctConstant, relief valve set pressures and exit pressures in P_Exit. SpecialJctsInModel is
' cleared once and then raised by any junction type that can change state while solving. The
' optional flags let a caller skip override loading, reload concentrations, or keep existing
' output pressures and temperatures. After the type-specific work, a junction's model status can
' still force its flow back to zero.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod
#Region "Set Junction Specific Data"
    ''' <summary>
    ''' InitializeOK gates reloading control valve override state and clearing a pump's controlling
    ''' flag. ResetConcentration reloads Chempak concentrations for every junction.
    ''' SetPressureTemperature False leaves most existing OutputPressure and OutputTemperature
    ''' values untouched, but flow-known entrances and relief valves still write theirs.
    ''' </summary>
    Private Sub SetJctSpecificData(Optional ByRef InitializeOK As Boolean = True, Optional ByRef ResetConcentration As Boolean = False, Optional ByRef SetPressureTemperature As Boolean = True)
        Dim JctIndex As Integer
        Dim i, fluidnumber As Integer
        Dim Prs_atmos, PipeElevation As Single
        Dim r_index As Integer
        Dim Pr_exit As Single
        Dim pipedim1, pipedim2 As Single
        ' Cleared once before the loop and only ever set True inside it, so after the loop it is
        ' True when at least one junction qualified.
        SpecialJctsInModel = False
        ' Runs once before any junction is visited, so its results are in place before the
        ' per-junction setup below.
        SetJctLossData(0, True, False)
        ' Index 0 is not visited; junctions are numbered from 1.
        For JctIndex = 1 To MaxJctIndex
            'Set Initial Flow rate and other junction specfic info
            JctObj(JctIndex).FlowJct = 0
            ' Runs for every junction, whatever its type, when the caller asks for a concentration
            ' reset.
            If ResetConcentration Then Chempak.AFTSetConcentrations(NumberOfPureFluids, JctIndex, COMPDATA.objtypesEnum.objtypeJct, True)
            'Fix up junctions
            With JctObj(JctIndex)
                ' Types whose Case is empty get nothing beyond the zero flow set above and the
                ' model status check at the end of the loop.
                Select Case .JctType
                    Case JUNCTION.JctTypeEnum.TeeJct
                        'This would be the entrance to the tee as a branch
                    Case JUNCTION.JctTypeEnum.JctTypeBranch
                        With JctObj(JctIndex).JBranch
                            ' Only BoundaryFlowType 1 sets a boundary flow; any other value leaves
                            ' the branch at zero flow.
                            Select Case .BoundaryFlowType
                                Case 1
                                    ' All three checks must pass: the flow units are known, the
                                    ' flow is nonzero and a fluid is named; otherwise the branch
                                    ' keeps zero flow and no inflow temperature is stored.
                                    If UnitsExist(.BoundaryFlowUnits) And (.BoundaryFlow <> 0) And (Not EmptyString(.FluidName)) Then
                                        'always enter flow as positive for in flow below calculate if flow direction
                                        'determines which junction/pipe is the entrance
                                        JctObj(JctIndex).FlowJct = .BoundaryFlow * Convert_To_lbm_s(.BoundaryFlowUnits)
                                        'set input temperature for the given boundary conditions
                                        If .BoundaryTempEnthFlag = UNITS.TempEnthFlagEnum.enthalpyFlag Then
                                            ' With the enthalpy flag the value is scaled to
                                            ' Btu/lbm and stored in the same array as
                                            ' temperatures, and no TemperatureLimit clamp is
                                            ' applied on this path.
                                            Temperature_InFlowPipe(JctIndex) = .BoundaryTemperature * Convert_To_Btu_p_lbm(.BoundaryTemperatureUnits)
                                        Else
                                            ' The empty target unit converts to the solver's
                                            ' temperature unit; the next line clamps it before it
                                            ' is used as an inflow temperature.
                                            Temperature_InFlowPipe(JctIndex) = ConvertTemperature(.BoundaryTemperature, .BoundaryTemperatureUnits, "")
                                            Temperature_InFlowPipe(JctIndex) = TemperatureLimit(Temperature_InFlowPipe(JctIndex))
                                        End If
                                        ' Concentrations are copied only when the converted flow
                                        ' is nonzero, so a branch with no inflow leaves
                                        ' Concentration_BranchInFlow as it was.
                                        If JctObj(JctIndex).FlowJct <> 0 Then
                                            'this is for transfer of concentration in on the inflow calculations if the junction is the entry point
                                            ChempakSetupJctFluid(JctIndex, .FluidName)
                                            For fluidnumber = 1 To NumberOfPureFluids
                                                'fill the Concentration_IfInFlow from input array
                                                Concentration_BranchInFlow(JctIndex, fluidnumber) = JctObj(JctIndex).OutputConc(fluidnumber)
                                            Next fluidnumber
                                        End If
                                    End If
                            End Select
                        End With
                    Case JUNCTION.JctTypeEnum.ExternalBoundaryJct
                        ' An external boundary counts as special only while its SpecialCondition
                        ' is Normal.
                        If JctObj(JctIndex).SpecialCondition = SPECIALTYPE.Normal Then SpecialJctsInModel = True
                    Case JUNCTION.JctTypeEnum.JctTypeControlValve
                        With JctObj(JctIndex).JControlValve
                            ' Every control valve marks the model as having special junctions,
                            ' whatever its valve type or state.
                            SpecialJctsInModel = True
                            ' The override state is reset to its steady value before
                            ' SetupOverrideData runs, so the setup works from the steady state
                            ' rather than the last solved one.
                            If InitializeOK Then
                                'Load initial/current conditions
                                .OverrideState = .OverrideAtSteady
                                .SetupOverrideData()
                            End If
                            Select Case .ValveType
                                Case VALVETYPE.Gate, VALVETYPE.Butterfly
                                    'for the gate and butterfly valves,
                                    'if the control type is flow ratio,
                                    'the pressure drop will be adjusted at min
                                    ' to iterate for the proper flow.  Therefore,
                                    'the value entered by the user has no effect.

                                    If UnitsExist(.ControlUnits) Then
                                        ' With flow control PrSet keeps whatever value it already
                                        ' had; every other control type converts ControlValue to a
                                        ' pressure in solver units.
                                        If .ControlType = VALVECONTROL.FlowControl Then
                                        Else
                                            .PrSet = ConvertPressure(.ControlValue, .ControlUnits, "", -1)
                                        End If
                                    Else
                                        ' Without valid units the set pressure becomes zero.
                                        .PrSet = 0
                                    End If
                                    JctObj(JctIndex).FlowJct = 0 'The zero value is essential for the convergence thing to work.
                                    ' Only a controlling valve in Normal condition, with the
                                    ' caller allowing pressure writes, seeds both stagnation and
                                    ' static pressure with the set pressure, so the iteration
                                    ' starts at the controlled value.
                                    If .ValveState = VALVESTATE.Controlling And JctObj(JctIndex).SpecialCondition = SPECIALTYPE.Normal And SetPressureTemperature Then
                                        'the pressures for a ful under-esimate
                                        'and that messes up the calculations
                                        JctObj(JctIndex).OutputPressureStag = .PrSet
                                        ' Static is set equal to stagnation here; no velocity
                                        ' correction is applied at this stage.
                                        JctObj(JctIndex).OutputPressureStatic = .PrSet
                                    End If
                                ' Like gate and butterfly valves, the three-way ball valve starts
                                ' the iteration from zero flow.
                                Case VALVETYPE.ThreeWayValveBall
                                    'the pressure differemce as determined from the control valve
                                    ' is related to a theta function.  That is, the fully open valve
                                    'has no pressure drop.  As the valve closes the pressure drop
                                    '1 exp(-at) where a is chosen such that the
                                    'flow varies linearly with valve postion.
                                    '90% Closure is about the highest that will
                                    'be encountered at a given pipe junction.

                                    'set the flow to zero. The iteration will ot converge if set to value

                                    JctObj(JctIndex).FlowJct = 0

                                ' The manual hand valve is the only valve type here that starts
                                ' with a nonzero flow, taken from its control value.
                                Case VALVETYPE.ManualHandValve        'manual hand valve
                                    'Notice that the normal operation of a manual hand
                                    'valve will have the manual hand valve closed.  The
                                    'valve will be opened during a line transfer.  During
                                    'a line transfer, and when the valve is closed
                                    'Allowing a severe upstream disturbance
                                    'to propagate into a lesser downstream pipe
                                    'may cause V-control strange results.

                                    'inset fixed flow rate into these  junctions
                                    If UnitsExist(.ControlUnits) Then
                                        ' Flow control reads the value as a volumetric rate and
                                        ' converts with Convert_To_CFS; any other control type
                                        ' reads it as a mass rate in lbm/s. For example, a
                                        ' ControlValue of 10 with a conversion factor of 0.5 gives
                                        ' FlowJct 5.
                                        If .ControlType = VALVECONTROL.FlowControl Then
                                            JctObj(JctIndex).FlowJct = .ControlValue * Convert_To_CFS(.ControlUnits)
                                        Else
                                            JctObj(JctIndex).FlowJct = .ControlValue * Convert_To_lbm_s(.ControlUnits)
                                        End If
                                    Else
                                        ' Missing units leave this valve at zero flow.
                                        JctObj(JctIndex).FlowJct = 0
                                    End If

                                    ' A closed valve overrides any flow entered above.
                                    If .ValveState = VALVESTATE.Closed Then
                                        JctObj(JctIndex).FlowJct = 0
                                    End If
                            End Select

                            ' Checked after the valve type branch for every valve type, so an
                            ' active high-flow override replaces any flow set above with the value
                            ' held in OverrideControlSolver.
                            If .OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                                If .OverrideFunction = cvoverrideFunctionEnum.cvoverrideFunctionHighFlow Then
                                    JctObj(JctIndex).FlowJct = .OverrideControlSolver   'Determined from previous timesteps
                                End If
                            End If
                        End With
                    Case JUNCTION.JctTypeEnum.CrudeBatchTrackingJct
                    Case JUNCTION.JctTypeEnum.SliderJct
                    Case JUNCTION.JctTypeEnum.JctTypeFlowKnown
                        ' Flow-known junctions set a flow only when their units exist; without
                        ' units the flow is forced to zero in the Else below.
                        With JctObj(JctIndex).JFlowKnown

                            If UnitsExist(.FlowUnits) Then
                                ' NoFlow and any FlowType other than FlowRateFlow leave the flow
                                ' at zero.
                                Select Case .FlowType
                                    Case FlowTypeEnum.NoFlow
                                        'This should be going into a pressure or balance junction.
                                    Case FlowTypeEnum.FlowRateFlow
                                        ' The user flow is converted to lbm/s and stored as
                                        ' positive; the exit case below flips the sign.
                                        JctObj(JctIndex).FlowJct = .Flow * Convert_To_lbm_s(.FlowUnits)
                                End Select
                                Select Case .Position
                                    Case FlowKnownPositionEnum.Entrance
                                        'Set the pressure and temperature for flow entering the model
                                        If IsHeatTransferModeled() Then
                                            ' This write is not gated by SetPressureTemperature,
                                            ' so an entrance always takes its temperature from
                                            ' TemperatureSolver, clamped, for both stagnation and
                                            ' static values.
                                            Temperature_InFlowPipe(JctIndex) = TemperatureLimit(.TemperatureSolver)
                                            JctObj(JctIndex).OutputTemperatureStag = Temperature_InFlowPipe(JctIndex)
                                            JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                                        End If
                                    Case FlowKnownPositionEnum.ExitBoundary
                                        ' A flow leaving the model is stored as negative. For
                                        ' example, a user flow of 2 lbm/s at an exit boundary
                                        ' becomes FlowJct -2.
                                        JctObj(JctIndex).FlowJct = -JctObj(JctIndex).FlowJct
                                        'All of this is done dynamically
                                End Select
                            Else
                                'This should be going into a pressure or balance junction.
                                JctObj(JctIndex).FlowJct = 0
                            End If

                            ' Fluid setup runs for every flow-known junction, including those
                            ' without valid flow units.
                            ChempakSetupJctFluid(JctIndex, .FluidName)
                            'Set up conccentraions etc with fluid
                        End With
                    Case JUNCTION.JctTypeEnum.TypeDoublePipeHX
                    Case JUNCTION.JctTypeEnum.JctTypeHeatExch
                        With JctObj(JctIndex).JHeatExch
                            ' Exit Select leaves the junction type Case, so no heat exchanger data
                            ' is prepared when heat transfer is off.
                            If Not IsHeatTransferModeled() Then Exit Select
                            ' An exchanger whose solver condition is AdiabaticHX is also skipped,
                            ' whatever its HexType.
                            If JctObj(JctIndex).SpecialConditionSolver = SPECIALTYPE.AdiabaticHX Then Exit Select
                            Select Case .HexType
                                Case HEATEXCHANGERTYPE.Adiabatic, HEATEXCHANGERTYPE.AdiabaticSight
                                Case HEATEXCHANGERTYPE.AdiabaticTee
                                Case HEATEXCHANGERTYPE.Heater
                                Case HEATEXCHANGERTYPE.Cooler
                                Case HEATEXCHANGERTYPE.HeatRateHX
                                    ' Only heat-rate exchangers need setup here; the other listed
                                    ' types have empty Cases.
                                    If .HeatRateCurveFitType = HeatRateTypeEnum.HeatRateCurveFit Then
                                        'Convert To User Defined Units
                                        'Heat Rate Curves Given In Terms Of Volume Wlow Rate
                                        For i = 0 To .NumHeatRateCurveFitConsts - 1
                                            Select Case .HeatRateFlowType
                                                Case FLOWTYPE.VOLUMERATEFLOW
                                                    ' Each constant is scaled by the heat-rate
                                                    ' conversion and divided by the flow conversion
                                                    ' raised to its term power, so the polynomial can be
                                                    ' evaluated directly in solver flow units. For
                                                    ' example, with a flow factor of 2 the constant for
                                                    ' i = 2 is divided by 4, because c times (Q/2)^2
                                                    ' equals (c/4) times Q^2.
                                                    .HeatRateCurveFitConstantSolver(i) = .HeatRateCurveFitConstant(i) * Convert_To_Btu_p_s(.HeatRateCurveUnits) / Math.Pow(Convert_To_CFS(.HeatRateFlowUnits), i)
                                                Case FLOWTYPE.MASSRATEFLOW
                                                    ' This is the same scaling with a mass-flow
                                                    ' conversion to lbm/s instead of a volumetric one.
                                                    .HeatRateCurveFitConstantSolver(i) = .HeatRateCurveFitConstant(i) * Convert_To_Btu_p_s(.HeatRateCurveUnits) / Math.Pow(Convert_To_lbm_s(.HeatRateFlowUnits), i)
                                            End Select
                                        Next i
                                    ElseIf .HeatRateCurveFitType = HeatRateTypeEnum.RawData Then
                                        ' A dataset index of zero or less means the named raw data
                                        ' file was not found, and the curve arrays are left
                                        ' unconverted.
                                        r_index = RawDataManager.GetDataSetIndex(.HeatRateRawDataFileName)
                                        If r_index > 0 Then
                                            With RawDataManager(r_index)
                                                pipedim1 = -1 : pipedim2 = -1
                                                ' Both pipe dimensions are passed as -1 together
                                                ' with a -1 third argument.
                                                .SetupArraysInSolverUnits(pipedim1, pipedim2, -1)
                                            End With
                                        End If
                                    End If
                                Case HEATEXCHANGERTYPE.ElectricHX, HEATEXCHANGERTYPE.ExhaustHeadHX, HEATEXCHANGERTYPE.ShellTubeHX, HEATEXCHANGERTYPE.DoublePipeHX, HEATEXCHANGERTYPE.PlateHX, HEATEXCHANGERTYPE.AirCooledHX, HEATEXCHANGERTYPE.ConstantTempHX
                                Case Else
                                    ' Any HexType not listed above only calls WriteLog; the
                                    ' junction is otherwise left as it is.
                                    WriteLog()
                            End Select
                        End With
                        'NO Flow specific settings
                    Case JUNCTION.JctTypeEnum.JctType46Available
                    Case JUNCTION.JctTypeEnum.JctTypeOrifice

                        With JctObj(JctIndex).JOrifice
                            ' Back conditions are applied only to exit-type orifices when heat
                            ' transfer is modeled and the caller allows pressure and temperature
                            ' writes.
                            If IsHeatTransferModeled() And Is_Exit_Type(JctIndex) And SetPressureTemperature Then
                                'in enter to the gas model and exits a pipe, the back pressure and temp
                                'must be set properly.
                                JctObj(JctIndex).OutputPressureStag = ConvertPressure(.BackPressure, .BackPressureUnits, "psia", -1)
                                JctObj(JctIndex).OutputPressureStatic = JctObj(JctIndex).OutputPressureStag
                                JctObj(JctIndex).OutputTemperatureStag = ConvertTemperature(.BackTemperature, .BackTemperatureUnits, "")
                                ' The converted back temperature is clamped before being copied to
                                ' the static value.
                                JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(JctObj(JctIndex).OutputTemperatureStag)
                                JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                            End If
                        End With
                    Case JUNCTION.JctTypeEnum.PressureKnownJct
                        With JctObj(JctIndex).JPresKnown
                            ' Pressure is seeded with the flag alone; the temperature below also
                            ' needs heat transfer to be modeled.
                            If SetPressureTemperature Then
                                ' The known pressure is converted to psia and used for both
                                ' stagnation and static pressure.
                                JctObj(JctIndex).OutputPressureStag = ConvertPressure(.Pressure, .PressureUnits, "psia", -1)
                                JctObj(JctIndex).OutputPressureStatic = JctObj(JctIndex).OutputPressureStag
                            End If
                            If IsHeatTransferModeled() And SetPressureTemperature Then
                                ' The known temperature also becomes the inflow temperature for
                                ' this junction, so flow entering the model from here carries it.
                                Temperature_InFlowPipe(JctIndex) = ConvertTemperature(.Temperature, .TemperatureUnits, "")
                                Temperature_InFlowPipe(JctIndex) = TemperatureLimit(Temperature_InFlowPipe(JctIndex))
                                JctObj(JctIndex).OutputTemperatureStag = Temperature_InFlowPipe(JctIndex)
                                JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(JctObj(JctIndex).OutputTemperatureStag)
                                JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                            End If

                            'Setup fluid, before setting pressures or conc
                            ChempakSetupJctFluid(JctIndex, .FluidName)
                            ' A BalanceConcentration of -1 marks this junction in
                            ' SpecialBalanceConcentration; any other value leaves the entry as it
                            ' was.
                            If .BalanceConcentration = -1 Then
                                SpecialBalanceConcentration(JctIndex) = True
                            End If

                        End With
                    Case JUNCTION.JctTypeEnum.JctTypePump
                        'Assume pump name has been checked already
                        With JctObj(JctIndex).JPump
                            ' Only pumps with an integral check valve raise SpecialJctsInModel
                            ' here; controlled pumps can raise it further down.
                            If .IntegralCheckValve Then
                                SpecialJctsInModel = True
                            End If
                            ' The user's CQ, CH and CE values are used only with the fourth-order
                            ' polynomial derate; every other method sets all three to 1.
                            If .SlurryDerateMethod = PUMP.SlurryDerateEnum.FourthOrderPolynomial Then
                                'Only For Fourth Order Polynomial
                                .PumpCQ = .UserPumpCQ
                                .PumpCH = .UserPumpCH
                                .PumpCE = .UserPumpCE
                            Else
                                .PumpCQ = 1
                                .PumpCH = 1
                                .PumpCE = 1
                            End If

                            ' -1 marks that no user reference density applies, either because the
                            ' type is not user-specified or because its units are missing.
                            If .RefDensityType = refdensityEnum.UserSpecified And UnitsExist(.RefDensityUserUnits) Then
                                .CompressorBaseDensity = .RefDensityUserValue * Convert_To_lbm_ft3(.RefDensityUserUnits)
                            Else
                                .CompressorBaseDensity = -1
                            End If

                            ' The first matching pump type wins. Flow inputs scale with the
                            ' parallel pump count and head inputs with the series count; for
                            ' example, a design flow of 100 in units with factor 1 and two
                            ' parallel pumps gives FlowJct 200.
                            If .PumpType = PumpTypeEnum.InputFlowHead And UnitsExist(.DesignFlowHeadUnits) Then
                                JctObj(JctIndex).FlowJct = .DesignFlowHead * Convert_To_CFS(.DesignFlowHeadUnits) * .NumberParallelPumps
                            ElseIf .PumpType = PumpTypeEnum.InputFlow And UnitsExist(.DesignFlowHeadUnits) Then
                                JctObj(JctIndex).FlowJct = .DesignFlowHead * Convert_To_lbm_s(.DesignFlowHeadUnits) * .NumberParallelPumps
                            ElseIf .PumpType = PumpTypeEnum.LbfInputHead And UnitsExist(.DesignFlowHeadUnits) Then
                                ' A design head of 50 ft with three pumps in series stores 150 in
                                ' JctConstant(JctIndex, 0).
                                JctConstant(JctIndex, 0) = Convert_To_Feet(.DesignFlowHeadUnits) * .DesignFlowHead * .NumberSeriesPumps
                            ElseIf .PumpType = PumpTypeEnum.PsiInputHead And UnitsExist(.DesignFlowHeadUnits) Then
                                JctConstant(JctIndex, 0) = Convert_To_psid(.DesignFlowHeadUnits) * .DesignFlowHead * .NumberSeriesPumps
                            ' A fractional head needs no unit check; it is only multiplied by the
                            ' series count.
                            ElseIf .PumpType = PumpTypeEnum.FractionInputHead Then
                                JctConstant(JctIndex, 0) = .DesignFlowHead * .NumberSeriesPumps
                            Else
                                'Next set up fit coefficients for non-input pumps
                                If UnitsExist(.PressureUnits) And UnitsExist(.FlowUnits) Then
                                    ' The curve type of the currently selected configuration
                                    ' decides between raw data and polynomial constants.
                                    If .PumpConfig(.CurrentConfig).CurveFitType = PumpCurveTypeEnum.RawData Then
                                        r_index = RawDataManager.GetDataSetIndex(.PumpConfig(.CurrentConfig).RawDataFileName)
                                        ' A missing raw dataset, with an index of zero or less,
                                        ' leaves the pump without converted curve arrays.
                                        If r_index > 0 Then
                                            With RawDataManager(r_index)
                                                pipedim2 = -1 : pipedim1 = -1
                                                .SetupArraysInSolverUnits(pipedim2, pipedim1, -1)
                                            End With
                                        End If
                                    Else
                                        'Else again assume polynomial
                                        For i = 0 To 4
                                            ' PressureType 1 converts each constant with
                                            ' ConvertPressure and PressureType 0 with
                                            ' Convert_To_Feet. FlowType 0 divides by powers of the
                                            ' CFS factor and FlowType 1 by powers of the lbm/s
                                            ' factor. Other values leave JctConstant unchanged.
                                            Select Case .PressureType
                                                Case 1
                                                    Select Case .FlowType
                                                        Case 0
                                                            ' The constant for term i is divided by the flow
                                                            ' factor to the power i, as with the heat-rate
                                                            ' curves, so H = sum of c(i)·Q^i holds with Q in
                                                            ' solver units.
                                                            JctConstant(JctIndex, i) = ConvertPressure(.PumpConfig(.CurrentConfig).CurveFitConstant(i), .PressureUnits, "", -1) / Math.Pow(Convert_To_CFS(.FlowUnits), i)
                                                        Case 1
                                                            JctConstant(JctIndex, i) = ConvertPressure(.PumpConfig(.CurrentConfig).CurveFitConstant(i), .PressureUnits, "", -1) / Math.Pow(Convert_To_lbm_s(.FlowUnits), i)
                                                    End Select
                                                Case 0
                                                    Select Case .FlowType
                                                        Case 0
                                                            JctConstant(JctIndex, i) = .PumpConfig(.CurrentConfig).CurveFitConstant(i) * Convert_To_Feet(.PressureUnits) / Math.Pow(Convert_To_CFS(.FlowUnits), i)
                                                        Case 1
                                                            JctConstant(JctIndex, i) = .PumpConfig(.CurrentConfig).CurveFitConstant(i) * Convert_To_Feet(.PressureUnits) / Math.Pow(Convert_To_lbm_s(.FlowUnits), i)
                                                    End Select
                                            End Select
                                        Next i
                                    End If
                                    ' Pressure-controlled pumps take precedence over flow control
                                    ' in this check.
                                    If .IsControlDischargePressurePump Or .IsControlSuctionPressurePump Then
                                        ' When exceeding control turns off a line or takes a later
                                        ' enum action, the pump counts as special; otherwise it
                                        ' simply controls and its setpoint seeds the output
                                        ' pressures.
                                        If .ControlIfExceeded >= PUMP.WhenControlExceededEnum.TurnOffLine Then
                                            'Since the pump will turn off
                                            SpecialJctsInModel = True
                                            If InitializeOK Then .IsPumpControlling = False 'Will  be reset every timestep
                                        Else    'Let the pump just control
                                            If SetPressureTemperature Then
                                                ' Both stagnation and static pressure start at the
                                                ' first control pressure entry.
                                                JctObj(JctIndex).OutputPressureStag = .PumpControlPressure(0)
                                                JctObj(JctIndex).OutputPressureStatic = .PumpControlPressure(0)
                                            End If
                                        End If
                                    ElseIf .IsControlFlowPump Then
                                        ' ControlType 2 uses PumpControlFlow directly. ControlType
                                        ' 1 converts the compressor's volumetric control flow to
                                        ' mass flow using the static density of entry 1. Other
                                        ' control types leave the flow as set earlier.
                                        If .ControlType = 2 Then
                                            JctObj(JctIndex).FlowJct = .PumpControlFlow
                                        ElseIf .ControlType = 1 Then
                                            If .OutputRhoStatic(1) > 0 Then
                                                JctObj(JctIndex).FlowJct = .OutputRhoStatic(1) * .CompressorControlFlowVol
                                            Else
                                                ' If no positive density is available yet, a fixed
                                                ' factor is used in place of the density.
                                                JctObj(JctIndex).FlowJct = 0.07 * .CompressorControlFlowVol
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    Case JUNCTION.JctTypeEnum.JctTypeReliefValve
                        With JctObj(JctIndex).JReliefValve

                            'Stop Code can automatically shut off pumps etc
                            SpecialJctsInModel = True

                            ' And binds tighter than Or, so this reads: local sensing with crack
                            ' units, or remote sensing with remote high setpoint units. Without
                            ' these, the stored pressures are left as they were.
                            If Not .UseRemoteSensing And UnitsExist(.CrackPressureUnits) Or .UseRemoteSensing And UnitsExist(.RemoteSetpointHighUnits) Then
                                ' All seven pressures are zeroed first, so any value the chosen
                                ' branch does not compute stays 0.
                                .PrCrack = 0
                                .PrCrackLow = 0
                                .PrCrackDiff = 0
                                .PrBlowdown = 0
                                .PrBlowdownDiff = 0
                                .PrOverpressure = 0
                                .PrOverpressureDiff = 0

                                Select Case .CrackPressureType
                                    Case MODEL.CrackPressureTypeEnum.Gage
                                        If .Balanced Then
                                            ' The ambient pressure is taken at the elevation of
                                            ' the junction's first pipe end.
                                            Prs_atmos = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)
                                            'Here I am assuming that the vent end is reference
                                            'to the pipe
                                            If .UseRemoteSensing Then
                                                ' With remote sensing, the setpoint is a height. The
                                                ' head above the remote pipe's elevation is
                                                ' converted to pressure for that pipe, then the
                                                ' ambient pressure at that elevation is added. For
                                                ' example, a setpoint of 120 ft at a pipe elevation
                                                ' of 20 ft converts 100 ft of head.
                                                PipeElevation = PipeObj(PipeIndexFromTag(.RemotePipeNumber)).PipeElevationFeet(.RemoteLocationType)
                                                Pr_exit = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeElevation, 0)
                                                .PrCrack = HToP(PipeIndexFromTag(.RemotePipeNumber), G, True, False) * (Convert_To_Feet(.RemoteSetpointHighUnits) * .RemoteSetpointHigh - PipeElevation) + Pr_exit
                                                ' The low crack pressure is computed the same way
                                                ' from the low setpoint, and only with surge
                                                ' anticipation.
                                                If .UseSurgeAnticipation Then
                                                    .PrCrackLow = HToP(PipeIndexFromTag(.RemotePipeNumber), G, True, False) * (Convert_To_Feet(.RemoteSetpointLowUnits) * .RemoteSetpointLow - PipeElevation) + Pr_exit
                                                Else
                                                    .PrCrackLow = 0
                                                End If
                                            Else
                                                'Here I am assuming that the vent end is reference
                                                'to the pipe
                                                .PrCrack = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * (Convert_To_Feet(.CrackPressureUnits) * .CrackPressure - JctObj(JctIndex).JctElevation(1)) + Prs_atmos
                                            End If

                                            ' A balanced valve uses a single level, so blowdown
                                            ' and overpressure equal the crack pressure and
                                            ' inherit its units.
                                            .PrBlowdown = .PrCrack
                                            .BlowdownPressureUnits = .CrackPressureUnits
                                            .PrOverpressure = .PrCrack
                                            .OverPressureUnits = .CrackPressureUnits
                                        Else    'Not balanced
                                            ' An unbalanced gage valve stores a differential: the
                                            ' head converted to pressure with no elevation offset
                                            ' and no ambient term.
                                            .PrCrackDiff = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * .CrackPressure * Convert_To_Feet(.CrackPressureUnits)
                                            .PrBlowdownDiff = .PrCrackDiff
                                            .BlowdownPressureUnits = .CrackPressureUnits
                                            .PrOverpressureDiff = .PrCrackDiff
                                            .OverPressureUnits = .CrackPressureUnits
                                        End If
                                    Case MODEL.CrackPressureTypeEnum.Absolute
                                        Prs_atmos = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)
                                        If .Balanced Then
                                            If .UseRemoteSensing Then
                                                ' Absolute remote setpoints are plain pressures
                                                ' converted to psia, with no head or elevation
                                                ' terms.
                                                .PrCrack = ConvertPressure(.RemoteSetpointHigh, .RemoteSetpointHighUnits, "psia", -1)
                                                If .UseSurgeAnticipation Then
                                                    .PrCrackLow = ConvertPressure(.RemoteSetpointLow, .RemoteSetpointLowUnits, "psia", -1)
                                                Else
                                                    .PrCrackLow = 0
                                                End If
                                            Else
                                                .PrCrack = ConvertPressure(.CrackPressure, .CrackPressureUnits, "psia", -1)
                                            End If

                                            .PrBlowdown = .PrCrack
                                            .BlowdownPressureUnits = .CrackPressureUnits
                                            .PrOverpressure = .PrCrack
                                            .OverPressureUnits = .CrackPressureUnits

                                        Else
                                            ' An unbalanced absolute valve stores its crack
                                            ' pressure as a differential in psid, which blowdown
                                            ' and overpressure reuse.
                                            .PrCrackDiff = ConvertPressure(.CrackPressure, .CrackPressureUnits, "psid", -1)
                                            .PrBlowdownDiff = .PrCrackDiff
                                            .BlowdownPressureUnits = .CrackPressureUnits
                                            .PrOverpressureDiff = .PrCrackDiff
                                            .OverPressureUnits = .CrackPressureUnits
                                        End If
                                End Select
                                'Now set back pressure when set
                            End If
                            If UnitsExist(.BackPressureUnits) Then
                                ' Only the absolute type sets P_Exit from the back pressure; the
                                ' gage type leaves P_Exit as it was.
                                Select Case .CrackPressureType
                                    Case MODEL.CrackPressureTypeEnum.Gage
                                    Case MODEL.CrackPressureTypeEnum.Absolute
                                        P_Exit(JctIndex) = ConvertPressure(.BackPressure, .BackPressureUnits, "", -1)
                                End Select
                                ' This write is not gated by SetPressureTemperature. A relief-type
                                ' valve that is closed, or whose solver condition is BackPressure,
                                ' takes P_Exit as its stagnation pressure.
                                If .ValveType = VALVETYPE.Relief AndAlso (JctObj(JctIndex).SpecialConditionSolver = SPECIALTYPE.BackPressure Or .ValveState = RELIEFVALVESTATE.Closed) Then
                                    JctObj(JctIndex).OutputPressureStag = P_Exit(JctIndex)
                                End If
                            End If
                        End With
                    Case JUNCTION.JctTypeEnum.JctTypeTank
                        With JctObj(JctIndex).JTank
                            ' A tank surface pressure converted to psia seeds both pressures, in
                            ' the same way as a known-pressure junction.
                            If SetPressureTemperature Then
                                JctObj(JctIndex).OutputPressureStag = ConvertPressure(.SurfacePressure, .SurfacePressureUnits, "psia", -1)
                                JctObj(JctIndex).OutputPressureStatic = JctObj(JctIndex).OutputPressureStag
                            End If
                            ' The tank temperature, clamped, is written only to the outputs, not
                            ' to Temperature_InFlowPipe as with known-pressure junctions.
                            If IsHeatTransferModeled() And SetPressureTemperature Then
                                JctObj(JctIndex).OutputTemperatureStag = ConvertTemperature(.Temperature, .TemperatureUnits, "")
                                JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(JctObj(JctIndex).OutputTemperatureStag)
                                JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                            End If
                            ' As with known-pressure junctions, -1 flags this tank for special
                            ' balance concentration.
                            If .BalanceConcentration = -1 Then
                                SpecialBalanceConcentration(JctIndex) = True
                            End If
                            ' Here fluid setup runs after the pressure, temperature and balance
                            ' flag have been set.
                            ChempakSetupJctFluid(JctIndex, .FluidName)
                        End With
                    Case JUNCTION.JctTypeEnum.ValveNoLoss_NotUsed
                    Case JUNCTION.JctTypeEnum.JctTypeSpray
                        'Set the pressure to printing environment
                        'Notice that here we are assuming that the pressure drop to the end
                        'of the spray nozzle is unity.  In the event that the pressure is known
                        'at the end of the spray nozzle, delta P for the spray nozzle is
                        'setup in the input junction data.  Therefore, this function returns zero for the
                        ' loss coefficient.
                        With JctObj(JctIndex).JSpray
                            ' An absolute exit pressure is converted to solver units; the gage
                            ' type keeps the existing P_Exit; missing units set it to 0.
                            If UnitsExist(.ExitPressureUnits) Then
                                Select Case .ExitPressureType
                                    Case MODEL.CrackPressureTypeEnum.Gage
                                    Case MODEL.CrackPressureTypeEnum.Absolute
                                        P_Exit(JctIndex) = ConvertPressure(.ExitPressure, .ExitPressureUnits, "", -1)
                                End Select
                            Else
                                P_Exit(JctIndex) = 0
                            End If
                            ' The exit temperature is converted and clamped, then used for both
                            ' stagnation and static values.
                            If IsHeatTransferModeled() And SetPressureTemperature Then
                                JctObj(JctIndex).OutputTemperatureStag = ConvertTemperature(.ExitTemperature, .ExitTemperatureUnits, "")
                                JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(JctObj(JctIndex).OutputTemperatureStag)
                                JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                            End If
                            If SetPressureTemperature Then
                                ' The spray's output pressures come from P_Exit, so with missing
                                ' units and the flag set they become 0.
                                JctObj(JctIndex).OutputPressureStag = P_Exit(JctIndex)
                                JctObj(JctIndex).OutputPressureStatic = JctObj(JctIndex).OutputPressureStag
                            End If

                        End With

                    Case JUNCTION.JctTypeEnum.TwoWayValve
                    Case JUNCTION.JctTypeEnum.JctType45Available
                    Case JUNCTION.JctTypeEnum.ValveOrificeJct_NotUsed
                    Case JUNCTION.JctTypeEnum.JctTypeValve
                        'Assume loss coefficients take care of everything
                        'Except for Isothermal Corrections
                        With JctObj(JctIndex).JValve
                            ' Back conditions apply only when the valve is an exit type; the
                            ' temperature also needs heat transfer to be modeled.
                            If IsHeatTransferModeled() And Is_Exit_Type(JctIndex) And SetPressureTemperature Then
                                JctObj(JctIndex).OutputTemperatureStag = ConvertTemperature(.BackTemperature, .BackTemperatureUnits, "")
                                JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(JctObj(JctIndex).OutputTemperatureStag)
                                JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                            End If
                            If Is_Exit_Type(JctIndex) And SetPressureTemperature Then
                                ' The back pressure is converted to psia and copied to static
                                ' pressure, independent of whether heat transfer is modeled.
                                JctObj(JctIndex).OutputPressureStag = ConvertPressure(.BackPressure, .BackPressureUnits, "psia", -1)
                                JctObj(JctIndex).OutputPressureStatic = JctObj(JctIndex).OutputPressureStag
                            End If
                        End With
                    Case JUNCTION.JctTypeEnum.JctTypeLump
                    Case JUNCTION.JctTypeEnum.JctTypeZeroDP
                        'No flow specific settings
                    Case JUNCTION.JctTypeEnum.JctType47Available
                End Select
                'All open or closed junctions have no flow
                If JctObj(JctIndex).ModelStatus = PipeComp.junctionModelStatusEnum.closedStatus Then
                    JctObj(JctIndex).FlowJct = 0
                ElseIf JctObj(JctIndex).ModelStatus = PipeComp.junctionModelStatusEnum.openedStatus Or JctObj(JctIndex).ModelStatus = PipeComp.junctionModelStatusEnum.FullyOpenStatus Then
                    JctObj(JctIndex).FlowJct = 0
                End If

            End With
        Next JctIndex
    End Sub

#End Region

End Module
