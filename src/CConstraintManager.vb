''' <summary>
''' The design-requirement (constraint) sets for one kind of object, numbered from 1 in the order
''' they were made; deleting a set renumbers the sets after it.
''' </summary>
Public Class CConstraintManager

    Private mvarObjectType As Integer
    Private mvarSets As New List(Of CConstraintSet)

    ''' <summary>The number of design-requirement sets.</summary>
    Public ReadOnly Property NumConstraintSets() As Integer
        Get
            Return mvarSets.Count
        End Get
    End Property

    ''' <summary>
    ''' ObjectType: -1 pipes, 0 junctions, otherwise the junction type (9 control valves, 17
    ''' compressors/fans) the constraints apply to.
    ''' </summary>
    Public Sub InitializeConstraintTypes(ByVal ObjectType As Integer)
        mvarObjectType = ObjectType
    End Sub

    ''' <summary>Set Index (from 1), or Nothing outside 1 to NumConstraintSets.</summary>
    Public ReadOnly Property ConstraintSet(ByVal Index As Integer) As CConstraintSet
        Get
            If Index < 1 Or Index > NumConstraintSets Then Return Nothing
            Return mvarSets(Index - 1)
        End Get
    End Property

    ''' <summary>Adds a set named SetName and returns its index.</summary>
    Public Function CreateConstraintSet(ByVal SetName As String) As Integer
        mvarSets.Add(New CConstraintSet With {.SetName = SetName})
        Return mvarSets.Count
    End Function

    Public Sub DeleteConstraintSet(ByVal Index As Integer)
        If Index < 1 Or Index > NumConstraintSets Then Exit Sub
        mvarSets.RemoveAt(Index - 1)
    End Sub

    ''' <summary>Lists the set names, each with its index as the entry's number.</summary>
    Public Sub LoadConstraintList(ByVal List As AFTListBox)
        List.BindStart()
        For i As Integer = 1 To NumConstraintSets
            List.AFTListAdd(mvarSets(i - 1).SetName, i)
        Next
        List.BindEnd()
    End Sub

    ''' <summary>Writes set Index as "Design Requirement NewIndex =name".</summary>
    Public Sub WriteConstraintSet(ByVal Index As Integer, ByVal FileNum As Integer, ByVal NewIndex As Integer)
        If Index < 1 Or Index > NumConstraintSets Then Exit Sub
        PrintLine(FileNum, "Design Requirement " & CStr(NewIndex) & " =" & mvarSets(Index - 1).SetName)
    End Sub

    ''' <summary>
    ''' Adds the sets of the loaded [DESIGN REQUIREMENTS] section (READMOD.LoadHeadingData, as
    ''' CGroupManager.ReadAllGroups reads [GROUPS]): "Number Design Requirement =N" and the N lines
    ''' WriteConstraintSet wrote; a blank name is skipped. ErrorFlag is 1 when the count is missing,
    ''' else 0.
    ''' </summary>
    Public Sub ReadConstraintSetsFromFile(ByVal FileNum As Integer, ByRef ErrorFlag As Integer)
        Dim Found As Integer, Value As String = "", Desc As String = ""

        GetInputLine("Number Design Requirement", Found, Value, Desc)
        ErrorFlag = If(Found > 0, 0, 1)
        For i As Integer = 1 To If(Found > 0, CInteger(Value, False), 0)
            GetInputLine("Design Requirement " & CStr(i), Found, Value, Desc)
            If Value <> "" Then CreateConstraintSet(Value)
        Next
    End Sub

End Class

''' <summary>One named design-requirement set.</summary>
Public Class CConstraintSet

    Public Property SetName As String = ""

    ''' <summary>
    ''' Clears the set's requirement parameters. The screens that define them are not in this
    ''' program, so a set holds only its name.
    ''' </summary>
    Public Sub ClearConstraintParams()
    End Sub

End Class
