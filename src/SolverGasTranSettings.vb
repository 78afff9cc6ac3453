' Holds the gas transient solver's settings together with the results and warning flags a run
' records. The settings cover simulation mode, sectioning, settling and conservation tolerances,
' internal iteration tolerances and warning thresholds. The constructor calls LoadDefaults.
' SetupForTransient then derives run values from the sectioning data, the pipes and the project
' fluid, and clears the previous run's results. Every property tagged with SaveToModelFile is
' found by reflection. CreateDictionary turns those properties into display-name/text pairs,
' LoadChangesFromDictionary parses such pairs back, CopyMeFrom copies them between instances, and
' Equals compares two instances through CreateDifferenceDictionary. The remaining methods build
' display text and dictionaries for setup screens and write optional debug messages.
Imports System.Reflection

''' <summary>
''' Result fields such as the Warn_ flags and the measured maxima also carry SaveToModelFile.
''' Copying, saving or comparing an instance therefore moves or compares the last run's results as
''' well as the user's settings.
''' </summary>
Friend Class SolverGasTranSettings


#Region "Enums"


    ''' <summary>
    ''' Numbering starts at 1, so members run from SimulationMode = 1 through
    ''' AdvancedParamsInternalSolution = 17. These values are the integer keys returned by
    ''' GetGasTransSettingParamDictionary and the selector accepted by
    ''' GetGasTranSettingParameterValue, so renumbering changes both.
    ''' </summary>
    Friend Enum GasTransSettingParamID

        SimulationMode = 1
        UseSettlingCriteria
        MOCSteadyTolerance
        MaximumSettlingIterations
        NumberOfSettlingSteps
        SuccessiveSettlingIterationsRequired
        SteadyToSettledWarnTolerance
        HaltOnExcessiveSteadyToSettledChanges
        MinSectionsPerPipe
        EstMaxTemp
        EstMaxMach
        AutoSectionEnabled
        OutputResolution
        RadialNodesPerLayer
        ConsiderAxialHeatTransfer
        AdvancedParamsGeneral
        AdvancedParamsInternalSolution

    End Enum

    ''' <summary>
    ''' Chooses which group of parameter IDs GetGasTransSettingParamDictionary returns. Each member
    ''' maps to its own fixed subset of GasTransSettingParamID.
    ''' </summary>
    Friend Enum AnalysisSetupSectionDestination

        SimulationMode
        MOCSteady
        Sectioning
        AdvancedTransient
        HeatTransferTransient

    End Enum

    ''' <summary>
    ''' Stored in every _TolType property. LoadDefaults sets each of those to
    ''' EitherAbsoluteOrRelative. Saved files hold the member name produced by ToString and read it
    ''' back with Enum.Parse, so renaming a member stops older files from loading that value.
    ''' </summary>
    Friend Enum ToleranceType

        BothAbsoluteAndRelative
        EitherAbsoluteOrRelative
        AbsoluteOnly
        RelativeOnly

    End Enum

#End Region '/ENUMS

    ''' <summary>
    ''' GetGasTranSettingParameterValue shows AllStations as "All" and any other value as
    ''' "Inlet/Outlet only". The member name is what gets saved, so it must stay stable.
    ''' </summary>
    Friend Enum OutputResolutionEnum

        AllStations
        InletOutletStations

    End Enum

    ''' <summary>
    ''' Saved by name and parsed back by name, like the other enums here.
    ''' GetGasTranSettingParameterValue maps each member to its display text, and any value outside
    ''' these three hits an assertion and returns "ERROR".
    ''' </summary>
    Friend Enum SimulationModeEnum

        ArrowSteady
        MOCSteady
        MOCTransient

    End Enum

#Region "Public Output Resolution Variables"

    ''' <summary>
    ''' Each SaveToModelFile text is the dictionary key used to save, load, copy and compare the
    ''' property. Changing a key makes existing saved values stop loading, because
    ''' LoadChangesFromDictionary skips any key it does not find. Two properties sharing a key make
    ''' CreateDictionary throw. This flag and its time, pipe and section fields are run results that
    ''' SetupForTransient resets to False and 0.
    ''' </summary>
    <SaveToModelFile("Warn Interpolation Dist")>
    Friend Property Warn_InterpolationDistanceWasAboveOne As Boolean

    <SaveToModelFile("Warn Interpolation Dist Time")>
    Friend Property Warn_InterpolationDistanceWasAboveOneTime As Double

    ''' <summary>
    ''' Zero is the reset value and is also what a fresh instance holds, so a zero here only has
    ''' meaning when the flag above is True.
    ''' </summary>
    <SaveToModelFile("Warn Interpolation Dist Pipe")>
    Friend Property Warn_InterpolationDistanceWasAboveOnePipe As Integer

    <SaveToModelFile("Warn Interpolation Dist Sec")>
    Friend Property Warn_InterpolationDistanceWasAboveOneSection As Integer

    ''' <summary>
    ''' Both temperature estimate flags are cleared by LoadDefaults and by SetupForTransient. The
    ''' margin used with the low flag is Warn_MaxTempLowerMargin_Rankine, which is configuration and
    ''' is not cleared.
    ''' </summary>
    <SaveToModelFile("Warn Max Temp Too High")>
    Friend Property Warn_MaxTemperatureHigherThanEstimate As Boolean

    <SaveToModelFile("Warn Max Temp Too Low")>
    Friend Property Warn_MaxTemperatureLowerThanEstimate As Boolean

    <SaveToModelFile("Warn Mach Increase")>
    Friend Property Warn_Substantial_MachIncrease As Boolean

    <SaveToModelFile("Warn Condensation Violation")>
    Friend Property Warn_Condensation_Violation As Boolean

    ''' <summary>
    ''' Each _Time field pairs with the Boolean flag just above it. SetupForTransient resets the
    ''' condensation flags and their times together.
    ''' </summary>
    <SaveToModelFile("Warn Condensation Violation Time")>
    Friend Property Warn_Condensation_Violation_Time As Double

    <SaveToModelFile("Warn Condensation Margin")>
    Friend Property Warn_Condensation_Margin As Boolean

    <SaveToModelFile("Warn Condensation Margin Time")>
    Friend Property Warn_Condensation_Margin_Time As Double

    ''' <summary>
    ''' LoadDefaults does not assign these four fluid temperature flags or their times. A new
    ''' instance therefore starts them at False and 0, and SetupForTransient resets the flags before
    ''' each run.
    ''' </summary>
    <SaveToModelFile("Warn Maximum Fluid Violation")>
    Friend Property Warn_MaxFluidTemp_Violation As Boolean

    <SaveToModelFile("Warn Maximum Fluid Violation Time")>
    Friend Property Warn_MaxFluidTemp_Violation_Time As Double

    <SaveToModelFile("Warn Maximum Fluid Margin")>
    Friend Property Warn_MaxFluidTemp_Margin As Boolean

    <SaveToModelFile("Warn Maximum Fluid Margin Time")>
    Friend Property Warn_MaxFluidTemp_Margin_Time As Double

    <SaveToModelFile("Warn Minimum Fluid Violation")>
    Friend Property Warn_MinFluidTemp_Violation As Boolean

    <SaveToModelFile("Warn Minimum Fluid Violation Time")>
    Friend Property Warn_MinFluidTemp_Violation_Time As Double

    <SaveToModelFile("Warn Minimum Fluid Margin")>
    Friend Property Warn_MinFluidTemp_Margin As Boolean

    <SaveToModelFile("Warn Minimum Fluid Margin Time")>
    Friend Property Warn_MinFluidTemp_Margin_Time As Double

    ''' <summary>
    ''' The limit compared against is held separately in Warn_ExcessivePipeMach_Amount, which
    ''' defaults to 1.0001 and is kept between runs.
    ''' </summary>
    <SaveToModelFile("Warn Excessive Mach")>
    Friend Property Warn_ExcessivePipeMach As Boolean

    <SaveToModelFile("Warn Est Mach Exceeded")>
    Friend Property Warn_MaxMachHigherThanEstimate As Boolean

    <SaveToModelFile("Warn Est Mach Low")>
    Friend Property Warn_MaxMachLowerThanEstimate As Boolean

    ''' <summary>
    ''' A run count that both LoadDefaults and SetupForTransient reset to 0.
    ''' </summary>
    <SaveToModelFile("Total MOC Steady blocks required")>
    Friend Property MOCSteadyBlocksRequired As Integer

    <SaveToModelFile("Warn MOC Steady Not Found")>
    Friend Property Warn_MOCSteady_SteadyNotFound As Boolean

#End Region '/Output Resolution Parameters

#Region "Public MOCSteady Variables"

    ''' <summary>
    ''' Single precision measured results, unlike the Double settings around them. LoadDefaults and
    ''' SetupForTransient zero every field in this group except the velocity difference flag, which
    ''' both set to False.
    ''' </summary>
    <SaveToModelFile("Arrow to MOC Steady max velocity diff")>
    Friend Property ArrowToMOCSteadyMaxPercentVelChange As Single

    <SaveToModelFile("Arrow to Resolved Mismatch Abs Vel")>
    Friend Property MismatchArrowToResolvedAbsVel As Single

    <SaveToModelFile("Arrow to Resolved Mismatch Abs Press")>
    Friend Property MismatchArrowToResolvedAbsPress As Single

    <SaveToModelFile("Arrow to Resolved Mismatch Rel Press")>
    Friend Property MismatchArrowToResolvedRelPress As Single

    <SaveToModelFile("Arrow to Resolved Mismatch Abs Temp")>
    Friend Property MismatchArrowToResolvedAbsTemp As Single

    <SaveToModelFile("Arrow to Resolved Mismatch Rel Temp")>
    Friend Property MismatchArrowToResolvedRelTemp As Single

    <SaveToModelFile("Warn SS to Trans VelocityDiff")>
    Friend Property Warn_ArrowToMOCSteady_VelocityDiff As Boolean

    ''' <summary>
    ''' Largest conservation errors recorded in a run. Both reset paths zero them, and they are
    ''' saved with the model like the other results.
    ''' </summary>
    <SaveToModelFile("Max Rel Mass Cons Error")>
    Friend Property ConservationMassErrorMaxRelActual As Double

    <SaveToModelFile("Max Abs Mass Cons Error")>
    Friend Property ConservationMassErrorMaxAbsActual As Double

    <SaveToModelFile("Max Rel Energy Cons Error")>
    Friend Property ConservationEnergyErrorMaxRelActual As Double

    <SaveToModelFile("Max Abs Energy Cons Error")>
    Friend Property ConservationEnergyErrorMaxAbsActual As Double

    <SaveToModelFile("Total MOC Prereq Time")>
    Friend Property TransientPreReqExecTotalSeconds As Single

    ''' <summary>
    ''' Holds a measured Double despite the Warn_ prefix. The Mach warnings are reported by the
    ''' separate Boolean flags, and SetupForTransient resets this value to 0.
    ''' </summary>
    <SaveToModelFile("Actual Max Mach")>
    Friend Property Warn_MaxMach_Actual As Double

    <SaveToModelFile("Actual Max Temp Rankine")>
    Friend Property Warn_MaxTransTemperature_Actual As Double

    ''' <summary>
    ''' These two have no SaveToModelFile attribute, so they are never saved, copied or compared.
    ''' Their reset value is -1, and GasTranDebug_AddMessage prints them as the step and time
    ''' prefix.
    ''' </summary>
    Friend Property GasTranDebug_CurrentStep As Integer
    Friend Property GasTranDebug_CurrentTime As Single


#End Region '/ MOC Steady Arrow Variables

#Region "Advanced Options Variables"

    ''' <summary>
    ''' Only affects display. When False, several values from GetGasTranSettingParameterValue and
    ''' both advanced parameter strings become "N/A", while the stored settings keep their values.
    ''' </summary>
    <SaveToModelFile("Show Advanced Options")>
    Friend Property ShowAdvancedOptions As Boolean

    <SaveToModelFile("Simulation Mode")>
    Friend Property SimulationMode As SimulationModeEnum

    ''' <summary>
    ''' Not saved or copied. LoadDefaults sets it to 2, and SetupForTransient recomputes it as
    ''' EstimatedMaxMachNumber + 1, so the default estimate of 1.0 gives the same 2.
    ''' </summary>
    Friend Property GridCourantFactor As Double

    ''' <summary>
    ''' Defaults to 10. The companion upper value MaxSectionsInShortestPipe defaults to 100.
    ''' </summary>
    <SaveToModelFile("Minimum Sections In Shortest Pipe")>
    Friend Property MinSectionsInShortestPipe As Integer

