''' <summary>
''' Units and their conversions. Units come in families (length, pressure, ...), numbered as the
''' program indexes ParameterData.PreferredUnits and the output parameters' UnitType. Each unit is
''' stored with its factor and offset to the solver's unit of its family, the family's BaseUnit
''' (solver value = value * Factor + Offset). The solver's units are psia, deg. R, lbm/sec, feet,
''' ft3/sec, Btu/lbm ...; an empty unit text means the solver's unit.
''' </summary>
Public Module UNITS

    ''' <summary>Units argument for Chempak calls: the units Chempak is set to.</summary>
    Public Const CURRENT_IN_CHEMPAK As Integer = 0

    ''' <summary>Ambient pressure (psia) used for gauge units when no ambient pressure is given (-1).</summary>
    Public Const STANDARD_ATMOSPHERE As Double = 14.6959488

    ''' <summary>Density of air at 60 deg. F and 1 atm (lbm/ft3), the basis of the standard volumetric flow units.</summary>
    Private Const FT_M As Double = 0.3048          ' meters per foot
    ''' <summary>
    ''' Each pressure unit given in pascals is divided by this to become a psi factor; for example,
    ''' bar gets 100000 / 6894.757293168 ≈ 14.5038 psia per bar.
    ''' </summary>
    Private Const PA_PSI As Double = 6894.757293168 ' Pa per psi
    ''' <summary>
    ''' Each unit given in kilograms is divided by this to become a pound-mass factor; for example,
    ''' kg/sec gets 1 / 0.45359237 ≈ 2.2046 lbm/sec per kg/sec.
    ''' </summary>
    Private Const LBM_KG As Double = 0.45359237    ' kg per lbm

    ''' <summary>
    ''' The scf units of the Mass Flow Rate family multiply by this to reach lbm. For example, 100
    ''' scfm is 100 * 0.0763 / 60 ≈ 0.127 lbm/sec.
    ''' </summary>
    Public Const STANDARD_AIR_DENSITY As Double = 0.0763

    Public Enum TempEnthFlagEnum
        temperatureFlag = 0
        enthalpyFlag = 1
    End Enum

    ''' <summary>Indexes of the unit families, as in ParameterData.PreferredUnits.</summary>
    Public Enum UnitData
        ''' <summary>
        ''' These numbers follow ParameterData.PreferredUnits, not the CUnitFamilies indexes. Here
        ''' 11 is igUnitPressure, while CUnitFamilies uses 11 for PressureDifference and 6 for
        ''' Pressure, so one set can't stand in for the other.
        ''' </summary>
        igUnitLength = 0
        igUnitArea = 1
        igUnitFlow = 4
        igUnitMassFlow = 5
        igUnitPressure = 11
    End Enum

    ''' <summary>
    ''' A unit reaches its family's base by value * Factor + Offset. For example, deg. C has Factor
    ''' 1.8 and Offset 491.67, so 20 deg. C becomes 527.67 deg. R. A base unit has Factor 1 and
    ''' Offset 0.
    ''' </summary>
    Public Class CUnit
        Public Name As String
        Public Family As String
        Public Factor As Double
        Public Offset As Double
        ''' <summary>Gauge pressure: the ambient pressure is added to reach absolute.</summary>
        Public Gauge As Boolean
        ''' <summary>For a gauge unit, its absolute partner.</summary>
        Public AbsoluteName As String
    End Class

    ''' <summary>
    ''' Units keeps the order in which SetUpUnitArray adds the units. The first entry is always the
    ''' base unit that AddFamily adds, so GetUnitIndex returns 0 for it.
    ''' </summary>
    Public Class CUnitFamily
        Public Name As String
        Public BaseUnit As String
        Public Units As New List(Of CUnit)
    End Class

    ''' <summary>
    ''' The unit families by index (UnitFamily(5).BaseUnit); the constants name the indexes
    ''' (UnitFamily.MassFlow).
    ''' </summary>
    Public Class CUnitFamilies
        ''' <summary>
        ''' These indexes must match the order of the AddFamily calls in SetUpUnitArray. Inserting a
        ''' family anywhere but at the end shifts every later index.
        ''' </summary>
        Public Const Length As Integer = 0
        Public Const Area As Integer = 1
        Public Const Volume As Integer = 2
        Public Const Velocity As Integer = 3
        Public Const VolumeFlow As Integer = 4
        Public Const MassFlow As Integer = 5
        Public Const Pressure As Integer = 6
        Public Const Temperature As Integer = 7
        Public Const Density As Integer = 8
        Public Const Viscosity As Integer = 9
        Public Const Diameter As Integer = 10
        Public Const PressureDifference As Integer = 11
        Public Const TemperatureDifference As Integer = 12
        Public Const SpecificVolume As Integer = 13
        Public Const ThermalConductivity As Integer = 14
        Public Const HeatTransferCoefficient As Integer = 15
        Public Const Time As Integer = 16
        Public Const SpecificHeat As Integer = 17
        Public Const Mass As Integer = 18
        Public Const PressureGradient As Integer = 19
        Public Const Cost As Integer = 20
        Public Const Enthalpy As Integer = 21
        Public Const Fraction As Integer = 22
        Public Const Energy As Integer = 23
        Public Const HeatFlux As Integer = 24
        Public Const HeatRate As Integer = 25

        ''' <summary>
        ''' SetUpUnitArray fills this list through AddFamily, and AddUnit appends to its last entry;
        ''' it is Friend so those module helpers can reach it.
        ''' </summary>
        Friend Families As New List(Of CUnitFamily)

        ''' <summary>
        ''' The first read on an empty list builds the whole table, so callers need not call
        ''' SetUpUnitArray first. An index outside 0 to Count - 1 throws from the List.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As CUnitFamily
            Get
                If Families.Count = 0 Then SetUpUnitArray()
                Return Families(Index)
            End Get
        End Property

        ''' <summary>
        ''' Reading Count also triggers the build, so the range check in FindUnit sees the full
        ''' table.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                If Families.Count = 0 Then SetUpUnitArray()
                Return Families.Count
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This is the single shared family table; UnitArray is filled alongside it by the same
    ''' builder.
    ''' </summary>
    Public UnitFamily As New CUnitFamilies

    ''' <summary>Every unit of every family.</summary>
    Public UnitArray As New List(Of CUnit)

    ''' <summary>
    ''' The base unit is added to its own family with factor 1, so a lookup by the base unit's name
    ''' succeeds like any other unit.
    ''' </summary>
    Private Sub AddFamily(ByVal Name As String, ByVal BaseUnit As String)
        UnitFamily.Families.Add(New CUnitFamily With {.Name = Name, .BaseUnit = BaseUnit})
        AddUnit(BaseUnit, 1)
    End Sub

    ''' <summary>
    ''' The unit always joins the most recently added family, so each call must come after the
    ''' AddFamily of the family it belongs to. Passing AbsoluteName marks the unit as gauge; its
    ''' Offset stays 0, and ConvertPressure adds the ambient pressure instead.
    ''' </summary>
    Private Sub AddUnit(ByVal Name As String, ByVal Factor As Double, Optional ByVal Offset As Double = 0, Optional ByVal AbsoluteName As String = Nothing)
        Dim family As CUnitFamily = UnitFamily.Families(UnitFamily.Families.Count - 1)
        Dim u As New CUnit With {.Family = family.Name, .Name = Name, .Factor = Factor, .Offset = Offset,
                                 .Gauge = AbsoluteName IsNot Nothing, .AbsoluteName = AbsoluteName}
        family.Units.Add(u)
        UnitArray.Add(u)
    End Sub

    ''' <summary>
    ''' Length and Diameter both call this, so the two families list the same units in the same
    ''' order. Each factor is in feet; for example, meters is 1 / 0.3048 ≈ 3.2808.
    ''' </summary>
    Private Sub AddLengthUnits()
        AddUnit("inches", 1 / 12)
        AddUnit("miles", 5280)
        AddUnit("meters", 1 / FT_M)
        AddUnit("cm", 0.01 / FT_M)
        AddUnit("mm", 0.001 / FT_M)
        AddUnit("km", 1000 / FT_M)
        AddUnit("microns", 0.000001 / FT_M)
    End Sub

    ''' <summary>
    ''' Pressure adds psig and Pressure Difference adds psi just before this call, so the shared
    ''' units sit at the same indexes in both families, with atm at 2. The gauge units are appended
    ''' afterwards to Pressure only.
    ''' </summary>
    Private Sub AddPressureUnits()
        AddUnit("atm", 14.6959488)
        AddUnit("bar", 100000 / PA_PSI)
        AddUnit("kPa", 1000 / PA_PSI)
        AddUnit("Pa", 1 / PA_PSI)
        AddUnit("MPa", 1000000 / PA_PSI)
        AddUnit("kg/cm2", 98066.5 / PA_PSI)
        AddUnit("mm Hg", 133.322387415 / PA_PSI)
        AddUnit("in. Hg", 3386.389 / PA_PSI)
        AddUnit("inches H2O", 249.08891 / PA_PSI)
    End Sub

    ''' <summary>
    ''' With Area "" the names are Btu/hr, Btu/min, W and kW. With "-ft2" the metric names take
    ''' "/m2", and each W factor is divided by AreaFactor = 1 / 0.3048^2 ≈ 10.764 to move from per
    ''' m2 to per ft2.
    ''' </summary>
    Private Sub AddHeatRateUnits(ByVal Area As String, ByVal AreaFactor As Double)
        ' Btu/s per Area as base; AreaFactor converts the metric area to ft2.
        AddUnit("Btu/hr" & Area, 1 / 3600)
        AddUnit("Btu/min" & Area, 1 / 60)
        AddUnit("W" & If(Area = "", "", "/m2"), 0.000947817120 / AreaFactor)
        AddUnit("kW" & If(Area = "", "", "/m2"), 0.947817120 / AreaFactor)
    End Sub

    ''' <summary>
    ''' Builds the unit families. The numbers of the families are those of CUnitFamilies.
    ''' </summary>
    Public Sub SetUpUnitArray()
        ' Both lists are cleared first, so calling this again rebuilds the table instead of
        ' appending duplicate units.
        UnitFamily.Families.Clear()
        UnitArray.Clear()
        ' The trailing numbers are each family's index and must match the CUnitFamilies constants.
        AddFamily("Length", "feet")                                 ' 0
        AddLengthUnits()
        AddFamily("Area", "feet2")                                  ' 1
        AddUnit("inches2", 1 / 144)
        AddUnit("meters2", 1 / FT_M ^ 2)
        AddUnit("cm2", 0.0001 / FT_M ^ 2)
        AddUnit("mm2", 0.000001 / FT_M ^ 2)
        AddFamily("Volume", "feet3")                                ' 2
        AddUnit("inches3", 1 / 1728)
        AddUnit("gal", 231 / 1728)
        AddUnit("barrels", 42 * 231 / 1728)
        AddUnit("liters", 0.001 / FT_M ^ 3)
        AddUnit("meters3", 1 / FT_M ^ 3)
        AddFamily("Velocity", "feet/sec")                           ' 3
        AddUnit("feet/min", 1 / 60)
        AddUnit("meters/sec", 1 / FT_M)
        AddUnit("km/hr", 1 / 3.6 / FT_M)
        AddUnit("miles/hr", 5280 / 3600)
        AddFamily("Volumetric Flow Rate", "ft3/sec")                ' 4
        AddUnit("ft3/min", 1 / 60)
        AddUnit("ft3/hr", 1 / 3600)
        AddUnit("gal/min", 231 / 1728 / 60)
        AddUnit("m3/sec", 1 / FT_M ^ 3)
        AddUnit("m3/hr", 1 / FT_M ^ 3 / 3600)
        AddUnit("liters/sec", 0.001 / FT_M ^ 3)
        AddUnit("liters/min", 0.001 / FT_M ^ 3 / 60)
        AddFamily("Mass Flow Rate", "lbm/sec")                      ' 5
        AddUnit("lbm/min", 1 / 60)
        AddUnit("lbm/hr", 1 / 3600)
        AddUnit("kg/sec", 1 / LBM_KG)
        AddUnit("kg/min", 1 / LBM_KG / 60)
        AddUnit("kg/hr", 1 / LBM_KG / 3600)
        AddUnit("tonnes/hr", 1000 / LBM_KG / 3600)
        ' Standard volumes become mass through STANDARD_AIR_DENSITY, and the divisor turns per
        ' minute, per hour or per day into per second.
        AddUnit("scfm", STANDARD_AIR_DENSITY / 60)
        AddUnit("scfh", STANDARD_AIR_DENSITY / 3600)
        AddUnit("scfd", STANDARD_AIR_DENSITY / 86400)
        ' MMSCFD is a million scf per day: 0.0763 * 1000000 / 86400 ≈ 0.883 lbm/sec per MMSCFD.
        AddUnit("MMSCFD", STANDARD_AIR_DENSITY * 1000000.0 / 86400)
        AddFamily("Pressure", "psia")                               ' 6
        ' psig has the same factor as psia, so only the ambient pressure that ConvertPressure adds
        ' tells the two apart.
        AddUnit("psig", 1, 0, "psia")
        AddPressureUnits()
        ' Each metric gauge unit copies the factor of its absolute partner and names that partner,
        ' which is what CnvToAbsPress converts to.
        AddUnit("barG", 100000 / PA_PSI, 0, "bar")
        AddUnit("kPa(g)", 1000 / PA_PSI, 0, "kPa")
        AddUnit("MPa(g)", 1000000 / PA_PSI, 0, "MPa")
        AddUnit("kg/cm2(g)", 98066.5 / PA_PSI, 0, "kg/cm2")
        AddFamily("Temperature", "deg. R")                          ' 7
        ' Fahrenheit only shifts: 32 deg. F * 1 + 459.67 = 491.67 deg. R. Celsius scales and
        ' shifts: 100 deg. C * 1.8 + 491.67 = 671.67 deg. R.
        AddUnit("deg. F", 1, 459.67)
        AddUnit("deg. C", 1.8, 491.67)
        ' Both spellings of kelvin are listed so either one is found. Neither has an offset,
        ' because kelvin and Rankine both start at absolute zero.
        AddUnit("K", 1.8)
        AddUnit("deg. K", 1.8)
        AddFamily("Density", "lbm/ft3")                             ' 8
        ' The kilogram and cubic meter factors combine to 0.3048^3 / 0.45359237 ≈ 0.06243 lbm/ft3
        ' per kg/m3.
        AddUnit("kg/m3", LBM_KG ^ -1 * FT_M ^ 3)
        AddUnit("g/cm3", 1000 / LBM_KG * FT_M ^ 3)
        AddUnit("lbm/gal", 1728 / 231)
        AddFamily("Dynamic Viscosity", "lbm/sec-ft")                ' 9
        AddUnit("lbm/hr-ft", 1 / 3600)
        AddUnit("cP", 0.001 * FT_M / LBM_KG)
        AddUnit("Pa-sec", FT_M / LBM_KG)
        AddUnit("kg/sec-m", FT_M / LBM_KG)
        AddFamily("Diameter", "feet")                               ' 10
        AddLengthUnits()
        ' psi is given factor 1, the same as psid. IsPressDifference uses psi's presence here, and
        ' its absence from Pressure, to send it down the difference path.
        AddFamily("Pressure Difference", "psid")                    ' 11
        AddUnit("psi", 1)
        AddPressureUnits()
        ' Temperature differences carry no offset, so 10 deg. C of difference is simply 18 deg. R.
        AddFamily("Temperature Difference", "deg. R")               ' 12
        AddUnit("deg. F", 1)
        AddUnit("deg. C", 1.8)
        AddUnit("K", 1.8)
        AddUnit("deg. K", 1.8)
        AddFamily("Specific Volume", "ft3/lbm")                     ' 13
        AddUnit("m3/kg", LBM_KG / FT_M ^ 3)
        AddFamily("Thermal Conductivity", "Btu/hr-ft-R")            ' 14
        AddUnit("W/m-K", 0.577789316543)
        AddFamily("Heat Transfer Coefficient", "Btu/hr-ft2-R")      ' 15
        AddUnit("W/m2-K", 0.176110183682)
        AddFamily("Time", "seconds")                                ' 16
        AddUnit("minutes", 60)
        AddUnit("hours", 3600)
        AddUnit("days", 86400)
        AddFamily("Specific Heat", "Btu/lbm-R")                     ' 17
        AddUnit("kJ/kg-K", 0.238845896627)
        AddUnit("J/kg-K", 0.000238845896627)
        AddUnit("ft-lbf/lbm-R", 1 / 778.169262266)
        AddFamily("Mass", "lbm")                                    ' 18
        AddUnit("kg", 1 / LBM_KG)
        AddUnit("tonnes", 1000 / LBM_KG)
        AddFamily("Pressure Gradient", "psi/ft")                    ' 19
        AddUnit("psi/100 ft", 0.01)
        AddUnit("kPa/m", (1000 / PA_PSI) * FT_M)
        AddUnit("bar/km", (100000 / PA_PSI) * FT_M / 1000)
        AddUnit("Pa/m", (1 / PA_PSI) * FT_M)
        AddFamily("Cost", "USDollars")                              ' 20
        AddUnit("Thousand USDollars", 1000)
        AddUnit("Million USDollars", 1000000)
        AddFamily("Specific Enthalpy", "Btu/lbm")                   ' 21
        AddUnit("kJ/kg", 0.429922613938)
        AddUnit("J/kg", 0.000429922613938)
        AddFamily("Fraction", "decimal")                            ' 22
        AddUnit("Percent", 0.01)
        AddFamily("Energy", "kW-hr")                                ' 23
        AddUnit("Btu", 1 / 3412.14163313)
        AddUnit("kJ", 1 / 3600)
        AddUnit("MW-hr", 1000)
        AddFamily("Heat Flux", "Btu/s-ft2")                         ' 24
        AddHeatRateUnits("-ft2", 1 / FT_M ^ 2)
        AddFamily("Heat Rate", "Btu/s")                             ' 25
        AddHeatRateUnits("", 1)
        AddUnit("MW", 947.817120)
        AddUnit("hp", 0.706787237)
    End Sub

    ''' <summary>The unit of the family with this name; Nothing when the family has no such unit.</summary>
    Private Function FindUnit(ByVal Family As Integer, ByVal Units As String) As CUnit
        ' A family index out of range returns Nothing here before the indexer could throw; reading
        ' Count also builds the table if it is still empty.
        If Family < 0 OrElse Family >= UnitFamily.Count Then Return Nothing
        Dim f As CUnitFamily = UnitFamily(Family)
        ' Nothing and blank text both stand for the family's base unit, and surrounding spaces are
        ' ignored.
        Dim name As String = If(Units, "").Trim
        If name = "" Then name = f.BaseUnit
        For Each u As CUnit In f.Units
            ' The match ignores case and returns the first unit in list order, so "k" finds K
            ' before deg. K.
            If String.Equals(u.Name, name, StringComparison.OrdinalIgnoreCase) Then Return u
        Next
        Return Nothing
    End Function

    Private Function FactorOf(ByVal Family As Integer, ByVal Units As String) As Double
        Dim u As CUnit = FindUnit(Family, Units)
        ' A unit the family doesn't know counts as the base unit with factor 1, so a misspelt unit
        ' passes values through unconverted rather than failing.
        If u Is Nothing Then Return 1.0
        Return u.Factor
    End Function

    ''' <summary>
    ''' Factor that turns a value in FromUnits into ToUnits (offsets, as of temperatures and gauge
    ''' pressures, left out). Units the family lacks count as its base unit.
    ''' </summary>
    Public Function GetConversionFactor(ByVal Family As Integer, ByVal FromUnits As String, ByVal ToUnits As String) As Double
        ' Both sides pass through the base unit. For example, meters to inches is (1 / 0.3048) /
        ' (1 / 12) ≈ 39.37. For temperatures only the scale ratio remains, so deg. C to deg. F
        ' gives 1.8.
        Return FactorOf(Family, FromUnits) / FactorOf(Family, ToUnits)
    End Function

    ''' <summary>Position of the unit in its family's list (0 is the base unit), -1 if not in it.</summary>
    Public Function GetUnitIndex(ByVal Family As Integer, ByVal Units As String) As Integer
        Dim u As CUnit = FindUnit(Family, Units)
        If u Is Nothing Then Return -1
        ' FindUnit returns the object stored in the family's list, so IndexOf finds its position,
        ' and 0 means the base unit.
        Return UnitFamily(Family).Units.IndexOf(u)
    End Function

    Public Function IsUnitsInFamily(ByVal Family As Integer, ByVal Units As String) As Boolean
        ' Blank text is rejected here, although FindUnit alone would map it to the base unit, so
        ' blank is never reported as a member of a family.
        If If(Units, "").Trim = "" Then Return False
        Return FindUnit(Family, Units) IsNot Nothing
    End Function

    ''' <summary>
    ''' UnitStyle 1 gives "Thousands" and 2 gives "Millions"; any other value gives an empty label.
    ''' </summary>
    Public Function GetUnitStyleText(ByVal UnitStyle As Integer) As String
        Select Case UnitStyle
            Case 1 : Return "Thousands"
            Case 2 : Return "Millions"
            Case Else : Return ""
        End Select
    End Function

    ' Pressure ----------------------------------------------------------------------------------

    ''' <summary>True unless the units are gauge units (psig, barG, ...).</summary>
    Public Function IsPressAbsolute(ByVal Units As String) As Boolean
        ' Unknown units and blank text, which resolves to psia, both count as absolute.
        Dim u As CUnit = FindUnit(CUnitFamilies.Pressure, Units)
        Return u Is Nothing OrElse Not u.Gauge
    End Function

    ''' <summary>
    ''' Besides psid, only a name found in Pressure Difference but not in Pressure qualifies, which
    ''' among the built units leaves psi. Blank text is false.
    ''' </summary>
    Private Function IsPressDifference(ByVal Units As String) As Boolean
        Dim name As String = If(Units, "").Trim
        Return String.Equals(name, "psid", StringComparison.OrdinalIgnoreCase) OrElse
            (name <> "" AndAlso FindUnit(CUnitFamilies.Pressure, name) Is Nothing AndAlso FindUnit(CUnitFamilies.PressureDifference, name) IsNot Nothing)
    End Function

    ''' <summary>
    ''' Converts a pressure; "" is psia. PAmbient (psia) is the ambient pressure of gauge units, -1
    ''' for the standard atmosphere. With a pressure difference (psid) on either side only the
    ''' factor applies.
    ''' </summary>
    Public Function ConvertPressure(ByVal Value As Double, ByVal FromUnits As String, Optional ByVal ToUnits As String = "", Optional ByVal PAmbient As Double = -1) As Double
        ' A difference has no ambient part, so only factors apply. For example, 10 psid to kPa is
        ' 10 * 1 / (1000 / 6894.757) ≈ 68.95.
        If IsPressDifference(FromUnits) OrElse IsPressDifference(ToUnits) Then
            Return Value * FactorOf(CUnitFamilies.PressureDifference, FromUnits) / FactorOf(CUnitFamilies.PressureDifference, ToUnits)
        End If
        ' Any negative value, not only -1, selects the standard atmosphere.
        If PAmbient < 0 Then PAmbient = STANDARD_ATMOSPHERE
        Dim fromUnit As CUnit = FindUnit(CUnitFamilies.Pressure, FromUnits)
        Dim toUnit As CUnit = FindUnit(CUnitFamilies.Pressure, ToUnits)
        ' The value becomes psia first and then leaves in the target unit; unknown units on either
        ' side count as psia. For example, 10 barG becomes 10 * 14.5038 + 14.696 ≈ 159.73 psia.
        ' Converting gauge to gauge adds and then removes the same ambient pressure, which
        ' cancels.
        Dim psia As Double = Value * If(fromUnit Is Nothing, 1.0, fromUnit.Factor)
        If fromUnit IsNot Nothing AndAlso fromUnit.Gauge Then psia += PAmbient
        If toUnit IsNot Nothing AndAlso toUnit.Gauge Then psia -= PAmbient
        Return psia / If(toUnit Is Nothing, 1.0, toUnit.Factor)
    End Function

    ''' <summary>
    ''' A gauge pressure in its absolute units (psig to psia, barG to bar, ...), at the standard
    ''' atmosphere. Absolute units come back unchanged.
    ''' </summary>
    Public Sub CnvToAbsPress(ByVal PressIn As Double, ByVal Units As String, ByRef PressOut As Double, ByRef AbsUnits As String)
        ' Absolute or unknown units come back as given, and the text AbsUnits then equals Units.
        Dim u As CUnit = FindUnit(CUnitFamilies.Pressure, Units)
        If u Is Nothing OrElse Not u.Gauge Then
            PressOut = PressIn
            AbsUnits = Units
        Else
            ' The result uses the standard atmosphere whatever the model's ambient pressure. For
            ' example, 1 barG gives (14.5038 + 14.696) / 14.5038 ≈ 2.013 bar.
            AbsUnits = u.AbsoluteName
            PressOut = ConvertPressure(PressIn, Units, AbsUnits, -1)
        End If
    End Sub

    ' Temperature -------------------------------------------------------------------------------

    ''' <summary>Converts a temperature; "" is deg. R.</summary>
    Public Function ConvertTemperature(ByVal Value As Double, ByVal FromUnits As String, Optional ByVal ToUnits As String = "") As Double
        ' Unknown or blank units count as deg. R on either side.
        Dim fromUnit As CUnit = FindUnit(CUnitFamilies.Temperature, FromUnits)
        Dim toUnit As CUnit = FindUnit(CUnitFamilies.Temperature, ToUnits)
        ' The value goes through Rankine. For example, 20 deg. C gives 20 * 1.8 + 491.67 = 527.67
        ' deg. R, which leaves as (527.67 - 459.67) / 1 = 68 deg. F.
        Dim rankine As Double = If(fromUnit Is Nothing, Value, Value * fromUnit.Factor + fromUnit.Offset)
        Return If(toUnit Is Nothing, rankine, (rankine - toUnit.Offset) / toUnit.Factor)
    End Function

    ' Valve flow coefficients: Kv (m3/hr at 1 bar) = 0.865 Cv (gal/min at 1 psi).

    Public Function Cv_To_Kv(ByVal Cv As Double) As Double
        ' For example, Cv 10 gives Kv ≈ 8.65; Kv_To_Cv divides by the same number, so the two
        ' functions undo each other.
        Return Cv * 0.864974
    End Function

    Public Function Kv_To_Cv(ByVal Kv As Double) As Double
        Return Kv / 0.864974
    End Function

    ' Factors from the solver's unit into Units (Convert_From_X) and from Units into the solver's
    ' unit (Convert_To_X).

    Public Function Convert_From_Feet(ByVal Units As String) As Double
        ' Multiplying a length in feet by this factor gives the length in Units. For example,
        ' "inches" gives 12, and an unknown unit gives 1.
        Return GetConversionFactor(CUnitFamilies.Length, "feet", Units)
    End Function

    Public Function Convert_To_Feet(ByVal Units As String) As Double
        ' This is the reciprocal of Convert_From_Feet. For example, "inches" gives 1 / 12.
        Return GetConversionFactor(CUnitFamilies.Length, Units, "feet")
    End Function

    Public Function Convert_From_Feet_Squared(ByVal Units As String) As Double
        ' An empty unit text is the family's base unit, so each From function divides the base
        ' factor of 1 by the factor of Units. Each To function is the reciprocal.
        Return GetConversionFactor(CUnitFamilies.Area, "", Units)
    End Function

    Public Function Convert_To_Feet_Squared(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Area, Units, "")
    End Function

    Public Function Convert_From_Feet_Cubed(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Volume, "", Units)
    End Function

    Public Function Convert_From_FPS(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Velocity, "", Units)
    End Function

    Public Function Convert_To_FPS(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Velocity, Units, "")
    End Function

    Public Function Convert_From_CFS(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.VolumeFlow, "", Units)
    End Function

    Public Function Convert_To_CFS(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.VolumeFlow, Units, "")
    End Function

    Public Function Convert_From_lbm_s(ByVal Units As String) As Double
        ' For example, "scfm" gives 60 / 0.0763 ≈ 786 scfm per lbm/sec, and "kg/sec" gives 0.45359
        ' kg/sec per lbm/sec.
        Return GetConversionFactor(CUnitFamilies.MassFlow, "", Units)
    End Function

    Public Function Convert_To_lbm_s(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.MassFlow, Units, "")
    End Function

    Public Function Convert_From_psid(ByVal Units As String) As Double
        ' This uses the Pressure Difference family, so no ambient pressure is involved. For
        ' example, "kPa" gives about 6.895 kPa per psid.
        Return GetConversionFactor(CUnitFamilies.PressureDifference, "", Units)
    End Function

    Public Function Convert_To_psid(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.PressureDifference, Units, "")
    End Function

    Public Function Convert_From_lbm_ft3(ByVal Units As String) As Double
        ' For example, "kg/m3" gives about 16.02 kg/m3 per lbm/ft3.
        Return GetConversionFactor(CUnitFamilies.Density, "", Units)
    End Function

    Public Function Convert_To_lbm_ft3(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Density, Units, "")
    End Function

    Public Function Convert_From_lbm_p_sec_ft(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Viscosity, "", Units)
    End Function

    Public Function Convert_To_lbm_p_sec_ft(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Viscosity, Units, "")
    End Function

    Public Function Convert_From_DeltaRankine(ByVal Units As String) As Double
        ' The factor has no offset, so it suits only differences. For example, "deg. C" gives 1 /
        ' 1.8 ≈ 0.556.
        Return GetConversionFactor(CUnitFamilies.TemperatureDifference, "", Units)
    End Function

    Public Function Convert_From_ft3_lbm(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.SpecificVolume, "", Units)
    End Function

    Public Function Convert_From_Btu_p_hr_ft_R(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.ThermalConductivity, "", Units)
    End Function

    Public Function Convert_To_Btu_p_hr_ft_R(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.ThermalConductivity, Units, "")
    End Function

    Public Function Convert_From_Btu_p_hr_ft2_R(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.HeatTransferCoefficient, "", Units)
    End Function

    Public Function Convert_From_seconds(ByVal Units As String) As Double
        ' For example, "hours" gives 1 / 3600.
        Return GetConversionFactor(CUnitFamilies.Time, "", Units)
    End Function

    Public Function Convert_From_Btu_p_lbm_R(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.SpecificHeat, "", Units)
    End Function

    Public Function Convert_To_Btu_p_lbm_R(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.SpecificHeat, Units, "")
    End Function

    Public Function Convert_From_lbm(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Mass, "", Units)
    End Function

    Public Function Convert_From_psiaPerFt(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.PressureGradient, "", Units)
    End Function

    Public Function Convert_From_USDollars(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Cost, "", Units)
    End Function

    Public Function Convert_From_Btu_p_lbm(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Enthalpy, "", Units)
    End Function

    Public Function Convert_To_Btu_p_lbm(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Enthalpy, Units, "")
    End Function

    Public Function Convert_From_decimal(ByVal Units As String) As Double
        ' For example, "Percent" gives 100, so 0.25 becomes 25.
        Return GetConversionFactor(CUnitFamilies.Fraction, "", Units)
    End Function

    Public Function Convert_From_kW_hr(ByVal Units As String) As Double
        ' For example, "kJ" gives 3600 kJ per kW-hr, and "MW-hr" gives 0.001.
        Return GetConversionFactor(CUnitFamilies.Energy, "", Units)
    End Function

    Public Function Convert_To_kW_hr(ByVal Units As String) As Double
        Return GetConversionFactor(CUnitFamilies.Energy, Units, "")
    End Function

    Public Function Convert_From_Btu_p_s_ft2(ByVal Units As String) As Double
        ' The metric units here are W/m2 and kW/m2, as AddHeatRateUnits builds them for this
        ' family.
        Return GetConversionFactor(CUnitFamilies.HeatFlux, "", Units)
    End Function

    Public Function Convert_From_Btu_p_s(ByVal Units As String) As Double
        ' The metric units here are W and kW with no area suffix, plus MW and hp.
        Return GetConversionFactor(CUnitFamilies.HeatRate, "", Units)
    End Function

    Public Function Convert_To_Btu_p_s(ByVal Units As String) As Double
        ' This is the reciprocal of Convert_From_Btu_p_s. For example, "Btu/hr" gives 1 / 3600
        ' Btu/s per Btu/hr.
        Return GetConversionFactor(CUnitFamilies.HeatRate, Units, "")
    End Function

End Module
