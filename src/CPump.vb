''' <summary>
''' Compressor kinds (JPump.PumpType).
''' </summary>
Public Class CPump

    Public Enum pumpTypeEnum
        Curve = 0
        FlowHead = 1
    End Enum

End Class
