' Builds a per-junction mass and energy balance table in the output window and provides solver
' helpers for tee and wye loss coefficients, pipe added-loss K factors and a zero-flow test at a
' junction. DispGenMassEnergyBalance runs in two modes. A setup call creates the tab page and adds
' grid rows, and later calls rewrite those same rows in place for a time step. Both modes use a
' shared row counter, so every call must walk junctions and pipes in the same order. WyeLoss reads
' the shared JctObj and PipeObj arrays, and it can also rewrite the branch flows it is given while
' it clamps flow splits.
Option Compare Text
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid

Partial Module SolveMod

#Region "IntermediateCalculations and Massand Energy Balances"

    '============================================================================
    '    INPUT:  If  setupoutput is true then add gridlist
    '            Or if timestep is valid then fill gridlist
    '
    '=============================================================================
    Public Sub DispGenMassEnergyBalance(Optional ByRef SetupOutput As Boolean = True, _
    Optional ByRef TimeStep As Integer = -1)
        ' With SetupOutput True, rows are appended with AddItem. With SetupOutput False, the
        ' existing rows are overwritten by row number, so one call must first build the grid
        ' before refresh calls are made for each TimeStep.
        Dim c As Integer
        Dim col As Integer
        Dim DataString As String
        Dim EnergyPipe As Double
        Dim EnergyJct As Double
        Dim MassPipe As Double
        Dim MassJct As Double
        Dim JctBal(MaxJctIndex) As Double
        Dim PipeHL(MaxPipeIndex) As Double
        Dim TotalPipeHL(MaxPipeIndex) As Double
        Dim EnergyUnit As String
        Dim JctH(MaxJctIndex) As Double
        Dim i As Integer
        Dim r As Integer
        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim j As Integer
        Dim ZeroEntry As String
        Dim MassUnit As String

        ZeroEntry = GetSpecialOutputTextNA()

        ''table should be bypassed if not detailed
        If COMPDATA.OutputData.BalanceDetail <> True Then Exit Sub

        ' The mass unit comes from pipe output parameter 4 when that parameter is in use, and
        ' otherwise from preferred unit 5. Boundary flows and pipe flows are both expressed in
        ' this unit, so the TOTAL row sums like quantities.
        If IsPipeOutputParameterUsed(4) = True Then
            MassUnit = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypePipe, 4)
        Else
            MassUnit = COMPDATA.ParameterData.PreferredUnits(5)
        End If
        ' Parameters 78, 79 and 69 are tried in that order, and the first one in use supplies the
        ' unit for the energy column. Otherwise preferred unit 25 is used.
        If IsPipeOutputParameterUsed(78) = True Then
            EnergyUnit = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypePipe, 78)
        ElseIf IsPipeOutputParameterUsed(79) = True Then
            EnergyUnit = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypePipe, 79)
        ElseIf IsPipeOutputParameterUsed(69) = True Then
            EnergyUnit = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypePipe, 69)
        Else
            EnergyUnit = COMPDATA.ParameterData.PreferredUnits(25)
        End If

        ' Only junctions of JctType 1 whose boundary flow units exist get a nonzero JctBal. Every
        ' other junction keeps 0, which later suppresses its In/Out of System row. The flow is
        ' converted from the base unit of unit family 5 into MassUnit.
        For i = 1 To MaxJctIndex
            'add entry for boundary flow if it is there
            Select Case JctObj(i).JctType
                Case 1
                    If UnitsExist(JctObj(i).JBranch.BoundaryFlowUnits) Then
                        JctBal(i) = JctObj(i).JBranch.BoundaryFlowSolver * UNITS.GetConversionFactor(5, UNITS.UnitFamily(5).BaseUnit, MassUnit)
                    End If
                Case 2
                Case 3
                Case Else
            End Select
        Next
        'obtain each pipe's solution mass flow
        Call GetPipeOutputVars(PipeHL, 4, MassUnit, 0, False, True, TimeStep, False, 3)
        ' The tab page is created only on the setup call. Refresh calls reuse the grid that is
        ' already docked in it.
        If SetupOutput Then
            With FORMOutput.TAB_GeneralOutput
                Dim SumTabPage As New C1.Win.C1Command.C1DockingTabPage()

                With SumTabPage
                    .Name = "Solution_Balance_Summary"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, _
                    "Solution Balance Summary", "", "", "", "")
                    .Tag = FORMOutput.GridTagSummary(11)
                    .Controls.Add(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum))
                    .BackColor = SystemColors.Control
                End With
                .TabPages.Add(SumTabPage)
            End With
        End If
        With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum)
            'the SetupOutput flag controls whether the line items
            ' will be added to the list
            'if the timestep is provided then the list is being
            'updated at that time step
            '.Clear will change gridlistObj.rows back to fixed
            .Clear()
            If SetupOutput Then
                .InitAFTGrid(FORMOutput.Name, True)
                .Dock = DockStyle.Fill
                .Tag = "Solution Balance Summary"
                ' The four columns are junction, connected pipe, mass flow and flow energy. At the
                ' end of setup the fourth column is removed when heat transfer is not modeled.
                .Cols = 4
                .Rows = 1    'heading only
            End If

            .TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
            "Jct", "", "", "", "")
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum), _
            TextAlignEnum.CenterBottom, 0, 1, TextAlignEnum.CenterTop)
            .TextMatrix(0, 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
            "Connected Pipes", "", "", "", "")
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum), _
            TextAlignEnum.CenterBottom, 1, 1, TextAlignEnum.CenterTop)
            .TextMatrix(0, 2) = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, _
            "Mass Flow", "", "", "", "") & vbCrLf & "(" & MassUnit & ")"
            CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum), _
            TextAlignEnum.CenterBottom, 2, 1, TextAlignEnum.CenterTop)
            ' This guard matters on refresh calls, because after setup has dropped the energy
            ' column, Cols is 3 and column 3 does not exist.
            If .Cols >= 4 Then
                .TextMatrix(0, 3) = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, "Flow Energy", "", "", "", "") & vbCrLf & _
                "(" & EnergyUnit & ")"
                CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum), _
                TextAlignEnum.CenterBottom, 3, 1, TextAlignEnum.CenterTop)
            End If
        End With
        ' r counts the data rows below heading row 0. In refresh mode r is the grid row being
        ' written, so the row sequence produced below must match the setup call exactly.
        r = 0
        'process the balance list: first one pass for main elements
        For JctIndex = 1 To MaxJctIndex
            ' Junctions are listed in display order through JctIndexFromRow, and i is the junction
            ' index used for every lookup inside this loop.
            i = JctIndexFromRow(JctIndex)
            MassPipe = 0
            EnergyPipe = 0
            For PipeIndex = 1 To JctObj(i).NumberOfPipes
                j = JUNCTION.GetNthPipeIndex(i, PipeIndex, False)
                'pipe mass flow sign is taken relative to this jct
                If JctObj(i).PipeNumber(PipeIndex) > 0 Then
                    MassJct = PipeHL(j)
                Else
                    MassJct = -PipeHL(j)
                End If
                ' MassPipe accumulates the signed flows. For example, a pipe with positive
                ' PipeNumber carrying 3 adds +3, and a pipe with negative PipeNumber carrying 3
                ' adds -3, giving 0 for that pair.
                MassPipe = MassPipe + MassJct

                ' The energy value comes from parameter 79 when PipeNumber is positive, and from
                ' parameter 78 negated otherwise. The call is repeated for each connected pipe and
                ' read back at index j.
                If JctObj(i).PipeNumber(PipeIndex) > 0 Then
                    Call GetPipeOutputVars(TotalPipeHL, 79, EnergyUnit, j, False, _
                    True, TimeStep, False, 3)
                    EnergyJct = TotalPipeHL(j)
                Else
                    Call GetPipeOutputVars(TotalPipeHL, 78, EnergyUnit, j, False, _
                    True, TimeStep, False, 3)
                    EnergyJct = -TotalPipeHL(j)
                End If
                EnergyPipe = EnergyPipe + EnergyJct

                DataString = ""
                ' The junction name goes only on the first pipe row of its group. Later rows leave
                ' column 0 blank so the group reads as one junction.
                If PipeIndex = 1 Then
                    DataString = JctObj(i).NumberAndName(False, 1, False)
                End If

                ' Fields are tab separated so that AddItem and Clip place them in successive
                ' columns.
                DataString = DataString & vbTab & _
                PipeObj(j).NumberAndName(False, 1, True)

                DataString = DataString & vbTab & _
                FormattedNumber(MassJct, MassJct, MassJct, COMPDATA.OutputData.Digits)

                DataString = DataString & vbTab & _
                FormattedNumber(EnergyJct, EnergyJct, EnergyJct, COMPDATA.OutputData.Digits)
                With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum)
                    r = r + 1
                    ' A refresh grows Rows when this call produces more rows than the grid holds.
                    ' It then selects columns 0 to Cols-1 of row r and pastes the string through
                    ' Clip.
                    If SetupOutput Then
                        .AddItem(DataString)
                        .InitCellDataStructForRow(.Rows - 1)
                    Else
                        If (r + 1) > .Rows Then .Rows = r + 1
                        col = .Cols - 1
                        .Row = r
                        .RowSel = r
                        .Col = 0
                        .ColSel = col
                        .Clip = DataString
                    End If
                    ' The first row of each junction gets a control-colored name cell. A width-2
                    ' top border separates it from the previous junction's group, which is skipped
                    ' for the first data row.
                    If PipeIndex = 1 Then
                        .Select(r, 0, r, 0)
                        .CellBackColor = System.Drawing.SystemColors.Control
                        'draw border
                        If r > 1 Then
                            .Select(r, 0, r, .Cols - 1)
                            .DrawTopBorder(r, 0, r, .Cols - 1, 2)
                        End If
                    Else
                        .Select(r, 0, r, 0)
                        .CellBackColor = System.Drawing.SystemColors.Window
                    End If
                End With
            Next
            ' The extra boundary row appears only when JctBal is nonzero. Its flow and energy are
            ' added into the junction totals, so the TOTAL reflects flow across the system
            ' boundary.
            If Math.Abs(JctBal(i)) > 0.0R Then
                MassJct = JctBal(i)
                MassPipe = MassPipe + MassJct
                If JctBal(i) > 0.0R Then
                    'compute inflow boundary energy for jct enthalpy
                    'calculation.
                    If JctObj(i).JctType = 1 Then
                        ' Junction parameter 19 is fetched in the fixed unit BTU/lbm, so that
                        ' multiplying by the flow and by Convert_From_Btu_p_s yields a value in
                        ' EnergyUnit.
                        Call GetJctOutputVars(JctH, 19, "BTU/lbm", i, True, -1, False, 3)
                    End If
                Else
                    Call GetJctOutputVars(JctH, 19, "BTU/lbm", i, True, -1, False, 3)
                End If

                'inflow (mass and energy terms into system)
                EnergyJct = UNITS.Convert_From_Btu_p_s(EnergyUnit) * JctH(i) * JctBal(i)
                'Outflow from system is negative
                'Q=DotProduct (mdot,h)
                EnergyPipe = EnergyPipe + EnergyJct
                ' For example, JctBal = 2 and JctH = 10 give 20 before unit conversion, while
                ' JctBal = -2 gives -20.
                DataString = ""
                ' Column 0 stays empty and column 1 holds a fixed, untranslated label.
                DataString = DataString & vbTab & "In/Out of System"
                DataString = DataString & vbTab & FormattedNumber(MassJct, MassJct, MassJct, _
                COMPDATA.OutputData.Digits)
                DataString = DataString & vbTab & FormattedNumber(EnergyJct, EnergyJct, _
                EnergyJct, COMPDATA.OutputData.Digits)
                With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum)
                    r = r + 1
                    If SetupOutput Then
                        .AddItem(DataString)
                        .InitCellDataStructForRow(.Rows - 1)
                    Else
                        If (r + 1) > .Rows Then .Rows = r + 1
                        col = .Cols - 1
                        .Row = r
                        .RowSel = r
                        .Col = 0
                        .ColSel = col
                        .Clip = DataString
                    End If
                    .Select(r, 0, r, 0)
                    .CellBackColor = System.Drawing.SystemColors.Window
                End With
            End If

            'JctIndex total section.
            DataString = ""
            ' The TOTAL row holds the sums of the pipe rows and the boundary row for this
            ' junction, so a value of 0 means the junction balances.
            DataString = DataString & vbTab & "TOTAL"
            DataString = DataString & vbTab & FormattedNumber(MassPipe, MassPipe, MassPipe, _
            COMPDATA.OutputData.Digits)
            DataString = DataString & vbTab & FormattedNumber(EnergyPipe, EnergyPipe, _
            EnergyPipe, COMPDATA.OutputData.Digits)


            'add/fill linegrid data here
            With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum)
                r = r + 1
                If SetupOutput Then
                    .AddItem(DataString)
                    .InitCellDataStructForRow(.Rows - 1)
                Else
                    If (r + 1) > .Rows Then .Rows = r + 1
                    col = .Cols - 1
                    .Row = r
                    .RowSel = r
                    .Col = 0
                    .ColSel = col
                    .Clip = DataString
                End If
                .Select(r, 0, r, 0)
                .CellBackColor = System.Drawing.SystemColors.Window
                ' A width-1 border over columns 2 onward sets the sums apart from the item rows
                ' above. It stays lighter than the width-2 border used between junction groups.
                If r > 1 Then
                    .Select(r, 2, r, .Cols - 1)
                    .DrawTopBorder(r, 2, r, .Cols - 1, 1)
                End If
            End With

        Next

        ' The energy column is dropped only during setup. Refresh calls never add it back, which
        ' is why the header guard above exists.
        With FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum)
            'remove the additional energy col width (4th col) if no heat transfer modeled
            If SetupOutput And Not IsHeatTransferModeled() Then
                .Cols = .Cols - 1
            End If
            ' Rows left over from an earlier, longer refresh are trimmed so that exactly r data
            ' rows remain under the heading.
            If Not SetupOutput And r + 1 < .Rows Then 'add one for the heading row
                .Rows = r + 1
            End If
            For c = 0 To .Cols - 1
                .AutoSizeCols()
            Next
            ' Setting Row and Col to -1 clears the selection that served as a paste cursor, and
            ' TopRow and LeftCol scroll the view back to the start.
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
        End With
    End Sub

    ''' <summary>
    ''' Returns the loss coefficient for one leg (PipeIndex) of a three-pipe junction. Pipe3, the
    ''' third connected pipe, acts as the common header and always gets 0. Angle is ByVal, so
    ''' halving it stays local. FlowPipeTee is ByRef, and its entries 1 and 2 may be rewritten when
    ''' a flow split is clamped, so the caller sees the clamped flows.
    ''' </summary>
    Private Function WyeLoss(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, _
    ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal Angle As Single) As Single
        Dim KBlade As Single
        Dim KWall As Single
        Dim Ksjj As Single
        Dim Aratio1 As Single
        Dim Aratio2 As Single
        Dim j As Integer
        Dim Ratio1 As Single
        Dim Ratio2 As Single
        Dim Vel1 As Single
        Dim VelTee As Single
        Dim k As Single
        Dim Pipe1 As Integer
        Dim Pipe2 As Integer
        Dim Pipe3 As Integer

        'Find Global Minimum Fractional Flow for this solvedp Iteration
        If UserMinFlowSplit >= 0.0# And UserMinFlowSplit <= 0.1 Then
            ' k bounds both branch flow ratios to the range k to 1-k. A user value is accepted
            ' only when it lies between 0 and 0.1.
            k = UserMinFlowSplit
        Else
            'use default value
            k = 0.001!
        End If
        ' LossType 2 returns 0 for every pattern and skips all flow clamping.
        Select Case JctObj(JctIndex).JTeeWye.LossType
            Case 2 ' for No tee losses, Function should return zero
                WyeLoss = 0.0#
            Case Else
                With JctObj(JctIndex)
                    Pipe1 = .PipeIndex(1)
                    Pipe2 = .PipeIndex(2)
                    Pipe3 = .PipeIndex(3)
                End With

                ' Patterns 1 to 4 return 0 from this function. Only patterns 5 and 6 compute a
                ' coefficient and may adjust flows.
                Select Case Pattern
                    Case 1, 2, 3, 4
                        WyeLoss = 0.0#
                    Case 5
                        'Section 1.3.5 or "Squaring Up" arbitrary tee
                        'convert pipe angle to the angle we should be using in this calc. halved.
                        Angle = Angle / 2
                        ' Pipe3's area, density and flow serve as the reference for both branch
                        ' ratios.
                        j = Pipe3
                        'find density 'theta' needed to find the density ratio
                        Dim pnum As Integer = FindPipeEndpoint(Pipe3, JctIndex)
                        Dim theta As Single = DensityStaticInPipe(Pipe3, pnum, FlowPipeTee(3))
                        pnum = FindPipeEndpoint(Pipe1, JctIndex)
                        ' RhoRatio is header density over branch density, which makes Ratio1 the
                        ' volumetric flow ratio Q1/Q3 and not a mass flow ratio.
                        Dim RhoRatio As Single = theta / DensityStaticInPipe(Pipe1, pnum, FlowPipeTee(1))
                        ' Header velocity is mass flow divided by area times density, and it is
                        ' used at the end to rescale the coefficient.
                        Vel1 = FlowPipeTee(3) / (PipeObj(j).Area(diaChangeEnum.diaSolverReduced) * theta)
                        'next compute vel ratio for branch line 1.
                        Ratio1 = Math.Abs(FlowPipeTee(1) / FlowPipeTee(3) * RhoRatio)
                        If Ratio1 > 1.0! Then Ratio1 = 1.0!
                        Aratio1 = PipeObj(Pipe1).Area(diaChangeEnum.diaSolverReduced) / PipeObj(j).Area(diaChangeEnum.diaSolverReduced)
                        ' For example, with k = 0.001, FlowPipeTee(3) = 10, RhoRatio = 1 and
                        ' FlowPipeTee(1) = 0.005, Ratio1 is 0.0005. It is raised to 0.001, and
                        ' FlowPipeTee(1) becomes 0.01 with its sign kept.
                        If Ratio1 < k Then
                            Ratio1 = k
                            FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * Ratio1 * Math.Abs(FlowPipeTee(3) / RhoRatio)
                        ElseIf Ratio1 > 1.0! - k Then
                            Ratio1 = 1.0! - k
                            FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * Ratio1 * Math.Abs(FlowPipeTee(3) / RhoRatio)
                        End If
                        ' The density ratio is recomputed against pipe 2. FlowPipeTee(3) is never
                        ' clamped, so the header density input is unchanged.
                        pnum = FindPipeEndpoint(Pipe3, JctIndex)
                        theta = DensityStaticInPipe(Pipe3, pnum, FlowPipeTee(3))
                        pnum = FindPipeEndpoint(Pipe2, JctIndex)
                        RhoRatio = theta / DensityStaticInPipe(Pipe2, pnum, FlowPipeTee(2))
                        'next compute vel ratio for branch line 2.
                        Ratio2 = Math.Abs(FlowPipeTee(2) / FlowPipeTee(3) * RhoRatio)
                        If Ratio2 > 1.0! Then Ratio2 = 1.0!
                        Aratio2 = PipeObj(Pipe2).Area(diaChangeEnum.diaSolverReduced) / PipeObj(j).Area(diaChangeEnum.diaSolverReduced)  'branch - main header area ratio
                        If Ratio2 < k Then
                            Ratio2 = k
                            'change value sign of flow after minimizing flow velocity
                            FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * Ratio2 * Math.Abs(FlowPipeTee(3) / RhoRatio)
                        ElseIf Ratio2 > (1.0! - k) Then
                            Ratio2 = 1.0! - k
                            'change value sign of flow after minimizing flow velocity
                            FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * Ratio2 * Math.Abs(FlowPipeTee(3) / RhoRatio)
                        End If
                        'for flow split ratio see Blevins p.379

                        If PipeIndex = Pipe3 Then
                            WyeLoss = 0.0#
                        Else
                            'compute branch line 1 loss coeficient for flow through the tee.
                            If PipeIndex = Pipe1 Then
                                Ksjj = 1.0#
                                KWall = 1.0#
                                ' The factor 0.0174532... converts Angle from degrees to the
                                ' radians that Math.Cos expects. KBlade is a coefficient referred
                                ' to header velocity and is converted at the end.
                                KBlade = Ksjj + (KWall - KsPrime(Angle)) * ((Ratio1 / Aratio1) ^ 2) - 2 * (Ratio1 / Aratio1) * Math.Cos(0.01745329277777778 * Angle)

                                'Find velocity in pipe1 to use in tee loss calc. for pipe1.
                                pnum = FindPipeEndpoint(PipeIndex, JctIndex)
                                theta = DensityStaticInPipe(PipeIndex, pnum, FlowPipeTee(1))
                                ' VelTee is the branch velocity found the same way as Vel1, using
                                ' the possibly clamped branch flow.
                                VelTee = FlowPipeTee(1) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * theta)

                            ElseIf PipeIndex = Pipe2 Then
                                'compute branch line 2 loss coefficient for flow through the tee.
                                Ksjj = 1.0#
                                KWall = 1.0#
                                KBlade = Ksjj + (KWall - KsPrime(Angle)) * ((Ratio2 / Aratio2) ^ 2) - 2 * (Ratio2 / Aratio2) * Math.Cos(0.01745329277777778 * Angle)

                                'Find velocity in pipe2 to use in tee loss calc. for pipe2.
                                pnum = FindPipeEndpoint(PipeIndex, JctIndex)
                                theta = DensityStaticInPipe(PipeIndex, pnum, FlowPipeTee(2))
                                VelTee = FlowPipeTee(2) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * theta)
                            End If
                            'compute tee loss using the header velocity and the loss coefficient based on
                            'the specified flow pattern
                            If Math.Abs(VelTee) > 1.0E-10 Then
                                ' The coefficient is rescaled from header velocity to branch
                                ' velocity. For example, KBlade = 0.5, Vel1 = 2 and VelTee = 1
                                ' give 2.0. A PipeIndex matching none of the three legs leaves
                                ' VelTee and KBlade at 0, and the result is 0.
                                WyeLoss = KBlade * (Vel1 / VelTee) ^ 2
                            Else
                                WyeLoss = 0.0#
                            End If
                        End If

                    Case 6
                        'Section 1.3.8 for wye tee at arbitrary angle, Change at branch lines. if statements determine which branch going in.
                        Angle = Angle / 2
                        j = Pipe3
                        'find density 'theta' needed to find the density ratio
                        Dim pnum As Integer = FindPipeEndpoint(Pipe3, JctIndex)
                        Dim theta As Single = DensityStaticInPipe(Pipe3, pnum, FlowPipeTee(3))
                        pnum = FindPipeEndpoint(Pipe1, JctIndex)
                        ' In this case theta is reused to hold the density ratio, not a density.
                        theta = theta / DensityStaticInPipe(Pipe1, pnum, FlowPipeTee(1))
                        'next compute vel ratio for branch line 1.
                        Ratio1 = Math.Abs(FlowPipeTee(1) / FlowPipeTee(3) * theta)
                        If Ratio1 > 1.0! Then Ratio1 = 1.0!
                        Aratio1 = PipeObj(Pipe1).Area(diaChangeEnum.diaSolverReduced) / PipeObj(j).Area(diaChangeEnum.diaSolverReduced)  'branch - main header area ratio
                        If Ratio1 < k Then
                            Ratio1 = k
                            'change value sign of flow after minimizing flow velocity
                            FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * Ratio1 * Math.Abs(FlowPipeTee(3) / theta)
                        ElseIf Ratio1 > (1.0! - k) Then
                            Ratio1 = 1.0! - k
                            'change value sign of flow after minimizing flow velocity
                            FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * Ratio1 * Math.Abs(FlowPipeTee(3) / theta)
                        End If

                        pnum = FindPipeEndpoint(Pipe3, JctIndex)
                        theta = DensityStaticInPipe(Pipe3, pnum, FlowPipeTee(3))
                        pnum = FindPipeEndpoint(Pipe2, JctIndex)
                        theta = theta / DensityStaticInPipe(Pipe2, pnum, FlowPipeTee(2))
                        'next compute vel ratio for branch line 2.
                        Ratio2 = Math.Abs(FlowPipeTee(2) / FlowPipeTee(3) * theta)
                        If Ratio2 > 1.0! Then Ratio2 = 1.0!
                        Aratio2 = PipeObj(Pipe2).Area(diaChangeEnum.diaSolverReduced) / PipeObj(j).Area(diaChangeEnum.diaSolverReduced)  'branch - main header area ratio
                        If Ratio2 < k Then
                            Ratio2 = k
                            'change value sign of flow after minimizing flow velocity
                            FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * Ratio2 * Math.Abs(FlowPipeTee(3) / theta)
                        ElseIf Ratio2 > (1.0! - k) Then
                            Ratio2 = 1.0! - k
                            'change value sign of flow after minimizing flow velocity
                            FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * Ratio2 * Math.Abs(FlowPipeTee(3) / theta)
                        End If

                        'for flow split ratio see Blevins p.379

                        If PipeIndex = Pipe3 Then
                            WyeLoss = 0.0#
                        Else
                            Select Case Angle
                                Case Is < 20.0!
                                    ' For example, with Ratio1 = Ratio2 = 0.5 in the middle
                                    ' bucket, KBlade = 3.3 + 0.03125 - 0.75 - 2.3 = 0.28125.
                                    KBlade = 7.3 * Ratio1 + 0.07 * (Ratio1 ^ 4 + Ratio2 ^ 4) - 3.7 * Ratio1 ^ 2 - 2.64
                                    Ksjj = 7.3 * Ratio2 + 0.07 * (Ratio1 ^ 4 + Ratio2 ^ 4) - 3.7 * Ratio2 ^ 2 - 2.64
                                Case Is < 40.0!
                                    KBlade = 6.6 * Ratio1 + 0.25 * (Ratio1 ^ 4 + Ratio2 ^ 4) - 3.0 * Ratio1 ^ 2 - 2.3
                                    Ksjj = 6.6 * Ratio2 + 0.25 * (Ratio1 ^ 4 + Ratio2 ^ 4) - 3.0 * Ratio2 ^ 2 - 2.3
                                Case Else
                                    KBlade = 5.6 * Ratio1 + 0.5 * (Ratio1 ^ 4 + Ratio2 ^ 4) - 2.0 * Ratio1 ^ 2 - 1.8
                                    Ksjj = 5.6 * Ratio2 + 0.5 * (Ratio1 ^ 4 + Ratio2 ^ 4) - 2.0 * Ratio2 ^ 2 - 1.8
                            End Select
                            If PipeIndex = Pipe1 Then
                                'tee flow is to pipe1
                                If FlowPipeTee(1) <> 0.0# Then
                                    ' The coefficient is rescaled by the ratio of header to branch
                                    ' dynamic pressure. A zero branch flow skips that ratio and
                                    ' returns 0.
                                    WyeLoss = KBlade * DynPressureInPipe_Arrow(JctIndex, Pipe3, 0.0#, True, True) / DynPressureInPipe_Arrow(JctIndex, Pipe1, 0.0#, True, True)
                                Else
                                    WyeLoss = 0.0#
                                End If
                            ElseIf PipeIndex = Pipe2 Then
                                'tee flow is to pipe2
                                If FlowPipeTee(2) <> 0.0# Then
                                    WyeLoss = Ksjj * DynPressureInPipe_Arrow(JctIndex, Pipe3, 0.0#, True, True) / DynPressureInPipe_Arrow(JctIndex, Pipe2, 0.0#, True, True)
                                Else
                                    WyeLoss = 0.0#
                                End If
                            End If
                        End If
                End Select
        End Select
    End Function


    Public Sub XferSolutionVars(ByVal TargetLeg As Integer, _
    Optional ByRef UpdatePipeResistance As Boolean = True, _
    Optional ByRef RestoreSolutionStatus As Boolean = False, _
    Optional ByRef CalcDPDeficit As Boolean = False, _
    Optional ByRef DPDeficit As Single = 0)

    End Sub

    Private Function GetKCorrectForNonnewtonian(ByRef JctIndex As Integer, _
    ByRef PipeIndex As Integer, ByRef LossModel As Integer, _
    Optional ByRef TimeStep As Integer = -1, _
    Optional ByVal LocalMdot As Single = -1.2201901E+20!) As Single
    End Function

    ''' <summary>
    ''' Sums the pipe's added-loss K and 3K values, each scaled by DesignFactorLosses. For example,
    ''' K = 2, 3K = 0.5 and factor 1.1 give 2.2 + 0.55 = 2.75.
    ''' </summary>
    Public Function GetPipeKFactor(ByRef PipeIndex As Integer, _
    Optional ByVal LocalMdot As Single = -1.2201901E+20!) As Single
        Dim KCorrection3K As Single
        Dim KCorrectionK As Single

        'Apply Design factor to the added loss K values
        KCorrectionK = PipeObj(PipeIndex).AddLossK(True) * PipeObj(PipeIndex).DesignFactorLosses
        KCorrection3K = PipeObj(PipeIndex).AddLoss3K() * PipeObj(PipeIndex).DesignFactorLosses

        'store value for the next calc.
        PipeObj(PipeIndex).PreviousKCorrection = KCorrectionK
        ' Each call overwrites PreviousKCorrection with the scaled K part only. The 3K part is not
        ' included, so 2.2 is stored in the example above.
        GetPipeKFactor = KCorrectionK + KCorrection3K

    End Function
    ''' <summary>
    ''' Returns True only when every pipe connected to the junction has zero flow at the end
    ''' touching it. It returns False at the first nonzero flow, and a junction with no pipes
    ''' returns True.
    ''' </summary>
    Public Function AllZeroK(ByRef JctIndex As Integer) As Boolean
        Dim PipeIndex As Integer
        Dim flow As Single
        Dim Leg As Integer

        With JctObj(JctIndex)
            For Leg = 1 To .NumberOfPipes
                PipeIndex = .PipeIndex(Leg)
                ' The sign of PipeIndexSigned shows which end of the pipe sits at this junction.
                ' That end decides whether DP_Out or DP_In is read.
                If .PipeIndexSigned(Leg) > 0 Then
                    'get outlet flow
                    flow = DP_Out(PipeIndex)
                ElseIf .PipeIndexSigned(Leg) < 0 Then
                    'get inlet flow
                    flow = DP_In(PipeIndex)
                End If
                If flow <> 0 Then
                    AllZeroK = False
                    Exit Function
                End If
            Next Leg
        End With
        AllZeroK = True
    End Function


#End Region

End Module
