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

End Module
