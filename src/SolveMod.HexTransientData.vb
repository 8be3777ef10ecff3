' Builds a transient summary grid for junctions of type 15 that are flagged for output, with one
' row per junction per sampled time step and one column per configured parameter. The routine
' first collects parameter IDs and unit choices in display order, then the qualifying junctions,
' then fills a per-row text buffer one time step at a time. Only after that buffer is complete are
' the rows added to the grid. Each junction owns a block of TimeStepCount consecutive rows. The
' grid sits on a new output tab, which is removed again if no rows were added.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod


    Private Sub DispGenHexTransientData()
        Dim Col As Integer
        Dim PIndex As Integer
        Dim HeaderColWidth As Integer
        Dim FormattedText As String
        Dim CurrentJct As Integer
        Dim CurrentJctIndex As Integer
        Dim JoinIndex As Integer
        Dim RowJunctions() As Integer
        Dim JctNum() As Integer
        Dim DisplayJctNumber() As String
        Dim SpecialCondition As Integer
        Dim TagJctHex() As Integer
        Dim RowString As String
        Dim GridFirstLine As String
        Dim TimeStepCount As Integer
        Dim CurrentTimeStep As Integer
        Dim RowCount As Integer
        Dim TempText() As String
        Dim OutputArray() As String
        Dim MaxData As Double
        Dim MinData As Double
        Dim RowIndex As Integer
        Dim CurrentTime As Integer
        Dim TempOut() As Double
        Dim MatchUnit As String
        Dim TColData As Integer
        Dim NumParamsToTrack As Integer
        Dim ParamsToTrack(,) As Integer
        Dim UnitTypesToTrack(,) As String
        Dim Index As Integer
        Dim JoinCount As Integer
        Dim HexCount As Integer

        NumParamsToTrack = 0

        '  total number of heat transfer
        HexCount = COMPDATA.NumberOfComponentTypes(15)
        ' Runs only when HexDetail is exactly -1 and at least one type-15 component exists; any
        ' other setting leaves the grid and tab untouched.
        If COMPDATA.OutputData.HexDetail <> -1 Or HexCount = 0 Then
            'User specified no hex detail.  Just exit sub.
            Exit Sub
        End If
        ' Arrays use index 0 as unused, so parameter p sits at row p. GridColumn records that p is
        ' also its grid column, because column 0 holds the junction and time label.
        ReDim ParamsToTrack(COMPDATA.OutputData.NumHexTransSumParamsUsed, 0)
        ReDim UnitTypesToTrack(COMPDATA.OutputData.NumHexTransSumParamsUsed, 0)
        For PIndex = 1 To COMPDATA.OutputData.NumHexTransSumParamsUsed
            NumParamsToTrack = NumParamsToTrack + 1
            ParamsToTrack(NumParamsToTrack, 0) = COMPDATA.OutputData.DisplayOrderHexTrans(PIndex).ParamID
            UnitTypesToTrack(NumParamsToTrack, 0) = COMPDATA.OutputData.DisplayOrderHexTrans(PIndex).OutputDisplayUnits
            COMPDATA.OutputData.DisplayOrderHexTrans(PIndex).GridColumn = NumParamsToTrack
        Next PIndex

        'First determine which Hex objects to include
        'NEW WAY
        JoinCount = 0
        ' These arrays are sized by the component count and filled from index 1 up to JoinCount.
        ' The loop below therefore relies on the qualifying junctions never outnumbering HexCount.
        ReDim RowJunctions(HexCount)
        ReDim JctNum(HexCount)
        ReDim DisplayJctNumber(HexCount)
        ReDim TagJctHex(HexCount)
        ' Walking rows through JctIndexFromRow makes the grid blocks follow display row order.
        ' RowJunctions keeps the JctObj index, while JctNum keeps the displayed junction number.
        For CurrentJct = 1 To GlobalMod.MaxJctIndex
            CurrentJctIndex = JctIndexFromRow(CurrentJct)
            With GlobalMod.JctObj(CurrentJctIndex)
                If .ShowInOutput And (.JctType = 15) Then
                    JoinCount = JoinCount + 1
                    RowJunctions(JoinCount) = CurrentJctIndex
                    JctNum(JoinCount) = GlobalMod.JctObj(CurrentJctIndex).Number

                    DisplayJctNumber(JoinCount) = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(JctNum(JoinCount), "###0")
                    ' The tag row for this junction in the current scenario is the key later
                    ' passed to GetSpecCondAndStatus.
                    TagJctHex(JoinCount) = MSHexSumOutput.GetRowFromTag(GlobalMod.JctObj(CurrentJctIndex).Number, COMPDATA.ScenarioMgr.CurrentNumber)
                End If
            End With
        Next CurrentJct
        ' With no qualifying junction, the routine returns before the grid is touched or a tab is
        ' created.
        If JoinCount = 0 Then
            Exit Sub
        End If

        ' The grid stays hidden while it is rebuilt and becomes visible only at the end.
        With GlobalMod.FORMOutput.GRDLST_Summary(6)
            .Visible = False
            .Clear()
            .Tag = GlobalMod.FORMOutput.GridTagSummary(6)
            .Dock = System.Windows.Forms.DockStyle.Fill
            .InitAFTGrid(GlobalMod.FORMOutput.Name, True)

            ' Counts sampled steps with integer division. For example, TotalTimeSteps 10 and
            ' Frequency 3 give 10\3+1 = 4 samples, at times 0, 3, 6 and 9, which matches the loop
            ' at 99.
            TimeStepCount = (COMPDATA.TransientControl.TotalTimeSteps \ COMPDATA.TransientControl.Frequency) + 1
            RowCount = JoinCount
            ' TempText holds one tab-separated line per data row. Index 0 stays unused so that row
            ' indexes start at 1.
            ReDim TempText(RowCount * TimeStepCount)
            .Cols = NumParamsToTrack + 1
            .Enabled = True
            .Rows = RowCount * TimeStepCount + 1
        End With
        CurrentTimeStep = 0
        For CurrentTime = 0 To COMPDATA.TransientControl.TotalTimeSteps Step COMPDATA.TransientControl.Frequency
            CurrentTimeStep = CurrentTimeStep + 1
            For Index = 1 To JoinCount
                With GlobalMod.JctObj(Math.Abs(RowJunctions(Index)))
                    ' Refreshes each junction's SolutionStatus (query code 60) for this time step
                    ' before the parameters are formatted, because the numeric branch reads it
                    ' below.
                    .SolutionStatus = GetSpecCondAndStatus(COMPDATA.objtypesEnum.objtypeHexSummary, TagJctHex(Index), 60, CurrentTime)
                End With
            Next Index

            For PIndex = 1 To NumParamsToTrack
                'UPGRADE_WARNING: Couldn't resolve default property of object COMPDATA.HexTransSumOutputParams(ParamsToTrack()).TextOnlyOutput. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If COMPDATA.HexTransSumOutputParams(ParamsToTrack(PIndex, 0)).TextOnlyOutput = True Then
                    ReDim OutputArray(JoinCount)
                    'UPGRADE_WARNING: Couldn't resolve default property of object ParamsToTrack(PIndex, 0). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object ParamsToTrack(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    GetHexSumTextOnlyVars(JoinCount, RowJunctions, OutputArray, ParamsToTrack(PIndex, 0), 0)
                    For Index = 1 To JoinCount
                        ' Places the row inside the junction's block. For example, Index 2,
                        ' TimeStepCount 4, CurrentTime 6 and Frequency 3 give 4+1+2 = 7, the third
                        ' row of the second block. Each parameter appends one tab-terminated cell,
                        ' so cell order follows PIndex.
                        RowIndex = (Index - 1) * TimeStepCount + 1 + (CurrentTime \ COMPDATA.TransientControl.Frequency)
                        TempText(RowIndex) = TempText(RowIndex) & OutputArray(Index) & vbTab
                    Next Index
                Else
                    ReDim TempOut(JoinCount)
                    'UPGRADE_WARNING: Couldn't resolve default property of object ParamsToTrack(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object UnitTypesToTrack. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    GetHexSumOutputVars(JoinCount, RowJunctions, TempOut, ParamsToTrack(PIndex, 0), UnitTypesToTrack(PIndex, 0), 0, True, CurrentTime, False)
                    ' The max and min absolute values across all junctions at this time step are
                    ' passed to FormattedNumber, so numbers in one column share a format for that
                    ' step.
                    Find_MaxMin_AbsoluteValues_In_Array(TempOut, JoinCount, MaxData, MinData)

                    For Index = 1 To JoinCount
                        JoinIndex = RowJunctions(Index)
                        RowIndex = (Index - 1) * TimeStepCount + 1 + (CurrentTime \ COMPDATA.TransientControl.Frequency)
                        ' Values above the special-flag threshold are printed as numbers.
                        ' Otherwise a nonzero SolutionStatus shows the localized "No Solution",
                        ' and anything else shows the text for the special flag value.
                        If TempOut(Index) > GetSpecialOutputFlags(0, True) Then
                            FormattedText = FormattedNumber(TempOut(Index), MaxData, MinData, COMPDATA.OutputData.Digits)
                            TempText(RowIndex) = TempText(RowIndex) & FormattedText & vbTab
                        ElseIf GlobalMod.JctObj(JoinIndex).SolutionStatus Then
                            TempText(RowIndex) = TempText(RowIndex) & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "") & vbTab
                        Else
                            TempText(RowIndex) = TempText(RowIndex) & GetSpecialOutputText(TempOut(Index)) & vbTab
                        End If
                    Next Index
                End If
            Next PIndex
        Next CurrentTime
        Err.Clear()
        'NEW WAY  Added a new tab to the output form and added the Hex summary grid to the form
        With GlobalMod.FORMOutput.TAB_GeneralOutput
            ' Each call creates a new tab page and moves the summary grid onto it.
            Dim tab As New C1.Win.C1Command.C1DockingTabPage
            With tab
                .Name = "Heat_Exchanger_Transient"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, "Heat Exchanger Transient", "", "", "", "")
                .Tag = GlobalMod.FORMOutput.GridTagSummary(6)
                .Controls.Add(GlobalMod.FORMOutput.GRDLST_Summary(6))
                .BackColor = System.Drawing.SystemColors.Control
            End With
            .TabPages.Add(tab)
        End With

        'Now initialize the grid columns
        With GlobalMod.FORMOutput.GRDLST_Summary(6)
            ' Resetting Rows to 1 drops the row count set earlier, so AddItem appends data rows
            ' directly after the header. That keeps grid row numbers equal to TempText indexes.
            .Rows = 1
            .Cols = NumParamsToTrack + 1
            'Set the grid to properly display the data...
            .OutlineCol = 0
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple

            For Index = 1 To JoinCount
                CurrentTimeStep = 0
                ' Walks one junction's block. Here CurrentTimeStep holds the actual time value (0,
                ' Frequency, 2×Frequency…), not a counter, matching the CurrentTime values used
                ' when the text was filled.
                For RowIndex = 1 + (Index - 1) * TimeStepCount To Index * TimeStepCount
                    ' Query code 61 returns the special condition. Values 1 and 2 prefix the label
                    ' with the workspace's closed-junction symbol.
                    SpecialCondition = GetSpecCondAndStatus(COMPDATA.objtypesEnum.objtypeHexSummary, TagJctHex(Index), 61, CurrentTimeStep)
                    If SpecialCondition = 1 Or SpecialCondition = 2 Then
                        MatchUnit = Trim(CStr(COMPDATA.WorkspacePref.ClosedJctSymbol))
                    Else
                        MatchUnit = ""
                    End If
                    RowString = "    " & MatchUnit
                    .AddItem(RowString & DisplayJctNumber(Index) & " " & CommonStrings.AddParen(FORMOutput.CurrentTimeText(CurrentTimeStep, False), False) & vbTab & TempText(RowIndex))
                    .InitCellDataStructForRow(RowIndex)
                    ' RowData keeps the JctObj index, so a grid row can be traced back to its
                    ' junction.
                    .RowData(.Rows - 1) = RowJunctions(Index)
                    ' Only the time-0 row of each block is a subtotal row. The outline bar in
                    ' column 0 then groups the later rows under it, and CollapseEntireGrid below
                    ' folds them.
                    If CurrentTimeStep = 0 Then
                        .IsSubTotal(.Rows - 1) = True
                    Else
                        .IsSubTotal(.Rows - 1) = False
                    End If
                    CurrentTimeStep = CurrentTimeStep + COMPDATA.TransientControl.Frequency
                Next RowIndex
            Next Index

            ' Draws a border above the first row of every block except the first. For example,
            ' TimeStepCount 4 and three junctions give Index 4 and 8, so borders go on rows 5 and
            ' 9.
            For Index = TimeStepCount To (RowCount - 1) * TimeStepCount Step TimeStepCount
                .DrawTopBorder(Index + 1, 0, Index + 1, NumParamsToTrack, 1)
            Next Index

            ' If no data rows were added, the new tab is removed instead of showing an empty grid.
            If .Rows = 1 Then
                RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Heat_Exchanger_Transient")
            Else
                .Row = 0
                .Col = 0
                GridFirstLine = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, "Heat Exchanger", "", "", "", "")
                GridFirstLine = GridFirstLine & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                GridFirstLine = GridFirstLine & vbCrLf & CommonStrings.AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", ""), False)
                ' The corner header cell is three localized lines separated by CRLF.
                .Text = GridFirstLine
                SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHexTrans), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)

                .AutoSizeCol(0)
                ' Column 0 is widened beyond its auto-size by AutoDetectCount.
                .ColWidth(0) = .ColWidth(0) + AutoDetectCount
                For Col = 1 To NumParamsToTrack
                    .Col = Col
                    .Row = 0
                    ' When wrapping is on, the column is first auto-sized with a blank header to
                    ' get the data width, then with the header without units. If the header is
                    ' wider than the data, the three-line header is used; otherwise the
                    ' single-line one.
                    If COMPDATA.OutputData.WrapHeaders = 0 Then
                        .Text = COMPDATA.HexTransSumOutputParams(ParamsToTrack(Col, 0)).HeaderText(UnitTypesToTrack(Col, 0))
                    Else
                        .Text = ""
                        .AutoSizeCol(Col)
                        HeaderColWidth = GlobalMod.FORMOutput.GRDLST_Summary(6).ColumnCollection(.Col).Width
                        .Text = COMPDATA.HexTransSumOutputParams(ParamsToTrack(Col, 0)).HeaderNoUnits
                        .AutoSizeCol(Col)
                        If GlobalMod.FORMOutput.GRDLST_Summary(6).ColumnCollection(.Col).Width > HeaderColWidth Then
                            .Text = COMPDATA.HexTransSumOutputParams(ParamsToTrack(Col, 0)).HeaderText3Lines(UnitTypesToTrack(Col, 0))
                        Else
                            .Text = COMPDATA.HexTransSumOutputParams(ParamsToTrack(Col, 0)).HeaderSingle(UnitTypesToTrack(Col, 0))
                        End If
                    End If
                    .AutoSizeCol(Col)
                    ' Numeric columns align right and text-only columns align left; both use
                    ' centered-top headers.
                    If COMPDATA.HexTransSumOutputParams(ParamsToTrack(Col, 0)).TextOnlyOutput = False Then
                        SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHexTrans), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHexTrans), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If
                    With COMPDATA.HexTransSumOutputParams(ParamsToTrack(Col, 0))
                        ' ColData stores the unit index for the chosen display units, or -1 when
                        ' the parameter's UnitType is negative.
                        If .UnitType >= 0 Then
                            TColData = GetUnitIndex(.UnitType, UnitTypesToTrack(Col, 0))
                        Else
                            TColData = -1
                        End If
                    End With
                    .ColData(Col) = TColData
                Next Col
                CollapseEntireGrid(GlobalMod.FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHexTrans))
                ' Clears the current cell, scrolls to the first data row and column, and only then
                ' shows the finished grid.
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .Visible = True
            End If
        End With
    End Sub
End Module
