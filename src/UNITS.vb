''' <summary>
''' Units and their conversions. The solver's own units are psia, deg. R, lbm/sec and feet; a unit
''' is stored with its factor and offset to the solver's unit of its family
''' (solver value = value * Factor + Offset).
''' </summary>
Public Module UNITS

    Public Class CUnit
        Public Name As String
        Public Family As String
        Public Factor As Double
        Public Offset As Double
    End Class

    Public UnitArray As New List(Of CUnit)

    Private Sub AddUnit(ByVal Family As String, ByVal Name As String, ByVal Factor As Double, Optional ByVal Offset As Double = 0)
        UnitArray.Add(New CUnit With {.Family = Family, .Name = Name, .Factor = Factor, .Offset = Offset})
    End Sub

    Public Sub SetUpUnitArray()
        UnitArray.Clear()
        AddUnit("Pressure", "psia", 1)
        AddUnit("Pressure", "psig", 1, 14.6959)
        AddUnit("Pressure", "bar", 14.5038)
        AddUnit("Pressure", "kPa", 0.145038)
        AddUnit("Pressure", "Pa", 0.000145038)
        AddUnit("Pressure", "atm", 14.6959)
        AddUnit("Temperature", "deg. R", 1)
        AddUnit("Temperature", "deg. F", 1, 459.67)
        AddUnit("Temperature", "deg. C", 1.8, 491.67)
        AddUnit("Temperature", "K", 1.8)
        AddUnit("Length", "feet", 1)
        AddUnit("Length", "inches", 1 / 12)
        AddUnit("Length", "meters", 3.28084)
        AddUnit("Length", "mm", 0.00328084)
        AddUnit("Mass Flow Rate", "lbm/sec", 1)
        AddUnit("Mass Flow Rate", "lbm/hr", 1 / 3600)
        AddUnit("Mass Flow Rate", "kg/sec", 2.20462)
        AddUnit("Mass Flow Rate", "kg/hr", 2.20462 / 3600)
    End Sub

End Module
