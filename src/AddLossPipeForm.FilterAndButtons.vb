' Handles category filtering and the buttons of the pipe additional-loss form. On each category
' tab, the source checkboxes become a string of source letters and the favorites box becomes a
' flag; CommonControls.CollapseGridToUsed uses both to hide rows of that tab's grid, and a type
' combo can then collapse type header rows further. Deleting a summary entry either removes an
' adhoc item from the pipe loss list, or clears the quantity cell of the matching database item
' and runs that grid's AfterEdit handler, before the summary is rebuilt. Per-category K totals and
' counts are kept in mvarTotalCatK and mvarCatCount, with slot 0 used by the pipe loss list.
Option Compare Text
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid.Classic
Imports Microsoft.VisualBasic.Compatibility

Imports VB = Microsoft.VisualBasic
Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form
    'Vars for the Pipe Loss Tab

    'Unique Flag to mark the start of an Adhoc Component

    Public WithEvents CHK_Bend_Darby3K As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Darby3K source filters for the valve and check valve tabs, read by FilterGrid alongside the
    ''' bend one above.
    ''' </summary>
    Public WithEvents CHK_Valve_Darby3K As System.Windows.Forms.CheckBox
    Public WithEvents CHK_CheckValve_Darby3K As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Set True by the Cancel button; the OK button reports through DialogResult instead.
    ''' </summary>
    Public Property Cancelled As Boolean

#Region "Local Methods"
    ''' <summary>
    ''' Rebuilds the visible rows of one category grid, choosing the checkboxes to read by the
    ''' category number stored in the grid's Tag.
    ''' </summary>
    Private Sub FilterGrid(ByRef LocalGrid As C1FlexGridClassic)
        Dim SourceString As String
        Dim ShowFavoritesValue As Integer

        ' The local error handler is armed only when EXE_Mode is True; otherwise errors go to the
        ' caller.
        If EXE_Mode = True Then On Error GoTo Err_Renamed

        Call CommonControls.SetMouseClock(Me)

        SourceString = ""
        'Default the "collapse" code to something that will never be selected (Adhoc)
        ShowFavoritesValue = -1

        Select Case LocalGrid.Tag
            Case CAddLoss.addlossCatEnum.addlossCatElbow
                ' Letters are appended in checkbox order, so with User and Crane checked the
                ' string is the User letter followed by the Crane letter; with nothing checked it
                ' stays empty.
                If CHK_Bend_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_Bend_Crane.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceCrane)
                If CHK_Bend_Darby3K.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceDarby3K)
                ' A checked favorites box passes 3 instead of the -1 default to the collapse
                ' routine.
                If CHK_ShowFavorites_Bend.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

            Case CAddLoss.addlossCatEnum.addlossCatValve
                If CHK_Valve_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_Valve_Crane.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceCrane)
                If CHK_Valve_Idelchik.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceIdelchik)
                If CHK_Valve_Miller.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceMiller)
                If CHK_Valve_Darby3K.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceDarby3K)
                If CHK_ShowFavorites_Valve.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

            Case CAddLoss.addlossCatEnum.addlossCatChkValve
                If CHK_CheckValve_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_CheckValve_Crane.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceCrane)
                If CHK_CheckValve_Idelchik.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceIdelchik)
                If CHK_CheckValve_Miller.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceMiller)
                If CHK_CheckValve_Darby3K.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceDarby3K)
                If CHK_ShowFavorites_CheckValve.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

            ' The orifice tab has no Darby3K box, so that source cannot be added to its filter.
            Case CAddLoss.addlossCatEnum.addlossCatOrifice 'Added code for new category to form
                If CHK_Orifice_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_Orifice_Crane.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceCrane)
                If CHK_Orifice_Idelchik.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceIdelchik)
                If CHK_Orifice_Miller.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceMiller)
                If CHK_ShowFavorites_Orifice.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

            Case CAddLoss.addlossCatEnum.addlossCatEntExit
                If CHK_Entrance_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_Entrance_Crane.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceCrane)
                If CHK_ShowFavorites_Entrance.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

            Case CAddLoss.addlossCatEnum.addlossCatOther
                If CHK_Other_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_Other_Idelchik.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceIdelchik)
                If CHK_Other_Miller.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceMiller)
                If CHK_ShowFavorites_Other.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

            ' Flanges use the Other source rather than Crane.
            Case CAddLoss.addlossCatEnum.addlossCatFlange
                If CHK_Flange_User.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceUser)
                If CHK_Flange_Other.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    SourceString = SourceString & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(CAddLoss.addlossSourceEnum.addlossSourceOther)
                If CHK_ShowFavorites_Flange.CheckState = System.Windows.Forms.CheckState.Checked Then _
                    ShowFavoritesValue = 3

        End Select

        ' Every category grid goes through this same call; only the source string and favorites
        ' value differ between tabs.
        Call CommonControls.CollapseGridToUsed(LocalGrid, 3, 0, SourceString, 0, ShowFavoritesValue)

        'Force the showtypes routine for anything needing it
        Select Case LocalGrid.Tag
            Case CAddLoss.addlossCatEnum.addlossCatOther
                ' The Other and Valve grids have their type-combo handlers rerun so that the
                ' selected type filter is applied again on top of the fresh collapse.
                Call CMB_OtherTypes_SelectedIndexChanged(CMB_OtherTypes, New System.EventArgs())

            Case CAddLoss.addlossCatEnum.addlossCatValve
                Call CMB_ValveTypes_SelectedIndexChanged(CMB_ValveTypes, New System.EventArgs())

        End Select

        Call CommonControls.SetMouseDefault(Me)

        Exit Sub

' The wait cursor is restored before the error is shown so the form is not left with the clock
' cursor.
Err_Renamed:
        Call CommonControls.SetMouseDefault(Me)
        DisplayError()
    End Sub
    ''' <summary>
    ''' Counts the rows with anything in column 1, skipping row 0, and stores the count in
    ''' mvarCatCount at the grid's category number.
    ''' </summary>
    Private Sub RecalcCount(ByRef LocalGrid As C1FlexGridClassic)
        Dim iLoop As Integer
        Dim CatIndex As Integer

        CatIndex = LocalGrid.Tag


        ' Reset first, because the loop only adds to the stored count.
        mvarCatCount(CatIndex) = 0
        With LocalGrid
            For iLoop = 1 To .Rows - 1
                If VB.Len(.TextMatrix(iLoop, 1)) > 0 Then

                    mvarCatCount(CatIndex) = mvarCatCount(CatIndex) + 1
                End If
            Next iLoop

        End With
    End Sub
    ''' <summary>
    ''' Expands the type header rows whose serial number matches ShowTypeValue and collapses the
    ''' others; a value of 0 expands every type row.
    ''' </summary>
    Private Sub ShowTypesFromCombo(ByRef LocalGrid As C1FlexGridClassic, ByRef ShowTypeValue As Integer)
        Dim i As Integer
        Dim SerialNumber As String
        Dim LastTopRow As Integer

        LastTopRow = 0
        With LocalGrid
            For i = 1 To (.Rows - 1)
                ' Item rows (RowData starting with "i") are left alone; under Option Compare Text
                ' an upper-case "I" is also skipped.
                If VB.Left(.RowData(i), 1) <> "i" Then
                    ' Any RowData containing "s" is skipped, and this is tested before the "t"
                    ' prefix, so a "t" row that also contains "s" keeps its collapse state.
                    If InStr(.RowData(i), "s", CompareMethod.Text) > 0 Then
                    ElseIf VB.Left(.RowData(i), 1) = "t" Then
                        If ShowTypeValue = 0 Then
                            .IsCollapsed(i) = False
                        Else
                            ' The serial taken by CommonStrings.RightX is compared as an integer,
                            ' so it must convert to the same number used in the combo value.
                            SerialNumber = CommonStrings.RightX(.RowData(i), 1)
                            If CommonNumbers.CInteger(SerialNumber) = ShowTypeValue Then
                                .IsCollapsed(i) = False
                                ' When several type rows match, the last one wins as the scroll
                                ' target.
                                LastTopRow = i
                            Else
                                .IsCollapsed(i) = True

                            End If
                        End If
                    End If
                End If
            Next i
        End With

        ' Scrolls only when some row matched; with ShowTypeValue 0 no row is recorded and the grid
        ' keeps its scroll position.
        If LastTopRow > 0 Then LocalGrid.TopRow = LastTopRow
    End Sub

#End Region
    ''' <summary>
    ''' The tab is reset after Close so that the form opens on the first tab next time.
    ''' </summary>
    Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click
        Cancelled = True
        Me.Close()
        TAB_Losses.SelectedIndex = 0
        Call FORMMDI.BringToFront()
    End Sub
    Private Sub BTN_Clear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Clear.Click
        Dim Message As String
        Dim Reply As Integer

        'Do not clear if nothing to clear!
        If LST_Summary.AFTList.Count = 0 And Len(TXT_AdditionalLoss.Text) = 0 Then
            ' Nothing to clear, so the user is not asked to confirm.
            Exit Sub
        End If

        Message = "Are you sure you want to clear all loss information?"
        Reply = MsgBox(Message, CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), AFTAppName)
        If Reply = MsgBoxResult.No Then Exit Sub

        ' Runs only after a Yes answer.
        Call ClearPreviousLists()

    End Sub
    ''' <summary>
    ''' Removes the selected summary entry from wherever it came from, then rebuilds the summary
    ''' from the remaining data.
    ''' </summary>
    Private Sub BTN_DeleteSummary_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_DeleteSummary.Click
        Dim mCatNumber, mCatSerialNumber As Integer
        Dim ComponentCategory As Integer
        Dim iLoop As Integer
        Dim FoundItemSerialNumber As Boolean
        Dim SerialNumber As String

        If EXE_Mode = True Then On Error GoTo Err_Renamed

        ' The list item's Value encodes the source: below -9000 it is an adhoc pipe-loss item, a
        ' positive number is a database item number, and 0 or other negatives do nothing.
        mCatNumber = LST_Summary.AFTList.Item(LST_Summary.SelectedIndex).Value
        If mCatNumber < -9000 Then
            'Item deleted is an adhoc component in the Pipe Loss List
            mCatSerialNumber = mCatNumber - ACStartTag

            ' The offset from ACStartTag is a 1-based position, so one is subtracted for the
            ' zero-based RemoveAt.
            LST_PipeLosses.AFTList.RemoveAt(mCatSerialNumber - 1)
            ' The pipe loss list's K total and count live in slot 0 and must be recalculated after
            ' the removal.
            CalcTotalKInList(LST_PipeLosses, LBL_TotalK_AreaChanges, mvarTotalCatK(0), mvarCatCount(0))

        Else
            If mCatNumber = 0 Then
            ElseIf mCatNumber < 0 Then
                'Do nothing, it was already deleted...
            Else
                'It is a defined (in the database) component
                ComponentCategory = COMPDATA.AddLossMgr.AddLossItem(mCatNumber).Category

                ' Categories are matched to tab page indexes, so category numbers must follow the
                ' tab order of TAB_Losses.
                Select Case ComponentCategory
                    Case TAB_Losses.TabPages.IndexOf(TAB_Bends)
                        With GRD_AddLoss_Bends
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    ' Only the item whose serial equals the database item number
                                    ' is cleared; the loop still visits every row.
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        ' Writing the cell from code raises no edit event, so the
                                        ' cell is made current and the grid's AfterEdit handler,
                                        ' which works on the current cell, is called directly to run
                                        ' the same handling as a user clearing the cell.
                                        Call GRD_AddLoss_Bends_AfterEdit(GRD_AddLoss_Bends, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))

                                    End If
                                End If

                            Next
                        End With
                    ' The remaining categories repeat the bend handling on their own grid and
                    ' AfterEdit handler.
                    Case TAB_Losses.TabPages.IndexOf(TAB_Valves)
                        With GRD_AddLoss_Valves
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        Call GRD_AddLoss_Valves_AfterEdit(GRD_AddLoss_Valves, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))
                                    End If
                                End If
                            Next
                        End With
                    Case TAB_Losses.TabPages.IndexOf(TAB_CheckValves)
                        With GRD_AddLoss_CheckValves
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        Call GRD_AddLoss_CheckValves_AfterEdit(GRD_AddLoss_CheckValves, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))

                                    End If
                                End If
                            Next
                        End With
                        'Added code for new category of add. loss
                    Case TAB_Losses.TabPages.IndexOf(TAB_Orifices)
                        With GRD_AddLoss_Orifices
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        Call GRD_AddLoss_Orifices_AfterEdit(GRD_AddLoss_Orifices, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))

                                    End If
                                End If
                            Next
                        End With
                    Case TAB_Losses.TabPages.IndexOf(TAB_EntranceExits)
                        With GRD_AddLoss_EntranceExits
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        Call GRD_AddLoss_EntranceExits_AfterEdit(GRD_AddLoss_EntranceExits, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))

                                    End If
                                End If
                            Next
                        End With
                    Case TAB_Losses.TabPages.IndexOf(TAB_Others)
                        With GRD_AddLoss_Others
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        Call GRD_AddLoss_Others_AfterEdit(GRD_AddLoss_Others, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))

                                    End If
                                End If
                            Next
                        End With
                    Case TAB_Losses.TabPages.IndexOf(TAB_Flanges)
                        With GRD_AddLoss_Flanges
                            For iLoop = 1 To .Rows - 1

                                If VB.Left(.RowData(iLoop), 1) = "i" Then
                                    SerialNumber = CommonStrings.RightX(.RowData(iLoop), 1)
                                    FoundItemSerialNumber = False
                                    If CommonNumbers.CInteger(SerialNumber, FoundItemSerialNumber) = mCatNumber Then
                                        .Row = iLoop : .Col = 1 : .TextMatrix(iLoop, 1) = ""
                                        Call GRD_AddLoss_Flanges_AfterEdit(GRD_AddLoss_Flanges, New C1.Win.C1FlexGrid.RowColEventArgs(iLoop, 1))

                                    End If
                                End If
                            Next
                        End With
                End Select

            End If
        End If

        ' Rebuilds the summary in every case, including for values that changed nothing.
        Call LoadSummaryData()

        Exit Sub
