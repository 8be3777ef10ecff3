' Two routines keep time-integrated valve and component totals and show valve results over time.
' UpdateAccumulatedData adds each rate times DeltaTime into running totals on pipes, junctions,
' pumps, valves and heat exchangers. For each component group it scans the junctions in index
' order to build a 1-based ID list, fetches one output array per quantity through the matching
' Get*OutputVars call, then scans the junctions again in the same order and adds slot k to the
' k-th matching component, so both scans must use the same filter and order.
' DispGenVlvTransientData reuses the valve IDs held by MSValveSumOutput and builds one
' tab-separated text row per valve and saved time step. It then adds those rows to the valve
' transient grid on a new tab, grouped under each valve's first time row, and sets up the headers
' and column data.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Module SolveMod


    'Accumulate all Accumulated variables
    Private Sub UpdateAccumulatedData()
        Dim i As Integer

        ' Passed to every Get*OutputVars call in this routine, in the argument position that
        ' DispGenVlvTransientData fills with a time-step index.
        Dim InitJCountResults As Integer = -1

        'For each pipe, add output flow rate*DeltaTime
        '********************************************
        For i = 1 To MaxPipeIndex
            With PipeObj(i)
                ' Rectangle-rule integration: each call adds one interval, so a rate of 2 over a
                ' DeltaTime of 0.5 adds 1, and calling this twice in one step would add the same
                ' interval twice.
                .OutputFlowAccPipe += .OutputFlowPipe * DeltaTime
            End With
        Next

        ' Accumulate Junction Data
        '*********************
        Dim MassFlow(MaxJctIndex) As Double
        Dim VolFlow(MaxJctIndex) As Double
        Dim ThruMassFlow(MaxJctIndex) As Double
        Dim ThruVolFlow(MaxJctIndex) As Double
        ' Each call fills one array with a single junction quantity for every junction.
        GetJctOutputVars(MassFlow, JCTDATA.joMassFlowRate, "", 0, False, InitJCountResults, False, 3)
        GetJctOutputVars(VolFlow, JCTDATA.joVolFlowRate, "", 0, False, InitJCountResults, False, 3)
        GetJctOutputVars(ThruMassFlow, JCTDATA.joMassFlowThru, "", 0, False, InitJCountResults, False, 3)
        GetJctOutputVars(ThruVolFlow, JCTDATA.joVolFlowThru, "", 0, False, InitJCountResults, False, 3)

        For i = 1 To MaxJctIndex
            With JctObj(i)
                .OutputMassFlowAcc += MassFlow(i) * DeltaTime
                .OutputVolFlowAcc += VolFlow(i) * DeltaTime
                ' Through-flows are added only when above the GetSpecialOutputFlags(0, True)
                ' threshold, so values at or below it stay out of the totals;
                ' DispGenVlvTransientData shows such values through GetSpecialOutputText instead
                ' of as numbers. Net mass and volume flows above have no such filter.
                If ThruMassFlow(i) > GetSpecialOutputFlags(0, True) Then .OutputMassFlowThruAcc += ThruMassFlow(i) * DeltaTime
                If ThruVolFlow(i) > GetSpecialOutputFlags(0, True) Then .OutputVolFlowThruAcc += ThruVolFlow(i) * DeltaTime
            End With
        Next i

        ' PumpSum
        '*************************************************
        If NumberOfComponentTypes(COMPNUM_PUMP) > 0 Then
            Dim NumPumps As Integer
            NumPumps = 0
            ' Filled from index 1, so entry 0 stays unused and NumPumps ends as the count of pump
            ' junctions found.
            Dim PumpCompIDArray(NumberOfComponentTypes(COMPNUM_PUMP)) As Integer
            For i = 1 To MaxJctIndex
                If JctObj(i).JctType = CompType.ComponentType_Pump Then
                    NumPumps += 1
                    PumpCompIDArray(NumPumps) = i
                End If
            Next i

            Dim pumpsum_MassFlow(), pumpsum_VolFlow(), pumpsum_OverallPower(), pumpsum_IdealPower(), pumpsum_ShaftPower(), pumpsum_MotorPower() As Double
            Dim HaveViscPumpCorrections As Boolean
            Dim PumpSumOutputNum As Integer

            ' Evaluated once and passed unchanged to all six pump-sum calls.
            HaveViscPumpCorrections = ViscousPumpCorrectionsExist(0)
            ReDim pumpsum_MassFlow(NumPumps)
            ReDim pumpsum_VolFlow(NumPumps)
            ReDim pumpsum_OverallPower(NumPumps)
            ReDim pumpsum_IdealPower(NumPumps)
            ReDim pumpsum_ShaftPower(NumPumps)
            ReDim pumpsum_MotorPower(NumPumps)
            ' Each result array is 1-based, and element k belongs to the junction in
            ' PumpCompIDArray(k).
            GetPumpSumOutputVars(NumPumps, PumpCompIDArray, pumpsum_MassFlow, pumpsumOutputEnum.pumpsumMassFlow, "", 0, HaveViscPumpCorrections, False, InitJCountResults, False)
            GetPumpSumOutputVars(NumPumps, PumpCompIDArray, pumpsum_VolFlow, pumpsumOutputEnum.pumpsumVolumeFlow, "", 0, HaveViscPumpCorrections, False, InitJCountResults, False)
            GetPumpSumOutputVars(NumPumps, PumpCompIDArray, pumpsum_OverallPower, pumpsumOutputEnum.pumpsumOverallPower, "", 0, HaveViscPumpCorrections, False, InitJCountResults, False)
            GetPumpSumOutputVars(NumPumps, PumpCompIDArray, pumpsum_IdealPower, pumpsumOutputEnum.pumpsumIdealPower, "", 0, HaveViscPumpCorrections, False, InitJCountResults, False)
            GetPumpSumOutputVars(NumPumps, PumpCompIDArray, pumpsum_ShaftPower, pumpsumOutputEnum.pumpsumShaftPower, "", 0, HaveViscPumpCorrections, False, InitJCountResults, False)
            GetPumpSumOutputVars(NumPumps, PumpCompIDArray, pumpsum_MotorPower, pumpsumOutputEnum.pumpsumMotorPower, "", 0, HaveViscPumpCorrections, False, InitJCountResults, False)
            PumpSumOutputNum = 0
            ' Second scan in the same ascending order as the first, so the running
            ' PumpSumOutputNum lines up with PumpCompIDArray.
            For i = 1 To MaxJctIndex
                If JctObj(i).JctType = CompType.ComponentType_Pump Then
                    With JctObj(i).JPump
                        PumpSumOutputNum += 1
                        .OutputMassFlowAcc += pumpsum_MassFlow(PumpSumOutputNum) * DeltaTime
                        .OutputVolFlowAcc += pumpsum_VolFlow(PumpSumOutputNum) * DeltaTime
                        ' The four power totals are scaled by the factor UNITS.Convert_To_kW_hr
                        ' returns for "Btu" before the time multiply, while the pump flow totals
                        ' above are not scaled.
                        .OutputOverallPowerAcc += pumpsum_OverallPower(PumpSumOutputNum) * UNITS.Convert_To_kW_hr("Btu") * DeltaTime
                        .OutputIdealPowerAcc += pumpsum_IdealPower(PumpSumOutputNum) * UNITS.Convert_To_kW_hr("Btu") * DeltaTime
                        .OutputShaftPowerAcc += pumpsum_ShaftPower(PumpSumOutputNum) * UNITS.Convert_To_kW_hr("Btu") * DeltaTime
                        .OutputMotorPowerAcc += pumpsum_MotorPower(PumpSumOutputNum) * UNITS.Convert_To_kW_hr("Btu") * DeltaTime
                    End With
                End If
            Next i
        End If

        ' ValveSum
        '*************************************************
        If (NumberOfComponentTypes(COMPNUM_CTRLVLV) + NumberOfComponentTypes(COMPNUM_RELIEFVLV) + NumberOfComponentTypes(COMPNUM_SHUTOFFVLV) + NumberOfComponentTypes(COMPNUM_CHKVLV) + NumberOfComponentTypes(COMPNUM_3WAYVLV)) > 0 Then
            Dim NumValves As Integer
            Dim valvecompsum_MassFlow(), valvecompsum_VolFlow() As Double
            Dim ValveSumOutputNum As Integer

            NumValves = 0
            ' Three-way valves count twice here because each one takes two slots in the list
            ' below.
            Dim ValveCompIDArray(NumberOfComponentTypes(COMPNUM_SHUTOFFVLV) + NumberOfComponentTypes(COMPNUM_CTRLVLV) + NumberOfComponentTypes(COMPNUM_CHKVLV) + NumberOfComponentTypes(COMPNUM_RELIEFVLV) + 2 * NumberOfComponentTypes(COMPNUM_3WAYVLV)) As Integer
            For i = 1 To MaxJctIndex
                Select Case JctObj(i).JctType
                    Case CompType.ComponentType_CtrlVlv, CompType.ComponentType_ReliefVlv, CompType.ComponentType_ShutoffVlv, CompType.ComponentType_ChkVlv
                        NumValves = NumValves + 1
                        ValveCompIDArray(NumValves) = i
                    ' A three-way valve at junction 7 adds entries 7 and -7. The sign tells its
                    ' two outputs apart, and Abs recovers the junction index.
                    Case CompType.ComponentType_3WayVlv
                        'there are two entries
                        NumValves = NumValves + 1
                        ValveCompIDArray(NumValves) = i
                        NumValves = NumValves + 1
                        ValveCompIDArray(NumValves) = -i
                End Select
            Next i

            ReDim valvecompsum_MassFlow(NumValves)
            ReDim valvecompsum_VolFlow(NumValves)
            ' Results come back in ValveCompIDArray order, one slot per entry, including both
            ' slots of each three-way valve.
            GetValveSumOutputVars(NumValves, ValveCompIDArray, valvecompsum_MassFlow, VLVDATA.vsMassFlowRate, "", 0, False, InitJCountResults, False)
            GetValveSumOutputVars(NumValves, ValveCompIDArray, valvecompsum_VolFlow, VLVDATA.vsVolFlowRate, "", 0, False, InitJCountResults, False)
            ValveSumOutputNum = 0
            ' Consumes the result slots in the same junction order used to build ValveCompIDArray.
            ' With a shutoff valve at junction 3 and a three-way valve at 7, the list is {3, 7,
            ' -7}: slot 1 goes to junction 3, slot 2 to Acc1 of junction 7 and slot 3 to its Acc2.
            For i = 1 To MaxJctIndex
                Select Case JctObj(i).JctType
                    Case CompType.ComponentType_ShutoffVlv
                        With JctObj(i).JValve
                            ValveSumOutputNum += 1
                            .OutputMassFlowAcc += valvecompsum_MassFlow(ValveSumOutputNum) * DeltaTime
                            .OutputVolFlowAcc += valvecompsum_VolFlow(ValveSumOutputNum) * DeltaTime
                        End With
                    Case CompType.ComponentType_CtrlVlv
                        With JctObj(i).JControlValve
                            ValveSumOutputNum += 1
                            .OutputMassFlowAcc += valvecompsum_MassFlow(ValveSumOutputNum) * DeltaTime
                            .OutputVolFlowAcc += valvecompsum_VolFlow(ValveSumOutputNum) * DeltaTime
                        End With
                    Case CompType.ComponentType_ChkVlv
                        With JctObj(i).JCheckValve
                            ValveSumOutputNum += 1
                            .OutputMassFlowAcc += valvecompsum_MassFlow(ValveSumOutputNum) * DeltaTime
                            .OutputVolFlowAcc += valvecompsum_VolFlow(ValveSumOutputNum) * DeltaTime
                        End With
                    Case CompType.ComponentType_ReliefVlv
                        With JctObj(i).JReliefValve
                            ValveSumOutputNum += 1
                            .OutputMassFlowAcc += valvecompsum_MassFlow(ValveSumOutputNum) * DeltaTime
                            .OutputVolFlowAcc += valvecompsum_VolFlow(ValveSumOutputNum) * DeltaTime
                        End With
                    Case CompType.ComponentType_3WayVlv
                        With JctObj(i).JThreeWayValve
                            ' The first of the two consecutive slots matches the positive entry,
                            ' and the second matches the negated one.
                            ValveSumOutputNum += 1
                            .OutputMassFlowAcc1 += valvecompsum_MassFlow(ValveSumOutputNum) * DeltaTime
                            .OutputVolFlowAcc1 += valvecompsum_VolFlow(ValveSumOutputNum) * DeltaTime
                            ValveSumOutputNum += 1
                            .OutputMassFlowAcc2 += valvecompsum_MassFlow(ValveSumOutputNum) * DeltaTime
                            .OutputVolFlowAcc2 += valvecompsum_VolFlow(ValveSumOutputNum) * DeltaTime
                        End With
                End Select
            Next i
        End If

        ' HexSum
        '*************************************************
        If NumberOfComponentTypes(COMPNUM_HEATEXCH) > 0 Then
            Dim NumHex As Integer
            NumHex = 0
            ' Same build-then-match pattern as the pump section, indexed from 1.
            Dim HexIDArray(NumberOfComponentTypes(COMPNUM_HEATEXCH)) As Integer
            For i = 1 To MaxJctIndex
                If JctObj(i).JctType = CompType.ComponentType_HeatExch Then
                    NumHex += 1
                    HexIDArray(NumHex) = i
                End If
            Next i
            Dim hexsum_MassFlow(), hexsum_VolFlow(), hexsum_Energy() As Double
            Dim HexSumOutputNum As Integer

            ReDim hexsum_MassFlow(NumHex)
            ReDim hexsum_VolFlow(NumHex)
            ReDim hexsum_Energy(NumHex)
            GetHexSumOutputVars(NumHex, HexIDArray, hexsum_MassFlow, HEXDATA.hexMassFlowRate, "", 0, False, InitJCountResults, False)
            GetHexSumOutputVars(NumHex, HexIDArray, hexsum_VolFlow, HEXDATA.hexVolFlowRate, "", 0, False, InitJCountResults, False)
            ' Energy transfer is integrated without the unit factor applied to pump power.
            GetHexSumOutputVars(NumHex, HexIDArray, hexsum_Energy, HEXDATA.hexEnergyTransfer, "", 0, False, InitJCountResults, False)
            HexSumOutputNum = 0
            For i = 1 To MaxJctIndex
                If JctObj(i).JctType = CompType.ComponentType_HeatExch Then
                    With JctObj(i).JHeatExch
                        HexSumOutputNum += 1
                        .OutputMassFlowAcc += hexsum_MassFlow(HexSumOutputNum) * DeltaTime
                        .OutputVolFlowAcc += hexsum_VolFlow(HexSumOutputNum) * DeltaTime
                        .OutputEnergyAcc += hexsum_Energy(HexSumOutputNum) * DeltaTime
                    End With
                End If
            Next i
        End If
    End Sub

    'Outputs the valve Trans data for Display
    '******************************************
    Private Sub DispGenVlvTransientData()
        ' Holds one numeric parameter for every listed valve at a single time step, indexed from
        ' 1.
        Dim COnum() As Double
        Dim j, numtimes As Integer
        Dim ReturnStatus As Integer
        Dim strarr() As String
        Dim ColCount As Integer = 0
        Dim ColNum() As Integer
        Dim ColUnits() As String
        Dim MaxValue As Double
        Dim MinValue As Double

        ' TimeCount serves as the valve-entry counter in the data loops and as the elapsed step
        ' number in the row-building loop.
        Dim TimeCount, i, MSValveSumOutputNumItems As Integer
        Dim TabObj As C1.Win.C1Command.C1DockingTabPage
        Dim IDArray(), JctNumArray() As Integer, DispText() As String, ReturnRow() As Integer
        Dim ValveCount, DataIndex As Integer
        Dim TransData() As String
        Dim ValveIDCodeWithStr, TitleText As String
        Dim oldwidth, OutWidth As Integer

        ' Counts three-way valves twice, matching the two list entries each one gets.
        Dim AllValves As Integer = NumberOfComponentTypes(COMPNUM_SHUTOFFVLV) + NumberOfComponentTypes(COMPNUM_CTRLVLV) + NumberOfComponentTypes(COMPNUM_RELIEFVLV) + NumberOfComponentTypes(COMPNUM_CHKVLV) + (NumberOfComponentTypes(COMPNUM_3WAYVLV) * 2)

        'Check if we need to do anything...
        If OutputData.ValveDetail <> -1 Or AllValves = 0 Then
            Exit Sub
        End If

        'Build array of parameters and units, save into ordered column array
        '*********************************************************
        ReDim ColNum(OutputData.NumValveTransSumParamsUsed)
        ReDim ColUnits(OutputData.NumValveTransSumParamsUsed)
        For j = 1 To OutputData.NumValveTransSumParamsUsed
            ColCount = ColCount + 1
            ColNum(ColCount) = OutputData.DisplayOrderValveTrans(j).ParamID
            ColUnits(ColCount) = OutputData.DisplayOrderValveTrans(j).OutputDisplayUnits
            OutputData.DisplayOrderValveTrans(j).GridColumn = ColCount
        Next j
        'Reuse the data from valvesum
        MSValveSumOutputNumItems = MSValveSumOutput.NumItems 'in case the number changes each time, have to check it
        If MSValveSumOutputNumItems > 0 Then
            ReDim IDArray(MSValveSumOutputNumItems)
            ReDim JctNumArray(MSValveSumOutputNumItems)
            ReDim DispText(MSValveSumOutputNumItems)
            ReDim ReturnRow(MSValveSumOutputNumItems)
            For TimeCount = 1 To MSValveSumOutputNumItems
                ' ReturnStatus briefly holds the signed valve ID. Abs gives the junction index,
                ' and the sign is kept in IDArray for the three-way test further down.
                ReturnStatus = MSValveSumOutput(TimeCount)
                IDArray(TimeCount) = ReturnStatus
                JctNumArray(TimeCount) = JctObj(Abs(ReturnStatus)).Number
                DispText(TimeCount) = MSValveSumOutput.DispText(TimeCount)
                ' The valve summary row for this junction in the current scenario, used later to
                ' look up the valve ID code for each time.
                ReturnRow(TimeCount) = MSValveSumOutput.GetRowFromTag(JctObj(Abs(ReturnStatus)).Number, ScenarioMgr.CurrentNumber)
            Next TimeCount
        End If

        With FORMOutput
            ' With no valve entries the grid is hidden before any tab is created.
            If MSValveSumOutputNumItems = 0 Then
                .GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans).Visible = False
                Exit Sub
            End If
            With .GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans)
                .Visible = False
                .Clear()

                .Tag = FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridValveTrans)
                .Dock = DockStyle.Fill
                .InitAFTGrid(FORMOutput.Name, True) 'reinitialize in case grid was used for summary data

                ' Counts the saved steps 0, Frequency, 2*Frequency and so on up to TotalTimeSteps.
                ' For 100 steps and a frequency of 10 this gives 100\10+1 = 11, and for 105 steps
                ' it is still 11, matching the loop below.
                numtimes = (TransientControl.TotalTimeSteps \ TransientControl.Frequency) + 1

                'Create array for storing all data
                ValveCount = MSValveSumOutputNumItems
                ' One block of numtimes strings per valve entry, 1-based; the cell for valve v at
                ' step i sits at (v-1)*numtimes + 1 + i\Frequency.
                ReDim TransData(ValveCount * numtimes)
                'Add columns for each output
                .Cols = ColCount + 1

                .Enabled = True
            End With

            Dim RowCount As Integer = 0
            'Store Data for all times
            For i = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                RowCount = RowCount + 1
                For TimeCount = 1 To MSValveSumOutputNumItems
                    ' The status is stored on the junction so the formatting below can read it.
                    ' Both entries of a three-way valve write the same junction, so the later
                    ' entry's status is the one read.
                    JctObj(Abs(IDArray(TimeCount))).SolutionStatus = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, TimeCount, VLVDATA.vsVlvImportantStatus, i)
                Next TimeCount
                ' take each param and put in the array
                For j = 1 To ColCount
                    ' Text-only parameters are copied as returned, and numeric ones are formatted
                    ' below.
                    If ValveTransSumOutputParams(ColNum(j)).TextOnlyOutput Then
                        ReDim strarr(MSValveSumOutputNumItems)
                        Call GetValveSumTextOnlyVars(MSValveSumOutputNumItems, IDArray, strarr, ColNum(j), -1, i)
                        For TimeCount = 1 To MSValveSumOutputNumItems
                            ' With numtimes 11, valve entry 2 at step 30 lands in slot 11 + 1 + 3
                            ' = 15.
                            DataIndex = ((TimeCount - 1) * numtimes) + 1 + (i \ TransientControl.Frequency)
                            ' Each value ends with a tab, so the finished string fills consecutive
                            ' grid columns after the label's tab.
                            TransData(DataIndex) = TransData(DataIndex) + strarr(TimeCount) + vbTab
                        Next TimeCount
                    Else
                        ReDim COnum(MSValveSumOutputNumItems)  'so that we can FindMaxMin a single vlvParam
                        ' The step index i selects the time and ColUnits(j) the display units for
                        ' this column.
                        Call GetValveSumOutputVars(MSValveSumOutputNumItems, IDArray, COnum, ColNum(j), ColUnits(j), 0, True, i, False)
                        'Find max and min values, get output digits
                        Call Find_MaxMin_AbsoluteValues_In_Array(COnum, MSValveSumOutputNumItems, MinValue, MaxValue)
                        For TimeCount = 1 To MSValveSumOutputNumItems
                            ' COnum(TimeCount) This is the value of this param at time i for jct TimeCount
                            ReturnStatus = Abs(IDArray(TimeCount))
                            DataIndex = ((TimeCount - 1) * numtimes) + 1 + (i \ TransientControl.Frequency)
                            ' Values above the special-flag threshold are printed as numbers.
                            ' Otherwise a nonzero stored status shows "No Solution", and a zero
                            ' status shows the special output text.
                            If COnum(TimeCount) > GetSpecialOutputFlags(0, True) Then
                                TransData(DataIndex) = TransData(DataIndex) + FormattedNumber(COnum(TimeCount), MinValue, MaxValue, OutputData.Digits) + vbTab
                            Else
                                If JctObj(ReturnStatus).SolutionStatus <> 0 Then
                                    TransData(DataIndex) = TransData(DataIndex) + LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "") + vbTab
                                Else
                                    TransData(DataIndex) = TransData(DataIndex) + GetSpecialOutputText(COnum(TimeCount)) + vbTab
                                End If
                            End If
                        Next TimeCount
                    End If
                Next j
            Next i

            Err.Clear()
            TabObj = New C1.Win.C1Command.C1DockingTabPage
            With TabObj
                .Name = "Valve_Transient"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "Valve Transient", "", "", "", "")
                .Tag = FORMOutput.GridTagSummary(OutputForm.summarygridEnum.summarygridValveTrans)
                ' Moves the summary grid into the new tab page, which is then added to the general
                ' output tabs.
                .Controls.Add(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans))
                .BackColor = System.Drawing.SystemColors.Control
            End With
            .TAB_GeneralOutput.TabPages.Add(TabObj)

            With .GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans)
                ' Keeps only the header row, so each AddItem appends a data row after it.
                .Rows = 1
                .Cols = ColCount + 1
                .OutlineCol = 0
                .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple

                Dim Entry, Vlv As Integer
                ' For each valve entry, j walks its block in TransData while TimeCount restarts at
                ' 0 and advances by Frequency, so the time label matches the block slot.
                For Vlv = 1 To MSValveSumOutputNumItems
                    TimeCount = 0
                    For j = (1 + ((Vlv - 1) * numtimes)) To (Vlv * numtimes)
                        ' The ID code is looked up by summary row, not by the valve entry number,
                        ' at step TimeCount.
                        ReturnStatus = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, ReturnRow(Vlv), VLVDATA.vsVlvIDCode, TimeCount)
                        ' A positive entry gets the closed symbol only when closing. A negative
                        ' three-way entry gets it when closed or closing, and every other case
                        ' gets no symbol.
                        If ReturnStatus = VALVECODE.vcClosing And (IDArray(Vlv) > 0) Then
                            'This is an open closing valve (going to open)
                            'color the first label
                            ValveIDCodeWithStr = Trim(CStr(WorkspacePref.ClosedJctSymbol))
                        ElseIf (ReturnStatus = VALVECODE.vcClosed Or ReturnStatus = VALVECODE.vcClosing) And (IDArray(Vlv) < 0) Then
                            'This is an closed opening valve (going to closed)
                            'color the first label
                            ValveIDCodeWithStr = Trim(CStr(WorkspacePref.ClosedJctSymbol))
                        Else
                            ValveIDCodeWithStr = ""
                        End If
                        ' The four-space indent applies whether or not a symbol is present.
                        ValveIDCodeWithStr = "    " + ValveIDCodeWithStr
                        ' Label, then the step time in parentheses, then a tab and the prebuilt
                        ' tab-separated values for this valve and time.
                        .AddItem(ValveIDCodeWithStr + DispText(Vlv) + " " + AddParen(FORMOutput.CurrentTimeText(TimeCount, False), False) + vbTab + TransData(j))
                        .InitCellDataStructForRow(j)
                        ' Stores the signed valve ID on the row, so a three-way valve's two
                        ' outputs keep distinct row data.
                        .RowData(.Rows - 1) = IDArray(Vlv)
                        ' Marking only the first time row of each valve as a subtotal makes it the
                        ' outline node in column 0, with later times grouped under it.
                        If TimeCount = 0 Then
                            .IsSubtotal(.Rows - 1) = True
                        Else
                            .IsSubtotal(.Rows - 1) = False
                        End If

                        TimeCount = TimeCount + TransientControl.Frequency
                    Next j
                Next Vlv

                ' Draws a border above the first row of each valve after the first. With numtimes
                ' 11 and 3 valves, Entry takes 11 and 22, giving rows 12 and 23.
                For Entry = numtimes To (ValveCount - 1) * numtimes Step numtimes
                    .DrawTopBorder(Entry + 1, 0, Entry + 1, ColCount, 1)
                Next Entry

                ' If only the header remains, the tab added above is removed again.
                If .Rows = 1 Then 'we did not add any data
                    CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Valve_Transient")
                    Exit Sub
                End If

                .Row = 0
                .Col = 0
                ' The three-line corner header describes the column 0 labels: valve, junction and
                ' time.
                TitleText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, "Valve", "", "", "", "")
                TitleText = TitleText + vbCrLf + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "")
                TitleText = TitleText + vbCrLf + AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", ""), False)
                .Text = TitleText
                CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                'autosize
                .AutoSizeCol(0)
                .ColWidth(0) = .ColWidth(0) + AutoDetectCount
                For j = 1 To ColCount
                    .Col = j
                    .Row = 0
                    ' With wrapped headers the column is sized blank, then with the header without
                    ' units. If that header widens the column, the three-line header with units is
                    ' used; otherwise the other header form with units is used.
                    If OutputData.WrapHeaders Then
                        .Text = ""
                        .AutoSizeCol(j)
                        oldwidth = .ColumnCollection(.Col).Width
                        .Text = ValveTransSumOutputParams(ColNum(j)).HeaderNoUnits
                        .AutoSizeCol(j)
                        OutWidth = .ColumnCollection(.Col).Width
                        If OutWidth > oldwidth Then
                            .Text = ValveTransSumOutputParams(ColNum(j)).HeaderText3Lines(ColUnits(j))
                        Else
                            .Text = ValveTransSumOutputParams(ColNum(j))(ColUnits(j))
                        End If
                    Else
                        .Text = ValveTransSumOutputParams(ColNum(j)).HeaderText(ColUnits(j))
                    End If
                    .AutoSizeCol(j)
                    'All data columns are right aligned, except for strings, which should be left aligned.
                    If ValveTransSumOutputParams(ColNum(j)).TextOnlyOutput = False Then
                        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, j, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, j, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If
                    With ValveTransSumOutputParams(ColNum(j))
                        ' ColData keeps the unit index for each column, or -1 when the parameter
                        ' has no unit type.
                        If .UnitType >= 0 Then
                            ReturnStatus = UNITS.GetUnitIndex(.UnitType, ColUnits(j))
                        Else
                            ReturnStatus = -1
                        End If
                    End With
                    .ColData(j) = ReturnStatus
                Next j
                ' Collapses the outline, then clears the selection, scrolls to the first data cell
                ' and shows the finished grid.
                Call CommonControls.CollapseEntireGrid(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValveTrans))
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1

                .Visible = True
            End With
        End With

    End Sub


End Module
