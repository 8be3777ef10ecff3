''' <summary>
''' The steady solve, on models built the way the program builds them: read
''' from model files and run through the program's run command.
''' </summary>
Public Class SteadySolveTests

    <Fact>
    Public Sub OnePipeAtLowSpeedMatchesDarcyWeisbach()
        ' 500 ft of 2 in pipe (roughness 0.00015 ft), 14.75 to 14.70 psia, air at 70 deg. F
        Dim L As Double = 500, D As Double = 2 / 12, Eps As Double = 0.00015
        Dim File As String = TestProgram.TwoTankFile(14.75, 14.7, L, D, Eps)
        Dim Message As String = ""
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                SolveMod.StartSolver()
            End Sub))
        Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)
        ' Hand calculation: dP = f (L/D) rho V^2 / 2 with Colebrook's f, rho = P / (R T) at the
        ' mean pressure, mu = 1.2285E-5 lbm/ft-sec (air, 70 deg. F)
        Dim Rho As Double = 14.725 * 144 / (53.35 * 529.67), Mu As Double = 0.000012285
        Dim A As Double = Math.PI / 4 * D ^ 2, dP As Double = 0.05 * 144 * 32.174
        Dim f As Double = 0.02, V As Double
        For i As Integer = 1 To 50
            V = Math.Sqrt(2 * dP / (f * L / D * Rho))
            f = (-2 * Math.Log10(Eps / D / 3.7 + 2.51 / (Rho * V * D / Mu * Math.Sqrt(f)))) ^ -2
        Next
        Dim HandFlow As Double = Rho * V * A
        Assert.InRange(PipeObj(1).OutputMachNumber(1), 0, 0.02)
        Assert.InRange(PipeObj(1).OutputFlowPipe / HandFlow, 0.98, 1.02)
    End Sub

    <Fact>
    Public Sub FrictionFactorIsLaminarBelowTransitionAndColebrookAbove()
        Dim File As String = TestProgram.TwoTankFile(20, 15, 100, 0.25, 0.00025)
        Dim Message As String = "", Laminar As Single, Turbulent As Single
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                Laminar = SolveMod.f_factor(1, 0.01, 1000.0)
                Turbulent = SolveMod.f_factor(1, 1, 100000.0, False, -1, False)
            End Sub))
        Assert.Equal(0.064, Laminar, 6)
        ' Colebrook at eps/D = 0.001, Re = 1E5
        Dim f As Double = 0.02
        For i As Integer = 1 To 50
            f = (-2 * Math.Log10(0.001 / 3.7 + 2.51 / (100000.0 * Math.Sqrt(f)))) ^ -2
        Next
        Assert.Equal(f, Turbulent, 3)
    End Sub

    <Fact>
    Public Sub DemoOptionTwoSolvesWithZFixedAt07()
        Dim File As String = TestProgram.TwoTankFile(35, 15, 100, 0.25, 0.00015)
        Dim Message As String = ""
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                SolveMod.StartSolver()
            End Sub))
        Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)
        ' Air (M = 28.97): rho = P / (Z R T) with Z = 0.7
        With PipeObj(1)
            Assert.Equal(.OutputPressureStatic(1) * 144 / (0.7 * 1545.349 / 28.97 * .OutputTemperatureStatic(1)), .OutputRhoStatic(1), 4)
        End With
    End Sub

End Class