Err_Renamed:
        DisplayError()
    End Sub
    ''' <summary>
    ''' Opens the loss editor modally and disposes it once it closes.
    ''' </summary>
    Private Sub BTN_Editor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Editor.Click
        Dim Editor As AddLossEditForm

        Editor = New AddLossEditForm

        Editor.ShowDialog()
        Editor.Dispose()
    End Sub
    Private Sub BTN_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Help.Click

        ' Help is opened with this form's fixed topic number.
        Call Dialog.Get_Help(501)

    End Sub
    ''' <summary>
    ''' Copies the entered losses out with TransferAddLoss before closing; if that raises an error
    ''' (with EXE_Mode on), the error is shown and the form stays open.
    ''' </summary>
    Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click

        If EXE_Mode = True Then On Error GoTo Err_Renamed
        Call TransferAddLoss()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()
        ' The tab is reset after Close so that the form reopens on the first tab.
        TAB_Losses.SelectedIndex = 0

        Exit Sub
Err_Renamed:
        DisplayError()
    End Sub
    ''' <summary>
    ''' Grand K total: the eight category slots plus the additional loss box.
    ''' </summary>
    Private Function SumAllCategoryK() As Single
        Dim iLoop As Integer

        If EXE_Mode = True Then On Error GoTo Err_Renamed


        SumAllCategoryK = 0
        ' Slots 0 to 7 are summed, so each category number must stay within that range.
        For iLoop = 0 To 7
            SumAllCategoryK = SumAllCategoryK + mvarTotalCatK(iLoop)
        Next

        ' Only a positive additional loss is added; for example, category totals of 1.5 and 0.5
        ' with 2 typed in give 4.0, while -1 typed in leaves 2.0.
        If CommonNumbers.CSingle(TXT_AdditionalLoss.Text) > 0 Then
            SumAllCategoryK = SumAllCategoryK + CommonNumbers.CSingle(TXT_AdditionalLoss.Text)

        End If

        Exit Function
