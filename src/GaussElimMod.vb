''' <summary>
''' Linear solvers for the solver's Newton steps: DF·x = F with rows and columns 1..N; the solution
''' x is returned in F (DF is used as work space). A singular matrix sets SolverError to
''' MATRIX_ERROR and leaves F unsolved.
''' </summary>
Public Module GaussElimMod

    ''' <summary>The matrix methods of Solution Control (SolutionData.MatrixMethod).</summary>
    Public Enum MatrixSolnMethodEnum
        MatrixSolnMethodStandardGauss = 0
        MatrixSolnMethodLUD = 1
        MatrixSolnMethodGaussJordan = 2
    End Enum

    Public Function GetMatrixMethodText(ByVal Method As Integer) As String
        Select Case Method
            Case MatrixSolnMethodEnum.MatrixSolnMethodLUD : Return "LU Decomposition"
            Case MatrixSolnMethodEnum.MatrixSolnMethodGaussJordan : Return "Gauss-Jordan Elimination"
            Case Else : Return "Standard Gauss Elimination"
        End Select
    End Function

    ' The largest entry of the matrix being solved: a pivot below 1E-12 of it is round-off of zero.
    Private MatrixScale As Double

    Private Sub SetMatrixScale(ByVal DF(,) As Double, ByVal N As Integer)
        MatrixScale = 0
        For i As Integer = 1 To N
            For j As Integer = 1 To N
                MatrixScale = Math.Max(MatrixScale, Math.Abs(DF(i, j)))
            Next
        Next
    End Sub

    Private Function IsSingular(ByVal Pivot As Double) As Boolean
        Return Math.Abs(Pivot) <= 0.000000000001 * MatrixScale OrElse Double.IsNaN(Pivot) OrElse Double.IsInfinity(Pivot)
    End Function

    Private Sub SetMatrixError()
        SolverError = SolverErrorEnum.MATRIX_ERROR
    End Sub

    ''' <summary>Gauss elimination in the given row order, then back substitution.</summary>
    Public Sub GaussElimStandard(ByVal DF(,) As Double, ByVal F() As Double, ByVal N As Integer)
        SetMatrixScale(DF, N)
        For k As Integer = 1 To N - 1
            If IsSingular(DF(k, k)) Then SetMatrixError() : Exit Sub
            For i As Integer = k + 1 To N
                Dim factor As Double = DF(i, k) / DF(k, k)
                If factor = 0 Then Continue For
                For j As Integer = k To N
                    DF(i, j) -= factor * DF(k, j)
                Next
                F(i) -= factor * F(k)
            Next
        Next
        BackSubstitute(DF, F, N)
    End Sub

    Private Sub BackSubstitute(ByVal DF(,) As Double, ByVal F() As Double, ByVal N As Integer)
        For i As Integer = N To 1 Step -1
            If IsSingular(DF(i, i)) Then SetMatrixError() : Exit Sub
            Dim sum As Double = F(i)
            For j As Integer = i + 1 To N
                sum -= DF(i, j) * F(j)
            Next
            F(i) = sum / DF(i, i)
        Next
    End Sub

    ''' <summary>Row with the largest magnitude in column k from row k down, swapped into row k.</summary>
    Private Sub PivotRow(ByVal DF(,) As Double, ByVal F() As Double, ByVal N As Integer, ByVal k As Integer, Optional ByVal Order() As Integer = Nothing)
        Dim best As Integer = k
        For i As Integer = k + 1 To N
            If Math.Abs(DF(i, k)) > Math.Abs(DF(best, k)) Then best = i
        Next
        If best = k Then Exit Sub
        For j As Integer = 1 To N
            Dim t As Double = DF(k, j) : DF(k, j) = DF(best, j) : DF(best, j) = t
        Next
        If F IsNot Nothing Then
            Dim t As Double = F(k) : F(k) = F(best) : F(best) = t
        End If
        If Order IsNot Nothing Then
            Dim t As Integer = Order(k) : Order(k) = Order(best) : Order(best) = t
        End If
    End Sub

    ''' <summary>Gauss-Jordan elimination with partial pivoting.</summary>
    Public Sub GaussElimWithPivoting(ByVal DF(,) As Double, ByVal F() As Double, ByVal N As Integer)
        SetMatrixScale(DF, N)
        For k As Integer = 1 To N
            PivotRow(DF, F, N, k)
            Dim pivot As Double = DF(k, k)
            If IsSingular(pivot) Then SetMatrixError() : Exit Sub
            For j As Integer = k To N
                DF(k, j) /= pivot
            Next
            F(k) /= pivot
            For i As Integer = 1 To N
                If i = k OrElse DF(i, k) = 0 Then Continue For
                Dim factor As Double = DF(i, k)
                For j As Integer = k To N
                    DF(i, j) -= factor * DF(k, j)
                Next
                F(i) -= factor * F(k)
            Next
        Next
    End Sub

    ''' <summary>LU decomposition with partial pivoting (L below, U on and above the diagonal), then forward and back substitution.</summary>
    Public Sub LUD(ByVal DF(,) As Double, ByVal F() As Double, ByVal N As Integer)
        SetMatrixScale(DF, N)
        Dim order(N) As Integer
        For i As Integer = 1 To N
            order(i) = i
        Next
        For k As Integer = 1 To N
            PivotRow(DF, Nothing, N, k, order)
            If IsSingular(DF(k, k)) Then SetMatrixError() : Exit Sub
            For i As Integer = k + 1 To N
                DF(i, k) /= DF(k, k)
                For j As Integer = k + 1 To N
                    DF(i, j) -= DF(i, k) * DF(k, j)
                Next
            Next
        Next
        Dim y(N) As Double
        For i As Integer = 1 To N
            Dim sum As Double = F(order(i))
            For j As Integer = 1 To i - 1
                sum -= DF(i, j) * y(j)
            Next
            y(i) = sum
        Next
        For i As Integer = 1 To N
            F(i) = y(i)
        Next
        BackSubstitute(DF, F, N)
    End Sub

End Module
