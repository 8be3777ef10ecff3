' Runs one solver pass and computes tee-junction losses. StartSolver first prepares shared module
' state: it updates the AllJctTypeObj icon fields, makes an untitled project get saved, clears
' flags, output windows and tag registers, and allocates History. It then shows the progress
' dialog modally; the dialog's Cancel result and its Cancelled flag decide whether the model is
' reset, or output is arranged and then printed or exported, before History is erased. StaticPress
' converts a total pressure to a static one from flow, area and density. TeeAreaChangeLoss picks a
' loss formula for one leg of a tee from a flow Pattern number, reading junction and pipe data
' from the global JctObj and PipeObj arrays.
Option Compare Text
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO

Partial Module SolveMod


#Region "Error Rating and history types"
    'Caution: Variable ErrorTrap is a Timing (Watch) Variable in Form Main.
#End Region

#Region "Constants/Variants"
#End Region

#Region "Solver Setup"

    ''' <summary>
    ''' Returns early in three places: a failed demo check, a cancelled save dialog, or SolverError
    ''' becoming CANCEL_SOLVER while output windows are cleared. History is allocated just before
    ''' the dialog and erased at the end, so anything that reads History must do so while the dialog
    ''' is open.
    ''' </summary>
    Public Sub StartSolver()

        ' Cancel_Op serves twice: first the save dialog sets it by reference, then it is
        ' overwritten with the progress form's Cancelled value and steers output handling.
        Dim Cancel_Op As Boolean, DlgResult As DialogResult
        Dim FileName As String, TempPath As String, index As Integer

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then _
            CommonFiles.WriteDebugLineToFile("In StartSolver", 0, "", 1, 0)

        ' ErrorTrap is set before the demo check, so it is already True even when the sub exits on
        ' the next line.
        ErrorTrap = True
        ' With DemoType 3, a CheckDemoOK result of 0 ends the run before any model, output or form
        ' state is touched.
        If DemoType = 3 Then If CheckDemoOK() = 0 Then Exit Sub

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then _
            CommonFiles.WriteDebugLineToFile("Setting icons", 0, "", 1, 0)

        With AllJctTypeObj
            ' IconRotation counts up only while below 10000, so it stops at 10000 and never
            ' overflows.
            If .IconRotation < 10000 Then .IconRotation += 1
            ' Runs only while IconIndex is 0 or 1 and then sets it to 2, so the three outputs are
            ' derived once. For example, initial values 100, 50 and 30 give 100, 25 and 10.
            If .IconIndex <= 1 Then
                .OutputPressureStag = .InitialPressure / 1.0#
                .OutputTemperatureStag = .InitialTemperature / 2.0#
                .SolverCost = .InitialCost / 3.0#
                .IconIndex = 2
                If GeneralDebugFlag = gendebugEnum.gendebugMatLib Then _
                    CommonFiles.WriteDebugLineToFile("AllJctTypeObj.OutputPressureStag = " & AllJctTypeObj.OutputPressureStag, 0, "", 1, 0)
                If GeneralDebugFlag = gendebugEnum.gendebugMatLib Then _
                    CommonFiles.WriteDebugLineToFile("AllJctTypeObj.OutputTemperatureStag = " & AllJctTypeObj.OutputTemperatureStag, 0, "", 1, 0)
                If GeneralDebugFlag = gendebugEnum.gendebugMatLib Then _
                    CommonFiles.WriteDebugLineToFile("AllJctTypeObj.SolverCost = " & AllJctTypeObj.SolverCost, 0, "", 1, 0)
            End If
        End With

        ' ---If the model is untitled locate the final working path
        If ToUpperAFT(Trim(ProjectName)) = "UNTITLED" And DemoType <> 1 Then
            ' SaveProjectAsDialog sets Cancel_Op by reference; cancelling it aborts the run. The
            ' untitled check is skipped entirely when DemoType is 1.
            SaveProjectAsDialog(Cancel_Op)
            If Cancel_Op Then Exit Sub
        End If

        ModelSavedFlag = False

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then _
            CommonFiles.WriteDebugLineToFile("Clearing flags and output", 0, "", 1, 0)

        FORMWorkspace.UndoFlag = editEnum.EditNone
        ' SolverError is reset just before ClearOutputWindows, so the CANCEL_SOLVER test below can
        ' only be true if it was set during that clearing.
        SolverError = SolverErrorEnum.NO_ERRORS
        Call GRAPHICS.ClearOutputWindows(True, True, False, False, False)

        If SolverError = SolverErrorEnum.CANCEL_SOLVER Then Exit Sub

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then _
            CommonFiles.WriteDebugLineToFile("Cleaning tag registeries", 0, "", 1, 0)

        With JctTagRegister
            ' Junction and pipe tag registers are both cleaned with the same False argument before
            ' the GSC manager clears unused tags.
            Call .CleanUpDeletedTags(False)
        End With
        With PipeTagRegister
            Call .CleanUpDeletedTags(False)
        End With

        GSCManager.ClearAllUnusedTags()

        ' ReDim without Preserve discards any earlier contents and gives indices 0 to 10000, that
        ' is 10001 entries.
        ReDim History(10000)

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then _
            CommonFiles.WriteDebugLineToFile("Starting to load the Solution Progress form", 0, "", 1, 0)

        ' A fresh IterateForm is built each run. Paused, Cancelled and the message list are reset,
        ' so nothing carries over from a previous solve.
        FORMIterate = New IterateForm
        With FORMIterate
            .Paused = False
            .Cancelled = False
            .LST_Message.Items.Clear()
            ' Records the active primary window so it can be reactivated once the dialog closes.
            ' If none of the five cases match, ActiveForm keeps whatever value the new form starts
            ' with.
            Select Case FORMMDI.PrimaryWindowActive
                Case PrimaryWindowEnum.WORKSPACE_WINDOW
                    .ActiveForm = FORMWorkspace
                Case PrimaryWindowEnum.MODEL_DATA_WINDOW
                    .ActiveForm = FORMInput
                Case PrimaryWindowEnum.OUTPUT_WINDOW
                    .ActiveForm = FORMOutput
                Case PrimaryWindowEnum.GRAPH_RESULTS_WINDOW
                    .ActiveForm = FormGraphTabber
                Case PrimaryWindowEnum.VISUAL_REPORT_WINDOW ' Added so that Solver can identify correct form as active
                    .ActiveForm = FORMVisual
            End Select

            ' The start time and version string are captured before ShowDialog, so they describe
            ' the moment the run began.
            StartDateAndTime = VB6.Format(Now(), "General Date")
            VersionRunForArchive = GetAppVersionString(0)
            ' ShowDialog blocks here until the progress form closes, with FORMMDI as owner.
            DlgResult = .ShowDialog(FORMMDI)

            ' When the graph window was active, the workspace is activated first and the graph
            ' tabber is then reactivated on the next statement; this order depends on ActiveForm
            ' still being FormGraphTabber.
            If (FORMMDI.PrimaryWindowActive = PrimaryWindowEnum.GRAPH_RESULTS_WINDOW) And _
                     (.ActiveForm Is FormGraphTabber) Then
                FORMMDI.SetActiveForm(FORMWorkspace)
            End If

            FORMMDI.SetActiveForm(.ActiveForm)

            If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then _
                CommonFiles.WriteDebugLineToFile("DlgResult = " & CStr(DlgResult), 0, "", 1, 0)
            If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then _
                        CommonFiles.WriteDebugLineToFile("FORMIterate.DialogResult = " & CStr(FORMIterate.DialogResult), 0, "", 1, 0)
            If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then _
                        CommonFiles.WriteDebugLineToFile("FORMIterate.Cancelled = " & CStr(FORMIterate.Cancelled), 0, "", 1, 0)
            ' Two separate cancel signals exist. A Cancel dialog result triggers the model reset
            ' here, while the form's Cancelled flag, read below, decides output handling.
            If DlgResult = System.Windows.Forms.DialogResult.Cancel Then
                ' The solver was cancelled so reset the model to its state before solving it was started
                Call ResetModelToOnCancel()
            End If

            ' When the progress form was minimized, one DoEvents call lets queued window messages
            ' run before continuing.
            If .Minimized Then
                System.Windows.Forms.Application.DoEvents()
            End If

            If Not BatchMode Then
                ' The double negation reduces to UseTimer And TIM_Auto.Enabled. Messages are
                ' pumped while the auto timer is still running, and the loop ends once either
                ' becomes False. Batch runs skip the wait.
                While Not (Not .UseTimer Or Not .TIM_Auto.Enabled)
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If

            ' Cancelled is copied out before Dispose, because the form must not be read after it
            ' is disposed.
            SolverCancelFlag = .Cancelled
            Cancel_Op = .Cancelled
            ' Disposed through the With reference, as ExitSolverRun may have set FORMIterate to
            ' Nothing after closing it.
            .Dispose()
        End With

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then _
            CommonFiles.WriteDebugLineToFile("Unloading the Solutions Progress form", 0, "", 1, 0)


        ' The wait cursor covers output arrangement, printing and export, and is restored at the
        ' end. The early exits above never set it.
        Cursor.Current = Cursors.WaitCursor
        ' With lumped initialization on and a positive ActualMethodSelected, SolutionMethod is set
        ' back to ActualMethodSelected after the run.
        If SolutionData.UseLumpedMethodToInitialize And ActualMethodSelected > 0 Then SolutionData.SolutionMethod = ActualMethodSelected
        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then _
            CommonFiles.WriteDebugLineToFile("Cancel_Op = " & CStr(Cancel_Op), 0, "", 1, 0)
        ' Output is arranged only for an uncancelled run that produced output. Otherwise
        ' IsThereOutput is forced to 0, which also makes the printing block below skip.
        If Not Cancel_Op And OutputData.IsThereOutput Then
            Call OUTPUT.ArrangeFormOutput()
        Else
            OutputData.IsThereOutput = 0
            Call GRAPHICS.ClearOutputWindows(False, True, False, False, False)
        End If


        ' Interactive runs call PrintExternal. Batch runs print or export only when
        ' BatchFlagConvertFiles is False.
        If Not Cancel_Op And OutputData.IsThereOutput Then
            If Not BatchMode Then
                Call PrintExternal()
            Else
                ' Batch proceesing of solver output for purpose of printing and text file generation
                If Not BatchFlagConvertFiles Then
                    If BatchFlagExportOutput = False Then
                        Call PrintBatch()
                    Else
                        ' The export path swaps the last three characters of the built project
                        ' path for TXT; for example, Pump.ABC becomes Pump.TXT. This relies on a
                        ' three-character extension. A comma delimiter and double-quote qualifier
                        ' are passed, and PrintBatch still runs after the export.
                        TempPath = BuildFilePath(ProjectName, 2, 0)
                        TempPath = Microsoft.VisualBasic.Left(TempPath, Len(TempPath) - 3)
                        TempPath = TempPath & "TXT"
                        Call OUTPUT.ExportOutput(TempPath, ",", """", BatchFlagExportOutput)

                        Call PrintBatch()
                    End If
                End If

            End If
        End If

        ' Frees the buffer allocated before the dialog; from here on History holds no elements
        ' until the next ReDim.
        Erase SolveMod.History

        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then _
            CommonFiles.WriteDebugLineToFile("Leaving StartSolver", 0, "", 1, 0)

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Velocity is flow over density times area, and the dynamic term 0.5·Density·V²·pCon is
    ''' subtracted from the total. For example, flow 10, density 2 and area 0.5 give V = 10 and
    ''' subtract 100·pCon. Zero density or area makes floating-point division infinite rather than
    ''' throwing, and the Double result is narrowed to Single.
    ''' </summary>
    Public Function StaticPress(ByVal TotalPressure As Double, ByVal LocalFlow As Double, _
           ByVal Area As Single, ByVal Density As Single) As Single

          Dim Velocity As Single

          Velocity = LocalFlow / (Density * Area)
          StaticPress = TotalPressure - (0.5 * Density * Velocity ^ 2 * pCon)

      End Function

    Private Function Stock_f_BH(ByRef Pipe As Integer, ByRef mdot As Double, ByRef Re_BH As Single, ByRef f_BH As Single) As Single


    End Function


    Private Function Stock_f_Duffy(ByRef Pipe As Integer, ByRef mdot As Double, ByRef VMax As Single, ByRef Vw As Single) As Single


    End Function

    ''' <summary>
    ''' Returns a loss factor for the PipeIndex leg of the tee at JctIndex. Patterns 1 to 4 each
    ''' return 0 for one reference leg, and 5 and 6 defer to TeeStraightLoss. FlowPipeTee is ByRef,
    ''' so raising element 3 to its floor changes the caller's array; Angle is ByVal, so the local
    ''' adjustments do not leak out. Any other Pattern returns the default 0.
    ''' </summary>
    Private Function TeeAreaChangeLoss(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, _
                                        ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal Angle As Single) As Single

        With JctObj(JctIndex)
            Dim OldFlow2 As Single
            Dim Beta1, Beta2, Ksi, Ect, AngleRad As Single

            ' FlowRandD is the lower bound for the flow ratio Beta2. UserMinFlowSplit is used only
            ' when it lies in 0 to 0.1; for example, 0.05 stays 0.05, while 0.5 or -1 becomes
            ' 0.001.
            Dim FlowRandD As Single = If(UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1, UserMinFlowSplit, 0.001)

            Dim KssPipeIndex, Denominator As Single
            Dim Dum1, Run, Branch As Integer
            Dim Run1End, Run2End, BranchEnd, PipeEnd As Integer
            Dim Kss1, Kss2, PressDrop1, PressDrop2 As Single
            Dim PipeDensity1, PipeDensity, BranchDensity, RunDensity As Single
            Dim PipeVelocity, InletVelocity As Single
            Dim Numerator As Double

            ' LossType 2 returns zero before any pipe or flow data is read.
            If .JTeeWye.LossType = 2 Then
                TeeAreaChangeLoss = 0
                Exit Function
            End If

            ' Junction slots 1, 2 and 3 map to Run, Branch and BranchEnd, and FlowPipeTee(1..3) is
            ' indexed in the same order.
            Run = .PipeIndex(1)
            Branch = .PipeIndex(2)
            BranchEnd = .PipeIndex(3)

            Select Case Pattern
                Case 1 'Case Run1Run2BranchArea
                    ' In pattern 1, Run is the reference leg whose velocity becomes InletVelocity,
                    ' so Run itself gets no loss.
                    If PipeIndex = Run Then
                        TeeAreaChangeLoss = 0
                    Else
                        ' For example, 135 becomes 45, while 60 becomes 120 and is then capped at
                        ' 90. The constant is pi/180, converting degrees to radians.
                        Angle = 180 - Angle ' Needed to convert angle to correspond to look up from Idelchik when branch is pipe 1
                        If Angle > 90 Then Angle = 90
                        AngleRad = 0.01745329277777778 * Angle

                        Dum1 = Run
                        PipeEnd = FindPipeEndpoint(Dum1, JctIndex)
                        ' Velocity is mass flow over area times static density at the pipe end
                        ' that touches this junction.
                        InletVelocity = FlowPipeTee(1) / (PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(Dum1, PipeEnd, FlowPipeTee(1)))

                        PipeEnd = FindPipeEndpoint(Run, JctIndex)
                        PipeDensity1 = DensityStaticInPipe(Run, PipeEnd, FlowPipeTee(1))
                        PipeEnd = FindPipeEndpoint(BranchEnd, JctIndex)
                        ' PipeDensity1 now holds the Run to BranchEnd density ratio, not a
                        ' density.
                        PipeDensity1 = PipeDensity1 / DensityStaticInPipe(BranchEnd, PipeEnd, FlowPipeTee(3)) 'IdelchikDensityRatio

                        ' Calculate the Beta value
                        Beta2 = Abs((FlowPipeTee(3) / FlowPipeTee(1)) * PipeDensity1)
                        ' Example: F1 = 10, F3 = 4 and ratio 1.2 give Beta2 = 0.48. With F3 =
                        ' 0.001, Beta2 = 0.00012 is floored to 0.001 and F3 is rewritten to
                        ' 0.001·10/1.2 ≈ 0.00833 with its sign kept. Sign(0) is 0, so a zero F3
                        ' stays zero.
                        If Beta2 < FlowRandD Then
                            Beta2 = FlowRandD
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * Beta2 * Abs(FlowPipeTee(1) / PipeDensity1)
                        End If
                        ' The clamp keeps Beta2 within FlowRandD to 1.
                        If Beta2 > 1 Then
                            Beta2 = 1
                        End If

                        ' Now calculate the loss coeff for the leg of interest. Run to Run or Run to Branch

                        If PipeIndex = BranchEnd Then

                            ' Calculate the area ratio
                            Ect = PipeObj(BranchEnd).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced)
                            ' For the BranchEnd leg, PipeEnd still holds the BranchEnd endpoint
                            ' found above, which the density call on the next line depends on.
                            KssPipeIndex = 1 + (1 - KsPrime(Angle)) * (Beta2 / Ect) ^ 2 - 2 * (Beta2 / Ect) * Cos(AngleRad)
                            PipeDensity = DensityStaticInPipe(PipeIndex, PipeEnd, FlowPipeTee(3))

                            PipeVelocity = FlowPipeTee(3) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeDensity)

                        ElseIf PipeIndex = Branch Then

                            ' Calculate the area ratio
                            Ect = PipeObj(Branch).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced)
                            ' Ect here is the Branch to Run area ratio, passed to
                            ' K_DivergingAreaChange together with the floored Beta2 and the capped
                            ' angle.
                            KssPipeIndex = K_DivergingAreaChange(Beta2, Ect, Angle)
                            PipeDensity = DensityStaticInPipe(PipeIndex, PipeEnd, FlowPipeTee(2))

                            PipeVelocity = FlowPipeTee(2) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeDensity)

                        End If

                        ' Scales the coefficient from inlet velocity to this leg's own velocity;
                        ' for example, K = 0.5, Vin = 4 and Vpipe = 2 give 2.0. A PipeIndex
                        ' matching neither leg leaves PipeVelocity at 0 and returns 0.
                        If Abs(PipeVelocity) > 0.0000000001 Then
                            TeeAreaChangeLoss = KssPipeIndex * (InletVelocity / PipeVelocity) ^ 2
                        Else
                            TeeAreaChangeLoss = 0
                        End If

                    End If
                ' In pattern 2, Branch is the reference leg. The density ratio and Beta2 are taken
                ' against FlowPipeTee(2) rather than (1).
                Case 2
                    If PipeIndex = Branch Then
                        TeeAreaChangeLoss = 0
                    Else
                        Dum1 = Branch
                        PipeEnd = FindPipeEndpoint(Branch, JctIndex)
                        PipeDensity1 = DensityStaticInPipe(Branch, PipeEnd, FlowPipeTee(2))
                        PipeEnd = FindPipeEndpoint(BranchEnd, JctIndex)
                        PipeDensity1 = PipeDensity1 / DensityStaticInPipe(BranchEnd, PipeEnd, FlowPipeTee(3))
                        ' Calculate the Beta value
                        Beta2 = Abs((FlowPipeTee(3) / FlowPipeTee(2)) * PipeDensity1)
                        If Beta2 < FlowRandD Then
                            Beta2 = FlowRandD
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * Beta2 * Abs(FlowPipeTee(2) / PipeDensity1)
                        End If
                        If Beta2 > 1 Then
                            Beta2 = 1
                        End If

                        ' Ect is the BranchEnd to Branch area ratio and Ksi the Run to Branch
                        ' ratio. Unlike patterns 1 and 4, the angle is only capped, not mirrored.
                        Ect = PipeObj(BranchEnd).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Branch).Area(diaChangeEnum.diaSolverReduced)
                        Ksi = PipeObj(Run).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Branch).Area(diaChangeEnum.diaSolverReduced)
                        If Angle > 90 Then Angle = 90
                        AngleRad = 0.01745329277777778 * Angle

                        ' First calculate OldFlow2 as this is the stagnant flow

                        OldFlow2 = DynPressureInPipe_Arrow(JctIndex, Branch, 0, True, True)

                        ' Determine the diverging flow loss coefficient - Kss1 is the coeff if the run is inlet
                        ' Then determine if for this particular run then equate this and make sure that if the flow in the 
                        ' pipe of interest is zero that its K value is zero.

                        If PipeIndex = Run Then
                            ' Kss1 is then rescaled by the Branch dynamic pressure in OldFlow2
                            ' over the Run's own dynamic pressure. A zero Run flow returns 0
                            ' without evaluating the division.
                            Kss1 = 1 + ((1 - Beta2) / Ksi) ^ 2 - 2 / Ksi * (1 - Beta2) ^ 2 - 2 * Cos(AngleRad) * Beta2 ^ 2 / Ect + _
                                                     KsDPrime(Ect, Angle)
                            If FlowPipeTee(1) <> 0 Then
                                PressDrop1 = Kss1 * OldFlow2 / DynPressureInPipe_Arrow(JctIndex, Run, 0, True, True)
                            Else
                                PressDrop1 = 0
                            End If
                            TeeAreaChangeLoss = PressDrop1

                        ElseIf PipeIndex = BranchEnd Then
                            ' Same rescaling for BranchEnd, guarded by its flow. If PipeIndex is
                            ' neither Run nor BranchEnd, the function returns its default 0.
                            Kss2 = 1 + (Beta2 / Ect) ^ 2 - 2 / Ksi * (1 - Beta2) ^ 2 - 2 * Cos(AngleRad) * Beta2 ^ 2 / Ect + Kss(Ect, Angle)
                            If FlowPipeTee(3) <> 0 Then
                                PressDrop2 = Kss2 * OldFlow2 / DynPressureInPipe_Arrow(JctIndex, BranchEnd, 0, True, True)
                            Else
                                PressDrop2 = 0
                            End If
                            TeeAreaChangeLoss = PressDrop2
                        End If
                    End If
                ' Pattern 3 uses Branch as the inlet reference and returns 0 for Branch itself;
                ' the angle is capped at 90 without mirroring.
                Case 3

                    ' Beta2 is the area ratio of the run, beta1 is the area ratio between the branch and the run,
                    ' and KPipeIndex must be handled according to flow direction
                    If PipeIndex = Branch Then
                        TeeAreaChangeLoss = 0
                    Else
                        If Angle > 90 Then Angle = 90
                        AngleRad = 0.01745329277777778 * Angle

                        Dum1 = Branch
                        PipeEnd = FindPipeEndpoint(Dum1, JctIndex)
                        ' Dum1 equals Branch here, so the same endpoint is looked up again for the
                        ' density ratio below.
                        InletVelocity = FlowPipeTee(2) / (PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(Dum1, PipeEnd, FlowPipeTee(2)))

                        PipeEnd = FindPipeEndpoint(Branch, JctIndex)
                        PipeDensity1 = DensityStaticInPipe(Branch, PipeEnd, FlowPipeTee(2))

                        PipeEnd = FindPipeEndpoint(BranchEnd, JctIndex)
                        PipeDensity1 = PipeDensity1 / DensityStaticInPipe(BranchEnd, PipeEnd, FlowPipeTee(3)) 'IdelchikDensityRatio

                        'Calculate the Beta value
                        Beta2 = Abs((FlowPipeTee(3) / FlowPipeTee(2)) * PipeDensity1)
                        If Beta2 < FlowRandD Then
                            Beta2 = FlowRandD
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * Beta2 * Abs(FlowPipeTee(2) / PipeDensity1)
                        End If
                        If Beta2 > 1 Then
                            Beta2 = 1
                        End If
                        ' Now calculate the loss coeff for the leg of interest. BranchEnd is inlet or Branch is inlet

                        If PipeIndex = BranchEnd Then
                            ' Beta1 is the BranchEnd to Branch area ratio, and PipeEnd still holds
                            ' the BranchEnd endpoint from the lookup above.
                            Beta1 = PipeObj(BranchEnd).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced)
                            KssPipeIndex = 1 + (1 - KsPrime(Angle)) * (Beta2 / Beta1) ^ 2 - 2 * (Beta2 / Beta1) * Cos(AngleRad)
                            PipeDensity = DensityStaticInPipe(BranchEnd, PipeEnd, FlowPipeTee(3))
                            PipeVelocity = FlowPipeTee(3) / (PipeObj(BranchEnd).Area(diaChangeEnum.diaSolverReduced) * PipeDensity)

                        ElseIf PipeIndex = Run Then
                            ' For the Run leg, Beta1 is the Run to Branch area ratio.
                            Beta1 = PipeObj(Run).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced)
                            KssPipeIndex = K_DivergingAreaChange(Beta2, Beta1, Angle)

                            PipeDensity = DensityStaticInPipe(Run, PipeEnd, FlowPipeTee(1))
                            PipeVelocity = FlowPipeTee(1) / (PipeObj(Run).Area(diaChangeEnum.diaSolverReduced) * PipeDensity)
                        End If

                        ' Same zero-velocity guard and velocity rescaling as in pattern 1.
                        If Abs(PipeVelocity) > 0.0000000001 Then
                            TeeAreaChangeLoss = KssPipeIndex * (InletVelocity / PipeVelocity) ^ 2
                        Else
                            TeeAreaChangeLoss = 0
                        End If

                    End If
                ' Pattern 4 mirrors pattern 2 with Run as the reference. The clamp runs before the
                ' floor here, but because the floor never exceeds 0.1 the result matches the other
                ' order.
                Case 4

                    ' Beta2 is the area ratio of the run, beta1 is the area ratio between the branch and the run,
                    ' and KPipeIndex must be handled according to flow direction
                    If PipeIndex = Run Then
                        TeeAreaChangeLoss = 0
                    Else
                        Dum1 = Run
                        PipeEnd = FindPipeEndpoint(Run, JctIndex)
                        PipeDensity1 = DensityStaticInPipe(Run, PipeEnd, FlowPipeTee(1))
                        PipeEnd = FindPipeEndpoint(BranchEnd, JctIndex)
                        PipeDensity1 = PipeDensity1 / DensityStaticInPipe(BranchEnd, PipeEnd, FlowPipeTee(3))
                        'Calculate the Beta value
                        Beta2 = Abs((FlowPipeTee(3) / FlowPipeTee(1)) * PipeDensity1)
                        If Beta2 > 1 Then
                            Beta2 = 1
                        End If

                        If Beta2 < FlowRandD Then
                            Beta2 = FlowRandD
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * Beta2 * Abs(FlowPipeTee(1) / PipeDensity1)
                        End If

                        ' Now calculate the area ratios

                        Beta1 = PipeObj(BranchEnd).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced)
                        ' Beta1 is the BranchEnd to Run area ratio and Ksi the Branch to Run
                        ' ratio; both divide by the reference Run area.
                        Ksi = PipeObj(Branch).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Dum1).Area(diaChangeEnum.diaSolverReduced)

                        ' Mirrors and caps the angle exactly as in pattern 1.
                        Angle = 180 - Angle ' Needed to convert angle to correspond to look up from Idelchik when branch is pipe 1
                        If Angle > 90 Then Angle = 90
                        AngleRad = 0.01745329277777778 * Angle

                        ' First calculate OldFlow2 as this is the stagnant flow

                        OldFlow2 = DynPressureInPipe_Arrow(JctIndex, Dum1, 0, True, True)

                        ' OldFlow2 here is the Run dynamic pressure, and Kss1 is rescaled to the
                        ' Branch leg's own dynamic pressure unless Branch flow is zero.
                        If PipeIndex = Branch Then
                            Kss1 = 1 + ((1 - Beta2) / Ksi) ^ 2 - 2 / Ksi * (1 - Beta2) ^ 2 - 2 * Cos(AngleRad) * Beta2 ^ 2 / Beta1 + _
                                                    KsDPrime(Beta1, Angle)
                            If FlowPipeTee(2) <> 0 Then
                                PressDrop1 = Kss1 * OldFlow2 / DynPressureInPipe_Arrow(JctIndex, Branch, 0, True, True)
                            Else
                                PressDrop1 = 0
                            End If

                            TeeAreaChangeLoss = PressDrop1
                        ElseIf PipeIndex = BranchEnd Then
                            ' The BranchEnd leg uses Kss(Beta1, Angle) in place of KsDPrime and is
                            ' guarded by its own flow.
                            Kss2 = 1 + (Beta2 / Beta1) ^ 2 - 2 / Ksi * (1 - Beta2) ^ 2 - 2 * Cos(AngleRad) * Beta2 ^ 2 / Beta1 + _
                                                   Kss(Beta1, Angle)
                            If FlowPipeTee(3) <> 0 Then
                                PressDrop2 = Kss2 * OldFlow2 / DynPressureInPipe_Arrow(JctIndex, BranchEnd, 0, True, True)
                            Else
                                PressDrop2 = 0
                            End If

                            TeeAreaChangeLoss = PressDrop2
                        End If
                    End If
                Case 5 'Opposing Angles are the same as for Wye

                    ' Patterns 5 and 6 pass the same arguments on unchanged, including the Angle
                    ' value the caller supplied.
                    TeeAreaChangeLoss = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)

                Case 6

                    TeeAreaChangeLoss = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)

            End Select
        End With
    End Function

#End Region

#Region "Batch Processing Globals"
#End Region


End Module
