' Loads a whole text file into memory as an array of lines and lets callers move a cursor through
' it. Readline returns the line at CurrentLine and advances the cursor, and EOF reports when the
' cursor has passed the last line. Find moves the cursor to a matching line. If reading fails, the
' constructor only sets errorMsg and leaves the lines Nothing, so other members need a successful
' load first.
Imports System
Imports System.IO

Public Class AFTFile

    Private mNumber As Integer
    Private mName As String
    Private mCurrentLine As Integer
    Private mLines() As String

    Public ReadOnly Property Number() As Integer
        Get
            Return mNumber
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public Property CurrentLine() As Integer
        Get
            Return mCurrentLine
        End Get
        Set(ByVal value As Integer)
            ' Only values above Lines.Length are clamped to the last index. For five lines, 9
            ' becomes 4, but 5 is kept, so EOF turns true.
            If value > Lines.Length Then
                mCurrentLine = Lines.Length - 1
            Else
                mCurrentLine = value
            End If
        End Set
    End Property

    Public ReadOnly Property Lines() As String()
        Get
            Return mLines
        End Get
    End Property

    Public Sub New(ByVal filenum As Integer, ByVal path As String, ByRef errorMsg As String)

        Try
            Using aFTtextComplete As StreamReader = New StreamReader(path, System.Text.Encoding.Default)
            Dim lineslist As Generic.List(Of String) = New Generic.List(Of String)
            Dim aux As String
            Dim cont As Integer

            aux = " "
            cont = 0
            ' aux starts non-Nothing so the loop runs at least once; ReadLine returns Nothing at
            ' end of file.
            While Not aux Is Nothing
                aux = aFTtextComplete.ReadLine()
                If Not aux Is Nothing Then
                    lineslist.Add(aux.ToString)
                End If
            End While
            aFTtextComplete.Close()
            mLines = lineslist.ToArray
            End Using

            mName = path
            mCurrentLine = 0
            mNumber = filenum

        Catch ex As Exception
            errorMsg = ex.Message
        End Try

    End Sub

    Public Function Readline() As String
        ' There is no bounds check, so callers test EOF first, or indexing past the end throws.
        Dim s As String = mLines(mCurrentLine)
        mCurrentLine += 1
        Return s
    End Function

    Public ReadOnly Property EOF() As Boolean

        Get
            If CurrentLine >= Lines.Length Then Return True Else Return False
        End Get
    End Property

    Public Function Find(ByVal s As String, ByVal part As Boolean) As Integer

        Dim i, lastlinec As Integer

        Dim firstlinec As Integer = mCurrentLine
        lastlinec = Lines.Length - 1

        ' The first pass searches from the cursor to the end; the second wraps from 0 up to the
        ' starting cursor. With no match, it returns -1 and leaves the cursor unchanged.
        For j As Integer = 1 To 2

            If part Then
                For i = firstlinec To lastlinec
                    If Lines(i).Contains(s) Then
                        mCurrentLine = i
                        Return i
                    End If
                Next
            Else
                For i = firstlinec To lastlinec
                    ' Only the file line goes through ToUpperAFT; s is just trimmed, not
                    ' converted.
                    If CommonStrings.ToUpperAFT(Lines(i).Trim).ToString = s.Trim.ToString Then
                        mCurrentLine = i
                        Return i
                    End If
                Next

            End If

            firstlinec = 0
            lastlinec = mCurrentLine
        Next

        Return -1
    End Function

    Public Sub Close()
        mLines = Nothing
    End Sub

End Class
