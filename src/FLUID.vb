''' <summary>
''' Fluids: the program's own fluid data file, the fluid type and curve fit codes, the codes of
''' the steam-table library and the program side of the property library (Chempak).
''' </summary>
Public Module FLUID

    ' The fluid whose properties the single-fluid property routines read.
    Public Const symmetric As Integer = 1

    ' The program's own fluid data, in the program's folder.
    Public Const FluidDataFileName As String = "FluidData.txt"

#Region "Fluid types and curve fits"

    ' CFluid.FluidType. Types 2 and 3 are property-library fluids (SolveMod loads the library
    ' for them); the others use the fluid's own data.
    Public Enum enumWorkingFluidType
        gas = 1
        vapor = 2
        mixture = 3
        liquid = 4
        solid = 6
        PseudoMaterial = 7
    End Enum

    Public Enum FluidTypeEnum
        FluidTypeGas = enumWorkingFluidType.gas
        FluidTypeMixture = enumWorkingFluidType.mixture
        FluidTypeLiquid = enumWorkingFluidType.liquid
        FluidTypeSlurry = 5
    End Enum

    Public Enum eFluidType
        AFT_FT_LIQUID = enumWorkingFluidType.liquid
    End Enum

    ' CFluid.IndependentVariableType: 0 means the properties depend on temperature only.
    Public Enum eFluidIndependentVariableType
        FLUID_DEPENDENT_ON_T_AND_P = 1
    End Enum

    ' Curve fit types of a fluid property: a polynomial in temperature (-3) or the fluid's
    ' tabular data (2).
    Public Enum CurveFitEnum
        POLY = -3
        INTERP = 2
    End Enum

    Public Enum ThermalConductivityType
        tcfPolynomial = CurveFitEnum.POLY
        tcfUserDefinedArray = CurveFitEnum.INTERP
    End Enum

    ' Curve fit types of pumps and junction loss curves: polynomial (1) or XY data (2).
    Public Enum curvefittypeEnums
        curvefittypePolynomial = 1
        curvefittypeXYInterpolation = 2
    End Enum

    Public Enum CurveFitTypes
        RAW_DATA = curvefittypeEnums.curvefittypeXYInterpolation
    End Enum

    ''' <summary>
    ''' Least-squares polynomial of the given order through the points X(1..NumPoints),
    ''' Y(1..NumPoints): Y = Coef(0) + Coef(1)·X + ... With NumPoints = Order + 1 it passes through
    ''' every point. A singular system leaves Coef at 0.
    ''' </summary>
    Public Sub PolynomialCurveFitD(ByRef X() As Double, ByRef Y() As Double, ByVal NumPoints As Integer, ByVal Order As Integer, ByRef Coef() As Double)
        Dim A(Order, Order + 1) As Double
        Dim i, j, k, p As Integer
        Dim Factor As Double

        ' Normal equations, the right-hand side in column Order + 1.
        For p = 1 To NumPoints
            For i = 0 To Order
                For j = 0 To Order
                    A(i, j) = A(i, j) + X(p) ^ (i + j)
                Next j
                A(i, Order + 1) = A(i, Order + 1) + Y(p) * X(p) ^ i
            Next i
        Next p

        ' Gauss-Jordan elimination with partial pivoting.
        For k = 0 To Order
            p = k
            For i = k + 1 To Order
                If Math.Abs(A(i, k)) > Math.Abs(A(p, k)) Then p = i
            Next i
            If A(p, k) = 0 Then Exit Sub
            For j = 0 To Order + 1
                Factor = A(k, j) : A(k, j) = A(p, j) : A(p, j) = Factor
            Next j
            For i = 0 To Order
                If i <> k Then
                    Factor = A(i, k) / A(k, k)
                    For j = k To Order + 1
                        A(i, j) = A(i, j) - Factor * A(k, j)
                    Next j
                End If
            Next i
        Next k

        For i = 0 To Order
            Coef(i) = A(i, Order + 1) / A(i, i)
        Next i
    End Sub

#End Region

#Region "The program's fluid data"

    Public Function FluidDataPath() As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FluidDataFileName)
    End Function

    ''' <summary>
    ''' A new CFluid read from the program's fluid data file, or Nothing when the file does not
    ''' hold the fluid. E.g. LoadStandardFluid("Air").
    ''' </summary>
    Public Function LoadStandardFluid(ByVal Name As String) As CFluid
        Dim NewFluid As New CFluid
        If NewFluid.ReadFluidData(FluidDataPath(), Name) Then Return NewFluid
        Return Nothing
    End Function

    ''' <summary>
    ''' The names of the fluids in the program's fluid data file, in file order.
    ''' </summary>
    Public Function GetStandardFluidNames() As List(Of String)
        Dim Names As New List(Of String)
        Dim Line As String
        If Not IO.File.Exists(FluidDataPath()) Then Return Names
        For Each Line In IO.File.ReadAllLines(FluidDataPath())
            If Line.StartsWith("Fluid") And InStr(Line, "=") > 0 Then
                If Trim(Strings.Left(Line, InStr(Line, "=") - 1)) = "Fluid" Then Names.Add(Trim(Mid(Line, InStr(Line, "=") + 1)))
            End If
        Next
        Return Names
    End Function

    ''' <summary>
    ''' Position (from 1) of a fluid name among the custom fluids the program holds, or 0.
    ''' </summary>
    Public Function GetCustomFluidIndex(ByVal Name As String) As Integer
        Dim i As Integer
        For i = 0 To CustomFluids.Count - 1
            If StrComp(CustomFluids(i).FluidName, Trim(Name), CompareMethod.Text) = 0 Then Return i + 1
        Next i
        Return 0
    End Function

    ''' <summary>
    ''' The alias the fluid data gives a fluid name, else the name itself.
    ''' </summary>
    Public Function GetFluidAlias(ByVal Name As String) As String
        Dim StdFluid As CFluid = LoadStandardFluid(Name)
        If StdFluid Is Nothing OrElse Len(StdFluid.FluidNameAlias) = 0 Then Return Name
        Return StdFluid.FluidNameAlias
    End Function

