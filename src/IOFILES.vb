''' <summary>
''' The program's own files: their paths and the INI file's settings.
''' </summary>
Public Module IOFILES

    ''' <summary>
    ''' Sets PathObj: every file lives in the program's folder.
    ''' </summary>
    Public Sub SetupGlobalPaths()
        Dim folder As String = My.Application.Info.DirectoryPath
        Dim names() As String = {"", "UserData.dat", "NetworkDB.dat", "UserDB.dat", "InternalDB.dat", AppName & ".ini",
            "Toolbar.dat", "", "", "", "", AppName & "Template.ini", "", "MatLibArrow6.dll", "", "", "UserDataDefault.dat"}
        ReDim PathObj(names.Length - 1)
        For i As Integer = 0 To names.Length - 1
            PathObj(i) = New CPath(folder, names(i))
        Next
    End Sub

    ''' <summary>
    ''' The value of Key in [Section] of the INI file, or DefaultValue when either is missing.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        If Not FileExists(INI_FileName) Then Return DefaultValue
        Dim inSection As Boolean
        For Each line As String In IO.File.ReadAllLines(INI_FileName)
            Dim t As String = line.Trim
            If t.StartsWith("[") Then
                inSection = String.Equals(t, "[" & Section & "]", StringComparison.OrdinalIgnoreCase)
            ElseIf inSection Then
                Dim eq As Integer = t.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(t.Substring(0, eq).Trim, Key, StringComparison.OrdinalIgnoreCase) Then Return t.Substring(eq + 1).Trim
            End If
        Next
        Return DefaultValue
    End Function

    Public Sub Read_INI_INIControls()
        EnableHPTFeatures = GetINIValue("INI Controls", "HPT Features", "0") = "1"
    End Sub

    Public Sub Read_INI_GeneralPref(ByVal Source As Integer)
        COMPDATA.GeneralPref.ShowTipAtStartup = CInt(Val(GetINIValue("General Preferences", "Show Tip At Startup", "0")))
        COMPDATA.GeneralPref.NumFlashes = CInt(Val(GetINIValue("General Preferences", "Number Of Flashes", "3")))
        COMPDATA.GeneralPref.ExtrapolateData = CInt(Val(GetINIValue("General Preferences", "Extrapolate Data", "0")))
    End Sub

    ''' <summary>
    ''' Reads the demo option last chosen, which the demo chooser shows first.
    ''' </summary>
    Public Sub ReadApplicationInitializationFile()
        Dim lastOption As Integer = CInt(Val(GetINIValue("Demo", "Option", "1")))
        If lastOption >= 1 And lastOption <= 3 Then DemoType = lastOption
    End Sub

    ''' <summary>
    ''' Activates the window a saved layout names; LayoutRead tells whether there was one.
    ''' </summary>
    Public Sub Read_INI_Layout()
        LayoutRead = GetINIValue("Layout", "Active Window", "") <> ""
        If LayoutRead Then FORMMDI.SetActiveForm(FORMWorkspace)
    End Sub

End Module
