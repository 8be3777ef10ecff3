Imports System.Windows.Forms

''' <summary>
''' The program's start, run once the way My.Application runs it (StartForm's Load through the
''' real classes), with the demo chooser answered as a user would.
''' </summary>
Public Class StartupFixture
    Implements IDisposable

    ''' <summary>
    ''' Read after the run, from the INI file the start made in place of the deleted one.
    ''' </summary>
    Public ReadOnly IniText As String
    Public ReadOnly HostedForms As New List(Of Form)
    Public MaxPipes As Integer
    Public DemoOption As Integer
    Public ErrorText As String = ""

    Public Sub New()
        ' The INI file is looked for beside the program's assembly.
        Dim Ini As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(StartForm).Assembly.Location), "CodeBase.ini")
        ErrorText = TestProgram.Run(
            Sub()
                ' A new start, from an installation without its INI file
                If FORMMDI IsNot Nothing Then FORMMDI.Close()
                IO.File.Delete(Ini)
                TestProgram.SetUp(1)
                ' The six dock containers in a fixed order, each giving its first hosted form, or
                ' Nothing when empty, so a list position always stands for the same container.
                With FORMMDI.DockLayer
                    For Each c As Control In {.DockPanel1_Container, .DockPanel2_Container, .DockPanel3_Container, .DockPanel4_Container, .DockPanel5_Container, .DockPanel6_Container}
                        HostedForms.Add(If(c.Controls.Count > 0, TryCast(c.Controls(0), Form), Nothing))
                    Next
                End With
                ' Read inside the run, straight after the start under demo option 1.
                MaxPipes = MaxAllowedPipes
                DemoOption = DemoType
            End Sub)
        IniText = IO.File.ReadAllText(Ini)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' As a class fixture, StartupFixture is built once and shared by every test here, so the start
''' runs only once.
''' </summary>
Public Class StartupTests
    Implements IClassFixture(Of StartupFixture)

    Private ReadOnly Start As StartupFixture

    Public Sub New(fixture As StartupFixture)
        Start = fixture
    End Sub

    <Fact>
    Public Sub StartShowsTheMainWindowWithItsFivePrimaryWindows()
        Assert.Equal("", Start.ErrorText)
        ' Positions 0 to 5 follow the order in which the fixture walked the containers.
        Assert.Same(FORMWorkspace, Start.HostedForms(0))
        Assert.Same(FORMInput, Start.HostedForms(1))
        Assert.Same(FORMOutput, Start.HostedForms(2))
        Assert.Same(FormGraphTabber, Start.HostedForms(3))
        Assert.Same(FORMVisual, Start.HostedForms(4))
        Assert.Same(FORMMDIControls, Start.HostedForms(5))
    End Sub

    <Fact>
    Public Sub DemoOptionOneAllowsFivePipes()
        Assert.Equal(1, Start.DemoOption)
        Assert.Equal(5, Start.MaxPipes)
    End Sub

    <Fact>
    Public Sub IniFileIsMadeFromTheTemplateWithoutTheLossDefaults()
        ' The INI is checked as plain text, not parsed: the loss-default and Primary sections must
        ' be absent while the general preferences remain.
        Assert.DoesNotContain("[Additional Loss Defaults]", Start.IniText)
        Assert.DoesNotContain("[Primary]", Start.IniText)
        Assert.Contains("Elevation Specified=  2", Start.IniText)
        Assert.Contains("[General Preferences]", Start.IniText)
    End Sub

End Class
