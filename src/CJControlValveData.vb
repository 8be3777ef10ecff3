''' <summary>
''' Control valve kinds (JControlValve.ValveType).
''' </summary>
Public Class CJControlValveData

    Public Enum ValveTypeEnum
        Regulator = 0
    End Enum

End Class
