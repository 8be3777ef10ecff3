' Builds fluid and solver output for the results window and checks fluid setup before solving. The
' routines read shared solver state: pipe objects, solver legs, per-pipe segment counts
' (ActualPipeResultsSegments) and the per-point result table (InternalPipeResults).
' DispChempakFluidInfo lists fluid molecular weights and gas constants. CheckReferenceProperties
' flags a custom fluid that lacks reference data. SetIsolatedLegsToNoSolution_Arrow cuts unsolved
' pipes on isolated legs down to one flagged point. FillPipeAxialPointGrid then turns the segment
' counts and per-point values into an outline grid with one row per axial point.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Module SOLVMOD2

	Structure FluidData
		Dim Number As Integer
		Dim con() As Single
	End Structure

	Structure TabularData
		Dim NData As Integer
		Dim Number() As Integer
		Dim RefPressure() As Single
		Dim con(,) As Single
	End Structure
    Private Enum specialPipeLossEnum
        specialPipeLossUpstreamStatic = 0
        specialPipeLossDownstreamStatic = 1
        specialPipeLossUpstreamMixing = 2
    End Enum

    Enum KnownPropEnum
        KnownPropHo = 0
        KnownPropPo = 1
        KnownPropTo = 2
        KnownPropP = 3
        KnownPropT = 4
        KnownPropM = 5
    End Enum
	Public Sub DispChempakFluidInfo()
		Dim i, JunctionNum As Integer
		Dim MW As String
		Dim Rg As String
		Dim temp_Name As String
		Dim TempValue As Single
		Dim TempUnits As String
        ' The local error handler is installed only when both EXE_Mode and ErrorTrap are set;
        ' otherwise errors propagate to the caller.
        If EXE_Mode And ErrorTrap Then On Error GoTo Error_Handler

        ' Only the Chempak property source has per-fluid molecular weight and gas constant data to
        ' show, so any other source leaves the list untouched.
        If SystemData.DatabaseSource <> DatabaseSourceEnum.DatabaseChempak Then Exit Sub

        With FORMOutput.LST_GeneralOutput

            For i = 1 To NumberOfPureFluids
                ' The alias is shown first, with the database name in parentheses, only when the
                ' two differ; identical names appear once.
                If PureFluidNameAlias(i) = PureFluidNames(i) Then
                    temp_Name = PureFluidNames(i)
                Else
                    temp_Name = PureFluidNameAlias(i) & " (" & PureFluidNames(i) & ")"
                End If

                TempUnits = ParameterData.PreferredUnits(17)
                TempValue = Mw_Prop(i)
                MW = FormattedNumber(TempValue, TempValue, TempValue, OutputData.Digits)
                ' Rg_Prop is held in Btu/lbm-R and is scaled into the user's preferred
                ' gas-constant units before formatting. The same units string labels the text.
                TempValue = Convert_From_Btu_p_lbm_R(TempUnits) * Rg_Prop(i)
                Rg = FormattedNumber(TempValue, TempValue, TempValue, OutputData.Digits)

                temp_Name = temp_Name & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Molecular Weight") & " =" & MW & " amu, " & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Gas Constant") & " =" & Rg & " " & TempUnits

                .Items.Add(temp_Name)
            Next i

            ' Only project fluids with at least one mixture component are listed. Their properties
            ' come from a solved junction rather than the database.
            For i = 1 To SystemData.NumberOfProjectFluids
                temp_Name = ""
                With SystemData.ProjectFluid(i)

                    If .CPNumFluidsInMixture > 0 Then
                        If .FluidName = .FluidNameAlias Or Len(.FluidNameAlias) = 0 Then
                            temp_Name = .FluidName
                        Else
                            temp_Name = .FluidNameAlias & " (" & .FluidName & ")"
                        End If
                        ' A mixture's gas constant depends on the solution, so it is read from the
                        ' first junction found using it; a result of zero or less means no
                        ' junction uses the mixture.
                        JunctionNum = GetAnyJctWhichUsesMixture(.FluidName)
                        If JunctionNum > 0 Then
                            ' The molecular weight is derived by dividing a fixed constant by the
                            ' junction's output gas constant, so a larger Rg gives a smaller
                            ' displayed molecular weight.
                            TempValue = 1.98585329796183 / JctObj(JunctionNum).OutputRg
                            MW = FormattedNumber(TempValue, TempValue, TempValue, OutputData.Digits)
                            TempValue = Convert_From_Btu_p_lbm_R(TempUnits) * JctObj(JunctionNum).OutputRg
                            Rg = FormattedNumber(TempValue, TempValue, TempValue, OutputData.Digits)


                            temp_Name = temp_Name & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Molecular Weight") & " =" & MW & " amu, " & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Gas Constant") & " =" & Rg & " " & TempUnits
                        Else
                            temp_Name = temp_Name & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "not used in model")
                        End If

                    End If
                End With

                ' Pure-component project fluids leave temp_Name empty and so add no line.
                If Len(temp_Name) > 0 Then
                    .Items.Add(temp_Name)
                End If
            Next i
        End With

        Exit Sub
