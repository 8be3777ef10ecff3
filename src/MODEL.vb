''' <summary>
''' How a check valve's or relief valve's cracking pressure is given.
''' </summary>
Public Class MODEL
    Public Enum CrackPressureTypeEnum
        Gage = 0
        Absolute = 1
    End Enum
End Class
