Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports C1.Win.C1FlexGrid
Imports EGIS.ShapeFileLib
Imports AFT.FluidDataClass

Partial Module SolveMod

#Region "Optimize 6 SolveMod Declarations"
#End Region

    Public Sub WriteOptDebug(Optional ByRef FirstItem As Boolean = False)

        ' This routine writes the optimization debug output file

        'FirstItem   When True, the output file is overwritten and the header lines are written first

        'dbgSepChar  a single character used as a separator between values in the output file

        'ConvFac     Conversion factor used to convert a number from one unit set to another
        '            For example, pipe diameters calculated by Fathom are stored in feet,
        '            but might be displayed in Inches

        Dim i, PRInd As Integer
        Dim FlNum, DoloopLimit As Integer
        Dim AnyMoreData As Boolean
        Dim ConvFac As Single
        Dim PSRNum As Integer
        Dim OutString As String
        Dim OutString2 As String
        Dim OptFileName As String
        Dim PipeToPrint As CPipe
        Dim ConstraintMargin As Single
        Dim dbgSepChar As String

        ' Optimization - set up debugger
        Dim dbgSepType As sepTypeEnum

        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize Then
            DoloopLimit = 1

            ' A control value of 0 means no debug file is written. 1 selects comma separators and
            ' 3 selects tab separators.
            Select Case NearLong(OptimizationData.DOTCtrlData(19).ParamVal, True)
                Case 0
                    Return
                Case 1
                    dbgSepType = sepTypeEnum.SepTypeComma
                    dbgSepChar = GetSepTypeCharacter(dbgSepType)
                Case 3
                    dbgSepType = sepTypeEnum.sepTypeTab
                    dbgSepChar = GetSepTypeCharacter(dbgSepType)
            End Select

            ' Debug output is written only at optimize level 4 or above. Level 5 also lists the
            ' valid discrete sizes first.
            If OptimizationData.OptimizeLevel < 4 Then Return

            'Procedure for writing a line of output to the debug file
            '   1) Build the string to be printed in OutString
            '   2) If this is the first line of output, overwrite the debug file, else Append this line of output
            '   3) Print the line of output
            '   4) (use FileClose to save the output)

            OptFileName = BuildFilePath(OptAFTFileName, 7, 0)

            FlNum = FreeFile()


            ' Example: if the preferred length unit is inches the factor is 12, so a 0.5 ft
            ' diameter prints as 6.0000 under the "####0.0000" format.
            ConvFac = UNITS.GetConversionFactor(10, "feet", _
                ParameterData.PreferredUnits(10)) 'ConvFac is used many times below in this procedure

            If FirstItem Then
                ' Output mode truncates the file, so FirstItem must be True only on the first
                ' write of a run. Later calls append below the header.
                FileOpen(FlNum, OptFileName, OpenMode.Output) 'Overwrite the output file

                'When discrete pipe sizes are optimized, list all Discrete Sizes Units (English or SI) on first line of file
                If OptimizationData.OptimizeLevel = 5 Then

                    OutString = "Valid Discrete Sizes - Diameter Units (" & ParameterData.PreferredUnits(10) & ")"   '10 is Length; e.g. feet or meters

                    ' Four separators leave columns 2 to 5 empty. The size columns then line up
                    ' with the pipe columns of the header line, which follow Cost, Objective,
                    ' Constraints and Discrete?.
                    OutString = OutString & dbgSepChar & dbgSepChar & dbgSepChar & dbgSepChar


                    For PRInd = 1 To MaxPipeIndex
                        PipeToPrint = PipeObj(PipeIndexFromRow(PRInd))

                        'Check OptimizeFlag to confirm that this pipe is selected to be optimized
                        If PipeToPrint.OptimizeFlag >= 4 Then
                            ' Pipes with LinkData above zero get no column in the header, the size
                            ' rows or the per-call values. This keeps the three sets of columns
                            ' matched.
                            If PipeToPrint.LinkData <= 0 Then
                                If PipeToPrint.Geometry <> 4 Then
                                    OutString = OutString & dbgSepChar _
                                              & ToSTR(PipeToPrint.Number)

                                    If PipeToPrint.LinkData <= 0 Then OutString = OutString _
                                        & " (DV #" _
                                        & ToSTR(PipeToPrint.DesignVariableNum) _
                                        & ")"

                                Else  'Rectangular Duct
                                    If PipeToPrint.RectWidthOptimized Then
                                        OutString = OutString & dbgSepChar _
                                                                & ToSTR(PipeToPrint.Number)

                                        If PipeToPrint.LinkData <= 0 Then OutString = OutString _
                                            & " (DV #" _
                                            & ToSTR(PipeToPrint.DesignVariableNum) _
                                            & ")"
                                    End If
                                    If PipeToPrint.RectHeightOptimized Then
                                        OutString = OutString & dbgSepChar _
                                                                & ToSTR(PipeToPrint.Number)

                                        If PipeToPrint.LinkData <= 0 Then OutString = OutString _
                                            & " (DV #" _
                                            & ToSTR(PipeToPrint.DesignVariableNum2) _
                                            & ")"
                                    End If
                                End If
                            End If
                        End If
                        PipeToPrint = Nothing
                    Next PRInd
                    PrintLine(FlNum, OutString)

                    i = 0
                    AnyMoreData = True
                    ' Writes one row per size index i, with a blank cell for any pipe whose list
                    ' is shorter. Stops at the first i where no optimized pipe has a size left.
                    Do Until Not AnyMoreData
                        AnyMoreData = False
                        i = i + 1
                        ' Four separators give five empty fields, so the i-th size of each pipe
                        ' falls under that pipe's header column.
                        OutString = dbgSepChar & dbgSepChar & dbgSepChar & dbgSepChar

                        For PRInd = 1 To MaxPipeIndex
                            PipeToPrint = PipeObj(PipeIndexFromRow(PRInd))

                            If PipeToPrint.OptimizeFlag >= 4 Then
                                If PipeToPrint.LinkData <= 0 Then
                                    If PipeToPrint.LinkData <= 0 Then

                                        PSRNum = GetPipeSizeRangeNumber(PipeToPrint.PipeSizeRangeName) 'PSRNum used many times below in this procedure

                                        If PipeToPrint.Geometry <> 4 Then
                                            If i <= UBound(PipeSizeRange(PSRNum).DiscreteSizeList) Then
                                                AnyMoreData = True
                                                OutString = OutString & dbgSepChar _
                                                          & Format(PipeSizeRange(PSRNum).DiscreteSizeList(i).TrueDiameter _
                                                          * ConvFac, "####0.0000")
                                            Else
                                                OutString = OutString & dbgSepChar
                                            End If

                                        Else
                                            If Not PipeToPrint.RectWidthOptimized Then
                                            ElseIf i <= UBound(PipeSizeRange(PSRNum).DiscreteWidthList) Then
                                                AnyMoreData = True
                                                OutString = OutString & dbgSepChar _
                                                          & Format(PipeSizeRange(PSRNum).DiscreteWidthList(i).TrueDuctWidth _
                                                          * ConvFac, "####0.0000")
                                            Else
                                                OutString = OutString & dbgSepChar
                                            End If

                                            If Not PipeToPrint.RectHeightOptimized Then
                                            ElseIf i <= UBound(PipeSizeRange(PSRNum).DiscreteHeightList) Then
                                                AnyMoreData = True
                                                OutString = OutString & dbgSepChar _
                                                          & Format(PipeSizeRange(PSRNum).DiscreteHeightList(i).TrueDuctHeight _
                                                          * ConvFac, "####0.0000")
                                            Else
                                                OutString = OutString & dbgSepChar
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            PipeToPrint = Nothing
                        Next PRInd

                        If AnyMoreData Then
                            PrintLine(FlNum, OutString)
                        End If
                    Loop
                    PrintLine(FlNum, "") 'Blank line before the header line
                End If

                OutString = "Solver Call"

                OutString = OutString & dbgSepChar & "Cost (" _
                          & ToSTR(OptimizationData.ObjScaleFactor) & ")"

                OutString = OutString & dbgSepChar & "Objective"

                OutString = OutString & dbgSepChar & "Constraints"

                OutString = OutString & dbgSepChar & "Discrete?"

                For PRInd = 1 To MaxPipeIndex
                    PipeToPrint = PipeObj(PipeIndexFromRow(PRInd))

                    'Check OptimizeFlag to confirm that this pipe is selected to be optimized
                    If PipeToPrint.OptimizeFlag >= 4 Then
                        If PipeToPrint.LinkData <= 0 Then
                            If PipeToPrint.Geometry <> 4 Then
                                OutString = OutString & dbgSepChar _
                                          & ToSTR(PipeToPrint.Number)

                                If PipeToPrint.LinkData <= 0 Then OutString = OutString _
                                    & " (DV #" _
                                    & ToSTR(PipeToPrint.DesignVariableNum) _
                                    & ")"

                            Else  'Rectangular Duct
                                If PipeToPrint.RectWidthOptimized Then
                                    OutString = OutString & dbgSepChar _
                                                            & ToSTR(PipeToPrint.Number)

                                    If PipeToPrint.LinkData <= 0 Then OutString = OutString _
                                        & " (DV #" _
                                        & ToSTR(PipeToPrint.DesignVariableNum) _
                                        & ")"
                                End If
                                If PipeToPrint.RectHeightOptimized Then
                                    OutString = OutString & dbgSepChar _
                                                            & ToSTR(PipeToPrint.Number)

                                    If PipeToPrint.LinkData <= 0 Then OutString = OutString _
                                        & " (DV #" _
                                        & ToSTR(PipeToPrint.DesignVariableNum2) _
                                        & ")"
                                End If
                            End If
                        End If
                    End If
                    PipeToPrint = Nothing
                Next PRInd
                PrintLine(FlNum, OutString)

            Else
                ' Without an earlier FirstItem call, rows are appended to whatever file already
                ' exists, with no header.
                FileOpen(FlNum, OptFileName, OpenMode.Append)  'Prepare to append to the output file
            End If

            Select Case CurrentOptimizationStatus
                Case 0
                    OutString = "Normal "
                    ' The printed call number is one-based; TotalOptimizationCalls itself is not
                    ' changed here.
                    OutString = OutString & ToSTR(TotalOptimizationCalls + 1)

                Case 1
                    OutString = "Continuous "
                    OutString = OutString & ToSTR(TotalOptimizationCalls + 1)

                Case 2
                    If OptimizationData.Method = 4 And PenaltyPhase = 0 Then
                        OutString = "Continuous "
                    Else
                        OutString = "Discrete "
                    End If
                    OutString = OutString & ToSTR(TotalOptimizationCalls + 1)
            End Select


            OutString = OutString & " - " & ToSTR(GetFunctionCalls())

            If OptimizationData.OptIterIsFunctionCall Then
                ' DoloopLimit is used here as a flag, not a loop bound. CInt(True) is -1 and
                ' CInt(False) is 0, so -1 later prints "Yes" in the Discrete? column. The starting
                ' value of 1 means the flag has not been set yet.
                DoloopLimit = CInt(DesignVariableIsDiscrete(0))

                If CurrentOptimizationStatus = 2 And DesignVariableIsDiscrete(0) Then
                    OutString = OutString & " (**)"
                Else
                    OutString = OutString & " (*)"
                End If

            End If

            ' GetObjectiveValue(2) and (3) fill the Cost and Objective columns in that order in
            ' both branches, matching the header.
            If dbgSepChar = "," Then
                OutString = OutString & dbgSepChar & CDecimalWrite(GetObjectiveValue(2, True)) & dbgSepChar & CDecimalWrite(GetObjectiveValue(3, True))
            Else
                OutString = OutString & dbgSepChar & ToSTR(GetObjectiveValue(2, True)) & dbgSepChar & ToSTR(GetObjectiveValue(3, True))

            End If

            If ConstraintViolated(ConstraintMargin, True) Then
                OutString = OutString & dbgSepChar & "Violated (" _
                          & ToSTR(ConstraintMargin) & ")"
            Else
                OutString = OutString & dbgSepChar & "OK (" _
                          & ToSTR(ConstraintMargin) & ")"
            End If


            ' DoloopLimit is still 1 here only when OptIterIsFunctionCall is False. During a
            ' discrete pass the flag is then taken from DesignVariableIsDiscrete(0), so the
            ' Discrete? column is still filled.
            If CurrentOptimizationStatus = 2 And DoloopLimit = 1 Then
                DoloopLimit = CInt(DesignVariableIsDiscrete(0))
            End If

            If DoloopLimit = -1 Then
                OutString = OutString & dbgSepChar & "Yes"
            Else
                OutString = OutString & dbgSepChar
            End If

            For PRInd = 1 To MaxPipeIndex
                PipeToPrint = PipeObj(PipeIndexFromRow(PRInd))

                If PipeToPrint.OptimizeFlag >= 4 Then
                    If PipeToPrint.LinkData <= 0 Then
                        If PipeToPrint.Geometry <> 4 Then
                            OutString = OutString & dbgSepChar _
                                      & Format(PipeToPrint.IDFeet(GlobalMod.diaChangeEnum.diaSolver) _
                                      * ConvFac, "####0.0000")
                        Else  'Rectangular Duct
                            If PipeToPrint.RectWidthOptimized Then OutString = OutString & dbgSepChar _
                                        & Format(PipeToPrint.DuctWidthFeet(GlobalMod.diaChangeEnum.diaSolver) _
                                        * ConvFac, "####0.0000")
                            If PipeToPrint.RectHeightOptimized Then OutString = OutString & dbgSepChar _
                                        & Format(PipeToPrint.DuctHeightFeet(GlobalMod.diaChangeEnum.diaSolver) _
                                        * ConvFac, "####0.0000")
                        End If
                    End If
                End If

                PipeToPrint = Nothing
            Next PRInd

            PrintLine(FlNum, OutString)
            FileClose(FlNum)

            ' The cost breakdown is dumped only for one-based call numbers inside the inclusive
            ' range CostDebugStartIter to CostDebugEndIter.
            If TotalOptimizationCalls + 1 >= OptDebugControl.CostDebugStartIter And TotalOptimizationCalls + 1 <= OptDebugControl.CostDebugEndIter Then
                dbgPrintAllCosts(True)
            End If

        End If

        If OptimizationUse = OptimizationUseEnum.OptimizationUseGSC Then

            Select Case NearLong(GSCData.DOTCtrlData(19).ParamVal, True)
                Case 0
                    Return
                Case 1
                    dbgSepType = sepTypeEnum.SepTypeComma
                    dbgSepChar = GetSepTypeCharacter(dbgSepType)
                Case 3
                    dbgSepType = sepTypeEnum.sepTypeTab
                    dbgSepChar = GetSepTypeCharacter(dbgSepType)
            End Select

            If GSCEnabled = False Then Return 'Leave routine if GSC is turned off
            'Procedure for writing a line of output to the debug file
            '   1) Build the string to be printed in OutString
            '   2) If this is the first line of output, overwrite the debug file, else Append this line of output
            '   3) Print the line of output
            '   4) (use FileClose to save the output)

            OptFileName = BuildFilePath(OptAFTFileName, 7, 0)

            FlNum = FreeFile()

            If FirstItem Then
                FileOpen(FlNum, OptFileName, OpenMode.Output) 'Overwrite the output file
                OutString = "Solver Call"
                OutString = OutString & dbgSepChar & "Objective"
                OutString2 = OutString2 & dbgSepChar
                For PRInd = 1 To GSCManager.NumVariables
                    With GSCManager.VariableObj(PRInd)
                        ' This LinkTag/Apply filter must match the one used when the values are
                        ' written below, or the columns shift.
                        If .LinkTag = 0 And .Apply Then
                            OutString = OutString & dbgSepChar & ToSTR(PRInd)
                            OutString = OutString & " (DV #" & ToSTR(.DesignVariableIndex) & ")"
                            OutString = OutString & dbgSepChar & ToSTR(PRInd)
                            OutString = OutString & " (DV #" & ToSTR(.DesignVariableIndex) & ")"
                            OutString2 = OutString2 & dbgSepChar & "Scaled" & dbgSepChar & "Unscaled"
                        End If
                    End With
                Next PRInd

                For PRInd = 1 To GSCManager.NumGoals
                    With GSCManager.GoalObj(PRInd)
                        If .Apply Then OutString = OutString & dbgSepChar & "Goal #" & ToSTR(PRInd)
                    End With
                Next PRInd
                PrintLine(FlNum, OutString) 'Header line 1
                PrintLine(FlNum, OutString2) 'Header line 2
            Else
                FileOpen(FlNum, OptFileName, OpenMode.Append)  'Prepare to append to the output file
            End If

            ' GSC rows are always labelled Continuous.
            OutString = "Continuous " & ToSTR(TotalOptimizationCalls + 1)

            OutString = OutString & " - " & ToSTR(GetFunctionCalls())

            If GSCData.OptIterIsFunctionCall Then OutString = OutString & " (*)"

            If dbgSepChar = "," Then
                OutString = OutString & dbgSepChar & CDecimalWrite(GetObjectiveValue(3, True))
            Else
                OutString = OutString & dbgSepChar & ToSTR(GetObjectiveValue(3, True))
            End If

            For PRInd = 1 To GSCManager.NumVariables
                With GSCManager.VariableObj(PRInd)
                    If .LinkTag = 0 And .Apply Then
                        OutString = OutString & dbgSepChar & FormatStandard(CSng(GetDesignVariableValue(.DesignVariableIndex)), True)
                        OutString = OutString & dbgSepChar & FormatStandard(CSng(GetDesignVariableValueUnscaled(.DesignVariableIndex)), True)
                    End If
                End With
            Next PRInd

            For PRInd = 1 To GSCManager.NumGoals
                With GSCManager.GoalObj(PRInd)
                    ' Goals are filtered by Apply, the same test as in the header, so each value
                    ' falls under its "Goal #" column.
                    If .Apply Then OutString = OutString & dbgSepChar & FormatStandard(.GetCurrentSolverValue(), True)
                End With
            Next PRInd

            PrintLine(FlNum, OutString) 'Write per-solveCall values

            FileClose(FlNum)

        End If
    End Sub

    Private Sub UpdateLinkedParameters()

        'This routine is called only from OptCall

        'UpdateDesignVariables() updates the parameters linked to pipe properties (Note: the other parameter type, Link to Value, 
        ' are updated when the value is changed in the Link to the phsyical property of the model.)
        UpdateDesignVariables()

    End Sub

    Private Sub SetUniquePipes()
        'SetUniquePipes() sets up CUniquePipeManager - Old method of discrete optimization; does not support FY11 PSR enhancements (2/18/2011).
        'DiscreteSizeList(i) is only valid (brought in by ProcessPipeSizeRange) for discrete pipes

        'If automated pipe sizing is used, all sizes are used from a selected PipeSizeRange.
        ' Otherwise only named sizes of continuously optimized pipes are used.

        Dim jPipeSizes As Integer
        Dim PNum As Integer
        Dim TempInt As Integer
        Dim NewPipe As Integer
        Dim PipeSizeDone() As Boolean
        Dim PSRNum As Integer
        Dim p As CPipe
        Dim LPipe As CPipe
        Dim TempString As String
        Dim jAddLosses As Integer
        Dim NewAddLoss As Long
        Dim FoundAddLoss As Integer
        Dim k As Integer
        Dim pp As CPipe


        If IsAutomatedSizingUsedAny() Then

            ' The set is rebuilt from scratch on each call, so entries do not build up across
            ' calls.
            UniquePipeSet = Nothing
            UniquePipeSet = New CUniquePipeManager

            For PNum = 1 To MaxPipeIndex
                p = PipeObj(PNum)

                ' First pass: collects the Add Loss IDs of every discrete or dependent pipe into
                ' its pipe size range, without duplicates. The second pass attaches these IDs to
                ' every size of the range, so this pass must run first.
                If p.AddLossObj.NumAddLosses > 0 And p.IsPipeDiscreteOrDependent Then
                    LPipe = p
                    TempString = LPipe.PipeSizeRangeName
                    PSRNum = GetPipeSizeRangeNumber(TempString)
                    LPipe.PipeSizeRangeName = TempString
                    ' Only positive range numbers are used. Otherwise the pipe contributes nothing
                    ' to any range.
                    If PSRNum > 0 Then
                        For jAddLosses = 1 To p.AddLossObj.NumAddLosses
                            NewAddLoss = p.AddLossObj.LossID(jAddLosses)
                            ' Add Loss associated with pipe size loop down list of existing Add Losses
                            With PipeSizeRange(PSRNum)
                                FoundAddLoss = 0
                                For k = 1 To .NumAddLosses
                                    If .AddLossID(k) = NewAddLoss Then
                                        FoundAddLoss = k
                                        Exit For
                                    End If
                                Next k
                                If FoundAddLoss = 0 Then
                                    .NumAddLosses = .NumAddLosses + 1
                                    ' AddLossID is one-based and grows by one per new ID; element
                                    ' 0 is not used.
                                    ReDim Preserve .AddLossID(.NumAddLosses)
                                    ' CInt raises an OverflowException if a loss ID does not fit
                                    ' in an Integer.
                                    .AddLossID(.NumAddLosses) = CInt(NewAddLoss)
                                End If
                            End With
                        Next jAddLosses
                    End If
                End If
                p = Nothing
            Next PNum

            'Add opened pipes in the required pipe size range to the pipe set.
            ReDim PipeSizeDone(NumberOfProjectPipeSizeRanges)
            If NumberOfProjectPipeSizeRanges > 0 Then
                ReDim PipeSizeDone(NumberOfProjectPipeSizeRanges)
            End If

            For PNum = 1 To MaxPipeIndex
                pp = PipeObj(PNum)
                If pp.IsPipeDiscreteOrDependent Then
                    LPipe = pp
                    TempString = LPipe.PipeSizeRangeName
                    PSRNum = GetPipeSizeRangeNumber(TempString)
                    LPipe.PipeSizeRangeName = TempString
                    If PSRNum > 0 Then
                        If PipeSizeDone(PSRNum) = False Then
                            With PipeSizeRange(PSRNum)
                                For jPipeSizes = 1 To .NumDiscreteSizes
                                    Dim CurrentNewPipeNum As Integer
                                    ' Range sizes are added with -PSRNum as the pipe number and 0
                                    ' as the pipe index. Modeled pipes instead pass their own
                                    ' Number and PNum.
                                    CurrentNewPipeNum = UniquePipeSet.AddPipe(.Material, .DiscreteSizeList(jPipeSizes).MSize, .DiscreteSizeList(jPipeSizes).MType, -PSRNum, 0)
                                    .DiscreteSizeList(jPipeSizes).UniquePipeIndex = CurrentNewPipeNum
                                    For jAddLosses = 1 To .NumAddLosses
                                        TempInt = UniquePipeSet(CurrentNewPipeNum).AddNewAddLossID(.AddLossID(jAddLosses))
                                    Next jAddLosses
                                Next jPipeSizes
                            End With
                            PipeSizeDone(PSRNum) = True
                        End If
                    End If
                ElseIf Not EmptyString(pp.Material) Then
                    NewPipe = UniquePipeSet.AddPipe(pp.Material, pp.Size, pp.MaterialType, pp.Number, PNum)
                    pp.UniquePipeIndex = NewPipe
                    'Add use of Add Loss to new pipe
                    For jAddLosses = 1 To pp.AddLossObj.NumAddLosses
                        TempInt = UniquePipeSet(NewPipe).AddNewAddLossID(pp.AddLossObj.LossID(jAddLosses))
                    Next jAddLosses
                End If
                pp = Nothing

            Next PNum
        Else
            UniquePipeSet = Nothing
            UniquePipeSet = New CUniquePipeManager
            For PNum = 1 To MaxPipeIndex
                p = PipeObj(PNum)
                'Add named pipes from as modeled pipes 
                If Not EmptyString(p.Material) And p.OptimizeFlag = 2 Then
                    NewPipe = UniquePipeSet.AddPipe(p.Material, p.Size, p.MaterialType, p.Number, PNum)
                    p.UniquePipeIndex = NewPipe
                    'Add use of Add Loss to new pipe
                    For jAddLosses = 1 To p.AddLossObj.NumAddLosses
                        TempInt = UniquePipeSet(NewPipe).AddNewAddLossID(p.AddLossObj.LossID(jAddLosses))
                    Next jAddLosses
                End If
                p = Nothing
            Next PNum

        End If

    End Sub

    Private Sub ChkNonNewtonianLimits()

    End Sub

    Public Function Velocity(ByRef mdot As Double, ByRef rho As Single, ByRef Area As Single) As Double

    End Function

    Public Sub ReadArchiveDataIntoSolver()
        'This routine is called only during the archiving process
        'This routine reads data from the Archive Arrays and initializes variables needs to set the value in the
        'the Solver arrays to the same values. Thus, when the Archive Arrays are copied into the Solver Arrays the
        'same value are stored in both places.

        'Routine performs functions that are necessary within the routine and outside the routine
        ' a) Routine distributes the leg flow to the pipes
        ' b) Routine calculates the pressures from the pipe flows
        Dim PRNum As Integer 'Index of a pipe; also the loop variable for the control valves
        Dim JctNum As Integer 'Loop variable used to step through the legs
        Dim i As Integer 'Loop variable
        Dim RevFlow As Boolean 'The flow reverses in a leg and the value returned by subroutines is not needed
        Dim ValveFailureType As Integer
        Dim ValveFailState As GlobalMod.CVFailedCause
        Dim PipeToInitiate As CPipe
        Dim LegToInitiate As CLegObject
        Dim TempVal1, TempVal2, TempVal3, TempVal4 As Double

        ' Leg flows are copied onto their pipes first, signed by each pipe's direction in the leg.
        ' The per-pipe loop below reads these values. Indices outside 1 to MaxPipeIndex are
        ' skipped.
        For JctNum = 1 To NumSolverLegObjs
            LegToInitiate = SolverLegObj(JctNum)
            For i = 1 To LegToInitiate.NumPipes
                PRNum = LegToInitiate.PipeIndex(i)
                If PRNum > 0 And PRNum <= MaxPipeIndex Then
                    If LegToInitiate.PipeIndexSigned(i) > 0 Then
                        'Positively flowing pipe
                        PipeObj(PRNum).OutputFlowPipe = LegToInitiate.FlowLeg
                    Else
                        'Negatively flowing pipe
                        PipeObj(PRNum).OutputFlowPipe = -LegToInitiate.FlowLeg
                    End If
                End If
            Next i
            LegToInitiate = Nothing
        Next JctNum

        'Dimension the arrays
        SetupSolverOnlyArrays_DiameterDependent()

        ' Slot 0 of SolverLegObj is a scratch leg, rebuilt for each pipe; anything held there
        ' before is replaced.
        SolverLegObj(0) = New CLegObject

        For i = 1 To MaxPipeIndex
            PipeToInitiate = PipeObj(i)

            SolverLegObj(0).ReinitializeLeg()

            ' The scratch leg runs upstream junction, pipe, downstream junction, so
            ' LegCalcKnownMdot works on one pipe at a time.
            SolverLegObj(0).AddJct(PipeToInitiate.UpstreamJctLabel, PipeToInitiate.UpstreamJctIndex, 0)
            SolverLegObj(0).AddPipe(PipeToInitiate.Number, PipeToInitiate.PipeIndex)
            SolverLegObj(0).AddJct(PipeToInitiate.DownstreamJctLabel, PipeToInitiate.DownstreamJctIndex, PipeToInitiate.PipeIndex)

            CopyLegInfoFrom(PipeToInitiate.PipeInWhichLeg, 0)
            PipeToInitiate = Nothing

            'Initiate the Flow Rate for the pipe
            PipeToInitiate = PipeObj(i)

            ' Pipes with zero flow are left out of the calculation.
            If Not (PipeToInitiate.OutputFlowPipe = 0.0) Then
                LegCalcKnownMdot(0, PipeToInitiate.OutputFlowPipe, TempVal4, RevFlow, -i, 0.99, True)
            End If
            PipeToInitiate = Nothing
        Next i

        'Calculate the internal results from the pipe flows
        CalcInternalResultsForSimpliedMethods()

        UpdateClosedLegPressures()

        ReverseResultsForBackflowPipes()

        If COMPDATA.NumberOfComponentTypes(17) + COMPDATA.NumberOfComponentTypes(18) > 0 Then
            UpdatePumpDPArrays()
        End If

        If NumberOfPureFluids > 0 Then

            CalcJctandPipeConcentrations(True, True)

        End If

        If IsHeatTransferModeled() Then
            CalcPipeJctEnergy(False, False)
            ' TempVal1 to TempVal3 are passed only to receive outputs that are not used here.
            CalcHeatExchangerConditions_Arrow(0, TempVal1, TempVal2, TempVal3, TempVal1, TempVal2, TempVal3, TempVal1, TempVal2, TempVal3, TempVal1)
        End If

        'Determine if a Control Valve is open, partially closed or fully closed
        For PRNum = 1 To COMPDATA.NumberOfComponentTypes(9)

            ' PRNum is reused here as the control valve index.
            With GlobalMod.JctControlValve(PRNum).JControlValve
                'Find the resistance of a valve subjected to forward flow
                .ReviewValveCondition(0)

                'Initialize the control valve relative to whether it is partially open or fully open
                ControlValveStateChange(JctControlValve(PRNum).JctIndex, ValveFailureType, ValveFailState, 0)

                .SolverFailureState = ValveFailState
            End With
        Next PRNum

    End Sub

    Private Sub UpdateStaticPressureJcts(Optional ByVal UpdateJctOutPressures As Boolean = True)
        'This routine is no longer needed in Fathom. It is replaced by CalcInternalResultsForSimplifiedMethods().
        'Henceforth, the pressures stored in the arrays are the actual values, not the Simple Method Delta Ps (SolverJctStPrDP).


    End Sub

    Private Sub IncreaseInitalFlowRates()
        Dim LegNum As Integer
        ' The try count is kept at module level and is not reset in this routine, so each call
        ' raises flows further than the last.
        NumTriesToFindNonConvergedFlowSolution = NumTriesToFindNonConvergedFlowSolution + 1

        For LegNum = 1 To NumSolverLegObjs
            With SolverLegObj(LegNum)
                ' Only variable legs are scaled; other leg types keep their flow.
                If .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                    ' The multiplier is the square of the running try count and compounds across
                    ' calls. Tries 1, 2 and 3 scale a leg by 1, 4 and 9, so after three tries the
                    ' flow is 36 times the original. A leg with zero flow stays zero.
                    .FlowLeg = .FlowLeg * CDbl(NumTriesToFindNonConvergedFlowSolution) ^ 2
                    ' Pipe flows are refreshed before the energy, pump and volume balance updates,
                    ' so those work on the raised flows.
                    TransferLegFlowToPipe(LegNum)
                End If
            End With
        Next LegNum

        CalcPipeJctEnergy(True, False)
        UpdatePumpDPArrays()
        UpdateVolBalJcts()


    End Sub

    Public Function DP_JctHydro(ByRef JctIndex As Integer) As Single

        'This function has become obsolete and should no longer be used.



    End Function


    Private Function FindJctEndPoint(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Integer
        'This integeter function returns a value to note when the pipe connects to the following types of Junctions
        ' 0   Not found or an error occurred
        ' 1  Pipe connects to the Upstream end of the Junction
        ' 2  Pipe connects to the Dowstream end of the Junction

        With JctObj(JctIndex)
            ' Only the first two pipe slots of the junction are checked. If the pipe is in both, 1
            ' is returned.
            If .PipeIndex(1) = PipeIndex Then
                Return 1
            ElseIf .PipeIndex(2) = PipeIndex Then
                Return 2
            Else
                Return 0
            End If
        End With

    End Function
End Module