#End Region '/Advanced option properties

#Region "Heat Transfer Properties"

    <SaveToModelFile("Output Resolution")>
    Friend Property OutputResolution As OutputResolutionEnum

    ''' <summary>
    ''' Defaults to 3 and is shown directly, without an advanced options gate, in the heat transfer
    ''' section.
    ''' </summary>
    <SaveToModelFile("Radial Nodes Per Layer")>
    Friend Property RadialNodesPerLayer As Integer

    <SaveToModelFile("Consider Axial Heat Transfer")>
    Friend Property ConsiderAxialHeatTransfer As Boolean

#End Region '/Heat Transfer Properties

#Region "Solver Section Properties"

    ''' <summary>
    ''' Defaults to False. Its display is gated by ShowAdvancedOptions, so when advanced options are
    ''' hidden it reads "N/A" whatever its value.
    ''' </summary>
    <SaveToModelFile("Automatic Sectioning")>
    Friend Property AutomaticSectioningEnabled As Boolean

    <SaveToModelFile("Max Sections")>
    Friend Property MaxSectionsInShortestPipe As Integer

#End Region '/Solver section properties

#Region "Conservation Properties"

    ''' <summary>
    ''' Each absolute tolerance keeps its unit as free text in the matching _Units property, with
    ''' defaults of 1 lbm/sec and 100 Btu/s. No conversion happens in this class, so the number and
    ''' its unit text must be changed together.
    ''' </summary>
    <SaveToModelFile("Abs Mass Cons Error")>
    Friend Property AllowableAbsoluteConsMassError As Double

    <SaveToModelFile("Abs Mass Cons Error Units")>
    Friend Property AllowableAbsoluteConsMassErrorUnits As String

    <SaveToModelFile("Abs Energy Cons Error")>
    Friend Property AllowableAbsoluteConsEnergyError As Double

    <SaveToModelFile("Abs Energy Cons Error Units")>
    Friend Property AllowableAbsoluteConsEnergyErrorUnits As String

    ''' <summary>
    ''' Relative conservation tolerances, both defaulting to 0.1.
    ''' </summary>
    <SaveToModelFile("Rel Mass Cons Error")>
    Friend Property AllowableRelativeConsMassError As Double

    <SaveToModelFile("Rel Energy Cons Error")>
    Friend Property AllowableRelativeConsEnergyError As Double

#End Region '/Conservation Properties

