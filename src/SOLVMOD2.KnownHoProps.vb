' Computes the state of the symmetric fluid (index 1 of the property arrays) in a pipe when its
' stagnation enthalpy is known. Reference-state helpers convert between temperature and enthalpy
' using a specific heat that is either constant or evaluated at the mean temperature. Table
' helpers evaluate density or enthalpy curves at a temperature and blend them across bracketing
' reference pressures, and a Newton search inverts the enthalpy table. The three CalcProp_Known_Ho
' subs each hold one of Mach number, static pressure or stagnation pressure fixed and iterate the
' rest. On each pass they take static enthalpy as Ho1 minus the kinetic term and get temperature
' from it through T_FROM_H_Arrow. Failures travel through the shared SolverError value, and the
' reference-state and CalcProp routines stop early when it shows STMCALC_ERROR.
Partial Module SOLVMOD2

    ''' <summary>
    ''' Returns enthalpy at T1 on a straight line from the reference point, HRef + cp·(T1 − TRef);
    ''' for example HRef 100, TRef 500, cp 0.24 and T1 600 give 100 + 0.24·100 = 124.
    ''' </summary>
    Private Function CalcRefEnthalpy(ByVal T1 As Double, ByRef Pipe As Integer) As Double

        Dim cp As Single
        Dim Tavg As Double
        Dim Fld As Integer

        Fld = 1 'Symmetric

        ' With Number zero only the first coefficient is used, as a constant cp.
        If cp_Prop(Fld).Number = 0 Then
            cp = cp_Prop(Fld).con(0)
        Else

            ' cp is taken at the mean of T1 and the reference temperature, clamped by
            ' TemperatureLimit, with pressure passed to CP_Arrow as zero.
            Tavg = 0.5 * (T1 + TRef_Prop(Fld))

            Tavg = TemperatureLimit(Tavg)

            cp = CP_Arrow(Pipe, Tavg, 0)

            ' On a property error the function leaves without assigning a result and so returns 0;
            ' callers must test SolverError rather than the value.
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Function
            End If

        End If

        CalcRefEnthalpy = HRef_Prop(Fld) + cp * (T1 - TRef_Prop(Fld))

    End Function

    ''' <summary>
    ''' Inverts CalcRefEnthalpy by finding T with HRef + cp·(T − TRef) = H. The closed form is used
    ''' only for a constant cp from a jacketed source with a natural polynomial fit. Otherwise it
    ''' iterates: cp at the mean of T and TRef gives a new T, until the relative change drops below
    ''' 0.0001.
    ''' </summary>
    Private Function CalcRefTemp(ByVal H As Double, ByVal p As Double, ByVal Pipe As Integer) As Double

        Dim NoSteps As Long
        Dim cp As Single
        Dim pT As Double
        Dim Tmin As Double, Tavg As Double
        Dim TNew As Double
        Dim Fld As Integer

        Fld = 1 'symmetric

        If cp_Prop(Fld).Number = 0 And SystemData.DatabaseSource = GlobalMod.FluidSourceEnum.fsJacketed And _
            SystemData.ProjectFluid(FLUID.symmetric).SpecificHeatCurveFitType = GlobalMod.CurveFitTypeEnum.cfPolynomial_Natural Then

            cp = cp_Prop(Fld).con(0)

            TNew = (H - HRef_Prop(Fld)) / cp + TRef_Prop(Fld)

        Else

            ' Tmin is the relative convergence tolerance, not a temperature.
            Tmin = 0.0001F

            ' First cp guess is HRef/TRef, or 0.25 when that is not positive; with HRef 100, TRef
            ' 500 and H 124 this gives cp 0.2 and TNew 24/0.2 + 500 = 620.
            cp = HRef_Prop(Fld) / TRef_Prop(Fld)

            If cp <= 0 Then cp = 0.25

            TNew = (H - HRef_Prop(Fld)) / cp + TRef_Prop(Fld)

            ' Starting Tavg 0.1% away from TNew makes the loop test fail on entry, since the
            ' relative gap 0.001 exceeds Tmin, so a cp evaluation normally runs at least once.
            Tavg = TNew * 1.001

            If Tavg = 0 Then Tavg = 2.0

            Tavg = TemperatureLimit(Tavg)

            NoSteps = 0
            Do Until Math.Abs((Tavg - TNew) / TNew) < Tmin Or NoSteps > SolutionData.Max_Local_Iterations

                NoSteps = NoSteps + 1

                Tavg = TNew

                pT = 0.5 * (TNew + TRef_Prop(Fld))

                pT = TemperatureLimit(pT)

                ' Pressure p is passed here, while CalcRefEnthalpy passes zero.
                cp = CP_Arrow(Pipe, pT, p)

                If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                    Exit Function
                End If

                TNew = (H - HRef_Prop(Fld)) / cp + TRef_Prop(Fld)

                TNew = TemperatureLimit(TNew)

                ' Keeps the iterate positive so the relative test in the loop condition does not
                ' divide by zero.
                If TNew <= 0 Then TNew = 0.001

            Loop

        End If

        ' The last estimate is returned even when the cap is passed; the error goes only to
        ' SolverError. In the closed-form branch NoSteps stays 0, so no error is set.
        CalcRefTemp = TemperatureLimit(TNew)

        If NoSteps > SolutionData.Max_Local_Iterations Then
            If Not EXE_Mode Then
            End If
            SolverError = SolverErrorEnum.REF_TEMPERATURE_ERROR
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Returns density at T1 and P1. T1 is ByRef and is clamped by TemperatureLimit in place, so
    ''' the caller's variable changes. One data set means a single curve; otherwise curves at two
    ''' neighbouring reference pressures are evaluated at T and blended by P1 through Interpolate_Y.
    ''' </summary>
    Private Function CalcTableLookupDensity(ByRef T1 As Double, ByRef P1 As Double) As Double

        'calculate tabular information first
        Dim NoSteps As Integer, step_i As Integer
        Dim r1 As Single, rt1 As Single
        Dim T As Double
        Dim Fld As Integer

        Fld = 1

        T1 = TemperatureLimit(T1)

        ' Curves are evaluated at the temperature returned by GetTemperatureForProperty, not at T1
        ' directly.
        T = GetTemperatureForProperty(T1, Temp_Prop(Fld))

        If rho_Prop(Fld).NData = 1 Then

            Select Case SystemData.ProjectFluid(FLUID.symmetric).DensityTableCurveFitType
                Case GlobalMod.CurveFitTypeEnum.cfPolynomial_Natural
                    r1 = 0
                    ' Sums con(0,i)·T^i for i = 0 to Number(0), so Number is the highest power,
                    ' not the term count; Number 2 gives c0 + c1·T + c2·T².
                    For step_i = 0 To rho_Prop(Fld).Number(0)
                        r1 = r1 + rho_Prop(Fld).con(0, step_i) * Math.Pow(T, step_i)
                    Next step_i
                Case GlobalMod.CurveFitTypeEnum.cfRawDataSet
                    With SystemData.ProjectFluid(FLUID.symmetric)
                        ' Raw data is read from the first density column and converted to lbm/ft3
                        ' from the table's units.
                        r1 = .RawDataSet.GetInterpolatedValue(CSng(T), .GetDensityTableRawDataFirstCol, True, False)
                        r1 = CSng(r1 * UNITS.Convert_To_lbm_ft3(.DensityTableUnits))
                    End With
            End Select

            ' Any other curve-fit type leaves r1 at 0, which is returned.
            CalcTableLookupDensity = r1

        Else

            'determine which pressure range
            step_i = 0
            ' Finds the first reference pressure above P1, stopping at the last index. With
            ' RefPressure {100, 200, 300}, P1 250 stops at 2, P1 400 also stops at 2, and P1 50
            ' stops at 0.
            Do Until P1 < rho_Prop(Fld).RefPressure(step_i) Or step_i = rho_Prop(Fld).NData - 1
                step_i = step_i + 1
            Loop

            ' Index 0 has no lower neighbour, so it becomes 1: P1 below the first reference
            ' pressure uses the first pair (100–200), just as P1 above the last uses the last pair
            ' (200–300).
            If step_i = 0 Then step_i = 1

            Select Case SystemData.ProjectFluid(FLUID.symmetric).DensityTableCurveFitType
                Case GlobalMod.CurveFitTypeEnum.cfPolynomial_Natural
                    r1 = 0
                    For NoSteps = 0 To rho_Prop(Fld).Number(step_i - 1)
                        r1 = r1 + rho_Prop(Fld).con(step_i - 1, NoSteps) * Math.Pow(T, NoSteps)
                    Next NoSteps
                    rt1 = 0
                    For NoSteps = 0 To rho_Prop(Fld).Number(step_i)
                        rt1 = rt1 + rho_Prop(Fld).con(step_i, NoSteps) * Math.Pow(T, NoSteps)
                    Next NoSteps
                Case GlobalMod.CurveFitTypeEnum.cfRawDataSet
                    With SystemData.ProjectFluid(FLUID.symmetric)
                        ' Columns run in reference-pressure order from the first density column,
                        ' so offsets step_i − 1 and step_i match the two bracketing pressures.
                        r1 = .RawDataSet.GetInterpolatedValue(CSng(T), .GetDensityTableRawDataFirstCol + step_i - 1, True, False)
                        r1 = CSng(r1 * UNITS.Convert_To_lbm_ft3(.DensityTableUnits))

                        rt1 = .RawDataSet.GetInterpolatedValue(CSng(T), .GetDensityTableRawDataFirstCol + step_i, True, False)
                        rt1 = CSng(rt1 * UNITS.Convert_To_lbm_ft3(.DensityTableUnits))
                    End With
            End Select

            ' r1 belongs to the lower reference pressure and rt1 to the upper one.
            CalcTableLookupDensity = Interpolate_Y(P1, rho_Prop(Fld).RefPressure(step_i - 1), rho_Prop(Fld).RefPressure(step_i), r1, rt1)

        End If

    End Function

    ''' <summary>
    ''' Enthalpy counterpart of CalcTableLookupDensity, with the same in-place clamp of the ByRef
    ''' T1, curve choice and pressure bracketing, converting raw data to Btu/lbm. Here ht1 holds the
    ''' lower-pressure value and h1 the upper.
    ''' </summary>
    Private Function CalcTableLookupEnthalpy(ByRef T1 As Double, ByRef P1 As Double, ByRef Pipe As Integer) As Double

        'calculate tabular information first
        Dim NoSteps As Integer, step_i As Integer
        Dim h1 As Single, ht1 As Single
        Dim T As Double
        Dim Fld As Integer

        Fld = 1 'Symmetric

        T1 = TemperatureLimit(T1)

        T = GetTemperatureForProperty(T1, Temp_Prop(Fld))

        If h_Prop(Fld).NData = 1 Then

            Select Case SystemData.ProjectFluid(FLUID.symmetric).EnthalpyCurveFitType
                Case GlobalMod.CurveFitTypeEnum.cfPolynomial_Natural
                    ht1 = 0
                    For step_i = 0 To h_Prop(Fld).Number(0)
                        ht1 = ht1 + h_Prop(Fld).con(0, step_i) * Math.Pow(T, step_i)
                    Next
                Case GlobalMod.CurveFitTypeEnum.cfRawDataSet
                    With SystemData.ProjectFluid(FLUID.symmetric)
                        ht1 = .RawDataSet.GetInterpolatedValue(CSng(T), .GetEnthalpyTableRawDataFirstCol, True, False)
                        ht1 = CSng(ht1 * UNITS.Convert_To_Btu_p_lbm(.EnthalpyUnits))
                    End With
            End Select

            CalcTableLookupEnthalpy = ht1

        Else

            'determine which pressure range
            step_i = 0
            ' Same bracket search as for density, but over the enthalpy data's own reference
            ' pressures.
            Do Until P1 < h_Prop(Fld).RefPressure(step_i) Or step_i = h_Prop(Fld).NData - 1
                step_i = step_i + 1
            Loop

            If step_i = 0 Then step_i = 1

            Select Case SystemData.ProjectFluid(FLUID.symmetric).EnthalpyCurveFitType
                Case GlobalMod.CurveFitTypeEnum.cfPolynomial_Natural

                    ht1 = 0
                    For NoSteps = 0 To h_Prop(Fld).Number(step_i - 1)
                        ht1 = ht1 + h_Prop(Fld).con(step_i - 1, NoSteps) * Math.Pow(T, NoSteps)
                    Next NoSteps

                    h1 = 0
                    For NoSteps = 0 To h_Prop(Fld).Number(step_i)
                        h1 = h1 + h_Prop(Fld).con(step_i, NoSteps) * Math.Pow(T, NoSteps)
                    Next NoSteps

                Case GlobalMod.CurveFitTypeEnum.cfRawDataSet
                    With SystemData.ProjectFluid(FLUID.symmetric)
                        ht1 = .RawDataSet.GetInterpolatedValue(CSng(T), .GetEnthalpyTableRawDataFirstCol + step_i - 1, True, False)
                        ht1 = CSng(ht1 * UNITS.Convert_To_Btu_p_lbm(.EnthalpyUnits))

                        h1 = .RawDataSet.GetInterpolatedValue(CSng(T), .GetEnthalpyTableRawDataFirstCol + step_i, True, False)
                        h1 = CSng(h1 * UNITS.Convert_To_Btu_p_lbm(.EnthalpyUnits))
                    End With
            End Select

            ' Blends the lower (ht1) and upper (h1) pressure curves by P1.
            CalcTableLookupEnthalpy = Interpolate_Y(P1, h_Prop(Fld).RefPressure(step_i - 1), h_Prop(Fld).RefPressure(step_i), ht1, h1)

        End If

    End Function

    ''' <summary>
    ''' Finds the temperature whose table enthalpy at P1 equals H1 by Newton's method from T_Start,
    ''' taking the slope as a forward difference over 0.01 degrees. It stops when the relative
    ''' change in T falls below 1e-6 or the iteration cap is passed.
    ''' </summary>
    Private Function CalcTableLookupTemp(ByRef T_Start As Double, ByRef H1 As Double, ByRef P1 As Double, ByRef Pipe As Integer) As Double

        Dim Fld As Integer, NoSteps As Long
        Dim h0 As Single, h2 As Single, dhdT As Double
        Dim T_m As Double, Pt As Double, avgerr As Double
        Dim Range_i As Integer
        Dim TMin As Single
        Dim DelT As Double

        Fld = 1

        h0 = CSng(P1)

        TMin = 0.01

        DelT = 1.0E-06

        If h_Prop(Fld).NData = 1 Then
            Range_i = 1
        Else
            Range_i = 0
            Do Until h0 < h_Prop(Fld).RefPressure(Range_i) Or Range_i = h_Prop(Fld).NData - 1
                Range_i = Range_i + 1
            Loop
        End If

        T_m = T_Start

        If Range_i = 0 Then Range_i = 1
        NoSteps = 0
        Do
            NoSteps = NoSteps + 1

            Pt = T_m

            ' T_m is passed ByRef, so the lookup also clamps it in place; T_m + TMin is an
            ' expression and goes in as a copy.
            h0 = CalcTableLookupEnthalpy(T_m, P1, Pipe)

            h2 = CalcTableLookupEnthalpy(T_m + TMin, P1, Pipe)

            dhdT = (h2 - h0) / TMin 'This is the derivative of the function

            ' Example: H1 124, h0 120 at T_m 580 and h2 120.0024 give dhdT 0.24 and a step of
            ' 4/0.24 ≈ 16.67, so T_m becomes about 596.67.
            T_m = T_m + (H1 - h0) / dhdT 'This is delta x for the NR method dx = -f(x)/ f prime (x)

            ' Clamping after each step keeps the next lookup inside the allowed temperature range.
            T_m = TemperatureLimit(T_m)

            avgerr = Math.Abs((T_m - Pt) / T_m)

        Loop Until avgerr < DelT Or NoSteps > SolutionData.Max_Local_Iterations

        CalcTableLookupTemp = TemperatureLimit(T_m)

        ' An error is raised only if the cap was passed and the last relative change still exceeds
        ' ten times the tolerance (1e-5); a result inside that band is accepted. The estimate is
        ' returned either way.
        If NoSteps > SolutionData.Max_Local_Iterations And avgerr > DelT * 10 Then
            If Not EXE_Mode Then
            End If
            SolverError = SolverErrorEnum.ENTHALPY_TABLE_LOOKUP_ERROR
            Exit Function
        End If
    End Function
    
    ''' <summary>
    ''' With stagnation enthalpy Ho1 and Mach M1 known, iterates static T1 and P1 until To1 changes
    ''' by less than 1e-6 relatively. Each pass takes the sound speed at the current state,
    ''' subtracts the kinetic term from Ho1 and gets T1 from the result. Density comes from
    ''' continuity with mdot1 and the reduced area, P1 from Z1·rho1·RG·T1, and then the stagnation
    ''' values are recomputed.
    ''' </summary>
    Private Sub CalcProp_Known_Ho_M(ByVal Pipe As Integer, ByVal mdot1 As Double, ByRef Po1 As Double, ByRef To1 As Double, _
                               ByVal Ho1 As Double, ByRef P1 As Double, ByRef T1 As Double, ByVal M1 As Double, _
                               ByRef Z1 As Double, ByRef GAMMA As Double)

        Dim minerror As Double
        Dim avgerror As Double
        Dim RG As Double
        Dim TL1 As Double
        Dim NoSteps As Long
        Dim A1 As Double
        Dim Vel1 As Double
        Dim H1 As Double
        Dim rho1 As Double
        Dim Ptemp As Double
        Dim To_In As Double, P_In As Double, T_In As Double, Z_In As Double, Gamma_In As Double
        Dim AutoDetectCounter As Integer, AUTORedoCounter As Double

        ' Inputs are saved so that barely changed outputs can be put back after the loop.
        To_In = To1
        T_In = T1
        P_In = P1
        Z_In = Z1
        Gamma_In = GAMMA

        ' Only the magnitude of the mass flow is used, so flow direction does not change the
        ' state.
        mdot1 = Math.Abs(mdot1)
        RG = PipeObj(Pipe).OutputRg(1)
        ' A zero starting pressure is replaced by 15.
        If P1 = 0 Then P1 = 15

        NoSteps = 0
        minerror = 0.000001
        AutoDetectCounter = -1
        Do

            NoSteps = NoSteps + 1

            TL1 = To1

            A1 = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Sub
            End If

            ' Static enthalpy is Ho1 minus 0.5·(a·M)², divided by the fixed factor used throughout
            ' this module.
            H1 = Ho1 - 0.5 * (A1 ^ 2) * (M1 ^ 2) / 25036.849038259825

            'Quality is set by the known enthalpy.

            'set ref state of fluid to this condition
            Vel1 = M1 * A1

            ' For zero or negative velocity a velocity of 1e-6 stands in to keep the division
            ' finite, which makes the density very large.
            If (Vel1) > 0 Then
                rho1 = mdot1 / (PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced) * Vel1)
            Else
                Vel1 = 0.000001
                rho1 = mdot1 / (PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced) * Vel1)
            End If

            T1 = T_FROM_H_Arrow(H1, P1, Pipe)

            If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub


            ' P1 follows Z·rho·RG·T scaled by a fixed factor, so it moves each pass with the new
            ' density and T1.
            P1 = Z1 * rho1 * RG * T1 * 5.40395279239963

            Ptemp = To1


            GetPandTStag(Pipe, P1, T1, M1, GAMMA, RG, Po1, To1, Ptemp)

            ' The minimum-pressure clamp comes after GetPandTStag, so this pass's stagnation
            ' values use the unclamped P1.
            If P1 <= SolutionData.PressureMinAllowed Then P1 = SolutionData.PressureMinAllowed

            avgerror = Math.Abs((To1 - TL1) / To1)

            ' Within 100 times the tolerance, and with AutoDetectLocal at -1, DetectLocalIteration
            ' is consulted; a counter left at -2 ends the loop, and SolverError at -5 or below
            ' abandons the sub.
            If avgerror < minerror * 100 And AutoDetectLocal = -1 Then
                Call DetectLocalIteration(-Pipe, "Stagnation Temperature", 301, avgerror, minerror, AutoDetectCounter, AUTORedoCounter)

                If SolverError <= -5 Then
                    Exit Sub
                End If

                If AutoDetectCounter = -2 Then
                    Exit Do
                End If
            End If

        Loop Until avgerror < minerror Or NoSteps > SolutionData.Max_Local_Iterations

        ' If the first pass already converged, T1 goes back to its input whenever that was
        ' positive, and each other output goes back to its input when ChangedAlotDouble finds it
        ' within 0.000005.
        If NoSteps = 1 Then
            If T_In > 0 Then
                T1 = T_In
            End If
            If ChangedAlotDouble(To1, To_In, 0.000005) = False Then
                To1 = To_In
            End If

            If ChangedAlotDouble(P1, P_In, 0.000005) = False Then
                P1 = P_In
            End If
            If ChangedAlotDouble(Z1, Z_In, 0.000005) = False Then
                Z1 = Z_In
            End If
            If ChangedAlotDouble(GAMMA, Gamma_In, 0.000005) = False Then
                GAMMA = Gamma_In
            End If

        ElseIf NoSteps > SolutionData.Max_Local_Iterations Then
            ' Passing the cap is recorded with code 201 through SetLocalIterationStrings, not
            ' SolverError, and the last estimates are kept.
            Call SetLocalIterationStrings(-Pipe, "Stagnation Temperature", 201, avgerror, minerror)
        End If

    End Sub

    ''' <summary>
    ''' With stagnation enthalpy Ho1 and static pressure P1 known (P1 by value), solves for Mach M1
    ''' and the static and stagnation temperatures. A start-up sets a first Mach; the loop then
    ''' repeats static enthalpy, T1, sound speed, density, velocity and Mach (capped at 1) until the
    ''' relative Mach change is below 1e-6.
    ''' </summary>
    Private Sub CalcProp_Known_Ho_P(ByVal Pipe As Integer, ByVal mdot1 As Double, ByRef Po1 As Double, ByRef To1 As Double, _
                           ByVal Ho1 As Double, ByVal P1 As Double, ByRef T1 As Double, ByRef M1 As Double, _
                           ByRef Z1 As Double, ByRef GAMMA As Double)

        Dim minerror As Double
        Dim avgerror As Double
        Dim RG As Double
        Dim TL1 As Double
        Dim NoSteps As Long
        Dim v1 As Double
        Dim M11 As Double
        Dim H1 As Double
        Dim a As Double
        Dim rho1 As Double
        Dim Po_In As Double, To_In As Double, M_In As Double, T_In As Double, Z_In As Double, Gamma_In As Double
        Dim AutoDetectCounter As Integer, AUTORedoCounter As Double

        To_In = To1
        M_In = M1
        T_In = T1
        Po_In = Po1
        Z_In = Z1
        Gamma_In = GAMMA

        'Quality is set by the known enthalpy.
        'set ref state of fluid to this condition

        mdot1 = Math.Abs(mdot1)
        RG = PipeObj(Pipe).OutputRg(1)

        ' Start-up: estimate Po1 from the current guesses, take To1 from Ho1 at that pressure,
        ' then get Mach from M_Trans of the flow function F_Trans for mdot1 through the reduced
        ' area.
        Po1 = PStag(-1, P1, M1, GAMMA, RG, To1, T1, -1)

        To1 = T_FROM_H_Arrow(Ho1, Po1, Pipe)

        a = a_sonic(Pipe, To1, Po1, Z1, GAMMA, RG)

        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced)), Z1, GAMMA, RG)

        ' T1 and the sound speed are refined once from the static state, so the loop's first
        ' kinetic term uses a static-state sound speed.
        T1 = TStatic(Pipe, To1, P1, M1, GAMMA, RG, -1)

        a = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

        H1 = Ho1 - 0.5 * (a ^ 2) * (M1 ^ 2) / 25036.849038259825

        T1 = T_FROM_H_Arrow(H1, P1, Pipe)

        GetPandTStag(Pipe, P1, T1, M1, GAMMA, RG, Po1, To1, -1)

        a = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        NoSteps = 0
        minerror = 0.000001
        AutoDetectCounter = -1
        Do

            NoSteps = NoSteps + 1

            TL1 = To1
            M11 = M1

            H1 = Ho1 - 0.5 * (a ^ 2) * (M1 ^ 2) / 25036.849038259825

            T1 = T_FROM_H_Arrow(H1, P1, Pipe)

            a = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Sub
            End If

            rho1 = rho(Pipe, P1, T1, RG, Z1)

            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Sub
            End If

            v1 = mdot1 / PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced) / rho1

            M1 = v1 / a

            If M1 > 1 Then M1 = 1

            GetPandTStag(Pipe, P1, T1, M1, GAMMA, RG, Po1, To1, -1)

            ' Zero Mach, as from zero mass flow, ends the loop before the relative error divides
            ' by M1.
            If M1 = 0 Then Exit Do

            If M1 > 1 Then M1 = 1

            ' When this and the previous Mach both exceed SONIC_MACH_NUMBER and differ by under
            ' 0.0001, the loop ends as settled near sonic.
            If M1 > SONIC_MACH_NUMBER And M11 > SONIC_MACH_NUMBER Then
                If Math.Abs(M1 - M11) < 0.0001 Then Exit Do
            End If

            If M1 = 0 Then
                Exit Do
            End If

            avgerror = Math.Abs((M1 - M11) / M1)
            If avgerror < minerror * 100 And AutoDetectLocal = -1 Then
                Call DetectLocalIteration(-Pipe, "Mach Number", 303, avgerror, minerror, AutoDetectCounter, AUTORedoCounter)

                If SolverError <= -5 Then
                    Exit Sub
                End If

                If AutoDetectCounter = -2 Then
                    Exit Do
                End If
            End If

        Loop Until avgerror < minerror Or NoSteps > SolutionData.Max_Local_Iterations

        ' Restoration depends on Mach: only when M1 stayed within 0.000001 of its input are M1 and
        ' the other outputs within 0.000005 set back to their inputs. Otherwise a passed cap is
        ' recorded with code 203.
        If ChangedAlotDouble(M1, M_In, 0.000001) = False Then
            M1 = M_In
            If ChangedAlotDouble(To1, To_In, 0.000005) = False Then
                To1 = To_In
            End If

            If ChangedAlotDouble(T1, T_In, 0.000005) = False Then
                T1 = T_In
            End If
            If ChangedAlotDouble(Po1, Po_In, 0.000005) = False Then
                Po1 = Po_In
            End If
            If ChangedAlotDouble(Z1, Z_In, 0.000005) = False Then
                Z1 = Z_In
            End If
            If ChangedAlotDouble(GAMMA, Gamma_In, 0.000005) = False Then
                GAMMA = Gamma_In
            End If
        ElseIf NoSteps > SolutionData.Max_Local_Iterations Then
            Call SetLocalIterationStrings(-Pipe, "Mach Number", 203, avgerror, minerror)
        End If

    End Sub

    ''' <summary>
    ''' With stagnation enthalpy Ho1 and stagnation pressure Po1 known (Po1 by value), solves for
    ''' static P1, T1, Mach M1 and To1. After a start-up from the stagnation state, the
    ''' heat-transfer model picks one of two loops. Both stop on a relative Mach change below 1e-6
    ''' and end early on zero Mach.
    ''' </summary>
    Private Sub CalcProp_Known_Ho_Po(ByVal Pipe As Integer, ByVal mdot1 As Double, ByVal Po1 As Double, ByRef To1 As Double, _
                           ByVal Ho1 As Double, ByRef P1 As Double, ByRef T1 As Double, ByRef M1 As Double, _
                           ByRef Z1 As Double, ByRef GAMMA As Double)


        Dim minerror As Double
        Dim avgerror As Double
        Dim RG As Double
        Dim TL1 As Double
        Dim NoSteps As Long
        Dim v1 As Double
        Dim M11 As Double
        Dim A1 As Double
        Dim H1 As Double
        Dim rho1 As Double
        Dim P_In As Double, To_In As Double, M_In As Double, T_In As Double, Z_In As Double, Gamma_In As Double
        Dim AutoDetectCounter As Integer, AUTORedoCounter As Double

        To_In = To1
        M_In = M1
        T_In = T1
        P_In = P1
        Z_In = Z1
        Gamma_In = GAMMA

        'Quality is set by the known enthalpy.
        'set ref state of fluid to this condition

        mdot1 = Math.Abs(mdot1)
        RG = PipeObj(Pipe).OutputRg(1)

        ' Start-up: To1 from Ho1 at Po1, Mach from the flow function, and static P1 and T1 from
        ' GetPandTStatic. T1 is then refined from the static enthalpy and To1 from TStag.
        To1 = T_FROM_H_Arrow(Ho1, Po1, Pipe)

        A1 = a_sonic(Pipe, To1, Po1, Z1, GAMMA, RG)

        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced)), Z1, GAMMA, RG)

        GetPandTStatic(Pipe, Po1, To1, M1, GAMMA, RG, P1, T1, -1)

        A1 = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

        H1 = Ho1 - 0.5 * (A1 * M1) ^ 2 / 25036.849038259825

        T1 = T_FROM_H_Arrow(H1, P1, Pipe)

        To1 = TStag(Pipe, T1, P1, M1, GAMMA, RG, To1)

        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

        A1 = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

        If SolverError <= -5 Then Exit Sub

        NoSteps = 0
        minerror = 0.000001
        AutoDetectCounter = -1
        ' For a constant-ambient-temperature model T1 is pinned at the pipe's ambient temperature.
        ' The loop iterates only To1, Mach from the flow function at Po1 and To1, P1 from PStatic,
        ' and Z1, without using Ho1.
        If PipeObj(Pipe).HeatTransferModel = Heat_Trans_Model_Enum.hrConstantAmbientTemp Then

            T1 = PipeObj(Pipe).AmbientTemperatureDegR
            Do
                NoSteps = NoSteps + 1

                M11 = M1

                To1 = TStag(Pipe, T1, P1, M1, GAMMA, RG, To1)

                A1 = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                M1 = M_Trans(F_Trans(Po1, To1, mdot1, PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced)), Z1, GAMMA, RG)
                P1 = PStatic(Pipe, Po1, M1, GAMMA, RG, To1, T1, -1)
                Z1 = Z(Pipe, P1, T1, Z1)

                If M1 = 0 Then Exit Do

                avgerror = Math.Abs((M1 - M11) / M1)

                If avgerror < minerror * 100 And AutoDetectLocal = -1 Then
                    Call DetectLocalIteration(-Pipe, "Mach Number", 302, avgerror, minerror, AutoDetectCounter, AUTORedoCounter)

                    ' In this sub only GENERAL_ERROR abandons the call at this check.
                    If SolverError = SolverErrorEnum.GENERAL_ERROR Then
                        Exit Sub
                    End If

                    If AutoDetectCounter = -2 Then
                        Exit Do
                    End If
                End If

            Loop Until avgerror < minerror Or NoSteps > SolutionData.Max_Local_Iterations
        Else

            ' Otherwise P1 is derived again from Po1 before T1 on each pass, and the loop also
            ' ends once SolverError turns negative.
            Do
                NoSteps = NoSteps + 1

                TL1 = To1
                M11 = M1

                H1 = Ho1 - 0.5 * (A1 ^ 2) * (M1 ^ 2) / 25036.849038259825

                P1 = PStatic(Pipe, Po1, M1, GAMMA, RG, To1, T1, -1)

                T1 = T_FROM_H_Arrow(H1, P1, Pipe)

                A1 = a_sonic(Pipe, T1, P1, Z1, GAMMA, RG)

                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                rho1 = rho(Pipe, P1, T1, RG, Z1)

                If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                    Exit Sub
                End If

                v1 = mdot1 / PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced) / rho1

                ' Mach from continuity: v1 = mdot1 / area / rho1, then M1 = v1 / A1.
                M1 = v1 / A1
                If M1 = 0 Then Exit Do

                If M1 > 1 Then M1 = 1

                To1 = TStag(Pipe, T1, P1, M1, GAMMA, RG, To1)

                If M1 > SONIC_MACH_NUMBER And M11 > SONIC_MACH_NUMBER Then
                    If Math.Abs(M1 - M11) < 0.0001 Then Exit Do
                End If

                'Check for exit Condition

                If M1 = 0 Then
                    Exit Do
                End If

                avgerror = Math.Abs((M1 - M11) / M1)
                If avgerror < minerror * 100 And AutoDetectLocal = -1 Then
                    Call DetectLocalIteration(-Pipe, "Mach Number", 302, avgerror, minerror, AutoDetectCounter, AUTORedoCounter)

                    If SolverError = SolverErrorEnum.GENERAL_ERROR Then
                        Exit Sub
                    End If

                    If AutoDetectCounter = -2 Then
                        Exit Do
                    End If
                End If

            Loop Until avgerror < minerror Or NoSteps > SolutionData.Max_Local_Iterations Or SolverError < 0
        End If

        ' Same Mach-based restoration as in CalcProp_Known_Ho_P, with code 202 recorded when the
        ' cap is passed.
        If ChangedAlotDouble(M1, M_In, 0.000001) = False Then
            M1 = M_In
            If ChangedAlotDouble(To1, To_In, 0.000005) = False Then
                To1 = To_In
            End If

            If ChangedAlotDouble(T1, T_In, 0.000005) = False Then
                T1 = T_In
            End If
            If ChangedAlotDouble(P1, P_In, 0.000005) = False Then
                P1 = P_In
            End If
            If ChangedAlotDouble(Z1, Z_In, 0.000005) = False Then
                Z1 = Z_In
            End If
            If ChangedAlotDouble(GAMMA, Gamma_In, 0.000005) = False Then
                GAMMA = Gamma_In
            End If
        ElseIf NoSteps > SolutionData.Max_Local_Iterations Then
            Call SetLocalIterationStrings(-Pipe, "Mach Number", 202, avgerror, minerror)
        End If

    End Sub
End Module
