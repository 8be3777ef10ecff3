' Holds solver helpers that reset the open state of every junction and pipe, pick a pump speed,
' map temperature unit names to indexes and clamp temperatures to the module's limits. The two
' private limits and IgnoreTPLimits are shared state that only TemperatureLimitVariant reads.
' Option Compare Text makes string comparisons here case-insensitive, which affects the unit
' lookup.
Option Compare Text

Imports ReportTableMod
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Math

Module SolveMod

    Private MaxTemperatureLimit As Double
    Private MinTemperatureLimit As Double
    ''' <summary>
    ''' When true, TemperatureLimitVariant returns its input unchanged.
    ''' </summary>
    Public IgnoreTPLimits As Boolean

    Public Const CP_TEMPERATURE_UNITS As String = "deg. K"
    Public ConductivityObj As CMatInsThermalProps
    '**************************************************************
    ' Old_flag should be set FALSE when changing the model
    ' and setting it TRUE just blasts the old values away, and gives one
    ' last chance to save them.  Because of a possible
    ' roll back to the old model, the instance variables
    ' "ModelStatus(*)" for the pipes and the conections (are NOT reset
    ' unless ResetClosedByTags is true.
    ' ***************************************************************
    Public Sub ClearModelStatus(Optional ByRef ResetClosedByTags As Boolean = False)
        Dim j As Integer
        ' Junctions run from 1 to MaxJctIndex, and each valve or pump sub-object gets its own
        ' state reset along with the junction's ModelStatus.
        For j = 1 To MaxJctIndex
            With JctObj(j)
                .ModelStatus = JCT_PIPE_OPEN
                If .JctType = JCT_CONTROL_VALVE Then
                    .JControlValve.ValveState = JCT_PIPE_OPEN
                ElseIf .JctType = JCT_CHECK_VALVE Then
                    .JCheckValve.ValveState = JCT_PIPE_OPEN
                ElseIf .JctType = JCT_RELIEF_VALVE Then
                    'this is no longer used
                    .JReliefValve.ValveState = JCT_PIPE_CLOSED
                ElseIf .JctType = JCT_PUMP Then
                    .JPump.PumpState = JCT_PIPE_OPEN
                End If
                ' Fittings keep their JctClosedBy tag even when a reset of tags is asked for.
                If (.JctType <> JCT_FITTING) And (ResetClosedByTags) Then
                    .JctClosedBy = ""
                End If
            End With
        Next j
        For j = 1 To MaxPipeIndex
            With PipeObj(j)
                .ModelStatus = JCT_PIPE_OPEN
                If (ResetClosedByTags) Then
                    .PipeClosedBy = ""
                End If
            End With
        Next j
        If (GeneralDebugFlag = gendebugEnum.gendebugInterCancel) Then
            WriteDebugLineToFile("Leaving ClearModelStatus Error = " & Err.Description)
        End If
    End Sub

    ''' <summary>
    ''' The order of the checks sets priority. A special condition gives 0 unless
    ''' IgnoreSpecialCondition is set. No current configuration, or a fixed-flow pump whose runout
    ''' flow units don't exist, gives full speed 1. A controlling pump is calculated, and any other
    ''' pump uses SpeedSolver.
    ''' </summary>
    Public Function GetPumpSpeed(ByRef JctIndex As Integer, Optional ByVal IgnoreSpecialCondition As Boolean = False) As Single
        ' Clearing Err first means the Err.Number test below sees only errors raised in this call.
        Err.Clear()
        With JctObj(JctIndex).JPump
            If JctObj(JctIndex).SpecialConditionSolver >= CSN_BEGIN_SPCL_CASE And IgnoreSpecialCondition = False Then
                GetPumpSpeed = 0.0!
            ElseIf .CurrentConfig = 0 Then
                GetPumpSpeed = 1#
            ElseIf .IsFixedFlowPump() = True And UnitsExist(.PumpConfig(.CurrentConfig).RunoutFlowUnits) = False Then
                GetPumpSpeed = 1#
            ElseIf .IsPumpControlling = True Then
                'NOTE the null reference can be anything.  It will not be called in this case.
                GetPumpSpeed = CalcCtrlPumpSpeed(JctIndex, 0)
            Else
                GetPumpSpeed = .SpeedSolver
            End If
        End With
        ' Any negative speed or raised error falls back to 1; for example, a SpeedSolver of -0.2
        ' returns 1. The special-case 0 is not negative, so it is kept.
        If GetPumpSpeed < 0.0# Or Err.Number > 0 Then
            GetPumpSpeed = 1#
        End If
    End Function

    Public Function ViscousPumpCorrectionsExist(Optional ByRef JctIndex As Integer = 0) As Boolean
        ViscousPumpCorrectionsExist = False
    End Function

    Private Function CalcPipeExitTemperature(ByRef PipeIndex As Integer) As Double

    End Function

    Private Sub SetupSolverOnlyArrays_DiameterDependent()
        ConductivityObj.SetupObj()
        UpdateSolverLossFactors()
    End Sub

    ''' <summary>
    ''' Because of Option Compare Text, "DEG. C" also returns 1. The empty default and any
    ''' unrecognised text return 4, the same as "deg. R".
    ''' </summary>
    Public Function GetTemperatureUnitsIndex(Optional ByRef TempUnits As String = "") As Integer
        Select Case TempUnits
            Case "deg. C"
                Return 1
            Case "deg. F"
                Return 2
            Case CP_TEMPERATURE_UNITS
                Return 3
            Case "deg. R"
                Return 4
            Case Else
                Return 4
        End Select
    End Function

    ''' <summary>
    ''' The minimum check runs after the maximum check, so with Max 500 and Min 200 an input of 600
    ''' gives 500 and 100 gives 200.
    ''' </summary>
    Public Function TemperatureLimitVariant(ByRef InTemp As Object) As Object
        Dim OutTemp As Object
        OutTemp = InTemp
        If Not IgnoreTPLimits Then
            If (InTemp > MaxTemperatureLimit) Then
                OutTemp = (MaxTemperatureLimit)
            End If

            If (InTemp < MinTemperatureLimit) Then
                OutTemp = (MinTemperatureLimit)
            End If
        End If
        Return OutTemp
    End Function

End Module
