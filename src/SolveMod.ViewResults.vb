' Builds the output window from stored solver result files. It can show one scenario or several
' scenarios side by side. ViewResults chooses which scenario files can be shown, opens them into
' the module-level MSOutputTransFile slots, and records per-scenario errors in the scenario
' manager. It then fills the general, summary, design-alert and result grids through the Disp*
' routines and closes every file again at the end. When SetupOutput is False it does not rebuild
' the tables or grid objects. Instead it reopens the files already chosen by an earlier setup pass
' (OpenMSOutputFiles) and redraws the data for the given TimeStep, so a full setup pass must come
' first.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DevExpress.XtraCharts
Imports DevExpress.XtraBars.Ribbon
Imports System.Math
Imports Northwoods.Go
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Command

Partial Module SolveMod

	'Print & Export Flags


	'Multi Scenario Output Variables

	Public Sub ViewResults(ByRef FromArchiveData As Boolean, ByRef CallFromRun As Boolean, Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

      ' These four transient settings are filled only for the XTS transient analysis type. For the
      ' steady and WH types they keep their default of 0, and NewScen keeps False for WH, because
      ' that Case is empty.
      Dim TotalTimeSteps As Integer
      Dim Frequency As Integer
      Dim StartTimeSeconds As Single
      Dim TimeStepSeconds As Single

      Dim NewScen As Boolean
      Dim ScenError As MultiScenErrorEnum

      Dim j As Integer

      ' In batch mode with no export, save, PDF or print flag set, nothing is displayed. The code
      ' only computes the final temperature deltas, archives a fresh run, closes the output file
      ' and marks output as present.
      If (BatchMode And Not (BatchFlagExportOutput Or BatchFlagSaveOutputFile Or BatchFlagSavePDFFile Or BatchFlagPrintOutput)) Then
         Call CalcFinalDT()

         ' Archiving happens only for a fresh setup after a run, never when the results were
         ' loaded from archived data, so archived results are not archived again.
         If (CallFromRun And SetupOutput And Not FromArchiveData) Then
            Call COMPDATA.ScenarioMgr.ArchiveOutput(False)
         End If

         Call TransOutFile.CloseFile(False)

         Call ClearMSOutputParams()

         COMPDATA.OutputData.IsThereOutput = -1

      Else
         ' In settling slurry mode both the steady and the transient slurry output parameter sets
         ' are adjusted before any grid is built from them.
         If SlurryMode = slurrymodeEnum.slurrymodeSettling Then
            Call ChangeSlurryOutputParameters(COMPDATA.SlurryOutputParams)
            Call ChangeSlurryOutputParameters(COMPDATA.SlurryTransOutputParams)
         End If
         Call FORMMDI.displayStatus("Preparing Output -- Setting Up Scenario Information")
         System.Windows.Forms.Application.DoEvents()

         If COMPDATA.OutputData.MultiScenDisplay = 1 Then

            'Figure out which output scenarios can be displayed
            If Not SetupOutput Then
               ' A redraw without setup keeps the scenario list chosen earlier and just reopens
               ' each accepted file.
               Call OpenMSOutputFiles()
            Else

               Call TransOutFile.CloseFile(False)
               Call ClearMSOutputParams()

               ' The file slots are sized from the total scenario count plus one, and they are
               ' filled from slot 1 upward. MSOutputNumScenarios + 1 is always the next free slot,
               ' and a rejected file's slot is reused by the next attempt because the count is not
               ' advanced.
               ReDim MSOutputTransFile(COMPDATA.ScenarioMgr.NumScenarios + 1)

               Select Case FORMMDI.AnalysisType
                  Case analysisTypeEnum.analysisTypeSteady
                     ' Steady results pass True as OpenFile's first argument, and the
                     ' CheckMultiScenFile test below runs only when NewScen is False. So only
                     ' transient files are checked against the current transient settings.
                     NewScen = True
                     TimeStep = -1
                  Case analysisTypeEnum.analysisTypeTransientXTS
                     NewScen = False

                     If TimeStep = -1 Then
                        ' TimeStep is ByRef, so replacing -1 with the form's current step also
                        ' hands the resolved step back to the caller. The steady case forces it to
                        ' -1.
                        TimeStep = FORMOutput.CurrentStep
                     End If

                     TotalTimeSteps = COMPDATA.TransientControl.TotalTimeSteps
                     Frequency = COMPDATA.TransientControl.Frequency
                     StartTimeSeconds = COMPDATA.TransientControl.StartTimeSeconds
                     TimeStepSeconds = COMPDATA.TransientControl.TimeStepSeconds
                  Case analysisTypeEnum.analysisTypeTransientWH

               End Select

               ' In the First and Both display modes the current scenario is opened before the
               ' listed scenarios, so when it is accepted it lands in slot 1.
               If COMPDATA.ScenarioMgr.MSOutputDispCurrent = CScenarioManager.outscenDispCurrentEnum.outscenDispCurrentFirst Or COMPDATA.ScenarioMgr.MSOutputDispCurrent = CScenarioManager.outscenDispCurrentEnum.outscenDispCurrentBoth Then
                  MSOutputTransFile(MSOutputNumScenarios + 1) = New CTransientOutput
                  ScenError = MultiScenErrorEnum.multiscenerrorNone
                  'See if the current scenario can be displayed
                  Call MSOutputTransFile(MSOutputNumScenarios + 1).OpenFile(NewScen, COMPDATA.ScenarioMgr.CurrentNumber, False)
                  If MSOutputTransFile(MSOutputNumScenarios + 1).FileIsOPen Then
                     ' CheckMultiScenFile compares the file against the current model's step
                     ' count, frequency, start time and step size. Any result other than
                     ' multiscenerrorNone rejects the scenario.
                     If Not NewScen Then ScenError = MSOutputTransFile(MSOutputNumScenarios + 1).CheckMultiScenFile(TotalTimeSteps, Frequency, StartTimeSeconds, TimeStepSeconds)
                     If ScenError = MultiScenErrorEnum.multiscenerrorNone Then
                        MSOutputNumScenarios = MSOutputNumScenarios + 1
                        ' ReDim Preserve grows the three parallel arrays by one and keeps the
                        ' earlier entries. Entry n describes the scenario held in file slot n.
                        ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
                        ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
                        ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)
                        With COMPDATA.ScenarioMgr
                           MSOutputScenarioIndex(MSOutputNumScenarios) = .CurrentNumber
                           ' The current scenario's color is looked up through its order number in
                           ' the scenario manager, while the loop below takes the color at the
                           ' list position j directly.
                           MSOutputScenarioColor(MSOutputNumScenarios) = .MSOutputScenarioColor(.GetMSOutputScenarioOrderNumber(.CurrentNumber))

                        End With
                        MSOutputTransFileIndex(MSOutputNumScenarios) = MSOutputNumScenarios
                     Else
                        ' A rejected file is closed, but its object stays in the slot until the
                        ' next attempt overwrites it.
                        Call MSOutputTransFile(MSOutputNumScenarios + 1).CloseFile(False)
                     End If
                  Else
                     ' When the file could not be opened at all, the error is
                     ' multiscenerrorNoOutputFile instead of a check result.
                     ScenError = MultiScenErrorEnum.multiscenerrorNoOutputFile
                  End If

                  'Store an output error, if any.
                  For j = 1 To COMPDATA.ScenarioMgr.NumMSOutputScenarios
                     ' The error is stored only at the list position holding the current scenario.
                     ' If the current scenario is not in the output list, no error is recorded for
                     ' it.
                     If COMPDATA.ScenarioMgr.MSOutputScenarioIndex(j) = COMPDATA.ScenarioMgr.CurrentNumber Then
                        COMPDATA.ScenarioMgr.MSOutputScenarioError(j) = ScenError
                        Exit For
                     End If
                  Next
               End If

               ' Example in First mode with list entries A (current), B and C: A was already
               ' opened into slot 1 above and is skipped here. B opens into slot 2 and is
               ' accepted. If C fails the check, slot 3 is closed, the count stays 2, and C's
               ' error is stored at its own j.
               For j = 1 To COMPDATA.ScenarioMgr.NumMSOutputScenarios

                  ScenError = MultiScenErrorEnum.multiscenerrorNone
                  ' In First mode the current scenario was handled above, so its list entry
                  ' neither reopens a file nor changes its stored error.
                  If COMPDATA.ScenarioMgr.MSOutputScenarioIndex(j) = COMPDATA.ScenarioMgr.CurrentNumber And COMPDATA.ScenarioMgr.MSOutputDispCurrent = CScenarioManager.outscenDispCurrentEnum.outscenDispCurrentFirst Then
                     'Don't open the output file again
                  ElseIf COMPDATA.ScenarioMgr.MSOutputScenarioIndex(j) = COMPDATA.ScenarioMgr.CurrentNumber And COMPDATA.ScenarioMgr.MSOutputDispCurrent = CScenarioManager.outscenDispCurrentEnum.outscenDispCurrentBoth And MSOutputNumScenarios > 0 Then
                     ' In Both mode the current scenario gets a second entry only if it was
                     ' accepted into slot 1. If some other scenario occupies slot 1, this list
                     ' entry adds nothing.
                     If MSOutputScenarioIndex(1) = COMPDATA.ScenarioMgr.CurrentNumber Then
                        MSOutputTransFile(MSOutputNumScenarios + 1) = New CTransientOutput
                        MSOutputNumScenarios = MSOutputNumScenarios + 1
                        ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
                        ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
                        ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)
                        MSOutputScenarioIndex(MSOutputNumScenarios) = COMPDATA.ScenarioMgr.MSOutputScenarioIndex(j)
                        MSOutputScenarioColor(MSOutputNumScenarios) = COMPDATA.ScenarioMgr.MSOutputScenarioColor(j)
                        MSOutputTransFileIndex(MSOutputNumScenarios) = MSOutputNumScenarios

                        ' The duplicate entry takes over slot 1's open file object instead of the
                        ' one just created, so both entries read the same file. OpenMSOutputFiles
                        ' repeats this sharing on redraws.
                        MSOutputTransFile(MSOutputNumScenarios) = MSOutputTransFile(1)
                     End If
                  Else
                     ' Covers every other listed scenario. It also covers the current one in Both
                     ' mode when nothing has been accepted yet, because the MSOutputNumScenarios >
                     ' 0 test above then fails.
                     MSOutputTransFile(MSOutputNumScenarios + 1) = New CTransientOutput
                     Call MSOutputTransFile(MSOutputNumScenarios + 1).OpenFile(NewScen, COMPDATA.ScenarioMgr.MSOutputScenarioIndex(j), False)

                     If MSOutputTransFile(MSOutputNumScenarios + 1).FileIsOPen Then
                        If Not NewScen Then ScenError = MSOutputTransFile(MSOutputNumScenarios + 1).CheckMultiScenFile(TotalTimeSteps, Frequency, StartTimeSeconds, TimeStepSeconds)
                        If ScenError = MultiScenErrorEnum.multiscenerrorNone Then
                           MSOutputNumScenarios = MSOutputNumScenarios + 1
                           ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
                           ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
                           ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)
                           MSOutputScenarioIndex(MSOutputNumScenarios) = COMPDATA.ScenarioMgr.MSOutputScenarioIndex(j)
                           MSOutputScenarioColor(MSOutputNumScenarios) = COMPDATA.ScenarioMgr.MSOutputScenarioColor(j)
                           MSOutputTransFileIndex(MSOutputNumScenarios) = MSOutputNumScenarios
                        Else
                           Call MSOutputTransFile(MSOutputNumScenarios + 1).CloseFile(False)
                        End If
                        ' The error is written back at list position j, so the scenario manager
                        ' keeps one status per listed scenario, whether it was accepted or
                        ' rejected.
                        COMPDATA.ScenarioMgr.MSOutputScenarioError(j) = ScenError
                     Else
                        COMPDATA.ScenarioMgr.MSOutputScenarioError(j) = MultiScenErrorEnum.multiscenerrorNoOutputFile
                     End If
                  End If
               Next j

            End If

         Else

            If Not SetupOutput Then
               ' Single-scenario redraw: reopens slot 1 for the current scenario, relying on the
               ' slot created by an earlier setup pass.
               Call MSOutputTransFile(1).OpenFile(False, COMPDATA.ScenarioMgr.CurrentNumber, False)
            Else

               Call ClearMSOutputParams()

               ' Single-scenario setup always uses exactly one slot and one entry, which holds the
               ' current scenario.
               MSOutputNumScenarios = 1
               ReDim MSOutputTransFile(MSOutputNumScenarios)

               MSOutputTransFile(1) = New CTransientOutput

               ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
               ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
               ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)

               MSOutputScenarioIndex(1) = COMPDATA.ScenarioMgr.CurrentNumber
               MSOutputTransFileIndex(1) = 1


               ' Clears any earlier error at the first list position, so a single-scenario view
               ' shows no stale multi-scenario error there.
               COMPDATA.ScenarioMgr.MSOutputScenarioError(1) = MultiScenErrorEnum.multiscenerrorNone

               Select Case FORMMDI.AnalysisType
                  Case analysisTypeEnum.analysisTypeSteady
                     ' The steady and XTS cases differ in OpenFile's first argument, as in the
                     ' multi-scenario branch. Both pass -1 as the scenario argument, unlike the
                     ' multi-scenario calls, which pass a scenario number.
                     Call MSOutputTransFile(1).OpenFile(True, -1, False)
                     TimeStep = -1
                  Case analysisTypeEnum.analysisTypeTransientXTS
                     Call MSOutputTransFile(1).OpenFile(False, -1, False)
                     If TimeStep = -1 Then
                        TimeStep = FORMOutput.CurrentStep
                     End If
                  Case analysisTypeEnum.analysisTypeTransientWH

               End Select


               'So we can access the transient output file in the transient classes
               TransOutFile = MSOutputTransFile(1)

            End If

         End If 'Display Multiple Output?

         ' Everything in this block runs only on a full setup. It resets the warning level that
         ' the Disp* routines raise and computes the final-delta values before any grid uses them.
         If SetupOutput Then
            Call FORMOutput.ClearWarningLevel()

            'Calculate the maximum final delta Temperature, Pressure and Enthalpy
            'values for comparison in graphic output.
            Call CalcFinalDT()

            Call CalcFinalDP()
            Call CalcFinalDH()

            Call ClearVR()

            'Check to see if Junction Components are in series
            Call CheckJctDeltas()

            ' Order the list of components so that the output
            ' forms have the list items and flags in the same order
            Call SortOutputByTag()
         End If


         If SetupOutput Then

            'UPGRADE_NOTE: Object MSPipeOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSPipeOutput = New CMSOutput
            ' Each of the eight result grid types gets a fresh CMSOutput tagged with its grid type
            ' on every setup pass, and the grid information is reset before the Disp routines fill
            ' it.
            MSPipeOutput.GridType = objtypesEnum.objtypePipe
            Call ResetOutputGridInformation(MSPipeOutput)
            'UPGRADE_NOTE: Object MSJctOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSJctOutput = New CMSOutput
            MSJctOutput.GridType = objtypesEnum.objtypeJct
            Call ResetOutputGridInformation(MSJctOutput)
            'UPGRADE_NOTE: Object MSPumpSumOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSPumpSumOutput = New CMSOutput
            MSPumpSumOutput.GridType = objtypesEnum.objtypePumpSummary
            Call ResetOutputGridInformation(MSPumpSumOutput)
            'UPGRADE_NOTE: Object MSValveSumOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSValveSumOutput = New CMSOutput
            MSValveSumOutput.GridType = objtypesEnum.objtypeValveSummary
            Call ResetOutputGridInformation(MSValveSumOutput)
            'UPGRADE_NOTE: Object MSHexSumOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSHexSumOutput = New CMSOutput
            MSHexSumOutput.GridType = objtypesEnum.objtypeHexSummary
            Call ResetOutputGridInformation(MSHexSumOutput)
            'UPGRADE_NOTE: Object MSTankSumOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSTankSumOutput = New CMSOutput
            MSTankSumOutput.GridType = objtypesEnum.objtypeTankSummary
            Call ResetOutputGridInformation(MSTankSumOutput)
            'UPGRADE_NOTE: Object MSOptPipeOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSOptPipeOutput = New CMSOutput
            MSOptPipeOutput.GridType = objtypesEnum.objtypePipeOptOutput
            Call ResetOutputGridInformation(MSOptPipeOutput)
            'UPGRADE_NOTE: Object MSSlurryOutput may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            MSSlurryOutput = New CMSOutput
            MSSlurryOutput.GridType = objtypesEnum.objtypeSlurryOutput
            Call ResetOutputGridInformation(MSSlurryOutput)
         End If

         If SetupOutput Then
            Call FORMMDI.displayStatus("Preparing Output -- General Section Information")
            System.Windows.Forms.Application.DoEvents()
            Call DispGeneralData()
         End If

         ' Summary sections are built only when the model contains that component type. The valve
         ' section counts five component types together, so any one of them is enough to trigger
         ' it.
         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypePump) > 0 Then
            Call DispGenPumpData(SetupOutput, TimeStep)
         End If

         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeCntlVlv) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeIsoVlv) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeGasAccum) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeCV) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeSafetyVent) > 0 Then
            Call DispGenVlvData(SetupOutput, TimeStep)
         End If

         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeHexa) > 0 Then
            ' The heat exchanger and tank summaries also need their detail flag to equal -1. Their
            ' design alerts further down depend only on the component count.
            If COMPDATA.OutputData.HexDetail = -1 Then
               Call DispGenHexData(SetupOutput, TimeStep)
            End If
         End If

         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeTank) > 0 Then
            If COMPDATA.OutputData.TankDetail = -1 Then
               Call DispGenTankData(SetupOutput, TimeStep)
            End If
         End If


         ' The mass and energy balance section depends only on its detail flag, not on any
         ' component count.
         If COMPDATA.OutputData.BalanceDetail = -1 Then
            Call DispGenMassEnergyBalance(SetupOutput, TimeStep)
         End If

         ' On a fresh run, archiving takes place after the general and summary sections are filled
         ' and before the pipe and junction results are displayed.
         If CallFromRun And SetupOutput Then
            If Not FromArchiveData Then
               Call FORMMDI.displayStatus("Preparing Output -- Archiving Results")
               System.Windows.Forms.Application.DoEvents()
               Call COMPDATA.ScenarioMgr.ArchiveOutput(False)
            End If
         End If

         Call FORMMDI.displayStatus("Preparing Output -- Pipe Results")
         System.Windows.Forms.Application.DoEvents()
         ' Pipe and junction results and their design alerts are drawn on every call, including
         ' redraws for a new TimeStep.
         Call DispPipeResults(SetupOutput, TimeStep)
         Call DispPipeDesignAlerts(SetupOutput, TimeStep)

         Call FORMMDI.displayStatus("Preparing Output -- Junction Results")
         System.Windows.Forms.Application.DoEvents()
         Call DispJctResults(SetupOutput, TimeStep)
         Call DispJctDesignAlerts(SetupOutput, TimeStep)


         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypePump) > 0 Then
            Call DispPumpDesignAlerts(SetupOutput, TimeStep)
         End If

         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeCntlVlv) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeIsoVlv) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeGasAccum) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeCV) + COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeSafetyVent) > 0 Then
            Call DispValveDesignAlerts(SetupOutput, TimeStep)
         End If

         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeHexa) > 0 Then
            Call DispHexDesignAlerts(SetupOutput, TimeStep)
         End If

         If COMPDATA.NumberOfComponentTypes(objtypesEnum.objtypeTank) > 0 Then
            Call DispTankDesignAlerts(SetupOutput, TimeStep)
         End If

         ' The GSC variable and goal sections are also called on every pass, with the same
         ' SetupOutput and TimeStep.
         Call DispGenGSCVariables(SetupOutput, TimeStep)
         Call DispGenGSCGoals(SetupOutput, TimeStep)

         ' The time-step slider is set up only for the two transient analysis types and only on a
         ' full setup, starting at the resolved TimeStep.
         If SetupOutput And (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) Then
            Call FORMOutput.SetupSlider(TimeStep)
         End If

         If Not FromArchiveData And SetupOutput Then
            ' Replace the references to the menus because the record has already been incremented.
            Call ChangeMenus(3)
         End If

         ' The graph-data toolbar item is enabled on every non-batch-skip pass.
         FORMMenus.tb_View_SelectGraphData.Enabled = True
         If SetupOutput Then
            With FORMOutput
               ' Example of the warning display: at level 0, "No Warnings" is added and the view
               ' leaves the Warnings tab. At level 1 the view leaves the Warnings tab with no
               ' message. At level 2 a help hint and a blank line are inserted at the top and the
               ' Warnings tab is selected. At level 3 or above the same happens, and both lists
               ' turn red.
               If (.WarningLevel = 0) Then
                  .LST_GeneralOutput.ForeColor = System.Drawing.SystemColors.WindowText
                  .LST_GeneralWarnings.ForeColor = System.Drawing.SystemColors.WindowText
                  .LST_GeneralWarnings.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No Warnings", "", "", "", ""))
                  ' The Warnings tab is swapped for General only if it is the one currently
                  ' selected, so any other tab the user picked stays selected.
                  If (.TAB_GeneralOutput.SelectedTab.Name = "Warnings") Then
                     .TAB_GeneralOutput.SelectedTab = .TAB_GeneralOutput.TabPages.Item("General")
                  End If
               ElseIf (.WarningLevel = 1) Then
                  .LST_GeneralOutput.ForeColor = System.Drawing.SystemColors.WindowText
                  .LST_GeneralWarnings.ForeColor = System.Drawing.SystemColors.WindowText
                  If (.TAB_GeneralOutput.SelectedTab.Name = "Warnings") Then
                     .TAB_GeneralOutput.SelectedTab = .TAB_GeneralOutput.TabPages.Item("General")
                  End If
               Else
                  If (.WarningLevel >= 3) Then
                     .LST_GeneralOutput.ForeColor = Color.Red
                     .LST_GeneralWarnings.ForeColor = Color.Red
                  Else
                     .LST_GeneralOutput.ForeColor = System.Drawing.SystemColors.WindowText
                     .LST_GeneralWarnings.ForeColor = System.Drawing.SystemColors.WindowText
                  End If
                  .LST_GeneralWarnings.Items.Insert(0, LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "For an explanation of Warnings, click an item in this list and press F1 or search for 'Warnings' in the Help system.", "", "", "", ""))
                  .LST_GeneralWarnings.Items.Insert(1, " ")
                  .TAB_GeneralOutput.SelectedTab = .TAB_GeneralOutput.TabPages.Item("Warnings")
               End If
               .Refresh()
            End With
         End If

         ' All display work is finished at this point, so the transient file and every scenario
         ' file are closed. The next redraw has to reopen them through OpenMSOutputFiles or
         ' OpenFile.
         Call TransOutFile.CloseFile(False)

         Call CloseMSOutputFiles()

         ' The output flag is set to the same -1 value here as in the batch branch.
         COMPDATA.OutputData.IsThereOutput = -1

         Call FORMOutput.ShowLabelDirections(False)

         'Check if there was previously a graphic being displayed & refresh, if requested
         If VisualOutput.NumJctParams(1) > 0 Or VisualOutput.NumPipeParams(1) > 0 Then
            VisualOutput.CurrentVRImage = 1
            If Not FORMVisual.WindowState = FormWindowState.Minimized And VisualOutput.AutoRefresh And Not BatchMode Then
               Call RefreshVRGraphics()
            End If
         End If

         'Modify output tables to allow column & row rearrangement using the mouse by dragging.
         Call SetFormStyles(FORMOutput, 0)

         With FORMOutput
            .GRD_CostReport.AllowDragging = AllowDraggingEnum.Columns
            .GRD_JunctionLoss.AllowDragging = AllowDraggingEnum.Columns
            .GRD_JunctionTransient.AllowDragging = AllowDraggingEnum.Columns
            .GRD_PipeOptOutput.AllowDragging = AllowDraggingEnum.Columns
            .GRD_PipeOutput.AllowDragging = AllowDraggingEnum.Columns
            .GRD_PipeSlurry.AllowDragging = AllowDraggingEnum.Columns
            .GRD_PipeSlurryTransient.AllowDragging = AllowDraggingEnum.Columns
            .GRD_TransientPipeOutput.AllowDragging = AllowDraggingEnum.Columns
            .GRD_PipeHeatTransfer.AllowDragging = AllowDraggingEnum.Columns
         End With

         ' The junction and summary grid lists can contain Nothing entries, and those are skipped.
         For Each GRD_JunctionOutput As AFTGrid In FORMOutput.GRDLST_JunctionOutput
            If (Not GRD_JunctionOutput Is Nothing) Then
               GRD_JunctionOutput.AllowDragging = AllowDraggingEnum.Columns
            End If
         Next
         For Each Grd_Summary As AFTGrid In FORMOutput.GRDLST_Summary
            If (Not Grd_Summary Is Nothing) Then
               Grd_Summary.AllowDragging = AllowDraggingEnum.Columns
            End If
         Next


         ' The status bar ends with the trimmed name of the current scenario, replacing the
         ' progress messages.
         FORMMDI.displayStatus(GetTrimmedScenarioName(COMPDATA.ScenarioMgr.CurrentPathName, "Scenario: "))

         System.Windows.Forms.Application.DoEvents()
      End If

   End Sub


	''' <summary>
	''' Reopens each accepted scenario's file in the slot recorded for it by the last setup pass. A
	''' second entry for the current scenario in Both mode reuses slot 1's object, the same sharing
	''' that ViewResults sets up, so that one file is not opened twice.
	''' </summary>
	Public Sub OpenMSOutputFiles()
		
		Dim j As Integer
		For j = 1 To MSOutputNumScenarios
			' The test needs j > 1 together with slot 1 holding the current scenario. Only then is
			' entry j the duplicate added in Both mode, and not the scenario's own first entry.
			If j > 1 And MSOutputScenarioIndex(j) = COMPDATA.ScenarioMgr.CurrentNumber And MSOutputScenarioIndex(1) = COMPDATA.ScenarioMgr.CurrentNumber And COMPDATA.ScenarioMgr.MSOutputDispCurrent = CScenarioManager.outscenDispCurrentEnum.outscenDispCurrentBoth Then
				MSOutputTransFile(MSOutputTransFileIndex(j)) = MSOutputTransFile(1)
			Else
				Call MSOutputTransFile(MSOutputTransFileIndex(j)).OpenFile(False, MSOutputScenarioIndex(j), False)
			End If
		Next j
	End Sub
	
	''' <summary>
	''' Closes the files in slots 1 to MSOutputNumScenarios. ViewResults calls it after every
	''' display pass. A shared slot-1 object is reached once for each entry that points to it.
	''' </summary>
	Public Sub CloseMSOutputFiles()
		
		Dim j As Integer
		For j = 1 To MSOutputNumScenarios
			Call MSOutputTransFile(j).CloseFile(False)
		Next j
		
	End Sub
	
End Module
