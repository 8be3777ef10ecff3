Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Module SOLVMOD2

    ''' <summary>
    ''' Marches one element from station 1 to station 2. Given the Mach numbers at both ends, it
    ''' solves for the element length DX that gives that Mach change, then moves the end-2
    ''' stagnation enthalpy for heat transfer and elevation and derives the end-2 state from it.
    ''' Callers must check SolverError afterwards.
    ''' </summary>
    Private Sub PerformMachMarchWithHeatTransferFlowCalc(ByVal Pipe As Integer, ByVal Mdot_pipe As Double, ByRef M1 As Double, ByRef M2 As Double, ByRef gamma1 As Double, ByRef GAMMA2 As Double, ByRef CP1 As Single, ByRef Z1 As Double, ByRef Z2 As Double, ByRef Po_2 As Double, ByRef To_1 As Double, ByRef To_2 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef Ho_1 As Double, ByRef Ho_2 As Double, ByRef P1 As Double, ByRef P2 As Double, ByRef DX As Double, ByRef F1 As Single, ByRef U1_Overall As Single, ByRef H1_internal As Single, ByRef d_El As Double, ByRef GravityTermUsed As Boolean, ByRef LocalGravity As Double)
        Dim A As Double
        Dim B, Bb As Double
        'THIS IS THE MACH MARCH ROUTINE
        Dim Cvp As Double 'Specific volume * Cp
        Dim GradZ As Double 'Slope of the compressibility
        Dim Kmod As Double 'Kinetic energy coefficient
        Dim GamavgGRav As Double 'Average of gamma1 and gamma2
        Dim Grav As Double 'Gravity factor
        Dim Pavg As Double, Tavg As Double
        Dim Mavg As Double
        Dim z_avg As Double
        Dim TWall(6) As Double
        Dim L As Double

        'Adding UhEl and HablInt to facilitate elbow delta h and delta P inputs
        U1_Overall = 0
        H1_internal = 0

        L = GlobalMod.PipeObj(Pipe).OutputRg(1)

        GamavgGRav = CommonNumbers.Avg_D(gamma1, GAMMA2)

        Cvp = F_To(M1, M2, GamavgGRav)
        'changed to call F_To from inline to make code more readable, 9/10/98

        Kmod = F_f(M1, M2, GamavgGRav)
        GradZ = F_gamma(M1, M2, GamavgGRav) 'changed to call F_Gamma from inline to make code more readable, 9/10/98
        Grav = F_Gravity(M1, M2, GamavgGRav)

        ' Bb is only assigned here. Without the gravity term it stays 0 and drops out of every DX
        ' denominator below.
        If GravityTermUsed Then
            'this calculates the term that arrises from the conversion of pressure energy to kinetic energy
            'in the presence of gravitational change... it does not account for the enthalpy changes due
            'to changes in elevation, which is handled elsewhere
            Mavg = CommonNumbers.Avg_D(M1, M2)
            Dim GravTerm As Double
            ' Sign(Mdot_pipe) is read before Mdot_pipe is made positive below, so reverse flow
            ' flips the sign of the gravity term. Moving the Abs above this line would make the
            ' elevation term ignore flow direction.
            GravTerm = Grav * LocalGravity * Sign(Mdot_pipe) * GlobalMod.PipeObj(Pipe).SinePipe
            Dim Z1Term As Double, Z2Term As Double
            Dim ZTermAvg As Double
            Z1Term = T1 * Z1
            Z2Term = T2 * Z2
            ZTermAvg = CommonNumbers.Avg_D(Z1Term, Z2Term)
            Bb = GravTerm / (ZTermAvg * L) * 0.00128506746
        End If

        ' Mdot_pipe is ByVal, so this only affects this call. From here on the heat terms divide
        ' by it, so a zero flow is not usable.
        Mdot_pipe = Abs(Mdot_pipe)
        ' An unset end-2 value (0) falls back to end 1 so the averages below are not halved.
        ' Example: T1 = 500 with T2 = 0 would otherwise give Tavg = 250.
        If T2 = 0 Then T2 = T1
        If P2 = 0 Then P2 = P1
        If To_2 = 0 Then To_2 = To_1

        ' z_avg holds the mean of To_1 and To_2. It is a stagnation temperature, used to scale the
        ' heat terms.
        z_avg = CommonNumbers.Avg_D(To_1, To_2)
        Tavg = CommonNumbers.Avg_D(T1, T2)
        Pavg = CommonNumbers.Avg_D(P1, P2)

        '
        CP1 = Cp_Arrow(Pipe, Tavg, Pavg)
        ' A property failure leaves CP1 unusable, so this returns before any DX is formed. Other
        ' error values fall through.
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then
            Exit Sub
        End If

        'this solves for the length between the pipe nodes given the heat transferred
        Select Case GlobalMod.PipeObj(Pipe).HeatTransferModel

            Case GlobalMod.HeatTransferModelEnum.HEAT_FLUX
                With GlobalMod.PipeObj(Pipe)
                    ' The numerator is the Mach-change term, made from the logs of the M, Z and
                    ' gamma ratios. The denominator sums heat, friction (Kmod*F1/D) and gravity
                    ' per foot. M1, Z1 and gamma1 must be nonzero for the logs. DX comes out
                    ' negative when the numerator and denominator have opposite signs.
                    DX = (2 * Log(M2 / M1) - Cvp * Log(Z2 / Z1) - GradZ * Log(GAMMA2 / gamma1)) / (Cvp * .PipeHeatFlux * .Perimeter(GlobalMod.diaChangeEnum.diaSolver) * .HTAreaRatio / (Mdot_pipe * CP1 * z_avg) + Kmod * F1 / .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) + Bb)
                    ' Only the heat added is limited, not DX itself. A negative DX adds no heat,
                    ' and a DX longer than the pipe adds the heat of the whole pipe length.
                    If (DX >= 0 And DX <= .LengthTotalFeet) Then
                        'this calculates the enthalpy at the end of the element
                        Ho_2 = Ho_1 + .PipeHeatFlux * DX * .Perimeter(GlobalMod.diaChangeEnum.diaSolverReduced) * .HTAreaRatio / Mdot_pipe
                    ElseIf DX < 0 Then
                        Ho_2 = Ho_1
                    ElseIf DX > .LengthTotalFeet Then
                        Ho_2 = Ho_1 + .PipeHeatFlux * .LengthTotalFeet * .Perimeter(GlobalMod.diaChangeEnum.diaSolverReduced) * .HTAreaRatio / Mdot_pipe
                    End If

                    ' AT THIS POINT DO THE ELEVATION ENTHALPY CHANGE
                    Ho_2 = Ho_2 - d_El * LocalGravity * 0.00128506746
                End With

            Case GlobalMod.HeatTransferModelEnum.HEAT_ADDITION
                With GlobalMod.PipeObj(Pipe)
                    ' This is the same balance as the heat-flux case, with PipeHeatRate spread
                    ' evenly along the pipe. Example: a rate of 1000 on a 100 ft pipe gives 10 per
                    ' foot, and DX = 25 adds 250*HTAreaRatio/Mdot_pipe.
                    DX = (2 * Log(M2 / M1) - Cvp * Log(Z2 / Z1) - GradZ * Log(GAMMA2 / gamma1)) / (Cvp * (.PipeHeatRate / .LengthTotalFeet) * .HTAreaRatio / (Mdot_pipe * CP1 * z_avg) + Kmod * F1 / .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) + Bb)
                    If ((DX >= 0) And (DX <= .LengthTotalFeet)) Then
                        'this calculates the enthalpy at the end of the element
                        Ho_2 = Ho_1 + .PipeHeatRate * (DX / .LengthTotalFeet) * .HTAreaRatio / Mdot_pipe
                    ElseIf DX < 0 Then
                        Ho_2 = Ho_1
                    ElseIf DX > .LengthTotalFeet Then
                        Ho_2 = Ho_1 + .PipeHeatRate * .HTAreaRatio / Mdot_pipe
                    End If
                    ' AT THIS POINT DO THE ELEVATION ENTHALPY CHANGE
                    Ho_2 = Ho_2 - d_El * LocalGravity * 0.00128506746
                End With

            Case GlobalMod.HeatTransferModelEnum.AMBIENT_PIPE_HEAT, GlobalMod.HeatTransferModelEnum.BARE_SURFACE_HEAT
                With GlobalMod.PipeObj(Pipe)
                    'find wall temperature profile
                    Dim reynolds As Double 'Reynolds Number
                    Dim deltaH As Double 'delta h between end conditions
                    Dim tempmdot As Double
                    Dim rhoL As Double, rhov As Double 'Liquid and Vapor Density
                    Dim bx As Double 'Prantl Number

                    Dim mdot As Double
                    mdot = Mdot_pipe
                    rhoL = 0
                    rhov = 0
                    tempmdot = 0
                    bx = 0
                    reynolds = Re_Arrow(Pipe, mdot, Tavg, Pavg, False, False, rhoL, rhov, tempmdot, bx)
                    ' F1 is ByRef and is replaced here for this model only. It becomes the
                    ' friction factor plus the pipe K factor spread as K*D/L. Example: K = 0.5, D
                    ' = 0.5 ft and L = 100 ft add 0.0025.
                    F1 = (f_factor(Pipe, mdot, reynolds, False, -1, True) + GetPipeKFactor(Pipe, -1.2201901E+20F) * .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / .LengthTotalFeet)
                    CalcWallTemperatureProfile(Pipe, Mdot_pipe, z_avg, Pavg, .AmbientTemperatureDegR, TWall, U1_Overall, H1_internal)
                    'enter to calc net enthalpy for this element with user input u value
                    'change U from induct to match wall temp * Pi * t / (m * cp)
                    A = U1_Overall * .Perimeter(GlobalMod.diaChangeEnum.diaSolver) / (3600 * Mdot_pipe * CP1)
                    ' B is positive when ambient is hotter than the mean stagnation temperature,
                    ' and negative when cooler.
                    B = Cvp * A * (.AmbientTemperatureDegR / z_avg - 1)

                    DX = (2 * Log(M2 / M1) - Cvp * Log(Z2 / Z1) - GradZ * Log(GAMMA2 / gamma1)) / (B + Kmod * F1 / .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) + Bb)
                    'FOLLOWING IS SURFACE TEMP CONST U MODEL
                    If DX > 0 Then
                        ' To_2 relaxes exponentially toward ambient. Example: ambient 500, To_1
                        ' 600 and A*DX = 0.1 give To_2 = 500 + 100*e^-0.1, about 590.5.
                        To_2 = .AmbientTemperatureDegR + (To_1 - .AmbientTemperatureDegR) * (Exp(-A * DX))
                        ' deltaH is multiplied and then divided by Mdot_pipe, so the net change in
                        ' Ho is CP1*(To_2 - To_1).
                        deltaH = Mdot_pipe * CP1 * (To_2 - To_1)
                        Ho_2 = Ho_1 + deltaH / Mdot_pipe
                        ' AT THIS POINT DO THE ELEVATION ENTHALPY CHANGE
                        Ho_2 = Ho_2 - d_El * LocalGravity * 0.00128506746
                    Else
                        To_2 = To_1
                        Ho_2 = Ho_1
                    End If

                End With

        End Select

        'this calls the routine to get currently known properties given mass flow and enthalpy
        'note should modify the routine to get t1 and p1 from h1 and p1 to make program faster
        CalcProp_Known_Ho_M(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA2)
        If SolverError <= SolverErrorEnum.PROPERTY_ERROR Then Exit Sub


    End Sub


    'this sets the pipe index and the point on that pipe (end of pipe) to assign the information from a jct loss to a segment/point
    'new jun 2011
    Private Sub PipeIndexAndEndPointForJctKFactor(ByRef ConnectingPipeIndex As Integer, ByRef jct As Integer, ByRef PipeIndexForJctKFactor As Integer, ByRef PipeIndexEndPointForJctKFactor As Integer)
        With GlobalMod.JctObj(jct)
            If .NumLegsAtJct = 1 Or .JctType = GlobalMod.JunctionTypeEnum.JBranch Or .JctType = GlobalMod.JunctionTypeEnum.JTank Or .JctType = GlobalMod.JunctionTypeEnum.JFlowBdy Or .JctType = GlobalMod.JunctionTypeEnum.JFlowKnown Or .JctType = GlobalMod.JunctionTypeEnum.JPresKnown Or .JctType = GlobalMod.JunctionTypeEnum.JRigContactLiq Or .JctType = GlobalMod.JunctionTypeEnum.JSource Then
                'if there is only one leg... then do not midpoint the loss... just assign it to the leg as there is no choice
                'also ... if any of the connecting points are branches, reservoirs or flow/pressure boundaries DON'T MIDPOINT it.... just assign the loss to the single pipe at that point
                PipeIndexForJctKFactor = ConnectingPipeIndex
                ' End 1 when the jct sits at the pipe's first end; any other case is taken as end
                ' 2.
                If GlobalMod.PipeObj(ConnectingPipeIndex).JctIndexAtPipeEnd(1) = jct Then
                    PipeIndexEndPointForJctKFactor = 1
                Else
                    PipeIndexEndPointForJctKFactor = 2
                End If
            ElseIf .PipeIndex(1) = ConnectingPipeIndex Then
                PipeIndexForJctKFactor = .PipeIndex(2)
                ' A positive signed index puts the jct at that pipe's end 2.
                If .PipeIndexSigned(2) > 0 Then
                    PipeIndexEndPointForJctKFactor = 2
                Else
                    PipeIndexEndPointForJctKFactor = 1
                End If
            Else
                PipeIndexForJctKFactor = .PipeIndex(1)
                If .PipeIndexSigned(1) > 0 Then
                    PipeIndexEndPointForJctKFactor = 2
                Else
                    PipeIndexEndPointForJctKFactor = 1
                End If

            End If
        End With

    End Sub

    'This function detects if a pipe is actually flowing INTO a jct... or out of it and returns the index of it if it is

    Private Function PipePhysicallyFlowsIntoJct(ByRef JctIndex As Integer) As Integer
        'detected that if there are one in the RC report when solving in the jct, and only one in the jct endpoint...
        'then you can use the pipe outlet conditions of that piup... that will equal the rc report.....
        'if all pipes connected to the jct are physically flowing into it, rather than out of it, then the tanks
        'reload value can work...
        'in all other cases, when there are 2 or more pipes flowing into, or out of the jct... then you cannot use the
        'reload value, as it will conflict with the jumpers and the rc reports
        'now see if only one pipe is flowing away from the jct
        'only to remain consistent with pre-existing solver, if a Tank is specified, only look at flows INTO tank...
        'ignore bleeds, which are accounted for through the bleeds already

        'NO.... 4/13/12 rewrote solver to always calculate...

        Dim J As Integer

        Dim NumPipesFlowInto As Integer
        Dim PipeIndexOfPipeFlowToJct As Integer
        With GlobalMod.JctObj(JctIndex)
            For J = 1 To .NumLegsAtJct
                Dim LegIndex As Integer
                LegIndex = .LegsAtJct(J)
                ' Flow enters the jct when the leg's orientation sign matches its flow sign. A
                ' zero-flow leg never matches, and legs of type 8 or above are skipped.
                If Sign(.LegsAtJctSigned(J)) = Sign(SolverLegObj(LegIndex).FlowLeg) And SolverLegObj(LegIndex).LegType < 8 Then
                    'this is the only case in which the flow physically is flowing into the jct
                    NumPipesFlowInto += 1
                    ' A positive leg enters through its last pipe, a negative leg through its
                    ' first.
                    If .LegsAtJctSigned(J) > 0 Then
                        PipeIndexOfPipeFlowToJct = SolverLegObj(LegIndex).LastPipeIndex(False)
                    Else
                        PipeIndexOfPipeFlowToJct = SolverLegObj(LegIndex).PipeIndex(1)
                    End If
                End If
            Next J
        End With
        If NumPipesFlowInto <> 1 Then
            PipeIndexOfPipeFlowToJct = 0
        End If

        PipePhysicallyFlowsIntoJct = PipeIndexOfPipeFlowToJct

    End Function

    'this function finds the outlet stagnation pressure given static pressure
    Private Function Po_From_Ho_P(ByRef jct As Integer, ByRef Leg As Integer) As Integer
        Dim PipeIndexToJct As Integer 'STORES THE INDEX OF THE PIPE FLOWING TO THE JUNCTION
        Dim FirstEndPointToJct As Integer '1 for 1st endpoint 2 for 2
        Dim RgToJct As Double
        Dim ZToJct As Double
        Dim GammaToJct As Double
        Dim MToJct As Double
        Dim TempStatic As Double
        Dim PoInTmp, PstatTemp As Double
        Dim MachCrib As Double 'CRITICAL MACH NUMBER

        'FIND THE UPSTREAM PIPE FLOWING INTO THIS JUCTION
        PipeIndexToJct = GlobalMod.JctObj(jct).PipeIndex(1)

        'GET THE ENDPOINT THAT LOCATES THE JUNCTION
        FirstEndPointToJct = FindPipeEndpoint(PipeIndexToJct, jct)

        Dim PipeToJct As CPipe = GlobalMod.PipeObj(PipeIndexToJct)
        With PipeToJct
            RgToJct = .OutputRg(1)
            MToJct = .OutputMachNumber(FirstEndPointToJct)
            ZToJct = .OutputZ(FirstEndPointToJct)
            GammaToJct = .OutputGamma(FirstEndPointToJct)
        End With
        'Note that if mass through the pipe and the jct are not the same,
        'you need to use the RG and Z from the pipe mass flow, as it is critical that the proper properties are used in the solver... this account for
        'the transport phases change within the pipe
        CalcProp_Known_Ho_P(PipeIndexToJct, SolverLegObj(Leg).FlowLeg, PoInTmp, TempStatic, GlobalMod.PipeObj(PipeIndexToJct).OutputEnthalpyStag(FirstEndPointToJct), GlobalMod.JctObj(jct).OutputPressureStatic, PstatTemp, MToJct, ZToJct, GammaToJct)
        ' Any solver error returns at once and leaves the jct outputs untouched.
        If SolverError <> SolverErrorEnum.NO_ERRORS Then Return SolverError

        'calc critical mach number
        'put here to speed up calcs
        'dont calc every time through...
        If GlobalMod.PipeObj(PipeIndexToJct).HeatTransferModel = GlobalMod.HeatTransferModelEnum.ISOTHERMAL_TEMP Or AllPipesIsothermal Then
            'in this case the flow is restricted... so the math won't like a choke...  calc velocity vs convergent increment

            MachCrib = 1 / GammaToJct ^ 0.5 * SONIC_MACH_NUMBER 'previous velocity/sonic velocity in arrow
            'mach num must be less than speed of sound, or mt will choke....backup with slider
        Else
            'if choked, mt model works fine...
            'changed 87 to 99, 9/20/98
            MachCrib = SONIC_MACH_NUMBER 'previous velocity/sonic velocity in arrow 'constant should be large enough, while ensuring that mach num is always below 1, 99, 8/20/98
        End If


        'mach number in pipe will equal mach number in jct... if it is less than mach 1, and converge if
        'greater than mach 1 (choked)
        If MToJct < MachCrib Then

            'properly set pressure and temperature
            Dim TheJct As CJctCommon = GlobalMod.JctObj(jct)

            TheJct.OutputPressureStag = PoInTmp

            'velocity in jct
            Dim VelSoundJct As Double
            ' VelSoundJct holds the flow velocity, which is Mach times the sound speed.
            VelSoundJct = MToJct * a_sonic(PipeIndexToJct, PstatTemp, TheJct.OutputPressureStatic, ZToJct, GammaToJct, RgToJct)

            ' Stagnation enthalpy is the static enthalpy plus the kinetic term 0.5*V^2 scaled by
            ' the constant.
            TheJct.OutputEnthalpyStag = H_From_T(TheJct.OutputTemperatureStatic, TheJct.OutputPressureStatic, PipeIndexToJct) + 0.5 * VelSoundJct ^ 2 / 25036.849038259825

            TheJct.OutputTemperatureStag = TStag(PipeIndexToJct, TheJct.OutputTemperatureStatic, TheJct.OutputPressureStatic, MToJct, GammaToJct, RgToJct, -1)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
            TheJct = Nothing
            'now added lim temp check to try and solve properties lower than the lower limit by looping... subsequent check
            'for lower limit will clear the iteration error on the way up

        End If

        Po_From_Ho_P = SolverError

    End Function
    ''' <summary>
    ''' Unless IgnoreTPLimits is set, the value is held between MinPressureLimit and
    ''' MaxPressureLimit. The minimum is checked last, so it wins if the limits cross.
    ''' </summary>
    Private Function PressureLimit(ByRef InTemp As Double) As Double
        PressureLimit = InTemp
        If IgnoreTPLimits Then Exit Function
        'this is called each time a static pressure is called... this insures th epressure is never outside the limits
        If InTemp > MaxPressureLimit Then PressureLimit = MaxPressureLimit
        If InTemp < MinPressureLimit Then PressureLimit = MinPressureLimit
    End Function

    'This function will get the static pressure from the pipe..., EndPoint > 0 for one end, or 0 for the average of both ends
    'Replaces pavgt 4/3/07
    Public Function PressureStaticInPipe(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double
        Dim PTemp As Double
        Dim TUnknown As Double

        Dim PipeObj As CPipe = GlobalMod.PipeObj(Pipe)
        Dim PipeObjEndPoint As CPipe = PipeObj


        If EndPoint > 0 Then
            'calculate the PStatic at one endpoint only
            PTemp = PipeObjEndPoint.OutputPressureStag(EndPoint)

            PressureStaticInPipe = PStatic(Pipe, PTemp, PipeObj.OutputMachNumber(EndPoint), PipeObj.OutputGamma(EndPoint), PipeObj.OutputRg(EndPoint), PipeObj.OutputTemperatureStag(EndPoint), PipeObj.OutputTemperatureStatic(EndPoint), -1)
            PipeObjEndPoint.OutputPressureStag(EndPoint) = PTemp


        Else
            PressureStaticInPipe = 0.5 * (PStatic(-1, _
                                      PipeObjEndPoint.OutputPressureStag(1), _
                                      PipeObj.OutputMachNumber(1), _
                                      PipeObj.OutputGamma(1), _
                                      PipeObj.OutputRg(1), _
                                      TUnknown, _
                                      TUnknown, -1) + _
                                      PStatic(-1, _
                                      PipeObjEndPoint.OutputPressureStag(2), _
                                      PipeObj.OutputMachNumber(2), _
                                      PipeObj.OutputGamma(2), _
                                      PipeObj.OutputRg(1), _
                                      TUnknown, _
                                      TUnknown, -1))


        End If

        PipeObj = Nothing
    End Function
    ''' <summary>
    ''' Reads the inlet state from end 2 of PipeIndex(1). A two-pipe jct with negative flow uses end
    ''' 1 of PipeIndex(2) instead.
    ''' </summary>
    Private Function ReynoldsValve(ByRef JctIndex As Integer, ByRef mdot As Double) As Single
        Dim KSumForRe As Single


        Dim Velocity As Single
        Dim DiameterOut As Single, Diameter As Single
        Const MuWater As Single = 890 'VISCOSITY OF WATER
        Const StdLength As Single = 0.076
        Dim k As Single 'KINEMATIC VISCOSITY
        Dim AreaOut As Single, AreaIn As Single
        Dim PipeInLeg As Integer 'THE PIPE CONNECTED TO THE LEG IN.
        Dim P1 As Double, T1 As Double 'PRESSURE AND TEMPERATURE

        'if there is no valve coefficient here, than return zero

        KSumForRe = 0

        Dim j As Integer
        j = GlobalMod.JctObj(JctIndex).PipeIndex(1)
        PipeInLeg = 2
        'set pipe index to second index so that negative or positive all cases
        If GlobalMod.JctObj(JctIndex).NumberOfPipes = 2 Then
            If mdot < 0 Then
                j = GlobalMod.JctObj(JctIndex).PipeIndex(2)
                PipeInLeg = 1
            End If
        End If

        'now the variable j has been assigned
        'either way, pipeinleg will equal at the jct, either side...

        AreaIn = 1
        AreaOut = 1
        'need to get area from jtank, not JctArea
        'as JctArea is NOT type sensitive, only pipeid type of same diameter, 1/3/05
        If GlobalMod.JctObj(JctIndex).JctType = JunctionTypeEnum.JControlValve Then
            If GlobalMod.JctObj(JctIndex).JValve.FD > 0 Then
                AreaIn = GlobalMod.JctObj(JctIndex).JValve.FD
            End If
            If GlobalMod.JctObj(JctIndex).JValve.FL > 0 Then
                AreaOut = GlobalMod.JctObj(JctIndex).JValve.FL * GlobalMod.JctObj(JctIndex).JValve.FLMultiplier
            End If
            KSumForRe = GlobalMod.JctObj(JctIndex).JValve.LossValue(GlobalMod.diaChangeEnum.diaInput) * GlobalMod.JctObj(JctIndex).JValve.LossMultiplierValue
        ElseIf GlobalMod.JctObj(JctIndex).JctType = JunctionTypeEnum.JCheckValve Then
            If GlobalMod.JctObj(JctIndex).JCheckValve.FD > 0 Then
                AreaIn = GlobalMod.JctObj(JctIndex).JCheckValve.FD
            End If
            If GlobalMod.JctObj(JctIndex).JCheckValve.FL > 0 Then
                AreaOut = GlobalMod.JctObj(JctIndex).JCheckValve.FL * GlobalMod.JctObj(JctIndex).JCheckValve.FLMultiplier
            End If
            KSumForRe = GlobalMod.JctObj(JctIndex).JCheckValve.LossValue(GlobalMod.diaChangeEnum.diaInput) * GlobalMod.JctObj(JctIndex).JCheckValve.LossMultiplierValue
        ElseIf GlobalMod.JctObj(JctIndex).JctType = JunctionTypeEnum.JRelief Then
            If GlobalMod.JctObj(JctIndex).JReliefValve.FD > 0 Then
                AreaIn = GlobalMod.JctObj(JctIndex).JReliefValve.FD
            End If
            If GlobalMod.JctObj(JctIndex).JReliefValve.FL > 0 Then
                AreaOut = GlobalMod.JctObj(JctIndex).JReliefValve.FL * GlobalMod.JctObj(JctIndex).JReliefValve.FLMultiplier
            End If
            KSumForRe = GlobalMod.JctObj(JctIndex).JReliefValve.LossValue(GlobalMod.diaChangeEnum.diaInput) * GlobalMod.JctObj(JctIndex).JReliefValve.LossMultiplierValue
        ElseIf GlobalMod.JctObj(JctIndex).JctType = JunctionTypeEnum.JValve Then
            KSumForRe = GlobalMod.JctObj(JctIndex).JControlValve.FullOpenLoss
            If KSumForRe <= 0 Then
                If GlobalMod.JctObj(JctIndex).JControlValve.OpenPctInfo.NumValidYDataPoints(1) > 0 Then
                    KSumForRe = GlobalMod.JctObj(JctIndex).JControlValve.OpenPctInfo.GetInterpolatedValue(100, 1, True, False)
                End If
            End If
        End If
        ' Velocity uses the fixed NORMAL_DENSITY, not the local state.
        Velocity = Abs(mdot) / (NORMAL_DENSITY / 0.06242796548856326 * 0.0006123952777777778)
        With GlobalMod.PipeObj(j)
            ' When stored static values are not positive, they are derived from the stagnation
            ' values.
            If .OutputTemperatureStatic(PipeInLeg) <= 0 Or .OutputPressureStatic(PipeInLeg) <= 0 Then
                GetPandTStatic(j, .OutputPressureStag(PipeInLeg), .OutputTemperatureStag(PipeInLeg), .OutputMachNumber(PipeInLeg), .OutputGamma(PipeInLeg), .OutputRg(PipeInLeg), P1, T1, -1)
            Else
                T1 = .OutputTemperatureStatic(PipeInLeg)
                P1 = .OutputPressureStatic(PipeInLeg)
            End If
            ' DiameterOut holds the viscosity returned by mu.
            DiameterOut = mu(j, T1, P1)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Function
            End If
            'viscosity
            k = DiameterOut / STP_DENSITY / 10.7639111056
            ' Converts the inside diameter from feet to inches.
            Diameter = .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / 0.08333333
        End With
        ' KSumForRe and AreaOut must be positive for the square root and the division.
        ReynoldsValve = StdLength * AreaIn * Velocity / (k * Sqrt(KSumForRe * AreaOut)) * ((((AreaOut * KSumForRe) ^ 2) / (MuWater * Diameter ^ 4) + 1) ^ (0.25))
    End Function
    'this function predicts density as a function of T and P.. rho = (int(10* p * M /(AT)) / 10)/1000 g/cc mass/volume PV = mRT
    'can pass a particular temperature, to get the density at a surface... returns density is kg/m3
    Public Function rho(ByRef Pipe As Integer, ByVal P1 As Double, ByVal T1 As Double, Optional ByRef Rg As Double = -1, Optional ByRef Z1 As Double = -1) As Double
        Dim NumSeps As Integer

        If Rg < 0 Then Rg = Rg_Prop(1)
        P1 = PressureLimit(P1)
        T1 = TemperatureLimit(T1)

        ' A positive Z1 bypasses the database entirely, for every source.
        If Z1 > 0 Then
            'check this for units... for density in kg/m3....
            rho = (P1 / (T1 * Z1 * Rg * 5.40395279239963))
            Exit Function
        End If
        Select Case SystemData.DatabaseSource
            Case 1 'MachTech database
                ' Z1 is ByRef, so the caller receives the computed compressibility.
                Z1 = Z(Pipe, P1, T1, 1)
                rho = (P1 / (T1 * Z1 * Rg * 5.40395279239963))
            Case 2 'Chempak database
                If Pipe >= 0 Then
                    AFTSetConcentrations(NumberOfPureFluids, Pipe, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                Else
                    AFTSetConcentrations(NumberOfPureFluids, Abs(Pipe), objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)
                End If
                'property 2 is the density
                rho = AFTGetChempakPropertyPT(2, P1, T1, 0, NumSeps, 0, True, 1)

            Case 4 'steam database
                rho = SteamCalcProp(FLUID.stmcalcPropEnum.stmcalcPressure, FLUID.stmcalcPropEnum.stmcalcTemperature, FLUID.stmcalcPropEnum.stmcalcDensity, P1, T1)

        End Select


    End Function
    'returns the overall pipe result of the requested output type, summed over the internal segments
    Public Function GetPipeInternalOutputVar(ByRef PipeIndex As Integer, ByRef OutType As Integer) As Double
        Dim Seg As Long
        Dim NumSegs As Long = ActualPipeResultsSegments(PipeIndex)
        Dim OutValue As Double = 0

        Select Case OutType
            Case 10
                ' Example: an inlet of 100 and an outlet of 90 give 10, or -10 with reverse flow.
                OutValue = InternalPipeResults(PipeIndex, 0).p - InternalPipeResults(PipeIndex, NumSegs).p
                If GlobalMod.PipeObj(PipeIndex).OutputFlowPipe < 0 Then
                    OutValue = -OutValue
                End If
            Case 21
                For Seg = 1 To NumSegs
                    OutValue += InternalPipeResults(PipeIndex, Seg).dp_hydro
                Next Seg
            Case 20
                For Seg = 1 To NumSegs
                    OutValue += InternalPipeResults(PipeIndex, Seg).dp_accel
                Next Seg
            Case 19
                For Seg = 1 To NumSegs
                    OutValue += InternalPipeResults(PipeIndex, Seg).dp_component
                Next Seg
            Case 18, 24
                For Seg = 1 To NumSegs
                    OutValue += InternalPipeResults(PipeIndex, Seg).dp_friction
                Next Seg
        End Select

        GetPipeInternalOutputVar = OutValue
    End Function
    'density from the pressure and temperature at an endpoint, or the average of both ends when EndPoint is 0
    Private Function DensityFromPT(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double
        Dim RhoEnd1 As Double
        Dim DensityConv As Single = 0.18504973F
        Dim PStat As Double, Rg As Double, TStat As Double

        With GlobalMod.PipeObj(Pipe)
            Rg = .OutputRg(1)
            If VelocityInPipe(Pipe, EndPoint) = 0 Then
                'no velocity, so static and stagnation conditions are the same
                If EndPoint = 0 Then EndPoint = 1
                DensityFromPT = DensityConv * .OutputPressureStag(EndPoint) / (.OutputTemperatureStag(EndPoint) * .OutputZ(EndPoint) * Rg)
            ElseIf EndPoint <> 0 Then
                GetPandTStatic(Pipe, .OutputPressureStag(EndPoint), .OutputTemperatureStag(EndPoint), .OutputMachNumber(EndPoint), .OutputGamma(EndPoint), Rg, PStat, TStat, -1)
                DensityFromPT = DensityConv * PStat / (TStat * .OutputZ(EndPoint) * Rg)
            Else
                GetPandTStatic(Pipe, .OutputPressureStag(1), .OutputTemperatureStag(1), .OutputMachNumber(1), .OutputGamma(1), Rg, PStat, TStat, -1)
                RhoEnd1 = PStat / (TStat * .OutputZ(1) * Rg)
                GetPandTStatic(Pipe, .OutputPressureStag(2), .OutputTemperatureStag(2), .OutputMachNumber(2), .OutputGamma(2), Rg, PStat, TStat, -1)
                DensityFromPT = DensityConv * 0.5 * (RhoEnd1 + PStat / (TStat * .OutputZ(2) * Rg))
            End If
        End With
    End Function
    'stagnation density at an endpoint, or the average of both ends when EndPoint is 0
    Public Function DensityStagnationInPipe(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double
        Dim RhoEnd1 As Double, RhoEnd2 As Double

        With GlobalMod.PipeObj(Pipe)
            If EndPoint > 0 Then
                ' This is the isentropic stagnation relation. Example: gamma 1.4 and M 0.5 give a
                ' factor of 1.05^2.5, about 1.130. Gamma must exceed 1.
                DensityStagnationInPipe = DensityStaticInPipe(Pipe, EndPoint) * (1 + (.OutputGamma(EndPoint) - 1) / 2 * .OutputMachNumber(EndPoint) ^ 2) ^ (1 / (.OutputGamma(EndPoint) - 1))
            Else
                RhoEnd1 = DensityStaticInPipe(Pipe, 1) * (1 + (.OutputGamma(1) - 1) / 2 * .OutputMachNumber(1) ^ 2) ^ (1 / (.OutputGamma(1) - 1))
                RhoEnd2 = DensityStaticInPipe(Pipe, 2) * (1 + (.OutputGamma(2) - 1) / 2 * .OutputMachNumber(2) ^ 2) ^ (1 / (.OutputGamma(2) - 1))
                DensityStagnationInPipe = 0.5 * (RhoEnd1 + RhoEnd2)
            End If
        End With
    End Function
    'static density from the mass flow and velocity, or from P and T when there is no flow
    Public Function DensityStaticInPipe(ByRef Pipe As Integer, ByVal EndPoint As Integer, Optional ByRef mdot As Double = -1.0E+20) As Double
        Dim FlowRate As Double, Velocity As Double
        Dim MinVelocity As Double = 0.0001

        With GlobalMod.PipeObj(Pipe)
            If mdot > -1.2157665459056929E+19 Then
                FlowRate = Abs(mdot)
            Else
                FlowRate = .OutputFlowPipe
            End If
            If EndPoint > 0 Then
                Velocity = Abs(VelocityInPipe(Pipe, EndPoint))
            Else
                Velocity = Abs(0.5 * (VelocityInPipe(Pipe, 1) + VelocityInPipe(Pipe, 2)))
            End If
            ' A near-zero velocity, or a flow rate of zero or less, falls back to the P and T
            ' density. This includes a negative OutputFlowPipe when mdot is omitted.
            If Velocity < MinVelocity Or FlowRate <= 0 Then
                DensityStaticInPipe = DensityFromPT(Pipe, EndPoint)
            Else
                DensityStaticInPipe = Abs(FlowRate / (.Area(GlobalMod.diaChangeEnum.diaSolverReduced) * Velocity))
            End If
        End With
    End Function
    'tracks a local iteration and reports it when the error has not improved for 20 passes
    Private Sub DetectLocalIteration(ByRef ObjNumber As Integer, ByRef IterProperty As String, ByRef RoutineID As Integer, ByRef LocalError As Double, ByRef LocalTolerance As Double, ByRef LocalCount As Integer, ByRef LocalMinimum As Double)
        If LocalCount < 0 Then
            LocalMinimum = LocalError
            LocalCount = 0
        ElseIf LocalError < LocalMinimum Then
            LocalMinimum = LocalError
            LocalCount = 0
        ElseIf LocalCount >= 20 Then
            SetLocalIterationStrings(ObjNumber, IterProperty, RoutineID, LocalError, LocalTolerance)
            LocalCount = -2
        Else
            LocalCount += 1
        End If
    End Sub
    'MUST HAVE A PIPE DEFINED FOR GAMMA CORRECTION TO CALC SINCE THIS MODULE GETS ALL INFO ONLY FROM NAD
    'this function will calculate the compressibility factor for any combination of p, t and n
    'used to fit poly in nad in the density to h curve near crit p, t
    Private Function GammaCorrection(ByRef Pipe As Integer, ByRef P1 As Double, ByRef T1 As Double, Optional ByRef Rg As Double = -1) As Double
        'This portion of the routine uses an imperical method of determining gamma along with a law of corresponding states
        'The result is a theoreticaly correct calculation of gamma.

        'Temporary variables for deriving pressure and density partials
        Dim DPa As Double
        Dim Pstar As Double
        Dim rhoPositiveT As Double
        Dim rhoNegativeT As Double

        'General constants
        Dim deltaP As Single

        ' Any runtime error in the differencing returns a correction of 1.
        On Error GoTo ErrHandler

        'NAD 1.4 OR EARLIER DID NOT HAVE TYPES LIKE ARROW... don't know what happens here... need to perform a check. should take user
        'input

        'check for directive to get proper results from database
        If SystemData.GammaAccuracy = 2 Then Return 1

        deltaP = 0.01 * P1
        If Rg < 0 Then
            If Pipe > 0 Then
                Rg = GlobalMod.PipeObj(Pipe).OutputRg(1)
            Else
                ' A Pipe index of zero or below takes Rg from pipe 1.
                Rg = GlobalMod.PipeObj(1).OutputRg(1)
            End If

        End If

        Dim rhoSS1 As Double
        rhoSS1 = 1 / rho(Pipe, P1, T1, Rg)
        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
        Pstar = P1 + deltaP
        DPa = P1 - deltaP

        rhoPositiveT = 1 / rho(Pipe, Pstar, T1, Rg) 'discounting user set value of z at jct, 6/7/99
        rhoNegativeT = 1 / rho(Pipe, DPa, T1, Rg)
        GammaCorrection = (-rhoSS1 / P1) * (Pstar - DPa) / (rhoPositiveT - rhoNegativeT)
        Exit Function

ErrHandler:
        Err.Number = 0
        GammaCorrection = 1
    End Function
    ''' <summary>
    ''' A user gamma above 1 with GammaSource 1 is returned as is, with no correction or limits.
    ''' Every other path is corrected and then held between 1.0001 and 3. A value below 1 becomes
    ''' 1.0001.
    ''' </summary>
    Public Function GammaInPipe(ByVal Pipe As Integer, ByVal T As Double, ByVal p As Double, ByRef CP1 As Single, Optional ByRef GetUncorrectedGamma As Boolean = False) As Double

        Dim NumSeps As Integer

        'allow setting of user gamma 4/7/2004
        If (SystemData.GammaSource = 1) And SystemData.GammaUser > 1 Then
            GammaInPipe = SystemData.GammaUser
        Else
            Select Case SystemData.DatabaseSource
                Case Is = 1 'MachTech database
                    Dim RG As Double
                    Dim GAM_RG As Double 'MODIFIED REF GAMMA ARRAY VALUE FOR A STREAM
                    RG = GlobalMod.PipeObj(1).OutputRg(1)
                    'call to calc will want to use an "actual" point on tank gam curve, even though
                    'gam correct may change due to specifics of this state, and hence reflect a point
                    'off of main gam curve/..use point on real gamma curve defined at jet source, 2/20/04
                    GAM_RG = CP1 / (CP1 - RG)
                    GammaInPipe = GAM_RG
                Case Is = 2 'Chempak database
                    AFTSetConcentrations(NumberOfPureFluids, Pipe, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                    'property 11 is gamma
                    GammaInPipe = AFTGetChempakPropertyPT(11, p, T, 0, NumSeps, 0, True, 1)
                Case Is = 4 'steam database
                    GammaInPipe = SteamCalcProp(FLUID.stmcalcPropEnum.stmcalcPressure, FLUID.stmcalcPropEnum.stmcalcTemperature, FLUID.stmcalcPropEnum.stmcalcGamma, p, T)
            End Select

            If GetUncorrectedGamma = False Then
                GammaInPipe = GammaCorrection(Pipe, p, T) * GammaInPipe
            End If
            If GammaInPipe < 1 Then GammaInPipe = 1.0001
            If GammaInPipe > 3 Then
                'had to MODIFIED to this as we move away from using temperature independant gamma
                'GAMMA CAN BE ANYTHING (GREATER THAN ONE, AND LESS THAN PERFECT GAMMA, OR ABOUT 3
                GammaInPipe = 3
            End If
        End If

    End Function
    'returns the index of the first jct that uses the mixture, or zero if none does
    Private Function GetAnyJctWhichUsesMixture(ByRef MixName As String) As Integer
        Dim jct As Integer
        Dim JctMixName As String

        GetAnyJctWhichUsesMixture = 0
        For jct = 1 To MaxJctIndex
            JctMixName = ""
            With GlobalMod.JctObj(jct)
                Select Case .JctType
                    Case JunctionTypeEnum.JTank
                        JctMixName = .JTank.FluidName
                    Case JunctionTypeEnum.JFlowKnown
                        JctMixName = .JFlowKnown.FluidName
                    Case JunctionTypeEnum.JPresKnown
                        JctMixName = .JPresKnown.FluidName
                    Case JunctionTypeEnum.JBranch
                        JctMixName = .JBranch.FluidName
                End Select
                If CommonStrings.RemoveEndParentheticalString(JctMixName) = MixName Then
                    'then this jct uses this flow stream
                    GetAnyJctWhichUsesMixture = jct
                    Exit For
                End If
            End With
        Next jct

    End Function

End Module
