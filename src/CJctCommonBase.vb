''' <summary>
''' The indexed properties of a junction whose accessors the solver also calls by their
''' get_/set_ names (CJctCommon declares those as methods).
''' </summary>
Public Class CJctCommonBase

    Protected mvarPipeIndexSigned(0) As Integer
    Protected mvarOutputConc(0) As Double

    ''' <summary>
    ''' The index of the Index-th connected pipe, positive when the pipe enters this junction (the
    ''' junction is at its outlet end) and negative when it leaves it.
    ''' </summary>
    Public Property PipeIndexSigned(ByVal Index As Integer) As Integer
        Get
            If Index < 0 Or Index > UBound(mvarPipeIndexSigned) Then Return 0
            Return mvarPipeIndexSigned(Index)
        End Get
        Set(ByVal value As Integer)
            If Index > UBound(mvarPipeIndexSigned) Then ReDim Preserve mvarPipeIndexSigned(Index)
            mvarPipeIndexSigned(Index) = value
        End Set
    End Property

    Public ReadOnly Property PipeIndex(ByVal Index As Integer) As Integer
        Get
            Return Math.Abs(PipeIndexSigned(Index))
        End Get
    End Property

    ''' <summary>
    ''' The concentration of pure fluid Index in the mixture at the junction.
    ''' </summary>
    Public Property OutputConc(ByVal Index As Integer) As Double
        Get
            If Index < 0 Or Index > UBound(mvarOutputConc) Then Return 0.0#
            Return mvarOutputConc(Index)
        End Get
        Set(ByVal value As Double)
            If Index > UBound(mvarOutputConc) Then ReDim Preserve mvarOutputConc(Index)
            mvarOutputConc(Index) = value
        End Set
    End Property

End Class
