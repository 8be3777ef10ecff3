Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' The program's start, run once the way My.Application runs it (StartForm's Load through the
''' real classes), with the demo chooser answered as a user would.
''' </summary>
Public Class StartupFixture
    Implements IDisposable

    Public ReadOnly IniText As String
    Public ReadOnly HostedForms As New List(Of Form)
    Public MaxPipes As Integer
    Public DemoOption As Integer
    Public ErrorText As String = ""

    Public Sub New()
        Dim folder As String = IO.Path.GetDirectoryName(GetType(StartForm).Assembly.Location)
        IO.File.Delete(IO.Path.Combine(folder, "CodeBase.ini"))
        Dim t As New Thread(
            Sub()
                Try
                    Dim answer As New Windows.Forms.Timer With {.Interval = 200}
                    AddHandler answer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms
                                Dim chooser As DemoStartupForm = TryCast(f, DemoStartupForm)
                                If chooser IsNot Nothing AndAlso chooser.Visible Then
                                    chooser.OPT_Option1.Checked = True
                                    chooser.BTN_O1_BuildModel.PerformClick()
                                    Exit For
                                End If
                            Next
                        End Sub
                    answer.Start()
                    Dim splash As New StartForm
                    splash.Show()
                    answer.Stop()
                    With FORMMDI.DockLayer
                        For Each c As Control In {.DockPanel1_Container, .DockPanel2_Container, .DockPanel3_Container, .DockPanel4_Container, .DockPanel5_Container, .DockPanel6_Container}
                            HostedForms.Add(If(c.Controls.Count > 0, TryCast(c.Controls(0), Form), Nothing))
                        Next
                    End With
                    MaxPipes = MaxAllowedPipes
                    DemoOption = DemoType
                    FORMMDI.Close()
                Catch ex As Exception
                    ErrorText = ex.ToString
                End Try
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        IniText = IO.File.ReadAllText(IO.Path.Combine(folder, "CodeBase.ini"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class StartupTests
    Implements IClassFixture(Of StartupFixture)

    Private ReadOnly Start As StartupFixture

    Public Sub New(fixture As StartupFixture)
        Start = fixture
    End Sub

    <Fact>
    Public Sub StartShowsTheMainWindowWithItsFivePrimaryWindows()
        Assert.Equal("", Start.ErrorText)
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
        Assert.DoesNotContain("[Additional Loss Defaults]", Start.IniText)
        Assert.DoesNotContain("[Primary]", Start.IniText)
        Assert.Contains("Elevation Specified=  2", Start.IniText)
        Assert.Contains("[General Preferences]", Start.IniText)
    End Sub

    <Fact>
    Public Sub Crc32OfTheStandardCheckString()
        Dim data() As Byte = Text.Encoding.ASCII.GetBytes("123456789")
        Assert.Equal(&HCBF43926, New clsCrc().CRC32(data, data.Length - 1, 0))
    End Sub

End Class
