''' <summary>
''' A screen junction: ScreenType 0 to 3 take their K from the handbook, 4 and above the user value.
''' </summary>
Public Class CJctScreen
    Inherits CJctTypeData

    Public ScreenType As Integer

End Class
