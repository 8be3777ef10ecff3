Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

	'Variables used in the solution process and in the displaying of the results
	                                    'CAN BE DISPLAYED FOR JUNCTIONS IN THE ORDER SHOWN IN THE GRID
	
	'************************************************
	'******** VARIABLES FOR NEW METHODS OF SETTING CONTROL VALVE PRESSURES ************
	
	Private Sub DispGenOptWarnings(ByRef List1 As System.Windows.Forms.ListBox)
		Dim j As Integer
		Dim JctRow As Integer
		Dim ThisPipe As Integer
		Dim NewMsgBlock As Boolean
		Dim AccelVOS As Single
		
		With FORMOutput.LST_GeneralWarnings
			
			'CHECK FOR ANY CHECK/REVERSE VALVES THAT RESULT IN A NEGATIVE FLOW AND
			'ARE OUTPUT AS REVERSE VALVES --- ADDED IN V4.6.43
			
			NewMsgBlock = True


            For JctRow = 1 To MaxJctIndex

                ' Junctions are visited in main-grid row order. Each message is inserted at the
                ' top, so the list ends up in reverse row order.
                j = JctIndexFromRow(JctRow)

                If JctObj(j).JctType = CJctCommon.JunctionTypeEnum.Check_Valve And JctObj(j).SpecialConditionSolver = CJctCommon.SpecialConditionSolverEnum.No_Special_Condition Then
                    ' This uses the first connected pipe. An index of 0 means no pipe is attached,
                    ' and the check is skipped.
                    ThisPipe = JctObj(j).PipeIndex(1)
                    If ThisPipe > 0 Then
                        If PipeObj(ThisPipe).OutputFlowPipe < 0 Then
                            If Not NewMsgBlock Then
                                AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                NewMsgBlock = True
                            End If
                            FORMOutput.LST_GeneralWarnings.Items.Insert(0, "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "ERROR") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Check Valve has negative flow at Junction xxxx. A constraint on the upstream pipe should be applied.", JctObj(j).NumberAndName))
                            FORMOutput.WarningLevel = 3
                        End If
                    End If

                ElseIf JctObj(j).JctType = CJctCommon.JunctionTypeEnum.Relief_Valve And JctObj(j).SpecialConditionSolver = CJctCommon.SpecialConditionSolverEnum.No_Special_Condition Then
                    ThisPipe = JctObj(j).PipeIndex(1)
                    If ThisPipe > 0 Then
                        If PipeObj(ThisPipe).OutputPressureStag(2) >= JctObj(j).JReliefValve.PrCrack Then
                            If Not NewMsgBlock Then
                                AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                NewMsgBlock = True
                            End If
                            FORMOutput.LST_GeneralWarnings.Items.Insert(0, "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "ERROR") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve upstream pressure greater than cracking pressure at Junction xxxx. A constraint on the upstream pipe should be applied.", JctObj(j).NumberAndName))
                            FORMOutput.WarningLevel = 3
                        End If
                    End If

                ElseIf JctObj(j).JctType = CJctCommon.JunctionTypeEnum.Control_Valve And JctObj(j).SpecialConditionSolver = CJctCommon.SpecialConditionSolverEnum.No_Special_Condition Then
                    If JctObj(j).JControlValve.ValveType <> CJControlValveData.ValveTypeEnum.Regulator Then
                        AccelVOS = DP_Jct(j)
                        ' Values at or below the special-flag threshold are codes, not real
                        ' pressure changes, so only a true negative dP is reported.
                        If AccelVOS < 0 And AccelVOS > GetSpecialOutputFlags(0, True) Then
                            If Not NewMsgBlock Then
                                AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                NewMsgBlock = True
                            End If
                            FORMOutput.LST_GeneralWarnings.Items.Insert(0, "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "ERROR") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Control valve has negative dP (added pressure) at Junction xxxx. A constraint on the junction should be applied.", JctObj(j).NumberAndName))
                            FORMOutput.WarningLevel = 3
                        End If
                    End If

                End If

            Next JctRow

        End With
	End Sub
	
	Private Sub DispPipeHTOutput(Optional ByRef SetupTables As Boolean = True)
		'THIS ROUTINE DISPLAYS THE PIPE HEAT TRANSFER RESULTS ON FORM1
		
		'V7.0.1105 - routine completely rewritten to incorporate more input/output variables
		
		Dim Pipe As Integer
        Dim PipeIndex As Integer
        Dim i As Integer
		Dim PresentCell As String
		Dim NumParamsDisplayed As Integer
        Dim CellString(MaxPipeIndex) As String
		Dim CellIndex(MaxPipeIndex) As Integer
		Dim RowPipeIndex(MaxPipeIndex) As Integer
		Dim NumPipesDisplayed As Integer
		Dim HTOutput() As Double
		Dim MaxHTOutput As Double
		Dim MinHTOutput As Double
        Dim UseUnits() As String
		Dim UnitIndex As Integer
        Dim RowIndex As Integer
        Dim RowNumPipes As Integer
        Dim ParamNum As Integer
        Dim tTabPage As C1.Win.C1Command.C1DockingTabPage
        Dim tTab As C1.Win.C1Command.C1DockingTab

		Dim ParamID() As Integer
		Dim ParamUnits() As String

		Dim OldWidth As Integer
		Dim NewWidth As Integer

        Dim ClosedPipe() As Integer 'ADDED V4.3.40
        Dim NumClosedPipes As Integer 'ADDED V4.3.40

        Dim ExtraDiagCol As Integer

        ExtraDiagCol = OutputData.ShowResultsDiagCol
		i = 0
		
		FORMOutput.GRD_PipeHeatTransfer.ShowButtons = ShowButtonsEnum.Always
		FORMOutput.GRD_PipeHeatTransfer.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
		
		ReDim ParamID(OutputData.NumPipeHTParamsUsed)
		ReDim ParamUnits(OutputData.NumPipeHTParamsUsed)
		
		'LOOP THROUGH ALL THE PIPE PARAMS AND SET UP ARRAYS FOR THOSE THAT ARE USED
		For NumParamsDisplayed = 1 To OutputData.NumPipeHTParamsUsed
			
			i = i + 1
			ParamID(i) = OutputData.DisplayOrderPipeHT(NumParamsDisplayed).ParamID
			ParamUnits(i) = OutputData.DisplayOrderPipeHT(NumParamsDisplayed).OutputDisplayUnits
			' GridColumn holds the parameter's position only. Its real grid column is this value
			' plus ExtraDiagCol.
			OutputData.DisplayOrderPipeHT(NumParamsDisplayed).GridColumn = i
			
		Next NumParamsDisplayed
		
		NumPipesDisplayed = 0
		NumClosedPipes = 0
		
		For Pipe = 1 To MaxPipeIndex
			
			PipeIndex = PipeIndexFromRow(Pipe)
			If PipeObj(PipeIndex).ShowInOutput Then
				
				'ADD THE PIPE NUMBER TO THE LIST ONLY IF IT IS SET TO SHOW IN THE OUTPUT
				NumPipesDisplayed = NumPipesDisplayed + 1
                CellIndex(NumPipesDisplayed) = PipeObj(PipeIndex).Number
                RowPipeIndex(NumPipesDisplayed) = PipeIndex
                CellString(NumPipesDisplayed) = VB6.Format(CellIndex(NumPipesDisplayed), "###0")
                If PipeObj(PipeIndex).SpecialConditionSolver = PipeSpecialConditionSolverEnum.Closed_Pipe Then
                    CellString(NumPipesDisplayed) = Trim(COMPDATA.WorkspacePref.ClosedJctSymbol) & CellString(NumPipesDisplayed)
                End If

			Else
				
				'OTHERWISE RECORD THAT THE PIPE IS "CLOSED", to designate columns to be hidden
                NumClosedPipes = NumClosedPipes + 1
                ReDim Preserve ClosedPipe(NumClosedPipes) 'ARRAY GIVES THE PIPE INDEX NUMBERS OF THE CLOSED PIPES
                ClosedPipe(NumClosedPipes) = PipeIndex
               
			End If
			
		Next Pipe
		
        ' The extra count stands for the header row, so the row loops below run to
        ' NumPipesDisplayed - 1. A value of 1 means no pipe is shown.
        NumPipesDisplayed = NumPipesDisplayed + 1

        ' No parameters means no columns. The routine leaves before touching the grid size, the
        ' status bar or the tab pages.
        If i = 0 Then
            Exit Sub
        End If

		
		FORMMDI.displayStatus("Preparing Output -- Pipe Heat Transfer Results")
        Application.DoEvents()

		With FORMOutput.GRD_PipeHeatTransfer
			
			.Visible = False
			
			'NEED TO SET THE SIZE OF THE GRID TO MATCH THE NUMBER OF ITEMS TO BE DISPLAYED
			.Rows = 1
			' No pipes shown means the grid keeps only its header, shrunk and disabled, and no tab
			' page is added.
			If NumPipesDisplayed = 1 Then
				.Height = 15
				.Enabled = False
				Exit Sub
			End If
				
            ' Pipe number column, plus one column per parameter, plus the diagram column if used.
            ' For example, 5 parameters with a diagram gives 7 columns.
            .Cols = i + 1 + ExtraDiagCol
            .Tag = FORMOutput.GridTagPipeHeatTransfer
            .InitAFTGrid(FORMOutput.Name, True)

            ' UseUnits is indexed by displayed row, not pipe index. Each entry collects that row's
            ' tab-separated cell text.
            ReDim UseUnits(MaxPipeIndex)

            .Enabled = True
        End With

        'ADDED V7.0.1105: IF THESE ARE THE FIRST SECTIONS OF DATA, WE NEED TO SET UP A DOCKINGTAB AROUND THE GRD, THIS WAS ALREADY DONE FOR THE OTHER TABLES ON THE OUTPUT FORM
        '   WE ONLY DO THIS ONLY FOR THE FIRST SECTION AND NOT FOR THE DIAGRAM RESULTS, SO WE NEED TO SKIP THIS FOR THE DIAGRAM
        If SetupTables Then
            'SETUP THE SELECTED TABPAGES
            tTabPage = New C1.Win.C1Command.C1DockingTabPage
            tTabPage.Name = "Pipe_Heat_Transfer_Table"
            tTabPage.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Heat Transfer")
            tTabPage.Tag = CommonStrings.ToSTR(-6)
            ' Adding the grid to a new tab page moves it there. Per the comment above, this step
            ' must run only once, so callers building the diagram pass SetupTables = False.
            tTabPage.Controls.Add(FORMOutput.GRD_PipeHeatTransfer)
            tTabPage.BackColor = System.Drawing.SystemColors.Control
            FORMOutput.GRD_PipeHeatTransfer.Dock = DockStyle.Fill
            tTab = FORMOutput.TAB_PipeOutput
            tTab.TabPages.Add(tTabPage)
        End If

        'START EACH ROW WITH AN EMPTY CELL FOR THE RESULTS DIAGRAM COLUMN
        If ExtraDiagCol = 1 Then
            For Pipe = 1 To MaxPipeIndex
                ' The leading tab leaves column 1 empty for the diagram text, shifting every value
                ' one column right.
                UseUnits(Pipe) = vbTab
            Next Pipe
        End If

        For NumParamsDisplayed = 1 To i
            If COMPDATA.PipeHTOutputParams(ParamID(NumParamsDisplayed)).TextOnlyOutput Then
                Dim TextOutputArray(MaxPipeIndex) As String
                ' Only input type 1 (pipe names) is filled. For other types the array stays empty
                ' and the cells come out blank.
                GetPipeHTInputVars(TextOutputArray, ParamID(NumParamsDisplayed), 0)
                RowNumPipes = 0
                For Pipe = 1 To MaxPipeIndex
                    PipeIndex = PipeIndexFromRow(Pipe)
                    If PipeObj(PipeIndex).ShowInOutput Then
                        RowNumPipes = RowNumPipes + 1
                        UseUnits(RowNumPipes) = UseUnits(RowNumPipes) & TextOutputArray(PipeIndex) & vbTab
                    End If
                Next Pipe
            Else
                ' The array is re-created for each parameter, so nothing carries over from the
                ' previous column.
                ReDim HTOutput(MaxPipeIndex)
                GetPipeHTOutputVars(HTOutput, ParamID(NumParamsDisplayed), ParamUnits(NumParamsDisplayed), 0)
                For PipeIndex = 1 To NumClosedPipes
                    ' Pipes not shown get -1E+30 before the min/max scan. That scan sets the
                    ' number format for the shown pipes, so it sees this marker instead of the
                    ' hidden pipe's real value.
                    HTOutput(ClosedPipe(PipeIndex)) = -1E+30
                Next PipeIndex
                Call Find_MaxMin_AbsoluteValues_In_Array(HTOutput, MaxPipeIndex, MinHTOutput, MaxHTOutput)
                RowNumPipes = 0
                For Pipe = 1 To MaxPipeIndex
                    PipeIndex = PipeIndexFromRow(Pipe)
                    If PipeObj(PipeIndex).ShowInOutput Then
                        RowNumPipes = RowNumPipes + 1

                        'SET CHARACTER FORMAT FOR OUTPUT NUMBERS
                        If ParamID(NumParamsDisplayed) = 89 Then
                            ' This forces scientific format with Digits significant figures. For
                            ' example, Digits = 4 gives "0.000E+00", which prints 1.234E-05.
                            ' Digits must be at least 1, or New String gets a negative count.
                            PresentCell = "0." & New String("0"c, OutputData.Digits - 1) & "E+00"
                            UseUnits(RowNumPipes) = UseUnits(RowNumPipes) & VB6.Format(HTOutput(PipeIndex), PresentCell) & vbTab
                        Else
                            ' Values above the special-flag threshold are real numbers. Values at
                            ' or below it are codes, shown as "No Solution" when SolutionStatus is
                            ' set, or as their special text otherwise.
                            If HTOutput(PipeIndex) > GetSpecialOutputFlags(0, True) Then
                                UseUnits(RowNumPipes) = UseUnits(RowNumPipes) & FormattedNumber(HTOutput(PipeIndex), MinHTOutput, MaxHTOutput, OutputData.Digits) & vbTab
                            ElseIf PipeObj(PipeIndex).SolutionStatus Then
                                UseUnits(RowNumPipes) = UseUnits(RowNumPipes) & CStr(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution")) & vbTab
                            Else
                                UseUnits(RowNumPipes) = UseUnits(RowNumPipes) & GetSpecialOutputText(HTOutput(PipeIndex)) & vbTab
                            End If

                        End If
                    End If
                Next Pipe
            End If
        Next NumParamsDisplayed

        Err.Clear()

        With FORMOutput.GRD_PipeHeatTransfer

            For RowIndex = 1 To NumPipesDisplayed - 1

                ' UseUnits already ends with a tab, so each row ends with an empty trailing field.
                .AddItem(CellString(RowIndex) & vbTab & UseUnits(RowIndex))
                .InitCellDataStructForRow(RowIndex)
                .RowData(RowIndex) = RowPipeIndex(RowIndex) 'STORE THE PIPE INDEX IN THE RowData ARRAY
            Next RowIndex

            For ParamNum = 1 To i

                .Col = ParamNum + ExtraDiagCol
                .Row = 0

                'SET THE LAYOUTS OF THE COLUMNS
                If OutputData.WrapHeaders = 0 Then
                    .Text = COMPDATA.PipeHTOutputParams(ParamID(ParamNum)).HeaderText(ParamUnits(ParamNum)) 'NEED TO GET A TABLE HEADER, BUT LEAVE ROOM FOR THE PRECEEDING NUMBER
                Else
                    ' The first AutoSizeCol, with no header text, gives the width the data alone
                    ' needs. If the header name without units would widen the column, the 3-line
                    ' header is used instead.
                    .Text = ""
                    .AutoSizeCol(.Col)
                    OldWidth = (FORMOutput.GRD_PipeHeatTransfer.ColumnCollection(.Col).Width)
                    .Text = COMPDATA.PipeHTOutputParams(ParamID(ParamNum)).HeaderNoUnits
                    .AutoSizeCol(.Col)
                    NewWidth = FORMOutput.GRD_PipeHeatTransfer.ColumnCollection(.Col).Width
                    If NewWidth > OldWidth Then
                        .Text = COMPDATA.PipeHTOutputParams(ParamID(ParamNum)).HeaderText3Lines(ParamUnits(ParamNum))
                    Else
                        .Text = COMPDATA.PipeHTOutputParams(ParamID(ParamNum))(ParamUnits(ParamNum))
                    End If
                End If
                .AutoSizeCol(.Col)
		
                If Not COMPDATA.PipeHTOutputParams(ParamID(ParamNum)).TextOnlyOutput Then
                    SetGridColAlignment(FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.RightBottom, .Col, 1, TextAlignEnum.CenterTop)
                Else
                    SetGridColAlignment(FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.LeftBottom, .Col, 1, TextAlignEnum.CenterTop)
                End If
                With COMPDATA.PipeHTOutputParams(ParamID(ParamNum))
                    ' A negative UnitType means the parameter has no units, so its ColData is -1,
                    ' the same as the diagram column.
                    If .UnitType >= 0 Then
                        UnitIndex = GetUnitIndex(.UnitType, ParamUnits(ParamNum))
                    Else
                        UnitIndex = -1
                    End If
                End With

                .ColData(.Col) = UnitIndex 'USED TO STORE THE INDEX
            Next ParamNum


            'SET UP EXTRA OUTPUT IF WE ARE DOING A RESULTS DIAGRAM
            If ExtraDiagCol <> 0 Then
                .Col = 1
                .Row = 0
                If OutputData.WrapHeaders = 0 Then
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Results Diagram")
                Else
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Results") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Diagram")
                End If
                For RowNumPipes = 1 To NumPipesDisplayed - 1
                    .TextMatrix(RowNumPipes, .Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Show")
                Next RowNumPipes
                SetGridColAlignment(FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.CenterCenter, .Col, 1, TextAlignEnum.CenterCenter)
                .ColData(.Col) = -1
                .AutoSizeCol(.Col)
                .ColWidth(.Col) = .ColWidth(.Col) + 10
                .ShowButtons = ShowButtonsEnum.Always
            End If

            .Row = 0
            .Col = 0
            .ColData(0) = 0 'STORE 0 IN THE COL DATA FOR THE FIRST COLUMN SO THAT WE KNOW THAT THIS IS THE PIPE NUMBER COLUMN, NEEDED FOR SELECTALL ROUTINE
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe")
            .AutoSizeCol(0)

            SetGridColAlignment(FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.CenterCenter, 0, 1, TextAlignEnum.CenterCenter)

            .Row = -1
            .Col = -1

            .TopRow = 1
            .LeftCol = 1
        End With

	End Sub
    Private Sub FindToppingJcts()

        Dim J As Integer
        Dim ThisLeg As Integer
        Dim ToppingJctFound As Boolean

        'INITIALIZE ALL JUNCTIONS IN THE SYSTEM TO NOT DONE
        For J = 1 To MaxJctIndex
            JctObj(J).JctDoneStatus = CJctCommon.DoneStatusEnum.NotDone
        Next J

        'LOOP THROUGH ALL JCTS TO FIND THE TOP ONES FOR EACH SYSTEM
        'THIS ROUTINE IS COMPLETELY RE-WRITTEN FROM v7.0.1104 TO CORRECTLY HANDLE MULTIPLE INDEPENDENT SYSTEMS
        For J = 1 To MaxJctIndex

            'IF WE FIND A TOPPING JCT, WE WILL CHECK IT FOR ITS LEG AND WORK OUR WAY ON IT - WE ASSUME THAT THE TOPPING JCT IS ALWAYS THE DELIVERY JCT
            If (JctObj(j).JctType = CJctCommon.JunctionTypeEnum.Constant_Pressure Or JctObj(j).JctType = CJctCommon.JunctionTypeEnum.Delivery_Set_Pressure) And JctObj(j).NumberOfPipes = 1 And JctObj(j).JctDoneStatus = CJctCommon.DoneStatusEnum.NotDone And Not JctObj(j).SystemCurveIsFixedFlow Then

                'SET ALL THE LEGS TO NOT DONE
                For ThisLeg = 1 To NumSolverLegObjs
                    With SolverLegObj(ThisLeg)
                        If .LegType = CLegObject.legtypeEnum.legtypeClosed Then
                            'IF LEG IS A CLOSED PIPE SET IT TO DONE
                            .LegDoneStatus = CLegObject.LegDoneStatusEnum.legdonestatusDone
                        Else
                            .LegDoneStatus = CLegObject.LegDoneStatusEnum.legdonestatusNotDone
                        End If
                    End With
                Next ThisLeg

                'GET THE LEG ATTACHED TO THE JCT
                ThisLeg = JctObj(j).LegsAtJct(1)
                ' The legs were reset just above, so the only leg already Done here is a closed
                ' one. A pressure junction sitting on a closed leg is never taken as a topping
                ' junction.
                If SolverLegObj(ThisLeg).LegDoneStatus = CLegObject.LegDoneStatusEnum.legdonestatusNotDone Then
                    ToppingJctFound = IsPresJctIsolated(j, ThisLeg)
                Else
                    'IF THAT LEG HAS ALREADY BEEN DONE, WE ASSUME THAT THE SYSTEM HAS BEEN SOLVED ALREADY
                    ToppingJctFound = False
                End If

                If ToppingJctFound Then
                    ' NumToppingJcts is never zeroed in this routine, so it counts on from
                    ' whatever value it has at entry.
                    NumToppingJcts = NumToppingJcts + 1
                    ReDim Preserve ToppingJctIndex(NumToppingJcts) 'SAVES THE INDICES OF THE TOPPING JUNCTIONS
                    ' All three arrays are grown together so they stay the same length, 1-based
                    ' with slot 0 unused. This routine only fills ToppingJctIndex.
                    ReDim Preserve SetToppingJctIndex(NumToppingJcts) 'GIVES THE ORDER OF SOLUTION FOR THE TOP JUNCTIONS WITHIN THE CORRECT SYSTEMS - ADDED TO ALLOW FOR MULTIPLE SYSTEMS
                    'GAVE AN ERROR WHEN THE MODEL WAS FIXED DP SYSTEMS
                    ReDim Preserve SetToppingPres(NumToppingJcts)
                    ToppingJctIndex(NumToppingJcts) = j
                End If

            End If

        Next J

    End Sub
	''' <summary>
	''' Index &gt; 0 fills that one pipe. Index 0 or below fills pipes 1 to MaxPipeIndex, so
	''' TempStrArray must reach MaxPipeIndex. Entries for other input types are left as they were.
	''' </summary>
	Private Sub GetPipeHTInputVars(ByRef TempStrArray As String(), ByRef InputType As Integer, ByRef Index As Integer)
		Dim J As Integer
		Dim StartIndex, StopIndex As Integer
		
		If Index > 0 Then
			StartIndex = Index
			StopIndex = Index
		Else
			StartIndex = 1
			StopIndex = MaxPipeIndex
		End If
		
		Select Case InputType
			Case 1
				For J = StartIndex To StopIndex
					TempStrArray(J) = PipeObj(J).Name
				Next J
			Case Else
				'NO NEED HERE FOR UNITS, SO SIMPLY SKIP THEM LIKE PUMP NAMES
		End Select


	End Sub
End Module
