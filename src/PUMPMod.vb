''' <summary>
''' Compressor and fan helpers of the solver.
''' </summary>
Public Module PUMPMod

    ''' <summary>
    ''' The control state of junction JctIndex (CJctPump.PumpCtrlStateEnum): 0 not a running
    ''' compressor, 1 on its curve, 4 controlling its flow, 5 controlling its discharge pressure,
    ''' 6 its suction pressure (controlling only while IsPumpControlling).
    ''' </summary>
    Public Function PumpCtrlState(ByVal JctIndex As Integer) As Integer
        With JctObj(JctIndex)
            If .JctType <> 17 Then Return 0
            If .SpecialConditionSolver <> 0 Then Return 0
            With .JPump
                If Not .IsPumpControlling Then Return 1
                If .IsControlFlowPump Then Return 4
                If .IsControlDischargePressurePump Then Return 5
                If .IsControlSuctionPressurePump Then Return 6
                Return 1
            End With
        End With
    End Function

    ''' <summary>
    ''' Whether the head curve of the current configuration of compressor JctIndex closes off the
    ''' first quadrant: positive head at zero flow, falling to zero at a positive flow.
    ''' </summary>
    Public Function PumpCurveOK(ByVal JctIndex As Integer, ByRef Unused As Object, ByVal Config As Integer, ByVal ShowMessage As Boolean) As Boolean
        With JctObj(JctIndex).JPump
            If .PumpType <> 0 Then Return True
            If Config < 1 Then Config = .CurrentConfig
            If Config < 1 Or Config > .NumConfigs Then Return True
            With .PumpConfig(Config)
                If .CurveFitType = PumpCurveTypeEnum.RawData Then Return True
                Dim c() As Double = .CurveFitConstant
                If c(0) <= 0.0# Then Return False
                ' Step out in flow until the head falls to zero, on a scale set by the constants.
                Dim Scale As Double = 0.0#, i As Integer
                For i = 1 To 4
                    If c(i) < 0.0# Then Scale = Math.Max(Scale, (c(0) / -c(i)) ^ (1.0# / i))
                Next i
                If Scale = 0.0# Then Return False
                Dim Q As Double, H As Double, k As Integer
                For k = 1 To 1000
                    Q = Scale * k / 100.0#
                    H = 0.0#
                    For i = 4 To 0 Step -1
                        H = H * Q + c(i)
                    Next i
                    If H <= 0.0# Then Return True
                Next k
                Return False
            End With
        End With
    End Function

End Module
