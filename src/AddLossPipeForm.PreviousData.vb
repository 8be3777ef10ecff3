' Restores a pipe's saved additional-loss entries into this form and keeps the totals and grid
' filters current. SetPreviousData reads LossDataString one record at a time through
' COMPDATA.AddLossMgr.ParseLossString. Catalog items go into the category grid row whose RowData
' is "i" plus the item ID, area changes are listed in LST_PipeLosses, and a record of kind 800
' goes into TXT_AdditionalLoss. K values are added up per category in mvarTotalCatK and then
' written to the labels and to the overall total from SumAllCategoryK. The tab and text handlers
' refresh the summary or the total, and the checkbox handlers re-filter their grid unless LoadFlag
' is set.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility
Imports C1.Win.C1FlexGrid.Classic
#If T12EDITION Then
Imports RENVEVIALib9
#Else
Imports RENVEVIALib15
#End If
Partial Friend Class AddLossPipeForm
	Inherits System.Windows.Forms.Form
#Region "Loading Pipe Data"

	'----------------------------------------------------------------------------------------
	'	Procedure:	SetPreviousData - loads AddLoss data
	'					Loads AddLoss data strings into correct form fields for display
	'----------------------------------------------------------------------------------------

	Private Sub SetPreviousData()
		' ParseLossString fills Category, FlangeTextI, TextI, A, K and ID for each record. TextI
		' is the item count, FlangeTextI is the record kind or the end marker, A is an angle or
		' value, and K is a loss factor or area ratio.
		Dim LineCount, TextI, FlangeTextI, FoundI, ID, I, Cat As Integer
		Dim Category As CAddLoss.addlossCatEnum
		Dim K, A, KFactor, TotalK As Single
		Dim KLbl As String
		Dim T As String

		' LineCount is never incremented in this routine, so moving through LossDataString relies
		' on ParseLossString itself. This routine only adds to mvarTotalCatK and never clears it,
		' so the totals shown depend on what the array held on entry.
		LineCount = 1

		Do

			' A record parsed here is used only within this pass of the loop; every output field
			' is overwritten by the next call.
			COMPDATA.AddLossMgr.ParseLossString(LineCount, LossDataString, Category, FlangeTextI, TextI, A, K, ID)

			' A negative FlangeTextI marks the end of the data, and the Loop Until test then
			' exits. The end record itself is never applied to any control.
			If FlangeTextI > -1 Then

				' A Category of 1 or more is a catalog item shown in one of the category grids.
				' Records with a Category of 0 or less are area changes or special values,
				' selected by FlangeTextI.
				If Category >= 1 Then

					' Every case below follows the same pattern for its own grid. For ID 12 it
					' finds the rows whose RowData is "i12", puts the count in column 1, and puts
					' the K text in column 2 with the numeric K in that cell's data. A dynamic-K
					' item shows special text with data 0 and adds nothing to the total. Otherwise
					' K per item times the count is shown and added to mvarTotalCatK(Category);
					' for example, 0.30 per item with a count of 3 shows "0.90".
					Select Case Category
						Case CAddLoss.addlossCatEnum.addlossCatChkValve

							' FoundI stays 0 when no row carries this ID, which leads to the
							' WriteLog call after the loop.
							FoundI = 0
							T = "i" & ToSTR(ID)
							' The search does not stop at the first match, so every row with the
							' same RowData is filled, and each of those rows adds its K to the
							' category total.
							For I = 1 To GRD_AddLoss_CheckValves.Rows - 1
								If GRD_AddLoss_CheckValves.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_CheckValves.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_CheckValves.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_CheckValves.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										' A flange-category item skips the rest of this iteration
										' after its count is written, so its K cell and the
										' category total stay unchanged.
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										' CalcLossForItem gives the K for one item at the current
										' PipeDiameter. It is scaled by the count on the next
										' line, and a count of 0 therefore gives 0.00.
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_CheckValves.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_CheckValves.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							' If no grid row matches, the record is not shown anywhere and only
							' WriteLog is called.
							If FoundI = 0 Then WriteLog()
						Case CAddLoss.addlossCatEnum.addlossCatElbow
							FoundI = 0
							T = "i" & ToSTR(ID)
							For I = 1 To GRD_AddLoss_Bends.Rows - 1
								If GRD_AddLoss_Bends.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_Bends.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_Bends.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_Bends.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_Bends.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_Bends.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							If FoundI = 0 Then WriteLog()
						Case CAddLoss.addlossCatEnum.addlossCatEntExit
							FoundI = 0
							T = "i" & ToSTR(ID)
							For I = 1 To GRD_AddLoss_EntranceExits.Rows - 1
								If GRD_AddLoss_EntranceExits.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_EntranceExits.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_EntranceExits.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_EntranceExits.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_EntranceExits.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_EntranceExits.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							If FoundI = 0 Then WriteLog()
						' The flanges grid uses the same code as the other cases.
						Case CAddLoss.addlossCatEnum.addlossCatFlange
							FoundI = 0
							T = "i" & ToSTR(ID)
							For I = 1 To GRD_AddLoss_Flanges.Rows - 1
								If GRD_AddLoss_Flanges.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_Flanges.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_Flanges.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_Flanges.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										' In this grid the item is normally flange-category, so a
										' non-dynamic flange row gets its count here but no K
										' value and no share of mvarTotalCatK.
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_Flanges.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_Flanges.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							If FoundI = 0 Then WriteLog()
						Case CAddLoss.addlossCatEnum.addlossCatOrifice
							FoundI = 0
							T = "i" & ToSTR(ID)
							For I = 1 To GRD_AddLoss_Orifices.Rows - 1
								If GRD_AddLoss_Orifices.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_Orifices.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_Orifices.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_Orifices.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_Orifices.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_Orifices.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							If FoundI = 0 Then WriteLog()
						Case CAddLoss.addlossCatEnum.addlossCatOther
							FoundI = 0
							T = "i" & ToSTR(ID)
							For I = 1 To GRD_AddLoss_Others.Rows - 1
								If GRD_AddLoss_Others.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_Others.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_Others.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_Others.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_Others.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_Others.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							If FoundI = 0 Then WriteLog()
						Case CAddLoss.addlossCatEnum.addlossCatValve
							FoundI = 0
							T = "i" & ToSTR(ID)
							For I = 1 To GRD_AddLoss_Valves.Rows - 1
								If GRD_AddLoss_Valves.RowData(I) = T Then
									FoundI = I
									GRD_AddLoss_Valves.TextMatrix(I, 1) = ToSTR(TextI)
									If COMPDATA.AddLossMgr.AddLossItem(ID).IsDynamicK Then
										GRD_AddLoss_Valves.TextMatrix(I, 2) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										GRD_AddLoss_Valves.Cell(CellPropertySettings.flexcpData, I, 2) = 0
									Else
										If COMPDATA.AddLossMgr.AddLossItem(ID).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then Continue For 'Flanges are done automatically
										KFactor = COMPDATA.AddLossMgr.AddLossItem(ID).CalcLossForItem(-1, PipeDiameter, 0)
										KFactor = KFactor * TextI

										GRD_AddLoss_Valves.TextMatrix(I, 2) = VB6.Format(KFactor, "###0.00")
										GRD_AddLoss_Valves.Cell(CellPropertySettings.flexcpData, I, 2) = KFactor
										mvarTotalCatK(Category) = mvarTotalCatK(Category) + KFactor
									End If
								End If
							Next
							If FoundI = 0 Then WriteLog()
					End Select

				Else

					' Values 1 to 4 are area changes listed in LST_PipeLosses, and 800 carries the
					' additional loss value in A. Any other value is ignored.
					Select Case FlangeTextI
						Case 1, 2, 3, 4
							' A is treated as an angle in degrees: 0 or 180 produces "Abrupt",
							' while 45 produces "Angle=45 deg.".
							If A > 179 Or A < 1 Then
								T = "Abrupt"
							Else
								T = "Angle=" & ToSTR(A) & " deg."
							End If

							Select Case FlangeTextI
								Case 1
									' K here is the area ratio printed after "AR=". The angle is
									' passed through CInt, which rounds to the nearest integer,
									' with halves going to the even neighbour.
									KFactor = Calc_PipeAreaChange_K(FlangeTextI, CInt(A), K)
									KLbl = VB6.Format(KFactor, "###0.00")
									' Each list row holds the description, then a tab, the K
									' label, another tab and the count, and FlangeTextI is stored
									' as the item's data.
									LST_PipeLosses.AFTListAdd("Contraction to Smaller Area, " & T & ", AR=" & ToSTR(K) & vbTab & KLbl & vbTab & ToSTR(TextI), FlangeTextI)
								Case 2
									KFactor = Calc_PipeAreaChange_K(FlangeTextI, CInt(A), K)
									KLbl = VB6.Format(KFactor, "###0.00")
									LST_PipeLosses.AFTListAdd("Expansion to Pipe Area, " & T & ", AR=" & ToSTR(K) & vbTab & KLbl & vbTab & ToSTR(TextI), FlangeTextI)
								Case 3
									' Cases 3 and 4 divide the computed K by the square of the
									' area ratio: a raw K of 0.8 with a ratio of 2 gives 0.8 / 4 =
									' 0.20. With Single arithmetic, a ratio of 0 yields an
									' infinite or NaN value rather than an exception.
									KFactor = Calc_PipeAreaChange_K(FlangeTextI, CInt(A), K) / K ^ 2
									KLbl = VB6.Format(KFactor, "###0.00")
									LST_PipeLosses.AFTListAdd("Contraction to Pipe Area, " & T & ", AR=" & ToSTR(K) & vbTab & KLbl & vbTab & ToSTR(TextI), FlangeTextI)
								Case 4
									KFactor = Calc_PipeAreaChange_K(FlangeTextI, CInt(A), K) / K ^ 2
									KLbl = VB6.Format(KFactor, "###0.00")
									LST_PipeLosses.AFTListAdd("Expansion to Larger Area, " & T & ", AR=" & ToSTR(K) & vbTab & KLbl & vbTab & ToSTR(TextI), FlangeTextI)
							End Select

						Case 800
							' Setting Text raises TXT_AdditionalLoss_TextChanged whenever the text
							' actually changes, and that handler recomputes the overall total.
							TXT_AdditionalLoss.Text = VB6.Format(A, "###0.00")

					End Select

				End If

			End If

		Loop Until FlangeTextI < 0

		' Maps category numbers to their controls: 1 bends, 2 valves, 3 check valves, 4 orifices,
		' 5 entrances and exits, 6 others, 7 flanges. Slot 0 holds the area changes, which are
		' handled after the loop.
		For Cat = 1 To 7
			Select Case Cat
				Case 1
					LBL_TotalK_Bends.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					' RecalcCount runs for each grid after all records are applied, so it sees the
					' counts this load just wrote.
					RecalcCount(GRD_AddLoss_Bends)
				Case 2
					LBL_TotalK_Valves.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					RecalcCount(GRD_AddLoss_Valves)
				Case 3
					LBL_TotalK_CheckValves.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					RecalcCount(GRD_AddLoss_CheckValves)
				Case 4
					LBL_TotalK_Orifices.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					RecalcCount(GRD_AddLoss_Orifices)
				Case 5
					LBL_TotalK_EntranceExits.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					RecalcCount(GRD_AddLoss_EntranceExits)
				Case 6
					LBL_TotalK_Others.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					RecalcCount(GRD_AddLoss_Others)
				Case 7
					LBL_TotalK_Flanges.Text = VB6.Format(mvarTotalCatK(Cat), "###0.00")
					RecalcCount(GRD_AddLoss_Flanges)
			End Select
		Next
		' The area-change list is totalled separately, and slot 0 of mvarTotalCatK and of
		' mvarCatCount is passed in for it.
		CalcTotalKInList(LST_PipeLosses, LBL_TotalK_AreaChanges, mvarTotalCatK(0), mvarCatCount(0))

		' The overall total is computed last, after every category total and the area-change total
		' are in place.
		TotalK = SumAllCategoryK()
		LBL_TotalLossFactor.Text = VB6.Format(TotalK, "Fixed")

	End Sub

	'------------------------------------------------------------------------------------------------------------
	'	Procedure:			TAB_Losses_SelectedIndexChanged
	'
	'	Inputs:	            Nothing
	'
	'	Outputs:	        Nothing
	'------------------------------------------------------------------------------------------------------------

	Private Sub TAB_Losses_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TAB_Losses.SelectedIndexChanged
		' DisableTabs runs before the optional error trap is set, so an error raised there is not
		' suppressed.
		CommonControls.DisableTabs(TAB_Losses)
		' Error suppression is active only when EXE_Mode is true; otherwise errors in this handler
		' propagate.
		If EXE_Mode Then On Error Resume Next

		' Only the summary tab, index 0, triggers a reload of its data.
		If TAB_Losses.SelectedIndex = 0 Then
			LoadSummaryData()
		End If

	End Sub

