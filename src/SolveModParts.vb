Option Compare Text
Option Strict Off
Option Explicit On

' The parts of SolveMod its callers need that the other SolveMod files do not hold.
Partial Module SolveMod

#Region "Limits and timing"

    ''' <summary>
    ''' The Double twin of TemperatureLimitVariant: the temperature held between
    ''' MinTemperatureLimit and MaxTemperatureLimit unless IgnoreTPLimits is set.
    ''' </summary>
    Public Function TemperatureLimit(ByVal InTemp As Double) As Double
        TemperatureLimit = InTemp
        If IgnoreTPLimits Then Exit Function
        If InTemp > MaxTemperatureLimit Then TemperatureLimit = MaxTemperatureLimit
        If InTemp < MinTemperatureLimit Then TemperatureLimit = MinTemperatureLimit
    End Function

    ''' <summary>
    ''' Seconds run since TimeStarted (a Timer reading); a run across midnight adds a day.
    ''' </summary>
    Public Function CurrentRunTime(ByVal TimeStarted As Single) As Single
        Dim Elapsed As Double = Microsoft.VisualBasic.DateAndTime.Timer - TimeStarted
        If Elapsed < 0 Then Elapsed = Elapsed + 86400.0#
        Return CSng(Elapsed)
    End Function

    ''' <summary>
    ''' The text of a junction's transient event; the time is kept with the message itself.
    ''' </summary>
    Public Function BuildEventMessage(ByVal JctIndex As Integer, ByVal EventTime As Single, ByVal EventText As String) As String
        Return "J" & ToSTR(JctObj(JctIndex).Number) & " " & EventText
    End Function

#End Region