#End Region

#Region "Steam tables"

    ' Property codes of the steam-table library: the known pair and the property to find.
    Public Enum stmcalcPropEnum
        stmcalcPressure = 1
        stmcalcTemperature = 2
        stmcalcEnthalpy = 3
        stmcalcDensity = 4
        stmcalcCp = 5
        stmcalcGamma = 6
        stmcalcSonicVelocity = 7
        stmcalcViscosity = 8
        stmcalcThermalConductivity = 9
        stmcalcSaturatedVapor = 10
    End Enum

    Public Enum PropsEnum
        Props_DensitypT = stmcalcPropEnum.stmcalcDensity
        Props_CpPT = stmcalcPropEnum.stmcalcCp
        Props_GammaPT = stmcalcPropEnum.stmcalcGamma
        Props_SonicVel = stmcalcPropEnum.stmcalcSonicVelocity
        Props_ViscosPT = stmcalcPropEnum.stmcalcViscosity
        Props_KtPT = stmcalcPropEnum.stmcalcThermalConductivity
    End Enum

    ' Known-type code of the temperature that goes with a known pressure.
    Public Enum Interpolation
        ByPressure = stmcalcPropEnum.stmcalcTemperature
    End Enum

    Public Enum allowphaseEnum
        allowphaseVaporOnly = 1
    End Enum

    ''' <summary>
    ''' The solver's units of a steam-table property, as passed to the library with the value.
    ''' </summary>
    Public Function GetAppUnitsForStmCalc(ByVal PropType As stmcalcPropEnum) As String
        Select Case PropType
            Case stmcalcPropEnum.stmcalcPressure
                Return "psia"
            Case stmcalcPropEnum.stmcalcTemperature
                Return "deg. R"
            Case stmcalcPropEnum.stmcalcEnthalpy
                Return "Btu/lbm"
            Case stmcalcPropEnum.stmcalcDensity
                Return "lbm/ft3"
            Case stmcalcPropEnum.stmcalcCp
                Return "Btu/lbm-R"
            Case stmcalcPropEnum.stmcalcSonicVelocity
                Return "feet/sec"
            Case stmcalcPropEnum.stmcalcViscosity
                Return "lbm/sec-ft"
            Case stmcalcPropEnum.stmcalcThermalConductivity
                Return "Btu/hr-ft-R"
        End Select
        Return ""
    End Function

#End Region

#Region "Property library (Chempak)"

    ' Property codes of the library (see Chempak.FluidPropEnum).
    Public Const CHEMPAK_Z As Integer = Chempak.FluidPropEnum.ZPT

    Public Enum PropertyType
        Tc = Chempak.FluidPropEnum.KtPT
    End Enum

    Public Enum ProjectUnitSetting
        EnglishCode = 0
    End Enum

    ' Calculations of the library beyond its property codes 1 to 11.
    Public Enum CalculationTypeEnum
        CalculateTempRetrogradeCondensation = 12
    End Enum

    ''' <summary>
    ''' True when the model takes properties from the library: database source 2, or a project
    ''' fluid of a library type (vapor or mixture).
    ''' </summary>
    Public Function IsAChempakFluidUsed(ByVal SysData As COMPDATA.CSystemData) As Boolean
        Dim i As Integer
        If SysData.DatabaseSource = 2 Then Return True
        For i = 1 To SysData.NumberOfProjectFluids
            Select Case SysData.ProjectFluid(i).FluidType
                Case enumWorkingFluidType.vapor, enumWorkingFluidType.mixture
                    Return True
            End Select
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Warns of pipe ends whose results lie outside the library's temperature and pressure range
    ''' (CP_LowTemp to CP_HighTemp, CP_LowPressure to CP_HighPressure; an upper limit of 0 is
    ''' unset).
    ''' </summary>
    Public Sub CheckChempakPropertyRange()
        Dim PipeIndex As Integer
        Dim k As Integer
        Dim T, P As Single
        If Not IsAChempakFluidUsed(COMPDATA.SystemData) Then Exit Sub
        For PipeIndex = 1 To GlobalMod.MaxPipeIndex
            For k = 1 To 2
                T = GlobalMod.PipeObj(PipeIndex).OutputTemperatureStag(k)
                P = GlobalMod.PipeObj(PipeIndex).OutputPressureStag(k)
                If T < CP_LowTemp Or (CP_HighTemp > 0 And T > CP_HighTemp) Or P < CP_LowPressure Or (CP_HighPressure > 0 And P > CP_HighPressure) Then
                    FORMOutput.WarningLevel = 3
                    FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Pipe xxxx is outside the temperature or pressure range of the fluid property data.", " " & ToSTR(GlobalMod.PipeObj(PipeIndex).Number) & " "))
                    Exit For
                End If
            Next k
        Next PipeIndex
    End Sub

#End Region

    ' The custom fluids the user enters (Bayer liquors): one program-wide list, kept while the
    ' program runs (no file writes or reads it). GetCustomFluidIndex counts from 1 in it.
    Public CustomFluids As New List(Of CFluid)

End Module