#Region "Settling Criteria Parameters"

    <SaveToModelFile("Use Settling Criteria")>
    Friend Property UseSettlingCriteria As Boolean

    <SaveToModelFile("Number of Settling Steps")>
    Friend Property NumberOfSettlingSteps As Integer

    ''' <summary>
    ''' Defaults are 0.002 relative and 10 feet/sec absolute. GetGasTranSettingParameterValue shows
    ''' both on two lines for the MOCSteadyTolerance row.
    ''' </summary>
    <SaveToModelFile("Relative Settling Tolerance")>
    Friend Property SettleToleranceRelative As Double

    <SaveToModelFile("Absolute Settling Tolerance")>
    Friend Property SettleToleranceAbsolute As Double

    <SaveToModelFile("Absolute Settling Tolerance Units")>
    Friend Property SettleToleranceAbsoluteUnits As String

    ''' <summary>
    ''' Defaults to 10 iterations, and the success count below defaults to 2.
    ''' </summary>
    <SaveToModelFile("Maximum Settling Iterations")>
    Friend Property MaximumSettlingIterations As Integer

    <SaveToModelFile("Successive Settling Iterations")>
    Friend Property SuccessiveSettlingIterationsRequired As Integer

#End Region '/settling criteria parameters

    ''' <summary>
    ''' Defaults to 0.1, with the absolute companion at 25. The display path reports only this
    ''' relative value.
    ''' </summary>
    <SaveToModelFile("Steady To Settled Tolerance")>
    Friend Property SteadyToSettledWarnTolerance As Double

    <SaveToModelFile("Steady To Settled Tolerance Absolute")>
    Friend Property SteadyToSettledWarnTolAbsolute As Double

    <SaveToModelFile("Halt On Steady To Settled Excessive")>
    Friend Property HaltOnExcessiveSteadyToSettledChanges As Boolean

    ''' <summary>
    ''' Defaults to False, with a temperature offset of 0.01 used alongside it.
    ''' </summary>
    <SaveToModelFile("Limit To Saturation")>
    Friend Property LimitPropertiesToSaturation As Boolean

    <SaveToModelFile("Saturation Temp Offset")>
    Friend Property SaturationTempOffsetForProps As Double

    <SaveToModelFile("Halt On Condensation")>
    Friend Property HaltSolverWhenCondensationEncountered As Boolean

    ''' <summary>
    ''' Saved with the model, so once a user turns it on it stays on across loads. It is one of the
    ''' three switches that let GasTranDebug_AddMessage produce output.
    ''' </summary>
    <SaveToModelFile("Write Gas Tran Debug To File")>
    Friend Property GasTranDebug_WriteDebugToFile As Boolean

    ''' <summary>
    ''' Defaults to 0.999. The advanced parameters text labels it as the Mach number above which
    ''' boundaries are considered choked.
    ''' </summary>
    <SaveToModelFile("Mach Choke")>
    Friend Property MachChoke As Double

    ''' <summary>
    ''' Defaults to 0.5 and is listed as the finite tank value for the trapezoid rule.
    ''' </summary>
    <SaveToModelFile("Finite Tank Psi")>
    Friend Property FiniteTank_PSI As Double

#Region "Iteration reltaed advanced params"


    ''' <summary>
    ''' Defaults to 1000 internal iterations.
    ''' </summary>
    <SaveToModelFile("Internal Iter Limit")>
    Friend Property GeneralInternalIterationLimit As Integer

    <SaveToModelFile("Allow Small Obj Convergence")>
    Friend Property AllowSmallObjectiveConvergence As Boolean

    ''' <summary>
    ''' Each tolerance in this region defaults to 0.0001, except ExitCdA, InlineCdA and the finite
    ''' tank mass and energy density tolerances, which default to 0.00001. A new tolerance needs the
    ''' attribute to be saved, and also a line in InternalTransientSolutionParamsString and
    ''' CreateAdvancedParamsDictionary to be shown and diffed.
    ''' </summary>
    <SaveToModelFile("Stag Pressure Inflow Tol")>
    Friend Property StagPressInflow_Tol As Double

    <SaveToModelFile("Stag Pressure Outflow Tol")>
    Friend Property StagPressOutflow_Tol As Double

    <SaveToModelFile("Exit CdA Tol")>
    Friend Property ExitCdA_Tol As Double

    <SaveToModelFile("Exit Cv Tol")>
    Friend Property ExitCv_Tol As Double

    <SaveToModelFile("Inline CdA Tol")>
    Friend Property InlineCdA_Tol As Double

    <SaveToModelFile("Comp Curve Tol")>
    Friend Property CompCurve_Tol As Double

    <SaveToModelFile("Comp Curve Energy Tol")>
    Friend Property CompCurveEnergy_Tol As Double

    <SaveToModelFile("Comp Fixed Tol")>
    Friend Property CompFixed_Tol As Double

    <SaveToModelFile("Comp Fixed Energy Tol")>
    Friend Property CompFixedEnergy_Tol As Double

    <SaveToModelFile("Inline Cv Tol")>
    Friend Property InlineCv_Tol As Double

    <SaveToModelFile("Inline Resistance Curve Tol")>
    Friend Property InlineResistCurve_Tol As Double

    <SaveToModelFile("Inline K Tol")>
    Friend Property InlineKFactor_Tol As Double

    <SaveToModelFile("Known MassFlow Tol")>
    Friend Property KnownMassFlow_Tol As Double

    <SaveToModelFile("Known Sonic Tol")>
    Friend Property KnownSonic_Tol As Double

    <SaveToModelFile("Stag Pressure Inflow K Tol")>
    Friend Property StagPressInflowKFactor_Tol As Double

    <SaveToModelFile("Stag Pressure Outflow K Tol")>
    Friend Property StagPressOutflowKFactor_Tol As Double

    <SaveToModelFile("Static Pressure Inflow K Tol")>
    Friend Property StaticPressInflowKFactor_Tol As Double

    <SaveToModelFile("Static Pressure Outflow K Tol")>
    Friend Property StaticPressOutflowKFactor_Tol As Double

    <SaveToModelFile("Cv from flow Tol")>
    Friend Property CvFromFlow_Tol As Double

    <SaveToModelFile("Branch Mass Tol")>
    Friend Property BranchMass_Tol As Double

    <SaveToModelFile("Control Valve Param Tol")>
    Friend Property ControlValveParam_Tol As Double

    <SaveToModelFile("Finite Tank Mass Density Tol")>
    Friend Property FiniteTankMassDens_Tol As Double

    <SaveToModelFile("Finite Tank Energy Density Tol")>
    Friend Property FiniteTankEnerDens_Tol As Double

    ''' <summary>
    ''' The saved key text does not follow the property name, while the display label calls it the
    ''' finite tank pressure tolerance. Saved files are matched on the key, so keep the key as it is
    ''' even if the property is renamed.
    ''' </summary>
    <SaveToModelFile("Finite Tank Int Energy Tol")>
    Friend Property FiniteTankPStag_Tol As Double

    <SaveToModelFile("Finite Tank TStag Tol")>
    Friend Property FiniteTankTStag_Tol As Double

    <SaveToModelFile("Sonic Area Known MassFlow Tol")>
    Friend Property SonicAreaKnownMassFlow_Tol As Double

    <SaveToModelFile("Exit Cd Subsonic Tol")>
    Friend Property ExitCdSubsonic_Tol As Double

    <SaveToModelFile("Inline Cd Subsonic Tol")>
    Friend Property InlineCdSubsonic_Tol As Double

    ''' <summary>
    ''' Defaults to 5 and appears in the internal solution listing after the tolerances.
    ''' </summary>
    <SaveToModelFile("Branch Absolute Pressure Band")>
    Friend Property BranchAbsolutePressureBand As Double

#End Region '/Iteration reltaed advanced params

    ''' <summary>
    ''' Not saved, and only set here to 0 by LoadDefaults.
    ''' </summary>
    Friend Property GasTranBaseTimeStep As Double

#Region "Properties SMART_PROGRESS_BAR"

    ''' <summary>
    ''' Saved, but SetupForTransient overwrites it with the sectioning estimate converted to deg. R.
    ''' The saved value only matters until the next setup, and it is displayed with " deg. R"
    ''' appended.
    ''' </summary>
    <SaveToModelFile("User Max Temp Est Rankine")>
    Friend Property EstimatedMaxTempRankine As Double

    ''' <summary>
    ''' Defaults to 1.0. SetupForTransient reads it to derive GridCourantFactor, so it must hold the
    ''' intended estimate before that call.
    ''' </summary>
    <SaveToModelFile("User Max Mach Est")>
    Friend Property EstimatedMaxMachNumber As Double

    <SaveToModelFile("Total MOC Transient Time")>
    Friend Property TransientExecutionTotalSeconds As Single

    ''' <summary>
    ''' Set by SetupForTransient from FindShortestPipe and used as the PipeObj index for
    ''' ShortestPipeLength. These fields are not saved.
    ''' </summary>
    Friend Property ShortestPipeIndex As Integer

    Friend Property ShortestPipeLength As Double

    Friend Property IdealSectionLength As Double

    ''' <summary>
    ''' Bounds default to 10000000000 and 0. SetupForTransient replaces each one only when the
    ''' project fluid's matching limit is positive, otherwise the earlier value stays.
    ''' </summary>
    Friend Property MaximumAFTFluidTemp As Double

    Friend Property MinimumAFTFluidTemp As Double

#End Region

    ''' <summary>
    ''' Empty until SetupForTransient builds it, so debug file writes and deletes before that call
    ''' use an empty name.
    ''' </summary>
    Private Property GasTranDebug_FileName As String

    ''' <summary>
    ''' Private and not saved. LoadDefaults sets it False, and GasTranDebug_AddMessage echoes each
    ''' message to the console when it is True.
    ''' </summary>
    Private Property GasTranDebug_WriteDebugToConsole As Boolean

