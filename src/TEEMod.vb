Option Strict Off
Option Explicit On

''' <summary>
''' Loss coefficients of tees and wyes from the flow split q (branch to combined flow), the area
''' ratio (branch to combined) and the branch angle, after the momentum-balance forms of the
''' hydraulic resistance handbooks (Idelchik); the correction factors are taken as the handbooks'
''' values for sharp-edged round tees.
''' </summary>
Public Module TEEMod

    ''' <summary>
    ''' Correction A' of the straight passage of a converging tee: 1.
    ''' </summary>
    Public Function APrime(ByVal FlowRatio As Double, ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        Return 1.0#
    End Function

    ''' <summary>
    ''' Correction A of the branch of a converging tee: 1 for small branches, 0.9 (q up to 0.35)
    ''' or 0.55 above for branch areas over 0.35 of the combined area.
    ''' </summary>
    Public Function A_Tee(ByVal FlowRatio As Double, ByVal AreaRatio As Double) As Double
        If AreaRatio <= 0.35 Then Return 1.0#
        If FlowRatio <= 0.35 Then Return 0.9
        Return 0.55
    End Function

    ''' <summary>
    ''' Coefficient tau of the straight passage of a dividing tee: 0.4 up to a flow split of 0.5,
    ''' then rising linearly to 0.8 at 1.
    ''' </summary>
    Public Function TAU(ByVal FlowRatio As Double, ByVal AreaRatio As Double) As Double
        If FlowRatio <= 0.5 Then Return 0.4
        Return 0.4 + 0.8 * (Math.Min(FlowRatio, 1.0#) - 0.5)
    End Function

    ''' <summary>
    ''' K of an equal-area 90 degree tee at flow ratio r: data sets 1 and 3 are dividing flow
    ''' (1 + r^2), 2 and 4 converging flow (1 + r^2 - 2 (1 - r)^2).
    ''' </summary>
    Public Function MillerTeeBranchFlow(ByVal DataSet As Integer, ByVal FlowRatio As Double) As Double
        Dim r As Double = Math.Min(Math.Abs(FlowRatio), 1.0#)
        If DataSet = 1 Or DataSet = 3 Then Return 1.0# + r ^ 2
        Return 1.0# + r ^ 2 - 2.0# * (1.0# - r) ^ 2
    End Function

    ''' <summary>
    ''' K of the branch of a dividing round tee, on the combined flow's velocity.
    ''' </summary>
    Public Function TeeDivergeRoundData(ByVal FlowRatio As Double, ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        Dim w As Double = FlowRatio / AreaRatio
        Return 1.0# + w ^ 2 - 2.0# * w * Math.Cos(Angle * Math.PI / 180.0#)
    End Function

    ''' <summary>
    ''' K of the straight passage of a converging round tee, on the combined flow's velocity.
    ''' </summary>
    Public Function TeeConvergeStraightRoundData(ByVal FlowRatio As Double, ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        If Angle >= 75 Then Return 1.55 * FlowRatio - FlowRatio ^ 2
        Return 1.0# - (1.0# - FlowRatio) ^ 2 - 2.0# * Math.Cos(Angle * Math.PI / 180.0#) * FlowRatio ^ 2 / AreaRatio
    End Function

    ''' <summary>
    ''' K of the branch of a converging round tee, on the combined flow's velocity.
    ''' </summary>
    Public Function TeeConvergeBranchRoundData(ByVal FlowRatio As Double, ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        Return A_Tee(FlowRatio, AreaRatio) * (1.0# + (FlowRatio / AreaRatio) ^ 2 - 2.0# * (1.0# - FlowRatio) ^ 2 - 2.0# * Math.Cos(Angle * Math.PI / 180.0#) * FlowRatio ^ 2 / AreaRatio)
    End Function

    ''' <summary>
    ''' K's of the straight passage of a converging wye, taken as sin^2 of the branch angle.
    ''' </summary>
    Public Function KsPrime(ByVal Angle As Double) As Double
        Return Math.Sin(Angle * Math.PI / 180.0#) ^ 2
    End Function

    ''' <summary>
    ''' The extra term K"s of a converging wye's straight passage; none for round sharp-edged wyes.
    ''' </summary>
    Public Function KsDPrime(ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        Return 0.0#
    End Function

    ''' <summary>
    ''' The extra term Kss of a converging wye's branch; none for round sharp-edged wyes.
    ''' </summary>
    Public Function Kss(ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        Return 0.0#
    End Function

    ''' <summary>
    ''' K of the branch of a dividing wye, on the combined flow's velocity.
    ''' </summary>
    Public Function K_DivergingAreaChange(ByVal FlowRatio As Double, ByVal AreaRatio As Double, ByVal Angle As Double) As Double
        Return TeeDivergeRoundData(FlowRatio, AreaRatio, Angle)
    End Function

End Module
