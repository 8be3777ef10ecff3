' Builds the valve summary output grid from multiple-scenario valve results, and supplies
' object-index lists for the summary and slurry grids. The two GetMSRowIndex subs copy the object
' indexes held in the MS output collections into 1-based arrays sized by each collection's item
' count. DispGenVlvData fills the grid one parameter column at a time. It appends a text or
' formatted numeric cell for every valve to a tab-delimited string for that row. It then either
' creates the tab page and adds the rows (SetupOutput True) or overwrites rows already in the
' grid. After that it colours rows, marks object groups, writes headers and unit indexes, and
' finally adds or removes the transient valve tab.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.Drawing.Color
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports DevExpress.XtraCharts
Partial Module SolveMod

    'Variables required by INFORMM 6 and SMATH.



    '**** Code to support the creation of multiple scenario summary tables (START)

    '------------------------------------------------------------------------------------------------
    '***************** Variables used for creating summary output grids **************************
    '------------------------------------------------------------------------------------------------

    'These local "MS" (Multiple Scenario) variables are structured to match the
    '  data object indexing order used for the InfoMM bulk data.
    '  NOTE: this is different from the alphabetical order of objects used to store valve
    '     parameter values for a single scenario.  The translation has to happen outside
    '     this module...

    'These variables (used for output grids) are initialized during the actual
    '  values are extracted when the output grids are created (see DispGen[Object]Data Subs).
    '  The "MS" (Multiple Scenario) values are not used for *any* other processing!


    Public Sub GetMSRowIndexForSummary(ByRef LocalSummaryGrid As OutputForm.summarygridEnum, _
                                       ByRef NumDataObjs As Integer, ByRef RowIndexArray() As Integer)
        ' Copies the object indexes of the selected summary grid's MS collection into
        ' RowIndexArray, and each grid and its transient variant read the same collection.
        Dim ObjCount As Integer

        ' Entries run from 1 to NumDataObjs and element 0 is left unused. A grid value that
        ' matches no Case leaves both ByRef arguments exactly as the caller passed them.
        Select Case LocalSummaryGrid
            Case OutputForm.summarygridEnum.summarygridPump, OutputForm.summarygridEnum.summarygridPumpTrans
                NumDataObjs = MSPumpSumOutput.NumItems
                ' ReDim without Preserve discards earlier contents. With zero items it gives a
                ' one-element array and the loop does not run.
                ReDim RowIndexArray(NumDataObjs)
                For ObjCount = 1 To NumDataObjs
                    RowIndexArray(ObjCount) = MSPumpSumOutput.Item(ObjCount)
                Next ObjCount

            Case OutputForm.summarygridEnum.summarygridValve, OutputForm.summarygridEnum.summarygridValveTrans
                NumDataObjs = MSValveSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For ObjCount = 1 To NumDataObjs
                    RowIndexArray(ObjCount) = MSValveSumOutput.Item(ObjCount)
                Next ObjCount

            Case OutputForm.summarygridEnum.summarygridHex, OutputForm.summarygridEnum.summarygridHexTrans
                NumDataObjs = MSHexSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For ObjCount = 1 To NumDataObjs
                    RowIndexArray(ObjCount) = MSHexSumOutput.Item(ObjCount)
                Next ObjCount

            Case OutputForm.summarygridEnum.summarygridTank, OutputForm.summarygridEnum.summarygridTankTrans
                NumDataObjs = MSTankSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For ObjCount = 1 To NumDataObjs
                    RowIndexArray(ObjCount) = MSTankSumOutput.Item(ObjCount)
                Next ObjCount

        End Select


    End Sub

    ''' <summary>
    ''' Follows the same pattern as the summary version, but always reads MSSlurryOutput, so there
    ''' is no grid choice.
    ''' </summary>
    Public Sub GetMSRowIndexForSlurry(ByRef NumDataObjs As Integer, ByRef RowIndexArray() As Integer)
        Dim ObjCount As Integer

        NumDataObjs = MSSlurryOutput.NumItems
        ReDim RowIndexArray(NumDataObjs)
        For ObjCount = 1 To NumDataObjs
            RowIndexArray(ObjCount) = MSSlurryOutput.Item(ObjCount)
        Next ObjCount

    End Sub

    '**** Code to support the creation of multiple scenario summary tables (END)

    Private Sub DispGenVlvData(Optional ByRef SetupOutput As Boolean = True, _
                               Optional ByRef TimeStep As Integer = -1)
        ' With SetupOutput True this builds the tab page and appends rows. With False it rewrites
        ' rows already in the grid, so an earlier setup call must have created one row per valve.
        ' TimeStep -1 selects non-timed output; other values are forwarded to data retrieval and
        ' shown in the corner caption.
        Dim ColHdrIndex() As Integer
        Dim NumCols, NumRows As Integer
        Dim RowCount As Integer
        Dim ColCount As Integer
        Dim NumValveData As Integer
        Dim N As Integer
        Dim ValveData() As Double
        Dim index As Integer
        Dim ValveList() As Integer
        Dim ColumnHeaders() As String
        Dim RowLine() As String
        Dim tempColData() As String
        Dim DataMax, DataMin As Double
        Dim RowColor As System.Drawing.Color
        Dim LastScenObjIndex As Integer
        Dim MultiScen As Boolean
        Dim DispMultiScen As Boolean
        Dim DesiredWidth, FinalWidth As Integer
        Dim UnitIndex As Integer
        Dim LastValveIndex As Integer
        Dim tempStr As String

        ' MultiScen and DispMultiScen start equal. MultiScen is passed to the data and row-label
        ' routines, while DispMultiScen controls row colouring and outlining.
        DispMultiScen = (COMPDATA.OutputData.MultiScenDisplay <> 0)
        MultiScen = DispMultiScen

        ' In this case the sub returns before everything else, including the transient tab
        ' handling at its end.
        If COMPDATA.OutputData.ValveDetail <> -1 Or MSValveSumOutput.NumItems = 0 Then
            Exit Sub
        End If

        ' When no summary parameters are selected the grid is skipped, but the transient tab logic
        ' at the end still runs.
        If COMPDATA.OutputData.NumValveSumParamsUsed <> 0 Then

            FORMMDI.displayStatus("Preparing Output -- Valve Results")
            ' DoEvents lets the status text repaint before the slower data extraction.
            System.Windows.Forms.Application.DoEvents()

            ' These arrays are 1-based. ColHdrIndex maps a grid column to a parameter ID,
            ' ColumnHeaders holds that column's display units, and GridColumn records the column
            ' back on the display-order entry. For example, three used parameters become grid
            ' columns 1 to 3.
            ReDim ColHdrIndex(COMPDATA.OutputData.NumValveSumParamsUsed)
            ReDim ColumnHeaders(COMPDATA.OutputData.NumValveSumParamsUsed)
            index = 0
            For ColCount = 1 To COMPDATA.OutputData.NumValveSumParamsUsed
                index = index + 1
                ColHdrIndex(index) = COMPDATA.OutputData.DisplayOrderValveSum(ColCount).ParamID
                ColumnHeaders(index) = COMPDATA.OutputData.DisplayOrderValveSum(ColCount).OutputDisplayUnits
                COMPDATA.OutputData.DisplayOrderValveSum(ColCount).GridColumn = index
            Next ColCount
            ' LastValveIndex is the number of data columns, since column 0 holds the row label.
            LastValveIndex = index

            NumValveData = MSValveSumOutput.NumItems
            If NumValveData = 0 Then
                Exit Sub
            End If

            ReDim ValveList(NumValveData)
            For N = 1 To NumValveData
                ValveList(N) = MSValveSumOutput.Item(N)
            Next N
            NumRows = NumValveData + 1

            'Initialize Row Text Array Data to "All Empty Strings"
            If NumValveData = 0 Then Exit Sub
            ' A fresh ReDim leaves every element Nothing, which concatenates as an empty string.
            ' Each row then gains one "cell & vbTab" per column, so two columns give
            ' "a<tab>b<tab>".
            ReDim RowLine(NumValveData)

            For ColCount = 1 To LastValveIndex

                ' Text-only parameters skip numeric formatting and take their strings directly
                ' from GetValveSumTextOnlyVars.
                If COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount)).TextOnlyOutput Then

                    'Extract valve text data from InfoMM engine
                    ReDim tempColData(NumValveData)
                    GetValveSumTextOnlyVars(NumValveData, ValveList, tempColData, ColHdrIndex(ColCount), -1, -1)

                    'Put valve text data into array corresponding the entire grid
                    For RowCount = 1 To NumValveData
                        RowLine(RowCount) = RowLine(RowCount) & tempColData(RowCount) & vbTab
                    Next RowCount

                Else

                    'Extract valve data from InfoMM engine
                    ReDim ValveData(NumValveData)
                    ' Values come back in ValveList order for this column's parameter, in the
                    ' units named in its header. TimeStep and MultiScen are forwarded.
                    GetValveSumOutputVars(NumValveData, ValveList, ValveData, ColHdrIndex(ColCount), _
                                          ColumnHeaders(ColCount), -1, True, TimeStep, MultiScen)

                    'Find max absolute value of valve data
                    Find_MaxMin_AbsoluteValues_In_Array(ValveData, NumValveData, DataMin, DataMax)

                    'Put valve data into array corresponding the entire grid
                    For RowCount = 1 To NumValveData
                        ' Values at or below the threshold from GetSpecialOutputFlags(0, True) are
                        ' treated as flags and shown as the text from GetSpecialOutputText. Larger
                        ' values are formatted using the column's absolute min and max.
                        If ValveData(RowCount) > GetSpecialOutputFlags(0, True) Then
                            RowLine(RowCount) = RowLine(RowCount) & FormattedNumber(ValveData(RowCount), DataMin, _
                                                                                    DataMax, COMPDATA.OutputData.Digits) & vbTab
                        Else
                            RowLine(RowCount) = RowLine(RowCount) & GetSpecialOutputText(ValveData(RowCount)) & vbTab
                        End If
                    Next RowCount

                End If

            Next ColCount

            Dim sumGrid As OutputForm.SummaryGrid
            ' Err.Clear resets the legacy Err object before the control work that follows.
            Err.Clear()

            ' The new tab page hosts the shared valve summary grid. Its Tag is GridTagSummary(3),
            ' the same value given to the grid below.
            If SetupOutput Then
                With FORMOutput.TAB_GeneralOutput
                    Dim locTabPage As New C1.Win.C1Command.C1DockingTabPage
                    With locTabPage
                        .Name = "Valve_Summary"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "Valve Summary", _
                                                          "", "", "", "")
                        .Tag = FORMOutput.GridTagSummary(3)
                        .Controls.Add(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve))

                        .BackColor = SystemColors.Control
                    End With
                    .TabPages.Add(locTabPage)
                End With
            End If

            sumGrid = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve)

            '  Note: other grid variables are declared before tab header is added
            '         as this section contains 'declaration' sections (ReDim...).
            If SetupOutput Then
                ' The grid stays hidden while it is rebuilt and is made visible again at the end
                ' of the sub.
                sumGrid.Visible = False

                sumGrid.Clear()
                sumGrid.Tag = FORMOutput.GridTagSummary(3)
                sumGrid.Dock = DockStyle.Fill
                sumGrid.InitAFTGrid(FORMOutput.Name, True)

                'Support multi-scenario summary tables
                LastScenObjIndex = 0

                ' Rows = 1 keeps only the header row, and AddItem then appends one row per valve,
                ' so valve N lands on grid row N. The extra column is the label column 0.
                NumRows = 1
                NumCols = LastValveIndex
                sumGrid.Rows = NumRows
                sumGrid.Cols = NumCols + 1

            End If

            'Now place the final values into the grid
            For RowCount = 1 To NumValveData
                If SetupOutput Then
                    ' Column 0 text comes from GetRowTextWithSpclCondSymbol, and the tab separates
                    ' it from the data cells in RowLine.
                    tempStr = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeValveSummary, _
                                                           RowCount, MultiScen, TimeStep) & vbTab
                    sumGrid.AddItem(tempStr & RowLine(RowCount))
                    sumGrid.InitCellDataStructForRow(RowCount)
                Else
                    ' The selection spans columns 0 through LastValveIndex of the row. Assigning
                    ' Clip spreads the tab-delimited string across those cells, so the column
                    ' count must match the earlier setup.
                    sumGrid.Row = RowCount
                    sumGrid.RowSel = RowCount
                    sumGrid.Col = 0
                    sumGrid.ColSel = LastValveIndex
                    sumGrid.Clip = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeValveSummary, RowCount, _
                                                                MultiScen, TimeStep) & vbTab & RowLine(RowCount)
                End If

                ' RowData stores each row's current-scenario object index, which the next loop
                ' compares between rows.
                sumGrid.RowData(RowCount) = MSValveSumOutput.CurrentScenarioObjIndex(RowCount)
            Next RowCount

            For RowCount = 1 To NumValveData
                If DispMultiScen Then
                    ' Each row takes the colour of its scenario, or white otherwise. Colouring
                    ' starts at column 1, so the label column keeps its own colour.
                    RowColor = MSOutputScenarioColor(MSValveSumOutput.MSOutScenIndex(RowCount))
                    SetGridCellColor(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), RowColor, _
                                                                           RowCount, 1, RowCount, LastValveIndex)
                Else
                    SetGridCellColor(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), White, _
                                                                               RowCount, 1, RowCount, LastValveIndex)
                End If

                If DispMultiScen Then
                    ' A row whose object index differs from the previous row's becomes an outline
                    ' subtotal with a top border. For RowData 5, 5, 7, rows 1 and 3 start groups.
                    ' Because LastScenObjIndex starts at 0, row 1 starts a group unless its index
                    ' is 0.
                    If LastScenObjIndex <> sumGrid.RowData(RowCount) Then

                        sumGrid.OutlineCol = 0
                        sumGrid.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple

                        sumGrid.IsSubtotal(RowCount) = True
                        sumGrid.DrawTopBorder(RowCount, 0, RowCount, LastValveIndex, 1)
                    Else
                        sumGrid.IsSubtotal(RowCount) = False
                    End If

                    LastScenObjIndex = CInt(sumGrid.RowData(RowCount))
                End If

            Next RowCount

            ' When only the header row remains there are no valve rows, so the tab is removed and
            ' the sub ends.
            If sumGrid.Rows = 1 Then 'No data rows
                With FORMOutput
                    CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Valve_Summary")
                End With
                Exit Sub
            End If


            'Remove Caption and instead add to top left corner of table
            sumGrid.Row = 0
            sumGrid.Col = 0

            ' The top-left caption is "Jct" for non-timed output. For a time step it is "Time:",
            ' the time text and "Jct" on three lines.
            If TimeStep < 0 Then
                sumGrid.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
            Else
                tempStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "") & ":"
                tempStr = tempStr & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                tempStr = tempStr & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                sumGrid.Text = tempStr
            End If

            For ColCount = 1 To LastValveIndex
                sumGrid.Col = ColCount
                sumGrid.Row = 0

                ' Headers are written only during setup. If WrapHeaders is 0, the single-line
                ' header is used.
                If SetupOutput And COMPDATA.OutputData.WrapHeaders = 0 Then
                    sumGrid.Text = COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount)).HeaderText( _
                                                                    ColumnHeaders(ColCount))
                ElseIf SetupOutput Then

                    'For the best looking output text, the column width needs to include all columns
                    sumGrid.Text = ""
                    ' The column is autosized with an empty header to measure the data width, then
                    ' again with the unit-less header. If the header alone widens the column, the
                    ' three-line header is used instead.
                    sumGrid.AutoSizeCol(ColCount)
                    DesiredWidth = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve).ColumnCollection.Item(sumGrid.Col).Width
                    sumGrid.Text = COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount)).HeaderNoUnits
                    sumGrid.AutoSizeCol(ColCount)
                    FinalWidth = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve).ColumnCollection.Item(sumGrid.Col).Width

                    If FinalWidth > DesiredWidth Then
                        sumGrid.Text = COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount)).HeaderText3Lines( _
                                                                        ColumnHeaders(ColCount))
                    Else
                        sumGrid.Text = COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount))( _
                                                                        ColumnHeaders(ColCount))
                    End If

                End If

                ' The column is autosized again for its final header. Numeric columns align
                ' right-bottom and text columns left-bottom, with the header row centred at the
                ' top.
                sumGrid.AutoSizeCol(ColCount)
                If Not COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount)).TextOnlyOutput Then
                    SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), TextAlignEnum.RightBottom, _
                                                                                    ColCount, 1, TextAlignEnum.CenterTop)
                Else
                    SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), TextAlignEnum.LeftBottom, _
                                                                                     ColCount, 1, TextAlignEnum.CenterTop)
                End If

                With COMPDATA.ValveSumOutputParams(ColHdrIndex(ColCount))
                    ' ColData keeps the column's unit index, or -1 when the parameter has a
                    ' negative UnitType.
                    If .UnitType >= 0 Then
                        UnitIndex = GetUnitIndex(.UnitType, ColumnHeaders(ColCount))
                    Else
                        UnitIndex = -1
                    End If
                End With
                sumGrid.ColData(ColCount) = UnitIndex
            Next ColCount

            If SetupOutput Then
                If DispMultiScen Then
                    SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), TextAlignEnum.LeftBottom, _
                                                                                     0, 1, TextAlignEnum.CenterCenter)
                Else
                    SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), TextAlignEnum.CenterBottom, _
                                                                                     0, 1, TextAlignEnum.CenterCenter)
                End If
            End If

            ' In multi-scenario mode the label column is widened by AutoDetectCount beyond its
            ' autosized width.
            If DispMultiScen Then
                sumGrid.AutoSizeCol(0)
                sumGrid.ColWidth(0) += AutoDetectCount
            Else
                sumGrid.AutoSizeCol(0)
            End If

            ' The selection is cleared and the view scrolled to the first data cell before the
            ' grid is shown.
            sumGrid.Row = -1
            sumGrid.Col = -1
            sumGrid.TopRow = 1
            sumGrid.LeftCol = 1
            sumGrid.Visible = True

        End If

        ' The transient valve tab is built only in setup mode, for XTS transient analysis with no
        ' solver error. In any other analysis case the tab is removed, and a refresh call for a
        ' good transient run leaves it unchanged.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And _
           TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            If SetupOutput Then DispGenVlvTransientData()
        Else
            With FORMOutput
                CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Valve_Transient")
            End With
        End If

    End Sub

End Module
