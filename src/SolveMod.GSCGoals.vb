' Builds the GSC goals output table. Each applied goal from GSCManager becomes one tab-separated
' text row, which is pasted into FORMOutput.GRD_GSCGoals. Columns that no goal needs are then
' dropped, and the header row is written to match the columns that remain. With SetupOutput true,
' the grid is also placed in a new "GSC Goals" tab page on FORMOutput.TAB_GeneralOutput; with it
' false, grid redraw is suspended during the refill and switched back on at the end. Grid row 0 is
' the header, row N holds the Nth applied goal, and RowData gives back that goal's number in
' GSCManager.
Option Compare Text
Option Strict Off
Option Explicit On

Imports DevExpress.XtraCharts
Imports System.Math

Partial Module SolveMod

#Region "Global Variables"


    ''' <summary>
    ''' Both parameters are ByRef, so when steady analysis forces TimeStep to -1, the caller sees
    ''' that change. A non-negative TimeStep marks a transient display; the default -1 means steady
    ''' or current values.
    ''' </summary>
    Private Sub DispGenGSCGoals(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        'This subroutine displays the General GSC goals.

        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Exit Sub

        Dim j As Integer
        Dim JFrom As Integer
        Dim JTo As Integer
        Dim GoalIndex As Integer
        ' One tab-separated row of text per applied goal, indexed from 1 to match the grid rows;
        ' element 0 stays unused because grid row 0 is the header.
        Dim GoalString() As String
        Dim ObjString As String
        Dim ColString As String
        Dim pIndex As Integer
        Dim jIndex As Integer
        Dim ObjIndex As Integer
        Dim GoalOutputRowIndex As Integer
        Dim Typ As Integer
        Dim SpecialFlags As Double
        Dim Unit As String
        Dim RowUsed As Integer
        ' Starts as the full width of 12 columns; later it is reused as a plain column cursor,
        ' both for flagging columns and for writing the headers.
        Dim ColUsed As Integer
        ' Set while the rows are built; these two flags decide which optional columns survive and
        ' which header set is written.
        Dim haveDifferential As Boolean
        Dim haveGrpMaxMin As Boolean
        ' Index into MSOutputTransFile for the current scenario; it stays 0 if no output scenario
        ' entry matches.
        Dim TransIndex As Integer
        Dim IsTransient As Boolean
        Dim AppliedGoalCount As Integer
        Dim ActualSpeedVal As Double
        Dim TAB_GSCOuputPage As C1.Win.C1Command.C1DockingTabPage

        ' For a transient step, find the transient output file that belongs to the current
        ' scenario by scanning the output scenario list; the first match wins.
        If TimeStep >= 0 Then
            IsTransient = True
            ' Transient output use TimeStep
            For j = 1 To MSOutputNumScenarios
                If MSOutputScenarioIndex(j) = ScenarioMgr.CurrentNumber Then
                    TransIndex = MSOutputTransFileIndex(j)
                    Exit For
                End If
            Next
        Else
            IsTransient = False
        End If

        ' Steady analysis clears any passed step, so the title cell later shows just "Goal" rather
        ' than a time.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            TimeStep = -1
        ElseIf TimeStep = -1 And IsTransient = True Then
            TimeStep = FORMOutput.CurrentStep
        End If

        haveDifferential = False
        haveGrpMaxMin = False
        ' One grid row per applied goal plus the header row; for example, 3 applied goals give 4
        ' rows.
        AppliedGoalCount = GSCManager.NumAppliedGoals(False) + 1
        ' The full layout is 12 columns: goal number, goal type, object type, object #1 ID and
        ' location, object #2 ID and location, parameter, user value, actual value, units, and the
        ' object used by a group max/min goal.
        ColUsed = 12

        With FORMOutput.GRD_GSCGoals
            ' On first setup the grid is hidden while it is built; on a refresh, redraw is
            ' switched off and is switched back on either before the early exit or at the end of
            ' this routine.
            If SetupOutput = True Then
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
                .Visible = False
            Else
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone
            End If
            .Rows = AppliedGoalCount
            ' With no applied goals, the grid keeps only its header row and is shrunk and
            ' disabled. The routine then stops before any tab page is created or any text is
            ' written.
            If AppliedGoalCount = 1 Then
                .Height = 15
                .Enabled = False
                If SetupOutput = False Then .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
                Exit Sub
            Else
                If GSCManager.NumAppliedGoals(False) > 0 Then
                    ' GoalString is 0-based, so sizing it to the applied-goal count gives slots 1
                    ' to count, one for each data row.
                    ReDim GoalString(GSCManager.NumAppliedGoals(False))
                End If
                .Cols = ColUsed
                .Dock = DockStyle.Fill
                .InitAFTGrid(FORMOutput.Name, True)
                .Enabled = True
            End If
        End With

        ' Only on setup: the grid is reparented into a newly created tab page with a localized
        ' caption and the tag "GSC Goals", and that page is added to the general output tabs.
        If SetupOutput Then
            With FORMOutput.TAB_GeneralOutput
                .Visible = False
                TAB_GSCOuputPage = New C1.Win.C1Command.C1DockingTabPage
                With TAB_GSCOuputPage
                    .Name = "GSC_Goals"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "GSC Goals", "", "", "", "")
                    .Tag = "GSC Goals"
                    .Controls.Add(FORMOutput.GRD_GSCGoals)
                    .BackColor = System.Drawing.SystemColors.Control
                End With
                .TabPages.Add(TAB_GSCOuputPage)
            End With
        End If

        If GSCManager.NumAppliedGoals(False) > 0 Then
            GoalOutputRowIndex = 0
            ' Walks every goal, but only applied ones consume a row. GoalOutputRowIndex counts
            ' applied goals while GoalIndex stays the goal's number; for example, if goals 1 and 3
            ' are applied, rows 1 and 2 hold goals 1 and 3.
            For GoalIndex = 1 To GSCManager.NumGoals
                With GSCManager.GoalObj(GoalIndex)
                    If .Apply Then
                        GoalOutputRowIndex = GoalOutputRowIndex + 1
                        ' Column 0 holds the goal number in GSCManager, not the row number.
                        GoalString(GoalOutputRowIndex) = ToSTR(GoalIndex)
                        'list fix and maximum number change
                        If .Differential Then
                            haveDifferential = True

                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Differential", "", "", "", "")
                        ElseIf .ObjectType >= 0 Then
                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Point", "", "", "", "")
                        Else
                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Group", "", "", "", "")
                        End If

                        ' Columns 2 to 6 depend on ObjectType: -2 is group max/min, -1 is group
                        ' sum, 0 is a pipe, and a positive value is a junction type. Each branch
                        ' appends five cells so the later columns line up, but a location value
                        ' outside 0 to 2 appends no location cell.
                        Select Case .ObjectType
                            Case -2
                                ' Group goals show the group tag as their ID. Their location cell
                                ' and both object #2 cells are filled with the special-output
                                ' text.
                                haveGrpMaxMin = True
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Group Max/Min", "", "", "", "")
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & .Object1Tag
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                            Case -1
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Group Sum", "", "", "", "")
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & .Object1Tag
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                            Case 0
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")

                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab
                                ' The ID cell is opened with a tab first, so it is present but
                                ' empty when the pipe tag does not resolve to a positive index.
                                pIndex = PipeIndexFromTag(.Object1Tag)
                                If pIndex > 0 Then
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & PipeObj(pIndex).NumberAndName(True, 2, False)
                                End If

                                ' Location 0 gets the special-output text in place of Inlet or
                                ' Outlet.
                                Select Case .Object1Location
                                    Case 0
                                        'Status
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))

                                    Case 1
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "")

                                    Case 2
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "")

                                End Select

                                ' Non-differential goals fill the object #2 ID and location cells
                                ' with special-output text; differential goals show the second
                                ' pipe and its location instead.
                                If .Differential = False Then
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                Else
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab
                                    pIndex = PipeIndexFromTag(.Object2Tag)
                                    If pIndex > 0 Then
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & PipeObj(pIndex).NumberAndName(True, 2, False)
                                    End If

                                    Select Case .Object2Location
                                        Case 0
                                            'Status
                                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))

                                        Case 1
                                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "")

                                        Case 2
                                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "")
                                    End Select
                                End If
                            Case Is > 0
                                ' Junction goals pass ObjectType itself as the junction type when
                                ' looking up the localized type name, then resolve Object1Tag to a
                                ' junction for the ID cell.
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(.ObjectType), "", "", "", "")
                                ' Jct index

                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab
                                jIndex = JctIndexFromTag(.Object1Tag)
                                If jIndex > 0 Then
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & JctObj(jIndex).NumberAndName(True, 2, False)
                                End If

                                ' Same location rule as for pipes: 0 shows the special-output
                                ' text, 1 shows Inlet and 2 shows Outlet.
                                Select Case .Object1Location
                                    Case 0
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))

                                    Case 1
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "")

                                    Case 2
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "")
                                End Select

                                ' For differential junction goals, the second junction and its
                                ' location fill columns 5 and 6; otherwise both cells get
                                ' special-output text.
                                If .Differential = False Then
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                                Else
                                    GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab
                                    jIndex = JctIndexFromTag(.Object2Tag)
                                    If jIndex > 0 Then
                                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & JctObj(jIndex).NumberAndName(True, 2, False)
                                    End If

                                    Select Case .Object2Location
                                        Case 0
                                            'Status
                                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))

                                        Case 1
                                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "")

                                        Case 2
                                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "")
                                    End Select
                                End If
                        End Select

                        ' Column 7 is the parameter name. For group max/min goals, the junction
                        ' type stored in GroupMaxMinJctType replaces the negative ObjectType when
                        ' the parameter text is looked up.
                        If .ObjectType = -2 Then
                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetGSCGoalText(.GroupMaxMinJctType, .ParameterType), "", "", "", "")
                        Else
                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetGSCGoalText(.ObjectType, .ParameterType), "", "", "", "")
                        End If

                        ' Column 8 is the user's goal value.
                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & ToSTR(.GoalValue)
                        ' Column 9 is the actual value. Transient output reads the goal's value at
                        ' TimeStep from the scenario's transient file, passing the goal's units;
                        ' otherwise the stored GoalActualUser is used.
                        If IsTransient Then
                            ActualSpeedVal = MSOutputTransFile(TransIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeGoal, GoalIndex, 1, 0, TimeStep, .GoalValueUnits, False, 0)
                        Else
                            ActualSpeedVal = .GoalActualUser
                        End If
                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & FormattedNumber( _
                        ActualSpeedVal, ActualSpeedVal, ActualSpeedVal, -1)

                        ' Column 10 holds the units of the goal value.
                        GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & .GoalValueUnits

                        ' Column 11: for group max/min goals, this is the pipe (when the junction
                        ' type is 0) or the junction found at MaxMinObjIndex. All other goals get
                        ' the special-output text.
                        If .ObjectType = -2 Then
                            If .GroupMaxMinJctType = 0 Then
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & PipeObj(.MaxMinObjIndex).NumberAndName(True, 2, False)
                            Else
                                GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & JctObj(.MaxMinObjIndex).NumberAndName(True, 2, False)
                            End If
                        Else
                            GoalString(GoalOutputRowIndex) = GoalString(GoalOutputRowIndex) & vbTab & GetSpecialOutputText(COMMON.GetSpecialOutputFlags(3, False))
                        End If
                        ' RowData maps the grid row back to the goal's number in GSCManager; the
                        ' two differ whenever a goal that is not applied is skipped.
                        FORMOutput.GRD_GSCGoals.RowData(GoalOutputRowIndex) = GoalIndex
                    End If
                End With
            Next
        End If
        ' Clears any error state left in the Err object before the grid is filled.
        Err.Clear()

        With FORMOutput.GRD_GSCGoals
            'put in the data
            For GoalOutputRowIndex = 1 To AppliedGoalCount - 1
                .Row = GoalOutputRowIndex
                .RowSel = GoalOutputRowIndex
                .Col = 0
                .ColSel = ColUsed - 1
                .Clip = GoalString(GoalOutputRowIndex)
            Next

            ' All 12 columns stay only when both differential and group max/min goals are present;
            ' otherwise the unneeded optional columns are flagged for removal.
            If haveDifferential = True And haveGrpMaxMin = True Then
                'do nothing
            Else
                With FORMOutput.GRD_GSCGoals
                    ' Marks all 12 columns with ColData 1, then clears the flags of the columns
                    ' that are not needed.
                    For ColUsed = 0 To 11
                        .ColData(ColUsed) = 1
                    Next
                End With

                ' Without differential goals, the object #2 ID and location columns (5 and 6) are
                ' flagged 0.
                If haveDifferential = False Then
                    .ColData(5) = 0
                    .ColData(6) = 0
                    ColUsed = ColUsed - 2
                End If

                ' Without group max/min goals, column 11 (the object used for a group goal) is
                ' flagged 0.
                If haveGrpMaxMin = False Then
                    .ColData(11) = 0
                    ColUsed = ColUsed - 1
                End If

                'shift left
                Call RemoveUnusedColumns(FORMOutput.GRD_GSCGoals, 0)
            End If

            'add the titles
            GoalOutputRowIndex = 0
            ' Headers are written against the columns left after removal. For example, no
            ' differential goals but some group max/min goals give 10 columns, with Parameter at 5
            ' and Object Used at 9; differential goals without group max/min give 11 columns, with
            ' Units last at 10.
            ColUsed = 0

            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
            ColUsed = 1
            .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Goal", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type", "", "", "", "")
            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


            ColUsed = 2
            .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Type", "", "", "", "")
            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            ' Without differential goals, columns 3 and 4 describe the single object; with them,
            ' columns 3 to 6 label object #1 and object #2 separately.
            If haveDifferential = False Then
                ColUsed = 3
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object ID", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                ColUsed = 4
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Location", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            Else
                'past this subroutine there is no special case for differential goals but still need to set the title
                ColUsed = 3
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "#1 ID", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                ColUsed = 4
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object #1", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Location", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                ColUsed = 5
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "#2 ID", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


                ColUsed = 6
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object #2", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Location", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            End If

            'move to case after object location
            ColUsed = ColUsed + 1
            ' ColUsed now points at the last location column (4 or 6), so each remaining header
            ' steps one column to the right of it.
            .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter", "", "", "", "")
            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


            ColUsed = ColUsed + 1
            .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "User Goal", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Value", "", "", "", "")
            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


            ColUsed = ColUsed + 1
            .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Actual Goal", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Value", "", "", "", "")
            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


            ColUsed = ColUsed + 1
            .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Units", "", "", "", "")
            Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)


            ' The "object used" header is written only when that column survived removal.
            If haveGrpMaxMin = True Then
                ColUsed = ColUsed + 1
                .TextMatrix(GoalOutputRowIndex, ColUsed) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object Used", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "for Group Goal", "", "", "", "")
                Call SetGridColAlignment(FORMOutput.GRD_GSCGoals, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColUsed, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
            End If

            ' Sizes the columns to the header and cell text just written.
            For ColUsed = 1 To .Cols - 1
                .AutoSizeCols()
            Next
            .Row = 0
            .Col = 0
            ' The title cell at row 0, column 0 reads "Goal" for steady output. For a transient
            ' step it holds a leading blank line, the step's time text and "Goal" on separate
            ' lines; TempString starts as Nothing, which concatenation treats as empty.
            If TimeStep < 0 Then
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Goal", "", "", "", "")
            Else
                Dim TempString As String
                TempString = TempString & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                TempString = TempString & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Goal", "", "", "", "")
                .Text = TempString
            End If

            For RowUsed = 1 To AppliedGoalCount - 1
                .Row = RowUsed
            Next

            ' Sizes the goal-number column after its title is set, then clears the selection and
            ' scrolls to the first data row and column.
            .AutoSizeCol(0)
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
        End With

        ' Turns redraw back on for the refresh path, where it was switched off at the start; the
        ' setup path never switched it off.
        If SetupOutput = False Then FORMOutput.GRD_GSCGoals.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect


    End Sub

#End Region
End Module
