' Supports the network solver and the junction output reports. The solver functions add up flow
' and flow energy over the legs at a junction. FVector builds the residual vector with one entry
' per equation by walking the legs of that equation's junction. GetCtrlVlvKValue back-calculates
' an equivalent K for control valves from current pipe pressures and flows. The reporting routines
' pick pressure-difference units, read one junction delta through GetJctOutputVars, and fill a
' string array with type, connection, name, status or optimization text. The solver functions read
' the shared JctObj, PipeObj and SolverLegObj arrays, so these must hold current solution values
' before any call.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod

    ''' <summary>
    ''' Sums flow times stagnation enthalpy over the junction's pipes. A positively signed pipe adds
    ''' its fromNode enthalpy and a negatively signed one subtracts its toNode enthalpy. Pipes
    ''' signed zero are skipped. Example: pipe A (+) with flow 2 and enthalpy 100 gives +200, and
    ''' pipe B (−) with flow 1 and enthalpy 150 gives −150, so the result is 50.
    ''' </summary>
    Private Function FlowEnergyIntoJct(ByRef JctIndex As Integer) As Single
        Dim LegIndex As Integer, CurrentLegIndex As Integer, TotFlowEnergy As Single, TotStagDens As Single
        With JctObj(JctIndex)
            TotFlowEnergy = 0.0F
            For LegIndex = 1 To .NumberOfPipes
                CurrentLegIndex = .PipeIndex(LegIndex)
                If .PipeIndexSigned(LegIndex) > 0 Then
                    TotStagDens = PipeObj(CurrentLegIndex).OutputTemperatureStag(2)
                    TotFlowEnergy += PipeObj(CurrentLegIndex).OutputFlowPipe * PipeObj(CurrentLegIndex).OutputEnthalpyStag(PipeEndEnum.fromNode)
                ElseIf .PipeIndexSigned(LegIndex) < 0 Then
                    TotStagDens = PipeObj(CurrentLegIndex).OutputTemperatureStag(1)
                    TotFlowEnergy -= PipeObj(CurrentLegIndex).OutputFlowPipe * PipeObj(CurrentLegIndex).OutputEnthalpyStag(PipeEndEnum.toNode)
                End If
            Next LegIndex
        End With
        FlowEnergyIntoJct = TotFlowEnergy
    End Function

    ''' <summary>
    ''' Works over solver legs, not pipes. A positively signed leg subtracts its FlowLeg and a
    ''' negatively signed leg adds it. Example: legs +3 (flow 4) and −5 (flow 6) give −4 + 6 = 2.
    ''' </summary>
    Public Function NetFlowIntoJunction(ByRef JctIndex As Integer, Optional ByVal FlowType As Integer = 1) As Single
        'This is the old version of a similar routine in solvmod4 module. The routine now seems to be used (12/15/04 only
        'for the branch flows through prvs and psvs.
        Dim LegIndex As Integer, CurrentLegIndex As Integer
        Dim TotFlowIntoJct As Single
        Dim FwdFlow As Boolean
        TotFlowIntoJct = 0.0
        With JctObj(JctIndex)
            For LegIndex = 1 To .NumLegsAtJct
                If .LegsAtJctSigned(LegIndex) > 0 Then
                    FwdFlow = True
                    CurrentLegIndex = .LegsAtJct(LegIndex)
                    TotFlowIntoJct -= SolverLegObj(CurrentLegIndex).FlowLeg
                ElseIf .LegsAtJctSigned(LegIndex) < 0 Then
                    FwdFlow = False
                    CurrentLegIndex = .LegsAtJct(LegIndex)
                    TotFlowIntoJct += SolverLegObj(CurrentLegIndex).FlowLeg
                End If
            Next LegIndex
        End With
        NetFlowIntoJunction = TotFlowIntoJct
    End Function
    Private Function fMiller(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single

    End Function
    Private Function fMITCrude(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single

    End Function
    ''' <summary>
    ''' FVctr(i) is the flow balance of the junction tied to equation i. Each leg at that junction
    ''' adds a pressure-driven or fixed flow term, and then one boundary term is added for the
    ''' junction type.
    ''' </summary>
    Private Sub FVector(ByRef FVctr() As Double)
        Dim P_Dif As Double, JctIndexOutEnd As Integer, LegIndex As Integer
        Dim CurrentLegIndex As Integer, CurrentEqnIndex As Integer, JctIndex As Integer
        Dim LegStatus As Integer, FlowDir As Integer
        ' ReDim throws away the caller's contents and sizes the array to NEQNS + 1. Index 0 is
        ' never filled because the loop starts at 1.
        ReDim FVctr(NEQNS)
        For CurrentEqnIndex = 1 To NEQNS
            ' JctNumOfEqn maps each equation number to the junction whose balance it holds.
            JctIndex = JctNumOfEqn(CurrentEqnIndex)
            FVctr(CurrentEqnIndex) = 0.0
            For LegIndex = 1 To JctObj(JctIndex).NumLegsAtJct
                CurrentLegIndex = JctObj(JctIndex).LegsAtJct(LegIndex)
                With SolverLegObj(CurrentLegIndex)
                    ' FlowDir is the leg's orientation sign at this junction times the sign of its
                    ' current flow, so it is −1 when the flow runs against the orientation.
                    FlowDir = Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex), True) * Sign(.FlowLeg, True)
                    ' A variable leg gets a pressure-driven term when it is not choked
                    ' (ChokeStatus ≤ 1), when CriticalPressureStatus is 1, or when FlowDir is −1.
                    ' Every other leg adds its current FlowLeg as a fixed value.
                    If (.LegType = CLegObject.legtypeEnum.legtypeVariable) And (.ChokeStatus <= 1 Or FlowDir = -1 Or .CriticalPressureStatus = 1) Then
                        If (.ChokeStatus <= 1 Or .CriticalPressureStatus = 1) Then
                            ' The orientation sign picks which leg end is the far junction. It
                            ' also decides whether dPAddLeg raises or lowers the driving pressure
                            ' difference.
                            If JctObj(JctIndex).LegsAtJctSigned(LegIndex) > 0 Then
                                JctIndexOutEnd = .FirstJctIndex
                                P_Dif = JctObj(JctIndexOutEnd).OutputPressureStag - JctObj(JctIndex).OutputPressureStag + .dPAddLeg
                            Else
                                JctIndexOutEnd = .LastJctIndex
                                P_Dif = JctObj(JctIndexOutEnd).OutputPressureStag - JctObj(JctIndex).OutputPressureStag - .dPAddLeg
                            End If
                            ' The flow follows a square-root law, keeping the sign of P_Dif.
                            ' Example: far pressure 110, junction pressure 100, dPAddLeg 0 and
                            ' RLeg 2.5 give P_Dif 10 and a term of +√(10/2.5) = +2.
                            FVctr(CurrentEqnIndex) += Sign(P_Dif, True) * Sqrt(System.Math.Abs(P_Dif) / .RLeg)
                        Else
                            ' Reached only by a choked variable leg with FlowDir −1. Its term is
                            ' linear in this junction's pressure, and it is subtracted.
                            FVctr(CurrentEqnIndex) -= JctObj(JctIndex).OutputPressureStag / .RLegChoke
                        End If
                    Else
                        ' The fixed leg flow is added with the leg's orientation sign at this
                        ' junction.
                        FVctr(CurrentEqnIndex) += Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex), True) * .FlowLeg
                    End If
                End With
            Next LegIndex

            ' After the legs, spray and relief junctions add a flow to P_Exit. All other junction
            ' types add their fixed FlowJct.
            If JctObj(JctIndex).JctType = CJunction.jcttypeEnum.SprayJct Then
                ' Both open checks and a nonzero RSpray are needed before the spray term is used,
                ' which also keeps the divisions below off a zero resistance.
                If SprayJctIsOpen(JctIndex) = True And JctObj(JctIndex).JSpray.RSpray <> 0.0 Then
                    P_Dif = P_Exit(JctIndex) - JctObj(JctIndex).OutputPressureStag
                    If SprayTypeJctIsOpen(JctIndex) = True And JctObj(JctIndex).JSpray.RSpray <> 0.0 Then
                        ' When not choked, the same signed square-root law as the legs applies,
                        ' with the exit pressure on the other side.
                        If JctObj(JctIndex).JSpray.IsChoked = False Then
                            FVctr(CurrentEqnIndex) += Sign(P_Dif, True) * Sqrt(System.Math.Abs(P_Dif / JctObj(JctIndex).JSpray.RSpray))
                        ElseIf P_Dif < 0.0 Then
                            FVctr(CurrentEqnIndex) -= JctObj(JctIndex).OutputPressureStag / JctObj(JctIndex).JSpray.RSpray
                        Else
                            FVctr(CurrentEqnIndex) += P_Exit(JctIndex) / JctObj(JctIndex).JSpray.RSpray
                        End If
                    End If
                End If
            ElseIf JctObj(JctIndex).JctType = CJunction.jcttypeEnum.ReliefValveJct Then
                ' Only spring-loaded relief valves that are open and have a nonzero RSpray add a
                ' term. Other relief valves add nothing here.
                If JctObj(JctIndex).JReliefValve.ValveType = CReliefValveJct.RelValveTypeEnum.SpringLoaded And ReliefValveJctIsOpen(JctIndex) = True And JctObj(JctIndex).JReliefValve.RSpray <> 0.0 Then
                    P_Dif = P_Exit(JctIndex) - JctObj(JctIndex).OutputPressureStag
                    If JctObj(JctIndex).JReliefValve.IsChoked = False Then
                        FVctr(CurrentEqnIndex) += Sign(P_Dif, True) * Sqrt(System.Math.Abs(P_Dif / JctObj(JctIndex).JReliefValve.RSpray))
                    ElseIf P_Dif < 0.0 Then
                        FVctr(CurrentEqnIndex) -= JctObj(JctIndex).OutputPressureStag / JctObj(JctIndex).JReliefValve.RSpray
                    Else
                        'add in D/S pressure
                        FVctr(CurrentEqnIndex) += P_Exit(JctIndex) / JctObj(JctIndex).JReliefValve.RSpray
                    End If
                End If
            Else
                ' Any other junction type adds its specified flow, FlowJct, to the balance.
                FVctr(CurrentEqnIndex) += JctObj(JctIndex).FlowJct
            End If
        Next CurrentEqnIndex
    End Sub

    Private Function GetCtrlVlvKValue(ByRef JctIndex As Integer) As Single
        'Returns the equivalent K value for FCVs and PRVs. The resistance for FCVs was back
        'calculated during Check_Br_Flo; for PRVs K is calculated from the algebraic flow
        'equation when the flows were reset for the solution.
        Dim ArrowLegIndex As Integer, ReverseArrowLegIndex As Integer
        Dim KCtrlVlv As Single, dPLeg As Double
        If JctObj(JctIndex).JctType <> CJunction.jcttypeEnum.ControlValveJct Then
            GetCtrlVlvKValue = 0.0F
            Exit Function
        End If
        ' Both indexes start at zero. A pipe whose signed index is zero leaves its slot unset. If
        ' both pipes carry the same sign, the second one overwrites the first.
        ArrowLegIndex = 0 : ReverseArrowLegIndex = 0
        With JctObj(JctIndex)
            If .PipeIndexSigned(1) > 0 Then ArrowLegIndex = .PipeIndex(1) Else If .PipeIndexSigned(1) < 0 Then ReverseArrowLegIndex = .PipeIndex(1)
            If .PipeIndexSigned(2) > 0 Then ArrowLegIndex = .PipeIndex(2) Else If .PipeIndexSigned(2) < 0 Then ReverseArrowLegIndex = .PipeIndex(2)
        End With
        ' The nonzero-flow test keeps the division by the squared flow below from dividing by
        ' zero. With zero flow the code falls through to KJct.
        If JctIsPRV(JctIndex) = True And PipeObj(ArrowLegIndex).OutputFlowPipe <> 0.0 Then
            ' The valve pressure drop is the arrow leg's fromNode stagnation pressure minus the
            ' reverse leg's toNode stagnation pressure.
            dPLeg = PipeObj(ArrowLegIndex).OutputPressureStag(PipeEndEnum.fromNode) - PipeObj(ReverseArrowLegIndex).OutputPressureStag(PipeEndEnum.toNode)
            ' The PRV form divides dP by the squared flow, then multiplies by 2·A²·ρ and the two
            ' fixed constants. Density comes from DensityStaticInPipe with arguments 2 and
            ' −1.0E+20.
            KCtrlVlv = CSng(dPLeg / (PipeObj(ArrowLegIndex).OutputFlowPipe ^ 2) * (2 * PipeObj(ArrowLegIndex).Area(diaChangeEnum.diaSolver) ^ 2 * DensityStaticInPipe(ArrowLegIndex, 2, -1.0E+20) * 32.17404#) / 0.0069444438888889#)
        ElseIf JctIsPSV(JctIndex) = True And PipeObj(ArrowLegIndex).OutputFlowPipe <> 0 Then
            dPLeg = PipeObj(ArrowLegIndex).OutputPressureStag(PipeEndEnum.fromNode) - PipeObj(ReverseArrowLegIndex).OutputPressureStag(PipeEndEnum.toNode)
            ' PSV and FCV share the form K = 2·dP·ρ·A² / Q² / pCon.
            KCtrlVlv = CSng(2 * dPLeg * (DensityStaticInPipe(ArrowLegIndex, 2, -1.0E+20) * (PipeObj(ArrowLegIndex).Area(diaChangeEnum.diaSolver) ^ 2)) / PipeObj(ArrowLegIndex).OutputFlowPipe ^ 2 / pCon)
        ElseIf JctIsFCV(JctIndex) = True And PipeObj(ArrowLegIndex).OutputFlowPipe <> 0 Then
            dPLeg = PipeObj(ArrowLegIndex).OutputPressureStag(PipeEndEnum.fromNode) - PipeObj(ReverseArrowLegIndex).OutputPressureStag(PipeEndEnum.toNode)
            KCtrlVlv = CSng(2 * dPLeg * (DensityStaticInPipe(ArrowLegIndex, 2, -1.0E+20) * (PipeObj(ArrowLegIndex).Area(diaChangeEnum.diaSolver) ^ 2)) / PipeObj(ArrowLegIndex).OutputFlowPipe ^ 2 / pCon)
        Else
            ' Any other case, including zero arrow-leg flow, takes the K from KJct, evaluated with
            ' the reverse leg and its flow.
            KCtrlVlv = CSng(KJct(JctIndex, ReverseArrowLegIndex, PipeObj(ReverseArrowLegIndex).OutputFlowPipe, 0, -1, 0))
        End If
        ' Rescales K from the solver area to the reduced area. Example: a solver area of 0.2 and a
        ' reduced area of 0.1 give a factor of (0.2/0.1)² = 4.
        KCtrlVlv *= CSng((PipeObj(ArrowLegIndex).Area(diaChangeEnum.diaSolver) / PipeObj(ArrowLegIndex).Area(diaChangeEnum.diaSolverReduced)) ^ 2)
        GetCtrlVlvKValue = KCtrlVlv
    End Function

    ''' <summary>
    ''' Returns the units of the first pressure output in use, checked in this order: the junction
    ''' pseudo-static delta, pipe stagnation pressure, then pipe static pressure.
    ''' </summary>
    Public Function GetDPUnits() As String
        Dim TempUnits As String
        If IsJctOutputParameterUsed(effIndexEnum.DeltaPseudoStatic) = True Then
            TempUnits = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypeJct, effIndexEnum.DeltaPseudoStatic)
        ElseIf IsPipeOutputParameterUsed(effIndexEnum.FromPStag) = True Then
            TempUnits = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypePipe, effIndexEnum.FromPStag)
        ElseIf IsPipeOutputParameterUsed(effIndexEnum.FromPStatic) = True Then
            TempUnits = GetOutputUnitsForType(COMPDATA.objtypesEnum.objtypePipe, effIndexEnum.FromPStatic)
        Else
            ' If none of those outputs is in use, the preferred pressure output units are used.
            TempUnits = COMPDATA.ParameterData.PreferredUnits(CInt(COMPDATA.UnitsTypeEnum.presoutunits))
        End If

        GetDPUnits = TempUnits
    End Function
    ''' <summary>
    ''' Returns one junction's value for a delta entry, converted to that entry's units. A negative
    ''' tag selects the opposite ("To") side of the same property.
    ''' </summary>
    Private Function GetJctDeltaValue(ByRef DeltaIndex As Integer, ByRef JctTagValue As Integer) As Single
        Dim JctOutput() As Double, JctIndex As Integer, propIndex As Integer, UnitsStr As String
        ' The buffer is sized for every junction, but only the selected junction's entry is read
        ' back.
        ReDim JctOutput(MaxJctIndex)
        If JctTagValue > 0 Then
            propIndex = COMPDATA.JctDeltas(DeltaIndex).DeltaType
            JctIndex = JctIndexFromTag(JctTagValue)
        Else 'to get proper delta values for junctions when user indicates a negative JctID in the script
            ' Each "From" property maps to its "To" counterpart: total and static pressure,
            ' temperature, friction factor, enthalpy, velocity and density.
            Select Case COMPDATA.JctDeltas(DeltaIndex).DeltaType
                Case effIndexEnum.FromPTot
                    propIndex = effIndexEnum.ToPtot
                Case effIndexEnum.FromT
                    propIndex = effIndexEnum.ToT
                Case effIndexEnum.FRICFAC
                    propIndex = effIndexEnum.ToFF
                Case effIndexEnum.StagInEnthalpy
                    propIndex = CInt(effIndexEnum.StagOutEnthalpy)
                Case effIndexEnum.FromPStat 'SP
                    propIndex = effIndexEnum.ToPStat
                Case effIndexEnum.FromVel
                    propIndex = effIndexEnum.ToVel
                Case effIndexEnum.FromDensity
                    propIndex = effIndexEnum.ToDensity
            End Select
            ' The sign only chooses the side. The junction itself is found from the absolute tag
            ' value.
            JctIndex = JctIndexFromTag(System.Math.Abs(JctTagValue))
        End If
        UnitsStr = Trim(COMPDATA.JctDeltas(DeltaIndex).JctDeltaUnits)
        GetJctOutputVars(JctOutput, propIndex, UnitsStr, JctIndex, True, -1, False, 3)
        GetJctDeltaValue = CSng(JctOutput(JctIndex))
        ' The value is copied to the result before the buffer is cleared.
        Array.Clear(JctOutput, 0, JctOutput.Length)
    End Function

    Public Sub GetJctInputVars(ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer, Optional ByVal TimeStep As Integer = -1)
        'This routine is for the current output file (which was read in to MSJctOutput), and
        'not for the simulation data stored in the jctobj objects. When the current step is zero
        'it should be the initial values (before running)
        Dim SpecialCase As Boolean
        ' The TimeStep argument is always overwritten. Steady runs use step 0 with SpecialCase
        ' False. Other runs use FORMOutput.CurrentStep with SpecialCase True. Only the status case
        ' passes these two values on.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then SpecialCase = False : TimeStep = 0 Else SpecialCase = True : TimeStep = FORMOutput.CurrentStep
        Dim JctIndex As Integer, StringIndex As Integer, tmpJctIndex As Integer, LBound As Integer, UBound As Integer
        Dim JctStatus As Integer, TmpAnswer As String = "", TmpValue As Double
        ' A positive Index fills that single slot. −1 fills slots 1 to MSJctOutput.NumItems, and
        ' any other value fills slots 1 to MaxJctIndex. TempStrArray must already reach UBound.
        If (Index > 0) Then
            LBound = Index : UBound = Index
        ElseIf (Index = -1) Then
            LBound = 1 : UBound = MSJctOutput.NumItems
        Else
            LBound = 1 : UBound = MaxJctIndex
        End If
        Select Case InputType
            Case OUTPUT.effIndexEnum.jctType
                For StringIndex = LBound To UBound
                    ' GetJctIndexOrValueFromOutFile returns the junction index for each slot. A
                    ' non-positive index means there is no junction object, so that slot gets the
                    ' special "not applicable" text.
                    GetJctIndexOrValueFromOutFile(Index, StringIndex, InputType, 0, False, JctIndex, TmpValue)
                    If JctIndex > 0 Then
                        TempStrArray(StringIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(JctObj(JctIndex).JctType), "", "", "", "")
                    Else
                        TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                    End If
                Next StringIndex
            Case OUTPUT.effIndexEnum.BrCon
                tmpJctIndex = 0
                For StringIndex = LBound To UBound
                    GetJctIndexOrValueFromOutFile(Index, StringIndex, InputType, 0, False, JctIndex, TmpValue)
                    If JctIndex > 0 Then
                        TempStrArray(StringIndex) = ConnectPipeText(JctIndex, tmpJctIndex)
                    Else
                        TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                    End If
                Next StringIndex
            Case OUTPUT.effIndexEnum.NameIndex
                For StringIndex = LBound To UBound
                    GetJctIndexOrValueFromOutFile(Index, StringIndex, InputType, 0, False, JctIndex, TmpValue)
                    If JctIndex > 0 Then
                        TempStrArray(StringIndex) = JctObj(JctIndex).Name
                    Else
                        TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                    End If
                Next StringIndex
            Case OUTPUT.effIndexEnum.jctstatusindex
                For StringIndex = LBound To UBound
                    ' Status is the only case that reads the output at the selected time step.
                    GetJctIndexOrValueFromOutFile(Index, StringIndex, InputType, TimeStep, SpecialCase, JctIndex, TmpValue)
                    If JctIndex > 0 Then
                        JctStatus = JctObj(JctIndex).ModelStatus
                    Else
                        ' Without a junction object, the status comes from GetSpecCondAndStatus
                        ' for this slot and time step.
                        JctStatus = GetSpecCondAndStatus(COMPDATA.objtypesEnum.objtypeJct, StringIndex, effIndexEnum.modelstatus, TimeStep)
                    End If
                    Select Case JctStatus
                        Case CJunction.statusTypeEnum.NormalStatus : TmpAnswer = "Normal"
                        Case CJunction.statusTypeEnum.ClosedStatus : TmpAnswer = "Closed By User"
                        Case CJunction.statusTypeEnum.OpenedManuallyStatus : TmpAnswer = "Opened By User"
                        ' ClosedBySystem and AutoStart share the "Closed By" text, which is
                        ' completed below with the closing object.
                        Case CJunction.statusTypeEnum.ClosedBySystemStatus, CJunction.statusTypeEnum.AutoStartStatus : TmpAnswer = "Closed By"
                        Case CJunction.statusTypeEnum.FailedCloserStatus : TmpAnswer = "Failed Closed"
                        Case CJunction.statusTypeEnum.FailedOpenStatus : TmpAnswer = "Failed Open"
                        Case CJunction.statusTypeEnum.CrackedOpenStatus : TmpAnswer = "Cracked Open"
                        Case CJunction.statusTypeEnum.indeterminentstatus : TmpAnswer = "Indeterminent"
                        Case CJunction.statusTypeEnum.FailedAddedPressure : TmpAnswer = "Failed - Added Pressure"
                        Case Else : TmpAnswer = "Unavailable"
                    End Select
                    ' When OutputLanguage is above 0, the text is translated. For closed-by
                    ' statuses, the FirstClsBy name is appended after the translated phrase.
                    If LanguageObj.OutputLanguage > 0 Then
                        If JctStatus = CJunction.statusTypeEnum.ClosedBySystemStatus Or JctStatus = CJunction.statusTypeEnum.AutoStartStatus Then
                            If JctIndex > 0 Then
                                TmpAnswer = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & FirstClsBy(JctObj(JctIndex).JctClosedBy)
                            Else
                                TmpAnswer = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By", "", "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object", "", "", "", "")
                            End If
                        Else
                            TmpAnswer = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, TmpAnswer, "", "", "", "")
                        End If
                    Else
                        ' In the default language, closed-by statuses get the closer's name, or
                        ' "Another Object" when there is no junction object.
                        If JctStatus = CJunction.statusTypeEnum.ClosedBySystemStatus Or JctStatus = CJunction.statusTypeEnum.AutoStartStatus Then
                            If JctIndex > 0 Then
                                TmpAnswer &= " " & FirstClsBy(JctObj(JctIndex).JctClosedBy)
                            Else
                                TmpAnswer &= " Another Object"
                            End If
                        End If
                    End If
                    TempStrArray(StringIndex) = TmpAnswer
                Next StringIndex
            Case OUTPUT.effIndexEnum.jctControldiscIndex
                For StringIndex = LBound To UBound
                    GetJctIndexOrValueFromOutFile(Index, StringIndex, InputType, 0, False, JctIndex, TmpValue)
                    If JctIndex > 0 Then
                        ' Discrete and dependent-design-case junctions both show SolverCustomName.
                        ' Every other optimization level shows the not-applicable text.
                        If JctObj(JctIndex).JctOptimizationLevel = optlevelEnum.optlevelDiscrete Then
                            TempStrArray(StringIndex) = JctObj(JctIndex).SolverCustomName
                        ElseIf JctObj(JctIndex).JctOptimizationLevel = optlevelEnum.optlevelDependentDesignCase Then
                            TempStrArray(StringIndex) = JctObj(JctIndex).SolverCustomName
                        Else
                            TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                    End If
                Next StringIndex
            Case OUTPUT.effIndexEnum.jctLinking
                For StringIndex = LBound To UBound
                    GetJctIndexOrValueFromOutFile(Index, StringIndex, InputType, 0, False, JctIndex, TmpValue)
                    If JctIndex > 0 Then
                        If JctObj(JctIndex).JctOptimizationLevel = optlevelEnum.optlevelDiscrete Then
                            ' For discrete optimization, an OptLinking of 0 means not linked and
                            ' −1 marks the basis junction. Any other value is shown as "Linked to
                            ' J" followed by that value.
                            Select Case JctObj(JctIndex).OptLinking
                                Case 0
                                    TempStrArray(StringIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Not linked", "", "", "", "")
                                Case -1
                                    TempStrArray(StringIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Basis junction", "", "", "", "")
                                Case Else
                                    TempStrArray(StringIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Linked to", "", "", "", "") & " J" & ToSTR(JctObj(JctIndex).OptLinking)
                            End Select
                        ElseIf JctObj(JctIndex).JctOptimizationLevel = optlevelEnum.optlevelDependentDesignCase Then
                            ' For dependent design cases there is no basis value, so any nonzero
                            ' OptLinking is shown as a dependent link to that junction.
                            Select Case JctObj(JctIndex).OptLinking
                                Case 0
                                    TempStrArray(StringIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Not linked", "", "", "", "")
                                Case Else
                                    TempStrArray(StringIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Dependent Linked to", "", "", "", "") & " J" & ToSTR(JctObj(JctIndex).OptLinking)
                            End Select
                        Else
                            TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(StringIndex) = GetSpecialOutputTextNA()
                    End If
                Next StringIndex
        End Select
    End Sub
End Module
