' Derives the network solver's convergence settings from the solution-control and parameter data,
' and stores them in module-level state. It sets absolute and relative tolerances for flow,
' pressure, temperature/enthalpy and concentration, converting user units to internal ones. It
' also sets factors that scale internal values back to the user's units, the relaxation
' parameters, the minimum section count for each pipe, the p,T limits and the iteration limit. Bad
' input sets SolverError instead of stopping, so every later step still runs.
Option Compare Text
Option Explicit On

Partial Friend Module SolveMod

    '------------------------------------------------------------------------------------
    Public Sub SetupSolutionControl()

        Dim i As Integer

        'Setup solution tolerances for network solution.
        AbsPressureTolerance = 1.0E+30
        ' The 1E+30 defaults keep any tolerance the user does not set from ever blocking
        ' convergence. The unit factors start at 1, meaning no scaling.
        RelPressureTolerance = 1.0E+30
        AbsFlowTolerance = 1.0E+30
        RelFlowTolerance = 1.0E+30
        AbsTemperatureEnthalpyTolerance = 1.0E+30
        RelTemperatureEnthalpyTolerance = 1.0E+30
        AbsConcentrationTolerance = 1.0E+30
        RelConcentrationTolerance = 1.0E+30
        Flow_Tol_Factor_Abs = 1
        Pressure_Tol_Factor_Abs = 1
        Enthalpy_Tol_Factor_Abs = 1

        If Not (SolutionData.FlowType = FlowTypeEnum.NONUSED) And _
                UnitsExist(SolutionData.FlowUnits) Then
            'convert flow to lbm/sec
            If SolutionData.AbsFlowType = AbsFlowRateID.Volume Then
                ' A volume flow tolerance becomes a mass tolerance: the user value in CFS times
                ' the density in lbm/ft3 gives lbm/s.
                AbsFlowTolerance = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits) * SolutionData.AbsFlow * Convert_To_CFS(SolutionData.FlowUnits)
            Else
                'assume mass flow
                AbsFlowTolerance = SolutionData.AbsFlow * Convert_To_lbm_s(SolutionData.FlowUnits)
            End If
            If AbsFlowTolerance > 0 Then
                ' The factor is the user's number divided by the internal one, so it maps lbm/s
                ' back to the user's flow units.
                Flow_Tol_Factor_Abs = SolutionData.AbsFlow / AbsFlowTolerance
            Else
                SolverError = SolverErrorEnum.SOLUTION_CONTROL_ERROR
            End If
        Else
            If ParameterData.FlowType = FlowTypeEnum.VolumeFlowRate Then
                ' With no usable flow tolerance, the factor comes from the preferred display
                ' units. For volume units, it divides by density to go from mass to volume.
                Flow_Tol_Factor_Abs = Convert_From_CFS(ParameterData.PreferredUnits(PQ_Enum.CFlow)) / (SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits))
            Else
                'assume mass flow
                Flow_Tol_Factor_Abs = Convert_from_lbm_s(ParameterData.PreferredUnits(PQ_Enum.MFlow))
            End If
        End If

        If SolutionData.FlowType <> 0 Then  'flow has a tolerance
            RelFlowTolerance = SolutionData.RelFlow
        End If


        If Not (SolutionData.PressureType = PressureTypeEnum.NONUSED) And _
                UnitsExist(SolutionData.PressureUnits) Then
            'convert pressure to psia
            If SolutionData.AbsPressureType = 0 Then
            Else
                ' Works out which absolute unit matches the user's pressure unit. The dummy value
                ' of 1 is only there so CnvToAbsPress can be called. The result overwrites
                ' SolutionData.PressureUnits before the tolerance is converted.
                Dim mydpa, presspsig As Single
                Dim punits As String

                presspsig = 1.0
                CnvToAbsPress(presspsig, SolutionData.PressureUnits, mydpa, punits)
                SolutionData.PressureUnits = punits
                AbsPressureTolerance = ConvertPressure(SolutionData.AbsPressure, SolutionData.PressureUnits, "", -1)
            End If
            ' When AbsPressureType is 0, AbsPressureTolerance keeps its 1E+30 default and so
            ' passes this test.
            If AbsPressureTolerance > 0 Then
                Pressure_Tol_Factor_Abs = SolutionData.AbsPressure / AbsPressureTolerance
            Else
                'somehow give user bad data
                SolverError = SolverErrorEnum.SOLUTION_CONTROL_ERROR
            End If
        Else
            If ParameterData.PressureType = PressureTypeEnum.PIPE_PROFILE Then
                'nothing to do
            Else
                Dim dp, p As Single
                Dim punits As String
                ' Gauge preferred units are first mapped to their absolute form. Converting 1 then
                ' gives the internal-to-preferred pressure factor.
                If IsPressAbsolute(ParameterData.PreferredUnits(PQ_Enum.Pres)) Then
                    punits = ParameterData.PreferredUnits(PQ_Enum.Pres)
                Else
                    'convert from psig to psia
                    p = 1
                    CnvToAbsPress(p, ParameterData.PreferredUnits(PQ_Enum.Pres), dp, punits)
                End If
                Pressure_Tol_Factor_Abs = ConvertPressure(1, "", punits, -1)
            End If
        End If

        If SolutionData.PressureType <> 0 Then   'this condition has a pressure tolerance
            RelPressureTolerance = SolutionData.RelPressure
        End If

        If Not (SolutionData.TemperatureEnthalpyType = FlowTypeEnum.NONUSED) And UnitsExist(SolutionData.TemperatureEnthalpyUnits) Then
            AbsTemperatureEnthalpyTolerance = SolutionData.AbsTemperatureEnthalpy * Convert_To_Btu_p_lbm(SolutionData.TemperatureEnthalpyUnits)
            ' A zero or negative enthalpy tolerance leaves the factor at 1 and raises no
            ' SolverError, unlike flow and pressure.
            If AbsTemperatureEnthalpyTolerance > 0 Then
                Enthalpy_Tol_Factor_Abs = SolutionData.AbsTemperatureEnthalpy / AbsTemperatureEnthalpyTolerance
            End If

        Else
            Enthalpy_Tol_Factor_Abs = Convert_From_Btu_p_lbm(ParameterData.PreferredUnits(PQ_Enum.Enth))
        End If

        If SolutionData.TemperatureEnthalpyType <> 0 Then
            RelTemperatureEnthalpyTolerance = SolutionData.RelTemperatureEnthalpy
        End If

        ' A type that is neither RELATIVE nor ABSOLUTE sets both concentration tolerances.
        If SolutionData.ConcentrationType <> ConcTypeEnum.RELATIVE Then
            AbsConcentrationTolerance = SolutionData.AbsConcentration
        End If

        If SolutionData.ConcentrationType <> ConcTypeEnum.ABSOLUTE Then
            RelConcentrationTolerance = SolutionData.RelConcentration
        End If

        'private relaxation parameters
        Dim SimplifiedMethodOnly = False
        ' This must run before the check below, which reads PressureRelax.
        SetRelaxationParams(SimplifiedMethodOnly)

        'this condition indicates that there is a known pressure
        'and that the user has sent signal to the program
        'to have the standard pressure convergence criterion
        'loosened (relaxed) from the more difficult case where
        'something else is specified such as flow rate and
        'there is no known pressure.
        If Not COMPDATA.SolutionData.UseExhaustivePressureTolerance AndAlso (RelPressureTolerance > 0 And RelFlowTolerance > 0 And _
            RelPressureTolerance >= RelFlowTolerance And _
            PressureRelax < 1.0) Then
            ' Example: RelFlowTolerance 0.001 with PressureRelax 0.5 gives 0.01*0.001*0.5 = 5E-6,
            ' which is kept. RelFlowTolerance 0.0001 gives 5E-7, which is below 1E-6, so the
            ' tolerance falls back to 0.0001.
            RelPressureTolerance = 0.01 * RelFlowTolerance * PressureRelax
            If RelPressureTolerance < 0.000001 Then RelPressureTolerance = RelFlowTolerance
        End If

        'Set Pipe segments
        SegmentLength = 0
        ' SegmentLength stays 0 when the segment units are missing. The loop below then reads
        ' LengthSegments as a section count, not a length.
        If UnitsExist(COMPDATA.SolutionData.LengthSegmentUnits) Then
            SegmentLength = SolutionData.LengthSegments * Convert_To_Feet(SolutionData.LengthSegmentUnits)
        End If


        'isothermal model
        If SolutionData.SolutionMethod = NET_SolutionEnum.IsothermalFlow Then
            If UnitsExist(SolutionData.IsothermalTemperatureUnits) Then
                ' The isothermal temperature is stored in degrees R for the solver. Missing units
                ' raise a general error instead.
                SolutionData.IsothermalTemperatureDegR = ConvertTemperature(SolutionData.IsothermalTemperature, SolutionData.IsothermalTemperatureUnits, "")
            Else
                SolverError = SolverErrorEnum.GENERAL_ERROR
            End If

        End If

        For i = 1 To MaxPipeIndex
            With PipeObj(i)
                Select Case COMPDATA.SolutionData.SolutionMethod
                    Case NET_SolutionEnum.GasSimplified, NET_SolutionEnum.IsothermalFlow
                        .NumCompSectionsMin = SolutionData.NumInternalSectionsForSimpliedMethods
                    Case Else
                        If SegmentLength = 0 Then
                            .NumCompSectionsMin = CInt(SolutionData.LengthSegments)
                        Else
                            If SegmentLength >= .LengthTotalFeet Then
                                .NumCompSectionsMin = 1
                            Else
                                ' CInt rounds halves to even, so the 1E-6 nudge makes exact halves
                                ' round up. For example, 250 ft over 100 ft gives 2.5, which
                                ' becomes 3 instead of 2. 100 ft over 30 ft gives 3.33, which
                                ' becomes 3.
                                .NumCompSectionsMin = CInt(0.000001 + .LengthTotalFeet / SegmentLength)
                            End If
                        End If
                End Select
                ' Each pipe's working section count restarts at its minimum every time this setup
                ' runs.
                .NumCompSections = .NumCompSectionsMin
            End With
        Next i

        Call SetupTPLimits()        ' sets p,T ranges for approximate equation of state
        maxIter = SolutionData.MaxIterations

    End Sub

End Module
