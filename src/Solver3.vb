Option Strict Off
Option Explicit On

''' <summary>
''' Solver helpers shared by SolveMod and SOLVMOD2: the iteration window's messages, the
''' transient event list and junction flow-through tests.
''' </summary>
Public Module Solver3

    ''' <summary>
    ''' Adds a line to the iteration window's message list and scrolls to it.
    ''' </summary>
    Public Sub AddMessageToIterateForm(ByVal Message As String)
        If FORMIterate Is Nothing Then Exit Sub
        With FORMIterate.LST_Message
            .Items.Add(Message)
            .TopIndex = .Items.Count - 1
        End With
    End Sub

    ''' <summary>
    ''' Empties the run's list of transient event messages ordered by time.
    ''' </summary>
    Public Sub ClearTransientMessagesByTime()
        SolveMod.NumEventMessagesAllJcts = 0
        SolveMod.EventMessagesByTime = Nothing
        SolveMod.EventJctNumberByTime = Nothing
        SolveMod.EventMessagesActualTime = Nothing
    End Sub

    ''' <summary>
    ''' True when flow passes through the junction from pipe to pipe: it joins two or more pipes,
    ''' is open, and neither fixes a pressure nor a flow.
    ''' </summary>
    Public Function CanFlowGoThroughJct(ByVal JctIndex As Integer) As Boolean
        If JctIndex <= 0 Then Return False
        With JctObj(JctIndex)
            If .NumberOfPipes < 2 Then Return False
            If .GetJctState() = jctstatusEnum.jctstatusClosed Then Return False
            If .JctType = 3 Or .JctType = 11 Then Return False
        End With
        If SolveMod.IsJctAPressTypeBoundary(JctIndex) Then Return False
        If SolveMod.JctIsPRV(JctIndex) Or SolveMod.JctIsPSV(JctIndex) Or SolveMod.JctIsFCV(JctIndex) Then Return False
        If SolveMod.JctIsFlowPump(JctIndex) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Control valve failures are judged while the solver runs (SpecialJctStatus); at the end of
    ''' a step each control valve that could not control is reported in the iteration window.
    ''' </summary>
    Public Sub ReviewControlValveFailure(ByVal CurrentTime As Single)
        Dim J As Integer
        For J = 1 To MaxJctIndex
            If JctObj(J).JctType = 9 Then
                If JctObj(J).JControlValve.SolverFailureState <> CVFailedCause.CVFailedNone Then
                    AddMessageToIterateForm("Control valve J" & CommonStrings.ToSTR(JctObj(J).Number) & " could not control")
                End If
            End If
        Next J
    End Sub

    ''' <summary>
    ''' Friction scale-up of a settling slurry; the program models no slurry, so 1.
    ''' </summary>
    Public Function fNSLScaleUp(ByVal PipeIndex As Integer, ByVal mdot As Double) As Double
        Return 1.0#
    End Function

    ''' <summary>
    ''' Checks the user's pipe materials for sizing; sizing is not part of this program, so there
    ''' is nothing to find wrong.
    ''' </summary>
    Friend Function CheckForUserPipeMaterials() As SolveMod.SolverErrorEnum
        Return SolveMod.SolverErrorEnum.NO_ERRORS
    End Function

End Module
