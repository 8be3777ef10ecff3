' Handles user events on the loss-picking form: source checkboxes refilter category grids, list
' buttons and a quantity box maintain the area-change list and its total K, grid handlers gate and
' check cell edits, and shape and type option buttons reload the area-change choices and recompute
' K. LoadFlag is shared by the checkbox and option handlers and makes them do nothing while it is
' True. Edits on each category grid pass through BeforeEdit, then ValidateEdit, then AfterEdit,
' the order C1FlexGrid raises them in. The area-change list's totals live in slot 0 of
' mvarTotalCatK and mvarCatCount, and CalcTotalKInList refreshes them after each list change.
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid

Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form

#Region " C1FlexGrid Events "

    ''' <summary>
    ''' Each checkbox handler in this region is guarded by LoadFlag, so setting check states while
    ''' the form loads does not call FilterGrid once per box; after loading, any change refilters
    ''' the grid of that checkbox's category.
    ''' </summary>
    Private Sub CHK_CheckValve_User_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_CheckValve_User.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_CheckValves)
        End If

    End Sub

    ''' <summary>
    ''' The Crane, Idelchik, Miller and User orifice boxes all refilter the same grid, and
    ''' FilterGrid gets only the grid, never the sender, so the filter it applies comes from the
    ''' form's current state rather than from which box changed.
    ''' </summary>
    Private Sub CHK_Orifice_Crane_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Orifice_Crane.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Orifices)
        End If

    End Sub

    Private Sub CHK_Orifice_Idelchik_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Orifice_Idelchik.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Orifices)
        End If

    End Sub

    Private Sub CHK_Orifice_Miller_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Orifice_Miller.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Orifices)
        End If

    End Sub

    Private Sub CHK_Orifice_User_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Orifice_User.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Orifices)
        End If

    End Sub
    ''' <summary>
    ''' Both entrance boxes share the entrance/exit grid, in the same way as the orifice boxes share
    ''' theirs.
    ''' </summary>
    Private Sub CHK_Entrance_Crane_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Entrance_Crane.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_EntranceExits)
        End If

    End Sub

    Private Sub CHK_Entrance_User_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Entrance_User.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_EntranceExits)
        End If

    End Sub

    ''' <summary>
    ''' The Idelchik, Miller and User boxes for other losses all refilter the single others grid.
    ''' </summary>
    Private Sub CHK_Other_Idelchik_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Other_Idelchik.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Others)
        End If

    End Sub

    Private Sub CHK_Other_Miller_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Other_Miller.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Others)
        End If

    End Sub

    Private Sub CHK_Other_User_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Other_User.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Others)
        End If

    End Sub

    ''' <summary>
    ''' Both flange boxes refilter the flanges grid.
    ''' </summary>
    Private Sub CHK_Flange_Other_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Flange_Other.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Flanges)
        End If

    End Sub

    Private Sub CHK_Flange_User_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Flange_User.CheckStateChanged

        If LoadFlag = False Then
            FilterGrid(GRD_AddLoss_Flanges)
        End If

    End Sub

    Private Sub BTN_AddLoss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_AddLoss.Click

        Call AddAreaChange()

    End Sub

    ''' <summary>
    ''' Removes the selected item and moves the selection to the item that now occupies the same
    ''' index, or to the new last item if the removed one was last. Example: with 3 items, deleting
    ''' index 2 leaves a count of 2, and 2 &gt; 1 selects index 1; deleting index 0 selects index 0,
    ''' the item formerly at index 1.
    ''' </summary>
    Private Sub BTN_DeleteLoss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_DeleteLoss.Click

        Dim intSelect As Integer


        Try

            ' The position is read before RemoveAt so the reselection below works from the removed
            ' item's place, whatever the list does to its selection during the removal.
            intSelect = LST_PipeLosses.SelectedIndex 'hold index of item to be deleted
            ' Any exception from the removal lands in the Catch, which skips all reselection and
            ' control-state changes.
            LST_PipeLosses.AFTList.RemoveAt(LST_PipeLosses.SelectedIndex)

            'Select the item above the one that is deleted
            If intSelect <= LST_PipeLosses.AFTList.Count - 1 Then 'Added minus one, because count was one off

                LST_PipeLosses.SelectedIndex = intSelect

            Else

                ' An empty list leaves nothing to select, so the quantity editing controls are
                ' shut down instead.
                If LST_PipeLosses.AFTList.Count > 0 Then

                    LST_PipeLosses.SelectedIndex = LST_PipeLosses.AFTList.Count - 1

                Else

                    ' Delete is disabled before the text is cleared, because clearing the text
                    ' raises TXT_EditQuant_TextChanged; that handler sees the button disabled and
                    ' takes the branch that keeps the box blank instead of writing "1".
                    BTN_DeleteLoss.Enabled = False

                    TXT_EditQuant.Text = ""
                    TXT_EditQuant.Enabled = False
                    LBL_EditQuant.Enabled = False

                End If

            End If

        Catch ex As Exception


        End Try

        ' Runs outside the Try, so the area-change label and the slot-0 totals are recomputed even
        ' when the removal failed.
        CalcTotalKInList(LST_PipeLosses, LBL_TotalK_AreaChanges, mvarTotalCatK(0), mvarCatCount(0))

    End Sub

    ''' <summary>
    ''' Normalises the quantity box to an integer from 1 to 99 and pushes it to the selected list
    ''' item. Each Text assignment here raises this handler again; the nested call reads the already
    ''' normalised value, so the repetition stops once the text stops changing. Example: typing 150
    ''' sets "99", which re-enters, passes unchanged and is written to the item.
    ''' </summary>
    Private Sub TXT_EditQuant_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_EditQuant.TextChanged

        ' Error suppression is on only when EXE_Mode is True; in that mode a failing conversion
        ' skips its statement and the handler carries on, otherwise the error propagates.
        If EXE_Mode = True Then On Error Resume Next


        ' Delete is disabled when the list has been emptied, so a value below 1 then clears the
        ' box; while items remain, a value below 1 becomes "1", e.g. 0 becomes "1".
        If CInteger(TXT_EditQuant.Text) < 1 And BTN_DeleteLoss.Enabled = False Then

            TXT_EditQuant.Text = ""

        ElseIf CInteger(TXT_EditQuant.Text) < 1 And BTN_DeleteLoss.Enabled = True Then

            TXT_EditQuant.Text = "1"

        Else

            ' Rewrites the box as the integer CInteger reads from the text, so only that form
            ' stays in the box.
            TXT_EditQuant.Text = ToSTR(CInteger(TXT_EditQuant.Text))

        End If

        ' Upper bound of 99, applied after the lower-bound and integer steps.
        If CInteger(TXT_EditQuant.Text) > 99 Then

            TXT_EditQuant.Text = "99"

        End If

        ' With nothing selected the box changes but no item or total is touched; otherwise the
        ' item's quantity is updated first and the total is recomputed from the updated list.
        If LST_PipeLosses.SelectedItems.Count > 0 Then

            ChngQuantity(LST_PipeLosses, TXT_EditQuant.Text)

            CalcTotalKInList(LST_PipeLosses, LBL_TotalK_AreaChanges, mvarTotalCatK(0), mvarCatCount(0))

        End If

    End Sub

    Private Sub LST_PipeLosses_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LST_PipeLosses.DoubleClick
        ' Each double-click adds 1 through the text box, so TextChanged applies the 1 to 99 limits
        ' and updates the selected item; at 99 the result 100 is cut back to "99".
        TXT_EditQuant.Text = ToSTR(CInteger(TXT_EditQuant.Text) + 1)
    End Sub
    ''' <summary>
    ''' Each AfterEdit handler hands its grid and that category's total-K label to the shared
    ''' AddLoss_Grids_AfterEdit, so accepted edits update the matching total.
    ''' </summary>
    Private Sub GRD_AddLoss_CheckValves_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_CheckValves.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_CheckValves, LBL_TotalK_CheckValves)
    End Sub
    Private Sub GRD_AddLoss_EntranceExits_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_EntranceExits.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_EntranceExits, LBL_TotalK_EntranceExits)
    End Sub
    Private Sub GRD_AddLoss_Flanges_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Flanges.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_Flanges, LBL_TotalK_Flanges)
    End Sub
    Private Sub GRD_AddLoss_Orifices_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Orifices.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_Orifices, LBL_TotalK_Orifices)
    End Sub
    Private Sub GRD_AddLoss_Others_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Others.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_Others, LBL_TotalK_Others)
    End Sub
    Private Sub GRD_AddLoss_Valves_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Valves.AfterEdit
        AddLoss_Grids_AfterEdit(GRD_AddLoss_Valves, LBL_TotalK_Valves)
    End Sub
    Private Sub GRD_AddLoss_Bends_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GRD_AddLoss_Bends.BackColorChanged

    End Sub

    ''' <summary>
    ''' blnAllowEdit starts False and goes to the shared helper with this grid's item-loss label, K
    ''' label and component image; the edit is cancelled unless it comes back True. Even then only
    ''' column 1 (quantity) and column 3 (comment) may be edited. The other six BeforeEdit handlers
    ''' follow the same rules with their own controls.
    ''' </summary>
    Private Sub GRD_AddLoss_Bends_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Bends.BeforeEdit

        Dim blnAllowEdit As Boolean

        AddLoss_Grids_BeforeEdit(GRD_AddLoss_Bends, LBL_ItemLoss_Bends, LBL_LossK_Bends, IMG_Component_Bends, blnAllowEdit)

        With GRD_AddLoss_Bends

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                ' Example: a click on column 2 is cancelled even when the helper allowed the edit.
                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With

    End Sub

    Private Sub GRD_AddLoss_CheckValves_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_CheckValves.BeforeEdit

        Dim blnAllowEdit As Boolean
        ' Same gate as the bends grid: helper decides, then only columns 1 and 3 pass.
        AddLoss_Grids_BeforeEdit(GRD_AddLoss_CheckValves, LBL_ItemLoss_CheckValves, LBL_LossK_CheckValves, IMG_Component_CheckValves, blnAllowEdit)

        With GRD_AddLoss_CheckValves

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With

    End Sub
    Private Sub GRD_AddLoss_EntranceExits_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_EntranceExits.BeforeEdit

        Dim blnAllowEdit As Boolean
        ' Same gate with the entrance/exit labels and image.
        AddLoss_Grids_BeforeEdit(GRD_AddLoss_EntranceExits, LBL_ItemLoss_EntranceExits, LBL_LossK_EntranceExits, IMG_Component_EntranceExits, blnAllowEdit)

        With GRD_AddLoss_EntranceExits

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With


    End Sub
    Private Sub GRD_AddLoss_Flanges_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Flanges.BeforeEdit

        Dim blnAllowEdit As Boolean
        ' Same gate with the flange labels and image.
        AddLoss_Grids_BeforeEdit(GRD_AddLoss_Flanges, LBL_ItemLoss_Flanges, LBL_LossK_Flanges, IMG_Component_Flanges, blnAllowEdit)

        With GRD_AddLoss_Flanges

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With

    End Sub
    Private Sub GRD_AddLoss_Orifices_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Orifices.BeforeEdit

        Dim blnAllowEdit As Boolean

        ' Same gate with the orifice labels and image.
        AddLoss_Grids_BeforeEdit(GRD_AddLoss_Orifices, LBL_ItemLoss_Orifices, LBL_LossK_Orifices, IMG_Component_Orifices, blnAllowEdit)

        With GRD_AddLoss_Orifices

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With

    End Sub
    Private Sub GRD_AddLoss_Others_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Others.BeforeEdit

        Dim blnAllowEdit As Boolean

        ' Same gate with the labels and image for other losses.
        AddLoss_Grids_BeforeEdit(GRD_AddLoss_Others, LBL_ItemLoss_Others, LBL_LossK_Others, IMG_Component_Others, blnAllowEdit)

        With GRD_AddLoss_Others

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With

    End Sub
    Private Sub GRD_AddLoss_Valves_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_AddLoss_Valves.BeforeEdit

        Dim blnAllowEdit As Boolean

        ' Same gate with the valve labels and image.
        AddLoss_Grids_BeforeEdit(GRD_AddLoss_Valves, LBL_ItemLoss_Valves, LBL_LossK_Valves, IMG_Component_Valves, blnAllowEdit)

        With GRD_AddLoss_Valves

            If blnAllowEdit = False Then
                e.Cancel = True

            Else

                If e.Col = 1 Then
                    'let it pass if it is the quantity

                ElseIf e.Col = 3 Then
                    'let it pass if it is the comment
                Else
                    'let no other cells pass
                    e.Cancel = True

                End If

            End If

        End With

    End Sub
    ''' <summary>
    ''' Checks the editor text before the grid accepts it: empty text is accepted as "0",
    ''' non-numeric text is refused with a message, and negative values are refused only in column
    ''' 1. Setting e.Cancel to True keeps the cell in edit mode so the user can retype. The other
    ''' five ValidateEdit handlers apply the same rules to their own grids.
    ''' </summary>
    Private Sub GRD_AddLoss_CheckValves_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_CheckValves.ValidateEdit
        With GRD_AddLoss_CheckValves
            ' Treats an empty cell as zero rather than rejecting it.
            If Len(.EditText) = 0 Then
                .EditText = "0"
                e.Cancel = False

            ElseIf IsNumeric(.EditText) = False Then
                Dim str As String = "Only real numbers are allowed for the quantity."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            ElseIf CSingle(.EditText) < 0 And e.Col = 1 Then
                Dim str As String = "The quantity cannot be negative."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            Else
                e.Cancel = False

            End If
        End With
    End Sub

    ''' <summary>
    ''' Same rules as the check-valve grid: empty becomes "0", non-numeric is refused, and a
    ''' negative quantity is refused in column 1.
    ''' </summary>
    Private Sub GRD_AddLoss_EntranceExits_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_EntranceExits.ValidateEdit
        With GRD_AddLoss_EntranceExits
            If Len(.EditText) = 0 Then
                .EditText = "0"
                e.Cancel = False

            ElseIf IsNumeric(.EditText) = False Then
                Dim str As String = "Only real numbers are allowed for the quantity."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            ElseIf CSingle(.EditText) < 0 And e.Col = 1 Then
                Dim str As String = "The quantity cannot be negative."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            Else
                e.Cancel = False

            End If
        End With
    End Sub

    ''' <summary>
    ''' Same validation rules, for the flanges grid.
    ''' </summary>
    Private Sub GRD_AddLoss_Flanges_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_Flanges.ValidateEdit
        With GRD_AddLoss_Flanges
            If Len(.EditText) = 0 Then
                .EditText = "0"
                e.Cancel = False

            ElseIf IsNumeric(.EditText) = False Then
                Dim str As String = "Only real numbers are allowed for the quantity."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            ElseIf CSingle(.EditText) < 0 And e.Col = 1 Then
                Dim str As String = "The quantity cannot be negative."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            Else
                e.Cancel = False

            End If
        End With
    End Sub

    ''' <summary>
    ''' Same validation rules, for the orifices grid.
    ''' </summary>
    Private Sub GRD_AddLoss_Orifices_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_Orifices.ValidateEdit
        With GRD_AddLoss_Orifices
            If Len(.EditText) = 0 Then
                .EditText = "0"
                e.Cancel = False

            ElseIf IsNumeric(.EditText) = False Then
                Dim str As String = "Only real numbers are allowed for the quantity."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            ElseIf CSingle(.EditText) < 0 And e.Col = 1 Then
                Dim str As String = "The quantity cannot be negative."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            Else
                e.Cancel = False

            End If
        End With
    End Sub

    ''' <summary>
    ''' Same validation rules, for the grid of other losses.
    ''' </summary>
    Private Sub GRD_AddLoss_Others_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_Others.ValidateEdit
        With GRD_AddLoss_Others
            If Len(.EditText) = 0 Then
                .EditText = "0"
                e.Cancel = False

            ElseIf IsNumeric(.EditText) = False Then
                Dim str As String = "Only real numbers are allowed for the quantity."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            ElseIf CSingle(.EditText) < 0 And e.Col = 1 Then
                Dim str As String = "The quantity cannot be negative."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            Else
                e.Cancel = False

            End If
        End With
    End Sub

    ''' <summary>
    ''' Same validation rules, for the valves grid.
    ''' </summary>
    Private Sub GRD_AddLoss_Valves_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_AddLoss_Valves.ValidateEdit

        With GRD_AddLoss_Valves
            If Len(.EditText) = 0 Then
                .EditText = "0"
                e.Cancel = False

            ElseIf IsNumeric(.EditText) = False Then
                Dim str As String = "Only real numbers are allowed for the quantity."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            ElseIf CSingle(.EditText) < 0 And e.Col = 1 Then
                Dim str As String = "The quantity cannot be negative."
                str = str & " Please enter a new quantity."
                MsgBox(str, MsgBoxStyle.Exclamation, AFTAppName)
                e.Cancel = True

            Else
                e.Cancel = False

            End If
        End With
    End Sub


