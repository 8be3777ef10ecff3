''' <summary>
''' A bend junction: ElbowType 0 to 2 take their K from the handbook, 3 and above the user value.
''' </summary>
Public Class CJctElbow
    Inherits CJctTypeData

    Public ElbowType As Integer

End Class
