' Builds the summary list of additional pipe losses from the form's per-category grids.
' LoadDataIntoSummary walks the categories in enum order from elbow to flange. For each category
' with a positive count in mvarCatCount, it adds a heading and then one indented row per
' qualifying grid row, taking the name and K behaviour from COMPDATA.AddLossMgr. Special losses
' copied from LST_PipeLosses go last, when mvarTotalCatK(0) is positive. The method then sets
' LBL_PlusDynamicLosses from a flag gathered during the scan and calls SetListTabs. Option Compare
' Text makes the "i" prefix test on RowData case-insensitive, so "I" matches too.
Option Compare Text

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports Arro.ToolbarOps
Imports RENVEVIAComponents.Numeric
Imports DevExpress
Imports DevExpress.XtraCharts
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class AddLossPipeForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Shown by LoadDataIntoSummary only when a listed check valve, elbow or valve item has the
	''' Darby 3K source.
	''' </summary>
	Public WithEvents LBL_PlusDynamicLosses As System.Windows.Forms.Label
	
	Private Sub LoadDataIntoSummary()
		' In EXE_Mode a runtime error skips to the next statement, so a bad grid row or lookup
		' leaves a partial summary instead of raising.
		If EXE_Mode Then On Error Resume Next
		Dim I As Integer
		Dim J As Integer
		Dim ACat As CAddLoss.addlossCatEnum
		Dim bDynamic As Boolean
		Dim strDisplay As String
		Dim dblSpecialOutput As Double
		
		' The flag builds up over every category in the scan and is read only after the list is
		' finished.
		bDynamic = False
		
		With LST_Summary
			' BindStart and BindEnd bracket the whole batch of AFTListAdd calls, so an early exit
			' added between them would leave the pair unbalanced.
			.BindStart()
			' Scan through the categories
			For ACat = CAddLoss.addlossCatEnum.addlossCatElbow To CAddLoss.addlossCatEnum.addlossCatFlange
				' If there are any K-Factors for this category, report it here
				If mvarCatCount(ACat) > 0 Then
					' Print out the category name
					If .AFTList.Count > 0 Then
						' The blank separator, tagged -1, goes in only when rows already exist, so
						' the list never starts with an empty line.
						.AFTListAdd("", -1)
					End If
					' A heading's tag is the negated category value, for example -3 for enum value
					' 3, while item rows carry the non-negative manager index J.
					.AFTListAdd(ToUpperAFT(COMPDATA.AddLossMgr.GetAddLossCatText(ACat, 0)), -CInt(ACat))
					Select Case ACat
						Case CAddLoss.addlossCatEnum.addlossCatChkValve
							For I = 1 To GRD_AddLoss_CheckValves.Rows - 1
								' Column 1 holds the quantity, and only rows whose quantity
								' converts to a positive integer appear in the summary.
								If CInteger(GRD_AddLoss_CheckValves.TextMatrix(I, 1), False) > 0 Then
									' Only rows whose RowData starts with "i" are tied to a
									' manager item; J comes from the rest of that text via RightX
									' and indexes AddLossMgr.
									If VB.Left(CStr(GRD_AddLoss_CheckValves.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_CheckValves.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										' A dynamic-K item or a flange-category item shows the
										' special output text in the K column; any other item
										' shows the column-2 cell data formatted "###0.00", so 0.5
										' becomes "0.50" and 1234.567 becomes "1234.57".
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_CheckValves.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										' Each row is name, tab, K text, tab, quantity, and the
										' tab stops are applied by SetListTabs at the end.
										strDisplay = strDisplay + vbTab + GRD_AddLoss_CheckValves.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
										' Only the check valve, elbow and valve branches raise the
										' Darby 3K flag; the entrance/exit, flange, orifice and
										' other branches do not.
										If COMPDATA.AddLossMgr.AddLossItem(J).Source = CAddLoss.addlossSourceEnum.addlossSourceDarby3K Then
											bDynamic = True
										End If
									End If
								End If
							Next I
						' Elbows follow the check-valve pattern, including the Darby 3K check.
						Case CAddLoss.addlossCatEnum.addlossCatElbow
							For I = 1 To GRD_AddLoss_Bends.Rows - 1
								If CInteger(GRD_AddLoss_Bends.TextMatrix(I, 1), False) > 0 Then
									If VB.Left(CStr(GRD_AddLoss_Bends.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_Bends.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_Bends.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										strDisplay = strDisplay + vbTab + GRD_AddLoss_Bends.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
										If COMPDATA.AddLossMgr.AddLossItem(J).Source = CAddLoss.addlossSourceEnum.addlossSourceDarby3K Then
											bDynamic = True
										End If
									End If
								End If
							Next I
						' Entrance/exit rows use the same layout but never set bDynamic.
						Case CAddLoss.addlossCatEnum.addlossCatEntExit
							For I = 1 To GRD_AddLoss_EntranceExits.Rows - 1
								If CInteger(GRD_AddLoss_EntranceExits.TextMatrix(I, 1), False) > 0 Then
									If VB.Left(CStr(GRD_AddLoss_EntranceExits.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_EntranceExits.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_EntranceExits.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										strDisplay = strDisplay + vbTab + GRD_AddLoss_EntranceExits.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
									End If
								End If
							Next I
						' Flange rows always take the special output text through the category
						' test, even when IsDynamicK is false.
						Case CAddLoss.addlossCatEnum.addlossCatFlange
							For I = 1 To GRD_AddLoss_Flanges.Rows - 1
								If CInteger(GRD_AddLoss_Flanges.TextMatrix(I, 1), False) > 0 Then
									If VB.Left(CStr(GRD_AddLoss_Flanges.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_Flanges.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_Flanges.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										strDisplay = strDisplay + vbTab + GRD_AddLoss_Flanges.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
									End If
								End If
							Next I
						' Orifices use the same layout without the Darby 3K check.
						Case CAddLoss.addlossCatEnum.addlossCatOrifice
							For I = 1 To GRD_AddLoss_Orifices.Rows - 1
								If CInteger(GRD_AddLoss_Orifices.TextMatrix(I, 1), False) > 0 Then
									If VB.Left(CStr(GRD_AddLoss_Orifices.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_Orifices.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_Orifices.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										strDisplay = strDisplay + vbTab + GRD_AddLoss_Orifices.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
									End If
								End If
							Next I
						' Items in the "other" category use the same layout without the Darby 3K
						' check.
						Case CAddLoss.addlossCatEnum.addlossCatOther
							For I = 1 To GRD_AddLoss_Others.Rows - 1
								If CInteger(GRD_AddLoss_Others.TextMatrix(I, 1), False) > 0 Then
									If VB.Left(CStr(GRD_AddLoss_Others.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_Others.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_Others.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										strDisplay = strDisplay + vbTab + GRD_AddLoss_Others.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
									End If
								End If
							Next I
						' Valves repeat the full pattern, including the Darby 3K check that can
						' reveal the dynamic-losses label.
						Case CAddLoss.addlossCatEnum.addlossCatValve
							For I = 1 To GRD_AddLoss_Valves.Rows - 1
								If CInteger(GRD_AddLoss_Valves.TextMatrix(I, 1), False) > 0 Then
									If VB.Left(CStr(GRD_AddLoss_Valves.RowData(I)), 1) = "i" Then
										J = CInteger(RightX(CStr(GRD_AddLoss_Valves.RowData(I)), 1), False)
										strDisplay = COMPDATA.AddLossMgr.AddLossItem(J).GetDisplayName(2, True)
										If COMPDATA.AddLossMgr.AddLossItem(J).IsDynamicK Then
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										ElseIf COMPDATA.AddLossMgr.AddLossItem(J).Category = CAddLoss.addlossCatEnum.addlossCatFlange Then 
											strDisplay = strDisplay + vbTab + GetSpecialOutputText(GetSpecialOutputFlags(3, False))
										Else 
											strDisplay = strDisplay + vbTab + VB6.Format(GRD_AddLoss_Valves.Cell(CellPropertySettings.flexcpData, I, 2), "###0.00")
										End If
										strDisplay = strDisplay + vbTab + GRD_AddLoss_Valves.TextMatrix(I, 1)
										.AFTListAdd("    " + strDisplay, J)
										If COMPDATA.AddLossMgr.AddLossItem(J).Source = CAddLoss.addlossSourceEnum.addlossSourceDarby3K Then
											bDynamic = True
										End If
									End If
								End If
							Next I
					End Select
				End If
			Next ACat
			' Element 0 of mvarTotalCatK gates the special section, independently of the
			' per-category counts used above.
			If mvarTotalCatK(0) > 0 Then
				If .AFTList.Count > 0 Then
					.AFTListAdd("", -1)
				End If
				' The special heading is tagged ACStartTag rather than a negated category, which
				' keeps it in the tag range of its own items.
				.AFTListAdd(ToUpperAFT(COMPDATA.AddLossMgr.GetAddLossCatText(CAddLoss.addlossCatEnum.addlossCatSpecial, 1)), ACStartTag)
				For I = 0 To LST_PipeLosses.Items.Count - 1
					.AFTListAdd("    " + VB6.GetItemString(LST_PipeLosses, I), ACStartTag + I + 1)
				Next I
			End If
			.BindEnd()
		End With
		
		' The label is reset on every call, so it hides again once no Darby 3K item remains
		' listed.
		LBL_PlusDynamicLosses.Visible = bDynamic
		' Tabs are set after the list is filled so the tab-separated columns line up.
		SetListTabs()
		
	End Sub
End Class
