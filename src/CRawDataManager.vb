''' <summary>
''' The raw data sets of the model (curves read from data files), found by their file name.
''' </summary>
Public Class CRawDataManager

    Private mvarDataSets As New List(Of CRawDataSet)

    ''' <summary>
    ''' The index (from 1) of the data set read from FileName, 0 when there is none.
    ''' </summary>
    Public Function GetDataSetIndex(ByVal FileName As String) As Integer
        Dim i As Integer
        If Len(Trim(FileName)) = 0 Then Return 0
        For i = 0 To mvarDataSets.Count - 1
            If String.Equals(mvarDataSets(i).RefKey, Trim(FileName), StringComparison.OrdinalIgnoreCase) Then Return i + 1
        Next i
        Return 0
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As CRawDataSet
        Get
            Return mvarDataSets(Index - 1)
        End Get
    End Property

End Class
