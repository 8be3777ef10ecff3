' Stand-in for the EGIS ShapeFileLib library: a point of a shape, in map units.
Namespace EGIS.ShapeFileLib

    Public Structure PointD
        Public X As Double
        Public Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

End Namespace
