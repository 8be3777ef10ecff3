' Rebuilds the row list of one results grid from the current model, so the grid shows only the
' rows that fit its type and the present show settings. The grid's own GridType picks the source:
' pipes, junctions, pumps, valves, heat exchangers, tanks, optimized pipes or slurry pipes. The
' grid is cleared, then filled through AddGridItem in display-row order. In single-scenario mode
' each shown object gets one row for the current scenario. In multi-scenario mode it gets one row
' per listed scenario whose MSOutputTransFile entry knows the object, labeled with its number plus
' the scenario name or full path. Module state drives every branch: PipeObj/JctObj, the
' row-to-index maps, the OutputData flags, ScenarioMgr and the parallel MSOutput arrays indexed by
' scenario position j.
Option Compare Text

#Region "Imports"

Imports System
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

#End Region

Partial Module SolveMod

#Region " Solve and related functions "


    ''' <summary>
    ''' Every AddGridItem call passes, in order: an index from GetObjIndexFromTag (or the object's
    ''' own index in single mode), the PipeObj/JctObj index, the object number, the scenario number,
    ''' the scenario's position j in the MSOutput lists (1 in single mode), the row label, and a
    ''' secondary index from a type-specific tag lookup (0 where none is done).
    ''' </summary>
    Private Sub ResetOutputGridInformation(ByRef LocalOutGridObj As CMSOutput)

        Dim JctRow As Integer
        Dim PipeRow As Integer
        Dim i As Integer
        Dim j As Integer
        Dim EachValve As Integer
        Dim k As Integer
        Dim NumValves As Integer
        ' Junction indices of the chosen valves in their final grid order, filled by joining the
        ' per-type lists below.
        Dim ValveRow() As Integer
        Dim RegValveCnt As Integer
        ' Per-type valve lists and their counters, each used from element 1 up to its count.
        Dim RegValve() As Integer
        Dim ControlValveCnt As Integer
        Dim ControlValve() As Integer
        Dim CheckValveCnt As Integer
        Dim CheckValve() As Integer
        Dim ReliefValveCnt As Integer
        Dim ReliefValve() As Integer
        Dim ThreeWayValveCnt As Integer
        Dim ThreeWayValve() As Integer
        ' Picks between one mixed valve list in row order (True) and grouping by valve type
        ' (False).
        Dim FirstInstance As Boolean
        Dim ValveShow As Boolean
        Dim ObjIndex As Integer
        Dim tmpString As String
        Dim GridType As COMPDATA.objtypesEnum
        ' Secondary index passed as AddGridItem's last argument; it stays 0 when no output file is
        ' there to ask.
        Dim fGridIndex As Integer

        ' GridType is read before ClearAll so the choice of rows does not depend on anything
        ' ClearAll resets.
        GridType = LocalOutGridObj.GridType
        LocalOutGridObj.ClearAll()

        Select Case GridType

            Case COMPDATA.objtypesEnum.objtypePipe ' pipe summary
                ' Rows are visited in display order; PipeIndexFromRow turns a row number into a
                ' PipeObj index, so the grid follows the user's row order rather than the storage
                ' order.
                For PipeRow = 1 To MaxPipeIndex
                    i = PipeIndexFromRow(PipeRow)
                    ' Hidden pipes get no grid row and their OutputGridRow is left as it was.
                    If PipeObj(i).ShowInOutput = 0 Then Continue For

                    If OutputData.MultiScenDisplay = 0 Then
                        ' "###0" gives the plain integer with no group separators, e.g. pipe 1234
                        ' becomes "1234".
                        tmpString = VB6.Format(PipeObj(i).Number, "###0")
                        LocalOutGridObj.AddGridItem(i, i, PipeObj(i).Number, ScenarioMgr.CurrentNumber, 1, tmpString, 0)
                        If GridType = COMPDATA.objtypesEnum.objtypePipe Then
                            ' The item count right after the add is stored on the pipe as its
                            ' OutputGridRow, so other code can find this pipe's row in the grid.
                            PipeObj(i).OutputGridRow = LocalOutGridObj.NumItems
                        End If
                    Else

                        For j = 1 To MSOutputNumScenarios
                            ObjIndex = 0
                            ' A zero file index or a Nothing file leaves ObjIndex at 0, and that
                            ' scenario then gets no row for this pipe.
                            If MSOutputTransFileIndex(j) > 0 Then
                                If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                    ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(i).Number)
                                End If
                            End If
                            If ObjIndex > 0 Then
                                ' Builds labels such as "15 - Base" in short mode, or the number
                                ' followed by the scenario's full path otherwise.
                                tmpString = VB6.Format(PipeObj(i).Number, "###0") & " - "
                                If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                Else
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                End If
                                LocalOutGridObj.AddGridItem(ObjIndex, i, PipeObj(i).Number, MSOutputScenarioIndex(j), j, tmpString, 0)
                            End If
                            ' OutputGridRow follows the row of the current scenario; it is read
                            ' when scenario j is the current one, whether or not a row was added
                            ' for j.
                            If MSOutputScenarioIndex(j) = ScenarioMgr.CurrentNumber Then
                                If GridType = COMPDATA.objtypesEnum.objtypePipe Then
                                    PipeObj(i).OutputGridRow = LocalOutGridObj.NumItems
                                End If
                            End If
                        Next

                    End If
                Next PipeRow

            Case COMPDATA.objtypesEnum.objtypeJct ' node summary
                ' Same steps as the pipe grid, applied to junctions through JctIndexFromRow and
                ' JctObj, including storing OutputGridRow.
                For JctRow = 1 To MaxJctIndex

                    k = JctIndexFromRow(JctRow)
                    If JctObj(k).ShowInOutput = 0 Then Continue For

                    If OutputData.MultiScenDisplay = 0 Then
                        tmpString = VB6.Format(JctObj(k).Number, "###0")
                        LocalOutGridObj.AddGridItem(k, k, JctObj(k).Number, ScenarioMgr.CurrentNumber, 1, tmpString, 0)
                        If GridType = COMPDATA.objtypesEnum.objtypeJct Then
                            JctObj(k).OutputGridRow = LocalOutGridObj.NumItems
                        End If
                    Else

                        For j = 1 To MSOutputNumScenarios
                            ObjIndex = 0
                            If MSOutputTransFileIndex(j) > 0 Then
                                If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                    ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctObj(k).Number)
                                End If
                            End If
                            If ObjIndex > 0 Then
                                tmpString = VB6.Format(JctObj(k).Number, "###0") & " - "
                                If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                Else
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                End If
                                LocalOutGridObj.AddGridItem(ObjIndex, k, JctObj(k).Number, MSOutputScenarioIndex(j), j, tmpString, 0)
                            End If
                            If MSOutputScenarioIndex(j) = ScenarioMgr.CurrentNumber Then
                                If GridType = COMPDATA.objtypesEnum.objtypeJct Then
                                    JctObj(k).OutputGridRow = LocalOutGridObj.NumItems
                                End If
                            End If
                        Next
                    End If

                Next JctRow

            Case COMPDATA.objtypesEnum.objtypePumpSummary

                ' With no pumps in the model the grid is left empty after ClearAll.
                If NumberOfComponentTypes(CompType.Pump) = 0 Then Exit Select

                For JctRow = 1 To MaxJctIndex

                    k = JctIndexFromRow(JctRow)
                    ' CInt of a True comparison is -1 (all bits set), so the And keeps
                    ' ShowInOutput's bits as they are; a non-pump gives 0 and is skipped. A pump
                    ' with ShowInOutput 1 gives -1 And 1 = 1 and is kept.
                    If (CInt(JctObj(k).JctType = JctTypeEnum.PUMP) And JctObj(k).ShowInOutput) = 0 Then Continue For

                    If (OutputData.MultiScenDisplay = 0) Then
                        tmpString = VB6.Format(JctObj(k).Number, "###0")
                        fGridIndex = 0
                        ' Single mode always asks the first output file, not one chosen through
                        ' MSOutputTransFileIndex.
                        If MSOutputTransFile(1) IsNot Nothing Then
                            fGridIndex = MSOutputTransFile(1).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePump, JctObj(k).Number)
                        End If
                        LocalOutGridObj.AddGridItem(k, k, JctObj(k).Number, ScenarioMgr.CurrentNumber, 1, tmpString, fGridIndex)
                    Else
                        For j = 1 To MSOutputNumScenarios
                            ObjIndex = 0
                            If MSOutputTransFileIndex(j) > 0 Then
                                If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                    ' The junction-tag lookup decides whether a scenario gets a
                                    ' row; the pump-tag lookup below only fills the secondary
                                    ' index.
                                    ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctObj(k).Number)
                                End If
                            End If
                            If ObjIndex > 0 Then
                                tmpString = VB6.Format(JctObj(k).Number, "###0") & " - "
                                If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                Else
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                End If
                                fGridIndex = 0
                                If MSOutputTransFileIndex(j) > 0 Then
                                    If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                        fGridIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePump, JctObj(k).Number)
                                    End If
                                End If
                                LocalOutGridObj.AddGridItem(ObjIndex, k, JctObj(k).Number, MSOutputScenarioIndex(j), j, tmpString, fGridIndex)
                            End If
                        Next
                    End If

                Next JctRow

            Case COMPDATA.objtypesEnum.objtypeValveSummary ' Valve Summary
                ' The total of all valve kinds bounds how many valve rows can be collected, so it
                ' sizes every per-type list.
                NumValves = NumberOfComponentTypes(CompType.RegValve) + _
                            NumberOfComponentTypes(CompType.ReliefValve) + _
                            NumberOfComponentTypes(CompType.CheckValve) + _
                            NumberOfComponentTypes(CompType.ControlValve) + _
                            NumberOfComponentTypes(CompType.ThreeWayControlValve)

                If (NumValves = 0) Then Exit Select
                ' Each array spans 0 to NumValves and is filled from 1, so any single type can
                ' hold every valve; e.g. NumValves = 5 allows five regular valves.
                ReDim RegValve(NumValves), ControlValve(NumValves), CheckValve(NumValves), ReliefValve(NumValves), ThreeWayValve(NumValves)
                RegValveCnt = 0
                ControlValveCnt = 0
                CheckValveCnt = 0
                ReliefValveCnt = 0
                ThreeWayValveCnt = 0
                FirstInstance = False

                For JctRow = 1 To MaxJctIndex
                    i = JctIndexFromRow(JctRow)
                    With JctObj(i)
                        ' Hidden junctions fall through every branch and are not collected.
                        If Not .ShowInOutput Then
                        ElseIf FirstInstance Then
                            ValveShow = False
                            If (CInt(.JctType = JctTypeEnum.VALVE) And OutputData.ShowRegularValves) <> 0 Then ValveShow = True
                            If (CInt(.JctType = JctTypeEnum.CONTROL_VALVE) And OutputData.ShowControlValves) <> 0 Then ValveShow = True
                            If (CInt(.JctType = JctTypeEnum.RELIEF_VALVE) And OutputData.ShowReliefValves) <> 0 Then ValveShow = True
                            If (CInt(.JctType = JctTypeEnum.CHECK_VALVE) And OutputData.ShowCheckValves) <> 0 Then ValveShow = True
                            If (CInt(.JctType = JctTypeEnum.THREEWAY_CONTROL_VALVE) And OutputData.ShowThreeWayValves) <> 0 Then ValveShow = True
                            If ValveShow Then
                                RegValveCnt = RegValveCnt + 1
                                RegValve(RegValveCnt) = i
                            End If
                        Else
                            ' Each shown valve goes into its type's list only when OutputData
                            ' enables that type; other junction types are ignored.
                            If .JctType = JctTypeEnum.VALVE Then
                                If OutputData.ShowRegularValves Then
                                    RegValveCnt = RegValveCnt + 1
                                    RegValve(RegValveCnt) = i
                                End If
                            ElseIf .JctType = JctTypeEnum.CONTROL_VALVE Then
                                If OutputData.ShowControlValves Then
                                    ControlValveCnt = ControlValveCnt + 1
                                    ControlValve(ControlValveCnt) = i
                                End If
                            ElseIf .JctType = JctTypeEnum.CHECK_VALVE Then
                                If OutputData.ShowCheckValves Then
                                    CheckValveCnt = CheckValveCnt + 1
                                    CheckValve(CheckValveCnt) = i
                                End If
                            ElseIf .JctType = JctTypeEnum.RELIEF_VALVE Then
                                If OutputData.ShowReliefValves Then
                                    ReliefValveCnt = ReliefValveCnt + 1
                                    ReliefValve(ReliefValveCnt) = i
                                End If
                            ElseIf .JctType = JctTypeEnum.THREEWAY_CONTROL_VALVE Then
                                If OutputData.ShowThreeWayValves Then
                                    ThreeWayValveCnt = ThreeWayValveCnt + 1
                                    ThreeWayValve(ThreeWayValveCnt) = i
                                End If
                            End If
                        End If
                    End With
                Next JctRow

                ' The lists are joined as regular, control, check, relief, then three-way. E.g.
                ' two regular and one check valve give ValveRow(1..3) = reg, reg, check and j = 3.
                j = 0
                ReDim ValveRow(NumValves)
                For i = 1 To RegValveCnt
                    j = j + 1
                    ValveRow(j) = RegValve(i)
                Next
                For i = 1 To ControlValveCnt
                    j = j + 1
                    ValveRow(j) = ControlValve(i)
                Next
                For i = 1 To CheckValveCnt
                    j = j + 1
                    ValveRow(j) = CheckValve(i)
                Next
                For i = 1 To ReliefValveCnt
                    j = j + 1
                    ValveRow(j) = ReliefValve(i)
                Next
                For i = 1 To ThreeWayValveCnt
                    j = j + 1
                    ValveRow(j) = ThreeWayValve(i)
                Next

                ' The loop bound j is evaluated once when the loop starts, so reusing j as the
                ' scenario counter inside does not change how many valves are visited.
                For EachValve = 1 To j
                    k = ValveRow(EachValve)
                    With JctObj(k)
                        If OutputData.MultiScenDisplay = 0 Then
                            ' A three-way valve's first row is labeled with its second pipe, e.g.
                            ' valve 12 with PipeNumber(2) = -7 passes "P7" to AddBrackets; Abs
                            ' drops the sign stored on the pipe number.
                            If .JctType = JctTypeEnum.THREEWAY_CONTROL_VALVE Then
                                tmpString = VB6.Format(.Number, "###0") & " " & AddBrackets("P" & ToSTR(System.Math.Abs(.PipeNumber(2))), False)
                            Else
                                tmpString = VB6.Format(.Number, "###0")
                            End If
                            ' i no longer holds a loop counter here; it carries the valve-tag
                            ' index for this valve.
                            i = 0
                            If MSOutputTransFile(1) IsNot Nothing Then
                                i = MSOutputTransFile(1).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeValve, .Number)
                            End If
                            LocalOutGridObj.AddGridItem(k, k, .Number, ScenarioMgr.CurrentNumber, 1, tmpString, i)
                            ' A three-way valve gets a second row for its third pipe, labeled the
                            ' same way from PipeNumber(3).
                            If (.JctType = JctTypeEnum.THREEWAY_CONTROL_VALVE) Then
                                tmpString = VB6.Format(.Number, "###0") & " " & AddBrackets("P" & ToSTR(System.Math.Abs(.PipeNumber(3))), False)
                                ' The second row's secondary index is taken as the one after the
                                ' first row's instead of a new lookup.
                                i = i + 1
                                ' The negated index and number tell this second row apart from the
                                ' first, which carries the same k.
                                LocalOutGridObj.AddGridItem(0 - k, k, 0 - .Number, ScenarioMgr.CurrentNumber, 1, tmpString, i)
                            End If
                        Else
                            For j = 1 To MSOutputNumScenarios
                                i = 0
                                If MSOutputTransFileIndex(j) > 0 Then
                                    If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                        ' Whether a scenario gets rows depends on the junction-tag
                                        ' lookup; the valve-tag lookup below only supplies the
                                        ' secondary index.
                                        i = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, .Number)
                                    End If
                                End If
                                If i > 0 Then
                                    If (.JctType = JctTypeEnum.THREEWAY_CONTROL_VALVE) Then
                                        tmpString = VB6.Format(.Number, "###0") & " " & AddBrackets("P" & ToSTR(System.Math.Abs(.PipeNumber(2))), False) & " - "
                                    Else
                                        tmpString = VB6.Format(.Number, "###0") & " - "
                                    End If
                                    If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                        tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                    Else
                                        tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                    End If
                                    ObjIndex = 0
                                    If MSOutputTransFileIndex(j) > 0 Then
                                        If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                            ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeValve, .Number)
                                        End If
                                    End If
                                    LocalOutGridObj.AddGridItem(i, k, .Number, MSOutputScenarioIndex(j), j, tmpString, ObjIndex)
                                    If (.JctType = JctTypeEnum.THREEWAY_CONTROL_VALVE) Then
                                        tmpString = VB6.Format(.Number, "###0") & " " & AddBrackets("P" & ToSTR(System.Math.Abs(.PipeNumber(3))), False) & " - "
                                        If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                            tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                        Else
                                            tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                        End If
                                        ' As in single mode, the second outlet's secondary index
                                        ' is the first row's plus one.
                                        ObjIndex = ObjIndex + 1
                                        ' Both the output index and the number are negated to mark
                                        ' the second outlet row for this scenario.
                                        LocalOutGridObj.AddGridItem(0 - i, k, 0 - .Number, MSOutputScenarioIndex(j), j, tmpString, ObjIndex)
                                    End If
                                End If

                            Next
                        End If
                    End With
                Next

            Case COMPDATA.objtypesEnum.objtypeHexSummary 'heat exchanger summary

                ' With no heat exchangers in the model the grid is left empty after ClearAll.
                If NumberOfComponentTypes(CompType.Hex) = 0 Then Exit Select

                For JctRow = 1 To MaxJctIndex

                    k = JctIndexFromRow(JctRow)
                    ' Same bitwise test as the pump grid: only shown heat exchangers pass.
                    If (CInt(JctObj(k).JctType = JctTypeEnum.HEATEXCHANGER) And JctObj(k).ShowInOutput) = 0 Then Continue For

                    If OutputData.MultiScenDisplay = 0 Then
                        tmpString = VB6.Format(JctObj(k).Number, "###0")
                        fGridIndex = 0
                        If MSOutputTransFile(1) IsNot Nothing Then
                            ' The secondary index comes from the heat-exchanger tag in the first
                            ' output file; it stays 0 when that file is Nothing.
                            fGridIndex = MSOutputTransFile(1).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeHex, JctObj(k).Number)
                        End If
                        LocalOutGridObj.AddGridItem(k, k, JctObj(k).Number, ScenarioMgr.CurrentNumber, 1, tmpString, fGridIndex)
                    Else
                        For j = 1 To MSOutputNumScenarios
                            ObjIndex = 0
                            If MSOutputTransFileIndex(j) > 0 Then
                                If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                    ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctObj(k).Number)
                                End If
                            End If
                            If ObjIndex > 0 Then
                                tmpString = VB6.Format(JctObj(k).Number, "###0") & " - "
                                If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                Else
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                End If
                                fGridIndex = 0
                                If MSOutputTransFileIndex(j) > 0 Then
                                    If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                        ' The junction-tag lookup above decides whether the row
                                        ' exists; this lookup only fills the secondary index.
                                        fGridIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeHex, JctObj(k).Number)
                                    End If
                                End If
                                LocalOutGridObj.AddGridItem(ObjIndex, k, JctObj(k).Number, MSOutputScenarioIndex(j), j, tmpString, fGridIndex)
                            End If
                        Next
                    End If

                Next JctRow

            Case COMPDATA.objtypesEnum.objtypeTankSummary ' Tank Summary

                ' With no tanks in the model the grid is left empty after ClearAll.
                If NumberOfComponentTypes(CompType.Tank) = 0 Then Exit Select

                For JctRow = 1 To MaxJctIndex

                    k = JctIndexFromRow(JctRow)
                    ' Same bitwise test as the pump grid: only shown tanks pass.
                    If (CInt(JctObj(k).JctType = JctTypeEnum.TANK) And JctObj(k).ShowInOutput) = 0 Then Continue For

                    If OutputData.MultiScenDisplay = 0 Then
                        tmpString = VB6.Format(JctObj(k).Number, "###0")
                        fGridIndex = 0
                        If MSOutputTransFile(1) IsNot Nothing Then
                            ' The secondary index comes from the tank tag in the first output
                            ' file; it stays 0 when that file is Nothing.
                            fGridIndex = MSOutputTransFile(1).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeTank, JctObj(k).Number)
                        End If
                        LocalOutGridObj.AddGridItem(k, k, JctObj(k).Number, ScenarioMgr.CurrentNumber, 1, tmpString, fGridIndex)
                    Else
                        For j = 1 To MSOutputNumScenarios
                            ObjIndex = 0
                            If MSOutputTransFileIndex(j) > 0 Then
                                If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                    ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctObj(k).Number)
                                End If
                            End If
                            If ObjIndex > 0 Then
                                tmpString = VB6.Format(JctObj(k).Number, "###0") & " - "
                                If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                Else
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                End If
                                fGridIndex = 0
                                If MSOutputTransFileIndex(j) > 0 Then
                                    If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                        fGridIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeTank, JctObj(k).Number)
                                    End If
                                End If
                                LocalOutGridObj.AddGridItem(ObjIndex, k, JctObj(k).Number, MSOutputScenarioIndex(j), j, tmpString, fGridIndex)
                            End If
                        Next
                    End If

                Next JctRow

            Case COMPDATA.objtypesEnum.objtypePipeOptOutput 'pipeline optimization 

                For PipeRow = 1 To MaxPipeIndex
                    i = PipeIndexFromRow(PipeRow)

                    ' Only pipes that are both shown and marked by IsPipeDiscreteOrDependent are
                    ' listed; the And is applied to both values as they are.
                    If PipeObj(i).ShowInOutput And PipeObj(i).IsPipeDiscreteOrDependent Then

                        If OutputData.MultiScenDisplay = 0 Then
                            ' Uses the runtime Format function with the same "###0" pattern,
                            ' giving the plain integer.
                            tmpString = Format(PipeObj(i).Number, "###0")
                            fGridIndex = 0
                            If MSOutputTransFile(1) IsNot Nothing Then
                                ' In single mode the row is added even when this lookup finds
                                ' nothing and fGridIndex stays 0.
                                fGridIndex = MSOutputTransFile(1).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeOptPipe, PipeObj(i).Number)
                            End If
                            LocalOutGridObj.AddGridItem(i, i, PipeObj(i).Number, ScenarioMgr.CurrentNumber, 1, tmpString, fGridIndex)
                        Else
                            For j = 1 To MSOutputNumScenarios
                                ObjIndex = 0
                                If MSOutputTransFileIndex(j) > 0 Then
                                    If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                        ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(i).Number)
                                    End If
                                End If
                                If ObjIndex > 0 Then
                                    tmpString = Format(PipeObj(i).Number, "###0") & " - "
                                    If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                        tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                    Else
                                        tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                    End If
                                    fGridIndex = 0
                                    If MSOutputTransFileIndex(j) > 0 Then
                                        If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                            fGridIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeOptPipe, PipeObj(i).Number)
                                        End If
                                    End If
                                    ' In multi mode a scenario adds a row only when both the
                                    ' pipe-tag and the optimized-pipe-tag lookups give positive
                                    ' indices.
                                    If fGridIndex > 0 Then
                                        LocalOutGridObj.AddGridItem(ObjIndex, i, PipeObj(i).Number, MSOutputScenarioIndex(j), j, tmpString, fGridIndex)
                                    End If
                                End If
                            Next

                        End If

                    End If
                Next PipeRow

            Case COMPDATA.objtypesEnum.objtypeSlurryOutput
