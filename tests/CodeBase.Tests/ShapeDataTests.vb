''' <summary>
''' Checks the lengths ShapeData gives the points of each part under the program's demo-option-1
''' set-up: the points added before each AddPart make one part, a part's first point carries 0, and
''' each later point carries its straight distance from the one before, e.g. (0,0) to (3,4) gives 5
''' and (10,10) to (10,12) gives 2.
''' </summary>
Public Class ShapeDataTests

    Public Sub New()
        Assert.Equal("", TestProgram.Run(Sub() TestProgram.SetUp(1)))
    End Sub

    <Fact>
    Public Sub PointsOfAPartCarryTheirDistanceFromThePreviousPoint()
        Dim sd As New ShapeData(New List(Of String) From {"ID"}, New List(Of String) From {"7"}, EGIS.ShapeFileLib.ShapeType.PolyLine, 0)
        sd.AddPoint(0, 0, 0, 0)
        sd.AddPoint(1, 3, 4, 0)
        sd.AddPart()
        sd.AddPoint(0, 10, 10, 0)
        sd.AddPoint(1, 10, 12, 0)
        sd.AddPart()
        Assert.Equal(2, sd.GetParts().Count)
        Assert.Equal(0.0, sd.GetParts()(0)(0).GetL)
        Assert.Equal(5.0, sd.GetParts()(0)(1).GetL)
        Assert.Equal(2.0, sd.GetParts()(1)(1).GetL)
    End Sub

End Class
