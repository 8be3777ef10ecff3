' Computes the speed of sound for a pipe under the active property database. It also checks
' whether the junction concentration and junction stagnation enthalpy iterations have converged,
' and warns after a solution where a pipe end is colder than its saturation temperature. The two
' update routines follow the same steps: save each junction's previous values, recompute them
' through the shared junction calculation, and compare new against saved using absolute and
' relative tolerances. They then combine those results according to the user's convergence type,
' refresh the iteration form, and optionally append a record to the shared SolveMod.History ring.
' All routines read and write the shared GlobalMod junction and pipe arrays, so the recalculation
' calls must run after the previous values are saved.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module SOLVMOD2

    ''' <summary>
    ''' Picks one of three methods by database source and accuracy setting and returns the result as
    ''' Single. P1 is passed ByVal, so clamping it with PressureLimit never changes the caller's
    ''' pressure.
    ''' </summary>
    Function a_sonic(ByRef Pipe As Integer, ByRef T1 As Double, ByVal P1 As Double, ByRef Z1 As Double, ByRef GAMMA As Double, ByVal Rg As Double) As Single

        Dim a_s As Single
        Dim K As Integer
        Dim H1 As Double
        Dim Pminus As Double
        Dim Pplus As Double
        Dim a_plus As Double
        Dim a_minus As Double

        ' Source 4 reads the sonic velocity directly from the steam routine at the limited
        ' pressure and the given temperature.
        If COMPDATA.SystemData.DatabaseSource = 4 Then
            P1 = PressureLimit(P1)
            a_s = CSng(SteamCalcProp(FLUID.stmcalcPropEnum.stmcalcPressure, FLUID.stmcalcPropEnum.stmcalcTemperature, FLUID.stmcalcPropEnum.stmcalcSonicVelocity, P1, T1))
        Else
            ' The a_calc shortcut from T, Z, gamma and Rg is used whenever accuracy setting 2 is
            ' chosen or the source is anything other than 2. The numerical Chempak branch below
            ' runs only for source 2 with a different accuracy setting.
            If COMPDATA.SystemData.SonicSpeedAccuracy = 2 Or COMPDATA.SystemData.DatabaseSource <> 2 Then
                a_s = CSng(a_calc(T1, Z1, GAMMA, Rg))
            Else
                P1 = PressureLimit(P1)
                '---set Chempak concentrations.
                Chempak.AFTSetConcentrations(SolveMod.NumberOfPureFluids, Pipe, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)
                Dim dP As Single
                dP = 0.01
                ' H1 is Chempak property 4 at the actual P1 and T1. It is then held fixed while
                ' the pressure is perturbed, so both neighbouring evaluations share the same value
                ' of that property.
                H1 = Chempak.AFTGetChempakPropertyPT(4, P1, T1, 0, K, 0, True, 1)
                Pminus = P1 - dP
                Pplus = P1 + dP
                ' Evaluates the same property selector at the two pressures P1 - dP and P1 + dP
                ' with H1 held constant, giving a central difference. For example, P1 = 100 gives
                ' Pminus = 99.99 and Pplus = 100.01, a pressure step of about 0.02.
                a_minus = SolveMod.ChempakPropertyFromP_Any(2, 4, Pminus, H1)
                a_plus = SolveMod.ChempakPropertyFromP_Any(2, 4, Pplus, H1)
                ' Central difference: pressure step divided by the fixed constant and by the
                ' change in the returned property, then square-rooted. Abs makes the sign of
                ' a_plus - a_minus irrelevant, so either ordering of the two results gives the
                ' same speed.
                a_s = CSng(System.Math.Sqrt(System.Math.Abs((Pplus - Pminus) / 0.0002158399718807119# / (a_plus - a_minus))))
            End If
        End If

        Return a_s

    End Function

    'Determine if concentration solution is complete
    ' find junction with max residual and pass number of max junction and residual sum of squares back to calling procedure
    Public Sub UpdateConcentrations(ByRef CConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef THIterations As Integer, ByRef CIterations As Integer, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True, Optional ByRef ShowIterateFormMessages As Boolean = False)

        Dim MaxJctAbs As Integer
        Dim MaxJctRel As Integer
        Dim j As Integer
        Dim MaxResidualAbs As Single
        Dim MaxResidualRel As Single
        Dim AbsConvergenceFlag As Boolean '10/24/11
        AbsConvergenceFlag = True
        Dim RelConvergenceFlag As Boolean '10/24/11
        RelConvergenceFlag = True
        Dim i As Integer

        CConvergenceFlag = False

        '---save junction concentrations before diluting first
        MaxResidualAbs = 0.0!
        ' Saved values must be captured before CalcJctandPipeConcentrations overwrites OutputConc.
        ' The residuals below are the difference between these saved values and the new ones.
        For j = 1 To GlobalMod.MaxJctIndex
            GlobalMod.JctObj(j).SaveRestoreConcentrations(saverestoreEnum.dataSave)
        Next j

        ' Recomputes junction and pipe concentrations in place, so after this call OutputConc
        ' holds the new iterate and GetSavedConc holds the old one.
        CalcJctandPipeConcentrations(True, True)

        ' Every fluid at every junction is tested, so a single fluid at a single junction outside
        ' tolerance clears the corresponding flag. Example: saved 0.5 and new 0.51 give an
        ' absolute residual of 0.01 and a relative residual of 0.02.
        For i = 1 To SolveMod.NumberOfPureFluids
            For j = 1 To GlobalMod.MaxJctIndex
                With GlobalMod.JctObj(j)
                    If System.Math.Abs(.OutputConc(i) - .GetSavedConc(i)) > SolveMod.AbsConcentrationTolerance Then
                        AbsConvergenceFlag = False
                    End If
                    '---RelConcentration tolerance not required if pure water (GetSavedConc could be 0)
                    If System.Math.Abs(.GetSavedConc(i)) > 0.0# Then
                        If System.Math.Abs((.OutputConc(i) - .GetSavedConc(i)) / .GetSavedConc(i)) > SolveMod.RelConcentrationTolerance Then
                            RelConvergenceFlag = False
                        End If
                    Else
                        If System.Math.Abs(.OutputConc(i) - .GetSavedConc(i)) > SolveMod.RelConcentrationTolerance Then
                            RelConvergenceFlag = False
                        End If
                    End If
                    ' Uses a strict greater-than, so if no residual exceeds zero, MaxJctAbs and
                    ' MaxJctRel stay 0 and the history stores junction 0.
                    If System.Math.Abs(.OutputConc(i) - .GetSavedConc(i)) > MaxResidualAbs Then
                        MaxResidualAbs = System.Math.Abs(.OutputConc(i) - .GetSavedConc(i))
                        MaxJctAbs = j
                    End If
                    If System.Math.Abs(.GetSavedConc(i)) > 0.0# Then
                        If System.Math.Abs((.OutputConc(i) - .GetSavedConc(i)) / .GetSavedConc(i)) > MaxResidualRel Then
                            MaxResidualRel = CSng(System.Math.Abs((.OutputConc(i) - .GetSavedConc(i)) / .GetSavedConc(i)))
                            MaxJctRel = j
                        End If
                    Else
                        If System.Math.Abs(.OutputConc(i) - .GetSavedConc(i)) > MaxResidualRel Then
                            MaxResidualRel = CSng(System.Math.Abs(.OutputConc(i) - .GetSavedConc(i)))
                            MaxJctRel = j
                        End If
                    End If
                End With
            Next j
        Next i
        ' ConcentrationType 0 needs only the absolute test, 1 only the relative, 2 either, 3 both.
        ' Any other value leaves CConvergenceFlag False.
        Select Case COMPDATA.SolutionData.ConcentrationType
            Case 0
                CConvergenceFlag = AbsConvergenceFlag ' 10/24/11
            Case 1
                CConvergenceFlag = RelConvergenceFlag '10/24/11
            Case 2
                If AbsConvergenceFlag Or RelConvergenceFlag Then
                    CConvergenceFlag = True
                End If
            Case 3
                If AbsConvergenceFlag And RelConvergenceFlag Then
                    CConvergenceFlag = True
                End If
        End Select
        ' Runs whether or not convergence was reached, before any form or history update.
        UpdateDynamicMixtureFlags()

        If UpdateIterations Then
            With GlobalMod.FORMIterate
                ' Only the concentration residuals are new here; the pressure, temperature and
                ' flow columns are passed back from the form's current text, so they show
                ' unchanged.
                SolveMod.UpdateFormIterate(SolveMod.TotalPIterations, SolveMod.TotalTHIterations, (SolveMod.TotalFlowIterations + FlowIterations), (SolveMod.TotalCIterations + CIterations), CommonNumbers.CSingle(.TXT_P_Out_Abs.Text, False, False), CommonNumbers.CSingle(.TXT_TH_Out_Abs.Text, False, False), CommonNumbers.CSingle(.TXT_Q_Out_Abs.Text, False, False), MaxResidualAbs, CommonNumbers.CSingle(.TXT_P_Out_Rel.Text, False, False), CommonNumbers.CSingle(.TXT_TH_Out_Rel.Text, False, False), CommonNumbers.CSingle(.TXT_Q_Out_Rel.Text, False, False), MaxResidualRel)
                ' A cancel leaves before the history record is written, so the canceled iteration
                ' has no entry.
                If SolveMod.CancelSolver() = -1 Then Exit Sub
                If COMPDATA.SolutionData.KeepHistory = True Then
                    ' HistoryNumber is incremented first and then wrapped, so the ring holds
                    ' entries 1 to 10000 and the 10001st record overwrites entry 1.
                    SolveMod.HistoryNumber = SolveMod.HistoryNumber + 1 ' keep track of # of entries
                    If SolveMod.HistoryNumber > 10000 Then SolveMod.HistoryNumber = 1
                    With SolveMod.History(SolveMod.HistoryNumber)
                        .HType = "C"     'HType used to track history type in History button form
                        .Flow_Total = SolveMod.TotalFlowIterations + FlowIterations
                        .P_Total = SolveMod.TotalPIterations
                        .TH_Total = SolveMod.TotalTHIterations
                        .C_Total = SolveMod.TotalCIterations + CIterations
                        ' Local pressure and temperature counts are copied from the previous
                        ' entry. After a wrap to entry 1 there is no previous entry, so those
                        ' fields keep whatever entry 1 already held.
                        If SolveMod.HistoryNumber > 1 Then
                            .P_Local = SolveMod.History(SolveMod.HistoryNumber - 1).P_Local
                            .TH_Local = SolveMod.History(SolveMod.HistoryNumber - 1).TH_Local
                        End If
                        .MaxResAbs = MaxResidualAbs
                        .MaxResRel = MaxResidualRel
                        If MaxJctAbs > 0 Then
                            .MaxJctAbs = GlobalMod.JctObj(MaxJctAbs).Number
                        Else
                            .MaxJctAbs = 0 '1/20/12
                        End If
                        If MaxJctRel > 0 Then
                            .MaxJctRel = GlobalMod.JctObj(MaxJctRel).Number
                        Else
                            .MaxJctRel = 0
                        End If
                        ' -1 marks that this record names junctions, not pipes, as the location of
                        ' the maximum residual.
                        .MaxPipeAbs = -1
                        .MaxPipeRel = -1
                    End With
                End If
            End With
        End If
    End Sub
    'Determine if enthalpy solution (flows and TH's) is complete
    'find junction with max residual and pass number of max junction and residual sum of squares back to calling procedure

    'PT used here to cut down on TH iterations and juntions iterated
    Public Sub UpdateEnthalpies(ByRef HConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef THIterations As Integer, ByRef CIterations As Integer, ByRef FlowIterations As Integer, Optional ByRef FlowGroupTypeMax As CLegObject.leggroupEnum = CLegObject.leggroupEnum.leggroupInflow, Optional ByRef UpdateIterations As Boolean = True, Optional ByRef ShowIterateFormMessages As Boolean = False, Optional ByRef SkipIfIsothermal As Boolean = True)

        Dim JctHInPrev() As Double
        ' Sized 0 to MaxJctIndex; index 0 is never used because the junction loops start at 1.
        ReDim JctHInPrev(MaxJctIndex)

        'Check to see if all of the pipes are isothermal
        ' If so, skip enthalpy balancing and set convergence flag to true (assumes that pipe property solver has already converged)
        If SolveMod.AllPipesIsothermal And SkipIfIsothermal Then
            HConvergenceFlag = True
            Exit Sub
        End If

        Dim MaxJctAbs As Integer, MaxJctRel As Integer

        Dim MaxResidualAbs As Single, MaxResidualRel As Single
        Dim j As Integer
        Dim PipeNum As Integer
        Dim AbsConvergenceFlag As Boolean '10/24/11
        AbsConvergenceFlag = True

        Dim PipeEnthalpyEqualFlag As Boolean
        Dim RelConvergenceFlag As Boolean '10/24/11
        RelConvergenceFlag = True

        'Save the junction enthalpies before balancing enthalpies so that the level of enthalpy
        'convergence can be determined by comparing with the latest junction enthalpies
        HConvergenceFlag = False
        MaxResidualAbs = 0.0!
        For j = 1 To GlobalMod.MaxJctIndex
            JctHInPrev(j) = GlobalMod.JctObj(j).OutputEnthalpyStag
            ' For these junctions the previous value comes from the inlet end of the outlet pipe
            ' at PipeIndex(2). That keeps the comparison consistent with what CalcJctEnthalpies
            ' updates for them.
            If JctIsPRV(j) Then
                PipeNum = GlobalMod.JctObj(j).PipeIndex(2) 'This is an Outlet type pipe
                JctHInPrev(j) = GlobalMod.PipeObj(PipeNum).OutputEnthalpyStag(1) 'Only the inlet type pipes
            End If
        Next j

        ' Overwrites OutputEnthalpyStag on the junctions, so JctHInPrev must already be filled.
        CalcJctEnthalpies(SkipIfIsothermal)

        Dim JctObj As CJctCommon
        'Iterations above are ok for convergence test.
        'check for convergence
        For j = 1 To GlobalMod.MaxJctIndex
            JctObj = GlobalMod.JctObj(j)
            ' Closed junctions and junctions whose minimum flow group type is above
            ' FlowGroupTypeMax are skipped entirely. They affect neither the convergence flags nor
            ' the maximum residuals.
            If Len(JctObj.JctClosedBy) = 0 And JctMinFlowGroupType(j) <= FlowGroupTypeMax Then
                If System.Math.Abs(JctObj.OutputEnthalpyStag - JctHInPrev(j)) > SolveMod.AbsTemperatureEnthalpyTolerance Then
                    AbsConvergenceFlag = False
                End If
                ' As in the concentration test, a zero previous enthalpy falls back to comparing
                ' the plain difference against the relative tolerance.
                If System.Math.Abs(JctHInPrev(j)) > 0.0# Then
                    If System.Math.Abs((JctObj.OutputEnthalpyStag - JctHInPrev(j)) / JctHInPrev(j)) > SolveMod.RelTemperatureEnthalpyTolerance Then
                        RelConvergenceFlag = False
                    End If
                Else
                    If System.Math.Abs(JctObj.OutputEnthalpyStag - JctHInPrev(j)) > SolveMod.RelTemperatureEnthalpyTolerance Then
                        RelConvergenceFlag = False
                    End If
                End If
                If System.Math.Abs(JctObj.OutputEnthalpyStag - JctHInPrev(j)) > MaxResidualAbs Then
                    MaxResidualAbs = CSng(System.Math.Abs(JctObj.OutputEnthalpyStag - JctHInPrev(j)))
                    MaxJctAbs = j
                End If
                If System.Math.Abs(JctHInPrev(j)) > 0.0# Then
                    If System.Math.Abs((JctObj.OutputEnthalpyStag - JctHInPrev(j)) / JctHInPrev(j)) > MaxResidualRel Then
                        MaxResidualRel = CSng(System.Math.Abs((JctObj.OutputEnthalpyStag - JctHInPrev(j)) / JctHInPrev(j)))
                        MaxJctRel = j
                    End If
                Else
                    If System.Math.Abs(JctObj.OutputEnthalpyStag - JctHInPrev(j)) > MaxResidualRel Then
                        MaxResidualRel = CSng(System.Math.Abs(JctObj.OutputEnthalpyStag - JctHInPrev(j)))
                        MaxJctRel = j   'Rel.
                    End If
                End If
            End If
        Next j
        ' Same mapping as ConcentrationType: 0 absolute, 1 relative, 2 either, 3 both; any other
        ' value leaves the flag False.
        Select Case COMPDATA.SolutionData.TemperatureEnthalpyType
            Case 0
                HConvergenceFlag = AbsConvergenceFlag ' 10/24/11
            Case 1
                HConvergenceFlag = RelConvergenceFlag '10/24/11
            Case 2
                If AbsConvergenceFlag Or RelConvergenceFlag Then
                    HConvergenceFlag = True
                End If
            Case 3
                If AbsConvergenceFlag And RelConvergenceFlag Then
                    HConvergenceFlag = True
                End If
        End Select

        If HConvergenceFlag = True Then
            For j = 1 To GlobalMod.MaxJctIndex
                '---even if pipes have same inlet area as outlet area, must still check enthalpy convergence for abruptarea and pipes with unequal elevation to junction.
                If GlobalMod.JctObj(j).NumberOfPipes = 2 AndAlso (GlobalMod.JctObj(j).JctType <> 17 And GlobalMod.JctObj(j).JctType <> 15 And (GlobalMod.JctObj(j).JctType <> 1 Or GlobalMod.JctObj(j).FlowJct = 0.0#) And GlobalMod.JctObj(j).JctType <> 26) Then
                    PipeEnthalpyEqualFlag = True
                    If Not CheckSameEnthalpyInOutPipes(j, PipeEnthalpyEqualFlag) Then
                        HConvergenceFlag = False
                        Exit For
                    End If
                End If
            Next j
        End If
        '===revert to dh distance
        MaxResidualAbs = MaxResidualAbs * SolveMod.Enthalpy_Tol_Factor_Abs
        If UpdateIterations Then

            '10/19/11
            With GlobalMod.FORMIterate
                ' Only the temperature/enthalpy column gets new residuals; the pressure, flow and
                ' concentration columns are passed back from the form's current text.
                SolveMod.UpdateFormIterate(SolveMod.TotalPIterations, (SolveMod.TotalTHIterations + THIterations), (SolveMod.TotalFlowIterations + FlowIterations), SolveMod.TotalCIterations, CommonNumbers.CSingle(.TXT_P_Out_Abs.Text, False, False), MaxResidualAbs, CommonNumbers.CSingle(.TXT_Q_Out_Abs.Text, False, False), CommonNumbers.CSingle(.TXT_Concentration_Out_Abs.Text, False, False), CommonNumbers.CSingle(.TXT_P_Out_Rel.Text, False, False), MaxResidualRel, CommonNumbers.CSingle(.TXT_Q_Out_Rel.Text, False, False), CommonNumbers.CSingle(.TXT_Concentration_Out_Rel.Text, False, False))

                If SolveMod.CancelSolver() = -1 Then Exit Sub

                If COMPDATA.SolutionData.KeepHistory = True Then
                    SolveMod.HistoryNumber = SolveMod.HistoryNumber + 1 ' keep track of # of entries
                    If SolveMod.HistoryNumber > 10000 Then SolveMod.HistoryNumber = 1
                    With SolveMod.History(SolveMod.HistoryNumber)
                        .HType = "H" 'HType used to track history type in History button form
                        .Flow_Total = SolveMod.TotalFlowIterations
                        .P_Total = SolveMod.TotalPIterations
                        .TH_Total = SolveMod.TotalTHIterations + THIterations
                        .C_Total = SolveMod.TotalCIterations
                        If SolveMod.HistoryNumber > 1 Then
                            .P_Local = SolveMod.History(SolveMod.HistoryNumber - 1).P_Local
                            .TH_Local = SolveMod.History(SolveMod.HistoryNumber - 1).TH_Local
                        End If

                        .MaxResAbs = MaxResidualAbs
                        .MaxResRel = MaxResidualRel

                        If MaxJctAbs > 0 Then
                            .MaxJctAbs = GlobalMod.JctObj(MaxJctAbs).Number
                        Else
                            .MaxJctAbs = 0
                        End If
                        If MaxJctRel > 0 Then
                            .MaxJctRel = GlobalMod.JctObj(MaxJctRel).Number
                        Else
                            .MaxJctRel = 0
                        End If

                        .MaxPipeAbs = -1
                        .MaxPipeRel = -1
                    End With
                End If
            End With
        End If
    End Sub

    ' Test if fluid temperatures agree with computed fluid saturation temperatures
    Public Sub CheckSaturationConditions()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim FluidNum As Integer
        Dim ChemFlag As Boolean

        ' Source 2 checks each fluid of the mixture separately; source 4 checks one fluid, passed
        ' as fluid 0. Every other source returns without adding any warning.
        If COMPDATA.SystemData.DatabaseSource = 2 Then
            ChemFlag = True
        ElseIf COMPDATA.SystemData.DatabaseSource = 4 Then
            ChemFlag = False
        Else
            Exit Sub
        End If
        Dim CString As String
        Dim AString As String

        Dim FirstTime As Integer
        FirstTime = False
        With GlobalMod.FORMOutput.LST_GeneralWarnings
            Dim p As Double 'Gauge
            Dim T As Double ' Static Temperature
            Dim PartialP As Double
            Dim Tsatcomp As Single
            ' Pipes are visited in row order through PipeIndexFromRow, so warnings appear in the
            ' order the pipes are listed, not by internal index.
            For i = 1 To GlobalMod.MaxPipeIndex
                j = PipeIndexFromRow(i)
                '===don't perform test if flagged in sub pipe
                If SolverLegObj(GlobalMod.PipeObj(j).PipeInWhichLeg).LegType < 8 Then
                    For k = 1 To 2
                        If ChemFlag = True Then
                            For FluidNum = 1 To SolveMod.NumberOfPureFluids
                                ' Fluids with zero concentration in this pipe are skipped, so a
                                ' pure fluid produces at most one line per pipe end.
                                If GlobalMod.PipeObj(j).OutputConc(FluidNum) > 0.0# Then ' don't bother if pipe total concentration = 0
                                    Tsatcomp = GetSaturationTemperature(j, FluidNum, k, PartialP)
                                    With GlobalMod.PipeObj(j)
                                        ' Converts the stagnation pressure and temperature at end
                                        ' k to static values. The static T is what gets compared
                                        ' with the saturation temperature.
                                        GetPandTStatic(j, .OutputPressureStag(k), .OutputTemperatureStag(k), .OutputMachNumber(k), .OutputGamma(k), .OutputRg(k), p, T, -1)
                                    End With
                                    If T < Tsatcomp Then
                                        GlobalMod.FORMOutput.WarningLevel = 3
                                        'Add caption if FirstTime = False And no pipes flagged yet
                                        If FirstTime = False Then
                                            CommonControls.AddBlankLineIfNeeded(GlobalMod.FORMOutput.LST_GeneralWarnings)
                                            FirstTime = True
                                            .Items.Add("***" & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature is below the saturation line for the following", "", "", "", "") & _
                                            ":")
                                        End If
                                        CString = GlobalMod.PipeObj(j).Number
                                        AString = vbTab & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "") & " " & CString
                                        If k = 1 Then
                                            AString = AString & " " & LCase(GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "")) & ","
                                        ElseIf k = 2 Then
                                            AString = AString & " " & LCase(GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "")) & ","
                                        End If
                                        AString = AString & " " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Fluid", "", "", "", "") & ", " & " " & _
                                        FLUID.GetFluidAlias(SolveMod.PureFluidNames(FluidNum)) & ", "
                                        AString = AString & " " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Actual Temperature", "", "", "", "") & " = " & _
                                        ConvertTemperature(T, "", COMPDATA.ParameterData.PreferredUnits(7)) & " " & COMPDATA.ParameterData.PreferredUnits(7) & ", "
                                        AString = AString & " " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Saturated Temperature", "", "", "", "") & " = " & _
                                         ConvertTemperature(Tsatcomp, "", COMPDATA.ParameterData.PreferredUnits(7)) & " " & COMPDATA.ParameterData.PreferredUnits(7) & ", "
                                        ' The partial pressure returned by
                                        ' GetSaturationTemperature is shown in preferred pressure
                                        ' units (index 6); temperatures above use index 7.
                                        AString = AString & " " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Partial Pressure", "", "", "", "") & " = " & ConvertPressure(PartialP, "", COMPDATA.ParameterData.PreferredUnits(6), -1) & " " & COMPDATA.ParameterData.PreferredUnits(6)
                                        ' The inner With on the pipe has already ended, so .Items
                                        ' here refers to the outer warnings list.
                                        .Items.Add(AString)
                                    End If
                                End If
                            Next FluidNum
                        Else
                            ' Fluid argument 0 asks for the saturation temperature of the single
                            ' database fluid; PartialP is filled but not reported in this branch.
                            Tsatcomp = GetSaturationTemperature(j, 0, k, PartialP)
                            With GlobalMod.PipeObj(j)
                                GetPandTStatic(j, .OutputPressureStag(k), .OutputTemperatureStag(k), .OutputMachNumber(k), .OutputGamma(k), .OutputRg(k), p, T, -1)
                            End With
                            ' In this branch a warning also needs the saturation temperature to
                            ' exceed the value from GetSpecialOutputFlags(4, True); otherwise the
                            ' end is not flagged even when T is lower.
                            If T < Tsatcomp And Tsatcomp > COMMON.GetSpecialOutputFlags(4, True) Then
                                GlobalMod.FORMOutput.WarningLevel = 3
                                'Add caption if FirstTime = False And no pipes flagged yet
                                If FirstTime = False Then
                                    CommonControls.AddBlankLineIfNeeded(GlobalMod.FORMOutput.LST_GeneralWarnings)
                                    FirstTime = True
                                    .Items.Add("***" & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "") & "*** " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature is below the saturation line for the following", "", "", "", "") & _
                                    ":")
                                End If
                                CString = GlobalMod.PipeObj(j).Number
                                AString = vbTab & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "") & " " & CString

                                If k = 1 Then
                                    AString = AString & " " & LCase(GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "")) & ","
                                ElseIf k = 2 Then
                                    AString = AString & " " & LCase(GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "")) & ","
                                End If

                                AString = AString & " " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Actual Temperature", "", "", "", "") & " = " & _
                                 ConvertTemperature(T, "", COMPDATA.ParameterData.PreferredUnits(7)) & " " & COMPDATA.ParameterData.PreferredUnits(7) & ", "

                                AString = AString & " " & GlobalMod.LanguageObj.GetLangString(GlobalMod.LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Saturated Temperature", "", "", "", "") & " = " & _
                                        ConvertTemperature(Tsatcomp, "", COMPDATA.ParameterData.PreferredUnits(7)) & " " & COMPDATA.ParameterData.PreferredUnits(7)
                                .Items.Add(AString)
                            End If
                        End If
                    Next k
                End If
            Next i

        End With

    End Sub
End Module
