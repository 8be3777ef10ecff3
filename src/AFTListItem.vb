''' <summary>
''' An entry of the program's list and combo boxes: the text shown and the number it stands for.
''' </summary>
Public Class AFTListItem
    Public Name As String
    Public Value As Integer

    Public Sub New(ByVal ItemName As String, ByVal ItemValue As Integer)
        Name = ItemName
        Value = ItemValue
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' The index of the entry whose text (a String key) or number (any other key) matches, or -1.
    ''' </summary>
    Friend Shared Function IndexOf(ByVal Items As IList, ByVal Key As Object) As Integer
        For i As Integer = 0 To Items.Count - 1
            Dim item As AFTListItem = CType(Items(i), AFTListItem)
            If TypeOf Key Is String Then
                If item.Name = CStr(Key) Then Return i
            ElseIf item.Value = CInt(Key) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Replaces the text of entry Index, keeping its number.
    ''' </summary>
    Friend Shared Sub ChangeName(ByVal Items As IList, ByVal Index As Integer, ByVal NewName As String)
        Items(Index) = New AFTListItem(NewName, CType(Items(Index), AFTListItem).Value)
    End Sub

End Class
