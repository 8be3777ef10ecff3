Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' The program as its start leaves it (settings, units, the main window with its primary
''' windows, a new model under the chosen demo option), for every test. Actions run on an STA
''' thread; a timer answers the dialogs the program shows while they run.
''' </summary>
Friend Module TestProgram

    ''' <summary>The dialogs answered during the last Run: captions of message boxes, "PressureNotDefined:" with the listed junctions, "Iterate".</summary>
    Friend Answered As New List(Of String)
    ''' <summary>The option the demo chooser is answered with.</summary>
    Friend Chosen As Integer = 1

    ''' <summary>Whether the timer answers the dialogs other than the demo chooser (off for a test that drives them itself).</summary>
    Private Answering As Boolean
    ''' <summary>A control of the program's one UI thread, where its windows live and every Run's action runs.</summary>
    Private UI As Control

    ''' <summary>
    ''' An untitled model under demo option Demo, behind the start's checks: the program's start
    ''' (StartForm, as My.Application runs it) the first time and after its main window is closed,
    ''' else Help > Change Demo Option. The demo chooser is answered with Demo. Runs inside Run.
    ''' </summary>
    Friend Sub SetUp(ByVal Demo As Integer)
        Chosen = Demo
        If FORMMDI Is Nothing OrElse FORMMDI.IsDisposed Then
            Call New StartForm().Show()
        Else
            FORMMDI.tb_Help_ChangeDemoOption.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Runs Action on the program's UI thread with the dialog answering timer going (unless Answer
    ''' is False), then closes the windows it left open but the main window; returns the text of
    ''' any exception.
    ''' </summary>
    Friend Function Run(ByVal Action As Action, Optional ByVal Answer As Boolean = True) As String
        If UI Is Nothing Then
            Dim Ready As New ManualResetEvent(False)
            Dim t As New Thread(
                Sub()
                    Dim Control As New Control
                    Dim Handle As IntPtr = Control.Handle
                    Dim Timer As New Windows.Forms.Timer With {.Interval = 100}
                    AddHandler Timer.Tick, AddressOf AnswerDialogs
                    Timer.Start()
                    UI = Control
                    Ready.Set()
                    Application.Run()
                End Sub) With {.IsBackground = True}
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            Ready.WaitOne()
            ' The loop ends before the test domain unloads (Mono's finalization would time out)
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                                 UI.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread))
                                                                 t.Join(10000)
                                                             End Sub
        End If
        Dim ErrorText As String = ""
        Dim Done As New ManualResetEvent(False)
        Answered.Clear()
        UI.BeginInvoke(New MethodInvoker(
            Sub()
                Answering = Answer
                Try
                    Action()
                Catch ex As Exception
                    ErrorText = ex.ToString
                End Try
                Answering = False
                For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.TopLevel AndAlso x IsNot FORMMDI).ToList
                    f.Close()
                Next
                Done.Set()
            End Sub))
        Return If(Done.WaitOne(120000), ErrorText, "Not done in 2 minutes")
    End Function

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Visible OrElse Not (Answering Or TypeOf f Is DemoStartupForm) Then Continue For
            If TypeOf f Is IterateForm Then
                With CType(f, IterateForm)
                    If .BTN_ViewOutput.Enabled Then
                        Answered.Add("Iterate")
                        .BTN_ViewOutput.PerformClick()
                    ElseIf .BTN_Cancel.Text = "&Close" Then
                        Answered.Add("Iterate")
                        .BTN_Cancel.PerformClick()
                    End If
                End With
            ElseIf TypeOf f Is PressureNotDefinedForm Then
                With CType(f, PressureNotDefinedForm)
                    Dim Jcts As New List(Of String)
                    For r As Integer = 1 To .GRD_PressuresNotDefined.Rows - 1
                        Jcts.Add(.GRD_PressuresNotDefined.get_TextMatrix(r, 0).Trim & " " & .GRD_PressuresNotDefined.get_TextMatrix(r, 2).Trim)
                    Next
                    Answered.Add("PressureNotDefined:" & String.Join(",", Jcts))
                    ' Copy, as a user would before closing with OK
                    .BTN_Copy.PerformClick()
                    Answered.Add("Copied:" & Clipboard.GetText())
                    .BTN_OK.PerformClick()
                End With
            ElseIf TypeOf f Is DemoStartupForm Then
                With CType(f, DemoStartupForm)
                    Select Case Chosen
                        Case 1 : .OPT_Option1.Checked = True : .BTN_O1_BuildModel.PerformClick()
                        Case 2 : .OPT_Option2.Checked = True : .BTN_O2_BuildModel.PerformClick()
                        Case Else : .OPT_Option3.Checked = True : .Close()
                    End Select
                End With
            ElseIf f.GetType.Name = "MessageBoxForm" Then
                Answered.Add(f.Text)
                f.Close()
            End If
        Next
    End Sub

    Friend Function Example(ByVal Name As String) As String
        Return IO.Path.Combine(READMOD.ExamplesFolder(), Name & ".mdl")
    End Function

    ''' <summary>Writes a model file of one pipe between two tanks (pressures in psia, 70 deg. F).</summary>
    Friend Function TwoTankFile(ByVal P1 As Double, ByVal P2 As Double, ByVal LengthFeet As Double, ByVal IDFeet As Double, ByVal RoughnessFeet As Double) As String
        Dim T As Char = ControlChars.Tab
        Dim Path As String = IO.Path.GetTempFileName()
        Dim Inv As IFormatProvider = Globalization.CultureInfo.InvariantCulture
        IO.File.WriteAllLines(Path, {
            WRITEMOD.ModelFileHeader(), " ", "[JUNCTIONS]", "NumberOfJunctions = 2",
            "Junction 1 = Number=1" & T & "JctType=2" & T & "Data.SurfacePressure=" & P1.ToString(Inv) & T & "Data.SurfacePressureUnits=psia" & T & "Data.Temperature=70" & T & "Data.TemperatureUnits=deg. F",
            "Junction 2 = Number=2" & T & "JctType=2" & T & "Data.SurfacePressure=" & P2.ToString(Inv) & T & "Data.SurfacePressureUnits=psia" & T & "Data.Temperature=70" & T & "Data.TemperatureUnits=deg. F",
            " ", "[PIPES]", "NumberOfPipes = 1",
            "Pipe 1 = Number=1" & T & "Upstream=1" & T & "Downstream=2" & T & "LengthTotalFeet=" & LengthFeet.ToString(Inv) & T & "IDFeet=" & IDFeet.ToString(Inv) & T & "RoughnessFeet=" & RoughnessFeet.ToString(Inv)})
        Return Path
    End Function

