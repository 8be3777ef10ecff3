''' <summary>
''' The program's version texts and the demo edition's set-up.
''' </summary>
Public Module VERSION

    Private VersionText As String
    Private ReleaseDate As String

    Public Sub SetVersionInfo()
        With My.Application.Info.Version
            VersionText = .Major & "." & .Minor & "." & .Build
        End With
        ReleaseDate = IO.File.GetLastWriteTime(Reflection.Assembly.GetExecutingAssembly.Location).ToString("MMMM d, yyyy")
    End Sub

    ''' <summary>
    ''' The copyright line; Long adds the trademark sentence.
    ''' </summary>
    Public Function GetCopyrightInfo(ByVal LongForm As Boolean) As String
        Dim s As String = "Copyright " & Chr(169) & " " & Year(Now) & " " & My.Application.Info.CompanyName
        If LongForm Then s = s & ". All rights reserved."
        Return s
    End Function

    ''' <summary>
    ''' 4 the release date, 6 the name with version, 8 the version, otherwise the name.
    ''' </summary>
    Public Function GetAppVersionString(ByVal Kind As Integer) As String
        Select Case Kind
            Case 4
                Return ReleaseDate
            Case 6
                Return AppName & " " & VersionText
            Case 8
                Return "Version " & VersionText
            Case Else
                Return AppName
        End Select
    End Function

    ''' <summary>
    ''' The demo's green window colours.
    ''' </summary>
    Public Sub SetDemoColors()
        FORMMDI.MDIBackColor = Color.FromArgb(0, 128, 0)
        FORMMDI.MDIBackColorLight = Color.FromArgb(190, 230, 190)
        FORMMDI.DockLayer.Invalidate()
    End Sub

    ''' <summary>
    ''' Asks for the demo option and applies its limits to a new untitled model: option 1 at most
    ''' 5 pipes, option 2 air properties with preset values, option 3 the example models only (the
    ''' chosen one is opened).
    ''' </summary>
    Public Sub SetupDemo()
        Dim chooser As New DemoStartupForm
        chooser.ShowDialog(FORMMDI)
        WORKMOD.SetupNewProject()
        If FORMWorkspace IsNot Nothing Then FORMWorkspace.Invalidate()
        If chooser.OPT_Option2.Checked Then
            DemoType = 2
        ElseIf chooser.OPT_Option3.Checked Then
            DemoType = 3
        Else
            DemoType = 1
        End If
        If DemoType = 1 Then MaxAllowedPipes = 5 Else MaxAllowedPipes = 99999
        FORMMDI.Text = AFTAppName & " - Demo Option " & DemoType & " - " & ProjectName
        If DemoType = 3 AndAlso chooser.FileToOpen <> "" Then READMOD.OpenModelFile(chooser.FileToOpen)
        chooser.Dispose()
    End Sub

    ''' <summary>The demo kind the solver keeps gravity fixed for; none of this program's options 1 to 3.</summary>
    Public Const demotypeBasicEnergy As Integer = 4

    ''' <summary>
    ''' Demo option 3 runs only the example models (those in the Examples folder beside the
    ''' program, where no model is saved), unmodified. Returns 1 when the model may run, otherwise
    ''' says why and returns 0.
    ''' </summary>
    Public Function CheckDemoOK() As Integer
        If DemoType <> 3 Then Return 1
        Dim InExamples As Boolean = Trim(ProjectDir) <> "" AndAlso READMOD.InExamplesFolder(IO.Path.Combine(ProjectDir, ProjectName))
        If InExamples And READMOD.ModelUnchangedSinceOpened() And ProjectName <> "Untitled" Then Return 1
        MsgBox("Demo Option 3 runs the example models only, and only as they are shipped (not modified).", MsgBoxStyle.Information, AFTAppName)
        Return 0
    End Function

End Module
