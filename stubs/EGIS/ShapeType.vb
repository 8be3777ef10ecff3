' Stand-in for the EGIS ShapeFileLib library: the shape types of the ESRI shapefile format (the numbers
' are those the format's header stores).
Namespace EGIS.ShapeFileLib

    Public Enum ShapeType
        NullShape = 0
        Point = 1
        PolyLine = 3
        Polygon = 5
        MultiPoint = 8
    End Enum

End Namespace
