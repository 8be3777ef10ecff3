' Resets solver state for a flow network and runs the transient event checks.
' SetupInitialSolverData sets the temperature and pressure bounds, the transient timing,
' per-junction and per-pipe solver data, and the pure-fluid table passed to the Chempak property
' library. UpdateEvents uses each junction's event flag to choose which of its two events to test,
' and StartNewEvents_Fathom reads the monitored quantity, judges it with TestEvent and advances
' the flag. Module-wide arrays such as JctObj, PipeObj, SolverLegObj, the topping-junction index
' arrays and the pure-fluid arrays are read and written in place. Option Compare Text makes every
' string equality here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod


#Disable Warning IDE2006 ' Naming Styles


    ''' <summary>
    ''' Fills TempStrArray with one display string per heat-exchanger summary row, for the text-only
    ''' column chosen by OutType. Each row's junction comes from
    ''' GetHexSumJctIndexOrValueFromOutFile, and a row whose junction index is 0 or less gets the
    ''' text from GetSpecialOutputTextNA. TempStrArray must already be sized to hold LastDataObj.
    ''' </summary>
    Public Sub GetHexSumTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowHexIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As Integer, ByRef Index As Integer)
        Dim M As Integer, FirstDataObj As Integer, LastDataObj As Integer
        Dim JctIndex As Integer
        Dim PropValue As Double

        ' Index picks the rows: a positive value fills only that slot, -1 fills
        ' 1..MSHexSumOutput.NumItems, and 0 or any other negative fills 1..NumDataObjs. For Index
        ' = 4, only TempStrArray(4) changes.
        If (Index > 0) Then
            '   Just do one object
            FirstDataObj = Index
            LastDataObj = Index
        ElseIf (Index = -1) Then
            '   Do all objects
            FirstDataObj = 1
            LastDataObj = MSHexSumOutput.NumItems
        Else
            FirstDataObj = 1
            LastDataObj = NumDataObjs
        End If

        Select Case OutType
            Case COutputFlagByteBit.JctLinkRef
                ' This is the column for the Hex "name" (i.e. Link Ref of the Hex Jct)
                '   Header: "Hx ID"
                For M = FirstDataObj To LastDataObj
                    ' Get the jct index for display
                    GetHexSumJctIndexOrValueFromOutFile(Index, M, RowHexIndex, OutType, 0, False, JctIndex, PropValue)

                    If (JctIndex > 0) Then
                        TempStrArray(M) = JctObj(JctIndex).Name
                    Else
                        TempStrArray(M) = GetSpecialOutputTextNA()
                    End If
                Next M

            Case COutputFlagByteBit.JctName
                For M = FirstDataObj To LastDataObj
                    ' Get the jct index for display
                    GetHexSumJctIndexOrValueFromOutFile(Index, M, RowHexIndex, OutType, 0, False, JctIndex, PropValue)

                    If (JctIndex > 0) Then
                        ' The linked junction's number and name are shown only when a thermal link
                        ' number is set and the junction has no special condition. Otherwise the
                        ' replacement text for thermal data is shown.
                        If ((JctObj(JctIndex).JHeatExch.LinkThermalToHexNumber > 0) And (JctObj(JctIndex).SpecialCondition = 0)) Then
                            TempStrArray(M) = JctObj(JctObj(JctIndex).JHeatExch.LinkThermalToHexIndex).NumberAndName(True, 1, True)
                        Else
                            TempStrArray(M) = GetSpecialOutputText(GetSpecialOutputFlags(COutputFlagByteBit.JctReplaceThermalWithStd, False))
                        End If
                    Else
                        TempStrArray(M) = GetSpecialOutputTextNA()
                    End If
                Next M

            Case COutputFlagByteBit.HexHexType
                For M = FirstDataObj To LastDataObj
                    ' Get the jct index for display
                    GetHexSumJctIndexOrValueFromOutFile(Index, M, RowHexIndex, OutType, 0, False, JctIndex, PropValue)

                    If (JctIndex > 0) Then
                        ' Without modeled heat transfer the exchanger type is not shown, and the
                        ' same replacement text is written instead.
                        If IsHeatTransferModeled() Then
                            TempStrArray(M) = HeatExchTypeText(JctObj(JctIndex).JHeatExch.HexType)
                        Else
                            TempStrArray(M) = GetSpecialOutputText(GetSpecialOutputFlags(COutputFlagByteBit.JctReplaceThermalWithStd, False))
                        End If
                    Else
                        TempStrArray(M) = GetSpecialOutputTextNA()
                    End If
                Next M

            ' Any other OutType is not a text column handled here, so every row in range gets the
            ' N/A text.
            Case Else
                For M = FirstDataObj To LastDataObj
                    TempStrArray(M) = GetSpecialOutputTextNA
                Next M

        End Select

    End Sub


    ''' <summary>
    ''' Returns the 1-based position of JctIndex in a topping array by linear search. It returns 0
    ''' when there is no match, when NumToppingJcts is 0, or when ActualOrDownstream is neither 1
    ''' nor 2. Mode 1 searches ToppingJctIndex and mode 2 searches SetToppingJctIndex, and with
    ''' duplicates the first position wins.
    ''' </summary>
    Public Function GetToppingArrIndex(ByRef JctIndex As Integer, ByRef ActualOrDownstream As Integer) As Integer

        Dim J As Integer, ArrayIndex As Integer

        ArrayIndex = 0

        If ActualOrDownstream = 1 Then

            For J = 1 To NumToppingJcts
                If ToppingJctIndex(J) = JctIndex Then
                    ArrayIndex = J
                    Exit For
                End If
            Next J


        ElseIf ActualOrDownstream = 2 Then   ' Checking for originally set Arrays

            For J = 1 To NumToppingJcts
                If SetToppingJctIndex(J) = JctIndex Then
                    ArrayIndex = J
                    Exit For
                End If
            Next J


        End If

        GetToppingArrIndex = ArrayIndex

    End Function
    ''' <summary>
    ''' Depth-first walk from JctIndex along LegIndex. It is True only when no path from the far
    ''' junction, through legs not yet visited, reaches a boundary. Each leg is marked done before
    ''' recursing, so cycles cannot loop forever. The marks are not cleared here, so a leg visited
    ''' once is skipped by later calls.
    ''' </summary>
    Private Function IsPresJctIsolated(ByRef JctIndex As Integer, ByRef LegIndex As Integer) As Boolean

        Dim DownLegIndex As Integer
        Dim WorkJctIndex As Integer
        Dim K As Integer

        Dim ReturnValue As Boolean

        SolverLegObj(LegIndex).LegDoneStatus = judDone

        ' get downstream link/other jct
        WorkJctIndex = SolverLegObj(LegIndex).GetOtherJctIndex(JctIndex)

        ' check downstream jct to see if maybe it is a boundary (and therefore automatic closure of leg
        If IsJctABoundary(WorkJctIndex) Then
            ' A boundary at the far end means the walk is not isolated. That junction is marked
            ' done and the result is False.
            JctObj(WorkJctIndex).JctDoneStatus = judDone


            ' since it is a boundary, it is isolated, return false
            ReturnValue = False
        Else

            For K = 1 To JctObj(WorkJctIndex).NumLegsAtJct

                DownLegIndex = JctObj(WorkJctIndex).LegsAtJct(K)

                If SolverLegObj(DownLegIndex).LegDoneStatus = judNotDone Then
                    ' The first non-isolated branch ends the search, and Exit Function leaves the
                    ' result at its Boolean default, False.
                    If Not IsPresJctIsolated(WorkJctIndex, DownLegIndex) Then
                        ' the downstream leg is not isolated, return false
                        ReturnValue = False
                        Exit Function
                    End If

                End If


            Next K

            ' all legs are EXPLICITLY identified as "isolated", return true
            ReturnValue = True
        End If


        IsPresJctIsolated = ReturnValue
        Exit Function

    End Function
    ''' <summary>
    ''' True when JctIndex appears among the first NumToppingJcts entries of SetToppingJctIndex. The
    ''' parameter is Object, so with Option Strict Off the comparison is resolved at run time.
    ''' </summary>
    Private Function IsSetToppingJct(ByRef JctIndex As Object) As Boolean


        Dim J As Integer
        IsSetToppingJct = False

        For J = 1 To NumToppingJcts
            If SetToppingJctIndex(J) = JctIndex Then
                IsSetToppingJct = True
                Exit Function
            End If

        Next J
    End Function
    ''' <summary>
    ''' LegNumber 0 prints every solver leg. Any other value prints only that leg, so it must be a
    ''' valid leg index.
    ''' </summary>
    Public Sub DbgPrintAllLegObjs(Optional ByRef LegNumber As Integer = 0)
        Dim L As Integer, FirstLeg As Integer, LastLeg As Integer
        If (LegNumber = 0) Then
            FirstLeg = 1
            LastLeg = NumSolverLegObjs
        Else
            FirstLeg = LegNumber
            LastLeg = LegNumber
        End If

        For L = FirstLeg To LastLeg
            SolverLegObj(L).dbgPrintObjsInLeg()
        Next L


    End Sub
    Private Sub DbgPrintClosedLegs()

        Dim I As Integer


        For I = 1 To NumSolverLegObjs
            If SolverLegObj(I).LegType = CLegObject.legtypeEnum.legtypeClosed Then

            End If
        Next I
    End Sub

    ''' <summary>
    ''' Resets all solver inputs for an analysis of the given type. Temperature and pressure limits
    ''' come first, then the transient timing and tank count, then each junction's and pipe's own
    ''' setup, then events and fluid properties. Non-transient runs skip the transient block and
    ''' always leave EventsExist False.
    ''' </summary>
    Private Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum, Optional ByRef ClearMessagesFlag As Boolean = True)

        Dim M As Integer
        Dim N As Integer
        Dim I As Integer

        SetupTPLimits()

        If (SolverType = analysisTypeEnum.analysisTypeTransientXTS) Then

            TransientSolverError = SolverErrorEnum.NO_ERRORS
            DeltaTime = TransientControl.TimeStepSeconds
            TransientStartTimeSeconds = TransientControl.StartTimeSeconds
            TransientStopTimeSeconds = TransientControl.StopTimeSeconds
            ' Only difference method 1 gets the absolute tolerance converted to feet. A tolerance
            ' of 0.5 with a conversion factor of 3.28 gives 1.64.
            If (TransientControl.DifferenceMethod = 1) Then
                TransientControl.AbsoluteToleranceFt = TransientControl.AbsoluteTolerance * Convert_To_Feet(TransientControl.AbsoluteToleranceUnits)
            End If
            AllowExtrapolation = (GeneralPref.ExtrapolateData <> 0)

            If ClearMessagesFlag Then
                ClearTransientMessagesByTime()
            End If

            ' An existing time format is kept. A blank one takes the time-step units if they
            ' exist, else the general time units.
            If EmptyString(OutputData.TimeFormat) Then

                If UnitsExist(TransientControl.TimeStepUnits) Then
                    OutputData.TimeFormat = TransientControl.TimeStepUnits
                Else
                    OutputData.TimeFormat = TransientControl.TimeUnits

                End If
            End If

            ' this call sets up the displayed AbsoluteTime Index for the plots
            UpdateTimeIndex()
            UpdateTimeLabelTooltip(TimeLabelEnum.plotTimeLabel)
            UpdateTimeFormatting()
            UpdateTimeLabelSize(TimeLabelEnum.plotTimeLabel)

            ' Counts tanks whose TankType is 1 or more among the first NumberOfComponentTypes(2)
            ' entries of JctTank. The count restarts at 0 on each setup, so repeated runs do not
            ' accumulate.
            NumFiniteTanks = 0
            For N = 1 To NumberOfComponentTypes(2)
                If JctTank(N).JTank.TankType >= 1 Then
                    NumFiniteTanks = NumFiniteTanks + 1
                End If

            Next N

        End If
        'setup the solver data for an initial GSC solve
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            GSCManager.SetupBoundsSolver()
        End If

        ' Every junction and pipe slot up to its maximum index is set up, and only junctions
        ' receive the flag that controls message clearing.
        For M = 1 To MaxJctIndex
            JctObj(M).SetupInitialSolverData(SolverType, ClearMessagesFlag)
        Next M

        For I = 1 To MaxPipeIndex
            PipeObj(I).SetupInitialSolverData(SolverType)
        Next I

        If SolverType = analysisTypeEnum.analysisTypeTransientXTS Then
            EventsExist = CheckEventsExist()
        Else
            EventsExist = False 'If solver type is not transient then there are no events
        End If

        ' Only when the first project fluid has type 2 or 3 is Chempak set up, and then for all
        ' project fluids. Other types skip it.
        Select Case SystemData.ProjectFluid(1).FluidType 'GLOBALS.fldtypEnum

            Case 2, 3
                ChempakInitialize(1, SystemData.NumberOfProjectFluids)

        End Select

    End Sub

    ''' <summary>
    ''' Sets the solver's temperature and pressure bounds. A stored limit replaces its default only
    ''' when its units exist and its value is above -10000. For example, a stored maximum
    ''' temperature of -20000 keeps the default 10000.
    ''' </summary>
    Private Sub SetupTPLimits()
        ' set defaults (in Kelvin and Pascal)
        MaxTemperatureLimit = 10000
        MinTemperatureLimit = 0.00001
        If UnitsExist(SolutionData.MaxMinTemperatureLimitUnits) Then
            If SolutionData.MaxTemperatureLimit > -10000 Then
                MaxTemperatureLimit = ConvertTemperature(SolutionData.MaxTemperatureLimit, SolutionData.MaxMinTemperatureLimitUnits, "")
            End If
            If SolutionData.MinTemperatureLimit > -10000 Then
                MinTemperatureLimit = ConvertTemperature(SolutionData.MinTemperatureLimit, SolutionData.MaxMinTemperatureLimitUnits, "")
            End If
        End If

        ' set defaults (in Kelvin and Pascal)
        MaxPressureLimit = 100000
        MinPressureLimit = 0.001
        If UnitsExist(SolutionData.MaxMinPressureLimitUnits) Then
            If SolutionData.MaxPressureLimit > -10000 Then
                MaxPressureLimit = ConvertPressure(SolutionData.MaxPressureLimit, SolutionData.MaxMinPressureLimitUnits, "", -1)
            End If
            If SolutionData.MinPressureLimit > -10000 Then
                MinPressureLimit = ConvertPressure(SolutionData.MinPressureLimit, SolutionData.MaxMinPressureLimitUnits, "", -1)
            End If
        End If

        ' Limit checking is switched back on at every setup, whatever its earlier state.
        IgnoreTPLimits = False
    End Sub

    Private Sub SetupTransientData_Fathom()

    End Sub

    ''' <summary>
    ''' If the old output file exists, copies it under the next free transient output name and
    ''' returns that name. Otherwise it returns OldOutFileName unchanged and touches no file.
    ''' </summary>
    Public Function RenameOutFile(ByRef OldOutFileName As String, ByRef OldOutFileNameFullPath As String, Optional ByRef KillOldFile As Boolean = True) As String


        Dim NewOutFileName As String
        Dim NewOutFileNameFullPath As String

        NewOutFileName = OldOutFileName

        If FileExists(OldOutFileNameFullPath) Then

            NewOutFileName = GetAvailableTransientOutputFilename()
            NewOutFileNameFullPath = BuildFilePath(NewOutFileName, 7, 0)

            ' The copy comes before the delete, so if FileCopy raises an error, Kill is never
            ' reached and the old file remains.
            FileCopy(OldOutFileNameFullPath, NewOutFileNameFullPath)

            If KillOldFile Then
                Kill(OldOutFileNameFullPath)
            End If

        End If

        RenameOutFile = NewOutFileName

    End Function

    ''' <summary>
    ''' Builds the list of distinct pure fluids, with their Chempak identifiers, used by project
    ''' fluids FluidIndexStart..FluidIndexEnd, then hands it to AFTSetupChempak. The arrays are
    ''' 1-based and slot 0 is unused.
    ''' </summary>
    Public Sub ChempakInitialize(ByRef FluidIndexStart As Integer, ByRef FluidIndexEnd As Integer)
        ' this returns an array of pure fluid names that need to be initialized
        Dim K As Integer, NewNameFlag As Boolean
        Dim FluidNum As Integer
        Dim PureFluidCount As Integer
        Dim M As Integer

        PureFluidCount = 0

        With SystemData

            For FluidNum = FluidIndexStart To FluidIndexEnd
                With .ProjectFluid(FluidNum)
                    ' no mixture
                    If .CPNumFluidsInMixture = DEFAULT_ZERO Then
                        NewNameFlag = True
                        ' Scans backward for an existing name. Under Option Compare Text the match
                        ' ignores case, so "Water" and "WATER" count once. Example: fluid 1 is
                        ' pure Water and fluid 2 mixes Water 0.7 with Ethanol 0.3, giving
                        ' PureFluidCount 2 with names Water then Ethanol.
                        For K = PureFluidCount To 1 Step -1
                            If (.FluidName = PureFluidNames(K)) Then
                                NewNameFlag = False
                                Exit For
                            End If
                        Next K
                        If (NewNameFlag) Then
                            PureFluidCount = PureFluidCount + 1
                            ' Both arrays grow by one slot together, so a name and its identifier
                            ' always share an index.
                            ReDim Preserve PureFluidNames(PureFluidCount)
                            ReDim Preserve PureFluidIR(PureFluidCount)
                            PureFluidNames(PureFluidCount) = .FluidName
                            PureFluidIR(PureFluidCount) = CShort(.CPFluid_IR)
                        End If

                    Else
                        For M = 1 To .CPNumFluidsInMixture
                            With .CPMixture(M)
                                If .MixtureFraction >= 0.000001 And .Fluid_IR > 0 Then
                                    NewNameFlag = True
                                    For K = PureFluidCount To 1 Step -1
                                        If (.Fluidname = PureFluidNames(K)) Then
                                            NewNameFlag = False
                                            Exit For
                                        End If
                                    Next K
                                    If (NewNameFlag) Then
                                        PureFluidCount = PureFluidCount + 1
                                        ReDim Preserve PureFluidNames(PureFluidCount)
                                        ReDim Preserve PureFluidIR(PureFluidCount)
                                        PureFluidNames(PureFluidCount) = .Fluidname
                                        PureFluidIR(PureFluidCount) = CShort(.Fluid_IR)
                                    End If
                                End If
                            End With
                        Next M

                    End If
                End With
            Next FluidNum

        End With

        NumberOfPureFluids = PureFluidCount

        ' ReDim without Preserve, so the aliases are rebuilt from scratch on each call, one per
        ' pure fluid.
        ReDim PureFluidNameAlias(NumberOfPureFluids)

        For K = 1 To NumberOfPureFluids
            PureFluidNameAlias(K) = GetFluidAlias(PureFluidNames(K))
        Next K

        AFTSetupChempak(PathObj(PathEnum.PathArrow).CurrentPath, PureFluidIR, NumberOfPureFluids)

    End Sub

    ''' <summary>
    ''' Tests one pending event of junction JctIndex at CurrentTime. NextIndex arrives as 1 or 2 and
    ''' is reduced to a 0-based event slot. It is passed by value, so the caller's variable is
    ''' unchanged. The monitored quantity, threshold and operator are gathered according to the
    ''' event parameter, then TestEvent decides whether the event starts.
    ''' </summary>
    Public Sub StartNewEvents_Fathom(ByRef JctIndex As Integer, NextIndex As Integer, ByRef CurrentTime As Single)
        Dim TempOutput As Single, PipeEndIr As ePipeEndIr
        Dim k As Integer
        Dim PipeIndex As Integer
        Dim JctIndex2 As Integer
        Dim ThresholdValue As Single
        Dim TempThreshold As Single
        Dim WorkOperator As Integer
        Dim EventString As String

        NextIndex = NextIndex - 1

        With JctObj(JctIndex)

            ' Junctions without events, or with TransientSpecialCondition equal to judGreater, are
            ' never tested.
            If Not .JctHasEvents Or .TransientSpecialCondition = judGreater Then
                Exit Sub
            End If

            JctIndex2 = .EventFirstObjectIndex(NextIndex)

            k = .EventFirstObjectIndex(NextIndex)
            PipeEndIr = .EventFirstLocation(NextIndex)

            Select Case .EventParameter(NextIndex)
                Case eventTime
                    TempOutput = CurrentTime
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventTimeSinceLastEvent
                    TempOutput = CurrentTime - .TimeLastEvent
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventPipePressureStatic
                    TempOutput = PipeObj(JctIndex2).OutputPressureStatic(PipeEndIr)
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventPipePressureStag
                    TempOutput = PipeObj(JctIndex2).OutputPressureStag(PipeEndIr)
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventPipeFlow
                    TempOutput = PipeObj(JctIndex2).OutputFlowPipe
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                ' Parameters with empty branches leave the output, threshold and operator at 0.
                ' TestEvent then checks 0 > 0, which is False, so those events never start here.
                Case eventPipeHeat

                Case eventJctPressureStatic

                Case eventJctPressureStag

                Case eventJctFlow

                Case eventJctHeat

                Case eventPumpSpeed
                    If JctObj(k).JctType = judPump Then
                        TempOutput = JctObj(k).JPump.SpeedSolver
                    End If
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                ' State events always compare for equality and ignore the stored operator. If the
                ' junction is not that kind of valve, the output stays 0.
                Case eventCheckValveState
                    JctIndex2 = .EventFirstObjectIndex(NextIndex)
                    If JctObj(JctIndex2).JctType = judCheckValve Then
                        TempOutput = JctObj(JctIndex2).JCheckValve.ValveState
                    End If
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = judEqual

                Case eventReliefValveState
                    JctIndex2 = .EventFirstObjectIndex(NextIndex)
                    If JctObj(JctIndex2).JctType = judReliefValve Then
                        TempOutput = JctObj(JctIndex2).JReliefValve.ValveState
                    End If
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = judEqual

                Case eventControlValveState
                    If JctObj(JctIndex2).JctType = judControlValve Then
                        TempOutput = JctObj(JctIndex2).JControlValve.TransientState
                    End If
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = judEqual

                ' The result is the end-2 static pressure of the junction's first pipe minus the
                ' end-1 static pressure of its second pipe. For example, 520 and 480 give 40.
                Case eventPipePressureDiffStatic
                    JctIndex2 = .EventFirstObjectIndex(NextIndex)
                    PipeIndex = JctObj(JctIndex2).PipeIndex(2)

                    TempOutput = PipeObj(PipeIndex).OutputPressureStatic(1) 'upstream pressure
                    PipeIndex = JctObj(JctIndex2).PipeIndex(1)

                    TempOutput = PipeObj(PipeIndex).OutputPressureStatic(2) - TempOutput  'downstream pressure minus the upstream
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventPipePressureDiffStag
                    JctIndex2 = .EventFirstObjectIndex(NextIndex)
                    PipeIndex = JctObj(JctIndex2).PipeIndex(2)

                    TempOutput = PipeObj(PipeIndex).OutputPressureStag(1) 'upstream pressure
                    PipeIndex = JctObj(JctIndex2).PipeIndex(1)

                    TempOutput = PipeObj(PipeIndex).OutputPressureStag(2) - TempOutput 'downstream pressure minus the upstream
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)
                Case eventJctPressureDiffStatic

                Case eventJctPressureDiffStag

                ' Takes the static-pressure difference between two pipe locations, where location
                ' 1 means end 1 and any other value means end 2. For example, a first location at
                ' 300 and a second at 250 give 50, which is compared with the threshold.
                Case eventPipeLiquidHoldupFraction
                    PipeIndex = .EventFirstObjectIndex(NextIndex)

                    If (.EventFirstLocation(NextIndex) = 1) Then
                        PipeEndIr = 1 'first nodal location
                    Else
                        PipeEndIr = 2 'last
                    End If

                    TempOutput = PipeObj(PipeIndex).OutputPressureStatic(PipeEndIr) 'upstream pressure

                    PipeIndex = .EventSecondObjectIndex(NextIndex)
                    If (.EventSecondLocation(NextIndex) = 1) Then
                        PipeEndIr = 1 'first nodal location
                    Else
                        PipeEndIr = 2 'last
                    End If

                    ThresholdValue = PipeObj(PipeIndex).OutputPressureStatic(PipeEndIr)
                    TempOutput = TempOutput - ThresholdValue
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventPipeVapeHoldupFraction

                    PipeIndex = .EventFirstObjectIndex(NextIndex)

                    If (.EventFirstLocation(NextIndex) = 1) Then
                        PipeEndIr = 1 'first nodal location
                    Else
                        PipeEndIr = 2 'last
                    End If

                    TempOutput = PipeObj(PipeIndex).OutputPressureStag(PipeEndIr) 'upstream pressure

                    PipeIndex = .EventSecondObjectIndex(NextIndex)
                    If (.EventSecondLocation(NextIndex) = 1) Then
                        PipeEndIr = 1 'first nodal location
                    Else
                        PipeEndIr = 2 'last
                    End If

                    ThresholdValue = PipeObj(PipeIndex).OutputPressureStag(PipeEndIr)

                    TempOutput = TempOutput - ThresholdValue
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventJctLiquidPressureDiffStatic

                Case eventJctVaporPressureDiffStatic

                Case eventTankPressure
                    JctIndex2 = .EventFirstObjectIndex(NextIndex)

                    TempOutput = JctObj(JctIndex2).JTank.SurfacePressureSolver
                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

                Case eventValveDiff

                    JctIndex2 = .EventFirstObjectIndex(NextIndex)
                    Dim Ptr(1) As Double
                    Dim JctPtr(1) As Integer
                    JctPtr(1) = JctIndex2
                    ' GetValveSumOutputVars works on arrays, so the single junction is wrapped in
                    ' one-element arrays at index 1, and the differential comes back in Ptr(1).
                    GetValveSumOutputVars(1, JctPtr, Ptr, COutputFlagByteBit.ValveDifferentialPressureUsDs, "Decimal", 1, True, -1, False)
                    'DP=P1-P2
                    TempOutput = Ptr(1)

                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)
                Case eventValveOpening, eventValveClosure

                    JctIndex2 = .EventFirstObjectIndex(NextIndex)

                    'Output the correct Cv value
                    Select Case JctObj(JctIndex2).JctType
                        Case judValve
                            TempOutput = JctObj(JctIndex2).JValve.LastCv
                        Case judControlValve
                            TempOutput = JctObj(JctIndex2).JControlValve.LastCv
                        Case judCheckValve
                            TempOutput = JctObj(JctIndex2).JCheckValve.LastCv
                        Case judReliefValve
                            TempOutput = JctObj(JctIndex2).JReliefValve.LastCv
                    End Select

                    TempThreshold = .EventValueSolver(NextIndex)
                    WorkOperator = .EventOperator(NextIndex)

            End Select

            ' When the test passes, the flag becomes the 1-based number of the event just started,
            ' so slot 0 gives flag 1. TimeLastEvent is reset, so eventTimeSinceLastEvent then
            ' measures from CurrentTime.
            If TestEvent(TempOutput, TempThreshold, WorkOperator) Then
                .TransEventFlag = NextIndex + 1
                ' The start time is shifted back by GetEventStartTime. For example, CurrentTime 10
                ' and a returned 2 give EventStartTime 8.
                .EventStartTime = CurrentTime - GetEventStartTime(JctIndex, NextIndex)
                .TimeLastEvent = CurrentTime
                If (.TransEventFlag = 1) Then
                    EventString = BuildEventMessage(JctIndex, CurrentTime, "first event started")
                ElseIf (.TransEventFlag = 2) Then
                    EventString = BuildEventMessage(JctIndex, CurrentTime, "second event started")

                End If
                .AddTransientMessage(EventString, CurrentTime)
            End If


        End With

    End Sub


    ''' <summary>
    ''' Compares a value with a threshold using operator codes 0 to 5, and any other code returns
    ''' False. Code 5 rounds both values with CInt first, so 2.6 and 3 match, and CInt rounds halves
    ''' to even, so 2.5 becomes 2. Code 2 requires exact equality of the Single values.
    ''' </summary>
    Public Function TestEvent(ByRef CurrentValue As Single, ByRef ThresholdValue As Single, ByRef CurrentOperator As Integer) As Boolean
        Dim ReturnValue As Boolean

        ReturnValue = False

        Select Case CurrentOperator
            Case 0 'greater than
                If CurrentValue > ThresholdValue Then
                    ReturnValue = True
                End If

            Case 1 'Greater than or equal to
                If CurrentValue >= ThresholdValue Then
                    ReturnValue = True
                End If

            Case 2 'Equal to
                If CurrentValue = ThresholdValue Then
                    ReturnValue = True
                End If

            Case 3 'Less than or equal to
                If CurrentValue <= ThresholdValue Then
                    ReturnValue = True
                End If

            Case 4 'Less than
                If CurrentValue < ThresholdValue Then
                    ReturnValue = True
                End If

            Case 5 'Boolean For up to 32 Items
                If CInt(CurrentValue) = CInt(ThresholdValue) Then
                    ReturnValue = True
                End If


        End Select

        TestEvent = ReturnValue

    End Function

    ''' <summary>
    ''' For every junction, chooses which event StartNewEvents_Fathom tests from TransEventFlag and
    ''' .AbsoluteTime. Flag 0 tests event 1. Flag 1 tests event 2 only when .AbsoluteTime is 2 or
    ''' more. Flag 2 tests event 1 again only when .AbsoluteTime equals 2. Any other state tests
    ''' nothing.
    ''' </summary>
    Public Sub UpdateEvents(ByRef CurrentTime As Single)

        Dim J As Integer, K As Integer

        For J = 1 To MaxJctIndex
            With JctObj(J)

                Select Case .TransEventFlag
                    Case 0   ' Pre-event
                        K = 1
                    Case 1   ' In-Progress
                        If .AbsoluteTime >= 2 Then
                            K = 2
                        Else
                            K = 0
                        End If

                    Case 2   ' Post-event
                        If .AbsoluteTime = 2 Then
                            K = 1
                        Else
                            K = 0
                        End If
                    Case Else
                        K = 0

                End Select

                If K >= 1 Then
                    StartNewEvents_Fathom(J, K, CurrentTime)

                End If
            End With
        Next J
    End Sub
    ''' <summary>
    ''' Returns property UnknownType at pressure P1 from one other known property. The temperature
    ''' is found first: it is used directly when KnownType is 1, and otherwise derived through
    ''' ChempakTempFromP_Any. UnknownType 1 returns that temperature, 2 or above asks Chempak at P1
    ''' and T1, and 0 or below returns 0.
    ''' </summary>
    Public Function ChempakPropertyFromP_Any(ByRef UnknownType As Integer, ByRef KnownType As Integer, ByRef P1 As Double, ByRef Known As Double) As Double
        Dim ReturnValue As Double
        Dim TempStatus As Integer
        Dim T1 As Double

        If KnownType = 1 Then
            T1 = Known
        Else
            T1 = ChempakTempFromP_Any(KnownType, Known, P1)
        End If

        Select Case UnknownType
            Case 1
                ReturnValue = T1
            Case Is >= 2
                ReturnValue = Chempak.AFTGetChempakPropertyPT(UnknownType, P1, T1, 0, TempStatus, 0, True, 1)

        End Select

        ChempakPropertyFromP_Any = ReturnValue

    End Function

#Enable Warning IDE2006 ' Naming Styles

End Module
