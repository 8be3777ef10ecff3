''' <summary>
''' One pipe material and size of the model with its cost data (sizing and costs are off, so it
''' holds no cost items).
''' </summary>
Public Class CUniquePipe
    Public Material As String
    Public Size As String
    Public MaterialType As Integer
    Public NumCostItems As Integer
    ''' <summary>The cost items (read late-bound by the cost output).</summary>
    Public CostItem(0) As Object
End Class
