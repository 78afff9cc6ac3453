' Captures a snapshot of one pipe's simulation state into a new Checkpoint.CheckpointPipe and
' returns it. BuildCheckpoint first sets the scalar flags and values in an object initializer. It
' then fills the per-section arrays one quantity at a time, each through Checkpoint.CopyArray. The
' thermal node arrays go through Checkpoint.ConvertToJaggedArray instead, and the remaining
' scalars are assigned last. Option Strict Off permits implicit narrowing conversions in this
' file, so a numeric type mismatch between a Pipe_Cls field and its CheckpointPipe counterpart
' need not stop compilation.
Option Strict Off
Option Explicit On

Imports NationalInstruments.Analysis.Math

Partial Friend Class Pipe_Cls
	
	'"Old" and "New"  variables

	'TemperatureInnerSurf is redundant but retained as legacy support for Xstream . The values are just those of
	'the node nearest the inner surface

	'New Code 7 March 2014
	'End New Code 7 March 2014

	Friend Function BuildCheckpoint() As Checkpoint.CheckpointPipe
		' The object initializer runs after CheckpointPipe's constructor, so these eight values
		' replace whatever defaults that constructor sets. They are all taken straight from the
		' current Pipe_Cls instance. Every field not named here is left at its constructor value
		' until the CopyArray, ConvertToJaggedArray or assignment statements further down fill it.
		Dim State As New Checkpoint.CheckpointPipe With
			{
			.mvarNumber = mvarNumber,
			.LiquidMassCurrent = LiquidMassCurrent,
			.CalcAsLiquidFull = CalcAsLiquidFull,
			.IsLiquidFull = IsLiquidFull,
			.PartialPipeStatus = PartialPipeStatus,
			.PartialPipeEmptiedFlag = PartialPipeEmptiedFlag,
			.PartialPipeEmptiedTime = PartialPipeEmptiedTime,
			.PressureAtMovingBoundary = PressureAtMovingBoundary
			}
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecOld, State.mvarPStaticSecOld)
		' Most quantities below follow the same six-array shape of Old, New, Min, Max, MinTime and
		' MaxTime, each passed as a Pipe_Cls field and the matching State field. The type argument
		' names the element type for that pair. For static pressure the two time arrays use Single
		' while the value arrays use Double.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecNew, State.mvarPStaticSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecMin, State.mvarPStaticSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecMax, State.mvarPStaticSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarPStaticSecMinTime, State.mvarPStaticSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarPStaticSecMaxTime, State.mvarPStaticSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecOld, State.mvarPStaticSecOld)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecNew, State.mvarPStaticSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecMin, State.mvarPStaticSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStaticSecMax, State.mvarPStaticSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarPStaticSecMinTime, State.mvarPStaticSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarPStaticSecMaxTime, State.mvarPStaticSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStagSecOld, State.mvarPStagSecOld)
		' Stagnation pressure has the same layout as static pressure, including Single for the
		' MinTime and MaxTime arrays. If a field's element type changes in either class, the type
		' argument on the matching call is the one to update.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStagSecNew, State.mvarPStagSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStagSecMin, State.mvarPStagSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPStagSecMax, State.mvarPStagSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarPStagSecMinTime, State.mvarPStagSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarPStagSecMaxTime, State.mvarPStagSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStaticSecOld, State.mvarTStaticSecOld)
		' Unlike the pressure groups, the static temperature time arrays are passed with a Double
		' type argument. The element type of the time arrays therefore differs from quantity to
		' quantity and has to be checked per group rather than assumed.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStaticSecNew, State.mvarTStaticSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStaticSecMin, State.mvarTStaticSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStaticSecMax, State.mvarTStaticSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStaticSecMinTime, State.mvarTStaticSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStaticSecMaxTime, State.mvarTStaticSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStagSecOld, State.mvarTStagSecOld)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStagSecNew, State.mvarTStagSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStagSecMin, State.mvarTStagSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStagSecMax, State.mvarTStagSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStagSecMinTime, State.mvarTStagSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTStagSecMaxTime, State.mvarTStagSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSaturationSecOld, State.mvarTemperatureSaturationSecOld)
		' Saturation temperature uses Double for all six arrays, the same as the static and
		' stagnation temperature groups.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSaturationSecNew, State.mvarTemperatureSaturationSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSaturationSecMin, State.mvarTemperatureSaturationSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSaturationSecMax, State.mvarTemperatureSaturationSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSaturationSecMinTime, State.mvarTemperatureSaturationSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSaturationSecMaxTime, State.mvarTemperatureSaturationSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSuperheatSecOld, State.mvarTemperatureSuperheatSecOld)
		' Superheat temperature keeps the same six-array, all-Double layout.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSuperheatSecNew, State.mvarTemperatureSuperheatSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSuperheatSecMin, State.mvarTemperatureSuperheatSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSuperheatSecMax, State.mvarTemperatureSuperheatSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSuperheatSecMinTime, State.mvarTemperatureSuperheatSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureSuperheatSecMaxTime, State.mvarTemperatureSuperheatSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStaticSecOld, State.mvarEnthalpyStaticSecOld)
		' Static enthalpy arrays, all passed with Double, including the time arrays.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStaticSecNew, State.mvarEnthalpyStaticSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStaticSecMin, State.mvarEnthalpyStaticSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStaticSecMax, State.mvarEnthalpyStaticSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStaticSecMinTime, State.mvarEnthalpyStaticSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStaticSecMaxTime, State.mvarEnthalpyStaticSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStagSecOld, State.mvarEnthalpyStagSecOld)
		' Stagnation enthalpy mirrors static enthalpy array for array.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStagSecNew, State.mvarEnthalpyStagSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStagSecMin, State.mvarEnthalpyStagSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStagSecMax, State.mvarEnthalpyStagSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStagSecMinTime, State.mvarEnthalpyStagSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarEnthalpyStagSecMaxTime, State.mvarEnthalpyStagSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVelSecOld, State.mvarVelSecOld)
		' Velocity arrays are passed with Double throughout, including the extreme times.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVelSecNew, State.mvarVelSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVelSecMin, State.mvarVelSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVelSecMax, State.mvarVelSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVelSecMinTime, State.mvarVelSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVelSecMaxTime, State.mvarVelSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarMachSecOld, State.mvarMachSecOld)
		' Mach arrays follow the all-Double six-array layout.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarMachSecNew, State.mvarMachSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarMachSecMin, State.mvarMachSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarMachSecMax, State.mvarMachSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarMachSecMinTime, State.mvarMachSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarMachSecMaxTime, State.mvarMachSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowUpSecOld, State.mvarFlowUpSecOld)
		' Upstream flow goes back to Single for MinTime and MaxTime, matching the pressure groups
		' rather than the temperature groups.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowUpSecNew, State.mvarFlowUpSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowUpSecMin, State.mvarFlowUpSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowUpSecMax, State.mvarFlowUpSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarFlowUpSecMinTime, State.mvarFlowUpSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarFlowUpSecMaxTime, State.mvarFlowUpSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowDnSecOld, State.mvarFlowDnSecOld)
		' Downstream flow uses the same Double/Single split as upstream flow.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowDnSecNew, State.mvarFlowDnSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowDnSecMin, State.mvarFlowDnSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarFlowDnSecMax, State.mvarFlowDnSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarFlowDnSecMinTime, State.mvarFlowDnSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarFlowDnSecMaxTime, State.mvarFlowDnSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarREUpSecOld, State.mvarREUpSecOld)
		' The REUp time arrays are also passed with Single.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarREUpSecNew, State.mvarREUpSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarREUpSecMin, State.mvarREUpSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarREUpSecMax, State.mvarREUpSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarREUpSecMinTime, State.mvarREUpSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarREUpSecMaxTime, State.mvarREUpSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarREDnSecMin, State.mvarREDnSecMin)
		' For REDn the checkpoint receives the Min and Max arrays and their Single time arrays.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarREDnSecMax, State.mvarREDnSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarREDnSecMinTime, State.mvarREDnSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarREDnSecMaxTime, State.mvarREDnSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStaticSecOld, State.mvarRhoStaticSecOld)
		' Static density arrays, all Double, six per quantity.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStaticSecNew, State.mvarRhoStaticSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStaticSecMin, State.mvarRhoStaticSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStaticSecMax, State.mvarRhoStaticSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStaticSecMinTime, State.mvarRhoStaticSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStaticSecMaxTime, State.mvarRhoStaticSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStagSecOld, State.mvarRhoStagSecOld)
		' Stagnation density follows the static density layout.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStagSecNew, State.mvarRhoStagSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStagSecMin, State.mvarRhoStagSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStagSecMax, State.mvarRhoStagSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStagSecMinTime, State.mvarRhoStagSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRhoStagSecMaxTime, State.mvarRhoStagSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarSonicVelStaticSecOld, State.mvarSonicVelStaticSecOld)
		' Static sonic velocity arrays, all Double.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarSonicVelStaticSecNew, State.mvarSonicVelStaticSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarSonicVelStaticSecMin, State.mvarSonicVelStaticSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarSonicVelStaticSecMax, State.mvarSonicVelStaticSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarSonicVelStaticSecMinTime, State.mvarSonicVelStaticSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarSonicVelStaticSecMaxTime, State.mvarSonicVelStaticSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBetaSecOld, State.mvarBetaSecOld)
		' Beta arrays keep the all-Double six-array pattern.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBetaSecNew, State.mvarBetaSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBetaSecMin, State.mvarBetaSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBetaSecMax, State.mvarBetaSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBetaSecMinTime, State.mvarBetaSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBetaSecMaxTime, State.mvarBetaSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarGammaSecOld, State.mvarGammaSecOld)
		' Gamma arrays keep the all-Double six-array pattern.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarGammaSecNew, State.mvarGammaSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarGammaSecMin, State.mvarGammaSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarGammaSecMax, State.mvarGammaSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarGammaSecMinTime, State.mvarGammaSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarGammaSecMaxTime, State.mvarGammaSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCpSpecificHeatSecOld, State.mvarCpSpecificHeatSecOld)
		' Specific heat arrays, all Double, including the times.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCpSpecificHeatSecNew, State.mvarCpSpecificHeatSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCpSpecificHeatSecMin, State.mvarCpSpecificHeatSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCpSpecificHeatSecMax, State.mvarCpSpecificHeatSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCpSpecificHeatSecMinTime, State.mvarCpSpecificHeatSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCpSpecificHeatSecMaxTime, State.mvarCpSpecificHeatSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVVSecOld, State.mvarVVSecOld)
		' VV carries Old, New, Max and a Single MaxTime. No Min or MinTime pair is passed for this
		' quantity.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVVSecNew, State.mvarVVSecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVVSecMax, State.mvarVVSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarVVSecMaxTime, State.mvarVVSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarDynamicViscositySecOld, State.mvarDynamicViscositySecOld)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarDynamicViscositySecNew, State.mvarDynamicViscositySecNew)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarDynamicViscositySecMin, State.mvarDynamicViscositySecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarDynamicViscositySecMax, State.mvarDynamicViscositySecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarDynamicViscositySecMinTime, State.mvarDynamicViscositySecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarDynamicViscositySecMaxTime, State.mvarDynamicViscositySecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCP, State.mvarCP)
		' CP, CM, BP and BM are single arrays with no Old/New or extreme-tracking companions, each
		' passed with Double.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarCM, State.mvarCM)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBP, State.mvarBP)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarBM, State.mvarBM)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarWaveCP, State.mvarWaveCP)
		' The Wave-prefixed set has the same four names and element type as the plain set above.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarWaveCM, State.mvarWaveCM)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarWaveBP, State.mvarWaveBP)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarWaveBM, State.mvarWaveBM)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPathCP, State.mvarPathCP)
		' The Path-prefixed set likewise has four Double arrays named CP, CM, BP and BM.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPathCM, State.mvarPathCM)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPathBP, State.mvarPathBP)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPathBM, State.mvarPathBM)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarRSec, State.mvarRSec)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVmVsmSecNew, State.mvarVmVsmSecNew)
		' VmVsm starts at New, with no Old array passed, followed by Min, Max and Single time
		' arrays.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVmVsmSecMin, State.mvarVmVsmSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarVmVsmSecMax, State.mvarVmVsmSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarVmVsmSecMinTime, State.mvarVmVsmSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarVmVsmSecMaxTime, State.mvarVmVsmSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarImSecNew, State.mvarImSecNew)
		' Im has the same five-array shape as VmVsm, again with Single times.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarImSecMin, State.mvarImSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarImSecMax, State.mvarImSecMax)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarImSecMinTime, State.mvarImSecMinTime)
		Call Checkpoint.CopyArray(Of Single)(Me.mvarImSecMaxTime, State.mvarImSecMaxTime)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarffactorSecNew, State.mvarffactorSecNew)
		'
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPInteriorOld, State.mvarPInteriorOld)
		' PInterior contributes only its Old and New arrays.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarPInteriorNew, State.mvarPInteriorNew)
		'
		State.mvarThermal_TemperatureNew = Checkpoint.ConvertToJaggedArray(Of Double)(mvarThermal_TemperatureNew)
		' The three thermal arrays are handled differently from the sections above. Each is
		' converted by Checkpoint.ConvertToJaggedArray, and the returned value is assigned to the
		' State field rather than being passed in as a destination argument.
		State.mvarThermal_TemperatureOld = Checkpoint.ConvertToJaggedArray(Of Double)(mvarThermal_TemperatureOld)
		State.mvarThermal_NetHeatToNode = Checkpoint.ConvertToJaggedArray(Of Double)(mvarThermal_NetHeatToNode)
		' The two thermal stability values are plain assignments, so State gets whatever value
		' these fields hold at the moment of the call.
		State.mvarThermal_MaximumStabilityNumber = mvarThermal_MaximumStabilityNumber
		State.mvarThermal_MaxTempStabilityViolation = mvarThermal_MaxTempStabilityViolation
		'
		'TemperatureInnerSurf is retained for compatibility
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureInnerSurfSecMax, State.mvarTemperatureInnerSurfSecMax)
		' Inner and outer surface extremes and their times are all passed with Double. The Old/New
		' arrays for these surfaces are not part of this snapshot.
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureInnerSurfSecMin, State.mvarTemperatureInnerSurfSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureInnerSurfSecMaxTime, State.mvarTemperatureInnerSurfSecMaxTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureInnerSurfSecMinTime, State.mvarTemperatureInnerSurfSecMinTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureOuterSurfSecMax, State.mvarTemperatureOuterSurfSecMax)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureOuterSurfSecMin, State.mvarTemperatureOuterSurfSecMin)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureOuterSurfSecMaxTime, State.mvarTemperatureOuterSurfSecMaxTime)
		Call Checkpoint.CopyArray(Of Double)(Me.mvarTemperatureOuterSurfSecMinTime, State.mvarTemperatureOuterSurfSecMinTime)
		'
		'New Code 7 March 2014
		Call Checkpoint.CopyArray(Of Single)(Me.SavedResistanceMassFlow, State.SavedResistanceMassFlow)
		'End New Code 7 March 2014

		State.HPTMaxStatPress = Me.HPTMaxStatPress
		' These pressure extremes are assigned directly, so they reflect the instance at the
		' moment BuildCheckpoint runs. Each statement writes a distinct State field, so their
		' order relative to the array copies does not matter.
		State.HPTMaxStatPressAtEnd = Me.HPTMaxStatPressAtEnd
		State.HPTMinStatPress = Me.HPTMinStatPress
		State.HPTMinStatPressAtEnd = Me.HPTMinStatPressAtEnd
		' The connector pressure and mass flow are copied by plain assignment, like the HPT values
		' above.
		State.ConnectorPressure = Me.ConnectorPressure
		State.ConnectorMassFlow = Me.ConnectorMassFlow

		'
		State.mvarHToP = mvarHToP 'Holds the ratio of the height to the pitch in Shell & Tube heat transfer sections

		' A fresh CheckpointPipe is created on every call. Two calls therefore return separate
		' State objects, and the caller holds the only reference to each one.
		Return State

	End Function

End Class
