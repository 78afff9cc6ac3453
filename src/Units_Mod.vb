''' <summary>
''' Unit conversions. Solver units are U.S. customary absolute units: feet, ft2, lbm, lbm/sec,
''' seconds, psia, deg. R, Btu, Btu/lbm-R, lbm/ft3, feet/sec, ft3/sec. An empty unit string means
''' solver units. Unit names are matched without regard to case; a unit that is not known in the
''' family asked for raises an ArgumentException. Families carry the program's family numbers
''' (0 length, 3 velocity, 6 pressure ...; see BuildFamilies).
''' </summary>
Module Units_Mod

    ''' <summary>Unit families addressed by name: actual volumetric flow, mass flow and time.</summary>
    Friend Enum Units
        volActUnit = 4
        massUnit = 5
        whTimeUnit = 24
    End Enum

    ''' <summary>Unit families addressed by kind.</summary>
    Friend Enum UnitTypeEnum
        Pressure = 6
    End Enum

    ''' <summary>Unit family of a pipe dimension.</summary>
    Friend Enum DimType
        Diam = 10
    End Enum

    ''' <summary>Unit family of a component geometry or friction value.</summary>
    Friend Enum ComponentGeometryUnits
        cguPRESSURE = 6
        cguINCHES = 10
    End Enum

    Friend Enum UnitKind
        Plain
        ''' <summary>A gauge pressure: add the ambient pressure for the absolute value.</summary>
        Gauge
        ''' <summary>Standard volumetric flow: times the standard (STP) density gives mass flow.</summary>
        StdFlow
        ''' <summary>Normal volumetric flow: times the normal density gives mass flow.</summary>
        NormalFlow
    End Enum

    Friend Class UnitDef
        Friend Name As String
        ''' <summary>Multiplier from this unit to the family's base unit (for temperatures, of a difference).</summary>
        Friend Factor As Double
        Friend Kind As UnitKind
    End Class

    ''' <summary>One unit family: its number, its solver (base) unit and its units by upper-case name.</summary>
    Friend Class UnitFamilyInfo
        Friend Number As Integer
        Friend BaseUnit As String
        Friend ReadOnly UnitDefs As New Dictionary(Of String, UnitDef)(StringComparer.OrdinalIgnoreCase)
    End Class

    Private Const FeetPerMeter As Double = 3.280839895
    Private Const BtuPerSecPerWatt As Double = 0.0009478171
    Private Const FtLbfPerBtu As Double = 778.169262
    Private Const FtCubedPerGallon As Double = 0.1336805556
    Private Const FtCubedPerM3 As Double = 35.31466672
    Private Const LbmPerKg As Double = 2.20462262
    Private Const PsiPerKPa As Double = 0.145037738
    Private Const CvPerKv As Double = 1.156099

    Private ReadOnly mFamilies As SortedDictionary(Of Integer, UnitFamilyInfo) = BuildFamilies()

    Private Function BuildFamilies() As SortedDictionary(Of Integer, UnitFamilyInfo)
        Dim T As New SortedDictionary(Of Integer, UnitFamilyInfo)
        Dim Length() As Object = {"feet|ft", 1.0, "inches|in", 1 / 12.0, "yards", 3.0, "miles", 5280.0, "meters|m", FeetPerMeter,
                                  "centimeters|cm", FeetPerMeter / 100, "millimeters|mm", FeetPerMeter / 1000, "kilometers|km", FeetPerMeter * 1000,
                                  "microns", FeetPerMeter / 1000000.0}
        Dim Pressure() As Object = {"psia|lbf/in2", 1.0, "psid", 1.0, "lbf/ft2", 1 / 144.0, "atm", 14.6959488, "bar", 100 * PsiPerKPa,
                                    "kPa", PsiPerKPa, "MPa", 1000 * PsiPerKPa, "Pa", PsiPerKPa / 1000, "kg/cm2", 14.2233433,
                                    "mm Hg", 0.0193367747, "inches Hg", 0.491154077}
        Dim PressureGauge() As Object = {"psig", 1.0, "barG|bar(g)", 100 * PsiPerKPa, "kPa(g)|kPag", PsiPerKPa, "MPa(g)|MPag", 1000 * PsiPerKPa,
                                         "kg/cm2(g)", 14.2233433}
        Dim Temperature() As Object = {"deg. R|R", 1.0, "deg. F|F", 1.0, "deg. C|C", 1.8, "K", 1.8}

        Add(T, 0, "feet", UnitKind.Plain, Length)
        Add(T, 1, "ft2", UnitKind.Plain, {"ft2|feet2", 1.0, "in2|inches2", 1 / 144.0, "m2|meters2", FeetPerMeter ^ 2,
                                          "cm2", (FeetPerMeter / 100) ^ 2, "mm2", (FeetPerMeter / 1000) ^ 2})
        Add(T, 3, "feet/sec", UnitKind.Plain, {"feet/sec|ft/sec|ft/s", 1.0, "feet/min|ft/min", 1 / 60.0, "feet/hr|ft/hr", 1 / 3600.0,
                                               "inches/sec", 1 / 12.0, "meters/sec|m/sec|m/s", FeetPerMeter, "meters/min|m/min", FeetPerMeter / 60,
                                               "km/hr", FeetPerMeter * 1000 / 3600, "miles/hr|mph", 5280 / 3600.0})
        Add(T, 4, "ft3/sec", UnitKind.Plain, {"ft3/sec|ft3/s|cfs", 1.0, "ft3/min|cfm", 1 / 60.0, "ft3/hr", 1 / 3600.0, "ft3/day", 1 / 86400.0,
                                              "gal/sec", FtCubedPerGallon, "gal/min|gpm", FtCubedPerGallon / 60, "gal/hr", FtCubedPerGallon / 3600,
                                              "gal/day", FtCubedPerGallon / 86400, "m3/sec|m3/s", FtCubedPerM3, "m3/min", FtCubedPerM3 / 60,
                                              "m3/hr|m3/h", FtCubedPerM3 / 3600, "m3/day", FtCubedPerM3 / 86400, "liter/sec|L/sec", FtCubedPerM3 / 1000,
                                              "liter/min|L/min", FtCubedPerM3 / 60000, "liter/hr|L/hr", FtCubedPerM3 / 3600000,
                                              "barrels/day", 42 * FtCubedPerGallon / 86400})
        Add(T, 5, "lbm/sec", UnitKind.Plain, {"lbm/sec|lbm/s", 1.0, "lbm/min", 1 / 60.0, "lbm/hr", 1 / 3600.0, "lbm/day", 1 / 86400.0,
                                              "kg/sec|kg/s", LbmPerKg, "kg/min", LbmPerKg / 60, "kg/hr|kg/h", LbmPerKg / 3600, "kg/day", LbmPerKg / 86400,
                                              "tonne/hr", LbmPerKg * 1000 / 3600})
        ' Standard and normal volumetric flows: the factor gives ft3/sec at those conditions.
        Add(T, 5, "lbm/sec", UnitKind.StdFlow, {"scfs", 1.0, "scfm", 1 / 60.0, "scfh", 1 / 3600.0, "scfd", 1 / 86400.0, "MMSCFD", 1000000.0 / 86400})
        Add(T, 5, "lbm/sec", UnitKind.NormalFlow, {"Nm3/sec", FtCubedPerM3, "Nm3/min", FtCubedPerM3 / 60, "Nm3/hr", FtCubedPerM3 / 3600,
                                                   "Nm3/day", FtCubedPerM3 / 86400})
        For Each Family As Integer In {6, 11, 12}
            Add(T, Family, "psia", UnitKind.Plain, Pressure)
            Add(T, Family, "psia", UnitKind.Gauge, PressureGauge)
        Next
        Add(T, 7, "deg. R", UnitKind.Plain, Temperature)
        Add(T, 8, "lbm/ft3", UnitKind.Plain, {"lbm/ft3", 1.0, "lbm/in3", 1728.0, "lbm/gal", 1 / FtCubedPerGallon, "slug/ft3", 32.1740486,
                                              "kg/m3", LbmPerKg / FtCubedPerM3, "g/cm3|kg/liter|kg/L", 1000 * LbmPerKg / FtCubedPerM3})
        Add(T, 10, "feet", UnitKind.Plain, Length)
        Add(T, 14, "Btu/s-ft2", UnitKind.Plain, {"Btu/s-ft2|Btu/sec-ft2", 1.0, "Btu/min-ft2", 1 / 60.0, "Btu/hr-ft2", 1 / 3600.0,
                                                 "W/m2", BtuPerSecPerWatt / FeetPerMeter ^ 2, "kW/m2", 1000 * BtuPerSecPerWatt / FeetPerMeter ^ 2,
                                                 "W/ft2", BtuPerSecPerWatt})
        Add(T, 15, "Btu/hr-ft-R", UnitKind.Plain, {"Btu/hr-ft-R|Btu/hr-ft-F", 1.0, "Btu-in/hr-ft2-R|Btu-in/hr-ft2-F", 1 / 12.0,
                                                   "Btu/s-ft-R|Btu/sec-ft-R", 3600.0, "W/m-K|W/m-C", BtuPerSecPerWatt * 3600 / (FeetPerMeter * 1.8),
                                                   "kW/m-K", 1000 * BtuPerSecPerWatt * 3600 / (FeetPerMeter * 1.8)})
        Add(T, 17, "Btu/hr-ft2-R", UnitKind.Plain, {"Btu/hr-ft2-R|Btu/hr-ft2-F", 1.0, "Btu/s-ft2-R|Btu/sec-ft2-R", 3600.0,
                                                    "W/m2-K|W/m2-C", BtuPerSecPerWatt * 3600 / (FeetPerMeter ^ 2 * 1.8),
                                                    "kW/m2-K", 1000 * BtuPerSecPerWatt * 3600 / (FeetPerMeter ^ 2 * 1.8)})
        Add(T, 18, "s2/ft5", UnitKind.Plain, {"s2/ft5", 1.0, "s2/m5", 1 / FeetPerMeter ^ 5})
        Add(T, 19, "lbm/ft-sec", UnitKind.Plain, {"lbm/ft-sec|lbm/ft-s", 1.0, "lbm/ft-hr", 1 / 3600.0, "lbf-s/ft2", 32.1740486,
                                                  "centipoise|cP", LbmPerKg / FeetPerMeter / 1000, "poise", LbmPerKg / FeetPerMeter / 10,
                                                  "Pa-s|kg/m-sec", LbmPerKg / FeetPerMeter})
        Add(T, 22, "Fraction", UnitKind.Plain, {"Fraction|Decimal", 1.0, "Percent", 0.01})
        Add(T, 24, "seconds", UnitKind.Plain, {"seconds|sec|s", 1.0, "milliseconds|ms", 0.001, "minutes|min", 60.0, "hours|hr", 3600.0, "days", 86400.0})
        Add(T, 25, "Btu/s", UnitKind.Plain, {"Btu/s|Btu/sec", 1.0, "Btu/min", 1 / 60.0, "Btu/hr", 1 / 3600.0, "ft-lbf/s|ft-lbf/sec", 1 / FtLbfPerBtu,
                                             "W", BtuPerSecPerWatt, "kW", 1000 * BtuPerSecPerWatt, "MW", 1000000.0 * BtuPerSecPerWatt,
                                             "hp", 745.69987 * BtuPerSecPerWatt})
        Add(T, 26, "deg. R", UnitKind.Plain, Temperature)
        Add(T, 43, "Btu/s-ft", UnitKind.Plain, {"Btu/s-ft|Btu/sec-ft", 1.0, "Btu/hr-ft", 1 / 3600.0, "W/m", BtuPerSecPerWatt / FeetPerMeter,
                                                "kW/m", 1000 * BtuPerSecPerWatt / FeetPerMeter, "W/ft", BtuPerSecPerWatt})
        ' Specific heat and gas constant; no family number of the program's is known for it.
        ' Enthalpy; no family number of the program's is known for it either.
        Add(T, 102, "Btu/lbm", UnitKind.Plain, {"Btu/lbm", 1.0, "kJ/kg", 1 / 2.326, "J/kg", 0.001 / 2.326, "ft-lbf/lbm", 1 / FtLbfPerBtu})
        Add(T, 101, "Btu/lbm-R", UnitKind.Plain, {"Btu/lbm-R|Btu/lbm-F", 1.0, "ft-lbf/lbm-R", 1 / FtLbfPerBtu,
                                                  "kJ/kg-K|kJ/kg-C", 1 / (LbmPerKg * 1.055055853 * 1.8), "J/kg-K", 0.001 / (LbmPerKg * 1.055055853 * 1.8),
                                                  "cal/g-C", 1.0})
        Return T
    End Function

    ''' <summary>Adds units to family Number; Defs holds pairs of "name|alias|..." and factor.</summary>
    Private Sub Add(ByVal Table As SortedDictionary(Of Integer, UnitFamilyInfo), ByVal Number As Integer, ByVal BaseUnit As String, ByVal Kind As UnitKind, ByVal Defs() As Object)
        Dim Family As UnitFamilyInfo = Nothing
        If Not Table.TryGetValue(Number, Family) Then
            Family = New UnitFamilyInfo With {.Number = Number, .BaseUnit = BaseUnit}
            Table.Add(Number, Family)
        End If
        For I As Integer = 0 To Defs.Length - 2 Step 2
            Dim Names() As String = CStr(Defs(I)).Split("|"c)
            Dim Def As New UnitDef With {.Name = Names(0), .Factor = CDbl(Defs(I + 1)), .Kind = Kind}
            For Each Name As String In Names
                Family.UnitDefs(Name) = Def
            Next
        Next
    End Sub

    ''' <summary>The unit family with the program's family number (BaseUnit is its solver unit).</summary>
    Friend ReadOnly Property UnitFamily(ByVal Family As Integer) As UnitFamilyInfo
        Get
            Dim Info As UnitFamilyInfo = Nothing
            If Not mFamilies.TryGetValue(Family, Info) Then Throw New ArgumentException("Unknown unit family: " & Family.ToString)
            Return Info
        End Get
    End Property

    Private Function FindUnit(ByVal Family As Integer, ByVal UnitsText As String) As UnitDef
        Dim Info As UnitFamilyInfo = UnitFamily(Family)
        Dim Key As String = If(String.IsNullOrWhiteSpace(UnitsText), Info.BaseUnit, UnitsText.Trim)
        Dim Def As UnitDef = Nothing
        If Not Info.UnitDefs.TryGetValue(Key, Def) Then Throw New ArgumentException("Unknown units for unit family " & Family.ToString & ": " & UnitsText)
        Return Def
    End Function

    ''' <summary>Multiplier from UnitsText to the family's solver unit; standard and normal flows need their density.</summary>
    Private Function ToBase(ByVal Family As Integer, ByVal UnitsText As String, Optional ByVal STPDensity As Double = -1, Optional ByVal NormalDensity As Double = -1) As Double
        Dim Def As UnitDef = FindUnit(Family, UnitsText)
        Select Case Def.Kind
            Case UnitKind.StdFlow
                If STPDensity <= 0 Then Throw New ArgumentException(Def.Name & " needs the fluid's standard density to convert to mass flow")
                Return Def.Factor * STPDensity
            Case UnitKind.NormalFlow
                If NormalDensity <= 0 Then Throw New ArgumentException(Def.Name & " needs the fluid's normal density to convert to mass flow")
                Return Def.Factor * NormalDensity
        End Select
        Return Def.Factor
    End Function

    ''' <summary>The lowest family number that knows the unit.</summary>
    Private Function FamilyOf(ByVal UnitsText As String) As Integer
        For Each Info As UnitFamilyInfo In mFamilies.Values
            If Info.UnitDefs.ContainsKey(UnitsText.Trim) Then Return Info.Number
        Next
        Throw New ArgumentException("Unknown units: " & UnitsText)
    End Function

