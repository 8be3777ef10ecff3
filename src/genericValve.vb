''' <summary>
''' Valve kinds shared by the valve junctions (relief valve ValveType: 1 discharging while closed, 2 to atmosphere, 3 discharging while open).
''' </summary>
Public Class genericValve

    Public Enum valveTypes
        valveCloseDischarge = 1
        valveAtmDischarge = 2
        valveOpenDischarge = 3
    End Enum

End Class
