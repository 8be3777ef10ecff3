' Classifies solver legs by whether the other legs at a junction already fix their flow, seeds
' starting leg flows, and supplies leg labels and junction flow maxima. MapKnownFlows repeats full
' passes over SolverLegObj and turns a leg into a summed or dependent-indirect leg when the legs
' around one of its end junctions fix its flow. Once no leg changes, it calls InitializeLegFlows,
' TransferLegFlowToPipe and SetNEQNS in that order. For a ready model, MapLegs runs the steady
' setup chain and ends with flow-group mapping and pressure checks. The maxima helpers read the
' pipe end touching a junction, chosen by the sign of its signed pipe index.
Partial Module SolveMod

#Region "Module level variables"
#End Region

#Region "Initialization methods"
#Region "Leg Group Assignment"
    ''' <summary>
    ''' The loop repeats while DidOverRidePipe is nonzero, with -1 acting as True. Any changed leg
    ''' triggers another full pass, because its new type and flow enter the sums at neighbouring
    ''' junctions. Each pass first resets every leg's FlowGroup to variable.
    ''' </summary>
    Private Sub MapKnownFlows(Optional ByVal CalledDuringTankUpdate As Boolean = False)
        'Changes dependent legs that have all dependent flows at jcts into variables
        'This is a specialized map flows routine that only maps flows within this routine

        '11/11/09 Added Summed Legs
        Dim DidOverRidePipe As Integer = -1
        Dim i As Integer
        Dim j As Integer
        Dim JctIndex As Integer
        Dim LegIndex As Integer
        Do While DidOverRidePipe
            DidOverRidePipe = 0
            For i = 1 To NumSolverLegObjs
                SolverLegObj(i).FlowGroup = CLegObject.leggroupEnum.leggroupVariable
                With SolverLegObj(i)
                    ' Only legs with LegType below 4 are candidates; legs of type 4 and up are the
                    ' ones whose flows count as known below.
                    If .LegType < 4 Then
                        For j = 1 To 2 'loop thru first jct, then last jct if nec
                            JctIndex = .JctIndexAtEndPoint(j)
                            Dim Jct As CJctCommon = JctObj(JctIndex)
                            Dim SetLeg As Boolean = True
                            ' These junction types cannot fix a neighbour leg's flow, so this end
                            ' is skipped. Rod baffle and BMP junctions also exit the j loop, so
                            ' the leg's other end is not tried.
                            If Jct.JctType = CJctCommon.jcttypeEnum.jcttypeSpray And Jct.SpecialConditionSolver = 0 Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jcttypeRodBaffle Then
                                Exit For '04/07/03
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeXpointer And Jct.NumberOfPipes > 1 And _
                                          Not Jct.SystemCurveIsFixedFlow Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeCheckValve And Jct.NumberOfPipes > 1 Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeReservoir And _
                                Jct.IsReferencePressure() And JctObj(JctIndex).NumberOfPipes > 1 Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeTank And Jct.IsReferencePressure() _
                                And JctObj(JctIndex).NumberOfPipes > 1 Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeValveAdjustableAreaOrifice And _
                                Jct.IsReferencePressure() And JctObj(JctIndex).NumberOfPipes > 1 Then
                                'Adjustable orifice jct can only set a flow from a still valve
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jcttypeBMP Then
                                Exit For 'BMP jcts cant set flowGroups at other legs
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeFlash And Jct.SpecialConditionSolver = 0 Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jcttypeReliefValve And _
                                Is_Exit_Type(JctIndex) Then
                                SetLeg = False
                            ElseIf Jct.JctType = CJctCommon.jcttypeEnum.jctTypeVessel Then
                                SetLeg = False
                            End If

                            If SetLeg Then
                                Dim ClosedPipes As Integer = 0 'potential number of closed pipes
                                Dim OpenPipes As Integer = 0 'number of pipes not closed
                                Dim LegFlow As Double
                                Dim LegFlowUserUnits As Double

                                Dim jDir As Integer = 1 'direction of this pipe in jct
                                ' A branch junction with a nonzero FlowJct seeds the balance with
                                ' that flow.
                                If JctObj(JctIndex).JctType = CJctCommon.jcttypeEnum.jctTypeBranch And _
                                                   Not (JctObj(JctIndex).FlowJct = 0) Then
                                    LegFlow = JctObj(JctIndex).FlowJct
                                    LegFlowUserUnits = LegFlow
                                Else
                                    LegFlow = 0.0#
                                    LegFlowUserUnits = 0.0#
                                End If

                                ' Each other leg adds its flow, signed by its direction at the
                                ' junction. Legs of type 4 and up, except topping, count as known.
                                ' Legs of type 1 to 3 count as open only when the junction is not
                                ' a PRV or PSV and its pump control state is at most
                                ' control-flow-rate. Anything else, a topping leg included, clears
                                ' both counts so no change follows.
                                For LegIndex = 1 To JctObj(JctIndex).NumLegsAtJct()
                                    Dim JctLegIndex As Integer = JctObj(JctIndex).LegsAtJct(LegIndex)
                                    If i = JctLegIndex Then
                                        jDir = Math.Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex))
                                    ElseIf SolverLegObj(JctLegIndex).LegType >= 4 _
                                                And Not SolverLegObj(JctLegIndex).LegType = CLegObject.legtypeEnum.legtypeTopping Then
                                        ClosedPipes = ClosedPipes + 1
                                        LegFlow = LegFlow + (SolverLegObj(JctLegIndex).FlowLeg * Math.Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex)))
                                        LegFlowUserUnits = LegFlowUserUnits + (SolverLegObj(JctLegIndex).FlowLegUserUnits * Sign((JctObj(JctIndex).LegsAtJctSigned(LegIndex))))
                                    ElseIf SolverLegObj(JctLegIndex).LegType >= 1 _
                                        And Not SolverLegObj(JctLegIndex).LegType = CLegObject.legtypeEnum.legtypeTopping _
                                        And Not JctIsPRV(JctIndex) And Not JctIsPSV(JctIndex) And PumpCtrlState(JctIndex) <= CJctPump.PumpCtrlStateEnum.pumpCtrlStateControlFlowRate Then
                                        OpenPipes = OpenPipes + 1
                                        LegFlow = LegFlow + (SolverLegObj(JctLegIndex).FlowLeg * Math.Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex)))
                                        LegFlowUserUnits = LegFlowUserUnits + (SolverLegObj(JctLegIndex).FlowLegUserUnits * Sign((JctObj(JctIndex).LegsAtJctSigned(LegIndex))))
                                    Else
                                        ClosedPipes = 0
                                        OpenPipes = 0
                                        Exit For
                                    End If
                                Next LegIndex

                                ' With only known legs around, the leg takes the negative of their
                                ' signed sum in its own direction: jDir = 1 with other flows of +3
                                ' and -1 gives LegFlow 2 and FlowLeg -2. Exit For leaves the j
                                ' loop, so the other end waits for the next pass.
                                If ClosedPipes > 0 And OpenPipes = 0 And SolverLegObj(i).LegType < 4 Then
                                    'Three or more dependent pipes can now set dep legs from all closed pipes
                                    With SolverLegObj(i)
                                        .LegType = CLegObject.legtypeEnum.legtypeSummed
                                        .FlowLeg = LegFlow * (-jDir)
                                        '2/06/02
                                        .FlowLegUserUnits = LegFlowUserUnits * (-jDir)
                                    End With

                                    DidOverRidePipe = -1
                                    Exit For
                                ElseIf OpenPipes > 0 And SolverLegObj(i).LegType < 2 Then
                                    With SolverLegObj(i)
                                        .LegType = CLegObject.legtypeEnum.legtypeDependentIndirect
                                        .FlowLeg = LegFlow * (-jDir)
                                        .FlowLegUserUnits = LegFlowUserUnits * (-jDir)
                                    End With

                                    DidOverRidePipe = -1
                                    Exit For
                                End If
                            End If
                        Next j
                    End If
                End With
            Next i
        Loop

        ' These run once, after a pass changes no leg.
        InitializeLegFlows(CalledDuringTankUpdate)
        TransferLegFlowToPipe(0)
        SetNEQNS()
    End Sub
    ''' <summary>
    ''' Legs of type 3 or below with zero flow get the smallest flow magnitude among their pipes,
    ''' estimated at Mach 0.1 as P0 * A * MachFunction / sqrt(|T0|). For example, P0 = 100, A = 0.5,
    ''' MachFunction = 0.2 and T0 = 400 give 0.5. The leg flow is non-negative, and a leg with no
    ''' pipes keeps 10^30.
    ''' </summary>
    Private Sub InitializeLegFlows(ByVal CalledDuringTankUpdate As Boolean)
        'Assign initial flow to variable legs, use minimum flow of all pipes in that leg
        Dim LegIndex As Integer
        Dim minflow As Single
        Dim MachA As Single
        Dim pipeIndex As Integer
        Dim PipeNum As Integer
        For LegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                ' During a tank update a variable leg restarts from its first pipe's current flow,
                ' so the estimate below runs for it only if that flow is zero.
                If CalledDuringTankUpdate And .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                    .FlowLeg = PipeObj(.PipeIndex(1)).OutputFlowPipe
                End If
                If .LegType <= 3 And .FlowLeg = 0.0# Then
                    minflow = 10 ^ 30
                    For PipeNum = 1 To SolverLegObj(LegIndex).NumPipes
                        pipeIndex = SolverLegObj(LegIndex).PipeIndex(PipeNum)
                        With PipeObj(pipeIndex)
                            ' Both end Mach numbers and OutputFlowPipe of every pipe in the leg
                            ' are overwritten here.
                            .OutputMachNumber(1) = 0.1
                            .OutputMachNumber(2) = 0.1
                            MachA = MachFunction(.OutputMachNumber(1), .OutputGamma(1), .OutputZ(1), .OutputRg(1))
                            .OutputFlowPipe = Sign(SolverLegObj(LegIndex).PipeIndexSigned(PipeNum)) * .OutputPressureStag(1) * .Area(diaChangeEnum.diaSolverReduced) * MachA / Sqrt(Math.Abs(.OutputTemperatureStag(1)))
                            minflow = Minimum(Math.Abs(.OutputFlowPipe), minflow)
                        End With
                    Next PipeNum
                    .FlowLeg = minflow
                End If
            End With
        Next LegIndex
    End Sub
#End Region

    ''' <summary>
    ''' A ready model goes through steady setup, configuration check, initial guess, flow-group
    ''' mapping and pressure checks in that order. Otherwise only connection indexes and model
    ''' status are refreshed. With ErrorTrap set, a failing step is passed over and the next one
    ''' still runs.
    ''' </summary>
    Public Sub MapLegs()
        If ErrorTrap Then On Error Resume Next
        If FORMMDI.ModelReady Then
            SetupInitialSolverData(analysisTypeEnum.analysisTypeSteady, True)
            SetupModelToRun(True, False, True)
            ChkConfig(False)
            InitialGuess(False)
            MapFlowGroups()
            CheckFlowGroupsForPressures()
        Else
            SetSolverObjConnectionIndexes(COMPDATA.objtypesEnum.objtypeBoth, 0)
            SetModelStatus(False, False, True)
        End If
    End Sub

#End Region

#Region "Leg type text"
    ''' <summary>
    ''' Returns a label such as "LT: Sum"; a leg type not listed leaves LegTypeText unset, giving
    ''' just "LT: ".
    ''' </summary>
    Public Function GetLegTypeShort(ByVal Leg As Integer) As String
        If ErrorTrap Then On Error Resume Next
        Dim LegTypeText As String
        Select Case SolverLegObj(Leg).LegType
            Case CLegObject.legtypeEnum.legtypeVariable
                LegTypeText = "Var"
            Case CLegObject.legtypeEnum.legtypeDependent
                LegTypeText = "Dep"
            Case CLegObject.legtypeEnum.legtypeDependentIndirect
                LegTypeText = "Dep InDir"
            Case CLegObject.legtypeEnum.legtypeDependentDirect
                LegTypeText = "Dep Dir"
            Case CLegObject.legtypeEnum.legtypeSummed
                LegTypeText = "Sum"
            Case CLegObject.legtypeEnum.legtypeSet
                LegTypeText = "Set"
            Case CLegObject.legtypeEnum.legtypeSetExternal
                LegTypeText = "Set Ext"
            Case CLegObject.legtypeEnum.legtypeSetInternal
                LegTypeText = "Set Int"
            Case CLegObject.legtypeEnum.legtypeClosed
                LegTypeText = "Cls"
            Case CLegObject.legtypeEnum.legtypeTopping
                LegTypeText = "Top"
        End Select
        GetLegTypeShort = "LT: " & LegTypeText
    End Function
#End Region

#Region "Momentum calculation"
    ''' <summary>
    ''' For each pipe, takes |flow * stagnation enthalpy| at the end touching the junction and keeps
    ''' the largest. That is end 2 for a positive signed index and end 1 for a negative one; zero is
    ''' skipped. Flows 2 and -3 with enthalpies 100 and 50 give 200. Values are held as Single
    ''' before being returned as Double.
    ''' </summary>
    Private Function MaxFlowEnergyIntoJct(ByRef JctIndex As Integer) As Double
        Dim Flow As Single
        Dim MaxDP As Single
        MaxDP = 0.0#

        Dim RefDensity As Double = CalcTRef(JctIndex)
        Dim i As Integer, k As Integer
        For i = 1 To JctObj(JctIndex).NumberOfPipes
            k = JctObj(JctIndex).PipeIndex(i)
            If JctObj(JctIndex).PipeIndexSigned(i) > 0 Then
                Flow = Math.Abs(PipeObj(k).OutputFlowPipe * PipeObj(k).OutputEnthalpyStag(2))
                If Flow > MaxDP Then
                    MaxDP = Flow
                End If
            ElseIf JctObj(JctIndex).PipeIndexSigned(i) < 0 Then
                Flow = Math.Abs(PipeObj(k).OutputFlowPipe * PipeObj(k).OutputEnthalpyStag(1))
                If Flow > MaxDP Then
                    MaxDP = Flow
                End If
            End If
        Next i
        MaxFlowEnergyIntoJct = MaxDP
    End Function
    ''' <summary>
    ''' FlowType 0 returns the largest volumetric flow: |flow| over static density at the end
    ''' nearest the junction (end 2 for a positive signed index, end 1 otherwise). Any other
    ''' FlowType returns the largest mass-flow magnitude. Pipes with index 0 are skipped.
    ''' </summary>
    Private Function MaxFlowIntoJct(ByRef JctIndex As Integer, ByRef FlowType As Integer, Optional ByRef TimeStep As Integer = -1) As Double
        'Function returns maximum flow magnitude
        'FlowType =0 Divide by density
        'Other FlowType: Return maximum flow

        Dim Flow As Single
        Dim MaxFlow As Single
        MaxFlow = 0.0#

        Dim i As Integer, k As Integer
        For i = 1 To JctObj(JctIndex).NumberOfPipes
            k = JctObj(JctIndex).PipeIndex(i)
            If k Then
                With PipeObj(k)
                    ' For a nonzero FlowType this skips pipes that cannot beat the current
                    ' maximum; FlowType 0 must compute every ratio, since density changes the
                    ' ordering.
                    If FlowType = 0 Or Math.Abs(.OutputFlowPipe) > MaxFlow Then
                        If FlowType = 0 Then
                            If JctObj(JctIndex).PipeIndexSigned(i) > 0 Then
                                Flow = Math.Abs(.OutputFlowPipe) / DensityStaticInPipe(k, 2, -1.0E+20)
                            Else
                                Flow = Math.Abs(.OutputFlowPipe) / DensityStaticInPipe(k, 1, -1.0E+20)
                            End If
                        Else
                            Flow = Math.Abs(.OutputFlowPipe)
                        End If
                        If Flow > MaxFlow Then MaxFlow = Flow
                    End If
                End With
            End If
        Next i
        MaxFlowIntoJct = MaxFlow
    End Function

#End Region

End Module
