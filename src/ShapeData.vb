' Holds one shape's attribute fields and its vertices grouped into parts. The constructor copies
' the field names and values it is given. Callers then call AddPoint for each vertex in order from
' 0, and AddPart to close each part; points added after the last AddPart never reach GetParts.
Imports System.Collections.Generic
Imports EGIS.ShapeFileLib

Friend Class ShapeData
    Dim _fieldNames As New List(Of String)
    Dim _fieldData As New List(Of String)
    Dim _shapeType As ShapeType
    Dim _shapeIndex As Integer

    Dim _partList As New Dictionary(Of Integer, List(Of PointData))
    Dim _partIndex As Integer = 0

    Dim _pointList As New List(Of PointData)
    Public Sub New(ByVal fieldNames As List(Of String), ByVal fieldData As List(Of String), ByVal shapeType As ShapeType, ByVal shapeIndex As Integer)
        For Each fieldName As String In fieldNames
            _fieldNames.Add(fieldName)
        Next

        For Each fieldValue As String In fieldData
            _fieldData.Add(fieldValue)
        Next

        _shapeType = shapeType
        _shapeIndex = shapeIndex
    End Sub
    Public Sub AddPoint(ByVal pointNumber As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Select Case (pointNumber)
            Case 0
                _pointList.Add(New PointData(pointNumber, x, y, z, 0))
            Case Else
                ' Stores the x-y distance from the previous point, ignoring z: going from (0,0) to
                ' (3,4) gives 5. pointNumber must match the number of points already in the part,
                ' or pointNumber - 1 indexes the wrong point or throws.
                Dim d As Double = CommonNumbers.Sqrt(((x - _pointList(pointNumber - 1).GetX) ^ 2 + (y - _pointList(pointNumber - 1).GetY) ^ 2))
                _pointList.Add(New PointData(pointNumber, x, y, z, d))
        End Select
    End Sub
    Public Sub AddPart()
        _partList.Add(_partIndex, _pointList)
        _partIndex = _partIndex + 1
        ' This needs a new list rather than Clear, because the dictionary keeps the old list as
        ' the stored part.
        _pointList = New List(Of PointData)
    End Sub
    Public ReadOnly Property GetParts() As Dictionary(Of Integer, List(Of PointData))
        Get
            Return _partList
        End Get
    End Property

    Public ReadOnly Property GetFieldNames() As List(Of String)
        Get
            Return _fieldNames
        End Get
    End Property
    Public ReadOnly Property GetFieldData() As List(Of String)
        Get
            Return _fieldData
        End Get
    End Property
    Public ReadOnly Property GetShapeIndex() As Integer
        Get
            Return _shapeIndex
        End Get
    End Property
    Public ReadOnly Property GetShapeType() As ShapeType
        Get
            Return _shapeType
        End Get
    End Property
End Class
