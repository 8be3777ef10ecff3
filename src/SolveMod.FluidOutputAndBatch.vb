Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

    'SOLvMOD2

    'BATchMOD
    'when user is in Batch Run Mode.

    ''' <summary>
    ''' On return, PipeIndex &gt; 0 means the caller must still compute the value from the live pipe
    ''' objects at that index. PipeIndex = 0 means TransValue already holds the result or a
    ''' missing-value flag. Index = -1 treats OutputRow as a row of MSPipeOutput, and any other
    ''' Index treats it as a pipe number.
    ''' </summary>
    Private Sub GetFluidPipeIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Long, _
                                    ByRef OutType As Integer, ByRef FluidIndex As Integer, _
                                    ByRef TimeStep As Long, ByRef GetDataFromTransientFile As Boolean, _
                                    ByRef PipeIndex As Integer, ByRef TransValue As Double)
        'Note: This subroutine should only be used in CalibrationFittings and Custom Tables
        Dim TransientOutFileIndex As Integer
        Dim FluidIR As Integer
        Dim TempObjectType As TransObjTypeEnum
        Dim TempFluidComp As Single
        Dim TempFirstTimeStep As Integer
        Dim TempFluidName As String
        Dim TempUseDefaultFirstTimeStep As Boolean
        If Index = -1 Then
            PipeIndex = MSPipeOutput(CInt(OutputRow))
            TransientOutFileIndex = MSOutputTransFileIndex(MSPipeOutput.MSOutScenIndex(CInt(OutputRow)))
        Else 'the pipe is given
            PipeIndex = CInt(OutputRow)
        End If
        'Now get the fluid data
        FluidIR = GetPureFluidIR(FluidIndex)
        ' This covers an invalid fluid index and any database source other than 2 or 3, so all
        ' such requests produce missing values.
        If FluidIR <= 0 Then 'fluid not present so set pipeindex=0 to give missing values
            PipeIndex = 0
        End If
        If PipeIndex > 0 Then
            'Note that the pipe data may not be for the current scenario so need to check that
            If GetDataFromTransientFile Then
                'fill temp values from transient output
                If Index >= 0 Then 'pipe is given
                    TransientOutFileIndex = GetCurrentScenarioTransOutFileIndex()
                    ' Transient data falls back in this order: the current scenario's own file if
                    ' open, then the main TransOutFile if open, otherwise -1, which yields the
                    ' missing-value flag below.
                    If TransientOutFileIndex > 0 Then
                        'The transoutfile is not open so see if transoutfile(0) needs to be used
                        If MSOutputTransFile(TransientOutFileIndex).FileIsOpen = False Then
                            TransientOutFileIndex = 0
                        End If
                    End If
                    If TransientOutFileIndex = 0 Then
                        If TransOutFile.FileIsOpen = False Then
                            TransientOutFileIndex = -1
                        End If
                    End If
                End If
                If TransientOutFileIndex = 0 Then
                    TempObjectType = TransObjTypeEnum.TransObjTypeFluidPipeInfo
                    TempFluidComp = 0
                    ' CInt throws an OverflowException if TimeStep exceeds the Integer range.
                    ' Whatever step GetSingleValue leaves in the temporary is copied back to the
                    ' ByRef TimeStep.
                    TempFirstTimeStep = CInt(TimeStep) 'To keep TimeStep from changing
                    TempFluidName = "None"
                    TempUseDefaultFirstTimeStep = True
                    TransValue = TransOutFile.GetSingleValue(TempObjectType, PipeIndex, OutType, TempFluidComp, _
                                                  TempFirstTimeStep, TempFluidName, TempUseDefaultFirstTimeStep, FluidIR)
                    TimeStep = TempFirstTimeStep 'To keep TimeStep from changing
                ElseIf TransientOutFileIndex > 0 Then
                    TempObjectType = TransObjTypeEnum.TransObjTypeFluidPipeInfo
                    TempFluidComp = 0
                    TempFirstTimeStep = CInt(TimeStep) 'To keep TimeStep from changing
                    TempFluidName = "None"
                    TempUseDefaultFirstTimeStep = True
                    TransValue = MSOutputTransFile(TransientOutFileIndex).GetSingleValue(TempObjectType, PipeIndex, OutType, TempFluidComp, _
                                                  TempFirstTimeStep, TempFluidName, TempUseDefaultFirstTimeStep, FluidIR)
                    TimeStep = TempFirstTimeStep 'To keep TimeStep from changing
                Else
                    TransValue = COMMON.GetSpecialOutputFlags(3, False) 'no transient output file to load from
                End If
                PipeIndex = 0 'Not used in this case
            Else
                TransValue = 0
                ' No value is read in this case. With Index = -1 the row is mapped to the object
                ' index of the loaded scenario, so the caller reads it from PipeObj.
                If Index = -1 Then
                    PipeIndex = MSPipeOutput.CurrentScenarioObjIndex(CInt(OutputRow))
                End If
            End If
        Else 'PipeIndex <= 0, no value so give missing value
            TransValue = COMMON.GetSpecialOutputFlags(3, False)
            PipeIndex = 0
        End If
    End Sub


    ''' <summary>
    ''' TempArray is passed ByVal, but only the array reference is copied, so element writes reach
    ''' the caller. It must be dimensioned to at least EndObjIndex. That is MaxPipeIndex or
    ''' MaxJctIndex for Index = 0, or the output item count for Index = -1. An Index below -1 takes
    ''' the all-objects path, and a ParamID not listed below leaves TempArray untouched.
    ''' </summary>
    Public Sub GetFluidPipeJctOutputValues(ByVal TempArray() As Double, ByVal ObjectType As TransObjTypeEnum, _
              ByVal ParamID As Integer, ByVal FluidIndex As Integer, ByVal Index As Integer, _
              Optional ByVal TimeStep As Long = -1, Optional ByVal UseOutputFile As Boolean = False)
        Dim Counter As Long 'counts impacted pipe indexes
        Dim ObjOutputRow As Long 'actual output file index
        Dim StartObjIndex As Integer 'starting index for temparray
        Dim EndObjIndex As Integer 'ending index for the temparray
        Dim OutType As Integer 'the output id
        Dim FluidIR As Integer
        Dim MaxObjIndex As Integer
        Dim PipeJctIndex As Integer
        Dim i As Integer
        Dim FluidIndex2 As Integer
        Dim PipeJctValue As Double
        Dim UseTransFile As Boolean
        UseTransFile = UseOutputFile

        'First ensure that TimeStep is OK
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            ' In steady state, only the multi-scenario output rows (Index = -1) may read a file,
            ' at step 0. A specific object is always read from the live solution.
            If Index = -1 Then
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                'If steady state, only for steady state objects
                UseTransFile = False
                TimeStep = -1
            End If
        Else
            ' In a transient run, -1 combined with a file request means the step shown in
            ' FORMOutput. Any explicit step of 0 or more forces reading from the transient file,
            ' even if UseOutputFile was False.
            If TimeStep = -1 And UseTransFile Then TimeStep = FORMOutput.CurrentStep
            If TimeStep >= 0 Then UseTransFile = True     'check that time ok
        End If
        'Set up index
        If Index > 0 Then 'only return values for this index
            StartObjIndex = Index
            EndObjIndex = Index
        ElseIf Index = -1 Then
            'This case is only used to get output values in the pipe output file
            StartObjIndex = 1 'Note that this handles MinIndex when ObjectType=PipeInfo
            Select Case ObjectType
            Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
                EndObjIndex = MSPipeOutput.NumItems
            Case TransObjTypeEnum.TransObjTypeFluidJctInfo
                EndObjIndex = MSJctOutput.NumItems
            End Select
        Else 'Index=0 so get values for all objects of this type
            StartObjIndex = 1 'Note that this handles MinIndex when ObjectType=PipeInfo
            Select Case ObjectType
            Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
                EndObjIndex = MaxPipeIndex
            Case TransObjTypeEnum.TransObjTypeFluidJctInfo
                EndObjIndex = MaxJctIndex
            End Select
        End If
        Select Case ObjectType
        Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
            MaxObjIndex = MaxPipeIndex
        Case TransObjTypeEnum.TransObjTypeFluidJctInfo
            MaxObjIndex = MaxJctIndex
        End Select
        'Load the array
        Select Case ObjectType
        Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
            Select Case ParamID
            Case 56, 57, 123, 124, 125, 126 'Getting pipe concentrations
                ' Sized by object count rather than row count, because GetFluidPipeJctOutputVars
                ' writes at the object index while the result is stored at the row position. With
                ' Index = -1 these two differ.
                Dim TemporaryArray(MaxObjIndex) As Double 'always give all pipes, none skipped
                ' Each object is computed with a single-index call, so only that object's slot of
                ' TemporaryArray is filled.
                For Counter = StartObjIndex To EndObjIndex
                    GetFluidPipeIndexOrValueFromOutFile(Index, Counter, ParamID, FluidIndex, TimeStep, _
                                                        UseTransFile, PipeJctIndex, PipeJctValue)
                    If PipeJctIndex > 0 Then
                        GetFluidPipeJctOutputVars(ObjectType, ParamID, FluidIndex, PipeJctIndex, TemporaryArray)
                        TempArray(Counter) = TemporaryArray(PipeJctIndex)
                    Else
                        TempArray(Counter) = PipeJctValue
                    End If
                Next Counter
            End Select
        Case TransObjTypeEnum.TransObjTypeFluidJctInfo
            Select Case ParamID
            Case 31, 32 'Getting junction liquid concentration
                Dim TemporaryArray(MaxObjIndex) As Double 'always give all jcts, none skipped
                For Counter = StartObjIndex To EndObjIndex
                    GetFluidJctIndexOrValueFromOutFile(Index, Counter, ParamID, FluidIndex, TimeStep, _
                                                    UseTransFile, PipeJctIndex, PipeJctValue)
                    If PipeJctIndex > 0 Then
                        GetFluidPipeJctOutputVars(ObjectType, ParamID, FluidIndex, PipeJctIndex, TemporaryArray)
                        TempArray(Counter) = TemporaryArray(PipeJctIndex)
                    Else
                        TempArray(Counter) = PipeJctValue
                    End If
                Next Counter
            End Select
        End Select
    End Sub

    ''' <summary>
    ''' ObjIndex = 0 fills every pipe or junction; otherwise only that one slot is written. Objects
    ''' with a nonzero ModelStatus get flag 4, data not available, and flag 3 marks a value that
    ''' could not be computed.
    ''' </summary>
    Public Sub GetFluidPipeJctOutputVars(ByVal ObjectType As TransObjTypeEnum, ByVal ParamID As Integer, _
            ByVal FluidIndex As Integer, ByVal ObjIndex As Integer, ByVal TempArray() As Double)
        'assumes fluid is valid
        Dim MaxIndex As Integer
        Dim Counter As Integer
        Dim StartObjIndex As Integer
        Dim EndObjIndex As Integer
        Dim Factor As Integer
        Dim SatTemp As Double
        Dim Homogeneous As Integer
        Dim i As Integer

        'Set up index
        If ObjIndex = 0 Then 'get all objects of this type
            StartObjIndex = 1 'Note that this handles MinIndex when ObjectType=PipeInfo
            Select Case ObjectType
            Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
                EndObjIndex = MaxPipeIndex
            Case TransObjTypeEnum.TransObjTypeFluidJctInfo
                EndObjIndex = MaxJctIndex
            End Select
        Else 'get one object of this type
            StartObjIndex = ObjIndex
            EndObjIndex = ObjIndex
        End If
        Select Case ObjectType
        Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
            Select Case ParamID
            Case 56 'Pure Fluid Y value - Steady State Pipe Scalar Output
                'Only alter the values with no errors so skip those with errors
                For Counter = StartObjIndex To EndObjIndex
                    If PipeObj(Counter).ModelStatus = 0 Then
                        TempArray(Counter) = PipeObj(Counter).OutputConc(FluidIndex)
                    Else 'pipe has an error so set value to error code
                        TempArray(Counter) = COMMON.GetSpecialOutputFlags(4, False) 'data not available
                    End If
                Next Counter
            Case 57 'Mole Fraction X value - Steady State Pipe Scalar Output
                'Only alter the values with no errors so skip those with errors
                For Counter = StartObjIndex To EndObjIndex
                    If PipeObj(Counter).ModelStatus = 0 Then
                        ' MassFractionHolder and MoleFractionHolder are module-wide scratch
                        ' arrays, overwritten for every object and indexed 1 to
                        ' NumberOfPureFluids. Both must be dimensioned at least that far before
                        ' this runs.
                        For i = 1 To NumberOfPureFluids
                            MassFractionHolder(i) = PipeObj(Counter).OutputConc(i)
                        Next i
                        SwitchMixtureFraction(1, MassFractionHolder, MoleFractionHolder)
                        TempArray(Counter) = MoleFractionHolder(FluidIndex)
                    Else 'pipe has an error so set value to error code
                        TempArray(Counter) = COMMON.GetSpecialOutputFlags(4, False) 'data not available
                    End If
                Next Counter
            Case 123, 124 'Vapor and Liquid Saturation Temp Value Out - Steady State Pipe Scalar Output
                'Only alter the values with no errors so skip those with errors
                For Counter = StartObjIndex To EndObjIndex
                    If PipeObj(Counter).ModelStatus = 0 Then
                        ' ParamID - 122 maps 123 to 1 and 124 to 2. This is the same selector that
                        ' 125 and 126 produce with ParamID - 124 below. A result of zero or less
                        ' is treated as no saturation temperature.
                        TempArray(Counter) = GetSaturationTemperature(Counter, FluidIndex, ParamID - 122, SatTemp)
                        If TempArray(Counter) <= 0 Then
                            TempArray(Counter) = COMMON.GetSpecialOutputFlags(3, False) 'Data is missing
                        End If
                    Else 'pipe has an error so set value to error code
                        TempArray(Counter) = COMMON.GetSpecialOutputFlags(4, False) 'data not available
                    End If
                Next Counter
            Case 125, 126 'Vapor and Liquid Saturation Delta Temp Value Out - Steady State Pipe Scalar Output
                'Only alter the values with no errors so skip those with errors
                For Counter = StartObjIndex To EndObjIndex
                    If PipeObj(Counter).ModelStatus = 0 Then
                        TempArray(Counter) = GetSaturationTemperature(Counter, FluidIndex, ParamID - 124, SatTemp)
                        ' The value must exceed flag 0 and be positive before subtracting, so a
                        ' missing-value flag is never turned into a difference. Example: static
                        ' temperature 350 and saturation 330 give a delta of 20.
                        If TempArray(Counter) > COMMON.GetSpecialOutputFlags(0, True) And TempArray(Counter) > 0 Then
                            TempArray(Counter) = PipeObj(Counter).OutputTemperatureStatic(ParamID - 124) - TempArray(Counter)
                        Else 'Data is missing, so set the value to missing value
                            TempArray(Counter) = COMMON.GetSpecialOutputFlags(3, False)
                        End If
                    Else 'pipe has an error so set value to error code
                        TempArray(Counter) = COMMON.GetSpecialOutputFlags(4, False) 'data not available
                    End If
                Next Counter
            End Select
        Case TransObjTypeEnum.TransObjTypeFluidJctInfo
            Select Case ParamID
            Case 31 'Pure Fluid Concentration - Steady State Junction Output
                For Counter = StartObjIndex To EndObjIndex
                    If JctObj(Counter).ModelStatus = 0 Then
                        TempArray(Counter) = JctObj(Counter).OutputConc(FluidIndex)
                    Else 'jction has an error so set value to error code
                        TempArray(Counter) = COMMON.GetSpecialOutputFlags(4, False) 'data not available
                    End If
                Next Counter
            Case 32 'Mole Fraction - Steady State Junction Output
                For Counter = StartObjIndex To EndObjIndex
                    If JctObj(Counter).ModelStatus = 0 Then
                        For i = 1 To NumberOfPureFluids
                            MassFractionHolder(i) = JctObj(Counter).OutputConc(i)
                        Next i
                        SwitchMixtureFraction(1, MassFractionHolder, MoleFractionHolder)
                        TempArray(Counter) = MoleFractionHolder(FluidIndex)
                    Else 'jction has an error so set value to error code
                        TempArray(Counter) = COMMON.GetSpecialOutputFlags(4, False) 'data not available
                    End If
                Next Counter
            End Select
        End Select
    End Sub

    ''' <summary>
    ''' Returns -1 unless the database source is 2 or 3 and FluidIndex is between 1 and
    ''' NumberOfPureFluids. Callers treat any result of 0 or less as fluid not present.
    ''' </summary>
    Public Function GetPureFluidIR(ByRef FluidIndex As Integer) As Integer
        Dim TempValue As Integer 'temporary index to return
        Dim SourceIndex As Integer
        TempValue = -1 'assume fluid index bad until proven otherwise
        SourceIndex = SystemData.DatabaseSource
        Select Case SourceIndex
        Case 2, 3 'note uses vapour properties only so fluid must be a pure one
            If FluidIndex > 0 And FluidIndex <= NumberOfPureFluids Then
                TempValue = PureFluidIR(FluidIndex) 'this is PREFLUID index
            End If
        Case Else 'other option uses presentdb, any fluid valid
            TempValue = -1
        End Select
        GetPureFluidIR = TempValue
    End Function

    Private Function PumpKnownFlowHTExists() As Boolean
        Dim temppumpknownflowhtexists As Boolean

        temppumpknownflowhtexists = False

        PumpKnownFlowHTExists = temppumpknownflowhtexists

    End Function

    ''' <summary>
    ''' Status comes from the leg holding the junction's first connected pipe, so PipeIndex(1) must
    ''' be set. This code returns only 1, for a closed leg, or 0.
    ''' </summary>
    Public Function PumpIsFlowing(ByRef JctIndex As Integer) As Integer
        'checks pump status
        'if pump flowing, returns 0
        'if pump locked, returns -1
        'if closed, return 1
        Dim LegIndex As Integer
        LegIndex = PipeObj(JctObj(JctIndex).PipeIndex(1)).PipeInWhichLeg
        If SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
            'shutoff head is too low to drive flow
            PumpIsFlowing = 1
        Else
            'flow is going
            PumpIsFlowing = 0
        End If
    End Function

    ''' <summary>
    ''' Mean temperature of a stream exchanging heat with ambient, using the log-mean temperature
    ''' difference. Example: ambient 300, inlet 400 and outlet 350 give differences -50 and -100, so
    ''' LMTD = 50 / ln(0.5) = -72.13 and the result is 372.13.
    ''' </summary>
    Public Function GetLogMeanTemperature(ByRef T_In As Double, ByRef T_Out As Double, _
            ByRef T_Amb_Local As Double) As Double

        Dim DeltaT_1 As Double
        Dim DeltaT_2 As Double

        DeltaT_1 = T_Amb_Local - T_Out
        DeltaT_2 = T_Amb_Local - T_In

        ' Both differences must share a sign and be unequal. Otherwise Log gets a non-positive
        ' argument, or the formula divides by Log(1) = 0. When they are equal, inlet and outlet
        ' match, so T_In is exact. When one is zero or the signs differ, T_In is only a fallback.
        If DeltaT_1 <> 0 And DeltaT_2 <> 0 And (DeltaT_1 * DeltaT_2) > 0 And DeltaT_1 <> DeltaT_2 Then
            GetLogMeanTemperature = T_Amb_Local - (DeltaT_1 - DeltaT_2) / Log(DeltaT_1 / DeltaT_2)
        Else
            GetLogMeanTemperature = T_In
        End If

    End Function

    ''' <summary>
    ''' Checks run in the order PRV, discharge-pressure pump, controlled relief valve, so a junction
    ''' matching more than one is handled only by the first. Junctions of other types keep their
    ''' pressure.
    ''' </summary>
    Public Sub ResetControlledDischargePressureJcts()
        Dim JctPressureStatic As Single
        Dim JctIndex As Integer
        Dim PipeIndexFlowing As Integer

        For JctIndex = 1 To MaxJctIndex
            If JctIsPRV(JctIndex) Then
                'if the valves is in overrride mode, then use the override pressure, otherwise use the
                'prset value
                If JctObj(JctIndex).JControlValve.OverrideState = cvoverrideStateEnum.cvoverrideStateNormal Then
                    JctObj(JctIndex).OutputPressureStag = JctObj(JctIndex).JControlValve.PrSet
                Else
                    JctObj(JctIndex).OutputPressureStag = JctObj(JctIndex).JControlValve.OverrideControlSolver
                End If
            ElseIf JctIsControlDischargePressurePump(JctIndex) Then
                ' A submerged pump uses its first connected pipe, and any other pump uses its
                ' second, to find the static pressure passed to PumpControlPressure.
                If Not JctObj(JctIndex).JPump.SubmergedPump Then
                    PipeIndexFlowing = JctObj(JctIndex).PipeIndex(2)
                Else
                    PipeIndexFlowing = JctObj(JctIndex).PipeIndex(1)
                End If
                JctPressureStatic = DynPressureInPipe_Arrow(JctIndex, PipeIndexFlowing, _
                    PipeObj(PipeIndexFlowing).OutputFlowPipe, False, False)
                JctObj(JctIndex).OutputPressureStag = JctObj(JctIndex) _
                        .JPump.PumpControlPressure(JctPressureStatic)
            ElseIf ReliefValveType(JctIndex) = 3 Then 'controlled relief valve
                ' Relief valves with more than one open leg are left unchanged here.
                If JctObj(JctIndex).NumOpenLegsAtJct = 1 Then 'Only if Relief Valve is an endnode
                    With JctObj(JctIndex).JReliefValve
                        PipeIndexFlowing = JctObj(JctIndex).PipeIndex(1)
                        Select Case .CrackPressureType
                            Case 0 ' Crack Pressure Type = Static (0)
                                ' Static crack type: the head-to-pressure factor from HToP times
                                ' (back pressure converted to feet minus junction elevation), plus
                                ' ambient pressure at that elevation. CrackPressureType values
                                ' other than 0 and 1 leave the pressure unchanged.
                                JctObj(JctIndex).OutputPressureStag = (HToP(PipeIndexFlowing, G, True, False) * _
                                                                      (Convert_To_Feet(.BackPressureUnits) * .BackPressure - _
                                                                      JctObj(JctIndex).JctElevation(1))) _
                                                                      + GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, _
                                                                      0, 0, JctObj(JctIndex).JctElevation(1), 0)
                            Case 1 ' Crack Pressure Type = Gauge (1)
                                JctObj(JctIndex).OutputPressureStag = _
                                    ConvertPressure(.BackPressure, .BackPressureUnits, "", -1)
                        End Select
                    End With
                End If
            End If
        Next JctIndex
    End Sub

    Private Function FindKFactorSwingCheckValve(ByRef JctIndex As Integer, ByRef LossType As Integer, _
                                                 ByRef mdot As Double, ByRef PipeIndex As Integer, _
                                                 Optional ByRef PipeAreaForLoss As Single = -1) As Double
        'not implemented in Arrow
    End Function

    ''' <summary>
    ''' Runs every entry in BatchFiles in order, logs each result with AddStringToBatchErrorArray,
    ''' and finally shows the log in a dialog. A failed solve does not stop the loop; a user cancel
    ''' ends it early.
    ''' </summary>
    Friend Sub RunBatch()
        Dim BatchFileName As String
        Dim NextFile As Boolean
        Dim CurrentCursor As System.Windows.Forms.Cursor 'used to switch between cursor types
        Dim InfoForm As InfoForm
        Dim BatchError As Boolean
        Dim NewWithEventsTempForm As BatchManagerForm 'see NewWithEvents note a few lines below
        Dim TempIndex As Integer
        Dim i As Integer
        ' Errors are trapped only when ErrorTrap is set. Otherwise a runtime error propagates out
        ' of RunBatch, and the reset and report after ErrorHandler are skipped.
        If ErrorTrap Then
            On Error GoTo ErrorHandler
        End If

        BatchMode = True

        ReDim BatchErrorArray(1) 'set up dimensions for array used for batch mode error messages
        NumBatchErrorArray = 0 'initialize number of error messages to 0

        BatchFlagPrintOutput = False

        'NEWWITHEVENTS NOTE> assignment of NewWithEvents object must occur in a public or friend
        '   method of the object. We will keep this local variable to circumvent this issue.
        NewWithEventsTempForm = FormBatchManager 'see NewWithEvents note a few lines above
        BatchFlagSaveOutputFile = CommonControls.IsCheckBoxChecked(NewWithEventsTempForm.CHK_File) 'see NewWithEvents note a few lines above

        NewWithEventsTempForm = FormBatchManager 'see NewWithEvents note a few lines above
        BatchFlagSavePDFFile = CommonControls.IsCheckBoxChecked(NewWithEventsTempForm.CHK_PDFFile) 'see NewWithEvents note a few lines above

        BatchFlagExportOutput = False
        BatchFlagConvertFiles = False

        If ErrorTrap Then
            On Error GoTo ErrorHandler
        End If
        'Flag all of the scenarios that were checked for batch runs
        If BatchRunTypeSelected = BatchRunTypeEnum.SelectedScenarios Then 'Set all batchflags to false
            ' Flags are cleared first so that only the scenarios named in BatchFiles are run.
            ScenarioMgr.ClearBatchFlag()
            For i = 1 To NumberOfBatchFiles
                TempIndex = ScenarioMgr.GetScenarioIndex(BatchFiles(i))
                ScenarioMgr.Scenario(TempIndex).IncludeInBatchFile = True
            Next i
        End If

        'run thru the batch list. If the "batch file name" is really Export, set that as the
        'flag in the option menu. Otherwise, reset that flag. For all the other "files", just
        'use them for their intended purposes
        NextFile = False 'no errors encountered yet
        For i = 1 To NumberOfBatchFiles
            BatchError = False 'no error for this file yet
            If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
                'getting new file and clearing errors
                ProjectName = BatchFiles(i)
                ProjectName = Trim(ProjectName)
            Else 'scenarios
                BatchFileName = BatchFiles(i)
            End If
            'getting new file and clearing errors
            BatchErrorArrayString = BatchFiles(i)
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
            ' EXPORT and CONVERT entries are keywords rather than files. Each sets a flag that
            ' stays on for all following entries.
            If CommonStrings.ToUpperAFT(Trim(ProjectName)) = "EXPORT" Then
                'Note1: this implies that after an Export batch file in the project file list,
                'any subsequent files will be exported until another export file is found in list.
                'Note2: must know that existing exported files that are named the same as the project
                'file will be overwritten and only one exported file will be made.
                BatchFlagExportOutput = True
            ElseIf CommonStrings.ToUpperAFT(ProjectName).Trim = "CONVERT" Then 'Reload and save old file
                BatchFlagConvertFiles = True
            Else 'run it - note: just use currently set settings
                ' A blank entry is skipped but still reaches nofile, so the autovary finish step
                ' runs for it too.
                If ProjectName.Trim.Length() = 0 Then
                    GoTo nofile
                End If
                BatchMode = True 'used for error message production
                If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
                    Call OldProject()
                Else 'scenarios
                    Call FORMWorkspace.ClearLastView()
                    ScenarioMgr.CurrentPathName = BatchFileName 'point to current scenario
                    ScenarioMgr.LoadNewScenario(BatchFileName, False)
                End If
                If BatchFlagExportOutput Then 'dont print or save to file
                    OutputData.OutputToPrinter = 0
                    OutputData.OutputToFile = 0
                End If


                'set up for autovary
                If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                    ' The Do loop below repeats one solve per cycle time, from the search minimum
                    ' up to the maximum. Every other run type solves exactly once.
                    AutoVaryBatchError = False
                    For TempIndex = 1 To NumAutoVaryValves
                        Call AutoVaryValveSetup(AutoVaryValveJctIndex(TempIndex))
                        'pass check as tested already to set up first file
                    Next TempIndex
                    If AutoVaryBatchError = True Then
                        AutoVaryBatchError = False
                        NextFile = True
                        Err.Clear() 'error processed
                        GoTo nofile
                    End If
                    'run loop until either error or passed last time step
                    AutoVaryCurrentCycleTime_ms = AutoVaryValveSearchMinTime_ms
                End If

                Do
                    If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                        Call AutoVaryValveUpdate(AutoVaryCurrentCycleTime_ms)
                        'check for completion to exit loop
                        If (AutoVaryCurrentCycleTime_ms + AutoVaryValveSearchIncrTime_ms) > _
                                AutoVaryValveSearchMaxTime_ms Then
                            ' Example: minimum 0, increment 100 and maximum 250 run at 0, 100 and
                            ' 200. At 200 the next time, 300, exceeds 250, so that cycle is marked
                            ' complete and the loop ends after it.
                            AutoVaryComplete = True
                        End If
                    End If

                    If BatchFlagConvertFiles Then 'Convert only first scenario here (Convert and save old file)
                        SolverCancelFlag = False 'Needed because convert flag can be set to true, if SolverCancelFlag is also true, the SolverForm_locationChanged event will show FormMDI when the current File_3 form is loaded in.
                    ElseIf FORMMDI.ModelReady And (ProjectName <> "Untitled") Then
                        Call StartSolver() 'solve the model
                        If SolverError <> SolverErrorEnum.NO_ERRORS Then
                            NextFile = True
                            BatchError = True
                        Else
                            'save file
                            Call SaveBuildFile(0, 0, True)
                        End If
                    Else 'new default project or project file list file was blank
                        If ProjectName = "Untitled" Then
                            'Cannot save model if named "Untitled"
                            BatchErrorArrayString = "  - Model must be saved before running in Batch Mode - unable " & _
                                                    "to run model."
                            Call AddStringToBatchErrorArray(BatchErrorArrayString)
                        Else
                            BatchErrorArrayString = "  - Model could not be run because it is not defined."
                            Call AddStringToBatchErrorArray(BatchErrorArrayString)
                        End If
                        NextFile = True
                        BatchError = True
                    End If
                    ' Clearing here keeps errors already logged for this file from turning the
                    ' final summary into a failure message.
                    Err.Clear() 'clear all errors because they have been logged and processed
                    If SolverCancelFlag Then 'if the solver was canceled by the user
                        BatchErrorArrayString = "  - Cancelled"
                        Call AddStringToBatchErrorArray(BatchErrorArrayString)
                        NextFile = True
                        ' Exit For skips the remaining entries and falls through into
                        ' ErrorHandler, so cleanup and the status dialog still happen.
                        Exit For 'get out of batch runs
                    End If

                    ' For autovary the success line is written once, after the last cycle, not
                    ' once per cycle.
                    If Not BatchError And (Not BatchFlagConvertFiles) Then
                        'concatenate report for autovaryoutput if error did not occur
                        If (BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation And AutoVaryComplete) _
                        Or (BatchRunTypeSelected <> BatchRunTypeEnum.AutomaticVariation) Then
                            BatchErrorArrayString = "  - Run Completed Successfully"
                            Call AddStringToBatchErrorArray(BatchErrorArrayString)
                            If (BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList) Then
                                'File List
                                Call SaveBuildFile(0, 0, True)
                            Else
                                'Scenarios
                                COMPDATA.ScenarioMgr.ActiveScenario.UpdateCurrentScenarioSettings(True)
                            End If
                        End If
                    ElseIf BatchFlagConvertFiles Then
                        'Save Convert group here so "Run Completed Successfully" does not get read in
                        Call SaveBuildFile(0, 0, True)
                        BatchErrorArrayString = "  - Model Converted and Saved Successfully (.bak_F7 file is the old version)"
                        Call AddStringToBatchErrorArray(BatchErrorArrayString)
                    End If
                    'add a blank space
                    BatchErrorArrayString = " "
                    ' The blank separator follows the same rule and is also written after any
                    ' error, so each file's block in the log ends with one blank line.
                    If (BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation And AutoVaryComplete) _
                    Or (BatchRunTypeSelected <> BatchRunTypeEnum.AutomaticVariation) Or BatchError Then
                        AddStringToBatchErrorArray(BatchErrorArrayString)
                    End If

                    'autovary part 2 - write output file
                    If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                        'need text box here because network load etc takes some time
                        FormGlobalMesssage = New CancelForm
                        FormGlobalMesssage.ShowGenericMessage(AFTAppName, _
                                "Writing output report file. Please wait.", False)
                        FormGlobalMesssage.Show()
                        ' DoEvents lets the message window paint before the long output write
                        ' blocks the UI thread.
                        System.Windows.Forms.Application.DoEvents()
                        For TempIndex = 1 To NumAutoVaryValves
                            Call AutoVaryWriteOutput(AutoVaryValveJctIndex(TempIndex), True)
                        Next
                        'go to the next time step
                        AutoVaryCurrentCycleTime_ms = AutoVaryCurrentCycleTime_ms + _
                                                    AutoVaryValveSearchIncrTime_ms

                        FormGlobalMesssage.Close() 'Remove Save Screen
                    End If

                Loop While (AutoVaryCurrentCycleTime_ms <= AutoVaryValveSearchMaxTime_ms) _
                            And (BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation)
            End If

