''' <summary>
''' A saved graph: its kind and the objects it plots (List1 holds pipe or junction numbers as
''' text, or transient entries; ComponentsFilter tells which).
''' </summary>
Public Class CGraphSet
    Public GraphType As GraphDataForm.formusageEnum
    Public List1 As New List(Of String)
    Public ComponentsFilter As Integer
End Class
