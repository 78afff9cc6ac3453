' Enumerations of the pipe object (Pipe_Cls pieces) that have no other home. Where two enums
' name one quantity they carry the same numbers, so every test in the pieces agrees:
' - roughness type codes (Pipe_Cls.mvarRoughnessType): 0 absolute, 1 relative (eps/D), 2 smooth,
'   3 Hazen-Williams C, 4 explicit f, 5 MIT crude oil, 6 Miller turbulent, 7 frictionless,
'   10 absolute resistance (RoughnessTypeEnum, FrictionTypeEnum, EstimationMethodEnum, the
'   RoughnessType* constants in Pipe_Mod);
' - geometry codes (Pipe_Cls.Geometry, see CalcPipeArea): 0 cylinder, 1 annulus, 2 flow area and
'   wetted perimeter, 3 coil, 4 rectangular duct;
' - heat-transfer layer slots 1 internal film, 2 wall, 3..5 insulation, 6 external/soil;
' - "no heat transfer" is 0, the value of HT.Adiabatic;
' - model-data column codes are the item codes of Pipe_Cls.pipelistItems.

''' <summary>Model-data (input summary) column codes; stored in Pipe_Cls.mvarMDParameters.</summary>
Friend Enum eMDParameter
    Name = 1
    PipeIndex = 2
    SpecialCondition = 3
    Material = 4
    Schedule = 5
    Pipetype = 6
    Length = 7
    Geometry = 8
    HydraulicDiameter = 9
    DefinedPipe = 10
    Roughness = 11
    NumParallelPipes = 12
    Losses = 13
    Fluid = 14
    Init_P = 15
    Init_T = 16
    Density = 17
    Viscosity = 18
    Vapor_Pressure = 19
    Bulk_Modulus = 20
    TB_Type = 21
    TB_Temp_Buried = 22
    PressureDuct = 23
    TB_Style = 25
    TB_Temp_Exposed = 26
    TB_Const_Value = 27
    InitialFlow = 28
    RouteIndex = 29
    SizingLevel = 30
    CommonSizeGroup = 31
    DesignRequirements = 32
    CandidatesSet = 33
    CostLibraryUsed = 34
    CostM_Material = 35
    CostM_Fittings = 36
    CostM_Install = 37
    CostM_Maintain = 38
    Junctions = 40
    ShowComponentsOnWorkspace = 41
    ShowComponentsInOutput = 42
    ShowComponentsInVisualReport = 43
    K_Factor = 51
    DesignAlerts = 52
    DF_Pressure = 53
    DF_Losses = 54
    Geometry_OuterPipeDiameter = 55
    Geometry_InnerPipeDiameter = 56
    Geometry_FlowArea = 57
    Geometry_WettedPerimeter = 58
    HelicalCoilDiameter = 59
    VISCOSITY_MODEL = 60
    VISCOSITY_DATA = 62
    Geometry_DuctWidth = 66
    Geometry_DuctHeight = 67
    Valve = 68
    HT_Geometry = 70
    ServiceStart = 101
    ServiceEnd = 102
    ScalingFactor = 104
    ScaledHyd_Diam = 105
    ZeroCostIfInitialSize = 110
    InitQ_liquid_Vapor = 121
    ELASTIC_Wall_Thickness = 130
    ELASTIC_ModulusOfElasticity = 131
    ELASTIC_PoissonsRatio = 132
    RestraintType = 133
    RestraintConstant = 134
    WAVESPEED = 135
    WaveSpeed_Source = 136
    Impedance = 137
    StagnantPressure = 139
    TB_AmbientV = 141
    TB_AmbientFluid = 142
    HT_SoilConductivity = 143
    TB_HeatTraceFlux = 144
    BuriedRockBulkModulus_FoundationModulus_kv = 145
    TB_HeatTraceType = 146
    TB_TracePowerRate = 147
    TB_TraceTurnsRate = 148
    Num_Intermediate_Elevations = 152
    Show_Equivalent_Lengths = 153
    Equivalent_Length_Units = 154
    AWWA_Wavespeed_Increase = 155
End Enum

''' <summary>Items of Pipe_Cls.GetMDParameterValue.</summary>
Friend Enum ModelDataIDs
    mdPIPE_Tag = 1
    mdPIPE_NAME
    mdPIPE_ShowText
    mdPIPE_SpecialCondition
    mdPIPE_DefinedFlag
    mdPIPE_Length
    mdPIPE_ID
    mdPIPE_ScaledID
    mdPIPE_Roughness
    mdPIPE_Losses
    mdPIPE_FluidName
    mdPIPE_FluidPressure
    mdPIPE_FluidTemperature
    mdPIPE_FluidDensity
    mdPIPE_FluidViscosity
    mdPIPE_FluidVaporPressure
    mdPIPE_FluidBulkModulus
    mdPIPE_DesignFactor
    mdPIPE_DesignFactorLosses
    mdPIPE_DesignFactorHeatTransfer
    mdPIPE_ScalingFactor
    mdPIPE_Parallel
    mdPIPE_InitialFlow
    mdPIPE_Junctions
    mdPIPE_Geometry
    mdPIPE_Geometry1Dimension1
    mdPIPE_Geometry1Dimension2
    mdPIPE_Geometry2Dimension1
    mdPIPE_Geometry2Dimension2
    mdPIPE_Geometry3Dimension1
    mdPIPE_Geometry4Dimension1
    mdPIPE_Geometry4Dimension2
    mdPIPE_Material
    mdPIPE_Size
    mdPIPE_MaterialType
    mdPIPE_OptimizeFlag
    mdPIPE_SizeRange
    mdPIPE_Constraints
    mdPIPE_ShowOnWorkspace
    mdPIPE_ShowInOutput
    mdPIPE_ShowOnVR
    mdPIPE_ZeroCostIfOptIsInitial
    mdPIPE_PartialFullPct
    mdPIPE_WallThickness
    mdPIPE_ModulusElasticity
    mdPIPE_PoissonRatio
    mdPIPE_RestraintType
    mdPIPE_RestraintValue
    mdPIPE_Wavespeed
    mdPIPE_WavespeedSource
    mdPIPE_Impedance
    mdPIPE_ReferencePressure
    mdPIPE_HeatTransferType
    mdPIPE_AmbientTemperature
    mdPIPE_AmbientFluidVelocity
    mdPIPE_AmbientFluidName
    mdPIPE_OverallHeatTransferCoeff
    mdPIPE_HeatTransferResistance
    mdPIPE_BuriedPipe
    mdPIPE_HeatFluxWithTracing
    mdPIPE_RockSoilRigidity
    mdPIPE_TracingSpecified
    mdPIPE_PowerPerLen
    mdPIPE_NumTurnsPerLen
    mdPIPE_Temperature
    mdPIPE_NumDesignAlerts
    mdPIPE_BuriedPipePercentWavespeedIncreased
