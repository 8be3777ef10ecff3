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

End Module
