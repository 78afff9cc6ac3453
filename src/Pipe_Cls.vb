Option Strict Off
Option Explicit On

Imports EGIS.ShapeFileLib

Partial Friend Class Pipe_Cls
    ''' <summary>
    ''' PipeIndex further down is a separate Integer field, and nothing in these declarations links
    ''' the two; both start at 0 until assigned.
    ''' </summary>
    Private mvarNumber As Integer 'unique index number for this pipe
    Private mvarHToP As Single
#Region "Variables"
    ''' <summary>
    ''' LiquidMassCurrent and LiquidMassWhenFull further down are Friend Doubles, so other code in
    ''' the assembly can set them directly, with no property and no check.
    ''' </summary>
    Friend LiquidMassCurrent As Double
    ''' <summary>
    ''' CalcAsLiquidFull and IsLiquidFull are separate private flags that both start False. Nothing
    ''' here keeps them equal, so code that sets one must decide about the other itself.
    ''' </summary>
    Private CalcAsLiquidFull As Boolean
    Private IsLiquidFull As Boolean
    ''' <summary>
    ''' PartialPipeStatus is a plain Integer, not an enumeration, so any value can be stored. The
    ''' valid codes are whatever the code that reads it tests for.
    ''' </summary>
    Friend PartialPipeStatus As Integer
    Friend PartialPipeEmptiedFlag As Boolean
    ''' <summary>
    ''' PartialPipeEmptiedTime is a Single while the pressures beside it are Double, so it has the
    ''' same seven-digit limit as the Single time arrays below.
    ''' </summary>
    Friend PartialPipeEmptiedTime As Single
    Friend PressureAtMovingBoundary As Double
    ''' <summary>
    ''' Each HPT maximum and minimum has a matching AtEnd Double. All four are independent Friend
    ''' fields that start at 0, so a minimum that was never set reads as 0, not as an empty value.
    ''' </summary>
    Friend HPTMaxStatPress As Double
    Friend HPTMaxStatPressAtEnd As Double
    Friend HPTMinStatPress As Double
    Friend HPTMinStatPressAtEnd As Double
    ''' <summary>
    ''' ConnectorPressure and ConnectorMassFlow are Friend Doubles with no units field beside them.
    ''' </summary>
    Friend ConnectorPressure As Double
    Friend ConnectorMassFlow As Double
    ''' <summary>
    ''' The per-section arrays start as Nothing until they are allocated. For each quantity, the
    ''' properties below index the Old, New, Min, Max and time arrays with the same section number,
    ''' so all arrays of one quantity must be sized alike.
    ''' </summary>
    Private mvarPStaticSecOld() As Double
    ''' <summary>
    ''' Of the static pressure set, only the New array can be written from outside the class,
    ''' through the PStaticSecNew setter. Old, Min, Max and both time arrays are private and have
    ''' only getters.
    ''' </summary>
    Private mvarPStaticSecNew() As Double
    Private mvarPStaticSecMin() As Double
    Private mvarPStaticSecMax() As Double
    ''' <summary>
    ''' The static pressure time arrays are Single, while many others further down, such as the
    ''' static temperature times, are Double. At a time value of 100000, adjacent Single values are
    ''' 0.0078125 apart, so a Single time holds only about seven significant digits.
    ''' </summary>
    Private mvarPStaticSecMinTime() As Single
    ''' <summary>
    ''' Like the minimum time above, this is a Single array, so PStaticSecMaxTime widens each
    ''' element to Double when it is read.
    ''' </summary>
    Private mvarPStaticSecMaxTime() As Single
    ''' <summary>
    ''' The PStag arrays mirror the PStatic set: Double values, Single min and max times, and
    ''' getters below that use the same section index.
    ''' </summary>
    Private mvarPStagSecOld() As Double
    Private mvarPStagSecNew() As Double
    Private mvarPStagSecMin() As Double
    Private mvarPStagSecMax() As Double
    Private mvarPStagSecMinTime() As Single
    Private mvarPStagSecMaxTime() As Single
    ''' <summary>
    ''' From here down through the Vel and Mach sets, every quantity keeps its min and max times in
    ''' Double arrays.
    ''' </summary>
    Private mvarTStaticSecOld() As Double
    Private mvarTStaticSecNew() As Double
    Private mvarTStaticSecMin() As Double
    Private mvarTStaticSecMax() As Double
    ''' <summary>
    ''' These time arrays are Double. When code is copied between quantities, keep each array's
    ''' declared type: under Option Strict Off a Double assigned into a Single array is narrowed
    ''' without a compile error.
    ''' </summary>
    Private mvarTStaticSecMinTime() As Double
    Private mvarTStaticSecMaxTime() As Double
    ''' <summary>
    ''' TStag follows the same six-array pattern as TStatic, and its times are Double too.
    ''' </summary>
    Private mvarTStagSecOld() As Double
    Private mvarTStagSecNew() As Double
    Private mvarTStagSecMin() As Double
    Private mvarTStagSecMax() As Double
    Private mvarTStagSecMinTime() As Double
    Private mvarTStagSecMaxTime() As Double
    ''' <summary>
    ''' The saturation and superheat temperature sets each have Old, New, Min, Max and two Double
    ''' time arrays, all indexed by section number.
    ''' </summary>
    Private mvarTemperatureSaturationSecOld() As Double
    Private mvarTemperatureSaturationSecNew() As Double
    Private mvarTemperatureSaturationSecMin() As Double
    Private mvarTemperatureSaturationSecMax() As Double
    Private mvarTemperatureSaturationSecMinTime() As Double
    Private mvarTemperatureSaturationSecMaxTime() As Double
    Private mvarTemperatureSuperheatSecOld() As Double
    Private mvarTemperatureSuperheatSecNew() As Double
    Private mvarTemperatureSuperheatSecMin() As Double
    Private mvarTemperatureSuperheatSecMax() As Double
    Private mvarTemperatureSuperheatSecMinTime() As Double
    Private mvarTemperatureSuperheatSecMaxTime() As Double
    ''' <summary>
    ''' EnthalpyStatic and EnthalpyStag each keep six arrays, and all twelve are Double, times
    ''' included.
    ''' </summary>
    Private mvarEnthalpyStaticSecOld() As Double
    Private mvarEnthalpyStaticSecNew() As Double
    Private mvarEnthalpyStaticSecMin() As Double
    Private mvarEnthalpyStaticSecMax() As Double
    Private mvarEnthalpyStaticSecMinTime() As Double
    Private mvarEnthalpyStaticSecMaxTime() As Double
    Private mvarEnthalpyStagSecOld() As Double
    Private mvarEnthalpyStagSecNew() As Double
    Private mvarEnthalpyStagSecMin() As Double
    Private mvarEnthalpyStagSecMax() As Double
    Private mvarEnthalpyStagSecMinTime() As Double
    Private mvarEnthalpyStagSecMaxTime() As Double
    ''' <summary>
    ''' Vel and Mach follow the six-array pattern with Double times. Code that sizes one array of a
    ''' quantity for a section count must size that quantity's other five alike.
    ''' </summary>
    Private mvarVelSecOld() As Double
    Private mvarVelSecNew() As Double
    Private mvarVelSecMin() As Double
    Private mvarVelSecMax() As Double
    Private mvarVelSecMinTime() As Double
    Private mvarVelSecMaxTime() As Double
    Private mvarMachSecOld() As Double
    Private mvarMachSecNew() As Double
    Private mvarMachSecMin() As Double
    Private mvarMachSecMax() As Double
    Private mvarMachSecMinTime() As Double
    Private mvarMachSecMaxTime() As Double
    ''' <summary>
    ''' FlowUp and FlowDn go back to Single time arrays, while their values stay Double.
    ''' </summary>
    Private mvarFlowUpSecOld() As Double
    Private mvarFlowUpSecNew() As Double
    Private mvarFlowUpSecMin() As Double
    Private mvarFlowUpSecMax() As Double
    Private mvarFlowUpSecMinTime() As Single
    Private mvarFlowUpSecMaxTime() As Single
    Private mvarFlowDnSecOld() As Double
    Private mvarFlowDnSecNew() As Double
    Private mvarFlowDnSecMin() As Double
    Private mvarFlowDnSecMax() As Double
    Private mvarFlowDnSecMinTime() As Single
    Private mvarFlowDnSecMaxTime() As Single
    ''' <summary>
    ''' REUp has the full Old, New, Min and Max set. REDn below declares only Min, Max and two
    ''' Single times, with no Old or New array.
    ''' </summary>
    Private mvarREUpSecOld() As Double
    Private mvarREUpSecNew() As Double
    Private mvarREUpSecMin() As Double
    Private mvarREUpSecMax() As Double
    Private mvarREUpSecMinTime() As Single
    Private mvarREUpSecMaxTime() As Single
    Private mvarREDnSecMin() As Double
    Private mvarREDnSecMax() As Double
    Private mvarREDnSecMinTime() As Single
    Private mvarREDnSecMaxTime() As Single
    ''' <summary>
    ''' The RhoStatic and RhoStag sets go back to Double times.
    ''' </summary>
    Private mvarRhoStaticSecOld() As Double
    Private mvarRhoStaticSecNew() As Double
    Private mvarRhoStaticSecMin() As Double
    Private mvarRhoStaticSecMax() As Double
    Private mvarRhoStaticSecMinTime() As Double
    Private mvarRhoStaticSecMaxTime() As Double
    Private mvarRhoStagSecOld() As Double
    Private mvarRhoStagSecNew() As Double
    Private mvarRhoStagSecMin() As Double
    Private mvarRhoStagSecMax() As Double
    Private mvarRhoStagSecMinTime() As Double
    Private mvarRhoStagSecMaxTime() As Double
    Private mvarSonicVelStaticSecOld() As Double
    Private mvarSonicVelStaticSecNew() As Double
    Private mvarSonicVelStaticSecMin() As Double
    Private mvarSonicVelStaticSecMax() As Double
    Private mvarSonicVelStaticSecMinTime() As Double
    Private mvarSonicVelStaticSecMaxTime() As Double
    ''' <summary>
    ''' Beta and Gamma each have six Double arrays, and the declarations put no range on their
    ''' values.
    ''' </summary>
    Private mvarBetaSecOld() As Double
    Private mvarBetaSecNew() As Double
    Private mvarBetaSecMin() As Double
    Private mvarBetaSecMax() As Double
    Private mvarBetaSecMinTime() As Double
    Private mvarBetaSecMaxTime() As Double
    Private mvarGammaSecOld() As Double
    Private mvarGammaSecNew() As Double
    Private mvarGammaSecMin() As Double
    Private mvarGammaSecMax() As Double
    Private mvarGammaSecMinTime() As Double
    Private mvarGammaSecMaxTime() As Double
    Private mvarCpSpecificHeatSecOld() As Double
    Private mvarCpSpecificHeatSecNew() As Double
    Private mvarCpSpecificHeatSecMin() As Double
    Private mvarCpSpecificHeatSecMax() As Double
    Private mvarCpSpecificHeatSecMinTime() As Double
    Private mvarCpSpecificHeatSecMaxTime() As Double
    ''' <summary>
    ''' VV breaks the pattern: it has Old, New and Max but no Min, and its one time array is Single.
    ''' </summary>
    Private mvarVVSecOld() As Double
    Private mvarVVSecNew() As Double
    Private mvarVVSecMax() As Double
    Private mvarVVSecMaxTime() As Single
    Private mvarDynamicViscositySecOld() As Double
    Private mvarDynamicViscositySecNew() As Double
    Private mvarDynamicViscositySecMin() As Double
    Private mvarDynamicViscositySecMax() As Double
    Private mvarDynamicViscositySecMinTime() As Double
    Private mvarDynamicViscositySecMaxTime() As Double
    ''' <summary>
    ''' CP, CM, BP and BM are private. The Wave and Path arrays below with the same suffixes are
    ''' Public, so any code in the assembly can resize or replace them.
    ''' </summary>
    Private mvarCP() As Double
    Private mvarCM() As Double
    Private mvarBP() As Double
    Private mvarBM() As Double
    'sorted positions of the waves
    Public mvarWaveCP() As Double
    Public mvarWaveCM() As Double
    Public mvarWaveBP() As Double
    Public mvarWaveBM() As Double
    ''' <summary>
    ''' The Path arrays carry the same four suffixes as the Wave arrays. Because they are open
    ''' fields, nothing here keeps the two groups the same length.
    ''' </summary>
    Public mvarPathCP() As Double
    Public mvarPathCM() As Double
    Public mvarPathBP() As Double
    Public mvarPathBM() As Double
    ''' <summary>
    ''' RSec is a single array with no Old, Min or Max companions.
    ''' </summary>
    Private mvarRSec() As Double
    ''' <summary>
    ''' VmVsm has New, Min and Max but no Old array, and its min and max times are Single.
    ''' </summary>
    Private mvarVmVsmSecNew() As Double
    Private mvarVmVsmSecMin() As Double
    Private mvarVmVsmSecMax() As Double
    Private mvarVmVsmSecMinTime() As Single
    Private mvarVmVsmSecMaxTime() As Single
    ''' <summary>
    ''' Im uses the same New, Min and Max layout as VmVsm, with Single times.
    ''' </summary>
    Private mvarImSecNew() As Double
    Private mvarImSecMin() As Double
    Private mvarImSecMax() As Double
    Private mvarImSecMinTime() As Single
    Private mvarImSecMaxTime() As Single
    Private mvarffactorSecNew() As Double
    ''' <summary>
    ''' PInterior keeps only an Old and a New array. ffactorSecNew above has just the New one.
    ''' </summary>
    Private mvarPInteriorOld() As Double
    Private mvarPInteriorNew() As Double
    ''' <summary>
    ''' These are two-dimensional arrays, and ReDim Preserve can only change their last dimension.
    ''' Resizing the first dimension discards the contents.
    ''' </summary>
    Private mvarThermal_TemperatureNew(,) As Double
    ''' <summary>
    ''' The Old temperature, New temperature and net heat arrays are all two-dimensional with no
    ''' declared bounds, so all three are Nothing until allocated.
    ''' </summary>
    Private mvarThermal_TemperatureOld(,) As Double
    Private mvarThermal_NetHeatToNode(,) As Double
    ''' <summary>
    ''' This is a scalar Double that starts at 0, unlike the per-node arrays around it.
    ''' </summary>
    Private mvarThermal_MaximumStabilityNumber As Double
    ''' <summary>
    ''' The inner and outer surface temperature sets hold only Max, Min and their Double times, with
    ''' no Old or New array.
    ''' </summary>
    Private mvarTemperatureInnerSurfSecMax() As Double
    Private mvarTemperatureInnerSurfSecMin() As Double
    Private mvarTemperatureInnerSurfSecMaxTime() As Double
    Private mvarTemperatureInnerSurfSecMinTime() As Double
    Private mvarTemperatureOuterSurfSecMax() As Double
    Private mvarTemperatureOuterSurfSecMin() As Double
    Private mvarTemperatureOuterSurfSecMaxTime() As Double
    Private mvarTemperatureOuterSurfSecMinTime() As Double
    ''' <summary>
    ''' SavedResistanceMassFlow is a Friend Single array, so other code in the assembly can replace
    ''' the whole array, not only its elements.
    ''' </summary>
    Friend SavedResistanceMassFlow() As Single
    Private mvarThermal_NumberRadialThermalNodes As Integer 'number of nodes used in radial heat transfer
    ''' <summary>
    ''' This list is declared without New, so it is Nothing until assigned. The outer layer list
    ''' below is declared the same way. Calling Add or Count on either one before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private mvarThermal_InnerLayer As List(Of SolveMod.wallNodeEnum) 'References to the internal radial layers in the conductor.  This allow multiple layers, and radially symetric things
    Private mvarThermal_OuterLayer As List(Of SolveMod.wallNodeEnum)
    ''' <summary>
    ''' There is one node type per radial node. The declaration does not tie this array's length to
    ''' the radial node count field above.
    ''' </summary>
    Private mvarThermal_RadialNodeType() As ThermalRadialNodeType
    ''' <summary>
    ''' MaterialRatio and the two layer density arrays are one-dimensional, while the volume, mass,
    ''' flux factor and injected heat arrays below are two-dimensional.
    ''' </summary>
    Private mvarThermal_MaterialRatio() As Double
    Private mvarThermal_InnerLayerDensity() As Double
    Private mvarThermal_OuterLayerDensity() As Double
    Private mvarThermal_ComputationVolume(,) As Double 'compute volume for circumferential symmetry (m**3)
    Private mvarThermal_Mass(,) As Double 'Mass of radial sections,
    Private mvarThermal_RadialFluxFactor(,) As Double 'Radial Heat Transffer Flux Factor (m**3)
    Private mvarThermal_AxialFluxFactor(,) As Double 'Axial Heat Transffer Flux Factor (m**3)
    Private mvarThermal_NodeInjectedHeatPerLength(,) As Double 'J/(sec*meter)
    Private mvarThermal_MaxTempStabilityViolation As Double
    ''' <summary>
    ''' DZ and ZSec are Single arrays, so section lengths and positions carry about seven
    ''' significant digits even though the section results above are Double.
    ''' </summary>
    Private mvarDZ() As Single
    Private mvarZSec() As Single
    Friend AP As Double
    Private mvarRTM() As Double
    ''' <summary>
    ''' VRAnimateSSVal is Double but VRAnimatePAmb is Single. Under Option Strict Off, a value
    ''' copied from the first into the second is narrowed without a compile error.
    ''' </summary>
    Friend VRAnimateSSVal() As Double
    Friend VRAnimatePAmb() As Single
    Friend VRAnimateFilePipeIndex As Integer
    Friend LiquidMassWhenFull As Double
    ''' <summary>
    ''' CurrentLiquidLevelStation is a Long, while the junction and end point indexes beside it are
    ''' Integer. Assigning it to an Integer throws OverflowException above 2147483647.
    ''' </summary>
    Friend CurrentLiquidLevelStation As Long
    Friend JctIndexHighElevation As Integer
    Friend JctIndexLowElevation As Integer
    Friend EndPointHighElevation As Integer
    Private InfiniteJctConnected As Boolean
    ''' <summary>
    ''' Gridspeed is declared Public, but the class is Friend, so like the Friend fields it can be
    ''' reached only inside the assembly.
    ''' </summary>
    Public Gridspeed As Double
    ''' <summary>
    ''' mGoPipe is Nothing until assigned, so any member access on it before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private mGoPipe As AFTView_Pipe
    ''' <summary>
    ''' _VRObject backs the VRObject property (Pipe_Cls.SectionProperties.vb). It neither reads nor writes
    ''' mGoPipe.
    ''' </summary>
    Private _VRObject As AFTView_Pipe
    Private _NoSnap As Boolean
    ''' <summary>
    ''' The override is held in four fields: a Boolean, a Single value, a units String and a
    ''' separate Rankine Single. Nothing in these declarations keeps the Rankine value in step with
    ''' the other two.
    ''' </summary>
    Friend UseTemperatureOverride As Boolean
    Friend TemperatureOverride As Single
    Friend TemperatureOverrideUnits As String
    Friend TemperatureOverrideRankine As Single
    Friend PipeIndex As Integer
    Private mvarName As String
    Private mvarLengthUnits As String
    Private mvarElevationUnits As String
    Private mvarBeginElevation As Single
    ''' <summary>
    ''' The segment count is stored apart from the segment arrays. Since index 0 of the length array
    ''' is unused, N segments stored at indexes 1 to N need an upper bound of N; for three segments
    ''' that is ReDim to 3, which gives four elements.
    ''' </summary>
    Private mvarNumLengthSegments As Integer
    Private mvarLengthSegmentLength() As Single 'NOTE: index 0 is not used!
    Private mvarLengthSegmentEndElev() As Single
    Friend VertexType As Integer
    ''' <summary>
    ''' The correction value comes with a flag that starts False. The value alone does not show
    ''' whether it was applied.
    ''' </summary>
    Friend LaminarOrNonNewtonianCorrectionValue As Double
    Friend LaminarOrNonNewtonianCorrectionWasApplied As Boolean
    Friend ShowEquivalentLengths As Boolean
    Friend EquivLengthUnits As String
    ' absolute x,y,z locations of the begin & end of each link
    Private mvarXactual() As Single
    Private mvarYactual() As Single
    Private mvarZactual() As Single
    Friend ActualXYZUnits As String
    Friend Defined As Boolean
    Friend UpstreamJctLabel As Integer
    ''' <summary>
    ''' These labels are kept apart from UpstreamJctIndex and DownstreamJctIndex further down. Both
    ''' pairs are Integer and start at 0.
    ''' </summary>
    Friend DownstreamJctLabel As Integer
    ''' <summary>
    ''' Each dimension here is a Single with its own units String, so the number alone does not fix
    ''' the unit. A conversion needs both fields.
    ''' </summary>
    Private mvarID As Single
    Private mvarIDUnits As String
    Private mvarNonCylinderDimension1 As Single
    Private mvarNonCylinderDimension1Units As String
    Private mvarNonCylinderDimension2 As Single
    Private mvarNonCylinderDimension2Units As String
    ''' <summary>
    ''' The four roughness fields are a String database name, an Integer type, a Single value and a
    ''' String unit. The Solver roughness fields further down repeat these types exactly.
    ''' </summary>
    Private mvarRoughnessDB As String
    Private mvarRoughnessType As Integer
    Private mvarRoughness As Single
    Private mvarRoughnessUnits As String
    Private mvarViscosityData As ViscosityModel
    Private mvarGeometry As Integer
    Friend Material As String
    Friend Size As String
    Friend MaterialType As String
    ''' <summary>
    ''' Losses is a Single, and PipeLossString is a separate String field that is not derived from
    ''' it here.
    ''' </summary>
    Private mvarLosses As Single
    Private mvarPipeLossString As String
    Friend isJctConnector As Boolean
    Friend JctConnectorLinkGroup As Integer
    Friend PipeTotalEquivLengthFeet As Single
    ''' <summary>
    ''' The count NumberOfEquivLengthTypes is stored apart from the quantities array, so the two can
    ''' differ if only one of them is changed.
    ''' </summary>
    Friend NumberOfEquivLengthTypes As Integer
    Friend PipeEquivLengthTableQuantities() As Single
    ''' <summary>
    ''' DesignFactor has separate Single companions for losses, heat transfer and the solver, plus a
    ''' stored copy further down. Each one is independent.
    ''' </summary>
    Private mvarDesignFactor As Single
    Friend DesignFactorLosses As Single
    Friend DesignFactorHeatTransfer As Single
    Private mvarNumParallelPipes As Integer
    ''' <summary>
    ''' PartialFullPct is a Single, and the declaration enforces no range such as 0 to 100.
    ''' </summary>
    Private mvarPartialFullPct As Single
    ' INITIAL FLOW
    Friend InitialFlow As Double
    ''' <summary>
    ''' The units String and the Integer type code sit beside the Double InitialFlow. The type is a
    ''' plain Integer, not an enumeration.
    ''' </summary>
    Friend InitialFlowUnits As String
    Friend InitialFlowType As Integer
    ' The fluid type gas=0, liquid=1, slurry=2
    Friend FluidType As Integer
    ''' <summary>
    ''' Each fluid property below is a Single with its own units String, except FluidName and
    ''' FluidIndex.
    ''' </summary>
    Friend FluidName As String
    Friend FluidPressure As Single
    Friend FluidPressureUnits As String
    Friend FluidTemperature As Single
    Friend FluidTemperatureUnits As String
    Friend FluidDensity As Single
    Friend FluidDensityUnits As String
    Friend FluidViscosity As Single
    Friend FluidViscosityUnits As String
    Friend FluidVaporPressure As Single
    Friend FluidVaporPressureUnits As String
    Friend FluidIndex As Integer
    Friend FluidBulkModulus As Single
    Friend FluidBulkModulusUnits As String
    ''' <summary>
    ''' Wall thickness, modulus of elasticity, wavespeed and rock or soil rigidity each pair a
    ''' Single with a units String. PoissonRatio has no units field.
    ''' </summary>
    Private mvarWallThickness As Single
    Private mvarWallThicknessUnits As String
    Private mvarModulusElasticity As Single
    Private mvarModulusElasticityUnits As String
    Private mvarPoissonRatio As Single
    Private mvarWavespeed As Single
    Private mvarWavespeedUnits As String
    Friend B As Single
    ''' <summary>
    ''' The property getters below check an index only against the array bounds, never against
    ''' NSections.
    ''' </summary>
    Private mvarNSections As Integer
    Private mvarRestraintType As Integer
    Private mvarRestraintValue As Single
    Friend WavespeedSource As Integer
    Private mvarRockSoilRigidity As Single
    Private mvarRockSoilRigidityUnits As String
    ''' <summary>
    ''' This is a Single percentage, and the declaration sets no range.
    ''' </summary>
    Private mvarBuriedPipePercentWavespeedIncreased As Single
    Private mvarSpecialCondition As Integer
    Private mvarModelStatus As Integer
    Friend PipeClosedBy As String
    ' WORKSPACE DATA
    Friend WorkspaceID As Integer
    Friend VRIndex As Integer
    Friend VRLabelX As Single
    Friend VRLabelY As Single
    ''' <summary>
    ''' The Show fields are Integers, not Booleans, so they can hold values other than 0 and 1.
    ''' </summary>
    Friend ShowNameNum As Integer
    Friend ShowOnWorkspace As Integer
    Friend ShowInModelData As Integer
    Friend ShowInOutput As Integer
    Friend ShowOnVR As Integer
    ''' <summary>
    ''' mvarPipeColor is Friend despite its prefix, so other code can set it directly. A Color field
    ''' that was never set equals Color.Empty.
    ''' </summary>
    Friend mvarPipeColor As System.Drawing.Color
    Friend PipeStyle As Integer
    Private mvarPipeThickness As Integer
    ''' <summary>
    ''' Until assigned, this field holds the underlying value 0 of GlobalDeclarations.HT, as all
    ''' enum fields in this class do.
    ''' </summary>
    Private mvarHeatTransferModel As GlobalDeclarations.HT
    Private mvarU As Single
    Private mvarU_Units As String
    Friend Internal_hc As Integer
    Private mvarAmbientTemperature As Single
    Private mvarAmbientTemperatureUnits As String
    Friend HTAreaRatio As Single
    Private mvarHeatFluxWithConvection As Single
    Private mvarHeatFluxWithConvectionUnits As String
    ''' <summary>
    ''' AmbientFluid is an object reference that starts as Nothing. The name, ID, type, phase and
    ''' database fields beside it are separate fields.
    ''' </summary>
    Friend AmbientFluid As Fluid
    Friend AmbientFluidDB As Integer
    Friend AmbientFluidType As Integer
    Friend AmbientFluidName As String
    Friend AmbientFluidID As Long
    Friend AmbientFluidPhase As Integer
    Friend AmbientFluidPressure As Single
    Friend AmbientFluidPressureUnits As String
    Friend AmbientFluidVelocity As Single
    Friend AmbientFluidVelocityUnits As String
    Friend PipeSoilDepthUnits As String
    Friend Output_hcExtAvg As Single
    ''' <summary>
    ''' These fields back the properties of the same name in Pipe_Cls.DisplayAndCostProperties.vb. Their values start at
    ''' the type default: 0, Nothing or False.
    ''' </summary>
    Private _TraceType As GlobalDeclarations.TraceTypeEnum
    Private _PowerPerLen As Single
    Private _PowerPerLenUnits As String
    Private _NumTurnsPerLen As Single
    Private _NumTurnsPerLenUnits As String
    ''' <summary>
    ''' FluidComposition has no count field beside it, so its length is its only size.
    ''' </summary>
    Friend FluidComposition() As Double
    ''' <summary>
    ''' NumDesignAlerts is a Friend Integer, while the two alert arrays are private. Nothing in
    ''' these declarations ties the count to their lengths.
    ''' </summary>
    Friend NumDesignAlerts As Integer
    Private mvarDesignAlertSetID() As Integer
    Private mvarDesignAlertVersion() As Integer
    Friend Notes As String
    ''' <summary>
    ''' The label font is held both as a Font object and as separate name, size, italic and bold
    ''' fields. Italic and bold are Integers, not Booleans.
    ''' </summary>
    Private _WSLabelDefaultLocation As Boolean
    Private _WSLabelColor As System.Drawing.Color
    Private _WSLabelFont As System.Drawing.Font
    Private _WSLabelFontItalic As Integer
    Private _WSLabelFontBold As Integer
    Private _WSLabelFontSize As Single
    Private _WSLabelFontname As String
    Private mvarOptimizeFlag As Integer
    Private mvarPipeSizeRangeName As String
    Private mvarLinkData As Integer
    ''' <summary>
    ''' The constraint count and the ConstraintName array are kept separately.
    ''' </summary>
    Private mvarNumConstraints As Integer
    Private mvarConstraintName() As String
    Friend StaticBoundaryAngle As Single
    Friend StaticBoundaryAngleDownstream As Single
    Friend MomentumMixingLossUpstream As Integer
    Friend ConductivityUnits As String
    Friend DensityUnits As String
    Friend SpecificHeatUnits As String
    Private mvarThicknessUnits As String
    Friend ResistanceGeometry As Integer
    ''' <summary>
    ''' Both arrays are fixed at declaration with upper bound 6, which gives seven elements indexed
    ''' 0 to 6. The wall property arrays further down use the same bound.
    ''' </summary>
    Private mvarHTResistance(6) As HeatTransferResistance
    Private mvarHTResistanceOrder(6) As Integer
    Friend PipeCostDBDesc As String
    Friend AddLossCostDBDesc As String
    Friend FlangeCostDBDesc As String
    Private mvarScalingFactor As Single
    Private mvarNumCostDBsUsed As Integer
    Private mvarCostDBDesc() As String
    Private mvarNumCostMults As Integer
    Private mvarCostMultUnits As String
    ''' <summary>
    ''' CostMultType and CostMultValue are parallel arrays, and NumCostMults holds their count
    ''' separately.
    ''' </summary>
    Private mvarCostMultType() As GlobalDeclarations.optobjCostTypeEnum
    Private mvarCostMultValue() As Single
    ' Data for time dependent property
    Friend NumService As Integer
    Friend ServiceUnits As String
    Friend ServiceStart As Single
    Friend ServiceEnd As Single
    ' Objective Function Cost
    Friend ZeroCostIfOptIsInitial As Integer
    Friend NumThermalPipeSections As Integer
    Friend TransientOutputType As Integer
    Friend NumTransientOutputSections As Integer
    Friend NumTransientOutputSectionsUser As Integer
    ''' <summary>
    ''' An upper bound of 5 gives six elements, indexes 0 to 5. More user sections than that need a
    ''' ReDim before they can be stored.
    ''' </summary>
    Private mvarTransientOutputSectionsUser(5) As Integer
    Friend WavespeedSolver As Single
    Friend BSolver As Single
    Friend SectioningChange As Boolean
    Friend ReferencePressureType As Integer
    ''' <summary>
    ''' The reference pressure is spread over four fields: a Single value, a units String, a type
    ''' code and a location code.
    ''' </summary>
    Friend ReferencePressure As Single
    Friend ReferencePressureUnits As String
    Friend ReferencePressureLocation As Integer
    Friend IncludeInSectioning As Boolean
    Friend SegmentLenghtDisplayType As Integer
    Friend WSLabelIndex As Integer
    Friend Selected As Boolean
    Friend UpstreamJctIndex As Integer
    Friend DownstreamJctIndex As Integer
    Friend SolutionStatus As Integer
    ''' <summary>
    ''' The output flows are Doubles that start at 0, so a flow that was never set reads as zero,
    ''' not as an empty value.
    ''' </summary>
    Friend OutputFlowPipe As Double
    Friend OutputFlowAccPipe As Double
    Friend OutputSolidMassFlowAcc As Double
    Friend OutputSolidVolFlowAcc As Double
    Friend WallTemperature As Single
    Friend WallTempUnits As String
    Private Volume As Single
    ''' <summary>
    ''' The heat flux, heat rate and flux with convection are Singles, while HeatRateSolver further
    ''' down is a Double.
    ''' </summary>
    Private mvarPipeHeatFlux As Single
    Private mvarPipeHeatRate As Single
    Private mvarPipeHeatFluxWithConvection As Single
    Friend OverallHeatTransferCoefficientSolver As Single
    Friend PipeInWhichLeg As Integer
    Friend LegPositionIndex As Integer 'The physical position on the dash pot this pipe is. Index is Zero based
    Friend OutputRPipe As Double
    Friend ScenarioName As String
    Friend OutputGridRow As Integer
    Friend OutputTransGridStartRow As Integer
    Friend SourcePipeNumber As Integer
    ''' <summary>
    ''' WkspLinkPipeColor is separate from mvarPipeColor, and neither one is set from the other
    ''' here.
    ''' </summary>
    Friend WkspLinkPipeColor As System.Drawing.Color
    Friend SpecialConditionSolver As Integer
    Friend OutputFlowPipeSteady As Double
    Private InternalInsulationExists As Boolean
    Friend IsGSCGoal As Boolean
    Friend IsGSCVariable As Boolean
    Private mvarPipeTransientFrictionModel As GlobalDeclarations.transientFrictionModelEnum
    Friend HeatRateSolver As Double
    Private IsPipeUsingSlurry As Boolean
    'wall heat tranfer value's
    Public Prandtl_Int_Inlet As Single
    Public Prandtl_Int_Outlet As Single
    Public Nusselt_Int_Inlet As Single
    Public Nusselt_Int_Outlet As Single
    Public Reynolds_Ext_Inlet As Single
    Public Reynolds_Ext_Outlet As Single
    Public Prandtl_Ext_Inlet As Single
    Public Prandtl_Ext_Outlet As Single
    Public Nusselt_Ext_Inlet As Single
    Public Nusselt_Ext_Outlet As Single
    Public Grashof_Ext_Inlet As Single
    Public Grashof_Ext_Outlet As Single
    ''' <summary>
    ''' The Recent fields are private Doubles for flow, pressure and temperature, kept apart from
    ''' the inlet and outlet fields further down.
    ''' </summary>
    Private mvarRecentOutputFlowPipe As Double
    Private mvarRecentPipePressureInlet As Double
    Private mvarRecentPipePressureOutlet As Double
    Private mvarRecentPipeTempInlet As Double
    Private mvarRecentPipeTempOutlet As Double
    Friend KbaseComponentType As Integer
    ' Variables used for Kbase validation check
    Friend IsKBasePipe As Boolean
    ''' <summary>
    ''' mvarPipeWallHT is Nothing until assigned.
    ''' </summary>
    Private mvarPipeWallHT As PipeHeatTransfer
    Friend SolverSize As String
    Friend SolverMaterialType As String
    ''' <summary>
    ''' Each solver dimension is a Single with a Reduced twin. These are separate from the Double
    ''' IDFeet and duct sizes in the cost section.
    ''' </summary>
    Private mvarSolverIDFeet As Single
    Private mvarSolverIDFeetReduced As Single
    Private mvarSolverAreaSqFt As Single
    Private mvarSolverAreaSqFtReduced As Single
    Private mvarSolverDuctWidthFeet As Single
    Private mvarSolverDuctHeightFeet As Single
    Private mvarSolverDuctWidthFeetReduced As Single
    Private mvarSolverDuctHeightFeetReduced As Single
    Friend DesignFactorSolver As Single
    Friend epsSolver As Single
    Friend ScalingFactorSolver As Single
    Friend SolverCost As Double
    Friend SolverLbs_Mass As Single
    ''' <summary>
    ''' DesignVariableNum2 and RangeSetOffsetGA2 are second copies of the fields above them, each a
    ''' separate Integer.
    ''' </summary>
    Friend DesignVariableNum As Integer
    Friend DesignVariableNum2 As Integer
    Friend RangeSetOffsetGA As Integer
    Friend RangeSetOffsetGA2 As Integer
    ''' <summary>
    ''' Both Optimized flags start False. The continuous sizes and their discrete counts below are
    ''' independent fields.
    ''' </summary>
    Friend RectWidthOptimized As Boolean
    Friend RectHeightOptimized As Boolean
    Friend ContinuousDiaFt As Single
    Friend ContinuousWidthFt As Single
    Friend ContinuousHeightFt As Single
    Friend DiaNumDiscreteFromCont As Integer
    Friend WidthNumDiscreteFromCont As Integer
    Friend HeightNumDiscreteFromCont As Integer
    ''' <summary>
    ''' This is a two-dimensional Integer array with no declared bounds. mvarMaxNumConstParams sits
    ''' beside it, but the declaration does not tie it to the array's size.
    ''' </summary>
    Private mvarContinousConstraintStatus(,) As Integer
    Private mvarMaxNumConstParams As Integer
    Friend GSCDesignVariableDirty As Boolean
    ''' <summary>
    ''' The Stored fields are private Single copies of the design factor, roughness, scaling factor
    ''' and insulation thickness. The Original material, size and type fields are Strings.
    ''' </summary>
    Private mvarStoredDesignFactor As Single
    Private mvarStoredRoughness As Single
    Private mvarStoredScalingFactor As Single
    Private mvarStoredInsulationThickness As Single
    Private OriginalMaterial As String
    Private OriginalSize As String
    Private OriginalType As String
    Friend OriginalTotalCost As Single
    ' Used in Jan 2007 LP transformation
    Friend UniquePipeIndex As Integer
    ''' <summary>
    ''' UPipeScale and UPipeIndex come in two pairs, each scale a Single and each index an Integer.
    ''' </summary>
    Friend UPipeScale1 As Single
    Friend UPipeScale2 As Single
    Friend UPipeIndex1 As Integer
    Friend UPipeIndex2 As Integer
    ' Cost Calc Stuff
    Private mvarNumCostTypeAmounts As Integer
    Private mvarCostType() As Integer
    Private mvarCostTypeAmount() As Double
    Private mvarCostTypeDBDesc() As String
    Private mvarNumAddLossCostTypeAmounts As Integer
    Private mvarAddLossCostType() As Integer
    Private mvarAddLossCostTypeAmount() As Double
    Private mvarAddLossCostTypeDBDesc() As String
    ''' <summary>
    ''' IDFeet and the duct sizes are Doubles, while LengthTotalFeet and BeginElevationFeet below
    ''' are Singles.
    ''' </summary>
    Private mvarIDFeet As Double
    Private mvarDuctWidthFeet As Double
    Private mvarDuctHeightFeet As Double
    Private mvarLengthTotal As Single
    Private mvarLengthTotalFeet As Single
    Private mvarArea As Single
    Private mvarBeginElevationFeet As Single
    ''' <summary>
    ''' These Feet arrays are separate from the segment arrays in user units, and nothing in the
    ''' declarations keeps the two sets the same length.
    ''' </summary>
    Private mvarLengthSegmentLengthFeet() As Single
    Private mvarLengthSegmentEndElevFeet() As Single
    Private mvarLbs_Mass As Single
    Friend FluidGroup As Integer
    Friend FluidSpecificHeat As Single
    Friend FluidThermalConductivity As Single
    Private mvarbulkMod As Single
    Private mvarvpInlet As Single
    Private mvarvpOutlet As Single
    Private mvarrho As Single
    ''' <summary>
    ''' NSLResistanceData is Nothing until assigned.
    ''' </summary>
    Friend NSLResistanceData As RawDataSet
    Private mvarmu As Single
    Private mvarLengthTotalMeters As Single
    ' For NPSH and Efficiency calc
    Private mvarPipePressureInlet As Double
    Private mvarPipePressureOutlet As Double
    Private mvarPipeTempInlet As Double
    Private mvarPipeTempOutlet As Double
    Private mvarPipeEnthInlet As Double
    Private mvarPipeEnthOutlet As Double
    Private mvarPipeAInlet As Double
    Private mvarPipeAOutlet As Double
    Private mvarPipeGammaInlet As Double
    Private mvarPipeGammaOutlet As Double
    Private mvarPipeMachInlet As Double
    Private mvarPipeMachOutlet As Double
    Private mvarPipeRgInlet As Double
    Private mvarPipeRgOutlet As Double
    Private mvarPipeZInlet As Double
    Private mvarPipeZOutlet As Double
    Private mvarPipeRhoInlet As Double
    Private mvarPipeRhoOutlet As Double
    ' For Momentum Mixing Bypass calcs
    Private mvarPipePressureInletStatic As Double
    Private mvarPipePressureOutletStatic As Double
    ''' <summary>
    ''' OutputConc and OutputConcSave are two Double arrays that share one count field,
    ''' NumConcentrations.
    ''' </summary>
    Private mvarOutputConc() As Double
    Private mvarOutputConcSave() As Double
    Private mvarNumConcentrations As Integer
    Private mvarIsothermalTemperatureDegR As Single
    Private mvareps As Single
    Private mvarCoil_D_Ratio As Single
    Friend SinePipe As Single
    Private mvarAmbientConvectionCoef As Single
    Private mvarInternalConvectionCoefUser As Single
    Private mvarAmbientTemperatureDegR As Single
    Private mvarHTSections As Integer
    ''' <summary>
    ''' Wall conductivity, density and specific heat each have a seven-element Single constants
    ''' array and a seven-element Integer index array, the same bound as HTResistance.
    ''' </summary>
    Private mvarWallConductivityConstantData(6) As Single
    Private mvarWallDensityConstantData(6) As Single
    Private mvarWallSpecificHeatConstantData(6) As Single
    Private mvarWallConductivityIndex(6) As Integer
    Private mvarWallDensityIndex(6) As Integer
    Private mvarWallSpecificHeatIndex(6) As Integer
    ''' <summary>
    ''' These fields have the same types as the roughness fields above, so values copy across
    ''' without conversion.
    ''' </summary>
    Private mvarSolverRoughnessDB As String
    Private mvarSolverRoughnessType As Integer
    Private mvarSolverRoughness As Single
    Private mvarSolverRoughnessUnits As String
    Friend ChokeStatus As GlobalDeclarations.ChokeParams
    Friend PipeDP_Hydro As Double
    ''' <summary>
    ''' NumCompSections is a Long but NumCompSectionsMin is an Integer. Copying the count into the
    ''' minimum throws OverflowException above 2147483647.
    ''' </summary>
    Friend NumCompSections As Long
    Friend NumCompSectionsMin As Integer
    Friend OutputSTPDensity As Single
    Friend OutputNormalDensity As Single
    Private mvarPipeTempInletStatic As Double
    Private mvarPipeTempOutletStatic As Double
    Friend PipeOrientation As GlobalDeclarations.pipeorientationEnum
    ''' <summary>
    ''' PipeSineValue, PipeCosineValue, PipeAngle and SinePipe above are independent Singles.
    ''' Nothing here recomputes a sine or cosine when the angle changes.
    ''' </summary>
    Friend PipeSineValue As Single
    Friend PipeCosineValue As Single
    Friend PipeAngle As Single
    Private mvarNumMDParameters As Integer
    Private mvarMDParameters() As Integer
    ''' <summary>
    ''' mvarMDStore is the only field in this file created with New at declaration. Unlike the other
    ''' object fields, it is not Nothing once an instance is constructed.
    ''' </summary>
    Private mvarMDStore As New DynamicArray
    Friend NumPopUpLines As Integer
    Private ListItemData() As Integer
    Private LoadFlag As Boolean
    ''' <summary>
    ''' Errors are kept both as one String and as an array with its own count, mvarNumErrorArray.
    ''' </summary>
    Private mvarErrorString As String
    Private mvarErrorArray() As String
    Private mvarNumErrorArray As Integer
    Friend ThisIsATempObj As Boolean
    Friend SPID As String
    Friend SPRepIndex As Integer
    Friend SPRepID As String
    Friend SPDrawingID As String
    Friend SPReplacedByPipeNumber As Integer
    Friend SPFlowDir As Integer
    Friend SPZeroLength As Boolean
    Private mvarSP_X() As Single
    Private mvarSP_Y() As Single
    Friend LumpSourcePipeTag As Integer
    Friend LumpSourceJctTag As Integer
    Friend SupportsPartiallyFull As Boolean
    Friend PipeStaticPressureBoundaryAvailable As Boolean
    ''' <summary>
    ''' The Previous values are Singles that start at 0, so the first comparison against them sees
    ''' zero, not an earlier result.
    ''' </summary>
    Friend PreviousFfactor As Single
    Friend PreviousKCorrection As Single
    Friend PreviousFlow As Single
    Friend RelativeRoughness As Single
    Friend ReynoldsConstant As Single
    Friend TransLaminar_MassFlow As Single 'Mass flow in the pipe when transition flow is achieved.
    Friend TransTurbulent_MassFlow As Single 'Mass Flow in the pipe when turbulent flow is achieved.
    ''' <summary>
    ''' The Swamee, Haaland and Colebrook groups each have three Single constants named A, B and C.
    ''' </summary>
    Friend SwameeConstant_A As Single
    Friend SwameeConstant_B As Single
    Friend SwameeConstant_C As Single
    Friend HaalandConstant_A As Single
    Friend HaalandConstant_B As Single
    Friend HaalandConstant_C As Single
    Friend ColebrookConstant_A As Single
    Friend ColebrookConstant_B As Single
    Friend ColebrookConstant_C As Single
    Friend Colebrook_Trans_Intercept As Single 'Results for an Infinit lenth of pipe, found by setting Reynolds to 4000.  Unitless
    Friend Colebrook_Trans_Slope As Single
    ''' <summary>
    ''' NumPropDefs sits beside the PropDefString and PropDefStatus arrays, which are sized
    ''' separately from it.
    ''' </summary>
    Private mvarNumPropDefs As Integer
    Private mvarPropDefString() As String
    Private mvarPropDefStatus() As Integer
    ''' <summary>
    ''' mvarDataOrigin has a fixed upper bound of 104, giving 105 elements indexed 0 to 104.
    ''' mvarDataOriginDisplay has no declared size and is Nothing until allocated.
    ''' </summary>
    Private mvarDataOrigin(104) As String
    Private mvarDataOriginDisplay() As String
    ''' <summary>
    ''' The dictionary is Nothing until it is created, so any lookup before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private mvarSpecialConditionOptions As Dictionary(Of GlobalDeclarations.SpecCondEnum, String)

#End Region

    '/////////// this set of propertys defines what is solution in a separate file
    Default Friend ReadOnly Property PStaticSecOld(nSec As Long) As Double
        Get
            ' CInt throws OverflowException for nSec above 2147483647 or below -2147483648. An
            ' index inside that range but outside the array bounds throws
            ' IndexOutOfRangeException. Reading before the array is allocated throws
            ' NullReferenceException.
            Return mvarPStaticSecOld(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' Only the New values have setters. Old, Min, Max and the time values cannot be written
    ''' through these properties, so code outside this class can only read them.
    ''' </summary>
    Friend Property PStaticSecNew(nSec As Long) As Double
        Get
            ' PStaticSecOld is the default property, so an expression such as pipe(3) reads the
            ' Old array. Reading New must name PStaticSecNew. Because the default property is
            ' read-only, pipe(3) = x does not compile.
            Return mvarPStaticSecNew(CInt(nSec))
        End Get
        Set(value As Double)
            ' The value is stored as given: there is no check on the section index or the value,
            ' and no Min or Max entry is updated by this setter.
            mvarPStaticSecNew(CInt(nSec)) = value
        End Set
    End Property

    ''' <summary>
    ''' Min reads straight from its own array and is not recomputed from the Old or New values when
    ''' it is read.
    ''' </summary>
    Friend ReadOnly Property PStaticSecMin(nSec As Long) As Double
        Get
            Return mvarPStaticSecMin(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' Max reads one array with the same CInt index, so nSec = 7 returns element 7 of
    ''' mvarPStaticSecMax.
    ''' </summary>
    Friend ReadOnly Property PStaticSecMax(nSec As Long) As Double
        Get
            Return mvarPStaticSecMax(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' The backing array is Single, and the widening to Double is exact. The returned value
    ''' therefore carries no more precision than the stored Single.
    ''' </summary>
    Friend ReadOnly Property PStaticSecMinTime(nSec As Long) As Double
        Get
            Return mvarPStaticSecMinTime(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' This uses the same Single backing as the minimum time, so both time getters return values
    ''' with only Single precision.
    ''' </summary>
    Friend ReadOnly Property PStaticSecMaxTime(nSec As Long) As Double
        Get
            Return mvarPStaticSecMaxTime(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' PStagSecOld is not marked Default. A class can have only one default property, and here that
    ''' is PStaticSecOld.
    ''' </summary>
    Friend ReadOnly Property PStagSecOld(nSec As Long) As Double
        Get
            Return mvarPStagSecOld(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' PStagSecNew is the only writable PStag property, the same layout as the static pressure set.
    ''' </summary>
    Friend Property PStagSecNew(nSec As Long) As Double
        Get
            Return mvarPStagSecNew(CInt(nSec))
        End Get
        Set(value As Double)
            ' nSec arrives as a Long and CInt narrows it. A Long has no fraction, so CInt does no
            ' rounding, and nSec = 12 writes element 12.
            mvarPStagSecNew(CInt(nSec)) = value
        End Set
    End Property

    Friend ReadOnly Property PStagSecMin(nSec As Long) As Double
        Get
            Return mvarPStagSecMin(CInt(nSec))
        End Get
    End Property

    Friend ReadOnly Property PStagSecMax(nSec As Long) As Double
        Get
            Return mvarPStagSecMax(CInt(nSec))
        End Get
    End Property

    Friend ReadOnly Property PStagSecMinTime(nSec As Long) As Double
        Get
            ' mvarPStagSecMinTime is Single, so this getter widens the value just as the static
            ' pressure time getters do.
            Return mvarPStagSecMinTime(CInt(nSec))
        End Get
    End Property

    Friend ReadOnly Property PStagSecMaxTime(nSec As Long) As Double
        Get
            Return mvarPStagSecMaxTime(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' TStaticSecOld is read-only like the other Old getters, and it reads a Double array directly.
    ''' </summary>
    Friend ReadOnly Property TStaticSecOld(nSec As Long) As Double
        Get
            Return mvarTStaticSecOld(CInt(nSec))
        End Get
    End Property

    Friend Property TStaticSecNew(nSec As Long) As Double
        Get
            Return mvarTStaticSecNew(CInt(nSec))
        End Get
        Set(value As Double)
            ' Only the New array changes. The Old entry for the same section keeps its earlier
            ' value until code inside the class changes it.
            mvarTStaticSecNew(CInt(nSec)) = value
        End Set
    End Property

    ''' <summary>
    ''' TStaticSecMin and TStaticSecMax return Double elements with no conversion.
    ''' </summary>
    Friend ReadOnly Property TStaticSecMin(nSec As Long) As Double
        Get
            Return mvarTStaticSecMin(CInt(nSec))
        End Get
    End Property

    Friend ReadOnly Property TStaticSecMax(nSec As Long) As Double
        Get
            Return mvarTStaticSecMax(CInt(nSec))
        End Get
    End Property

    ''' <summary>
    ''' This backing array is Double, unlike the pressure time arrays, so the value is returned
    ''' without any widening.
    ''' </summary>
    Friend ReadOnly Property TStaticSecMinTime(nSec As Long) As Double
        Get
            Return mvarTStaticSecMinTime(CInt(nSec))
        End Get
    End Property
End Class
