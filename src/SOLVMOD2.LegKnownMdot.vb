' Marches a known mass flow through the pipes of one solver leg, one pipe at a time. For each pipe
' it turns the inlet junction's stagnation state into inlet statics and a Mach number, integrates
' the pipe to its outlet, and passes the outlet state across the next junction as the following
' pipe's source. LegCalcKnownMdot picks the march direction from the sign of the flow and the
' start and stop pipes from MidPipe. It then runs one of three per-pipe integrators according to
' SolutionData.SolutionMethod; LegCalcKnownMdot_Adiabatic is the single-step Fanno one. Results
' are written into the shared PipeObj and JctObj arrays and the leg accumulators on SolverLegObj,
' and any choke ends the march with IsChoked, Po_Last and MidPipe describing where it happened.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module SOLVMOD2
	
    'Finds BC's of leg when mass flow of leg is known
    '
    'Inputs:
    '                 Leg:        index of leg
    '    Localmdot1,mdot1_leg:    Mass flow at pipe x location in leg
    '                              Positive means leg mdot is flowing into leg from the pipeline
    'PO_LAST:         Input/Output.  Flow at the Midpipe boundary of the leg.  Input is guess, output is value.
    'MIDPIPE:         Output. If input is 0, output is the pipe at the Po_Last boundary
    'MachChoke:       Choke mach number
    'SaveInternalResults:     Boolean flag, optional, default = true.  true: save internal pipe results, false: do not save internal pipe results
    Sub LegCalcKnownMdot(ByVal Leg As Integer, ByVal Localmdot1 As Double, ByRef Po_Last As Double, ByRef IsChoked As Boolean, _
                         Optional ByRef MidPipe As Integer = 0, Optional ByRef MachChoke As Single = SONIC_MACH_NUMBER, Optional ByRef SaveInternalResults As Boolean = True)


        ' Several locals are passed ByRef to the property routines and come back as outputs. The
        ' "Last" and "2" names hold outlet-end values; ZLast, gamma1, tbsls and PRLast hold the
        ' inlet state of the pipe being processed.
        Dim PipeDP_Hydro As Double
        Dim Mdot_pipe As Double
        Dim PipeMachSimple As Double
        Dim Mjxn As Double
        Dim PRLast As Double
        Dim i As Integer
        Dim iStep As Integer
        Dim HoLast As Double
        Dim ToLast As Double
        Dim ZLast As Double
        Dim ZLast_pipe As Double
        Dim PipeEndPoint As Integer
        Dim JctEndPoint As Integer
        Dim stoppipe As Integer
        Dim Jct1 As Integer
        Dim Jct2 As Integer
        Dim M1Last As Double
        Dim M2Last As Double
        Dim PipeStep As Integer
        Dim PipeEndPointUp As Integer
        Dim PipeEndPointDown As Integer
        Dim iEnd As Integer
        Dim FlowStagnates As Boolean
        Dim PipeIndexS As Integer
        Dim PipeDirection As Integer
        Dim PH_Source As Double
        Dim TH_Source As Double
        Dim PHSource As Double
        Dim JctLoss As Single
        Dim JctQty As Double
        Dim tbsls As Double
        Dim tbsls_Source As Double
        Dim lStat As Long
        Dim HeatDoubleCheck As Single
        Dim Cp_pipe As Single
        Dim Gamma_pipe As Double
        Dim GAMMA2 As Double
        Dim gamma1 As Double
        Dim Po_old As Double
        Dim PLast As Double
        Dim Po_2 As Double
        Dim To_1 As Double
        Dim To_old As Double
        Dim Ho_1 As Double
        Dim Ho_old As Double
        Dim t2 As Double
        Dim p2 As Double
        Dim aSonic As Double
        Dim Z_pipe As Double
        Dim PipeEndMach As Double
        Dim M_LumpedIsothermal As Double
        Dim mStep As Integer
        Dim PipeEnd As Integer

        ' Mdot_pipe keeps the sign of Localmdot1, and that sign alone picks the march direction
        ' below. IsChoked starts false and becomes true only on a choke exit. Each choke exit
        ' leaves Po_Last and MidPipe set before jumping to LegDone; a Po_Last of -1 flags that the
        ' available pressure ran out.
        Mdot_pipe = Localmdot1 : IsChoked = False


        PipeIndexS = SolverLegObj(Leg).PipeIndex(1)
        ' Mjxn is read once, from the first leg pipe's end-1 OutputRg, and is passed unchanged to
        ' every property call in the march that takes that argument.
        Mjxn = PipeObj(PipeIndexS).OutputRg(1) 'initial guess
        ' Resets the leg accumulators for this march. AddedTYPressureInLeg sums negative junction
        ' losses; LegDP_Hydro sums the hydrostatic change returned by the hybrid integrator.
        SolverLegObj(Leg).AddedTYPressureInLeg = 0 : SolverLegObj(Leg).LegDP_Hydro = 0#
        With SolverLegObj(Leg)
            ' Non-negative flow marches forward from leg position PipeEnd up to stoppipe, and
            ' negative flow marches backward. MidPipe = 0 marches the whole leg; MidPipe > 0
            ' resumes just past the midpipe's position; MidPipe < 0 processes only the pipe at
            ' |MidPipe|'s position, because stoppipe is set equal to PipeEnd.
            If Mdot_pipe >= 0.0# Then
                iStep = 1
                stoppipe = .NumPipes
                mStep = 1
                If MidPipe = 0 Then
                    PipeEnd = 1
                ElseIf MidPipe > 0 Then
                    'find leg pipe number corresponding to the midpipe
                    PipeEnd = .LocationInLeg(MidPipe) + 1
                    ' Example: a midpipe at leg position 2 of 4 with forward flow gives PipeEnd =
                    ' 3, so pipes 3 and 4 are marched. If the midpipe is already at position 4,
                    ' PipeEnd would be 5 and is clamped to 4, so the loop still runs once.
                    If PipeEnd > .NumPipes Then
                        PipeEnd = .NumPipes
                    End If
                ElseIf MidPipe < 0 Then
                    PipeEnd = .LocationInLeg(Math.Abs(MidPipe)) 'find leg pipe number corresponding to the midpipe
                    If PipeEnd > .NumPipes Then
                        PipeEnd = .NumPipes
                    End If
                    stoppipe = PipeEnd 'don't process last pipe
                End If
            Else
                iStep = -1
                stoppipe = 1
                mStep = -1

                If MidPipe = 0 Then
                    PipeEnd = .NumPipes
                ElseIf MidPipe > 0 Then
                    'find leg pipe number corresponding to the midpipe
                    PipeEnd = .LocationInLeg(MidPipe) - 1
                    ' Mirrors the forward case. A midpipe at position 3 gives PipeEnd = 2 and the
                    ' loop runs from 2 down to 1; a midpipe at position 1 would give 0, which is
                    ' clamped to 1.
                    If PipeEnd < 1 Then
                        PipeEnd = 1
                    End If
                ElseIf MidPipe < 0 Then
                    PipeEnd = .LocationInLeg(Math.Abs(MidPipe)) 'find leg pipe number corresponding to the midpipe
                    If PipeEnd < 1 Then
                        PipeEnd = 1
                    End If
                    stoppipe = PipeEnd 'don't process last pipe
                End If
            End If
        End With
        'Figure mdot for each pipe
        For PipeStep = PipeEnd To stoppipe Step mStep
            ' Each pass handles one leg pipe: set the inlet stagnation state, derive the inlet
            ' statics and Mach number, integrate to the outlet end, then carry the outlet state
            ' across Jct2. PipeDP_Hydro is cleared first, and only the hybrid integrator sets it
            ' again.
            PipeIndexS = SolverLegObj(Leg).PipeIndex(PipeStep)
            PipeObj(PipeIndexS).PipeDP_Hydro = 0.0#

            ' A pipe whose signed index agrees in sign with the march direction enters at end 1
            ' and leaves at end 2; otherwise the ends swap and PipeDirection is -1. Example: a
            ' forward march (iStep = 1) through a pipe listed as -5 gives sign -1, so its inlet is
            ' end 2.
            If Math.Sign(iStep * SolverLegObj(Leg).PipeIndexSigned(PipeStep)) >= 0 Then
                PipeEndPointDown = 1
                PipeEndPointUp = 2
                PipeDirection = 1
            Else
                PipeEndPointDown = 2
                PipeEndPointUp = 1
                PipeDirection = -1
            End If

            ' Jct1 sits at the end the march enters and supplies the source state. Jct2 sits at
            ' the end it leaves and receives the pipe's exit state.
            Jct1 = PipeObj(PipeIndexS).JctIndexAtPipeEnd(PipeEndPointDown) 'determine junction for Pipe
            Jct2 = PipeObj(PipeIndexS).JctIndexAtPipeEnd(PipeEndPointUp)


            ' At leg position 1, an inlet junction of type 3 or 4, or of type 26 with
            ' SpecialCondition 0, gets its stagnation state recalculated for the known flow before
            ' it is read below. Types 3 and 4 write the results back to the junction.
            If PipeStep = 1 Then
                With JctObj(Jct1)
                    If .JctType = 3 Then
                        tbsls_Source = .OutputTemperatureStatic 'Assume temperature downstream of leak is the temperature of the leaking fluid
                        ' Under the isothermal method (SolutionMethod 7) the static temperature is
                        ' pinned to the pipe's isothermal temperature instead of the junction's
                        ' value.
                        If SolutionData.SolutionMethod = 7 Then
                            tbsls_Source = PipeObj(PipeIndexS).IsothermalTemperatureDegR
                        End If
                        PH_Source = .OutputPressureStag
                        TH_Source = .OutputTemperatureStag
                        Ho_old = .OutputEnthalpyStag
                        CalcProp_Known_T_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, ToLast, tbsls_Source, M1Last, ZLast, gamma1)
                        .OutputPressureStag = PH_Source
                        .OutputTemperatureStag = TH_Source
                        .OutputEnthalpyStag = Ho_old

                    ElseIf .JctType = 4 Then
                        If IsSourceJctStagnation(Jct1) Then 'source Jct type 4 has stagnation conditions and static pressure = source tank pressure
                            ZLast = 1.0#
                            PH_Source = .OutputPressureStag
                            TH_Source = .OutputTemperatureStag
                            Ho_old = .OutputEnthalpyStag
                            If SolutionData.SolutionMethod = 7 Then 'isothermal method
                                tbsls_Source = PipeObj(PipeIndexS).IsothermalTemperatureDegR
                                CalcProp_Known_T_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, ToLast, tbsls_Source, M1Last, ZLast, gamma1)
                            Else 'standard and adiabatic method
                                CalcProp_Known_To_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls_Source, M1Last, ZLast, gamma1)
                            End If
                            .OutputPressureStag = PH_Source
                            .OutputTemperatureStag = TH_Source
                            .OutputEnthalpyStag = Ho_old
                        Else 'static pressure specified and stagnation conditions computed
                            ' For a static-specified source, the static pressure and temperature
                            ' are held fixed. CalcProp_Known_T_P returns the matching stagnation
                            ' pressure, temperature and enthalpy for this flow, and these replace
                            ' the junction's stagnation outputs.
                            PRLast = .OutputPressureStatic
                            tbsls = .OutputTemperatureStatic
                            If SolutionData.SolutionMethod = 7 Then 'isothermal method
                                tbsls_Source = PipeObj(PipeIndexS).IsothermalTemperatureDegR
                            Else
                                tbsls_Source = tbsls 'for other methods, tStatic is calculated.  for isothermal method it is a guess value
                            End If
                            CalcProp_Known_T_P(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls_Source, M1Last, ZLast, gamma1)
                            .OutputPressureStag = PH_Source
                            .OutputTemperatureStag = TH_Source
                            .OutputEnthalpyStag = Ho_old
                        End If
                    ElseIf .JctType = 26 And .SpecialCondition = 0 Then ' depressurization area unchoke condition for length of closed valve
                        ZLast = 1.0#
                        PH_Source = .OutputPressureStag
                        TH_Source = .OutputTemperatureStag
                        Ho_old = .OutputEnthalpyStag
                        If SolutionData.SolutionMethod = 7 Then 'isothermal method
                            tbsls_Source = PipeObj(PipeIndexS).IsothermalTemperatureDegR
                            CalcProp_Known_T_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, ToLast, tbsls_Source, M1Last, ZLast, gamma1)
                        Else 'standard and adiabatic method
                            CalcProp_Known_To_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls_Source, M1Last, ZLast, gamma1)

                        End If
                    End If

                End With
            End If
            ' A SolverError of -5 or below aborts the march at once, leaving IsChoked, Po_Last and
            ' MidPipe as they were.
            If SolverError <= -5 Then
                Exit Sub
            End If

            ' Z and gamma for the inlet come from the pipe's stored inlet-end values, replacing
            ' any values returned by the source calculation above.
            ZLast = PipeObj(PipeIndexS).OutputZ(PipeEndPointDown) 'downstream table located at end of pipe
            gamma1 = PipeObj(PipeIndexS).OutputGamma(PipeEndPointDown)

            With JctObj(Jct1)
                PH_Source = .OutputPressureStag
                TH_Source = .OutputTemperatureStag
                ' For a type 26 junction with SpecialCondition 0, the enthalpy from the source
                ' step is kept instead of the junction's stored value.
                If Not (.JctType = 26 And .SpecialCondition = 0) Then Ho_old = .OutputEnthalpyStag
            End With
            ' Junction types 2, 3 and 4 count as stagnation points, so the inlet state is solved
            ' from stagnation temperature rather than stagnation enthalpy. Any nonzero junction
            ' loss below clears this.
            Select Case JctObj(Jct1).JctType
                Case 2, 3, 4
                    FlowStagnates = True
                Case Else
                    FlowStagnates = False
            End Select
            ' The inlet stagnation pressure is chosen in priority order. A single-pipe
            ' recalculation (MidPipe < 0) reuses the pipe's own stored inlet state. An open PRV
            ' with forward flow imposes its set pressure. A discharge-pressure-controlled pump in
            ' control state 5 or above imposes its control pressure. Otherwise the junction's
            ' stagnation pressure less its K-factor loss is used.
            If MidPipe < 0 Then
                With PipeObj(PipeIndexS)
                    PH_Source = .OutputPressureStag(PipeEndPointDown)
                    TH_Source = .OutputTemperatureStag(PipeEndPointDown)
                    Ho_old = .OutputEnthalpyStag(PipeEndPointDown)
                End With
            ElseIf JctIsPRV(Jct1) And JctObj(Jct1).GetJctState = jctstatusEnum.jctstatusOpen And Mdot_pipe >= 0.0# Then
                ' With Stagnation = 0 the set pressure is used as a stagnation value directly.
                ' Otherwise it is treated as static and converted with PStag using the pipe's
                ' stored inlet Mach number, and the result is also stored on the junction.
                If JctObj(Jct1).JControlValve.Stagnation = 0 Then
                    PH_Source = JctObj(Jct1).JControlValve.PrSet
                Else
                    gamma1 = PipeObj(PipeIndexS).OutputGamma(PipeEndPointDown)
                    PH_Source = PStag(PipeIndexS, JctObj(Jct1).JControlValve.PrSet, PipeObj(PipeIndexS).OutputMachNumber(PipeEndPointDown), gamma1, _
                                                PipeObj(PipeIndexS).OutputRg(PipeEndPointDown), PipeObj(PipeIndexS).OutputTemperatureStag(PipeEndPointDown), PipeObj(PipeIndexS).OutputTemperatureStatic(PipeEndPointDown), -1!)
                    JctObj(Jct1).OutputPressureStag = PH_Source
                End If
            ElseIf PumpCtrlState(Jct1) >= 5 And JctIsControlDischargePressurePump(Jct1) Then
                ' Uses the same static-or-stagnation rule as the PRV branch, applied to the pump's
                ' first control pressure.
                If JctObj(Jct1).JPump.ControlPressureStagnation = 0 Then
                    PH_Source = JctObj(Jct1).JPump.PumpControlPressure(0)
                Else
                    gamma1 = PipeObj(PipeIndexS).OutputGamma(PipeEndPointDown)
                    PH_Source = PStag(PipeIndexS, JctObj(Jct1).JPump.PumpControlPressure(0), PipeObj(PipeIndexS).OutputMachNumber(PipeEndPointDown), gamma1, _
                                                PipeObj(PipeIndexS).OutputRg(PipeEndPointDown), PipeObj(PipeIndexS).OutputTemperatureStag(PipeEndPointDown), PipeObj(PipeIndexS).OutputTemperatureStatic(PipeEndPointDown), -1!)
                    JctObj(Jct1).OutputPressureStag = PH_Source
                End If
            ElseIf MidPipe = 0 Then
                ' JctLoss is K times the pipe's dynamic pressure at the junction end, rounded to
                ' Single. A negative loss is a pressure gain and is also summed into
                ' AddedTYPressureInLeg. Example: K = 0.5 and a dynamic pressure of 4 give JctLoss
                ' = 2, so the pipe sees the junction stagnation pressure minus 2.
                PipeIndexAndEndPointForJctKFactor(PipeIndexS, Jct1, PipeEndPoint, JctEndPoint)
                JctQty = PipeDirection * Abs(Mdot_pipe) 'Flow must go into Jct to treat this as a Kfactor
                PHSource = 0.0# 'Added heat flux used for heat of reaction stag enthalpy calc
                lStat = -1
                HeatDoubleCheck = 0.0#
                JctLoss = CType(Kjct(Jct1, PipeIndexS, JctQty, PHSource, lStat, HeatDoubleCheck) * DynPressureInPipe_Arrow(Jct1, PipeEndPoint, Mdot_pipe, False, True), Single)
                If JctLoss < 0.0# Then
                    SolverLegObj(Leg).AddedTYPressureInLeg = JctLoss + SolverLegObj(Leg).AddedTYPressureInLeg
                End If
                PH_Source = JctObj(Jct1).OutputPressureStag - JctLoss
                If JctLoss <> 0.0# Then
                    FlowStagnates = False
                End If
            ElseIf SolverLegObj(Leg).LocationInLeg(MidPipe) + 1 = SolverLegObj(Leg).LocationInLeg(PipeIndexS) Then
                'static pressure leg has the same midpipe as the next pipe
                PH_Source = JctObj(Jct1).OutputPressureStag
            Else
                ' Same K-factor treatment as the MidPipe = 0 case, used when resuming past a
                ' midpipe whose leg position is not directly before this pipe's.
                PipeIndexAndEndPointForJctKFactor(PipeIndexS, Jct1, PipeEndPoint, JctEndPoint)
                JctQty = PipeDirection * Abs(Mdot_pipe) 'Flow must go into Jct to treat this as a Kfactor
                PHSource = 0.0# 'Added heat flux used for heat of reaction stag enthalpy calc
                lStat = -1
                HeatDoubleCheck = 0.0#
                JctLoss = CType(Kjct(Jct1, PipeIndexS, JctQty, PHSource, lStat, HeatDoubleCheck) * DynPressureInPipe_Arrow(Jct1, PipeEndPoint, Mdot_pipe, False, True), Single)
                If JctLoss < 0.0# Then


                    SolverLegObj(Leg).AddedTYPressureInLeg = JctLoss + SolverLegObj(Leg).AddedTYPressureInLeg
                End If
                PH_Source = JctObj(Jct1).OutputPressureStag - JctLoss 'the pressure seen in the pipe is the pressure from the junction - the pressure drop added by ty = addedTYpressure
                If JctLoss <> 0.0# Then
                    FlowStagnates = False
                End If
            End If

            ' A non-positive inlet pressure ends the march as a choke at this pipe, with Po_Last =
            ' -1.
            If PH_Source <= 0.0# Then 'added pipe pressure is larger that the available pressure, flow in leg is choked
                IsChoked = True
                Po_Last = -1.0#
                MidPipe = PipeIndexS
                GoTo LegDone
            End If
            ' Inlet Mach number and statics are found in one of four ways. A single-pipe
            ' recalculation solves them from the stagnation state through F_Trans and M_Trans on
            ' the reduced area. Pump junctions (type 17) and active heat exchangers (type 15,
            ' SpecialCondition 0) use their own device routines. All other junctions use the
            ' stagnation-temperature or stagnation-enthalpy solve picked by FlowStagnates.
            If MidPipe < 0 Then
                PipeMachSimple = M_Trans(F_Trans(PH_Source, TH_Source, Mdot_pipe, PipeObj(PipeIndexS).Area(diaChangeEnum.diaSolverReduced)), ZLast, gamma1, Mjxn)
                If SolutionData.SolutionMethod = 7 Then
                    tbsls = PipeObj(PipeIndexS).IsothermalTemperatureDegR
                    PRLast = PStatic(PipeIndexS, PH_Source, PipeMachSimple, PipeObj(PipeIndexS).OutputGamma(PipeEndPointDown), Mjxn, TH_Source, tbsls, -1!)
                Else
                    GetPandTStatic(PipeIndexS, PH_Source, TH_Source, PipeMachSimple, PipeObj(PipeIndexS).OutputGamma(PipeEndPointDown), Mjxn, PRLast, tbsls, -1.0#)
                End If
            ElseIf JctObj(Jct1).JctType = 17 Then
                If JctIsFlowPump(Jct1) Or JctIsControlSuctionPressurePump(Jct1) Then
                    'flow control pump actually calculates the downstream flow analytically and the javaPump(jct1).shaftspeed is set to this value to attain this flow
                    'this was done to be consistant and seem like the flow is controlled to the pump rather than calculated from the pump
                    'a constant speed pump is the only pump that calculates the flow from the impeller wheel
                    CalcFixedFlowCompressorConditions(Jct1, PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls, PipeMachSimple, ZLast, gamma1, True, 0#)
                Else
                    CalcCompressorConditions(Jct1, PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls, PipeMachSimple, ZLast, gamma1, True, 0#)
                End If
            ElseIf JctObj(Jct1).JctType = 15 And JctObj(Jct1).SpecialCondition = 0 Then
                UpdateThermalLinkHex(Jct1)
                CalcHeatExchangerConditions_Arrow(Jct1, PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls, PipeMachSimple, ZLast, gamma1)
            Else
                ' For an isothermal pipe the limiting Mach number is MachChoke divided by the
                ' square root of gamma. Example: gamma = 1.4 and MachChoke = 1 give about 0.845.
                If PipeObj(PipeIndexS).HeatTransferModel = 1 Or AllPipesIsothermal Then
                    PipeEndMach = 1.0# / (gamma1 ^ 0.5) * MachChoke
                Else
                    PipeEndMach = MachChoke
                End If
                If FlowStagnates Then
                    CalcProp_Known_To_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls, PipeMachSimple, ZLast, gamma1)
                Else
                    CalcProp_Known_Ho_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, PRLast, tbsls, PipeMachSimple, ZLast, gamma1)
                End If

                ' The inlet chokes if the solved Mach number exceeds 1, or if the reduced pipe
                ' area is smaller than the sonic area needed to pass this flow at the inlet
                ' stagnation state. Po_Last then reports the inlet pressure plus the leg's
                ' dPAddLeg.
                If PipeMachSimple > 1.0# Or PipeObj(PipeIndexS).Area(diaChangeEnum.diaSolverReduced) < SonicArea(PipeIndexS, Mdot_pipe, TH_Source, PH_Source, ZLast, gamma1, Mjxn) Then
                    IsChoked = True 'Sonic in this pipe
                    Po_Last = PH_Source + SolverLegObj(Leg).dPAddLeg()
                    PipeObj(PipeIndexS).OutputPressureStag(PipeEndPointDown) = Po_Last
                    PipeObj(PipeIndexS).OutputEnthalpyStag(PipeEndPointDown) = Ho_old
                    MidPipe = PipeIndexS
                    GoTo LegDone
                End If
            End If
            ' Under the isothermal method or the isothermal pipe model, the inlet state is
            ' re-solved with the static temperature held at the pipe's isothermal temperature.
            ' This overrides the values just found.
            If SolutionData.SolutionMethod = 7 Or PipeObj(PipeIndexS).HeatTransferModel = 1 Then
                tbsls = PipeObj(PipeIndexS).IsothermalTemperatureDegR
                CalcProp_Known_T_Po(PipeIndexS, Mdot_pipe, PH_Source, TH_Source, Ho_old, ToLast, tbsls, M1Last, ZLast, gamma1)
            End If

            If SolverError <= -5 Then
                Exit Sub
            End If

            ' Stores the inlet-end results. GetProps_Cp_Gamma_Z_ASonic then refreshes Cp, gamma
            ' and sonic speed at the inlet static pressure and temperature. A property failure
            ' (STMCALC_ERROR) abandons the march without marking a choke.
            With PipeObj(PipeIndexS)
                .OutputPressureStag(PipeEndPointDown) = PH_Source
                .OutputTemperatureStag(PipeEndPointDown) = TH_Source
                .OutputEnthalpyStag(PipeEndPointDown) = Ho_old
                .OutputMachNumber(PipeEndPointDown) = PipeMachSimple
                .OutputZ(PipeEndPointDown) = ZLast


                GetProps_Cp_Gamma_Z_ASonic(PipeIndexS, tbsls, PRLast, Cp_pipe, gamma1, Z_pipe, aSonic, False, 0#, 0#, 0#, 0!, False, False)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo LegDone

                .OutputGamma(PipeEndPointDown) = gamma1
                .OutputASonic(PipeEndPointDown) = aSonic
                .OutputRhoStatic(PipeEndPointDown) = rho(PipeIndexS, PRLast, tbsls, Mjxn, ZLast)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo LegDone

                .OutputTemperatureStatic(PipeEndPointDown) = tbsls
                .OutputPressureStatic(PipeEndPointDown) = PRLast
                ' An inlet Mach number of 1 or more also chokes the leg here. It reports Jct1's
                ' stagnation pressure and copies it to the pipe's outlet end.
                If PipeMachSimple >= 1.0# Then
                    IsChoked = True
                    Po_Last = JctObj(Jct1).OutputPressureStag
                    PipeObj(PipeIndexS).OutputPressureStag(PipeEndPointUp) = Po_Last
                    MidPipe = PipeIndexS
                    GoTo LegDone
                End If
            End With


            With PipeObj(PipeIndexS)
                ' Seeds the integrator arguments. The inlet values go in Po_old, To_1, Ho_1,
                ' tbsls, PRLast, ZLast and Gamma_pipe. The outlet slots start as copies of them
                ' and are overwritten ByRef with the outlet state.
                Po_old = PH_Source : Ho_1 = Ho_old
                To_1 = TH_Source
                To_old = To_1 : M1Last = PipeMachSimple
                t2 = tbsls
                p2 = PRLast
                ZLast_pipe = ZLast
                Po_2 = 0.0#
                M1Last = PipeMachSimple : Gamma_pipe = gamma1 : GAMMA2 = gamma1

                ' Method 6 takes a single adiabatic Fanno step across the whole pipe. Its internal
                ' results are saved only when SaveInternalResults is set and the lumped method is
                ' not merely initializing.
                If SolutionData.SolutionMethod = 6 Then 'lumped method to initialize downstream pipe of leg

                    SolverLegObj(Leg).LegDP_Hydro = 0.0#
                    PipeEndMach = MachChoke
                    Call LegCalcKnownMdot_Adiabatic(PipeIndexS, Mdot_pipe, M1Last, M2Last, Gamma_pipe, GAMMA2, Cp_pipe, ZLast, ZLast_pipe, Po_old, PLast, To_1, To_old, tbsls, t2, Ho_1, HoLast, PRLast, p2, (SaveInternalResults And Not SolutionData.UseLumpedMethodToInitialize))

                ElseIf SolutionData.SolutionMethod = 7 Then
                    'isothermal transition is always subsonic at the transition condition
                    SolverLegObj(Leg).LegDP_Hydro = 0.0#
                    ' The isothermal integrator's limit is SONIC_MACH_NUMBER divided by the square
                    ' root of gamma, independent of MachChoke.
                    M_LumpedIsothermal = 1.0# / (Gamma_pipe ^ 0.5) * SONIC_MACH_NUMBER
                    PipeEndMach = M_LumpedIsothermal
                    Call LegCalcKnownMdot_Isothermal(PipeIndexS, Mdot_pipe, M1Last, M2Last, Gamma_pipe, GAMMA2, Cp_pipe, ZLast, ZLast_pipe, Po_old, PLast, To_1, To_old, tbsls, t2, Ho_1, HoLast, PRLast, p2, (SaveInternalResults And Not SolutionData.UseLumpedMethodToInitialize))
                Else
                    If .HeatTransferModel = 1 Or AllPipesIsothermal Then 'isothermal heat transfer model: DT/DZ = 0; Ho/M <> const.
                        M_LumpedIsothermal = 1.0# / (Gamma_pipe ^ 0.5) * MachChoke
                        PipeEndMach = M_LumpedIsothermal
                    Else
                        PipeEndMach = MachChoke
                    End If
                    ' The flow passed is PipeDirection·iStep·Mdot_pipe. Because iStep carries the
                    ' flow's sign, this equals PipeDirection·|Mdot_pipe|, which is positive when
                    ' the pipe is oriented with the march. Example: Mdot_pipe = -5 marched
                    ' backward through a pipe listed as -7 gives +5. The pipe's hydrostatic change
                    ' enters LegDP_Hydro with the sign flipped by the same factor.
                    LegCalcKnownMdot_dxdM_Hybrid(PipeIndexS, PipeDirection * iStep * Mdot_pipe, M1Last, M2Last, Gamma_pipe, GAMMA2, Cp_pipe, ZLast, ZLast_pipe, Po_old, PLast, To_1, To_old, tbsls, t2, Ho_1, HoLast, PRLast, p2, PipeDP_Hydro, PipeEndMach, SaveInternalResults)
                    .PipeDP_Hydro = PipeDP_Hydro
                    SolverLegObj(Leg).LegDP_Hydro = SolverLegObj(Leg).LegDP_Hydro - PipeDirection * iStep * .PipeDP_Hydro
                End If
                ' Any solver error raised by the integrator ends the march at this pipe.
                If SolverError <> SolverErrorEnum.NO_ERRORS Then
                    GoTo LegDone
                End If
                ' Stores the outlet-end results; sonic speed and static density are recomputed
                ' from the outlet static pressure and temperature.
                With PipeObj(PipeIndexS)
                    .OutputMachNumber(PipeEndPointUp) = M2Last
                    .OutputTemperatureStag(PipeEndPointUp) = To_old
                    .OutputEnthalpyStag(PipeEndPointUp) = HoLast
                    .OutputPressureStag(PipeEndPointUp) = PLast
                    .OutputZ(PipeEndPointUp) = ZLast_pipe
                    .OutputGamma(PipeEndPointUp) = GAMMA2
                    .OutputASonic(PipeEndPointUp) = a_sonic(PipeIndexS, t2, p2, ZLast_pipe, GAMMA2, Mjxn)
                    .OutputRhoStatic(PipeEndPointUp) = rho(PipeIndexS, p2, t2, Mjxn, ZLast_pipe)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo LegDone

                    .OutputTemperatureStatic(PipeEndPointUp) = t2
                    .OutputPressureStatic(PipeEndPointUp) = p2
                End With


                ' If the outlet reaches the choke Mach number, the Mach number is clamped to that
                ' limit and Po_Last becomes the stagnation pressure at that Mach number and the
                ' outlet statics. Every later pipe in the march is given this same state at both
                ' ends. The sub then returns without updating any further junction.
                If M2Last >= PipeEndMach Then

                    IsChoked = True
                    If .HeatTransferModel = 1 Or AllPipesIsothermal Then
                        'isothermal heat transfer model: DT/DZ = 0; Ho/M <> const.
                        M2Last = M_LumpedIsothermal
                    Else
                        M2Last = MachChoke
                    End If

                    Po_Last = PStag(PipeIndexS, p2, M2Last, GAMMA2, Mjxn, To_old, t2, -1!)
                    MidPipe = PipeIndexS
                    'All pipes downstream of here get the same mach number.  This resolves S.E. issue in Leg Par Calculation
                    For i = PipeStep + mStep To stoppipe Step mStep
                        PipeIndexS = SolverLegObj(Leg).PipeIndex(i)
                        With PipeObj(PipeIndexS)
                            .PipeDP_Hydro = 0.0#
                            For iEnd = 1 To 2
                                .OutputMachNumber(iEnd) = M2Last
                                .OutputTemperatureStag(iEnd) = To_old
                                .OutputEnthalpyStag(iEnd) = HoLast
                                .OutputPressureStag(iEnd) = Po_Last
                                .OutputZ(iEnd) = ZLast_pipe
                                .OutputGamma(iEnd) = GAMMA2
                                .OutputASonic(iEnd) = a_sonic(PipeIndexS, t2, p2, ZLast_pipe, GAMMA2, Mjxn)
                                .OutputRhoStatic(iEnd) = rho(PipeIndexS, p2, t2, Mjxn, ZLast_pipe)
                                If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo LegDone

                                .OutputTemperatureStatic(iEnd) = t2
                                .OutputPressureStatic(iEnd) = p2
                            Next iEnd
                        End With
                    Next i
                    Exit Sub
                End If
            End With 'pipe object

            ' More pipes remain when this pipe is not stoppipe. Example: a forward march with
            ' PipeEnd = 1 and stoppipe = 3 takes this branch for pipes 1 and 2 and the else branch
            ' for pipe 3. A single-pipe march (stoppipe = PipeEnd) always takes the else branch.
            If (PipeStep < stoppipe And stoppipe > PipeEnd) Or (PipeStep > stoppipe And stoppipe < PipeEnd) Then
                ' Outlet stagnation temperature and enthalpy pass to Jct2 unchanged. Its
                ' stagnation pressure becomes the pipe outlet pressure minus the K-factor loss,
                ' and the next pass reads this as its source pressure.
                With JctObj(Jct2)
                    .OutputTemperatureStag = To_old
                    .OutputEnthalpyStag = HoLast
                    PipeIndexAndEndPointForJctKFactor(PipeIndexS, Jct2, PipeEndPoint, JctEndPoint)
                    JctQty = PipeDirection * Math.Abs(Mdot_pipe) 'Flow must go into Jct to treat this as a Kfactor
                    PHSource = 0.0# 'Added heat flux used for heat of reaction stag enthalpy calc
                    lStat = -1
                    HeatDoubleCheck = 0.0#
                    JctLoss = CType(Kjct(Jct2, PipeIndexS, JctQty, PHSource, lStat, HeatDoubleCheck) * DynPressureInPipe_Arrow(Jct2, PipeEndPoint, Mdot_pipe, False, True), Single)
                    If JctLoss < 0.0# Then
                        SolverLegObj(Leg).AddedTYPressureInLeg = JctLoss + SolverLegObj(Leg).AddedTYPressureInLeg
                    End If
                    .OutputPressureStag = PipeObj(PipeIndexS).OutputPressureStag(PipeEndPointUp) - JctLoss
                    ' Before the choke exit, the junction pressure is clamped up to
                    ' PressureMinAllowed.
                    If .OutputPressureStag < SolutionData.PressureMinAllowed Then 'Pipe DP is beyond simulation capabilities
                        IsChoked = True
                        Po_Last = -1.0#
                        .OutputPressureStag = SolutionData.PressureMinAllowed
                        MidPipe = PipeIndexS
                        GoTo LegDone
                    ElseIf IsFlowChokedAtJct(Jct2, PipeIndexS, Mdot_pipe, .OutputTemperatureStag, PipeObj(PipeIndexS).OutputPressureStag(PipeEndPointUp), JctObj(Jct2).CdASolver(False), PipeObj(PipeIndexS). _
                        OutputGamma(PipeEndPointUp), ZLast_pipe, Mjxn, M2Last) Then
                        IsChoked = True  'valve or area change choking condition
                        ' A junction choke reports the pipe outlet stagnation pressure before the
                        ' junction loss.
                        Po_Last = PipeObj(PipeIndexS).OutputPressureStag(PipeEndPointUp)
                        MidPipe = Math.Abs(PipeIndexS)
                        GoTo LegDone
                    End If
                End With 'jctobject
            Else 'this pipe Is the midpipe And the leg Is choked
                ' For the last pipe of the march, Po_Last is the outlet stagnation pressure less
                ' Jct2's loss. Jct2 receives the outlet temperature and enthalpy only for types 3,
                ' 8, 9 and 10, and receives the pressure only for type 3.
                PipeIndexAndEndPointForJctKFactor(PipeIndexS, Jct2, PipeEndPoint, JctEndPoint)
                JctQty = PipeDirection * Math.Abs(Mdot_pipe) 'Flow must go into Jct to treat this as a Kfactor
                PHSource = 0.0# 'Added heat flux used for heat of reaction stag enthalpy calc
                lStat = -1
                HeatDoubleCheck = 0.0#
                JctLoss = CType(Kjct(Jct2, PipeIndexS, JctQty, PHSource, lStat, HeatDoubleCheck) * DynPressureInPipe_Arrow(Jct2, PipeEndPoint, Mdot_pipe, False, True), Single)
                If JctLoss < 0.0# Then
                    SolverLegObj(Leg).AddedTYPressureInLeg = JctLoss + SolverLegObj(Leg).AddedTYPressureInLeg
                End If
                Po_Last = PipeObj(PipeIndexS).OutputPressureStag(PipeEndPointUp) - JctLoss 'the pressure seen in the pipe is the pressure from the junction - the pressure drop added by ty
                With JctObj(Jct2)
                    If .JctType = 3 Then
                        .OutputTemperatureStag = To_old
                        .OutputEnthalpyStag = HoLast
                        .OutputPressureStag = Po_Last
                    ElseIf .JctType = 9 Or .JctType = 8 Or .JctType = 10 Then
                        .OutputTemperatureStag = To_old
                        .OutputEnthalpyStag = HoLast
                    End If
                    ' If the pressure left after the loss is below the minimum, the leg chokes
                    ' with Po_Last = -1, and the junction pressure is raised to the minimum only
                    ' if it sits below it.
                    If Po_Last < SolutionData.PressureMinAllowed Then
                        IsChoked = True
                        Po_Last = -1.0#
                        If .OutputPressureStag < SolutionData.PressureMinAllowed Then
                            .OutputPressureStag = SolutionData.PressureMinAllowed
                        End If
                        MidPipe = PipeIndexS
                        GoTo LegDone
                    End If
                End With
                With PipeObj(PipeIndexS)
                    ' The junction choke test is skipped for an open type 16 junction, or an open
                    ' relief valve of ReliefValveType 3, with more than one open leg. VB's And
                    ' binds tighter than Or, so each three-part group is tested as a unit.
                    ' Otherwise IsFlowChokedAtJct decides, and Po_Last keeps the value set above.
                    If JctObj(Jct2).JctType = 16 And JctObj(Jct2).NumOpenLegsAtJct > 1 And SprayTypeJctIsOpen(Jct2) Or ReliefValveType(Jct2) = 3 And JctObj(Jct2).NumOpenLegsAtJct > 1 And SprayTypeJctIsOpen(Jct2) Then
                    ElseIf IsFlowChokedAtJct(Jct2, PipeIndexS, Mdot_pipe, .OutputTemperatureStag(PipeEndPointUp), .OutputPressureStag(PipeEndPointUp), JctObj(Jct2).CdASolver(False), .OutputGamma(PipeEndPointUp), ZLast_pipe, Mjxn, M2Last) Then
                        IsChoked = True  'valve flow area limitation choking condition
                        MidPipe = PipeIndexS
                        GoTo LegDone
                    End If
                End With
            End If
            ' A final check against MachChoke reports PLast, the pipe's outlet stagnation pressure
            ' before any junction loss.
            If M2Last >= MachChoke Then
                IsChoked = True  'mach number at the inlet -  choked conditions
                Po_Last = PLast
                MidPipe = PipeIndexS
                GoTo LegDone
            End If

        Next PipeStep 'leg
        ' On completion without a choke, IsChoked stays false and Po_Last holds the last pipe's
        ' outlet pressure less its exit-junction loss.
        Exit Sub

' Every early exit lands here and simply ends the sub, so the outputs are whatever was set before
' the jump.
LegDone:


    End Sub

    ''' <summary>
    ''' Returns True unless the junction's SpecialConditionSolver is 1 or JctClosedBy holds a
    ''' non-empty string. The leg march uses it to decide whether a multi-leg spray or relief
    ''' junction skips the choke test.
    ''' </summary>
    Function SprayTypeJctIsOpen(ByRef JctIndex As Integer) As Boolean

        SprayTypeJctIsOpen = True
        With JctObj(JctIndex)
            If .SpecialConditionSolver = 1 Then
                SprayTypeJctIsOpen = False
            ElseIf Len(.JctClosedBy) > 0 Then
                SprayTypeJctIsOpen = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Lumped adiabatic solve for one pipe: the pipe's whole friction and K-factor resistance is
    ''' applied in a single Fanno step from the inlet Mach number. The outlet state is returned
    ''' through the "2" ByRef arguments.
    ''' </summary>
    Private Sub LegCalcKnownMdot_Adiabatic(ByRef Pipe As Integer, ByRef Mdot_pipe As Double, ByRef M1 As Double, ByRef M2 As Double, ByRef gamma1 As Double, ByRef GAMMA2 As Double, _
    ByRef CP1 As Single, ByRef Z1 As Double, ByRef Z2 As Double, _
    ByRef Po_1 As Double, ByRef Po_2 As Double, ByRef To_1 As Double, ByRef To_2 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef Ho_1 As Double, ByRef Ho_2 As Double, ByRef P1 As Double, ByRef P2 As Double, Optional ByRef SaveInternalResults As Boolean = True)
        Dim DP_TPFirstOrder As Single
        Dim RgLast_pipe As Double
        Dim TempRatio1 As Double
        Dim TempRatio2 As Double
        Dim MachIsSonic As Boolean
        Dim fLD_Pipe As Single 'Friction factor * Pipe Length / Pipe Diameter for entire pipe

        ' With no positive inlet Mach number there is nothing to integrate, so the outlet simply
        ' copies the inlet.
        If M1 <= 0.0# Then
            GAMMA2 = gamma1
            Z2 = Z1
            To_2 = To_1
            Ho_2 = Ho_1
            Po_2 = Po_1
            T2 = T1
            P2 = P1
            Exit Sub
        End If

        With PipeObj(Pipe)
            ' fLD_Pipe is f + K·D/L, so multiplying by L/D gives the total resistance f·L/D + K.
            ' Example: f = 0.02, K = 2, L = 100 ft and D = 0.5 ft give fLD_Pipe = 0.03 and
            ' DP_TPFirstOrder = 6.
            fLD_Pipe = CType(f_factor(Pipe, Mdot_pipe, Re_Arrow(Pipe, Mdot_pipe, T1, P1, False, False, 0#, 0#, 0#, 0#), False, -1!, True) + GetPipeKFactor(Pipe, -1.2201901E+20!) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet, Single)
            DP_TPFirstOrder = CType(fLD_Pipe * .LengthTotalFeet / .IDFeet(diaChangeEnum.diaSolverReduced), Single)
        End With

        ' MachAdiabaticFromfL_D finds the Mach number reached after DP_TPFirstOrder of resistance.
        ' If that resistance is enough to reach sonic, M2 is set to exactly 1; any other solver
        ' error returns with the outlet values unset.
        M2 = MachAdiabaticFromfL_D(M1, 2, gamma1, DP_TPFirstOrder, MachIsSonic, -1.0#)
        If MachIsSonic Then  'solves fL_pipe for choke condition
            M2 = 1.0#
        ElseIf SolverError <> SolverErrorEnum.NO_ERRORS Then

            Exit Sub
        End If
        ' In adiabatic flow, stagnation temperature and enthalpy carry through unchanged, and
        ' gamma and Z are held at their inlet values.
        GAMMA2 = gamma1
        Z2 = Z1

        To_2 = To_1
        Ho_2 = Ho_1

        ' These are the Fanno static-temperature ratios. Example: gamma = 1.4, M1 = 0.5 and M2 = 1
        ' give ratios of about 1.143 and 1.0, so T2 ≈ 0.875·T1 and P2 ≈ 0.5·√0.875·P1 ≈ 0.468·P1.
        TempRatio1 = (gamma1 + 1.0#) / (2 + (gamma1 - 1) * M1 ^ 2)
        TempRatio2 = (gamma1 + 1.0#) / (2 + (gamma1 - 1) * M2 ^ 2)
        P2 = P1 * M1 / M2 * (TempRatio2 / TempRatio1) ^ 0.5

        T2 = T1 * TempRatio2 / TempRatio1

        'calculate Po at the downstream end of the pipe
        RgLast_pipe = PipeObj(Pipe).OutputRg(1)
        ' Outlet stagnation pressure uses end 1's OutputRg and the unchanged stagnation
        ' temperature.
        Po_2 = PStag(Pipe, P2, M2, GAMMA2, RgLast_pipe, To_2, T2, -1!)

        ' Records the inlet as station 0 at zero length and the outlet as station 10 at the full
        ' pipe length.
        If SaveInternalResults Then SaveInternalPipeResults(0, 0#, Pipe, Mdot_pipe, Po_1, To_1, Ho_1, M1, T1, P1, Z1, 0#, fLD_Pipe, 0!, 0!) 'positive flow
        If SaveInternalResults Then SaveInternalPipeResults(10, PipeObj(Pipe).LengthTotalFeet, Pipe, Mdot_pipe, Po_2, To_2, Ho_2, M2, T2, P2, Z2, 0#, fLD_Pipe, 0!, 0!) 'positive flow

    End Sub

End Module