#Region "Added at a later revision date"

    'stuff added in later revision dates for convenience
    <SaveToModelFile("Warn Est Mach Low Margin")>
    Friend Property Warn_MaxMachLowerThanEstimate_Margin As Double

    ''' <summary>
    ''' Defaults to 100 Rankine. Unlike the flags, it is not reset by SetupForTransient.
    ''' </summary>
    <SaveToModelFile("Warn Max Temp Too Low Amount")>
    Friend Property Warn_MaxTempLowerMargin_Rankine As Double

    ''' <summary>
    ''' A result flag, not a margin. SetupForTransient resets it to False with the other flags.
    ''' </summary>
    <SaveToModelFile("Warn Flag Auto Section Cons Failed")>
    Friend Property Warn_AutoSectioning_ConsErrorFailed As Boolean

    ''' <summary>
    ''' Defaults are 0.2 for the Mach increase amount, 10 for the condensation margin and 1.0001 for
    ''' the excessive Mach amount. All three appear in the advanced parameters dictionary, so
    ''' changes to them show up in its difference.
    ''' </summary>
    <SaveToModelFile("Warn Mach Increase Amount")>
    Friend Property Warn_Substantial_MachIncrease_Amount As Double

    <SaveToModelFile("Warn Condensation Margin Amount")>
    Friend Property Warn_Condensation_Margin_Amount As Double

    <SaveToModelFile("Warn Excessive Mach Amount")>
    Friend Property Warn_ExcessivePipeMach_Amount As Double

#End Region '/ many parameters added with a nightly build quickly after a release, but as options are poured into main branch
#Region "Desperate attempt to fix significant system"

    ''' <summary>
    ''' Defaults to False, and is saved and compared like any other attributed setting.
    ''' </summary>
    <SaveToModelFile("Disable Transient Junction Behavior")>
    Friend Property DisableTransientJunctionBehavior As Boolean

    ''' <summary>
    ''' Defaults to False. The starting conditions used with it are the BypassArrowInitial
    ''' properties, which default to 200 psia, 100 fps and 600 R.
    ''' </summary>
    <SaveToModelFile("ByPass AFT Arrow Steady")>
    Friend Property ByPassAFTArrowSteady As Boolean

    ''' <summary>
    ''' Velocity mismatch carries only a tolerance type and unit text here, with no IsUsed switch
    ''' and no absolute or relative value of its own.
    ''' </summary>
    <SaveToModelFile("Allowed Mismatch Vel Tol Type")>
    Friend Property AllowedMismatchVel_TolType As ToleranceType

    <SaveToModelFile("Allowed Mismatch Vel Absolute Units")>
    Friend Property AllowedMismatchVel_AbsoluteUnits As String

    ''' <summary>
    ''' Pressure and temperature mismatch checks are off by default. Their defaults are 10 psia
    ''' absolute and 0.1 relative for pressure, and 15 deg. R and 0.1 for temperature.
    ''' </summary>
    <SaveToModelFile("Allowed Mismatch Press Is Used")>
    Friend Property AllowedMismatchPress_IsUsed As Boolean

    <SaveToModelFile("Allowed Mismatch Press Tol Type")>
    Friend Property AllowedMismatchPress_TolType As ToleranceType

    <SaveToModelFile("Allowed Mismatch Press Absolute")>
    Friend Property AllowedMismatchPress_Absolute As Double

    <SaveToModelFile("Allowed Mismatch Press Relative")>
    Friend Property AllowedMismatchPress_Relative As Double

    <SaveToModelFile("Allowed Mismatch Press Absolute Units")>
    Friend Property AllowedMismatchPress_AbsoluteUnits As String

    <SaveToModelFile("Allowed Mismatch Temp Is Used")>
    Friend Property AllowedMismatchTemp_IsUsed As Boolean

    <SaveToModelFile("Allowed Mismatch Temp Tol Type")>
    Friend Property AllowedMismatchTemp_TolType As ToleranceType

    <SaveToModelFile("Allowed Mismatch Temp Absolute")>
    Friend Property AllowedMismatchTemp_Absolute As Double

    <SaveToModelFile("Allowed Mismatch Temp Relative")>
    Friend Property AllowedMismatchTemp_Relative As Double

    <SaveToModelFile("Allowed Mismatch Temp Absolute Units")>
    Friend Property AllowedMismatchTemp_AbsoluteUnits As String

    ''' <summary>
    ''' Block tolerances mirror the mismatch group, with the same defaults: off,
    ''' EitherAbsoluteOrRelative, 10 psia or 15 deg. R, and 0.1 relative.
    ''' </summary>
    <SaveToModelFile("Block Tol Press Is Used")>
    Friend Property BlockTolPress_IsUsed As Boolean


    <SaveToModelFile("Block Tol Press Tol Type")>
    Friend Property BlockTolPress_TolType As ToleranceType

    <SaveToModelFile("Block Tol Press Absolute")>
    Friend Property BlockTolPress_Absolute As Double

    <SaveToModelFile("Block Tol Press Relative")>
    Friend Property BlockTolPress_Relative As Double

    <SaveToModelFile("Block Tol Press Absolute Units")>
    Friend Property BlockTolPress_AbsoluteUnits As String

    ''' <summary>
    ''' Velocity has only a tolerance type in this group, without IsUsed, values or units.
    ''' </summary>
    <SaveToModelFile("Block Tol Vel Tol Type")>
    Friend Property BlockTolVel_TolType As ToleranceType


    <SaveToModelFile("Block Tol Temp Is Used")>
    Friend Property BlockTolTemp_IsUsed As Boolean


    <SaveToModelFile("Block Tol Temp Tol Type")>
    Friend Property BlockTolTemp_TolType As ToleranceType

    <SaveToModelFile("Block Tol Temp Absolute")>
    Friend Property BlockTolTemp_Absolute As Double

    <SaveToModelFile("Block Tol Temp Relative")>
    Friend Property BlockTolTemp_Relative As Double

    <SaveToModelFile("Block Tol Temp Absolute Units")>
    Friend Property BlockTolTemp_AbsoluteUnits As String

    ''' <summary>
    ''' Units are part of the names and of the display labels, and no conversion is applied to these
    ''' values.
    ''' </summary>
    <SaveToModelFile("Bypass Arrow Initial Pressure psia")>
    Friend Property BypassArrowInitialPressure_psia As Double

    <SaveToModelFile("Bypass Arrow Initial Velocity fps")>
    Friend Property BypassArrowInitialVelocity_fps As Double

    <SaveToModelFile("Bypass Arrow Initial Temperature rankine")>
    Friend Property BypassArrowInitialTemperature_rankine As Double

#End Region
#Region "Load Defaults, setup for transient and base time step calculation"
    ''' <summary>
    ''' A fresh instance gets its defaults immediately. It does not call SetupForTransient, so
    ''' run-derived fields such as the shortest pipe stay at their defaults.
    ''' </summary>
    Friend Sub New()

        LoadDefaults()
    End Sub

    ''' <summary>
    ''' Resets configuration and results alike, so calling it on a loaded instance discards the
    ''' user's saved settings as well as the last run's warnings.
    ''' </summary>
    Friend Sub LoadDefaults()
        ShowAdvancedOptions = False
        SimulationMode = SimulationModeEnum.MOCTransient
        ' Set to 2 so it agrees with the EstimatedMaxMachNumber default of 1.0 plus one, before
        ' SetupForTransient recomputes it.
        GridCourantFactor = 2
        MinSectionsInShortestPipe = 10
        OutputResolution = OutputResolutionEnum.AllStations
        RadialNodesPerLayer = 3
        ConsiderAxialHeatTransfer = True
        AutomaticSectioningEnabled = False
        MaxSectionsInShortestPipe = 100


        ' Unit strings are stored as text beside each absolute tolerance. CreateDictionary calls
        ' ToString on every saved property, so these strings must never be left as Nothing.
        AllowableAbsoluteConsMassError = 1
        AllowableAbsoluteConsMassErrorUnits = "lbm/sec"
        AllowableAbsoluteConsEnergyError = 100
        AllowableAbsoluteConsEnergyErrorUnits = "Btu/s"
        AllowableRelativeConsMassError = 0.1
        AllowableRelativeConsEnergyError = 0.1

        UseSettlingCriteria = True
        NumberOfSettlingSteps = 100
        SettleToleranceRelative = 0.002
        SettleToleranceAbsolute = 10
        SettleToleranceAbsoluteUnits = "feet/sec"

        MaximumSettlingIterations = 10
        SuccessiveSettlingIterationsRequired = 2
        SteadyToSettledWarnTolerance = 0.1
        SteadyToSettledWarnTolAbsolute = 25
        HaltOnExcessiveSteadyToSettledChanges = True

        LimitPropertiesToSaturation = False
        SaturationTempOffsetForProps = 0.01

        HaltSolverWhenCondensationEncountered = False

        GasTranDebug_WriteDebugToFile = False


        MachChoke = 0.999
        FiniteTank_PSI = 0.5
        GeneralInternalIterationLimit = 1000
        AllowSmallObjectiveConvergence = False


        StagPressInflow_Tol = 0.0001
        StagPressOutflow_Tol = 0.0001
        ExitCdA_Tol = 0.00001
        ExitCv_Tol = 0.0001
        InlineCdA_Tol = 0.00001
        CompCurve_Tol = 0.0001
        CompCurveEnergy_Tol = 0.0001
        CompFixed_Tol = 0.0001
        CompFixedEnergy_Tol = 0.0001
        InlineCv_Tol = 0.0001
        InlineResistCurve_Tol = 0.0001
        InlineKFactor_Tol = 0.0001
        KnownMassFlow_Tol = 0.0001
        KnownSonic_Tol = 0.0001
        StagPressInflowKFactor_Tol = 0.0001
        StagPressOutflowKFactor_Tol = 0.0001
        StaticPressInflowKFactor_Tol = 0.0001
        StaticPressOutflowKFactor_Tol = 0.0001
        CvFromFlow_Tol = 0.0001
        BranchMass_Tol = 0.0001
        ControlValveParam_Tol = 0.0001
        FiniteTankMassDens_Tol = 0.00001
        FiniteTankEnerDens_Tol = 0.00001
        FiniteTankPStag_Tol = 0.0001
        FiniteTankTStag_Tol = 0.0001
        SonicAreaKnownMassFlow_Tol = 0.0001
        ExitCdSubsonic_Tol = 0.0001
        InlineCdSubsonic_Tol = 0.0001

        BranchAbsolutePressureBand = 5


        BypassArrowInitialPressure_psia = 200
        BypassArrowInitialVelocity_fps = 100
        BypassArrowInitialTemperature_rankine = 600

        ' Run-derived values and measured results start at zero so a new instance reports no
        ' results.
        GasTranBaseTimeStep = 0
        EstimatedMaxTempRankine = 0
        ' The # suffix makes this a Double literal, matching the property type.
        EstimatedMaxMachNumber = 1.0#
        TransientExecutionTotalSeconds = 0
        TransientPreReqExecTotalSeconds = 0
        MOCSteadyBlocksRequired = 0
        RadialNodesPerLayer = 3
        MismatchArrowToResolvedAbsVel = 0
        ArrowToMOCSteadyMaxPercentVelChange = 0
        MismatchArrowToResolvedAbsPress = 0
        MismatchArrowToResolvedRelPress = 0
        MismatchArrowToResolvedAbsTemp = 0
        MismatchArrowToResolvedRelTemp = 0
        ConservationMassErrorMaxRelActual = 0
        ConservationMassErrorMaxAbsActual = 0
        ConservationEnergyErrorMaxRelActual = 0
        ConservationEnergyErrorMaxAbsActual = 0
        ShortestPipeIndex = 0
        ShortestPipeLength = 0
        IdealSectionLength = 0

        ' A very large bound that stays in place until SetupForTransient finds a positive fluid
        ' maximum.
        MaximumAFTFluidTemp = 10000000000.0#
        MinimumAFTFluidTemp = 0


        Warn_ExcessivePipeMach = False
        Warn_InterpolationDistanceWasAboveOne = False
        Warn_InterpolationDistanceWasAboveOneTime = 0
        Warn_InterpolationDistanceWasAboveOnePipe = 0
        Warn_InterpolationDistanceWasAboveOneSection = 0


        GasTranDebug_FileName = ""

        GasTranDebug_WriteDebugToConsole = False

        ' -1 marks that no step or time has been recorded yet. Debug messages written with
        ' IncludeStepAndTime before the solver sets these show -1 in both columns.
        GasTranDebug_CurrentStep = -1
        GasTranDebug_CurrentTime = -1


        Warn_ArrowToMOCSteady_VelocityDiff = False
        Warn_MOCSteady_SteadyNotFound = False
        Warn_MaxTransTemperature_Actual = 0
        Warn_MaxTemperatureHigherThanEstimate = False
        ' Margins and amounts set here are configuration. The existing note in SetupForTransient
        ' explains why that method leaves them alone.
        Warn_MaxTempLowerMargin_Rankine = 100
        Warn_MaxTemperatureLowerThanEstimate = False
        Warn_AutoSectioning_ConsErrorFailed = False
        Warn_Substantial_MachIncrease_Amount = 0.2
        Warn_Substantial_MachIncrease = False
        Warn_Condensation_Violation = False
        Warn_Condensation_Violation_Time = 0
        Warn_Condensation_Margin_Amount = 10
        Warn_Condensation_Margin = False
        Warn_Condensation_Margin_Time = 0
        Warn_InterpolationDistanceWasAboveOne = False
        Warn_ExcessivePipeMach_Amount = 1.0001 'mach number is allowed to go 0.01% above 1.0000 before a violation is noted
        Warn_ExcessivePipeMach = False
        Warn_MaxMachHigherThanEstimate = False
        Warn_MaxMachLowerThanEstimate = False
        Warn_MaxMach_Actual = 0
        Warn_MaxMachLowerThanEstimate_Margin = 0.3
        DisableTransientJunctionBehavior = False
        ByPassAFTArrowSteady = False

        ' Every tolerance type in the mismatch and block groups starts as
        ' EitherAbsoluteOrRelative.
        AllowedMismatchVel_TolType = ToleranceType.EitherAbsoluteOrRelative
        AllowedMismatchVel_AbsoluteUnits = "feet/sec"
        AllowedMismatchPress_IsUsed = False
        AllowedMismatchPress_TolType = ToleranceType.EitherAbsoluteOrRelative
        AllowedMismatchPress_Absolute = 10
        AllowedMismatchPress_Relative = 0.1
        AllowedMismatchPress_AbsoluteUnits = "psia"

        AllowedMismatchTemp_IsUsed = False
        AllowedMismatchTemp_TolType = ToleranceType.EitherAbsoluteOrRelative
        AllowedMismatchTemp_Absolute = 15
        AllowedMismatchTemp_Relative = 0.1
        AllowedMismatchTemp_AbsoluteUnits = "deg. R"


        BlockTolPress_IsUsed = False
        BlockTolPress_TolType = ToleranceType.EitherAbsoluteOrRelative
        BlockTolPress_Absolute = 10
        BlockTolPress_Relative = 0.1
        BlockTolPress_AbsoluteUnits = "psia"
        BlockTolVel_TolType = ToleranceType.EitherAbsoluteOrRelative

        BlockTolTemp_IsUsed = False
        BlockTolTemp_TolType = ToleranceType.EitherAbsoluteOrRelative
        BlockTolTemp_Absolute = 15
        BlockTolTemp_Relative = 0.1
        BlockTolTemp_AbsoluteUnits = "deg. R"

    End Sub

    ''' <summary>
    ''' Run this after the estimates and settings are loaded, because GridCourantFactor is computed
    ''' from the current EstimatedMaxMachNumber. It also fixes the debug file name for the current
    ''' scenario, and it zeroes timing and mismatch results so values from an earlier run cannot
    ''' leak into the next.
    ''' </summary>
    Friend Sub SetupForTransient(ByVal SectioningData As ComponentData.SectioningProperties, ByVal TransientControl As ComponentData.TransientControlStyle)

        ' Turns the user's estimate into deg. R. For example, 140 deg. F becomes 599.67 deg. R.
        EstimatedMaxTempRankine = Units_Mod.ConvertTemperature(SectioningData.MaxTempEst, SectioningData.MaxtempEst_Units, "deg. R")
        ' An estimate of 0.6 gives a factor of 1.6, and the default estimate of 1.0 gives 2.
        GridCourantFactor = EstimatedMaxMachNumber + 1


        ' FindShortestPipe must return a valid PipeObj index, since the length is read straight
        ' from that element.
        ShortestPipeIndex = FindShortestPipe()
        ShortestPipeLength = PipeObj(ShortestPipeIndex).LengthTotalFeet

        ' Only the first project fluid is consulted. A zero or negative limit leaves the earlier
        ' bound in place rather than replacing it.
        If SystemData.ProjectFluid(1).MaxTemp > 0 Then
            MaximumAFTFluidTemp = Units_Mod.ConvertTemperature(SystemData.ProjectFluid(1).MaxTemp, SystemData.ProjectFluid(1).TemperatureUnits, "")
        End If
        If SystemData.ProjectFluid(1).MinTemp > 0 Then
            MinimumAFTFluidTemp = Units_Mod.ConvertTemperature(SystemData.ProjectFluid(1).MinTemp, SystemData.ProjectFluid(1).TemperatureUnits, "")
        End If
        ' Clears timings, the block count, the mismatch results and the conservation maxima before
        ' the new run starts.
        TransientExecutionTotalSeconds = 0
        TransientPreReqExecTotalSeconds = 0
        MOCSteadyBlocksRequired = 0
        MismatchArrowToResolvedAbsVel = 0
        ArrowToMOCSteadyMaxPercentVelChange = 0
        MismatchArrowToResolvedAbsPress = 0
        MismatchArrowToResolvedRelPress = 0
        MismatchArrowToResolvedAbsTemp = 0
        MismatchArrowToResolvedRelTemp = 0
        ConservationMassErrorMaxRelActual = 0
        ConservationMassErrorMaxAbsActual = 0
        ConservationEnergyErrorMaxRelActual = 0
        ConservationEnergyErrorMaxAbsActual = 0


        ' Name = file name without extension, "_", scenario number, "_GasTranDebug.txt". Scenario
        ' 3 of a model therefore writes a file ending "_3_GasTranDebug.txt", which keeps each
        ' scenario's debug output apart.
        GasTranDebug_FileName = CommonStrings.FileNameWithoutExtension("") & "_" & ScenarioMgr.CurrentNumber.ToString() & "_GasTranDebug.txt"


        ' Puts the step and time markers back to -1 so early debug lines are not stamped with the
        ' previous run's last step.
        GasTranDebug_CurrentStep = -1
        GasTranDebug_CurrentTime = -1


        ' Only result flags, their times and locations, and the actual maximum Mach and temperature are cleared
        ' here. The amount and margin settings are configuration and must survive between runs.
        Warn_ArrowToMOCSteady_VelocityDiff = False
        Warn_MOCSteady_SteadyNotFound = False
        Warn_MaxTemperatureHigherThanEstimate = False
        Warn_MaxTemperatureLowerThanEstimate = False
        Warn_AutoSectioning_ConsErrorFailed = False
        Warn_Substantial_MachIncrease = False
        Warn_Condensation_Violation = False
        Warn_Condensation_Violation_Time = 0
        Warn_Condensation_Margin = False
        Warn_Condensation_Margin_Time = 0
        Warn_InterpolationDistanceWasAboveOne = False
        Warn_InterpolationDistanceWasAboveOneTime = 0
        Warn_InterpolationDistanceWasAboveOnePipe = 0
        Warn_InterpolationDistanceWasAboveOneSection = 0
        Warn_ExcessivePipeMach = False
        Warn_MaxMachHigherThanEstimate = False
        Warn_MaxMachLowerThanEstimate = False
        Warn_MaxMach_Actual = 0
        Warn_MaxTransTemperature_Actual = 0
        Warn_MaxFluidTemp_Margin = False
        Warn_MaxFluidTemp_Violation = False
        Warn_MinFluidTemp_Margin = False
        Warn_MinFluidTemp_Violation = False

    End Sub

#End Region

#Region "Copy & Compare functions"

    ''' <summary>
    ''' Two instances are equal only when every saved property gives the same ToString text, which
    ''' includes run results as well as settings. A one-way Except is enough because both
    ''' dictionaries always hold the same keys, so any differing value leaves a pair behind.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' The exact runtime types must match, so an instance of a derived type never equals a base
        ' instance.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        Else
            Dim other As SolverGasTranSettings = DirectCast(obj, SolverGasTranSettings)


            Dim Differences = CreateDifferenceDictionary(other)
            If Differences.Count = 0 Then Return True
            Return False

        End If

    End Function

    ''' <summary>
    ''' Copies only attributed properties. Unsaved values such as GridCourantFactor, the shortest
    ''' pipe fields and the debug step and time keep their current values in the target. Friend
    ''' properties count as non-public to reflection, so NonPublic is needed to find them.
    ''' </summary>
    Friend Sub CopyMeFrom(ByVal Source As SolverGasTranSettings)

        ' Source must not be Nothing, because GetType is called on it at once.
        Dim targetType = Source.GetType()


        Dim theProperties = targetType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)


        'I only save properties to file
        'so saved properties are the only ones which need to be copied

        For Each thisproperty In theProperties


            ' GetCustomAttribute returns Nothing for properties without the attribute, and those
            ' properties are skipped.
            Dim SaveAttribute As SaveToModelFile = thisproperty.GetCustomAttribute(GetType(SaveToModelFile))


            If SaveAttribute IsNot Nothing Then

                ' Reads the value from Source and writes it to the property of the same name on
                ' Me.
                Me.GetType().GetProperty(thisproperty.Name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Me, thisproperty.GetValue(Source))

            End If
        Next


    End Sub

    ''' <summary>
    ''' Applies only the entries present, so a partial dictionary updates just those properties and
    ''' leaves the rest as they were. A conversion failure throws out of the loop, leaving earlier
    ''' properties already changed.
    ''' </summary>
    Friend Sub LoadChangesFromDictionary(ByVal SourceDictionary As Dictionary(Of String, String))

        Dim targetType = Me.GetType()

        Dim theProperties = targetType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

        'I only save properties to file
        'so saved properties are the only ones which need to be copied

        For Each thisproperty In theProperties


            Dim SaveAttribute As SaveToModelFile = thisproperty.GetCustomAttribute(GetType(SaveToModelFile))


            If SaveAttribute IsNot Nothing Then
                'if it has the save attribute, then check if it has a display name
                Dim displayName = CommonStrings.ToUpperAFT(SaveAttribute.DisplayName)

                ' Keys are accepted either as written or in the ToUpperAFT form. When both forms
                ' are present, the uppercase entry wins.
                Dim NewFormatName As Boolean = SourceDictionary.ContainsKey(displayName)

                If SourceDictionary.ContainsKey(SaveAttribute.DisplayName) Or NewFormatName Then
                    'if the source dictionary contins this item
                    Dim targetKey As String

                    If NewFormatName Then
                        'if the string needed to be converted to uppercase aft, then locate the correct dictionary entry
                        targetKey = displayName
                    Else
                        targetKey = SaveAttribute.DisplayName
                    End If
                    'then update this property with the one from the dictionary
                    Dim propertytype = thisproperty.PropertyType
                    Dim targetobject As Object

                    ' Enum.Parse accepts the member name that CreateDictionary wrote, so
                    ' "MOCTransient" restores SimulationModeEnum.MOCTransient.
                    If propertytype.IsEnum Then
                        'then this property is an enumeration
                        'need to convert the dictionary string into the corresponding enumeration type
                        targetobject = [Enum].Parse(propertytype, SourceDictionary(targetKey))
                    Else
                        ' Converts the stored text to the property's type, for example "True" to a
                        ' Boolean or "0.002" to a Double. Text that cannot convert throws.
                        targetobject = CTypeDynamic(SourceDictionary(targetKey), propertytype)
                    End If

                    thisproperty.SetValue(Me, targetobject)
                End If

            End If
        Next


    End Sub

    ''' <summary>
    ''' Returns this instance's values for every saved key whose text differs from the other
    ''' instance. If this has SettleToleranceRelative 0.002 and the other 0.005, the result is
    ''' {"Relative Settling Tolerance": "0.002"}. An empty result means the two are equal.
    ''' </summary>
    Friend Function CreateDifferenceDictionary(ByVal OtherGasTranSettings As SolverGasTranSettings) As Dictionary(Of String, String)
        Dim OtherDictionary = OtherGasTranSettings.CreateDictionary()
        Dim DictionaryThis = CreateDictionary()


        ' Except compares whole key/value pairs and returns distinct pairs of this dictionary that
        ' the other lacks.
        Dim difference = DictionaryThis.Except(OtherDictionary)

        Dim resultdictionary = difference.ToDictionary(Function(x) x.Key, Function(x) x.Value)

        Return resultdictionary

    End Function

    ''' <summary>
    ''' Keys are the SaveToModelFile display names and values are each property's ToString text.
    ''' This is the form that LoadChangesFromDictionary parses back.
    ''' </summary>
    Friend Function CreateDictionary() As Dictionary(Of String, String)

        Dim targetType = Me.GetType()

        Dim theProperties = targetType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

        'I only save properties to file
        'so saved properties are the only ones which need to be copied
        Dim resultdictionary As New Dictionary(Of String, String)

        For Each thisproperty In theProperties


            Dim SaveAttribute As SaveToModelFile = thisproperty.GetCustomAttribute(GetType(SaveToModelFile))


            If SaveAttribute IsNot Nothing Then

                ' Add throws when two properties share a display name. A property holding Nothing
                ' also throws here, because ToString is called on the value.
                resultdictionary.Add(SaveAttribute.DisplayName, thisproperty.GetValue(Me).ToString)

            End If
        Next

        Return resultdictionary

    End Function
