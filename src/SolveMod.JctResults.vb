' Builds the junction results screens of the output form from the solved model. The chosen
' junction parameters become a list of grid columns, leaving out the two per-fluid composition
' ones, and each parameter's grid column is written back into COMPDATA. One tab-separated text
' line is then built per output row and added both to the All Junctions grid and to the grid for
' that junction's type. Tab tags carry the routing: 0 is the overview grid, a positive tag is a
' junction type number, and negative tags mark the loss, composition, constraint and
' database-source tabs that other routines fill. With SetupOutput true the tab strip is rebuilt
' and headers are written; with it false the existing tabs are reused, rows are refilled with
' drawing held off, and the grids are repainted at the end, before the loss, transient,
' constraint, database-source and multi-fluid composition parts follow.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports C1.Win.C1Command
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports ARMDLL

Partial Module SolveMod

#Region "Output Routines - Junction Data"

    ''' <summary>
    ''' SetupOutput True rebuilds every junction tab and its headers, while False keeps the current
    ''' tabs and headers and only replaces the data rows. TimeStep -1 gives the plain "Jct" corner
    ''' title; a value of zero or more is passed to the value getters and adds a time line to the
    ''' corner title of each grid. Neither argument is assigned here, although both are ByRef.
    ''' </summary>
    Sub DispJctResults(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        Dim OutputParamID() As Integer
        Dim OutputParamDisplayUnits() As String
        Dim Col As Integer
        Dim NumRows As Integer
        Dim GridCurrentRow As String
        Dim OutputArray() As Double
        Dim RowText() As String
        ' Only indexes 1 to 29 are used, one per junction type number, so element 0 stays empty in
        ' both arrays.
        Dim SortedTypes(29) As String
        Dim SortedIndex(29) As Integer
        Dim JctType As Integer
        ' Per-type row counters indexed by junction type number; the ReDim before the fill loop
        ' resets them all to zero on every call.
        Dim TypeRows() As Integer
        ' Absolute-value range of the column being formatted, recomputed for each parameter before
        ' its values are turned into text.
        Dim MaxOfArray, MinOfArray As Single
        Dim TotalRows As Integer
        Dim CurrentJct As Integer
        Dim Row As Integer
        Dim RClr As Color
        Dim MultiFlag As Boolean
        Dim NumOutParms As Integer
        Dim FluidNum, J As Integer
        Dim StrLine1, StrLine2 As String
        Dim TrueWidth, LeftWidth As Integer
        Dim HeaderText() As String
        Dim CompositionFlag As Boolean
        Dim CompRows As Integer
        Dim CurParamID As Integer
        Dim TempStr2 As String
        Dim TmpStr As String
        Dim CompParamID() As Integer
        Dim CompDisplayUnits() As String
        Dim TmpVal As Single
        Dim TmpArr() As Double
        Dim TempArr() As String
        Dim SelectedRow As Integer
        Dim TabName As String
        Dim TabIndex As Integer
        Dim CurTabPage As Integer

        ' Only a full setup clears the form's output controls. A refresh must leave them in place,
        ' because the later code reads the existing tabs' tags to find the grids to refill.
        If SetupOutput Then
            FORMOutput.ClearFormOutputCtrls(3)
        End If

        ' Any multi-scenario display setting turns on both flags. CompositionFlag is passed to the
        ' value getters and to the row-label builder. MultiFlag selects scenario colours,
        ' left-aligned and widened label columns, and the outline lines that separate junctions.
        If COMPDATA.OutputData.MultiScenDisplay = COMPDATA.MultiScenDisplayEnum.ShowSingleScenOnly Then
            CompositionFlag = False
            MultiFlag = False
        Else
            'Force a switch to show multiple scenarios on one screen display.
            CompositionFlag = True
            MultiFlag = True
        End If


        '   set up the output parameter tables.
        '   1st:  stick the output parameters into the output list in the appropriate order
        '       (here we just mimic what's in the table.
        If COMPDATA.OutputData.NumJctParamsUsed = 0 Then
            GoTo NextPortion
        End If

        ' Sized to every used parameter and filled from index 1, so the composition parameters
        ' that are skipped leave the top entries unused.
        ReDim OutputParamID(COMPDATA.OutputData.NumJctParamsUsed)
        ReDim OutputParamDisplayUnits(COMPDATA.OutputData.NumJctParamsUsed)

        NumOutParms = 0
        For Col = 1 To COMPDATA.OutputData.NumJctParamsUsed

            ' Column numbers are handed out only to parameters that are not per-fluid composition.
            ' For a display order of A, Jct_CompW1T, B, the GridColumn values become 1, 0 and 2,
            ' and NumOutParms ends at 2. The values are stored in COMPDATA, where other code can
            ' map a parameter to its grid column.
            Select Case COMPDATA.OutputData.DisplayOrderJct(Col).ParamID
                Case OUTPUT.enumJctParamList.Jct_CompW1T, OUTPUT.enumJctParamList.Jct_CompW2T
                    ' composition results are shown on their own tab
                    COMPDATA.OutputData.DisplayOrderJct(Col).GridColumn = 0
                Case Else
                    NumOutParms = NumOutParms + 1
                    OutputParamID(NumOutParms) = COMPDATA.OutputData.DisplayOrderJct(Col).ParamID
                    OutputParamDisplayUnits(NumOutParms) = COMPDATA.OutputData.DisplayOrderJct(Col).OutputDisplayUnits
                    COMPDATA.OutputData.DisplayOrderJct(Col).GridColumn = NumOutParms
            End Select

        Next Col

        ' One grid row per output item. In multi-scenario display, one junction can have several
        ' rows, one per scenario, which the outline code below groups by junction index.
        NumRows = MSJctOutput.NumItems

        ' With no rows, the whole routine ends here, including the transient, constraint,
        ' database-source and composition parts.
        If (NumRows = 0) Then
            GoTo Exit_The_Sub
        End If

        TotalRows = NumRows + 1

        ' When every chosen parameter is a composition one, no main-grid columns exist, so tab
        ' building and row filling are skipped. In setup mode, that also means the tabs are not
        ' rebuilt.
        If (NumOutParms = 0) Then
            GoTo NextPortion
        End If

        FORMMDI.displayStatus("Preparing Output -- Junction Results")
        ' Lets the status text paint before the long fill that follows.
        System.Windows.Forms.Application.DoEvents()

        With FORMOutput.GRDLST_JunctionOutput(0)
            ' A full setup draws as it fills. A refresh turns drawing off here and for each type
            ' grid, and the block after the header loop turns it back on once the rows are
            ' complete.
            If SetupOutput Then .Redraw = RedrawSettings.flexRDDirect _
            Else .Redraw = RedrawSettings.flexRDNone
            ' Leaves only the header row; data rows are appended one at a time with AddItem below.
            .Rows = 1
            If (TotalRows = 1) Then
                .Height = 15
                .Enabled = False
                GoTo Exit_The_Sub
            End If
            ' Indexed 1 to NumRows. Each parameter appends one cell and a tab to every entry, so
            ' the cell order matches the order of OutputParamID.
            ReDim RowText(NumRows)
            .Cols = NumOutParms + 1
            .Enabled = True
        End With

        ' Pairs each junction type's display text with its type number before sorting.
        For Col = 1 To 29

            SortedTypes(Col) = JunctionTypeText(Col)
            SortedIndex(Col) = Col

        Next Col

        ' Sorts the names and carries the type numbers along, so the per-type tabs follow
        ' alphabetical order while SortedIndex(J) still picks that type's grid. For example, if
        ' type 5's text sorts first, SortedTypes(1) holds its name and SortedIndex(1) is 5.
        CommonSort.Sort_String_Array_With_LongData(SortedTypes, SortedIndex, 29)

        If SetupOutput Then

            With FORMOutput.TAB_JunctionOutput

                ' The tab strip is hidden and emptied before being rebuilt, so tabs from an
                ' earlier display cannot remain.
                .Visible = False
                .TabPages.Clear()

                ' First add the GRDLST_JunctionOutput(0) grid - the overview table...
                Dim TabPg0 As New C1DockingTabPage()

                With TabPg0
                    .Name = "All_Junction_Table"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
                                                      "All Junctions", "", "", "", "")
                    ' Tag 0 marks the overview grid. Later loops read every tag back with CInt:
                    ' positive tags are junction type grids, 0 is this grid, and negative tags
                    ' mark special tabs that the header loop skips.
                    .Tag = ToSTR(0)
                    .Controls.Add(FORMOutput.GRDLST_JunctionOutput(0))
                    .BackColor = SystemColors.Control
                End With

                FORMOutput.GRDLST_JunctionOutput(0).InitAFTGrid(FORMOutput.Name, _
                                                                True)
                FORMOutput.GRDLST_JunctionOutput(0).Dock = DockStyle.Fill
                TabIndex = .TabPages.Add(TabPg0)

                ' Now add the taller tabs for showing multiple losses
                Dim TabPg2 As New C1DockingTabPage()

                With TabPg2
                    .Name = "Junction_Loss_Table"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
                                                      "Multiple Losses", "", "", "", "")
                    ' Negative tag so the header and redraw loops pass over this tab; its grid is
                    ' filled by PrintJunctionLossToGrid or the tab is removed further down.
                    .Tag = ToSTR(-1)
                    .Controls.Add(FORMOutput.GRD_JunctionLoss)
                    .BackColor = SystemColors.Control
                End With

                FORMOutput.GRD_JunctionLoss.Dock = DockStyle.Fill
                TabIndex = .TabPages.Add(TabPg2)

                ' The composition tab exists only when the model has more than one pure fluid, the
                ' same test that guards the composition grid at the end of the routine.
                If NumberOfPureFluids > 1 Then

                    Dim TabPg2b As New C1DockingTabPage()

                    With TabPg2b
                        .Name = "Composition"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
                                                          "Composition", "", "", "", "")
                        .Tag = ToSTR(-2)
                        .Controls.Add(FORMOutput.GRD_JctComposition)
                        .BackColor = SystemColors.Control
                    End With

                    FORMOutput.GRD_JctComposition.Dock = DockStyle.Fill
                    TabIndex = .TabPages.Add(TabPg2b)

                End If

                ' Constraint tabs are added only with automated sizing and a non-zero set count.
                ' Each one is removed again further down if its grid ends with fewer than two rows
                ' or columns.
                If IsAutomatedSizingUsedAny() Then
                    If PumpConstraints.NumConstraintSets > 0 Then
                        Dim TabPg10 As New C1DockingTabPage()

                        With TabPg10
                            .Name = "Comp_Constraints"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Comp./Fan Constraints", "", "", "", "")
                            .Tag = ToSTR(-317)
                            .Controls.Add(FORMOutput.GRDLST_JunctionConstraints(17))
                        End With

                        FORMOutput.GRDLST_JunctionConstraints(17).Dock = DockStyle.Fill
                        .TabPages.Add(TabPg10)
                    End If
                    If CVConstraints.NumConstraintSets > 0 Then
                        Dim TabPg9 As New C1DockingTabPage()

                        With TabPg9
                            .Name = "CV_Constraints"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CV Constraints", "", "", "", "")
                            .Tag = ToSTR(-309)
                            .Controls.Add(FORMOutput.GRDLST_JunctionConstraints(9))
                        End With

                        FORMOutput.GRDLST_JunctionConstraints(9).Dock = DockStyle.Fill
                        .TabPages.Add(TabPg9)
                    End If

                    If JctConstraints.NumConstraintSets > 0 Then
                        Dim TabPg11 As New C1DockingTabPage()

                        With TabPg11
                            .Name = "Jct_Constraints"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct Constraints", "", "", "", "")
                            .Tag = ToSTR(-300)
                            .Controls.Add(FORMOutput.GRDLST_JunctionConstraints(0))
                        End With

                        FORMOutput.GRDLST_JunctionConstraints(0).Dock = DockStyle.Fill
                        .TabPages.Add(TabPg11)
                    End If
                End If

                ' Now add the taller tab for showing Database Sources, if any
                Dim TabPg3 As New C1DockingTabPage()

                With TabPg3
                    .Name = "Database_Sources"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
                                                      "Database Sources", "", "", "", "")
                    .Tag = ToSTR(-5)
                    .Controls.Add(FORMOutput.GRD_JunctionDBSource)
                    .BackColor = SystemColors.Control
                End With

                FORMOutput.GRD_JunctionDBSource.Dock = DockStyle.Fill
                .TabPages.Add(TabPg3)

                ' Walks the junction types in alphabetical order. A type gets a tab only when
                ' IsJctTypeValidForApp and IsAtleastOneShown both accept its type number.
                For J = 1 To 29

                    If IsJctTypeValidForApp(SortedIndex(J)) Then
                        Dim TabPg1 As New C1DockingTabPage()

                        If IsAtleastOneShown(SortedIndex(J), 3) Then

                            ' Tab names come from the type text with spaces turned into
                            ' underscores. For example, "Some Type" becomes "Some_Type_Table".
                            TabName = SortedTypes(J) & "_Table"
                            TabName = ReplaceStringWithString(TabName, " ", "_", False)

                            With TabPg1
                                .Name = TabName
                                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, _
                                                                  SortedTypes(J), "", "", "", "")
                                ' The type number stored as text is what the later loops turn back
                                ' into the index of GRDLST_JunctionOutput.
                                .Tag = ToSTR(SortedIndex(J))
                                .Controls.Add(FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)))
                                .BackColor = SystemColors.Control
                            End With

                            FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).InitAFTGrid(FORMOutput.Name, _
                                                                                         True)

                            FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).Dock = DockStyle.Fill
                            TabIndex = .TabPages.Add(TabPg1)

                            ' Each type grid gets the same column count as the overview grid, so
                            ' the shared row text copied into it lines up column for column.
                            FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).Clear()
                            FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).Cols = _
                            NumOutParms + 1
                            FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).Rows = 1

                            ' Same redraw rule as the overview grid: drawing stays on during a
                            ' full setup and off during a refresh.
                            If SetupOutput Then

                                FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).Redraw = _
                                RedrawSettings.flexRDDirect

                            Else

                                FORMOutput.GRDLST_JunctionOutput(SortedIndex(J)).Redraw = _
                                RedrawSettings.flexRDNone

                            End If '(SetupOutput)....Else
                        End If
                    End If
                Next J

            End With '(FORMOutput.TAB_JunctionOutput)
        Else

            ' Refresh path: the existing tabs are kept and each type grid is cut back to its
            ' header row. The overview grid was already cut back above.
            For CurTabPage = 0 To FORMOutput.TAB_JunctionOutput.TabPages.Count - 1

                JctType = CInt(FORMOutput.TAB_JunctionOutput.TabPages(CurTabPage).Tag)
                If (JctType > 0) Then
                    FORMOutput.GRDLST_JunctionOutput(JctType).Rows = 1
                End If
            Next
        End If '(SetupOutput)....Else

        ' For each Junction output parameter put the output results in OutputArray.
        ' Then assign the values to each row of the sheet according to the
        ' rows belonging to each junction type.

        For Col = 1 To NumOutParms
            ' Text-only parameters come from GetJctInputVars as strings and are added as they are.
            ' Every other parameter is read as numbers in the chosen display units and formatted
            ' below.
            If COMPDATA.JctOutputParams(OutputParamID(Col)).TextOnlyOutput Then
                ' Deal with text-only or combined text-numeric output first...
                ' These options occur when there are varying initial conditions...
                ReDim TempArr(NumRows)
                ' The -1 arguments are passed through as given. TempArr is filled for rows 1 to
                ' NumRows.
                GetJctInputVars(TempArr, OutputParamID(Col), -1, -1)

                For Row = 1 To NumRows
                    RowText(Row) = RowText(Row) & TempArr(Row) & vbTab
                Next Row

            Else
                'Deal with numeric output...
                ReDim OutputArray(NumRows)
                ' Values come back already converted to the column's display units, for the
                ' requested time step and scenario mode.
                GetJctOutputVars(OutputArray, _
                                 OutputParamID(Col), _
                                 OutputParamDisplayUnits(Col), -1, True, TimeStep, CompositionFlag, 3)

                ' The column's absolute-value range is taken once, so every value in the column is
                ' formatted against the same minimum and maximum.
                Find_MaxMin_AbsoluteValues_In_Array(OutputArray, _
                                 NumRows, _
                                 MinOfArray, _
                                 MaxOfArray)
                For Row = 1 To NumRows
                    ' Values at or below the special-flag threshold are not numbers to format.
                    ' GetSpecialOutputText turns them into their marker text instead.
                    If (OutputArray(Row) > GetSpecialOutputFlags(0, True)) Then
                        ' If the value is not a special condition,
                        ' then continue as before...
                        RowText(Row) = RowText(Row) & FormattedNumber(OutputArray(Row), MinOfArray, MaxOfArray, COMPDATA.OutputData.Digits) & vbTab
                    Else
                        '.  Else the value is a special flag.  Output will not be formatted.
                        RowText(Row) = RowText(Row) & GetSpecialOutputText(OutputArray(Row)) & vbTab
                    End If
                Next Row
            End If

        Next Col

        '*******************************************************

        'Fill each row in the output.
        Err.Clear()
        ' Reset on every call, so type-grid row numbers restart at 1 for each fill.
        ReDim TypeRows(29) ' Need to reset row counter to 0 for each type.

        With FORMOutput.GRDLST_JunctionOutput(0)

            .Tag = FORMOutput.GridTagJct

            For Row = 1 To NumRows

                ' Column 0 holds the row label from GetRowTextWithSpclCondSymbol, followed by a
                ' tab and the parameter cells. For a label "J3" with two parameters, the line is
                ' "J3", a tab, the first value, a tab, the second value and a trailing tab.
                GridCurrentRow = GetRowTextWithSpclCondSymbol(COMPDATA.objtypesEnum.objtypeJct, _
                                                              Row, CompositionFlag, TimeStep) & vbTab & RowText(Row)
                .AddItem(GridCurrentRow)
                ' The overview grid started with only its header, so the Nth data line lands on
                ' grid row N, which is the row index used here.
                .InitCellDataStructForRow(Row)
                CurrentJct = MSJctOutput.CurrentScenarioObjIndex(Row)
                ' RowData keeps the junction object index for the row. The outline loop later
                ' compares it between neighbouring rows to find where one junction's rows end.
                .RowData(Row) = CurrentJct

                ' Only the parameter columns 1 to NumOutParms are coloured; the label column keeps
                ' its own appearance.
                If MultiFlag Then
                    RClr = MSOutputScenarioColor(MSJctOutput.MSOutScenIndex(Row))
                    Call SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(0), _
                                          RClr, _
                                          Row, _
                                          1, _
                                          Row, _
                                          NumOutParms)
                Else
                    Call SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(0), _
                                          Color.White, _
                                          Row, _
                                          1, _
                                          Row, _
                                          NumOutParms)
                End If

                ' The same finished line is also appended to the grid for this junction's type,
                ' and TypeRows counts how many rows that grid has received.
                JctType = JctObj(CurrentJct).JctType
                TypeRows(JctType) = TypeRows(JctType) + 1

                With FORMOutput.GRDLST_JunctionOutput(JctType)

                    .AddItem(GridCurrentRow)
                    .InitCellDataStructForRow(TypeRows(JctType))
                    ' After AddItem, .Rows - 1 is the row just added. Because the type grid was
                    ' reset to its header row, this equals TypeRows(JctType).
                    .RowData(.Rows - 1) = CurrentJct
                    If MultiFlag Then
                        RClr = MSOutputScenarioColor(MSJctOutput.MSOutScenIndex(Row))
                        Call SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(JctType), _
                                              RClr, _
                                              .Rows - 1, _
                                              1, _
                                              .Rows - 1, _
                                              NumOutParms)
                    Else
                        Call SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(JctType), _
                                              Color.White, _
                                              .Rows - 1, _
                                              1, _
                                              .Rows - 1, _
                                              NumOutParms)
                    End If

                End With '(FORMOutput.GRDLST_JunctionOutput(JctType))
            Next Row
        End With '(FORMOutput.GRDLST_JunctionOutput(0))

        ' Header and layout pass over every tab whose tag is zero or more, meaning the overview
        ' and the per-type grids. The negatively tagged tabs are laid out by their own routines.
        For CurTabPage = 0 To FORMOutput.TAB_JunctionOutput.TabPages.Count - 1

            JctType = CInt(FORMOutput.TAB_JunctionOutput.TabPages(CurTabPage).Tag)
            If (JctType >= 0) Then

                With FORMOutput.GRDLST_JunctionOutput(JctType)

                    If JctType = 0 Then
                        .Tag = FORMOutput.GridTagJct
                    Else
                        .Tag = JunctionTypeText(JctType)
                    End If

                    .ColData(0) = 0 'So scroll bar will show.

                    If JctType = 0 Then

                        ' Without a time step, the corner shows "Jct". With one, it shows three
                        ' lines: the "Time:" label, the time text for that step, and "Jct".
                        If (TimeStep < 0) Then

                            .TextMatrix(0, 0) = LanguageObj.GetLangString( _
                                                            LangGroupEnum.langgroupGENERAL, _
                                                            "Jct", "", "", "", "") ' Jct

                        Else

                            'Display a title including the time.
                            TmpStr = LanguageObj.GetLangString( _
                                                            LangGroupEnum.langgroupGENERAL, _
                                                            "Time", "", "", "", "") & ":" '"Time"
                            TmpStr = TmpStr & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                            TmpStr = TmpStr & vbCrLf & LanguageObj.GetLangString( _
                                                            LangGroupEnum.langgroupGENERAL, _
                                                            "Jct", "", "", "", "") ' & Jct"
                            .TextMatrix(0, 0) = TmpStr

                        End If
                    Else

                        If (TimeStep < 0) Then

                            TmpStr = LanguageObj.GetLangString( _
                                                            LangGroupEnum.langgroupJCT_TYPE, _
                                                            JunctionTypeText(JctType), "", "", "", "")

                            ' The type name is split over at most two lines, so the label column
                            ' stays narrow; the second line is added only when it is not empty.
                            SplitTextInTwo(TmpStr, StrLine1, StrLine2)
                            TmpStr = StrLine1

                            If Len(StrLine2) > 0 Then
                                TmpStr = TmpStr & vbCrLf & StrLine2
                            End If

                            .TextMatrix(0, 0) = TmpStr

                        Else

                            'Display a title including the time.
                            TmpStr = LanguageObj.GetLangString( _
                                                            LangGroupEnum.langgroupGENERAL, _
                                                            "Time", "", "", "", "") & ":" '"Time"
                            TmpStr = TmpStr & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                            TmpStr = TmpStr & vbCrLf & LanguageObj.GetLangString( _
                                                            LangGroupEnum.langgroupJCT_TYPE, _
                                                            JunctionTypeText(JctType), "", "", "", "")
                            .TextMatrix(0, 0) = TmpStr

                        End If

                    End If

                    ' Starts the outline loop's previous-junction value, so the first data row is
                    ' compared against 0.
                    CurrentJct = 0

                    For Col = 1 To NumOutParms

                        .Col = Col
                        .Row = 0

                        ' Only the overview grid works out header text. Type grids copy it in the
                        ' ElseIf branch, which relies on the overview tab, added first during
                        ' setup, being handled before them. During a refresh, no branch writes
                        ' header text, so existing headers stay.
                        If JctType = 0 Then

                            If SetupOutput And (COMPDATA.OutputData.WrapHeaders = 0) Then

                                .Text = COMPDATA.JctOutputParams(OutputParamID(Col)).HeaderText(OutputParamDisplayUnits(Col))

                            Else

                                ' Wrapped headers: the column is first autosized with an empty
                                ' header to get the data width, then with the unit-less name. For
                                ' example, data width 60 with name width 90 picks the three-line
                                ' header with units; otherwise the parameter object's default
                                ' member builds the header from the display units.
                                If SetupOutput Then

                                    .Text = ""
                                    .AutoSizeCol(Col)
                                    LeftWidth = FORMOutput.GRDLST_JunctionOutput(JctType).ColumnCollection(.Col).Width
                                    .Text = COMPDATA.JctOutputParams(OutputParamID(Col)).HeaderNoUnits
                                    .AutoSizeCol(Col)
                                    TrueWidth = FORMOutput.GRDLST_JunctionOutput(JctType).ColumnCollection(.Col).Width

                                    If (TrueWidth > LeftWidth) Then

                                        .Text = COMPDATA.JctOutputParams(OutputParamID(Col)).HeaderText3Lines(OutputParamDisplayUnits(Col))

                                    Else

                                        .Text = COMPDATA.JctOutputParams(OutputParamID(Col))(OutputParamDisplayUnits(Col))

                                    End If 'If Truewidth > LeftWidth Then

                                End If

                            End If '(SetupOutput) And .WrapHeaders

                        ElseIf SetupOutput Then
                            .TextMatrix(0, Col) = FORMOutput.GRDLST_JunctionOutput(0).TextMatrix(0, Col)

                        End If '(JctType = 0) Then...Else

                        ' Autosized after the header is set, so the width covers both the header
                        ' and the data.
                        .AutoSizeCol(Col)

                    Next Col

                    ' Set grid color and column header

                    If MultiFlag Then
                        Call SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput(JctType), _
                                               TextAlignEnum.LeftBottom, _
                                               0, _
                                               1, _
                                               TextAlignEnum.CenterCenter)

                        ' focus first cell in grid
                        .Row = 0
                        .Col = 0
                    Else
                        Call SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput(JctType), _
                                                  TextAlignEnum.CenterBottom, _
                                                  0, _
                                                  1, _
                                                  TextAlignEnum.CenterCenter)
                    End If

                    ' In multi-scenario mode, the label column gets AutoDetectCount added on top
                    ' of its autosized width.
                    If MultiFlag Then
                        ' Adjust BP column width....
                        .AutoSizeCol(0)
                        .ColWidth(0) = .ColWidth(0) + AutoDetectCount
                    Else
                        .AutoSizeCol(0)
                    End If

                    For Col = 1 To NumOutParms
                        ' Numeric columns are right-aligned and text-only columns left-aligned, in
                        ' every grid that shows junction parameters.
                        If Not COMPDATA.JctOutputParams(OutputParamID(Col)).TextOnlyOutput Then
                            'Alignment action, only if parameter is numeric...
                            Call SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput(JctType), _
                                                     TextAlignEnum.RightBottom, _
                                                     Col, _
                                                     1, _
                                                     TextAlignEnum.CenterTop)
                        Else
                            Call SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput(JctType), _
                                                     TextAlignEnum.LeftBottom, _
                                                     Col, _
                                                     1, _
                                                     TextAlignEnum.CenterTop)
                        End If

                        ' ColData records the unit index of the units the column is shown in, or
                        ' -1 when the parameter has no unit type, so the column carries its
                        ' current units with it.
                        With COMPDATA.JctOutputParams(OutputParamID(Col))
                            If .UnitType >= 0 Then
                                SelectedRow = UNITS.GetUnitIndex( _
                                                   .UnitType, _
                                                   OutputParamDisplayUnits(Col))
                            Else
                                SelectedRow = -1
                            End If
                        End With

                        .ColData(Col) = SelectedRow

                    Next Col

                    ' Groups each junction's scenario rows. A row whose junction index differs
                    ' from the row above becomes a subtotal row with a top border. For RowData 4,
                    ' 4, 7, rows 1 and 3 are marked and row 2 is not.
                    If MultiFlag Then 'So .Subtotal will work.
                        For Row = 1 To .Rows - 1

                            If CurrentJct <> .RowData(Row) Then
                                .OutlineCol = 0
                                .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                                .IsSubtotal(Row) = True
                                .DrawTopBorder(Row, 0, Row, NumOutParms, 1)
                            Else
                                .IsSubtotal(Row) = False
                            End If

                            CurrentJct = .RowData(Row)

                        Next Row

                    End If

                    ' Clears the current cell and scrolls back to the first data row and column.
                    .Row = -1
                    .Col = -1
                    .TopRow = 1
                    .LeftCol = 1

                End With '(FORMOutput.GRDLST_JunctionOutput(JctType))

            End If
        Next CurTabPage

        ' Refresh only: drawing was held off while the rows were filled, so it is turned back on
        ' for the overview and type grids.
        If Not SetupOutput Then
            For CurTabPage = 0 To FORMOutput.TAB_JunctionOutput.TabPages.Count - 1
                JctType = CInt(FORMOutput.TAB_JunctionOutput.TabPages(CurTabPage).Tag)
                If (JctType >= 0) Then
                    FORMOutput.GRDLST_JunctionOutput(JctType).Redraw = RedrawSettings.flexRDDirect
                End If
            Next CurTabPage
        End If

        ' The multiple-loss grid is filled only when total loss, multiple loss or the subsonic
        ' parameter is in use. Otherwise a full setup removes its tab and hides the grid.
        If IsJctOutputParameterUsed(OUTPUT.enumJctParamList.Jct_Loss_Total) Or _
           IsJctOutputParameterUsed(OUTPUT.enumJctParamList.Jct_Loss_Multi) Or _
           IsJctOutputParameterUsed(OUTPUT.enumJctParamList.F_Subsonic) Then
            PrintJunctionLossToGrid(SetupOutput, TimeStep)
        Else
            If SetupOutput Then
                With FORMOutput
                    CommonControls.RemoveTabFromTabStrip(.TAB_JunctionOutput, "Junction_Loss_Table")

                End With
                FORMOutput.GRD_JunctionLoss.Visible = False
            End If
        End If

