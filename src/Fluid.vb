''' <summary>
''' A fluid of the model (ComponentData.SystemData.ProjectFluid(i)): its usable temperature range
''' and the constants of the program's own gas model (DataFluidModel.XStream), in solver units.
''' </summary>
Friend Class Fluid
    Friend MaxTemp As Single
    Friend MinTemp As Single
    Friend TemperatureUnits As String = "deg. R"

    ''' <summary>FluidTypeEnum value: where the fluid's data come from.</summary>
    Friend FluidType As Integer
    ''' <summary>Solids carried by the fluid (a settling slurry when above 0).</summary>
    Friend NumSolidsAdded As Integer
    ''' <summary>Non-settling slurry data (viscosity model 6): the pipe diameter, feet, its resistance curve was measured in.</summary>
    Friend NSLScaleIDFeet As Single
    Friend NSLScaleData As New RawDataSet

    ''' <summary>lbm/lbmol</summary>
    Friend MolecularWeight As Double
    ''' <summary>deg. R</summary>
    Friend CriticalTemperature As Double
    ''' <summary>psia</summary>
    Friend CriticalPressure As Double
    Friend AcentricFactor As Double
    ''' <summary>Ideal-gas cp = c(0) + c(1) T + c(2) T^2 + ..., Btu/lbm-R with T in deg. R (one element: constant cp).</summary>
    Friend CpCoefficients() As Double = {}
    ''' <summary>Sutherland viscosity law: viscosity (lbm/ft-s) at SutherlandTemperature (deg. R) and the constant (deg. R).</summary>
    Friend SutherlandViscosity As Double
    Friend SutherlandTemperature As Double
    Friend SutherlandConstant As Double
    ''' <summary>Library mixtures: the components' fractions (REFPROP) and the number of Chempak components (0 a pure fluid).</summary>
    Friend RefPropComposition() As Double = {0}
    Friend CPNumFluidsInMixture As Integer
End Class
