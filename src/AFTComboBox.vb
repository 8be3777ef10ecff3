''' <summary>
''' The program's combo box: entries are added with a number (AFTListAdd) between BindStart, which
''' empties the list, and BindEnd.
''' </summary>
Public Class AFTComboBox
    Inherits ComboBox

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

    ''' <summary>The number of the selected entry, -1 when none is selected.</summary>
    Public ReadOnly Property AFTListSelectedValue() As Integer
        Get
            If SelectedIndex < 0 Then Return -1
            Return CType(Items(SelectedIndex), AFTListItem).Value
        End Get
    End Property

End Class
