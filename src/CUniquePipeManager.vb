''' <summary>
''' The distinct pipe kinds (material, size and type) of a model run with costs, each with the
''' pipes that use it and the loss items applied to it (COMPDATA.UniquePipeSet).
''' </summary>
Public Class CUniquePipeManager

    Private Pipes As New List(Of CUniquePipe) From {Nothing}

    Public ReadOnly Property NumUniquePipes() As Integer
        Get
            Return Pipes.Count - 1
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As CUniquePipe
        Get
            Return Pipes(Index)
        End Get
    End Property

    ''' <summary>
    ''' Records that pipe number PipeNumber (index PipeIndex) is of the given kind and returns the
    ''' kind's index, adding the kind when it is new.
    ''' </summary>
    Public Function AddPipe(ByVal Material As String, ByVal Size As String, ByVal MaterialType As String, ByVal PipeNumber As Integer, ByVal PipeIndex As Integer) As Integer
        For i As Integer = 1 To NumUniquePipes
            With Pipes(i)
                If .Material = Material And .Size = Size And .MaterialType = MaterialType Then
                    .PipeNumbers.Add(PipeNumber)
                    .PipeIndexes.Add(PipeIndex)
                    Return i
                End If
            End With
        Next
        Dim p As New CUniquePipe With {.Material = Material, .Size = Size, .MaterialType = MaterialType}
        p.PipeNumbers.Add(PipeNumber)
        p.PipeIndexes.Add(PipeIndex)
        Pipes.Add(p)
        Return NumUniquePipes
    End Function

End Class

''' <summary>One pipe kind of the UniquePipeSet and the cost items found for it.</summary>
Public Class CUniquePipe

    ''' <summary>A cost of the pipe kind and the cost database it came from.</summary>
    Public Class CCostItem
        Public CostDBDesc As String = ""
        Public CostFileName As String = ""
        Public CostDBIndex As Integer
        Public Cost As Double
    End Class

    Public Material As String = ""
    Public Size As String = ""
    Public MaterialType As String = ""
    Public PipeNumbers As New List(Of Integer)
    Public PipeIndexes As New List(Of Integer)
    Public AddLossIDs As New List(Of Integer)
    Public CostItem As New List(Of CCostItem) From {Nothing}

    Public ReadOnly Property NumCostItems() As Integer
        Get
            Return CostItem.Count - 1
        End Get
    End Property

    ''' <summary>Adds a loss item used with this pipe kind once; returns its position.</summary>
    Public Function AddNewAddLossID(ByVal LossID As Integer) As Integer
        Dim i As Integer = AddLossIDs.IndexOf(LossID)
        If i < 0 Then
            AddLossIDs.Add(LossID)
            i = AddLossIDs.Count - 1
        End If
        Return i + 1
    End Function

End Class
