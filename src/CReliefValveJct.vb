''' <summary>
''' Relief valve kinds (JReliefValve.ValveType).
''' </summary>
Public Class CReliefValveJct

    Public Enum RelValveTypeEnum
        SpringLoaded = 1
    End Enum

End Class
