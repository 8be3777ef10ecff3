' Builds the pipe sizing results grid from the current optimization output. It first collects the
' displayed parameters in display order, then copies the result entries and builds one
' tab-separated text line per result row, one column at a time. Each column holds either plain
' text or numbers formatted against that column's absolute min/max. The grid is filled from those
' lines, and then its headers are sized, columns aligned and tagged with unit indices. When
' multi-scenario display is on, rows are coloured by scenario and grouped with outline markers
' wherever the row data changes.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

#Region "Display Solutions"

    '***********************************************************************
    '* Procedure: DispPipeOptOutput
    '*
    '* Purpose:   Fill in the pipe optimization output grid.
    '*
    '***********************************************************************
    Private Sub DispPipeOptOutput()
        Dim OptIndex() As Integer
        Dim Index As Integer
        Dim UnitNames() As String
        Dim OptText() As String
        Dim ParamText() As String
        Dim ParamValue() As Double
        Dim ColumnCount As Integer = 0
        Dim ResultsCount As Integer
        Dim MaxVal As Double = Nothing
        Dim MinVal As Double = Nothing
        Dim Data As Integer()
        Dim RowCount As Long
        Dim MatrixRow As Integer
        Dim OnlyExpSens As Boolean
        Dim ShowTitleCol As Boolean
        Dim PreviousRowData As Integer = 0
        Dim WidthWithoutHeaderText As Integer
        Dim WidthWithHeaderText As Integer
        Dim Unit_index As Integer     'unit index

        ' Only when both flags are set do later runtime errors get skipped silently; Err.Clear
        ' further down resets whatever error state the value-building loop left behind.
        If EXE_Mode And ErrorTrap Then On Error Resume Next

        ' No grid is built when optimization is off or when optimization is used in GSC mode.
        If OptimizationData.OptimizeLevel = OptimizeLevelEnum.OptimizeLevelNone Then GoTo ExitProc
        If Optimization.OptimizationUse = OptimizationUseEnum.OptimizationUseGSC Then GoTo ExitProc

        ' Multi-scenario display switches on two things together: exploration/sensitivity-only
        ' data retrieval and the scenario title/colour treatment of column 0.
        If OutputData.MultiScenDisplay = CheckState.Unchecked Then
            OnlyExpSens = False
            ShowTitleCol = False
        Else
            OnlyExpSens = True
            ShowTitleCol = True
        End If


        ' The arrays are 1-based and element 0 is unused, because grid column 0 is the row title.
        ' ColumnCount always equals Index here, so GridColumn records each parameter's grid
        ' column.
        ReDim OptIndex(OutputData.NumPipeOptParamsUsed)
        ReDim UnitNames(OutputData.NumPipeOptParamsUsed)

        For Index = 1 To OutputData.NumPipeOptParamsUsed
            ColumnCount = ColumnCount + 1
            OptIndex(ColumnCount) = OutputData.DisplayOrderPipeOpt(Index).ParamID
            UnitNames(ColumnCount) = OutputData.DisplayOrderPipeOpt(Index).OutputDisplayUnits
            OutputData.DisplayOrderPipeOpt(Index).GridColumn = ColumnCount
        Next Index

        ' Result entries are copied into a 1-based Data array that is passed to the value getters
        ' below.
        ResultsCount = MSOptPipeOutput.NumItems
        If ResultsCount = 0 Then GoTo ExitProc
        ReDim Data(ResultsCount)
        For RowCount = 1 To ResultsCount
            Data(RowCount) = MSOptPipeOutput(RowCount)
        Next RowCount

        ' One extra row for the header row 0, so for example 5 results give 6 grid rows.
        RowCount = ResultsCount + 1

        If ColumnCount = 0 Then GoTo ExitProc

        With FORMMDI
            .displayStatus("Preparing Output -- Pipe Sizing Results")
            Application.DoEvents()
        End With

        'set default grid attributes
        With FORMOutput.GRD_PipeOptOutput
            .Tag = FORMOutput.GridTagPipeOptimization
            .Dock = DockStyle.Fill
            Call .InitAFTGrid(FORMOutput.Name, True)
            ' The grid stays hidden while it is filled and formatted.
            .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
            .Visible = False
            .Rows = RowCount
            If RowCount = 1 Then
                .Height = 15
                .Enabled = False
                GoTo ExitProc
            Else
                .Cols = ColumnCount + 1
                .Enabled = True
            End If
        End With

        With FORMOutput.TAB_PipeOutput
            .Visible = False

            ' A new docking tab page is created to host the grid and is added to the output tab
            ' control.
            Dim Tab As New C1.Win.C1Command.C1DockingTabPage
            With Tab
                .Name = "Pipe_Sized_Output_Table"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Sizing", "", "", "", "")
                .Tag = ToSTR(OutputFormID.Pipe_OptimOutput)
                .Controls.Add(FORMOutput.GRD_PipeOptOutput)
                .BackColor = SystemColors.Control
            End With
            .TabPages.Add(Tab)
        End With

        ' OptText(row) accumulates that row's cells, each followed by a tab, so the field order
        ' matches OptIndex and the grid column order.
        ReDim OptText(ResultsCount)

        For Index = 1 To ColumnCount
            If PipeOptOutputParams(OptIndex(Index)).TextOnlyOutput Then
                ReDim ParamText(ResultsCount)
                Call GetPipeOptInputVars(ResultsCount, Data, ParamText, OptIndex(Index), -1, OnlyExpSens)

                For MatrixRow = 1 To ResultsCount
                    OptText(MatrixRow) = OptText(MatrixRow) & ParamText(MatrixRow) & vbTab
                Next MatrixRow

            Else
                ReDim ParamValue(ResultsCount)

                Call GetPipeOptOutputVars(ResultsCount, Data, ParamValue, OptIndex(Index), UnitNames(Index), -1, True, OnlyExpSens)
                ' Min and max absolute values are taken over the whole column, so every row in
                ' that column is formatted at a consistent precision.
                Find_MaxMin_AbsoluteValues_In_Array(ParamValue, ResultsCount, MinVal, MaxVal)

                For MatrixRow = 1 To ResultsCount
                    ' Values not above the flag threshold are treated as special codes and shown
                    ' as their text instead of as a number.
                    If ParamValue(MatrixRow) > GetSpecialOutputFlags(0, True) Then
                        OptText(MatrixRow) = OptText(MatrixRow) & FormattedNumber(ParamValue(MatrixRow), MinVal, MaxVal, OutputData.Digits) & vbTab
                    Else
                        OptText(MatrixRow) = OptText(MatrixRow) & GetSpecialOutputText(ParamValue(MatrixRow)) & vbTab
                    End If
                Next MatrixRow
            End If
        Next Index

        Err.Clear()
        With FORMOutput.GRD_PipeOptOutput
            For RowCount = 1 To ResultsCount
                ' The row title is prepended with a tab so it lands in column 0, and the
                ' flexcpText assignment spreads the tab-separated line across columns 0 to Cols-1.
                OptText(RowCount) = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypePipe, RowCount, OnlyExpSens, -1) & vbTab & OptText(RowCount)
                .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, RowCount, 0, RowCount, .Cols - 1) = OptText(RowCount)
                Call .InitCellDataStructForRow(RowCount)
                ' RowData keeps the object index for each row; the scenario grouping further down
                ' compares consecutive values of it.
                .RowData(RowCount) = MSOptPipeOutput.CurrentScenarioObjIndex(RowCount)
            Next RowCount

            .Row = 0
            .Col = 0
            .ColData(0) = 0
            If LanguageObj.OutputLanguage > 0 Then
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")
            Else
                .Text = "Pipe"
            End If

            ' Taller header row when headers wrap, 43 instead of 29.
            If OutputData.WrapHeaders = CheckState.Unchecked Then
                .RowHeight(0) = 29
            Else
                .RowHeight(0) = 43
            End If
            For Index = 1 To ColumnCount
                .Col = Index
                .Row = 0

                If OutputData.WrapHeaders = CheckState.Unchecked Then
                    .TextMatrix(0, Index) = PipeOptOutputParams(OptIndex(Index)).HeaderText(UnitNames(Index))
                Else
                    ' The column is sized first with an empty header and then with the unit-less
                    ' header. If the header alone would widen the column, for example from 60 to
                    ' 80, the three-line header is used; otherwise the parameter's default header
                    ' for the units is used.
                    .TextMatrix(0, Index) = ""
                    .AutoSizeCol(Index)
                    WidthWithoutHeaderText = FORMOutput.GRD_PipeOptOutput.ColumnCollection(.Col).Width

                    .TextMatrix(0, Index) = PipeOptOutputParams(OptIndex(Index)).HeaderNoUnits()
                    .AutoSizeCol(Index)
                    WidthWithHeaderText = FORMOutput.GRD_PipeOptOutput.ColumnCollection(.Col).Width

                    If WidthWithHeaderText > WidthWithoutHeaderText Then
                        .TextMatrix(0, Index) = PipeOptOutputParams(OptIndex(Index)).HeaderText3Lines(UnitNames(Index))
                    Else
                        .TextMatrix(0, Index) = PipeOptOutputParams(OptIndex(Index))(UnitNames(Index))
                    End If

                End If
                ' Final sizing uses whichever header text was chosen above.
                .AutoSizeCol(Index)
            Next Index
            .Row = 0
            .Col = 0

            If ShowTitleCol Then

                SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                ' The title column is widened by AutoDetectCount beyond its autosized width.
                .ColWidth(0) = .ColWidth(0) + AutoDetectCount
            Else

                SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
            End If

            ' Numeric columns are right-aligned and text-only columns left-aligned.
            For Index = 1 To ColumnCount
                If Not PipeOptOutputParams(OptIndex(Index)).TextOnlyOutput Then
                    SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, Index, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Else
                    SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Index, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                End If
                With PipeOptOutputParams(OptIndex(Index))
                    'If the units have values set for Units type, get the selected index in the unit system
                    If Not .UnitType < 0 Then
                        Unit_index = GetUnitIndex(.UnitType, UnitNames(Index))
                    Else
                        Unit_index = -1
                    End If
                End With
                .ColData(Index) = Unit_index
            Next Index

            PreviousRowData = 0
            For RowCount = 1 To ResultsCount
                If ShowTitleCol Then    'for exploration/sensitivity runs

                    ' The scenario colour is looked up through each row's output scenario index;
                    ' otherwise rows are plain white.
                    SetGridCellColor(FORMOutput.GRD_PipeOptOutput, MSOutputScenarioColor(MSOptPipeOutput.MSOutScenIndex(RowCount)), RowCount, 1, RowCount, ColumnCount)
                Else
                    SetGridCellColor(FORMOutput.GRD_PipeOptOutput, System.Drawing.Color.White, RowCount, 1, RowCount, ColumnCount)
                End If

                If ShowTitleCol Then    'for exploration/sensitivity runs


                    ' A new group starts whenever RowData differs from the previous row.
                    ' PreviousRowData starts at 0, so for RowData 3, 3, 5, rows 1 and 3 become
                    ' subtotal rows with a top border.
                    If PreviousRowData <> .RowData(RowCount) Then
                        .OutlineCol = 0
                        .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
                        .IsSubtotal(RowCount) = True
                        .DrawTopBorder(RowCount, 0, RowCount, ColumnCount, 1)
                    Else
                        .IsSubtotal(RowCount) = False
                    End If
                    PreviousRowData = .RowData(RowCount)

                End If
            Next RowCount

            ' Clears the current cell and scrolls to the first data row and column.
            .Row = -1
            .Col = -1
            .TopRow = 1

            .LeftCol = 1
        End With
' Every early exit lands here and skips all remaining grid setup.
ExitProc:
    End Sub

#End Region


End Module
