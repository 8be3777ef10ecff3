' Builds the tank summary grid on the output form, with one row per entry in MSTankSumOutput and
' one column per parameter listed in OutputData.DisplayOrderTankSum. DispGenTankData first turns
' each row's values into one tab-separated string. Then, in setup mode, it creates a new tab page
' and resets the grid; otherwise it rewrites the existing rows in place. After that it colours the
' rows, groups multi-scenario rows with outline bars, writes the headers and stores each column's
' unit index in ColData. Transient tank output is shown only for an error-free transient XTS
' analysis; in every other case the Tank_Transient tab is removed.
Option Compare Text
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

Partial Module SolveMod


#Region "Output Display"
#End Region

#Region "Tank Display Routines"
    ''' <summary>
    ''' SetupOutput and TimeStep are passed ByRef but only read here. A negative TimeStep leaves the
    ''' time out of the corner header and is also passed to the value and row-label helpers.
    ''' </summary>
    Private Sub DispGenTankData(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        Dim AvarTSParamIndex(), TimeStepCount, TimeStepIndex, RowCount As Integer
        Dim AvarTSParamUnitString() As String, param() As String, Txt() As String
        Dim ParamValues() As Double
        Dim AvarModelTimeStep() As Integer
        Dim ParamIndex As Integer
        Dim TempString As String
        Dim T1 As Integer, color1 As Color
        Dim UseScenario As Integer
        Dim i As Integer
        Dim MultiScen As Boolean
        Dim FixedOrVaried As Boolean
        Dim iPrevRowParamtValu As Integer
        Dim intMinTextWidth, intMaxTextWidth As Integer
        Dim lngMaxVal, lngMinVal As Double
        Dim NewTabPage As C1DockingTabPage


        ' A nonzero MultiScenDisplay turns on scenario colouring and grouping and the
        ' multi-scenario fetch together, so both flags always hold the same value here.
        If OutputData.MultiScenDisplay = 0 Then
            FixedOrVaried = False
            MultiScen = False
        Else
            FixedOrVaried = True
            MultiScen = True
        End If

        ' The block runs only when TankDetail equals -1 and at least one component of type index 2
        ' exists; otherwise nothing is shown and no tab is removed.
        If (OutputData.TankDetail = -1) And (NumberOfComponentTypes(2) <> 0) Then

            If (OutputData.NumTankSumParamsUsed <> 0) Then

                ' DoEvents lets the status text repaint before the long build starts.
                FORMMDI.displayStatus("Preparing Output -- Tank Results")
                Application.DoEvents()

                'Setup the array of tank parameter Units (which will have constant values for all timesteps)
                ReDim AvarTSParamIndex(OutputData.NumTankSumParamsUsed)
                ReDim AvarTSParamUnitString(OutputData.NumTankSumParamsUsed)
                ' TimeStepIndex counts the displayed parameters here, not time steps. After the
                ' loop it equals NumTankSumParamsUsed and is the last grid column, because column
                ' 0 holds the row label and each GridColumn is 1-based.
                TimeStepIndex = 0
                For i = 1 To OutputData.NumTankSumParamsUsed
                    TimeStepIndex = TimeStepIndex + 1
                    AvarTSParamIndex(TimeStepIndex) = OutputData.DisplayOrderTankSum(i).ParamID
                    AvarTSParamUnitString(TimeStepIndex) = OutputData.DisplayOrderTankSum(i).OutputDisplayUnits
                    OutputData.DisplayOrderTankSum(i).GridColumn = TimeStepIndex
                Next

                ' TimeStepCount is the number of grid rows. Each row's key is copied into
                ' AvarModelTimeStep so that the getter helpers receive a plain array.
                TimeStepCount = MSTankSumOutput.NumItems
                If TimeStepCount = 0 Then GoTo ExitPoint
                ReDim AvarModelTimeStep(TimeStepCount)

                For T1 = 1 To TimeStepCount
                    AvarModelTimeStep(T1) = MSTankSumOutput(T1)
                Next T1
                ' One extra row is added for header row 0, so 4 entries give 5 rows.
                RowCount = TimeStepCount + 1

                'Now loop through the time steps, storing the values for each of the parameters
                'in text arrays for output
                If TimeStepCount = 0 Then GoTo ExitPoint
                ' The elements start as Nothing, and & treats Nothing as an empty string, so the
                ' first parameter appends to a blank row.
                ReDim Txt(TimeStepCount)

                ' Each row is built column by column, and every cell is followed by a tab; with 3
                ' parameters a row becomes "a<tab>b<tab>c<tab>".
                For ParamIndex = 1 To TimeStepIndex
                    If TankSumOutputParams(AvarTSParamIndex(ParamIndex)).TextOnlyOutput = True Then
                        ReDim param(TimeStepCount)

                        GetTankSumTextOnlyVars(TimeStepCount, AvarModelTimeStep, param, AvarTSParamIndex(ParamIndex), -1)
                        For T1 = 1 To TimeStepCount
                            Txt(T1) = Txt(T1) & param(T1) & vbTab
                        Next T1
                    Else

                        'Create array to hold value for each time step for the specified 
                        'parameter (with specified units)
                        ReDim ParamValues(TimeStepCount)

                        ' This fills ParamValues(1..TimeStepCount) in the units string chosen for
                        ' this display column.
                        GetTankSumOutputVars(TimeStepCount, AvarModelTimeStep, ParamValues, AvarTSParamIndex(ParamIndex), AvarTSParamUnitString(ParamIndex), -1, True, TimeStep, MultiScen)

                        'Get the minimum and maximum values across the time step range for
                        'use in formatting
                        Find_MaxMin_AbsoluteValues_In_Array(ParamValues, TimeStepCount, lngMinVal, lngMaxVal)

                        For T1 = 1 To TimeStepCount
                            iPrevRowParamtValu = AvarModelTimeStep(T1)
                            ' Values at or below the threshold from GetSpecialOutputFlags(0, True)
                            ' are special markers, so they are shown as text from
                            ' GetSpecialOutputText instead of as numbers.
                            If ParamValues(T1) > GetSpecialOutputFlags(0, True) Then
                                Txt(T1) = Txt(T1) & FormattedNumber(ParamValues(T1), lngMinVal, lngMaxVal, OutputData.Digits) & vbTab
                            Else
                                Txt(T1) = Txt(T1) & GetSpecialOutputText(ParamValues(T1)) & vbTab
                            End If
                        Next
                    End If
                Next ParamIndex

                Err.Clear()

                ' The tab page is named Tank_Summary because the removal calls below find it by
                ' that name. The summary grid is placed inside the page.
                If SetupOutput = True Then
                    With FORMOutput.TAB_GeneralOutput
                        NewTabPage = New C1DockingTabPage
                        With NewTabPage
                            .Name = "Tank_Summary"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupTANK_INFO, "Tank Summary", "", "", "", "")
                            .Tag = FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridTank)
                            .Controls.Add(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank))
                        End With
                        .TabPages.Add(NewTabPage)
                    End With
                End If

                With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank)
                    ' Only setup mode clears and resizes the grid. Update mode keeps the existing
                    ' row and column counts, so it relies on the same rows and parameters as the
                    ' earlier setup.
                    If SetupOutput = True Then
                        .Visible = False
                        .Clear()
                        .Tag = FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridTank)
                        .Dock = DockStyle.Fill

                        .InitAFTGrid(FORMOutput.Name, True)
                        .Rows = 1 ' it actually makes 2 rows

                        .Rows = RowCount
                        ' There is one label column plus one column per parameter, so 3 parameters
                        ' give 4 columns.
                        .Cols = TimeStepIndex + 1
                    End If
                    ' This resets to zero so that the grouping loop compares the first row's
                    ' RowData against 0.
                    iPrevRowParamtValu = 0

                    For T1 = 1 To TimeStepCount

                        'Add the Tank ID to the output string for this row
                        If SetupOutput = True Then
                            ' The row label goes first, so the tab-separated string fills columns
                            ' 0 through Cols-1 in a single text assignment.
                            Txt(T1) = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeTankSummary, T1, MultiScen, TimeStep) & vbTab & Txt(T1)

                            .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, T1, 0, T1, .Cols - 1) = Txt(T1)

                            'Make sure the current, min and max values for the row are initialized
                            .InitCellDataStructForRow(T1)
                        Else
                            ' Update mode selects row T1 across columns 0 to TimeStepIndex and
                            ' assigns Clip, which spreads the tab-separated text over that
                            ' selection.
                            .Row = T1
                            .RowSel = T1
                            .Col = 0
                            .ColSel = TimeStepIndex

                            .Clip = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeTankSummary, T1, MultiScen, TimeStep) & vbTab & Txt(T1)
                        End If

                        ' RowData holds each row's scenario object index, which the next loop uses
                        ' to find group boundaries.
                        .RowData(T1) = MSTankSumOutput.CurrentScenarioObjIndex(T1)

                    Next T1

                    ' The colour covers data columns 1 to TimeStepIndex only; column 0 is left as
                    ' it is.
                    For T1 = 1 To TimeStepCount
                        If FixedOrVaried = True Then
                            color1 = MSOutputScenarioColor(MSTankSumOutput.MSOutScenIndex(T1))
                            SetGridCellColor(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank), color1, (T1), 1, (T1), TimeStepIndex)
                        Else
                            SetGridCellColor(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank), Color.White, (T1), 1, (T1), TimeStepIndex)
                        End If

                        ' In multi-scenario mode, consecutive rows with the same RowData form a
                        ' group, and the first row of each group becomes a subtotal row with a top
                        ' border. For example, RowData 5, 5, 7 starts groups at rows 1 and 3.
                        If FixedOrVaried = True Then
                            If iPrevRowParamtValu <> .RowData(T1) Then
                                .OutlineCol = 0
                                .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
                                .IsSubtotal(T1) = True
                                .DrawTopBorder(T1, 0, T1, TimeStepIndex, 1)
                            Else
                                .IsSubtotal(T1) = False
                            End If

                            iPrevRowParamtValu = .RowData(T1)
                        End If

                    Next T1

                    'If there is no data in the grid then indicate no output
                    If .Rows = 1 Then
                        ' When only the header row remains, the tab is removed and the jump to
                        ' ExitPoint skips the transient tab handling.
                        With FORMOutput
                            Call CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Tank_Summary")
                        End With
                        GoTo ExitPoint
                    End If

                    ' The corner cell (0,0) shows "Jct". When TimeStep is 0 or more, it shows
                    ' three lines instead: "Time:", the current time text and "Jct".
                    .Row = 0
                    .Col = 0
                    If TimeStep < 0 Then
                        'JCT displayed before column headers to format text string correctly
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                    Else
                        TempString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "") & ":"
                        TempString = TempString & vbNewLine & FORMOutput.CurrentTimeText(TimeStep, False)
                        TempString = TempString & vbNewLine & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                        .Text = TempString
                    End If

                    'Add column titles and alignments
                    For ParamIndex = 1 To TimeStepIndex
                        .Col = ParamIndex
                        .Row = 0
                        ' With WrapHeaders off, the single-line header with units is used.
                        ' Otherwise the code autosizes the column with empty header text to get a
                        ' baseline width from the data cells, then again with the header without
                        ' units. If the header is wider than that baseline, the three-line header
                        ' is used so the header does not widen the column.
                        If OutputData.WrapHeaders = 0 Then
                            .Text = TankSumOutputParams(AvarTSParamIndex(ParamIndex)).HeaderText(AvarTSParamUnitString(ParamIndex))
                        Else
                            .Text = ""
                            .AutoSizeCol(ParamIndex)
                            intMinTextWidth = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank).ColumnCollection.Item(.Col).Width

                            .Text = TankSumOutputParams(AvarTSParamIndex(ParamIndex)).HeaderNoUnits
                            .AutoSizeCol(ParamIndex)
                            intMaxTextWidth = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank).ColumnCollection.Item(.Col).Width

                            If (intMaxTextWidth > intMinTextWidth) Then
                                .Text = TankSumOutputParams(AvarTSParamIndex(ParamIndex)).HeaderText3Lines(AvarTSParamUnitString(ParamIndex))
                            Else
                                .Text = TankSumOutputParams(AvarTSParamIndex(ParamIndex))(AvarTSParamUnitString(ParamIndex))
                            End If
                        End If

                        ' The final autosize fits whichever header was chosen, together with the
                        ' data.
                        .AutoSizeCol(ParamIndex)

                        ' Numeric columns are right-aligned and text-only columns left-aligned;
                        ' header row 1 is center-top in both cases.
                        If TankSumOutputParams(AvarTSParamIndex(ParamIndex)).TextOnlyOutput = False Then

                            SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank), TextAlignEnum.RightBottom, ParamIndex, 1, TextAlignEnum.CenterTop)
                        Else
                            SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank), TextAlignEnum.LeftBottom, ParamIndex, 1, TextAlignEnum.CenterTop)
                        End If

                        'Store the index of the selected units for each column in the "ColData" property
                        'of the column.
                        With TankSumOutputParams(AvarTSParamIndex(ParamIndex))
                            ' UseScenario is reused here to hold the unit index that
                            ' UNITS.GetUnitIndex returns for the column's units string. It is -1
                            ' when the parameter's UnitType is negative, and the value ends up in
                            ' ColData.
                            If .UnitType >= 0 Then
                                UseScenario = UNITS.GetUnitIndex(.UnitType, AvarTSParamUnitString(ParamIndex))
                            Else
                                UseScenario = -1
                            End If
                        End With
                        .ColData(ParamIndex) = UseScenario

                    Next ParamIndex

                    ' The label column is left-aligned in multi-scenario mode and centred
                    ' otherwise.
                    If SetupOutput = True Then
                        'row and column  and margin and gap header and features format
                        If FixedOrVaried = True Then
                            SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank), TextAlignEnum.LeftBottom, 0, 1, TextAlignEnum.CenterCenter)
                        Else
                            SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank), TextAlignEnum.CenterBottom, 0, 1, TextAlignEnum.CenterCenter)
                        End If
                    End If

                    .Col = 0
                    ' In multi-scenario mode, column 0 is widened by AutoDetectCount beyond its
                    ' autosized width.
                    If FixedOrVaried = True Then
                        .AutoSizeCol(0)
                        .ColWidth(0) = .ColWidth(0) + AutoDetectCount
                    Else
                        .AutoSizeCol(0)
                    End If

                    ' Setting -1 clears the current cell, so no cell shows as selected.
                    .Row = -1
                    .Col = -1

                    ' The grid scrolls back to the first data row and column and is shown again;
                    ' setup mode hid it while it was filled.
                    .TopRow = 1
                    .LeftCol = 1
                    .Visible = True

                End With

            End If

            ' This runs even when no summary parameters are used, but any GoTo ExitPoint above
            ' skips it. In update mode nothing is redrawn for the transient tab, although that tab
            ' is still removed when the condition fails.
            If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS) And _
                (TransientSolverError = SolverErrorEnum.NO_ERRORS) Then
                If SetupOutput = True Then
                    Call DispGenTankTransientData()
                End If
            Else
                With FORMOutput
                    Call CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Tank_Transient")
                End With
            End If

        End If

' Every early exit lands here, past the transient tab handling.
ExitPoint:

    End Sub

#End Region

End Module
