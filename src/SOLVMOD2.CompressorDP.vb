' Computes pressure changes across junctions for the flow solver: the stagnation-pressure drop at
' a choked pipe's flow-end junction, and the pressure rise of a pump, fan or compressor from its
' curve, raw data or control setpoint. It also converts between static and stagnation pressure and
' temperature for a given Mach number. The remaining routines build short status strings for
' solver legs, choose a gamma at a spray junction, load Chempak concentrations onto a junction,
' and list special pipe-loss models in the output form. All of them read and write the shared
' module arrays PipeObj, JctObj and SolverLegObj and the SystemData and SolutionData settings, and
' they keep no state of their own.
Option Strict Off
Option Explicit On

Imports System.Math
Partial Module SOLVMOD2
	
	''' <summary>
	''' Returns the stagnation-pressure drop from a choked pipe's flow-exit end to whatever is
	''' downstream of the junction at that end. An unchoked pipe gets 0. Any path below that assigns
	''' nothing, such as a tee with no leaving pipe or an unlisted relief-valve type, also returns
	''' 0, which is the Single default.
	''' </summary>
	Private Function GetChokedJctStagPressureDrop(ByRef PipeIndex As Integer) As Single
		
        Dim JctFlowIndex As Integer
        Dim PipeFlowIndex As Integer
        Dim i As Integer
        Dim JctIndex As Integer
        Dim JctPipeFlowIndex As Integer
		
		With PipeObj(PipeIndex)

            ' Only the UNCHOKED status short-circuits. Every other choke status goes on to compute
            ' a drop.
            If .ChokeStatus = ChokeParams.UNCHOKED Then
                GetChokedJctStagPressureDrop = 0
                Exit Function
            End If

            ' Forward or zero flow leaves through pipe end 2, and reverse flow through end 1, so
            ' the junction chosen here is the one the flow enters.
            If .OutputFlowPipe >= 0 Then
                JctFlowIndex = .JctIndexAtPipeEnd(2)
            Else
                JctFlowIndex = .JctIndexAtPipeEnd(1)
            End If
		End With
		
        ' PipeFlowIndex selects which end's entry of the pipe's OutputPressureStag array belongs
        ' to the flow-end junction.
        PipeFlowIndex = FindPipeEndpoint(PipeIndex, JctFlowIndex)

		' get index for previous pipe
        With JctObj(JctFlowIndex)
            ' Only the first two pipe slots are compared. The "other" pipe is whichever of those
            ' two is not this one.
            If .PipeIndex(1) = PipeIndex Then
                JctPipeFlowIndex = .PipeIndex(2)
            Else
                JctPipeFlowIndex = .PipeIndex(1)
            End If
        End With

        ' When the other slot is empty (0), JctIndex stays 0. It is only read in the branches that
        ' use the other pipe's pressure.
        If JctPipeFlowIndex > 0 Then
            JctIndex = FindPipeEndpoint(JctPipeFlowIndex, JctFlowIndex)
        End If

        ' The downstream reference pressure depends on junction type. It is the junction's own
        ' stagnation pressure, a leaving pipe's end pressure, or the pump or valve exit pressure
        ' P_Exit.
        Select Case JctObj(JctFlowIndex).JctType
            Case JunctionType.USERDEFINED_DP_JUNCTION, JunctionType.ENTRANCE_WITH_LOSSES
                GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - JctObj(JctFlowIndex).OutputPressureStag

            Case JunctionType.BRANCH_JCT_WITH_FLOW_CONTROL, JunctionType.TEE
                ' Scans every pipe on the branch and returns at the first one carrying flow away
                ' from the junction. PipeIndexSigned times the pipe's flow being negative marks
                ' such a pipe.
                For i = 1 To JctObj(JctFlowIndex).NumberOfPipes
                    JctPipeFlowIndex = JctObj(JctFlowIndex).PipeIndex(i)

                    If JctPipeFlowIndex = PipeIndex Then

                        ' don't include pipes that enter branch,
                        ' to more nearly match original solution method

                    ElseIf JctObj(JctFlowIndex).PipeIndexSigned(i) * PipeObj(JctPipeFlowIndex).OutputFlowPipe < 0 Then
                        ' this pipe leaves the junction
                        JctIndex = FindPipeEndpoint(JctPipeFlowIndex, JctFlowIndex)
                        GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - PipeObj(JctPipeFlowIndex).OutputPressureStag(JctIndex)
                        Exit Function
                    End If
                Next i

            ' Exit-type valves compare against the junction's own stagnation pressure. Others
            ' compare against the adjoining pipe's end found above.
            Case JunctionType.CHECK_REVERSE_FLOW_VALVE, JunctionType.GATE_VALVE_AND_OTHER_CHOKED_JUNCTIONS, JunctionType.NATURAL_GAS_TABLE_JCT_TYPE
                If Is_Exit_Type(JctFlowIndex) Then
                    GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - JctObj(JctFlowIndex).OutputPressureStag
                Else
                    GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - PipeObj(JctPipeFlowIndex).OutputPressureStag(JctIndex)
                End If
                Exit Function

            ' A single-pipe pump is a boundary, so the drop is from the pipe's stagnation pressure
            ' to P_Exit. With two pipes, the junction's stagnation pressure is the upstream value
            ' instead.
            Case JunctionType.PUMP_JCT_TYPE
                If JctObj(JctFlowIndex).NumberOfPipes = 1 Then
                    GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - P_Exit(JctFlowIndex)
                Else
                    GetChokedJctStagPressureDrop = JctObj(JctFlowIndex).OutputPressureStag - P_Exit(JctFlowIndex)
                End If
                Exit Function

            ' Each relief-valve kind has its own reference. Pipeline-pump and vent types compare
            ' with P_Exit, while a capacity regulator compares with the adjoining pipe.
            Case JunctionType.SAFE_RELIEF_VALVE
                Select Case ReliefValveType(JctFlowIndex)

                    Case ReliefValveTypeEnum.PIPELINE_PUMP_TYPE
                        GetChokedJctStagPressureDrop = JctObj(JctFlowIndex).OutputPressureStag - P_Exit(JctFlowIndex)
                        Exit Function

                    Case ReliefValveTypeEnum.VENT_TO_ATMOSPHERE
                        GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - P_Exit(JctFlowIndex)
                        Exit Function

                    Case ReliefValveTypeEnum.CAPACITY_REGULATOR
                        GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - PipeObj(JctPipeFlowIndex).OutputPressureStag(JctIndex)
                        Exit Function

                End Select

            ' For any other junction type, the drop is measured between the two pipe ends meeting
            ' at the junction.
            Case Else
                ' if Default, calculate normal way:
                GetChokedJctStagPressureDrop = PipeObj(PipeIndex).OutputPressureStag(PipeFlowIndex) - PipeObj(JctPipeFlowIndex).OutputPressureStag(JctIndex)
        End Select
		
	End Function
	
	''' <summary>
	''' Unlisted ChokeStatus values leave the result unassigned, so the caller gets Nothing.
	''' </summary>
	Function GetChokeStatusShort(ByVal Leg As Integer) As String
        ' DOC+
        ' NAME:         GetChokeStatusShort
        '
        ' SYNTAX:       vGetChokeStatusShort = object.GetChokeStatusShort(Leg)
        '
        ' PARAMETERS:   Leg -      flow leg index.
        '
        ' PURPOSE:      Returns the choke status for a flow leg in abbreviated
        '               format, suitable for use in GET, etc.
        ' DOC-
        Dim ChokeValue As Integer
        ' With ErrorTrap set, a runtime error in the lookup is skipped, and whatever has been
        ' assigned by then is returned.
        If ErrorTrap Then
            On Error Resume Next
        End If
		
        With SolverLegObj(Leg)
            ChokeValue = .ChokeStatus
			
            Select Case ChokeValue
                Case GlobalMod.ChokeParams.UNCHOKED
                    GetChokeStatusShort = "Not choked"
                Case GlobalMod.ChokeParams.CHOKED
                    GetChokeStatusShort = "Choked"
                Case GlobalMod.ChokeParams.CHOKE_DEPENDENT
                    GetChokeStatusShort = "Choke Dep"
                Case GlobalMod.ChokeParams.CHOKE_UNIQUE
                    GetChokeStatusShort = "Choke Unique"
                Case GlobalMod.ChokeParams.CHOKE_EXCEEDS_TWO
                    GetChokeStatusShort = "Choke Exceed"
            End Select
        End With
	End Function

    ''' <summary>
    ''' Converts static P and T at Mach M1 into stagnation values, clamped through PressureLimit and
    ''' TemperatureLimit. TStagStart lets a caller seed the averaging temperature used by the
    ''' property-based method.
    ''' </summary>
    Private Sub GetPandTStag(ByVal Pipe As Integer, ByVal P1 As Double, ByVal T1 As Double, _
                             ByVal M1 As Double, ByVal gamma1 As Double, ByVal Rg1 As Double, ByRef PStag1 As Double, _
                             ByRef TStag1 As Double, Optional ByVal TStagStart As Double = -1)
        ' given local static T & P in pipe, and mach number, find stag T and P

        Dim Zo As Double
        Dim SoS As Double
        Dim Cp As Single
        Dim gammaStag As Double
        Dim TStagLocal As Double
        Dim PStagLocal As Double
        Dim TAverage As Double

        ' And binds tighter than Or, so the simple constant-gamma path runs in any of these cases:
        ' pipe 0 with database source 2, a negative pipe, the improved method off, or
        ' GammaAccuracy 2.
        If Pipe = 0 And SystemData.DatabaseSource = 2 Or Pipe < 0 Or Not SolutionData.UseImprovedStagStaticMethod Or SystemData.GammaAccuracy = 2 Then

            ' gamma doesn't change between static & stagnation

            TStagLocal = T1 * (1 + (gamma1 - 1) / 2 * M1 ^ 2)

            ' Isentropic relation with one gamma. For gamma 1.4, M 1 and T1 300, the factor is
            ' 1.2, giving T0 360 and P0 = P1 × 1.2^3.5 ≈ 1.893 × P1.
            PStagLocal = P1 * (1 + (gamma1 - 1) / 2 * M1 ^ 2) ^ (gamma1 / (gamma1 - 1))
        Else

            ' Without a seed, the first estimate of stagnation temperature comes from the
            ' constant-gamma formula.
            If TStagStart < 0 Then
                TStagStart = T1 * (1 + (gamma1 - 1) / 2 * M1 ^ 2)
            End If

            ' Properties are evaluated at the midpoint between static temperature and the
            ' stagnation estimate, for example (300 + 360) / 2 = 330.
            TAverage = (TStagStart + T1) / 2

            GetProps_Cp_Gamma_Z_ASonic(Pipe, TAverage, P1, Cp, gammaStag, Zo, SoS, False, 0, 0, 0, 0, False, True)

            ' The factor uses gamma1 / 2 × (1 − 1 / gammaStag). When gammaStag equals gamma1 this
            ' reduces to (gamma − 1) / 2, so both paths agree for a constant-gamma fluid.
            TStagLocal = T1 * (1 + gamma1 / 2 * (1 - 1 / gammaStag) * M1 ^ 2)
            PStagLocal = P1 * (1 + gamma1 / 2 * (1 - 1 / gammaStag) * M1 ^ 2) ^ (gamma1 / (gamma1 - 1))
        End If

        PStag1 = PressureLimit(PStagLocal)
        TStag1 = TemperatureLimit(TStagLocal)

    End Sub
	
    ''' <summary>
    ''' Inverse of GetPandTStag: it turns stagnation P and T at Mach M1 into static values, with the
    ''' same path choice and the same limits applied.
    ''' </summary>
    Public Sub GetPandTStatic(ByVal Pipe As Integer, ByVal Po_1 As Double, ByVal To_1 As Double, _
                              ByVal M1 As Double, ByVal gamma1 As Double, ByVal Rg1 As Double, ByRef PStatic1 As Double, _
                              ByRef TStatic1 As Double, Optional ByVal TStaticStart As Double = -1)
        ' given local stag P, stag T, and mach number, find static P & T
		
        Dim Zo As Double
        Dim SoS As Double
        Dim Cp As Single
        Dim gammaStag As Double
        Dim TStaticLocal As Double
        Dim PStaticLocal As Double
        Dim TAverage As Double

        If Pipe = 0 And SystemData.DatabaseSource = 2 Or Pipe < 0 Or Not SolutionData.UseImprovedStagStaticMethod Or SystemData.GammaAccuracy = 2 Then

            ' gamma doesn't change between static & stagnation

            TStaticLocal = To_1 / (1 + (gamma1 - 1) / 2 * M1 ^ 2)

            ' With gamma 1.4, M 1 and To 360, the divisor is 1.2, so static T is 300. Static P is
            ' Po × 1.2^−3.5 ≈ 0.528 × Po.
            PStaticLocal = Po_1 * (1 + (gamma1 - 1) / 2 * M1 ^ 2) ^ (-(gamma1 / (gamma1 - 1)))
        Else

            ' Without a seed, the first estimate of static temperature comes from the
            ' constant-gamma formula.
            If TStaticStart < 0 Then
                TStaticStart = To_1 / (1 + (gamma1 - 1) / 2 * M1 ^ 2)
            End If

            ' Properties are taken at the midpoint of the static estimate and the stagnation
            ' temperature, evaluated at the stagnation pressure Po_1.
            TAverage = (TStaticStart + To_1) / 2

            GetProps_Cp_Gamma_Z_ASonic(Pipe, TAverage, Po_1, Cp, gammaStag, Zo, SoS, False, 0, 0, 0, 0, False, True)

            ' Same modified factor as the stagnation routine. It matches the constant-gamma result
            ' whenever gammaStag equals gamma1.
            TStaticLocal = To_1 / (1 + gamma1 / 2 * (1 - 1 / gammaStag) * M1 ^ 2)

            PStaticLocal = Po_1 * (1 + gamma1 / 2 * (1 - 1 / gammaStag) * M1 ^ 2) ^ (-(gamma1 / (gamma1 - 1)))
        End If

        PStatic1 = PressureLimit(PStaticLocal)
        TStatic1 = TemperatureLimit(TStaticLocal)

    End Sub

    ''' <summary>
    ''' Pressure rise of a pump, fan or compressor junction at mass flow mdotLocal. Non-controlling
    ''' pumps use their curve type, while controlling pumps use their control setpoint. The optional
    ''' arguments override speed or suction density, allow negative results, or switch between
    ''' static and stagnation outputs.
    ''' </summary>
    Function CompressorDP(ByRef jct As Integer, ByRef mdotLocal As Double, Optional ByRef IgnoreControlPumps As Boolean = False, Optional ByRef CurrentPumpSpeed As Single = -1, Optional ByRef AllowNegativeDP As Boolean = False, Optional ByRef ReturnStaticPressure As Boolean = False, Optional ByRef Rho1 As Single = -1) As Double
        ' returns compressor pressure rise based on mdot flowing
        ' also, deltaP if using stag pressures
		
        Dim FlowIndex As Integer
		
        Dim i As Integer
        Dim SpeedLocal As Single
        Dim PressureLocal As Single
        Dim DeltaPe As Double
        Dim ControlDeltaPe As Single
        Dim PumpFlowPerPipe As Double
        Dim mdot As Double
        Dim FlowVariable As Single
        Dim DensityRatio As Single
        Dim DischargePressure As Single
        Dim FilePath As String
        Dim DataSetIndex As Integer
        Dim PressureUM As String
		
        With JctObj(jct)
            ' Reverse flow is evaluated as zero flow, so the curve is read at its shutoff point.
            If mdotLocal > 0 Then
                mdot = mdotLocal
            Else
                mdot = 0
            End If

            With .JPump
                ' Flow is split evenly among parallel pumps. For example, 10 with 2 parallel pumps
                ' gives 5 per pump, and every curve below is read at that per-pump flow.
                PumpFlowPerPipe = mdot / .NumberParallelPumps ' pump flow for each pipe
				
                ' When a special-condition solver is active, no branch runs and the function
                ' returns 0.
                If JctObj(jct).SpecialConditionSolver > 0 Then
                    
                ElseIf Not .IsPumpControlling Or IgnoreControlPumps Then
                    ' for normal pumps that aren't controlling

                    If mdot < 0 Then
                    ' Fixed-flow pumps contribute no pressure rise from this routine. They return
                    ' before the series multiplication.
                    ElseIf .IsFixedFlowPump Then
                        CompressorDP = 0
                        Exit Function

                        ' 5/2014
                    Else
                        ' normal
                    End If
					
                    ' The curve's flow variable and the suction density are both taken from the
                    ' first pipe, PipeIndex(1).
                    FlowIndex = JctObj(jct).PipeIndex(1)

                    FlowVariable = FindFlowVariable(jct, FlowIndex, .FlowType, PumpFlowPerPipe, 0, Rho1)

                    ' 8/10/2009
                    If JctObj(jct).JPump.CompressorBaseDensity > 0 Then
                        If Rho1 <= 0 Then
                            DensityRatio = DensityStaticInPipe(FlowIndex, 2, _
                                PumpFlowPerPipe) / _
                                JctObj(jct).JPump.CompressorBaseDensity
                        Else
                            DensityRatio = Rho1 / JctObj(jct).JPump.CompressorBaseDensity
                        End If
                        If DensityRatio < 0 Then
                            DensityRatio = 0
                        End If
                    Else
                        DensityRatio = 1
                    End If
					
					
                    ' Fan and compressor totals are divided by the series count here and
                    ' multiplied back at the end. This way the velocity-pressure adjustment below
                    ' is applied per stage.
                    If .PumpType = GlobalMod.PumpTypes.FAN Then
                        CompressorDP = .PressureRiseSolver / .NumberSeriesPumps
                        CompressorDP = JctObj(jct).DesignFactor * CompressorDP * DensityRatio
						
                    ElseIf .PumpType = GlobalMod.PumpTypes.COMPRESSOR Then
                        ' A compressor's head rise per stage is converted to pressure through
                        ' CalcCompressorDPFromHeadPressure before DesignFactor is applied.
                        CompressorDP = .HeadRiseSolver / .NumberSeriesPumps
                        CompressorDP = JctObj(jct).DesignFactor * CalcCompressorDPFromHeadPressure(jct, CompressorDP)
						
						
                    ' PressureRiseSolver acts as a pressure ratio here. A suction pressure of 200
                    ' with a ratio of 1.1 gives a rise of 200 × 0.1 = 20.
                    ElseIf .PumpType = GlobalMod.PumpTypes.PERCENT_INCREASE Then
                        PressureLocal = GetPumpSuctionPressure(jct, ReturnStaticPressure)
                        CompressorDP = PressureLocal * (.PressureRiseSolver - 1)
						
                    ' Raw-data curves are looked up at flow divided by speed and then scaled by
                    ' speed squared. For example, speed 0.5 and a table value of 400 give 0.25 ×
                    ' 400 = 100, before DesignFactor and density are applied.
                    ElseIf .get_PumpConfig(.CurrentConfig).CurveFitType = CurveFitTypes.RAW_DATA Then
                        ' raw data pump
                        If CurrentPumpSpeed > 0 Then
                            SpeedLocal = CurrentPumpSpeed
                        Else
                            SpeedLocal = .SpeedSolver
                        End If
						
                        FilePath = .get_PumpConfig(.CurrentConfig).RawDataFileName

                        FlowVariable = FindFlowVariable(jct, FlowIndex, .FlowType, PumpFlowPerPipe, 0, Rho1)

                        DataSetIndex = RawDataManager.GetDataSetIndex(FilePath)
                        ' An unknown data-set file gives a rise of 0.
                        If DataSetIndex > 0 Then
                            FlowVariable = FlowVariable / SpeedLocal
                            With RawDataManager.Item(DataSetIndex)
                                ' don't increase to account for laminar region or lower limit region:
                                CompressorDP = .GetInterpolatedValueSolverUnits(FlowVariable, 1, True, 0, False, False, False)
                            End With
                            PressureUM = RawDataManager.Item(DataSetIndex).YUnits(1)
                            CompressorDP = JctObj(jct).DesignFactor * SpeedLocal ^ 2 * CompressorDP * DensityRatio
                        Else
                            ' file not found
                            CompressorDP = 0
                        End If
						
                        ' Raw data entered as head is converted to pressure only after the speed
                        ' and density scaling.
                        If .PressureType = PumpPressureTypes.HEAD Then
                            CompressorDP = CalcCompressorDPFromHeadPressure(jct, CompressorDP)
                        End If
						
                    Else
                        ' standard curve fit
                        If CurrentPumpSpeed > 0 Then
                            SpeedLocal = CurrentPumpSpeed
                        Else
                            SpeedLocal = .SpeedSolver
                        End If
						
                        ' Fourth-order polynomial in flow over speed, accumulated onto the
                        ' function's initial value of 0. With c0 = 100, c1 = −5, the rest 0, speed
                        ' 1 and flow 2, the result is 90.
                        For i = 0 To 4 ' since 4th order polynomial
                            CompressorDP = CompressorDP + JctConstant(jct, i) * (FlowVariable / SpeedLocal) ^ i
                        Next i
                        ' Speed squared restores the speed scaling, following the pump affinity
                        ' laws the fit assumes.
                        CompressorDP = JctObj(jct).DesignFactor * CompressorDP * SpeedLocal ^ 2 * DensityRatio
                        If .PressureType = PumpPressureTypes.HEAD Then
                            CompressorDP = CalcCompressorDPFromHeadPressure(jct, CompressorDP)
                        End If
                    End If
					
                    ' Negative rises are clamped to 0 unless the caller asks for the signed value.
                    If Not AllowNegativeDP And CompressorDP < 0 Then
                        ' can't have negative deltaP
                        CompressorDP = 0
                    End If
					
                    ' if returning stagnation pipe delta P, adjust for velocity pressure
                    If (.Stagnation = 1 And Not ReturnStaticPressure) Or (.Stagnation = 0 And ReturnStaticPressure) Then
                        ' for stagnation pressure, add Pe * Kp where Kp is the pipe loss coeff
                        ' if 2 pipes, DeltaPe is difference between pipes
                        ' if 1 pipe, DeltaPe is pe for that pipe (with Pexit * Kp)
                        Dim Pipe2Index, Pipe1Index As Integer
                        Pipe1Index = JctObj(jct).PipeIndex(1)
                        Pipe2Index = JctObj(jct).PipeIndex(2)
                        DeltaPe = DynPressureInPipe_Arrow(jct, Pipe1Index, Abs(PumpFlowPerPipe), False, False) - DynPressureInPipe_Arrow(jct, Pipe2Index, Abs(PumpFlowPerPipe), False, False)
                        If .Stagnation = 1 Then
                            CompressorDP = CompressorDP - DeltaPe
                        ElseIf .Stagnation = 0 Then
                            CompressorDP = CompressorDP + DeltaPe
                        End If
                    End If

                    ' The per-stage value is multiplied by the series count, including any
                    ' velocity-pressure term applied above.
                    CompressorDP = CompressorDP * .NumberSeriesPumps ' add for each pump in series

                ' Discharge-controlled pump: the rise is the target discharge pressure minus the
                ' suction pressure. The result is not clamped and not multiplied by the series
                ' count.
                ElseIf .IsControlDischargePressurePump And .IsPumpControlling Then
                    ' discharge pressure controlling pump
                    ' the pump dP is the difference in the inlet presssure vs
                    ' the control pressrue:
                    PressureLocal = GetPumpSuctionPressure(jct, ReturnStaticPressure)

                    ' Since the 12/05/2007 superpipe project, the method of getting the target pressure
                    ' was changed to pass to ControlPressureAtPump the dynPipeInlet pressure, not the ent or exit. If not the dP for compressors is counted double
                    If JctObj(jct).NumberOfPipes = 2 Then
                        FlowIndex = JctObj(jct).PipeIndex(2)
                    Else
                        FlowIndex = JctObj(jct).PipeIndex(1)
                    End If
                    ControlDeltaPe = DynPressureInPipe_Arrow(jct, FlowIndex, PumpFlowPerPipe, False, False)

                    'convert to static pressure if necessary
                    DischargePressure = .get_PumpControlPressure(ControlDeltaPe)
                    ' For a static answer, the outlet's dynamic pressure is removed. For example,
                    ' a target of 800 with 30 dynamic gives 770, and against a suction of 300 the
                    ' rise is 470.
                    If ReturnStaticPressure Then
                        DischargePressure = DischargePressure - ControlDeltaPe
                    End If

                    ' 9/17/2010
                    CompressorDP = DischargePressure - PressureLocal
                ' Suction-controlled pump: the rise is the actual discharge pressure minus the
                ' target suction pressure. The target is taken at the inlet pipe, PipeIndex(1).
                ElseIf .IsControlSuctionPressurePump And .IsPumpControlling Then
                    ' control suction pressure pump
                    DischargePressure = GetPumpDischargePressure(jct, ReturnStaticPressure)

                    ' Since the 12/05/2007 superpipe project, the method of getting the target pressure
                    ' was changed to pass to ControlPressureAtPump the dynPipeInlet pressure, not the ent or exit. If not the dP for compressors is counted double
                    FlowIndex = JctObj(jct).PipeIndex(1)
                    ControlDeltaPe = DynPressureInPipe_Arrow(jct, FlowIndex, PumpFlowPerPipe, False, False)

                    'convert to static pressure if necessary
                    PressureLocal = .get_PumpControlPressure(ControlDeltaPe)
                    ' Converts the target suction pressure to static by removing the inlet pipe's
                    ' dynamic pressure, matching the discharge case.
                    If ReturnStaticPressure Then
                        PressureLocal = PressureLocal - ControlDeltaPe
                    End If

                    ' 9/17/2010
                    CompressorDP = DischargePressure - PressureLocal
                End If
            End With
        End With

        If mdotLocal >= 0 Then
            CompressorDP = CompressorDP
        Else
            CompressorDP = CompressorDP
        End If
    End Function

    ''' <summary>
    ''' Builds an "FG: " label for the leg's flow group. An unmatched group leaves the name Nothing,
    ''' which concatenates as empty and yields just "FG: ".
    ''' </summary>
    Function GetFlowGroupShort(ByVal Leg As Integer) As String
        ' DOC+
        ' NAME:         GetFlowGroupShort
        '
        ' SYNTAX:       vGetFlowGroupShort = object.GetFlowGroupShort(Leg)
        '
        ' PARAMETERS:   Leg -      flow leg index.
        '
        ' PURPOSE:      Returns the FlowLeg group in abbreviated format,
        '               suitable for use in GET, etc.
        ' DOC-
        Dim FlowNameShort As String
		
        Dim FlowGroup As Integer
        ' With ErrorTrap set, a runtime error in the lookup is skipped instead of raised.
        If ErrorTrap Then
            On Error Resume Next
        End If
		
        FlowGroup = SolverLegObj(Leg).FlowGroup

        With SolverLegObj(Leg)
            If FlowGroup = FlowGroupType.VariableFlow Then
                FlowNameShort = "Var"
            ElseIf FlowGroup = FlowGroupType.FlowDependent Then
                FlowNameShort = "Dep"
            ElseIf FlowGroup = FlowGroupType.InFlow Then
                FlowNameShort = "Inflow"
            ElseIf FlowGroup = FlowGroupType.OutFlow Then
                FlowNameShort = "Outflow"
            ElseIf FlowGroup = FlowGroupType.ClosedGroup Then
                FlowNameShort = "Closed"
            End If
        End With

        GetFlowGroupShort = "FG: " & FlowNameShort

    End Function

    Function GetFlowLegUserUnits(ByRef Leg As Integer) As Single
        ' DOC+
        ' NAME:         GetFlowLegUserUnits
        '
        ' SYNTAX:       obj.GetFlowLegUserUnits(Leg)
        '
        ' PURPOSE: returns user units of flow leg
        ' DOC-
        GetFlowLegUserUnits = SolverLegObj(Leg).FlowLegUserUnits
    End Function

    ''' <summary>
    ''' Picks the ratio of specific heats at a spray junction from the first pipe whose flow is
    ''' positive and whose signed index is negative. Failing that, it averages all attached pipes.
    ''' </summary>
    Private Function GetGammaAtSprayJct(ByRef JctIndex As Integer) As Double
    Dim JctToCheck As Integer
    Dim SumGamma As Double
    Dim i As Integer
      With JctObj(JctIndex)
        GetGammaAtSprayJct = -1
        For i = 1 To .NumberOfPipes
          If PipeObj(.PipeIndex(i)).OutputFlowPipe > 0 Then
            ' Flow here is already positive, so this test passes only for pipes whose signed index
            ' at this junction is negative.
            If Sign(.PipeIndexSigned(i)) <> Sign(PipeObj(.PipeIndex(i)).OutputFlowPipe) Then
              JctToCheck = FindPipeEndpoint(.PipeIndex(i), JctIndex)
              GetGammaAtSprayJct = PipeObj(.PipeIndex(i)).OutputGamma(JctToCheck)
              ' A stored gamma of 0 is replaced by 1.4.
              If GetGammaAtSprayJct = 0 Then
                GetGammaAtSprayJct = 1.4
              End If
              Exit For
            End If
          End If
        Next i
        ' if no good pipes, just average pipes at junction
        If GetGammaAtSprayJct < 0 Then
          ' In the fallback, every attached pipe counts, whatever its flow. For example, gammas of
          ' 1.3 and 1.4 average to 1.35.
          Dim n As Integer
          n = 0
          SumGamma = 0
          For i = 1 To .NumberOfPipes
            JctToCheck = FindPipeEndpoint(.PipeIndex(i), JctIndex)
            SumGamma = SumGamma + PipeObj(.PipeIndex(i)).OutputGamma(JctToCheck)
            n = n + 1
          Next i
          ' With no attached pipes, n becomes 1 and the sum is 0, so the result is 1.4.
          If n = 0 Then
            n = 1
          End If
          ' Only an all-zero sum falls back to 1.4. Pipes with non-zero gamma are averaged in with
          ' the zero ones.
          If SumGamma = 0 Then
            SumGamma = 1.4 * n
          End If
          GetGammaAtSprayJct = SumGamma / n
        End If
        ' if both pipe gammas are 0, assume separated and weight pipe 1.4
      End With
    End Function

    Private Sub DbgDisplayLegAndChokeStatus()
        Dim Leg As Integer

        For Leg = 1 To NumSolverLegObjs
        Next Leg

    End Sub
    ''' <summary>
    ''' Loads the junction's output concentration array from a named project fluid, converts it to
    ''' mass fractions when needed, and then sets the junction gas constant. The name must match an
    ''' entry in SystemData.ProjectFluid, and each component must match an entry in PureFluidNames.
    ''' </summary>
    Sub ChempakSetupJctFluid(ByRef JctIndex As Integer, ByVal JctFluidName As String)
        ' if output junction (PumpOrCompressorJctIndex), set up fluid
        ' properties.  Also set up mole and mass fraction on pipe & junction

        Dim F As CFluid
        Dim FluidComponentType As Integer
        Dim Count As Integer
        Dim PurePointer As Integer

        ' Only runs for database source 2. Every other source returns with the junction unchanged.
        If SystemData.DatabaseSource <> 2 Then
            Exit Sub ' for now
        End If

        'Category names or the empty string can occur sometimes
        ' in the JctFluidName (such as the pipe name for the merge junctions
        ' that merge one pipe. So get rid of the  category.
        JctFluidName = RemoveEndParentheticalString(JctFluidName)
        ' Both sides of every name comparison go through ToUpperAFT, so the junction name must
        ' be normalized the same way.
        JctFluidName = ToUpperAFT(JctFluidName)

        ' set up pipe fluid name
        ' 11/4/2008 need to require trim and upper; could have long names after trimmed

        Count = 1
        ' Linear search from entry 1. Both sides are upper-cased through ToUpperAFT, so case
        ' differences still match.
        Do While JctFluidName <> ToUpperAFT(SystemData.ProjectFluid.Item(Count).FluidName)
            Count = Count + 1
        Loop

        F = SystemData.ProjectFluid.Item(Count)
        ' A pure fluid is written into its own PureFluidNames slot with concentration 1.
        If F.CPNumFluidsInMixture = 0 Then
            ' pure fluid
            PurePointer = 1
            Do While JctFluidName <> ToUpperAFT(PureFluidNames(PurePointer))
                PurePointer = PurePointer + 1
                If PurePointer > NumberOfPureFluids Then
                    ' for now, throw error
                End If
            Loop

            JctObj(JctIndex).set_OutputConc(PurePointer, 1) ' 10/2010 in RC 5.1
        Else
            ' For a mixture, each component with a positive fraction is stored in its pure-fluid
            ' slot. Components with a fraction of 0 are skipped, so their slots are not written
            ' here.
            For FluidComponentType = 1 To F.CPNumFluidsInMixture
                PurePointer = 1
                ' 8/30/05 bug #337896 RENVEVIA fails to use correct fluid name information for CHEMPAK pipes if CHEMPAK user-defined mixtures are present
                If F.CPMixture(FluidComponentType).MixtureFraction > 0 Then ' bug #337896 fix
                    Do While ToUpperAFT(F.CPMixture(FluidComponentType).Fluidname) <> ToUpperAFT(PureFluidNames(PurePointer))
                        PurePointer = PurePointer + 1
                        If PurePointer > NumberOfPureFluids Then
                            ' for now, throw error
                        End If
                    Loop
                    JctObj(JctIndex).set_OutputConc(PurePointer, F.CPMixture(FluidComponentType).MixtureFraction) ' pipe "conc" holds mole or mass fraction
                End If
            Next FluidComponentType
        End If

        ' Set Mass fractions:
        If SystemData.FractionUnitsType = 2 Then

            ' mole fraction entered, so convert output mole Fraction to mass fraction:
            For PurePointer = 1 To NumberOfPureFluids
                ' MoleFractionHolder and MassFractionHolder are module-level scratch arrays, and
                ' their contents are overwritten on each call.
                MoleFractionHolder(PurePointer) = JctObj(JctIndex).get_OutputConc(PurePointer)
            Next PurePointer

            SwitchMixtureFraction(2, MoleFractionHolder, MassFractionHolder)

            For PurePointer = 1 To NumberOfPureFluids
                ' The converted fractions replace the junction's concentrations in place.
                JctObj(JctIndex).set_OutputConc(PurePointer, MassFractionHolder(PurePointer))
            Next PurePointer

        End If

        ' the molecular weight of the mixture should already be done in 
        ' OutputPipeAndPressureCalcs, and the other routines should have
        ' already refined the conc'S

        JctObj(JctIndex).OutputRg = ChempakGetJctGasConstant(JctIndex)

    End Sub
    ''' <summary>
    ''' Each fraction is divided by its molecular weight for MOLE_FRACTIONS, or multiplied by it for
    ''' MASS_FRACTIONS, and then normalized to sum to 1. For example, 0.5 and 0.5 with weights 2 and
    ''' 32 multiply to 1 and 16, which normalize to about 0.059 and 0.941.
    ''' </summary>
    Private Sub SwitchMixtureFraction(ByVal MixType As Integer, ByRef OldFraction() As Single, ByRef NewFraction() As Single)
        ' convert between mole and mass fraction
        Dim PurePointer As Integer
        Dim Tot As Single
        Tot = 0
        For PurePointer = 1 To NumberOfPureFluids
            Select Case MixType
                Case FractionUnitsEnum.MOLE_FRACTIONS
                    NewFraction(PurePointer) = OldFraction(PurePointer) / Mw_Prop(PurePointer)
                Case FractionUnitsEnum.MASS_FRACTIONS
                    NewFraction(PurePointer) = OldFraction(PurePointer) * Mw_Prop(PurePointer)
            End Select
            Tot = Tot + NewFraction(PurePointer)
        Next PurePointer
        ' If every product is 0, the unnormalized values are left in place.
        If Tot > 0 Then
            For PurePointer = 1 To NumberOfPureFluids
                NewFraction(PurePointer) = NewFraction(PurePointer) / Tot
            Next PurePointer
        End If
    End Sub
    ''' <summary>
    ''' Lists, in the general output list, each pipe's special static-pressure or momentum-mixing
    ''' reference pipe. It flags pipes whose downstream reference is ambiguous as warnings and
    ''' clears the downstream setting when no reference pipe is found.
    ''' </summary>
    Sub DisplaySpecialPipeLossInfo()
        ' display messages for special pipe pressure loss calculations
        Dim PipeNum As Integer
        Dim BranchJctIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeIndexArm As Integer
        Dim Message As String
        Dim NewJctIndex2 As Integer

        ' Without the static-pressure boundary feature, neither the header nor any messages are
        ' written.
        If PipeStaticPressureBoundaryAvailable = False Then
            Exit Sub
        End If

        FORMOutput.LST_GeneralOutput.Items.Add(" ")
        FORMOutput.LST_GeneralOutput.Items.Add("-- " + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_CHECKS, "Special pipe pressure loss models", "", "", "", "") + " --")
        For PipeIndex = 1 To MaxPipeIndex
            With PipeObj(PipeIndex)
                PipeNum = .Number
                ' An upstream angle takes precedence. The downstream case is reported only when
                ' StaticBoundaryAngle is negative.
                If .StaticBoundaryAngle >= 0 Then
                    If Not .MomentumMixingLossUpstream Then
                        ' arm mixing loss
                        If .OutputFlowPipe >= 0 Then
                            BranchJctIndex = .JctIndexAtPipeEnd(1)
                        Else
                            BranchJctIndex = .JctIndexAtPipeEnd(2)
                        End If
                        ' Mode 0 returns in PipeIndexArm the pipe whose static pressure is used
                        ' upstream.
                        Call GetReferencePipesForPSM(0, PipeIndex, BranchJctIndex, PipeIndexArm, 0)
                        Message = LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "") + " " + CStr(PipeNum) + ": "
                        Message = Message + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_CHECKS, "Upstream static pressure from pipe", "", "", "", "") + " " _
                        + CStr(PipeObj(PipeIndexArm).Number)
                        FORMOutput.LST_GeneralOutput.Items.Add(Message)
                    Else
                        ' main pipe mixing loss
                        If .OutputFlowPipe >= 0 Then
                            BranchJctIndex = .JctIndexAtPipeEnd(1)
                        Else
                            BranchJctIndex = .JctIndexAtPipeEnd(2)
                        End If
                        ' Mode 2 returns the main pipe in PipeIndexArm and, in NewJctIndex2, a
                        ' single branch pipe. A value of 0 there means several branches.
                        Call GetReferencePipesForPSM(2, PipeIndex, BranchJctIndex, PipeIndexArm, NewJctIndex2)
                        Message = LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "") + " " + CStr(PipeNum) + ": "
                        Message = Message + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_CHECKS, "Upstream momentum mixing from main pipe", "", "", "", "") + " = " _
                        + CStr(PipeObj(PipeIndexArm).Number)
                        If NewJctIndex2 > 0 Then
                            Message = Message + ", " + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "branch pipe", "", "", "", "") + " = " _
                            + CStr(PipeObj(NewJctIndex2).Number)
                        Else
                            Message = Message + ", " + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "branch pipe", "", "", "", "") + " = " _
                            + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "multiple", "", "", "", "")
                        End If
                        ' The alternate momentum-mixing setting adds its equation name to the
                        ' message.
                        If UseAltMomentumMixing Then
                            Message = Message + ", " + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, " - Norlavo equation", "", "", "", "")
                        End If
                        FORMOutput.LST_GeneralOutput.Items.Add(Message)
                    End If
                ElseIf .StaticBoundaryAngleDownstream >= 0 Then
                    ' if this pipe has only one arm, set static pressure from main
                    If .OutputFlowPipe >= 0 Then
                        BranchJctIndex = .JctIndexAtPipeEnd(2)
                    Else
                        BranchJctIndex = .JctIndexAtPipeEnd(1)
                    End If
                    NewJctIndex2 = 0
                    Call GetReferencePipesForPSM(0, PipeIndex, BranchJctIndex, PipeIndexArm, NewJctIndex2)
                    ' With no reference pipe found, the display routine itself switches off the
                    ' downstream model for this pipe by setting its angle to −1. It also clears
                    ' NewJctIndex2, so no ambiguity warning follows.
                    If PipeIndexArm > 0 Then
                        Message = "Pipe " + CStr(PipeNum) + ": "
                        Message = Message + "Downstream static pressure from pipe " + CStr(PipeObj(PipeIndexArm).Number)
                        FORMOutput.LST_GeneralOutput.Items.Add(Message)
                    Else
                        ' something wrong
                        .StaticBoundaryAngleDownstream = -1
                        NewJctIndex2 = 0
                    End If
                    ' A NewJctIndex2 of 1 from mode 0 marks several candidate pipes. The one used
                    ' is reported as a warning, and WarningLevel is raised to 3.
                    If NewJctIndex2 = 1 Then
                        ' multiple pipes set pressure
                        Message = LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "") + " " + CStr(PipeNum) + ": "
                        Message = Message + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_CHECKS, "There is more than one pipe that can set the downstream static pressure.", "", "", "", "") + " "
                        Message = Message + LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_CHECKS, "The one that was used was pipe xxxx", CStr(PipeObj(PipeIndexArm).Number), "", "", "")
                        FORMOutput.LST_GeneralWarnings.Items.Add(Message)
                        FORMOutput.WarningLevel = 3
                    End If
                End If

            End With

        Next PipeIndex

    End Sub

End Module
