''' <summary>
''' Reads the model and INI files: a section under its [HEADING] is loaded, then its "Key = value"
''' lines are looked up by key.
''' </summary>
Public Module READMOD

    Private SectionLines As New List(Of String)

    ''' <summary>
    ''' Loads the lines of the section Heading from the open file FileNumber, up to the next
    ''' heading or blank line; NumberOfRecords gets their count (0 when the heading is missing).
    ''' </summary>
    Public Sub LoadHeadingData(ByVal FileNumber As Integer, ByVal Heading As String, ByRef NumberOfRecords As Integer, ByVal KeepBlankLines As Boolean, ByVal FromStart As Boolean)
        SectionLines.Clear()
        NumberOfRecords = 0
        Dim found As Boolean
        Do While Not EOF(FileNumber)
            Dim line As String = LineInput(FileNumber)
            If Not found Then
                found = String.Equals(line.Trim, Heading.Trim, StringComparison.OrdinalIgnoreCase)
            ElseIf line.Trim.StartsWith("[") Or (line.Trim = "" And Not KeepBlankLines) Then
                Exit Do
            Else
                SectionLines.Add(line)
            End If
        Loop
        NumberOfRecords = SectionLines.Count
    End Sub

    ''' <summary>
    ''' Finds "Key = value" in the loaded section: LineNumber gets its line (from 1, 0 when
    ''' missing) and Value the text after the "=". Desc is left for the caller's error location.
    ''' </summary>
    Public Sub GetInputLine(ByVal Key As String, ByRef LineNumber As Integer, ByRef Value As String, ByRef Desc As String)
        LineNumber = 0
        Value = ""
        For i As Integer = 0 To SectionLines.Count - 1
            Dim eq As Integer = SectionLines(i).IndexOf("="c)
            If eq > 0 AndAlso String.Equals(SectionLines(i).Substring(0, eq).Trim, Key.Trim, StringComparison.OrdinalIgnoreCase) Then
                LineNumber = i + 1
                Value = SectionLines(i).Substring(eq + 1).Trim
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The next field of Data from position Pos (from 1): the text up to the next separator (a comma
    ''' for SepType 0, a tab otherwise); Pos moves past the separator. ErrorFlag is 1 when nothing is
    ''' left to read, else 0.
    ''' </summary>
    Public Sub GetStringData(ByVal Data As String, ByRef Pos As Integer, ByVal SepType As Integer, ByRef Value As String, ByRef ErrorFlag As Integer, Optional ByVal TrimValue As Boolean = False)
        Dim Sep As Char = If(SepType = 0, ","c, ControlChars.Tab)
        If Data Is Nothing OrElse Pos < 1 OrElse Pos > Data.Length Then
            Value = ""
            ErrorFlag = 1
            Exit Sub
        End If
        Dim i As Integer = Data.IndexOf(Sep, Pos - 1)
        If i < 0 Then i = Data.Length
        Value = Data.Substring(Pos - 1, i - (Pos - 1))
        If TrimValue Then Value = Value.Trim
        Pos = i + 2
        ErrorFlag = 0
    End Sub

    ''' <summary>The next field as a number (written with CDecimalWrite); ErrorFlag 1 when missing or not a number.</summary>
    Public Sub GetDoubleData(ByVal Data As String, ByRef Pos As Integer, ByVal SepType As Integer, ByRef Value As Double, ByRef ErrorFlag As Integer)
        Dim s As String = ""
        GetStringData(Data, Pos, SepType, s, ErrorFlag, True)
        If ErrorFlag <> 0 Then Exit Sub
        If Not Double.TryParse(s.Replace(","c, "."c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Value) Then ErrorFlag = 1
    End Sub

    Public Sub GetSingleData(ByVal Data As String, ByRef Pos As Integer, ByVal SepType As Integer, ByRef Value As Single, ByRef ErrorFlag As Integer)
        Dim d As Double
        GetDoubleData(Data, Pos, SepType, d, ErrorFlag)
        If ErrorFlag = 0 Then Value = CSng(d)
    End Sub

    Public Sub GetIntegerData(ByVal Data As String, ByRef Pos As Integer, ByVal SepType As Integer, ByRef Value As Integer, ByRef ErrorFlag As Integer)
        Dim d As Double
        GetDoubleData(Data, Pos, SepType, d, ErrorFlag)
        If ErrorFlag = 0 Then Value = CInt(d)
    End Sub

    Public Sub GetLongData(ByVal Data As String, ByRef Pos As Integer, ByVal SepType As Integer, ByRef Value As Long, ByRef ErrorFlag As Integer)
        Dim d As Double
        GetDoubleData(Data, Pos, SepType, d, ErrorFlag)
        If ErrorFlag = 0 Then Value = CLng(d)
    End Sub

    Public Function newFreeFile() As Integer
        Return FreeFile()
    End Function

    Public Sub NewFileOpen(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode)
        FileOpen(FileNumber, FileName, Mode, , OpenShare.Shared)
    End Sub

    Public Sub NewFileClose(ByVal FileNumber As Integer)
        FileClose(FileNumber)
    End Sub

    ''' <summary>Reads the open file up to the line Heading; NotFound is 0 when it is there, 1 when not (the next read follows it).</summary>
    Public Sub NEWFindHeading(ByVal FileNumber As Integer, ByVal Heading As String, ByRef NotFound As Integer)
        NotFound = 1
        Do While Not EOF(FileNumber)
            If String.Equals(LineInput(FileNumber).Trim, Heading.Trim, StringComparison.OrdinalIgnoreCase) Then
                NotFound = 0
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' LoadHeadingData for a file read through AFTFile: loads the lines of the section Heading
    ''' (up to the next heading or blank line) for GetInputLine; NumberOfRecords gets their count,
    ''' -1 when the heading is missing.
    ''' </summary>
    Public Sub LoadHeadingDataFromFile(ByVal File As AFTFile, ByVal Heading As String, ByRef NumberOfRecords As Integer)
        SectionLines.Clear()
        NumberOfRecords = -1
        File.CurrentLine = 0
        If File.Find(ToUpperAFT(Heading.Trim), False) < 0 Then Exit Sub
        File.Readline()
        Do While Not File.EOF
            Dim line As String = File.Readline()
            If line.Trim.StartsWith("[") Or line.Trim = "" Then Exit Do
            SectionLines.Add(line)
        Loop
        NumberOfRecords = SectionLines.Count
    End Sub

    ''' <summary>
    ''' Reads the model file FileName (written by WRITEMOD.WriteModelFile) and makes it the model
    ''' in the workspace. Nothing changes when the file cannot be read: ErrorText then says why and
    ''' the result is False.
    ''' </summary>
    Public Function ReadModelFile(ByVal FileName As String, ByRef ErrorText As String) As Boolean
        Dim Msg As String = ""
        Dim File As New AFTFile(newFreeFile(), FileName, Msg)
        ErrorText = ""
        If Msg <> "" Then
            ErrorText = Msg
            Return False
        End If
        If File.EOF OrElse Not String.Equals(File.Readline.Trim, WRITEMOD.ModelFileHeader(), StringComparison.OrdinalIgnoreCase) Then
            ErrorText = "The file is not a " & AFTAppName & " model file."
            Return False
        End If

        Dim System As New CSystemData, Solution As New CSolutionData, Parameters As New CParameterData
        Dim Records As List(Of Dictionary(Of String, String))
        Dim Jcts As New List(Of CJctCommon), Pipes As New List(Of CPipe)
        Dim Key As String, Value As String = "", Found As Integer, Desc As String = ""
        Try
            LoadHeadingDataFromFile(File, "[SYSTEM]", Found)
            GetInputLine("Fluid", Found, Value, Desc)
            If Found > 0 Then
                System.ProjectFluid(1) = FLUID.LoadStandardFluid(Value)
                If System.ProjectFluid(1) Is Nothing Then Throw New FormatException("The fluid " & Value & " is not in the fluid data.")
            End If
            SetObjectData(System, SectionPairs(), "[SYSTEM]")
            LoadHeadingDataFromFile(File, "[SOLUTION]", Found)
            SetObjectData(Solution, SectionPairs(), "[SOLUTION]")
            LoadHeadingDataFromFile(File, "[UNITS]", Found)
            For Each Pair As KeyValuePair(Of String, String) In SectionPairs()
                Parameters.PreferredUnits(CInt(Pair.Key.Replace("PreferredUnits", ""))) = Pair.Value
            Next

            Records = ReadRecords(File, "[JUNCTIONS]", "NumberOfJunctions", "Junction")
            For Each Data As Dictionary(Of String, String) In Records
                Dim Jct As New CJctCommon
                SetObjectData(Jct, Data, "Junction " & Data("Number"))
                Jct.JctElevation(0) = RecordNumber(Data, "Elevation")
                SetObjectData(Jct.SpecificJunctionType, Prefixed(Data, "Data."), "Junction " & Jct.Number)
                Do While Data.ContainsKey("Config" & Jct.JPump.NumConfigs + 1 & ".RPM")
                    Jct.JPump.AddPumpConfig()
                    SetObjectData(Jct.JPump.PumpConfig(Jct.JPump.NumConfigs), Prefixed(Data, "Config" & Jct.JPump.NumConfigs & "."), "Junction " & Jct.Number)
                Loop
                If Jcts.Exists(Function(j) j.Number = Jct.Number) Then Throw New FormatException("Junction " & Jct.Number & " is given twice.")
                Jcts.Add(Jct)
            Next

            Records = ReadRecords(File, "[PIPES]", "NumberOfPipes", "Pipe")
            If Records.Count > MaxAllowedPipes And MaxAllowedPipes > 0 Then Throw New FormatException("The model has " & Records.Count & " pipes; this edition allows " & MaxAllowedPipes & ".")
            For Each Data As Dictionary(Of String, String) In Records
                Dim Pipe As New CPipe
                SetObjectData(Pipe, Data, "Pipe " & Data("Number"))
                Pipe.IDFeet(diaChangeEnum.diaInput) = RecordNumber(Data, "IDFeet")
                Pipe.DuctWidthFeet(diaChangeEnum.diaInput) = RecordNumber(Data, "DuctWidthFeet")
                Pipe.DuctHeightFeet(diaChangeEnum.diaInput) = RecordNumber(Data, "DuctHeightFeet")
                Pipe.eps(diaChangeEnum.diaInput) = RecordNumber(Data, "RoughnessFeet")
                Pipe.RoughnessSelect(diaChangeEnum.diaInput) = RecordNumber(Data, "Roughness")
                Pipe.RoughnessUnitsSelect(diaChangeEnum.diaInput) = If(Data.ContainsKey("RoughnessUnits"), Data("RoughnessUnits"), "")
                Pipe.DesignFactor(diaChangeEnum.diaInput) = If(Data.ContainsKey("DesignFactor"), RecordNumber(Data, "DesignFactor"), 1)
                For Each Key In New String() {"Upstream", "Downstream"}
                    Dim JctNumber As Integer = CInt(RecordNumber(Data, Key))
                    Dim J As Integer = Jcts.FindIndex(Function(jj) jj.Number = JctNumber) + 1
                    If J = 0 Then Throw New FormatException("Pipe " & Pipe.Number & " connects to junction " & JctNumber & ", which the model does not have.")
                    Jcts(J - 1).ConnectPipe(If(Key = "Upstream", -1, 1) * (Pipes.Count + 1))
                    If Key = "Upstream" Then Pipe.UpstreamJctIndex = J Else Pipe.DownstreamJctIndex = J
                Next
                If Pipes.Exists(Function(pp) pp.Number = Pipe.Number) Then Throw New FormatException("Pipe " & Pipe.Number & " is given twice.")
                Pipes.Add(Pipe)
            Next
        Catch ex As Exception When TypeOf ex Is FormatException Or TypeOf ex Is InvalidCastException Or TypeOf ex Is OverflowException Or TypeOf ex Is KeyNotFoundException
            ErrorText = ex.Message
            Return False
        End Try

        ' The file is good: it becomes the model.
        WORKMOD.SetupNewProject()
        SystemData = System
        SolutionData = Solution
        ParameterData = Parameters
        OUTPUT.SetDefaultOutputParameters()
        Jcts.Insert(0, New CJctCommon)
        Pipes.Insert(0, New CPipe)
        JctObj = Jcts.ToArray
        PipeObj = Pipes.ToArray
        MaxJctIndex = UBound(JctObj)
        MaxPipeIndex = UBound(PipeObj)
        For i As Integer = 1 To MaxPipeIndex
            PipeObj(i).SetEndElevationsToJcts()
        Next
        ReDim NumberOfComponentTypes(29)
        For i As Integer = 1 To MaxJctIndex
            NumberOfComponentTypes(JctObj(i).JctType) += 1
        Next
        LoadHeadingDataFromFile(File, "[GROUPS]", Found)
        WkspGroups.ReadAllGroups(File.Number, Desc)
        SizingDesignRequirementsUC.ReadDesignRequirements(File)
        File.Close()
        ProjectDir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(FileName))
        ProjectName = IO.Path.GetFileName(FileName)
        ProjectPathName = IO.Path.GetFullPath(FileName)
        ModelSavedFlag = True
        GRAPHICS.GraphicsChange = True
        OpenedModelText = WRITEMOD.ModelFileText()
        Return True
    End Function

    ' The model file text of the model as it was opened (WRITEMOD.ModelFileText)
    Private OpenedModelText As String = ""

    ''' <summary>Whether the model is still as it was opened (nothing in it changed since).</summary>
    Public Function ModelUnchangedSinceOpened() As Boolean
        Return OpenedModelText <> "" AndAlso WRITEMOD.ModelFileText() = OpenedModelText
    End Function

    ''' <summary>
    ''' The records ItemKey 1 to n of a section whose count is under CountKey, each as its
    ''' "Key=Value" fields (tab separated).
    ''' </summary>
    Private Function ReadRecords(ByVal File As AFTFile, ByVal Heading As String, ByVal CountKey As String, ByVal ItemKey As String) As List(Of Dictionary(Of String, String))
        Dim Records As New List(Of Dictionary(Of String, String))
        Dim Found As Integer, Value As String = "", Desc As String = ""
        LoadHeadingDataFromFile(File, Heading, Found)
        GetInputLine(CountKey, Found, Value, Desc)
        If Found = 0 Then Throw New FormatException("The section " & Heading & " or its " & CountKey & " is missing.")
        For i As Integer = 1 To CInt(Value)
            GetInputLine(ItemKey & " " & i, Found, Value, Desc)
            If Found = 0 Then Throw New FormatException(ItemKey & " " & i & " is missing.")
            Dim Data As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each Field As String In Value.Split(ControlChars.Tab)
                Dim eq As Integer = Field.IndexOf("="c)
                If eq > 0 Then Data(Field.Substring(0, eq).Trim) = Field.Substring(eq + 1)
            Next
            If Not Data.ContainsKey("Number") Then Throw New FormatException(ItemKey & " " & i & " has no number.")
            RecordNumber(Data, "Number")
            Records.Add(Data)
        Next
        Return Records
    End Function

    Private Function RecordNumber(ByVal Data As Dictionary(Of String, String), ByVal Key As String) As Double
        Dim Value As Double
        If Not Data.ContainsKey(Key) Then Return 0
        If Not Double.TryParse(Data(Key), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Value) Then
            Throw New FormatException(Key & " of " & If(Data.ContainsKey("Number"), "object " & Data("Number"), "a record") & " is not a number: " & Data(Key))
        End If
        Return Value
    End Function

    ''' <summary>The fields of a record whose keys start with Prefix, keyed by the rest.</summary>
    Private Function Prefixed(ByVal Data As Dictionary(Of String, String), ByVal Prefix As String) As Dictionary(Of String, String)
        Dim Part As New Dictionary(Of String, String)
        For Each Key As String In Data.Keys
            If Key.StartsWith(Prefix) Then Part(Key.Substring(Prefix.Length)) = Data(Key)
        Next
        Return Part
    End Function

    ''' <summary>The "Key = value" lines of the loaded section.</summary>
    Private Function SectionPairs() As Dictionary(Of String, String)
        Dim Pairs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Line As String In SectionLines
            Dim eq As Integer = Line.IndexOf("="c)
            If eq > 0 Then Pairs(Line.Substring(0, eq).Trim) = Line.Substring(eq + 1).Trim
        Next
        Return Pairs
    End Function

    ''' <summary>
    ''' Sets the fields of Target named in Data (the fields WRITEMOD.ObjectFields writes); other
    ''' keys are left for the caller. Where names the record in error messages.
    ''' </summary>
    Private Sub SetObjectData(ByVal Target As Object, ByVal Data As Dictionary(Of String, String), ByVal Where As String)
        For Each Field As Reflection.FieldInfo In WRITEMOD.ObjectFields(Target)
            If Data.ContainsKey(Field.Name) Then
                Dim Text As String = Data(Field.Name)
                Try
                    If Field.FieldType.IsArray Then
                        Dim Parts() As String = Text.Split(";"c)
                        Dim Values As Array = Array.CreateInstance(Field.FieldType.GetElementType, Parts.Length)
                        For i As Integer = 0 To Parts.Length - 1
                            Values.SetValue(Convert.ChangeType(Parts(i), Field.FieldType.GetElementType, Globalization.CultureInfo.InvariantCulture), i)
                        Next
                        Field.SetValue(Target, Values)
                    Else
                        Field.SetValue(Target, Convert.ChangeType(Text, Field.FieldType, Globalization.CultureInfo.InvariantCulture))
                    End If
                Catch ex As Exception When TypeOf ex Is FormatException Or TypeOf ex Is InvalidCastException Or TypeOf ex Is OverflowException
                    Throw New FormatException(Where & ": " & Field.Name & " cannot be " & Text & ".")
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the model file FileName as the user's model, within the demo's limits (option 1 opens
    ''' no files, option 3 only the example models); a file that cannot be read is reported and the
    ''' model in the workspace stays. True when the file was opened.
    ''' </summary>
    Public Function OpenModelFile(ByVal FileName As String) As Boolean
        Dim ErrorText As String = ""
        If DemoType = 1 Then
            MsgBox("Demo Option 1 does not open model files. Demo Option 3 opens the example models.", MsgBoxStyle.Information, AFTAppName)
            Return False
        End If
        If DemoType = 3 AndAlso Not InExamplesFolder(FileName) Then
            MsgBox("Demo Option 3 opens only the example models in " & ExamplesFolder() & ".", MsgBoxStyle.Information, AFTAppName)
            Return False
        End If
        Cursor.Current = Cursors.WaitCursor
        Dim Opened As Boolean = ReadModelFile(FileName, ErrorText)
        Cursor.Current = Cursors.Default
        If Not Opened Then
            MsgBox("The model file " & FileName & " could not be opened:" & vbCrLf & vbCrLf & ErrorText, MsgBoxStyle.Exclamation, AFTAppName)
            Return False
        End If
        If FORMMDI IsNot Nothing Then
            FORMMDI.Text = AFTAppName & " - Demo Option " & DemoType & " - " & ProjectName
            If FORMWorkspace IsNot Nothing Then FORMWorkspace.Invalidate()
        End If
        Return True
    End Function

    ''' <summary>The folder of the example models beside the program.</summary>
    Public Function ExamplesFolder() As String
        Return IO.Path.Combine(My.Application.Info.DirectoryPath, "Examples")
    End Function

    ''' <summary>Whether the file FileName lies in the example models' folder.</summary>
    Public Function InExamplesFolder(ByVal FileName As String) As Boolean
        Return String.Equals(IO.Path.GetDirectoryName(IO.Path.GetFullPath(FileName)).TrimEnd("\"c, "/"c), ExamplesFolder().TrimEnd("\"c, "/"c), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>File, Open...: asks for a model file and opens it.</summary>
    Public Sub OpenProjectDialog()
        If DemoType = 1 Then
            OpenModelFile("")
            Exit Sub
        End If
        With FORMMDI.CMDialogOpen
            .Title = "Open Model"
            .Filter = "Model Files (*." & WRITEMOD.ModelFileExtension & ")|*." & WRITEMOD.ModelFileExtension & "|All Files (*.*)|*.*"
            .FilterIndex = 1
            .DefaultExt = WRITEMOD.ModelFileExtension
            .CheckPathExists = True
            .FileName = ""
            .InitialDirectory = If(DemoType = 3, ExamplesFolder(), ProjectDir)
            If .ShowDialog(FORMMDI) <> DialogResult.OK Then Exit Sub
            OpenModelFile(.FileName)
        End With
    End Sub

    ''' <summary>Opens the model ProjectName in ProjectDir again (batch runs of a file list).</summary>
    Public Sub OldProject()
        OpenModelFile(IO.Path.Combine(ProjectDir, ProjectName))
    End Sub

    ''' <summary>
    ''' Reads the open file up to the line Heading, as NEWFindHeading: NotFound is 0 when it is there
    ''' (the next read follows it), 1 when not. The two flags are not used.
    ''' </summary>
    Public Sub FindHeading(ByVal FileNumber As Integer, ByVal Heading As String, ByRef NotFound As Integer, ByVal Flag1 As Boolean, ByVal Flag2 As Boolean)
        NEWFindHeading(FileNumber, Heading, NotFound)
    End Sub

End Module
