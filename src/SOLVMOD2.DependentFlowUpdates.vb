' Adjusts a gas-network solver's state in place through the shared JctObj, PipeObj and
' SolverLegObj arrays. It resets valve CdA and loss factors from pressure ratios and recomputes
' compressor efficiency and power. It re-derives leg flows for some compressors and control
' valves, and fills dependent and dependent-choked legs from junction mass balances in repeated
' passes until nothing changes. It refreshes each junction's dynamic-mixture flag and computes
' heat exchanger outlet states. Values written by one routine, such as leg flows, choke statuses
' and JctConstant, are what the other routines and later solver passes read.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module SOLVMOD2

    ''' <summary>
    ''' For type 8 junctions whose JValve has SpecialLossType set and LossType 0, fits CdA from the
    ''' valve's current pressure ratio and loss polynomial. It then recomputes the junction's
    ''' orifice K factor into JctConstant(Jct, 0) and relaxes the choke status of the leg feeding
    ''' the valve.
    ''' </summary>
    Public Sub UpdateSpecialValveLosses()

        Dim K As Short
        ' Despite its name, this holds the stagnation pressure ratio across the valve, not an
        ' iteration count.
        Dim MaxIters As Double
        Dim Pin1 As Double
        Dim CdAValue As Double
        Dim Jct As Short
        Dim InPipe As Short
        Dim OutPipe As Short
        ' Five polynomial coefficients, indices 0 through 4, copied from CurveFitConstant.
        Dim Coeffs(4) As Single
        Dim JctLeg As Short
        Dim ThermRg As Double
        Dim ZFactor As Double
        Dim Gamma As Double

        ' SpecialValveCurve is a module-wide switch, so no junction is touched when it is off.
        If Not SpecialValveCurve Then Exit Sub

        For Jct = 1 To MaxJctIndex
            ' Make special valve loss adjustments for valves with a special loss curve
            With JctObj(Jct)
                If .JctType = 8 Then
                    InPipe = .PipeIndex(1)
                    If .JValve.SpecialLossType And (.JValve.LossType = 0) Then
                        ' The downstream pressure is the junction's own stagnation pressure when
                        ' it is an exit, else the stagnation pressure at end 1 of the outlet pipe.
                        If Is_Exit_Type(Jct) Then
                            Pin1 = .OutputPressureStag
                        Else
                            OutPipe = .PipeIndex(2)
                            Pin1 = PipeObj(OutPipe).OutputPressureStag(1)
                        End If

                        With PipeObj(InPipe)
                            ' Upstream pressure is taken at end 2 of the inlet pipe, along with
                            ' its gas properties at that end. Example: 150 over 100 gives a ratio
                            ' of 1.5.
                            MaxIters = .OutputPressureStag(2) / Pin1
                            ThermRg = .OutputRg(2)
                            ZFactor = .OutputZ(2)
                            Gamma = .OutputGamma(2)
                        End With

                        ' A ratio of 1 or less gives no forward driving pressure, so CdA goes to 0
                        ' rather than solving the polynomial.
                        If MaxIters > 1.0# Then
                            'check if the valve is inlet limited.
                            For K = 0 To 4
                                'get coefficients of special loss polynomial
                                Coeffs(K) = .JValve.CurveFitConstant(K)
                            Next K

                            'solve for best cd*A to match loss curve and pressure ratio
                            CdAValue = FindPolynomialRoot(Coeffs, MaxIters)

                            ' The root is divided by the pressure ratio and by MachFunction at
                            ' Mach 1 with the inlet properties, and Abs keeps the stored CdA
                            ' non-negative.
                            .CdASolverSet(System.Math.Abs((CdAValue / MaxIters) / MachFunction(1.0#, Gamma, ZFactor, ThermRg)))
                        Else
                            'set CdA to 0 since this is not a feasible condition.
                            .CdASolverSet(0.0#)
                        End If
                        ' Runs in both branches, so the K factor is rebuilt from whatever CdA was
                        ' just set, using the inlet pipe's current flow.
                        JctConstant(Jct, 0) = FindKFactorOrifice(Jct, PipeObj(InPipe).OutputFlowPipe, InPipe)

                        'reset the choke status of the leg feeding the valve
                        If Is_Exit_Type(Jct) Then
                            ' An exit valve's feeding leg is the first leg at the junction;
                            ' otherwise it is the leg that contains the junction.
                            JctLeg = .LegsAtJct(1)
                        Else
                            JctLeg = .JctInWhichLeg
                        End If
                        ' A zero leg index means no leg is recorded, so no choke status is
                        ' changed.
                        If JctLeg > 0 Then
                            ' Relies on ChokeParams being ordered: any status at or above
                            ' CHOKED_NATURAL drops back to CHOKED_REGULAR, so the leg's choke is
                            ' re-decided against the new CdA.
                            If SolverLegObj(JctLeg).ChokeStatus >= ChokeParams.CHOKED_NATURAL Then
                                SolverLegObj(JctLeg).ChokeStatus = ChokeParams.CHOKED_REGULAR
                            End If
                        End If
                    End If
                End If
            End With
        Next Jct

    End Sub

    ''' <summary>
    ''' Computes the compressor's ideal power and sets EfficiencyDecimal and PowerBtups. Either the
    ''' efficiency or the power comes from the current config's curve. Otherwise the nominal
    ''' efficiency or the stored value is used, depending on ThermalEffType and PumpType.
    ''' </summary>
    Public Sub UpdateCompressorEfficiency(ByRef jct As Integer)
        Dim PumpSpeed As Single
        Dim MassFlowRate As Double
        Dim Density As Single
        Dim iPipe, iLeg As Integer
        Dim iJctObj As CJctPump


        ' Reads and writes go through iJctObj, while the power and speed helpers take the junction
        ' index.
        iJctObj = JctObj(jct).JPump
        iPipe = JctObj(jct).PipeIndex(1)

        ' Computed first because both the curve-power branch and the final power line divide or
        ' are divided by it.
        iJctObj.IdealPower = CalcCompressorIdealPower(jct, True, 0.0#)
        PumpSpeed = GetPumpSpeed(jct, False)

        With iJctObj
            ' Only ThermalEffType 2 recomputes efficiency; other types keep the EfficiencyDecimal
            ' already stored and only get clamped and turned into power below.
            If .ThermalEffType = 2 Then
                If .PumpType = 0 Then
                    iLeg = PipeObj(iPipe).PipeInWhichLeg
                    ' Static density at end 2 of the inlet pipe; a non-positive value is replaced
                    ' by one from pressure and temperature so the volume-flow division below has a
                    ' positive divisor.
                    Density = PipeObj(iPipe).OutputRhoStatic(2)
                    If Density <= 0 Then
                        Density = DensityFromPT(iPipe, 2)
                    End If
                    ' With FlowType 1 the curve is entered with mass flow; otherwise MassFlowRate
                    ' actually holds a volume flow, the leg mass flow divided by density, in the
                    ' curve's units.
                    If .FlowType = 1 Then
                        MassFlowRate = SolverLegObj(iLeg).FlowLeg * Convert_from_lbm_s(.FlowUnits)
                    Else
                        MassFlowRate = SolverLegObj(iLeg).FlowLeg / Density * Convert_From_CFS(.FlowUnits)
                    End If
                    ' Flow is divided by speed here and curve power multiplied by speed cubed
                    ' below, which is affinity-law scaling to the curve's reference speed. A speed
                    ' of 0 skips the division.
                    If PumpSpeed > 0.0# Then
                        MassFlowRate = MassFlowRate / PumpSpeed
                    End If
                    ' The curve describes one pump, so the leg flow is split evenly across the
                    ' parallel pumps.
                    MassFlowRate = MassFlowRate / .NumberParallelPumps
                    If .PowerType = 0 Then
                        ' The efficiency curve returns a percent; 80 becomes 0.8.
                        .EfficiencyDecimal = .CalcEfficiency(.CurrentConfig, MassFlowRate, Density, False, False, True) / 100.0#
                    Else
                        .PowerBtups = .CalcPower(.CurrentConfig, MassFlowRate, Density) * Convert_To_Btu_p_s(.PowerUnits)
                        ' Example: a speed of 0.9 scales the curve power by 0.729.
                        .PowerBtups = .PowerBtups * PumpSpeed ^ 3
                        ' A non-positive curve power cannot give a ratio, so efficiency falls back
                        ' to 1.
                        If .PowerBtups > 0 Then
                            .EfficiencyDecimal = .IdealPower / .PowerBtups
                        Else
                            .EfficiencyDecimal = 1.0#
                        End If
                    End If
                Else
                    .EfficiencyDecimal = .NominalEfficiencyDecimal
                End If
            End If

            ' Zero or above-one efficiencies are treated as 1, which also keeps the division below
            ' from being by zero.
            If .EfficiencyDecimal = 0.0# Or .EfficiencyDecimal > 1.0# Then .EfficiencyDecimal = 1.0#
            ' The empty branch is the curve-power case, where PowerBtups already came from the
            ' curve. Every other case derives power as ideal over efficiency, for example 80 over
            ' 0.8 gives 100.
            If .ThermalEffType = 2 And .PumpType = 0 And .PowerType = 1 Then
            Else
                .PowerBtups = .IdealPower / .EfficiencyDecimal
            End If

        End With
    End Sub

    ''' <summary>
    ''' For type 17 junctions with PumpType 1, or ControlType 1 while PumpCtrlState is 4, and for
    ''' type 9 junctions with ValveType 2, ControlType 0 and SpecialConditionSolver 0, sets both
    ''' adjoining legs to the flow FindKnownFlowInLeg returns and copies it to their pipes.
    ''' ChangedLegFlows reports whether any leg was set.
    ''' </summary>
    Public Sub UpdateCompressorAndControlValveVolFlows(ByRef ChangedLegFlows As Boolean)

        Dim Jct As Integer
        Dim FirstLeg As Integer
        Dim LastLeg As Integer
        Dim LegWasUpdated As Boolean

        ' Cleared first so the caller sees only changes made in this pass.
        ChangedLegFlows = False
        For Jct = 1 To MaxJctIndex
            With JctObj(Jct)
                LegWasUpdated = False
                Select Case .JctType
                    Case 17
                        If .JPump.PumpType = 1 Or (.JPump.ControlType = 1 And PumpCtrlState(Jct) = 4) Then
                            LegWasUpdated = True
                        End If
                    Case 9
                        If .JControlValve.ValveType = 2 And .JControlValve.ControlType = 0 And .SpecialConditionSolver = 0 Then
                            LegWasUpdated = True
                        End If
                End Select
                'now update leg flow for compressor or control valve that is variable
                If LegWasUpdated Then
                    ' LegsAtJct(1) and (2) are the legs on either side; an index of 0 means no leg
                    ' on that side and it is skipped.
                    FirstLeg = .LegsAtJct(1)
                    LastLeg = .LegsAtJct(2)
                    If FirstLeg > 0 Then
                        SolverLegObj(FirstLeg).FlowLeg = FindKnownFlowInLeg(FirstLeg)
                        TransferLegFlowToPipe(FirstLeg)
                    End If
                    If LastLeg > 0 Then
                        SolverLegObj(LastLeg).FlowLeg = FindKnownFlowInLeg(LastLeg)
                        TransferLegFlowToPipe(LastLeg)
                    End If
                    If FirstLeg > 0 Or LastLeg > 0 Then ChangedLegFlows = True
                End If
            End With
        Next Jct

    End Sub

    ''' <summary>
    ''' Gives variable legs that meet choked variable neighbours at a junction without known
    ''' pressure the flow that closes the mass balance there, and marks them CHOKE_DEPENDENT.
    ''' Sonic-flow clamps are applied, and the passes repeat until no status changes and no flow
    ''' moves by more than a relative 1e-5.
    ''' </summary>
    Public Sub UpdateDependentChokedFlows()

        ' First supports choked design case for dependent legs that are downstream of PMCRV relief valves.
        ' Second prevents accu-dyn case from being undersolved

        Dim UnderSolved As Integer
        Dim FlowLeg As Double
        Dim Lower() As Double
        Dim Upper() As Double
        Dim Choked As Boolean
        Dim KnownLeg As Integer
        Dim jct As Integer
        Dim PreviouslyChoked As Boolean
        Dim Guess As Double
        Dim AnchorX As Double
        Dim LegCounter As Integer
        Dim LegWasSupplySide As Boolean
        Dim LegNo As Integer
        Dim OtherLeg As Integer
        ' Here LegChecked holds each leg's flow on entry, which the choke test below compares
        ' against to see whether flow grew.
        Dim LegChecked() As Double
        Dim StartingChoke() As Integer
        Dim ExcessFlow As Single
        Dim ChokedLegCounter As Integer
        Dim PreviouslyThisChokeStat As Integer

        ' Arrays run from 0 to NumSolverLegObjs; index 0 is never used because legs are numbered
        ' from 1.
        ReDim LegChecked(NumSolverLegObjs)
        ReDim StartingChoke(NumSolverLegObjs)
        ReDim Upper(NumSolverLegObjs)
        ReDim Lower(NumSolverLegObjs)

        For LegCounter = 1 To NumSolverLegObjs
            LegChecked(LegCounter) = SolverLegObj(LegCounter).FlowLeg
            ' Clamps start effectively unbounded and are only tightened when a leg is found to
            ' reach sonic flow, so earlier passes constrain later ones.
            Upper(LegCounter) = 1.0E+30
            Lower(LegCounter) = -1.0E+30
            StartingChoke(LegCounter) = SolverLegObj(LegCounter).ChokeStatus
        Next LegCounter

        'unchoke the dependent legs before the iteration
        For LegCounter = 1 To NumSolverLegObjs
            ' Dependent chokes from a previous call are cleared so each one is re-derived from the
            ' current neighbours.
            If SolverLegObj(LegCounter).ChokeStatus = ChokeParams.CHOKE_DEPENDENT Then
                SolverLegObj(LegCounter).ChokeStatus = ChokeParams.UNCHOKED
            End If
        Next LegCounter

        UnderSolved = -1
        ' UnderSolved is -1 (True) whenever a pass changed a status or left a flow mismatch,
        ' forcing another full pass over all legs.
        Do While UnderSolved <> 0
            UnderSolved = 0
            For LegCounter = 1 To NumSolverLegObjs
                With SolverLegObj(LegCounter)
                    If .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                        Choked = False
                        LegWasSupplySide = False
                        Dim FlowLimit As Single = 0.0!
                        For KnownLeg = 1 To 2
                            ' Only ends without a known pressure are balanced; a known-pressure
                            ' end sets flow through the pressure solution instead.
                            If Not IsKnownPressureAtEndOfLeg(LegCounter, KnownLeg) Then
                                jct = SolverLegObj(LegCounter).JctIndexAtEndPoint(KnownLeg)
                                ChokedLegCounter = 0
                                ' The balance starts from the junction's external flow: FlowJct
                                ' for types 1 and 26, or the negated spray outflow when a spray or
                                ' type 3 relief valve is open; otherwise 0.
                                If (JctObj(jct).JctType = 1 Or JctObj(jct).JctType = 26) And JctObj(jct).FlowJct <> 0.0# Then
                                    FlowLeg = JctObj(jct).FlowJct
                                ElseIf JctObj(jct).JctType = 16 And SprayTypeJctIsOpen(jct) Then
                                    FlowLeg = -JctObj(jct).JSpray.FlowOut
                                ElseIf ReliefValveType(jct) = 3 And SprayTypeJctIsOpen(jct) Then
                                    FlowLeg = -JctObj(jct).JReliefValve.MDotSpray
                                Else
                                    FlowLeg = 0.0#
                                End If

                                ' Adds every other leg's flow signed by its direction at the
                                ' junction. Any leg that is neither a qualifying independent leg
                                ' nor a choked variable leg leaves the balance unknown, so the
                                ' counter is zeroed and the end is abandoned.
                                For LegNo = 1 To JctObj(jct).NumLegsAtJct
                                    OtherLeg = JctObj(jct).LegsAtJct(LegNo)
                                    If LegCounter <> OtherLeg Then
                                        ' Independent legs add flow but do not count; at least one
                                        ' choked variable neighbour must be present for the end to
                                        ' drive this leg.
                                        If SolverLegObj(OtherLeg).LegType >= CLegObject.legtypeEnum.legtypeIndependent And ((Not JctIsPRV(jct)) And (Not JctIsPSV(jct)) And PumpCtrlState(jct) <= 4) Then
                                            FlowLeg = FlowLeg + SolverLegObj(OtherLeg).FlowLeg * System.Math.Sign(JctObj(jct).LegsAtJctSigned(LegNo))
                                        ElseIf SolverLegObj(OtherLeg).LegType = CLegObject.legtypeEnum.legtypeVariable And (SolverLegObj(OtherLeg).ChokeStatus >= ChokeParams.CHOKED_REGULAR) Then
                                            ChokedLegCounter = ChokedLegCounter + 1
                                            FlowLeg = FlowLeg + SolverLegObj(OtherLeg).FlowLeg * System.Math.Sign(JctObj(jct).LegsAtJctSigned(LegNo))
                                        Else
                                            ChokedLegCounter = 0
                                            Exit For
                                        End If
                                    End If
                                Next LegNo
                                ' Legs already choked at inlet pressure or above keep their own
                                ' choke and are not overwritten.
                                If ChokedLegCounter > 0 And SolverLegObj(LegCounter).ChokeStatus < ChokeParams.CHOKE_INLET_PRESSURE Then
                                    If SolverLegObj(LegCounter).ChokeStatus = ChokeParams.UNCHOKED Then
                                        SolverLegObj(LegCounter).ChokeStatus = ChokeParams.CHOKE_DEPENDENT
                                        UnderSolved = -1
                                    End If
                                    ' At end 1 the balance result is the leg flow directly; at end
                                    ' 2 it is negated because the leg's positive direction points
                                    ' into that junction.
                                    Select Case KnownLeg
                                        Case 1
                                            ' iteration result is a supply leg.  Check to see if it is
                                            ' exceeding the mdot choked clamp.
                                            ' If it exceeds the clamp, then set the mdot equal
                                            ' to the clamp.
                                            If FlowLeg > Upper(LegCounter) Then FlowLeg = Upper(LegCounter)
                                            If FlowLeg < Lower(LegCounter) Then FlowLeg = Lower(LegCounter)
                                            .FlowLeg = FlowLeg
                                            ' Remembered so a balance also found at end 2 can be
                                            ' averaged with it.
                                            FlowLimit = FlowLeg
                                            Choked = True
                                        Case 2
                                            ' iteration result is a discharge leg.  Check to see if it is
                                            ' exceeding the mdot choked clamp.
                                            ' If it exceeds the clamp, then set the mdot equal
                                            ' to the clamp.
                                            FlowLeg = -FlowLeg
                                            ' When both ends balance, the two estimates are
                                            ' averaged; 10 from end 1 and 12 from end 2 give 11
                                            ' before clamping.
                                            If Choked Then FlowLeg = 0.5 * (FlowLimit + FlowLeg)
                                            If FlowLeg > Upper(LegCounter) Then FlowLeg = Upper(LegCounter)
                                            If FlowLeg < Lower(LegCounter) Then FlowLeg = Lower(LegCounter)
                                            .FlowLeg = FlowLeg
                                            LegWasSupplySide = True
                                    End Select
                                ElseIf Choked Then
                                    ' Keeps FlowLeg equal to the stored leg flow so the mismatch
                                    ' ratio below starts from the end 1 result.
                                    FlowLeg = FlowLimit
                                End If
                            End If
                        Next KnownLeg
                        If Choked Or LegWasSupplySide Then
                            ' And binds tighter than Or, so this is (dependent with positive flow
                            ' above its entry value) or (negative flow below its entry value), and
                            ' then strictly inside both clamps. Flows that have not grown in
                            ' magnitude skip the sonic check.
                            If (.ChokeStatus = ChokeParams.CHOKE_DEPENDENT And (.FlowLeg > 0.0# And .FlowLeg > LegChecked(LegCounter)) Or .FlowLeg < 0.0# And .FlowLeg < LegChecked(LegCounter)) AndAlso (.FlowLeg < Upper(LegCounter) And .FlowLeg > Lower(LegCounter)) Then
                                ' Checks the leg at its new flow against SONIC_MACH_NUMBER; a
                                ' choked result sets a clamp on that side of zero so later passes
                                ' cannot exceed the sonic flow.
                                LegCalcKnownMdot(LegCounter, .FlowLeg, Guess, PreviouslyChoked, 0, SONIC_MACH_NUMBER, True)
                                If PreviouslyChoked Then
                                    PreviouslyThisChokeStat = .ChokeStatus
                                    AnchorX = LegCalcKnownDP(LegCounter)
                                    ' For inlet-pressure chokes or higher, the flow itself is
                                    ' pinned to the sonic value derived from LegCalcKnownDP.
                                    If .ChokeStatus >= ChokeParams.CHOKE_INLET_PRESSURE Then .FlowLeg = SONIC_MACH_NUMBER * AnchorX
                                    If AnchorX > 0.0# Then
                                        Upper(LegCounter) = SONIC_MACH_NUMBER * AnchorX
                                    Else
                                        Lower(LegCounter) = SONIC_MACH_NUMBER * AnchorX
                                    End If
                                    ' Keeps the higher of the status before and after the sonic
                                    ' check, so a choke is never downgraded here.
                                    If PreviouslyThisChokeStat >= .ChokeStatus Then .ChokeStatus = PreviouslyThisChokeStat
                                End If
                            End If

                            If .FlowLeg <> 0.0# Then
                                ' Ratio of the balance flow to the stored flow, inverted when
                                ' below 1; 9 against 10 gives 0.9, then 1.111, which exceeds
                                ' 1.00001 and forces another pass. A zero stored flow gives 0 and
                                ' no extra pass.
                                ExcessFlow = System.Math.Abs(FlowLeg / .FlowLeg)
                            Else
                                ExcessFlow = 0.0#
                            End If
                            If ExcessFlow < 1.0# And ExcessFlow <> 0.0# Then ExcessFlow = 1.0# / ExcessFlow
                            If ExcessFlow > 1.00001 Then UnderSolved = -1
                            ' Pipes follow the leg so junction balances in later passes and
                            ' routines see the new flow.
                            TransferLegFlowToPipe(LegCounter)
                        End If
                        ' No end balanced, so a leg marked dependent loses that status and another
                        ' pass is needed.
                        If Not Choked And Not LegWasSupplySide Then
                            If .ChokeStatus = ChokeParams.CHOKE_DEPENDENT Then
                                .ChokeStatus = ChokeParams.UNCHOKED
                                UnderSolved = -1
                            End If
                        End If
                    End If
                End With
            Next LegCounter
        Loop
    End Sub

    ''' <summary>
    ''' Fills direct-dependent legs by copying the flow of the leg across a pressure-controlling
    ''' junction. Indirect-dependent legs get the flow that closes the mass balance at one of their
    ''' end junctions. Each kind repeats passes until nothing new resolves.
    ''' </summary>
    Private Sub UpdateDependentFlows()

        'Set the flows of direct and indirect dependent legs from the known flows
        'of the legs next to them.

        Dim UnderSolved As Short
        Dim FlowLeg As Double
        Dim KnownLeg As Short
        Dim jct As Short
        Dim Sign As Short
        Dim LegCounter As Short
        Dim LegNo As Short
        Dim JctLegNo As Short
        Dim OtherLeg As Short
        ' 0 marks a dependent leg still unresolved; -1 marks a leg resolved or not dependent,
        ' whose flow may be used as known.
        Dim LegChecked() As Short

        ReDim LegChecked(NumSolverLegObjs)
        'Identify dependent legs..
        UnderSolved = 0
        For LegCounter = 1 To NumSolverLegObjs
            If (SolverLegObj(LegCounter).LegType = CLegObject.legtypeEnum.legtypeDependentDirect) Or (SolverLegObj(LegCounter).LegType = CLegObject.legtypeEnum.legtypeDependentIndirect) Then
                LegChecked(LegCounter) = 0
                UnderSolved = -1
            Else
                LegChecked(LegCounter) = -1
            End If

        Next LegCounter

        ' No dependent leg was found, so there is nothing to fill.
        If Not UnderSolved Then Exit Sub

        UnderSolved = -1
        Do While UnderSolved <> 0
            UnderSolved = 0
            For LegCounter = 1 To NumSolverLegObjs
                Dim iLeg As CLegObject = SolverLegObj(LegCounter)
                If iLeg.LegType = CLegObject.legtypeEnum.legtypeDependentDirect And LegChecked(LegCounter) = 0 Then
                    ' The other leg is taken across a PRV at the leg's last junction, a PSV at its
                    ' first, a discharge-pressure-controlled pump at its last, or a
                    ' suction-pressure-controlled pump at its first. Whichever of the junction's
                    ' two legs is not this one is used.
                    If JctIsPRV(iLeg.LastJctIndex) Then
                        OtherLeg = JctObj(iLeg.LastJctIndex).LegsAtJct(1)
                        If OtherLeg = LegCounter Then OtherLeg = JctObj(iLeg.LastJctIndex).LegsAtJct(2)
                    ElseIf JctIsPSV(iLeg.FirstJctIndex) Then
                        OtherLeg = JctObj(iLeg.FirstJctIndex).LegsAtJct(1)
                        If OtherLeg = LegCounter Then OtherLeg = JctObj(iLeg.FirstJctIndex).LegsAtJct(2)
                    ElseIf JctIsControlDischargePressurePump(iLeg.LastJctIndex) Then
                        OtherLeg = JctObj(iLeg.LastJctIndex).LegsAtJct(1)
                        If OtherLeg = LegCounter Then OtherLeg = JctObj(iLeg.LastJctIndex).LegsAtJct(2)
                    ElseIf JctIsControlSuctionPressurePump(iLeg.FirstJctIndex) Then
                        OtherLeg = JctObj(iLeg.FirstJctIndex).LegsAtJct(1)
                        If OtherLeg = LegCounter Then OtherLeg = JctObj(iLeg.FirstJctIndex).LegsAtJct(2)
                    Else
                        OtherLeg = 0
                    End If
                    If (OtherLeg > 0) Then
                        ' Copies only from a leg whose flow is settled, so chains of
                        ' direct-dependent legs resolve one link per pass. Legs that never qualify
                        ' stay at 0 and keep their previous flow.
                        If SolverLegObj(OtherLeg).LegType <> CLegObject.legtypeEnum.legtypeDependentDirect Or (SolverLegObj(OtherLeg).LegType = CLegObject.legtypeEnum.legtypeDependentDirect And LegChecked(OtherLeg) = -1) Then
                            iLeg.FlowLeg = SolverLegObj(OtherLeg).FlowLeg
                            LegChecked(LegCounter) = -1
                            UnderSolved = -1
                        End If
                    End If
                End If
            Next LegCounter
        Loop

        ' Indirect legs are done after all direct ones, so their balances can use the
        ' direct-dependent flows just set.
        UnderSolved = -1
        Do While UnderSolved <> 0
            UnderSolved = 0
            For LegCounter = 1 To NumSolverLegObjs
                Dim iLeg As CLegObject = SolverLegObj(LegCounter)
                If iLeg.LegType = CLegObject.legtypeEnum.legtypeDependentIndirect And LegChecked(LegCounter) = 0 Then
                    For LegNo = 1 To 2
                        jct = iLeg.JctIndexAtEndPoint(LegNo)
                        KnownLeg = -1
                        With JctObj(jct)
                            ' Junction types 16 and 26 with SpecialCondition 0, and types 2 and 4,
                            ' are not used as balance points; the other end is tried instead.
                            If (.JctType = 16) And (.SpecialCondition = 0) Then
                                KnownLeg = 0
                            ElseIf .JctType = 2 Then
                                KnownLeg = 0
                            ElseIf .JctType = 4 Then
                                KnownLeg = 0
                            ElseIf .JctType = 26 And .SpecialCondition = 0 Then
                                KnownLeg = 0
                            End If
                        End With

                        If KnownLeg <> 0 Then
                            ' Only type 1 junctions contribute an external flow to the balance.
                            If JctObj(jct).JctType = 1 And (JctObj(jct).FlowJct <> 0#) Then
                                FlowLeg = JctObj(jct).FlowJct
                            Else
                                FlowLeg = 0.0#
                            End If
                            Sign = 1

                            For JctLegNo = 1 To JctObj(jct).NumLegsAtJct
                                OtherLeg = JctObj(jct).LegsAtJct(JctLegNo)
                                ' This leg's own entry only supplies its direction sign and is not
                                ' summed.
                                If LegCounter = OtherLeg Then
                                    Sign = System.Math.Sign(JctObj(jct).LegsAtJctSigned(JctLegNo))
                                ElseIf LegChecked(OtherLeg) <> 0 Then
                                    Dim condition1 As Boolean = (SolverLegObj(OtherLeg).LegType >= CLegObject.legtypeEnum.legtypeIndependent) And ((SolverLegObj(OtherLeg).LegType <> CLegObject.legtypeEnum.legtypeTopping))
                                    ' The balance is refused at PRV or PSV junctions, when
                                    ' PumpCtrlState exceeds 4, or when a neighbour is below
                                    ' independent type or is a topping leg.
                                    Dim condition2 As Boolean = (Not JctIsPRV(jct)) And (Not JctIsPSV(jct)) And PumpCtrlState(jct) <= 4
                                    If condition1 And condition2 Then
                                        FlowLeg = FlowLeg + SolverLegObj(OtherLeg).FlowLeg * System.Math.Sign(JctObj(jct).LegsAtJctSigned(JctLegNo))
                                    Else
                                        KnownLeg = 0
                                        Exit For
                                    End If
                                Else
                                    KnownLeg = 0
                                    Exit For
                                End If
                            Next JctLegNo

                            If KnownLeg <> 0 Then
                                ' The signed sum must be zero, so own flow times Sign equals minus
                                ' the others' sum. With others summing to 5 and Sign 1, the leg
                                ' gets -5.
                                iLeg.FlowLeg = FlowLeg * -Sign
                                LegChecked(LegCounter) = -1
                                UnderSolved = -1
                                ' The first end that balances sets the flow; the second end is not
                                ' checked for agreement.
                                Exit For
                            End If
                        End If

                    Next LegNo
                End If
            Next LegCounter
        Loop
    End Sub

    ''' <summary>
    ''' Recomputes each junction's IsDynamicMixture flag from JctIsDynamicMixture.
    ''' </summary>
    Public Sub UpdateDynamicMixtureFlags()

        Dim Jct As Integer

        For Jct = 1 To MaxJctIndex
            JctObj(Jct).IsDynamicMixture = JctIsDynamicMixture(Jct)
        Next Jct

    End Sub

    ''' <summary>
    ''' Computes the outlet state of type 15 heat exchangers by the method each HexType selects,
    ''' overwriting the ByRef state arguments with outlet values and storing the heat rate in
    ''' HeatRateSolver. JctIndex 0 processes every junction and loads the inlet state from the
    ''' entering pipe; a specific index uses the state the caller passed.
    ''' </summary>
    Public Sub CalcHeatExchangerConditions_Arrow(ByRef JctIndex As Integer, ByVal Pipe As Integer, ByVal mdot1 As Double, ByRef Po1 As Double, ByRef To1 As Double, ByRef Ho1 As Double, ByRef P1 As Double, ByRef T1 As Double, ByRef M1 As Double, ByRef Z1 As Double, ByRef GAMMA As Double)

        Dim Counter As Integer
        Dim InPipe As Integer
        Dim OutPipe As Integer
        Dim EndPointOutPipe As Integer
        Dim Capacity1 As Single
        Dim CapacityMin As Single
        Dim CapacityRatio As Single
        Dim Effectiveness As Single
        Dim NTU As Single
        Dim iteration As Long
        Dim IterCount As Integer
        Dim QDot As Single
        Dim Terror As Single
        Dim StartJct As Integer
        Dim EndJct As Integer
        Dim Percent As Single
        Dim Density As Double
        Dim VolFlowRate As Double
        Dim Tout As Double
        Dim T2 As Double
        Dim Tprev As Double
        Dim Tavg As Double
        Dim Pavg As Double
        Dim P2 As Double
        Dim Po2 As Double
        Dim To2 As Double
        Dim Ho2 As Double
        Dim M2 As Double
        Dim Z2 As Double
        Dim Gamma2 As Double
        Dim EndPoint1InPipe As Integer
        Dim ThermoRg As Double
        Dim IsothermalZC2 As Single
        Dim NumSections As Integer
        Dim Value As Double
        Dim RawGroupIndex As Integer
        Dim HeatPoint As Integer
        Dim NoneRaw As Boolean

        'if jctindex is zero then calculate all heat exchangers conditions.
        'make fake loop statement if jctindex is zero then loop for all junctions.
        'otherwise perform one loop on specified junction.
        If JctIndex = 0 Then
            StartJct = 1
            EndJct = MaxJctIndex
        Else
            StartJct = JctIndex
            EndJct = JctIndex
        End If

        'if no pipe is given then use the pipe leaving the heat exchanger.
        If Pipe = 0 Then
            ' Recorded before the loop because Pipe itself is reassigned per junction, which would
            ' otherwise stop later junctions from picking their own outlet pipe.
            NoneRaw = True
        Else
            NoneRaw = False
        End If

        ' Convergence tolerance and iteration cap for the effectiveness loop in cases 1 to 6 and
        ' 9.
        Percent = 0.0001
        iteration = 500

        For Counter = StartJct To EndJct
            If JctObj(Counter).JctType = 15 Then
                InPipe = JctObj(Counter).PipeIndex(1)
                OutPipe = JctObj(Counter).PipeIndex(2)

                'if flow through the pipe located in the first location is negative due to
                'backwards loop direction then reverse pipes two and one
                'pipe index one becomes the entering pipe whether or not it is the one specified
                'in the heat exchanger data table
                If PipeObj(InPipe).OutputFlowPipe < 0.0# Then
                    InPipe = JctObj(Counter).PipeIndex(2)
                    OutPipe = JctObj(Counter).PipeIndex(1)
                End If

                ' The end of the inlet pipe that touches this exchanger, used to read its outlet
                ' state.
                EndPoint1InPipe = FindPipeEndpoint(InPipe, Counter)

                'if no pipe is given then use the pipe leaving the heat exchanger.
                If NoneRaw Then Pipe = OutPipe

                'set initial conditions for calculation.
                If JctIndex = 0 Then
                    'set mdot to equal outward flow from pipe InPipe into hex.
                    mdot1 = PipeObj(InPipe).OutputFlowPipe
                    'Ho1 = Ho1 of flow exiting pipe InPipe.
                    Ho1 = PipeObj(InPipe).OutputEnthalpyStag(EndPoint1InPipe)
                    'Po1 = Po1 of flow exiting pipe InPipe.
                    Po1 = PipeObj(InPipe).OutputPressureStag(EndPoint1InPipe)
                    'pressure in exit of the InPipe
                    P1 = PipeObj(InPipe).OutputPressureStatic(EndPoint1InPipe)
                    To1 = PipeObj(InPipe).OutputTemperatureStag(EndPoint1InPipe)
                    'temperature in exit of the InPipe
                    T1 = PipeObj(InPipe).OutputTemperatureStatic(EndPoint1InPipe)
                End If
                ' Special condition 2 leaves the state arguments and HeatRateSolver unchanged.
                If JctObj(Counter).SpecialConditionSolver = 2 Then
                    'skip the heat exchanger in this special condition.
                Else
                    With JctObj(Counter).JHeatExch
                        mdot1 = System.Math.Abs(mdot1)

                        ' Zero flow would divide by zero in the enthalpy updates, so the state
                        ' passes through and HeatRateSolver keeps its old value.
                        If mdot1 = 0.0# Then
                            'do nothing leave variables as is
                        Else
                            'validate heat exchanger input data.
                            If .NumThermalHexSections < 1 Then
                                ' A section count below 1 falls back to the global default from
                                ' the solution data.
                                .NumThermalHexSections = COMPDATA.SolutionData.NumHEXThermSections
                            End If

                            'set number of heat exchanger section iterations.
                            NumSections = 1
                            ' Ho2 keeps the inlet enthalpy so the heat rate can be recovered as
                            ' (outlet minus inlet) times flow in cases 7, 8 and 10.
                            Ho2 = Ho1

                            'modify outlet conditions taking into account heat exchanger type specified.
                            Select Case .HexType
                                Case 0 'I--Q specified
                                    NumSections = .NumThermalHexSections
                                    QDot = .HexHeatRate * .DesignFactorHeatTransfer
                                    ' Example: 100 heat units at a flow of 4 raises enthalpy by
                                    ' 25.
                                    Ho1 = Ho1 + QDot / mdot1
                                    CalcProp_Known_Ho_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)

                                Case 7 'VII--Tstatic2 specified
                                    NumSections = .NumThermalHexSections
                                    T1 = .DischargeTemperatureR
                                    ' The target temperature is limited before properties are
                                    ' solved from it and pressure.
                                    T1 = TemperatureLimit(T1)
                                    CalcProp_Known_T_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
                                    QDot = (Ho1 - Ho2) * mdot1

                                Case 8 'VIII--Tstag2 specified
                                    NumSections = .NumThermalHexSections
                                    To1 = .DischargeTemperatureR
                                    To1 = TemperatureLimit(To1)
                                    CalcProp_Known_To_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
                                    QDot = (Ho1 - Ho2) * mdot1

                                Case 10 'X--Tstag var heat
                                    NumSections = .NumThermalHexSections
                                    To1 = To1 + (.TemperatureRiseR) * .DesignFactorHeatTransfer
                                    'If you know the rise, make sure you don't go past a limit.
                                    To1 = TemperatureLimit(To1)
                                    CalcProp_Known_To_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
                                    QDot = (Ho1 - Ho2) * mdot1

                                Case 11 'XI--H rise specified
                                    NumSections = .NumThermalHexSections
                                    Ho1 = Ho1 + .EnthalpyRise * .DesignFactorHeatTransfer
                                    CalcProp_Known_Ho_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
                                    QDot = (.EnthalpyRise * mdot1 * .DesignFactorHeatTransfer)

                                Case 12 'XII--XQ tables
                                    NumSections = .NumThermalHexSections

                                    ' Type 0 tables are read with volume flow at the inlet pipe's
                                    ' end density; type 1 tables with mass flow.
                                    If .HeatRateFlowType = 0 Then
                                        'for rev 6.0 we need to use a static temperature
                                        'for volume flow. make sure that you check to see if
                                        ' the temperature at the end of the pipe has been updated
                                        'yet.
                                        Density = DensityFromPT(InPipe, EndPoint1InPipe)
                                        VolFlowRate = mdot1 / Density
                                        Value = VolFlowRate
                                    ElseIf .HeatRateFlowType = 1 Then
                                        Value = mdot1
                                    End If

                                    If .HeatRateCurveFitType = 1 Then
                                        QDot = 0.0#
                                        ' Polynomial in the flow value with
                                        ' NumHeatRateCurveFitConsts terms, constant first.
                                        For HeatPoint = 0 To .NumHeatRateCurveFitConsts - 1
                                            QDot = QDot + .HeatRateCurveFitConstantSolver(HeatPoint) * CDbl(Value) ^ HeatPoint
                                        Next
                                    ElseIf .HeatRateCurveFitType = 2 Then
                                        RawGroupIndex = COMPDATA.RawDataManager.GetDataSetIndex(.HeatRateRawDataFileName)
                                        'call raw data interpolation and clamping routine
                                        If RawGroupIndex > 0 Then
                                            With COMPDATA.RawDataManager(RawGroupIndex)
                                                QDot = .GetInterpolatedValueSolverUnits(CSng(Value), 1, True, 0, False, False, False)
                                            End With
                                        End If
                                    End If

                                    ' The design factor is applied once here to both table forms
                                    ' before the enthalpy rise.
                                    QDot = QDot * .DesignFactorHeatTransfer

                                    Ho1 = Ho1 + QDot / mdot1
                                    CalcProp_Known_Ho_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)

                                Case 1, 2, 3, 4, 5, 6, 9 'II through VI, IX
                                    'iterate on the outlet temperature using the heat exchanger effectiveness.
                                    Tout = T1
                                    IterCount = 0
                                    Terror = 1.0E+10
                                    T2 = T1
                                    P2 = P1
                                    EndPointOutPipe = FindPipeEndpoint(OutPipe, Counter)
                                    Po2 = PipeObj(OutPipe).OutputPressureStag(EndPointOutPipe)

                                    ' Iterates outlet temperature because specific heat depends on
                                    ' the average of inlet and outlet conditions, which move as
                                    ' the heat rate changes.
                                    Do While Not (Terror < Percent Or IterCount > iteration)
                                        IterCount = IterCount + 1

                                        Tprev = Tout
                                        Tavg = Avg_D(T1, T2)
                                        Pavg = Avg_D(P1, P2)
                                        Capacity1 = mdot1 * CP_Arrow(Pipe, Tavg, Pavg)
                                        ' A property error ends the whole routine at once, with
                                        ' the state arguments as left so far.
                                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                                        If Capacity1 < .HexCSecond Then
                                            CapacityMin = Capacity1
                                        Else
                                            CapacityMin = .HexCSecond
                                        End If
                                        ' The smaller capacity of the two streams sets NTU, with
                                        ' HexU divided by 3600.
                                        NTU = .HexU / 3600.0# * .HexArea / CapacityMin
                                        Effectiveness = CalcHexEffectiveness(.HexType, NTU, Capacity1, .HexCSecond, CapacityRatio, CapacityMin)
                                        ' The heat rate is positive when the second stream's inlet
                                        ' temperature exceeds this stream's inlet stagnation
                                        ' temperature.
                                        QDot = Effectiveness * CapacityMin * (.HexInletTemp - To1) * .DesignFactorHeatTransfer
                                        Ho2 = Ho1 + QDot / mdot1

                                        Call CalcProp_Known_Ho_Po(Pipe, mdot1, Po2, To2, Ho2, P2, T2, M2, Z2, Gamma2)

                                        T2 = TemperatureLimit(T2)
                                        Tout = T2

                                        If COMPDATA.SolutionData.TemperatureEnthalpyType = 1 Then
                                            ' With TemperatureEnthalpyType 1 the change is
                                            ' relative: 500 to 500.03 gives 6e-5, below 1e-4, so
                                            ' the loop stops. Otherwise the absolute change is
                                            ' used.
                                            If Tout <> 0.0# Then
                                                Terror = Math.Abs((Tout - Tprev) / Tout)
                                            Else
                                                Terror = Math.Abs(Tout - Tprev)
                                            End If
                                        Else
                                            Terror = Math.Abs(Tout - Tprev)
                                        End If
                                    Loop

                                    ' The converged outlet state is copied back to the ByRef
                                    ' arguments; Po1 is left as it was.
                                    To1 = To2
                                    Ho1 = Ho2
                                    P1 = P2
                                    T1 = T2
                                    M1 = M2
                                    Z1 = Z2
                                    GAMMA = Gamma2
                            End Select

                            ' Isothermal pipes get their inlet state recomputed with the pipe's
                            ' end 1 gas constant.
                            If PipeObj(Pipe).HeatTransferModel = 1 Then
                                'modify isothermal pipe inlet condition.
                                ThermoRg = PipeObj(Pipe).OutputRg(1)
                                Call IsothermalPipeInlet(Pipe, T1, Po1, To1, mdot1, P1, M1, Z1, ThermoRg, IsothermalZC2, GAMMA)
                            End If

                            'save value of heat added or taken by hex.
                            .HeatRateSolver = QDot

                        End If 'if mdot = 0
                    End With 'jct.jhex
                End If 'special condition
            End If 'if jcttype = hex
        Next Counter 'jct loop

    End Sub
End Module
