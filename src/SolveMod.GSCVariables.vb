' Fills a grid of applied GSC variables, one row per variable, showing its number, object type,
' object, parameter, value and units. It creates the grid's output tab on first setup. Values come
' from the variable objects, or, when a time step is given, from the transient output file of the
' current scenario at that step. The grid is sized from the applied-variable count, each row is
' built as a tab-separated string and clipped in, and then headers, alignment and column widths
' are set. On a refresh call (SetupOutput False), redraw is held off until the end.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module SolveMod

    ''' <summary>
    ''' SetupOutput True also builds the tab and the header row, and False only reloads the data
    ''' rows. TimeStep -1 means no time step, and because it is ByRef a caller's variable can come
    ''' back changed, for example forced to -1 in steady analysis.
    ''' </summary>
    Public Sub DispGenGSCVariables(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        Dim StrArray() As String
        Dim NumDataSeries As Integer
        Dim HasMSOutput As Boolean
        Dim TempStr1 As String
        Dim Col As Integer
        Dim GridRow As Integer
        Dim GridCol As Integer
        Dim MaxCells As Integer
        Dim j As Integer
        Dim TempSingle As Double
        Dim TmpTransFileIndex As Integer

        ' Does nothing unless GSC access is set to use.
        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Exit Sub

        'Check to see if we have Multiple output for this Scenario and set Extra
        If TimeStep >= 0 Then
            ' Any non-negative time step turns on reading from the transient output, and the loop
            ' takes the first output scenario entry matching the current scenario.
            HasMSOutput = True
            For j = 1 To MSOutputNumScenarios
                If MSOutputScenarioIndex(j) = ScenarioMgr.CurrentNumber Then
                    TmpTransFileIndex = MSOutputTransFileIndex(j)
                    Exit For
                End If
            Next j
        Else
            HasMSOutput = False
        End If

        ' Steady analysis ignores any time step, so values come from the output file with step -1
        ' and the corner header shows only "Variable".
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            TimeStep = -1
        ElseIf TimeStep = -1 And HasMSOutput Then
            TimeStep = FORMOutput.CurrentStep
        End If

        ' One extra row for header row 0; for example, 3 applied variables give 4 rows, with data
        ' in rows 1 to 3.
        NumDataSeries = GSCManager.NumAppliedVariables(False) + 1
        MaxCells = 6
        With FORMOutput.GRD_GSCVariables
            If SetupOutput Then
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
                .Visible = False
            Else
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone
            End If
            .Rows = NumDataSeries
            ' With no applied variables only the header row remains, so the grid is shrunk and
            ' disabled, and redraw is restored here because the end of the method is not reached.
            If NumDataSeries = 1 Then
                .Height = 15
                .Enabled = False
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
                Exit Sub
            End If
            If GSCManager.NumAppliedVariables(False) > 0 Then
                ' Indexed 1 to N so that each element matches its grid row; element 0 stays
                ' unused.
                ReDim StrArray(GSCManager.NumAppliedVariables(False))
            End If
            ' Six columns: variable number, object type, object, parameter, value and units.
            .Cols = MaxCells
            .Dock = System.Windows.Forms.DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)
            .Enabled = True
        End With

        If SetupOutput Then
            '** Now create a new tab **
            With FORMOutput.TAB_GeneralOutput
                .Visible = False
                ' The new page takes the grid into its own controls, so the grid is shown inside
                ' this tab.
                Dim newTab As C1.Win.C1Command.C1DockingTabPage = New C1.Win.C1Command.C1DockingTabPage
                With newTab
                    .Name = "GSC_Variables"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "GSC Variables", "", "", "", "")
                    .Tag = "GSC Variables"
                    .Controls.Add(FORMOutput.GRD_GSCVariables)
                    .BackColor = System.Drawing.SystemColors.Control
                End With
                .TabPages.Add(newTab)
            End With
        End If

        ' Load String Array
        If GSCManager.NumAppliedVariables(False) > 0 Then
            Col = 0
            ' Col counts only applied variables, so rows are packed; for example, if only
            ' variables 2 and 4 apply, rows 1 and 2 hold them, and RowData keeps each row's
            ' variable index.
            For GridRow = 1 To GSCManager.NumVariables
                With GSCManager.VariableObj(GridRow)
                    If .Apply Then
                        Col = Col + 1
                        StrArray(Col) = CommonStrings.ToSTR(GridRow)
                        ' A positive object type marks a junction, with its type text looked up by
                        ' that number; otherwise the object is a pipe.
                        If .ObjectType > 0 Then
                            StrArray(Col) = StrArray(Col) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(.ObjectType), "", "", "", "")
                            StrArray(Col) = StrArray(Col) & vbTab & JctObj(.ObjectIndex).NumberAndName(True, 2, True)
                        Else
                            StrArray(Col) = StrArray(Col) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")
                            StrArray(Col) = StrArray(Col) & vbTab & PipeObj(.ObjectIndex).NumberAndName(True, 2, True)
                        End If
                        StrArray(Col) = StrArray(Col) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, Optimization.GetGSCVarText(.ObjectType, .ParameterType), "", "", "", "")
                        ' The value is read from the transient file for this variable at TimeStep,
                        ' in the variable's user units.
                        If HasMSOutput Then
                            'Calculate nice values
                            TempSingle = MSOutputTransFile(TmpTransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeVariable, GridRow, 1, 0.0, TimeStep, CStr(.VariableUserUnits), False, 0)
                        Else
                            TempSingle = .VariableValueUser
                        End If

                        StrArray(Col) = StrArray(Col) & vbTab & FormattedNumber(TempSingle, TempSingle, TempSingle, -1)

                        StrArray(Col) = StrArray(Col) & vbTab
                        TempStr1 = .VariableUserUnits
                        ' Blank or missing units are replaced by the special output text.
                        If CommonStrings.UnitsExist(TempStr1) Then
                            StrArray(Col) = StrArray(Col) & TempStr1
                        Else
                            StrArray(Col) = StrArray(Col) & GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                        End If
                        FORMOutput.GRD_GSCVariables.RowData(Col) = GridRow
                    End If
                End With
            Next GridRow
        End If

        ' Clears any pending error state before the grid is filled.
        Err.Clear()

        With FORMOutput.GRD_GSCVariables
            ' Setting Clip over columns 0 to 5 of one row splits the string at its tabs, one piece
            ' per column.
            For GridCol = 1 To NumDataSeries - 1
                .InitCellDataStructForRow(GridCol)
                .Row = GridCol
                .RowSel = GridCol
                .Col = 0
                .ColSel = MaxCells - 1
                .Clip = StrArray(GridCol)
            Next GridCol

            If SetupOutput Then
                'Initialize Grid
                GridCol = 0
                Col = 0
                CommonControls.SetGridColAlignment(FORMOutput.GRD_GSCVariables, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                Col = 1
                .TextMatrix(GridCol, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type", "", "", "", "")
                CommonControls.SetGridColAlignment(FORMOutput.GRD_GSCVariables, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Col = 2
                .TextMatrix(GridCol, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "")
                CommonControls.SetGridColAlignment(FORMOutput.GRD_GSCVariables, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Col = 3
                .TextMatrix(GridCol, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter", "", "", "", "")
                CommonControls.SetGridColAlignment(FORMOutput.GRD_GSCVariables, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Col = 4
                .TextMatrix(GridCol, Col) = "Value"
                CommonControls.SetGridColAlignment(FORMOutput.GRD_GSCVariables, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Col = 5
                .TextMatrix(GridCol, Col) = "Units"
                CommonControls.SetGridColAlignment(FORMOutput.GRD_GSCVariables, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            End If

            ' Widths follow the text just loaded, so they adjust on every refresh.
            For Col = 1 To .Cols - 1
                .AutoSizeCols()
            Next Col

            .Row = 0
            .Col = 0
            ' When a time step is in effect, the corner cell stacks the time above "Variable".
            If TimeStep < 0 Then
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Variable", "", "", "", "")
            Else
                TempStr1 = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "") & ":"
                TempStr1 = TempStr1 & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                TempStr1 = TempStr1 & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Variable", "", "", "", "")
                .Text = TempStr1
            End If

            For GridRow = 1 To NumDataSeries - 1
                .Row = GridRow
            Next GridRow
            ' Sized after the corner text is set, so the multi-line time label fits.
            .AutoSizeCol(0)

            ' Clears the current cell and scrolls back to the first data row and column.
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
        End With

        ' Restores drawing that was held off at the start of a refresh call.
        If Not SetupOutput Then
            FORMOutput.GRD_GSCVariables.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
        End If

    End Sub

End Module
