' Turns tank summary output rows into numbers for display, and finds the junction or
' transient-file value behind a valve summary row. GetTankSumOutputVars first settles whether to
' read the transient output file and at which time step, then picks the row range and loops once
' per row. For each row a helper either returns a positive junction index, meaning live solver
' data for that junction is used, or returns zero with a value already read from a file. Values
' above the GetSpecialOutputFlags(0, True) threshold are unit-converted, while anything at or
' below it is copied unchanged so special flags reach the caller intact.
' GetValveSumJctIndexOrValueFromOutFile follows the same JctIndex/TransValue contract for valve
' rows.
Option Compare Text
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Partial Friend Module SolveMod


    ''' <summary>
    ''' Resolves one valve output row. On return, JctIndex &gt; 0 means use live junction data, and
    ''' JctIndex 0 means TransValue holds a file value or flag. JctIndex -1 means neither applies
    ''' and TransValue is 0.
    ''' </summary>
    Private Sub GetValveSumJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowValveIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Integer, ByRef TransValue As Double)
        Dim j As Integer, ID As Integer, TransFileIndex As Integer

        ' Index = -1 means multi-scenario output. The junction, transient tag ID and transient
        ' file all come from the MSValveSumOutput row arrays rather than from RowValveIndex.
        If Index = -1 Then
            JctIndex = System.Math.Abs(MSValveSumOutput.ValveIndex(OutputRow))
            ID = MSValveSumOutput.ObjTypeIndex(OutputRow)
            TransFileIndex = MSOutputTransFileIndex(MSValveSumOutput.MSOutScenIndex(OutputRow))
        ElseIf RowValveIndex(OutputRow) > 0 Then
            ' A positive RowValveIndex entry gives the junction directly, and the tag number j is
            ' that junction's Number.
            JctIndex = RowValveIndex(OutputRow)
            j = JctObj(JctIndex).Number
        Else
            ' A negative entry names the junction by absolute value and negates the tag, so -7
            ' gives junction 7 with tag -Number.
            JctIndex = System.Math.Abs(RowValveIndex(OutputRow))
            j = -1 * JctObj(JctIndex).Number
        End If
        ' A zero junction index means the valve was not modeled, so it falls through to flag 3.
        If JctIndex > 0 Then
            If GetDataFromTransientFile Then
                ' For rows not taken from the multi-scenario list, the file is chosen here. The
                ' current scenario's multi-scenario file is preferred if it is open, then the main
                ' TransOutFile, otherwise -1 to report a read problem.
                If Index >= 0 Then
                    TransFileIndex = GetCurrentScenarioTransOutFileIndex()
                    If TransFileIndex > 0 Then
                        If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                            ID = GetTransFileIndexFromTag(TransFileIndex, TransObjTypeEnum.TransObjTypeValve, j)
                        Else
                            TransFileIndex = 0
                        End If
                    End If
                    If TransFileIndex = 0 Then
                        If TransOutFile.FileIsOpen Then
                            ID = GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypeValve, j)
                        Else
                            TransFileIndex = -1
                        End If
                    End If
                End If

                ' TransFileIndex 0 reads the main file, a positive value reads a multi-scenario
                ' file, and a negative value yields flag 3.
                If TransFileIndex = 0 Then
                    TransValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeValve, ID, OutType, 0, TimeStep, "None", True, 0)
                ElseIf TransFileIndex > 0 Then 'Use one of the MS transient output files
                    TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeValve, ID, OutType, 0, TimeStep, "None", True, 0)
                Else 'There has been a problem accessing the transient file, so return a special output flag
                    TransValue = COMMON.GetSpecialOutputFlags(3, False)
                End If
                ' Zeroed so the caller uses TransValue instead of reading live junction data.
                JctIndex = 0
            Else
                TransValue = 0.0#
                If Index = -1 Then
                    ' Multi-scenario rows use the object's index in the current scenario to reach
                    ' live data.
                    JctIndex = System.Math.Abs(MSValveSumOutput.CurrentScenarioObjIndex(OutputRow))
                    ' Text-only output types can only come from the live model. Rows belonging to
                    ' another scenario therefore get -1, with TransValue left at 0.
                    If COMPDATA.ValveSumOutputParams(OutType).TextOnlyOutput Then
                        If Not MSValveSumOutput.ScenIndex(OutputRow) = COMPDATA.ScenarioMgr.CurrentNumber Then
                            'It is not on the current scenario, so it can not be a text only output type
                            JctIndex = -1
                        End If
                    End If
                End If
            End If
        Else 'Flowpath was not modeled
            TransValue = COMMON.GetSpecialOutputFlags(3, False)
            JctIndex = 0
        End If
    End Sub


    ''' <summary>
    ''' Fills TempArray from StartingRow to EndingRow for one output type, and rows outside that
    ''' range are untouched. TempArray must already be dimensioned to at least EndingRow. TimeStep
    ''' is ByVal, so the adjustments below stay local.
    ''' </summary>
    Public Sub GetTankSumOutputVars(ByRef NumDataObjs As Integer, _
            ByRef RowTankIndex() As Integer, ByRef TempArray() As Double, _
            ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, _
            Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, _
            Optional ByRef UseOutputFile As Boolean = False)
        'ConvertUnits - TRUE if results are to be converted to "Units"
        'Units - Output units
        'OutType - Type of output desired
        'Index - Number of the tank who's data is to be returned (all tanks if -1)
        'TimeStep - Time step for transient output.  If omitted, the current time step
        '               is used.
        'UseOutFile - True if the solution output file is to be used.  If false,then use solution data.
        Dim j As Integer, TransValue As Double, JctIndex As Integer, StartingRow As Integer
        Dim EndingRow As Integer, Multiplier As Single, UseTransientFile As Boolean
        Dim ID As Integer
        Dim TankFluxArray() As Double

        ' Steady and waterhammer runs have one result set. For all rows the file is read at step
        ' 0, or live data is used with step -1, and a single tank always uses live data. Other
        ' transient runs default to the displayed step when reading the file, and any explicit
        ' step of 0 or more forces file reading.
        UseTransientFile = UseOutputFile
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Index = -1 Then
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                UseTransientFile = False
                TimeStep = -1
            End If
        Else
            If TimeStep = -1 And UseTransientFile Then
                TimeStep = FORMOutput.CurrentStep
            End If
            If TimeStep >= 0 Then UseTransientFile = True
        End If

        ' Index > 0 limits the loop to that row, and -1 walks every multi-scenario tank row. Any
        ' other value, including 0, walks rows 1 to NumDataObjs.
        If Index > 0 Then
            StartingRow = Index
            EndingRow = Index
        ElseIf Index = -1 Then
            StartingRow = 1
            EndingRow = MSTankSumOutput.NumItems
        Else
            StartingRow = 1
            EndingRow = NumDataObjs
        End If
        ' Multiplier is only set for the volume, mass and rate cases when converting. Pressure and
        ' temperature call their converters directly instead.
        If ConvertUnits = False Then Multiplier = 1.0#

        Select Case OutType 'Determine the type of output wanted
            Case 5 'Pressure
                For j = StartingRow To EndingRow
                    ' JctIndex > 0 selects live solver data for that junction; otherwise
                    ' TransValue already holds a file value or flag.
                    GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, TimeStep, UseTransientFile, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        TempArray(j) = JctObj(JctIndex).JTank.SurfacePressureSolver
                        If ConvertUnits Then
                            TempArray(j) = CodeBase.UNITS.ConvertPressure(CType(TempArray(j), Single), "psia", Units, -1.0) 'Convert to the output units
                        End If
                    Else
                        ' Only values above the flag threshold are converted from psia. Flags are
                        ' copied raw so that conversion cannot alter them.
                        If TransValue > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = TransValue
                            If ConvertUnits Then
                                TempArray(j) = CodeBase.UNITS.ConvertPressure(CType(TempArray(j), Single), "psia", Units, -1.0) 'Convert to the output units
                            End If
                        Else
                            TempArray(j) = TransValue
                        End If
                    End If
                Next
            Case 13 'Temperature
                For j = StartingRow To EndingRow
                    GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, TimeStep, UseTransientFile, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        TempArray(j) = JctObj(JctIndex).JTank.TemperatureSolver
                        If ConvertUnits Then
                            TempArray(j) = CodeBase.UNITS.ConvertTemperature(CType(TempArray(j), Single), "", Units) 'Convert to the output units
                        End If
                    Else
                        ' Same rule as pressure: real file values are converted and flags pass
                        ' through unchanged.
                        If TransValue > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = TransValue
                            If ConvertUnits Then
                                TempArray(j) = CodeBase.UNITS.ConvertTemperature(CType(TempArray(j), Single), "", Units) 'Convert to the output units
                            End If
                        Else
                            TempArray(j) = TransValue
                        End If
                    End If
                Next
            Case 6 'Liquid volume
                If ConvertUnits Then Multiplier = CodeBase.UNITS.Convert_From_Feet_Cubed(Units)
                For j = StartingRow To EndingRow
                    GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, TimeStep, UseTransientFile, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        ' Only TankType 2 has a liquid volume here, and other types get flag 3.
                        ' For type 2 the live branch writes nothing, leaving the caller's
                        ' TempArray(j) as it was.
                        If JctObj(JctIndex).JTank.TankType <> 2 Then
                            TempArray(j) = COMMON.GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If TransValue > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = Multiplier * TransValue
                        Else
                            TempArray(j) = TransValue
                        End If
                    End If
                Next
            Case 14 'Gas mass in the tank
                If ConvertUnits Then Multiplier = CodeBase.UNITS.Convert_From_lbm(Units)
                For j = StartingRow To EndingRow
                    GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, TimeStep, UseTransientFile, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        ' TankType 0 gets flag 3. For other types the live branch keeps the
                        ' caller's TempArray(j).
                        If JctObj(JctIndex).JTank.TankType = 0 Then
                            TempArray(j) = COMMON.GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If TransValue > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = Multiplier * TransValue
                        Else
                            TempArray(j) = TransValue
                        End If
                    End If
                Next
            Case 10 'Tank flow rate
                If ConvertUnits Then Multiplier = CodeBase.UNITS.Convert_from_lbm_s(Units)
                For j = StartingRow To EndingRow
                    GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, TimeStep, UseTransientFile, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        ' With an external or SQL Server database and concentration balance on,
                        ' concentrations are set before FlowImbalance is evaluated. They come from
                        ' PipeIndex(1), the first pipe, when the junction has exactly one pipe,
                        ' and from the junction itself otherwise.
                        ID = JctObj(JctIndex).PipeIndex(1)
                        If (SystemData.DatabaseSource = DBRead.dbExternal Or SystemData.DatabaseSource = DBRead.dbSQLServer) And SolutionData.ConcentrationBalance Then
                            If JctObj(JctIndex).NumberOfPipes = 1 Then
                                Chempak.AFTSetConcentrations(NumberOfPureFluids, ID, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                            Else
                                Chempak.AFTSetConcentrations(NumberOfPureFluids, JctIndex, objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)
                            End If
                        End If
                        ' The imbalance is negated, so an imbalance of 2.0 with Multiplier 1 is
                        ' reported as -2.0.
                        TempArray(j) = -Multiplier * FlowImbalance(JctIndex, 1, False)
                    Else
                        If TransValue > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = Multiplier * TransValue
                        Else
                            TempArray(j) = TransValue
                        End If
                    End If
                Next
            Case 12 'Inventory change rate
                If ConvertUnits Then Multiplier = CodeBase.UNITS.Convert_From_lbm(Units)
                ' For live XTS transient data past the first step, a flux array indexed by
                ' junction index is built once before the loop, using junction output type 55.
                If UseTransientFile = False And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                    'Test to see if this is the BEGIN point.
                    If Not TimeStep = 0 Then
                        If Index >= 0 Then 'Not All Tanks, need to get a flux array
                            ReDim TankFluxArray(MaxJctIndex)
                            GetJctOutputVars(TankFluxArray, 55, "", Index, False, -1, False, 3)
                        End If
                    End If
                End If
                For j = StartingRow To EndingRow
                    GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, TimeStep, UseTransientFile, JctIndex, TransValue)
                    ' Steady runs report flag 3 and step 0 reports 0.0. Both are checked before
                    ' any junction or file value.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(j) = COMMON.GetSpecialOutputFlags(3, False) '"ND"
                    ElseIf TimeStep = 0 Then
                        TempArray(j) = 0.0#
                    ElseIf JctIndex > 0 Then
                        ' The test reads the caller's existing TempArray(j), so a flag already
                        ' stored there is kept rather than replaced by the flux.
                        If TempArray(j) > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = Multiplier * TankFluxArray(JctIndex)
                        End If
                    Else
                        If TransValue > COMMON.GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = Multiplier * TransValue
                        Else
                            TempArray(j) = TransValue
                        End If
                    End If
                Next
            Case Else
                ' Unsupported output types fill every row in range with flag 3.
                For j = StartingRow To EndingRow
                    TempArray(j) = COMMON.GetSpecialOutputFlags(3, False)
                Next
        End Select
    End Sub

End Module