End Module

''' <summary>Model files: open, save, the demo's limits on them.</summary>
Public Class ModelFileTests

    <Fact>
    Public Sub SaveThenOpenKeepsPipesJunctionsAndGroups()
        Dim Saved As String = IO.Path.Combine(IO.Path.GetTempPath(), "roundtrip.mdl")
        Dim Before As String = "", After As String = "", ReadError As String = ""
        IO.File.Delete(Saved)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                Assert.True(READMOD.ReadModelFile(TestProgram.Example("Three Tanks with Losses"), ReadError), ReadError)
                PipeObj(3).Name = "Renamed"
                JctObj(2).XLocation = 321
                WkspGroups.AddGroup("Ends") : WkspGroups.Group(2).AddJct(1) : WkspGroups.Group(2).AddJct(4)
                Before = WRITEMOD.WriteModelFile(Saved) & IO.File.ReadAllText(Saved)
                WORKMOD.SetupNewProject()
                Assert.True(READMOD.ReadModelFile(Saved, ReadError), ReadError)
                After = WRITEMOD.WriteModelFile(Saved) & IO.File.ReadAllText(Saved)
                Assert.Equal(3, MaxPipeIndex)
                Assert.Equal("Renamed", PipeObj(3).Name)
                Assert.Equal(2, PipeObj(3).UpstreamJctLabel)
                Assert.Equal(4, PipeObj(3).DownstreamJctLabel)
                Assert.Equal(0.25, PipeObj(3).IDFeet(diaChangeEnum.diaInput))
                Assert.Equal("800:1:0.9:-1", PipeObj(2).PipeLossString)
                Assert.Equal(3, JctObj(2).NumberOfPipes)
                Assert.Equal(321.0!, JctObj(2).XLocation)
                Assert.Equal(18.0, JctObj(3).JTank.SurfacePressure)
                Assert.Equal(10.0, JctObj(3).JctElevation(1))
                Assert.Equal(2, WkspGroups.NumGroups)
                Assert.Equal("Ends", WkspGroups.Group(2).GroupName)
                Assert.Equal(2, WkspGroups.Group(2).NumJcts)
                Assert.Equal("roundtrip.mdl", ProjectName)
            End Sub))
        Assert.Equal(Before, After)
    End Sub

    <Fact>
    Public Sub ModelSavedAfterARunOpensAgainWithItsFluidAndPipes()
        Dim Copy As String = IO.Path.Combine(IO.Path.GetTempPath(), "afterrun.mdl")
        IO.File.Copy(TestProgram.Example("Three Tanks with Losses"), Copy, True)
        Dim Before As String = "", Saved As Boolean
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                Assert.True(READMOD.OpenModelFile(Copy))
                Before = WRITEMOD.ModelFileText()
                SolveMod.StartSolver()
                WRITEMOD.SaveProjectDialog(Saved)
                Assert.True(READMOD.OpenModelFile(Copy))
            End Sub))
        Assert.Equal({"Iterate"}, TestProgram.Answered.ToArray)
        Assert.Equal("Air", SystemData.ProjectFluid(1).FluidName)
        Dim After As String = WRITEMOD.ModelFileText()
        Assert.Equal(Before.Substring(Before.IndexOf("[JUNCTIONS]")), After.Substring(After.IndexOf("[JUNCTIONS]")))
    End Sub

    <Fact>
    Public Sub MalformedFileIsReportedAndTheModelStays()
        Dim Bad As String = IO.Path.GetTempFileName()
        Dim Lines As List(Of String) = IO.File.ReadAllLines(TestProgram.TwoTankFile(20, 15, 100, 0.25, 0)).ToList
        Lines(Lines.Count - 1) = Lines(Lines.Count - 1).Replace("Downstream=2", "Downstream=7")
        IO.File.WriteAllLines(Bad, Lines)
        Dim Opened As Boolean = True
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Two Tanks and a Branch")))
                Opened = READMOD.OpenModelFile(Bad)
            End Sub))
        Assert.False(Opened)
        Assert.Equal({AFTAppName}, TestProgram.Answered.ToArray)
        Assert.Equal("Two Tanks and a Branch.mdl", ProjectName)
        Assert.Equal(2, MaxPipeIndex)
        Dim Message As String = ""
        Assert.False(READMOD.ReadModelFile(Bad, Message))
        Assert.Contains("junction 7", Message)
    End Sub

    <Fact>
    Public Sub DemoOptionOneNeitherOpensNorSaves()
        Dim Target As String = IO.Path.Combine(IO.Path.GetTempPath(), "demo1.mdl")
        Dim Opened As Boolean = True, Saved As Boolean = True, Cancelled As Boolean
        IO.File.Delete(Target)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Opened = READMOD.OpenModelFile(TestProgram.Example("Two Tanks and a Branch"))
                ProjectName = IO.Path.GetFileName(Target) : ProjectDir = IO.Path.GetDirectoryName(Target)
                WRITEMOD.SaveProjectDialog(Saved)
                WRITEMOD.SaveProjectAsDialog(Cancelled)
            End Sub))
        Assert.False(Opened)
        Assert.False(Saved)
        Assert.True(Cancelled)
        Assert.Equal(3, TestProgram.Answered.Count)
        Assert.Equal(0, MaxPipeIndex)
        Assert.False(IO.File.Exists(Target))
    End Sub

    <Fact>
    Public Sub DemoOptionThreeOpensAndRunsOnlyUnchangedExamples()
        Dim Elsewhere As String = TestProgram.TwoTankFile(20, 15, 100, 0.25, 0)
        Dim OpenedElsewhere As Boolean = True, Cancelled As Boolean
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(3)
                OpenedElsewhere = READMOD.OpenModelFile(Elsewhere)
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Two Tanks and a Branch")))
                PipeObj(1).LengthTotalFeet = 150
                SolveMod.StartSolver()
                WRITEMOD.SaveProjectAsDialog(Cancelled)
            End Sub))
        Assert.False(OpenedElsewhere)
        Assert.True(Cancelled)
        ' Three refusals (open outside Examples, run of a changed example, save) and no run
        Assert.Equal({AFTAppName, AFTAppName, AFTAppName}, TestProgram.Answered.ToArray)
    End Sub

    <Fact>
    Public Sub NoModelIsSavedInTheExamplesFolderAndChangeDemoOptionStartsANewModel()
        Dim Before As String = IO.File.ReadAllText(TestProgram.Example("Three Tanks with Losses"))
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(2)
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Three Tanks with Losses")))
                PipeObj(1).LengthTotalFeet = 150
                WRITEMOD.SaveProjectDialog(Nothing)
                TestProgram.Chosen = 1
                FORMMDI.tb_Help_ChangeDemoOption.PerformClick()
            End Sub))
        Assert.Equal({AFTAppName}, TestProgram.Answered.ToArray)
        Assert.Equal(Before, IO.File.ReadAllText(TestProgram.Example("Three Tanks with Losses")))
        ' Option 1 on a new untitled model: the 3 pipes are gone
        Assert.Equal({1, 0}, {DemoType, MaxPipeIndex})
        Assert.Equal("Untitled", ProjectName)
    End Sub

End Class