End Enum

''' <summary>Roughness type codes. CornerInput is the type of a pipe whose friction was never entered.</summary>
Friend Enum RoughnessTypeEnum
    Absolute = 0
    CornerInput = 0
    Relative = 1
    Smooth = 2
    Hazen_Williams = 3
    UserSpecifiedRelativeResistance = 4
    MITCrudeOil = 5
    MillerTurbulent = 6
    Frictionless = 7
    AbsoluteWithEquationLosses = 10
End Enum

''' <summary>Roughness type codes as the global-edit grid names them.</summary>
Friend Enum FrictionTypeEnum
    frctAbsoluteRoughness_U1 = 0
    frcRelativeRoughness_U4 = 1
    frctFrictionFactor_dimless = 2
    frctHazenWilliams_C = 3
    frctFanning_f = 4
    frctMoodysEstimate = 5
    frctChurchillsEquation = 6
    frctFrictionless_U3 = 7
    frctResistance_OHM = 10
End Enum

''' <summary>Friction models of the material table's friction data sets (roughness type codes).</summary>
Friend Enum EstimationMethodEnum
    emAbsolute = 0
    emJetPumpTherhsoe = 10
End Enum

Friend Enum PipeGeometries
    Cylindrical = 0
    Annular = 1
    UserDefined = 2
    Rectangular = 4
End Enum

Friend Enum GeometryEnum
    Cylinder = 0
End Enum

Friend Enum PipeGeometry
    FlatOval = 4
End Enum

''' <summary>Geometry of the thermal resistances (Pipe_Cls.ResistanceGeometry).</summary>
Friend Enum GeoType
    Cylinder = 0
    HalfSpace = 1
