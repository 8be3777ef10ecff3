' Fills the iteration status form's labels with a summary of the current convergence,
' optimization, relaxation and solution-method settings. Each of the flow, pressure, enthalpy and
' concentration labels is built from a type code from 0 to 3. That code chooses between an
' absolute tolerance, a relative tolerance, either one (OR) or both (AND), and the second line is
' indented with spaces. The optimization block depends on GSC access first and then on
' OptimizeLevel thresholds. Option Compare Text makes string comparisons in this file
' case-insensitive.
Option Compare Text

Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

    '=========================================================================
    ' Name:       SolveMod
    ' Libraries:  AroDemo  
    ' Calls:
    ' Called by:

    ' Description:   This module contains subroutines and 
    '                common variables for running the iteration.

    '=========================================================================


    ' ****************************************************************
    ' *********************  GLOBAL VARIABLES  ***********************
    ' ****************************************************************

    ' ITERATION LOOP/STATUS CONTROL VARIABLES


    ' ALL OTHER SUBROUTINE-SPECIFIC VARIABLES
    '   ARE DECLARED WITHIN THE SUBROUTINE 
    '   BODY.


    '*************************************************************************
    ' SUBROUTINE NAME:   SetFormIterate
    '
    ' FUNCTIONAL DESCRIPTION:
    '
    '   This subroutine sets the labels on the iteration status form.
    ' *************************************************************************
    Public Sub SetFormIterate()

        ' Serves as a first-item flag when joining objective cost type names; it has nothing to do
        ' with unit conversion.
        Dim convert As Boolean
        Dim i As Integer
        Dim LB1 As String
        Dim LengthUnit As String
        Dim length As String
        ' Receives the converted number from CnvToAbsPress, but nothing below displays it.
        Dim PressOut As Single
        Dim ListSTR As String   ' List string for multiple cost items

        ' Fifteen spaces used to indent the second line of each two-line convergence label.
        length = Space(15)

        'Flow Summary
        If ParameterData.FlowType = 0 Then
            LB1 = "Vol. Flow Rate: "
            LengthUnit = ParameterData.PreferredUnits(4)
        Else
            LB1 = "Mass Flow Rate: "
            LengthUnit = ParameterData.PreferredUnits(5)
        End If


        With FORMIterate.LBL_Flow

            ' Code 0 is absolute only, 1 is relative only, 2 is either (OR) and 3 is both (AND).
            ' Any other value leaves the label's earlier text in place. The absolute value is
            ' shown in SolutionData.FlowUnits, while LengthUnit appears only in case 1.
            Select Case SolutionData.FlowType
                Case 0

                    ' "0.0#####E+00" gives scientific notation with one to six fraction digits, so
                    ' 0.0001 becomes "1.0E-04" and 0.0012345 becomes "1.2345E-03". The week
                    ' arguments only affect date formats.
                    .Text = LB1 & VB6.Format(SolutionData.AbsFlow, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & SolutionData.FlowUnits & " Absolute Change"

                    .Text = .Text & vbCrLf & length & "Not used (Relative Change)"

                Case 1
                    .Text = LB1 & VB6.Format(SolutionData.RelFlow, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " Relative Change"

                    .Text = .Text & vbCrLf & length & "Not used (Absolute Change " & LengthUnit & ")"

                Case 2

                    .Text = LB1 & VB6.Format(SolutionData.AbsFlow, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & SolutionData.FlowUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "OR " & VB6.Format(SolutionData.RelFlow, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " Relative Change"

                Case 3
                    .Text = LB1 & VB6.Format(SolutionData.AbsFlow, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & SolutionData.FlowUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "AND " & VB6.Format(SolutionData.RelFlow, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " Relative Change"
            End Select
        End With


        'Pressure Summary
        With FORMIterate.LBL_Pressure
            ' PressIn is only an input to the unit lookup below, so its value 1 never reaches the
            ' label.
            Dim PressIn As Single
            ' With PressureType 0 the unit is taken straight from PreferredUnits(0). Otherwise
            ' CnvToAbsPress is called on the value 1, and only the unit string it returns through
            ' LengthUnit is used.
            If ParameterData.PressureType = 0 Then
                LB1 = "Head: "
                LengthUnit = ParameterData.PreferredUnits(0)
            Else
                LB1 = "Pressure: "
                PressIn = 1
                UNITS.CnvToAbsPress(PressIn, ParameterData.PreferredUnits(6), PressOut, LengthUnit)
            End If

            ' Uses the same 0 to 3 scheme as flow, and LengthUnit again appears only in case 1.
            Select Case SolutionData.PressureType
                Case 0
                    .Text = LB1 & VB6.Format(SolutionData.AbsPressure, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & SolutionData.PressureUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "Not used (Relative Change)"

                Case 1
                    .Text = LB1 & VB6.Format(SolutionData.RelPressure, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " Relative Change"
                    .Text = .Text & vbCrLf & length & "Not used (Absolute Change " & LengthUnit & ")"

                Case 2

                    .Text = LB1 & VB6.Format(SolutionData.AbsPressure, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & SolutionData.PressureUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "OR " & VB6.Format(SolutionData.RelPressure, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " Relative Change"

                Case 3
                    .Text = LB1 & VB6.Format(SolutionData.AbsPressure, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & SolutionData.PressureUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "AND " & VB6.Format(SolutionData.RelPressure, "0.0#####E+00", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " Relative Change"
            End Select
        End With

        'Temperature/Enthalpy Summary

        With FORMIterate.LBL_TemperatureEnthalpy

            ' The prefix is always "Enthalpy" whatever the type code, and plain Format is used
            ' here instead of VB6.Format with the same pattern. Case 1 names PreferredUnits(21) as
            ' the unused absolute unit.
            Select Case SolutionData.TemperatureEnthalpyType
                Case 0
                    .Text = "Enthalpy: " & Format(SolutionData.AbsTemperatureEnthalpy, "0.0#####E+00") & " " & SolutionData.TemperatureEnthalpyUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "Not used (Relative Change)"

                Case 1
                    .Text = "Enthalpy: " & Format(SolutionData.RelTemperatureEnthalpy, "0.0#####E+00") & " Relative Change"
                    .Text = .Text & vbCrLf & length & "Not used (Absolute Change " & ParameterData.PreferredUnits(21) & ")"

                Case 2
                    .Text = "Enthalpy: " & Format(SolutionData.AbsTemperatureEnthalpy, "0.0#####E+00") & " " & SolutionData.TemperatureEnthalpyUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "OR " & Format(SolutionData.RelTemperatureEnthalpy, "0.0#####E+00") & " Relative Change"


                Case 3
                    .Text = "Enthalpy: " & Format(SolutionData.AbsTemperatureEnthalpy, "0.0#####E+00") & " " & SolutionData.TemperatureEnthalpyUnits & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "AND " & Format(SolutionData.RelTemperatureEnthalpy, "0.0#####E+00") & " Relative Change"
            End Select
        End With

        'Concentration Summary
        With FORMIterate.LBL_Concentration
            Select Case SolutionData.ConcentrationType
                Case 0
                    ' Trim strips surrounding spaces from the stored unit text before it is joined
                    ' into the label; case 1 names no unit at all.
                    .Text = "Concentration: " & Format(SolutionData.AbsConcentration, "0.0#####E+00") & " " & Trim(SolutionData.ConcentrationUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "Not Used (Relative Change)"

                Case 1
                    .Text = "Concentration: " & Format(SolutionData.RelConcentration, "0.0#####E+00") & " Relative Change"
                    .Text = .Text & vbCrLf & length & "Not Used (Absolute Change)"

                Case 2
                    .Text = "Concentration: " & Format(SolutionData.AbsConcentration, "0.0#####E+00") & " " & Trim(SolutionData.ConcentrationUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "OR " & Format(SolutionData.RelConcentration, "0.0#####E+00") & " Relative Change"


                Case 3
                    .Text = "Concentration: " & Format(SolutionData.AbsConcentration, "0.0#####E+00") & " " & Trim(SolutionData.ConcentrationUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & length & "AND " & Format(SolutionData.RelConcentration, "0.0#####E+00") & " Relative Change"
            End Select
        End With

        'Optimization Summary
        With FORMIterate

            ' GSC access takes priority over automated sizing. In the GSC branch the cost boxes
            ' are cleared and the method/objective labels keep their current visibility.
            If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then

                .LBL_Optimization.Text = "GSC Calls To Solver:"
                .TXT_Opt_Iter.Text = "1"

                .TXT_Cost.Text = ""
                .TXT_BestCost.Text = ""

            ElseIf IsAutomatedSizingUsedAny() Then

                .LBL_Optimization.Text = "Optimizer Calls To Solver:"
                ' The call counter starts at "1" only for level 4 and above; at lower levels
                ' TXT_Opt_Iter keeps its previous text.
                If OptimizationData.OptimizeLevel >= 4 Then
                    .TXT_Opt_Iter.Text = "1"
                End If

                .TXT_Cost.Text = ""
                .TXT_BestCost.Text = ""

                ' The level thresholds add up. Level 2 and above sets the cost report units, 3 and
                ' above appends the objective unit suffix, and 4 and above shows the method and
                ' objective labels.
                If OptimizationData.OptimizeLevel >= 2 Then SetUserCostReportUnits()
                If OptimizationData.OptimizeLevel >= 3 Then
                    ' If ObjectiveCategory matches neither case, ListSTR is still Nothing, and
                    ' concatenating it adds nothing to the label.
                    Select Case OptimizationData.ObjectiveCategory
                        Case optobjCategoryEnum.optobjCatMonetary
                            ListSTR = " (Objective Cost Units - " & CostSettings.UserCostUnits & ")"
                        Case optobjCategoryEnum.optobjCatEngineering
                            ListSTR = " (Objective Units - " & CostSettings.UserCostUnits & ")"
                    End Select

                    .LBL_Optimization.Text = .LBL_Optimization.Text & ListSTR

                End If

                If OptimizationData.OptimizeLevel >= 4 Then

                    .LBL_OptMethodHeader.Visible = True
                    .LBL_OptObjHeader.Visible = True
                    .LBL_OptMethod.Visible = True
                    .LBL_OptObj.Visible = True

                    ' Exactly level 4 is shown as Continuous, and any higher level as Discrete.
                    If OptimizationData.OptimizeLevel = 4 Then
                        ListSTR = "Continuous"
                    Else
                        ListSTR = "Discrete"
                    End If
                    ListSTR = ListSTR & " - Objective Costs Include: "

                    ' ObjectiveCostType is read from index 1 to NumObjectiveCostTypes. Because
                    ' convert is True only before the first name, commas go between names, so
                    ' three types give "A, B, C". A count of zero or less shows "None".
                    If OptimizationData.NumObjectiveCostTypes > 0 Then
                        convert = True
                        For i = 1 To OptimizationData.NumObjectiveCostTypes
                            If Not convert Then
                                ListSTR = ListSTR & ", "
                            End If
                            convert = False
                            ListSTR = ListSTR & GetObjectiveCostTypeName(OptimizationData.ObjectiveCostType(i), False)
                        Next i
                    Else
                        ListSTR = ListSTR & "None"
                    End If

                    .LBL_OptObj.Text = ListSTR

                    .LBL_OptMethod.Text = GetOptimizationMethodText(OptimizationData.Method, False)

                    ' GA-type methods show the population from GACtrlData(2). The generation count
                    ' from GACtrlData(3), rounded by NearLong, is added only when GACtrlData(5)
                    ' rounds to zero or less.
                    If IsGATypeMethod() Then
                        .LBL_OptMethod.Text = .LBL_OptMethod.Text & " - Population = " & ToSTR(OptimizationData.GACtrlData(2).ParamVal)
                        If NearLong(OptimizationData.GACtrlData(5).ParamVal, True) <= 0 Then
                            .LBL_OptMethod.Text = .LBL_OptMethod.Text & ", Generations = " & ToSTR(NearLong(OptimizationData.GACtrlData(3).ParamVal, True))
                        End If
                    End If

                Else
                    ' Below level 4 the method and objective labels are hidden, so only the header
                    ' and the cleared cost boxes stay visible.
                    .LBL_OptMethodHeader.Visible = False
                    .LBL_OptObjHeader.Visible = False
                    .LBL_OptMethod.Visible = False
                    .LBL_OptObj.Visible = False

                End If
            End If

            'Max Iterations
            .LBL_MaxIter.Text = ToSTR(maxIter)

            'Under/over relaxation
            If SolutionData.RelaxationType = 0 Then
                ' RelaxationType 0 shows "Automatic"; any other value shows the current FlowRelax
                ' and PressureRelax factors instead.
                .LBL_Relaxation.Text = "Automatic"
            Else
                .LBL_Relaxation.Text = "Flow Rate = " & ToSTR(FlowRelax) & _
                ", Pressure = " & ToSTR(PressureRelax)
            End If
        End With

        'Solution Method Summary
        With FORMIterate.LBL_Solution
            ' Method codes 2 to 7 each produce text, and any other code leaves LBL_Solution
            ' unchanged. MachSize is the step size in cases 2 and 4 but the limit in case 5.
            Select Case SolutionData.SolutionMethod
                Case 2
                    .Text = "Mach Number March - Increment = " & ToSTR(SolutionData.MachSize)
                Case 3
                    ' When SegmentLength is 0, the length value is shown without
                    ' LengthSegmentUnits; any nonzero value appends the trimmed unit. The same
                    ' test is used in cases 4 and 5.
                    If SegmentLength = 0 Then
                        .Text = "Length March - Increment = " & ToSTR(SolutionData.LengthSegments)
                    Else
                        .Text = "Length March - Increment = " & ToSTR(SolutionData.LengthSegments) & " " & Trim(SolutionData.LengthSegmentUnits)
                    End If
                Case 4
                    .Text = "Mach Number March with Length Limit - Mach # Increment = " & ToSTR(SolutionData.MachSize)
                    If SegmentLength = 0 Then
                        .Text = .Text & ", Length Limit = " & ToSTR(SolutionData.LengthSegments)
                    Else
                        .Text = .Text & ", Length Limit = " & ToSTR(SolutionData.LengthSegments) & " " & Trim(SolutionData.LengthSegmentUnits)
                    End If
                Case 5
                    If SegmentLength = 0 Then
                        .Text = "Length March with Mach # Limit - Length Increment = " & ToSTR(SolutionData.LengthSegments)
                    Else
                        .Text = "Length March with Mach # Limit - Length Increment = " & ToSTR(SolutionData.LengthSegments) & " " & Trim(SolutionData.LengthSegmentUnits)
                    End If
                    ' In the length march with a Mach limit, MachSize is reported as the limit
                    ' rather than the step size.
                    .Text = .Text & ", Mach Limit = " & ToSTR(SolutionData.MachSize)
                Case 6
                    .Text = "Lumped Adiabatic"
                Case 7
                    ' The isothermal temperature is shown with its trimmed unit string, so padded
                    ' units don't add spaces at the end of the label.
                    .Text = "Lumped Isothermal - Temperature = " & ToSTR(SolutionData.IsothermalTemperature) & " " & Trim(SolutionData.IsothermalTemperatureUnits)
            End Select
        End With

    End Sub
End Module
