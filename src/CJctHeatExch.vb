''' <summary>
''' A heat exchanger junction: a loss, and heat added by HexType, optionally thermally linked to another exchanger.
''' </summary>
Public Class CJctHeatExch
    Inherits CJctTypeData

    Public HexType As Integer
    Public LinkThermalToHexNumber As Integer
    Public LinkThermalToHexIndex As Integer
    Public ParentJctIndex As Integer
    Public SecondInletTempSolver As Double
    Public OutputEnergyAcc As Double

    Public HeatRateSolver As Double
    Public HeatRateFlowType As Integer
    Public HeatRateCurveFitType As Integer
    Public NumHeatRateCurveFitConsts As Integer
    ''' <summary>
    ''' Declared with upper bound 4, so it holds five coefficients (indices 0 to 4); the Solver
    ''' array beside it has the same five slots.
    ''' </summary>
    Public HeatRateCurveFitConstant(4) As Double
    Public HeatRateCurveFitConstantSolver(4) As Double
    Public HeatRateRawDataFileName As String = ""
    Public HexHeatRate As Double
    Public EnthalpyRise As Double
    Public TemperatureRiseR As Double
    Public DischargeTemperatureR As Double
    ''' <summary>
    ''' Defaults to 1.0, as NumPasses does below, while the other numeric fields here start at zero.
    ''' </summary>
    Public DesignFactorHeatTransfer As Double = 1.0#
    Public NumThermalHexSections As Integer
    Public HexCSecond As Double
    Public HexU As Double
    Public HexArea As Double
    Public HexInletTemp As Double
    Public SecondFlowRateSolver As Double
    Public SecondSpecificHeatSolver As Double
    Public TotalNumTubes As Double
    Public NumPasses As Double = 1.0#
    Public PctBlockedTubes As Double
    Public HeatRateCurveUnits As String = ""
    Public HeatRateFlowUnits As String = ""

    ' The loss factor (Kind: which diameter)
    Default Public ReadOnly Property LossFactor(ByVal Kind As Integer) As Double
        Get
            ' As the Default property, an expression such as hex(Kind) reaches this accessor,
            ' which returns the inherited Loss for that diameter kind unchanged.
            Return Loss(Kind)
        End Get
    End Property

End Class
