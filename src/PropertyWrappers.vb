' Stand-ins for the outside fluid-property libraries the program reaches through these wrappers:
' Chempak, the REFPROP / steam-table DLLs and CoolProp. They are native libraries that cannot be
' had here, so every property call refuses with a PropertyModelException. The program's own gas
' model (DataFluidModel.XStream, SOLVMOD2) is the one that computes properties.

Module PropertyLibraries
    Friend Function LibraryNotAvailable(ByVal Library As String) As PropertyModelException
        Return New PropertyModelException(Library & " property library is not available: use the program's own gas model (XStream)")
    End Function
End Module

Module Chempak
    Friend Function AFTGetChempakPropertyPT(ByVal PropertyIndex As Integer, ByVal P As Double, ByVal T As Double, ByVal Phase As Integer, ByRef ErrorCode As Integer,
                                            ByVal Mode As Integer, ByVal SolverUnits As Boolean, ByVal FluidIndex As Integer) As Double
        Throw LibraryNotAvailable("Chempak")
    End Function

    Friend Function RENVEVIAGetChempakPropertyPT(ByVal PropertyIndex As Integer, ByVal P As Double, ByVal T As Double, ByVal Phase As Integer, ByRef ErrorCode As Integer,
                                                 ByVal Mode As Integer, ByVal SolverUnits As Boolean, ByVal FluidIndex As Integer) As Double
        Throw LibraryNotAvailable("Chempak")
    End Function

    Friend Sub ChempakInitialize(ByVal FirstFluid As Integer, ByVal NumberOfFluids As Integer, ByVal Options As Object)
        Throw LibraryNotAvailable("Chempak")
    End Sub

    ''' <summary>Pure library (Chempak/REFPROP) fluids of the model: none with the program's own model.</summary>
    Friend Function GetNumberOfPureChempakRefpropFluids() As Integer
        If ComponentData.SystemData.DatabaseSource = DataFluidModel.XStream Then Return 0
        Throw LibraryNotAvailable("Chempak/REFPROP")
    End Function

    Friend Function GetPureFluidIR(ByVal FluidNumber As Integer) As Long
        Throw LibraryNotAvailable("Chempak/REFPROP")
    End Function
End Module

Friend NotInheritable Class ChempakPropertyAPIAdd
    ''' <summary>The known property of a Chempak lookup (values are Chempak property numbers).</summary>
    Friend Enum [Property]
        Temperature = 1
        Density = 2
        Enthalpy = 3
    End Enum
End Class

Friend NotInheritable Class FluidIRLib
    Friend Enum FluidSources
        CPTDAT = 1
        ThermoFluids = 3
    End Enum
End Class

Module SteamCalc
    Friend Enum stmcalcPropEnum
        stmcalcPressure
        stmcalcTemperature
        stmcalcDensity
        stmcalcEnthalpy
        stmcalcCp
        stmcalcGamma
        stmcalcThermalConductivity
        stmcalcViscosity
        stmcalcSonicVelocity
        stmcalcSaturatedVapor
    End Enum

    Friend Function SteamCalcProp(ByVal Known1 As stmcalcPropEnum, ByVal Known2 As stmcalcPropEnum, ByVal Wanted As stmcalcPropEnum, ByVal Value1 As Double, ByVal Value2 As Double,
                                  ByVal Phase As Integer, ByVal SolverUnits As Boolean, ByVal FluidIndex As Integer) As Double
        Throw LibraryNotAvailable("Steam/REFPROP")
    End Function
End Module

Module RefProp
    Friend Enum DynamicPropertyEnum
        BETA
        Cp
        Density
        Enthalpy
        Gamma
        SaturationTemperature
        SonicVelocity
        Temperature
        ThermalConductivity
        Viscosity
    End Enum

    Friend Function GetProperty_FromPD(ByVal Wanted As DynamicPropertyEnum, ByVal P As Double, ByVal D As Double, ByVal Composition() As Double, ByVal FluidIndex As Integer) As Double
        Throw LibraryNotAvailable("CoolProp/REFPROP")
    End Function

    Friend Function GetProperty_FromPT(ByVal Wanted As DynamicPropertyEnum, ByVal P As Double, ByVal T As Double, ByVal Composition() As Double, ByVal FluidIndex As Integer,
                                       ByVal Flag1 As Boolean, ByVal Flag2 As Boolean, ByVal Context As String) As Double
        Throw LibraryNotAvailable("CoolProp/REFPROP")
    End Function

    Friend Function GetT_FromPh(ByVal P As Double, ByVal h As Double, ByVal Composition() As Double, ByVal FluidIndex As Integer, ByVal Flag As Boolean, ByVal Context As String) As Double
        Throw LibraryNotAvailable("CoolProp/REFPROP")
    End Function

    Friend Function GetVaporPressure_FromT(ByVal T As Double, ByVal Composition() As Double) As Double
        Throw LibraryNotAvailable("CoolProp/REFPROP")
    End Function

    Friend Sub XMOLEdll(ByRef MassFractions As Double, ByRef MoleFractions As Double, ByRef MolWeight As Double)
        Throw LibraryNotAvailable("REFPROP")
    End Sub

    Friend Sub WMOLdll(ByRef MoleFractions As Double, ByRef MolWeight As Double)
        Throw LibraryNotAvailable("REFPROP")
    End Sub
End Module

Partial Module SolveMod
    ''' <summary>A property from pressure and another property through Chempak: refused (the library is not here).</summary>
    Friend Function ChempakPropertyFromP_Any(ByVal PropertyIndex As Integer, ByVal KnownProperty As ChempakPropertyAPIAdd.Property, ByVal P As Double, ByVal KnownValue As Double) As Double
        Throw LibraryNotAvailable("Chempak")
    End Function
End Module

Partial Module SolveMod
    ''' <summary>Fluids of the model the property library did not find: the system's, mixture components', and the heat-transfer (convection) fluids.</summary>
    Friend SystemFluidIRsNotFound As New List(Of Integer)
    Friend MixtureFluidIRsNotFound As New List(Of Integer)
    Friend ConvectionFluidsNotFound As New List(Of Integer)

    ''' <summary>Sets up the library's composition arrays of the model's fluids: refused (the library is not here).</summary>
    Friend Sub ConfigureProjectFluidCompositionArrays(ByVal FluidIndex As Integer)
        Throw LibraryNotAvailable("REFPROP")
    End Sub
End Module
