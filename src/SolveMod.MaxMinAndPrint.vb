' Helper routines used after a solve. They read the solver's global pipe, junction and leg arrays
' (PipeObj, JctObj, SolverLegObj) to report end and average pipe pressures, find a pump curve
' limit, find neighbouring legs and endpoints, and work out dynamic pressure at a pipe end next to
' a junction. They also send results to the printer, data files and PDF files, dump leg topology
' to a text file, and fetch fluid junction values from transient output files. The output routines
' share the global path variables OutputFilePathName and OutputPDFFilePathName, which later log
' lines and messages report.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module SolveMod

#Region "**************************GENERAL ROUTINES*********************************************"
    ''' <summary>
    ''' Static pressures at both ends are first derived from the stagnation state. Range then
    ''' chooses the result: minimum ranges use static values, maximum end and average ranges use
    ''' stagnation values, and pipe ranges take the min or max of the two static values. Example:
    ''' Pstag 100/80 and PStatic 95/70 give MinAvg 82.5, MaxAvg 90, MinPipe 70 and MaxPipe 95. A
    ''' Range that matches no case returns 0.
    ''' </summary>
    Public Function MaxMinPipePress(ByRef PipeIndex As Integer, ByVal Range As Integer, Optional ByRef UseStagForMaxMin As Boolean = False, Optional ByRef BaseOnGagePressure As Boolean = False) As Single
        Dim MaxMinVal As Single
        Dim Pstag1 As Single
        Dim Pstag2 As Single
        Dim PStatic1 As Single
        Dim PStatic2 As Single
        With PipeObj(PipeIndex)
            Pstag1 = .OutputPressureStag(1)
            Pstag2 = .OutputPressureStag(2)
            ' Both static values are computed before the Select, whichever Range is asked for, so
            ' each case can use either end.
            PStatic1 = PStatic(PipeIndex, CDbl(Pstag1), .OutputMachNumber(1), .OutputGamma(1), .OutputRg(1), .OutputTemperatureStag(1), .OutputTemperatureStatic(1), -1)
            PStatic2 = PStatic(PipeIndex, CDbl(Pstag2), .OutputMachNumber(2), .OutputGamma(2), .OutputRg(2), .OutputTemperatureStag(2), .OutputTemperatureStatic(2), -1)
            Select Case Range
                Case MaxMinEnum.RangeMinEndPoint1, MaxMinEnum.RangeMaxEndpoint1
                    ' Status 8 blocks every range. Status 10 also blocks end 1 and 9 blocks end 2,
                    ' and both block the averages. A blocked range returns the special output flag
                    ' value in place of a pressure.
                    If .SolutionStatus = 8 Or .SolutionStatus = 10 Then
                        MaxMinVal = CSng(GetSpecialOutputFlags(4, False))
                    ElseIf Range = MaxMinEnum.RangeMinEndPoint1 Then
                        MaxMinVal = PStatic1
                    Else
                        MaxMinVal = Pstag1
                    End If
                Case MaxMinEnum.RangeMinEndPoint2, MaxMinEnum.RangeMaxEndpoint2
                    If .SolutionStatus = 8 Or .SolutionStatus = 9 Then
                        MaxMinVal = CSng(GetSpecialOutputFlags(4, False))
                    ElseIf Range = MaxMinEnum.RangeMinEndPoint2 Then
                        MaxMinVal = PStatic2
                    Else
                        MaxMinVal = Pstag2
                    End If
                Case MaxMinEnum.RangeMinAvg, MaxMinEnum.RangeMaxAvg
                    If .SolutionStatus = 8 Or .SolutionStatus = 10 Or .SolutionStatus = 9 Then
                        MaxMinVal = CSng(GetSpecialOutputFlags(4, False))
                    Else
                        If Range = MaxMinEnum.RangeMinAvg Then
                            MaxMinVal = CSng(0.5 * (PStatic1 + PStatic2))
                        Else 'Maximum average
                            MaxMinVal = CSng(0.5 * (Pstag1 + Pstag2))
                        End If
                    End If
                Case MaxMinEnum.RangeMinPipe, MaxMinEnum.RangeMaxPipe
                    If .SolutionStatus = 8 Then
                        MaxMinVal = CSng(GetSpecialOutputFlags(4, False))
                    Else 'solution ok
                        ' For pipe ranges, statuses 10 and 9 return one end's stagnation pressure,
                        ' for both min and max, in place of comparing the two static values.
                        If .SolutionStatus = 10 Then       'end2 inlet choked
                            MaxMinVal = Pstag2
                        ElseIf .SolutionStatus = 9 Then    'end1 inlet choked
                            MaxMinVal = Pstag1
                        ElseIf Range = MaxMinEnum.RangeMinPipe Then
                            MaxMinVal = CSng(Minimum(PStatic1, PStatic2))
                        Else
                            MaxMinVal = CSng(Maximum(PStatic1, PStatic2))
                        End If
                    End If
            End Select
        End With
        MaxMinPipePress = MaxMinVal
    End Function 'MaxMin pipe pressures
    ''' <summary>
    ''' Returns 0 unless the junction is a pump with a curve fit pump type and a quadratic head-flow
    ''' fit. The cubic fit and the other pump types fall through with the default 0.
    ''' </summary>
    Public Function MaxPumpMDot(ByRef JctIndex As Integer) As Double
        Dim ConstantsZero As Boolean
        Dim ConP() As Single, NCon As Integer
        Dim i As Integer
        If JctObj(JctIndex).JctType <> JunctionEnum.Pump Then Exit Function
        With JctObj(JctIndex).JPump
            Select Case .PumpType
                Case PumpTypeEnum.CurveFit
                    Select Case .PumpConfig(.CurrentConfig).CurveFitType
                        Case HeadFlowType.Quadratic
                            ConstantsZero = True
                            With .PumpConfig(.CurrentConfig)
                                ' The five curve fit constants of the active configuration are
                                ' tested first. If all are zero there is no curve, so the result
                                ' is 0 without calling the root finder.
                                For i = 0 To 4
                                    If .CurveFitConstant(i) <> 0 Then
                                        ConstantsZero = False
                                        Exit For
                                    End If
                                Next
                            End With
                            'if all values = 0 then the mdot max = 0
                            If ConstantsZero Then
                                MaxPumpMDot = 0
                                Exit Function
                            Else
                                ' The constants passed to FindPumpCurveZero are read through
                                ' JctConstant, not from the configuration array tested above.
                                ReDim ConP(0 To 4)
                                NCon = 0
                                For i = 0 To 4
                                    ConP(i) = JctConstant(JctIndex, i)
                                    ' A constant is true when it is nonzero, so NCon ends as one
                                    ' more than the highest nonzero index. Example: constants (50,
                                    ' 0, -2, 0, 0) give NCon = 3, so only the first three terms
                                    ' are passed.
                                    If JctConstant(JctIndex, i) Then NCon = i + 1  '1 to 5
                                Next i
                                If NCon > 0 Then MaxPumpMDot = FindPumpCurveZero(ConP, NCon)
                            End If
                        Case HeadFlowType.Cubic
                    End Select
            End Select
        End With
    End Function 'max pump mdot
    ''' <summary>
    ''' Meant for a junction joining two legs. Given one leg it returns the leg in the other slot,
    ''' and 0 when Leg is in neither slot.
    ''' </summary>
    Public Function OtherLegConnectedToJct(ByRef JctIndex As Integer, ByRef Leg As Integer) As Integer
        Dim JO As CJctCommon
        JO = JctObj(JctIndex)
        If JO.LegsAtJct(1) = Leg Then
            OtherLegConnectedToJct = JO.LegsAtJct(2)
        ElseIf JO.LegsAtJct(2) = Leg Then
            OtherLegConnectedToJct = JO.LegsAtJct(1)
        End If
        JO = Nothing
    End Function
    ''' <summary>
    ''' Maps endpoint 1 to 2 and 2 to 1. Any other value returns 0.
    ''' </summary>
    Public Function OtherEndPoint(ByRef EndPoint As Integer) As Integer
        Select Case EndPoint
            Case 1 : OtherEndPoint = 2
            Case 2 : OtherEndPoint = 1
        End Select
    End Function
    Private Function PartialLegHydroPress(ByVal Leg As Integer, ByVal FirstPipe As Integer, ByVal LastPipe As Integer) As Single

    End Function
    ''' <summary>
    ''' Dynamic pressure at the end of Pipe that touches jct, as 0.5 * |mdot * V / A| * pCon. Since
    ''' mdot / A is density times velocity, this is half density times velocity squared, scaled by
    ''' pCon. The stagnation state that feeds the Mach number and velocity is picked from the flow
    ''' sign and ForJctKFactor.
    ''' </summary>
    Public Function DynPressureInPipe_Arrow( _
                                            ByVal jct As Integer, _
                                            ByVal Pipe As Integer,
                                            ByVal mdot1 As Double,
                                            Optional ByVal UseOutputFlow As Boolean = False,
                                            Optional ForJctKFactor As Boolean = True) As Double
        Dim Mach As Double, Rg1 As Double
        Dim end1 As Integer, VelocityS As Double
        Dim ts As Double, ps As Double
        ' end1 is the pipe end (1 or 2) at the junction. It indexes every per-end output array
        ' below.
        end1 = FindPipeEndpoint(Pipe, jct)
        With PipeObj(Pipe)
            Rg1 = .OutputRg(end1)
            ' With UseOutputFlow the pipe's own output flow and VelocityInPipe are used, and mdot1
            ' is ignored.
            If UseOutputFlow Then
                DynPressureInPipe_Arrow = 0.5 * Math.Abs(.OutputFlowPipe * VelocityInPipe(Pipe, end1) /
                                       .Area(diaChangeEnum.diaSolverReduced)) * pCon
            Else
                If mdot1 = 0# Then
                    DynPressureInPipe_Arrow = 0#
                Else
                    ' And binds tighter than Or, and Not applies only to ForJctKFactor. So the
                    ' pipe-end stagnation state is used when not computing for a junction K
                    ' factor, or when end1 is 2 with positive mdot1, or end1 is 1 with negative
                    ' mdot1. Otherwise the junction's stagnation state is used.
                    If Not ForJctKFactor Or end1 = 2 And mdot1 > 0 Or end1 = 1 And mdot1 < 0 Then
                        ' mdot1 is ByVal, so taking its absolute value here does not change the
                        ' caller's flow.
                        mdot1 = Math.Abs(mdot1)
                        Mach = M_Trans(F_Trans(.OutputPressureStag(end1), .OutputTemperatureStag(end1), mdot1, .Area(diaChangeEnum.diaSolverReduced)), .OutputZ(end1), _
                            .OutputGamma(end1), Rg1)
                        ' ps and ts are filled by this call and feed the speed of sound used for
                        ' the static velocity.
                        GetPandTStatic(Pipe, _
                                      .OutputPressureStag(end1), _
                                      .OutputTemperatureStag(end1), _
                                      Mach, _
                                      .OutputGamma(end1), _
                                      Rg1, ps, ts, -1)
                        VelocityS = Mach * a_sonic(Pipe, ts, ps, .OutputZ(end1), .OutputGamma(end1), _
                                                 Rg1)
                        ' On a property calculation error the function leaves early and returns
                        ' the default 0.
                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
                        DynPressureInPipe_Arrow = 0.5 * Math.Abs(mdot1 * VelocityS / .Area(diaChangeEnum.diaSolverReduced)) * pCon
                    Else
                        ' Here mdot1 keeps its sign going into the Mach calculation, and only the
                        ' final product is made positive by Math.Abs.
                        Mach = M_Trans(F_Trans(JctObj(jct).OutputPressureStag, JctObj(jct).OutputTemperatureStag, mdot1,
                                               .Area(diaChangeEnum.diaSolverReduced)), .OutputZ(end1),
                                       .OutputGamma(end1), Rg1)
                        GetPandTStatic(Pipe, JctObj(jct).OutputPressureStag, JctObj(jct).OutputTemperatureStag, Mach,
                                      .OutputGamma(end1), Rg1, ps, ts, -1)
                        VelocityS = Mach * a_sonic(Pipe, ts, ps, .OutputZ(end1), .OutputGamma(end1),
                                                 Rg1)
                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
                        DynPressureInPipe_Arrow = 0.5 * Math.Abs(mdot1 * VelocityS / .Area(diaChangeEnum.diaSolverReduced)) * pCon
                    End If
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Batch-mode output: it may print the summary, save a .dat file and save a PDF, then append a
    ''' timestamped line for each action to the batch error array.
    ''' </summary>
    Private Sub PrintBatch()
        Dim OutFileType As String
        Dim PDFFileType As String
        Dim LenPathFileName As Integer
        Dim PathFileName As String
        Dim TempFileName As String
        ' With ErrorTrap set, errors do not stop the routine. Err.Number is then checked after
        ' each save to decide whether to retry with a default file name.
        If ErrorTrap Then On Error Resume Next
        If BatchFlagPrintOutput Then
            SetBasicPrinterProperties(PrintFormCodeEnum.SummaryPrint)
            PrinterForm.PrimaryWindow = MDIMainForm.MainChartEnum.WindowSummaryPrint
            PrintReport(PrinterMod.ExportEnum.none)
        End If
        If BatchFlagSaveOutputFile Then
            Err.Clear()
            OutFileType = "dat"
            LenPathFileName = Len(ProjectPathName)
            ' Walks back from the end of ProjectPathName to the last backslash, so PathFileName
            ' keeps the project folder with its trailing separator.
            Do Until Mid(ProjectPathName, LenPathFileName, 1) = "\"
                LenPathFileName = LenPathFileName - 1
            Loop
            PathFileName = Left(ProjectPathName, LenPathFileName)
            OutputFilePathName = ""
            ' The scenario's output name, if set, gives the file name, and the project folder is
            ' put in front of it.
            If Len(ScenarioMgr.ActiveScenario.ScenarioOutputFileName) > 0 Then
                OutputFilePathName = ScenarioMgr.ActiveScenario.ScenarioOutputFileName & "." & OutFileType
                OutputFilePathName = PathFileName & OutputFilePathName
                SaveOutputFile(OutputFilePathName, MDIMainForm.MainChartEnum.WindowSummaryPrint)
            End If
            ' Falls back when the scenario has no output name or the first save raised an error. A
            ' default name is made, stored back on the scenario without its extension, copied to
            ' OutputFileName, and saved in the project folder.
            If Len(ScenarioMgr.ActiveScenario.ScenarioOutputFileName) = 0 Or Err.Number > 0 Then
                OutputFilePathName = CreateDefaultOutfileName(OutFileType)
                ScenarioMgr.ActiveScenario.ScenarioOutputFileName = FileNameWithoutExtension(OutputFilePathName)
                OutputFileName = ScenarioMgr.ActiveScenario.ScenarioOutputFileName
                OutputFilePathName = PathFileName & OutputFilePathName
                SaveOutputFile(OutputFilePathName, MDIMainForm.MainChartEnum.WindowSummaryPrint)
            End If
        End If
        If BatchFlagSavePDFFile Then
            ' Clearing Err here keeps a failure from the .dat save from forcing the PDF down the
            ' default-name path.
            Err.Clear()
            PDFFileType = "pdf"
            LenPathFileName = Len(ProjectPathName)
            Do Until Mid(ProjectPathName, LenPathFileName, 1) = "\"
                LenPathFileName = LenPathFileName - 1
            Loop
            PathFileName = Left(ProjectPathName, LenPathFileName)
            OutputPDFFilePathName = ""
            If Len(ScenarioMgr.ActiveScenario.ScenarioOutputFileName) > 0 Then
                OutputPDFFilePathName = ScenarioMgr.ActiveScenario.ScenarioOutputFileName & "." & PDFFileType
                OutputPDFFilePathName = PathFileName & OutputPDFFilePathName
                SaveOutputPDFFile(OutputPDFFilePathName)
            End If
            If Len(ScenarioMgr.ActiveScenario.ScenarioOutputFileName) = 0 Or Err.Number > 0 Then
                ' OutputFilePathName is blanked while the default PDF name is made, then restored.
                ' This keeps the later log line reporting the .dat path.
                TempFileName = OutputFilePathName
                OutputFilePathName = ""
                OutputPDFFilePathName = CreateDefaultOutfileName(PDFFileType)
                OutputFilePathName = TempFileName
                ScenarioMgr.ActiveScenario.ScenarioOutputFileName = FileNameWithoutExtension(OutputPDFFilePathName)
                OutputFileName = ScenarioMgr.ActiveScenario.ScenarioOutputFileName
                OutputPDFFilePathName = PathFileName & OutputPDFFilePathName
                SaveOutputPDFFile(OutputPDFFilePathName)
            End If
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' Printer and .dat actions give one combined log line, or a single one when only one ran.
        ' The PDF gets its own line below.
        If BatchFlagPrintOutput And BatchFlagSaveOutputFile Then
            TempFileName = "Output sent to printer and to file " & OutputFilePathName & ", " _
                & VB6.Format(Now, "Short Date") & " " & VB6.Format(Now, "Long Time")
            BatchErrorArrayString = "  - " & TempFileName
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
        ElseIf BatchFlagPrintOutput Then
            TempFileName = "Output sent to printer," & VB6.Format(Now, "Short Date") & " " & VB6.Format(Now, "Long Time")
            BatchErrorArrayString = "  - " & TempFileName
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
        ElseIf BatchFlagSaveOutputFile Then
            TempFileName = "Output sent to file " & OutputFilePathName & ", " _
                & VB6.Format(Now, "Short Date") & " " & VB6.Format(Now, "Long Time")
            BatchErrorArrayString = "  - " & TempFileName
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
        End If
        If BatchFlagSavePDFFile Then
            TempFileName = "Output sent to file " & OutputPDFFilePathName & ", " _
                & VB6.Format(Now, "Short Date") & " " & VB6.Format(Now, "Long Time")
            BatchErrorArrayString = "  - " & TempFileName
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
        End If
    End Sub
    ''' <summary>
    ''' Interactive output: it prints and saves according to OutputData flags equal to 1, then shows
    ''' a message box naming what was done.
    ''' </summary>
    Private Sub PrintExternal()
        Dim Msg As String
        If OutputData.OutputToPrinter = 1 Then
            SetBasicPrinterProperties(PrintFormCodeEnum.SummaryPrint)
            PrinterForm.PrimaryWindow = MDIMainForm.MainChartEnum.WindowSummaryPrint
            PrintReport(PrinterMod.ExportEnum.none)
        End If
        If OutputData.OutputToFile = 1 Then
            ' A default .dat name is made only when no output path is set yet. Unlike PrintBatch,
            ' no project folder is put in front of it.
            If Len(OutputFilePathName) = 0 Then
                Dim FT As String = "dat"
                OutputFilePathName = CreateDefaultOutfileName(FT)
            End If
            SaveOutputFile(OutputFilePathName, MDIMainForm.MainChartEnum.WindowSummaryPrint)
        End If
        If OutputData.OutputToPrinter = 1 And OutputData.OutputToFile = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Msg = "Output sent to printer and to file " & OutputFilePathName & "."
            MsgBox(Msg, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, AFTAppName)
        ElseIf OutputData.OutputToPrinter = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Msg = "Output sent to printer."
            MsgBox(Msg, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, AFTAppName)
        ElseIf OutputData.OutputToFile = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Msg = "Output sent to file " & OutputFilePathName & "."
            MsgBox(Msg, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, AFTAppName)
        End If
    End Sub
    ''' <summary>
    ''' Debug dump of the solver leg network to legs.txt. Every write is guarded by FilePrint, so
    ''' without it the loops run but nothing is written.
    ''' </summary>
    Public Sub DbgPrintLegs(Optional ByRef PrintExhustive As Boolean = False, Optional ByRef FilePrint As Boolean = False)
        Dim FileNum As Integer
        Dim i As Integer, j As Integer, k As Integer, n As Integer, MaxPipesInLeg As Integer
        If FilePrint Then
            FileNum = FreeFile()
            FileOpen(FileNum, BuildFilePath("legs.txt", 1, 0), OpenMode.Output)
        End If
        ' The exhaustive mode adds three listings before the summary table: each leg's signed pipe
        ' numbers, each leg's end junctions, and each junction's signed legs.
        If PrintExhustive Then
            ' The longest leg's pipe count sets the upper bound for the per-leg pipe loop below.
            MaxPipesInLeg = 0 : For i = 1 To NumSolverLegObjs : If SolverLegObj(i).NumPipes > MaxPipesInLeg Then MaxPipesInLeg = SolverLegObj(i).NumPipes
            Next
            If FilePrint Then PrintLine(FileNum, "Legs= " & CStr(NumSolverLegObjs))
            If FilePrint Then PrintLine(FileNum, "MaxPipesInLeg= " & CStr(MaxPipesInLeg))
            If FilePrint Then PrintLine(FileNum, " ")
            For n = 1 To NumSolverLegObjs
                If FilePrint Then Print(FileNum, "Leg=" & CStr(n) & ": ")
                For k = 1 To MaxPipesInLeg
                    ' A zero signed index marks the end of a leg's pipe list.
                    If SolverLegObj(n).PipeIndexSigned(k) = 0 Then Exit For
                    ' The sign of the signed index is applied to the pipe's user number, so the
                    ' direction of each pipe within the leg shows in the listing.
                    If FilePrint Then Print(FileNum, CStr(Math.Sign(SolverLegObj(n).PipeIndexSigned(k)) *
                                                               PipeObj(SolverLegObj(n).PipeIndex(k)).Number) & ", ")
                Next
                If FilePrint Then PrintLine(FileNum, " ")
            Next
            If FilePrint Then PrintLine(FileNum, " ")
            For n = 1 To NumSolverLegObjs
                If FilePrint Then
                    Print(FileNum, "Leg=" & CStr(n) & ", Junctions: ")
                    PrintLine(FileNum, CStr(JctObj(SolverLegObj(n).FirstJctIndex).Number) & ", " & CStr(JctObj(SolverLegObj(n).LastJctIndex).Number))
                End If
            Next
            If FilePrint Then PrintLine(FileNum, " ")
            ' Only junctions with at least one leg attached are listed.
            For j = 1 To MaxJctIndex
                With JctObj(j)
                    If .NumLegsAtJct > 0 Then
                        If FilePrint Then Print(FileNum, "Jct=" & CStr(.Number) & ", Legs ")
                        For n = 1 To .NumLegsAtJct
                            If FilePrint Then Print(FileNum, CStr(.LegsAtJctSigned(n)) & ", ")
                        Next
                        If FilePrint Then PrintLine(FileNum, " ")
                    End If
                End With
            Next
        End If
        If FilePrint Then PrintLine(FileNum, "  Leg         Type          Flow         UpJct       DownJct")
        For n = 1 To NumSolverLegObjs
            With SolverLegObj(n)
                ' PrintLine with several arguments writes them in separate print zones, lining up
                ' under the header row above.
                If FilePrint Then PrintLine(FileNum, n, .LegType, .FlowLeg, .FirstJctIndex, .LastJctIndex)
            End With
        Next
        FileClose(FileNum)
    End Sub
    ''' <summary>
    ''' Reads the pipe in the junction's second pipe slot at its end 1. It returns stagnation
    ''' pressure by default and static pressure on request.
    ''' </summary>
    Public Function GetPumpDischargePressure(ByRef jct As Integer, Optional ByRef ReturnStaticPressure As Boolean = False) As Single
        If ReturnStaticPressure Then
            GetPumpDischargePressure = PipeObj(JctObj(jct).PipeIndex(2)).OutputPressureStatic(1)
        Else
            GetPumpDischargePressure = PipeObj(JctObj(jct).PipeIndex(2)).OutputPressureStag(1)
        End If
    End Function
    ''' <summary>
    ''' Resolves a fluid junction output row to a value. When the value comes from a transient file
    ''' it is returned in TransValue and JctIndex is set to 0. Otherwise JctIndex holds the
    ''' current-scenario junction index for the caller to read, and TransValue is 0.
    ''' </summary>
    Private Sub GetFluidJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Long, ByRef OutType As Integer,
                                                    ByRef FluidIndex As Integer, ByRef TimeStep As Long,
                                                    ByRef GetDataFromTransientFile As Boolean,
                                                   ByRef JctIndex As Integer, ByRef TransValue As Double)
        Dim TransOutFileIndex As Integer
        ' Solver-calculated rows map through the multi-scenario junction table, which gives both
        ' the absolute junction index and the transient file tied to that row's scenario. Other
        ' rows use the row number as the junction index, and their file index stays 0 (the main
        ' transient file) unless changed below.
        If Index = CInt(TRANSIENT_FLAG.SolverCalculated) Then
            JctIndex = MSJctOutput.AbsoluteObjIndex(OutputRow)
            TransOutFileIndex = MSOutputTransFileIndex(MSJctOutput.MSOutScenIndex(OutputRow))
        Else
            JctIndex = OutputRow
        End If
        Dim fp As Integer = GetPureFluidIR(FluidIndex)
        ' A fluid without a valid pure-fluid index is treated as no junction, so the special flag
        ' value is returned.
        If fp <= 0 Then JctIndex = 0
        If JctIndex > 0 Then
            If GetDataFromTransientFile Then
                ' Values at or above BeginNonRestartableValues come from the current scenario's
                ' file. The code falls back to the main TransOutFile (index 0) if that file is not
                ' open, and to -1 if the main file is not open either.
                If Index >= CInt(TRANSIENT_FLAG.BeginNonRestartableValues) Then
                    TransOutFileIndex = GetCurrentScenarioTransOutFileIndex()
                    If TransOutFileIndex > 0 Then
                        If Not MSOutputTransFile(TransOutFileIndex).FileIsOpen Then TransOutFileIndex = 0
                    End If
                    If TransOutFileIndex = 0 Then
                        If Not TransOutFile.FileIsOpen Then TransOutFileIndex = -1
                    End If
                End If
                ' Example: a file index of 2 reads from MSOutputTransFile(2), 0 reads from
                ' TransOutFile, and -1 returns the special output flag value.
                Select Case TransOutFileIndex
                    Case 0
                        TransValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeFluidJctInfo, JctIndex, OutType, 0.0, TimeStep, "None", True, fp)
                    Case Is > 0
                        TransValue = MSOutputTransFile(TransOutFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeFluidJctInfo, JctIndex, OutType, 0.0, TimeStep, "None", True, fp)
                    Case Else
                        TransValue = GetSpecialOutputFlags(3, False)
                End Select
                JctIndex = 0
            Else
                TransValue = 0
                JctIndex = MSJctOutput.CurrentScenarioObjIndex(OutputRow)
            End If
        Else
            TransValue = GetSpecialOutputFlags(3, False)
            JctIndex = 0
        End If
    End Sub

#End Region
End Module
