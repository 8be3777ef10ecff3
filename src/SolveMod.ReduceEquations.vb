' Reduces the junction equation set to junctions that touch at least one leg in the variable flow
' group, keeping each junction's equation number in step with the JctNumOfEqn list. It also
' converts summed legs to variable legs and builds row-to-index maps that list pipes and junctions
' in tag order. A debug helper copies a matrix and vector to the clipboard as text.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod


    Public Sub ReduceEquations()
        Dim JctIndex As Integer
        Dim IsQFixedJct As Boolean
        ' Walking backward means the entry moved in from the end was already visited, so no
        ' junction is skipped.
        For JctEqnNum = NEQNS To 1 Step -1

            JctIndex = JctNumOfEqn(JctEqnNum)

            IsQFixedJct = False
            With GlobalMod.JctObj(JctIndex)
                For I = 1 To .NumLegsAtJct
                    Dim LegIndex As Integer
                    LegIndex = .LegsAtJct(I)

                    If SolverLegObj(LegIndex).FlowGroup = CLegObject.leggroupEnum.leggroupVariable Then
                        IsQFixedJct = True
                        Exit For
                    End If
                Next I
            End With

            If IsQFixedJct = False Then
                ' The dropped junction's equation number is cleared before its slot is
                ' overwritten.
                GlobalMod.JctObj(JctNumOfEqn(JctEqnNum)).JctEqnNumber = 0
                ' Example: with NEQNS = 5 and equation 2 dropped, the junction in slot 5 moves to
                ' slot 2 and its JctEqnNumber becomes 2. When the last slot is dropped, nothing
                ' moves.
                JctNumOfEqn(JctEqnNum) = JctNumOfEqn(NEQNS)
                If JctEqnNum < NEQNS Then
                    GlobalMod.JctObj(JctNumOfEqn(JctEqnNum)).JctEqnNumber = JctEqnNum
                Else

                End If
                NEQNS = NEQNS - 1
                If NEQNS > 0 Then
                    ReDim Preserve JctNumOfEqn(NEQNS)
                Else
                    ' When no equations remain, the array is reallocated with only slot 0.
                    ReDim JctNumOfEqn(0)
                End If
            Else

            End If
        Next JctEqnNum
    End Sub


    Private Sub SetSummedLegTypesToVariable()
        Dim LegIndex As Integer

        For LegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                If .LegType = CLegObject.legtypeEnum.legtypeSummed Then
                    .LegType = CLegObject.legtypeEnum.legtypeVariable
                Else

                End If
            End With
        Next LegIndex
    End Sub

    Private Sub DbgPrintMatrix(ByRef DF(,) As Double, ByRef FVctr() As Double, Optional ByRef SepChar As String = vbTab)

        If EXE_Mode = True Then Exit Sub
        Dim TmpStr As String = ""

        For I = 1 To NEQNS
            For J = 1 To NEQNS
                TmpStr = TmpStr & VB6.Format(DF(I, J), "0.000e+00") & SepChar
            Next J
            ' Each row ends with a bar and the vector entry, and rows are separated by vbCr.
            TmpStr = TmpStr & "|" & SepChar & VB6.Format(FVctr(I), "0.000e+00") & vbCr
        Next I

        My.Computer.Clipboard.Clear() 'clear the clipboard
        My.Computer.Clipboard.SetText(TmpStr)
    End Sub

    Public Sub SortOutputByTag()

        ReDim PipeIndexFromRow(MaxPipeIndex)
        ReDim JctIndexFromRow(MaxJctIndex)
        ReDim PipeTagArray(MaxPipeIndex), JctTagArray(MaxJctIndex)

        For I = 1 To MaxPipeIndex
            PipeTagArray(I) = PipeObj(I).Number
            PipeIndexFromRow(I) = I
        Next I

        ' The index array is passed as companion data, so after sorting, PipeIndexFromRow(row)
        ' names the pipe whose tag lands at that row.
        Call Sort_Integer_Array_With_IntegerData(PipeTagArray, PipeIndexFromRow, MaxPipeIndex, False)

        'Create the Tag array
        For I = 1 To MaxJctIndex
            JctTagArray(I) = JctObj(I).Number
            JctIndexFromRow(I) = I
        Next I

        Call Sort_Integer_Array_With_IntegerData(JctTagArray, JctIndexFromRow, MaxJctIndex, False)


    End Sub
End Module
