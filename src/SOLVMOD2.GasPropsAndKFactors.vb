' Gathers gas properties and junction loss factors for a pipe-network gas solver.
' GetProps_Cp_Gamma_Z_ASonic picks one of three property sources by the system's database setting
' and returns Cp, gamma, Z and sonic speed, plus viscosity, conductivity and Reynolds number on
' request, all through ByRef arguments. The K-factor functions find the junction at one end of a
' pipe from the sign of its flow, ask GetReferencePipesForPSM for reference pipes there, and turn
' a pressure difference from those pipes into a K by dividing by this pipe's dynamic pressure.
' DPStatic_Jct forms static pressure differences across junctions, and ChkPumpCavit scans
' compressor/fan junctions and adds warnings to the output form. All of them read solved values
' from the shared PipeObj, JctObj and SolverLegObj arrays, so those outputs must be filled before
' these are called.
Option Strict Off
Option Explicit On

Imports CodeBase.COMMON

Partial Module SOLVMOD2

    ''' <summary>
    ''' Returns its results through the ByRef arguments; the optional ones are written only when
    ''' ExtendedProps is True. In the ASME branch, a failed property call leaves every output as the
    ''' caller passed it and only sets SolverError.
    ''' </summary>
    Public Sub GetProps_Cp_Gamma_Z_ASonic(ByVal Pipe As Integer, ByVal T As Double, ByVal p As Double, ByRef CP1 As Single, ByRef GAMMA As Double, ByRef ZValue As Double, ByRef ASonic As Double, Optional ByRef ExtendedProps As Boolean = False, Optional ByRef mdot As Double = 0, Optional ByRef Mu1 As Double = 0, Optional ByRef kt1 As Double = 0, Optional ByRef ReNum As Single = 0, Optional ByRef TMeanSupplied As Boolean = False, Optional ByRef GetUncorrectedGamma As Boolean = False)

        ' Slots 1 to 6 are used and slot 0 is not; the order of PropFlags sets the order in which
        ' values come back in PropVals.
        Dim PropFlags(6) As Integer
        Dim PropVals(6) As Double
        Dim i As Integer
        Dim ErrCode As Integer
        Dim rg As Double
        Dim AllowPhase As FLUID.allowphaseEnum
        Dim cpASME As Double
        Dim gammaTheo As Double

        ' T and p are ByVal, so this clamping changes only the values used here, not the caller's.
        T = TemperatureLimit(T)
        p = PressureLimit(p)

        ' A Pipe of zero or less falls back to pipe 1's gas constant, so a caller with no pipe
        ' still gets an rg.
        If Pipe > 0 Then
            rg = PipeObj(Pipe).OutputRg(1)
        Else
            rg = PipeObj(1).OutputRg(1)
        End If
        If (COMPDATA.SystemData.DatabaseSource = DatabaseSourceEnum.PhysPropDB) Then
            ' Cp must come first because GammaInPipe takes CP1, and Z and gamma must both be set
            ' before a_sonic uses them.
            CP1 = CP_Arrow(Pipe, T, p)
            ZValue = Z(CShort(Pipe), p, T, ZValue)
            GAMMA = GammaInPipe(Pipe, T, p, CP1, GetUncorrectedGamma)
            ASonic = a_sonic(Pipe, T, p, ZValue, GAMMA, rg)
            If ExtendedProps Then
                Mu1 = mu(Pipe, T, p)
                kt1 = kt(Pipe, T, p)
                Dim Rho1 As Double
                ' Density is built from the Z just computed, so it agrees with the sonic speed and
                ' gamma passed on to Re_Arrow.
                Rho1 = Rho(Pipe, p, T, rg, ZValue)
                ReNum = Re_Arrow(Pipe, mdot, T, p, TMeanSupplied, True, Rho1, GAMMA, ASonic, Mu1)
            End If
        ElseIf (COMPDATA.SystemData.DatabaseSource = DatabaseSourceEnum.AFTFluidPack) Then
            ' Concentrations are set first so that every later Chempak query in this branch
            ' evaluates this pipe's mixture.
            Chempak.AFTSetConcentrations(NumberOfPureFluids, Pipe, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)
            CP1 = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.FluidPropEnum.CpPT, p, T, 0, ErrCode, 0, True, 1))
            ZValue = Chempak.AFTGetChempakPropertyPT(Chempak.FluidPropEnum.ZPT, p, T, 0, ErrCode, 0, True, 1)
            ' Z falls back to 1.0 when the lookup reports an error or returns zero or a negative
            ' value, so later divisions by Z stay defined.
            If ErrCode > 0 Then
                ZValue = 1.0#
            ElseIf ZValue <= 0 Then
                ZValue = 1.0#
            End If
            ' A user gamma is used only when gamma is fixed and the value is above 1.0; otherwise
            ' the theoretical gamma is scaled by GammaCorrection.
            If (COMPDATA.SystemData.GammaSource = GammaSourceEnum.FixedGamma And COMPDATA.SystemData.GammaUser > 1.0#) Then
                GAMMA = COMPDATA.SystemData.GammaUser
            Else
                gammaTheo = CDbl(Chempak.AFTGetChempakPropertyPT(Chempak.FluidPropEnum.Gamma, p, T, 0, ErrCode, 0, True, 1))
                GAMMA = GammaCorrection(Pipe, p, T, rg) * gammaTheo
                ' Keeps gamma within 1.0001 to 3.0; for example, a correction of 0.98 times a
                ' theoretical 1.01 gives 0.9898, which is raised to 1.0001.
                If GAMMA < 1.0# Then
                    GAMMA = 1.0001
                End If
                If GAMMA > 3.0# Then
                    GAMMA = 3.0#
                End If
            End If
            ASonic = a_sonic(Pipe, T, p, ZValue, GAMMA, rg)
            If ExtendedProps Then
                ' ErrCode is not checked for these lookups, so any value Chempak returns is passed
                ' on as is.
                Mu1 = Chempak.AFTGetChempakPropertyPT(Chempak.FluidPropEnum.ViscosPT, p, T, 0, ErrCode, 0, True, 1)
                kt1 = Chempak.AFTGetChempakPropertyPT(Chempak.FluidPropEnum.KtPT, p, T, 0, ErrCode, 0, True, 1)
                Dim RHO As Double
                RHO = Chempak.AFTGetChempakPropertyPT(Chempak.FluidPropEnum.DensityPT, p, T, 0, ErrCode, 0, True, 1)
                ' Unlike the other two branches, density here comes straight from Chempak, and
                ' Re_Arrow is called with its sixth flag False.
                ReNum = Re_Arrow(Pipe, mdot, T, p, TMeanSupplied, False, RHO, GAMMA, ASonic, Mu1)
            End If
        ElseIf (COMPDATA.SystemData.DatabaseSource = DatabaseSourceEnum.ASMEDatabase) Then
            ' i counts the properties requested: 4 by default, or 6 when conductivity and
            ' viscosity are added in slots 5 and 6.
            i = 4
            PropFlags(1) = FLUID.PropsEnum.Props_DensitypT
            PropFlags(2) = FLUID.PropsEnum.Props_CpPT
            PropFlags(3) = FLUID.PropsEnum.Props_GammaPT
            PropFlags(4) = FLUID.PropsEnum.Props_SonicVel
            If ExtendedProps Then
                PropFlags(i + 1) = FLUID.PropsEnum.Props_KtPT
                PropFlags(i + 2) = FLUID.PropsEnum.Props_ViscosPT
                i = i + 2
            End If
            AllowPhase = FLUID.allowphaseEnum.allowphaseVaporOnly
            ' Pressure is passed in psia and temperature in deg. R, and only the vapor phase is
            ' allowed.
            CalcASME97Props(1, p, "psia", FLUID.Interpolation.ByPressure, T, "deg. R", i, PropFlags, PropVals, AllowPhase, ErrCode)
            If ErrCode <> 0 Then
                SolverError = SolverErrorEnum.STMCALC_ERROR
            Else
                Dim Rho1 As Double
                Rho1 = PropVals(1) 'Rho
                CP1 = CSng(PropVals(2)) 'CP
                ' Slot 3 holds the value requested as Props_GammaPT, even though the variable is
                ' named cpASME.
                cpASME = PropVals(3) 'Gamma
                ASonic = PropVals(4) 'ASonic
                If ExtendedProps Then
                    Mu1 = PropVals(5) 'Viscosity
                    kt1 = PropVals(6) 'Conductivity
                End If
                ' Z is taken from the relation Z = p / (rho × rg × T), with the fixed factors in
                ' the expression applied to the product.
                ZValue = p / (T * Rho1 * rg * 0.0069444438888889 / 0.00128506746)
                'Gamma Correction if applicable
                If (COMPDATA.SystemData.GammaSource = GammaSourceEnum.FixedGamma And COMPDATA.SystemData.GammaUser > 1.0#) Then
                    GAMMA = COMPDATA.SystemData.GammaUser
                Else
                    ' Uses the same fixed-gamma rule and the same 1.0001 to 3.0 clamp as the
                    ' Chempak branch.
                    GAMMA = GammaCorrection(Pipe, p, T, rg) * cpASME
                    If GAMMA < 1.0# Then
                        GAMMA = 1.0001
                    End If
                    If GAMMA > 3.0# Then
                        GAMMA = 3.0#
                    End If
                End If
                If ExtendedProps Then
                    ReNum = Re_Arrow(Pipe, mdot, T, p, TMeanSupplied, True, Rho1, GAMMA, ASonic, Mu1)
                End If
            End If
        End If

    End Sub
    ' This function provides the K-factor to be applied in conjunction with primary piping K-factor for momentum mixing continuity.
    Private Function GetKFactorForMomentumMixingUpstream(ByRef PipeIndex As Integer) As Single
        ' The upstream junction is the one at end 1 when flow is zero or positive, and at end 2
        ' when flow is negative. The K is 0 unless a reference pipe exists and all flows and the
        ' reference velocity are positive.
        Dim JctIndex As Integer
        Dim CurrentPipeExitAngle As Single
        Dim PipeEnd, OtherPipeEnd As Integer
        Dim PipeVelocity, PipeFlowRate, CurrentPipeFlowRate, RefPressureStag As Single
        Dim VelxTanRef As Single
        Dim CurrentPipeArea As Single
        Dim RefPipe, CurrentPipe As Integer
        Dim TheoRefPressureStag, TheoAddedPipePressureStag, TheoAddedPipeVel As Single
        Dim GAMMA, MachNumberRef As Single
        Dim KFactor As Single = 0
        With PipeObj(PipeIndex)
            CurrentPipeExitAngle = .StaticBoundaryAngle
            If .OutputFlowPipe >= 0 Then
                JctIndex = .JctIndexAtPipeEnd(1)
            Else
                JctIndex = .JctIndexAtPipeEnd(2)
            End If
            PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
        End With
        ' RefPipe and CurrentPipe are filled by GetReferencePipesForPSM; a RefPipe of zero or less
        ' leaves KFactor at 0.
        Call GetReferencePipesForPSM(ePSMMethodType.Mixing, PipeIndex, JctIndex, RefPipe, CurrentPipe)
        If RefPipe > 0 Then
            OtherPipeEnd = FindPipeEndpoint(RefPipe, JctIndex)
            CurrentPipeArea = PipeObj(RefPipe).Area(diaChangeEnum.diaSolverReduced)
            With PipeObj(RefPipe)
                ' All values are read at the reference pipe's end that meets this junction.
                ' TheoRefPressureStag holds a stagnation temperature, despite its name.
                RefPressureStag = .OutputPressureStag(OtherPipeEnd)
                PipeFlowRate = Math.Abs(.OutputFlowPipe)
                TheoRefPressureStag = .OutputTemperatureStag(OtherPipeEnd)
                PipeVelocity = VelocityInPipe(RefPipe, OtherPipeEnd)
                GAMMA = .OutputGamma(OtherPipeEnd)
                MachNumberRef = .OutputMachNumber(OtherPipeEnd)
            End With
            ' A positive CurrentPipe means a single other pipe. Otherwise every pipe at the
            ' junction except this one and the reference is combined.
            If CurrentPipe > 0 Then 'Only One Pipe
                OtherPipeEnd = FindPipeEndpoint(CurrentPipe, JctIndex)
                CurrentPipeFlowRate = Math.Abs(PipeObj(CurrentPipe).OutputFlowPipe)
                TheoAddedPipePressureStag = PipeObj(CurrentPipe).OutputTemperatureStag(OtherPipeEnd)
                TheoAddedPipeVel = VelocityInPipe(CurrentPipe, OtherPipeEnd)
            Else 'Multiple Pipes sum of remaining flow rates
                CurrentPipeFlowRate = 0
                TheoAddedPipePressureStag = 0
                TheoAddedPipeVel = 0
                Dim PipeCount As Integer
                For PipeCount = 1 To JctObj(JctIndex).NumberOfPipes
                    If ((JctObj(JctIndex).PipeIndex(PipeCount) <> PipeIndex) And (JctObj(JctIndex).PipeIndex(PipeCount) <> RefPipe)) Then
                        CurrentPipe = JctObj(JctIndex).PipeIndex(PipeCount)
                        OtherPipeEnd = FindPipeEndpoint(CurrentPipe, JctIndex)
                        With PipeObj(CurrentPipe)
                            CurrentPipeFlowRate = CurrentPipeFlowRate + Math.Abs(.OutputFlowPipe)
                            ' Temperature and velocity are weighted by each pipe's flow. For
                            ' example, flows of 2 and 3 at 500 and 600 give (1000 + 1800) / 5 =
                            ' 560.
                            TheoAddedPipePressureStag = TheoAddedPipePressureStag + Math.Abs(.OutputFlowPipe) * .OutputTemperatureStag(OtherPipeEnd)
                            TheoAddedPipeVel = TheoAddedPipeVel + Math.Abs(.OutputFlowPipe) * VelocityInPipe(CurrentPipe, OtherPipeEnd)
                        End With
                    End If
                Next
                ' When the summed flow is zero these averages are not finite, but they go unused
                ' because the check below requires a positive flow.
                TheoAddedPipePressureStag = TheoAddedPipePressureStag / CurrentPipeFlowRate
                TheoAddedPipeVel = TheoAddedPipeVel / CurrentPipeFlowRate
            End If
            If (CurrentPipeFlowRate > 0 And PipeFlowRate > 0 And PipeVelocity > 0) Then
                ' RefPStag × (gamma × M² / 2 × flow ratio × (1 + temperature ratio − 2 × velocity
                ' ratio × cos angle)), with the angle converted from degrees to radians. With
                ' gamma 1.4 and M 0.2, the leading factor is 0.028.
                VelxTanRef = RefPressureStag * (GAMMA * MachNumberRef ^ 2 / 2 * CurrentPipeFlowRate / PipeFlowRate * (1 + TheoAddedPipePressureStag / TheoRefPressureStag - 2 * TheoAddedPipeVel / PipeVelocity * Math.Cos(CurrentPipeExitAngle * 3.1415927 / 180)))
                If (UseAltMomentumMixing) Then
                    ' The alternate form replaces gamma/2 with (gamma − 1)/gamma; with gamma 1.4
                    ' and M 0.2, the factor becomes about 0.0114 instead of 0.028.
                    VelxTanRef = RefPressureStag * ((GAMMA - 1) / GAMMA) * (CurrentPipeFlowRate / PipeFlowRate) * MachNumberRef ^ 2 * (1 + TheoAddedPipePressureStag / TheoRefPressureStag - 2 * TheoAddedPipeVel / PipeVelocity * Math.Cos(CurrentPipeExitAngle * 3.1415927 / 180))
                End If
                ' Dividing by this pipe's dynamic pressure turns the pressure term into a
                ' dimensionless K.
                KFactor = VelxTanRef / DynPressureInPipe_Arrow(JctIndex, PipeIndex, PipeObj(PipeIndex).OutputFlowPipe, False, True)
            End If
        End If
        Return KFactor
    End Function
    ' This function provides the K-factor to be applied in conjunction with primary piping K-factor for static pressure continuity at the downstream boundary of a pipe.
    Private Function GetKFactorForStaticPressureDownstream(ByRef PipeIndex As Integer) As Single
        ' The downstream junction is the one at end 2 when flow is zero or positive, and at end 1
        ' when flow is negative. K stays 0 unless there is a single reference pipe and this pipe's
        ' flow is positive.
        Dim JctIndex As Integer
        Dim CurrentPipeExitAngle As Single
        Dim PipeEnd, OtherPipeEnd As Integer
        Dim RefPipeStaticPressure As Single
        Dim RefPipe As Integer
        Dim KFactor As Single
        KFactor = 0
        With PipeObj(PipeIndex)
            CurrentPipeExitAngle = .StaticBoundaryAngleDownstream
            If .OutputFlowPipe >= 0 Then
                JctIndex = .JctIndexAtPipeEnd(2)
            Else
                JctIndex = .JctIndexAtPipeEnd(1)
            End If
            PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
        End With
        ' The literal 0 fills the CurrentPipe argument, which this static case does not use.
        Call GetReferencePipesForPSM(ePSMMethodType.Static, PipeIndex, JctIndex, RefPipe, 0)
        If RefPipe > 0 Then ' only single reference pipe
            OtherPipeEnd = FindPipeEndpoint(RefPipe, JctIndex)
            With PipeObj(RefPipe)
                ' Up to 90 degrees, the reference pipe's stagnation-minus-static difference is
                ' scaled by sin²; at 30 degrees that is 0.25. At 90 the factor reaches 1, which
                ' matches the unscaled branch above 90.
                If CurrentPipeExitAngle <= 90 Then
                    RefPipeStaticPressure = Math.Sin(CurrentPipeExitAngle * 3.1415927 / 180) ^ 2 * (.OutputPressureStag(OtherPipeEnd) _
                        - PStatic(RefPipe, .OutputPressureStag(OtherPipeEnd), .OutputMachNumber(OtherPipeEnd), .OutputGamma(OtherPipeEnd), .OutputRg(OtherPipeEnd), .OutputTemperatureStag(OtherPipeEnd), .OutputTemperatureStatic(OtherPipeEnd)))
                Else
                    RefPipeStaticPressure = (.OutputPressureStag(OtherPipeEnd) - PStatic(RefPipe, .OutputPressureStag(OtherPipeEnd), .OutputMachNumber(OtherPipeEnd), .OutputGamma(OtherPipeEnd), .OutputRg(OtherPipeEnd), .OutputTemperatureStag(OtherPipeEnd), .OutputTemperatureStatic(OtherPipeEnd)))
                End If
            End With
            With PipeObj(PipeIndex)
                ' A zero or reverse flow leaves KFactor at 0 and avoids dividing by a dynamic
                ' pressure of zero flow.
                If .OutputFlowPipe > 0 Then
                    KFactor = RefPipeStaticPressure / DynPressureInPipe_Arrow(JctIndex, PipeIndex, .OutputFlowPipe, False, True)
                End If
            End With
        End If
        Return KFactor
    End Function
    ' This function provides the K-factor to be applied in conjunction with primary piping K-factor for static pressure continuity at the upstream boundary of a pipe.
    Private Function GetKFactorForStaticPressureUpstream(ByRef PipeIndex As Integer) As Single
        ' Mirrors the downstream version but uses the upstream junction and StaticBoundaryAngle.
        Dim JctIndex As Integer
        Dim CurrentPipeExitAngle As Single
        Dim PipeEnd, OtherPipeEnd As Integer
        Dim RefPipeStaticPressure As Single
        Dim RefPipe As Integer
        Dim KFactor As Single
        KFactor = 0
        With PipeObj(PipeIndex)
            CurrentPipeExitAngle = .StaticBoundaryAngle
            If .OutputFlowPipe >= 0 Then
                JctIndex = .JctIndexAtPipeEnd(1)
            Else
                JctIndex = .JctIndexAtPipeEnd(2)
            End If
            PipeEnd = FindPipeEndpoint(PipeIndex, JctIndex)
        End With
        Call GetReferencePipesForPSM(ePSMMethodType.Static, PipeIndex, JctIndex, RefPipe, 0)
        If RefPipe > 0 Then ' only single reference pipe
            OtherPipeEnd = FindPipeEndpoint(RefPipe, JctIndex)
            With PipeObj(RefPipe)
                ' sin² is applied at every angle, so above 90 degrees it falls again (150 degrees
                ' gives 0.25), unlike the downstream version.
                RefPipeStaticPressure = Math.Sin(CurrentPipeExitAngle * 3.1415927 / 180) ^ 2 * (.OutputPressureStag(OtherPipeEnd) _
                                                            - PStatic(RefPipe, .OutputPressureStag(OtherPipeEnd), .OutputMachNumber(OtherPipeEnd), .OutputGamma(OtherPipeEnd), .OutputRg(OtherPipeEnd), .OutputTemperatureStag(OtherPipeEnd), .OutputTemperatureStatic(OtherPipeEnd)))
            End With
            With PipeObj(PipeIndex)
                If .OutputFlowPipe > 0 Then
                    KFactor = RefPipeStaticPressure / DynPressureInPipe_Arrow(JctIndex, PipeIndex, .OutputFlowPipe, False, True)
                End If
            End With
        End If
        Return KFactor
    End Function

    ''' <summary>
    ''' Returns a static pressure difference across the junction, with a formula chosen by junction
    ''' type and pipe count; a pipe that is not found adds a pressure of 0.
    ''' </summary>
    Public Function DPStatic_Jct(ByRef JctIndex As Integer) As Single
        Dim ThisPipe, OtherPipe, PipeEnd1, PipeEnd2, FittingNum As Integer
        Dim DetachedFlag As Boolean
        Dim PressureStaticPipe1, PressureStaticPipe2 As Double
        Dim DP_Jct As Single
        With JctObj(JctIndex)
            ' For a two-pipe junction of any other type, a positive signed index marks the pipe
            ' whose end 2 meets the junction and a negative one marks end 1. The result is the
            ' static pressure of the first minus that of the second.
            If (Not (.JctType = eJctType.Dead_End_Junction) And Not (.JctType = eJctType.Flow_Joining_Junction) And Not (.JctType = eJctType.Diversion_Junction)) And .NumberOfPipes = 2 Then
                If .PipeIndexSigned(1) > 0 Then
                    PipeEnd1 = 2
                    ThisPipe = .PipeIndex(1)
                ElseIf .PipeIndexSigned(2) > 0 Then
                    PipeEnd1 = 2
                    ThisPipe = .PipeIndex(2)
                End If
                If ThisPipe > 0 Then
                    With PipeObj(ThisPipe)
                        PressureStaticPipe1 = PStatic(ThisPipe, .OutputPressureStag(PipeEnd1), .OutputMachNumber(PipeEnd1), .OutputGamma(PipeEnd1), .OutputRg(PipeEnd1), .OutputTemperatureStag(PipeEnd1), .OutputTemperatureStatic(PipeEnd1))
                    End With
                End If
                If .PipeIndexSigned(1) < 0 Then
                    PipeEnd1 = 1
                    OtherPipe = .PipeIndex(1)
                ElseIf .PipeIndexSigned(2) < 0 Then
                    PipeEnd1 = 1
                    OtherPipe = .PipeIndex(2)
                End If
                If OtherPipe > 0 Then
                    With PipeObj(OtherPipe)
                        PressureStaticPipe2 = PStatic(OtherPipe, .OutputPressureStag(PipeEnd1), .OutputMachNumber(PipeEnd1), .OutputGamma(PipeEnd1), .OutputRg(PipeEnd1), .OutputTemperatureStag(PipeEnd1), .OutputTemperatureStatic(PipeEnd1))
                    End With
                End If
                DP_Jct = PressureStaticPipe1 - PressureStaticPipe2
            ' For a dead end with flow into it, this is pipe-end static pressure minus the
            ' junction's stagnation pressure; with flow out of it, the order is reversed.
            ElseIf .JctType = eJctType.Dead_End_Junction And .NumberOfPipes = 1 Then
                FittingNum = .PipeIndex(1)
                If .PipeIndexSigned(1) > 0 Then 'Flow Towards Dead End from Pipe
                    PipeEnd1 = 2
                    With PipeObj(FittingNum)
                        PressureStaticPipe1 = PStatic(FittingNum, .OutputPressureStag(PipeEnd1), .OutputMachNumber(PipeEnd1), .OutputGamma(PipeEnd1), .OutputRg(PipeEnd1), .OutputTemperatureStag(PipeEnd1), .OutputTemperatureStatic(PipeEnd1))
                    End With
                    PressureStaticPipe2 = .OutputPressureStag
                Else
                    PipeEnd1 = 1
                    With PipeObj(FittingNum)
                        PressureStaticPipe2 = PStatic(FittingNum, .OutputPressureStag(PipeEnd1), .OutputMachNumber(PipeEnd1), .OutputGamma(PipeEnd1), .OutputRg(PipeEnd1), .OutputTemperatureStag(PipeEnd1), .OutputTemperatureStatic(PipeEnd1))
                    End With
                    PressureStaticPipe1 = .OutputPressureStag
                End If
                DP_Jct = PressureStaticPipe1 - PressureStaticPipe2
            ElseIf (.JctType = eJctType.Diversion_Junction And .NumberOfPipes = 2) Then
                If .PipeIndexSigned(1) > 0 And .PipeIndexSigned(2) < 0 Then
                    ThisPipe = .PipeIndex(1)
                    OtherPipe = .PipeIndex(2)
                ElseIf .PipeIndexSigned(1) < 0 And .PipeIndexSigned(2) > 0 Then
                    ThisPipe = .PipeIndex(2)
                    OtherPipe = .PipeIndex(1)
                Else
                    ThisPipe = .PipeIndex(1)
                    OtherPipe = .PipeIndex(2)
                End If
                If ThisPipe > 0 Then
                    PipeEnd1 = FindPipeEndpoint(ThisPipe, JctIndex)
                    With PipeObj(ThisPipe)
                        PressureStaticPipe1 = PStatic(ThisPipe, .OutputPressureStag(PipeEnd1), .OutputMachNumber(PipeEnd1), .OutputGamma(PipeEnd1), .OutputRg(PipeEnd1), .OutputTemperatureStag(PipeEnd1), .OutputTemperatureStatic(PipeEnd1))
                    End With
                End If
                If OtherPipe > 0 Then
                    PipeEnd2 = FindPipeEndpoint(OtherPipe, JctIndex)
                    With PipeObj(OtherPipe)
                        PressureStaticPipe2 = PStatic(OtherPipe, .OutputPressureStag(PipeEnd2), .OutputMachNumber(PipeEnd2), .OutputGamma(PipeEnd2), .OutputRg(PipeEnd2), .OutputTemperatureStag(PipeEnd2), .OutputTemperatureStatic(PipeEnd2))
                    End With
                End If
                DP_Jct = PressureStaticPipe1 - PressureStaticPipe2
            Else
                ' Other junctions report the DPJ special output value when any K is nonzero, and 0
                ' otherwise.
                DetachedFlag = Not AllZeroK(JctIndex)
                If DetachedFlag Then
                    DP_Jct = GetSpecialOutputFlags(eOutputVariable.DPJ, False)
                Else
                    DP_Jct = 0
                End If
            End If
        End With
        Return DP_Jct
    End Function

    Public Sub GetLocalIterationVars(ByRef ControlMode As Integer, ByRef AutoDetect As Integer)
        ' Copies the shared local-iteration settings into the caller's variables.
        ControlMode = LocalIterationMode
        AutoDetect = AutoDetectLocal
    End Sub

    ''' <summary>
    ''' Returns 0 when the junction constant A is zero. Otherwise the flow state at the upstream
    ''' pipe's end 2 gives a Mach number at area A, and the drop from stagnation to static pressure
    ''' becomes a K.
    ''' </summary>
    Private Function FindKFactorOrifice(ByRef JctIndex As Integer, ByRef mdot As Double, ByRef PipeIndexForArea As Integer) As Object
        Dim A As Single
        Dim B As Double
        Dim Mach, PStagUp, PStaticDown, PropZup, rgUp As Double
        Dim ZUp, TStagUp, GammaUpside As Double
        Dim PipeIndexUpstream As Integer
        A = JctConstant(JctIndex, 0)
        If A = 0 Then
            FindKFactorOrifice = 0
            Exit Function
        End If
        ' The gas constant comes from PipeIndexForArea, while pressure, temperature, gamma and Z
        ' come from the junction's first pipe.
        rgUp = PipeObj(PipeIndexForArea).OutputRg(1)
        PipeIndexUpstream = JctObj(JctIndex).PipeIndex(1)
        With PipeObj(PipeIndexUpstream)

            PStagUp = .OutputPressureStag(2)
            TStagUp = .OutputTemperatureStag(2)
            GammaUpside = .OutputGamma(2)
            ZUp = .OutputZ(2)
        End With
        Mach = M_Trans(F_Trans(PStagUp, TStagUp, mdot, A), ZUp, GammaUpside, rgUp)
        PStaticDown = PStatic(PipeIndexForArea, PStagUp, Mach, GammaUpside, rgUp, TStagUp, PropZup)
        B = PStagUp - PStaticDown
        ' 2 × drop × density × area² / mdot² is the drop divided by the dynamic pressure mdot² /
        ' (2 × density × area²), scaled by the fixed factor.
        FindKFactorOrifice = 2 * B / 0.0002158399718807119 * DensityStaticInPipe(PipeIndexForArea, 2, mdot) * PipeObj(PipeIndexForArea).Area(diaChangeEnum.diaSolver) ^ 2 / mdot ^ 2
    End Function

    ' This subroutine is used to warn the user if the pump predicts a pressure which is
    ' so negative as to fall below the cavitation pressure
    Public Sub ChkPumpCavit()

        ' CurPipe holds a junction index, not a pipe index, while JctTagArray is indexed by the
        ' loop's row number.
        Dim CurPipe, CurLeg, PumpPipe As Integer
        Dim PumpEff As Single
        Dim chTmp As String
        Dim PumpDP_Units As String
        Dim JctIndex As Integer

        PumpDP_Units = GetDPUnits()
        For JctIndex = 1 To MaxJctIndex
            ' Each row is mapped through JctIndexFromRow, and junctions that are not compressors
            ' or fans are skipped.
            If JctObj(JctIndexFromRow(JctIndex)).JctType <> eJctType.Compressor_Or_Fan_Junction Then GoTo ChkPumpCavitNext
            CurPipe = JctIndexFromRow(JctIndex)
            With JctObj(CurPipe).JPump

                ' A positive DP_Jct on a fixed-flow pump means the machine added negative
                ' pressure. The warning is skipped when the junction is already marked as in
                ' runout.
                If (.IsFixedFlowPump And (-DP_Jct(CurPipe) < 0) And JctObj(CurPipe).SolutionStatus <> eSolutionStatus.MCHPumpRunout) Then
                    FORMOutput.WarningLevel = eWarningLevel.Yellow
                    FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Junction xxxx Compressor/Fan Added Negative Pressure", CStr(JctTagArray(JctIndex))))
                    'Check if FlowRate is above the pump runout flowrate
                End If

                If .CurrentConfig > 0 And .PumpType = eCompFanType.comptypePumpCurves Then
                    Dim DefaultValue As Single = -1001
                    ' -1001 is passed as the default runout value to GetRunoutFlow.
                    Dim RunoutFlow As Double = GetRunoutFlow(CurPipe, DefaultValue)
                    PumpPipe = JctObj(CurPipe).PipeIndex(1)
                    ' The leg is taken from the junction's first pipe; the absolute value is used
                    ' because PipeInWhichLeg can be negative.
                    CurLeg = Math.Abs(PipeObj(PumpPipe).PipeInWhichLeg)
                    Dim PumpConfig As CPumpConfiguration = .PumpConfig(.CurrentConfig)
                    If UnitsExist(PumpConfig.RunoutFlowUnits) AndAlso SolverLegObj(CurLeg).FlowLeg > RunoutFlow Then
                        FORMOutput.WarningLevel = eWarningLevel.Yellow
                        ' The runout flow shown in the message is recomputed as the configured
                        ' runout flow times the current speed.
                        RunoutFlow = PumpConfig.RunoutFlow * GetPumpSpeed(CurPipe, False)
                        FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Junction xxxx Exceeded Runout Flow Rate of yyyy", CStr(JctTagArray(JctIndex)), FormattedNumber(RunoutFlow, RunoutFlow, RunoutFlow, COMPDATA.OutputData.Digits) & " " & PumpConfig.RunoutFlowUnits))
                    End If
                    PumpConfig = Nothing
                    'Check if Negative Flowrate is above the suction flowrate from the DB
                    PumpConfig = .PumpConfig(.CurrentConfig)
                    ' Any negative leg flow raises a red warning, since the curve cannot predict
                    ' the pressure rise.
                    If SolverLegObj(CurLeg).FlowLeg < 0 Then
                        FORMOutput.WarningLevel = eWarningLevel.Red
                        FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Junction xxxx Had Reverse Flow - Compressor/Fan Pressure Rise Could Not Be Predicted", CStr(JctTagArray(JctIndex))))
                    End If
                    PumpConfig = Nothing
                End If

                If .PumpType = eCompFanType.comptypePumpCurves Then 'Dont worry about power input components/real pumps here
                    Dim PropVal(1) As Double
                    Dim JctOut(1) As Integer
                    JctOut(1) = CurPipe
                    ' Efficiency is fetched only for steady analysis; the transient case does not
                    ' assign it here.
                    Select Case FORMMDI.AnalysisType
                        Case analysisTypeEnum.analysisTypeSteady
                            GetPumpSumOutputVars(ePumpSumType.pumpsumSingleJct, JctOut, PropVal, pumpsumOutputEnum.pumpsumPumpEff, "", 1, False, False, -1, False)
                            PumpEff = CSng(PropVal(1))
                        Case analysisTypeEnum.analysisTypeTransientXTS
                    End Select
                    ' Converts the fraction to percent, so 1.05 becomes 105. A warning is raised
                    ' only above 100 and above the PumpEff threshold from GetSpecialOutputFlags.
                    PumpEff = PumpEff * 100
                    If ((PumpEff > 100) And (PumpEff > GetSpecialOutputFlags(eOutputVariable.PumpEff, True))) Then
                        FORMOutput.WarningLevel = eWarningLevel.Yellow
                        chTmp = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Junction xxxx Compressor/Fan has an efficiency of yyyy", JctObj(CurPipe).NumberAndName(False, eTagLang.DisplayTag, True), FormattedNumber(PumpEff, PumpEff, PumpEff, COMPDATA.OutputData.Digits)) & "%." & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "This is over 100%. This may be due to a density sufficiently greater than the basis of the power input data or an error in the power input data. This affects only the output values for efficiency and power.")
                        FORMOutput.LST_GeneralWarnings.Items.Add(chTmp)
                    End If
                End If
            End With
' Target of the skip for junctions that are not compressors or fans.
ChkPumpCavitNext:
        Next

    End Sub

End Module
