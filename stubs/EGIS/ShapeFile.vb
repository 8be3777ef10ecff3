' Stand-in for the EGIS ShapeFileLib library: a shape file (.shp with its .dbf), read through the
' NetTopologySuite shapefile reader. LoadFromFile reads every record at once, so an unreadable file
' throws there.
Imports System.Collections.ObjectModel
Imports NetTopologySuite.Geometries

Namespace EGIS.ShapeFileLib

    Public Class ShapeFile
        Private _filePath As String
        Private _shapeType As ShapeType = ShapeType.NullShape
        Private _parts As New List(Of ReadOnlyCollection(Of PointD()))
        Private _zValues As New List(Of ReadOnlyCollection(Of Double()))

        Public Property RenderSettings As RenderSettings

        Public ReadOnly Property FilePath As String
            Get
                Return _filePath
            End Get
        End Property

        ' The shape type number from the file header (Z and M kinds keep their own numbers).
        Public ReadOnly Property ShapeType As ShapeType
            Get
                Return _shapeType
            End Get
        End Property

        Public Sub LoadFromFile(ByVal path As String)
            Dim parts As New List(Of ReadOnlyCollection(Of PointD()))
            Dim zValues As New List(Of ReadOnlyCollection(Of Double()))
            Dim kind As ShapeType
            Using reader = NetTopologySuite.IO.Esri.Shapefile.OpenRead(path)
                kind = CType(CInt(reader.ShapeType), ShapeType)
                While reader.Read()
                    Dim xy As New List(Of PointD())
                    Dim z As New List(Of Double())
                    For Each part As Coordinate() In GetParts(reader.Geometry)
                        Dim pts(part.Length - 1) As PointD
                        Dim zs(part.Length - 1) As Double
                        For i As Integer = 0 To part.Length - 1
                            pts(i) = New PointD(part(i).X, part(i).Y)
                            zs(i) = part(i).Z
                        Next
                        xy.Add(pts)
                        z.Add(zs)
                    Next
                    parts.Add(xy.AsReadOnly())
                    zValues.Add(z.AsReadOnly())
                End While
            End Using
            _filePath = path
            _shapeType = kind
            _parts = parts
            _zValues = zValues
        End Sub

        ' A point or multipoint record is one part holding all its points; a line or polygon record
        ' has one part per line (polygon: per polygon).
        Private Shared Function GetParts(ByVal g As Geometry) As List(Of Coordinate())
            Dim parts As New List(Of Coordinate())
            If g Is Nothing OrElse g.IsEmpty Then Return parts
            If TypeOf g Is Point OrElse TypeOf g Is MultiPoint Then
                parts.Add(g.Coordinates)
            Else
                For i As Integer = 0 To g.NumGeometries - 1
                    parts.Add(g.GetGeometryN(i).Coordinates)
                Next
            End If
            Return parts
        End Function

        Public Function GetShapeFileEnumerator() As ShapeFileEnumerator
            Return New ShapeFileEnumerator(_parts, _zValues)
        End Function
    End Class

    ' Walks the records of a loaded shape file in file order.
    Public Class ShapeFileEnumerator
        Private ReadOnly _parts As List(Of ReadOnlyCollection(Of PointD()))
        Private ReadOnly _zValues As List(Of ReadOnlyCollection(Of Double()))
        Private _index As Integer = -1

        Friend Sub New(ByVal parts As List(Of ReadOnlyCollection(Of PointD())), ByVal zValues As List(Of ReadOnlyCollection(Of Double())))
            _parts = parts
            _zValues = zValues
        End Sub

        Public Function MoveNext() As Boolean
            If _index >= _parts.Count Then Return False
            _index += 1
            Return _index < _parts.Count
        End Function

        ' The current record's index in the file (and in its .dbf), from 0.
        Public ReadOnly Property CurrentShapeIndex As Integer
            Get
                Return _index
            End Get
        End Property

        ' The current record's points, one array per part.
        Public ReadOnly Property Current As ReadOnlyCollection(Of PointD())
            Get
                Return _parts(_index)
            End Get
        End Property

        ' The current record's Z values, one array per part (NaN where the file has no Z).
        Public Function GetCurrentZValues() As ReadOnlyCollection(Of Double())
            Return _zValues(_index)
        End Function
    End Class

End Namespace
