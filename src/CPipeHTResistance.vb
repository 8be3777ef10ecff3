''' <summary>
''' One thermal resistance of a pipe's heat transfer model: 1 the inside film, 2 the pipe wall,
''' 3 to 5 the insulation layers, 6 the outside film. Indexed by a diameter kind it gives the
''' layer's thickness in feet.
''' </summary>
Public Class CPipeHTResistance

    Public Applied As Boolean
    ''' <summary>0: the film coefficient or conductivity is entered; otherwise it is calculated.</summary>
    Public ConductivitySourceType As Integer = 1
    ''' <summary>For the inside film: 0 Dittus-Boelter or Sieder-Tate, 1 Gnielinski.</summary>
    Public ConvectionCoeff As Double
    Public HTAreaRatio As Double = 1
    ''' <summary>Thermal conductivity of the layer, Btu/hr-ft-R.</summary>
    Public Conductivity As Double
    Private mvarThicknessFeet(2) As Double

    Default Public Property ThicknessFeet(ByVal DiaChange As diaChangeEnum) As Double
        Get
            Return mvarThicknessFeet(DiaChange)
        End Get
        Set(ByVal value As Double)
            mvarThicknessFeet(DiaChange) = value
            If DiaChange = diaChangeEnum.diaInput Then
                mvarThicknessFeet(diaChangeEnum.diaSolver) = value
                mvarThicknessFeet(diaChangeEnum.diaSolverReduced) = value
            End If
        End Set
    End Property

End Class
