' Fills the General and Warnings output lists after a solution has been computed. DispGeneralData
' rebuilds the output tab strip and then runs a long, fixed sequence of display routines and
' checks. Each one appends lines to LST_GeneralOutput or LST_GeneralWarnings and may set
' FORMOutput.WarningLevel. After the checks it lists the multi-scenario output order, may add a
' Cost Report tab, and finally picks the Warnings tab icon from the WarningLevel left at the end.
' The order of the calls is the order in which lines appear in the lists. Option Compare Text
' makes string comparisons in the module case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports EpanetClass
Imports C1.Win.C1Command

Partial Module SolveMod

    ''**********************************************************************
    ' DESCRIPTION:  Manages the process of writing a solution
    '   to the output grid in the space and format provided by
    '   the user
    ''**********************************************************************
    Private Sub DispGeneralData()

        ' Only the error handler builds this message; the normal path never uses it.
        Dim ErrorString As String
        Dim i As Integer
        Dim Message As String

        ' The multi-scenario block sets this from the scenario's error code before each use, so no
        ' value carries over from one scenario to the next.
        Dim multiScenErrorString As String
        Dim ShowScenarioError As Boolean
        ' Makes sure the "could not be shown" header is written once, just before the first
        ' failing scenario, and not at all if no scenario fails.
        Dim AddedAtLeastOnce As Boolean
        ' Set True when the current scenario number appears among the scenarios listed for
        ' multi-scenario output; it picks the last warning branch.
        Dim currScenExists As Boolean

        ' The handler is armed only when ErrorTrap is True; otherwise a runtime error goes to the
        ' caller and the two lists stay hidden.
        If ErrorTrap Then On Error GoTo ErrorHandler

        ' Both lists stay hidden while they are filled and are made visible again at TheExit.
        FORMOutput.LST_GeneralOutput.Visible = False
        FORMOutput.LST_GeneralWarnings.Visible = False

        ' Clearing first stops lines from a previous solution from piling up, because every check
        ' below only appends.
        FORMOutput.LST_GeneralOutput.Items.Clear()
        FORMOutput.LST_GeneralWarnings.Items.Clear()

        'Delete all output tabs except for the general output window
        With FORMOutput.TAB_GeneralOutput
            ' Removing all pages also drops any Cost Report tab from the last run; that tab is
            ' added back further down only if its conditions hold again.
            .TabPages.Clear()


            Dim GeneralTab As New C1DockingTabPage
            With GeneralTab
                .Name = "General"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "General")
                .Tag = "General"
                ' The form's existing list control is placed on the new page, so every later
                ' reference through FORMOutput.LST_GeneralOutput writes to the list the user sees.
                .Controls.Add(FORMOutput.LST_GeneralOutput)
                .BackColor = SystemColors.Control
            End With
            FORMOutput.LST_GeneralOutput.Dock = System.Windows.Forms.DockStyle.Fill
            .TabPages.Add(GeneralTab)


            Dim WarningTab As New C1DockingTabPage
            With WarningTab
                .Name = "Warnings"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Warnings")
                .Tag = "Warnings"
                ' The warnings list is placed on its page the same way as the general list, so
                ' FORMOutput.LST_GeneralWarnings stays the list on screen.
                .Controls.Add(FORMOutput.LST_GeneralWarnings)
                .BackColor = SystemColors.Control
            End With
            FORMOutput.LST_GeneralWarnings.Dock = System.Windows.Forms.DockStyle.Fill
            .TabPages.Add(WarningTab)
        End With

        'Clear out the warning level
        FORMOutput.ClearWarningLevel()

        'check if GSC results are correct
        Call CheckGSCResults()

        'check if PIPE variables are disabled
        Call CheckDisabledBalance()

        ' display the solution info (convergence info) in the output window
        Call DispGenSolution()

        'general fluid & system info
        If COMPDATA.OutputData.IterToler Then
            With FORMOutput
                ' The lowered flow relaxation and tolerance values are passed in so the solution
                ' control summary can report them.
                OUTPUT.GeneralSolutionControlInfo(.LST_GeneralOutput, FlowRelaxLoweredVal, FlowTolLoweredVal)
            End With
        End If

        ' Fluid, Chempak and system information are written in that order, and only when ModFluid
        ' output is enabled.
        If COMPDATA.OutputData.ModFluid Then
            OUTPUT.GeneralFluidInfo_Arrow(FORMOutput.LST_GeneralOutput)
            Call DispChempakFluidInfo()
            With FORMOutput
                OUTPUT.GeneralSystemInfo(.LST_GeneralOutput)
            End With
        End If

        If COMPDATA.OutputData.OverallPTF = True Then
            ' Inside the overall block, heat transfer and pressure summaries are always written,
            ' while energy and min/max temperature need heat transfer to be modeled.
            Call DispGenFlow()

            If IsHeatTransferModeled() Then
                Call DispGenEnergy()
            End If

            Call DispGenHeatTransfer()
            Call DispGenPress()

            If IsHeatTransferModeled() Then
                Call DispGenMinMaxTemp()
            End If
        End If

        'GSC Info
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            With FORMOutput
                DispGenOptInfo(.LST_GeneralOutput)
            End With
        End If

        ' The optimization levels build on each other. For example, level 3 shows the optimization
        ' info only, and level 4 adds the optimization warnings.
        If IsAutomatedSizingUsedAny() Then
            With FORMOutput
                If OptimizationData.OptimizeLevel >= 2 Then 'Level 2 or higher
                    DispGenOptInfo(.LST_GeneralOutput)
                End If

                If OptimizationData.OptimizeLevel >= 4 Then 'Level 4 -- Automated Processor Sizing -- Show General Optimization Warnings
                    DispGenOptWarnings(.LST_GeneralOutput)
                End If
            End With
        End If

        With FORMOutput
            ' Cost information is written on every pass, whatever the sizing or cost settings.
            DispGenCostInfo(.LST_GeneralOutput) '= optimization cost warnings and info
        End With

        CheckTimingParameters()

        'check if relaxation coefficient is modified by the user
        ' The user may change relaxation coefficients for trouble
        ' shooting
        Call ChkRelax()

        ' Chempak info -- if Chempak was used in the mixture properties package is updated for steady state models to allow resetting properties for a new solution / analysis run.
        ' Chempak info for transient models is updated automatically each time an overall solution has been reached
        Call DispStockData()

        Call ChkNonNewtonianLimits()

        ' VB's And does not short-circuit, so both the pump count and PumpDetail are evaluated;
        ' pump results need at least one pump and PumpDetail switched on.
        If COMPDATA.NumberOfComponentTypes(compControlEnum.controlPump) > 0 And COMPDATA.OutputData.PumpDetail = True Then
            Call ChkPumpResults()
        End If

        ChkPumpViscosityCorrections()

        If COMPDATA.NumberOfComponentTypes(compControlEnum.controlJetPump) > 0 Then
            Call DispGenJetPump()
        End If

        ' A sum above zero means the model has at least one PSV, PRV or control valve.
        If COMPDATA.NumberOfComponentTypes(compControlEnum.controlPSV) + _
           COMPDATA.NumberOfComponentTypes(compControlEnum.controlPRV) + _
           COMPDATA.NumberOfComponentTypes(compControlEnum.controlControlValve) > 0 Then
            Call CheckSpecialValveState()
        End If

        Call ChkJunctionCavitation()

        'check if control valves are within their range
        If COMPDATA.NumberOfComponentTypes(compControlEnum.controlControlValve) > 0 Then
            ChkControlValveRange()
        End If

        Call ChkPipePress()

        Call CheckChempakPropertyRange()

        ' The temperature range check runs here and again after the saturation and choking checks
        ' below.
        Call ChkTempRange()

        ' The following checks are lengthy, so let the user know
        ' something is still going on

        FORMMDI.displayStatus("Preparing Output -- Checking Saturation Conditions")

        ' DoEvents processes pending window messages, so the status text is drawn before the long
        ' saturation check blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        Call CheckSaturationConditions()

        ' Some the property checks might be using a temperature for Chempak that is 
        ' outside the property tables because it detected "flashing behavior", so
        ' we need to do another property range check
        Call CheckChempakPropertyRange()

        FORMMDI.displayStatus("Preparing Output -- Checking Sonic Choking")

        ' The choking status text is given a chance to paint in the same way before
        ' CheckSonicChoking runs.
        System.Windows.Forms.Application.DoEvents()

        Call CheckSonicChoking()

        Call ChkTempRange()

        Call CheckDynamicMixtureOutflow()

        ' Display Geinfo to show max no. of iterations without convergence
        DispGenLocalIter()

        ' If there are separators, display warnings if necessary
        If COMPDATA.NumberOfComponentTypes(compControlEnum.controlSeparator) > 0 Then
            CheckSeparators()
        End If

        If COMPDATA.NumberOfComponentTypes(compControlEnum.controlPump) > 0 And COMPDATA.OutputData.PumpDetail = True Then
            ChkPumpCavit()
        End If

        DispGenJctDeltas()

        DispGenFlowBal()

        If IsHeatTransferModeled() Then
            DispGenEnergyBal()
        End If

        ChkForwardFlow()

        'Check for very short pipe lengths
        ChkPipeLen()

        CheckTankPipeElev()

        ' if the fluid is sinking below the JOF, display warning message
        ChkNegDepthInFlow()

        CheckVariableDensityUse()

        CheckTemperatureLimits()

        ' Only a split from 0 to 0.1 inclusive is reported. For example, 0.05 is listed, while -1
        ' or 0.2 prints nothing.
        If UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1 Then
            With FORMOutput.LST_GeneralOutput
                AddBlankLineIfNeeded(FORMOutput.LST_GeneralOutput)
                .Items.Add("User minimum tee flow split = " & ToSTR(UserMinFlowSplit))
            End With
        End If

        If UseStaticPressureAtDeadTee = True Then
            With FORMOutput.LST_GeneralOutput
                AddBlankLineIfNeeded(FORMOutput.LST_GeneralOutput)
                .Items.Add("Use static pressure at detailed tees with dead branches")
            End With
        End If

        ' WarningLevel is assigned, not raised to a maximum, so a later assignment replaces this
        ' 4. If the current-scenario caution below sets 2, the tab ends with the red triangle
        ' icon.
        If Not COMPDATA.SolutionData.FlowBalance Then
            With FORMOutput.LST_GeneralWarnings
                .Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** " _
                           & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Global mass balance disabled by user in Solution Control window"))
                FORMOutput.WarningLevel = 4
            End With
        End If
        ' The energy balance warning matters only when heat transfer is modeled, so a disabled
        ' energy balance is ignored otherwise.
        If Not COMPDATA.SolutionData.EnergyBalance And IsHeatTransferModeled() Then
            With FORMOutput.LST_GeneralWarnings
                .Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** " _
                           & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Global energy balance disabled by user in Solution Control window"))
                FORMOutput.WarningLevel = 4
            End With
        End If

        ' Event messages and extrapolation checks apply only to the two transient analysis types.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then

            'Show all of transient events not shown due to limits in output window display
            DispGenEventMessages()

            'Extrapolated transient data...could extend to the transient water hammer case if I just knew if I should include WH or not in this set of checks
            ChkExtrapolatedTransientData()

        End If

        'Do Multi-scenario output separately, so it will not be cleared by WriteOutput
        'Display the current setting of the MScenario output
        If COMPDATA.OutputData.MultiScenDisplay = 1 Then
            currScenExists = False
            With FORMOutput.LST_GeneralOutput
                ' The order header is written only when at least one scenario has output to list.
                If MSOutputNumScenarios > 0 Then
                    .Items.Add(" ")
                    .Items.Add("===== " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Multiple Scenario Output Order") & " =====")
                End If
                For i = 1 To MSOutputNumScenarios
                    ' MSOutputScenarioIndex maps display position i (1-based) to a scenario number
                    ' in ScenarioMgr; the full path identifies each entry.
                    .Items.Add("  #" & FormatIntValue(i, 0, MSOutputNumScenarios) & " -- " & COMPDATA.ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).FullPath)
                    If MSOutputScenarioIndex(i) = COMPDATA.ScenarioMgr.CurrentNumber Then currScenExists = True
                Next
            End With

            With FORMOutput.LST_GeneralOutput
                'Display warnings that scenarios could not be shown
                AddedAtLeastOnce = False
                ' This loop walks ScenarioMgr's own list of chosen scenarios, which can be longer
                ' than MSOutputNumScenarios; the branches below read the difference as scenarios
                ' without valid output.
                For i = 1 To COMPDATA.ScenarioMgr.NumMSOutputScenarios
                    ' Each error code is turned into its own message. Any nonzero code not listed
                    ' here falls to the generic "Incompatible output file".
                    Select Case COMPDATA.ScenarioMgr.MSOutputScenarioError(i)
                        Case MultiScenErrorEnum.multiscenerrorNone
                            multiScenErrorString = ""
                            ShowScenarioError = False
                        Case MultiScenErrorEnum.multiscenerrorNoOutputFile
                            multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The output file could not be opened")
                            ShowScenarioError = True
                        Case MultiScenErrorEnum.multiscenerrorXTSSteps
                            multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The number of calculation time steps does not match current scenario")
                            ShowScenarioError = True
                        Case MultiScenErrorEnum.multiscenerrorXTSFrequency
                            multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The output data frequency does not match current scenario")
                            ShowScenarioError = True
                        Case MultiScenErrorEnum.multiscenerrorXTSStartTime
                            multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The calculation starting time does not match current scenario")
                            ShowScenarioError = True
                        Case MultiScenErrorEnum.multiscenerrorXTSDeltaTime
                            multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The calculation time step length does not match current scenario")
                            ShowScenarioError = True
                        Case Else
                            multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Incompatible output file")
                            ShowScenarioError = True
                    End Select
                    If ShowScenarioError Then
                        If Not AddedAtLeastOnce Then
                            .Items.Add(" ")
                            .Items.Add("===== " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The Following Scenarios Could Not Be Shown In The Output") & " =====")
                            AddedAtLeastOnce = True
                        End If
                        .Items.Add("   " & COMPDATA.ScenarioMgr.Scenario(COMPDATA.ScenarioMgr.MSOutputScenarioIndex(i)).FullPath & " -- " & multiScenErrorString)
                    End If
                Next

                ' The three branches exclude one another and are tested in order. For example,
                ' three chosen scenarios with none valid give the level 2 caution, none chosen
                ' gives the level 3 note, and valid output without the current scenario gives
                ' level 2.
                If MSOutputNumScenarios = 0 And COMPDATA.ScenarioMgr.NumMSOutputScenarios > 0 Then
                    'Display warning that nothing has any output
                    Message = "You have set the display to show Multi-Scenario Output but there no scenarios that have valid output."
                    Message = Message & " Please rerun the scenarios to generate output."
                    ' As elsewhere in the module, the English text is also the lookup key passed
                    ' to GetLangString.
                    multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, Message)

                    .Items.Add(" ")
                    .Items.Add(multiScenErrorString)
                    FORMOutput.WarningLevel = 2
                    ' The warnings list gets the same text with a CAUTION prefix, followed by an
                    ' empty line as a separator.
                    multiScenErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & multiScenErrorString
                    With FORMOutput.LST_GeneralWarnings
                        .Items.Add(multiScenErrorString)
                        .Items.Add("")
                    End With


                ElseIf MSOutputNumScenarios = 0 Then
                    'Display warning that nothing has any output
                    Message = "Note: No scenarios have been set in the Multi-Scenario Output display."
                    multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, Message)

                    .Items.Add(" ")
                    .Items.Add(multiScenErrorString)
                    FORMOutput.WarningLevel = 3
                    multiScenErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & multiScenErrorString
                    With FORMOutput.LST_GeneralWarnings
                        .Items.Add(multiScenErrorString)
                        .Items.Add("")
                    End With

                ElseIf Not currScenExists Then
                    'Display warning that the current scenario is not set to be seen in multiscenario display
                    Message = "The CURRENT scenario has not been selected in the Multi-Scenario Output display."
                    multiScenErrorString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, Message)

                    .Items.Add(" ")
                    .Items.Add(multiScenErrorString)
                    FORMOutput.WarningLevel = 2
                    multiScenErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & multiScenErrorString

                    With FORMOutput.LST_GeneralWarnings
                        .Items.Add(multiScenErrorString)
                        .Items.Add("")
                    End With
                End If
            End With
        End If

        DisplaySpecialValveInfo()
        DisplaySpecialPipeLossInfo()

        ' The cost tab needs CostLevel 2 or higher plus either automated sizing or a cost
        ' calculation mode. CostLevel 2 with DoNotCalc and no sizing adds no tab.
        If CostSettings.CostLevel >= 2 And (IsAutomatedSizingUsedAny() Or FORMMDI.costcalcMode <> costcalcmodeEnum.costcalcDoNotCalc) Then  'Placed after auto design and other warnings
            'Create Tab for the cost report.
            With FORMOutput.TAB_GeneralOutput
                Dim TABCostReport As New C1DockingTabPage
                With TABCostReport
                    .Name = "Cost_Report"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Cost Report")
                    .Tag = "Cost Report"
                    .Controls.Add(FORMOutput.GRD_CostReport)
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.GRD_CostReport.Dock = System.Windows.Forms.DockStyle.Fill
                .TabPages.Add(TABCostReport)
            End With

            ' Multi-scenario cost output shows either subtotals only or the full report, chosen by
            ' ShowSubTotalsOnly.
            If COMPDATA.OutputData.MultiScenDisplay = OUTPUT_YES Then
                If COMPDATA.OutputData.ShowSubTotalsOnly Then
                    DispCostReportSummaryMultiScenario()
                Else
                    DispCostReportMultiScenario()
                End If
            Else
                'Display the cost report
                Call DisplayCostReport(PipeIndexFromRow, JctIndexFromRow)
            End If

            'Remove tab if empty
            With FORMOutput.GRD_CostReport
                ' A grid with fewer than two rows or two columns holds no report body, so the tab
                ' is taken off the strip again and the grid is hidden.
                If .Rows < 2 Or .Cols < 2 Then
                    RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Cost_Report")
                    .Visible = False
                End If
            End With
        End If

        If COMPDATA.OutputData.DetailedOptControls = True Then
            With FORMOutput
                Call DispDetailedOptInfo(.LST_GeneralOutput)
            End With
        End If

