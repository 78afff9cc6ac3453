' Restores a pipe's saved output results from an archive string, reports wall material properties
' at a given temperature, and keeps several derived pipe values up to date: the impedance B, the
' additional loss K, the roughness settings for the input or solver pipe size, and force-set
' lengths when the pipe direction is reversed. During a transient run,
' UpdateTransientMaxMin_XStream is called with the current time to fold each section's newest
' values into running maximum and minimum arrays and record when each extreme occurred. The wall
' property functions and UpdateFrictionFactor both depend on index arrays or pipe database lookups
' that must already be filled for the pipe.
Option Strict Off
Option Explicit On

Partial Friend Class Pipe_Cls
	''' <summary>
	''' Reads the output fields in a fixed order from a comma-separated string, with iPtr advancing
	''' past each one. The order must match the order in which the fields were archived. The first
	''' integer is read into iNumConc only to skip it, because iNumConc is overwritten later.
	''' </summary>
	Friend Sub UnarchiveOutput(ByRef ArchiveString As String)

		' In EXE mode any failing read is skipped rather than raised, so a short or malformed
		' string leaves the remaining fields unchanged and parsing carries on with the next call.
		If EXE_Mode Then
			On Error Resume Next
		End If
		Dim iNumConc As Integer
		Dim dConc As Double
		Dim iIntData As Integer
		Dim iPtr As Integer
		Dim iConc As Integer


		' The read position starts at the first character, and every Get call moves iPtr past the
		' field it consumed, so the calls below cannot be reordered without corrupting every later
		' field.
		iPtr = 1

		'------------------------------Do data no longer archived ----------------------------------------
        GetIntegerData(ArchiveString, iPtr, sepTypeEnum.sepComma, iNumConc, iIntData)       'Calculation type, inlet pressure
        ' iIntData is a second output of each read and is ignored throughout; only the value
        ' argument is used.
        GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, OutputFlowPipe, iIntData)              'Mass flow

        GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipePressureInlet, iIntData)       'Calculation type, inlet pressure
        GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipePressureOutlet, iIntData)      'Calculation type, outlet pressure
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeTempInlet, iIntData)           'Inlet temperature
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeTempOutlet, iIntData)          'Outlet temperature
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeEnthInlet, iIntData)           'Inlet enthalpy
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeEnthOutlet, iIntData)          'Outlet enthalpy
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeAInlet, iIntData)              'Inlet sonic velocity
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeAOutlet, iIntData)             'Outlet sonic velocity

		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeGammaInlet, iIntData)          'Inlet gamma
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeGammaOutlet, iIntData)         'Outlet gamma
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeMachInlet, iIntData)           'Inlet Mach number
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeMachOutlet, iIntData)          'Outlet Mach number
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeRgInlet, iIntData)             'Inlet Rg
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeRgOutlet, iIntData)            'Outlet Rg
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeZInlet, iIntData)              'Inlet Compressibility
		GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, mvarPipeZOutlet, iIntData)             'Outlet Compressibility

		' The stored count sizes the concentration array, so InitializeConcentrations must run
		' before the loop writes into mvarOutputConc; a count of zero reads no concentration
		' fields.
		GetIntegerData(ArchiveString, iPtr, sepTypeEnum.sepComma, iNumConc, iIntData)
									  'Store size of concentration arrays
		InitializeConcentrations(iNumConc)
		' Concentrations are stored 1-based, one comma-separated double for each count.
		For iConc = 1 To iNumConc
			GetDoubleData(ArchiveString, iPtr, sepTypeEnum.sepComma, dConc, iIntData)
			'Concentrations
			mvarOutputConc(iConc) = dConc
		Next iConc
		' iNumConc is reused here as a scratch integer for the choke flag, which is then cast to
		' the ChokeParams enumeration.
		GetIntegerData(ArchiveString, iPtr, sepTypeEnum.sepComma, ModelStatus, iIntData)
								'Status
		GetIntegerData(ArchiveString, iPtr, sepTypeEnum.sepComma, iNumConc, iIntData)
									 'PCV choked/not choked flag
        ChokeStatus = CType(iNumConc, ChokeParams)
        ' The heat-transfer object is created if absent so that the tail of the string, which
        ' belongs to it, can still be consumed.
        If mvarPipeWallHT Is Nothing Then
            mvarPipeWallHT = New PipeHeatTransfer
        End If
        ' The same iPtr is handed on, so the heat-transfer output is read starting exactly where
        ' the pipe fields ended.
        mvarPipeWallHT.UnarchiveOutput(ArchiveString, iPtr)
    End Sub

    ''' <summary>
    ''' Returns the wall layer's conductivity at the given temperature; when the resistance layer at
    ''' Index is not applied, the function exits early and returns the Single default of 0.
    ''' </summary>
    Friend Function WallConductivity(ByRef Index As Integer, ByRef Temperature As Object) As Single

        Dim dData As Single
        Dim dTemperature As Single = CType(Temperature, Single)

        If Not mvarHTResistance(Index).Applied Then
            Exit Function
        End If

        ' A positive constant conductivity overrides the temperature-dependent table, so a value
        ' of 0 or below selects a lookup through the layer's material index.
        If mvarWallConductivityConstantData(Index) > 0 Then
            dData = mvarWallConductivityConstantData(Index)
        Else
            dData = CType(SolveMod.ConductivityObj.Conductivity(mvarWallConductivityIndex(Index), dTemperature), Single)
        End If

        WallConductivity = dData

    End Function

    ''' <summary>
    ''' Always looks up density by the layer's material index at the temperature, since there is no
    ''' constant override; returns 0 when the layer is not applied.
    ''' </summary>
    Friend Function WallDensity(ByRef Index As Integer, ByRef Temperature As Object) As Single

        Dim dData As Single
        Dim dTemperature As Single = CType(Temperature, Single)

        If Not mvarHTResistance(Index).Applied Then
            Exit Function
        End If

        dData = CType(SolveMod.ConductivityObj.Density(mvarWallDensityIndex(Index), dTemperature), Single)

        WallDensity = dData

    End Function

    ''' <summary>
    ''' Looks up specific heat by the layer's material index at the temperature, returning 0 when
    ''' the layer is not applied.
    ''' </summary>
    Friend Function WallSpecificHeat(ByRef Index As Integer, ByRef Temperature As Object) As Single

        Dim dData As Single
        Dim dTemperature As Single = CType(Temperature, Single)

        If Not mvarHTResistance(Index).Applied Then
            Exit Function
        End If

        dData = CType(SolveMod.ConductivityObj.SpecificHeat(mvarWallSpecificHeatIndex(Index), dTemperature), Single)

        WallSpecificHeat = dData

    End Function

    Private Sub UpdateImpedance()

        Dim dImpedance As Single
        Dim dWavespeedFPS As Single
        Dim dArea As Single

        ' While loading, B is left untouched, so it keeps whatever value it had before.
        If LoadFlag Then Exit Sub

        ' -1 marks B as not computed; it stays so when units are missing or the area or wavespeed
        ' is not positive.
        B = -1

        If UnitsExist(WavespeedUnits) = False Or UnitsExist(mvarIDUnits) = False Then
            Exit Sub
        End If

        ' 0.785398175 is pi/4, so the area is the flow area of one pipe of the solver-reduced ID
        ' multiplied by the number of parallel pipes.
        dWavespeedFPS = Wavespeed * Convert_to_FPS(WavespeedUnits)
        'have to use feet here because internal units are obsolete (PA/(LBM/Sec))
        dArea = 0.785398175 * System.Math.Pow(IDFeet(diaChangeEnum.diaSolverReduced), 2) * mvarNumParallelPipes

        If dArea > 0 And dWavespeedFPS > 0 Then

            ' Dividing by 32.174 (gravitational constant in lbm-ft/lbf-s²) and 144 (in² per ft²)
            ' gives psi per lbm/s; for example, 1000 ft/s and a 1 ft ID with one pipe give 1000 /
            ' 0.7854 / 4633.06 ≈ 0.2748.
            dImpedance = dWavespeedFPS / dArea * (1 / (32.174 * 144))
            'convert to PSI/LBM/Sec
            B = dImpedance
        End If

    End Sub


    Friend Sub UpdateWavespeed()


        'I beleive this sub is redundant

    End Sub

    ''' <summary>
    ''' Indexes 0 through NSections inclusive, so every New, Max, Min and Time array must hold
    ''' NSections + 1 entries.
    ''' </summary>
    Friend Sub UpdateTransientMaxMin_XStream(ByVal CurrentTime As Single)

		Dim I As Long

		' Each quantity uses strict comparisons, so a later value equal to the current extreme
		' does not move its recorded time; the earliest time of the extreme is kept.
		For I = 0 To NSections
			'Pressures
			If mvarPStagSecNew(I) > mvarPStagSecMax(I) Then
				mvarPStagSecMax(I) = mvarPStagSecNew(I)
				mvarPStagSecMaxTime(I) = CurrentTime
			End If
			If mvarPStagSecNew(I) < mvarPStagSecMin(I) Then
				mvarPStagSecMin(I) = mvarPStagSecNew(I)
				mvarPStagSecMinTime(I) = CurrentTime
			End If

			'Pressures
			If mvarPStaticSecNew(I) > mvarPStaticSecMax(I) Then
				mvarPStaticSecMax(I) = mvarPStaticSecNew(I)
				mvarPStaticSecMaxTime(I) = CurrentTime
			End If
			If mvarPStaticSecNew(I) < mvarPStaticSecMin(I) Then
				mvarPStaticSecMin(I) = mvarPStaticSecNew(I)
				mvarPStaticSecMinTime(I) = CurrentTime
			End If

			'Temperatures
			If mvarTStaticSecNew(I) > mvarTStaticSecMax(I) Then
				mvarTStaticSecMax(I) = mvarTStaticSecNew(I)
				mvarTStaticSecMaxTime(I) = CurrentTime
			End If
			If mvarTStaticSecNew(I) < mvarTStaticSecMin(I) Then
				mvarTStaticSecMin(I) = mvarTStaticSecNew(I)
				mvarTStaticSecMinTime(I) = CurrentTime
			End If

			'Temperatures
			If mvarTStagSecNew(I) > mvarTStagSecMax(I) Then
				mvarTStagSecMax(I) = mvarTStagSecNew(I)
				mvarTStagSecMaxTime(I) = CurrentTime
			End If
			If mvarTStagSecNew(I) < mvarTStagSecMin(I) Then
				mvarTStagSecMin(I) = mvarTStagSecNew(I)
				mvarTStagSecMinTime(I) = CurrentTime
			End If

			'Enthalpies
			If mvarEnthalpyStaticSecNew(I) > mvarEnthalpyStaticSecMax(I) Then
				mvarEnthalpyStaticSecMax(I) = mvarEnthalpyStaticSecNew(I)
				mvarEnthalpyStaticSecMaxTime(I) = CurrentTime
			End If
			If mvarEnthalpyStaticSecNew(I) < mvarEnthalpyStaticSecMin(I) Then
				mvarEnthalpyStaticSecMin(I) = mvarEnthalpyStaticSecNew(I)
				mvarEnthalpyStaticSecMinTime(I) = CurrentTime
			End If

			'Enthalpies
			If mvarEnthalpyStagSecNew(I) > mvarEnthalpyStagSecMax(I) Then
				mvarEnthalpyStagSecMax(I) = mvarEnthalpyStagSecNew(I)
				mvarEnthalpyStagSecMaxTime(I) = CurrentTime
			End If
			If mvarEnthalpyStagSecNew(I) < mvarEnthalpyStagSecMin(I) Then
				mvarEnthalpyStagSecMin(I) = mvarEnthalpyStagSecNew(I)
				mvarEnthalpyStagSecMinTime(I) = CurrentTime
			End If

			'Flowrate Up
			If mvarFlowUpSecNew(I) > mvarFlowUpSecMax(I) Then
				mvarFlowUpSecMax(I) = mvarFlowUpSecNew(I)
				mvarFlowUpSecMaxTime(I) = CurrentTime
			End If
			If mvarFlowUpSecNew(I) < mvarFlowUpSecMin(I) Then
				mvarFlowUpSecMin(I) = mvarFlowUpSecNew(I)
				mvarFlowUpSecMinTime(I) = CurrentTime
			End If

			'Velocities
			If mvarVelSecNew(I) > mvarVelSecMax(I) Then
				mvarVelSecMax(I) = mvarVelSecNew(I)
				mvarVelSecMaxTime(I) = CurrentTime
			End If
			If mvarVelSecNew(I) < mvarVelSecMin(I) Then
				mvarVelSecMin(I) = mvarVelSecNew(I)
				mvarVelSecMinTime(I) = CurrentTime
			End If

			'Mach numbers
			If mvarMachSecNew(I) > mvarMachSecMax(I) Then
				mvarMachSecMax(I) = mvarMachSecNew(I)
				mvarMachSecMaxTime(I) = CurrentTime
			End If
			If mvarMachSecNew(I) < mvarMachSecMin(I) Then
				mvarMachSecMin(I) = mvarMachSecNew(I)
				mvarMachSecMinTime(I) = CurrentTime
			End If

			'Rho static
			If mvarRhoStaticSecNew(I) > mvarRhoStaticSecMax(I) Then
				mvarRhoStaticSecMax(I) = mvarRhoStaticSecNew(I)
				mvarRhoStaticSecMaxTime(I) = CurrentTime
			End If
			If mvarRhoStaticSecNew(I) < mvarRhoStaticSecMin(I) Then
				mvarRhoStaticSecMin(I) = mvarRhoStaticSecNew(I)
				mvarRhoStaticSecMinTime(I) = CurrentTime
			End If

			'Rho stag
			If mvarRhoStagSecNew(I) > mvarRhoStagSecMax(I) Then
				mvarRhoStagSecMax(I) = mvarRhoStagSecNew(I)
				mvarRhoStagSecMaxTime(I) = CurrentTime
			End If
			If mvarRhoStagSecNew(I) < mvarRhoStagSecMin(I) Then
				mvarRhoStagSecMin(I) = mvarRhoStagSecNew(I)
				mvarRhoStagSecMinTime(I) = CurrentTime
			End If

			'Reynolds number
			If mvarREUpSecNew(I) > mvarREUpSecMax(I) Then
				mvarREUpSecMax(I) = mvarREUpSecNew(I)
				mvarREUpSecMaxTime(I) = CurrentTime
			End If
			If mvarREUpSecNew(I) < mvarREUpSecMin(I) Then
				mvarREUpSecMin(I) = mvarREUpSecNew(I)
				mvarREUpSecMinTime(I) = CurrentTime
			End If

			'Sonic velocity
			If mvarSonicVelStaticSecNew(I) > mvarSonicVelStaticSecMax(I) Then
				mvarSonicVelStaticSecMax(I) = mvarSonicVelStaticSecNew(I)
				mvarSonicVelStaticSecMaxTime(I) = CurrentTime
			End If
			If mvarSonicVelStaticSecNew(I) < mvarSonicVelStaticSecMin(I) Then
				mvarSonicVelStaticSecMin(I) = mvarSonicVelStaticSecNew(I)
				mvarSonicVelStaticSecMinTime(I) = CurrentTime
			End If

			'Critical Pressure ratio beta
			If mvarBetaSecNew(I) > mvarBetaSecMax(I) Then
				mvarBetaSecMax(I) = mvarBetaSecNew(I)
				mvarBetaSecMaxTime(I) = CurrentTime
			End If
			If mvarBetaSecNew(I) < mvarBetaSecMin(I) Then
				mvarBetaSecMin(I) = mvarBetaSecNew(I)
				mvarBetaSecMinTime(I) = CurrentTime
			End If

			'Specific heat ratio
			If mvarGammaSecNew(I) > mvarGammaSecMax(I) Then
				mvarGammaSecMax(I) = mvarGammaSecNew(I)
				mvarGammaSecMaxTime(I) = CurrentTime
			End If
			If mvarGammaSecNew(I) < mvarGammaSecMin(I) Then
				mvarGammaSecMin(I) = mvarGammaSecNew(I)
				mvarGammaSecMinTime(I) = CurrentTime
			End If

			'Specific heat
			If mvarCpSpecificHeatSecNew(I) > mvarCpSpecificHeatSecMax(I) Then
				mvarCpSpecificHeatSecMax(I) = mvarCpSpecificHeatSecNew(I)
				mvarCpSpecificHeatSecMaxTime(I) = CurrentTime
			End If
			If mvarCpSpecificHeatSecNew(I) < mvarCpSpecificHeatSecMin(I) Then
				mvarCpSpecificHeatSecMin(I) = mvarCpSpecificHeatSecNew(I)
				mvarCpSpecificHeatSecMinTime(I) = CurrentTime
			End If

			'Dynamic viscosity
			If mvarDynamicViscositySecNew(I) < mvarDynamicViscositySecMin(I) Then
				mvarDynamicViscositySecMin(I) = mvarDynamicViscositySecNew(I)
				mvarDynamicViscositySecMinTime(I) = CurrentTime
			End If
			If mvarDynamicViscositySecNew(I) > mvarDynamicViscositySecMax(I) Then
				mvarDynamicViscositySecMax(I) = mvarDynamicViscositySecNew(I)
				mvarDynamicViscositySecMaxTime(I) = CurrentTime
			End If

			'Temperature saturation
			If mvarTemperatureSaturationSecNew(I) < mvarTemperatureSaturationSecMin(I) Then
				mvarTemperatureSaturationSecMin(I) = mvarTemperatureSaturationSecNew(I)
				mvarTemperatureSaturationSecMinTime(I) = CurrentTime
			End If
			If mvarTemperatureSaturationSecNew(I) > mvarTemperatureSaturationSecMax(I) Then
				mvarTemperatureSaturationSecMax(I) = mvarTemperatureSaturationSecNew(I)
				mvarTemperatureSaturationSecMaxTime(I) = CurrentTime
			End If

			'Temperature superheat
			If mvarTemperatureSuperheatSecNew(I) < mvarTemperatureSuperheatSecMin(I) Then
				mvarTemperatureSuperheatSecMin(I) = mvarTemperatureSuperheatSecNew(I)
				mvarTemperatureSuperheatSecMinTime(I) = CurrentTime
			End If
			If mvarTemperatureSuperheatSecNew(I) > mvarTemperatureSuperheatSecMax(I) Then
				mvarTemperatureSuperheatSecMax(I) = mvarTemperatureSuperheatSecNew(I)
				mvarTemperatureSuperheatSecMaxTime(I) = CurrentTime
			End If


			' Wall surface temperatures are tracked only for heat transfer models above the
			' constant-surface model, where radial wall nodes exist.
			If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
				'Inner and outer surface temperature extremes
				If mvarThermal_TemperatureNew(1, I) < mvarTemperatureInnerSurfSecMin(I) Then
					mvarTemperatureInnerSurfSecMin(I) = mvarThermal_TemperatureNew(1, I)
					mvarTemperatureInnerSurfSecMinTime(I) = CurrentTime
				End If
				If mvarThermal_TemperatureNew(1, I) > mvarTemperatureInnerSurfSecMax(I) Then
					mvarTemperatureInnerSurfSecMax(I) = mvarThermal_TemperatureNew(1, I)
					mvarTemperatureInnerSurfSecMaxTime(I) = CurrentTime
				End If

				If mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, I) < mvarTemperatureOuterSurfSecMin(I) Then
					mvarTemperatureOuterSurfSecMin(I) = mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, I)
					mvarTemperatureOuterSurfSecMinTime(I) = CurrentTime
				End If
				If mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, I) > mvarTemperatureOuterSurfSecMax(I) Then
					mvarTemperatureOuterSurfSecMax(I) = mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, I)
					mvarTemperatureOuterSurfSecMaxTime(I) = CurrentTime
				End If
			Else
				' For the simpler models all four surface extremes are overwritten each step with
				' the same flag value, and their times are not touched.
				Dim SetTo As Double
				SetTo = GetSpecialOutputFlags(3, False)
				mvarTemperatureInnerSurfSecMax(I) = SetTo
				mvarTemperatureInnerSurfSecMin(I) = SetTo
				mvarTemperatureOuterSurfSecMax(I) = SetTo
				mvarTemperatureOuterSurfSecMin(I) = SetTo
			End If

		Next I
	End Sub

	''' <summary>
	''' In an isothermal solution, the pipe's own temperature is used only if it is positive and the
	''' solution allows pipe values; otherwise the global isothermal temperature applies. For other
	''' solution methods the pipe value is returned as is.
	''' </summary>
	Friend Property IsothermalTemperatureDegR() As Double
		Get
			If ComponentData.SolutionData.SolutionMethod = SolutionMethodEnum.smIsothermal Then
				If mvarIsothermalTemperatureDegR > 0 And ComponentData.SolutionData.UsePipeIsothermalWhenAvailable Then
					IsothermalTemperatureDegR = mvarIsothermalTemperatureDegR
				Else
					IsothermalTemperatureDegR = ComponentData.SolutionData.IsothermalTemperatureDegR
				End If
			Else
				IsothermalTemperatureDegR = mvarIsothermalTemperatureDegR
			End If
		End Get
		Set(ByVal value As Double)

		End Set
	End Property

    Private Function UpdateAdditionalLossK(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        ' The total loss K is computed from the additional loss object using the ID for the
        ' requested diameter type and stored in mvarLosses.
        mvarLosses = mvarAddLossObj.CalcTotalK(False, -1, IDFeet(diaChangeType), GetSpecialOutputFlags(3, False))
    End Function

    ''' <summary>
    ''' Re-expresses every force-set length attached to this pipe as a distance from the opposite
    ''' end, by new = total length − old, all in feet; for example, a 100 ft pipe with a 30 ft set
    ''' length becomes 70 ft. Applying it twice restores the original lengths, so it must run once
    ''' for each reversal.
    ''' </summary>
    Private Sub UpdateForceSetPipeDirection(ByVal PipeIndex As Integer)

        Dim I As Integer
        Dim sUnits As String
        Dim ySet As ForceSet

        sUnits = Pipe_Mod.ForceSetManager.ForceSetLengthUnits

        For I = 1 To Pipe_Mod.ForceSetManager.NumberofForceSets
            ySet = Pipe_Mod.ForceSetManager(I)

            ' A force set whose from-pipe and to-pipe are both this pipe has both of its lengths
            ' converted.
            If PipeIndexFromTag(ySet.FromPipeTag) = PipeIndex Then
                ySet.FromPipeLength = PipeObj(PipeIndex).LengthTotalFeet - Convert_To_Feet(sUnits) * ySet.FromPipeLength
                ' Results within 0.001 ft of zero are snapped to exactly 0, so that a set at the
                ' pipe end does not land at a tiny negative or positive offset.
                If System.Math.Abs(ySet.FromPipeLength - (0)) < 0.001 Then
                    ySet.FromPipeLength = 0
                End If
                ' The result is converted back from feet into the force-set manager's length
                ' units.
                ySet.FromPipeLength = Convert_From_Feet(sUnits) * ySet.FromPipeLength
            End If
            If PipeIndexFromTag(ySet.ToPipeTag) = PipeIndex Then
                ySet.ToPipeLength = PipeObj(PipeIndex).LengthTotalFeet - Convert_To_Feet(sUnits) * ySet.ToPipeLength
                If System.Math.Abs(ySet.ToPipeLength - (0)) < 0.001 Then
                    ySet.ToPipeLength = 0
                End If
                ySet.ToPipeLength = Convert_From_Feet(sUnits) * ySet.ToPipeLength
            End If
            ySet = Nothing
        Next I

    End Sub


    ''' <summary>
    ''' Fills roughness data from the pipe database for either the input pipe or the solver pipe,
    ''' chosen by diaChangeType. It does nothing when the material or roughness database name is
    ''' empty, or when the material, size or schedule cannot be resolved.
    ''' </summary>
    Private Sub UpdateFrictionFactor(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)

        Dim NewFriction As String
        Dim sRoughnessDB As String
        Dim iFriction As Integer
        Dim iMat As Integer, iSize As Integer, iSch As Integer
        Dim UnitsIn As String

        If EmptyString(Material) Or EmptyString(mvarRoughnessDB) Then

            Exit Sub

        End If

        '9/26/2005 FrictionValueDB is
        'no longer used.  Here we avoid setting the roughness to an incorrect combination
        'of database and units
        'FrictionDataSetIndex(sRoughnessDB) returns 0 if the DB name is not found.

        sRoughnessDB = mvarRoughnessDB
        'Copy of friction db name
        UnitsIn = RoughnessUnits


        Select Case diaChangeType
            Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                GetPipeMST(Material, Size, MaterialType, iMat, iSize, iSch)
            ' Blank solver size and material type are permanently filled from the input values, so
            ' the solver lookup can never use an empty key.
            Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                If EmptyString(SolverSize) Then
                    '- Set blank SolverSize to a known value
                    SolverSize = Size
                    'Not passed by reference to GetPipeMST
                End If
                If EmptyString(SolverMaterialType) Then
                    SolverMaterialType = MaterialType
                End If
                GetPipeMST(Material, SolverSize, SolverMaterialType, iMat, iSize, iSch)
        End Select

        ' GetPipeMST reports an unresolved material, size or schedule as index 0, and any such
        ' zero stops the update.
        If iMat = 0 Or iSize = 0 Or iSch = 0 Then
            Exit Sub
        End If

        With ComponentData.PipeMaterialList(iMat).PipeSize(iSize).PipeType(iSch)

            iFriction = .FrictionDataSetIndex(sRoughnessDB, -1)

            ' If the pipe's named roughness set is not listed for this pipe type, the type's
            ' default set is used instead; if that is also missing, iFriction stays 0.
            If iFriction = 0 Then
                NewFriction = .FrictionDataSetDefault

                'Dealing with missing Friction Data
                iFriction = .FrictionDataSetIndex(NewFriction, -1)
            Else
                NewFriction = sRoughnessDB
            End If

            ' Select Case 0 with Case iFriction takes the first branch only when no roughness set
            ' was found.
            Select Case 0
                Case iFriction
                    'No Roughness data set

                    Select Case diaChangeType
                        Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                            RoughnessDB = "None"
                        Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                            mvarSolverRoughnessDB = "None"
                            ' Of the two branches, only the solver branches call RoughnessChange
                            ' here, after the solver roughness fields have been set.
                            RoughnessChange()
                    End Select

                Case Else
                    Select Case diaChangeType
                        Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                            RoughnessDB = NewFriction
                            RoughnessType = .FrictionModel(iFriction)

                            ' Absolute roughness is converted from the database units into the
                            ' user's roughness units through the inch conversion table; when the
                            ' user's units are unknown, the raw value is kept together with the
                            ' database units.
                            If RoughnessType = EstimationMethodEnum.emAbsolute Then
                                If UnitsExist(UnitsIn) Then
                                    Roughness = .FrictionValue(iFriction) * GetConversionFactor(ComponentGeometryUnits.cguINCHES, .FrictionValueUnits(iFriction), UnitsIn)
                                Else
                                    'Dealing with missing Friction Data
                                    Roughness = .FrictionValue(iFriction)
                                    RoughnessUnits = .FrictionValueUnits(iFriction)
                                End If
                            ElseIf RoughnessType = EstimationMethodEnum.emJetPumpTherhsoe Then
                                If UnitsExist(UnitsIn) Then
                                    ' The same method is used here with the pressure conversion
                                    ' table instead of the inch table.
                                    Roughness = .FrictionValue(iFriction) * GetConversionFactor(ComponentGeometryUnits.cguPRESSURE, .FrictionValueUnits(iFriction), UnitsIn)
                                Else
                                    'Dealing with missing Friction Data
                                    Roughness = .FrictionValue(iFriction)
                                    RoughnessUnits = .FrictionValueUnits(iFriction)
                                End If
                            Else
                                ' All other models take the database value unconverted and have no
                                ' units.
                                Roughness = .FrictionValue(iFriction)
                                RoughnessUnits = "None"
                            End If

                        ' Solver roughness is stored with the database units and is not converted,
                        ' unlike the input branch.
                        Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                            mvarSolverRoughnessDB = NewFriction
                            mvarSolverRoughnessType = .FrictionModel(iFriction)
                            mvarSolverRoughness = .FrictionValue(iFriction)
                            mvarSolverRoughnessUnits = .FrictionValueUnits(iFriction)
                            RoughnessChange()
                    End Select

            End Select

        End With

    End Sub

End Class
