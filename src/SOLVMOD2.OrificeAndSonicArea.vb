' Post-solution helpers for a flow-network solver, all reading the solved pipe, junction and leg
' arrays (PipeObj, JctObj, SolverLegObj). They report special-valve pressure ratios, and turn
' stored stagnation outputs into signed velocity and static or stagnation enthalpy. They hold
' Mach-based coefficient functions and adiabatic or isothermal fL/D terms, and size the equivalent
' orifice and sonic areas of a junction. VelocityInPipe and EnthalpyStagnationLocal both go
' through GetPandTStatic to turn stagnation state into static state, and EnthalpyInPipe builds on
' both. FindRefPressureAndSetFlowGroup walks legs recursively through a shared visited array to
' promote outflow legs to inflow.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Module SOLVMOD2


    ''' <summary>
    ''' For each special junction whose valve uses the special loss type, writes one output line
    ''' with the pressure ratio and the value solved from the valve's five curve-fit constants at
    ''' that ratio.
    ''' </summary>
    Public Sub DisplaySpecialValveInfo()

        Dim MsgStr As String

        Dim i, Pump, Pipe, EndPt As Integer
        Dim Result As Double
        Dim PR, FlowParam, Z As Double
        Dim GAMMA As Double
        Dim bool_Renamed As Boolean
        Dim Coeffs(4) As Single

        ' Returns at once when SpecialValveCurve is False, so no line is written.
        If Not SpecialValveCurve Then Exit Sub

        ' Records whether the blank separator line has been written yet, so it appears only once,
        ' before the first valve line.
        bool_Renamed = False

        For i = 1 To MaxJctIndex
            If JctObj(i).JctType = JUNCTION.JctTypeEnum.special_jun Then
                With JctObj(i)
                    Pipe = .Pipeindex(GlobalMod.ValveLegEnum.upstreamPipe)
                    ' The And mixes SpecialLossType with a Boolean comparison; the result is
                    ' nonzero only when the loss type is special and SpecialLossType is itself
                    ' nonzero.
                    If (.JValve.SpecialLossType And (.JValve.LossType = ValveLossTypeEnum.special)) <> 0 Then

                        'Get pressure ratio from pipe
                        If Is_Exit_Type(i) Then
                            ' Exit-type junctions have no downstream pipe, so the ratio uses the
                            ' junction's own stagnation pressure as the denominator.
                            PR = PipeObj(Pipe).OutputPressureStag(2) / .OutputPressureStag
                        Else
                            ' Pump holds the downstream pipe's index here; the ratio is
                            ' upstream-pipe outlet over downstream-pipe inlet stagnation pressure.
                            Pump = .Pipeindex(GlobalMod.ValveLegEnum.downstreamPipe)
                            PR = PipeObj(Pipe).OutputPressureStag(2) / PipeObj(Pump).OutputPressureStag(1)
                        End If
                        FlowParam = PipeObj(Pipe).OutputRg(2)
                        Z = PipeObj(Pipe).OutputZ(2)
                        GAMMA = PipeObj(Pipe).OutputGamma(2)

                        ' Only ratios above 1 are reported; for example 120 over 100 gives PR 1.2
                        ' and a line, while 100 over 120 gives no line.
                        If PR > 1.0# Then
                            For EndPt = 0 To 4
                                ' Copies the five constants into the Single array that
                                ' FindPolynomialRoot takes.
                                Coeffs(EndPt) = CSng(.JValve.CurveFitConstant(EndPt))
                            Next EndPt

                            Result = CommonNumbers.FindPolynomialRoot(Coeffs, PR)

                            If Not bool_Renamed Then
                                FORMOutput.LST_GeneralOutput.Items.Add(" ")
                                bool_Renamed = True
                            End If

                            ' Format "###0.00" prints a ratio of 1.2345 as 1.23, and the flow
                            ' parameter keeps four decimals.
                            MsgStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Valve Junction", "", "", "", "") & " " & CStr(.Number) & ": " & _
                                     LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure Ratio", "", "", "", "") & " =" & _
                                     Format(PR, "###0.00") & " , " & _
                                     LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Flow Parameter", "", "", "", "") & " =" & _
                                     Format(Result, "###0.0000")
                            FORMOutput.LST_GeneralOutput.Items.Add(MsgStr)
                        End If
                    End If

                End With
            End If

        Next i

    End Sub
    ''' <summary>
    ''' StartGroup and Endgroup are used as leg indices. With both at 0 the range is every solver
    ''' leg; with only Endgroup at 0 it runs from StartGroup to the last leg.
    ''' </summary>
    Sub DbgPrintFlowGroupsToWindow(Optional ByRef StartGroup As Integer = 0, Optional ByRef Endgroup As Integer = 0)
        Dim i, PrintStart, PrintEnd As Integer
        Dim Group(4) As Integer
        Dim T As CLegObject

        If StartGroup = 0 Then
            PrintStart = 1
            PrintEnd = NumSolverLegObjs
        ElseIf Endgroup = 0 Then
            PrintStart = StartGroup
            PrintEnd = NumSolverLegObjs
        Else
            PrintStart = StartGroup
            PrintEnd = Endgroup
        End If

        'accumulate the number of flagged legs
        For i = 1 To NumSolverLegObjs
            T = SolverLegObj(i)
            ' FlowGroup is used directly as an index into Group(0 To 4), so a group value outside
            ' 0 to 4 raises an index error.
            Group(T.FlowGroup) = Group(T.FlowGroup) + 1
            T = Nothing
        Next i

        For i = PrintStart To PrintEnd
            Dim Leg As CLegObject
            Leg = SolverLegObj(i)
            Leg = Nothing

        Next i

    End Sub
    ''' <summary>
    ''' Static enthalpy is the stagnation enthalpy minus 1.997056415669279E-05 times V squared. That
    ''' is the same kinetic term EnthalpyStagnationLocal adds (0.5 / 25036.849...). EndPoint above 0
    ''' uses that end, and 0 or less averages the static enthalpy of ends 1 and 2.
    ''' </summary>
    Public Function EnthalpyInPipe(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double
        If EndPoint > 0 Then
            EnthalpyInPipe = EnthalpyStagnationLocal(Pipe, EndPoint) - 1.997056415669279E-05 * System.Math.Pow(VelocityInPipe(Pipe, EndPoint), 2)
        Else
            EnthalpyInPipe = 0.50# * (EnthalpyStagnationLocal(Pipe, 1) - 1.997056415669279E-05 * System.Math.Pow(VelocityInPipe(Pipe, 1), 2) + (EnthalpyStagnationLocal(Pipe, 2) - 1.997056415669279E-05 * System.Math.Pow(VelocityInPipe(Pipe, 2), 2)))
        End If
    End Function
    ''' <summary>
    ''' Returns velocity signed by the pipe's flow direction: Mach number times the sound speed at
    ''' the static state. EndPoint above 0 uses that end. Otherwise the two end velocities are
    ''' averaged; for example Mach 0.3 and 0.5 at 1000 each with negative flow gives -0.5*(300+500)
    ''' = -400.
    ''' </summary>
    Public Function VelocityInPipe(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double

        Dim Ts1, Ts2, Ts_End, Ps1, Ps2, Ps_end As Double
        Dim rgLocal As Double

        With PipeObj(Pipe)
            ' Zero flow returns 0 before any static-state conversion is attempted.
            If .OutputFlowPipe = 0 Then
                VelocityInPipe = 0
                Exit Function
            End If
            ' The gas constant of end 1 is used for both ends.
            rgLocal = .OutputRg(1)
        End With

        If EndPoint > 0 Then
            'compute static temp-velocity at the actual end of the pipe
            GetPandTStatic(Pipe, PipeObj(Pipe).OutputPressureStag(EndPoint), PipeObj(Pipe).OutputTemperatureStag(EndPoint), PipeObj(Pipe).OutputMachNumber(EndPoint), PipeObj(Pipe).OutputGamma(EndPoint), rgLocal, Ps_end, Ts_end, -1.0#)

            ' a_sonic is evaluated at the static temperature and pressure just returned by
            ' GetPandTStatic, not at stagnation values.
            VelocityInPipe = System.Math.Sign(PipeObj(Pipe).OutputFlowPipe) * PipeObj(Pipe).OutputMachNumber(EndPoint) * a_sonic(Pipe, Ts_end, Ps_end, PipeObj(Pipe).OutputZ(EndPoint), PipeObj(Pipe).OutputGamma(EndPoint), rgLocal)
        Else
            'compute static temp-velocity at both ends of the pipe
            GetPandTStatic(Pipe, PipeObj(Pipe).OutputPressureStag(1), PipeObj(Pipe).OutputTemperatureStag(1), PipeObj(Pipe).OutputMachNumber(1), PipeObj(Pipe).OutputGamma(1), rgLocal, Ps1, Ts1, -1.0#)
            GetPandTStatic(Pipe, PipeObj(Pipe).OutputPressureStag(2), PipeObj(Pipe).OutputTemperatureStag(2), PipeObj(Pipe).OutputMachNumber(2), PipeObj(Pipe).OutputGamma(2), rgLocal, Ps2, Ts2, -1.0#)

            'average the velocities at both ends
            VelocityInPipe = System.Math.Sign(PipeObj(Pipe).OutputFlowPipe) * 0.5 * (PipeObj(Pipe).OutputMachNumber(1) * a_sonic(Pipe, Ts1, Ps1, PipeObj(Pipe).OutputZ(1), PipeObj(Pipe).OutputGamma(1), rgLocal) + PipeObj(Pipe).OutputMachNumber(2) * a_sonic(Pipe, Ts2, Ps2, PipeObj(Pipe).OutputZ(2), PipeObj(Pipe).OutputGamma(2), rgLocal))
        End If
    End Function
    ''' <summary>
    ''' Converts end stagnation state to static state and takes enthalpy from H_From_T. It then adds
    ''' 0.5*(a*M)^2/25036.849... using the stored sound speed, which EnthalpyInPipe later subtracts
    ''' again. When EXE_Mode and ErrorTrap are both set, runtime errors resume at the next line.
    ''' </summary>
    Private Function EnthalpyStagnationLocal(ByRef Pipe As Integer, ByVal EndPoint As Integer) As Double
        If EXE_Mode And ErrorTrap Then
            On Error Resume Next
        End If
        Dim EnthpyStag As Double
        Dim Ps1, Ps2, Ts1, Ts2, TempStatic As Double

        With PipeObj(Pipe)
            If EndPoint > 0 Then
                'use static states at end of pipe
                GetPandTStatic(Pipe, .OutputPressureStag(EndPoint), .OutputTemperatureStag(EndPoint), .OutputMachNumber(EndPoint), .OutputGamma(EndPoint), .OutputRg(EndPoint), Ps1, Ts1, -1.0#)
                EnthpyStag = H_From_T(Ts1, Ps1, Pipe)
                ' When H_From_T leaves SolverError at STMCALC_ERROR, the static enthalpy is
                ' returned without the kinetic term.
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then 'a ? in STMCalc
                    EnthalpyStagnationLocal = EnthpyStag
                    Exit Function
                End If
                'add velocity**2/2 to get stagnation enthalpy
                EnthalpyStagnationLocal = EnthpyStag + 0.50# * System.Math.Pow(.OutputASonic(EndPoint) * .OutputMachNumber(EndPoint), 2) / 25036.849038259825
            Else
                'use average static states along pipe
                GetPandTStatic(Pipe, .OutputPressureStag(1), .OutputTemperatureStag(1), .OutputMachNumber(1), .OutputGamma(1), .OutputRg(1), Ps1, Ts1, -1.0#)
                GetPandTStatic(Pipe, .OutputPressureStag(2), .OutputTemperatureStag(2), .OutputMachNumber(2), .OutputGamma(2), .OutputRg(2), Ps2, Ts2, -1.0#)
                ' The averaged case uses the mean static temperature and pressure (Ps1 is reused
                ' for the mean pressure) and the kinetic term from the mean of the unsigned end
                ' velocities.
                TempStatic = 0.50# * (Ts1 + Ts2)
                Ps1 = 0.50# * (Ps1 + Ps2)
                EnthpyStag = H_From_T(TempStatic, Ps1, Pipe)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then 'a ? in STMCalc
                    EnthalpyStagnationLocal = EnthpyStag
                    Exit Function
                End If
                EnthalpyStagnationLocal = EnthpyStag + 0.50# * System.Math.Pow((0.50# * (.OutputASonic(1) * .OutputMachNumber(1) + .OutputASonic(2) * .OutputMachNumber(2))), 2) / 25036.849038259825
            End If
        End With
    End Function
    ''' <summary>
    ''' The four Mach-coefficient functions below evaluate at the mean of M1 and M2, and each
    ''' divides by 1 - Mavg^2, so a mean Mach of exactly 1 gives an infinite or NaN result. For
    ''' gamma 1.4 and Mavg 0.3, this one gives 1.4*0.09*1.018/0.91 ≈ 0.141.
    ''' </summary>
    Private Function F_f(ByRef M1 As Double, ByRef M2 As Double, ByRef GAMMA As Double) As Double
        Dim Mavg As Double
        Mavg = CommonNumbers.Avg_D(M1, M2)
        'This function term goes below the square root sign
        F_f = GAMMA * System.Math.Pow(Mavg, 2) * (1.0# + (GAMMA - 1.0#) * System.Math.Pow(Mavg, 2) / 2.0#) / (1.0# - System.Math.Pow(Mavg, 2))
    End Function
    Private Function F_gamma(ByRef M1 As Double, ByRef M2 As Double, ByRef GAMMA As Double) As Double
        Dim Mavg As Double
        Mavg = CommonNumbers.Avg_D(M1, M2)
        F_gamma = (GAMMA * System.Math.Pow(Mavg, 2) - 1.0#) * (1.0# + (GAMMA - 1.0#) * System.Math.Pow(Mavg, 2) / 2.0#) / (1.0# - System.Math.Pow(Mavg, 2))
    End Function
    Private Function F_Gravity(ByRef M1 As Double, ByRef M2 As Double, ByRef GAMMA As Double) As Double
        Dim Mavg As Double
        Mavg = CommonNumbers.Avg_D(M1, M2)
        ' Example: gamma 1.4, M1 0.2, M2 0.4 gives Mavg 0.3 and 2*(1+0.2*0.09)/0.91 ≈ 2.237.
        F_Gravity = 2.0# * (1.0# + (GAMMA - 1.0#) / 2.0# * System.Math.Pow(Mavg, 2)) / (1.0# - System.Math.Pow(Mavg, 2))
    End Function
    Private Function F_To(ByRef M1 As Double, ByRef M2 As Double, ByRef GAMMA As Double) As Double
        Dim Mavg As Double
        Mavg = CommonNumbers.Avg_D(M1, M2)
        F_To = (1.0# + GAMMA * System.Math.Pow(Mavg, 2)) * (1.0# + (GAMMA - 1.0#) * System.Math.Pow(Mavg, 2) / 2.0#) / (1.0# - System.Math.Pow(Mavg, 2))

    End Function
    ''' <summary>
    ''' Flow parameter |W|*sqrt(|T0|)/(A*P0), returned as Single; for W 10, T0 400, A 2, P0 50 it is
    ''' 10*20/100 = 2. A zero area or pressure gives an infinite value.
    ''' </summary>
    Public Function F_Trans(ByVal Po_1 As Double, ByVal To_1 As Double, ByVal Flow1 As Double, ByVal Area1 As Single) As Single
        F_Trans = CSng(System.Math.Abs(Flow1) * System.Math.Sqrt(System.Math.Abs(To_1)) / (Area1 * Po_1))
    End Function
    ''' <summary>
    ''' Returns the PipeObj index, not the position in the leg, of the first pipe in leg order whose
    ''' status is CHOKED_REGULAR, or 0 when none is.
    ''' </summary>
    Private Function FindFirstChokedPipeInLeg(ByRef Leg As Integer) As Integer
        Dim i, Pipe As Integer
        FindFirstChokedPipeInLeg = 0
        With SolverLegObj(Leg)
            For i = 1 To .NumPipes
                Pipe = .Pipeindex(i)
                If PipeObj(Pipe).ChokeStatus = ChokeParams.CHOKED_REGULAR Then
                    FindFirstChokedPipeInLeg = Pipe
                    Exit For
                End If
            Next i
        End With
    End Function
    ''' <summary>
    ''' Estimates the orifice area that gives the loss factor KFactor at the upstream pipe's outlet
    ''' state, then divides by Cd. It seeds the area from a quadratic in the area ratio and refines
    ''' it by fixed-point iteration on the static pressure. The iteration stops at a relative change
    ''' below 1E-6 or after 10000 passes.
    ''' </summary>
    Function FindOrificeEquivArea(ByRef JctIndex As Integer, ByRef KFactor As Single, Optional ByRef UpPipeIndex As Integer = 0, Optional ByRef Cd As Single = 0.6) As Single
        Dim RootFound As Single
        Dim iter As Long
        Dim UpAr As Single
        Dim Coeffs(2) As Single
        Dim xi_ave As Double
        Dim XAVE As Single
        Dim PtmP As Double
        Dim rho1 As Double
        Dim Ar As Single
        Dim ArOld As Single
        Dim mdot1 As Double
        Dim P1, temp1, TStatic As Double
        Dim rg1 As Double
        Dim AREA_SONIC As Double
        Dim PSTAG As Double
        Dim GAMMA, z1 As Double
        Dim CheckSingleRoot As Single
        Dim MaxIter As Long


        ' CheckSingleRoot starts at 1 so the convergence loop runs at least once.
        CheckSingleRoot = 1.0#
        XAVE = 0.000001
        iter = 0
        MaxIter = 10000

        If UpPipeIndex = 0 Then
            ' UpPipeIndex is ByRef, so the default taken from the junction's directed pipe is
            ' written back to the caller's variable.
            UpPipeIndex = JctObj(JctIndex).Pipeindex(CJctCommon.PipeEndEnum.PipeDirected)
        End If

        With PipeObj(UpPipeIndex)
            P1 = .OutputPressureStag(2)
            temp1 = .OutputTemperatureStag(2)
            GAMMA = .OutputGamma(2)
            z1 = .OutputZ(2)
            rg1 = .OutputRg(2)
            mdot1 = System.Math.Abs(.OutputFlowPipe)
            AREA_SONIC = .Area(diaChangeEnum.diaSolverReduced)  'using SolverReduced avoids Nan
        End With
        'rho1 is upstream density
        rho1 = DensityStaticInPipe(UpPipeIndex, 2, -1.0E+20)

        ' A status of 2 or more is treated as sonic, and the area then comes straight from the
        ' sonic-area relation, with no iteration.
        If PipeObj(UpPipeIndex).ChokeStatus >= 2 Then
            'pipe is sonic. just compute the area for rho*A*v equal to mdot.
            FindOrificeEquivArea = CSng(SonicArea(UpPipeIndex, mdot1, temp1, P1, z1, GAMMA, rg1) / Cd)
            Exit Function
        End If

        ' UpAr, the sonic area at the upstream state, is the lower bound the loop clamps the area
        ' to.
        UpAr = SonicArea(UpPipeIndex, mdot1, temp1, P1, z1, GAMMA, rg1)

        ' The quadratic x^2 + x/(Cd^2 K) - 1/(Cd^2 K) = 0 has exactly one positive root. For Cd
        ' 0.6 and K 1 it is about 0.781, giving a first area of about 0.781*0.6 ≈ 0.468 times the
        ' pipe area.
        Coeffs(2) = 1.0#
        Coeffs(1) = CSng(1.0# / (System.Math.Pow(Cd, 2)) / KFactor)
        Coeffs(0) = CSng(-1.0# / (System.Math.Pow(Cd, 2)) / KFactor)

        CommonNumbers.FindRoot(Coeffs, 2, RootFound, 0.0#, True, False, True, 1.0E-05)

        'equiv orifice area
        Ar = CSng(RootFound * AREA_SONIC * Cd)

        'Calculate upstream pressure based on previous Ar guess inside loop
        PSTAG = P1 - KFactor * 0.0002158399718807119 * System.Math.Pow(mdot1, 2) / (2.0# * rho1 * System.Math.Pow(AREA_SONIC, 2))
        PtmP = PSTAG

        ' Each pass takes the Mach number from the flow parameter at the current area, finds the
        ' static pressure there, and scales the area by PSTAG/PtmP. For example area 1.0 with
        ' PSTAG 95 and PtmP 90 becomes about 1.056.
        Do While Not (CheckSingleRoot < XAVE Or iter > MaxIter)
            iter = iter + 1
            ArOld = Ar

            'Get Mach number
            xi_ave = M_Trans(F_Trans(P1, temp1, mdot1, Ar), z1, GAMMA, rg1)
            PtmP = PStatic(UpPipeIndex, P1, xi_ave, GAMMA, rg1, temp1, TStatic, -1)

            'Get vena contracta area
            Ar = CSng(ArOld * PSTAG / PtmP)

            ' Prevents the update from settling on the root below the sonic area by holding the
            ' area at UpAr.
            If Ar < UpAr Then
                'happens if there are 2 roots
                Ar = UpAr
            End If

            CheckSingleRoot = System.Math.Abs((ArOld - Ar) / Ar)

        Loop

        ' Exceeding 10000 iterations returns the special output flag value instead of an area.
        If iter > MaxIter Then
            'must be a problem
            FindOrificeEquivArea = CSng(GetSpecialOutputFlags(3, False))
            Exit Function
        Else
            FindOrificeEquivArea = CSng(Ar / Cd)
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Returns the known flow set by a junction at either end of the leg, or 0. The checks run in a
    ''' fixed priority, and the first that matches wins: known-flow junction at end 1 then end 2,
    ''' summation at either end (0), flow control valve at end 1 then end 2, pump at end 1 then end
    ''' 2.
    ''' </summary>
    Public Function FindKnownUserUnitsFlowInLeg(ByRef Leg As Integer) As Single

        Dim Jct1, Jct2 As Integer

        FindKnownUserUnitsFlowInLeg = 0.0#
        Jct1 = SolverLegObj(Leg).JctIndexAtEndPoint(1)
        Jct2 = SolverLegObj(Leg).JctIndexAtEndPoint(2)

        If JctObj(Jct1).JctType = JctTypeEnum.known_flow_jun Then
            FindKnownUserUnitsFlowInLeg = JctObj(Jct1).JFlowKnown.Flow
        ElseIf JctObj(Jct2).JctType = JctTypeEnum.known_flow_jun Then
            FindKnownUserUnitsFlowInLeg = JctObj(Jct2).JFlowKnown.Flow
        ElseIf JctObj(Jct1).JctType = JctTypeEnum.summation Then
            FindKnownUserUnitsFlowInLeg = 0.0#       'added for summation junction in solver leg
        ElseIf JctObj(Jct2).JctType = JctTypeEnum.summation Then
            FindKnownUserUnitsFlowInLeg = 0.0#         'added for summation junction in solver leg
        ElseIf JctIsFCV(Jct1) Then
            'JctObj(Jct1).JControlValve.ControlValue is in lbm/hr
            FindKnownUserUnitsFlowInLeg = CSng(JctObj(Jct1).JControlValve.ControlValue)
        ElseIf JctIsFCV(Jct2) Then
            'JctObj(Jct2).JControlValve.ControlValue is in lbm/hr
            FindKnownUserUnitsFlowInLeg = CSng(JctObj(Jct2).JControlValve.ControlValue)
        ElseIf JctObj(Jct1).JctType = JctTypeEnum.pump_jun Then
            ' A reduced-speed pump gives its design flow, and a type-2 pump in mass-flow control
            ' state gives its control value. Any other pump yields 0 and also stops the end-2
            ' checks from running.
            If JctObj(Jct1).JPump.PumpType = PumpTypeEnum.reduced_speed Then
                FindKnownUserUnitsFlowInLeg = JctObj(Jct1).JPump.DesignFlowHead
            ElseIf JctObj(Jct1).JPump.ControlType = 2 And PUMPMod.PumpCtrlState(Jct1) = PumpCtrlEnum.massflow Then
                FindKnownUserUnitsFlowInLeg = JctObj(Jct1).JPump.ControlValue
            End If
        ElseIf JctObj(Jct2).JctType = JctTypeEnum.pump_jun Then
            If JctObj(Jct2).JPump.PumpType = PumpTypeEnum.reduced_speed Then
                FindKnownUserUnitsFlowInLeg = JctObj(Jct2).JPump.DesignFlowHead
            ElseIf JctObj(Jct2).JPump.ControlType = 2 And PUMPMod.PumpCtrlState(Jct2) = PumpCtrlEnum.massflow Then
                FindKnownUserUnitsFlowInLeg = JctObj(Jct2).JPump.ControlValue
            End If
        End If
    End Function
    ''' <summary>
    ''' Depth-first search from StartJctIndex along LegIndex to the far junction. It returns True
    ''' when a junction that can set leg pressure is reachable without crossing a boundary, and then
    ''' promotes each outflow leg on that path to inflow.
    ''' </summary>
    Private Function FindRefPressureAndSetFlowGroup(ByRef LegDone() As Integer, ByRef LegIndex As Integer, ByRef StartJctIndex As Integer) As Boolean
        If EXE_Mode Then
            On Error Resume Next
        End If
        Dim IsBoundary, OtherLeg As Boolean
        Dim j, NextJct, NextLeg, NextJctType As Integer

        If LegDone(LegIndex) Then
            FindRefPressureAndSetFlowGroup = False
            Exit Function
        Else
            ' A visited leg is marked -1, and any nonzero mark makes later visits return False.
            ' This stops the recursion from cycling round loops, and a leg reached by two paths is
            ' examined only once.
            LegDone(LegIndex) = -1
        End If

        NextJct = SolverLegObj(LegIndex).FirstJctIndex
        ' The far junction is whichever end of the leg is not StartJctIndex; an index of 0 means a
        ' dead end.
        If NextJct = StartJctIndex Then NextJct = SolverLegObj(LegIndex).LastJctIndex
        If NextJct = 0 Then
            FindRefPressureAndSetFlowGroup = False
            Exit Function
        End If

        'O.K. we can return if the leg going in...This will cause inflow toggle to be initialized to .FALSE.  This
        '       should be the default and writes down boundary legs as such due to requirement that boundary
        'junctions in before this routine was called
        If JctCanSetLegPressure(LegIndex, NextJct) Then
            'Kludge to set BCinProc leg to inflow
            If SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupOutflow Then SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupInflow
            FindRefPressureAndSetFlowGroup = True
            Exit Function
        End If

        IsBoundary = False
        NextJctType = JctObj(NextJct).JctType
        ' Boundaries end the search with False: known-pressure junctions that are not
        ' pressure-control valves, flow pumps, exit types and burst relief valves.
        If NextJctType = JctTypeEnum.known_pr_jun And Not JctIsPDCV(NextJct) Then
            IsBoundary = True
        ElseIf NextJctType = JctTypeEnum.pump_jun And JctIsFlowPump(NextJct) Then
            'prevents flow direction from being indeterminate when there is an FCV in just one of 2 parallel legs
            ' with a source/sink pump in the other leg
            IsBoundary = True
        ElseIf Is_Exit_Type(NextJct) Then
            IsBoundary = True
        ElseIf NextJctType = JctTypeEnum.reliefvalve Then
            If JctObj(NextJct).JReliefValve.ValveType = ValveTypeEnum.Burst Then
                IsBoundary = True
            End If
        End If
        'Am I a boundary leg

        'O.K. we can return if (1) it is a boundary leg (2)a pump leg that is inflow or an outflow control leg, or
        '(3)  a leg that has been reset and there is an obvious return path from our previous junction.  This
        'should still go on regardless of whether or not we have inflow or outflow, as we only set the group
        'for legs which have inflow, and all of the above cases are initialized to outflow and we haven't lost
        'the return path.

        If IsBoundary Then
            FindRefPressureAndSetFlowGroup = False
            Exit Function
        End If

        ' Recurses into every other leg at the junction, skipping the arriving leg and closed
        ' legs; the GoTo acts as a continue. The first success promotes this leg and stops.
        For j = 1 To JctObj(NextJct).NumLegsAtJct
            NextLeg = JctObj(NextJct).LegsAtJct(j)
            If (NextLeg = LegIndex) Or SolverLegObj(NextLeg).LegType = CLegObject.legtypeEnum.legtypeClosed Then GoTo CheckNextLeg
            OtherLeg = FindRefPressureAndSetFlowGroup(LegDone, NextLeg, NextJct)
            If OtherLeg Then
                'If we are still on an outflow leg and we found out that this leg
                '  is the real inflow leg(ie this leg can set the pressure on one or
                'more of the legs after it in the flow direction), then we should write down
                'At end of Subroutine LegPressure we check all legs for each non-boundary junction
                'first for FlowGroup = 3 (leggroupInflow), if not present we have a loop for the above junction against the above legs flow direction.
                'This test is definitive because at this point we have gone
                'all the way around a circuit without being able to go against the flow direction at any junction.
                'The reason we could not go against the flow at all junctions is because a LegPressure calculation could not be set for
                'some junction.
                If SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupOutflow Then SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupInflow
                FindRefPressureAndSetFlowGroup = True
                Exit Function
            End If
CheckNextLeg:
        Next j
        FindRefPressureAndSetFlowGroup = False
    End Function
    ''' <summary>
    ''' Sonic-throat area for a junction: flow*sqrt(T0)/P0 divided by the Mach function at Mach 1,
    ''' taken at one end of an attached pipe. Cases that cannot be sized return the special output
    ''' flag instead.
    ''' </summary>
    Public Function FindSonicAreaForOutput(ByRef JctIndex As Integer, Optional ByRef Flow1 As Single = -1.0E+30) As Single

        Dim TempArea As Single
        Dim EndPt, PipeIndx As Integer
        Dim GAMMA, z, rg As Double

        EndPt = 0
        PipeIndx = 0

        With JctObj(JctIndex)
            ' A positive signed index in slot 1 selects end 2 of that pipe and a negative one
            ' selects end 1. Slot 2 is tried the same way only when slot 1 is empty.
            If .Pipeindexsigned(1) > 0 Then
                PipeIndx = .Pipeindex(GlobalMod.ValveLegEnum.upstreamPipe)
                EndPt = 2
            ElseIf .PipeindexSigned(1) < 0 Then
                PipeIndx = .Pipeindex(GlobalMod.ValveLegEnum.upstreamPipe)
                EndPt = 1
            End If
            If PipeIndx = 0 Then
                If .Pipeindexsigned(2) > 0 Then
                    PipeIndx = .Pipeindex(GlobalMod.ValveLegEnum.downstreamPipe)
                    EndPt = 2
                ElseIf .Pipeindexsigned(2) < 0 Then
                    PipeIndx = .Pipeindex(GlobalMod.ValveLegEnum.downstreamPipe)
                    EndPt = 1
                End If
            End If
        End With

        If PipeIndx = 0 Then
            FindSonicAreaForOutput = CSng(GetSpecialOutputFlags(3, False))
            Exit Function
        End If

        GAMMA = PipeObj(PipeIndx).OutputGamma(EndPt)
        z = PipeObj(PipeIndx).OutputZ(EndPt)
        rg = PipeObj(PipeIndx).OutputRg(EndPt)
        With PipeObj(PipeIndx)
            ' A non-positive stagnation pressure returns the flag before the division below.
            If .OutputPressureStag(EndPt) <= 0.0# Then
                FindSonicAreaForOutput = CSng(GetSpecialOutputFlags(3, False))
                Exit Function
            End If
            ' A Flow1 below -1E+29 means none was given. The flow is then taken from the relief
            ' valve's spray rate, from a two-pipe spray junction's outflow, or else from the pipe
            ' flow magnitude. Flow1 is ByRef, so the caller sees the chosen value.
            If Flow1 < -1.0E+29 Then

                If JctObj(JctIndex).JctType = JctTypeEnum.reliefvalve Then
                    If JctObj(JctIndex).JReliefValve.ValveType = ValveTypeEnum.Spray Then
                        Flow1 = System.Math.Abs(JctObj(JctIndex).JReliefValve.MDotSpray)
                    Else
                        Flow1 = CSng(System.Math.Abs(PipeObj(PipeIndx).OutputFlowPipe))
                    End If
                ElseIf JctObj(JctIndex).JctType = JctTypeEnum.Spray Then
                    If JctObj(JctIndex).NumberOfPipes = 2 Then
                        Flow1 = CSng(System.Math.Abs(JctObj(JctIndex).JSpray.FlowOut))
                    Else
                        Flow1 = CSng(System.Math.Abs(PipeObj(PipeIndx).OutputFlowPipe))
                    End If
                Else
                    Flow1 = CSng(System.Math.Abs(PipeObj(PipeIndx).OutputFlowPipe))
                End If
            End If

            TempArea = CSng(Flow1 * System.Math.Sqrt(PipeObj(PipeIndx).OutputTemperatureStag(EndPt)) / PipeObj(PipeIndx).OutputPressureStag(EndPt) / MachFunction(1.0#, GAMMA, z, rg))

        End With

        Select Case JctObj(JctIndex).JctType
            Case JctTypeEnum.access_jun, JctTypeEnum.pipe_end
                ' Access and pipe-end junctions are flagged when they join two or more pipes or
                ' carry a junction flow above 1E-8; user source junctions are always flagged.
                If JctObj(JctIndex).NumberOfPipes >= 2 Or Abs(JctObj(JctIndex).FlowJct) > 0.00000001 Then
                    FindSonicAreaForOutput = CSng(GetSpecialOutputFlags(3, False))
                Else
                    FindSonicAreaForOutput = TempArea
                End If
            Case JctTypeEnum.user_source_jun : FindSonicAreaForOutput = CSng(GetSpecialOutputFlags(3, False))
            Case Else : FindSonicAreaForOutput = TempArea
        End Select

    End Function
    ''' <summary>
    ''' Adiabatic (Fanno) fL/D from Mach number. At M = 1 the log argument is (γ+1)/(γ+1), so the
    ''' result is 0. M or gamma equal to 0 returns 0 instead of the unbounded value.
    ''' </summary>
    Private Function fL_D_Adiabatic(ByRef M As Double, ByRef GAMMA As Double) As Double
        Dim MMed, Chk As Double
        If M = 0.0# Or GAMMA = 0.0# Then
            Return 0.0#
        End If
        MMed = System.Math.Pow(M, 2)
        Chk = 1.0# - MMed
        fL_D_Adiabatic = Chk / (GAMMA * MMed) + 0.50# * (GAMMA + 1.0#) / GAMMA * System.Math.Log((GAMMA + 1.0#) * MMed / (2.0# * (1.0# + MMed * (GAMMA - 1.0#) / 2.0#)))

    End Function
    ''' <summary>
    ''' Derivative of fL_D_Adiabatic with respect to M squared. For gamma 1.4 at M = 1 it is -1/1.4
    ''' + 0.857*(1 - 0.2/1.2) ≈ 0, the minimum of the curve.
    ''' </summary>
    Private Function fL_D_Adiabatic_dMSQ(ByRef M As Double, ByRef GAMMA As Double) As Double
        Dim MMed, GamP1, GamM1 As Double
        If M = 0.0# Or GAMMA = 0.0# Then
            Return 0.0#
        End If
        MMed = System.Math.Pow(M, 2)
        GamP1 = 0.50# * (GAMMA + 1.0#) / GAMMA
        GamM1 = 0.50# * (GAMMA - 1.0#)
        fL_D_Adiabatic_dMSQ = -1.0# / (GAMMA * System.Math.Pow(MMed, 2)) + GamP1 / MMed - GamP1 * GamM1 * (1.0# / (1.0# + GamM1 * MMed))
    End Function
    ''' <summary>
    ''' Isothermal fL/D, which is zero where gamma*M^2 = 1; for gamma 1.4 that is M ≈ 0.845. A zero
    ''' M or gamma returns 0.
    ''' </summary>
    Private Function fL_D_Isothermal(ByRef M As Double, ByRef GAMMA As Double) As Double
        Dim MMed, Chk As Double
        If M = 0.0# Or GAMMA = 0.0# Then
            Return 0.0#
        End If
        MMed = System.Math.Pow(M, 2)
        Chk = 1.0# - GAMMA * MMed
        fL_D_Isothermal = Chk / (GAMMA * MMed) + System.Math.Log(GAMMA * MMed)
    End Function
    ''' <summary>
    ''' Derivative of fL_D_Isothermal with respect to M squared, -1/(γx²) + 1/x with x = M², which
    ''' is zero at x = 1/gamma.
    ''' </summary>
    Private Function fL_D_Isothermal_dMSQ(ByRef M As Double, ByRef GAMMA As Double) As Double
        Dim MMed, GamP1, GamM1 As Double
        If M = 0.0# Or GAMMA = 0.0# Then
            Return 0.0#
        End If
        MMed = System.Math.Pow(M, 2)
        GamP1 = 0.50# * (GAMMA + 1.0#) / GAMMA
        GamM1 = 0.50# * (GAMMA - 1.0#)
        fL_D_Isothermal_dMSQ = -1.0# / (GAMMA * System.Math.Pow(MMed, 2)) + 1.0# / MMed
    End Function
    Private Function GetPipeSolution(ByRef PipeIndex As Integer, ByVal ParameterType As Integer, ByRef EndPoint As Integer, ByVal TargetUnits As String) As Single
        Dim JctIndex As Integer = PipeObj(PipeIndex).JctIndexAtPipeEnd(EndPoint)
        Dim tmp As Integer
        Dim FlipSign As Boolean
        Dim Use2MaxMin As Boolean


        ' Velocity is always the signed average over both ends, whatever EndPoint is. Pressure
        ' cases pick the input-end value only when EndPoint is pipeendInput, else the output end.
        ' Temperature is the stagnation value at EndPoint, and any other parameter type returns 0.
        Select Case ParameterType
            Case NODEPARAMETERS.velocity
                ' convert from sign fps to ftps (going from code units to user FPS ONLY)
                GetPipeSolution = CSng(VelocityInPipe(PipeIndex, 0) * Convert_From_FPS(TargetUnits))

            Case NODEPARAMETERS.Pressure
                If EndPoint = PipeEndEnum.pipeendInput Then
                    tmp = NODEPARAMETERS.pipeinputMaxPress
                Else
                    tmp = NODEPARAMETERS.pipeoutputMaxPress
                End If
                FlipSign = False
                Use2MaxMin = False
                GetPipeSolution = ConvertPressure(MaxMinPipePress(PipeIndex, tmp, FlipSign, Use2MaxMin), "", TargetUnits, -1)

            Case NODEPARAMETERS.MinPressure
                If EndPoint = PipeEndEnum.pipeendInput Then
                    tmp = NODEPARAMETERS.pipeinputMinPress
                Else
                    tmp = NODEPARAMETERS.pipeoutputMinPress
                End If
                Use2MaxMin = False
                FlipSign = False
                GetPipeSolution = ConvertPressure(MaxMinPipePress(PipeIndex, tmp, Use2MaxMin, FlipSign), "", TargetUnits, -1)

            Case NODEPARAMETERS.Temperature
                GetPipeSolution = ConvertTemperature(CSng(PipeObj(PipeIndex).OutputTemperatureStag(EndPoint)), "", TargetUnits)

        End Select

    End Function

End Module
