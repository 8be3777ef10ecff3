''' <summary>
''' The model's settings objects and the user's preferences.
''' </summary>
Public Module COMPDATA

    Public Class CWorkspacePref
        Public ColorArray(100) As Integer
        Public ColorKey As Integer
        Public ClosedPipeSymbol As String = "(C)"
        Public ClosedJctSymbol As String = "(C)"
    End Class

    Public Class CGeneralPref
        Public ShowTipAtStartup As Integer
        Public NumFlashes As Integer
        Public ExtrapolateData As Integer
    End Class

    Public WorkspacePref As CWorkspacePref
    Public GeneralPref As CGeneralPref
    Public NumberOfComponentTypes() As Integer

    ''' <summary>
    ''' Preferences as a new installation has them, before the INI file is read.
    ''' </summary>
    Public Sub LoadModuleStartDefaults()
        WorkspacePref = New CWorkspacePref
        GeneralPref = New CGeneralPref
    End Sub

    Public Sub Initialize()
        WorkspacePref.ColorKey = 50
        ReDim NumberOfComponentTypes(29)
    End Sub

End Module
