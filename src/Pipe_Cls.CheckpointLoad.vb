' Restores a pipe's saved simulation state from a checkpoint record. It also defines the integer
' codes for pipe list items and a lazily built table of special-condition choices. LoadCheckpoint
' first takes over scalar status values. It then copies each flow and fluid-property quantity's
' per-section arrays from the checkpoint into the pipe's own fields and rebuilds three thermal
' arrays in multi-dimensional form. Last, it restores the pressure-tracking and network connector
' values. The special-condition table is built on first read and kept in its backing field, so
' later reads return that stored instance unchanged.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports PF = CodeBase.ProgFuncs_Mod
Imports GD = CodeBase.GlobalDeclarations
Imports INV = CodeBase.InventoryMenus_Mod
Imports UTIL = CodeBase.Utilities_Mod
Imports System.Windows.Forms
Imports EGIS.ShapeFileLib
Imports C1.Win
Imports xStrmPtLib
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Friend Class Pipe_Cls

#Region "Properties and constants"

    ''' <summary>
    ''' Integer codes for pipe list items, each given an explicit value. The values are not
    ''' contiguous: 22 is followed by 24, 28 by 30, 38 by 40, 67 by 69 and 77 by 98. Code that loops
    ''' over these codes or sizes an array by them must allow for the gaps instead of assuming a
    ''' dense range; the largest value is 166. Changing a member's number changes the integer every
    ''' user of the enum sees.
    ''' </summary>
    Friend Enum pipelistItems As Integer
        pipelistName = 1
        pipelistShow = 2
        pipelistSpecial = 3
        pipelistMaterial = 4
        pipelistSize = 5
        pipelistType = 6
        pipelistLength = 7
        pipelistGeometry = 8
        pipelistID = 9
        pipelistDefined = 10
        pipelistRoughness = 11
        pipelistNumParallelPipes = 12
        pipelistLosses = 13
        pipelistSysProps = 14
        pipelistSysPropPress = 15
        pipelistSysPropTemp = 16
        pipelistSysPropDen = 17
        pipelistSysPropVisc = 18
        pipelistSysPropVP = 19
        pipelistSysPropBulkMod = 20
        pipelistSysPropU = 21
        pipelistSysPropHCoef = 22
        ''' <summary>
        ''' No member takes 23, so a lookup by that integer finds no named item.
        ''' </summary>
        pipelistHTArea = 24
        pipelistHTModel = 25
        pipelistAmbTemp = 26
        pipelistHeatFlux = 27
        pipelistInitFlow = 28
        pipelistOptFlag = 30
        pipelistOptSize = 31
        pipelistOptConstraint = 32
        pipelistOptLink = 33
        pipelistCostDBsUsed = 34
        pipelistCostMultMaterial = 35
        pipelistCostMultAddLoss = 36
        pipelistCostMultInstall = 37
        pipelistCostMultMaint = 38
        pipelistJunctions = 40
        pipelistShowOnWksp = 41
        pipelistShowInOutput = 42
        pipelistShowOnVR = 43
        pipelistDesignFactorHeatTransfer = 51
        pipelistDesignAlert = 52
        pipelistDesignFactor = 53
        pipelistDesignFactorLoss = 54
        pipelistOuterPipeID = 55
        pipelistInnerPipeOD = 56
        pipelistFlowArea = 57
        pipelistWetPerimiter = 58
        pipelistCoilDia = 59
        pipelistViscModel = 60
        pipelistStockType = 61
        pipelistViscConst1 = 62
        pipelistViscConst2 = 63
        pipelistViscConst3 = 64
        pipelistViscConst4 = 65
        pipelistDuctWidth = 66
        pipelistDuctHeight = 67

        pipelistStaticBoundary = 69
        pipelistHTResistance = 70
        pipelistConductivityUnits = 71
        pipelistThicknessUnits = 72
        pipelistResistanceGeometry = 73 ' Thermal resistance geometry type
        pipelistPipeColor = 75
        pipelistPipeStype = 76
        pipelistPipeThickness = 77
        ''' <summary>
        ''' Numbering jumps from 77 to 98 here, and later from 110 to 121 and from 121 to 130.
        ''' </summary>
        pipelistNotes = 98
        pipelistClosedBy = 99
        pipelistServiceStart = 101
        pipelistServiceEnd = 102
        pipelistScalingFactor = 104
        pipelistScaledHydDiameter = 105
        pipelistInsulationType = 106
        pipelistInsulationSource = 107
        pipelistInsulationThickness = 108
        pipelistOptZeroInitalCost = 110
        pipelistPartialFull = 121
        pipelistWallThickness = 130
        pipelistModulusElasticity = 131
        pipelistPoissonRatio = 132
        pipelistRestraintType = 133
        pipelistRestraintValue = 134
        pipelistWavespeed = 135
        pipelistWavespeedSource = 136
        pipelistImpedance = 137
        pipelistNumThermalSections = 138
        pipelistReferencePressure = 139
        pipelistEquivalentLengths = 140
        pipelistFluidVelocity = 141
        pipelisetAmbientFluid = 142
        pipelistBuriedPipeDepth = 143
        pipelistHeatTrace = 144
        pipelistRockSoilRigidity = 145
        pipelistTraceType = 146
        pipelistPowerPerLen = 147
        pipelistNumTurnsPerLen = 148
        pipelistNumTransSections = 149
        pipelistIsJctConnector = 150
        pipelistUseTemperatureOverride = 151
        pipelistNumIntermediateElevations = 152
        pipelistShowEquivalentLengths = 153
        pipelistEquivalentLengthUnits = 154
        pipelistBuriedPipeWaveSpeedIncrease = 155
        pipelistElevationGain = 156
        pipelistAbsolutePipeRoughness = 157
        pipelistCompressiveStrength = 158
        pipelistNominalPipeDiameter = 159
        pipelistPipeInnerDiameter = 160
        pipelistInternalVolume = 161
        pipelistPipeElongationDueToIntPressure_incrementalPiping = 162
        pipelistThermalExpansionCoefficient = 163
        pipelistThermalConductivityTapPipe = 164
        pipelistInternalTemperatureTransmitterLocation = 165
        ''' <summary>
        ''' Highest value in the enum; a new member either fills a gap or takes a value above 166.
        ''' </summary>
        pipelistTransmitTemperatureRecord = 166
    End Enum

    ''' <summary>
    ''' Builds the map from special-condition codes to display text on first read, then returns the
    ''' stored map on every later read. The first read fixes the content for good. If
    ''' GetAppNumber("") returns 9 or 20 at that moment, the dictionary is created but left empty,
    ''' and later reads return that same empty map because the field is no longer Nothing. For
    ''' example, a first read with any other app number gives two entries, None and Closed, and a
    ''' later change of app number does not alter them.
    ''' </summary>
    Public ReadOnly Property SpecialConditionOptions As Dictionary(Of GD.SpecCondEnum, String)
        Get
            If mvarSpecialConditionOptions Is Nothing Then
                mvarSpecialConditionOptions = New Dictionary(Of GD.SpecCondEnum, String)
                ' GetAppNumber is called with the same empty argument on both sides. AndAlso skips
                ' the second call when the first already returned 9, and entries are added only
                ' when neither result is 9 or 20.
                If GetAppNumber("") <> 9 AndAlso GetAppNumber("") <> 20 Then
                    ' configure based on model type.
                    mvarSpecialConditionOptions.Add(GlobalDeclarations.SpecCondEnum.SPECIAL_NONE, "None")
                    ' Dictionary.Add throws on a duplicate key, but this block runs only right
                    ' after a new dictionary is created, so each key is added once.
                    mvarSpecialConditionOptions.Add(GlobalDeclarations.SpecCondEnum.SPECIAL_CLOSED, "Closed")
                End If
            End If
            ' Callers receive the stored instance itself rather than a copy. Entries they add or
            ' remove therefore persist for every later read of this property.
            Return mvarSpecialConditionOptions
        End Get
    End Property

