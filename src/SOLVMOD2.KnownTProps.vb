Imports System.Math

Partial Module SOLVMOD2
    
    Private Sub CalcProp_Known_P_PolyCon(ByVal UpPipe As Integer, ByVal DownPipe As Integer, _
                                         ByVal JctIndex As Integer, ByVal mdot1 As Double, _
                                         ByRef Po1 As Double, ByRef To1 As Double, ByRef Ho1 As Double, _
                                         ByVal P1 As Double, ByRef T1 As Double, ByRef M1 As Double, _
                                         ByRef Z1 As Double, ByRef GAMMA As Double, ByVal PolyCon As Single)

        'This routine calculates the flow properties upstream of a compressor of fan (using a polytropic curve).
        'P1 (the static pressure upstream of the compressor) and the fluid properties in the UpPipe
        'are known. The routine calculates To1, T1, M1, GAMMA, Z1.

        Dim Index As Integer 'Pipe index number
        Dim ILoop As Long 'Iteration counter
        Dim Po_UpPipe As Double 'pipe outlet static pressure 
        Dim To_UpPipe As Double 'pipe outlet static temperature 
        Dim TOld As Double 'previous estimate of T1
        Dim GammaSum As Single
        Dim Ho_UpPipe As Double 'pipe outlet stagnation enthalpy [BTU per lb]
        Dim Rg_UpPipe As Double 'pipe outlet gas constant
        Dim Z_UpPipe As Double 'pipe outlet compressibility

        Dim GammaOld As Double
        Dim e1 As Double
        Dim Index1 As Integer
        Dim e2 As Double
        Dim GAMMA1 As Double
        Dim GAMMA2 As Double
        Dim Z2 As Double
        Dim LitChangeP As Single = 0.5

        'Convert any negative mass flows passed into the routine to be positive.  The direction
        'sense is determined by the topology of the system, not the sign of the flow.
        mdot1 = Abs(mdot1)

        Index1 = FindPipeEndpoint(UpPipe, JctIndex)
        Index = FindPipeEndpoint(DownPipe, JctIndex)

        With PipeObj(UpPipe)
            Rg_UpPipe = .OutputRg(Index1)
            GAMMA1 = .OutputGamma(Index1) 'might be compressor outlet gamma
            Z_UpPipe = .OutputZ(Index1)
            GetPandTStatic(UpPipe, .OutputPressureStag(Index1), .OutputTemperatureStag(Index1), .OutputMachNumber(Index1), GAMMA1, Rg_UpPipe, Po_UpPipe, To_UpPipe, -1.0#)
            Ho_UpPipe = .OutputEnthalpyStag(Index1)
        End With
        GAMMA = GAMMA1
        GAMMA2 = GAMMA1
        Z1 = Z_UpPipe

        M1 = PipeObj(DownPipe).OutputMachNumber(Index) 'get the last mach number for use as 
        'a guess of the mach number for the downstream pipe
        T1 = -1.0# 'no points at the end to enable an initial guess of the static temperature for the 
        'inner loop
        ILoop = 0

        e1 = 0.000001
        ' Index is reused here as the flag for DetectLocalIteration, so the downstream pipe's end
        ' index is no longer held after this line. The Mach number read above has to come first. A
        ' return of -2 from DetectLocalIteration means skip this iteration.
        Index = -1

        'First calculate T1
        Do 'begin repeater for T1

            ILoop = ILoop + 1

            'get old mach number at pipe outlet for error checking and t for error checking
            GammaOld = M1
            TOld = T1

            If PolyCon <= 0 Then

                ' With no polytropic exponent given, the isentropic exponent is used. GAMMA is
                ' overwritten by CalcProp_Known_T_P on every pass, so this averages the upstream
                ' gamma with the latest downstream gamma.
                GAMMA2 = (GAMMA1 + GAMMA) / 2.0#  'cp-integrated gamma
                T1 = To_UpPipe * (P1 / Po_UpPipe) ^ ((GAMMA2 - 1.0#) / GAMMA2) * Z_UpPipe / Z1
                'we are assuming that M1 is about equal to M2 across the compressor so that T1 = Tprime.
                'In order to calculate M1(T1,P1,...) we need to know Z1, GAMMA1 and Z1 which are a function of T1.
            Else

                ' Polytropic relation with exponent PolyCon, scaled by the compressibility ratio.
                ' For example, with P1 / Po_UpPipe = 2, PolyCon = 1.4, To_UpPipe = 500 and equal
                ' Z, T1 = 500 * 2^0.2857, which is about 609.5.
                T1 = To_UpPipe * (P1 / Po_UpPipe) ^ ((PolyCon - 1) / PolyCon) * Z_UpPipe / Z1

            End If
            'underestimate t1 for choked flow  
            If (Abs(Z_UpPipe / Z1) < SONIC_MACH_NUMBER Or Abs(Z_UpPipe / Z1) > 1.01) And TOld > 0# Then
                T1 = TOld + LitChangeP * (T1 - TOld)
            End If
            T1 = TemperatureLimit(T1)
            CalcProp_Known_T_P(DownPipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)

            ' A zero Mach number leaves the loop before e2 is formed, so the relative error never
            ' divides by zero.
            If M1 = 0.0# Then Exit Do
            'M1 iteration is a local convergence unless the Mach number iteration is
            'considered FIRST in the plant in terms of iteration priority
            e2 = Abs((M1 - GammaOld) / M1)
            ' Loop detection starts at 100 times the tolerance, which is 1e-4 relative change,
            ' while convergence needs 1e-6. For example, a Mach number moving from 0.30000 to
            ' 0.30002 gives about 6.7e-5, so detection runs but the loop does not stop.
            If e2 < e1 * 100.0# And AutoDetectLocal = -1 Then
                DetectLocalIteration(-DownPipe, "Compressor Mach Number", 309, e2, e1, Index, Z2)
                If SolverError <= -5 Then Exit Sub
                If Index = -2 Then Exit Do 'skip this particular Iteration
            End If


            'test for convergence
        Loop Until e2 < e1 Or ILoop > COMPDATA.SolutionData.Max_Local_Iterations
        ' The loop allows up to Max_Local_Iterations + 1 passes. This uses the same > test as the
        ' loop exit, so it is true only when the limit ended the loop.
        If ILoop > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(-DownPipe, "Compressor Mach Number", 209, e2, e1)
        End If
        If PipeObj(DownPipe).HeatTransferModel = 1 Then
            IsothermalPipeInlet(DownPipe, T1, Po1, To1, mdot1, P1, M1, Z1, Rg_UpPipe, _
                GammaSum, GAMMA)
        End If
        If SolverError <= -5 Then Exit Sub

    End Sub

    Private Sub CalcProp_Known_Po_PolyCon(ByVal UpPipe As Integer, ByVal DownPipe As Integer, ByVal JctIndex As Integer, ByVal mdot1 As Double, ByVal Po1 As Double, ByRef To1 As Double, ByRef Ho1 As Double, ByRef P1 As Double, ByRef T1 As Double, ByRef M1 As Double, ByRef Z1 As Double, ByRef GAMMA As Double, ByVal PolyCon As Single)
        'This routine calculates the flow properties upstream of a known Po in a pipe (using a polytropic curve).
        'Po1 (the stagnation pressure upstream of the compressor) and the fluid properties in the UpPipe
        'are known. The routine calculates To1, T1, M1, GAMMA, Z1.

        Dim JIndex As Integer 'Pipe index number
        Dim GammaSum As Single
        Dim Iterations As Long 'iteration counter
        Dim MachOld As Double
        Dim LitChangeP As Single = 0.5
        Dim TOld As Double
        Dim e1 As Double
        Dim To_UpPipe As Double 'pipe outlet static temperature
        Dim Index As Integer
        Dim Ho_UpPipe As Double
        Dim Index1 As Integer
        Dim e2 As Double
        Dim GAMMA1 As Double
        Dim GAMMA2 As Double
        Dim Z2 As Double
        Dim Po_UpPipe As Double 'pipe outlet static pressure
        Dim Rg_UpPipe As Double 'pipe outlet gas constant
        Dim Z_UpPipe As Double 'pipe outlet compressibility


        'Convert any negative mass flows passed into the routine to be positive.  The direction
        'sense is determined by the topology of the system, not the sign of the flow.
        mdot1 = Abs(mdot1)

        Index = FindPipeEndpoint(UpPipe, JctIndex)
        JIndex = FindPipeEndpoint(DownPipe, JctIndex)

        With PipeObj(UpPipe)
            Rg_UpPipe = .OutputRg(Index)
            GAMMA1 = .OutputGamma(Index) 'might be compressor outlet gamma
            Z_UpPipe = .OutputZ(Index)
            GetPandTStatic(UpPipe, .OutputPressureStag(Index), .OutputTemperatureStag(Index), .OutputMachNumber(Index), GAMMA1, Rg_UpPipe, Po_UpPipe, To_UpPipe, -1.0#)
            Ho_UpPipe = .OutputEnthalpyStag(Index)
        End With
        GAMMA = GAMMA1
        GAMMA2 = GAMMA1
        Z1 = Z_UpPipe

        M1 = PipeObj(DownPipe).OutputMachNumber(JIndex) 'last mach number at Pipe outlet from the 
        'last iteration
        With PipeObj(DownPipe)
            ' Starting static pressure comes from the given stagnation pressure and the last Mach
            ' number. P1 is then updated by CalcProp_Known_T_Po on each pass, because that
            ' argument is ByRef.
            P1 = PStatic(DownPipe, Po1, M1, GAMMA, .OutputRg(JIndex), .OutputTemperatureStag(JIndex), .OutputTemperatureStatic(JIndex), -1)
        End With
        T1 = -1.0# 'no estimate of static temperature for the inner loop
        Iterations = 0

        e1 = 0.000001
        ' Index1 is the DetectLocalIteration flag here, while Index holds the upstream pipe's end.
        ' A return of -2 means skip this iteration.
        Index1 = -1

        'First calculate T1
        Do 'begin repeater for T1


            Iterations = Iterations + 1


            'get old mach number at pipe outlet for error checking and t for error checking
            MachOld = M1
            TOld = T1
            If PolyCon <= 0 Then

                GAMMA2 = (GAMMA1 + GAMMA) / 2.0#  'cp-integrated gamma
                T1 = To_UpPipe * (P1 / Po_UpPipe) ^ ((GAMMA2 - 1.0#) / GAMMA2) * Z_UpPipe / Z1
                'we are assuming that M1 is about equal to M2 across the compressor so that T1 = Tprime.
                'In order to calculate M1(T1,P1,...) we need to know Z1, GAMMA1 and Z1 which are a function of T1.
            Else

                T1 = To_UpPipe * (P1 / Po_UpPipe) ^ ((PolyCon - 1) / PolyCon) * Z_UpPipe / Z1

            End If
            'underestimate t1 for choked flow 
            If (Abs(Z_UpPipe / Z1) < SONIC_MACH_NUMBER Or Abs(Z_UpPipe / Z1) > 1.01) And TOld > 0 Then
                T1 = TOld + LitChangeP * (T1 - TOld)
            End If

            T1 = TemperatureLimit(T1)
            CalcProp_Known_T_Po(DownPipe, mdot1, Po1, To1, Ho1, P1, T1, M1, Z1, GAMMA)

            ' When the Mach number is zero, an absolute change is used instead of a relative one,
            ' so the division by zero is avoided and the loop keeps running.
            If M1 <> 0.0# Then
                e2 = Abs((M1 - MachOld) / M1)
            Else
                e2 = Abs(M1 - MachOld)
            End If
            If e2 < e1 * 100.0# And AutoDetectLocal = -1 Then
                DetectLocalIteration(-DownPipe, "Compressor Mach Number", 309, e2, e1, Index1, Z2)
                If SolverError <= -5 Then Exit Sub
                If Index1 = -2 Then Exit Do 'skip this particular Iteration
            End If

        Loop Until e2 < e1 Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations
        If Iterations > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(-DownPipe, "Compressor Mach Number", 209, e2, e1)
        End If
        If PipeObj(DownPipe).HeatTransferModel = 1 Then
            IsothermalPipeInlet(DownPipe, T1, Po1, To1, mdot1, P1, M1, Z1, Rg_UpPipe, GammaSum, GAMMA)
        End If
        If SolverError <= -5 Then Exit Sub

    End Sub

    Private Sub CalcProp_Known_T_M(ByVal Pipe As Integer, ByVal mdot1 As Double, _
                                    ByRef Po1 As Double, ByRef To1 As Double, _
                                    ByRef Ho1 As Double, ByRef P1 As Double, _
                                    ByVal T1 As Double, ByVal M1 As Double, _
                                    ByRef Z1 As Double, ByRef GAMMA As Double)

        ' Calculate static pressure based on steady state
        ' mass flow continuity and treating local static Temperature
        ' and Mach number as known
        Dim Iterations As Long
        Dim p1Old As Double
        Dim Rgas As Single
        Dim [error] As Double
        Dim Sonic As Double
        Dim MdP As Double
        Dim H1 As Double
        Dim e1 As Double
        Dim Index As Integer
        Dim P1_Save As Double
        Dim To_Save As Double
        Dim Z1_Save As Double
        Dim GAMMA_Save As Double
        Dim GAMMACALC As Single
        Dim Y1 As Double

        'Convert any negative mass flows passed into the routine to be positive.  The direction
        'sense is determined by the topology of the system, not the sign of the flow.

        To_Save = To1
        P1_Save = P1
        Z1_Save = Z1
        GAMMA_Save = GAMMA
        mdot1 = Abs(mdot1)
        ' A zero pressure is replaced by a positive starting value so the first property call gets
        ' a nonzero pressure.
        If P1 = 0.0# Then P1 = 15.0#

        Rgas = PipeObj(Pipe).OutputRg(1)
        GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        ' Initialize counters
        Iterations = 0
        e1 = 0.000001
        Index = -1

        Do   ' Begin the Iteration loop to find pressure.

            Iterations = Iterations + 1
            p1Old = P1

            ' Calculate density from the mass flow and velocity, then the static pressure
            MdP = M1 * Sonic
            ' The floor keeps the density division finite when M1 or Sonic is zero.
            If MdP <= 0.0# Then MdP = 0.000001
            ' [error] holds the density from continuity here (mass flow over area times velocity),
            ' not an error. It is reused as the relative change below.
            [error] = mdot1 / (PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced) * MdP)
            P1 = Z1 * [error] * Rgas * T1 * 5.40395279239963
            ' The floor keeps the pressure passed to the property call positive.
            If P1 <= 0.0# Then P1 = 0.000001
            GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

            [error] = Abs((P1 - p1Old) / P1)
            If [error] < e1 * 100.0# And AutoDetectLocal = -1 Then
                DetectLocalIteration(-Pipe, "Static Pressure", 316, _
                                     [error], e1, Index, Y1)
                If SolverError <= -5 Then Exit Sub
                If Index = -2 Then Exit Do 'skip this particular Iteration
            End If

        Loop Until [error] < e1 Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations
        'Iterations = 1: means the converged pressure value at this point met tolerance with one iteration
        'Iteration > 1: means that the Iteration loop had not converged on a pressure value that met tolerance a priori
        GetPandTStag(Pipe, P1, T1, M1, GAMMA, Rgas, Po1, To1, -1.0#)
        'Calculate the static enthalpy using the newly computed value of static temperature
        H1 = H_From_T(T1, P1, Pipe)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
        'Calculate the stagnation enthalpy
        '   BTU/Lb                BTU/lb         fps          dimensionless
        Ho1 = H1 + (0.5 * Sonic ^ 2 * M1 ^ 2) / 25036.849038259825

        ' A single pass means the input pressure already satisfied the tolerance. The caller's P1
        ' is then kept whenever it was positive, and To1, Z1 and GAMMA are put back when within
        ' 5e-6. This stops repeated calls from drifting the stored values.
        If Iterations = 1 Then

            If P1_Save > 0.0# Then P1 = P1_Save
            If Not ChangedAlotDouble(To1, To_Save, 0.000005) Then To1 = To_Save
            If Not ChangedAlotDouble(Z1, Z1_Save, 0.000005) Then Z1 = Z1_Save
            If Not ChangedAlotDouble(GAMMA, GAMMA_Save, 0.000005) Then GAMMA = GAMMA_Save

        ElseIf Iterations > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(-Pipe, "Static Pressure", 216, [error], e1)
        End If

    End Sub

    Private Sub CalcProp_Known_T_P(ByVal Pipe As Integer, ByVal mdot1 As Double, _
                            ByRef Po1 As Double, ByRef To1 As Double, _
                            ByRef Ho1 As Double, ByVal P1 As Double, _
                            ByVal T1 As Double, ByRef M1 As Double, _
                            ByRef Z1 As Double, ByRef GAMMA As Double)

        'Calculate mach number based on continuity approach.  Pressure and
        'temperature are known at the boundary.
        Dim [error] As Double
        Dim Rgas As Double
        Dim Sonic As Double
        Dim H1 As Double
        Dim Velocity As Double
        Dim GAMMACALC As Single


        'Convert any negative mass flows passed into the routine to be positive.  The direction
        'sense is determined by the topology of the system, not the sign of the flow.
        mdot1 = Abs(mdot1)

        Rgas = PipeObj(Pipe).OutputRg(1)

        GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
        ' [error] holds the density here, not an error.
        [error] = rho(Pipe, P1, T1, Rgas, Z1)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        Velocity = mdot1 / (PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced) * [error])

        ' Solve for the other unknowns
        M1 = Velocity / Sonic
        ' The Mach number is capped just below 1 so the stagnation values stay subsonic. Ho1 below
        ' uses the uncapped Velocity, so the cap does not change the enthalpy.
        If M1 > 1.0# Then M1 = 0.999
        GetPandTStag(Pipe, P1, T1, M1, GAMMA, Rgas, Po1, To1, -1.0#)
        H1 = H_From_T(T1, P1, Pipe)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
        Ho1 = H1 + (0.5 * Velocity ^ 2) / 25036.849038259825

    End Sub

    Private Sub CalcProp_Known_T_Po(ByVal Pipe As Integer, ByVal mdot1 As Double, _
                             ByVal Po1 As Double, ByRef To1 As Double, _
                             ByRef Ho1 As Double, ByRef P1 As Double, _
                             ByVal T1 As Double, ByRef M1 As Double, _
                             ByRef Z1 As Double, ByRef GAMMA As Double)

        'This subroutine treats stagnation pressure, stagnation temperature, and static temperature as known
        'and iterates for static pressure and mach number.
       
        Dim [error] As Double
        Dim Rgas As Double
        Dim Sonic As Double
        Dim Index As Integer
        Dim e1 As Double
        Dim MachOld As Double
        Dim P1Old As Double
        Dim P1_Save As Double
        Dim To_Save As Double
        Dim Iterations As Long
        Dim ZOLD As Double
        Dim GAMMAOld As Double
        Dim ES1 As Double
        Dim Tprime As Double
        Dim GAMMACALC As Single


        To_Save = To1
        MachOld = M1
        P1_Save = P1
        ZOLD = Z1
        GAMMAOld = GAMMA

        'Convert any negative mass flows passed into the routine to be positive.  The direction
        'sense is determined by the topology of the system, not the sign of the flow.
        mdot1 = Abs(mdot1)

        Rgas = PipeObj(Pipe).OutputRg(1)

        'do an initial calculation of static pressure with the calculated mach number
        'and the initial gamma

        P1 = PStatic(-1, Po1, M1, GAMMA, Rgas, Tprime, Tprime, -1)

        ' Initialize counters
        Iterations = 0
        e1 = 0.000001
        Index = -1
        Do   ' Begin the Iteration loop
            Iterations = Iterations + 1
            P1Old = P1

            'calculate gas properties and stag temperature
            GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

            To1 = TStag(Pipe, T1, P1, M1, GAMMA, Rgas, To1)
            ' Each pass recomputes To1 from the current static state, then M1 from continuity,
            ' then P1 from Po1. All three feed the next pass through the property call.
            M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)), _
            Z1, GAMMA, Rgas)
            P1 = PStatic(Pipe, Po1, M1, GAMMA, Rgas, To1, T1, -1)

            [error] = Abs((P1 - P1Old) / P1)
            If [error] < e1 * 100.0# And AutoDetectLocal = -1 Then
                DetectLocalIteration(-Pipe, "Static Pressure", 317, _
                                     [error], e1, Index, ES1)
                If SolverError <= -5 Then Exit Sub
                If Index = -2 Then Exit Do 'skip this particular Iteration
            End If
            'test for convergence
        Loop Until [error] < e1 Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations

        Ho1 = H_From_T(T1, P1, Pipe) + (0.5 * Sonic ^ 2 * M1 ^ 2) / 25036.849038259825
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
        ' When the converged pressure matches the incoming P1 to 1e-6, the incoming values are
        ' restored wholesale for P1 and for each other output within 5e-6. Unchanged inputs are
        ' then handed back exactly.
        If Not ChangedAlotDouble(P1, P1_Save, 0.000001) Then

            P1 = P1_Save
            If Not ChangedAlotDouble(M1, MachOld, 0.000005) Then M1 = MachOld
            If Not ChangedAlotDouble(To1, To_Save, 0.000005) Then To1 = To_Save
            If Not ChangedAlotDouble(Z1, ZOLD, 0.000005) Then Z1 = ZOLD
            If Not ChangedAlotDouble(GAMMA, GAMMAOld, 0.000005) Then GAMMA = GAMMAOld

            ' ChangedAlotDouble (a, b, diff)
            '
            '  Return true if the 2 doubles are DIFFERENT by more than DIFF

        ElseIf Iterations > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(-Pipe, "Static Pressure", 217, [error], _
                                     e1)
        End If

    End Sub

    Private Sub CalcProp_Known_To_Po(ByVal Pipe As Integer, ByVal mdot1 As Double, _
                          ByVal Po1 As Double, ByVal To1 As Double, _
                          ByRef Ho1 As Double, ByRef P1 As Double, _
                          ByRef T1 As Double, ByRef M1 As Double, _
                          ByRef Z1 As Double, ByRef GAMMA As Double)

        ' This routine treats both stagnation pressure and stagnation temperature as known
        ' and calcs static pressure, static temperature, and mach number.

        Dim Z1old As Double
        Dim Rgas As Double
        Dim Sonic As Double
        Dim M1Old As Double
        Dim T1Old As Double
        Dim P1Old As Double
        Dim MachOld As Double
        Dim Iterations As Long
        Dim Index As Integer
        Dim e1 As Double
        Dim GAMMA_Save As Double
        Dim [error] As Double
        Dim Z2 As Double
        Dim GAMMACALC As Single

        M1Old = M1
        T1Old = T1
        P1Old = P1
        Z1old = Z1
        GAMMA_Save = GAMMA

        ' Convert any negative mass flows passed into the routine to be positive.  The direction
        ' sense is determined by the topology of the system, not the sign of the flow.
        mdot1 = Abs(mdot1)

        Rgas = PipeObj(Pipe).OutputRg(1)
        'Initial guess, calculates mach from continuity
        GetProps_Cp_Gamma_Z_ASonic(Pipe, To1, Po1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        ' The first Mach guess uses the stagnation temperature and pressure in the property call,
        ' because static values are not known yet.
        M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)), Z1, GAMMA, Rgas)

        ' Initialize counters
        Iterations = 0
        e1 = 0.000001
        Index = -1
        ' In the isothermal model the static temperature is pinned to ambient, and only P1, the
        ' properties and M1 iterate.
        If PipeObj(Pipe).HeatTransferModel = 1 Then
            ' to get isothermal result in one iteration, set local static temp = pipe
            ' ambient temp, then back out static pressure.
            T1 = PipeObj(Pipe).AmbientTemperatureDegR
            'therefore make it a zero dimensional pipe and assume velocity is averaged in the pipe
            'iterative loop because of CdA changes
            Do
                Iterations = Iterations + 1
                MachOld = M1
                P1 = PStatic(Pipe, Po1, M1, GAMMA, Rgas, To1, T1, -1)
                GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)), Z1, GAMMA, Rgas)
                ' Exiting on a zero Mach number skips the error update. [error] keeps its value
                ' from the previous pass.
                If M1 = 0.0# Then Exit Do 'skip this particular iteration
                [error] = Abs((M1 - MachOld) / M1)

                'Sets convergence limit
                If [error] < e1 * 100.0# And AutoDetectLocal = -1 Then
                    DetectLocalIteration(-Pipe, "Mach Number", 318, [error], e1, Index, Z2)
                    If SolverError <= -5 Then Exit Sub
                    If Index = -2 Then Exit Do 'skip this particular Iteration
                End If

            Loop Until [error] < e1 Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations

        Else
            Do

                Iterations = Iterations + 1
                MachOld = M1
                'Calculates static pressure and temp from the stagnation values
                GetPandTStatic(Pipe, Po1, To1, M1, GAMMA, Rgas, P1, T1, -1.0#)

                GetProps_Cp_Gamma_Z_ASonic(Pipe, T1, P1, GAMMACALC, GAMMA, Z1, Sonic, False, 0, 0, 0, 0, False, False)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                'calculates new mach number from the previous mach number
                M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)), Z1, GAMMA, Rgas)
                If M1 = 0.0# Then Exit Do 'skip this particular iteration

                [error] = Abs((M1 - MachOld) / M1)

                'Sets convergence limit
                If [error] < e1 * 100.0# And AutoDetectLocal = -1 Then
                    DetectLocalIteration(-Pipe, "Mach Number", 318, [error], e1, Index, Z2)
                    If SolverError <= -5 Then Exit Sub
                    If Index = -2 Then Exit Do 'skip this particular Iteration
                End If

            Loop Until [error] < e1 Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations

        End If

        Ho1 = H_From_T(T1, P1, Pipe) + (0.5 * Sonic ^ 2 * M1 ^ 2) / 25036.849038259825
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
        ' Restoration needs both a single pass and M1 within 1e-6 of the incoming value. Otherwise
        ' the newly computed values stand.
        If Not ChangedAlotDouble(M1, M1Old, 0.000001) And Iterations = 1 Then

            M1 = M1Old
            If Not ChangedAlotDouble(T1, T1Old, 0.000005) Then T1 = T1Old
            If Not ChangedAlotDouble(P1, P1Old, 0.000005) Then P1 = P1Old
            If Not ChangedAlotDouble(Z1, Z1old, 0.000005) Then Z1 = Z1old
            If Not ChangedAlotDouble(GAMMA, GAMMA_Save, 0.000005) Then GAMMA = GAMMA_Save

            'ChangedAlotDouble (a, b, diff)
            ' Return true if the 2 doubles are DIFFERENT by more than DIFF

        ElseIf Iterations > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(-Pipe, "Mach Number", 218, [error], e1)
        End If

    End Sub

    ''' <summary>
    ''' Leg, NewFlow and MachChoke are ByRef. NewFlow is replaced by the recomputed leg flow
    ''' whenever the choke state is evaluated, and LocalChokeStatusChange is only ever set to True
    ''' here, never cleared.
    ''' </summary>
    Public Sub CheckChokedFlow(ByRef Leg As Integer, ByRef NewFlow As Double, _
                               ByRef LocalChokeStatusChange As Boolean, _
                               Optional ByRef MachChoke As Single = 0.99)
        '
        'This routine checks for choked flow at a network leg outlet
        Dim FirstJctIndex As Integer 'The first junction index number in the leg that usually has multiple open legs attached
        Dim LastPipeIndex As Integer 'The last pipe index number in the leg
        Dim JctIndex As Integer 'The junction index number for the CdA element at the end of the orifice leg
        Dim PipeEnd As Integer 'The end of the pipe connected to the junction
        Dim LaterallyChoked As Boolean 'Boolean variable that denotes that the flow is laterally choked from the junction at the end of the orifice leg into the declaring pipe.
        Dim TempChoke As Boolean
        Dim FirstChokedPipe As Integer
        Dim CalcDP As Double
        Dim LastChokeParam As ChokeParams

        With SolverLegObj(Leg)

            'If the leg is not an orifice leg then exit the subroutine.
            If .LegType > 0 Then
                Exit Sub
            End If

            'FIND AN ORIFICE NETWORK LEG='S LAST PIPE
            '-------------------------------------------
            'Find the last Junction and the upstream pipe according to whether
            'flow is going into or out of orifice leg. Store in LastPipeIndex.
            'IT IS VERY IMPORTANT TO FIND THE LAST PIPE END AS OPPOSED TO THE LAST JUNCTION
            'BECAUSE THE PREVIOUS TEE IN THE MULTIPLE PIPE ORIFICE LEG CAN HAVE MULTIPLE OPEN LEGS ATTACHED AND
            '1) IT CANNOT BE CONCLUDED WHETHER THE DECLARING PIPE CAN CHOKE WITH RESPECT TO A MACH FLAG FROM A SUBSEQUENT TEE THAT COULD
            'BE FURTHER DOWNSTREAM THAN 'A PIPE IS FROM ANOTHER TEE IN THE MULTIPLE LEGS IF THE LEG IS FLOWING INTO-OUT OF AN ORIFICE LEG
            '2) UNSTABLE/OSCILLATORY RESULTS WILL OCCUR WITH DECLARING OF CHOKED FLOW IF THE LAST TEE IS MODELLED AS A DIFFERENTIAL ORIFICE WITH THE APPROACH
            'OF USING A HIGHER MACH CHECK FROM ANY TEE IN THE SUBSEQUENT LEG WHERE FLOW CAN GO EITHER WAY AND CHOKED FLOW IS CENTERED UPON THAT MULTIPLE PIPE
            'LEG OUT OF AN ORIFICE SHORT LEG WHERE THE FIRST MULTIPLE PIPE LEG TEE (UPSTREAM) WOULD HAVE THE HIGHEST MACH CHECK DECLARED EITHER THROUGH DEVIATION
            'ROUTINE OR ROUGH INITIALIZATION WHEN A LOCAL VALUE HAS NOT BEEN ATTAINED OF THE MACH NUMBER
            'Mach check for declaring at the last pipe end/junction/tee of an orifice leg to see if the declaring pipe would be at sonic conditions

            If NewFlow >= 0# Then 'if the leg is in the orifice leg in the direction of positive flow (into-out of an orifice leg)
                FirstJctIndex = .FirstJctIndex
                JctIndex = .LastJctIndex
                LastPipeIndex = .LastPipeIndex(False)
            Else
                FirstJctIndex = .LastJctIndex
                JctIndex = .FirstJctIndex
                LastPipeIndex = .PipeIndex(1)
            End If

            'Return the end of the pipe connected to the junction, i.e. less than the number pipe divisions.
            PipeEnd = FindPipeEndpoint(LastPipeIndex, JctIndex)

            LastChokeParam = .ChokeStatus

            ' Select Case takes the first matching case, so any status at or below 1 gets the full
            ' choke test even if it equals a later named value.
            Select Case LastChokeParam

                Case Is <= 1

                    'Check to see if the flow is choked.
                    LegCalcKnownMdot(Leg, NewFlow, CalcDP, TempChoke, 0, MachChoke, True)
                    SetPipesChokeStatus(Leg, 0, 0)

                    If TempChoke Then

                        NewFlow = LegCalcKnownDP(Leg)
                        LocalChokeStatusChange = True

                        ' The leg is promoted to unique choke only when its first choked pipe is
                        ' the last pipe. The first junction must also be type 2 or 4, or be type
                        ' 16 or an exit type with LegType below 8 and exactly one open leg.
                        If .ChokeStatus = ChokeParams.CHOKED_REGULAR Then

                            FirstChokedPipe = FindFirstChokedPipeInLeg(Leg)
                            If FirstChokedPipe = LastPipeIndex Then
                                If JctObj(FirstJctIndex).JctType = 2 Or JctObj(FirstJctIndex).JctType = 4 Then
                                    .ChokeStatus = ChokeParams.CHOKE_UNIQUE
                                ElseIf (JctObj(FirstJctIndex).JctType = 16 Or _
                                    Is_Exit_Type(FirstJctIndex)) And .LegType < 8 And _
                                    JctObj(FirstJctIndex).NumOpenLegsAtJct = 1 Then
                                    .ChokeStatus = ChokeParams.CHOKE_UNIQUE
                                End If
                            End If
                        End If

                    End If

                Case ChokeParams.CHOKED_REGULAR

                    ' flow in the leg is already choked, so check to see if the
                    ' flow is still choked.

                    SetPipesChokeStatus(Leg, 0, 0)
                    NewFlow = LegCalcKnownDP(Leg)
                    If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

                    If .ChokeStatus = ChokeParams.CHOKED_REGULAR Then

                        FirstChokedPipe = FindFirstChokedPipeInLeg(Leg)
                        If FirstChokedPipe = LastPipeIndex Then
                            If JctObj(FirstJctIndex).JctType = 2 Or JctObj(FirstJctIndex).JctType = 4 Then
                                .ChokeStatus = ChokeParams.CHOKE_UNIQUE
                            ElseIf (JctObj(FirstJctIndex).JctType = 16 Or _
                                Is_Exit_Type(FirstJctIndex)) And .LegType < 8 And _
                                JctObj(FirstJctIndex).NumOpenLegsAtJct = 1 Then
                                .ChokeStatus = ChokeParams.CHOKE_UNIQUE
                            End If
                        Else

                            'find the upstream pressures for the known flow
                            Do
                                UpdateTimer()
                                FindUpPressure_KnownMdot(NewFlow, Leg, FirstChokedPipe)
                                If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                            Loop Until FirstChokedPipe = 0
                        End If

                    Else

                        .ChokeStatus = ChokeParams.UNCHOKED
                        LocalChokeStatusChange = True

                        'NOTE: THE FLOW IS UNCHOKED AND THE STAGNATION PRESSURE
                        'FIX WOULD NORMALLY BE FLOATING WITH THE LAST POINT PRESSURE BUT
                        'IF THE LEG HAS A MASS FLOW FIX THE FLOATING PRESSURE ON THE LAST
                        'INDEX IN THE SOLVER BOUNDARY POINTS ARRAY WILL BE CHANGED IN SUBROUTINE FINDMFIX.
                        'The last stagnation pressure would be an unknown and the mass flow would be known.

                    End If

                Case ChokeParams.CHOKE_UNIQUE
                    'the leg is already unique choked (it can only have one choked pipe).
                    'Check whether the flow at the end junction of the leg is still choked.

                    NewFlow = .FlowLeg
                    LaterallyChoked = True
                    If JctObj(JctIndex).JctType = 16 And JctObj(JctIndex).NumOpenLegsAtJct = 1 And _
                        JctObj(JctIndex).CdASolverExists() Then
                        'KNOWN ANSWER:
                        If Not JctObj(JctIndex).JSpray.IsChoked Then LaterallyChoked = False
                    ElseIf Is_Exit_Type(JctIndex) And JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                        ' For an exit junction the pipe tested is the junction's first pipe, not
                        ' LastPipeIndex, and PipeEnd is recomputed for that pipe.
                        FirstChokedPipe = JctObj(JctIndex).PipeIndex(1)
                        PipeEnd = FindPipeEndpoint(FirstChokedPipe, JctIndex)
                        With PipeObj(FirstChokedPipe)

                            ' Above MachChoke the pipe end is taken as still choked without
                            ' calling IsFlowChokedAtJct.
                            If .OutputMachNumber(PipeEnd) <= MachChoke Then
                                'KNOWN ANSWER:
                                If Not IsFlowChokedAtJct(JctIndex, FirstChokedPipe, _
                                                        NewFlow, _
                                                        .OutputTemperatureStag(PipeEnd), _
                                                        .OutputPressureStag(PipeEnd), _
                                                        JctObj(JctIndex).CdASolver(False), _
                                                        .OutputGamma(PipeEnd), _
                                                        .OutputZ(PipeEnd), _
                                                        .OutputRg(PipeEnd), _
                                                        .OutputMachNumber(PipeEnd)) Then LaterallyChoked = False
                            End If
                        End With

                    Else

                        ' In a differential orifice leg, choke holds only while the pipe-end
                        ' stagnation pressure exceeds the junction's. The jump to Skip390 just
                        ' leaves LaterallyChoked True.
                        If PipeObj(LastPipeIndex).OutputPressureStag(PipeEnd) > JctObj(JctIndex).OutputPressureStag Then

                            'flow is choked in a differential orifice leg
                            GoTo Skip390

                        Else

                            'KNOWN ANSWER:
                            LaterallyChoked = False

                        End If
Skip390:

                    End If

                    If Not LaterallyChoked Then

                        ' if it is not choked, then unchoke the leg.
                        .ChokeStatus = ChokeParams.UNCHOKED
                        LocalChokeStatusChange = True
                        'NOTE: THE FLOW IS UNCHOKED AND THE STAGNATION PRESSURE
                        'FIX WOULD NORMALLY BE FLOATING WITH THE LAST POINT PRESSURE BUT
                        'IF THE LEG HAS A MASS FLOW FIX THE FLOATING PRESSURE ON THE LAST
                        'INDEX IN THE SOLVER BOUNDARY POINTS ARRAY WILL BE CHANGED IN SUBROUTINE FINDMFIX.
                        'The last stagnation pressure would be an unknown and the mass flow would be known.

                    End If

            End Select

        End With

    End Sub

End Module
