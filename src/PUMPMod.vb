Option Strict Off
Option Explicit On

''' <summary>
''' Pump and compressor junction states for the solver.
''' </summary>
Public Module PUMPMod

    ''' <summary>
    ''' The control state of a pump or compressor junction (SolveMod.PumpCtrlStateEnum): 0 not a
    ''' pump, 1 not controlled, 2 off, 3 control set but not reached, 4 controlling its flow, 5
    ''' controlling a pressure it exceeded, 6 always controlling a pressure.
    ''' </summary>
    Public Function PumpCtrlState(ByVal JctIndex As Integer) As Integer
        If JctObj(JctIndex).JctType <> 17 Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateNotPump
        If JctObj(JctIndex).SpecialConditionSolver <> 0 Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateOff
        With JctObj(JctIndex).JPump
            If .IsControlDischargePressurePump Or .IsControlSuctionPressurePump Then
                If .ControlIfExceeded < 1 Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureAlways
                If .IsPumpControlling Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureExceeded
                Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureNotExceeded
            ElseIf .IsControlFlowPump Then
                If .ControlIfExceeded < 1 Or .IsPumpControlling Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateFlow
                Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureNotExceeded
            End If
        End With
        Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateNotControlled
    End Function

    ''' <summary>
    ''' False when a pump that works from curves has no configuration to take them from.
    ''' </summary>
    Public Function PumpCurveOK(ByVal JctIndex As Integer, ByRef Info As Object, ByVal ConfigIndex As Integer, ByVal ShowMessage As Boolean) As Boolean
        With JctObj(JctIndex).JPump
            Return .PumpType <> 0 OrElse .NumConfigs > 0
        End With
    End Function

End Module