End Enum

''' <summary>Heat-transfer models (HT) above this one have the radial wall grid of the transient run: Convection to BuriedPipe.</summary>
Friend Enum HTModels
    HTModel_Constant_Surface = 7
End Enum

''' <summary>Heat-transfer layer slots of Pipe_Cls.HTResistance.</summary>
Friend Enum HTResistanceConstants
    HTR_insulation = 3
End Enum

Friend Enum ThermalResistanceEnum
    Inside = 1
    Outside = 6
    Soil = 6
End Enum

Friend Enum ePipeLayers
    Conductivity_Pipe = 2
End Enum

''' <summary>HeatTransferResistance.ConductivitySourceType: 0 a value the user entered, 1 taken or calculated.</summary>
Friend Enum ConductivitySourceEnum
    HC_UserSpecified = 0
    HC_SpecifyCalculate = 1
End Enum

Friend Enum ConductivitySourceTypeEnum
    User = 0
    MST = 1
End Enum

Friend Enum ConvocationSourceBasis
    Specified = 0
End Enum

''' <summary>Pipe_Cls.WavespeedSource: 0 user specified, 1 calculated by the solver.</summary>
Friend Enum WavespeedBasis
    Specified = 0
End Enum

Friend Enum PipeWavespeedSource
    LookupSolver = 1
End Enum

''' <summary>Pipe_Cls.ShowInOutput and ShowInModelData.</summary>
Friend Enum DisplayOptionsEnum
    Show = -1
    DontShow = 0
    None = 1
End Enum

Friend Enum OnOffEnum
    optOn = -1
    optOff = 0
End Enum

''' <summary>Pipe_Cls.OptimizeFlag: sizing and costing level.</summary>
Friend Enum OptimizeFlagEnum
    NotOptimized = 0
    CO_IsOptimizeDependentCase = 1
    CO_ComputeCostOnly = 2
    CalculatedSolve = 2
    CO_CostOptimizationEnabled = 3
    FastOptimization = 3
    CO_UseAsSizeCase = 5
    FullOptimization = 5
End Enum

''' <summary>Sizing flags of pipes tied to another pipe through LinkData: dependent and sized.</summary>
Friend Enum optimizeDistributionEnum
    optOption1 = 1
    optOption3 = 5
End Enum

''' <summary>Pipe_Cls.RestraintType. The three enums below give one code the same number.</summary>
Friend Enum RestraintTypeEnum
    UnRestrained = 0
End Enum

Friend Enum RestraintTypes
    BuriedPipe = 1
    ZBracesAndAnchors = 2
    AnchorsOnly = 3
    BuriedPipeSpecifyPercent = 4
End Enum

Friend Enum Restraint_Types
    Soil_Rigid_Burial = 1
    Soil_Rigid = 2
    Soil_Rigid_Stiffen = 3
    Soil_Weak = 4
End Enum

''' <summary>SystemData.VariableProperties.</summary>
Friend Enum VariableDataEnum
    VariableByPressure = 1
End Enum

Friend Enum GSCvariableEnum
    GSCvarDesignFactor = 1
    GSCvarepsorRoughnessorDesignFactor = 2
    GSCvarInsulationThickness = 3
    GSCvarScalingFactor = 4
End Enum

Friend Enum SolutionMethodEnum
    smIsothermal = 1
End Enum

''' <summary>A junction's event time flag: values from this one on are event-driven transients.</summary>
Friend Enum TransientTypeEnum
    TransientTypeSingleEvent = 1
End Enum

''' <summary>Unit families of ParameterData.PreferredUnits used for pipe defaults.</summary>
Friend Enum PreferredUnitSystem
    Pipe_Cls_ServiceUnit = 2
    Pipe_Cls_CostMultiplierUnit = 9
End Enum

''' <summary>Pipe_Cls.ReferencePressureLocation: 1 upstream end, other values downstream.</summary>
Friend Enum PipeReferencePressureLocation
    Start = 1
