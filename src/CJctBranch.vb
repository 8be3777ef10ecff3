''' <summary>
''' A branch junction: where pipes meet, with an optional flow in or out (boundary flow).
''' </summary>
Public Class CJctBranch
    Inherits CJctTypeData

    Public IsThereBoundaryFlow As Boolean
    Public BoundaryFlow As Double
    Public BoundaryFlowUnits As String = ""
    Public BoundaryFlowType As Integer
    Public BoundaryFlowSolver As Double
    Public BoundaryTempEnthFlag As Integer
    Public SteadyFlow As Single
    Public TransientExists As Boolean

    Public BoundaryTemperature As Double
    Public BoundaryTemperatureUnits As String = ""

End Class
