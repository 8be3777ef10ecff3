' Event handlers and helpers for a form where the user picks additional pipe losses by category,
' each category on its own tab with a grid. Typing a quantity in a grid row looks up the item's K
' through AddLossMgr, multiplies it by the quantity, and keeps a running total per category in
' mvarTotalCatK. That total stays correct because each row's column-2 cell data holds the value
' last added, which is subtracted before the new one is added. The area-change tab instead
' computes a single K from its shape, angle and area-ratio inputs. ChangeImage shows a picture for
' the chosen item, and ClearPreviousLists resets the grids, totals and lists before the form is
' reused.
Option Compare Text

#Region "Imports"

Imports System.Math
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports AFTInterfaceDLL
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic

#End Region

Partial Friend Class AddLossPipeForm
	Inherits System.Windows.Forms.Form
	'***************************************************************
	'Form: ADDLOSSPIPES


    '*************************************
    Private Sub ChangeImage(ByVal RefNumber As Integer, ByRef LossCategory As Integer)

        ' In EXE mode any runtime error in this routine, such as an image index outside
        ' IML_AreaChange, is skipped rather than raised.
        If EXE_Mode Then On Error Resume Next
        Dim AFT_D_Index As Integer

        ' The third character of the number's text picks the picture; if ToSTR gives plain digits,
        ' 203456 yields 3, while numbers below 10 leave the index at 0.
        If RefNumber >= 10 Then AFT_D_Index = CInteger(Mid(ToSTR(RefNumber), 3, 1), False) 'USed to select 3D image

        Select Case LossCategory

            Case 0 'area changes
                ' Area changes use RefNumber itself as the image index, so only 0 to 3 match the
                ' four images that Load adds.
                IMG_Component_AreaChanges.Image = IML_AreaChange.Images.Item(RefNumber)

            Case 1 'bends
                ' Bends: 0 is standard, 1 is mitre, and any higher digit shows the smooth bend.
                If AFT_D_Index = 0 Then IMG_Component_Bends.Image = My.Resources.fADDLOSS_BENDS_STANDARD
                If AFT_D_Index = 1 Then IMG_Component_Bends.Image = My.Resources.fADDLOSS_BENDS_MITRE
                If AFT_D_Index > 1 Then IMG_Component_Bends.Image = My.Resources.fADDLOSS_BENDS_SMOOTH

            Case 2 'valves
                ' Valves: digits 0 to 7 each have their own picture, and 8 or 9 show the three-way
                ' valve.
                If AFT_D_Index = 0 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_ANGLE
                If AFT_D_Index = 1 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_BALL
                If AFT_D_Index = 2 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_BUTTERFLY
                If AFT_D_Index = 3 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_CYLINDRICAL
                If AFT_D_Index = 4 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_GATE
                If AFT_D_Index = 5 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_GLOBE
                If AFT_D_Index = 6 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_PLUG
                If AFT_D_Index = 7 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_POPPET
                If AFT_D_Index > 7 Then IMG_Component_Valves.Image = My.Resources.fADDLOSS_VALVE_THREEWAY

            Case 3 'check valves
                ' Check valves: 0 to 2 have their own pictures, and 3 and above show the
                ' stop-check.
                If AFT_D_Index = 0 Then IMG_Component_CheckValves.Image = My.Resources.fADDLOSS_CHKVALVE_SWING
                If AFT_D_Index = 1 Then IMG_Component_CheckValves.Image = My.Resources.fADDLOSS_CHKVALVE_LIFT
                If AFT_D_Index = 2 Then IMG_Component_CheckValves.Image = My.Resources.fADDLOSS_CHKVALVE_TILTINGDISC
                If AFT_D_Index >= 3 Then IMG_Component_CheckValves.Image = My.Resources.fADDLOSS_CHKVALVE_STOPCHK

            Case 4 'orifices
                If AFT_D_Index = 0 Then IMG_Component_Orifices.Image = My.Resources.fADDLOSS_ORIFICE_SHORT
                If AFT_D_Index >= 1 Then IMG_Component_Orifices.Image = My.Resources.fADDLOSS_ORIFICE_LONG

            Case 5 'entrances and exits
                If AFT_D_Index = 0 Then IMG_Component_EntranceExits.Image = My.Resources.fADDLOSS_ENTRANCE
                If AFT_D_Index >= 1 Then IMG_Component_EntranceExits.Image = My.Resources.fADDLOSS_EXIT

            Case 6 'other
                ' The range test below sets the final image for every RefNumber, and numbers
                ' outside the listed ranges get the Dall tube picture.
                If AFT_D_Index = 0 Then IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_FLOMETER_ORIFICE
                Select Case RefNumber
                    Case 600001 To 600006
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_FLOMETER_ORIFICE
                    Case 600007 To 600011
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_FLOMETER_NOZZLE
                    Case 600012 To 600021
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_FLOMETER_VENTURI
                    Case 600022 To 600024
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_FLOMETER_DALLTUBE

                    Case 601000 To 601099
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_HONEYCOMB

                    Case 602000 To 602099
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_SCREEN

                    Case 603001
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_THRUTEE
                    Case 603002
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_BRANCHTEE

                    Case Else
                        IMG_Component_Others.Image = My.Resources.fADDLOSS_OTHER_FLOMETER_DALLTUBE
                End Select

        End Select

        ' The picture box made visible follows the selected tab, not LossCategory. The Case values
        ' are worked out at run time, and the first matching tab index wins.
        Select Case TAB_Losses.SelectedIndex

            Case TAB_Losses.TabPages.IndexOf(TAB_AreaChanges)
                IMG_Component_AreaChanges.Visible = True

            Case TAB_Losses.TabPages.IndexOf(TAB_Valves)
                IMG_Component_Valves.Visible = True

            Case TAB_Losses.TabPages.IndexOf(TAB_Bends)
                IMG_Component_Bends.Visible = True

            Case TAB_Losses.TabPages.IndexOf(TAB_CheckValves)
                IMG_Component_CheckValves.Visible = True

            Case TAB_Losses.TabPages.IndexOf(TAB_EntranceExits)
                IMG_Component_EntranceExits.Visible = True

            Case TAB_Losses.TabPages.IndexOf(TAB_Flanges)
                ' The Flanges tab has no picture box, so nothing is made visible there.
                Return
            Case TAB_Losses.TabPages.IndexOf(TAB_Orifices)
                IMG_Component_Orifices.Visible = True

            Case TAB_Losses.TabPages.IndexOf(TAB_Others)
                IMG_Component_Others.Visible = True


        End Select
    End Sub

    ''' <summary>
    ''' Replaces the quantity after the last tab of the selected list entry, keeping everything
    ''' before it; does nothing when no entry is selected.
    ''' </summary>
    Private Sub ChngQuantity(ByRef List1 As AFTListBox, ByVal NewQuantity As String)

        If List1.SelectedIndex < 0 Then Exit Sub

        Dim sItem As String
        Dim iIndex As Integer
        Dim index As Integer

        sItem = List1.AFTListSelectedNameText
        iIndex = List1.AFTListGetIndex(sItem)

        index = Len(sItem)
        ' The scan assumes the entry text contains a tab. It walks back from the last character to
        ' the last tab.
        Do While Not Mid(sItem, index, 1) = vbTab
            index = index - 1
        Loop
        ' For example, "Gate valve" + tab + "2" with NewQuantity " 5 " becomes "Gate valve" + tab
        ' + "5".
        sItem = VB.Left(sItem, index) & Trim(NewQuantity)

        List1.AFTListChangeNameText(iIndex, sItem)

    End Sub

    ''' <summary>
    ''' Resets every category grid, the per-category K totals and counts, both lists and the overall
    ''' loss fields, so the form starts empty.
    ''' </summary>
    Private Sub ClearPreviousLists()

        Dim iRow As Integer

        'AreaChanges
        LBL_TotalK_AreaChanges.Text = "0.0"

        ' Slots 0 to 7 match the category numbers stored in each grid's Tag and used by
        ' AddLoss_Grids_AfterEdit, with 7 being flanges.
        For iRow = 0 To 7

            'reset count
            mvarTotalCatK(iRow) = 0
            mvarCatCount(iRow) = 0

        Next iRow


        With GRD_AddLoss_Bends

            ' Row 0 is the header. Column 2's cell data holds the K last added to the category
            ' total, and zeroing it with the totals keeps later subtractions in AfterEdit
            ' consistent.
            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
                .TextMatrix(iRow, 2) = ""
                .Cell(CellPropertySettings.flexcpData, iRow, 2) = 0
            Next iRow

        End With

        'Valves
        With GRD_AddLoss_Valves

            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
                .TextMatrix(iRow, 2) = ""
                .Cell(CellPropertySettings.flexcpData, iRow, 2) = 0
            Next iRow

        End With

        'Check Valves
        With GRD_AddLoss_CheckValves
            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
                .TextMatrix(iRow, 2) = ""
                .Cell(CellPropertySettings.flexcpData, iRow, 2) = 0
            Next iRow

        End With

        'Orifice
        With GRD_AddLoss_Orifices
            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
                .TextMatrix(iRow, 2) = ""
                .Cell(CellPropertySettings.flexcpData, iRow, 2) = 0
            Next iRow

        End With


        'EntranceExit
        With GRD_AddLoss_EntranceExits
            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
                .TextMatrix(iRow, 2) = ""
                .Cell(CellPropertySettings.flexcpData, iRow, 2) = 0
            Next iRow

        End With

        'Other
        With GRD_AddLoss_Others
            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
                .TextMatrix(iRow, 2) = ""
                .Cell(CellPropertySettings.flexcpData, iRow, 2) = 0
            Next iRow

        End With

        'Flanges
        With GRD_AddLoss_Flanges
            ' The flanges grid only has its quantity column cleared, because AfterEdit computes no
            ' K for category 7.
            For iRow = 1 To .Rows - 1
                .TextMatrix(iRow, 1) = ""
            Next iRow

        End With

        ' BindStart followed by BindEnd with nothing added in between leaves these lists with no
        ' entries.
        With LST_PipeLosses
            .BindStart()
            .BindEnd()
        End With

        With LST_Summary
            .BindStart()
            .BindEnd()
        End With

        'clear additional loss
        TXT_AdditionalLoss.Text = ""
        LBL_TotalLossFactor.Text = "0.0"

    End Sub


    ''' <summary>
    ''' Any change of cone angle recomputes the displayed area-change K.
    ''' </summary>
    Private Sub CMB_AreaChangeAngle_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_AreaChangeAngle.SelectedIndexChanged

        CurrentAC_K()

    End Sub

	
	Private Sub CMB_AreaChangeAreaRatio_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_AreaChangeAreaRatio.SelectedIndexChanged

		' Skipped while no list entry is selected, so text that does not match an entry does not
		' trigger a recalculation.
		If CMB_AreaChangeAreaRatio.SelectedIndex < 0 Then
			Exit Sub
		End If
		
		CurrentAC_K()
		
	End Sub
	
	
	''' <summary>
	''' The selected combo value is passed to ShowTypesFromCombo to choose which rows the Others
	''' grid shows; the valve combo below does the same for the Valves grid.
	''' </summary>
	Private Sub CMB_OtherTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_OtherTypes.SelectedIndexChanged

        Dim vIndex As Integer

        vIndex = CMB_OtherTypes.AFTListSelectedValue
        ShowTypesFromCombo(GRD_AddLoss_Others, vIndex)

    End Sub

    Private Sub CMB_ValveTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_ValveTypes.SelectedIndexChanged

        Dim vIndex As Integer

        vIndex = CMB_ValveTypes.AFTListSelectedValue
        ShowTypesFromCombo(GRD_AddLoss_Valves, vIndex)

    End Sub
	
	''' <summary>
	''' Computes the area-change K from the selected change type, shape, angle and area ratio, and
	''' shows it with two decimals.
	''' </summary>
	Private Sub CurrentAC_K()

		Dim vChangeType As Integer

		Dim vAngle As Single
		Dim vAreaRatio As Single

		'get angle
		vChangeType = GetOption(FRA_AreaChangeTypes, -1)


		' An abrupt shape is passed to the calculation as a 180 degree angle, whatever the angle
		' combo holds.
		If OPT_Shape_Abrupt.Checked Then
			vAngle = 180
		Else
			vAngle = CSingle(CMB_AreaChangeAngle.Text, False, False)
		End If

		vAreaRatio = CSingle(CMB_AreaChangeAreaRatio.Text, False, False)
		Dim temp As Single

		' Types 1 and 2 use the calculated K directly. Types 3 and 4 divide it by the area ratio
		' squared. Any other value, including -1 from GetOption, leaves temp at 0 and shows 0.00.
		Select Case vChangeType

			Case 1
				temp = Calc_PipeAreaChange_K(vChangeType, CInt(vAngle), vAreaRatio)

			Case 2
				temp = Calc_PipeAreaChange_K(vChangeType, CInt(vAngle), vAreaRatio)

			Case 3
				' Example: a calculated K of 0.5 with area ratio 0.5 gives 0.5 / 0.25 = 2.00. CInt
				' rounds the angle to the nearest whole degree.
				temp = Calc_PipeAreaChange_K(vChangeType, CInt(vAngle), vAreaRatio) / (vAreaRatio ^ 2)

			Case 4
				temp = Calc_PipeAreaChange_K(vChangeType, CInt(vAngle), vAreaRatio) / (vAreaRatio ^ 2)
		End Select

        LBL_LossK_AreaChanges.Text = VB6.Format(temp, "###0.00")

	End Sub
	
	''' <summary>
	''' Clears Cancelled each time the form becomes active, so a value left from an earlier showing
	''' is not reported again.
	''' </summary>
	Private Sub AddLossPipeForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

		Cancelled = False
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	Private Sub AddLossPipeForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Integer = eventArgs.KeyCode
		' Integer division by &H10000 moves the Shift, Ctrl and Alt bits of KeyData down to 1, 2
		' and 4, the same values as the VB6 shift masks.
		Dim Shift As Integer = eventArgs.KeyData \ &H10000
		
		' Ctrl+K and Ctrl with the keypad plus key end the handler with no action.
		If (Shift = VB6.ShiftConstants.CtrlMask) And (KeyCode = System.Windows.Forms.Keys.K Or KeyCode = System.Windows.Forms.Keys.Add) Then
			Exit Sub
		ElseIf KeyCode = System.Windows.Forms.Keys.F1 Then 
			' F1 runs the same routine as clicking the Help button.
			BTN_Help_Click(BTN_Help, New System.EventArgs())
			KeyCode = 0
		End If
		
	End Sub
	
	''' <summary>
	''' Sets up fonts, styles, the area-ratio list, tab stops and grid sizes, then opens on the
	''' first tab.
	''' </summary>
	Private Sub AddLossPipeForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        SetFonts(Me)

        ' The order of adding matters, because ChangeImage uses the area-change RefNumber as the
        ' position in this list.
        With IML_AreaChange.Images
            .Clear()
            .Add(My.Resources.AddLoss_AreaChange00)
            .Add(My.Resources.AddLoss_AreaChange01)
            .Add(My.Resources.AddLoss_AreaChange02)
            .Add(My.Resources.AddLoss_AreaChange03)
        End With

        ' Error skipping only starts here, so a failure while loading the images above is still
        ' raised.
        If EXE_Mode Then On Error Resume Next

        SetFormStyles(Me, 0)

        LoadACAreaRatio()

		CenterForm(Me)
		SetListTabs()
		
		TAB_Losses.SelectedIndex = 0
		
		'set the buttons enabled
		FRM_TabFolder.Item(0).Enabled = True

        ' Only the seven grid-based tabs are sized; the area-change tab has no grid.
        SizeGridGeneric(GRD_AddLoss_Bends, 10, 0, False, False)
        SizeGridGeneric(GRD_AddLoss_CheckValves, 10, 0, False, False)
        SizeGridGeneric(GRD_AddLoss_EntranceExits, 10, 0, False, False)
        SizeGridGeneric(GRD_AddLoss_Flanges, 10, 0, False, False)
        SizeGridGeneric(GRD_AddLoss_Orifices, 10, 0, False, False)
        SizeGridGeneric(GRD_AddLoss_Others, 10, 0, False, False)
        SizeGridGeneric(GRD_AddLoss_Valves, 10, 0, False, False)

    End Sub
	
	''' <summary>
	''' Reads the K value from a list entry as the field between its last two tabs; returns 0 when
	''' there is no such field.
	''' </summary>
	Private Function Get_K(ByRef List1 As AFTListBox, ByVal Index As Integer) As Single
		
		'returns the K value selected
		Dim iSpaceNum As Integer
		Dim iStart As Integer
		Dim vItem As String
		Dim vString As String
		
		' An exit this early returns the default Single, 0.
		If Index < 0 Then Exit Function
		
		vItem = Trim(VB6.GetItemString(List1, Index))
		
		iSpaceNum = Len(vItem)
		iStart = Len(vItem)
		
		If iSpaceNum = 0 Then Exit Function
		
		' The first loop finds the last tab (stopping at position 2). The second loop walks back
		' from just before it to the previous tab (stopping at position 1).
		Do Until Mid(vItem, iStart, 1) = vbTab Or iStart = 2
			iStart = iStart - 1
		Loop 
		iSpaceNum = iStart - 1
		
		Do Until Mid(vItem, iSpaceNum, 1) = vbTab Or iSpaceNum = 1
			iSpaceNum = iSpaceNum - 1
		Loop 
		
		' For "Elbow" + tab + "0.30" + tab + "2", the tabs are at 6 and 11, so Mid takes 5
		' characters from 6: the tab and "0.30". An entry with a single tab ends with iSpaceNum at
		' 1 and returns 0.
		If iSpaceNum > 1 Then
			vString = Trim(Mid(vItem, iSpaceNum, iStart - iSpaceNum))

            Get_K = CSingle(vString, False, False)

        Else
            Get_K = 0

        End If

    End Function

    ''' <summary>
    ''' Handles an edit in any category grid. A column-3 edit toggles the item's favorite flag; any
    ''' other edit recomputes the row's K from its quantity and updates the category total shown in
    ''' LocalLabel.
    ''' </summary>
    Private Sub AddLoss_Grids_AfterEdit(ByRef LocalGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef LocalLabel As Label)

        Dim vCategoryIndex As Integer
        Dim RefNumber As Integer
        Dim i As Integer
        Dim LossValue As Single

        If EXE_Mode Then On Error Resume Next

        ' The grid's Tag holds its category number, 0 to 7, which indexes mvarTotalCatK.
        vCategoryIndex = LocalGrid.Tag

        'favorites column check
        If LocalGrid.Col = 3 Then

            'get 1 number from reference
            RefNumber = CInteger(RightX(CStr(LocalGrid.RowData(LocalGrid.Row)), 1), False)

            ' The favorite flag is only written for a positive reference number.
            If RefNumber > 0 Then

                If LocalGrid.Cell(CellPropertySettings.flexcpChecked, LocalGrid.Row, 3) = CellCheckedSettings.flexChecked Then

                    AddLossMgr.AddLossItem(RefNumber).IsFavorite = True

                Else

                    AddLossMgr.AddLossItem(RefNumber).IsFavorite = False

                End If

            End If

            ' A favorites edit leaves the K totals and the count untouched.
            Exit Sub

        End If

        ' Flanges only record a quantity, so they get no K calculation and no total, but they
        ' still reach RecalcCount.
        If vCategoryIndex = 7 Then 'flanges

            'flanges get a simple grid

        Else

            ' Subtract old K from Group accumulator
            mvarTotalCatK(vCategoryIndex) = mvarTotalCatK(vCategoryIndex) - LocalGrid.Cell(CellPropertySettings.flexcpData, LocalGrid.Row, 2)

            ' Verify the Quantity field is not empty and calc new K
            If Len(LocalGrid.TextMatrix(LocalGrid.Row, 1)) > 0 Then

                i = CInteger(LocalGrid.TextMatrix(LocalGrid.Row, 1), False)

            Else

                i = 0

            End If

            ' A quantity of zero or less is treated as blank and the row is cleared.
            If i > 0 Then

                RefNumber = CInteger(RightX(CStr(LocalGrid.RowData(LocalGrid.Row)), 1), False)

                ' Items whose K is dynamic show special output text instead of a value and store
                ' 0, so they add nothing to the category total.
                If AddLossMgr.AddLossItem(RefNumber).IsDynamicK = True Then
                    LocalGrid.TextMatrix(LocalGrid.Row, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                    LocalGrid.Cell(CellPropertySettings.flexcpData, LocalGrid.Row, 2) = 0

                Else

                    ' The K is found for the current PipeDiameter and then scaled by the quantity.
                    ' For example, K 0.30 with quantity 4 stores and adds 1.20.
                    LossValue = AddLossMgr.AddLossItem(RefNumber).CalcLossForItem(-1, PipeDiameter, 0)

                    LossValue = LossValue * i

                    LocalGrid.TextMatrix(LocalGrid.Row, 2) = VB6.Format(LossValue, "###0.00")
                    LocalGrid.Cell(CellPropertySettings.flexcpData, LocalGrid.Row, 2) = LossValue
                    ' Add new k to current loss Group accumulator
                    mvarTotalCatK(vCategoryIndex) = mvarTotalCatK(vCategoryIndex) + LossValue

                End If

            Else

                'Quantity is blank
                LocalGrid.TextMatrix(LocalGrid.Row, 1) = ""
                If vCategoryIndex <> 7 Then LocalGrid.TextMatrix(LocalGrid.Row, 2) = ""
                LocalGrid.Cell(CellPropertySettings.flexcpData, LocalGrid.Row, 2) = 0
                ' RefNumber is still 0 on this path. Hiding the fields does not use the index; it
                ' only clears the labels for the current tab.
                ShowHide3KLossFields(False, TAB_Losses.SelectedTab.Tag, RefNumber)

            End If

            ' The label shows the running category total, which was adjusted above by subtracting
            ' the old row value and adding the new one.
            LocalLabel.Text = VB6.Format(mvarTotalCatK(vCategoryIndex), "###0.00")

        End If

        ' The count is refreshed after every non-favorite edit, flanges included.
        RecalcCount(LocalGrid)

    End Sub

    ''' <summary>
    ''' Shows or hides the three-K (K1, Ki, Kd) labels for the given tab. This applies only to the
    ''' Bends, Valves and Check Valves tabs; any other tab index changes nothing.
    ''' </summary>
    Private Sub ShowHide3KLossFields(ByRef Show3KControls As Boolean, ByRef LocalTabIndex As Integer, ByRef LocalLossIndex As Integer)

        If Show3KControls Then

            If LocalTabIndex = TAB_Losses.TabPages.IndexOf(TAB_Bends) Then
                LBL_K1_Bends.Visible = True
                LBL_Ki_Bends.Visible = True
                LBL_Kd_Bends.Visible = True

                LBL_LossK1_Bends.Visible = True
                LBL_LossKi_Bends.Visible = True
                LBL_LossKd_Bends.Visible = True

                ' When showing, the three labels take the item's LossValue, LossValue2 and
                ' LossValue3 in that order.
                LBL_LossK1_Bends.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue)
                LBL_LossKi_Bends.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue2)
                LBL_LossKd_Bends.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue3)

            ElseIf LocalTabIndex = TAB_Losses.TabPages.IndexOf(TAB_Valves) Then
                LBL_K1_Valves.Visible = True
                LBL_Ki_Valves.Visible = True
                LBL_Kd_Valves.Visible = True

                LBL_LossK1_Valves.Visible = True
                LBL_LossKi_Valves.Visible = True
                LBL_LossKd_Valves.Visible = True

                LBL_LossK1_Valves.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue)
                LBL_LossKi_Valves.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue2)
                LBL_LossKd_Valves.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue3)

            ElseIf LocalTabIndex = TAB_Losses.TabPages.IndexOf(TAB_CheckValves) Then
                LBL_K1_CheckValves.Visible = True
                LBL_Ki_CheckValves.Visible = True
                LBL_Kd_CheckValves.Visible = True

                LBL_LossK1_CheckValves.Visible = True
                LBL_LossKi_CheckValves.Visible = True
                LBL_LossKd_CheckValves.Visible = True

                LBL_LossK1_CheckValves.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue)
                LBL_LossKi_CheckValves.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue2)
                LBL_LossKd_CheckValves.Text = CStr(AddLossMgr.AddLossItem(LocalLossIndex).LossValue3)

            End If

        Else

            ' When hiding, the labels are also emptied, so no stale values remain when they are
            ' shown again for another item.
            If LocalTabIndex = TAB_Losses.TabPages.IndexOf(TAB_Bends) Then
                LBL_K1_Bends.Visible = False
                LBL_Ki_Bends.Visible = False
                LBL_Kd_Bends.Visible = False

                LBL_LossK1_Bends.Visible = False
                LBL_LossKi_Bends.Visible = False
                LBL_LossKd_Bends.Visible = False

                LBL_LossK1_Bends.Text = ""
                LBL_LossKi_Bends.Text = ""
                LBL_LossKd_Bends.Text = ""

            ElseIf LocalTabIndex = TAB_Losses.TabPages.IndexOf(TAB_Valves) Then
                LBL_K1_Valves.Visible = False
                LBL_Ki_Valves.Visible = False
                LBL_Kd_Valves.Visible = False

                LBL_LossK1_Valves.Visible = False
                LBL_LossKi_Valves.Visible = False
                LBL_LossKd_Valves.Visible = False

                LBL_LossK1_Valves.Text = ""
                LBL_LossKi_Valves.Text = ""
                LBL_LossKd_Valves.Text = ""

            ElseIf LocalTabIndex = TAB_Losses.TabPages.IndexOf(TAB_CheckValves) Then
                LBL_K1_CheckValves.Visible = False
                LBL_Ki_CheckValves.Visible = False
                LBL_Kd_CheckValves.Visible = False

                LBL_LossK1_CheckValves.Visible = False
                LBL_LossKi_CheckValves.Visible = False
                LBL_LossKd_CheckValves.Visible = False

                LBL_LossK1_CheckValves.Text = ""
                LBL_LossKi_CheckValves.Text = ""
                LBL_LossKd_CheckValves.Text = ""

            End If

        End If

    End Sub


End Class