Error_Handler:
        ' Reports the failure through the shared handler, then leaves the sub.
        HandleError(True, "DispMaterialInfo", Err.Number, Err.Description, Err.Source)
	End Sub

	Public Sub DbgPrintOpenLegsWithSmallFlow(Optional ByRef FlowVal As Single = 0.0)
		Dim i As Integer
		For i = 1 To NumSolverLegObjs
			If SolverLegObj(i).LegType < SolverLegTypeEnum.LegTypeClosed Then
				If Math.Abs(SolverLegObj(i).FlowLeg) <= FlowVal Then
				End If
			End If
		Next i
	End Sub

	Private Sub DbgPrintOutput()
		Dim I As Integer

        If EXE_Mode Then
            Exit Sub
        End If

        I = 82
        With PipeObj(I)

        End With

        I = 18
        With PipeObj(I)

        End With

        I = 23
        With PipeObj(I)

        End With


    End Sub

    Public Sub DbgPrintPipeOutputValues(Optional ByRef PipeIndex As Integer = 0)
        Dim I, Istart, iStop As Integer

        If PipeIndex = 0 Then
            Istart = 1
            iStop = MaxPipeIndex
        Else
            Istart = PipeIndex
            iStop = PipeIndex
        End If

        For I = Istart To iStop
            With PipeObj(I)
            End With
        Next I

        For I = Istart To iStop
            With PipeObj(I)

            End With
        Next I

        Exit Sub

    End Sub
    ''' <summary>
    ''' Checks only when a custom fluid database is in use, and then only the first project fluid.
    ''' It sets SolverError and shows a modal warning listing each missing item.
    ''' </summary>
    Public Sub CheckReferenceProperties()
        Dim SomethingMissing As Boolean
        Dim MsgText As String


        If SystemData.DatabaseSource <> DatabaseSourceEnum.DatabaseCustom Then Exit Sub

        MsgText = ""
        MsgText = "This model uses a user specified custom fluid. This fluid is not properly specified."
        With SystemData
            With .ProjectFluid(1)
                ' A reference temperature below -99998 is treated as never entered.
                If .RefTemp < -99998.0 Then
                    'No Reference Temperature was specified
                    SomethingMissing = True
                    MsgText = MsgText & " No reference temperature was entered."
                End If

                ' The reference enthalpy counts as missing when its units string is not a
                ' recognised unit.
                If UnitsExist(.RefEnthalpyUnits) = False Then
                    SomethingMissing = True
                    MsgText = MsgText & " No reference enthalpy was entered."
                End If

            End With

            ' The message is always built in full, but it is shown only if at least one item was
            ' found missing.
            MsgText = MsgText & " This data can be entered in the Fluid Database window."

            If SomethingMissing = True Then
                ' Setting SolverError here lets the caller stop before solving with an incomplete
                ' custom fluid.
                SolverError = SolverErrorEnum.REF_TEMPERATURE_ERROR
                MsgBox(MsgText, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, AFTAppName)

            End If
        End With
    End Sub


	''' <summary>
	''' IsolatedLegList is read from index 1 to NumIsolatedLegs, and each entry is a SolverLegObj
	''' index. Only pipes already marked JuncStatusNoSolution are changed; solved pipes on the same
	''' leg keep their results.
	''' </summary>
	Public Sub SetIsolatedLegsToNoSolution_Arrow(ByRef NumIsolatedLegs As Integer, ByRef IsolatedLegList() As Integer)
		Dim PipeNumber, IsoLegIndex As Integer
		Dim i, j As Integer
		Dim PositiveFlow As Boolean

		' The "no number" flag value is fetched once and written into every result field of each
		' affected pipe, so output routines show it as special text rather than a number.
		Dim OldValue As Single = GetSpecialOutputFlags(OUTNONUM, PositiveFlow)

		For IsoLegIndex = 1 To NumIsolatedLegs
			PipeNumber = IsolatedLegList(IsoLegIndex)
			For j = 1 To SolverLegObj(PipeNumber).NumPipes
				i = SolverLegObj(PipeNumber).PipeIndex(j)
				If PipeObj(i).SolutionStatus = JuncStatusEnum.JuncStatusNoSolution Then
					' Zeroing the section count leaves point 0 as the only displayed point. The
					' grid fill then adds exactly one row for such a pipe.
					PipeObj(i).NumCompSections = 0

					ActualPipeResultsSegments(i) = 0
					With InternalPipeResults(i, 0)
						.cp = OldValue
						.GAMMA = OldValue
						.A = OldValue
						.mu = OldValue
						.kt = OldValue
						.ReNum = OldValue
						' Position, velocity and the pressure-drop terms are set to plain zero
						' rather than the flag, so these columns read zero for unsolved pipes.
						.X = 0.0
						.T = OldValue
						.T_o = OldValue
						.p = OldValue
						.Po = OldValue
						.M = OldValue
						.V = 0.0
						.H = OldValue
						.Ho = OldValue
						.Q = OldValue
						.rho = OldValue
						.Rho_o = OldValue
						.Z = OldValue
						.dp_hydro = 0.0
						.dp_accel = 0.0
						.dp_friction = 0.0
						.dp_component = 0.0
						.F = OldValue
						.U_Total = OldValue
						.HT_coeff = OldValue
						.wallTemp = OldValue
					End With

				End If
			Next j
		Next IsoLegIndex

	End Sub

    ''' <summary>
    ''' Builds the pipe axial-point grid. It has one row per computed point of every pipe shown in
    ''' output, grouped under outline headers per pipe, and one column per selected parameter.
    ''' FirstCall collapses every group; a later call records each row's collapsed state before
    ''' rebuilding and puts it back afterwards.
    ''' </summary>
    Public Sub FillPipeAxialPointGrid(Optional ByVal FirstCall As Boolean = True)

        Dim TempString() As String

        Dim PointCount As Integer
        Dim PointNumber, PipeNumber As Integer
        Dim MaxValue, MinValue As Single

        Dim PointNum As Long
        Dim ipipe As Integer
        Dim iGridRow As Integer
        Dim TempCount As Integer
        Dim NumPoints As Long
        Dim sVal As String
        Dim TempArray() As Single

        Dim PtDataArray() As Double
        Dim GridVisible As Boolean
        Dim sParamUnitsUsed As String

        Dim ParamArrayIndexArray() As Integer
        Dim PipeNumberArray() As Integer
        Dim CollapseFlagArray() As Boolean
        Dim iPL As Integer
        Dim PipeAxialPointRowString() As String
        Dim PipeCounter As Integer
        Dim PipeText As String
        Dim ParamNum As Integer
        Dim UnitIndex As Integer
        Dim TempWidth1, TempWidth2 As Integer
        Dim CollapseGridExtra As Integer


        Try
            GridVisible = FORMOutput.GRD_PipeInternal.Visible

            FORMMDI.displayStatus("Preparing Output -- Pipe Axial Points")
            System.Windows.Forms.Application.DoEvents()

            'Calculate Number of Rows
            NumPoints = 0
            ' Each shown pipe contributes its segment count plus one rows, one for each point from
            ' 0 to the last. For example, shown pipes with 3 and 0 segments give 4 + 1 = 5 rows.
            For PipeNumber = 1 To MaxPipeIndex
                With PipeObj(PipeNumber)
                    If .ShowInOutput Then NumPoints = NumPoints + ActualPipeResultsSegments(PipeNumber) + 1
                End With
            Next PipeNumber

            ' The arrays are sized to NumPoints and used from index 1, so they line up with grid
            ' rows 1 to NumPoints; row 0 is the header.
            ReDim ParamArrayIndexArray(NumPoints), PipeNumberArray(NumPoints), PipeAxialPointRowString(NumPoints), CollapseFlagArray(NumPoints), TempString(NumPoints)

            ' With no points to show, the grid is hidden and left otherwise unchanged.
            If NumPoints = 0 Then
                With FORMOutput.GRD_PipeInternal
                    .Visible = False
                End With
                Exit Sub
            End If

            PointNumber = 0
            For PipeCounter = 1 To MaxPipeIndex
                ' Pipes are walked in display order through PipeIndexFromRow, so the row layout
                ' follows the output sort rather than the internal pipe index.
                PipeNumber = PipeIndexFromRow(PipeCounter)
                With PipeObj(PipeNumber)
                    If .ShowInOutput Then
                        PipeText = VB.Format(.Number, "###0")
                        For PointNum = 0 To ActualPipeResultsSegments(PipeNumber)
                            PointNumber = PointNumber + 1
                            ' Despite its name, this array holds the internal pipe index for each
                            ' row. It is later used for solution status and stored as the row
                            ' data. PipeNumberArray holds the pipe's user-visible number.
                            ParamArrayIndexArray(PointNumber) = PipeNumber
                            PipeNumberArray(PointNumber) = PipeObj(PipeNumber).Number
                            ' Row labels read as pipe number and point index, e.g. "12 -- 0" for
                            ' the inlet point of pipe 12.
                            PipeAxialPointRowString(PointNumber) = PipeText & " -- " & PointNum
                        Next PointNum
                    End If
                End With
            Next PipeCounter
            PointNumber = PointNumber + 1

            If FirstCall = False Then
                For PointCount = 1 To NumPoints
                    ' Collapse states must be read before the grid is reset below, which discards
                    ' them.
                    CollapseFlagArray(PointCount) = FORMOutput.GRD_PipeInternal.get_IsCollapsed(PointCount)
                Next PointCount
            End If

            With FORMOutput.GRD_PipeInternal
                GridVisible = .Visible
                .Visible = False
                ' Cutting the grid to the header row before InitAFTGrid clears the old rows. The
                ' real row and column counts are then applied.
                .Rows = 1
                .Tag = FORMOutput.GridTagPipeInternal
                .InitAFTGrid(FORMOutput.Name, True)
                .Enabled = True
                .Rows = NumPoints + 1
                .Cols = OutputData.NumPipeInternalParamsUsed + 1
                .OutlineCol = 0
                .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
            End With

            For PointCount = 1 To NumPoints
                ' Each row string starts with its label. Each parameter adds a tab and a cell, so
                ' the finished string fills the whole row in one set_Cell call.
                TempString(PointCount) = PipeAxialPointRowString(PointCount)
            Next PointCount

            ' The outer loop runs over the selected parameter columns. For each one it gathers
            ' every point's value in the current units and then formats it.
            For PointCount = 1 To OutputData.NumPipeInternalParamsUsed
                ParamNum = OutputData.DisplayOrderPipeInternal(PointCount).ParamID
                sParamUnitsUsed = OutputData.DisplayOrderPipeInternal(PointCount).OutputDisplayUnits

                'Fill Temp Array with Data
                ReDim TempArray(NumPoints)
                PointNumber = 0
                For ipipe = 1 To MaxPipeIndex
                    iGridRow = PipeIndexFromRow(ipipe)
                    With PipeObj(iGridRow)
                        If .ShowInOutput Then
                            TempCount = ActualPipeResultsSegments(iGridRow)
                            ReDim PtDataArray(TempCount + 1)
                            ' GetPipeInternalVars fills PtDataArray(1 to TempCount+1) with this
                            ' pipe's point values. These are copied into TempArray after the
                            ' points of earlier pipes, in the same order as the row labels.
                            GetPipeInternalVars(PtDataArray, ParamNum, sParamUnitsUsed, iGridRow, TempCount)
                            For iPL = 1 To TempCount + 1
                                TempArray(PointNumber + iPL) = PtDataArray(iPL)
                            Next iPL
                            PointNumber = PointNumber + TempCount + 1
                        End If
                    End With
                Next ipipe

                ' The column's largest and smallest absolute values are passed to FormattedNumber.
                ' This keeps number formatting consistent down each column.
                Find_MaxMin_AbsoluteValues_In_Array(TempArray, NumPoints, MaxValue, MinValue)

                'Fill strings for Grid
                PointNumber = 0
                For iGridRow = 1 To NumPoints
                    If ParamNum = EOS_ID Then
                        ' The EOS parameter always uses scientific notation with Digits
                        ' significant figures. For example, Digits = 4 gives the format
                        ' "0.000E+00".
                        sVal = "0." & New String("0", OutputData.Digits - 1) & "E+00"
                        TempString(PointNumber + iGridRow) = TempString(PointNumber + iGridRow) & vbTab & Format(TempArray(iGridRow), sVal)
                    Else
                        ' Values above the missing-value flag are real numbers. At or below it, an
                        ' unsolved pipe shows "No Solution" and a solved one shows the text for
                        ' that special flag.
                        If TempArray(iGridRow) > GetSpecialOutputFlags(OUTMISVAL) Then
                            TempString(PointNumber + iGridRow) = TempString(PointNumber + iGridRow) & vbTab & FormattedNumber(TempArray(iGridRow), MinValue, MaxValue, OutputData.Digits)
                        ElseIf PipeObj(ParamArrayIndexArray(iGridRow)).SolutionStatus <> JuncStatusEnum.JuncStatusOK Then
                            TempString(PointNumber + iGridRow) = TempString(PointNumber + iGridRow) & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution")
                        Else
                            TempString(PointNumber + iGridRow) = TempString(PointNumber + iGridRow) & vbTab & GetSpecialOutputText(TempArray(iGridRow))
                        End If
                    End If
                Next iGridRow


            Next PointCount
            With FORMOutput.GRD_PipeInternal
                .SupressDrawing = True
                For iGridRow = 1 To NumPoints
                    .set_Cell(0, iGridRow, 0, iGridRow, .Cols - 1, TempString(iGridRow))

                    .InitCellDataStructForRow(iGridRow)
                    ' Row data holds the internal pipe index, so later handlers can map a clicked
                    ' row back to its pipe.
                    .set_RowData(iGridRow, ParamArrayIndexArray(iGridRow))

                    'Draw Light line above new pipe point
                    If iGridRow > 1 Then
                        If PipeNumberArray(iGridRow) <> PipeNumberArray(iGridRow - 1) Then
                            .DrawTopBorder(iGridRow, 0, iGridRow, OutputData.NumPipeInternalParamsUsed, 2)
                            .set_IsSubtotal(iGridRow, True)
                        Else
                            .set_IsSubtotal(iGridRow, False)
                        End If
                    Else
                        .set_IsSubtotal(iGridRow, True)
                    End If
                Next iGridRow


                .Col = 0
                .Row = 0

                .set_TextMatrix(0, 0, "Pipe -- Point")
                SetGridColAlignment(FORMOutput.GRD_PipeInternal, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                ' The 10 extra units of width are added to the auto-sized width of the label
                ' column.
                .set_ColWidth(0, .get_ColWidth(0) + 10)

                For PointCount = 1 To OutputData.NumPipeInternalParamsUsed
                    .Row = 0
                    .Col = PointCount
                    SetGridColAlignment(FORMOutput.GRD_PipeInternal, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, PointCount, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    ParamNum = OutputData.DisplayOrderPipeInternal(PointCount).ParamID
                    sParamUnitsUsed = OutputData.DisplayOrderPipeInternal(PointCount).OutputDisplayUnits
                    With PipeInternalParams(OutputData.DisplayOrderPipeInternal(PointCount).ParamID)
                        ' A negative UnitType marks a unitless parameter. Its column data is then
                        ' -1 instead of a unit index.
                        If .UnitType >= 0 Then
                            UnitIndex = GetUnitIndex(.UnitType, sParamUnitsUsed)
                        Else
                            UnitIndex = -1
                        End If
                    End With
                    ' The unit index is stored as column data so that other code can find the
                    ' units of each column.
                    .set_ColData(PointCount, UnitIndex)

                    If OutputData.WrapHeaders = 0 Then
                        .Text = PipeInternalParams(ParamNum).HeaderText(sParamUnitsUsed)
                    Else
                        ' For wrapped headers, the column is sized with empty text and then with
                        ' the header without units. The three-line header is used only when the
                        ' bare header is wider than the empty-text width.
                        .Text = ""
                        .AutoSizeCol(PointCount)
                        TempWidth1 = .ColumnCollection(.Col).Width
                        .Text = PipeInternalParams(ParamNum).HeaderNoUnits
                        .AutoSizeCol(PointCount)
                        TempWidth2 = .ColumnCollection(.Col).Width
                        If TempWidth2 > TempWidth1 Then
                            .Text = PipeInternalParams(ParamNum).HeaderText3Lines(sParamUnitsUsed)
                        Else
                            .Text = PipeInternalParams(ParamNum)(sParamUnitsUsed)
                        End If
                    End If
                    .AutoSizeCol(PointCount)
                Next PointCount

                'Collapse the grid
                If FirstCall Then
                    ' A first build collapses every pipe group, leaving one row per pipe.
                    CollapseEntireGrid(FORMOutput.GRD_PipeInternal)
                    .GridCollapsed = True
                Else
                    For PointCount = 1 To NumPoints
                        .set_IsCollapsed(PointCount, CollapseFlagArray(PointCount))
                    Next PointCount
                    ' On a rebuild the header row is made 3 units taller after the saved collapse
                    ' states are restored.
                    CollapseGridExtra = 3
                    .set_RowHeight(0, .get_RowHeight(0) + CollapseGridExtra)
                End If


                ' Clearing the current cell and scrolling to the top-left come before drawing is
                ' turned back on, so the grid redraws once in its final state.
                .Row = -1
                .Col = -1

                .TopRow = 1
                .LeftCol = 1
                .SupressDrawing = False


                ' The grid is shown again only if it was visible before the rebuild.
                .Visible = GridVisible
            End With


            Exit Sub
        Catch ex As Exception
            ' On any failure drawing is switched back on and visibility restored, so the grid is
            ' not left frozen or hidden. The exception is logged, not rethrown.
            FORMOutput.GRD_PipeInternal.SupressDrawing = False
            FORMOutput.GRD_PipeInternal.Visible = GridVisible
            CommonFiles.WriteLog(ex)
        End Try
    End Sub

End Module