End Enum

Friend Enum PipeSegmentLengthDisplayType
    AutoLine = 0
End Enum

''' <summary>Pipe_Cls.ShowNameNum bits: 1 number, 2 name, 4 size, 8 schedule.</summary>
Friend Enum PropertyGridNameNumber
    isNameNumber = 3
End Enum

''' <summary>Pipe_Cls.TransientOutputType: 0 every section, 1 end points (Pipe_Cls.TransientOutputSection).</summary>
Friend Enum TransientOutputTypeEnum
    SteadyOrTransientData = 0
    optTransientOutputTypeConstant = 1
End Enum

''' <summary>Radial wall temperatures written per section to the transient output file.</summary>
Friend Enum PipeRadialTempModeEnum
    Radial1PhaseNodePipeTempMode = 0
    Radial1PhaseSurfMidTempMode = 1
    Radial1PhaseBulkMode = 2
End Enum

''' <summary>
''' Choices of the global-edit grid's combo boxes (Pipe_Mod.GetGEPipeGridComboListText gives the
''' text of each). The heat-transfer rows also use 1 (replace all the layer's data), 2 (apply
''' the layer only where it is not applied) and 10 (change the conductivity).
''' </summary>
Friend Enum geDialComboEnum
    DialRadioReplaceCombo = 0
    DialRadioModifyCombo = 3
    DialRadioRemoveCombo = 4
    DialFlxConvAdjCombo = 5
    DialChkInsulationApply = 6
    DialCmbInsApplyRatio = 7
    DialCmbInsThicknessCombo = 8
    DialCmbPipeThicknessCombo = 9
    DialChkInitialFlowApply = 11
    DialInsConstCombo = 12
    DialUpdateVersion = 13
    DialRemoveAlert = 14
End Enum

''' <summary>Combo types of the global-edit grid's heat-transfer rows (Pipe_Cls.FillEditGrid).</summary>
Friend Enum geEditGridComboBoxesEnum
    gePipeHTFluidInternalCombo = 8
    gePipeHTPipeWallCombo = 9
    gePipeHTExternalCombo = 10
    gePipeHTInsulation1Combo = 11
    gePipeHTInsulation2Combo = 12
    gePipeHTInsulation3Combo = 13
    gePipeHTExternalBuriedCombo = 15
End Enum

''' <summary>A convection coefficient not entered (the value a new pipe starts with).</summary>
Friend Enum OptionllyShownValueEnum
    IsCurrentlyBlank = -1
End Enum

''' <summary>Internal convection correlations (HeatTransferResistance(1).ConvectionCoeff when calculated).</summary>
Friend Enum pipeIntConvectionEnum
    pipeIntConvectionDittusBoelter = 0
    pipeIntConvectionGnielinski = 1
End Enum

Friend Enum equivLengthFittingTypeEnum
    equivLengthFittingTypeUserAdded = 0
    equivLengthFittingTypeElbow = 1
    equivLengthFittingTypeTee = 2
    equivLengthFittingTypeValve = 3
End Enum

Friend Enum equivLengthLossTypeElbowEnum
    equivLengthLossTypeElbow_Large_Screwed = 1
    equivLengthLossTypeElbow_90_Reg_Welded = 2
    equivLengthLossTypeElbow_45_Reg_Flanged = 3
End Enum

Friend Enum equivLengthLossTypeValveEnum
    equivLengthLossTypeValve_Gate_Fullopen = 1
    equivLengthLossTypeValve_Glove_Wide_Open = 2
    equivLengthLossTypeValve_Plug_Cock_90Degree = 3
End Enum

Partial Module GlobalDeclarations

    ''' <summary>Pipe_Cls.Geometry codes as the global-edit grid names them.</summary>
    Friend Enum PipeGeoTyp
        pgeoCircularDuct = 0
        pcgeoAnnular = 1
        pgeoRectangular = 2
        pgeoCoiled = 3
        pgeoDuct = 4
    End Enum

End Module