#Region "Families"

    ''' <summary>Multiplier taking a value in FromUnits to ToUnits within a family (a difference, for temperature and pressure).</summary>
    Friend Function GetConversionFactor(ByVal Family As Integer, ByVal FromUnits As String, ByVal ToUnits As String) As Double
        Return ToBase(Family, FromUnits) / ToBase(Family, ToUnits)
    End Function

    ''' <summary>The solver unit of a family.</summary>
    Friend Function SolverUnits(ByVal Family As Integer) As String
        Return UnitFamily(Family).BaseUnit
    End Function

    Friend Function IsUnitsInFamily(ByVal Family As Integer, ByVal UnitsText As String) As Boolean
        If String.IsNullOrWhiteSpace(UnitsText) Then Return False
        Return UnitFamily(Family).UnitDefs.ContainsKey(UnitsText.Trim)
    End Function

    ''' <summary>The unit as shown: the family's own spelling of a known unit, else the text as given.</summary>
    Friend Function GetCustomDisplayUnit(ByVal Family As Integer, ByVal UnitsText As String) As String
        Dim Def As UnitDef = Nothing
        If UnitsText IsNot Nothing AndAlso UnitFamily(Family).UnitDefs.TryGetValue(UnitsText.Trim, Def) Then Return Def.Name
        Return UnitsText
    End Function

    ''' <summary>
    ''' Converts Value from FromUnits ("" or "None": solver units) to ToUnits ("" or "None": no
    ''' conversion). UnitType is the family; -1 takes the lowest family that knows ToUnits. The
    ''' object type does not change a conversion.
    ''' </summary>
    Friend Function ConvertValue(ByVal ObjType As Integer, ByVal Value As Double, ByVal ToUnits As String, ByVal FromUnits As String, ByVal UnitType As Integer) As Double
        If Not CommonStrings.UnitsExist(ToUnits) Then Return Value
        Dim Family As Integer = If(UnitType >= 0, UnitType, FamilyOf(ToUnits))
        If Not CommonStrings.UnitsExist(FromUnits) Then FromUnits = SolverUnits(Family)
        Select Case Family
            Case 7
                Return ConvertTemperature(Value, FromUnits, ToUnits)
            Case 6, 11, 12
                Return ConvertPressure(Value, FromUnits, ToUnits, -1)
        End Select
        Return Value * GetConversionFactor(Family, FromUnits, ToUnits)
    End Function

    ''' <summary>Value in Units converted to the solver units of its family; gauge pressures use AmbientPSIA (-1: the model's ambient).</summary>
    Friend Function ConvertToSolverUnits(ByVal Value As Double, ByVal UnitsText As String, ByVal AmbientPSIA As Double) As Double
        If Not CommonStrings.UnitsExist(UnitsText) Then Return Value
        Dim Family As Integer = FamilyOf(UnitsText)
        Select Case Family
            Case 6, 11, 12
                Return ConvertPressure(Value, UnitsText, "psia", AmbientPSIA)
            Case 7
                Return ConvertTemperature(Value, UnitsText, "")
        End Select
        Return Value * GetConversionFactor(Family, UnitsText, SolverUnits(Family))
    End Function

#End Region

#Region "Pressure and temperature"

    ''' <summary>
    ''' Converts a pressure between absolute, gauge and difference units. Gauge values are relative
    ''' to PAmbient (psia); a negative PAmbient means the model's ambient pressure. Difference units
    ''' (psid) carry no ambient offset.
    ''' </summary>
    Friend Function ConvertPressure(ByVal Value As Double, ByVal FromUnits As String, ByVal ToUnits As String, Optional ByVal PAmbient As Double = -1) As Double
        Dim FromDef As UnitDef = FindUnit(6, FromUnits)
        Dim ToDef As UnitDef = FindUnit(6, ToUnits)
        Dim Psia As Double = Value * FromDef.Factor
        If FromDef.Kind = UnitKind.Gauge OrElse ToDef.Kind = UnitKind.Gauge Then
            If PAmbient < 0 Then PAmbient = ComponentData.SystemData.PAmbientPSIA
            If FromDef.Kind = UnitKind.Gauge Then Psia += PAmbient
            If ToDef.Kind = UnitKind.Gauge Then Psia -= PAmbient
        End If
        Return Psia / ToDef.Factor
    End Function

    ''' <summary>True for a pressure unit that is not a gauge unit.</summary>
    Friend Function IsPressAbsolute(ByVal UnitsText As String) As Boolean
        If Not IsUnitsInFamily(6, UnitsText) Then Return False
        Return FindUnit(6, UnitsText).Kind <> UnitKind.Gauge
    End Function

    ''' <summary>Converts a temperature between deg. R, deg. F, deg. C and K ("" is deg. R).</summary>
    Friend Function ConvertTemperature(ByVal Value As Double, ByVal FromUnits As String, ByVal ToUnits As String) As Double
        Return FromRankine(ToRankine(Value, FromUnits), ToUnits)
    End Function

    Private Function ToRankine(ByVal Value As Double, ByVal Units As String) As Double
        Select Case CommonStrings.ToUpperAFT(Units).Trim
            Case "", "DEG. R", "R" : Return Value
            Case "DEG. F", "F" : Return Value + 459.67
            Case "DEG. C", "C" : Return (Value + 273.15) * 1.8
            Case "K" : Return Value * 1.8
        End Select
        Throw New ArgumentException("Unknown temperature units: " & Units)
    End Function

    Private Function FromRankine(ByVal Value As Double, ByVal Units As String) As Double
        Select Case CommonStrings.ToUpperAFT(Units).Trim
            Case "", "DEG. R", "R" : Return Value
            Case "DEG. F", "F" : Return Value - 459.67
            Case "DEG. C", "C" : Return Value / 1.8 - 273.15
            Case "K" : Return Value / 1.8
        End Select
        Throw New ArgumentException("Unknown temperature units: " & Units)
    End Function

    Friend Function Convert_To_DeltaRankine(ByVal UnitsText As String) As Double
        Return ToBase(26, UnitsText)
    End Function

    Friend Function Convert_From_DeltaRankine(ByVal UnitsText As String) As Double
        Return 1 / ToBase(26, UnitsText)
    End Function

    ''' <summary>Factor for a pressure difference (any pressure unit, no ambient offset) to psi.</summary>
    Friend Function Convert_To_psid(ByVal UnitsText As String) As Double
        Return ToBase(6, UnitsText)
    End Function

    Friend Function Convert_From_psid(ByVal UnitsText As String) As Double
        Return 1 / ToBase(6, UnitsText)
    End Function

#End Region

#Region "Factors to and from solver units"

    ' Convert_To_X(units) multiplies a value in units to give solver units X;
    ' Convert_From_X(units) is its inverse.

    Friend Function Convert_To_Feet(ByVal UnitsText As String) As Double
        Return ToBase(0, UnitsText)
    End Function

    Friend Function Convert_From_Feet(ByVal UnitsText As String) As Double
        Return 1 / ToBase(0, UnitsText)
    End Function

    Friend Function Convert_To_Feet_Squared(ByVal UnitsText As String) As Double
        Return ToBase(1, UnitsText)
    End Function

    Friend Function Convert_to_FPS(ByVal UnitsText As String) As Double
        Return ToBase(3, UnitsText)
    End Function

    Friend Function Convert_From_FPS(ByVal UnitsText As String) As Double
        Return 1 / ToBase(3, UnitsText)
    End Function

    Friend Function Convert_To_CFS(ByVal UnitsText As String) As Double
        Return ToBase(4, UnitsText)
    End Function

    Friend Function Convert_From_CFS(ByVal UnitsText As String) As Double
        Return 1 / ToBase(4, UnitsText)
    End Function

    ''' <summary>Factor to lbm/sec; standard (scfm ...) and normal (Nm3/hr ...) flows use the densities given, in lbm/ft3.</summary>
    Friend Function Convert_To_lbm_s(ByVal UnitsText As String, Optional ByVal STPDensity As Double = -1, Optional ByVal NormalDensity As Double = -1) As Double
        Return ToBase(5, UnitsText, STPDensity, NormalDensity)
    End Function

    ''' <summary>Factor from lbm/sec; as Convert_To_lbm_s. The object type does not change it.</summary>
    Friend Function Convert_from_lbm_s(ByVal UnitsText As String, Optional ByVal ObjType As Integer = -1, Optional ByVal STPDensity As Double = -1, Optional ByVal NormalDensity As Double = -1) As Double
        Return 1 / ToBase(5, UnitsText, STPDensity, NormalDensity)
    End Function

    ''' <summary>True for a standard or normal volumetric flow unit (scfm, Nm3/hr ...).</summary>
    Friend Function IsStdNormFlow(ByVal UnitsText As String) As Boolean
        If Not IsUnitsInFamily(5, UnitsText) Then Return False
        Return FindUnit(5, UnitsText).Kind <> UnitKind.Plain
    End Function

    Friend Function Convert_To_lbm_ft3(ByVal UnitsText As String) As Double
        Return ToBase(8, UnitsText)
    End Function

    Friend Function Convert_From_lbm_ft3(ByVal UnitsText As String) As Double
        Return 1 / ToBase(8, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_lbm(ByVal UnitsText As String) As Double
        Return ToBase(102, UnitsText)
    End Function

    Friend Function Convert_From_Btu_p_lbm(ByVal UnitsText As String) As Double
        Return 1 / ToBase(102, UnitsText)
    End Function

    Friend Function Convert_To_seconds(ByVal UnitsText As String) As Double
        Return ToBase(24, UnitsText)
    End Function

    Friend Function Convert_From_seconds(ByVal UnitsText As String) As Double
        Return 1 / ToBase(24, UnitsText)
    End Function

    ''' <summary>Factor to a decimal fraction (Percent gives 0.01).</summary>
    Friend Function Convert_To_Decimal(ByVal UnitsText As String) As Double
        Return ToBase(22, UnitsText)
    End Function

    Friend Function Convert_From_decimal(ByVal UnitsText As String) As Double
        Return 1 / ToBase(22, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_s(ByVal UnitsText As String) As Double
        Return ToBase(25, UnitsText)
    End Function

    Friend Function Convert_From_Btu_p_s(ByVal UnitsText As String) As Double
        Return 1 / ToBase(25, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_s_ft(ByVal UnitsText As String) As Double
        Return ToBase(43, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_s_ft2(ByVal UnitsText As String) As Double
        Return ToBase(14, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_hr_ft_R(ByVal UnitsText As String) As Double
        Return ToBase(15, UnitsText)
    End Function

    Friend Function Convert_From_Btu_p_hr_ft_R(ByVal UnitsText As String) As Double
        Return 1 / ToBase(15, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_hr_ft2_R(ByVal UnitsText As String) As Double
        Return ToBase(17, UnitsText)
    End Function

    Friend Function Convert_From_Btu_p_hr_ft2_R(ByVal UnitsText As String) As Double
        Return 1 / ToBase(17, UnitsText)
    End Function

    Friend Function Convert_To_Btu_p_lbm_R(ByVal UnitsText As String) As Double
        Return ToBase(101, UnitsText)
    End Function

    Friend Function Convert_From_Btu_p_lbm_R(ByVal UnitsText As String) As Double
        Return 1 / ToBase(101, UnitsText)
    End Function

    Friend Function Convert_To_s2_ft5(ByVal UnitsText As String) As Double
        Return ToBase(18, UnitsText)
    End Function

    Friend Function Convert_From_s2_ft5(ByVal UnitsText As String) As Double
        Return 1 / ToBase(18, UnitsText)
    End Function

    ''' <summary>Valve flow coefficient Cv (US gpm at 1 psi) to Kv (m3/hr at 1 bar).</summary>
    Friend Function Cv_To_Kv(ByVal Cv As Double) As Double
        Return Cv / CvPerKv
    End Function

    Friend Function Kv_To_Cv(ByVal Kv As Double) As Double
        Return Kv * CvPerKv
    End Function

#End Region


    ''' <summary>Fills Combo with the names of the units of unit family Family (aliases left out).</summary>
    Friend Sub LoadUnitsInCombo(ByVal Combo As ComboBox, ByVal Family As Integer)
        Combo.BeginUpdate()
        Combo.Items.Clear()
        For Each Def As UnitDef In UnitFamily(Family).UnitDefs.Values.Distinct()
            Combo.Items.Add(Def.Name)
        Next
        Combo.EndUpdate()
    End Sub

    Friend Sub Load_Time_Units(ByVal Combo As ComboBox)
        LoadUnitsInCombo(Combo, 24)
    End Sub

    Friend Sub Load_Temperature_Units(ByVal Combo As ComboBox)
        LoadUnitsInCombo(Combo, 7)
    End Sub

#Region "Output units"

    ''' <summary>
    ''' A pressure in gauge units as the absolute pressure in the absolute unit of the same size
    ''' (psig to psia, barG to bar ...); a pressure in absolute units stays as it is.
    ''' </summary>
    Friend Sub CnvToAbsPress(ByVal Value As Double, ByVal UnitsText As String, ByRef AbsValue As Single, ByRef AbsUnits As String)
        Dim Def As UnitDef = FindUnit(6, UnitsText)
        AbsUnits = Def.Name
        If Def.Kind = UnitKind.Gauge Then
            AbsUnits = UnitFamily(6).UnitDefs.Values.First(Function(U) U.Kind = UnitKind.Plain AndAlso U.Factor = Def.Factor).Name
        End If
        AbsValue = CSng(ConvertPressure(Value, UnitsText, AbsUnits))
    End Sub

    ''' <summary>Factor and offset taking a temperature in deg. R to UnitsText: T = Factor * R + Offset.</summary>
    Friend Sub GetTemperatureConversionConstants(ByVal UnitsText As String, ByRef Factor As Single, ByRef Offset As Single)
        Offset = CSng(ConvertTemperature(0, "deg. R", UnitsText))
        Factor = CSng(ConvertTemperature(1, "deg. R", UnitsText) - Offset)
    End Sub

    Friend Function Convert_From_lbm(ByVal UnitsText As String) As Double
        Select Case CommonStrings.ToUpperAFT(UnitsText).Trim
            Case "", "LBM" : Return 1
            Case "KG" : Return 1 / LbmPerKg
            Case "G" : Return 1000 / LbmPerKg
            Case "TONNE" : Return 0.001 / LbmPerKg
        End Select
        Throw New ArgumentException("Unknown mass units: " & UnitsText)
    End Function

    Friend Function Convert_From_Feet_Cubed(ByVal UnitsText As String) As Double
        Select Case CommonStrings.ToUpperAFT(UnitsText).Trim
            Case "", "FT3", "FEET3" : Return 1
            Case "IN3" : Return 1728
            Case "GAL" : Return 1 / FtCubedPerGallon
            Case "M3" : Return 1 / FtCubedPerM3
            Case "LITERS", "L" : Return 1000 / FtCubedPerM3
        End Select
        Throw New ArgumentException("Unknown volume units: " & UnitsText)
    End Function

    ''' <summary>A slope (length per length): feet/feet and its like are 1, Percent 100.</summary>
    Friend Function Convert_From_FtPerFt(ByVal UnitsText As String) As Double
        Return 1 / ToBase(22, If(CommonStrings.ToUpperAFT(UnitsText).Trim = "PERCENT", UnitsText, "Fraction"))
    End Function

    Friend Function Convert_From_lbm_p_sec_ft(ByVal UnitsText As String) As Double
        Return 1 / ToBase(19, UnitsText)
    End Function

#End Region

End Module
