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

    ''' <summary>
    ''' True when a form of that name is open. A VB6-style name "FormX" also finds the form "XForm".
    ''' </summary>
    Public Function IsFormLoaded(ByVal FormName As String) As Boolean
        Dim OtherName As String = FormName
        If FormName.StartsWith("Form", StringComparison.OrdinalIgnoreCase) Then OtherName = FormName.Substring(4) & "Form"
        For Each OpenForm As Form In Application.OpenForms
            If String.Equals(OpenForm.Name, FormName, StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(OpenForm.Name, OtherName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Relaxation"

    ''' <summary>
    ''' Sets the flow and pressure relaxation: automatic relaxation (type 0) starts from full
    ''' steps and is lowered by CheckFlowSolutionProgress; otherwise the user's values are used.
    ''' Either way the record of the lowest flow changes starts again.
    ''' </summary>
    Public Sub SetRelaxationParams(ByVal ResetProgress As Boolean)
        If SolutionData.RelaxationType = eRelaxationType.AUTO_RELAX Then
            FlowRelax = 1.0!
            PressureRelax = 1.0!
        Else
            FlowRelax = SolutionData.FlowRelaxation
            PressureRelax = SolutionData.PressureRelaxation
            If FlowRelax <= 0 Or FlowRelax > 1 Then FlowRelax = 1.0!
            If PressureRelax <= 0 Or PressureRelax > 1 Then PressureRelax = 1.0!
        End If
        LowestAbsFlowChange = 1.0E+30
        LowestRelFlowChange = 1.0E+30
        NumIterationsSinceFlowChangeLowered = 0
    End Sub

#End Region

#Region "Connections, legs and equations"

    ''' <summary>
    ''' Turns the pipe numbers each junction lists (JctObj.PipeNumber, signed: + the pipe leaves
    ''' the junction, - it enters) into indexes: the junction's PipeIndexSigned and each pipe's
    ''' UpstreamJctIndex and DownstreamJctIndex. Index 0 does every object of ObjType.
    ''' </summary>
    Public Sub SetSolverObjConnectionIndexes(ByVal ObjType As COMPDATA.objtypesEnum, ByVal Index As Integer)
        Dim J As Integer, N As Integer, PipeNum As Integer, PipeIndex As Integer
        Dim DoPipes As Boolean = (ObjType <> COMPDATA.objtypesEnum.objtypeJct)
        Dim DoJcts As Boolean = (ObjType <> COMPDATA.objtypesEnum.objtypePipe)

        If DoPipes Then
            For PipeIndex = If(Index > 0, Index, 1) To If(Index > 0, Index, MaxPipeIndex)
                PipeObj(PipeIndex).UpstreamJctIndex = 0
                PipeObj(PipeIndex).DownstreamJctIndex = 0
            Next
        End If
        For J = 1 To MaxJctIndex
            For N = 1 To JctObj(J).NumberOfPipes
                PipeNum = JctObj(J).PipeNumber(N)
                PipeIndex = WORKMOD.PipeIndexFromTag(Math.Abs(PipeNum))
                If DoJcts And (Index = 0 Or Index = J) Then
                    JctObj(J).PipeIndexSigned(N) = Math.Sign(PipeNum) * PipeIndex
                End If
                If DoPipes And PipeIndex > 0 And (Index = 0 Or Index = PipeIndex) Then
                    If PipeNum > 0 Then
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
    ''' follows each leg and its branches. Then every pipe learns its leg (PipeInWhichLeg) and every
    ''' leg end junction its legs (LegsAtJctSigned: + the leg ends there, - it starts there).
    ''' </summary>
    Public Sub SetupSolverLegObjects(ByRef IncludeClosed As Boolean)
        Dim PipeDone() As Boolean
        Dim JctDone() As Boolean
        Dim J As Integer, N As Integer, PipeIndex As Integer, Pass As Integer, LegIndex As Integer
        Dim Reverse As Boolean = False

        ClearSolverLegObjs()
        ReDim PipeDone(MaxPipeIndex)
        ReDim JctDone(MaxJctIndex)

        For Pass = 1 To 2
            ' Pass 1 takes open pipes only, so a leg never starts in a closed pipe while an open
            ' one could carry it.
            For J = 1 To MaxJctIndex
                If JctObj(J).NumberOfPipes <> 2 OrElse JctAtLegEndPoint(J, IncludeClosed) <> 0 Then
                    For N = 1 To JctObj(J).NumberOfPipes
                        PipeIndex = JctObj(J).PipeIndex(N)
                        If PipeIndex > 0 AndAlso Not PipeDone(PipeIndex) AndAlso (Pass = 2 OrElse PipeObj(PipeIndex).PipeClosedBy = "") Then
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
        Next J
        For LegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                For N = 1 To .NumPipes
                    PipeObj(.PipeIndex(N)).PipeInWhichLeg = LegIndex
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
        End With
    End Sub

    ''' <summary>
    ''' Gives a pressure equation to every leg end junction whose pressure is not known:
    ''' JctNumOfEqn(1..NEQNS) holds the junctions and each junction its JctEqnNumber.
    ''' </summary>
    Public Sub SetNEQNS()
        Dim J As Integer
        NEQNS = 0
        ReDim JctNumOfEqn(MaxJctIndex)
        For J = 1 To MaxJctIndex
            With JctObj(J)
                .JctEqnNumber = 0
                If .NumLegsAtJct > 0 AndAlso Not IsKnownPressure(J) AndAlso Not IsSetToppingJct(J) Then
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

End Module
