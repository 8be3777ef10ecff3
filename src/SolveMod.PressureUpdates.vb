' Applies a relaxed pressure correction to each junction's stagnation pressure, then judges
' convergence by absolute and relative change under a selectable rule and reports progress to the
' iteration form and a circular history buffer. Pump pressure rises are rebuilt per solver leg by
' clearing each leg's sums and then adding each pump junction's compressor DP at that leg's
' current flow. Other helpers decide whether vapor pressure data exists for a fluid and evaluate
' per-junction coefficient polynomials. The routines share module-level state such as JctObj,
' SolverLegObj, History and the running iteration totals.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

    ''' <summary>
    ''' Each equation index maps to a junction through JctNumOfEqn, and the new pressure is the old
    ''' one minus PressureRelax times that equation's correction. For example, a pressure of 100
    ''' with relax 0.5 and correction 4 becomes 98, an absolute change of 2 and a relative change of
    ''' 2/98, about 0.0204.
    ''' </summary>
    Private Sub UpdatePressures(ByRef FVctr() As Double, ByRef PConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True)

        ' These Static values persist between calls, so the form refresh is throttled across the
        ' whole solve and not just within one call.
        Static dblLastTimer As Single
        Static PIterationCounter As Integer
        Dim MaxAbsJct As Integer
        Dim MaxRelJct As Integer
        Dim JunctionIndex As Integer
        Dim MaxAbs As Single
        Dim MaxRel As Single
        Dim AbsTolMet As Boolean
        Dim RelTolMet As Boolean
        Dim PConvergenceMetRel As Boolean
        Dim Tolerance_Rel_Temp As Single
        Dim i As Integer
        Dim Qt As Single
        Dim QAbs As Single
        Dim PT As Single
        Dim PAbs As Single
        Dim Qr As Single
        Dim Pr As Single

        AbsTolMet = True
        PConvergenceMetRel = True
        PConvergenceFlag = False
        MaxAbs = 0
        If COMPDATA.SolutionData.UseExhaustivePressureTolerance Then
            ' Exhaustive mode tightens the relative tolerance a hundredfold, so 0.0001 becomes
            ' 0.000001.
            Tolerance_Rel_Temp = RelPressureTolerance * 0.01
        Else
            Tolerance_Rel_Temp = RelPressureTolerance
        End If
        For JunctionIndex = 1 To NEQNS
            i = JctNumOfEqn(JunctionIndex)

            With GlobalMod.JctObj(i)
                .OutputPressureStag = .OutputPressureStag - PressureRelax * FVctr(JunctionIndex)
                ' A non-finite pressure stops the routine at once with an error. Junctions later
                ' in the loop keep their old pressures, and PConvergenceFlag stays False.
                If Double.IsInfinity(.OutputPressureStag) Or Double.IsNaN(.OutputPressureStag) Then
                    SolverError = SolverErrorEnum.PRESSURE_CONVERGENCE_ERROR
                    Exit Sub
                End If
                ' Make sure we did not go too low
                If (.OutputPressureStag < COMPDATA.SolutionData.PressureMinAllowed) Then
                    ' The clamp comes before the tests, so the relative change divides by the
                    ' clamped pressure, while the absolute test still uses the unclamped step.
                    .OutputPressureStag = COMPDATA.SolutionData.PressureMinAllowed
                End If

                If (System.Math.Abs(PressureRelax * FVctr(JunctionIndex)) > AbsPressureTolerance) Then
                    AbsTolMet = False
                End If
                ' When the new pressure is zero, the raw step is compared against the relative
                ' tolerance instead of a ratio, which avoids dividing by zero.
                If System.Math.Abs(.OutputPressureStag) > 0.0 Then
                    If (System.Math.Abs(PressureRelax * FVctr(JunctionIndex) / .OutputPressureStag) > Tolerance_Rel_Temp) Then
                        PConvergenceMetRel = False
                    End If
                Else
                    If (System.Math.Abs(PressureRelax * FVctr(JunctionIndex)) > Tolerance_Rel_Temp) Then
                        PConvergenceMetRel = False
                    End If
                End If
                ' The largest changes and their junctions are kept only for display and history. A
                ' junction index of 0 remains when no step was larger than zero.
                If (System.Math.Abs(PressureRelax * FVctr(JunctionIndex))) > MaxAbs Then
                    'store maximum absolute pressure change
                    MaxAbsJct = i
                    MaxAbs = System.Math.Abs(PressureRelax * FVctr(JunctionIndex))
                End If
                If System.Math.Abs(.OutputPressureStag) > 0.0 Then
                    If (System.Math.Abs(PressureRelax * FVctr(JunctionIndex) / .OutputPressureStag)) > MaxRel Then
                        'store maximum relative pressure change
                        MaxRelJct = i
                        MaxRel = System.Math.Abs(PressureRelax * FVctr(JunctionIndex) / .OutputPressureStag)
                    End If
                Else
                    If (System.Math.Abs(PressureRelax * FVctr(JunctionIndex))) > MaxRel Then
                        'store maximum relative pressure change
                        MaxRelJct = i
                        MaxRel = System.Math.Abs(PressureRelax * FVctr(JunctionIndex))
                    End If
                End If
            End With
        Next

        ' 0 uses the absolute test, 1 the relative test, 2 either one and 3 both. Any other value
        ' leaves the flag False.
        Select Case COMPDATA.SolutionData.PressureType
            Case 0
                PConvergenceFlag = AbsTolMet
            Case 1
                PConvergenceFlag = PConvergenceMetRel
            Case 2
                If AbsTolMet Or PConvergenceMetRel Then PConvergenceFlag = True
            Case 3
                If AbsTolMet And PConvergenceMetRel Then PConvergenceFlag = True
        End Select

        ' The scale factor is applied after the convergence decision, so it changes only the
        ' reported maximum.
        MaxAbs = MaxAbs * Pressure_Tol_Factor_Abs

        If UpdateIterations Then

            ' The form refreshes on the first iteration, on convergence, after more than 50
            ' iterations since the last refresh, or after more than one second.
            If PIterations > PIterationCounter + 50 Or DateAndTime.Timer > dblLastTimer + 1 Or PIterations = 1 Or PConvergenceFlag Then

                dblLastTimer = DateAndTime.Timer
                PIterationCounter = PIterations
                With GlobalMod.FORMIterate
                    ' The flow, thermal and concentration values are read back from the form and
                    ' passed through unchanged, so only the pressure fields on the form change.
                    Qt = CSingle(.TXT_Q_Out_Abs.Text)
                    QAbs = CSingle(.TXT_Q_Out_Rel.Text)
                    PT = CSingle(.TXT_TH_Out_Abs.Text)
                    PAbs = CSingle(.TXT_TH_Out_Rel.Text)
                    Qr = CSingle(.TXT_Concentration_Out_Abs.Text)
                    Pr = CSingle(.TXT_Concentration_Out_Rel.Text)
                End With

                UpdateFormIterate(TotalPIterations + PIterations, TotalTHIterations, TotalFlowIterations + FlowIterations, TotalCIterations, MaxAbs, PT, Qt, Qr, MaxRel, PAbs, QAbs, Pr)

                ' A cancel leaves before the history record is written for this iteration.
                If CancelSolver() = True Then
                    Exit Sub
                End If

                Application.DoEvents()

            End If

            If COMPDATA.SolutionData.KeepHistory = 1 Then
                ' History is a ring of 10000 entries. Number 10001 wraps to slot 1 and overwrites
                ' what that slot held.
                HistoryNumber += 1
                If HistoryNumber > 10000 Then
                    HistoryNumber = 1
                End If
                With History(HistoryNumber)
                    .HType = "P"
                    .Flow_Total = TotalFlowIterations + FlowIterations
                    .TH_Total = TotalTHIterations
                    .C_Total = TotalCIterations
                    ' TH_Local carries over from the previous entry. In slot 1 it keeps whatever
                    ' that slot already held.
                    If HistoryNumber > 1 Then
                        .TH_Local = History(HistoryNumber - 1).TH_Local
                    End If
                    .P_Total = TotalPIterations + PIterations
                    .P_Local = PIterations
                    .MaxResAbs = MaxAbs
                    .MaxResRel = MaxRel
                    If MaxAbsJct > 0 Then
                        .MaxJctAbs = GlobalMod.JctObj(MaxAbsJct).Number
                    Else
                        .MaxJctAbs = 0
                    End If
                    If MaxRelJct > 0 Then
                        .MaxJctRel = GlobalMod.JctObj(MaxRelJct).Number
                    Else
                        .MaxJctRel = 0
                    End If
                    ' Pipe fields are set to -1 because pressure entries record junctions, not
                    ' pipes.
                    .MaxPipeAbs = -1
                    .MaxPipeRel = -1
                End With
            End If

        End If

    End Sub


    ''' <summary>
    ''' The leg sums are cleared first because each pump adds to its leg's sum, and several pumps
    ''' can share one leg. Fixed-flow pumps and pumps with a control state of 4 or more add nothing
    ''' to the leg sum and only get their efficiency updated. A pump whose junction is in no leg
    ''' (index 0) also adds nothing.
    ''' </summary>
    Private Sub UpdatePumpDPArrays()
        '------------------------------------------------
        ' Update leg summation of pump DP's for flow equations
        '------------------------------------------------
        Dim j As Integer
        Dim i As Integer
        Dim JN As Integer

        'Any pump DP calculated here should also
        'be calculated at the start of the flow iterations in order to lag the pump DP by a single iteration
        'only.  Therefore - use the leg flow from the previous flow iteration.
        'Any modifications to if statements here should probably also be done in PostFlowCalculations.

        'Reset all pump DP arrays now
        ZeroPumpDPInLegs()

        For j = 1 To COMPDATA.NumberOfComponentTypes(17)
            With GlobalMod.JctPump(j).JPump
                JN = .ParentJctIndex
                'If junction is modeled as a fixed flow pump, handle pump dp differently as user has specified flow
                If JctIsFlowPump(JN) Or PumpCtrlState(JN) >= 4 Then
                    UpdateCompressorEfficiency(JN)
                Else
                    i = GlobalMod.JctObj(JN).JctInWhichLeg
                    If i > 0 Then
                        With SolverLegObj(i)
                            'Don't lag pressure this time
                            .PumpDPArray = (SOLVMOD2.CompressorDP(JN, .FlowLeg)) + .PumpDPArray
                        End With
                    End If
                    UpdateCompressorEfficiency(JN)
                End If
            End With
        Next j                  'loop for pump junctions in comp data

    End Sub

    ''' <summary>
    ''' The default of -1 clears every leg from 1 to NumSolverLegObjs. Any other value clears only
    ''' that leg. Both the pump and jet pump sums are reset.
    ''' </summary>
    Private Sub ZeroPumpDPInLegs(Optional ByRef LegIndex As Integer = -1)
        '-----------------------------------------------
        '   Set each legs pump dp array back to zero
        '-----------------------------------------------
        Dim LastLeg As Integer
        Dim FirstLeg As Integer
        Dim i As Integer

        If LegIndex = -1 Then
            FirstLeg = 1
            LastLeg = NumSolverLegObjs
        Else
            FirstLeg = LegIndex
            LastLeg = LegIndex
        End If

        For i = FirstLeg To LastLeg
            SolverLegObj(i).PumpDPArray = 0.0#
            SolverLegObj(i).JetPumpDPArray = 0.0#
        Next
    End Sub

    Private Sub UpdateTemperatures(ByRef TemperatureConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef THIterations As Integer, ByRef FlowIterations As Integer)

        Dim TConvergenceCode As Integer
        Dim JNum As Integer

    End Sub


    Public Sub UpdateViscConst(ByVal CheckFixedFlow As Boolean, Optional ByRef PumpJctIndex As Integer = 0,
                               Optional ByRef PumpFlow As Double = -1.0#, Optional ByRef ForceFixedFlow As Boolean = False,
                               Optional ByRef CurrentPumpSpeed As Single = -1.0#, Optional ByRef CheckForErrors As Boolean = False)

        Dim i As Integer
        Dim JunctionStartIndex As Integer
        Dim JunctionStopIndex As Integer
        Dim JunctionIndex As Integer
        Dim IsFlowSet As Boolean
        Dim J As Integer

    End Sub

    ''' <summary>
    ''' Shows the elapsed run time and processes pending window messages so the form repaints during
    ''' a long solve.
    ''' </summary>
    Public Sub UpdateTimer() 'Replaces Form_Paint event
        With GlobalMod.FORMIterate
            'Display run time
            .TXT_Time.Text = TimeDisplay(CurrentRunTime(StartTime))
            Application.DoEvents()
        End With
    End Sub

    Public Sub UpdateVolBalJcts()
    End Sub

    ''' <summary>
    ''' Gas, mixture and vapor fluids need vapor pressure units. The system-wide units are checked
    ''' when heat transfer is not modeled, and the fluid's own units when it is. Liquid, solid and
    ''' pseudo-material fluids always pass, and any other type returns False.
    ''' </summary>
    Public Function VaporDataExists(Optional ByRef FluidIndex As Integer = 1) As Boolean
        Dim Result As Boolean

        Result = False
        Select Case COMPDATA.SystemData.ProjectFluid(FluidIndex).FluidType
            Case enumWorkingFluidType.gas, enumWorkingFluidType.mixture, enumWorkingFluidType.vapor
                If IsHeatTransferModeled() = False Then
                    If UnitsExist(COMPDATA.SystemData.VaporPressureUnits) = True Then Result = True
                Else
                    If UnitsExist(COMPDATA.SystemData.ProjectFluid(FluidIndex).VaporPressureUnits) = True Then Result = True
                End If
            Case enumWorkingFluidType.liquid, enumWorkingFluidType.solid, enumWorkingFluidType.PseudoMaterial
                Result = True
        End Select

        Return (Result)
    End Function

    ''' <summary>
    ''' Evaluates c0 + c1·x + c2·x² + c3·x³ + c4·x⁴ from JctConstant. For example, constants 1, 2,
    ''' 0, 0, 0 with x = 3 give 7. Math.Pow(x, 0) is 1 even at zero, so c0 is always included.
    ''' </summary>
    Private Function VarDPSum(ByRef JctIndex As Integer, ByVal FlowVariable As Single) As Single
        'Used to calculate K coeff
        Dim Result As Single
        Dim i As Integer

        For i = 0 To 4
            Result = Result + JctConstant(JctIndex, i) * System.Math.Pow(FlowVariable, i)
        Next
        VarDPSum = Result
    End Function

    ''' <summary>
    ''' Evaluates a quadratic in the flow plus c3 times the flow raised to the exponent c4. The
    ''' power term is skipped at zero flow, since Math.Pow(0, negative) is infinite. For example,
    ''' constants 1, 0, 0, 2, -1 with flow 2 give 1 + 2·0.5 = 2.
    ''' </summary>
    Private Function VarKSum(ByRef JctIndex As Integer, ByRef FlowVariable As Single) As Single
        'Used to calculate K coeff
        Dim Result As Single
        Dim i As Integer

        For i = 0 To 2
            Result = Result + JctConstant(JctIndex, i) * System.Math.Pow(FlowVariable, i)
        Next
        If FlowVariable <> 0 Then Result = Result + JctConstant(JctIndex, 3) * System.Math.Pow(FlowVariable, JctConstant(JctIndex, 4))
        VarKSum = Result

    End Function

End Module
