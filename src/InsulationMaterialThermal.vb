''' <summary>
''' Builds a table of wall and insulation materials whose thermal conductivity, density and specific
''' heat the heat-transfer solver needs, and evaluates those properties at a given temperature.
''' SetupObj walks every pipe with a convective or buried heat-transfer model. For wall layer 2 and
''' layers 3 to 5 it either stores a converted user constant or finds or appends a material entry,
''' then writes that entry's index into the pipe's conductivity, density and specific heat index
''' arrays. AddItem grows all the parallel per-material arrays by one and fills the new slot from
''' the pipe material library or the custom insulation list, converting curve-fit constants into
''' solver units or preparing a raw data table. Conductivity, Density and SpecificHeat take that
''' index and a temperature and evaluate a polynomial or a table lookup, returning zero for
''' non-positive results. SetupObj must run first, because the arrays exist only after AddItem has
''' sized them.
''' </summary>
Friend Class InsulationMaterialThermal

    ''' <summary>
    ''' Upper bound of every per-material array below; entries are numbered from 1, so slot 0 of
    ''' each array is never filled.
    ''' </summary>
    Private mvarNumMaterials As Integer    'Number of insulation materials used for thermal and/or stress analysis

    ''' <summary>
    ''' 1 means polynomial constants and 2 means table lookup in RawDataConductivity; Conductivity
    ''' returns 0 for any other value, because its Cond stays 0.
    ''' </summary>
    Private mvarConductivityCurveFitType() As Integer          'Conductivity curve fit type (Constants, Table lookup, etc.)
    Private mvarDensityCurveFitType() As Integer           'Density curve fit type (Constants, Table lookup, etc.)
    Private mvarSpecificHeatCurveFitType() As Integer          'Specific heat curve fit type (Constants, Table lookup, etc.)
    ''' <summary>
    ''' How many leading polynomial constants are summed; it is set only when the matching fit type
    ''' is 1.
    ''' </summary>
    Private mvarNumConductivityCurveFitConsts() As Integer     'Number of thermal conductivity curve fit constants applied
    Private mvarNumDensityCurveFitConsts() As Integer      'Number of density curve fit constants applied
    Private mvarNumSpecificHeatCurveFitConsts() As Integer     'Number of temperature curve fit constants applied
    ''' <summary>
    ''' The first dimension is the polynomial power (0 to 4, so five coefficients at most) and the
    ''' second is the material index. Values are stored already converted to Btu/hr-ft-R, so the
    ''' polynomial result is in solver units.
    ''' </summary>
    Private mvarConductivityCurveFitConstant(,) As Single  'Conductivity curve fit constants
    Private mvarDensityCurveFitConstant(,) As Single   'Density curve fit constants
    Private mvarSpecificHeatCurveFitConstant(,) As Single  'Specific heat curve fit constants
    ''' <summary>
    ''' Holds a condSourceEnum value. Together with the name it forms the lookup key, so one name
    ''' used both as a pipe material and as an insulation gets two separate entries.
    ''' </summary>
    Private mvarMaterialType() As Integer              'Type of material (pipe material or insulation)
    Private mvarDatabaseObjectName() As String         'Name of DB object used for physical property data
    ''' <summary>
    ''' Passed to SolveMod.GetTemperatureForProperty, so the solver temperature is converted into
    ''' the units the material's fit or table was entered in.
    ''' </summary>
    Private mvarNativeTemperatureUnitsIndex() As Integer       'Temperature units version of the DB object used for physical property data
    ''' <summary>
    ''' One table per material, used only where that property's fit type is 2; other slots stay
    ''' unset.
    ''' </summary>
    Private RawDataConductivity() As RawDataSet
    Private RawDataDensity() As RawDataSet
    Private RawDataSpecificHeat() As RawDataSet

    ''' <summary>
    ''' The pipe value means the entry comes from the pipe material library. The insulation value
    ''' means the custom insulation list, and it is also used for void-space layers.
    ''' </summary>
    Private Enum condSourceEnum
        condSourcePipe
        condSourceInsulation
    End Enum

    ''' <summary>
    ''' Set True at the start of SetupObj and cleared whenever a layer uses a user-entered constant
    ''' or a library entry lacks units for a fitted property. Read it after SetupObj has finished.
    ''' </summary>
    Friend AllDataOK As Boolean

    ''' <summary>
    ''' Rebuilds the material table from scratch, because the count is reset to 0 and the first
    ''' AddItem re-dimensions without Preserve. Layer 2 of HTResistance is the pipe wall and layers
    ''' 3 to 5 are the outer layers. For each layer, either a constant is written to
    ''' WallConductivityConstantData, or -1 is written there and the three Wall…Index arrays get a
    ''' material entry index.
    ''' </summary>
    Friend Sub SetupObj()

        Dim PipeIndex As Integer
        'As it is possible (even desirable) to put the same pipe in the library multiple
        'times (even with different physical properties), we need to keep track of which 
        'materials are actually stored in the database.

        Dim PropertyList As String
        Dim PipeMaterialIndex As Integer
        Dim PipeSizeIndex As Integer
        Dim PipeTypeIndex As Integer
        Dim InsulationIndex As Integer
        Dim PipeSchedule As PipeTypeSchedule
        Dim LayerIndex As Integer
        Dim SourceIndex As Integer
        Dim ConductivitySource As Integer

        AllDataOK = True


        'Initialize the data needed by this class.
        mvarNumMaterials = 0
        ' Pipes are numbered 1 to MaxPipeIndex in GlobalDeclarations.PipeObj.
        For PipeIndex = 1 To GlobalDeclarations.MaxPipeIndex
            With GlobalDeclarations.PipeObj(PipeIndex)
                ' Only these four heat-transfer models use layered wall properties; pipes with any
                ' other model are left untouched.
                If (.HeatTransferModel = GlobalDeclarations.HT.Convection) Or (.HeatTransferModel = GlobalDeclarations.HT.Convection_HeatFlux) Or (.HeatTransferModel = GlobalDeclarations.HT.Convection_HeatTrace) Or (.HeatTransferModel = GlobalDeclarations.HT.BuriedPipe) Then
                    ' Without conductivity units no constant can be converted. The pipe is
                    ' switched to adiabatic instead, and none of its layers are processed.
                    If CommonStrings.UnitsExist(.ConductivityUnits) Then
                        With .HTResistance(2)
                            ' A nonzero Applied means the layer takes part in the heat-transfer
                            ' model; otherwise all three constant slots are set to -1.
                            If .Applied <> 0 Then
                                Select Case .ConductivitySourceType
                                    Case 0      'User-specified constant
                                        ' The user value is converted from the pipe's conductivity
                                        ' units to Btu/hr-ft-R. The index arrays for this layer
                                        ' are not written in this branch.
                                        GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(2) = .Conductivity * Units_Mod.Convert_To_Btu_p_hr_ft_R(GlobalDeclarations.PipeObj(PipeIndex).ConductivityUnits)
                                        AllDataOK = False
                                    Case 1      'Pipe material
                                        ' Every non-constant branch writes -1 into the constant
                                        ' slots and then sets the index arrays, so only the
                                        ' user-constant branch leaves a real conductivity here.
                                        GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(2) = -1
                                        GlobalDeclarations.PipeObj(PipeIndex).WallDensityConstantData(2) = -1
                                        GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatConstantData(2) = -1
                                        ' The lookup key is the pipe's own material name.
                                        PropertyList = GlobalDeclarations.PipeObj(PipeIndex).Material
                                        ConductivitySource = condSourceEnum.condSourcePipe
                                        ' 0 means no entry of this name and source exists yet.
                                        ' AddItem then appends one, and its index is the new
                                        ' count. For example, with 3 entries already present, a
                                        ' new material becomes entry 4, and 4 is written to all
                                        ' three index arrays.
                                        SourceIndex = ConductivitySourceIndex(PropertyList, ConductivitySource)
                                        If SourceIndex = 0 Then
                                            ConductivitySource = condSourceEnum.condSourcePipe
                                            AddItem(PropertyList, ConductivitySource)
                                            SourceIndex = mvarNumMaterials
                                        End If
                                        ' One entry carries all three properties, so the same
                                        ' index goes into the conductivity, density and specific
                                        ' heat index arrays.
                                        GlobalDeclarations.PipeObj(PipeIndex).WallConductivityIndex(2) = SourceIndex
                                        GlobalDeclarations.PipeObj(PipeIndex).WallDensityIndex(2) = SourceIndex
                                        GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatIndex(2) = SourceIndex
                                    ' Other source types leave this layer's constant and index
                                    ' data as they were.
                                    Case Else   'This catches t(p), etc. user-entered fields (no data for them to check)
                                End Select
                            Else
                                GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(2) = -1
                                GlobalDeclarations.PipeObj(PipeIndex).WallDensityConstantData(2) = -1
                                GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatConstantData(2) = -1
                            End If
                        End With

                        ' Layers 3 to 5 follow the same pattern as layer 2, but they draw from the
                        ' custom insulation list.
                        For LayerIndex = 3 To 5
                            With .HTResistance(LayerIndex)
                                If .Applied <> 0 Then
                                    Select Case .ConductivitySourceType
                                        Case 0      'User-specified constant
                                            GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(LayerIndex) = .Conductivity * Units_Mod.Convert_To_Btu_p_hr_ft_R(GlobalDeclarations.PipeObj(PipeIndex).ConductivityUnits)
                                            AllDataOK = False
                                        Case 1      'Insulation material
                                            GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(LayerIndex) = -1
                                            GlobalDeclarations.PipeObj(PipeIndex).WallDensityConstantData(LayerIndex) = -1
                                            GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatConstantData(LayerIndex) = -1
                                            ' The name entered for the layer is the starting key;
                                            ' it may be replaced below by the pipe schedule's data
                                            ' set.
                                            PropertyList = .SolverConductivitySourceName
                                            With GlobalDeclarations.PipeObj(PipeIndex)
                                                ' Resolves the pipe's material, size and type names
                                                ' into library indexes; a zero index means that part
                                                ' did not resolve.
                                                Pipe_Mod.GetPipeMST(.Material, .Size, .MaterialType, PipeMaterialIndex, PipeSizeIndex, PipeTypeIndex)
                                            End With

                                            ' Only when material, size and type all resolve and the
                                            ' pipe schedule holds a data set of that name is the
                                            ' entered name swapped for the data set's insulation.
                                            ' Otherwise the entered name is looked up as is.
                                            If (PipeMaterialIndex > 0) And (PipeSizeIndex > 0) And (PipeTypeIndex > 0) Then
                                                PipeSchedule = ComponentData.PipeMaterialList(PipeMaterialIndex).PipeSize(PipeSizeIndex).PipeType(PipeTypeIndex)
                                                InsulationIndex = PipeSchedule.InsulationDataSetIndex(PropertyList, -1, True)
                                                If InsulationIndex > 0 Then PropertyList = PipeSchedule(InsulationIndex)
                                                ' Releases the local reference once the name has
                                                ' been taken from it.
                                                PipeSchedule = Nothing
                                            End If

                                            ' Insulation layers are keyed with the insulation
                                            ' source, so a pipe material of the same name is a
                                            ' different entry.
                                            ConductivitySource = condSourceEnum.condSourceInsulation
                                            SourceIndex = ConductivitySourceIndex(PropertyList, ConductivitySource)
                                            If SourceIndex = 0 Then
                                                ConductivitySource = condSourceEnum.condSourceInsulation
                                                AddItem(PropertyList, ConductivitySource)
                                                SourceIndex = mvarNumMaterials
                                            End If
                                            GlobalDeclarations.PipeObj(PipeIndex).WallConductivityIndex(LayerIndex) = SourceIndex
                                            GlobalDeclarations.PipeObj(PipeIndex).WallDensityIndex(LayerIndex) = SourceIndex
                                            GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatIndex(LayerIndex) = SourceIndex
                                        ' A void-space layer is looked up in the custom insulation
                                        ' list by its name, exactly like an insulation layer, so
                                        ' it gets property data only if an insulation of that name
                                        ' exists.
                                        Case 2      'Void space
                                            GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(LayerIndex) = -1
                                            GlobalDeclarations.PipeObj(PipeIndex).WallDensityIndex(LayerIndex) = -1
                                            GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatIndex(LayerIndex) = -1
                                            PropertyList = .SolverConductivitySourceName

                                            ConductivitySource = condSourceEnum.condSourceInsulation
                                            SourceIndex = ConductivitySourceIndex(PropertyList, ConductivitySource)
                                            If SourceIndex = 0 Then
                                                ConductivitySource = condSourceEnum.condSourceInsulation
                                                AddItem(PropertyList, ConductivitySource)
                                                SourceIndex = mvarNumMaterials
                                            End If
                                            GlobalDeclarations.PipeObj(PipeIndex).WallConductivityIndex(LayerIndex) = SourceIndex
                                            GlobalDeclarations.PipeObj(PipeIndex).WallDensityIndex(LayerIndex) = SourceIndex
                                            GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatIndex(LayerIndex) = SourceIndex
                                    End Select
                                Else
                                    ' An unused outer layer gets -1 in all three constant slots,
                                    ' like an unused wall layer.
                                    GlobalDeclarations.PipeObj(PipeIndex).WallConductivityConstantData(LayerIndex) = -1
                                    GlobalDeclarations.PipeObj(PipeIndex).WallDensityConstantData(LayerIndex) = -1
                                    GlobalDeclarations.PipeObj(PipeIndex).WallSpecificHeatConstantData(LayerIndex) = -1
                                End If
                            End With
                        Next
                    Else
                        ' Once adiabatic, the pipe no longer meets the model test above, so a
                        ' later SetupObj run skips it as well.
                        .HeatTransferModel = GlobalDeclarations.HT.Adiabatic
                    End If
                End If
            End With
        Next

    End Sub


    ''' <summary>
    ''' Linear search over entries 1 to mvarNumMaterials. It returns the first index whose source
    ''' type and name both match, or 0 when none does, which includes the case where no entry exists
    ''' yet. Names must be equal under the module's string comparison.
    ''' </summary>
    Private Function ConductivitySourceIndex(ByRef DBName As String, ByRef condSource As Integer) As Integer

        Dim MatIndex As Integer

        ConductivitySourceIndex = 0
        For MatIndex = 1 To mvarNumMaterials
            If (mvarMaterialType(MatIndex) = condSource) And (mvarDatabaseObjectName(MatIndex) = DBName) Then
                ConductivitySourceIndex = MatIndex
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Appends one entry for conductivityName and fills it in two passes: first conductivity, then
    ''' density and specific heat. Each pass resolves the library object again. The caller reads the
    ''' new entry's index from mvarNumMaterials afterwards.
    ''' </summary>
    Private Sub AddItem(ByRef conductivityName As String, ByRef condSource As Integer)

        Dim insMaterialIndex As Integer
        Dim PipeMaterialIndex As Integer
        Dim Prompt As String
        Dim PropertyIndex As Integer

        ' The count is raised first because every array below is sized to it, and the new entry's
        ' slot is this count.
        mvarNumMaterials = mvarNumMaterials + 1

        ' The first entry re-dimensions without Preserve. Because SetupObj reset the count to 0,
        ' this also discards any arrays left from an earlier SetupObj run.
        If mvarNumMaterials = 1 Then  'If this is the first material
            'Define the initial dimension
            ReDim mvarConductivityCurveFitType(mvarNumMaterials)
            ReDim mvarDensityCurveFitType(mvarNumMaterials)
            ReDim mvarSpecificHeatCurveFitType(mvarNumMaterials)
            ReDim mvarNumConductivityCurveFitConsts(mvarNumMaterials)
            ReDim mvarNumDensityCurveFitConsts(mvarNumMaterials)
            ReDim mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials)
            ' The upper bound 4 in the first dimension gives coefficient slots 0 to 4.
            ReDim mvarConductivityCurveFitConstant(4, mvarNumMaterials)
            ReDim mvarDensityCurveFitConstant(4, mvarNumMaterials)
            ReDim mvarSpecificHeatCurveFitConstant(4, mvarNumMaterials)
            ReDim mvarMaterialType(mvarNumMaterials)
            ReDim mvarDatabaseObjectName(mvarNumMaterials)
            ReDim mvarNativeTemperatureUnitsIndex(mvarNumMaterials)
            ReDim RawDataConductivity(mvarNumMaterials)
            ReDim RawDataDensity(mvarNumMaterials)
            ReDim RawDataSpecificHeat(mvarNumMaterials)
        Else                                'If this is not the first material
            ' Later entries keep all earlier slots and add one more at the end.
            ReDim Preserve mvarConductivityCurveFitType(mvarNumMaterials)
            ReDim Preserve mvarDensityCurveFitType(mvarNumMaterials)
            ReDim Preserve mvarSpecificHeatCurveFitType(mvarNumMaterials)
            ReDim Preserve mvarNumConductivityCurveFitConsts(mvarNumMaterials)
            ReDim Preserve mvarNumDensityCurveFitConsts(mvarNumMaterials)
            ReDim Preserve mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials)
            ' ReDim Preserve can resize only the last dimension of a multi-dimensional array,
            ' which is why the material index is the second dimension.
            ReDim Preserve mvarConductivityCurveFitConstant(4, mvarNumMaterials)
            ReDim Preserve mvarDensityCurveFitConstant(4, mvarNumMaterials)
            ReDim Preserve mvarSpecificHeatCurveFitConstant(4, mvarNumMaterials)
            ReDim Preserve mvarMaterialType(mvarNumMaterials)
            ReDim Preserve mvarDatabaseObjectName(mvarNumMaterials)
            ReDim Preserve mvarNativeTemperatureUnitsIndex(mvarNumMaterials)
            ReDim Preserve RawDataConductivity(mvarNumMaterials)
            ReDim Preserve RawDataDensity(mvarNumMaterials)
            ReDim Preserve RawDataSpecificHeat(mvarNumMaterials)
        End If

        ' The source type is stored before the lookup, so the entry keeps its type even when no
        ' library object matches the name.
        mvarMaterialType(mvarNumMaterials) = condSource
        Select Case condSource
            Case condSourceEnum.condSourcePipe
                ' A non-positive result means the name is not in the pipe material library. The
                ' slot then keeps default fit types of 0, and every property function returns 0
                ' for it.
                PipeMaterialIndex = DBCustom_Mod.GetMatNameIndex(conductivityName)
                If PipeMaterialIndex > 0 Then
                    With ComponentData.PipeMaterialList(PipeMaterialIndex)
                        mvarDatabaseObjectName(mvarNumMaterials) = .Name
                        ' In the library arrays, property slot 1 is conductivity, slot 0 is
                        ' density and slot 2 is specific heat. The same mapping is used throughout
                        ' this method.
                        mvarConductivityCurveFitType(mvarNumMaterials) = .CurveFitType(1)
                        mvarNativeTemperatureUnitsIndex(mvarNumMaterials) = SolveMod.GetTemperatureUnitsIndex(.TemperatureUnits)
                        Select Case mvarConductivityCurveFitType(mvarNumMaterials)
                            Case 1
                                mvarNumConductivityCurveFitConsts(mvarNumMaterials) = .NumCurveFitConsts(1)
                                If CommonStrings.UnitsExist(.PropertyUnits(1)) Then
                                    For PropertyIndex = 1 To mvarNumConductivityCurveFitConsts(mvarNumMaterials)
                                        ' PropertyIndex 1 to n maps to powers 0 to n-1. For
                                        ' example, library constants a0 and a1 with conversion
                                        ' factor f are stored as f*a0 and f*a1, so the sum in
                                        ' Conductivity gives f*(a0 + a1*T).
                                        mvarConductivityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = Units_Mod.Convert_To_Btu_p_hr_ft_R(.PropertyUnits(1)) * .CurveFitConstant(1, PropertyIndex - 1)
                                    Next
                                Else
                                    ' The message appears once per entry, not once per pipe,
                                    ' because later pipes using the same name reuse this entry
                                    ' through ConductivitySourceIndex.
                                    AllDataOK = False
                                    Prompt = "No thermal conductivity data exists for the " & .Name & " pipe material. Without this data, the heat transfer calculations will not be accurate. Please enter the appropriate values in the Pipe Material Library or in the pipes directly."
                                    Common_Mod.ShowMessage(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    'Set them to zero. That is, the pipe line is adiabatic.
                                    For PropertyIndex = 1 To mvarNumConductivityCurveFitConsts(mvarNumMaterials)
                                        ' With all constants at zero, the polynomial in
                                        ' Conductivity sums to 0, which is returned as zero
                                        ' conductivity.
                                        mvarConductivityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = 0
                                    Next
                                End If
                            Case 2
                                ' The library's raw data set is kept for table lookups and
                                ' prepared by SetupArraysInSolverUnits before
                                ' GetInterpolatedValueSolverUnits is used on it in Conductivity.
                                RawDataConductivity(mvarNumMaterials) = .RawDataSet
                                RawDataConductivity(mvarNumMaterials).SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                        End Select

                    End With
                End If
            Case condSourceEnum.condSourceInsulation
                ' The search compares each name exactly and has no Exit For, so if several custom
                ' insulations share the name, the last match's data overwrites the earlier ones.
                For insMaterialIndex = 1 To ComponentData.NumCustomInsulations
                    With ComponentData.CustomInsulationObj(insMaterialIndex)
                        If conductivityName = .Name Then
                            mvarDatabaseObjectName(mvarNumMaterials) = .Name
                            mvarConductivityCurveFitType(mvarNumMaterials) = .CurveFitType(1)
                            mvarNativeTemperatureUnitsIndex(mvarNumMaterials) = SolveMod.GetTemperatureUnitsIndex(.TemperatureUnits)
                            Select Case mvarConductivityCurveFitType(mvarNumMaterials)
                                Case 1
                                    mvarNumConductivityCurveFitConsts(mvarNumMaterials) = .NumCurveFitConsts(1)
                                    If CommonStrings.UnitsExist(.PropertyUnits(1)) Then
                                        For PropertyIndex = 1 To mvarNumConductivityCurveFitConsts(mvarNumMaterials)
                                            mvarConductivityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = Units_Mod.Convert_To_Btu_p_hr_ft_R(.PropertyUnits(1)) * .CurveFitConstant(1, PropertyIndex - 1)
                                        Next
                                    Else
                                        AllDataOK = False
                                        Prompt = "No thermal conductivity data exists for the " & .Name & " insulation material. Without this data, the heat transfer calculations will not be accurate. Please enter the appropriate values in the Insulation Material Library or in the pipes directly."
                                        Common_Mod.ShowMessage(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        'Set them to zero.
                                        For PropertyIndex = 1 To mvarNumConductivityCurveFitConsts(mvarNumMaterials)
                                            mvarConductivityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = 0
                                        Next
                                    End If
                                Case 2
                                    RawDataConductivity(mvarNumMaterials) = .RawDataSet
                                    RawDataConductivity(mvarNumMaterials).SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                            End Select
                        End If
                    End With
                Next
        End Select

        'Same for density...
        Select Case condSource
            ' Second pass for density and specific heat. The name and native temperature units are
            ' written again from the same library object.
            Case condSourceEnum.condSourcePipe
                PipeMaterialIndex = DBCustom_Mod.GetMatNameIndex(conductivityName)
                If PipeMaterialIndex > 0 Then
                    With ComponentData.PipeMaterialList(PipeMaterialIndex)
                        mvarDatabaseObjectName(mvarNumMaterials) = .Name
                        mvarDensityCurveFitType(mvarNumMaterials) = .CurveFitType(0)
                        mvarSpecificHeatCurveFitType(mvarNumMaterials) = .CurveFitType(2)
                        mvarNativeTemperatureUnitsIndex(mvarNumMaterials) = SolveMod.GetTemperatureUnitsIndex(.TemperatureUnits)
                        Select Case mvarDensityCurveFitType(mvarNumMaterials)
                            Case 1
                                mvarNumDensityCurveFitConsts(mvarNumMaterials) = .NumCurveFitConsts(0)
                                If CommonStrings.UnitsExist(.PropertyUnits(0)) Then
                                    For PropertyIndex = 1 To mvarNumDensityCurveFitConsts(mvarNumMaterials)
                                        ' Density constants are converted to lbm/ft3 before
                                        ' storage.
                                        mvarDensityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = Units_Mod.Convert_To_lbm_ft3(.PropertyUnits(0)) * .CurveFitConstant(0, PropertyIndex - 1)
                                    Next
                                Else
                                    AllDataOK = False
                                    Prompt = "No density data exists for the " & .Name & " pipe material. Without this data, transient heat transfer calculations will not be accurate. Please enter the appropriate values in the Pipe Material Library or in the pipes directly."
                                    Common_Mod.ShowMessage(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    'Set them to zero.
                                    For PropertyIndex = 1 To mvarNumDensityCurveFitConsts(mvarNumMaterials)
                                        mvarDensityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = 0
                                    Next
                                End If
                            Case 2
                                RawDataDensity(mvarNumMaterials) = .RawDataSet
                                RawDataDensity(mvarNumMaterials).SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                        End Select

                        ' The specific heat fit type is handled independently of the density fit
                        ' type, so one entry can mix polynomial and table data.
                        Select Case mvarSpecificHeatCurveFitType(mvarNumMaterials)
                            Case 1
                                mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials) = .NumCurveFitConsts(2)
                                If CommonStrings.UnitsExist(.PropertyUnits(2)) Then
                                    For PropertyIndex = 1 To mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials)
                                        ' Specific heat constants are converted to Btu/lbm-R.
                                        mvarSpecificHeatCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = Units_Mod.Convert_To_Btu_p_lbm_R(.PropertyUnits(2)) * .CurveFitConstant(2, PropertyIndex - 1)
                                    Next
                                Else
                                    AllDataOK = False
                                    Prompt = "No specific heat data exists for the " & .Name & " pipe material. Without this data, transient heat transfer calculations will not be accurate. Please enter the appropriate values in the Pipe Material Library or in the pipes directly."
                                    Common_Mod.ShowMessage(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    'Set them to zero.
                                    For PropertyIndex = 1 To mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials)
                                        mvarSpecificHeatCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = 0
                                    Next
                                End If
                            Case 2
                                RawDataSpecificHeat(mvarNumMaterials) = .RawDataSet
                                RawDataSpecificHeat(mvarNumMaterials).SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                        End Select

                    End With
                End If
            Case condSourceEnum.condSourceInsulation
                ' The same exact-name search as the conductivity pass, with the same rule that the
                ' last matching insulation wins.
                For insMaterialIndex = 1 To ComponentData.NumCustomInsulations
                    With ComponentData.CustomInsulationObj(insMaterialIndex)
                        If conductivityName = .Name Then
                            mvarDatabaseObjectName(mvarNumMaterials) = .Name
                            mvarDensityCurveFitType(mvarNumMaterials) = .CurveFitType(0)
                            mvarSpecificHeatCurveFitType(mvarNumMaterials) = .CurveFitType(2)
                            mvarNativeTemperatureUnitsIndex(mvarNumMaterials) = SolveMod.GetTemperatureUnitsIndex(.TemperatureUnits)
                            Select Case mvarDensityCurveFitType(mvarNumMaterials)
                                Case 1
                                    mvarNumDensityCurveFitConsts(mvarNumMaterials) = .NumCurveFitConsts(0)
                                    If CommonStrings.UnitsExist(.PropertyUnits(0)) Then
                                        For PropertyIndex = 1 To mvarNumDensityCurveFitConsts(mvarNumMaterials)
                                            mvarDensityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = Units_Mod.Convert_To_lbm_ft3(.PropertyUnits(0)) * .CurveFitConstant(0, PropertyIndex - 1)
                                        Next
                                    Else
                                        AllDataOK = False
                                        Prompt = "No density data exists for the " & .Name & " insulation material. Without this data, transient heat transfer calculations will not be accurate. Please enter the appropriate values in the Insulation Material Library or in the pipes directly."
                                        Common_Mod.ShowMessage(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        'Set them to zero.
                                        For PropertyIndex = 1 To mvarNumDensityCurveFitConsts(mvarNumMaterials)
                                            mvarDensityCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = 0
                                        Next
                                    End If
                                Case 2
                                    RawDataDensity(mvarNumMaterials) = .RawDataSet
                                    RawDataDensity(mvarNumMaterials).SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                            End Select

                            Select Case mvarSpecificHeatCurveFitType(mvarNumMaterials)
                                Case 1
                                    mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials) = .NumCurveFitConsts(2)
                                    If CommonStrings.UnitsExist(.PropertyUnits(2)) Then
                                        For PropertyIndex = 1 To mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials)
                                            mvarSpecificHeatCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = Units_Mod.Convert_To_Btu_p_lbm_R(.PropertyUnits(2)) * .CurveFitConstant(2, PropertyIndex - 1)
                                        Next
                                    Else
                                        AllDataOK = False
                                        Prompt = "No specific heat data exists for the " & .Name & " insulation material. Without this data, transient heat transfer calculations will not be accurate. Please enter the appropriate values in the Insulation Material Library or in the pipes directly."
                                        Common_Mod.ShowMessage(Prompt, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        'Set them to zero.
                                        For PropertyIndex = 1 To mvarNumSpecificHeatCurveFitConsts(mvarNumMaterials)
                                            mvarSpecificHeatCurveFitConstant(PropertyIndex - 1, mvarNumMaterials) = 0
                                        Next
                                    End If
                                Case 2
                                    RawDataSpecificHeat(mvarNumMaterials) = .RawDataSet
                                    RawDataSpecificHeat(mvarNumMaterials).SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                            End Select
                        End If
                    End With
                Next
        End Select

    End Sub


    ''' <summary>
    ''' Index must be an entry number from 1 to mvarNumMaterials, as written to
    ''' WallConductivityIndex by SetupObj. The polynomial sums c_k*T^k over the stored constants.
    ''' For example, constants 0.02 and 0.0001 at T = 100 give 0.02 + 0.01 = 0.03. The Single result
    ''' is returned boxed in an Object.
    ''' </summary>
    Friend Function Conductivity(ByRef Index As Integer, ByRef Temperature As Single) As Object

        Dim PropertyIndex As Integer
        Dim Cond As Single
        Dim T As Single

        ' T is the temperature in the material's native units, so both the fit and the table are
        ' evaluated in the units their data was entered in.
        T = SolveMod.GetTemperatureForProperty(Temperature, mvarNativeTemperatureUnitsIndex(Index))

        Select Case mvarConductivityCurveFitType(Index)
            Case 1      'Curve fit constants
                Cond = 0
                For PropertyIndex = 1 To mvarNumConductivityCurveFitConsts(Index)
                    ' PropertyIndex - 1 is both the coefficient slot and the power of T.
                    Cond = Cond + mvarConductivityCurveFitConstant(PropertyIndex - 1, Index) * T ^ (PropertyIndex - 1)
                Next
            Case 2      'Table lookup
                ' The table is interpolated at T, with fixed options passed to
                ' GetInterpolatedValueSolverUnits.
                Cond = RawDataConductivity(Index).GetInterpolatedValueSolverUnits(T, 1, True, 0, False, False, False)
        End Select

        ' Negative or zero results, including those from unrecognized fit types, are returned as
        ' 0, so callers never receive a negative conductivity.
        If Cond > 0 Then
            Return Cond
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Works like Conductivity, with one addition: fit type 0 returns the first stored constant as
    ''' a temperature-independent value.
    ''' </summary>
    Friend Function Density(ByRef Index As Integer, ByRef Temperature As Single) As Object

        Dim PropertyIndex As Integer
        Dim Dens As Single
        Dim T As Single

        T = SolveMod.GetTemperatureForProperty(Temperature, mvarNativeTemperatureUnitsIndex(Index))

        Select Case mvarDensityCurveFitType(Index)
            Case 0      'Single value
                Dens = mvarDensityCurveFitConstant(0, Index)   'SSG
            Case 1      'Curve fit constants
                Dens = 0
                For PropertyIndex = 1 To mvarNumDensityCurveFitConsts(Index)
                    Dens = Dens + mvarDensityCurveFitConstant(PropertyIndex - 1, Index) * T ^ (PropertyIndex - 1)
                Next
            Case 2      'Table lookup
                Dens = RawDataDensity(Index).GetInterpolatedValueSolverUnits(T, 1, True, 0, False, False, False)
        End Select

        ' Density is clamped at zero the same way as conductivity.
        If Dens > 0 Then
            Return Dens
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Works like Conductivity. There is no single-value case, so fit type 0 falls through and
    ''' returns 0.
    ''' </summary>
    Friend Function SpecificHeat(ByRef Index As Integer, ByRef Temperature As Single) As Object

        Dim PropertyIndex As Integer
        Dim Cp As Single
        Dim T As Single

        T = SolveMod.GetTemperatureForProperty(Temperature, mvarNativeTemperatureUnitsIndex(Index))

        Select Case mvarSpecificHeatCurveFitType(Index)
            Case 1      'Curve fit constants
                Cp = 0
                For PropertyIndex = 1 To mvarNumSpecificHeatCurveFitConsts(Index)
                    Cp = Cp + mvarSpecificHeatCurveFitConstant(PropertyIndex - 1, Index) * T ^ (PropertyIndex - 1)
                Next
            Case 2      'Table lookup
                Cp = RawDataSpecificHeat(Index).GetInterpolatedValueSolverUnits(T, 1, True, 0, False, False, False)
        End Select

        ' Specific heat is clamped at zero the same way as the other two properties.
        If Cp > 0 Then
            Return Cp
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Releases the raw data tables. Errors are ignored only while EXE_Mode is True; otherwise any
    ''' error raised during release propagates to the caller.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        Dim Index As Integer

        If GlobalDeclarations.EXE_Mode = True Then
            On Error Resume Next
        End If

        ' The loop starts at 1 because slot 0 of each table array is never filled.
        For Index = 1 To mvarNumMaterials
            RawDataConductivity(Index) = Nothing
            RawDataDensity(Index) = Nothing
            RawDataSpecificHeat(Index) = Nothing
        Next

        ' After releasing each element, the arrays themselves are dropped.
        RawDataConductivity = Nothing
        RawDataDensity = Nothing
        RawDataSpecificHeat = Nothing

    End Sub

End Class
