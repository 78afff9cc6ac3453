#Region "Imports"
Imports CodeBase.CommonNumbers
Imports CodeBase.CommonStrings
Imports CodeBase.CommonConstants
Imports CodeBase.Load_Filter

Imports CodeBase.Thermo_Global 'For PropsOut
Imports CodeBase.Units_Mod

Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports CodeBase.Load_Filter.FilterType
Imports CodeBase.GlobalDeclarations.HT
Imports CodeBase.CommonControls
Imports CodeBase.GlobalDeclarations.DrawMode
Imports System.Drawing
Imports CodeBase.GlobalDeclarations.eEnergyBalDP
Imports CodeBase.GlobalDeclarations.eEnergyBalDir
Imports CodeBase.GlobalDeclarations.diaChangeEnum
#End Region
Partial Friend Class Pipe_Cls

#Region "Flexigrid Routines"
    ''' <summary>
    ''' Each row is appended by AddCheckBoxGridRow with a label, the display text, a third number
    ''' and a fourth numeric code. The third number is nonzero only on rows that also receive combo
    ''' text, and the last two arguments are always False and an empty string. Sections are opened
    ''' by AddCheckBoxGridHeaderSection. The function only reads pipe fields, apart from refreshing
    ''' the ge…ComboText fields it builds for the combo rows.
    ''' </summary>
    Friend Overloads Function FillEditGrid(ByRef GEGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As Boolean
        ' Rebuilds the pipe property grid in a fixed order: General Data, Pipe Model, Fittings &
        ' Losses, Heat Transfer or Insulation, Design Alerts, Optional and Notes. When EXE_Mode is
        ' set, a row that raises an error is skipped and the rest still fill. Otherwise the first
        ' error stops the fill with the grid half built.
        If EXE_Mode Then On Error Resume Next
        Dim diffBool, v2 As Boolean
        ' Rows guarded by UnitsExist show this text in place of a value when their units are
        ' missing.
        Dim noneText As String = "Unspecified"
        ' notesStatus is assigned in both branches of the Notes test near the end and is used only
        ' for the Notes row.
        Dim notesStatus As String

        ' Only .Rows and the .ColWidth settings go through the With block. Every add call still
        ' passes GEGrid explicitly, so the helpers and the With block act on the same grid.
        With GEGrid
            ' Clearing the rows first keeps a repeated fill from appending to the previous rows.
            ' Every later call appends, so call order is display order.
            .Rows = 0
            ' Every header in this function is added with the same arguments 0, 0, False, False,
            ' so only the title tells the sections apart.
            diffBool = AddCheckBoxGridHeaderSection(GEGrid, "General Data", 0, 0, False, False)

            ' The Name row has no unit check and no empty test, so a blank mvarName gives a row
            ' with blank text rather than the Unspecified placeholder.
            v2 = AddCheckBoxGridRow(GEGrid, "Name", mvarName, 0, 1, "", False, "")

            diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Pipe Model", 0, 0, False, False)

            ' EmptyString(Material) is tested three times in a row. A blank material keeps the
            ' Material row, showing the placeholder, but drops the Nominal Size and Type rows
            ' entirely instead of showing them as Unspecified.
            If Not EmptyString(Material) Then
                v2 = AddCheckBoxGridRow(GEGrid, "Material", Material, 0, 4, "", False, "")
            Else
                v2 = AddCheckBoxGridRow(GEGrid, "Material", noneText, 0, 4, "", False, "")
            End If
            If Not EmptyString(Material) Then
                ' Size and MaterialType are shown as stored, with no unit suffix and no empty test
                ' of their own. A named material with a blank size therefore still adds an empty
                ' Nominal Size row.
                v2 = AddCheckBoxGridRow(GEGrid, "Nominal Size", Size, 0, 5, "", False, "")
            End If
            If Not EmptyString(Material) Then
                v2 = AddCheckBoxGridRow(GEGrid, "Type", MaterialType, 0, 6, "", False, "") '20220215
            End If


            ' Length uses unit family 0, the same family as buried pipe depth. Diameters,
            ' roughness and insulation thickness use 10.
            If UnitsExist(LengthUnits) Then
                ' The length text is the ToSTR value of LengthTotal, one space, then the label
                ' GetCustomDisplayUnit returns for family 0 and LengthUnits.
                v2 = AddCheckBoxGridRow(GEGrid, "Length", ToSTR(LengthTotal) & " " & GetCustomDisplayUnit(0, LengthUnits), 0, 7, "", False, "")
            Else
                ' The fallback row keeps code 7, so the row's position and code do not depend on
                ' whether length units exist.
                v2 = AddCheckBoxGridRow(GEGrid, "Length", noneText, 0, 7, "", False, "")
            End If

            ' Dimension rows appear only when Material equals "(User Specified)" exactly or is
            ' blank. A named library material is described by Nominal Size and Type instead.
            If Material = "(User Specified)" Or EmptyString(Material) Then 'yikes kludge

                ' A Geometry value not listed here adds no dimension rows at all.
                Select Case Geometry
                    ' A circular duct shows mvarID under code 9. The coiled case below reads the
                    ' same mvarID as its hydraulic diameter, so one field serves both geometries.
                    Case GlobalDeclarations.PipeGeoTyp.pgeoCircularDuct
                        If UnitsExist(IDUnits) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Inner Diameter", ToSTR(mvarID) & " " & GetCustomDisplayUnit(10, IDUnits), 0, 9, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Inner Diameter", noneText, 0, 9, "", False, "")
                        End If
                    ' An annular pipe adds two rows, and both reuse code 9, the code of the
                    ' circular inner diameter. Outer Pipe ID and Inner Pipe OD therefore differ
                    ' only in label and order, not in code.
                    Case GlobalDeclarations.PipeGeoTyp.pcgeoAnnular
                        If UnitsExist(NonCylinderDimension1Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Outer Pipe ID", ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units), 0, 9, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Outer Pipe ID", noneText, 0, 9, "", False, "")
                        End If
                        If UnitsExist(NonCylinderDimension2Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Inner Pipe OD", ToSTR(NonCylinderDimension2) & " " & GetCustomDisplayUnit(10, NonCylinderDimension2Units), 0, 9, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Inner Pipe OD", noneText, 0, 9, "", False, "")
                        End If

                    ' Rectangular pipes show flow area and wetted perimeter from
                    ' NonCylinderDimension1 and 2, while pgeoDuct shows width and height from the
                    ' same two fields. What those fields hold therefore depends on Geometry.
                    Case GlobalDeclarations.PipeGeoTyp.pgeoRectangular
                        ' The rectangular rows get their own codes, 57 and 58, but both values
                        ' still use unit family 10 like the diameters.
                        If UnitsExist(NonCylinderDimension1Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Flow Area", ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units), 0, 57, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Flow Area", noneText, 0, 57, "", False, "")
                        End If
                        If UnitsExist(NonCylinderDimension2Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Wetted Perimeter", ToSTR(NonCylinderDimension2) & " " & GetCustomDisplayUnit(10, NonCylinderDimension2Units), 0, 58, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Wetted Perimeter", noneText, 0, 58, "", False, "")
                        End If
                    ' Coiled pipes add two rows that both carry code 9, matching the circular and
                    ' annular diameter rows.
                    Case GlobalDeclarations.PipeGeoTyp.pgeoCoiled
                        If UnitsExist(IDUnits) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Hydraulic Diameter", ToSTR(mvarID) & " " & GetCustomDisplayUnit(10, IDUnits), 0, 9, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Hydraulic Diameter", noneText, 0, 9, "", False, "")
                        End If
                        If UnitsExist(NonCylinderDimension1Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Coil Diameter", ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units), 0, 9, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Coil Diameter", noneText, 0, 9, "", False, "")
                        End If
                    ' Duct width and height use codes 66 and 67 and, like the other dimensions,
                    ' unit family 10.
                    Case GlobalDeclarations.PipeGeoTyp.pgeoDuct
                        If UnitsExist(NonCylinderDimension1Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Duct Width", ToSTR(NonCylinderDimension1) & " " & GetCustomDisplayUnit(10, NonCylinderDimension1Units), 0, 66, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Duct Width", noneText, 0, 66, "", False, "")
                        End If
                        If UnitsExist(NonCylinderDimension2Units) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Duct Height", ToSTR(NonCylinderDimension2) & " " & GetCustomDisplayUnit(10, NonCylinderDimension2Units), 0, 67, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Duct Height", noneText, 0, 67, "", False, "")
                        End If
                End Select
            End If 'usually user specified


            ' A nonzero scaling factor is shown with a percent sign, so 12.5 shows "12.5%".
            ' Negative values are listed the same way. Only exactly zero shows "None".
            If ScalingFactor(diaChangeEnum.diaInput) <> 0.0# Then
                ' ScalingFactor is read at index diaChangeEnum.diaInput, the same index the Design
                ' Factor row uses later. Both branches use code 104, so the scaling row is always
                ' present.
                v2 = AddCheckBoxGridRow(GEGrid, "Scaling (ID Reduction)", ToSTR(ScalingFactor(diaChangeEnum.diaInput)) & "%", 0, 104, "", False, "")
            Else
                v2 = AddCheckBoxGridRow(GEGrid, "Scaling (ID Reduction)", "None", 0, 104, "", False, "")
            End If


            ' Emptiness is tested on RoughnessDB while the text shown comes from mvarRoughnessDB.
            ' This row shares code 11 with the roughness row that follows, so two consecutive rows
            ' carry the same code.
            If EmptyString(RoughnessDB) Then
                v2 = AddCheckBoxGridRow(GEGrid, "Friction Data Set", noneText, 0, 11, "", False, "")
            Else
                v2 = AddCheckBoxGridRow(GEGrid, "Friction Data Set", mvarRoughnessDB, 0, 11, "", False, "")
            End If

            ' Each friction type gets its own label. Only absolute roughness and resistance depend
            ' on RoughnessUnits, and they fall back to "Unspecified" without them. Relative
            ' roughness is tagged "(Relative)" instead of a unit. Types not listed show
            ' GetRoughText's text.
            Select Case RoughnessType
                ' Absolute roughness uses unit family 10, the family the diameter and thickness
                ' rows also use.
                Case FrictionTypeEnum.frctAbsoluteRoughness_U1
                    If UnitsExist(RoughnessUnits) Then
                        v2 = AddCheckBoxGridRow(GEGrid, "Roughness", ToSTR(Roughness) & " " & GetCustomDisplayUnit(10, RoughnessUnits), 0, 11, "", False, "")
                    Else
                        v2 = AddCheckBoxGridRow(GEGrid, "Roughness", noneText, 0, 11, "", False, "")
                    End If
                ' Relative roughness has no units check at all. The value is always shown with the
                ' relative tag.
                Case FrictionTypeEnum.frcRelativeRoughness_U4
                    v2 = AddCheckBoxGridRow(GEGrid, "Roughness", ToSTR(Roughness) & " (Relative)", 0, 11, "", False, "")
                ' A dimensionless friction factor shows only GetRoughText's description, so the
                ' stored Roughness value does not appear. The Fanning case below is the one that
                ' shows the number.
                Case FrictionTypeEnum.frctFrictionFactor_dimless
                    v2 = AddCheckBoxGridRow(GEGrid, "Roughness", GetRoughText(RoughnessType), 0, 11, "", False, "")
                ' Hazen Williams C and the Fanning factor show the bare ToSTR number with no unit
                ' text and no units check.
                Case FrictionTypeEnum.frctHazenWilliams_C
                    v2 = AddCheckBoxGridRow(GEGrid, "C Hazen Williams", ToSTR(Roughness), 0, 11, "", False, "")
                Case FrictionTypeEnum.frctFanning_f
                    v2 = AddCheckBoxGridRow(GEGrid, "Friction Factor", ToSTR(Roughness), 0, 11, "", False, "")
                Case FrictionTypeEnum.frctFrictionless_U3
                    v2 = AddCheckBoxGridRow(GEGrid, "Roughness", "Frictionless", 0, 11, "", False, "")
                ' Moody's estimate, Churchill's equation and the Case Else all show GetRoughText
                ' under the Roughness label, so this branch and the Else produce the same kind of
                ' row.
                Case FrictionTypeEnum.frctMoodysEstimate, FrictionTypeEnum.frctChurchillsEquation
                    v2 = AddCheckBoxGridRow(GEGrid, "Roughness", GetRoughText(RoughnessType), 0, 11, "", False, "")
                ' Resistance is the only friction type whose unit label comes from family 18
                ' instead of 10, though it still reads RoughnessUnits.
                Case FrictionTypeEnum.frctResistance_OHM
                    If UnitsExist(RoughnessUnits) Then
                        v2 = AddCheckBoxGridRow(GEGrid, "Resistance", ToSTR(Roughness) & " " & GetCustomDisplayUnit(18, RoughnessUnits), 0, 11, "", False, "")
                    Else
                        v2 = AddCheckBoxGridRow(GEGrid, "Resistance", noneText, 0, 11, "", False, "")
                    End If
                Case Else
                    v2 = AddCheckBoxGridRow(GEGrid, "Roughness", GetRoughText(RoughnessType), 0, 11, "", False, "")
            End Select

            diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Fittings & Losses", 0, 0, False, False)

            ' Both branches refresh gePipeLossesComboText, but only the losses row passes it to
            ' the grid.
            If ShowEquivalentLengths Then
                ' EquivLength is declared inside the branch, so it exists only while the
                ' equivalent length row is built.
                Dim EquivLength As Single
                ' PipeTotalEquivLengthFeet is multiplied by the Convert_From_Feet factor for
                ' EquivLengthUnits. For example, a factor of 0.3048 on 120 gives 36.576. The
                ' result is a Single, so only about seven significant digits survive. The unit
                ' label is EquivLengthUnits as stored, not passed through GetCustomDisplayUnit.
                EquivLength = Convert_From_Feet(EquivLengthUnits) * PipeTotalEquivLengthFeet
                gePipeLossesComboText = GetGEPipeGridComboListText(0)
                ' The equivalent length row uses code 13 like the losses row below. It is added
                ' with third argument 0 and no combo text, so the two code 13 rows differ in
                ' whether they carry a combo.
                v2 = AddCheckBoxGridRow(GEGrid, "Equivalent Length", ToSTR(EquivLength) & " " & EquivLengthUnits, 0, 13, "", False, "")
            Else
                ' A negative mvarLosses leaves the losses row out entirely, while zero still shows
                ' it.
                If mvarLosses >= 0.0# Then
                    gePipeLossesComboText = GetGEPipeGridComboListText(0)
                    ' The losses row is the only row in this section with a combo, passing third
                    ' argument 5 and the refreshed gePipeLossesComboText.
                    v2 = AddCheckBoxGridRow(GEGrid, "Fittings & Losses", ToSTR(mvarLosses), 5, 13, gePipeLossesComboText, False, "")
                End If
            End If

            ' IsHeatTransferModeled chooses between a full Heat Transfer section and an
            ' Insulation-only section. Exactly one of the two is added.
            If IsHeatTransferModeled() Then

                diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Heat Transfer", 0, 0, False, False)
                ' A modeled type not listed in this Select adds only the section header and the
                ' temperature override row.
                Select Case HeatTransferModel
                    Case HT.Isothermal
                        v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Isothermal", 0, 25, "", False, "")
                        ' Family 7 is the unit family for temperature here. The soil surface,
                        ' convective ambient and override temperature rows later use 7 too.
                        If UnitsExist(AmbientTemperatureUnits) Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Ambient Temperature", ToSTR(AmbientTemperature) & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits), 0, 26, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Ambient Temperature", noneText, 0, 26, "", False, "")
                        End If

                        ' Insulation rows come only from HTResistance(3). InternalResistanceFlag 0
                        ' shows External and -1 shows Internal, and both also need Applied to be
                        ' true. Any other flag value, or Applied false, shows "None". This block
                        ' appears once in each simple model below and again in the no-model
                        ' branch, so a change to how insulation is shown must be made in all five
                        ' copies.
                        If HTResistance(3).InternalResistanceFlag = 0 And HTResistance(3).Applied Then
                            ' When insulation applies, its rows keep a fixed order: code 106 for
                            ' the type, 107 for the data source, then 108 for the thickness, which
                            ' only sources 0 and 2 add.
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "External", 0, 106, "", False, "")
                            ' ConductivitySourceType 0 is user data and 2 is the insulation
                            ' library, and both add a thickness row. Every other value is labelled
                            ' as the material library and gets no thickness row. Thickness is
                            ' formatted with CStr, not ToSTR like most numeric rows.
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                ' The thickness row has no UnitsExist check, unlike most valued
                                ' rows, so it always appends the family 10 label for
                                ' ThicknessUnits after the CStr value.
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                ' The source name is wrapped in parentheses after the library
                                ' kind, so a ConductivitySourceName of Foam gives Insulation
                                ' Library (Foam).
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        ElseIf HTResistance(3).InternalResistanceFlag = -1 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "Internal", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        Else
                            ' Applied false hides the insulation details even when a source and
                            ' thickness are stored in HTResistance(3).
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "None", 0, 106, "", False, "")
                        End If
                    ' Unlike Isothermal, the adiabatic model shows no ambient temperature row.
                    Case HT.Adiabatic
                        ' The adiabatic row's text names the internal surface, but the same
                        ' HTResistance(3) insulation rows still follow it.
                        v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Adiabatic at Internal Surface", 0, 25, "", False, "")
                        If HTResistance(3).InternalResistanceFlag = 0 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "External", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        ElseIf HTResistance(3).InternalResistanceFlag = -1 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "Internal", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "None", 0, 106, "", False, "")
                        End If

                    ' Constant heat flux and constant heat rate both display U. Only the unit
                    ' family passed to GetCustomDisplayUnit differs, 14 here and 25 in the next
                    ' case.
                    Case HT.HeatFlux
                        ' The heat flux value row uses code 21, and the constant heat rate case
                        ' reuses code 21 for its value row.
                        v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Constant Heat Flux", 0, 25, "", False, "")
                        If UnitsExist(U_Units) Then
                            ' The value comes from U. Constant Heat Rate also shows U, so
                            ' switching between these two models keeps the stored number but
                            ' changes its label and unit family.
                            v2 = AddCheckBoxGridRow(GEGrid, "Heat Flux", ToSTR(U) & " " & GetCustomDisplayUnit(14, U_Units), 0, 21, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Heat Flux", noneText, 0, 21, "", False, "")
                        End If
                        If HTResistance(3).InternalResistanceFlag = 0 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "External", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        ElseIf HTResistance(3).InternalResistanceFlag = -1 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "Internal", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "None", 0, 106, "", False, "")
                        End If

                    Case HT.FixedHeatRate 'Constant Heat rate
                        v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Constant Heat Rate", 0, 25, "", False, "")
                        If UnitsExist(U_Units) Then
                            ' Family 25 gives the heat rate label. U_Units is the same units field
                            ' the heat flux model checks.
                            v2 = AddCheckBoxGridRow(GEGrid, "Heat Rate", ToSTR(U) & " " & GetCustomDisplayUnit(25, U_Units), 0, 21, "", False, "")
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Heat Rate", noneText, 0, 21, "", False, "")
                        End If

                        If HTResistance(3).InternalResistanceFlag = 0 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "External", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        ElseIf HTResistance(3).InternalResistanceFlag = -1 And HTResistance(3).Applied Then
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "Internal", 0, 106, "", False, "")
                            If HTResistance(3).ConductivitySourceType = 0 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                                v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                            End If
                        Else
                            v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "None", 0, 106, "", False, "")
                        End If

                    ' The four convective models share one branch, and the inner Select only picks
                    ' the label. BuriedPipe relabels the ambient temperature as the soil surface
                    ' temperature but reads the same AmbientTemperature value.
                    Case HT.Convection, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                        ' The inner cases are exactly the four values the outer Case accepts, so
                        ' exactly one model row is added here.
                        Select Case HeatTransferModel
                            Case HT.Convection
                                v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Convective Heat Transfer", 0, 25, "", False, "")
                            Case HT.Convection_HeatFlux
                                v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Conv. Heat Transfer and Heat Flux", 0, 25, "", False, "")
                            Case HT.Convection_HeatTrace
                                v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Conv. Heat Transfer and Heat Trace", 0, 25, "", False, "")
                            Case HT.BuriedPipe
                                v2 = AddCheckBoxGridRow(GEGrid, "Heat Transfer Model", "Buried Pipe", 0, 25, "", False, "")
                        End Select
                        ' The two temperature rows differ only in label and in the units field
                        ' checked. The buried branch checks AmbientTemperatureUnits, the other
                        ' checks mvarAmbientTemperatureUnits, and both show AmbientTemperature
                        ' with code 26.
                        If HeatTransferModel = HT.BuriedPipe Then
                            If UnitsExist(AmbientTemperatureUnits) Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Soil Surface Temperature", ToSTR(AmbientTemperature) & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits), 0, 26, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Soil Surface Temperature", noneText, 0, 26, "", False, "")
                            End If
                        Else
                            If UnitsExist(mvarAmbientTemperatureUnits) Then
                                v2 = AddCheckBoxGridRow(GEGrid, "Ambient Temperature", ToSTR(AmbientTemperature) & " " & GetCustomDisplayUnit(7, AmbientTemperatureUnits), 0, 26, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Ambient Temperature", noneText, 0, 26, "", False, "")
                            End If
                        End If

                        ' These resistance layer rows carry a replace action in a combo built from
                        ' GetGEPipeGridComboListText(1). They are added for all four convective
                        ' models. The last layer is Soil for a buried pipe and External otherwise.
                        gePipeHTFluidInternalComboText = GetGEPipeGridComboListText(1)
                        ' Each layer row gets its own combo field, even though every field
                        ' receives GetGEPipeGridComboListText(1). The third arguments 8, 9, 11, 12
                        ' and 13 differ per layer, while all these rows use code 70.
                        v2 = AddCheckBoxGridRow(GEGrid, "     Fluid Internal", "Replace Existing Fluid Internal Data", 8, 70, gePipeHTFluidInternalComboText, False, "")
                        gePipeHTPipeWallComboText = GetGEPipeGridComboListText(1)
                        v2 = AddCheckBoxGridRow(GEGrid, "     Pipe Wall", "Replace Existing Pipe Wall Data", 9, 70, gePipeHTPipeWallComboText, False, "")
                        gePipeHTInsulation1ComboText = GetGEPipeGridComboListText(1)
                        v2 = AddCheckBoxGridRow(GEGrid, "     Insulation #1", "Replace Existing Insulation #1 Data", 11, 70, gePipeHTInsulation1ComboText, False, "")
                        gePipeHTInsulation2ComboText = GetGEPipeGridComboListText(1)
                        v2 = AddCheckBoxGridRow(GEGrid, "     Insulation #2", "Replace Existing Insulation #2 Data", 12, 70, gePipeHTInsulation2ComboText, False, "")
                        gePipeHTInsulation3ComboText = GetGEPipeGridComboListText(1)
                        v2 = AddCheckBoxGridRow(GEGrid, "     Insulation #3", "Replace Existing Insulation #3 Data", 13, 70, gePipeHTInsulation3ComboText, False, "")
                        ' gePipeHTExternalComboText is filled before the branch and is the combo
                        ' passed to a buried pipe's Soil row. The non-buried branch fills it again
                        ' before the External row, so Soil and External share this one field.
                        gePipeHTExternalComboText = GetGEPipeGridComboListText(1)
                        If HeatTransferModel = HT.BuriedPipe Then
                            ' Soil uses third argument 15 while External uses 10. Together with
                            ' the label, this is what separates the two last-layer rows.
                            v2 = AddCheckBoxGridRow(GEGrid, "     Soil", "Replace Existing Soil Data", 15, 70, gePipeHTExternalComboText, False, "")
                            If UnitsExist(PipeSoilDepthUnits) Then
                                ' A buried pipe's depth is read from HTResistance(6).Thickness and
                                ' labelled with PipeSoilDepthUnits rather than ThicknessUnits.
                                v2 = AddCheckBoxGridRow(GEGrid, "Buried Pipe Depth", ToSTR(HTResistance(6).Thickness) & " " & GetCustomDisplayUnit(0, PipeSoilDepthUnits), 0, 143, "", False, "")
                            Else
                                ' The fallback depth row keeps code 143, so a buried pipe always
                                ' has a depth row, and no ambient fluid rows are added in this
                                ' branch.
                                v2 = AddCheckBoxGridRow(GEGrid, "Buried Pipe Depth", noneText, 0, 143, "", False, "")
                            End If
                        Else
                            gePipeHTExternalComboText = GetGEPipeGridComboListText(1)
                            v2 = AddCheckBoxGridRow(GEGrid, "     External", "Replace Existing External Data", 10, 70, gePipeHTExternalComboText, False, "")

                            ' For the non-buried convective models, the ambient fluid rows appear
                            ' only when HTResistance(6).ConductivitySourceType is nonzero. When
                            ' NearInteger of ConvectionCoeff is 0, a velocity row is added as
                            ' well. Any other value shows only the fluid name.
                            If HTResistance(6).ConductivitySourceType <> 0 Then
                                Select Case NearInteger(HTResistance(6).ConvectionCoeff, True)
                                    Case 0
                                        ' The fluid name row uses code 142 and is shown as stored,
                                        ' with no empty test. The velocity row that follows uses
                                        ' code 141.
                                        v2 = AddCheckBoxGridRow(GEGrid, "Ambient Fluid", AmbientFluidName, 0, 142, "", False, "")
                                        If UnitsExist(AmbientFluidVelocityUnits) Then
                                            ' Velocity is labelled through unit family 3.
                                            v2 = AddCheckBoxGridRow(GEGrid, "Ambient Fluid Velocity", ToSTR(AmbientFluidVelocity) & " " & GetCustomDisplayUnit(3, AmbientFluidVelocityUnits), 0, 141, "", False, "")
                                        Else
                                            v2 = AddCheckBoxGridRow(GEGrid, "Ambient Fluid Velocity", noneText, 0, 141, "", False, "")
                                        End If
                                    Case Else
                                        v2 = AddCheckBoxGridRow(GEGrid, "Ambient Fluid", AmbientFluidName, 0, 142, "", False, "")
                                End Select
                            End If
                        End If

                        ' Convection with heat flux and flux-type heat trace both display
                        ' HeatFluxWithConvection, so the two rows reflect one stored value.
                        If HeatTransferModel = HT.Convection_HeatFlux Then
                            If UnitsExist(HeatFluxWithConvectionUnits) Then
                                ' This row shows HeatFluxWithConvection with code 27 and family
                                ' 14, the same family as the Constant Heat Flux row, which shows U
                                ' instead. It is formatted with CStr rather than ToSTR.
                                v2 = AddCheckBoxGridRow(GEGrid, "Heat Flux", CStr(HeatFluxWithConvection) & " " & GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits), 0, 27, "", False, "")
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Heat Flux", noneText, 0, 27, "", False, "")
                            End If
                        End If

                        If HeatTransferModel = HT.Convection_HeatTrace Then
                            ' Any TraceType other than Flux is shown as power and number of turns.
                            If TraceType = GlobalDeclarations.TraceTypeEnum.Flux Then
                                ' The trace type row uses code 146. The flux value after it uses
                                ' 144, while the same stored value in the convection heat flux row
                                ' uses 27.
                                v2 = AddCheckBoxGridRow(GEGrid, "Trace Type", "Flux", 0, 146, "", False, "")
                                If UnitsExist(HeatFluxWithConvectionUnits) Then
                                    v2 = AddCheckBoxGridRow(GEGrid, "Heat Trace Flux", CStr(HeatFluxWithConvection) & " " & GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits), 0, 144, "", False, "")
                                Else
                                    v2 = AddCheckBoxGridRow(GEGrid, "Heat Trace Flux", noneText, 0, 144, "", False, "")
                                End If
                            Else
                                v2 = AddCheckBoxGridRow(GEGrid, "Trace Type", "Power And Number Turns", 0, 146, "", False, "")
                                If UnitsExist(PowerPerLenUnits) Then
                                    ' Power per length uses family 43 and code 147. The turns row
                                    ' uses 148.
                                    v2 = AddCheckBoxGridRow(GEGrid, "Heat Trace Power per Length", CStr(PowerPerLen) & " " & GetCustomDisplayUnit(43, PowerPerLenUnits), 0, 147, "", False, "")
                                Else
                                    v2 = AddCheckBoxGridRow(GEGrid, "Heat Trace Power per Length", noneText, 0, 147, "", False, "")
                                End If
                                If UnitsExist(NumTurnsPerLenUnits) Then
                                    ' The turns row builds a compound unit: CStr of the count, the
                                    ' text turns/, then the family 0 length label. A count of 3
                                    ' with a length label of m reads 3 turns/m.
                                    v2 = AddCheckBoxGridRow(GEGrid, "Number Turns per Length", CStr(NumTurnsPerLen) & " turns/" & GetCustomDisplayUnit(0, NumTurnsPerLenUnits), 0, 148, "", False, "")
                                Else
                                    v2 = AddCheckBoxGridRow(GEGrid, "Number Turns per Length", noneText, 0, 148, "", False, "")
                                End If
                            End If
                        End If
                End Select

                ' The override row is added for every modeled heat transfer type. "Not Used" is
                ' shown whenever UseTemperatureOverride is off, whatever value TemperatureOverride
                ' holds.
                If UseTemperatureOverride Then
                    If UnitsExist(TemperatureOverrideUnits) Then
                        ' The override is shown with code 151 and temperature family 7.
                        v2 = AddCheckBoxGridRow(GEGrid, "Temperature Override", ToSTR(TemperatureOverride) & " " & GetCustomDisplayUnit(7, TemperatureOverrideUnits), 0, 151, "", False, "")
                    Else
                        v2 = AddCheckBoxGridRow(GEGrid, "Temperature Override", noneText, 0, 151, "", False, "")
                    End If
                Else
                    ' The Not Used row keeps code 151, so the override row is present for every
                    ' modeled heat transfer type.
                    v2 = AddCheckBoxGridRow(GEGrid, "Temperature Override", "Not Used", 0, 151, "", False, "")
                End If

            Else 'no heat transfer model
                ' Without a heat transfer model the insulation layer is still listed under its own
                ' header, using the same rules as inside each model.
                diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Insulation", 0, 0, False, False)
                ' This copy sits right after the Insulation header and uses the same codes 106 to
                ' 108 as the copies inside each model.
                If HTResistance(3).InternalResistanceFlag = 0 And HTResistance(3).Applied Then
                    v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "External", 0, 106, "", False, "")
                    If HTResistance(3).ConductivitySourceType = 0 Then
                        v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                        v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                    ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                        v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                        v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                    Else
                        v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                    End If
                ElseIf HTResistance(3).InternalResistanceFlag = -1 And HTResistance(3).Applied Then
                    v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "Internal", 0, 106, "", False, "")
                    If HTResistance(3).ConductivitySourceType = 0 Then
                        v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "User Specified", 0, 107, "", False, "")
                        v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                    ElseIf HTResistance(3).ConductivitySourceType = 2 Then
                        v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Insulation Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                        v2 = AddCheckBoxGridRow(GEGrid, "Thickness", CStr(HTResistance(3).Thickness) & " " & GetCustomDisplayUnit(10, ThicknessUnits), 0, 108, "", False, "")
                    Else
                        v2 = AddCheckBoxGridRow(GEGrid, "Data Source", "Material Library (" & HTResistance(3).ConductivitySourceName & ")", 0, 107, "", False, "")
                    End If
                Else
                    v2 = AddCheckBoxGridRow(GEGrid, "Insulation Type", "None", 0, 106, "", False, "")
                End If
            End If

            ' Design Alerts always gets its own header and exactly one row, even when no alerts
            ' are defined.
            diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Design Alerts", 0, 0, False, False)

            ' The combo text is built before the count test because both branches pass it.
            gePipeDesignLimitsComboText = GetGEPipeGridComboListText(0)

            ' The count is shown in the row text, so 3 gives "( 3 defined )" and zero gives
            ' "(none)".
            If NumDesignAlerts = 0 Then
                ' Third argument 4 and code 52 are used in both branches, so only the text changes
                ' with the count.
                v2 = AddCheckBoxGridRow(GEGrid, "Design Alerts", "(none)", 4, 52, gePipeDesignLimitsComboText, False, "")
            Else
                v2 = AddCheckBoxGridRow(GEGrid, "Design Alerts", "( " & ToSTR(NumDesignAlerts) & " defined )", 4, 52, gePipeDesignLimitsComboText, False, "")
            End If

            '********************** 'Optional
            diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Optional", 0, 0, False, False)
            ' The initial flow combo comes from GetGEPipeGridComboListText(0), like the losses,
            ' design alert and notes combos. Only the heat transfer layer rows use list 1.
            gePipeInitialFlowComboText = GetGEPipeGridComboListText(0)
            ' For example, InitialFlowType 2 makes GetInitialFlowUnitFamily return 3, so
            ' InitialFlow is labelled through family 3. Type 0 gives 4 and type 1 gives 5.
            If UnitsExist(InitialFlowUnits) Then
                ' The unit family for initial flow comes from GetInitialFlowUnitFamily rather than
                ' a fixed number.
                v2 = AddCheckBoxGridRow(GEGrid, "Initial Flow", ToSTR(InitialFlow) & " " & GetCustomDisplayUnit(GetInitialFlowUnitFamily(), InitialFlowUnits), 1, 28, gePipeInitialFlowComboText, False, "")
            Else
                ' The fallback keeps third argument 1 and the combo text, so the combo is attached
                ' whether or not initial flow units exist.
                v2 = AddCheckBoxGridRow(GEGrid, "Initial Flow", noneText, 1, 28, gePipeInitialFlowComboText, False, "")
            End If

            ' Design Factor reads DesignFactor at index diaInput, while the losses design factor
            ' is a single value. These three rows have no unit check or placeholder, so zero is
            ' shown as a number.
            v2 = AddCheckBoxGridRow(GEGrid, "Design Factor", ToSTR(DesignFactor(diaChangeEnum.diaInput)), 0, 53, "", False, "")
            v2 = AddCheckBoxGridRow(GEGrid, "Design Factor For Losses", ToSTR(DesignFactorLosses), 0, 54, "", False, "")
            ' Number of Parallel Pipes uses code 12 and is shown through ToSTR like the design
            ' factors.
            v2 = AddCheckBoxGridRow(GEGrid, "Number of Parallel Pipes", ToSTR(NumParallelPipes), 0, 12, "", False, "")

            diffBool = AddCheckBoxGridHeaderSection(GEGrid, "Notes", 0, 0, False, False)
            ' The notes combo uses third argument 3 and code 98. The notes text itself is never
            ' placed in the grid.
            gePipeNotesComboText = GetGEPipeGridComboListText(0)
            ' The row only reports whether notes exist, and any nonblank text shows "New Notes".
            If EmptyString(Notes) Then
                notesStatus = "No Notes"
            Else
                notesStatus = "New Notes"
            End If
            v2 = AddCheckBoxGridRow(GEGrid, "Notes", notesStatus, 3, 98, gePipeNotesComboText, False, "")

            ' Column widths are set after all rows are added and are reset on every fill.
            .ColWidth(0) = 100
            ' Columns 0 and 1 stay narrow at 100, while columns 2, 3 and 4 get 1700, 2500 and
            ' 2000, so widths the user changes do not survive a refill.
            .ColWidth(1) = 100
            .ColWidth(2) = 1700
            .ColWidth(3) = 2500
            .ColWidth(4) = 2000
        End With
    End Function

#End Region

End Class
