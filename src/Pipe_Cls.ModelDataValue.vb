' Turns one stored pipe property, chosen by a ModelDataIDs value, into display text through a
' single Select Case in GetMDParameterValue. Most branches follow one pattern: the value goes
' through ToSTR and is joined by a space to the unit label from Units_Mod.GetCustomDisplayUnit,
' but only when CommonStrings.UnitsExist accepts the stored units string; otherwise a resource
' string for an undefined or not-applicable value is returned. Other branches map numeric codes,
' flags and enum values to fixed English words or My.Resources.CommonStrings entries, and a few
' build lists of several parts. The ScenarioIndex argument matters only to the tag branch, and any
' ID or code the branches do not match makes the function return Nothing.
Partial Friend Class Pipe_Cls


    '-------------------------------------------------------------------------------------------
    ' Return the formatted string for the model data item requested
    '-------------------------------------------------------------------------------------------
    Friend Function GetMDParameterValue(ByVal ModelDataID As Integer,
                                        Optional ByVal ScenarioIndex As Integer = -1) As String

        ' Only the tag branch uses path and index; every other branch reads fields and properties
        ' of this pipe directly.
        Dim path As String, index As Integer

        ' Each branch returns on its own. A branch that leaves its inner Select or If without a
        ' Return drops out of this Select and reaches End Function, so the caller receives
        ' Nothing, not an empty string.
        Select Case ModelDataID

            Case ModelDataIDs.mdPIPE_Tag

                ' The default of -1 stands for "not given" and is replaced by scenario 1 before
                ' the lookup; any other index is passed to ScenarioMgr.Scenario as it is.
                If ScenarioIndex = -1 Then ScenarioIndex = 1
                path = ComponentData.ScenarioMgr.Scenario(ScenarioIndex).FullPath

                ' The register is searched by this pipe's Number, and the found index then selects
                ' the tag entry that is tested against the scenario's full path.
                index = ComponentData.PipeTagRegister.GetTagRegIndex(Number)

                ' CStr of the Boolean result gives the text "True" or "False", not the Yes/No
                ' resource strings used elsewhere.
                Return CStr(ComponentData.PipeTagRegister.Tag(index).IsTagInScenario(path))



            Case ModelDataIDs.mdPIPE_NAME
                Return mvarName

            Case ModelDataIDs.mdPIPE_ShowText
                ' A ShowNameNum of zero short-circuits to "None"; for a nonzero value each of the
                ' four checks is made separately, so a nonzero value that passes none of them
                ' returns an empty string.
                If ShowNameNum = 0 Then Return "None"

                Dim shownText As String = ""
                ' The labels are always added in the order Number, Name, Size, Schedule, and ", "
                ' is inserted only once something is already present; for example, if the checks
                ' for 1 and 4 pass, the result is "Number, Size".
                If IsTextShownOnWksp(1) Then shownText = "Number"
                If IsTextShownOnWksp(2) Then
                    If Not String.IsNullOrEmpty(shownText) Then shownText &= ", "
                    shownText &= "Name"
                End If
                If IsTextShownOnWksp(4) Then
                    If Not String.IsNullOrEmpty(shownText) Then shownText &= ", "
                    shownText &= "Size"
                End If
                If IsTextShownOnWksp(8) Then
                    If Not String.IsNullOrEmpty(shownText) Then shownText &= ", "
                    shownText &= "Schedule"
                End If
                Return shownText

            Case ModelDataIDs.mdPIPE_SpecialCondition
                ' Only 0, 1 and 2 are mapped; any other SpecialCondition value falls out of both
                ' Select blocks and the function returns Nothing.
                Select Case SpecialCondition
                    Case 0
                        Return "None"
                    Case 1
                        Return "Closed"
                    Case 2
                        Return "Open"
                End Select

            Case ModelDataIDs.mdPIPE_DefinedFlag
                If Defined Then Return My.Resources.CommonStrings.Yes Else Return My.Resources.CommonStrings.No

            Case ModelDataIDs.mdPIPE_Length
                ' The length shown is LengthTotal rather than a single stored length field, and it
                ' is labelled with the display unit for code 0 and LengthUnits.
                If CommonStrings.UnitsExist(LengthUnits) = True Then
                    Return ToSTR(LengthTotal) & " " & Units_Mod.GetCustomDisplayUnit(0, LengthUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_ID
                If CommonStrings.UnitsExist(IDUnits) = True Then
                    Return ToSTR(mvarID) & " " & Units_Mod.GetCustomDisplayUnit(10, IDUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_ScaledID
                ' The check is on IDUnits because the scaled value is still a diameter in the same
                ' units as mvarID.
                If CommonStrings.UnitsExist(IDUnits) = True Then
                    Dim scaledDiameter As Single
                    ' A positive ScalingFactor is taken as a percentage reduction: with mvarID 10
                    ' and a factor of 20, the result is 10 * (100 - 20) / 100 = 8. A zero or
                    ' negative factor leaves the diameter unchanged.
                    If ScalingFactor(diaChangeEnum.diaInput) > 0 Then
                        scaledDiameter = CSng(mvarID * (100.0 - ScalingFactor(diaChangeEnum.diaInput)) / 100.0)
                    Else
                        scaledDiameter = mvarID
                    End If
                    Return ToSTR(scaledDiameter) & " " & Units_Mod.GetCustomDisplayUnit(10, IDUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_Roughness
                ' Every roughness result starts with the database name or "Unspecified", followed
                ' by " - ", and the type-specific part is added after it; for a smooth pipe with
                ' no database name the text is "Unspecified - " plus the Smooth resource.
                Dim rtn As String = ""

                If CommonStrings.EmptyString(mvarRoughnessDB) Then
                    rtn &= "Unspecified - "
                Else
                    rtn &= mvarRoughnessDB & " - "
                End If

                Select Case mvarRoughnessType
                    Case RoughnessTypeEnum.Absolute

                        ' The absolute case reads the Roughness property, while the relative,
                        ' Hazen-Williams and relative-resistance cases read the mvarRoughness
                        ' field directly.
                        If CommonStrings.UnitsExist(RoughnessUnits) Then
                            Return rtn & ToSTR(Roughness) & " " & Units_Mod.GetCustomDisplayUnit(10, RoughnessUnits)
                        Else
                            Return rtn & My.Resources.CommonStrings.UndefinedValue
                        End If


                    Case RoughnessTypeEnum.Relative
                        Return rtn & ToSTR(mvarRoughness) & " " & My.Resources.CommonStrings.EpsD

                    Case RoughnessTypeEnum.Smooth
                        Return rtn & My.Resources.CommonStrings.Smooth

                    Case RoughnessTypeEnum.Hazen_Williams
                        ' The Hazen-Williams and user-specified resistance values are written only
                        ' when positive, so a zero value leaves just the prefix and the label.
                        If mvarRoughness > 0 Then rtn &= ToSTR(mvarRoughness) & " "
                        Return rtn & My.Resources.CommonStrings.CHazenWilliams

                    Case RoughnessTypeEnum.UserSpecifiedRelativeResistance
                        If mvarRoughness > 0 Then rtn &= ToSTR(mvarRoughness) & " "
                        Return rtn & My.Resources.CommonStrings.exf

                    Case RoughnessTypeEnum.MITCrudeOil
                        Return rtn & My.Resources.CommonStrings.MITCrudeOil

                    Case RoughnessTypeEnum.MillerTurbulent
                        Return rtn & My.Resources.CommonStrings.MillerTurbulent

                    Case RoughnessTypeEnum.Frictionless
                        Return rtn & My.Resources.CommonStrings.Frictionless

                    ' This case follows the absolute case but asks GetCustomDisplayUnit for code
                    ' 18 rather than 10.
                    Case RoughnessTypeEnum.AbsoluteWithEquationLosses

                        If CommonStrings.UnitsExist(RoughnessUnits) Then
                            Return rtn & ToSTR(Roughness) & " " & Units_Mod.GetCustomDisplayUnit(18, RoughnessUnits)
                        Else
                            Return rtn & My.Resources.CommonStrings.UndefinedValue
                        End If


                    ' Roughness types not listed above still return the name prefix, followed by
                    ' the undefined-value text.
                    Case Else
                        Return rtn & My.Resources.CommonStrings.UndefinedValue


                End Select


            Case ModelDataIDs.mdPIPE_Losses

                ' Two different quantities share this ID: the total equivalent length when
                ' ShowEquivalentLengths is set, and the loss value or the "Variable" text
                ' otherwise.
                If ShowEquivalentLengths Then
                    If PipeTotalEquivLengthFeet > 0 Then
                        ' The stored total is in feet and is multiplied by the factor from
                        ' Convert_From_Feet for EquivLengthUnits; if that factor were 2 and the
                        ' total 12.5 feet, the text would be "25.00 " followed by the units
                        ' string. The raw EquivLengthUnits string is appended, not a label from
                        ' GetCustomDisplayUnit.
                        Dim eqLen As Single = Units_Mod.Convert_From_Feet(EquivLengthUnits) * PipeTotalEquivLengthFeet
                        ' The "####0.00" pattern always gives two decimal places, so this branch
                        ' is not formatted by ToSTR like the others.
                        Return Format(eqLen, "####0.00") & " " & EquivLengthUnits
                    Else   '' PipeTotalEquivLengthFeet = 0 for discretely sized, maybe others
                        Return My.Resources.CommonStrings.NA
                    End If
                Else
                    ' When PipeHasDynamicLosses reports true, no number is shown at all, because
                    ' there is no single loss value to print.
                    If PipeHasDynamicLosses() Then
                        Return My.Resources.CommonStrings.Variable
                    Else
                        Return ToSTR(mvarLosses)
                    End If
                End If

            Case ModelDataIDs.mdPIPE_FluidName
                ' A FluidType of 0 with a non-empty name gets an "Alias: " prefix, while any other
                ' type shows the bare name; an empty name gives the undefined-value text whatever
                ' the type.
                If FluidType = 0 And Not CommonStrings.EmptyString(FluidName) Then
                    Return "Alias: " & FluidName
                ElseIf Not CommonStrings.EmptyString(FluidName) Then
                    Return FluidName
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_FluidPressure
                If CommonStrings.UnitsExist(FluidPressureUnits) = True Then
                    Return ToSTR(FluidPressure) & " " & Units_Mod.GetCustomDisplayUnit(12, FluidPressureUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_FluidTemperature
                If CommonStrings.UnitsExist(FluidTemperatureUnits) = True Then
                    Return ToSTR(FluidTemperature) & " " & Units_Mod.GetCustomDisplayUnit(7, FluidTemperatureUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_FluidDensity
                If CommonStrings.UnitsExist(FluidDensityUnits) = True Then
                    Return ToSTR(FluidDensity) & " " & Units_Mod.GetCustomDisplayUnit(8, FluidDensityUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_FluidViscosity
                If CommonStrings.UnitsExist(FluidViscosityUnits) = True Then
                    Return ToSTR(FluidViscosity) & " " & Units_Mod.GetCustomDisplayUnit(19, FluidViscosityUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_FluidVaporPressure
                If CommonStrings.UnitsExist(FluidVaporPressureUnits) = True Then
                    Return ToSTR(FluidVaporPressure) & " " & Units_Mod.GetCustomDisplayUnit(12, FluidVaporPressureUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_FluidBulkModulus
                ' Besides the units check, the bulk modulus is shown only when
                ' SystemData.VariableProperties is exactly 1; any other setting gives the
                ' undefined-value text even when units are present.
                If CommonStrings.UnitsExist(FluidBulkModulusUnits) And ComponentData.SystemData.VariableProperties = 1 Then
                    Return ToSTR(FluidBulkModulus) & " " & Units_Mod.GetCustomDisplayUnit(12, FluidBulkModulusUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_DesignFactor
                ' DesignFactor and ScalingFactor are indexed properties, and these branches always
                ' read the diaChangeEnum.diaInput entry.
                Return ToSTR(DesignFactor(diaChangeEnum.diaInput))

            Case ModelDataIDs.mdPIPE_DesignFactorLosses
                Return ToSTR(DesignFactorLosses)

            Case ModelDataIDs.mdPIPE_DesignFactorHeatTransfer
                Return ToSTR(DesignFactorHeatTransfer)

            Case ModelDataIDs.mdPIPE_ScalingFactor
                Return ToSTR(ScalingFactor(diaChangeEnum.diaInput))

            Case ModelDataIDs.mdPIPE_Parallel
                Return ToSTR(mvarNumParallelPipes)

            Case ModelDataIDs.mdPIPE_InitialFlow
                ' The flow is formatted with the output digit count before the units are checked,
                ' and that text is discarded when InitialFlowUnits fails UnitsExist; in that case
                ' this branch returns the not-applicable text rather than the undefined-value
                ' text.
                Dim s = FormattedNumber(InitialFlow, InitialFlow, InitialFlow, ComponentData.OutputData.Digits)
                If CommonStrings.UnitsExist(InitialFlowUnits) = True Then
                    ' The unit code here is not a fixed number but comes from
                    ' GetInitialFlowUnitFamily.
                    Return s & " " & GetCustomDisplayUnit(GetInitialFlowUnitFamily(), InitialFlowUnits)
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Junctions
                Dim rtn = ""
                ' Each end shows its label only when it is positive, so a pipe with upstream label
                ' 3 and downstream label 0 gives "3, None".
                If UpstreamJctLabel > 0 Then
                    rtn &= ToSTR(UpstreamJctLabel) & ", "
                Else
                    rtn &= "None, "
                End If
                If DownstreamJctLabel > 0 Then
                    rtn &= ToSTR(DownstreamJctLabel)
                Else
                    rtn &= "None"
                End If

                Return rtn

            Case ModelDataIDs.mdPIPE_Geometry
                Return GeometryText(Geometry)

            Case ModelDataIDs.mdPIPE_Geometry1Dimension1
                ' The six dimension cases share one rule: a value is shown only when Geometry
                ' equals the number in the ID, a matching geometry without valid units is
                ' undefined, and any other geometry is not applicable. For example, Geometry 2
                ' asked for Geometry1Dimension1 gives the not-applicable text. Geometry 3 has a
                ' case for the first dimension only.
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And Geometry = 1 Then
                    Return ToSTR(NonCylinderDimension1) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension1Units)
                ElseIf Geometry = 1 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Geometry1Dimension2
                If CommonStrings.UnitsExist(NonCylinderDimension2Units) And Geometry = 1 Then
                    Return ToSTR(NonCylinderDimension2) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension2Units)
                ElseIf Geometry = 1 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Geometry2Dimension1
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And Geometry = 2 Then
                    Return ToSTR(NonCylinderDimension1) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension1Units)
                ElseIf Geometry = 2 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Geometry2Dimension2
                If CommonStrings.UnitsExist(NonCylinderDimension2Units) And Geometry = 2 Then
                    Return ToSTR(NonCylinderDimension2) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension2Units)
                ElseIf Geometry = 2 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Geometry3Dimension1
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And Geometry = 3 Then
                    Return ToSTR(NonCylinderDimension1) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension1Units)
                ElseIf Geometry = 3 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Geometry4Dimension1
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And Geometry = 4 Then
                    Return ToSTR(NonCylinderDimension1) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension1Units)
                ElseIf Geometry = 4 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Geometry4Dimension2
                If CommonStrings.UnitsExist(NonCylinderDimension2Units) And Geometry = 4 Then
                    Return ToSTR(NonCylinderDimension2) & " " & Units_Mod.GetCustomDisplayUnit(10, NonCylinderDimension2Units)
                ElseIf Geometry = 4 Then
                    Return My.Resources.CommonStrings.UndefinedValue
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Material
                ' The material string itself is passed to UnitsExist here, so a material that
                ' fails the check is reported with the user-specified text instead of being shown.
                If CommonStrings.UnitsExist(Material) = False Then
                    Return My.Resources.CommonStrings.UserSpecified
                Else
                    Return Material
                End If

            Case ModelDataIDs.mdPIPE_Size
                ' Size and MaterialType are plain strings also tested with UnitsExist; one that
                ' fails the check gives the undefined-value text.
                If CommonStrings.UnitsExist(Size) = True Then
                    Return Size
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_MaterialType
                If CommonStrings.UnitsExist(MaterialType) = True Then
                    Return MaterialType
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_OptimizeFlag
                ' Only 5, 3, 2 and 1 have their own labels; every other value of mvarOptimizeFlag,
                ' such as 0 or 4, is reported as "Not Sized".
                If mvarOptimizeFlag = 5 Then
                    Return "Sized"
                ElseIf mvarOptimizeFlag = 3 Then
                    Return "Cost in Sizing"
                ElseIf mvarOptimizeFlag = 2 Then
                    Return "Cost Report Only"
                ElseIf mvarOptimizeFlag = 1 Then
                    Return "Dependent Design Case"
                Else
                    Return "Not Sized"
                End If

            Case ModelDataIDs.mdPIPE_SizeRange
                ' A size range name is returned only when IsPipeDiscreteOrDependent is true;
                ' otherwise the range does not apply.
                If IsPipeDiscreteOrDependent Then
                    Return PipeSizeRangeName
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Constraints
                ' The constraint names are read from index 1 up to mvarNumConstraints, so with two
                ' constraints the result is the first name, ", ", then the second name.
                If mvarNumConstraints = 0 Then Return "None"

                Dim constraintText As String = ""
                For i As Integer = 1 To mvarNumConstraints
                    If i > 1 Then constraintText &= ", "
                    constraintText &= mvarConstraintName(i)
                Next
                Return constraintText

            Case ModelDataIDs.mdPIPE_ShowOnWorkspace
                ' Only 0 and 5 are mapped; any other ShowOnWorkspace value returns Nothing.
                Select Case ShowOnWorkspace
                    Case 0
                        Return "Not Shown"
                    Case 5
                        Return "Shown"
                End Select

            Case ModelDataIDs.mdPIPE_ShowInOutput
                ' ShowInOutput uses -1 for shown and 0 for hidden; any other value returns
                ' Nothing.
                Select Case ShowInOutput
                    Case -1
                        Return "Shown"
                    Case 0
                        Return "Not Shown"
                End Select

            Case ModelDataIDs.mdPIPE_ShowOnVR
                Dim vrText As String = ""
                ' GetBit is queried with 5, 1, 2 and 4 in that order, giving the fixed output
                ' order Pipe, Number, Name, Data. Items are joined by a comma with no space; for
                ' example, if only the checks for 5 and 2 pass, the text "Pipe,Name," has its
                ' trailing comma trimmed to "Pipe,Name".
                If CommonNumbers.GetBit(5, ShowOnVR) = 1 Then vrText &= "Pipe,"
                If CommonNumbers.GetBit(1, ShowOnVR) = 1 Then vrText &= "Number,"
                If CommonNumbers.GetBit(2, ShowOnVR) = 1 Then vrText &= "Name,"
                If CommonNumbers.GetBit(4, ShowOnVR) = 1 Then vrText &= "Data"
                ' When no check passes, the empty text becomes "None"; a trailing comma exists
                ' only when "Data" was not the last item added.
                If String.IsNullOrEmpty(vrText) Then
                    vrText = "None"
                ElseIf vrText.Substring(vrText.Length - 1) = "," Then
                    vrText = vrText.Substring(0, vrText.Length - 1)
                End If
                Return vrText

            Case ModelDataIDs.mdPIPE_ZeroCostIfOptIsInitial
                ' Any nonzero value counts as Yes, not only 1 or -1.
                If ZeroCostIfOptIsInitial <> 0 Then Return My.Resources.CommonStrings.Yes Else Return My.Resources.CommonStrings.No

            Case ModelDataIDs.mdPIPE_PartialFullPct
                ' A zero or negative percentage means the setting is not in use, and the text "Not
                ' used" is returned instead of a number.
                If PartialFullPct > 0 Then
                    Return ToSTR(PartialFullPct)
                Else
                    Return "Not used"
                End If

            Case ModelDataIDs.mdPIPE_WallThickness
                If CommonStrings.UnitsExist(WallThicknessUnits) = True Then
                    Return ToSTR(WallThickness) & " " & Units_Mod.GetCustomDisplayUnit(10, WallThicknessUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_ModulusElasticity
                If CommonStrings.UnitsExist(ModulusElasticityUnits) = True Then
                    Return ToSTR(ModulusElasticity) & " " & Units_Mod.GetCustomDisplayUnit(12, ModulusElasticityUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_PoissonRatio
                ' Poisson's ratio and the restraint value are shown only when positive; zero or a
                ' negative number gives the undefined-value text.
                If PoissonRatio > 0 Then
                    Return ToSTR(PoissonRatio)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_RestraintType
                Return Pipe_Mod.GetRestraintText(RestraintType, False)

            Case ModelDataIDs.mdPIPE_RestraintValue
                If RestraintValue > 0 Then
                    Return ToSTR(RestraintValue)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_Wavespeed
                ' Unlike most measured values, a wavespeed without valid units is reported as not
                ' applicable rather than undefined.
                If CommonStrings.UnitsExist(WavespeedUnits) = True Then
                    Return ToSTR(Wavespeed) & " " & Units_Mod.GetCustomDisplayUnit(3, WavespeedUnits)
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_WavespeedSource
                ' Only 0 means user specified; any other source value is shown as "Calculated".
                If WavespeedSource = 0 Then
                    Return My.Resources.CommonStrings.UserSpecified
                Else
                    Return "Calculated"
                End If

            Case ModelDataIDs.mdPIPE_Impedance
                ' The impedance is shown only when B is positive, using ImpedanceUserValue and
                ' ImpedanceUserUnits rather than a units field checked by UnitsExist.
                If B > 0 Then
                    Return ToSTR(ImpedanceUserValue()) & " " & ImpedanceUserUnits()
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_ReferencePressure
                If CommonStrings.UnitsExist(ReferencePressureUnits) = True Then
                    ' This branch formats the pressure with ToString instead of ToSTR, takes its
                    ' unit code from GetReferencePressureUnitFamily, and names the location
                    ' "Upstream" only when ReferencePressureLocation is 1; every other value reads
                    ' "Downstream". Missing units give "None".
                    Return ReferencePressure.ToString() & " " & Units_Mod.GetCustomDisplayUnit(GetReferencePressureUnitFamily(), ReferencePressureUnits) & " " & If(ReferencePressureLocation <> 1, "Downstream", "Upstream")
                Else
                    Return "None"
                End If

            Case ModelDataIDs.mdPIPE_HeatTransferType
                ' The empty Case Else means a model not listed here drops out of both Select
                ' blocks and the function returns Nothing.
                Select Case HeatTransferModel
                    Case HT.Adiabatic
                        Return My.Resources.CommonStrings.AdiabaticAtInternalSurface
                    Case HT.Isothermal
                        Return My.Resources.CommonStrings.Isothermal
                    Case HT.Convection
                        Return My.Resources.CommonStrings.ConvectiveHeatTransfer
                    Case HT.HeatFlux
                        Return My.Resources.CommonStrings.HeatFlux
                    Case HT.FixedHeatRate
                        Return My.Resources.CommonStrings.HeatRate
                    Case HT.Convection_HeatFlux
                        Return My.Resources.CommonStrings.ConvectionHeatFlux
                    Case HT.Convection_HeatTrace
                        Return My.Resources.CommonStrings.ConvectionHeatWithTracing
                    Case HT.BuriedPipe
                        Return My.Resources.CommonStrings.BuriedPipe
                    Case Else
                End Select
            Case ModelDataIDs.mdPIPE_AmbientTemperature
                ' When the ambient temperature units are missing, the result depends on
                ' SystemData.VariableProperties: above 1 the value is undefined, otherwise not
                ' applicable.
                If CommonStrings.UnitsExist(AmbientTemperatureUnits) = True Then
                    Return ToSTR(AmbientTemperature) & " " & Units_Mod.GetCustomDisplayUnit(7, AmbientTemperatureUnits)
                Else
                    If ComponentData.SystemData.VariableProperties > 1 Then
                        Return My.Resources.CommonStrings.UndefinedValue
                    Else
                        Return My.Resources.CommonStrings.NA
                    End If
                End If

            Case ModelDataIDs.mdPIPE_AmbientFluidVelocity
                If CommonStrings.UnitsExist(AmbientFluidVelocityUnits) = True Then
                    Return ToSTR(AmbientFluidVelocity) & " " & Units_Mod.GetCustomDisplayUnit(3, AmbientFluidVelocityUnits)
                Else
                    Return My.Resources.CommonStrings.UndefinedValue
                End If

            Case ModelDataIDs.mdPIPE_AmbientFluidName
                Return AmbientFluidName

            Case ModelDataIDs.mdPIPE_OverallHeatTransferCoeff
                ' With the convection and heat flux model, the value comes from
                ' HeatFluxWithConvection and its own units, not from U. For other models with
                ' valid U_Units, the heat flux model uses unit code 14, the fixed heat rate model
                ' uses code 25, and any other model gives the undefined-value text; without valid
                ' U_Units the result is not applicable.
                If HeatTransferModel = HT.Convection_HeatFlux Then
                    If CommonStrings.UnitsExist(HeatFluxWithConvectionUnits) = True Then
                        ' HeatFluxWithConvection is joined by implicit conversion, so its number
                        ' format can differ from values passed through ToSTR.
                        Return HeatFluxWithConvection & " " & Units_Mod.GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                Else
                    If CommonStrings.UnitsExist(U_Units) = True Then
                        If HeatTransferModel = HT.HeatFlux Then
                            Return ToSTR(U) & " " & Units_Mod.GetCustomDisplayUnit(14, U_Units)
                        ElseIf HeatTransferModel = HT.FixedHeatRate Then
                            Return ToSTR(U) & " " & GetCustomDisplayUnit(25, U_Units)
                        Else
                            Return My.Resources.CommonStrings.UndefinedValue
                        End If
                    Else
                        Return My.Resources.CommonStrings.NA
                    End If
                End If

            Case ModelDataIDs.mdPIPE_HeatTransferResistance
                ' This branch produces one of three layouts: a full report of six resistance
                ' layers for the four convective models, a short report when heat transfer is
                ' modelled under another model, and a plain insulation summary when heat transfer
                ' is not modelled at all.
                If Output_Mod.IsHeatTransferModeled() Then
                    Dim htText As String = ""

                    ' The header lists the resistance geometry and the convection, conductivity
                    ' and thickness unit labels; each layer then gets its own line ending in
                    ' vbCrLf, except the external layer, which is last.
                    If HeatTransferModel = HT.Convection Or HeatTransferModel = HT.Convection_HeatFlux Or HeatTransferModel = HT.Convection_HeatTrace Or HeatTransferModel = HT.BuriedPipe Then
                        htText &= "Resistance Geometry = " & Pipe_Mod.GetResistanceText(ResistanceGeometry) & ", "
                        htText &= "Convection Units = " & Units_Mod.GetCustomDisplayUnit(14, U_Units) & ", "
                        htText &= "Conductivity Units = " & Units_Mod.GetCustomDisplayUnit(15, ConductivityUnits) & ", "
                        htText &= "Thickness Units = " & Units_Mod.GetCustomDisplayUnit(10, ThicknessUnits) & vbCrLf

                        With mvarHTResistance(1)
                            htText &= "Internal: Applied = " & Common_Mod.GetAppliedYesNo(.Applied)
                            If .Applied <> 0 Then
                                htText &= ", Area Ratio = " & ToSTR(.HTAreaRatio) & ", "
                                ' When ConductivitySourceType is 1, ConvectionCoeff is read as a
                                ' selector: 0 gives the Dittus-Boelter text and 1 the Gnielinski
                                ' text. Any other value adds nothing, not even the line break;
                                ' with any other source type, the coefficient is printed as a
                                ' number.
                                If .ConductivitySourceType = 1 Then
                                    Select Case .ConvectionCoeff
                                        Case 0
                                            htText &= "Convection Coeff. = " & Fluid_Mod.GetInternalConvectionModelText(pipeIntConvectionEnum.pipeIntConvectionDittusBoelter) & vbCrLf
                                        Case 1
                                            htText &= "Convection Coeff. = " & Fluid_Mod.GetInternalConvectionModelText(pipeIntConvectionEnum.pipeIntConvectionGnielinski) & vbCrLf
                                    End Select
                                Else
                                    htText &= "Convection Coeff. = " & ToSTR(.ConvectionCoeff) & vbCrLf
                                End If
                            Else
                                htText &= vbCrLf
                            End If
                        End With

                        With mvarHTResistance(2)
                            htText &= "Wall: Applied = " & Common_Mod.GetAppliedYesNo(.Applied)
                            If .Applied <> 0 Then
                                htText &= ", Area Ratio = " & ToSTR(.HTAreaRatio) & ", Conductivity = "
                                ' A source type of 0 prints the numeric conductivity; any other
                                ' type prints the trimmed ConductivitySourceName in its place.
                                If .ConductivitySourceType = 0 Then
                                    htText &= ToSTR(.Conductivity) & vbCrLf
                                Else
                                    htText &= .ConductivitySourceName.Trim() & vbCrLf
                                End If
                            Else
                                htText &= vbCrLf
                            End If
                        End With

                        ' Array entries 3 to 5 are the insulation layers and are labelled 1 to 3
                        ' by k - 2; an InternalResistanceFlag of -1 marks a layer as internal, and
                        ' any other value as external.
                        For k As Integer = 3 To 5
                            With mvarHTResistance(k)
                                htText &= "Insulation " & CStr(k - 2) & ": Applied = " & Common_Mod.GetAppliedYesNo(.Applied)
                                If .Applied <> 0 Then
                                    If mvarHTResistance(k).InternalResistanceFlag = -1 Then
                                        htText &= ", Internal"
                                    Else
                                        htText &= ", External"
                                    End If
                                    htText &= ", Area Ratio = " & ToSTR(.HTAreaRatio)
                                    htText &= ", Thickness = " & ToSTR(.Thickness)
                                    If .ConductivitySourceType = 0 Then
                                        htText &= ", Conductivity = " & ToSTR(.Conductivity) & vbCrLf
                                    Else
                                        htText &= ", Conductivity = " & .ConductivitySourceName.Trim() & vbCrLf
                                    End If
                                Else
                                    htText &= vbCrLf
                                End If
                            End With
                        Next

                        With mvarHTResistance(6)
                            htText &= "External: Applied = " & Common_Mod.GetAppliedYesNo(.Applied)
                            If .Applied <> 0 Then
                                htText &= ", Area Ratio = " & ToSTR(.HTAreaRatio)
                                ' For a buried pipe the external convection coefficient is left
                                ' out and only Applied and the area ratio are shown. Otherwise a
                                ' source type of 0 prints the number, and any other type rounds
                                ' the coefficient with NearInteger to choose a convection model
                                ' text.
                                If Not (HeatTransferModel = HT.BuriedPipe) Then
                                    If HTResistance(6).ConductivitySourceType = 0 Then
                                        htText &= ", Convection Coeff. = " & ToSTR(.ConvectionCoeff)
                                    Else
                                        htText &= ", Convection Coeff. = " & Fluid_Mod.GetExternalConvectionModelText(CommonNumbers.NearInteger(.ConvectionCoeff, True))
                                    End If
                                End If
                            End If
                        End With

                        Return htText
                    End If

                    ' Under non-convective models only the first insulation layer, array entry 3,
                    ' is described in full, and the internal, wall, other insulation and external
                    ' layers are printed as N/A.
                    htText &= "Thickness Units = " & Units_Mod.GetCustomDisplayUnit(10, ThicknessUnits) & vbCrLf
                    htText &= "Internal: N/A" & vbCrLf
                    htText &= "Wall: N/A" & vbCrLf

                    With mvarHTResistance(3)
                        htText &= "Insulation 1: Applied = " & Common_Mod.GetAppliedYesNo(.Applied)
                        If .Applied <> 0 Then
                            If mvarHTResistance(3).InternalResistanceFlag = -1 Then
                                htText &= ", Internal"
                            Else
                                htText &= ", External"
                            End If
                            htText &= ", Area Ratio = " & ToSTR(.HTAreaRatio)
                            htText &= ", Thickness = " & ToSTR(.Thickness)
                            If .ConductivitySourceType = 0 Then
                                htText &= ", Conductivity = " & ToSTR(.Conductivity) & vbCrLf
                            Else
                                htText &= ", Conductivity = " & .ConductivitySourceName.Trim() & vbCrLf
                            End If
                        Else
                            htText &= vbCrLf
                        End If
                    End With

                    htText &= "Insulation 2: N/A" & vbCrLf
                    htText &= "Insulation 3: N/A" & vbCrLf
                    htText &= "External: N/A"
                    Return htText
                Else
                    ' Without heat transfer, only the thickness units and insulation layer 1 are
                    ' given, with no area ratio. Conductivity shows the user-specified text rather
                    ' than a number when the source type is 0, and no line break follows the last
                    ' line.
                    Dim insulationText As String = "Thickness Units = " & Units_Mod.GetCustomDisplayUnit(10, ThicknessUnits) & vbCrLf

                    With mvarHTResistance(3)
                        insulationText &= "Insulation 1: Applied = " & Common_Mod.GetAppliedYesNo(.Applied)
                        If .Applied <> 0 Then
                            If mvarHTResistance(3).InternalResistanceFlag = -1 Then
                                insulationText &= ", Internal"
                            Else
                                insulationText &= ", External"
                            End If
                            insulationText &= ", Thickness = " & ToSTR(.Thickness) & ", Conductivity = "
                            If .ConductivitySourceType = 0 Then
                                insulationText &= My.Resources.CommonStrings.UserSpecified
                            Else
                                insulationText &= .ConductivitySourceName.Trim()
                            End If
                        End If
                    End With

                    Return insulationText
                End If

            Case ModelDataIDs.mdPIPE_BuriedPipe
                Dim buriedText As String = ""
                ' Conductivity and soil depth are read from resistance entry 6, its Conductivity
                ' and Thickness. Each part shows a value when its units are valid, "Undefined"
                ' when units are missing but the layer is applied, and "N/A" otherwise; for
                ' example, no units and Applied 1 for both give "Conductivity = Undefined, Soil
                ' Depth = Undefined".
                If CommonStrings.UnitsExist(ConductivityUnits) Then
                    buriedText &= "Conductivity = " & ToSTR(HTResistance(6).Conductivity) & " " & Units_Mod.GetCustomDisplayUnit(15, ConductivityUnits) & ", "
                ElseIf mvarHTResistance(6).Applied <> 0 Then
                    buriedText &= "Conductivity = Undefined, "
                Else
                    buriedText &= "Conductivity = N/A, "
                End If
                If CommonStrings.UnitsExist(PipeSoilDepthUnits) Then
                    buriedText &= "Soil Depth = " & ToSTR(HTResistance(6).Thickness) & " " & Units_Mod.GetCustomDisplayUnit(0, PipeSoilDepthUnits)
                ElseIf mvarHTResistance(6).Applied <> 0 Then
                    buriedText &= "Soil Depth = Undefined"
                Else
                    buriedText &= "Soil Depth = N/A"
                End If
                Return buriedText

            Case ModelDataIDs.mdPIPE_HeatFluxWithTracing
                ' The tracing flux is meaningful only under the convection with heat tracing
                ' model; every other model gives the not-applicable text.
                If HeatTransferModel = HT.Convection_HeatTrace Then
                    If CommonStrings.UnitsExist(HeatFluxWithConvectionUnits) = True Then
                        Return HeatFluxWithConvection & " " & Units_Mod.GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_RockSoilRigidity
                ' Rock and soil rigidity applies to only three restraint types, buried pipe, Z
                ' braces with anchors, and anchors only; for all others it is not applicable.
                If (RestraintType = RestraintTypes.BuriedPipe) Or (RestraintType = RestraintTypes.ZBracesAndAnchors) Or (RestraintType = RestraintTypes.AnchorsOnly) Then
                    If CommonStrings.UnitsExist(RockSoilRigidityUnits) = True Then
                        Return ToSTR(RockSoilRigidity) & " " & Units_Mod.GetCustomDisplayUnit(12, RockSoilRigidityUnits)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_TracingSpecified
                If HeatTransferModel = HT.Convection_HeatTrace Then
                    ' Under heat tracing, any trace type other than Flux is reported as power with
                    ' a number of turns.
                    If TraceType = TraceTypeEnum.Flux Then
                        Return My.Resources.CommonStrings.Flux
                    Else
                        Return My.Resources.CommonStrings.PowerAndNumberTurns
                    End If
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_PowerPerLen
                If HeatTransferModel = HT.Convection_HeatTrace Then
                    If CommonStrings.UnitsExist(PowerPerLenUnits) = True Then
                        ' The power per length and the turns per length are joined by implicit
                        ' conversion; the turns text is built as the number, " turns/" and the
                        ' display unit for code 0.
                        Return PowerPerLen & " " & Units_Mod.GetCustomDisplayUnit(43, PowerPerLenUnits)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_NumTurnsPerLen
                If HeatTransferModel = HT.Convection_HeatTrace Then
                    If CommonStrings.UnitsExist(NumTurnsPerLenUnits) = True Then
                        Return NumTurnsPerLen & " turns/" & Units_Mod.GetCustomDisplayUnit(0, NumTurnsPerLenUnits)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            Case ModelDataIDs.mdPIPE_Temperature
                ' When the temperature override is off, the stored override value is ignored and
                ' the not-used text is returned.
                If UseTemperatureOverride = False Then
                    Return My.Resources.CommonStrings.NotUsed
                Else
                    If CommonStrings.UnitsExist(TemperatureOverrideUnits) = True Then
                        Return TemperatureOverride & " " & Units_Mod.GetCustomDisplayUnit(7, TemperatureOverrideUnits)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                End If

            Case ModelDataIDs.mdPIPE_NumDesignAlerts
                Return ToSTR(NumDesignAlerts)

            Case ModelDataIDs.mdPIPE_BuriedPipePercentWavespeedIncreased
                If (RestraintType = RestraintTypes.BuriedPipeSpecifyPercent) Then
                    ' Unlike the other checks on values, zero is accepted here as a valid
                    ' percentage; only a negative value counts as undefined, and restraint types
                    ' other than BuriedPipeSpecifyPercent give the not-applicable text.
                    If BuriedPipePercentWavespeedIncreased >= 0 Then
                        Return ToSTR(BuriedPipePercentWavespeedIncreased)
                    Else
                        Return My.Resources.CommonStrings.UndefinedValue
                    End If
                Else
                    Return My.Resources.CommonStrings.NA
                End If

            ' An ID not listed above falls through this empty Case Else, so the function returns
            ' Nothing.
            Case Else
        End Select
    End Function

End Class