#End Region
#Region "Area Changes Code"
    ''' <summary>
    ''' There is no Checked test here, so this runs both when this button is checked and when it
    ''' loses its check. The angle controls are disabled and the angle combo gets BindStart and
    ''' BindEnd, and then CurrentAC_K recomputes K from the current settings.
    ''' </summary>
    Private Sub OPT_Shape_Abrupt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_Shape_Abrupt.CheckedChanged

        If LoadFlag = False Then

            LBL_AreaChangeSource.Text = "Source: Idelchik"
            LBL_AreaChangeAngleHeader.Enabled = False
            CMB_AreaChangeAngle.Enabled = False

            CMB_AreaChangeAngle.BindStart()
            CMB_AreaChangeAngle.BindEnd()

            CurrentAC_K()

        End If

    End Sub
    ''' <summary>
    ''' Enables the angle controls and fills the angle list through LoadACAngles before calling
    ''' CurrentAC_K, so K is computed only after the angle choices exist.
    ''' </summary>
    Private Sub OPT_Shape_Conical_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_Shape_Conical.CheckedChanged

        If LoadFlag = False Then

            LBL_AreaChangeSource.Text = "Source: Crane"
            LBL_AreaChangeAngleHeader.Enabled = True
            CMB_AreaChangeAngle.Enabled = True
            Call LoadACAngles()

            CurrentAC_K()

        End If

    End Sub

    ''' <summary>
    ''' CheckedChanged also fires on the button losing its check, so the early exit makes only the
    ''' newly chosen type reload the ratio list and change the image.
    ''' </summary>
    Private Sub OPT_AreaChangeType_Cont_to_SmallArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_AreaChangeType_Cont_to_SmallArea.CheckedChanged

        Dim strAreaRatio As String

        If LoadFlag = False Then

            If OPT_AreaChangeType_Cont_to_SmallArea.Checked = False Then Exit Sub

            ' The typed ratio is read before LoadACAreaRatio, which loses it, so it can be
            ' reselected by text afterwards.
            strAreaRatio = CMB_AreaChangeAreaRatio.Text 'Hold area ratio because it gets lost in the LoadArea_Ratio routine

            Call LoadACAreaRatio()

            If Len(strAreaRatio) > 0 Then

                ' If the held text is not in the reloaded list, the index found is negative and
                ' the last entry is selected instead; e.g. a ratio missing from the new list falls
                ' to the final item.
                CMB_AreaChangeAreaRatio.SelectedIndex = Find_ComboBox_ListIndex(CMB_AreaChangeAreaRatio, strAreaRatio)
                If CMB_AreaChangeAreaRatio.SelectedIndex < 0 Then CMB_AreaChangeAreaRatio.SelectedIndex = CMB_AreaChangeAreaRatio.AFTList.Count - 1

            Else

                ' Only this empty-ratio branch calls CurrentAC_K directly; the other branch only
                ' sets SelectedIndex.
                Call CurrentAC_K()

            End If

            ' ChangeImage gets 0 as its first argument for this contraction type, and the
            ' expansion handler below passes 1.
            Call ChangeImage(0, 0)

        End If

    End Sub
    ''' <summary>
    ''' Mirrors the contraction handler: it exits on uncheck, keeps and restores the ratio by text,
    ''' falls back to the last entry, and shows image (1, 0).
    ''' </summary>
    Private Sub OPT_AreaChangeType_Exp_to_PipeArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_AreaChangeType_Exp_to_PipeArea.CheckedChanged

        Dim strAreaRatio As String

        If LoadFlag = False Then

            If OPT_AreaChangeType_Exp_to_PipeArea.Checked = False Then Exit Sub

            strAreaRatio = CMB_AreaChangeAreaRatio.Text 'Hold area ratio because it gets lost in the LoadArea_Ratio routine

            Call LoadACAreaRatio()

            If Len(strAreaRatio) > 0 Then

                CMB_AreaChangeAreaRatio.SelectedIndex = Find_ComboBox_ListIndex(CMB_AreaChangeAreaRatio, strAreaRatio)
                If CMB_AreaChangeAreaRatio.SelectedIndex < 0 Then CMB_AreaChangeAreaRatio.SelectedIndex = CMB_AreaChangeAreaRatio.AFTList.Count - 1

            Else

                Call CurrentAC_K()

            End If

            Call ChangeImage(1, 0)

        End If

    End Sub


#End Region
End Class
