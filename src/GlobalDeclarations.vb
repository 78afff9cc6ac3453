''' <summary>
''' Program-wide state: the edition and version globals that Version.SetVersionInfo fills, the
''' model's pipe and junction lists and the main window.
''' </summary>
Module GlobalDeclarations

    Friend ViewerVersion As Boolean
    Friend AcademicVersion As Boolean
    Friend DemoType As Integer
    Friend ComplexityLevel As Integer
    Friend MaxAllowedPipes As Integer
    Friend AppName As String
    Friend AppNameVer As String
    Friend AFTAppName As String
    Friend AFTAppNameVer As String
    Friend AppVersion As String
    Friend AppRD As String
    Friend ChempakVersionRequired As String
    Friend ProjectName As String = "Untitled"

    ''' <summary>True when running as the built program: the On Error Resume Next blocks are active.</summary>
    Friend EXE_Mode As Boolean

    Friend FORMMDI As MDI_Form
    ''' <summary>The Visual Report window (Output > Visual Report) and its magnifier.</summary>
    Friend FORMVisual As VisualReport_Form
    Friend FormMagnifierVR As RENVEVIAView_Magnifier_Form

    ''' <summary>What a click on the Visual Report diagram does.</summary>
    Friend Enum visualReportModeEnum
        visualReportModeNone
        visualReportModeAnnotate
        visualReportModePan
        visualReportModeSelecting
        visualReportModeGroupDrag
    End Enum

    ''' <summary>State of the Visual Report's pipe colour animation.</summary>
    Friend Enum AnimationModeEnum
        AnimationModeStop
        AnimationModeRun
        AnimationModePause
    End Enum

    ''' <summary>The main window's primary windows (a window's Tag).</summary>
    Friend Enum PrimaryWindowEnum
        WORKSPACE_WINDOW
        VISUAL_REPORT_WINDOW
    End Enum

    ''' <summary>Model objects, 1-based (index 0 unused).</summary>
    Friend PipeObj As New List(Of Pipe_Cls) From {Nothing}
    Friend JctObj As New List(Of JunctionCommon) From {Nothing}
    Friend MaxPipeIndex As Integer
    Friend MaxJctIndex As Integer

    Friend TransOutFile As New TransientOutputFile

    ''' <summary>The graph of Output > Graph while its window is open.</summary>
    Friend FORMGraph As Graph_UC

    Friend AutoSaveMgr As New AutoSave

    ''' <summary>The checkpoint a run continues from (when CheckpointIsActive).</summary>
    Friend Checkpoint As New Checkpoint
    ''' <summary>The next run continues from Checkpoint instead of starting afresh.</summary>
    Friend CheckpointIsActive As Boolean
    ''' <summary>A continued run appends to its earlier output file instead of writing a new one.</summary>
    Friend CheckpointAppendMode As Boolean
    ''' <summary>No checkpoints are taken during the run.</summary>
    Friend CheckpointDisable As Boolean
    ''' <summary>Stop time, seconds, of a run continued from a checkpoint.</summary>
    Friend CheckpointStopTimeSeconds As Single

    Friend SolutionStage As SolutionStageEnum

    ''' <summary>The application and version of the model file read last.</summary>
    Friend OriginalFileAppNum As appNumbers
    Friend OriginalFileVersion As Single

    ''' <summary>Extended time simulation and goal seek and control modules (not part of this program's editions).</summary>
    Friend XTSEnabled As Boolean
    Friend GSCEnabled As Boolean
    ''' <summary>Running without a user (batch runs from the command line).</summary>
    Friend BatchMode As Boolean

    Friend Enum diaChangeEnum
        diaInput
        diaInputReduced
        diaSolver
        diaSolverReduced
        diaANSSized
        diaANSSizedReduced
    End Enum

    Friend Enum MaxMinEnum
        MinFlag
        MaxFlag
    End Enum

    Friend Enum transientFrictionModelEnum
        FixedSteady
        TV_Simple
        TV_Brunone
    End Enum

    Friend Enum optobjCostTypeEnum
        optobjCostTotalCombined
        optobjCostTypeMaterial
        optobjCostTypeInstallation
        optobjCostTypeMaintenance
    End Enum

    Friend Enum TraceTypeEnum
        Flux
        PowerAndNumberTurns
    End Enum

    Friend Enum appNumbers
        appNumberCurrent
        appNumberFathom
        appNumberArrow
        appNumberImpulse
        appNumberMercury
        appNumberTitan
        appNumberXStream
    End Enum

    Friend Enum analysisTypeEnum
        analysisTypeSteady
        analysisTypeSteadyMOC
        analysisTypeTransientWH
        analysisTypeTransientXTS
    End Enum

    Friend Enum saverestoreEnum
        dataSave
        dataRestore
        dataClear
    End Enum

    Friend Enum pipeorientationEnum
        pipeorientationHorizontal
        pipeorientationVertical
        pipeorientationAngled
        pipeorientationMixed
    End Enum

    Friend Enum SpecCondEnum
        SPECIAL_NONE
        SPECIAL_CLOSED
        SPECIAL_OPEN
        SPECIAL_OPEN_NEVER_CONTROL
    End Enum

    Friend Enum PopUpConstants
        popupAllData
    End Enum

    Friend Enum ChokeParams
        NotChoked
        ChokedInlet
        ChokedOutlet
    End Enum

    ''' <summary>
    ''' Pipe heat-transfer model (the model-file number). Pipe_Cls.ParseData reads 1, 3, 4 and 7 as
    ''' Adiabatic, so those numbers hold the models the transient run does not use. Convection to
    ''' BuriedPipe have the wall thermal grid of the run. HeatFluxWithConvection is Convection_HeatFlux.
    ''' </summary>
    Friend Enum HT
        Adiabatic = 0
        HeatFluxWithConvection_Variable = 1
        Isothermal = 2
        CalcHeatFluxWithConv = 3
        CalcHeatFluxWithConvSimple = 4
        HeatFlux = 5
        FixedHeatRate = 6
        U_Specified = 7
        Convection = 8
        Convection_HeatFlux = 9
        HeatFluxWithConvection = 9
        Convection_HeatTrace = 10
        BuriedPipe = 11
    End Enum

    Friend Enum transFilePipeEnum
        transFileLiquidStation
        transFilePctLiquidFull
        transFilePipeBeta
        transFilePipeCumLength
        transFilePipeDensity
        transFilePipeDensityStag
        transFilePipeDynamicViscosity
        transFilePipeEGL
        transFilePipeElevation
        transFilePipeEnthalpy
        transFilePipeEnthalpyStag
        transFilePipeEstimatedSuperheat
        transFilePipeFFactor
        transFilePipeGamma
        transFilePipeHGL
        transFilePipeIm
        transFilePipeLiquidElevation
        transFilePipeLiquidHeight
        transFilePipeMachNumber
        transFilePipeMassFlow
        transFilePipeMassFlowDown
        transFilePipeMassFlowDownIntegrated
        transFilePipeMassFlowIntegrated
        transFilePipeMassFlowUp
        transFilePipeMassFlowUpIntegrated
        transFilePipeMassFluidPipeTotal
        transFilePipeMassFluidStation
        transFilePipePressureStag
        transFilePipePressureStatic
        transFilePipeReynoldsNum
        transFilePipeReynoldsNumDown
        transFilePipeReynoldsNumUp
        transFilePipeSonicVelocity
        transFilePipeSpecHeat
        transFilePipeTemperature
        transFilePipeTemperatureInnerSurface
        transFilePipeTemperatureOuterSurface
        transFilePipeTemperatureSaturation
        transFilePipeTemperatureSelectLoc
        transFilePipeTemperatureStag
        transFilePipeTemperatureSuperheat
        transFilePipeVaporTemperature
        transFilePipeVaporVolume
        transFilePipeVelocity
        transFilePipeVelocityDown
        transFilePipeVelocityUp
        transFilePipeVmVsm
        transFilePipeVolFlow
        transFilePipeVolFlowDown
        transFilePipeVolFlowDownIntegrated
        transFilePipeVolFlowIntegrated
        transFilePipeVolFlowUp
        transFilePipeVolFlowUpIntegrated
    End Enum

    ''' <summary>
    ''' Steady and axial-point graph parameters. Each shares its number with a transFilePipeEnum
    ''' member: the graph keeps one parameter field for both kinds and converts between them by
    ''' number (GraphTransient.SetupGraphSteady, Pipe_Cls.GetAllPipeDesignAlertsMatchingGraphParam).
    ''' Those that no code pairs take numbers past transFilePipeEnum.
    ''' </summary>
    Friend Enum GraphProfileEnum
        GraphProfilePressureStagnation = transFilePipeEnum.transFilePipeVelocity
        GraphProfilePressureStag = GraphProfilePressureStagnation
        GraphProfilePressureStatic = transFilePipeEnum.transFilePipeVelocityUp
        GraphProfileTemperatureStagnation = transFilePipeEnum.transFilePipeElevation
        GraphProfileTemperatureStatic = transFilePipeEnum.transFilePipeCumLength
        GraphProfileTemperatureWall = transFilePipeEnum.transFilePipeMassFlowIntegrated
        GraphProfileTemperatureOuterSurf = transFilePipeEnum.transFilePipeVolFlowDownIntegrated
        GraphProfileTemperatureSaturation = transFilePipeEnum.transFilePipeLiquidElevation
        GraphProfileTemperatureSuperheat = transFilePipeEnum.transFilePctLiquidFull
        GraphProfileConductivity = transFilePipeEnum.transFilePipePressureStag
        GraphProfileConvectionCoefficientExternal = transFilePipeEnum.transFilePipePressureStatic
        GraphProfileConvectionCoefficientInternal = transFilePipeEnum.transFilePipeEGL
        GraphProfileConvectionCoefficientOverall = transFilePipeEnum.transFilePipeLiquidHeight
        GraphProfileDensityStatic = transFilePipeEnum.transFilePipeHGL
        GraphProfileDensityStagnation = transFilePipeEnum.transFilePipeMassFlow
        GraphProfileEnthalpyStatic = transFilePipeEnum.transFilePipeMassFlowUp
        GraphProfileEnthalpyStagnation = transFilePipeEnum.transFilePipeMassFlowDown
        GraphProfileMassFlowrate = transFilePipeEnum.transFilePipeVolFlowDown
        GraphProfileSpecificHeat = transFilePipeEnum.transFilePipeVaporVolume
        GraphProfileVolumetricFlowrate = transFilePipeEnum.transFilePipeVolFlowUpIntegrated
        GraphProfileVelocity = transFilePipeEnum.transFilePipeMassFlowUpIntegrated
        GraphProfileVelocitySonic = transFilePipeEnum.transFilePipeMassFlowDownIntegrated
        GraphProfileViscosity = transFilePipeEnum.transFilePipeVolFlowIntegrated
        GraphProfileCompressibilityFactor = 100
        GraphProfileELEVATION = 101
        GraphProfileFrictionFactor = 102
        GraphProfileMachNumber = 103
        GraphProfileReynoldsNumber = 104
    End Enum

    ''' <summary>The lines of a profile graph (GraphTransient.ProfilePlots).</summary>
    Friend Enum paramValEnum
        paramValMax
        paramValMin
        paramValMaxMin
        paramValSteadyState
        paramValAnimateOutfile
        paramValAnimateSolver
        paramValDesignAlertMax
        paramValDesignAlertMin
    End Enum

    ''' <summary>The lines of a gradeline graph (GraphTransient.GradelinePlots).</summary>
    Friend Enum paramValGradelineEnum
        paramValGradelineNone
    End Enum

    ''' <summary>Plot kinds of GraphTransient.SetupMaxMinScale and SetupMaxMinVals (0 profile, 1 gradeline).</summary>
    Friend Enum ProfilePlotTypeEnum
        pDS_PlotProfile = 0
        pDS_PlotGradeline = 1
    End Enum

    ''' <summary>A graph axis.</summary>
    Friend Enum GraphAxisXYEnum
        GraphAxisX
        GraphAxisY
    End Enum

    Friend Enum solverValueTypeEnum
        solverValueTypeAll
        solverValueTypeGSC
        solverValueTypeXTS
    End Enum

    ''' <summary>
    ''' Steady values along a pipe, stored as the output file's axial points in this order. They
    ''' count from 1 (the reader takes parameter n from block n - 1) and the distance X is 1.
    ''' </summary>
    Friend Enum PipeInternalParameters
        PIPE_INTERNAL_X = 1
        PIPE_INTERNAL_A
        PIPE_INTERNAL_CP
        PIPE_INTERNAL_FF
        PIPE_INTERNAL_H
        PIPE_INTERNAL_HCONV_EXT
        PIPE_INTERNAL_HCONV_INT
        PIPE_INTERNAL_HO
        PIPE_INTERNAL_KT
        PIPE_INTERNAL_MACH
        PIPE_INTERNAL_MDOT
        PIPE_INTERNAL_MU
        PIPE_INTERNAL_P
        PIPE_INTERNAL_PO
        PIPE_INTERNAL_Q
        PIPE_INTERNAL_RHO
        PIPE_INTERNAL_RHO_O
        PIPE_INTERNAL_RN
        PIPE_INTERNAL_T
        PIPE_INTERNAL_TO
        PIPE_INTERNAL_TSAT
        PIPE_INTERNAL_TSUPHEAT
        PIPE_INTERNAL_TWALL
        PIPE_INTERNAL_T_OUT_SURF
        PIPE_INTERNAL_U_TOT
        PIPE_INTERNAL_V
        PIPE_INTERNAL_Z
    End Enum

    Friend Enum PumpCtrlTypeEnum
        PumpCtrlTypeMassFlow
        PumpCtrlTypePressureRatio
        PumpCtrlTypeVolFlow
    End Enum

    Friend Enum transJctOutEnum
        transJctOutAllDH
        transJctOutAllDPFriction
        transJctOutAllDPTotal
        transJctOutAllDensityStaticIn
        transJctOutAllDensityStaticOut
        transJctOutAllEGLIn
        transJctOutAllEGLOut
        transJctOutAllHGLIn
        transJctOutAllHGLOut
        transJctOutAllMdotIn
        transJctOutAllMdotOut
        transJctOutAllPStagIn
        transJctOutAllPStagOut
        transJctOutAllPStaticIn
        transJctOutAllPStaticOut
        transJctOutAllTStagIn
        transJctOutAllTStagOut
        transJctOutAllTStaticIn
        transJctOutAllTStaticOut
        transJctOutAllTempStaticIn
        transJctOutAllTempStaticOut
        transJctOutAllVelocityIn
        transJctOutAllVelocityOut
        transJctOutAllVolFlowIn
        transJctOutAllVolFlowOut
        transJctOutCheckValveCv
        transJctOutCheckValveK
        transJctOutCheckValveKv_Metric
        transJctOutCompressorDH
        transJctOutCompressorDPFriction
        transJctOutCompressorDPTotal
        transJctOutControlValveCv
        transJctOutControlValveK
        transJctOutControlValveKv_Metric
        transJctOutControlValvePctOpen
        transJctOutControlValveXT
        transJctOutFiniteTankDensity
        transJctOutFiniteTankEnergy
        transJctOutFiniteTankEnthalpy
        transJctOutFiniteTankMass
        transJctOutFiniteTankPressureStag
        transJctOutFiniteTankTemperatureStag
        transJctOutFiniteTankTotalVolume
        transJctOutPumpDH
        transJctOutPumpDPFriction
        transJctOutPumpDPTotal
        transJctOutPumpPower
        transJctOutPumpSpeed
        transJctOutPumpTorqueHydraulic
        transJctOutPumpTorqueMotor
        transJctOutReliefValveCv
        transJctOutReliefValveK
        transJctOutReliefValveKv_Metric
        transJctOutSprayOutVolFlow
        transJctOutValveCv
        transJctOutValveK
        transJctOutValveKv_Metric
        transJctOutValvePctOpen
        transJctOutValveXt
    End Enum

    Friend Enum MultiScenErrorEnum
        multiscenerrorNone
        multiscenerrorXTSDeltaTime
        multiscenerrorXTSFrequency
        multiscenerrorXTSStartTime
        multiscenerrorXTSSteps
    End Enum

    Friend Enum TransObjTypeEnum
        TransObjTypeAddLossCostReport
        TransObjTypeChempakIR
        TransObjTypeFluidJctInfo
        TransObjTypeFluidPipeInfo
        TransObjTypeGoal
        TransObjTypeHex
        TransObjTypeJct
        TransObjTypeJctCostReport
        TransObjTypeJunction
        TransObjTypeNone
        TransObjTypeOptCV
        TransObjTypeOptGenJct
        TransObjTypeOptPipe
        TransObjTypeOptPump
        TransObjTypePipe
        TransObjTypePipeCostReport
        TransObjTypePipeHT
        TransObjTypePump
        TransObjTypeSlurry
        TransObjTypeTank
        TransObjTypeValve
        TransObjTypeVariable
    End Enum

    Friend Enum backupEnum
        backupJunctions
        backupPipes
        backupPipesAndJunctions
    End Enum

    Friend Enum fluidVariablePropertiesEnum
        fluidVariablePropertiesConstant
    End Enum

    Friend Enum Enum_CodeBase
        WebBrowserApp
    End Enum

    ''' <summary>Flow of a compressor or pump curve: corrected (mass) flow or volumetric flow.</summary>
    Friend Enum PumpFlowTypeEnum
        PumpFlowTypeCorrected = 0
        PumpFlowTypeVolumetric = 1
        ptFlowVolume = 1
    End Enum

    ''' <summary>A compressor or pump curve as a polynomial in flow or as raw data interpolated.</summary>
    Friend Enum PumpCurveFitTypeEnum
        PumpCurveFit_Polynomial = 0
        PumpCurveFit_RawDataWO = 1
    End Enum

    ''' <summary>Whether an exit or back pressure is a stagnation or a static pressure.</summary>
    Friend Enum PressureTypeEnum
        PressureTypeStagnation = 0
        PressureTypeStatic = 1
    End Enum

    ''' <summary>Whether a compressor curve gives static or stagnation pressures.</summary>
    Friend Enum CurveStatnessEnum
        StaticCurve = 0
        StagCurve = 1
    End Enum

    ''' <summary>What a pipe end links to. No pump pressure type has the value of ToValve (see SolverGasTransCalc.CompressorBoundaries).</summary>
    Friend Enum PipeLinkToTypeEnum
        ToValve = -1
    End Enum

    ''' <summary>Groups of the user-interface texts (LanguageObj).</summary>
    Friend Enum LangGroupEnum
        langgroupEVENT_MESSAGES
    End Enum

    ''' <summary>Module access of the main window (a licence); none unless granted.</summary>
    Friend Enum gscAccessEnum
        gscAccessNone = 0
        gscAccessUse = 1
    End Enum

    Friend Enum pfaAccessEnum
        pfaAccessNone = 0
        pfaAccessUse = 1
        ''' <summary>The pulsation sections of the Analysis Setup are optional.</summary>
        pfaAccessIgnore = 2
    End Enum

    Friend Enum pulsationFreqAnalysisModeEnum
        None = 0
        SteadyStatePulsation = 1
        NaturalFrequencyEvaluation = 2
    End Enum

    ''' <summary>How the ambient pressure varies with elevation (the output file stores 0, 1, 2).</summary>
    Friend Enum AmbientPressureVariationEnum
        ConstantPressure = 0
        SubZeroDensity = 1
        UseTable = 2
    End Enum

    ''' <summary>Loss factors of files of older versions given as equivalent lengths.</summary>
    Friend Enum alternateLossMethodEnum
        alternateLossMethodNone = 0
        alternateLossMethodEquivLength_English = 1
        alternateLossMethodEquivLength_Metric = 2
    End Enum

    ''' <summary>Whether this application has the Analysis Setup section: every section the Section enum names.</summary>
    Friend Function IsAnalysisSetupSectionValidForApp(ByVal Part As AnalysisSetup.Section) As Boolean
        Return [Enum].IsDefined(GetType(AnalysisSetup.Section), Part) AndAlso Part <> AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP
    End Function

    ''' <summary>Model-data report settings the pipes copy (TransferMDSettings, GetMDParamDictionary). Kept last: a pipe reads the globals above when made.</summary>
    Friend GeneralPipeDataObj As New Pipe_Cls

End Module
