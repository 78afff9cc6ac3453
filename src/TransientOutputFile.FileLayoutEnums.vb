Option Explicit On


Partial Friend Class TransientOutputFile

    ''' <summary>
    ''' Members take implicit values from 0 (PressureStatic) to 11 (AmbientTemperature), and these
    ''' are the saved positions, so reordering or inserting a member moves every later index.
    ''' </summary>
    Friend Enum PipeOutputParamTransient_SavedOrder_XStream

        '*****THIS ENUM SHOULD MATCH THE ONE IN transient.h IN XSTREAM(stream_lib\entities\xml_transient\header)!*****
        '*****THIS ENUM ALSO MATCHES THE ONE FOUND IN XoCompiler-Transient.pas!*****

        '!! It is helpful to keep variables in parallel sets (of four). That  !!
        '!! makes postprocessing much more convenient since much of the pipe  !!
        '!! fortran code uses this characteristic to convert array indexes   !!
        '!! from the full transient set to the equivalent slurry/pipeparam4  !!
        '!! subsets.

        PressureStatic
        TemperatureStatic
        EnthalpyStatic
        Velocity
        DensityStatic
        SonicVelocityStatic
        Beta
        Gamma
        SpecificHeat
        DynamicViscosity
        SaturationTemperature
        AmbientTemperature

    End Enum

    ''' <summary>
    ''' Values are 1-based positions in the general header record, each set by its place in the
    ''' list, so inserting a member shifts every later field.
    ''' </summary>
    Private Enum generalRecDefEnum
        generalRecDefFileVersion = 1
        generalRecDefAppNumber
        generalRecDefAppVersion
        generalRecDefDateCreated

        '// the following are actual counts of objects
        generalRecDefNumPipes
        generalRecDefNumStaticPipeParams
        generalRecDefNumPipeParams
        generalRecDefNumJcts
        generalRecDefNumStaticJctParams
        generalRecDefNumJctParams
        generalRecDefNumPumps
        generalRecDefNumPumpParams
        generalRecDefNumValves
        generalRecDefNumValveParams
        generalRecDefNumHexs
        generalRecDefNumHexParams
        generalRecDefNumTanks
        generalRecDefNumTankParams

        generalRecDefGSCVariables
        generalRecDefGSCGoals
        generalRecDefNumDataSets
        generalRecDefVarProps
        generalRecDefPAmbient
        generalRecDefXTS
        generalRecDefGSC
        generalRecDefSizing

        '// steady state conditioning data (xtsBounds?)
        generalRecDefNumTimeSteps
        generalRecDefFrequency
        generalRecDefDeltaTime
        generalRecDefStartTime
        generalRecDefStopTime
        generalRecDefNumOptPipes
        generalRecDefNumOptPipeParams
        generalRecDefNumOptPumps
        generalRecDefNumOptPumpParams
        generalRecDefNumOptCVs
        generalRecDefNumOptCvParams
        generalRecDefNumOptGenJcts
        generalRecDefNumOptGenJctParams
        generalRecDefSLRRun
        generalRecDefNumSlurryParams
        generalRecDefFluidSource
        generalRecDefNumPureFluids
        generalRecDefNumFluidPipeParams
        generalRecDefNumFluidJctParams
        generalRecDefNumPipeCRParams
        generalRecDefNumJctCRParams
        generalRecDefNumPAmbientVariation
        generalRecDefNumPAmbientDensity
        generalRecDefNumPAmbientPairs
        generalRecDefCavitationModeled
        generalRecDefPartiallFullPipes
        generalRecDefTotalDARecords
        generalRecDefNumForceSets
        generalRecDefNumParamsPerForceSet
        generalRecDefNumAxPointParams

        '// extensions for xStream 2.x.3.2348 generalRecDef record
        generalRecDefPipeRadialTempMode
        generalRecDefNumPipeHTParams

        ''' <summary>
        ''' This aliases the last member, so its value is 58, which is both the highest index and
        ''' the field count because the enum starts at 1. A field added after NumPipeHTParams must
        ''' take over this alias or it falls outside the range.
        ''' </summary>
        generalRecDefMax = generalRecDefNumPipeHTParams '// index of the last valid general data record member
    End Enum

    ''' <summary>
    ''' Each junction type restarts its indices at 1, so several names share one value and ToString
    ''' or Enum.GetName cannot tell the types apart; the caller must already know the junction type.
    ''' </summary>
    Friend Enum jctspecinputdataEnum '// separate input and output 'deref' enums to prevent top level confusion
        jctspecdatainputGasAccumTankVol = 1
        jctspecdatainputGasAccumMaxGasVol = 2
        jctspecdatainputGasAccumMinGasVol = 3
        jctspecdatainputGasAccumType = 4
        ''' <summary>
        ''' Each MaxParams equals the last index of its group, which is also that type's parameter
        ''' count, for example 4 for the gas accumulator. It must be raised when a parameter is
        ''' added.
        ''' </summary>
        jctspecdatainputGasAccumMaxParams = 4

        jctspecdatainputOrificeExitPress = 1
        jctspecdatainputOrificeMaxParams = 1

        jctspecdatainputPumpRatedSpeed = 1
        jctspecdatainputPumpSubPress = 2
        jctspecdatainputPumpFlowType = 3
        jctspecdatainputPumpAORUpper = 4
        jctspecdatainputPumpAORLower = 5
        jctspecdatainputPumpPORUpper = 6
        jctspecdatainputPumpPORLower = 7
        jctspecdatainputPumpType = 8
        jctspecdatainputPumpTransType = 9
        jctspecdatainputPumpMaxParams = 9

        jctspecdatainputReliefValveBackPress = 1
        jctspecdatainputReliefValveType = 2
        jctspecdatainputReliefValveMaxParams = 2

        jctspecdatainputSprayExitPress = 1
        jctspecdatainputSprayMaxParams = 1

        jctspecdatainputSurgeTankElevChange = 1
        jctspecdatainputSurgeTankMaxParams = 1

        jctspecdatainputTankBottomElev = 1
        jctspecdatainputTankMaxParams = 1

        jctspecdatainputValveBackPress = 1
        jctspecdatainputValveMaxParams = 1

        jctspecdatainputWeirUpBottomElev = 1
        jctspecdatainputWeirDownBottomElev = 2
        jctspecdatainputWeirMaxParams = 2
    End Enum

End Class
