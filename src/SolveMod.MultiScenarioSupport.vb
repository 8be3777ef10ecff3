' Supporting routines for multi-scenario output grids and the solver. They fill text columns for
' the pipe optimization grid and build row labels that carry a closed-item symbol. They read
' special-condition status values from transient output files, map tags to object indexes and
' reorder output rows. Alongside these are solver helpers that normalize cost settings, reset
' controlling pumps, set the solver-failed code and count boundaries. Everything works on shared
' module state (MSPipeOutput and the other MS output objects, PipeObj, JctObj, SolverLegObj, the
' transient files). GetRowTextWithSpclCondSymbol relies on GetSpecCondAndStatus whenever it reads
' from a file or from a time step.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math

Partial Module SolveMod
#Region "Variables Use by the Iterative Solver, Also called by Unsteady State Solver"
#End Region

#Region "MultiScenario Output Variables and Methods used by Iterative and unsteady state solver"
    'MS Output Objects are the multiScenario Output objects used to populate Steady State Solver
    'Output Grid
#End Region

#Region "MultiSenario Supporting Functions Used Throughout the Program"
    ''' <summary>
    ''' Fills TempStrArray with the text for one pipe-optimization column (InputType) over a range
    ''' of rows. For each row, GetOptPipeIndexOrValueFromOutFile returns either a live pipe number
    ''' in PipeNum or ready-made text in TempStr. When PipeNum &gt; 0 the text comes from PipeObj;
    ''' otherwise TempStr is used as is, except in case 8. InputType values other than 1, 2, 3, 7,
    ''' 8, 14, 15 and 16 leave the array unchanged, and the array must be dimensioned up to ToRow.
    ''' </summary>
    Private Sub GetPipeOptInputVars(ByRef NumDataObjs As Integer, ByRef RowOptPipeIndex() As Integer, ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer, Optional ByRef UseOutputFile As Boolean = False)
        Dim TempStr As String
        Dim PipeNum As Integer
        Dim FromRow As Integer, ToRow As Integer
        Dim TempDouble As Double
        Dim RowIndex As Long
        Dim UseRatio As Boolean
        ' UseRatio simply mirrors UseOutputFile. It is forwarded to the lookup in every case
        ' except 8, which always passes False.
        UseRatio = UseOutputFile
        ' Row range: a positive Index writes only that row (Index = 5 writes row 5 only); -1
        ' covers every row of MSOptPipeOutput; 0 or any other negative value covers 1 to
        ' NumDataObjs.
        If Index > 0 Then
            FromRow = Index
            ToRow = Index
        ElseIf Index = -1 Then
            FromRow = 1
            ToRow = MSOptPipeOutput.NumItems
        Else
            FromRow = 1
            ToRow = NumDataObjs
        End If
        Select Case InputType
            Case 1
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        ' Material, size and material type are shown only for discrete or
                        ' dependent pipes when the optimize level is 4 or higher; any other live
                        ' pipe gets the NA text.
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(RowIndex) = PipeObj(PipeNum).Material
                        Else
                            TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next RowIndex
            Case 2
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(RowIndex) = PipeObj(PipeNum).SolverSize
                        Else
                            TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next RowIndex
            Case 3
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(RowIndex) = PipeObj(PipeNum).SolverMaterialType
                        Else
                            TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next RowIndex
            Case 7
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        ' The link column is filled for every live pipe regardless of optimize
                        ' level, from its optimize flag and link data.
                        TempStrArray(RowIndex) = GetPipeLinkText(PipeObj(PipeNum).OptimizeFlag, PipeObj(PipeNum).LinkData)
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next RowIndex
            Case 8
                For RowIndex = FromRow To ToRow
                    ' Names never come from the returned file text: a row with no live pipe gets
                    ' the NA text rather than TempStr.
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, False, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        TempStrArray(RowIndex) = PipeObj(PipeNum).Name
                    Else
                        TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                    End If
                Next RowIndex
            Case 14
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        ' The diameter step count applies only to geometry 0, while the width and
                        ' height columns below require geometry 4; other geometries show NA.
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 And PipeObj(PipeNum).Geometry = 0 Then
                            ' Positive step counts get an explicit "+" prefix, so 2 becomes "+2".
                            ' Zero and negative counts use the plain ToSTR text, with no added
                            ' sign.
                            If PipeObj(PipeNum).DiaNumDiscreteFromCont > 0 Then
                                TempStrArray(RowIndex) = "+" & ToSTR(PipeObj(PipeNum).DiaNumDiscreteFromCont)
                            Else
                                TempStrArray(RowIndex) = ToSTR(PipeObj(PipeNum).DiaNumDiscreteFromCont)
                            End If
                        Else
                            TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next RowIndex
            Case 15
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 And PipeObj(PipeNum).Geometry = 4 Then
                            If PipeObj(PipeNum).WidthNumDiscreteFromCont > 0 Then
                                TempStrArray(RowIndex) = "+" & ToSTR(PipeObj(PipeNum).WidthNumDiscreteFromCont)
                            Else
                                TempStrArray(RowIndex) = ToSTR(PipeObj(PipeNum).WidthNumDiscreteFromCont)
                            End If
                        Else
                            TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next
            Case 16
                For RowIndex = FromRow To ToRow
                    GetOptPipeIndexOrValueFromOutFile(Index, RowIndex, RowOptPipeIndex, InputType, 0, False, UseRatio, PipeNum, TempDouble, TempStr)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 And PipeObj(PipeNum).Geometry = 4 Then
                            If PipeObj(PipeNum).HeightNumDiscreteFromCont > 0 Then
                                TempStrArray(RowIndex) = "+" & ToSTR(PipeObj(PipeNum).HeightNumDiscreteFromCont)
                            Else
                                TempStrArray(RowIndex) = ToSTR(PipeObj(PipeNum).HeightNumDiscreteFromCont)
                            End If
                        Else
                            TempStrArray(RowIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(RowIndex) = TempStr
                    End If
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Builds the display label for one multi-scenario output row: an optional indent, then a
    ''' closed symbol if the item is in special condition 1, then the trimmed display text. With
    ''' UseOutputFile False and a negative TimeStep, the status is read from the in-memory object at
    ''' the row's current-scenario index. Otherwise it is read from a transient file through
    ''' GetSpecCondAndStatus, using output type 145 for pipe-based rows and 61 for junction-based
    ''' rows.
    ''' </summary>
    Public Function GetRowTextWithSpclCondSymbol(ByRef ObjType As objtypesEnum, ByRef Row As Integer, ByRef UseOutputFile As Boolean, ByRef TimeStep As Integer) As String
        Dim rowText As String
        Dim Temp As String
        Dim ObjIndex As Integer
        Dim StrippedRowText As String
        Dim SpclCondSymb As String
        Dim SpcCondAndStatus As Integer

        SpclCondSymb = ""
        ' A nonzero MultiScenDisplay indents every label by four spaces. For example, display text
        ' " P1 " on a closed pipe yields four spaces, then the trimmed pipe symbol, then "P1".
        If OutputData.MultiScenDisplay = 0 Then
            Temp = ""
        Else
            Temp = "    "
        End If

        Select Case ObjType
            Case objtypesEnum.objtypePipe
                StrippedRowText = MSPipeOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSPipeOutput.CurrentScenarioObjIndex(Row)
                    If PipeObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedPipeSymbol)
                    End If
                Else
                    ' Row-based lookup: the transient file value for this row and time step
                    ' decides the symbol, so labels follow the status at the requested step.
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypePipe, Row, 145, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedPipeSymbol)
                    End If
                End If

            Case objtypesEnum.objtypeJct
                StrippedRowText = MSJctOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSJctOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                Else
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypeJct, Row, 61, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                End If

            Case objtypesEnum.objtypePumpSummary
                ' Pump, heat exchanger and tank summary rows index junction objects and use the
                ' junction closed symbol.
                StrippedRowText = MSPumpSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSPumpSumOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                Else
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypePumpSummary, Row, 61, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                End If

            Case objtypesEnum.objtypeValveSummary
                StrippedRowText = MSValveSumOutput.DispText(Row)

                ' Valve summary items are signed. The absolute value is the junction index, and
                ' the sign selects which extra status also counts as closed: positive rows accept
                ' 1 or 3, negative rows accept 1 or 4. For example, item -7 with status 4 gets the
                ' symbol, while item 7 with status 4 does not.
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSValveSumOutput.item(Row)
                    SpcCondAndStatus = JctObj(Abs(ObjIndex)).SpecialConditionSolver
                    If ObjIndex > 0 Then
                        If SpcCondAndStatus = 1 Or SpcCondAndStatus = 3 Then
                            SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                        End If
                    Else
                        If SpcCondAndStatus = 1 Or SpcCondAndStatus = 4 Then
                            SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                        End If
                    End If
                Else
                    ' Same sign rule as the in-memory branch, applied to the status read from the
                    ' file; status 1 marks the row closed for either sign.
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, Row, 61, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    ElseIf SpcCondAndStatus = 3 And MSValveSumOutput.item(Row) > 0 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    ElseIf SpcCondAndStatus = 4 And MSValveSumOutput.item(Row) < 0 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                End If

            Case objtypesEnum.objtypeHexSummary
                StrippedRowText = MSHexSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSHexSumOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                Else
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypeHexSummary, Row, 61, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                End If

            Case objtypesEnum.objtypeTankSummary
                StrippedRowText = MSTankSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSTankSumOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                Else
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypeTankSummary, Row, 61, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedJctSymbol)
                    End If
                End If

            Case objtypesEnum.objtypePipeOptOutput
                StrippedRowText = MSOptPipeOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSOptPipeOutput.CurrentScenarioObjIndex(Row)
                    If PipeObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedPipeSymbol)
                    End If
                Else
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypePipeOptOutput, Row, 145, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedPipeSymbol)
                    End If
                End If

            Case objtypesEnum.objtypeSlurryOutput
                StrippedRowText = MSSlurryOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    'user is using MS Out or baseline of a MultiScen run that solved all systems
                    ObjIndex = MSSlurryOutput.CurrentScenarioObjIndex(Row)
                    If PipeObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedPipeSymbol)
                    End If
                Else
                    SpcCondAndStatus = GetSpecCondAndStatus(objtypesEnum.objtypeSlurryOutput, Row, 145, TimeStep)
                    If SpcCondAndStatus = 1 Then
                        SpclCondSymb = Trim(WorkspacePref.ClosedPipeSymbol)
                    End If
                End If

        End Select

        ' For an object type not listed above, StrippedRowText stays unassigned and Trim yields an
        ' empty string, so the label is just the indent.
        rowText = Temp & SpclCondSymb & Trim(StrippedRowText)

        GetRowTextWithSpclCondSymbol = rowText
    End Function

    ''' <summary>
    ''' Returns the special-condition status code stored for one output row at one time step, or 0.
    ''' The row gives the scenario index and object index. Scenario-file index 0 means the main
    ''' TransOutFile; any other index selects the matching MSOutputTransFile entry. The value is
    ''' converted to an integer only when it exceeds the special-output threshold from
    ''' GetSpecialOutputFlags(0, True); otherwise 0 is returned.
    ''' </summary>
    Public Function GetSpecCondAndStatus(ByRef ObjType As objtypesEnum, ByRef OutputRow As Integer, ByRef OutputType As Integer, ByVal TimeStep As Integer) As Integer
        Dim ObjIndex As Integer
        Dim ScenIndex As Integer
        Dim OutFileIndex As Integer
        Dim TransObjType As TransObjTypeEnum
        ' TimeStep is passed ByVal, so clamping negative steps to step 0 does not alter the
        ' caller's value.
        If TimeStep < 0 Then
            TimeStep = 0
        End If

        ' Row 0 means no row, so no file lookup is made.
        If OutputRow = 0 Then
            GetSpecCondAndStatus = 0
            Exit Function
        End If

        Select Case ObjType
            Case objtypesEnum.objtypePipe
                TransObjType = TransObjTypeEnum.TransObjTypePipe
                ScenIndex = MSPipeOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSPipeOutput.item(OutputRow)

            Case objtypesEnum.objtypeJct
                TransObjType = TransObjTypeEnum.TransObjTypeJct
                ScenIndex = MSJctOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSJctOutput.item(OutputRow)

            Case objtypesEnum.objtypePumpSummary
                TransObjType = TransObjTypeEnum.TransObjTypeJct
                ScenIndex = MSPumpSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSPumpSumOutput.item(OutputRow)

            Case objtypesEnum.objtypeValveSummary
                TransObjType = TransObjTypeEnum.TransObjTypeJct
                ScenIndex = MSValveSumOutput.MSOutScenIndex(OutputRow)
                ' The valve row sign only distinguishes the two valve status rules; the file is
                ' always read with the unsigned junction index.
                ObjIndex = Abs(MSValveSumOutput.item(OutputRow))

            Case objtypesEnum.objtypeHexSummary
                TransObjType = TransObjTypeEnum.TransObjTypeJct
                ScenIndex = MSHexSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSHexSumOutput.item(OutputRow)

            Case objtypesEnum.objtypeTankSummary
                TransObjType = TransObjTypeEnum.TransObjTypeJct
                ScenIndex = MSTankSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSTankSumOutput.item(OutputRow)

            Case objtypesEnum.objtypePipeOptOutput
                TransObjType = TransObjTypeEnum.TransObjTypePipe
                ScenIndex = MSOptPipeOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSOptPipeOutput.item(OutputRow)

            Case objtypesEnum.objtypeSlurryOutput
                TransObjType = TransObjTypeEnum.TransObjTypePipe
                ScenIndex = MSSlurryOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSSlurryOutput.item(OutputRow)

        End Select

        ' Each scenario maps to its transient file through MSOutputTransFileIndex; index 0 falls
        ' back to the single transient output file.
        OutFileIndex = MSOutputTransFileIndex(ScenIndex)
        Dim Sval As Single
        If OutFileIndex = 0 Then
            Sval = TransOutFile.GetSingleValue(TransObjType, ObjIndex, OutputType, 0.0#, TimeStep, "None", True, 0)
        Else
            Sval = MSOutputTransFile(OutFileIndex).GetSingleValue(TransObjType, ObjIndex, OutputType, 0.0#, TimeStep, "None", True, 0)
        End If
        Dim rval As Double
        ' The single-precision value is widened to Double before it is compared with the
        ' threshold.
        rval = Sval

        If rval > GetSpecialOutputFlags(0, True) Then
            ' The status code is obtained from the value's string form via CInteger.
            GetSpecCondAndStatus = CInteger(CStr(Sval), False)
        Else
            GetSpecCondAndStatus = 0
        End If

    End Function

    ''' <summary>
    ''' Returns the object index that a transient file assigns to a tag, or 0. File index 0 uses
    ''' TransOutFile; indexes 1 to MSOutputNumScenarios use that scenario's file. An out-of-range
    ''' index or a file that is Nothing leaves the result at 0.
    ''' </summary>
    Public Function GetTransFileIndexFromTag(ByRef TransFileIndex As Integer, ByRef ObjectType As TransObjTypeEnum, ByRef Tag As Integer) As Integer
        Dim ObjIndex As Integer
        ObjIndex = 0
        If TransFileIndex = 0 Then
            'transient output file used as MSOut File
            If TransOutFile IsNot Nothing Then
                ObjIndex = TransOutFile.GetObjIndexFromTag(ObjectType, Tag)
            End If
        ElseIf TransFileIndex > 0 And TransFileIndex <= MSOutputNumScenarios Then
            If MSOutputTransFile(TransFileIndex) IsNot Nothing Then
                ObjIndex = MSOutputTransFile(TransFileIndex).GetObjIndexFromTag(ObjectType, Tag)
            End If
        End If
        GetTransFileIndexFromTag = ObjIndex
    End Function

    ''' <summary>
    ''' True only for an open junction of type 21 whose relief valve has ValveType 1 and loss type 5
    ''' or 8; every other case returns False.
    ''' </summary>
    Private Function JctIsInternalReliefValveCvVariableOpen(ByRef JctIndex As Integer) As Boolean
        JctIsInternalReliefValveCvVariableOpen = False
        If JctObj(JctIndex).JctType = 21 And (JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusOpen) Then
            If JctObj(JctIndex).JReliefValve.ValveType = 1 Then
                Select Case JctObj(JctIndex).JReliefValve.LossType
                    Case 5, 8
                        JctIsInternalReliefValveCvVariableOpen = True
                End Select
            End If
        End If

    End Function

    ''' <summary>
    ''' When full cost info is not shown and costing is active, forces the cost settings to a single
    ''' monetary, operational cost type. A non-monetary data type resets all three settings.
    ''' Monetary with more than one type is cut to one operational type. Monetary with exactly one
    ''' non-operational type is switched to operational. Monetary with zero cost types is left as it
    ''' is.
    ''' </summary>
    Private Sub CheckOptCostConsistency()
        If ShowFullCostInfo() = False Then
            'clean up OptCostData for non PIF Version

            If CostSettings.CostLevel = 0 Then Exit Sub    'no costing

            'if non-PIF user: cost data type must be Monetary; Number of Cost types must be 1, costtype(1) must be operational
            If CostSettings.CostDataType <> optobjCategoryEnum.optobjCatMonetary Then
                CostSettings.CostDataType = optobjCategoryEnum.optobjCatMonetary
                CostSettings.NumCostTypes = 1
                CostSettings.CostType(CostSettings.NumCostTypes) = optobjCostTypeEnum.optobjCostTypeOperation
            ElseIf CostSettings.NumCostTypes > 1 Then
                CostSettings.NumCostTypes = 1
                CostSettings.CostType(CostSettings.NumCostTypes) = optobjCostTypeEnum.optobjCostTypeOperation
            ElseIf CostSettings.NumCostTypes = 1 AndAlso CostSettings.CostType(1) <> optobjCostTypeEnum.optobjCostTypeOperation Then
                CostSettings.CostType(1) = optobjCostTypeEnum.optobjCostTypeOperation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reorders the stored grid rows of one output type by RefRowOrder. For pipes and junctions it
    ''' then writes each current-scenario object's new row number back into OutputGridRow, so
    ''' object-to-row links stay correct after the sort. The other summary types only reorder. Pipe
    ''' optimization output is not handled here, so it is left in its existing order.
    ''' </summary>
    Public Sub ReOrderMSOutputObj(ByRef ObjType As objtypesEnum, ByRef RefRowOrder() As Integer)
        Dim ScenIndex As Integer
        Dim Row As Integer

        Select Case ObjType
            Case objtypesEnum.objtypePipe
                MSPipeOutput.ReOrderGridInfo(RefRowOrder)
                ScenIndex = ScenarioMgr.CurrentNumber
                With MSPipeOutput
                    For Row = 1 To .NumItems
                        ' Only rows belonging to the current scenario update objects; rows from
                        ' other scenarios are reordered but do not touch PipeObj.
                        If .ScenIndex(Row) = ScenIndex Then
                            PipeObj(.item(Row)).OutputGridRow = Row
                        End If
                    Next Row
                End With

            Case objtypesEnum.objtypeJct
                MSJctOutput.ReOrderGridInfo(RefRowOrder)
                ScenIndex = ScenarioMgr.CurrentNumber
                With MSJctOutput
                    For Row = 1 To .NumItems
                        ' Same write-back as for pipes, keeping JctObj grid rows in step with the
                        ' reordered junction rows.
                        If .ScenIndex(Row) = ScenIndex Then
                            JctObj(.item(Row)).OutputGridRow = Row
                        End If
                    Next Row
                End With

            Case objtypesEnum.objtypePumpSummary
                MSPumpSumOutput.ReOrderGridInfo(RefRowOrder)

            Case objtypesEnum.objtypeValveSummary
                MSValveSumOutput.ReOrderGridInfo(RefRowOrder)

            Case objtypesEnum.objtypeHexSummary
                MSHexSumOutput.ReOrderGridInfo(RefRowOrder)

            Case objtypesEnum.objtypeTankSummary
                MSTankSumOutput.ReOrderGridInfo(RefRowOrder)

            Case objtypesEnum.objtypeSlurryOutput
                MSSlurryOutput.ReOrderGridInfo(RefRowOrder)
        End Select

    End Sub

    ''' <summary>
    ''' Clears IsPumpControlling on every type 17 junction that controls discharge or suction
    ''' pressure and has ControlIfExceeded of 1 or more. Pumps that do not meet these conditions
    ''' keep their current flag.
    ''' </summary>
    Private Sub ResetControllingPumps()
        Dim JctIndex As Integer
        For JctIndex = 1 To MaxJctIndex
            If JctObj(JctIndex).JctType = 17 Then
                With JctObj(JctIndex).JPump
                    If (.IsControlDischargePressurePump Or .IsControlSuctionPressurePump) And .ControlIfExceeded >= 1 Then
                        .IsPumpControlling = False
                    End If
                End With
            End If
        Next JctIndex

    End Sub

    ''' <summary>
    ''' Sets SolverFailed only when GSC access is use-level or the optimize level is 4 or higher;
    ''' otherwise the existing value is left untouched.
    ''' </summary>
    Private Sub SetSolverFailedStatus()

        'only bother with SolverFailed processing if Optimizing, GSC use and has access to use GSC data that can pipe flow
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Or OptimizationData.OptimizeLevel >= 4 Then

            'Set Solver Failed Status, by default, failed status is false
            Dim LegIndex As Integer
            ' Reset first so a clean run reports 0. A solver error code takes priority, and only
            ' without one is the choke check made.
            SolverFailed = 0

            If SolverError <> SolverErrorEnum.NO_ERRORS Then
                SolverFailed = SolverError
            Else
                ' The first leg whose set flow exceeds choked flow sets code 4 and ends the scan;
                ' later legs are not examined.
                For LegIndex = 1 To NumSolverLegObjs
                    If SolverLegObj(LegIndex).ChokeStatus = ChokeParams.SET_FLOW_EXCEEDS_CHOKED_FLOW Then
                        SolverFailed = 4
                        Exit For
                    End If
                Next LegIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Depth-first walk from StartingJct along StartingLeg that counts boundary and pressure-type
    ''' boundary junctions reached through the network. NumBound and NumPress are ByRef and
    ''' accumulate across the recursion, so the caller must initialize them. The caller must also
    ''' clear LegDoneStatus and JctDoneStatus beforehand. The starting junction itself is neither
    ''' marked nor counted here. For the chain J1-L1-J2-L2-J3 started at J1 and L1, J2 and J3 are
    ''' visited and counted if they are boundaries.
    ''' </summary>
    Private Sub CheckForBoundaries(ByRef StartingJct As Integer, ByRef StartingLeg As Integer, ByRef NumBound As Integer, ByRef NumPress As Integer)
        Dim JctIndex As Integer
        ' The leg is marked done before moving on so that later branches do not walk it again.
        SolverLegObj(StartingLeg).LegDoneStatus = 1

        JctIndex = SolverLegObj(StartingLeg).GetOtherJctIndex(StartingJct)

        ' An already-visited junction ends this branch, which stops loops in the network from
        ' recursing forever.
        If JctObj(JctIndex).JctDoneStatus = 0 Then
            JctObj(JctIndex).JctDoneStatus = 1
            ' A junction may add to both counters when it is a boundary of pressure type.
            If IsJctABoundary(JctIndex) Then
                NumBound = NumBound + 1
            End If
            If IsJctAPressTypeBoundary(JctIndex) Then
                NumPress = NumPress + 1
            End If

            For LegIndex As Integer = 1 To JctObj(JctIndex).NumLegsAtJct
                Dim tempLeg As Integer = JctObj(JctIndex).LegsAtJct(LegIndex)
                ' Each unvisited leg at the junction starts a deeper recursion, so recursion depth
                ' grows with the longest unvisited path.
                If SolverLegObj(tempLeg).LegDoneStatus = 0 And tempLeg <> StartingLeg Then
                    Call CheckForBoundaries(JctIndex, tempLeg, NumBound, NumPress)
                End If
            Next LegIndex

        End If
    End Sub

#End Region


End Module
