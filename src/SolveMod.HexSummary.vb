' Builds the heat exchanger summary grid on the output form. It gathers the configured summary
' parameters in display order and asks helper routines for each listed object's numbers or text.
' It then formats them into one tab-delimited string per object and writes those rows, the
' headers, the colors and the unit indexes into the shared summary grid. With SetupOutput true it
' also creates the tab page and resets the grid shape; with SetupOutput false it only overwrites
' the existing cells. After the summary, or straight away when no summary parameters are used, it
' shows or removes the transient heat exchanger tab.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports CodeBase.MathNet.Numerics


Partial Module SolveMod

    'Used for OUTPUT


    '   Display General Output of the Results
    Private Sub DispGenHexData(Optional ByRef SetupOutput As Boolean = (True), Optional ByRef TimeStep As Integer = (-1))

        Dim ParamOrder() As Integer
        Dim j As Integer
        Dim ParamCount As Integer
        Dim Units() As String
        Dim LineText() As String
        Dim OutputData() As Double
        Dim OutputText() As String
        Dim objno As Integer
        Dim FormatMax As Double
        Dim FormatMin As Double
        Dim Index As Integer
        Dim SumIndex As Integer = 0
        Dim i As Integer
        Dim NumberOfObj As Integer
        Dim ColorUsage As Boolean
        Dim ObjColorIndex() As Integer
        Dim ObjCol As Color
        Dim ColorObjText As Boolean
        Dim HeaderTextLen As Integer
        Dim MaxHeaderTextLen As Integer
        Dim TransientUnitIndex As Integer
        Dim LineOutput As String
        ' Dot plot multi-scenario display turns off both the per-scenario cell coloring and the
        ' row grouping borders drawn further down; every other display mode enables both.
        If COMPDATA.OutputData.MultiScenDisplay = enumMultiScenarioOutput.multiscenoutDotPlot Then
            ColorObjText = False
            ColorUsage = False
        Else
            ColorObjText = True
            ColorUsage = True
        End If


        'DETERMINES IF HEX DETAIL IS DISPLAYED

        If COMPDATA.OutputData.HexDetail = enumHexDetailOutput.hexdetailoutNone Or _
            COMPDATA.NumberOfComponentTypes(COMPDATA.objtypesEnum.objtypeHEX) = 0 Then Exit Sub

        'OUTPUT ROUTINES BEGIN HERE


        '***************************************************
        'DISPLAY SUMMARY BALANCE OF THE HEAT EXCHANGER RESULTS
        '***************************************************

        If COMPDATA.OutputData.NumHexSumParamsUsed = 0 Then GoTo TransientOutput

        'DISPLAY SYSTEM SUMMARY BALANCE RESULTS PAGE IF NOT VISIBLE

        GlobalMod.FORMMDI.displayStatus("Preparing Output -- Heat Exchanger Results")
        ' Lets the status bar repaint before the grid is built.
        Application.DoEvents()

        ' Arrays here are used from index 1, so sizing them to the count leaves element 0 unused;
        ' for example, 3 parameters fill indexes 1 to 3.
        ReDim ParamOrder(COMPDATA.OutputData.NumHexSumParamsUsed)
        ReDim Units(COMPDATA.OutputData.NumHexSumParamsUsed)

        ' SumIndex rises in step with j, so grid column j always holds parameter j, and GridColumn
        ' stores that column back into the display order entry.
        For j = 1 To COMPDATA.OutputData.NumHexSumParamsUsed

            'SELECTS THE PARAMETER TO BE USED

            SumIndex = SumIndex + 1

            ParamOrder(SumIndex) = COMPDATA.OutputData.DisplayOrderHexSum(j).ParamID
            Units(SumIndex) = COMPDATA.OutputData.DisplayOrderHexSum(j).OutputDisplayUnits

            COMPDATA.OutputData.DisplayOrderHexSum(j).GridColumn = SumIndex

        Next j

        'DETERMINE THE OBJ WHICH NEED TO BE DISPLAYED

        NumberOfObj = MSHexSumOutput.NumItems

        ' With no listed objects there are no rows, so the routine leaves before the transient tab
        ' handling as well.
        If NumberOfObj = 0 Then Exit Sub

        ReDim ObjColorIndex(NumberOfObj)

        For i = 1 To NumberOfObj
            ' ObjColorIndex maps each grid row number to the object index the value helpers read.
            ObjColorIndex(i) = MSHexSumOutput.MSObjOutIndex(i)
        Next i

        ' ParamCount is the grid row count: one header row plus one row per object, so 4 objects
        ' give 5 rows.
        ParamCount = NumberOfObj + 1

        'REDIM Temporary LINE TEXT VECTOR TO COLLECT ALL OF THE DATA
        'INTO A TABBED TEXT LINE

        If NumberOfObj = 0 Then Exit Sub

        ' Each row string starts empty and gains one cell text plus a tab per parameter, so column
        ' order in the string matches ParamOrder.
        ReDim LineText(NumberOfObj)

        For j = 1 To SumIndex

            ' Text-only parameters bypass numeric formatting and special-value checks.
            If COMPDATA.HexSumOutputParams(ParamOrder(j)).TextOnlyOutput Then

                'TEXT ONLY OUTPUT - ie, FPM and others

                ReDim OutputText(NumberOfObj)

                GetHexSumTextOnlyVars(NumberOfObj, ObjColorIndex, OutputText, ParamOrder(j), -1)

                'COMBINE EACH OBJECT'S DATA INTO THE TAB DELIMITED LINE OF TEXT

                For objno = 1 To NumberOfObj
                    LineText(objno) = LineText(objno) & OutputText(objno) & vbTab
                Next objno

            Else

                'GET ALL OF THE OBJECT DATA FOR A GIVEN PARAMETER

                ReDim OutputData(NumberOfObj)

                ' Fills OutputData(1 to NumberOfObj) for this parameter in the units chosen for
                ' its column.
                GetHexSumOutputVars(NumberOfObj, ObjColorIndex, OutputData, ParamOrder(j), Units(j), -1, True, TimeStep, ColorUsage)

                'DETERMINES THE FORMAT LIMITS OF THE DATA
                '      AND ALSO CHECKS TO SEE IF THE VALUE IS
                '      A SPECIAL OUTPUT VALUE NOT DEFINED NUMERICALLY
                '      ONE EXAMPLE OF SPECIAL OUTPUT IS THERMAL RUNAWAY

                Call Find_MaxMin_AbsoluteValues_In_Array(OutputData, NumberOfObj, FormatMin, FormatMax)

                For objno = 1 To NumberOfObj

                    Index = ObjColorIndex(objno)

                    ' Values above the flag threshold are real numbers and are formatted with the
                    ' column's shared min and max so every row in the column looks alike; values
                    ' at or below it are special result codes shown as text.
                    If OutputData(objno) > GetSpecialOutputFlags(0, True) Then
                        LineText(objno) = LineText(objno) & FormattedNumber(OutputData(objno), FormatMin, FormatMax, COMPDATA.OutputData.Digits) & vbTab
                    Else
                        LineText(objno) = LineText(objno) & GetSpecialOutputText(OutputData(objno)) & vbTab
                    End If

                Next objno

            End If

        Next j


        'INSERT DATA INTO SUMMARY BALANCE GRID

        Err.Clear()

        'DEFINE GRID CELLS FOR FIRST TIME
        'IF COMPONENT LIST IS REDEFINED AFTER

        If SetupOutput Then

            ' On setup, a new docking tab page hosting the shared heat exchanger summary grid is
            ' added to the general output tab strip.
            Dim OSumTab As C1.Win.C1Command.C1DockingTab
            Dim OSumTabPage As C1.Win.C1Command.C1DockingTabPage

            OSumTab = GlobalMod.FORMOutput.TAB_GeneralOutput
            OSumTabPage = New C1.Win.C1Command.C1DockingTabPage

            With OSumTabPage
                .Name = "Heat_Exchanger_Summary"
                .Text = GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupHEX_INFO, "Heat Exchanger Summary", "", "", "", "")
                .Tag = GlobalMod.FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridHex)
                .Controls.Add(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex))
                .BackColor = System.Drawing.SystemColors.Control
            End With

            Call OSumTab.TabPages.Add(OSumTabPage)


        End If

        With GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex)

            If SetupOutput Then
                ' The grid is hidden while it is rebuilt; its size is the header plus one row per
                ' object, and a label column plus one column per parameter.
                .Visible = False
                .Clear()
                .Tag = GlobalMod.FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridHex)
                .Dock = DockStyle.Fill
                .InitAFTGrid(GlobalMod.FORMOutput.Name, True)
                .Rows = ParamCount
                .Cols = SumIndex + 1
            End If
            Index = 0

            ' Grid row number equals object number, with row 0 reserved for headers.
            For objno = 1 To NumberOfObj


                'INSERTS OBJ DESIGNATION INTO EACH LINE OF DATA WITH
                'ANY TIME STEP DESIGNATION

                If SetupOutput Then
                    'reset object line to a single column display plus special output parameters
                    LineText(objno) = GetRowTextWithSpclCondSymbol(COMPDATA.objtypesEnum.objtypeHexSummary, objno, ColorUsage, TimeStep) & vbTab & LineText(objno)

                    ' Set text
                    .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, objno, 0, objno, .Cols - 1) = LineText(objno)
                    ' Runs after the tab string has been spread across columns 0 to Cols - 1 of
                    ' this row.
                    .InitCellDataStructForRow(objno)
                Else
                    ' Without setup, the grid keeps its shape: row objno, columns 0 to SumIndex
                    ' are selected, and Clip writes the tab-separated text into those cells.
                    .Row = objno : .RowSel = objno
                    .Col = 0 : .ColSel = SumIndex
                    .Clip = GetRowTextWithSpclCondSymbol(COMPDATA.objtypesEnum.objtypeHexSummary, objno, ColorUsage, TimeStep) & vbTab & LineText(objno)
                End If

                ' RowData keeps the object's index in the current scenario; the coloring loop
                ' compares it between neighbouring rows to find groups.
                .RowData(objno) = MSHexSumOutput.CurrentScenarioObjIndex(objno)


            Next objno

            'SET COLOR FOR TIME STEP GRID

            For objno = 1 To NumberOfObj

                ' Only columns 1 to SumIndex are colored, leaving the label column as it is.
                If ColorObjText Then

                    ObjCol = MSOutputScenarioColor(MSHexSumOutput.MSOutScenIndex(objno))
                    Call SetGridCellColor(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), ObjCol, objno, 1, objno, SumIndex)

                Else

                    Call SetGridCellColor(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), Color.White, objno, 1, objno, SumIndex)

                End If

                If ColorObjText Then

                    ' * Toggle line color for each pipe
                    ' *

                    If .RowData(objno) <> Index Then

                        ' A row whose stored index differs from the previous row's starts a new
                        ' group and gets a top border; for example, RowData 1, 1, 2 makes rows 1
                        ' and 3 group starts, since Index begins at 0.
                        .OutlineCol = 0
                        .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
                        .IsSubtotal(objno) = True

                        .DrawTopBorder(objno, 0, objno, SumIndex, 1)
                    Else
                        .IsSubtotal(objno) = False
                    End If


                    ' Remembers this row's index for the comparison on the next row.
                    Index = CInt(.RowData(objno))

                End If

            Next objno

            ' A grid with only its header row has nothing to show, so it is hidden and its tab
            ' removed.
            If .Rows = 1 Then
                .Visible = False
                With GlobalMod.FORMOutput
                    CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Heat_Exchanger_Summary")
                End With
                Exit Sub
            End If

            ' Row 0, column 0 is the corner header cell. It reads "Jct" for steady results, or,
            ' for a time step, stacks the Time label, the time text and "Jct" on three lines.
            .Row = 0 : .Col = 0

            'INSERT DATA INTO GRID HEADER

            If TimeStep < 0 Then
                .Text = GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
            Else
                LineOutput = GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "") & ":"
                LineOutput = LineOutput & ControlChars.CrLf & GlobalMod.FORMOutput.CurrentTimeText(TimeStep, False)
                LineOutput = LineOutput & ControlChars.CrLf & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                .Text = LineOutput
            End If

            For j = 1 To SumIndex

                .Col = j : .Row = 0

                ' WrapHeaders zero gives a single-line header with units. Otherwise the column is
                ' autosized for empty text to get a base width, then for the header without units.
                ' If the unitless header is wider than that base, the three-line header is used;
                ' otherwise the default form is used.
                If COMPDATA.OutputData.WrapHeaders = 0 Then
                    .Text = COMPDATA.HexSumOutputParams(ParamOrder(j)).HeaderText(Units(j))
                Else
                    .Text = ""
                    .AutoSizeCol(j)
                    MaxHeaderTextLen = GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex).ColumnCollection(.Col).Width
                    .Text = COMPDATA.HexSumOutputParams(ParamOrder(j)).HeaderNoUnits
                    .AutoSizeCol(j)
                    HeaderTextLen = GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex).ColumnCollection(.Col).Width
                    If HeaderTextLen > MaxHeaderTextLen Then
                        .Text = COMPDATA.HexSumOutputParams(ParamOrder(j)).HeaderText3Lines(Units(j))
                    Else
                        .Text = COMPDATA.HexSumOutputParams(ParamOrder(j))(Units(j))
                    End If
                End If

                .AutoSizeCol(j)

                ' Numeric columns are aligned right-bottom and text-only columns left-bottom, with
                ' CenterTop passed for the header.
                If Not COMPDATA.HexSumOutputParams(ParamOrder(j)).TextOnlyOutput Then
                    Call SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, j, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Else
                    Call SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, j, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                End If

                With COMPDATA.HexSumOutputParams(ParamOrder(j))
                    ' A negative UnitType marks a parameter without units, so ColData gets -1;
                    ' otherwise it stores the index of the chosen unit.
                    If .UnitType >= 0 Then
                        TransientUnitIndex = GetUnitIndex(.UnitType, Units(j))
                    Else
                        TransientUnitIndex = -1
                    End If
                End With

                .ColData(j) = TransientUnitIndex

            Next j


            If SetupOutput Then

                ' Only on setup is the label column aligned: left in colored mode, centered
                ' otherwise.
                If ColorObjText Then
                    Call SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                Else
                    Call SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                End If

            End If

            If ColorObjText Then
                .AutoSizeCol(0)
                ' In colored mode the label column is widened by AutoDetectCount beyond its
                ' autosized width.
                .ColWidth(0) = .ColWidth(0) + AutoDetectCount
            Else
                .AutoSizeCol(0)
            End If

            ' Clears the current cell, scrolls to the first data row and column, then shows the
            ' grid that was hidden during setup.
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
            .Visible = True

        End With

TransientOutput:
        ' The transient tab is built only on setup, for a transient XTS analysis that finished
        ' without solver errors; in any other analysis or error state it is removed.
        If GlobalMod.FORMMDI.AnalysisType = GlobalMod.analysisTypeEnum.analysisTypeTransientXTS And TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS Then
            If SetupOutput Then

                Call DispGenHexTransientData()

            End If
        Else
            With GlobalMod.FORMOutput
                CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Heat_Exchanger_Transient")
            End With
        End If

    End Sub


End Module
