' Solver helper routines for the SolveMod module, working on the shared junction, pipe and
' solver-leg arrays and the global COMPDATA settings. They reset dependent leg types before
' summation equations are rebuilt, and decide whether a non-regulating control valve should go
' back to flow or pressure control during a transient run. They also scale gravity, convert lookup
' tables to solver units and refresh loss factors before solving. Other routines check pump curve
' fits, list optimization diagnostics, test whether a spray junction is open and warn after a run
' when a control valve's open fraction falls outside 0 to 1. TransientUpdateTank, TankUpdate,
' FiniteTanksConverged and PToH have empty bodies, so the two functions return False and 0.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module SolveMod

    Private Sub TransientUpdateTank(ByRef TargetIndex As Integer, ByRef CurrentTime As Single, ByRef CurrentTimeStep As Integer, ByRef NextTime As Single, Optional ByRef TankChange As Boolean = False, Optional ByRef StateChange As Boolean = False, Optional ByRef SpecialConditionChange As Boolean = False, Optional ByRef StopTimeStep As Integer = 0)
        '***This routine is a stub to allow pasting of ARO3 code into the solver.
        '***Ultimately, the solver will only call one TransientUpdateTank and will be in modSolve
    End Sub

    '-------------------------------------------------------------------------------------
    Private Sub ClearSumDependentLegTypes()
        'DESCRIPTION: This routine clears all leg types that depend upon summation jct eqns.
        Dim LegIndex As Integer
        Dim LocalLegObj As CLegObject

        ' Visits every solver leg from 1 to NumSolverLegObjs; legs of any other type keep their
        ' current setting.
        For LegIndex = 1 To NumSolverLegObjs
            LocalLegObj = SolverLegObj(LegIndex)
            With LocalLegObj
                Select Case .LegType
                    ' All four summation-dependent kinds are reset to variable, so the next pass
                    ' can assign dependency again from a clean state.
                    Case CLegObject.legtypeEnum.legtypeDependent, CLegObject.legtypeEnum.legtypeDependentIndirect, CLegObject.legtypeEnum.legtypeDependentDirect, CLegObject.legtypeEnum.legtypeSummed
                        .LegType = CLegObject.legtypeEnum.legtypeVariable
                End Select
            End With
        Next LegIndex
    End Sub
    '***********************************************************************************************
    '*  This routine determines if a Xt control valve needs to revert to pressure control
    '***********************************************************************************************
    Private Function ControlValveXTSRegainControl(ByRef JctIndex As Integer, ByRef CurrentTime As Single) As Boolean
        Dim ControlPressure As Single
        Dim LocalJctObj As CJctControlValve
        Dim OutputRegainControl As Boolean
        Dim TempInputPressure As Single
        Dim PipeIndex As Integer
        Dim PipeIndex1 As Integer
        Dim InputPressure As Single
        Dim DynPr As Single
        Dim PrevFlow As Single
        Dim CurrentFlow As Single
        Dim CurrentPrSet As Single
        Const ControlParameterIndex As Integer = -1

        ' Any early exit below leaves the function result at its default of False, so callers see
        ' "no change" for steady runs, the start time, non-control-valve junctions and
        ' pressure-regulating valves.
        OutputRegainControl = False

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then Exit Function
        ' Skips only the exact transient start time; every later time goes on to the state test.
        If Not (CurrentTime <> COMPDATA.TransientControl.StartTimeSeconds) Then Exit Function
        If Not (JctObj(JctIndex).JctType = jtypeControlValve) Then Exit Function
        If Not (JctObj(JctIndex).JControlValve.ValveType <> valvetypePressureRegulating) Then Exit Function
        ' The checks inside run only when the junction state is anything other than open; an open
        ' junction returns False.
        If Not (JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusOpen) Then


            LocalJctObj = JctObj(JctIndex).JControlValve
            With LocalJctObj
                ControlPressure = 0
                TempInputPressure = 0
                Select Case .ValveType
                    ' Full-open and TCV valves regain control on flow. The regulating
                    ' special-condition solver must be active, and either no special condition is
                    ' set or a transient is defined.
                    Case valvetypeFullOpen, valvetypeTCV
                        If (JctObj(JctIndex).SpecialConditionSolver = specialconditionsolverRegulating) Then
                            If (JctObj(JctIndex).SpecialCondition = specialconditionNone) Or (.TransientExists = True) Then

                                'first pressure to flow
                                If JctObj(JctIndex).SpecialConditionSolver = specialconditionsolverClosing Then
                                    PrevFlow = 0
                                Else
                                    ' The previous flow is read from the junction's first
                                    ' connected pipe.
                                    PipeIndex1 = (JctObj(JctIndex).PipeIndex(1))
                                    PrevFlow = PipeObj(PipeIndex1).OutputFlowPipe
                                End If

                                ' The flow setpoint for the current time comes from the steady
                                ' flow control value through GetControlParameterValue.
                                CurrentFlow = GetControlParameterValue(JctIndex, CurrentTime, .FlowControlSteady, .ControlType, ControlParameterIndex, False, False, False, 1, 0)
                                ' Regain happens when the pipe is carrying more than the setpoint;
                                ' for example, a previous flow of 12 against a setpoint of 10 sets
                                ' the result to True and fixes the junction flow at 10.
                                If PrevFlow > CurrentFlow Then
                                    'Revise flow to that of pressure control
                                    OutputRegainControl = True
                                    JctObj(JctIndex).FlowJct = CurrentFlow
                                End If
                            End If
                        End If
                    ' PRV and PSV valves regain control on pressure. They are tested whether the
                    ' solver condition is regulating or closing.
                    Case valvetypePRValve, valvetypePSValve
                        If (JctObj(JctIndex).SpecialConditionSolver = specialconditionsolverRegulating) Or (JctObj(JctIndex).SpecialConditionSolver = specialconditionsolverClosing) Then
                            If (JctObj(JctIndex).SpecialCondition = specialconditionNone) Or (.TransientExists = True) Then
                                PipeIndex = (JctObj(JctIndex).PipeIndex(1))
                                ' InputPressure is the stagnation pressure at end 2 of the first
                                ' connected pipe; TempInputPressure, read next, is end 1 of the
                                ' second connected pipe.
                                InputPressure = PipeObj(PipeIndex).OutputPressureStag(2)
                                PipeIndex1 = (JctObj(JctIndex).PipeIndex(2))
                                TempInputPressure = PipeObj(PipeIndex1).OutputPressureStag(1)
                                CurrentPrSet = GetControlParameterValue(JctIndex, CurrentTime, .PressureControlSteady, -1, .ControlType, False, False, False, 1, 0)
                                ' With stagnation pressure control, the setpoint is raised by the
                                ' dynamic pressure in the second pipe at its current flow;
                                ' otherwise the dynamic part is zero.
                                If .Stagnation = StagnatePressure Then
                                    DynPr = DynPressureInPipe_Arrow(JctIndex, PipeIndex1, PipeObj(PipeIndex1).OutputFlowPipe, False, True)
                                Else
                                    DynPr = 0
                                End If
                                CurrentPrSet = CurrentPrSet + DynPr

                                ' The direction test uses the second pipe's flow; zero flow is
                                ' handled as reverse.
                                If PipeObj(PipeIndex1).OutputFlowPipe > 0 Then
                                    'forward flow
                                    If (.ValveType = valvetypePRValve) And (TempInputPressure >= CurrentPrSet) Then
                                        OutputRegainControl = True
                                    ElseIf (.ValveType = valvetypePSValve) And (InputPressure <= CurrentPrSet) Then
                                        OutputRegainControl = True
                                    End If
                                Else
                                    'reverse flow
                                    If InputPressure > CurrentPrSet And TempInputPressure < CurrentPrSet Then
                                        OutputRegainControl = True
                                    End If
                                End If

                                If OutputRegainControl = True Then
                                    ' The solver control value stores the setpoint without the
                                    ' dynamic part. PrSet and the junction's output stagnation
                                    ' pressure keep the raised value, so with 50 plus 2, the
                                    ' solver gets 50 and the output gets 52.
                                    .PressureControlSolver = CurrentPrSet - DynPr
                                    .PrSet = CurrentPrSet
                                    JctObj(JctIndex).OutputPressureStag = .PrSet
                                End If
                            End If
                        End If
                End Select
            End With
        End If

        ControlValveXTSRegainControl = OutputRegainControl

    End Function
    '-------------------------------------------------------------------------------------
    Private Function FiniteTanksConverged() As Boolean
        '***This routine is a stub to allow pasting of ARO3 code into the solver.
    End Function
    '-------------------------------------------------------------------------------------
    Private Sub TankUpdate(Optional ByVal LocalJctIndex As Integer = 0)
        '***This routine is a stub to allow pasting of ARO3 code into the solver.
        '***Ultimately, the solver will only call one TransientUpdateTank and will be in modSolve
    End Sub

    '-------------------------------------------------------------------------------------
    Private Sub SetupSystemData()
        'DESCRIPTION:   Compute variable system level factors for solution

        If DemoType = demotypeBasicEnergy Then
            ' The basic-energy demo always runs with a gravity factor of 1, whatever the model
            ' holds.
            COMPDATA.SystemData.Gravity = 1
        End If
        ' G is 32.17404 scaled by the gravity factor; a factor of 0.5 gives about 16.087.
        G = 32.17404 * COMPDATA.SystemData.Gravity

        'make a temp copy of array for ambient pressure table...need it in solver units
        If COMPDATA.SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.UseTable Then
            'convert to solver units
            COMPDATA.SystemData.AmbientPressureTable.SetupArraysInSolverUnits(-1, -1, -1)

        End If

        ' The NSL scale table of project fluid 1 is converted only when the properties vary with
        ' NSL and the viscosity model also uses NSL.
        Select Case COMPDATA.SystemData.VariableProperties
            Case VariablePropertiesNSL, VariablePropertiesNSLandTime
                If COMPDATA.SystemData.ViscosityData.ViscosityModel = COMPDATA.ViscosityModelEnum.UseNSL Then
                    'convert to solver units
                    COMPDATA.SystemData.ProjectFluid(1).NSLScaleData.SetupArraysInSolverUnits(-1, -1, -1)
                End If
        End Select

    End Sub

    '-------------------------------------------------------------------------------------
    Private Sub UpdateSolverLossFactors()
        '-------------------------------------------------------------------------------------
        'DESCRIPTION:   Update the solver average loss factors for all pipes,
        '               and the spray junction average pressure ratio.

        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim K As Single
        Dim ESTALLOWED As Boolean
        Dim DoTT As Boolean
        Dim LocalPipe As CPipe


        ' Spray junctions are refreshed before the junction loss data is set.
        Call UpdateSprayJcts()

        'loss coeff does not vary with stagnation---always incompressible
        ESTALLOWED = False
        DoTT = False

        ' Junction loss data is set with estimation and the DoTT option both off, matching the
        ' incompressible note above.
        Call SetJctLossData(0, ESTALLOWED, DoTT)

        ' Pipes are visited from 1 to MaxPipeIndex, and AddLossK is called for each one.
        For PipeIndex = 1 To MaxPipeIndex

            With PipeObj(PipeIndex)

                ' DoTT is reset before every pipe so that each call starts from False.
                DoTT = False
                K = .AddLossK(DoTT)
            End With
        Next PipeIndex


    End Sub

    '-------------------------------------------------------------------------------------
    Private Function ChkPumpCurves() As Boolean
        'DESCRIPTION:   This routine examines the pump curve fit data.  PumpCurveOK() determines
        '               if the range of the curve fit is big enough to pass this simulation.
        '               All jct nums of bad pumps are displayed in a message box.  If the user
        '               decides NOT to continue calculating, the routine returns False.

        Dim J As Integer, answer As Integer
        Dim Msg As String = ""
        Dim LocalJct As CJctPump
        Dim JIndex As Integer
        Dim Unused As Object

        ' The result starts as True and turns False as soon as any pump junction fails
        ' PumpCurveOK.
        ChkPumpCurves = True    'assume success

        For JIndex = 1 To MaxJctIndex

            If JctObj(JIndex).JctType = jtypePump Then
                If PUMPMod.PumpCurveOK(JIndex, Unused, 0, False) = False Then

                    ChkPumpCurves = False
                    LocalJct = JctObj(JIndex).JPump
                    ' Each failing pump adds one line to the message, so two bad pumps give two
                    ' lines before the closing text.
                    Msg = Msg & "Junction " & JctObj(JIndex).NumberAndName(False, 1, False)
                    ' For pumps with more than one configuration, the line also names the RPM and
                    ' impeller diameter of the current configuration.
                    If JctObj(JIndex).JPump.NumConfigs > 1 Then
                        Msg = Msg & " - Configuration: RPM= " & ToSTR(LocalJct.PumpConfig(LocalJct.CurrentConfig).RPM) & ", Impeller= " & ToSTR(LocalJct.PumpConfig(LocalJct.CurrentConfig).ImpellerDia) & " " & LocalJct.PumpConfig(LocalJct.CurrentConfig).ImpellerDiaUnits
                    End If
                    Msg = Msg & vbNewLine
                    If Not (BatchMode) Then
                        ChkPumpCurves = False
                    End If
                End If
            End If

        Next JIndex
        ' The message and prompt appear only if at least one pump failed.
        If Len(Msg) > 0 Then
            Msg = Msg & vbNewLine
            Msg = Msg & "The above compressor(s)/fan(s) appears to have an invalid curve fit. The curve fit constants do not close off the first quandrant."
            Msg = Msg & " Please consult the User Guide or Help System for more information."
            ShowMessage(Msg, vbOKOnly + vbCritical, 583)

            ' Only interactive runs get the chance to override: a Yes answer sets the result back
            ' to True. In batch mode, a failed curve always returns False.
            If Not (BatchMode) Then
                Msg = "Do you still want to run this model?"
                answer = VB.MsgBox(Msg, vbYesNo, AFTAppName)
                If answer = vbYes Then
                    ChkPumpCurves = True
                End If
            End If
        End If
    End Function
    '-------------------------------------------------------------------------------------
    Public Function PToH(ByRef PipeIndex As Integer, ByVal GPipe As Single) As Single
        '***This routine is a stub to allow pasting of ARO3 code into the solver.
    End Function
    '-------------------------------------------------------------------------------------
    Private Function FixedFlowPumpsExist() As Boolean
        'set this value to true if even one fixed rate pumps exists
        Dim Index As Integer
        '------------------------------------
        FixedFlowPumpsExist = False
        ' The pump list is indexed from 1 to the count of pump components. The loop stops at the
        ' first fixed-flow pump, and with no pumps the result stays False.
        For Index = 1 To NumberOfComponentTypes(CShort(jtypePump))
            If JctPump(Index).JPump.IsFixedFlowPump Then
                FixedFlowPumpsExist = True
                Exit For
            End If
        Next Index
    End Function
    '--------------------------------------------------------------------------------------------
    Public Sub DispDetailedOptInfo(ByRef List1 As System.Windows.Forms.ListBox)
        '--------------------------------------------------------------------------------------------
        'DESCRIPTION:   Accept listbox as an argument, and dump out the diagnostic
        '               info.

        Dim ParamIndex As Integer

        ' A data-bound list cannot take direct Items.Add calls, so the binding is dropped first.
        ' Items are added after any existing entries and are not cleared.
        If TypeOf List1 Is AFTListBox Then
            List1.DataSource = Nothing
        End If

        'list of all parameters specified by the user
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            With List1
                ' In GSC-access mode, everything is listed only when the method differs from GSC:
                ' first the user gradient settings, then the IPRM/RPRM values saved from the
                ' continuous search.
                If OptimizationData.Method <> GSC Then
                    'only dump out if the GRADIENT control data was modified
                    .Items.Add("")
                    .Items.Add("GSC Search Details - Gradient Control Parameters")
                    .Items.Add("")
                    For ParamIndex = 1 To OptimizationData.NumDOTCtrlData
                        With OptimizationData.DOTCtrlData(ParamIndex)
                            List1.Items.Add(.ParamName & "=" & ToSTR(.ParamVal))
                        End With
                    Next ParamIndex
                End If


                'list of what was actually used in the actual CONTIN/DOT search
                If OptimizationData.Method <> GSC Then
                    .Items.Add("")
                    .Items.Add("Actual Parameters Used for GSC Search")
                    .Items.Add("")
                    ' Integer and real parameter arrays are both listed from 1 to AutoDetectCount,
                    ' each entry in the form name(index)=value.
                    For ParamIndex = 1 To AutoDetectCount
                        .Items.Add("IPRM(" & ToSTR(ParamIndex) & ")=" & ToSTR(IPRMSaveContinuous(ParamIndex)))
                    Next ParamIndex
                    For ParamIndex = 1 To AutoDetectCount
                        .Items.Add("RPRM(" & ToSTR(ParamIndex) & ")=" & ToSTR(RPRMSaveContinuous(ParamIndex)))
                    Next ParamIndex
                End If
            End With
        ElseIf IsAutomatedSizingUsedAny() Then
            With List1
                If OptimizationData.Method <> GSC Then
                    'only dump out if the GRADIENT control data was modified
                    .Items.Add("")
                    .Items.Add("Optimization Details - Gradient Control Parameters")
                    .Items.Add("")
                    For ParamIndex = 1 To OptimizationData.NumDOTCtrlData
                        With OptimizationData.DOTCtrlData(ParamIndex)
                            List1.Items.Add(.ParamName & "=" & ToSTR(.ParamVal))
                        End With
                    Next ParamIndex
                End If

                ' Methods numbered above GSC also list the genetic-algorithm settings and the
                ' population size actually used, so they get both the gradient and genetic
                ' sections.
                If OptimizationData.Method > GSC Then
                    'only dump out if the GENETIC control data was modified
                    .Items.Add("")
                    .Items.Add("Optimization Details - Genetic Algorithm  Control Parameters")
                    .Items.Add("")
                    .Items.Add("Actual Population Size Used = " & ToSTR(GetGAPopulation))

                    For ParamIndex = 1 To OptimizationData.NumGACtrlData
                        With OptimizationData.GACtrlData(ParamIndex)
                            List1.Items.Add(.ParamName & "=" & ToSTR(.ParamVal))
                        End With
                    Next ParamIndex
                End If

                'list of what was actually used in the actual CONTIN/DOT search
                If OptimizationData.Method <> GSC Then
                    .Items.Add("")
                    .Items.Add("Actual Parameters Used for Continuous Optimization")
                    .Items.Add("")
                    For ParamIndex = 1 To AutoDetectCount
                        .Items.Add("IPRM(" & ToSTR(ParamIndex) & ")=" & ToSTR(IPRMSaveContinuous(ParamIndex)))
                    Next ParamIndex
                    For ParamIndex = 1 To AutoDetectCount
                        .Items.Add("RPRM(" & ToSTR(ParamIndex) & ")=" & ToSTR(RPRMSaveContinuous(ParamIndex)))
                    Next ParamIndex
                End If

                ' The discrete-optimization parameters are listed only at the prototype optimize
                ' level, taken from the discrete save arrays.
                If OptimizationData.OptimizeLevel = OptPrototype Then
                    .Items.Add("")
                    .Items.Add("Actual Parameters Used for Discrete Optimization")
                    .Items.Add("")
                    For ParamIndex = 1 To AutoDetectCount
                        .Items.Add("IPRM(" & ToSTR(ParamIndex) & ")=" & ToSTR(IPRMSaveDiscrete(ParamIndex)))
                    Next ParamIndex
                    For ParamIndex = 1 To AutoDetectCount
                        .Items.Add("RPRM(" & ToSTR(ParamIndex) & ")=" & ToSTR(RPRMSaveDiscrete(ParamIndex)))
                    Next ParamIndex
                End If
            End With
        End If
    End Sub
    '--------------------------------------------------------------------------------------------
    Private Function SprayJctIsOpen(ByRef JctIndex As Integer) As Boolean
        Dim LocalJctData As CJctCommon
        ' A spray junction counts as open unless the solver is closing it or some closing reason
        ' is recorded in JctClosedBy.
        SprayJctIsOpen = True
        LocalJctData = JctObj(JctIndex)
        If LocalJctData.SpecialConditionSolver = specialconditionsolverClosing Then
            SprayJctIsOpen = False
        Else
            If (Len(LocalJctData.JctClosedBy) > 0) Then
                SprayJctIsOpen = False
            End If
        End If
        LocalJctData = Nothing
    End Function
    '--------------------------------------------------------------------------------------------
    Private Sub ChkControlValveRange()
        Dim JctIndex As Integer
        Dim JctPipeIndex(1) As Integer  'control valve has only one jct user index
        Dim MaxValue As Double
        Dim MinValue As Double
        Dim VarMissOut(1) As Double
        Dim VarMissOut2D(,) As Double
        Dim CtrlJctIndex As Integer
        Dim TempStr As String
        Dim TempStr2 As String
        Dim MaxValueTime As String
        Dim MinValueTime As String
        Dim JctControlValue As Single
        Dim WarningsOK As Boolean
        Dim OutputIsOK As Boolean


        WarningsOK = True 'assume success

        ' Junctions are visited by row through JctIndexFromRow, so the warnings follow row order;
        ' any junction that is not a control valve jumps to the next row.
        For CtrlJctIndex = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(CtrlJctIndex)
            If (JctObj(JctIndex).JctType <> jtypeControlValve) Then GoTo NextCtrlJct

            ' The flag is reset for every valve; a steady-state valve with a closing reason stays
            ' OK and is not checked.
            OutputIsOK = True
            Select Case FORMMDI.AnalysisType
                Case analysisTypeEnum.analysisTypeSteady
                    If JctObj(JctIndex).JctClosedBy = "" Then
                        With JctObj(JctIndex).JControlValve
                            JctPipeIndex(1) = JctIndex
                            ' Only one junction is queried, so output variable 1 of the
                            ' single-entry index array holds its open fraction.
                            Call GetValveSumOutputVars(1, JctPipeIndex, VarMissOut, COMPDATA.objtypesEnum.objtypeValve, "", 1, False, -1, False)
                            JctControlValue = VarMissOut(1)


                            ' Values at or below the special-output flag threshold are skipped,
                            ' and others outside 0 to 1 are flagged. The fraction is turned into a
                            ' percent for the message, so 1.05 is shown as 105%.
                            If ((JctControlValue > GetSpecialOutputFlags(0, True)) AndAlso _
                                ((JctControlValue < 0) Or _
                                (JctControlValue > 1))) Then
                                OutputIsOK = False
                                JctControlValue = JctControlValue * 100
                            End If
                        End With
                    End If

                Case analysisTypeEnum.analysisTypeTransientXTS
                    'Get Valve sum outputs


                    JctPipeIndex(1) = JctIndex
                    ' The 2-D array holds one row for this valve and one column per transient time
                    ' step, for the whole run.
                    ReDim VarMissOut2D(1, COMPDATA.TransientControl.TotalTimeSteps)
                    Call GetValveSumOutputVarsTimeRange(1, JctPipeIndex, VarMissOut2D, COMPDATA.objtypesEnum.objtypeValve, "", 1, False, -1, -1)


                    'Find min and max values
                    Call GetMaxMin2D(VarMissOut2D, COMPDATA.objtypesEnum.objtypePumpSummary, 1, MaxValue, MinValue, MaxValueTime, MinValueTime, -1, -1)
                    'If value > 1(closed) or < 0(open) then out of bounds
                    If (MaxValue > 1) Then
                        OutputIsOK = False
                        TempStr2 = MaxValueTime
                        ' Transient out-of-range values are scaled by AutoDetectMultiplier for
                        ' display and keep the time at which they occurred.
                        JctControlValue = CSng(MaxValue * AutoDetectMultiplier)
                    Else
                        ' A negative minimum is reported only when it is above the special-output
                        ' flag threshold, matching the steady-state test.
                        If (MinValue < 0) And (MinValue > GetSpecialOutputFlags(0, True)) Then
                            OutputIsOK = False
                            TempStr2 = MinValueTime
                            JctControlValue = CSng(MinValue * AutoDetectMultiplier)
                        End If
                    End If

            End Select

            If Not OutputIsOK Then
                ' A blank separator line is added before the first warning only; WarningsOK then
                ' stays False for the rest of the loop.
                If WarningsOK Then
                    Call AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                    WarningsOK = False
                End If
                'generate common part of warning msg
                TempStr = "***" _
                        & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & _
                        "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Control valve open percentage outside valid range of 0-100% at Junction xxxx", JctObj(JctIndex).NumberAndName(False, 1, False), "", "", "") & _
                        " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Open Percent", "", "", "", "") & "= " & FormattedNumber(JctControlValue, JctControlValue, JctControlValue, COMPDATA.OutputData.Digits) & "%)"


                ' Transient warnings add the time of the out-of-range value in seconds, in
                ' parentheses.
                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                    TempStr = TempStr & " " & AddParen(TempStr2 & " seconds", False)
                End If


                FORMOutput.LST_GeneralWarnings.Items.Add(TempStr)
                ' Any range warning raises the output form's warning level to 3.
                FORMOutput.WarningLevel = 3
            End If


' Label for the jump that skips junctions that are not control valves.
NextCtrlJct:
        Next CtrlJctIndex
    End Sub
End Module
