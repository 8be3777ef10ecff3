Option Compare Text

Imports DevExpress.XtraBars
Imports System.IO
Imports C1.Win.C1Report

Imports System.Exception
Imports System.Math

Partial Module SolveMod

#Region "Comments"
    'Does all the module wide constant declarations etc

#End Region

#Region "Declarations - Don't VAR Declare"

    'MultiState solving variables

#End Region

#Region "Solving Related Subs"
    ''' <summary>
    ''' Finds the temperature at which property KnownStateType equals Known at pressure PKnown. It
    ''' brackets the value and then refines it with a quadratic fit. On failure it sets SolverError
    ''' and returns AutoDetectMultiplier.
    ''' </summary>
    Private Function ChempakTempFromP_Any(ByVal KnownStateType As Integer, ByRef Known As Double, ByVal PKnown As Double) As Double

        'Only used for vapor state going to liquid state

        'Gets the temp associated with a given h and p for vapor cross phase, first calls the cluster routine and then if that fails get routine for range

        Dim KnownState, KnownTemp As Double
        Dim Flag As Integer
        Dim TempIncrement As Double
        Dim TempArray(3), PropArray(3) As Double
        Dim CoefArray(4) As Double
        Dim EstimateTemp, LastEstimate, Prop As Double
        Dim TempSnatch As Double
        Dim i As Integer
        Dim EnthTolerance As Single
        Dim j As Integer
        Dim xx, DumTemp As Double
        Dim AtlnMethod As Integer


        TempArray(0) = 0
        TempArray(1) = 0
        TempArray(2) = 0
        PropArray(0) = 0
        PropArray(1) = 0
        PropArray(2) = 0

        ' A non-positive pressure is replaced by 14.7. PKnown is ByVal, so the caller's value does
        ' not change.
        If PKnown <= 0 Then PKnown = 14.7

        TempIncrement = 25

        ' An InterpolationAccuracy of 2 uses a tolerance ten times looser than any other setting.
        If COMPDATA.SystemData.InterpolationAccuracy = 2 Then
            EnthTolerance = 0.0001 'Was still using .0003, wanted to get ms better
        Else
            EnthTolerance = 0.00001
        End If
        'Get temp at given p and x

        AtlnMethod = 3
        j = 2
        If (PureFluidIR(1) > 600) And (PureFluidIR(1) < 755) Then
            KnownTemp = Chempak.AFTGetChempakPropertyPT(1, PKnown, 1, -1, Flag, 0, True)
        Else
            KnownTemp = Chempak.AFTGetChempakPropertyPT(1, PKnown, 0, -1, Flag, 0, True)
        End If

        'Get high temp
        If Flag = 4 Then
            KnownTemp = 560
            KnownState = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, KnownTemp, 0, Flag)
        ElseIf Flag > 0 Then
            KnownTemp = 750
            KnownState = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, KnownTemp, 0, Flag)
        Else
            'Next lines gets the temp at given h and p
            KnownState = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, 0, -1, Flag)
        End If

        KnownTemp = TemperatureLimit(KnownTemp)

        If Known < KnownState Then
            'Check if h is less than lowest (PKnown+10 in Range)
            'Below -smaller temp first
            TempIncrement = 10
            TempArray(3) = KnownTemp
            TempArray(1) = TempArray(3) - TempIncrement
            TempArray(1) = TemperatureLimit(TempArray(1))

            ' Stepping down to zero or below means the bracket cannot close, so this is treated as
            ' a failure.
            If TempArray(1) <= 0 Then
                If EXE_Mode = False Then
                End If
                SolverError = SolverErrorEnum.ENTHALPY_INTERPOLATION
                ChempakTempFromP_Any = AutoDetectMultiplier
                GoTo ClearUpAndLeave
            End If
            TempArray(2) = Avg_D(TempArray(1), TempArray(3))

            PropArray(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(1), 0, Flag)
            PropArray(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(2), 0, Flag)
            PropArray(3) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(3), 0, Flag)

            'Get h above KnownTemp
            i = 0
            ' Steps down 10 degrees at a time until the lower end's property is at or below Known,
            ' and the old lower end becomes the upper end each step. A set flag or more than 1000
            ' steps returns KnownTemp without setting SolverError.
            Do While Known < PropArray(1)
                'Set new high enth/temp values
                i = i + 1

                PropArray(3) = PropArray(1)
                TempArray(3) = TempArray(1)
                TempArray(1) = TempArray(1) - TempIncrement
                TempArray(1) = TemperatureLimit(TempArray(1))

                PropArray(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(1), 0, Flag)

                If Flag > 0 Then
                    ChempakTempFromP_Any = TemperatureLimit(KnownTemp)
                    GoTo ClearUpAndLeave
                ElseIf i > 1000 Then
                    ChempakTempFromP_Any = TemperatureLimit(KnownTemp)
                    GoTo ClearUpAndLeave
                End If
            Loop

        Else
            'Above uses known temp as high (was lower) reset values and chages TempIncrement to increase
            'Now set KnownTemp at the low end
            TempArray(1) = KnownTemp + 10
            ' Starts 10 degrees above KnownTemp with a 25 degree bracket. For example, KnownTemp
            ' 300 gives 310 to 335, with a midpoint of 322.5.
            TempArray(3) = TempArray(1) + TempIncrement
            TempArray(3) = TemperatureLimit(TempArray(3))
            TempArray(2) = Avg_D(TempArray(1), TempArray(3))

            PropArray(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(1), 0, Flag)
            PropArray(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(2), 0, Flag)
            PropArray(3) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(3), 0, Flag)

            ' Known lies between KnownTemp and KnownTemp + 10, so the bracket narrows to that
            ' span.
            If Known < PropArray(1) Then
                'Below -smaller temp first
                'TempArray is Xs, PropArray is Ys

                PropArray(3) = PropArray(1)
                TempArray(3) = TempArray(1)

                PropArray(1) = KnownState
                TempArray(1) = KnownTemp
            Else
                'Above uses known temp as high (was lower) reset values and chages TempIncrement to increase
                'Get enth below KnownTemp
                i = 0
                ' Steps up 25 degrees until the upper property exceeds Known. Flag is not checked,
                ' so only the step count ends a bracket that never closes.
                Do Until Known < PropArray(3) Or i > 1000
                    'Set new high enth/temp values
                    i = i + 1

                    PropArray(1) = PropArray(3)
                    TempArray(1) = TempArray(3)
                    TempArray(3) = TempArray(3) + TempIncrement
                    TempArray(3) = TemperatureLimit(TempArray(3))

                    PropArray(3) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(3), 0, Flag)

                    If Flag > 0 Then
                    End If
                Loop

                If i > 1000 Then
                    SolverError = SolverErrorEnum.ENTHALPY_INTERPOLATION

                    ChempakTempFromP_Any = AutoDetectMultiplier
                    GoTo ClearUpAndLeave
                End If
            End If
        End If

        ' The ends may have moved, so the midpoint and its property are recomputed.
        TempArray(2) = Avg_D(TempArray(1), TempArray(3))
        PropArray(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(2), 0, Flag)

        'Interpolate for a temp
        If PropArray(1) = PropArray(3) Then
            'PropPipelineSolve error
            EstimateTemp = TempArray(2)
        Else
            'Interpolate previous values to get an h
            i = 0
            ' The loop exits when the property error is small and the temperature change is below
            ' EnthTolerance, or after 1000 passes. The property test accepts either a relative or
            ' an absolute error. For example, with Known = 5000 and tolerance 0.00001, a relative
            ' error passes within 0.05, while the absolute test needs 0.01.
            Do
                i = i + 1
                LastEstimate = EstimateTemp
                ' Temperature is fitted as a quadratic in the property, with PropArray as x and
                ' TempArray as y, and then evaluated at Known. Only coefficients 0 to 2 are used.
                Call PolynomialCurveFitD(PropArray, TempArray, AtlnMethod, j, CoefArray)
                EstimateTemp = CoefArray(0) + CoefArray(1) * Known _
                                + CoefArray(2) * Known ^ 2
                EstimateTemp = TemperatureLimit(EstimateTemp)
                TempSnatch = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, EstimateTemp, 0, Flag)
                Prop = TempSnatch

                'Reset Prop Temp Array to create tighter bound
                xx = Prop
                ' The bracket update assumes the property rises with temperature. A value below
                ' the midpoint replaces the upper end, and a value above it replaces the lower
                ' end. An exact hit sets LastEstimate so the temperature-change test passes.
                Select Case xx
                    Case Is < PropArray(2)
                        'Lower Tighter Bound Check
                        PropArray(3) = PropArray(2)
                        TempArray(3) = TempArray(2)
                    Case Is > PropArray(2)
                        'Upper Tighter Bound Check
                        PropArray(1) = PropArray(2)
                        TempArray(1) = TempArray(2)
                    Case Else
                        LastEstimate = EstimateTemp
                End Select
                ' An inverted bracket is only logged here and is not corrected.
                If TempArray(1) > TempArray(3) Then
                    WriteLog()
                End If

                ' When the ends hold equal properties, Prop is forced to Known and LastEstimate to
                ' EstimateTemp so both exit tests pass on this pass.
                If PropArray(1) = PropArray(3) Then
                    'My two TempArrays have converged
                    LastEstimate = EstimateTemp 'Last Estimate

                    Prop = Known 'convergence

                ElseIf Prop = PropArray(3) Or Prop = PropArray(1) Then
                    'Reset Temp Array to create tighter bound

                    'Set TempArray(2) to mid-range
                    TempArray(2) = Avg_D(TempArray(1), TempArray(3))
                    ' If the estimate lands on a bracket end, the fit has stalled, so this falls
                    ' back to bisection at the midpoint.
                    PropArray(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, TempArray(2), 0, Flag)
                    EstimateTemp = TempArray(2)
                    Prop = PropArray(2)
                Else
                    'No boundary has been met thus don't update Temp(2)
                    TempArray(2) = EstimateTemp
                    PropArray(2) = Prop
                End If

                'Need to set up the tightest range
                'Make sure PropArray and TempArray are increasing in value from [1] to [3]
                If TempArray(1) > TempArray(2) Then
                    'Must flip arrays
                    DumTemp = TempArray(2)
                    ' Temperatures and properties are swapped together so each temperature keeps
                    ' its own property and TempArray stays ascending from 1 to 3.
                    TempArray(2) = TempArray(1)
                    TempArray(1) = DumTemp

                    DumTemp = PropArray(2)
                    PropArray(2) = PropArray(1)
                    PropArray(1) = DumTemp

                ElseIf TempArray(2) > TempArray(3) Then
                    'Must flip arrays
                    DumTemp = TempArray(2)
                    TempArray(2) = TempArray(3)
                    TempArray(3) = DumTemp
                    DumTemp = PropArray(2)
                    PropArray(2) = PropArray(3)
                    PropArray(3) = DumTemp
                End If

            Loop Until (((Math.Abs(((Known - Prop) / Known)) < EnthTolerance) Or (Math.Abs(Known - Prop) < 0.01)) And (Math.Abs(((EstimateTemp - LastEstimate) / EstimateTemp)) < EnthTolerance)) Or i > 1000

            ' The last estimate is still returned after the error is flagged.
            If i > 1000 Then
                SolverError = SolverErrorEnum.ENTHALPY_INTERPOLATION
                'Error calculating ChempakTempFromp
            End If
        End If
        ChempakTempFromP_Any = TemperatureLimit(EstimateTemp)

ClearUpAndLeave:
    End Function


    ''' <summary>
    ''' Reloads the current scenario's archived output, recomputes derived values and shows the
    ''' results. It does nothing when the scenario has no data.
    ''' </summary>
    Public Sub DisplayArchiveData()
        'this sub reads the output from the archive file and displays it
        Dim SingleString As String
        Dim SecondString As String
        Dim VarIndex As Integer

        ' Cleared first so the UNARCHIVE_ERROR test below reflects only this load.
        SolverError = SolverErrorEnum.NO_ERRORS

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SingleString = "Current Scenario = " & ScenarioMgr.CurrentPathName
            WriteDebugLineToFile(SingleString)
        End If

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Current Scenario = " & ToSTR(ScenarioMgr.CurrentNumber)
            WriteDebugLineToFile(SecondString)
        End If

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Current Scenario data exists " & ToSTR(ScenarioMgr.DoesCurrentHaveDataAvailable)
            WriteDebugLineToFile(SecondString)
        End If

        If Not ScenarioMgr.DoesCurrentHaveDataAvailable Then
            GoTo ClearUpAndLeave
        End If

        'Unarchive Output data from disk
        NumLocalIterationStored = 0 'reset this to zero

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Unarchiving Output"
            WriteDebugLineToFile(SecondString)
        End If
        ScenarioMgr.UnarchiveOutput(1)

        'If there is at least one special jct, we need to unarchie again
        'since pump/comps/valves are not stored until after the first round of output has been archived
        If SpecialJctsInModel Then
            Call SetModelStatus(False, False, False)
            Call SetModelStatus(True, False, True)
            DetermineLegStatus(False)
            ScenarioMgr.UnarchiveOutput(1, True)
        End If

        ' On an unarchive error, output is marked absent and nothing is displayed.
        If SolverError = SolverErrorEnum.UNARCHIVE_ERROR Then
            OutputData.IsThereOutput = False
            GoTo ClearUpAndLeave
        End If

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Calling ReadArchiveDataIntoSolver"
            WriteDebugLineToFile(SecondString)
        End If
        ReadArchiveDataIntoSolver()

        OutputData.IsThereOutput = True

        'in GSC, need to unarchive the GSCDATA

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Calling UnarchiveGSCVariableData"
            WriteDebugLineToFile(SecondString)
        End If
        ScenarioMgr.ActiveScenario.UnarchiveGSCVariableData(1)

        ' CalcPipeJctEnergy runs once for each applied junction energy variable, so several
        ' matches repeat the call.
        For VarIndex = 1 To GSCManager.NumVariables
            If GSCManager.VariableObj(VarIndex).Apply Then
                If GSCManager.VariableObj(VarIndex).ObjectType = COMPDATA.objtypesEnum.objtypeJct And _
                   GSCManager.VariableObj(VarIndex).ParameterType = COMPDATA.ptypesEnum.ptypeEnergy Then
                    CalcPipeJctEnergy(False)
                End If
            End If
        Next


        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Calling UnarchiveGSCGoalData"
            WriteDebugLineToFile(SecondString)
        End If
        ScenarioMgr.ActiveScenario.UnarchiveGSCGoalData(1)


        If NumberOfPureFluids > 0 Then
            CalcJctandPipeConcentrations(True, True)
        End If

        If IsAutomatedSizingUsedAny() Then
            CheckCostReportConsistency()
        End If

        'Added 5/30/06, so that taking out of econ optimization mode did not delete everything
        SolverError = SolverErrorEnum.NO_ERRORS
        ' Set before ViewResults so the display treats this output as loaded from the archive.
        OutputDataFromArchive = True

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Calling ViewResults"
            WriteDebugLineToFile(SecondString)
        End If

        ViewResults(True, False, True, -1)


        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then
            SecondString = "Calling ArrangeOutputForm"
            WriteDebugLineToFile(SecondString)
        End If

        ArrangeFormOutput()
ClearUpAndLeave:

    End Sub
    ''' <summary>
    ''' Returns 0 for object types not listed. Summary types are looked up by junction number, while
    ''' pipe, optimization and slurry types are looked up by pipe number.
    ''' </summary>
    Private Function GetMSOutputRowFromObjIndex(ByRef ObjType As objtypesEnum, ByRef ObjIndex As Integer) As Integer
        Dim RowIndex As Integer = 0


        Select Case ObjType
            Case objtypesEnum.objtypePipe
                RowIndex = MSPipeOutput.GetRowFromTag(PipeObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypeJct
                RowIndex = MSJctOutput.GetRowFromTag(JctObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypePumpSummary
                RowIndex = MSPumpSumOutput.GetRowFromTag(JctObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypeValveSummary
                RowIndex = MSValveSumOutput.GetRowFromTag(JctObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypeHexSummary
                RowIndex = MSHexSumOutput.GetRowFromTag(JctObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypeTankSummary
                RowIndex = MSTankSumOutput.GetRowFromTag(JctObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypePipeOptOutput
                RowIndex = MSOptPipeOutput.GetRowFromTag(PipeObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
            Case objtypesEnum.objtypeSlurryOutput
                RowIndex = MSSlurryOutput.GetRowFromTag(PipeObj(ObjIndex).Number, ScenarioMgr.CurrentNumber)
        End Select

        Return RowIndex
    End Function
#End Region

End Module
'*************END OF CODE**************