#End Region

#Region "Miscellaneous Subroutines"

    ''' <summary>
    ''' Formats one debug line and routes it to the file, the console and the iterate form according
    ''' to the switches. A section index of -1 means the index refers to a junction, otherwise to a
    ''' pipe. The printed identifier is the object's Number, not the array index.
    ''' </summary>
    Friend Sub GasTranDebug_AddMessage(ByVal Message As String, Optional ByVal PipeOrJunctionIndex As Integer = -1, Optional ByVal SecIndex As Integer = -1, Optional ByVal IncludeStepAndTime As Boolean = False, Optional ByVal SendMessageToIterateForm As Boolean = False)


        ' With the file and console switches off and no form request, the method returns without
        ' formatting anything.
        If GasTranDebug_WriteDebugToFile = True Or GasTranDebug_WriteDebugToConsole = True Or SendMessageToIterateForm = True Then

            Dim PreAppendString As String = ""
            If IncludeStepAndTime = True Then
                ' Step 12 at time 0.5 produces "   12", a tab, "0.5" padded to 10 characters, then
                ' a tab. The step is right-aligned in 5 characters and the time is left-aligned in
                ' 10.
                PreAppendString = String.Format("{0,5}" & vbTab & "{1,-10}" & vbTab, GasTranDebug_CurrentStep, GasTranDebug_CurrentTime)
            End If
            If PipeOrJunctionIndex <> -1 Then
                ' For pipe number 4, section 3, the prefix is "P    4-3    " plus a tab. A
                ' junction numbered 4 gives "J    4" plus a tab.
                If SecIndex = -1 Then
                    'the message is for a junction

                    PreAppendString &= String.Format("J{0,5}" & vbTab, JctObj(PipeOrJunctionIndex).Number)

                Else
                    'the message is for a pipe
                    PreAppendString &= String.Format("P{0,5}-{1,-5}" & vbTab, PipeObj(PipeOrJunctionIndex).Number, SecIndex)

                End If
            End If
            Message = PreAppendString & Message
            ' The same file name and numeric arguments must be used by GasTranDebug_DeleteFile so
            ' both refer to the same file.
            If GasTranDebug_WriteDebugToFile Then WriteDebugLineToFile(Message, 0, GasTranDebug_FileName, 7, 0, True)
            If GasTranDebug_WriteDebugToConsole Then Console.WriteLine(Message)
            If SendMessageToIterateForm Then AddMessageToIterateForm(Message)

        End If

    End Sub

    ''' <summary>
    ''' Builds the path from the same name and numeric arguments that GasTranDebug_AddMessage writes
    ''' with. Keep the two in step if either changes.
    ''' </summary>
    Friend Sub GasTranDebug_DeleteFile()
        DeleteFile(BuildFilePath(GasTranDebug_FileName, 7, 0))
    End Sub

    ''' <summary>
    ''' Returns parameter IDs as integer keys and their label text as values. MOCSteady yields 7
    ''' entries keyed 2 to 8, Sectioning yields 4 keyed 9 to 12, HeatTransferTransient yields 13 to
    ''' 15, and AdvancedTransient yields 16 and 17. These keys can be passed back to
    ''' GetGasTranSettingParameterValue.
    ''' </summary>
    Friend Function GetGasTransSettingParamDictionary(ByVal AnalysisSetupDestination As AnalysisSetupSectionDestination) As Dictionary(Of Integer, String)

        Dim BlankDictionary As New Dictionary(Of Integer, String)

        ' Only in EXE_Mode does a failing Add get skipped, with the remaining entries still added.
        ' Otherwise the error goes to the caller.
        If EXE_Mode Then On Error Resume Next


        With BlankDictionary
            Select Case AnalysisSetupDestination
                Case AnalysisSetupSectionDestination.SimulationMode
                    .Add(GasTransSettingParamID.SimulationMode, PARAMTEXT_SimulationMode)

                Case AnalysisSetupSectionDestination.MOCSteady
                    .Add(GasTransSettingParamID.UseSettlingCriteria, PARAMTEXT_UseSettlingCriteria)
                    .Add(GasTransSettingParamID.MOCSteadyTolerance, PARAMTEXT_SteadyTolerance)
                    .Add(GasTransSettingParamID.MaximumSettlingIterations, PARAMTEXT_MaximumSettlingIterations)
                    .Add(GasTransSettingParamID.NumberOfSettlingSteps, PARAMTEXT_NumberofSettlingSteps)
                    .Add(GasTransSettingParamID.SuccessiveSettlingIterationsRequired, PARAMTEXT_successiveblocksneeded)
                    .Add(GasTransSettingParamID.SteadyToSettledWarnTolerance, PARAMTEXT_steadytosettledwarntolerance)
                    .Add(GasTransSettingParamID.HaltOnExcessiveSteadyToSettledChanges, PARAMTEXT_haltonexcessivesteadytosettledchanges)
                Case AnalysisSetupSectionDestination.Sectioning

                    .Add(GasTransSettingParamID.MinSectionsPerPipe, PARAMTEXT_MinSectionsInShortestPipe)
                    .Add(GasTransSettingParamID.EstMaxTemp, PARAMTEXT_EstimatedMaxFluidTemperature)
                    .Add(GasTransSettingParamID.EstMaxMach, PARAMTEXT_SimulationResolutionEstMaxMach)
                    .Add(GasTransSettingParamID.AutoSectionEnabled, PARAMTEXT_AUTO_SECTIONING)

                Case AnalysisSetupSectionDestination.AdvancedTransient
                    .Add(GasTransSettingParamID.AdvancedParamsGeneral, PARAMTEXT_AdvancedParamsGeneral)
                    .Add(GasTransSettingParamID.AdvancedParamsInternalSolution, PARAMTEXT_AdvancedParamsInternalIteration)
                Case AnalysisSetupSectionDestination.HeatTransferTransient
                    .Add(GasTransSettingParamID.OutputResolution, PARAMTEXT_OutputResolution)
                    .Add(GasTransSettingParamID.RadialNodesPerLayer, PARAMTEXT_RadialNodesPerLayer)
                    .Add(GasTransSettingParamID.ConsiderAxialHeatTransfer, PARAMTEXT_ConsiderAxialHeatTransfer)

            End Select

        End With

        Return BlankDictionary
    End Function

    ''' <summary>
    ''' Returns an Object that may be text, a Boolean or a number depending on the parameter.
    ''' Several rows show "N/A" while ShowAdvancedOptions is False, and an ID with no case returns
    ''' "Not Implemented".
    ''' </summary>
    Friend Function GetGasTranSettingParameterValue(ByVal GasTranID As GasTransSettingParamID) As Object

        Select Case GasTranID
            Case GasTransSettingParamID.SimulationMode
                Select Case SimulationMode
                    Case SimulationModeEnum.ArrowSteady
                        Return "AFT Arrow Steady™"
                    Case SimulationModeEnum.MOCSteady
                        Return "MOC Steady"
                    Case SimulationModeEnum.MOCTransient
                        Return "MOC Transient"
                    Case Else
                        ' Debug.Assert only breaks in debug builds. Release builds just return the
                        ' "ERROR" text.
                        Debug.Assert(False)
                        Return "ERROR"
                End Select

            Case GasTransSettingParamID.UseSettlingCriteria
                ' Only these gated rows, and the two advanced strings, change with
                ' ShowAdvancedOptions. MaximumSettlingIterations and the steady-to-settled values
                ' are always shown.
                Return If(ShowAdvancedOptions, UseSettlingCriteria, "N/A")
            Case GasTransSettingParamID.MOCSteadyTolerance
                ' With defaults this gives "Absolute: 10 feet/sec", a line break, then "Relative:
                ' 0.002".
                Return "Absolute: " & SettleToleranceAbsolute & " " & SettleToleranceAbsoluteUnits & vbNewLine & "Relative: " & SettleToleranceRelative
            Case GasTransSettingParamID.MaximumSettlingIterations
                Return MaximumSettlingIterations
            Case GasTransSettingParamID.NumberOfSettlingSteps
                Return If(ShowAdvancedOptions, NumberOfSettlingSteps, "N/A")
            Case GasTransSettingParamID.SuccessiveSettlingIterationsRequired
                Return If(ShowAdvancedOptions, SuccessiveSettlingIterationsRequired, "N/A")
            Case GasTransSettingParamID.SteadyToSettledWarnTolerance
                Return SteadyToSettledWarnTolerance
            Case GasTransSettingParamID.HaltOnExcessiveSteadyToSettledChanges
                Return HaltOnExcessiveSteadyToSettledChanges
            Case GasTransSettingParamID.MinSectionsPerPipe
                Return MinSectionsInShortestPipe
            Case GasTransSettingParamID.AutoSectionEnabled
                Return If(ShowAdvancedOptions, AutomaticSectioningEnabled, "N/A")
            Case GasTransSettingParamID.EstMaxTemp
                ' Before SetupForTransient fills the estimate, this shows "0 deg. R".
                Return EstimatedMaxTempRankine & " deg. R"
            Case GasTransSettingParamID.EstMaxMach
                Return EstimatedMaxMachNumber
            Case GasTransSettingParamID.AdvancedParamsGeneral
                Return MiscAdvancedParamsString()
            Case GasTransSettingParamID.AdvancedParamsInternalSolution
                Return InternalTransientSolutionParamsString()
            Case GasTransSettingParamID.OutputResolution
                Return If(OutputResolution = OutputResolutionEnum.AllStations, "All", "Inlet/Outlet only")
            Case GasTransSettingParamID.RadialNodesPerLayer
                Return RadialNodesPerLayer
            Case GasTransSettingParamID.ConsiderAxialHeatTransfer
                Return ConsiderAxialHeatTransfer
            Case Else
                Return "Not Implemented"
        End Select
    End Function


