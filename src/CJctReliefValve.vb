''' <summary>
''' A relief valve junction: ValveType 1 inline, 2 exit, 3 exit while open with one leg; opens at PrCrack.
''' </summary>
Public Class CJctReliefValve
    Inherits CJctTypeData

    Public ValveType As Integer = 1
    Public PrCrack As Double
    Public PrOverpressure As Double
    Public PrBlowdown As Double
    Public DPValve As Double
    Public Balanced As Boolean
    Public UseRemoteSensing As Boolean
    Public MDotSpray As Double
    Public MaxCv As Double
    Public VariableDataType As Integer
    Public RawDataSetCv As New CRawDataSet

End Class
