''' <summary>
''' Control valve kinds (JControlValve.ValveType).
''' </summary>
Public Class CControlValve

    Public Enum CtrlValveTypeEnum
        fullflow = 4
    End Enum

End Class