#End Region


#Region "Advanced Params Functions"

    ''' <summary>
    ''' Builds one "Label = value" line per setting, joined with vbNewLine. With defaults the first
    ''' line is "Create Transient Debug File = False".
    ''' </summary>
    Private Function MiscAdvancedParamsString() As String
        If ShowAdvancedOptions = False Then Return "N/A"
        Dim ReturnString As String = "Create Transient Debug File = " & GasTranDebug_WriteDebugToFile
        ReturnString &= vbNewLine & "Limit Properties to Saturation Conditions = " & LimitPropertiesToSaturation
        ReturnString &= vbNewLine & "Halt Solver When Saturation Conditions Encountered = " & HaltSolverWhenCondensationEncountered
        ReturnString &= vbNewLine & "Consider Boundaries Choked When Mach Number is Above = " & MachChoke
        ReturnString &= vbNewLine & "Finite Tank PSI for Trapezoid Rule = " & FiniteTank_PSI
        ReturnString &= vbNewLine & "Excessive Pipe Mach Number for Warning = " & Warn_ExcessivePipeMach_Amount
        ReturnString &= vbNewLine & "Mach Increase Amount for Warning = " & Warn_Substantial_MachIncrease_Amount
        ReturnString &= vbNewLine & "Maximum Transient Temperature Too Low Margin for Warning = " & Warn_MaxTempLowerMargin_Rankine
        ReturnString &= vbNewLine & "Saturation Temperature Margin for Warning = " & Warn_Condensation_Margin_Amount
        Return ReturnString
    End Function
    ''' <summary>
    ''' Lists the iteration limit, each tolerance and the bypass starting conditions, one per line.
    ''' It returns "N/A" while advanced options are hidden.
    ''' </summary>
    Private Function InternalTransientSolutionParamsString() As String
        If ShowAdvancedOptions = False Then Return "N/A"


        Dim ReturnString As String = "Internal Iteration Limit = " & GeneralInternalIterationLimit

        ReturnString &= vbNewLine & "Allow Small Objective Convergence = " & AllowSmallObjectiveConvergence


        ReturnString &= vbNewLine & "Branch Mass Balance Tolerance = " & BranchMass_Tol
        ReturnString &= vbNewLine & "Compressor Curve Tolerance = " & CompCurve_Tol
        ReturnString &= vbNewLine & "Compressor Curve Energy Tolerance = " & CompCurveEnergy_Tol
        ReturnString &= vbNewLine & "Compressor Controlled Tolerance = " & CompFixed_Tol
        ReturnString &= vbNewLine & "Compressor Controlled Energy Tolerance = " & CompFixedEnergy_Tol
        ReturnString &= vbNewLine & "Control Valve Parameter Tolerance = " & ControlValveParam_Tol
        ReturnString &= vbNewLine & "Cv from Flow Tolerance = " & CvFromFlow_Tol
        ReturnString &= vbNewLine & "Exit Cd (Subsonic) Tolerance = " & ExitCdSubsonic_Tol
        ReturnString &= vbNewLine & "Exit CdA (Sonic) Tolerance = " & ExitCdA_Tol
        ReturnString &= vbNewLine & "Exit Cv Tolerance = " & ExitCv_Tol
        ReturnString &= vbNewLine & "Finite Tank Mass Density Tolerance = " & FiniteTankMassDens_Tol
        ReturnString &= vbNewLine & "Finite Tank Energy Density Tolerance = " & FiniteTankEnerDens_Tol
        ReturnString &= vbNewLine & "Finite Tank Pressure Tolerance = " & FiniteTankPStag_Tol
        ReturnString &= vbNewLine & "Finite Tank Temperature Tolerance = " & FiniteTankTStag_Tol
        ReturnString &= vbNewLine & "Inline Cd (Subsonic) Tolerance = " & InlineCdSubsonic_Tol
        ReturnString &= vbNewLine & "Inline CdA (Sonic) Tolerance = " & InlineCdA_Tol
        ReturnString &= vbNewLine & "Inline Cv Tolerance = " & InlineCv_Tol
        ReturnString &= vbNewLine & "Inline K Factor Tolerance = " & InlineKFactor_Tol
        ReturnString &= vbNewLine & "Inline Resistance Curve Tolerance = " & InlineResistCurve_Tol
        ReturnString &= vbNewLine & "Known Mass Flow Tolerance = " & KnownMassFlow_Tol
        ReturnString &= vbNewLine & "Known Sonic Tolerance = " & KnownSonic_Tol
        ReturnString &= vbNewLine & "Sonic Area from Known Flow Tolerance = " & SonicAreaKnownMassFlow_Tol
        ReturnString &= vbNewLine & "Stagnation Pressure Inflow Tolerance = " & StagPressInflow_Tol
        ReturnString &= vbNewLine & "Stagnation Pressure Inflow K Factor Tolerance = " & StagPressInflowKFactor_Tol
        ReturnString &= vbNewLine & "Stagnation Pressure Outflow Tolerance = " & StagPressOutflow_Tol
        ReturnString &= vbNewLine & "Stagnation Pressure Outflow K Factor Tolerance = " & StagPressOutflowKFactor_Tol
        ReturnString &= vbNewLine & "Static Pressure Inflow K Factor Tolerance = " & StaticPressInflowKFactor_Tol
        ReturnString &= vbNewLine & "Static Pressure Outflow K Factor Tolerance = " & StaticPressOutflowKFactor_Tol

        ReturnString &= vbNewLine & "Branch Absolute Pressure Band = " & BranchAbsolutePressureBand

        ReturnString &= vbNewLine & "Initial Pressure for AFT Arrow Bypass = " & BypassArrowInitialPressure_psia
        ReturnString &= vbNewLine & "Initial Velocity for AFT Arrow Bypass = " & BypassArrowInitialVelocity_fps
        ReturnString &= vbNewLine & "Initial Temperature for AFT Arrow Bypass = " & BypassArrowInitialTemperature_rankine

        Return ReturnString

    End Function

    ''' <summary>
    ''' Not gated by ShowAdvancedOptions. Its keys reuse the display labels, and it also includes
    ''' the estimated maximum Mach, the low Mach margin and the axial conduction switch, which the
    ''' two display strings omit. Labels must stay unique or Add throws.
    ''' </summary>
    Friend Function CreateAdvancedParamsDictionary() As Dictionary(Of String, String)

        Dim resultDictionary As New Dictionary(Of String, String)

        resultDictionary.Add("Create Transient Debug File", GasTranDebug_WriteDebugToFile.ToString)
        resultDictionary.Add("Limit Properties to Saturation Conditions", LimitPropertiesToSaturation.ToString)
        resultDictionary.Add("Halt Solver When Saturation Conditions Encountered", HaltSolverWhenCondensationEncountered.ToString)
        resultDictionary.Add("Estimated Maximum Pipe Mach Number During Transient", EstimatedMaxMachNumber.ToString)
        resultDictionary.Add("Consider Boundaries Choked When Mach Number is Above", MachChoke.ToString)
        resultDictionary.Add("Finite Tank PSI for Trapezoid Rule", FiniteTank_PSI.ToString)
        resultDictionary.Add("Excessive Pipe Mach Number for Warning", Warn_ExcessivePipeMach_Amount.ToString)
        resultDictionary.Add("Mach Increase Amount for Warning", Warn_Substantial_MachIncrease_Amount.ToString)
        resultDictionary.Add("Maximum Transient Temperature Too Low Margin for Warning", Warn_MaxTempLowerMargin_Rankine.ToString)
        resultDictionary.Add("Saturation Temperature Margin for Warning", Warn_Condensation_Margin_Amount.ToString)
        resultDictionary.Add("Warn Est Mach Low Margin", Warn_MaxMachLowerThanEstimate_Margin.ToString)

        'iteration related
        resultDictionary.Add("Internal Iteration Limit", GeneralInternalIterationLimit.ToString)
        resultDictionary.Add("Allow Small Objective Convergence", AllowSmallObjectiveConvergence.ToString)
        resultDictionary.Add("Branch Mass Balance Tolerance", BranchMass_Tol.ToString)
        resultDictionary.Add("Compressor Curve Tolerance", CompCurve_Tol.ToString)
        resultDictionary.Add("Compressor Curve Energy Tolerance", CompCurveEnergy_Tol.ToString)
        resultDictionary.Add("Compressor Controlled Tolerance", CompFixed_Tol.ToString)
        resultDictionary.Add("Compressor Controlled Energy Tolerance", CompFixedEnergy_Tol.ToString)
        resultDictionary.Add("Control Valve Parameter Tolerance", ControlValveParam_Tol.ToString)
        resultDictionary.Add("Cv from Flow Tolerance", CvFromFlow_Tol.ToString)
        resultDictionary.Add("Exit Cd (Subsonic) Tolerance", ExitCdSubsonic_Tol.ToString)
        resultDictionary.Add("Exit CdA (Sonic) Tolerance", ExitCdA_Tol.ToString)
        resultDictionary.Add("Exit Cv Tolerance", ExitCv_Tol.ToString)
        resultDictionary.Add("Finite Tank Mass Density Tolerance", FiniteTankMassDens_Tol.ToString)
        resultDictionary.Add("Finite Tank Energy Density Tolerance", FiniteTankEnerDens_Tol.ToString)
        resultDictionary.Add("Finite Tank Pressure Tolerance", FiniteTankPStag_Tol.ToString)
        resultDictionary.Add("Finite Tank Temperature Tolerance", FiniteTankTStag_Tol.ToString)
        resultDictionary.Add("Inline Cd (Subsonic) Tolerance", InlineCdSubsonic_Tol.ToString)
        resultDictionary.Add("Inline CdA (Sonic) Tolerance", InlineCdA_Tol.ToString)
        resultDictionary.Add("Inline Cv Tolerance", InlineCv_Tol.ToString)
        resultDictionary.Add("Inline K Factor Tolerance", InlineKFactor_Tol.ToString)
        resultDictionary.Add("Inline Resistance Curve Tolerance", InlineResistCurve_Tol.ToString)
        resultDictionary.Add("Known Mass Flow Tolerance", KnownMassFlow_Tol.ToString)
        resultDictionary.Add("Known Sonic Tolerance", KnownSonic_Tol.ToString)
        resultDictionary.Add("Sonic Area from Known Flow Tolerance", SonicAreaKnownMassFlow_Tol.ToString)
        resultDictionary.Add("Stagnation Pressure Inflow Tolerance", StagPressInflow_Tol.ToString)
        resultDictionary.Add("Stagnation Pressure Inflow K Factor Tolerance", StagPressInflowKFactor_Tol.ToString)
        resultDictionary.Add("Stagnation Pressure Outflow Tolerance", StagPressOutflow_Tol.ToString)
        resultDictionary.Add("Stagnation Pressure Outflow K Factor Tolerance", StagPressOutflowKFactor_Tol.ToString)
        resultDictionary.Add("Static Pressure Inflow K Factor Tolerance", StaticPressInflowKFactor_Tol.ToString)
        resultDictionary.Add("Static Pressure Outflow K Factor Tolerance", StaticPressOutflowKFactor_Tol.ToString)

        resultDictionary.Add("Branch Absolute Pressure Band", BranchAbsolutePressureBand.ToString)

        resultDictionary.Add("Initial Pressure for AFT Arrow Bypass", BypassArrowInitialPressure_psia.ToString)
        resultDictionary.Add("Initial Velocity for AFT Arrow Bypass", BypassArrowInitialVelocity_fps.ToString)
        resultDictionary.Add("Initial Temperature for AFT Arrow Bypass", BypassArrowInitialTemperature_rankine.ToString)

        resultDictionary.Add("Calculate Axial Pipe and Fluid Conduction when pipe heat transfer in use", ConsiderAxialHeatTransfer.ToString)


        Return resultDictionary
    End Function
    ''' <summary>
    ''' Works like CreateDifferenceDictionary but over the labelled advanced parameters only. If
    ''' this has BranchMass_Tol 0.0002 and the other 0.0001, the result holds "Branch Mass Balance
    ''' Tolerance" with this side's "0.0002".
    ''' </summary>
    Friend Function CreateAdvancedParamDifferenceDictionary(OtherGasTranSettings As SolverGasTranSettings) As Dictionary(Of String, String)



        Dim OtherDictionary = OtherGasTranSettings.CreateAdvancedParamsDictionary
        Dim DictionaryThis = CreateAdvancedParamsDictionary()


        Dim difference = DictionaryThis.Except(OtherDictionary)

        Dim resultdictionary = difference.ToDictionary(Function(x) x.Key, Function(x) x.Value)

        Return resultdictionary
    End Function


#End Region

End Class
