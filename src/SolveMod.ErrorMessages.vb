' Turns solver error codes into user-facing message text, and provides private helpers used during
' solving. GetErrorMessage treats positive codes as runtime error numbers, returns nothing for a
' cancel, and maps negative codes to fixed messages. SetPipeSpecificJctKValues copies a junction's
' per-pipe loss coefficients into pipe-indexed arrays, picking the pairing from the pipe's
' direction sign. SetFlowPathLegs walks outward from a junction through two-leg junctions and
' selects each leg it passes. SetFlowsExist reports whether any solver leg has a summed or set
' type.
Option Compare Text
Option Explicit On

Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod

    'Variables in Main Module for Solving System

    Public Function GetErrorMessage(ByRef LocalSolverError As SolverErrorEnum) As String

        ' Starts empty, so any code that matches no branch, such as zero when zero is not
        ' CANCEL_SOLVER, returns an empty string.
        Dim message As String = ""

        ' Positive values are runtime error numbers, so ErrorToString supplies the message.
        ' Solver-specific codes are kept negative so they never collide with these.
        If LocalSolverError > 0 Then
            'System error
            message = ErrorToString(LocalSolverError)
        ElseIf LocalSolverError = SolverErrorEnum.CANCEL_SOLVER Then
            'Do nothing here
            Return message
        ElseIf LocalSolverError < 0 Then
            'Solver error
            Select Case LocalSolverError
                ' Each negative enum value maps to one fixed sentence. A new SolverErrorEnum
                ' member needs its own Case here, or it falls through to the Case Else branch and
                ' gets "Unknown error."
                Case SolverErrorEnum.FLOWRATE_CONVERGENCE_ERROR
                    message = "Flow rate did not converge. Check Help for suggestions."
                Case SolverErrorEnum.PRESSURE_CONVERGENCE_ERROR
                    message = "Pressure did not converge. Check Help for suggestions."
                Case SolverErrorEnum.TEMPERATURE_CONVERGENCE_ERROR
                    message = "Temperature did not converge. Check Help for suggestions."
                Case SolverErrorEnum.TEMPERATURE_FROM_ENTHALPY_ERROR
                    message = "Problem occurred calculating Temperature From Enthalpy."
                Case SolverErrorEnum.HEAT_EXCHANGER_ERROR
                    message = "Problem occurred calculating heat exchanger conditions."
                Case SolverErrorEnum.PIPE_fluidVariablePropertiesHeatTransfer_ERROR
                    message = "Problem occurred calculating heat transfer in a pipe."
                Case SolverErrorEnum.PIPE_HEAT_FLUX_ERROR
                    message = "Problem occurred calculating heat flux in a pipe."
                Case SolverErrorEnum.REDLICHKWONG_ERROR
                    message = "Problem calculating compressibility using Redlich Kwong."
                Case SolverErrorEnum.MACH_NUMBER_ITERATION_ERROR
                    message = "Problem iterating on Mach number."
                Case SolverErrorEnum.GENERALIZED_ENTHALPY_ERROR
                    message = "Problem calculating enthalpy with Generalized method."
                Case SolverErrorEnum.LOG_MEAN_TEMP_PROBLEM
                    message = "Problem resolving log mean temperature for a pipe."
                Case SolverErrorEnum.ENTHALPY_INTERPOLATION
                    message = "Problem occurred calculating temperature from enthalpy and pressure."
                Case SolverErrorEnum.MIXTURE_ENTHALPY_CONVERGENCE_ERROR
                    message = "Problem calculating enthalpy at a junction with dynamic mixing."
                Case SolverErrorEnum.RELIEF_VALVE_ITERATION_ERROR
                    message = "Relief valve convergence problem."
                Case SolverErrorEnum.VOL_FLOW_PUMP_ERROR
                    message = "Error calculating flow in pipe with volumetric flow compressor/fan."
                Case SolverErrorEnum.VOL_FLOW_CONTROL_VALVE_ERROR
                    message = "Error calculating flow in pipe with volumetric flow control valve."
                Case SolverErrorEnum.MATRIX_ERROR
                    ' The text names a matrix method through GaussElimMod.GetMatrixMethodText(1),
                    ' so the suggestion follows whatever name that function returns for index 1.
                    message = "An error occurred during matrix inversion. Try a different matrix method in Solution Control, such as " + GaussElimMod.GetMatrixMethodText(1) + "."
                Case SolverErrorEnum.CAVITATION_ERROR
                    message = "Cavitation exists in steady flow results. Transient calculation cannot be performed."
                Case SolverErrorEnum.REF_TEMPERATURE_ERROR
                    message = "Problem calculating reference temperature for fluid."
                Case SolverErrorEnum.ENTHALPY_TABLE_LOOKUP_ERROR
                    message = "Problem calculating enthalpy with Table Lookup method."
                Case SolverErrorEnum.COMPRESSIBILITY_FACTOR_ERROR
                    message = "Problem calculating compressibility factor."
                Case SolverErrorEnum.ADIABATIC_METHOD_ERROR
                    message = "Problem iterating for Mach Number in adiabatic solution."
                Case SolverErrorEnum.ISOTHERMAL_METHOD_ERROR
                    message = "Problem iterating for Mach Number in isothermal solution."
                Case SolverErrorEnum.INCONSISTENT_TRANSIENT_ERROR
                    message = "Steady state and initial transient input is inconsistent."
                Case SolverErrorEnum.PIPE_COSTS_NOT_ALL_DEFINED
                    message = "Some pipe costs have not been specified."
                Case SolverErrorEnum.JCT_COSTS_NOT_ALL_DEFINED
                    message = "Some junction costs have not been specified."
                Case SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    message = "There were errors in the model setup for optimization."
                Case SolverErrorEnum.OPTIMIZATION_SETUP_SIZE
                    message = "Model size larger than recommended size."
                Case SolverErrorEnum.UNARCHIVE_ERROR
                    message = "Error unarchiving data."
                Case SolverErrorEnum.PIPE_MATERIAL_NOT_IN_DB
                    message = "Pipe material not found in database."
                Case SolverErrorEnum.TANK_LIQUIDLEVEL_ERROR
                    message = "Tank with unknown initial liquid level had a liquid level below the pipe elevations, and the level could not be calculated."
                Case SolverErrorEnum.TANK_SURFACEPRESSURE_ERROR
                    message = "Tank with unknown initial surface pressure had a negative absolute pressure at the Tank."
                Case SolverErrorEnum.MULTIFLUID_ERROR
                    message = "Fluid groups not setup properly for multifluid heat transfer."
                Case SolverErrorEnum.GSC_SETUP_ERROR
                    message = "Error setting up Goal Seek and Control."
                Case SolverErrorEnum.FORCE_SET_ERROR
                    message = "Force Set definition errors."
                Case SolverErrorEnum.STMCALC_ERROR
                    message = "Error occurred obtaining ASME Steam properties."
                Case SolverErrorEnum.FLUID_PROPERTY_ERROR
                    message = "Custom fluid created by user does not have gas thermal conductivity data which is required for pipe heat transfer calculations."
                Case SolverErrorEnum.TRANSIENT_ITERATION_ERROR
                    message = "Could not converge on finite tank level change during transient."
                Case SolverErrorEnum.BAYER_DLL_ERROR
                    message = "Error accessing Bayer Liquor Properties DLL"
                Case SolverErrorEnum.DETERMINE_LEG_ERROR
                    message = "Error setting up flow path legs."
                Case SolverErrorEnum.OUT_FILE_PERMISSIONS_ERROR
                    message = "Could not write to the .out file. Verify you have write permissions to the folder where the model file is located."
                Case SolverErrorEnum.NO_REF_PRESSURE_ERROR
                    message = "There are areas in the model that do not have a reference pressure."
                Case SolverErrorEnum.SOLUTION_CONTROL_ERROR
                    message = "Error with Solution Control parameters."
                Case SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                    message = "Could not converge on friction factor."
                Case SolverErrorEnum.VACUUM_VALVE_TEMPERATURE_ERROR
                    message = "Vacuum Breaker valve does not have temperature data."
                Case SolverErrorEnum.PUMP_FOUR_QUAD_ITERATION_ERROR
                    message = "Four quadrant pump convergence problem."
                Case SolverErrorEnum.PUMP_INERTIA_ERROR
                    message = "Pump inertia convergence problem."
                Case SolverErrorEnum.ACCUMULATOR_ITERATION_ERROR
                    message = "Accumulator volume convergence problem."
                Case SolverErrorEnum.PUMP_SPEED_ITERATION_ERROR
                    message = "Pump speed and head curve convergence problem."
                Case SolverErrorEnum.INTERIOR_FLOW_ERROR
                    message = "Interior flow balance error."
                Case SolverErrorEnum.PIPE_SECTION_ERROR
                    message = "A pipe had zero pipe sections."
                Case SolverErrorEnum.LOCAL_LOSS_ROOT_ERROR
                    message = "Root solution error for local loss."
                Case SolverErrorEnum.VACUUM_VALVE_ITERATION_ERROR
                    message = "Vacuum Breaker valve convergence problem."
                Case SolverErrorEnum.VALVE_ITERATION_ERROR
                    message = "Valve convergence problem."
                Case SolverErrorEnum.TRANSIENT_INPUT_ERROR
                    message = "Error in transient input data."
                Case SolverErrorEnum.NO_STEADY_SOLUTION_ERROR
                    ' This case has the longest text and is built from two strings joined with &.
                    ' The second part starts with a space so the sentences stay separated.
                    Dim message2 As String
                    message = "One or more pipes did not have a valid steady-state solution. Run the model as Steady-State Only and check for pipes with 'No Solution'."
                    message2 = " A likely cause of this problem are pipes that are isolated during steady-state calculations due to junction Special Condition application at both ends."
                    message = message & message2
                Case SolverErrorEnum.IMPROPER_PARTIAL_PIPE
                    message = "Improper use of partially full pipe feature."
                Case SolverErrorEnum.WEIR_ITERATION_ERROR
                    message = "Weir liquid level convergence problem."
                Case SolverErrorEnum.DUPLICATE_REF_PRESSURES
                    message = "Duplicate reference pressures exist in the system."
                Case SolverErrorEnum.PROTECTION_ERROR
                    message = "Error occurred checking copy protection."
                Case SolverErrorEnum.CONTINUOUS_ERROR
                    message = "Error running the continuous optimization problem."
                Case SolverErrorEnum.CONTINUOUS_ERROR_WK
                    message = "Error running the continuous optimization problem in WK dimension. Contact Examplesoft for assistance."
                Case SolverErrorEnum.CONTINUOUS_ERROR_BOUND
                    message = "Error running the continuous optimization problem in upper and lower bounds. Contact Examplesoft for assistance."
                ' Two distinct codes share one message, so the user cannot tell them apart from
                ' the text alone.
                Case SolverErrorEnum.CONTINUOUS_ERROR_NCOLA1, SolverErrorEnum.CONTINUOUS_ERROR_NCOLA2
                    message = "Error running the continuous optimization problem in constraint gradient matrix size. Contact Examplesoft for assistance."
                Case SolverErrorEnum.CONTINUOUS_INFEASIBLE_ERROR
                    message = "No feasible design found for the continuous optimization problem."
                Case SolverErrorEnum.DISCRETE_ERROR
                    message = "Error running the discrete optimization problem."
                Case SolverErrorEnum.DISCRETE_ERROR_WK
                    message = "Error running the discrete optimization problem in WK dimension. Contact Examplesoft for assistance."
                Case SolverErrorEnum.DISCRETE_ERROR_BOUND
                    message = "Error running the discrete optimization problem in upper and lower bounds. Contact Examplesoft for assistance."
                Case SolverErrorEnum.DISCRETE_ERROR_NCOLA1, SolverErrorEnum.DISCRETE_ERROR_NCOLA2
                    message = "Error running the discrete optimization problem in constraint gradient matrix size. Contact Examplesoft for assistance."
                Case SolverErrorEnum.DISCRETE_INFEASIBLE_ERROR
                    message = "No feasible design found for the discrete optimization problem."
                Case SolverErrorEnum.GENERAL_ERROR
                    message = "General Error."
                Case SolverErrorEnum.IGNORE_LOCAL_ITERATION_ERROR
                    message = "Local iteration problem ignored.."
                ' Unmatched negative codes still return a message, and they also call WriteLog so
                ' that the unexpected value leaves a trace.
                Case Else
                    message = "Unknown error."
                    WriteLog()
            End Select
        End If

        ' The cancel branch has already returned an empty string. Every other path reaches here
        ' with whatever message was set.
        Return message

    End Function

    Private Sub SetCH_CQ(ByRef jct As Integer, ByRef CH As Single, ByRef CQ As Single)

    End Sub

    ' set K values in junction structure if FromNode or ToNode legs, or if junction has inlet or exit pipes (either or both) 
    Private Sub SetPipeSpecificJctKValues(ByVal JctIndex As Integer)
        ' j walks the junction's pipe slots from 1 to NumberOfPipes, and pindex is the global pipe
        ' index used to address the KLJ arrays.
        Dim j As Integer, pindex As Integer
        ' With errors resumed, a failing lookup or assignment for one pipe is skipped and the loop
        ' goes on, so that pipe's KLJ entries keep their earlier values.
        On Error Resume Next
        With JctObj(JctIndex)
            ' Only these junction types carry per-pipe K_In/K_Out values. Any other type falls out
            ' of the Select and leaves the KLJ arrays untouched.
            Select Case .JctType
                Case JunctionTypeEnum.JUNCTION_TYPE_SPECIFIC_JUNCTION, JunctionTypeEnum.JUNCTION_TYPE_FAN, JunctionTypeEnum.JUNCTION_TYPE_TANK, JunctionTypeEnum.JUNCTION_TYPE_HORSESHOE, JunctionTypeEnum.JUNCTION_TYPE_FLARE_STACK
                    For j = 1 To .NumberOfPipes
                        pindex = JctObj(JctIndex).PipeIndex(j)
                        ' The sign on PipeIndexSigned gives the pipe's orientation at this
                        ' junction. It decides whether the coefficients go to the Down arrays or
                        ' the Up arrays, and which of K_In and K_Out applies to positive flow.
                        If JctObj(JctIndex).PipeIndexSigned(j) > 0 Then
                            'This junction index1 is in from node of pipe
                            KLJ_DownJctFlowPositive(pindex) = .SpecificJunctionType.K_Out(j)
                            ' In the positive-sign case, K_Out is used for positive flow and K_In
                            ' for negative flow, since reversing the flow reverses whether fluid
                            ' enters or leaves the junction.
                            KLJ_DownJctFlowNegative(pindex) = .SpecificJunctionType.K_In(j)
                        Else
                            'This junction index1 is in the down node of the pipe
                            KLJ_UpJctFlowPositive(pindex) = .SpecificJunctionType.K_In(j)
                            ' In the other case, the pairing is mirrored: K_In is used for
                            ' positive flow and K_Out for negative flow, written to the Up arrays.
                            KLJ_UpJctFlowNegative(pindex) = .SpecificJunctionType.K_Out(j)
                        End If
                    Next j
            End Select
        End With
    End Sub

    'This subroutine used to set all the flow path legs selected, on both Boundary->Boundary and SumFlow->SumFlow type legs.
    Private Sub SetFlowPathLegs(ByRef OrigLeg As Integer, ByRef AnchorJct As Integer, ByRef ObjectType As Integer)
        ' Being Static, the array persists between calls, but the ReDim below clears it on every
        ' call, so visit marks last for one walk only.
        Static SingleLegVisitArray() As Integer
        Dim PresentLegIndex As Integer, PresentJctIndex As Integer, OtherJctIndex As Integer, LegAtJctIndex As Integer

        'REDIM SingleLegVisitArray array to  # legs
        ReDim SingleLegVisitArray(NumSolverLegObjs)

        'Note that these passed variables never change here
        PresentLegIndex = OrigLeg
        ' OrigLeg is only used to pick the first leg to leave by. It is never marked visited or
        ' passed to SetLegSelected here, so only legs beyond AnchorJct get selected.
        PresentJctIndex = AnchorJct

        ' A zero anchor means there is no junction to start from.
        If PresentJctIndex = 0 Then Exit Sub
