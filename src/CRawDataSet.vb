''' <summary>
''' A table of data points: for each Y group (column) 1 to NumYGroups its own X values with Y
''' values, in the units XUnits and YUnits(column). Values between points are interpolated
''' linearly; outside the points they are extrapolated from the end segment when allowed, else
''' held at the end value. The program keeps the solver's data sets in solver units, so the
''' SolverUnits forms read the same points.
''' </summary>
Public Class CRawDataSet

    Public RefKey As String = ""
    Public XUnits As String = ""
    Private mvarX(1) As List(Of Double)
    Private mvarY(1) As List(Of Double)
    Private mvarYUnits(1) As String

    Public Sub New()
        ResetNumYGroups(1)
    End Sub

    ''' <summary>
    ''' Empties the table and sets its number of Y groups.
    ''' </summary>
    Public Sub ResetNumYGroups(ByVal NumGroups As Integer)
        Dim g As Integer
        ReDim mvarX(NumGroups)
        ReDim mvarY(NumGroups)
        ReDim mvarYUnits(NumGroups)
        For g = 1 To NumGroups
            mvarX(g) = New List(Of Double)
            mvarY(g) = New List(Of Double)
            mvarYUnits(g) = ""
        Next g
    End Sub

    Public ReadOnly Property NumYGroups() As Integer
        Get
            Return UBound(mvarX)
        End Get
    End Property

    Public Property YUnits(ByVal Group As Integer) As String
        Get
            If Group < 1 Or Group > NumYGroups Then Return ""
            Return mvarYUnits(Group)
        End Get
        Set(ByVal value As String)
            If Group > NumYGroups Then Grow(Group)
            mvarYUnits(Group) = value
        End Set
    End Property

    Private Sub Grow(ByVal NumGroups As Integer)
        Dim g As Integer, Old As Integer = NumYGroups
        ReDim Preserve mvarX(NumGroups)
        ReDim Preserve mvarY(NumGroups)
        ReDim Preserve mvarYUnits(NumGroups)
        For g = Old + 1 To NumGroups
            mvarX(g) = New List(Of Double)
            mvarY(g) = New List(Of Double)
            mvarYUnits(g) = ""
        Next g
    End Sub

    ''' <summary>
    ''' Adds the point (X, Y) to Y group Group, keeping the group's points in order of X.
    ''' </summary>
    Public Sub AddXYData(ByVal X As Double, ByVal Y As Double, Optional ByVal Group As Integer = 1)
        If Group > NumYGroups Then Grow(Group)
        Dim i As Integer = mvarX(Group).Count
        Do While i > 0 AndAlso mvarX(Group)(i - 1) > X
            i -= 1
        Loop
        mvarX(Group).Insert(i, X)
        mvarY(Group).Insert(i, Y)
    End Sub

    ' Points of group 1 (the table's own X values)
    Public ReadOnly Property NumDataPoints() As Integer
        Get
            Return NumValidYDataPoints(1)
        End Get
    End Property

    Public Function NumValidYDataPoints(ByVal Group As Integer) As Integer
        If Group < 1 Or Group > NumYGroups Then Return 0
        Return mvarY(Group).Count
    End Function

    ''' <summary>
    ''' The Y value of point Index (1 to the group's count) of group Group.
    ''' </summary>
    Public Function YValue(ByVal Index As Integer, ByVal Group As Integer) As Double
        If Index < 1 Or Index > NumValidYDataPoints(Group) Then Return 0.0#
        Return mvarY(Group)(Index - 1)
    End Function

    Public Function GetMaxXValue() As Double
        If NumDataPoints = 0 Then Return 0.0#
        Return mvarX(1).Max
    End Function

    Public ReadOnly Property MinXSolver() As Double
        Get
            If NumDataPoints = 0 Then Return 0.0#
            Return mvarX(1).Min
        End Get
    End Property

    Public ReadOnly Property MaxXSolver() As Double
        Get
            Return GetMaxXValue()
        End Get
    End Property

    ''' <summary>
    ''' Whether group Group has points with different Y values.
    ''' </summary>
    Public Function YDataVaries(ByVal Group As Integer) As Boolean
        If NumValidYDataPoints(Group) < 2 Then Return False
        Return mvarY(Group).Max <> mvarY(Group).Min
    End Function

    ''' <summary>
    ''' The X value at which group Group has its largest Y value (e.g. the best efficiency flow).
    ''' </summary>
    Public Function GetIndependentAtMaxValue(ByVal Group As Integer) As Double
        Dim n As Integer = NumValidYDataPoints(Group)
        If n = 0 Then Return 0.0#
        Dim i As Integer, Best As Integer = 0
        For i = 1 To n - 1
            If mvarY(Group)(i) > mvarY(Group)(Best) Then Best = i
        Next i
        Return mvarX(Group)(Best)
    End Function

    ''' <summary>
    ''' The value of group Group at X. With fewer than two points the one value (or 0) is given.
    ''' </summary>
    Public Function GetInterpolatedValue(ByVal X As Double, Optional ByVal Group As Integer = 1, Optional ByVal AllowExtrapolation As Boolean = True, Optional ByVal Unused As Boolean = False) As Double
        Dim Extrapolated As Boolean
        Return Interpolate(X, Group, AllowExtrapolation, Extrapolated)
    End Function

    Public Function GetInterpolatedValueSolverUnits(ByVal X As Double, Optional ByVal Group As Integer = 1, Optional ByVal AllowExtrapolation As Boolean = True, Optional ByRef StartIndex As Integer = 0, Optional ByRef Extrapolated As Boolean = False, Optional ByVal ValveWithKData As Boolean = False, Optional ByVal Unused As Boolean = False) As Double
        Return Interpolate(X, Group, AllowExtrapolation, Extrapolated)
    End Function

    ''' <summary>
    ''' Readies the points for the solver (they are kept in solver units).
    ''' </summary>
    Public Sub SetupArraysInSolverUnits(ByVal Dim1 As Double, ByVal Dim2 As Double, ByVal Dim3 As Double)
    End Sub

    Private Function Interpolate(ByVal X As Double, ByVal Group As Integer, ByVal AllowExtrapolation As Boolean, ByRef Extrapolated As Boolean) As Double
        Extrapolated = False
        Dim n As Integer = NumValidYDataPoints(Group)
        If n = 0 Then Return 0.0#
        Dim xs As List(Of Double) = mvarX(Group), ys As List(Of Double) = mvarY(Group)
        If n = 1 Then Return ys(0)
        Dim i As Integer = 1
        Do While i < n - 1 AndAlso X > xs(i)
            i += 1
        Loop
        If X < xs(0) Or X > xs(n - 1) Then
            Extrapolated = True
            If Not AllowExtrapolation Then Return If(X < xs(0), ys(0), ys(n - 1))
        End If
        If xs(i) = xs(i - 1) Then Return ys(i)
        Return ys(i - 1) + (ys(i) - ys(i - 1)) * (X - xs(i - 1)) / (xs(i) - xs(i - 1))
    End Function

    ''' <summary>
    ''' The X value at which group Group reaches Y, interpolated between the first pair of points
    ''' that brackets it (the nearest end X when none does).
    ''' </summary>
    Friend Function GetXFromY(ByVal Y As Double, ByVal Group As Integer) As Double
        Dim n As Integer = NumValidYDataPoints(Group)
        If n = 0 Then Return 0.0#
        Dim xs As List(Of Double) = mvarX(Group), ys As List(Of Double) = mvarY(Group)
        Dim i As Integer
        For i = 1 To n - 1
            If (Y - ys(i - 1)) * (Y - ys(i)) <= 0.0# Then
                If ys(i) = ys(i - 1) Then Return xs(i - 1)
                Return xs(i - 1) + (xs(i) - xs(i - 1)) * (Y - ys(i - 1)) / (ys(i) - ys(i - 1))
            End If
        Next i
        If Math.Abs(Y - ys(0)) < Math.Abs(Y - ys(n - 1)) Then Return xs(0)
        Return xs(n - 1)
    End Function

End Class
