' Builds one tab-separated row of model data for a pipe and writes it into a grid, either as a new
' row or over an existing one. FillMDGrid puts the pipe number first, with an optional scenario
' name. It then walks the column codes stored in mvarMDParameters and, for each code, appends zero
' or more tab-led cells taken from the pipe's fields. Many codes give a value cell followed by a
' unit-label cell. Column order comes only from that code list; the Select Case only decides what
' each code contributes. The finished string goes to the grid, and PipeIndex is stored as that
' row's RowData.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid

Imports System.Text
Partial Friend Class Pipe_Cls

	''' <summary>
	''' Fills one grid row for this pipe. GridRow = 0 appends a new row at the bottom; any other
	''' value overwrites that row in place. When ScenarioName is not empty it is joined to the pipe
	''' number in the first cell. The parameters are ByRef, but the body never assigns to them.
	''' Every cell after the first starts with a tab, so each branch of a code must append exactly
	''' as many tabs as that code has grid columns. Otherwise every later cell in the row shifts.
	''' </summary>
	Friend Sub FillMDGrid(ByRef GridRow As Integer, ByRef LocalGrid As AFTGrid, Optional ByRef ScenarioName As String = "")

        Dim ValueString As String
        ' Collects the whole row. Cells are separated by vbTab, and the first cell (the pipe
        ' number) has no leading tab, so it lands in column 0.
        Dim RowString As StringBuilder = New StringBuilder

        ' In EXE_Mode, On Error Resume Next makes a run-time error skip only the failing statement
        ' and carry on, so a bad field gives a row with missing cells instead of an exception.
        ' Outside EXE_Mode, errors go back to the caller.
        If EXE_Mode = True Then
            On Error Resume Next
        End If
        ' TransferMDSettings runs before any field is read and before the column walk below.
        Call TransferMDSettings()

        ' First cell: the pipe number formatted with "###0", which prints no leading zeros. For
        ' example, 7 gives "7", and with ScenarioName "Base" it gives "7 - Base".
        If ScenarioName = "" Then
            RowString.Append(Format(mvarNumber, "###0"))
        Else
            RowString.Append(Format(mvarNumber, "###0") & " - " & ScenarioName)
        End If

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        ' Used only by code 105 to hold the ID shown before scaling.
        Dim scaledDiameter As Single

        ' mvarMDParameters is read as a 1-based list of column codes with mvarNumMDParameters
        ' entries. The loop visits them in stored order, which is the left-to-right column order.
        ' A count of zero gives a row holding only the number cell.
        m = 1
        While m <= mvarNumMDParameters

            k = mvarMDParameters(m)

            ' Each code appends its own fixed number of cells. A code whose Case is empty, or that
            ' matches no Case, appends nothing and takes no column in this row.
            Select Case k
                Case 1 'name
                    RowString.Append(vbTab & mvarName)
                Case 2 'numbers
                    ' Code 2 lists which labels are shown. ShowNameNum = 0 gives "None". Otherwise
                    ' IsTextShownOnWksp is asked about flags 1, 2, 4 and 8 in that order, and the
                    ' matching words are joined with ", ". For example, flags 1 and 4 give
                    ' "Number, Size". If no flag matches, the cell is empty.
                    If ShowNameNum = 0 Then
                        ValueString = "None"
                    Else
                        ValueString = ""
                        If IsTextShownOnWksp(1) Then
                            ValueString = "Number"
                        End If
                        If IsTextShownOnWksp(2) Then
                            If Not String.IsNullOrEmpty(ValueString) Then
                                ValueString = ValueString & ", "
                            End If
                            ValueString = ValueString & "Name"
                        End If
                        If IsTextShownOnWksp(4) Then
                            If Not String.IsNullOrEmpty(ValueString) Then
                                ValueString = ValueString & ", "
                            End If
                            ValueString = ValueString & "Size"
                        End If
                        If IsTextShownOnWksp(8) Then
                            If Not String.IsNullOrEmpty(ValueString) Then
                                ValueString = ValueString & ", "
                            End If
                            ValueString = ValueString & "Schedule"
                        End If
                    End If
                    RowString.Append(vbTab & ValueString)
                Case 3 'Special condition
                    Select Case SpecialCondition
                        Case 0
                            ValueString = "None"
                        Case 1
                            ValueString = "Closed"
                        Case 2
                            ValueString = "Open"
                    End Select
                    RowString.Append(vbTab & ValueString)
                Case 4 'Pipe material
                    ' When UnitsExist is false for Material, the cell reads "User Specified"
                    ' instead of the material text. Codes 5 and 6 leave their cell empty in the
                    ' same situation.
                    If Not UnitsExist(Material) Then
                        RowString.Append(vbTab & "User Specified")
                    Else
                        RowString.Append(vbTab & Material)
                    End If
                Case 5 '  Pipe size
                    If UnitsExist(Size) Then
                        RowString.Append(vbTab & Size)
                    Else
                        RowString.Append(vbTab)
                    End If
                Case 6 ' Material type
                    If UnitsExist(MaterialType) Then
                        RowString.Append(vbTab & MaterialType)
                    Else
                        RowString.Append(vbTab)
                    End If
                Case 7 ' Length
                    If UnitsExist(LengthUnits) Then
                        ' This code takes two cells: the number from ToSTR and a unit label from
                        ' GetCustomDisplayUnit. The first argument to GetCustomDisplayUnit differs
                        ' by quantity: 0 for this length, 10 for ID, thicknesses and shape
                        ' dimensions, 12 for pressure-like values, 7 for temperatures. When units
                        ' are missing, both cells are left blank so the following columns stay
                        ' aligned.
                        RowString.Append(vbTab & ToSTR(LengthTotal) & vbTab & GetCustomDisplayUnit(0, LengthUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 8 ' Geometry
                    RowString.Append(vbTab & GeometryText(Geometry))
                Case 9 ' ID
                    If UnitsExist(IDUnits) Then
                        RowString.Append(vbTab & ToSTR(mvarID) & vbTab & GetCustomDisplayUnit(10, IDUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 10 ' Defined or not defined
                    If Defined Then
                        RowString.Append(vbTab + "Yes")
                    Else
                        RowString.Append(vbTab + "No")
                    End If
                Case 11 ' Global Roughness
                    ' Code 11 takes three cells. The first is the roughness database name, or
                    ' "Unspecified" when EmptyString reports it empty. Then come a value cell and
                    ' a type cell chosen by mvarRoughnessType. Every branch of the inner Select,
                    ' including Case Else, appends exactly two tabs, so the total stays at three.
                    If EmptyString(mvarRoughnessDB) Then
                        RowString.Append(vbTab & "Unspecified")
                    Else
                        RowString.Append(vbTab & mvarRoughnessDB)
                    End If
                    ' Types 0 and 10 print the Roughness property with a unit from families 10 and
                    ' 18 respectively. Types 1, 3 and 4 print mvarRoughness with a fixed label in
                    ' place of a unit. Types 3 and 4 leave the number blank when it is zero or
                    ' negative.
                    Select Case mvarRoughnessType
                        Case 0 ' diameters
                            If UnitsExist(RoughnessUnits) Then
                                RowString.Append(vbTab & ToSTR(Roughness))
                                RowString.Append(vbTab & GetCustomDisplayUnit(10, RoughnessUnits))
                            Else
                                RowString.Append(vbTab & vbTab)
                            End If
                        Case 1 ' eps/D
                            RowString.Append(vbTab & ToSTR(mvarRoughness))
                            RowString.Append(vbTab & "Eps/D")
                        Case 2 ' smooth
                            RowString.Append(vbTab & "Smooth" & vbTab)
                        Case 3 ' Hazen-Williams
                            If mvarRoughness > 0 Then
                                RowString.Append(vbTab & ToSTR(mvarRoughness))
                            Else
                                RowString.Append(vbTab)
                            End If
                            RowString.Append(vbTab & "C Hazen-Williams")
                        Case 4 'Explicit f
                            If mvarRoughness > 0 Then
                                RowString.Append(vbTab & ToSTR(mvarRoughness))
                            Else
                                RowString.Append(vbTab)
                            End If
                            RowString.Append(vbTab & "Explicit f")
                        Case 5 'MIT Crude Oil
                            RowString.Append(vbTab & "MIT Crude Oil" & vbTab)
                        Case 6 'turbulent f allowance
                            RowString.Append(vbTab & "Miller Turbulent" & vbTab)
                        Case 7 'Frictionless
                            RowString.Append(vbTab & "Frictionless" & vbTab)
                        Case 8 'Wall Data
                            RowString.Append(vbTab & vbTab)
                        Case 9 'Incolexp
                            RowString.Append(vbTab & vbTab)
                        Case 10 'Absolute
                            If UnitsExist(RoughnessUnits) Then
                                RowString.Append(vbTab & ToSTR(Roughness))
                                RowString.Append(vbTab & GetCustomDisplayUnit(18, RoughnessUnits))
                            Else
                                RowString.Append(vbTab & vbTab)
                            End If
                        Case Else
                            RowString.Append(vbTab & vbTab)
                    End Select

                Case 12
                    RowString.Append(vbTab & ToSTR(mvarNumParallelPipes))
                Case 13 ' Subordinate (step) Losses
                    ' Code 13 takes two cells (length and unit name) when ShowEquivalentLengths is
                    ' on, and one cell otherwise, so the grid's columns for this code depend on
                    ' the same setting.
                    If ShowEquivalentLengths = True Then
                        'equivalent lengths selected                
                        If PipeTotalEquivLengthFeet > 0 Then
                            Dim tempEquivLength As Single
                            ' PipeTotalEquivLengthFeet is in feet and is multiplied by the factor
                            ' Convert_From_Feet returns for EquivLengthUnits. If that factor were
                            ' 0.3048, 100 feet would show as "30.48". The unit cell holds the raw
                            ' EquivLengthUnits text, not a GetCustomDisplayUnit label.
                            tempEquivLength = Convert_From_Feet(EquivLengthUnits) * PipeTotalEquivLengthFeet ' convert to the current display units
                            RowString.Append(vbTab & Format(tempEquivLength, "####0.00") & vbTab & EquivLengthUnits)
                        Else
                            RowString.Append(vbTab + vbTab)
                        End If
                    ElseIf PipeHasDynamicLosses() Then
                        RowString.Append(vbTab + "Variable")
                    Else
                        RowString.Append(vbTab + ToSTR(mvarLosses))
                    End If
                Case 14
                    ' A named fluid of type Alias gets the prefix "Alias: ". Any other named fluid
                    ' shows just its name, and an empty name leaves the cell blank.
                    If (FluidType = FluidTypeEnum.[Alias]) And (Not EmptyString(FluidName)) Then
                        RowString.Append(vbTab & "Alias: " & FluidName)
                    ElseIf Not EmptyString(FluidName) Then
                        RowString.Append(vbTab & FluidName)
                    Else
                        RowString.Append(vbTab)
                    End If
                Case 15
                    If UnitsExist(FluidPressureUnits) Then
                        RowString.Append(vbTab & ToSTR(FluidPressure))
                        RowString.Append(vbTab & GetCustomDisplayUnit(12, FluidPressureUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 16
                    If UnitsExist(FluidTemperatureUnits) Then
                        RowString.Append(vbTab & ToSTR(FluidTemperature))
                        RowString.Append(vbTab & GetCustomDisplayUnit(7, FluidTemperatureUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 17
                    If UnitsExist(FluidDensityUnits) Then
                        RowString.Append(vbTab & ToSTR(FluidDensity))
                        RowString.Append(vbTab & GetCustomDisplayUnit(8, FluidDensityUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 18
                    If UnitsExist(FluidViscosityUnits) Then
                        RowString.Append(vbTab & ToSTR(FluidViscosity))
                        RowString.Append(vbTab & GetCustomDisplayUnit(19, FluidViscosityUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 19
                    If UnitsExist(FluidVaporPressureUnits) Then
                        RowString.Append(vbTab & ToSTR(FluidVaporPressure))
                        RowString.Append(vbTab & GetCustomDisplayUnit(12, FluidVaporPressureUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 20
                    ' Bulk modulus is shown only when the system's VariableProperties is
                    ' VariableByPressure. Otherwise both cells are blank, even when units exist.
                    If UnitsExist(FluidBulkModulusUnits) And (ComponentData.SystemData.VariableProperties = VariableDataEnum.VariableByPressure) Then
                        RowString.Append(vbTab & ToSTR(FluidBulkModulus))
                        RowString.Append(vbTab & GetCustomDisplayUnit(12, FluidBulkModulusUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                ' Codes 21 to 24 append nothing, as do 29, 33 to 39, 44 to 50, 60 to 65, 68, 69
                ' and 150 further down. In rows built here those codes take no cells.
                Case 21 'effective fluid velocity
                Case 22 'transfer to quasi-profile analysis case data
                Case 23 ' Open-end pressure/velocity/temperature profiles
                Case 24
                Case 25 ' Temperature/heat transfer
                    ' A HeatTransferModel value not listed here appends nothing, so code 25 then
                    ' contributes no cell.
                    Select Case HeatTransferModel
                        Case HT.Adiabatic
                            RowString.Append(vbTab & "Adiabatic at Internal Surface")
                        Case HT.Isothermal
                            RowString.Append(vbTab & "Isothermal")
                        Case HT.Convection
                            RowString.Append(vbTab & "Convective Heat Transfer")
                        Case HT.HeatFlux
                            RowString.Append(vbTab & "Heat Flux")
                        Case HT.FixedHeatRate
                            RowString.Append(vbTab & "Heat Rate")
                        Case HT.Convection_HeatFlux
                            RowString.Append(vbTab & "Conv. Heat Transfer and Heat Flux")
                        Case HT.Convection_HeatTrace
                            RowString.Append(vbTab & "Conv. Heat Transfer with Heat Tracing")
                        Case HT.BuriedPipe
                            RowString.Append(vbTab & "Buried Pipe")
                    End Select
                Case 26 'ambient temperature
                    If UnitsExist(AmbientTemperatureUnits) Then
                        RowString.Append(vbTab & ToSTR(AmbientTemperature))
                        RowString.Append(vbTab & GetCustomDisplayUnit(7, AmbientTemperatureUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 27 ' U
                    ' Code 27 takes two cells. Convection_HeatFlux shows HeatFluxWithConvection
                    ' with its own units. Otherwise, when U_Units exist, U is shown with family 14
                    ' for HeatFlux or family 25 for FixedHeatRate. Any other model leaves both
                    ' cells blank.
                    If HeatTransferModel = HT.Convection_HeatFlux Then
                        If UnitsExist(HeatFluxWithConvectionUnits) Then
                            RowString.Append(vbTab & HeatFluxWithConvection)
                            RowString.Append(vbTab & GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits))
                        Else
                            RowString.Append(vbTab & vbTab)
                        End If
                    ElseIf UnitsExist(U_Units) Then 'Heat Flux units
                        If HeatTransferModel = HT.HeatFlux Then 'Heat Flux
                            RowString.Append(vbTab & ToSTR(U))
                            RowString.Append(vbTab & GetCustomDisplayUnit(14, U_Units))
                        ElseIf HeatTransferModel = HT.FixedHeatRate Then     'Heat Rate
                            RowString.Append(vbTab & ToSTR(U))
                            RowString.Append(vbTab & GetCustomDisplayUnit(25, U_Units))
                        Else
                            RowString.Append(vbTab & vbTab)
                        End If
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 28 'Initial flow
                    ' FormattedNumber gets InitialFlow in all three value slots plus the output
                    ' Digits setting. The result is computed before the units check but is used
                    ' only when InitialFlowUnits exist. The unit family comes from
                    ' GetInitialFlowUnitFamily rather than a fixed number.
                    ValueString = FormattedNumber(InitialFlow, InitialFlow, InitialFlow, ComponentData.OutputData.Digits)
                    If UnitsExist(InitialFlowUnits) Then
                        RowString.Append(vbTab & ValueString & vbTab & GetCustomDisplayUnit(GetInitialFlowUnitFamily, InitialFlowUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 29 ' Minimization Constraints
                Case 30 'Size or don't size
                    ' Each listed mvarOptimizeFlag value maps to one text cell. Any other value
                    ' falls through to "Not Sized".
                    If mvarOptimizeFlag = OptimizeFlagEnum.CO_UseAsSizeCase Then
                        RowString.Append(vbTab & "Sized")
                    ElseIf mvarOptimizeFlag = OptimizeFlagEnum.CO_CostOptimizationEnabled Then 'CostManagerLite optimization selected
                        RowString.Append(vbTab & "Cost in Sizing")
                    ElseIf mvarOptimizeFlag = OptimizeFlagEnum.CO_ComputeCostOnly Then
                        RowString.Append(vbTab & "Cost Report Only")
                    ElseIf mvarOptimizeFlag = OptimizeFlagEnum.CO_IsOptimizeDependentCase Then
                        RowString.Append(vbTab & "Dependent Design Case")
                    Else
                        RowString.Append(vbTab & "Not Sized")
                    End If
                Case 31 'discrete or dependent pipe size range name
                    If IsPipeDiscreteOrDependent Then
                        RowString.Append(vbTab & PipeSizeRangeName)
                    Else
                        RowString.Append(vbTab & "N/A")
                    End If
                Case 32 'Constraints
                    ' Constraint names are read from mvarConstraintName(1) through
                    ' mvarConstraintName(mvarNumConstraints) and joined with ", ". For example,
                    ' two constraints named A and B give "A, B"; zero constraints give "None".
                    If mvarNumConstraints = 0 Then
                        ValueString = "None"
                    Else
                        ValueString = ""
                        For j = 1 To mvarNumConstraints
                            If j > 1 Then ValueString = ValueString & ", "
                            ValueString = ValueString + mvarConstraintName(j)
                        Next j
                    End If
                    RowString.Append(vbTab & ValueString)
                Case 33
                    'unplaced columns
                Case 34 'wavespeed source
                Case 35 'wavespeed value
                Case 36
                    'audit trail
                Case 37
                    'qualification status
                Case 38
                    'justifications
                Case 39
                    'notes	
                Case 40 ' junctions
                    ' Code 40 puts both junction labels in one cell, and a label of zero or less
                    ' becomes "None". For example, upstream 3 and downstream 0 give "3, None".
                    ValueString = ""
                    If UpstreamJctLabel > 0 Then
                        ValueString = ToSTR(UpstreamJctLabel) + ", "
                    Else
                        ValueString = "None, "
                    End If
                    If DownstreamJctLabel > 0 Then
                        ValueString = ValueString + ToSTR(DownstreamJctLabel)
                    Else
                        ValueString = ValueString + "None"
                    End If
                    RowString.Append(vbTab & ValueString)
                Case 41 'Show On Worksheet
                    ' Only ShowOnWorkspace values 0 and 5 have text; any other value leaves the
                    ' cell empty.
                    ValueString = ""
                    Select Case ShowOnWorkspace
                        Case 0
                            ValueString = "Not Shown"
                        Case 5
                            ValueString = "Shown"
                    End Select
                    RowString.Append(vbTab & ValueString)
                Case 42 ' Show results
                    ' DisplayOptionsEnum.None, like any value not listed, leaves the cell empty.
                    ValueString = ""
                    Select Case ShowInOutput
                        Case DisplayOptionsEnum.Show
                            ValueString = "Shown"
                        Case DisplayOptionsEnum.DontShow
                            ValueString = "Not Shown"
                        Case DisplayOptionsEnum.None
                    End Select
                    RowString.Append(vbTab & ValueString)
                Case 43 ' Show on Vista or Render
                    ' Bits are tested in the order 5, 1, 2, 4, which fixes the word order. Every
                    ' word except "Data" carries a trailing comma, and the last comma is trimmed
                    ' below. For example, bits 5 and 2 give "Pipe,Name," and then "Pipe,Name"; no
                    ' bits give "None". Unlike code 2, this list has no space after each comma.
                    ValueString = ""
                    If GetBit(5, ShowOnVR) = 1 Then
                        ValueString = ValueString + "Pipe,"
                    End If
                    If GetBit(1, ShowOnVR) = 1 Then
                        ValueString = ValueString + "Number,"
                    End If
                    If GetBit(2, ShowOnVR) = 1 Then
                        ValueString = ValueString + "Name,"
                    End If
                    If GetBit(4, ShowOnVR) = 1 Then
                        ValueString = ValueString + "Data"
                    End If
                    If String.IsNullOrEmpty(ValueString) Then
                        ValueString = "None"
                    ElseIf ValueString.Substring(ValueString.Length - 1) = "," Then
                        ValueString = ValueString.Substring(0, ValueString.Length - 1)
                    End If
                    RowString.Append(vbTab & ValueString)
                Case 44 'ServiceType
                Case 45 'Description
                Case 46 ' Dividers
                Case 47 ' Reserved columns
                Case 48 ' Reserved columns
                Case 49 ' Reserved columns
                Case 50
                Case 51
                    RowString.Append(vbTab & ToSTR(DesignFactorHeatTransfer))
                Case 52 ' Number of alerts
                    ValueString = ToSTR(NumDesignAlerts)
                    RowString.Append(vbTab + ValueString)
                Case 53 ' Design factor
                    ' DesignFactor here and ScalingFactor under codes 104 and 105 are read with
                    ' diaChangeEnum.diaInput.
                    RowString.Append(vbTab & ToSTR(DesignFactor(diaChangeEnum.diaInput)))
                Case 54
                    RowString.Append(vbTab & ToSTR(DesignFactorLosses))
                Case 55 'noncylindrical dimension 1 for rectangular
                    ' Codes 55 to 59, 66 and 67 share the two NonCylinderDimension fields. Each
                    ' code shows them only when Geometry matches its own value: 1 for 55 and 56, 2
                    ' for 57 and 58, 3 for 59, 4 for 66 and 67. So for one pipe only the columns
                    ' tied to its Geometry value are filled, and the rest get two blank cells.
                    If UnitsExist(NonCylinderDimension1Units) And (Geometry = 1) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension1))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 56 'noncylindrical dimension 2 for rectangular
                    If UnitsExist(NonCylinderDimension2Units) And (Geometry = 1) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension2))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension2Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 57 'noncylindrical dimension 1 for eggshaped
                    If UnitsExist(NonCylinderDimension1Units) And (Geometry = 2) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension1))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 58 'noncylindrical dimension 2 for eggshaped
                    If UnitsExist(NonCylinderDimension2Units) And (Geometry = 2) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension2))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension2Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 59 'noncylindrical dimension 1 for arched
                    If UnitsExist(NonCylinderDimension1Units) And (Geometry = 3) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension1))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 60
                Case 61 ' Input PipeData scale factor percent
                'No column header
                Case 62
                    'Resistance geometry
                Case 63
                    'whole number initial size
                Case 64
                    'whole number ID
                Case 65
                'Geometry
                Case 66 'noncylindrical dimension 1 for tee shaped
                    If UnitsExist(NonCylinderDimension1Units) And (Geometry = 4) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension1))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension1Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 67 'noncylindrical dimension 2 for tee shaped
                    If UnitsExist(NonCylinderDimension2Units) And (Geometry = 4) Then
                        RowString.Append(vbTab & ToSTR(NonCylinderDimension2))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, NonCylinderDimension2Units))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 68
                'convergence error pressure
                Case 69
                'convergence error wavespeed
                Case 70 ' heat transfer resistances
                    ' Code 70 has two layouts. When heat transfer is modeled, the convective
                    ' branch and the padded non-convective branch both line up to 28 cells: 4
                    ' header cells, 3 internal, 3 pipe, 5 for each of three layers and 3 external.
                    ' When it is not modeled, the code takes 5 cells.
                    If IsHeatTransferModeled = True Then
                        ' Convection, Convection_HeatFlux, Convection_HeatTrace and BuriedPipe use
                        ' the full layout. Its first four cells are the resistance geometry text
                        ' and the unit labels for families 14, 15 and 10 (U_Units,
                        ' ConductivityUnits, ThicknessUnits).
                        If (HeatTransferModel = HT.Convection) Or (HeatTransferModel = HT.Convection_HeatFlux) Or (HeatTransferModel = HT.Convection_HeatTrace) _
                            Or (HeatTransferModel = HT.BuriedPipe) Then
                            'Heat Flux
                            RowString.Append(vbTab & GetResistanceText(ResistanceGeometry))
                            RowString.Append(vbTab & GetCustomDisplayUnit(14, U_Units))
                            RowString.Append(vbTab & GetCustomDisplayUnit(15, ConductivityUnits))
                            RowString.Append(vbTab & GetCustomDisplayUnit(10, ThicknessUnits))
                            ' mvarHTResistance is indexed from 1: entry 1 internal, 2 pipe, 3 to 5
                            ' layers, 6 external, as the With comments mark. Entries 1, 2 and 6
                            ' each take an Applied cell plus two more, and an entry that is not
                            ' applied fills those two with blanks.
                            With mvarHTResistance(1) ' internal
                                RowString.Append(vbTab & GetAppliedYesNo(.Applied))
                                If .Applied = False Then
                                    RowString.Append(vbTab & vbTab)
                                Else
                                    RowString.Append(vbTab & ToSTR(.HTAreaRatio))
                                    ' Under HC_SpecifyCalculate, ConvectionCoeff is compared with
                                    ' the Dittus-Boelter and Gnielinski values of
                                    ' pipeIntConvectionEnum and shown as that correlation's text.
                                    ' With any other source it is printed as a number.
                                    If .ConductivitySourceType = ConductivitySourceEnum.HC_SpecifyCalculate Then
                                        Select Case .ConvectionCoeff
                                            Case pipeIntConvectionEnum.pipeIntConvectionDittusBoelter
                                                RowString.Append(vbTab & GetInternalConvectionModelText(pipeIntConvectionEnum.pipeIntConvectionDittusBoelter))
                                            Case pipeIntConvectionEnum.pipeIntConvectionGnielinski
                                                RowString.Append(vbTab & GetInternalConvectionModelText(pipeIntConvectionEnum.pipeIntConvectionGnielinski))
                                        End Select
                                    Else
                                        RowString.Append(vbTab & ToSTR(.ConvectionCoeff))
                                    End If
                                End If
                            End With
                            ' Pipe entry: a user-specified conductivity prints as a number. Any
                            ' other source prints the trimmed ConductivitySourceName.
                            With mvarHTResistance(2) ' pipe
                                RowString.Append(vbTab & GetAppliedYesNo(.Applied))
                                If .Applied = False Then
                                    RowString.Append(vbTab & vbTab)
                                Else
                                    RowString.Append(vbTab & ToSTR(.HTAreaRatio))
                                    If .ConductivitySourceType = ConductivitySourceEnum.HC_UserSpecified Then
                                        RowString.Append(vbTab & ToSTR(.Conductivity))
                                    Else
                                        'Fluid option
                                        RowString.Append(vbTab & .ConductivitySourceName.Trim)
                                    End If
                                End If
                            End With
                            ' Layers 3 to 5 each take five cells. The first is Applied, followed
                            ' by either four blanks or these four: the side ("Internal" when
                            ' InternalResistanceFlag is -1, "External" for any other value), area
                            ' ratio, thickness, and conductivity or its source name.
                            For i = 3 To 5
                                With mvarHTResistance(i) 'order of supplied layer data
                                    RowString.Append(vbTab & GetAppliedYesNo(.Applied))
                                    If .Applied = False Then
                                        RowString.Append(vbTab & vbTab & vbTab & vbTab)
                                    Else
                                        If mvarHTResistance(i).InternalResistanceFlag = -1 Then
                                            RowString.Append(vbTab & "Internal")
                                        Else
                                            RowString.Append(vbTab & "External")
                                        End If
                                        RowString.Append(vbTab & ToSTR(.HTAreaRatio))
                                        RowString.Append(vbTab & ToSTR(.Thickness))
                                        If .ConductivitySourceType = ConductivitySourceEnum.HC_UserSpecified Then
                                            RowString.Append(vbTab & ToSTR(.Conductivity))
                                        Else
                                            'Fluid option
                                            RowString.Append(vbTab & .ConductivitySourceName.Trim)
                                        End If
                                    End If
                                End With
                            Next i
                            With mvarHTResistance(6) ' external
                                RowString.Append(vbTab & GetAppliedYesNo(.Applied))
                                If .Applied = False Then
                                    RowString.Append(vbTab & vbTab)
                                Else
                                    RowString.Append(vbTab & ToSTR(.HTAreaRatio))
                                    ' For BuriedPipe the coefficient cell is left blank; entry 6's
                                    ' Conductivity and Thickness appear under code 143 instead.
                                    If HeatTransferModel = HT.BuriedPipe Then
                                        RowString.Append(vbTab)
                                    Else
                                        ' A source other than user-specified is shown by passing
                                        ' ConvectionCoeff through NearInteger to
                                        ' GetExternalConvectionModelText, so the value is read
                                        ' there as a model selector.
                                        If HTResistance(6).ConductivitySourceType = ConductivitySourceEnum.HC_UserSpecified Then
                                            RowString.Append(vbTab & ToSTR(.ConvectionCoeff))
                                        Else
                                            'Fluid option
                                            RowString.Append(vbTab & GetExternalConvectionModelText(NearInteger(.ConvectionCoeff, True)))
                                        End If
                                    End If
                                End If
                            End With

                        Else 'internal
                            ' Heat transfer is modeled but not convective, so only layer 3 is
                            ' reported, and blanks pad the rest to the same 28 positions. The
                            ' padding is three blanks plus the thickness unit (4), six blanks for
                            ' internal and pipe (6), layer 3 (5), five blanks each for layers 4
                            ' and 5 (10) and three for external (3).
                            RowString.Append(vbTab)
                            RowString.Append(vbTab)
                            RowString.Append(vbTab)
                            RowString.Append(vbTab & GetCustomDisplayUnit(10, ThicknessUnits))
                            RowString.Append(vbTab & vbTab & vbTab)
                            RowString.Append(vbTab & vbTab & vbTab)
                            For i = 3 To 5
                                If i = 3 Then
                                    With mvarHTResistance(i) 'order of supplied layer data
                                        RowString.Append(vbTab & GetAppliedYesNo(.Applied))
                                        If .Applied = False Then
                                            RowString.Append(vbTab & vbTab & vbTab & vbTab)
                                        Else
                                            If mvarHTResistance(i).InternalResistanceFlag = -1 Then
                                                RowString.Append(vbTab & "Internal")
                                            Else
                                                RowString.Append(vbTab & "External")
                                            End If
                                            RowString.Append(vbTab & .HTAreaRatio)
                                            RowString.Append(vbTab & .Thickness)
                                            ' In this layout a user-specified conductivity shows
                                            ' the words "User Specified" rather than a number.
                                            If .ConductivitySourceType = ConductivitySourceEnum.HC_UserSpecified Then
                                                RowString.Append(vbTab & "User Specified")
                                            Else
                                                RowString.Append(vbTab & .ConductivitySourceName.Trim)
                                            End If
                                        End If
                                    End With
                                Else
                                    RowString.Append(vbTab & vbTab & vbTab & vbTab & vbTab)
                                End If
                            Next i
                            RowString.Append(vbTab & vbTab & vbTab)
                        End If
                    Else
                        ' Without heat transfer modeled, code 70 takes five cells. They are the
                        ' thickness unit, layer 3's Applied, then either three blanks or side,
                        ' thickness and conductivity source. This layout has no area-ratio cell.
                        RowString.Append(vbTab + GetCustomDisplayUnit(10, ThicknessUnits))
                        i = 3
                        With mvarHTResistance(i) 'order of supplied layer data
                            RowString.Append(vbTab & GetAppliedYesNo(.Applied))
                            If .Applied = False Then
                                RowString.Append(vbTab + vbTab + vbTab)
                            Else
                                If mvarHTResistance(i).InternalResistanceFlag = -1 Then
                                    RowString.Append(vbTab & "Internal")
                                Else
                                    RowString.Append(vbTab & "External")
                                End If
                                RowString.Append(vbTab & ToSTR(.Thickness))
                                If .ConductivitySourceType = ConductivitySourceEnum.HC_UserSpecified Then
                                    RowString.Append(vbTab & "User Specified")
                                Else
                                    RowString.Append(vbTab & .ConductivitySourceName.Trim)
                                End If
                            End If
                        End With
                    End If
                ' Case labels from here on are not in numeric order. Select Case matches by value,
                ' so their order has no effect on the output.
                Case 150
                Case 104
                    RowString.Append(vbTab & ToSTR(ScalingFactor(diaChangeEnum.diaInput)))
                Case 105 ' ID scaling factor is applied
                    If UnitsExist(IDUnits) Then
                        ' Worked example: mvarID 10 with a scaling factor of 20 gives 10 * (100 -
                        ' 20) / 100 = 8. A factor of zero or less shows mvarID unchanged.
                        If ScalingFactor(diaChangeEnum.diaInput) > 0 Then
                            'we need to convert the displayed ID to the unscaled ID that will be displayed during input when the paint brush is clicked
                            'since the ID on the main wksp is scaled simply by incrementing by the Scale Factor amount,
                            'we need to scale backwards from the actual ID to get the ID on the main wksp
                            scaledDiameter = mvarID * (100 - ScalingFactor(diaChangeEnum.diaInput)) / 100
                        Else
                            scaledDiameter = mvarID
                        End If
                        RowString.Append(vbTab & ToSTR(scaledDiameter) & vbTab & GetCustomDisplayUnit(10, IDUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 121 ' Partial Full Pct for open end segments
                    ' A PartialFullPct of zero or less shows "Not used" instead of a number.
                    If PartialFullPct > 0 Then
                        RowString.Append(vbTab & ToSTR(PartialFullPct))
                    Else
                        RowString.Append(vbTab + "Not used")
                    End If
                Case 136
                    ' Only WavespeedSource 0 counts as user specified; every other value shows
                    ' "Calculated".
                    If WavespeedSource = 0 Then
                        RowString.Append(vbTab + "User Specified")
                    Else
                        RowString.Append(vbTab + "Calculated")
                    End If
                Case 135
                    If UnitsExist(WavespeedUnits) Then
                        RowString.Append(vbTab & ToSTR(Wavespeed) & vbTab & GetCustomDisplayUnit(3, WavespeedUnits))
                    Else
                        RowString.Append(vbTab + vbTab)
                    End If
                Case 137
                    If B > 0 Then
                        RowString.Append(vbTab & ToSTR(ImpedanceUserValue) & vbTab & ImpedanceUserUnits)
                    Else
                        RowString.Append(vbTab + vbTab)
                    End If
                Case 142
                    RowString.Append(vbTab & AmbientFluidName)
                Case 141 ' ambient fluid velocity
                    If UnitsExist(AmbientFluidVelocityUnits) Then
                        RowString.Append(vbTab & ToSTR(AmbientFluidVelocity) & vbTab & GetCustomDisplayUnit(3, AmbientFluidVelocityUnits))
                    Else
                        RowString.Append(vbTab + vbTab)
                    End If
                Case 146 'type of Pipe Heat trace
                    ' Codes 144, 146, 147 and 148 are filled only for Convection_HeatTrace. Other
                    ' models get blanks of the same width: one cell for 146 and two for the
                    ' others. Any TraceType other than Flux shows "Power and Number Turns".
                    If HeatTransferModel = HT.Convection_HeatTrace Then
                        If TraceType = TraceTypeEnum.Flux Then
                            RowString.Append(vbTab & "Flux")
                        Else
                            RowString.Append(vbTab & "Power and Number Turns")
                        End If
                    Else
                        RowString.Append(vbTab)
                    End If
                Case 144 'heat flux for pipe with heat tracing
                    If HeatTransferModel = HT.Convection_HeatTrace Then
                        If UnitsExist(HeatFluxWithConvectionUnits) Then
                            RowString.Append(vbTab & HeatFluxWithConvection)
                            RowString.Append(vbTab & GetCustomDisplayUnit(14, HeatFluxWithConvectionUnits))
                        Else
                            RowString.Append(vbTab & vbTab)
                        End If
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 147 'power/len
                    If HeatTransferModel = HT.Convection_HeatTrace Then
                        If UnitsExist(PowerPerLenUnits) Then
                            RowString.Append(vbTab & PowerPerLen)
                            RowString.Append(vbTab & GetCustomDisplayUnit(43, PowerPerLenUnits))
                        Else
                            RowString.Append(vbTab & vbTab)
                        End If
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 148 'turns/length
                    If HeatTransferModel = HT.Convection_HeatTrace Then
                        If UnitsExist(NumTurnsPerLenUnits) Then
                            RowString.Append(vbTab & NumTurnsPerLen)
                            ' The unit cell is built as "turns/" followed by the family 0 length
                            ' label for NumTurnsPerLenUnits.
                            RowString.Append(vbTab & "turns/" & GetCustomDisplayUnit(0, NumTurnsPerLenUnits))
                        Else
                            RowString.Append(vbTab & vbTab)
                        End If
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 143 'buried pipe conductivity and thickness
                    ' Code 143 takes four cells read from HTResistance(6). Conductivity uses
                    ' family 15, and thickness is labeled with PipeSoilDepthUnits in family 0.
                    ' Each pair is blanked on its own when its units are missing.
                    If UnitsExist(ConductivityUnits) Then
                        RowString.Append(vbTab & ToSTR(HTResistance(6).Conductivity))
                        RowString.Append(vbTab & GetCustomDisplayUnit(15, ConductivityUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                    If UnitsExist(PipeSoilDepthUnits) Then
                        RowString.Append(vbTab & ToSTR(HTResistance(6).Thickness))
                        RowString.Append(vbTab & GetCustomDisplayUnit(0, PipeSoilDepthUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 130 ' wallthickness
                    If UnitsExist(WallThicknessUnits) Then
                        RowString.Append(vbTab & ToSTR(WallThickness))
                        RowString.Append(vbTab & GetCustomDisplayUnit(10, WallThicknessUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 131
                    If UnitsExist(ModulusElasticityUnits) Then
                        RowString.Append(vbTab & ToSTR(ModulusElasticity))
                        RowString.Append(vbTab & GetCustomDisplayUnit(12, ModulusElasticityUnits))
                    Else
                        RowString.Append(vbTab & vbTab)
                    End If
                Case 132
                    ' A PoissonRatio of zero or less leaves one blank cell; code 134 does the same
                    ' for RestraintValue.
                    If PoissonRatio > 0 Then
                        RowString.Append(vbTab & ToSTR(PoissonRatio))
                    Else
                        RowString.Append(vbTab)
                    End If
                Case 133
                    RowString.Append(vbTab & GetRestraintText(RestraintType, False))
                Case 134
                    If RestraintValue > 0 Then
                        RowString.Append(vbTab & ToSTR(RestraintValue))
                    Else
                        RowString.Append(vbTab)
                    End If
                Case 145
                    ' Rigidity is shown only for the three Soil_Rigid restraint types. All other
                    ' types fill both cells with "N/A" rather than blanks.
                    If (RestraintType = Restraint_Types.Soil_Rigid_Burial) Or (RestraintType = Restraint_Types.Soil_Rigid) Or (RestraintType = Restraint_Types.Soil_Rigid_Stiffen) Then
                        If UnitsExist(RockSoilRigidityUnits) Then
                            RowString.Append(vbTab & ToSTR(RockSoilRigidity))
                            RowString.Append(vbTab & GetCustomDisplayUnit(12, RockSoilRigidityUnits))
                        Else
                            RowString.Append(vbTab & vbTab)
                        End If
                    Else
                        RowString.Append(vbTab & "N/A")
                        RowString.Append(vbTab & "N/A")
                    End If
                Case 155
                    ' Only Soil_Weak shows the percent, and a negative value leaves its cell
                    ' blank. Other restraint types get one "N/A" cell.
                    If RestraintType = Restraint_Types.Soil_Weak Then
                        If BuriedPipePercentWavespeedIncreased >= 0 Then
                            RowString.Append(vbTab & ToSTR(BuriedPipePercentWavespeedIncreased))
                        Else
                            RowString.Append(vbTab)
                        End If
                    Else
                        RowString.Append(vbTab + "N/A")
                    End If
                Case 139 ' Reference Pressure
                    If UnitsExist(ReferencePressureUnits) Then
                        ' Code 139 takes three cells: value, unit and location.
                        ' ReferencePressureLocation 1 reads "Upstream" and any other value
                        ' "Downstream". The value comes from ReferencePressure.ToString rather
                        ' than ToSTR. Without units, the cells are "None" and two blanks.
                        If ReferencePressureLocation = 1 Then
                            ValueString = ReferencePressure.ToString & vbTab & GetCustomDisplayUnit(GetReferencePressureUnitFamily, ReferencePressureUnits) & vbTab & "Upstream"
                        Else
                            ValueString = ReferencePressure.ToString & vbTab & GetCustomDisplayUnit(GetReferencePressureUnitFamily, ReferencePressureUnits) & vbTab & "Downstream"
                        End If
                    Else
                        ValueString = "None" & vbTab & vbTab
                    End If
                    RowString.Append(vbTab & ValueString)
                Case 110
                    If ZeroCostIfOptIsInitial Then
                        RowString.Append(vbTab & "Yes")
                    Else
                        RowString.Append(vbTab & "No")
                    End If
                Case 151
                    If UseTemperatureOverride = True Then
                        ' The override temperature and its unit label share one cell, separated by
                        ' a space.
                        RowString.Append(vbTab & TemperatureOverride.ToString & " " & GetCustomDisplayUnit(7, TemperatureOverrideUnits))
                    Else
                        RowString.Append(vbTab + "Not Used")
                    End If
                Case 152
                    ' Shows mvarNumLengthSegments minus one; for example, 4 segments give "3". One
                    ' segment or fewer gives "None".
                    If mvarNumLengthSegments > 1 Then
                        RowString.Append(vbTab & (mvarNumLengthSegments - 1).ToString)
                    Else
                        RowString.Append(vbTab + "None")
                    End If

                Case 153
                    Dim sStringValue As String
                    If ShowEquivalentLengths = False Then
                        sStringValue = "No"
                    Else
                        sStringValue = "Yes"
                    End If

                    RowString.Append(vbTab + sStringValue)

                Case 154
                    ' The cell is left empty when equivalent lengths are off.
                    If ShowEquivalentLengths = True Then
                        RowString.Append(vbTab + GetCustomDisplayUnit(0, EquivLengthUnits))
                    Else
                        RowString.Append(vbTab)
                    End If

            End Select
            m = m + 1
        End While

        ' GridRow 0 appends a row. As with C1FlexGrid's AddItem, the tab-separated string is
        ' spread across the new last row, whose index is .Rows - 1. InitCellDataStructForRow is
        ' then run for that row, and PipeIndex is stored as its RowData.
        If GridRow = 0 Then
            With LocalGrid
                .AddItem(RowString.ToString)
                .InitCellDataStructForRow(.Rows - 1)
                .RowData(.Rows - 1) = PipeIndex
            End With
        Else
            ' A nonzero GridRow is overwritten in place. The selection is stretched from column 0
            ' to the last column of that row, and assigning Clip spreads the tab-separated cells
            ' across it. RowData is set again, so the reused row carries this pipe's PipeIndex.
            With LocalGrid
                .RowSel = GridRow
                .Row = GridRow
                .Col = 0
                .ColSel = .Cols - 1
                .Clip = RowString.ToString
                .RowData(.Row) = PipeIndex
            End With
        End If

    End Sub
End Class
