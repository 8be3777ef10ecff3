' Checks a piping network's configuration before it is solved and prepares the topping data the
' solver uses. ChkConfig first walks each solver leg junction by junction and rejects any leg
' holding more than one relief valve of the RelieveFromOutside type. It then rebuilds the topping
' junction list and follows each topping junction outward, leg by leg, marking topping legs and
' carrying the boundary pressure to where the walk stops. It ends with ChkHeatFlow, which reads
' that list. Problems are reported through ShowMessage with a False return. Text compare mode
' makes string comparisons here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports Microsoft.Win32
Imports System.IO.Directory
Imports System.IO
Imports EGIS.ShapeFileLib
Imports System.Math

Partial Module SolveMod

    ''' <summary>
    ''' Returns False if any leg fails the valve check or the heat check; nothing exits early, so
    ''' the topping walk still runs and writes leg types and junction pressures even after an
    ''' earlier failure.
    ''' </summary>
    Private Function ChkConfig(Optional _
    ByRef ShowFormIterateMessages As Boolean = False) As Boolean

        Dim i As Integer, k As Integer, M As Integer
        Dim ValveJct() As Integer, ErrorMsg As String
        Dim JctIndex As Integer, LegIndex As Integer, PipeIndex As Integer
        Dim JctKlosses As Double
        Dim MaxValves As Integer, NumValves As Integer
        Dim NumLegs As Integer
        Dim PrevJctIndex As Integer, NextLegIndex As Integer
        Dim ToppingPres As Double
        Dim ErrorType As Integer

        ChkConfig = True
        ErrorType = 0
        MaxValves = 0

        '********** Determine if more than one valve exist in a flow path**

        For LegIndex = 1 To NumSolverLegObjs
            ' The count restarts for each leg, but ValveJct is shared across legs and only grows
            ' when a leg needs more slots than any earlier one, so entries above NumValves can
            ' hold older values that are not read.
            NumValves = 0
            ' The walk starts at the leg's first junction and steps through its pipes in order,
            ' each pipe giving the junction at its far end, so the leg's junctions are visited
            ' from first to last.
            JctIndex = SolverLegObj(LegIndex).FirstJctIndex
            With JctObj(JctIndex)
                If .JctType = CompTypesEnum.ComponentType_ReliefValve Then
                    If .JReliefValve.ValveType = ReliefValveEnum.RelieveFromOutside Then
                        NumValves = NumValves + 1
                        If NumValves > MaxValves Then
                            MaxValves = NumValves
                            ' ReDim Preserve keeps the junction numbers already stored for this
                            ' leg while adding one slot.
                            ReDim Preserve ValveJct(MaxValves)
                        End If
                        ' The junction's Number, not its index, is stored because it is what the
                        ' message shows.
                        ValveJct(NumValves) = .Number
                    End If
                End If
            End With

            For M = 1 To SolverLegObj(LegIndex).NumPipes
                PipeIndex = SolverLegObj(LegIndex).PipeIndex(M)
                JctIndex = PipeObj(PipeIndex).GetOtherJctIndex(JctIndex)
                With JctObj(JctIndex)
                    If .JctType = CompTypesEnum.ComponentType_ReliefValve Then
                        If .JReliefValve.ValveType = ReliefValveEnum.RelieveFromOutside Then
                            NumValves = NumValves + 1
                            If NumValves > MaxValves Then
                                MaxValves = NumValves
                                ReDim Preserve ValveJct(MaxValves)
                            End If
                            ValveJct(NumValves) = .Number
                        End If
                    End If
                End With
            Next
            If NumValves > 1 Then

                ' If muliple valves are found in a flow path then the solution is not stable.
                ' The flow through two valves in series would have to increase to infinity
                ' Along a flowpath you must know the flow through the valve and must assume it to be the
                ' same no matter which valve equation is used.  Along a flow path comprised of
                ' no loops flow rate is known, in the loop equations flow rates are assumed but
                ' across a very small loop the same flow rate can be verified but not just assumed.
                'there is nothing that ties the flow through two valves in a flow path unless
                'there are pumps in the flow path

                ChkConfig = False
                ErrorType = -1
                ErrorMsg = "You cannot have more than one internal relief valve in a flow path." & vbNewLine
                ErrorMsg &= "The following junctions are in the same flow path." & vbNewLine
                For M = 1 To NumValves
                    If M > 1 Then ErrorMsg = ErrorMsg & ", "
                    ' When M is 10, 20 and so on, the separator is written first and then a line
                    ' break, so every tenth entry starts a new line; with 12 valves the list
                    ' breaks once, before the tenth junction.
                    If (M Mod 10) = 0 Then ErrorMsg = ErrorMsg & vbNewLine
                    ErrorMsg = ErrorMsg & "J" & ToSTR(ValveJct(M))
                Next
                ' A message is shown for each offending leg and the remaining legs are still
                ' checked.
                ShowMessage(ErrorMsg, vbExclamation, -1)
            End If
        Next

        '**********************************************************************
        NumToppingJcts = 0
        ' The count is zeroed on the line before this call; the loop below uses NumToppingJcts and
        ' ToppingJctIndex as FindToppingJcts leaves them.
        FindToppingJcts()
        For i = 1 To NumToppingJcts
            PrevJctIndex = ToppingJctIndex(i)
            PipeIndex = JctObj(PrevJctIndex).PipeIndex(1)
            ' The starting pressure is the tank's surface pressure or the known pressure,
            ' converted by ConvertPressure with an empty target unit.
            If JctObj(PrevJctIndex).JctType = CompTypesEnum.ComponentType_Tank Then
                With JctObj(PrevJctIndex).JTank
                    ToppingPres = ConvertPressure(.SurfacePressure, .SurfacePressureUnits, "", -1)
                End With
            ElseIf JctObj(PrevJctIndex).JctType = CompTypesEnum.ComponentType_PressureKnown Then
                With JctObj(PrevJctIndex).JPresKnown
                    ToppingPres = ConvertPressure(.Pressure, .PressureUnits, "", -1)
                End With
            End If

            ' The walk begins on the first leg at the topping junction; PrevJctIndex tracks the
            ' junction just left so the search below does not turn back.
            LegIndex = JctObj(PrevJctIndex).LegsAtJct(1)
            JctIndex = SolverLegObj(LegIndex).GetOtherJctIndex(PrevJctIndex)

            Do

                ' Every leg reached, including the last one before the walk stops, is marked as a
                ' topping leg.
                SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeTopping

                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)

                'Add Pump Pressure Gain
                'This part adds the presure gained through a pump at the tank end of the leg
                'The pressure at the tank end of the leg would be the junction pressure at the
                'other end of the leg plus any losses from the far end of the leg to the pump
                'minus any loss (usually repreasented as an increase) in pressure across the pump
                If SolverLegObj(LegIndex).IsAPumpInLeg Then
                    With SolverLegObj(LegIndex)
                        ' Only junctions 1 to NumJcts-1 are checked, so a pump at the leg's last
                        ' junction is not counted; each pump that is not a flow pump adds its
                        ' CompressorDP, called with 0.0 as its second argument, to the running
                        ' pressure, which carries on into later legs.
                        For k = 1 To .NumJcts - 1
                            If JctObj(.JctIndex(k)).JctType = CompTypesEnum.ComponentType_Pump Then
                                If Not JctIsFlowPump(.JctIndex(k)) Then
                                    JctKlosses = CompressorDP(.JctIndex(k), 0.0#, False, -1, False, False, -1)
                                    ToppingPres += JctKlosses
                                End If
                            End If
                        Next k
                    End With
                End If

                NumLegs = 0
                ' Closed legs are not counted; a junction on a plain run has two open legs, the
                ' one arrived on and the one to leave by.
                For k = 1 To JctObj(JctIndex).NumLegsAtJct
                    NextLegIndex = JctObj(JctIndex).LegsAtJct(k)
                    If SolverLegObj(NextLegIndex).LegType <> CLegObject.legtypeEnum.legtypeClosed Then
                        NumLegs += 1
                    End If
                Next
                'Stop this toping search if the junction is the start of two or more topping legs.
                If NumLegs > 2 Then
                    Exit Do
                End If

                ' NextLegIndex stays 0 if no onward leg qualifies, which ends the Do loop at the
                ' current junction.
                NextLegIndex = 0
                For k = 1 To JctObj(JctIndex).NumLegsAtJct
                    LegIndex = JctObj(JctIndex).LegsAtJct(k)
                    ' Legs with a type of 8 or above are skipped. A leg is taken only if it starts
                    ' or ends at the current junction and its other end is not the junction just
                    ' left, so neither the leg just walked nor a parallel leg back to that
                    ' junction is followed.
                    If SolverLegObj(LegIndex).LegType < 8 Then
                        If SolverLegObj(LegIndex).FirstJctIndex = JctIndex Then
                            If SolverLegObj(LegIndex).LastJctIndex <> PrevJctIndex Then
                                PrevJctIndex = JctIndex
                                JctIndex = SolverLegObj(LegIndex).LastJctIndex
                                NextLegIndex = LegIndex
                                Exit For
                            End If
                        ElseIf SolverLegObj(LegIndex).LastJctIndex = JctIndex Then
                            If SolverLegObj(LegIndex).FirstJctIndex <> PrevJctIndex Then
                                PrevJctIndex = JctIndex
                                JctIndex = SolverLegObj(LegIndex).FirstJctIndex
                                NextLegIndex = LegIndex
                                Exit For
                            End If
                        End If
                    End If
                Next
                If NextLegIndex > 0 Then
                    LegIndex = NextLegIndex
                End If
            Loop While NextLegIndex <> 0

            ' The junction where the walk stopped is recorded under slot i together with the
            ' accumulated pressure, which also becomes its stagnation output pressure.
            SetToppingJctIndex(i) = JctIndex
            SetToppingPres(i) = ToppingPres
            JctObj(JctIndex).OutputPressureStag = ToppingPres
        Next

        ' ChkHeatFlow reads NumToppingJcts and ToppingJctIndex, so it has to run after the topping
        ' search above.
        If ChkHeatFlow() = False Then
            ChkConfig = False
            ErrorType = -1
        End If

    End Function

    ''' <summary>
    ''' Returns False only when heat transfer is modeled, the boundary junctions examined balance
    ''' energy, and some pipe or heat exchanger applies heat while none is convective; every other
    ''' path returns True.
    ''' </summary>
    Private Function ChkHeatFlow() As Boolean

        Dim HasPipeHeat As Integer
        Dim HasHExHeat As Integer
        Dim HasConvPipe As Integer
        Dim HasConvHEx As Integer
        Dim PipeIndex As Integer
        Dim HExindex As Integer
        Dim ErrorString As String
        Dim TankIndex As Integer
        Dim i As Integer

        ChkHeatFlow = True
        If IsHeatTransferModeled = False Then Exit Function

        ' Without topping junctions, more than one tank or pressure-known junction passes at once;
        ' with exactly one, checking goes on only if that junction balances energy.
        If NumToppingJcts = 0 Then
            If (NumberOfComponentTypes(CompTypesEnum.ComponentType_Tank) + _
                NumberOfComponentTypes(CompTypesEnum.ComponentType_PressureKnown)) > 1 Then
                ChkHeatFlow = True
                Exit Function
            Else
                If (NumberOfComponentTypes(CompTypesEnum.ComponentType_Tank) + _
               NumberOfComponentTypes(CompTypesEnum.ComponentType_PressureKnown)) > 1 Then
                    ChkHeatFlow = True
                    Exit Function
                End If
                ' A single tank is looked up before a single pressure-known junction.
                If NumberOfComponentTypes(CompTypesEnum.ComponentType_Tank) = 1 Then
                    TankIndex = JctTank(1).JctIndex
                ElseIf NumberOfComponentTypes(CompTypesEnum.ComponentType_PressureKnown) = 1 Then
                    TankIndex = JctPressureKnown(1).JctIndex
                End If
                ' Nothing for an Integer is 0, so this catches the case where there is neither a
                ' tank nor a pressure-known junction.
                If TankIndex = Nothing Then
                    ChkHeatFlow = True
                    Exit Function
                Else
                    With JctObj(TankIndex)
                        If .SpecificJunctionType.BalanceEnergy = False Then
                            ChkHeatFlow = True
                            Exit Function
                        End If
                    End With
                End If
            End If
        Else
            ' With topping junctions, the first tank or pressure-known junction found whose
            ' BalanceEnergy is 0 ends the check with True.
            For i = 1 To NumToppingJcts
                TankIndex = ToppingJctIndex(i)
                If JctObj(TankIndex).JctType = CompTypesEnum.ComponentType_Tank Then
                    If JctObj(TankIndex).JTank.BalanceEnergy = 0 Then
                        ChkHeatFlow = True
                        Exit Function
                    End If
                ElseIf JctObj(TankIndex).JctType = CompTypesEnum.ComponentType_Tank Then
                    If JctObj(TankIndex).JTank.BalanceEnergy = 0 Then
                        ChkHeatFlow = True
                        Exit Function
                    End If
                ElseIf JctObj(TankIndex).JctType = CompTypesEnum.ComponentType_PressureKnown Then
                    If JctObj(TankIndex).JPresKnown.BalanceEnergy = 0 Then
                        ChkHeatFlow = True
                        Exit Function
                    End If
                End If
            Next i
        End If

        ' These Integer flags are later set to True, which Option Strict Off stores as -1; the
        ' comparisons with True and False below convert True to -1 as well, so they still hold.
        HasConvPipe = 0
        HasConvHEx = 0
        HasPipeHeat = 0
        HasHExHeat = 0

        For PipeIndex = 1 To MaxPipeIndex
            ' HeatRateModeled and HeatLossBurial pipes count as convective, HeatTemperature and
            ' HeatLoss pipes as applying heat; other models set neither flag.
            Select Case PipeObj(PipeIndex).HeatTransferModel
                Case PipeHeatTransferEnum.HeatRateModeled, _
                        PipeHeatTransferEnum.HeatLossBurial
                    HasConvPipe = True
                Case PipeHeatTransferEnum.HeatTemperature, _
                        PipeHeatTransferEnum.HeatLoss
                    HasPipeHeat = True
            End Select
        Next
        For HExindex = 1 To NumberOfComponentTypes(CompTypesEnum.ComponentType_HexchOption)
            With JctHeatExch(HExindex)
                ' Heat exchangers under stage solving are left out of both counts.
                If .SpecialConditionSolver = SpecialEnum.StageSolving Then
                    Continue For
                End If
                If .JHeatExch.HexType = HeatExchModelEnum.FlowRateModeled Then
                    HasConvHEx = True
                Else
                    HasHExHeat = True
                End If
            End With
        Next

        ' For example one HeatLoss pipe with no convective pipe and no FlowRateModeled exchanger
        ' gives HasPipeHeat -1 and both convective flags 0, so the message is shown and False
        ' returned.
        If (HasHExHeat = True Or HasPipeHeat = True) And _
        (HasConvPipe = False And HasConvHEx = False) Then
            ErrorString = "Applied heat rates exist for pipe or heat exchangers "
            ErrorString &= "in the model,"
            ErrorString &= " however, no compensating convective pipes or heat "
            ErrorString &= "exchangers exist."
            ErrorString &= " In a closed loop model this will cause an unstable "
            ErrorString &= "system that cannot be solved."
            ErrorString &= " Please modify your model accordingly."
            ShowMessage(ErrorString, vbCritical, -1)
            ChkHeatFlow = False
        End If

    End Function

End Module
