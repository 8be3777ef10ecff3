' Models compressor junctions in a compressible pipe-network solver. It archives leg results,
' fills in junction stagnation conditions from known static pressures, finds the state leaving a
' compressor with its ideal enthalpy rise, power and efficiency, and converts between enthalpy
' rise and pressure rise with an ideal-gas polytropic relation. It also iterates a leg's mass flow
' until a set volume flow is met, and finds a leg's critical inlet pressure. Every routine reads
' and writes the shared JctObj, PipeObj and SolverLegObj arrays, so results depend on the pipe-end
' and junction values the solver has most recently stored. CalcCompressorIdealPower chooses
' between the two condition routines, and both call a CalcProp_Known_* routine and then derive
' efficiency from the thermal efficiency type.
Option Strict Off
Option Explicit On

Partial Module SOLVMOD2
#Region "Find PRV Set Press through Iteration."

    ''' <summary>
    ''' Writes flow, resistance, choke status and choke resistance of one solver leg into the string
    ''' object as four comma-separated decimals. An index outside 1..NumSolverLegObjs returns at
    ''' once and leaves the object's previous contents in place.
    ''' </summary>
    Public Sub ArchiveLegData(ByRef LegIndex As Integer, ByRef LocalStringObj As clsString)

        If LegIndex < 1 Or LegIndex > NumSolverLegObjs Then
            Exit Sub
        End If

        ' Clearing first stops repeated calls on the same object from appending to the previous
        ' leg's record.
        LocalStringObj.Clear()
        With SolverLegObj(LegIndex)
            LocalStringObj.Add(CDecimalWrite(.FlowLeg))
            LocalStringObj.Add("," & CDecimalWrite(.RLeg))
            LocalStringObj.Add("," & CDecimalWrite(.ChokeStatus))
            LocalStringObj.Add("," & CDecimalWrite(.RLegChoke))
        End With

    End Sub

    ''' <summary>
    ''' For junctions whose outlet static condition is known, this derives stagnation values with
    ''' the isentropic relation Po = P(1+(g-1)/2·M²)^(g/(g-1)), using gamma and Mach number at the
    ''' given pipe end. Only the open-junction branch also updates stagnation temperature.
    ''' </summary>
    Private Sub AdjustKnownStaticPo_Jct(ByRef JctIndex As Integer, ByRef Pipe As Integer, ByRef EndPoint As Integer)

        'Adjust for Static Condition at Jct
        Dim Gamma As Double
        With JctObj(JctIndex)
            If .JctType = JunctionType.Open_Jct Then 'No decs in PRV on open output.
                If .JPresKnown.Stagnation = End_Known Then
                    Gamma = PipeObj(Pipe).OutputGamma(EndPoint)
                    ' Example with gamma 1.4 and Mach 0.5: the bracket is 1+0.2·0.25 = 1.05, so Po
                    ' = P·1.05^3.5 ≈ 1.186·P, and the next line gives To = 1.05·T.
                    .OutputPressureStag = .OutputPressureStatic * (1 + (Gamma - 1) / 2 * PipeObj(Pipe).OutputMachNumber(EndPoint) ^ 2) ^ (Gamma / (Gamma - 1))
                    .OutputTemperatureStag = .OutputTemperatureStatic * (1 + (Gamma - 1) / 2 * PipeObj(Pipe).OutputMachNumber(EndPoint) ^ 2)
                End If
            ElseIf JctIsPSV(JctIndex) Then
                If .JControlValve.Stagnation = End_Known Then
                    Gamma = PipeObj(Pipe).OutputGamma(EndPoint)
                    ' For a PSV the set pressure is taken as the static value, and stagnation is
                    ' derived only when the valve's Stagnation flag equals End_Known.
                    .OutputPressureStag = .JControlValve.PrSet * (1 + (Gamma - 1) / 2 * PipeObj(Pipe).OutputMachNumber(EndPoint) ^ 2) ^ (Gamma / (Gamma - 1))
                End If
            ElseIf JctIsControlSuctionPressurePump(JctIndex) Then
                If .JPump.ControlPressureStagnation = TotalControl.StaticControl Then
                    Gamma = PipeObj(Pipe).OutputGamma(EndPoint)
                    ' The pump's control pressure is treated as static when its control mode is
                    ' StaticControl, and converted to stagnation here.
                    .OutputPressureStag = .JPump.PumpControlPressure(0) * (1 + (Gamma - 1) / 2 * PipeObj(Pipe).OutputMachNumber(EndPoint) ^ 2) ^ (Gamma / (Gamma - 1))
                End If
            End If
        End With

    End Sub