#End Region

    ''' <summary>
    '''     SUBROUTINE LoadCheckpoint: Load data from Checkpoint object
    '''     Created        ; 19-03-01
    ''' </summary>
    ''' <param name="Chk"> Checkpoint object to load from </param>
    ''' <remarks></remarks>
    Friend Sub LoadCheckpoint(Chk As Checkpoint.CheckpointPipe)

        ' Overwrites this pipe's transient solution state in place with the values held by Chk. If
        ' Chk is Nothing, this first access throws before any field has changed. An exception at
        ' any later step leaves the fields assigned before it already overwritten, so the pipe
        ' would hold a mix of prior and restored state.
        mvarNumber = Chk.mvarNumber

        ' Note additional variables 
        LiquidMassCurrent = Chk.LiquidMassCurrent
        ' The liquid-fill, partial-pipe and moving-boundary scalars are plain assignments, taken
        ' over before any section array is touched.
        CalcAsLiquidFull = Chk.CalcAsLiquidFull
        IsLiquidFull = Chk.IsLiquidFull
        PartialPipeStatus = Chk.PartialPipeStatus
        PartialPipeEmptiedFlag = Chk.PartialPipeEmptiedFlag
        PartialPipeEmptiedTime = Chk.PartialPipeEmptiedTime
        PressureAtMovingBoundary = Chk.PressureAtMovingBoundary

        ' Each Checkpoint.CopyArray call names the checkpoint array first and the pipe's field
        ' second, so data moves from Chk into this pipe. Most per-section quantities come as a
        ' group of six arrays: Old, New, Min, Max, MinTime and MaxTime. A new per-section field on
        ' the pipe is restored only if a matching line is added here and the checkpoint carries a
        ' field of that name.
        Checkpoint.CopyArray(Chk.mvarPStaticSecOld, mvarPStaticSecOld)
        Checkpoint.CopyArray(Chk.mvarPStaticSecNew, mvarPStaticSecNew)
        Checkpoint.CopyArray(Chk.mvarPStaticSecMin, mvarPStaticSecMin)
        Checkpoint.CopyArray(Chk.mvarPStaticSecMax, mvarPStaticSecMax)
        Checkpoint.CopyArray(Chk.mvarPStaticSecMinTime, mvarPStaticSecMinTime)
        Checkpoint.CopyArray(Chk.mvarPStaticSecMaxTime, mvarPStaticSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarPStagSecOld, mvarPStagSecOld)
        Checkpoint.CopyArray(Chk.mvarPStagSecNew, mvarPStagSecNew)
        Checkpoint.CopyArray(Chk.mvarPStagSecMin, mvarPStagSecMin)
        Checkpoint.CopyArray(Chk.mvarPStagSecMax, mvarPStagSecMax)
        Checkpoint.CopyArray(Chk.mvarPStagSecMinTime, mvarPStagSecMinTime)
        Checkpoint.CopyArray(Chk.mvarPStagSecMaxTime, mvarPStagSecMaxTime)
        ' The temperature quantities (static, stagnation, saturation and superheat) follow the
        ' same six-array pattern as the static and stagnation pressure groups above.
        Checkpoint.CopyArray(Chk.mvarTStaticSecOld, mvarTStaticSecOld)
        Checkpoint.CopyArray(Chk.mvarTStaticSecNew, mvarTStaticSecNew)
        Checkpoint.CopyArray(Chk.mvarTStaticSecMin, mvarTStaticSecMin)
        Checkpoint.CopyArray(Chk.mvarTStaticSecMax, mvarTStaticSecMax)
        Checkpoint.CopyArray(Chk.mvarTStaticSecMinTime, mvarTStaticSecMinTime)
        Checkpoint.CopyArray(Chk.mvarTStaticSecMaxTime, mvarTStaticSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarTStagSecOld, mvarTStagSecOld)
        Checkpoint.CopyArray(Chk.mvarTStagSecNew, mvarTStagSecNew)
        Checkpoint.CopyArray(Chk.mvarTStagSecMin, mvarTStagSecMin)
        Checkpoint.CopyArray(Chk.mvarTStagSecMax, mvarTStagSecMax)
        Checkpoint.CopyArray(Chk.mvarTStagSecMinTime, mvarTStagSecMinTime)
        Checkpoint.CopyArray(Chk.mvarTStagSecMaxTime, mvarTStagSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarTemperatureSaturationSecOld, mvarTemperatureSaturationSecOld)
        Checkpoint.CopyArray(Chk.mvarTemperatureSaturationSecNew, mvarTemperatureSaturationSecNew)
        Checkpoint.CopyArray(Chk.mvarTemperatureSaturationSecMin, mvarTemperatureSaturationSecMin)
        Checkpoint.CopyArray(Chk.mvarTemperatureSaturationSecMax, mvarTemperatureSaturationSecMax)
        Checkpoint.CopyArray(Chk.mvarTemperatureSaturationSecMinTime, mvarTemperatureSaturationSecMinTime)
        Checkpoint.CopyArray(Chk.mvarTemperatureSaturationSecMaxTime, mvarTemperatureSaturationSecMaxTime)

        Checkpoint.CopyArray(Chk.mvarTemperatureSuperheatSecOld, mvarTemperatureSuperheatSecOld)
        Checkpoint.CopyArray(Chk.mvarTemperatureSuperheatSecNew, mvarTemperatureSuperheatSecNew)
        Checkpoint.CopyArray(Chk.mvarTemperatureSuperheatSecMin, mvarTemperatureSuperheatSecMin)
        Checkpoint.CopyArray(Chk.mvarTemperatureSuperheatSecMax, mvarTemperatureSuperheatSecMax)
        Checkpoint.CopyArray(Chk.mvarTemperatureSuperheatSecMinTime, mvarTemperatureSuperheatSecMinTime)
        Checkpoint.CopyArray(Chk.mvarTemperatureSuperheatSecMaxTime, mvarTemperatureSuperheatSecMaxTime)

        ' Static and stagnation enthalpy, velocity, Mach number and the up and down flow groups
        ' repeat the six-array pattern in the same Old-to-MaxTime order.
        Checkpoint.CopyArray(Chk.mvarEnthalpyStaticSecOld, mvarEnthalpyStaticSecOld)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStaticSecNew, mvarEnthalpyStaticSecNew)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStaticSecMin, mvarEnthalpyStaticSecMin)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStaticSecMax, mvarEnthalpyStaticSecMax)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStaticSecMinTime, mvarEnthalpyStaticSecMinTime)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStaticSecMaxTime, mvarEnthalpyStaticSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStagSecOld, mvarEnthalpyStagSecOld)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStagSecNew, mvarEnthalpyStagSecNew)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStagSecMin, mvarEnthalpyStagSecMin)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStagSecMax, mvarEnthalpyStagSecMax)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStagSecMinTime, mvarEnthalpyStagSecMinTime)
        Checkpoint.CopyArray(Chk.mvarEnthalpyStagSecMaxTime, mvarEnthalpyStagSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarVelSecOld, mvarVelSecOld)
        Checkpoint.CopyArray(Chk.mvarVelSecNew, mvarVelSecNew)
        Checkpoint.CopyArray(Chk.mvarVelSecMin, mvarVelSecMin)
        Checkpoint.CopyArray(Chk.mvarVelSecMax, mvarVelSecMax)
        Checkpoint.CopyArray(Chk.mvarVelSecMinTime, mvarVelSecMinTime)
        Checkpoint.CopyArray(Chk.mvarVelSecMaxTime, mvarVelSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarMachSecOld, mvarMachSecOld)
        Checkpoint.CopyArray(Chk.mvarMachSecNew, mvarMachSecNew)
        Checkpoint.CopyArray(Chk.mvarMachSecMin, mvarMachSecMin)
        Checkpoint.CopyArray(Chk.mvarMachSecMax, mvarMachSecMax)
        Checkpoint.CopyArray(Chk.mvarMachSecMinTime, mvarMachSecMinTime)
        Checkpoint.CopyArray(Chk.mvarMachSecMaxTime, mvarMachSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarFlowUpSecOld, mvarFlowUpSecOld)
        Checkpoint.CopyArray(Chk.mvarFlowUpSecNew, mvarFlowUpSecNew)
        Checkpoint.CopyArray(Chk.mvarFlowUpSecMin, mvarFlowUpSecMin)
        Checkpoint.CopyArray(Chk.mvarFlowUpSecMax, mvarFlowUpSecMax)
        Checkpoint.CopyArray(Chk.mvarFlowUpSecMinTime, mvarFlowUpSecMinTime)
        Checkpoint.CopyArray(Chk.mvarFlowUpSecMaxTime, mvarFlowUpSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarFlowDnSecOld, mvarFlowDnSecOld)
        Checkpoint.CopyArray(Chk.mvarFlowDnSecNew, mvarFlowDnSecNew)
        Checkpoint.CopyArray(Chk.mvarFlowDnSecMin, mvarFlowDnSecMin)
        Checkpoint.CopyArray(Chk.mvarFlowDnSecMax, mvarFlowDnSecMax)
        Checkpoint.CopyArray(Chk.mvarFlowDnSecMinTime, mvarFlowDnSecMinTime)
        Checkpoint.CopyArray(Chk.mvarFlowDnSecMaxTime, mvarFlowDnSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarREUpSecOld, mvarREUpSecOld)
        Checkpoint.CopyArray(Chk.mvarREUpSecNew, mvarREUpSecNew)
        Checkpoint.CopyArray(Chk.mvarREUpSecMin, mvarREUpSecMin)
        Checkpoint.CopyArray(Chk.mvarREUpSecMax, mvarREUpSecMax)
        Checkpoint.CopyArray(Chk.mvarREUpSecMinTime, mvarREUpSecMinTime)
        Checkpoint.CopyArray(Chk.mvarREUpSecMaxTime, mvarREUpSecMaxTime)
        ' Unlike the REUp group just above, only the Min, Max and matching time arrays are copied
        ' for REDn. Any Old or New values the pipe holds for it are left as they were.
        Checkpoint.CopyArray(Chk.mvarREDnSecMin, mvarREDnSecMin)
        Checkpoint.CopyArray(Chk.mvarREDnSecMax, mvarREDnSecMax)
        Checkpoint.CopyArray(Chk.mvarREDnSecMinTime, mvarREDnSecMinTime)
        Checkpoint.CopyArray(Chk.mvarREDnSecMaxTime, mvarREDnSecMaxTime)
        ' Static and stagnation density, static sonic velocity, Beta, Gamma and Cp return to the
        ' full six-array pattern.
        Checkpoint.CopyArray(Chk.mvarRhoStaticSecOld, mvarRhoStaticSecOld)
        Checkpoint.CopyArray(Chk.mvarRhoStaticSecNew, mvarRhoStaticSecNew)
        Checkpoint.CopyArray(Chk.mvarRhoStaticSecMin, mvarRhoStaticSecMin)
        Checkpoint.CopyArray(Chk.mvarRhoStaticSecMax, mvarRhoStaticSecMax)
        Checkpoint.CopyArray(Chk.mvarRhoStaticSecMinTime, mvarRhoStaticSecMinTime)
        Checkpoint.CopyArray(Chk.mvarRhoStaticSecMaxTime, mvarRhoStaticSecMaxTime)

        Checkpoint.CopyArray(Chk.mvarRhoStagSecOld, mvarRhoStagSecOld)
        Checkpoint.CopyArray(Chk.mvarRhoStagSecNew, mvarRhoStagSecNew)
        Checkpoint.CopyArray(Chk.mvarRhoStagSecMin, mvarRhoStagSecMin)
        Checkpoint.CopyArray(Chk.mvarRhoStagSecMax, mvarRhoStagSecMax)
        Checkpoint.CopyArray(Chk.mvarRhoStagSecMinTime, mvarRhoStagSecMinTime)
        Checkpoint.CopyArray(Chk.mvarRhoStagSecMaxTime, mvarRhoStagSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarSonicVelStaticSecOld, mvarSonicVelStaticSecOld)
        Checkpoint.CopyArray(Chk.mvarSonicVelStaticSecNew, mvarSonicVelStaticSecNew)
        Checkpoint.CopyArray(Chk.mvarSonicVelStaticSecMin, mvarSonicVelStaticSecMin)
        Checkpoint.CopyArray(Chk.mvarSonicVelStaticSecMax, mvarSonicVelStaticSecMax)
        Checkpoint.CopyArray(Chk.mvarSonicVelStaticSecMinTime, mvarSonicVelStaticSecMinTime)
        Checkpoint.CopyArray(Chk.mvarSonicVelStaticSecMaxTime, mvarSonicVelStaticSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarBetaSecOld, mvarBetaSecOld)
        Checkpoint.CopyArray(Chk.mvarBetaSecNew, mvarBetaSecNew)
        Checkpoint.CopyArray(Chk.mvarBetaSecMin, mvarBetaSecMin)
        Checkpoint.CopyArray(Chk.mvarBetaSecMax, mvarBetaSecMax)
        Checkpoint.CopyArray(Chk.mvarBetaSecMinTime, mvarBetaSecMinTime)
        Checkpoint.CopyArray(Chk.mvarBetaSecMaxTime, mvarBetaSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarGammaSecOld, mvarGammaSecOld)
        Checkpoint.CopyArray(Chk.mvarGammaSecNew, mvarGammaSecNew)
        Checkpoint.CopyArray(Chk.mvarGammaSecMin, mvarGammaSecMin)
        Checkpoint.CopyArray(Chk.mvarGammaSecMax, mvarGammaSecMax)
        Checkpoint.CopyArray(Chk.mvarGammaSecMinTime, mvarGammaSecMinTime)
        Checkpoint.CopyArray(Chk.mvarGammaSecMaxTime, mvarGammaSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarCpSpecificHeatSecOld, mvarCpSpecificHeatSecOld)
        Checkpoint.CopyArray(Chk.mvarCpSpecificHeatSecNew, mvarCpSpecificHeatSecNew)
        Checkpoint.CopyArray(Chk.mvarCpSpecificHeatSecMin, mvarCpSpecificHeatSecMin)
        Checkpoint.CopyArray(Chk.mvarCpSpecificHeatSecMax, mvarCpSpecificHeatSecMax)
        Checkpoint.CopyArray(Chk.mvarCpSpecificHeatSecMinTime, mvarCpSpecificHeatSecMinTime)
        Checkpoint.CopyArray(Chk.mvarCpSpecificHeatSecMaxTime, mvarCpSpecificHeatSecMaxTime)
        ' The VV group restores Old, New, Max and MaxTime only; no minimum arrays are copied for
        ' it.
        Checkpoint.CopyArray(Chk.mvarVVSecOld, mvarVVSecOld)
        Checkpoint.CopyArray(Chk.mvarVVSecNew, mvarVVSecNew)
        Checkpoint.CopyArray(Chk.mvarVVSecMax, mvarVVSecMax)
        Checkpoint.CopyArray(Chk.mvarVVSecMaxTime, mvarVVSecMaxTime)
        ' Dynamic viscosity is the last quantity restored with the full six-array group.
        Checkpoint.CopyArray(Chk.mvarDynamicViscositySecOld, mvarDynamicViscositySecOld)
        Checkpoint.CopyArray(Chk.mvarDynamicViscositySecNew, mvarDynamicViscositySecNew)
        Checkpoint.CopyArray(Chk.mvarDynamicViscositySecMin, mvarDynamicViscositySecMin)
        Checkpoint.CopyArray(Chk.mvarDynamicViscositySecMax, mvarDynamicViscositySecMax)
        Checkpoint.CopyArray(Chk.mvarDynamicViscositySecMinTime, mvarDynamicViscositySecMinTime)
        Checkpoint.CopyArray(Chk.mvarDynamicViscositySecMaxTime, mvarDynamicViscositySecMaxTime)
        ' The CP, CM, BP and BM arrays are restored in three sets of four: the plain set, then the
        ' Wave set, then the Path set. Each line names a distinct destination field.
        Checkpoint.CopyArray(Chk.mvarCP, mvarCP)
        Checkpoint.CopyArray(Chk.mvarCM, mvarCM)
        Checkpoint.CopyArray(Chk.mvarBP, mvarBP)
        Checkpoint.CopyArray(Chk.mvarBM, mvarBM)

        Checkpoint.CopyArray(Chk.mvarWaveCP, mvarWaveCP)
        Checkpoint.CopyArray(Chk.mvarWaveCM, mvarWaveCM)
        Checkpoint.CopyArray(Chk.mvarWaveBP, mvarWaveBP)
        Checkpoint.CopyArray(Chk.mvarWaveBM, mvarWaveBM)

        Checkpoint.CopyArray(Chk.mvarPathCP, mvarPathCP)
        Checkpoint.CopyArray(Chk.mvarPathCM, mvarPathCM)
        Checkpoint.CopyArray(Chk.mvarPathBP, mvarPathBP)
        Checkpoint.CopyArray(Chk.mvarPathBM, mvarPathBM)

        ' mvarRSec is a single array with no extreme values. The VmVsm and Im groups restore New
        ' plus their four extreme arrays without an Old array, and ffactor restores only its New
        ' array.
        Checkpoint.CopyArray(Chk.mvarRSec, mvarRSec)
        Checkpoint.CopyArray(Chk.mvarVmVsmSecNew, mvarVmVsmSecNew)
        Checkpoint.CopyArray(Chk.mvarVmVsmSecMin, mvarVmVsmSecMin)
        Checkpoint.CopyArray(Chk.mvarVmVsmSecMax, mvarVmVsmSecMax)
        Checkpoint.CopyArray(Chk.mvarVmVsmSecMinTime, mvarVmVsmSecMinTime)
        Checkpoint.CopyArray(Chk.mvarVmVsmSecMaxTime, mvarVmVsmSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarImSecNew, mvarImSecNew)
        Checkpoint.CopyArray(Chk.mvarImSecMin, mvarImSecMin)
        Checkpoint.CopyArray(Chk.mvarImSecMax, mvarImSecMax)
        Checkpoint.CopyArray(Chk.mvarImSecMinTime, mvarImSecMinTime)
        Checkpoint.CopyArray(Chk.mvarImSecMaxTime, mvarImSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarffactorSecNew, mvarffactorSecNew)
        ' The interior pressure pair has Old and New arrays only, with no extremes tracked here.
        Checkpoint.CopyArray(Chk.mvarPInteriorOld, mvarPInteriorOld)
        Checkpoint.CopyArray(Chk.mvarPInteriorNew, mvarPInteriorNew)
        ' These three thermal arrays are not copied with CopyArray. Each field is instead
        ' reassigned to whatever Checkpoint.ConvertToMultiDimArray returns, so the field's earlier
        ' array is no longer referenced by it. The restored shape is whatever that conversion
        ' produces, not the prior shape of the field.
        mvarThermal_TemperatureNew = Checkpoint.ConvertToMultiDimArray(Chk.mvarThermal_TemperatureNew)
        mvarThermal_TemperatureOld = Checkpoint.ConvertToMultiDimArray(Chk.mvarThermal_TemperatureOld)
        mvarThermal_NetHeatToNode = Checkpoint.ConvertToMultiDimArray(Chk.mvarThermal_NetHeatToNode)

        ' The two thermal stability scalars are plain assignments taken alongside the thermal node
        ' arrays.
        mvarThermal_MaximumStabilityNumber = Chk.mvarThermal_MaximumStabilityNumber
        mvarThermal_MaxTempStabilityViolation = Chk.mvarThermal_MaxTempStabilityViolation
        ' The inner and outer surface temperature groups restore only the Max, Min and matching
        ' time arrays. Listing Max before Min has no effect on the result, since each line writes
        ' a different field.
        Checkpoint.CopyArray(Chk.mvarTemperatureInnerSurfSecMax, mvarTemperatureInnerSurfSecMax)
        Checkpoint.CopyArray(Chk.mvarTemperatureInnerSurfSecMin, mvarTemperatureInnerSurfSecMin)
        Checkpoint.CopyArray(Chk.mvarTemperatureInnerSurfSecMaxTime, mvarTemperatureInnerSurfSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarTemperatureInnerSurfSecMinTime, mvarTemperatureInnerSurfSecMinTime)
        Checkpoint.CopyArray(Chk.mvarTemperatureOuterSurfSecMax, mvarTemperatureOuterSurfSecMax)
        Checkpoint.CopyArray(Chk.mvarTemperatureOuterSurfSecMin, mvarTemperatureOuterSurfSecMin)
        Checkpoint.CopyArray(Chk.mvarTemperatureOuterSurfSecMaxTime, mvarTemperatureOuterSurfSecMaxTime)
        Checkpoint.CopyArray(Chk.mvarTemperatureOuterSurfSecMinTime, mvarTemperatureOuterSurfSecMinTime)
        ' SavedResistanceMassFlow goes through CopyArray in the same way as the section arrays,
        ' with the checkpoint value as the source.
        Checkpoint.CopyArray(Chk.SavedResistanceMassFlow, SavedResistanceMassFlow)

        'HPT
        HPTMaxStatPress = Chk.HPTMaxStatPress
        ' The HPT minimum and maximum static pressure values and their AtEnd counterparts are
        ' plain scalar assignments.
        HPTMaxStatPressAtEnd = Chk.HPTMaxStatPressAtEnd
        HPTMinStatPress = Chk.HPTMinStatPress
        HPTMinStatPressAtEnd = Chk.HPTMinStatPressAtEnd

        'Network
        ConnectorPressure = Chk.ConnectorPressure ' This is only used if a pipe is part of a network.
        ' Connector mass flow is restored from the same checkpoint as connector pressure, so both
        ' network values describe the same saved moment.
        ConnectorMassFlow = Chk.ConnectorMassFlow
        ' mvarHToP is assigned directly rather than through CopyArray, so this field takes
        ' whatever Chk.mvarHToP holds.
        mvarHToP = Chk.mvarHToP ' array holding data for the HToP loop back calculation


    End Sub

#Region "Private Enums"

    ''' <summary>
    ''' Integer codes for the kinds of radial node in the thermal model, fixed at 0 through 4 with
    ''' Fluid as 0. Being Private and nested, the enum is visible only inside Pipe_Cls, though
    ''' across all of its partial files.
    ''' </summary>
    Private Enum ThermalRadialNodeType As Integer
        Fluid = 0
        InternalSurface = 1
        SolidInterior = 2
        SolidInterface = 3
        ExternalSurface = 4
    End Enum

#End Region

End Class
