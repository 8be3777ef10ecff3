Imports System.Math
Imports System.Object
Imports System.Double
Imports System.StringComparer
Imports CodeBase.GlobalMod
Imports CodeBase.CommonNumbers

Partial Module SOLVMOD2

#Region " SolverMod:  Contains most soution methods for ARROTRAN "



    ''' <summary>
    ''' Works through JctObj(1..MaxJctIndex) and reads each adjoining pipe's end state through
    ''' FindPipeEndpoint: OutputFlowPipe, stagnation pressure and temperature, Mach number, gamma,
    ''' Rg and sonic speed. Those pipe outputs must therefore already hold the current solution.
    ''' MassFractionHolder and MoleFractionHolder are shared scratch arrays that are refilled before
    ''' every SwitchMixtureFraction call. Results are written to each junction's OutputEnthalpyStag
    ''' and, except for compression junctions, OutputTemperatureStag. A failed search sets
    ''' SolverError instead.
    ''' </summary>
    Private Sub CalcJctEnthalpiesForMixtures()

        ' Despite the name, each entry holds a partial pressure: the static pressure at the pipe's
        ' junction end times the component's mole fraction. The entries are filled for outflow
        ' pipes and passed as the pressure argument of H_From_T. Slot (1,1) is also reused as
        ' scratch while inflow legs are summed. For each junction the outflow entries are written
        ' after that, before the searches read them.
        Dim Concentration_JctComponentPipe(MaxPipeIndex, NumberOfPureFluids) As Double
        ' Holds the same kind of partial pressure for a reservoir junction that takes fluid out of
        ' the mix, using the junction's stagnation pressure instead of a pipe static pressure.
        Dim Concentration_JctComponentJct(MaxJctIndex, NumberOfPureFluids) As Double
        Dim MaxVariation_M As Double
        ' Absolute tolerance on the enthalpy-flow residual (inflow target minus outflow sum). Both
        ' secant loops stop once the residual magnitude falls below it.
        Dim MaxAllowVariation_M As Single
        Dim SecantInterpolation_M As Double
        Dim SecantInterpolation_H As Double
        ' Two-slot temperature store. While inflows are summed, slot 2 tracks the highest and slot
        ' 1 the lowest static temperature seen. During the temperature search the same slots
        ' become the secant bracket: slot 2 holds a temperature with a negative residual and slot
        ' 1 one with a positive residual.
        Dim JctState_MaxTemp(2) As Double
        ' Residuals paired with the bracket ends, with slot numbers matching JctState_MaxTemp in
        ' the temperature search or Last_X_Value in the enthalpy search. A value of plus or minus
        ' 1.0E+30 marks an end that has not been set, and the tests against plus or minus 1.0E+29
        ' detect that.
        Dim LastCmprFuncValue_M(2), Last_X_Value(2) As Double
        Dim SecantConvCounter_M As Integer
        Dim EnthalpyImbalance As Double

        Dim BranchNetFlows As Double
        Dim JctComponentPipeExitConc(MaxPipeIndex, NumberOfPureFluids) As Double


        Dim BranchEnthalpyFlow As Double
        Dim SumOfCpTimesTempTimesFlow As Double
        Dim PipeIndex As Integer
        Dim Lp_index As Integer
        Dim IsDynamicMixture As Boolean
        Dim EnthalpyStag_In As Double, EnthalpyStat_In As Double
        Dim EnthalpyStat_Out As Double
        Dim EnthalpyStagnationSecant_In As Double
        ' Outflow mass flow indexed by pipe number. Slot 0 holds the junction's own FlowJct
        ' magnitude when the junction does not feed the mix. ReDim clears the array for every
        ' qualifying junction.
        Dim OmniFlow(MaxPipeIndex) As Double
        Dim OmniFlowSum As Double
        Dim TempStatOut As Double, TempStatIn As Double
        Dim jct_index As Integer
        Dim Limit_JctTemp As Double
        Dim LegIndex As Integer
        Dim JctBranchIndex As Integer, N1 As Integer, N2 As Integer
        Dim EndPntIndex As Integer
        Dim TempPress As Double
        ' Single-precision copies used to stop a secant search once a new estimate no longer
        ' differs from the current one at Single precision.
        Dim TestValue1 As Single, TestValue2 As Single
        Dim MassFlux As Double
        Dim EnthalpyFlux As Double


        '' ------------------------------------------------------------------------------------------------------------------
        '' This routine assumes that the pressure change due to area change and kinetic energy conversion are incompressible.
        '' this is in contrast to the routine for single constituent fluids that computes isentropic chnage in conversion of enthalpy to kinetic energy
        '' The main difference is that this routine uses the stagnation conditions of the pipe to compute concentration of pipe at the junction.
        '' The stagnation concentrations of each pure fluids is then attributed to the static properties of the line at the junction by using the
        '' local static. The diferences here are only numerically significant at high Mach numbers ie. M > 0.2
        '' ------------------------------------------------------------------------------------------------------------------

        MaxAllowVariation_M = 0.0001F
        ' Starts the extremes at opposite sentinels so the first temperature seen replaces both of
        ' them.
        JctState_MaxTemp(2) = -1.0E+30
        JctState_MaxTemp(1) = 1.0E+30
        LastCmprFuncValue_M(2) = -1.0E+30
        LastCmprFuncValue_M(1) = 1.0E+30
        Last_X_Value(2) = -1.0E+30
        Last_X_Value(1) = 1.0E+30

        ' Snapshots every pipe and junction concentration. The loops below read mass fractions
        ' through GetSavedConc and call dataRestore after SetPurePipeConcentration or
        ' SetPureJctConcentration has changed the working values. This save must therefore come
        ' before any of those changes.
        For Lp_index = 1 To MaxPipeIndex
            PipeObj(Lp_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataSave)
        Next Lp_index
        For jct_index = 1 To MaxJctIndex
            JctObj(jct_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataSave)
        Next jct_index


        For jct_index = 1 To MaxJctIndex

            ' Inside this With, a leading dot refers to the junction. The nested With PipeObj
            ' blocks temporarily redirect the dot to a pipe, so .OutputMachNumber and similar
            ' members there belong to the pipe.
            With JctObj(jct_index)

                IsDynamicMixture = .IsDynamicMixture
                If IsDynamicMixture Then
                    ' Only junctions with more than one open leg are mixed, and a fluid-source
                    ' junction qualifies only if it is a reservoir. VB And and Or do not
                    ' short-circuit, so every part of this test is evaluated.
                    If .NumOpenLegsAtJct > 1 And (Not JctFluidSource(jct_index) Or .JctType = GlobalMod.JunctionTypeEnum.Reservoir_Jct_Type) Then
                        '' --------------------------------------------------------------------------------------
                        ''  Compute entering enthalpy of the mixture and also the total flow rate into the mixture
                        '' --------------------------------------------------------------------------------------
                        PipeIndex = PipePhysicallyFlowsIntoJct(jct_index)
                        If PipeIndex > 0 And Not IsDynamicMixture Then
                            EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)
                            BranchNetFlows = Abs(PipeObj(PipeIndex).OutputFlowPipe)
                            BranchEnthalpyFlow = Abs(PipeObj(PipeIndex).OutputFlowPipe) * EnthalpyStagnationLocal(PipeIndex, EndPntIndex)

                        Else
                            ' Inflow sums start at zero for each junction. BranchNetFlows collects
                            ' the inflowing mass, BranchEnthalpyFlow the inflowing stagnation
                            ' enthalpy flow, and SumOfCpTimesTempTimesFlow the flow-weighted
                            ' static temperature, with no Cp factor applied, which seeds the
                            ' temperature search.
                            BranchNetFlows = 0.0#
                            BranchEnthalpyFlow = 0.0#
                            EnthalpyStag_In = 0.0#
                            SumOfCpTimesTempTimesFlow = 0.0#
                            For LegIndex = 1 To .NumLegsAtJct
                                JctBranchIndex = .LegsAtJct(LegIndex)
                                ' A leg counts as inflow when the sign of its orientation at this
                                ' junction equals the sign of its flow and its LegType ordinal is
                                ' below ActuatorValve. A leg with zero FlowLeg gets a Sign of 0,
                                ' fails this test against a nonzero orientation, and is handled by
                                ' the outflow loops below instead.
                                If System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg) _
                                                            And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                    ' A positive orientation takes the leg's last pipe and a
                                    ' negative one takes its first pipe, which gives the pipe at
                                    ' this junction's side of the leg. FindPipeEndpoint then picks
                                    ' which end of that pipe to read.
                                    If .LegsAtJctSigned(LegIndex) > 0 Then
                                        PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                    Else
                                        PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                    End If
                                    EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)

                                    ' Loads the pipe's saved mass fractions and converts them into
                                    ' MoleFractionHolder, which sets the partial pressure of each
                                    ' component below.
                                    For N1 = 1 To NumberOfPureFluids
                                        MassFractionHolder(N1) = PipeObj(PipeIndex).GetSavedConc(N1)
                                    Next N1
                                    Call SwitchMixtureFraction(switchmassfractionEnum.switchmassfraction, MassFractionHolder, MoleFractionHolder)

                                    For N2 = 1 To NumberOfPureFluids
                                        ' Components absent from the pipe are skipped, so they add
                                        ' neither flow nor enthalpy.
                                        If PipeObj(PipeIndex).GetSavedConc(N2) > 0.0 Then
                                            ' Summed over the components, this adds the pipe flow
                                            ' magnitude times the sum of its saved mass fractions.
                                            ' Example: an OutputFlowPipe of -4 with fractions 0.25
                                            ' and 0.75 adds 1 and then 3, a total of 4.
                                            BranchNetFlows = BranchNetFlows + Abs(PipeObj(PipeIndex).OutputFlowPipe) * PipeObj(PipeIndex).GetSavedConc(N2)

                                            ''  --------------------------------------------------------------------
                                            ''  Compute properties of each component as if the entire fluid were that component
                                            ''  Using the stagnation initial conditions in Branch
                                            ''  --------------------------------------------------------------------
                                            Call SetPurePipeConcentration(PipeIndex, N2)
                                            ' The pipe has just been set to component N2 alone, so
                                            ' GetPandTStatic and H_From_T below evaluate that
                                            ' component's properties. The saved mixture is put
                                            ' back only by the later dataRestore calls.
                                            With PipeObj(PipeIndex)
                                                ' Converts the pipe-end stagnation state into a
                                                ' static pressure (TempPress) and a static
                                                ' temperature (TempStatIn) using the pipe's Mach
                                                ' number, gamma and Rg.
                                                Call GetPandTStatic(PipeIndex, .OutputPressureStag(EndPntIndex), .OutputTemperatureStag(EndPntIndex), .OutputMachNumber(EndPntIndex), .OutputGamma(EndPntIndex), .OutputRg(EndPntIndex), TempPress, TempStatIn)
                                                ' Partial pressure of component N2 is the static
                                                ' pressure times its mole fraction; for example, 100
                                                ' times 0.3 gives 30.
                                                Concentration_JctComponentPipe(1, 1) = TempPress * MoleFractionHolder(N2)

                                                '' --------------------------------------------------------------------
                                                ''  Track the max and min temperature over the entire series of computations.
                                                '' --------------------------------------------------------------------
                                                If TempStatIn > JctState_MaxTemp(2) Then
                                                    JctState_MaxTemp(2) = TempStatIn
                                                End If
                                                If TempStatIn < JctState_MaxTemp(1) Then
                                                    JctState_MaxTemp(1) = TempStatIn
                                                End If
                                                ' Static enthalpy of the pure component at its
                                                ' partial pressure and the pipe's static
                                                ' temperature.
                                                EnthalpyStat_Out = H_From_T(TempStatIn, Concentration_JctComponentPipe(1, 1), PipeIndex)
                                                '' --------------------------------------------------------
                                                ''  Sum component contribution to the branch flow stagnation enthalpy
                                                '' -------------------------------------------------------
                                                BranchEnthalpyFlow = BranchEnthalpyFlow + PipeObj(PipeIndex).GetSavedConc(N2) * Abs(PipeObj(PipeIndex).OutputFlowPipe) * (EnthalpyStat_Out + 0.5 * (.OutputASonic(EndPntIndex) * .OutputMachNumber(EndPntIndex)) ^ 2 / 25036.849038259825)
                                                ' Flow-weighted temperature sum, divided later by
                                                ' BranchNetFlows to give the starting mixed
                                                ' temperature.
                                                SumOfCpTimesTempTimesFlow = SumOfCpTimesTempTimesFlow + PipeObj(PipeIndex).GetSavedConc(N2) * Abs(PipeObj(PipeIndex).OutputFlowPipe) * TempStatIn
                                            End With

                                        End If
                                    Next N2
                                End If
                            Next LegIndex  '' End looping over legs

                        End If

                        '' --------------------------------------------------------------------------------------
                        ''  Compute the mass flow (OmniFlow()) into the mixture that is not used in the NTW sense
                        '' --------------------------------------------------------------------------------------
                        ReDim OmniFlow(MaxPipeIndex)
                        ' Outflow legs are the complement of the inflow test above: the
                        ' orientation sign differs from the flow sign, again limited to LegType
                        ' below ActuatorValve. Each such pipe's flow magnitude is recorded in
                        ' OmniFlow for later scaling.
                        For LegIndex = 1 To .NumLegsAtJct
                            JctBranchIndex = .LegsAtJct(LegIndex)
                            If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                        And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                If .LegsAtJctSigned(LegIndex) > 0 Then
                                    PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                Else
                                    PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                End If
                                OmniFlow(PipeIndex) = Abs(PipeObj(PipeIndex).OutputFlowPipe)
                            End If
                        Next LegIndex
                        '' --------------------------------------------------------------------------------------
                        ''  Add in the resident mass 
                        '' --------------------------------------------------------------------------------------
                        If .JctType = JunctionTypeEnum.Reservoir_Jct_Type And JctObj(jct_index).FlowJct > 0 Then   '' Resident mass included
                            ' A reservoir junction with positive FlowJct feeds fluid into the mix,
                            ' so its flow joins the inflow total.
                            BranchNetFlows = BranchNetFlows + JctObj(jct_index).FlowJct
                            If Not IsDynamicMixture Then
                                If .JBranch.BoundaryTempEnthFlag = 1 Then
                                    BranchEnthalpyFlow = BranchEnthalpyFlow + (JctObj(jct_index).FlowJct * Temperature_InFlowPipe(jct_index))
                                Else
                                    If PipeIndex = 0 Then PipeIndex = .PipeIndex(1)  '' This may be a start velocity line
                                    Limit_JctTemp = CDouble(Temperature_InFlowPipe(jct_index))
                                    BranchEnthalpyFlow += JctObj(jct_index).FlowJct * H_From_T(Limit_JctTemp, .OutputPressureStag, -jct_index)
                                End If
                            Else  ''  Interpret the Concentration from the BCE Table
                                ' Reservoir inflow composition is taken from the
                                ' Concentration_BranchInFlow row for this junction and written to
                                ' OutputConc before being converted to mole fractions.
                                For N1 = 1 To NumberOfPureFluids
                                    .OutputConc(N1) = Concentration_BranchInFlow(jct_index, N1)
                                    MassFractionHolder(N1) = .OutputConc(N1)
                                Next N1
                                Call SwitchMixtureFraction(switchmassfractionEnum.switchmassfraction, MassFractionHolder, MoleFractionHolder)

                                For N2 = 1 To NumberOfPureFluids
                                    If Concentration_BranchInFlow(jct_index, N2) > 0.0# Then
                                        ' Partial pressure for the reservoir inflow uses the
                                        ' junction's stagnation pressure, because there is no pipe
                                        ' static state to read.
                                        TempPress = .OutputPressureStag
                                        TempPress = TempPress * MoleFractionHolder(N2)
                                        ' With BoundaryTempEnthFlag equal to 1, the
                                        ' Temperature_InFlowPipe value is used directly as the
                                        ' component enthalpy. Otherwise it is treated as a
                                        ' temperature and converted by H_From_T, which is passed
                                        ' -jct_index, the form this routine uses whenever a
                                        ' property call refers to the junction.
                                        If .JBranch.BoundaryTempEnthFlag = 1 Then
                                            EnthalpyStat_Out = Temperature_InFlowPipe(jct_index)
                                        Else
                                            Call SetPureJctConcentration(jct_index, N2)
                                            TempStatIn = Temperature_InFlowPipe(jct_index)
                                            ' The reservoir temperature also widens the extremes
                                            ' that later bound the starting temperature guess.
                                            If TempStatIn > JctState_MaxTemp(2) Then
                                                JctState_MaxTemp(2) = TempStatIn
                                            End If
                                            If TempStatIn < JctState_MaxTemp(1) Then
                                                JctState_MaxTemp(1) = TempStatIn
                                            End If
                                            EnthalpyStat_Out = H_From_T(TempStatIn, TempPress, -jct_index)
                                        End If

                                        ' Reservoir contribution to the inflow enthalpy is the
                                        ' mass fraction times |FlowJct| times the component
                                        ' enthalpy, with no velocity term.
                                        BranchEnthalpyFlow = BranchEnthalpyFlow + (Concentration_BranchInFlow(jct_index, N2) * Abs(JctObj(jct_index).FlowJct) * EnthalpyStat_Out)
                                        SumOfCpTimesTempTimesFlow = SumOfCpTimesTempTimesFlow + Concentration_BranchInFlow(jct_index, N2) * Abs(JctObj(jct_index).FlowJct) * TempStatIn

                                    End If
                                Next N2
                            End If
                        Else
                            ' When the reservoir does not feed the mix, its flow magnitude goes
                            ' into slot 0 and counts in the outflow total used for scaling.
                            OmniFlow(0) = Abs(JctObj(jct_index).FlowJct)    '' IE there is no entering resident mass - assume the non inflow reservoir characteristics
                        End If

                        ' All the mixing below runs only when some inflow was found. With zero
                        ' inflow, the junction falls through to the flux average further down.
                        If BranchNetFlows <> 0.0# Then
                            ' OmniFlowSum starts from slot 0 and adds every outflow pipe, giving
                            ' the total leaving flow.
                            OmniFlowSum = OmniFlow(0)
                            For LegIndex = 1 To .NumLegsAtJct
                                JctBranchIndex = .LegsAtJct(LegIndex)
                                If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                            And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                    If .LegsAtJctSigned(LegIndex) > 0 Then
                                        PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                    Else
                                        PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                    End If
                                    OmniFlowSum += OmniFlow(PipeIndex)
                                End If
                            Next LegIndex

                            '' ----------------------------------------------------------------------------------------
                            ''  Reduce the the non branhflow part of the mixture by the ratio of BranchFow/OmniFlowSum
                            '' ----------------------------------------------------------------------------------------
                            For LegIndex = 1 To .NumLegsAtJct
                                JctBranchIndex = .LegsAtJct(LegIndex)
                                If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                            And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                    If .LegsAtJctSigned(LegIndex) > 0 Then
                                        PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                    Else
                                        PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                    End If
                                    ' Scales each outflow pipe so the pipe outflows share the
                                    ' inflow total in their original proportions; slot 0 is not
                                    ' scaled. Example: an inflow of 12 with outflow pipes of 3 and
                                    ' 5 and slot 0 at zero gives a factor of 1.5, so the pipes
                                    ' carry 4.5 and 7.5.
                                    OmniFlow(PipeIndex) = OmniFlow(PipeIndex) * BranchNetFlows / OmniFlowSum
                                End If
                            Next LegIndex

                            ' The enthalpy target starts as the inflow stagnation enthalpy flow.
                            ' The loop below removes the velocity term of each outflow leg, so the
                            ' target becomes the static enthalpy flow that the outflow must carry.
                            EnthalpyStag_In = BranchEnthalpyFlow

                            For LegIndex = 1 To .NumLegsAtJct
                                JctBranchIndex = .LegsAtJct(LegIndex)
                                If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                            And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                    If .LegsAtJctSigned(LegIndex) > 0 Then
                                        PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                    Else
                                        PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                    End If
                                    EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)
                                    ' Uses the leg's |FlowLeg| together with the sonic speed and
                                    ' Mach number at the pipe's junction end.
                                    EnthalpyStag_In = EnthalpyStag_In - Abs(SolverLegObj(JctBranchIndex).FlowLeg) * 0.5 * (PipeObj(PipeIndex).OutputASonic(EndPntIndex) * PipeObj(PipeIndex).OutputMachNumber(EndPntIndex)) ^ 2 / 25036.849038259825

                                    ''  --------------------------------------------------------------------
                                    ''  Compute properties of each component as if the entire fluid were that component
                                    ''  Using the stagnation initial conditions in Branch
                                    ''  --------------------------------------------------------------------
                                    For N1 = 1 To NumberOfPureFluids
                                        ' Fills MoleFractionHolder with this outflow pipe's saved
                                        ' composition so its partial pressures can be formed.
                                        MassFractionHolder(N1) = PipeObj(PipeIndex).GetSavedConc(N1)
                                    Next N1
                                    Call SwitchMixtureFraction(switchmassfractionEnum.switchmassfraction, MassFractionHolder, MoleFractionHolder)


                                    With PipeObj(PipeIndex)
                                        ' Static pressure at the outflow pipe's junction end,
                                        ' computed from its stagnation state and Mach number.
                                        TempPress = PStatic(PipeIndex, .OutputPressureStag(EndPntIndex), .OutputMachNumber(EndPntIndex), .OutputGamma(EndPntIndex), .OutputRg(EndPntIndex), .OutputTemperatureStag(EndPntIndex), .OutputTemperatureStatic(EndPntIndex))
                                    End With
                                    For N2 = 1 To NumberOfPureFluids
                                        ' Stores one partial pressure per component for this pipe.
                                        ' Both secant searches read these entries.
                                        Concentration_JctComponentPipe(PipeIndex, N2) = TempPress * MoleFractionHolder(N2)
                                    Next N2

                                End If
                            Next LegIndex

                            ' A reservoir junction with negative FlowJct takes fluid out of the
                            ' mix. Its saved composition is restored inside the component loop, so
                            ' once per component, and its partial pressures at the junction
                            ' stagnation pressure are stored for the search.
                            If JctObj(jct_index).JctType = JunctionTypeEnum.Reservoir_Jct_Type And JctObj(jct_index).FlowJct < 0.0 Then
                                For N1 = 1 To NumberOfPureFluids
                                    JctObj(jct_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                                    MassFractionHolder(N1) = JctObj(jct_index).OutputConc(N1)       '' the fractions of mass from output static conc
                                Next N1
                                Call SwitchMixtureFraction(switchmassfractionEnum.switchmassfraction, MassFractionHolder, MoleFractionHolder)

                                TempPress = JctObj(jct_index).OutputPressureStag
                                For N2 = 1 To NumberOfPureFluids
                                    Concentration_JctComponentJct(jct_index, N2) = TempPress * MoleFractionHolder(N2)
                                Next N2

                            End If

                            ' The starting temperature is the flow-weighted mean of the inflow
                            ' static temperatures. Example: flows of 2 at 300 and 3 at 350 give
                            ' (600 + 1050) / 5 = 330. A mean outside the recorded extremes is
                            ' replaced by their midpoint.
                            If IsDynamicMixture Then
                                ''  -------------------------------------------------------------------------
                                ''   This is the primary interation pass that is carried out to compute the temperature.
                                ''   At the end of this loop this temperature is used to compute the equilibrium concentration
                                ''   at the mixture pressure.
                                ''  --------------------------------------------------------------------------

                                TempStatOut = SumOfCpTimesTempTimesFlow / BranchNetFlows
                                '' -------------------------------------------------------------------
                                ''  Only reset if out of bounds
                                ''  --------------------------------------------------------------------
                                If TempStatOut > JctState_MaxTemp(2) Or TempStatOut < JctState_MaxTemp(1) Then
                                    TempStatOut = Avg_D(JctState_MaxTemp(2), JctState_MaxTemp(1))
                                End If
                                ' TemperatureLimit bounds the guess before the search starts.
                                TempStatOut = TemperatureLimit(TempStatOut)
                                ' Resets the slots to an empty bracket. The upper end (slot 2)
                                ' starts at +1.0E+30 and the lower end (slot 1) at -1.0E+30, and
                                ' the residuals are likewise unset, so the first pass takes the
                                ' fixed-step branch.
                                JctState_MaxTemp(2) = 1.0E+30
                                JctState_MaxTemp(1) = -1.0E+30

                                LastCmprFuncValue_M(2) = 1.0E+30
                                LastCmprFuncValue_M(1) = -1.0E+30

                                '' -------------------------------------------------------------------
                                ''  Iterate on the outflow temperature until:
                                ''      1)  enthalpy_Jct_Mixture_Current = EnthalpyStag_In
                                ''  --------------------------------------------------------------------
                                MaxVariation_M = 10.0#
                                EnthalpyImbalance = 0.0#
                                SecantConvCounter_M = 0

                                ' Runs until the residual magnitude drops below the tolerance or
                                ' 1001 passes have been made. MaxVariation_M was preset to 10, so
                                ' at least one pass always runs.
                                Do While Not Abs(MaxVariation_M) < MaxAllowVariation_M And SecantConvCounter_M <= 1000

                                    SecantConvCounter_M = SecantConvCounter_M + 1
                                    ' Each pass recomputes the outflow enthalpy flow from scratch
                                    ' at the current TempStatOut.
                                    EnthalpyImbalance = 0.0#

                                    ''  --------------------------------------------------------------------
                                    ''   This is the core of this thing.  for each branch compute the enthalpy using
                                    ''      H(T_in_pipeOutMixture, concentration_OutjctBranchMixture)
                                    ''      H(T_in_DeadMassMixture, concentration_OutjctDeadMassMixture) * marssflow_DeadMass
                                    ''   Then compute the Outjct temperature until EnthalpyStag_In = Enthalpy_Jct_Mixture_current
                                    ''  --------------------------------------------------------------------
                                    For LegIndex = 1 To .NumLegsAtJct
                                        JctBranchIndex = .LegsAtJct(LegIndex)
                                        If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                                    And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                            If .LegsAtJctSigned(LegIndex) > 0 Then
                                                PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                            Else
                                                PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                            End If
                                            EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)

                                            For N2 = 1 To NumberOfPureFluids
                                                If PipeObj(PipeIndex).GetSavedConc(N2) > 0.0 Then

                                                    ' Each component present is evaluated alone at the
                                                    ' trial temperature and its stored partial pressure,
                                                    ' then weighted by its saved mass fraction and the
                                                    ' pipe's scaled outflow.
                                                    Call SetPurePipeConcentration(PipeIndex, N2)
                                                    EnthalpyStat_Out = H_From_T(TempStatOut, Concentration_JctComponentPipe(PipeIndex, N2), PipeIndex)

                                                    EnthalpyImbalance = EnthalpyImbalance + PipeObj(PipeIndex).GetSavedConc(N2) * Abs(OmniFlow(PipeIndex)) * EnthalpyStat_Out
                                                End If

                                            Next N2
                                        End If
                                    Next LegIndex
                                    ' A reservoir taking fluid out adds its components at
                                    ' |FlowJct|. With BoundaryTempEnthFlag equal to 1, the table
                                    ' value is used directly as the enthalpy and does not depend
                                    ' on the trial temperature.
                                    If .JctType = GlobalMod.JunctionTypeEnum.Reservoir_Jct_Type And JctObj(jct_index).FlowJct < 0.0# Then
                                        For N2 = 1 To NumberOfPureFluids
                                            If JctObj(jct_index).GetSavedConc(N2) > 0 Then
                                                If .JBranch.BoundaryTempEnthFlag = 1 Then
                                                    EnthalpyStat_Out = Temperature_InFlowPipe(jct_index)
                                                Else
                                                    Call SetPureJctConcentration(jct_index, N2)
                                                    EnthalpyStat_Out = H_From_T(TempStatOut, Concentration_JctComponentJct(jct_index, N2), -jct_index)
                                                End If

                                                EnthalpyImbalance = EnthalpyImbalance + JctObj(jct_index).GetSavedConc(N2) * Abs(JctObj(jct_index).FlowJct) * EnthalpyStat_Out

                                            End If
                                        Next N2
                                    End If
                                    ' Residual is the target minus the outflow enthalpy flow. A
                                    ' positive value means the trial outflow carries too little
                                    ' enthalpy, and a negative value too much.
                                    MaxVariation_M = (EnthalpyStag_In - EnthalpyImbalance)
                                    If Abs(MaxVariation_M) > MaxAllowVariation_M Then
                                        ' Once either bracket end holds a residual, a secant step
                                        ' is taken from the stored point with the smaller residual
                                        ' magnitude. An unset end has magnitude 1.0E+30, so it is
                                        ' never chosen over a set one.
                                        If LastCmprFuncValue_M(2) < 1.0E+29 Or LastCmprFuncValue_M(1) > -1.0E+29 Then
                                            If Abs(LastCmprFuncValue_M(2)) < Abs(LastCmprFuncValue_M(1)) Then
                                                ' An identical residual would leave the secant step
                                                ' undefined, so the current temperature is kept and
                                                ' the loop is ended by zeroing the residual.
                                                If MaxVariation_M = LastCmprFuncValue_M(2) Then
                                                    MaxVariation_M = 0.0#
                                                    SecantInterpolation_M = TempStatOut
                                                Else
                                                    ' Interpolate_Y_Double receives zero, the current
                                                    ' and stored residuals, and the current and stored
                                                    ' temperatures, and its result is used as the secant
                                                    ' estimate of the temperature where the residual
                                                    ' reaches zero. Example: a residual of +50 at 300
                                                    ' and -30 at 310 gives 310 - (-30)(310 - 300)/(-30 -
                                                    ' 50) = 306.25.
                                                    SecantInterpolation_M = Interpolate_Y_Double(0.0#, MaxVariation_M, LastCmprFuncValue_M(2), TempStatOut, JctState_MaxTemp(2))
                                                End If
                                            Else
                                                If MaxVariation_M = LastCmprFuncValue_M(1) Then
                                                    MaxVariation_M = 0.0#
                                                    SecantInterpolation_M = TempStatOut
                                                Else
                                                    SecantInterpolation_M = Interpolate_Y_Double(0.0#, MaxVariation_M, LastCmprFuncValue_M(1), TempStatOut, JctState_MaxTemp(1))
                                                End If
                                            End If
                                            ' The trial point replaces the upper end only if its
                                            ' residual is negative and it lies below the current
                                            ' upper end. It replaces the lower end only if its
                                            ' residual is positive and it lies above the current
                                            ' lower end. The bracket can therefore only narrow,
                                            ' and a residual zeroed just above changes neither
                                            ' end.
                                            If MaxVariation_M < 0.0# Then
                                                ''  use the max X value and function value for secant algorithm
                                                If TempStatOut < JctState_MaxTemp(2) Then
                                                    LastCmprFuncValue_M(2) = MaxVariation_M
                                                    JctState_MaxTemp(2) = TempStatOut
                                                End If
                                            ElseIf MaxVariation_M > 0.0# Then
                                                If TempStatOut > JctState_MaxTemp(1) Then
                                                    LastCmprFuncValue_M(1) = MaxVariation_M
                                                    JctState_MaxTemp(1) = TempStatOut
                                                End If
                                            End If

                                            ' If the new estimate rounds to the same Single value
                                            ' as the current temperature, further steps would not
                                            ' move it, so the residual is zeroed to end the loop.
                                            TestValue1 = CSng(TempStatOut)
                                            TestValue2 = CSng(SecantInterpolation_M)
                                            If Abs(TestValue1 - TestValue2) = 0.0# Then
                                                MaxVariation_M = 0.0#
                                            Else
                                                TempStatOut = SecantInterpolation_M
                                            End If

                                            ' With both ends set, an estimate outside the range
                                            ' from lower to upper is replaced by interpolation
                                            ' between the two bracket ends, which keeps the search
                                            ' inside the bracket.
                                            If JctState_MaxTemp(2) < 1.0E+29 And JctState_MaxTemp(1) > -1.0E+29 Then
                                                If TempStatOut < JctState_MaxTemp(1) Or TempStatOut > JctState_MaxTemp(2) Then
                                                    TempStatOut = Interpolate_Y_Double(0.0#, LastCmprFuncValue_M(1), LastCmprFuncValue_M(2), JctState_MaxTemp(1), JctState_MaxTemp(2))
                                                End If
                                            End If
                                        Else 'Secant Value hasn't been set so set it up with something other than 0.0# just to get it going.
                                            ' On the first residual with no bracket, the point is
                                            ' recorded and the temperature steps by 10: up when
                                            ' the residual is positive, down when it is negative.
                                            ' Example: a residual of +50 at 300 stores (300, +50)
                                            ' and tries 310 next.
                                            If MaxVariation_M > 0.0# Then
                                                LastCmprFuncValue_M(1) = MaxVariation_M
                                                JctState_MaxTemp(1) = TempStatOut
                                                TempStatOut = TempStatOut + 10.0#
                                            Else
                                                LastCmprFuncValue_M(2) = MaxVariation_M
                                                JctState_MaxTemp(2) = TempStatOut
                                                TempStatOut = TempStatOut - 10.0#
                                            End If
                                        End If
                                    End If
                                    ' TemperatureLimit is applied after every update, including
                                    ' the first fixed step.
                                    TempStatOut = TemperatureLimit(TempStatOut)
                                Loop

                                ' A count above 1000 sets the convergence error and leaves the
                                ' routine. Leaving here also bypasses the restore loops at the end
                                ' of the routine.
                                If SecantConvCounter_M > 1000 Then
                                    SolverError = SolverErrorEnum.MIXTURE_ENTHALPY_CONVERGENCE_ERROR
                                    Exit Sub
                                End If

                                ' TempStatIn carries the converged temperature into the
                                ' single-pipe enthalpy calculation below.
                                TempStatIn = TempStatOut
                                '' -------------------------------------------------------------------
                                ''  This is the end of the secondary loop to compute the Outjct temperature
                                '' -------------------------------------------------------------------
                            End If

                            '' -------------------------------------------------------------------
                            ''  Compute the mixture enthalpy of the junction directly into JctObj(index)
                            '' --------------------------------------------------------------------
                            PipeIndex = PipePhysicallyFlowsIntoJct(jct_index)
                            If Not IsDynamicMixture Then
                                .OutputEnthalpyStag = BranchEnthalpyFlow / BranchNetFlows
                            Else
                                ' When PipePhysicallyFlowsIntoJct names a pipe, the junction
                                ' stagnation enthalpy is that pipe's mixture static enthalpy at
                                ' the converged temperature plus the pipe's velocity term at its
                                ' junction end.
                                If PipeIndex > 0 Then
                                    ' Restores every pipe to its saved mixture first, because the
                                    ' search left pipes set to single components and H_From_T here
                                    ' must see the full mixture.
                                    For Lp_index = 1 To MaxPipeIndex
                                        PipeObj(Lp_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                                    Next Lp_index
                                    EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)
                                    With PipeObj(PipeIndex)
                                        TempPress = PStatic(PipeIndex, .OutputPressureStag(EndPntIndex), .OutputMachNumber(EndPntIndex), .OutputGamma(EndPntIndex), .OutputRg(EndPntIndex), .OutputTemperatureStag(EndPntIndex), .OutputTemperatureStatic(EndPntIndex))
                                    End With
                                    EnthalpyStat_Out = H_From_T(TempStatIn, TempPress, PipeIndex)

                                    .OutputEnthalpyStag = EnthalpyStat_Out + 0.5 * (PipeObj(PipeIndex).OutputASonic(EndPntIndex) * PipeObj(PipeIndex).OutputMachNumber(EndPntIndex)) ^ 2 / 25036.849038259825

                                Else
                                    ' With no such pipe, the junction stagnation enthalpy itself
                                    ' is searched for. The restore gives mixture properties for
                                    ' building the starting estimate.
                                    For Lp_index = 1 To MaxPipeIndex
                                        PipeObj(Lp_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                                    Next Lp_index
                                    ' The starting estimate is the OmniFlow-weighted average of
                                    ' each outflow pipe's mixture stagnation enthalpy at
                                    ' TempStatOut, plus the outflowing reservoir term.
                                    EnthalpyStat_In = 0.0#
                                    OmniFlowSum = 0.0#

                                    '' ------------------------------
                                    ''  Compute enthalpy out but convert it to stagnation inbound.  Here we use the outbound T.
                                    '' ------------------------------
                                    For LegIndex = 1 To .NumLegsAtJct
                                        JctBranchIndex = .LegsAtJct(LegIndex)
                                        If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                                    And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                            If .LegsAtJctSigned(LegIndex) > 0 Then
                                                PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                            Else
                                                PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                            End If
                                            EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)
                                            OmniFlowSum = OmniFlowSum + Abs(OmniFlow(PipeIndex))   '' basically the massflow plus the dead mass flows

                                            '' ------------------------------------------------------------------------------------------------------------------
                                            ''  This is where we calculate the stagnation enthalpy into the Outjct.
                                            ''  In theory this should only happen once for each leg.
                                            ''  Note that we pass the temperature from the outjct.   In theory the temperaures should be
                                            ''  close to the same.  In actuality there is a small isentropic chnage in temperature
                                            ''  that occurs as the flow accelerates
                                            '' ------------------------------------------------------------------------------------------------------------------
                                            With PipeObj(PipeIndex)
                                                TempPress = PStatic(PipeIndex, .OutputPressureStag(EndPntIndex), .OutputMachNumber(EndPntIndex), .OutputGamma(EndPntIndex), .OutputRg(EndPntIndex), .OutputTemperatureStag(EndPntIndex), .OutputTemperatureStatic(EndPntIndex))
                                                EnthalpyStat_Out = H_From_T(TempStatOut, TempPress, PipeIndex)

                                                EnthalpyStat_In = EnthalpyStat_In + Abs(OmniFlow(PipeIndex)) * (EnthalpyStat_Out + 0.5 * (.OutputASonic(EndPntIndex) * .OutputMachNumber(EndPntIndex)) ^ 2 / 25036.849038259825)
                                            End With
                                        End If
                                    Next LegIndex  ''

                                    ' An outflowing reservoir adds its flow to the weight and its
                                    ' mixture enthalpy at the junction stagnation pressure to the
                                    ' sum, with no velocity term.
                                    If .JctType = GlobalMod.JunctionTypeEnum.Reservoir_Jct_Type And JctObj(jct_index).FlowJct < 0.0# Then
                                        OmniFlowSum = OmniFlowSum + Abs(JctObj(jct_index).FlowJct)
                                        JctObj(jct_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                                        TempPress = JctObj(jct_index).OutputPressureStag
                                        EnthalpyStat_Out = H_From_T(TempStatOut, TempPress, -jct_index)
                                        EnthalpyStat_In = EnthalpyStat_In + Abs(JctObj(jct_index).FlowJct) * EnthalpyStat_Out
                                    End If
                                    ' With a total weight of zero, the estimate falls back to the
                                    ' inflow average BranchEnthalpyFlow / BranchNetFlows when the
                                    ' junction enthalpy is still zero. Otherwise it keeps the
                                    ' junction's existing OutputEnthalpyStag.
                                    If OmniFlowSum <> 0.0# Then
                                        EnthalpyStagnationSecant_In = EnthalpyStat_In / OmniFlowSum
                                    Else
                                        If .OutputEnthalpyStag = 0.0# And Not (BranchNetFlows = 0.0#) Then
                                            EnthalpyStagnationSecant_In = BranchEnthalpyFlow / BranchNetFlows
                                        Else
                                            EnthalpyStagnationSecant_In = .OutputEnthalpyStag
                                        End If
                                    End If

                                    ''  -----------------------------------------------------
                                    ''  Set the initial conditions for the seacant propagation
                                    ''  Quite similar to the seccions above
                                    ''  -----------------------------------------------------
                                    MaxVariation_M = 10.0#
                                    SecantConvCounter_M = 0
                                    EnthalpyImbalance = 0.0#

                                    ' Resets both bracket ends and residuals to the unset
                                    ' sentinels. Here Last_X_Value plays the bracket role and
                                    ' holds enthalpies rather than temperatures.
                                    Last_X_Value(2) = 1.0E+30
                                    Last_X_Value(1) = -1.0E+30
                                    LastCmprFuncValue_M(2) = 1.0E+30
                                    LastCmprFuncValue_M(1) = -1.0E+30

                                    Do While Not Abs(MaxVariation_M) < MaxAllowVariation_M And SecantConvCounter_M <= 1000
                                        SecantConvCounter_M = SecantConvCounter_M + 1

                                        ' Restores pipe mixtures at the start of every pass,
                                        ' because the previous pass left pipes set to single
                                        ' components and T_FROM_H_Arrow below needs each pipe's
                                        ' full mixture.
                                        For Lp_index = 1 To MaxPipeIndex
                                            PipeObj(Lp_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                                        Next Lp_index

                                        EnthalpyImbalance = 0.0#

                                        '' ------------------------------------------------------------------------------------------------------------------
                                        '' Cycle through all the branches entering a Jct and compare the inbound enthalpy as computed from the temperature
                                        '' (via convergent secant method) with the static enthalpy from the respective fluids going into the Jct.
                                        '' -----------------------------------------------------------------------------------------------------------------

                                        For LegIndex = 1 To .NumLegsAtJct
                                            JctBranchIndex = .LegsAtJct(LegIndex)
                                            If Not (System.Math.Sign(.LegsAtJctSigned(LegIndex)) = System.Math.Sign(SolverLegObj(JctBranchIndex).FlowLeg)) _
                                                        And SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                                If .LegsAtJctSigned(LegIndex) > 0 Then
                                                    PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                                Else
                                                    PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                                End If
                                                EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)

                                                With PipeObj(PipeIndex)
                                                    ' Static enthalpy at each outflow pipe end is the
                                                    ' trial stagnation enthalpy minus that pipe's
                                                    ' velocity term, so a faster pipe gets a lower
                                                    ' static enthalpy.
                                                    EnthalpyStat_Out = EnthalpyStagnationSecant_In - 0.5 * (.OutputASonic(EndPntIndex) * .OutputMachNumber(EndPntIndex)) ^ 2 / 25036.849038259825

                                                    TempPress = PStatic(PipeIndex, .OutputPressureStag(EndPntIndex), .OutputMachNumber(EndPntIndex), .OutputGamma(EndPntIndex), .OutputRg(EndPntIndex), .OutputTemperatureStag(EndPntIndex), .OutputTemperatureStatic(EndPntIndex))
                                                End With

                                                ' Temperature of the pipe mixture at that static
                                                ' enthalpy and static pressure. Each outflow pipe
                                                ' can therefore end with a different temperature.
                                                TempStatIn = T_FROM_H_Arrow(EnthalpyStat_Out, TempPress, PipeIndex)

                                                For N2 = 1 To NumberOfPureFluids
                                                    If PipeObj(PipeIndex).GetSavedConc(N2) > 0.0 Then
                                                        Call SetPurePipeConcentration(PipeIndex, N2)
                                                        ' Component enthalpies at the pipe's own temperature
                                                        ' and stored partial pressures, weighted as in the
                                                        ' temperature search, rebuild the outflow static
                                                        ' enthalpy flow that is compared with the same
                                                        ' target EnthalpyStag_In.
                                                        EnthalpyStat_Out = H_From_T(TempStatIn, Concentration_JctComponentPipe(PipeIndex, N2), PipeIndex)
                                                        EnthalpyImbalance = EnthalpyImbalance + PipeObj(PipeIndex).GetSavedConc(N2) * Abs(OmniFlow(PipeIndex)) * EnthalpyStat_Out
                                                    End If
                                                Next N2

                                            End If
                                        Next LegIndex  ''


                                        If .JctType = GlobalMod.JunctionTypeEnum.Reservoir_Jct_Type And JctObj(jct_index).FlowJct < 0.0# Then
                                            JctObj(jct_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                                            For N2 = 1 To NumberOfPureFluids
                                                If JctObj(jct_index).GetSavedConc(N2) > 0.0 Then
                                                    If .JBranch.BoundaryTempEnthFlag = 1 Then
                                                        EnthalpyStat_Out = Temperature_InFlowPipe(jct_index)
                                                    Else
                                                        Call SetPureJctConcentration(jct_index, N2)
                                                        ' The reservoir term uses TempStatOut from the
                                                        ' temperature search, so it stays the same on every
                                                        ' pass of this loop. Only the pipe terms respond to
                                                        ' the trial enthalpy.
                                                        EnthalpyStat_Out = H_From_T(TempStatOut, Concentration_JctComponentJct(jct_index, N2), -jct_index)
                                                    End If
                                                    EnthalpyImbalance = EnthalpyImbalance + JctObj(jct_index).GetSavedConc(N2) * Abs(JctObj(jct_index).FlowJct) * EnthalpyStat_Out

                                                End If
                                            Next N2
                                        End If

                                        ' Uses the same residual sign convention as the
                                        ' temperature search.
                                        MaxVariation_M = (EnthalpyStag_In - EnthalpyImbalance)

                                        '' -------------------------------------------------------------------------------------------------------------------
                                        ''  This is a secant algorithm which compares the actual incomming enthapies of the mixture with the EnthalpyInbound.
                                        ''  If they are different, change the temperautre ajdust the enthalpy in the other direction.
                                        '' -------------------------------------------------------------------------------------------------------------------
                                        If Abs(MaxVariation_M) > MaxAllowVariation_M Then
                                            ' Applies the same bracketed secant update as the
                                            ' temperature search, with Last_X_Value holding
                                            ' enthalpies in place of JctState_MaxTemp. The fixed
                                            ' first step is 10 enthalpy units, and no
                                            ' TemperatureLimit-style bound is applied to the trial
                                            ' value.
                                            If LastCmprFuncValue_M(2) < 1.0E+29 Or LastCmprFuncValue_M(1) > -1.0E+29 Then
                                                If Abs(LastCmprFuncValue_M(2)) < Abs(LastCmprFuncValue_M(1)) Then
                                                    If MaxVariation_M = LastCmprFuncValue_M(2) Then
                                                        MaxVariation_M = 0.0#
                                                        SecantInterpolation_H = EnthalpyStagnationSecant_In
                                                    Else
                                                        SecantInterpolation_H = Interpolate_Y_Double(0.0#, MaxVariation_M, LastCmprFuncValue_M(2), EnthalpyStagnationSecant_In, Last_X_Value(2))
                                                    End If
                                                Else
                                                    If MaxVariation_M = LastCmprFuncValue_M(1) Then
                                                        MaxVariation_M = 0.0#
                                                        SecantInterpolation_H = EnthalpyStagnationSecant_In
                                                    Else
                                                        SecantInterpolation_H = Interpolate_Y_Double(0.0#, MaxVariation_M, LastCmprFuncValue_M(1), EnthalpyStagnationSecant_In, Last_X_Value(1))
                                                    End If
                                                End If
                                                If MaxVariation_M < 0.0# Then
                                                    ''  use the max X value and function value for secant algorithm
                                                    If EnthalpyStagnationSecant_In < Last_X_Value(2) Then
                                                        LastCmprFuncValue_M(2) = MaxVariation_M
                                                        Last_X_Value(2) = EnthalpyStagnationSecant_In
                                                    End If
                                                ElseIf MaxVariation_M > 0.0# Then
                                                    If EnthalpyStagnationSecant_In > Last_X_Value(1) Then
                                                        LastCmprFuncValue_M(1) = MaxVariation_M
                                                        Last_X_Value(1) = EnthalpyStagnationSecant_In
                                                    End If
                                                End If
                                                TestValue1 = CSng(EnthalpyStagnationSecant_In)
                                                TestValue2 = CSng(SecantInterpolation_H)
                                                If Abs(TestValue1 - TestValue2) = 0.0# Then
                                                    MaxVariation_M = 0.0#
                                                Else
                                                    EnthalpyStagnationSecant_In = SecantInterpolation_H
                                                End If

                                                If Last_X_Value(2) < 1.0E+29 And Last_X_Value(1) > -1.0E+29 Then
                                                    If EnthalpyStagnationSecant_In < Last_X_Value(1) Or EnthalpyStagnationSecant_In > Last_X_Value(2) Then
                                                        EnthalpyStagnationSecant_In = Interpolate_Y_Double(0.0#, LastCmprFuncValue_M(1), LastCmprFuncValue_M(2), Last_X_Value(1), Last_X_Value(2))
                                                    End If
                                                End If
                                            Else 'Secant Value hasn't been set so set it up with something other than 0.0# just to get it going.
                                                If MaxVariation_M > 0.0# Then
                                                    LastCmprFuncValue_M(1) = MaxVariation_M
                                                    Last_X_Value(1) = EnthalpyStagnationSecant_In
                                                    EnthalpyStagnationSecant_In = EnthalpyStagnationSecant_In + 10.0#
                                                Else
                                                    LastCmprFuncValue_M(2) = MaxVariation_M
                                                    Last_X_Value(2) = EnthalpyStagnationSecant_In
                                                    EnthalpyStagnationSecant_In = EnthalpyStagnationSecant_In - 10.0#
                                                End If
                                            End If
                                        End If
                                    Loop

                                    ' Non-convergence here is reported with the same error code
                                    ' and also leaves the routine before the final restores.
                                    If SecantConvCounter_M > 1000 Then
                                        SolverError = SolverErrorEnum.MIXTURE_ENTHALPY_CONVERGENCE_ERROR
                                        Exit Sub
                                    End If

                                    ' The converged enthalpy becomes the junction stagnation
                                    ' enthalpy.
                                    .OutputEnthalpyStag = EnthalpyStagnationSecant_In

                                    '' -------------------------------------------------------------------
                                    ''  This is what we will use in the momentum equations to computer pressure changes in the Jct
                                    '' -------------------------------------------------------------------
                                End If
                            End If
                        End If

                            ' Puts back every pipe's and this junction's saved mixture before the
                            ' junction temperature is derived, so T_FROM_H_Arrow sees the mixture
                            ' rather than a single component.
                            For Lp_index = 1 To MaxPipeIndex
                                PipeObj(Lp_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
                            Next Lp_index
                            JctObj(jct_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)

                            If BranchNetFlows <> 0.0# Then
                                ' A compression junction keeps its existing OutputTemperatureStag.
                                ' Every other type gets the temperature that matches its new
                                ' stagnation enthalpy at its stagnation pressure.
                                If .JctType = JunctionTypeEnum.Compression_Jct_Type Then
                                Else
                                    .OutputTemperatureStag = T_FROM_H_Arrow(.OutputEnthalpyStag, .OutputPressureStag, -jct_index)
                                End If
                            Else
                                ' With no inflow found, a fixed junction is left unchanged by
                                ' jumping to the end of the junction loop.
                                If .JctType = JunctionTypeEnum.Fixed_Jct_Type Then GoTo JctThermoLP1
                                LegIndex = 1
                                ' Fallback without mixing: MassFlux adds each FlowLeg with its
                                ' sign, while EnthalpyFlux adds flow magnitudes times each pipe's
                                ' local stagnation enthalpy. Example: flows of +5 and -3 with
                                ' enthalpies 100 and 200 give 1100 / 2 = 550.
                                MassFlux = 0.0#
                                EnthalpyFlux = 0.0#

                                For LegIndex = 1 To .NumLegsAtJct
                                    JctBranchIndex = .LegsAtJct(LegIndex)
                                    If SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                        MassFlux = MassFlux + SolverLegObj(JctBranchIndex).FlowLeg
                                        If .LegsAtJctSigned(LegIndex) > 0 Then
                                            PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                        Else
                                            PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                        End If
                                        EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)
                                        EnthalpyFlux = EnthalpyFlux + Abs(PipeObj(PipeIndex).OutputFlowPipe) * EnthalpyStagnationLocal(PipeIndex, EndPntIndex)
                                    End If
                                Next LegIndex

                                If MassFlux <> 0.0# Then
                                    ' Abs keeps the result positive when the signed flows sum to a
                                    ' negative value.
                                    .OutputEnthalpyStag = Abs(EnthalpyFlux / MassFlux)
                                Else
                                    'start_velocity line 
                                    JctBranchIndex = .LegsAtJct(1)
                                    ' With a net flow of exactly zero, the junction copies the
                                    ' local stagnation enthalpy of the pipe on its first leg. If
                                    ' that leg's type is ActuatorValve or above,
                                    ' OutputEnthalpyStag is left as it was.
                                    If SolverLegObj(JctBranchIndex).LegType < GlobalMod.LegTypesEnum.ActuatorValve Then
                                        If .LegsAtJctSigned(1) > 0 Then
                                            PipeIndex = SolverLegObj(JctBranchIndex).LastPipeIndex
                                        Else
                                            PipeIndex = SolverLegObj(JctBranchIndex).PipeIndex(1)
                                        End If
                                        EndPntIndex = FindPipeEndpoint(PipeIndex, jct_index)
                                        .OutputEnthalpyStag = EnthalpyStagnationLocal(PipeIndex, EndPntIndex)
                                    End If
                                End If

                            End If

                    End If
                End If

            End With

' Target of the GoTo used for fixed junctions without inflow; control leaves the With block and
' the next junction starts.
JctThermoLP1:

        Next jct_index ''  cycle through Jct loop

        ' Final restore of every pipe and junction to the concentrations saved at the start, which
        ' undoes any single-component settings left by the last junction processed.
        For Lp_index = 1 To MaxPipeIndex
            PipeObj(Lp_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
        Next Lp_index

        For jct_index = 1 To MaxJctIndex
            JctObj(jct_index).SaveRestoreConcentrations(GlobalMod.saverestoreEnum.dataRestore)
        Next jct_index

    End Sub

#End Region
End Module
