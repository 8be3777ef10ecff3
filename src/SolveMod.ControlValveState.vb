' Checks whether a control valve junction (junction type 9) can still hold its setting, using the
' pipe output values around it, and reports why it cannot. It reads the flow and stagnation
' pressures of the two pipes joined at the valve and the state of the solver leg on the valve
' side. It then runs a chain of tests in a fixed order, and the first test that matches sets a
' failure flag, a GlobalMod.CVFailedCause and a pressure deficit. The pipe, junction and
' solver-leg arrays are shared module state that this code reads. The junction's ModelStatus is
' changed only while the choked-flow test runs.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Partial Module SolveMod
    ''' <summary>
    ''' Returns True only when a failure case is found. ValveFailedFlag is reset to 0 inside each
    ''' valve-kind branch, and the code sets it to 1 with every inlet cause and to 2 with every
    ''' outlet cause.
    ''' </summary>
    Function ControlValveStateChange(ByRef JctIndex As Integer, ByRef ValveFailedFlag As Integer, ByRef SolverFailureState As GlobalMod.CVFailedCause, Optional ByRef PressureDeficit As Single = 0) As Boolean
        Dim UpstreamStag, FlowToUse As Double
        Dim DeficitDP As Double
        ControlValveStateChange = False

        ' Zeroed first so that a caller sees a nonzero deficit only when a failure case sets one.
        PressureDeficit = 0
        ' Check to see if valve can open based on pressure drop across valve
        ' also if valve is being forced open see if there is total backflow coming into it
        ' and reset flag 
        Dim LastJctIndex As Integer
        Dim MainLegIndex As Integer
        Dim PrvLegIndex As Integer

        ' Other junction types return False and leave ValveFailedFlag and SolverFailureState as
        ' the caller passed them.
        If JctObj(JctIndex).JctType = 9 Then
            With JctObj(JctIndex)
                ' The entry with a positive signed value becomes the main leg, and the other entry
                ' becomes the leg used for the flow and leg-type tests. If neither entry is
                ' positive, both indices stay 0.
                If .LegsAtJctSigned(1) > 0 Then
                    MainLegIndex = .LegsAtJct(1)
                    PrvLegIndex = .LegsAtJct(2)
                ElseIf .LegsAtJctSigned(2) > 0 Then
                    MainLegIndex = .LegsAtJct(2)
                    PrvLegIndex = .LegsAtJct(1)
                End If
            End With
            With JctObj(JctIndex)
                Dim PipeRowIndex1 As Integer = .PipeIndex(1)
                Dim PipeRowIndex2 As Integer = .PipeIndex(2)
                ' Endpoint indices select the end of each pipe that touches this junction.
                Dim EndpointIndex1 As Integer = FindPipeEndpoint(PipeRowIndex1, JctIndex)
                Dim EndpointIndex2 As Integer = FindPipeEndpoint(PipeRowIndex2, JctIndex)
                ' the flow at the valve -inlet and pipe1 should be the same
                FlowToUse = PipeObj(PipeRowIndex1).OutputFlowPipe
                ' This is the stagnation pressure drop across the valve, taken at the pipe ends
                ' that meet the junction.
                UpstreamStag = PipeObj(PipeRowIndex1).OutputPressureStag(EndpointIndex1) - PipeObj(PipeRowIndex2).OutputPressureStag(EndpointIndex2)
                ' Despite its name, GetFullOpenDP returns the drop the valve needs when fully open
                ' at this flow. DeficitDP is that drop minus the available drop, so a full-open
                ' drop of 5 and an available drop of 3 give 2. That value is reported as
                ' PressureDeficit by every failure case.
                Dim KFullOpen As Double = .JControlValve.GetFullOpenDP(FlowToUse)
                ' compare to DP full open calc
                DeficitDP = KFullOpen - UpstreamStag

                If JctIsPRV(JctIndex) = True Then
                    LastJctIndex = SolverLegObj(PrvLegIndex).LastJctIndex
                    ValveFailedFlag = 0
                    ' Unlike UpstreamStag, these pressures always use endpoint 2 of pipe 1 and
                    ' endpoint 1 of pipe 2, whatever FindPipeEndpoint returned.
                    Dim Inlet_PresurePSVRef As Single = GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(1)).OutputPressureStag(2)
                    Dim Outlet_PresurePSVRef As Single = GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(2)).OutputPressureStag(1)
                    Dim PSVRefdP As Single = Inlet_PresurePSVRef - Outlet_PresurePSVRef
                    ' NOW CHECK Various cases ************
                    If SolverLegObj(PrvLegIndex).FlowLeg < 0.0# And SolverLegObj(PrvLegIndex).LegType < 8 Then
                        ' Reverse flow in the leg is tested before anything else, and leg types of
                        ' 8 and above skip both this test and the reversed-pressure test. The sign
                        ' of the reference drop then chooses between the two outlet-backflow
                        ' causes.
                        ValveFailedFlag = 2
                        ControlValveStateChange = True
                        If PSVRefdP < 0 Then
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedOutletBackflowPressureDrops
                        Else
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedOutletBackflowAddPressureNeeded
                        End If
                        PressureDeficit = DeficitDP
                    ElseIf PSVRefdP < 0 And SolverLegObj(PrvLegIndex).LegType < 8 Then
                        ' Reached with forward flow but an outlet pressure above the inlet
                        ' pressure.
                        ValveFailedFlag = 1
                        ControlValveStateChange = True
                        SolverFailureState = GlobalMod.CVFailedCause.CVFailedInletAddPressureNeeded
                        PressureDeficit = DeficitDP
                    ElseIf .JControlValve.LossType >= 0 Or .JControlValve.LossType = -2 Then
                        ' Only loss types of 0 or more, or -2, reach the K comparison. A current K
                        ' below the fully open K while ValveState is 0 counts as a failure.
                        Dim KValue As Single = GetCtrlVlvKValue(JctIndex)
                        If KValue < .JControlValve.FullyOpenK(JctIndex, FlowToUse) And .JControlValve.ValveState = 0 Then
                            ValveFailedFlag = 1
                            ControlValveStateChange = True
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedInletAddPressureNeeded
                            PressureDeficit = DeficitDP
                        End If
                    End If
                ElseIf JctIsPSV(JctIndex) = True Then
                    LastJctIndex = SolverLegObj(PrvLegIndex).LastJctIndex
                    ValveFailedFlag = 0
                    Dim Inlet_PresurePSVRef As Single = GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(1)).OutputPressureStag(2)
                    Dim Outlet_PresurePSVRef As Single = GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(2)).OutputPressureStag(1)
                    Dim PSVRefdP As Single = Inlet_PresurePSVRef - Outlet_PresurePSVRef
                    ' NOW CHECK Various cases ************
                    If SolverLegObj(PrvLegIndex).FlowLeg < 0.0# And SolverLegObj(PrvLegIndex).LegType < 8 Then
                        ' The PSV branch mirrors the PRV branch with the flags swapped: backflow
                        ' gives flag 1 with an inlet cause, while a reversed drop or the K test
                        ' gives flag 2 with an outlet cause.
                        ValveFailedFlag = 1
                        ControlValveStateChange = True
                        If PSVRefdP < 0 Then
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedInletBacklowPressureDrops
                        Else
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedInletBacklowAddPressureNeeded
                        End If
                        PressureDeficit = DeficitDP
                    ElseIf PSVRefdP < 0 And SolverLegObj(PrvLegIndex).LegType < 8 Then
                        ValveFailedFlag = 2
                        ControlValveStateChange = True
                        SolverFailureState = GlobalMod.CVFailedCause.CVFailedOutletAddPressureNeeded
                        PressureDeficit = DeficitDP
                    ElseIf .JControlValve.LossType >= 0 Or .JControlValve.LossType = -2 Then
                        Dim KValue As Single = GetCtrlVlvKValue(JctIndex)
                        If KValue < .JControlValve.FullyOpenK(JctIndex, FlowToUse) And .JControlValve.ValveState = 0 Then
                            ValveFailedFlag = 2
                            ControlValveStateChange = True
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedOutletAddPressureNeeded
                            PressureDeficit = DeficitDP
                        End If
                    End If
                ElseIf JctIsFCV(JctIndex) = True Then
                    LastJctIndex = SolverLegObj(PrvLegIndex).LastJctIndex
                    ValveFailedFlag = 0
                    Dim Inlet_PresurePSVRef As Single = GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(1)).OutputPressureStag(2)
                    Dim Outlet_PresurePSVRef As Single = GlobalMod.PipeObj(GlobalMod.JctObj(JctIndex).PipeIndex(2)).OutputPressureStag(1)
                    Dim PSVRefdP As Single = Inlet_PresurePSVRef - Outlet_PresurePSVRef
                    ' Flow-control valves have no backflow test, and both of their remaining cases
                    ' set flag 1.
                    If PSVRefdP < 0 And SolverLegObj(PrvLegIndex).LegType < 8 Then
                        ValveFailedFlag = 1
                        ControlValveStateChange = True
                        SolverFailureState = GlobalMod.CVFailedCause.CVFailedInletAddPressureNeeded
                        PressureDeficit = DeficitDP
                    ElseIf .JControlValve.LossType >= 0 Or .JControlValve.LossType = -2 Then
                        Dim KValue As Single = GetCtrlVlvKValue(JctIndex)
                        If KValue < .JControlValve.FullyOpenK(JctIndex, FlowToUse) And .JControlValve.ValveState = 0 Then
                            ValveFailedFlag = 1
                            ControlValveStateChange = True
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedInletAddPressureNeeded
                            PressureDeficit = DeficitDP
                        End If
                    End If
                End If

                ' The choked test runs only when no earlier case set a flag. For a type 9 junction
                ' that is none of the three valve kinds, this check depends on the flag value the
                ' caller passed in.
                If ValveFailedFlag = 0 Then
                    Dim EndpointIndex As Integer = FindPipeEndpoint(PipeRowIndex1, JctIndex)
                    With PipeObj(PipeRowIndex1)
                        Dim SavedModelStatus As Integer = GlobalMod.JctObj(JctIndex).ModelStatus
                        ' ModelStatus is forced to 6 only for the duration of the
                        ' IsFlowChokedAtJct call and is restored right after it. The gas
                        ' properties come from pipe 1 at the junction end, and the area comes from
                        ' CdASolver(False).
                        GlobalMod.JctObj(JctIndex).ModelStatus = 6
                        If SOLVMOD2.IsFlowChokedAtJct(JctIndex, PipeRowIndex1, FlowToUse, .OutputTemperatureStag(EndpointIndex), .OutputPressureStag(EndpointIndex), CSng(GlobalMod.JctObj(JctIndex).CdASolver(False)), .OutputGamma(EndpointIndex), .OutputZ(EndpointIndex), .OutputRg(EndpointIndex), .OutputMachNumber(EndpointIndex)) Then
                            ValveFailedFlag = 1
                            ControlValveStateChange = True
                            ' Choked flow at the valve is reported as flag 1 with the
                            ' sonic-when-fully-open cause.
                            SolverFailureState = GlobalMod.CVFailedCause.CVFailedSonicWhenFullyOpen
                            PressureDeficit = DeficitDP
                        End If
                        GlobalMod.JctObj(JctIndex).ModelStatus = SavedModelStatus
                    End With
                End If
            End With
        End If
    End Function

    Private Sub UpdateTankNonRefPressure(Optional ByRef LocalJctIndex As Integer = 0)


    End Sub

End Module
