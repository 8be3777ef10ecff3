' Builds the pump transient summary grid on the output form, with one collapsible block of rows
' per displayed pump and one row per saved time step. The routine first picks the visible
' parameter columns, then collects the pumps marked for output in display order. It then walks
' every saved time and every column, appending tab-separated cell text into one prebuilt string
' per grid row. Finally it adds a new tab page, loads the rows with AddItem, marks each pump's
' time-zero row as the outline parent, and sizes and aligns the headers. Each junction's
' SolutionStatus is overwritten as shared state at every time step and read back in the same step.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports ARMDLL
Imports ADSMDL

Partial Module SolveMod


#Region "Subs after solving solution"

#Region "Pump Summary Transient Data"
    ''' <summary>
    ''' Produces nothing unless PumpDetail is -1 and the model has at least one pump. It also exits
    ''' before touching the grid if no pump is flagged ShowInOutput.
    ''' </summary>
    Private Sub DispGenPumpTransientData()

        Dim EndTime As Integer = 0
        Dim iJct As Integer
        Dim iRow As Integer
        Dim nParams As Integer
        Dim ColIndex As Integer
        ' Maps a visible grid column number (1..nParams) to its parameter id. Element 0 is unused,
        ' as in the other 1-based arrays here.
        Dim [ParamArray]() As GlobalMod.pumpsumOutputEnum
        Dim HeaderUnits() As String
        Dim nSystemElm As Integer
        Dim iSystemElm As Integer
        Dim jctindex As Integer
        Dim jctnumber() As Integer
        Dim jctnumberstr() As String
        ' Row of each pump in the pump summary output, keyed by junction number and current
        ' scenario; passed to GetSpecCondAndStatus to look up per-time status values.
        Dim jctRow() As Integer
        Dim maxvalue As Double
        Dim minvalue As Double
        Dim VelComponentExist As Boolean
        ' One entry per grid data row, laid out as nSystemElm consecutive blocks of nOutputRows
        ' time rows. Each entry accumulates tab-terminated cell text in column order.
        Dim outputtext() As String
        Dim time As Integer
        Dim iProtoOutputRow As Integer
        Dim nOutputRows As Integer
        Dim RowType As Integer
        Dim prevjct As CJctCommon
        Dim PreviousTimeHeaderWidth As Integer
        Dim NewTimeHeaderWidth As Integer
        Dim strLabelHead As String
        Dim tempStr As String
        Dim UnitIndex As Integer
        Dim OutputValue() As Double
        Dim OutputTextValue() As String
        Dim TimeFormat As Boolean
        Dim tempSpecCondStat As Integer
        Dim jctIndexList() As Integer
        Dim tempNewTabPage As C1.Win.C1Command.C1DockingTabPage

        nSystemElm = COMPDATA.NumberOfComponentTypes(
            objtypesEnum.objtypePump
            )

        ' The condition reads as "exit when PumpDetail is anything other than -1, or when there
        ' are no pumps at all".
        If Not (COMPDATA.OutputData.PumpDetail = -1) Or nSystemElm = 0 Then Exit Sub

        ' Decides whether the velocity and the head and flow correction factor columns are kept or
        ' dropped from the table.
        VelComponentExist = ViscousPumpCorrectionsExist(0)

        nParams = 0
        ' Sized to the full parameter count, but only the first nParams slots are filled once
        ' hidden columns are skipped.
        ReDim [ParamArray](COMPDATA.OutputData.NumPumpTransSumParamsUsed)
        ReDim HeaderUnits(COMPDATA.OutputData.NumPumpTransSumParamsUsed)
        ' GridColumn is written back on every parameter so other code can locate its column. A
        ' dropped correction column gets 0, and the columns after it shift left by one.
        For ColIndex = 1 To COMPDATA.OutputData.NumPumpTransSumParamsUsed
            ' don't show corrections on summary table if not needed
            Select Case COMPDATA.OutputData.DisplayOrderPumpTrans(
                        ColIndex).ParamID
                Case pumpsumOutputEnum.PumpVelocity,
                    pumpsumOutputEnum.PumpHeadCorFactor,
                    pumpsumOutputEnum.PumpFlowCorFactor
                    If VelComponentExist Then
                        nParams = nParams + 1
                        [ParamArray](nParams) =
                            COMPDATA.OutputData.DisplayOrderPumpTrans(
                                ColIndex).ParamID
                        HeaderUnits(nParams) =
                            COMPDATA.OutputData.DisplayOrderPumpTrans(
                            ColIndex).OutputDisplayUnits
                        COMPDATA.OutputData.DisplayOrderPumpTrans(
                            ColIndex).GridColumn = nParams
                    Else
                        COMPDATA.OutputData.DisplayOrderPumpTrans(
                            ColIndex).GridColumn = 0
                    End If
                Case Else
                    nParams = nParams + 1
                    [ParamArray](nParams) =
                        COMPDATA.OutputData.DisplayOrderPumpTrans(
                        ColIndex).ParamID
                    HeaderUnits(nParams) =
                        COMPDATA.OutputData.DisplayOrderPumpTrans(
                        ColIndex).OutputDisplayUnits
                    COMPDATA.OutputData.DisplayOrderPumpTrans(
                        ColIndex).GridColumn = nParams
            End Select
        Next ColIndex

        ' find pump junctions to be included in the
        ' pump data summary table
        nSystemElm = 0
        ' Sized to the total pump count, an upper bound, because only pumps with ShowInOutput set
        ' are stored. nSystemElm is reused as the running count of stored pumps.
        ReDim jctnumber(COMPDATA.NumberOfComponentTypes(
            objtypesEnum.objtypePump))
        ReDim jctRow(COMPDATA.NumberOfComponentTypes(
            objtypesEnum.objtypePump))
        ReDim jctnumberstr(COMPDATA.NumberOfComponentTypes(
            objtypesEnum.objtypePump))
        ReDim jctIndexList(COMPDATA.NumberOfComponentTypes(
            objtypesEnum.objtypePump))
        ' Walking rows through JctIndexFromRow keeps the pumps in the junction display order, not
        ' in the internal index order.
        For iRow = 1 To MaxJctIndex
            iJct = JctIndexFromRow(iRow)
            With JctObj(iJct)
                If (.ShowInOutput And
                        .JctType =
                            objtypesEnum.objtypePump
                            ) Then
                    nSystemElm = nSystemElm + 1
                    jctindex = nSystemElm
                    jctIndexList(jctindex) = iJct
                    jctnumber(jctindex) = JctObj(iJct).Number
                    jctnumberstr(jctindex) = VB6.Format(
                        jctnumber(jctindex), "###0")
                    ' link to original output data
                    jctRow(jctindex) = MSPumpSumOutput.GetRowFromTag(
                        JctObj(iJct).Number, ScenarioMgr.CurrentNumber)
                End If
            End With
        Next iRow
        If nSystemElm = 0 Then Exit Sub

        With FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                )
            .Visible = False
            .Clear()
            .Tag = FORMOutput.GridTagSummary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                )
            .Dock =
                System.Windows.Forms.DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)

            ' calculate number of rows needed for output
            nOutputRows = COMPDATA.TransientControl.TotalTimeSteps \
                COMPDATA.TransientControl.Frequency + 1
            RowType = nSystemElm
            ' RowType is simply the pump count here, so the array holds pumps × times rows plus an
            ' unused slot 0.
            ReDim outputtext(0 To RowType * nOutputRows)

            ' Column 0 holds the pump and time label; columns 1..nParams hold the parameters.
            .Cols = nParams + 1
            .Enabled = True
        End With

        TimeFormat = False
        For time = 0 To COMPDATA.TransientControl.TotalTimeSteps _
                Step CInt(COMPDATA.TransientControl.Frequency)
            TimeFormat = Not TimeFormat
            For iSystemElm = 1 To nSystemElm
                ' set solution status for this junction
                prevjct = JctObj(Abs(jctIndexList(iSystemElm)))

                ' The status has to be set for every pump before the column loop runs, because the
                ' "No Solution" branch below reads JctObj(iJct).SolutionStatus for this same time
                ' step.
                prevjct.SolutionStatus =
                    GetSpecCondAndStatus(
                        objtypesEnum.objtypePumpSummary,
                        jctRow(iSystemElm),
                        pumpsumOutputEnum.SpecCondAndStatus,
                        CInt(time))
            Next iSystemElm

            ' step through parameters in the column order for a row and load
            ' values
            For ColIndex = 1 To nParams
                ' Text-only parameters, such as spec cond/status, skip numeric formatting and the
                ' max/min scaling and are appended as returned.
                If PumpTransSumOutputParams([ParamArray](
                        ColIndex)).TextOnlyOutput Then
                    ' this is for varables which are text only,
                    ' for example spec cond/status
                    ReDim OutputTextValue(nSystemElm)
                    GetPumpSumTextOnlyVars(nSystemElm, jctIndexList,
                        OutputTextValue, [ParamArray](ColIndex), 0)
                    For iSystemElm = 1 To nSystemElm
                        ' Puts each pump in its own block of rows, with rows in time order. With
                        ' nOutputRows 11, Frequency 10, the second pump and time 30, the index is
                        ' 1*11 + 1 + 3 = 15.
                        iProtoOutputRow = (iSystemElm - 1) *
                            nOutputRows + 1 +
                            time \ COMPDATA.TransientControl.
                            Frequency
                        outputtext(iProtoOutputRow) =
                            outputtext(iProtoOutputRow) &
                            OutputTextValue(iSystemElm) & vbTab
                    Next iSystemElm

                Else
                    ReDim OutputValue(nSystemElm)

                    ' Fills OutputValue(1..nSystemElm) with this parameter at this time for every
                    ' listed pump, in the column's chosen display units.
                    GetPumpSumOutputVars(nSystemElm, jctIndexList,
                        OutputValue, [ParamArray](ColIndex),
                        HeaderUnits(ColIndex), 0,
                        VelComponentExist, True,
                        CInt(time), False)

                    ' The max and min are taken across all pumps for this parameter and time.
                    ' FormattedNumber then formats the whole column slice against the same range.
                    Find_MaxMin_AbsoluteValues_In_Array(
                        OutputValue, nSystemElm, maxvalue, minvalue)

                    For iSystemElm = 1 To nSystemElm
                        iJct = jctIndexList(iSystemElm)

                        iProtoOutputRow = (iSystemElm - 1) *
                            nOutputRows + 1 +
                            time \ COMPDATA.TransientControl.
                            Frequency

                        ' Only values above the special-output flag threshold are treated as real
                        ' numbers. Anything at or below it is rendered as text instead.
                        If OutputValue(iSystemElm) > GetSpecialOutputFlags(0,
                                True) Then
                            outputtext(iProtoOutputRow) =
                                outputtext(iProtoOutputRow) &
                                FormattedNumber(OutputValue(iSystemElm),
                                maxvalue, minvalue,
                                COMPDATA.OutputData.Digits) & vbTab
                        Else
                            ' no solution band or other special output flags- 
                            ' output no converge
                            If JctObj(iJct).SolutionStatus Then
                                outputtext(iProtoOutputRow) =
                                outputtext(iProtoOutputRow) &
                                LanguageObj.GetLangString(
                                LangGroupEnum.langgroupJCT_STATUS,
                                "No Solution", "", "", "", "") & vbTab
                            Else
                                outputtext(iProtoOutputRow) =
                                    outputtext(iProtoOutputRow) &
                                    GetSpecialOutputText(
                                            OutputValue(iSystemElm)
                                            ) & vbTab
                            End If
                        End If
                    Next iSystemElm
                End If
            Next ColIndex
        Next time

        ' must create new tab for Pump Transient pumps tables, 
        ' no existing tab to place into
        Err.Clear()
        ' The tab page is created fresh on every call. Its Name must stay equal to the string
        ' passed to RemoveTabFromTabStrip further down, or an empty table's tab would not be
        ' removed.
        With FORMOutput.TAB_GeneralOutput
            tempNewTabPage = New C1.Win.C1Command.C1DockingTabPage
            With tempNewTabPage
                .Name = "Compressor_Fan_Transient"
                .Text = LanguageObj.GetLangString(
                    LangGroupEnum.langgroupPUMP_INFO,
                    "Compressor/Fan Transient", "", "", "", "")
                .Tag =
                    FORMOutput.GridTagSummary(
                    OutputForm.summarygridEnum.summarygridPumpTrans
                    )
                .Controls.Add(
                    FORMOutput.GRDLST_Summary(
                    OutputForm.summarygridEnum.summarygridPumpTrans
                    )
                    )
            End With
            .TabPages.Add(tempNewTabPage)
        End With

        With FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                )
            ' Cuts the grid back to the header row only, so that the first AddItem becomes grid
            ' row 1. Grid row numbers then equal the outputtext indices, and
            ' InitCellDataStructForRow and IsSubtotal depend on that.
            .Rows = 1
            .Cols = nParams + 1
            .OutlineCol = 0
            ' With the outline in column 0, the subtotal rows set below become collapsible parents
            ' for each pump's block.
            .OutlineBar =
                C1.Win.C1FlexGrid.Classic.
                OutlineBarSettings.Simple
        End With

        For iSystemElm = 1 To nSystemElm
            ' EndTime is restarted for each pump and stepped by Frequency per row, so row k of a
            ' block shows and queries the same time that was used to build outputtext for that
            ' row.
            EndTime = 0
            For iRow = 1 + (iSystemElm - 1) * nOutputRows To _
                    iSystemElm * nOutputRows

                tempSpecCondStat =
                    GetSpecCondAndStatus(
                    objtypesEnum.objtypePumpSummary,
                    jctRow(iSystemElm),
                    pumpsumOutputEnum.DesignType,
                    EndTime)

                ' Design type values 1 and 2 put the workspace closed-junction symbol in front of
                ' the pump number. Every label gets the same four-space indent.
                If (tempSpecCondStat = 1 Or tempSpecCondStat = 2) Then
                    tempStr = Trim(CStr(WorkspacePref.ClosedJctSymbol))
                Else
                    tempStr = ""
                End If
                tempStr = "    " & tempStr

                ' AddItem splits the string on tabs, so the label fills column 0 and the
                ' accumulated outputtext fills columns 1..nParams in ParamArray order.
                FORMOutput.GRDLST_Summary(
                    OutputForm.summarygridEnum.summarygridPumpTrans).
                        AddItem(tempStr &
                        jctnumberstr(iSystemElm) & " " &
                            AddParen(FORMOutput.CurrentTimeText(EndTime, False), False
                            ) & vbTab & outputtext(iRow))

                FORMOutput.GRDLST_Summary(
                    OutputForm.summarygridEnum.summarygridPumpTrans).
                        InitCellDataStructForRow(iRow)

                ' Stores the junction index on the row that was just added (Rows - 1) so later row
                ' lookups can map it back to JctObj.
                FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                    ).RowData(
                    FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                    ).Rows - 1) = jctIndexList(iSystemElm)

                ' Only the time-zero row of each pump is a subtotal row. The later time rows of
                ' that pump fold under it when the grid is collapsed.
                If EndTime = 0 Then
                    FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ).IsSubtotal(iRow) = True
                Else
                    FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ).IsSubtotal(
                        FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ).Rows - 1) = False
                End If
                EndTime = EndTime +
                    COMPDATA.TransientControl.Frequency
            Next iRow
        Next iSystemElm

        With FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                )
            ' Draws a separator above the first row of every pump block after the first. With 3
            ' pumps and 11 rows each, borders go on rows 12 and 23.
            For iRow = nOutputRows To (RowType - 1) * nOutputRows _
                    Step nOutputRows
                .DrawTopBorder(iRow + 1, 0, iRow + 1, nParams, 1)
            Next iRow

            ' A grid with no data rows would leave an empty tab, so the page added above is
            ' removed again.
            If .Rows = 1 Then
                RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput,
                    "Compressor_Fan_Transient")
                Exit Sub
            End If

            .Row = 0
            .Col = 0

            ' set up general junction label
            strLabelHead = LanguageObj.GetLangString(
                LangGroupEnum.langgroupJCT_TYPE, "Pump", "", "", "", "") & vbCrLf &
                LanguageObj.GetLangString(
                LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "") & vbCrLf &
                AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL,
                    "Time", "", "", "", ""), False)

            .Text = strLabelHead

            SetGridColAlignment(FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                ),
                C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1,
                C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)

            ' fix to make the time/name column be wider
            .AutoSizeCol(0)
            ' Adds a fixed 20 pixels after autosizing so the pump and time labels are not cramped.
            .ColWidth(0) = .ColWidth(0) + 20
            For ColIndex = 1 To nParams
                .Col = ColIndex
                .Row = 0
                ' With wrapping off, a single header string with units is used. Otherwise the
                ' header form is chosen by comparing column widths.
                If COMPDATA.OutputData.WrapHeaders = 0 Then
                    ' headers are arranged in parts which are to be separated
                    ' by commas, there are 1, 2 or 3 comma separated parts
                    ' depending on the parameter HeaderText1Units, 
                    ' HeaderText1NoUnits and HeaderText1NameSi 
                    ' these are to be placed on 1, 2 or 3 or more lines
                    .Text =
                        PumpTransSumOutputParams(
                    [ParamArray](ColIndex)).HeaderText(HeaderUnits(ColIndex))
                Else

                    ' change this the so the width of the 2 lines
                    ' version of the string is what
                    ' would be used to determine the width needed,
                    ' bacause 3 lines will only be used to meet that.
                    ' This is so short names will not get excessive space

                    '2 line version
                    .Text = ""
                    ' Autosizing with a blank header measures the width the data cells need.
                    ' Autosizing again with the unitless name shows whether the name alone would
                    ' widen the column.
                    .AutoSizeCol(ColIndex)
                    PreviousTimeHeaderWidth =
                        FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ).ColumnCollection(.Col).Width
                    .Text =
                        PumpTransSumOutputParams([ParamArray](
                        ColIndex)).HeaderNoUnits
                    .AutoSizeCol(ColIndex)
                    NewTimeHeaderWidth =
                        FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ).ColumnCollection(.Col).Width

                    ' 3 line version
                    If NewTimeHeaderWidth > PreviousTimeHeaderWidth Then  ' need a 3rd line
                        .Text =
                            PumpTransSumOutputParams(
                            [ParamArray](
                            ColIndex)
                            ).HeaderText3Lines(
                            HeaderUnits(ColIndex))
                    Else '2 line version of this string is as long or longer (normal case)
                        .Text =
                            PumpTransSumOutputParams(
                            [ParamArray](
                            ColIndex))(HeaderUnits(ColIndex))
                    End If

                End If
                ' Final autosize for whichever header text was chosen.
                .AutoSizeCol(ColIndex)
                ' Numeric columns are right-aligned and text-only columns left-aligned. Both use a
                ' centered top alignment for the header row.
                If (Not (PumpTransSumOutputParams(
                        [ParamArray](ColIndex)).TextOnlyOutput)) Then

                    SetGridColAlignment(FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ),
                        C1.Win.C1FlexGrid.TextAlignEnum.RightBottom,
                        ColIndex, 1,
                        C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

                Else
                    SetGridColAlignment(FORMOutput.GRDLST_Summary(
                        OutputForm.summarygridEnum.summarygridPumpTrans
                        ),
                        C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom,
                        ColIndex, 1,
                        C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                End If

                ' if this is a column that needs an index in parentheses
                ' so below routines will access the correct element of the
                ' OutputValue() array, then put that index here.
                With PumpTransSumOutputParams([ParamArray](ColIndex))
                    ' A negative UnitType marks a parameter without units. It gets -1 instead of a
                    ' unit lookup.
                    If .UnitType >= 0 Then
                        UnitIndex =
                            GetUnitIndex(.UnitType,
                                HeaderUnits(ColIndex))
                    Else
                        UnitIndex = -1
                    End If
                End With
                ' The unit index is kept in the column's ColData so later code can read the unit
                ' chosen for that column.
                .ColData(ColIndex) = UnitIndex
            Next ColIndex
            'end of loop of params for the columns
            CollapseEntireGrid(FORMOutput.GRDLST_Summary(
                OutputForm.summarygridEnum.summarygridPumpTrans
                    ))

            ' Before the grid is shown, the current cell is cleared and the view is scrolled to
            ' the first data row and column. The grid stays hidden while it is being filled.
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
            .Visible = True
        End With
    End Sub

#End Region

#End Region

End Module