#End Region

#Region "Check Previous Data"


#End Region

    Private Sub TransferAddLoss()
        ' When tab 0 is already selected, LoadSummaryData is skipped here.
        If TAB_Losses.SelectedIndex <> 0 Then LoadSummaryData()
    End Sub


	Private Sub TXT_AdditionalLoss_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_AdditionalLoss.TextChanged
		' Recomputed on every text change, including the change made while loading a record of
		' kind 800.
		Dim TotalK As Single
		' As in the tab handler, errors are ignored only in EXE_Mode.
		If EXE_Mode Then On Error Resume Next

		TotalK = SumAllCategoryK()
		LBL_TotalLossFactor.Text = VB6.Format(TotalK, "Fixed")

	End Sub

#Region "Check Filters"
    'UPGRADE_WARNING: Event CHK_Bend_Darby3K.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Bend_Darby3K_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Bends)
    End Sub

    'UPGRADE_WARNING: Event CHK_Bend_Crane.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Bend_Crane_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Bend_Crane.CheckedChanged
        ' Each checkbox handler re-filters only its own category's grid. LoadFlag prevents
        ' filtering while the form is being filled.
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Bends)
    End Sub

    'UPGRADE_WARNING: Event CHK_Bend_User.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Bend_User_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Bend_User.CheckedChanged
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Bends)
    End Sub

    'UPGRADE_WARNING: Event CHK_Valve_Darby3K.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Valve_Darby3K_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Valves)
    End Sub

    'UPGRADE_WARNING: Event CHK_Valve_Crane.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Valve_Crane_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Valve_Crane.CheckedChanged
        ' Each of the valve source checkboxes filters the same valves grid, so any one of them
        ' refreshes the whole grid.
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Valves)
    End Sub

    'UPGRADE_WARNING: Event CHK_Valve_Idelchik.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Valve_Idelchik_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Valve_Idelchik.CheckedChanged
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Valves)
    End Sub

    'UPGRADE_WARNING: Event CHK_Valve_Miller.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Valve_Miller_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Valve_Miller.CheckedChanged
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Valves)
    End Sub

    'UPGRADE_WARNING: Event CHK_Valve_User.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_Valve_User_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Valve_User.CheckedChanged
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_Valves)
    End Sub


    'UPGRADE_WARNING: Event CHK_CheckValve_Darby3K.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_CheckValve_Darby3K_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_CheckValves)
    End Sub

    ''' <summary>
    ''' These check-valve handlers subscribe to CheckStateChanged, while the bend and valve handlers
    ''' use CheckedChanged; for a two-state checkbox both events fire on each toggle.
    ''' </summary>
    Private Sub CHK_CheckValve_Crane_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_CheckValve_Crane.CheckStateChanged
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_CheckValves)
    End Sub

    'UPGRADE_WARNING: Event CHK_CheckValve_Idelchik.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_CheckValve_Idelchik_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_CheckValve_Idelchik.CheckStateChanged
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_CheckValves)
    End Sub

    'UPGRADE_WARNING: Event CHK_CheckValve_Miller.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CHK_CheckValve_Miller_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_CheckValve_Miller.CheckStateChanged
        ' This handler is guarded by LoadFlag like the others, so changes made while loading do
        ' not re-filter the check-valves grid.
        If Not LoadFlag Then FilterGrid(GRD_AddLoss_CheckValves)
    End Sub
#End Region

End Class
