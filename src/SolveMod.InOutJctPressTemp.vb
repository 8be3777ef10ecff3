' Sorts network junctions for the flow solver by whether their flow, pressure or temperature is
' known, whether they are exit types, and whether a pump is controlling pressure. It also reports
' a junction's inlet and outlet pressure and temperature, and fills the diagonal of the solver's
' Jacobian. All of it reads shared module-level state: the junction array JctObj, the pipe array
' PipeObj and the solver leg array SolverLegObj, so these must hold a current solution first. The
' pressure and temperature readers first pick raw inlet and outlet values by junction type, taken
' either from the junction itself or from the ends of its adjoining pipes. They then pick or
' correct one value according to the requested direction. Junction solution statuses 8, 9 and 10
' replace a result with the GetSpecialOutputFlags(4, False) value, and Option Compare Text makes
' string tests such as the temperature direction names ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod


    Public Function HToPJctAvg(ByRef JctIndex As Integer, ByVal GPipe As Single, Optional ByRef OKZero As Boolean = True, Optional ByRef UsePartialPipe As Boolean = False) As Single

    End Function

    ''' <summary>
    ''' True only when all three nested tests pass: junction type 17, a pump set up as a discharge
    ''' pressure controller, and a PumpCtrlState of 5 or higher. Any other junction gives False.
    ''' </summary>
    Public Function JctIsControlDischargePressurePump(ByRef JctIndex As Integer) As Boolean

        '*** Returns true for pump junction that is controlling discharge pressure

        JctIsControlDischargePressurePump = False

        If JctObj(JctIndex).JctType = 17 Then
            If JctObj(JctIndex).JPump.IsControlDischargePressurePump Then
                If PumpCtrlState(JctIndex) >= 5 Then
                    JctIsControlDischargePressurePump = True
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Mirrors the discharge test above but uses the suction pressure setting, with the same type
    ''' 17 and control state of 5 or more required.
    ''' </summary>
    Public Function JctIsControlSuctionPressurePump(ByRef JctIndex As Integer) As Boolean

        '*** Returns true for pump junction that is controlling suction pressure

        JctIsControlSuctionPressurePump = False

        If JctObj(JctIndex).JctType = 17 Then
            If JctObj(JctIndex).JPump.IsControlSuctionPressurePump Then
                If PumpCtrlState(JctIndex) >= 5 Then
                    JctIsControlSuctionPressurePump = True
                End If
            End If
        End If

    End Function
    Private Function IsSubmergedPump(ByRef JctIndex As Integer) As Boolean

        If ErrorTrap Then On Error GoTo Err_Renamed

        Exit Function

    Err_Renamed:

    End Function

    ''' <summary>
    ''' Works in two stages. The Select on JctType fills InPress and OutPress, and sometimes
    ''' InFactor, OutFactor, IsStatic and SetTo0. The Select on Direction then turns these into the
    ''' result. Directions 1 and 2 give inlet or outlet pressure less the dynamic part from
    ''' JctDynPress, 3 and 4 give the raw values, 5 gives the larger and 6 the smaller of the two.
    ''' </summary>
    Public Function InOutJctPress(ByRef JctIndex As Integer, ByRef Direction As Integer) As Single

        Dim PipeIndex, PipeIndex2 As Integer
        Dim PipeEnd, PipeEnd2 As Integer
        Dim InPress, OutPress As Single
        Dim DPJct As Single
        Dim JctLeg, JctLegPos As Integer
        ' A case sets this to 0 to skip the dynamic pressure subtraction on the inlet under
        ' Direction 1, and OutFactor does the same for the outlet under Direction 2.
        Dim InFactor As Integer = 1
        ' When set, Direction 1 returns GetSpecialOutputFlags(3, False) instead of a computed
        ' inlet pressure.
        Dim IsStatic As Boolean
        Dim OutFactor As Integer = 1
        IsStatic = False
        ' When set, Direction 2 returns GetSpecialOutputFlags(3, False); only the multi-pipe
        ' branch of types 2 and 4 sets it.
        Dim SetTo0 As Boolean = False

        With JctObj(JctIndex)
            ' First and second connected pipes; most two-pipe cases read the first as the inlet
            ' side and the second as the outlet side.
            PipeIndex = .PipeIndex(1)
            PipeIndex2 = .PipeIndex(2)

            Select Case .JctType
                Case 1
                    '*** NEW 10_30_06
                    '*** New 11_1_06
                    If .NumberOfPipes = 2 And .FlowJct = 0 Then
                        PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                        PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        ' FindPipeEndpoint gives the end of each pipe that touches this junction.
                        ' If the first pipe ends here (end 2) it feeds the junction and supplies
                        ' the inlet; otherwise the roles of the two pipes swap.
                        If PipeEnd = 2 Then
                            '*** 11_1_06
                            InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                            OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                        Else
                            OutPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                            InPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                        End If
                    Else
                        '*** Vetted 3/6/06
                        JctLeg = .JctInWhichLeg
                        If JctLeg = 0 Then '*** This is not a solver leg
                            '*** Added 1/19/06
                            InPress = .OutputPressureStag
                            OutPress = .OutputPressureStag
                        ElseIf SolverLegObj(JctLeg).ChokeStatus <= enumChokeStatus.UNCHOKED Then
                            InPress = .OutputPressureStag
                            OutPress = .OutputPressureStag
                        Else
                            ' Only a choked solver leg reaches here. The junction's position in
                            ' that leg locates the pipe next to it, and a position of zero or less
                            ' falls back to the junction's own stagnation pressure.
                            JctLegPos = .LegPositionIndex
                            If JctLegPos <= 0 Then
                                InPress = .OutputPressureStag
                                OutPress = .OutputPressureStag
                            Else
                                ' For a leg flowing in its integration direction (FlowLeg zero or
                                ' more) the pipe at JctLegPos is taken; for reverse flow the one
                                ' after it is taken. For example, position 3 picks leg pipe 3 or
                                ' leg pipe 4.
                                If SolverLegObj(JctLeg).FlowLeg >= 0 Then
                                    PipeIndex = SolverLegObj(JctLeg).PipeIndex(JctLegPos)
                                Else
                                    PipeIndex = SolverLegObj(JctLeg).PipeIndex(JctLegPos + 1)
                                End If
                                If PipeObj(PipeIndex).ChokeStatus = ChokeParams.UNCHOKED Then
                                    InPress = .OutputPressureStag
                                    OutPress = .OutputPressureStag
                                ElseIf PipeObj(PipeIndex).JctIndexAtPipeEnd(2) = JctIndex Then
                                    InPress = .OutputPressureStag - DP_Out(PipeIndex)
                                    OutPress = InPress
                                ElseIf PipeObj(PipeIndex).JctIndexAtPipeEnd(1) = JctIndex Then
                                    InPress = .OutputPressureStag - DP_In(PipeIndex)
                                    OutPress = InPress
                                End If
                            End If
                        End If
                    End If
                ' Two-pipe junction that reads the touching ends of its first and second pipes as
                ' inlet and outlet.
                Case 10
                    '*** 11_1_06
                    PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                    PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                    InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                    OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                Case 21 'Relief valve
                    Select Case .JReliefValve.ValveType
                        ' Relief valve type 2: the inlet is the junction pressure plus its own
                        ' drop DP_Jct, and the outlet is the exit pressure P_Exit. OutFactor 0
                        ' keeps the dynamic term off the outlet.
                        Case 2
                            InPress = .OutputPressureStag + DP_Jct(JctIndex)
                            OutPress = P_Exit(JctIndex)
                            OutFactor = 0
                        ' Type 3 also discharges to P_Exit, but IsStatic makes Direction 1 return
                        ' the flag value.
                        Case 3
                            InPress = .OutputPressureStag
                            OutPress = P_Exit(JctIndex)
                            OutFactor = 0
                            IsStatic = True
                        Case 1
                            '*** 11_1_06
                            PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                            PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                            InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                            OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                    End Select
                    '
                Case 9
                    ' For a junction accepted by JctIsPRV, JctIsPSV or JctIsFCV, each pipe's
                    ' status decides its side. An inlet pipe with status 8 or 9, or an outlet pipe
                    ' with status 8 or 10, gives the GetSpecialOutputFlags(4, False) value instead
                    ' of a pipe-end pressure.
                    If JctIsPRV(JctIndex) Or JctIsPSV(JctIndex) Or JctIsFCV(JctIndex) Then
                        If (PipeObj(PipeIndex).SolutionStatus <> 8 And PipeObj(PipeIndex).SolutionStatus <> 9) Then
                            PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                            InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                        Else
                            InPress = GetSpecialOutputFlags(4, False)
                        End If
                        If (PipeObj(PipeIndex2).SolutionStatus <> 8 And PipeObj(PipeIndex2).SolutionStatus <> 10) Then
                            PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                            OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                        Else
                            OutPress = GetSpecialOutputFlags(4, False)
                        End If
                    Else
                        PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                        PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                        OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                    End If

                Case 17 'Pump
                    ' A pump that JctIsFlowPump rejects, with no special solver condition, gets an
                    ' outlet of junction pressure plus the rise from CompressorDP at the first
                    ' pipe's flow. Otherwise the outlet is the junction pressure less DP_In of the
                    ' second pipe.
                    If Not JctIsFlowPump(JctIndex) And .SpecialConditionSolver = 0 Then
                        InPress = .OutputPressureStag
                        '*** Added 2/16/06
                        OutPress = .OutputPressureStag + CompressorDP(JctIndex, PipeObj(PipeIndex).OutputFlowPipe, False, -1, False, False, -1)
                    Else
                        InPress = .OutputPressureStag
                        OutPress = .OutputPressureStag - DP_In(PipeIndex2)
                    End If

                Case 2, 4

                    '*** Added 1/19/06
                    If .NumberOfPipes = 1 Then
                        ' With one pipe, and DP_Jct above the GetSpecialOutputFlags(0, True)
                        ' threshold, DP_Jct is added on the inlet side when the signed pipe index
                        ' is positive, or taken off the outlet side when it is negative. For
                        ' example, junction pressure 100 and DPJct 5 with a positive index give
                        ' inlet 105 and outlet 100.
                        DPJct = DP_Jct(JctIndex)
                        If DPJct > GetSpecialOutputFlags(0, True) Then
                            If .PipeIndexSigned(1) > 0 Then
                                InPress = .OutputPressureStag + DPJct
                                OutPress = .OutputPressureStag
                            Else
                                InPress = .OutputPressureStag
                                OutPress = .OutputPressureStag - DPJct
                            End If
                        ' At or below the threshold, the DP_Jct result itself becomes the inlet
                        ' pressure (positive index) or the outlet pressure (negative index).
                        ElseIf .PipeIndexSigned(1) > 0 Then
                            InPress = DPJct
                            OutPress = .OutputPressureStag
                        Else
                            InPress = .OutputPressureStag
                            OutPress = DPJct
                        End If
                    Else
                        ' With more than one pipe both sides are the junction pressure, and
                        ' IsStatic and SetTo0 make Directions 1 and 2 return the flag value.
                        InPress = .OutputPressureStag
                        OutPress = .OutputPressureStag
                        IsStatic = True
                        SetTo0 = True
                    End If

                Case 16 'Spray

                    If .NumberOfPipes = 1 Then
                        PipeIndex = .PipeIndex(1)
                        DPJct = DP_Jct(JctIndex)
                        If DPJct > GetSpecialOutputFlags(0, True) Then
                            If .PipeIndexSigned(1) > 0 Then
                                ' The sign of the signed pipe index times the pipe flow decides
                                ' whether DPJct is added or subtracted, reading Sign(..., True) as
                                ' +1 or -1 the way JacobianDiag does. For example, pressure 50,
                                ' DPJct 4, a positive index and negative flow give inlet 46. The
                                ' side that keeps the junction pressure has its dynamic factor
                                ' cleared.
                                InPress = .OutputPressureStag + DPJct * Sign(.PipeIndexSigned(1) * PipeObj(PipeIndex).OutputFlowPipe, True)
                                OutPress = .OutputPressureStag
                                OutFactor = 0
                            Else
                                InPress = .OutputPressureStag
                                OutPress = .OutputPressureStag + DPJct * Sign(.PipeIndexSigned(1) * PipeObj(PipeIndex).OutputFlowPipe, True)
                                InFactor = 0
                            End If
                        ElseIf .PipeIndexSigned(1) > 0 Then
                            InPress = DPJct
                            OutPress = .OutputPressureStag
                        Else
                            InPress = .OutputPressureStag
                            OutPress = DPJct
                        End If
                    Else
                        ' A spray junction with more than one pipe discharges to P_Exit, with no
                        ' outlet dynamic term and IsStatic set.
                        InPress = .OutputPressureStag
                        OutPress = P_Exit(JctIndex)
                        OutFactor = 0
                        IsStatic = True
                    End If
                Case 7, 27
                    '*** Added 2/7/06
                    If .NumOpenLegsAtJct > 2 Then
                        ' With more than two open legs both sides are the junction pressure;
                        ' otherwise the choked-leg lookup is the same as for type 1 above.
                        InPress = .OutputPressureStag
                        OutPress = .OutputPressureStag
                    Else
                        '*** Vetted 3/6/06
                        JctLeg = .JctInWhichLeg
                        If JctLeg = 0 Then '*** This is not a solver leg
                            '*** Added 1/19/06
                            InPress = .OutputPressureStag
                            OutPress = .OutputPressureStag
                        ElseIf SolverLegObj(JctLeg).ChokeStatus <= enumChokeStatus.UNCHOKED Then
                            InPress = .OutputPressureStag
                            OutPress = .OutputPressureStag
                        Else
                            JctLegPos = .LegPositionIndex
                            If JctLegPos <= 0 Then
                                InPress = .OutputPressureStag
                                OutPress = .OutputPressureStag
                            Else
                                If SolverLegObj(JctLeg).FlowLeg >= 0 Then
                                    PipeIndex = SolverLegObj(JctLeg).PipeIndex(JctLegPos)
                                Else
                                    PipeIndex = SolverLegObj(JctLeg).PipeIndex(JctLegPos + 1)
                                End If
                                If PipeObj(PipeIndex).ChokeStatus = ChokeParams.UNCHOKED Then
                                    InPress = .OutputPressureStag
                                    OutPress = .OutputPressureStag
                                ElseIf PipeObj(PipeIndex).JctIndexAtPipeEnd(2) = JctIndex Then
                                    InPress = .OutputPressureStag - DP_Out(PipeIndex)
                                    OutPress = InPress 'quick mod.
                                ElseIf PipeObj(PipeIndex).JctIndexAtPipeEnd(1) = JctIndex Then
                                    InPress = .OutputPressureStag - DP_In(PipeIndex)
                                    OutPress = InPress 'quick mod.
                                End If
                            End If
                        End If
                    End If
                Case 8 'Valve
                    ' An exit-type valve (ExitType -1) takes the inlet as junction pressure plus
                    ' DP_Out of the first pipe and the outlet as the junction pressure, with no
                    ' outlet dynamic term; otherwise the two pipe ends are read. The orifice case
                    ' below uses the same rule.
                    If .JValve.ExitType = -1 Then
                        InPress = .OutputPressureStag + DP_Out(PipeIndex)
                        OutPress = .OutputPressureStag
                        OutFactor = 0
                    Else
                        PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                        PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                        OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                    End If
                Case 12 'Orifice
                    If .JOrifice.ExitType = -1 Then
                        InPress = .OutputPressureStag + DP_Out(PipeIndex)
                        OutPress = .OutputPressureStag
                        OutFactor = 0
                    Else
                        PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                        PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                        OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                    End If

                Case 3
                    PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                    ' Type 3 has one pipe. Its touching end is the inlet when the signed index is
                    ' positive and the outlet when it is negative, and the junction pressure fills
                    ' the other side.
                    If .PipeIndexSigned(1) > 0 Then
                        InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                        OutPress = .OutputPressureStag
                    Else
                        InPress = .OutputPressureStag
                        OutPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                    End If
                Case 28
                Case Else
                    '*** Many of the above cases can be simplified to look like this.

                    If IsDeadEndType(JctIndex) Then
                        ' Dead-end junctions, as judged by IsDeadEndType, use their own pressure
                        ' on both sides; every other type here reads the touching ends of the
                        ' first and second pipes.
                        InPress = .OutputPressureStag
                        OutPress = .OutputPressureStag
                    Else
                        PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                        PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        InPress = PipeObj(PipeIndex).OutputPressureStag(PipeEnd)
                        OutPress = PipeObj(PipeIndex2).OutputPressureStag(PipeEnd2)
                    End If
            End Select

            Select Case Direction
                Case 1, 3 'In Press determined by InPress
                    ' Statuses 8 and 10 replace the inlet result with the flag value; for outlets
                    ' below, statuses 8 and 9 do.
                    If (.SolutionStatus = 8 Or .SolutionStatus = 10) Then
                        InOutJctPress = GetSpecialOutputFlags(4, False)
                    ElseIf Direction = 1 Then
                        ' For example, InPress 200 and a JctDynPress of 12 give 188, or 200 when
                        ' InFactor is 0.
                        InOutJctPress = InPress - JctDynPress(JctIndex, 1) * InFactor
                        If IsStatic Then
                            InOutJctPress = GetSpecialOutputFlags(3, False)
                        End If
                    ElseIf Direction = 3 Then
                        InOutJctPress = InPress
                    End If
                Case 2, 4 ' Out Press determined by OutPress
                    If (.SolutionStatus = 8 Or .SolutionStatus = 9) Then
                        InOutJctPress = GetSpecialOutputFlags(4, False)
                    ElseIf Direction = 2 Then
                        InOutJctPress = OutPress - JctDynPress(JctIndex, 2) * OutFactor
                        If SetTo0 Then
                            InOutJctPress = GetSpecialOutputFlags(3, False)
                        End If
                    ElseIf Direction = 4 Then
                        InOutJctPress = OutPress
                    End If
                Case 5, 6
                    ' For 5 and 6 a status picks one side: 10 returns OutPress, 9 returns InPress
                    ' and 8 returns the flag value. Otherwise the result is the larger (5) or
                    ' smaller (6) of the two, so 120 and 95 give 120 or 95.
                    If .SolutionStatus = 8 Then
                        InOutJctPress = GetSpecialOutputFlags(4, False)
                    ElseIf .SolutionStatus = 10 Then
                        InOutJctPress = OutPress
                    ElseIf .SolutionStatus = 9 Then
                        InOutJctPress = InPress
                    ElseIf Direction = 5 Then
                        InOutJctPress = Maximum(InPress, OutPress)
                    Else 'If Direction = 6 Then
                        InOutJctPress = Minimum(InPress, OutPress)
                    End If
            End Select

        End With

    End Function

    ''' <summary>
    ''' Picks inlet and outlet temperatures by junction type, stagnation by default or static when
    ''' StaticProps is True. It then returns by Direction: "Inlet", "Outlet" or "Accross" (outlet
    ''' minus inlet). Any other string leaves the Single result at its default of zero.
    ''' </summary>
    Private Function InOutJctTemp(ByRef JctIndex As Integer, ByRef Direction As String, Optional ByRef StaticProps As Boolean = False) As Single

        Dim PipeIndex, PipeIndex2, PipeEnd2, PipeEnd As Integer
        Dim InTemp, OutTemp As Single

        With JctObj(JctIndex)

            Select Case .JctType
                ' Types 2 and 11 give the junction stagnation temperature even when StaticProps is
                ' set.
                Case 2, 11
                    InTemp = .OutputTemperatureStag
                    OutTemp = InTemp

                Case 4
                    ' Type 4 keeps a stored static temperature and uses it directly.
                    If StaticProps Then
                        InTemp = .OutputTemperatureStatic
                    Else
                        InTemp = .OutputTemperatureStag
                    End If
                    OutTemp = InTemp

                Case 3 'Mass Flow Junction
                    ' Mass flow junction: position 0 uses the junction temperature, less
                    ' JctDynTemperature for static; position 1 reads the touching end of the first
                    ' pipe.
                    If .JFlowKnown.Position = 0 Then
                        If Not StaticProps Then
                            InTemp = .OutputTemperatureStag
                        Else
                            ' The Direction string is passed on so the dynamic part matches the
                            ' side asked for.
                            InTemp = .OutputTemperatureStag - JctDynTemperature(JctIndex, Direction)
                        End If
                        OutTemp = InTemp
                    ElseIf .JFlowKnown.Position = 1 Then
                        PipeIndex = .PipeIndex(1)
                        PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                        If Not StaticProps Then
                            InTemp = PipeObj(PipeIndex).OutputTemperatureStag(PipeEnd)
                        Else
                            InTemp = PipeObj(PipeIndex).OutputTemperatureStatic(PipeEnd)
                        End If
                        OutTemp = InTemp
                    End If
                Case 1, 7
                    If Not StaticProps Then
                        InTemp = .OutputTemperatureStag
                        OutTemp = InTemp
                    Else
                        InTemp = .OutputTemperatureStag - JctDynTemperature(JctIndex, Direction)
                        OutTemp = InTemp
                    End If
                Case Else
                    PipeIndex = .PipeIndex(1)
                    PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)

                    ' With one pipe, its end serves as both inlet and outlet, so "Accross" gives
                    ' 0.
                    If .NumberOfPipes > 1 Then
                        PipeIndex2 = .PipeIndex(2)
                        PipeEnd2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                    Else
                        PipeIndex2 = PipeIndex
                        PipeEnd2 = PipeEnd
                    End If
                    If Not StaticProps Then
                        InTemp = PipeObj(PipeIndex).OutputTemperatureStag(PipeEnd)
                        OutTemp = PipeObj(PipeIndex2).OutputTemperatureStag(PipeEnd2)
                    Else
                        With PipeObj(PipeIndex)
                            ' Static temperature comes from TStatic, using the pipe end's
                            ' stagnation temperature, pressure, Mach number, gamma and Rg.
                            InTemp = TStatic(PipeIndex, .OutputTemperatureStag(PipeEnd), .OutputPressureStag(PipeEnd), .OutputMachNumber(PipeEnd), .OutputGamma(PipeEnd), .OutputRg(PipeEnd), -1)
                        End With
                        With PipeObj(PipeIndex2)
                            OutTemp = TStatic(PipeIndex2, .OutputTemperatureStag(PipeEnd2), .OutputPressureStag(PipeEnd2), .OutputMachNumber(PipeEnd2), .OutputGamma(PipeEnd2), .OutputRg(PipeEnd2), -1)
                        End With
                    End If
            End Select

            ' Option Compare Text makes these comparisons ignore case, so "INLET" matches too.
            If Direction = "Inlet" Then 'Inlet Temp
                If (.SolutionStatus = 8 Or .SolutionStatus = 10) Then
                    InOutJctTemp = GetSpecialOutputFlags(4, False)
                Else
                    InOutJctTemp = InTemp
                End If
            ElseIf Direction = "Outlet" Then 'Outlet Temp
                If (.SolutionStatus = 8 Or .SolutionStatus = 9) Then
                    InOutJctTemp = GetSpecialOutputFlags(4, False)
                Else
                    InOutJctTemp = OutTemp
                End If
            ElseIf Direction = "Accross" Then 'Temp Change
                If (.SolutionStatus = 8 Or .SolutionStatus = 10 Or .SolutionStatus = 9) Then
                    InOutJctTemp = GetSpecialOutputFlags(4, False)
                Else
                    ' For example, inlet 300 and outlet 320 give 20; the result is negative when
                    ' the outlet is below the inlet.
                    InOutJctTemp = OutTemp - InTemp
                End If
            End If

        End With

    End Function

    ''' <summary>
    ''' True for an exit valve or orifice (ExitType -1), a type 2 relief valve, an open type 3
    ''' relief valve with one open leg, or a pump with SubmergedPump -1; every other junction gives
    ''' False. With ErrorTrap set, an error jumps to the end and returns whatever had been set by
    ''' then.
    ''' </summary>
    Private Function Is_Exit_Type(ByRef JctIndex As Integer) As Boolean

        Dim TestJct As CJctCommon

        If ErrorTrap Then On Error GoTo Err_Routine

        Is_Exit_Type = False

        TestJct = JctObj(JctIndex)

        With TestJct
            Select Case .JctType
                Case 8 'Valve
                    If .JValve.ExitType = -1 Then Is_Exit_Type = True
                Case 21 'Relief valve
                    Select Case .JReliefValve.ValveType
                        Case 2
                            Is_Exit_Type = True
                        Case 3
                            ' VB And evaluates both operands, so NumOpenLegsAtJct is read even
                            ' when the valve is not open.
                            If .GetJctState = jctstatusEnum.jctstatusOpen And JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                                Is_Exit_Type = True
                            End If
                    End Select
                Case 12 'Orifice
                    If .JOrifice.ExitType = -1 Then
                        Is_Exit_Type = True
                    End If
                Case 17 'Pump
                    If .JPump.SubmergedPump = -1 Then
                        Is_Exit_Type = True
                    End If
            End Select
        End With

Err_Routine:

    End Function
    Private Function IsKnownFlow(ByRef JctIndex As Integer) As Boolean

        '*** Flow known includes closed junctions whose VDR is closed.
        '*** Include free(output pressure is prescribed) dead ended legs also

        Dim IsKFlow As Boolean

        IsKFlow = False

        ' Types 3 and 11, flow pumps, dead ends and FCVs count as known flow; the type 16 and 21
        ' branches below also require a closed state.
        If (JctObj(JctIndex).JctType = 3) Or (JctObj(JctIndex).JctType = 11) Or JctIsFlowPump(JctIndex) Then
            IsKFlow = True 'default with junction status open
        ElseIf IsDeadEndType(JctIndex) Then
            IsKFlow = True
        ElseIf JctIsFCV(JctIndex) Then
            IsKFlow = True
        ElseIf JctObj(JctIndex).JctType = 16 Then
            ' A spray junction counts only when closed and with a single open leg.
            If Not SprayJctIsOpen(JctIndex) And JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                IsKFlow = True
            End If
        ElseIf JctObj(JctIndex).JctType = 21 Then
            ' Relief valves other than types 1 and 2 jump past all checks and return False; types
            ' 1 and 2 count only when closed.
            If JctObj(JctIndex).JReliefValve.ValveType <> 1 And JctObj(JctIndex).JReliefValve.ValveType <> 2 Then GoTo NoneTrueFlgs
            If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
                If (JctObj(JctIndex).JReliefValve.ValveType = 1) Or (JctObj(JctIndex).JReliefValve.ValveType = 2) Then
                    IsKFlow = True
                End If
            End If
        End If

NoneTrueFlgs:

        IsKnownFlow = IsKFlow

    End Function
    Private Function IsKnownPressure(ByRef JctIndex As Integer) As Boolean

        Dim ReturnedFlg As Boolean

        ' Order matters. Types 2, 4 and 28, reference-pressure types 24, 22 and 3, and open
        ' exit-type junctions count before ModelStatus is tested. A nonzero ModelStatus then
        ' blocks the later spray, PRV, PSV and pump control checks.
        With JctObj(JctIndex)
            If .JctType = 2 Then
                ReturnedFlg = True
            ElseIf .JctType = 4 Then
                ReturnedFlg = True
            ElseIf .JctType = 28 Then
                ReturnedFlg = True
            ElseIf (.JctType = 24 Or .JctType = 22 Or .JctType = 3) And .IsReferencePressure() Then
                ReturnedFlg = True
            ElseIf (.GetJctState() = jctstatusEnum.jctstatusOpen) And ((.JctType = 8 And Is_Exit_Type(JctIndex)) Or (.JctType = 12 And Is_Exit_Type(JctIndex)) Or (.JctType = 21 And ReliefValveType(JctIndex) = 2) Or (.JctType = 21 And ReliefValveType(JctIndex) = 3 And .NumOpenLegsAtJct = 1)) Then
                ReturnedFlg = True
            ElseIf (.ModelStatus <> 0) Then
                ReturnedFlg = False
            ElseIf (.JctType = 16 And .NumOpenLegsAtJct = 1) Then
                ReturnedFlg = True
            ElseIf JctIsPRV(JctIndex) Then
                ReturnedFlg = True
            ElseIf JctIsPSV(JctIndex) Then
                ReturnedFlg = True
            ElseIf PumpCtrlState(JctIndex) >= 5 Then
                ReturnedFlg = True
            Else
                ReturnedFlg = False
            End If
        End With

        IsKnownPressure = ReturnedFlg

    End Function
    Private Function IsKnownTemperature(ByRef JctIndex As Integer) As Boolean
        With JctObj(JctIndex)
            ' Types 3, 2, 4 and 16 count directly; any other junction counts only when
            ' Is_Exit_Type accepts it.
            If (.JctType = 3 Or .JctType = 2 Or .JctType = 4 Or .JctType = 16) Then
                IsKnownTemperature = True
            ElseIf Is_Exit_Type(JctIndex) Then
                IsKnownTemperature = True
            Else
                IsKnownTemperature = False
            End If
        End With

    End Function
    Private Function IsPipeInFlow(ByRef jct As Integer, ByRef Pipe As Integer) As Boolean

        ' Compares against signed pipe entries, so the caller's Pipe must carry the same sign.
        ' With entries 5 and -7, Pipe 5 or -7 gives True but 7 gives False. Only the first two
        ' pipe slots are checked.
        If JctObj(jct).PipeIndexSigned(1) = Pipe Or JctObj(jct).PipeIndexSigned(2) = Pipe Then
            IsPipeInFlow = True
        Else
            IsPipeInFlow = False
        End If

    End Function

    ''' <summary>
    ''' Builds a diagonal-only Jacobian for the NEQNS junction equations. Each equation's junction
    ''' gets the change in its legs' flows with its own pressure, plus spray or relief valve
    ''' discharge terms; off-diagonal entries stay zero.
    ''' </summary>
    Private Sub JacobianDiag(ByRef DF(,) As Double)
        Dim EqnNum As Integer
        Dim JctIndex As Integer
        Dim SPLeg, PLeg As Double
        Dim SLeg, LegIndex As Integer
        Dim LegAtJctIndex As Integer
        Dim EndJctIndex As Integer

        '***
        '*** Initially modify only the leg resistance of a variable leg by 1/(sqrt(p_jct-p_legend)*ri)
        '***
        ReDim DF(NEQNS, NEQNS)

        ' The ReDim without Preserve above gives a fresh all-zero NEQNS by NEQNS array, so each
        ' diagonal starts at zero and only diagonal entries are written.
        For EqnNum = 1 To NEQNS

            ' JctNumOfEqn maps an equation number to the junction whose balance it holds.
            JctIndex = JctNumOfEqn(EqnNum)

            For LegAtJctIndex = 1 To JctObj(JctIndex).NumLegsAtJct
                ' Combined with the flow sign below, a leg with a negative signed entry and
                ' positive FlowLeg gives SLeg -1.
                SLeg = Sign(JctObj(JctIndex).LegsAtJctSigned(LegAtJctIndex), True)
                LegIndex = JctObj(JctIndex).LegsAtJct(LegAtJctIndex)
                With SolverLegObj(LegIndex)
                    SLeg = SLeg * Sign(.FlowLeg, True) '*** 1|-1 if flowing in integration direction
                    ' Only variable legs contribute, and a choked one only when SLeg is -1 or its
                    ' critical pressure status is 1.
                    If .LegType = CLegObject.legtypeEnum.legtypeVariable And ((.ChokeStatus <= enumChokeStatus.UNCHOKED) Or (SLeg = -1) Or (.CriticalPressureStatus = 1)) Then
                        If ((.ChokeStatus <= enumChokeStatus.UNCHOKED) Or (.CriticalPressureStatus = 1)) Then
                            ' A positive signed leg looks back to FirstJctIndex and adds dPAddLeg;
                            ' a negative one looks to LastJctIndex and subtracts it. PLeg is the
                            ' far-end pressure minus this junction's pressure.
                            If JctObj(JctIndex).LegsAtJctSigned(LegAtJctIndex) > 0 Then
                                EndJctIndex = .FirstJctIndex
                                PLeg = JctObj(EndJctIndex).OutputPressureStag - JctObj(JctIndex).OutputPressureStag + .dPAddLeg()
                            Else
                                EndJctIndex = .LastJctIndex
                                PLeg = JctObj(EndJctIndex).OutputPressureStag - JctObj(JctIndex).OutputPressureStag - .dPAddLeg()
                            End If
                            ' The term matches the derivative of sqrt(dP/R) with respect to dP.
                            ' For example, PLeg 40 and RLeg 10 give 0.5/sqrt(400) = 0.025 taken
                            ' off the diagonal. A zero PLeg or RLeg adds nothing and avoids
                            ' dividing by zero.
                            If (Math.Abs(PLeg) > 0.0#) And (Math.Abs(.RLeg) > 0.0#) Then DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) - 0.5 / Sqrt(Math.Abs(PLeg) * .RLeg)
                        ElseIf (Math.Abs(.RLegChoke) > 0.0#) Then 'Choked
                            '***    Modify solver choked leg resistance.
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) - (1.0# / .RLegChoke)
                        End If
                    End If
                End With
            Next LegAtJctIndex
            '*** Spray Junctions solver
            If JctObj(JctIndex).JctType = 16 Then
                'Active in lower limit (spray jct) part of solve
                SPLeg = P_Exit(JctIndex) - JctObj(JctIndex).OutputPressureStag
                ' An open spray junction with nonzero RSpray uses the same square-root derivative
                ' on its gap to P_Exit when unchoked. When choked it adds a linear 1/RSpray term,
                ' subtracted when the exit pressure is below the junction pressure and added
                ' otherwise.
                If Math.Abs(SPLeg) > 0.0# Then
                    If SprayJctIsOpen(JctIndex) And (JctObj(JctIndex).JSpray.RSpray <> 0) Then
                        If (Not JctObj(JctIndex).JSpray.IsChoked) Then
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) - 0.5 / Sqrt(Math.Abs(SPLeg * JctObj(JctIndex).JSpray.RSpray))
                        ElseIf (SPLeg < 0.0#) Then
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) - 1.0! / JctObj(JctIndex).JSpray.RSpray
                        Else
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) + 1.0! / JctObj(JctIndex).JSpray.RSpray
                        End If
                    End If
                End If
            ElseIf JctObj(JctIndex).JctType = 21 Then
                ' Only type 3 relief valves that are open with nonzero RSpray add a discharge
                ' term, worked out the same way as the spray junction above.
                If JctObj(JctIndex).JReliefValve.ValveType = 3 And ReliefValveJctIsOpen(JctIndex) And (JctObj(JctIndex).JReliefValve.RSpray <> 0) Then
                    SPLeg = P_Exit(JctIndex) - JctObj(JctIndex).OutputPressureStag
                    If Math.Abs(SPLeg) > 0.0# Then
                        If (Not JctObj(JctIndex).JReliefValve.IsChoked) Then
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) - 0.5 / Sqrt(Math.Abs(SPLeg * JctObj(JctIndex).JReliefValve.RSpray))
                        ElseIf (SPLeg < 0.0#) Then
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) - 1.0! / JctObj(JctIndex).JReliefValve.RSpray
                        Else
                            DF(EqnNum, EqnNum) = DF(EqnNum, EqnNum) + 1.0! / JctObj(JctIndex).JReliefValve.RSpray
                        End If
                    End If

                End If
            End If
            '*** Avoid xx = 0 in jacobian diagonal by replacing 0 with unity.
            If DF(EqnNum, EqnNum) = 0 Then DF(EqnNum, EqnNum) = 1.0#
        Next EqnNum

    End Sub


End Module
