''' <summary>
''' What a selection in the workspace holds.
''' </summary>
Public Class CSelectedObject
    Public Enum objectEnum
        objectTypePipe = 0
        objectTypeJunction = 1
        objectTypeSelectSet = 2
    End Enum
End Class
