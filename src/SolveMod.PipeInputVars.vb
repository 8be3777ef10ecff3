' Fills a caller-supplied string array with one display text per pipe for a single pipe input
' column, chosen by an InputType code. GetPipeInputVars first sets the time step from the analysis
' type, then picks the range of array slots to fill from Index. For each slot it asks
' GetPipeIndexOrValueFromOutFile for the matching PipeObj entry. When that entry exists, the text
' is built from the pipe's fields, units, language strings or solver status. Otherwise a
' not-available marker is written, except in the status column, which falls back to
' GetSpecCondAndStatus.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod
    ''' <summary>
    ''' Each InputType branch has its own loop over the same startat..loopUntil range. Results go to
    ''' TempStrArray(PipeIndex), the loop position, not to the PipeObj position. The caller's array
    ''' must therefore be bounded to at least loopUntil. An InputType matching no branch leaves the
    ''' array untouched.
    ''' </summary>
    Sub GetPipeInputVars(ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer, Optional ByRef DataType As Integer = 0, Optional ByVal TimeStep As Integer = -1)
        '*******************************************************************************************************
        '*  This subroutine returns the input data from a pipe into TempStrArray() which is the appropriate
        '*  column from the field.array (DataByRow)
        '*******************************************************************************************************
        Dim I, PipeIndex As Integer
        ' PipeObj position returned by GetPipeIndexOrValueFromOutFile for the current slot. Only
        ' values above zero are treated as a usable pipe.
        Dim presentout As Integer
        Dim loopUntil As Integer
        Dim Tmp As String
        Dim temp_dbl As Double
        Dim startat, TempFluidNum As Integer
        Dim TmpHTM As Integer
        Dim TmpModelSolverStatus As Integer
        Dim ConstantInjectionCalc As Boolean
        'Firstly check if we are in steady state or transient

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            ConstantInjectionCalc = False
            TimeStep = 0
        Else
            ConstantInjectionCalc = True
            ' In a transient run the status column follows the step currently selected in
            ' FORMOutput.
            TimeStep = FORMOutput.CurrentStep
        End If


        ' A positive Index fills just that one slot. Index -1 covers every item in MSPipeOutput.
        ' Zero or any other negative value covers 1 to MaxPipeIndex.
        If Index > 0 Then
            startat = Index
            loopUntil = Index
        ElseIf Index = -1 Then
            'Th get output object values (for checking and terminal safety relief valve outlet ports).
            startat = 1
            loopUntil = MSPipeOutput.NumItems
        Else
            startat = 1
            loopUntil = MaxPipeIndex  'Lcount
        End If


        ' Builds a scientific format mask with Digits-1 zeros after the point. For example, Digits
        ' = 4 gives "0." & "000" & "E+00" = "0.000E+00", while Digits = 1 skips the loop and gives
        ' "0.E+00".
        If InputType = 89 Then
            Tmp = "0."
            For I = 1 To COMPDATA.OutputData.Digits - 1
                Tmp = Tmp & "0"
            Next
            Tmp = Tmp & "E+00"
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    With PipeObj(presentout)
                        ' The absolute value of OutputFlowPipe is used, so a negative flow yields
                        ' the same result as its positive counterpart. Static temperature and
                        ' pressure are read with a second argument of 0.
                        TempStrArray(PipeIndex) = VB6.Format(Re_Arrow(presentout, Math.Abs(.OutputFlowPipe), TemperatureStaticInPipe(presentout, 0), PressureStaticInPipe(presentout, 0), False, False, 0, 0, 0, 0), Tmp)
                    End With
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If

            Next PipeIndex
        ElseIf InputType = 105 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    With PipeObj(presentout)
                        ' Roughness types 0 and 10 show the value followed by its trimmed units.
                        ' Most other types add a fixed prefix or a language string. A type not
                        ' listed here leaves the slot as it was.
                        Select Case .RoughnessTypeSelect(diaChangeEnum.diaSolver)
                            Case 0, 10
                                Tmp = .RoughnessUnitsSelect(diaChangeEnum.diaSolver)
                                TempStrArray(PipeIndex) = ToSTR(.RoughnessSelect(diaChangeEnum.diaSolver)) & " " & Trim$(Tmp)
                            Case 1
                                TempStrArray(PipeIndex) = "(Eps/D)= " & ToSTR(.RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 2
                                TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Smooth", "", "", "", "")
                            Case 3
                                TempStrArray(PipeIndex) = "CHW= " & ToSTR(.RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 4
                                TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "User f", "", "", "", "") & "= " & ToSTR(.RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 7
                                TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Frictionless", "", "", "", "")
                            Case 5, 6
                                TempStrArray(PipeIndex) = GetRoughText(.RoughnessTypeSelect(diaChangeEnum.diaSolver))
                            Case 8
                                TempStrArray(PipeIndex) = "(Weymouth)= " & ToSTR(.RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 9
                                TempStrArray(PipeIndex) = "(Panhandle)= " & ToSTR(.RoughnessSelect(diaChangeEnum.diaSolver))
                        End Select
                    End With
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 108 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    With PipeObj(presentout)
                        TmpHTM = .HeatTransferModel
                    End With

                    ' HeatTransferModel values 0 to 5 each map to one PIPE_SPECS language string.
                    ' Any other value leaves the slot unchanged.
                    Select Case TmpHTM
                        Case 1
                            TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Isothermal", "", "", "", "")
                        Case 0
                            TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Adiabatic", "", "", "", "")
                        Case 3
                            TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Constant Flux", "", "", "", "")
                        Case 4
                            TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Constant Rate", "", "", "", "")
                        Case 2
                            TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Convection", "", "", "", "")
                        Case 5
                            TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Convection & Heat Flux", "", "", "", "")
                    End Select
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 109 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    ' With database sources 1 or 4, or a single pure fluid, every pipe shows the
                    ' first project fluid. Any source other than 1, 2 or 4 with several fluids
                    ' writes nothing to the slot.
                    If (SystemData.DatabaseSource = 1 Or SystemData.DatabaseSource = 4 Or NumberOfPureFluids = 1) Then
                        TempStrArray(PipeIndex) = SystemData.ProjectFluid(1).FluidName
                    ElseIf (SystemData.DatabaseSource = 2) Then
                        With PipeObj(presentout)
                            TempFluidNum = 0

                            ' Finds the single fluid with a positive output concentration. The
                            ' first positive one is recorded, and a second sets -1 and stops the
                            ' scan. For example, concentrations (0, 0.3, 0, 0.7) give 2 at I = 2,
                            ' then -1 at I = 4.
                            For I = 1 To NumberOfPureFluids
                                If ((.OutputConc(I) > 0) And (TempFluidNum = 0)) Then
                                    TempFluidNum = I
                                ElseIf (.OutputConc(I) > 0) Then
                                    TempFluidNum = -1
                                    Exit For
                                End If

                            Next I

                            ' Both -1 (several fluids) and 0 (no positive concentration) fall to
                            ' "See Composition".
                            If TempFluidNum > 0 Then
                                TempStrArray(PipeIndex) = PureFluidNameAlias(TempFluidNum)
                            Else
                                TempStrArray(PipeIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "See Composition", "", "", "", "")
                            End If

                        End With
                    End If
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 110 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    ' Shows the upstream and downstream junction labels as whole numbers without
                    ' grouping. For example, labels 12 and 7 give "12, 7".
                    TempStrArray(PipeIndex) = VB6.Format(PipeObj(presentout).UpstreamJctLabel, "###0") & ", " & VB6.Format(PipeObj(presentout).DownstreamJctLabel, "###0")
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 111 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    With PipeObj(presentout)
                        ' The material name takes priority, and the geometry description is used
                        ' only when no material is set.
                        If EmptyString(.Material) Then
                            TempStrArray(PipeIndex) = GeometryText(.Geometry)
                        Else
                            TempStrArray(PipeIndex) = .Material
                        End If
                    End With
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 112 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    With PipeObj(presentout)
                        If IsAutomatedSizingUsedAny() Then
                            ' Decision order matters. DataType 1, or an optimize level of 2 or
                            ' less, always shows the stored Size. Only after that do flags 5 or 1
                            ' with DataType 0 give the special flag-5 text, and DataType 2 give
                            ' SolverSize. For example, level 3, DataType 2 and flag 0 shows
                            ' SolverSize.
                            If DataType = 1 Or OptimizationData.OptimizeLevel <= 2 Then
                                TempStrArray(PipeIndex) = PipeObj(presentout).Size
                            ElseIf (PipeObj(presentout).OptimizeFlag = 5 And DataType = 0) Then
                                TempStrArray(PipeIndex) = GetSpecialOutputText(GetSpecialOutputFlags(5, False))
                            ElseIf (PipeObj(presentout).OptimizeFlag = 1 And DataType = 0) Then
                                TempStrArray(PipeIndex) = GetSpecialOutputText(GetSpecialOutputFlags(5, False))
                            ElseIf (DataType = 2) Then
                                TempStrArray(PipeIndex) = PipeObj(presentout).SolverSize
                            Else
                                TempStrArray(PipeIndex) = PipeObj(presentout).Size
                            End If
                        Else  'Not using Optimization
                            TempStrArray(PipeIndex) = PipeObj(presentout).Size
                        End If
                    End With
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 113 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    With PipeObj(presentout)
                        If IsAutomatedSizingUsedAny() Then
                            ' Uses the same decision order as the size column, with MaterialType
                            ' and SolverMaterialType in place of Size and SolverSize.
                            If DataType = 1 Or OptimizationData.OptimizeLevel <= 2 Then
                                TempStrArray(PipeIndex) = PipeObj(presentout).MaterialType
                            ElseIf (PipeObj(presentout).OptimizeFlag = 5 And DataType = 0) Then
                                TempStrArray(PipeIndex) = GetSpecialOutputText(GetSpecialOutputFlags(5, False))
                            ElseIf (PipeObj(presentout).OptimizeFlag = 1 And DataType = 0) Then
                                TempStrArray(PipeIndex) = GetSpecialOutputText(GetSpecialOutputFlags(5, False))
                            ElseIf (DataType = 2) Then
                                TempStrArray(PipeIndex) = PipeObj(presentout).SolverMaterialType
                            Else
                                TempStrArray(PipeIndex) = PipeObj(presentout).MaterialType
                            End If


                        Else  'Not using Optimization
                            TempStrArray(PipeIndex) = PipeObj(presentout).MaterialType
                        End If
                    End With
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 114 Then
            For PipeIndex = startat To loopUntil
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, 0, False, presentout, temp_dbl)
                If presentout > 0 Then
                    TempStrArray(PipeIndex) = PipeObj(presentout).Name
                Else
                    TempStrArray(PipeIndex) = GetSpecialOutputTextNA()
                End If
            Next PipeIndex
        ElseIf InputType = 115 Then
            For PipeIndex = startat To loopUntil
                ' This is the only branch that passes the time step and the injection flag, so the
                ' status can differ between steps of a transient run.
                GetPipeIndexOrValueFromOutFile(Index, PipeIndex, InputType, TimeStep, ConstantInjectionCalc, presentout, temp_dbl)
                If presentout > 0 Then
                    TmpModelSolverStatus = PipeObj(presentout).ModelStatus     'get the model status as the solver left them
                Else
                    ' Without a PipeObj entry, the status comes from GetSpecCondAndStatus for this
                    ' slot's pipe index, with code 143 at the chosen time step. This branch
                    ' therefore never writes the not-available marker.
                    TmpModelSolverStatus = GetSpecCondAndStatus(objtypesEnum.objtypePipe, PipeIndex, 143, TimeStep)
                End If
                ' These English texts also serve as the lookup keys for GetLangString in the
                ' non-English path. Changing their spelling changes which translation is found.
                Select Case TmpModelSolverStatus
                    Case 0
                        Tmp = "Normal"
                    Case 1
                        Tmp = "Closed By User"
                    Case 3, 4
                        Tmp = "Closed By"
                    Case 5
                        Tmp = "Failed Closed"
                    Case 6
                        Tmp = "Failed Open"
                    Case 8
                        Tmp = "Indeterminent"
                    Case Else
                        Tmp = "Unavilable"
                End Select
                If LanguageObj.OutputLanguage > 0 Then
                    ' Statuses 3 and 4 get a suffix naming the closing object. For a pipe found in
                    ' the output, FirstClsBy of its PipeClosedBy is used; otherwise the suffix is
                    ' the "Another Object" text.
                    If TmpModelSolverStatus = 3 Or TmpModelSolverStatus = 4 Then
                        If presentout > 0 Then  'No problems, so this is a pipe
                            Tmp = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & FirstClsBy(PipeObj(presentout).PipeClosedBy)
                        Else
                            Tmp = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object", "", "", "", "")
                        End If
                    Else
                        ' Other statuses are translated directly from their English text.
                        Tmp = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, Tmp, "", "", "", "")
                    End If
                Else      'English
                    If TmpModelSolverStatus = 3 Or TmpModelSolverStatus = 4 Then
                        If presentout > 0 Then  'No problems, so this is a pipe
                            Tmp = Tmp & " " & FirstClsBy(PipeObj(presentout).PipeClosedBy)
                        Else
                            Tmp = Tmp & " " & "Another Object"
                        End If
                    End If
                End If

                TempStrArray(PipeIndex) = Tmp

            Next PipeIndex
        End If
    End Sub
End Module
