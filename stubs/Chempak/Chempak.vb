' Stand-in for the Chempak fluid property library. The library is not available here: setup and
' concentration calls do nothing, and every property call returns 0 with a positive error number,
' which the callers already treat as a failed lookup.
Public Module Chempak

    ' Error number meaning "the property library is not available" (above the range codes 1 to 4).
    Private Const NotAvailable As Integer = 99

    ' Property codes, numbered as the library's property types (2 density, 5 Cp, 6 viscosity,
    ' 7 conductivity, 8 Z, 11 gamma).
    Public Enum FluidPropEnum
        DensityPT = 2
        CpPT = 5
        ViscosPT = 6
        KtPT = 7
        ZPT = 8
        Gamma = 11
    End Enum

    Public Sub AFTSetupChempak(ByVal Path As String, ByRef PureFluidIR() As Short, ByVal NumberOfPureFluids As Integer)
    End Sub

    Public Sub AFTSetConcentrations(ByVal NumberOfPureFluids As Integer, ByVal Index As Integer, ByVal ObjType As Integer, ByVal ConcentrationBalance As Boolean)
    End Sub

    Public Function AFTGetChempakPropertyPT(ByVal PropType As Integer, ByVal P As Double, ByVal T As Double,
                                            Optional ByVal Units As Integer = 0, Optional ByRef ErrorNum As Integer = 0,
                                            Optional ByRef Special As Integer = 0, Optional ByVal Flag As Boolean = True,
                                            Optional ByVal Phase As Integer = 1) As Double
        ErrorNum = NotAvailable
        Return 0
    End Function

    Public Function AFTGetPureProperty(ByVal PropType As Integer, ByVal FluidIndex As Integer, ByVal Index As Integer) As Double
        Return 0
    End Function

End Module
