''' <summary>
''' A check valve junction: closes against reverse flow, or below a closing velocity or pressure.
''' </summary>
Public Class CJctCheckValve
    Inherits CJctTypeData

    Public CloseVelocity As Double
    Public CloseVelocityUnits As String = ""
    Public CloseFlowrateSolver As Double
    Public DeltaPressureSolver As Double
    Public ValveInertiaModel As Integer
    Public SwingCheckValveClosedOnTorque As Boolean

    Public Enum checkvalveInertiaType
        NoInertia = 0
        SwingCheck = 1
    End Enum

End Class
