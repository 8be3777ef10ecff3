Imports Microsoft.Win32

''' <summary>
''' File, folder, registry and launching helpers.
''' </summary>
Public Module CommonFiles

    ''' <summary>
    ''' Appends a line to the debug file debug.txt in the logs folder.
    ''' </summary>
    Public Sub WriteDebugLineToFile(ByVal Text As String, Optional ByVal Indent As Integer = 0, Optional ByVal Prefix As String = "", Optional ByVal NewLines As Integer = 1, Optional ByVal Flag As Integer = 0)
        Try
            Dim folder As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "logs")
            IO.Directory.CreateDirectory(folder)
            IO.File.AppendAllText(IO.Path.Combine(folder, "debug.txt"), New String(" "c, Math.Max(Indent, 0)) & Prefix & Text & Environment.NewLine)
        Catch
        End Try
    End Sub

    Public Function FileExists(ByVal FileName As String) As Boolean
        If FileName Is Nothing OrElse FileName.Trim = "" Then Return False
        Return IO.File.Exists(FileName)
    End Function

    ''' <summary>
    ''' Full path of a file in one of the program's folders: 1 the program folder, 2 the project
    ''' folder, 3 the user data folder, 7 the output folder (the project folder), 99 the folder of
    ''' PathObj(PathIndex).
    ''' </summary>
    Public Function BuildFilePath(ByVal FileName As String, ByVal FolderType As Integer, ByVal PathIndex As Integer) As String
        Dim folder As String
        Select Case FolderType
            Case 2, 7
                folder = If(ProjectDir, CurDir())
            Case 99
                folder = PathObj(PathIndex).Path
            Case Else
                folder = My.Application.Info.DirectoryPath
        End Select
        Return IO.Path.Combine(folder, FileName)
    End Function

    ''' <summary>
    ''' Removes the section [SectionName] with all its lines from the INI file.
    ''' </summary>
    Public Sub Delete_INI_Section(ByVal SectionName As String)
        If Not FileExists(INI_FileName) Then Exit Sub
        Dim kept As New List(Of String)
        Dim inSection As Boolean
        For Each line As String In IO.File.ReadAllLines(INI_FileName)
            If line.Trim.StartsWith("[") Then inSection = String.Equals(line.Trim, "[" & SectionName & "]", StringComparison.OrdinalIgnoreCase)
            If Not inSection Then kept.Add(line)
        Next
        IO.File.WriteAllLines(INI_FileName, kept)
    End Sub

    ''' <summary>
    ''' Reads a value of the program's registry key; Valid tells whether it was there.
    ''' </summary>
    Public Sub GetKeyInfoFromRegistry(ByVal KeyName As String, ByRef Valid As Boolean, ByRef Value As String)
        Valid = False
        Value = ""
        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & AppName)
                If key Is Nothing Then Exit Sub
                Dim v As Object = key.GetValue(KeyName)
                If v Is Nothing Then Exit Sub
                Value = v.ToString
                Valid = True
            End Using
        Catch
        End Try
    End Sub

    Public Sub DbgWriteGlobalMemoryStatus(ByVal Detailed As Boolean)
        WriteDebugLineToFile("Working set: " & Environment.WorkingSet.ToString, 0, "", 1, 0)
    End Sub

    ''' <summary>
    ''' Waits the given number of seconds while the windows keep painting.
    ''' </summary>
    Public Sub Delay(ByVal Seconds As Double)
        Dim endTime As Date = Now.AddSeconds(Seconds)
        While Now < endTime
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Lets the user pick a model file; FileName gets the full path and FileDir its folder.
    ''' </summary>
    Public Function BrowseToFile(ByVal Title As String, ByRef FileName As String, ByRef FileDir As String) As DialogResult
        Using dlg As New OpenFileDialog
            dlg.Title = Title
            dlg.InitialDirectory = CurDir()
            dlg.Filter = "Model files (*.mdl)|*.mdl|All files (*.*)|*.*"
            Dim result As DialogResult = dlg.ShowDialog()
            If result = DialogResult.OK Then
                FileName = dlg.FileName
                FileDir = IO.Path.GetDirectoryName(dlg.FileName)
            End If
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Opens a file or web address with the program the system has for it. Returns False, after
    ''' telling the user, when nothing could open it.
    ''' </summary>
    Public Function LaunchApp(ByVal Target As String, ByVal WindowStyle As Integer, ByVal WaitForExit As Boolean, ByVal Arguments As String) As Boolean
        Try
            Dim p As Process = Process.Start(New ProcessStartInfo(Target, If(Arguments, "")) With {.UseShellExecute = True})
            If WaitForExit AndAlso p IsNot Nothing Then p.WaitForExit()
            Return True
        Catch ex As Exception
            MsgBox("Could not open " & Target & ": " & ex.Message, MsgBoxStyle.Exclamation, AFTAppName)
            Return False
        End Try
    End Function

    Public Function LaunchWebVideos(ByVal UnitSystem As unitsystemEnum) As Boolean
        Return LaunchApp(BuildFilePath(If(UnitSystem = unitsystemEnum.unitsystemSI, "QuickStartVideoSI.html", "QuickStartVideo.html"), 1, 0), 1, False, Nothing)
    End Function

    Public Sub Get_ExamplesHelp(ByVal UnitSystem As unitsystemEnum, ByVal HelpID As Integer)
        LaunchApp(BuildFilePath(If(UnitSystem = unitsystemEnum.unitsystemSI, "ExamplesSI.pdf", "Examples.pdf"), 1, 0), 1, False, Nothing)
    End Sub

    ''' <summary>
    ''' Appends an entry to log.txt in the logs folder: the exception or text given, else the
    ''' error in Err, with the routines being run.
    ''' </summary>
    Public Sub WriteLog(Optional ByVal Entry As Object = Nothing)
        Dim text As String
        If TypeOf Entry Is Exception Then
            text = DirectCast(Entry, Exception).ToString
        ElseIf Entry IsNot Nothing Then
            text = CStr(Entry)
        Else
            text = "Log entry" & If(Err.Number <> 0, ": error " & Err.Number & " " & Err.Description, "")
        End If
        If COMMON.CallTree.Count > 0 Then text &= " [" & String.Join(" > ", COMMON.CallTree) & "]"
        Try
            Dim folder As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "logs")
            IO.Directory.CreateDirectory(folder)
            IO.File.AppendAllText(IO.Path.Combine(folder, "log.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
        Catch
        End Try
    End Sub

    ''' <summary>The file name of a path without folder and extension.</summary>
    Public Function FileNameWithoutExtension(ByVal FileName As String) As String
        If String.IsNullOrEmpty(FileName) Then Return ""
        Return IO.Path.GetFileNameWithoutExtension(FileName)
    End Function

    ''' <summary>
    ''' A path shortened to at most MaxLength characters by replacing the middle folders with "...",
    ''' keeping the start and the file name.
    ''' </summary>
    Public Function TrimFileName(ByVal FileName As String, ByVal MaxLength As Integer) As String
        If FileName Is Nothing OrElse FileName.Length <= MaxLength Then Return If(FileName, "")
        Dim name As String = IO.Path.GetFileName(FileName)
        Dim keep As Integer = MaxLength - name.Length - 4
        If keep <= 0 Then Return "..." & Right(FileName, Math.Max(0, MaxLength - 3))
        Return FileName.Substring(0, keep) & "...\" & name
    End Function

End Module
