' Estimates valve flow coefficients, iterates a solver leg's boundary pressure for a known mass
' flow, sums junction enthalpy changes, and writes overall results and iteration warnings to the
' output form. Cv_From_K_Arrow returns a user-entered Cv or Kv when the junction has one, and
' otherwise derives Cv from the solved pipe states next to the junction. FindUpPressure_KnownMdot
' calls LegCalcKnownMdot repeatedly, adjusting one junction's stagnation pressure until the leg's
' computed pressure matches the opposite junction, then sets the leg and pipe choke status. It
' trims the shared LocalIteration arrays back after each unconverged pass, and DispGenLocalIter
' later reads those arrays to print warnings. All routines read and write the shared JctObj,
' PipeObj and SolverLegObj tables and the SolverError flag rather than passing results as
' arguments.
Option Strict Off
Option Explicit On

Partial Module SOLVMOD2
    ''' <summary>
    ''' Returns a Cv for the junction. JctType 8, 10 and 21 with a Cv or Kv loss type, and JctType 9
    ''' with ModelStatus 6 or 2, return the entered value and set CvIsEstimated False. Every other
    ''' case estimates Cv from the pipe results and leaves CvIsEstimated True. A positive Xt1
    ''' replaces the Xt derived from the pipe state.
    ''' </summary>
    Public Function Cv_From_K_Arrow(ByRef JctIndex As Integer, Optional ByRef Xt1 As Single = -1.0#, Optional ByRef CvIsEstimated As Boolean = True) As Single
        On Error GoTo ErrHandler
        Dim PipeIndexBegin As Integer
        Dim PipeEndBegin As Integer
        Dim Kv As Single
        Dim FlowRateGPM As Double
        Dim PStagIn As Double, PStagBegin As Double, PStagOut As Double, RhoOut As Double, KpressCorrTotal As Double
        Dim SG As Double
        Dim Xt As Double, DelPtoPinArrow As Double
        Dim Z As Double
        Dim PipeEndEnd As Integer
        ' Pipe 1's outlet is the default upstream side at the valve. The flow-sign test below may
        ' swap in pipe 2 or clear it to zero.
        Dim PipeIndexEnd As Integer = JctObj(JctIndex).PipeIndex(1)
        PipeEndEnd = PIPEENDOUTLET
        With JctObj(JctIndex)
            If .JctType = 8 Then
                ' A Kv entry goes through UNITS.Kv_To_Cv, so every exit from this block returns a
                ' Cv. The value comes either from the control valve table or from LossValue scaled
                ' by LossMultiplierValue.
                If .JValve.LossType = PipeLossEstimateEnum.FromValveCvKv Then
                    If .JValve.CvKvFromTable Then
                        Cv_From_K_Arrow = Cv_or_Kv_From_ControlValveTable(JctIndex)
                        CvIsEstimated = False
                        Exit Function
                    Else
                        Cv_From_K_Arrow = .JValve.LossValue(diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                        CvIsEstimated = False
                        Exit Function
                    End If
                ElseIf .JValve.LossType = PipeLossEstimateEnum.FromValveKvFull Then
                    If .JValve.CvKvFromTable Then
                        Kv = Cv_or_Kv_From_ControlValveTable(JctIndex)
                        Cv_From_K_Arrow = UNITS.Kv_To_Cv(Kv)
                        CvIsEstimated = False
                        Exit Function
                    Else
                        Kv = .JValve.LossValue(diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                        Cv_From_K_Arrow = UNITS.Kv_To_Cv(Kv)
                        CvIsEstimated = False
                        Exit Function
                    End If
                End If
            ElseIf .JctType = 10 Then
                If .JCheckValve.LossType = PipeLossEstimateEnum.FromValveCvKv Then
                    Cv_From_K_Arrow = .JCheckValve.LossValue(diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    CvIsEstimated = False
                    Exit Function
                ElseIf .JCheckValve.LossType = PipeLossEstimateEnum.FromValveKvFull Then
                    Kv = .JCheckValve.LossValue(diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    Cv_From_K_Arrow = UNITS.Kv_To_Cv(Kv)
                    CvIsEstimated = False
                    Exit Function
                End If
            ElseIf .JctType = 21 Then
                If .JReliefValve.LossType = PipeLossEstimateEnum.FromValveCvKv Then
                    Cv_From_K_Arrow = .JReliefValve.LossValue(diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                    CvIsEstimated = False
                    Exit Function
                ElseIf .JReliefValve.LossType = PipeLossEstimateEnum.FromValveKvFull Then
                    Kv = .JReliefValve.LossValue(diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                    Cv_From_K_Arrow = UNITS.Kv_To_Cv(Kv)
                    CvIsEstimated = False
                    Exit Function
                End If
            ElseIf .JctType = 9 Then
                If .ModelStatus = 6 Or .ModelStatus = 2 Then
                    If .JControlValve.LossType = PipeLossEstimateEnum.FromValveCvKv Then
                        If .JControlValve.CvKvFromTable Then
                            Cv_From_K_Arrow = Cv_or_Kv_From_ControlValveTable(JctIndex)
                            CvIsEstimated = False
                            Exit Function
                        Else
                            ' The control valve uses FullOpenLoss here, not LossValue times a
                            ' multiplier as the other valve types do.
                            Cv_From_K_Arrow = .JControlValve.FullOpenLoss
                            CvIsEstimated = False
                            Exit Function
                        End If
                    ElseIf .JControlValve.LossType = PipeLossEstimateEnum.FromValveKvFull Then
                        If .JControlValve.CvKvFromTable Then
                            Kv = Cv_or_Kv_From_ControlValveTable(JctIndex)
                            Cv_From_K_Arrow = UNITS.Kv_To_Cv(Kv)
                            CvIsEstimated = False
                            Exit Function
                        Else
                            Kv = .JControlValve.FullOpenLoss
                            Cv_From_K_Arrow = UNITS.Kv_To_Cv(Kv)
                            CvIsEstimated = False
                            Exit Function
                        End If
                    End If
                End If
            End If
        End With
        ' Every path below estimates Cv from flow results, so the flag is set before any early
        ' exit.
        CvIsEstimated = True
        ' With zero flow in the first pipe no pressure drop can be related to flow, so the special
        ' output flag with code 3 is returned.
        If PipeObj(PipeIndexEnd).OutputFlowPipe = 0.0# Then
            Cv_From_K_Arrow = COMMON.GetSpecialOutputFlags(3, False)
            Exit Function
        End If
        ' The pipe that delivers flow into the junction becomes PipeIndexEnd, read at its junction
        ' end. The other pipe becomes PipeIndexBegin. With positive flow in pipe 1, pipe 1's
        ' outlet feeds the junction and pipe 2's inlet leaves it. With negative flow the roles
        ' swap.
        If (JctObj(JctIndex).NumberOfPipes = 2) Then
            If (PipeObj(PipeIndexEnd).OutputFlowPipe > 0.0#) Then
                PipeIndexBegin = JctObj(JctIndex).PipeIndex(2)
                PipeEndBegin = PIPEENDINLET
            Else
                PipeIndexEnd = JctObj(JctIndex).PipeIndex(2)
                PipeEndEnd = PIPEENDINLET
                PipeIndexBegin = JctObj(JctIndex).PipeIndex(1)
                PipeEndBegin = PIPEENDOUTLET
            End If
        Else
            ' A single-pipe junction has only one side. Positive flow leaves no begin pipe, and
            ' reversed flow makes the lone pipe the begin pipe and clears the end pipe. A zero
            ' index selects the junction-state branch further down.
            If (PipeObj(PipeIndexEnd).OutputFlowPipe > 0.0#) Then
                PipeIndexBegin = 0
                PipeEndBegin = 0
            Else
                PipeIndexBegin = JctObj(JctIndex).PipeIndex(1)
                PipeEndBegin = PIPEENDOUTLET
                PipeIndexEnd = 0
                PipeEndEnd = 0
            End If
        End If
        If (PipeIndexEnd > 0) Then
            ' When flow is choked at the junction, the function returns with its result still at
            ' the default of zero and CvIsEstimated True.
            If (IsFlowChokedAtJct(JctIndex, PipeIndexEnd, PipeObj(PipeIndexEnd).OutputFlowPipe, PipeObj(PipeIndexEnd).OutputTemperatureStag(PipeEndEnd), PipeObj(PipeIndexEnd).OutputPressureStag(PipeEndEnd), PipeObj(PipeIndexEnd).Area(diaChangeEnum.diaSolverReduced), PipeObj(PipeIndexEnd).OutputGamma(PipeEndEnd), PipeObj(PipeIndexEnd).OutputZ(PipeEndEnd), PipeObj(PipeIndexEnd).OutputRg(PipeEndEnd), PipeObj(PipeIndexEnd).OutputMachNumber(PipeEndEnd))) Then
                Exit Function
            End If
        End If
        If PipeIndexEnd > 0 Then
            ' The pipe flow is scaled by 3600, a per-second to per-hour conversion. Both branches
            ' set FlowRateGPM from the pipe feeding the junction.
            FlowRateGPM = PipeObj(PipeIndexEnd).OutputFlowPipe * 3600.0#        ' flow rate in m^3 / hr
            ' calculate Pstagin (the end stag. press. of the valve leg
            PStagIn = PStatic(PipeIndexEnd, PipeObj(PipeIndexEnd).OutputPressureStag(PipeEndEnd), PipeObj(PipeIndexEnd).OutputMachNumber(PipeEndEnd), PipeObj(PipeIndexEnd).OutputGamma(PipeEndEnd), PipeObj(PipeIndexEnd).OutputRg(PipeEndEnd), PipeObj(PipeIndexEnd).OutputTemperatureStag(PipeEndEnd), PipeObj(PipeIndexEnd).OutputTemperatureStatic(PipeEndEnd), -1.0F)
            ' calculate Pstagout (the end static. pressure after pipe PipeIndexEnd
            PStagOut = PStatic(PipeIndexEnd, PipeObj(PipeIndexEnd).OutputPressureStag(PipeEndEnd), 1.0#, PipeObj(PipeIndexEnd).OutputGamma(PipeEndEnd), PipeObj(PipeIndexEnd).OutputRg(PipeEndEnd), PipeObj(PipeIndexEnd).OutputTemperatureStag(PipeEndEnd), PipeObj(PipeIndexEnd).OutputTemperatureStatic(PipeEndEnd), -1.0F)
            ' Z is the gas's specific heat ratio divided by 1.4, so it equals 1 for a gas whose
            ' gamma is 1.4. It scales Xt and the choking limit below.
            Z = PipeObj(PipeIndexEnd).OutputGamma(PipeEndEnd) / 1.4
            ' The density is taken at the upstream pipe's junction end and enters the square root
            ' of both Cv formulas.
            RhoOut = DensityFromPT(PipeIndexEnd, PipeEndEnd)
        Else
            ' align the junction pressures and corresponding downstream temperature for use in this procedure
            With JctObj(JctIndex)
                ' With no upstream pipe, the junction's own stagnation pressure and temperature
                ' stand in for the inlet state. The begin pipe supplies flow, gamma and Z.
                FlowRateGPM = PipeObj(PipeIndexBegin).OutputFlowPipe * 3600.0#       ' flow rate in m^3 / hr
                PStagIn = .OutputPressureStag
                ' change pressure at PipeIndexBegin to 1.0 and calculate resulting Tstatic to find density at PipeIndexBegin
                PStagOut = PStatic(PipeIndexBegin, JctObj(JctIndex).OutputPressureStag, 1.0#, PipeObj(PipeIndexBegin).OutputGamma(PipeEndBegin), PipeObj(PipeIndexBegin).OutputRg(PipeEndBegin), PipeObj(PipeIndexBegin).OutputTemperatureStag(PipeEndBegin), PipeObj(PipeIndexBegin).OutputTemperatureStatic(PipeEndBegin), -1.0F)
                Z = PipeObj(PipeIndexBegin).OutputGamma(PipeEndBegin) / 1.4
                RhoOut = rho(PipeIndexBegin, PStagIn, .OutputTemperatureStag, .OutputRg, PipeObj(PipeIndexBegin).OutputZ(PipeEndBegin))
                ' A steam-property failure in rho ends the estimate, with the result left at zero.
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                    Exit Function
                End If
            End With
        End If
        ' use valve type to determine the treatment
        ' at this point, we don't know the type of valve, so we use the aero. approximations
        If (PipeIndexBegin > 0) Then
            ' PStagBegin is the static pressure on the downstream side. Without a downstream pipe
            ' it falls back to the junction stagnation pressure.
            PStagBegin = PStatic(PipeIndexBegin, PipeObj(PipeIndexBegin).OutputPressureStag(PipeEndBegin), PipeObj(PipeIndexBegin).OutputMachNumber(PipeEndBegin), PipeObj(PipeIndexBegin).OutputGamma(PipeEndBegin), PipeObj(PipeIndexBegin).OutputRg(PipeEndBegin), PipeObj(PipeIndexBegin).OutputTemperatureStag(PipeEndBegin), PipeObj(PipeIndexBegin).OutputTemperatureStatic(PipeEndBegin), -1.0F)
        Else
            PStagBegin = JctObj(JctIndex).OutputPressureStag
        End If

        ' DelPtoPinArrow is the relative pressure drop across the valve. For example, PStagIn
        ' 200000 and PStagBegin 150000 give 0.25. The absolute value keeps the ratio positive
        ' whichever side is higher.
        DelPtoPinArrow = Math.Abs((PStagIn - PStagBegin) / PStagIn)
        SG = 63.3

        If (Xt1 > 0.0#) Then
            Xt = Xt1
        Else
            ' PStagOut was evaluated at Mach 1, so Xt is the relative drop to sonic conditions
            ' divided by Z. For example, PStagIn 200000, PStagOut 105000 and Z 1 give Xt 0.475.
            Xt = (PStagIn - PStagOut) / PStagIn / Z
        End If
        ' This is the expansion correction. With x 0.25, Z 1 and Xt 0.475, it is 1 - 0.25/1.425 =
        ' 0.825. It is computed before the zero-drop exit, but only the subcritical branch uses
        ' it.
        KpressCorrTotal = 1.0# - DelPtoPinArrow / (3.0 * Z * Xt)
        ' Since DelPtoPinArrow is an absolute value, this catches only an exactly zero drop, and
        ' zero is returned instead of dividing by zero below.
        If (DelPtoPinArrow <= 0.0#) Then
            Cv_From_K_Arrow = 0.0#
            CvIsEstimated = True
            Exit Function
        End If
        'NOTE: FOR A "VOLUMETRIC" CALCULATION (CV), do NOT use gN6, gN7
        If DelPtoPinArrow <= Z * Xt Then
            ' A drop up to Z*Xt uses the actual drop with the expansion correction. Above it, the
            ' drop is capped at Z*Xt and the fixed factor 0.667 replaces the correction. For
            ' example, x 0.25 against a limit of 0.475 takes this branch, while x 0.6 would take
            ' the capped one.
            Cv_From_K_Arrow = FlowRateGPM / (SG * KpressCorrTotal * Math.Sqrt(DelPtoPinArrow * PStagIn * RhoOut))
        Else
            '*** NOTE: Unsure of SG at standard conditions (SG measured at standard conditions is set to 63.3 in Arrow manual)
            Cv_From_K_Arrow = FlowRateGPM / (0.667 * SG * Math.Sqrt(Z * Xt * PStagIn * RhoOut))
        End If
        Exit Function
' Any runtime error in the calculation gives a zero Cv flagged as estimated rather than raising to
' the caller.
ErrHandler:
        Cv_From_K_Arrow = 0.0#
        CvIsEstimated = True
        Exit Function
    End Function
    ''' <summary>
    ''' Sums mass flow times stagnation enthalpy rise over every pipe from 1 to MaxPipeIndex,
    ''' converts the total to the preferred unit in slot 25, and appends one labelled line to the
    ''' general output list.
    ''' </summary>
    Public Sub DispGenHeatTransfer()
        Dim UnitLabel As String
        Dim PIndex As Integer
        Dim Pobj As CPipe
        Dim TotalHeatTransfer As Single
        UnitLabel = ParameterData.PreferredUnits(25)
        TotalHeatTransfer = 0.0#
        For PIndex = 1 To MaxPipeIndex
            Pobj = PipeObj(PIndex)
            ' For reversed flow both the flow and the outlet-minus-inlet enthalpy change flip
            ' sign. The product therefore still counts heat added along the actual flow direction.
            TotalHeatTransfer = TotalHeatTransfer + Pobj.OutputFlowPipe * (Pobj.OutputEnthalpyStag(PIPEENDOUTLET) - Pobj.OutputEnthalpyStag(PIPEENDINLET)) ' kg/s * J/kg
        Next PIndex
        ' The converted total goes to the list through FormattedNumber, with the unit label
        ' trimmed.
        TotalHeatTransfer = UNITS.Convert_From_Btu_p_s(UnitLabel) * TotalHeatTransfer ' J/s to BTU/s

        FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Heat Transferred Into System", "", "", "", "") & "= " & CommonNumbers.FormattedNumber(TotalHeatTransfer, TotalHeatTransfer, TotalHeatTransfer, OutputData.Digits) & " " & Trim(UnitLabel))

    End Sub
    ''' <summary>
    ''' Prints a warning for each stored local iteration whose residual exceeds its tolerance times
    ''' an allowed factor, and raises the form's warning level to 3 when any is printed.
    ''' </summary>
    Public Sub DispGenLocalIter()
        Dim I As Integer
        Dim ToleranceAllowed As Single
        ' Errors are skipped only when running as an executable with error trapping on.
        If EXE_Mode And ErrorTrap Then
            On Error Resume Next
        End If
        If NumLocalIterationStored = 0 Then Exit Sub
        ' The allowed factor is floored at 1. A setting of 0.5 gives 1, and 10 gives 10. A
        ' residual of 0.003 against a tolerance of 0.001 then warns at factor 1 but not at factor
        ' 10.
        If SolutionData.ToleranceOnLocalIteration < 1.0# Then
            ToleranceAllowed = 1.0#
        Else
            ToleranceAllowed = SolutionData.ToleranceOnLocalIteration
        End If

        With FORMOutput.LST_GeneralWarnings
            For I = 1 To NumLocalIterationStored
                ' A stored tolerance below the special flag with code 0 warns regardless of its
                ' residual.
                If (LocalIterationTolerance(I) < COMMON.GetSpecialOutputFlags(0, True)) Or (Math.Abs(LocalIterationValue(I)) > Math.Abs(LocalIterationTolerance(I)) * ToleranceAllowed) Then
                    FORMOutput.WarningLevel = 3
                    .Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LocalIterationMsg(I))
                End If
            Next I
        End With

    End Sub
    ''' <summary>
    ''' Reports the stagnation pressure difference between two single-pipe boundary junctions, less
    ''' the pressure rise credited to compressors and flow pumps along the way, in the preferred
    ''' unit in slot 11.
    ''' </summary>
    Private Sub DispGenSysDP()
        Dim J As Integer
        Dim SysdP As Single
        Dim dpc_Leg As Single
        Dim dp_Fitting1 As Single
        Dim dp_Fitting2 As Single
        Dim Jct As Integer
        Dim CompJct1 As Integer
        Dim CompJct2 As Integer
        Dim Qmass As Double
        Dim NewdP As Single

        dpc_Leg = 0.0#
        For J = 1 To MaxJctIndex
            ' Junctions are visited in row order. If several single-pipe junctions share a
            ' net-flow sign, the last one visited is kept as CompJct1 or CompJct2.
            Jct = JctIndexFromRow(J)
            If JctObj(Jct).PipeIndex(2) = 0 Then
                If (NetFlowIntoJunction(Jct, 1) > 0.0#) Then
                    CompJct1 = Jct
                ElseIf (NetFlowIntoJunction(Jct, 1) < 0.0#) Then
                    CompJct2 = Jct
                End If
            End If
            If (JctObj(Jct).JctType = 17) And Not JctIsFlowPump(Jct) Then
                Qmass = PipeObj(JctObj(Jct).PipeIndex(1)).OutputFlowPipe   'MASS FLOW RATE
                ' Compressor junctions (type 17) that are not flow pumps add their pressure
                ' change, signed by the direction of the mass flow through their first pipe.
                dpc_Leg += CompressorDP(Jct, Qmass, False, -1.0#, False, False, -1.0#) * CommonNumbers.Sign(Qmass, True)
            ElseIf JctIsFlowPump(Jct) Then
                ' Flow-pump junctions subtract their DP_Jct value from the running machine total.
                dpc_Leg = dpc_Leg - DP_Jct(Jct)
            End If
        Next J

        ' Both boundary junctions must have been found, otherwise no line is printed.
        If (CompJct2 = 0 Or CompJct1 = 0) Then Exit Sub
        If (CompJct1 > 0 And CompJct2 > 0) Then     ' NOT NULL AND NOT THE PSOURCE & PSINK
            ' Slope & offset correction, This way insures that the special condition Pout same as Pin is satisfied.
            NewdP = JctObj(CompJct2).OutputPressureStag - JctObj(CompJct1).OutputPressureStag + dp_Fitting2 - dp_Fitting1 ' in pa
            NewdP = UNITS.ConvertPressure(NewdP, CC_PA, ParameterData.PreferredUnits(11), -1.0#)
            ' The machine total is converted separately and removed from the boundary difference.
            ' For example, boundary difference 200 and machine total 250 in the same unit give
            ' -50.
            SysdP = NewdP - UNITS.ConvertPressure(dpc_Leg, CC_PA, ParameterData.PreferredUnits(11), -1.0#)
            FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Overall Delta Pressure", "", "", "", "") & " = " & CommonNumbers.FormattedNumber(SysdP, Math.Abs(SysdP), Math.Abs(SysdP), OutputData.Digits) & " " & Trim(ParameterData.PreferredUnits(11)))
        End If

    End Sub
    ''' <summary>
    ''' Adjusts EndJct's stagnation pressure until the pressure LegCalcKnownMdot returns for mass
    ''' flow mdot1 matches StartJct's pressure. The adjustment brackets the root between a guess
    ''' that was too high and one that was too low. It then sets the choke status of the leg and its
    ''' pipes and returns through StartPipe the pipe to resume from, or 0.
    ''' </summary>
    Private Sub FindUpPressure_KnownMdot(ByVal mdot1 As Double, ByRef Leg As Integer, ByRef StartPipe As Integer)
        Dim I, StartJct, EndJct As Integer
        Dim Temp1 As Double
        Dim NewPress As Double
        Dim UpPress As Double
        Dim DwnPress As Double
        Dim ChokedDwnPress As Double
        Dim UpPressSubsonic, DwnPressSubsonic, UpPressSonic, DwnPressSonic As Double
        Dim j As Long
        Dim Check1 As Long
        Dim Delta As Double
        Dim Done As Integer
        Dim SaveNumLocalIteration As Integer
        Dim Xf As Boolean
        Dim SaveJctLast As Double
        Dim k As Double
        Dim Tolerance As Double
        Dim lastPipe As Integer
        Dim PI1, PI2 As Integer

        Dim Fudge As Double = 1.000001
        ' The sign of mdot1 picks which leg end is held fixed. A nonzero StartPipe replaces the
        ' other leg end with that pipe's downstream junction for its flow direction.
        If mdot1 >= 0.0# Then
            StartJct = SolverLegObj(Leg).LastJctIndex
            If StartPipe = 0 Then
                EndJct = SolverLegObj(Leg).FirstJctIndex
            Else
                With PipeObj(StartPipe)
                    If (.OutputFlowPipe >= 0.0#) Then
                        EndJct = .JctIndexAtPipeEnd(PIPEENDOUTLET)
                    Else
                        EndJct = .JctIndexAtPipeEnd(PIPEENDINLET)
                    End If
                End With
            End If
        Else
            StartJct = SolverLegObj(Leg).FirstJctIndex
            If StartPipe = 0 Then
                EndJct = SolverLegObj(Leg).LastJctIndex
            Else
                With PipeObj(StartPipe)
                    If (.OutputFlowPipe >= 0.0#) Then
                        EndJct = .JctIndexAtPipeEnd(PIPEENDOUTLET)
                    Else
                        EndJct = .JctIndexAtPipeEnd(PIPEENDINLET)
                    End If
                End With
            End If
        End If
        ' A leg whose two ends coincide has nothing to iterate, so the restart pipe is cleared.
        If (StartJct = EndJct) Then
            StartPipe = 0
            Exit Sub
        End If
        j = 0
        ' The convergence tolerance is 1e-5 on relative pressure change, tightened to RelPressure
        ' when the solution uses that pressure type and it is smaller.
        Tolerance = 0.00001
        I = -1
        If SolutionData.PressureType Then
            If (SolutionData.RelPressure < Tolerance) Then
                Tolerance = SolutionData.RelPressure
            End If
        End If
        UpPressSubsonic = 0.0#
        DwnPressSubsonic = 0.0#
        DwnPressSonic = 0.0#
        UpPressSonic = 0.0#
        ' EndJct's starting pressure is saved so it can be restored after a partial-leg pass.
        SaveJctLast = JctObj(EndJct).OutputPressureStag

        DwnPress = JctObj(StartJct).OutputPressureStag
        SaveNumLocalIteration = NumLocalIterationStored
        Done = 0
        ' The first guess is raised to just above the fixed end's pressure less the leg's added
        ' pressure. For example, 100000 and 5000 give 95000 times 1.000001.
        If (JctObj(EndJct).OutputPressureStag <= DwnPress - SolverLegObj(Leg).dPAddLeg) Then
            JctObj(EndJct).OutputPressureStag = Fudge * (DwnPress - SolverLegObj(Leg).dPAddLeg)
        End If
        Do Until Done = -1 Or j > SolutionData.Max_Local_Iterations
            j = j + 1
            lastPipe = StartPipe
            LegCalcKnownMdot(Leg, mdot1, UpPress, Xf, lastPipe, 0.99, True)
            If (SolverError <> SolverErrorEnum.NO_ERRORS) Then Exit Sub
            ' The last pipe reported by a choked pass is kept as a candidate restart point.
            If Not (lastPipe = 0) And Xf Then
                PI2 = lastPipe
            End If
            ' A choked pass that still overshoots records the highest such guess. The next guess
            ' is the midpoint with the best overshooting subsonic guess, or 20% above the choked
            ' guess when none exists yet.
            If Xf And (UpPress > DwnPress) Then
                If (ChokedDwnPress = 0.0#) Then
                    ChokedDwnPress = JctObj(EndJct).OutputPressureStag
                Else
                    If (JctObj(EndJct).OutputPressureStag > ChokedDwnPress) Then
                        ChokedDwnPress = JctObj(EndJct).OutputPressureStag
                    End If
                End If
                If (DwnPressSubsonic > 0.0#) Then
                    JctObj(EndJct).OutputPressureStag = 0.5 * ChokedDwnPress + 0.5 * DwnPressSubsonic
                Else
                    JctObj(EndJct).OutputPressureStag = 1.2 * ChokedDwnPress
                End If
            Else
                Temp1 = JctObj(EndJct).OutputPressureStag
                ' DwnPressSubsonic holds the lowest guess that overshoots and UpPressSonic the
                ' highest that undershoots. Once both exist, quadratic interpolation through the
                ' stored points sets the next guess, and the bracket is tightened with the current
                ' pass.
                If (DwnPressSubsonic > 0.0# And UpPressSonic > 0.0#) Then
                    NewPress = CommonNumbers.Interpolate_Quadratic(DwnPress, DwnPressSonic, UpPress, UpPressSubsonic, UpPressSonic, JctObj(EndJct).OutputPressureStag, DwnPressSubsonic)
                    If (UpPress > DwnPress) And (JctObj(EndJct).OutputPressureStag < DwnPressSubsonic) Then
                        DwnPressSubsonic = JctObj(EndJct).OutputPressureStag
                        UpPressSubsonic = UpPress
                    ElseIf (UpPress < DwnPress) And (JctObj(EndJct).OutputPressureStag > UpPressSonic) Then
                        UpPressSonic = JctObj(EndJct).OutputPressureStag
                        DwnPressSonic = UpPress
                    End If
                    JctObj(EndJct).OutputPressureStag = NewPress
                Else
                    If (UpPress > DwnPress) And (DwnPressSubsonic = 0.0#) Then
                        DwnPressSubsonic = JctObj(EndJct).OutputPressureStag
                        UpPressSubsonic = UpPress
                    ElseIf (UpPress > DwnPress) And (JctObj(EndJct).OutputPressureStag < DwnPressSubsonic) Then
                        DwnPressSubsonic = JctObj(EndJct).OutputPressureStag
                        UpPressSubsonic = UpPress
                    ElseIf (UpPress < DwnPress) And (JctObj(EndJct).OutputPressureStag > UpPressSonic) Then
                        UpPressSonic = JctObj(EndJct).OutputPressureStag
                        DwnPressSonic = UpPress
                    End If
                    If ((ChokedDwnPress > 0.0#) And (UpPress > JctObj(StartJct).OutputPressureStag) And (UpPressSonic = 0.0#)) Then
                        JctObj(EndJct).OutputPressureStag = 0.5 * ChokedDwnPress + 0.5 * DwnPressSubsonic
                    ElseIf (UpPress > 0.0#) Then
                        ' Without a bracket, the guess shifts by the mismatch. A guess of 150000
                        ' with UpPress 105000 against 100000 becomes 145000. The next line limits
                        ' any single drop to 10% of the previous guess.
                        JctObj(EndJct).OutputPressureStag = JctObj(EndJct).OutputPressureStag - UpPress + JctObj(StartJct).OutputPressureStag
                        If (JctObj(EndJct).OutputPressureStag < 0.9 * Temp1) Then JctObj(EndJct).OutputPressureStag = 0.9 * Temp1
                    Else
                        ' A nonpositive UpPress gives no usable mismatch, so the guess is raised
                        ' by 20% instead.
                        JctObj(EndJct).OutputPressureStag = 1.2 * JctObj(EndJct).OutputPressureStag
                    End If
                    ' A guess outside an existing bracket is replaced by the bracket midpoint.
                    ' Without a bracket, the guess is kept above the fixed end's pressure less the
                    ' leg's added pressure, the same floor as before the loop.
                    If (UpPressSonic > 0.0#) And (DwnPressSubsonic > 0.0#) Then
                        If (JctObj(EndJct).OutputPressureStag > DwnPressSubsonic) Or (JctObj(EndJct).OutputPressureStag < UpPressSonic) Then
                            JctObj(EndJct).OutputPressureStag = 0.5 * (DwnPressSubsonic + UpPressSonic)
                        End If
                    Else
                        If (JctObj(EndJct).OutputPressureStag <= JctObj(StartJct).OutputPressureStag - SolverLegObj(Leg).dPAddLeg) Then
                            JctObj(EndJct).OutputPressureStag = Fudge * (JctObj(StartJct).OutputPressureStag - SolverLegObj(Leg).dPAddLeg)
                        End If
                    End If
                End If
                ' Delta is the relative change of the guess in this pass and serves as the
                ' convergence measure.
                Delta = Math.Abs((Temp1 - JctObj(EndJct).OutputPressureStag) / JctObj(EndJct).OutputPressureStag)
                ' Near convergence, DetectLocalIteration may record the iteration or ask for the
                ' loop to end. A SolverError of -5 or lower abandons the search.
                If ((Delta < Tolerance * 100.0#) And (AutoDetectLocal = True)) Then
                    DetectLocalIteration(-PI1, "Stagnation Pressure", 319, Delta, Tolerance, I, k)
                    If SolverError <= -5 Then Exit Sub
                    If (I = -2) Then Exit Do
                End If
                If Delta < Tolerance Then
                    Done = -1
                Else
                    ' An unconverged pass discards local-iteration records added since entry by
                    ' cutting the arrays back to the entry count, or erasing them when it was
                    ' zero.
                    NumLocalIterationStored = SaveNumLocalIteration
                    If (NumLocalIterationStored > 0) Then
                        ReDim Preserve LocalIterationMsg(NumLocalIterationStored)
                        ReDim Preserve LocalIterationObj(NumLocalIterationStored)
                        ReDim Preserve LocalIterationCode(NumLocalIterationStored)
                        ReDim Preserve LocalIterationValue(NumLocalIterationStored)
                        ReDim Preserve LocalIterationTolerance(NumLocalIterationStored)
                    Else
                        Erase LocalIterationMsg
                        Erase LocalIterationObj
                        Erase LocalIterationCode
                        Erase LocalIterationValue
                        Erase LocalIterationTolerance
                    End If
                End If
            End If
            ' Cancellation is polled on the first pass and then every sixth pass, for example at
            ' passes 1, 7 and 13.
            If j > Check1 + 5 Or j = 1 Then
                Check1 = j
                If CancelSolver() = True Then Exit Sub
            End If
        Loop
        With SolverLegObj(Leg)
            ' A choked final pass whose two pressures are nearly equal counts as choked, and 1.0
            ' serves as a nonzero marker.
            If (ChokedDwnPress = 0.0#) And CommonNumbers.NearRealNumbers(UpPress, DwnPress, 0.999) And Xf Then
                ChokedDwnPress = 1.0#
            End If
            If ChokedDwnPress = 0.0# Then
                .ChokeStatus = ChokeParams.UNCHOKED
            ElseIf Xf Then
                .ChokeStatus = ChokeParams.CHOKED_REGULAR
            ElseIf UpPressSonic > 0.0# Then
                .ChokeStatus = ChokeParams.UNCHOKED
            Else
                .ChokeStatus = ChokeParams.CHOKED_REGULAR '          ELSE CHOKED BY EXTERNAL CHOKED DP COMING IN
            End If
        End With
        ' A pass that started mid-leg restores EndJct's pressure, so only the full-leg pass leaves
        ' its result.
        If (StartPipe <> 0) Then JctObj(EndJct).OutputPressureStag = SaveJctLast

        ' When choking is confirmed at a known pipe, the next call resumes from that pipe through
        ' the ByRef StartPipe, unless it is the leg's end pipe for the flow direction. Otherwise
        ' the leg status follows whether any of its pipes are choked.
        If (PI2 > 0) And (SolverLegObj(Leg).ChokeStatus >= 2) Then
            SetPipesChokeStatus(Leg, PI2, 0)
            If (mdot1 > 0.0#) Then
                PI1 = SolverLegObj(Leg).LastPipeIndex(False)
            Else
                PI1 = SolverLegObj(Leg).PipeIndex(1)
            End If
            If (PI2 <> PI1) Then
                StartPipe = PI2
            Else
                StartPipe = 0
            End If
        Else
            SetPipesChokeStatus(Leg, StartPipe, 0)
            With SolverLegObj(Leg)
                If (.ChokedPipesInLegLeg) Then
                    .ChokeStatus = ChokeParams.CHOKED_REGULAR
                Else
                    .ChokeStatus = ChokeParams.UNCHOKED
                End If
            End With
            StartPipe = 0
        End If
        ' Reaching the iteration limit records a local-iteration message for EndJct with the last
        ' Delta.
        If j > SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(EndJct, "Stagnation Pressure", 219, Delta, Tolerance)
        End If
    End Sub
    ''' <summary>
    ''' Returns the enthalpy change at a junction by adding DH_Out for connected pipes with a
    ''' positive signed index and DH_In for those with a negative one. Junction types 7 and 16, and
    ''' types 1 or 2 with other pipe counts, return the special flag with code 3.
    ''' </summary>
    Public Function DH_Jct(ByRef JctIndex As Integer) As Single
        Dim DH As Single
        Dim JTypeCode As Integer
        Dim PIndex, PIX1 As Integer

        JTypeCode = JctObj(JctIndex).JctType
        ' For the general types, pipe 1 is checked before pipe 2 for each sign, so at most one
        ' outgoing and one incoming contribution are added. When both pipes have the same sign,
        ' only pipe 1's is counted.
        If (JTypeCode <> 2) And (JTypeCode <> 1) And (JTypeCode <> 7) And (JTypeCode <> 16) Then
            If (JctObj(JctIndex).PipeIndexSigned(1) > 0) Then
                PIX1 = JctObj(JctIndex).PipeIndex(1)
                DH = DH_Out(PIX1)
            ElseIf (JctObj(JctIndex).PipeIndexSigned(2) > 0) Then 'CONTRIBUTION OF THE OTHER PIPE
                PIX1 = JctObj(JctIndex).PipeIndex(2)
                DH = DH_Out(PIX1)
            End If
            If (JctObj(JctIndex).PipeIndexSigned(1) < 0) Then
                PIndex = JctObj(JctIndex).PipeIndex(1)
                DH += DH_In(PIndex)
            ElseIf (JctObj(JctIndex).PipeIndexSigned(2) < 0) Then 'CONTRIBUTION OF THE OTHER PIPE
                PIndex = JctObj(JctIndex).PipeIndex(2)
                DH += DH_In(PIndex)
            End If
        ElseIf (JTypeCode = 1) And (JctObj(JctIndex).NumberOfPipes = 2) Then
            If (JctObj(JctIndex).PipeIndexSigned(1) > 0) Then
                PIndex = JctObj(JctIndex).PipeIndex(1)
                DH = DH_Out(PIndex)
            ElseIf (JctObj(JctIndex).PipeIndexSigned(1) < 0) Then 'CONTRIBUTION OF THE OTHER PIPE
                PIndex = JctObj(JctIndex).PipeIndex(1)
                DH = DH_In(PIndex)
            End If
            If (JctObj(JctIndex).PipeIndexSigned(2) > 0) Then
                PIndex = JctObj(JctIndex).PipeIndex(2)
                DH = DH + DH_Out(PIndex)
            ElseIf (JctObj(JctIndex).PipeIndexSigned(2) < 0) Then 'CONTRIBUTION OF THE OTHER PIPE
                PIndex = JctObj(JctIndex).PipeIndex(2)
                DH = DH + DH_In(PIndex)
            End If
        ElseIf (JTypeCode = 2) And (JctObj(JctIndex).NumberOfPipes = 1) Then
            If (JctObj(JctIndex).PipeIndexSigned(1) > 0) Then
                PIndex = JctObj(JctIndex).PipeIndex(1)
                DH = DH_Out(PIndex)
            ElseIf (JctObj(JctIndex).PipeIndexSigned(1) < 0) Then 'CONTRIBUTION OF THE OTHER PIPE
                PIndex = JctObj(JctIndex).PipeIndex(1)
                DH = DH_In(PIndex)
            End If
        Else
            DH_Jct = COMMON.GetSpecialOutputFlags(3, False)
            Exit Function
        End If
        DH_Jct = DH
    End Function
End Module
