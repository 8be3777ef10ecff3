' Fills TempArray with one chosen quantity for the rows of the valve summary output: mass flow,
' pressure drops, inlet or outlet stagnation pressure, Cv, Kv, loss factor, percent open, areas,
' diameters, cumulative volume or mass, FP, FR or ReV. It first decides whether values come from
' the live solver objects or from a stored output time step. It then picks the row range from
' Index. A Select Case on OutType runs one loop per quantity. Each row is resolved by
' GetValveSumJctIndexOrValueFromOutFile into either a live junction, read through JctObj and
' PipeObj, or a value already taken from the file; rows with no usable value receive a
' GetSpecialOutputFlags marker.
Option Compare Text

Partial Module SolveMod
    ''' <summary>
    ''' Callers must size TempArray and RowValveIndex so that every position from StartNum to
    ''' StopNum exists, because the loops read RowValveIndex(i) and write TempArray(i) with no
    ''' bounds checks. TimeStep is ByVal, so the adjustments made at the top never reach the caller,
    ''' and UseOutputFile is copied before anything changes it. Among its own parameters this
    ''' routine assigns only TempArray elements. For a single row (Index &gt; 0) only
    ''' TempArray(Index) changes, and every other element keeps what the caller left there.
    ''' </summary>
    Public Sub GetValveSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowValveIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByRef UseOutputFile As Boolean = False)
        'NumDataObjs is the number of control valve ports
        'This subroutine assumes CV NumDataObjs is set before entrance to this procedure
        'TempArray() returns values
        ' Index is not allowed to be 0
        ' Index=-1 means return the array with each element corresponding to a MSCVArrayIndex value
        ' Index>0 means only return the value for the present object
        ' TimeStep is the time step in the output file to extract data.  =0 is Initial Conditions.  =-1 means present step
        'Note:  Subroutine assumes
        ' Index(1) values for the three-way valves are negative for port -> pipe 1, positive for port -> pipe 2
        ' Index(1) values for the three-way valves are negative for pipe 1-> port, positive for pipe 2->port

        Dim Length As Double
        ' Unit multiplier for the selected output type, set once before that type's loop. Every
        ' call that fetches a conversion factor is guarded by ConvertUnits, so when ConvertUnits
        ' is False the factor stays at the 1.0 assigned below, and the Davg branch sets 1.0
        ' itself.
        Dim TempFactor As Single
        Dim TempFloat1 As Single
        Dim TempFloat2 As Single
        Dim TempFloat3 As Single
        Dim D2Factor As Single
        Dim QFactor As Single
        Dim MFactor As Single
        Dim TempReal1 As Single
        Dim TempReal2 As Single
        Dim TempInt As Integer
        Dim TempInt2 As Integer
        Dim TempValue As Double
        Dim RowIndex As Integer
        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim CurrentPhase As Integer
        Dim PipeEnd As Integer
        Dim CurrentVarH As Integer
        ' Signed pressure difference built by the pressure-drop branches, held as Double until it
        ' is either converted or replaced by a flag.
        Dim CurrentValue As Double
        Dim NodeIndex As Integer
        Dim PAmbient As Single
        ' Working copy of UseOutputFile that the analysis-type checks below may switch on or off.
        ' It is this copy, not the parameter, that every row lookup receives.
        Dim UseOutputFileInside As Boolean
        ' Second result of Cv_From_K_Arrow. The steady Cv and Kv branches reject a row when it is
        ' True, while the water-hammer Cv and Kv branches keep a row only when it is True.
        Dim TempLogical2 As Boolean
        Dim i As Integer
        ' Inclusive bounds of the row loop, fixed from Index below and shared by every output-type
        ' branch.
        Dim StartNum As Integer
        Dim StopNum As Integer

        'UseOutputFileInside can be modified inside the subroutine, but UseOutputFile is unmodifiable
        UseOutputFileInside = UseOutputFile

        ' Steady-state and water-hammer transient runs keep a single set of results. For a full
        ' table (Index = -1) the caller's file choice is honoured: file reading maps to step 0 and
        ' solver reading maps to the present step (-1). A single-row request in these runs is
        ' always answered from the solver at the present step, whatever UseOutputFile says.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Index = -1 Then
                'If a steady state run, then we can only use the solver values - then UseOutputFile=True doesn't make sense
                If UseOutputFile = True Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                UseOutputFileInside = False
                TimeStep = -1
            End If
        Else
            ' In the other analysis types, a file request without a step takes the step held in
            ' FORMOutput.CurrentStep. For example, TimeStep = -1 with UseOutputFile = True becomes
            ' TimeStep = FORMOutput.CurrentStep before any row is read.
            If TimeStep = -1 And UseOutputFileInside = True Then
                TimeStep = FORMOutput.CurrentStep
            End If
            ' Any step of zero or more switches file reading on, even if the caller passed
            ' UseOutputFile = False. So TimeStep = 3 with UseOutputFile = False still reads step 3
            ' from the file.
            If TimeStep >= 0 Then
                UseOutputFileInside = True
            End If
        End If


        'Set loop limits
        If Index > 0 Then
            ' Index > 0 gives a one-row range, so Index = 4 writes only TempArray(4). Index = -1
            ' walks every row counted by MSValveSumOutput.NumItems. Any other value, including 0
            ' and anything below -1, walks 1 to NumDataObjs.
            StartNum = Index
            StopNum = Index
        ElseIf Index = -1 Then
            StartNum = 1
            StopNum = MSValveSumOutput.NumItems
        Else
            StartNum = 1
            StopNum = NumDataObjs
        End If

        ' When no unit conversion is wanted, live and stored values are multiplied by 1.0, so
        ' every branch below can apply TempFactor unconditionally where it scales.
        If ConvertUnits = False Then TempFactor = 1.0

        ' Each case below loops over StartNum to StopNum and fetches the row with the same lookup
        ' call, passing OutType so that a file read matches the quantity. JctIndex > 0 is treated
        ' as a live junction to read from JctObj and PipeObj. Any other JctIndex means TempValue
        ' already holds the stored value for that row.
        Select Case OutType
            Case OutputDataTypeEnum.outDataMdot 'Mass Flow, lbm/s
                ' Mass flow starts from a factor converting from lbm/s. The factor can be fetched
                ' again per row once a pipe's concentrations are set.
                If ConvertUnits = True Then TempFactor = Convert_from_lbm_s(Units)

                For i = StartNum To StopNum
                    ' The branch relies on this call to leave either a positive JctIndex or the
                    ' stored value for row i in TempValue. Nothing from a previous row is cleared
                    ' first.
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        ' For mass flow, a closed junction reports 0.0 rather than a flag: that
                        ' covers SpecialConditionSolver 1 or any non-empty JctClosedBy text.
                        ' SpecialConditionSolver 3 zeroes only rows with a positive RowValveIndex,
                        ' and 4 zeroes only rows with a negative one. A RowValveIndex of 0 escapes
                        ' both one-sided tests.
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = 0.0
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = 0.0
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            ' The one-sided tests rely on the row sign convention stated at the
                            ' top of the routine. A single junction can therefore show a zero on
                            ' one row and a real flow on its other row.
                            TempArray(i) = 0.0

                            'Check if the valve is a reliefvalve, and it is closed
                        ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                            ' A relief valve reports its spray mass flow MDotSpray while
                            ' ReliefValveJctIsOpen is True. A relief valve that is not open gives
                            ' the flag rather than 0.0, unlike the closed-junction cases above.
                            If ReliefValveJctIsOpen(JctIndex) = True Then
                                PipeIndex = JctObj(JctIndex).PipeIndex(1)
                                ' With database source 2 or 3 and concentration balance on, the
                                ' first pipe's concentrations are loaded before the factor is
                                ' fetched again. Any part of Convert_from_lbm_s that depends on
                                ' the active fluid then uses this pipe's mixture. Fetching the
                                ' factor before AFTSetConcentrations would leave the previous
                                ' row's mixture in effect.
                                If (COMPDATA.SystemData.DatabaseSource = 2 Or COMPDATA.SystemData.DatabaseSource = 3) And COMPDATA.SolutionData.ConcentrationBalance = True Then
                                    Chempak.AFTSetConcentrations(NumberOfPureFluids, PipeIndex, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)
                                    If ConvertUnits = True Then TempFactor = Convert_from_lbm_s(Units)
                                End If
                                ' MDotSpray is scaled by the current factor, which is either the
                                ' factor fetched just above or the one left from an earlier row or
                                ' from before the loop.
                                TempArray(i) = TempFactor * JctObj(JctIndex).JReliefValve.MDotSpray
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            'Figure out which pipe to use for concentration, density, etc.
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                ' Ordinary valves take their first pipe. A three-way valve takes
                                ' pipe 2 for a positive RowValveIndex and pipe 3 otherwise, so a
                                ' RowValveIndex of 0 reads pipe 3.
                                PipeIndex = JctObj(JctIndex).PipeIndex(1)
                            ElseIf RowValveIndex(i) > 0 Then
                                PipeIndex = JctObj(JctIndex).PipeIndex(2)
                            Else
                                PipeIndex = JctObj(JctIndex).PipeIndex(3)
                            End If
                            ' Same concentration-then-factor order as the relief case, so the
                            ' factor follows the pipe just chosen rather than always pipe 1.
                            If (COMPDATA.SystemData.DatabaseSource = 2 Or COMPDATA.SystemData.DatabaseSource = 3) And COMPDATA.SolutionData.ConcentrationBalance = True Then
                                Chempak.AFTSetConcentrations(NumberOfPureFluids, PipeIndex, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)
                                If ConvertUnits = True Then TempFactor = Convert_from_lbm_s(Units)
                            End If
                            ' The stored flow is the chosen pipe's signed OutputFlowPipe times the
                            ' factor. For example, 2.5 with a factor of 0.5 stores 1.25, and -2.5
                            ' stores -1.25, so the direction is preserved.
                            TempArray(i) = TempFactor * PipeObj(PipeIndex).OutputFlowPipe
                        End If
                    Else
                        ' Stored values above the threshold from GetSpecialOutputFlags(0, True)
                        ' are scaled. Values at or below it pass through untouched, so flag
                        ' markers read from the file keep their raw value. The same test guards
                        ' file values in most branches below.
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataDP
                If ConvertUnits = True Then
                    ' File values for pressure drop are scaled by a factor from psid. Live values
                    ' are converted through ConvertPressure instead.
                    TempFactor = Convert_From_psid(Units)
                End If
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        With JctObj(JctIndex)
                            If (.SpecialConditionSolver = 1 Or Len(.JctClosedBy) > 0) Then
                                ' Unlike mass flow, a closed junction or the inactive side of a
                                ' three-way valve gives the flag here, not 0.0, because no
                                ' meaningful drop exists.
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                                'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                                'or the positive mass flow pipe (pipe2 side)
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)

                                'Check if the valve is a reliefvalve, and it is closed
                            ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                                ' An open relief valve's drop is the stagnation pressure at the
                                ' end of its first pipe that FindPipeEndpoint matches to this
                                ' junction, minus P_Exit for the junction. A relief valve that is
                                ' not open gives the flag.
                                If ReliefValveJctIsOpen(JctIndex) = True Then
                                    PipeIndex = .PipeIndex(1)
                                    PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                                    CurrentValue = PipeObj(PipeIndex).OutputPressureStag(PipeEnd) - P_Exit(JctIndex)
                                    If ConvertUnits = True Then
                                        TempArray(i) = ConvertPressure(CurrentValue, "", Units, -1)
                                    Else
                                        TempArray(i) = CurrentValue
                                    End If
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                'Note, sign on CurrentValue is automatically taken care of in DP_Jct.  It needs input of flow sign, which is embedded in the jct structure (pipeisnegative, pipeindexsigned), or mdot
                                If .JctType <> JctType3WV Then
                                    ' DP_Jct supplies the signed drop for every junction type
                                    ' except three-way valves. Three-way valves are worked out by
                                    ' hand from pipe and junction stagnation pressures below.
                                    CurrentValue = DP_Jct(JctIndex)
                                Else
                                    'DP_Jct does not handle three-way valves
                                    If RowValveIndex(i) > 0 Then
                                        'Flow goes from pipe 2 to port
                                        PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                        ' With PipeIndexSigned positive, the drop is the branch
                                        ' pipe's end-2 stagnation pressure minus the junction's;
                                        ' otherwise it is the junction's minus the pipe's end 1.
                                        ' For example, a pipe end at 52 and a junction at 50 give
                                        ' 2 in the first case.
                                        If JctObj(JctIndex).PipeIndexSigned(2) > 0 Then
                                            CurrentValue = PipeObj(PipeIndex).OutputPressureStag(2) - JctObj(JctIndex).OutputPressureStag
                                        Else
                                            CurrentValue = JctObj(JctIndex).OutputPressureStag - PipeObj(PipeIndex).OutputPressureStag(1)
                                        End If
                                    Else
                                        'Flow goes from pipe1 to port
                                        PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                        ' Same end choice for the pipe-3 branch, keyed on
                                        ' PipeIndexSigned(3) instead of PipeIndexSigned(2).
                                        If JctObj(JctIndex).PipeIndexSigned(3) > 0 Then
                                            CurrentValue = PipeObj(PipeIndex).OutputPressureStag(2) - JctObj(JctIndex).OutputPressureStag
                                        Else
                                            CurrentValue = JctObj(JctIndex).OutputPressureStag - PipeObj(PipeIndex).OutputPressureStag(1)
                                        End If
                                    End If
                                    ' The sign is then flipped when the branch pipe's flow is
                                    ' negative. The 2 from the example above becomes -2 when
                                    ' OutputFlowPipe is -1.3, and it stays 2 at zero flow.
                                    If PipeObj(PipeIndex).OutputFlowPipe < 0.0 Then CurrentValue = -CurrentValue
                                End If
                                ' A drop not above the flag threshold is stored as the flag rather
                                ' than converted, so large negative drops become flags in this
                                ' branch.
                                If CurrentValue > GetSpecialOutputFlags(0, True) Then
                                    If ConvertUnits = True Then
                                        TempArray(i) = ConvertPressure(CurrentValue, "", Units, -1)
                                    Else
                                        TempArray(i) = CurrentValue
                                    End If
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End If
                        End With
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataDPWH
                If ConvertUnits = True Then
                    TempFactor = Convert_From_psid(Units)
                End If
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        With JctObj(JctIndex)
                            If (.SpecialConditionSolver = 1 Or Len(.JctClosedBy) > 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                                'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                                'or the positive mass flow pipe (pipe2 side)
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            Else
                                ' The water-hammer drop uses static pressures at pipe ends and
                                ' never calls DP_Jct, so it can differ from the steady drop for
                                ' the same junction.
                                If JctObj(JctIndex).JctType <> JctType3WV Then
                                    ' With exactly two pipes, the drop is measured between pipe
                                    ' 1's end 2 and pipe 2's end 1, ordered by pipe 1's flow sign.
                                    ' Static pressures of 100 and 80 give 20 for positive flow and
                                    ' -20 for zero or negative flow. Any other pipe count compares
                                    ' pipe 1's end-2 static pressure with the junction's
                                    ' stagnation pressure.
                                    If .NumberOfPipes = 2 Then
                                        If PipeObj(.PipeIndex(1)).OutputFlowPipe > 0.0 Then
                                            CurrentValue = PipeObj(.PipeIndex(1)).OutputPressureStatic(2) - PipeObj(.PipeIndex(2)).OutputPressureStatic(1)
                                        Else
                                            CurrentValue = PipeObj(.PipeIndex(2)).OutputPressureStatic(1) - PipeObj(.PipeIndex(1)).OutputPressureStatic(2)
                                        End If
                                    Else
                                        If PipeObj(.PipeIndex(1)).OutputFlowPipe > 0.0 Then
                                            CurrentValue = PipeObj(.PipeIndex(1)).OutputPressureStatic(2) - .OutputPressureStag
                                        Else
                                            CurrentValue = .OutputPressureStag - PipeObj(.PipeIndex(1)).OutputPressureStatic(2)
                                        End If
                                    End If
                                Else
                                    ' For a three-way valve, the branch pipe is picked by the sign
                                    ' of RowValveIndex. The drop then runs from pipe 1's end 2 to
                                    ' that branch's end 1, ordered again by pipe 1's flow sign.
                                    If RowValveIndex(i) > 0 Then
                                        'Flow goes from pipe 2 to port
                                        PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                    Else
                                        'Flow goes from pipe1 to port
                                        PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                    End If
                                    If PipeObj(.PipeIndex(1)).OutputFlowPipe > 0.0 Then
                                        CurrentValue = PipeObj(.PipeIndex(1)).OutputPressureStatic(2) - PipeObj(PipeIndex).OutputPressureStatic(1)
                                    Else
                                        CurrentValue = PipeObj(PipeIndex).OutputPressureStatic(1) - PipeObj(.PipeIndex(1)).OutputPressureStatic(2)
                                    End If
                                End If
                                If CurrentValue > GetSpecialOutputFlags(0, True) Then
                                    If ConvertUnits = True Then
                                        TempArray(i) = ConvertPressure(CurrentValue, "", Units, -1)
                                    Else
                                        TempArray(i) = CurrentValue
                                    End If
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End If
                        End With
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataPinStag, OutputDataTypeEnum.outDataPoutStag
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If OutType = OutputDataTypeEnum.outDataPinStag Then
                            ' InOutJctPress gives the inlet (1) or outlet (2) stagnation pressure
                            ' in psia. CurrentPhase records the same choice, so the ambient
                            ' pressure is taken at the matching JctElevation entry.
                            TempFloat1 = InOutJctPress(JctIndex, 1)
                            CurrentPhase = 1
                        Else
                            TempFloat1 = InOutJctPress(JctIndex, 2)
                            CurrentPhase = 2
                        End If
                        If TempFloat1 > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits = True Then
                                If Not IsPressAbsolute(Units) Then   'That is not absolute
                                    ' Gauge output units need the ambient pressure at the
                                    ' junction's elevation, while absolute units pass 0 as the
                                    ' ambient to ConvertPressure.
                                    PAmbient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(CurrentPhase), 0)
                                Else
                                    PAmbient = 0.0
                                End If
                                TempArray(i) = ConvertPressure(TempFloat1, "psia", Units, PAmbient)
                            Else
                                TempArray(i) = TempFloat1
                            End If
                        ElseIf JctObj(JctIndex).ModelStatus >= 8 Then
                            TempArray(i) = GetSpecialOutputFlags(4, False)
                        Else
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits = True Then
                                'Find the ambient pressure corresponding to the vapor pressure
                                If Not IsPressAbsolute(Units) Then   'That is not absolute
                                    ' A stored row has no live junction to supply an elevation, so
                                    ' the ambient value is read from the file as well. The row
                                    ' number comes from MSValveSumOutput(i) for a full table and
                                    ' from RowValveIndex(i) otherwise.
                                    Select Case OutType
                                        Case OutputDataTypeEnum.outDataPinStag
                                            CurrentPhase = 1
                                        Case OutputDataTypeEnum.outDataPoutStag
                                            CurrentPhase = 2
                                    End Select
                                    'Find the row in the output table
                                    If Index = -1 Then
                                        RowIndex = MSValveSumOutput(i)
                                    Else
                                        RowIndex = RowValveIndex(i)
                                    End If
                                    If CurrentPhase = 1 Then
                                        ' The inlet case looks the row up again for outDataPV, and
                                        ' the outlet case for output type 65. The result lands in
                                        ' PAmbient for the conversion below.
                                        GetJctIndexOrValueFromOutFile(Index, RowIndex, OutputDataTypeEnum.outDataPV, TimeStep, UseOutputFileInside, JctIndex, PAmbient)
                                    Else
                                        GetJctIndexOrValueFromOutFile(0, RowIndex, 65, TimeStep, UseOutputFileInside, JctIndex, PAmbient)
                                    End If
                                Else
                                    PAmbient = 0.0
                                End If

                                ' TempValue is narrowed to Single before ConvertPressure, matching
                                ' the Single used on the live path.
                                TempArray(i) = ConvertPressure(CSng(TempValue), "psia", Units, PAmbient)
                            Else
                                TempArray(i) = TempValue
                            End If
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            ' This branch reports Cv whatever the output name suggests. K losses become Cv through
            ' Cv_From_K_Arrow, and Kv values become Cv through Kv_To_Cv.
            Case OutputDataTypeEnum.outDataKactual
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(JctIndex).JctType = JctTypeControlValve Then
                            ' Only ModelStatus 11 gets past the closed test above on this line,
                            ' since a non-empty JctClosedBy was already flagged. The stored -1 is
                            ' turned into the flag by the negative check below.
                            If JctObj(JctIndex).ModelStatus = 11 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
                                TempFloat1 = -1.0
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossK Then
                                ' For status 2 or 6 the fully open Cv is reported. Table-driven
                                ' valves read the table. Otherwise Cv_From_K_Arrow computes Cv and
                                ' may set TempLogical2; the other two paths clear TempLogical2 so
                                ' it cannot reject them.
                                If JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6 Then
                                    'Then the control valve loss type is always treated as if Cv
                                    TempFloat1 = JctObj(JctIndex).JControlValve.FullyOpenCV
                                    TempLogical2 = False
                                ElseIf JctObj(JctIndex).JControlValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                    TempFloat1 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                    TempLogical2 = False
                                Else
                                    TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                End If
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossKv Then
                                ' Kv-loss control valves follow the same choices, except that a
                                ' table value is in Kv and goes through Kv_To_Cv. The fully open
                                ' value is stored as it is.
                                If JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6 Then
                                    TempFloat1 = JctObj(JctIndex).JControlValve.FullyOpenCV
                                    TempLogical2 = False
                                ElseIf JctObj(JctIndex).JControlValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                    TempFloat2 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                    TempFloat1 = Kv_To_Cv(TempFloat2)
                                    TempLogical2 = False
                                Else
                                    TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                End If
                            Else
                                ' Any other control-valve loss type always computes Cv from the K
                                ' value with Cv_From_K_Arrow.
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                            End If
                            ' A negative Cv, or a True TempLogical2, gives the flag. Any other
                            ' value, including 0, is stored as the row's Cv.
                            If TempFloat1 < 0.0 Or TempLogical2 = True Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(i) = TempFloat1
                            End If
                        ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                            If ReliefValveJctIsOpen(JctIndex) = True Then
                                ' An open relief valve with K loss stores its solver-diameter
                                ' LossValue times LossMultiplierValue. Kv loss forms the same
                                ' product and converts it with Kv_To_Cv. Other loss types give the
                                ' flag when RSpray is negative or the valve is choked, and
                                ' otherwise use Cv_From_K_Arrow.
                                If JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossK Then
                                    TempFloat1 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                    'Note that K-Kv-Cv conversions take into account the multiplier value (conversion factor is not constant - it involves a diameter)
                                    'The K value to be converted cannot be multiplied by the multiplier value first
                                ElseIf JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossKv Then
                                    TempFloat2 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                    TempFloat1 = Kv_To_Cv(TempFloat2)
                                Else
                                    If JctObj(JctIndex).JReliefValve.RSpray < 0.0 Or JctObj(JctIndex).JReliefValve.IsChoked = True Then
                                        TempFloat1 = GetSpecialOutputFlags(3, False)
                                    Else
                                        TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                    End If
                                End If
                                ' Relief rows are rejected only for a negative value; TempLogical2
                                ' is not consulted here.
                                If TempFloat1 < 0.0 Then
                                    'change K to Cv
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                Else
                                    TempArray(i) = TempFloat1
                                End If
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            ' Remaining valves use Cv_From_K_Arrow. A three-way valve instead
                            ' reads Cv1Solver for a positive RowValveIndex and Cv2Solver
                            ' otherwise.
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                            Else
                                If RowValveIndex(i) > 0 Then
                                    TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv1Solver
                                Else
                                    TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv2Solver
                                End If
                            End If
                            ' A closed junction state takes precedence over the computed Cv and
                            ' gives 0.0, not the flag.
                            If JctObj(JctIndex).GetJctState = JctStatusEnum.jctstatusClosed Then
                                TempArray(i) = 0.0
                            ElseIf TempFloat1 < 0.0 Or TempLogical2 = True Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(i) = TempFloat1
                            End If
                        End If
                    Else
                        ' Stored Cv values are copied without any unit factor.
                        TempArray(i) = TempValue
                    End If
                Next i

            ' The water-hammer Cv branch differs from the one above. A row is kept only when
            ' TempLogical2 is True and the value is strictly positive. Relief valves use the
            ' input-diameter loss value. A relief valve that is not open gives 0.0 instead of the
            ' flag.
            Case OutputDataTypeEnum.outDataKactualWH
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(JctIndex).JctType = JctTypeControlValve Then
                            ' Table-driven control valves, and statuses 2 or 6 with K or Kv loss,
                            ' only clear TempLogical2 here, which the test below turns into the
                            ' flag. A numeric result for a control valve therefore comes only
                            ' through Cv_From_K_Arrow.
                            If JctObj(JctIndex).ModelStatus = 11 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
                                TempFloat1 = -1.0
                            ElseIf JctObj(JctIndex).JControlValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                TempLogical2 = False
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossK And (JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6) Then
                                'Then the control valve loss type is always treated as if Cv
                                TempLogical2 = False
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossKv And (JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6) Then
                                TempLogical2 = False
                            Else
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                            End If
                            ' For example, 12.5 with TempLogical2 True stores 12.5. The same 12.5
                            ' with TempLogical2 False, or 0 with True, stores the flag.
                            If TempLogical2 = True And TempFloat1 > 0.0 Then
                                TempArray(i) = TempFloat1
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                            If ReliefValveJctIsOpen(JctIndex) = True Then
                                ' Relief values here use LossValue at the input diameter times
                                ' LossMultiplierValue, converted through Kv_To_Cv for Kv loss.
                                ' Other loss types give the flag only when RSpray is negative, and
                                ' otherwise use Cv_From_K_Arrow.
                                If JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossK Then
                                    'Take the multiplier into account for the input values
                                    TempFloat1 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaInput) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                ElseIf JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossKv Then
                                    TempFloat1 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaInput) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                    TempFloat1 = Kv_To_Cv(TempFloat1)
                                Else
                                    If JctObj(JctIndex).JReliefValve.RSpray < 0.0 Then
                                        TempFloat1 = GetSpecialOutputFlags(3, False)
                                    Else
                                        TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                    End If
                                End If
                                ' The same True-and-positive rule applies to relief rows, so the
                                ' value is kept only if TempLogical2 is True at this point.
                                If TempLogical2 = True And TempFloat1 > 0.0 Then
                                    'change K to Cv
                                    TempArray(i) = TempFloat1
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                ' In this branch a relief valve that is not open reads as zero Cv
                                ' rather than as a flag.
                                TempArray(i) = 0.0
                            End If
                        Else
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                            Else
                                ' Three-way valves pick Cv1Solver or Cv2Solver by the sign of
                                ' RowValveIndex, as in the steady Cv branch.
                                If RowValveIndex(i) > 0 Then
                                    TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv1Solver
                                Else
                                    TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv2Solver
                                End If
                            End If
                            ' A closed junction state gives 0.0 before the TempLogical2 test is
                            ' applied.
                            If JctObj(JctIndex).GetJctState = JctStatusEnum.jctstatusClosed Then
                                TempArray(i) = 0.0
                            ElseIf TempLogical2 = True And TempFloat1 > 0.0 Then
                                TempArray(i) = TempFloat1
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            ' Kv counterpart of the steady Cv branch. Every Cv result passes through Cv_To_Kv into
            ' TempFloat2. Control-valve table values for Kv loss and Kv relief loss values are
            ' already Kv and are stored without conversion.
            Case OutputDataTypeEnum.outDataKvact    'Control valve is returned here in Kv
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(JctIndex).JctType = JctTypeControlValve Then
                            ' ModelStatus 11 puts -1 straight into TempFloat2, so the negative
                            ' check below yields the flag.
                            If JctObj(JctIndex).ModelStatus = 11 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
                                TempFloat2 = -1.0
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossK Then
                                If JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6 Then
                                    'Then the control valve loss type is always treated as if Cv
                                    TempFloat1 = JctObj(JctIndex).JControlValve.FullyOpenCV
                                    TempLogical2 = False
                                ElseIf JctObj(JctIndex).JControlValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                    TempFloat1 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                    TempLogical2 = False
                                Else
                                    TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                End If
                                ' For K-loss control valves, each of the three Cv choices above
                                ' (fully open, table or computed) converts to Kv here.
                                TempFloat2 = Cv_To_Kv(TempFloat1)
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossKv Then
                                ' For Kv-loss control valves, the fully open value is treated as
                                ' Cv and converted, while a table value is already Kv and is kept
                                ' as read.
                                If JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6 Then
                                    TempFloat1 = JctObj(JctIndex).JControlValve.FullyOpenCV
                                    TempFloat2 = Cv_To_Kv(TempFloat1)
                                    TempLogical2 = False
                                ElseIf JctObj(JctIndex).JControlValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                    TempFloat2 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                    TempLogical2 = False
                                Else
                                    TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                    TempFloat2 = Cv_To_Kv(TempFloat1)
                                End If
                            Else
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                TempFloat2 = Cv_To_Kv(TempFloat1)
                            End If
                            ' A negative Kv, or a True TempLogical2, gives the flag. Any other
                            ' value is stored.
                            If TempFloat2 < 0.0 Or TempLogical2 = True Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(i) = TempFloat2
                            End If
                        ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                            If ReliefValveJctIsOpen(JctIndex) = True Then
                                ' An open relief valve with K loss converts LossValue times
                                ' multiplier with Cv_To_Kv. With Kv loss the product is stored
                                ' directly as Kv.
                                If JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossK Then
                                    TempFloat1 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                    TempFloat2 = Cv_To_Kv(TempFloat1)
                                ElseIf JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossKv Then
                                    'Take the multiplier into account for the input values
                                    TempFloat2 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                Else
                                    ' Other relief loss types give the flag when RSpray is
                                    ' negative or the valve is choked. Otherwise the Cv from
                                    ' Cv_From_K_Arrow is converted to Kv.
                                    If JctObj(JctIndex).JReliefValve.RSpray < 0.0 Or JctObj(JctIndex).JReliefValve.IsChoked = True Then
                                        TempFloat2 = GetSpecialOutputFlags(3, False)
                                    Else
                                        'Takes the multiplier into account internally
                                        TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                        TempFloat2 = Cv_To_Kv(TempFloat1)
                                    End If
                                End If
                                If TempFloat2 < 0.0 Then
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                Else
                                    TempArray(i) = TempFloat2
                                End If
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            ' Ordinary valves convert their computed Cv to Kv. Three-way valves
                            ' convert Cv1Solver or Cv2Solver, chosen by the sign of RowValveIndex.
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                TempFloat2 = Cv_To_Kv(TempFloat1)
                            Else
                                If RowValveIndex(i) > 0 Then
                                    TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv1Solver
                                Else
                                    TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv2Solver
                                End If
                                TempFloat2 = Cv_To_Kv(TempFloat1)
                            End If
                            ' The closed junction state again gives 0.0 ahead of the range checks.
                            If JctObj(JctIndex).GetJctState = JctStatusEnum.jctstatusClosed Then
                                TempArray(i) = 0.0
                            ElseIf TempFloat2 < 0.0 Or TempLogical2 = True Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(i) = TempFloat2
                            End If
                        End If
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            ' Water-hammer Kv follows the water-hammer Cv branch's rules: input-diameter relief
            ' values, a strictly positive Kv with TempLogical2 True, and 0.0 for a relief valve
            ' that is not open.
            Case OutputDataTypeEnum.outDataKvactWH    'Control valve is returned here in Kv
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(JctIndex).JctType = JctTypeControlValve Then
                            ' ModelStatus 11 sets TempFloat2 to -1. Table-driven valves and
                            ' statuses 2 or 6 only clear TempLogical2, so they fall to the flag
                            ' below.
                            If JctObj(JctIndex).ModelStatus = 11 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
                                TempFloat2 = -1.0
                            ElseIf JctObj(JctIndex).JControlValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                TempLogical2 = False
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossK And (JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6) Then
                                TempLogical2 = False
                            ElseIf JctObj(JctIndex).JControlValve.LossType = CVLossTypeEnum.cvLossKv And (JctObj(JctIndex).ModelStatus = 2 Or JctObj(JctIndex).ModelStatus = 6) Then
                                TempLogical2 = False
                            Else
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                TempFloat2 = Cv_To_Kv(TempFloat1)
                            End If
                            If TempLogical2 = True And TempFloat2 > 0.0 Then
                                TempArray(i) = TempFloat2
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                            If ReliefValveJctIsOpen(JctIndex) = True Then
                                ' Relief loss values use the input diameter. K loss is converted
                                ' to Kv, Kv loss is kept as is, and other loss types go through
                                ' Cv_From_K_Arrow unless RSpray is negative.
                                If JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossK Then
                                    TempFloat1 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaInput) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                    TempFloat2 = Cv_To_Kv(TempFloat1)
                                ElseIf JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossKv Then
                                    'Take the multiplier into account for the input values
                                    TempFloat2 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaInput) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                Else
                                    If JctObj(JctIndex).JReliefValve.RSpray < 0.0 Then
                                        TempFloat2 = GetSpecialOutputFlags(3, False)
                                    Else
                                        'Takes the multiplier into account internally
                                        TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                        TempFloat2 = Cv_To_Kv(TempFloat1)
                                    End If
                                End If
                                If TempLogical2 = True And TempFloat2 > 0.0 Then
                                    TempArray(i) = TempFloat2
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                TempArray(i) = 0.0
                            End If
                        Else
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                            ElseIf RowValveIndex(i) > 0 Then
                                TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv1Solver
                            Else
                                TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv2Solver
                            End If
                            ' Both ordinary and three-way valves reach Cv_To_Kv here, after the
                            ' three-way Cv has been chosen by the sign of RowValveIndex.
                            TempFloat2 = Cv_To_Kv(TempFloat1)
                            If JctObj(JctIndex).GetJctState = JctStatusEnum.jctstatusClosed Then
                                TempArray(i) = 0.0
                            ElseIf TempLogical2 = True And TempFloat2 > 0.0 Then
                                TempArray(i) = TempFloat2
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            Case OutputDataTypeEnum.outDataDiaFin
                'Find the index value corresponding to the valve diameter change location selected
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        PipeIndex = JctObj(JctIndex).PipeIndex(1)
                        ' For the final loss factor, ModelStatus 11 also counts as closed. An open
                        ' relief valve with DCM loss reports LossValue at the solver diameter
                        ' times the multiplier, and any other relief loss type gives the flag.
                        ' Unlike the Cv outputs, a closed junction state gives the flag, not 0.0.
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Or JctObj(JctIndex).ModelStatus = 11) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf ReliefValveType(JctIndex) = ValveTypeRelief Then
                            If ReliefValveJctIsOpen(JctIndex) = True Then
                                If JctObj(JctIndex).JReliefValve.LossType = ValveLossTypeEnum.valveLossDCM Then
                                    TempFloat3 = JctObj(JctIndex).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(JctIndex).JReliefValve.LossMultiplierValue
                                    'Note that K-Kv-Cv conversions take into account the multiplier value (conversion factor is not constant - it involves a diameter)
                                    'The K value to be converted cannot be multiplied by the multiplier value first
                                ElseIf JctObj(JctIndex).JReliefValve.RSpray < 0.0 Then
                                    TempFloat3 = GetSpecialOutputFlags(3, False)
                                Else
                                    TempFloat3 = GetSpecialOutputFlags(3, False)
                                End If
                                TempArray(i) = TempFloat3
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        ElseIf JctObj(JctIndex).GetJctState = JctStatusEnum.jctstatusClosed Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        Else
                            ' Non-three-way valves store FinalKFactor after passing it through
                            ' ToSTR and then CDouble.
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                TempArray(i) = CDouble(ToSTR(FinalKFactor(JctIndex)), False, False)
                            Else
                                If RowValveIndex(i) > 0 Then
                                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                Else
                                    PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                End If
                            End If
                            ' Any negative value left in TempArray(i) by this branch becomes the
                            ' flag.
                            If TempArray(i) < 0.0 Then TempArray(i) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            Case OutputDataTypeEnum.outDataDavg
                ' For percent open, the factor comes from Convert_From_decimal when UnitsExist
                ' accepts the units, and is 100 when it does not. Without conversion it is 1.0.
                ' Each live opening is finally stored as TempFactor times the opening divided by
                ' AutoDetectMultiplier.
                If ConvertUnits = True Then
                    If UnitsExist(Units) = True Then
                        TempFactor = Convert_From_decimal(Units)
                    Else
                        TempFactor = 100
                    End If
                Else
                    TempFactor = 1.0
                End If
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        ' ModelStatus 11 joins the closed conditions for this output, as it does
                        ' for the loss-factor and area outputs.
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Or JctObj(JctIndex).ModelStatus = 11) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        Else
                            Select Case JctObj(JctIndex).JctType
                                Case JctTypeControlValve
                                    ' For K or Kv loss, control valves read
                                    ' Cv_or_Kv_From_ControlValveTable. Other loss types compute Cv
                                    ' with Cv_From_K_Arrow. GetOpenPctFromCV then maps the value
                                    ' to an opening, and a value of 0 or less gives the flag.
                                    Select Case JctObj(JctIndex).JControlValve.LossType
                                        Case CVLossTypeEnum.cvLossK
                                            TempFloat1 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                            If TempFloat1 <= 0.0 Then
                                                TempArray(i) = GetSpecialOutputFlags(3, False)
                                            Else
                                                TempArray(i) = JctObj(JctIndex).JControlValve.GetOpenPctFromCV(TempFloat1)
                                            End If
                                        Case CVLossTypeEnum.cvLossKv
                                            TempFloat2 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                            If TempFloat2 <= 0.0 Then
                                                TempArray(i) = GetSpecialOutputFlags(3, False)
                                            Else
                                                TempArray(i) = JctObj(JctIndex).JControlValve.GetOpenPctFromCV(TempFloat2)
                                            End If
                                        Case Else
                                            TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                            If TempFloat1 <= 0.0 Then
                                                TempArray(i) = GetSpecialOutputFlags(3, False)
                                            Else
                                                TempArray(i) = JctObj(JctIndex).JControlValve.GetOpenPctFromCV(TempFloat1)
                                            End If
                                    End Select
                                    ' Scaling happens once, after the inner Select, and only above
                                    ' the flag threshold. An opening of 40 with TempFactor 100
                                    ' becomes 4000 divided by AutoDetectMultiplier.
                                    If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                        TempArray(i) = TempFactor * TempArray(i) / AutoDetectMultiplier
                                    End If

                                Case JctTypeValve
                                    ' Table-driven valves already hold OpenPctSolver. Otherwise
                                    ' loss type 0 maps the computed Cv directly, loss type 7 first
                                    ' converts it to Kv, and any other loss type gives the flag.
                                    ' Only negative values are rejected here, so a Cv of 0 still
                                    ' reaches GetOpenPctFromCV.
                                    If JctObj(JctIndex).JValve.CvKvFromTable = CVCalcTypeEnum.cvCalcTypeTable Then
                                        TempArray(i) = JctObj(JctIndex).JValve.OpenPctSolver
                                        If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                            TempArray(i) = TempFactor * TempArray(i) / AutoDetectMultiplier
                                        End If
                                    Else
                                        Select Case JctObj(JctIndex).JValve.LossType
                                            Case 0  'K-loss
                                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                                If TempFloat1 < 0.0 Then
                                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                                Else
                                                    TempArray(i) = JctObj(JctIndex).JValve.GetOpenPctFromCV(TempFloat1)
                                                End If
                                            Case 7  'Kv-loss
                                                TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                                TempFloat2 = Cv_To_Kv(TempFloat1)
                                                If TempFloat2 < 0.0 Then
                                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                                Else
                                                    TempArray(i) = JctObj(JctIndex).JValve.GetOpenPctFromCV(TempFloat2)
                                                End If
                                            Case Else
                                                TempArray(i) = GetSpecialOutputFlags(3, False)
                                        End Select
                                        If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                            TempArray(i) = TempFactor * TempArray(i) / AutoDetectMultiplier
                                        End If
                                    End If

                                Case JctType3WV
                                    ' A positive RowValveIndex uses the first Cv or Kv with a
                                    ' second argument of 1. Any other sign uses the second Cv or
                                    ' Kv with 3. Loss type 0 reads the Cv solver value, and any
                                    ' other loss type reads the Kv solver value.
                                    If RowValveIndex(i) > 0 Then
                                        PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                        If JctObj(JctIndex).JThreeWayValve.LossType = 0 Then 'K-factor
                                            TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv1Solver
                                            TempArray(i) = JctObj(JctIndex).JThreeWayValve.GetOpenPctFromCV(TempFloat1, 1)
                                        Else
                                            'Kv
                                            TempFloat2 = JctObj(JctIndex).JThreeWayValve.Kv1Solver
                                            TempArray(i) = JctObj(JctIndex).JThreeWayValve.GetOpenPctFromCV(TempFloat2, 1)
                                        End If
                                    Else
                                        PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                        If JctObj(JctIndex).JThreeWayValve.LossType = 0 Then 'K-factor
                                            TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv2Solver
                                            TempArray(i) = JctObj(JctIndex).JThreeWayValve.GetOpenPctFromCV(TempFloat1, 3)
                                        Else
                                            'Kv
                                            TempFloat2 = JctObj(JctIndex).JThreeWayValve.Kv2Solver
                                            TempArray(i) = JctObj(JctIndex).JThreeWayValve.GetOpenPctFromCV(TempFloat2, 3)
                                        End If
                                    End If
                                    'Do not convert if special conditions, etc.
                                    If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                        TempArray(i) = TempFactor * TempArray(i) / AutoDetectMultiplier
                                    End If
                                ' Junction types without an opening, such as check and relief
                                ' valves, get the flag.
                                Case Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                            End Select
                        End If
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataAreaFrac

                ' For areas, the valve's table gives a fractional area. Convert_To_Feet_Squared of
                ' the table's second Y units turns it into square feet, and TempFactor then takes
                ' it to the requested units.
                If ConvertUnits = True Then
                    TempFactor = Convert_From_Feet_Squared(Units)
                End If
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Or JctObj(JctIndex).ModelStatus = 11) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        Else
                            Select Case JctObj(JctIndex).JctType
                                Case JctTypeControlValve
                                    ' Control valves always use the table value, whatever their
                                    ' loss type. A negative value gives the flag, and an area is
                                    ' returned only when OpenPctInfo has at least two points and
                                    ' recognised second Y units; otherwise the flag is stored.
                                    TempFloat1 = Cv_or_Kv_From_ControlValveTable(JctIndex)
                                    If TempFloat1 < 0.0 Then
                                        TempArray(i) = GetSpecialOutputFlags(3, False)
                                    ElseIf JctObj(JctIndex).JControlValve.OpenPctInfo.NumDataPoints >= 2 And UnitsExist(JctObj(JctIndex).JControlValve.OpenPctInfo.YUnits(2)) = True Then
                                        TempArray(i) = JctObj(JctIndex).JControlValve.GetAreaFromCV(TempFloat1)
                                        If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                            'Then want to scale with respect to input flow area - if possible.  Pipe is not necessarily an RSYSTEM pipe
                                            'though, so TempArray(i) is already fractional - need to convert to the sys factor units
                                            '(Feet-squared) and then takes its value in those units
                                            TempArray(i) = TempFactor * TempArray(i) * Convert_To_Feet_Squared(JctObj(JctIndex).JControlValve.OpenPctInfo.YUnits(2))
                                        End If
                                    Else
                                        TempArray(i) = GetSpecialOutputFlags(3, False)
                                    End If

                                Case JctTypeValve
                                    ' Plain valves compute Cv with Cv_From_K_Arrow and pass it to
                                    ' GetAreaFromCV as Cv for loss type 0, or converted to Kv for
                                    ' any other loss type. The same two-point and known-units
                                    ' requirement applies.
                                    TempFloat1 = Cv_From_K_Arrow(JctIndex, -1, TempLogical2)
                                    If TempFloat1 < 0.0 Then
                                        TempArray(i) = GetSpecialOutputFlags(3, False)
                                    ElseIf JctObj(JctIndex).JValve.OpenPctInfo.NumDataPoints >= 2 And UnitsExist(JctObj(JctIndex).JValve.OpenPctInfo.YUnits(2)) = True Then
                                        'Return fractional area here - these tables are Not necessarily RSYSTEM pipes
                                        If JctObj(JctIndex).JValve.LossType = 0 Then 'K-factor
                                            TempArray(i) = JctObj(JctIndex).JValve.GetAreaFromCV(TempFloat1)
                                        Else
                                            TempFloat2 = Cv_To_Kv(TempFloat1)
                                            TempArray(i) = JctObj(JctIndex).JValve.GetAreaFromCV(TempFloat2)
                                        End If
                                        If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                            'Then want to scale with respect to input flow area - if possible.  Pipe is not necessarily an RSYSTEM pipe
                                            'though, so TempArray(i) is already fractional - need to convert to the sys factor units
                                            '(Feet-squared) and then take its value in those units
                                            TempArray(i) = TempFactor * TempArray(i) * Convert_To_Feet_Squared(JctObj(JctIndex).JValve.OpenPctInfo.YUnits(2))
                                        End If
                                    Else
                                        TempArray(i) = GetSpecialOutputFlags(3, False)
                                    End If

                                Case JctType3WV
                                    If RowValveIndex(i) > 0 Then
                                        PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                        'Return fractional area here - these tables are Not necessarily RSYSTEM pipes
                                        TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv1Solver
                                        ' The first three-way branch passes 1 and 2 to
                                        ' GetAreaFromCV, and the second passes 3 and 4. Both
                                        ' branches are scaled by the units in the valve's
                                        ' OpenPctInfo.YUnits(2). For example, a fraction of 0.25
                                        ' with a units factor of 2 and a TempFactor of 3 stores
                                        ' 1.5.
                                        TempArray(i) = JctObj(JctIndex).JThreeWayValve.GetAreaFromCV(TempFloat1, 1, 2)
                                    Else
                                        PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                        TempFloat1 = JctObj(JctIndex).JThreeWayValve.Cv2Solver
                                        'Return fractional area here - these tables are Not necessarily RSYSTEM pipes
                                        TempArray(i) = JctObj(JctIndex).JThreeWayValve.GetAreaFromCV(TempFloat1, 3, 4)
                                    End If
                                    'Do not convert if special conditions, etc.
                                    If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                        TempArray(i) = TempArray(i) * Convert_To_Feet_Squared(JctObj(JctIndex).JThreeWayValve.OpenPctInfo.YUnits(2))
                                        TempArray(i) = TempFactor * TempArray(i)
                                    End If

                                Case Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                            End Select
                        End If
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataDEq
                If ConvertUnits = True Then
                    TempFactor = Convert_From_Feet_Squared(Units)
                End If
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        Else
                            ' The equivalent orifice area comes from FinalKFactor through
                            ' FindOrificeEquivArea, with the pipe chosen here and a fixed 0.6
                            ' argument. Three-way valves set K to 0.0, so they always get the
                            ' flag, as does any K of 0 or less.
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                PipeIndex = JctObj(JctIndex).PipeIndex(1)
                                TempFloat3 = FinalKFactor(JctIndex)
                            Else
                                If RowValveIndex(i) > 0 Then
                                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                Else
                                    PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                End If
                                TempFloat3 = 0.0
                            End If
                            If TempFloat3 > 0.0 Then
                                TempArray(i) = FindOrificeEquivArea(JctIndex, TempFloat3, PipeIndex, 0.6)
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                            If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                'Will return an effective Orifice Diameter here - not necessarily an RSYSTEM pipe, otherwise pscales
                                TempArray(i) = TempFactor * TempArray(i)
                            End If
                        End If
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataDia   'This is diameter of control valve for area-diameter calcs
                If ConvertUnits = True Then
                    TempFactor = Convert_From_Feet(Units)
                End If
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        If (JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                            'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                            'or the positive mass flow pipe (pipe2 side)
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        ElseIf (JctObj(JctIndex).SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                            TempArray(i) = GetSpecialOutputFlags(3, False)
                        Else
                            ' Same K and pipe choice as the equivalent-area branch, so three-way
                            ' valves and any K of 0 or less end as the flag.
                            If JctObj(JctIndex).JctType <> JctType3WV Then
                                'Then K is the loss type for all other junctions than the control valve
                                PipeIndex = JctObj(JctIndex).PipeIndex(1)
                                TempFloat3 = FinalKFactor(JctIndex)
                            Else
                                If RowValveIndex(i) > 0 Then
                                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                                Else
                                    PipeIndex = JctObj(JctIndex).PipeIndex(3)
                                End If
                                TempFloat3 = 0.0
                            End If
                            TempArray(i) = JUNCTION.Orifice_Area_From_K(TempFloat3, PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced), 0.6)
                            If TempFloat3 > 0.0 Then
                                'Then pass the orifice diameter calculation through the FindOrificeEquiv.. subroutine
                                TempArray(i) = FindOrificeEquivArea(JctIndex, TempFloat3, PipeIndex, 0.6)
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                            If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                ' The area becomes a diameter as the square root of
                                ' 1.2732395259258147 times the area, then is scaled from feet. An
                                ' area of 0.5 gives the square root of 0.6366, about 0.798, before
                                ' TempFactor is applied.
                                TempArray(i) = TempFactor * CommonNumbers.Sqrt(1.2732395259258147 * TempArray(i))
                            End If
                        End If
                    Else
                        If TempValue > GetSpecialOutputFlags(0, True) Then
                            'Don't scale the value if it is a special output flag
                            TempArray(i) = TempFactor * TempValue
                        Else
                            TempArray(i) = TempValue
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataVolStpCum
                If ConvertUnits = True Then
                    TempFactor = Convert_From_Feet_Cubed(Units)
                End If
                ' For cumulative volume, a steady analysis gives the flag for every row. Step 0
                ' gives 0.0. Live rows read the accumulator for the junction type, using the first
                ' or second three-way accumulator by the sign of RowValveIndex. The steady test
                ' comes first, so the step 0 chosen for steady runs at the top never reaches the
                ' 0.0 case.
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    'Don't care about pressure boundaries - these are volumetric flows
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        ' In water-hammer runs, a full table requested from the file was mapped to
                        ' step 0 at the top, so every such row lands here and reads 0.0 without
                        ' using TempValue.
                        If TimeStep = 0 Then
                            TempArray(i) = 0.0
                        ElseIf JctIndex > 0 Then
                            'This is the proper value to return for the current step
                            Select Case JctObj(JctIndex).JctType
                                Case JctTypeControlValve
                                    TempArray(i) = JctObj(JctIndex).JControlValve.OutputVolFlowAcc
                                Case JctTypeCheckValve
                                    TempArray(i) = JctObj(JctIndex).JCheckValve.OutputVolFlowAcc
                                Case JctTypeReliefValve
                                    TempArray(i) = JctObj(JctIndex).JReliefValve.OutputVolFlowAcc
                                Case JctTypeValve
                                    TempArray(i) = JctObj(JctIndex).JValve.OutputVolFlowAcc
                                Case JctType3WV
                                    If RowValveIndex(i) > 0 Then
                                        'Then index into the correct flow
                                        TempArray(i) = JctObj(JctIndex).JThreeWayValve.OutputVolFlowAcc1
                                    Else
                                        TempArray(i) = JctObj(JctIndex).JThreeWayValve.OutputVolFlowAcc2
                                    End If
                            End Select
                            ' Accumulators are scaled by the cubic-feet factor only when above the
                            ' flag threshold.
                            If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = TempFactor * TempArray(i)
                            End If
                        Else
                            If TempValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = TempFactor * TempValue
                            Else
                                TempArray(i) = TempValue
                            End If
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataMassStpCum
                If ConvertUnits = True Then
                    TempFactor = Convert_From_lbm(Units)
                End If
                ' Mirrors the cumulative volume branch, using mass accumulators and a factor
                ' converting from lbm, with the same steady, step 0 and three-way sign rules.
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(i) = 0.0
                        ElseIf JctIndex > 0 Then
                            'This is the proper value to return for the current step
                            Select Case JctObj(JctIndex).JctType
                                Case JctTypeControlValve
                                    TempArray(i) = JctObj(JctIndex).JControlValve.OutputMassFlowAcc
                                Case JctTypeCheckValve
                                    TempArray(i) = JctObj(JctIndex).JCheckValve.OutputMassFlowAcc
                                Case JctTypeReliefValve
                                    TempArray(i) = JctObj(JctIndex).JReliefValve.OutputMassFlowAcc
                                Case JctTypeValve
                                    TempArray(i) = JctObj(JctIndex).JValve.OutputMassFlowAcc
                                Case JctType3WV
                                    If RowValveIndex(i) > 0 Then
                                        'Then index into the correct flow
                                        TempArray(i) = JctObj(JctIndex).JThreeWayValve.OutputMassFlowAcc1
                                    Else
                                        TempArray(i) = JctObj(JctIndex).JThreeWayValve.OutputMassFlowAcc2
                                    End If
                            End Select
                            If TempArray(i) > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = TempFactor * TempArray(i)
                            End If
                        Else
                            If TempValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = TempFactor * TempValue
                            Else
                                TempArray(i) = TempValue
                            End If
                        End If
                    End If
                Next i

            Case OutputDataTypeEnum.outDataFP
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        With JctObj(JctIndex)
                            If (.SpecialConditionSolver = 1 Or Len(.JctClosedBy) > 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                                'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                                'or the positive mass flow pipe (pipe2 side)
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)

                            Else
                                ' FP is read directly for control, check, relief and plain valves.
                                ' Any other junction type, three-way valves included, writes
                                ' nothing, so TempArray(i) keeps its earlier content.
                                Select Case .JctType
                                    Case JctTypeControlValve
                                        TempArray(i) = .JControlValve.FP
                                    Case JctTypeCheckValve
                                        TempArray(i) = .JCheckValve.FP
                                    Case JctTypeReliefValve
                                        TempArray(i) = .JReliefValve.FP
                                    Case JctTypeValve
                                        TempArray(i) = .JValve.FP
                                    Case Else
                                End Select
                            End If
                        End With
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            Case OutputDataTypeEnum.outDataFR
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        With JctObj(JctIndex)
                            If (.SpecialConditionSolver = 1 Or Len(.JctClosedBy) > 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                                'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                                'or the positive mass flow pipe (pipe2 side)
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)

                            Else
                                'Rated flow factor for the valve
                                Select Case .JctType
                                    ' Control valves and three-way valves get the flag for FR.
                                    ' Check, relief and plain valves read their own FR, and
                                    ' unlisted types write nothing.
                                    Case JctTypeControlValve
                                        TempArray(i) = GetSpecialOutputFlags(3, False)
                                    Case JctTypeCheckValve
                                        TempArray(i) = .JCheckValve.FR
                                    Case JctTypeReliefValve
                                        TempArray(i) = .JReliefValve.FR
                                    Case JctTypeValve
                                        TempArray(i) = .JValve.FR
                                    Case JctType3WV
                                        TempArray(i) = GetSpecialOutputFlags(3, False)
                                End Select
                            End If
                        End With
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            Case OutputDataTypeEnum.outDataRe
                For i = StartNum To StopNum
                    GetValveSumJctIndexOrValueFromOutFile(Index, i, RowValveIndex, OutType, TimeStep, UseOutputFileInside, JctIndex, TempValue)

                    If JctIndex > 0 Then
                        With JctObj(JctIndex)
                            If (.SpecialConditionSolver = 1 Or Len(.JctClosedBy) > 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            ElseIf (.SpecialConditionSolver = 3 And RowValveIndex(i) > 0) Then
                                'For three-way valves, the sign on RowValveIndex(i) determines if the inlet is the negative mass flow pipe (port side)
                                'or the positive mass flow pipe (pipe2 side)
                                TempArray(i) = GetSpecialOutputFlags(3, False)

                            ElseIf (.SpecialConditionSolver = 4 And RowValveIndex(i) < 0) Then
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            Else
                                ' ReV is read for plain, check and relief valves. Control valves,
                                ' three-way valves and any other type write nothing for the row.
                                Select Case .JctType
                                    Case JctTypeValve
                                        TempArray(i) = .JValve.ReV
                                    Case JctTypeCheckValve
                                        TempArray(i) = .JCheckValve.ReV
                                    Case JctTypeReliefValve
                                        TempArray(i) = .JReliefValve.ReV
                                    Case Else
                                End Select
                            End If
                        End With
                    Else
                        TempArray(i) = TempValue
                    End If
                Next i

            ' An output type not handled above flags every row in the range, without consulting
            ' the solver or the file.
            Case Else
                For i = StartNum To StopNum
                    TempArray(i) = GetSpecialOutputFlags(3, False)
                Next i

        End Select

    End Sub

End Module
