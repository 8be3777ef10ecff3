' Checks multi-fluid results for junctions whose flows are given in standard or normal units,
' tests a junction's streams for differing concentrations, finds the lowest leg flow group at a
' junction, and turns a valve's Cv or Kv into a solver K factor for a given mass flow. The K
' factor routine reads pressures, temperatures and density from the pipe outputs beside the
' junction, chooses flow coefficients by junction type, then solves for the downstream static
' pressure. It refreshes stream properties from that pressure, writes FR and ReV back onto the
' valve object, and forms K from the pressure drop. All routines work on the shared JctObj,
' PipeObj, SolverLegObj and SolutionData state, so they must run after the solver has filled the
' pipe outputs.
#Region "Imports"

Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

#End Region

Partial Module SOLVMOD2

#Region "Shared Variables"
#End Region

    ''' <summary>
    ''' Posts a critical warning for each source, pump or control valve junction whose flow is set
    ''' in standard or normal units but whose first pipe's solved mass flow does not match that
    ''' setting once the pipe's concentrations are applied. Runs only for DatabaseSource 2, more
    ''' than one project fluid, and a concentration balance.
    ''' </summary>
    Public Sub CheckDynamicMixtureOutflow()

        If SystemData.DatabaseSource <> 2 Then Return
        If SystemData.NumberOfProjectFluids <= 1 Then Return
        If SolutionData.ConcentrationBalance = False Then Return

        ' ErrorCount works as a flag: it is 0 until the first warning and -1 after, so
        ' AddBlankLineIfNeeded is called once per run, not once per warning.
        Dim ErrorCount As Integer = 0
        Dim JctIndex As Integer
        Dim Head As Single
        Dim Rows As Integer
        Dim HeadUnits As String
        Dim Flow1, Flow2 As Single
        Dim PipeIndex As Integer

        ' Junctions are visited in row order through JctIndexFromRow, so warnings appear in that
        ' order.
        For Rows = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(Rows)

            Select Case JctObj(JctIndex).JctType
                Case CJctCommon.jctTypeEnum.jctSOURCE 'find problem cases
                    HeadUnits = JctObj(JctIndex).JFlowKnown.FlowUnits

                    ' Only a known-flow source placed in the middle of a pipe, with standard or
                    ' normal units and no special condition, is checked.
                    If JctObj(JctIndex).JFlowKnown.Position = CStreamData.streamPositionEnum.MiddleOfPipe _
                    And IsStdNormFlow(HeadUnits) _
                    And JctObj(JctIndex).SpecialCondition = CJctCommon.jctSpecialConditionEnum.specialconditionNone Then 'special case-get correct data

                        ' The junction's first connected pipe carries the flow that is compared
                        ' with the setting.
                        PipeIndex = JctObj(JctIndex).PipeIndex(1)

                        'get actual flow
                        Flow1 = PipeObj(PipeIndex).OutputFlowPipe

                        'get desired flow
                        AFTSetConcentrations(NumberOfPureFluids, PipeIndex, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)

                        ' Flow2 is taken only after AFTSetConcentrations has run for this pipe, so
                        ' any conversion factor that depends on the set concentrations sees this
                        ' pipe's; swapping the two calls would change that.
                        Flow2 = Convert_To_lbm_s(HeadUnits) * JctObj(JctIndex).JFlowKnown.Flow

                        ' A mismatch beyond the 0.99999 tolerance sets WarningLevel 3 and adds a
                        ' line to the general warnings list.
                        If NearRealNumbers(Flow1, Flow2, 0.99999) = False Then
                            FORMOutput.WarningLevel = 3
                            If ErrorCount = 0 Then
                                Call AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                ErrorCount = -1
                            End If

                            ' The xxxx and yyyy placeholders in the message are filled with the
                            ' junction's number and name and with the flow units.
                            FORMOutput.LST_GeneralWarnings.Items.Add("***" _
                                & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") _
                                & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES,
                                                                  "Junction xxxx uses normal or standard flow units like yyyy in a flow path with dynamic gas mixing. Flows cannot be calculated accurately unless GSC module is used.", JctObj(JctIndex).NumberAndName(False, 1, True), HeadUnits, "", ""))

                        End If
                    End If

                ' A pump is checked only if it is a flow-head pump, using its design flow, or a
                ' flow-control pump that is currently controlling, using its control value; any
                ' other pump leaves the Select.
                Case CJctCommon.jctTypeEnum.jctPUMP
                    If JctObj(JctIndex).JPump.PumpType = CPump.pumpTypeEnum.FlowHead Then
                        HeadUnits = JctObj(JctIndex).JPump.DesignFlowHeadUnits
                        Head = JctObj(JctIndex).JPump.DesignFlowHead

                    ElseIf JctObj(JctIndex).JPump.IsControlFlowPump And JctObj(JctIndex).JPump.IsPumpControlling Then
                        HeadUnits = JctObj(JctIndex).JPump.ControlUnits
                        Head = JctObj(JctIndex).JPump.ControlValue

                    Else
                        Exit Select
                    End If

                    If IsStdNormFlow(HeadUnits) _
                    And JctObj(JctIndex).SpecialCondition = CJctCommon.jctSpecialConditionEnum.specialconditionNone Then 'special case-get correct data

                        PipeIndex = JctObj(JctIndex).PipeIndex(1)

                        'get actual flow
                        Flow1 = PipeObj(PipeIndex).OutputFlowPipe

                        'get desired flow
                        AFTSetConcentrations(NumberOfPureFluids, PipeIndex, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)

                        ' Head holds a flow value here, taken from the pump's design or control
                        ' setting.
                        Flow2 = Convert_To_lbm_s(HeadUnits) * Head

                        If NearRealNumbers(Flow1, Flow2, 0.99999) = False Then
                            FORMOutput.WarningLevel = 3
                            If ErrorCount = 0 Then
                                Call AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                ErrorCount = -1
                            End If
                            FORMOutput.LST_GeneralWarnings.Items.Add("***" _
                                & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") _
                                & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES,
                                                                  "Junction xxxx uses normal or standard flow units like yyyy in a flow path with dynamic gas mixing. Flows cannot be calculated accurately unless GSC module is used.", JctObj(JctIndex).NumberAndName(False, 1, True), HeadUnits, "", ""))

                        End If
                    End If

                ' Only full-flow control valves are checked, against their control value.
                Case CJctCommon.jctTypeEnum.jctcontrolvalve
                    HeadUnits = JctObj(JctIndex).JControlValve.ControlUnits

                    If JctObj(JctIndex).JControlValve.ValveType = CControlValve.CtrlValveTypeEnum.fullflow _
                    And IsStdNormFlow(HeadUnits) _
                    And JctObj(JctIndex).SpecialCondition = CJctCommon.jctSpecialConditionEnum.specialconditionNone Then 'special case-get correct data

                        PipeIndex = JctObj(JctIndex).PipeIndex(1)

                        'get actual flow
                        Flow1 = PipeObj(PipeIndex).OutputFlowPipe

                        'get desired flow
                        AFTSetConcentrations(NumberOfPureFluids, PipeIndex, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)

                        Flow2 = Convert_To_lbm_s(HeadUnits) * JctObj(JctIndex).JControlValve.ControlValue

                        If NearRealNumbers(Flow1, Flow2, 0.99999) = False Then
                            FORMOutput.WarningLevel = 3
                            If ErrorCount = 0 Then
                                Call AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                ErrorCount = -1
                            End If
                            FORMOutput.LST_GeneralWarnings.Items.Add("***" _
                                & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING", "", "", "", "") _
                                & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES,
                                                                  "Junction xxxx uses normal or standard flow units like yyyy in a flow path with dynamic gas mixing. Flows cannot be calculated accurately unless GSC module is used.", JctObj(JctIndex).NumberAndName(False, 1, True), HeadUnits, "", ""))

                        End If
                    End If

                ' No other junction type is checked.
                Case Else

            End Select

        Next Rows

    End Sub

    ''' <summary>
    ''' Returns True once any two inflowing streams at the junction differ in any fluid's
    ''' concentration by a relative amount above 1e-5. A leg counts as inflowing when the sign of
    ''' its signed entry matches the sign of its flow and it is not a placeholder. For a leg ending
    ''' at the junction, the leg's last pipe is used; for a leg starting there, its first pipe.
    ''' FirstValue resets to -1 for each fluid, so the first inflowing pipe is the reference. For
    ''' example, 0.5 against 0.50001 gives a change of about 2e-5 and returns True. Normal junctions
    ''' with positive FlowJct also compare against Concentration_BranchInFlow.
    ''' </summary>
    Private Function JctIsDynamicMixture(ByRef JctIndex As Integer) As Boolean
        Dim J As Integer
        Dim K As Integer
        Dim LegIndex As Integer
        Dim PipeIndex As Integer
        Dim FirstValue As Double
        Dim Tolerance As Single = 0.00001
        Dim Change As Single

        JctIsDynamicMixture = False

        If SolutionData.ConcentrationBalance = False Then Exit Function

        With JctObj(JctIndex)
            For J = 1 To NumberOfPureFluids
                FirstValue = -1

                For K = 1 To .NumLegsAtJct
                    LegIndex = .LegsAtJct(K)
                    If Sign(.LegsAtJctSigned(K)) = Sign(SolverLegObj(LegIndex).FlowLeg) And SolverLegObj(LegIndex).LegType < CLegObject.legtypeEnum.legPlaceholder Then
                        If (.LegsAtJctSigned(K) > 0) Then
                            PipeIndex = SolverLegObj(LegIndex).LastPipeIndex(False)
                        Else
                            PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                        End If

                        If FirstValue < 0 Then
                            FirstValue = PipeObj(PipeIndex).OutputConc(J)
                        Else
                            ' The change is relative to the other pipe's concentration, and
                            ' becomes absolute when that concentration is zero, which avoids a
                            ' division by zero.
                            If PipeObj(PipeIndex).OutputConc(J) > 0 Then
                                Change = Abs((FirstValue - PipeObj(PipeIndex).OutputConc(J)) / PipeObj(PipeIndex).OutputConc(J))
                            Else
                                Change = Abs(FirstValue - PipeObj(PipeIndex).OutputConc(J))
                            End If
                            If Change > Tolerance Then
                                JctIsDynamicMixture = True
                                Exit Function
                            End If
                        End If
                    End If
                Next K

                If .JctType = CJctCommon.jctTypeEnum.jctNORMAL And JctObj(JctIndex).FlowJct > 0 Then
                    'First section checks to see if branch inflows are mixed, or have mixed into an outlet pipe.
                    If FirstValue >= 0 Then 'if outlet flow has dynamic mixing.
                        'now see if branch outflows match outlet flow
                        If Concentration_BranchInFlow(JctIndex, J) > 0 Then
                            Change = Abs((FirstValue - Concentration_BranchInFlow(JctIndex, J)) / Concentration_BranchInFlow(JctIndex, J))
                        Else
                            Change = Abs(FirstValue - Concentration_BranchInFlow(JctIndex, J))
                        End If
                        If Change > Tolerance Then
                            JctIsDynamicMixture = True
                            Exit Function
                        End If
                    End If
                End If
            Next J

        End With
    End Function

    ''' <summary>
    ''' A junction with no legs takes the flow group of the leg that contains it. Otherwise the
    ''' result starts at leggroupOutflow and drops to the smallest enum value among the junction's
    ''' legs, so it never exceeds leggroupOutflow. The result depends on the enum's numeric order.
    ''' </summary>
    Function JctMinFlowGroupType(ByRef JctIndex As Integer) As CLegObject.leggroupEnum
        Dim I As Integer
        Dim LegIndex As Integer
        Dim MinFlowGroup As CLegObject.leggroupEnum

        With JctObj(JctIndex)
            If .NumLegsAtJct = 0 Then
                MinFlowGroup = SolverLegObj(.JctInWhichLeg).FlowGroup
            Else
                MinFlowGroup = CLegObject.leggroupEnum.leggroupOutflow
                For I = 1 To .NumLegsAtJct
                    LegIndex = .LegsAtJct(I)
                    If SolverLegObj(LegIndex).FlowGroup < MinFlowGroup Then
                        MinFlowGroup = SolverLegObj(LegIndex).FlowGroup
                    End If
                Next I
            End If

        End With
        JctMinFlowGroupType = MinFlowGroup

    End Function

    Public Function K_From_Cv_Or_Kv_Arrow(ByRef JctIndex As Integer, ByRef mdot As Double, Optional ByRef Cv1 As Single = -1, Optional ByRef Xt1 As Single = -1) As Single
        'returns solver units (ft^4-s^2/lbm) K factor for Valve type junctions

        'Inputs
        '*  JctIndex  = Junction number being fitted
        '* mdot      = mass flow rate through the pipe & valve

        'Returns the new K-factor

        Dim P1Static As Double
        ' Xt is the upstream gamma divided by 1.4, and XtLocal is the valve's own factor; their
        ' product caps the fractional pressure drop below.
        Dim Xt, XtLocal As Double
        Dim n As Integer
        ' GetPandTStatic fills Dummya and Dummyb with the upstream static pressure and
        ' temperature; later Dummya is the inlet pressure in the turbulent cubic and Dummyb the
        ' temperature in the laminar formula.
        Dim Dummya As Double
        Dim Dummyb As Double
        ' p0 ends up as the downstream pressure and P1 as the upstream stagnation pressure; K is
        ' formed from P1 minus p0.
        Dim p0 As Double
        Dim rho1 As Double
        Dim Cv, Kv As Double
        Dim A, B As Double
        Dim FR As Single
        Dim FL, Fd, Fp As Single
        Dim IsCritical As Boolean
        Dim ValveIDsolver As Single
        Dim ReV As Single
        Dim PipeIndex As Integer
        Dim PipeIndexDummy As Integer
        Dim PropPipeIndex As Integer
        Dim KPipeIndex As Integer
        Dim PrimaryPressure As Double
        Dim PrimaryEnd As Integer
        Dim N6 As Double
        Dim NewTStatic, Temp As Double
        Dim P1 As Double
        Dim dumma As Double
        Dim HStag As Double
        Dim MachNum, ZFactor, GammaVal As Double
        Dim FT, FRLam As Single
        Dim PRatio As Double

        With JctObj(JctIndex)

            ' Zero flow returns 0 before anything divides by mdot squared.
            If mdot = 0 Then
                K_From_Cv_Or_Kv_Arrow = 0
                Exit Function
            End If

            'if inflow, get inlet & outlet Press & Temp-both pipes if NOT control valve, just outlet pipe for CV
            If mdot > 0 Then

                ' With positive flow, pipe 1 is upstream of the valve.
                PipeIndex = JctObj(JctIndex).PipeIndex(1)

                ' A blocked-discharge relief valve takes its downstream pressure from P_Exit, with
                ' static pressure equal to it.
                If ReliefValveType(JctIndex) = CJctCommon.reliefValveTypeEnum.BlockedDischarge Then
                    IsCritical = False
                    p0 = P_Exit(JctIndex)
                    P1Static = p0

                ' With two pipes, pipe 2 is downstream; its stagnation pressure at the junction
                ' end gives p0, and PStatic converts it to a static starting value.
                ElseIf .NumberOfPipes = 2 Then
                    IsCritical = False
                    PipeIndexDummy = JctObj(JctIndex).PipeIndex(2)
                    n = FindPipeEndpoint(PipeIndexDummy, JctIndex)
                    Dim pipe As CPipe = PipeObj(PipeIndexDummy)
                    p0 = pipe.OutputPressureStag(n)
                    P1Static = PStatic(PipeIndexDummy, p0, pipe.OutputMachNumber(n), pipe.OutputGamma(n), pipe.OutputRg(n), pipe.OutputTemperatureStag(n), pipe.OutputTemperatureStatic(n), -1)
                    pipe = Nothing

                Else
                    ' A single-pipe valve uses the junction's own output stagnation pressure as
                    ' the downstream side.
                    IsCritical = False
                    p0 = .OutputPressureStag
                    P1Static = p0
                End If

                ' A zero downstream pressure returns 0 rather than forming K from it.
                If p0 = 0 Then
                    K_From_Cv_Or_Kv_Arrow = 0
                    Exit Function
                End If

                With PipeObj(PipeIndex)

                    n = FindPipeEndpoint(PipeIndex, JctIndex)
                    P1 = .OutputPressureStag(n)

                    '*** OK now calc density
                    GetPandTStatic(PipeIndex, P1, .OutputTemperatureStag(n), .OutputMachNumber(n), .OutputGamma(n), .OutputRg(n), Dummya, Dummyb, -1)

                    rho1 = DensityFromPT(PipeIndex, n)

                    ' For example, a gamma of 1.4 gives Xt 1, and 1.3 gives about 0.929.
                    Xt = .OutputGamma(n) / 1.4
                End With
                If P1 = 0 Then
                    K_From_Cv_Or_Kv_Arrow = 0
                    Exit Function
                End If

            Else 'flow is from the outlet side of the valve
                ' With reverse flow, pipe 1 becomes the downstream side, and pipe 2, if present,
                ' is upstream.
                PipeIndexDummy = JctObj(JctIndex).PipeIndex(1)
                IsCritical = False
                If .NumberOfPipes = 2 Then
                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                    n = FindPipeEndpoint(PipeIndex, JctIndex)
                    With PipeObj(PipeIndex)
                        P1 = .OutputPressureStag(n)
                        rho1 = DensityFromPT(PipeIndex, n)
                        Temp = .OutputTemperatureStag(n)
                        GetPandTStatic(PipeIndex, P1, Temp, .OutputMachNumber(n), .OutputGamma(n), .OutputRg(n), Dummya, Dummyb, -1)

                        Xt = .OutputGamma(n) / 1.4
                    End With
                Else
                    ' With reverse flow and one pipe, upstream conditions come from the junction
                    ' itself; PipeIndex 0 marks that no upstream pipe exists, and the stagnation
                    ' values are used directly as static values.
                    PipeIndexDummy = JctObj(JctIndex).PipeIndex(1)
                    P1 = .OutputPressureStag
                    Dummya = P1
                    PipeIndex = 0
                    Temp = .OutputTemperatureStag
                    Dummyb = Temp
                End If
                If P1 = 0 Then
                    K_From_Cv_Or_Kv_Arrow = 0
                    Exit Function
                End If

                With PipeObj(PipeIndexDummy)
                    n = FindPipeEndpoint(PipeIndexDummy, JctIndex)

                    p0 = .OutputPressureStag(n)
                    P1Static = PStatic(PipeIndexDummy, p0, .OutputMachNumber(n), .OutputGamma(n), .OutputRg(n), .OutputTemperatureStag(n), .OutputTemperatureStatic(n), -1)
                End With

                If p0 = 0 Then
                    K_From_Cv_Or_Kv_Arrow = 0
                    Exit Function
                End If

                ' Density comes from the upstream pipe when there is one, otherwise from rho at
                ' the junction's pressure and temperature with pipe 1's index; a STMCALC_ERROR
                ' returns 0.
                If PipeIndex > 0 Then
                    n = FindPipeEndpoint(PipeIndex, JctIndex)
                    rho1 = DensityFromPT(PipeIndex, n)
                Else
                    n = FindPipeEndpoint(PipeIndexDummy, JctIndex)
                    rho1 = rho(PipeIndexDummy, Dummya, Dummyb, -1, -1)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                        K_From_Cv_Or_Kv_Arrow = 0
                        Exit Function
                    End If
                    Xt = PipeObj(PipeIndexDummy).OutputGamma(n) / 1.4
                End If
            End If

            'figure out Cv (or Kv) and Xt here, and then FL, Fd, and Fp as well
            'once density, etc. are figured out, can either assume critical or
            'non-critical, and then iterate

            If .JctType = CJctCommon.jctTypeEnum.jctVALVE Then
                ' A Kv input is scaled by its multiplier and converted to Cv, so all later
                ' formulas work in Cv.
                If .JValve.LossType = CValve.lossCalcMethodEnum.lbyKv Then
                    Kv = .JValve.LossValue(diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                    Cv = Kv_To_Cv(CSng(Kv))
                Else
                    Cv = .JValve.LossValue(diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                End If 'set flow coefficients
                XtLocal = .JValve.XT(diaChangeEnum.diaSolver)
                Fp = .JValve.FP
                Fd = .JValve.FD
                FL = .JValve.FL * .JValve.FLMultiplier

                ' When the piping factor Fp is not 1, the Xtp value replaces Xt for the valve.
                If Fp <> 1 Then XtLocal = .JValve.XtpSolver

                ' The valve ID comes from the valve's own ID times its multiplier, else the
                ' upstream pipe's reduced ID, else the other pipe's; dividing by 0.08333333 turns
                ' 0.5 into about 6.
                If .JValve.IDSolver > 0 Then
                    ValveIDsolver = .JValve.IDSolver * .JValve.IDMultiplier / 0.08333333
                ElseIf PipeIndex > 0 Then
                    ValveIDsolver = PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf PipeIndexDummy > 0 Then
                    ValveIDsolver = PipeObj(PipeIndexDummy).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                End If

            ElseIf .JctType = CJctCommon.jctTypeEnum.jctVALVECHECK Then
                If .JCheckValve.LossType = CValve.lossCalcMethodEnum.lbyKv Then
                    Kv = .JCheckValve.LossValue(diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    Cv = Kv_To_Cv(CSng(Kv))
                Else
                    Cv = .JCheckValve.LossValue(diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                End If 'set flow coefficients
                XtLocal = .JCheckValve.XtSolver
                Fp = .JCheckValve.FP
                Fd = .JCheckValve.FD
                FL = .JCheckValve.FL * .JCheckValve.FLMultiplier

                If Fp <> 1 Then XtLocal = .JCheckValve.XtpSolver

                If .JCheckValve.IDSolver > 0 Then
                    ValveIDsolver = .JCheckValve.IDSolver * .JCheckValve.IDMultiplier / 0.08333333
                ElseIf PipeIndex > 0 Then
                    ValveIDsolver = PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf PipeIndexDummy > 0 Then
                    ValveIDsolver = PipeObj(PipeIndexDummy).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                End If


            ElseIf .JctType = CJctCommon.jctTypeEnum.jctVALVERELIEF Then
                Select Case .JReliefValve.LossType
                    Case CValve.lossCalcMethodEnum.lbyKv
                        Kv = .JReliefValve.LossValue(diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                        Cv = Kv_To_Cv(CSng(Kv))
                    Case CValve.lossCalcMethodEnum.lbyCvArray, CValve.lossCalcMethodEnum.Constant
                        ' A balanced relief valve gets Cv from the primary pipe's static pressure:
                        ' MaxCv above overpressure, else a line from (blowdown, 0) to
                        ' (overpressure, MaxCv) or table data. For example, blowdown 100,
                        ' overpressure 110 and MaxCv 50 give A 5, B -500, and 105 gives Cv 25.
                        ' PipeIndex is overwritten with pipe 1 here, and the ID fallback and
                        ' property pipe choice read it later.
                        If .JReliefValve.Balanced Then 'need to use primary pipe pressure to determine Cv
                            PipeIndex = JctObj(JctIndex).PipeIndex(1)
                            PrimaryEnd = FindPipeEndpoint(PipeIndex, JctIndex)
                            PrimaryPressure = PipeObj(PipeIndex).OutputPressureStatic(PrimaryEnd)
                            If PrimaryPressure > .JReliefValve.PrOverpressure Then
                                Cv = .JReliefValve.MaxCv
                            Else
                                If .JReliefValve.VariableDataType = CRelief.variableDataTypeEnum.Pressure Then
                                    GetStraightLineEqn(.JReliefValve.PrBlowdown, 0, .JReliefValve.PrOverpressure, .JReliefValve.MaxCv, A, B)
                                    Cv = PrimaryPressure * A + B
                                Else
                                    Cv = .JReliefValve.RawDataSetCv.GetInterpolatedValueSolverUnits(CSng(PrimaryPressure), 1, False, 0, False, False, False)
                                End If
                            End If
                        End If
                    Case Else
                        Cv = .JReliefValve.LossValue(diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                End Select 'set flow coefficients
                XtLocal = .JReliefValve.XtSolver
                Fp = .JReliefValve.FP
                Fd = .JReliefValve.FD
                FL = .JReliefValve.FL * .JReliefValve.FLMultiplier

                If Fp <> 1 Then XtLocal = .JReliefValve.XtpSolver

                If .JReliefValve.IDSolver > 0 Then
                    ValveIDsolver = .JReliefValve.IDSolver * .JReliefValve.IDMultiplier / 0.08333333
                ElseIf PipeIndex > 0 Then
                    ValveIDsolver = PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf PipeIndexDummy > 0 Then
                    ValveIDsolver = PipeObj(PipeIndexDummy).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                End If

            ' Control valves always use their full-open loss and Xt, with FL and Fd fixed at 1.
            ElseIf .JctType = CJctCommon.jctTypeEnum.jctcontrolvalve Then
                If .JControlValve.LossType = CValve.lossCalcMethodEnum.lbyKv Then
                    Kv = .JControlValve.FullOpenLoss
                    Cv = Kv_To_Cv(CSng(Kv))
                Else
                    Cv = .JControlValve.FullOpenLoss
                End If 'set flow coefficients
                XtLocal = .JControlValve.FullOpenXt
                Fp = .JControlValve.FP
                If Fp <> 1 Then XtLocal = .JControlValve.XtpSolver
                Fd = 1 'set for Cd always=1
                FL = 1

                If .JControlValve.IDSolver > 0 Then
                    ValveIDsolver = .JControlValve.IDSolver / 0.08333333
                ElseIf PipeIndex > 0 Then
                    ValveIDsolver = PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                ElseIf PipeIndexDummy > 0 Then
                    ValveIDsolver = PipeObj(PipeIndexDummy).IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                End If
            End If
            N6 = 63.3

        End With

        ' Zero FL or Fd is replaced by 1, so 0.026 / FL and later uses get no zero factor.
        If FL = 0 Then FL = 1
        If Fd = 0 Then Fd = 1

        ' Properties come from PipeIndexDummy when set, else from PipeIndex.
        If PipeIndexDummy > 0 Then
            PropPipeIndex = PipeIndexDummy
        Else
            PropPipeIndex = PipeIndex
        End If

        If IsCritical = False Then
            'need to check if choked
            'calc Reynolds Number for valve
            ReV = ReynoldsValve(JctIndex, mdot)
            ' Above a valve Reynolds number of 10000, the turbulent cubic is used; otherwise the
            ' laminar and transitional formula is used.
            If ReV > 10000.0# Then

                'if turbulent, use cubic equation
                Dim EEE As Double = 1 - 2 / (3 * Xt * XtLocal) + 1 / (3 * Xt * XtLocal) ^ 2
                ' EEE to HHH are the cubic's coefficients; the root is where DDD times the cubic
                ' in pressure equals EE, the squared hourly mass flow.
                Dim FFF As Double = -1 + 4 / (3 * Xt * XtLocal) - 1 / (3 * (Xt * XtLocal) ^ 2)
                Dim GGG As Double = -2 / (3 * Xt * XtLocal * Dummya) + 1 / (3 * Dummya * (Xt * XtLocal) ^ 2)
                Dim HHH As Double = -1 / (3 * Xt * XtLocal * Dummya) ^ 2
                Dim DDD As Double = rho1 * (Cv * N6 * Fp) ^ 2
                Dim EE As Double = (mdot * 3600) ^ 2 'note: EE contains conversion from lbm/s to lbm/hr
                Dim Count As Long = 100000
                Dim IterCount As Long = 0
                Dim RR As Double = 1
                Dim Tolerance As Double = 0.00001
                Dim SaveP As Double
                Dim POld As Double
                Dim FofP As Double
                Dim dFdP As Double
                ' A starting static pressure outside zero up to the inlet static value is replaced
                ' by 90% of the inlet, so 100 becomes 90.
                If (P1Static <= 0 Or P1Static > Dummya) Then
                    P1Static = Dummya * 0.9
                End If
                SaveP = P1Static
                Dim Counter As Integer = 0
                ' The outer loop runs at most twice; if the first Newton pass goes non-positive or
                ' exceeds 100000 iterations, it restarts once from Dummya times SONIC_MACH_NUMBER.
                Do
                    Counter = Counter + 1
                    Do Until RR < Tolerance Or IterCount > Count
                        IterCount = IterCount + 1
                        POld = SaveP
                        FofP = DDD * (EEE * Dummya + FFF * SaveP + GGG * SaveP ^ 2 + HHH * SaveP ^ 3) - EE
                        dFdP = DDD * (FFF + GGG * 2 * SaveP + HHH * 3 * SaveP ^ 2)

                        ' The Newton step is damped to 10%: from 90 with a full step to 80, the
                        ' new value is 89. The loop stops when the relative step is below 1e-5.
                        SaveP = SaveP - FofP / dFdP
                        SaveP = POld + (SaveP - POld) * 0.1
                        RR = Abs((SaveP - POld) / POld)
                    Loop
                    If Counter = 1 And (SaveP <= 0 Or IterCount > Count) Then
                        IterCount = 0
                        SaveP = Dummya * SONIC_MACH_NUMBER
                        RR = 1
                    Else
                        Exit Do
                    End If
                Loop
                P1Static = SaveP
                ' The fractional drop is capped at Xt*XtLocal: with inlet 100 and a cap of 0.7, a
                ' result of 50 stays, but 20 becomes 30.
                PRatio = (Dummya - P1Static) / Dummya
                If PRatio > Xt * XtLocal Then
                    P1Static = Dummya * (1 - Xt * XtLocal)
                End If
            Else

                'Laminar Valve Reynold's number
                Dim FP2 As Double
                Dim FR1 As Double
                Dim Term2 As Double
                Dim N2 As Double
                Dim Term1 As Single
                Dim FRn As Single

                ' These constants feed the laminar correction; IsCritical stays False on the
                ' turbulent path.
                FP2 = 645
                Term2 = 13.7
                FR1 = 1.7
                N2 = 890

                Term1 = 1.9858532979618 / PipeObj(PropPipeIndex).OutputRg(n)

                ' FRn uses the N2 form when Cv per ID squared exceeds 0.016*FP2, and the FR1 power
                ' form otherwise.
                If Cv / (ValveIDsolver ^ 2) > 0.016 * FP2 Then
                    FRn = N2 / ((Cv / ValveIDsolver ^ 2) ^ 2)
                Else
                    FRn = 1 + FR1 * (Cv / (ValveIDsolver ^ 2)) ^ (2 / 3)
                End If

                ' FRLam is capped at 1; above ReV 10 the smaller of the transitional FT and FRLam
                ' is used, and below it only FRLam.
                FRLam = 0.026 / FL * Sqrt(FRn * ReV)
                If FRLam > 1 Then FRLam = 1
                If ReV > 10 Then
                    FT = 1 + 0.33 * Sqrt(FL) / (FRn ^ 0.25) * log10(ReV / 10000)
                    FR = Minimum(FT, FRLam)

                Else
                    FR = FRLam
                End If

                Dim Discriminant As Double
                ' The downstream pressure squared equals the inlet squared minus a flow term; a
                ' non-positive result marks the flow critical and zeroes P1Static and p0, so the
                ' property refresh is skipped and K uses the whole of P1.
                Discriminant = Dummya ^ 2 - Dummyb / Term1 * (mdot * 3600 / (Cv * Term2 * FR)) ^ 2
                If Discriminant > 0 Then
                    P1Static = Sqrt(Discriminant)
                Else
                    IsCritical = True
                    P1Static = 0
                    p0 = 0
                End If

            End If

            'Now recalc P1 static, since it may have changed if flow is critical,
            'to calculate the exit flow
            If PipeIndexDummy > 0 Then
                PropPipeIndex = PipeIndexDummy
            Else
                PropPipeIndex = PipeIndex
            End If
            ' The endpoint is found again because n was last set for another pipe.
            n = FindPipeEndpoint(PropPipeIndex, JctIndex)
            If IsCritical = False Then
                With PipeObj(PropPipeIndex)
                    MachNum = .OutputMachNumber(n)
                    ZFactor = .OutputZ(n)

                    GammaVal = .OutputGamma(n)
                    HStag = .OutputEnthalpyStag(n)
                    dumma = .OutputTemperatureStag(n)
                    NewTStatic = TStatic(PropPipeIndex, dumma, .OutputPressureStag(n), MachNum, GammaVal, .OutputRg(n), -1)
                End With 'pipeobj
                CalcProp_Known_Ho_P(PropPipeIndex, mdot, p0, dumma, HStag, P1Static, NewTStatic, MachNum, ZFactor, GammaVal) 'resets ZFactor, MachNum, GammaVal to incoming stream values, and Tstatic
            End If
        End If

        ' FR and ReV are stored for plain, check and relief valves only; on the turbulent path FR
        ' is never assigned in this call, so 0 is stored.
        With JctObj(JctIndex)
            Select Case JctObj(JctIndex).JctType
                Case CJctCommon.jctTypeEnum.jctVALVE : .JValve.FR = FR : .JValve.ReV = ReV
                Case CJctCommon.jctTypeEnum.jctVALVECHECK : .JCheckValve.FR = FR : .JCheckValve.ReV = ReV
                Case CJctCommon.jctTypeEnum.jctVALVERELIEF : .JReliefValve.FR = FR : .JReliefValve.ReV = ReV
            End Select
        End With

        ' PipeIndexAndEndPointForJctKFactor picks the pipe whose reduced area sets K.
        PipeIndexAndEndPointForJctKFactor(PropPipeIndex, JctIndex, KPipeIndex, n)

        'now that we have final value, recalc K-Factor
        If p0 <= 0 Then
            K_From_Cv_Or_Kv_Arrow = 2 * rho1 * (PipeObj(KPipeIndex).Area(diaChangeEnum.diaSolverReduced)) ^ 2 * P1 / (mdot ^ 2) / 2.158399718807119E-04
        ElseIf p0 > P1 Then
            K_From_Cv_Or_Kv_Arrow = 0
        Else
            K_From_Cv_Or_Kv_Arrow = (2 * rho1 * (PipeObj(KPipeIndex).Area(diaChangeEnum.diaSolverReduced)) ^ 2 * (P1 - p0)) / (mdot ^ 2) / 2.158399718807119E-04
        End If

    End Function

End Module
