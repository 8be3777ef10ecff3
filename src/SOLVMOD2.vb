Option Strict Off
Option Explicit On

Partial Module SOLVMOD2

    Dim cp_Prop() As FluidData '  Prop_Data
    Dim mu_Prop() As FluidData '  Prop_Data
    Dim kt_Prop() As FluidData '  Prop_Data

    ' Temporary Tables for Extended Base Properties Data
    Dim h_Prop() As TabularData '  Prop_data
    Dim rho_Prop() As TabularData '  Prop_data
    ''' <summary>
    ''' Fraction of the choked mass flow above which a spray or relief junction is marked choked.
    ''' </summary>
    Private Const SONIC_MACH_NUMBER As Double = 0.99


    ''' <summary>
    ''' Returns the Reynolds number for a pipe from its mass flow, using the reduced solver diameter
    ''' and area. The sign of FlowInput is ignored.
    ''' </summary>
    Public Function Re_Arrow(ByRef Pipe As Integer, ByVal FlowInput As Double, ByRef T1 As Double, ByRef P1 As Double, Optional ByRef TMeanSupplied As Boolean = False, Optional ByRef PropsAvailable As Boolean = False, Optional ByRef rho_local As Double = 0.0R, Optional ByRef gamma_Local As Double = 0.0R, Optional ByRef a_Local As Double = 0.0R, Optional ByRef Mu1 As Double = 0.0R) As Single
        'THIS FUNCTION CALCULATES THE REYNOLDS NUMBER BASED ON THE PIPE FLOW AT THE SPECIFIED CONDITIONS.
        '   DATE WRITTEN - JUNE 22,1981

        'USES VISCOS_SUBROUTINE
        'INCOMING FLOWRATE
        Dim Flow As Double

        Dim Vel_Mean As Double

        Dim Mach_Mean As Double

        Dim TMean As Double

        Flow = System.Math.Abs(FlowInput)
        'TAKE SOLVER DIAMETERS, AT LEAST FOR NOW. THIS SEEMS TO WORK BEST.
        If TMeanSupplied And PropsAvailable Then GoTo ReynoldsWithProps

        ' In VB, And binds tighter than Or. The film-temperature branch runs only when
        ' UseFilmReynolds is set, the pipe uses the bend-overall or finned heat transfer model,
        ' and T1 is not already a mean temperature.
        If (UseFilmReynolds = False) Or (Not (PipeObj(Pipe).HeatTransferModel = BEND_OVERALL_HT) And Not (PipeObj(Pipe).HeatTransferModel = PIPE_FINNED_TYPE) Or TMeanSupplied) Then
            Mu1 = mu(Pipe, T1, P1)


        Else
            'WORK WITH REYNOLDS NUMBER BASED ON FLOW AND FILM TEMPERATURE COMING IN
            Dim pip As CPipe = PipeObj(Pipe)
            Dim Rg1 As Double = pip.OutputRg(1)
            Dim Z1 As Double = pip.OutputZ(1)

            Dim a1 As Single

            If Not PropsAvailable Then
                GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, a1, gamma_Local, Z1, a_Local, False, 0.0, 0.0, 0.0, 0.0F, False, False)
                ' On a property error this jumps past the Reynolds calculation, so the function
                ' returns 0.
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo ExitFn
                rho_local = rho(Pipe, T1, P1, Rg1, Z1)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo ExitFn
            End If
            ' Velocity comes from mass flow over density and reduced solver area; the Mach number
            ' then uses the sound speed returned above.
            Vel_Mean = Flow / rho_local / pip.Area(diaChangeEnum.diaSolverReduced)
            Mach_Mean = Vel_Mean / a_Local
            'COMPUTE MEAN STATIC TEMPERATURE USING STAGNATION INPUT TEMPERATURE
            TMean = TStatic(Pipe, T1, P1, Mach_Mean, gamma_Local, Rg1, -1.0)
            pip = Nothing
            ' On this branch Mu1, rho_local, gamma_Local and a_Local are ByRef and are written
            ' back to the caller.
            Mu1 = mu(Pipe, TMean, P1)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then GoTo ExitFn
        End If
ReynoldsWithProps:
        Dim pipe1 As CPipe = PipeObj(Pipe)
        ' Re = W * D / (A * mu), which equals rho * V * D / mu. For example, W = 2, D = 0.5, A =
        ' 0.196 and mu = 1e-5 give about 5.1e5. The result is always non-negative.
        Re_Arrow = Math.Abs(Flow * pipe1.IDFeet(diaChangeEnum.diaSolverReduced) / (pipe1.Area(diaChangeEnum.diaSolverReduced) * Mu1))
        pipe1 = Nothing
ExitFn:
    End Function


    ''' <summary>
    ''' Runs transient setup on every junction from 1 to MaxJctIndex.
    ''' </summary>
    Sub SetupTransientData_Arrow()
        Dim i As Integer
        For i = 1 To MaxJctIndex
            JctObj(i).SetupTransientData(True)
        Next
    End Sub

    ''' <summary>
    ''' For each spray and pop-off relief junction, recomputes the choke state, resistance and flow
    ''' from the latest leg flows and end pressures.
    ''' </summary>
    Sub UpdateSprayJcts_Arrow()
        Dim J, K, i As Integer
        Dim J_Dummy, K_Dummy As Integer
        Dim WEPart, VelocityPartComponent, VelocityPartComponentArray As Single

        Dim MPart, K_Value As Single
        Dim MdotMaxSpray As Double
        Dim GammaL1 As Double
        Dim ZL1 As Double
        Dim CritPress As Double
        Dim UnitsPart As Single
        Dim Tstagnation, PStagOutput As Double
        Dim Rg1 As Double

        'UPDATE JUNCTION TYPES 16 THROUGH 21 TO REFLECT CHANGES IN FLOW AND
        'LOSS COEFFICIENTS.
        For J = 1 To MaxJctIndex
            With JctObj(J)
                Select Case .JctType
                Case 16 'Spray JUNCTION
                    ' IsChoked is cleared on every pass, so a junction stays choked only while the
                    ' current flow still exceeds the limit.
                    .JSpray.IsChoked = False
                    If SprayTypeJctIsOpen(J) Then
                        'IF SPRAY JUNCION IS OPEN, SOLVE FOR ITS FLOW RATE.
                        GammaL1 = GetGammaAtSprayJct(J)
                        ZL1 = GetZAtSprayJct(J)
                        CritPress = ((GammaL1 + 1) / 2) ^ (GammaL1 / (GammaL1 - 1))
                        ' A junction with more than one pipe supplies its own stagnation state. A
                        ' single-pipe junction takes it from the attached pipe's end that touches
                        ' this junction.
                        If .NumberOfPipes > 1 Then
                            PStagOutput = .OutputPressureStag
                            Tstagnation = .OutputTemperatureStag
                        Else
                            J_Dummy = .PipeIndex(1)
                            K_Dummy = FindPipeEndpoint(J_Dummy, J)
                            PStagOutput = PipeObj(J_Dummy).OutputPressureStag(K_Dummy)
                            Tstagnation = PipeObj(J_Dummy).OutputTemperatureStag(K_Dummy)
                        End If
                        'AT JUNCTION TYPE 16, .CDASOLVER MUST REPRESENT KV*1.637, so
                        If .CdASolver(False) > 0 Then
                            ' NetFlowIntoJunction is negated, so MPart is positive when the
                            ' junction discharges.
                            MPart = -NetFlowIntoJunction(J, OPEN_JUNCTION_STATUS)
                            'WAS CALCULATED IN THE SOLUTION ALGORITHM general to all junctions
                            'FLOW THROUGH A JUNCTION
                            'Calculate pressure ratio
                            If PStagOutput >= P_Exit(J) Then
                                'THIS IS DISCHARGING TYPE SPRAY JUNCTION (NOZZLE EJECTING FLUID)
                                'COMPRESSIBLE FLOW   'INCOMPRESSIBLE FLOW
                                MdotMaxSpray = .CdASolver(False) * PStagOutput * MachFunction(1, GammaL1, ZL1, .OutputRg) _
                                 / Math.Sqrt(Math.Abs(Tstagnation))
                                ' Net outflow above 99% of the choked limit is treated as choked.
                                ' RSpray then becomes P/Wmax, so the limit W = P/RSpray is what
                                ' the solver sees, and FlowOut is capped at that limit.
                                If MPart > SONIC_MACH_NUMBER * MdotMaxSpray Then
                                    .JSpray.IsChoked = True
                                    .JSpray.RSpray = PStagOutput / MdotMaxSpray
                                    .JSpray.FlowOut = MdotMaxSpray
                                End If
                            ElseIf P_Exit(J) > PStagOutput Then
                                'REENTRANT TYPE SPRAY JUNCTION. (FLUID ENTRAINED INTO INLET LEG 1)
                                MPart = Math.Abs(MPart)

                                ' The reentrant case uses the exit pressure and the junction's own
                                ' stagnation temperature, even for a single-pipe junction.
                                MdotMaxSpray = .CdASolver(False) * P_Exit(J) * MachFunction(1, GammaL1, ZL1, .OutputRg) _
                                 / CommonNumbers.Sqrt(Math.Abs(.OutputTemperatureStag))
                                If MPart > SONIC_MACH_NUMBER * MdotMaxSpray Then
                                    .JSpray.IsChoked = True
                                    .JSpray.RSpray = P_Exit(J) / MdotMaxSpray
                                    .JSpray.FlowOut = MdotMaxSpray
                                End If
                            End If
                        Else
                            'NO FLOW CAN GET THROUGH CLOSED CHECK VALVE
                            .JSpray.IsChoked = False
                        End If
                        '
                        If Not .JSpray.IsChoked Then
                            'UPDATE SPRAY JUNCTION REISTANCE FACTOR ONLY FOR UNCHOKED FLOW
                            If .JSpray.LossType = 0 Then
                                'K-FACTOR LOSS ----------------------------
                                '	H1 = JctConstant[J, 0] * Vel_K ^ 2 / (2 * 32.174 )
                                '   Q = Cd*Area*Vel_K = W/(RHO*Cd*Area) (ASSUME Area AT OUTLET OF PIPE.)
                                '	TREAT LIKE KV-FACTOR if FLOW_TYPE = SETPOINT_FLOW_TYPE

                                .JSpray.RSpray = 1.0 / (2.0 * JctConstant(J, 0) ^ 2 * GetRhoAtSprayJct(J) * 32.17404) * ONE_FOOT_PER_SECOND_TO_MHGPD
                                'ADD DESIGN FACTOR
                                If JctObj(J).NumberOfPipes > 1 Then .JSpray.RSpray = .JSpray.RSpray * JctObj(J).DesignFactor
                            ' Loss types other than 0 and the step function leave RSpray at its
                            ' last value.
                            ElseIf .JSpray.LossType = SPRAY_STEP_FUNCTION Then
                                'TABULAR CV_PART  ----------------------------
                                WEPart = 0.0
                                For i = 1 To .NumLegsAtJct
                                    K = .LegsAtJctSigned(i)
                                    ' Each signed leg index points away from or into the junction
                                    ' by its sign; a leg whose flow has the same sign as its index
                                    ' adds its flow, any other leg subtracts it. For example, leg
                                    ' +3 carrying 2.0 and leg +5 carrying -0.5 give 2.0 - 0.5 =
                                    ' 1.5.
                                    If Math.Sign(K) = Math.Sign(SolverLegObj(Math.Abs(K)).FlowLeg) Then
                                        K = Math.Abs(K)
                                        WEPart = WEPart + Math.Abs(SolverLegObj(K).FlowLeg)
                                    Else
                                        K = Math.Abs(K)
                                        WEPart = WEPart - Math.Abs(SolverLegObj(K).FlowLeg)
                                    End If
                                Next
                                WEPart = Math.Abs(WEPart)
                                '***************** Added to fix Case 53784 *****************
                                With .JSpray
                                    '*************************************************************
                                    If .FlowType = SETPOINT_FLOW_TYPE Then
                                        Rg1 = GetRhoAtSprayJct(J)
                                    Else
                                        Rg1 = RHO_AIR * OnePSIA / LBM_TO_SLUGS
                                    End If
                                    If .CurveFitType = POLYNOMIAL_CURVE_FIT_TYPE Then
                                        'GO THROUGH USUAL POLYNOMINAL FIT CALCULATION
                                        If WEPart = 0.0 Then
                                            .RSpray = -1.0
                                            'TO SHUT OFF FLOW IN THIS LEG
                                        ElseIf WEPart = 0.0 And JctConstant(J, 2) = 0.0 Then
                                            .RSpray = 1.0
                                            'ASUME A SMALL MACH NUMBER, ACCURATE ENOUGH FOR NOW.
                                        Else
                                            .RSpray = 0.0
                                            For i = 0 To 4
                                                ' RSpray is the sum over i = 0..4 of C(i) / Rg1^i *
                                                ' W^(i-2). With WEPart = 2 and Rg1 = 1 it comes to
                                                ' C0/4 + C1/2 + C2 + 2*C3 + 4*C4. Rg1 holds a
                                                ' density here, not a gas constant.
                                                .RSpray = .RSpray + JctConstant(J, i) / Rg1 ^ i _
                                                * WEPart ^ (i - 2)
                                            Next i
                                            ' A zero or negative sum is replaced by 1.0 so the
                                            ' flow update never takes the square root of a
                                            ' negative ratio.
                                            If .RSpray <= 0.0 Then .RSpray = 1.0
                                            'RSpray (from 1 to 0) ESTIMATE FOR CONVERGENCE
                                        End If

                                        'ADD DESIGN FACTOR
                                        If JctObj(J).NumberOfPipes > 1 Then .RSpray = .RSpray * JctObj(J).DesignFactor

                                    ElseIf .CurveFitType = RAW_DATA_CURVE_FIT_TYPE Then
                                        'USE RAW DATA INTERPOLATION AS DONE IN SOLVER ELSEWHERE
                                        VelocityPartComponentArray = 1.0
                                        VelocityPartComponent = WEPart

                                        ' K is reused here as the raw data set index; the leg loop
                                        ' no longer needs it.
                                        K = RawDataManager.GetDataSetIndex(JctObj(J).RawDataFileName)
                                        If K > 0 Then
                                            With RawDataManager(K)
                                                VelocityPartComponent = .GetInterpolatedValueSolverUnits(VelocityPartComponent, 1, True, XLOG_LIN_INTERPOLATION_METHOD, False, False, False)
                                                Dim YUnitsText As String = RawDataManager(K).YUnits(1)
                                                If UNITS.IsUnitsInFamily(11, YUnitsText) Then
                                                    VelocityPartComponent = VelocityPartComponentArray * VelocityPartComponent
                                                End If
                                            End With
                                            If WEPart <> 0.0 Then
                                                ' The table value is divided by W^2 to give a
                                                ' resistance with dP = RSpray * W^2. A zero flow, or
                                                ' a data set that is not found, sets -1 instead.
                                                .RSpray = VelocityPartComponent / WEPart ^ 2

                                                'ADD DESIGN FACTOR
                                                If JctObj(J).NumberOfPipes > 1 Then .RSpray = .RSpray * JctObj(J).DesignFactor
                                            Else
                                                .RSpray = -1.0
                                                'TO SHUT OFF FLOW IN THIS LEG
                                            End If
                                        Else
                                            .RSpray = -1.0
                                            'TO SHUT OFF FLOW IN THIS LEG
                                        End If
                                    End If
                                End With
                                '******************************************
                            End If
                            ' ******************************
                            '
                            'CALCULATE FLOW BASED ON NEW RSPRAY AND PRESSURE BEFORE AND AFTER
                            'REMEMBER THAT .CDASOLVER(DISCHARGE" false) IS NEGATIVE, SO WE SUBTRACT IT
                            'TO REFLECT LOSS FROM OUTPUT PRESSURE OF PIPE ATTACHED TO JUNCTION TO THAT
                            'OF OUTLET PRESSURE
                            If .NumberOfPipes = 1 Then
                                J_Dummy = .PipeIndex(1)
                                K_Dummy = FindPipeEndpoint(J_Dummy, J)
                                UnitsPart = CSng(PipeObj(J_Dummy).OutputPressureStag(K_Dummy) - P_Exit(J))
                            Else
                                UnitsPart = CSng(.OutputPressureStag - P_Exit(J))
                            End If
                            If UnitsPart <> 0.0 And .JSpray.RSpray > 0.0 Then
                                ' Flow follows dP = RSpray * W^2, carrying the sign of the
                                ' pressure difference. For example, dP = 8 and RSpray = 2 give a
                                ' flow of 2; dP = -8 gives -2.
                                .JSpray.FlowOut = Math.Sign(UnitsPart) * Math.Sqrt(CDbl(Math.Abs(UnitsPart / .JSpray.RSpray)))
                            Else
                                .JSpray.FlowOut = 0.0
                            End If
                        End If
                    End If
                Case REACTOR_POP_OFF_RELIEF_VALVE_JCT_TYPE
                    .JReliefValve.IsChoked = False
                    ' Only an open pop-off valve is updated; other states keep the IsChoked =
                    ' False set above.
                    If (ReliefValveType(J) = POP_OFF_VALVE) _
                     And (JctObj(J).GetJctState = jctstatusEnum.jctstatusOpen) Then
                        'IF POP ABOVE SET PRESSURE (POPOF_VALVE) RELIEF VALVE JUNCION IS OPEN,
                        'SOLVE FOR ITS FLOW RATE.
                        GammaL1 = GetGammaAtSprayJct(J)
                        ZL1 = GetZAtSprayJct(J)
                        CritPress = ((GammaL1 + 1) / 2) ^ (GammaL1 / (GammaL1 - 1))
                        If .NumberOfPipes > 1 Then
                            PStagOutput = .OutputPressureStag
                            Tstagnation = .OutputTemperatureStag
                        Else
                            J_Dummy = .PipeIndex(1)
                            K_Dummy = FindPipeEndpoint(J_Dummy, J)
                            PStagOutput = PipeObj(J_Dummy).OutputPressureStag(K_Dummy)
                            Tstagnation = PipeObj(J_Dummy).OutputTemperatureStag(K_Dummy)
                        End If
                        'AT JUNCTION TYPE 16, .CDASOLVER MUST REPRESENT KV*1.637, so
                        If .CdASolver(False) > 0.0 Or .JReliefValve.LossType = 0 Or .JReliefValve.LossType = RELIEFVALVE_FUNCTION_ARROW Then
                            MPart = -NetFlowIntoJunction(J, OPEN_JUNCTION_STATUS)
                            'WAS CALCULATED IN THE SOLUTION ALGORITHM general to all junctions
                            'FLOW THROUGH A JUNCTION
                            'Calculate pressure ratio
                            If PStagOutput >= P_Exit(J) Then
                                'THIS IS DISCHARGING TYPE RELIEF JUNCTION (RELIEF VALVE EJECTING FLUID)
                                'COMPRESSIBLE FLOW   'INCOMPRESSIBLE FLOW
                                If .JReliefValve.LossType = 0 Or .JReliefValve.LossType = RELIEFVALVE_FUNCTION_ARROW Then
                                    J_Dummy = .PipeIndex(1)
                                    K_Dummy = FindPipeEndpoint(J_Dummy, J)
                                    With PipeObj(J_Dummy)
                                        ' Relief valves with loss type 0 or the Cv/Kv function use
                                        ' the first attached pipe's end properties for the sonic
                                        ' limit. The other loss types use the CdA form.
                                        MdotMaxSpray = SonicFlowWithCvKv(J, J_Dummy, Tstagnation, PStagOutput, .OutputGamma(K_Dummy), _
                                         .OutputZ(K_Dummy), .OutputRg(K_Dummy), .OutputMachNumber(K_Dummy))
                                    End With
                                Else
                                    MdotMaxSpray = .CdASolver(False) * PStagOutput * MachFunction(1, GammaL1, ZL1, .OutputRg) _
                                    / Math.Sqrt(Math.Abs(Tstagnation))
                                End If
                                If MPart > SONIC_MACH_NUMBER * MdotMaxSpray Then
                                    .JReliefValve.IsChoked = True
                                    .JReliefValve.RSpray = PStagOutput / MdotMaxSpray
                                    .JReliefValve.MDotSpray = MdotMaxSpray
                                End If
                            ElseIf P_Exit(J) > PStagOutput Then
                                'REENTRANT TYPE TYPE RELIEF JUNCTION. (FLUID ENTRAINED INTO INLET LEG 1)
                                MPart = Math.Abs(MPart)
                                If .JReliefValve.LossType = 0 Or .JReliefValve.LossType = RELIEFVALVE_FUNCTION_ARROW Then
                                    J_Dummy = .PipeIndex(1)
                                    K_Dummy = FindPipeEndpoint(J_Dummy, J)
                                    With PipeObj(J_Dummy)
                                        MdotMaxSpray = SonicFlowWithCvKv(J, J_Dummy, Tstagnation, P_Exit(J), .OutputGamma(K_Dummy), _
                                         .OutputZ(K_Dummy), .OutputRg(K_Dummy), .OutputMachNumber(K_Dummy))
                                    End With
                                Else
                                    MdotMaxSpray = .CdASolver(False) * P_Exit(J) * MachFunction(1, GammaL1, ZL1, .OutputRg) _
                                    / Math.Sqrt(Math.Abs(.OutputTemperatureStag))
                                End If
                                If MPart > SONIC_MACH_NUMBER * MdotMaxSpray Then
                                    .JReliefValve.IsChoked = True
                                    .JReliefValve.RSpray = P_Exit(J) / MdotMaxSpray
                                    .JReliefValve.MDotSpray = MdotMaxSpray
                                End If
                            End If
                        Else
                            'NO FLOW CAN GET THROUGH CLOSED CHECK VALVE
                            .JReliefValve.IsChoked = False
                        End If
                        '
                        If Not .JReliefValve.IsChoked Then
                            'UPDATE SPRAY JUNCTION REISTANCE FACTOR ONLY FOR UNCHOKED FLOW
                            If .JReliefValve.LossType = 0 Or .JReliefValve.LossType = RELIEFVALVE_FUNCTION_ARROW Then
                                J_Dummy = .PipeIndex(1)
                                K_Dummy = FindPipeEndpoint(J_Dummy, J)
                                K_Value = K_From_Cv_Or_Kv_Arrow(J, PipeObj(J_Dummy).OutputFlowPipe, -1.0F, -1.0F)
                                ' A non-positive K from the Cv/Kv conversion falls back to a
                                ' resistance of 1.0.
                                If K_Value > 0 Then
                                    'THE FLOW IN THE BELOW CALCULATION IS TAKEN TO BE LBS PER SECOND.
                                    .JReliefValve.RSpray = (K_Value / (2 * DensityFromPT(J_Dummy, K_Dummy) * PipeObj(J_Dummy).Area(diaChangeEnum.diaSolver) ^ 2) _
                                    ) * 0.0002158399718807119
                                Else
                                    .JReliefValve.RSpray = 1.0
                                End If
                                'ADD DESIGN FACTOR
                                If JctObj(J).NumberOfPipes > 1 Then .JReliefValve.RSpray = .JReliefValve.RSpray * JctObj(J).DesignFactor
                            ElseIf .JReliefValve.LossType = RELIEFVALVE_CONSTANT Then
                                J_Dummy = .PipeIndex(1)
                                K_Dummy = FindPipeEndpoint(J_Dummy, J)
                                ' With zero pipe flow, the constant-K resistance is replaced by
                                ' 1.0.
                                If Math.Abs(PipeObj(J_Dummy).OutputFlowPipe) <> 0.0 Then
                                    .JReliefValve.RSpray = (JctConstant(J, 0) / (2 * DensityFromPT(J_Dummy, K_Dummy) * PipeObj(J_Dummy).Area(diaChangeEnum.diaSolver) ^ 2)) * 0.0002158399718807119
                                Else
                                    .JReliefValve.RSpray = 1.0
                                End If

                                'ADD DESIGN FACTOR
                                If JctObj(J).NumberOfPipes > 1 Then .JReliefValve.RSpray = .JReliefValve.RSpray * JctObj(J).DesignFactor
                            ' Loss type 3 is the tabular form and uses the same net-flow and
                            ' curve-fit rules as the spray junction.
                            ElseIf .JReliefValve.LossType = 3 Then
                                'TABULAR CV_PART  ----------------------------
                                WEPart = 0.0
                                For i = 1 To .NumLegsAtJct
                                    K = .LegsAtJctSigned(i)
                                    If Math.Sign(K) = Math.Sign(SolverLegObj(Math.Abs(K)).FlowLeg) Then
                                        K = Math.Abs(K)
                                        WEPart = WEPart + Math.Abs(SolverLegObj(K).FlowLeg)
                                    Else
                                        K = Math.Abs(K)
                                        WEPart = WEPart - Math.Abs(SolverLegObj(K).FlowLeg)
                                    End If
                                Next
                                WEPart = Math.Abs(WEPart)
                                '***************** Added to fix Case 53784 *****************
                                With .JReliefValve
                                    '*************************************************************
                                    If .FlowType = SETPOINT_FLOW_TYPE Then
                                        Rg1 = GetRhoAtSprayJct(J)
                                    Else
                                        Rg1 = RHO_AIR * OnePSIA / LBM_TO_SLUGS
                                    End If
                                    If .CurveFitType = POLYNOMIAL_CURVE_FIT_TYPE Then
                                        'GO THROUGH USUAL POLYNOMINAL FIT CALCULATION
                                        If WEPart = 0.0 Then
                                            .RSpray = -1.0
                                            'TO SHUT OFF FLOW IN THIS LEG
                                        ElseIf WEPart = 0.0 And JctConstant(J, 2) = 0.0 Then
                                            .RSpray = 1.0
                                            'ASUME A SMALL MACH NUMBER, ACCURATE ENOUGH FOR NOW.
                                        Else
                                            .RSpray = 0.0
                                            For i = 0 To 4
                                                .RSpray = .RSpray + JctConstant(J, i) / Rg1 ^ i _
                                                * WEPart ^ (i - 2)
                                            Next i
                                            If .RSpray <= 0.0 Then .RSpray = 1.0
                                            'RSpray (from 1 to 0) ESTIMATE FOR CONVERGENCE
                                        End If

                                        'ADD DESIGN FACTOR
                                        If JctObj(J).NumberOfPipes > 1 Then .RSpray = .RSpray * JctObj(J).DesignFactor

                                    ElseIf .CurveFitType = RAW_DATA_CURVE_FIT_TYPE Then
                                        'USE RAW DATA INTERPOLATION AS DONE IN SOLVER ELSEWHERE
                                        VelocityPartComponentArray = 1.0
                                        VelocityPartComponent = WEPart

                                        K = RawDataManager.GetDataSetIndex(JctObj(J).RawDataFileName)
                                        If K > 0 Then
                                            With RawDataManager(K)
                                                VelocityPartComponent = .GetInterpolatedValueSolverUnits(VelocityPartComponent, 1, True, XLOG_LIN_INTERPOLATION_METHOD, False, False, False)
                                                Dim YUnitsText As String = RawDataManager(K).YUnits(1)
                                                If UNITS.IsUnitsInFamily(11, YUnitsText) Then
                                                    VelocityPartComponent = VelocityPartComponentArray * VelocityPartComponent
                                                End If
                                            End With
                                            If WEPart <> 0.0 Then
                                                .RSpray = VelocityPartComponent / WEPart ^ 2

                                                'ADD DESIGN FACTOR
                                                If JctObj(J).NumberOfPipes > 1 Then .RSpray = .RSpray * JctObj(J).DesignFactor
                                            Else
                                                .RSpray = -1.0
                                                'TO SHUT OFF FLOW IN THIS LEG
                                            End If
                                        Else
                                            .RSpray = -1.0
                                            'TO SHUT OFF FLOW IN THIS LEG
                                        End If
                                    End If
                                End With
                                '******************************************
                            End If
                            ' ******************************
                            '
                            'CALCULATE FLOW BASED ON NEW RSPRAY AND PRESSURE BEFORE AND AFTER
                            'REMEMBER THAT .CDASOLVER(DISCHARGE" false) IS NEGATIVE, SO WE SUBTRACT IT
                            'TO REFLECT LOSS FROM OUTPUT PRESSURE OF PIPE ATTACHED TO JUNCTION TO THAT
                            'OF OUTLET PRESSURE
                            If .NumberOfPipes = 1 Then
                                J_Dummy = .PipeIndex(1)
                                K_Dummy = FindPipeEndpoint(J_Dummy, J)
                                UnitsPart = CSng(PipeObj(J_Dummy).OutputPressureStag(K_Dummy) - P_Exit(J))
                            Else
                                UnitsPart = CSng(.OutputPressureStag - P_Exit(J))
                            End If
                            ' A zero pressure difference or a non-positive resistance gives zero
                            ' flow. RSpray is then reset to 0.1, so later passes still divide by a
                            ' positive value.
                            If UnitsPart <> 0.0 And .JReliefValve.RSpray > 0.0 Then
                                .JReliefValve.MDotSpray = Math.Sign(UnitsPart) * Math.Sqrt(CDbl(Math.Abs(UnitsPart / .JReliefValve.RSpray)))
                            Else
                                .JReliefValve.MDotSpray = 0.0
                                .JReliefValve.RSpray = 0.1 'TO KEEP RSPRAY FROM BECOMING ZERO OR NEGATIVE
                            End If
                        End If
                    End If
                End Select
            End With
        Next J
    End Sub	'UpdateSprayJcts_Arrow


    ''' <summary>
    ''' Sets the global STP_DENSITY and NORMAL_DENSITY from the gas constant of one pipe or
    ''' junction.
    ''' </summary>
    Public Sub UpdateSTPConditions(ByVal Index As Short, ByRef ObjType As objtypesEnum)
        'THIS SUBROUTINE CALCULATES STP AND NORMAL CONDITIONS USING THE CURRENT
        'PROJECT PREFERENCES.
        Dim RgS1_ As Double
        If ObjType = objtypesEnum.objtypePipe Then
            RgS1_ = PipeObj(Index).OutputRg(diaChangeEnum.diaSolver)
        Else
            RgS1_ = JctObj(Index).OutputRg
        End If

        'CALCULATE STP AND NORMAL CONDITIONS
        IgnoreTPLimits = True
        Dim Z_ As Single
        Select Case SystemData.DatabaseSource
            Case DATABASE_ACCESS, FPROP_DATABASE_SOURCE
                ' Z is evaluated with 1 as its first argument; Index and ObjType only choose where
                ' the gas constant comes from.
                Z_ = CSng(Z(1, STP_PRESSURE, STP_TEMPERATURE))
                'DENSITY AT STP STATE
                STP_DENSITY = STP_PRESSURE / STP_TEMPERATURE / (Z_ * RgS1_) / CONVERT_RHO_FT_SLUG_TO_LBM_SCFT

                ' The normal state uses 491.67 R (32 F) at the STP pressure.
                Z_ = CSng(Z(1, STP_PRESSURE, 491.67)) ' ======== THIS SHOULD USE 491.67 EXACTLY
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then IgnoreTPLimits = False : Exit Sub
                'DENSITY AT NORMAL STATE
                NORMAL_DENSITY = STP_PRESSURE / 491.67 / (Z_ * RgS1_) / CONVERT_RHO_FT_SLUG_TO_LBM_SCFT
            Case AFT_DATABASE_SOURCE
                'DENSITY AT STP STATE
                Z_ = CSng(Z(1, STP_PRESSURE, STP_TEMPERATURE))
                STP_DENSITY = STP_PRESSURE / STP_TEMPERATURE / (Z_ * RgS1_) / CONVERT_RHO_FT_SLUG_TO_LBM_SCFT
                Z_ = CSng(Z(1, STP_PRESSURE, 491.67)) ' ======== THIS SHOULD USE 491.67 EXACTLY
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then IgnoreTPLimits = False : Exit Sub
                'DENSITY AT NORMAL STATE
                NORMAL_DENSITY = STP_PRESSURE / 491.67 / (Z_ * RgS1_) / CONVERT_RHO_FT_SLUG_TO_LBM_SCFT
        End Select

        IgnoreTPLimits = False
    End Sub	'UpdateSTPConditions

    ''' <summary>
    ''' Returns Z for the given state; the pressure and temperature are clipped to limits first.
    ''' </summary>
    Public Function Z(ByVal Pipe As Short, ByVal P1 As Double, ByVal T1 As Double, Optional ByRef Z_Start As Double = 1.0) As Double
        'FUNCTION TO RETURN AVERAGE COMPRESSIBILITY FACTOR (Z) FOR THE FLUID.
        Dim LocalIterations As Short

        'IF NO STARTING VALUE, THEN ASSUME PERFECT GAS (Z=1)
        If (Z_Start = 0) Then Z_Start = 1
        P1 = PressureLimit(P1)
        T1 = TemperatureLimit(T1)
        Select Case SystemData.DatabaseSource
            Case DATABASE_ACCESS, FPROP_DATABASE_SOURCE
                Z = Z_Fluid(1, P1, T1, Z_Start, False)
            Case AFT_DATABASE_SOURCE
                Chempak.AFTSetConcentrations(NumberOfPureFluids, Pipe, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                Z = Chempak.AFTGetChempakPropertyPT(CHEMPAK_Z, P1, T1, UNITS.CURRENT_IN_CHEMPAK, LocalIterations, 0, True, 1)
                ' Any Chempak local-iteration count above zero is treated as a failed lookup, and
                ' Z = 1 is used.
                If LocalIterations > 0 Then
                    Z = 1.0
                Else
                    If Z <= 0.0 Then Z = 1.0
                End If
        End Select
        '
        If Z <= 0.0 Then Z = 0.01
        'TO KEEP DENSITY FROM BECOMING NEGATIVE DURING ITERATION
    End Function

    ''' <summary>
    ''' Returns Z for one fluid from the active property source and state model. Any failure or
    ''' non-positive result falls back to 1.0 before the final floor.
    ''' </summary>
    Private Function Z_Fluid(ByRef FluidNumber As Integer, ByVal P1 As Double, ByVal T1 As Double, ByVal Z_Start As Double, Optional ByRef ForcePT As Boolean = False) As Double
        'RETURNS AVERAGED COMPRESSIBILITY FACTOR Z FOR FLUID, FOR WHICH STATE MODEL TYPES
        'HAVE BEEN SPECIFIED IN STNDRD.FOR.
        'Results from the Chempak utility is returned in term of reduced level iterations,
        'error number, and Chempak error number.
        Dim GammaL1 As Single '  Variable name "GammaLocal" confuses with "GammasGlobal"
        Dim Pr1 As Single '  reduced pressure (pressure of the gas / critical pressure of the gas)
        Dim Tr1 As Single '  reduced temperature  (temperature of the gas / critical temperature of the gas)
        Dim ChempakErrorNum As Integer
        Dim GlobalMwOrGMW As Double
        Dim VolumeOverVreal As Double
        Dim LocalZ As Double
        Dim acentric_correction_factor As Single

        GlobalMwOrGMW = Rg_Prop(FluidNumber)
        LocalZ = 1.0
        ' ForcePT skips the pressure and temperature limits so the exact state is evaluated.
        If Not ForcePT Then
            P1 = PressureLimit(P1)
            T1 = TemperatureLimit(T1)
        End If
        Select Case SystemData.DatabaseSource
            Case DATABASE_ACCESS
                Select Case SystemData.StateModel
                    Case StateModelEnum.StateModelZConstant
                        LocalZ = SystemData.CompressibilityFactorUser
                    Case StateModelEnum.StateModelIdealGas
                        LocalZ = 1.0
                    Case StateModelEnum.StateModelRedlichKwong
                        LocalZ = Z_RedlichKwong(Z_Start, FluidNumber, P1, T1, ForcePT)
                    Case StateModelEnum.StateModelThreeParameter
                        Pr1 = CSng(P1 / Pc_Prop(FluidNumber))
                        Tr1 = CSng(T1 / Tc_Prop(FluidNumber))
                        'CALCULATE ACCENTRIC CORRECTION FACTOR
                        acentric_correction_factor = CSng(0.083 - 0.422 / (Tr1 ^ 1.6))
                        GammaL1 = 0.139 - 0.172 / (Tr1 ^ 4.2)
                        ' This is the Pitzer correlation Z = 1 + B0*Pr/Tr + omega*B1*Pr/Tr. For
                        ' example, Tr = 1.5, Pr = 1 and omega = 0.1 give B0 = -0.138, B1 = 0.108
                        ' and Z of about 0.915.
                        LocalZ = 1 + acentric_correction_factor * Pr1 / Tr1 + SystemData.ProjectFluid(FluidNumber).AcentricFactor * GammaL1 * Pr1 / Tr1
                    Case StateModelEnum.StateModelTable

                        VolumeOverVreal = P1 / (T1 * GlobalMwOrGMW * CONVERT_RHO_FT_SLUG_TO_LBM_SCFT)
                        ' Z is the ideal-gas density P/(T*R) over the tabulated density at the
                        ' same state.
                        LocalZ = VolumeOverVreal / CalcTableLookupDensity(T1, P1)
                End Select
                'END IF Redlich Kwong
                If LocalZ <= 0.0 Then LocalZ = 1.0

            Case AFT_DATABASE_SOURCE
                LocalZ = Chempak.AFTGetChempakPropertyPT(CHEMPAK_Z, P1, T1, UNITS.CURRENT_IN_CHEMPAK, ChempakErrorNum, 0, True, 1)
                If ChempakErrorNum > 0 Then LocalZ = 1.0
                If LocalZ <= 0.0 Then LocalZ = 1.0
            Case FPROP_DATABASE_SOURCE
                ' Z is derived from the density returned by SteamCalcProp at (P1, T1), scaled by
                ' the molecular-weight property of the fluid.
                VolumeOverVreal = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, P1, T1)
                'VolumeOverVreal * gmw has the same units as rgas(T,P), hence
                LocalZ = (P1 / (T1 * VolumeOverVreal * GlobalMwOrGMW * 0.0069444438888889 / 0.00128506746))
        End Select
        '
        If LocalZ <= 0.0 Then LocalZ = 0.01
        'TO KEEP DENSITY FROM BECOMING NEGATIVE DURING ITERATION
        Z_Fluid = LocalZ
    End Function


    Private Function Z_RedlichKwong(ByVal Z_Start As Double, ByRef FluidNumber As Short, ByRef P1 As Double, ByRef T1 As Double, Optional ByRef ForcePT As Boolean = False) As Double
        'DONE ONLY FOR PURE FLUIDS
        Dim Iterations As Integer
        Dim ZOld, ZNew As Double
        Dim Tr2 As Double
        Dim Pr2 As Double
        Dim QVar As Double
        'CALCULATE P_REDUCED AND T_REDUCED IN FOLLOWING AREA.
        '
        If Not ForcePT Then
            ' P1 and T1 are ByRef, so the clipped values reach the caller unless ForcePT is set.
            P1 = PressureLimit(P1)
            T1 = TemperatureLimit(T1)
        End If
        Pr2 = P1 / Pc_Prop(FluidNumber)
        Tr2 = T1 / Tc_Prop(FluidNumber)
        ZOld = Z_Start
        Iterations = 0
        Do
            Iterations += 1
            ' ZNew keeps the previous iterate; the loop stops when the relative change falls below
            ' 1e-6.
            ZNew = ZOld
            QVar = 0.08664 * Pr2 / (ZOld * Tr2)
            ' This is the Redlich-Kwong fixed-point form Z = 1/(1-h) - (4.934/Tr^1.5) * h/(1+h),
            ' with h = 0.08664*Pr/(Z*Tr). For example, Tr = 2, Pr = 1 and Z = 1 give h = 0.0433
            ' and a next Z of about 0.973.
            ZOld = 1.0 / (1.0 - QVar) - (4.934 / Tr2 ^ 1.5) * (QVar / (1.0 + QVar))
        Loop Until Math.Abs((ZOld - ZNew) / ZOld) < 0.000001 Or Iterations > SolutionData.Max_Local_Iterations
        Z_RedlichKwong = ZOld
        ' When the loop runs out of iterations, the error is flagged but the last iterate is still
        ' returned.
        If Iterations > SolutionData.Max_Local_Iterations Then
            SolverError = SolverErrorEnum.REDLICHKWONG_ERROR
        End If
    End Function

    Public Sub UnarchiveLegData(ByRef LegIndex As Integer, ByRef ArchiveObj As clsString)
        Dim lStart As Long
        Dim l_in_set_pt_dp_control As Integer
        Dim Dtype As Integer
        Dim read_var As Double
        Dim SolVarval As Integer
        Dim Data As String
        lStart = 1
        Dtype = 0
        ' An index out of range reads nothing and leaves the leg unchanged.
        If LegIndex < 1 Or LegIndex > NumSolverLegObjs Then Exit Sub
        Data = ArchiveObj.Data
        With SolverLegObj(LegIndex)
            ' The fields must be read in the order they were archived: flow, resistance, choke
            ' status as an integer, then choke resistance. lStart advances past each field read.
            GetDoubleData(Data, lStart, Dtype, read_var, l_in_set_pt_dp_control)
            .FlowLeg = read_var
            GetDoubleData(Data, lStart, Dtype, read_var, l_in_set_pt_dp_control)
            .RLeg = read_var
            GetIntegerData(Data, lStart, Dtype, SolVarval, l_in_set_pt_dp_control)
            .ChokeStatus = CType(SolVarval, ChokeParams)
            GetDoubleData(Data, lStart, Dtype, read_var, l_in_set_pt_dp_control)
            .RLegChoke = read_var
        End With
    End Sub

    Public Function TemperatureStaticInPipe(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double
        'THIS FUNCTION RETURNS THE STATIC TEMPERATURE AT THE PIPE ENDPOINT SPECIFIED.
        'IF THE ENDPOINT IS NOT SPECIFIED (OTHER THAN 1 OR 2), THEN THE STATIC TEMPERATURE
        'EXACTLY ABOUT HALFWAY WHERE QW=QSTORAGE= 0 IS CALCULATED. (QW=HEAT TRANSFER OUT OF PIPE,
        'QSTORAGE=INTERNAL HEAT STORED IN PIPE
        'NOTE THAT THIS IS USEFUL ONLY FOR STEADY PIPES.
        '
        Dim TStat1, TStat2 As Double
        Dim pip As CPipe
        pip = PipeObj(Pipe)
        ' Any positive EndPoint selects that end; zero or negative averages the two ends.
        If EndPoint > 0 Then
            TemperatureStaticInPipe = TStatic(Pipe, pip.OutputTemperatureStag(EndPoint), pip.OutputPressureStatic(EndPoint), _
           pip.OutputMachNumber(EndPoint), pip.OutputGamma(EndPoint), pip.OutputRg(EndPoint), -1.0)
        Else
            'CALCULATE THE AVERAGE STATIC TEMPERATURE BY COMPUTING THE STATIC TEMPERATURE AT BOTH
            'PIPE ENDPOINTS AND AVERAGING.
            'NOTE THAT THIS IS NOT GOOD. BUT IS WHAT WE'VE DONE IN THE PAST. TO BE SOLVED
            'IN A NEW VERSION.
            With pip
                TStat1 = TStatic(Pipe, .OutputTemperatureStag(1), .OutputPressureStatic(1), .OutputMachNumber(1), _
                 .OutputGamma(1), .OutputRg(1), -1.0) 'static temp at endpoint 1
                TStat2 = TStatic(Pipe, .OutputTemperatureStag(2), .OutputPressureStatic(2), .OutputMachNumber(2), _
                 .OutputGamma(2), .OutputRg(2), -1.0) 'static temp at endpoint 2
            End With
            ' For example, end static temperatures of 500 and 520 give 510; the result is then
            ' clipped by TemperatureLimit.
            TemperatureStaticInPipe = 0.5 * (TStat1 + TStat2)
        End If
        pip = Nothing
        TemperatureStaticInPipe = TemperatureLimit(TemperatureStaticInPipe)
    End Function	'TemperatureStaticInPipe


End Module
