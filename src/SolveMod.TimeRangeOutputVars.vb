Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    '======================================================================
    'GetMaxMin2D
    '======================================================================
    Public Sub GetMaxMin2D(ByRef TempArray2D As Double(,), ByRef ObjType As COMPDATA.objtypesEnum, ByRef Index As Integer, Optional ByRef MaxVal As Double = 0, Optional ByRef MinVal As Double = 0, Optional ByRef MaxValTime As String = "", Optional ByRef MinValTime As String = "", Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)
        '======================================================================
        'Purpose:  This procedure determines the point and time of the
        '   maximum and minimum values of a parameter, over time and over
        '   distance  for one type of system. It takes the
        '   highest or lowest values between the start and stop time steps.
        '   This procedure uses a system array that stores output values
        '   over time.
        '        INPUT:
        '   TempArray2D              Array() storing one output parameter
        '                            for one structure type over time and
        '                            distance as dimensions 1 and 2, resp.
        '   ObjType                  system structure type identifier code
        '   Index                   index of the structure
        '                           of interest.  Index=0 implies all
        '                           structures.
        '
        '        OUTPUT:
        '   MaxVal                  maximum value of the parameter for all
        '                           points and times in the time range.
        '   MinVal                  minimum value of the parameter for all
        '                           points and times in the time range.
        '   MaxValTime              time for the maximum parameter value.
        '   MinValTime              time for the minimum parameter value.
        '======================================================================
        Dim i As Integer
        Dim ncomp1 As Integer
        Dim ncomp2 As Integer

        ' Start and stop are ByRef, so these defaults and the clamp below are written back to the
        ' caller. A value of -1 means the whole run, from 0 to TotalTimeSteps.
        If timeStepStart = -1 Then
            timeStepStart = 0
        End If

        If TimeStepStop = -1 Then
            TimeStepStop = TransientControl.TotalTimeSteps
        End If

        ' A reversed range collapses to the single start step rather than returning nothing.
        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        ' A positive Index scans that row only. Index 0 scans rows 1 through the count for
        ' ObjType.
        If Index > 0 Then
            'get the output variables for one pipe
            ncomp1 = Index
            ncomp2 = Index
        Else

            'get a set of values
            Select Case ObjType
                Case COMPDATA.objtypesEnum.objtypePipe
                    ncomp1 = 1
                    ncomp2 = GlobalMod.MaxPipeIndex
                Case COMPDATA.objtypesEnum.objtypeJct
                    ncomp1 = 1
                    ncomp2 = GlobalMod.MaxJctIndex
                Case COMPDATA.objtypesEnum.objtypeTankSummary
                    ncomp1 = 1
                    ncomp2 = COMPDATA.NumberOfComponentTypes(2)
                Case COMPDATA.objtypesEnum.objtypePumpSummary
                    ncomp1 = 1
                    ncomp2 = COMPDATA.NumberOfComponentTypes(17)
                Case COMPDATA.objtypesEnum.objtypeValveSummary
                    ncomp1 = 1
                    ncomp2 = COMPDATA.NumberOfComponentTypes(8)
                Case COMPDATA.objtypesEnum.objtypeHexSummary
                    ncomp1 = 1
                    ncomp2 = COMPDATA.NumberOfComponentTypes(15)

            End Select
        End If

        'BRANCH FOR THE ENTIRE TIMEFRAME
        'Intialize the min and max values
        MaxVal = TempArray2D(ncomp1, timeStepStart)
        MinVal = TempArray2D(ncomp1, timeStepStart)
        MaxValTime = GlobalMod.FORMOutput.CurrentTimeText(timeStepStart, False)
        MinValTime = MaxValTime

        'Take the max and min over time and distance
        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            If Index = 0 Then
                For j As Integer = ncomp1 To ncomp2 Step 1
                    ' Strict comparisons keep the earliest time for a tied extreme. The time is
                    ' reported, but not the row it came from.
                    If TempArray2D(j, i) > MaxVal Then
                        MaxVal = TempArray2D(j, i)
                        MaxValTime = GlobalMod.FORMOutput.CurrentTimeText(i, False)
                    End If
                    If TempArray2D(j, i) < MinVal Then
                        MinVal = TempArray2D(j, i)
                        MinValTime = GlobalMod.FORMOutput.CurrentTimeText(i, False)
                    End If
                Next j
            Else
                If TempArray2D(Index, i) > MaxVal Then
                    MaxVal = TempArray2D(Index, i)
                    MaxValTime = GlobalMod.FORMOutput.CurrentTimeText(i, False)
                End If
                If TempArray2D(Index, i) < MinVal Then
                    MinVal = TempArray2D(Index, i)
                    MinValTime = GlobalMod.FORMOutput.CurrentTimeText(i, False)
                End If
            End If
        Next i

    End Sub

    '======================END OF GetMaxMin2D================================================ 

    '======================================================================
    'DBGPrintEqns
    '======================================================================
    Private Sub dbgPrintEqns()
        Dim i As Integer
        Dim str As String

        For i = 1 To NEQNS
        Next
    End Sub

    '======================================================================
    'GetPumpSumOutputVarsTimeRange
    '======================================================================
    Private Sub GetPumpSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowPumpIndex() As Integer, ByRef TempArray2D As Double(,), ByRef OutType As GlobalMod.pumpsumOutputEnum, ByRef Units As String, ByRef Index As Integer, ByRef ViscDataExist As Boolean, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)
        '=================================================
        ' gets pump output variables for ALL pumps or just one pump
        '   INPUT:
        '    NumDataObj            number of rows that must be returned
        '                            (equal to the number of pumps)
        '    PumpIndex               index into PumpObj array for each row
        '    OutType                 index to determine which pump value to get
        '            = 1,         suction pressure, psia
        '            = 2,         discharge pressure, psia
        '            = 3,         flow, gpm
        '            = 4,         density, gm/cc
        '            = 5,         log DP across pump, psi
        '            = 6,         status, NOTE THIS VALUE IS RETURNED AS A DOUBLE AND IT REPRESENTS AN INTEGER
        '            = 7,         speed, rpm
        '            = 8,         drive line torqe, ft-lb
        '            = 9,         developed head, ft
        '            = 10,        N.P.S.H., ft
        '            = 11,        drive line torque, Hp
        '    Units                   pointer to the units to be returned
        '    Index                   row of interest (1 ... NumDataObjs),
        '                            or 0 for all
        '    ViscDataExist           boolean, True if viscosity data exist
        '                            (Set ReportFlow=True to enforce)
        '
        '   INPUT:
        '    ConvertUnits -     boolean, True to convert to user-defined units.
        '               -     Set to False to get variables for
        '                           plotting purposes (very short lists (1(0)
        '   flows problem for zero conditions.
        '
        '   OUTPUT:
        '     TempArray2D            2d output array over time
        '
        '

        Dim i As Integer
        Dim TempArray As Double()

        If timeStepStart = -1 Then
            timeStepStart = 0
        End If

        If TimeStepStop = -1 Then
            TimeStepStop = TransientControl.TotalTimeSteps
        End If

        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        ' The time dimension runs from 0 to TimeStepStop, so the column number is the absolute
        ' step number, as GetMaxMin2D expects. Columns before the start step and between sampled
        ' steps stay 0.
        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ' With a single Index the rows run 0 to Index, and only row Index is filled; the other
            ' rows stay 0.
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For n As Integer = timeStepStart To TimeStepStop Step TransientControl.Frequency
            'Get the output variables for one time
            GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, TempArray, OutType, Units, Index, ViscDataExist, ConvertUnits, n, False)

            'Dimension out the values the table
            If Index = 0 Then
                For i = 1 To NumDataObjs
                    TempArray2D(i, n) = TempArray(i)
                Next i
            Else
                TempArray2D(Index, n) = TempArray(Index)
            End If
        Next n

    End Sub

    ''' <summary>
    ''' Fills ValuesOverTime for one pump over the whole run, indexed by absolute step from 0 to
    ''' NumTimeSteps. It builds a one-row table whose row 1 points at ObjIndex. Steps off the
    ''' Frequency grid stay 0.
    ''' </summary>
    Public Sub GetPumpOutputVarsTimeRangeSinglePump(ByRef ValuesOverTime As Double(), ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef ViscDataExist As Boolean = False)
        Dim j As Integer
        Dim RowPumpIndex() As Integer
        ' Only element 1 of TempArray is read back.
        Dim TempArray(GlobalMod.MaxJctIndex) As Double

        NumTimeSteps = TransientControl.TotalTimeSteps
        ReDim ValuesOverTime(NumTimeSteps)
        ReDim RowPumpIndex(1)
        RowPumpIndex(1) = ObjIndex

        For j = 0 To NumTimeSteps Step TransientControl.Frequency
            GetPumpSumOutputVars(1, RowPumpIndex, TempArray, OutType, Units, 1, ViscDataExist, ConvertUnits, j, True)
            ValuesOverTime(j) = TempArray(1)
        Next j

    End Sub

    '======================================================================
    'GetValveSumOutputVarsTimeRange
    '======================================================================
    Private Sub GetValveSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowValveIndex() As Integer, ByRef TempArray2D As Double(,), ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)
        '=================================================
        ' gets Valve output variables for ALL valves or just one valve
        '   INPUT:
        '    NumDataObj            number of rows that must be returned
        '                            (equal to the number of Valves)
        '    ValveIndex               index into ValveObj array for each row
        '    OutType                 index to determine which Valve value to get
        '           = 0,         upstream static pressure, psia
        '           = 1,         downstream static pressure, psia
        '           = 2,         flow, gpm
        '           = 3,         valve position, %
        '           = 4,         incoming or current angle
        '           = 5,         discharged or desired angle
        '           = 6,         quick close time, sec
        '           = 7,         valve constant units
        '           = 8,         loss
        '           = 9,         Cv
        '           = 10,         head, ft of liquid
        '           = 11,         pressure drop, psi
        '           = 12,         K
        '           = 13,         kc(k*c**2)
        '    Units                   pointer to the units to be returned
        '    Index                   row of interest (1 ... NumDataObjs),
        '                            or 0 for all
        '
        '   INPUT:
        '    ConvertUnits -     boolean, True to convert to user-defined units.
        '               -     Set to False to get variables for
        '                           plotting purposes (very short lists (1(0)
        '   flows problem for zero conditions.
        '
        '   OUTPUT:
        '     TempArray2D            2d output array over time
        '

        Dim ValveFlow As Double
        Dim ValveLoss As Double
        Dim ValveLoss_Dp As Double
        Dim ValvePos As Double
        Dim UsePressure As Boolean
        Dim UseDP As Boolean
        Dim i As Integer
        Dim TempArray As Double()

        If timeStepStart = -1 Then
            timeStepStart = 0
        End If

        If TimeStepStop = -1 Then
            TimeStepStop = TransientControl.TotalTimeSteps
        End If

        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        ' Sizing and filling follow the pump routine: absolute step columns, unsampled columns
        ' left at 0.
        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For n As Integer = timeStepStart To TimeStepStop Step TransientControl.Frequency
            'Get the output variables for one time
            GetValveSumOutputVars(NumDataObjs, RowValveIndex, TempArray, OutType, Units, Index, ConvertUnits, n, False)

            'Dimension out the values the table
            If Index = 0 Then
                For i = 1 To NumDataObjs
                    TempArray2D(i, n) = TempArray(i)
                Next i
            Else
                TempArray2D(Index, n) = TempArray(Index)
            End If
        Next n

    End Sub

    ''' <summary>
    ''' Works like the single-pump routine, for one valve: one-row table, whole run, unsampled steps
    ''' left at 0.
    ''' </summary>
    Public Sub GetValveOutputVarsTimeRangeSingleValve(ByRef ValuesOverTime As Double(), ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True)
        Dim j As Integer
        Dim RowValveIndex() As Integer
        Dim TempArray(GlobalMod.MaxJctIndex) As Double

        NumTimeSteps = TransientControl.TotalTimeSteps
        ReDim ValuesOverTime(NumTimeSteps)
        ReDim RowValveIndex(1)

        RowValveIndex(1) = ObjIndex

        For j = 0 To NumTimeSteps Step TransientControl.Frequency
            GetValveSumOutputVars(1, RowValveIndex, TempArray, OutType, Units, 1, ConvertUnits, j, True)
            ValuesOverTime(j) = TempArray(1)
        Next j

    End Sub
    '======================================================================
    'GetHexSumOutputVarsTimeRange
    '======================================================================
    Private Sub GetHexSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowHexIndex() As Integer, ByRef TempArray2D As Double(,), ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)
        '=================================================
        ' gets Hex output variables for ALL Hexes or just one Hex
        '   INPUT:
        '    NumDataObj            number of rows that must be returned
        '                            (equal to the number of Hexes)
        '    HexIndex               index into HexObj array for each row
        '    OutType                 index to determine which Hex value to get
        '           = 0,      NOT USED
        '           = 1,      exiting hot product temperature, deg F or C
        '           = 2,      exiting cold product temperature, deg F or C
        '           = 4,      cold fluid velocity, fps
        '           = 5,      hot fluid velocity, fps
        '           = 6,      heat transferred by the hex, BTU/sec
        '           = 7,      heat production by the hex, BTU/sec
        '           = 8,      hot fluid mass flowrates, lbs/sec
        '           = 9,      net heat BTU/sec
        '           = 10,     tube side pressure difference, psi
        '           = 11,     shell side pressure difference, psi
        '           = 12,     tube side loss coeff.
        '           = 13,    shell side loss coeff.
        '           = 14,    NTU
        '           = 15,    UA
        '           = 16,    tube Reynold's number
        '           = 17,    jacket Reynold's number
        '           = 18,    tube mass flowrate, lb/sec
        '           = 19,    jacket mass flowrate, lb/sec
        '           = 20,    heat transfer coefficient btu/sec-in2-F
        '           = 21,    overall heat transfer coefficient btu/sec-in2-F
        '           = 22,    exit delta temperature
        '           = 23,    heat transfer coefficient
        '    Units                   pointer to the units to be returned
        '    Index                   row of interest (1 ... NumDataObjs),
        '                            or 0 for all
        '
        '   INPUT:
        '    ConvertUnits -     boolean, True to convert to user-defined units.
        '               -     Set to False to get variables for
        '                           plotting purposes (very short lists (1(0)
        '   flows problem for zero conditions.
        '
        '   OUTPUT:
        '     TempArray2D            2d output array over time
        '
        Dim i As Integer
        Dim TempArray As Double()

        If timeStepStart = -1 Then
            timeStepStart = 0
        End If

        If TimeStepStop = -1 Then
            TimeStepStop = TransientControl.TotalTimeSteps
        End If

        If TimeStepStop < timeStepStart Then
            TimeStepStop = timeStepStart
        End If

        ' Sizing and filling follow the pump routine: absolute step columns, unsampled columns
        ' left at 0.
        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For n As Integer = timeStepStart To TimeStepStop Step TransientControl.Frequency
            'Get the output variables for one time
            GetHexSumOutputVars(NumDataObjs, RowHexIndex, TempArray, OutType, Units, Index, ConvertUnits, n, False)

            'Dimension out the values the table
            If Index = 0 Then
                For i = 1 To NumDataObjs
                    TempArray2D(i, n) = TempArray(i)
                Next i
            Else
                TempArray2D(Index, n) = TempArray(Index)
            End If
        Next n

    End Sub
    ''' <summary>
    ''' Works like the single-pump routine, for one heat exchanger: one-row table, whole run,
    ''' unsampled steps left at 0.
    ''' </summary>
    Public Sub GetHexOutputVarsTimeRangeSingleHex(ByRef ValuesOverTime As Double(), ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True)
        Dim j As Integer
        Dim RowHexIndex() As Integer
        Dim TempArray(GlobalMod.MaxJctIndex) As Double

        NumTimeSteps = TransientControl.TotalTimeSteps
        ReDim ValuesOverTime(NumTimeSteps)
        ReDim RowHexIndex(1)

        RowHexIndex(1) = ObjIndex

        For j = 0 To NumTimeSteps Step TransientControl.Frequency
            GetHexSumOutputVars(1, RowHexIndex, TempArray, OutType, Units, 1, ConvertUnits, j, True)
            ValuesOverTime(j) = TempArray(1)
        Next j

    End Sub


    '''''''''''''''''''''''''''''''''''
    Private Function CheckValveStateChange(ByRef JctIndex As Integer) As Boolean
        '''''''''''''''''''''''''''''''''
        ' PURPOSE: to see if check valve (junction) is expiriencing state change
        '   with new solution
        '''''''''''''''''''''''''''''''''
        Dim setCloseFlow As Boolean
        Dim InLeg As Integer
        Dim PipeIndex1 As Integer
        Dim PipeIndex2 As Integer
        Dim VelocitySolver As Double
        Dim DensitySolver As Double
        Dim OutletPressure As Single
        Dim InletPressure As Single
        With JctObj(JctIndex)


            ' Only a JctType 10 junction can return True. State 0 is tested for closing and state
            ' 1 for reopening; any other state returns False.
            CheckValveStateChange = False

            'check valves and OK valves are treated as check valves
            If (.JctType <> 10) Then
                Exit Function
            Else

                InLeg = .JctInWhichLeg
                'added 8/8/02 to insure that the fluid type exists
                PipeIndex1 = .PipeIndex(2)

                ' Density is taken at position 1 of PipeIndex(2) using the magnitude of the inlet
                ' leg flow, so reversed flow gives the same density as forward flow.
                DensitySolver = SOLVMOD2.DensityStaticInPipe(PipeIndex1, 1, CDbl(Math.Abs(SolverLegObj(InLeg).FlowLeg)))
                'Calculate the Close Flowrate in Solver Units
                .JCheckValve.CloseFlowrateSolver = CSng(.JCheckValve.CloseVelocity * UNITS.Convert_to_FPS(.JCheckValve.CloseVelocityUnits) * DensitySolver * PipeObj(PipeIndex1).Area(GlobalMod.diaChangeEnum.diaSolverReduced))

                Select Case .JCheckValve.ValveState

                    Case 0
                        'added the second check to avoid instability resulting from normal flow
                        'control behavior.
                        If .SpecialCondition = 2 Then

                            'do not modify the valve state, transfer flow check is
                            'performed in the solver

                        ElseIf .JCheckValve.ValveInertiaModel = CJctCheckValve.checkvalveInertiaType.SwingCheck Then
                            ' A swing check already flagged as closed on torque changes state
                            ' regardless of flow.
                            If .JCheckValve.SwingCheckValveClosedOnTorque Then
                                CheckValveStateChange = True
                            Else
                                'The swing check closes if the flowrate
                                'is less than or equal to zero
                                If InLeg > 0 Then
                                    ' Without that flag the swing check closes at zero or reversed
                                    ' inlet leg flow. An InLeg of 0 never triggers it.
                                    If SolverLegObj(InLeg).FlowLeg <= 0.0# Then
                                        CheckValveStateChange = True
                                    End If
                                End If
                            End If
                        Else
                            'check
                            'for virtual legs where legflowrate is zero
                            If InLeg = 0 Then GoTo SubExit
                            ' The leg flow is multiplied by the leg's entry for the upstream pipe
                            ' before it is compared with the close flowrate. A change needs all
                            ' three: the flow at or below the threshold, LegType below 8, and
                            ' SpecialConditionSolver equal to 0. VB And evaluates every term even
                            ' when an earlier one is False.
                            If ((SolverLegObj(InLeg).FlowLeg * SolverLegObj(InLeg)(.PipeIndex(1))) <= .JCheckValve.CloseFlowrateSolver) And (CInt(SolverLegObj(InLeg).LegType) < 8) And .SpecialConditionSolver = 0 Then
                                CheckValveStateChange = True
                            End If
                        End If
                    Case 1
                        'excluded from analyis types because use of this
                        'type of logic created instability
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            InletPressure = CSng(PipeObj(.PipeIndex(1)).OutputPressureStag(2))
                            OutletPressure = CSng(PipeObj(.PipeIndex(2)).OutputPressureStag(1))
                            ' The stagnation pressure at the outlet end of the upstream pipe must
                            ' exceed that at the inlet end of the downstream pipe by more than
                            ' DeltaPressureSolver. SpecialConditionSolver must also be 0.
                            If ((InletPressure - OutletPressure) > (.JCheckValve.DeltaPressureSolver)) And .SpecialConditionSolver = 0 Then
                                CheckValveStateChange = True
                            End If
                        End If

                End Select
            End If


        End With

