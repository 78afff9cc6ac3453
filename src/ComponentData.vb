''' <summary>
''' The open model's data: settings, system and fluid data, the transient control, the libraries
''' (fittings, pipe materials, insulations), the scenarios and tag register, and the design-alert
''' manager.
''' </summary>
Module ComponentData

    Friend GasTranSettings As New SolverGasTranSettings
    Friend SectioningData As SectioningProperties
    Friend TransientControl As TransientControlStyle
    Friend GeneralPref As GeneralPrefStyle
    Friend SystemData As New SystemProperties
    Friend ScenarioMgr As New ScenarioManager
    Friend PFAParameters As PFAParamsStruct
    Friend ParameterData As New ParameterPreferences
    Friend OutputData As New OutputPreferences
    Friend WorkspacePref As New WorkspacePreferences
    Friend SolutionData As New SolutionInfo
    Friend PipeTagRegister As New TagRegister
    Friend AddLossMgr As New AddLossManager
    Friend DesignAlertMgr As New DesignAlertMgr_Cls
    Friend AnnotationMgr As New AnnotationManager
    ''' <summary>Design-alert IDs of older files that were converted: old ID to the IDs of the sets made from it.</summary>
    Friend ConvertedAlertIDs As New Dictionary(Of Integer, List(Of Integer))
    ''' <summary>Cost and resistance databases, 1-based (entry 0 unused).</summary>
    Friend DatabaseObj As New List(Of DatabaseInfo) From {Nothing}
    ''' <summary>The pipe material library, 1-based (entry 0 unused).</summary>
    Friend PipeMaterialList As List(Of PipeMaterial) = BuildPipeMaterialLibrary()
    ''' <summary>The insulation library, 1-based (entry 0 unused).</summary>
    Friend CustomInsulationObj As List(Of MaterialPropertyData) = BuildInsulationLibrary()
    ''' <summary>Undefined objects per model checklist category (1 = pipes), kept by SetModelDefinedStatus.</summary>
    Friend NumUndefinedInCategory As New Dictionary(Of Integer, Integer)

    ''' <summary>Output-parameter tables: how each transient output parameter is archived (1-based).</summary>
    Friend PipeOutputParams() As OutputParamInfo = BuildOutputParams(196, {1, 32}, {56, 57}, {}, {27, 28, 29}, {123, 126})
    Friend JctOutputParams() As OutputParamInfo = BuildOutputParams(69, {1, 15}, {31, 31}, {}, {}, {32, 32})
    Friend PumpSumOutputParams() As OutputParamInfo = BuildOutputParams(55, {1, 6}, {}, {}, {}, {})
    Friend ValveSumOutputParams() As OutputParamInfo = BuildOutputParams(26, {1, 5}, {}, {}, {}, {})
    Friend HexSumOutputParams() As OutputParamInfo = BuildOutputParams(22, {1, 5}, {}, {}, {}, {})
    Friend TankSumOutputParams() As OutputParamInfo = BuildOutputParams(16, {1, 5}, {}, {}, {}, {})
    Friend PipeHTOutputParams() As OutputParamInfo = BuildOutputParams(30, {}, {}, {1, 4}, {}, {})
    Friend PipeOptOutputParams() As OutputParamInfo = BuildOutputParams(19, {4, 4}, {}, {}, {}, {})

    Friend Enum objtypesEnum
        ' Junction objects carry their junction type number (JunctionCommon.JctType), so
        ' NumberOfComponentTypes counts them directly. The valve entries match the valve types the
        ' output file lists (8, 9, 10, 21, and 27 twice).
        objtypeTank = 2
        objtypePRV = 8
        objtypeControlValve = 9
        objtypeCheckValve = 10
        objtypeHeatEx = 15
        objtypePump = 17
        objtypeReliefValve = 21
        objtypePRVReliefCV = 21
        objtypeSafetyValve = 27
        ' Other objects
        objtypePipe = 100
        objtypeJct = 101
        objtypeAddLoss = 102
        objtypeForceSet = 103
        objtypePumpSummary = 104
        objtypeValveSummary = 105
        objtypeHexSummary = 106
        objtypeTankSummary = 107
    End Enum

    ''' <summary>
    ''' Where fluid properties come from (SystemData.DatabaseSource): the outside libraries (AFT 2,
    ''' the Chempak based library; Refprop 6; CoolProp 9) or the program's own gas model (XStream).
    ''' </summary>
    Friend Enum DataFluidModel
        AFT = 2
        Refprop = 6
        XStream = 8
        CoolProp = 9
    End Enum

    ''' <summary>Equation of state of the program's own gas model (SystemData.StateModel).</summary>
    Friend Enum StateModelEnum
        StateModelIdealGas = 0
        StateModelThreeParameter = 1
        StateModelRedlichKwong = 2
        StateModelSoave_RedlichKwong = 3
        StateModelPengRobinson = 4
        ''' <summary>Properties interpolated from a table.</summary>
        StateModelTable = 5
    End Enum

    ''' <summary>Junction-type numbers of the summary output tables.</summary>
    Friend Enum ComponentTypeIndex
        Tank = 2
    End Enum

    ''' <summary>
    ''' Design-alert parameters. Pipe codes follow the pipe output codes older files store (10 static
    ''' pressure, 13 stagnation pressure, 4 mass flow, 34/37 temperatures, 140/141 EGL/HGL, 44 is
    ''' the stagnation enthalpy); the other object types have their own ranges.
    ''' </summary>
    Friend Enum dalertTypeEnum
        ' Pipe stations
        dalertFlowUp = 4
        dalertFlowDn = 5
        dalertFlowUpAbs = 6
        dalertPStatSec = 10
        dalertPStagSec = 13
        dalertTStatSec = 34
        dalertTStagSec = 37
        dalertEnthalpyStatSec = 43
        dalertSlurryVoid = -38
        dalertPStagSecInHt = 140
        dalertPStatSecInHt = 141
        dalertUSquaredL = 150
        ' Junctions
        dalertPdrop = 201
        dalertPstat = 202
        dalertPstag = 203
        dalertPBackDnJct = 204
        dalertPdropAmb = 205
        dalertPdropAmbStag = 206
        dalertPstagInHt = 207
        dalertPstatInHt = 208
        dalertPstagUpInHt = 209
        dalertPBackDnInHt = 210
        ' Pump summary
        dalertPump_dPEnd = 301
        dalertPump_dPAmb = 302
        dalertFlow = 303
        dalertFlowAbs = 304
        dalertPump_RPM = 305
        dalertPumpUpSta = 306
        dalertPumpDnSta = 307
        dalertPumpUpStag = 308
        dalertPumpDnStag = 309
        ' Valve summary
        dalertValve_dPEnd = 401
        dalertValve_dPAmb = 402
        dalertValveCv = 403
        dalertValveKv = 404
        dalertValveK = 405
        dalertValveOpenPct = 406
        dalertValveArea = 407
        dalertValveFlow = 408
        dalertValveFlowAbs = 409
        dalertValvePStatUp = 410
        dalertValvePStagDn = 411
        dalertEnd_By_Pass_Valve_Active = 412
        dalertEnd_By_Pass_Valve_Normal = 413
        dalertDG1_By_Pass_Valve_Active = 414
        dalertDG1_By_Pass_Valve_Normal = 415
        dalertDG2_By_Pass_Valve_Active = 416
        dalertDG2_By_Pass_Valve_Normal = 417
        ' Heat exchanger summary
        dalertHex_dP = 501
        dalertHex_Flow = 502
        dalertHex_TStat = 503
        dalertHex_TStat2 = 504
        dalertHex_UT = 505
        dalertHex_QOT = 506
        dalertHex_Requested_TOut = 507
        ' Force sets
        dalertModForce_Absolute = 601
        dalertModForce_Positive = 602
        dalertModForce_Negative = 603
    End Enum

    Friend Enum OutputParamGroupEnum
        paramGroupPipeSpecial
    End Enum

    Friend Enum ChangeParamsEnum
        prmPipeAmbTemp
        prmPipeAmbVelocity
        prmPipeAnnularID
        prmPipeAnnularOD
        prmPipeBuriedDepth
        prmPipeDesignFct
        prmPipeDesignFctAddLoss
        prmPipeDesignFctHT
        prmPipeDuctHeight
        prmPipeDuctWidth
        prmPipeFlowArea
        prmPipeHeatFlux
        prmPipeHeatRate
        prmPipeID
        prmPipeInitialGuessFlowrate
        prmPipeLength
        prmPipeMaterial
        prmPipeModElasticity
        prmPipeName
        prmPipeNominalSizeInc
        prmPipeNominalSizeSet
        prmPipeNominalTypeSet
        prmPipeOptLevel
        prmPipePoissonRatio
        prmPipeRoughnessValue
        prmPipeScaleFactor
        prmPipeSoilTemp
        prmPipeSpecialCond
        prmPipeSpecifiedLoss
        prmPipeUserExtConvectionCoeff
        prmPipeUserIntConvectionCoeff
        prmPipeUserWavespeed
        prmPipeWallThickness
        prmPipeWetPerim
    End Enum

    Friend Enum ChangeCodeEnum
        chngSet
        chngIncrement
        chngScale
    End Enum

    ''' <summary>When a checkpoint option writes its checkpoint: never, at once, or only if the run ends in an error or cancel.</summary>
    Friend Enum CheckpointDiagFreq
        Never = 0
        Always = 1
        OnError = 2
    End Enum

    ''' <summary>Cavitation models (TransientControl.CavitationModel).</summary>
    Friend Enum CavitationEnum
        None = 0
        DiscreteGasVapor = 2
    End Enum

    ''' <summary>The cavitation model an output file was written with (0 none).</summary>
    Friend Enum DynamicCavitationEnum
        None = 0
    End Enum

    ''' <summary>Time differencing of the transient terms; backward differencing stores its tank terms in the output file.</summary>
    Friend Enum DiffMethodType
        DiffForward = 0
        DiffBackward = 1
    End Enum

    Friend Enum pfacutofftypeEnum
        pfacutofftypeUser = 0
        pfacutofftypePDPump = 1
    End Enum

    Friend Enum pfapulsemagnitudetypeEnum
        pfapulsemagnitudetypeFlow2X = 0
        pfapulsemagnitudetypeUser = 1
    End Enum

    Friend Enum PFAPulseSourceEnum
        PFAPulseSourceOther = 0
        PFAPulseSourcePDPump = 1
    End Enum

    ''' <summary>How a transient output parameter is kept in the output file.</summary>
    Friend Enum archivelevelEnum
        archivelevelNone = 0
        archivelevelAlways = 1
        archivelevelVarProps = 2
        archivelevelHeatTransfer = 3
        archivelevelXTS = 4
        archivelevelStaticArea = 5
    End Enum

    Friend Structure PFAParamsStruct
        Friend PulsationFrequencyAnalysisMode As GlobalDeclarations.pulsationFreqAnalysisModeEnum
        Friend UsePulsationSteadying As Boolean
        Friend IsReciprocatingCompressorAnalysis As Boolean
        Friend EvaluatingAPI618 As Boolean
        ''' <summary>Cutoff frequency, Hz; -1 when not set.</summary>
        Friend PFACutoffFrequency As Double
        Friend PFACutoffFequencyType As pfacutofftypeEnum
        Friend MinNumFequencySamples As Integer
        Friend PFAUseFiltering As Boolean
        Friend PFAFilterOrder As Integer
        Friend PFAFilterRipple As Double
        Friend PFAGraphFrequencyResolution As String
        Friend PFAPulseSource As PFAPulseSourceEnum
        Friend PFAPulseLocationTag As Integer
        Friend PFAPulseMagnitudeType As pfapulsemagnitudetypeEnum
        Friend PFAPulseMagnitudeValue As Single
        Friend PFAUserPulseMagnitudeValue As Single
        Friend PFAPulseMagnitudeUnits As String
        Friend PFAPulseStartTime As Single
        Friend PFAPulseStartTimeUnits As String
        ''' <summary>Pump speed, rpm; PFAPumpSpeedBuffer is a percentage added for the cutoff.</summary>
        Friend PFAPumpSpeed As Single
        Friend PFAPumpSpeedBuffer As Single
        Friend PFAPumpNumHeads As Integer
        Friend PFAScenarioRPM As Single
        Friend PFAPumpBore As Single
        Friend PFAPumpBoreUnits As String
        Friend PFAPumpStroke As Single
        Friend PFAPumpStrokeUnits As String
        Friend PFAPumpRodLength As Single
        Friend PFAPumpRodLengthUnits As String
        ''' <summary>Piston rod diameter; the crank end's area is the bore's less the rod's.</summary>
        Friend PFAPumpRodDiameter As Single
        Friend PFAPumpRodDiameterUnits As String
        ''' <summary>Clearance volume, percent of the swept volume.</summary>
        Friend PFAPumpClearance As Single
        Friend PFAPumpClearanceUnits As String
        Friend PFAPumpMinRPM As Single
        Friend PFAPumpMinRPMUnits As String
        Friend PFAPumpSuctionPress As Single
        Friend PFAPumpSuctionPressUnits As String
        Friend PFAPumpDischargePress As Single
        Friend PFAPumpDischargePressUnits As String
        Friend PFAStepsToEliminateWHTransients As Integer
        Friend RevolutionsOrStepsPerSettlingBlock As Integer
        Friend MaximumSettlingBlocks As Integer
        Friend SuccessiveSettlingBlocksRequired As Integer
        Friend AllowedMismatchAvgPressure_Absolute As Double
        Friend AllowedMismatchAvgPressure_Absolute_Units As String
        Friend AllowedMismatchAvgPressure_Relative As Double
        Friend AllowedMismatchAvgPressure_ToleranceType As SolverGasTranSettings.ToleranceType
        ''' <summary>Index of the junction the pulse is applied at (PFAPulseLocationTag is its tag).</summary>
        Friend PFAPulseLocationJctIndex As Integer
        ''' <summary>Tag of the reciprocating compressor analysed (-1 none).</summary>
        Friend ReciprocatingCompressorTag As Integer
        Friend PFAFilterType As Integer
        ''' <summary>The model's last pulsation summary succeeded.</summary>
        Friend PulsationSummarySuccessful_xStream As Boolean
    End Structure

    Friend Structure SectioningProperties
        Friend MaxTempEst As Single
        Friend MaxtempEst_Units As String
        Friend TimeStep As Single
        Friend OutputResolution As SolverGasTranSettings.OutputResolutionEnum
        ''' <summary>Radial thermal nodes per pipe wall or insulation layer.</summary>
        Friend RadialNodesPerLayer As Integer
    End Structure

    Friend Structure TransientControlStyle
        Friend StartTimeSeconds As Single
        Friend StopTimeSeconds As Single
        Friend StopTime As Single
        Friend TimeUnits As String
        Friend TimeStep As Single
        Friend TimeStepSeconds As Single
        Friend TimeStepUnits As String
        Friend Frequency As Integer
        Friend TotalTimeSteps As Long
        ''' <summary>CavitationEnum value; 0 none.</summary>
        Friend CavitationModel As Integer
        Friend DifferenceMethod As DiffMethodType
        Friend UseDirectOverallReactionMethod As Boolean
        Friend CheckpointCreateAtTimeOpt As CheckpointDiagFreq
        Friend CheckpointCreateAtStepOpt As CheckpointDiagFreq
        Friend CheckpointCreateAtPeriodicStepOpt As CheckpointDiagFreq
        Friend CheckpointCreateForFinalStepsOpt As CheckpointDiagFreq
        ''' <summary>Wall-clock time of the at-time checkpoint, in CheckpointSpecifiedTimeUnits.</summary>
        Friend CheckpointSpecifiedTime As Single
        Friend CheckpointSpecifiedTimeUnits As String
        Friend CheckpointSpecifiedStep As Integer
        ''' <summary>Steps between periodic checkpoints; must be above 0 while that option is on.</summary>
        Friend CheckpointSpecifiedStepInterval As Integer
        ''' <summary>How many of the last steps the final-steps option keeps.</summary>
        Friend CheckpointSpecifiedFinalStepCount As Integer
        ''' <summary>The most OnError checkpoints kept (the latest); 0 keeps all.</summary>
        Friend CheckpointOnErrorFileLimit As Integer
        Friend CheckpointWriteAtEndOfRun As Boolean
        ''' <summary>Start time in TimeUnits (StartTimeSeconds in seconds).</summary>
        Friend StartTime As Single
        ''' <summary>Discrete gas cavity model: the PSI weighting and the initial void fraction at its reference pressure.</summary>
        Friend PSI As Single
        Friend VoidFraction As Single
        Friend VoidFractionReferencePressure As Single
        Friend VoidFractionReferencePressureUnits As String
        Friend TransientFrictionModel As GlobalDeclarations.transientFrictionModelEnum
    End Structure

    ''' <summary>The user's program preferences.</summary>
    Friend Structure GeneralPrefStyle
        Friend AutoSaveMinutes As Integer
        ''' <summary>Auto-save on (nonzero) or off; a transient run turns it off while it runs.</summary>
        Friend AutoSave As Integer
        ''' <summary>Movie format the animation is saved in last ("MP4" or "WMV").</summary>
        Friend GraphAnimationFilePreference As String
        ''' <summary>The Visual Report window is shown (Output > Visual Report) or hidden (its hide link).</summary>
        Friend ShowVisualReportWindow As Boolean
    End Structure

    ''' <summary>How one transient output parameter is archived.</summary>
    Friend Structure OutputParamInfo
        Friend ArchiveTransient As archivelevelEnum
    End Structure

    ''' <summary>Display settings of one summary output column.</summary>
    Friend Class OutputDisplayItem
        Friend OutputDisplayUnits As String = ""
    End Class

    Friend Class SystemProperties
        Friend DatabaseSource As DataFluidModel = DataFluidModel.XStream
        Friend StateModel As StateModelEnum = StateModelEnum.StateModelIdealGas
        ''' <summary>Ambient pressure, psia.</summary>
        Friend PAmbientPSIA As Single = 14.6959F
        Friend AmbientPressureVariation As GlobalDeclarations.AmbientPressureVariationEnum
        Friend AmbientPressSubZeroDenity_Lbm_p_ft3 As Single
        ''' <summary>Ambient pressure against elevation (X elevation, Y pressure) when AmbientPressureVariation is UseTable.</summary>
        Friend AmbientPressureTable As New RawDataSet
        ''' <summary>Gravitational acceleration in g's (1 at standard gravity).</summary>
        Friend Gravity As Single = 1
        ''' <summary>0 constant properties, 1 variable with pressure, 3 per-pipe fluids.</summary>
        Friend VariableProperties As Integer
        Friend ViscosityData As New ViscosityModel
        ''' <summary>alternateLossMethodEnum of files of older versions.</summary>
        Friend AltLossFactorMethod_DEAD As Integer
        ''' <summary>1-based; the model's fluid is ProjectFluid(1).</summary>
        Friend ProjectFluid() As Fluid = {Nothing, New Fluid}
        ''' <summary>Units the ambient pressure is shown in; AmbientPressure is PAmbientPSIA in them.</summary>
        Friend AmbientPressureUnits As String = "atm"
        Friend AmbientPressSubZeroDensityUnits As String = "lbm/ft3"
        ''' <summary>Reynolds numbers up to which the flow is laminar and from which it is turbulent.</summary>
        Friend ReTransLam As Single = 2300
        Friend ReTransTurb As Single = 4000
        ''' <summary>1 mole fractions, 2 mass fractions (library mixtures).</summary>
        Friend FractionUnitsType As Integer = 1

        Friend Property AmbientPressure As Single
            Get
                Return CSng(Units_Mod.ConvertPressure(PAmbientPSIA, "psia", AmbientPressureUnits, PAmbientPSIA))
            End Get
            Set(ByVal value As Single)
                PAmbientPSIA = CSng(Units_Mod.ConvertPressure(value, AmbientPressureUnits, "psia", PAmbientPSIA))
            End Set
        End Property

        ''' <summary>Density of the air below zero elevation in AmbientPressSubZeroDensityUnits.</summary>
        Friend Property AmbientPressSubZeroDensity As Single
            Get
                Return CSng(AmbientPressSubZeroDenity_Lbm_p_ft3 * Units_Mod.GetConversionFactor(8, "lbm/ft3", AmbientPressSubZeroDensityUnits))
            End Get
            Set(ByVal value As Single)
                AmbientPressSubZeroDenity_Lbm_p_ft3 = CSng(value * Units_Mod.GetConversionFactor(8, AmbientPressSubZeroDensityUnits, "lbm/ft3"))
            End Set
        End Property

        Friend ReadOnly Property NumberOfProjectFluids As Integer
            Get
                Return ProjectFluid.Length - 1
            End Get
        End Property

        ''' <summary>
        ''' Copies Source's values of one Analysis Setup section (EnvironmentalProperties: the ambient
        ''' pressure and its variation, gravity and the Reynolds limits; ALL_SECTIONS_IN_GROUP: every
        ''' value). With NewTable the ambient pressure table is copied into a table of this object's
        ''' own, else the two share Source's table.
        ''' </summary>
        Friend Sub CopyMeFrom(ByVal Source As SystemProperties, ByVal Part As AnalysisSetup.Section, ByVal NewTable As Boolean)
            If Source Is Nothing Then Exit Sub
            If Part = AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP Then
                DatabaseSource = Source.DatabaseSource
                StateModel = Source.StateModel
                VariableProperties = Source.VariableProperties
                ViscosityData = Source.ViscosityData
                AltLossFactorMethod_DEAD = Source.AltLossFactorMethod_DEAD
                ProjectFluid = Source.ProjectFluid
                FractionUnitsType = Source.FractionUnitsType
            End If
            If Part = AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP Or Part = AnalysisSetup.Section.EnvironmentalProperties Then
                PAmbientPSIA = Source.PAmbientPSIA
                AmbientPressureUnits = Source.AmbientPressureUnits
                AmbientPressureVariation = Source.AmbientPressureVariation
                AmbientPressSubZeroDenity_Lbm_p_ft3 = Source.AmbientPressSubZeroDenity_Lbm_p_ft3
                AmbientPressSubZeroDensityUnits = Source.AmbientPressSubZeroDensityUnits
                If NewTable Then
                    AmbientPressureTable = New RawDataSet
                    AmbientPressureTable.CopyMeFrom(Source.AmbientPressureTable)
                Else
                    AmbientPressureTable = Source.AmbientPressureTable
                End If
                Gravity = Source.Gravity
                ReTransLam = Source.ReTransLam
                ReTransTurb = Source.ReTransTurb
            End If
        End Sub
    End Class

    ''' <summary>Preferred units and input defaults.</summary>
    Friend Class ParameterPreferences
        ''' <summary>Preferred display units by unit family (Units_Mod family numbers).</summary>
        Friend PreferredUnits() As String = DefaultPreferredUnits()
        ''' <summary>True when SI units are the defaults.</summary>
        Friend SIDefault As Boolean
        Friend DefaultElevation As Single
        Friend DefaultElevationUnits As String = "feet"
        Friend DesignFactorPipe As Single = 1
        Friend DesignFactorPipeLosses As Single = 1
        Friend DesignFactorHeatTransfer As Single = 1
        ''' <summary>Roughness type new pipes take (0 absolute roughness).</summary>
        Friend LossType As Integer
        ''' <summary>Reference pressure type new pipes take (0 stagnation, 1 static).</summary>
        Friend PressureType As Integer

        Private Shared Function DefaultPreferredUnits() As String()
            Dim U(43) As String
            For i As Integer = 0 To U.Length - 1
                U(i) = ""
            Next
            U(0) = "feet" : U(1) = "ft2" : U(3) = "feet/sec" : U(4) = "ft3/sec" : U(5) = "lbm/sec"
            U(6) = "psia" : U(7) = "deg. F" : U(8) = "lbm/ft3" : U(10) = "inches" : U(11) = "psid"
            U(12) = "psia" : U(14) = "Btu/hr-ft2" : U(15) = "Btu/hr-ft-R" : U(17) = "Btu/hr-ft2-R"
            U(18) = "s2/ft5" : U(19) = "lbm/ft-sec" : U(22) = "Percent" : U(24) = "seconds" : U(25) = "Btu/s"
            U(26) = "deg. R" : U(43) = "Btu/hr-ft"
            Return U
        End Function
    End Class

    Friend Class OutputPreferences
        ''' <summary>Significant digits of numbers shown (at least 1).</summary>
        Friend Digits As Integer = 4
        Friend ShowJctConnectors As Boolean
        ''' <summary>Display units of the tank summary columns, in display order (0-based).</summary>
        Friend DisplayOrderTankSum() As OutputDisplayItem = BuildDisplayItems(16)
        ''' <summary>Force outputs include the friction and the momentum parts (see GetForceIncludeIndexFromOutputCtrl).</summary>
        Friend ForceIncludeFriction As Boolean
        Friend ForceIncludeMomentum As Boolean

        ''' <summary>True when the active scenario has a transient output file.</summary>
        Friend ReadOnly Property IsThereOutput As Boolean
            Get
                Dim FullPath As String = ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath
                Return FullPath <> "" AndAlso IO.File.Exists(FullPath)
            End Get
        End Property

        Private Shared Function BuildDisplayItems(ByVal Count As Integer) As OutputDisplayItem()
            Dim Items(Count - 1) As OutputDisplayItem
            For i As Integer = 0 To Count - 1
                Items(i) = New OutputDisplayItem
            Next
            Return Items
        End Function
    End Class

    Friend Class WorkspacePreferences
        ''' <summary>What pipe labels show: 0 nothing, 1 number, 2 name, 3 both.</summary>
        Friend ShowNameNum As Integer = 1
        Friend UndefinedColor As Color = Color.Red
        Friend PipeLabelColor As Color = Color.Black
        Friend ClosedJctColor As Color = Color.Red
        Friend WkspFont As New Font("Arial", 8)
        Friend UseClosedSymbols As Boolean = True
        Friend ClosedPipeSymbol As String = "X"
        ''' <summary>Label symbols of goal-seek variables and goals, and of pipes with fittings; " " shows none.</summary>
        Friend GSCVariable As String = "V"
        Friend GSCGoal As String = "G"
        Friend PipeFittingSymbol As String = "F"
        ''' <summary>Largest and smallest pipe diameter of the model, feet (the drawing scales pipe widths by them).</summary>
        Friend MaxDiameter As Single
        Friend MinDiameter As Single
    End Class

    ''' <summary>Steady solution control.</summary>
    Friend Class SolutionInfo
        ''' <summary>SolutionMethodEnum value.</summary>
        Friend SolutionMethod As Integer
        Friend UsePipeIsothermalWhenAvailable As Boolean
        Friend IsothermalTemperatureDegR As Double
        ''' <summary>Thermal sections new pipes take.</summary>
        Friend NumPipeThermSections As Integer = 1
        ''' <summary>Thermal sections of heat exchangers.</summary>
        Friend NumHEXThermSections As Integer = 10
        ''' <summary>Pipe increments: a count of segments (LengthSegmentUnits "None") or a length, and the largest Mach change.</summary>
        Friend LengthSegments As Single = 10
        Friend LengthSegmentUnits As String = "None"
        Friend MachSize As Single = 0.01
        Friend IsothermalTemperatureUnits As String = "deg. R"
        ''' <summary>Convergence: 0 absolute, 1 relative, 2 both, for pressure, temperature/enthalpy and flow.</summary>
        Friend PressureType As Integer = 1
        Friend RelPressure As Single = 0.0001
        Friend AbsPressure As Single = 0.0001
        Friend TemperatureEnthalpyType As Integer = 1
        Friend RelTemperatureEnthalpy As Single = 0.0001
        Friend AbsTemperatureEnthalpy As Single = 0.0001
        Friend FlowType As Integer = 1
        Friend RelFlow As Single = 0.0001
        Friend AbsFlow As Single = 0.0001
        ''' <summary>0 automatic relaxation, 1 the factors below.</summary>
        Friend RelaxationType As Integer
        Friend FlowRelaxation As Single = 1
        Friend PressureRelaxation As Single = 0.5
        Friend ResistanceRelaxation As Single = 1
        Friend MaxIterations As Integer = 50000
        Friend MaxIterBetweenFlowChangeLowering As Integer = 2500
        Friend Max_Local_Iterations As Integer = 200
        ''' <summary>Pressure and temperature limits of the solution; -10000 is not set.</summary>
        Friend MaxPressureLimit As Single = -10000
        Friend MinPressureLimit As Single = -10000
        Friend MaxTemperatureLimit As Single = -10000
        Friend MinTemperatureLimit As Single = -10000
        Friend MaxMinPressureLimitUnits As String = "None"
        Friend MaxMinTemperatureLimitUnits As String = "None"
        Friend EnergyBalance As Boolean = True
        Friend FlowBalance As Boolean = True
        Friend CheckRelaxResistance As Boolean = True
        Friend ResistanceTol As Single = 0.001
        Friend DisableEnthalpyMatchLogic As Boolean
        Friend UseImprovedStagStaticMethod As Boolean
        Friend PressureMinAllowed As Single = 0.0001

        ''' <summary>The groups of settings GetSolutionControlParameterValue describes.</summary>
        Friend Enum SolutionControlParameterID
            SysPropIDSolutionMethod
            SysPropIDTolerance
            SysPropIDGeneral
        End Enum

        Friend Sub CopyMeFrom(ByVal Source As SolutionInfo)
            If Source Is Nothing Then Exit Sub
            For Each F As Reflection.FieldInfo In GetType(SolutionInfo).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                F.SetValue(Me, F.GetValue(Source))
            Next
        End Sub

        ''' <summary>One group of the settings as text, its items on separate lines (MultiLine) or separated by "; ".</summary>
        Friend Function GetSolutionControlParameterValue(ByVal ID As SolutionControlParameterID, ByVal MultiLine As Boolean) As String
            Dim Items As New List(Of String)
            Select Case ID
                Case SolutionControlParameterID.SysPropIDSolutionMethod
                    Items.Add("Method " & SolutionMethod)
                    If SolutionMethod = 7 Then Items.Add("Isothermal Temperature = " & IsothermalTemperatureDegR & " deg. R")
                Case SolutionControlParameterID.SysPropIDTolerance
                    Items.Add(ToleranceText("Pressure", PressureType, RelPressure, AbsPressure))
                    Items.Add(ToleranceText("Temperature/Enthalpy", TemperatureEnthalpyType, RelTemperatureEnthalpy, AbsTemperatureEnthalpy))
                    Items.Add(ToleranceText("Flow", FlowType, RelFlow, AbsFlow))
                Case SolutionControlParameterID.SysPropIDGeneral
                    If RelaxationType = 1 Then
                        Items.Add("Relaxation: Flow = " & FlowRelaxation & ", Pressure = " & PressureRelaxation & ", Resistance = " & ResistanceRelaxation)
                    Else
                        Items.Add("Relaxation: Automatic")
                    End If
                    Items.Add("Maximum Iterations = " & MaxIterations)
                    Items.Add("Iterations Between Flow Relaxation Changes = " & MaxIterBetweenFlowChangeLowering)
                    Items.Add("Maximum Local Iterations = " & Max_Local_Iterations)
            End Select
            Return String.Join(If(MultiLine, vbNewLine, "; "), Items)
        End Function

        Private Shared Function ToleranceText(ByVal Name As String, ByVal ToleranceType As Integer, ByVal Relative As Single, ByVal Absolute As Single) As String
            Select Case ToleranceType
                Case 0 : Return Name & ": Absolute " & Absolute
                Case 1 : Return Name & ": Relative " & Relative
                Case Else : Return Name & ": Relative " & Relative & " and Absolute " & Absolute
            End Select
        End Function
    End Class

    ''' <summary>A cost or resistance database the model is connected to.</summary>
    Friend Class DatabaseInfo
        Friend Description As String = ""
        ''' <summary>The kinds of data (DatabaseType_enum values) the model takes from this database.</summary>
        Friend ConnectedFields As New HashSet(Of Integer)

        Friend Function IsDBFieldConnected(ByVal DBType As Integer) As Boolean
            Return ConnectedFields.Contains(DBType)
        End Function
    End Class

#Region "Scenarios and tags"

    ''' <summary>One scenario: its place in the scenario tree, its objects and its transient output file.</summary>
    Friend Class ScenarioInfo
        ''' <summary>Path in the scenario tree, parents first, joined by "\".</summary>
        Friend FullPath As String = "Base Scenario"
        ''' <summary>0 an ordinary scenario, 1 a scenario that only holds others.</summary>
        Friend ScenarioTypeFlag As Integer
        ''' <summary>Name of the transient output file, in the model's folder; "" when none.</summary>
        Friend TransientOutputFileName As String = ""
        ''' <summary>Pipes and junctions in the scenario: tag to name.</summary>
        Friend PipeTags As New SortedDictionary(Of Integer, String)
        Friend JctTags As New SortedDictionary(Of Integer, String)

        ''' <summary>The output file with its folder (the folder of the last calculation, the model's folder); "" when there is none.</summary>
        Friend ReadOnly Property TransientOutputFileNameFullPath As String
            Get
                If String.IsNullOrEmpty(TransientOutputFileName) Then Return ""
                Return FileIO_Mod.BuildFilePath(TransientOutputFileName, FileIO_Mod.FilePathTypeEnum.filepathLastCalcDir, 0)
            End Get
        End Property

        ''' <summary>Moves a pipe or junction of the scenario from OldTag to NewTag (OldTag 0 adds it).</summary>
        Friend Sub ChangeScenarioJctPipe(ByVal ObjType As objtypesEnum, ByVal OldTag As Integer, ByVal NewTag As Integer, ByVal Name As String, ByVal Reserved As Integer)
            Dim Tags As SortedDictionary(Of Integer, String) = If(ObjType = objtypesEnum.objtypePipe, PipeTags, JctTags)
            If OldTag <> 0 Then Tags.Remove(OldTag)
            Tags(NewTag) = Name
        End Sub
    End Class

    Friend Class ScenarioManager
        ''' <summary>1-based; scenario 1 is the base scenario.</summary>
        Private ReadOnly mScenarios As New List(Of ScenarioInfo) From {Nothing, New ScenarioInfo}
        Friend CurrentNumber As Integer = 1

        Friend ReadOnly Property NumScenarios As Integer
            Get
                Return mScenarios.Count - 1
            End Get
        End Property

        Friend ReadOnly Property Scenario(ByVal Index As Integer) As ScenarioInfo
            Get
                Return mScenarios(Index)
            End Get
        End Property

        Friend ReadOnly Property ActiveScenario As ScenarioInfo
            Get
                Return mScenarios(CurrentNumber)
            End Get
        End Property

        Friend ReadOnly Property CurrentPathName As String
            Get
                Return ActiveScenario.FullPath
            End Get
        End Property

        ''' <summary>
        ''' Applies a tag change to every scenario below ParentPath. ObjCode 2 is a pipe, any other
        ''' value a junction.
        ''' </summary>
        Friend Sub ChangeChildrenTags(ByVal ObjCode As Integer, ByVal ParentPath As String, ByVal OldTag As Integer, ByVal NewTag As Integer, ByVal Name As String, ByVal Reserved As Integer)
            Dim ObjType As objtypesEnum = If(ObjCode = 2, objtypesEnum.objtypePipe, objtypesEnum.objtypeJct)
            For i As Integer = 1 To NumScenarios
                If mScenarios(i).FullPath.StartsWith(ParentPath & "\", StringComparison.Ordinal) Then
                    mScenarios(i).ChangeScenarioJctPipe(ObjType, OldTag, NewTag, Name, Reserved)
                End If
            Next
        End Sub
    End Class

    ''' <summary>A pipe tag in use: the pipe it belongs to and the scenarios it appears in.</summary>
    Friend Class TagEntry
        Friend TagNumber As Integer
        Friend ObjectIndex As Integer
        Friend ScenarioPaths As New List(Of String)

        Friend Function IsTagInScenario(ByVal Path As String) As Boolean
            Return ScenarioPaths.Contains(Path)
        End Function
    End Class

    ''' <summary>The register of pipe tags, 1-based. Entry 0 is an empty entry that belongs to no scenario.</summary>
    Friend Class TagRegister
        Private ReadOnly mTags As New List(Of TagEntry) From {New TagEntry}

        Friend ReadOnly Property NumTags As Integer
            Get
                Return mTags.Count - 1
            End Get
        End Property

        Friend ReadOnly Property Tag(ByVal Index As Integer) As TagEntry
            Get
                Return mTags(Index)
            End Get
        End Property

        ''' <summary>The register index of TagNumber; 0 when it is not registered.</summary>
        Friend Function GetTagRegIndex(ByVal TagNumber As Integer) As Integer
            For i As Integer = 1 To NumTags
                If mTags(i).TagNumber = TagNumber Then Return i
            Next
            Return 0
        End Function

        ''' <summary>A new tag must be positive and not taken by another pipe.</summary>
        Friend Function IsTagOKToUse(ByVal NewTag As Integer) As Boolean
            Return NewTag > 0 AndAlso GetTagRegIndex(NewTag) = 0
        End Function

        ''' <summary>Renames OldTag to NewTag (OldTag 0 registers NewTag) for pipe ObjectIndex in scenario Path.</summary>
        Friend Sub ChangeTag(ByVal OldTag As Integer, ByVal NewTag As Integer, ByVal Path As String, ByVal ObjectIndex As Integer, ByVal Reserved As Integer)
            Dim Index As Integer = If(OldTag = 0, 0, GetTagRegIndex(OldTag))
            If Index = 0 Then Index = GetTagRegIndex(NewTag)
            If Index = 0 Then
                mTags.Add(New TagEntry)
                Index = NumTags
            End If
            With mTags(Index)
                .TagNumber = NewTag
                .ObjectIndex = ObjectIndex
                If Not .ScenarioPaths.Contains(Path) Then .ScenarioPaths.Add(Path)
            End With
        End Sub

        ''' <summary>Records that TagNumber is pipe ObjectIndex, registering it in the current scenario when new.</summary>
        Friend Sub UpdateTagIndexMap(ByVal TagNumber As Integer, ByVal ObjectIndex As Integer)
            Dim Index As Integer = GetTagRegIndex(TagNumber)
            If Index = 0 Then
                ChangeTag(0, TagNumber, ScenarioMgr.CurrentPathName, ObjectIndex, 0)
            Else
                mTags(Index).ObjectIndex = ObjectIndex
            End If
        End Sub
    End Class

#End Region

#Region "Libraries"

    ''' <summary>
    ''' An item of the fittings library. A 3-K item (IsDynamicK) has K = K1/Re + KInf (1 + KD /
    ''' D^0.3), D in inches (Darby's method); an area-change item takes its K from the area ratio
    ''' (small over large area); any other item has the fixed K.
    ''' </summary>
    Friend Class AddLossItemInfo
        Friend Enum KModelEnum
            FixedK
            ThreeK
            SuddenExpansion
            SuddenContraction
        End Enum

        Friend RefID As Integer
        Friend Category As FittingLossItem.addlossCatEnum
        ''' <summary>The fitting's name.</summary>
        Friend AddLossType As String = ""
        Friend KModel As KModelEnum
        Friend K As Single
        Friend K1 As Single
        Friend KInf As Single
        Friend KD As Single

        ''' <summary>True when K depends on the Reynolds number and the diameter.</summary>
        Friend ReadOnly Property IsDynamicK As Boolean
            Get
                Return KModel = KModelEnum.ThreeK
            End Get
        End Property

        ''' <summary>
        ''' K of one fitting. A Reynolds number at or below 0 (unknown, or a special output flag)
        ''' gives the fully turbulent value, and a diameter at or below 0 the large-size limit.
        ''' </summary>
        Friend Function GetK(ByVal Angle As Single, ByVal AreaRatio As Single, ByVal DiameterFeet As Single, ByVal ReynoldsNumber As Double) As Single
            Select Case KModel
                Case KModelEnum.ThreeK
                    Dim KValue As Double = KInf
                    If DiameterFeet > 0 Then KValue = KInf * (1 + KD / (DiameterFeet * 12) ^ 0.3)
                    If ReynoldsNumber > 0 Then KValue += K1 / ReynoldsNumber
                    Return CSng(KValue)
                Case KModelEnum.SuddenExpansion
                    If AreaRatio <= 0 OrElse AreaRatio > 1 Then Return K
                    Return (1 - AreaRatio) ^ 2
                Case KModelEnum.SuddenContraction
                    If AreaRatio <= 0 OrElse AreaRatio > 1 Then Return K
                    Return 0.5F * (1 - AreaRatio)
            End Select
            Return K
        End Function
    End Class

    ''' <summary>
    ''' The fittings library, 1-based. Loss ID 800 (a user-specified K) has no item, so a loss
    ''' string term with it carries its own K.
    ''' </summary>
    Friend Class AddLossManager
        ''' <summary>The prefix of the loss field of a pipe record (model files of version 7.1 and later).</summary>
        Friend ReadOnly addLossVer As String = "06 "
        Private ReadOnly mItems As New List(Of AddLossItemInfo) From {Nothing}

        Friend Sub New()
            ' ID, category, name, K model, K, K1, KInf, KD. 3-K constants from Darby (2001).
            Dim Items(,) As Object = {
                {801, FittingLossItem.addlossCatEnum.addlossCatElbow, "Elbow, 90 deg. standard (threaded)", AddLossItemInfo.KModelEnum.ThreeK, 0, 800, 0.14, 4.0},
                {802, FittingLossItem.addlossCatEnum.addlossCatElbow, "Elbow, 90 deg. long radius", AddLossItemInfo.KModelEnum.ThreeK, 0, 800, 0.071, 4.2},
                {803, FittingLossItem.addlossCatEnum.addlossCatElbow, "Elbow, 90 deg. flanged or welded", AddLossItemInfo.KModelEnum.ThreeK, 0, 800, 0.091, 4.0},
                {804, FittingLossItem.addlossCatEnum.addlossCatElbow, "Elbow, 45 deg. standard", AddLossItemInfo.KModelEnum.ThreeK, 0, 500, 0.071, 4.2},
                {805, FittingLossItem.addlossCatEnum.addlossCatElbow, "Elbow, 45 deg. long radius", AddLossItemInfo.KModelEnum.ThreeK, 0, 500, 0.052, 4.0},
                {806, FittingLossItem.addlossCatEnum.addlossCatElbow, "Return bend, 180 deg.", AddLossItemInfo.KModelEnum.ThreeK, 0, 1000, 0.23, 4.0},
                {807, FittingLossItem.addlossCatEnum.addlossCatOther, "Tee, flow through branch", AddLossItemInfo.KModelEnum.ThreeK, 0, 500, 0.274, 4.0},
                {808, FittingLossItem.addlossCatEnum.addlossCatOther, "Tee, flow through run", AddLossItemInfo.KModelEnum.ThreeK, 0, 200, 0.091, 4.0},
                {809, FittingLossItem.addlossCatEnum.addlossCatValve, "Gate valve, full open", AddLossItemInfo.KModelEnum.ThreeK, 0, 300, 0.037, 3.9},
                {810, FittingLossItem.addlossCatEnum.addlossCatValve, "Globe valve, full open", AddLossItemInfo.KModelEnum.ThreeK, 0, 1500, 1.7, 3.6},
                {811, FittingLossItem.addlossCatEnum.addlossCatValve, "Ball valve, full open", AddLossItemInfo.KModelEnum.ThreeK, 0, 300, 0.017, 3.5},
                {812, FittingLossItem.addlossCatEnum.addlossCatValve, "Plug valve, straight through", AddLossItemInfo.KModelEnum.ThreeK, 0, 300, 0.084, 3.9},
                {813, FittingLossItem.addlossCatEnum.addlossCatValve, "Butterfly valve, full open", AddLossItemInfo.KModelEnum.ThreeK, 0, 1000, 0.69, 4.9},
                {814, FittingLossItem.addlossCatEnum.addlossCatCheckValve, "Check valve, swing", AddLossItemInfo.KModelEnum.ThreeK, 0, 1500, 0.46, 4.0},
                {815, FittingLossItem.addlossCatEnum.addlossCatCheckValve, "Check valve, lift", AddLossItemInfo.KModelEnum.ThreeK, 0, 2000, 2.85, 3.8},
                {816, FittingLossItem.addlossCatEnum.addlossCatEntranceExit, "Entrance, sharp edged", AddLossItemInfo.KModelEnum.FixedK, 0.5, 0, 0, 0},
                {817, FittingLossItem.addlossCatEnum.addlossCatEntranceExit, "Entrance, well rounded", AddLossItemInfo.KModelEnum.FixedK, 0.04, 0, 0, 0},
                {818, FittingLossItem.addlossCatEnum.addlossCatEntranceExit, "Exit", AddLossItemInfo.KModelEnum.FixedK, 1.0, 0, 0, 0},
                {819, FittingLossItem.addlossCatEnum.addlossCatGeneral, "Sudden expansion", AddLossItemInfo.KModelEnum.SuddenExpansion, 1.0, 0, 0, 0},
                {820, FittingLossItem.addlossCatEnum.addlossCatGeneral, "Sudden contraction", AddLossItemInfo.KModelEnum.SuddenContraction, 0.5, 0, 0, 0}}
            For i As Integer = 0 To Items.GetLength(0) - 1
                mItems.Add(New AddLossItemInfo With {.RefID = CInt(Items(i, 0)), .Category = CType(Items(i, 1), FittingLossItem.addlossCatEnum),
                    .AddLossType = CStr(Items(i, 2)), .KModel = CType(Items(i, 3), AddLossItemInfo.KModelEnum), .K = CSng(Items(i, 4)),
                    .K1 = CSng(Items(i, 5)), .KInf = CSng(Items(i, 6)), .KD = CSng(Items(i, 7))})
            Next
            SetupAddLossInfo()
        End Sub

        ''' <summary>The fitting names of each loss category (0 to 7), listed by SetupAddLossInfo.</summary>
        Private ReadOnly mCategoryTypes(7) As AddLossTypeList

        ''' <summary>The fitting names (loss types) of loss category Category.</summary>
        Default Friend ReadOnly Property Item(ByVal Category As Integer) As AddLossTypeList
            Get
                Return mCategoryTypes(Category)
            End Get
        End Property

        ''' <summary>Lists the distinct fitting names of each category's library items, in library order.</summary>
        Friend Sub SetupAddLossInfo()
            For Cat As Integer = 0 To 7
                mCategoryTypes(Cat) = New AddLossTypeList
            Next
            For i As Integer = 1 To NumAddLossItems
                Dim Names As List(Of String) = mCategoryTypes(mItems(i).Category).Names
                If Not Names.Contains(mItems(i).AddLossType) Then Names.Add(mItems(i).AddLossType)
            Next
        End Sub

        Friend ReadOnly Property NumAddLossItems As Integer
            Get
                Return mItems.Count - 1
            End Get
        End Property

        ''' <summary>Item Index of the library; Nothing for an index outside 1 to NumAddLossItems.</summary>
        Friend ReadOnly Property AddLossItem(ByVal Index As Integer) As AddLossItemInfo
            Get
                If Index < 1 OrElse Index > NumAddLossItems Then Return Nothing
                Return mItems(Index)
            End Get
        End Property

        ''' <summary>The library index of loss ID RefID; 0 when the library has no such item.</summary>
        Friend Function GetAddLossIndex(ByVal RefID As Integer) As Integer
            For i As Integer = 1 To NumAddLossItems
                If mItems(i).RefID = RefID Then Return i
            Next
            Return 0
        End Function

        ''' <summary>The category of loss ID RefID; general for ID 800 (a miscellaneous loss), user defined
        ''' for another ID the library has no item for.</summary>
        Friend Function GetAddLossCatFromRef(ByVal RefID As Integer) As FittingLossItem.addlossCatEnum
            Dim Index As Integer = GetAddLossIndex(RefID)
            If RefID = 800 Then Return FittingLossItem.addlossCatEnum.addlossCatGeneral
            If Index = 0 Then Return FittingLossItem.addlossCatEnum.addlossCatUserDefined
            Return mItems(Index).Category
        End Function
    End Class

    ''' <summary>The fitting names of one loss category, 1-based.</summary>
    Friend Class AddLossTypeList
        Friend ReadOnly Names As New List(Of String) From {Nothing}

        Friend ReadOnly Property NumTypes As Integer
            Get
                Return Names.Count - 1
            End Get
        End Property

        Friend ReadOnly Property TypeName(ByVal Index As Integer) As String
            Get
                Return Names(Index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Temperature-dependent properties of a material: slot 0 density, 1 thermal conductivity, 2
    ''' specific heat. CurveFitType 1 is a polynomial in TemperatureUnits with NumCurveFitConsts
    ''' coefficients CurveFitConstant(slot, 0..4) in ascending powers, in PropertyUnits; 2 is a
    ''' table (RawDataSet, X temperature).
    ''' </summary>
    Friend Class MaterialPropertyData
        Friend Name As String = ""
        Friend CurveFitType(2) As Integer
        Friend NumCurveFitConsts(2) As Integer
        Friend PropertyUnits() As String = {"", "", ""}
        Friend CurveFitConstant(2, 4) As Single
        Friend TemperatureUnits As String = "deg. F"
        Friend RawDataSet As New RawDataSet
        ''' <summary>Read from the model file's [MATERIALS] section, and written there again.</summary>
        Friend FromModelFile As Boolean

        ''' <summary>Coefficient Index of property Slot (value(Slot, 0) is a constant property's value).</summary>
        Friend ReadOnly Property value(ByVal Slot As Integer, ByVal Index As Integer) As Single
            Get
                Return CurveFitConstant(Slot, Index)
            End Get
        End Property

        ''' <summary>Sets constant density, conductivity and specific heat in the given units.</summary>
        Friend Sub SetConstantProperties(ByVal Density As Single, ByVal DensityUnits As String, ByVal Conductivity As Single, ByVal ConductivityUnits As String,
                                         ByVal SpecificHeat As Single, ByVal SpecificHeatUnits As String)
            Dim Values() As Single = {Density, Conductivity, SpecificHeat}
            Dim Units() As String = {DensityUnits, ConductivityUnits, SpecificHeatUnits}
            For Slot As Integer = 0 To 2
                CurveFitType(Slot) = 1
                NumCurveFitConsts(Slot) = 1
                CurveFitConstant(Slot, 0) = Values(Slot)
                PropertyUnits(Slot) = Units(Slot)
            Next
        End Sub
    End Class

    ''' <summary>A pipe schedule (type) of a material size: its dimensions and its insulation and friction data sets (1-based).</summary>
    Friend Class PipeTypeSchedule
        Friend Name As String = ""
        Friend ID As Single
        Friend IDUnits As String = "inches"
        Friend NonCylinder1 As Single
        Friend NonCylinder1Units As String = ""
        Friend NonCylinder2 As Single
        Friend NonCylinder2Units As String = ""
        Friend WallThicknessFeet As Single
        Friend InsulationNames As New List(Of String) From {""}
        Friend InsulationThickness As New List(Of Single) From {0}
        Friend InsulationThicknessUnits As New List(Of String) From {""}
        Friend InsulationDataSetAndDatabaseDefault As String = ""
        Friend FrictionNames As New List(Of String) From {""}
        ''' <summary>Roughness type of each friction data set (0 absolute roughness).</summary>
        Friend FrictionModel As New List(Of Integer) From {0}
        Friend FrictionValue As New List(Of Single) From {0}
        Friend FrictionValueUnits As New List(Of String) From {""}
        Friend FrictionDataSetDefault As String = ""

        ''' <summary>The insulation name of data set Index; "" for index 0 (no data set).</summary>
        Default Friend ReadOnly Property Item(ByVal Index As Integer) As String
            Get
                Return InsulationNames(Index)
            End Get
        End Property

        ''' <summary>The index of the insulation data set named Name (any layer when Layer is -1); 0 when none.</summary>
        Friend Function InsulationDataSetIndex(ByVal Name As String, ByVal Layer As Integer, ByVal IgnoreCase As Boolean) As Integer
            Return FindName(InsulationNames, Name, IgnoreCase)
        End Function

        ''' <summary>The index of the friction data set named Name (any when Layer is -1); 0 when none.</summary>
        Friend Function FrictionDataSetIndex(ByVal Name As String, ByVal Layer As Integer) As Integer
            Return FindName(FrictionNames, Name, True)
        End Function

        ''' <summary>An insulation data set: an insulation of the library; with no thickness units the pipe keeps its own thickness.</summary>
        Friend Sub AddInsulationDataSet(ByVal Name As String, Optional ByVal Thickness As Single = 0, Optional ByVal ThicknessUnits As String = "")
            InsulationNames.Add(Name) : InsulationThickness.Add(Thickness) : InsulationThicknessUnits.Add(ThicknessUnits)
        End Sub

        Friend Sub AddFrictionDataSet(ByVal Name As String, ByVal Model As Integer, ByVal Value As Single, ByVal Units As String)
            FrictionNames.Add(Name) : FrictionModel.Add(Model) : FrictionValue.Add(Value) : FrictionValueUnits.Add(Units)
            If FrictionDataSetDefault = "" Then FrictionDataSetDefault = Name
        End Sub

        Private Shared Function FindName(ByVal Names As List(Of String), ByVal Name As String, ByVal IgnoreCase As Boolean) As Integer
            If String.IsNullOrEmpty(Name) Then Return 0
            Dim Comparison As StringComparison = If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            For i As Integer = 1 To Names.Count - 1
                If String.Equals(Names(i).Trim, Name.Trim, Comparison) Then Return i
            Next
            Return 0
        End Function
    End Class

    ''' <summary>A nominal size of a pipe material and its schedules (1-based).</summary>
    Friend Class PipeSizeData
        Friend Name As String = ""
        Friend PipeType As New List(Of PipeTypeSchedule) From {Nothing}

        Friend ReadOnly Property NumTypes As Integer
            Get
                Return PipeType.Count - 1
            End Get
        End Property

        ''' <summary>The index of schedule TypeName (case ignored); 0 when none.</summary>
        Friend Function GetTypeIndex(ByVal TypeName As String) As Integer
            If String.IsNullOrEmpty(TypeName) Then Return 0
            For i As Integer = 1 To NumTypes
                If String.Equals(PipeType(i).Name.Trim, TypeName.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return 0
        End Function
    End Class

    ''' <summary>A pipe material: its thermal properties, cross-section geometry (Pipe_Cls.Geometry codes) and sizes (1-based).</summary>
    Friend Class PipeMaterial
        Inherits MaterialPropertyData
        Friend Geometry As Integer
        Friend PipeSize As New List(Of PipeSizeData) From {Nothing}

        Friend ReadOnly Property NumSizes As Integer
            Get
                Return PipeSize.Count - 1
            End Get
        End Property

        ''' <summary>The index of size SizeName (case ignored); 0 when none.</summary>
        Friend Function GetSizeIndex(ByVal SizeName As String) As Integer
            If String.IsNullOrEmpty(SizeName) Then Return 0
            For i As Integer = 1 To NumSizes
                If String.Equals(PipeSize(i).Name.Trim, SizeName.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return 0
        End Function
    End Class

    Friend ReadOnly Property NumPipeMaterials As Integer
        Get
            Return PipeMaterialList.Count - 1
        End Get
    End Property

    Friend ReadOnly Property NumCustomInsulations As Integer
        Get
            Return CustomInsulationObj.Count - 1
        End Get
    End Property

    ''' <summary>
    ''' The built-in pipe materials. Steel and stainless steel carry the ASME B36.10 sizes of
    ''' schedules STD, 40 and 80 (inside diameters in inches) with a commercial-steel roughness and
    ''' every insulation of the library as an insulation data set.
    ''' </summary>
    Friend Function BuildPipeMaterialLibrary() As List(Of PipeMaterial)
        Dim List As New List(Of PipeMaterial) From {Nothing}
        ' Size, outside diameter, wall thickness of STD, 40, 80 (inches)
        Dim Sizes(,) As Object = {{"1/2 inch", 0.84, 0.109, 0.109, 0.147}, {"3/4 inch", 1.05, 0.113, 0.113, 0.154},
            {"1 inch", 1.315, 0.133, 0.133, 0.179}, {"1-1/2 inch", 1.9, 0.145, 0.145, 0.2}, {"2 inch", 2.375, 0.154, 0.154, 0.218},
            {"3 inch", 3.5, 0.216, 0.216, 0.3}, {"4 inch", 4.5, 0.237, 0.237, 0.337}, {"6 inch", 6.625, 0.28, 0.28, 0.432},
            {"8 inch", 8.625, 0.322, 0.322, 0.5}, {"10 inch", 10.75, 0.365, 0.365, 0.594}, {"12 inch", 12.75, 0.375, 0.406, 0.688}}
        Dim Schedules() As String = {"STD", "40", "80"}
        ' Name, density (lbm/ft3), conductivity (Btu/hr-ft-R), specific heat (Btu/lbm-R), has sizes
        Dim Materials(,) As Object = {{"Steel - ANSI", 490, 26, 0.11, True}, {"Stainless Steel - ANSI", 500, 9.4, 0.12, True},
            {"Copper", 559, 223, 0.092, False}, {"PVC", 87, 0.092, 0.25, False}}
        For m As Integer = 0 To Materials.GetLength(0) - 1
            Dim Mat As New PipeMaterial With {.Name = CStr(Materials(m, 0))}
            Mat.SetConstantProperties(CSng(Materials(m, 1)), "lbm/ft3", CSng(Materials(m, 2)), "Btu/hr-ft-R", CSng(Materials(m, 3)), "Btu/lbm-R")
            If CBool(Materials(m, 4)) Then
                For s As Integer = 0 To Sizes.GetLength(0) - 1
                    Dim Size As New PipeSizeData With {.Name = CStr(Sizes(s, 0))}
                    For t As Integer = 0 To Schedules.Length - 1
                        Dim Wall As Single = CSng(Sizes(s, t + 2))
                        Dim Schedule As New PipeTypeSchedule With {.Name = Schedules(t), .ID = CSng(Sizes(s, 1)) - 2 * Wall, .IDUnits = "inches", .WallThicknessFeet = Wall / 12}
                        Schedule.AddFrictionDataSet("Standard", 0, 0.0018, "inches")
                        For Each Insulation As MaterialPropertyData In BuildInsulationLibrary().Skip(1)
                            Schedule.AddInsulationDataSet(Insulation.Name)
                        Next
                        Size.PipeType.Add(Schedule)
                    Next
                    Mat.PipeSize.Add(Size)
                Next
            End If
            List.Add(Mat)
        Next
        Return List
    End Function

    ''' <summary>The built-in insulations with constant properties.</summary>
    Friend Function BuildInsulationLibrary() As List(Of MaterialPropertyData)
        Dim List As New List(Of MaterialPropertyData) From {Nothing}
        ' Name, density (lbm/ft3), conductivity (Btu/hr-ft-R), specific heat (Btu/lbm-R)
        Dim Insulations(,) As Object = {{"Calcium Silicate", 14.5, 0.033, 0.2}, {"Mineral Wool", 8, 0.025, 0.2},
            {"Fiberglass", 3, 0.022, 0.2}, {"Polyurethane Foam", 2, 0.014, 0.35}}
        For i As Integer = 0 To Insulations.GetLength(0) - 1
            Dim Ins As New MaterialPropertyData With {.Name = CStr(Insulations(i, 0))}
            Ins.SetConstantProperties(CSng(Insulations(i, 1)), "lbm/ft3", CSng(Insulations(i, 2)), "Btu/hr-ft-R", CSng(Insulations(i, 3)), "Btu/lbm-R")
            List.Add(Ins)
        Next
        Return List
    End Function

#End Region

    ''' <summary>
    ''' An output-parameter table of Count entries (1-based). Each range argument is an inclusive
    ''' {first, last} pair of parameter numbers (or empty): Always, Always, HeatTransfer,
    ''' StaticArea (single numbers listed) and VarProps. The parameters kept are those SolveMod
    ''' gives values for.
    ''' </summary>
    Private Function BuildOutputParams(ByVal Count As Integer, ByVal Always() As Integer, ByVal Always2() As Integer, ByVal HeatTransfer() As Integer,
                                       ByVal StaticArea() As Integer, ByVal VarProps() As Integer) As OutputParamInfo()
        Dim Table(Count) As OutputParamInfo
        Dim Ranges()() As Integer = {Always, Always2, HeatTransfer, VarProps}
        Dim Levels() As archivelevelEnum = {archivelevelEnum.archivelevelAlways, archivelevelEnum.archivelevelAlways,
                                            archivelevelEnum.archivelevelHeatTransfer, archivelevelEnum.archivelevelVarProps}
        For r As Integer = 0 To Ranges.Length - 1
            If Ranges(r).Length = 2 Then
                For n As Integer = Ranges(r)(0) To Ranges(r)(1)
                    Table(n).ArchiveTransient = Levels(r)
                Next
            End If
        Next
        For Each n As Integer In StaticArea
            Table(n).ArchiveTransient = archivelevelEnum.archivelevelStaticArea
        Next
        Return Table
    End Function

    ''' <summary>How many junctions of the model have junction type JctType (objtypesEnum junction entries carry that number).</summary>
    Friend Function NumberOfComponentTypes(ByVal JctType As Integer) As Integer
        Dim Count As Integer = 0
        For i As Integer = 1 To GlobalDeclarations.MaxJctIndex
            If GlobalDeclarations.JctObj(i).JctType = JctType Then Count += 1
        Next
        Return Count
    End Function

    ''' <summary>The name of junction type JctType.</summary>
    Friend Function JunctionTypeText(ByVal JctType As Integer) As String
        Return Junction_Mod.JunctionTypeName(JctType)
    End Function

    ''' <summary>
    ''' The preferred pressure units: of a pressure (family 12) or, when Difference, of a pressure
    ''' difference (family 11). PressureType (0 stagnation, 1 static) does not change the units.
    ''' </summary>
    Friend Function GetPreferredPressureUnits(ByVal PressureType As Integer, ByVal Difference As Boolean) As String
        Return ParameterData.PreferredUnits(If(Difference, 11, 12))
    End Function

    ''' <summary>
    ''' Keeps the model checklist: Category (1 pipes) counts one more undefined object when an
    ''' object becomes undefined and one fewer when it becomes defined.
    ''' </summary>
    Friend Sub SetModelDefinedStatus(ByVal Category As Integer, ByVal Defined As Boolean)
        Dim Count As Integer = 0
        NumUndefinedInCategory.TryGetValue(Category, Count)
        NumUndefinedInCategory(Category) = Math.Max(0, Count + If(Defined, -1, 1))
    End Sub

    ''' <summary>The transient control of a new model: 0 to 10 seconds, no cavitation, simple time-varying friction, no checkpoints.</summary>
    Friend Sub LoadTransientControlDefaults(ByRef Control As TransientControlStyle)
        Control = New TransientControlStyle With {.StartTime = 0, .StartTimeSeconds = 0, .StopTime = 10, .StopTimeSeconds = 10, .TimeUnits = "seconds",
            .TimeStepUnits = "seconds", .Frequency = 1, .CavitationModel = CavitationEnum.None, .VoidFractionReferencePressureUnits = "psia",
            .TransientFrictionModel = GlobalDeclarations.transientFrictionModelEnum.TV_Simple,
            .CheckpointCreateAtTimeOpt = CheckpointDiagFreq.Never, .CheckpointCreateAtStepOpt = CheckpointDiagFreq.Never,
            .CheckpointCreateAtPeriodicStepOpt = CheckpointDiagFreq.Never, .CheckpointCreateForFinalStepsOpt = CheckpointDiagFreq.Never,
            .CheckpointSpecifiedTimeUnits = "seconds", .CheckpointOnErrorFileLimit = 0, .CheckpointWriteAtEndOfRun = False}
    End Sub

    ''' <summary>The display text of a checkpoint option.</summary>
    Friend Function Text(ByVal Option_ As CheckpointDiagFreq) As String
        Select Case Option_
            Case CheckpointDiagFreq.Always : Return "Always"
            Case CheckpointDiagFreq.OnError : Return "On Error"
            Case Else : Return "Never"
        End Select
    End Function

    ''' <summary>The steady solution control of a new model; without IncludeLimits the pressure and temperature limits are kept.</summary>
    Friend Sub LoadSolutionCtrlPrefDefaults(ByRef Control As SolutionInfo, ByVal IncludeLimits As Boolean)
        Dim Defaults As New SolutionInfo
        If Control Is Nothing Then Control = New SolutionInfo
        If Not IncludeLimits Then
            Defaults.MaxPressureLimit = Control.MaxPressureLimit : Defaults.MinPressureLimit = Control.MinPressureLimit
            Defaults.MaxTemperatureLimit = Control.MaxTemperatureLimit : Defaults.MinTemperatureLimit = Control.MinTemperatureLimit
            Defaults.MaxMinPressureLimitUnits = Control.MaxMinPressureLimitUnits : Defaults.MaxMinTemperatureLimitUnits = Control.MaxMinTemperatureLimitUnits
        End If
        Control.CopyMeFrom(Defaults)
    End Sub

    ''' <summary>Makes Target a copy of Source (every field; a structure cannot be given a new value from its own methods).</summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Sub CopyMeFrom(ByRef Target As PFAParamsStruct, ByVal Source As PFAParamsStruct)
        Target = Source
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Friend Sub CopyMeFrom(ByRef Target As TransientControlStyle, ByVal Source As TransientControlStyle)
        Target = Source
    End Sub

End Module
