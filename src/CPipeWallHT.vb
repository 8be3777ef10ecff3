''' <summary>
''' The temperatures across a pipe's wall, for each computing section of the pipe. Row 0 is the
''' fluid, rows 1 to 5 the outer surfaces of the wall layers (a negative value marks a layer that
''' is not applied) and row 6 the ambient. Sections run from 0 at the pipe's begin to NumSections.
''' </summary>
Public Class CPipeWallHT

    Private mvarMatrix(6, 0) As Double

    Public ReadOnly Property NumSections() As Integer
        Get
            Return UBound(mvarMatrix, 2)
        End Get
    End Property

    Default Public Property Matrix(ByVal Row As Integer, ByVal Section As Integer) As Double
        Get
            If Section > NumSections Then Return 0
            Return mvarMatrix(Row, Section)
        End Get
        Set(ByVal value As Double)
            If Section > NumSections Then CreateSections(Section, True)
            mvarMatrix(Row, Section) = value
        End Set
    End Property

    ''' <summary>
    ''' Makes room for sections 0 to NumberOfSections; KeepValues keeps the temperatures already
    ''' stored, otherwise all start at 0.
    ''' </summary>
    Public Sub CreateSections(ByVal NumberOfSections As Integer, ByVal KeepValues As Boolean)
        If NumberOfSections < 0 Then NumberOfSections = 0
        If KeepValues Then
            ReDim Preserve mvarMatrix(6, NumberOfSections)
        Else
            ReDim mvarMatrix(6, NumberOfSections)
        End If
    End Sub

End Class
