Imports System.Windows.Forms

''' <summary>
''' Running a model the way Analysis > Run Model does (StartSolver, the iteration window answered
''' with View Output) and reading the results in the Output window's tables.
''' </summary>
Public Class RunModelTests

    ''' <summary>The text of the cell in Row under the column whose header starts with Header.</summary>
    Private Shared Function Cell(ByVal Grid As AFTGrid, ByVal Row As Integer, ByVal Header As String) As String
        For c As Integer = 0 To Grid.Cols - 1
            If Grid.get_TextMatrix(0, c).StartsWith(Header) Then Return Grid.get_TextMatrix(Row, c).Trim
        Next
        Return "(no column " & Header & ")"
    End Function

    Private Shared Function Header(ByVal Grid As AFTGrid, ByVal Name As String) As String
        For c As Integer = 0 To Grid.Cols - 1
            If Grid.get_TextMatrix(0, c).StartsWith(Name) Then Return Grid.get_TextMatrix(0, c).Replace(vbCrLf, " ")
        Next
        Return "(no column " & Name & ")"
    End Function

    <Fact>
    Public Sub ExampleRunFromTheMenuShowsPipeAndJunctionResults()
        Dim Shown As Boolean, Pipes As AFTGrid = Nothing, Jcts As AFTGrid = Nothing, General As New List(Of String), HeatLoss As New List(Of Double)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(3)
                FORMMDI.Show()
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Two Tanks and a Branch")))
                SolveMod.StartSolver()
                ' The Output window is in front with its three sections on screen
                With FORMOutput
                    Shown = FORMMDI.PrimaryWindowActive = PrimaryWindowEnum.OUTPUT_WINDOW And .TAB_GeneralOutput.Visible And .TAB_PipeOutput.Visible And .TAB_JunctionOutput.Visible
                    Pipes = CType(.TAB_PipeOutput.SelectedTab.Controls(0), AFTGrid)
                    Jcts = CType(.TAB_JunctionOutput.SelectedTab.Controls(0), AFTGrid)
                    General.AddRange(.LST_GeneralOutput.Items.Cast(Of Object).Select(Function(i) CStr(i)))
                End With
                For Each Param As Integer In {PipeHeatLoss, PipeHeatLossMid, PipeHeatLossEnd}
                    Dim Values(1) As Double
                    SolveMod.GetPipeOutputVars(Values, Param, "Btu/lbm", 1)
                    HeatLoss.Add(Values(1))
                Next
            End Sub))
        Assert.Equal({"Iterate"}, TestProgram.Answered.ToArray)
        ' Pipe 1's heat loss values: inlet, average (the mean of the two ends) and outlet, which the faster gas at the outlet lowers
        Assert.Equal((HeatLoss(0) + HeatLoss(2)) / 2, HeatLoss(1), 6)
        Assert.True(HeatLoss(2) < HeatLoss(0))
        Assert.True(Shown)
        Assert.Contains("Input File: " & TestProgram.Example("Two Tanks and a Branch"), General)
        Assert.Contains("Total Number Of Flow Iterations= 8", General)
        ' Pipes: 1.702 lbm/sec from the 20 psia supply tank through the branch into the 15 psia tank
        Assert.Equal(3, Pipes.Rows)
        Assert.Equal("Mass Flow Rate (lbm/sec)", Header(Pipes, "Mass Flow Rate"))
        Assert.Equal({"1", "1.702", "20.00", "17.69"}, {Cell(Pipes, 1, "Pipe"), Cell(Pipes, 1, "Mass Flow Rate"), Cell(Pipes, 1, "P Stag. Inlet"), Cell(Pipes, 1, "P Stag. Outlet")})
        Assert.Equal({"2", "1.702", "17.69", "15.00"}, {Cell(Pipes, 2, "Pipe"), Cell(Pipes, 2, "Mass Flow Rate"), Cell(Pipes, 2, "P Stag. Inlet"), Cell(Pipes, 2, "P Stag. Outlet")})
        ' Static pressure is below stagnation by the dynamic pressure
        Assert.InRange(CDbl(Cell(Pipes, 1, "P Static Inlet")), 19.0, 19.99)
        ' Junctions: the tanks at their pressures, the branch between them, one flow through all
        Assert.Equal(4, Jcts.Rows)
        Assert.Equal("P Stag. Inlet (psia)", Header(Jcts, "P Stag. Inlet"))
        Assert.Equal({"20.00", "17.69", "15.00"}, {Cell(Jcts, 1, "P Stag. Inlet"), Cell(Jcts, 2, "P Stag. Inlet"), Cell(Jcts, 3, "P Stag. Inlet")})
        Assert.Equal("1.702", Cell(Jcts, 2, "Mass Flow Rate"))
    End Sub

    <Fact>
    Public Sub TeeBalanceNetsToZeroAndAxialPointsAreShown()
        Dim Balance As AFTGrid = Nothing, Axial As AFTGrid = Nothing, AxialShown As Boolean
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                FORMMDI.Show()
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Three Tanks with Losses")))
                SolveMod.StartSolver()
                With FORMOutput
                    Balance = .GRDLST_Summary(OutputForm.summarygridEnum.summarygridBalanceSum)
                    Axial = .GRD_PipeInternal
                    .TAB_PipeOutput.SelectedTab = .TAB_PipeOutput.TabPages("Axial_Points_Table")
                    AxialShown = Axial.Visible
                End With
            End Sub))
        ' At the tee 1.744 lbm/sec enters through pipe 1 and leaves through pipes 2 and 3
        Assert.Equal({"2 Branch", "1.744", "-0.8759", "-0.8680", "TOTAL"}, {Balance.get_TextMatrix(3, 0), Cell(Balance, 3, "Mass Flow"), Cell(Balance, 4, "Mass Flow"), Cell(Balance, 5, "Mass Flow"), Balance.get_TextMatrix(6, 1)})
        Assert.InRange(CDbl(Cell(Balance, 6, "Mass Flow")), -0.0001, 0.0001)
        ' Each pipe's sections from its inlet at the supply tank's 30 psia, folded under the pipe's first row
        Assert.True(AxialShown And Axial.get_IsCollapsed(1))
        Assert.Equal({"1 -- 0", "0.0", "30.00"}, {Cell(Axial, 1, "Pipe"), Cell(Axial, 1, "Length"), Cell(Axial, 1, "P Stag.")})
        Assert.Equal(20, Axial.Rows)
    End Sub

    <Fact>
    Public Sub EveryRunShowsTheGeneralList()
        Dim Shown As New List(Of Boolean)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(3)
                FORMMDI.Show()
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Two Tanks and a Branch")))
                For Run As Integer = 1 To 2
                    SolveMod.StartSolver()
                    ' The list is filled and on screen inside its page
                    With FORMOutput.LST_GeneralOutput
                        Shown.Add(.Items.Count > 0 And .Parent.RectangleToScreen(.Parent.ClientRectangle).Contains(.PointToScreen(Drawing.Point.Empty)))
                    End With
                Next
            End Sub))
        ' A run leaves the example as shipped, so demo option 3 runs it again
        Assert.Equal({"Iterate", "Iterate"}, TestProgram.Answered.ToArray)
        Assert.Equal({True, True}, Shown.ToArray)
    End Sub

    <Fact>
    Public Sub ResultsAreInTheModelsUnits()
        Dim File As String = TestProgram.TwoTankFile(20, 15, 100, 0.25, 0.00015)
        Dim Lines As List(Of String) = IO.File.ReadAllLines(File).ToList
        Lines.InsertRange(1, {"[UNITS]", "PreferredUnits5 = kg/sec", "PreferredUnits6 = bar"})
        IO.File.WriteAllLines(File, Lines)
        Dim Message As String = "", Pipes As String() = Nothing, Jcts As String() = Nothing, Flow As Double
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                SolveMod.StartSolver()
                Flow = PipeObj(1).OutputFlowPipe
                With FORMOutput
                    Pipes = {Header(.GRD_PipeOutput, "Mass Flow Rate"), Cell(.GRD_PipeOutput, 1, "Mass Flow Rate"), Header(.GRD_PipeOutput, "P Stag. Inlet"), Cell(.GRD_PipeOutput, 1, "P Stag. Inlet")}
                    Jcts = {Header(.GRDLST_JunctionOutput(0), "P Stag. Inlet"), Cell(.GRDLST_JunctionOutput(0), 2, "P Stag. Inlet")}
                End With
            End Sub))
        ' 20 psia = 1.379 bar, 15 psia = 1.034 bar; the flow in kg/sec
        Assert.Equal({"Mass Flow Rate (kg/sec)", "P Stag. Inlet (bar)", "1.379"}, {Pipes(0), Pipes(2), Pipes(3)})
        Assert.Equal(Flow * 0.45359237, CDbl(Pipes(1)), 3)
        Assert.Equal({"P Stag. Inlet (bar)", "1.034"}, Jcts)
    End Sub

    <Fact>
    Public Sub TankWithTwoPipesHoldsItsPressureAndFeedsBoth()
        ' Tank 1 at 20 psia feeds pipe 1 to tank 2 at 15 psia and pipe 2 to tank 3 at 16 psia
        Dim T As Char = ControlChars.Tab
        Dim Lines As List(Of String) = IO.File.ReadAllLines(TestProgram.TwoTankFile(20, 15, 100, 0.25, 0.00015)).ToList
        Lines(Lines.IndexOf("NumberOfJunctions = 2")) = "NumberOfJunctions = 3"
        Lines.Insert(Lines.IndexOf("[PIPES]") - 1, "Junction 3 = Number=3" & T & "JctType=2" & T & "Data.SurfacePressure=16" & T & "Data.SurfacePressureUnits=psia" & T & "Data.Temperature=70" & T & "Data.TemperatureUnits=deg. F")
        Lines(Lines.IndexOf("NumberOfPipes = 1")) = "NumberOfPipes = 2"
        Lines.Add("Pipe 2 = Number=2" & T & "Upstream=1" & T & "Downstream=3" & T & "LengthTotalFeet=100" & T & "IDFeet=0.25")
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath(), "two-pipe-tank.mdl")
        IO.File.WriteAllLines(File, Lines)
        Dim Pipes As AFTGrid = Nothing, Jcts As AFTGrid = Nothing
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                Assert.True(READMOD.OpenModelFile(File))
                SolveMod.StartSolver()
                Pipes = FORMOutput.GRD_PipeOutput
                Jcts = FORMOutput.GRDLST_JunctionOutput(0)
            End Sub))
        Assert.Equal({"20.00", "20.00", "20.00"}, {Cell(Jcts, 1, "P Stag. Inlet"), Cell(Pipes, 1, "P Stag. Inlet"), Cell(Pipes, 2, "P Stag. Inlet")})
        ' Both leave it: isothermal flow at Z = 0.7 with option 2's preset f (0.10 pipe 1, 0.08 pipe 2),
        ' m^2 = A^2 gc (P1^2 - P2^2) / (Z R T (f L/D + 2 ln(P1/P2))), 0.592 and 0.601 lbm/sec
        For Each Pipe As Integer() In {({1, 15, 10}), ({2, 16, 8})}
            Dim P1 As Double = 20 * 144, P2 As Double = Pipe(1) * 144
            Dim Hand As Double = Math.PI / 4 * 0.25 ^ 2 * Math.Sqrt(32.174 * (P1 ^ 2 - P2 ^ 2) / (0.7 * 53.35 * 529.67 * (Pipe(2) * 100 / 25 + 2 * Math.Log(P1 / P2))))
            Assert.InRange(CDbl(Cell(Pipes, Pipe(0), "Mass Flow Rate")) / Hand, 0.99, 1.0)
        Next
    End Sub

    <Fact>
    Public Sub FanFlowDoesNotDependOnTheOrderOfThePipeRecords()
        ' The fan example with its pipe records swapped (a copy beside it): the fan's first pipe in the file leaves it
        Dim Example As String = TestProgram.Example("Fan Between Two Tanks"), Swapped As String = TestProgram.Example("Swapped")
        IO.File.WriteAllLines(Swapped, IO.File.ReadAllLines(Example).Select(Function(l) l.Replace("Pipe 1 =", "Pipe 0 =").Replace("Pipe 2 =", "Pipe 1 =").Replace("Pipe 0 =", "Pipe 2 =")))
        Dim Flows As New List(Of Double)
        ' Option 3: option 2 presets each pipe's friction factor by its place in the file
        Dim Failure As String = TestProgram.Run(
            Sub()
                TestProgram.SetUp(3)
                For Each File As String In {Example, Swapped}
                    Assert.True(READMOD.OpenModelFile(File))
                    SolveMod.StartSolver()
                    Flows.Add(PipeObj(1).OutputFlowPipe)
                Next
            End Sub)
        IO.File.Delete(Swapped)
        Assert.Equal("", Failure)
        Assert.Equal(Flows(0), Flows(1), 6)
    End Sub

    <Fact>
    Public Sub RunStoppedAtItsIterationLimitIsShownWithAWarning()
        Dim File As String = TestProgram.TwoTankFile(20, 15, 100, 0.25, 0.00015)
        Dim Lines As List(Of String) = IO.File.ReadAllLines(File).ToList
        Lines.InsertRange(1, {"[SOLUTION]", "MaxIterations = 2"})
        IO.File.WriteAllLines(File, Lines)
        Dim Message As String = "", Warnings As New List(Of String), WarningsInFront As Boolean, PipeRows As Integer
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                SolveMod.StartSolver()
                With FORMOutput
                    Warnings.AddRange(.LST_GeneralWarnings.Items.Cast(Of Object).Select(Function(i) CStr(i)))
                    WarningsInFront = .TAB_GeneralOutput.SelectedTab.Name = "Warnings"
                    PipeRows = .GRD_PipeOutput.Rows
                End With
            End Sub))
        ' The message box, then the iteration window whose results can still be viewed
        Assert.Equal({AFTAppName, "Iterate"}, TestProgram.Answered.ToArray)
        Assert.Equal(SolverErrorEnum.FLOWRATE_CONVERGENCE_ERROR, SolverError)
        Assert.True(WarningsInFront)
        Assert.Contains(Warnings, Function(w) w.Contains("These results do not represent a converged solution"))
        Assert.Equal(2, PipeRows)
    End Sub

    <Fact>
    Public Sub IsolatedFlowGroupIsListedAndTheOldResultsAreCleared()
        ' Two tanks joined by pipe 1, and apart from them pipe 2 between branches 3 and 4
        Dim T As Char = ControlChars.Tab
        Dim File As String = TestProgram.TwoTankFile(20, 15, 100, 0.25, 0.00015)
        Dim Lines As List(Of String) = IO.File.ReadAllLines(File).ToList
        Lines(Lines.IndexOf("NumberOfJunctions = 2")) = "NumberOfJunctions = 4"
        Dim PipesAt As Integer = Lines.IndexOf("[PIPES]")
        Lines.InsertRange(PipesAt - 1, {"Junction 3 = Number=3" & T & "Name=Loose End" & T & "JctType=1", "Junction 4 = Number=4" & T & "JctType=1"})
        Lines(Lines.IndexOf("NumberOfPipes = 1")) = "NumberOfPipes = 2"
        Lines.Add("Pipe 2 = Number=2" & T & "Upstream=3" & T & "Downstream=4" & T & "LengthTotalFeet=100" & T & "IDFeet=0.25")
        Dim Isolated As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(Isolated, Lines)
        Dim Message As String = "", PagesBefore As Integer, PagesAfter As Integer
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                SolveMod.StartSolver()
                PagesBefore = FORMOutput.TAB_PipeOutput.TabPages.Count
                Assert.True(READMOD.ReadModelFile(Isolated, Message), Message)
                PagesAfter = FORMOutput.TAB_PipeOutput.TabPages.Count + FORMOutput.TAB_JunctionOutput.TabPages.Count + FORMOutput.LST_GeneralOutput.Items.Count
                SolveMod.StartSolver()
            End Sub))
        Assert.Equal(2, PagesBefore)
        ' The form lists the group's junctions, Copy puts the list on the clipboard, OK closes it
        Assert.Equal({"Iterate", "PressureNotDefined:3 All Sides,4 All Sides"}, TestProgram.Answered.Take(2).ToArray)
        Assert.Contains("3" & vbTab & " Loose End" & vbTab & " All Sides", TestProgram.Answered(2))
        ' Reading the second model took the first model's tables and list away
        Assert.Equal(0, PagesAfter)
    End Sub

    ''' <summary>
    ''' A model file of tank P1 psia - pipe 1 - junction 3 (Jct3: its data, ";" between fields) - pipe 2 - tank 15 psia.
    ''' </summary>
    Private Shared Function ValveFile(ByVal P1 As Double, ByVal Jct3 As String) As String
        Dim T As Char = ControlChars.Tab
        Dim File As String = TestProgram.TwoTankFile(P1, 15, 100, 0.25, 0.00015)
        Dim Lines As List(Of String) = IO.File.ReadAllLines(File).ToList
        Lines(Lines.IndexOf("NumberOfJunctions = 2")) = "NumberOfJunctions = 3"
        Lines.Insert(Lines.IndexOf("[PIPES]") - 1, "Junction 3 = Number=3" & T & Jct3.Replace(";", T))
        Lines(Lines.IndexOf("NumberOfPipes = 1")) = "NumberOfPipes = 2"
        Lines(Lines.Count - 1) = Lines(Lines.Count - 1).Replace("Downstream=2", "Downstream=3")
        Lines.Add("Pipe 2 = Number=2" & T & "Upstream=3" & T & "Downstream=2" & T & "LengthTotalFeet=100" & T & "IDFeet=0.25" & T & "RoughnessFeet=0.00015")
        IO.File.WriteAllLines(File, Lines)
        Return File
    End Function

    <Fact>
    Public Sub ControlValveHoldsItsSetPointOrReportsItsShortfallFromItsK()
        ' PRV junction 3: K 5 fully open, set by its control value
        Dim File As String = ValveFile(30, "JctType=9;Data.ValveType=0;Data.ControlType=1;Data.ControlValue=20;Data.ControlUnits=psia;Data.LossType=1;Data.FullOpenLoss=5;Data.AlwaysControl=True")
        Dim Message As String = "", Runs As New List(Of String()), Warnings As New List(Of String), Summary As String() = Nothing
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Assert.True(READMOD.ReadModelFile(File, Message), Message)
                ' PRV at 20 and 22 psia, at 22 again without AlwaysControl, then a PSV at 22 psia
                For Each Run As Integer() In {({0, 20, 1}), ({0, 22, 1}), ({0, 22, 0}), ({1, 22, 1})}
                    JctObj(3).JControlValve.ValveType = Run(0)
                    JctObj(3).JControlValve.ControlValue = Run(1)
                    JctObj(3).JControlValve.AlwaysControl = Run(2) = 1
                    SolveMod.StartSolver()
                    Dim Pipes As AFTGrid = FORMOutput.GRD_PipeOutput
                    ' Pipe 2's static inlet pressure, the flow, the valve's drop (pipe 1 outlet - pipe 2 inlet)
                    Runs.Add({Cell(Pipes, 2, "P Static Inlet"), Cell(Pipes, 1, "Mass Flow Rate"), CStr(CDbl(Cell(Pipes, 1, "P Stag. Outlet")) - CDbl(Cell(Pipes, 2, "P Stag. Inlet")))})
                    Warnings.Add(String.Join("|", FORMOutput.LST_GeneralWarnings.Items.Cast(Of Object)))
                    ' The Valve and Tank Summaries the added pressure warning sends the user to
                    If Runs.Count = 2 Then
                        Dim V As AFTGrid = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridValve), Tk As AFTGrid = FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridTank)
                        Summary = {V.get_TextMatrix(1, 0), Cell(V, 1, "Mass Flow Rate"), Cell(V, 1, "dP Stag."), Cell(V, 1, "P Static Outlet"), Tk.get_TextMatrix(2, 0), Cell(Tk, 2, "Pressure"), Cell(Tk, 2, "Net Mass Flow")}
                    End If
                Next
            End Sub))
        ' 20 psia is reached: the valve holds the static pressure at its outlet
        Assert.Equal({"20.00", "No Warnings"}, {Runs(0)(0), Warnings(0)})
        ' 22 psia is not: fully open the valve drops K m^2 / (2 rho A^2), rho = 0.12407 lbm/ft3 at
        ' pipe 1's outlet, 3.816 psid, where it drops 2.03: short by 1.786 psid
        Dim Area As Double = Math.PI / 4 * 0.25 ^ 2
        Dim Shortfall As Double = 5 * CDbl(Runs(1)(1)) ^ 2 / (2 * 0.12407 * Area ^ 2) / (32.174 * 144) - CDbl(Runs(1)(2))
        Assert.Equal(1.786, Shortfall, 2)
        Assert.Contains("J3 PRV added pressure = 1.786 psid, Pressure loss when valve is fully open = 3.816, Actual pressure loss = 2.030", Warnings(1))
        Assert.Equal({"3", Runs(1)(1), "2.030", "22.00", "2", "15.00", Runs(1)(1)}, Summary)
        ' Without AlwaysControl it fails open and drops the same K m^2 / (2 rho A^2), 3.33 psid at 1.377 lbm/sec (rho 0.12745)
        Assert.Contains("***WARNING*** PRV could not control pressure at Junction 3", Warnings(2))
        Assert.Equal(5 * CDbl(Runs(2)(1)) ^ 2 / (2 * 0.12745 * Area ^ 2) / (32.174 * 144), CDbl(Runs(2)(2)), 1)
        ' A PSV holding 22 psia at its inlet would have to add pressure: it reports it
        Assert.Contains("***CRITICAL WARNING*** J3 PSV added pressure = ", Warnings(3))
    End Sub

    <Fact>
    Public Sub BoundaryOutflowAndSetFlowAreTakenAndAValveFailsClosedAsAsked()
        ' Between tanks at 50 and 15 psia: a branch 0.3 lbm/sec flows out of, a flow control valve
        ' set to 2 ft3/sec, a PRV at 40 psia that cannot control and is to fail closed
        Dim Pipes As New List(Of Double()), Warnings As New List(Of String)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                FORMMDI.Show()
                For Each Jct3 As String In {"JctType=1;Data.IsThereBoundaryFlow=True;Data.BoundaryFlowType=1;Data.BoundaryFlow=-0.3;Data.BoundaryFlowUnits=lbm/sec;Data.FluidName=Air",
                                             "JctType=9;Data.ValveType=2;Data.ControlType=0;Data.ControlValue=2;Data.ControlUnits=ft3/sec;Data.LossType=1;Data.FullOpenLoss=5;Data.AlwaysControl=True",
                                             "JctType=9;Data.ValveType=0;Data.ControlType=1;Data.ControlValue=40;Data.ControlUnits=psia;Data.LossType=1;Data.FullOpenLoss=5;Data.FailureActionInlet=1;Data.FailureActionOutlet=1"}
                    Assert.True(READMOD.OpenModelFile(ValveFile(50, Jct3)))
                    SolveMod.StartSolver()
                    Dim G As AFTGrid = FORMOutput.GRD_PipeOutput
                    Pipes.Add({CDbl(Cell(G, 1, "Mass Flow Rate")), CDbl(Cell(G, 2, "Mass Flow Rate")), CDbl(Cell(G, 1, "Velocity Outlet")), CDbl(Cell(G, 2, "P Stag. Inlet"))})
                    Warnings.Add(String.Join("|", FORMOutput.LST_GeneralWarnings.Items.Cast(Of Object)))
                Next
                ' Between tanks at 15 psia, a branch that 0.5 lbm/sec at 200 deg. F flow into
                Assert.True(READMOD.OpenModelFile(ValveFile(15, "JctType=1;Data.IsThereBoundaryFlow=True;Data.BoundaryFlowType=1;Data.BoundaryFlow=0.5;Data.BoundaryFlowUnits=lbm/sec;Data.FluidName=Air;Data.BoundaryTemperature=200;Data.BoundaryTemperatureUnits=deg. F")))
                SolveMod.StartSolver()
                Pipes.Add({CDbl(Cell(FORMOutput.GRD_PipeOutput, 1, "Mass Flow Rate")), CDbl(Cell(FORMOutput.GRD_PipeOutput, 2, "Mass Flow Rate")), JctObj(3).OutputTemperatureStag})
            End Sub))
        ' 1.705 lbm/sec reach the branch, 1.405 go on
        Assert.Equal({1.705, 1.405}, Pipes(0).Take(2).ToArray)
        ' The valve passes 2 ft3/sec at its inlet (pipe 1's outlet velocity times its area) without
        ' help, and pipe 2 from the valve to the 15 psia tank is solved for that flow
        Assert.Equal(2.0, Pipes(1)(2) * Math.PI / 4 * 0.25 ^ 2, 2)
        Assert.Equal(20.43, Pipes(1)(3))
        Assert.Equal("No Warnings", Warnings(1))
        ' The PRV closes: no flow, and the user is told
        Assert.Equal({0.0, 0.0}, Pipes(2).Take(2).ToArray)
        Assert.Contains("***WARNING*** PRV could not control pressure at Junction 3", Warnings(2))
        ' The inflow leaves through both pipes, at its own temperature (659.67 R)
        Assert.Equal(0.5, Pipes(3)(1) - Pipes(3)(0), 3)
        Assert.Equal(659.67, Pipes(3)(2), 1)
    End Sub

End Class
