''' <summary>
''' A separator junction.
''' </summary>
Public Class CJctSeparator
    Inherits CJctTypeData

End Class