#Region "Relaxation"

    ''' <summary>
    ''' Sets the flow and pressure relaxation to full steps (the model keeps no relaxation of its
    ''' own; automatic relaxation, type 0, lowers the flow relaxation in CheckFlowSolutionProgress)
    ''' and starts the record of the lowest flow changes again.
    ''' </summary>
    Public Sub SetRelaxationParams(ByVal ResetProgress As Boolean)
        FlowRelax = 1.0!
        PressureRelax = 1.0!
        LowestAbsFlowChange = 1.0E+30
        LowestRelFlowChange = 1.0E+30
        NumIterationsSinceFlowChangeLowered = 0
    End Sub

#End Region

#Region "Connections, legs and equations"

    ''' <summary>
    ''' Sets each pipe's UpstreamJctIndex and DownstreamJctIndex from the pipes its junctions list
    ''' (JctObj.PipeIndexSigned: + the pipe enters the junction, - it leaves it). Index 0 does
    ''' every pipe; junctions keep their lists as they are.
    ''' </summary>
    Public Sub SetSolverObjConnectionIndexes(ByVal ObjType As COMPDATA.objtypesEnum, ByVal Index As Integer)
        Dim J As Integer, N As Integer, Signed As Integer, PipeIndex As Integer
        If ObjType = COMPDATA.objtypesEnum.objtypeJct Then Exit Sub
        For PipeIndex = If(Index > 0, Index, 1) To If(Index > 0, Index, MaxPipeIndex)
            PipeObj(PipeIndex).UpstreamJctIndex = 0
            PipeObj(PipeIndex).DownstreamJctIndex = 0
        Next
        For J = 1 To MaxJctIndex
            For N = 1 To JctObj(J).NumberOfPipes
                Signed = JctObj(J).PipeIndexSigned(N)
                PipeIndex = Math.Abs(Signed)
                If PipeIndex > 0 And PipeIndex <= MaxPipeIndex And (Index = 0 Or Index = PipeIndex) Then
                    If Signed < 0 Then
                        PipeObj(PipeIndex).UpstreamJctIndex = J
                    Else
                        PipeObj(PipeIndex).DownstreamJctIndex = J
                    End If
                End If
            Next N
        Next J
    End Sub

    ''' <summary>
    ''' Builds SolverLegObj: legs start at every junction that ends legs, then at any pipe left
    ''' (loops through plain two-pipe junctions), open pipes before closed ones; CreateLegsRecursive
    ''' follows each leg and its branches. Then every pipe learns its leg (PipeInWhichLeg), every
    ''' junction inside a leg that leg (JctInWhichLeg), and every leg end junction its legs
    ''' (LegsAtJctSigned: + the leg ends there, - it starts there, as FVector and the Jacobian read
    ''' them) and how many of them are open (NumOpenLegsAtJct).
    ''' </summary>
    Public Sub SetupSolverLegObjects(ByRef IncludeClosed As Boolean)
        Dim PipeDone() As Boolean
        Dim JctDone() As Boolean
        Dim J As Integer, N As Integer, PipeIndex As Integer, Pass As Integer, LegIndex As Integer
        Dim Reverse As Boolean = False
        ' A tank (pressure boundary) with two or more pipes ends every leg at it: its pipes are
        ' held from the walks, and legs start from it along them before any other.
        Dim Holds As Func(Of Integer, Boolean) = Function(x) JctObj(x).NumberOfPipes > 1 AndAlso IsJctAPressTypeBoundary(x)
        Dim Held(MaxPipeIndex) As Boolean

        ClearSolverLegObjs()
        ReDim JctDone(MaxJctIndex)
        For J = 1 To MaxJctIndex
            For N = 1 To JctObj(J).NumberOfPipes
                If Holds(J) Then Held(JctObj(J).PipeIndex(N)) = True
            Next N
        Next J
        PipeDone = CType(Held.Clone(), Boolean())

        For Pass = 1 To 2
            ' Pass 1 takes open pipes only, so a leg never starts in a closed pipe while an open
            ' one could carry it.
            For Each J In Enumerable.Range(1, MaxJctIndex).OrderBy(Function(x) Not Holds(x))
                If JctObj(J).NumberOfPipes <> 2 OrElse JctAtLegEndPoint(J, IncludeClosed) <> 0 OrElse Holds(J) Then
                    For N = 1 To JctObj(J).NumberOfPipes
                        PipeIndex = JctObj(J).PipeIndex(N)
                        If PipeIndex > 0 AndAlso (Not PipeDone(PipeIndex) OrElse Held(PipeIndex) And Holds(J)) AndAlso (Pass = 2 OrElse PipeObj(PipeIndex).PipeClosedBy = "") Then
                            Held(PipeIndex) = False
                            CreateLegsRecursive(J, PipeIndex, PipeDone, JctDone, IncludeClosed, Reverse)
                        End If
                    Next N
                End If
            Next J
            For PipeIndex = 1 To MaxPipeIndex
                If Not PipeDone(PipeIndex) AndAlso (Pass = 2 OrElse PipeObj(PipeIndex).PipeClosedBy = "") Then
                    CreateLegsRecursive(PipeObj(PipeIndex).UpstreamJctIndex, PipeIndex, PipeDone, JctDone, IncludeClosed, Reverse)
                End If
            Next PipeIndex
        Next Pass

        For J = 1 To MaxJctIndex
            JctObj(J).NumLegsAtJct = 0
            JctObj(J).NumOpenLegsAtJct = 0
            JctObj(J).JctInWhichLeg = 0
        Next J
        For LegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                For N = 1 To .NumPipes
                    PipeIndex = .PipeIndex(N)
                    PipeObj(PipeIndex).PipeInWhichLeg = LegIndex
                    ' Junctions inside the leg (not its ends) know the leg they sit in.
                    For Each J In {PipeObj(PipeIndex).UpstreamJctIndex, PipeObj(PipeIndex).DownstreamJctIndex}
                        If J > 0 AndAlso J <> .FirstJctIndex AndAlso J <> .LastJctIndex Then JctObj(J).JctInWhichLeg = LegIndex
                    Next
                Next N
                AddLegAtJct(.FirstJctIndex, -LegIndex)
                AddLegAtJct(.LastJctIndex, LegIndex)
            End With
        Next LegIndex
    End Sub

    Private Sub AddLegAtJct(ByVal JctIndex As Integer, ByVal SignedLegIndex As Integer)
        If JctIndex <= 0 Then Exit Sub
        With JctObj(JctIndex)
            .NumLegsAtJct = .NumLegsAtJct + 1
            .LegsAtJctSigned(.NumLegsAtJct) = SignedLegIndex
            If SolverLegObj(Math.Abs(SignedLegIndex)).LegType <> CLegObject.legtypeEnum.legtypeClosed Then .NumOpenLegsAtJct = .NumOpenLegsAtJct + 1
        End With
    End Sub

    ''' <summary>
    ''' Gives a pressure equation to every leg end junction whose pressure is not known and that
    ''' has a leg of variable flow (type below legtypeDependentIndirect, the legs ReduceEquations
    ''' keeps an equation for): JctNumOfEqn(1..NEQNS) holds the junctions and each junction its
    ''' JctEqnNumber.
    ''' </summary>
    Public Sub SetNEQNS()
        Dim J As Integer, N As Integer, Variable As Boolean
        NEQNS = 0
        ReDim JctNumOfEqn(MaxJctIndex)
        For J = 1 To MaxJctIndex
            With JctObj(J)
                .JctEqnNumber = 0
                Variable = False
                For N = 1 To .NumLegsAtJct
                    If SolverLegObj(.LegsAtJct(N)).LegType < CLegObject.legtypeEnum.legtypeDependentIndirect Then Variable = True
                Next N
                If Variable AndAlso Not IsKnownPressure(J) AndAlso Not IsSetToppingJct(J) Then
                    NEQNS = NEQNS + 1
                    JctNumOfEqn(NEQNS) = J
                    .JctEqnNumber = NEQNS
                End If
            End With
        Next J
        ReDim Preserve JctNumOfEqn(NEQNS)
        ReDim FlowAtEqnJct(NEQNS)
    End Sub

    ''' <summary>
    ''' Equal pressures at both ends of a variable leg give it no derivative (JacobianOffDiag skips
    ''' a zero difference) and can leave the matrix singular, so such an unknown junction is moved
    ''' slightly, by a different amount for each equation.
    ''' </summary>
    Private Sub AdjHeadsEqual()
        Dim Eqn As Integer, J As Integer, N As Integer, OtherJct As Integer
        For Eqn = 1 To NEQNS
            J = JctNumOfEqn(Eqn)
            For N = 1 To JctObj(J).NumLegsAtJct
                With SolverLegObj(JctObj(J).LegsAtJct(N))
                    If .LegType = CLegObject.legtypeEnum.legtypeVariable Then
                        If JctObj(J).LegsAtJctSigned(N) > 0 Then OtherJct = .FirstJctIndex Else OtherJct = .LastJctIndex
                        If OtherJct > 0 AndAlso OtherJct <> J AndAlso JctObj(OtherJct).OutputPressureStag = JctObj(J).OutputPressureStag Then
                            If JctObj(J).OutputPressureStag = 0 Then
                                JctObj(J).OutputPressureStag = 0.001 * Eqn
                            Else
                                JctObj(J).OutputPressureStag = JctObj(J).OutputPressureStag * (1.0# + 0.0001 * Eqn)
                            End If
                        End If
                    End If
                End With
            Next N
        Next Eqn
    End Sub

#End Region

#Region "Final results"

    ''' <summary>
    ''' Temperature changes between each flowing pipe and its end junctions, as CalcFinalDP does
    ''' for pressure: DT_In from the upstream junction to the pipe inlet, DT_Out from the pipe
    ''' outlet to the downstream junction.
    ''' </summary>
    Public Sub CalcFinalDT()
        Dim PipeIndex As Integer, UpJct As Integer, DownJct As Integer
        ReDim DT_In(MaxPipeIndex)
        ReDim DT_Out(MaxPipeIndex)
        For PipeIndex = 1 To MaxPipeIndex
            GetPipeUpDownJcts(PipeIndex, UpJct, DownJct)
            If PipeObj(PipeIndex).OutputFlowPipe <> 0.0# Then
                If UpJct > 0 Then DT_In(PipeIndex) = JctObj(UpJct).OutputTemperatureStag - PipeObj(PipeIndex).OutputTemperatureStag(1)
                If DownJct > 0 Then DT_Out(PipeIndex) = PipeObj(PipeIndex).OutputTemperatureStag(2) - JctObj(DownJct).OutputTemperatureStag
            End If
        Next PipeIndex
    End Sub

#End Region


#Region "Small helpers"

    ''' <summary>
    ''' The remainder of Value divided by Divisor for floating point numbers (Value - Divisor *
    ''' Int(Value / Divisor)), so 11.5 and 5 give 1.5.
    ''' </summary>
    Public Function Remainder(ByVal Value As Double, ByVal Divisor As Double) As Double
        If Divisor = 0 Then Return Value
        Return Value - Divisor * Int(Value / Divisor)
    End Function

    ''' <summary>
    ''' The output file named after the project, in the project's folder, with the extension.
    ''' </summary>
    Public Function CreateDefaultOutfileName(ByVal Extension As String) As String
        Dim Folder As String = If(Len(ProjectDir) > 0, ProjectDir, My.Application.Info.DirectoryPath)
        Return IO.Path.Combine(Folder, IO.Path.GetFileNameWithoutExtension(ProjectName) & "." & Extension)
    End Function

    ''' <summary>
    ''' The names of the time formats of OutputData.TimeFormatIndex (0 is plain seconds).
    ''' </summary>
    Public Function GetNumberFormatTextFromIndex(ByVal Index As Integer) As String
        Select Case Index
            Case 1 : Return "hh:mm:ss"
            Case 2 : Return "days hh:mm:ss"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' True for standard or normal volumetric flow units.
    ''' </summary>
    Public Function IsStdNormFlow(ByVal FlowUnits As String) As Boolean
        Dim u As String = LCase(Trim(FlowUnits))
        Return u.Contains("std") Or u.Contains("norm") Or u.StartsWith("scf") Or u.StartsWith("mmscf") Or u.StartsWith("nm3") Or u.StartsWith("sm3")
    End Function

    ''' <summary>
    ''' Adds a line to the batch run's error list.
    ''' </summary>
    Public Sub AddStringToBatchErrorArray(ByVal Text As String)
        NumBatchErrorArray = NumBatchErrorArray + 1
        ReDim Preserve BatchErrorArray(NumBatchErrorArray)
        BatchErrorArray(NumBatchErrorArray) = Text
    End Sub

#End Region

#Region "Model state"

    ''' <summary>
    ''' SelectPipeArray and SelectJctArray (1-based) from the objects' Selected flags.
    ''' </summary>
    Public Sub SetSelectedArrays()
        Dim i As Integer
        NumberSelectedPipes = 0
        ReDim SelectPipeArray(MaxPipeIndex)
        For i = 1 To MaxPipeIndex
            If PipeObj(i).Selected Then
                NumberSelectedPipes += 1
                SelectPipeArray(NumberSelectedPipes) = i
            End If
        Next i
        NumberSelectedJunctions = 0
        ReDim SelectJctArray(MaxJctIndex)
        For i = 1 To MaxJctIndex
            If JctObj(i).Selected Then
                NumberSelectedJunctions += 1
                SelectJctArray(NumberSelectedJunctions) = i
            End If
        Next i
    End Sub

    ''' <summary>
    ''' The workspace draws selection from the objects' Selected flags, so it only needs a redraw.
    ''' </summary>
    Public Sub SetSelectedArraysForDiagram()
        If FORMWorkspace IsNot Nothing Then FORMWorkspace.Invalidate(True)
    End Sub

    ''' <summary>
    ''' Clears which object closed each pipe and junction.
    ''' </summary>
    Public Sub ClearClosedByFlags()
        For i As Integer = 1 To MaxPipeIndex
            PipeObj(i).PipeClosedBy = ""
        Next
        For i As Integer = 1 To MaxJctIndex
            JctObj(i).JctClosedBy = ""
        Next
    End Sub

    ''' <summary>
    ''' True when the closed-by tag names the object itself ("J5" or "P5", or just "5").
    ''' </summary>
    Public Function IsObjClosedByItself(ByVal ObjType As COMPDATA.objtypesEnum, ByVal Number As Integer, ByVal ClosedBy As String) As Boolean
        Dim Own As String = If(ObjType = COMPDATA.objtypesEnum.objtypePipe, "P", "J") & CStr(Number)
        Dim t As String = UCase(Trim(ClosedBy))
        Return t = Own Or t = CStr(Number)
    End Function

    ''' <summary>
    ''' True when any pump or compressor junction controls a flow or a pressure.
    ''' </summary>
    Public Function ControlledPumpsExist() As Boolean
        For J As Integer = 1 To MaxJctIndex
            If JctObj(J).JctType = 17 Then
                With JctObj(J).JPump
                    If .IsControlFlowPump Or .IsControlDischargePressurePump Or .IsControlSuctionPressurePump Then Return True
                End With
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The speed of a controlling pump: the speed the solver has reached for it.
    ''' </summary>
    Public Function CalcCtrlPumpSpeed(ByVal JctIndex As Integer, ByVal Unused As Object) As Single
        Return JctObj(JctIndex).JPump.SpeedSolver
    End Function

    ''' <summary>
    ''' The control valve judged alone when several fail; 0 lets each one be judged.
    ''' </summary>
    Public Function WeakestControlValve() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' A three-way valve passes pressure between two of its legs when neither is closed.
    ''' </summary>
    Public Function ThreeWayValveCanPassPressure(ByVal LegIndex As Integer, ByVal OtherLegIndex As Integer, ByVal JctIndex As Integer) As Boolean
        Return SolverLegObj(LegIndex).LegType < CLegObject.legtypeEnum.legtypeClosed And SolverLegObj(OtherLegIndex).LegType < CLegObject.legtypeEnum.legtypeClosed
    End Function

    ''' <summary>
    ''' Junction types the program offers (those with a name).
    ''' </summary>
    Public Function IsJctTypeValidForApp(ByVal JctType As Integer) As Boolean
        Return Len(JunctionTypeText(JctType)) > 0
    End Function

    ''' <summary>
    ''' True when a junction of the type is shown in the output.
    ''' </summary>
    Public Function IsAtleastOneShown(ByVal JctType As Integer, ByVal Window As Integer) As Boolean
        For J As Integer = 1 To MaxJctIndex
            If JctObj(J).JctType = JctType AndAlso JctObj(J).ShowInOutput Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The slurry model in use; the program models none.
    ''' </summary>
    Public Function SlurryMode() As slurrymodeEnum
        Return slurrymodeEnum.slurrymodeNone
    End Function

#End Region


#Region "Features the program keeps off: sizing, costs, goal seek, slurry, transient, design alerts"
    ' None of these features has its driving code in the program (the demo has every module
    ' off), so each routine does the least its callers accept: nothing to size, cost, report or
    ' warn about.

    Public IPRMSaveContinuous(0) As Integer
    Public RPRMSaveContinuous(0) As Double
    Public IPRMSaveDiscrete(0) As Integer
    Public RPRMSaveDiscrete(0) As Double
    Public PipeSizeRange() As Object
    Public Const DEFAULT_ZERO As Integer = 0
    ' FORMOutput.WarningLevel steps: 1 notes, 2 warnings (the Warnings tab is shown), 3 and 4
    ' warnings shown in red.

    ''' <summary>
    ''' The number format for NumFields decimals ("#,##0.00" for 2).
    ''' </summary>
    Public Function BuildFormatString(ByVal NumFields As Integer) As String
        If NumFields <= 0 Then Return "#,##0"
        Return "#,##0." & New String("0"c, NumFields)
    End Function

    Public Function CheckModelSize() As Integer
        Return SolverErrorEnum.NO_ERRORS
    End Function

    Public Function CheckModelSetup(ByRef PipeRows() As Integer, ByRef JctRows() As Integer, ByVal ShowMessages As Boolean) As Integer
        Return SolverErrorEnum.NO_ERRORS
    End Function

    Public Function CheckModelSetupNonCritical(ByRef PipeRows() As Integer, ByRef JctRows() As Integer, ByVal ShowMessages As Boolean) As Integer
        Return SolverErrorEnum.NO_ERRORS
    End Function

    Public Function GetPipeLinkText(ByVal OptimizeFlag As Object, ByVal LinkData As Object) As String
        Return ""
    End Function

    Public Function GetGSCGoalText(ByVal ObjectType As Object, ByVal ParameterType As Object) As String
        Return ""
    End Function

    Public Sub ClearBestObjective()
    End Sub

    Public Sub FindMaxMinDia()
    End Sub

    Public Sub RemoveUnusedColumns(ByVal Grid As Object, ByVal FirstColumn As Integer)
    End Sub

    Public Sub DispPipeDesignAlerts(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
    End Sub

    Public Sub DispJctDesignAlerts(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
    End Sub

    Public Sub DispPumpDesignAlerts(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
    End Sub

    Public Sub DispValveDesignAlerts(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
    End Sub

    Public Sub DispTankDesignAlerts(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
    End Sub

    Public Sub DispPipeTransientResults()
    End Sub

    Public Function CheckEventsExist() As Boolean
        Return False
    End Function

    Public Function GetEventStartTime(ByVal JctIndex As Integer, ByVal EventIndex As Integer) As Single
        Return 0
    End Function

    ''' <summary>
    ''' A transient output file name not yet taken in the output folder.
    ''' </summary>
    Public Function GetAvailableTransientOutputFilename() As String
        Dim Name As String
        Dim i As Integer = 0
        Do
            i += 1
            Name = IO.Path.GetFileNameWithoutExtension(ProjectName) & "_" & CStr(i) & ".out"
        Loop While FileExists(BuildFilePath(Name, 7, 0))
        Return Name
    End Function

    Public Sub UpdateTimeIndex()
    End Sub

    Public Sub UpdateTimeLabelTooltip(ByVal Label As TimeLabelEnum)
    End Sub

    Public Sub UpdateTimeFormatting()
    End Sub

    Public Sub UpdateTimeLabelSize(ByVal Label As TimeLabelEnum)
    End Sub

    Public Sub CheckTimingParameters()
    End Sub

    Public Sub ChkExtrapolatedTransientData()
    End Sub

    Public Sub ChkPumpViscosityCorrections()
    End Sub

    Public Sub CheckVariableDensityUse()
    End Sub

    Public Sub CheckDisabledBalance()
    End Sub

    Public Sub CheckJctDeltas()
    End Sub

    Public Function GetDeltaSymbol(ByVal DeltaType As Integer) As String
        Return "Δ"
    End Function

    Public Sub ChangeMenus(ByVal MenuState As Integer)
    End Sub

#End Region

#Region "Files"

    ''' <summary>
    ''' Writes the output window's general lists to a text file.
    ''' </summary>
    Public Sub SaveOutputFile(ByVal FileName As String, ByVal Window As Integer)
        ' Demo option 1 does not copy results out.
        If DemoType = 1 Then Exit Sub
        Dim Lines As New List(Of String)
        For Each Item As Object In FORMOutput.LST_GeneralOutput.Items
            Lines.Add(CStr(Item))
        Next
        Lines.Add("")
        For Each Item As Object In FORMOutput.LST_GeneralWarnings.Items
            Lines.Add(CStr(Item))
        Next
        IO.File.WriteAllLines(FileName, Lines)
    End Sub

    ''' <summary>
    ''' PDF output needs a report printer, which this edition does not have.
    ''' </summary>
    Public Sub SaveOutputPDFFile(ByVal FileName As String)
    End Sub

#End Region


#Region "Enums of SolveMod"

    Public Enum eRelaxationType
        AUTO_RELAX = 0
        USER_RELAX = 1
    End Enum

    ''' <summary>
    ''' SolutionData.RelaxationType: 0 automatic (as eRelaxationType.AUTO_RELAX), 1 the user's
    ''' fixed values.
    ''' </summary>
    Public Enum RelaxationTypeEnum
        RelaxationTypeAutomatic = 0
        RelaxationTypeStandard = 1
    End Enum

    ''' <summary>
    ''' SolutionData.SolutionMethod: 6 lumped adiabatic, 7 lumped isothermal.
    ''' </summary>
    Public Enum NET_SolutionEnum
        GasSimplified = 6
        IsothermalFlow = 7
    End Enum

    Public Enum AbsFlowRateID
        Volume = 0
        Mass = 1
    End Enum

    ''' <summary>
    ''' Indexes of ParameterData.PreferredUnits.
    ''' </summary>
    Public Enum PQ_Enum
        CFlow = 4
        MFlow = 5
        Pres = 6
        Enth = 9
    End Enum

    Public Const CSN_BEGIN_SPCL_CASE As Integer = 3
    Public Const specialconditionsolverClosing As Integer = 1
    Public Const specialconditionsolverRegulating As Integer = 2

    Public Enum SpecialConditionEnum
        None = 0
    End Enum

    Public Enum SpecialEnum
        StageSolving = 2
    End Enum

    Public Enum eLegType
        LEGTYPE_HAS_TWO_CLOSED_END = 8
    End Enum

    Public Enum enumChokeStatus
        UNCHOKED = 0
    End Enum

    Public Enum enumJ
        opPressureOutlet = 2
    End Enum

    Public Enum eFixedHGLFlowPosition
        FIXED_CHANNEL_INFLOW_SIDE = 0
        FIXED_CHANNEL_OUTFLOW_SIDE = 1
    End Enum

    ''' <summary>
    ''' SystemData.DatabaseSource 1 is the program's own fluid data.
    ''' </summary>
    Public Enum eDatabaseType
        AFT_FLUID_DATABASE = 1
    End Enum

    Public Enum eGSModelStatusEnum
        UnknownConfiguration = 0
    End Enum

    Public Enum eOptimizeMethod
        AMOGA = 5
    End Enum

    Public Enum eOptimizeStatus
        NONE = 0
        LAST_PHASE = 3
    End Enum

    Public Enum eGeometry
        eCylinder = 0
        eDuctRectangle = 1
        eNonCylinderRectangle = 2
    End Enum

    Public Enum eOptDecision
        eCYL_USER_CURVE = 1
    End Enum

    Public Enum APS_ANS_SizingModeEnum
        APS_ANS_SizingModeNone = 0
        APS_ANS_SizingModeADS = 1
    End Enum

    Public Enum refdensityEnum
        Standard = 0
        UserSpecified = 1
    End Enum

    Public Enum editEnum
        EditNone = 0
    End Enum

    Public Enum DispTypeEnum
        DispNone = 0
    End Enum

    Public Enum ePipeEndIr
        PipeInlet = 1
        PipeOutlet = 2
    End Enum

    Public Enum TimeLabelEnum
        plotTimeLabel = 0
    End Enum

    Public Enum PrintFormCodeEnum
        SummaryPrint = 0
    End Enum

    ''' <summary>
    ''' Junction output columns (GetJctOutputVars) the valve summary needs.
    ''' </summary>
    Public Enum JCTDATA
        joMassFlowRate = 1
        joVolFlowRate = 2
        joMassFlowThru = 3
        joVolFlowThru = 4
    End Enum

    Public Enum VLVDATA
        vsMassFlowRate = 1
        vsVolFlowRate = 2
        vsVlvIDCode = 3
        vsVlvImportantStatus = 4
    End Enum

    Public Enum HEXDATA
        hexMassFlowRate = 1
        hexVolFlowRate = 2
        hexEnergyTransfer = 3
    End Enum

    Public Enum COutputFlagByteBit
        JctName = 1
        JctLinkRef = 2
        HexHexType = 3
        ValveDifferentialPressureUsDs = 4
        JctReplaceThermalWithStd = 5
    End Enum

    Public Enum TRANSIENT_FLAG
        SolverCalculated = 0
        BeginNonRestartableValues = 100
    End Enum


    ''' <summary>
    ''' The column of JctConstant that holds a junction's loss factor.
    ''' </summary>
    Public Const LossConst As Integer = 1

#End Region


#Region "More solver constants"

    ' Done states of legs and junctions in the leg walks (LegDoneStatus, JctDoneStatus).
    Public Const judNotDone As Integer = 0
    Public Const judDone As Integer = 1

    ' Event comparison operators, as TestEvent numbers them.
    Public Const judGreater As Integer = 0
    Public Const judEqual As Integer = 2

    ' Junction types an event may name.
    Public Const judValve As Integer = 8
    Public Const judControlValve As Integer = 9
    Public Const judCheckValve As Integer = 10
    Public Const judPump As Integer = 17
    Public Const judReliefValve As Integer = 21

    ' Event parameters (EventParameter of a junction's transient event).
    Public Const eventTime As Integer = 0
    Public Const eventTimeSinceLastEvent As Integer = 1
    Public Const eventPipePressureStatic As Integer = 2
    Public Const eventPipePressureStag As Integer = 3
    Public Const eventPipeFlow As Integer = 4
    Public Const eventPipeHeat As Integer = 5
    Public Const eventJctPressureStatic As Integer = 6
    Public Const eventJctPressureStag As Integer = 7
    Public Const eventJctFlow As Integer = 8
    Public Const eventJctHeat As Integer = 9
    Public Const eventPumpSpeed As Integer = 10
    Public Const eventCheckValveState As Integer = 11
    Public Const eventReliefValveState As Integer = 12
    Public Const eventControlValveState As Integer = 13
    Public Const eventPipePressureDiffStatic As Integer = 14
    Public Const eventPipePressureDiffStag As Integer = 15
    Public Const eventJctPressureDiffStatic As Integer = 16
    Public Const eventJctPressureDiffStag As Integer = 17
    Public Const eventPipeLiquidHoldupFraction As Integer = 18
    Public Const eventPipeVapeHoldupFraction As Integer = 19
    Public Const eventJctLiquidPressureDiffStatic As Integer = 20
    Public Const eventJctVaporPressureDiffStatic As Integer = 21
    Public Const eventTankPressure As Integer = 22
    Public Const eventValveDiff As Integer = 23
    Public Const eventValveOpening As Integer = 24
    Public Const eventValveClosure As Integer = 25

    ' Component numbers of COMPDATA.NumberOfComponentTypes: the junction type numbers.
    Public Const COMPNUM_SHUTOFFVLV As Integer = 8
    Public Const COMPNUM_CTRLVLV As Integer = 9
    Public Const COMPNUM_CHKVLV As Integer = 10
    Public Const COMPNUM_HEATEXCH As Integer = 15
    Public Const COMPNUM_PUMP As Integer = 17
    Public Const COMPNUM_3WAYVLV As Integer = 18
    Public Const COMPNUM_RELIEFVLV As Integer = 21

    Public Enum CompType
        Tank = 2
        ComponentType_ShutoffVlv = 8
        ControlValve = 9
        RegValve = 9
        ComponentType_CtrlVlv = 9
        CheckValve = 10
        ComponentType_ChkVlv = 10
        Hex = 15
        ComponentType_HeatExch = 15
        Pump = 17
        ComponentType_Pump = 17
        ThreeWayControlValve = 18
        ComponentType_3WayVlv = 18
        ReliefValve = 21
        ePRV = 21
        ComponentType_ReliefVlv = 21
    End Enum

    Public Enum CompTypesEnum
        ComponentType_Tank = 2
        ComponentType_PressureKnown = 4
        ComponentType_HexchOption = 15
        ComponentType_Pump = 17
        ComponentType_ReliefValve = 21
    End Enum

    Public Enum compTypeEnum
        comptypeTANK = 2
    End Enum

    Public Enum CurrentComponentType
        HeatExch = 15
        Pump = 17
    End Enum

    ''' <summary>
    ''' Pipe solution states of pipes whose temperature is known from a stagnant (no flow) region;
    ''' their temperatures are shown as text.
    ''' </summary>
    Public Const PSS_Known_Temperature_Velocity_Density As Integer = 12
    Public Const PSS_Known_Temperature_Diverging_Density As Integer = 13
    Public Const PSS_Known_Temperature_Converging_Density As Integer = 14

    ''' <summary>
    ''' A pipe's inlet end, as its results are indexed.
    ''' </summary>
    Public Enum INCHARS
        INCHARACTER = 1
        OUTCHARACTER = 2
    End Enum

    ''' <summary>
    ''' A junction's pipes: the first is upstream, the second downstream.
    ''' </summary>
    Public Enum PipeConnectEnum
        Upstream = 1
        Downstream = 2
    End Enum

    Public Enum PositionEnum
        JuncFlows = 0
        JuncFlows_Input = 1
    End Enum

    ''' <summary>
    ''' Where an assigned flow junction sits (JFlowKnown.Position).
    ''' </summary>
    Public Enum FlowKnownPositionEnum
        Entrance = 0
        ExitBoundary = 1
    End Enum

    Public Enum eLossType
        KLoss = 0
        KvLoss = 1
        LKValues = 2
    End Enum

    Public Enum alternateLossMethodEnum
        alternateLossMethodNone = 0
        alternateLossMethodEquivLength_English = 1
        alternateLossMethodEquivLength_Metric = 2
    End Enum

    ' CPipe.HeatTransferModel: 0 adiabatic and 1 isothermal are neither; 2 and 5 are the convective
    ' models (film coefficient, 5 with a given heat flux); 3 and 4 apply heat
    Public Enum PipeHeatTransferEnum
        HeatTemperature = 3
        HeatLoss = 4
        HeatRateModeled = 2
        HeatLossBurial = 5
    End Enum

    Public Enum PipeSpecialConditionSolverEnum
        Open_Pipe = 0
        Closed_Pipe = 1
    End Enum

    ''' <summary>
    ''' The pump configuration's curve fit (CurveFitType): polynomial (quadratic) or cubic.
    ''' </summary>
    Public Enum HeadFlowType
        Quadratic = 0
        Cubic = 1
    End Enum

    Public Const specialconditionNone As Integer = 0
    ''' <summary>Stagnation of a known pressure: the pressure given is the stagnation one.</summary>
    Public Const StagnatePressure As Integer = 1
    ' Property models of non-settling slurries (off).
    Public Const VariablePropertiesNSL As Integer = 2
    Public Const VariablePropertiesNSLandTime As Integer = 3

    ''' <summary>The tags handed out to pipes and junctions; deleted tags are forgotten.</summary>
    Public Class CTagRegister
        Public Sub CleanUpDeletedTags(ByVal KeepDeleted As Boolean)
        End Sub
    End Class
    Public JctTagRegister As New CTagRegister
    Public PipeTagRegister As New CTagRegister

#End Region

#Region "More solver routines"

    ''' <summary>
    ''' The junctions' energy balance: their enthalpies from the pipes flowing in (when heat
    ''' transfer is modeled).
    ''' </summary>
    Public Sub CalcPipeJctEnergy(ByVal FromArchive As Boolean, Optional ByVal SkipIfIsothermal As Boolean = True)
        If OUTPUT.IsHeatTransferModeled() Then SOLVMOD2.CalcJctEnthalpies(SkipIfIsothermal)
    End Sub

    ''' <summary>
    ''' The separator character of a debug output file.
    ''' </summary>
    Public Function GetSepTypeCharacter(ByVal SepType As sepTypeEnum) As String
        Select Case SepType
            Case sepTypeEnum.SepTypeComma : Return ","
            Case sepTypeEnum.sepTypeTab : Return vbTab
            Case sepTypeEnum.septypeCRLF : Return vbCrLf
            Case Else : Return " "
        End Select
    End Function

    ''' <summary>
    ''' A number's text without trailing decimal zeros ("2.500" gives "2.5", "3.00" gives "3").
    ''' </summary>
    Public Function RemoveDecimalZeroes(ByVal Text As String) As String
        Dim Sep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Not Text.Contains(Sep) OrElse Text.ToUpper.Contains("E") Then Return Text
        Text = Text.TrimEnd("0"c)
        If Text.EndsWith(Sep) Then Text = Text.Substring(0, Text.Length - Sep.Length)
        Return Text
    End Function

    ''' <summary>
    ''' The largest value of Values(Index) over the time steps (MaxFlag) or the smallest
    ''' (MinFlag) of the output arrays held here, for the design alert text; the solver keeps
    ''' only the current step, so that value is the one in Values.
    ''' </summary>
    Public Sub FindMaxMinLimitInArrayD(ByRef Values() As Double, ByVal Index As Integer, ByVal FirstStep As Integer, ByVal Which As MaxMinEnum, ByRef Result As Double, ByRef TimeIndex As Integer, ByVal Units As Object, ByRef ResultText As String, ByVal Convert As Boolean, ByVal Limit As Object)
        Result = Values(Index)
        TimeIndex = FirstStep
        ResultText = ToSTR(Result)
    End Sub

    ''' <summary>
    ''' The smallest positive root of the polynomial sum Coef(i) x^i, i = 0..NumCoef-1 (the flow
    ''' at which a pump curve's head reaches zero), or 0 when there is none.
    ''' </summary>
    Public Function FindPumpCurveZero(ByVal Coef() As Single, ByVal NumCoef As Integer) As Single
        Dim Poly = Function(x As Double) As Double
                       Dim Sum As Double = 0
                       For i As Integer = NumCoef - 1 To 0 Step -1
                           Sum = Sum * x + Coef(i)
                       Next
                       Return Sum
                   End Function
        Dim Lo As Double = 0, Hi As Double, Step1 As Double = 0.001
        Dim FLo As Double = Poly(0)
        ' Step out geometrically until the sign changes, then bisect.
        Hi = Step1
        Do While Hi < 1.0E+9
            If Math.Sign(Poly(Hi)) <> Math.Sign(FLo) Then Exit Do
            Lo = Hi
            Hi = Hi * 2
        Loop
        If Hi >= 1.0E+9 Then Return 0
        For k As Integer = 1 To 200
            Dim Mid As Double = (Lo + Hi) / 2
            If Math.Sign(Poly(Mid)) = Math.Sign(FLo) Then Lo = Mid Else Hi = Mid
        Next
        Return CSng((Lo + Hi) / 2)
    End Function

    ''' <summary>
    ''' True when pipes of the scenario have additional losses; the program keeps none.
    ''' </summary>
    Public Function AddnlLossExist(ByVal ScenarioIndex As Integer) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The Hedstrom number of a Bingham plastic; the program's fluids are Newtonian, so it is not
    ''' applicable.
    ''' </summary>
    Public Function HedstromNumber(ByVal PipeIndex As Integer) As Double
        Return GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
    End Function

    ''' <summary>
    ''' The names of the roughness kinds given by the pipe material data (5 and 6).
    ''' </summary>
    Public Function GetRoughText(ByVal RoughnessType As Integer) As String
        Select Case RoughnessType
            Case 5 : Return "Material"
            Case 6 : Return "Material (worst case)"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' The name of a pipe's cross-section.
    ''' </summary>
    Public Function GeometryText(ByVal Geometry As Integer) As String
        Select Case Geometry
            Case eGeometry.eCylinder : Return "Cylindrical Pipe"
            Case eGeometry.eDuctRectangle : Return "Rectangular Duct"
            Case eGeometry.eNonCylinderRectangle : Return "Non-Circular"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' The pipes of a junction ("P1, P2, P3"); Other is not used.
    ''' </summary>
    Public Function ConnectPipeText(ByVal JctIndex As Integer, ByRef Other As Integer) As String
        Dim Text As String = ""
        With JctObj(JctIndex)
            For n As Integer = 1 To .NumberOfPipes
                If .PipeIndex(n) > 0 Then
                    If Len(Text) > 0 Then Text &= ", "
                    Text &= "P" & ToSTR(PipeObj(.PipeIndex(n)).Number)
                End If
            Next
        End With
        Return Text
    End Function

    ''' <summary>
    ''' The compressor/fan summary table is not filled by this edition; the junction table shows
    ''' each compressor's results.
    ''' </summary>
    Public Sub DispGenPumpData(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
    End Sub

    ''' <summary>
    ''' The junction loss table is not filled by this edition; its tab is removed.
    ''' </summary>
    Public Sub PrintJunctionLossToGrid(ByVal SetupOutput As Boolean, ByVal TimeStep As Integer)
        If SetupOutput Then CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Junction_Loss_Table")
    End Sub

#End Region

End Module
