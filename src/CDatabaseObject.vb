''' <summary>
''' A database the model is connected to (COMPDATA.DatabaseObj): engineering or cost data in a
''' file, described by one line of the database list ("Description, file name").
''' </summary>
Public Class CDatabaseObject

    Public Enum dbcategoryEnum
        dbcategoryEngineering = 1
        dbcategoryCost = 2
        dbcategoryCEP = 3
    End Enum

    Public Enum dbsourcetypeEnum
        dbsourcetypeInternal = 1
        dbsourcetypeNetwork = 2
        dbsourcetypeUser = 3
    End Enum

    Public Description As String = ""
    Public FileName As String = ""
    Public DBCategory As Integer = dbcategoryEnum.dbcategoryEngineering
    Public SourceType As Integer = dbsourcetypeEnum.dbsourcetypeInternal
    Public IconIndex As Integer
    Public NumUserCostMultipliers As Integer
    Public UserCostMultiplier(4) As Double
    ''' <summary>For each scale table (COMPDATA.scaletableEnum) 1 when it takes the next higher cost.</summary>
    Public ScaleTable(2) As Integer

    ''' <summary>
    ''' Takes the database's information from InfoLine, "number,description,category,source
    ''' type,sections" (the description may hold commas), and keeps its file DBFileName.
    ''' </summary>
    Public Sub ParseDBInfo(ByVal InfoLine As String, ByVal DBFileName As String)
        Dim f() As String = InfoLine.Split(","c)
        If f.Length >= 5 Then
            Description = String.Join(",", f, 1, f.Length - 4).Trim
            DBCategory = CInt(Val(f(f.Length - 3)))
            SourceType = CInt(Val(f(f.Length - 2)))
        Else
            Description = InfoLine.Trim
        End If
        FileName = DBFileName
    End Sub

    ''' <summary>
    ''' True when the database's file exists and holds at least one database section (a [HEADING]
    ''' line); ShowMessage reports a missing file.
    ''' </summary>
    Public Function IsValidDBFile(ByVal ShowMessage As Boolean) As Boolean
        If FileName = "" OrElse Not IO.File.Exists(FileName) Then
            If ShowMessage Then MsgBox("The database file " & FileName & " was not found.", MsgBoxStyle.Exclamation)
            Return False
        End If
        Return IO.File.ReadLines(FileName).Any(Function(l) l.Trim.StartsWith("[") And l.Trim.EndsWith("]"))
    End Function

    Public Function IsDBFieldConnected(ByVal Source As dbsourcetypeEnum) As Boolean
        Return SourceType = Source
    End Function

End Class
