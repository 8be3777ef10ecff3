' Checks mass balance at pipe junctions after a hydraulic solution. DispGenFlowBal reads junction
' flow totals for one steady state or for each transient step, takes out the specified boundary
' flow, and adds a warning line to the output list where the net flow goes past ten times the flow
' tolerance. FlowImbalance serves the solver. It builds tolerances from the pipe flows at a
' junction and the chosen tolerance mode, and returns the net inflow only when the balance error
' is larger than that tolerance.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    '**********************************************************************************
    Public Sub DispGenFlowBal()
        '**********************************************************************************

        '--tests general flow balance at junctions - no break flow or boundary flow
        '--linebreak flow calculated after piping length option known
        '--this flow is needed for testing the flow balance from the previous hydraulic solution

        Dim I, L, MaxTimeIndex, TimeStep, T As Integer
        Dim FlowBal As Single

        Dim s As String
        Dim JctQTot() As Double
        Dim JctQ(,) As Double
        Dim P_Flags As Boolean
        Dim FlowUnitsText As String

        '--flow balance information needs to be calculated for the displayed flow
        FlowUnitsText = COMPDATA.GetPreferredFlowUnits(COMPDATA.ParameterData.FlowType)
        '--start and stop depends on whether this is a steady state or transient solution
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            ' The steady arrays are indexed by junction from 1 to MaxJctIndex, so slot 0 is never
            ' read.
            ReDim JctQTot(MaxJctIndex)
            GetJctOutputVars(JctQTot, 27, "", 0, False, -1, False, 3)
            For I = 1 To MaxJctIndex
                If JctQTot(I) > GetSpecialOutputFlags(0, True) Then JctQTot(I) = -JctQTot(I)
            Next
            ' A steady run goes through the time loop once, with L = 1 and a step of 1.
            MaxTimeIndex = 1
            TimeStep = 1
            T = 1
        Else
            ' The second index runs over time steps 0 to TotalTimeSteps, so the transient loop can
            ' start at step 0.
            ReDim JctQ(MaxJctIndex, COMPDATA.TransientControl.TotalTimeSteps)
            GetJctOutputVarsTimeRange(JctQ, 27, "", 0, False, -1, -1)
            For I = 1 To MaxJctIndex
                For L = 0 To COMPDATA.TransientControl.TotalTimeSteps
                    If JctQ(I, L) > GetSpecialOutputFlags(0, True) Then JctQ(I, L) = -JctQ(I, L)
                Next
            Next
            ' The loop samples every Frequency-th step. For example, with 100 steps and a
            ' Frequency of 10, L takes the values 0, 10, …, 100.
            MaxTimeIndex = COMPDATA.TransientControl.TotalTimeSteps
            TimeStep = 0
            T = COMPDATA.TransientControl.Frequency
        End If

        '--test issues flow balance warning
        '--Flow shown in output

        For L = TimeStep To MaxTimeIndex Step T
            ' Junction types in the list below are skipped. The rest have their totals checked.
            For I = 1 To MaxJctIndex
                '--do not include the following junction types
                If JctObj(I).JctType = JunctionTypeEnum.Junction _
                   Or JctObj(I).JctType = JunctionTypeEnum.Junction _
                   Or JctObj(I).JctType = JunctionTypeEnum.Exit _
                   Or JctObj(I).JctType = JunctionTypeEnum.WYE _
                   Or (JctObj(I).JctType = JunctionTypeEnum.Valve And JctObj(I).NumberOfPipes = 1) _
                   Or (JctObj(I).JctType = JunctionTypeEnum.Control And JctObj(I).NumberOfPipes = 1) _
                   Or JctObj(I).JctType = JunctionTypeEnum.Spray _
                   Or JctObj(I).JctType = JunctionTypeEnum.Relief _
                   Or JctObj(I).JctType = JunctionTypeEnum.Source _
                   Or (JctObj(I).JctType = JunctionTypeEnum.ReliefValve And JctObj(I).NumberOfPipes = 1) _
                   Or (JctObj(I).JctType = JunctionTypeEnum.ReliefValve And ReliefValveType(I) = 3) _
                   Or JctObj(I).JctType = JunctionTypeEnum.WellPoint _
                   Or (JctObj(I).JctType = JunctionTypeEnum.Capillary And JctObj(I).NumberOfPipes = 1) Then Continue For
                ' The warning flag is reset for each junction at each time, so a warning from one
                ' junction never carries over to the next.
                P_Flags = False
                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                    FlowBal = JctQTot(I)
                Else
                    FlowBal = JctQ(I, L)
                End If
                If JctObj(I).JctType = JunctionTypeEnum.Boundary Then
                    '--the output flag affects the output flow value which
                    '--needs to be corrected for this comparison (see variable BoundaryFlowSolver)
                    If UnitsExist(JctObj(I).JBranch.BoundaryFlowUnits) Then
                        ' A steady run, or a boundary without a transient flow, subtracts the
                        ' fixed solver boundary flow. Otherwise the flow is worked out at the
                        ' current time.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or (Not (JctObj(I).JBranch.TransientExists)) Then
                            '--if this is a steady-state solution or the boundary flow is not transient, use the old approach
                            FlowBal -= JctObj(I).JBranch.BoundaryFlowSolver
                        Else
                            '--if this is a transient solution, and the boundary flow function is defined in case of boundary junction
                            Dim time As Single = L * COMPDATA.TransientControl.TimeStepSeconds
                            ' Time in seconds is the step index times TimeStepSeconds. For
                            ' example, step 20 at 0.05 s gives 1.0 s.
                            FlowBal -= GetControlParameterValue(I, time, JctObj(I).JBranch.SteadyFlow, JctObj(I).JBranch.BoundaryFlowType, -1, False, False, False, 1, 0)
                        End If
                    End If
                End If

                If FlowBal > GetSpecialOutputFlags(0, True) Then
                    If COMPDATA.SolutionData.FlowType = FlowTypeEnum.flowtypQ Then
                        ' Absolute mode flags an imbalance larger than ten times AbsFlowTolerance.
                        ' For example, a tolerance of 0.001 flags anything above 0.01.
                        If Math.Abs(FlowBal) > 10 * AbsFlowTolerance Then
                            P_Flags = True
                        End If
                    Else
                        ' The relative limit scales with the largest flow into the junction. For
                        ' example, a tolerance of 0.0001 with a maximum of 50 gives a limit of
                        ' 0.05.
                        If Math.Abs(FlowBal) > 10 * RelFlowTolerance * MaxFlowIntoJct(I, 1, -1) Then
                            P_Flags = True
                        End If
                    End If
                    ' Conversion to display units comes after the tolerance checks, so the
                    ' comparisons are made in the internal lbm/s basis.
                    FlowBal = FlowBal * Convert_from_lbm_s(FlowUnitsText)

                    If P_Flags = True Then
                        FORMOutput.WarningLevel = 3
                        ' The message text is built only for the Q and R display flow types.
                        Select Case COMPDATA.ParameterData.FlowType
                            Case FlowTypeEnum.flowtypQ
                                s = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Flow may not be balanced at Junction xxxx", JctObj(I).NumberAndName(False, 1, True), "", "", "") & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "total", "", "", "", "") & " = " & ToSTR(FlowBal) & " " & Trim(FlowUnitsText) & ")"
                            Case FlowTypeEnum.flowtypR
                                s = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Flow may not be balanced at Junction xxxx", JctObj(I).NumberAndName(False, 1, True), "", "", "") & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "total", "", "", "", "") & " = " & ToSTR(FlowBal) & " " & Trim(FlowUnitsText) & ")"
                        End Select
                        ' Only XTS transient runs add the time of the imbalance.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            s = s & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "at time", "", "", "", "") & " = " & FORMOutput.CurrentTimeText(L, False)
                            ' The time unit is added only when TimeFormatIndex is 0.
                            If COMPDATA.OutputData.TimeFormatIndex = 0 Then s = s & " " & COMPDATA.OutputData.TimeFormat
                        End If
                        FORMOutput.LST_GeneralWarnings.Items.Add(s)
                    End If
                End If
            Next I
        Next L

    End Sub

    ''' <summary>
    ''' Returns the net junction inflow, in the caller's FlowType, only when the balance error goes
    ''' past a tolerance built from the pipe and junction flows; otherwise it returns 0. With
    ''' IncludeInflows False and an R FlowType, a zero result is replaced by the junction's own
    ''' flow. Neither ByRef argument is changed.
    ''' </summary>
    Private Function FlowImbalance(ByRef JctIndex As Integer, ByRef FlowType As Integer, Optional ByRef IncludeInflows As Boolean = True) As Single

        '--this function returns the flow imbalance for a junction
        '--the difference in the calculated and measured flows
        '--the default setting is that inflows to boundary junctions are left out from the imbalance calcs
        '--in special circumstances, the flow imbalance will include boundary inflows
        '   (e.g. first attempt to solve system, use of boundary flows in case of junction BC)

        Dim PipeIndex, I As Integer
        Dim AbsFlowSum, RelFlowSum As Single
        Dim FlowBal, JctFlow As Single
        Dim TmpP, RelTolValue As Single
        AbsFlowSum = 0.0#
        RelFlowSum = 0.0#

        ' A positive lowered tolerance takes the place of RelFlowTolerance. This applies only to
        ' the relative sums.
        If FlowTolLoweredVal > 0.0# Then
            RelTolValue = FlowTolLoweredVal
        Else
            RelTolValue = RelFlowTolerance
        End If
        ' Each pipe with a nonzero output flow adds one AbsFlowTolerance, and each pipe adds the
        ' relative tolerance times its flow magnitude. For example, three flowing pipes at an
        ' absolute tolerance of 0.001 give 0.003.
        For I = 1 To JctObj(JctIndex).NumberOfPipes
            PipeIndex = JctObj(JctIndex).PipeIndex(I)
            If COMPDATA.SolutionData.FlowType <> FlowTypeEnum.flowtypR Then
                If PipeObj(PipeIndex).OutputFlowPipe <> 0.0# Then
                    '--add FlowTol to absolute sum
                    AbsFlowSum = AbsFlowSum + AbsFlowTolerance
                End If
            End If
            If COMPDATA.SolutionData.FlowType <> FlowTypeEnum.flowtypQ Then
                '--all other flow types have a constant relative tolerance
                RelFlowSum = RelFlowSum + RelTolValue * Math.Abs(PipeObj(PipeIndex).OutputFlowPipe)
            End If
        Next I
        FlowImbalance = 0.0#
        JctFlow = 0.0#
        ' Only the junction types below have an external flow. Any other type keeps JctFlow at 0.
        Select Case JctObj(JctIndex).JctType
            Case JunctionTypeEnum.Boundary
                JctFlow = JctObj(JctIndex).FlowJct
            Case JunctionTypeEnum.Exit
                JctFlow = JctObj(JctIndex).FlowJct
            Case JunctionTypeEnum.Source
                JctFlow = JctObj(JctIndex).FlowJct
            Case JunctionTypeEnum.WellPoint
                JctFlow = JctObj(JctIndex).FlowJct
            Case JunctionTypeEnum.Spray
                ' The spray flow follows a square-root law on the pressure drop,
                ' sign(dp)·sqrt(|dp|/R). For example, a dp of 4 with R = 1 gives a flow of 2. The
                ' flow is set only when the spray is open, has a positive resistance and has a
                ' junction equation.
                TmpP = P_Exit(JctIndex) - JctObj(JctIndex).OutputPressureStag
                If SprayJctIsOpen(JctIndex) And JctObj(JctIndex).JSpray.RSpray > 0.0# And JctObj(JctIndex).JctEqnNumber > 0 Then
                    JctFlow = Math.Sign(TmpP) * Math.Sqrt(Math.Abs(TmpP) / JctObj(JctIndex).JSpray.RSpray)
                End If
            Case JunctionTypeEnum.ReliefValve
                ' A specified-flow relief valve that is open counts its spray mass flow as a
                ' negative junction flow.
                If JctObj(JctIndex).JReliefValve.ValveType = PRVTypeEnum.Specified_Flow Then
                    If ReliefValveJctIsOpen(JctIndex) And JctObj(JctIndex).JReliefValve.RSpray <> 0.0# And JctObj(JctIndex).JctEqnNumber > 0 Then
                        JctFlow = -JctObj(JctIndex).JReliefValve.MDotSpray
                    End If
                End If
        End Select
        ' A nonzero junction flow adds one more absolute tolerance, in the same way as a flowing
        ' pipe.
        If COMPDATA.SolutionData.FlowType <> FlowTypeEnum.flowtypR Then
            If JctFlow <> 0.0# Then
                '--add FlowTol to absolute sum
                AbsFlowSum = AbsFlowSum + AbsFlowTolerance
            End If
        End If
        If COMPDATA.SolutionData.FlowType <> FlowTypeEnum.flowtypQ Then
            RelFlowSum = RelFlowSum + RelTolValue * Math.Abs(JctFlow)
        End If

        ' Both sums are divided by the relaxation factor, so a factor below 1 widens the
        ' tolerance. For example, 0.003 / 0.5 gives 0.006. A positive lowered relaxation is used
        ' in place of FlowRelax.
        If FlowRelaxLoweredVal > 0.0# Then
            RelFlowSum = RelFlowSum / FlowRelaxLoweredVal
            AbsFlowSum = AbsFlowSum / FlowRelaxLoweredVal
        Else
            RelFlowSum = RelFlowSum / FlowRelax
            AbsFlowSum = AbsFlowSum / FlowRelax
        End If

        ' The error is always measured with flow type 1, whatever the caller passes. The FlowType
        ' argument affects only the value returned.
        FlowBal = Math.Abs(NetFlowIntoJunction(JctIndex, 1) - JctFlow)

        Select Case COMPDATA.SolutionData.FlowType
            Case FlowTypeEnum.flowtypQ
                If FlowBal > AbsFlowSum Then FlowImbalance = NetFlowIntoJunction(JctIndex, FlowType)
            Case FlowTypeEnum.flowtypR
                If FlowBal > RelFlowSum Then FlowImbalance = NetFlowIntoJunction(JctIndex, FlowType)
            Case FlowTypeEnum.flowtypALL
                ' The ALL mode reports an imbalance only when both the absolute and the relative
                ' limit are exceeded.
                If FlowBal > AbsFlowSum And FlowBal > RelFlowSum Then FlowImbalance = NetFlowIntoJunction(JctIndex, FlowType)
            Case 3
                ' Mode value 3 reports an imbalance when either limit is exceeded.
                If FlowBal > AbsFlowSum Or FlowBal > RelFlowSum Then FlowImbalance = NetFlowIntoJunction(JctIndex, FlowType)
        End Select
        ' A junction within tolerance returns 0 unless IncludeInflows is False and the caller
        ' asked for R. In that case its own junction flow is returned.
        If FlowImbalance = 0.0# And (Not IncludeInflows) Then
            Select Case FlowType
                Case FlowTypeEnum.flowtypR
                    FlowImbalance = JctFlow
            End Select
        End If

    End Function

End Module
