Option Strict Off
Option Explicit On

Imports Arrows.Common
Imports Arrows.CodeBase.WORKMOD
Imports Arrows.CodeBase.CONLIB
Imports System.Math
Imports Arrows.CodeBase
Imports Northwoods.Go
Imports EGIS.ShapeFileLib
Imports MatLibArrow6D

Partial Module SOLVMOD2

#Region " Output Statistics Functions (previously in modSTAT.vb) "

    ''' <summary>
    ''' For each separator junction, compares every requested species removal against the flow of
    ''' that species in the first pipe at the junction. Each failed check adds a level 3 warning.
    ''' </summary>
    Public Sub CheckSeparators()

        Dim iRow As Integer
        Dim PipeIndexOut As Integer
        Dim Speciesi As Integer
        Dim MF As Double
        Dim found As Integer
        Dim j As Integer
        Dim TotalFlow As String
        Dim FlowUnits As String
        Dim TotalFlowSI As Double
        Dim FlowSI As Double
        Dim PipeFlow() As Double
        Dim JD As CJctSeparator

        For iRow = 1 To MaxJctIndex
            'which junction is a separator?
            If JctObj(iRow).JctType <> JctTypes.SEPARATOR Then Continue For

            'arbitrarily choose the first pipe at the separator
            PipeIndexOut = JctObj(iRow).PipeIndex(1)

            ReDim PipeFlow(MaxPipeIndex)
            'need to get the flow in the removal pipe
            GetPipeOutputVars(PipeFlow, 4, "lbm/sec", PipeIndexOut, False, True, -1, False, 3)
            TotalFlowSI = PipeFlow(PipeIndexOut)

            JD = JctObj(iRow).JSeparator

            For Speciesi = 1 To JD.NumSpecies
                found = 0
                For j = 1 To NumberOfPureFluids
                    If PureFluidNames(j) = JD.SpeciesName(Speciesi) Then
                        found = j
                        Exit For
                    End If
                Next j
                'do we have this species entering junction and in the system?
                If found > 0 Then
                    ' Species flow in lbm/sec is total pipe flow times that species' output
                    ' concentration. For example, 2 lbm/sec at a concentration of 0.25 gives 0.5
                    ' lbm/sec.
                    MF = TotalFlowSI * PipeObj(PipeIndexOut).OutputConc(found)
                    'compare this to the requested removal rate
                    If JD.SpeciesFlowrate(SpeciesI) < 0.0 And MF <= 0.0 Then
                        FORMOutput.WarningLevel = 3
                        FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Separator junction xxxx is trying to remove yyyy but none is entering junction.", JctObj(iRow).Number, PureFluidNames(found), "", ""))
                    ElseIf (JD.SpeciesFlowrate(SpeciesI) * Convert_To_lbm_s(JD.FlowrateUnits)) > MF Then
                        TotalFlow = JD.SpeciesFlowrate(SpeciesI) & " " & JD.FlowrateUnits
                        FlowSI = MF * Convert_from_lbm_s(JD.FlowrateUnits)
                        FlowUnits = FormattedNumber(FlowSI, FlowSI, FlowSI, OutputData.Digits) & " " & JD.FlowrateUnits
                        FORMOutput.WarningLevel = 3
                        FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Separator junction xxxx is trying to remove yyyy of zzzz but only aaaa is entering junction.", JctObj(iRow).Number, TotalFlow, PureFluidNames(found), FlowUnits))
                    End If
                End If
            Next SpeciesI
            JD = Nothing
        Next iRow

    End Sub

    ''' <summary>
    ''' Lists where choking occurs and warns about legs whose set flow exceeds choked flow. Also
    ''' warns about pressure boundaries downstream of a choked last pipe, and about physical flow
    ''' areas smaller than the computed sonic area.
    ''' </summary>
    Sub CheckSonicChoking()

        Dim ChokedJctIsSource() As Boolean
        Dim JI As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim PI As Integer
        Dim MinArea As Single
        Dim JN As Integer
        Dim ChokedJctPipeIndex() As Integer
        Dim SonicArea As Single
        Dim FoundSonicChokingInSystem As Boolean
        Dim ValvesFCV() As Boolean
        Dim ErrorString As String
        Dim FoundWarningInSystem As Boolean
        FoundSonicChokingInSystem = False
        'To pick up warnings
        FoundWarningInSystem = False
        ReDim ChokedJctIsSource(MaxJctIndex)
        ReDim ChokedJctPipeIndex(MaxJctIndex)
        ReDim ValvesFCV(MaxJctIndex)
        FORMOutput.LST_SonicChoking.Items.Clear()

        For I = 1 To NumSolverLegObjs
            If SolverLegObj(I).ChokeStatus >= 2 Then
                For K = 1 To SolverLegObj(I).NumPipes
                    PI = SolverLegObj(I).PipeIndex(K)
                    If PipeObj(PI).ChokeStatus = ChokeParams.CHOKED_REGULAR Then
                        FoundSonicChokingInSystem = True
                        ' The choked end is taken from the flow sign. Positive flow marks the
                        ' pipe's second end and any other flow marks the first end.
                        If PipeObj(PI).OutputFlowPipe > 0.0# Then
                            JI = PipeObj(PI).JctIndexAtPipeEnd(2)
                        Else
                            JI = PipeObj(PI).JctIndexAtPipeEnd(1)
                        End If
                        ChokedJctIsSource(JI) = True
                        ' If several choked pipes meet at one junction, only the last one found is
                        ' kept for the listing.
                        ChokedJctPipeIndex(JI) = PI
                    End If
                Next K
                ' From here JI is the leg's last junction, not the choked pipe end found above.
                JI = SolverLegObj(I).LastJctIndex

                Select Case SolverLegObj(I).ChokeStatus
                    Case ChokeParams.SET_FLOW_EXCEEDS_CHOKED_FLOW
                        ' A blank line is added before the first critical warning only, so the
                        ' group stands apart in the list.
                        If FoundWarningInSystem = False Then
                            FORMOutput.LST_GeneralWarnings.Items.Add(" ")
                        End If
                        FORMOutput.WarningLevel = 4
                        FoundWarningInSystem = True
                        Select Case JctObj(JI).JctType
                            Case JctTypes.FIXED_BOUNDARY
                                ErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Specified flow out of junction xxxx is above sonic flow and cannot be supplied.", JctObj(JI).Number, "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Please review results and change your model.", "", "", "", "")
                            Case JctTypes.FLOW_BOUNDARY_FLOW_IN
                                ErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Specified flow through junction xxxx is above sonic flow and cannot be supplied.", JctObj(JI).Number, "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Please review results and change your model.", "", "", "", "")
                            Case JctTypes.FLOW_CONTROL_VALVE
                                ' Flow control valve junctions are split by JctIsFCV. Only a true
                                ' FCV gets the set-flow message, and the others get the pressure
                                ' control valve message.
                                If JctIsFCV(JI) = True Then
                                    ErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Specified flow through junction xxxx is above sonic flow and cannot be supplied.", JctObj(JI).Number, "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Please review results and change your model.", "", "", "", "")
                                Else
                                    ErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Required flow to supply the pressure control valve at junction xxxx is above sonic flow and cannot be supplied.", JctObj(JI).Number, "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Please review results and change your model.", "", "", "", "")
                                End If

                            Case Else

                                ErrorString = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Flow demand through the path starting at pipe xxxx and ending at pipe yyyy is above sonic flow and cannot be supplied.", PipeObj(SolverLegObj(I).PipeIndex(1)).Number, PipeObj(SolverLegObj(I).LastPipeIndex(False)).Number, "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Please review results and change your model.", "", "", "", "")
                        End Select
                        FORMOutput.LST_GeneralWarnings.Items.Add(ErrorString)
                End Select
                ' This caution is independent of the Select above. Any checked leg ending at a
                ' pressure type boundary with a choked last pipe gets it.
                If IsJctAPressTypeBoundary(JI) And PipeObj(SolverLegObj(I).LastPipeIndex(False)).ChokeStatus = ChokeParams.CHOKED_REGULAR Then
                    FORMOutput.WarningLevel = 2
                    If IsSourceJctStagnation(JI) Then
                        FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Junction xxxx is downstream of a shock, static properties cannot be calculated at junction.", JctObj(JI).Number, "", "", ""))
                    Else
                        FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Junction xxxx is downstream of a shock, stagnation properties cannot be calculated at junction.", JctObj(JI).Number, "", "", ""))
                    End If
                End If
            End If

        Next I

        For I = 1 To MaxJctIndex
            '//look for junctions that may be choking but are not system wide pressure nodes either a control valve
            'flow regulator or fixed pressure boundary.
            ValvesFCV(I) = False

            ' Only valves with more than one open leg are checked for choking at their discharge.
            If JctObj(I).JctType = JctTypes.DUMP_VALVE And JctObj(I).NumOpenLegsAtJct > 1 Then
                ValvesFCV(I) = JctObj(I).JSpray.IsChoked
                If ValvesFCV(I) Then
                    FoundSonicChokingInSystem = True
                End If
            End If

            If ReliefValveType(I) = 3 And JctObj(I).NumOpenLegsAtJct > 1 Then
                ValvesFCV(I) = JctObj(I).JReliefValve.IsChoked
                If ValvesFCV(I) Then
                    FoundSonicChokingInSystem = True
                End If
            End If

        Next I

        If FoundSonicChokingInSystem Then

            With FORMOutput.LST_SonicChoking
                ' Junctions are visited in row order through JctIndexFromRow, so the list follows
                ' that order.
                For J = 1 To MaxJctIndex
                    JN = JctIndexFromRow(J)
                    ' A choked valve that is also the downstream end of a choked pipe gets two
                    ' lines: the pipe line first, then the discharge line.
                    If ValvesFCV(JN) Then
                        If ChokedJctIsSource(JN) Then
                            JI = JctObj(JN).Number
                            PI = PipeObj(ChokedJctPipeIndex(JN)).Number
                            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Sonic Choking Exists at Pipe xxxx where it connects to Junction yyyy", CStr(PI), JI & " (" & JctObj(JN).Name & ")", "", ""))
                        End If
                        If ValvesFCV(JN) Then
                            JI = JctObj(JN).Number
                            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Sonic Choking Exists at Discharge of Junction xxxx", JI & " (" & JctObj(JN).Name & ")", "", "", ""))
                        End If
                    ElseIf ChokedJctIsSource(JN) Then
                        JI = JctObj(JN).Number
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Sonic Choking Exists at Junction xxxx", JI & " (" & JctObj(JN).Name & ")", "", "", ""))
                    End If
                Next J
            End With

            ' The tab page is only created when choking was found. Adding the list to its Controls
            ' moves the list into that page.
            Dim SonicTabPage As New C1.Win.C1Command.C1DockingTabPage
            With SonicTabPage
                .Name = "Sonic Choking"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Sonic Choking", "", "", "", "")
                .Tag = "Sonic Choking"
                .Controls.Add(FORMOutput.LST_SonicChoking)
                .BackColor = System.Drawing.SystemColors.Control
            End With

            FORMOutput.LST_SonicChoking.Dock = DockStyle.Fill
            FORMOutput.TAB_GeneralOutput.TabPages.Add(SonicTabPage)
        End If

        For J = 1 To MaxJctIndex
            JN = JctIndexFromRow(J)
            ' 1.0E+30 means no physical area is known. Junction types not handled below keep it
            ' and so never warn, even though SonicArea still holds the previous junction's value.
            MinArea = 1.0E+30
            Select Case JctObj(JN).JctType
                Case JctTypes.ORIFICE
                    With JctObj(JN).JOrifice
                        ' A physical area is only taken when no restricted area units exist and
                        ' flow area units do. Otherwise the sentinel stays in place.
                        If UnitsExist(.RestrictedAreaUnits) = False And UnitsExist(.FlowAreaUnits) = True Then
                            MinArea = .FlowAreaSolver
                        End If
                        SonicArea = FindSonicAreaForOutput(JN, -1.0E+30)
                    End With
                Case JctTypes.SCREEN
                    With JctObj(JN).JScreen
                        If UnitsExist(.RestrictedAreaUnits) = False And UnitsExist(.FlowAreaUnits) = True Then
                            MinArea = .FlowAreaSolver
                        End If
                        SonicArea = FindSonicAreaForOutput(JN, -1.0E+30)
                    End With
                Case JctTypes.DUMP_VALVE
                    With JctObj(JN).JSpray
                        If UnitsExist(.RestrictedAreaUnits) = False And UnitsExist(.FlowAreaUnits) = True Then
                            MinArea = .CdASolver
                            If .SprayType = SprayParams.TYPE_SPARGER Then
                                ' For a sparger the total area is the per-hole value times the
                                ' hole count. For example, 0.01 with 20 holes gives 0.2.
                                MinArea = MinArea * .SpargerHolesSolver
                            End If
                        End If
                        SonicArea = FindSonicAreaForOutput(JN, .FlowOut)
                    End With
                Case JctTypes.FLOW_VENTURI
                    With JctObj(JN).JVenturi
                        If UnitsExist(.RestrictedAreaUnits) = False And UnitsExist(.FlowAreaUnits) = True Then
                            ' The venturi area comes from the input value, so it is converted to
                            ' square feet here. The other types read solver values directly.
                            MinArea = .FlowArea * Convert_To_Feet_Squared(.FlowAreaUnits)
                        End If
                        SonicArea = FindSonicAreaForOutput(JN, -1.0E+30)
                    End With
            End Select


            If SonicArea > MinArea Then
                FORMOutput.WarningLevel = 3
                FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Physical flow area is less than the sonic area at junction xxxx", JctObj(JN).Number, "", "", "") & ". " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Sonic choking probably exists but was ignored in this solution because no CdA was specified.", "", "", "", ""))
            End If
        Next J

    End Sub
#End Region

#Region "checks objects for same enthalpy, used by WarnLargeTempChng flow and pressure boundaries"
    ''' <summary>
    ''' Returns True when the junction passes or cannot be judged. False is returned only when the
    ''' two pipes' stagnation enthalpies at the junction differ beyond the 0.999 NearRealNumbers
    ''' tolerance, pipe 2 is not isothermal, and pipe 1's leg is not in the set-flow-exceeds-choked
    ''' state. Only the first two pipes at the junction are looked at.
    ''' </summary>
    Public Function CheckSameEnthalpyInOutPipes(ByRef JctIndex As Integer, ByRef IgnoreOutFlowGroupType As Boolean) As Boolean
        ' routine to check object is only checking same enthalpy for pipes in pipe junctions and orifices
        ' routine will also return true if the pipe which is having heat applied to it is isothermal.
        ' but will return true if conditions are met for solution.
        If EXE_Mode Then On Error Resume Next
        If Len(JctObj(JctIndex).JctClosedBy) > 0 Or JctObj(JctIndex).SpecialCondition = JunctionSpecialConditionParams.SPECIAL_SOLVER_SET Or
            AllPipesIsothermal Then
            CheckSameEnthalpyInOutPipes = True
            Exit Function  ' Can't tell if closed, leave; or if pipe isothermal leave.
        End If
        Dim HFindex As Integer
        Dim Pipe1Index As Integer = PipeIndexFromTag(JctObj(JctIndex).PipeNumber(1))
        Dim Pipe2Index As Integer = PipeIndexFromTag(JctObj(JctIndex).PipeNumber(2))
        Dim Pipe1Legindex As Integer
        Dim Pipe2Legindex As Integer
        ' A zero index from PipeIndexFromTag counts as a pass, so junctions with fewer than two
        ' known pipes are never flagged.
        If Pipe1Index = 0 Or Pipe2Index = 0 Then
            CheckSameEnthalpyInOutPipes = True
            Exit Function  ' Not enough information to judge, so exit with same enthalpy
        End If
        If Len(PipeObj(Pipe1Index).PipeClosedBy) > 0 Or Len(PipeObj(Pipe2Index).PipeClosedBy) > 0 Then
            CheckSameEnthalpyInOutPipes = True
            Exit Function  ' Can't tell if closed, leave
        End If
        ' When asked, a pipe in an outflow group leg on either side makes the junction pass.
        If IgnoreOutFlowGroupType Then
            HFindex = PipeObj(Pipe1Index).PipeInWhichLeg
            If SolverLegObj(HFindex).FlowGroup = CLegObject.leggroupEnum.leggroupOutflow Then
                CheckSameEnthalpyInOutPipes = True
                Exit Function  'out flow leg, leave
            End If
            HFindex = PipeObj(Pipe2Index).PipeInWhichLeg
            If SolverLegObj(HFindex).FlowGroup = CLegObject.leggroupEnum.leggroupOutflow Then
                CheckSameEnthalpyInOutPipes = True
                Exit Function  'out flow leg, leave
            End If
        End If
        ' The endpoint numbers select which end's enthalpy is read below and detect pipes meeting
        ' at the same end.
        Pipe1Legindex = SolveMod.FindPipeEndpoint(Pipe1Index, JctIndex)
        Pipe2Legindex = SolveMod.FindPipeEndpoint(Pipe2Index, JctIndex)

        If JctObj(JctIndex).JctType = JctTypes.FLOW_ORIFICE Or JctObj(JctIndex).JctType = JctTypes.PIPE_JUNCTION Then
            If (JctObj(JctIndex).SpecificJunctionType.BalanceEnergy = False) Then
                CheckSameEnthalpyInOutPipes = True
                Exit Function ' If the user has turned off balance energy then skip these tests
            End If
            If Pipe1Legindex = Pipe2Legindex Then
                CheckSameEnthalpyInOutPipes = True
                Exit Function  ' Same side of pipe, leave
            End If
        End If
        'after checking orifice and pipe junction only check on same side nodes have different enthalpy
        HFindex = PipeObj(Pipe1Index).PipeInWhichLeg
        ' Only pipe 2 is tested for an isothermal heat transfer model.
        If PipeObj(Pipe2Index).HeatTransferModel = CPipe.HeatTransModelEnum.ISOTHERMAL Then
            CheckSameEnthalpyInOutPipes = True
        ElseIf CommonNumbers.NearRealNumbers(PipeObj(Pipe1Index).OutputEnthalpyStag(Pipe1Legindex), PipeObj(Pipe2Index).OutputEnthalpyStag(Pipe2Legindex), 0.999) Then
            CheckSameEnthalpyInOutPipes = True ' We have found out that we should be checking - leave
        ElseIf SolverLegObj(HFindex).ChokeStatus = ChokeParams.SET_FLOW_EXCEEDS_CHOKED_FLOW Then
            ' there is no method of choking in these circumstances, so compute other junction
            CheckSameEnthalpyInOutPipes = True
        Else
            CheckSameEnthalpyInOutPipes = False
        End If
    End Function
#End Region ' checks objects for same enthalpy, used by WarnLargeTempChng flow and pressure boundaries

#Region " Check for reference pressure in reference junctions. Needed by Backflow Boundary Condition "

    ''' <summary>
    ''' For each fixed boundary, PSV and FCV, takes the junction's first leg (fixed boundary) or
    ''' last leg (valves). If that leg is in the inflow group, FindRefPressureAndSetFlowGroup is run
    ''' from it.
    ''' </summary>
    Public Sub CheckFlowGroupsForPressures()
        ' sets leg flow group for the leg attached to Pressure Difference Junctions as upstream outflow or inflow
        ' required for boundary condition checks. 22 June 2007
        ' first make sure the bc type in this folder is backflow, if it is not then call FindRefPressureAndSetFlowGroup with last argument > 0
        ' and pass the legindex of the leg attached to reference pressure junction.
        ' if it is then you can query the JctObj for the flow bc type and force a call if required.
        If EXE_Mode Then On Error Resume Next
        Dim LegIndex As Integer
        Dim RefPresJctIndex As Integer
        Dim SolverLegRefPres() As Integer
        Dim foundreference As Boolean
        ' first find the reference pressure junction
        For RefPresJctIndex = 1 To MaxJctIndex
            LegIndex = 0
            Select Case JctObj(RefPresJctIndex).JctType
                Case JctTypes.FIXED_BOUNDARY ' fixed bc
                    LegIndex = JctObj(RefPresJctIndex).LegsAtJct(LegParams.FIRST)

                Case JctTypes.FLOW_CONTROL_VALVE   ' f-c bc
                    ' Pressure regulating valves leave LegIndex at 0 and are skipped.
                    If SolveMod.JctIsPRV(RefPresJctIndex) Then
                        'no force call here ' flow regulator type, call only if the bc is a FrPressure
                    ElseIf SolveMod.JctIsPSV(RefPresJctIndex) Then
                        LegIndex = JctObj(RefPresJctIndex).LegsAtJct(LegParams.LAST)
                    ElseIf SolveMod.JctIsFCV(RefPresJctIndex) Then
                        LegIndex = JctObj(RefPresJctIndex).LegsAtJct(LegParams.LAST)
                    End If

            End Select
            If LegIndex > 0 Then
                ' Legs not already in the inflow group are dropped here.
                If SolverLegObj(LegIndex).FlowGroup <> CLegObject.leggroupEnum.leggroupInflow Then LegIndex = 0
            End If
            If LegIndex > 0 Then
                ' Resized for each junction so every search starts from a zeroed array with one
                ' slot per solver leg.
                ReDim SolverLegRefPres(NumSolverLegObjs)
                foundreference = FindRefPressureAndSetFlowGroup(SolverLegRefPres, LegIndex, RefPresJctIndex)
                If foundreference = True Then
                    ' check if incorrect flow group (as for outflow group we should only clear if forced because an
                    ' inflow Leg was made an OutFlowGroup earlier because leg was in an outflow loop)
                    If SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupOutflow Then
                        ' Clear incorrect flow group for all legs in loop
                        SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupInflow
                        ' note we no longer clear the legs in the references pressure as the solverlegobj has a whole set of flowgroup checks
                        ' and action for different pressure references', this may be added as an error check later.
                    End If
                End If
            End If
        Next
    End Sub
#End Region ' check for reference pressure for references junctions. Needed by Backflow Boundary Condition

End Module
