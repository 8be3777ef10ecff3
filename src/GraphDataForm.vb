''' <summary>
''' The graph parameters window; its usage tells which kind of graph it makes.
''' </summary>
Public Class GraphDataForm
    Inherits Form

    Public Enum formusageEnum
        formusageGraphProfile = 0
        formusageGraphGradeline = 1
        formusageGraphSolutions = 2
        formusageGraphSystemCurve = 3
        formusagePumpSystemCurve = 4
        formusageGraphSlurrySystemCurve = 5
        formusageTransientWHPipeData = 6
        formusageTransientWHJctData = 7
        formusageTransientWHForceData = 8
        formusageTransientXTSData = 9
    End Enum

End Class