#Region "slurry pipe summary"

                For PipeRow = 1 To MaxPipeIndex
                    i = PipeIndexFromRow(PipeRow)
                    ' Hidden pipes are skipped before the viscosity checks.
                    If PipeObj(i).ShowInOutput = 0 Then Continue For

                    ' A Dim without an initializer inside a loop keeps its value from the previous
                    ' pass in VB.NET, so the explicit False below is needed to stop one pipe's
                    ' result from carrying over to the next.
                    Dim LocalShowFlag As Boolean

                    LocalShowFlag = False

                    ' When VariableProperties is 0 the system-wide viscosity model decides for
                    ' every pipe; otherwise each pipe's own model decides. Only models 5 and 7 put
                    ' a pipe in this grid.
                    If SystemData.VariableProperties = 0 Then
                        If SystemData.ViscosityData.ViscosityModel = 5 Then
                            LocalShowFlag = True
                        ElseIf SystemData.ViscosityData.ViscosityModel = 7 Then
                            LocalShowFlag = True
                        End If
                    Else
                        If PipeObj(i).ViscosityData.ViscosityModel = 5 Then
                            LocalShowFlag = True
                        ElseIf PipeObj(i).ViscosityData.ViscosityModel = 7 Then
                            LocalShowFlag = True
                        End If
                    End If

                    ' Pipes whose viscosity model fails the test get no row in either display
                    ' mode.
                    If OutputData.MultiScenDisplay = 0 And LocalShowFlag Then
                        tmpString = VB6.Format(PipeObj(i).Number, "###0")
                        LocalOutGridObj.AddGridItem(i, i, PipeObj(i).Number, ScenarioMgr.CurrentNumber, 1, tmpString, 0)
                    ElseIf LocalShowFlag Then
                        For j = 1 To MSOutputNumScenarios
                            ObjIndex = 0
                            If MSOutputTransFileIndex(j) > 0 Then
                                If MSOutputTransFile(MSOutputTransFileIndex(j)) IsNot Nothing Then
                                    ObjIndex = MSOutputTransFile(MSOutputTransFileIndex(j)).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(i).Number)
                                End If
                            End If
                            If ObjIndex > 0 Then
                                tmpString = VB6.Format(PipeObj(i).Number, "###0") & " - "
                                If ScenarioMgr.MSOutputNameFormat = CScenarioManager.outscenNameEnum.outscenNameShort Then
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).Name
                                Else
                                    tmpString = tmpString & ScenarioMgr.Scenario(MSOutputScenarioIndex(j)).FullPath
                                End If
                                LocalOutGridObj.AddGridItem(ObjIndex, i, PipeObj(i).Number, MSOutputScenarioIndex(j), j, tmpString, 0)
                            End If
                        Next

                    End If

                Next PipeRow


#End Region
        End Select


    End Sub

#End Region

End Module
