' Builds the multi-scenario cost report grid on the output form, with one row per pipe, per
' pipe-loss item and per junction taken from the multi-scenario output lists. A first pass fills
' three parallel arrays holding each line's kind, its source index and a group number that changes
' whenever the object tag changes. A second pass walks those lines and computes every displayed
' cost column through GetObjCostValue and the unit converters. Each row is tab-joined into the
' grid, coloured by scenario, and marked as an outline subtotal where a new group starts. Header
' captions, the units note and the column alignment are written last, once the column order is
' known.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Partial Module SolveMod
	
	Private Sub DispCostReportMultiScenario() 
		Dim CostTypeID() As Integer
		Dim CostTypeEnum() As optobjCostTypeEnum
		Dim ColText() As String
		Dim ColUnits() As String
		
		Dim CostLevelID As Integer
		Dim TitleRowItems As Integer
		Dim LastItemLabel As String
		Dim RValue As Single
		Dim ObjFoundAndLoaded As Boolean
		Dim JctPipeLines() As Integer
		Dim JctPipeLineIndexes() As Integer
		Dim JctPipeLineTagNumber() As Integer
		Dim ObjType As COMPDATA.objtypesEnum
		
		Dim NumDataLines As Integer
		Dim [CType] As Integer
		Dim s As String
		Dim FirstLine As String
		Dim SecondLine As String
		
		Dim VarVal As Single
		Dim ParamID As Integer
		Dim IndentText As String
		Dim p As Integer
		Dim SC As Integer
		Dim JctIndex As Integer
		Dim FileIndex As Integer
		Dim TotalVal As Single
		Dim COI As Integer
		Dim WholeUnits As COMPDATA.unitstyleEnum
		Dim ScenarioColor As Color
		Dim ParamText As String
		Dim ConvVarVal As Single
		Dim ExcludeZeroValues As Boolean
		Dim ShowOnlyOptimizedItems As Boolean
		Dim HighlightOptPipes As Boolean
		Dim ShowOnlyPipeAndFittingTotals As Boolean
		Dim GroupPipesByScenario As Boolean
		Dim NumFields As Integer
		Dim NumCols As Integer
		Dim ScenIndex As Integer
		Dim SaveScenIndex As Integer
		Dim i As Integer
		
		ShowOnlyOptimizedItems = (OutputData.ShowOptOnly <> 0)
		HighlightOptPipes = (OutputData.HighlightOpt <> 0)
		ExcludeZeroValues = (OutputData.DontShowZeroCost <> 0)
		GroupPipesByScenario = (OutputData.GroupPipeCosts <> 0)
		ShowOnlyPipeAndFittingTotals = (OutputData.ShowSubTotalsOnly <> 0)
		WholeUnits = OutputData.UnitStyle
		NumFields = OutputData.ItemsNumDecimal
		ParamText = BuildFormatString(NumFields)

		IndentText = Space(5)
		
		' Upper bound on report lines: each pipe can yield a pipe line and a loss line, and each
		' junction yields one line. For example, 3 pipes and 2 junctions give 8 slots, and the
		' arrays below are filled from index 1 up to that count.
		TitleRowItems = 2 * MSPipeOutput.NumItems + MSJctOutput.NumItems
		If TitleRowItems = 0 Then
			With FORMOutput.GRD_CostReport
				.Clear()
				.Rows = 1
				.Col = 1
			End With
			Exit Sub
		End If
		
		ReDim JctPipeLines(TitleRowItems)
		ReDim JctPipeLineIndexes(TitleRowItems)
		ReDim JctPipeLineTagNumber(TitleRowItems)
		NumDataLines = 0
		CostLevelID = 1
		' A cost level of zero means no cost data is shown, so the grid is reduced to a bare
		' header row.
		If CostSettings.CostLevel = 0 Then
			With FORMOutput.GRD_CostReport
				.Clear()
				.Rows = 1
				.Col = 1
			End With
			Exit Sub
		End If
		' Line kinds used throughout are 1 = junction, 2 = pipe and 5 = pipe additional loss.
		' CostLevelID starts at 1 and goes up each time the tag differs from the previous line's,
		' which gives consecutive lines with the same tag a shared group number.
		For i = 1 To MSPipeOutput.NumItems
			NumDataLines = NumDataLines + 1
			JctPipeLines(NumDataLines) = 2 'Pipe
			JctPipeLineIndexes(NumDataLines) = i
			If i > 1 Then
				If MSPipeOutput.ObjTag(JctPipeLineIndexes(NumDataLines)) <> MSPipeOutput.ObjTag(JctPipeLineIndexes(NumDataLines - 1)) Then CostLevelID = CostLevelID + 1
			End If
			JctPipeLineTagNumber(NumDataLines) = CostLevelID
			' When grouping by scenario, a loss line is placed straight after its pipe and shares
			' that pipe's group number.
			If GroupPipesByScenario = True Then
				SaveScenIndex = MSPipeOutput.CurrentScenarioObjIndex(i)
				If AddnlLossExist(SaveScenIndex) Then
					NumDataLines = NumDataLines + 1
					JctPipeLines(NumDataLines) = 5 'Add'nl Loss
					JctPipeLineIndexes(NumDataLines) = i
					JctPipeLineTagNumber(NumDataLines) = CostLevelID
				End If
			End If
		Next i
		For i = 1 To MSJctOutput.NumItems
			NumDataLines = NumDataLines + 1
			JctPipeLines(NumDataLines) = 1 'Junction
			JctPipeLineIndexes(NumDataLines) = i
			If i > 1 Then
				If MSJctOutput.ObjTag(JctPipeLineIndexes(NumDataLines)) <> MSJctOutput.ObjTag(JctPipeLineIndexes(NumDataLines - 1)) Then CostLevelID = CostLevelID + 1
			Else
				CostLevelID = CostLevelID + 1
			End If
			JctPipeLineTagNumber(NumDataLines) = CostLevelID
		Next i
		' Without grouping, loss lines go after all junctions. The first of them starts a new
		' group because the line before it is not a loss line, and later ones split on tag
		' changes. This reads JctPipeLineIndexes(i) for the first NumPipes entries, which at this
		' point are the pipe lines in order.
		If GroupPipesByScenario = False Then
			For i = 1 To MSPipeOutput.NumItems
				SaveScenIndex = MSPipeOutput.CurrentScenarioObjIndex(JctPipeLineIndexes(i))
				If AddnlLossExist(SaveScenIndex) Then
					NumDataLines = NumDataLines + 1
					JctPipeLines(NumDataLines) = 5 'Add'nl Loss
					JctPipeLineIndexes(NumDataLines) = i
					If JctPipeLines(NumDataLines - 1) = 5 Then
						If MSPipeOutput.ObjTag(JctPipeLineIndexes(NumDataLines)) <> MSPipeOutput.ObjTag(JctPipeLineIndexes(NumDataLines - 1)) Then CostLevelID = CostLevelID + 1
					Else
						CostLevelID = CostLevelID + 1
					End If
					JctPipeLineTagNumber(NumDataLines) = CostLevelID
				End If
			Next i
		End If
		
		' Empty guard: if no line was produced, the grid is cleared the same way as in the earlier
		' exits.
		If NumDataLines = 0 Then
			With FORMOutput.GRD_CostReport
				.Clear()
				.Rows = 1
				.Col = 1
			End With
			Exit Sub
		End If
		
		' The user-chosen display order sets which cost parameters become columns and in what
		' order. GridColumn records the grid column each parameter lands in.
		NumCols = OutputData.NumCostReportParamsUsed
		ReDim CostTypeID(NumCols)
		ReDim CostTypeEnum(NumCols)
		ReDim ColText(NumCols)
		ReDim ColUnits(NumCols)
		
		s = Optimization.CostSettings.UserCostUnits
		'Make sure we have valid units
		If UnitsExist(s) = False Then
			Call SetUserCostReportUnits()
			s = CostSettings.UserCostUnits
		End If
		For p = 1 To NumCols
			CostTypeID(p) = OutputData.DisplayOrderCostReport(p).ParamID
			ColUnits(p) = s
			OutputData.DisplayOrderCostReport(p).GridColumn = p
			' Only parameter IDs that map to an objective cost type get an enum value. IDs 1, 2,
			' 12, 16 and 17 (type, name and the subtotals) are worked out in this routine and keep
			' 0.
			Select Case CostTypeID(p)
				Case 10 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypeMaterial
				Case 11 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypeInstallation
				Case 13 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypeMaintenance
				Case 15 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypeOperation
				Case 20 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypeFlowVolume
				Case 21 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypeInnerSurface
				Case 22 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypePipeWeight
				Case 23 : CostTypeEnum(p) = optobjCostTypeEnum.optobjCostTypePipeFluidWeight
				Case Else : CostTypeEnum(p) = 0
			End Select
		Next p
		
		' The grid is hidden while it is filled. Column 0 is the fixed label column and data
		' columns run from 1 to NumCols.
		With FORMOutput.GRD_CostReport
			.Visible = False
			.Clear()
			.Rows = 1
			
			[CType] = 1
			.FixedCols = [CType]
			.Cols = NumCols + [CType]
			
			' CostLevelID is reset to 0 and now tracks the group of the last row added. Because
			' group numbers start at 1, the first row added always counts as a group start.
			CostLevelID = 0
			
			.InitAFTGrid(FORMOutput.Name, True)
			
			For i = 1 To NumDataLines
				If JctPipeLines(i) = 2 Or JctPipeLines(i) = 5 Then 'Object is a Pipe
					If JctPipeLines(i) = 2 Then
						LastItemLabel = IndentText & "P" & MSPipeOutput.DispText(JctPipeLineIndexes(i))
					ElseIf JctPipeLines(i) = 5 Then 'Add'nl Loss
						' The loss label puts the localised "Losses" tag just after the first
						' space in the pipe's display text when there is one, and otherwise
						' appends it at the end.
						LastItemLabel = IndentText & "P" & MSPipeOutput.DispText(JctPipeLineIndexes(i)) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Losses") & ")"
						COI = InStr(MSPipeOutput.DispText(JctPipeLineIndexes(i)), " ")
						If COI > 0 Then
							LastItemLabel = IndentText & "P" & Left(MSPipeOutput.DispText(JctPipeLineIndexes(i)), COI)
							LastItemLabel = LastItemLabel & "(" & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Losses") & ") "
							LastItemLabel = LastItemLabel & RightX(MSPipeOutput.DispText(JctPipeLineIndexes(i)), COI)
						Else
							LastItemLabel = IndentText & "P" & MSPipeOutput.DispText(JctPipeLineIndexes(i)) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Losses") & ")"
						End If
					End If
					TotalVal = 0
					' The raw line kind (2 or 5) is passed as the last argument of
					' GetObjCostValue. It is the only input that differs between a pipe row and
					' its loss row.
					ObjType = JctPipeLines(i)
					SaveScenIndex = MSPipeOutput.CurrentScenarioObjIndex(JctPipeLineIndexes(i))
					ScenIndex = MSPipeOutput.MSOutScenIndex(JctPipeLineIndexes(i))
					FileIndex = MSOutputTransFileIndex(ScenIndex)
					SC = MSPipeOutput(JctPipeLineIndexes(i))
					' The object's name is read only when the row belongs to the scenario that is
					' loaded now. Rows from other scenarios show the not-available text.
					If MSPipeOutput.ScenIndex(JctPipeLineIndexes(i)) = ScenarioMgr.CurrentNumber Then ObjFoundAndLoaded = True Else ObjFoundAndLoaded = False
					For p = 1 To NumCols
						Select Case CostTypeID(p)
							Case 1
								VarVal = 0
								If JctPipeLines(i) = 2 Then
									ColText(p) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe")
								ElseIf JctPipeLines(i) = 5 Then 'Add'nl Loss
									ColText(p) = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Fitting")
								End If
							Case 2
								VarVal = 0
								If ObjFoundAndLoaded = True Then ColText(p) = PipeObj(SaveScenIndex).Name Else ColText(p) = GetSpecialOutputTextNA()
							' Money columns are stored in US dollars and scaled by the factor for
							' the chosen cost units. Engineering quantities (20–23) go through
							' their own converter instead.
							Case 10, 11, 13
								VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypePipe, SC, CostTypeEnum(p), ObjType)
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * VarVal
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
							Case 20, 21, 22, 23
								VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypePipe, SC, CostTypeEnum(p), ObjType)
								ConvVarVal = ConvertEngCostValue(CostTypeEnum(p), VarVal, ColUnits(p))
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
							' Subtotals are rebuilt from the cost types present among the
							' displayed columns, not from every cost type. For example, with only
							' Material and Maintenance displayed, the non-recurring subtotal holds
							' just Material because Installation has no column.
							Case 12 'Non-Recur Sub
								RValue = 0
								For ParamID = 1 To NumCols
									Select Case CostTypeID(ParamID)
										Case 10, 11 'Material, Installation
											VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypePipe, SC, CostTypeEnum(ParamID), ObjType)
										Case Else
											VarVal = 0
									End Select
									RValue = RValue + VarVal
								Next ParamID
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * RValue
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
								VarVal = RValue
							' Pipe and loss rows always show zero operation cost.
							Case 15  'Operation
								VarVal = 0
								ConvVarVal = 0
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
							' For pipe rows the recurring subtotal includes maintenance only,
							' since operation is zero for pipes.
							Case 16 'Recur Sub
								RValue = 0
								For ParamID = 1 To NumCols
									Select Case CostTypeID(ParamID)
										Case 13 'Maintenance
											VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypePipe, SC, CostTypeEnum(ParamID), ObjType)
										Case Else
											VarVal = 0
									End Select
									RValue = RValue + VarVal
								Next ParamID
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * RValue
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
								VarVal = RValue
							Case 17 'Total Subtotals
								RValue = 0
								For ParamID = 1 To NumCols
									Select Case CostTypeID(ParamID)
										Case 10, 11, 13 '10 = Material, 11 = Installation, 13 = Maintenance
											VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypePipe, SC, CostTypeEnum(ParamID), ObjType)
										Case Else
											VarVal = 0
									End Select
									RValue = RValue + VarVal
								Next ParamID
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * RValue
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
								VarVal = RValue
						End Select
						' TotalVal adds the unconverted values of every column, subtotals
						' included. It is used only to check whether the row is above zero for the
						' zero-cost filter.
						LastItemLabel = LastItemLabel & vbTab & ColText(p)
						TotalVal = TotalVal + VarVal
					Next p
				Else 'Object is a Junction
					
					' Junction rows follow the same column loop as pipes but always use the
					' junction cost type. The type column shows the localised junction type text.
					LastItemLabel = IndentText & "J" & MSJctOutput.DispText(JctPipeLineIndexes(i))
					TotalVal = 0
					JctIndex = MSJctOutput.CurrentScenarioObjIndex(JctPipeLineIndexes(i))
					ScenIndex = MSJctOutput.MSOutScenIndex(JctPipeLineIndexes(i))
					FileIndex = MSOutputTransFileIndex(ScenIndex)
					SC = MSJctOutput(JctPipeLineIndexes(i))
					
					If MSJctOutput.ScenIndex(JctPipeLineIndexes(i)) = ScenarioMgr.CurrentNumber Then ObjFoundAndLoaded = True Else ObjFoundAndLoaded = False
					For p = 1 To NumCols
						Select Case CostTypeID(p)
							Case 1
								VarVal = 0
								ColText(p) = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(JctObj(JctIndex).JctType))
							Case 2
								VarVal = 0
								If ObjFoundAndLoaded = True Then
									ColText(p) = JctObj(JctIndex).Name
								Else
									ColText(p) = GetSpecialOutputTextNA()
								End If
							Case 10, 11, 13, 15 '10 = Material, 11 = Installation, 13 = Maintenance, 15 = Operation
								VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypeJct, SC, CostTypeEnum(p), COMPDATA.objtypesEnum.objtypePipe)
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * VarVal
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
							Case 12 'Non-Recur Sub
								RValue = 0
								For ParamID = 1 To NumCols
									Select Case CostTypeID(ParamID)
										Case 10, 11 '10 = Material, 11 = Installation
											VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypeJct, SC, CostTypeEnum(ParamID), COMPDATA.objtypesEnum.objtypePipe)
										Case Else
											VarVal = 0
									End Select
									RValue = RValue + VarVal
								Next ParamID
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * RValue
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
								VarVal = RValue
							' Unlike pipes, a junction's recurring subtotal and total also include
							' operation cost when that column is displayed.
							Case 16 'Recur Sub
								RValue = 0
								For ParamID = 1 To NumCols
									Select Case CostTypeID(ParamID)
										Case 13, 15 '13 = Maintenance, 15 = Operation
											VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypeJct, SC, CostTypeEnum(ParamID), COMPDATA.objtypesEnum.objtypePipe)
										Case Else
											VarVal = 0
									End Select
									RValue = RValue + VarVal
								Next ParamID
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * RValue
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
								VarVal = RValue
							Case 17 'Total Subtotals
								RValue = 0
								For ParamID = 1 To NumCols
									Select Case CostTypeID(ParamID)
										Case 10, 11, 13, 15
											VarVal = GetObjCostValue(FileIndex, COMPDATA.objtypesEnum.objtypeJct, SC, CostTypeEnum(ParamID), COMPDATA.objtypesEnum.objtypePipe)
										Case Else
											VarVal = 0
									End Select
									RValue = RValue + VarVal
								Next ParamID
								ConvVarVal = UNITS.Convert_From_USDollars(ColUnits(p)) * RValue
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
								VarVal = RValue
							' Engineering quantity columns apply to pipes only, so junctions show
							' zero there.
							Case 20, 21, 22, 23
								VarVal = 0
								ConvVarVal = 0
								ColText(p) = FormatCostValue(ConvVarVal, WholeUnits, , ParamText)
						End Select
						LastItemLabel = LastItemLabel & vbTab & ColText(p)
						TotalVal = TotalVal + VarVal
					Next p
				End If
				' When subtotals-only display is on, this condition is false for every line and no
				' data row is added. Otherwise a row is skipped only when zero-cost hiding is on
				' and its summed value is not above zero.
				If ShowOnlyPipeAndFittingTotals = False AndAlso (TotalVal > 0 Or ExcludeZeroValues = False) Then
					.AddItem(LastItemLabel)
					.InitCellDataStructForRow(.Rows - 1)
					' The whole data range of the new row takes the colour of the scenario it came
					' from.
					ScenarioColor = MSOutputScenarioColor(ScenIndex)
					Call SetGridCellColor(FORMOutput.GRD_CostReport, ScenarioColor, .Rows - 1, 1, .Rows - 1, .Cols - 1)
					' A change in group number from the last added row marks this row as an
					' outline subtotal node. Skipped rows do not update CostLevelID, so a group
					' whose first lines were filtered out is marked at its first visible row.
					If JctPipeLineTagNumber(i) <> CostLevelID Then
						.OutlineCol = 0
						.OutlineBar = OutlineBarSettings.flexOutlineBarSimple
						.IsSubtotal(.Rows - 1) = True
						.Row = .Rows - 1
						.RowSel = .Rows - 1
						.Col = 0
						.ColSel = .Cols - 1
					Else
						.IsSubtotal(.Rows - 1) = False
					End If
					' Recorded only for rows actually added, so the next comparison is against the
					' last visible row.
					CostLevelID = JctPipeLineTagNumber(i)
				End If
			Next i
		End With
		
		With FORMOutput.GRD_CostReport
			' The top-left header cell names the table's cost units, adding the unit style text
			' when values are not shown in whole units.
			LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Table Units") & ":" & vbCrLf & s
			If WholeUnits <> COMPDATA.unitstyleEnum.unitstyleWholeUnits Then
				LastItemLabel = LastItemLabel & " " & "(" & UNITS.GetUnitStyleText(WholeUnits) & ")"
			End If
			.TextMatrix(0, [CType] - 1) = LastItemLabel
			' Label column alignment is set only when at least one data row exists.
			If .Rows > 1 Then SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.LeftBottom, 0, 1)
			SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.CenterBottom, [CType] - 1, 1, TextAlignEnum.CenterCenter)
			' Header captions follow the same parameter IDs as the data columns. Grid column p +
			' [CType] - 1 equals p here, because [CType] is 1.
			For p = 1 To NumCols
				Select Case CostTypeID(p)
					Case 1
						.TextMatrix(0, p + [CType] - 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type")
						SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.LeftBottom, p + [CType] - 1, 1, TextAlignEnum.CenterCenter)
					Case 2
						.TextMatrix(0, p + [CType] - 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Name")
						SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.LeftBottom, p + [CType] - 1, 1, TextAlignEnum.CenterCenter)
					' With header wrapping on, the cost type name is split into two lines and the
					' first part is looked up as a language string.
					Case 10, 11, 13, 15, 20, 21, 22, 23
						If OutputData.WrapHeaders = 0 Then
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, GetObjectiveCostTypeNameFromID(CostTypeEnum(p), False))
						Else
							Call SplitTextInTwo(GetObjectiveCostTypeName(CostTypeEnum(p), False), FirstLine, SecondLine)
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, FirstLine)
							If Len(SecondLine) > 0 Then
								LastItemLabel = LastItemLabel & vbCrLf & SecondLine
							Else
								LastItemLabel = LastItemLabel
							End If
						End If
						.TextMatrix(0, p + [CType] - 1) = LastItemLabel
						SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, p + [CType] - 1, 1, TextAlignEnum.CenterCenter)
					' The subtotal captions are made of two language strings, joined by a space
					' or, when wrapping, by a line break.
					Case 12
						If OutputData.WrapHeaders = 0 Then
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Non-Recurring") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total")
						Else
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Non-Recurring") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total")
						End If
						.TextMatrix(0, p + [CType] - 1) = LastItemLabel
						SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, p + [CType] - 1, 1, TextAlignEnum.CenterCenter)
					Case 16
						If OutputData.WrapHeaders = 0 Then
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Recurring") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total")
						Else
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Recurring") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total")
						End If
						.TextMatrix(0, p + [CType] - 1) = LastItemLabel
						SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, p + [CType] - 1, 1, TextAlignEnum.CenterCenter)
					' The total caption is the same whether or not wrapping is on.
					Case 17
						If OutputData.WrapHeaders = 0 Then
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "TOTAL")
						Else
							LastItemLabel = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "TOTAL")
						End If
						.TextMatrix(0, p + [CType] - 1) = LastItemLabel
						SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, p + [CType] - 1, 1, TextAlignEnum.CenterCenter)
				End Select
			Next p
			' Column widths are fitted to the final content. The selection is then cleared and the
			' view scrolled back to the first data row and column.
			.AutoSizeCols()
			.Row = -1
			.Col = -1
			.TopRow = 1
			.LeftCol = 1
		End With
	End Sub
End Module
