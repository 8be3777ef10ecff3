''' <summary>
''' Checks AFTFile's line reading and heading search on temporary text files, with the constructor
''' starting the program under demo option 1 before each test. Open writes the given lines to a temp
''' file and fails the test unless the AFTFile constructor leaves its message empty. Find returns a
''' line index from 0, or -1 when nothing matches.
''' </summary>
Public Class AFTFileTests

    Public Sub New()
        Assert.Equal("", TestProgram.Run(Sub() TestProgram.SetUp(1)))
    End Sub

    Private Shared Function Open(ParamArray lines() As String) As AFTFile
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllLines(path, lines)
        Dim msg As String = ""
        Dim f As New AFTFile(1, path, msg)
        Assert.Equal("", msg)
        Return f
    End Function

    <Fact>
    Public Sub ReadlineReadsEveryLineUntilEOF()
        Dim f As AFTFile = Open("one", "two", "three")
        Dim read As New List(Of String)
        While Not f.EOF
            read.Add(f.Readline())
        End While
        Assert.Equal({"one", "two", "three"}, read.ToArray())
    End Sub

    <Fact>
    Public Sub FindMatchesWholeHeadingOrPart()
        Dim f As AFTFile = Open("[pipes]", "  [JUNCTIONS]  ", "x = [GROUPS] here")
        Assert.Equal(-1, f.Find("[GROUPS]", False))
        Assert.Equal(0, f.CurrentLine)
        Assert.Equal(1, f.Find("[JUNCTIONS]", False))
        Assert.Equal(1, f.CurrentLine)
        Assert.Equal(2, f.Find("[GROUPS]", True))
        Assert.Equal(0, f.Find("[PIPES]", False))
    End Sub

    <Fact>
    Public Sub FindWrapsAroundToTheStart()
        Dim f As AFTFile = Open("[A]", "[B]", "[C]")
        f.CurrentLine = 2
        Assert.Equal(0, f.Find("[A]", False))
        Assert.Equal(0, f.CurrentLine)
    End Sub

    <Fact>
    Public Sub MissingFileGivesTheMessage()
        Dim msg As String = ""
        Dim f As New AFTFile(1, IO.Path.Combine(IO.Path.GetTempPath(), "no-such-file.xyz"), msg)
        Assert.NotEqual("", msg)
    End Sub

End Class
