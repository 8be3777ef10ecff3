' Builds the special-valve part of the output form's general warnings list after a solve. First it
' copies each recorded special valve change message into the list. Then it walks every junction in
' row order and adds a caution for each closed check valve, and a warning or critical warning for
' each control valve that failed or needed added pressure. Every junction message is looked up
' through LanguageObj and given a level tag wrapped in "***". Each branch that adds a message also
' sets FORMOutput.WarningLevel. Option Compare Text makes plain string comparisons in this file
' case-insensitive.
Option Compare Text

Partial Module SolveMod

    ''' <summary>
    ''' Reads solver results held in module-level state (SpecialValveChange, JctObj, PipeObj, valve
    ''' failure states and times), so it only reports meaningful text once those are filled. It
    ''' writes only to LST_GeneralWarnings and FORMOutput.WarningLevel.
    ''' </summary>
    Private Sub CheckSpecialValveState()
        ':Special valves

        Dim Msg, Message As String
        Dim Setpoint As Single
        ' ShortMsg holds a number, the pressure the valve was short of at full open, not message
        ' text.
        Dim FullDP, ActualDP, ShortMsg As Double
        Dim PipeIndex As Integer
        Dim BlankLineNeeded As Boolean
        Dim I, JIndex As Integer
        ' Sized and filled only in the added-pressure branch, where they carry one valve into
        ' GetValveSumOutputVars and bring its result back.
        Dim JIndexes() As Integer
        Dim Values() As Double
        ' Inside this With, .Items means LST_GeneralWarnings.Items, except within the nested With
        ' on the control valve further down.
        With FORMOutput.LST_GeneralWarnings
            ' The BlankLineNeeded checks inside both loops insert a separator through
            ' AddBlankLineIfNeeded only when the flag is False.
            BlankLineNeeded = True

            'Check for special valve changes
            For I = 1 To NumSpecialValveChange
                If BlankLineNeeded = False Then
                    AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                    BlankLineNeeded = True
                End If
                ' Change messages arrive already formatted and are added unchanged in index order
                ' 1..NumSpecialValveChange; a count of zero adds nothing.
                .Items.Add(SpecialValveChange(I))
                ' Each change sets the first warning step, and the next line raises it to the
                ' third step for that message.
                FORMOutput.WarningLevel = FORM_OUTPUT_WARNING_1ST_STEP
                ' InStr returns the 1-based position of the match, so any "***" anywhere in the
                ' text, such as a tag from an upstream message, triggers the higher level.
                If InStr(SpecialValveChange(I), "***", CompareMethod.Text) > 0 Then FORMOutput.WarningLevel = FORM_OUTPUT_WARNING_3RD_STEP
            Next I

            'check for other problems
            BlankLineNeeded = True
            ' Walks display rows 1..MaxJctIndex and maps each to its object index, so junction
            ' warnings appear in row order rather than object order.
            For I = 1 To MaxJctIndex
                JIndex = JctIndexFromRow(I)

                ' Only JctType 10 (check valve) and 9 (control valve) are examined; every other
                ' junction type produces no message here.
                If JctObj(JIndex).JctType = 10 Then
                    'check valve

                    If JctObj(JIndex).GetJctState() = jctstatusEnum.jctstatusClosed And JctObj(JIndex).SpecialCondition <> 1 Then
                        'check valve closed and it is not closed because of the stopped pump
                        If BlankLineNeeded = False Then
                            AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                            BlankLineNeeded = True
                        End If
                        ' A closed check valve with SpecialCondition 1 is left out. The code's
                        ' comment ties that value to a stopped pump, so only closures for other
                        ' reasons are reported as cautions.
                        .Items.Add("***" & _
                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "") & _
                            "*** " & _
                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Check Valve closed at Junction xxxx", _
                                                       JctObj(JIndex).NumberAndName(False, 1, True), "", "", ""))
                        ' A closed check valve is reported at the second warning step.
                        FORMOutput.WarningLevel = FORM_OUTPUT_WARNING_2ND_STEP
                    End If

                ElseIf JctObj(JIndex).JctType = 9 Then
                    'control valve

                    ' invalid control valve
                    If JctObj(JIndex).JControlValve.ValveFailed Then
                        If BlankLineNeeded = False Then
                            AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                            BlankLineNeeded = True
                        End If

                        ' Inside this With the dot refers to JControlValve, so the list below is
                        ' named in full as FORMOutput.LST_GeneralWarnings.
                        With JctObj(JIndex).JControlValve
                            'write warning message about solver actions
                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS AndAlso Not .UseDefaultFailureAction AndAlso (Not (.FailureActionInlet = .FailureActionInletSolver) Or Not (.FailureActionOutlet = .FailureActionOutletSolver)) Then
                                ' The caution is written only for transient runs where the user
                                ' set non-default failure actions and the solver ended up using a
                                ' different action at the inlet, the outlet or both. For example,
                                ' a matching inlet action and a different outlet action is enough.
                                FORMOutput.WarningLevel = FORM_OUTPUT_WARNING_2ND_STEP
                                ' This text is used only for the caution line. For ValveType 0, 1
                                ' and 2, Message is reassigned by the Select Case below before it
                                ' is used again.
                                Message = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Default control valve actions at Junction xxxx used when setpoint not achievable because analysis is transient", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "")
                                ' The list is named in full here because the surrounding With
                                ' makes the dot refer to the valve object.
                                FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "") & _
                                                                          "*** " & Message)
                            End If
                        End With

                        'Save PRV, PSV or FCV message (for time warning)
                        Select Case JctObj(JIndex).JControlValve.ValveType
                            ' ValveType 0, 1 and 2 map to PRV, PSV and FCV, and each gets a
                            ' failure text naming the junction.
                            Case 0 'PRV
                                Message = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PRV could not control pressure at Junction xxxx", _
                                                                      JctObj(JIndex).NumberAndName(False, 1, True), "", "", "")
                            ' Same failure wording as the PRV case, with PSV in the text.
                            Case 1 'PSV
                                Message = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PSV could not control pressure at Junction xxxx", _
                                                                      JctObj(JIndex).NumberAndName(False, 1, True), "", "", "")
                            ' The FCV text reports lost flow control rather than lost pressure
                            ' control.
                            Case 2 'FCV
                                Message = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "FCV could not control flow at Junction xxxx", _
                                                                       JctObj(JIndex).NumberAndName(False, 1, True), "", "", "")
                        End Select

                        'Add time message
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            'Add time message
                            Msg = FORMOutput.CurrentTimeText(OUTPUT.GetNearestTimeStep(JctObj(JIndex).JControlValve.ValveFailureTime, True), True)
                            ' For transient runs, ValveFailureTime is snapped to the nearest
                            ' output time step with GetNearestTimeStep. CurrentTimeText formats
                            ' that step, and the result is appended after ". " to the same warning
                            ' line.
                            Message &= ". " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "First time when control was lost was xxxx", Msg, "", "", "")
                        End If

                        'Add General message for any valve
                        .Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & _
                            "*** " & Message)

                        ' A failed control valve is reported at the third warning step.
                        FORMOutput.WarningLevel = FORM_OUTPUT_WARNING_3RD_STEP

                    ElseIf JctObj(JIndex).JControlValve.ValveAddedPressure Then

                        'get flow
                        PipeIndex = JctObj(JIndex).PipeIndex(1)
                        ' Uses the flow in the valve's first connected pipe, PipeIndex(1), as the
                        ' flow for the full-open pressure loss lookup. The value is narrowed to
                        ' Single by CSng.
                        Setpoint = CSng(PipeObj(PipeIndex).OutputFlowPipe)

                        ' ValveFailed takes priority: this added-pressure branch runs only for a
                        ' control valve that did not fail.
                        If BlankLineNeeded = False Then
                            AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                            BlankLineNeeded = True
                        End If

                        'check if need more for full open control
                        FullDP = 0
                        ' The breakdown is computed only for steady runs with positive flow. For
                        ' zero or reverse flow, and for every transient run, FullDP stays 0, and
                        ' that suppresses the detail lines at each FullDP > 0 check.
                        If Setpoint > 0 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            ' The arrays are 1-based, so they are sized to upper bound 1 and
                            ' element 0 is unused. GetValveSumOutputVars is told there is one
                            ' entry.
                            ReDim Values(1)
                            ReDim JIndexes(1)
                            JIndexes(1) = JIndex
                            ' Requests the opPressureOutlet valve-summary value in psid for this
                            ' single junction, and the result is returned in Values(1).
                            GetValveSumOutputVars(1, JIndexes, Values, enumJ.opPressureOutlet, "psid", 1, True, -1, False)
                            ActualDP = Values(1)
                            ' GetFullOpenDP gives the pressure loss the valve would have fully
                            ' open at the pipe flow, in the same psid basis as ActualDP.
                            FullDP = JctObj(JIndex).JControlValve.GetFullOpenDP(Setpoint)
                            ' The shortfall is taken in psid before any conversion. For example,
                            ' FullDP 12.5 and ActualDP 4.0 give 8.5 psid of added pressure.
                            ShortMsg = FullDP - ActualDP

                            'short more before the small zero pressures get converted to exactly 0.
                            ActualDP = ConvertPressure(CSng(ActualDP), "psid", ParameterData.PreferredUnits(11), -1)
                            ' All three numbers go through CSng into the preferred pressure unit,
                            ' PreferredUnits(11), the same unit printed after the added-pressure
                            ' value.
                            FullDP = ConvertPressure(CSng(FullDP), "psid", ParameterData.PreferredUnits(11), -1)
                            ShortMsg = ConvertPressure(CSng(ShortMsg), "psid", ParameterData.PreferredUnits(11), -1)
                        End If

                        ' The valve type picks which failure-state codes are recognised. PRV and
                        ' PSV use different code numbers for the same conditions.
                        Select Case JctObj(JIndex).JControlValve.ValveType
                            Case 0 'PRV
                                ' PRV codes are 1 (added pressure), 5 (reverse flow), 6 (reverse
                                ' flow with added pressure) and 7 (choked). Any other state writes
                                ' no line for the valve, but the level is still set at the end of
                                ' this branch.
                                Select Case JctObj(JIndex).JControlValve.SolverFailureState
                                    Case 1  'added pressure
                                        'Critical Fail message
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PRV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure was added to achieve control pressure. See Valve Summary for more information.", "", "", "", ""))
                                        ' True only when the steady-state block above ran and
                                        ' found a positive full-open loss. The line then reports
                                        ' the added pressure, the full-open loss and the actual
                                        ' loss, all in the preferred unit.
                                        If FullDP > 0 Then
                                            'Add warning about higher pressure than normal at full open flow
                                            .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            JctObj(JIndex).NumberAndName(True, 1, False) & _
                                            " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PRV added pressure", "", "", "", "") & _
                                            " = " & FormattedNumber(ShortMsg, ShortMsg, ShortMsg, OutputData.Digits) & " " & _
                                            ParameterData.PreferredUnits(11) & _
                                            ", " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Pressure loss when valve is fully open", "", "", "", "") & _
                                            " = " & FormattedNumber(FullDP, FullDP, FullDP, OutputData.Digits) & _
                                            ", " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Actual pressure loss", "", "", "", "") & _
                                            " = " & FormattedNumber(ActualDP, ActualDP, ActualDP, OutputData.Digits))
                                        End If
                                    ' Reverse flow alone gives only the summary line, with no
                                    ' numeric breakdown.
                                    Case 5 'reverse flow
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PRV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Reverse flow through valve. See Valve Summary for more information.", "", "", "", ""))
                                    ' Reverse flow that also needed added pressure is still
                                    ' reported without the numeric breakdown.
                                    Case 6 'reverse flow, added pressure
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PRV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Reverse flow through valve, pressure was added to achieve control pressure. See Valve Summary for more information.", "", "", "", ""))
                                    ' Choked flow shares the message layout of the other states.
                                    Case 7 'choked flow
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PRV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Flow through valve is choked, pressure was added to achieve control pressure. See Valve Summary for more information.", "", "", "", ""))
                                End Select

                            ' PSV codes are 4 (added pressure), 2 (reverse flow), 3 (reverse flow
                            ' with added pressure) and 7 (choked). Other states add no line.
                            Case 1 'PSV
                                Select Case JctObj(JIndex).JControlValve.SolverFailureState
                                    Case 4  'added pressure
                                        'Critical Fail message
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PSV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure was added to achieve control pressure. See Valve Summary for more information.", "", "", "", ""))
                                        ' Same breakdown as the PRV case, gated the same way on a
                                        ' positive full-open loss from a steady run.
                                        If FullDP > 0 Then
                                            'Add warning about higher pressure than normal at full open flow
                                            .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            JctObj(JIndex).NumberAndName(True, 1, False) & _
                                            " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PSV added pressure", "", "", "", "") & _
                                            " = " & FormattedNumber(ShortMsg, ShortMsg, ShortMsg, OutputData.Digits) & " " & _
                                            ParameterData.PreferredUnits(11) & _
                                            ", " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Pressure loss when valve is fully open", "", "", "", "") & _
                                            " = " & FormattedNumber(FullDP, FullDP, FullDP, OutputData.Digits) & _
                                            ", " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Actual pressure loss", "", "", "", "") & _
                                            " = " & FormattedNumber(ActualDP, ActualDP, ActualDP, OutputData.Digits))
                                        End If
                                    ' PSV reverse flow uses code 2, where the PRV uses 5.
                                    Case 2 'reverse flow
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PSV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Reverse flow through valve. See Valve Summary for more information.", "", "", "", ""))
                                    ' PSV reverse flow with added pressure uses code 3, where the
                                    ' PRV uses 6.
                                    Case 3 'reverse flow, added pressure
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PSV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Reverse flow through valve, pressure was added to achieve control pressure. See Valve Summary for more information.", "", "", "", ""))
                                    ' Code 7 means choked flow for both PRV and PSV.
                                    Case 7 'choked flow
                                        .Items.Add("***" & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                            "*** " & _
                                            LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "PSV could not control pressure at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                            " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Flow through valve is choked, pressure was added to achieve control pressure. See Valve Summary for more information.", "", "", "", ""))
                                End Select

                            ' An FCV writes its added-pressure line whatever its
                            ' SolverFailureState is.
                            Case 2 'FCV
                                .Items.Add("***" & _
                                    LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                    "*** " & _
                                    LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "FCV could not control flow at Junction xxxx", JctObj(JIndex).NumberAndName(False, 1, True), "", "", "") & _
                                    " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure was added to achieve control flow. See Valve Summary for more information.", "", "", "", ""))
                                ' The breakdown again appears only for steady runs with positive
                                ' pipe flow and a positive full-open loss.
                                If FullDP > 0 Then
                                    'Add warning about higher pressure than normal at full open flow
                                    .Items.Add("***" & _
                                    LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & _
                                    "*** " & _
                                    JctObj(JIndex).NumberAndName(True, 1, False) & _
                                    " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "FCV added pressure", "", "", "", "") & _
                                    " = " & FormattedNumber(ShortMsg, ShortMsg, ShortMsg, OutputData.Digits) & " " & _
                                    ParameterData.PreferredUnits(11) & _
                                    ", " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Pressure loss when valve is fully open", "", "", "", "") & _
                                    " = " & FormattedNumber(FullDP, FullDP, FullDP, OutputData.Digits) & _
                                    ", " & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Actual pressure loss", "", "", "", "") & _
                                    " = " & FormattedNumber(ActualDP, ActualDP, ActualDP, OutputData.Digits))
                                End If

                        End Select

                        'Add time message
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            'Add time message
                            Message = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** "
                            ' In transient runs FullDP is always 0, so this time line takes the
                            ' place of the numeric breakdown. It uses the same nearest-time-step
                            ' formatting as the failed-valve message.
                            Msg = FORMOutput.CurrentTimeText(OUTPUT.GetNearestTimeStep(JctObj(JIndex).JControlValve.ValveFailureTime, True), True)
                            Message &= LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "First time when pressure was added was xxxx", Msg, "", "", "")
                            ' This is added as a separate list line, unlike the failed-valve case,
                            ' where the time is appended to the warning itself.
                            .Items.Add(Message)
                        End If

                        ' A control valve that needed added pressure is reported at the fourth
                        ' warning step, whether or not its state code produced a text line.
                        FORMOutput.WarningLevel = FORM_OUTPUT_WARNING_4TH_STEP
                    End If

                End If
            Next I
        End With
    End Sub

End Module
