''' <summary>
''' The rows of one output table (GridType): for each row the object it shows, in the model and
''' in its scenario's results, the scenario, and the row's label.
''' </summary>
Public Class CMSOutput

    Private Class CRow
        Public ObjIndex As Integer
        Public CurrentScenarioObjIndex As Integer
        Public ObjTag As Integer
        Public ScenIndex As Integer
        Public MSOutScenIndex As Integer
        Public DispText As String
        Public ObjTypeIndex As Integer
    End Class

    Private Rows As New List(Of CRow) From {Nothing}

    Public GridType As COMPDATA.objtypesEnum

    Public ReadOnly Property NumItems() As Integer
        Get
            Return Rows.Count - 1
        End Get
    End Property

    Public Sub ClearAll()
        Rows = New List(Of CRow) From {Nothing}
    End Sub

    ''' <summary>
    ''' Adds a row: ObjIndex the object's index in its scenario's results (negative for the second
    ''' row of a three-way valve), CurrentObjIndex its index in the model, ObjTag its number,
    ''' ScenIndex the scenario, MSOutScenIndex its place in the compared scenarios, DispText the
    ''' label and ObjTypeIndex its index among the objects of its summary table.
    ''' </summary>
    Public Sub AddGridItem(ByVal ObjIndex As Integer, ByVal CurrentObjIndex As Integer, ByVal ObjTag As Integer, ByVal ScenIndex As Integer, ByVal MSOutScenIndex As Integer, ByVal DispText As String, ByVal ObjTypeIndex As Integer)
        Rows.Add(New CRow With {.ObjIndex = ObjIndex, .CurrentScenarioObjIndex = CurrentObjIndex, .ObjTag = ObjTag, .ScenIndex = ScenIndex,
                                .MSOutScenIndex = MSOutScenIndex, .DispText = DispText, .ObjTypeIndex = ObjTypeIndex})
    End Sub

    Default Public ReadOnly Property Item(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).ObjIndex
        End Get
    End Property

    Public ReadOnly Property ValveIndex(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).ObjIndex
        End Get
    End Property

    Public ReadOnly Property AbsoluteObjIndex(ByVal Row As Integer) As Integer
        Get
            Return Math.Abs(Rows(Row).ObjIndex)
        End Get
    End Property

    Public ReadOnly Property CurrentScenarioObjIndex(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).CurrentScenarioObjIndex
        End Get
    End Property

    Public ReadOnly Property ObjTag(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).ObjTag
        End Get
    End Property

    Public ReadOnly Property ScenIndex(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).ScenIndex
        End Get
    End Property

    Public ReadOnly Property MSOutScenIndex(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).MSOutScenIndex
        End Get
    End Property

    ''' <summary>The row's place among the compared scenarios, which picks its colour.</summary>
    Public ReadOnly Property MSObjOutIndex(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).MSOutScenIndex
        End Get
    End Property

    Public ReadOnly Property DispText(ByVal Row As Integer) As String
        Get
            Return Rows(Row).DispText
        End Get
    End Property

    Public ReadOnly Property ObjTypeIndex(ByVal Row As Integer) As Integer
        Get
            Return Rows(Row).ObjTypeIndex
        End Get
    End Property

    ''' <summary>The row showing the object numbered Tag in scenario Scen (0 when none).</summary>
    Public Function GetRowFromTag(ByVal Tag As Integer, ByVal Scen As Integer) As Integer
        For r As Integer = 1 To NumItems
            If Rows(r).ObjTag = Tag And Rows(r).ScenIndex = Scen Then Return r
        Next
        Return 0
    End Function

    ''' <summary>Reorders the rows: new row r is old row RefRowOrder(r).</summary>
    Public Sub ReOrderGridInfo(ByVal RefRowOrder() As Integer)
        Dim NewRows As New List(Of CRow) From {Nothing}
        For r As Integer = 1 To NumItems
            NewRows.Add(Rows(RefRowOrder(r)))
        Next
        Rows = NewRows
    End Sub

End Class
