' Builds parts of the general output from solved results. One part is a Junction Deltas grid tab
' that shows, for each junction delta, the difference of a parameter between two junction ends.
' Another adds list lines giving the network's highest and lowest static pressure, with the pipe
' and end where each occurs. A third has every pipe recompute its orientation. The grid routine
' reads NumJctDeltas and the JctDeltas array and temporarily caps the shared OutputData.Digits,
' restoring it before returning. Option Compare Text makes string comparisons in this file
' case-insensitive.
Option Compare Text

Partial Module SolveMod
    ''' <summary>
    ''' Fills summary grid 9 with one row per junction delta, built as a tab-separated string and
    ''' written across the row in one step, then docks that grid in a new tab of the general output.
    ''' </summary>
    Private Sub DispGenJctDeltas()

        ' With no deltas, no tab page is created at all.
        If NumJctDeltas = 0 Then Exit Sub

        Dim i, save_digits As Integer
        ' Digits is shared output state, so the original is kept and put back at the end; values
        ' here show at most 5 digits.
        save_digits = OutputData.Digits
        If OutputData.Digits > 5 Then OutputData.Digits = 5

        Dim unknown As String
        unknown = GetSpecialOutputTextNA()
        Dim DirectionText As String

        ' The tab page only hosts the existing summary grid, which fills the page.
        With FORMOutput.TAB_GeneralOutput
            Dim con As New C1.Win.C1Command.C1DockingTabPage()
            With con
                .Name = "Junction_Deltas"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Junction Deltas")
                .Tag = FORMOutput.GridTagSummary(9)
                .Controls.Add(FORMOutput.GRDLST_Summary(9))
                .BackColor = System.Drawing.SystemColors.Control
            End With
            FORMOutput.GRDLST_Summary(9).Dock = DockStyle.Fill
            .TabPages.Add(con)
        End With
        Dim summary As OutputForm.SummaryGrid = FORMOutput.GRDLST_Summary(9)
        With summary
            .Clear()
            .Tag = "Junction Deltas"
            .Cols = 5
            ' Row 0 holds the headers, so row i holds delta i.
            .Rows = NumJctDeltas + 1
            .InitAFTGrid(FORMOutput.Name, True)
            .Row = 0
            .Col = 0
            ' Headers are written by moving the current cell; each caption is two lines joined by
            ' vbCrLf.
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type")
            ' Headers are centred, the value column (3) is right-aligned, the units column (4) is
            ' left-aligned and the rest are centred.
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridJctDelta), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, .Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            .Col = 1
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "From") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridJctDelta), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, .Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            .Col = 2
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "To") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridJctDelta), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, .Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            .Col = 3
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Value")
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridJctDelta), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, .Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            .Col = 4
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Units")
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridJctDelta), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, .Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
        End With

        Dim grid As Integer = 0
        Dim jctindex As Integer
        Dim bullet As String
        Dim val2 As Single
        Dim val5 As Single
        'Looks for a junction value data point.
        For i = 1 To NumJctDeltas
            'Find the value of the parameter entered into the junction delta. If input has changed to=from, then this will be the value input at the from junction.
            val2 = GetJctDeltaValue(i, JctDeltas(i).UpJct)
            'Find the value of the parameter at the other junction.
            val5 = GetJctDeltaValue(i, JctDeltas(i).DownJct)

            'Is there a value at both junctions?
            If val2 > GetSpecialOutputFlags(0, True) And val5 > GetSpecialOutputFlags(0, True) Then
                'Compute the difference of the two values.
                val2 = val2 - val5

                ' Both values passed the no-data test, so val2 now holds up minus down; for
                ' example 50 at the up end and 30 at the down end shows 20.
                bullet = GetDeltaSymbol(JctDeltas(i).DeltaType)
                ' The sign of the stored junction tag picks the end: +12 names junction 12 as
                ' inlet and -12 names it as outlet, and the absolute value finds the junction.
                jctindex = JctIndexFromTag(Math.Abs(JctDeltas(i).UpJct))
                If JctDeltas(i).UpJct > 0 Then
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")"
                Else
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                End If
                bullet = bullet & vbTab & JctObj(jctindex).NumberAndName(False, 1, False) & DirectionText

                jctindex = JctIndexFromTag(Math.Abs(JctDeltas(i).DownJct))
                If JctDeltas(i).DownJct > 0 Then
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")"
                Else
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                End If
                bullet = bullet & vbTab & JctObj(jctindex).NumberAndName(False, 1, False) & DirectionText

                ' The value is passed three times, so its magnitude alone sets the formatting,
                ' using the capped digit count.
                bullet = bullet & vbTab & FormattedNumber(CDbl(val2), CDbl(val2), CDbl(val2), OutputData.Digits)
                bullet = bullet & vbTab & JctDeltas(i).JctDeltaUnits
            Else 'There is at least one no data point.
                ' At least one end has no data, so the row keeps the same five-field layout but
                ' shows the not-available text instead of a number.
                bullet = GetDeltaSymbol(JctDeltas(i).DeltaType)
                jctindex = JctIndexFromTag(Math.Abs(JctDeltas(i).UpJct))
                If JctDeltas(i).UpJct > 0 Then
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")"
                Else
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                End If
                bullet = bullet & vbTab & JctObj(jctindex).NumberAndName(False, 1, False) & DirectionText

                jctindex = JctIndexFromTag(Math.Abs(JctDeltas(i).DownJct))
                If JctDeltas(i).DownJct > 0 Then
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")"
                Else
                    DirectionText = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                End If
                bullet = bullet & vbTab & JctObj(jctindex).NumberAndName(False, 1, False) & DirectionText

                bullet = bullet & vbTab & unknown
                bullet = bullet & vbTab & JctDeltas(i).JctDeltaUnits
            End If

            With FORMOutput.GRDLST_Summary(9)
                ' grid counts up with i, so each delta lands on its own row starting at 1.
                grid = grid + 1
                .RowSel = grid
                .Row = grid
                .Col = 0
                .ColSel = .Cols - 1
                ' Assigning Clip to the selection spanning columns 0 to Cols-1 splits the
                ' tab-separated text into the five cells: symbol, from junction, to junction,
                ' value, units.
                .Clip = bullet
            End With
        Next i

        With FORMOutput.GRDLST_Summary(9)
            .AutoSizeCols()
            ' Setting Row and Col to -1 leaves no cell selected, and the view is scrolled back to
            ' the start.
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
        End With

        ' Restores the digit count capped at the start.
        OutputData.Digits = save_digits
    End Sub

    Private Sub DispGenJetPump()
    End Sub

    ''' <summary>
    ''' Scans every pipe's end and intermediate pressures for the network maximum and minimum,
    ''' tracking the pipe number and a location code (1 inlet, 2 outlet, 3 intermediate) for each,
    ''' then lists them for steady-state runs.
    ''' </summary>
    Private Sub DispGenPress()
        Dim junkpt1loc, junkpt1pipe As Integer
        Dim junkpt1 As Double
        Dim junkptloc, junkpipe As Integer
        Dim junkpt As Double
        Dim junkpt5, val5, val3, val2 As Single
        Dim allsegs As Boolean
        Dim ii As Integer
        Dim post(3) As String
        Dim line6 As String

        ' Blank list line separating this block from earlier output.
        FORMOutput.LST_GeneralOutput.Items.Add("")
        ' post is indexed by the location code, so index 0 is never used.
        post(1) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet")
        post(2) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet")
        post(3) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Intermediate Elevation")

        'Find the maximum and minimum pressures in the network and display them if this is a steady state run
        junkpt = 1.0E+30
        ' Starting at minus/plus 1e30 lets the first valid value become both the maximum and the
        ' minimum.
        junkpt1 = -junkpt
        For ii = 1 To MaxPipeIndex
            ' Intermediate values are read only for pipes split into more than one segment; val5
            ' competes for the maximum and val3 for the minimum.
            If PipeObj(ii).NumLengthSegments > 1 Then
                allsegs = True
                val3 = MaxMinPipePress(ii, 6, False, False)
                val5 = MaxMinPipePress(ii, 5, False, False)
            Else
                allsegs = False
            End If
            junkpt5 = MaxMinPipePress(ii, 1, False, False)
            ' Values at or below the special no-data flag are ignored, so a pipe without results
            ' cannot set either extreme.
            If junkpt5 > GetSpecialOutputFlags(0, True) Then
                ' The comparisons are strict, so on a tie the earlier pipe or end keeps the
                ' record.
                If junkpt5 > junkpt1 Then
                    junkpt1 = junkpt5
                    junkpt1pipe = PipeObj(ii).Number
                    junkpt1loc = 1
                End If
                If junkpt5 < junkpt Then
                    junkpt = junkpt5
                    junkpipe = PipeObj(ii).Number
                    junkptloc = 1
                End If
            End If
            val2 = MaxMinPipePress(ii, 2, False, False)
            If val2 > GetSpecialOutputFlags(0, True) Then
                If val2 > junkpt1 Then
                    junkpt1 = val2
                    junkpt1pipe = PipeObj(ii).Number
                    junkpt1loc = 2
                End If
                If val2 < junkpt Then
                    junkpt = val2
                    junkpipe = PipeObj(ii).Number
                    junkptloc = 2
                End If
            End If
            If allsegs Then
                ' An intermediate value nearly equal to the current extreme does not replace it,
                ' so an end label is kept when the intermediate point only repeats it.
                If NearRealNumbers(junkpt1, val5, 0.99999) = False Then
                    If val5 > junkpt1 Then
                        junkpt1 = val5
                        junkpt1pipe = PipeObj(ii).Number
                        junkpt1loc = 3
                    End If
                End If
                If NearRealNumbers(junkpt, val3, 0.99999) = False Then
                    If val3 < junkpt Then
                        junkpt = val3
                        junkpipe = PipeObj(ii).Number
                        junkptloc = 3
                    End If
                End If
            End If
        Next ii
        ' Both extremes are converted into the preferred pressure units just before display.
        junkpt1 = ConvertPressure(CSng(junkpt1), "", ParameterData.PreferredUnits(6), -1.0F)
        junkpt = ConvertPressure(CSng(junkpt), "", ParameterData.PreferredUnits(6), -1.0F)
        ' A location code above 0 shows that at least one valid pressure was found; otherwise the
        ' line is skipped.
        If junkpt1loc > 0 AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            ' The formatted value with units and the pipe number with its location label are
            ' passed as the two fill-ins of the translated sentence.
            line6 = LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Maximum Static Pressure is xxxx at Pipe yyyy", FormattedNumber(junkpt1, Math.Abs(junkpt1), Math.Abs(junkpt1), OutputData.Digits) & " " & Trim(ParameterData.PreferredUnits(6)), ToSTR(junkpt1pipe) & post(junkpt1loc))
            FORMOutput.LST_GeneralOutput.Items.Add(line6)
        End If
        If junkptloc > 0 AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            line6 = LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Minimum Static Pressure is xxxx at Pipe yyyy", FormattedNumber(junkpt, Math.Abs(junkpt), Math.Abs(junkpt), OutputData.Digits) & " " & Trim(ParameterData.PreferredUnits(6)), ToSTR(junkpipe) & post(junkptloc))
            FORMOutput.LST_GeneralOutput.Items.Add(line6)
        End If
    End Sub


    ''' <summary>
    ''' Asks each pipe, from index 1 to MaxPipeIndex, to set its own orientation.
    ''' </summary>
    Private Sub SetPipeOrientation()
        Dim i As Integer
        For i = 1 To MaxPipeIndex
            PipeObj(i).SetPipeOrientation()
        Next i
    End Sub
End Module
