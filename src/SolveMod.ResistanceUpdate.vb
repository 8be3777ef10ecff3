Imports System.Math

Partial Module SolveMod


    ''' <summary>
    ''' Checks only junctions with transient data or of JctType 2, gathers every mismatch into one
    ''' form, and sets SolverError so the run can be stopped.
    ''' </summary>
    Private Sub SteadyTransientConsistent()
        Dim s As String
        Dim I As Integer
        Dim SteadyTransientForm As New InfoForm
        Dim NumInconsistencies As Integer = 0

        For I = 1 To MaxJctIndex
            With JctObj(I)
                'If Steady State vars are in error, check for Initial Transient Error
                If .TransientDataExists() Or .JctType = 2 Then
                    ' And does not short-circuit, so the junction's consistency check (which fills
                    ' s) runs even for fixed-flow system-curve junctions. Those are still never
                    ' reported.
                    If Not .SpecificJunctionType.SteadyTransientConsistent(JctObj(I), s) And Not (.SystemCurveIsFixedFlow) Then
                        ' The title and header are set once, on the first mismatch. The form is
                        ' only shown if at least one mismatch was found.
                        If NumInconsistencies = 0 Then
                            SteadyTransientForm.Text = "Inconsistent Input"
                            SteadyTransientForm.LBL_Header.Text = "Inconsistencies exist between steady-state and initial transient input:"
                        End If

                        NumInconsistencies = NumInconsistencies + 1
                        ' Puts a blank line between entries but not before the first one.
                        If NumInconsistencies > 1 Then SteadyTransientForm.LST_Info.AFTListAdd(" ", -1)
                        AddStringArrayToListBox(SteadyTransientForm.LST_Info, "Junction " & .NumberAndName(False, 1, True) & " - " & s, False)
                    End If
                End If
            End With
        Next I

        'Check for warnings
        If NumInconsistencies > 0 Then
            ' In batch mode the report goes to the log instead of a modal dialog, so an unattended
            ' run does not block.
            If (Not BatchMode) Then
                SteadyTransientForm.ShowData(0, 0, True)
                SteadyTransientForm.ShowDialog()
            Else
                SteadyTransientForm.PrintFormToBatchLog(True)
                BatchFileError = True
            End If

            ' Set in both modes, so the error stands even after the user closes the dialog.
            SolverError = SolverErrorEnum.INCONSISTENT_TRANSIENT_ERROR
        End If

    End Sub

    ''' <summary>
    ''' Sets RLeg and RLegChoke for every solver leg. ResistanceChange returns the largest relative
    ''' resistance change among relaxed legs in this pass.
    ''' </summary>
    Private Sub RUpdate(Optional ByRef UseArchivedPipeResistance As Boolean = False, Optional ByRef ResistanceChange As Double = 0)
        'purpose of this subroutine is to update the solver leg resistance local variables
        Dim I As Integer
        Dim Jct1 As Integer, Jct2 As Integer, PipeEndpointFlag As Integer, PipeEndpointFlag2 As Integer
        Dim dPInput As Double, PInput As Double
        Dim Mdot As Double, dp As Double, RMagic2 As Double
        Dim FirstEndpointFlag As Boolean, SlopeCalculationOK As Boolean, FirstPipeIndex As Integer, LastPipeIndex As Integer
        Dim Ratio As Double, Ratio2 As Double
        Dim relax As Single
        Dim ResistOldMdot As Double

        Dim MinRatio As Double = 0.000001 'for determining a minimum difference between two pressures to calculate the R-leg
        ' Reset so the caller sees only this pass's maximum.
        ResistanceChange = 0
        'determine the conversion from real to RMagic units
        If AllJctTypeObj.IconIndex > 0 Then  'are there any links
            Ratio = AllJctTypeObj.CheckAndSetIconColors(-2)     'special call to check lengths and diameters
            If GeneralDebugFlag = gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("Ratio = " & CStr(Ratio), 0, "", 1, 0)
            Ratio = Abs(Ratio)
            If NearRealNumbers(Ratio, 1, 0.99999) Then
                Ratio = 1
                AllJctTypeObj.WSLabelDefaultLocation = True
            ElseIf MaxPipeIndex <= 5 Then  'just one pipe between 2 junctions (special case)
                Ratio = 1
                AllJctTypeObj.WSLabelDefaultLocation = True
            Else
                AllJctTypeObj.WSLabelDefaultLocation = False
                ' After this block Ratio is either 1 or lies between 10 and 100. For example, 2500
                ' becomes 250 and then 25; 0.5 becomes 5 and then 50; 1000 becomes 100 and then
                ' 10.
                If Ratio = 0 Then
                    Ratio = 53.67   'roughly the friction factor for an old cast iron pipe
                ElseIf Ratio > 100 Then
                    Do
                        Ratio = Ratio / 10
                    Loop While Ratio >= 100
                ElseIf Ratio < 10 Then
                    Do
                        Ratio = Ratio * 10
                    Loop While Ratio <= 10
                End If
            End If
        Else
            Ratio = 1
            AllJctTypeObj.WSLabelDefaultLocation = True
        End If

        'Loop through all the legs and determine resistance
        For I = 1 To NumSolverLegObjs
            With SolverLegObj(I)
                'RMagic depends on the number of legs in parallel.
                'When equaling F(deltaP) = R(X)*X^2 we factor one X (Flow or Mdot) and therefore we divide by X ie. Y=X/X
                If Ratio > 2 Then
                    If .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                        RMagic2 = Ratio
                    Else
                        RMagic2 = Ratio
                    End If
                    ' Each leg gets its own factor from its index and end junctions, folded into
                    ' the same 10 to 100 range. For example, Ratio 25, leg 3, junctions 4 and 7
                    ' gives |75 - 11| = 64. A result of exactly zero falls back to 53.67.
                    RMagic2 = Abs(RMagic2 * I - .JctIndexAtEndPoint(1) - .JctIndexAtEndPoint(2))
                    If RMagic2 <= 0 Then
                        RMagic2 = 53.67   'roughly the friction factor for an old cast iron pipe
                    ElseIf RMagic2 > 100 Then
                        Do
                            RMagic2 = RMagic2 / 10
                        Loop While RMagic2 >= 100
                    ElseIf RMagic2 < 10 Then
                        Do
                            RMagic2 = RMagic2 * 10
                        Loop While RMagic2 <= 10
                    End If
                Else
                    RMagic2 = 1
                End If

                'calculate solver leg resistance
                If .RLeg > 0 And SolutionData.ResistanceRelaxation > 0 Then
                    relax = SolutionData.ResistanceRelaxation
                    ResistOldMdot = .RLeg
                Else
                    relax = 1
                    ResistOldMdot = 0
                End If

                If .LegType = CLegObject.legtypeEnum.legtypeVariable Then  'a variable leg
                    'we know the mass flow rate
                    If .FlowLeg >= 0 Then           'can the flow direction be determined
                        'flow from Jct1 to Jct2, but pipes could be reversed so check endpoints
                        Jct1 = .FirstJctIndex
                        Jct2 = .LastJctIndex
                        FirstPipeIndex = .PipeIndex(1) 'the first pipe index of this solver leg
                        LastPipeIndex = .LastPipeIndex(False) 'the last pipe index of this solver leg

                        PipeEndpointFlag = FindPipeEndpoint(FirstPipeIndex, Jct1)            'where is the pipe connected to the junction
                        PipeEndpointFlag2 = FindPipeEndpoint(LastPipeIndex, Jct2)
                    Else
                        'flow from Jct2 to Jct1 but pipes could be reversed
                        Jct1 = .LastJctIndex
                        Jct2 = .FirstJctIndex
                        FirstPipeIndex = .LastPipeIndex(False) 'the last pipe index of this solver leg
                        LastPipeIndex = .PipeIndex(1)

                        PipeEndpointFlag = FindPipeEndpoint(FirstPipeIndex, Jct1)            'where is the pipe connected to the junction
                        PipeEndpointFlag2 = FindPipeEndpoint(LastPipeIndex, Jct2)
                    End If

                    'what is the mass flow rate in the pipe
                    Mdot = .FlowLeg                 'mass flow rate through the leg (flow can be a single pipe or several pipes in parallel)
                    ' Reset for each leg so the previous leg's estimate never carries into this
                    ' call.
                    dPInput = 0                     'estimate for dP generated between junctions      
                    Call LegCalcKnownMdot(I, Mdot, dPInput, SlopeCalculationOK, 0, 0.99, True)    'calculate a friction factor since mass flow is known

                    ' On a severe error this leaves the loop. Legs not yet reached keep the
                    ' resistance from the previous pass.
                    If SolverError <= -5 Then Exit For
                    If Mdot >= 0 Then
                        ' For forward flow out of a pump-controlled or PRV junction, the pressure
                        ' is taken at the connected pipe end rather than from the junction itself.
                        If PUMPMod.PumpCtrlState(Jct1) >= 5 Or JctIsPRV(Jct1) Then
                            PInput = PipeObj(FirstPipeIndex).OutputPressureStag(PipeEndpointFlag) 'From pressure
                        Else
                            PInput = JctObj(Jct1).OutputPressureStag
                        End If
                    Else
                        PInput = JctObj(Jct1).OutputPressureStag
                    End If

                    If Mdot >= 0 Then
                        '1. calculate the actual pressure drop in leg
                        dp = PInput + .dPAddLeg() - dPInput
                    Else
                        dp = PInput - .dPAddLeg() - dPInput
                    End If

                    'in the case where friction is zero- for instance analyzing a horizontal (and head = 0)
                    FirstEndpointFlag = True      'cannot have a leg with no resistance (ie. independent of the other leg)
                    ' With PInput zero the division gives Infinity or NaN. The comparison is then
                    ' false, and the leg is not treated as frictionless.
                    If (Abs(dp) / PInput < MinRatio) And (Abs(.dPAddLeg()) < MinRatio) Then
                        If IsFrictionLessLeg(I) Then   'is there a path without resistance
                            .RLeg = -1  'set resistance to zero
                            FirstEndpointFlag = False
                        End If
                    End If

                    '2. calculate resistance based on pressure drop and flow rate
                    If FirstEndpointFlag Then
                        ' Near-zero flow would make dp/Mdot^2 blow up, so a unit resistance is
                        ' used instead.
                        If Abs(Mdot) < MinRatio Then
                            .RLeg = 1           'set resistance to one
                        Else
                            '2a. r-magic is pressure drop divided by the magnitude of the square. 53 corresponds with
                            'original friction pipe Hf = (.0265*Q^2*L)/ID^5.33(53*Q^2)
                            '1 corresponds with Hv = 1/2*V^2
                            'resistance = Hf/Q^2
                            'make sure flow leg resistance is rmagic2 which is equal to 53 in a cast iron pipe
                            .RLeg = Abs(dp / Mdot ^ 2) * RMagic2

                            'The next statement sets the relaxed R leg.  That value is then used in solving
                            ' the Mdot explicit equation
                            If relax < 1 Then
                                ' Only unchoked legs with a positive old resistance feed
                                ' ResistanceChange. This also avoids dividing by zero.
                                If ResistOldMdot > 0 And .ChokeStatus <= 1 Then 'if resistance is zero use difference of 1 for relaxing
                                    ' Measured before relaxation, so the change reported is the
                                    ' raw one. For example, old 10 and new 14 gives 0.4.
                                    Ratio2 = Abs((.RLeg - ResistOldMdot) / ResistOldMdot) 'use change in resistance as an indicator of when to switch to SuccessiveApproximations (vs. other converge tests)
                                    ResistanceChange = Maximum(ResistanceChange, Ratio2)
                                End If
                                ' With relax 0.5, old 10 and new 14, the blended RLeg is 12.
                                .RLeg = ResistOldMdot + relax * (.RLeg - ResistOldMdot)  'x(n+1)=x(n)+rlx*(x(nn))-x(n) where r1c=x(nn)
                                .RLeg = Abs(.RLeg)
                            End If

                            If .RLeg = 0 Then .RLeg = 1   'set resistance to one                    
                        End If
                    End If
                    .RLegChoke = 1                   'adjust if leg is chocked

                    ' For a choked leg the choke resistance is inlet pressure over flow. For
                    ' example, PInput 50 and Mdot 2 gives 25.
                    If .ChokeStatus >= 2 And Abs(Mdot) > MinRatio Then
                        .RLegChoke = Abs(PInput / Mdot)
                    End If
                Else
                    .RLeg = 1           'set the R magic to one
                    .RLegChoke = 1      'no pressure drop across the choke
                End If

                If CancelSolver() Then Exit For
                UpdateFormIterateTime()

            End With
        Next I

    End Sub
    ''' <summary>
    ''' CheckType 0 saves every junction. Any other value saves only junctions mapped through
    ''' JctNumOfEqn(1..NEQNS). Element 0 of ThisJct is never used.
    ''' </summary>
    Private Sub SaveCurrentPressures(Optional ByRef CheckType As Integer = 0)

        Dim ThisJct() As Integer, J As Integer
        Dim K As Integer, StartJct As Integer, EndJct As Integer

        If CheckType = 0 Then
            StartJct = 1 : EndJct = MaxJctIndex       'all junctions
            ReDim ThisJct(0 To EndJct)       'redimension the jct variable
            For K = StartJct To EndJct
                ThisJct(K) = K
            Next K
        Else
            StartJct = 1 : EndJct = NEQNS   'only junctions on a solver leg
            ReDim ThisJct(0 To EndJct)
            'which junctions do not have a fixed pressure jct object (PRV or FCV)
            For K = StartJct To EndJct
                ThisJct(K) = JctNumOfEqn(K)
            Next K
        End If

        'save the values in JctObj(I) to the 2d types
        For J = StartJct To EndJct
            With JctObj(ThisJct(J))
                .OldOutputPressureStag = .OutputPressureStag
            End With
        Next J

    End Sub

    Public Sub UpdateFormIterateTime()
        'Just to update the time issue every second or so. Done during analysis execution
        Dim ExecTime As Single
        If FORMIterate Is Nothing Then Exit Sub

        With FORMIterate
            ExecTime = CurrentRunTime(StartTime)
            ' A LastDisplayTime of 0 forces the first refresh. After that the label is rewritten
            ' at most about every 5 seconds.
            If (ExecTime - 5.0!) > LastDisplayTime Or LastDisplayTime = 0 Then          'update about every 5 seconds
                LastDisplayTime = ExecTime
                .TXT_Time.Text = TimeDisplay(ExecTime, False, False, 2, -1)
                ' Lets the iterate form repaint and process pending input while the solver loop is
                ' running.
                System.Windows.Forms.Application.DoEvents()
            End If
        End With
    End Sub
    Public Sub SaveResultsAsInitialGuess(Optional ByRef SolveSystemCurve As Boolean = False)
        'copy current velocities and pressures to an array variable   
        Dim I As Integer, SaveFlag As Boolean
        Dim temp As String
        Dim ConvertFlow As Single

        ' With automated sizing at OptimizeLevel 4 or more, the initial guesses are left unchanged
        ' unless a system curve is being solved.
        If IsAutomatedSizingUsedAny() AndAlso Not SolveSystemCurve Then
            If OptimizationData.OptimizeLevel >= 4 Then Exit Sub
        End If

        'flow units.  conversion factors from preferred units for the flow
        If ParameterData.FlowType = 0 Then
            ConvertFlow = UNITS.Convert_From_CFS(ParameterData.PreferredUnits(4))
        Else
            ConvertFlow = UNITS.Convert_from_lbm_s(ParameterData.PreferredUnits(5))
        End If

        'pipes
        temp = GetPreferredFlowUnits(ParameterData.FlowType)
        For I = 1 To MaxPipeIndex
            With PipeObj(I)
                .InitialFlowType = ParameterData.FlowType
                .InitialFlowUnits = Trim(temp)
                If ParameterData.FlowType = 0 Then
                    ' Volumetric units divide the pipe flow by static density. Mass units use it
                    ' as it stands.
                    .InitialFlow = .OutputFlowPipe * ConvertFlow / DensityStaticInPipe(I, 0, -1.0E+20)
                Else
                    .InitialFlow = .OutputFlowPipe * ConvertFlow
                End If
            End With
        Next I

        'pressure units
        If ParameterData.PressureType = 0 Then
            ConvertFlow = UNITS.Convert_From_Feet(ParameterData.PreferredUnits(0))
        End If

        temp = GetPreferredPressureUnits(ParameterData.PressureType, False)

        'junctions
        For I = 1 To MaxJctIndex
            With JctObj(I)
                .InitialPressureType = ParameterData.PressureType
                .InitialPressureUnits = temp
                If .InitialPressureType = 0 Then
                Else
                    .InitialPressure = UNITS.ConvertPressure(CSng(JctObj(I).OutputPressureStag), "", ParameterData.PreferredUnits(6), -1)  'convert into current pressure units
                End If
            End With
        Next I

        'temperature
        temp = Trim(ParameterData.PreferredUnits(7))
        For I = 1 To MaxJctIndex
            With JctObj(I)
                .InitialTemperatureUnits = temp
                .InitialTemperature = UNITS.ConvertTemperature(CSng(.OutputTemperatureStag), "", temp)
                ' Clamped after unit conversion, so the limit applies to the value in the
                ' preferred units.
                .InitialTemperature = TemperatureLimit(.InitialTemperature)
            End With
        Next I

        If SolveSystemCurve = False Then
            ' When not prompting to save, the model is flagged unsaved because its initial guesses
            ' have just changed.
            If OutputData.SaveModel = 1 Then Call SaveProjectDialog(SaveFlag) Else ModelSavedFlag = False
        End If

    End Sub
    ''' <summary>
    ''' Replaces the current selection with every flow-path leg through the selected pipes and
    ''' junctions.
    ''' </summary>
    Sub SelectLegItems(ByRef ObjectType As Integer)
        'select all the flow path legs after analysis execution  

        Dim ThisPipe As Integer, ThisJct As Integer
        Dim I As Integer, J As Integer, IJct2 As Integer, ThisLeg As Integer, K As Integer, L As Integer
        Dim ObjState() As jctstatusEnum

        If NumberSelectedPipes + NumberSelectedJunctions = 0 Then Exit Sub

        If MaxJctIndex > 0 Then
            ReDim ObjState(0 To MaxJctIndex)        'state of the Jct object
        Else
            ReDim ObjState(0 To 1)                  'state of the Jct object
        End If

        'save the current selection state of all the items in the WorkSpace diagram
        If OutputData.IsThereOutput = -1 Then
            ' Junction states are captured before the legs are rebuilt and put back afterwards.
            For J = 1 To MaxJctIndex
                ObjState(J) = JctObj(J).GetJctState()
            Next J
        End If

        'select the initial junction points
        SetSolverObjConnectionIndexes(COMPDATA.objtypesEnum.objtypeBoth, 0)
        Call DetermineLegsNew(True, False)
        ' With no legs the existing selection is left as it is.
        If NumSolverLegObjs = 0 Then Exit Sub

        'restore all the selection states
        If OutputData.IsThereOutput = -1 Then
            For J = 1 To MaxJctIndex
                JctObj(J).PutJctState(ObjState(J))
            Next J
        End If

        'clear the selection array
        FORMWorkspace.DiagramWS.Selection.Clear()
        For J = 1 To NumberSelectedPipes
            PipeObj(SelectPipeArray(J)).Selected = False
        Next J
        For J = 1 To NumberSelectedJunctions
            JctObj(SelectJctArray(J)).Selected = False
        Next J

        For IJct2 = 1 To NumberSelectedPipes
            ThisPipe = SelectPipeArray(IJct2)
            ThisLeg = PipeObj(ThisPipe).PipeInWhichLeg
            If ThisLeg > 0 Then                         'is this pipe in a solver leg (junction to junction)
                SetLegSelected(ThisLeg, ObjectType)         'set all the objects in this leg to the type specified
                K = SolverLegObj(ThisLeg).FirstJctIndex     'what is the first Jct in this leg
                SetFlowPathLegs(ThisLeg, K, ObjectType)             'append all the legs that are parallel with this one
                K = SolverLegObj(ThisLeg).LastJctIndex            'what is the last Jct in this leg
                SetFlowPathLegs(ThisLeg, K, ObjectType)             'append all the legs that are parallel with this one
            End If
        Next IJct2

        'find solver legs
        For I = 1 To NumberSelectedJunctions
            ThisJct = SelectJctArray(I)
            With JctObj(ThisJct)
                ' ObjectType 1 selects only the legs, not the junction itself.
                If ObjectType <> 1 Then .Selected = True    'select the junction for Jct icons and labels or flow path vectors
                If .NumLegsAtJct > 0 Then  'leg flow
                    For K = 1 To .NumLegsAtJct
                        ThisLeg = .LegsAtJct(K)
                        SetLegSelected(ThisLeg, ObjectType)      'set all the objects in this leg to the type specified
                        L = SolverLegObj(ThisLeg).FirstJctIndex  'what is the first Jct in this leg
                        ' The search for parallel legs starts from the far end of each leg
                        ' attached to this junction.
                        If L = ThisJct Then L = SolverLegObj(ThisLeg).LastJctIndex
                        SetFlowPathLegs(ThisLeg, L, ObjectType)
                    Next K
                Else
                    ' A junction with no legs at it sits inside a leg, so parallel legs are
                    ' searched from both of that leg's ends.
                    ThisLeg = .JctInWhichLeg
                    If ThisLeg > 0 Then                         'is this jct in a solver leg
                        SetLegSelected(ThisLeg, ObjectType)         'set all the objects in this leg to the type specified
                        L = SolverLegObj(ThisLeg).FirstJctIndex     'what is the first Jct in this leg
                        SetFlowPathLegs(ThisLeg, L, ObjectType)             'append all the legs that are parallel with this one
                        L = SolverLegObj(ThisLeg).LastJctIndex            'what is the last Jct in this leg
                        SetFlowPathLegs(ThisLeg, L, ObjectType)
                    End If
                End If
            End With
        Next I

        'do not call checkbuttons as we do not want to cancel the Flow Path Legs
        Call SetSelectedArrays()        'reset the selected pipes and junctions arrays
        Call SetSelectedArraysForDiagram()

    End Sub

    Private Sub SendFinalMessages()
        Dim FinalMessage As String

        'check for errors that occurred.
        If ProtectCheckTime < GetSpecialOutputFlags(0, True) Then SolverError = SolverErrorEnum.PROTECTION_ERROR

        ' The protection check above runs first and replaces any other error code. Branch order
        ' decides the message: any positive code is reported as fatal before the named codes are
        ' compared.
        If SolverError = SolverErrorEnum.NO_ERRORS Then     'no errors encountered
            Exec_Time = CurrentRunTime(StartTime)
            TransferCompleteToForm()
        ElseIf SolverError > 0 Then 'fatal errors
            AddMessageToIterateForm("Error occurred: " & ErrorToString(SolverError))
            FORMIterate.Text = "Error"
        ElseIf SolverError = SolverErrorEnum.CANCEL_SOLVER Then 'user stopped analysis
            'nothing to do
        ElseIf SolverError = SolverErrorEnum.PROTECTION_ERROR Then
            FinalMessage = GetErrorMessage(SolverError)
            FORMIterate.LST_Message.Items.Add(FinalMessage)
            FORMIterate.LST_Message.TopIndex = FORMIterate.LST_Message.Items.Count - 1  'jump to the last element
            FORMIterate.Text = "Protection Not Found"
            FORMIterate.BTN_ViewOutput.Enabled = False
            FORMIterate.BTN_Pause.Enabled = False
            MsgBox("Copy Protection Not Found", MsgBoxStyle.Exclamation, AFTAppName)
        ElseIf SolverError < 0 Then 'light errors-solution did not converge
            FinalMessage = GetErrorMessage(SolverError)
            AddMessageToIterateForm(FinalMessage)
            FORMIterate.Text = "Convergence Failed"
            ' A transient run that did not converge has no output to view.
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                FORMIterate.BTN_ViewOutput.Enabled = False
            Else
                FORMIterate.BTN_ViewOutput.Enabled = True
            End If
            FORMIterate.BTN_Pause.Enabled = False
        End If

    End Sub

End Module
