''' <summary>
''' Sorting of arrays (items 1..N) that carries a companion array along, so that each companion
''' entry stays with its key.
''' </summary>
Public Module CommonSort

    ''' <summary>
    ''' Reorders positions 1..N of Keys and Data together, and leaves index 0 and anything past N
    ''' alone. For example, Keys 5,2,5 with Data 10,20,30 sorted ascending give Keys 2,5,5 and Data
    ''' 20,10,30.
    ''' </summary>
    Private Sub SortWithData(Of TKey, TData)(ByVal Keys() As TKey, ByVal Data() As TData, ByVal N As Integer, ByVal Descending As Boolean, ByVal Compare As Comparison(Of TKey))
        ' With fewer than two items there is nothing to reorder.
        If N < 2 Then Exit Sub
        Dim order As Integer() = Enumerable.Range(1, N).ToArray
        ' A stable sort: equal keys keep their order.
        order = order.OrderBy(Function(i) i, Comparer(Of Integer).Create(
            Function(a, b)
                Dim c As Integer = Compare(Keys(a), Keys(b))
                If Descending Then c = -c
                ' Descending negates only the key result, and ties still fall back to ascending
                ' position, so equal keys keep their first order in both directions.
                Return If(c <> 0, c, a.CompareTo(b))
            End Function)).ToArray
        ' Both copies are taken before anything is written back, because writing in place would
        ' overwrite entries that are still to be read.
        Dim sortedKeys As TKey() = order.Select(Function(i) Keys(i)).ToArray
        Dim sortedData As TData() = order.Select(Function(i) Data(i)).ToArray
        For i As Integer = 1 To N
            Keys(i) = sortedKeys(i - 1)
            Data(i) = sortedData(i - 1)
        Next
    End Sub

    Public Sub Sort_Integer_Array(ByVal Keys() As Integer, ByVal N As Integer)
        ' A throwaway companion sized 0..N, so that Data(1..N) exists for the shared routine.
        Dim unused(N) As Integer
        SortWithData(Keys, unused, N, False, Function(a, b) a.CompareTo(b))
    End Sub

    Public Sub Sort_Integer_Array_With_IntegerData(ByVal Keys() As Integer, ByVal Data() As Integer, ByVal N As Integer, ByVal Descending As Boolean)
        SortWithData(Keys, Data, N, Descending, Function(a, b) a.CompareTo(b))
    End Sub

    Public Sub SortSingleArrayWithIntegerAscending(ByVal Keys() As Single, ByVal Data() As Integer, ByVal N As Integer)
        SortWithData(Keys, Data, N, False, Function(a, b) a.CompareTo(b))
    End Sub

    ''' <summary>Sorts names alphabetically, case ignored.</summary>
    Public Sub Sort_String_Array_With_LongData(ByVal Keys() As String, ByVal Data() As Integer, ByVal N As Integer)
        ' Ordinal comparison: character codes decide once case is ignored, and the user's culture
        ' plays no part.
        SortWithData(Keys, Data, N, False, Function(a, b) String.Compare(a, b, StringComparison.OrdinalIgnoreCase))
    End Sub

End Module
