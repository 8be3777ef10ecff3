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
    ''' Reads the open file up to the line Heading, as NEWFindHeading: NotFound is 0 when it is there
    ''' (the next read follows it), 1 when not. The two flags are not used.
    ''' </summary>
    Public Sub FindHeading(ByVal FileNumber As Integer, ByVal Heading As String, ByRef NotFound As Integer, ByVal Flag1 As Boolean, ByVal Flag2 As Boolean)
        NEWFindHeading(FileNumber, Heading, NotFound)
    End Sub

End Module
