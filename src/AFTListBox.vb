''' <summary>
''' The program's list box: entries are added with a number (AFTListAdd) between BindStart, which
''' empties the list, and BindEnd.
''' </summary>
Public Class AFTListBox
    Inherits ListBox

    Public ReadOnly Property AFTList() As ObjectCollection
        Get
            Return Items
        End Get
    End Property

    Public Sub BindStart()
        BeginUpdate()
        Items.Clear()
    End Sub

    Public Sub BindEnd()
        EndUpdate()
    End Sub

    Public Sub AFTListAdd(ByVal Name As String, Optional ByVal Value As Integer = -1)
        Items.Add(New AFTListItem(Name, Value))
    End Sub

    Public Function AFTListGetIndex(ByVal Key As Object) As Integer
        Return AFTListItem.IndexOf(Items, Key)
    End Function

    ''' <summary>The index selected before the current one (set by the designer, kept for the form).</summary>
    Public Property SelectedIndexLast As Integer

    ''' <summary>The number of the selected entry, -1 when none is selected.</summary>
    Public ReadOnly Property AFTListSelectedValue() As Integer
        Get
            If SelectedIndex < 0 Then Return -1
            Return CType(Items(SelectedIndex), AFTListItem).Value
        End Get
    End Property

    Public ReadOnly Property AFTListSelectedNameText() As String
        Get
            If SelectedIndex < 0 Then Return ""
            Return CType(Items(SelectedIndex), AFTListItem).Name
        End Get
    End Property

    Public Sub AFTListChangeNameText(ByVal Index As Integer, ByVal NewName As String)
        AFTListItem.ChangeName(Items, Index, NewName)
    End Sub

    ''' <summary>
    ''' Selects the entry with this text (a String) or with this number (any other key).
    ''' </summary>
    Public Sub AFTListSetSelectedItem(ByVal Key As Object)
        Dim index As Integer = AFTListItem.IndexOf(Items, Key)
        If index < 0 Or index >= Items.Count Then Exit Sub
        If SelectionMode = SelectionMode.One Then SelectedIndex = index Else SetSelected(index, True)
    End Sub

End Class
