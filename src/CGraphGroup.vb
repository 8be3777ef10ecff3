''' <summary>
''' A named group of graphs shown together.
''' </summary>
Friend Class CGraphGroup
End Class