' Reached after the main grids, or directly when no non-composition parameters are chosen.
NextPortion:

        '************* Junction Transient Output: output results in separate columns rather than rows

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And _
            COMPDATA.OutputData.NumJctTransParamsUsed > 0 And TransientSolverError = SolverErrorEnum.NO_ERRORS Then

            If SetupOutput Then

                ' Transient data is drawn only during a full setup. The Else branch runs on a
                ' refresh as well, removing the tab and hiding the grid whenever the transient
                ' conditions are not met.
                DispJctTransientData()
            End If
        Else
            CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Junction_Transient_Data")
            FORMOutput.GRD_JunctionTransient.Visible = False

        End If

        ' Both calls are made only when automated sizing is used anywhere in the model, and each
        ' gets the same JctIndexFromRow argument.
        If IsAutomatedSizingUsedAny() Then
            DispJctOptOutput(17, JctIndexFromRow)
            DispJctOptOutput(9, JctIndexFromRow)
        End If

        ' Junction Constraints.......
        If IsAutomatedSizingUsedAny() Then
            'Comp/Fan constraints
            DispJctConstraintOutput(17, JctIndexFromRow)
            With FORMOutput.GRDLST_JunctionConstraints(17)
                ' A grid with fewer than two rows or columns holds no results, so its tab is taken
                ' off the strip and the grid is hidden.
                If .Rows < 2 Or .Cols < 2 Then
                    CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Comp_Constraints")
                    .Visible = False
                End If
            End With

            'CV constraints
            DispJctConstraintOutput(9, JctIndexFromRow)
            With FORMOutput.GRDLST_JunctionConstraints(9)
                If .Rows < 2 Or .Cols < 2 Then
                    CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "CV_Constraints")
                    .Visible = False
                End If
            End With

            'Junction constraints
            DispJctConstraintOutput(0, JctIndexFromRow)
            With FORMOutput.GRDLST_JunctionConstraints(0)
                If .Rows < 2 Or .Cols < 2 Then 'Will always have something placed in it so use < 2.
                    CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Jct_Constraints")
                    .Visible = False
                End If
            End With
        End If

        ' Database Sources = pressures, flowrates, etc. .......
        DisplayJctDBSources(JctIndexFromRow)
        ' Same emptiness rule as the constraint grids: fewer than two rows or columns removes the
        ' tab.
        With FORMOutput.GRD_JunctionDBSource
            If .Rows < 2 Or .Cols < 2 Then 'Will always have something placed in it so use < 2.
                CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Database_Sources")
                .Visible = False
            End If
        End With

        ' ***************************************************************************
        ' print composition data, if any...
        CompRows = 0
        'This line of code is used to tell if the grid needs to be visible.
        FORMOutput.GRD_JctComposition.Visible = False

        'Do not show Composition information in the overview grid.

        If NumberOfPureFluids > 1 Then

            FORMMDI.displayStatus("Preparing Output -- Junction Composition Results")
            System.Windows.Forms.Application.DoEvents()

            ' Row count is read again here, so this part works even when the main grids were
            ' skipped through NextPortion; with no rows, the composition grid stays hidden.
            NumRows = MSJctOutput.NumItems

            If (NumRows = 0) Then
                GoTo Exit_The_Sub
            End If

            TotalRows = NumRows + 1

            ' RowText is reset, so composition rows are built from scratch. The three header
            ' arrays have room for one per-fluid column per fluid for each of Jct_CompW1T and
            ' Jct_CompW2T, plus the analysis column, when each appears once.
            ReDim RowText(NumRows)
            ReDim HeaderText(3 * NumberOfPureFluids + 2)
            ReDim CompParamID(3 * NumberOfPureFluids + 2)
            ReDim CompDisplayUnits(3 * NumberOfPureFluids + 2)

            ' assign generic "junction" term first
            HeaderText(0) = LanguageObj.GetLangString( _
                                            LangGroupEnum.langgroupGENERAL, _
                                            "Jct", "", "", "", "")     ' Jct

            ' load table with output columns (sorted in original file order)
            For Col = 1 To COMPDATA.OutputData.NumJctParamsUsed

                ' Handle the special cases first...
                Select Case COMPDATA.OutputData.DisplayOrderJct(Col).ParamID

                    ' Jct_Comp_Analysis adds one text column. An empty value on an empty row is
                    ' stored as " ", so the row is no longer empty and the next column still gets
                    ' its separating tab, which keeps the cells aligned.
                    Case OUTPUT.enumJctParamList.Jct_Comp_Analysis

                        CompRows = CompRows + 1
                        HeaderText(CompRows) = COMPDATA.JctOutputParams( _
                                                             COMPDATA.OutputData.DisplayOrderJct(Col).ParamID).HeaderNoUnits
                        CompParamID(CompRows) = COMPDATA.OutputData.DisplayOrderJct(Col).ParamID
                        ' CompDisplayUnits(CompRows) is not relevant here.
                        ' just set to "zero" for this special case
                        CompDisplayUnits(CompRows) = 0

                        ' deal with text-only or combined text-numeric output first...
                        ' These options occur when there are varying initial conditions...
                        ReDim TempArr(NumRows)
                        GetJctInputVars(TempArr, CompParamID(CompRows), -1, -1)

                        For Row = 1 To NumRows

                            If Len(RowText(Row)) > 0 Then

                                RowText(Row) = RowText(Row) & vbTab & TempArr(Row)

                            ElseIf Len(TempArr(Row)) > 0 Then

                                RowText(Row) = TempArr(Row)

                            Else

                                RowText(Row) = " "

                            End If ' Len(RowText(Row))

                        Next Row

                        ' *************************************

                    Case Else

                        ' Every other parameter goes through the fluid loop. Only Jct_CompW1T and
                        ' Jct_CompW2T produce columns; any other parameter hits the inner Case
                        ' Else, which ends the loop before a column is added.
                        FluidNum = 0
                        CurParamID = COMPDATA.OutputData.DisplayOrderJct(Col).ParamID
                        TempStr2 = COMPDATA.OutputData.DisplayOrderJct(Col).OutputDisplayUnits

                        ReDim OutputArray(NumRows)
                        ReDim TmpArr(NumRows)

                        ' Adds one column per pure fluid. For example, with 3 fluids, Jct_CompW1T
                        ' runs for FluidNum 1, 2 and 3 and adds three columns, each headed with
                        ' the fluid's name and the units.
                        Do Until FluidNum > NumberOfPureFluids

                            Select Case CurParamID

                                Case OUTPUT.enumJctParamList.Jct_CompW1T

                                    If FluidNum = 0 Then FluidNum = 1
                                    ReDim OutputArray(NumRows)
                                    ReDim TmpArr(NumRows)
                                    GetFluidPipeJctOutputValues(TmpArr, _
                                                                TransObjTypeEnum.TransObjTypeFluidJctInfo, _
                                                                OUTPUT.enumJctParamList.Jct_CompW1T, _
                                                                FluidNum, _
                                                                -1, _
                                                                TimeStep, CompositionFlag)

                                    ' The factor from Convert_From_decimal for the chosen display
                                    ' units scales the raw values. Special flags are copied
                                    ' unscaled, so the threshold test below still recognises them.
                                    TmpVal = UNITS.Convert_From_decimal(TempStr2)

                                    For CurrentJct = 1 To NumRows
                                        If (TmpArr(CurrentJct) > GetSpecialOutputFlags(0, True)) Then
                                            OutputArray(CurrentJct) = TmpVal * TmpArr(CurrentJct)
                                        Else
                                            OutputArray(CurrentJct) = TmpArr(CurrentJct)
                                        End If
                                    Next CurrentJct

                                Case OUTPUT.enumJctParamList.Jct_CompW2T

                                    If FluidNum = 0 Then FluidNum = 1
                                    ReDim OutputArray(NumRows)
                                    ReDim TmpArr(NumRows)
                                    GetFluidPipeJctOutputValues(TmpArr, _
                                                                TransObjTypeEnum.TransObjTypeFluidJctInfo, _
                                                                OUTPUT.enumJctParamList.Jct_CompW2T, _
                                                                FluidNum, _
                                                                -1, _
                                                                TimeStep, CompositionFlag)

                                    TmpVal = UNITS.Convert_From_decimal(TempStr2)

                                    For CurrentJct = 1 To NumRows
                                        If (TmpArr(CurrentJct) > GetSpecialOutputFlags(0, True)) Then
                                            OutputArray(CurrentJct) = TmpVal * TmpArr(CurrentJct)
                                        Else
                                            OutputArray(CurrentJct) = TmpArr(CurrentJct)
                                        End If
                                    Next CurrentJct

                                Case Else

                                    'Quit the loop....
                                    FluidNum = NumberOfPureFluids + 1

                            End Select

                            If FluidNum <= NumberOfPureFluids Then

                                CompRows = CompRows + 1

                                If FluidNum = 0 Then

                                    HeaderText(CompRows) = COMPDATA.JctOutputParams(CurParamID).HeaderNoUnits & _
                                                            vbCrLf & LanguageObj.GetLangString( _
                                                                                        LangGroupEnum.langgroupGENERAL, _
                                                                                        "Total", "", "", "", "") & vbCrLf & "(" & _
                                                            TempStr2 & ")"

                                Else

                                    ' Capitalises the alias's first letter in place with the Mid
                                    ' statement, so "water" becomes "Water".
                                    TmpStr = PureFluidNameAlias(FluidNum)
                                    Mid(TmpStr, 1, 1) = ToUpperAFT(Left(TmpStr, 1))
                                    HeaderText(CompRows) = COMPDATA.JctOutputParams(CurParamID).HeaderNoUnits & _
                                                            vbCrLf & TmpStr & vbCrLf & "(" & _
                                                            TempStr2 & ")"

                                End If

                                ' The parameter and units are kept per column, for the alignment
                                ' and unit-index pass below.
                                CompParamID(CompRows) = CurParamID
                                CompDisplayUnits(CompRows) = TempStr2

                                Find_MaxMin_AbsoluteValues_In_Array(OutputArray, NumRows, _
                                                                    MinOfArray, _
                                                                    MaxOfArray)
                                For Row = 1 To NumRows
                                    ' A tab is added only between cells, so the first composition
                                    ' column of a row gets no leading separator.
                                    If (Len(RowText(Row)) > 0) Then
                                        RowText(Row) = RowText(Row) & vbTab
                                    End If
                                    If (OutputArray(Row) > GetSpecialOutputFlags(0, True)) Then
                                        ' If the value is not a special condition,
                                        ' then continue as before...
                                        RowText(Row) = RowText(Row) & FormattedNumber(OutputArray(Row), MinOfArray, _
                                                                                              MaxOfArray, COMPDATA.OutputData.Digits)
                                    Else
                                        '.  Else the value is a special flag.  Output will not be formatted.
                                        RowText(Row) = RowText(Row) & GetSpecialOutputText(OutputArray(Row))
                                    End If
                                Next Row

                                FluidNum = FluidNum + 1

                            End If

                        Loop '(FluidNum > NumberOfPureFluids)

                End Select

            Next Col

            ' load the composition table data/grid...
            With FORMOutput.GRD_JctComposition
                .Tag = FORMOutput.GridTagJctComposition
                .Visible = True
                .Dock = DockStyle.Fill
                .InitAFTGrid(FORMOutput.Name, True)

                If SetupOutput Then
                    .Redraw = RedrawSettings.flexRDDirect
                Else
                    .Redraw = RedrawSettings.flexRDNone
                End If

                ' All rows are created up front and then filled by row number, unlike the overview
                ' grid, which grows through AddItem.
                .Rows = TotalRows
                If (TotalRows = 1) Then
                    .Height = 225
                    .Enabled = False
                End If

                .Cols = CompRows + 1
                .Enabled = True

                For Row = 1 To NumRows
                    ' The same row label used in the main grids goes into column 0 ahead of the
                    ' composition cells.
                    RowText(Row) = GetRowTextWithSpclCondSymbol(COMPDATA.objtypesEnum.objtypeJct, _
                                                                Row, CompositionFlag, TimeStep) & vbTab & RowText(Row)
                    .Cell(CellPropertySettings.flexcpText, _
                          Row, _
                          0, _
                          Row, _
                          .Cols - 1) = RowText(Row)
                    .InitCellDataStructForRow(Row)
                    ' Keeps each row's junction index for the outline grouping below.
                    .RowData(Row) = MSJctOutput.CurrentScenarioObjIndex(Row)
                Next Row

                .Row = 0
                .Col = 0

                If (TimeStep < 0) Then

                    .TextMatrix(0, 0) = LanguageObj.GetLangString( _
                                    LangGroupEnum.langgroupGENERAL, _
                                    "Jct", "", "", "", "") ' Jct

                Else

                    'Display a title including the time.
                    TmpStr = LanguageObj.GetLangString( _
                                    LangGroupEnum.langgroupGENERAL, _
                                    "Time", "", "", "", "") & ":" '"Time"
                    TmpStr = TmpStr & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                    TmpStr = TmpStr & vbCrLf & LanguageObj.GetLangString( _
                                    LangGroupEnum.langgroupGENERAL, _
                                    "Jct", "", "", "", "") ' & Jct"
                    .TextMatrix(0, 0) = TmpStr

                End If


                ' Headers use the multi-line text built above: parameter name, then fluid name,
                ' then units in brackets.
                For Col = 1 To CompRows

                    .Col = Col
                    .Row = 0
                    .Text = HeaderText(Col)
                    .AutoSizeCol(Col)

                Next Col

                .Row = 0
                .Col = 0
                ' Same label-column rule as the main grids: left-aligned and widened by
                ' AutoDetectCount for multiple scenarios, centred otherwise.
                If MultiFlag Then

                    Call SetGridColAlignment(FORMOutput.GRD_JctComposition, _
                                             TextAlignEnum.LeftBottom, _
                                             0, _
                                             1, _
                                             TextAlignEnum.CenterCenter)
                    .AutoSizeCol(0)
                    .ColWidth(0) = .ColWidth(0) + AutoDetectCount
                Else

                    Call SetGridColAlignment(FORMOutput.GRD_JctComposition, _
                                             TextAlignEnum.CenterBottom, _
                                             0, _
                                             1, _
                                             TextAlignEnum.CenterCenter)
                    .AutoSizeCol(0)
                End If

                For Col = 1 To CompRows

                    ' Numeric composition columns are right-aligned and the analysis text column
                    ' is left-aligned, following each parameter's TextOnlyOutput setting.
                    If Not COMPDATA.JctOutputParams(CompParamID(Col)).TextOnlyOutput Then
                        'Alignment action, only if parameter is numeric...
                        Call SetGridColAlignment(FORMOutput.GRD_JctComposition, _
                                                 TextAlignEnum.RightBottom, _
                                                 Col, _
                                                 1, _
                                                 TextAlignEnum.CenterTop)
                    Else
                        Call SetGridColAlignment(FORMOutput.GRD_JctComposition, _
                                                 TextAlignEnum.LeftBottom, _
                                                 Col, _
                                                 1, _
                                                 TextAlignEnum.CenterTop)
                    End If

                    With COMPDATA.JctOutputParams(CompParamID(Col))
                        If .UnitType >= 0 Then
                            SelectedRow = UNITS.GetUnitIndex( _
                                               .UnitType, _
                                               CompDisplayUnits(Col))
                        Else
                            SelectedRow = -1

                        End If
                    End With

                    ' Records each column's unit index, or -1 when its parameter has no unit type.
                    .ColData(Col) = SelectedRow

                Next Col
                ' Previous-junction value for the same row-grouping outline used in the main
                ' grids.
                CurrentJct = 0

                For Row = 1 To NumRows

                    If MultiFlag Then
                        RClr = MSOutputScenarioColor(MSJctOutput.MSOutScenIndex(Row))
                        Call SetGridCellColor(FORMOutput.GRD_JctComposition, _
                                              RClr, _
                                              Row, _
                                              1, _
                                              Row, _
                                              CompRows)
                    Else
                        Call SetGridCellColor(FORMOutput.GRD_JctComposition, _
                                              Color.White, _
                                              Row, _
                                              1, _
                                              Row, _
                                              CompRows)
                    End If

                    If MultiFlag Then

                        If CurrentJct <> .RowData(Row) Then
                            ' Put a subtotal line below this row!
                            .OutlineCol = 0
                            .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                            .IsSubtotal(Row) = True
                            .DrawTopBorder(Row, 0, Row, CompRows, 1)
                        Else
                            .IsSubtotal(Row) = False
                        End If

                        CurrentJct = .RowData(Row)

                    End If

                Next Row

                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1

            End With '(FORMOutput.GRD_JctComposition)

            ' During a refresh, the composition grid's drawing was held off while it was filled
            ' and is turned back on here.
            If Not SetupOutput Then FORMOutput.GRD_JctComposition.Redraw = RedrawSettings.flexRDDirect

        End If
' Early exit when there are no output rows; all remaining grids are left as they are.
Exit_The_Sub:

    End Sub

#End Region

End Module
