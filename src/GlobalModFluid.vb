' The curve fit codes that the code reads as GlobalMod.CurveFitTypeEnum (see FLUID for the
' fluid property and pump curve fit enums with the same values).
Partial Module GlobalMod

    Public Enum CurveFitTypeEnum
        cfPolynomial_Natural = CurveFitEnum.POLY
        cfRawDataSet = CurveFitEnum.INTERP
        PumpCurveFitPolynomial = curvefittypeEnums.curvefittypePolynomial
        PumpCurveFitRawData = curvefittypeEnums.curvefittypeXYInterpolation
    End Enum

End Module
