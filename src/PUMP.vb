''' <summary>
''' Settings enums of compressors and fans.
''' </summary>
Public Module PUMP

    Public Enum SlurryDerateEnum
        None = 0
        FourthOrderPolynomial = 1
    End Enum

    ' What a controlled compressor does when its control cannot be met (JPump.ControlIfExceeded)
    Public Enum WhenControlExceededEnum
        MaintainSpeed = 0
        TurnOffLine = 1
    End Enum

End Module