SubExit:

    End Function
    Private Function ReliefValveStateChange(ByRef JctIndex As Integer, Optional ByRef TempPres As Single = 0) As Boolean

        ''''''
        'Pupose:  This function Handles relief valve state change logic
        ' Preserve (+/-) sign of DP for Spray Valves
        '''''''''''''''''''''''''''''''''''
        'Input:   JctIndex              jct # to work on
        '
        Dim PressureDiff As Single
        Dim PipeIndex1 As Integer
        Dim PipeIndex2 As Integer
        Dim PHeader As Single
        Dim VelocitySolver As Double
        Dim VHeader As Single
        Dim DensitySolver As Double

        ' TempPres is overwritten. On return it holds the sensed pressure. When a change is found
        ' and CrackPressureType is 1, it instead holds that pressure or difference converted to
        ' the crack, blowdown or remote setpoint units. The caller's value survives only for a
        ' non-relief junction or a frozen valve.
        ReliefValveStateChange = False

        'IF it is not a relief valve then exit the function
        With JctObj(JctIndex)

            ' Only JctType 21 is handled. Any other junction, and any ValveType other than 1 to 3,
            ' returns False.
            If (.JctType <> 21) Then Exit Function

            'If the valve state and the handle movement is frozen
            'then we will avoid all calculations and
            'the hammer blow is completely ignored
            With .JReliefValve

                ' Leaving here skips the pressure read, so TempPres keeps the caller's value and
                ' the result stays False.
                If (.ValveState = 0 And .ClosingType = 3) Then GoTo exitsub
            End With

            'FOR MOST CONTROL PARAMETERS ThE RIGHT PRESSURE SHOULD HAVE
            ' ALREADY BEEN SET

            If JctObj(JctIndex).JReliefValve.UseRemoteSensing Then
                'GET THE PRESSURE VALUE FROM ANOTHER PIPE
                With JctObj(JctIndex).JReliefValve

                    ' Remote sensing reads static pressure, not stagnation pressure, at the
                    ' location in the remote pipe given by RemoteLocationType.
                    TempPres = CSng(PipeObj(PipeIndexFromTag(.RemotePipeNumber)).OutputPressureStatic(.RemoteLocationType))

                End With
            Else
                PipeIndex1 = .PipeIndex(1)
                ' GET THE STATIC OR STAG. PRESSURE AS THE FLOW IS COMING IN
                With PipeObj(PipeIndex1)

                    ' The sensed pressure is the stagnation pressure at whichever end of the inlet
                    ' pipe touches this junction. That is end 2 when this junction is the pipe's
                    ' downstream junction, and end 1 otherwise.
                    If .DownstreamJctIndex = JctIndex Then
                        TempPres = CSng(PipeObj(PipeIndex1).OutputPressureStag(2))
                    Else
                        TempPres = CSng(PipeObj(PipeIndex1).OutputPressureStag(1))
                    End If
                End With
            End If

            With JctObj(JctIndex).JReliefValve
                Select Case .ValveType

                    Case 1
                        ' PSV
                        If (.Balanced = False) Then
                            PipeIndex1 = JctObj(JctIndex).PipeIndex(1)
                            PipeIndex2 = JctObj(JctIndex).PipeIndex(2)
                            ' The unbalanced PSV always takes the stagnation pressure at end 2 of
                            ' pipe 1 minus that at end 1 of pipe 2. It does this whichever end the
                            ' sensing branch above chose for TempPres.
                            PressureDiff = CSng(PipeObj(PipeIndex1).OutputPressureStag(2) - PipeObj(PipeIndex2).OutputPressureStag(1))

                            'logic for valve opening
                            If (PressureDiff >= .PrCrackDiff And .ValveState = 1) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        ' Pressure differences convert from psid and header
                                        ' pressures from psia. CrackPressureType 0 leaves TempPres
                                        ' as the sensed pressure.
                                        TempPres = UNITS.ConvertPressure(PressureDiff, "psid", .CrackPressureUnits, -1.0!)
                                End Select
                                'logic for valve closing
                            ElseIf (PressureDiff < .PrBlowdownDiff And .ValveState = 0) And JctObj(JctIndex).SpecialConditionSolver = 0 Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PressureDiff, "psid", .BlowdownPressureUnits, -1.0!)
                                End Select
                            End If
                        Else
                            ' Balanced PILOT OPERATED PSV
                            PipeIndex1 = JctObj(JctIndex).PipeIndex(1)
                            ' option to use a remote setpoint device
                            If (.UseRemoteSensing) Then
                                ' The balanced PSV compares absolute static header pressure. It
                                ' reads end 2 of the inlet pipe unless remote sensing is on, and
                                ' it ignores the TempPres read above.
                                PHEADER = CSng(PipeObj(PipeIndexFromTag(.RemotePipeNumber)).OutputPressureStatic(.RemoteLocationType))
                            Else
                                PHEADER = CSng(PipeObj(PipeIndex1).OutputPressureStatic(2))
                            End If
                            'logic for valve opening
                            If (PHEADER > .PrCrack And .ValveState = 1) Then
                                ' rv "OPENED ON HIGH PRESSURE " IMPLIES SURGE ANTICIPATION
                                ' (vs high pressure which is no anticipator)
                                If (.UseSurgeAnticipation And PHEADER <= .PrCrackLow) Then
                                    .OpenedOnLowPressure = True
                                    .OpenedOnHighPressure = False
                                Else
                                    .OpenedOnLowPressure = False
                                    .OpenedOnHighPressure = True
                                End If
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        If (.UseRemoteSensing) Then
                                            TempPres = UNITS.ConvertPressure(PHEADER, "psia", .RemoteSetpointHighUnits, -1.0!)
                                        Else
                                            TempPres = UNITS.ConvertPressure(PHEADER, "psia", .CrackPressureUnits, -1.0!)
                                        End If
                                End Select
                                'logic for valve closing
                            ElseIf ((PHEADER < .PrBlowdown) And (.ValveState = 0) And (JctObj(JctIndex).SpecialConditionSolver = 0)) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PHEADER, "psia", .BlowdownPressureUnits, -1.0!)
                                End Select
                            End If
                        End If

                    Case 2
                        ' SRV
                        If (.Balanced = False) Then
                            ' P_Exit is indexed by junction number, so it must cover this
                            ' junction's index before this runs.
                            PressureDiff = TempPres - P_Exit(JctIndex)

                            'logic for valve opening
                            If (PressureDiff > .PrCrackDiff And .ValveState = 1) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PressureDiff, "psid", .CrackPressureUnits, -1.0!)
                                End Select
                                'logic for valve closing
                            ElseIf (PressureDiff < .PrBlowdownDiff And .ValveState = 0 And JctObj(JctIndex).SpecialConditionSolver = 0) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PressureDiff, "psid", .BlowdownPressureUnits, -1.0!)
                                End Select
                            End If
                            ' BALANCED SRV
                        Else
                            ' The balanced SRV and the balanced vacuum breaker both use the
                            ' pressure sensed above as the header pressure: inlet-end stagnation
                            ' or remote static.
                            PHEADER = TempPres
                            'logic for valve opening
                            If (PHEADER > .PrCrack And .ValveState = 1) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        If (.UseRemoteSensing) Then
                                            TempPres = UNITS.ConvertPressure(PHEADER, "psia", .RemoteSetpointHighUnits, -1.0!)
                                        Else
                                            TempPres = UNITS.ConvertPressure(PHEADER, "psia", .CrackPressureUnits, -1.0!)
                                        End If
                                End Select
                                'logic for valve closing
                            ElseIf (PHEADER < .PrBlowdown And .ValveState = 0 And JctObj(JctIndex).SpecialConditionSolver = 0) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PHEADER, "psia", .BlowdownPressureUnits, -1.0!)
                                End Select
                            End If
                        End If

                    Case 3
                        ' NOW HANDLE THE VACUUM BREAKER
                        If (.Balanced = False) Then

                            ' Preserve (+/-) sign for SprayValves
                            If .ValveState = 1 Then
                                ' In state 1 the difference is the junction's own stagnation
                                ' pressure less P_Exit.
                                PressureDiff = CSng(JctObj(JctIndex).OutputPressureStag - P_Exit(JctIndex))
                            Else
                                ' When the valve is not in state 1 the difference comes from the
                                ' spray flow: RSpray times MDotSpray squared, with Math.Sign
                                ' putting back the direction the square drops. For RSpray 2 and
                                ' MDotSpray -3 this gives 2 * 9 * -1 = -18. A zero spray flow
                                ' gives 0.
                                PressureDiff = CSng(.RSpray * (.MDotSpray ^ 2) * Math.Sign(.MDotSpray))
                            End If
                            PipeIndex1 = JctObj(JctIndex).PipeIndex(1)

                            'logic for valve opening
                            If (PressureDiff > .PrCrackDiff And .ValveState = 1) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True

                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PressureDiff, "psid", .CrackPressureUnits, -1.0!)
                                End Select
                                'logic for valve closing
                            ElseIf (PressureDiff < .PrBlowdownDiff And .ValveState = 0 And JctObj(JctIndex).SpecialConditionSolver = 0) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PressureDiff, "psid", .BlowdownPressureUnits, -1.0!)
                                End Select
                            End If
                        Else ' pressure in header is constant
                            PHEADER = TempPres
                            PipeIndex1 = JctObj(JctIndex).PipeIndex(1)
                            'logic for valve opening
                            If (PHEADER > .PrCrack And .ValveState = 1) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        If (.UseRemoteSensing) Then
                                            TempPres = UNITS.ConvertPressure(PHEADER, "psia", .RemoteSetpointHighUnits, -1.0!)
                                        Else
                                            TempPres = UNITS.ConvertPressure(PHEADER, "psia", .CrackPressureUnits, -1.0!)
                                        End If
                                End Select
                                'logic for valve closing
                            ElseIf ((PHEADER < .PrBlowdown) And (.ValveState = 0) And (JctObj(JctIndex).SpecialConditionSolver = 0)) Then
                                'indicate that a change has occurred
                                ReliefValveStateChange = True
                                Select Case .CrackPressureType
                                    Case 0
                                    Case 1
                                        TempPres = UNITS.ConvertPressure(PHEADER, "psia", .BlowdownPressureUnits, -1.0!)
                                End Select
                            End If
                        End If
                End Select
            End With
        End With
        ' The label below is reached only from the frozen-valve jump. Both exits return the value
        ' already set.
        Exit Function
exitsub:
    End Function

End Module
