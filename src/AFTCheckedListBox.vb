''' <summary>
''' The program's checked list box: entries are added with a number (AFTListAdd) between BindStart,
''' which empties the list, and BindEnd.
''' </summary>
Public Class AFTCheckedListBox
    Inherits CheckedListBox

    Public Sub BindStart()
        BeginUpdate()
        Items.Clear()
    End Sub

    Public Sub BindEnd()
        EndUpdate()
    End Sub

    Public Sub AFTListAdd(ByVal Name As String, ByVal Value As Integer)
        Items.Add(New AFTListItem(Name, Value))
    End Sub

    ''' <summary>
    ''' Ticks the entry with this text.
    ''' </summary>
    Public Sub AFTListSetCheckedItem(ByVal Name As String)
        Dim index As Integer = AFTListItem.IndexOf(Items, Name)
        If index >= 0 Then SetItemChecked(index, True)
    End Sub

End Class
