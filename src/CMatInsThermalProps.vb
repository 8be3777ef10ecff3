''' <summary>
''' The thermal properties of pipe and insulation materials for the wall heat transfer model.
''' The layers' conductivities are kept with the pipes (CPipeHTResistance.Conductivity), so there
''' is no material library to load.
''' </summary>
Public Class CMatInsThermalProps

    ''' <summary>Prepares the object for a run; 0 means ready.</summary>
    Public Function SetupObj() As Integer
        Return 0
    End Function

End Class
