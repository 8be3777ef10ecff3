''' <summary>
''' String helpers shared by the whole program.
''' </summary>
Module CommonStrings

    ''' <summary>
    ''' Upper case that does not depend on the user's culture, so keywords read from files compare the
    ''' same everywhere.
    ''' </summary>
    Public Function ToUpperAFT(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' A number or other value as text, without surrounding spaces.
    ''' </summary>
    Public Function ToSTR(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        Return CStr(Value).Trim
    End Function

    ''' <summary>
    ''' Replaces every Find in Source by ReplaceWith; MatchCase False ignores case.
    ''' </summary>
    Public Function ReplaceStringWithString(ByVal Source As String, ByVal Find As String, ByVal ReplaceWith As String, ByVal MatchCase As Boolean) As String
        If Source Is Nothing OrElse Find = "" Then Return Source
        Return Strings.Replace(Source, Find, ReplaceWith, 1, -1, If(MatchCase, CompareMethod.Binary, CompareMethod.Text))
    End Function

End Module
