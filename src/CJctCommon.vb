''' <summary>
''' A junction of the model, with the data of its junction type.
''' </summary>
Public Class CJctCommon
    Inherits CJctCommonBase

    ' The names the solver gives junction types when it qualifies them with this class (see
    ' JUNCTION for the numbers)
    Public Enum JctTypeEnum
        jctTypeBranch = 1
        jctNORMAL = 1
        jctSOURCE = 3
        jctTypeTank = 2
        jctTypeReservoir = 2
        jcttypePressureBoundary = 4
        jctVALVE = 8
        jctTypeValveAdjustableAreaOrifice = 8
        jcttypeControlValve = 9
        jctcontrolvalve = 9
        jctTypeCheckValve = 10
        jctVALVECHECK = 10
        jcttypeDeadEnd = 11
        jcttypeSpray = 16
        jcttypePump = 17
        jctPUMP = 17
        jcttypeReliefValve = 21
        jctVALVERELIEF = 21
        jctTypeFlash = 80
        jctTypeVessel = 81
        jctTypeXpointer = 82
        jcttypeBMP = 83
        jcttypeRodBaffle = 84
        jcttypeStart = 85
        jcttypeUserModel = 86
        JctTypeMixing = 87
    End Enum

    Public Enum JunctionTypeEnum
        Constant_Pressure = 4
        Control_Valve = 9
        Check_Valve = 10
        Relief_Valve = 21
        Delivery_Set_Pressure = 87
    End Enum

    ' SpecialCondition / SpecialConditionSolver: 0 none, 1 closed, 2 open (bypassed), 3 and above
    ' special cases of valves and pumps
    Public Enum SpecialConditionSolverEnum
        No_Special_Condition = 0
    End Enum

    Public Enum jctSpecialConditionEnum
        specialconditionNone = 0
    End Enum

    Public Enum DoneStatusEnum
        NotDone = 0
        Done = 1
    End Enum

    Public Enum reliefValveTypeEnum
        Inline = 1
        BlockedDischarge = 2
        ExitWhenOpen = 3
    End Enum

    Public Enum PipeEndEnum
        PipeDirected = 1
        PipeOther = 2
    End Enum

    ' Identity and connections
    Public ThisIsATempObj As Boolean
    Public Number As Integer
    Public Name As String = ""
    Public CustomName As String = ""
    Public SolverCustomName As String = ""
    Public JctType As Integer
    Public NumberOfPipes As Integer
    Public Selected As Boolean
    Public ShowInOutput As Boolean = True
    Public IconIndex As Integer
    Public IconRotation As Integer
    Public WSLabelDefaultLocation As Boolean
    Public OutputGridRow As Integer
    Public FluidIndex As Integer
    Public RawDataFileName As String = ""
    Public OptLinking As Integer
    Public JctOptimizationLevel As Integer
    Public GSCDesignVariableElevation As Boolean
    Public GSCDesignVariableDirty As Boolean
    Private mvarAllJctTypes As Boolean
    Private mvarJctElevation(2) As Double
    Private mvarPipeElevation As New Dictionary(Of Integer, Double)
    Private mvarDesignAlertSetID(0) As Integer
    Public NumDesignAlerts As Integer

    ' Input data
    Public TransientOutput As Integer
    Public InitialPressure As Double
    Public InitialPressureUnits As String = ""
    Public InitialPressureType As Integer
    Public InitialTemperature As Double
    Public InitialTemperatureUnits As String = ""
    Public InitialCost As Double
    Public SolverCost As Double
    Public SpecialCondition As Integer
    ''' <summary>The special condition during a transient time step (transient runs are off here).</summary>
    Public SpecialConditionForTimeStep As Integer
    ''' <summary>The times of the junction's transient event messages.</summary>
    Public TransientMessageTime(0) As Single

    ''' <summary>This junction's index in JctObj.</summary>
    Public ReadOnly Property JctIndex() As Integer
        Get
            Return Array.IndexOf(JctObj, Me)
        End Get
    End Property

    ''' <summary>Clears the concentrations of the NumFluids pure fluids for a new run.</summary>
    Public Sub InitializeConcentrations(ByVal NumFluids As Integer)
        ReDim mvarOutputConc(NumFluids)
    End Sub
    Public DesignFactorInput As Double = 1.0#
    Public SystemCurveIsFixedFlow As Boolean

    ' Solver state
    Public SpecialConditionSolver As Integer
    Public ModelStatus As Integer
    Public SolutionStatus As Integer
    Public JctClosedBy As String = ""
    Public JctDoneStatus As Integer
    Public JctEqnNumber As Integer
    Public JctInWhichLeg As Integer
    Public LegPositionIndex As Integer
    Private mvarNumLegsAtJct As Integer
    Public NumOpenLegsAtJct As Integer
    Private mvarLegsAtJctSigned(0) As Integer
    Private mvarJctState As Integer
    Private mvarCdASolver As Double = -1.0#
    Public PipeAreaForLossSqFt As Double
    Public IsDynamicMixture As Boolean

    ' Results
    Public OutputPressureStag As Double
    Public OutputPressureStatic As Double
    Public OldOutputPressureStag As Double
    Public OutputTemperatureStag As Double
    Public OutputTemperatureStatic As Double
    Public OutputEnthalpyStag As Double
    Public OutputRg As Double
    Public FlowJct As Double
    Public OutputMassFlowAcc As Double
    Public OutputVolFlowAcc As Double
    Public OutputMassFlowThruAcc As Double
    Public OutputVolFlowThruAcc As Double
    Private mvarSavedConc(0) As Double
    Private mvarSaved() As Double

    ' Transient data and events (this program runs steady-state only)
    Public TransientExists As Boolean
    Public TransientData0 As New CRawDataSet
    Public TransientData1 As New CRawDataSet
    Public TransientDataExtrapolated As Boolean
    Public AbsoluteTime As Integer
    Public StartIndex As Integer
    Public PctDependentValues As Integer
    Public RepeatTransient(1) As Boolean
    Public TransEventFlag As Integer
    Public TransientSpecialCondition As Integer
    Public JctHasEvents As Boolean
    Public EventStartTime As Single
    Public TimeLastEvent As Single
    Public EventFirstObjectIndex(2) As Integer
    Public EventFirstLocation(2) As Integer
    Public EventParameter(2) As Integer
    Public EventOperator(2) As Integer
    Public EventValueSolver(2) As Double
    Public EventSecondObjectIndex(2) As Integer
    Public EventSecondLocation(2) As Integer
    Private mvarTransientMessages As New List(Of String)

    ' The data of each junction type
    Public JBranch As New CJctBranch
    Public JTank As New CJctTank
    Public JFlowKnown As New CJctFlowKnown
    Public JPresKnown As New CJctPresKnown
    Public JElbow As New CJctElbow
    Public JTeeWye As New CJctTeeWye
    Public JValve As New CJctValve
    Public JControlValve As New CJctControlValve
    Public JCheckValve As New CJctCheckValve
    Public JOrifice As New CJctOrifice
    Public JVenturi As New CJctVenturi
    Public JScreen As New CJctScreen
    Public JHeatExch As New CJctHeatExch
    Public JSpray As New CJctSpray
    Public JPump As New CJctPump
    Public JThreeWayValve As New CJctThreeWayValve
    Public JSeparator As New CJctSeparator
    Public JGenComp As New CJctGenComp
    Public JReliefValve As New CJctReliefValve
    Private mvarNoTypeData As New CJctTypeData

    Public Sub New()
        For Each d As CJctTypeData In New CJctTypeData() {JBranch, JTank, JFlowKnown, JPresKnown, JElbow, JTeeWye, JValve, JControlValve, JCheckValve, JOrifice, JVenturi, JScreen, JHeatExch, JSpray, JPump, JThreeWayValve, JSeparator, JGenComp, JReliefValve, mvarNoTypeData}
            d.Parent = Me
        Next
    End Sub

    ''' <summary>
    ''' Makes this object carry the data of every junction type (the program-wide template).
    ''' </summary>
    Public Sub SetObjWithAllJctTypes()
        mvarAllJctTypes = True
    End Sub

    ''' <summary>
    ''' Makes this a junction of type NewType (17 when not given: the compressor objects of the
    ''' suggestion list) with fresh type data.
    ''' </summary>
    Public Sub InitializeJctType(Optional ByVal NewType As Integer = 17)
        JctType = NewType
        JPump = New CJctPump
        JPump.Parent = Me
    End Sub

    ''' <summary>
    ''' The heading of junction type JctTypeNumber's section in a custom component database.
    ''' </summary>
    Public Function GetCustomHeader(ByVal JctTypeNumber As Integer) As String
        Return "[CUSTOM " & UCase(JunctionTypeText(JctTypeNumber)) & "]"
    End Function

    ''' <summary>
    ''' Takes the compressor data of a custom compressor of the suggestion list.
    ''' </summary>
    Public Sub SetInternalToCustomJct(ByVal CustomJct As CCustomJct)
        CustomName = CustomJct.CustomName
        JPump = CustomJct.InternalJctObj
        JPump.Parent = Me
    End Sub

    ''' <summary>
    ''' Hands back the value start-up stored at the colour key offset by Index.
    ''' </summary>
    Public Function CheckAndSetIconColors(ByVal Index As Integer) As Double
        Return COMPDATA.WorkspacePref.ColorArray(COMPDATA.WorkspacePref.ColorKey + Index)
    End Function

    ' Accessors the solver calls by their get_/set_ names
    Public Shadows Function get_PipeIndex(ByVal Index As Integer) As Integer
        Return PipeIndex(Index)
    End Function

    Public Shadows Function get_PipeIndexSigned(ByVal Index As Integer) As Integer
        Return PipeIndexSigned(Index)
    End Function

    Public Shadows Function get_OutputConc(ByVal Index As Integer) As Double
        Return OutputConc(Index)
    End Function

    Public Shadows Sub set_OutputConc(ByVal Index As Integer, ByVal value As Double)
        OutputConc(Index) = value
    End Sub

    ''' <summary>
    ''' The number of the Index-th connected pipe, with the sign of PipeIndexSigned (+ the pipe
    ''' enters the junction, - it leaves).
    ''' </summary>
    Public ReadOnly Property PipeNumber(ByVal Index As Integer) As Integer
        Get
            Dim p As Integer = PipeIndex(Index)
            If p < 1 Or PipeObj Is Nothing Then Return 0
            If p > UBound(PipeObj) Then Return 0
            Return Math.Sign(PipeIndexSigned(Index)) * PipeObj(p).Number
        End Get
    End Property

    ''' <summary>
    ''' Connects the pipe Signed (as PipeIndexSigned) to the junction: a pipe entering it goes after
    ''' the entering pipes and before the leaving ones, as the solver takes a two-pipe junction's
    ''' first pipe as its inlet; a pipe leaving it goes last.
    ''' </summary>
    Public Sub ConnectPipe(ByVal Signed As Integer)
        NumberOfPipes += 1
        Dim n As Integer = NumberOfPipes
        Do While Signed > 0 AndAlso n > 1 AndAlso PipeIndexSigned(n - 1) < 0
            PipeIndexSigned(n) = PipeIndexSigned(n - 1)
            n -= 1
        Loop
        PipeIndexSigned(n) = Signed
    End Sub

    ''' <summary>
    ''' The design alert set IDs of the junction (1 to NumDesignAlerts).
    ''' </summary>
    Default Public Property DesignAlertSetID(ByVal Index As Integer) As Integer
        Get
            If Index > UBound(mvarDesignAlertSetID) Then Return 0
            Return mvarDesignAlertSetID(Index)
        End Get
        Set(ByVal value As Integer)
            If Index > UBound(mvarDesignAlertSetID) Then ReDim Preserve mvarDesignAlertSetID(Index)
            mvarDesignAlertSetID(Index) = value
            If Index > NumDesignAlerts Then NumDesignAlerts = Index
        End Set
    End Property

    ''' <summary>
    ''' "5 (Name)": the junction number (with its letter J when WithLetter), then the name in
    ''' parentheses (after a space without them when Parens is False).
    ''' </summary>
    Public Function NumberAndName(Optional ByVal WithLetter As Boolean = False, Optional ByVal TagLang As Integer = 1, Optional ByVal Parens As Boolean = True) As String
        Dim s As String = CStr(Number)
        If WithLetter Then s = "J" & s
        If Len(Trim(Name)) > 0 Then
            If Parens Then
                s = s & " (" & Trim(Name) & ")"
            Else
                s = s & " " & Trim(Name)
            End If
        End If
        Return s
    End Function

    ' Elevations in feet: JctElevation(1) at the inlet, (2) at the outlet (equal unless set apart)
    Public Property JctElevation(ByVal Index As Integer) As Double
        Get
            If Index < 1 Or Index > 2 Then Index = 1
            Return mvarJctElevation(Index)
        End Get
        Set(ByVal value As Double)
            If Index < 1 Or Index > 2 Then
                mvarJctElevation(1) = value
                mvarJctElevation(2) = value
            Else
                mvarJctElevation(Index) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The elevation in feet of the end of pipe number PipeNum at this junction: the junction's
    ''' elevation unless the pipe's own elevation there was set.
    ''' </summary>
    Public Property PipeElevationFeet(ByVal PipeNum As Integer) As Double
        Get
            If mvarPipeElevation.ContainsKey(PipeNum) Then Return mvarPipeElevation(PipeNum)
            Return mvarJctElevation(1)
        End Get
        Set(ByVal value As Double)
            mvarPipeElevation(PipeNum) = value
        End Set
    End Property

    ' The solver legs at this junction: LegsAtJctSigned(k) is +L for a leg that starts here and
    ' -L for one that ends here; LegsAtJct(k) is the leg index L.
    Public Property LegsAtJctSigned(ByVal Index As Integer) As Integer
        Get
            If Index < 0 Or Index > UBound(mvarLegsAtJctSigned) Then Return 0
            Return mvarLegsAtJctSigned(Index)
        End Get
        Set(ByVal value As Integer)
            If Index > UBound(mvarLegsAtJctSigned) Then ReDim Preserve mvarLegsAtJctSigned(Index)
            mvarLegsAtJctSigned(Index) = value
        End Set
    End Property

    Public Property NumLegsAtJct() As Integer
        Get
            Return mvarNumLegsAtJct
        End Get
        Set(ByVal value As Integer)
            mvarNumLegsAtJct = value
        End Set
    End Property

    Public ReadOnly Property LegsAtJct(ByVal Index As Integer) As Integer
        Get
            Return Math.Abs(LegsAtJctSigned(Index))
        End Get
    End Property

    Public Function GetJctState() As Integer
        Return mvarJctState
    End Function

    Public Sub PutJctState(ByVal State As Integer)
        mvarJctState = State
    End Sub

    ''' <summary>
    ''' The factor the solver applies to the junction's loss (1 unless the user gave another).
    ''' </summary>
    Public Function DesignFactor(Optional ByVal Kind As Integer = 0) As Double
        Return DesignFactorInput
    End Function

    ''' <summary>
    ''' The effective flow area (CdA, square feet) the solver uses at the junction; below zero
    ''' when none is set.
    ''' </summary>
    Public Property CdASolver(Optional ByVal Reduced As Boolean = False) As Double
        Get
            Return mvarCdASolver
        End Get
        Set(ByVal value As Double)
            mvarCdASolver = value
        End Set
    End Property

    Public Sub CdASolverSet(ByVal value As Double)
        mvarCdASolver = value
    End Sub

    Public Function CdASolverExists() As Boolean
        Return mvarCdASolver > 0.0#
    End Function

    ''' <summary>
    ''' Whether the junction sets the reference pressure of its network: assigned pressures
    ''' always, tanks and assigned flows when their data say so.
    ''' </summary>
    Public Function IsReferencePressure() As Boolean
        Select Case JctType
            Case 2 : Return JTank.IsReferencePressure
            Case 3 : Return JFlowKnown.UseReferencePressure
            Case 4 : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' The data object of the junction's own type.
    ''' </summary>
    Public ReadOnly Property SpecificJunctionType() As CJctTypeData
        Get
            Select Case JctType
                Case 1 : Return JBranch
                Case 2 : Return JTank
                Case 3 : Return JFlowKnown
                Case 4 : Return JPresKnown
                Case 6 : Return JElbow
                Case 7 : Return JTeeWye
                Case 8 : Return JValve
                Case 9 : Return JControlValve
                Case 10 : Return JCheckValve
                Case 12 : Return JOrifice
                Case 13 : Return JVenturi
                Case 14 : Return JScreen
                Case 15 : Return JHeatExch
                Case 16 : Return JSpray
                Case 17 : Return JPump
                Case 18 : Return JThreeWayValve
                Case 19 : Return JSeparator
                Case 20 : Return JGenComp
                Case 21 : Return JReliefValve
                Case Else : Return mvarNoTypeData
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Sets the flow area the junction's losses are based on: the area of the connected pipe
    ''' that the type's BaseAreaType names (upstream, downstream, smaller, larger).
    ''' </summary>
    Public Sub UpdatePipeAreaForLoss(ByVal Kind As Integer)
        Dim i As Integer, p As Integer, a As Double, aUp As Double, aDown As Double
        Dim aMin As Double = -1.0#, aMax As Double = 0.0#
        For i = 1 To NumberOfPipes
            p = PipeIndex(i)
            If p > 0 Then
                a = PipeObj(p).Area(Kind)
                If PipeIndexSigned(i) > 0 Then aUp = a Else aDown = a
                If aMin < 0.0# Or a < aMin Then aMin = a
                If a > aMax Then aMax = a
            End If
        Next i
        Select Case SpecificJunctionType.BaseAreaType
            Case 0 : PipeAreaForLossSqFt = If(aUp > 0.0#, aUp, aDown)
            Case 1 : PipeAreaForLossSqFt = If(aDown > 0.0#, aDown, aUp)
            Case 2 : PipeAreaForLossSqFt = Math.Max(aMin, 0.0#)
            Case Else : PipeAreaForLossSqFt = aMax
        End Select
    End Sub

    ''' <summary>
    ''' The ratio of the area the loss factor was given for to the area the solver applies it
    ''' to (1 when no separate base area is given).
    ''' </summary>
    Public Function BaseAreaRatio() As Double
        Dim BaseArea As Double = SpecificJunctionType.BaseAreaSqFt
        If BaseArea > 0.0# And PipeAreaForLossSqFt > 0.0# Then Return BaseArea / PipeAreaForLossSqFt
        Return 1.0#
    End Function

    ''' <summary>
    ''' The loss factor of an area change from the first connected pipe to the second, referred
    ''' to the smaller area: (1 - a)^2 for an expansion and 0.5 (1 - a) for a contraction, a being
    ''' the ratio of the smaller to the larger area.
    ''' </summary>
    Public Function JAreaChange(ByVal Kind As Integer) As Double
        If NumberOfPipes < 2 Then Return 0.0#
        Dim a1 As Double = PipeObj(PipeIndex(1)).Area(Kind)
        Dim a2 As Double = PipeObj(PipeIndex(2)).Area(Kind)
        If a1 <= 0.0# Or a2 <= 0.0# Then Return 0.0#
        If a1 < a2 Then Return (1.0# - a1 / a2) ^ 2
        Return 0.5# * (1.0# - a2 / a1)
    End Function

    ''' <summary>
    ''' Saves the mixture concentrations (and restores them) around a concentration iteration.
    ''' </summary>
    Public Sub SaveRestoreConcentrations(ByVal Action As Integer)
        If Action = saverestoreEnum.dataSave Then
            mvarSavedConc = CType(mvarOutputConc.Clone, Double())
        Else
            mvarOutputConc = CType(mvarSavedConc.Clone, Double())
        End If
    End Sub

    Public Function GetSavedConc(ByVal Index As Integer) As Double
        If Index < 0 Or Index > UBound(mvarSavedConc) Then Return 0.0#
        Return mvarSavedConc(Index)
    End Function

    ' The recent results kept while the solver tries a change it may take back
    Public Sub SaveRecentOutputToTempVars()
        mvarSaved = New Double() {OutputPressureStag, OutputPressureStatic, OutputTemperatureStag, OutputTemperatureStatic, OutputEnthalpyStag, FlowJct}
    End Sub

    Public Sub LoadRecentOutputFromTempVars()
        If mvarSaved Is Nothing Then Exit Sub
        OutputPressureStag = mvarSaved(0)
        OutputPressureStatic = mvarSaved(1)
        OutputTemperatureStag = mvarSaved(2)
        OutputTemperatureStatic = mvarSaved(3)
        OutputEnthalpyStag = mvarSaved(4)
        FlowJct = mvarSaved(5)
    End Sub

    ''' <summary>
    ''' Clears the results of the junction.
    ''' </summary>
    Public Sub ClearOutput()
        OutputPressureStag = 0.0#
        OutputPressureStatic = 0.0#
        OldOutputPressureStag = 0.0#
        OutputTemperatureStag = 0.0#
        OutputTemperatureStatic = 0.0#
        OutputEnthalpyStag = 0.0#
        OutputRg = 0.0#
        FlowJct = 0.0#
        OutputMassFlowAcc = 0.0#
        OutputVolFlowAcc = 0.0#
        OutputMassFlowThruAcc = 0.0#
        OutputVolFlowThruAcc = 0.0#
        ReDim mvarOutputConc(0)
        SolutionStatus = 0
    End Sub

    ''' <summary>
    ''' Puts the input data into the solver's fields before a run: the special condition, and
    ''' open state and no result status.
    ''' </summary>
    Public Sub SetupInitialSolverData(ByVal SolverType As Integer, Optional ByVal ClearMessagesFlag As Boolean = True)
        SpecialConditionSolver = SpecialCondition
        ModelStatus = 0
        SolutionStatus = 0
        mvarJctState = 0
        TransientDataExtrapolated = False
        If ClearMessagesFlag Then ClearTransientMessages()
        ' The boundary values in solver units (psia, deg. R)
        With JTank
            If UnitsExist(.SurfacePressureUnits) Then .SurfacePressureSolver = ConvertPressure(.SurfacePressure, .SurfacePressureUnits, "", -1)
            If UnitsExist(.TemperatureUnits) Then .TemperatureSolver = ConvertTemperature(.Temperature, .TemperatureUnits, "")
        End With
        With JPresKnown
            If UnitsExist(.PressureUnits) Then .PressureSolver = ConvertPressure(.Pressure, .PressureUnits, "", -1)
            .PressureSteady = CSng(.PressureSolver)
            If UnitsExist(.TemperatureUnits) Then .TemperatureSolver = ConvertTemperature(.Temperature, .TemperatureUnits, "")
        End With
        With JSpray
            If UnitsExist(.ExitPressureUnits) Then .ExitPressureSolver = ConvertPressure(.ExitPressure, .ExitPressureUnits, "", -1)
        End With
        ' A control valve's failure actions (0 open, 1 closed; open by default) and its set volume
        ' flow (ControlType 0) in ft3/sec
        With JControlValve
            .FailureActionInletSolver = If(.UseDefaultFailureAction, 0, .FailureActionInlet)
            .FailureActionOutletSolver = If(.UseDefaultFailureAction, 0, .FailureActionOutlet)
            If .ControlType = 0 And UnitsExist(.ControlUnits) Then .FlowControlSteady = CSng(.ControlValue * Convert_To_CFS(.ControlUnits))
        End With
    End Sub

    ' Transient data: this program has no transient runs, so a junction has none.
    Public Function TransientDataExists() As Boolean
        Return TransientExists
    End Function

    Public Sub SetupTransientData(ByVal SolverUnits As Boolean)
    End Sub

    Public Sub TransientUpdate()
    End Sub

    ' Event messages of the junction
    Public Sub AddTransientMessage(ByVal Message As String, Optional ByVal Time As Single = 0)
        mvarTransientMessages.Add(Message)
    End Sub

    Public Sub ClearTransientMessages()
        mvarTransientMessages.Clear()
    End Sub

    Public ReadOnly Property NumTransientMessages() As Integer
        Get
            Return mvarTransientMessages.Count
        End Get
    End Property

    Public ReadOnly Property TransientMessages(ByVal Index As Integer) As String
        Get
            Return mvarTransientMessages(Index - 1)
        End Get
    End Property

    ' Costs: the cost module is off in this program, so a junction has no cost items.
    Public ReadOnly Property NumCostItems() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Function CostItem(ByVal Index As Integer) As Object
        Return Nothing
    End Function

    Public Function CostTypeAmount(ByVal CostType As Integer) As Double
        Return 0.0#
    End Function

    Public Function GetCostForType(ByVal CostType As Integer) As Double
        Return 0.0#
    End Function

    ''' <summary>The junction's position in the workspace (pixels at 100 % zoom).</summary>
    Public XLocation As Single
    Public YLocation As Single

    ''' <summary>
    ''' Moves the elevation kept for pipe number OldNum to NewNum when that pipe is renumbered.
    ''' </summary>
    Public Sub RenumberPipeElevation(ByVal OldNum As Integer, ByVal NewNum As Integer)
        If Not mvarPipeElevation.ContainsKey(OldNum) Then Exit Sub
        mvarPipeElevation(NewNum) = mvarPipeElevation(OldNum)
        mvarPipeElevation.Remove(OldNum)
    End Sub

End Class
