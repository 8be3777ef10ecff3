' Fills TempArray with one column of the pump summary table, the quantity chosen by OutType, for a
' single row, for the rows listed in MSPumpSumOutput, or for rows 1 through NumDataObjs. First it
' settles which time step to read and whether stored output is used, then it sets the row range
' and a unit factor C. For each row, GetPumpSumJctIndexOrValueFromOutFile hands back either a
' junction position, from which the value is worked out using the global JctObj and PipeObj
' arrays, or a stored value in DummyP. Values at or below the GetSpecialOutputFlags(0, True)
' threshold are treated as flags and are stored without unit scaling.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Partial Module SolveMod


    '*************************************************************************************************************************************
    Public Sub GetPumpSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowPumpIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As pumpsumOutputEnum, ByRef UnitsText As String, ByRef Index As Integer, ByRef ViscDataExist As Boolean, Optional ByRef ConvertUnits As Boolean = True, Optional TimeStep As Integer = -1, Optional ByRef UseOutputFile As Boolean = False)
        'get values for the pump summary output table
        'ConvertUnits - true converts values to requested units; false returns raw values
        'Index - 0 gets a whole table of data; -1 gets the rows listed in MSPumpSumOutput; a positive number returns that single row of pump data
        Dim JctPos As Integer
        Dim PipeIdx As Integer
        Dim kd As Double
        ' Unit factor for the selected output. It is 1 when ConvertUnits is False; otherwise each
        ' Case sets it from UnitsText. Pressure outputs from live junctions skip C and call
        ' UNITS.ConvertPressure, while stored DummyP values are scaled by C.
        Dim C As Single
        Dim K As Integer
        ' Holds the junction pressure for the pressure outputs. It is declared Single, so the
        ' value is held at single precision.
        Dim PMin As Single
        ' In the pressure outputs this holds the ambient pressure handed to ConvertPressure, and 0
        ' for absolute units.
        Dim PMax As Single
        ' Value returned by the row lookup when it does not return a junction position (JctPos not
        ' positive); it is used in place of a live calculation.
        Dim DummyP As Double
        Dim RhoVal As Double
        Dim BeginIndx As Integer
        Dim LastIndx As Integer
        Dim SpeedVal As Single
        Dim Pump As CJctPump
        ' Junction side for the pressure outputs: 1 picks the inlet elevation and stored inlet
        ' ambient, 2 picks the outlet ones.
        Dim DummyArg1 As Integer
        ' Pump row identifier passed to GetJctIndexOrValueFromOutFile when ambient pressure for a
        ' stored pressure is looked up.
        Dim DummyArg6 As Integer
        Dim FlowSign As Double
        Dim mydb As Double
        ' True when row values are to come from stored output for a time step, not from the live
        ' junction objects; it is passed to every row lookup.
        Dim bFoundPstore As Boolean

        ' The file flag is the starting point. The branches below may clear it or set it,
        ' depending on analysis type and Index.
        bFoundPstore = UseOutputFile
        ' For steady and water hammer transient analyses, only the MSPumpSumOutput request (Index
        ' = -1) can read the file, and it reads step 0. Whole-table and single-row requests always
        ' take live values with TimeStep -1.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Index = -1 Then
                If UseOutputFile Then
                    ' TimeStep is passed by value, so these assignments change only the local
                    ' copy.
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                ' Single-row and whole-table requests in these analysis types ignore
                ' UseOutputFile.
                bFoundPstore = False
                TimeStep = -1
            End If
        Else
            ' For other analysis types, a file read with no step given uses the step currently
            ' shown on FORMOutput.
            If TimeStep = -1 And bFoundPstore Then TimeStep = FORMOutput.CurrentStep
            ' Any explicit step of 0 or more turns on the file read, even when UseOutputFile was
            ' False.
            If TimeStep >= 0 Then bFoundPstore = True
        End If

        ' A positive Index fills only TempArray(Index), so TempArray must reach at least index
        ' LastIndx; entry 0 is never written.
        If Index > 0 Then
            BeginIndx = Index
            LastIndx = Index
        ElseIf Index = -1 Then
            BeginIndx = 1
            LastIndx = MSPumpSumOutput.NumItems
        Else
            'get a whole table of data
            BeginIndx = 1
            ' Zero, or any negative Index other than -1, falls here and fills the whole table.
            LastIndx = NumDataObjs
        End If


        ' When ConvertUnits is True, C is set inside each Case below; outputs whose Case never
        ' sets C leave it at its default of 0, but those Cases do not read it.
        If Not ConvertUnits Then C = 1.0#

        Select Case OutType
            'volume and mass flow rate: always the upstream pipe flow
            Case pumpsumOutputEnum.pumpsumVolumeFlow
                ' Volumetric flow is mass flow divided by density, so the factor converts from
                ' cubic feet per second.
                If ConvertUnits Then C = UNITS.Convert_From_CFS(UnitsText)

                For K = BeginIndx To LastIndx
                    ' Each row lookup returns either a junction position in JctPos or a stored
                    ' value in DummyP. The branch on JctPos decides which one is used.
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        ' A junction with SpecialConditionSolver 1, or one with any JctClosedBy
                        ' text, reports zero flow.
                        If JctObj(JctPos).SpecialConditionSolver = 1 Or Len(JctObj(JctPos).JctClosedBy) > 0 Then
                            TempArray(K) = 0.0#
                        Else
                            'upstream pipe
                            PipeIdx = JctObj(JctPos).PipeIndex(1)
                            ' A zero flow is stored as exactly 0 and skips the density division,
                            ' so no density has to be computed.
                            If PipeObj(PipeIdx).OutputFlowPipe = 0.0# Then
                                TempArray(K) = 0.0#
                            ElseIf PipeObj(PipeIdx).OutputRhoStatic(2) > 0.0# Then
                                ' Example: OutputFlowPipe 10 and OutputRhoStatic(2) 2 give 5
                                ' before scaling, which is then multiplied by C.
                                TempArray(K) = C * PipeObj(PipeIdx).OutputFlowPipe / PipeObj(PipeIdx).OutputRhoStatic(2)
                            Else
                                ' When the stored density is not positive, density is recomputed
                                ' by rho from the static pressure, temperature and Rg at the
                                ' pipe's end 2, which keeps the division away from zero or a
                                ' negative density.
                                RhoVal = rho(PipeIdx, PipeObj(PipeIdx).OutputPressureStatic(2), PipeObj(PipeIdx).OutputTemperatureStatic(2), PipeObj(PipeIdx).OutputRg(2), -1)
                                TempArray(K) = C * PipeObj(PipeIdx).OutputFlowPipe / RhoVal
                            End If
                        End If
                    Else
                        TempArray(K) = C * DummyP
                    End If
                Next K

            ' Mass flow is the upstream pipe's OutputFlowPipe scaled by C with no density; it is
            ' the same quantity that the volume flow Case divides by density.
            Case pumpsumOutputEnum.pumpsumMassFlow
                If ConvertUnits Then C = UNITS.Convert_from_lbm_s(UnitsText)

                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        If JctObj(JctPos).SpecialConditionSolver = 1 Or Len(JctObj(JctPos).JctClosedBy) > 0 Then
                            TempArray(K) = 0.0#
                        Else
                            'upstream pipe
                            PipeIdx = JctObj(JctPos).PipeIndex(1)
                            ' For database sources 2 and 3 with concentration balance on, the
                            ' pipe's concentrations are set through Chempak first.
                            If (SystemData.DatabaseSource = 2 Or SystemData.DatabaseSource = 3) And SolutionData.ConcentrationBalance Then
                                Chempak.AFTSetConcentrations(NumberOfPureFluids, PipeIdx, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                                ' C is computed again after the concentrations are set, so this
                                ' conversion is done with them in place.
                                If ConvertUnits Then C = UNITS.Convert_from_lbm_s(UnitsText)
                            End If

                            TempArray(K) = C * PipeObj(PipeIdx).OutputFlowPipe

                        End If
                    Else
                        TempArray(K) = C * DummyP
                    End If
                Next K

                'pressure drop
            Case pumpsumOutputEnum.pumpsumDPo
                ' In this Case C is used only for stored DummyP values; live values go through
                ' UNITS.ConvertPressure from base units with -1 as the ambient argument.
                If ConvertUnits Then C = UNITS.Convert_From_psid(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CInt(OutType), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        With JctObj(JctPos)
                            ' SpecialConditionSolver 1 reports the flag from
                            ' GetSpecialOutputFlags(3, False); 2 reports zero.
                            If .SpecialConditionSolver = 1 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            ElseIf .SpecialConditionSolver = 2 Then
                                TempArray(K) = 0.0#
                            ' Fixed-flow and control-flow pumps report the junction pressure
                            ' change with its sign reversed, not a value taken from a curve.
                            ElseIf .JPump.IsFixedFlowPump Or .JPump.IsControlFlowPump Then
                                kd = -DP_Jct(JctPos) 'report DP instead
                                If ConvertUnits Then
                                    TempArray(K) = UNITS.ConvertPressure(kd, "", UnitsText, -1)
                                Else
                                    TempArray(K) = kd
                                End If
                            Else
                                PipeIdx = JctObj(JctPos).PipeIndex(1)
                                ' For other pumps, CompressorDP is evaluated at the actual
                                ' upstream pipe flow. The sixth argument is False here and True in
                                ' the pumpsumDP Case, and that is the only difference between the
                                ' two calls.
                                kd = CompressorDP(JctPos, PipeObj(PipeIdx).OutputFlowPipe, False, -1, False, False, -1)
                                ' The pressure change is multiplied by the sign of the flow, so
                                ' reverse flow reports a value of opposite sign; for example a
                                ' curve value of 20 at a flow of -3 becomes -20.
                                FlowSign = CommonNumbers.Sign(PipeObj(PipeIdx).OutputFlowPipe, True)
                                kd = kd * FlowSign
                                If ConvertUnits Then
                                    TempArray(K) = UNITS.ConvertPressure(kd, "", UnitsText, -1)
                                Else
                                    TempArray(K) = kd
                                End If
                            End If
                        End With
                    Else
                        ' Stored values above the flag threshold are real pressures and are
                        ' scaled; values at or below it are flags and are copied unchanged.
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

            ' Same as pumpsumDPo, except that fixed/control-flow pumps subtract the hydrostatic
            ' part DP_JctHydro and CompressorDP gets True as its sixth argument.
            Case pumpsumOutputEnum.pumpsumDP
                If ConvertUnits Then C = UNITS.Convert_From_psid(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        With JctObj(JctPos)

                            If .SpecialConditionSolver = 1 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            ElseIf .SpecialConditionSolver = 2 Then
                                TempArray(K) = 0.0#
                            ElseIf .JPump.IsFixedFlowPump Or .JPump.IsControlFlowPump Then
                                Dim dSave As Double

                                dSave = DP_Jct(JctPos) 'return total dp
                                ' A DP_Jct value at or below the flag threshold is a flag, so it
                                ' is returned raw with no hydrostatic subtraction or conversion.
                                If dSave > GetSpecialOutputFlags(0, True) Then
                                    ' Example: DP_Jct -30 with DP_JctHydro -5 gives kd = -(-30 -
                                    ' -5) = 25.
                                    kd = -(DP_Jct(JctPos) - DP_JctHydro(JctPos))
                                    If ConvertUnits Then
                                        TempArray(K) = UNITS.ConvertPressure(kd, "", UnitsText, -1)
                                    Else
                                        TempArray(K) = kd
                                    End If
                                Else
                                    TempArray(K) = dSave
                                End If
                            Else
                                PipeIdx = JctObj(JctPos).PipeIndex(1)
                                kd = CompressorDP(JctPos, PipeObj(PipeIdx).OutputFlowPipe, False, -1, False, True, -1)
                                FlowSign = CommonNumbers.Sign(PipeObj(PipeIdx).OutputFlowPipe, True)
                                kd = kd * FlowSign
                                If ConvertUnits Then
                                    TempArray(K) = UNITS.ConvertPressure(kd, "", UnitsText, -1)
                                Else
                                    TempArray(K) = kd
                                End If
                            End If
                        End With
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

                'head: get from CalcCompressorHead()
            Case pumpsumOutputEnum.pumpsumDH
                ' Head comes from CalcCompressorHead for the junction and is scaled by the length
                ' factor C.
                If ConvertUnits Then C = UNITS.Convert_From_Feet(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CInt(OutType), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        With JctObj(JctPos)

                            ' Any nonzero SpecialConditionSolver reports the flag, so only
                            ' junctions with solver state 0 reach CalcCompressorHead.
                            If .SpecialConditionSolver <> 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            ElseIf .SpecialConditionSolver = 2 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else

                                TempArray(K) = C * CalcCompressorHead(JctPos)
                            End If
                        End With
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

                'pump efficiency
            Case pumpsumOutputEnum.pumpsumPumpEff, pumpsumOutputEnum.pumpsumMotorEff, pumpsumOutputEnum.pumpsumOverallEff, pumpsumOutputEnum.pumpsumVFDEff
                ' The four efficiencies share one path and differ only in the OutType that is
                ' passed to GetPowerEffValueAt.
                If ConvertUnits Then C = UNITS.Convert_From_decimal(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        ' The upstream pipe index is passed to GetPowerEffValueAt below.
                        PipeIdx = JctObj(JctPos).PipeIndex(1)    '3/31/06
                        With JctObj(JctPos)
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Or Len(.JctClosedBy) > 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(K) = .JPump.GetPowerEffValueAt(OutType, PipeIdx, ViscDataExist, False, True, True)
                                ' The value from GetPowerEffValueAt is scaled only when it is
                                ' above the flag threshold, so flags come back unscaled.
                                If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                            End If
                        End With
                        ' A negative efficiency left after the steps above is replaced by the
                        ' flag.
                        If TempArray(K) < 0.0# Then TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K


            ' Speed is taken from GetPumpSpeed and converted as a decimal fraction through C.
            Case pumpsumOutputEnum.pumpsumSpeed
                If ConvertUnits Then C = UNITS.Convert_From_decimal(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        ' Junctions with SpecialConditionSolver 1 or 2 report zero speed, not the
                        ' flag.
                        If JctObj(JctPos).SpecialConditionSolver = 1 Or JctObj(JctPos).SpecialConditionSolver = 2 Then
                            TempArray(K) = 0.0#
                        Else
                            ' Only PumpType 0 reports a speed; every other type gets the flag.
                            If JctObj(JctPos).JPump.PumpType <> 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(K) = C * GetPumpSpeed(JctPos, False)
                            End If
                        End If
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

                'power
            Case pumpsumOutputEnum.pumpsumOverallPower, pumpsumOutputEnum.pumpsumIdealPower, pumpsumOutputEnum.pumpsumShaftPower, pumpsumOutputEnum.pumpsumMotorPower
                ' The four power outputs share one path through GetPowerEffValueAt. Its last three
                ' arguments here are False, whereas the efficiency Case passes True for them.
                If ConvertUnits Then C = UNITS.Convert_From_Btu_p_s(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        PipeIdx = JctObj(JctPos).PipeIndex(1)    '3/31/06
                        With JctObj(JctPos)
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else

                                TempArray(K) = .JPump.GetPowerEffValueAt(OutType, PipeIdx, ViscDataExist, False, False, False)
                                If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                            End If
                        End With
                        ' Negative power, like negative efficiency, is shown as the flag.
                        If TempArray(K) < 0.0# Then TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

                'following pump outputs are all datainput stuff.  th conversions can be handled here
            Case pumpsumOutputEnum.pumpsumBEP
                ' Best efficiency point flow, scaled by the current pump speed and converted from
                ' the pump's own flow units to volumetric flow.
                If ConvertUnits Then C = UNITS.Convert_From_CFS(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        PipeIdx = JctObj(JctPos).PipeIndex(1)    '3/31/06
                        With JctObj(JctPos)
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Or Len(.JctClosedBy) > 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                ' Only PumpType 0 has a BEP result; other types get the flag.
                                If .JPump.PumpType <> 0 Then
                                    TempArray(K) = GetSpecialOutputFlags(3, False)
                                Else
                                    Pump = .JPump
                                    SpeedVal = GetPumpSpeed(JctPos, False)
                                    ' A BEP_Flow that is zero or negative is treated as not given
                                    ' and reports the flag.
                                    If Pump.BEP_Flow > 0.0# Then
                                        'flow
                                        Select Case Pump.FlowType
                                            Case 0
                                                ' FlowType 0 holds BEP_Flow in volume units.
                                                ' Example: speed 0.9 and BEP_Flow 100 give 90 in the
                                                ' pump's units, which is then turned into cubic feet
                                                ' per second and scaled by C.
                                                TempArray(K) = SpeedVal * Pump.BEP_Flow * UNITS.Convert_To_CFS(Pump.FlowUnits) * C
                                            Case 1
                                                'don;t think we need the beta correction here since Pump.BEP_Flow is really BEP_Flow * rho
                                                TempArray(K) = SpeedVal * Pump.BEP_Flow / PipeObj(PipeIdx).OutputRhoStatic(2) * UNITS.Convert_To_lbm_s(Pump.FlowUnits) * C

                                        End Select
                                    Else
                                        TempArray(K) = GetSpecialOutputFlags(3, False)
                                    End If
                                    ' Clears the local reference taken from .JPump; the junction
                                    ' keeps its own reference.
                                    Pump = Nothing
                                End If
                            End If
                        End With
                        ' Any negative result, such as one from a negative speed, is replaced by
                        ' the flag.
                        If TempArray(K) < 0.0# Then TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

            ' Mass-flow version of the BEP output: volume-based curves are multiplied by the
            ' upstream end 2 density, and mass-based curves are only converted.
            Case pumpsumOutputEnum.pumpsumBEPMass
                If ConvertUnits Then C = UNITS.Convert_from_lbm_s(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CInt(OutType), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        PipeIdx = JctObj(JctPos).PipeIndex(1)    '3/31/06
                        With JctObj(JctPos)
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Or Len(.JctClosedBy) > 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                If .JPump.PumpType <> 0 Then
                                    TempArray(K) = GetSpecialOutputFlags(3, False)
                                Else

                                    Pump = .JPump
                                    SpeedVal = GetPumpSpeed(JctPos, False)
                                    If Pump.BEP_Flow > 0.0# Then
                                        'flow
                                        Select Case Pump.FlowType
                                            Case 0
                                                ' For FlowType 0 the volumetric BEP flow times
                                                ' density gives mass flow. Example: speed 1,
                                                ' BEP_Flow 2 in cubic feet per second and density 3
                                                ' give 6 before C.
                                                TempArray(K) = SpeedVal * Pump.BEP_Flow * PipeObj(PipeIdx).OutputRhoStatic(2) * UNITS.Convert_To_CFS(Pump.FlowUnits) * C
                                            Case 1
                                                TempArray(K) = SpeedVal * Pump.BEP_Flow * UNITS.Convert_To_lbm_s(Pump.FlowUnits) * C
                                        End Select
                                    Else
                                        TempArray(K) = GetSpecialOutputFlags(3, False)
                                    End If
                                    Pump = Nothing
                                End If
                            End If
                        End With
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If

                    End If
                Next K

            ' Percent of BEP: the actual upstream flow in the pump's flow units, brought back to
            ' the curve speed, divided by BEP_Flow.
            Case pumpsumOutputEnum.pumpsumPctBEP
                If ConvertUnits Then C = UNITS.Convert_From_decimal(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        PipeIdx = JctObj(JctPos).PipeIndex(1)    '3/31/06
                        With JctObj(JctPos)
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Or Len(.JctClosedBy) > 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                If .JPump.PumpType <> 0 Then
                                    TempArray(K) = GetSpecialOutputFlags(3, False)
                                Else

                                    ' Speed is needed because BEP_Flow is held at the normalized
                                    ' speed, so the actual flow is divided by it before the
                                    ' comparison.
                                    Pump = .JPump
                                    SpeedVal = GetPumpSpeed(JctPos, False)
                                    'look at the actual flow in the upstream pipe
                                    Select Case Pump.FlowType
                                        Case 0
                                            ' A zero density gives an actual flow of 0 and avoids
                                            ' the division.
                                            If PipeObj(PipeIdx).OutputRhoStatic(2) <> 0.0# Then
                                                mydb = PipeObj(PipeIdx).OutputFlowPipe / PipeObj(PipeIdx).OutputRhoStatic(2) * UNITS.Convert_From_CFS(Pump.FlowUnits)
                                            Else
                                                mydb = 0.0#
                                            End If
                                        Case 1
                                            ' For mass-based curves the upstream pipe's mass flow
                                            ' is converted straight into the pump's units.
                                            mydb = PipeObj(PipeIdx).OutputFlowPipe * UNITS.Convert_from_lbm_s(Pump.FlowUnits)
                                    End Select
                                    'flow uses a normalized speed, so be sure to divide by it
                                    If SpeedVal > 0.0# Then
                                        ' Example: actual flow 80 at speed 0.8 is 100 at
                                        ' normalized speed; with BEP_Flow 125 the result is 0.8
                                        ' before C. A speed that is zero or negative skips this
                                        ' division.
                                        mydb = mydb / SpeedVal
                                    End If
                                    If Pump.BEP_Flow > 0.0# Then
                                        ' C converts the decimal ratio into the requested units.
                                        TempArray(K) = C * mydb / Pump.BEP_Flow
                                    Else
                                        TempArray(K) = GetSpecialOutputFlags(3, False)
                                    End If
                                    Pump = Nothing
                                End If
                            End If
                        End With
                        ' Reverse upstream flow gives a negative ratio, which is replaced by the
                        ' flag.
                        If TempArray(K) < 0.0# Then TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K


                'integrated variables
            Case pumpsumOutputEnum.pumpsumVolumeFlowAcc
                ' The accumulated outputs all follow one pattern: steady runs report the flag,
                ' step 0 reports 0, and otherwise the pump's running total is read.
                If ConvertUnits Then C = UNITS.Convert_From_Feet_Cubed(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    ' The row lookup still runs for steady analyses, but its result is not used
                    ' there.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        ' TimeStep is 0 only when it was set above or passed in. Live transient
                        ' requests use -1, so they read the pump's current total.
                        If TimeStep = 0 Then
                            TempArray(K) = 0.0#
                        ElseIf JctPos > 0 Then
                            TempArray(K) = JctObj(JctPos).JPump.OutputVolFlowAcc
                            ' Totals above the flag threshold are converted; flags are kept raw.
                            If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                        Else
                            If DummyP > GetSpecialOutputFlags(0, True) Then
                                TempArray(K) = C * DummyP
                            Else
                                TempArray(K) = DummyP
                            End If
                        End If
                    End If
                Next K

            Case pumpsumOutputEnum.pumpsumMassFlowAcc
                ' Accumulated mass, converted from pounds mass.
                If ConvertUnits Then C = UNITS.Convert_From_lbm(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(K) = 0.0#
                        ElseIf JctPos > 0 Then
                            TempArray(K) = JctObj(JctPos).JPump.OutputMassFlowAcc
                            If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)

                        Else
                            If DummyP > GetSpecialOutputFlags(0, True) Then
                                TempArray(K) = C * DummyP
                            Else
                                TempArray(K) = DummyP
                            End If
                        End If
                    End If
                Next K

            Case pumpsumOutputEnum.pumpsumOverallPowerAcc
                ' Accumulated overall energy, converted from kilowatt-hours; the ideal, shaft and
                ' motor totals below do the same.
                If ConvertUnits Then C = UNITS.Convert_From_kW_hr(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(K) = 0.0#
                        ElseIf JctPos > 0 Then
                            TempArray(K) = JctObj(JctPos).JPump.OutputOverallPowerAcc
                            If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                        Else
                            If DummyP > GetSpecialOutputFlags(0, True) Then
                                TempArray(K) = C * DummyP
                            Else
                                TempArray(K) = DummyP
                            End If
                        End If
                    End If
                Next K

            Case pumpsumOutputEnum.pumpsumIdealPowerAcc
                ' Accumulated ideal energy, handled the same way as the overall total.
                If ConvertUnits Then C = UNITS.Convert_From_kW_hr(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(K) = 0.0#
                        ElseIf JctPos > 0 Then
                            TempArray(K) = JctObj(JctPos).JPump.OutputIdealPowerAcc
                            If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                        Else
                            If DummyP > GetSpecialOutputFlags(0, True) Then
                                TempArray(K) = C * DummyP
                            Else
                                TempArray(K) = DummyP
                            End If
                        End If
                    End If
                Next K

            Case pumpsumOutputEnum.pumpsumShaftPowerAcc
                ' Accumulated shaft energy, handled the same way as the overall total.
                If ConvertUnits Then C = UNITS.Convert_From_kW_hr(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(K) = 0.0#
                        ElseIf JctPos > 0 Then
                            TempArray(K) = JctObj(JctPos).JPump.OutputShaftPowerAcc
                            If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                        Else
                            If DummyP > GetSpecialOutputFlags(0, True) Then
                                TempArray(K) = C * DummyP
                            Else
                                TempArray(K) = DummyP
                            End If
                        End If
                    End If
                Next K

            Case pumpsumOutputEnum.pumpsumMotorPowerAcc
                ' Accumulated motor energy, handled the same way as the overall total.
                If ConvertUnits Then C = UNITS.Convert_From_kW_hr(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(K) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(K) = 0.0#
                        ElseIf JctPos > 0 Then
                            TempArray(K) = JctObj(JctPos).JPump.OutputMotorPowerAcc
                            If TempArray(K) > GetSpecialOutputFlags(0, True) Then TempArray(K) = C * TempArray(K)
                        Else
                            If DummyP > GetSpecialOutputFlags(0, True) Then
                                TempArray(K) = C * DummyP
                            Else
                                TempArray(K) = DummyP
                            End If
                        End If
                    End If
                Next K


                'Comp Ratio
            Case pumpsumOutputEnum.pumpsumCompRatio
                ' Pressure ratio across the pump, as a decimal converted through C.
                If ConvertUnits Then C = UNITS.Convert_From_decimal(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CInt(OutType), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        PipeIdx = JctObj(JctPos).PipeIndex(1)
                        With JctObj(JctPos)
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Or Len(.JctClosedBy) > 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                ' The outlet pipe's stagnation pressure at its end 1, divided by
                                ' the upstream pipe's stagnation pressure at its end 2. Example:
                                ' 150 over 100 gives 1.5 before C.
                                TempArray(K) = C * PipeObj(.PipeIndex(2)).OutputPressureStag(1) / PipeObj(.PipeIndex(1)).OutputPressureStag(2)
                            End If
                        End With
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            TempArray(K) = C * DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K


            ' The polytropic constant is dimensionless, so no unit factor is applied to either
            ' live or stored values.
            Case pumpsumOutputEnum.pumpsumPoly
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CInt(OutType), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        PipeIdx = JctObj(JctPos).PipeIndex(1)
                        With JctObj(JctPos)
                            ' Special solver states and closed junctions report the flag, not a
                            ' computed constant.
                            If .SpecialConditionSolver = 1 Or .SpecialConditionSolver = 2 Or Len(.JctClosedBy) > 0 Then
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            Else
                                ' The value comes straight from CalcCompressorPolytropicConstant
                                ' for the junction.
                                TempArray(K) = CalcCompressorPolytropicConstant(JctPos)
                            End If
                        End With
                    Else
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            ' Both branches store DummyP unchanged, since this output has no
                            ' units.
                            TempArray(K) = DummyP
                        Else
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

            Case pumpsumOutputEnum.pumpsumEnergyCost
                ' Energy cost, converted from US dollars through C.
                If ConvertUnits Then C = UNITS.Convert_From_USDollars(UnitsText)
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, CommonNumbers.CInteger(OutType, False), TimeStep, bFoundPstore, JctPos, DummyP)
                    If JctPos > 0 Then
                        ' Only steady analyses report the junction's operating cost; every other
                        ' analysis type gets the flag.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            TempArray(K) = JctObj(JctPos).GetCostForType(optobjCostTypeEnum.optobjCostTypeOperation) * C
                        Else
                            TempArray(K) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        ' Stored costs are scaled by C with no flag check, unlike most other
                        ' Cases.
                        TempArray(K) = C * DummyP
                    End If
                Next K

                'junction stuff
            Case pumpsumOutputEnum.pumpsumPStaticIn, pumpsumOutputEnum.pumpsumPStaticOut, pumpsumOutputEnum.pumpsumPStagIn, pumpsumOutputEnum.pumpsumPStagOut
                ' Inlet and outlet static and stagnation pressures. C is not used here; conversion
                ' goes through ConvertPressure from psia, with an ambient pressure for gauge-type
                ' units.
                For K = BeginIndx To LastIndx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, K, RowPumpIndex, OutType, TimeStep, bFoundPstore, JctPos, DummyP)

                    If JctPos > 0 Then
                        ' InOutJctPress selectors 1 to 4 match the four outputs in the order they
                        ' are listed. DummyArg1 records whether that pressure belongs to the inlet
                        ' side (1) or the outlet side (2).
                        Select Case OutType
                            Case pumpsumOutputEnum.pumpsumPStaticIn
                                PMin = InOutJctPress(JctPos, 1)
                                DummyArg1 = 1
                            Case pumpsumOutputEnum.pumpsumPStaticOut
                                PMin = InOutJctPress(JctPos, 2)
                                DummyArg1 = 2
                            Case pumpsumOutputEnum.pumpsumPStagIn
                                PMin = InOutJctPress(JctPos, 3)
                                DummyArg1 = 1
                            Case pumpsumOutputEnum.pumpsumPStagOut
                                PMin = InOutJctPress(JctPos, 4)
                                DummyArg1 = 2
                        End Select

                        ' Only pressures above the flag threshold are converted; the rest become
                        ' one of two flags, chosen below.
                        If PMin > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then
                                'relative pressure units need the ambient pressure at the junction elevation
                                If Not UNITS.IsPressAbsolute(UnitsText) Then
                                    PMax = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctPos).JctElevation(DummyArg1), 0)
                                Else
                                    PMax = 0.0#
                                End If
                                TempArray(K) = UNITS.ConvertPressure(PMin, "psia", UnitsText, PMax)
                            Else

                                TempArray(K) = PMin
                            End If
                        Else
                            ' When the pressure is not above the threshold, a junction whose
                            ' ModelStatus is 8 or more gets the flag from GetSpecialOutputFlags(4,
                            ' False); all other junctions get the one from
                            ' GetSpecialOutputFlags(3, False).
                            If JctObj(JctPos).ModelStatus >= 8 Then
                                TempArray(K) = GetSpecialOutputFlags(4, False)
                            Else
                                TempArray(K) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    Else
                        ' For stored pressures, the ambient pressure for relative units is also
                        ' read from stored output, not computed from elevation.
                        If DummyP > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then
                                If Not UNITS.IsPressAbsolute(UnitsText) Then
                                    Select Case OutType
                                        Case pumpsumOutputEnum.pumpsumPStaticIn
                                            DummyArg1 = 1
                                        Case pumpsumOutputEnum.pumpsumPStaticOut
                                            DummyArg1 = 2
                                        Case pumpsumOutputEnum.pumpsumPStagIn
                                            DummyArg1 = 1
                                        Case pumpsumOutputEnum.pumpsumPStagOut
                                            DummyArg1 = 2
                                    End Select
                                    ' The pump row identifier comes from MSPumpSumOutput for list
                                    ' requests and from RowPumpIndex otherwise.
                                    If Index = -1 Then
                                        DummyArg6 = MSPumpSumOutput(K)
                                    Else
                                        DummyArg6 = RowPumpIndex(K)
                                    End If
                                    ' Item 64 is read for the inlet side and item 65 for the
                                    ' outlet side; the ambient value is returned in PMax.
                                    If DummyArg1 = 1 Then
                                        GetJctIndexOrValueFromOutFile(Index, DummyArg6, 64, TimeStep, bFoundPstore, JctPos, PMax)
                                    Else
                                        GetJctIndexOrValueFromOutFile(0, DummyArg6, 65, TimeStep, bFoundPstore, JctPos, PMax)
                                    End If
                                Else
                                    PMax = 0.0#
                                End If
                                ' The stored pressure is treated as psia and converted with the
                                ' ambient value just found.
                                TempArray(K) = UNITS.ConvertPressure(DummyP, "psia", UnitsText, PMax)
                            Else

                                TempArray(K) = DummyP
                            End If
                        Else
                            ' Stored flag values are returned unchanged.
                            TempArray(K) = DummyP
                        End If
                    End If
                Next K

            ' An OutType with no Case above fills every requested row with the flag.
            Case Else
                For K = BeginIndx To LastIndx
                    TempArray(K) = GetSpecialOutputFlags(3, False)
                Next K
        End Select

    End Sub

End Module
