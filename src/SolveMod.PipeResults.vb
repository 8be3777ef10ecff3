' Builds the pipe results tables on the output form from the pipe parameters chosen in the output
' display order. DispPipeResults turns each selected parameter into one column and assembles each
' pipe's row as a tab-joined string before writing it to the grid. It then passes control to the
' axial point, transient, heat transfer, sizing, constraint and database source displays. When
' more than one pure fluid is present, it builds a separate composition grid with per-fluid
' columns. SetupOutput decides whether tab pages are created and headers rewritten, and TimeStep
' selects which time step's values and header text are shown.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

#Region "Solver1"

#Region "Output Results Routines"
	''' <summary>
	''' SetupOutput True builds the tab pages and header text with direct redraw; False refills the
	''' existing grids with redraw suppressed until the end. TimeStep of -1 (or any negative value)
	''' gives the plain "Pipe" corner header; a non-negative value adds the time text above it.
	''' </summary>
	Private Sub DispPipeResults(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

		Dim GridTab As C1.Win.C1Command.C1DockingTabPage
		Dim p As Integer
		Dim Temp2 As Double()
		Dim TempMin As Double
		Dim Temp As Double()
		Dim Headers As String()
		Dim ParID As Integer()
		Dim Counter As Integer
		Dim UnitStr As String()
		Dim Conversion As Single
		Dim i As Integer
		Dim Rows As String()
		Dim ColUsed As Integer
		Dim r As Integer
		Dim ItemsPresent As Integer
		Dim OrigNumRows As Integer
		Dim JunctionIndex As Integer()
		Dim ImportanceOrder As Integer() 'Heirarchy
		Dim Tempmax As Double
		Dim Form As System.Windows.Forms.Form
		Dim PressData As String
		Dim Excel As Object
		Dim x As Integer
		Dim Offset As Integer
		Dim RowCount As Integer
		Dim OrigLength As Integer
		Dim Row As Integer
		Dim Cell As Integer
		Dim tempstatus As Boolean
		Dim Temps As Double()
		Dim ItemsPerTable As Integer
		Dim Digits As Integer
		Dim CellStr As String
		Dim TableFormat As Short
		Dim PageNums As Boolean
		Dim StartNum As Integer
		Dim PrintToPageStr As String
		Dim Separate As Boolean
		Dim CellMinMax As Boolean
		Dim TotalCol1 As Integer
		Dim MinMaxOption As Integer
		Dim MinMaxOptionDel As Integer
		Dim MaxStr As String
		Dim MinStr As String
		Dim ParName As Integer
		Dim UnitAbbrev As String
		Dim MaxValue As Double
		Dim MinValue As Double
		Dim ScenarioParIndex As Integer
		Dim NumColReq As Integer
		Dim WraparoundStyle As Integer
		Dim PipeParID As Integer()
		Dim TextString As String
		Dim Counter4 As Integer
		Dim WraparoundSize As Integer
		Dim RowNum As Integer
		Dim Use3LineHeader As Boolean
		Dim Counter2 As Integer
		Dim ItemsInParamArray As Integer
		Dim DispArr() As DispTypeEnum
		Dim Param As Integer
		Dim ExtraWidth As Integer
		Dim NumCols As Integer
		Dim Units As String
		Dim tmp_ky As String
		Dim CurColWidth As Integer
		Dim NonFNColWidth As Integer
		Dim TotalWidth As Integer
		Dim Diff As Integer
		Dim ExtraCols As Integer
		Dim ShowOutput As Boolean
		Dim ExtraColsOption As Integer
		Dim TempArr() As Integer
		Dim UnitArr() As String
		Dim fn As Integer
		Dim DispRows() As String
		Dim NumRowReq As Integer
		Dim MTActualLen As Integer
		Dim MSProcessed As Boolean
		Dim Pipet As Integer
		Dim fnTemp As Integer
		Dim LastMSIndex As Integer
		Dim ScenarioColor As System.Drawing.Color
		Dim MultiScenario As Boolean
		Dim TempMin2 As Double
		Dim Temp3 As Double()
		Dim PipeIndex As Integer()
		Dim lColor As System.Drawing.Color
		Dim ShowScenarioFormat As Boolean
		Dim FluidIndex() As Integer
		Dim UnitIndex As Integer
		Dim tmp_arr() As String
		Dim n As Integer

		'Output Options
		If SetupOutput Then FORMOutput.ClearFormOutputCtrls(2)

		' Both flags always take the same value, driven only by whether multi-scenario display is
		' switched on.
		If COMPDATA.OutputData.MultiScenDisplay = 0 Then
			MultiScenario = False
			ShowScenarioFormat = False
		Else
			MultiScenario = True
			ShowScenarioFormat = True
		End If

		' With no pipe parameters selected, the main grid and axial points are skipped, but the
		' jump lands on EndOfPipeOutput, so the transient, heat transfer, sizing, database and
		' composition parts still run.
		If COMPDATA.OutputData.NumPipeParamsUsed = 0 Then GoTo EndOfPipeOutput

		FORMMDI.displayStatus("Preparing Output -- Pipe Results")
		System.Windows.Forms.Application.DoEvents()

		' Both arrays are 1-based, with index 0 unused; Counter, the number of columns actually
		' filled, can never exceed NumPipeParamsUsed.
		ReDim ParID(COMPDATA.OutputData.NumPipeParamsUsed)
		ReDim UnitStr(COMPDATA.OutputData.NumPipeParamsUsed)

		Counter = 0
		' IDs 56, 57, 116 to 120 and 122 get GridColumn 0 and no main-grid column; every other ID
		' gets the next column number. Example: display order 4, 56, 7 gives ParID(1)=4,
		' ParID(2)=7 and GridColumn values 1, 0, 2.
		For x = 1 To COMPDATA.OutputData.NumPipeParamsUsed
			Select Case COMPDATA.OutputData.DisplayOrderPipe(x).ParamID
				Case 56, 57

					COMPDATA.OutputData.DisplayOrderPipe(x).GridColumn = 0

				Case 116, 117, 118, 119, 120, 122

					COMPDATA.OutputData.DisplayOrderPipe(x).GridColumn = 0

				Case Else


					Counter = Counter + 1
					ParID(Counter) = COMPDATA.OutputData.DisplayOrderPipe(x).ParamID
					UnitStr(Counter) = COMPDATA.OutputData.DisplayOrderPipe(x).OutputDisplayUnits
					COMPDATA.OutputData.DisplayOrderPipe(x).GridColumn = Counter
			End Select
		Next x

		' Unlike the GoTo paths above, an empty item list leaves the routine entirely, skipping
		' every later section including the transient and database tabs.
		ItemsPresent = MSPipeOutput.NumItems
		If ItemsPresent = 0 Then Exit Sub

		' Row 0 is the header row, so the grid needs one row more than there are pipes.
		OrigNumRows = ItemsPresent + 1
		If Counter = 0 Then
			GoTo EndOfPipeOutput
		End If

		With FORMOutput.GRD_PipeOutput
			.Tag = FORMOutput.GridTagPipe
			.Dock = System.Windows.Forms.DockStyle.Fill
			'Initialize the grid
			.InitAFTGrid(FORMOutput.Name, True)
			'Freeze the screen
			If SetupOutput Then
				' Direct redraw is used during setup; otherwise drawing is suppressed here and
				' restored after the grid is filled, to avoid repainting per cell.
				.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
			Else
				.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone
			End If

			.Rows = OrigNumRows
			If OrigNumRows = 1 Then
				'Show no recs
				.Height = 15
				.Enabled = False
				Exit Sub
			End If
			ReDim Rows(ItemsPresent)
			'Set total cols
			.Cols = Counter + 1
			.Enabled = True
		End With

		' The Pipes and Axial Points tab pages are created only on setup; a refresh call reuses
		' the pages already on the strip.
		If SetupOutput Then
			With FORMOutput.TAB_PipeOutput
				.Visible = False
			End With
			GridTab = New C1.Win.C1Command.C1DockingTabPage
			With GridTab
				.Name = "Pipe_Output_Table"
				.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipes", "", "", "", "")
				.Tag = ToSTR(0)
				.Controls.Add(FORMOutput.GRD_PipeOutput)
				.BackColor = System.Drawing.SystemColors.Control
			End With
			FORMOutput.TAB_PipeOutput.TabPages.Add(GridTab)

			GridTab = New C1.Win.C1Command.C1DockingTabPage
			With GridTab
				.Name = "Axial_Points_Table"
				.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Axial Points", "", "", "", "")
				.Tag = ToSTR(-1)
				.Controls.Add(FORMOutput.GRD_PipeInternal)
			End With
			FORMOutput.GRD_PipeInternal.Dock = System.Windows.Forms.DockStyle.Fill
			FORMOutput.TAB_PipeOutput.TabPages.Add(GridTab)
		End If


		' Each pass appends one column's value plus a tab to every row string, so after the loop
		' each row holds all parameter values in column order with a trailing tab.
		For x = 1 To Counter
			If COMPDATA.PipeOutputParams(ParID(x)).TextOnlyOutput Then
				ReDim tmp_arr(ItemsPresent)
				' Text-only parameters come from the input variables, not from the solver output,
				' and are not min/max formatted.
				GetPipeInputVars(tmp_arr, ParID(x), -1, 0, -1)
				For r = 1 To ItemsPresent
					Rows(r) = Rows(r) & tmp_arr(r) & vbTab
				Next r
			Else
				ReDim Temp(ItemsPresent)
				GetPipeOutputVars(Temp, ParID(x), UnitStr(x), -1, False, True, TimeStep, MultiScenario, 3)
				' The column's minimum and maximum absolute values are passed to FormattedNumber,
				' so every cell in that column is formatted against the same range.
				Find_MaxMin_AbsoluteValues_In_Array(Temp, ItemsPresent, TempMin, Tempmax)
				For r = 1 To ItemsPresent
					If ParID(x) = 89 Then
						' Parameter 89 is always written in scientific notation with Digits
						' significant digits; for example Digits = 4 gives the format "0.000E+00".
						PressData = "0." & New String("0"c, COMPDATA.OutputData.Digits - 1) & "E+00"
						Rows(r) = Rows(r) & VB6.Format(Temp(r), PressData) & vbTab
					ElseIf Temp(r) > COMMON.GetSpecialOutputFlags(0, True) Then 'only some specific values are used for sorting in getpipeoutputvars
						Rows(r) = Rows(r) & FormattedNumber(Temp(r), TempMin, Tempmax, COMPDATA.OutputData.Digits) & vbTab
					Else
						Rows(r) = Rows(r) & GetSpecialOutputText(Temp(r)) & vbTab
					End If

				Next r
			End If
		Next


		Err.Clear()
		With FORMOutput.GRD_PipeOutput

			' If YOU ARE SETTING ANY ED VALUES DEPENDENT ON TIME AND WANT THE DATA TO FILL THE COLUMN AUTOMATICALLY, USE SETCELL, NOT .TEXTMATRIX
			' BECAUSE .TEXTMATRIX WON'T RECOGNIZE THE OTHER VALUES YET (MUST BE HANDLED "PAST TENSE"

			For r = 1 To ItemsPresent
				' The row label, with any special-condition symbol, is placed in front, so the
				' finished string runs from column 0 through the last parameter column.
				Rows(r) = GetRowTextWithSpclCondSymbol(COMPDATA.objtypesEnum.objtypePipe, r, MultiScenario, TimeStep) & vbTab & Rows(r)
				.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, r, 0, r, .Cols - 1) = Rows(r)
				.InitCellDataStructForRow(r)
				' RowData keeps the row's scenario object index; the outline loop below compares
				' consecutive values to find where a new group starts.
				.RowData(r) = MSPipeOutput.CurrentScenarioObjIndex(r)
			Next r
			.Row = 0
			.Col = 0

			' LastColDir Processing
			If TimeStep < 0 Then
				.TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")
			Else
				PressData = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "") & ":"
				PressData = PressData & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
				PressData = PressData & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")
				.TextMatrix(0, 0) = PressData
			End If

			For x = 1 To Counter
				.Col = x
				.Row = 0
				' Headers are rewritten only on setup. With WrapHeaders 0 the full header with
				' units is used; otherwise the header is wrapped to three lines only when the
				' unit-less header alone is wider than the column's data.
				If SetupOutput And COMPDATA.OutputData.WrapHeaders = 0 Then
					.Text = COMPDATA.PipeOutputParams(ParID(x)).HeaderText(UnitStr(x))
				ElseIf SetupOutput Then
					' Blanking the header and autosizing measures the data width alone, which
					' gives CurColWidth for the comparison below.
					.Text = ""
					.AutoSizeCol(x)
					CurColWidth = FORMOutput.GRD_PipeOutput.ColumnCollection(.Col).Width
					.Text = COMPDATA.PipeOutputParams(ParID(x)).HeaderNoUnits
					.AutoSizeCol(x)
					NonFNColWidth = FORMOutput.GRD_PipeOutput.ColumnCollection(.Col).Width
					If NonFNColWidth > CurColWidth Then
						.Text = COMPDATA.PipeOutputParams(ParID(x)).HeaderText3Lines(UnitStr(x))
					Else
						.Text = COMPDATA.PipeOutputParams(ParID(x))(UnitStr(x))
					End If
				End If
				.AutoSizeCol(x)
			Next x

			.Row = 0
			.Col = 0

			' In scenario format the label column is left-aligned and widened by AutoDetectCount
			' past its autosized width; otherwise it is centered.
			If ShowScenarioFormat Then
				CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
				.AutoSizeCol(0)
				.ColWidth(0) = .ColWidth(0) + AutoDetectCount
			Else
				CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
				.AutoSizeCol(0)
			End If


			'Set column data - part1
			For x = 1 To Counter
				' Numeric columns are right-aligned and text-only columns left-aligned; the last
				' argument applies to the header row.
				If Not COMPDATA.PipeOutputParams(ParID(x)).TextOnlyOutput Then
					CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, x, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
				Else
					CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, x, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
				End If

				With COMPDATA.PipeOutputParams(ParID(x))
					' ColData keeps the unit index for the column, or -1 when the parameter has no
					' unit type.
					If .UnitType >= 0 Then
						UnitIndex = GetUnitIndex(.UnitType, UnitStr(x))
					Else
						UnitIndex = -1
					End If
				End With
				.ColData(x) = UnitIndex
			Next x

			' Offset holds the previous row's scenario object index and starts at 0 before the
			' first row.
			Offset = 0
			For r = 1 To ItemsPresent

				'MULTI-SCENARIO
				If ShowScenarioFormat Then
					ScenarioColor = MSOutputScenarioColor(MSPipeOutput.MSOutScenIndex(r))
					' Only columns 1 through Counter are coloured, so the label column keeps its
					' own formatting.
					CommonControls.SetGridCellColor(FORMOutput.GRD_PipeOutput, ScenarioColor, r, 1, r, Counter)
				Else
					CommonControls.SetGridCellColor(FORMOutput.GRD_PipeOutput, System.Drawing.Color.White, r, 1, r, Counter)
				End If


				'Multi-Scenario parts
				If ShowScenarioFormat Then
					' A change in RowData starts a new outline group with a top border. Example:
					' RowData 1, 1, 2 marks rows 1 and 3 as subtotal rows; a first row with
					' RowData 0 would not be marked.
					If Offset <> .RowData(r) Then
						.OutlineCol = 0
						.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
						.IsSubtotal(r) = True
						.DrawTopBorder(r, 0, r, Counter, 1)
					Else
						.IsSubtotal(r) = False
					End If
					Offset = .RowData(r)
				End If
			Next r
			' The current cell is reset and the view scrolled back to the first data row and
			' column after filling.
			.Row = -1
			.Col = -1

			.TopRow = 1
			.LeftCol = 1
		End With

		'This cant be inside withend with grid. This is a slow process
		If SetupOutput = False Then FORMOutput.GRD_PipeOutput.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect

		' The axial point grid is filled only after the main pipe grid is complete.
		FORMMDI.displayStatus("Preparing Output -- Pipe Axial Points")
		System.Windows.Forms.Application.DoEvents()
		FillPipeAxialPointGrid(True)
' Reached after the main grid is finished, or directly when there are no pipe parameters or no
' main-grid columns.
EndOfPipeOutput:

		' The transient table is shown only for the transient analysis type with no transient
		' solver error, and only on setup; otherwise its tab is removed and its grid hidden.
		If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
			If SetupOutput Then DispPipeTransientResults()
		Else
			CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Pipe_Transient_Results")
			FORMOutput.GRD_TransientPipeOutput.Visible = False
		End If

		If IsHeatTransferModeled() Then
			'Calling SetupOutput in case of Detector, where only heat transfer output is displayed
			DispPipeHTOutput(SetupOutput)
		End If
		' Sizing output, constraints and discrete pipe sizes each check automated sizing
		' separately and run in this order.
		If IsAutomatedSizingUsedAny() Then
			DispPipeOptOutput()
		End If

		If IsAutomatedSizingUsedAny() Then
			' The constraint tab is added first and removed again if the filled grid has fewer
			' than two rows or columns, meaning nothing beyond headers.
			If Optimization.PipeConstraints.NumConstraintSets > 0 Then

				With FORMOutput.TAB_PipeOutput
					GridTab = New C1.Win.C1Command.C1DockingTabPage
					With GridTab
						.Name = "Pipe_Constraints"
						.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe Constraints", "", "", "", "")
						.Tag = ToSTR(-3)
						.Controls.Add(FORMOutput.GRD_PipeConstraints)
					End With
					FORMOutput.GRD_PipeConstraints.Dock = System.Windows.Forms.DockStyle.Fill
					.TabPages.Add(GridTab)
				End With

				'Call the Pipe Constraint Output Display Routine
				Optimization.DispPipeConstraintOutput(PipeIndexFromRow)

				With FORMOutput.GRD_PipeConstraints
					If .Rows < 2 Or .Cols < 2 Then
						'Remove tab
						CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Pipe_Constraints")
						.Visible = False
					End If
				End With
			Else
				FORMOutput.GRD_PipeConstraints.Visible = False
			End If
		End If
		'Check and display the discrete pipe sizes too
		If IsAutomatedSizingUsedAny() Then
			Optimization.CheckDiscretePipeSizes(PipeIndexFromRow)
		End If


		'Database used for input
		With FORMOutput.TAB_PipeOutput
			' This tab is built whether or not SetupOutput is set, and it is dropped after filling
			' if the grid has under two rows or columns.
			GridTab = New C1.Win.C1Command.C1DockingTabPage
			With GridTab
				.Name = "Database_Sources"
				.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Database Sources", "", "", "", "")
				.Tag = ToSTR(-5)
				.Controls.Add(FORMOutput.GRD_PipeDBSource)
				.BackColor = System.Drawing.SystemColors.Control
			End With
			FORMOutput.GRD_PipeDBSource.Dock = System.Windows.Forms.DockStyle.Fill
			FORMOutput.TAB_PipeOutput.TabPages.Add(GridTab)

			Call Optimization.DisplayPipeDBSources(PipeIndexFromRow)
			With FORMOutput.GRD_PipeDBSource
				If (.Rows < 2) Or (.Cols < 2) Then
					'Remove tab
					CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Database_Sources")
					.Visible = False
				End If
			End With
		End With


		' Counter is reused from here on to count the composition grid's columns.
		Counter = 0
		'Reset the grid visible to false
		FORMOutput.GRD_PipeComposition.Visible = False
		' The composition grid is hidden first, so it only becomes visible when a mixture of more
		' than one pure fluid is in use.
		If NumberOfPureFluids > 1 Then 'Display composition if and only if
			'mixture used
			FORMMDI.displayStatus("Preparing Output -- Pipe Composition Results")
			System.Windows.Forms.Application.DoEvents()

			ItemsPresent = MSPipeOutput.NumItems
			If ItemsPresent = 0 Then Exit Sub

			OrigNumRows = ItemsPresent + 1
			ReDim Rows(ItemsPresent)
			ReDim Headers(7 * NumberOfPureFluids + 2)
			ReDim ParID(7 * NumberOfPureFluids + 2)
			ReDim FluidIndex(7 * NumberOfPureFluids + 2)
			ReDim UnitStr(7 * NumberOfPureFluids + 2)

			Headers(0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")

			For x = 1 To COMPDATA.OutputData.NumPipeParamsUsed
				' Parameter 114 is a text column taken from the input variables and gives exactly
				' one column.
				If COMPDATA.OutputData.DisplayOrderPipe(x).ParamID = 114 Then 'Pipe bulk fluid composition
					Counter = Counter + 1
					Headers(Counter) = COMPDATA.PipeOutputParams(COMPDATA.OutputData.DisplayOrderPipe(x).ParamID).HeaderNoUnits
					ParID(Counter) = COMPDATA.OutputData.DisplayOrderPipe(x).ParamID
					FluidIndex(Counter) = 0
					UnitStr(Counter) = -1
					ReDim tmp_arr(ItemsPresent)
					GetPipeInputVars(tmp_arr, ParID(Counter), -1, 0, -1)
					For r = 1 To ItemsPresent
						' Composition rows put the tab before each new value instead of after, so
						' there is no trailing tab; an empty first value becomes a single space.
						If Len(Rows(r)) > 0 Then
							Rows(r) = Rows(r) & vbTab & tmp_arr(r)
						ElseIf Len(tmp_arr(r)) > 0 Then
							Rows(r) = tmp_arr(r)
						Else
							Rows(r) = " "
						End If
					Next r
				Else
					' For every other parameter Pipet runs from 0 to NumberOfPureFluids, giving
					' one column per fluid, with Pipet 0 as the "Total" column. Example: 2 fluids
					' and ID 4 give Total, fluid 1 and fluid 2; ID 56 jumps to 1 and gives two
					' columns.
					Pipet = 0
					ParName = COMPDATA.OutputData.DisplayOrderPipe(x).ParamID
					UnitAbbrev = COMPDATA.OutputData.DisplayOrderPipe(x).OutputDisplayUnits
					Do While Pipet <= NumberOfPureFluids
						Select Case ParName
							Case 4
								ReDim Temp(ItemsPresent)
								GetPipeOutputVars(Temp, ParName, UnitAbbrev, -1, False, True, TimeStep, MultiScenario, 3)
								' A fluid's column multiplies the total value by that fluid's
								' parameter 56 value, row by row; standard or normal flow units
								' are further scaled by the fluid's Rg_Prop over the pipe's
								' OutputRg(1).
								If Pipet > 0 Then
									ReDim Temp2(ItemsPresent)
									GetFluidPipeJctOutputValues(Temp2, TransObjTypeEnum.TransObjTypeFluidPipeInfo, 56, Pipet, -1, TimeStep, MultiScenario)
									For n = 1 To ItemsPresent
										If Temp(n) > COMMON.GetSpecialOutputFlags(0, True) And Temp2(n) > COMMON.GetSpecialOutputFlags(0, True) Then
											Temp(n) = Temp(n) * Temp2(n)
											If IsStdNormFlow(UnitAbbrev) Then Temp(n) = Temp(n) * Rg_Prop(Pipet) / PipeObj(n).OutputRg(1)
										ElseIf Temp2(n) <= COMMON.GetSpecialOutputFlags(0, True) Then
											Temp(n) = Temp2(n)
										End If
									Next n
								End If
							Case 56

								ReDim Temp(ItemsPresent)
								ReDim Temp2(ItemsPresent)
								If Pipet = 0 Then Pipet = 1
								GetFluidPipeJctOutputValues(Temp2, TransObjTypeEnum.TransObjTypeFluidPipeInfo, 56, Pipet, -1, TimeStep, MultiScenario)

								' The decimal conversion factor for the chosen unit is applied
								' only to real values, and flags pass through unchanged.
								Conversion = CodeBase.UNITS.Convert_From_decimal(UnitAbbrev)
								For n = 1 To ItemsPresent
									If Temp2(n) > COMMON.GetSpecialOutputFlags(0, True) Then
										Temp(n) = Conversion * Temp2(n)
									Else
										Temp(n) = Temp2(n)
									End If
								Next n
							Case 57

								ReDim Temp(ItemsPresent)
								ReDim Temp2(ItemsPresent)
								If Pipet = 0 Then Pipet = 1
								GetFluidPipeJctOutputValues(Temp2, TransObjTypeEnum.TransObjTypeFluidPipeInfo, 57, Pipet, -1, TimeStep, MultiScenario)

								Conversion = CodeBase.UNITS.Convert_From_decimal(UnitAbbrev)
								For n = 1 To ItemsPresent
									If Temp2(n) > COMMON.GetSpecialOutputFlags(0, True) Then
										Temp(n) = Conversion * Temp2(n)
									Else
										Temp(n) = Temp2(n)
									End If
								Next n
							Case 123, 124

								If Pipet = 0 Then Pipet = 1
								ReDim Temp(ItemsPresent)
								GetFluidPipeJctOutputValues(Temp, TransObjTypeEnum.TransObjTypeFluidPipeInfo, ParName, Pipet, -1, TimeStep, MultiScenario)
								For n = 1 To ItemsPresent
									If Temp(n) > COMMON.GetSpecialOutputFlags(0, True) Then
										' Temperatures are converted from the base unit to the
										' display unit; flagged entries are left as they are.
										Temp(n) = ConvertTemperature(Temp(n), "", UnitAbbrev)
									Else
										Temp(n) = Temp(n)
									End If
								Next n
							Case 125, 126

								If Pipet = 0 Then Pipet = 1
								ReDim Temp(ItemsPresent)
								GetFluidPipeJctOutputValues(Temp, TransObjTypeEnum.TransObjTypeFluidPipeInfo, ParName, Pipet, -1, TimeStep, MultiScenario)
								' These use a temperature-difference conversion, which is a pure
								' scale factor with no offset.
								Conversion = CodeBase.UNITS.Convert_From_DeltaRankine(UnitAbbrev)
								For n = 1 To ItemsPresent
									If Temp(n) > COMMON.GetSpecialOutputFlags(0, True) Then
										Temp(n) = Conversion * Temp(n)
									Else
										Temp(n) = Temp(n)
									End If
								Next n
							' Any other parameter pushes Pipet past the fluid count, which ends
							' the loop without adding a column.
							Case Else
								Pipet = NumberOfPureFluids + 1
						End Select
						If Pipet <= NumberOfPureFluids Then
							Counter = Counter + 1
							If Pipet = 0 Then
								' Headers are three lines: the parameter name, then "Total" or the
								' fluid alias, then the units in brackets.
								Headers(Counter) = (COMPDATA.PipeOutputParams(ParName).HeaderNoUnits & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Total", "", "", "", "")) & vbCrLf & "(" & UnitAbbrev & ")"
							Else
								PressData = PureFluidNameAlias(Pipet)
								' The Mid assignment upper-cases only the first letter of the
								' fluid alias.
								Mid(PressData, 1, 1) = ToUpperAFT(Left(PressData, 1))
								Headers(Counter) = (COMPDATA.PipeOutputParams(ParName).HeaderNoUnits & vbCrLf & PressData) & vbCrLf & "(" & UnitAbbrev & ")"
							End If
							ParID(Counter) = ParName
							FluidIndex(Counter) = Pipet
							UnitStr(Counter) = UnitAbbrev
							' The min/max range is taken per column, so each fluid column is
							' formatted against its own values.
							Find_MaxMin_AbsoluteValues_In_Array(Temp, ItemsPresent, TempMin, Tempmax)
							For n = 1 To ItemsPresent
								If Len(Rows(n)) > 0 Then Rows(n) = Rows(n) & vbTab
								If Temp(n) > COMMON.GetSpecialOutputFlags(0, True) Then
									Rows(n) = Rows(n) & FormattedNumber(Temp(n), TempMin, Tempmax, COMPDATA.OutputData.Digits)
								Else
									Rows(n) = Rows(n) & GetSpecialOutputText(Temp(n))
								End If
							Next n
							Pipet = Pipet + 1
						End If
					Loop
				End If
			Next x

			'***CREATE THE GRID AND RELEVANT OUTPUT TABLE
			With FORMOutput.GRD_PipeComposition
				.Tag = FORMOutput.GridTagPipeComposition
				.Visible = True
				.Dock = System.Windows.Forms.DockStyle.Fill
				.InitAFTGrid(FORMOutput.Name, True)
				If SetupOutput Then
					.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
				Else
					.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone
				End If
				.Rows = OrigNumRows
				' ItemsPresent was checked above, so the composition grid always has at least one
				' data row here.
				If OrigNumRows = 1 Then
					.Height = 225
					.Enabled = False
				End If
				.Cols = Counter + 1
				.Enabled = True
			End With


			For r = 1 To ItemsPresent
				Rows(r) = GetRowTextWithSpclCondSymbol(COMPDATA.objtypesEnum.objtypePipe, r, MultiScenario, TimeStep) & vbTab & Rows(r)
				FORMOutput.GRD_PipeComposition.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, r, 0, r, FORMOutput.GRD_PipeComposition.Cols - 1) = Rows(r)
				FORMOutput.GRD_PipeComposition.InitCellDataStructForRow(r)
				FORMOutput.GRD_PipeComposition.RowData(r) = MSPipeOutput.CurrentScenarioObjIndex(r)
			Next r
			FORMOutput.GRD_PipeComposition.Row = 0
			FORMOutput.GRD_PipeComposition.Col = 0

			' The Composition tab is added only on setup, but the grid is filled on every call.
			If SetupOutput Then
				With FORMOutput.TAB_PipeOutput
					GridTab = New C1.Win.C1Command.C1DockingTabPage
					With GridTab
						.Name = "Composition"
						.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Composition", "", "", "", "")
						.Tag = ToSTR(-2)
						.Controls.Add(FORMOutput.GRD_PipeComposition)
						.BackColor = System.Drawing.SystemColors.Control
					End With
					FORMOutput.GRD_PipeComposition.Dock = System.Windows.Forms.DockStyle.Fill
					.TabPages.Add(GridTab)
				End With
			End If

			' LastColDir Processing

			If TimeStep < 0 Then
				FORMOutput.GRD_PipeComposition.TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")
			Else
				PressData = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "") & ":"
				PressData = PressData & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
				PressData = PressData & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "")
				FORMOutput.GRD_PipeComposition.TextMatrix(0, 0) = PressData
			End If

			' Composition headers come from the prepared Headers array and are written even when
			' SetupOutput is False.
			For x = 1 To Counter
				FORMOutput.GRD_PipeComposition.Col = x
				FORMOutput.GRD_PipeComposition.Row = 0
				FORMOutput.GRD_PipeComposition.Text = Headers(x)
				FORMOutput.GRD_PipeComposition.AutoSizeCol(x)
			Next x
			'Set colwidth for the first column

			FORMOutput.GRD_PipeComposition.Col = 0

			If ShowScenarioFormat Then
				CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeComposition, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
				FORMOutput.GRD_PipeComposition.AutoSizeCol(0)
				FORMOutput.GRD_PipeComposition.ColWidth(0) = FORMOutput.GRD_PipeComposition.ColWidth(0) + AutoDetectCount
			Else
				CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeComposition, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
				FORMOutput.GRD_PipeComposition.AutoSizeCol(0)
			End If

			' Alignment and unit index follow the same rules as the main grid, using each column's
			' ParID.
			For x = 1 To Counter
				If Not COMPDATA.PipeOutputParams(ParID(x)).TextOnlyOutput Then
					CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeComposition, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, x, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
				Else
					CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeComposition, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, x, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
				End If

				With COMPDATA.PipeOutputParams(ParID(x))
					If .UnitType >= 0 Then
						UnitIndex = GetUnitIndex(.UnitType, UnitStr(x))
					Else
						UnitIndex = -1
					End If
				End With
				FORMOutput.GRD_PipeComposition.ColData(x) = UnitIndex
			Next x

			' The same outline grouping by scenario object index is applied to the composition
			' rows.
			Offset = 0
			For r = 1 To ItemsPresent

				'MULTI-SCENARIO
				If ShowScenarioFormat Then
					ScenarioColor = MSOutputScenarioColor(MSPipeOutput.MSOutScenIndex(r))
					CommonControls.SetGridCellColor(FORMOutput.GRD_PipeComposition, ScenarioColor, r, 1, r, Counter)
				Else
					CommonControls.SetGridCellColor(FORMOutput.GRD_PipeComposition, System.Drawing.Color.White, r, 1, r, Counter)
				End If


				'Multi-Scenario parts
				If ShowScenarioFormat Then
					If Offset <> FORMOutput.GRD_PipeComposition.RowData(r) Then
						FORMOutput.GRD_PipeComposition.OutlineCol = 0
						FORMOutput.GRD_PipeComposition.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
						FORMOutput.GRD_PipeComposition.IsSubtotal(r) = True
						FORMOutput.GRD_PipeComposition.DrawTopBorder(r, 0, r, Counter, 1)
					Else
						FORMOutput.GRD_PipeComposition.IsSubtotal(r) = False
					End If
					Offset = FORMOutput.GRD_PipeComposition.RowData(r)
				End If
			Next r
			FORMOutput.GRD_PipeComposition.Row = -1
			FORMOutput.GRD_PipeComposition.Col = -1

			FORMOutput.GRD_PipeComposition.TopRow = 1
			FORMOutput.GRD_PipeComposition.LeftCol = 1
			'UNFREEZE THE SCREEN
			If SetupOutput = False Then FORMOutput.GRD_PipeComposition.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
		End If

	End Sub


#End Region

#End Region

End Module
