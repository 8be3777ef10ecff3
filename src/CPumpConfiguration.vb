''' <summary>
''' One configuration (speed and impeller) of a compressor or fan: its head, NPSH and efficiency
''' curves, as polynomial constants or a raw data file.
''' </summary>
Public Class CPumpConfiguration

    Public RPM As Single
    Public ImpellerDia As Single
    Public ImpellerDiaUnits As String = ""
    Public CurveFitType As Integer
    Public NPSHCurveFitType As Integer
    Public EffCurveFitType As Integer
    Public NumCurveFitConsts As Integer
    Public NumNPSHCurveFitConsts As Integer
    Public NumEffCurveFitConsts As Integer
    Public CurveFitConstant(4) As Double
    Public NPSHCurveFitConstant(4) As Double
    Public EffCurveFitConstant(4) As Double
    Public RawDataFileName As String = ""
    Public RunoutFlow As Double
    Public RunoutFlowUnits As String = ""
    Public RunoutFlowType As Integer
    Public MaxGraphX As Single
    Public EfficiencyDataExists As Boolean
    Public NPSHDataExists As Boolean

    Friend Function Copy() As CPumpConfiguration
        Dim c As CPumpConfiguration = CType(MemberwiseClone(), CPumpConfiguration)
        c.CurveFitConstant = CType(CurveFitConstant.Clone, Double())
        c.NPSHCurveFitConstant = CType(NPSHCurveFitConstant.Clone, Double())
        c.EffCurveFitConstant = CType(EffCurveFitConstant.Clone, Double())
        Return c
    End Function

End Class
