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

    ''' <summary>Reads the description from the list line InfoLine (text before the first comma) and keeps FileName.</summary>
    Public Sub ParseDBInfo(ByVal InfoLine As String, ByVal DBFileName As String)
        Dim comma As Integer = InfoLine.IndexOf(","c)
        Description = If(comma >= 0, InfoLine.Substring(0, comma), InfoLine).Trim
        FileName = DBFileName
    End Sub

    ''' <summary>True when the database's file exists; ShowMessage reports a missing one.</summary>
    Public Function IsValidDBFile(ByVal ShowMessage As Boolean) As Boolean
        Dim ok As Boolean = FileName <> "" AndAlso IO.File.Exists(FileName)
        If Not ok And ShowMessage Then MsgBox("The database file " & FileName & " was not found.", MsgBoxStyle.Exclamation)
        Return ok
    End Function

    Public Function IsDBFieldConnected(ByVal Source As dbsourcetypeEnum) As Boolean
        Return SourceType = Source
    End Function

End Class
