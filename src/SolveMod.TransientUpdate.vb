Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module SolveMod

#Region "Transient Update..............................................."
    ''' <summary>
    ''' Moves every junction's boundary condition (or only LocalJctIndex when it is above zero) to
    ''' the end of the step, CurrentTime + DeltaTime. It then rebuilds or remaps leg flows according
    ''' to what changed.
    ''' </summary>
    Private Sub TransientUpdate(ByRef CurrentTime As Single, ByRef CurrentTimeStep As Integer, _
                                Optional ByVal LocalJctIndex As Integer = 0, _
                                Optional ByVal StopTimeStep As Integer = -1, _
                                Optional ByVal CalledDuringTankUpdate As Boolean = False)
        Dim jctC As Integer, jctI As Integer, LoopIndex As Integer, LastStart As Integer, i As Integer
        Dim FQDPChanged As Boolean, Tank1PressureChanged As Boolean
        Dim TimePlusDeltaT As Single, BCheckValve As Boolean
        Dim PressureChange As Boolean, ReinitializeConditions As Boolean, CvChanged As Boolean
        Dim PressureSetChanged As Boolean, VaporSpecialCondition As Integer
        Dim RunMode As RunSolverEnum
        Dim ArgTemp2 As Boolean
        Dim ArgTemp3 As Boolean
        Dim ArgTemp4 As Integer
        Dim ArgTemp5 As Integer
        Dim ArgTemp6 As Boolean
        Dim ArgTemp7 As Single
        Dim ArgTemp14 As Integer
        Dim ArgTemp15 As Boolean
        Dim ArgTemp16 As Boolean
        Dim ArgTemp17 As Boolean
        Dim ArgTemp18 As Integer
        Dim ArgTemp19 As Single
        Dim slcFlowRateHold As Single
        Dim ArgTemp23 As Integer
        Dim ArgTemp24 As Boolean
        Dim ArgTemp25 As Boolean
        Dim ArgTemp26 As Boolean
        Dim ArgTemp27 As Integer
        Dim ArgTemp28 As Single
        Dim ArgTemp32 As Integer
        Dim ArgTemp33 As Boolean
        Dim ArgTemp34 As Boolean
        Dim ArgTemp35 As Boolean
        Dim ArgTemp36 As Integer
        Dim ArgTemp37 As Single
        Dim ArgTemp40 As Integer
        Dim ArgTemp41 As Boolean
        Dim ArgTemp42 As Boolean
        Dim ArgTemp43 As Boolean
        Dim ArgTemp44 As Integer
        Dim ArgTemp45 As Single
        Dim ArgTemp49 As Integer
        Dim ArgTemp50 As Boolean
        Dim ArgTemp51 As Boolean
        Dim ArgTemp52 As Boolean
        Dim ArgTemp53 As Integer
        Dim ArgTemp54 As Single
        Dim ArgTemp64 As Single
        Dim ArgTemp65 As Single
        Dim ArgTemp66 As Integer
        Dim ArgTemp67 As Integer
        Dim ArgTemp68 As Boolean
        Dim ArgTemp69 As Boolean
        Dim ArgTemp70 As Boolean
        Dim ArgTemp71 As Integer
        Dim ArgTemp72 As Single
        Dim ArgTemp73 As Boolean
        Dim ArgTemp74 As Boolean
        Dim ArgTemp75 As Boolean
        Dim ArgTemp76 As Boolean
        Dim ArgTemp77 As Boolean
        Dim ArgTemp78 As Boolean
        Dim ArgTemp79 As Boolean
        Dim ArgTemp80 As Boolean
        Dim ArgTemp81 As Boolean

        Dim ArgTemp56 As Object
        Dim ArgTemp57 As Object
        Dim ArgTemp58 As Double
        Dim boundaryFlowSolverHolder As Single

        Dim pIndex As Integer
        ' Sized to MaxJctIndex and local to this call. Only spray junctions set it, and only the
        ' final reinitialization loop reads it.
        Dim TransientJctHasBeenChecked(MaxJctIndex) As Boolean
        Dim ClearMessageList As Boolean

        ClearMessageList = False
        Tank1PressureChanged = False
        CvChanged = False
        BCheckValve = False
        PressureChange = False
        PressureSetChanged = False
        ReinitializeConditions = False

        ' From the second step on, the special-condition status is checked for the next step
        ' (CurrentTimeStep + 1). A False result forces the full reconfiguration path below even
        ' when no junction changed state. At step 0 this check is skipped.
        If CurrentTimeStep > 0 Then
            RunMode = RunSolverEnum.RunSolverTransient
            ArgTemp5 = CurrentTimeStep + 1
            If Not SpecialJctStatus(RunMode, ArgTemp5) Then
                ClearMessageList = True
            End If
        End If

        ' Controls are evaluated at the end of the step. Check valve events are stamped with this
        ' time, while "regained control" below is stamped with CurrentTime.
        TimePlusDeltaT = CurrentTime + DeltaTime

        ' With a single junction index, the loop runs once, but the reconfiguration after the loop
        ' still covers the whole network.
        If LocalJctIndex > 0 Then
            LoopIndex = LocalJctIndex
            LastStart = LocalJctIndex
        Else
            LoopIndex = 1
            LastStart = MaxJctIndex
        End If

        ' for each junction
        For jctI = LoopIndex To LastStart
            With JctObj(jctI)

                Select Case JctObj(jctI).JctType

                    Case JunctionEnum.jctTypeBranch

                        With .JBranch

                            'check for steady data boundary conditions and update
                            If .TransientExists And JctObj(jctI).SpecialConditionSolver = 0 Then

                                ' Holds the previous boundary flow so that the new value can be
                                ' compared against it after it is overwritten.
                                boundaryFlowSolverHolder = .BoundaryFlowSolver

                                '.BoundaryFlowType = 2 (but variable - used as variable)      In Bfast - variable 'Q' column from arrow spreadsheet.  
                                '                       The flow used here is the SteadyFlow data set in BFAST.
                                '                .BoundaryFlowType = 3 (step down function)    In Bfast - same variable 'Q' column.  This is read in BFAST as four items:
                                '                       a) Steady flow.  This is what Q column in arrow spreadsheet is set to           
                                '                       b) PctChange.  This tells Bfast (later on Arrow) what percent change the flow is before shutdown    
                                '                       c) T Startup.  When changing flow, this tells the number of seconds to spread out the flow change.
                                '                       d) T Shutdown.  How many seconds to leave the flow at percent change reduction, and at this time reset it back to steady state flow
                                '                .BoundaryFlowType = 4 (user-specified flow change)   In Bfast - this requires a user file specified in variable 'Q' column on arrow spreadsheet

                                ArgTemp2 = False
                                ArgTemp3 = False
                                ArgTemp4 = -1
                                ArgTemp5 = 1
                                ArgTemp6 = False
                                ArgTemp7 = 0.0#
                                .BoundaryFlowSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyFlow, .BoundaryFlowType, ArgTemp4, ArgTemp2, ArgTemp3, ArgTemp6, ArgTemp5, ArgTemp7)
                                ' FlowJct takes the new boundary flow on every step, whether or
                                ' not the change is large enough to count below.
                                JctObj(jctI).FlowJct = .BoundaryFlowSolver
                                FQDPChanged = False

                                ' The same tolerance argument is used for every NearRealNumbers
                                ' comparison in this routine. A difference within it is treated as
                                ' no change.
                                ArgTemp58 = 0.99999
                                If Not NearRealNumbers(boundaryFlowSolverHolder, .BoundaryFlowSolver, ArgTemp58) Then
                                    ' if the flow changes at this junction, mark as FQDP and then determine if any branches have a variable leg.
                                    For jctC = 1 To JctObj(jctI).NumLegsAtJct
                                        If SolverLegObj(JctObj(jctI).LegsAtJct(jctC)).LegType = CLegObject.LegTypeEnum.legtypeVariable Then
                                            FQDPChanged = True
                                            Exit For
                                        End If
                                    Next jctC
                                    If FQDPChanged = False Then PressureChange = True
                                End If 'not NearRealNumbers
                            End If 'junction transient exists
                        End With 'this replaces JBranchObj


                    Case JunctionEnum.jctTypeCheckValve
                        With .JCheckValve
                            'handle events such as valve open/close
                            CvChanged = CheckValveStateChange(jctI)
                            If CvChanged = True Then
                                ' The state simply toggles: open becomes closed with ModelStatus
                                ' 5, and closed becomes open with ModelStatus 0.
                                Select Case .ValveState
                                    Case CValveState.valveStateOpen
                                        .ValveState = CValveState.valveStateClosed
                                        JctObj(jctI).ModelStatus = 5

                                        JctObj(jctI).AddTransientMessage(BuildEventMessage(jctI, TimePlusDeltaT, "closed on reverse flow"), TimePlusDeltaT)
                                    Case CValveState.valveStateClosed
                                        .ValveState = CValveState.valveStateOpen
                                        JctObj(jctI).ModelStatus = 0
                                        JctObj(jctI).AddTransientMessage(BuildEventMessage(jctI, TimePlusDeltaT, "reopened on forward flow"), TimePlusDeltaT)
                                End Select
                            End If
                        End With 'this replaces JCheckObj

                    Case JunctionEnum.jctTypeControlValve
                        'BPV should have tank, pump, pipe at one end and be set.  
                        With .JControlValve
                            Select Case .ValveType
                                ' Flow-setting valve. A valve already closed (state 1) is treated
                                ' as passing zero flow. Otherwise the reference flow is the output
                                ' flow of pipe 1.
                                Case 2
                                    If JctObj(jctI).SpecialConditionSolver = 1 Then
                                        slcFlowRateHold = 0.0#
                                    Else
                                        pIndex = JctObj(jctI).PipeIndex(1)
                                        slcFlowRateHold = PipeObj(pIndex).OutputFlowPipe
                                    End If
                                    'FQDP only change if junction is actually transient
                                    If .TransientExists Then
                                        'when control valve (setting flow) is transient, mapping code is flip flopping the OVERALL transient condition between true (which is a the default starting condition - and exactly what we want)
                                        'and false during the last two time steps because in the mapping code the tolerance is slightly larger than the difference in consecutive calculated flows, so this was leading to the
                                        'CV flip flopping in between being fixed or being part of a flow equation dependency.  This leads to triggering the FQDP condition in the solution spreadsheet.
                                        'Sometimes the solver kept changing the system in the last two time steps.
                                        'As a work around, we copy the control junctions calculated flow from the prior time step back to the solver data object prior to determining this 
                                        'on/off condition for the control valve to ensure the tolerance in the mapping code must be violated by a significant margin (instead of just by a little) to produce the FQDP condition.
                                        'Recall the mapping code is designed to produce fixed flow at the control valve each time step - not to indicate that the CV is a variable in a flow equation dependency. 
                                        .LastFlow = slcFlowRateHold

                                        ArgTemp14 = -1
                                        ArgTemp15 = False
                                        ArgTemp16 = False
                                        ArgTemp17 = False
                                        ArgTemp18 = 1
                                        ArgTemp19 = 0.0#
                                        boundaryFlowSolverHolder = GetControlParameterValue(jctI, TimePlusDeltaT, .FlowControlSteady, .ControlType, ArgTemp14, ArgTemp15, ArgTemp16, ArgTemp17, ArgTemp18, ArgTemp19)

                                        ' FlowJct keeps its old value unless the new setpoint
                                        ' differs beyond tolerance, and only then is
                                        ' PressureChange raised.
                                        ArgTemp56 = JctObj(jctI).FlowJct
                                        ArgTemp58 = 0.99999
                                        If Not NearRealNumbers(ArgTemp56, boundaryFlowSolverHolder, ArgTemp58) Then
                                            JctObj(jctI).FlowJct = boundaryFlowSolverHolder
                                            PressureChange = True
                                        End If 'not NearRealNumbers
                                    End If

                                    ' This is tested before the zero-flow cases, so a valve in
                                    ' state 2 reopens as soon as the pipe 1 flow exceeds the
                                    ' setpoint. When SpecialCondition is 0, it reopens even if no
                                    ' transient is defined.
                                    If slcFlowRateHold > JctObj(jctI).FlowJct And JctObj(jctI).SpecialConditionSolver = 2 _
                                        And (JctObj(jctI).SpecialCondition = 0 Or .TransientExists) Then 'allow us to open if CV is starting in the closed condition

                                        JctObj(jctI).SpecialConditionSolver = 0
                                        JctObj(jctI).PutJctState(jctstatusEnum.jctstatusOpen)
                                        ClearMessageList = True
                                        JctObj(jctI).AddTransientMessage(BuildEventMessage(jctI, CurrentTime, "regained control"), CurrentTime)

                                    ElseIf JctObj(jctI).FlowJct = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 And .TransientExists Then 'At Flow of Zero

                                        ' A zero setpoint closes the valve (state 1). Any nonzero
                                        ' setpoint in the next branch reopens it, so the exact
                                        ' comparison with 0.0 decides both ways.
                                        JctObj(jctI).SpecialConditionSolver = 1
                                        JctObj(jctI).PutJctState(jctstatusEnum.jctstatusClosed)
                                        ClearMessageList = True

                                    ElseIf JctObj(jctI).FlowJct <> 0.0# And JctObj(jctI).SpecialConditionSolver = 1 And .TransientExists Then

                                        JctObj(jctI).SpecialConditionSolver = 0

                                        JctObj(jctI).PutJctState(jctstatusEnum.jctstatusOpen)
                                        ClearMessageList = True

                                    End If

                                Case 0
                                    If .TransientExists Then
                                        ' LastPressure keeps the previous step's value, because
                                        ' PressureControlSolver is overwritten next.
                                        .LastPressure = .PressureControlSolver

                                        'For BPV - solution is forced by bpv solver in either subsonic or choked
                                        ArgTemp23 = -1
                                        ArgTemp24 = False
                                        ArgTemp25 = False
                                        ArgTemp26 = False
                                        ArgTemp27 = 1
                                        ArgTemp28 = 0.0#
                                        ' Unlike the flow calls, the pressure calls pass -1 in the
                                        ' fourth position and the control type in the fifth.
                                        .PressureControlSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .PressureControlSteady, ArgTemp23, .ControlType, ArgTemp24, ArgTemp25, ArgTemp26, ArgTemp27, ArgTemp28)

                                        'Address if the pipes are not fully developed          
                                        .PrSet = .PressureControlSolver

                                        'if pipe is undeveloped, need to add back fully developed pipe KE to set pressure
                                        If .Stagnation = 1 Then
                                            pIndex = JctObj(jctI).PipeIndex(2)
                                            ' With Stagnation = 1, the dynamic pressure of pipe 2
                                            ' at its current flow is added. For example, a
                                            ' setpoint of 100 with a dynamic pressure of 3 gives
                                            ' PrSet = 103.
                                            .PrSet = .PrSet + DynPressureInPipe_Arrow(jctI, pIndex, PipeObj(pIndex).OutputFlowPipe, False, True)
                                        End If

                                        ' In this case PressureSetChanged is raised on every
                                        ' transient step, with no tolerance test.
                                        PressureSetChanged = True
                                        JctObj(jctI).OutputPressureStag = .PrSet
                                    Else
                                        ' Without a transient, the existing PrSet is still copied
                                        ' to the output each step.
                                        JctObj(jctI).OutputPressureStag = .PrSet
                                    End If

                                Case 1
                                    If .TransientExists Then
                                        .LastPressure = .PressureControlSolver
                                        'For TCV and PBV - solution is forced by bpv solver in either subsonic or choked & pipe is one side of jct
                                        ArgTemp32 = -1
                                        ArgTemp33 = False
                                        ArgTemp34 = False
                                        ArgTemp35 = False
                                        ArgTemp36 = 1
                                        ArgTemp37 = 0.0#
                                        .PressureControlSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .PressureControlSteady, ArgTemp32, .ControlType, ArgTemp33, ArgTemp34, ArgTemp35, ArgTemp36, ArgTemp37)

                                        'Address if the pipes are not fully developed  
                                        .PrSet = .PressureControlSolver

                                        'if pipe is undeveloped, need to add back fully developed pipe KE to set pressure
                                        If .Stagnation = 1 Then
                                            ' This case uses pipe 1 for the dynamic pressure and
                                            ' does not raise PressureSetChanged.
                                            pIndex = JctObj(jctI).PipeIndex(1)
                                            .PrSet = .PrSet + DynPressureInPipe_Arrow(jctI, pIndex, PipeObj(pIndex).OutputFlowPipe, False, True)
                                        End If

                                        JctObj(jctI).OutputPressureStag = .PrSet

                                    End If

                                Case 3 '  valveTypeFixed
                                    If .TransientExists Then
                                        ' The fixed type keeps its setpoint in JctConstant(jctI,
                                        ' 0) rather than in PressureControlSolver. The old value
                                        ' is saved first.
                                        .LastPressure = JctConstant(jctI, 0)
                                        'For BPV - solution is forced by bpv solver in either subsonic or choked
                                        ArgTemp40 = -1
                                        ArgTemp41 = True
                                        ArgTemp42 = False
                                        ArgTemp43 = False
                                        ArgTemp44 = 1
                                        ArgTemp45 = 0.0#
                                        JctConstant(jctI, 0) = GetControlParameterValue(jctI, TimePlusDeltaT, .PressureControlSteady, ArgTemp40, .ControlType, ArgTemp41, ArgTemp42, ArgTemp43, ArgTemp44, ArgTemp45)

                                    End If

                            End Select
                        End With


                    Case JunctionEnum.JctTypeFlowKnown
                        With .JFlowKnown

                            If .TransientExists Then
                                'no pressure change allowed - the setting of flow is NOT A BOUNDARY CONDITION.  Must be treated as a premap flow and must include legs.
                                ArgTemp49 = -1
                                ArgTemp50 = False
                                ArgTemp51 = False
                                ArgTemp52 = False
                                ArgTemp53 = 1
                                ArgTemp54 = 0.0#
                                .FlowSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyFlow, .FlowType, ArgTemp49, ArgTemp50, ArgTemp51, ArgTemp52, ArgTemp53, ArgTemp54)
                                ' Example: a control value of 10 with a multiplier of 1.2 gives
                                ' FlowSolver = 12.
                                .FlowSolver = .FlowSolver * .SlurryFlowMultiplier
                                'If impact had this set to other than legs, there might be pressure change prior to flow change rendering this condition moot.
                                Select Case .Position
                                    Case PositionEnum.JuncFlows
                                        ArgTemp56 = JctObj(jctI).FlowJct
                                        ArgTemp58 = 0.99999
                                        If Not NearRealNumbers(ArgTemp56, .FlowSolver, ArgTemp58) Then
                                            JctObj(jctI).FlowJct = .FlowSolver 'assign the solver flow value to the junction output value
                                            PressureChange = True
                                        End If 'not NearRealNumbers

                                    Case PositionEnum.JuncFlows_Input
                                        ArgTemp56 = JctObj(jctI).FlowJct
                                        ' For the input position, the junction flow takes the
                                        ' opposite sign, so 12 becomes -12. For any other
                                        ' Position, FlowJct is left unchanged.
                                        ArgTemp57 = -.FlowSolver
                                        ArgTemp58 = 0.99999
                                        If Not NearRealNumbers(ArgTemp56, ArgTemp57, ArgTemp58) Then
                                            JctObj(jctI).FlowJct = -.FlowSolver 'assign the solver flow value to the junction output value
                                            PressureChange = True
                                        End If 'not NearRealNumbers

                                End Select
                                'decision to close is when calculated flow from solver is less than nonexistant or closed set point flow value
                                If JctObj(jctI).FlowJct = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then

                                    JctObj(jctI).SpecialConditionSolver = 1
                                    ClearMessageList = True

                                ElseIf JctObj(jctI).FlowJct <> 0.0# And JctObj(jctI).SpecialConditionSolver = 1 Then

                                    JctObj(jctI).SpecialConditionSolver = 0
                                    ClearMessageList = True

                                End If

                            End If
                        End With


                    Case JunctionEnum.JctTypePressureKnown
                        With .JPresKnown

                            If .TransientExists Then
                                .LastPressure = .PressureSolver
                                ' A known pressure goes straight to the output and raises no
                                ' change flag.
                                .PressureSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .PressureSteady, -1, -1, False, False, False, 1, 0.0#)
                                JctObj(jctI).OutputPressureStag = .PressureSolver
                            End If
                        End With


                    Case JunctionEnum.jctTypePump
                        With .JPump
                            If .TransientExists Then

                                Select Case .PumpType

                                    Case 0
                                        Select Case .ControlType

                                            Case 0
                                                .SpeedSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadySpeed, -1, -1, False, False, False, 1, 0.0#)
                                                'Zero speed should not be a condition with a positive displacement pump.
                                                If .SpeedSolver = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then
                                                    JctObj(jctI).SpecialConditionSolver = 2 'This will cause the code to solve FQDP
                                                    ClearMessageList = True
                                                ElseIf .SpeedSolver <> 0.0# And JctObj(jctI).SpecialConditionSolver = 2 Then
                                                    JctObj(jctI).SpecialConditionSolver = 0
                                                    ClearMessageList = True
                                                End If
                                            Case 1 'One positive displacement pump at flow setting.
                                                ' Flow per pump times the number of parallel pumps
                                                ' times the slurry multiplier. For example, 5 per
                                                ' pump with 3 pumps and a multiplier of 1 gives 15.
                                                .PumpFlowSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyFlowOnePump, 0, -1, False, False, False, 1, 0.0#) * .NumberParallelPumps
                                                .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier
                                                ArgTemp56 = JctObj(jctI).FlowJct
                                                ArgTemp58 = 0.99999
                                                If Not NearRealNumbers(ArgTemp56, .PumpFlowSolver, ArgTemp58) Then
                                                    JctObj(jctI).FlowJct = .PumpFlowSolver
                                                    PressureChange = True
                                                End If 'not NearRealNumbers

                                                'chek for zero flow special conditions.
                                                If .PumpFlowSolver = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then
                                                    JctObj(jctI).SpecialConditionSolver = 1
                                                    ClearMessageList = True
                                                ElseIf .PumpFlowSolver <> 0.0# And JctObj(jctI).SpecialConditionSolver = 1 Then
                                                    JctObj(jctI).SpecialConditionSolver = 0
                                                    ClearMessageList = True
                                                End If
                                            Case 2
                                                .PumpFlowSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyFlowOnePump, 1, -1, False, False, False, 1, 0.0#) * .NumberParallelPumps
                                                .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier
                                                ArgTemp56 = JctObj(jctI).FlowJct
                                                ArgTemp58 = 0.99999
                                                If Not NearRealNumbers(ArgTemp56, .PumpFlowSolver, ArgTemp58) Then
                                                    JctObj(jctI).FlowJct = .PumpFlowSolver
                                                    PressureChange = True
                                                End If 'not NearRealNumbers
                                                'chek for zero flow special conditions.
                                                If .PumpFlowSolver = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then
                                                    JctObj(jctI).SpecialConditionSolver = 1
                                                    ClearMessageList = True
                                                ElseIf .PumpFlowSolver <> 0.0# And JctObj(jctI).SpecialConditionSolver = 1 Then
                                                    JctObj(jctI).SpecialConditionSolver = 0
                                                    ClearMessageList = True
                                                End If
                                            Case 3
                                                boundaryFlowSolverHolder = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyPressureDownstream, -1, 0, False, False, False, 1, 0.0#)

                                                ArgTemp58 = 0.99999
                                                ' The comparison must come before the assignment on
                                                ' the next line. Once the value is overwritten, no
                                                ' change could be detected.
                                                If Not NearRealNumbers(boundaryFlowSolverHolder, .DischargePressureSolver, ArgTemp58) Then
                                                    PressureSetChanged = True
                                                End If 'not NearRealNumbers

                                                .DischargePressureSolver = boundaryFlowSolverHolder

                                            Case 4
                                                boundaryFlowSolverHolder = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyPressureDownstream, -1, 1, False, False, False, 1, 0.0#)

                                                ArgTemp58 = 0.99999
                                                If Not NearRealNumbers(boundaryFlowSolverHolder, .DischargePressureSolver, ArgTemp58) Then
                                                    PressureSetChanged = True
                                                End If 'not NearRealNumbers

                                                .DischargePressureSolver = boundaryFlowSolverHolder

                                            Case 5
                                                ' Suction pressure becomes the junction's stagnation
                                                ' pressure directly, with no change flag.
                                                .SuctionPressureSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyPressureUpstream, -1, 0, False, False, False, 1, 0.0#)
                                                JctObj(jctI).OutputPressureStag = .SuctionPressureSolver
                                            Case 6
                                                .SuctionPressureSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyPressureUpstream, -1, 1, False, False, False, 1, 0.0#)
                                                JctObj(jctI).OutputPressureStag = .SuctionPressureSolver
                                        End Select

                                    Case 1

                                        .PumpFlowSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyFlowOnePump, 0, -1, False, False, False, 1, 0.0#) * .NumberParallelPumps
                                        .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier
                                        ArgTemp56 = JctObj(jctI).FlowJct
                                        ArgTemp58 = 0.99999
                                        If Not NearRealNumbers(ArgTemp56, .PumpFlowSolver, ArgTemp58) Then
                                            JctObj(jctI).FlowJct = .PumpFlowSolver
                                            PressureChange = True
                                        End If 'not NearRealNumbers

                                        'chek for zero flow special conditions.
                                        If .PumpFlowSolver = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then
                                            JctObj(jctI).SpecialConditionSolver = 1
                                            ClearMessageList = True
                                        ElseIf .PumpFlowSolver <> 0.0# And JctObj(jctI).SpecialConditionSolver = 1 Then
                                            JctObj(jctI).SpecialConditionSolver = 0
                                            ClearMessageList = True
                                        End If

                                    Case 2

                                        .PumpFlowSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyFlowOnePump, 1, -1, False, False, False, 1, 0.0#) * .NumberParallelPumps
                                        .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier
                                        ArgTemp56 = JctObj(jctI).FlowJct
                                        ArgTemp58 = 0.99999
                                        If Not NearRealNumbers(ArgTemp56, .PumpFlowSolver, ArgTemp58) Then
                                            JctObj(jctI).FlowJct = .PumpFlowSolver
                                            PressureChange = True
                                        End If 'not NearRealNumbers

                                        'chek for zero flow special conditions.
                                        If .PumpFlowSolver = 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then
                                            JctObj(jctI).SpecialConditionSolver = 1
                                            ClearMessageList = True
                                        ElseIf .PumpFlowSolver <> 0.0# And JctObj(jctI).SpecialConditionSolver = 1 Then
                                            JctObj(jctI).SpecialConditionSolver = 0
                                            ClearMessageList = True
                                        End If

                                    Case 3

                                        ' Example: a rise of 20 per pump with 2 pumps in series
                                        ' gives 40.
                                        .PressureRiseSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyPressureRise, -1, 0, True, False, False, 1, 0.0#) * .NumberSeriesPumps

                                    Case 4

                                        .PressureRiseSolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyPressureRise, -1, 1, True, False, False, 1, 0.0#) * .NumberSeriesPumps
                                End Select

                            End If 'on transient exists
                        End With


                    Case JunctionEnum.JctTypeReliefValve
                        With .JReliefValve

                            ArgTemp64 = 0.0#
                            ' As with check valves, the state toggles: 1 becomes 0 with
                            ' ModelStatus 7, and 0 becomes 1 with ModelStatus 0.
                            CvChanged = ReliefValveStateChange(jctI, ArgTemp64)
                            If CvChanged = True Then
                                Select Case .ValveState
                                    Case 1
                                        .ValveState = 0
                                        JctObj(jctI).ModelStatus = 7

                                    Case 0
                                        .ValveState = 1
                                        JctObj(jctI).ModelStatus = 0
                                        pIndex = JctObj(jctI).PipeIndex(1)
                                        ' Only an exit-type junction with crack pressure type 1
                                        ' gets its stagnation pressure reset to the back pressure,
                                        ' converted from its stored units.
                                        If Is_Exit_Type(jctI) Then
                                            Select Case .CrackPressureType
                                                Case 1
                                                    JctObj(jctI).OutputPressureStag = UNITS.ConvertPressure(.BackPressure, .BackPressureUnits, "", -1.0F)
                                            End Select
                                        End If
                                End Select
                            End If
                        End With

                    Case JunctionEnum.JctTypeTank
                        ' Tank handling is delegated and receives the same time values and status
                        ' flags used by the other junction types.
                        TransientUpdateTank(jctI, CurrentTime, CurrentTimeStep, _
                                            TimePlusDeltaT, Tank1PressureChanged, _
                                            CvChanged, ClearMessageList, StopTimeStep)
                    Case JunctionEnum.JctTypeSpray
                        With .JSpray
                            If .TransientExists Then
                                ' LastCdA keeps the previous step's value before CdASolver is
                                ' replaced.
                                .LastCdA = .CdASolver
                                Select Case .LossType
                                    Case 0

                                        .CdASolver = GetControlParameterValue(jctI, TimePlusDeltaT, .SteadyCdA, -1, -1, False, False, False, 1, 0.0#)

                                End Select
                                ' Example: 0.5 times 4 gives a CdASolver of 2.0. Any result at or
                                ' below zero is treated as closed below.
                                .CdASolver = .CdASolver * .SpargerHolesSolver
                                If .CdASolver > 0.0# Then
                                    'control is now implemented in subroutine GetControlParameterValue
                                End If
                                'handle junction opening from state = 1 to state = 0
                                If .CdASolver > 0.0# And JctObj(jctI).SpecialConditionSolver = 1 Then
                                    JctObj(jctI).SpecialConditionSolver = 0
                                    ClearMessageList = True
                                    ReinitializeConditions = True
                                    ' Only sprays that switch state are marked for the
                                    ' reinitialization pass after the loop.
                                    TransientJctHasBeenChecked(jctI) = True
                                    .RSpray = boundaryFlowSolverHolder

                                    'handle junction closing from state = 0 to state = 1 (if junction previously open)
                                ElseIf .CdASolver <= 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then

                                    JctObj(jctI).SpecialConditionSolver = 1
                                    ClearMessageList = True
                                    ReinitializeConditions = True
                                    TransientJctHasBeenChecked(jctI) = True
                                    .RSpray = -1
                                ElseIf Len(JctObj(jctI).JctClosedBy) > 0 Then
                                    .RSpray = -1
                                ElseIf .CdASolver > 0.0# And JctObj(jctI).SpecialConditionSolver = 0 Then
                                    .RSpray = boundaryFlowSolverHolder
                                Else
                                    .RSpray = -1
                                End If
                            End If 'Junction transient exists
                        End With


                    Case JunctionEnum.JctTypeThreeWayValve
                        With .JThreeWayValve
                            If .TransientExists Then
                                ArgTemp65 = 0.0#
                                ArgTemp66 = -1
                                ArgTemp67 = -1
                                ArgTemp68 = False
                                ArgTemp69 = False
                                ArgTemp70 = False
                                ArgTemp71 = 1
                                ArgTemp72 = 0.0#
                                .SetSolverLossValue(GetControlParameterValue(jctI, TimePlusDeltaT, ArgTemp65, ArgTemp66, ArgTemp67, ArgTemp68, ArgTemp69, ArgTemp70, ArgTemp71, ArgTemp72))
                                ' Holds the previous state so that ClearMessageList is raised only
                                ' when the state actually changes.
                                VaporSpecialCondition = JctObj(jctI).SpecialConditionSolver
                                ' Both values zero gives state 1, only the first zero gives 3,
                                ' only the second zero gives 4, and otherwise the state is 0.
                                If .Cv1Solver = 0.0# And .Cv2Solver = 0.0# Then
                                    JctObj(jctI).SpecialConditionSolver = 1
                                ElseIf .Cv1Solver = 0.0# Then
                                    JctObj(jctI).SpecialConditionSolver = 3 'actually leg 1 - but flag implies leg curve value =1
                                ElseIf .Cv2Solver = 0.0# Then
                                    JctObj(jctI).SpecialConditionSolver = 4
                                Else
                                    JctObj(jctI).SpecialConditionSolver = 0
                                End If
                                If JctObj(jctI).SpecialConditionSolver <> VaporSpecialCondition Then ClearMessageList = True
                            End If 'not TransientExists
                        End With

                End Select

                ' CvChanged is overwritten by every check valve, relief valve and tank and is
                ' never reset between junctions. OR-ing it into BCheckValve on every pass is what
                ' keeps an earlier valve change from being lost when a later junction reports no
                ' change.
                BCheckValve = BCheckValve Or CvChanged

                'outputs are being copied in here prior to final updates to pipes and tanks causing problems downstream with special cases of changing
                'flow directions in pipes having updated fluid property data about the tanks.
                .TransientUpdate()

            End With
        Next jctI

        ' There are two paths. If any junction changed state (ClearMessageList) or any valve
        ' toggled (BCheckValve), model status, leg status and configuration are rebuilt from
        ' scratch. Otherwise only leg status is refreshed and the flags raised in the loop decide
        ' what is remapped.
        If ClearMessageList Or BCheckValve Then

            'does no good to allow resubmerge assessment after deciding to shut check valve off to solve FQDP condition.
            ClearClosedByFlags()

            ArgTemp73 = False
            ArgTemp74 = False
            ArgTemp75 = False
            ' SetModelStatus runs twice with different flag sets, after the closed-by flags are
            ' cleared. Keep this order so the second pass sees the state the first pass leaves.
            SetModelStatus(ArgTemp73, ArgTemp74, ArgTemp75)

            ArgTemp76 = True
            ArgTemp77 = False
            ArgTemp78 = True
            SetModelStatus(ArgTemp76, ArgTemp77, ArgTemp78)

            ArgTemp79 = False
            DetermineLegStatus(ArgTemp79)

            ArgTemp80 = False
            ChkConfig(ArgTemp80)

            ResetControlledDischargePressureJcts()

            'clear legs and set leg flow
            For i = 1 To NumSolverLegObjs
                ' Only legs of type Set have their flow reloaded from the known flows in the leg.
                ' Every other leg keeps its current FlowLeg until MapKnownFlows runs.
                If SolverLegObj(i).LegType = CLegObject.LegTypeEnum.legtypeSet Then
                    SolverLegObj(i).FlowLeg = FindKnownFlowInLeg(i)
                End If
            Next

            ClearChokeStatus()

            MapKnownFlows(CalledDuringTankUpdate)

            If (COMPDATA.NumberOfComponentTypes(17) + COMPDATA.NumberOfComponentTypes(18)) > 0 Then
                UpdatePumpDPArrays()
            End If

        Else

            ArgTemp81 = False
            ' On the light path, leg status is always refreshed. Set-leg flows, choke status and
            ' sum-dependent leg types are reset only when a known flow changed beyond tolerance
            ' (PressureChange).
            DetermineLegStatus(ArgTemp81)

            If PressureChange Then

                For i = 1 To NumSolverLegObjs
                    If SolverLegObj(i).LegType = CLegObject.LegTypeEnum.legtypeSet Then
                        SolverLegObj(i).FlowLeg = FindKnownFlowInLeg(i)
                    End If
                Next

                ClearChokeStatus()

                ClearSumDependentLegTypes()

            End If

            If PressureSetChanged Then

                ' PressureSetChanged matters only on the light path. The full path always calls
                ' ResetControlledDischargePressureJcts.
                ResetControlledDischargePressureJcts()

            End If

            ' MapKnownFlows runs on both paths and must follow the set-leg flow reload so that it
            ' maps the new values.
            MapKnownFlows(CalledDuringTankUpdate)

            'Here is where the flow group code goes and then the pressure assignments
            MapFlowGroups()

            ' Flow groups must be mapped before their pressures are checked.
            CheckFlowGroupsForPressures()

        End If 'reinitializeconditions

        ' This pass runs after either path and scans every junction, even when LocalJctIndex
        ' limits the main loop. It acts only on sprays that switched open or closed during this
        ' call. A spray with an equation number gets a positive RSpray scaled by DesignFactor, for
        ' example 4.0 * 1.1 = 4.4. The -1 closed marker is left as it is because only values above
        ' zero are scaled. A spray without an equation number gets its exit pressure as its
        ' stagnation pressure.
        If ReinitializeConditions Then

            For jctI = 1 To MaxJctIndex
                If JctObj(jctI).JctType = JunctionEnum.JctTypeSpray And TransientJctHasBeenChecked(jctI) Then
                    With JctObj(jctI).JSpray
                        If JctObj(jctI).JctEqnNumber <> 0 Then
                            If .RSpray > 0.0# Then
                                .RSpray = .RSpray * JctObj(jctI).DesignFactor
                            End If
                        Else
                            JctObj(jctI).OutputPressureStag = .ExitPressureSolver
                        End If
                    End With
                End If
            Next jctI
        End If
    End Sub


#End Region

End Module
