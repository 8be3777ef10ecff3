''' <summary>
''' A relief valve junction: ValveType 1 inline, 2 exit, 3 exit while open with one leg; opens at PrCrack.
''' </summary>
Public Class CJctReliefValve
    Inherits CJctTypeData

    ''' <summary>
    ''' Defaults to 1, so a newly created valve is inline until another kind is set.
    ''' </summary>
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
    ''' <summary>
    ''' Built with each valve, so the Cv data set can be filled without creating it first.
    ''' </summary>
    Public RawDataSetCv As New CRawDataSet

    Public CrackPressureType As Integer
    Public CrackPressure As Double
    ''' <summary>
    ''' This and every other unit string in the class starts as an empty string, so none of them is
    ''' Nothing on a newly created valve.
    ''' </summary>
    Public CrackPressureUnits As String = ""
    Public PrCrackDiff As Double
    Public PrCrackLow As Double
    Public PrBlowdownDiff As Double
    Public PrOverpressureDiff As Double
    Public BackPressure As Double
    Public BackPressureUnits As String = ""
    Public RemotePipeNumber As Integer
    Public RemoteLocationType As Integer
    Public RemoteSetpointHigh As Double
    Public RemoteSetpointHighUnits As String = ""
    Public OpenedOnLowPressure As Boolean
    Public OpenedOnHighPressure As Boolean
    Public ClosingType As Integer
    Public UseSurgeAnticipation As Boolean
    Public BlowdownPressureUnits As String = ""
    Public OverPressureUnits As String = ""
    Public RemoteSetpointLow As Double
    Public RemoteSetpointLowUnits As String = ""

End Class
