''' <summary>
''' A separator junction.
''' </summary>
Public Class CJctSeparator
    Inherits CJctTypeData

    Public NumSpecies As Integer
    Public SpeciesName(0) As String
    Public SpeciesFlowrate(0) As Double
    Public FlowrateUnits As String = ""

End Class
