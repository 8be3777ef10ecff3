''' <summary>
''' The design-requirement (constraint) sets for one kind of object.
''' </summary>
Public Class CConstraintManager

    Private mvarObjectType As Integer
    Private mvarNumConstraintSets As Integer

    ''' <summary>The number of design-requirement sets.</summary>
    Public ReadOnly Property NumConstraintSets() As Integer
        Get
            Return mvarNumConstraintSets
        End Get
    End Property

    ''' <summary>
    ''' ObjectType: -1 pipes, 0 junctions, otherwise the junction type (9 control valves, 17
    ''' compressors/fans) the constraints apply to.
    ''' </summary>
    Public Sub InitializeConstraintTypes(ByVal ObjectType As Integer)
        mvarObjectType = ObjectType
    End Sub

End Class