Err_Renamed:
        DisplayError()
    End Function
    ''' <summary>
    ''' Sums quantity times K over every list item, writing the total and the item count back
    ''' through the ByRef arguments and showing the total in the label.
    ''' </summary>
    Private Sub CalcTotalKInList(ByRef List1 As AFTListBox, ByRef Label1 As System.Windows.Forms.Label, ByRef TempTotal As Single, ByRef LocalCount As Integer)
        Dim ThisK As Single
        Dim iLoop As Integer

        ThisK = 0
        LocalCount = 0

        For iLoop = 0 To List1.Items.Count - 1
            ' For example, items with quantity 2 and K 0.3 and quantity 1 and K 0.45 give 0.6 +
            ' 0.45 = 1.05.
            ThisK = ThisK + GetQuantity(List1, iLoop) * Get_K(List1, iLoop)
            LocalCount = LocalCount + 1
        Next

        ' "0.0#" always shows one decimal and at most two, so 1.5 shows as "1.5" and 1.234 as
        ' "1.23"; the unrounded value is still what is stored.
        Label1.Text = VB6.Format(ThisK, "0.0#")

        ' For the pipe loss list, callers pass mvarTotalCatK(0) here, so the category total is
        ' updated in place.
        TempTotal = ThisK
    End Sub
End Class
