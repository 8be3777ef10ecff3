Option Compare Text
#Region "Imports"
Imports System
Imports System.Math
#End Region

Partial Module SolveMod
    '////////////////////Solve Variables
#Region "Partial Members"
#End Region
#Region "Partial Subs"

#Region "Output functions"
#Region "Get Output Functions Collection:"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the trans file index from the vertical offset for a junction that has been output to the file.
    ''' </summary>
    ''' <param name="INDEX">The input value:Enter index value for message setup for the output training. Enter -1 if the routine
    ''' is being called from the set message</param>
    ''' <param name="OUTPUTROW">The input/output value: Enter the message index. Returning the junction index</param>
    ''' <param name="OUTTYPE">The input variable: Enter the output parameter index</param>
    ''' <param name="TIMESTEP">The input variable: Enter the time step to get data</param>
    ''' <param name="GETDATAFROMTRANSIENTFILE">The input variable : Enter false to load the collection the data to the collection</param>
    ''' <param name="JCTINDEX">The output variable: Returning the junction index</param>
    ''' <param name="TRANSVALUE">The output variable: Returning the transient file data value</param>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub GetJctIndexOrValueFromOutFile(ByRef INDEX As Integer, ByRef OUTPUTROW As Integer, ByRef OUTTYPE As Integer, ByRef TIMESTEP As Integer, ByRef GETDATAFROMTRANSIENTFILE As Boolean, ByRef JCTINDEX As Integer, ByRef TRANSVALUE As Double)
        Dim N As Integer, FileIndex As Integer
        If INDEX = -1 Then
            JCTINDEX = MSJctOutput.Item(OUTPUTROW)
            ' Stored output rows carry their own scenario, so the file comes from that scenario's
            ' entry in the map rather than from the current scenario.
            FileIndex = MSOutputTransFileIndex(MSJctOutput.MSOutScenIndex(OUTPUTROW))
        Else
            ' When INDEX is not -1, OUTPUTROW is used directly as the junction index.
            JCTINDEX = OUTPUTROW
        End If

        ' A junction index of zero or less yields the special output flag and a JCTINDEX of 0.
        If JCTINDEX > 0 Then
            If GETDATAFROMTRANSIENTFILE Then
                ' With INDEX of zero or more, the file is always chosen from the current scenario,
                ' replacing whatever was set above.
                If INDEX >= 0 Then
                    FileIndex = GetCurrentScenarioTransOutFileIndex()
                    ' A scenario file that is not open falls back to the primary file. FileIndex
                    ' becomes -1 only when the primary file is closed too.
                    If FileIndex > 0 Then
                        If Not MSOutputTransFile(FileIndex).FileIsOpen Then
                            FileIndex = 0
                        End If
                    End If
                    If FileIndex = 0 Then
                        If Not TransOutFile.FileIsOpen Then FileIndex = -1
                    End If
                End If
                ' FileIndex chooses the source. 0 reads the primary TransOutFile, a positive value
                ' reads that entry of MSOutputTransFile, and -1 means no open file, so the special
                ' output flag is returned instead of a value.
                If FileIndex = 0 Then
                    TRANSVALUE = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeJct, JCTINDEX, OUTTYPE, 0, TIMESTEP, "None", True, 0)
                ElseIf FileIndex > 0 Then
                    TRANSVALUE = MSOutputTransFile(FileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeJct, JCTINDEX, OUTTYPE, 0, TIMESTEP, "None", True, 0)
                Else
                    TRANSVALUE = GetSpecialOutputFlags(3, False)
                End If
                ' JCTINDEX is cleared after any file read, so callers see 0 whenever TRANSVALUE
                ' holds data taken from a file.
                JCTINDEX = 0
            Else
                TRANSVALUE = 0
                If INDEX = -1 Then
                    ' Without a file read, TRANSVALUE stays 0 and JCTINDEX becomes the row's
                    ' object index in the current scenario.
                    JCTINDEX = MSJctOutput.CurrentScenarioObjIndex(OUTPUTROW)
                    ' A text-only parameter on a row from another scenario gives -1, which marks
                    ' the row as having no object in the current scenario.
                    If JctOutputParams(OUTTYPE).TextOnlyOutput Then
                        If MSJctOutput.ScenIndex(OUTPUTROW) <> ScenarioMgr.CurrentNumber Then
                            JCTINDEX = -1
                        End If
                    End If
                End If
            End If
        Else
            TRANSVALUE = GetSpecialOutputFlags(3, False)
            JCTINDEX = 0
        End If
    End Sub


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the trans file index from the vertical offset for a junction that has been output to the primary file.
    ''' </summary>
    ''' <param name="INDEX">The input value:Enter index value for message setup for the output training. Enter -1 if the routine
    ''' is being called from the set message</param>
    ''' <param name="OUTPUTROW">The input/output value:The purpose of this is explained in the private interface section </param>
    ''' <param name="ROWPUMPINDEX">The input against index of RowInPumpIndex array:Enter the row index value</param>
    ''' <param name="OUTTYPE">The input variable: Enter the output parameter index</param>
    ''' <param name="TIMESTEP">The input variable: Enter the time step to get data</param>
    ''' <param name="GETDATAFROMTRANSIENTFILE">The input variable: Enter false to load the collection the data to the collection</param>
    ''' <param name="JCTINDEX">The output variable: Returning the junction index</param>
    ''' <param name="TRANSVALUE">The output variable: Returning the transient file data value</param>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub GetPumpSumJctIndexOrValueFromOutFile(ByRef INDEX As Integer, ByRef OUTPUTROW As Integer, ByRef ROWPUMPINDEX() As Integer, ByRef OUTTYPE As Integer, ByRef TIMESTEP As Integer, ByRef GETDATAFROMTRANSIENTFILE As Boolean, ByRef JCTINDEX As Integer, ByRef TRANSVALUE As Double)
        Dim N As Integer, PumpIndex As Integer, FileIndex As Integer
        If INDEX = -1 Then
            JCTINDEX = MSPumpSumOutput.Item(OUTPUTROW)
            ' Stored rows supply the pump position themselves, so no tag lookup is made on this
            ' path.
            PumpIndex = MSPumpSumOutput.ObjTypeIndex(OUTPUTROW)
            FileIndex = MSOutputTransFileIndex(MSPumpSumOutput.MSOutScenIndex(OUTPUTROW))
        Else
            ' When INDEX is not -1, the junction index is read from ROWPUMPINDEX at OUTPUTROW.
            JCTINDEX = ROWPUMPINDEX(OUTPUTROW)
        End If

        If JCTINDEX > 0 Then
            If GETDATAFROMTRANSIENTFILE Then
                If INDEX >= 0 Then
                    FileIndex = GetCurrentScenarioTransOutFileIndex()
                    If FileIndex > 0 Then
                        If MSOutputTransFile(FileIndex).FileIsOpen Then
                            ' The pump position is looked up by junction number in the same file
                            ' that will be read, so the index passed to GetSingleValue matches
                            ' that file.
                            PumpIndex = GetTransFileIndexFromTag(FileIndex, TransObjTypeEnum.TransObjTypePump, JctObj(JCTINDEX).Number)
                        Else
                            FileIndex = 0
                        End If
                    End If
                    If FileIndex = 0 Then
                        If TransOutFile.FileIsOpen Then
                            ' Same lookup against the primary file, which is the one read when
                            ' FileIndex is 0.
                            PumpIndex = GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePump, JctObj(JCTINDEX).Number)
                        Else
                            FileIndex = -1
                        End If
                    End If
                End If
                ' Same three-way source choice as for junctions: 0 is the primary file, a positive
                ' value is a scenario file, and -1 gives the special flag.
                If FileIndex = 0 Then
                    TRANSVALUE = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePump, PumpIndex, OUTTYPE, 0, TIMESTEP, "None", True, 0)
                ElseIf FileIndex > 0 Then
                    TRANSVALUE = MSOutputTransFile(FileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypePump, PumpIndex, OUTTYPE, 0, TIMESTEP, "None", True, 0)
                Else
                    TRANSVALUE = GetSpecialOutputFlags(3, False)
                End If
                JCTINDEX = 0
            Else
                TRANSVALUE = 0
                If INDEX = -1 Then
                    JCTINDEX = MSPumpSumOutput.CurrentScenarioObjIndex(OUTPUTROW)
                    If PumpSumOutputParams(OUTTYPE).TextOnlyOutput Then
                        If MSPumpSumOutput.ScenIndex(OUTPUTROW) <> ScenarioMgr.CurrentNumber Then
                            JCTINDEX = -1
                        End If
                    End If
                End If
            End If
        Else
            TRANSVALUE = GetSpecialOutputFlags(3, False)
            JCTINDEX = 0
        End If
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the trans file index from the vertical offset for a junction that has been output to the primary file.
    ''' </summary>
    ''' <param name="INDEX">The input value:Enter index value for message setup for the output training. Enter -1 if the routine
    ''' is being called from the set message</param>
    ''' <param name="OUTPUTROW">The input/output value:The purpose of this is explained in the private interface section </param>
    ''' <param name="ROWTANKINDEX">The input against index of RowInTankIndex array:Enter the row index value</param>
    ''' <param name="OUTTYPE">The input variable: Enter the output parameter index</param>
    ''' <param name="TIMESTEP">The input variable: Enter the time step to get data</param>
    ''' <param name="GETDATAFROMTRANSIENTFILE">The input variable: Enter false to load the collection the data to the collection</param>
    ''' <param name="JCTINDEX">The output variable: Returning the junction index</param>
    ''' <param name="TRANSVALUE">The output variable: Returning the transient file data value</param>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub GetTankSumJctIndexOrValueFromOutFile(ByRef INDEX As Integer, ByRef OUTPUTROW As Integer, ByRef ROWTANKINDEX() As Integer, ByRef OUTTYPE As Integer, ByRef TIMESTEP As Integer, ByRef GETDATAFROMTRANSIENTFILE As Boolean, ByRef JCTINDEX As Integer, ByRef TRANSVALUE As Double)
        Dim N As Integer, TankIndex As Integer, FileIndex As Integer
        If INDEX = -1 Then
            JCTINDEX = MSTankSumOutput.Item(OUTPUTROW)
            ' Stored rows supply the tank position themselves, with no tag lookup.
            TankIndex = MSTankSumOutput.ObjTypeIndex(OUTPUTROW)
            FileIndex = MSOutputTransFileIndex(MSTankSumOutput.MSOutScenIndex(OUTPUTROW))
        Else
            ' When INDEX is not -1, the junction index is read from ROWTANKINDEX at OUTPUTROW.
            JCTINDEX = ROWTANKINDEX(OUTPUTROW)
        End If

        If JCTINDEX > 0 Then
            If GETDATAFROMTRANSIENTFILE Then
                If INDEX >= 0 Then
                    FileIndex = GetCurrentScenarioTransOutFileIndex()
                    If FileIndex > 0 Then
                        If MSOutputTransFile(FileIndex).FileIsOpen Then
                            ' The tank position is looked up by junction number in the file that
                            ' will be read, so it matches that file's ordering.
                            TankIndex = GetTransFileIndexFromTag(FileIndex, TransObjTypeEnum.TransObjTypeTank, JctObj(JCTINDEX).Number)
                        Else
                            FileIndex = 0
                        End If
                    End If
                    If FileIndex = 0 Then
                        If TransOutFile.FileIsOpen Then
                            ' Same lookup against the primary file, used when FileIndex is 0.
                            TankIndex = GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypeTank, JctObj(JCTINDEX).Number)
                        Else
                            FileIndex = -1
                        End If
                    End If
                End If
                If FileIndex = 0 Then
                    TRANSVALUE = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeTank, TankIndex, OUTTYPE, 0, TIMESTEP, "None", True, 0)
                ElseIf FileIndex > 0 Then
                    TRANSVALUE = MSOutputTransFile(FileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeTank, TankIndex, OUTTYPE, 0, TIMESTEP, "None", True, 0)
                Else
                    TRANSVALUE = GetSpecialOutputFlags(3, False)
                End If
                JCTINDEX = 0
            Else
                TRANSVALUE = 0
                If INDEX = -1 Then
                    JCTINDEX = MSTankSumOutput.CurrentScenarioObjIndex(OUTPUTROW)
                    If TankSumOutputParams(OUTTYPE).TextOnlyOutput Then
                        If MSTankSumOutput.ScenIndex(OUTPUTROW) <> ScenarioMgr.CurrentNumber Then
                            JCTINDEX = -1
                        End If
                    End If
                End If
            End If
        Else
            TRANSVALUE = GetSpecialOutputFlags(3, False)
            JCTINDEX = 0
        End If
    End Sub


#End Region
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    '''  Gets pipe leg value using pipe information saved to project file before solve. If pipe index value is 
    ''' invalid ,this function returns zero
    ''' </summary>
    ''' <param name="PipeIndex">Referenced to Pipe information</param>
    ''' <returns>Returns Pipe Leg value
    ''' </returns>
    ''' ----------------------------------------------------------------------------------------------------
    Public Function GetPipeInLeg(ByRef PipeIndex As Integer) As Integer
        If ErrorTrap Then
            ' With ErrorTrap set, an invalid PipeIndex returns 0. Without it, the error reaches
            ' the caller.
            On Error Resume Next
        End If
        ' Clearing first stops an error left over from earlier code from turning a valid lookup
        ' into 0.
        Err.Clear()
        GetPipeInLeg = PipeObj(PipeIndex).PipeInWhichLeg
        If Err.Number <> 0 Then
            GetPipeInLeg = 0
        End If
    End Function
#End Region

#Region "Friend Functions"
    ''' <summary>
    ''' Gets Junction Restricted Area
    ''' </summary>
    Public Function GetJctRestrictedArea(ByRef jct As Integer) As Double
        Dim Area As Double
        Return Area
    End Function
#End Region

#End Region
End Module
