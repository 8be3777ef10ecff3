' Computes solver quantities from the shared module state (SystemData, PipeObj, JctObj,
' SolverError): ambient pressure at an elevation, pipe end junctions, pump suction pressure and
' runout flow, valve status codes, and internal convection coefficients for pipes. The heat
' transfer path runs through hc_internal, which gets fluid properties at a corrected temperature
' and passes them to one of two correlations. When the pipe has an outside convection coefficient,
' it repeats the property call and the correlation until the coefficient settles. With Option
' Compare Text, string comparisons in this file ignore case.
Option Compare Text

Imports EGISClassLibrary
Imports MatLibArrow6D
Partial Module SolveMod

    ''' <summary>
    ''' Returns 0 when IsAChempakFluidUsed reports no such fluid, so callers can loop over the
    ''' result without checking the fluid source first.
    ''' </summary>
    Public Function GetNumberOfPureChempakFluids() As Integer
        If IsAChempakFluidUsed(SystemData) = True Then
            Return NumberOfPureFluids
        Else
            Return 0
        End If
    End Function

    Private Function SubmergenceMin(ByRef MassFlowRate As Single, ByRef Density As Single, ByRef PipeID As Single) As Single
        'reference #G-32
    End Function
    ''' <summary>
    ''' With constant ambient pressure and UseOutputFromScenario = 0, this returns PAmbientPSIA
    ''' before any elevation lookup. Otherwise the elevation comes from the chosen end of the pipe
    ''' (0 when PipeIndex is not positive) or from ElevationFT.
    ''' </summary>
    Public Function GetPAmbientAt(ByVal RefLocation As PressureAmbientLocationEnum, ByVal PipeIndex As Integer, ByVal UpOrDown As Integer, ByVal ElevationFT As Single, Optional ByVal UseOutputFromScenario As Integer = 0) As Single
        Dim Elev As Single, PAmbientAt As Single
        If SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure AndAlso UseOutputFromScenario = 0 Then
            Return SystemData.PAmbientPSIA
        End If
        Select Case RefLocation
            Case PressureAmbientLocationEnum.UsePipeIndex
                If PipeIndex > 0 Then
                    Elev = PipeObj(PipeIndex).PipeElevationFeet(UpOrDown)
                Else
                    Elev = 0
                End If
            Case PressureAmbientLocationEnum.UseElevation
                Elev = ElevationFT
        End Select
        Select Case SystemData.AmbientPressureVariation
            Case AmbientPressureVariationEnum.ConstantPressure

            Case AmbientPressureVariationEnum.SubZeroDensity
                If Elev >= 0 Then
                    If UseOutputFromScenario = 0 Then PAmbientAt = SystemData.PAmbientPSIA
                Else
                    If UseOutputFromScenario = 0 Then
                        ' Below zero elevation, a hydrostatic head is added: -Elev times the
                        ' sub-zero density times 32.17404 (ft/s2) times pCon. For example, Elev =
                        ' -10 adds 10·ρ·32.17404·pCon to PAmbientPSIA.
                        PAmbientAt = -Elev * SystemData.AmbientPressSubZeroDenity_Lbm_p_ft3 * 32.17404 * pCon
                        PAmbientAt = PAmbientAt + SystemData.PAmbientPSIA
                    End If
                End If
            Case AmbientPressureVariationEnum.UseTable
                With SystemData.AmbientPressureTable
                    PAmbientAt = .GetInterpolatedValueSolverUnits(Elev)
                End With
        End Select
        Return PAmbientAt
    End Function
    ''' <summary>
    ''' A positive UpstreamJctIndex is returned as is. Otherwise the two indices are swapped, so
    ''' DownJct receives the non-positive upstream index.
    ''' </summary>
    Public Sub GetPipeUpDownJcts(ByRef PipeIndex As Integer, ByRef UpJct As Integer, ByRef DownJct As Integer)
        With PipeObj(PipeIndex)
            If .UpstreamJctIndex > 0 Then
                UpJct = .UpstreamJctIndex
                DownJct = .DownstreamJctIndex
            Else
                UpJct = .DownstreamJctIndex
                DownJct = .UpstreamJctIndex
            End If
        End With
    End Sub
    ''' <summary>
    ''' Converts a Rankine input to the unit coded by TempType (1 C, 2 F, 3 K, 4 R). For example,
    ''' 491.67 R gives 32 F, 0 C and 273.15 K. Any other code returns 0.
    ''' </summary>
    Public Function GetTemperatureForProperty(ByVal Temperature As Single, ByRef TempType As Integer) As Single
        Select Case TempType
            Case 4 'R
                GetTemperatureForProperty = Temperature
            Case 2 'F
                GetTemperatureForProperty = Temperature - 459.67
            Case 1 'C
                GetTemperatureForProperty = (Temperature / 1.8 - 273.15)
            Case 3 'K
                GetTemperatureForProperty = CSng(Temperature / 1.8)
        End Select
    End Function

    ''' <summary>
    ''' Reads the pressures at the INCHARACTER end of the pipe downstream of the pump junction. The
    ''' junction's stagnation output is overwritten even when the static value is requested.
    ''' </summary>
    Public Function GetPumpSuctionPressure(ByRef jct As Integer, Optional ByRef ReturnStaticPressure As Boolean = False) As Single
        Dim pipe As Integer
        pipe = JctObj(jct).PipeIndex(PipeConnectEnum.Downstream)
        JctObj(jct).OutputPressureStag = PipeObj(pipe).OutputPressureStag(INCHARS.INCHARACTER)
        If ReturnStaticPressure = True Then
            Return PipeObj(pipe).OutputPressureStatic(INCHARS.INCHARACTER)
        Else
            Return JctObj(jct).OutputPressureStag
        End If
    End Function

    ''' <summary>
    ''' The default SpeedDecimal of -1001 is a sentinel: any value below -1000 makes the speed come
    ''' from GetPumpSpeed. If the configuration has no runout units, the result stays at 1.0E+30.
    ''' </summary>
    Public Function GetRunoutFlow(ByRef JctIndex As Integer, Optional ByRef SpeedDecimal As Single = -1000 * 1.001) As Single
        '30 nov 2017 #G-5
        GetRunoutFlow = 1.0E+30
        Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(PipeConnectEnum.Downstream)
        Dim Speed As Single
        Dim Flow As Single
        Dim jctPump As CJctPump = JctObj(JctIndex).JPump
        Dim CurrentConfiguration As CPumpConfiguration
        If SpeedDecimal < -1000 Then
            Speed = GetPumpSpeed(JctIndex)
        Else
            Speed = SpeedDecimal
        End If
        CurrentConfiguration = jctPump.PumpConfig(jctPump.CurrentConfig)
        If CommonStrings.UnitsExist(CurrentConfiguration.RunoutFlowUnits) Then
            ' Runout flow scales linearly with speed. A volumetric entry is turned into mass flow
            ' through the static density at the INCHARACTER end of the downstream pipe.
            If CurrentConfiguration.RunoutFlowType = 0 Then
                'Volumetric flow
                Flow = Speed * CurrentConfiguration.RunoutFlow * PipeObj(PipeIndex).OutputRhoStatic(INCHARS.INCHARACTER) * Convert_To_CFS(CurrentConfiguration.RunoutFlowUnits)
            Else
                'Mass Flow
                Flow = Speed * CurrentConfiguration.RunoutFlow * Convert_To_lbm_s(CurrentConfiguration.RunoutFlowUnits)
            End If
            GetRunoutFlow = Flow
        End If
    End Function

    ''' <summary>
    ''' Returns 0 for an empty tag. Otherwise it searches from the second character for J, then P. A
    ''' match gives 4 and no match gives 3. For example, "xJ5" gives 4, while "J5" gives 3 because
    ''' its leading J is skipped.
    ''' </summary>
    Public Function GetStatusFromClosedBy(ByRef ClosedByTag As String) As Integer
        If Len(ClosedByTag) = 0 Then
            Return 0 'normal
        Else
            Dim FoundAt As Integer
            FoundAt = InStr(2, ClosedByTag, "J", CompareMethod.Text)
            If FoundAt = 0 Then FoundAt = InStr(2, ClosedByTag, "P", CompareMethod.Text)
            If FoundAt = 0 Then
                Return 3 'valve closed by script
            Else
                Return 4 'valve closed by timeline
            End If
        End If
    End Function

    ''' <summary>
    ''' The coefficient is the Nusselt number times TCond/diameter, so the result is a film
    ''' coefficient. The factor 3600 in the Prandtl number reconciles the time units of the inputs.
    ''' </summary>
    Private Function hc_correlation_Gnielski(ReynoldsNumber As Single, Visc As Single, SpecHeat As Single, TCond As Single, diameter As Single, FricFactor As Single) As Single
        Dim Nu_lam As Single = -1, Nu_turb As Single = -1, Pr As Single, hc As Single
        Pr = Math.Abs(Visc * SpecHeat / TCond * 3600)
        ' Above ReTransLam, the Gnielski expression is stored in Nu_lam. Below ReTransTurb, the
        ' constant 3.66 form is stored in Nu_turb. A value of -1 marks a branch that was not
        ' computed.
        If ReynoldsNumber > SystemData.ReTransLam Then
            Nu_lam = FricFactor / 8 * (ReynoldsNumber - 1000) * Pr / _
                     (1 + 12.7 * Sqrt(FricFactor / 8) * (Pr ^ (2 / 3) - 1)) * _
                     (TCond / diameter)
        End If
        If ReynoldsNumber < SystemData.ReTransTurb Then Nu_turb = 3.66 * TCond / diameter
        If Nu_turb < 0 Then
            hc = Nu_lam
        ElseIf Nu_lam < 0 Then
            hc = Nu_turb
        Else
            ' When both branches apply, the result is blended on Reynolds number between the two
            ' transition limits.
            hc = Interpolate_Y(ReynoldsNumber, SystemData.ReTransLam, SystemData.ReTransTurb, Nu_turb, Nu_lam)
        End If
        hc_correlation_Gnielski = hc 'Btu/sec-ft2-R
    End Function

    ''' <summary>
    ''' The result is -1 when the first resistance layer is not applied, and the user coefficient
    ''' times the design factor when the conductivity source type is 0. Otherwise it comes from a
    ''' correlation.
    ''' </summary>
    Public Function hc_internal(ByRef Pipe As Integer, mdot1 As Double, T1 As Double, Optional P1 As Double = 0) As Single
        Dim avgT As Double
        Dim hc As Single
        Dim Visc As Double
        Dim cp As Single
        Dim gamma As Double
        Dim ta As Double
        Dim hca As Double
        Dim z As Double
        Dim DatabaseSource As Integer
        Dim TCond As Double
        Dim ReynoldsNumber As Single
        Dim f As Single
        Dim ASonic As Double
        Dim MinTRetrograde As Double = 0
        Dim CorrectedAVT As Double
        Dim ComponentNumber As Integer
        Dim C As Single
        Dim R As Single
        Dim E As Single
        With PipeObj(Pipe)
            If Not .HTResistance(1).Applied Then
                Return -1
            End If
            If .HTResistance(1).ConductivitySourceType = 0 Then
                Return .InternalConvectionCoefUser * .DesignFactorHeatTransfer ' pipe.DesignFactorHeatTransfer applied if conductance entered directly
            End If
            DatabaseSource = SystemData.DatabaseSource ' we need a local flag because we change the database for just this property call.
            ' For this database, the retrograde condensation temperature at P1 becomes a lower
            ' bound on the property temperature.
            If DatabaseSource = DatabaseSourceEnum.ProcessModelPros Then
                AFTSetConcentrations(NumberOfPureFluids, Pipe, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                MinTRetrograde = AFTGetChempakPropertyPT(CalculationTypeEnum.CalculateTempRetrogradeCondensation, P1, 0.0R, -1, ComponentNumber, 0, True, 1)
            End If

            ta = .AmbientTemperatureDegR
            hca = .AmbientConvectionCoef

            ' Properties are first taken at the Avg_D of the fluid and ambient temperatures. That
            ' value is raised to MinTRetrograde if needed and then passed through
            ' TemperatureLimit.
            CorrectedAVT = Avg_D(T1, ta)
            If CorrectedAVT < MinTRetrograde Then
                CorrectedAVT = MinTRetrograde
            End If
            CorrectedAVT = TemperatureLimit(CorrectedAVT)
            mdot1 = Math.Abs(mdot1)
            GetProps_Cp_Gamma_Z_ASonic(Pipe, CorrectedAVT, P1, cp, gamma, z, ASonic, True, mdot1, Visc, TCond, ReynoldsNumber, True, False)
            ' A property error exits early, so the function returns 0 and the design factor is not
            ' applied.
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo exit_function
            Dim Visc_Dllr As Single = CommonNumbers.CSingle(Visc)
            Dim TCond_Dllr As Single = CommonNumbers.CSingle(TCond)
            f = f_factor(Pipe, mdot1, ReynoldsNumber)
            ' A ConvectionCoeff near 0 selects the power-law correlation, and a value near 1
            ' selects Gnielski.
            Select Case NearInteger(.HTResistance(1).ConvectionCoeff)
                Case 0
                    Select Case NusseltCorrelation
                        Case 1 'Dittus
                            C = 0.021
                            R = 0.8
                            E = 0.5
                        Case Else 'Sieder-Tate
                            ' The Prandtl exponent moves linearly from 0.3, with ambient 5°
                            ' colder, to 0.4, with ambient 5° hotter. For example, ta = T1 + 2.5
                            ' gives 0.375.
                            If ta > (T1 + 5) Then
                                E = 0.4
                            ElseIf ta < (T1 - 5) Then
                                E = 0.3
                            Else
                                E = 0.35 + 0.05 * (ta - T1) / 5
                            End If
                            C = 0.023
                            R = 0.8
                    End Select
                    hc = hc_correlation(ReynoldsNumber, Visc_Dllr, cp, TCond_Dllr, .IDFeet(diaChangeEnum.diaSolverReduced), E, R, C)
                Case 1
                    hc = hc_correlation_Gnielski(ReynoldsNumber, Visc_Dllr, cp, TCond_Dllr, .IDFeet(diaChangeEnum.diaSolverReduced), f)
            End Select
            ' C, R and E set above are reused unchanged on every pass.
            If .AmbientConvectionCoef > 0 Then
                ' this is an iteration since the avg temp and hc are interdependent
                Dim FCOld As Single = 0
                Dim Iter As Integer = 0
                ' The loop stops when the relative change falls below 5.0E-04 or after 500 passes.
                While Not ((Math.Abs((hc - FCOld) / hc) < 5.0E-04) Or Iter > 500)
                    Iter += 1
                    FCOld = hc
                    ' Both forms equal (T1·hc + ta·hca)/(hc + hca), a coefficient-weighted
                    ' temperature; the division is by the larger coefficient. For example, T1 =
                    ' 600, ta = 500, hc = 2 and hca = 1 give 566.67.
                    If hca = 0 And hc = 0 Then
                        avgT = T1
                    ElseIf hca > hc Then
                        avgT = (T1 * hc / hca + ta) / (hc / hca + 1)
                    Else
                        avgT = (T1 + hca / hc * ta) / (1 + hca / hc)
                    End If
                    CorrectedAVT = Avg_D(avgT, T1)
                    If CorrectedAVT < MinTRetrograde Then
                        CorrectedAVT = MinTRetrograde
                    End If
                    CorrectedAVT = TemperatureLimit(CorrectedAVT)
                    GetProps_Cp_Gamma_Z_ASonic(Pipe, CorrectedAVT, P1, cp, gamma, z, ASonic, True, mdot1, Visc, TCond, ReynoldsNumber, True, False)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo exit_function
                    Visc_Dllr = CommonNumbers.CSingle(Visc)
                    TCond_Dllr = CommonNumbers.CSingle(TCond)
                    f = f_factor(Pipe, mdot1, ReynoldsNumber)
                    Select Case NearInteger(.HTResistance(1).ConvectionCoeff)
                        Case 0
                            hc = hc_correlation(ReynoldsNumber, Visc_Dllr, cp, TCond_Dllr, .IDFeet(diaChangeEnum.diaSolverReduced), E, R, C)
                        Case 1
                            hc = hc_correlation_Gnielski(ReynoldsNumber, Visc_Dllr, cp, TCond_Dllr, .IDFeet(diaChangeEnum.diaSolverReduced), f)
                    End Select
                    ' Averaging the new and old coefficients damps oscillation between the
                    ' temperature and the coefficient.
                    hc = CSng(0.5 * (hc + FCOld))
                End While
            End If
            hc = Math.Abs(hc)
            hc_internal = hc * .DesignFactorHeatTransfer
        End With
exit_function:
    End Function
    ''' <summary>
    ''' Above ReTransLam, the result is NuConstant·|Re|^ReExponent·Pr^PrExponent·TCond/diameter. For
    ''' example, Re = 10000, exponent 0.8 and constant 0.023 give a Nusselt number of about 36.5.
    ''' The laminar 3.66 value and the blending follow hc_correlation_Gnielski.
    ''' </summary>
    Private Function hc_correlation(ByRef ReynoldsNumber As Single, ByRef Visc As Single, ByRef SpecHeat As Single, ByRef TCond As Single, ByRef diameter As Single, ByRef PrExponent As Single, ByRef ReExponent As Single, ByRef NuConstant As Single) As Single
        Dim Nu_lam As Single = -1
        Dim Nu_turb As Single = -1
        Dim Nu As Single
        If ReynoldsNumber > SystemData.ReTransLam Then
            Nu_lam = NuConstant * Math.Abs(ReynoldsNumber) ^ ReExponent * Math.Abs(Visc * SpecHeat / TCond * 3600) ^ PrExponent * (TCond / diameter)
        End If
        If ReynoldsNumber < SystemData.ReTransTurb Then Nu_turb = 3.66 * TCond / diameter
        If Nu_turb < 0 Then
            Nu = Nu_lam
        ElseIf Nu_lam < 0 Then
            Nu = Nu_turb
        Else
            Nu = Interpolate_Y(ReynoldsNumber, SystemData.ReTransLam, SystemData.ReTransTurb, Nu_turb, Nu_lam)
        End If
        hc_correlation = Nu
    End Function


#Region " HToP "


    Friend Function HToP(ByRef PipeIndex As Integer, ByVal GPipe As Single, Optional ByRef OKZero As Boolean = True, Optional ByRef UsePartialPipe As Boolean = False) As Single
    End Function


#End Region

End Module
