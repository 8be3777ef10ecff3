' Option Compare Text makes string comparisons in this module case-insensitive. The module builds
' the junction transient output grid, computes junction, valve and relief-valve pressure drops
' from solved pipe and junction pressures, and resets solver state. DispJctTransientData reads the
' selected transient parameters and junction visibility. It gathers each grid row as a tab-joined
' string in GridRowOfTime, then writes those rows into FORMOutput.GRD_JunctionTransient on a new
' tab page. DP_Jct picks a formula by junction type and pipe count and returns
' GetSpecialOutputFlags values for unsolved or undefined cases. EraseSolverArrays releases the
' shared solver arrays and copies each object's SpecialCondition into SpecialConditionSolver.
Option Compare Text

Imports C1.Win.C1FlexGrid.Classic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module SolveMod


    ''' <summary>
    ''' Rows are grouped by junction: each shown junction owns a block of TotalTimes consecutive
    ''' rows, one per saved time, and the first row of each block is the outline parent. All cell
    ''' text is gathered first and then pushed into the grid in one pass while drawing is
    ''' suppressed.
    ''' </summary>
    Private Sub DispJctTransientData()
        'Displays Junction Transient data.

        Dim ClosedJcts() As Integer
        Dim NumClosedJcts As Integer
        Dim NumOutputJcts As Integer
        Dim OutputJcts() As Integer
        Dim NumParams As Integer
        Dim t As Integer
        Dim jct As Integer
        Dim GridRowOfJct() As String 'For identifying Junction.
        Dim GridRowOfTime() As String
        Dim row As Integer
        Dim c As String
        Dim TextLine As String
        Dim i As Integer
        Dim TransParam() As Integer 'Indicates which process parameter is show in column c.
        Dim TransParamUnits() As String 'Contains the system of units.
        Dim col As Integer
        Dim GridTime As Integer
        Dim TotalTimes As Integer
        Dim NextLine As String
        Dim MaxValue As Single
        Dim MinValue As Single
        Dim StatusIndex As Integer
        Dim NumJcts As Integer
        Dim TimeStep As Integer

        ' Sized by MaxJctIndex because at most every junction can be shown; index 0 is unused
        ' throughout.
        ReDim OutputJcts(MaxJctIndex)
        ReDim GridRowOfJct(MaxJctIndex)
        Dim HeaderUnits(29) As String
        Dim extras(29) As Integer
        Dim ExtraCol As Integer
        ExtraCol = 0
        ' With no transient parameters selected, the grid and tab page are left untouched.
        If COMPDATA.OutputData.NumJctTransParamsUsed = 0 Then Return

        ReDim TransParam(COMPDATA.OutputData.NumJctTransParamsUsed)
        ReDim TransParamUnits(COMPDATA.OutputData.NumJctTransParamsUsed)

        'Build array indicating which parameters to show and their units.
        For i = 1 To COMPDATA.OutputData.NumJctTransParamsUsed
            ExtraCol = ExtraCol + 1
            TransParam(ExtraCol) = COMPDATA.OutputData.DisplayOrderJctTrans(i).ParamID
            TransParamUnits(ExtraCol) = COMPDATA.OutputData.DisplayOrderJctTrans(i).OutputDisplayUnits
            ' ExtraCol maps each display-order position to a grid column, starting at 1 because
            ' column 0 holds the junction and time labels, and the column is stored back on the
            ' display-order record.
            COMPDATA.OutputData.DisplayOrderJctTrans(i).GridColumn = ExtraCol
        Next i
        'Determine which junctions are to be shown.
        NumOutputJcts = 0
        ' Rows follow display order; JctIndexFromRow converts a row to a junction index, while
        ' JctTagArray gives the tag shown to the user.
        For row = 1 To MaxJctIndex
            i = JctIndexFromRow(row)
            If JctObj(i).ShowInOutput Then
                'Shown in output.
                NumOutputJcts = NumOutputJcts + 1
                OutputJcts(NumOutputJcts) = JctTagArray(row)
                ' For example, tag 12 becomes "12", with no leading zeros or separators.
                GridRowOfJct(NumOutputJcts) = VB6.Format(OutputJcts(NumOutputJcts), "###0")
            Else
                'Closed junction.
                NumClosedJcts = NumClosedJcts + 1
                ' Hidden junctions are kept by junction index so their numeric values can be
                ' overwritten before the max/min search below.
                ReDim Preserve ClosedJcts(NumClosedJcts)
                ClosedJcts(NumClosedJcts) = i
            End If
        Next row
        ' After this, NumOutputJcts is the shown count plus one, so a value of 1 means nothing is
        ' shown (tested below) and NumJcts = NumOutputJcts - 1 recovers the real count.
        NumOutputJcts = NumOutputJcts + 1
        If ExtraCol = 0 Then Return

        'Rebuild Grid.
        FORMMDI.displayStatus("Preparing Output -- Junction Transient Results")
        ' Lets the status text repaint before the lengthy grid build starts.
        Application.DoEvents()

        With FORMOutput.GRD_JunctionTransient
            ' Setting Rows to 1 discards earlier data but keeps the header row; the grid stays
            ' hidden until it is filled.
            .Rows = 1
            .Visible = False
            .Tag = FORMOutput.GridTagJctTransient
            .Dock = DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)

            If NumOutputJcts = 1 Then
                'Disable grid if no transient results to show.
                .Enabled = False
            Else


                ' Counts saved times per junction using integer division: TotalTimeSteps 100 and
                ' Frequency 10 give TimeStep 0, 10, ..., 100, so 100 \ 10 + 1 = 11 rows.
                TotalTimes = (COMPDATA.TransientControl.TotalTimeSteps \ COMPDATA.TransientControl.Frequency) + 1
                NumJcts = NumOutputJcts - 1
                ' One tab-joined text line per data row, addressed from 1 to NumJcts * TotalTimes.
                ReDim GridRowOfTime(NumJcts * TotalTimes)
                .Cols = ExtraCol + 1

                'Enable Grid.
                .Enabled = True

                'Add the Junction Transient Results page to the Tab.
                With FORMOutput.TAB_JunctionOutput
                    ' A fresh tab page is created and appended at the end of TAB_JunctionOutput,
                    ' and the grid control is moved onto it.
                    Dim P As C1.Win.C1Command.C1DockingTabPage = New C1.Win.C1Command.C1DockingTabPage
                    With P
                        .Name = "Junction_Transient_Data"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Transient", "", "", "", "")
                        .Tag = CommonStrings.ToSTR(-7)
                        .Controls.Add(FORMOutput.GRD_JunctionTransient)
                        .BackColor = System.Drawing.SystemColors.Control
                    End With

                    'Add to end of page list for Junction Output.
                    .TabPages.Add(P)
                End With

                'Write Grid rows.
                GridTime = 0

                'Write Grid cells.
                For TimeStep = 0 To COMPDATA.TransientControl.TotalTimeSteps Step COMPDATA.TransientControl.Frequency
                    GridTime = GridTime + 1
                    'Do for each column.
                    For col = 1 To ExtraCol
                        If COMPDATA.JctTransOutputParams(TransParam(col)).TextOnlyOutput Then
                            'Mode data.
                            Dim GridArray(MaxJctIndex) As String
                            ' Text-only parameters come from the input side and do not depend on
                            ' TimeStep, so every time row of a junction receives the same text.
                            GetJctInputVars(GridArray, TransParam(col), 0, -1)

                            Dim NumJctShown As Integer = 0
                            For jct = 1 To MaxJctIndex
                                i = JctIndexFromRow(jct)
                                If (JctObj(i).ShowInOutput) Then
                                    NumJctShown = NumJctShown + 1
                                    ' Row = block offset + 1 + time position; with TotalTimes 11,
                                    ' the second shown junction and TimeStep 30 at Frequency 10
                                    ' give 11 + 1 + 3 = 15.
                                    Dim i3 As Integer = (((NumJctShown - 1) * TotalTimes) + 1) + (TimeStep \ COMPDATA.TransientControl.Frequency)
                                    GridRowOfTime(i3) = GridRowOfTime(i3) & GridArray(i) & vbTab
                                End If
                            Next jct

                        Else
                            'output
                            Dim GridArray(MaxJctIndex) As Double
                            ' Fills numeric values for this TimeStep in the column's chosen units,
                            ' indexed by junction index.
                            GetJctOutputVars(GridArray, TransParam(col), TransParamUnits(col), 0, True, TimeStep, False, 3)

                            'Need to find max and min values to see if exponential notation is required
                            For jct = 1 To NumClosedJcts
                                GridArray(ClosedJcts(jct)) = -1.0E+30 'Parameter not calculated value.
                            Next jct
                            ' MaxValue and MinValue from this search are passed to FormattedNumber
                            ' for every junction at this time, so the whole column at one time
                            ' shares a number format.
                            Find_MaxMin_AbsoluteValues_In_Array(GridArray, MaxJctIndex, MaxValue, MinValue)


                            Dim NumJctShown As Integer = 0
                            For jct = 1 To MaxJctIndex
                                i = JctIndexFromRow(jct)
                                If (JctObj(i).ShowInOutput) Then
                                    NumJctShown = NumJctShown + 1

                                    Dim i2 As Integer = ((NumJctShown - 1) * TotalTimes) + 1 + (TimeStep \ COMPDATA.TransientControl.Frequency)
                                    ' Values above the GetSpecialOutputFlags(0, True) threshold
                                    ' are real results; values at or below it are flags, shown as
                                    ' "No Solution" when the junction's SolutionStatus is nonzero,
                                    ' else as the text GetSpecialOutputText gives for that flag.
                                    If GridArray(i) > GetSpecialOutputFlags(0, True) Then
                                        GridRowOfTime(i2) = GridRowOfTime(i2) & FormattedNumber(GridArray(i), MaxValue, MinValue, COMPDATA.OutputData.Digits) & vbTab
                                    Else
                                        If JctObj(i).SolutionStatus <> 0 Then
                                            GridRowOfTime(i2) = GridRowOfTime(i2) & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "") & vbTab
                                        Else
                                            GridRowOfTime(i2) = GridRowOfTime(i2) & GetSpecialOutputText(GridArray(i)) & vbTab
                                        End If
                                    End If
                                End If
                            Next jct

                        End If
                    Next col
                Next TimeStep
                ' Resets the Err object after the fill.
                Err.Clear()

                'Write Grid cells.
                With FORMOutput.GRD_JunctionTransient
                    ' Suppresses repainting during the bulk fill; drawing is restored only at the
                    ' end of this block.
                    .SupressDrawing = True
                    ' One header row plus TotalTimes rows for each shown junction.
                    .Rows = (NumJcts * TotalTimes) + 1
                    .Cols = ExtraCol + 1

                    .OutlineCol = 0
                    .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.Simple

                    For row = 1 To NumJcts * TotalTimes
                        .Cell(CellPropertySettings.flexcpText, row, 1, row, .Cols - 1) = GridRowOfTime(row)
                        .InitCellDataStructForRow(row)
                        ' The first row of each block becomes an outline parent; with TotalTimes
                        ' 11 these are rows 1, 12 and 23, and the other rows fold beneath them.
                        If (row Mod TotalTimes) = 1 Then
                            .IsSubtotal(row) = True
                        Else
                            .IsSubtotal(row) = False
                        End If
                    Next row
                    ' Draws a separator above the first row of every block after the first; with
                    ' TotalTimes 11 and three junctions, rows 12 and 23.
                    For row = TotalTimes To (NumJcts - 1) * TotalTimes Step TotalTimes
                        .DrawTopBorder(row + 1, 0, row + 1, ExtraCol, 1)
                    Next row

                    .Row = 0
                    .Col = 0
                    c = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                    ' The corner header reads the junction label on one line and the time label in
                    ' parentheses on the next.
                    c = c & vbCrLf & CommonStrings.AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", ""), False)
                    .Text = c
                    For col = 1 To ExtraCol
                        .Col = col
                        .Row = 0
                        ' WrapHeaders 0 uses the one-line header with units; otherwise the column
                        ' is auto-sized once empty and once with the header without units, and the
                        ' three-line form is used when the name alone widens the column.
                        If COMPDATA.OutputData.WrapHeaders = 0 Then
                            .Text = COMPDATA.JctTransOutputParams(TransParam(col)).HeaderText(TransParamUnits(col))
                        Else
                            'Calculate Both WIth and Width2 Take the one That Is narrower and use That

                            .Text = ""

                            .AutoSizeCol(col)
                            Dim Width As Integer = FORMOutput.GRD_JunctionTransient.ColumnCollection(.Col).Width
                            .Text = COMPDATA.JctTransOutputParams(TransParam(col)).HeaderNoUnits

                            .AutoSizeCol(col)
                            Dim Width1 As Integer = FORMOutput.GRD_JunctionTransient.ColumnCollection(.Col).Width

                            If Width1 > Width Then
                                .Text = COMPDATA.JctTransOutputParams(TransParam(col)).HeaderText3Lines(TransParamUnits(col))
                            Else
                                .Text = COMPDATA.JctTransOutputParams(TransParam(col))(TransParamUnits(col))
                            End If

                        End If
                        .AutoSizeCol(col)
                    Next col

                    For row = 1 To NumOutputJcts - 1
                        For GridTime = 0 To COMPDATA.TransientControl.TotalTimeSteps Step COMPDATA.TransientControl.Frequency
                            ' Same row formula as the fill loop, so each label lands on the row
                            ' that holds its data.
                            t = ((row - 1) * TotalTimes) + 1 + (GridTime \ COMPDATA.TransientControl.Frequency)

                            TextLine = FORMOutput.CurrentTimeText(GridTime, False)
                            StatusIndex = GetSpecCondAndStatus(COMPDATA.objtypesEnum.objtypeJct, row, 61, GridTime)
                            ' Status codes 1 and 2 prefix the workspace's closed-junction symbol
                            ' to the label; any other code gets no symbol.
                            If StatusIndex = 1 Or StatusIndex = 2 Then
                                NextLine = Trim(COMPDATA.WorkspacePref.ClosedJctSymbol)
                            Else
                                NextLine = ""
                            End If
                            NextLine = "    " & NextLine
                            ' The label is four spaces, the optional symbol, the junction tag, a
                            ' space, and the time text in parentheses.
                            .TextMatrix(t, 0) = NextLine & GridRowOfJct(row) & " " & AddParen(TextLine, False)


                            ' RowData stores the junction index of each row, recovered from the
                            ' tag through JctIndexFromTag.
                            .RowData(t) = JctIndexFromTag(OutputJcts(row))
                        Next GridTime
                    Next row


                    SetGridColAlignment(FORMOutput.GRD_JunctionTransient, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)

                    .AutoSizeCol(0)
                    ' Column 0 gets AutoDetectCount extra width beyond its auto-sized width.
                    .ColWidth(0) = .ColWidth(0) + AutoDetectCount


                    For col = 1 To ExtraCol
                        ' Numeric columns are right-aligned and text columns left-aligned; their
                        ' header row is aligned CenterTop.
                        If COMPDATA.JctTransOutputParams(TransParam(col)).TextOnlyOutput = False Then
                            'Right justify output data.
                            SetGridColAlignment(FORMOutput.GRD_JunctionTransient, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        Else
                            'Left justify input data.
                            SetGridColAlignment(FORMOutput.GRD_JunctionTransient, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        End If
                        With COMPDATA.JctTransOutputParams(TransParam(col))
                            ' ColData holds the unit index for the column, or -1 when the
                            ' parameter has a negative UnitType and so no units.
                            If .UnitType >= 0 Then
                                i = GetUnitIndex(.UnitType, TransParamUnits(col))
                            Else
                                i = -1
                            End If
                        End With
                        .ColData(col) = i

                    Next col

                    ' Collapses every junction block to its first row; Row and Col of -1 clear the
                    ' selection, and the view is scrolled to the first data cell before drawing
                    ' resumes.
                    CollapseEntireGrid(FORMOutput.GRD_JunctionTransient)
                    .Row = -1
                    .Col = -1
                    .TopRow = 1
                    .LeftCol = 1
                    .SupressDrawing = False
                    .Visible = True
                End With
            End If 'NumOutputJcts <> 1

        End With


    End Sub

    Public Sub DispStockData()




    End Sub

    ''' <summary>
    ''' Returns the junction's stagnation pressure minus the stagnation pressure at end 1 of the
    ''' pipe held in its second pipe slot; for example, 150 minus 140 gives 10.
    ''' </summary>
    Public Function DP_FCV_or_PumpFlow(ByRef jct As Integer, Optional ByVal IncludeHydoPressure As Boolean = True) As Single
        'Calculate and return value for the joint constant associated with FCV control.
        Dim PIndex As Integer
        Dim DP As Single
        With JctObj(jct)
            PIndex = .PipeIndex(2)
            DP = .OutputPressureStag - PipeObj(PIndex).OutputPressureStag(1)
        End With
        Return DP
    End Function

    ''' <summary>
    ''' Unsolved junctions are handled first: SolutionStatus 8 or higher returns flag 4, and type 17
    ''' forced by SpecialConditionSolver 1, or a junction closed by another while unsolved, returns
    ''' flag 3. Types not caught by any branch keep DP at 0, its initial value.
    ''' </summary>
    Public Function DP_Jct(ByRef JctIndex As Integer) As Single

        Dim DP As Single
        Dim PipeNumUp As Integer
        Dim PipeNumDown As Integer
        Dim k As Integer
        Dim PEndpoint, PEndpointOther As Integer


        With JctObj(JctIndex)
            If .SolutionStatus >= 8 Then
                DP = GetSpecialOutputFlags(4, False)
                Return DP
            ElseIf (.JctType = 17 And .SpecialConditionSolver = 1) Or _
            (Len(.JctClosedBy) > 0 And .SolutionStatus <> 0) Then
                DP = GetSpecialOutputFlags(3, False)
                Return DP
            End If

            If .JctType = 11 Then
                DP = 0.0
            ' Every junction not in the listed types, not an open relief valve of type 2 or 3, not
            ' an exit type and not a submerged pump gets the plain pipe-to-pipe pressure
            ' difference.
            ElseIf .JctType <> 2 And _
                    .JctType <> 4 And _
                    .JctType <> 3 And _
                    .JctType <> 1 And _
                    .JctType <> 7 And _
                    .JctType <> 16 And _
                    .JctType <> 22 And _
                    .JctType <> 24 And _
                    .JctType <> 23 And _
                    .JctType <> 25 And _
                    .JctType <> 27 And _
                    .JctType <> 28 And _
                    Not (ReliefValveType(JctIndex) = 3 And .GetJctState = jctstatusEnum.jctstatusOpen) And _
                    Not (ReliefValveType(JctIndex) = 2 And .GetJctState = jctstatusEnum.jctstatusOpen) And _
                    Not Is_Exit_Type(JctIndex) And _
                    Not IsSubmergedPump(JctIndex) Then


                'Calculate junction pressure drop from upstream pipe node to downstream pipe node.
                With JctObj(JctIndex)
                    ' A positive signed index on pipe 1 means it flows into the junction and is
                    ' therefore upstream; otherwise the pipe slots are swapped.
                    If .PipeIndexSigned(1) > 0 Then
                        'Pipe 1 flows into junction.
                        PipeNumUp = .PipeIndex(1)
                        PipeNumDown = .PipeIndex(2)
                    Else
                        PipeNumUp = .PipeIndex(2)
                        PipeNumDown = .PipeIndex(1)
                    End If
                End With
                'Calculate DP for upstream and downstream pipes.
                PEndpoint = FindPipeEndpoint(PipeNumUp, JctIndex)
                PEndpointOther = FindPipeEndpoint(PipeNumDown, JctIndex)
                ' Upstream end pressure minus downstream end pressure at the ends touching this
                ' junction; 250 and 240 give DP 10.
                DP = PipeObj(PipeNumUp).OutputPressureStag(PEndpoint) - PipeObj(PipeNumDown).OutputPressureStag(PEndpointOther)

            ' Each connected pipe adds its own loss, DP_Out for a pipe flowing in and DP_In for
            ' one flowing out; a signed index of 0 adds nothing.
            ElseIf .JctType = 1 And JctObj(JctIndex).NumberOfPipes = 2 Then
                'Special junction uses external K.
                If .PipeIndexSigned(1) > 0 Then
                    'Pipe flows into junction from J.PipeIndex(1) end.
                    k = .PipeIndex(1)
                    DP = DP_Out(k)
                ElseIf .PipeIndexSigned(1) < 0 Then
                    'Pipe flows out of junction from J.PipeIndex(1) end.
                    k = .PipeIndex(1)
                    DP = DP_In(k)
                End If

                If .PipeIndexSigned(2) > 0 Then
                    'Pipe flows into junction from J.PipeIndex(2) end.
                    k = .PipeIndex(2)
                    DP = DP + DP_Out(k)
                ElseIf .PipeIndexSigned(2) < 0 Then
                    'Pipe flows out of junction from J.PipeIndex(2) end.
                    k = .PipeIndex(2)
                    DP = DP + DP_In(k)
                End If

            ElseIf .JctType = 16 And .NumberOfPipes = 1 Then
                'Dead End Junction
                k = JctObj(JctIndex).PipeIndex(1)
                PEndpoint = FindPipeEndpoint(k, JctIndex)
                ' A choked spray uses pipe end pressure minus exit pressure; otherwise DP = RSpray
                ' times flow squared, so RSpray 2 and flow 3 give 18.
                If .JSpray.IsChoked Then
                    DP = PipeObj(k).OutputPressureStag(PEndpoint) - P_Exit(JctIndex)
                Else
                    DP = .JSpray.RSpray * PipeObj(k).OutputFlowPipe ^ 2
                End If
            ElseIf (ReliefValveType(JctIndex) = 3 And .GetJctState = jctstatusEnum.jctstatusOpen) And .NumberOfPipes = 1 Then
                'Open Dead End Check Valve
                DP = JctObj(JctIndex).OutputPressureStag - P_Exit(JctIndex)
            ElseIf Not IsSubmergedPump(JctIndex) Then
                If (.JctType = 2 Or _
                  .JctType = 4 Or _
                  .JctType = 3 Or _
                  .JctType = 8 Or _
                  .JctType = 21 Or _
                  .JctType = 24 Or _
                  .JctType = 12 Or _
                  .JctType = 28) _
                  And .NumberOfPipes = 1 Then
                    ' Single-pipe junctions of these types take the loss of their one pipe, chosen
                    ' by flow direction.
                    If .PipeIndexSigned(1) > 0 Then
                        'Pipe 1 flows into junction.
                        k = .PipeIndex(1)
                        DP = DP_Out(k)
                    ElseIf .PipeIndexSigned(1) < 0 Then
                        'Pipe 1 flows out of junction.
                        k = .PipeIndex(1)
                        DP = DP_In(k)
                    End If
                ' VB gives And higher precedence than Or, so this reads as type 1 with more than
                ' two pipes, or type 16 with more than one, or one of types 2, 4, 3 or 24 with
                ' more than one.
                ElseIf .JctType = 1 And .NumberOfPipes > 2 Or _
                       .JctType = 16 And .NumberOfPipes > 1 Or _
                       (.JctType = 2 Or _
                        .JctType = 4 Or _
                        .JctType = 3 Or _
                        .JctType = 24) _
                            And .NumberOfPipes > 1 Then

                    ' Multi-pipe junctions report flag 2 unless AllZeroK is true for them, in
                    ' which case the drop is 0.
                    If AllZeroK(JctIndex) = False Then
                        DP = GetSpecialOutputFlags(2, False)
                    Else
                        DP = 0.0
                    End If

                ElseIf .JctType = 7 Then
                    ' A tee or wye with LossType 2 reports 0; otherwise the same AllZeroK rule
                    ' applies, returning at once.
                    If .JTeeWye.LossType = 2 Then
                        DP = 0.0
                    Else
                        If AllZeroK(JctIndex) = False Then
                            Return GetSpecialOutputFlags(2, False)
                        Else
                            DP = 0.0
                        End If
                    End If
                ElseIf .JctType = 27 Then
                    DP = GetSpecialOutputFlags(2, False)

                ElseIf .JctType = 22 Or _
                       .JctType = 24 Or _
                       .JctType = 23 Or _
                       .JctType = 25 Or _
                       .JctType = 28 Then

                    DP = 0.0 'No user specified pressure loss.
                Else
                    DP = GetSpecialOutputFlags(2, False)
                End If
            End If
        End With
        Return DP


    End Function

    ''' <summary>
    ''' Returns 0 unless the junction is type 21 with LossType 5 or 8, SpecialCondition is not 5 and
    ''' the valve is open. Valve types 2 and 3 then use inlet pipe end pressure minus exit pressure;
    ''' type 1 uses the difference between its two pipe ends when UpdatePressures is set, else the
    ''' stored DPValve.
    ''' </summary>
    Private Function GetReliefValveDP(ByRef JctIndex As Integer, ByRef DPType As Integer, Optional ByRef UpdatePressures As Boolean = True) As Single
        'Calculates pressure drop across a relief vavle (outlet to vent).

        Dim DP As Single
        Dim PipeIndex, PipeIndex2 As Integer
        Dim Endpoint, Endpoint2 As Integer
        DP = 0.0
        If JctObj(JctIndex).JctType <> 21 Then Return DP

        With JctObj(JctIndex).JReliefValve
            If .LossType = 5 Or .LossType = 8 Then
                'still have to calculate DP, may not change
            Else
                Return DP
            End If
        End With

        If JctObj(JctIndex).SpecialCondition = 5 Then Return DP

        If Not ReliefValveJctIsOpen(JctIndex) Then Return DP

        With JctObj(JctIndex).JReliefValve
            Select Case .ValveType
                Case 2
                    PipeIndex = JctObj(JctIndex).PipeIndex(1)
                    Endpoint = FindPipeEndpoint(PipeIndex, JctIndex)
                    DP = PipeObj(PipeIndex).OutputPressureStag(Endpoint) - P_Exit(JctIndex)
                Case 1
                    If UpdatePressures And (JctObj(JctIndex).JReliefValve.LossType = 5 Or JctObj(JctIndex).JReliefValve.LossType = 8) Then
                        PipeIndex = JctObj(JctIndex).PipeIndex(1)
                        Endpoint = FindPipeEndpoint(PipeIndex, JctIndex)

                        PipeIndex2 = JctObj(JctIndex).PipeIndex(2)
                        Endpoint2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        DP = PipeObj(PipeIndex).OutputPressureStag(Endpoint) - PipeObj(PipeIndex2).OutputPressureStag(Endpoint2)
                    Else
                        DP = JctObj(JctIndex).JReliefValve.DPValve
                    End If

                Case 3

                    PipeIndex = JctObj(JctIndex).PipeIndex(1)
                    Endpoint = FindPipeEndpoint(PipeIndex, JctIndex)
                    DP = PipeObj(PipeIndex).OutputPressureStag(Endpoint) - P_Exit(JctIndex)


            End Select
        End With
        Return DP
    End Function
    ''' <summary>
    ''' Checks run in priority order: SpecialConditionSolver 2 forces open even if the state is
    ''' closed, 1 forces closed, then a closed state or a non-empty JctClosedBy closes it; anything
    ''' else is open.
    ''' </summary>
    Private Function ReliefValveJctIsOpen(ByRef JctIndex As Integer) As Boolean
        'Returns true if relief valve is open.
        ReliefValveJctIsOpen = True
        With JctObj(JctIndex)
            If .SpecialConditionSolver = 2 Then
                ReliefValveJctIsOpen = True
            ElseIf .SpecialConditionSolver = 1 Then
                ReliefValveJctIsOpen = False
            ElseIf .GetJctState = jctstatusEnum.jctstatusClosed Then
                ReliefValveJctIsOpen = False
            ElseIf Len(.JctClosedBy) > 0 Then
                'Closed as a result of downstream constant pressure junction.
                ReliefValveJctIsOpen = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Any junction that is not type 21 gets -1, so the comparisons against 2 and 3 in DP_Jct are
    ''' false for them.
    ''' </summary>
    Public Function ReliefValveType(ByRef JctIndex As Integer) As Integer
        'Returns a code for the type of relief valve.
        'Returns -1 if not a relieve valve.

        ReliefValveType = -1
        With JctObj(JctIndex)
            If .JctType = 21 Then
                ReliefValveType = .JReliefValve.ValveType
            End If
        End With
    End Function


    Private Function DP_PipeFriction(ByRef PipeIndex As Integer) As Single

    End Function

    Friend Function DP_PipeHydro(ByRef PipeIndex As Integer) As Single

    End Function

    Friend Function DP_PipeTotal(ByRef PipeIndex As Integer) As Single

    End Function

    ''' <summary>
    ''' Stagnation pressure minus the valve's set pressure; 120 and a set pressure of 100 give 20.
    ''' </summary>
    Private Function DP_PRV(ByRef jct As Integer) As Single
        'Return value for the joint constant associated with AFCV control.
        DP_PRV = (JctObj(jct).OutputPressureStag - JctObj(jct).JControlValve.PrSet)
    End Function

    ''' <summary>
    ''' Uses the leg's other junction. In the normal state DP = PrSet - other pressure + dPAddLeg -
    ''' RLeg * |FlowLeg|^2; PrSet 100, other 80, dPAddLeg 5, RLeg 2, flow 3 give 100 - 80 + 5 - 18 =
    ''' 7. The low-inlet-pressure override uses OverrideControlSolver in place of PrSet; any other
    ''' override state returns 0.
    ''' </summary>
    Public Function DP_PSV(ByRef jct As Integer, ByRef Leg As Integer) As Single
        Dim SecondJct As Integer
        With SolverLegObj(Leg)
            'Need to find SecondJct from leg index.
            SecondJct = .GetOtherJctIndex(jct)
            If JctObj(jct).JControlValve.OverrideState = cvoverrideStateEnum.cvoverrideStateNormal Then
                DP_PSV = JctObj(jct).JControlValve.PrSet - JctObj(SecondJct).OutputPressureStag + .dPAddLeg - .RLeg * Math.Abs(.FlowLeg) ^ 2
            ElseIf JctObj(jct).JControlValve.OverrideFunction = cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure Then
                DP_PSV = JctObj(jct).JControlValve.OverrideControlSolver - JctObj(SecondJct).OutputPressureStag + .dPAddLeg - .RLeg * Math.Abs(.FlowLeg) ^ 2
            Else
                DP_PSV = 0
            End If
        End With
    End Function


    ''' <summary>
    ''' Releases the shared solver arrays and legs, then clears each junction's and pipe's output.
    ''' SpecialConditionSolver is reset from SpecialCondition so solver-time overrides, such as
    ''' those ReliefValveJctIsOpen reads, start again from the input values.
    ''' </summary>
    Public Sub EraseSolverArrays()
        History = Nothing
        JctConstant = Nothing
        JctIndexFromRow = Nothing
        JctNumOfEqn = Nothing
        JctTagArray = Nothing
        KLJ_DownJctFlowNegative = Nothing
        KLJ_DownJctFlowPositive = Nothing
        KLJ_UpJctFlowPositive = Nothing
        KLJ_UpJctFlowNegative = Nothing
        PipeIndexFromRow = Nothing
        PipeTagArray = Nothing
        FlowAtEqnJct = Nothing
        P_Exit = Nothing
        SpecialValveChange = Nothing
        JctFluidSource = Nothing
        DT_In = Nothing
        DT_Out = Nothing
        ClearSolverLegObjs()

        Dim i As Integer
        Dim j As Integer
        For i = 1 To MaxJctIndex
            JctObj(i).ClearTransientMessages()
            JctObj(i).ClearOutput()
            JctObj(i).SpecialConditionSolver = JctObj(i).SpecialCondition
        Next i

        For j = 1 To MaxPipeIndex
            PipeObj(j).ClearOutput()
            PipeObj(j).SpecialConditionSolver = PipeObj(j).SpecialCondition
        Next j
        ' Optimization parameters are erased only when automated sizing is used anywhere.
        If IsAutomatedSizingUsedAny() Then
            EraseOptParameters()
        End If
        LastDisplayTime = 0
    End Sub

End Module