' Both normal completion and the error handler's Resume land here, so the icon is updated and the
' lists are shown again even after a trapped error.
TheExit:
        UpdateWarningTabIcon()

        FORMOutput.LST_GeneralOutput.Visible = True
        FORMOutput.LST_GeneralWarnings.Visible = True

        Exit Sub

ErrorHandler:
        ' re-display those tabs
        ErrorString = "The following error occurred when writing the General Results:" & vbNewLine & vbNewLine
        ' ErrorToString gives the runtime's message text for the error number.
        ErrorString = ErrorString & Space(6) & ErrorToString(Err.Number) & vbNewLine & vbNewLine

        ' In the VB runtime, error 7 is "Out of memory", which this text puts down to the amount
        ' of general output.
        If Err.Number = 7 Then
            ErrorString = ErrorString & " The cause is too much general information from the solution."
        End If

        ErrorString = ErrorString & " Some general information may be lost."
        Call ShowMessage(ErrorString, MsgBoxStyle.Information, -1)

        ' Err.Clear removes the error details before control resumes at TheExit.
        Err.Clear()

        ' Resume clears the pending-error state and goes on at TheExit instead of returning to the
        ' line that failed.
        Resume TheExit

    End Sub

    ''' <summary>
    ''' Maps the final WarningLevel to the Warnings tab image: 4 a blue circle, 3 a blue triangle
    ''' scaled to 16x16, 2 a red triangle, and any other value no image.
    ''' </summary>
    Private Sub UpdateWarningTabIcon()
        Select Case FORMOutput.WarningLevel
            Case 4 'All Warnings
                FORMOutput.TAB_Warnings.Image = My.Resources.aft16_warning_blueCircle
            Case 3 'Only cautions
                'C1 converts the triangle icon to a circle 
                Using bmpLargeImage As Bitmap = My.Resources.aft16_warning_blueTriangle
                    Dim sz As New System.Drawing.Size(16, 16)
                    Dim bmpSmallImage As New Bitmap(bmpLargeImage, sz)
                    FORMOutput.TAB_Warnings.Image = bmpSmallImage
                End Using
            Case 2 'Only important warnings
                FORMOutput.TAB_Warnings.Image = My.Resources.aft16_warning_redTriangle
            Case Else  'Show blank icon if none of the above conditions apply to the warnings
                FORMOutput.TAB_Warnings.Image = Nothing
        End Select
    End Sub

    Private Sub CheckTankPipeElev()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Writes total inflow and outflow lines, for steady analyses only. Flows are computed in lbm/s
    ''' and multiplied by the conversion factor for the chosen units. Passing 1 or -1 to TotalInFlow
    ''' selects inflow or outflow.
    ''' </summary>
    Private Sub DispGenFlow()

        Dim FlowUnits As String

        Dim TotalFlow As Single

        If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then
            ' the quantity of the flow balance will be done in the GeneralIterInfo
            Exit Sub
        End If

        ' If junction output parameter 27 is in use, its units are used; otherwise the preferred
        ' unit at index 5 is used.
        If IsJctOutputParameterUsed(27) = True Then
            FlowUnits = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypeJct, 27)
            TotalFlow = Convert_from_lbm_s(FlowUnits) * TotalInFlow(COMPDATA.ParameterData.FlowType, 1)

            With FORMOutput.LST_GeneralOutput.Items
                ' The same total is passed in all three value slots of FormattedNumber, together
                ' with the user's chosen digit count.
                .Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Inflow") & "= " & FormattedNumber(TotalFlow, TotalFlow, TotalFlow, COMPDATA.OutputData.Digits) & " " _
                     & Trim(FlowUnits))
            End With


            TotalFlow = Convert_from_lbm_s(FlowUnits) * TotalInFlow(COMPDATA.ParameterData.FlowType, -1)
            With FORMOutput.LST_GeneralOutput.Items
                .Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Outflow") & "= " & FormattedNumber(TotalFlow, TotalFlow, TotalFlow, COMPDATA.OutputData.Digits) _
                    & " " & Trim(FlowUnits))
            End With
        Else
            FlowUnits = COMPDATA.ParameterData.PreferredUnits(5)
            TotalFlow = Convert_from_lbm_s(FlowUnits) * TotalInFlow(COMPDATA.ParameterData.FlowType, 1)

            With FORMOutput.LST_GeneralOutput.Items
                .Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Inflow") & "= " _
                    & FormattedNumber(TotalFlow, TotalFlow, TotalFlow, COMPDATA.OutputData.Digits) & " " & Trim(FlowUnits))
            End With

            TotalFlow = Convert_from_lbm_s(FlowUnits) * TotalInFlow(COMPDATA.ParameterData.FlowType, -1)

            With FORMOutput.LST_GeneralOutput.Items
                .Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Outflow") & "= " _
                    & FormattedNumber(TotalFlow, TotalFlow, TotalFlow, COMPDATA.OutputData.Digits) & " " & Trim(FlowUnits))
            End With
        End If

    End Sub

    Private Sub DispGenCavModel()

        If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then
            Exit Sub
        End If

    End Sub

End Module
