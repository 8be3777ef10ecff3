' Helpers called around the network solver. They link heat exchangers thermally, refresh pump and
' compressor solver data, report goal-seek and pipe temperature-limit problems in the output
' form's warning list, read a minimum settling velocity from digitised nomograph tables, and
' measure flow imbalance at a junction. All of them work on module-level state shared with the
' solver: junctions in JctObj, pipes in PipeObj, solver legs in SolverLegObj, and model settings
' in COMPDATA. The heat exchanger, compressor and temperature routines read pipe Output* fields,
' so they act on whatever results those pipes hold when they are called. Option Compare Text makes
' string comparisons in this file case-insensitive.
Option Compare Text
Partial Module SolveMod


#Region "  ==========================================   Solution Controls   ================================================="
    '------------------------------------------------------------------------------------------------------------------------
    ' ====== Solution Variables ===========================================
    '------------------------------------------------------------------------------------------------------------------------
    ' These variables have values used by the Solver Routines. Some of
    '  these variables are supplied via the Solution Control Form.
    '------------------------------------------------------------------------------------------------------------------------
#End Region
    ''' <summary>
    ''' Copies the second-stream inputs (flow, inlet stagnation temperature, specific heat and
    ''' capacity rate) from a linked exchanger's pipes into each linking heat exchanger. A positive
    ''' JctIndex limits the update to that one junction, and the routine returns without change if
    ''' that junction is not a heat exchanger. Zero updates every heat exchanger. JctIndex is only
    ''' read, never reassigned.
    ''' </summary>
    Public Sub UpdateThermalLinkHex(Optional ByRef JctIndex As Integer = 0)

        ' A thermal link needs a second heat exchanger, so with zero or one exchanger in the model
        ' there is nothing to link.
        If COMPDATA.NumberOfComponentTypes(CurrentComponentType.HeatExch) <= 1 Then Return

        Dim N As Integer

        If JctIndex > 0 Then
            If JctObj(JctIndex).JctType <> CurrentComponentType.HeatExch Then
                Exit Sub
            End If
        End If

        ' Holds junction indices for the loop below. It is 1-based, and element 0 is allocated but
        ' never used.
        Dim ThermalLinkFreIndex() As Integer
        Dim StartIndex As Integer
        Dim StopIndex As Integer
        If JctIndex > 0 Then
            StartIndex = 1
            StopIndex = StartIndex
            ReDim ThermalLinkFreIndex(StopIndex)
            ThermalLinkFreIndex(1) = JctIndex
        Else
            ' In the all-exchangers case, entry N is the parent junction of the Nth heat exchanger
            ' proxy, so the loop below always addresses JctObj by its real junction index.
            StartIndex = 1
            StopIndex = COMPDATA.NumberOfComponentTypes(CurrentComponentType.HeatExch)
            ReDim ThermalLinkFreIndex(StopIndex)
            '  Set pointer to array of Heat Exch Jcts
            For N = StartIndex To StopIndex
                ThermalLinkFreIndex(N) = JctHeatExch(N).JHeatExch.ParentJctIndex
            Next
        End If

        For N = StartIndex To StopIndex
            With JctObj(ThermalLinkFreIndex(N)).JHeatExch

                ' Links are processed only when a target exchanger number is set and the linking
                ' junction has no special condition. Both sides of the And are evaluated.
                If .LinkThermalToHexNumber > 0 And JctObj(ThermalLinkFreIndex(N)).SpecialCondition = SpecialConditionEnum.None Then
                    ' The tag-to-index lookup runs only while the cached index is not positive.
                    ' After one successful resolution, later calls reuse the stored index.
                    If .LinkThermalToHexIndex <= 0 Then
                        .LinkThermalToHexIndex = JctIndexFromTag(.LinkThermalToHexNumber)
                    End If
                    ' The linked exchanger must also be free of special conditions. An unresolved
                    ' tag (index not positive) leaves every second-stream field as it was.
                    If .LinkThermalToHexIndex > 0 And JctObj(.LinkThermalToHexIndex).SpecialCondition = SpecialConditionEnum.None Then
                        ' The pipe on end j1 of the linked exchanger feeds the flow and inlet
                        ' temperature. The pipe on end j2 is used only for averaging static
                        ' conditions.
                        Dim HexPipeIndex As Integer = JctObj(.LinkThermalToHexIndex).PipeIndex(JctEndNumEnum.j1)
                        Dim HexOutLetPipeIndex As Integer = JctObj(.LinkThermalToHexIndex).PipeIndex(JctEndNumEnum.j2)
                        ' FindPipeEndpoint gives which end of each pipe touches the linked
                        ' junction, so the temperature and pressure reads below come from the end
                        ' next to the exchanger.
                        Dim HexPipeFreIndex As Integer = FindPipeEndpoint(HexPipeIndex, .LinkThermalToHexIndex)
                        Dim HexOutLetPipeFreIndex As Integer = FindPipeEndpoint(HexOutLetPipeIndex, .LinkThermalToHexIndex)
                        .SecondFlowRateSolver = PipeObj(HexPipeIndex).OutputFlowPipe
                        .SecondInletTempSolver = PipeObj(HexPipeIndex).OutputTemperatureStag(HexPipeFreIndex)
                        Dim JctInletStaticTemp As Double
                        Dim JctOutletStaticPress As Double


                        ' Specific heat is evaluated at the mean of the static temperatures and
                        ' the mean of the static pressures at the exchanger's inlet and outlet
                        ' pipe ends, rather than at inlet conditions alone.
                        JctInletStaticTemp = Avg_D(PipeObj(HexPipeIndex).OutputTemperatureStatic(HexPipeFreIndex), PipeObj(HexOutLetPipeIndex).OutputTemperatureStatic(HexOutLetPipeFreIndex))
                        JctOutletStaticPress = Avg_D(PipeObj(HexPipeIndex).OutputPressureStatic(HexPipeFreIndex), PipeObj(HexOutLetPipeIndex).OutputPressureStatic(HexOutLetPipeFreIndex))

                        .SecondSpecificHeatSolver = CP_Arrow(HexPipeIndex, JctInletStaticTemp, JctOutletStaticPress)

                        ' The capacity rate is flow times specific heat. For example, a flow of 2
                        ' and a specific heat of 1000 give HexCSecond = 2000, in whatever units
                        ' the pipe outputs and CP_Arrow use.
                        .HexCSecond = .SecondFlowRateSolver * .SecondSpecificHeatSolver
                        .HexInletTemp = .SecondInletTempSolver
                    End If
                End If
            End With
        Next
    End Sub
    Private Function AssignMultiFluidIndices(Optional ByRef ShowFormIterateMessages As Boolean = False) As Boolean
        Dim FluidFile(1) As String
        Dim NewForm As New InfoForm
        Return True
    End Function
    ''' <summary>
    ''' Passes ForceUpdate to InitializeSolverVariables on every pump proxy, from 1 to the model's
    ''' pump count.
    ''' </summary>
    Private Sub UpdatePumpData(ByRef ForceUpdate As Boolean)
        Dim JctProxyIndex As Integer
        For JctProxyIndex = 1 To COMPDATA.NumberOfComponentTypes(CurrentComponentType.Pump)
            Dim PumpObj = JctPump(JctProxyIndex).JPump
            PumpObj.InitializeSolverVariables(ForceUpdate)
        Next
    End Sub
    ''' <summary>
    ''' Refreshes the best-efficiency-point data of compressors whose power is specified. JctIndex 0
    ''' scans junctions 1 to MaxJctIndex, and any other value scans just that junction.
    ''' </summary>
    Private Sub UpdateCompressorBEP(Optional ByVal JctIndex As Integer = 0)
        Dim StartIndex As Integer
        Dim StopIndex As Integer
        If JctIndex = 0 Then
            StartIndex = 1
            StopIndex = MaxJctIndex
        Else
            StartIndex = JctIndex
            StopIndex = JctIndex
        End If
        Dim N As Integer
        For N = StartIndex To StopIndex
            ' Only junctions of pump type are examined. Among them, only the compressor type with
            ' the Specify power type is updated.
            If JctObj(N).JctType = CurrentComponentType.Pump Then
                With JctObj(N).JPump
                    If .PumpType = PumpTypeEnum.Compressor And .PowerType = PumpPowerTypeEnum.Specify Then
                        ' The density passed is the static density at the j2 end of the pipe
                        ' attached to the compressor's j1 end.
                        .UpdateBEP(.CurrentConfig, 0, PipeObj(JctObj(N).PipeIndex(JctEndNumEnum.j1)).OutputRhoStatic(JctEndNumEnum.j2), 100)
                    End If
                End With
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lists a warning for each applied goal-seek-and-control goal whose result check fails, then
    ''' adds one recommendation line if any warning was added.
    ''' </summary>
    Private Sub CheckGSCResults()
        Try
            ' Nothing is checked unless goal seek and control access is set to use. In that case
            ' the earlier GSCWarning flag is left untouched.
            If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Exit Sub
            '  Turn off previous warning condition
            FORMOutput.GSCWarning = False

            Dim Index As Integer
            Dim GoalObj As CgscGoal
            Dim WarningAdded As Boolean = False
            Dim Message As String
            Dim Warning As String
            ' Goals are 1-based, from 1 to GSCManager.NumGoals. Goals with Apply False are
            ' skipped.
            For Index = 1 To GSCManager.NumGoals
                GoalObj = GSCManager.GoalObj(Index)
                If GoalObj.Apply Then
                    ' CheckGoalResult returns False on failure and supplies the warning text
                    ' through its argument, which is then prefixed with the localised WARNING tag.
                    If Not GoalObj.CheckGoalResult(Warning) Then
                        ' WarningAdded makes the blank separator line appear once, before the
                        ' first failing goal only, however many goals fail.
                        If Not WarningAdded Then
                            With FORMOutput
                                AddBlankLineIfNeeded(.LST_GeneralWarnings)
                            End With
                            WarningAdded = True
                        End If
                        Message = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & Warning
                        FORMOutput.LST_GeneralWarnings.Items.Add(Message)
                        ' Every failing goal sets the output form's warning level to 3, the same
                        ' level that the temperature limit check sets.
                        FORMOutput.WarningLevel = 3 'CheckErrors.ErrorMessageEnum.warningMessageFatal
                    End If
                End If
            Next
            If WarningAdded Then
                FORMOutput.GSCWarning = True
                Message = "It is recommended that Solution Control tolerances or Goal Seek and Control numerical parameters be adjusted. Press the xxxx key to automatically adjust parameters."
                ' GetLangString receives F2 as the value for the xxxx placeholder in the
                ' translated recommendation text.
                Message = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, Message, "F2")
                Message = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "RECOMMENDATION") & "*** " & Message
                FORMOutput.LST_GeneralWarnings.Items.Add(Message)
            End If
        Catch ex As Exception
            ' Any exception is logged and swallowed. Warning lines already added stay in the list,
            ' and GSCWarning may remain False.
            CommonFiles.WriteLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns immediately in EXE mode. Otherwise it only opens With blocks on pipes 82, 18 and 23
    ''' in turn.
    ''' </summary>
    Private Sub DbgPrintOutput()

        If EXE_Mode = True Then Exit Sub
        ' The following are Pipe indexes
        '   Warning!!! These numbers can change!!
        Dim Index As Integer

        '   Compressor Discharge Header
        Index = 82
        With PipeObj(Index)
        End With
        '  Fuel Cell Anode Outlet
        Index = 18
        With PipeObj(Index)
        End With
        '  Fuel Cell Cathode Outlet
        Index = 23
        With PipeObj(Index)
        End With

    End Sub
    Public Sub DbgPrintOpenLegsWithSmallFlow(Optional ByRef FlowVal As Single = 0)
        Dim N As Integer
        Dim LegObj As CLegObject


        For N = 1 To NumSolverLegObjs
            LegObj = SolverLegObj(N)
            With LegObj
                If .LegType < 8 And Math.Abs(.FlowLeg) <= FlowVal Then
                End If
            End With
        Next
        Exit Sub
    End Sub
    Private Sub TankBalanceCalc(ByRef JctIndex As Integer, ByRef VolFlowIn As Single, ByRef LevelChange As Single, ByRef SpecialConditionChange As Boolean, Optional ByRef AllowSpecialConditionChange As Boolean = True)
    End Sub

    ''' <summary>
    ''' Returns True only when output exists and NEQNS is zero. Without output it returns False even
    ''' if NEQNS is zero.
    ''' </summary>
    Public Function ModelIsSinglePath() As Boolean

        If Not COMPDATA.OutputData.IsThereOutput Then
            Return False
        ElseIf NEQNS = 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Delegates entirely to UpdateSprayJcts_Arrow.
    ''' </summary>
    Private Sub UpdateSprayJcts()
        UpdateSprayJcts_Arrow()
    End Sub
    Private Sub CheckTemperatureLimits()
        ' ========================================================================================
        ' This sub warns users if any pipe output temperature reaches or passes the specified
        '  maximum or minimum temperature limit. The check is done for the inlet and outlet
        '  temperatures of every pipe.
        '========================================================================================
        If COMPDATA.SystemData.VariableProperties <= 1 Then Exit Sub
        With COMPDATA.SolutionData
            ' A limit below -9999 counts as unset. The check is skipped only when both the maximum
            ' and the minimum are unset.
            If .MaxTemperatureLimit < -9999 And .MinTemperatureLimit < -9999 Then Exit Sub
        End With
        Dim ShowWarningMax As Boolean
        Dim ShowWarningMin As Boolean
        Dim WarningPrinted As Boolean = False
        Dim Index1 As Integer
        ' Pipes are scanned from 1 to MaxPipeIndex. Each pipe gets at most one maximum message and
        ' one minimum message, even when both of its ends cross a limit.
        For Index1 = 1 To MaxPipeIndex
            ' The flags are cleared for every pipe, so one pipe's result never carries over to the
            ' next.
            ShowWarningMax = False
            ShowWarningMin = False
            With PipeObj(Index1)
                Dim Index2 As Integer
                ' Both ends are checked. A temperature within NearRealNumbers of a limit also
                ' triggers the warning, so reaching the limit counts, not just passing it.
                For Index2 = 1 To 2
                    ' These comparisons use the unqualified MaxTemperatureLimit and
                    ' MinTemperatureLimit, while the message text reports the values stored in
                    ' COMPDATA.SolutionData.
                    If NearRealNumbers(.OutputPipeTemperature(Index2), MaxTemperatureLimit) Or _
                       .OutputPipeTemperature(Index2) > MaxTemperatureLimit Then ShowWarningMax = True

                    If NearRealNumbers(.OutputPipeTemperature(Index2), MinTemperatureLimit) Or _
                       .OutputPipeTemperature(Index2) < MinTemperatureLimit Then ShowWarningMin = True
                Next

                If ShowWarningMax Then
                    Dim Message As String
                    ' WarningPrinted is shared by the maximum and minimum messages and by all
                    ' pipes. Only the first message of the whole scan is preceded by a blank line,
                    ' and that first message also raises the warning level.
                    If Not WarningPrinted Then
                        FORMOutput.WarningLevel = 3 'CheckErrors.ErrorMessageEnum.warningMessageFatal
                        FORMOutput.LST_GeneralWarnings.Items.Add("")
                    End If
                    Message = "Pipe xxxx temperature is equal to or greater than the maximum " &
                                    "temperature limit of yyyy set by the user in Solution Control. " &
                                    "Results may be incorrect."
                    ' The xxxx placeholder is filled with the pipe's number and name. The yyyy
                    ' placeholder is filled with the limit and its units.
                    Message = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, Message,
                                                    .NumberAndName(),
                                                    CStr(COMPDATA.SolutionData.MaxTemperatureLimit) & " " & COMPDATA.SolutionData.MaxMinTemperatureLimitUnits)
                    Message = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & Message
                    FORMOutput.LST_GeneralWarnings.Items.Add(Message)
                    WarningPrinted = True
                End If
                If ShowWarningMin Then
                    Dim Message As String
                    If Not WarningPrinted Then
                        FORMOutput.WarningLevel = 3 'CheckErrors.ErrorMessageEnum.warningMessageFatal
                        FORMOutput.LST_GeneralWarnings.Items.Add("")
                    End If
                    Message = "Pipe xxxx temperature is equal to or less than the minimum " &
                                    "temperature limit of yyyy set by the user in Solution Control. " &
                                    "Results may be incorrect."
                    Message = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, Message,
                                                    .NumberAndName(),
                                                    CStr(COMPDATA.SolutionData.MinTemperatureLimit) & " " & COMPDATA.SolutionData.MaxMinTemperatureLimitUnits)
                    Message = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & Message
                    FORMOutput.LST_GeneralWarnings.Items.Add(Message)
                    WarningPrinted = True

                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Writes a numbered header for each solver leg and then asks the leg to print itself. The
    ''' header goes to the debug file only when SendToGenDebugFile is True, while the leg's own
    ''' printing always receives the same flag.
    ''' </summary>
    Public Sub dbgPrintLegObjList(SendToGenDebugFile As Boolean)
        Dim LegIndex As Integer
        Dim Message As String
        For LegIndex = 1 To NumSolverLegObjs
            Message = "==== Leg #" & ToSTR(LegIndex) & " ===="
            If SendToGenDebugFile Then
                WriteDebugLineToFile(Message)
            End If
            SolverLegObj(LegIndex).dbgPrintObjList(SendToGenDebugFile)
        Next
    End Sub
    ''' <summary>
    ''' Reads a minimum velocity from two chained nomographs stored as tables. It maps the inputs
    ''' onto chart axes by table interpolation, draws straight lines between axis points, and reads
    ''' the crossing on a result axis. Any input that is not positive returns 0 before any table is
    ''' built.
    ''' </summary>
    Public Function GetVSMFromNomograph(LocalPipeDiaMeters As Single, LocalParticleSize As Single, LocalParticleSG As Single) As Single
        If LocalPipeDiaMeters <= 0 Or LocalParticleSize <= 0 Or LocalParticleSG <= 0 Then Return 0

        ' Find Vsm from the "settling velocity vs. Diameter" nomograph in Crane
        '  This information is necessary for flow at minimum velocity calculations
        '  Enter pipe diameter and particle size to get the settling velocity.
        '  Then using settling velocity from first nomograph, enter the second
        '  nomograph at the particle SG to get Vsm.
        Dim SetVel1(0 To 36) As Single ' Settling Velocity nomograph data from Crane manual
        ' These arrays are rebuilt on every call. Index 0 of each is never assigned and stays
        ' zero, which is why each lookup below avoids it.
        Dim PipeDia31(0 To 36) As Integer ' Pipe Diameter (meters) * 3.1 * 10^5
        Dim ParamVel1(0 To 33) As Single  ' Relative Velocity / Settling Velocity   (P &1)
        Dim NonDimSpd1(0 To 33) As Integer
        Dim NonDimSpd2(0 To 33) As Integer

        Dim VelData2(0 To 20) As Single ' Particle Size and Settling Velocity *10^3   Example: 20 x 10^-6 meters = 20*10^-3
        Dim SG1(0 To 32) As Single
        Dim NonDimSpeed3(0 To 20) As Integer
        Dim NonDimSpdT3(0 To 32) As Integer
        Dim NonDimSpdT3Bend(0 To 32) As Integer
        Dim NonDimSpdT4(0 To 20) As Integer

        Dim I As Single
        Dim I1 As Single
        Dim Slope As Single

        Dim PipeDia31Mod As Single
        Dim PD31FromChart As Single
        Dim Spd1Mod As Single
        Dim Spd2Mod As Single
        Dim PD31Known As Single
        Dim PD31Compare As Single

        Dim ParticleSizeVSM As Single
        Dim SGSpd3 As Single
        Dim SGSpd3Bend As Single
        Dim PD31KnownSG As Single
        Dim PVFromSG2 As Single
        Dim ParticleVSM As Single

        ' SetVel1 rises from 0.1 to 1.0 over 36 entries. It is the table the pipe diameter
        ' argument is located in, and PipeDia31 supplies the paired chart positions.
        SetVel1(1) = 0.1   ' Settling Velocity (meters per second)
        SetVel1(2) = 0.11
        SetVel1(3) = 0.12
        SetVel1(4) = 0.13
        SetVel1(5) = 0.14
        SetVel1(6) = 0.15
        SetVel1(7) = 0.16
        SetVel1(8) = 0.17
        SetVel1(9) = 0.18
        SetVel1(10) = 0.19
        SetVel1(11) = 0.2
        SetVel1(12) = 0.21
        SetVel1(13) = 0.22
        SetVel1(14) = 0.23
        SetVel1(15) = 0.24
        SetVel1(16) = 0.25
        SetVel1(17) = 0.26
        SetVel1(18) = 0.27
        SetVel1(19) = 0.28
        SetVel1(20) = 0.29
        SetVel1(21) = 0.3
        SetVel1(22) = 0.32
        SetVel1(23) = 0.34
        SetVel1(24) = 0.36
        SetVel1(25) = 0.38
        SetVel1(26) = 0.4
        SetVel1(27) = 0.42
        SetVel1(28) = 0.44
        SetVel1(29) = 0.46
        SetVel1(30) = 0.48
        SetVel1(31) = 0.5
        SetVel1(32) = 0.6
        SetVel1(33) = 0.7
        SetVel1(34) = 0.8
        SetVel1(35) = 0.9
        SetVel1(36) = 1.0

        PipeDia31(1) = 298 '  Pipe Diameter (meters) * 3.1 * 10^5
        PipeDia31(2) = 570
        PipeDia31(3) = 836
        PipeDia31(4) = 1066
        PipeDia31(5) = 1270
        PipeDia31(6) = 1476
        PipeDia31(7) = 1608
        PipeDia31(8) = 1750
        PipeDia31(9) = 1880
        PipeDia31(10) = 2004
        PipeDia31(11) = 2110
        PipeDia31(12) = 2212
        PipeDia31(13) = 2304
        PipeDia31(14) = 2386
        PipeDia31(15) = 2466
        PipeDia31(16) = 2540
        PipeDia31(17) = 2608
        PipeDia31(18) = 2674
        PipeDia31(19) = 2734
        PipeDia31(20) = 2792
        PipeDia31(21) = 2848
        PipeDia31(22) = 2940
        PipeDia31(23) = 3028
        PipeDia31(24) = 3114
        PipeDia31(25) = 3182
        PipeDia31(26) = 3254
        PipeDia31(27) = 3312
        PipeDia31(28) = 3370
        PipeDia31(29) = 3424
        PipeDia31(30) = 3468
        PipeDia31(31) = 3516
        PipeDia31(32) = 3704
        PipeDia31(33) = 3848
        PipeDia31(34) = 3958
        PipeDia31(35) = 4044
        PipeDia31(36) = 4119

        ' ParamVel1 rises from 0.15 to 30 and is the table the particle size argument is located
        ' in. NonDimSpd1 and NonDimSpd2 hold the chart positions paired with each entry.
        ParamVel1(1) = 0.15 ' Relative Velocity / Settling Velocity   (P &1)
        ParamVel1(2) = 0.18
        ParamVel1(3) = 0.2
        ParamVel1(4) = 0.25
        ParamVel1(5) = 0.3
        ParamVel1(6) = 0.35
        ParamVel1(7) = 0.4
        ParamVel1(8) = 0.45
        ParamVel1(9) = 0.5
        ParamVel1(10) = 0.55
        ParamVel1(11) = 0.6
        ParamVel1(12) = 0.65
        ParamVel1(13) = 0.7
        ParamVel1(14) = 0.75
        ParamVel1(15) = 0.8
        ParamVel1(16) = 0.85
        ParamVel1(17) = 0.9
        ParamVel1(18) = 0.95
        ParamVel1(19) = 1.0
        ParamVel1(20) = 1.5
        ParamVel1(21) = 2.0
        ParamVel1(22) = 2.5
        ParamVel1(23) = 3.0
        ParamVel1(24) = 3.5
        ParamVel1(25) = 4.0
        ParamVel1(26) = 4.5
        ParamVel1(27) = 5.0
        ParamVel1(28) = 7.5
        ParamVel1(29) = 10.0
        ParamVel1(30) = 15.0
        ParamVel1(31) = 20.0
        ParamVel1(32) = 25.0
        ParamVel1(33) = 30.0

        NonDimSpd1(1) = 2350 ' First set of turning points in particle velocity chart (Crane Fluid Flow page A-28)
        NonDimSpd1(2) = 2333
        NonDimSpd1(3) = 2316
        NonDimSpd1(4) = 2284
        NonDimSpd1(5) = 2255
        NonDimSpd1(6) = 2236
        NonDimSpd1(7) = 2216
        NonDimSpd1(8) = 2200
        NonDimSpd1(9) = 2183
        NonDimSpd1(10) = 2167
        NonDimSpd1(11) = 2156
        NonDimSpd1(12) = 2144
        NonDimSpd1(13) = 2133
        NonDimSpd1(14) = 2124
        NonDimSpd1(15) = 2114
        NonDimSpd1(16) = 2105
        NonDimSpd1(17) = 2096
        NonDimSpd1(18) = 2084
        NonDimSpd1(19) = 2069
        NonDimSpd1(20) = 2013
        NonDimSpd1(21) = 1966
        NonDimSpd1(22) = 1936
        NonDimSpd1(23) = 1903
        NonDimSpd1(24) = 1878
        NonDimSpd1(25) = 1854
        NonDimSpd1(26) = 1835
        NonDimSpd1(27) = 1817
        NonDimSpd1(28) = 1739
        NonDimSpd1(29) = 1676
        NonDimSpd1(30) = 1601
        NonDimSpd1(31) = 1545
        NonDimSpd1(32) = 1494
        NonDimSpd1(33) = 1450

        NonDimSpd2(1) = 2308 ' Second set of turning points in particle velocity chart (Crane Fluid Flow page A-28)
        NonDimSpd2(2) = 2022
        NonDimSpd2(3) = 1906
        NonDimSpd2(4) = 1734
        NonDimSpd2(5) = 1650
        NonDimSpd2(6) = 1615
        NonDimSpd2(7) = 1598
        NonDimSpd2(8) = 1592
        NonDimSpd2(9) = 1590
        NonDimSpd2(10) = 1595
        NonDimSpd2(11) = 1604
        NonDimSpd2(12) = 1616
        NonDimSpd2(13) = 1627
        NonDimSpd2(14) = 1638
        NonDimSpd2(15) = 1651
        NonDimSpd2(16) = 1665
        NonDimSpd2(17) = 1677
        NonDimSpd2(18) = 1694
        NonDimSpd2(19) = 1716
        NonDimSpd2(20) = 1810
        NonDimSpd2(21) = 1889
        NonDimSpd2(22) = 1936
        NonDimSpd2(23) = 1990
        NonDimSpd2(24) = 2033
        NonDimSpd2(25) = 2072
        NonDimSpd2(26) = 2105
        NonDimSpd2(27) = 2134
        NonDimSpd2(28) = 2262
        NonDimSpd2(29) = 2366
        NonDimSpd2(30) = 2489
        NonDimSpd2(31) = 2584
        NonDimSpd2(32) = 2666
        NonDimSpd2(33) = 2739

        ' VelData2 falls from 10 to 1.1. It is the result column read against both NonDimSpeed3
        ' (ascending) and NonDimSpdT4 (descending).
        VelData2(1) = 10   ' Particle size times 10^3
        VelData2(2) = 9
        VelData2(3) = 8
        VelData2(4) = 7
        VelData2(5) = 6
        VelData2(6) = 5
        VelData2(7) = 4
        VelData2(8) = 3.5
        VelData2(9) = 3
        VelData2(10) = 2.5
        VelData2(11) = 2
        VelData2(12) = 1.9
        VelData2(13) = 1.8
        VelData2(14) = 1.7
        VelData2(15) = 1.6
        VelData2(16) = 1.5
        VelData2(17) = 1.4
        VelData2(18) = 1.3
        VelData2(19) = 1.2
        VelData2(20) = 1.1

        NonDimSpeed3(1) = 298   ' Nondimensional speed
        NonDimSpeed3(2) = 342
        NonDimSpeed3(3) = 400
        NonDimSpeed3(4) = 482
        NonDimSpeed3(5) = 588
        NonDimSpeed3(6) = 738
        NonDimSpeed3(7) = 962
        NonDimSpeed3(8) = 1130
        NonDimSpeed3(9) = 1342
        NonDimSpeed3(10) = 1644
        NonDimSpeed3(11) = 2094
        NonDimSpeed3(12) = 2214
        NonDimSpeed3(13) = 2344
        NonDimSpeed3(14) = 2492
        NonDimSpeed3(15) = 2658
        NonDimSpeed3(16) = 2848
        NonDimSpeed3(17) = 3060
        NonDimSpeed3(18) = 3312
        NonDimSpeed3(19) = 3602
        NonDimSpeed3(20) = 3944
        '
        SG1(1) = 1.1
        SG1(2) = 1.15
        SG1(3) = 1.2
        SG1(4) = 1.25
        SG1(5) = 1.3
        SG1(6) = 1.4
        SG1(7) = 1.5
        SG1(8) = 1.6
        SG1(9) = 1.7
        SG1(10) = 1.8
        SG1(11) = 1.9
        SG1(12) = 2
        SG1(13) = 2.1
        SG1(14) = 2.2
        SG1(15) = 2.3
        SG1(16) = 2.4
        SG1(17) = 2.5
        SG1(18) = 2.65
        SG1(19) = 2.8
        SG1(20) = 3
        SG1(21) = 3.5
        SG1(22) = 4
        SG1(23) = 4.5
        SG1(24) = 5
        SG1(25) = 6
        SG1(26) = 7
        SG1(27) = 8
        SG1(28) = 9
        SG1(29) = 10
        SG1(30) = 12
        SG1(31) = 16
        SG1(32) = 20

        ' NonDimSpdT3 and NonDimSpdT3Bend are both paired entry by entry with SG1, which rises
        ' from 1.1 to 20.
        NonDimSpdT3(1) = 804     ' This data for the section T3 of the chart.
        NonDimSpdT3(2) = 884
        NonDimSpdT3(3) = 982
        NonDimSpdT3(4) = 1032
        NonDimSpdT3(5) = 1089
        NonDimSpdT3(6) = 1175
        NonDimSpdT3(7) = 1251
        NonDimSpdT3(8) = 1314
        NonDimSpdT3(9) = 1368
        NonDimSpdT3(10) = 1414
        NonDimSpdT3(11) = 1453
        NonDimSpdT3(12) = 1493
        NonDimSpdT3(13) = 1530
        NonDimSpdT3(14) = 1558
        NonDimSpdT3(15) = 1590
        NonDimSpdT3(16) = 1617
        NonDimSpdT3(17) = 1643
        NonDimSpdT3(18) = 1677
        NonDimSpdT3(19) = 1710
        NonDimSpdT3(20) = 1750
        NonDimSpdT3(21) = 1828
        NonDimSpdT3(22) = 1899
        NonDimSpdT3(23) = 1954
        NonDimSpdT3(24) = 2001
        NonDimSpdT3(25) = 2077
        NonDimSpdT3(26) = 2139
        NonDimSpdT3(27) = 2187
        NonDimSpdT3(28) = 2232
        NonDimSpdT3(29) = 2269
        NonDimSpdT3(30) = 2324
        NonDimSpdT3(31) = 2411
        NonDimSpdT3(32) = 2470

        '   Set the variables for the bottom part of the chart
        NonDimSpdT3Bend(1) = 677
        NonDimSpdT3Bend(2) = 815
        NonDimSpdT3Bend(3) = 987
        NonDimSpdT3Bend(4) = 1076
        NonDimSpdT3Bend(5) = 1174
        NonDimSpdT3Bend(6) = 1326
        NonDimSpdT3Bend(7) = 1459
        NonDimSpdT3Bend(8) = 1568
        NonDimSpdT3Bend(9) = 1664
        NonDimSpdT3Bend(10) = 1747
        NonDimSpdT3Bend(11) = 1813
        NonDimSpdT3Bend(12) = 1886
        NonDimSpdT3Bend(13) = 1949
        NonDimSpdT3Bend(14) = 1999
        NonDimSpdT3Bend(15) = 2054
        NonDimSpdT3Bend(16) = 2103
        NonDimSpdT3Bend(17) = 2146
        NonDimSpdT3Bend(18) = 2209
        NonDimSpdT3Bend(19) = 2267
        NonDimSpdT3Bend(20) = 2338
        NonDimSpdT3Bend(21) = 2476
        NonDimSpdT3Bend(22) = 2597
        NonDimSpdT3Bend(23) = 2692
        NonDimSpdT3Bend(24) = 2774
        NonDimSpdT3Bend(25) = 2906
        NonDimSpdT3Bend(26) = 3014
        NonDimSpdT3Bend(27) = 3099
        NonDimSpdT3Bend(28) = 3178
        NonDimSpdT3Bend(29) = 3242
        NonDimSpdT3Bend(30) = 3341
        NonDimSpdT3Bend(31) = 3493
        NonDimSpdT3Bend(32) = 3600

        '   set the variables for T4
        NonDimSpdT4(1) = 4119   ' T4 is the right-most vertical data axis of the chart
        ' NonDimSpdT4 decreases along the table. Its lookup below is the only one called with True
        ' as the last argument; every other lookup passes False.
        NonDimSpdT4(2) = 4075
        NonDimSpdT4(3) = 4017
        NonDimSpdT4(4) = 3935
        NonDimSpdT4(5) = 3829
        NonDimSpdT4(6) = 3679
        NonDimSpdT4(7) = 3455
        NonDimSpdT4(8) = 3287
        NonDimSpdT4(9) = 3075
        NonDimSpdT4(10) = 2773
        NonDimSpdT4(11) = 2323
        NonDimSpdT4(12) = 2203
        NonDimSpdT4(13) = 2073
        NonDimSpdT4(14) = 1925
        NonDimSpdT4(15) = 1759
        NonDimSpdT4(16) = 1569
        NonDimSpdT4(17) = 1357
        NonDimSpdT4(18) = 1105
        NonDimSpdT4(19) = 815
        NonDimSpdT4(20) = 473

        I = FindIndexJustAfterSingle(LocalPipeDiaMeters, SetVel1, 36, False)
        If I = 1 Then
            I = 2
        End If
        I1 = I - 1
        ' PD31FromChart is the fixed chart position that the first construction line is drawn
        ' from.
        PD31FromChart = 326

        ' Interpolate to find the pipe diameter value on the chart
        PipeDia31Mod = Interpolate_Y(LocalPipeDiaMeters, SetVel1(I1), SetVel1(I), PipeDia31(I1), PipeDia31(I))

        I = FindIndexJustAfterSingle(LocalParticleSize, ParamVel1, 33, False)
        If I = 1 Then
            I = 2
        End If
        I1 = I - 1

        ' Interpolate the particle size on both sets of turning points
        Spd1Mod = Interpolate_Y(LocalParticleSize, ParamVel1(I1), ParamVel1(I), NonDimSpd1(I1), NonDimSpd1(I))
        Spd2Mod = Interpolate_Y(LocalParticleSize, ParamVel1(I1), ParamVel1(I), NonDimSpd2(I1), NonDimSpd2(I))
        ' The slope runs from the pipe-diameter point to the second turning point, over the run
        ' from 326 to the first turning point. If Spd1Mod equals 326, the Single division gives an
        ' infinite slope rather than an error.
        Slope = (Spd2Mod - PipeDia31Mod) / (Spd1Mod - PD31FromChart)

        PD31Known = 3027 ' Known value
        ' Extends the line to the fixed position 3027. For example, PipeDia31Mod 2848, Spd1Mod
        ' 2350 and Spd2Mod 2308 give Slope = -540/2024 ≈ -0.2668 and PD31Compare ≈ -0.2668 × 2701
        ' + 2848 ≈ 2127.4.
        PD31Compare = (Slope * (PD31Known - PD31FromChart)) + PipeDia31Mod

        ' In that example, 2127.4 lies between NonDimSpeed3 entries 11 (2094) and 12 (2214), so
        ' ParticleSizeVSM lands between VelData2 values 2 and 1.9.
        I = FindIndexJustAfterInteger(PD31Compare, NonDimSpeed3, 20, False)
        If I = 1 Then
            I = 2
        End If
        I1 = I - 1

        ' Now solve for ParticleSizeVSM
        ParticleSizeVSM = Interpolate_Y(PD31Compare, NonDimSpeed3(I1), NonDimSpeed3(I), VelData2(I1), VelData2(I))

        ' Find Vsm from the Vsm vs. Sg  figure in Crane
        If NearRealNumbers(LocalParticleSG, 2.65, 0.99999) Then
            ' When NearRealNumbers judges the specific gravity to match 2.65, the first
            ' nomograph's reading is returned unchanged and the specific gravity chart is skipped.
            ParticleVSM = ParticleSizeVSM
        Else
            I = FindIndexJustAfterSingle(LocalParticleSG, SG1, 32, False)
            If I = 1 Then
                I = 2
            End If
            I1 = I - 1

            SGSpd3 = Interpolate_Y(LocalParticleSG, SG1(I1), SG1(I), NonDimSpdT3(I1), NonDimSpdT3(I))
            SGSpd3Bend = Interpolate_Y(LocalParticleSG, SG1(I1), SG1(I), NonDimSpdT3Bend(I1), NonDimSpdT3Bend(I))
            ' The second construction repeats the first one: a line from PD31Compare through the
            ' two specific gravity points, using the same 326 and 3027 positions.
            Slope = (SGSpd3Bend - PD31Compare) / (SGSpd3 - 326)

            PD31KnownSG = 3027
            PVFromSG2 = Slope * (PD31KnownSG - 326) + PD31Compare

            I = FindIndexJustAfterInteger(PVFromSG2, NonDimSpdT4, 20, True)
            If I = 1 Then
                I = 2
            End If
            I1 = I - 1

            ' The crossing on the T4 axis is mapped back to VelData2, giving the returned
            ' velocity.
            ParticleVSM = Interpolate_Y(PVFromSG2, NonDimSpdT4(I1), NonDimSpdT4(I), VelData2(I1), VelData2(I))
        End If

        GetVSMFromNomograph = ParticleVSM

    End Function

    ''' <summary>
    ''' Returns the size of the net signed flow into the junction. A balanced junction gives 0.
    ''' </summary>
    Private Function SumFlowAtJct(ByRef JctIndex As Integer) As Single

        SumFlowAtJct = 0

        Dim I As Integer
        ' Each leg's signed id carries the leg's orientation at this junction. A leg counts as
        ' positive when the sign of its flow matches the sign of its id, and as negative
        ' otherwise.
        For I = 1 To JctObj(JctIndex).NumLegsAtJct
            Dim LegId As Integer
            LegId = JctObj(JctIndex).LegsAtJctSigned(I)
            Dim LegObj = SolverLegObj(Math.Abs(LegId))
            ' With legs +1 carrying flow 5 and -2 carrying flow 3, the sum is +5 - 3 = 2. A leg
            ' with zero flow has sign 0 and falls into the subtraction, where it removes nothing.
            If Math.Sign(LegId) = Math.Sign(LegObj.FlowLeg) Then
                SumFlowAtJct = SumFlowAtJct + Math.Abs(LegObj.FlowLeg)
            Else
                SumFlowAtJct = SumFlowAtJct - Math.Abs(LegObj.FlowLeg)
            End If

        Next I
        ' The absolute value hides the direction of the imbalance, so 2 and -2 both return 2.
        SumFlowAtJct = Math.Abs(SumFlowAtJct)

    End Function
End Module
