' Fills caller-owned string arrays with display text for the valve, tank and pump summary tables,
' one entry per row, for output columns that hold text rather than numbers. Each routine first
' works out a row range from Index. For each row it then calls a matching
' ...JctIndexOrValueFromOutFile helper to get a junction index. A positive index means the text is
' built from the live JctObj entry; otherwise the row falls back to scenario arrays,
' GetSpecCondAndStatus reads or the NA text. Every readable label passes through
' LanguageObj.GetLangString. Only the valve routine's status column depends on a time step.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

    ''' <summary>
    ''' Writes text for valve summary column OutType into TempStrArray for the chosen rows.
    ''' TempStrArray must be indexable over the whole row range, since writes start at 1 or at
    ''' Index. localTimeStep only matters for transient runs: a value of 0 or more overrides the
    ''' output form's current step. Rows that match no case keep whatever text the caller left in
    ''' them.
    ''' </summary>
    Public Sub GetValveSumTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowValveIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As Integer, ByRef Index As Integer, Optional ByRef localTimeStep As Integer = -1)
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        Dim flowTemp As Single
        Dim ValueTemp As Double
        Dim Required As Boolean
        Dim JctIndex As Integer
        Dim JctState As Integer
        Dim JctModelStatus As Integer
        Dim JctType As Integer
        Dim JctSpecialStatus As Integer
        Dim PipeIndex As Integer
        Dim ValveType As Integer
        Dim i As Integer
        Dim ReturnText As String
        Dim ts As Integer
        ' Steady runs always read step 0 with Required False. Transient runs set Required True and
        ' choose a step: for example, localTimeStep 5 gives ts 5, while the default -1 falls back
        ' to FORMOutput.CurrentStep.
        If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Then
            Required = False
            ts = 0
        Else
            Required = True
            If (localTimeStep >= 0) Then
                ts = localTimeStep
            Else
                ts = FORMOutput.CurrentStep
            End If
        End If
        ' Index selects the rows. For example, Index 3 fills only row 3, and Index -1 fills every
        ' row counted by MSValveSumOutput.NumItems. Any other value, 0 or below and not -1, fills
        ' rows 1 through NumDataObjs. The same Index is passed on to the helper so it can resolve
        ' rows the same way.
        If (Index > 0) Then
            StartIndex = Index
            EndIndex = Index
        ElseIf (Index = -1) Then
            StartIndex = 1
            EndIndex = MSValveSumOutput.NumItems
        Else
            StartIndex = 1
            EndIndex = NumDataObjs
        End If
        Select Case OutType
            ' Type column. It needs no time step, so the helper gets 0 and False whatever ts is.
            ' Without a live junction, the type comes from the scenario object listed for this
            ' row.
            Case 1
                For i = StartIndex To EndIndex
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, 0, False, JctIndex, ValueTemp)
                    If (JctIndex > 0) Then
                        JctType = JctObj(JctIndex).JctType
                    Else
                        JctType = JctObj(MSValveSumOutput.CurrentScenarioObjIndex(i)).JctType
                    End If
                    ' JctType 8, 21, 10, 9 and 27 each map to a fixed lookup key. Any other type
                    ' leaves TempStrArray(i) unchanged.
                    Select Case JctType
                        Case 8
                            TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "REGULAR", "", "", "", "")
                        Case 21
                            TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "RELIEF", "", "", "", "")
                        Case 10
                            TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "CHECK", "", "", "", "")
                        Case 9
                            ' Only JctType 9 needs a subtype. It comes from the live valve or from
                            ' the out-file read with selector 63 at step ts. Subtype values
                            ' outside 0 through 3 write nothing.
                            If (JctIndex > 0) Then
                                ValveType = JctObj(JctIndex).JControlValve.ValveType
                            Else
                                ValveType = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, i, 63, ts)
                            End If
                            Select Case ValveType
                                Case 0
                                    TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "PRV", "", "", "", "")
                                Case 1
                                    TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "PSV", "", "", "", "")
                                Case 2
                                    TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "FCV", "", "", "", "")
                                Case 3
                                    TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "PDCV", "", "", "", "")
                            End Select
                        Case 27
                            TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "THREE-WAY", "", "", "", "")
                    End Select
                Next
            ' Status column. Unlike the type and name columns, this one passes ts and Required to
            ' the helper, so the text can follow the step being shown. The four status values come
            ' either from the live object or from out-file reads at ts, and the same tests below
            ' apply to both sources.
            Case 11
                For i = StartIndex To EndIndex
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, ts, Required, JctIndex, ValueTemp)
                    If (JctIndex > 0) Then 'get cur. status
                        JctType = JctObj(JctIndex).JctType
                        JctSpecialStatus = JctObj(JctIndex).SpecialConditionSolver
                        JctModelStatus = JctObj(JctIndex).ModelStatus
                        JctState = JctObj(JctIndex).GetJctState
                    Else ' get out file status
                        JctType = JctObj(MSValveSumOutput.CurrentScenarioObjIndex(i)).JctType
                        JctSpecialStatus = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, i, 61, ts)
                        JctModelStatus = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, i, 59, ts)
                        JctState = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, i, 62, ts)
                    End If
                    ' "Open" is the default. It stays for any JctType not listed below, and for
                    ' listed types whose tests all fail.
                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Open", "", "", "", "")
                    Select Case JctType
                        Case 8
                            If (JctSpecialStatus = 1) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User", "", "", "", "")
                            End If
                        ' For JctType 21, the first matching test wins. Model status 7 or 8 is
                        ' checked before the special status value 2. If none of these match, the
                        ' text becomes "Closed" rather than keeping "Open".
                        Case 21
                            If (JctModelStatus = 7) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Cracked Open", "", "", "", "")
                            ElseIf (JctModelStatus = 8) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "")
                            ElseIf (JctSpecialStatus = 2) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Opened By User", "", "", "", "")
                            Else
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed", "", "", "", "")
                            End If
                        ' For JctType 10, model status 5 wins over the special status values.
                        ' JctState 1 is checked only after them, and it also gives "Failed
                        ' Closed".
                        Case 10
                            If (JctModelStatus = 5) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Closed", "", "", "", "")
                            ElseIf (JctSpecialStatus = 1) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User", "", "", "", "")
                            ElseIf (JctSpecialStatus = 2) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Opened By User", "", "", "", "")
                            ElseIf (JctState = 1) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Closed", "", "", "", "")
                            End If
                        Case 9
                            If (JctModelStatus = 5) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Closed", "", "", "", "")
                            ElseIf (JctModelStatus = 6) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Open", "", "", "", "")
                            ElseIf (JctModelStatus = 3) Then
                                If (JctIndex > 0) Then
                                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & JctObj(JctIndex).JctClosedBy
                                Else
                                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object", "", "", "", "")
                                End If
                            ElseIf (JctModelStatus = 4) Then
                                If (JctIndex > 0) Then
                                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & FirstClsBy(JctObj(JctIndex).JctClosedBy)
                                Else
                                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object", "", "", "", "")
                                End If
                            ElseIf (JctModelStatus = 11) Then
                                If JctIndex > 0 Then
                                    PipeIndex = JctObj(JctIndex).PipeIndex(1)
                                    flowTemp = CSng(PipeObj(PipeIndex).OutputFlowPipe)
                                Else
                                    flowTemp = 0
                                End If
                                If flowTemp >= 0 Then
                                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed - Had to add pressure", "", "", "", "")
                                Else
                                    ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed - Reverse Flow/Had to add pressure", "", "", "", "")
                                End If
                            ElseIf (JctSpecialStatus = 1) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User", "", "", "", "")
                            ElseIf (JctSpecialStatus = 2) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Opened By User", "", "", "", "")
                            End If
                        ' JctType 27 uses RowValveIndex(i) as well. Special status 3 counts as
                        ' closed only on a row with a positive index, and status 4 only on a row
                        ' with a negative index. For example, status 3 on a row whose index is -2
                        ' stays "Open". And is not short-circuited here, so RowValveIndex(i) is
                        ' read for every row that reaches these tests.
                        Case 27
                            If (JctSpecialStatus = 1) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User", "", "", "", "")
                            ElseIf (JctSpecialStatus = 3 And RowValveIndex(i) > 0) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User", "", "", "", "")
                            ElseIf (JctSpecialStatus = 4 And RowValveIndex(i) < 0) Then
                                ReturnText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User", "", "", "", "")
                            End If
                    End Select
                    TempStrArray(i) = ReturnText
                Next
            ' Name column. The helper is called with step 0 because the name is the same at every
            ' step. Rows without a live junction show the NA text instead of a scenario name.
            Case 12
                For i = StartIndex To EndIndex
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, 0, False, JctIndex, ValueTemp)
                    If (JctIndex > 0) Then
                        TempStrArray(i) = JctObj(JctIndex).Name ' need to make sure not text-only output - it's the same for every TS
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next
            ' Any other valve column has no text value in this routine, so each row in range gets
            ' the NA text.
            Case Else
                For i = StartIndex To EndIndex
                    TempStrArray(i) = GetSpecialOutputTextNA()
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Writes text for tank summary column OutType into TempStrArray. Rows are chosen from Index as
    ''' in the valve routine, with MSTankSumOutput.NumItems giving the count for -1. No time step is
    ''' used: the helper always gets step 0 and False.
    ''' </summary>
    Public Sub GetTankSumTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowTankIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As Integer, ByRef Index As Integer)
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        Dim TankLevelTemp As Double
        Dim JctIndex As Integer
        Dim i As Integer
        If (Index > 0) Then
            StartIndex = Index
            EndIndex = Index
        ElseIf (Index = -1) Then
            StartIndex = 1
            EndIndex = MSTankSumOutput.NumItems
        Else
            StartIndex = 1
            EndIndex = NumDataObjs
        End If
        Select Case OutType
            ' Tank type column. GetTankTypeText turns the numeric TankType into the key looked up
            ' in the tank language group. Rows without a live junction get the NA text.
            Case 2
                For i = StartIndex To EndIndex
                    GetTankSumJctIndexOrValueFromOutFile(Index, i, RowTankIndex, OutType, 0, False, JctIndex, TankLevelTemp)
                    If (JctIndex > 0) Then
                        TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupTANK_INFO, GetTankTypeText(JctObj(JctIndex).JTank.TankType), "", "", "", "")
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next
            Case 1
                For i = StartIndex To EndIndex
                    GetTankSumJctIndexOrValueFromOutFile(Index, i, RowTankIndex, OutType, 0, False, JctIndex, TankLevelTemp)
                    If (JctIndex > 0) Then
                        TempStrArray(i) = JctObj(JctIndex).Name ' need to make sure not text-only output - it's the same for every TS
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next
            ' Columns other than 1 and 2 are not text columns here, so every row in range gets the
            ' NA text.
            Case Else
                For i = StartIndex To EndIndex
                    TempStrArray(i) = GetSpecialOutputTextNA()
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Writes text for pump summary column OutType into TempStrArray. It uses the same Index rules
    ''' as the other routines, with MSPumpSumOutput.NumItems giving the count for -1. Every column
    ''' reads only the live pump, so rows without a positive JctIndex get the NA text.
    ''' </summary>
    Public Sub GetPumpSumTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowPumpIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As pumpsumOutputEnum, ByRef Index As Integer)
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        Dim flowTemp As Double
        Dim JctIndex As Integer
        Dim i As Integer
        If (Index > 0) Then
            StartIndex = Index
            EndIndex = Index
        ElseIf (Index = -1) Then
            StartIndex = 1
            EndIndex = MSPumpSumOutput.NumItems
        Else
            StartIndex = 1
            EndIndex = NumDataObjs
        End If
        Select Case OutType
            Case pumpsumOutputEnum.pumpsumName
                For i = StartIndex To EndIndex
                    ' The helper takes an Integer, so the enum value is converted through its
                    ' string form before the call. The flow value it returns is not used by this
                    ' routine.
                    GetPumpSumJctIndexOrValueFromOutFile(Index, i, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, JctIndex, flowTemp)
                    If JctIndex > 0 Then
                        TempStrArray(i) = JctObj(JctIndex).Name
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next
            Case pumpsumOutputEnum.pumpsumNumPumps
                For i = StartIndex To EndIndex
                    GetPumpSumJctIndexOrValueFromOutFile(Index, i, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, JctIndex, flowTemp)
                    If JctIndex > 0 Then
                        With JctObj(JctIndex).JPump
                            ' Parallel count wins over series count. For example, 3 parallel pumps
                            ' give "3 parallel" even if a series count is also set, and "series"
                            ' is shown only when the parallel count is 1 or less. When neither
                            ' count is above 1, the text is the literal "1" with no label.
                            If .NumberParallelPumps > 1 Then
                                TempStrArray(i) = ToSTR(.NumberParallelPumps) & " " & _
                                    LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "parallel", "", "", "", "")
                            ElseIf .NumberSeriesPumps > 1 Then
                                TempStrArray(i) = ToSTR(.NumberSeriesPumps) & " " & _
                                    LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "series", "", "", "", "")
                            Else
                                TempStrArray(i) = "1"
                            End If
                        End With
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next
            Case pumpsumOutputEnum.pumpsumImpellerInfo
                For i = StartIndex To EndIndex
                    GetPumpSumJctIndexOrValueFromOutFile(Index, i, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, JctIndex, flowTemp)
                    If JctIndex > 0 Then
                        With JctObj(JctIndex).JPump
                            ' An impeller diameter is shown only when three things hold: PumpType
                            ' is 0, a current configuration exists (NumConfigs and CurrentConfig
                            ' both at least 1), and that configuration's units pass UnitsExist.
                            ' Every other case writes the special output text built from flags (3,
                            ' False).
                            If .PumpType <> 0 Then
                                TempStrArray(i) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                            Else
                                If .NumConfigs >= 1 And .CurrentConfig >= 1 Then
                                    If UnitsExist(.PumpConfig(.CurrentConfig).ImpellerDiaUnits) = True Then
                                        TempStrArray(i) = ToSTR(.PumpConfig(.CurrentConfig).ImpellerDia) & _
                                            " " & .PumpConfig(.CurrentConfig).ImpellerDiaUnits
                                    Else
                                        TempStrArray(i) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                    End If
                                Else
                                    TempStrArray(i) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                End If
                            End If
                        End With
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next
            Case pumpsumOutputEnum.pumpsumModel
                For i = StartIndex To EndIndex
                    GetPumpSumJctIndexOrValueFromOutFile(Index, i, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, JctIndex, flowTemp)
                    If JctIndex > 0 Then
                        ' PumpType 0 through 5 each map to a fixed lookup key. Any other type
                        ' leaves TempStrArray(i) unchanged.
                        Select Case JctObj(JctIndex).JPump.PumpType
                            Case 0 : TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Compressor/Fan Curve", "", "", "", "")
                            Case 1 : TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Vol. Flow", "", "", "", "")
                            Case 2 : TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Mass Flow", "", "", "", "")
                            Case 3 : TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Head Rise", "", "", "", "")
                            Case 4 : TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Pressure Rise", "", "", "", "")
                            Case 5 : TempStrArray(i) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Compression Ratio", "", "", "", "")
                        End Select
                    Else
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If

                Next
            ' This routine never produces a value for the steady curve type column, so each row
            ' gets the NA text, the same as the Case Else branch.
            Case pumpsumOutputEnum.pumpsumSteadyCurveType
                For i = StartIndex To EndIndex
                    TempStrArray(i) = GetSpecialOutputTextNA()
                Next
            Case Else
                For i = StartIndex To EndIndex
                    TempStrArray(i) = GetSpecialOutputTextNA()
                Next
        End Select
    End Sub


End Module
