''' <summary>
''' An orifice junction.
''' </summary>
Public Class CJctOrifice
    Inherits CJctTypeData

End Class
