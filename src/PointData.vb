''' <summary>
''' Stores one vertex: its number, its x, y and z coordinates, and l, which ShapeData sets to the
''' x-y distance from the previous vertex of the part, or 0 for the first. Values are set only in
''' the constructor.
''' </summary>
Public Class PointData
    Dim _pointNumber As Integer
    Dim _x As Double
    Dim _y As Double
    Dim _z As Double

    Dim _l As Double

    Public Sub New(ByVal pointNumber As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal l As Double)
        _pointNumber = pointNumber
        _x = x
        _y = y
        _z = z
        _l = l
    End Sub

    ''' <summary>
    ''' Returns the value boxed as Object, as the coordinate getters also do; only GetL is typed
    ''' Double.
    ''' </summary>
    Public ReadOnly Property GetpointNumber() As Object
        Get
            Return _pointNumber
        End Get
    End Property
    Public ReadOnly Property GetX() As Object
        Get
            Return _x
        End Get
    End Property
    Public ReadOnly Property GetY() As Object
        Get
            Return _y
        End Get
    End Property
    Public ReadOnly Property GetZ() As Object
        Get
            Return _z
        End Get
    End Property

    Public ReadOnly Property GetL() As Double
        Get
            Return _l
        End Get
    End Property
End Class
