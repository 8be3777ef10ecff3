''' <summary>
''' A fluid of the model: its name and type, constants, property curve fits (polynomial
''' coefficients in TemperatureUnits, the fluid's stated units) and pressure tables. ReadFluidData
''' fills it from a block of the program's fluid data file (FluidData.txt).
''' </summary>
Public Class CFluid

    ''' <summary>
    ''' One component of a property-library mixture.
    ''' </summary>
    Public Class CMixtureComponent
        Public Fluidname As String = ""
        Public MixtureFraction As Single
        Public Fluid_IR As Integer
    End Class

    Public FluidName As String = ""
    Public FluidNameAlias As String = ""
    Public FluidType As Integer = FluidTypeEnum.FluidTypeGas
    Public IndependentVariableType As Integer

    ' Constants. RefTemp at or below -99999 means not entered.
    Public MolecularWeight As Single
    Public Z As Single
    Public TC As Single
    Public TcUnits As String = ""
    Public PC As Single
    Public PcUnits As String = ""
    Public AcentricFactor As Single
    Public RefTemp As Single = -99999
    Public RefEnthalpy As Single
    Public RefEnthalpyUnits As String = ""
    Public TemperatureUnits As String = ""
    Public MaxTemp As Single
    Public MinTemp As Single
    Public VaporPressureUnits As String = ""

    ' Curve fits: coefficients 0 to 4 of a polynomial in temperature.
    Public SpecificHeatConstant(4) As Single
    Public SpecificHeatUnits As String = ""
    Public SpecificHeatCurveFitType As Integer = CurveFitEnum.POLY
    Public ViscosityConstant(4) As Single
    Public ViscosityUnits As String = ""
    Public ViscosityCurveFitType As Integer = CurveFitEnum.POLY
    Public ThermalConductivityConstant(4) As Single
    Public ThermalConductivityUnits As String = ""
    Public ThermalConductivityCurveFitType As Integer = CurveFitEnum.POLY

    ' Tables: up to ten pressure points (0 to 9), each with a polynomial in temperature.
    Public EnthalpyUnits As String = ""
    Public Pressure_EnthalpyUnits As String = ""
    Public EnthalpyTablePressurePoint(9) As Single
    Public EnthalpyConstant(9, 4) As Single
    Public EnthalpyCurveFitType As Integer = CurveFitEnum.POLY
    Public DensityTableUnits As String = ""
    Public Pressure_DensityUnits As String = ""
    Public DensityPressurePoint(9) As Single
    Public DensityTableConstant(9, 4) As Single
    Public DensityTableCurveFitType As Integer = CurveFitEnum.POLY

    ' Tabular data: temperature against one column per property (2 viscosity, 3 specific heat, as
    ' the property routines read them), then the density table columns from column 4, then the
    ' enthalpy table columns.
    Public RawDataSet As New CRawDataSet
    Public NSLScaleData As New CRawDataSet

    ' Property-library fluid and mixture.
    Public CPFluid_IR As Integer
    Public CPNumFluidsInMixture As Integer
    Public CPMixture() As CMixtureComponent

    ' Bayer liquor concentrations.
    Public BayerTA As Single
    Public BayerTC As Single
    Public BayerA As Single
    Public BayerCl As Single
    Public BayerSO4 As Single
    Public BayerTOC As Single

    Public Function GetDensityTableRawDataFirstCol() As Integer
        Return 4
    End Function

    Public Function GetEnthalpyTableRawDataFirstCol() As Integer
        Dim i As Integer
        Dim Count As Integer
        For i = 0 To 9
            If DensityPressurePoint(i) > 0 Then Count = Count + 1
        Next i
        Return GetDensityTableRawDataFirstCol() + Count
    End Function

    ''' <summary>
    ''' Reads the block of fluid Name from a fluid data file: a line "Fluid = name" starts a block,
    ''' and each line "Field = value" in it sets the field of that name. Array fields take a comma
    ''' list, and "Field(row) = list" fills one row of a table. Lines starting with ' are comments.
    ''' Returns False when the file or the fluid is missing.
    ''' </summary>
    Public Function ReadFluidData(ByVal FileName As String, ByVal Name As String) As Boolean
        Dim Line As String
        Dim Pos As Integer
        Dim Key As String
        Dim Value As String
        Dim Found As Boolean

        If Not IO.File.Exists(FileName) Then Return False
        For Each Line In IO.File.ReadAllLines(FileName)
            Pos = InStr(Line, "=")
            If Pos > 0 And Not Line.TrimStart().StartsWith("'") Then
                Key = Trim(Strings.Left(Line, Pos - 1))
                Value = Trim(Mid(Line, Pos + 1))
                If Key = "Fluid" Then
                    If Found Then Exit For
                    Found = (StrComp(Value, Name, CompareMethod.Text) = 0)
                    If Found Then FluidName = Value
                ElseIf Found Then
                    SetFieldValue(Key, Value)
                End If
            End If
        Next
        Return Found
    End Function

    Private Sub SetFieldValue(ByVal Key As String, ByVal Value As String)
        Dim Row As Integer = -1
        Dim Field As Reflection.FieldInfo
        Dim Target As Array
        Dim Items() As String
        Dim i As Integer

        If Key.EndsWith(")") Then
            Row = CInt(Val(Mid(Key, InStr(Key, "(") + 1)))
            Key = Trim(Strings.Left(Key, InStr(Key, "(") - 1))
        End If
        Field = GetType(CFluid).GetField(Key)
        If Field Is Nothing Then Exit Sub

        If Field.FieldType.IsArray Then
            Target = Field.GetValue(Me)
            Items = Value.Split(","c)
            For i = 0 To Items.Length - 1
                If Row < 0 Then
                    Target.SetValue(CSng(Val(Items(i))), i)
                Else
                    Target.SetValue(CSng(Val(Items(i))), Row, i)
                End If
            Next i
        ElseIf Field.FieldType Is GetType(String) Then
            Field.SetValue(Me, Value)
        Else
            Field.SetValue(Me, Convert.ChangeType(Val(Value), Field.FieldType))
        End If
    End Sub

End Class
