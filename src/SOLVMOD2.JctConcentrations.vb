Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Arro.toolbox

Partial Module SOLVMOD2
	
    ''' <summary>
    ''' Mixes pure-fluid concentrations at junctions from their inflows and copies them down
    ''' outgoing legs until a pass converges. It then sets gas constants and pump curve constants.
    ''' When DoConcentrations is True and ConcentrationBalance is off, the jump to 1961 also skips
    ''' the UpdateJunctionData block, so loss data, flow data and pump constants are not set on that
    ''' call.
    ''' </summary>
    Sub CalcJctandPipeConcentrations(Optional ByRef UpdateJunctionData As Boolean = True, Optional ByRef DoConcentrations As Boolean = True)
        Dim SumFin, SumConc As Double
        Dim X1 As Double
        Dim j, ThisLegIndex, ThisPipeIndex, ThisPipeJctIndex, LegAtJct As Integer
        Dim LJct As Integer
        Dim MaxJct_Renamed, NumLegsAtJct, NumPipes, K, i, ThisConstant As Integer
        Dim Check1 As Boolean
        Dim ConVerged As Boolean
        Dim dContinueLoop As Boolean
        Dim inf1 As Integer
		
        'Junction Data  - Inlet Flow Weighted average concentration
        'Note OutputConc(N_LBM_LBM) is set in CalcPipeVapor_Pressure
        If DoConcentrations Then

            'if going to do partial component recovery then the
            'junction data code (below) must not run at this time.
            'It is currently run in Do_Partial_Component_Recovery() module (FovCond_Recov)
            If Not COMPDATA.SolutionData.ConcentrationBalance Then GoTo 1961

            ' Fixed inputs to the gas-constant property call below, the same for every leg.
            Dim RnJL As Double = 14.7
            Dim sPipeMainIndex As Integer
            Dim Rum6 As Double
            Dim SumLegFlow As Double
            Dim K_Cv As Double
            K_Cv = 1000
            dContinueLoop = True
            ' There is no pass limit: the loop repeats until one full pass meets both tolerances
            ' at every junction.
            While (dContinueLoop = True)

                dContinueLoop = False

                For MaxJct_Renamed = 1 To MaxJctIndex
                    ' Save every junction first so the convergence test compares against
                    ' start-of-pass values, even after propagation from other junctions overwrites
                    ' them.
                    JctObj(MaxJct_Renamed).SaveRestoreConcentrations(saverestoreEnum.dataSave)
                Next MaxJct_Renamed

                '         Set flows and concentrations
                For MaxJct_Renamed = 1 To MaxJctIndex
                    With JctObj(MaxJct_Renamed)

                        '        Get output concentration
                        '         Need to solve junction concentration
                        'Note: Source junctions are set in CALCOpenLegVapor_Pressure
                        'Note: FluidSource junctions do not need the following calculation
                        If (.NumOpenLegsAtJct > 1) Or (.JctType = 2) Or (.JctType = 4) Or Is_Exit_Type(MaxJct_Renamed) = True Then

                            For J = 1 To NumberOfPureFluids
                                SumFin = 0
                                SumConc = 0

                                '         Calculate the output concentration
                                If ((.NumOpenLegsAtJct > 1) And (.JctType <> 2) And (.JctType <> 4)) Or (SpecialBalanceConcentration(MaxJct_Renamed) = True) Or Is_Exit_Type(MaxJct_Renamed) = True Then


                                    '         Loop through the legs at the junction
                                    For NumLegsAtJct = 1 To .NumLegsAtJct

                                        '         Get leg index
                                        ThisLegIndex = .LegsAtJct(NumLegsAtJct)

                                        If (SolverLegObj(ThisLegIndex).LegType < 8) Then
                                            ' A leg counts as inflow when its signed position at
                                            ' the junction has the same sign as its flow. A
                                            ' positive position picks the leg's last pipe,
                                            ' otherwise its first. Legs of type 8 and above never
                                            ' contribute.
                                            If Math.Sign(.LegsAtJctSigned(NumLegsAtJct)) = Math.Sign(SolverLegObj(ThisLegIndex).FlowLeg) Then
                                                '         Find the pipe index that has a non zero flow param
                                                If .LegsAtJctSigned(NumLegsAtJct) > 0 Then
                                                    sPipeMainIndex = SolverLegObj(ThisLegIndex).LastPipeIndex
                                                Else
                                                    sPipeMainIndex = SolverLegObj(ThisLegIndex).PipeIndex(1)
                                                End If
                                                '         Add the mass fraction flow 
                                                SumFin = SumFin + Math.Abs(PipeObj(sPipeMainIndex).OutputFlowPipe)
                                                SumConc = SumConc + Math.Abs(PipeObj(sPipeMainIndex).OutputFlowPipe) * PipeObj(sPipeMainIndex).OutputConc(J)
                                            End If
                                        End If
                                    Next NumLegsAtJct

                                    '         Add any positive branch flow
                                    If .JctType = 1 And JctObj(MaxJct_Renamed).FlowJct > 0 Then
                                        SumFin = SumFin + JctObj(MaxJct_Renamed).FlowJct
                                        SumConc = SumConc + JctObj(MaxJct_Renamed).FlowJct * Concentration_BranchInFlow(MaxJct_Renamed, J)
                                    End If

                                    '         Any flow into the junction??
                                    If SumFin <> 0 Then
                                        ' Inflow-weighted mean, clamped only at 1. Example: flows
                                        ' 2 at 0.3 and 3 at 0.8 give (0.6 + 2.4) / 5 = 0.6.
                                        .OutputConc(J) = SumConc / SumFin
                                        If .OutputConc(J) > 1 Then .OutputConc(J) = 1
                                    Else ' No flow into the junction
                                        'concentration based on relative area
                                        NumLegsAtJct = 1
                                        SumLegFlow = 0
                                        X1 = 0
                                        For NumLegsAtJct = 1 To .NumLegsAtJct
                                            '         Get leg index
                                            ThisLegIndex = .LegsAtJct(NumLegsAtJct)
                                            If (SolverLegObj(ThisLegIndex).LegType < 8) Then
                                                ' With no inflow, absolute leg flows are summed;
                                                ' only when all are zero does it fall through to
                                                ' the first-leg value. The result is taken as
                                                ' absolute.
                                                SumLegFlow = SumLegFlow + Math.Abs(SolverLegObj(ThisLegIndex).FlowLeg)
                                                If .LegsAtJctSigned(NumLegsAtJct) > 0 Then
                                                    sPipeMainIndex = SolverLegObj(ThisLegIndex).LastPipeIndex
                                                    X1 = X1 + Math.Abs(PipeObj(sPipeMainIndex).OutputFlowPipe) * PipeObj(sPipeMainIndex).OutputConc(J)
                                                Else
                                                    sPipeMainIndex = SolverLegObj(ThisLegIndex).PipeIndex(1)
                                                    X1 = X1 + Math.Abs(PipeObj(sPipeMainIndex).OutputFlowPipe) * PipeObj(sPipeMainIndex).OutputConc(J)
                                                End If
                                            End If
                                        Next NumLegsAtJct
                                        If SumLegFlow <> 0 Then
                                            .OutputConc(J) = Math.Abs(X1 / SumLegFlow)
                                            If .OutputConc(J) > 1 Then .OutputConc(J) = 1
                                        Else
                                            ' If the first leg is of type 8 or above, the junction
                                            ' keeps its previous concentration.
                                            ThisLegIndex = .LegsAtJct(1)
                                            '         Find the pipe index that has a non zero flow param
                                            If (SolverLegObj(ThisLegIndex).LegType < 8) Then
                                                If .LegsAtJctSigned(1) > 0 Then
                                                    sPipeMainIndex = SolverLegObj(ThisLegIndex).LastPipeIndex
                                                    .OutputConc(J) = PipeObj(sPipeMainIndex).OutputConc(J)
                                                Else
                                                    sPipeMainIndex = SolverLegObj(ThisLegIndex).PipeIndex(1)
                                                    .OutputConc(J) = PipeObj(sPipeMainIndex).OutputConc(J)
                                                End If
                                                If .OutputConc(J) > 1 Then .OutputConc(J) = 1
                                            End If
                                        End If
                                    End If

                                End If


                            Next J
                        End If

                        'Added 08/25/09
                        'Junction Separator for MultiPhase Flash conditions - Concentrations
                        'Solved entirely from the Junction Separator (conc and flow into and out of junction)
                        If (.JctType = 26 And .SpecialConditionSolver = 0) Then

                            JctObj(MaxJct_Renamed).FlowJct = 0

                            With .JSeparator

                                For J = 1 To .NumSpecies
                                    For K = 1 To NumberOfPureFluids
                                        If PureFluidNames(K) = .SpeciesName(J) Then

                                            'outgoing junction flow, add to JctObj(MaxJct_Renamed).FlowJct()
                                            If .SpeciesFlowrate(J) < 0 Then
                                                ' SumFin is the total inflow the mixing loop above
                                                ' left behind. A negative species flowrate removes
                                                ' all of that fluid, so FlowJct drops by its full
                                                ' mass flow and its concentration goes to 0.
                                                JctObj(MaxJct_Renamed).FlowJct = JctObj(MaxJct_Renamed).FlowJct - JctObj(MaxJct_Renamed).OutputConc(K) * SumFin
                                                JctObj(MaxJct_Renamed).OutputConc(K) = 0

                                            Else

                                                'incoming flowrate into junction
                                                Rum6 = .SpeciesFlowrate(J) * Convert_To_lbm_s(.FlowrateUnits)

                                                ' At most the fluid's own inflow can be removed.
                                                ' Example: SumFin 10 and concentration 0.4 give 4 of
                                                ' that fluid; Rum6 1.5 leaves FlowJct -1.5 and
                                                ' concentration (4 - 1.5) / 10 = 0.25. With SumFin 0
                                                ' this test is false for any non-negative Rum6, so
                                                ' the division below is not reached.
                                                If Rum6 < JctObj(MaxJct_Renamed).OutputConc(K) * SumFin Then
                                                    'found flowrate of concentration into junction
                                                    JctObj(MaxJct_Renamed).FlowJct = JctObj(MaxJct_Renamed).FlowJct - Rum6
                                                    JctObj(MaxJct_Renamed).OutputConc(K) = (JctObj(MaxJct_Renamed).OutputConc(K) * SumFin - Rum6) / SumFin
                                                Else
                                                    'found flowrate of concentration into junction
                                                    JctObj(MaxJct_Renamed).FlowJct = JctObj(MaxJct_Renamed).FlowJct - JctObj(MaxJct_Renamed).OutputConc(K) * SumFin
                                                    JctObj(MaxJct_Renamed).OutputConc(K) = 0
                                                End If
                                            End If

                                            ' Each separator species maps to the first pure fluid
                                            ' with the same name; species with no match are
                                            ' ignored.
                                            Exit For
                                        End If 'pureFlOUIDnames(K)
                                    Next K
                                Next J
                            End With

                            '        Adjust concentration for fluid entering
                            For J = 1 To NumberOfPureFluids
                                If .OutputConc(J) > 0 Then
                                    If (SumFin + (JctObj(MaxJct_Renamed).FlowJct)) > 0 Then
                                        ' Rescale to the flow left after separation. Continuing
                                        ' the example, 0.25 * 10 / (10 - 1.5) = 0.294. Zero
                                        ' concentrations stay zero, and all go to 0 when no flow
                                        ' remains.
                                        .OutputConc(J) = .OutputConc(J) * SumFin / (SumFin + (JctObj(MaxJct_Renamed).FlowJct))
                                        If .OutputConc(J) > 1 Then .OutputConc(J) = 1
                                    Else
                                        .OutputConc(J) = 0
                                    End If
                                End If
                            Next J
                        End If


                    End With 'Junction(MaxJct_Renamed)
                    ' Push the junction value down every leg that leaves it with non-zero flow: to
                    ' all its pipes and to its inner junctions, but not to the leg's LastJctIndex.
                    ' Junctions handled later in this pass see these values, so index order
                    ' affects how many passes are needed.
                    For J = 1 To NumberOfPureFluids
                        With JctObj(MaxJct_Renamed)
                            For LegAtJct = 1 To .NumLegsAtJct
                                ThisLegIndex = .LegsAtJct(LegAtJct)
                                If SolverLegObj(ThisLegIndex).LegType < 8 Then
                                    'Leg gets the concentration of the junction
                                    LJct = SolverLegObj(ThisLegIndex).LastJctIndex
                                    If (Math.Sign(.LegsAtJctSigned(LegAtJct)) <> Math.Sign(SolverLegObj(ThisLegIndex).FlowLeg) And Math.Abs(SolverLegObj(ThisLegIndex).FlowLeg) > 0) Then
                                        X1 = .OutputConc(J)
                                        If X1 > 1 Then X1 = 1
                                        For NumPipes = 1 To SolverLegObj(ThisLegIndex).NumPipes
                                            ThisPipeIndex = SolverLegObj(ThisLegIndex).PipeIndex(NumPipes)
                                            PipeObj(ThisPipeIndex).OutputConc(J) = X1
                                            ThisPipeJctIndex = SolverLegObj(ThisLegIndex).JctIndex(NumPipes)
                                            If ThisPipeJctIndex <> LJct Then
                                                JctObj(ThisPipeJctIndex).OutputConc(J) = X1
                                            End If
                                        Next NumPipes
                                    End If
                                End If
                            Next LegAtJct

                        End With
                    Next J

                    ' Once one junction fails, the rest of the pass still updates concentrations
                    ' but skips the test, since another pass is already due.
                    If Not dContinueLoop Then
                        For J = 1 To NumberOfPureFluids
                            Check1 = True
                            ConVerged = True
                            With JctObj(MaxJct_Renamed)
                                If Math.Abs(.OutputConc(J) - .GetSavedConc(J)) > AbsConcentrationTolerance Then
                                    Check1 = False
                                End If

                                ' Both tests must pass. When the saved value is 0, the relative
                                ' test falls back to the absolute difference against the relative
                                ' tolerance. Example: saved 0.2 and new 0.201 give 0.001 absolute
                                ' and 0.005 relative.
                                If Math.Abs(.GetSavedConc(J)) > 0 Then
                                    If Math.Abs((.OutputConc(J) - .GetSavedConc(J)) / .GetSavedConc(J)) > RelConcentrationTolerance Then ConVerged = False
                                Else
                                    If Math.Abs(.OutputConc(J) - .GetSavedConc(J)) > RelConcentrationTolerance Then ConVerged = False
                                End If

                            End With
                            If Not (Check1 And ConVerged) Then dContinueLoop = True : Exit For
                        Next J
                    End If

                Next MaxJct_Renamed

            End While 'dCountinueloop = true

            'Added 08/25/09
            'Junction Separator for MultiPhase Flash conditions - Rg from the liquid phase

            Dim RgLiq As Double = 0.0

            For MaxJct_Renamed = 1 To MaxJctIndex

                With JctObj(MaxJct_Renamed)

                    If ((.NumOpenLegsAtJct > 1) And (.JctType <> 2) And (.JctType <> 4)) Or (SpecialBalanceConcentration(MaxJct_Renamed) = True) Then
                        ' dContinueLoop is reused here to mean all concentrations are zero. Such a
                        ' junction takes the gas constant of the last junction computed in this
                        ' loop, or 100 if none has been computed yet.
                        dContinueLoop = True
                        For J = 1 To NumberOfPureFluids
                            If .OutputConc(J) > 0 Then dContinueLoop = False
                        Next J
                        If Not dContinueLoop Then
                            .OutputRg = ChempakGetJctGasConstant(MaxJct_Renamed)
                            RgLiq = .OutputRg
                        ElseIf RgLiq > 0 Then
                            .OutputRg = RgLiq
                        Else
                            .OutputRg = 100
                        End If
                    End If

                End With

            Next MaxJct_Renamed


            'determine the downstream pipe input flowrate conditions from
            'continuity across the pipe which is based on its flow regime.

            For NumLegsAtJct = 1 To NumSolverLegObjs

                With SolverLegObj(NumLegsAtJct)

                    'set pipe input flow and conditions
                    sPipeMainIndex = .PipeIndex(1)

                    'changed AFTSetConcent to allow framework components - 04/24/09
                    AFTSetConcentrations(NumberOfPureFluids, sPipeMainIndex, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)

                    ' Rum6 is taken after the concentrations of the leg's first pipe are set, and
                    ' that one value goes to both ends of every pipe in the leg.
                    Rum6 = 1.9858532979618 / AFTGetChempakPropertyPT(9, RnJL, K_Cv, 0, inf1, 0, True, 1)


                    LJct = .LastJctIndex

                    For NumPipes = 1 To .NumPipes
                        sPipeMainIndex = .PipeIndex(NumPipes)
                        PipeObj(sPipeMainIndex).OutputRg(1) = Rum6
                        PipeObj(sPipeMainIndex).OutputRg(2) = Rum6
                        ThisPipeJctIndex = .JctIndex(NumPipes)
                        ' The leg's LastJctIndex keeps the gas constant set by the junction loop
                        ' above; the leg's other junctions are overwritten.
                        If ThisPipeJctIndex <> LJct Then JctObj(ThisPipeJctIndex).OutputRg = Rum6

                    Next NumPipes

                End With

            Next ' NumLegs

        End If '(ReBalance)


        If UpdateJunctionData Then
            SetJctLossData(0, True, True)

            SetJunctionFlowData()

            For ThisConstant = 1 To COMPDATA.NumberOfComponentTypes(COMPDATA.objtypesEnum.objtypeJctPump)
                i = JctPump(ThisConstant).JctIndex
                With JctObj(i).JPump
                    ' Only PumpType 0 with curve fit type 1, PressureType 1 and FlowType 0 or 1 is
                    ' converted; any other combination leaves JctConstant as it was.
                    If .PumpType = 0 And UnitsExist(.PressureUnits) And UnitsExist(.FlowUnits) Then
                        If .PumpConfig(.CurrentConfig).CurveFitType = 1 Then
                            For K = 0 To 4
                                Select Case .PressureType
                                    Case 1
                                        Select Case .FlowType
                                            Case 0
                                                ' Affinity scaling: the coefficient of flow^K is
                                                ' multiplied by Speed^(2-K), so K = 0 gets Speed², K
                                                ' = 2 is unchanged and K = 4 gets 1/Speed². Dividing
                                                ' by the flow conversion factor^K keeps the curve
                                                ' valid when flow is in solver units.
                                                JctConstant(i, K) =
                                                    ConvertPressure(.PumpConfig(.CurrentConfig).CurveFitConstant(K), .PressureUnits, "lbm/ft3", -1) / (Convert_To_CFS(.FlowUnits) ^ K) * (.Speed) ^ (2 - K)
                                            Case 1
                                                JctConstant(i, K) =
                                                    ConvertPressure(.PumpConfig(.CurrentConfig).CurveFitConstant(K), .PressureUnits, "lbm/ft3", -1) / (Convert_To_lbm_s(.FlowUnits) ^ K) * (.Speed) ^ (2 - K)
                                        End Select 'flowtype case
                                End Select 'PressureType

                            Next K

                        End If

                    End If

                End With
            Next ThisConstant
        End If

1961:

    End Sub
	
	
    ''' <summary>
    ''' Sets junction stagnation enthalpy and temperature from the inflow-weighted enthalpy at the
    ''' pipe ends nearest each junction.
    ''' </summary>
    Sub CalcJctEnthalpies(Optional ByRef SkipIfIsothermal As Boolean = True)

        'UPGRADE_NOTE: PipeX and h were upgraded to PipeX_Renamed and h_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Dim PipeX_Renamed As Double
        Dim h_Renamed, ThisLegIndex, ThisPipeIndex As Integer
        Dim MaxJct_Renamed, NumLegsAtJct As Integer
        Dim Temp As Double
        Dim SumFin, SumConc As Double
        Dim NumInLegs As Integer
        Dim Tin As Double

        ' Skipped when every pipe is isothermal, unless the caller passes SkipIfIsothermal False.
        If (AllPipesIsothermal And SkipIfIsothermal) Then Exit Sub

        'Junction Data - Inlet Flow-Weighted Average Enthalpy
        For MaxJct_Renamed = 1 To MaxJctIndex
            With JctObj(MaxJct_Renamed)
                SumFin = 0 : SumConc = 0 : ThisPipeIndex = 0
                'Don't need to do following if mixture modeling
                'Note: Source junctions are set in CALCOpenLegVapor_Pressure()
                If ((.NumOpenLegsAtJct > 1) And (Not JctFluidSource(MaxJct_Renamed) Or .JctType = 1) And Not .IsDynamicMixture) Then
                    NumInLegs = 0
                    For NumLegsAtJct = 1 To .NumLegsAtJct

                        'Get the leg index
                        ThisLegIndex = .LegsAtJct(NumLegsAtJct)
                        If Math.Sign(.LegsAtJctSigned(NumLegsAtJct)) = Math.Sign(SolverLegObj(ThisLegIndex).FlowLeg) And _
                          SolverLegObj(ThisLegIndex).LegType < 8 Then

                            'Get the pipe index that has a non zero flow param
                            If .LegsAtJctSigned(NumLegsAtJct) > 0 Then
                                ThisPipeIndex = SolverLegObj(ThisLegIndex).LastPipeIndex
                            Else
                                ThisPipeIndex = SolverLegObj(ThisLegIndex).PipeIndex(1)
                            End If

                            SumFin = SumFin + Math.Abs(PipeObj(ThisPipeIndex).OutputFlowPipe)

                            'Find the endpoint of this pipe closest to the Junction
                            h_Renamed = FindPipeEndpoint(ThisPipeIndex, MaxJct_Renamed)

                            SumConc = SumConc + Math.Abs(PipeObj(ThisPipeIndex).OutputFlowPipe) * PipeObj(ThisPipeIndex).OutputEnthalpyStag(h_Renamed)

                            ' Temp ends as the last inflowing leg's stagnation temperature. It is
                            ' used only when that leg is the sole inflow, which avoids
                            ' converting enthalpy back to temperature.
                            Temp = PipeObj(ThisPipeIndex).OutputTemperatureStag(h_Renamed)

                            NumInLegs = NumInLegs + 1

                        End If
                    Next NumLegsAtJct

                    'Add the flow and enthaply of any positive branch flow
                    If .JctType = 1 And JctObj(MaxJct_Renamed).FlowJct > 0 Then
                        SumFin = SumFin + JctObj(MaxJct_Renamed).FlowJct
                        NumInLegs = NumInLegs + 1

                        ' With flag 1 the boundary value is added directly as enthalpy; otherwise
                        ' it is a temperature converted at the junction stagnation pressure.
                        If .JBranch.BoundaryTempEnthFlag = 1 Then
                            SumConc = SumConc + JctObj(MaxJct_Renamed).FlowJct * Temperature_InFlowPipe(MaxJct_Renamed)
                        Else
                            'assign the temp at the closest vessel (pipe) to this junction
                            If ThisPipeIndex = 0 Then
                                ' A pipe index of 0 means none was picked yet, so the junction's
                                ' first pipe supplies the fluid properties.
                                ThisPipeIndex = .PipeIndex(1)
                            End If
                            SumConc = SumConc + JctObj(MaxJct_Renamed).FlowJct * H_From_T(CommonNumbers.CDouble(CStr(Temperature_InFlowPipe(MaxJct_Renamed)), False, False), .OutputPressureStag, ThisPipeIndex)
                            ' A property error stops the whole routine: the remaining junctions
                            ' keep their old enthalpies and CalcJctEnthalpiesForMixtures does not
                            ' run.
                            If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo EXITSUB
                        End If
                    End If

                    If SumFin <> 0 Then  'Any flow into the junction??
                        ' Type 9 junctions get the enthalpy but keep their temperature.
                        .OutputEnthalpyStag = SumConc / SumFin
                        'added this for enthalpy transfer when flow is reversing before predesigned pipe 09/12/09
                        If .JctType = 9 Then
                            'do nothing.  the pipe has the stagnant cenditions
                        Else
                            If (NumInLegs = 1) And Not (.JctType = 1 And JctObj(MaxJct_Renamed).FlowJct > 0) Then
                                .OutputTemperatureStag = Temp
                            Else
                                .OutputTemperatureStag = T_FROM_H_Arrow(.OutputEnthalpyStag, .OutputPressureStag, -MaxJct_Renamed)
                            End If
                            If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo EXITSUB
                        End If
                    Else
                        'Added logic so vent junctions can carry over the enthalpy
                        'of the pipe connected to it.
                        'In this situation the vent does not have any explicitly
                        'defined conditions so actually it is not properly a
                        'junction but a vent at the end of an error pipe
                        If .JctType = 11 Then
                            'do nothing, conditions are set when the pipes are set.
                            'SOLVMOD2:CalcVentandBoundaryPressures()
                        Else
                            NumLegsAtJct = 1
                            Tin = 0 : PipeX_Renamed = 0
                            For NumLegsAtJct = 1 To .NumLegsAtJct

                                'Get the leg index
                                ThisLegIndex = .LegsAtJct(NumLegsAtJct)

                                If SolverLegObj(ThisLegIndex).LegType < 8 Then
                                    ' As in the concentration fallback, absolute leg flows are
                                    ' summed here, so opposite flows do not cancel. Only enthalpy
                                    ' is set on this path; the temperature keeps its prior value.
                                    Tin = Tin + Math.Abs(SolverLegObj(ThisLegIndex).FlowLeg)

                                    If .LegsAtJctSigned(NumLegsAtJct) > 0 Then
                                        ThisPipeIndex = SolverLegObj(ThisLegIndex).LastPipeIndex
                                    Else
                                        ThisPipeIndex = SolverLegObj(ThisLegIndex).PipeIndex(1)
                                    End If
                                    'Find the endpoint of this pipe closest to the Junction
                                    h_Renamed = FindPipeEndpoint(ThisPipeIndex, MaxJct_Renamed)

                                    PipeX_Renamed = PipeX_Renamed + Math.Abs(PipeObj(ThisPipeIndex).OutputFlowPipe) * PipeObj(ThisPipeIndex).OutputEnthalpyStag(h_Renamed)
                                End If
                            Next NumLegsAtJct
                            If Tin <> 0 Then
                                .OutputEnthalpyStag = Math.Abs(PipeX_Renamed / Tin)
                            Else
                                ' If the first leg is of type 8 or above, the enthalpy is left
                                ' unchanged.
                                ThisLegIndex = .LegsAtJct(1)
                                'Find the pipe index that has a non zero flow param

                                If SolverLegObj(ThisLegIndex).LegType < 8 Then
                                    If JctObj(MaxJct_Renamed).LegsAtJctSigned(1) > 0 Then
                                        ThisPipeIndex = SolverLegObj(ThisLegIndex).LastPipeIndex
                                    Else
                                        ThisPipeIndex = SolverLegObj(ThisLegIndex).PipeIndex(1)
                                    End If
                                    'Find the endpoint of this pipe closest to the Junction
                                    h_Renamed = FindPipeEndpoint(ThisPipeIndex, MaxJct_Renamed)
                                    .OutputEnthalpyStag = PipeObj(ThisPipeIndex).OutputEnthalpyStag(h_Renamed)
                                End If
                            End If
                        End If
                    End If
                End If
            End With

        Next MaxJct_Renamed


        'Added following on 08/25/09
        'Junction Separator for MultiPhase Flash conditions - Concentrations, mass in junction and Rg and Tstg
        'Solved entirely from the Junction Separator (fluid legs are now set inside the separator)... need to know for mixture modeling

        If (COMPDATA.SolutionData.ConcentrationBalance = True) Then

            ' Runs after every junction above, and only when concentration balance is on.
            CalcJctEnthalpiesForMixtures()

        End If


        Exit Sub

EXITSUB:

    End Sub
	
End Module
