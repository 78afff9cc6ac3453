' Applies a single parameter change to a pipe, chosen by PrameterID, and reports the outcome as a
' ChangeObjErrorEnum code. Each case copies the current value into a temporary. ChangeSingleValue,
' ChangeIntegerValue or ChangeStringValue then applies ChangeCode and the new value to it, and the
' result is validated and written back only when every check passes, so a rejected change leaves
' that value untouched. Geometry, material, heat-transfer model and wavespeed source decide which
' parameters may change; a parameter that does not apply returns chngerrParamConflict. Dimension
' changes are followed by IDChange and CalcPipeArea, and changes that affect sectioning set
' SectioningChange.
#Region "Imports"
Imports System.Math
Imports System.Array
#End Region

' ================================================================================
'   File:       Pipe_Cls.vb
' ================================================================================
Partial Friend Class Pipe_Cls

#Region "Change Error Handler"
	'************************************************************************************
	'*	This function changes any parameter, given the parameter ID, and the change code
	'*	information.
	'************************************************************************************
	Friend Function ChangePipeParams(ByRef PrameterID As ComponentData.ChangeParamsEnum, ByRef ChangeCode As ComponentData.ChangeCodeEnum, ByRef NewSingleParam As Single, ByRef NewIntParam As Integer, ByRef NewStringParam As String, Optional ByRef SetInfo As APISetInfo = Nothing, Optional ByVal NewUnitsParam As String = Nothing) As ChangeObjErrorEnum

		' In EXE_Mode, runtime errors are skipped rather than raised, so a failing call inside a
		' case goes on to the next statement and the function still returns whatever ChangeObjErr
		' holds; in other modes errors propagate to the caller.
		If EXE_Mode Then
			On Error Resume Next
		End If

		Dim TempSingle As Single
		Dim TempInt As Integer
		Dim TempString As String
		' Starts as chngerrNone, and each case overwrites it with the failure it meets; it is the
		' function's only result. A PrameterID that matches no case returns chngerrNone with
		' nothing changed.
		Dim ChangeObjErr As ChangeObjErrorEnum = ChangeObjErrorEnum.chngerrNone

		Select Case PrameterID
			Case ComponentData.ChangeParamsEnum.prmPipeDesignFctAddLoss
				' Design factors must be strictly positive; a zero or negative result gives
				' chngerrParamValueInvalid and keeps the old factor.
				TempSingle = DesignFactorLosses
				' Make change and check for error
				ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					If TempSingle > 0 Then
						DesignFactorLosses = TempSingle
					Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End If
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeDesignFctHT
				TempSingle = DesignFactorHeatTransfer
				' Make change and check for error
				ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					If TempSingle > 0 Then
						DesignFactorHeatTransfer = TempSingle
					Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End If
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeDesignFct
				' DesignFactor and ScalingFactor are indexed by diaChangeEnum.diaInput, so only
				' the input slot is read and written here.
				TempSingle = DesignFactor(diaChangeEnum.diaInput)
				' Make change and check for error
				ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					If TempSingle > 0 Then
						DesignFactor(diaChangeEnum.diaInput) = TempSingle
					Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End If
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeSpecialCond
				TempInt = SpecialCondition
				' Make change and check for error
				ChangeIntegerValue(ChangeCode, NewIntParam, TempInt, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					' Only 0 and 1 are accepted; a result of 2, for example, is rejected and
					' SpecialCondition is kept.
					Select Case TempInt
						Case 0, 1
							SpecialCondition = TempInt
						Case Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End Select
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeOptLevel
				TempInt = OptimizeFlag
				' Make change and check for error
				ChangeIntegerValue(ChangeCode, NewIntParam, TempInt, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					' The accepted optimisation levels are 0, 2 and 3; 1 is rejected like any
					' other value.
					Select Case TempInt
						Case 0, 2, 3
							OptimizeFlag = TempInt
						Case Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End Select
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeScaleFactor
				TempSingle = ScalingFactor(diaChangeEnum.diaInput)
				' Make change and check for error
				ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					' The range is 0 inclusive to 100 exclusive: 0 and 99.9 pass, 100 fails.
					If TempSingle >= 0 And TempSingle < 100 Then
						ScalingFactor(diaChangeEnum.diaInput) = TempSingle
					Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End If
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeName
				TempString = mvarName
				' Make change and check for error
				ChangeStringValue(ChangeCode, NewStringParam, TempString, ChangeObjErr)
				' Any error from ChangeStringValue is reported as chngerrParamValueInvalid,
				' whatever code it set. The new name is assigned through the Name property, not
				' mvarName.
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					Name = TempString
					TempInt = 2
					' After a successful rename, if IsTextShownOnWksp returns false for 2, PutBit
					' updates ShowNameNum; TempInt is only scratch here.
					If Not IsTextShownOnWksp(TempInt) Then
						TempInt = 1
						PutBit(TempInt, 2, ShowNameNum)
					End If
				Else
					ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeInitialGuessFlowrate
				TempSingle = InitialFlow
				' Make change and check for error
				ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
				' The flow value is not sign-checked; it is accepted only when InitialFlowUnits
				' names units that UnitsExist recognises.
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					If UnitsExist(InitialFlowUnits) Then
						InitialFlow = TempSingle
					Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End If
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeLength
				Dim i As Integer
				Dim Elev As Single
				Dim ExistingLength As Single

				Dim Newlength As Single

				' The change is applied to the total length, and the segment list is then adjusted
				' to match the new total.
				TempSingle = LengthTotal
				' Units handling shared by most cases below: with no units or "None", the existing
				' units are kept if UnitsExist accepts them, otherwise the solver default for the
				' quantity is used; any other string is taken as given. This runs before the value
				' is validated, so the units are updated even when the change is rejected.
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(LengthUnits) Then LengthUnits = SolverUnits(0)
				Else  'Set units to the new units 
					LengthUnits = NewUnitsParam
				End If
				' Make change and check for error
				ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					' The previous total is recorded before any segment is touched, so SetInfo
					' sees the length as it was.
					If Not SetInfo Is Nothing Then SetInfo.ParamPreviousValue = LengthTotal
					If TempSingle > 0 Then
						' With one segment, the total is that segment, so its length is simply
						' replaced.
						If mvarNumLengthSegments = 1 Then
							mvarLengthSegmentLength(1) = TempSingle
						Else
							' A count of 0 means no segment list exists yet; one segment of the
							' full new length is created.
							If mvarNumLengthSegments = 0 Then
								' Fix the case where only lengthtotal is stored in file
								' (i.e. Equal Segments specified)
								If DownstreamJctIndex > 0 And DownstreamJctIndex < MaxJctIndex Then
									' Elev carries the downstream junction's elevation into
									' AddLengthSegment and is written back afterwards, so any
									' change AddLengthSegment makes to it reaches the junction.
									' The index must lie strictly between 0 and MaxJctIndex,
									' otherwise an elevation of 0 is used.
									With JctObj(DownstreamJctIndex)
										Elev = .Elevation
										AddLengthSegment(TempSingle, Elev)
										.Elevation = Elev
									End With
								Else
									'Lengthtotal has been changed or is zero (new), make 1 segment
									Elev = 0
									AddLengthSegment(TempSingle, Elev)
								End If
							Else
								' Determine whether new length is longer or shorter
								If LengthTotal <= TempSingle Then ' new is longer, extend the last segment
									' Extending keeps all but the last segment and regrows it:
									' segments 10, 20, 30 (total 60) stretched to 80 give 80 - (60
									' - 30) = 50; the count drops to 2 and AddLengthSegment adds
									' 50 as the third. An equal length also takes this branch and
									' re-adds the same last segment.
									Newlength = TempSingle - (LengthTotal - mvarLengthSegmentLength(mvarNumLengthSegments))
									mvarNumLengthSegments = mvarNumLengthSegments - 1
									Elev = 0
									AddLengthSegment(Newlength, Elev)
								Else ' new is shorter, trim from end
									' Trimming keeps the whole leading segments that fit and adds
									' the remainder: segments 10, 20, 30 cut to 35 stop at i = 3
									' (30 + 30 > 35), keep 2 segments totalling 30 and add 5. A
									' target landing on a boundary, such as 30, gives a remainder
									' of 0.
									ExistingLength = 0.0#
									Newlength = TempSingle
									For i = 1 To mvarNumLengthSegments
										If ExistingLength + mvarLengthSegmentLength(i) > Newlength Then Exit For
										ExistingLength += mvarLengthSegmentLength(i)
									Next
									mvarNumLengthSegments = i - 1
									' determine the length of the last segment - i.e. the remainder beyond the kept segments
									Newlength -= ExistingLength
									Elev = 0
									AddLengthSegment(Newlength, Elev)
								End If
							End If
						End If
						' SetPipeLength runs after the segment list is rebuilt, and LengthTotal is
						' read afterwards for SetInfo, so the reported value is the recalculated
						' total.
						Call SetPipeLength()
						SectioningChange = True
						If Not SetInfo Is Nothing Then SetInfo.ParamInfo.Value = CStr(LengthTotal)
					Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
					End If
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeNominalSizeSet
				' Nominal size, size step and type apply only to cylindrical pipes whose material
				' is not "(User Specified)"; otherwise the result is chngerrParamConflict.
				If Geometry = PipeGeometries.Cylindrical And Material <> "(User Specified)" Then
					TempString = Size
					' Make change and check for error
					ChangeStringValue(ChangeCode, NewStringParam.Trim, TempString, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						Dim CodeIndex As Integer = GetMatNameIndex(Material)
						If CodeIndex > 0 AndAlso PipeMaterialList(CodeIndex).GetSizeIndex(TempString) > 0 Then
							Size = TempString
							' An accepted dimension change calls IDChange before CalcPipeArea for
							' the input diameter, then flags SectioningChange; the same sequence
							' follows every geometry case below.
							IDChange()
							CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeNominalSizeInc
				If Geometry = PipeGeometries.Cylindrical And Material <> "(User Specified)" Then
					Dim CodeIndex As Integer = GetMatNameIndex(Material)
					' A material missing from the list, or a current Size the material does not
					' list, is reported as a conflict rather than an invalid value.
					If CodeIndex = 0 Then
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
					Else
						Dim MatIndex As Integer = PipeMaterialList(CodeIndex).GetSizeIndex(Size)
						If CodeIndex > 0 And MatIndex > 0 Then
							' The change works on the size's position in the material's size
							' table: from index 3, a change giving 4 is accepted when 4 <=
							' NumSizes, and Size becomes the name stored at position 4.
							TempInt = MatIndex
							' Make change and check for error
							ChangeIntegerValue(ChangeCode, NewIntParam, TempInt, ChangeObjErr)
							If TempInt > 0 And TempInt <= PipeMaterialList(CodeIndex).NumSizes Then
								' Size is stored by name, not by index, so the cases here find its
								' position again through GetSizeIndex.
								Size = PipeMaterialList(CodeIndex).PipeSize(TempInt).Name
								IDChange()
								CalcPipeArea(diaChangeEnum.diaInput, False)
								SectioningChange = True
							Else
								ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
							End If
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeNominalTypeSet
				If Geometry = PipeGeometries.Cylindrical And Material <> "(User Specified)" Then
					TempString = MaterialType
					' Make change and check for error
					ChangeStringValue(ChangeCode, NewStringParam.Trim, TempString, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						Dim CodeIndex As Integer = GetMatNameIndex(Material)
						If CodeIndex = 0 Then
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
						Else
							' The type is validated against the type list of the current size, so
							' the current Size must itself be found first.
							Dim MatSizeIndex As Integer = PipeMaterialList(CodeIndex).GetSizeIndex(Size)
							If MatSizeIndex = 0 Then
								ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
							Else
								Dim PipeTypeIndex As Integer = PipeMaterialList(CodeIndex).PipeSize(MatSizeIndex).GetTypeIndex(TempString)
								If PipeTypeIndex > 0 Then
									MaterialType = TempString
									IDChange()
									CalcPipeArea(diaChangeEnum.diaInput, False)
									SectioningChange = True
								Else
									ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
								End If
							End If
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeID
				' Same units handling as the length case, with SolverUnits(10) as the default; the
				' units change even for non-cylindrical pipes, which then get
				' chngerrParamConflict.
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(IDUnits) Then IDUnits = SolverUnits(10)
				Else  'Set units to the new units 
					IDUnits = NewUnitsParam
				End If
				If Geometry = PipeGeometries.Cylindrical Then
					TempSingle = ID
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							ID = TempSingle
							' Final fallback to "inches" when the units are still not recognised
							' after the defaulting above.
							If Not UnitsExist(IDUnits) Then IDUnits = "inches"
							IDChange()
							CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeDuctHeight
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(NonCylinderDimension1Units) Then NonCylinderDimension1Units = SolverUnits(0)
				Else  'Set units to the new units 
					NonCylinderDimension1Units = NewUnitsParam
				End If
				' For rectangular ducts, NonCylinderDimension1 holds the height and
				' NonCylinderDimension2 the width. User-defined geometry reuses the same two
				' fields for flow area and wetted perimeter, and annular geometry uses them for
				' inner and outer diameter.
				If Me.Geometry = PipeGeometries.Rectangular Then
					TempSingle = NonCylinderDimension1
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							NonCylinderDimension1 = TempSingle
							Call IDChange()
							Call CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeDuctWidth
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(NonCylinderDimension2Units) Then NonCylinderDimension2Units = SolverUnits(0)
				Else  'Set units to the new units 
					NonCylinderDimension2Units = NewUnitsParam
				End If
				If Me.Geometry = PipeGeometries.Rectangular Then
					TempSingle = NonCylinderDimension2
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							NonCylinderDimension2 = TempSingle
							Call IDChange()
							Call CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeFlowArea
				' User-defined flow area and wetted perimeter set no units here, unlike the other
				' dimension cases.
				If Me.Geometry = PipeGeometries.UserDefined Then
					TempSingle = NonCylinderDimension1
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							NonCylinderDimension1 = TempSingle
							Call IDChange()
							Call CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeWetPerim
				If Me.Geometry = PipeGeometries.UserDefined Then
					TempSingle = NonCylinderDimension2
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							NonCylinderDimension2 = TempSingle
							Call IDChange()
							Call CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeSpecifiedLoss
				' The loss factor is editable only when the loss description has the simple form
				' this case writes. That means exactly one added loss with ID 800 whose
				' AddLossObj(1) is 0, or any other number of losses with an empty PipeLossString.
				TempSingle = Losses
				TempString = PipeLossString
				Dim LosstermsIndex As Integer = 0
				' Accommodate changing loss factor only if loss term = 800(Misc Loss, LossTerm1)
				Dim isLoss As Boolean = False
				If AddLossObj.NumAddLosses = 1 Then
					If AddLossObj(1) = 0 Then
						If AddLossObj.LossID(1) = 800 Then
							isLoss = True
							LosstermsIndex = 1
						End If
					End If
				Else
					' LosstermsIndex becomes 2 only when the current Losses is already positive;
					' the choice is made from the old value, before the change is applied.
					If EmptyString(PipeLossString) Then
						isLoss = True
						If TempSingle > 0 Then LosstermsIndex = 2
					End If
				End If
				If isLoss Then
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							' With index 2 the loss string is left empty. Otherwise it is rebuilt
							' from 800, 1, the new value (through CDecimalWrite) and -1, joined by
							' colons. Either way it is reparsed into AddLossObj before Losses is
							' updated, so the two stay in step.
							If LosstermsIndex = 2 Then
								PipeLossString = ""
							Else
								PipeLossString = ToSTR(800) & ":1:" _
												& CDecimalWrite(ToSTR(TempSingle)) & ":-1"
							End If
							AddLossObj.ParseLossString(PipeLossString, False)
							Losses = TempSingle
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else
					ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeRoughnessValue
				' Roughness is editable only for the Specific type and the pipe-set types. User
				' and 5 to 9 give chngerrParamConflict, and any other type leaves ChangeObjErr at
				' chngerrNone without a change.
				Select Case mvarRoughnessType
					Case DBCustom_Mod.RoughnessTypes.Specific
						If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
							If Not UnitsExist(mvarRoughnessUnits) Then mvarRoughnessUnits = SolverUnits(10)
						Else  'Set units to the new units 
							mvarRoughnessUnits = NewUnitsParam
						End If
						' Only the Specific type sets or checks roughness units; the pipe-set
						' types keep theirs.
						If UnitsExist(mvarRoughnessUnits) Then
							TempSingle = mvarRoughness
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
								If TempSingle > 0 Then
									' The current value is read from mvarRoughness but written
									' through the Roughness property.
									Roughness = TempSingle
								Else
									ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
								End If
							End If
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If

					Case DBCustom_Mod.RoughnessTypes.RegisteredSpecificPipeSet, _
						DBCustom_Mod.RoughnessTypes.RegisteredPipeAdjuster, _
						DBCustom_Mod.RoughnessTypes.CustomerSpecificPipeSet
						TempSingle = mvarRoughness
						' Make change and check for error
						ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
						If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
							If TempSingle > 0 Then
								Roughness = TempSingle
							Else
								ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
							End If
						End If

					Case DBCustom_Mod.RoughnessTypes.User, 5 To 9
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeHeatFlux
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(U_Units) Then U_Units = SolverUnits(14)
				Else  'Set units to the new units 
					U_Units = NewUnitsParam
				End If
				' Heat flux is stored in U for the HeatFlux model and in HeatFluxWithConvection
				' for the convection-based flux models, where HeatFluxWithConvectionUnits is
				' checked rather than the U_Units set above. Neither branch checks the sign, so
				' zero or negative fluxes are stored.
				Select Case HeatTransferModel
					Case HT.HeatFlux
						If UnitsExist(U_Units) Then
							TempSingle = U
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then U = TempSingle
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If

					Case HT.CalcHeatFluxWithConv, HT.CalcHeatFluxWithConvSimple
						If UnitsExist(HeatFluxWithConvectionUnits) Then
							TempSingle = HeatFluxWithConvection
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then HeatFluxWithConvection = TempSingle
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If

					Case Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeHeatRate
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(U_Units) Then U_Units = SolverUnits(25)
				Else  'Set units to the new units 
					U_Units = NewUnitsParam
				End If
				' A fixed heat rate also lives in U and U_Units, defaulted from SolverUnits(25)
				' instead of 14, so what U holds depends on HeatTransferModel.
				Select Case HeatTransferModel
					Case HT.FixedHeatRate
						If UnitsExist(U_Units) Then
							TempSingle = U
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then U = TempSingle
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If

					Case Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeAmbTemp
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(AmbientTemperatureUnits) Then AmbientTemperatureUnits = SolverUnits(7)
				Else  'Set units to the new units 
					AmbientTemperatureUnits = NewUnitsParam
				End If
				Select Case HeatTransferModel
					' Ambient temperature has no range check; any value ChangeSingleValue returns
					' is stored.
					Case HT.CalcHeatFluxWithConv, HT.CalcHeatFluxWithConvSimple, HT.Convection
						If UnitsExist(AmbientTemperatureUnits) Then
							TempSingle = AmbientTemperature
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then AmbientTemperature = TempSingle
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					Case Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeAmbVelocity
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(AmbientFluidVelocityUnits) Then AmbientFluidVelocityUnits = SolverUnits(3)
				Else  'Set units to the new units 
					AmbientFluidVelocityUnits = NewUnitsParam
				End If
				Select Case HeatTransferModel
					Case HT.CalcHeatFluxWithConv, HT.CalcHeatFluxWithConvSimple, HT.Convection
						If UnitsExist(AmbientFluidVelocityUnits) Then
							TempSingle = AmbientFluidVelocity
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
								If TempSingle > 0 Then
									AmbientFluidVelocity = TempSingle
								Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
								End If
							End If
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					Case Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeSoilTemp
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(AmbientTemperatureUnits) Then AmbientTemperatureUnits = SolverUnits(7)
				Else  'Set units to the new units 
					AmbientTemperatureUnits = NewUnitsParam
				End If
				' Soil temperature shares AmbientTemperature and its units with the
				' ambient-temperature case; only the BuriedPipe model allows it.
				Select Case HeatTransferModel
					Case HT.BuriedPipe
						If UnitsExist(AmbientTemperatureUnits) Then
							TempSingle = AmbientTemperature
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then AmbientTemperature = TempSingle
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					Case Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeBuriedDepth
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(PipeSoilDepthUnits) Then PipeSoilDepthUnits = SolverUnits(0)
				Else  'Set units to the new units 
					PipeSoilDepthUnits = NewUnitsParam
				End If
				Select Case HeatTransferModel
					Case HT.BuriedPipe
						If UnitsExist(PipeSoilDepthUnits) Then
							' Burial depth is stored as the thickness of the soil
							' thermal-resistance layer and must be positive.
							TempSingle = HTResistance(ThermalResistanceEnum.Soil).Thickness
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
								If TempSingle > 0 Then
									HTResistance(ThermalResistanceEnum.Soil).Thickness = TempSingle
								Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
								End If
							End If
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					Case Else
						ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeWallThickness
				' Wall thickness, modulus and Poisson ratio can only be set for cylindrical pipes
				' whose material is "(User Specified)" or empty.
				If Me.Geometry = PipeGeometries.Cylindrical And _
						(Me.Material = "(User Specified)" Or EmptyString(Me.Material)) Then
					TempSingle = Me.WallThickness
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						' Missing units give chngerrParamNoUnits, and the GoTo jumps to the label
						' at the end of this Then branch, skipping the value check and the
						' assignment.
						If Not UnitsExist(mvarWallThicknessUnits) Then
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamNoUnits
							GoTo UnitError
						End If
						If TempSingle > 0 Then
							Me.WallThickness = TempSingle
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
' Target of the GoTo above; the Else that follows belongs to the geometry and material test, so
' nothing more runs after the jump.
UnitError:
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeModElasticity
				If Me.Geometry = PipeGeometries.Cylindrical And _
						(Me.Material = "(User Specified)" Or EmptyString(Me.Material)) Then
					TempSingle = Me.ModulusElasticity
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If Not UnitsExist(mvarModulusElasticityUnits) Then
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamNoUnits
							GoTo UnitError2
						End If
						If TempSingle > 0 Then
							Me.ModulusElasticity = TempSingle
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
' Second GoTo target, with the same role for the modulus case as UnitError has for wall thickness.
UnitError2:
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeMaterial
				TempString = Me.Material
				' Make change and check for error
				ChangeStringValue(ChangeCode, NewStringParam, TempString, ChangeObjErr)
				If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
					' The material name is stored without checking it against the material list or
					' recalculating ID or area; only ChangeStringValue's result is checked.
					Me.Material = TempString
				Else
					ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
				End If

			Case ComponentData.ChangeParamsEnum.prmPipePoissonRatio
				If Me.Geometry = PipeGeometries.Cylindrical And _
					(Me.Material = "(User Specified)" Or EmptyString(Me.Material)) Then
					TempSingle = Me.PoissonRatio
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						' Poisson ratio has no units check and only needs to be positive.
						If TempSingle > 0 Then
							Me.PoissonRatio = TempSingle
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeUserWavespeed
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(WavespeedUnits) Then WavespeedUnits = SolverUnits(3)
				Else  'Set units to the new units 
					WavespeedUnits = NewUnitsParam
				End If
				' Wavespeed is editable only when its source is Specified; the units are updated
				' before this check either way.
				If WavespeedSource = WavespeedBasis.Specified Then
					TempSingle = Wavespeed
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							Wavespeed = TempSingle
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeUserExtConvectionCoeff
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(U_Units) Then U_Units = SolverUnits(17)
				Else  'Set units to the new units 
					U_Units = NewUnitsParam
				End If
				Select Case HeatTransferModel
					Case Is = HT.Convection, HT.CalcHeatFluxWithConv, HT.CalcHeatFluxWithConvSimple
						' Both convection coefficients need recognised U_Units and a Specified
						' source on that resistance layer. A non-positive coefficient returns
						' chngerrChangeTypeInvalid rather than chngerrParamValueInvalid.
						If UnitsExist(U_Units) AndAlso HTResistance(ThermalResistanceEnum.Outside).ConductivitySourceType = ConvocationSourceBasis.Specified Then
							TempSingle = HTResistance(ThermalResistanceEnum.Outside).ConvectionCoeff
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
								If TempSingle > 0 Then
									HTResistance(ThermalResistanceEnum.Outside).ConvectionCoeff = TempSingle
								Else
									ChangeObjErr = ChangeObjErrorEnum.chngerrChangeTypeInvalid
								End If
							End If
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
						End If
					Case Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeUserIntConvectionCoeff
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(U_Units) Then U_Units = SolverUnits(17)
				Else  'Set units to the new units 
					U_Units = NewUnitsParam
				End If
				Select Case HeatTransferModel
					' The inside coefficient is also editable under U_Specified, which the outside
					' coefficient does not allow.
					Case Is = HT.Convection, HT.CalcHeatFluxWithConv, HT.CalcHeatFluxWithConvSimple, HT.U_Specified
						If UnitsExist(U_Units) AndAlso HTResistance(ThermalResistanceEnum.Inside).ConductivitySourceType = ConvocationSourceBasis.Specified Then
							TempSingle = HTResistance(ThermalResistanceEnum.Inside).ConvectionCoeff
							' Make change and check for error
							ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
							If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
								If TempSingle > 0 Then
									HTResistance(ThermalResistanceEnum.Inside).ConvectionCoeff = TempSingle
								Else
									ChangeObjErr = ChangeObjErrorEnum.chngerrChangeTypeInvalid
								End If
							End If
						Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
						End If
					Case Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End Select

			Case ComponentData.ChangeParamsEnum.prmPipeAnnularOD
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					' Annular diameters default to SolverUnits(10), the same default as pipe ID,
					' while rectangular sides default to SolverUnits(0).
					If Not UnitsExist(NonCylinderDimension2Units) Then NonCylinderDimension2Units = SolverUnits(10)
				Else  'Set units to the new units 
					NonCylinderDimension2Units = NewUnitsParam
				End If
				If Me.Geometry = PipeGeometries.Annular Then
					TempSingle = NonCylinderDimension2
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							NonCylinderDimension2 = TempSingle
							Me.IDChange()
							Me.CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

			Case ComponentData.ChangeParamsEnum.prmPipeAnnularID
				If NewUnitsParam Is Nothing Or NewUnitsParam = "None" Then  'No units specified with new value - use exist or default
					If Not UnitsExist(NonCylinderDimension1Units) Then NonCylinderDimension1Units = SolverUnits(10)
				Else  'Set units to the new units 
					NonCylinderDimension1Units = NewUnitsParam
				End If
				If Me.Geometry = PipeGeometries.Annular Then
					TempSingle = NonCylinderDimension1
					' Make change and check for error
					ChangeSingleValue(ChangeCode, NewSingleParam, TempSingle, ChangeObjErr)
					If ChangeObjErr = ChangeObjErrorEnum.chngerrNone Then
						If TempSingle > 0 Then
							NonCylinderDimension1 = TempSingle
							Me.IDChange()
							Me.CalcPipeArea(diaChangeEnum.diaInput, False)
							SectioningChange = True
						Else
							ChangeObjErr = ChangeObjErrorEnum.chngerrParamValueInvalid
						End If
					End If
				Else : ChangeObjErr = ChangeObjErrorEnum.chngerrParamConflict
				End If

		End Select

		' Callers learn the outcome only from this code; SetInfo is updated only by the length
		' case.
		Return ChangeObjErr

	End Function
#End Region

End Class
