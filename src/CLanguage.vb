''' <summary>
''' The language of output texts: 0 English, above 0 a translation.
''' </summary>
Public Class CLanguage
    Public OutputLanguage As Integer
End Class
