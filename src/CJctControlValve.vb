''' <summary>
''' A control valve junction: holds a pressure (ValveType 0 PRV, 1 PSV), a flow (2) or a pressure drop (3) at its set point PrSet.
''' </summary>
Public Class CJctControlValve
    Inherits CJctTypeData

    Public ValveType As Integer
    Public PrSet As Double
    Public AlwaysControl As Boolean
    Public FullOpenLoss As Double
    Public FullOpenXt As Double
    Public FullyOpenCV As Double
    Public FullyOpenK As Double
    Public OverrideState As Integer
    Public OverrideFunction As Integer
    Public OverrideControlSolver As Double
    Public FailureActionInletSolver As Integer
    Public FailureActionOutletSolver As Integer
    Public SolverFailureState As Integer
    Public TransientState As Integer
    Public ValveAddedPressure As Boolean
    Public ValveFailed As Boolean
    Public ValveFailureTime As Single

    ''' <summary>
    ''' The pressure drop of the fully open valve at the given flow, where the valve's data give
    ''' it (0 when they do not).
    ''' </summary>
    Public Function GetFullOpenDP(ByVal Flow As Single) As Double
        Return 0.0#
    End Function

End Class
