''' <summary>
''' A junction of the model, with the data of its junction type.
''' </summary>
Public Class CJctCommon

    Public ThisIsATempObj As Boolean
    Public Number As Integer
    Public JctType As JunctionTypeEnum
    Public TransientOutput As Integer
    Public InitialPressure As Double
    Public InitialTemperature As Double
    Public InitialCost As Double
    Public NumberOfPipes As Integer
    Private mvarPipeIndexSigned(0) As Integer
    Private mvarAllJctTypes As Boolean

    ''' <summary>
    ''' The index of the Index-th connected pipe, positive when the pipe leaves this junction
    ''' (outlet) and negative when it enters it.
    ''' </summary>
    Public Property PipeIndexSigned(ByVal Index As Integer) As Integer
        Get
            Return mvarPipeIndexSigned(Index)
        End Get
        Set(ByVal value As Integer)
            If Index > UBound(mvarPipeIndexSigned) Then ReDim Preserve mvarPipeIndexSigned(Index)
            mvarPipeIndexSigned(Index) = value
        End Set
    End Property

    Public ReadOnly Property PipeIndex(ByVal Index As Integer) As Integer
        Get
            Return Math.Abs(mvarPipeIndexSigned(Index))
        End Get
    End Property

    ''' <summary>
    ''' Makes this object carry the data of every junction type (the program-wide template).
    ''' </summary>
    Public Sub SetObjWithAllJctTypes()
        mvarAllJctTypes = True
    End Sub

    ''' <summary>
    ''' Hands back the value start-up stored at the colour key offset by Index.
    ''' </summary>
    Public Function CheckAndSetIconColors(ByVal Index As Integer) As Double
        Return COMPDATA.WorkspacePref.ColorArray(COMPDATA.WorkspacePref.ColorKey + Index)
    End Function

End Class
