''' <summary>
''' Control valve kinds (ValveType of a control valve junction), as cvcParams numbers them.
''' </summary>
Public Class CControlValve
    Public Enum CtrlValveTypeEnum
        fullflow = 3
    End Enum
End Class
