' Gathers pipe and optimized-pipe output values for reports, reading them from the current solver
' transient file (TransOutFile), from one of the per-scenario transient files in MSOutputTransFile
' (indexed 1 to MSOutputNumScenarios), from archived text records, or from the in-memory PipeObj
' array. GetPipeOptOutputVars is the entry point: it picks a row range from Index, works out a
' unit conversion factor for the requested output type, and calls
' GetOptPipeIndexOrValueFromOutFile for each row. That helper answers through its ByRef arguments:
' a positive PipeIndex tells the caller to read the pipe object, while PipeIndex 0 means
' TransValue (or ArchiveStringValue) already holds the answer. Values that cannot be produced are
' filled with the flag from GetSpecialOutputFlags. Option Compare Text makes the module's string
' comparisons case-insensitive.
Option Compare Text

Partial Module SolveMod

#Region "Private Members (SolveMod)"
    'stores MSOutPipe data for quick reference
    'stores MSOptOutPipe data for quick reference

#End Region

    ''' <summary>
    ''' Scans the scenario transient files in order and returns the first slot whose file belongs to
    ''' the current scenario. It returns 0 when nothing matches or when MSOutputNumScenarios is 0,
    ''' and callers read 0 as "use TransOutFile". Example: if slots 1 to 3 hold scenarios 4, 7 and 7
    ''' and the current scenario is 7, the result is 2.
    ''' </summary>
    Public Function GetCurrentScenarioTransOutFileIndex() As Integer
        Dim FileIndex As Integer = 0

        For i As Integer = 1 To MSOutputNumScenarios
            If MSOutputTransFile(i).ScenarioIndexForFile = ScenarioMgr.CurrentNumber Then
                FileIndex = i
                Exit For
            End If
        Next

        Return FileIndex
    End Function

    'This function is one we can use to get different outputs from the
    'Transient Output file.
    Public Function GetSpecificDataFromTransFile(ByRef ScenarioIndex As Integer, _
                                                 ByRef ObjectType As TransObjTypeEnum, _
                                                 ByRef ObjTag As Integer, _
                                                 ByRef ParameterID As Integer, _
                                                 Optional ByRef Time As Single = 0, _
                                                 Optional ByRef TimeStep As Integer = 0) As Single
        ' Reads one value for an object found by tag in a given scenario's transient file. An open
        ' file already held in MSOutputTransFile is reused; otherwise a temporary CTransientOutput
        ' is opened for this call and closed before returning. Errnum set to 1 records that the
        ' file could not be opened.
        Dim Errnum As Integer = 0
        Dim ObjIndex As Integer
        Dim retval As Single
        Dim TransFile As CTransientOutput = Nothing

        'Check to see if the fileindex, objecttype, and paramtype have already been cached
        Dim iFileIndex As Integer = 0

        ' Matches against MSOutputScenarioIndex, not the ScenarioIndexForFile property used by
        ' GetCurrentScenarioTransOutFileIndex. Both lookups yield a slot in the same
        ' MSOutputTransFile array.
        For i As Integer = 1 To MSOutputNumScenarios
            If MSOutputScenarioIndex(i) = ScenarioIndex Then
                iFileIndex = i
                Exit For
            End If
        Next

        ' A slot that is listed but whose file is closed is dropped back to 0, so the code opens a
        ' fresh file instead of reading a closed one.
        If iFileIndex > 0 Then
            'use this file index (as a shortcut)
            If MSOutputTransFile(iFileIndex).FileIsOpen Then
                TransFile = MSOutputTransFile(iFileIndex)
            Else
                iFileIndex = 0 'set to 0 so we read in the info like usual.
            End If
        End If

        If iFileIndex = 0 Then
            ' The temporary file is opened for ScenarioIndex only; the cached array is not
            ' modified.
            TransFile = New CTransientOutput
            TransFile.OpenFile(False, ScenarioIndex, True)

            If TransFile.FileIsOpen Then
                ' OK so far.
            Else
                Errnum = 1
            End If
        End If

        If Errnum = 0 Then
            ' The tag is converted to the file's own object index, so the same ObjTag can resolve
            ' to different indexes in different scenario files.
            ObjIndex = TransFile.GetObjIndexFromTag(ObjectType, ObjTag)

            If ObjIndex > 0 Then

                ' Time and TimeStep are passed through unchanged, and both default to 0 when the
                ' caller omits them.
                retval = TransFile.GetSingleValue(ObjectType, ObjIndex, ParameterID, Time, TimeStep, "None", True, 0)
            Else
                'pipe doesn't exist so we use the default value
                retval = GetSpecialOutputFlags(6, False)
            End If
        Else
            ' Failing to open the file gives the same flag value as a missing object, so a caller
            ' cannot tell the two cases apart from the result alone.
            retval = GetSpecialOutputFlags(6, False)
        End If

        ' Only a file opened by this call is closed; a cached file (iFileIndex > 0) stays open for
        ' later calls. When Errnum is 1 the file never opened, so no close is attempted.
        If Errnum = 0 And iFileIndex = 0 Then
            TransFile.CloseFile(False)
        End If
        ' Clearing the local reference does not close a cached file; MSOutputTransFile still holds
        ' it.
        TransFile = Nothing

        Return retval
    End Function

    ''' <summary>
    ''' Chooses the source from TransFileIndex: 0 is the current solver file TransOutFile, and 1 to
    ''' MSOutputNumScenarios selects an element of MSOutputTransFile. A TimeStep of -1 asks for the
    ''' maximum or minimum over the run, as chosen by MinMaxFlag, instead of a single step.
    ''' </summary>
    Public Function GetValueFromTransFile(ByRef TransFileIndex As Integer, _
                                          ByRef ObjectType As TransObjTypeEnum, _
                                          ByRef ObjIndex As Integer, _
                                          ByRef ParamType As Integer, _
                                          ByRef TimeStep As Integer, _
                                          Optional ByRef MinMaxFlag As MaxMinEnum = MaxMinEnum.MinFlag) As Single

        ' Any other TransFileIndex (negative or above MSOutputNumScenarios) matches no branch, so
        ' the Single default of 0 is returned.
        Dim retval As Single

        If TransFileIndex = 0 Then
            'current scenario solver output file
            If TimeStep = -1 Then
                ' The same fixed argument list is used for both file sources, so the two branches
                ' differ only in which file object is queried.
                retval = TransOutFile.GetMaxMinValue(ObjectType, ObjIndex, ParamType, MinMaxFlag, True, 0, -1, -1, -1, "None", True)
            Else
                retval = TransOutFile.GetSingleValue(ObjectType, ObjIndex, ParamType, 0, TimeStep, "None", True, 0)
            End If
        ElseIf TransFileIndex > 0 And TransFileIndex <= MSOutputNumScenarios Then
            'one of the elements in the scenario array
            If TimeStep = -1 Then
                retval = MSOutputTransFile(TransFileIndex).GetMaxMinValue(ObjectType, ObjIndex, ParamType, MinMaxFlag, True, 0, -1, -1, -1, "None", True)
            Else
                retval = MSOutputTransFile(TransFileIndex).GetSingleValue(ObjectType, ObjIndex, ParamType, 0, TimeStep, "None", True, 0)
            End If
        End If

        Return retval

    End Function

#Region "PipeOutput"

    ''' <summary>
    ''' Returns either a pipe index or a transient value for one output row. When Index is -1 the
    ''' row refers to the multi-scenario list MSPipeOutput; otherwise OutputRow is itself the pipe
    ''' index. On return, PipeIndex &gt; 0 means the caller should read PipeObj, 0 means TransValue
    ''' holds the value, and -1 is set for text-only outputs from another scenario.
    ''' </summary>
    Private Sub GetPipeIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef OutType As Integer, _
                                                    ByRef TimeStep As Integer, _
                                                    ByRef GetDataFromTransientFile As Boolean, _
                                                    ByRef PipeIndex As Integer, ByRef TransValue As Double)

        ' Left at 0 unless the row is multi-scenario or the single-scenario file search below sets
        ' it. The dispatch reads 0 as TransOutFile, > 0 as a slot in MSOutputTransFile, and < 0 as
        ' no readable file.
        Dim TransFileIndex As Integer

        If Index = -1 Then
            PipeIndex = MSPipeOutput(OutputRow)
            ' A multi-scenario row carries its own scenario, which is mapped to that scenario's
            ' transient file slot, so no file search is done for it.
            TransFileIndex = MSOutputTransFileIndex(MSPipeOutput.MSOutScenIndex(OutputRow))
        Else
            PipeIndex = OutputRow
        End If
        If PipeIndex > 0 Then

            If GetDataFromTransientFile Then
                ' For single-scenario calls the file is searched in order: the current scenario's
                ' cached file if it is open, then TransOutFile if it is open, and otherwise -1.
                If Index >= 0 Then
                    TransFileIndex = GetCurrentScenarioTransOutFileIndex()
                    If TransFileIndex > 0 Then
                        If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                        Else
                            TransFileIndex = 0
                        End If
                    End If

                    ' Reached both when no cached file matched and when the matching cached file
                    ' was closed.
                    If TransFileIndex = 0 Then
                        If TransOutFile.FileIsOpen Then
                        Else
                            TransFileIndex = -1
                        End If
                    End If
                End If

                ' Dispatches on the file choice. -1 yields the flag value, so a closed file gives
                ' the same result as a missing pipe.
                If TransFileIndex = 0 Then
                    TransValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                ElseIf TransFileIndex > 0 Then
                    TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                Else
                    TransValue = GetSpecialOutputFlags(3, False)
                End If
                ' Zeroing PipeIndex tells the caller to use TransValue rather than the pipe
                ' object, even though the pipe exists.
                PipeIndex = 0
            Else
                ' TransValue is zeroed so the caller never sees a stale value from an earlier row
                ' when it reads the pipe object instead.
                TransValue = 0
                ' Stored row entries refer to the pipe in its own scenario. The object must be
                ' found again in the currently loaded scenario before PipeObj can be indexed.
                If Index = -1 Then
                    'Need to redefine the PipeIndex using the pipe number.
                    PipeIndex = MSPipeOutput.CurrentScenarioObjIndex(OutputRow)

                    ' Only text-only outputs are restricted: a row from another scenario gets -1
                    ' so that its text is not taken from a same-numbered pipe in the current
                    ' scenario.
                    If PipeOutputParams(OutType).TextOnlyOutput Then
                        If MSPipeOutput.ScenIndex(OutputRow) <> ScenarioMgr.CurrentNumber Then
                            'Then Never redefine the pipeindex!
                            'Befoe spatial and scenarios go set the pipeindex to a flag and some have a textonly output

                            PipeIndex = -1

                        End If
                    End If
                End If
            End If
        Else
            'Pipe doesn't exist so we use the default value
            TransValue = GetSpecialOutputFlags(3, False)
            ' Both outputs are set, so the caller falls through to the TransValue path and
            ' receives the flag value.
            PipeIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Optimized-pipe version of the row lookup, adding an archive-text path. The transient record
    ''' index (ArchivePipeIndex) is looked up separately from the scenario pipe index. For
    ''' multi-scenario rows (Index -1) it comes from MSOptPipeOutput.ObjTypeIndex; for other rows it
    ''' is found by tag from the pipe's Number, and the pipe index is RowOptPipeIndex(OutputRow).
    ''' </summary>
    Private Sub GetOptPipeIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, _
                                            ByRef RowOptPipeIndex() As Integer, ByRef OutType As Integer, _
                                            ByRef TimeStep As Integer, _
                                            ByRef GetDataFromTransientFile As Boolean, _
                                            ByRef UseArchiveStringData As Boolean, _
                                            ByRef PipeIndex As Integer, _
                                            ByRef TransValue As Double, _
                                            ByRef ArchiveStringValue As String)

        Dim RecString As String
        Dim ArchivePipeID As Integer 'The ID of the pipe we want to get the archive data for
        Dim ArchivePipeIndex As Integer
        Dim ArchiveScenIndex As Integer
        Dim RecIndex As Integer

        Dim iTmp As Integer
        Dim TransFileIndex As Integer

        If Index = -1 Then
            PipeIndex = MSOptPipeOutput(OutputRow)
            ArchivePipeIndex = MSOptPipeOutput.ObjTypeIndex(OutputRow)
            ' The file slot comes from the row's own scenario, just as in the plain pipe lookup.
            TransFileIndex = MSOutputTransFileIndex(MSOptPipeOutput.MSOutScenIndex(OutputRow))

        Else
            PipeIndex = RowOptPipeIndex(OutputRow)
        End If

        If PipeIndex > 0 Then
            If GetDataFromTransientFile Then
                'Need to find the pipe index in the transient record with the Optimized pipe index.
                'This may different from the scenario pipe index since pipes can be combined during the
                'optimization process.

                If Index >= 0 Then
                    ' File selection follows the same order as GetPipeIndexOrValueFromOutFile, but
                    ' each chosen file is also asked for the record index of this pipe number
                    ' among optimized-pipe records.
                    TransFileIndex = GetCurrentScenarioTransOutFileIndex()
                    If TransFileIndex > 0 Then
                        If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                            iTmp = GetTransFileIndexFromTag(TransFileIndex, TransObjTypeEnum.TransObjTypeOptPipe, PipeObj(PipeIndex).Number)
                            ArchivePipeIndex = iTmp
                        Else
                            TransFileIndex = 0
                        End If

                    End If

                    If TransFileIndex = 0 Then
                        If TransOutFile.FileIsOpen Then
                            ' File index 0 is passed here to mean TransOutFile, matching the 0
                            ' convention used in the dispatch below.
                            iTmp = GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypeOptPipe, PipeObj(PipeIndex).Number)
                            ArchivePipeIndex = iTmp
                        Else
                            TransFileIndex = -1
                        End If
                    End If
                End If

                ' The read uses ArchivePipeIndex, the optimized-pipe record index, not PipeIndex.
                If TransFileIndex = 0 Then
                    TransValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeOptPipe, ArchivePipeIndex, OutType, 0, TimeStep, "None", True, 0)
                ElseIf TransFileIndex > 0 Then
                    TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeOptPipe, ArchivePipeIndex, OutType, 0, TimeStep, "None", True, 0)
                Else
                    TransValue = GetSpecialOutputFlags(3, False)
                End If
                ' As in the plain lookup, 0 tells the caller to use TransValue.
                PipeIndex = 0
            ElseIf UseArchiveStringData Then
                'Instead of using UseDiskData and opening a
                'new archive file, read the archive data in the OutputStringData
                'object.  This is done now for currently open archives when computing/doveraging
                TransValue = 0.0
                ' The pipe number is the tag used to find the archived line, so the lookup does
                ' not depend on the pipe's array position.
                ArchivePipeID = PipeObj(PipeIndex).Number
                If Index = -1 Then
                    'Optimization Multiscenario Data
                    ArchiveScenIndex = MSOptPipeOutput.ScenIndex(OutputRow)
                Else
                    ' Single-scenario calls always read the archive of the currently loaded
                    ' scenario.
                    ArchiveScenIndex = ScenarioMgr.CurrentNumber
                End If

                ' RecString and RecIndex are returned ByRef. The code parses RecString only when
                ' RecIndex comes back 0.
                ScenarioMgr.Scenario(ArchiveScenIndex).GetArchiveLineForTag(objtypesEnum.objtypePipeOptOutput, _
                    1, ArchivePipeID, RecString, RecIndex)

                ' The parser reuses RecIndex. If it returns 0, PipeIndex is cleared and the caller
                ' takes ArchiveStringValue; otherwise PipeIndex stays positive and the caller
                ' reads the pipe object.
                If RecIndex = 0 Then
                    'Parse the line read in based on the opt outParam type
                    PipeObj(PipeIndex).GetOptArchiveOutputValue(RecString, OutType, ArchiveStringValue, RecIndex)
                    If RecIndex = 0 Then PipeIndex = 0
                Else
                    ' The NA text is returned, but PipeIndex stays positive, so the numeric caller
                    ' still reads PipeObj for this row.
                    ArchiveStringValue = GetSpecialOutputTextNA()
                End If
            Else
                ' In-memory path: the caller will read PipeObj, and TransValue is zeroed so no
                ' earlier value carries over.
                TransValue = 0
                If Index = -1 Then
                    'Need to redefine the PipeIndex using the pipe number.
                    PipeIndex = MSOptPipeOutput.CurrentScenarioObjIndex(OutputRow)

                    ' Uses the same rule as the plain pipe lookup, checked against the optimized
                    ' output parameter table.
                    If PipeOptOutputParams(OutType).TextOnlyOutput Then
                        If MSOptPipeOutput.ScenIndex(OutputRow) <> ScenarioMgr.CurrentNumber Then
                            'Then Never redefine the pipeindex!
                            'Before spatial and scenarios go set the pipeindex to a flag and some have a textonly output
                            PipeIndex = -1
                        End If
                    End If
                End If
            End If
        Else
            'Pipe doesn't exist so we use the default value
            TransValue = GetSpecialOutputFlags(3, False)
            PipeIndex = 0
            ' The numeric flag and the NA text are both set so that numeric and text callers each
            ' get a placeholder.
            ArchiveStringValue = GetSpecialOutputTextNA()
        End If

    End Sub


    ''' <summary>
    ''' New function to get opt data from output.  Will be common for all computing
    ''' </summary>
    ''' <param name="NumDataObjs">Number of pipe objects</param>
    ''' <param name="RowOptPipeIndex">array of pipe indexes used</param>
    ''' <param name="TempArray">Array to store data</param>
    ''' <param name="OutType">Output parameter enumeration</param>
    ''' <param name="Units">Units of data</param>
    ''' <param name="Index">Set to a 0 for single pipe</param>
    ''' <param name="ConvertUnits">True if show convert data to SI units</param>
    ''' <param name="UseOutputFile">true if use transient file (has pipe in series)</param>
    ''' <remarks>Moved all optimization output retrieval from indivadual compute functions to here to simplify things</remarks>
    Public Sub GetPipeOptOutputVars(ByRef NumDataObjs As Integer, _
                                ByRef RowOptPipeIndex() As Integer, _
                                ByRef TempArray() As Double, _
                                ByRef OutType As Integer, _
                                ByRef Units As String, _
                                ByRef Index As Integer, _
                                Optional ByRef ConvertUnits As Boolean = True, Optional ByRef UseOutputFile As Boolean = False)

        ' When GSC input data is in use the method returns before touching TempArray, so the
        ' caller's array keeps whatever it held.
        If OptimizationUse = OptimizationUseEnum.OptimizationUseGSC Then
            'GSC input data used so we do not populate from optimization output
            Return
        End If

        Dim UseArchiveStringData As Boolean
        ' Every Case below writes TempArray(Row) for each row in StartRow to EndRow, so TempArray
        ' must be dimensioned at least to EndRow.
        Dim Row As Long, StartRow As Integer, EndRow As Integer
        Dim ConversionFactor As Single, PipeIndex As Integer, TransValue As Double

        ' The row range comes from Index: a positive Index selects that single row, -1 selects
        ' every MSOptPipeOutput row, and 0 or any other negative value selects rows 1 to
        ' NumDataObjs. Example: Index 5 fills only TempArray(5).
        If Index > 0 Then
            StartRow = Index
            EndRow = Index
        ElseIf Index = -1 Then
            StartRow = 1
            EndRow = MSOptPipeOutput.NumItems
        Else
            StartRow = 1
            EndRow = NumDataObjs
        End If

        ' Without conversion the factor stays 1; with conversion each Case below sets it from the
        ' requested units. The Case Else branch never uses it.
        If Not ConvertUnits Then ConversionFactor = 1

        ' Receives archive text from the row lookup; only numeric values are written to TempArray
        ' here.
        Dim OptionalString As String

        Select Case OutType
            Case OutParamTypeEnum.paramOptPipeDiameter
                If ConvertUnits Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If

                For Row = StartRow To EndRow
                    ' Solver diameters exist only when optimization reached the diameter level;
                    ' below that level every row gets the flag.
                    If OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                        ' TimeStep 0 is passed for every row, so transient reads here always come
                        ' from the first stored step.
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                ' The solver inside diameter is reported only for discrete or
                                ' dependent cylindrical pipes; other geometries get the flag.
                                If .IsPipeDiscreteOrDependent And .Geometry = eGeometry.eCylinder Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolver)
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            'NOTE: TransValue is already in feet, so no conversion is necessary here
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            ' For area the conversion factor is chosen per row, because rectangular non-cylinder
            ' pipes store their area in their own units.
            Case OutParamTypeEnum.paramOptPipeArea
                For Row = StartRow To EndRow
                    GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                    If PipeIndex > 0 Then
                        If PipeObj(PipeIndex).Geometry = eGeometry.eNonCylinderRectangle Then
                            If ConvertUnits Then
                                ' The ratio turns the pipe's stored units into the requested
                                ' units. Example: if both convert from square feet by 144, the
                                ' factor is 1 and the stored value is copied.
                                ConversionFactor = Convert_From_Feet_Squared(Units) / Convert_From_Feet_Squared(PipeObj(PipeIndex).NonCylinderDimension1Units)
                            End If
                            TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).NonCylinderDimension1
                        ElseIf PipeObj(PipeIndex).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                            ' An empty Units string falls back to the first preferred unit in
                            ' ParameterData.
                            If Len(Units) > 0 Then
                                If ConvertUnits Then
                                    ConversionFactor = Convert_From_Feet_Squared(Units)
                                End If
                            Else
                                If ConvertUnits Then
                                    ConversionFactor = Convert_From_Feet_Squared(ParameterData.PreferredUnits(1))
                                End If
                            End If

                            ' Area is taken at the reduced solver size, while the diameter cases
                            ' use the plain solver size.
                            TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced)
                        Else
                            TempArray(Row) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        ' Transient values get the same unit selection as the in-memory branch
                        ' before the flag check below.
                        If Len(Units) > 0 Then
                            If ConvertUnits Then
                                ConversionFactor = Convert_From_Feet_Squared(Units)
                            End If
                        Else
                            If ConvertUnits Then
                                ConversionFactor = Convert_From_Feet_Squared(ParameterData.PreferredUnits(1))
                            End If
                        End If
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(Row) = ConversionFactor * TransValue
                        Else
                            TempArray(Row) = TransValue
                        End If
                    End If
                Next

            ' The duct cases mirror the diameter case, but apply only to rectangular ducts and
            ' read width or height instead of inside diameter.
            Case OutParamTypeEnum.paramOptPipeDuctWidth
                If ConvertUnits Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For Row = StartRow To EndRow
                    If OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                If .IsPipeDiscreteOrDependent And .Geometry = eGeometry.eDuctRectangle Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).DuctWidthFeet(diaChangeEnum.diaSolver)
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            'NOTE: TransValue is already in feet, so no conversion is necessary here
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            Case OutParamTypeEnum.paramOptPipeDuctHeight
                If ConvertUnits Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For Row = StartRow To EndRow
                    If OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                If .IsPipeDiscreteOrDependent And .Geometry = eGeometry.eDuctRectangle Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).DuctHeightFeet(diaChangeEnum.diaSolver)
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            'NOTE: TransValue is already in feet, so no conversion is necessary here
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            ' Reports the continuous (pre-discrete) diameter, under the same geometry and level
            ' checks as the discrete diameter.
            Case OutParamTypeEnum.paramOptPipeContinuousDia
                If ConvertUnits Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For Row = StartRow To EndRow
                    If OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                If .IsPipeDiscreteOrDependent And .Geometry = eGeometry.eCylinder Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).ContinuousDiaFt
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            'NOTE: TransValue is already in feet, so no conversion is necessary here
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            ' Continuous duct width follows the same pattern as the continuous diameter, for
            ' rectangular ducts only.
            Case OutParamTypeEnum.paramOptPipeContinuousDuctWidth
                If ConvertUnits Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For Row = StartRow To EndRow
                    If OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                If .IsPipeDiscreteOrDependent And .Geometry = eGeometry.eDuctRectangle Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).ContinuousWidthFt
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            'NOTE: TransValue is already in feet, so no conversion is necessary here
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            ' Continuous duct height follows the same pattern, for rectangular ducts only.
            Case OutParamTypeEnum.paramOptPipeContinuousDuctHeight
                If ConvertUnits Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For Row = StartRow To EndRow
                    If OptimizationData.OptimizeLevel >= OptimizeEnum.optLevelDiameters Then
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                If .IsPipeDiscreteOrDependent And .Geometry = eGeometry.eDuctRectangle Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).ContinuousHeightFt
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            'NOTE: TransValue is already in feet, so no conversion is necessary here
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            Case OutParamTypeEnum.paramOptPipeCost
                ' The factor starts at 1 here, so cost keeps a factor of 1 for objective
                ' categories other than the two handled below, even when ConvertUnits is True.
                ConversionFactor = 1.0#
                If OptimizationData.ObjectiveCategory = optobjCategoryEnum.optobjCatEngineering Then
                    If ConvertUnits Then
                        ConversionFactor = GetEngUnitConversionFactor(OptimizationData.ObjectiveCostType(1), Units)
                    End If
                ElseIf OptimizationData.ObjectiveCategory = optobjCategoryEnum.optobjCatMonetary Then
                    ' In the monetary case, units outside the AutoDetectCount family are replaced
                    ' by the preferred units. Because Units is ByRef, the caller sees the
                    ' replacement and can label the values correctly.
                    If Not IsUnitsInFamily(AutoDetectCount, Units) Then
                        If ConvertUnits Then
                            ConversionFactor = Convert_From_USDollars(ParameterData.PreferredUnits(AutoDetectCount))
                        End If
                        Units = ParameterData.PreferredUnits(AutoDetectCount)
                    Else
                        If ConvertUnits Then
                            ConversionFactor = Convert_From_USDollars(Units)
                        End If
                    End If
                End If
                For Row = StartRow To EndRow
                    ' Cost needs only some optimization (any level above 0), a lower bar than the
                    ' diameter-level check used by the dimension outputs.
                    If OptimizationData.OptimizeLevel > 0 Then
                        GetOptPipeIndexOrValueFromOutFile(Index, Row, RowOptPipeIndex, OutType, 0, UseOutputFile, UseArchiveStringData, PipeIndex, TransValue, OptionalString)
                        If PipeIndex > 0 Then
                            With PipeObj(PipeIndex)
                                ' Cost is reported only for pipes whose optimization flag is at or
                                ' above eCYL_USER_CURVE; other pipes get the flag.
                                If .OptimizeFlag >= eOptDecision.eCYL_USER_CURVE Then
                                    TempArray(Row) = ConversionFactor * PipeObj(PipeIndex).SolverCost
                                Else
                                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If TransValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(Row) = ConversionFactor * TransValue
                            Else
                                TempArray(Row) = TransValue
                            End If
                        End If
                    Else
                        TempArray(Row) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            ' Any output type not handled above fills every row in the range with the flag, so no
            ' row is left unset.
            Case Else
                For Row = StartRow To EndRow
                    TempArray(Row) = GetSpecialOutputFlags(3, False)
                Next
        End Select

    End Sub

#End Region

End Module
