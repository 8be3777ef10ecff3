Option Strict Off
Option Explicit On

' The parts of SOLVMOD2 its callers need that the other SOLVMOD2 files do not hold.
Partial Module SOLVMOD2

    ''' <summary>
    ''' A pipe with back flow is marched from its end 2, so its internal results run from end 2 to
    ''' end 1. They are put in pipe order (point 0 at end 1, distances from end 1). A pipe is turned
    ''' only while its first point still matches end 2, so calling this again changes nothing.
    ''' </summary>
    Public Sub ReverseResultsForBackflowPipes()
        Dim PipeIndex As Integer, NumPoints As Integer, k As Integer
        Dim Swap As SolveMod.PipeResultsType
        Dim PipeLength As Single
        If SolveMod.InternalPipeResults Is Nothing Then Exit Sub
        For PipeIndex = 1 To MaxPipeIndex
            NumPoints = CInt(SolveMod.ActualPipeResultsSegments(PipeIndex))
            With PipeObj(PipeIndex)
                If .OutputFlowPipe < 0 And NumPoints > 0 Then
                    If Math.Abs(SolveMod.InternalPipeResults(PipeIndex, 0).Po - .OutputPressureStag(2)) < Math.Abs(SolveMod.InternalPipeResults(PipeIndex, 0).Po - .OutputPressureStag(1)) Then
                        PipeLength = SolveMod.InternalPipeResults(PipeIndex, NumPoints).X
                        For k = 0 To (NumPoints - 1) \ 2
                            Swap = SolveMod.InternalPipeResults(PipeIndex, k)
                            SolveMod.InternalPipeResults(PipeIndex, k) = SolveMod.InternalPipeResults(PipeIndex, NumPoints - k)
                            SolveMod.InternalPipeResults(PipeIndex, NumPoints - k) = Swap
                        Next k
                        For k = 0 To NumPoints
                            SolveMod.InternalPipeResults(PipeIndex, k).X = PipeLength - SolveMod.InternalPipeResults(PipeIndex, k).X
                        Next k
                    End If
                End If
            End With
        Next PipeIndex
    End Sub

End Module
