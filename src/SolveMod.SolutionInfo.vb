' Writes a post-run summary into the output form's list boxes, and computes a log mean temperature
' difference for heat exchanger junctions. DispGenSolution reads solver results held in shared
' module and project state: SolverError, UserStopGA, Exec_Time, the iteration totals and the
' COMPDATA settings. It writes run details, solver status warnings, iteration counts and model
' size. DispGenMinMaxTemp runs only for steady analyses; it scans every junction's inlet and
' outlet temperature and reports the extremes in the preferred temperature unit. GetLMTDHex builds
' four stream temperatures from the two connected pipes and the secondary stream, and returns 0 in
' every case where the log mean is undefined or does not apply.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports System.Collections.Generic
Imports AFT.FastMath
Imports AFT.FastMath.FastMath
Partial Module SolveMod
#Region "Solution Parameters"
    '-------------------------------------------------
    'Solution specific parameters
    '-------------------------------------------------
    'History array

#End Region
    ''' <summary>
    ''' Adds lines to LST_GeneralOutput in two optional blocks, each turned on by an output flag
    ''' equal to -1, the numeric form of True in VB; warnings also go to LST_GeneralWarnings. Any
    ''' exception is logged and swallowed, so lines added before the failure remain in the lists.
    ''' </summary>
    Private Sub DispGenSolution()
        'this sub displays general solution information to the user
        Try

            Dim VarText As String
            Dim VarTextAlt As String

            ' The header block (title, run time, version, files, solver status and model options)
            ' is written only when this flag is set.
            If COMPDATA.OutputData.TitleFileName = -1 Then
                With FORMOutput.LST_GeneralOutput

                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Title", "", "", "", "") & ": " & Trim(COMPDATA.OutputData.Title))
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Analysis run on", "", "", "", "") & ": " & StartDateAndTime)

                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Application version", "", "", "", "") & ": " & VersionRunForArchive)

                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Input File", "", "", "", "") & ": " & ProjectPathName)
                    ' The scenario path is shown only when more than one scenario exists, but the
                    ' output file name is always taken from the current scenario.
                    If COMPDATA.ScenarioMgr.NumScenarios > 1 Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Scenario", "", "", "", "") & ": " & COMPDATA.ScenarioMgr.Scenario(COMPDATA.ScenarioMgr.CurrentNumber).FullPath)
                    End If
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Output File", "", "", "", "") & ": " & COMPDATA.ScenarioMgr.Scenario(COMPDATA.ScenarioMgr.CurrentNumber).TransientOutputFileNameFullPath)

                    ' SolverError picks the prefix (VarTextAlt) and the explanation (VarText).
                    ' Both infeasible sizing errors give a CRITICAL WARNING prefix, and any other
                    ' nonzero error gives an ERROR prefix plus a not-converged warning; both cases
                    ' raise WarningLevel to 4.
                    Select Case SolverError
                        Case SolverErrorEnum.CONTINUOUS_INFEASIBLE_ERROR, SolverErrorEnum.DISCRETE_INFEASIBLE_ERROR
                            VarTextAlt = "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** "
                            VarText = VarTextAlt & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "These results do not represent a valid automated sizing solution. See Pipe or Junction Constraint tables for a list of violated constraints. Use only for error resolution purposes.", "", "", "", "")
                            FORMOutput.WarningLevel = 4
                        Case SolverErrorEnum.NO_ERRORS
                            'don't write message
                        Case Else
                            VarTextAlt = "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "ERROR", "", "", "", "") & "*** "
                            VarText = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "These results do not represent a converged solution. Use only for error resolution purposes.", "", "", "", "")
                            FORMOutput.WarningLevel = 4
                    End Select
                    ' Both strings are assigned in every branch other than NO_ERRORS, so they are
                    ' always set here. The error message and the explanation go to both the
                    ' general list and the warnings list, and a blank separator is added to the
                    ' warnings list first if it needs one.
                    If SolverError <> SolverErrorEnum.NO_ERRORS Then
                        CommonControls.AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                        .Items.Add(VarTextAlt & GetErrorMessage(SolverError))
                        FORMOutput.LST_GeneralWarnings.Items.Add(VarTextAlt & GetErrorMessage(SolverError))
                        .Items.Add(VarText)
                        FORMOutput.LST_GeneralWarnings.Items.Add(VarText)
                    End If
                    ' A user stop goes only to the warnings list. Because this runs after the
                    ' error block, it sets WarningLevel to 3 even when that block already set it
                    ' to 4.
                    If UserStopGA Then
                        VarText = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "User prematurely terminated automated sizing. Results may not represent the best possible sizing solution.", "", "", "", "")
                        FORMOutput.LST_GeneralWarnings.Items.Add(VarText)
                        FORMOutput.WarningLevel = 3
                    End If
                    ' Only correlation value 1 produces a note; any other positive value adds
                    ' nothing.
                    If NusseltCorrelation > 0 Then
                        Select Case NusseltCorrelation
                            Case 1
                                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Kays and Crawford Nusselt number correlation was used", "", "", "", ""))
                        End Select
                    End If
                    If UseFilmReynolds = True Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Friction factor calculated using film temperature", "", "", "", ""))
                    End If
                    If UseAlternateSmoothFriction = True Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Alternate smooth pipe friction model used", "", "", "", ""))
                    End If
                    ' The blank line separates the header block from the statistics that follow.
                    .Items.Add(" ")
                End With
            End If

            ' The statistics block (execution time, iteration counts, model size and sizing
            ' settings) is written only when this flag is set.
            If COMPDATA.OutputData.IterToler = -1 Then
                With FORMOutput.LST_GeneralOutput
                    ' Times under a minute are shown only in seconds, so 45.678 gives "45.68
                    ' seconds". Longer times use TimeDisplay followed by the seconds in brackets;
                    ' 125.5 ends with "(125.50 seconds)".
                    If Exec_Time < 60 Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Execution Time", "", "", "", "") & "= " & VB6.Format(Exec_Time, "0.00 ") & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "seconds", "", "", "", ""))
                    Else
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Execution Time", "", "", "", "") & "= " & COMMON.TimeDisplay(Exec_Time, False, False, 2, -1) & " (" & VB6.Format(Exec_Time, "0.00 ") & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "seconds", "", "", "", "") & ")")
                    End If
                    If COMPDATA.SolutionData.KeepHistory = 1 Then
                        .Items.Add(Space(3) & "(" & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Iteration History was ON", "", "", "", "") & ")")
                    End If

                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Pressure Iterations", "", "", "", "") & "= " & ToSTR(TotalPIterations))
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Flow Iterations", "", "", "", "") & "= " & ToSTR(TotalFlowIterations))
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Enthalpy Iterations", "", "", "", "") & "= " & ToSTR(TotalTHIterations))
                    If COMPDATA.SolutionData.ConcentrationBalance Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Concentration Iterations", "", "", "", "") & "= " & ToSTR(TotalCIterations))
                    End If
                    ' The count of sizing calls, and the sizing level further down, appear only
                    ' when automated sizing is used somewhere in the model.
                    If IsAutomatedSizingUsedAny() Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Automated Sizing Calls", "", "", "", "") & "= " & ToSTR(TotalOptimizationCalls))
                    End If
                    ' The highest pipe and junction indexes are reported as counts; junctions are
                    ' looped from 1 to MaxJctIndex elsewhere in this module.
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Number Of Pipes", "", "", "", "") & "= " & ToSTR(MaxPipeIndex))
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Number Of Junctions", "", "", "", "") & "= " & ToSTR(MaxJctIndex))

                    If IsAutomatedSizingUsedAny() Then
                        Dim OptimizeLevel As Integer = Optimization.OptimizationData.OptimizeLevel
                        ' Only levels 0, 3, 4 and 5 have text here; any other level adds no line.
                        Select Case OptimizeLevel
                            Case 0
                                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "No Sizing", "", "", "", ""))
                            Case 3
                                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Calculate Costs Only", "", "", "", ""))
                            Case 4
                                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Continous Sizing", "", "", "", ""))
                            Case 5
                                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Full Discrete Sizing", "", "", "", ""))
                        End Select
                    End If

                    ' The method name from GetMatrixMethodText is itself passed through the
                    ' language lookup as the key.
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Matrix Method", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, GetMatrixMethodText(COMPDATA.SolutionData.MatrixMethod), "", "", "", ""))
                End With
            End If
            ' This check sits outside both flag blocks, so the line is added whenever labels are
            ' not at their default location.
            If AllJctTypeObj.WSLabelDefaultLocation = False Then
                FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Workspace labels", "", "", "", ""))
            End If
        Catch ex As Exception
            WriteLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the log mean temperature difference for a heat exchanger junction. It returns 0 for
    ''' a junction of another type, for the XHE_On special condition, for a closed junction, for the
    ''' mixing types, and for any degenerate pair of temperature differences. The result is always
    ''' zero or positive.
    ''' </summary>
    Private Function GetLMTDHex(ByRef JctIndex As Integer) As Single
        GetLMTDHex = 0
        Dim LMTD As Single
        Dim PctDT1 As Single, PctDT2 As Single

        If JctObj(JctIndex).JctType <> JunctionType.HeatExch Then Exit Function   'Should not have gotten here
        If JctObj(JctIndex).SpecialCondition = JunctionSpecial.XHE_On Then Exit Function
        If JctObj(JctIndex).JctClosedBy <> "" Then Exit Function   'Closed Junction is Special Condition


        Dim PipeIndex1 As Integer
        ' The junction's first and second pipes carry the main line. FindPipeEndpoint gives the
        ' end of each pipe that touches this junction, so OutputTemperatureStatic reads the
        ' temperature on the junction side.
        PipeIndex1 = JctObj(JctIndex).PipeIndex(1)
        Dim PipeIndex2 As Integer
        PipeIndex2 = JctObj(JctIndex).PipeIndex(2)


        Dim End1, End2 As Integer

        End1 = FindPipeEndpoint(PipeIndex1, JctIndex)
        End2 = FindPipeEndpoint(PipeIndex2, JctIndex)

        Dim HeatSinkHeatSourceTemp As Single
        Dim HeatSinkHeatSourceOutlet As Single

        Dim MainLineHeatSinkHeatSourcePropertyTemp As Single
        Dim MainLineHeatSinkHeatSourceTemp As Single
        With JctObj(JctIndex).JHeatExch
            Select Case .HexType
                ' Mixing types use a characteristic temperature instead, so no log mean is
                ' computed for them.
                Case JHeatExchTypeEnum.Mixing_HeatBalance_Specified, JHeatExchTypeEnum.Mixing_HeatBalance_Computed, JHeatExchTypeEnum.Mixing_InputHeatRate, JHeatExchTypeEnum.Mixing_Adiabatic
                    'Characteristic Temperature
                    GetLMTDHex = 0
                Case Else
                    ' A heat rate of zero or more takes the cooling branch. In cooling, the
                    ' HeatSinkHeatSource pair holds secondary stream temperatures and the MainLine
                    ' pair holds pipe temperatures; in heating the roles swap. The flow sign of
                    ' pipe 1 decides which pipe end and which secondary value count as inlet and
                    ' which as outlet.
                    If .HeatRateSolver >= 0 Then
                        'Cooling
                        'need to figure out which is the sink
                        If PipeObj(PipeIndex1).OutputFlowPipe >= 0 Then
                            'Outflow at Junction
                            'Pipe 1 is Sink
                            MainLineHeatSinkHeatSourcePropertyTemp = PipeObj(PipeIndex1).OutputTemperatureStatic(End1)
                            MainLineHeatSinkHeatSourceTemp = PipeObj(PipeIndex2).OutputTemperatureStatic(End2)
                            HeatSinkHeatSourceTemp = .SecondInletTempSolver
                            If .HexCSecond > 0 Then
                                ' The other secondary temperature comes from an energy balance, T
                                ' = Tin - Q/C; with Q = 100, C = 20 and Tin = 50 it is 45. When C
                                ' is not positive, the secondary stream is held at its inlet
                                ' temperature.
                                HeatSinkHeatSourceOutlet = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                            Else
                                HeatSinkHeatSourceOutlet = HeatSinkHeatSourceTemp
                            End If
                        Else
                            'Inflow at Junction
                            'Pipe 2 is Sink
                            MainLineHeatSinkHeatSourceTemp = PipeObj(PipeIndex1).OutputTemperatureStatic(End1)
                            MainLineHeatSinkHeatSourcePropertyTemp = PipeObj(PipeIndex2).OutputTemperatureStatic(End2)
                            HeatSinkHeatSourceOutlet = .SecondInletTempSolver
                            If .HexCSecond > 0 Then
                                HeatSinkHeatSourceTemp = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                            Else
                                HeatSinkHeatSourceTemp = HeatSinkHeatSourceOutlet
                            End If
                        End If
                    Else
                        'Heating
                        'need to figure out which is the sink
                        If PipeObj(PipeIndex1).OutputFlowPipe >= 0 Then
                            'Outflow at Junction
                            'Pipe 2 is Sink
                            HeatSinkHeatSourceTemp = PipeObj(PipeIndex1).OutputTemperatureStatic(End1)
                            HeatSinkHeatSourceOutlet = PipeObj(PipeIndex2).OutputTemperatureStatic(End2)
                            MainLineHeatSinkHeatSourcePropertyTemp = .SecondInletTempSolver
                            If .HexCSecond > 0 Then
                                ' The same energy balance as in the cooling branch, but here the
                                ' result fills the MainLine pair because the roles are swapped.
                                MainLineHeatSinkHeatSourceTemp = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                            Else
                                MainLineHeatSinkHeatSourceTemp = MainLineHeatSinkHeatSourcePropertyTemp
                            End If
                        Else
                            'Inflow at Junction
                            'Pipe 1 is Sink
                            HeatSinkHeatSourceOutlet = PipeObj(PipeIndex1).OutputTemperatureStatic(End1)
                            HeatSinkHeatSourceTemp = PipeObj(PipeIndex2).OutputTemperatureStatic(End2)
                            MainLineHeatSinkHeatSourceTemp = .SecondInletTempSolver
                            If .HexCSecond > 0 Then
                                MainLineHeatSinkHeatSourcePropertyTemp = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                            Else
                                MainLineHeatSinkHeatSourcePropertyTemp = MainLineHeatSinkHeatSourceTemp
                            End If
                        End If
                    End If
                    ' Parallel flow pairs the temperatures at the same end of the exchanger. Every
                    ' other type pairs opposite ends, as in counterflow.
                    Select Case .HexType
                        Case JHeatExchTypeEnum.Parallel_Flow
                            PctDT1 = HeatSinkHeatSourceTemp - MainLineHeatSinkHeatSourcePropertyTemp
                            PctDT2 = HeatSinkHeatSourceOutlet - MainLineHeatSinkHeatSourceTemp
                        Case Else
                            PctDT1 = HeatSinkHeatSourceTemp - MainLineHeatSinkHeatSourceTemp
                            PctDT2 = HeatSinkHeatSourceOutlet - MainLineHeatSinkHeatSourcePropertyTemp
                    End Select
                    ' A zero difference would divide by zero or take Log(0). Equal differences
                    ' give 0/Log(1), which is 0/0. Opposite signs would take the log of a negative
                    ' ratio. All three cases return 0 and do not use a limiting value.
                    If PctDT1 = 0 Or PctDT2 = 0 Then
                        GetLMTDHex = 0
                        Exit Function
                    ElseIf PctDT1 = PctDT2 Then
                        GetLMTDHex = 0
                        Exit Function
                    ElseIf Sign(PctDT1) <> Sign(PctDT2) Then
                        GetLMTDHex = 0
                        Exit Function
                    End If
                    ' With differences of 10 and 20, (20-10)/Log(2) gives about 14.43. With -10
                    ' and -20 the quotient is -14.43, and Abs turns it into 14.43.
                    LMTD = (PctDT2 - PctDT1) / Log(PctDT2 / PctDT1)
                    GetLMTDHex = Abs(LMTD)
            End Select
        End With
    End Function


    ''' <summary>
    ''' Runs only for steady analyses. It keeps the highest and lowest qualifying inlet or outlet
    ''' temperature over all junctions and remembers the junction and the side where each was found.
    ''' The values are then converted and written as two lines.
    ''' </summary>
    Sub DispGenMinMaxTemp()
        'This sub displays the maximum and minimum temperatures over the entire range

        If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then Exit Sub
        ' Index 0 is never assigned; indexes 1 and 2 match the MaxWhich and MinWhich codes for
        ' inlet and outlet.
        Dim Which(2) As String
        Which(1) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "") 'displayed instead of in or out
        Which(2) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "") 'displayed instead of in or out
        'Internal machinery
        Dim InOut As Integer
        Dim MaxTemp As Single
        Dim MinTemp As Single
        Dim MinJunc As Integer
        Dim MinWhich As Integer
        Dim MaxJunc As Integer
        Dim MaxWhich As Integer
        Dim TempTemp As Single

        'set starts
        InOut = 1
        ' The maximum starts at 0, so a temperature must be above 0 to be recorded as the maximum,
        ' while any qualifying value replaces 1E10 as the minimum. If nothing qualifies, both
        ' lines show junction 1 with an empty suffix, because MaxWhich and MinWhich stay 0 and
        ' select the unassigned Which(0).
        MaxTemp = 0
        MinTemp = 10 ^ 10
        MaxJunc = 1
        MinJunc = 1

        'main loop
        For JctIndex As Integer = 1 To MaxJctIndex
            'inlet
            TempTemp = InOutJctTemp(JctIndex, "Inlet", False)
            ' A temperature not above the value from GetSpecialOutputFlags(0, True) is skipped and
            ' cannot become an extreme.
            If TempTemp > GetSpecialOutputFlags(0, True) Then
                ' Strict comparisons keep the first junction found when several share the same
                ' extreme.
                If TempTemp > MaxTemp Then
                    MaxTemp = TempTemp
                    ' The junction's own Number is stored, not the loop index.
                    MaxJunc = JctObj(JctIndex).Number
                    MaxWhich = 1
                End If
                If TempTemp < MinTemp Then
                    MinTemp = TempTemp
                    MinJunc = JctObj(JctIndex).Number
                    MinWhich = 1
                End If
            End If
            'outlet
            TempTemp = InOutJctTemp(JctIndex, "Outlet", False)
            If TempTemp > GetSpecialOutputFlags(0, True) Then
                If TempTemp > MaxTemp Then
                    MaxTemp = TempTemp
                    MaxJunc = JctObj(JctIndex).Number
                    MaxWhich = 2
                End If
                If TempTemp < MinTemp Then
                    MinTemp = TempTemp
                    MinJunc = JctObj(JctIndex).Number
                    MinWhich = 2
                End If
            End If
        Next JctIndex
        ' Conversion happens only after the scan, so all comparisons use the unconverted values.
        ' PreferredUnits(7) serves as both the target unit and the printed unit label.
        MaxTemp = ConvertTemperature(MaxTemp, "", COMPDATA.ParameterData.PreferredUnits(7))
        MinTemp = ConvertTemperature(MinTemp, "", COMPDATA.ParameterData.PreferredUnits(7))

        With FORMOutput.LST_GeneralOutput
            ' The value with its unit and the junction number with its Inlet or Outlet suffix are
            ' passed as the arguments that go with xxxx and yyyy in the text key.
            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Maximum Static Temperature is xxxx at Junction yyyy", FormattedNumber(MaxTemp, Abs(MaxTemp), Abs(MaxTemp), COMPDATA.OutputData.Digits) & " " & COMPDATA.ParameterData.PreferredUnits(7), ToSTR(MaxJunc) & Which(MaxWhich), "", ""))
            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Minimum Static Temperature is xxxx at Junction yyyy", FormattedNumber(MinTemp, Abs(MinTemp), Abs(MinTemp), COMPDATA.OutputData.Digits) & " " & COMPDATA.ParameterData.PreferredUnits(7), ToSTR(MinJunc) & Which(MinWhich), "", ""))
        End With


    End Sub



End Module
