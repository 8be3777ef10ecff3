' Builds the tank transient results grid and supplies helpers that collect pipe, junction and tank
' output over a span of transient time steps. DispGenTankTransientData gathers the tanks shown in
' output, fills a flat buffer with one tab-separated text line per tank per saved step, then hosts
' the grid on a new docking tab page and loads it with outline grouping. The time-range helpers
' walk step numbers by the transient Frequency and call a per-step getter each time. Each result
' is stored at its real step number, so steps that are not sampled stay zero in the result arrays.
' UpdateFormIterateTimeStep refreshes elapsed time and percent complete on the iteration form
' while a run proceeds.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod

    ''' <summary>
    ''' Data goes into DataStr in tank-major order, all saved steps of tank 1 and then all of tank
    ''' 2. Grid rows are later added in that same order, so buffer entry k becomes grid row k.
    ''' </summary>
    Private Sub DispGenTankTransientData()

        ' -------------------------------------------------------------------
        '  Purpose: Displays transient results versus time for tanks
        '           (general output data)
        '
        '  Date:  3/3/04
        '
        '  Called by: DispGenTransientData
        '  Calls:     GetSpecCondAndStatus, GetTankSumOutputVars,
        '             GetTankSumTextOnlyVars, Find_MaxMin_AbsoluteValues_In_Array,
        '             AddParen, FormattedNumber, RemoveTabFromTabStrip
        ' -------------------------------------------------------------------

        Dim count24 As Integer
        Dim col As Integer
        Dim colIndex() As Integer
        Dim HeaderCount As Integer
        Dim HdrStr() As String
        Dim TankCount As Integer
        Dim ArrayIndex As Integer
        Dim ActualRow As Integer
        Dim ActualTimeStep As Integer
        Dim ObjTxt As String
        Dim RowCounter As Integer
        Dim TankIndex() As Integer
        Dim TankNumber() As String
        Dim TankTag() As Integer
        Dim TankRowIndex() As Integer
        Dim TEMP As String
        Dim TempMaxValueAccum As Double
        Dim TempMinValueAccum As Double
        Dim TempValuesOverTime() As Double
        Dim TextOnlyData() As String
        Dim TimeStepCount As Integer
        Dim VarCtr As Integer
        Dim RowCount As Integer
        Dim DataStr() As String
        Dim Col1Data As Integer
        Dim NumTabCols As Integer
        Dim col2 As Integer
        Dim UnitsVal As Integer
        Dim NewTabPage As C1.Win.C1Command.C1DockingTabPage

        '--------------------------------------------------------------------------------
        'Don't even try if transient is not flagged to run or there are no tanks in the 
        'compdata
        '--------------------------------------------------------------------------------

        TankCount = COMPDATA.NumberOfComponentTypes(compTypeEnum.comptypeTANK)
        ' Only a TankDetail value of exactly -1 lets the display proceed. Any other value, or a
        ' model with no tanks, leaves the grid and tab strip as they were.
        If COMPDATA.OutputData.TankDetail <> -1 Or TankCount = 0 Then Exit Sub


        ' Index 0 of both arrays is unused. GridColumn records each parameter's grid column so
        ' that column 0 stays free for the tank and time label; for example, three parameters fill
        ' columns 1 to 3.
        ReDim colIndex(COMPDATA.OutputData.NumTankTransSumParamsUsed)
        ReDim HdrStr(COMPDATA.OutputData.NumTankTransSumParamsUsed)
        For ArrayIndex = 1 To COMPDATA.OutputData.NumTankTransSumParamsUsed
            HeaderCount = HeaderCount + 1
            colIndex(HeaderCount) = COMPDATA.OutputData.DisplayOrderTankTrans(ArrayIndex).ParamID
            HdrStr(HeaderCount) = COMPDATA.OutputData.DisplayOrderTankTrans(ArrayIndex).OutputDisplayUnits
            COMPDATA.OutputData.DisplayOrderTankTrans(ArrayIndex).GridColumn = HeaderCount
        Next

        RowCount = 0

        ' These arrays are 1-based and sized by the model's tank count. RowCount can end smaller,
        ' because only tanks with ShowInOutput set are kept.
        ReDim TankRowIndex(TankCount)
        ReDim TankIndex(TankCount)
        ReDim TankNumber(TankCount)
        ReDim TankTag(TankCount)

        ' Walking junctions through JctIndexFromRow keeps the tanks in junction row display order,
        ' and a JctType of 2 selects tanks.
        For RowCounter = 1 To MaxJctIndex
            ArrayIndex = JctIndexFromRow(RowCounter)

            ' Determine if data object is a tank.

            If JctObj(ArrayIndex).ShowInOutput And JctObj(ArrayIndex).JctType = 2 Then

                RowCount = RowCount + 1
                TankRowIndex(RowCount) = ArrayIndex
                TankIndex(RowCount) = JctObj(ArrayIndex).Number
                ' The tank number becomes plain digits with no thousands separator, for use in the
                ' row label.
                TankNumber(RowCount) = VB6.Format(TankIndex(RowCount), "###0")
                ' This row from the tank summary output, for the current scenario, is what the
                ' status lookups below use.
                TankTag(RowCount) = MSTankSumOutput.GetRowFromTag(JctObj(ArrayIndex).Number,
                                 COMPDATA.ScenarioMgr.CurrentNumber)
            End If
        Next

        ' If there are no tanks we are done.
        If RowCount = 0 Then Exit Sub

        With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans)
            .Visible = False
            .Clear()
            .Tag = FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridTankTrans)
            .Dock = DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)
            ' TimeStepCount uses integer division to count the saved samples. With TotalTimeSteps
            ' 100 and Frequency 10 it gives 100\10+1 = 11, for steps 0, 10 and so on up to 100;
            ' with 105 steps it still gives 11.
            TimeStepCount = COMPDATA.TransientControl.TotalTimeSteps \ COMPDATA.TransientControl.Frequency + 1
            NumTabCols = RowCount
            ' The buffer holds one entry per tank per sample, using indices 1 to
            ' RowCount*TimeStepCount; index 0 is unused.
            ReDim DataStr(NumTabCols * TimeStepCount)
            .Cols = HeaderCount + 1
            .Enabled = True
        End With
        ActualTimeStep = 0
        ' RowCounter carries the real step number here, and the sample position is recovered from
        ' it by dividing by Frequency.
        For RowCounter = 0 To COMPDATA.TransientControl.TotalTimeSteps Step COMPDATA.TransientControl.Frequency
            ActualTimeStep = ActualTimeStep + 1
            For ArrayIndex = 1 To RowCount
                ' SolutionStatus is refreshed for every tank at this step before any column is
                ' built, because the numeric branch below reads it.
                JctObj(Math.Abs(TankRowIndex(ArrayIndex))).SolutionStatus = GetSpecCondAndStatus(objtypesEnum.objtypeTankSummary, TankTag(ArrayIndex), 60, RowCounter)
            Next
            For VarCtr = 1 To HeaderCount
                ' Text?
                If TankTransSumOutputParams(colIndex(VarCtr)).TextOnlyOutput Then
                    ReDim TextOnlyData(RowCount)
                    GetTankSumTextOnlyVars(RowCount, TankRowIndex, TextOnlyData, colIndex(VarCtr), 0)
                    For count24 = 1 To RowCount
                        ' For example, tank 2 with TimeStepCount 11 at step 30 and Frequency 10
                        ' gives (2-1)*11+1+30\10 = 15. Each column appends one more tab-ended
                        ' field to that entry.
                        ActualRow = (count24 - 1) * TimeStepCount + 1 + RowCounter \ COMPDATA.TransientControl.Frequency
                        DataStr(ActualRow) = DataStr(ActualRow) & TextOnlyData(count24) & vbTab
                    Next
                Else
                    ReDim TempValuesOverTime(RowCount)
                    GetTankSumOutputVars(RowCount, TankRowIndex, TempValuesOverTime, colIndex(VarCtr), HdrStr(VarCtr), 0, True, RowCounter, False)
                    'both are used ahead => by ref
                    Find_MaxMin_AbsoluteValues_In_Array(TempValuesOverTime, RowCount, TempMaxValueAccum, TempMinValueAccum)
                    ' TankCount is reused as the loop counter here. The model tank count it held
                    ' is no longer needed once the arrays above are sized.
                    For TankCount = 1 To RowCount
                        ArrayIndex = TankRowIndex(TankCount)
                        ActualRow = (TankCount - 1) * TimeStepCount + 1 + RowCounter \ COMPDATA.TransientControl.Frequency
                        ' Values at or below the GetSpecialOutputFlags(0, True) threshold are not
                        ' printed as numbers. A set SolutionStatus from this step selects the No
                        ' Solution text; otherwise GetSpecialOutputText turns the value into text.
                        If (TempValuesOverTime(TankCount) > GetSpecialOutputFlags(0, True)) Then
                            DataStr(ActualRow) = DataStr(ActualRow) & FormattedNumber(TempValuesOverTime(TankCount), TempMaxValueAccum, TempMinValueAccum, COMPDATA.OutputData.Digits) & vbTab
                        ElseIf JctObj(ArrayIndex).SolutionStatus Then
                            DataStr(ActualRow) = DataStr(ActualRow) & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "") & vbTab
                        Else
                            DataStr(ActualRow) = DataStr(ActualRow) & GetSpecialOutputText(TempValuesOverTime(TankCount)) & vbTab
                        End If
                    Next
                End If
            Next
        Next
        Err.Clear()
        With FORMOutput.TAB_GeneralOutput
            ' The tab page is named Tank_Transient, and RemoveTabFromTabStrip uses that name
            ' further down to take the page off again when the grid gets no data rows.
            NewTabPage = New C1.Win.C1Command.C1DockingTabPage
            With NewTabPage
                .Name = "Tank_Transient"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupTANK_INFO, "Tank Transient", "", "", "", "")
                .Tag = FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridTankTrans)
                .Controls.Add(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans))
            End With
            .TabPages.Add(NewTabPage)
        End With
        With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans)
            ' Resetting to one row keeps only the header, so each AddItem call lands at the grid
            ' row number equal to its DataStr index.
            .Rows = 1
            .Cols = HeaderCount + 1
            .OutlineCol = 0
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
            For RowCounter = 1 To RowCount
                ActualTimeStep = 0
                ' ActualTimeStep restarts at 0 for each tank and advances by Frequency. This
                ' reproduces the step numbers the buffer was filled with, and those steps feed
                ' both the status lookup and the time label.
                For ActualRow = 1 + (RowCounter - 1) * TimeStepCount To RowCounter * TimeStepCount
                    ' A status of 1 or 2 prefixes the label with the workspace's closed junction
                    ' symbol. Every label is then indented by four spaces.
                    Col1Data = GetSpecCondAndStatus(objtypesEnum.objtypeTankSummary, TankTag(RowCounter), 61, ActualTimeStep)
                    If (Col1Data = 1 Or Col1Data = 2) Then
                        ObjTxt = Trim(CStr(COMPDATA.WorkspacePref.ClosedJctSymbol))
                    Else
                        ObjTxt = ""
                    End If
                    ObjTxt = "    " & ObjTxt
                    .AddItem(ObjTxt & TankNumber(RowCounter) & " " & AddParen(FORMOutput.CurrentTimeText(ActualTimeStep, False), False) & vbTab & DataStr(ActualRow))
                    .InitCellDataStructForRow(ActualRow)
                    ' RowData keeps the junction array index, so any grid row can be traced back
                    ' to its tank object.
                    .RowData(.Rows - 1) = TankRowIndex(RowCounter)
                    ' Each tank's step 0 row is marked as a subtotal, which makes it the outline
                    ' node. The later steps group beneath it, and CollapseEntireGrid folds them
                    ' away further down.
                    If ActualTimeStep = 0 Then
                        .IsSubtotal(.Rows - 1) = True
                    Else
                        .IsSubtotal(.Rows - 1) = False
                    End If
                    ActualTimeStep = ActualTimeStep + COMPDATA.TransientControl.Frequency
                Next
            Next
            ' A border is drawn above the first row of every tank after the first. For 3 tanks
            ' with 11 steps, ActualRow takes the values 11 and 22, so borders go on rows 12 and
            ' 23; with one tank the loop does not run.
            For ActualRow = TimeStepCount To (NumTabCols - 1) * TimeStepCount Step TimeStepCount
                .DrawTopBorder(ActualRow + 1, 0, ActualRow + 1, HeaderCount, 1)
            Next
            ' A grid holding only its header row got no data, so the tab page added above is
            ' removed instead of being shown empty.
            If .Rows = 1 Then
                RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Tank_Transient")
            Else
                .Row = 0
                .Col = 0
                TEMP = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, "Tank", "", "", "", "") & vbCrLf _
                & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "") & vbCrLf _
                    & AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", ""), False)
                .Text = TEMP
                SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                ' Column 0 is widened by AutoDetectCount beyond its autosized width.
                .ColWidth(0) = .ColWidth(0) + AutoDetectCount
                For col = 1 To HeaderCount
                    .Col = col
                    .Row = 0
                    ' With wrapping on, the column is autosized twice, first with an empty header
                    ' (data width only) and then with the header without units. If the header
                    ' alone is wider, for example 120 against 80, the three-line header is used;
                    ' otherwise the indexed form with units is used.
                    If COMPDATA.OutputData.WrapHeaders = 0 Then
                        .Text = TankTransSumOutputParams(colIndex(col)).HeaderText(HdrStr(col))
                    Else
                        'To decide between units on the same line or on a new line - autosize before and after removing the unit
                        .Text = ""
                        .AutoSizeCol(col)
                        ' NumTabCols no longer holds the tank count at this point; it is reused to
                        ' store the data-only column width.
                        NumTabCols = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans).ColumnCollection(.Col).Width
                        .Text = TankTransSumOutputParams(colIndex(col)).HeaderNoUnits
                        .AutoSizeCol(col)
                        col2 = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans).ColumnCollection(.Col).Width
                        If col2 > NumTabCols Then
                            .Text = TankTransSumOutputParams(colIndex(col)).HeaderText3Lines(HdrStr(col))
                        Else
                            .Text = TankTransSumOutputParams(colIndex(col))(HdrStr(col))
                        End If
                    End If
                    .AutoSizeCol(col)
                    ' Numeric columns are right-aligned and text-only columns left-aligned, each
                    ' with a centred header.
                    If Not TankTransSumOutputParams(colIndex(col)).TextOnlyOutput Then
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If
                    With TankTransSumOutputParams(colIndex(col))
                        ' A negative UnitType means the parameter has no units, and ColData then
                        ' stores -1 instead of a unit index.
                        If .UnitType >= 0 Then
                            UnitsVal = GetUnitIndex(.UnitType, HdrStr(col))
                        Else
                            UnitsVal = -1
                        End If
                    End With
                    .ColData(col) = UnitsVal
                Next
                ' The grid has stayed hidden since it was cleared. It is collapsed, its selection
                ' is cleared and it is scrolled to the top-left before it is finally shown.
                CollapseEntireGrid(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTankTrans))
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .Visible = True
            End If
        End With
    End Sub


    ''' <summary>
    ''' With the default of -1 only the elapsed time is computed and the form is left unchanged. A
    ''' step of 0 or more updates the time text, the progress bar and the percent label.
    ''' </summary>
    Public Sub UpdateFormIterateTimeStep(Optional ByRef CurrentTimeStep As Integer = -1)

        ' *******************************************************************************
        '  Purpose: Updates the time and percent complete on the FORMTransientRunning
        '           form.
        '
        '  Date:    2/5/00
        '
        '  Called by: Print_RENVEVIA_Header, DispTransientData
        '  Calls:     DoEvents
        ' *******************************************************************************

        Dim PercentComplete As Single
        Dim TimeSeconds As Single

        TimeSeconds = CurrentRunTime(StartTime)
        If CurrentTimeStep >= 0 Then
            With FORMIterate
                .TXT_Time.Text = TimeElapsedDisplay(TimeSeconds)
                ' The fraction of steps done is scaled by AutoDetectMultiplier, and the result is
                ' capped at 100 before it is given to the progress bar.
                PercentComplete = CurrentTimeStep / COMPDATA.TransientControl.TotalTimeSteps * AutoDetectMultiplier
                If PercentComplete > 100.0! Then PercentComplete = 100.0!
                .PRG_Transient.Value = PercentComplete
                .PRG_Transient.Update()
                .LBL_PercentComplete.Text = ToSTR(NearInteger(PercentComplete, True)) & "%"

                ' DoEvents lets the form repaint and handle input during a long run. Any pending
                ' events, including user actions, are processed at this point.
                System.Windows.Forms.Application.DoEvents()
            End With

        End If
    End Sub

    'sub-functions...
    Public Sub GetPipeOutputVarsTimeRange(ByRef TempArray2D(,) As Double, ByRef OutType As Integer,
                                          ByRef Units As String, ByRef Index As Integer,
                                          Optional ByRef GetTrueInput As Boolean = False,
                                          Optional ByRef ConvertUnits As Boolean = True,
                                          Optional ByRef timeStepStart As Integer = -1,
                                          Optional ByRef TimeStepStop As Integer = -1)
        'Gets results from timeStepStart to TimeStepStop

        Dim count22 As Integer
        Dim CurrentIntervalResults() As Double
        Dim TimeStep As Integer

        ' A value of -1 means the bound was not given. Start then defaults to step 0 and stop to
        ' the last step. A stop before the start is raised to the start: start 50 with stop 20
        ' yields the single step 50.
        If timeStepStart = -1 Then
            timeStepStart = 0
        End If
        If TimeStepStop = -1 Then
            TimeStepStop = COMPDATA.TransientControl.TotalTimeSteps
        End If
        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        ' An Index of 0 asks for every pipe, and any other value asks for just that one. The
        ' second dimension runs to TimeStepStop, so results are indexed by real step number, and
        ' steps before the start or between samples stay zero.
        If Index = 0 Then
            ReDim CurrentIntervalResults(MaxPipeIndex)
            ReDim TempArray2D(MaxPipeIndex, TimeStepStop)
        Else
            ReDim CurrentIntervalResults(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        ' Sampling starts at timeStepStart itself, so a start of 5 with Frequency 10 reads steps
        ' 5, 15 and 25 rather than multiples of 10.
        For TimeStep = timeStepStart To TimeStepStop Step COMPDATA.TransientControl.Frequency
            Call GetPipeOutputVars(CurrentIntervalResults, OutType, Units, Index,
                                   GetTrueInput, ConvertUnits, TimeStep, True, 3)
            If Index = 0 Then
                For count22 = 1 To MaxPipeIndex
                    TempArray2D(count22, TimeStep) = CurrentIntervalResults(count22)
                Next
            Else
                TempArray2D(Index, TimeStep) = CurrentIntervalResults(Index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads one pipe over every step from 0 to the total, stepping by Frequency. ValuesOverTime is
    ''' indexed by step number, and NumTimeSteps returns the total step count, not the number of
    ''' samples.
    ''' </summary>
    Public Sub GetPipeOutputVarsTimeRangeSinglePipe(ByRef ValuesOverTime As Double(),
                                                    ByRef NumTimeSteps As Integer,
                                                    ByRef OutType As Integer,
                                                    ByRef Units As String,
                                                    ByRef ObjIndex As Integer,
                                                    Optional ByRef GetTrueInput As Boolean = False,
                                                    Optional ByRef ConvertUnits As Boolean = True)
        ' -------------------------------------------------------------------
        '  Purpose: Retrieves output over the range for a single pipe.
        '
        '  Date:  4/7/06 
        '
        '  Called by: Unknown
        '  Calls:     GetPipeOutputVars
        ' -------------------------------------------------------------------

        Dim CurrentIntervalResults(MaxPipeIndex) As Double
        Dim TimeStep As Integer

        NumTimeSteps = COMPDATA.TransientControl.TotalTimeSteps
        ReDim ValuesOverTime(NumTimeSteps)

        For TimeStep = 0 To NumTimeSteps Step COMPDATA.TransientControl.Frequency
            Call GetPipeOutputVars(CurrentIntervalResults, OutType, Units, ObjIndex,
                                   GetTrueInput, ConvertUnits, TimeStep, True, 3)
            ValuesOverTime(TimeStep) = CurrentIntervalResults(ObjIndex)
        Next
    End Sub

    ''' <summary>
    ''' This is the junction counterpart of GetPipeOutputVarsTimeRange, with the same defaults,
    ''' clamping and step-number indexing. An Index of 0 fills every junction from 1 to MaxJctIndex.
    ''' </summary>
    Public Sub GetJctOutputVarsTimeRange(ByRef TempArray2D(,) As Double, ByRef OutType As Integer,
                                         ByRef Units As String, ByRef Index As Integer,
                                         Optional ByRef ConvertUnits As Boolean = True,
                                         Optional ByRef timeStepStart As Integer = -1,
                                         Optional ByRef TimeStepStop As Integer = -1)
        Dim count23 As Integer
        Dim CurrentIntervalResults() As Double
        Dim TimeStep As Integer

        If timeStepStart = -1 Then
            timeStepStart = 0
        End If
        If TimeStepStop = -1 Then
            TimeStepStop = COMPDATA.TransientControl.TotalTimeSteps
        End If
        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        If Index = 0 Then
            ReDim CurrentIntervalResults(MaxJctIndex)
            ReDim TempArray2D(MaxJctIndex, TimeStepStop)
        Else
            ReDim CurrentIntervalResults(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For TimeStep = timeStepStart To TimeStepStop Step COMPDATA.TransientControl.Frequency
            ' This call passes False as the seventh argument, where
            ' GetJctOutputVarsTimeRangeSingleJunction passes True.
            Call GetJctOutputVars(CurrentIntervalResults, OutType, Units, Index,
                                  ConvertUnits, TimeStep, False, 3)
            If Index = 0 Then
                For count23 = 1 To MaxJctIndex
                    TempArray2D(count23, TimeStep) = CurrentIntervalResults(count23)
                Next
            Else
                TempArray2D(Index, TimeStep) = CurrentIntervalResults(Index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads one junction over every step from 0 to the total, stepping by Frequency. Results are
    ''' stored by step number, and unsampled steps stay zero.
    ''' </summary>
    Public Sub GetJctOutputVarsTimeRangeSingleJunction(ByRef ValuesOverTime As Double(),
                                                       ByRef NumTimeSteps As Integer,
                                                       ByRef OutType As Integer,
                                                       ByRef Units As String,
                                                       ByRef ObjIndex As Integer,
                                                       Optional ByRef ConvertUnits As Boolean = True)
        ' -------------------------------------------------------------------
        '  Purpose: Retrieves output over the range for a single junction.
        '
        '  Date:  4/02/02
        '
        '  Called by: Unknown
        '  Calls:     GetJctOutputVars
        ' -------------------------------------------------------------------

        Dim CurrentIntervalResults(MaxJctIndex) As Double
        Dim TimeStep As Integer

        NumTimeSteps = COMPDATA.TransientControl.TotalTimeSteps
        ReDim ValuesOverTime(NumTimeSteps)

        For TimeStep = 0 To NumTimeSteps Step COMPDATA.TransientControl.Frequency
            Call GetJctOutputVars(CurrentIntervalResults, OutType, Units, ObjIndex,
                                  ConvertUnits, TimeStep, True, 3)
            ValuesOverTime(TimeStep) = CurrentIntervalResults(ObjIndex)
        Next
    End Sub

    ''' <summary>
    ''' The tank rows are described by RowTankIndex, entries 1 to NumDataObjs. With an Index of 0,
    ''' results land at the list position of each tank rather than at its junction index.
    ''' </summary>
    Public Sub GetTankSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowTankIndex() As Integer,
                                             ByRef TempArray2D(,) As Double, ByRef OutType As Integer,
                                             ByRef Units As String, ByRef Index As Integer,
                                             Optional ByRef ConvertUnits As Boolean = True,
                                             Optional ByRef timeStepStart As Integer = -1,
                                             Optional ByRef TimeStepStop As Integer = -1)
        Dim TankCount As Integer
        Dim CurrentIntervalResults() As Double
        Dim TimeStep As Integer

        If timeStepStart = -1 Then
            timeStepStart = 0
        End If
        If TimeStepStop = -1 Then
            TimeStepStop = COMPDATA.TransientControl.TotalTimeSteps
        End If
        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        If Index = 0 Then
            ReDim CurrentIntervalResults(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim CurrentIntervalResults(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For TimeStep = timeStepStart To TimeStepStop Step COMPDATA.TransientControl.Frequency
            Call GetTankSumOutputVars(NumDataObjs, RowTankIndex, CurrentIntervalResults, OutType, Units,
                                      Index, ConvertUnits, TimeStep, False)
            If Index = 0 Then
                For TankCount = 1 To NumDataObjs
                    TempArray2D(TankCount, TimeStep) = CurrentIntervalResults(TankCount)
                Next
            Else
                TempArray2D(Index, TimeStep) = CurrentIntervalResults(Index)
            End If
        Next
    End Sub

    Public Sub GetTankOutputVarsTimeRangeSingleTank(ByRef ValuesOverTime As Double(),
                                                    ByRef NumTimeSteps As Integer,
                                                    ByRef OutType As Integer,
                                                    ByRef Units As String,
                                                    ByRef ObjIndex As Integer,
                                                    Optional ByRef ConvertUnits As Boolean = True)

        ' -------------------------------------------------------------------
        '  Purpose: Retrieves output over the range for a single tank.
        '
        '  Date:  1/30/03
        '
        '  Called by: Unknown
        '  Calls:     GetTankSumOutputVars
        ' -------------------------------------------------------------------

        Dim CurrentIntervalResults(MaxJctIndex) As Double
        ' A one-entry row map at position 1 makes GetTankSumOutputVars treat ObjIndex as a list of
        ' one tank. Its result is then read back from position 1.
        Dim RowTankIndex(1) As Integer
        Dim TimeStep As Integer

        NumTimeSteps = COMPDATA.TransientControl.TotalTimeSteps
        ReDim ValuesOverTime(NumTimeSteps)
        RowTankIndex(1) = ObjIndex
        For TimeStep = 0 To NumTimeSteps Step COMPDATA.TransientControl.Frequency
            Call GetTankSumOutputVars(1, RowTankIndex, CurrentIntervalResults, OutType, Units, 1,
                                      ConvertUnits, TimeStep, True)
            ValuesOverTime(TimeStep) = CurrentIntervalResults(1)
        Next

    End Sub

    Private Sub ChkJunctionCavitation()
    End Sub

End Module
