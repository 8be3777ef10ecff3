''' <summary>
''' The distinct pipe materials and sizes of the model.
''' </summary>
Public Class CUniquePipeManager
    Private mvarPipes As New List(Of CUniquePipe)

    ''' <summary>
    ''' The number (from 1) of the entry with this material, size and type, added if new.
    ''' </summary>
    Public Function AddPipe(ByVal Material As String, ByVal Size As String, ByVal MaterialType As Integer, ByVal PipeNumber As Integer, ByVal PipeIndex As Integer) As Integer
        For i As Integer = 0 To mvarPipes.Count - 1
            With mvarPipes(i)
                If .Material = Material And .Size = Size And .MaterialType = MaterialType Then Return i + 1
            End With
        Next
        mvarPipes.Add(New CUniquePipe With {.Material = Material, .Size = Size, .MaterialType = MaterialType})
        Return mvarPipes.Count
    End Function

    Public ReadOnly Property NumUniquePipes() As Integer
        Get
            Return mvarPipes.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As CUniquePipe
        Get
            Return mvarPipes(Index - 1)
        End Get
    End Property
End Class
