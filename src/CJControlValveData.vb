''' <summary>
''' Control valve kinds of the control valve data (ValveType), as cvcParams numbers them.
''' </summary>
Public Class CJControlValveData
    Public Enum ValveTypeEnum
        Regulator = 1
    End Enum
End Class