#End Region

    ''' <summary>
    ''' Finds the compressor discharge state (the "1" values) from the junction state on the
    ''' upstream side (the "2" values). The discharge pressure comes from the pump's control setting
    ''' or from CompressorDP. A CalcProp_Known_* routine then fills the discharge properties, and
    ''' dh, ideal power and efficiency follow from the thermal efficiency type. All results return
    ''' through the ByRef arguments.
    ''' </summary>
    Private Sub CalcCompressorConditions(ByVal jct As Integer, ByVal Pipe As Integer, ByVal mdot1 As Double, ByRef Po1 As Double, ByRef To1 As Double, ByRef Ho1 As Double, ByRef P1 As Double, ByRef T1 As Double, ByRef M1 As Double, ByRef Z1 As Double, ByRef GAMMA As Double, Optional ByRef UpdateProperties As Boolean = True, Optional ByRef IdealPowerLocal As Double = 0)

        'We assume mdot is in direction of jct
        Dim PipeDirection As Integer
        Dim PipeBackward As Integer 'The index of the pipe leaving the jct on output side
        ' Zero flow counts as forward. Reverse flow swaps the roles, so the output-side pipe
        ' becomes the pipe that feeds the junction.
        If mdot1 >= 0 Then
            PipeDirection = JctObj(jct).PipeIndex(JunctionLocationType.Input)
            PipeBackward = JctObj(jct).PipeIndex(JunctionLocationType.Output)
        Else
            PipeDirection = JctObj(jct).PipeIndex(JunctionLocationType.Output)
            PipeBackward = JctObj(jct).PipeIndex(JunctionLocationType.Input)
        End If

        ' EndPoint is whichever end of the feeding pipe touches this junction, so its stored
        ' properties are read at the compressor face.
        Dim EndPoint As Integer = FindPipeEndpoint(PipeDirection, jct)
        With PipeObj(PipeDirection)
            GAMMA = .OutputGamma(EndPoint)
            Dim P2 As Double, T2 As Double
            ' Static pressure P2 at the compressor inlet is recovered from the junction's
            ' stagnation values and the feeding pipe's Mach number.
            GetPandTStatic(PipeDirection, JctObj(jct).OutputPressureStag, JctObj(jct).OutputTemperatureStag, .OutputMachNumber(EndPoint), GAMMA, .OutputRg(EndPoint), P2, T2, -1)
            Dim Ho2 As Double = .OutputEnthalpyStag(EndPoint)

            Dim PoknownLocal As Boolean = False
            Dim PhiknownLocal As Boolean = False
            With JctObj(jct).JPump
                ' A discharge-controlling pump fixes the outlet pressure directly. A
                ' suction-controlling pump that is controlling matches neither branch, so both
                ' flags stay False and the P1-known path below runs with P1 as the caller passed
                ' it.
                If (.IsControlDischargePressurePump And .IsPumpControlling) Then
                    If .ControlPressureStagnation = Stagnation.Stagnation_Known Then
                        Po1 = .PumpControlPressure(0)
                        PoknownLocal = True
                        Po1 = PressureLimit(Po1)
                    Else
                        P1 = .PumpControlPressure(0)
                        PhiknownLocal = True
                        P1 = PressureLimit(P1)
                    End If
                ElseIf (Not (.IsControlSuctionPressurePump And .IsPumpControlling)) Then
                    If .Stagnation = Stagnation.Stagnation_Known Then
                        ' In the stagnation case the compressor rise is added to the junction's
                        ' stagnation pressure. In the static case below it is added to static P2.
                        ' PressureLimit then bounds the result in both cases.
                        Po1 = JctObj(jct).OutputPressureStag + CompressorDP(jct, mdot1, True, -1, False, False, -1) 'result in Pa
                        PoknownLocal = True
                        Po1 = PressureLimit(Po1)
                    Else
                        P1 = P2 + CompressorDP(jct, mdot1, False, -1, False, True, -1) 'result in Pa
                        PhiknownLocal = True
                        P1 = PressureLimit(P1)
                    End If
                End If
            End With

            Dim dh As Double
            Dim eta As Double
            If PoknownLocal Then
                ' The first call uses polytropic constant 0. The enthalpy difference it yields is
                ' the full rise, including heat transfer, and it becomes the ideal rise stored in
                ' dh.
                CalcProp_Known_Po_PolyCon(PipeDirection, PipeBackward, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, 0)

                dh = Ho1 - Ho2 'This includes any heat transfer
                ' Ideal power carries the sign of mdot1, so reverse flow gives negative power.
                IdealPowerLocal = dh * mdot1
                With JctObj(jct).JPump
                    Select Case .ThermalEffType
                        Case IsothermalAdiabatic.Adiabatic
                            eta = 1.0
                        Case IsothermalAdiabatic.Isothermal
                            'We now know the heat transfer.  We must have Po from the flow realtionship.
                            'Now just use polytropic equation to remove any heat transfer effect
                            CalcProp_Known_Po_PolyCon(PipeDirection, PipeBackward, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, .PolytropicConstant)
                            ' Efficiency is the first rise divided by the rise recomputed with the
                            ' polytropic constant. For example, a first rise of 50 kJ/kg against a
                            ' polytropic rise of 100 kJ/kg gives eta 0.5.
                            eta = dh / (Ho1 - Ho2)  'use the thermal efficiency

                        Case IsothermalAdiabatic.Diabatic
                            ' A non-positive stored efficiency falls back to 1 to avoid dividing
                            ' by zero. With dh = 30 kJ/kg and eta 0.75, Ho1 becomes Ho2 + 40
                            ' kJ/kg, while dh itself stays the ideal rise.
                            eta = .EfficiencyDecimal
                            If eta <= 0 Then eta = 1
                            Ho1 = Ho2 + dh / eta
                            CalcProp_Known_Ho_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
                    End Select

                End With
            Else 'we know P1
                'Po2 is now the known starting pressure
                If mdot1 Then
                    ' With non-zero flow, static P1 is the known value. At zero flow the Mach
                    ' number is zero, so static equals stagnation; the branch copies P1 and T1
                    ' into Po1 and To1 and uses the stagnation-known routine instead.
                    CalcProp_Known_P_PolyCon(PipeDirection, PipeBackward, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, 0)
                Else
                    Po1 = P1
                    To1 = T1
                    CalcProp_Known_Po_PolyCon(PipeDirection, PipeBackward, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, 0)
                End If

                dh = Ho1 - Ho2 'This includes any heat transfer
                IdealPowerLocal = dh * mdot1
                With JctObj(jct).JPump
                    Select Case .ThermalEffType
                        Case IsothermalAdiabatic.Adiabatic
                            eta = 1.0
                        Case IsothermalAdiabatic.Isothermal
                            'We now know the heat transfer.  We must have Po from the flow relationship.
                            'Now just use polytropic equation to remove any heat transfer effect
                            CalcProp_Known_P_PolyCon(PipeDirection, PipeBackward, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, .PolytropicConstant)
                            eta = dh / (Ho1 - Ho2)  'use the thermal efficiency
                        Case IsothermalAdiabatic.Diabatic
                            eta = .EfficiencyDecimal
                            If eta <= 0 Then eta = 1
                            Ho1 = Ho2 + dh / eta
                            CalcProp_Known_Ho_P(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
                    End Select

                End With
            End If
            ' Callers pass False to obtain power without overwriting the pump's stored results.
            ' The computed eta is written back to EfficiencyDecimal, which the Diabatic case reads
            ' on the next call.
            If UpdateProperties Then
                JctObj(jct).JPump.IdealStagEnthalpyRise = dh
                JctObj(jct).JPump.IdealPower = IdealPowerLocal
                JctObj(jct).JPump.EfficiencyDecimal = eta
            End If
        End With


    End Sub

    ''' <summary>
    ''' Solves the relation in CalcCompressorHead for pressure. Given enthalpy rise dh, it returns
    ''' the static pressure rise P·((dh/(Z·R·T·n·c))+1)^n − P. Inlet static P and T, together with
    ''' Z, gamma and R, are read from the input pipe's end.
    ''' </summary>
    Public Function CalcCompressorDPFromHeadPressure(ByRef JctIndex As Integer, ByRef dh As Double) As Double

        'This function give the compresor ratio for a given differential enthalpy rise.

        'There is a problem if the pressure changes.

        'We should also consider only static conditions - to give an answer in static pressures
        'The energy is not a function of pressure because we are dealing with ideal gas. 

        'Use approximations with ideal gas relationships with n treated as a fixed value.

        Dim Alpha As Double
        Dim P As Double, T As Double
        Dim Z As Double
        Dim R As Double

        With JctObj(JctIndex)
            If .PipeIndex(JunctionLocationType.Input) > 0 Then
                With PipeObj(.PipeIndex(JunctionLocationType.Input))
                    Dim Po As Double = .OutputPressureStag(EndType.EndPoint)
                    Dim To_Renamed As Double = .OutputTemperatureStag(EndType.EndPoint)
                    Dim M As Double = .OutputMachNumber(EndType.EndPoint)
                    Z = .OutputZ(EndType.EndPoint)
                    Alpha = .OutputGamma(EndType.EndPoint)
                    R = .OutputRg(EndType.EndPoint)
                    GetPandTStatic(JctObj(JctIndex).PipeIndex(JunctionLocationType.Input), Po, To_Renamed, M, Alpha, R, P, T, -1)
                End With
            End If

            Dim eta As Double = .JPump.EfficiencyDecimal
            If eta <= 0 Then eta = 1

            ' With gamma 1.4 and eta 1, n = 3.5. With eta 0.8, n = 2.8.
            Dim n As Double = eta * Alpha / (Alpha - 1) 'Consider dh calculated using n k AND eta

            ' Example: if the bracketed ratio dh/(Z·R·T·n·c) is 0.1 and n = 3.5, then 1.1^3.5 ≈
            ' 1.396, and the returned rise is about 0.396·P.
            CalcCompressorDPFromHeadPressure = P * ((dh / (Z * R * T * n * (25036.849038259825 / G))) + 1) ^ n - P
        End With

    End Function

    ''' <summary>
    ''' Sums the signed compressor pressure rises along a leg. Flow pumps and junctions whose
    ''' PumpCtrlState is 4 or more are skipped. Multiplying by Sign(mdot, True) gives each rise the
    ''' direction of the leg flow. A leg with no qualifying compressor returns 0.
    ''' </summary>
    Private Function CalcCompressorDPInLeg(ByRef Leg As Integer, ByRef mdot As Double) As Double
        Dim LegDJct As Integer
        Dim i As Integer
        CalcCompressorDPInLeg = 0.0#
        With SolverLegObj(Leg)
            For i = 0 To .NumJcts - 1
                LegDJct = .JctIndex(i)
                If (JctObj(LegDJct).JctType = JunctionType.Compressor_Jct) Then
                    If Not (JctIsFlowPump(LegDJct) Or PumpCtrlState(LegDJct) >= 4) Then
                        CalcCompressorDPInLeg += CompressorDP(LegDJct, mdot, False, -1, False, False, -1) * Sign(mdot, True)
                    End If
                End If
            Next i
        End With
    End Function

    ''' <summary>
    ''' Returns the enthalpy rise implied by the current static pressure ratio across the
    ''' compressor: Z·R·T1·n·((P2/P1)^(1/n)−1)·c. P1 and T1 are static values at the input pipe's
    ''' end, and P2 is the static value at the output pipe's start. Delta here carries the inlet Z.
    ''' </summary>
    Public Function CalcCompressorHead(ByRef JctIndex As Integer) As Double

        'This function give the compressor enthalpy rise for a given compression ratio and current mass flowrate
        'This is the extra head that the flow actually gains.

        'We should also consider only static conditions - to give an answer in static pressures
        'The energy is not a function of pressure because we are dealing with ideal gas. 

        'Use approximations with ideal gas relationships with n treated as a fixed value.

        Dim Ppipe, Tpipe, DPpipe, DTpipe, Pjct, mjct, gammajct, Tjct As Double
        Dim Alpha As Double
        Dim R As Double
        Dim Delta As Double


        With JctObj(JctIndex)
            If .PipeIndex(JunctionLocationType.Input) > 0 Then
                With PipeObj(.PipeIndex(JunctionLocationType.Input))
                    Ppipe = .OutputPressureStag(EndType.EndPoint)
                    Tpipe = .OutputTemperatureStag(EndType.EndPoint)
                    mjct = .OutputMachNumber(EndType.EndPoint)
                    Delta = .OutputZ(EndType.EndPoint)
                    Alpha = .OutputGamma(EndType.EndPoint)
                    R = .OutputRg(EndType.EndPoint)
                    GetPandTStatic(JctObj(JctIndex).PipeIndex(JunctionLocationType.Input), Ppipe, Tpipe, mjct, Alpha, R, Pjct, Tjct, -1)
                End With
            End If
            If .PipeIndex(JunctionLocationType.Output) > 0 Then 'Zero is virtual end
                With PipeObj(.PipeIndex(JunctionLocationType.Output))
                    Ppipe = .OutputPressureStag(EndType.StartPoint)
                    Tpipe = .OutputTemperatureStag(EndType.StartPoint)
                    mjct = .OutputMachNumber(EndType.StartPoint)
                    gammajct = .OutputGamma(EndType.StartPoint)
                    R = .OutputRg(EndType.StartPoint)
                    GetPandTStatic(JctObj(JctIndex).PipeIndex(JunctionLocationType.Output), Ppipe, Tpipe, mjct, gammajct, R, DPpipe, DTpipe, -1)
                End With
            Else
                'No outlet pipe state to take the head from
                CalcCompressorHead = 0
                Exit Function
            End If

            ' n uses gamma averaged over the inlet and outlet pipe ends, unlike
            ' CalcCompressorDPFromHeadPressure, which uses inlet gamma only.
            Dim Gammatot As Double = Avg_D(Alpha, gammajct)

            Dim eta As Double = .JPump.EfficiencyDecimal
            If eta <= 0 Then eta = 1

            Dim n As Double = eta * Gammatot / (Gammatot - 1) 'Consider dh calculated using n k AND eta

            ' Example: a pressure ratio of 2 with n = 3.5 gives 2^(1/3.5) ≈ 1.219, so the bracket
            ' is about 0.219.
            CalcCompressorHead = Delta * R * Tjct * n * ((DPpipe / Pjct) ^ (1 / n) - 1) * 25036.849038259825 / G
        End With


    End Function

    ''' <summary>
    ''' Returns 0 in each of these cases: junction 0, a non-compressor junction, a special-condition
    ''' junction, a missing inlet or outlet pipe, zero operating flow, or a non-positive starting
    ''' pressure. The result is narrowed to Single.
    ''' </summary>
    Public Function CalcCompressorIdealPower(ByVal JctIndex As Integer, Optional ByRef UseOperatingFlow As Boolean = True, Optional ByRef mdot1 As Double = 0) As Single

        Dim Pin As Double, To1 As Double, Ho1 As Double, P1 As Double, T1 As Double, M1 As Double, Z1 As Double
        Dim GAMMA As Double, Idealpower As Double
        Dim leginindex As Integer

        If JctIndex = 0 Then
            CalcCompressorIdealPower = 0
            Exit Function
        End If

        If JctObj(JctIndex).JctType <> JunctionType.Compressor_Jct Then
            CalcCompressorIdealPower = 0
            Exit Function
        End If

        If JctObj(JctIndex).SpecialConditionSolver Then
            CalcCompressorIdealPower = 0
            Exit Function
        End If

        With JctObj(JctIndex).JPump
            Dim LeftPipeIndex, RightPipeIndex As Integer
            LeftPipeIndex = JctObj(JctIndex).PipeIndex(JunctionLocationType.Input)
            RightPipeIndex = JctObj(JctIndex).PipeIndex(JunctionLocationType.Output)

            If (LeftPipeIndex = 0 Or RightPipeIndex = 0) Then
                CalcCompressorIdealPower = 0
                Exit Function
            End If

            ' mdot1 is ByRef, so the caller's variable receives the operating flow. When
            ' UseOperatingFlow is False, the caller's own mdot1 is used instead.
            If UseOperatingFlow Then
                leginindex = PipeObj(LeftPipeIndex).PipeInWhichLeg
                If leginindex > 0 Then
                    mdot1 = SolverLegObj(leginindex).FlowLeg
                Else
                    If PipeObj(LeftPipeIndex).OutputFlowPipe Then
                        mdot1 = PipeObj(LeftPipeIndex).OutputFlowPipe
                    Else
                        CalcCompressorIdealPower = 0
                        Exit Function
                    End If
                End If
            End If

            ' Flow-fixing pump types start from the outlet pipe's start pressure and go through
            ' the Po-known fixed-flow routine. The others start from the inlet pipe's end
            ' pressure. CalcCompressorConditions may replace that starting pressure. Both calls
            ' pass UpdateProperties False.
            If (.PumpType = PumpType.ConstantFlowPump Or .PumpType = PumpType.ElectricDriveCompressor Or .IsControlFlowPump Or .IsControlSuctionPressurePump) Then
                Pin = PipeObj(RightPipeIndex).OutputPressureStag(EndType.StartPoint)
                If Pin > 0 Then Call CalcFixedFlowCompressorConditions(JctIndex, RightPipeIndex, mdot1, Pin, To1, Ho1, P1, T1, M1, Z1, GAMMA, False, Idealpower)
            Else
                Pin = PipeObj(LeftPipeIndex).OutputPressureStag(EndType.EndPoint)
                If Pin > 0 Then Call CalcCompressorConditions(JctIndex, LeftPipeIndex, mdot1, Pin, To1, Ho1, P1, T1, M1, Z1, GAMMA, False, Idealpower)
            End If
            CalcCompressorIdealPower = Idealpower
        End With

    End Function

    ''' <summary>
    ''' Adjusts a leg's mass flow until the volume flow at the pump inlet matches the design volume
    ''' flow. Each pass recomputes the leg at the current flow, evaluates density from the inlet
    ''' pipe's static end state, and moves the flow halfway toward density·design flow. Closed legs,
    ''' zero flow and pumps that neither fix flow nor control flow return the current leg flow
    ''' unchanged.
    ''' </summary>
    Public Function CalcCompressorMassFlowForKnownVolFlow(ByRef JctIndex As Integer) As Double

        'The pump in this case is the only input to a user-defined leg with known volume flow

        If JctObj(JctIndex).JctType <> JunctionType.Compressor_Jct Then Exit Function

        Dim Leg As Integer = JctObj(JctIndex).LegsAtJct(JunctionLocationType.Input)
        CalcCompressorMassFlowForKnownVolFlow = SolverLegObj(Leg).FlowLeg
        If SolverLegObj(Leg).LegType = CLegObject.legtypeEnum.legtypeClosed Then Exit Function
        If SolverLegObj(Leg).FlowLeg = 0 Then Exit Function

        Dim stoppingError As Single = 0.0001
        Dim maxLoops As Integer = 1000
        Dim count As Integer = 0
        Dim change As Single = 1.0#
        With JctObj(JctIndex).JPump
            If Not (.PumpType = PumpType.ConstantFlowPump Or (.ControlType = ControlEnum.ControlFLOW And .IsControlFlowPump)) Then
                Exit Function
            End If
            Dim massflow As Double
            Dim densityatpump As Double
            Dim volflow As Double
            While (change >= stoppingError And count <= maxLoops)
                count = count + 1
                massflow = SolverLegObj(Leg).FlowLeg
                Call UpdateLegWithKnownFlow(Leg, 2, 0)
                Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(JunctionLocationType.Input)
                densityatpump = rho(PipeIndex, PipeObj(PipeIndex).OutputPressureStatic(EndType.EndPoint), PipeObj(PipeIndex).OutputTemperatureStatic(EndType.EndPoint), -1, -1)
                volflow = SolverLegObj(Leg).FlowLeg / densityatpump
                If .PumpType = PumpType.ConstantFlowPump Then
                    ' Example: flow 10 kg/s, density 2 kg/m³ and design 6 m³/s give a target of 12
                    ' kg/s. The new flow is 11 kg/s, and the change is 0.1.
                    SolverLegObj(Leg).FlowLeg = massflow + 0.5 * (densityatpump * .CompressorDesignFlowVol(diaChangeEnum.diaSolver) - massflow)
                Else
                    SolverLegObj(Leg).FlowLeg = massflow + 0.5 * (densityatpump * .CompressorDesignFlowVol(diaChangeEnum.diaSolver) - massflow)
                End If

                ' Relative change is used whenever the computed volume flow is non-zero. Otherwise
                ' the absolute change is used.
                If volflow Then
                    change = Math.Abs((SolverLegObj(Leg).FlowLeg - massflow) / massflow)
                Else
                    change = Math.Abs(SolverLegObj(Leg).FlowLeg - massflow)
                End If
            End While

            ' count exceeds maxLoops only when the limit ends the loop. The error flag is then
            ' set, the function returns 0, and the leg keeps its last iterated flow.
            If count > maxLoops Then
                SolverError = SolverErrorEnum.VOL_FLOW_PUMP_ERROR
                Exit Function
            Else
                CalcCompressorMassFlowForKnownVolFlow = SolverLegObj(Leg).FlowLeg
            End If
        End With

    End Function

    ''' <summary>
    ''' Uses the same half-step iteration as the compressor version, aimed at the control valve's
    ''' FlowControl volume flow, and runs only for valves with flow control.
    ''' </summary>
    Public Function CalcControlValveMassFlowForKnownVolFlow(ByRef JctIndex As Integer) As Double

        'The control valve at this jct is the only input to a user-defined leg with known volume flow

        If JctObj(JctIndex).JctType <> JunctionType.Control_Valve_Jct Then Exit Function

        Dim Leg As Integer = JctObj(JctIndex).LegsAtJct(JunctionLocationType.Input)
        CalcControlValveMassFlowForKnownVolFlow = SolverLegObj(Leg).FlowLeg
        If SolverLegObj(Leg).LegType = CLegObject.legtypeEnum.legtypeClosed Then Exit Function
        If SolverLegObj(Leg).FlowLeg = 0 Then Exit Function

        Dim stoppingError As Single = 0.0001
        Dim maxLoops As Integer = 1000
        Dim count As Integer = 0
        Dim change As Single = 1.0#
        With JctObj(JctIndex).JControlValve
            If .ControlType <> ControlEnum.ControlFLOW Then
                Exit Function
            End If
            Dim massflow As Double
            Dim densityatpump As Double
            Dim volflow As Double
            While (change >= stoppingError And count <= maxLoops)
                count = count + 1
                massflow = SolverLegObj(Leg).FlowLeg
                Call UpdateLegWithKnownFlow(Leg, 2, 0)
                Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(JunctionLocationType.Input)
                densityatpump = rho(PipeIndex, PipeObj(PipeIndex).OutputPressureStatic(EndType.EndPoint), PipeObj(PipeIndex).OutputTemperatureStatic(EndType.EndPoint), -1, -1)
                volflow = SolverLegObj(Leg).FlowLeg / densityatpump
                SolverLegObj(Leg).FlowLeg = massflow + 0.5 * (densityatpump * .FlowControl(diaChangeEnum.diaSolver) - massflow)

                If volflow Then
                    change = Math.Abs((SolverLegObj(Leg).FlowLeg - massflow) / massflow)
                Else
                    change = Math.Abs(SolverLegObj(Leg).FlowLeg - massflow)
                End If
            End While

            If count > maxLoops Then
                SolverError = SolverErrorEnum.VOL_FLOW_CONTROL_VALVE_ERROR
                Exit Function
            Else
                CalcControlValveMassFlowForKnownVolFlow = SolverLegObj(Leg).FlowLeg
            End If
        End With


    End Function

    ''' <summary>
    ''' Isothermal pumps return ThermalPercentage directly. Otherwise, from static states at the
    ''' inlet end and outlet start, it forms n = log(P2/P1)/log(T2/T1) and returns n/(n−1). Example:
    ''' a P ratio of 2 and a T ratio of 1.219 give n ≈ 0.301/0.086 ≈ 3.5, so the result is 1.4.
    ''' </summary>
    Public Function CalcCompressorPolytropicConstant(ByRef JctIndex As Integer) As Double
        'This function give the polytropic constant based on two pressure measurements at two static pressures

        Dim P1 As Double, T1 As Double, P2 As Double, T2 As Double
        Dim n As Single

        If JctObj(JctIndex).JctType <> JunctionType.Compressor_Jct Then
            CalcCompressorPolytropicConstant = 1
            Exit Function
        End If

        If JctObj(JctIndex).JPump.ThermalEffType = IsothermalAdiabatic.Isothermal Then
            CalcCompressorPolytropicConstant = JctObj(JctIndex).JPump.ThermalPercentage
        Else
            Dim PipeInIndex, PipeOutIndex As Integer
            With JctObj(JctIndex)
                PipeInIndex = .PipeIndex(JunctionLocationType.Input)
                PipeOutIndex = .PipeIndex(JunctionLocationType.Output)
            End With


            If (PipeInIndex = 0 Or PipeOutIndex = 0) Then
                CalcCompressorPolytropicConstant = 1
                Exit Function
            End If
            With PipeObj(PipeInIndex)
                GetPandTStatic(PipeInIndex, .OutputPressureStag(EndType.EndPoint), .OutputTemperatureStag(EndType.EndPoint), .OutputMachNumber(EndType.EndPoint), .OutputGamma(EndType.EndPoint), .OutputRg(EndType.EndPoint), P1, T1, -1)
            End With

            With PipeObj(PipeOutIndex)
                GetPandTStatic(PipeOutIndex, .OutputPressureStag(EndType.StartPoint), .OutputTemperatureStag(EndType.StartPoint), .OutputMachNumber(EndType.StartPoint), .OutputGamma(EndType.StartPoint), .OutputRg(EndType.StartPoint), P2, T2, -1)
            End With
            If T1 = T2 Then
                CalcCompressorPolytropicConstant = 1 'This is ismothermal
                Exit Function
            End If

            ' The ratios are taken in Single precision. This check catches temperature ratios that
            ' round to exactly 1 even when T1 and T2 differ slightly, which would otherwise divide
            ' by zero.
            If Math.Log10(CSng(T2 / T1)) = 0 Then
                CalcCompressorPolytropicConstant = 1 'This is ismothermal
                Exit Function
            Else
                n = Math.Log10(CSng(P2 / P1)) / Math.Log10(CSng(T2 / T1))
                CalcCompressorPolytropicConstant = n / (n - 1)
            End If


        End If

    End Function

    ''' <summary>
    ''' Shrinks mdot in steps and re-solves the leg for as long as LegCalcKnownMdot reports a valid
    ''' result. The first step scales by 0.995, and the second undoes that and applies
    ''' SONIC_MACH_NUMBER. mdot is ByRef, so the caller receives the final flow. A negative pressure
    ''' is returned as −1.
    ''' </summary>
    Private Sub CalcCriticalConditionInLeg(ByRef LegIndex As Integer, ByRef mdot As Double, ByRef CriticalPressure As Double)

        'This finds the pressure at the beginning of the leg for critical condition - M=1 at the beginning of the pipe

        Dim NumIterations As Long
        Dim MaxIterations As Long = 500
        Dim valid As Boolean

        NumIterations = 0

        valid = True
        While ((valid = True) And (NumIterations <= MaxIterations))
            NumIterations = NumIterations + 1
            If NumIterations > 2 Then
                mdot = SONIC_MACH_NUMBER * mdot
            ElseIf NumIterations = 1 Then
                mdot = 0.995 * mdot
            ElseIf NumIterations = 2 Then
                mdot = SONIC_MACH_NUMBER * mdot / 0.995
            End If
            Call LegCalcKnownMdot(LegIndex, mdot, CriticalPressure, valid, 0, 0.99, False)
        End While

        ' If the iteration limit is reached, the pressure falls back to the stagnation pressure at
        ' the leg's first or last junction, chosen by the sign of mdot.
        If NumIterations > MaxIterations Then
            With SolverLegObj(LegIndex)
                If mdot > 0 Then
                    CriticalPressure = JctObj(.FirstJctIndex).OutputPressureStag 'Assume this is input
                Else
                    CriticalPressure = JctObj(.LastJctIndex).OutputPressureStag 'Assume this is input
                End If
            End With
        End If

        If CriticalPressure < 0 Then CriticalPressure = -1

    End Sub

    ''' <summary>
    ''' Same efficiency logic as CalcCompressorConditions, but with discharge stagnation pressure
    ''' Po1 supplied by the caller. Po1 is ByVal, so it is not returned. Flow is forced positive,
    ''' and inlet enthalpy always comes from the input pipe's end.
    ''' </summary>
    Private Sub CalcFixedFlowCompressorConditions(ByVal jct As Integer, ByVal Pipe As Integer, ByVal mdot1 As Double, ByVal Po1 As Double, ByRef To1 As Double, ByRef Ho1 As Double, ByRef P1 As Double, ByRef T1 As Double, ByRef M1 As Double, ByRef Z1 As Double, ByRef GAMMA As Double, Optional ByRef UpdateProperties As Boolean = True, Optional ByRef IdealPowerLocal As Double = 0)

        Dim pipeindex As Integer = JctObj(jct).PipeIndex(JunctionLocationType.Input)
        mdot1 = Math.Abs(mdot1)
        Dim Ho2 As Double = PipeObj(pipeindex).OutputEnthalpyStag(EndType.EndPoint)
        Dim PolytropicConst As Single = JctObj(jct).JPump.PolytropicConstant

        Call CalcProp_Known_Po_PolyCon(pipeindex, Pipe, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, 0)
        With JctObj(jct).JPump
            Dim dh As Double = Ho1 - Ho2 'This includes any heat transfer
            IdealPowerLocal = dh * mdot1
            Dim eta As Double
            Select Case .ThermalEffType
                Case IsothermalAdiabatic.Adiabatic
                    eta = 1.0
                Case IsothermalAdiabatic.Isothermal
                    'We now know the heat transfer.  We must have Po from the flow realtionship.
                    'Now just use polytropic equation to remove any heat transfer effect
                    CalcProp_Known_Po_PolyCon(pipeindex, Pipe, jct, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA, PolytropicConst)
                    eta = dh / (Ho1 - Ho2)  'use the thermal efficiency

                Case IsothermalAdiabatic.Diabatic
                    eta = .EfficiencyDecimal
                    If eta <= 0 Then eta = 1
                    Ho1 = Ho2 + dh / eta
                    CalcProp_Known_Ho_Po(Pipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)
            End Select


            If UpdateProperties Then
                JctObj(jct).JPump.IdealStagEnthalpyRise = dh
                JctObj(jct).JPump.IdealPower = IdealPowerLocal
                JctObj(jct).JPump.EfficiencyDecimal = eta
            End If
        End With

    End Sub

    ''' <summary>
    ''' Rebuilds DH_In and DH_Out for indices 0..MaxPipeIndex. ReDim resets every entry to zero. For
    ''' each pipe with non-zero flow, DH_In becomes the upstream junction's stagnation enthalpy
    ''' minus the pipe's start enthalpy when that junction is a PRV, FCV, compressor or throttle.
    ''' PSVs, inadequate control valves and zero-flow pipes keep 0, and DH_Out stays 0.
    ''' </summary>
    Public Sub CalcFinalDH()
        Dim PipeIndex As Integer
        Dim DJct, UJct As Integer

        ReDim DH_In(MaxPipeIndex)
        ReDim DH_Out(MaxPipeIndex)
        For PipeIndex = 1 To MaxPipeIndex
            Call GetPipeUpDownJcts(PipeIndex, UJct, DJct)
            If PipeObj(PipeIndex).OutputFlowPipe Then
                DH_In(PipeIndex) = 0
                DH_Out(PipeIndex) = 0
                If JctObj(UJct).JctType = JunctionType.Control_Valve_Jct And JctObj(UJct).GetJctState <> jctstatusEnum.jctstatusInadequate Then
                    If JctIsPRV(UJct) Then
                        DH_In(PipeIndex) = JctObj(UJct).OutputEnthalpyStag - PipeObj(PipeIndex).OutputEnthalpyStag(EndType.StartPoint)
                    ElseIf JctIsPSV(UJct) Then
                        DH_In(PipeIndex) = 0
                    ElseIf JctIsFCV(UJct) Then
                        DH_In(PipeIndex) = JctObj(UJct).OutputEnthalpyStag - PipeObj(PipeIndex).OutputEnthalpyStag(EndType.StartPoint)
                    End If
                ElseIf JctObj(UJct).JctType = JunctionType.Compressor_Jct Or JctObj(UJct).JctType = JunctionType.Throttle_Jct Then
                    DH_In(PipeIndex) = JctObj(UJct).OutputEnthalpyStag - PipeObj(PipeIndex).OutputEnthalpyStag(EndType.StartPoint)
                End If
            End If
        Next PipeIndex

    End Sub

End Module
