''' <summary>
''' Relief valve kinds (ValveType of a relief valve junction): 1 in line between two pipes.
''' </summary>
Public Class CReliefValveJct
    Public Enum RelValveTypeEnum
        SpringLoaded = 1
    End Enum
End Class
