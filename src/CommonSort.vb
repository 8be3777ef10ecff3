Option Strict Off
Option Explicit On

''' <summary>
''' Sorts of 1-based arrays (element 0 is not used), with a second array kept in step.
''' </summary>
Public Module CommonSort

    ''' <summary>
    ''' Sorts Values(1..Count) in ascending order.
    ''' </summary>
    Public Sub Sort_Integer_Array(ByRef Values() As Integer, ByVal Count As Integer)
        Dim Unused(Count) As Integer
        Sort_Integer_Array_With_IntegerData(Values, Unused, Count, False)
    End Sub

    ''' <summary>
    ''' Sorts Keys(1..Count), ascending or descending, moving Data(1..Count) with its key. Equal
    ''' keys keep their order.
    ''' </summary>
    Public Sub Sort_Integer_Array_With_IntegerData(ByRef Keys() As Integer, ByRef Data() As Integer, ByVal Count As Integer, ByVal Descending As Boolean)
        Dim i As Integer, j As Integer, Key As Integer, Datum As Integer
        For i = 2 To Count
            Key = Keys(i)
            Datum = Data(i)
            j = i - 1
            Do While j >= 1
                If Descending Then
                    If Keys(j) >= Key Then Exit Do
                ElseIf Keys(j) <= Key Then
                    Exit Do
                End If
                Keys(j + 1) = Keys(j)
                Data(j + 1) = Data(j)
                j = j - 1
            Loop
            Keys(j + 1) = Key
            Data(j + 1) = Datum
        Next i
    End Sub

    ''' <summary>
    ''' Sorts Texts(1..Count) alphabetically (ignoring case), moving Data(1..Count) with its text.
    ''' </summary>
    Public Sub Sort_String_Array_With_LongData(ByRef Texts() As String, ByRef Data() As Integer, ByVal Count As Integer)
        Dim i As Integer, j As Integer, Text As String, Datum As Integer
        For i = 2 To Count
            Text = Texts(i)
            Datum = Data(i)
            j = i - 1
            Do While j >= 1
                If String.Compare(Texts(j), Text, StringComparison.OrdinalIgnoreCase) <= 0 Then Exit Do
                Texts(j + 1) = Texts(j)
                Data(j + 1) = Data(j)
                j = j - 1
            Loop
            Texts(j + 1) = Text
            Data(j + 1) = Datum
        Next i
    End Sub

End Module
