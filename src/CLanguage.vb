''' <summary>
''' The language of output texts: 0 English, above 0 a translation. Texts are given in English
''' with the placeholders xxxx, yyyy, zzzz and aaaa for their parameters.
''' </summary>
Public Class CLanguage
    Public OutputLanguage As Integer

    ''' <summary>
    ''' The text of a language group in the output language with its parameters put in place of
    ''' xxxx, yyyy, zzzz and aaaa. No translations are installed, so every language gives English.
    ''' </summary>
    Public Function GetLangString(ByVal Group As LangGroupEnum, ByVal EnglishText As String, Optional ByVal Param1 As String = "",
                                  Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional ByVal Param4 As String = "") As String
        Dim s As String = If(EnglishText, "")
        s = s.Replace("xxxx", If(Param1, ""))
        s = s.Replace("yyyy", If(Param2, ""))
        s = s.Replace("zzzz", If(Param3, ""))
        s = s.Replace("aaaa", If(Param4, ""))
        Return s
    End Function
End Class
