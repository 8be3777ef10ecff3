''' <summary>
''' Holds one line segment taken from a flattened GIS shape: the shape and part numbers it belongs
''' to, plus its start and end coordinates, all kept in private fields behind Friend properties that
''' the constructor fills.
''' </summary>
Class FlattenedGISData
#Region "Private Properties"
    ''' <summary>
    ''' The shape and part numbers are stored as Integers, so a fractional value passed through the
    ''' properties is rounded on assignment, for example 2.5 becomes 2 by VB's banker's rounding.
    ''' </summary>
    Private PrivShapeNumber As Integer = -999
    Private PrivPartNumber As Integer = -999
    ''' <summary>
    ''' Coordinates stay Double, with NaN as the value before assignment.
    ''' </summary>
    Private PrivStartPointX As Double = Double.NaN
    Private PrivStartPointY As Double = Double.NaN
    Private PrivEndPointX As Double = Double.NaN
    Private PrivEndPointY As Double = Double.NaN
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' No As clause is given, so this property and the five below it are typed Object and box the
    ''' field value on read.
    ''' </summary>
    Friend Property ShapeNumber
        Get
            Return Me.PrivShapeNumber
        End Get
        Set(ByVal value)
            Me.PrivShapeNumber = value
        End Set
    End Property
    Friend Property PartNumber
        Get
            Return Me.PrivPartNumber
        End Get
        Set(ByVal value)
            Me.PrivPartNumber = value
        End Set
    End Property
    Friend Property StartX
        Get
            Return Me.PrivStartPointX
        End Get
        Set(ByVal value)
            Me.PrivStartPointX = value
        End Set
    End Property
    Friend Property StartY
        Get
            Return Me.PrivStartPointY
        End Get
        Set(ByVal value)
            Me.PrivStartPointY = value
        End Set
    End Property
    Friend Property EndX
        Get
            Return Me.PrivEndPointX
        End Get
        Set(ByVal value)
            Me.PrivEndPointX = value
        End Set
    End Property
    Friend Property EndY
        Get
            Return Me.PrivEndPointY
        End Get
        Set(ByVal value)
            Me.PrivEndPointY = value
        End Set
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Every field is set through its property, so each argument goes through the same conversion
    ''' as any later assignment.
    ''' </summary>
    Public Sub New(ByVal ShapeNumberIn As Integer, ByVal PartNumberIn As Integer,
      ByVal StartPointX As Double, ByVal StartPointY As Double,
      ByVal EndPointX As Double, ByVal EndPointY As Double)
        With Me
            .ShapeNumber = ShapeNumberIn
            .PartNumber = PartNumberIn
            .StartX = StartPointX
            .StartY = StartPointY
            .EndX = EndPointX
            .EndY = EndPointY
        End With
    End Sub
#End Region

End Class