nofile:
            'Final check after batch runs complete for success
            If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                Call AutoVaryValveFinish()
            End If
        Next i
' Reached both when the loop ends normally and by an error jump, so the reset and the report below
' run in either case when ErrorTrap is set.
ErrorHandler:
        If ErrorTrap Then
            On Error Resume Next
        End If
        'reset:  reload old project
        If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
            ' Project-list runs would otherwise leave the last batch file loaded, so the workspace
            ' is cleared and a new project is set up.
            Call ClearModelObjects()
            Call ClearOutputWindows(False, False, False, False, False)
            Call InitializeProjectObjects()
            Call SetupNewProject()
        End If


        BatchErrorArrayString = " "
        Call AddStringToBatchErrorArray(BatchErrorArrayString)

        'Checks Solver Error message if clear then Write error message
        'in batch error message file for error free runs.
        If Err.Number = 0 And Not NextFile Then
            'Write in Batch System error file that run was completed successfully
            BatchErrorArrayString = "All batch runs completed without errors!"
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
        Else
            'Write in Batch System error file that run was completed with errors
            BatchErrorArrayString = "Errors encountered during batch runs..."
            Call AddStringToBatchErrorArray(BatchErrorArrayString)
        End If
        ' The cursor is forced to the default arrow while the modal dialog is up and restored
        ' afterwards.
        CurrentCursor = System.Windows.Forms.Cursor.Current 'save the current cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        'Release Memory and Refresh Animation System
        InfoForm = New InfoForm
        With InfoForm
            If .HelpTopic = 0 Then
                .HelpTopic = 521
            End If
            .Text = "Batch Run Status"
            .LBL_Header.Text = "Batch Run Status Messages:"
            .ShowDataWithArray(0, 0, BatchErrorArray, NumBatchErrorArray, True, True)
            ' ShowDialog blocks until the user closes the report, so the log is reset only after
            ' it has been shown.
            .ShowDialog()
        End With
        ReDim BatchErrorArray(1) 'reset the array used for batch mode error messages
        NumBatchErrorArray = 0 'Set number of error messages in array = 0
        System.Windows.Forms.Cursor.Current = CurrentCursor

        ' BatchMode must return to False, or later solves would keep producing batch-mode error
        ' messages.
        BatchMode = False

    End Sub

End Module
