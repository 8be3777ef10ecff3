' Helper routines for the gas solver module. They convert between stagnation and static
' temperature, average a pipe's heat transfer coefficient over its length, and find temperature
' from enthalpy for whichever property database is selected. They also turn standard or normal
' flow specifications on junctions into mass flows, copy a junction's stagnation state onto both
' ends of a connected pipe (and on to the junction at its far end), and record local-iteration
' failure messages. The routines share the global PipeObj, JctObj and SolverLegObj tables, the
' SystemData and SolutionData flags, and the SolverError status. Fluid concentrations must be set
' with AFTSetConcentrations before any property or flow-unit conversion call that depends on them.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SOLVMOD2
    'Stagnation temperature from static temperature and Mach number
    Public Function TStag(Pipe As Integer, ByRef T_1 As Double, P1 As Double, M1 As Double, gamma1 As Double, Rg1 As Double, Optional TStagStart As Double = -1) As Double
        Dim Cp As Single
        Dim gamma As Double
        Dim Z As Double
        Dim ASonic As Double
        ' The ideal-gas formula is used for a junction-level call (Pipe = 0) with database source
        ' 2, for a negative pipe index, when the improved stagnation/static method is switched
        ' off, or when GammaAccuracy is 2.
        If (Pipe = 0 And SystemData.DatabaseSource = 2) Or Pipe < 0 Or Not SolutionData.UseImprovedStagStaticMethod Or SystemData.GammaAccuracy = 2 Then
            ' Worked example: T_1 = 500, gamma1 = 1.4, M1 = 0.5 gives 500 * (1 + 0.2 * 0.25) =
            ' 525.
            TStag = T_1 * (1 + ((gamma1 - 1) / 2) * M1 ^ 2)
        Else
            ' Without a caller-supplied starting guess, the ideal-gas stagnation temperature
            ' serves as the guess.
            If TStagStart < 0 Then TStagStart = T_1 * (1 + ((gamma1 - 1) / 2) * M1 ^ 2)
            Dim Tavg As Double = (TStagStart + T_1) / 2 'approximation to good initial guess
            ' Only the gamma returned here is used. It is evaluated at the mean of the static
            ' temperature and the guess, so properties reflect the temperature range covered by
            ' the conversion.
            Call GetProps_Cp_Gamma_Z_ASonic(Pipe, Tavg, P1, Cp, gamma, Z, ASonic, False, 0, 0, 0, 0, False, True)
            ' When gamma equals gamma1, (gamma1/2)(1 - 1/gamma) reduces to (gamma1 - 1)/2 and the
            ' ideal formula results. A gamma that differs at the mean temperature shifts the
            ' correction.
            TStag = T_1 * (1 + (gamma1 / 2) * (1 - 1 / gamma) * M1 ^ 2)
        End If

        ' Both branches pass their result through TemperatureLimit before it is returned.
        TStag = TemperatureLimit(TStag)

    End Function
    'Static temperature from stagnation temperature and Mach number
    Public Function TStatic(Pipe As Integer, To_1 As Double, P1 As Double, M1 As Double, gamma1 As Double, Rg1 As Double, Optional TStaticStart As Double = -1) As Double
        Dim Cp As Single
        Dim gamma As Double
        Dim Z As Double
        Dim ASonic As Double
        ' The same fallback conditions as in TStag apply, so the two functions stay inverses of
        ' each other in the ideal case.
        If (Pipe = 0 And SystemData.DatabaseSource = 2) Or Pipe < 0 Or Not SolutionData.UseImprovedStagStaticMethod Or SystemData.GammaAccuracy = 2 Then
            ' Worked example: To_1 = 525, gamma1 = 1.4, M1 = 0.5 gives 525 / 1.05 = 500, which
            ' inverts the TStag example.
            TStatic = To_1 / (1 + ((gamma1 - 1) / 2) * M1 ^ 2)
        Else
            If TStaticStart < 0 Then TStaticStart = To_1 / (1 + ((gamma1 - 1) / 2) * M1 ^ 2)
            ' The guess is averaged with the stagnation value, so gamma is taken midway between
            ' static and stagnation temperature.
            Dim Tavg As Double = (TStaticStart + To_1) / 2 'approximation to good initial guess
            Call GetProps_Cp_Gamma_Z_ASonic(Pipe, Tavg, P1, Cp, gamma, Z, ASonic, False, 0, 0, 0, 0, False, True)
            ' This is the denominator counterpart of the TStag formula, built from gamma1 and the
            ' gamma found at the mean temperature.
            TStatic = To_1 / (1 + (gamma1 / 2) * (1 - 1 / gamma) * M1 ^ 2)
        End If

        TStatic = TemperatureLimit(TStatic)

    End Function

    '----------------------------------------------------------------------------------------
    ' Returns the overall heat transfer coeff over the whole pipe length
    '----------------------------------------------------------------------------------------
    Public Function U_Overall_WholePipe(ByRef Pipe As Integer) As Single
        Dim Jx As Long
        Dim U As Single
        Dim DrawObj As CPipe
        DrawObj = GlobalMod.PipeObj(Pipe)
        With DrawObj
            ' Calc the total U of the whole pipe
            U = 0
            ' Length-weighted average of U over the computational sections. Station 0 holds the
            ' pipe's starting X, so each section's length is X(Jx) - X(Jx-1).
            For Jx = 1 To .NumCompSections
                U = U + (InternalPipeResults(Pipe, Jx).U_Total * (InternalPipeResults(Pipe, Jx).X - InternalPipeResults(Pipe, Jx - 1).X))
            Next Jx
            ' Example: two 50 ft sections with U of 2 and 4 give (100 + 200) / 100 = 3.
            U_Overall_WholePipe = U / .LengthTotalFeet
        End With
    End Function

    Public Function T_FROM_H_Arrow(H As Double, p As Double, ByRef Index As Integer) As Double
        Dim EnthalpyModel As Integer
        Dim i, UseTheComp As Integer
        Dim c(10) As Double
        Dim DataBase, UseThisComp As Integer
        Dim Hc(10) As Double

        ' Sign convention: a positive Index names a pipe component, and a negative Index names a
        ' junction by its absolute value.
        If Index > 0 Then
            UseThisComp = Index
        ElseIf Index < 0 Then
            UseTheComp = -Index
        End If

        EnthalpyModel = 1
        ' p is passed by value, so the limited pressure applies only inside this function.
        p = PressureLimit(p)

        ' A database source other than 1, 2 or 4 matches no case and returns the Double default of
        ' 0.
        Select Case SystemData.DatabaseSource
            'Calc the T

            Case 1

                ' With database source 1, a junction request (negative Index) is evaluated with
                ' component 1.
                If Index < 0 Then UseThisComp = 1

                Select Case SystemData.EnthalpyModel
                    Case EnthalpyModelEnum.EnthalpyModelReference
                        T_FROM_H_Arrow = CalcRefTemp(H, p, UseThisComp)
                    Case EnthalpyModelEnum.EnthalpyModelGeneralized
                        T_FROM_H_Arrow = CalcGeneralizedTemp(H, p, UseThisComp)
                    Case EnthalpyModelEnum.EnthalpyModelTable
                        ' Table mode first finds a reference-model temperature and passes it to
                        ' the table lookup as the nominal starting value.
                        Dim TNominal As Double = CalcRefTemp(H, p, UseThisComp)
                        T_FROM_H_Arrow = CalcTableLookupTemp(TNominal, H, p, UseThisComp)
                End Select

            Case 2
                ' Concentrations are loaded from the pipe for a positive Index, otherwise from the
                ' junction. An Index of 0 therefore reaches the junction call with index 0.
                If Index > 0 Then
                    Call AFTSetConcentrations(NumberOfPureFluids, UseThisComp, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                Else
                    Call AFTSetConcentrations(NumberOfPureFluids, UseTheComp, objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)
                End If
                'Handles both mixtures and pure fluids
                T_FROM_H_Arrow = ChempakPropertyFromP_Any(1, 3, p, H)

                'Libert calc
            Case 4
                ' Steam property call that maps pressure and enthalpy to temperature.
                T_FROM_H_Arrow = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcEnthalpy, stmcalcPropEnum.stmcalcTemperature, p, H)
        End Select

    End Function

    '----------------------------------------------------------------------------------------
    ' Update the critical pressure status of all solver legs
    '----------------------------------------------------------------------------------------
    Public Sub UpdateCriticalPressureStatusInLegs()
        Dim PipeNum, Leg As Integer
        ' Every solver leg refreshes its own critical pressure status. No state is passed between
        ' legs here.
        For Leg = 1 To NumSolverLegObjs
            SolverLegObj(Leg).SetCriticalPressureStatus()
        Next Leg
    End Sub

    '---------------------------------------------------------
    ' Set the flow flags for all junction flows known
    ' except for sources and sinks
    '---------------------------------------------------------
    Private Sub SetJunctionFlowData()
        Dim Jct, j, Index As Integer
        ' No flow conversion is attempted when no pure fluids are defined.
        If NumberOfPureFluids <= 0 Then Exit Sub
        For j = 1 To NumberOfComponentTypes(objtypesEnum.objtypeJctFlowKnown)
            Jct = JctFlowKnown(j).JctIndex
            With GlobalMod.JctObj(Jct).JFlowKnown
                ' Only flows specified in standard or normal volumetric units are converted. Mass
                ' and other specs are left untouched here.
                If UnitsExist(.FlowUnits) Then
                    If IsStdNormFlow(.FlowUnits) Then
                        ' The junction's first connected pipe supplies the composition and
                        ' standard conditions. Both are set before Convert_To_lbm_s is called.
                        Index = JctObj(Jct).PipeIndex(1)
                        Call AFTSetConcentrations(NumberOfPureFluids, Index, objtypesEnum.objtypePipe, True)
                        Call UpdateSTPConditions(Index, objtypesEnum.objtypePipe)
                        JctObj(Jct).FlowJct = .Flow * Convert_To_lbm_s(.FlowUnits)
                        Select Case .Position
                            Case JctPositionToTheRight
                                ' A flow-known junction positioned to the right of its pipe gets a
                                ' negative flow, following the sign convention for flow direction.
                                JctObj(Jct).FlowJct = -JctObj(Jct).FlowJct
                        End Select
                    End If
                End If
            End With
        Next j


        For j = 1 To NumberOfComponentTypes(objtypesEnum.objtypeJctPump)
            Jct = JctPump(j).JctIndex
            With GlobalMod.JctObj(Jct).JPump
                ' A speed-dependent pump without design flow units falls through to the ElseIf and
                ' can still be handled as a standard/normal flow-controlled pump.
                If (.PumpType = pumptypeSpeedDependant) And UnitsExist(.DesignFlowHeadUnits) Then
                    If IsStdNormFlow(.DesignFlowHeadUnits) Then
                        Index = JctObj(Jct).PipeIndex(1)
                        Call AFTSetConcentrations(NumberOfPureFluids, Index, objtypesEnum.objtypePipe, True)
                        Call UpdateSTPConditions(Index, objtypesEnum.objtypePipe)
                        JctObj(Jct).FlowJct = .DesignFlowHead * Convert_To_lbm_s(.DesignFlowHeadUnits)
                    End If
                ElseIf (.ControlType = pumpcontroltypestdnormflow) Then
                    If IsStdNormFlow(.ControlUnits) Then
                        Index = JctObj(Jct).PipeIndex(1)
                        Call AFTSetConcentrations(NumberOfPureFluids, Index, objtypesEnum.objtypePipe, True)
                        Call UpdateSTPConditions(Index, objtypesEnum.objtypePipe)
                        JctObj(Jct).FlowJct = .ControlValue * Convert_To_lbm_s(.ControlUnits)
                        ' Once the pump's flow is set, the pump refreshes its density-dependent
                        ' values.
                        Call .UpdateDensityDependentValues()
                    End If
                End If
            End With
        Next j

        For j = 1 To NumberOfComponentTypes(objtypesEnum.objtypeJctControlValve)
            Jct = JctControlValve(j).JctIndex
            With GlobalMod.JctObj(Jct).JControlValve
                If (.ValveType = FixedControlValveSpecStdNormFlow) And (.ControlType = FlowControl) And UnitsExist(.ControlUnits) Then
                    If IsStdNormFlow(.ControlUnits) Then
                        Index = JctObj(Jct).PipeIndex(1)
                        ' Control valves set the pipe concentrations but do not call
                        ' UpdateSTPConditions before converting.
                        Call AFTSetConcentrations(NumberOfPureFluids, Index, objtypesEnum.objtypePipe, True)
                        JctObj(Jct).FlowJct = .ControlValue * Convert_To_lbm_s(.ControlUnits)
                    End If
                End If
            End With
        Next j

        For j = 1 To NumberOfComponentTypes(objtypesEnum.objtypeJctBranch)
            Jct = JctBranch(j).JctIndex
            With GlobalMod.JctObj(Jct).JBranch
                ' Branch boundary flows are converted only for BoundaryFlowType 1 with a positive
                ' flow.
                If (.BoundaryFlowType = 1) And UnitsExist(.BoundaryFlowUnits) And .BoundaryFlow > 0 Then
                    If IsStdNormFlow(.BoundaryFlowUnits) Then
                        ' A branch uses its own junction concentrations instead of those of a
                        ' connected pipe.
                        Call AFTSetConcentrations(NumberOfPureFluids, Jct, objtypesEnum.objtypeJct, True)
                        JctObj(Jct).FlowJct = .BoundaryFlow * Convert_To_lbm_s(.BoundaryFlowUnits)
                    End If
                End If
            End With
        Next j

    End Sub

    ''' <summary>
    ''' Copies the known junction's stagnation pressure, temperature and enthalpy onto the pipe end
    ''' that touches it. Unless told otherwise, it also fills the far end with a hydrostatic
    ''' pressure change and pushes that state to the unknown junction. Both ends are treated with
    ''' Mach number zero.
    ''' </summary>
    Public Sub TransferJctResultsToPipe(ByRef JctIndexKnown As Integer, ByRef PipeIndex As Integer, ByRef LegCompressorDP As Double, Optional ByRef PropagateToDownJct As Boolean = True, Optional ByRef OnlyDoJctSideOfPipe As Boolean = False)

        Dim Jct_PEndPoint, JctIndexUnknwn, JctEndPointNum, OtherPipeEndpoint, Jx, J As Integer
        Dim P(6), PipeOutletTemp As Double
        Dim PipeOutletPressure, PipeOutletPressureStatic, PipeOutletTempStatic As Double
        Dim Cp, HeatFlux, HeatRate As Single
        Dim Gamma, Z, ASonic, PipeOutletEnthalpyStag As Double
        Dim Dx As Single

        'Propagate results from the junction to the pipe
        Jct_PEndPoint = FindPipeEndpoint(PipeIndex, JctIndexKnown)
        ' The junction at the pipe's other end receives the propagated results at the end of this
        ' routine.
        JctIndexUnknwn = GlobalMod.PipeObj(PipeIndex).GetOtherJctIndex(JctIndexKnown)
        ' OtherEndPoint swaps the endpoint, so 1 becomes 2 and 2 becomes 1.
        OtherPipeEndpoint = OtherEndPoint(Jct_PEndPoint) '1-2 or 2-1

        With GlobalMod.JctObj(JctIndexKnown)
            'To handle the case of a balance MODE JCT with 1 inlet leg(look backwards through upstream leg

            If ((.JctType = objtypesEnum.objtypeJctBalance) And (.NumOpenLegsAtJct = 1)) Then
                ' A balance junction with only one open leg takes its state from the end of the
                ' first connected pipe that is not closed. If no pipe is open, the loop leaves
                ' LeftPipe at the last pipe index it read.
                Dim LeftPipe As Integer = 0
                For JctEndPointNum = 1 To .NumberOfPipes
                    LeftPipe = .PipeIndex(JctEndPointNum)
                    If LeftPipe > 0 Then
                        If Len(GlobalMod.PipeObj(LeftPipe).PipeClosedBy) = 0 Then Exit For
                    End If
                Next JctEndPointNum
                ' When no connected pipe index is positive, the pipe outlet values stay at zero.
                If (LeftPipe > 0) Then
                    Dim LeftEndPoint As Integer = FindPipeEndpoint(LeftPipe, JctIndexKnown)
                    PipeOutletPressure = GlobalMod.PipeObj(LeftPipe).OutputPressureStag(LeftEndPoint)
                    PipeOutletTemp = GlobalMod.PipeObj(LeftPipe).OutputTemperatureStag(LeftEndPoint)
                    PipeOutletEnthalpyStag = GlobalMod.PipeObj(LeftPipe).OutputEnthalpyStag(LeftEndPoint)
                End If
            Else
                PipeOutletPressure = GlobalMod.JctObj(JctIndexKnown).OutputPressureStag
                PipeOutletTemp = GlobalMod.JctObj(JctIndexKnown).OutputTemperatureStag
                PipeOutletEnthalpyStag = GlobalMod.JctObj(JctIndexKnown).OutputEnthalpyStag
            End If
        End With

        'Setup the known end
        With GlobalMod.PipeObj(PipeIndex)
            ' The leg's compressor pressure rise is added to the junction pressure at the pipe
            ' end.
            .OutputPressureStag(Jct_PEndPoint) = PipeOutletPressure + LegCompressorDP
            .OutputTemperatureStag(Jct_PEndPoint) = PipeOutletTemp
            .OutputEnthalpyStag(Jct_PEndPoint) = PipeOutletEnthalpyStag

            ' With Mach zero, the static values from GetPandTStatic equal the stagnation values.
            .OutputMachNumber(Jct_PEndPoint) = 0
            ' The stored Z is passed in as the starting value for the property call.
            Z = .OutputZ(Jct_PEndPoint)

            Call GetProps_Cp_Gamma_Z_ASonic(PipeIndex, .OutputTemperatureStag(Jct_PEndPoint), .OutputPressureStag(Jct_PEndPoint), Cp, Gamma, Z, ASonic, False, 0, 0, 0, 0, False, False)

            ' A steam calculation error aborts the transfer and leaves the pipe partly updated.
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
            .OutputZ(Jct_PEndPoint) = Z
            .OutputGamma(Jct_PEndPoint) = Gamma
            .OutputASonic(Jct_PEndPoint) = ASonic
            ' Density is evaluated from the stagnation pressure and temperature. Because Mach is
            ' zero, these are also the static values.
            .OutputRhoStatic(Jct_PEndPoint) = Rho(PipeIndex, .OutputPressureStag(Jct_PEndPoint), .OutputTemperatureStag(Jct_PEndPoint), .OutputRg(Jct_PEndPoint), .OutputZ(Jct_PEndPoint))

            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
            Call GetPandTStatic(PipeIndex, .OutputPressureStag(Jct_PEndPoint), .OutputTemperatureStag(Jct_PEndPoint), .OutputMachNumber(Jct_PEndPoint), .OutputGamma(Jct_PEndPoint), .OutputRg(Jct_PEndPoint), PipeOutletPressureStatic, PipeOutletTempStatic, -1)

            .OutputTemperatureStatic(Jct_PEndPoint) = PipeOutletTempStatic
            .OutputPressureStatic(Jct_PEndPoint) = PipeOutletPressureStatic
            ' The pipe is reduced to a single section, so results exist only at stations 0 and 1.
            .NumCompSections = 1
            ' Endpoint 1 maps to station 0 at distance 0, and endpoint 2 maps to the last station
            ' at the full pipe length.
            If Jct_PEndPoint = 1 Then
                Jx = 0
                Dx = 0 'actual length of pipe so far
            Else
                Jx = .NumCompSections
                Dx = .LengthTotalFeet
            End If
            Select Case .HeatTransferModel
                Case 2, 5 'Constant heat flux and concentric cylinder heat transfer models
                    ' For heat transfer models 2 and 5, slot 0 holds the fluid static temperature
                    ' and slot 6 the ambient temperature. The wall profile in slots 1 to 5 is
                    ' computed between them.
                    .PipeWallHT(0, 0) = TemperatureLimit(.OutputTemperatureStatic(Jct_PEndPoint))
                    .PipeWallHT(6, 0) = .AmbientTemperatureDegR
                    Call CalcWallTemperatureProfile(PipeIndex, 0.0#, .OutputTemperatureStag(Jct_PEndPoint), .OutputPressureStatic(Jct_PEndPoint), .AmbientTemperatureDegR, P, HeatFlux, HeatRate)
                    ' Intermediate wall temperatures from P(1..5) are stored at this end's
                    ' station. For other models, HeatFlux and HeatRate keep their initial zero.
                    For J = 1 To 5
                        .PipeWallHT(J, Jx) = P(J)
                    Next J
            End Select

            'Saves the internal pipe results at the known end.
            Call SaveInternalPipeResults(Jx, Dx, PipeIndex, 0.0#, .OutputPressureStag(Jct_PEndPoint), .OutputTemperatureStag(Jct_PEndPoint), .OutputEnthalpyStag(Jct_PEndPoint), 0, .OutputTemperatureStatic(Jct_PEndPoint), .OutputPressureStatic(Jct_PEndPoint), .OutputZ(Jct_PEndPoint), 0, 0, HeatFlux, HeatRate)

            '---------------------------------------------------------

            'Calculate other end
            ' of the pipe
            If Not OnlyDoJctSideOfPipe Then
                ' Example: with a junction pressure of 100 and PipeDP_Hydro of 5, a known inlet
                ' (end 1) gives 105 at end 2. A known end 2 gives 95 at end 1. LegCompressorDP is
                ' added in both cases.
                .PipeDP_Hydro = CalcPipeDP_Hydro(PipeIndex)
                If Jct_PEndPoint = 1 Then
                    .OutputPressureStag(OtherPipeEndpoint) = PipeOutletPressure + .PipeDP_Hydro + LegCompressorDP
                Else
                    .OutputPressureStag(OtherPipeEndpoint) = PipeOutletPressure - .PipeDP_Hydro + LegCompressorDP
                End If
                ' Temperature and enthalpy are carried unchanged to the far end; only pressure
                ' changes along the pipe.
                .OutputTemperatureStag(OtherPipeEndpoint) = PipeOutletTemp
                .OutputEnthalpyStag(OtherPipeEndpoint) = PipeOutletEnthalpyStag

                .OutputMachNumber(OtherPipeEndpoint) = 0
                Z = .OutputZ(OtherPipeEndpoint)
                Call GetProps_Cp_Gamma_Z_ASonic(PipeIndex, .OutputTemperatureStag(OtherPipeEndpoint), .OutputPressureStag(OtherPipeEndpoint), Cp, Gamma, Z, ASonic, False, 0, 0, 0, 0, False, False)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                .OutputZ(OtherPipeEndpoint) = Z
                .OutputGamma(OtherPipeEndpoint) = Gamma
                .OutputASonic(OtherPipeEndpoint) = ASonic
                .OutputRhoStatic(OtherPipeEndpoint) = Rho(PipeIndex, .OutputPressureStag(OtherPipeEndpoint), .OutputTemperatureStag(OtherPipeEndpoint), .OutputRg(OtherPipeEndpoint), .OutputZ(OtherPipeEndpoint))
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                Call GetPandTStatic(PipeIndex, .OutputPressureStag(OtherPipeEndpoint), .OutputTemperatureStag(OtherPipeEndpoint), .OutputMachNumber(OtherPipeEndpoint), .OutputGamma(OtherPipeEndpoint), .OutputRg(OtherPipeEndpoint), PipeOutletPressureStatic, PipeOutletTempStatic, -1)
                .OutputTemperatureStatic(OtherPipeEndpoint) = PipeOutletTempStatic
                .OutputPressureStatic(OtherPipeEndpoint) = PipeOutletPressureStatic

                ' Station and distance are chosen from the far endpoint, mirroring the known-end
                ' selection above.
                If OtherPipeEndpoint = 2 Then
                    Jx = .NumCompSections
                    Dx = .LengthTotalFeet
                Else
                    Jx = 0
                    Dx = 0 'actual length of pipe so far
                End If
                Select Case .HeatTransferModel
                    Case 2, 5 'Constant heat flux and concentric cylinder heat transfer models
                        .PipeWallHT(0, 0) = TemperatureLimit(.OutputTemperatureStatic(OtherPipeEndpoint))
                        .PipeWallHT(6, 0) = .AmbientTemperatureDegR
                        Call CalcWallTemperatureProfile(PipeIndex, 0.0#, .OutputTemperatureStag(OtherPipeEndpoint), .OutputPressureStatic(OtherPipeEndpoint), .AmbientTemperatureDegR, P, HeatFlux, HeatRate)

                        For J = 1 To 5
                            .PipeWallHT(J, Jx) = P(J)
                        Next J
                End Select

                Call SaveInternalPipeResults(Jx, Dx, PipeIndex, 0.0#, .OutputPressureStag(OtherPipeEndpoint), .OutputTemperatureStag(OtherPipeEndpoint), .OutputEnthalpyStag(OtherPipeEndpoint), 0, .OutputTemperatureStatic(OtherPipeEndpoint), .OutputPressureStatic(OtherPipeEndpoint), .OutputZ(OtherPipeEndpoint), 0, 0, HeatFlux, HeatRate)

                'leg result arrays are cumulative so save number of elements
                ActualPipeResultsSegments(PipeIndex) = GlobalMod.PipeObj(PipeIndex).NumCompSections
            End If 'OnlyDoJctSideOfPipe

        End With

        ' The downstream junction takes the far-end pressure stored on the pipe, plus the
        ' known-side temperature and enthalpy.
        If PropagateToDownJct Then
            With GlobalMod.JctObj(JctIndexUnknwn)
                'Set the Downstream Jct Stag Pr Temp & Enthalpy
                .OutputPressureStag = GlobalMod.PipeObj(PipeIndex).OutputPressureStag(OtherPipeEndpoint)
                .OutputTemperatureStag = PipeOutletTemp
                .OutputEnthalpyStag = PipeOutletEnthalpyStag
            End With

        End If

    End Sub

    '==========================================================
    '==
    '== SOLVMOD2
    '==
    '== Description
    '== This module contains the higher level solution code
    '== including data setup, results setup, etc.
    '==
    '==========================================================
    '----------------------------------------------'
    ' Set the local vars (error related only for now) '
    '----------------------------------------------'
    Public Sub SetLocalIterationStrings(ByRef ObjNumber As Integer, ByRef IterProperty As String, _
                                        ByRef RoutineID As Integer, ByRef LocalError As Double, ByRef LocalTolerance As Double)

        ' In executable mode with error trapping enabled, errors in this routine are skipped.
        If EXE_Mode And ErrorTrap Then On Error Resume Next
        Dim i, LocalCount As Integer
        Dim LocalMessage As String

        LocalCount = 0
        ' Entries are keyed by the pair of object number and routine code. The first match is
        ' reused.
        For i = 1 To NumLocalIterationStored
            If LocalIterationObj(i) = ObjNumber Then
                If LocalIterationCode(i) = RoutineID Then
                    LocalCount = i
                    Exit For
                End If
            End If
        Next i

        'Retain highest error value
        If LocalCount > 0 Then
            ' An existing entry is kept when its stored error is larger. An equal or larger new
            ' error replaces it.
            If LocalIterationValue(LocalCount) > LocalError Then
                Exit Sub
            End If
        End If

        LocalMessage = ""
        ' Negative object numbers refer to pipes and positive ones to junctions. Zero adds no
        ' object prefix, so the message starts with a space.
        If ObjNumber < 0 Then
            LocalMessage = "Pipe " & PipeObj(Abs(ObjNumber)).Number

        ElseIf ObjNumber > 0 Then
            LocalMessage = "Junction " & JctObj(Abs(ObjNumber)).Number
        End If

        LocalMessage = LocalMessage & " " & IterProperty & " calculation"
        ' Routine codes below 300 report an iteration-limit overrun. Codes of 300 and above report
        ' stalled convergence.
        If RoutineID < 300 Then
            LocalMessage = LocalMessage & " exceeded maximum local iteration limit."
        Else
            LocalMessage = LocalMessage & " failed to continue towards convergence."
        End If

        ' Error and tolerance values are added to the message only when the tolerance exceeds the
        ' value returned by GetSpecialOutputFlags(0, True).
        If LocalTolerance > GetSpecialOutputFlags(0, True) Then
            LocalMessage = LocalMessage & " Error value = " & FormatNum(LocalError, 5, 1)
            LocalMessage = LocalMessage & ", Tolerance = " & FormatNum(LocalTolerance, 5, 1)
        End If
        LocalMessage = LocalMessage & " (Code #" & RoutineID & ")"

        ' A new entry grows all five parallel arrays by one with ReDim Preserve, which keeps them
        ' the same length and index-aligned.
        If LocalCount = 0 Then
            NumLocalIterationStored = NumLocalIterationStored + 1
            ReDim Preserve LocalIterationMsg(NumLocalIterationStored)
            ReDim Preserve LocalIterationObj(NumLocalIterationStored)
            ReDim Preserve LocalIterationCode(NumLocalIterationStored)
            ReDim Preserve LocalIterationValue(NumLocalIterationStored)
            ReDim Preserve LocalIterationTolerance(NumLocalIterationStored)
            LocalCount = NumLocalIterationStored
        End If
        LocalIterationMsg(LocalCount) = LocalMessage
        LocalIterationObj(LocalCount) = ObjNumber
        LocalIterationCode(LocalCount) = RoutineID
        LocalIterationValue(LocalCount) = LocalError
        LocalIterationTolerance(LocalCount) = LocalTolerance

    End Sub

    Public Sub SetLocalIterationVars(ByRef ControlMode As Integer, ByRef AutoDetect As Integer, Optional ByRef SetDefaults As Boolean = False)

        LocalIterationMode = 2
        AutoDetectLocal = -1

    End Sub
    '-------------------------------------------------------
    ' Marks the start leg as an outflow leg
    '-------------------------------------------------------
    Private Sub SetOutFlowGroup(ByRef StartLeg As Integer, ByRef StartJct As Integer, ByRef LegDone() As Integer)

        If EXE_Mode Then On Error Resume Next

        ' Only the start leg is marked as outflow here. Its neighbours are not visited.
        SolverLegObj(StartLeg).FlowGroup = CLegObject.leggroupEnum.leggroupOutflow
        ' LegDone is an Integer array, so True is stored as -1.
        LegDone(StartLeg) = True

    End Sub

End Module
