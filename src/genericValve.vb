''' <summary>
''' Relief valve discharge kinds (ValveType): 1 in line, 2 to the atmosphere (an exit), 3 to a
''' closed system.
''' </summary>
Public Class genericValve
    Public Enum valveTypes
        valveOpenDischarge = 1
        valveAtmDischarge = 2
        valveCloseDischarge = 3
    End Enum
End Class
