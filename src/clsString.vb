''' <summary>
''' String services of the program (StringObj): a record built piece by piece (Add, Data) and the
''' items of a record read back (DataArray with their numbers in DataArrayLongData).
''' </summary>
Public Class clsString
    Private Buffer As New System.Text.StringBuilder

    Public NumArrayItems As Integer
    Public DataArray() As String = {""}
    Public DataArrayLongData() As Long = {0}

    Public Sub Clear()
        Buffer.Clear()
        NumArrayItems = 0
        DataArray = {""}
        DataArrayLongData = {0}
    End Sub

    Public Sub Add(ByVal Text As String)
        Buffer.Append(Text)
    End Sub

    ''' <summary>The record built so far.</summary>
    Public Property Data As String
        Get
            Return Buffer.ToString
        End Get
        Set(ByVal value As String)
            Buffer.Clear()
            Buffer.Append(value)
        End Set
    End Property
End Class
