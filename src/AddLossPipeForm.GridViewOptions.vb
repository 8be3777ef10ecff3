' Drives the fitting-and-loss form's area-change options and its seven parallel fitting grids:
' bends, valves, check valves, orifices, entrances/exits, others and flanges. The area-change
' option handlers rebuild the ratio combo through LoadACAreaRatio and try to keep the user's
' previous choice. Double-clicking a grid's image looks up the current row's loss item in
' COMPDATA.AddLossMgr and shows its literature text. Per-grid option handlers expand, collapse or
' collapse-to-used rows, and the favorites handlers re-run FilterGrid. The shared LoadFlag field
' makes guarded handlers do nothing during programmatic updates. Option Compare Text makes string
' comparisons in this file case-insensitive.
Option Compare Text

Imports System.math
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form
#Region "Initialize Form"

#Region "Area Changes"


    ''' <summary>
    ''' Acts only on a user-driven check: LoadFlag set during loading skips it, and the Checked test
    ''' ignores the event raised when this option is being cleared.
    ''' </summary>
    Private Sub OPT_AreaChangeType_Cont_to_PipeArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_AreaChangeType_Cont_to_PipeArea.CheckedChanged
        Dim StrSaveComboContent As String

        If LoadFlag Then Exit Sub
        If Not OPT_AreaChangeType_Cont_to_PipeArea.Checked Then Exit Sub

        ' The combo text is captured before LoadACAreaRatio repopulates the list, so the old
        ' choice can be searched for in the new list.
        StrSaveComboContent = CMB_AreaChangeAreaRatio.Text
        LoadACAreaRatio()

        ' A non-empty saved text is looked up in the rebuilt list. If it is absent (a negative
        ' index), the first entry is selected instead. With no saved text, no selection is forced
        ' and CurrentAC_K is called.
        If Len(StrSaveComboContent) > 0 Then
            CMB_AreaChangeAreaRatio.SelectedIndex = Find_ComboBox_ListIndex(CMB_AreaChangeAreaRatio, StrSaveComboContent, False, False)
            If CMB_AreaChangeAreaRatio.SelectedIndex < 0 Then CMB_AreaChangeAreaRatio.SelectedIndex = 0
        Else
            CurrentAC_K()
        End If
        ' ChangeImage receives a fixed pair of numbers for this option. The expansion handler
        ' below passes 3 where this one passes 2.
        ChangeImage(2, 0)
    End Sub

    ''' <summary>
    ''' Follows the same save, reload and restore sequence as the contraction handler, for the
    ''' expansion-to-larger-area option. Only the image argument differs.
    ''' </summary>
    Private Sub OPT_AreaChangeType_Exp_to_LargerArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_AreaChangeType_Exp_to_LargerArea.CheckedChanged
        Dim StrSaveComboContent As String

        If LoadFlag Then Exit Sub
        If Not OPT_AreaChangeType_Exp_to_LargerArea.Checked Then Exit Sub

        StrSaveComboContent = CMB_AreaChangeAreaRatio.Text
        LoadACAreaRatio()

        If Len(StrSaveComboContent) > 0 Then
            CMB_AreaChangeAreaRatio.SelectedIndex = Find_ComboBox_ListIndex(CMB_AreaChangeAreaRatio, StrSaveComboContent, False, False)
            If CMB_AreaChangeAreaRatio.SelectedIndex < 0 Then CMB_AreaChangeAreaRatio.SelectedIndex = 0
        Else
            CurrentAC_K()
        End If
        ChangeImage(3, 0)
    End Sub

    ''' <summary>
    ''' Picks a literature reference from the combination of direction (either contraction option or
    ''' either expansion option) and shape (abrupt or conical), then shows it in a message box. Both
    ''' conical cases resolve to the same reference. If neither shape option is checked, the text
    ''' stays empty and no box appears.
    ''' </summary>
    Private Sub IMG_Component_AreaChanges_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim StrDouleClickText As String

        StrDouleClickText = ""
        If (OPT_AreaChangeType_Cont_to_SmallArea.Checked Or OPT_AreaChangeType_Cont_to_PipeArea.Checked) And _
            OPT_Shape_Abrupt.Checked Then

            StrDouleClickText = LiteratureText(CAddLoss.addlossSourceEnum.addlossSourceIdelchik, "198")
        ElseIf (OPT_AreaChangeType_Exp_to_PipeArea.Checked Or OPT_AreaChangeType_Exp_to_LargerArea.Checked) And _
            OPT_Shape_Abrupt.Checked Then

            StrDouleClickText = LiteratureText(CAddLoss.addlossSourceEnum.addlossSourceIdelchik, "208")
        ElseIf (OPT_AreaChangeType_Cont_to_SmallArea.Checked Or OPT_AreaChangeType_Cont_to_PipeArea.Checked) And _
            OPT_Shape_Conical.Checked Then

            StrDouleClickText = LiteratureText(CAddLoss.addlossSourceEnum.addlossSourceCrane, "A-26")
        ElseIf (OPT_AreaChangeType_Exp_to_PipeArea.Checked Or OPT_AreaChangeType_Exp_to_LargerArea.Checked) And _
            OPT_Shape_Conical.Checked Then
            StrDouleClickText = LiteratureText(CAddLoss.addlossSourceEnum.addlossSourceCrane, "A-26")
        End If

        If Len(StrDouleClickText) > 0 Then
            MsgBox(StrDouleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Resolves the grid's current row to a loss item. RightX with a count of 1 takes the end of
    ''' the row's RowData, and CInteger turns that into an item index. Only a positive index is
    ''' looked up, so a row yielding zero or less shows nothing. The item's Source and Reference
    ''' feed LiteratureText, and an empty result suppresses the message box.
    ''' </summary>
    Private Sub IMG_Component_Bends_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_Bends.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_Bends.RowData(GRD_AddLoss_Bends.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same row-to-item lookup as the bends image, using the current row of the
    ''' check-valve grid.
    ''' </summary>
    Private Sub IMG_Component_CheckValves_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_CheckValves.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_CheckValves.RowData(GRD_AddLoss_CheckValves.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub


    ''' <summary>
    ''' Performs the same lookup for the entrance/exit grid. Its current row decides which item's
    ''' literature text appears.
    ''' </summary>
    Private Sub IMG_Component_EntranceExits_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_EntranceExits.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_EntranceExits.RowData(GRD_AddLoss_EntranceExits.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same lookup for the flanges grid. A non-positive index from RowData shows
    ''' nothing.
    ''' </summary>
    Private Sub IMG_Component_Flanges_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_Flanges.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_Flanges.RowData(GRD_AddLoss_Flanges.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same lookup for the orifices grid, reading the current row's RowData.
    ''' </summary>
    Private Sub IMG_Component_Orifices_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_Orifices.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_Orifices.RowData(GRD_AddLoss_Orifices.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same lookup for the "others" grid, reading the current row's RowData.
    ''' </summary>
    Private Sub IMG_Component_Others_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_Others.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_Others.RowData(GRD_AddLoss_Others.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same lookup for the valves grid. An empty literature text means no message box.
    ''' </summary>
    Private Sub IMG_Component_Valves_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IMG_Component_Valves.DoubleClick
        Dim intAddLossItem As Integer
        Dim strID As String
        Dim strDoubleClickText As String

        strDoubleClickText = ""
        strID = CommonStrings.RightX(CStr(GRD_AddLoss_Valves.RowData(GRD_AddLoss_Valves.Row)), 1)
        intAddLossItem = CommonNumbers.CInteger(strID)
        If intAddLossItem > 0 Then
            With COMPDATA.AddLossMgr.AddLossItem(intAddLossItem)
                strDoubleClickText = LiteratureText(.Source, .Reference)
            End With
        End If
        If Len(strDoubleClickText) > 0 Then
            MsgBox(strDoubleClickText, MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Also fires when the option is being cleared, because the Checked state is not tested. Every
    ''' row from 1 to Rows - 1 is expanded, and FilterGrid is then applied to the fully expanded
    ''' grid. Example: with Rows = 8, rows 1 through 7 are expanded and row 0 is never changed.
    ''' </summary>
    Private Sub OPT_GridShowAll_Bends_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_Bends.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Bends
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_Bends)
    End Sub

    ''' <summary>
    ''' Expands all check-valve rows from 1 upward, then re-filters, in the same way as the bends
    ''' handler.
    ''' </summary>
    Private Sub OPT_GridShowAll_CheckValves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_CheckValves.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_CheckValves
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_CheckValves)
    End Sub

    ''' <summary>
    ''' Expands all entrance/exit rows, then runs FilterGrid on that grid.
    ''' </summary>
    Private Sub OPT_GridShowAll_EntranceExits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_EntranceExits.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_EntranceExits
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_EntranceExits)
    End Sub

    ''' <summary>
    ''' Expands all flange rows, then runs FilterGrid on that grid.
    ''' </summary>
    Private Sub OPT_GridShowAll_Flanges_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_Flanges.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Flanges
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_Flanges)
    End Sub

    ''' <summary>
    ''' Expands all orifice rows, then runs FilterGrid on that grid.
    ''' </summary>
    Private Sub OPT_GridShowAll_Orifices_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_Orifices.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Orifices
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_Orifices)
    End Sub

    ''' <summary>
    ''' Expands all rows of the "others" grid, then runs FilterGrid on it.
    ''' </summary>
    Private Sub OPT_GridShowAll_Others_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_Others.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Others
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_Others)
    End Sub

    ''' <summary>
    ''' Expands all valve rows, then runs FilterGrid on that grid.
    ''' </summary>
    Private Sub OPT_GridShowAll_Valves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridShowAll_Valves.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Valves
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = False
            Next
        End With
        FilterGrid(GRD_AddLoss_Valves)
    End Sub

    ''' <summary>
    ''' Delegates to CollapseGridToUsed. All seven collapse-to-used handlers pass identical
    ''' arguments and differ only in the grid, so a change to one call normally applies to all of
    ''' them.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_Bends_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_Bends.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_Bends, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Uses the same CollapseGridToUsed arguments as the bends handler, applied to the check-valve
    ''' grid.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_CheckValves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_CheckValves.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_CheckValves, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Uses the same CollapseGridToUsed arguments, applied to the entrance/exit grid.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_EntranceExits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_EntranceExits.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_EntranceExits, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Uses the same CollapseGridToUsed arguments, applied to the flanges grid.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_Flanges_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_Flanges.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_Flanges, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Uses the same CollapseGridToUsed arguments, applied to the orifices grid.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_Orifices_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_Orifices.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_Orifices, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Uses the same CollapseGridToUsed arguments, applied to the "others" grid.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_Others_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_Others.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_Others, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Uses the same CollapseGridToUsed arguments, applied to the valves grid.
    ''' </summary>
    Private Sub OPT_GridCollapseToUsed_Valves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseToUsed_Valves.CheckedChanged
        CollapseGridToUsed(GRD_AddLoss_Valves, 2, 1, "i", 1, -1)
    End Sub

    ''' <summary>
    ''' Collapses rows 1 to Rows - 1 and, unlike the show-all handlers, does not call FilterGrid
    ''' afterwards. It also runs when the option is being cleared, since Checked is not tested.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_Bends_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_Bends.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Bends
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collapses every check-valve row from 1 upward, with no filtering.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_CheckValves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_CheckValves.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_CheckValves
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collapses every entrance/exit row from 1 upward, with no filtering.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_EntranceExits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_EntranceExits.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_EntranceExits
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collapses every flange row from 1 upward, with no filtering.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_Flanges_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_Flanges.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Flanges
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collapses every orifice row from 1 upward, with no filtering.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_Orifices_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_Orifices.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Orifices
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collapses every row of the "others" grid from 1 upward, with no filtering.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_Others_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_Others.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Others
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Collapses every valve row from 1 upward, with no filtering.
    ''' </summary>
    Private Sub OPT_GridCollapseAll_Valves_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_GridCollapseAll_Valves.CheckedChanged
        Dim Idx As Integer

        With GRD_AddLoss_Valves
            For Idx = 1 To .Rows - 1
                .IsCollapsed(Idx) = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Passes the bends grid and the label that shows its total K to the shared
    ''' AddLoss_Grids_AfterEdit.
    ''' </summary>
    Private Sub GRD_AddLoss_Bends_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles GRD_AddLoss_Bends.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_Bends, LBL_TotalK_Bends)
    End Sub

    ''' <summary>
    ''' Validates any edited cell in the bends grid. An empty entry is replaced with "0" and
    ''' accepted. Non-numeric text is rejected in every column, while a negative value is rejected
    ''' only in column 1. Example: "-2" typed in column 1 is cancelled with a message, but "-2" in
    ''' column 2 passes. Setting e.Cancel to True keeps the rejected text from being committed.
    ''' </summary>
    Private Sub GRD_AddLoss_Bends_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_Bends.ValidateEdit
        Dim strMessage As String

        With GRD_AddLoss_Bends
            If Len(.EditText) = 0 Then
                .EditText = "0"
            Else
                If Not IsNumeric(.EditText) Then
                    strMessage = "Only real numbers are allowed for the quantity."
                    strMessage = strMessage & " Please enter a new quantity."
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, AFTAppName)
                    e.Cancel = True
                    Exit Sub
                ElseIf (CommonNumbers.CSingle(.EditText, False, False) < 0) And (e.Col = 1) Then
                    strMessage = "The quantity cannot be negative."
                    strMessage = strMessage & " Please enter a new quantity."
                    MsgBox(strMessage, MsgBoxStyle.Exclamation, AFTAppName)
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            e.Cancel = False
        End With
    End Sub

    ''' <summary>
    ''' Re-filters the bends grid when called, and does nothing while LoadFlag is set. None of the
    ''' seven favorites handlers has a Handles clause.
    ''' </summary>
    Private Sub CHK_ShowFavorites_Bend_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_Bends)
    End Sub

    ''' <summary>
    ''' Re-filters the valves grid, guarded by LoadFlag.
    ''' </summary>
    Private Sub CHK_ShowFavorites_Valve_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_Valves)
    End Sub

    ''' <summary>
    ''' Re-filters the check-valve grid, guarded by LoadFlag.
    ''' </summary>
    Private Sub CHK_ShowFavorites_CheckValve_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_CheckValves)
    End Sub

    ''' <summary>
    ''' Re-filters the orifices grid, guarded by LoadFlag.
    ''' </summary>
    Private Sub CHK_ShowFavorites_Orifice_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_Orifices)
    End Sub

    ''' <summary>
    ''' Re-filters the entrance/exit grid, guarded by LoadFlag.
    ''' </summary>
    Private Sub CHK_ShowFavorites_Entrance_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_EntranceExits)
    End Sub

    ''' <summary>
    ''' Re-filters the "others" grid, guarded by LoadFlag.
    ''' </summary>
    Private Sub CHK_ShowFavorites_Other_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_Others)
    End Sub

    ''' <summary>
    ''' Re-filters the flanges grid, guarded by LoadFlag.
    ''' </summary>
    Private Sub CHK_ShowFavorites_Flange_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If LoadFlag Then Exit Sub

        FilterGrid(GRD_AddLoss_Flanges)
    End Sub

    ''' <summary>
    ''' Asks for confirmation before calling Write_INI_FittingAndLossesFavorites. With a Yes/No box,
    ''' only No leaves without writing.
    ''' </summary>
    Private Sub BTN_SetAsDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intAgree As MsgBoxResult
        Dim strMessage As String

        strMessage = "This will overwrite any current Fitting & Losses favorite setttings."
        strMessage = strMessage & " Are you sure you want to change the favorites?"
        intAgree = MsgBox(strMessage, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, AFTAppName)
        If intAgree = MsgBoxResult.No Then Exit Sub

        Write_INI_FittingAndLossesFavorites()
    End Sub

    ''' <summary>
    ''' Reloads favorites through Read_INI_FittingAndLossesFavorites, pushes each item's IsFavorite
    ''' flag onto all seven grids, and turns on every show-favorites box.
    ''' </summary>
    Private Sub BTN_UserDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call Read_INI_FittingAndLossesFavorites(0)

        ResetFavoritesOnGrid(GRD_AddLoss_Bends)
        ResetFavoritesOnGrid(GRD_AddLoss_Valves)
        ResetFavoritesOnGrid(GRD_AddLoss_CheckValves)
        ResetFavoritesOnGrid(GRD_AddLoss_Orifices)
        ResetFavoritesOnGrid(GRD_AddLoss_EntranceExits)
        ResetFavoritesOnGrid(GRD_AddLoss_Others)
        ResetFavoritesOnGrid(GRD_AddLoss_Flanges)

        ' All seven boxes are switched on first, and then each filtering handler is invoked
        ' directly below.
        CHK_ShowFavorites_Bend.Checked = True
        CHK_ShowFavorites_Valve.Checked = True
        CHK_ShowFavorites_CheckValve.Checked = True
        CHK_ShowFavorites_Orifice.Checked = True
        CHK_ShowFavorites_Entrance.Checked = True
        CHK_ShowFavorites_Other.Checked = True
        CHK_ShowFavorites_Flange.Checked = True

        ' These calls come after the ResetFavoritesOnGrid calls, which leave LoadFlag False, so
        ' the guard in each handler lets FilterGrid run.
        CHK_ShowFavorites_Bend_CheckedChanged(CHK_ShowFavorites_Bend, New System.EventArgs())
        CHK_ShowFavorites_Valve_CheckedChanged(CHK_ShowFavorites_Valve, New System.EventArgs())
        CHK_ShowFavorites_CheckValve_CheckedChanged(CHK_ShowFavorites_CheckValve, New System.EventArgs())
        CHK_ShowFavorites_Orifice_CheckedChanged(CHK_ShowFavorites_Orifice, New System.EventArgs())
        CHK_ShowFavorites_Entrance_CheckedChanged(CHK_ShowFavorites_Entrance, New System.EventArgs())
        CHK_ShowFavorites_Other_CheckedChanged(CHK_ShowFavorites_Other, New System.EventArgs())
        CHK_ShowFavorites_Flange_CheckedChanged(CHK_ShowFavorites_Flange, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Syncs the checkbox in column 3 of each row with the matching loss item's IsFavorite. A row
    ''' is left untouched if its column-3 cell has no checkbox or its RowData yields no positive
    ''' item index. LoadFlag is raised during the loop so LoadFlag-guarded handlers ignore these
    ''' changes. Afterwards it is set to False rather than restored, so a caller that had it True
    ''' finds it cleared.
    ''' </summary>
    Private Sub ResetFavoritesOnGrid(ByRef LocalGrid As C1FlexGridClassic)
        Dim r As Integer
        Dim intAddLossItem As Integer

        LoadFlag = True

        With LocalGrid
            For r = 1 To .Rows - 1
                intAddLossItem = CommonNumbers.CInteger(CommonStrings.RightX(CStr(.RowData(r)), 1))
                ' Checked and unchecked cells are both rewritten, and only cells without a
                ' checkbox are skipped, so no checkbox is ever added where none existed.
                If (intAddLossItem > 0) And Not (LocalGrid.Cell(CellPropertySettings.flexcpChecked, r, 3) = CellCheckedSettings.flexNoCheckbox) Then
                    If COMPDATA.AddLossMgr.AddLossItem(intAddLossItem).IsFavorite Then
                        LocalGrid.Cell(CellPropertySettings.flexcpChecked, r, 3) = CellCheckedSettings.flexChecked
                    Else
                        LocalGrid.Cell(CellPropertySettings.flexcpChecked, r, 3) = CellCheckedSettings.flexUnchecked
                    End If
                End If
            Next
        End With
        LoadFlag = False

    End Sub

#End Region

End Class