' Each pass through this label crosses one junction and moves to the junction at the far end of
' the next leg. For example, from anchor J1 (legs L1 = OrigLeg, L2), the first pass selects L2 and
' reaches J2 (legs L2, L3). The second pass selects L3 and reaches J3, and if J3 has three legs
' the walk ends there.
redo:
        'Going thru this junction, if it is connected by only 2 legs.
        If JctObj(PresentJctIndex).NumLegsAtJct = 2 Then
            ' With exactly two legs, the next leg is whichever of the pair is not the one just
            ' arrived on.
            LegAtJctIndex = JctObj(PresentJctIndex).LegsAtJct(1)
            ' If both slots hold the arriving leg, LegAtJctIndex ends up equal to it and the
            ' visited check below stops the walk once that leg has been marked.
            If LegAtJctIndex = PresentLegIndex Then LegAtJctIndex = JctObj(PresentJctIndex).LegsAtJct(2)

            'If singlelegvisitarray(Other leg)=-1 then already visited this leg, therefore have already been thru this code on this leg.
            If SingleLegVisitArray(LegAtJctIndex) = -1 Then Exit Sub

            'If legatjctindex=0 then at an interface leg with successive transient
            If LegAtJctIndex = 0 Then Exit Sub

            'If at a specified parameter junction, dont follow thru with setflowpathlegs
            If (JctObj(PresentJctIndex).JctType = JunctionTypeEnum.JUNCTION_TYPE_SPECIFIC_JUNCTION Or JctObj(PresentJctIndex).JctType = JunctionTypeEnum.JUNCTION_TYPE_TANK) And JctObj(PresentJctIndex).SystemCurveIsFixedFlow = False Then Exit Sub

            'Or if boundary flowrate at demand node and fix compressor flow, dont follow thru either.
            If JctObj(PresentJctIndex).JctType = 1 Then
                ' A type 1 junction stops the walk only when its boundary flow has units defined
                ' and a nonzero value. A zero boundary flow lets the walk continue through it.
                If UnitsExist(JctObj(PresentJctIndex).JBranch.BoundaryFlowUnits) <> 0 Then
                    ' A nonzero boundary flow here fixes flow at the junction, so the legs on
                    ' either side are not treated as one continuous path.
                    If JctObj(PresentJctIndex).JBranch.BoundaryFlow <> 0.0# Then Exit Sub
                End If
            End If

            'Set selected status of both this leg and the other leg.
            SetLegSelected(LegAtJctIndex, ObjectType)

            'Mark on the single leg visit array that this leg is visited
            SingleLegVisitArray(LegAtJctIndex) = -1

            'Set up for loop thru for next leg.
            PresentLegIndex = LegAtJctIndex

            'Get the other junction of this leg (not pres jct) and set,
            OtherJctIndex = SolverLegObj(PresentLegIndex).GetOtherJctIndex(PresentJctIndex)

            'if that IS the present jct index then got problems.
            If OtherJctIndex = PresentJctIndex Then Exit Sub

            ' The walk now stands at the far end of the newly selected leg, ready to repeat the
            ' two-leg test there.
            PresentJctIndex = OtherJctIndex
            ' Reaching index 0 means the leg has no junction at that end, so there is nothing
            ' further to walk.
            If PresentJctIndex = 0 Then Exit Sub

            'go thru again
            GoTo redo
        Else
            ' A junction with one leg or three or more legs is a dead end or a branch point, and
            ' the chain of selected legs ends here.
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Returns True as soon as any solver leg has a summed or set type. Otherwise the Boolean
    ''' return value keeps its default of False, which also covers the case of no legs at all.
    ''' </summary>
    Private Function SetFlowsExist() As Boolean
        Dim I As Integer

        ' Legs are 1-based, so the scan covers indices 1 through NumSolverLegObjs, and the loop
        ' does not run when that count is zero.
        For I = 1 To NumSolverLegObjs
            With SolverLegObj(I)
                ' Four leg types count as fixed-flow legs here, and any one of them is enough.
                If .LegType = CLegObject.legtypeEnum.legtypeSummed Or .LegType = CLegObject.legtypeEnum.legtypeSet Or .LegType = CLegObject.legtypeEnum.legtypeSetInternal Or .LegType = CLegObject.legtypeEnum.legtypeSetExternal Then
                    SetFlowsExist = True
                    ' The jump skips the remaining legs once one match is found, since the result
                    ' cannot change after that.
                    GoTo Exit_Sub
                End If
            End With
        Next I

' Both the early exit and the normal loop end arrive here. The function result is whatever was
' assigned, or False if nothing was.
Exit_Sub:

    End Function

End Module
