''' <summary>
''' The curve graph of a suggested compressor/fan at the basis operating point. The suggestion
''' window reaches it only through its cmFlow menu, which no control carries, so the graph is not
''' built: the window takes the values and shows itself.
''' </summary>
Friend Class PumpGraphForm
    Inherits Form

    Friend FormJctObj As CJctCommon
    Friend LocalCustomJctObj As CCustomJct
    Friend OperatingDensity As Double
    Friend ParameterSource As GlobalMod.DBMParameterSourceEnum
    Friend OperatingFlow As Double
    Friend OperatingFlowType As Integer
    Friend OperatingPressure As Double

    Friend Sub ShowForm()
        Show()
    End Sub

End Class
