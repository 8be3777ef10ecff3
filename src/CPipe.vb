''' <summary>
''' A pipe of the model.
''' </summary>
Public Class CPipe
    Public ThisIsATempObj As Boolean
    Public Number As Integer
End Class
