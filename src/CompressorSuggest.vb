''' <summary>
''' The compressor/fan suggestion command and what its window (PumpSuggestForm) takes from the
''' program: the engineering databases it knows, those connected to the model, and the model's
''' compressors/fans in number order.
''' </summary>
Public Module CompressorSuggest

    ''' <summary>A compressor's curve flow (JPump.FlowType): volumetric or mass flow.</summary>
    Public Enum FlowBasis
        Volumetric = 0
        Mass = 1
    End Enum

    ''' <summary>A compressor's curve rise (JPump.PressureType): head or pressure difference.</summary>
    Public Enum PressureBasis
        Head = 0
        Differential = 1
    End Enum

    ''' <summary>Which objects SortedObjects lists: the junctions of one type.</summary>
    Public Enum sortsetEnum
        sortsetJctType = 1
    End Enum

    ''' <summary>The colour a button takes while it flashes to draw the eye.</summary>
    Public ReadOnly FlashColor As Color = Color.Yellow

    ''' <summary>
    ''' The indexes (Indexes(1 to NumObjs)) of the model's junctions of type JctType, in order of
    ''' their numbers.
    ''' </summary>
    Public Sub SortedObjects(ByVal ObjType As COMPDATA.objtypesEnum, ByVal SortSet As sortsetEnum, ByRef NumObjs As Integer, ByRef Indexes() As Integer, ByVal JctType As Integer)
        Dim Found As New List(Of Integer)
        If JctObj IsNot Nothing Then
            For J As Integer = 1 To UBound(JctObj)
                If JctObj(J) IsNot Nothing AndAlso JctObj(J).JctType = JctType Then Found.Add(J)
            Next
        End If
        Found.Sort(Function(a, b) JctObj(a).Number.CompareTo(JctObj(b).Number))
        NumObjs = Found.Count
        ReDim Indexes(NumObjs)
        For i As Integer = 1 To NumObjs
            Indexes(i) = Found(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' The engineering databases the program knows, as a list from 1: the internal database, the
    ''' local user database, then each existing database file the network and the user database
    ''' lists name (one file a line, relative to the list's folder). Only sources from
    ''' FromSourceType on are listed.
    ''' </summary>
    Public Sub LoadAvailableEngDBs(ByVal FromSourceType As CDatabaseObject.dbsourcetypeEnum, ByRef NumDBs As Integer, ByRef FileNames() As String, ByRef Descriptions() As String, ByRef SourceTypes() As CDatabaseObject.dbsourcetypeEnum)
        Dim Files As New List(Of String)
        Dim Types As New List(Of CDatabaseObject.dbsourcetypeEnum)
        Files.Add(DefInternalDBFile) : Types.Add(CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal)
        Files.Add(UserData_FileName) : Types.Add(CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal)
        For Each List As KeyValuePair(Of String, CDatabaseObject.dbsourcetypeEnum) In {
                New KeyValuePair(Of String, CDatabaseObject.dbsourcetypeEnum)(NetworkAvailDBFileName, CDatabaseObject.dbsourcetypeEnum.dbsourcetypeNetwork),
                New KeyValuePair(Of String, CDatabaseObject.dbsourcetypeEnum)(UserAvailDBFileName, CDatabaseObject.dbsourcetypeEnum.dbsourcetypeUser)}
            If FileExists(List.Key) Then
                For Each Line As String In IO.File.ReadAllLines(List.Key)
                    If Line.Trim <> "" Then
                        Files.Add(IO.Path.Combine(IO.Path.GetDirectoryName(List.Key), Line.Trim))
                        Types.Add(List.Value)
                    End If
                Next
            End If
        Next
        NumDBs = 0
        ReDim FileNames(Files.Count)
        ReDim Descriptions(Files.Count)
        ReDim SourceTypes(Files.Count)
        For i As Integer = 0 To Files.Count - 1
            If Types(i) >= FromSourceType And (i < 2 OrElse FileExists(Files(i))) Then
                NumDBs += 1
                FileNames(NumDBs) = Files(i)
                Descriptions(NumDBs) = CUSTOM.GetDBName(Files(i), False)
                SourceTypes(NumDBs) = Types(i)
            End If
        Next
        ReDim Preserve FileNames(NumDBs)
        ReDim Preserve Descriptions(NumDBs)
        ReDim Preserve SourceTypes(NumDBs)
    End Sub

    ''' <summary>The number of databases connected to the model (COMPDATA.DatabaseObj from 1).</summary>
    Public ReadOnly Property NumDatabases() As Integer
        Get
            Return UBound(COMPDATA.DatabaseObj)
        End Get
    End Property

    ''' <summary>
    ''' Connects every engineering database the program knows (whose file exists) to the model
    ''' (COMPDATA.DatabaseObj), as the program's own connections.
    ''' </summary>
    Public Sub ConnectAvailableEngDBs()
        Dim Num As Integer, Files() As String = Nothing, Names() As String = Nothing
        Dim Types() As CDatabaseObject.dbsourcetypeEnum = Nothing
        LoadAvailableEngDBs(CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal, Num, Files, Names, Types)
        ReDim Preserve COMPDATA.DatabaseObj(0)
        For i As Integer = 1 To Num
            If FileExists(Files(i)) Then
                Dim DB As New CDatabaseObject
                DB.ParseDBInfo(i & "," & Names(i) & "," & CInt(CDatabaseObject.dbcategoryEnum.dbcategoryEngineering) & "," & CInt(CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal) & ",None", Files(i))
                ReDim Preserve COMPDATA.DatabaseObj(UBound(COMPDATA.DatabaseObj) + 1)
                COMPDATA.DatabaseObj(UBound(COMPDATA.DatabaseObj)) = DB
            End If
        Next
    End Sub

    ''' <summary>Whether the model has results and a compressor/fan to take as the basis.</summary>
    Public Function SuggestCompressorsAvailable() As Boolean
        Dim Num As Integer, Indexes() As Integer = Nothing
        SortedObjects(COMPDATA.objtypesEnum.objtypeJct, sortsetEnum.sortsetJctType, Num, Indexes, 17)
        Return COMPDATA.OutputData.IsThereOutput And Num > 0
    End Function

    ''' <summary>
    ''' The suggestion command: once a model with a compressor/fan has been solved, shows the
    ''' compressors/fans of the databases that suit its operating point.
    ''' </summary>
    Friend Sub ShowSuggestCompressors()
        If Not SuggestCompressorsAvailable() Then
            MsgBox("Suggested compressors/fans are available once a model with a compressor/fan has been run.", MsgBoxStyle.Information, AFTAppName)
            Exit Sub
        End If
        If NumDatabases = 0 Then ConnectAvailableEngDBs()
        Using Form As New PumpSuggestForm
            Form.ShowDialog(FORMMDI)
        End Using
    End Sub

End Module
