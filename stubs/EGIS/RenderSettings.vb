' Stand-in for the EGIS ShapeFileLib library: a shape file's render settings, here only the holder of
' the reader of its attribute table (the .dbf beside the .shp).
Namespace EGIS.ShapeFileLib

    Public Class RenderSettings
        Private ReadOnly _dbfReader As DbfReader

        Public Sub New(ByVal shapeFilePath As String, ByVal fieldName As String, ByVal font As System.Drawing.Font)
            _dbfReader = New DbfReader(System.IO.Path.ChangeExtension(shapeFilePath, ".dbf"))
        End Sub

        Public ReadOnly Property DbfReader As DbfReader
            Get
                Return _dbfReader
            End Get
        End Property
    End Class

    ' The attribute table: field names and every record's values as text, read at once.
    Public Class DbfReader
        Private ReadOnly _fieldNames As String()
        Private ReadOnly _records As New List(Of String())

        Friend Sub New(ByVal dbfPath As String)
            Using reader As New NetTopologySuite.IO.Esri.Dbf.DbfReader(dbfPath, Nothing)
                Dim fields = reader.Fields
                ReDim _fieldNames(fields.Count - 1)
                For i As Integer = 0 To fields.Count - 1
                    _fieldNames(i) = fields(i).Name
                Next
                Dim deleted As Boolean
                While reader.Read(deleted)
                    Dim values(fields.Count - 1) As String
                    For i As Integer = 0 To fields.Count - 1
                        values(i) = If(fields(i).IsNull, "", Convert.ToString(fields(i).Value).Trim())
                    Next
                    _records.Add(values)
                End While
            End Using
        End Sub

        Public Function GetFieldNames() As String()
            Return _fieldNames
        End Function

        Public Function GetFields(ByVal recordIndex As Integer) As String()
            Return _records(recordIndex)
        End Function
    End Class

End Namespace
