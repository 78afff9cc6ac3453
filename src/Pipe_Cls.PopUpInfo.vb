' Pipe members that keep end elevations in step with connected junctions, build the lines of the
' pipe's property popup, keep the list of constraint names, copy size and material data from
' another pipe, renumber the pipe and insert route vertices. FillPopUp fills a local text array
' and the shared ListItemData array side by side, both from index 1, and reports the count through
' NumPopUpLines. The constraint and error arrays are also 1-based, each with a separate count
' field that bounds every loop and resize. SetEndElevationsToJcts writes the begin elevation and
' the last segment's end elevation, then calls SetPipeElevs so the intermediate values follow.
#Region "Imports"

Imports System.Windows.Forms
Imports AFT.ProgressBarForm
Imports System.Math

#End Region 'Imports

Partial Friend Class Pipe_Cls

#Region " Public Methods "

	''' <summary>
	''' Takes the begin elevation from the upstream junction and the last segment's end elevation
	''' from the downstream junction. Both values come from the junction's PipeElevationFeet entry
	''' for this pipe's number, scaled by Convert_From_Feet.
	''' </summary>
	Friend Sub SetEndElevationsToJcts()
		' Errors are suppressed only in EXE mode; otherwise a failing step raises normally.
		If EXE_Mode Then On Error Resume Next

		' A positive index is treated as a connected junction. Zero or less falls back to the
		' model defaults below.
		Dim j As Integer = JctIndexFromTag(UpstreamJctLabel)
		Dim EndElevVertFeet As Single

		If j > 0 Then
			Dim JCTData As JunctionCommon = JctObj(j)
			' The junction's units are adopted even when empty; the elevation is only recomputed
			' when they are not. For example, if Convert_From_Feet returns 0.3048 for the
			' junction's units, a stored 10 ft becomes 3.048.
			If Not EmptyString(JCTData.ElevationUnits) Then
				mvarBeginElevation = JCTData.PipeElevationFeet(mvarNumber) * Convert_From_Feet(JCTData.ElevationUnits)
			End If
			mvarElevationUnits = JCTData.ElevationUnits
			JCTData = Nothing
		Else
			' With no upstream junction, the default elevation is used only when its units exist.
			' Otherwise the begin elevation is 0 with units "None".
			If UnitsExist(ComponentData.ParameterData.DefaultElevationUnits) Then
				mvarBeginElevation = ComponentData.ParameterData.DefaultElevation
				mvarElevationUnits = ComponentData.ParameterData.DefaultElevationUnits
			Else
				mvarBeginElevation = 0
				mvarElevationUnits = "None"
			End If
		End If

		' The end elevation is written only when a downstream junction exists and the pipe has at
		' least one length segment, since the last segment index is mvarNumLengthSegments.
		j = JctIndexFromTag(DownstreamJctLabel)
		If j > 0 And mvarNumLengthSegments > 0 Then
			Dim JCTData As JunctionCommon = JctObj(j)
			' If the pipe has no usable units yet, or they already match the junction's, the
			' junction's units are adopted and no cross-unit conversion is needed.
			If (Not UnitsExist(mvarElevationUnits)) Or mvarElevationUnits = JCTData.ElevationUnits Then
				mvarElevationUnits = JCTData.ElevationUnits
				If Not EmptyString(JCTData.ElevationUnits) Then
					EndElevVertFeet = JCTData.PipeElevationFeet(mvarNumber) * Convert_From_Feet(JCTData.ElevationUnits)
				End If
			Else
				If Not UnitsExist(JCTData.ElevationUnits) Then
					'Do nothing
				Else
					If Not EmptyString(JCTData.ElevationUnits) Then
						EndElevVertFeet = JCTData.PipeElevationFeet(mvarNumber) * Convert_From_Feet(JCTData.ElevationUnits)
					End If

					' The units differ, so the value is taken back to feet with Convert_To_Feet
					' and then into the pipe's units with Convert_From_Feet. The begin elevation
					' and the end elevation then share one unit.
					If Not EmptyString(JCTData.ElevationUnits) And Not EmptyString(mvarElevationUnits) Then
						EndElevVertFeet = EndElevVertFeet * Convert_To_Feet(JCTData.ElevationUnits) * Convert_From_Feet(mvarElevationUnits)
					End If
				End If
			End If
			' EndElevVertFeet holds the value in mvarElevationUnits at this point, not feet.
			mvarLengthSegmentEndElev(mvarNumLengthSegments) = EndElevVertFeet
			JCTData = Nothing

		End If

		' Runs whether or not either junction was found, so elevations are rebuilt from the begin
		' and end values just set.
		SetPipeElevs()
	End Sub

	''' <summary>
	''' Returns the popup text lines as an Object holding a String array. Slot 0 is unused and lines
	''' run from 1 to NumPopUpLines. ListItemData(n) carries a numeric item code for line n, and
	''' several lines may share a code (all geometry dimensions use 9 except duct, all roughness
	''' lines use 11). A TypeFlag of 1 or more adds the longer listing; junction connectors get only
	''' the name and geometry lines.
	''' </summary>
	Friend Function FillPopUp(ByVal TypeFlag As GlobalDeclarations.PopUpConstants) As Object

		Dim UnitsUnspecified As String
		Dim MaxPopUpLines As Integer
		Dim NumLines As Integer
		Dim DisplayText As String
		Dim TextError As Integer = 0
		Dim LengthError As Integer = 0

		' Error resumption is always on here, so a line that fails is skipped and building
		' continues with the next.
		On Error Resume Next

		MaxPopUpLines = 100

		' Both arrays have 101 slots (0 to 100), which caps the popup at 100 lines.
		Dim PopUpData((MaxPopUpLines + 1) - 1) As String
		ReDim ListItemData(MaxPopUpLines)
		UnitsUnspecified = "Unspecified"

		NumLines = 0
		' The name line is added only when a name is set, so line numbering starts at 2 when there
		' is none.
		If mvarName <> vbNullString Then
			NumLines = NumLines + 1
			PopUpData(NumLines) = "Name: " & mvarName
			ListItemData(NumLines) = 1
		End If

		If isJctConnector = False Then

			If TypeFlag >= 1 Then

				NumLines = NumLines + 1
				PopUpData(NumLines) = "Show on Workspace: "
				ListItemData(NumLines) = 2

				' The text flags are bit values 1, 2, 4 and 8. With 1 and 4 set, for example, the
				' line reads "Show on Workspace: Number, Size".
				If ShowNameNum = 0 Then
					PopUpData(NumLines) &= "No Label Text"

				Else

					DisplayText = ""
					If IsTextShownOnWksp(1) Then DisplayText = "Number"
					If IsTextShownOnWksp(2) Then
						If DisplayText <> vbNullString Then DisplayText &= ", "
						DisplayText &= "Name"
					End If
					If IsTextShownOnWksp(4) Then
						If DisplayText <> vbNullString Then DisplayText &= ", "
						DisplayText &= "Size"
					End If
					If IsTextShownOnWksp(8) Then
						If DisplayText <> vbNullString Then DisplayText &= ", "
						DisplayText &= "Schedule"
					End If
					PopUpData(NumLines) &= DisplayText

				End If

			End If

		End If

		If isJctConnector = False Then

			NumLines = NumLines + 1
			PopUpData(NumLines) = "Material: "
			ListItemData(NumLines) = 4
			' TextError and LengthError both start at 0, so the "do nothing" branches here and
			' below are not taken and the value is appended.
			If Not EmptyString(Material) Then
				If TextError > 0 AndAlso LengthError > 0 Then
					'do nothing
				Else
					PopUpData(NumLines) = PopUpData(NumLines) & Material
				End If
			Else
				' With no material name, a positive inner diameter is reported as user specified;
				' otherwise the text is "Unspecified".
				If mvarID > 0 Then PopUpData(NumLines) &= "User Specified" Else PopUpData(NumLines) = PopUpData(NumLines) & UnitsUnspecified
			End If

			If Not EmptyString(Size) Then
				NumLines = NumLines + 1
				If TextError > 0 AndAlso LengthError > 0 Then
					'do nothing
				Else
					PopUpData(NumLines) = ("Nominal Size: " & Size)
				End If
				ListItemData(NumLines) = 5
			End If

			If Not EmptyString(MaterialType) Then
				NumLines = NumLines + 1
				If TextError > 0 AndAlso LengthError > 0 Then
					'do nothing
				Else
					PopUpData(NumLines) = ("Type: " & MaterialType)
				End If
				ListItemData(NumLines) = 6
			End If

			NumLines = NumLines + 1
			PopUpData(NumLines) = "Length= "
			ListItemData(NumLines) = 7
			If UnitsExist(LengthUnits) Then
				PopUpData(NumLines) &= ToSTR(LengthTotal) & " " & GetCustomDisplayUnit(0, LengthUnits)
			Else
				PopUpData(NumLines) &= UnitsUnspecified
			End If

		End If

		' The geometry line is shown for every pipe, connectors included.
		NumLines = NumLines + 1
		PopUpData(NumLines) = "Geometry: "
		ListItemData(NumLines) = 8
		PopUpData(NumLines) &= GeometryText(Geometry)
		' Geometry dimensions appear when the material is user specified or missing, or when all
		' data is requested. Catalog materials in the brief popup show only the geometry name.
		If Material = "(User Specified)" Or EmptyString(Material) Or TypeFlag = GlobalDeclarations.PopUpConstants.popupAllData Then
			NumLines += 1
			Select Case Geometry
				Case 0 ' Cylinder

					ListItemData(NumLines) = 9
					PopUpData(NumLines) = "Inner Diameter= "

					If UnitsExist(IDUnits) Then
						If TextError > 0 AndAlso LengthError > 0 Then
							'do nothing
						Else
							PopUpData(NumLines) = ("Inner Diameter= " & ToSTR(mvarID) & " " & GetCustomDisplayUnit(10, IDUnits))
						End If

					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

				Case 1 ' Annulus

					PopUpData(NumLines) = ("Outer Pipe ID= ")
					ListItemData(NumLines) = 9

					If UnitsExist(NonCylinderDimension1Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

					NumLines = NumLines + 1
					PopUpData(NumLines) = ("Inner Pipe OD= ")
					ListItemData(NumLines) = 9

					If UnitsExist(NonCylinderDimension2Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension2) & " " & GetCustomDisplayUnit(10, NonCylinderDimension2Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

				Case 2 ' Rectangular channel

					ListItemData(NumLines) = 9
					PopUpData(NumLines) = "Flow Area= "

					If UnitsExist(NonCylinderDimension1Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

					NumLines = NumLines + 1
					PopUpData(NumLines) = ("Wetted Perimeter= ")
					ListItemData(NumLines) = 9

					If UnitsExist(NonCylinderDimension2Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension2) & " " & GetCustomDisplayUnit(10, NonCylinderDimension2Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

				Case 3 ' Coiled tubing

					ListItemData(NumLines) = 9
					PopUpData(NumLines) = "Coil Diameter= "

					If UnitsExist(NonCylinderDimension1Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

				Case 4 ' Duct

					PopUpData(NumLines) = ("Duct Width= ")
					ListItemData(NumLines) = 66

					If UnitsExist(NonCylinderDimension1Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

					NumLines = NumLines + 1
					PopUpData(NumLines) = ("Duct Height= ")
					ListItemData(NumLines) = 67

					If UnitsExist(NonCylinderDimension2Units) Then
						PopUpData(NumLines) &= (ToSTR(NonCylinderDimension2) & " " & GetCustomDisplayUnit(10, NonCylinderDimension2Units))
					Else
						PopUpData(NumLines) &= UnitsUnspecified
					End If

			End Select
		End If

		If isJctConnector = False Then

			' A single pipe's parallel count is shown only in the longer listing. Counts above 1
			' always show.
			If NumParallelPipes > 1 Or TypeFlag >= 1 Then
				NumLines = NumLines + 1
				ListItemData(NumLines) = 12
				PopUpData(NumLines) = "Number of Parallel Pipes= " & ToSTR(mvarNumParallelPipes)
			End If

			NumLines = NumLines + 1
			ListItemData(NumLines) = 11 'data item for the roughness list item
			If EmptyString(RoughnessDB) Then
				PopUpData(NumLines) = "Friction Data Set= User Specified"
			Else
				PopUpData(NumLines) = "Friction Data Set= " & mvarRoughnessDB
			End If

			' Roughness types 2 and 5 through 9 take their text from GetRoughText. Types 1, 3 and
			' 4 show the raw mvarRoughness value with a label for relative roughness, Hazen
			' Williams C or friction factor. Type 0 shows an absolute roughness with units.
			Select Case mvarRoughnessType
				Case 0
					NumLines = NumLines + 1
					PopUpData(NumLines) = "Roughness= "
					ListItemData(NumLines) = 11
					If UnitsExist(RoughnessUnits) Then
						PopUpData(NumLines) = PopUpData(NumLines) & ToSTR(Roughness) & " " & GetCustomDisplayUnit(10, RoughnessUnits)
					Else
						PopUpData(NumLines) = PopUpData(NumLines) & UnitsUnspecified
					End If


				Case 1
					NumLines = NumLines + 1
					PopUpData(NumLines) = ("Roughness (e/D)= " & (ToSTR(mvarRoughness) & " (Relative)"))
					ListItemData(NumLines) = 11
				Case 2
					NumLines = NumLines + 1
					PopUpData(NumLines) = ("Roughness= " & GetRoughText(mvarRoughnessType))
					ListItemData(NumLines) = 11
				Case 3
					NumLines = NumLines + 1
					PopUpData(NumLines) = "C Hazen Williams= " & ToSTR(mvarRoughness)
					ListItemData(NumLines) = 11
				Case 4
					NumLines = NumLines + 1
					PopUpData(NumLines) = "Friction Factor= " & ToSTR(mvarRoughness)
					ListItemData(NumLines) = 11
				Case 5, 6, 7, 8, 9
					NumLines = NumLines + 1
					PopUpData(NumLines) = ("Roughness= " & GetRoughText(mvarRoughnessType))
					ListItemData(NumLines) = 11
			End Select

			' Color.Empty and a thickness of -1 are the markers for following the workspace
			' default.
			If TypeFlag >= 1 Then
				NumLines = NumLines + 1
				If PipeColor = Color.Empty Then
					PopUpData(NumLines) = "Pipe Color = Workspace default"
				Else
					PopUpData(NumLines) = "Pipe Color = User defined"
				End If
				ListItemData(NumLines) = 75

				NumLines = NumLines + 1
				If PipeThickness = -1 Then
					PopUpData(NumLines) = "Pipe Thickness = Workspace default"
				Else
					PopUpData(NumLines) = "Pipe Thickness = " & ToSTR(PipeThickness)
				End If
				ListItemData(NumLines) = 77
			End If

			' Only one of total equivalent length or K losses is listed. The equivalent length is
			' stored in feet and converted to EquivLengthUnits before display, and it is left out
			' when zero.
			If ShowEquivalentLengths = True Then
				If PipeTotalEquivLengthFeet > 0 Then
					Dim TotalEquivLength As Single = Convert_From_Feet(EquivLengthUnits) * PipeTotalEquivLengthFeet
					NumLines = NumLines + 1
					PopUpData(NumLines) = "Total Added Equivalent Length= " & ToSTR(TotalEquivLength) & " " & EquivLengthUnits
					ListItemData(NumLines) = 13
				End If
			Else
				' A negative loss value hides the K line. When PipeHasDynamicLosses is true, the
				' word Variable replaces the number.
				If mvarLosses >= 0 Then
					NumLines = NumLines + 1
					If PipeHasDynamicLosses() Then
						PopUpData(NumLines) = "Fittings/Losses K= Variable"
					Else
						PopUpData(NumLines) = "Fittings/Losses K= " & ToSTR(mvarLosses)
					End If
					ListItemData(NumLines) = 13
				End If
			End If

			' Design factors appear in the brief popup only when they differ from 1. The scaling
			' factor below appears only when it differs from 0.
			If TypeFlag >= 1 Or DesignFactor(diaChangeEnum.diaInput) <> 1 Then
				NumLines = NumLines + 1
				PopUpData(NumLines) = "Design Factor= " & ToSTR(DesignFactor(diaChangeEnum.diaInput))
				ListItemData(NumLines) = 53
			End If

			If TypeFlag >= 1 Or DesignFactorLosses <> 1 Then
				NumLines = NumLines + 1
				PopUpData(NumLines) = "Design Factor For Losses= " & ToSTR(DesignFactorLosses)
				ListItemData(NumLines) = 54
			End If

			If IsHeatTransferModeled() Then
				If TypeFlag >= 1 Or DesignFactorHeatTransfer <> 1 Then
					NumLines = NumLines + 1
					PopUpData(NumLines) = "Design Factor Heat Transfer= " & ToSTR(DesignFactorHeatTransfer)
					ListItemData(NumLines) = 51
				End If
			End If

			If TypeFlag >= 1 Or ScalingFactor(diaChangeEnum.diaInput) <> 0 Then
				NumLines = NumLines + 1
				PopUpData(NumLines) = "Scaling Factor= " & ToSTR(ScalingFactor(diaChangeEnum.diaInput)) & "%"
				ListItemData(NumLines) = 104
			End If

			NumLines = NumLines + 1
			PopUpData(NumLines) = "Heat Transfer Model: "
			ListItemData(NumLines) = 25

			' The model name line is always added; each model then adds its own value lines, each
			' only when its units exist.
			Select Case HeatTransferModel
				Case GlobalDeclarations.HT.Isothermal

					PopUpData(NumLines) = PopUpData(NumLines) & "Isothermal"
					If UnitsExist(AmbientTemperatureUnits) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Ambient Temperature= " & ToSTR(AmbientTemperature) & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits)
						ListItemData(NumLines) = 25

					End If
				Case GlobalDeclarations.HT.Adiabatic

					PopUpData(NumLines) = PopUpData(NumLines) & "Adiabatic at Internal Surface"
				Case GlobalDeclarations.HT.HeatFlux

					PopUpData(NumLines) = PopUpData(NumLines) & "Constant Heat Flux"
					If UnitsExist(U_Units) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Heat Flux= " & ToSTR(U) & " " & GetCustomDisplayUnit(14, U_Units)
						ListItemData(NumLines) = 21
					End If
				Case GlobalDeclarations.HT.FixedHeatRate

					PopUpData(NumLines) = PopUpData(NumLines) & "Constant Heat Rate"
					If UnitsExist(U_Units) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Heat Rate= " & ToSTR(U) & " " & GetCustomDisplayUnit(25, U_Units)
						ListItemData(NumLines) = 21
					End If
				Case GlobalDeclarations.HT.Convection

					PopUpData(NumLines) = PopUpData(NumLines) & "Convective Heat Transfer"
					If UnitsExist(AmbientTemperatureUnits) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Ambient Temperature= " & ToSTR(AmbientTemperature) & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits)
						ListItemData(NumLines) = 25
					End If

				Case GlobalDeclarations.HT.Convection_HeatFlux

					PopUpData(NumLines) = PopUpData(NumLines) & "Convective Heat Transfer and Heat Flux"
					If UnitsExist(AmbientTemperatureUnits) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Ambient Temperature= " & AmbientTemperature & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits)
						ListItemData(NumLines) = 25
					End If

					If UnitsExist(HeatFluxWithConvectionUnits) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Heat Flux= " & HeatFluxWithConvection & " " & GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits)
						ListItemData(NumLines) = 27
					End If

				Case GlobalDeclarations.HT.Convection_HeatTrace

					PopUpData(NumLines) = PopUpData(NumLines) & "Convective Heat Transfer and Heat Trace"
					If UnitsExist(AmbientTemperatureUnits) Then
						NumLines = NumLines + 1
						PopUpData(NumLines) = "Ambient Temperature= " & AmbientTemperature & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits)
						ListItemData(NumLines) = 25
					End If

					' The trace type picks between a single flux line and the power and
					' turns-per-length pair.
					If TraceType = GlobalDeclarations.TraceTypeEnum.Flux Then

						NumLines = NumLines + 1
						PopUpData(NumLines) = "Trace Type: Flux"
						ListItemData(NumLines) = 146


						If UnitsExist(HeatFluxWithConvectionUnits) Then
							NumLines = NumLines + 1
							PopUpData(NumLines) = "Heat Trace Flux= " & HeatFluxWithConvection & " " & GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits)
							ListItemData(NumLines) = 144
						End If
					Else

						NumLines = NumLines + 1
						PopUpData(NumLines) = "Trace Type: Power and Number Turns"
						ListItemData(NumLines) = 146


						If UnitsExist(PowerPerLenUnits) Then
							NumLines = NumLines + 1
							PopUpData(NumLines) = "Trace Power= " & PowerPerLen & " " & GetCustomDisplayUnit(43, PowerPerLenUnits)
							ListItemData(NumLines) = 147
						End If

						If UnitsExist(NumTurnsPerLenUnits) Then
							NumLines = NumLines + 1
							PopUpData(NumLines) = "Number Turns= " & NumTurnsPerLen & " turns per " & GetCustomDisplayUnit(0, NumTurnsPerLenUnits)
							ListItemData(NumLines) = 148
						End If

					End If

			End Select

			If UseTemperatureOverride = True Then
				NumLines = NumLines + 1
				ListItemData(NumLines) = 148
				If UnitsExist(TemperatureOverrideUnits) Then
					PopUpData(NumLines) = "Temperature Override= " & TemperatureOverride & " " & GetCustomDisplayUnit(7, TemperatureOverrideUnits)
				Else
					PopUpData(NumLines) = "Temperature Override= " & UnitsUnspecified
				End If

			End If


			If TypeFlag >= 1 And IsHeatTransferModeled() Then
				NumLines = NumLines + 1
				PopUpData(NumLines) = "Heat Transfer Resistance Data"
				ListItemData(NumLines) = 70
			End If

			If TypeFlag >= 1 Then
				NumLines = NumLines + 1
				PopUpData(NumLines) = "Initial Flow= "
				ListItemData(NumLines) = 28
				If UnitsExist(InitialFlowUnits) Then
					PopUpData(NumLines) = PopUpData(NumLines) & ToSTR(InitialFlow) & " " & GetCustomDisplayUnit(GetInitialFlowUnitFamily(), InitialFlowUnits)
				Else
					PopUpData(NumLines) = PopUpData(NumLines) & UnitsUnspecified
				End If
			End If

			If TypeFlag >= 1 Then
				NumLines = NumLines + 1
				If NumDesignAlerts = 0 Then
					PopUpData(NumLines) = "Design Alerts (none)"
				Else
					PopUpData(NumLines) = "Design Alerts (" & ToSTR(NumDesignAlerts) & " defined)"
				End If
				ListItemData(NumLines) = 52
			End If

			If TypeFlag >= 1 Then
				If EmptyString(Notes) = False Then
					NumLines = NumLines + 1
					PopUpData(NumLines) = "Notes"
					ListItemData(NumLines) = 98
				End If
			End If

			If TypeFlag >= 1 And PipeStaticPressureBoundaryAvailable Then
				NumLines = NumLines + 1
				ListItemData(NumLines) = 69
				PopUpData(NumLines) = "Static Pressure Boundary Data"
			End If

			' The closed-by text is listed only outside EXE mode and only when non-empty.
			If Not EXE_Mode Then
				If Not String.IsNullOrEmpty(PipeClosedBy) Then
					NumLines = NumLines + 1
					PopUpData(NumLines) = PipeClosedBy
					ListItemData(NumLines) = 99
				End If
			End If

		End If

		' Callers read the line count from NumPopUpLines, since the returned array is always sized
		' 101.
		NumPopUpLines = NumLines

		Return PopUpData

	End Function

	''' <summary>
	''' Shifts the names above ConstraintIndex down one slot, then shrinks the array. Removing index
	''' 2 of 4: names 3 and 4 move to 2 and 3, slot 4 is cleared, the count becomes 3 and the array
	''' is cut to 0..3. ConstraintName is not used, and the Boolean result is never assigned, so it
	''' returns False.
	''' </summary>
	Friend Function RemoveConstraint(ByRef ConstraintName As String, ByRef ConstraintIndex As Integer) As Boolean

		If EXE_Mode Then On Error Resume Next

		Dim i As Integer
		If ConstraintIndex < mvarNumConstraints Then
			For i = ConstraintIndex To mvarNumConstraints - 1
				mvarConstraintName(i) = mvarConstraintName(i + 1)
			Next
		End If
		' After a completed loop, i equals mvarNumConstraints, the old last slot now duplicated
		' one place lower.
		mvarConstraintName(i) = ""
		mvarNumConstraints = mvarNumConstraints - 1
		ReDim Preserve mvarConstraintName(mvarNumConstraints)

	End Function

	''' <summary>
	''' Linear search over slots 1 to mvarNumConstraints that stops at the first name equal to
	''' ConstraintName. ConstraintIndex is only written on a match, so callers should test the
	''' result before using it.
	''' </summary>
	Friend Function FindConstraint(ByRef ConstraintName As String, Optional ByRef ConstraintIndex As Integer = 0) As Boolean
		Dim i As Integer

		If EXE_Mode Then On Error Resume Next

		FindConstraint = False
		For i = 1 To mvarNumConstraints
			If mvarConstraintName(i) = ConstraintName Then
				FindConstraint = True
				ConstraintIndex = i
				Exit For
			End If
		Next

	End Function

	''' <summary>
	''' Grows the 1-based error array by one slot and stores the new entry at the new count. No
	''' return value is assigned.
	''' </summary>
	Private Function AddStringToErrorArray(ByRef NewErrorString As Object) As String
		mvarNumErrorArray = mvarNumErrorArray + 1
		ReDim Preserve mvarErrorArray(mvarNumErrorArray)
		mvarErrorArray(mvarNumErrorArray) = NewErrorString
	End Function

	''' <summary>
	''' Copies the size, geometry, material, wall and elastic properties from OtherPipe into this
	''' pipe through their properties.
	''' </summary>
	Friend Sub CopyMeFromMST(ByRef OtherPipe As Pipe_Cls,
	 Optional ByRef UpdateArea As Boolean = False)

		Dim DataOK As Boolean

		' The caller's LoadFlag is saved and the flag held True while the properties are assigned.
		' It is restored at the end, so the caller sees no change.
		DataOK = LoadFlag
		LoadFlag = True

		With OtherPipe
			ID = .ID
			IDUnits = .IDUnits
			NonCylinderDimension1 = .NonCylinderDimension1
			NonCylinderDimension1Units = .NonCylinderDimension1Units
			NonCylinderDimension2 = .NonCylinderDimension2
			NonCylinderDimension2Units = .NonCylinderDimension2Units
			Material = .Material
			Geometry = .Geometry
			Size = .Size
			MaterialType = .MaterialType
			PipeSizeRangeName = .PipeSizeRangeName
			WallThickness = .WallThickness
			WallThicknessUnits = .WallThicknessUnits
			ModulusElasticity = .ModulusElasticity
			ModulusElasticityUnits = .ModulusElasticityUnits
			PoissonRatio = .PoissonRatio
		End With

		' Only when UpdateArea is requested is the flag cleared, so CalcPipeArea runs with
		' LoadFlag False.
		If UpdateArea = True Then
			LoadFlag = False
			CalcPipeArea(diaChangeEnum.diaInput, False)
		End If

		' The wall thickness and convection coefficient updates run whether or not the area was
		' recalculated.
		UpdateHTWallThickness(diaChangeEnum.diaInput)

		UpdateConvCoefficients(0)

		LoadFlag = DataOK

	End Sub

	''' <summary>
	''' Renumbers the pipe to vdata in the tag register, the current scenario and its child
	''' scenarios, then redraws the label.
	''' </summary>
	Friend Sub UpdateTagOnly(ByVal vdata As Integer)

		If EXE_Mode Then On Error Resume Next

		' The registry calls run while mvarNumber still holds the old number; it is replaced last.
		PipeTagRegister.ChangeTag(0, vdata, ScenarioMgr.CurrentPathName, PipeIndex, 0)
		ComponentData.ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).ChangeScenarioJctPipe(objtypesEnum.objtypePipe, 0, vdata, mvarName, 0)
		ComponentData.ScenarioMgr.ChangeChildrenTags(2, ScenarioMgr.CurrentPathName, 0, vdata, mvarName, 0)

		GraphicsChange = True
		UpdateLabel(True)
		mvarNumber = vdata

	End Sub

	''' <summary>
	''' The getter reads mvarZSec at nSec. The setter body is empty, so assigned values are not
	''' stored.
	''' </summary>
	Friend Property ZSec(ByVal nSec As Long) As Single
		Get
			Return mvarZSec(nSec)
		End Get
		Set(ByVal value As Single)
		End Set
	End Property

	''' <summary>
	''' Inserts a route point after AfterVert, or writes one at index PointsCount when AfterVert is
	''' 0. Passing all-zero coordinates places the new point midway between its neighbours.
	''' </summary>
	Friend Sub AddVertex(ByRef AfterVert As Integer, ByRef X As Single, ByRef Y As Single, Optional ByRef Z As Single = 0)

		If EXE_Mode Then On Error Resume Next

		' AfterVert must lie in 0..PointsCount, and nothing is added once the link holds 101
		' points.
		If AfterVert < 0 Or AfterVert > mGoPipe.RealLink.PointsCount Or mGoPipe.RealLink.PointsCount = 101 Then Return

		' Only the actual-coordinate arrays are grown here, by one slot beyond the current point
		' count.
		ReDim Preserve mvarXactual(mGoPipe.RealLink.PointsCount + 1)
		ReDim Preserve mvarYactual(mGoPipe.RealLink.PointsCount + 1)
		ReDim Preserve mvarZactual(mGoPipe.RealLink.PointsCount + 1)
		If AfterVert = 0 Then
			Me.mvarX(mGoPipe.RealLink.PointsCount) = X
			Me.mvarY(mGoPipe.RealLink.PointsCount) = Y
			Me.mvarZ(mGoPipe.RealLink.PointsCount) = Z
		Else
			Dim i As Integer
			' Walking down from PointsCount-1 moves each point up one slot before it is
			' overwritten. With 4 points and AfterVert 1, slot 3 moves to 4, then 2 to 3, leaving
			' slot 2 free.
			For i = mGoPipe.RealLink.PointsCount - 1 To AfterVert + 1 Step -1
				Me.mvarX(i + 1) = Me.mvarX(i)
				Me.mvarY(i + 1) = Me.mvarY(i)
				Me.mvarZ(i + 1) = Me.mvarZ(i)
				mvarXactual(i + 1) = mvarXactual(i)
				mvarYactual(i + 1) = mvarYactual(i)
				mvarZactual(i + 1) = mvarZactual(i)
			Next
			' The old neighbours now sit at AfterVert and AfterVert+2. With X values 0 and 10
			' there, for example, the new X is 5.
			If X = 0 And Y = 0 And Z = 0 Then
				Me.mvarX(AfterVert + 1) = (Me.mvarX(AfterVert) + Me.mvarX(AfterVert + 2)) / 2
				Me.mvarY(AfterVert + 1) = (Me.mvarY(AfterVert) + Me.mvarY(AfterVert + 2)) / 2
				Me.mvarZ(AfterVert + 1) = (Me.mvarZ(AfterVert) + Me.mvarZ(AfterVert + 2)) / 2
			Else
				Me.mvarX(AfterVert + 1) = X
				Me.mvarY(AfterVert + 1) = Y
				Me.mvarZ(AfterVert + 1) = Z
			End If
		End If

	End Sub

#End Region 'Public Methods

End Class
