''' <summary>
''' The junction enums the solver also names as GlobalMod.X.
''' </summary>
Partial Public Module GlobalMod

    ' Junction types (numbers as in JUNCTION)
    Public Enum JunctionEnum
        jctTypeBranch = 1
        JctTypeTank = 2
        JctTypeFlowKnown = 3
        JctTypePressureKnown = 4
        JVALVE = 8
        JCONTROLVALVE = 9
        jctTypeControlValve = 9
        JCHECKVALVE = 10
        jctTypeCheckValve = 10
        JctTypeSpray = 16
        Pump = 17
        jctTypePump = 17
        JctTypeThreeWayValve = 18
        JRELIEFVALVE = 21
        JctTypeReliefValve = 21
    End Enum

    ' The pipes of a valve
    Public Enum ValveLegEnum
        upstreamPipe = 1
        downstreamPipe = 2
    End Enum

    ' Compressor kinds
    Public Enum PumpTypes
        COMPRESSOR = 0
        FAN = 10
        PERCENT_INCREASE = 11
    End Enum

    ' A junction's state as the solver sees it
    Public Enum jctstatusEnum
        jctstatusOpen = 0
        jctstatusClosed = 1
        jctstatusInadequate = 2
    End Enum

    ' Model status of a control valve: 2 held fully closed, 6 held fully open (0 controlling)
    Public Enum ModelingStatus
        FULLY_CLOSED = 2
        FULLY_OPEN = 6
    End Enum

    ' Why a control valve could not control (JControlValve.SolverFailureState, 0 none)
    Public Enum CVFailedCause
        CVFailedNone = 0
        CVFailedInletAddPressureNeeded = 1
        CVFailedOutletAddPressureNeeded = 2
        CVFailedInletBacklowPressureDrops = 3
        CVFailedInletBacklowAddPressureNeeded = 4
        CVFailedOutletBackflowPressureDrops = 5
        CVFailedOutletBackflowAddPressureNeeded = 6
        CVFailedSonicWhenFullyOpen = 7
    End Enum

End Module
