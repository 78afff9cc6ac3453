' Merges chosen properties of a source pipe into this pipe, where the checked rows of a C1FlexGrid
' edit grid make the choice. CopyDataFromGrid walks the rows in order and reads each row's item id
' from RowData. For each checked row it copies or combines the matching SourcePipe values, and
' grid combo choices decide whether bit sets and lists are replaced, merged or pruned. Material,
' size and type picks are only flagged in the loop and are resolved afterwards against
' PipeMaterialList through GetPipeMST. Rejected changes go to the error array and make the
' function return True, and LoadFlag is held True during the copy to suppress recalculation.
Option Strict Off
Option Explicit On

Partial Friend Class Pipe_Cls
    ''' <summary>
    ''' Returns True when at least one requested change was rejected or a consistency problem was
    ''' found, so True does not mean success. SourcePipe carries the values to apply and DataGrid
    ''' supplies the selection: a row is acted on only when its column-1 cell is checked. Heat
    ''' transfer resistance rows also use the column-2 cell data to say which layer they edit. Rows
    ''' are handled in grid order, so a later row sees properties already changed by an earlier one.
    ''' The error array is cleared on entry, so it then holds only this call's messages.
    ''' </summary>
    Friend Function CopyDataFromGrid(ByRef SourcePipe As Pipe_Cls, ByRef DataGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As Boolean
        'Copy data from the pipe list into the current pipe

        If EXE_Mode Then On Error Resume Next

        Dim rowIndx As Integer
        Dim ReLoadMST As Boolean
        ' Accumulates across all rows. It is set whenever a message is added to the error array or
        ' the MST consistency check fails, and it becomes the function result.
        Dim errorFlag As Boolean
        Dim Diam As Single
        Dim DiamToSmall As Boolean
        ' Set True when a source insulation layer takes its conductivity from the MST table but
        ' this pipe's material has no entry there. While True, the insulation-layer branches later
        ' in the same row leave layers 3 to 5 alone. It is reset to False before each check, so
        ' one row's failure does not carry into the next insulation row.
        Dim MaterialChange As Boolean
        Dim ErrorCode As Integer
        Dim ErrorString As String
        Dim NumCons As Integer
        Dim ConsName As String
        Dim ChangedMaterialFlag As Boolean
        Dim ChangedOtherFlag As Boolean
        ' Raised by the flow area and wetted perimeter rows so that IDChange runs once after the
        ' loop, not once per row.
        Dim IDChangeFlag As Boolean
        Dim idx As Integer
        Dim jdx As Integer
        ' Set only while handling the first-insulation row, when option 2 finds layer 3 already
        ' applied. The second- and third-insulation rows with option 2 then keep layers 4 and 5 as
        ' they are. It starts False, so those rows copy their layers if the first-insulation row
        ' is unchecked or comes after them in the grid.
        Dim OldHTResistanceFlag As Boolean

        ' Filled by GetPipeMST with indices into PipeMaterialList. A value of 0 is treated
        ' throughout as no matching material, size or type.
        Dim SourceMat As Integer 'Used for testing if a material name change feasible
        Dim SourceSize As Integer 'Used for testing if a material name change feasible
        Dim SourceType As Integer 'Used for testing if a material name change feasible

        ' MatFlag, SizeFlag and TypeFlag defer material, size and type changes until all rows are
        ' read, so the three names can be checked together as one PipeMaterialList entry. MatFlag
        ' is raised only for a source material other than "None", because a "None" material is
        ' copied at once together with its dimensions.
        Dim MatFlag As Boolean 'Indicates a material has changed
        Dim SizeFlag As Boolean 'Indicates a pipe size has changed
        Dim TypeFlag As Boolean 'Indicates a pipe type has changed
        ' Records that roughness was copied from the source during the loop, which stops the
        ' post-loop step from filling roughness defaults over it.
        Dim RoughnessFlag As Boolean 'Indicates the roughness has been set

        'Save existing load flag
        Dim oldload As Boolean = LoadFlag

        'Set load flag to avoid recalculations
        LoadFlag = True

        'Initialize flags
        ReLoadMST = False
        errorFlag = False
        MatFlag = False
        SizeFlag = False
        TypeFlag = False
        RoughnessFlag = False

        ' Snapshot of this pipe taken before any row is applied. It is copied back with
        ' CopyMeFromMST if the ReLoadMST consistency check reports an error, putting this pipe
        ' back to its state on entry.
        Dim PipeCopy As New Pipe_Cls 'Copy of the source pipe

        'Make a copy of this pipe so dialog changes are check against the original values
        PipeCopy.CopyMeFromMST(Me, False)

        'Clear design alert indicators
        ChangedMaterialFlag = False
        ChangedOtherFlag = False
        IDChangeFlag = False 'Used to know when the pipe ID value has changed

        'Clear the error string array
        ClearErrorArray()

        'Save the parameters from the source pipe
        With SourcePipe

            'Update data from the grid
            For rowIndx = 0 To DataGrid.Rows - 1

                'Copy items that have a CheckState = Checked (Displayed in the dialog with a checkbox used for selection)
                If DataGrid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpChecked, rowIndx, 1) = C1.Win.C1FlexGrid.Classic.CellCheckedSettings.flexChecked Then

                    ' Each grid row stores its pipelistItems id in RowData. Inside the With block,
                    ' names with a leading dot read SourcePipe and bare names read or write this
                    ' pipe. An id that matches no Case leaves the pipe unchanged for that row.
                    Select Case DataGrid.RowData(rowIndx)

                        Case pipelistItems.pipelistName
                            ' The name is overwritten outright, with no merge option.
                            Name = .Name

                        Case pipelistItems.pipelistShow
                            'Change the data properties of the object
                            Dim isNumberShown As Boolean = .IsTextShownOnWksp(1)
                            Dim isNameShown As Boolean = .IsTextShownOnWksp(2)
                            Dim isSizeShown As Boolean = .IsTextShownOnWksp(4)
                            Dim isScheduleShown As Boolean = .IsTextShownOnWksp(8)

                            'Change the data properties of the object
                            Select Case CommonStrings.GetGEPipeGridComboListEnum(gePipeShowOnWorkspaceComboText)

                                'Replaces the dialog settings with those from the grid
                                Case geDialComboEnum.DialRadioReplaceCombo
                                    ' Replace takes the source's whole ShowNameNum value,
                                    ' including any bits beyond the four labels handled by the
                                    ' other branches.
                                    ShowNameNum = .ShowNameNum

                                    'Modifies the dialog setting with those from the grid
                                Case geDialComboEnum.DialRadioModifyCombo

                                    'Turn on the diagram names indicated by the dialog
                                    If isNumberShown Then CommonNumbers.PutBit(1, 1, ShowNameNum)
                                    ' Modify only turns bits on. A source showing number and size
                                    ' (masks 1 and 4) sets positions 1 and 3 in this pipe's
                                    ' ShowNameNum and leaves positions 2 and 4 as they were.
                                    If isNameShown Then CommonNumbers.PutBit(1, 2, ShowNameNum)
                                    If isSizeShown Then CommonNumbers.PutBit(1, 3, ShowNameNum)
                                    If isScheduleShown Then CommonNumbers.PutBit(1, 4, ShowNameNum)

                                    'Removes the dialog settings with those from the grid
                                Case geDialComboEnum.DialRadioRemoveCombo

                                    ' Remove mirrors Modify: each label the source shows is turned
                                    ' off here, and labels the source does not show keep their
                                    ' current state. A source showing only the name (mask 2)
                                    ' clears position 2 alone.
                                    If isNumberShown Then CommonNumbers.PutBit(0, 1, ShowNameNum)
                                    If isNameShown Then CommonNumbers.PutBit(0, 2, ShowNameNum)
                                    If isSizeShown Then CommonNumbers.PutBit(0, 3, ShowNameNum)
                                    If isScheduleShown Then CommonNumbers.PutBit(0, 4, ShowNameNum)

                            End Select
                        Case pipelistItems.pipelistSpecial
                            SpecialCondition = .SpecialCondition

                        Case pipelistItems.pipelistMaterial
                            ChangedMaterialFlag = True

                            ''Check if the selected material is feasible, before changing the name                    
                            If .Material = "None" Then

                                ' A source material of "None" marks a user-defined pipe with no
                                ' MST entry. Its size, type, geometry, ID and both non-cylinder
                                ' dimensions with their units are therefore copied straight
                                ' across. Any other material only raises MatFlag and is validated
                                ' against PipeMaterialList after the loop.
                                Material = .Material
                                Size = .Size
                                MaterialType = .MaterialType
                                Geometry = .Geometry
                                ID = .ID
                                IDUnits = .IDUnits
                                NonCylinderDimension1 = .NonCylinderDimension1
                                NonCylinderDimension1Units = .NonCylinderDimension1Units
                                NonCylinderDimension2 = .NonCylinderDimension2
                                NonCylinderDimension2Units = .NonCylinderDimension2Units

                            Else
                                MatFlag = True
                            End If

                            'Set flag on for Roughness. 5/18/2011
                            If RoughnessDB <> "None" Then
                                ' The test reads this pipe's own RoughnessDB, not the source's.
                                ' Roughness follows the material row only when this pipe already
                                ' has a roughness database other than "None". RoughnessFlag then
                                ' stops the post-loop default from replacing these values.
                                RoughnessFlag = True
                                RoughnessDB = .RoughnessDB
                                RoughnessType = .RoughnessType
                                Roughness = .Roughness
                                RoughnessUnits = .RoughnessUnits
                            End If
                        Case pipelistItems.pipelistGeometry
                            ' Geometry, ID and the duct dimensions are applied only for a
                            ' user-defined pipe. The check reads this pipe's Material at the
                            ' moment the row is reached, so an earlier material row that switched
                            ' the pipe to "None" lets these rows apply.
                            If Material = "None" Then
                                Geometry = .Geometry
                            End If
                        Case pipelistItems.pipelistID
                            If Material = "None" Then
                                ID = .ID
                                IDUnits = .IDUnits
                            End If

                        Case pipelistItems.pipelistDuctWidth
                            If Material = "None" Then
                                ' Duct width and height fill NonCylinderDimension1 and
                                ' NonCylinderDimension2 respectively. The flow area and wetted
                                ' perimeter rows write the same two fields, so whichever of these
                                ' rows comes last in the grid wins.
                                NonCylinderDimension1 = .NonCylinderDimension1
                                NonCylinderDimension1Units = .NonCylinderDimension1Units
                            End If

                        Case pipelistItems.pipelistDuctHeight
                            If Material = "None" Then
                                NonCylinderDimension2 = .NonCylinderDimension2
                                NonCylinderDimension2Units = .NonCylinderDimension2Units
                            End If
                        Case pipelistItems.pipelistFlowArea
                            If Material = "None" Then
                                NonCylinderDimension1 = .NonCylinderDimension1
                                NonCylinderDimension1Units = .NonCylinderDimension1Units
                                ' Flow area and wetted perimeter reuse the non-cylinder dimension
                                ' fields and raise IDChangeFlag. IDChange then runs a single time
                                ' after every row has been read.
                                IDChangeFlag = True
                            End If
                        Case pipelistItems.pipelistWetPerimiter
                            If Material = "None" Then
                                NonCylinderDimension2 = .NonCylinderDimension2
                                NonCylinderDimension2Units = .NonCylinderDimension2Units
                                IDChangeFlag = True
                            End If
                        Case pipelistItems.pipelistSize
                            ' Size and type are only flagged here. Their values and the dimensions
                            ' that go with them are taken from PipeMaterialList after the loop.
                            SizeFlag = True
                        Case pipelistItems.pipelistType
                            TypeFlag = True

                        Case pipelistItems.pipelistLength
                            ' The length profile is rebuilt rather than merged. Segments are
                            ' cleared, units and begin elevation are copied, then each source
                            ' segment is added in order with its length and end elevation. A
                            ' source with zero segments leaves this pipe with none.
                            ClearAllLengthSegments()
                            LengthUnits = .LengthUnits
                            ElevationUnits = .ElevationUnits
                            BeginElevation = .BeginElevation
                            For idx = 1 To .NumLengthSegments
                                AddLengthSegment(.LengthSegmentLength(idx), .LengthSegmentEndElev(idx))
                            Next

                        Case pipelistItems.pipelistIsJctConnector
                            isJctConnector = .isJctConnector
                            ' The flag is read back from this pipe after assignment. A junction
                            ' connector gets constant transient output, and its model-data and
                            ' output visibility come from the MDPref and OutputData
                            ' ShowJctConnectors settings before SetPipeAsJunctionConnector runs.
                            If isJctConnector Then
                                TransientOutputType = TransientOutputTypeEnum.optTransientOutputTypeConstant
                                If MDPref.ShowJctConnectors Then
                                    ShowInModelData = OnOffEnum.optOn
                                Else
                                    ShowInModelData = OnOffEnum.optOff
                                End If
                                If OutputData.ShowJctConnectors Then
                                    ShowInOutput = OnOffEnum.optOn
                                Else
                                    ShowInOutput = OnOffEnum.optOff
                                End If
                                SetPipeAsJunctionConnector()
                            Else
                                ' Clearing the connector flag makes the pipe visible in both model
                                ' data and output again, whatever the preference settings.
                                ShowInModelData = OnOffEnum.optOn
                                ShowInOutput = OnOffEnum.optOn
                            End If

                        Case pipelistItems.pipelistUseTemperatureOverride

                            ' The override flag, value and units are copied as one set, so an
                            ' override that is switched off still carries the source's stored
                            ' temperature and units.
                            UseTemperatureOverride = .UseTemperatureOverride
                            TemperatureOverride = .TemperatureOverride
                            TemperatureOverrideUnits = .TemperatureOverrideUnits

                        Case pipelistItems.pipelistRoughness
                            'Set flag on for Roughness.
                            RoughnessFlag = True

                            ' Unlike the material row, this row copies all four roughness fields
                            ' without looking at this pipe's current roughness database.
                            RoughnessDB = .RoughnessDB
                            RoughnessType = .RoughnessType
                            Roughness = .Roughness
                            RoughnessUnits = .RoughnessUnits

                        Case pipelistItems.pipelistPipeColor
                            PipeColor = .PipeColor

                        Case pipelistItems.pipelistPipeThickness
                            PipeThickness = .PipeThickness

                        Case pipelistItems.pipelistLosses

                            ' Equivalent-length mode copies the source's units, total length, type
                            ' count and table quantities in place of any merge. Otherwise
                            ' ShowEquivalentLengths is cleared and the losses combo decides how
                            ' loss data is combined.
                            If .ShowEquivalentLengths = True Then
                                'Combine equivalent length data
                                ShowEquivalentLengths = True
                                EquivLengthUnits = .EquivLengthUnits
                                PipeTotalEquivLengthFeet = .PipeTotalEquivLengthFeet
                                NumberOfEquivLengthTypes = .NumberOfEquivLengthTypes
                                ' The table is walked at fixed indices 0 to 7, independent of
                                ' NumberOfEquivLengthTypes.
                                For idx = 0 To 7
                                    PipeEquivLengthTableQuantities(idx) = .PipeEquivLengthTableQuantities(idx)
                                Next
                            Else
                                ShowEquivalentLengths = False

                                'Combine loss data 
                                Select Case CommonStrings.GetGEPipeGridComboListEnum(gePipeLossesComboText)

                                    'Replace loss data with that from the dialog
                                    Case geDialComboEnum.DialRadioReplaceCombo
                                        ' Replace copies both the loss data and its display
                                        ' string, so the two stay in step.
                                        Losses = .Losses
                                        PipeLossString = .PipeLossString

                                        'Combine dialog losses with those from the grid
                                    Case geDialComboEnum.DialRadioModifyCombo
                                        ' Modify and Remove are given the source's PipeIndex
                                        ' rather than the pipe object itself.
                                        CombineLossesFromPipe(SourcePipe.PipeIndex)

                                        'Remove dialog losses from those in the grid
                                    Case geDialComboEnum.DialRadioRemoveCombo
                                        RemoveLossesFromPipe(SourcePipe.PipeIndex)
                                    Case Else
                                        ' An unrecognised combo value writes a log entry and
                                        ' leaves the losses untouched.
                                        WriteLog()
                                End Select
                            End If

                        Case pipelistItems.pipelistDesignFactor
                            ' Only the diaInput slot of the indexed DesignFactor property is
                            ' copied.
                            DesignFactor(diaChangeEnum.diaInput) = .DesignFactor(diaChangeEnum.diaInput)

                        Case pipelistItems.pipelistDesignFactorLoss
                            DesignFactorLosses = .DesignFactorLosses

                        Case pipelistItems.pipelistDesignFactorHeatTransfer
                            DesignFactorHeatTransfer = .DesignFactorHeatTransfer

                        Case pipelistItems.pipelistNumParallelPipes
                            NumParallelPipes = .NumParallelPipes

                        Case pipelistItems.pipelistScalingFactor
                            ' As with the design factor, only the diaInput slot of ScalingFactor
                            ' is copied.
                            ScalingFactor(diaChangeEnum.diaInput) = .ScalingFactor(diaChangeEnum.diaInput)

                        Case pipelistItems.pipelistPartialFull
                            PartialFullPct = .PartialFullPct

                        Case pipelistItems.pipelistReferencePressure
                            ' Type, value, units and location of the reference pressure are copied
                            ' together as one set.
                            ReferencePressureType = .ReferencePressureType
                            ReferencePressure = .ReferencePressure
                            ReferencePressureUnits = .ReferencePressureUnits
                            ReferencePressureLocation = .ReferencePressureLocation

                        Case pipelistItems.pipelistSysProps, pipelistItems.pipelistSysPropPress, pipelistItems.pipelistSysPropDen,
                            pipelistItems.pipelistSysPropVisc, pipelistItems.pipelistSysPropVP, pipelistItems.pipelistHTModel,
                            pipelistItems.pipelistSysPropU, pipelistItems.pipelistSysPropHCoef, pipelistItems.pipelistAmbTemp,
                            pipelistItems.pipelistSysPropBulkMod, pipelistItems.pipelistHeatFlux, pipelistItems.pipelistHeatTrace

                            ' The outer Case groups the system-property and heat-transfer rows.
                            ' This inner Select branches again on the same RowData id to pick the
                            ' fields to copy, and an id with no inner Case makes no change.
                            Select Case DataGrid.RowData(rowIndx)

                                'Heat transfer model changes
                                Case pipelistItems.pipelistHTModel
                                    'Only update if the model value is different
                                    'Only update if the new model is Isothermal or Convective
                                    If HeatTransferModel <> .HeatTransferModel And (.HeatTransferModel = HT.Convection Or .HeatTransferModel = HT.Convection_HeatFlux Or .HeatTransferModel = HT.Convection_HeatTrace Or .HeatTransferModel = HT.BuriedPipe) Then

                                        'Change the heat transfer model
                                        HeatTransferModel = .HeatTransferModel

                                        'Update the heat transfer resistance for all insulation
                                        mvarHTResistance(1).CopyMeFrom(.HTResistance(1))
                                        ' Layers 1 to 6 are all replaced from the source, together
                                        ' with U, conductivity and thickness units, so the new
                                        ' model starts from the source's full resistance stack.
                                        ' This runs only when the source model differs from this
                                        ' pipe's and is Convection, Convection_HeatFlux,
                                        ' Convection_HeatTrace or BuriedPipe. Any other source
                                        ' model leaves this row without effect.
                                        mvarHTResistance(2).CopyMeFrom(.HTResistance(2))
                                        mvarHTResistance(3).CopyMeFrom(.HTResistance(3))
                                        mvarHTResistance(4).CopyMeFrom(.HTResistance(4))
                                        mvarHTResistance(5).CopyMeFrom(.HTResistance(5))
                                        mvarHTResistance(6).CopyMeFrom(.HTResistance(6))

                                        ' Units are copied with the layers so the copied
                                        ' conductivities, thicknesses and coefficients stay paired
                                        ' with the units they were stored in.
                                        U_Units = .U_Units

                                        'Update the heat transfer units based on the heat transfer model
                                        ConductivityUnits = .ConductivityUnits
                                        ThicknessUnits = .ThicknessUnits

                                        ' Only the extra input the new model uses is copied.
                                        ' Convection_HeatFlux takes the heat flux.
                                        ' Convection_HeatTrace takes the trace type plus either
                                        ' the flux or the power per length and turns per length,
                                        ' depending on the source TraceType.
                                        If .HeatTransferModel = HT.Convection_HeatFlux Then
                                            ''Update the heat flux value
                                            HeatFluxWithConvection = .HeatFluxWithConvection
                                            HeatFluxWithConvectionUnits = .HeatFluxWithConvectionUnits
                                        ElseIf .HeatTransferModel = HT.Convection_HeatTrace Then
                                            ''Update the heat trace value
                                            TraceType = .TraceType
                                            If .TraceType = TraceTypeEnum.Flux Then
                                                HeatFluxWithConvection = .HeatFluxWithConvection
                                                HeatFluxWithConvectionUnits = .HeatFluxWithConvectionUnits
                                            Else
                                                PowerPerLen = .PowerPerLen
                                                PowerPerLenUnits = .PowerPerLenUnits
                                                NumTurnsPerLen = .NumTurnsPerLen
                                                NumTurnsPerLenUnits = .NumTurnsPerLenUnits
                                            End If
                                        End If
                                    End If

                                    'Ambient temperature changes
                                Case pipelistItems.pipelistAmbTemp

                                    'Check that the case flow is not isothermal or friction-heat flux
                                    If (HeatTransferModel = HT.HeatFlux) Or (HeatTransferModel = HT.FixedHeatRate) Then
                                        ' Ambient temperature is refused under the HeatFlux and
                                        ' FixedHeatRate models. The message goes to the error
                                        ' array and the row changes nothing.
                                        mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & _
                                            ", Ambient Temperature changes were not applied because neither the Isothermal nor Convective heat transfer models were set."
                                        'Add error string to the error string array
                                        AddStringToErrorArray(mvarErrorString)
                                        errorFlag = True
                                    Else
                                        'Add values to the pipe
                                        AmbientTemperature = .AmbientTemperature
                                        AmbientTemperatureUnits = .AmbientTemperatureUnits
                                    End If

                                Case pipelistItems.pipelistSysPropU
                                    If Not (HeatTransferModel = HT.HeatFlux) And Not (HeatTransferModel = HT.FixedHeatRate) Then
                                        ' This is the opposite case to ambient temperature: U is
                                        ' applied only under HeatFlux or FixedHeatRate, and any
                                        ' other model records an error instead.
                                        mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & _
                                            ", Heat flux/rate changes were not applied because the Constant Heat Flux/Rate heat transfer model was not set."
                                        'Add error string to the error string array
                                        AddStringToErrorArray(mvarErrorString)
                                        errorFlag = True
                                    Else
                                        'Add values to the pipe
                                        U_Units = "None"
                                        ' U_Units is set to "None" before U is written and
                                        ' receives the source units afterwards. U is therefore
                                        ' assigned while no units are in place, and the units are
                                        ' attached last, so keep these three steps in this order.
                                        U = .U
                                        U_Units = .U_Units
                                    End If

                                Case pipelistItems.pipelistHeatFlux
                                    ' The heat flux and heat trace rows both copy the convection
                                    ' heat flux value and units, without checking the current heat
                                    ' transfer model.
                                    HeatFluxWithConvection = .HeatFluxWithConvection
                                    HeatFluxWithConvectionUnits = .HeatFluxWithConvectionUnits

                                Case pipelistItems.pipelistHeatTrace
                                    HeatFluxWithConvection = .HeatFluxWithConvection
                                    HeatFluxWithConvectionUnits = .HeatFluxWithConvectionUnits

                                Case pipelistItems.pipelistTraceType
                                    TraceType = .TraceType

                                Case pipelistItems.pipelistPowerPerLen
                                    PowerPerLen = .PowerPerLen
                                    PowerPerLenUnits = .PowerPerLenUnits

                                Case pipelistItems.pipelistNumTurnsPerLen
                                    NumTurnsPerLen = .NumTurnsPerLen
                                    NumTurnsPerLenUnits = .NumTurnsPerLenUnits

                            End Select

                        Case pipelistItems.pipelistInsulationType, pipelistItems.pipelistInsulationSource,
                            pipelistItems.pipelistInsulationThickness
                            MaterialChange = False 'Set on when can't determine what insulation value to use.

                            'Get an opportunity to repopulate the pipe insulation data
                            'Always read the pipe's MST values to get the material index

                            If .HTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.MST Then
                                ' The three insulation rows share one gate. When the source's
                                ' layer 3 takes its conductivity from MST, this pipe's current
                                ' material, size and type must resolve in the MST table. Otherwise
                                ' an error is logged and MaterialChange blocks the copy.
                                Call GetPipeMST(Material, Size, MaterialType, SourceMat, SourceSize, SourceType)
                                If SourceMat = 0 Then
                                    mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & _
                                        ", Insulation data changes were not applied because the pipe has no material defined."
                                    'Add error string to the error string array
                                    AddStringToErrorArray(mvarErrorString)
                                    errorFlag = True
                                    MaterialChange = True
                                End If
                            End If

                            If MaterialChange = False Then

                                ' Once the gate passes, the heat transfer model is taken from the
                                ' source without the convective-model test used by the model row.
                                ' Layers 1, 2 and 6 and layer 3's Applied state are copied before
                                ' the row-specific field.
                                HeatTransferModel = .HeatTransferModel

                                mvarHTResistance(3).Applied = .HTResistance(3).Applied
                                mvarHTResistance(1).CopyMeFrom(.HTResistance(1))
                                mvarHTResistance(2).CopyMeFrom(.HTResistance(2))
                                mvarHTResistance(6).CopyMeFrom(.HTResistance(6))

                                Select Case DataGrid.RowData(rowIndx)

                                    Case pipelistItems.pipelistInsulationType
                                        mvarHTResistance(3).InternalResistanceFlag = .HTResistance(3).InternalResistanceFlag

                                    Case pipelistItems.pipelistInsulationSource
                                        ' An MST conductivity source brings its name, layer 3
                                        ' thickness and thickness units with it. A user source
                                        ' copies only the source type and name and keeps this
                                        ' pipe's thickness.
                                        If .HTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.MST Then
                                            mvarHTResistance(3).ConductivitySourceType = .HTResistance(3).ConductivitySourceType
                                            mvarHTResistance(3).ConductivitySourceName = .HTResistance(3).ConductivitySourceName
                                            mvarHTResistance(3).Thickness = .HTResistance(3).Thickness
                                            ThicknessUnits = .ThicknessUnits
                                        Else
                                            mvarHTResistance(3).ConductivitySourceType = .HTResistance(3).ConductivitySourceType
                                            mvarHTResistance(3).ConductivitySourceName = .HTResistance(3).ConductivitySourceName
                                        End If

                                    Case pipelistItems.pipelistInsulationThickness
                                        ' Thickness and units are copied as a pair. The other
                                        ' layers' thicknesses are not rescaled in this row, unlike
                                        ' in the resistance rows.
                                        mvarHTResistance(3).Thickness = .HTResistance(3).Thickness
                                        ThicknessUnits = .ThicknessUnits

                                End Select
                            End If

                        Case pipelistItems.pipelistHTResistance

                            'Get an opportunity to repopulate the pipe insulation data
                            If (HeatTransferModel <> HT.Convection And HeatTransferModel <> HT.Convection_HeatFlux And HeatTransferModel <> HT.Convection_HeatTrace And HeatTransferModel <> HT.BuriedPipe) Then
                                ' Resistance edits require one of the four convective models on
                                ' this pipe. Under any other model the row only records an error.
                                mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & _
                                    ", Heat transfer resistance data changes were not applied because the Convective heat transfer model was not set."
                                'Add error string to the error string array
                                AddStringToErrorArray(mvarErrorString)
                                errorFlag = True
                            Else
                                ' Column 2 of a resistance row holds a geEditGridComboBoxesEnum
                                ' value naming the layer it edits. Each layer has its own combo
                                ' text, read through GetGEPipeGridComboListEnum.
                                Select Case DataGrid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpData, rowIndx, 2)

                                    Case geEditGridComboBoxesEnum.gePipeHTInsulation1Combo, geEditGridComboBoxesEnum.gePipeHTInsulation2Combo, geEditGridComboBoxesEnum.gePipeHTInsulation3Combo

                                        'Get an opportunity to repopulate the pipe insulation data
                                        'Always read the pipe's MST values to get the material index
                                        MaterialChange = False
                                        ' Layers 3 to 5 are the three insulation layers. Every one
                                        ' of them sourced from MST needs this pipe's material to
                                        ' resolve, and any failure leaves MaterialChange True for
                                        ' the insulation cases in the next Select.
                                        For idx = 3 To 5
                                            If .HTResistance(idx).ConductivitySourceType = ConductivitySourceTypeEnum.MST Then
                                                Call GetPipeMST(Material, Size, MaterialType, SourceMat, SourceSize, SourceType)
                                                If SourceMat = 0 Then
                                                    mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & _
                                                        ", Insulation data changes were not applied because the pipe has no material defined."
                                                    'Add error string to the error string array
                                                    AddStringToErrorArray(mvarErrorString)
                                                    errorFlag = True
                                                    MaterialChange = True
                                                End If
                                            End If
                                        Next

                                End Select

                                ' ResistanceGeometry and the model-specific heat flux or trace
                                ' inputs are copied for every resistance row that passes the model
                                ' check, whichever layer that row edits.
                                ResistanceGeometry = .ResistanceGeometry

                                'Add values based on the heat transfer model (Can be left on from the last dialog)
                                If HeatTransferModel = HT.Convection_HeatFlux Then
                                    ''Update the heat flux value
                                    HeatFluxWithConvection = .HeatFluxWithConvection
                                    HeatFluxWithConvectionUnits = .HeatFluxWithConvectionUnits
                                ElseIf HeatTransferModel = HT.Convection_HeatTrace Then
                                    ''Update the heat trace value
                                    TraceType = .TraceType
                                    If .TraceType = TraceTypeEnum.Flux Then
                                        HeatFluxWithConvection = .HeatFluxWithConvection
                                        HeatFluxWithConvectionUnits = .HeatFluxWithConvectionUnits
                                    Else
                                        PowerPerLen = .PowerPerLen
                                        PowerPerLenUnits = .PowerPerLenUnits
                                        NumTurnsPerLen = .NumTurnsPerLen
                                        NumTurnsPerLenUnits = .NumTurnsPerLenUnits
                                    End If
                                End If

                                'Update grid and insulation data types
                                Select Case DataGrid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpData, rowIndx, 2)

                                    ' For the internal film (layer 1), option 1 copies the whole
                                    ' layer. The convection-adjust option copies source type and
                                    ' coefficient and may rescale layer 6. The apply option
                                    ' switches the layer on, and the ratio option copies only the
                                    ' area ratio.
                                    Case geEditGridComboBoxesEnum.gePipeHTFluidInternalCombo
                                        'Internal convective changes
                                        If GetGEPipeGridComboListEnum(gePipeHTFluidInternalComboText) = 1 Then
                                            mvarHTResistance(1).CopyMeFrom(.HTResistance(1))

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTFluidInternalComboText) = geDialComboEnum.DialFlxConvAdjCombo Then
                                            'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                            'user entered conductivity and the new insulation conductivity
                                            mvarHTResistance(1).ConductivitySourceType = .HTResistance(1).ConductivitySourceType
                                            mvarHTResistance(1).ConvectionCoeff = .HTResistance(1).ConvectionCoeff
                                            '8/23/2010 Only reset U value if the user hasn't manually over ridden it
                                            If U_Units <> .U_Units And .HTResistance(1).ConductivitySourceType = ConductivitySourceTypeEnum.MST Then
                                                'Change convective coefficient for external insulation
                                                Dim Alpha As Single = mvarHTResistance(6).ConvectionCoeff
                                                ' Layer 6's coefficient is moved to the new U units
                                                ' only when the units differ and the source layer 1
                                                ' is MST-sourced. The value passes through
                                                ' Btu/hr-ft2-R: 2.0 with a to-factor of 0.5 becomes
                                                ' 1.0, and a from-factor of 5.678 then gives 5.678.
                                                mvarHTResistance(6).ConvectionCoeff = Alpha * Convert_To_Btu_p_hr_ft2_R(U_Units) * Convert_From_Btu_p_hr_ft2_R(.U_Units)
                                                U_Units = .U_Units
                                            End If
                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTFluidInternalComboText) = geDialComboEnum.DialChkInsulationApply Then
                                            ' Apply only switches the layer on and leaves its
                                            ' other values unchanged.
                                            mvarHTResistance(1).Applied = OnOffEnum.optOn

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTFluidInternalComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                            mvarHTResistance(1).HTAreaRatio = .HTResistance(1).HTAreaRatio

                                        End If

                                    ' For the pipe wall (layer 2), option 1 replaces the layer and
                                    ' moves other layers' thicknesses and user-entered
                                    ' conductivities into the source's units. Option 10 copies the
                                    ' conductivity source, and the thickness option copies layer
                                    ' 2's thickness. Apply and ratio behave as for the internal
                                    ' film.
                                    Case geEditGridComboBoxesEnum.gePipeHTPipeWallCombo
                                        'Pipe wall changes
                                        If GetGEPipeGridComboListEnum(gePipeHTPipeWallComboText) = 1 Then

                                            'Update heat transfer resistance
                                            mvarHTResistance(2).CopyMeFrom(.HTResistance(2))

                                            'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                            'user entered conductivity and the new insulation conductivity
                                            'Convert to the units from the dialog to those of the user's units
                                            'Adjust the thicknesses of all the heat resistances
                                            If ThicknessUnits <> .ThicknessUnits Then
                                                'Check if zero, to avoid divide by zero error
                                                If ThicknessUnits <> "None" Then
                                                    'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                    mvarHTResistance(3).Thickness = mvarHTResistance(3).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    ' Each thickness goes through feet. A layer
                                                    ' thickness of 2 in units whose to-feet factor is
                                                    ' 1/12 becomes 0.1667 ft, which is then multiplied
                                                    ' by the from-feet factor of the new units. With old
                                                    ' units of "None" the values stay unscaled, but the
                                                    ' new units are still adopted.
                                                    mvarHTResistance(4).Thickness = mvarHTResistance(4).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    mvarHTResistance(5).Thickness = mvarHTResistance(5).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                End If
                                                ThicknessUnits = .ThicknessUnits
                                            End If
                                            'Adjust the conductivities of all the heat resistances
                                            If ConductivityUnits <> .ConductivityUnits Then
                                                If ConductivityUnits <> "None" Then
                                                    ' Only layers with a User conductivity source are
                                                    ' rescaled, and MST-sourced conductivities stay as
                                                    ' stored. The edited layer 2 is skipped because its
                                                    ' values were copied already in the source units.
                                                    If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    ' Layer 6 conductivity is converted only under the
                                                    ' BuriedPipe model.
                                                    If HeatTransferModel = HT.BuriedPipe Then
                                                        mvarHTResistance(6).Conductivity = mvarHTResistance(6).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                End If
                                                ConductivityUnits = .ConductivityUnits
                                            End If

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTPipeWallComboText) = 10 Then

                                            'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                            'user entered conductivity and the new insulation conductivity
                                            mvarHTResistance(2).ConductivitySourceType = .HTResistance(2).ConductivitySourceType
                                            ' Option 10 switches the conductivity source. A User
                                            ' source takes the source's conductivity value, and
                                            ' any other source takes its name; the remaining user
                                            ' conductivities are then moved to the new units.
                                            If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                mvarHTResistance(2).Conductivity = .HTResistance(2).Conductivity
                                            Else
                                                mvarHTResistance(2).ConductivitySourceName = .HTResistance(2).ConductivitySourceName
                                            End If
                                            'Adjust the conductivities of all the heat resistances
                                            If ConductivityUnits <> .ConductivityUnits Then
                                                If ConductivityUnits <> "None" Then
                                                    If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                End If
                                                ConductivityUnits = .ConductivityUnits
                                            End If
                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTPipeWallComboText) = geDialComboEnum.DialCmbPipeThicknessCombo Then
                                            ' Only layer 2's thickness is taken. Layers 3 to 5 are
                                            ' rescaled because all layers share the single
                                            ' ThicknessUnits value.
                                            mvarHTResistance(2).Thickness = .HTResistance(2).Thickness
                                            'Adjust the thicknesses of all the heat resistances
                                            If ThicknessUnits <> .ThicknessUnits Then
                                                If ThicknessUnits <> "None" Then
                                                    'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                    '2008-06-10
                                                    'Values are adjusted when the unit type changes
                                                    mvarHTResistance(3).Thickness = mvarHTResistance(3).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    mvarHTResistance(4).Thickness = mvarHTResistance(4).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    mvarHTResistance(5).Thickness = mvarHTResistance(5).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                End If
                                                ThicknessUnits = .ThicknessUnits
                                            End If
                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTPipeWallComboText) = geDialComboEnum.DialChkInsulationApply Then
                                            ' Apply switches layer 2 on and leaves its other
                                            ' values unchanged.
                                            mvarHTResistance(2).Applied = OnOffEnum.optOn

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTPipeWallComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                            mvarHTResistance(2).HTAreaRatio = .HTResistance(2).HTAreaRatio

                                        End If
                                    ' The first insulation layer (layer 3) uses the same option
                                    ' scheme as the pipe wall, with layers 2, 4 and 5 rescaled
                                    ' around it. It is skipped entirely when the MST check above
                                    ' set MaterialChange.
                                    Case geEditGridComboBoxesEnum.gePipeHTInsulation1Combo

                                        'No further modifications are needed since insulation modification errors were encountered
                                        If MaterialChange = False Then
                                            'First Insulation layer related changes
                                            If GetGEPipeGridComboListEnum(gePipeHTInsulation1ComboText) = 1 Then

                                                'Update heat transfer resistance
                                                mvarHTResistance(3).CopyMeFrom(.HTResistance(3))

                                                'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                                'user entered conductivity and the new insulation conductivity
                                                'Convert to the units from the dialog to those of the user's units
                                                'Adjust the thicknesses of all the heat resistances
                                                If ThicknessUnits <> .ThicknessUnits Then
                                                    'Check if zero, to avoid divide by zero error
                                                    If ThicknessUnits <> "None" Then
                                                        'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                        mvarHTResistance(2).Thickness = mvarHTResistance(2).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        ' Layers 2, 4 and 5 follow layer 3 into the new
                                                        ' thickness units. The feet round trip and the
                                                        ' "None" guard work as in the pipe wall branch.
                                                        mvarHTResistance(4).Thickness = mvarHTResistance(4).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(5).Thickness = mvarHTResistance(5).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    End If
                                                    ThicknessUnits = .ThicknessUnits
                                                End If
                                                'Adjust the conductivities of all the heat resistances
                                                If ConductivityUnits <> .ConductivityUnits Then
                                                    If ConductivityUnits <> "None" Then
                                                        If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(2).Conductivity = mvarHTResistance(2).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                    End If
                                                    ConductivityUnits = .ConductivityUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation1ComboText) = 10 Then
                                                mvarHTResistance(3).ConductivitySourceType = .HTResistance(3).ConductivitySourceType
                                                If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                    mvarHTResistance(3).Conductivity = .HTResistance(3).Conductivity
                                                Else
                                                    mvarHTResistance(3).ConductivitySourceName = .HTResistance(3).ConductivitySourceName
                                                End If
                                                'Adjust the conductivities of all the heat resistances
                                                If ConductivityUnits <> .ConductivityUnits Then
                                                    If ConductivityUnits <> "None" Then
                                                        If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(2).Conductivity = mvarHTResistance(2).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                    End If
                                                    ConductivityUnits = .ConductivityUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation1ComboText) = geDialComboEnum.DialCmbInsThicknessCombo Then
                                                mvarHTResistance(3).Thickness = .HTResistance(3).Thickness
                                                'Adjust the thicknesses of all the heat resistances
                                                If ThicknessUnits <> .ThicknessUnits Then
                                                    If ThicknessUnits <> "None" Then
                                                        'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                        mvarHTResistance(2).Thickness = mvarHTResistance(2).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(4).Thickness = mvarHTResistance(4).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(5).Thickness = mvarHTResistance(5).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    End If
                                                    ThicknessUnits = .ThicknessUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation1ComboText) = 2 Then
                                                'Only apply insulation if it currently isn't
                                                If mvarHTResistance(3).Applied = OnOffEnum.optOn Then
                                                    ' Option 2 applies the source insulation only when
                                                    ' layer 3 is not already on. Finding layer 3 on sets
                                                    ' OldHTResistanceFlag, and the later second and
                                                    ' third insulation rows then keep their layers as
                                                    ' well.
                                                    OldHTResistanceFlag = True
                                                Else
                                                    OldHTResistanceFlag = False
                                                    mvarHTResistance(3).CopyMeFrom(.HTResistance(3))
                                                End If

                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation1ComboText) = geDialComboEnum.DialChkInsulationApply Then
                                                mvarHTResistance(3).Applied = OnOffEnum.optOn

                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation1ComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                                mvarHTResistance(3).HTAreaRatio = .HTResistance(3).HTAreaRatio
                                            End If
                                        End If

                                    ' The second insulation layer (layer 4) repeats the layer 3
                                    ' scheme, with layers 2, 3 and 5 rescaled around it.
                                    Case geEditGridComboBoxesEnum.gePipeHTInsulation2Combo

                                        'No further modifications are needed since insulation modification errors were encountered
                                        If MaterialChange = False Then
                                            'Second Insulation layer related changes
                                            If GetGEPipeGridComboListEnum(gePipeHTInsulation2ComboText) = 1 Then

                                                'Update heat transfer resistance
                                                mvarHTResistance(4).CopyMeFrom(.HTResistance(4))

                                                'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                                'user entered conductivity and the new insulation conductivity
                                                'Convert to the units from the dialog to those of the user's units
                                                'Adjust the thicknesses of all the heat resistances
                                                If ThicknessUnits <> .ThicknessUnits Then
                                                    'Check if zero, to avoid divide by zero error
                                                    If ThicknessUnits <> "None" Then
                                                        'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                        mvarHTResistance(2).Thickness = mvarHTResistance(2).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(3).Thickness = mvarHTResistance(3).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(5).Thickness = mvarHTResistance(5).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    End If
                                                    ThicknessUnits = .ThicknessUnits
                                                End If
                                                'Adjust the conductivities of all the heat resistances
                                                If ConductivityUnits <> .ConductivityUnits Then
                                                    If ConductivityUnits <> "None" Then
                                                        If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(2).Conductivity = mvarHTResistance(2).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                    End If
                                                    ConductivityUnits = .ConductivityUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation2ComboText) = 10 Then

                                                'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                                'user entered conductivity and the new insulation conductivity
                                                mvarHTResistance(4).ConductivitySourceType = .HTResistance(4).ConductivitySourceType
                                                If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                    mvarHTResistance(4).Conductivity = .HTResistance(4).Conductivity
                                                Else
                                                    mvarHTResistance(4).ConductivitySourceName = .HTResistance(4).ConductivitySourceName
                                                End If
                                                'Adjust the conductivities of all the heat resistances
                                                If ConductivityUnits <> .ConductivityUnits Then
                                                    If ConductivityUnits <> "None" Then
                                                        If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(2).Conductivity = mvarHTResistance(2).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                    End If
                                                    ConductivityUnits = .ConductivityUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation2ComboText) = geDialComboEnum.DialCmbInsThicknessCombo Then
                                                mvarHTResistance(4).Thickness = .HTResistance(4).Thickness
                                                'Adjust the thicknesses of all the heat resistances
                                                If ThicknessUnits <> .ThicknessUnits Then
                                                    If ThicknessUnits <> "None" Then
                                                        'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                        mvarHTResistance(2).Thickness = mvarHTResistance(2).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(3).Thickness = mvarHTResistance(3).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(5).Thickness = mvarHTResistance(5).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    End If
                                                    ThicknessUnits = .ThicknessUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation2ComboText) = 2 Then
                                                ' Option 2 copies layer 4 unless an earlier
                                                ' first-insulation row found layer 3 already
                                                ' applied.
                                                If OldHTResistanceFlag = False Then
                                                    'Only apply insulation if it currently isn't
                                                    mvarHTResistance(4).CopyMeFrom(.HTResistance(4))
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation2ComboText) = geDialComboEnum.DialChkInsulationApply Then
                                                mvarHTResistance(4).Applied = OnOffEnum.optOn
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation2ComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                                mvarHTResistance(4).HTAreaRatio = .HTResistance(4).HTAreaRatio
                                            End If
                                        End If
                                    ' The third insulation layer (layer 5) repeats the scheme,
                                    ' with layers 2, 3 and 4 rescaled around it.
                                    Case geEditGridComboBoxesEnum.gePipeHTInsulation3Combo
                                        'No further modifications are needed since insulation modification errors were encountered
                                        If MaterialChange = False Then
                                            'Third Insulation layer related changes
                                            If GetGEPipeGridComboListEnum(gePipeHTInsulation3ComboText) = 1 Then

                                                'Update heat transfer resistance
                                                mvarHTResistance(5).CopyMeFrom(.HTResistance(5))

                                                'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                                'user entered conductivity and the new insulation conductivity
                                                'Convert to the units from the dialog to those of the user's units
                                                'Adjust the thicknesses of all the heat resistances
                                                If ThicknessUnits <> .ThicknessUnits Then
                                                    'Check if zero, to avoid divide by zero error
                                                    If ThicknessUnits <> "None" Then
                                                        'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                        mvarHTResistance(2).Thickness = mvarHTResistance(2).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(3).Thickness = mvarHTResistance(3).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(4).Thickness = mvarHTResistance(4).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    End If
                                                    ThicknessUnits = .ThicknessUnits
                                                End If
                                                'Adjust the conductivities of all the heat resistances
                                                If ConductivityUnits <> .ConductivityUnits Then
                                                    If ConductivityUnits <> "None" Then
                                                        If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(2).Conductivity = mvarHTResistance(2).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                    End If
                                                    ConductivityUnits = .ConductivityUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation3ComboText) = 10 Then
                                                'Interpolate (Make the deltas between the old and current heat resistance equal the difference between the
                                                'user entered conductivity and the new insulation conductivity
                                                mvarHTResistance(5).ConductivitySourceType = .HTResistance(5).ConductivitySourceType
                                                If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                    mvarHTResistance(5).Conductivity = .HTResistance(5).Conductivity
                                                Else
                                                    mvarHTResistance(5).ConductivitySourceName = .HTResistance(5).ConductivitySourceName
                                                End If
                                                'Adjust the conductivities of all the heat resistances
                                                If ConductivityUnits <> .ConductivityUnits Then
                                                    If ConductivityUnits <> "None" Then
                                                        If mvarHTResistance(2).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(2).Conductivity = mvarHTResistance(2).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                        If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                            mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                        End If
                                                    End If
                                                    ConductivityUnits = .ConductivityUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation3ComboText) = geDialComboEnum.DialCmbInsThicknessCombo Then
                                                mvarHTResistance(5).Thickness = .HTResistance(5).Thickness
                                                'Adjust the thicknesses of all the heat resistances
                                                If ThicknessUnits <> .ThicknessUnits Then
                                                    If ThicknessUnits <> "None" Then
                                                        'Convert to feet and then to the new units to avoid division by zero errors (Could happen with inches to feet conversion if the value entered is 1.)
                                                        '2008-06-10
                                                        '437. Values should be adjusted as unit type is changed
                                                        mvarHTResistance(2).Thickness = mvarHTResistance(2).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(3).Thickness = mvarHTResistance(3).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                        mvarHTResistance(4).Thickness = mvarHTResistance(4).Thickness * Convert_To_Feet(ThicknessUnits) * Convert_From_Feet(.ThicknessUnits)
                                                    End If
                                                    ThicknessUnits = .ThicknessUnits
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation3ComboText) = 2 Then
                                                ' As for layer 4, option 2 copies layer 5 only when
                                                ' OldHTResistanceFlag was not set by the
                                                ' first-insulation row.
                                                If OldHTResistanceFlag = False Then
                                                    'Only apply insulation if it currently isn't
                                                    mvarHTResistance(5).CopyMeFrom(.HTResistance(5))
                                                End If
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation3ComboText) = geDialComboEnum.DialChkInsulationApply Then
                                                mvarHTResistance(5).Applied = OnOffEnum.optOn
                                            ElseIf GetGEPipeGridComboListEnum(gePipeHTInsulation3ComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                                mvarHTResistance(5).HTAreaRatio = .HTResistance(5).HTAreaRatio
                                            End If
                                        End If

                                        'External insulation layer related changes
                                    Case geEditGridComboBoxesEnum.gePipeHTExternalCombo

                                        ' For the external film (layer 6), option 1 copies the
                                        ' layer and converts layer 1's convection coefficient into
                                        ' the new U units when those units change. A coefficient
                                        ' holding the IsCurrentlyBlank marker is left as is, so
                                        ' the blank state is kept.
                                        If GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = 1 Then
                                            'Update heat transfer resistance
                                            mvarHTResistance(6).CopyMeFrom(.HTResistance(6))

                                            'Adjust the convective coefficients for external films (not insulation)
                                            If U_Units <> .U_Units Then
                                                If mvarHTResistance(1).ConvectionCoeff <> OptionllyShownValueEnum.IsCurrentlyBlank Then
                                                    'Change convective coefficient for external insulation
                                                    Dim Alpha As Single = mvarHTResistance(1).ConvectionCoeff
                                                    mvarHTResistance(1).ConvectionCoeff = Alpha * Convert_To_Btu_p_hr_ft2_R(U_Units) * Convert_From_Btu_p_hr_ft2_R(.U_Units)
                                                End If
                                                U_Units = .U_Units
                                            End If

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = geDialComboEnum.DialFlxConvAdjCombo Then
                                            ' The convection-adjust option takes layer 6's source
                                            ' type and coefficient and applies the same layer 1
                                            ' unit conversion as option 1.
                                            mvarHTResistance(6).ConductivitySourceType = .HTResistance(6).ConductivitySourceType
                                            mvarHTResistance(6).ConvectionCoeff = .HTResistance(6).ConvectionCoeff
                                            If U_Units <> .U_Units Then
                                                If mvarHTResistance(1).ConvectionCoeff <> OptionllyShownValueEnum.IsCurrentlyBlank Then
                                                    'Change convective coefficient for external insulation
                                                    Dim Alpha As Single = mvarHTResistance(1).ConvectionCoeff
                                                    mvarHTResistance(1).ConvectionCoeff = Alpha * Convert_To_Btu_p_hr_ft2_R(U_Units) * Convert_From_Btu_p_hr_ft2_R(.U_Units)
                                                End If
                                                U_Units = .U_Units
                                            End If

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = geDialComboEnum.DialChkInsulationApply Then
                                            mvarHTResistance(6).Applied = OnOffEnum.optOn

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                            mvarHTResistance(6).HTAreaRatio = .HTResistance(6).HTAreaRatio

                                        End If
                                        'External Buried insulation layer related changes
                                    Case geEditGridComboBoxesEnum.gePipeHTExternalBuriedCombo

                                        ' For the buried external layer, option 1 copies layer 6
                                        ' and rescales the user conductivities of layers 3 to 5.
                                        ' Layer 6 is not rescaled because it arrives already in
                                        ' the source units.
                                        If GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = 1 Then
                                            'Update heat transfer resistance
                                            mvarHTResistance(6).CopyMeFrom(.HTResistance(6))

                                            'Adjust the conductivities of all the heat resistances
                                            If ConductivityUnits <> .ConductivityUnits Then
                                                If ConductivityUnits <> "None" Then
                                                    If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                End If
                                                ConductivityUnits = .ConductivityUnits
                                            End If

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = 10 Then
                                            ' Option 10 copies layer 6's conductivity source type
                                            ' and value directly, whatever that source type is.
                                            mvarHTResistance(6).ConductivitySourceType = .HTResistance(6).ConductivitySourceType
                                            mvarHTResistance(6).Conductivity = .HTResistance(6).Conductivity
                                            If ConductivityUnits <> .ConductivityUnits Then
                                                If ConductivityUnits <> "None" Then
                                                    If mvarHTResistance(3).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(3).Conductivity = mvarHTResistance(3).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(4).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(4).Conductivity = mvarHTResistance(4).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                    If mvarHTResistance(5).ConductivitySourceType = ConductivitySourceTypeEnum.User Then
                                                        mvarHTResistance(5).Conductivity = mvarHTResistance(5).Conductivity * Convert_To_Btu_p_hr_ft_R(ConductivityUnits) * Convert_From_Btu_p_hr_ft_R(.ConductivityUnits)
                                                    End If
                                                End If
                                                ConductivityUnits = .ConductivityUnits
                                            End If

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = geDialComboEnum.DialChkInsulationApply Then
                                            mvarHTResistance(6).Applied = OnOffEnum.optOn

                                        ElseIf GetGEPipeGridComboListEnum(gePipeHTExternalComboText) = geDialComboEnum.DialCmbInsApplyRatio Then
                                            mvarHTResistance(6).HTAreaRatio = .HTResistance(6).HTAreaRatio

                                        End If
                                End Select
                            End If

                        Case pipelistItems.pipelistFluidVelocity
                            'Set to non-zero if use AMBIENT_VELOCITY_OPTION
                            If mvarAmbientConvectionCoef <> OptionllyShownValueEnum.IsCurrentlyBlank Then
                                ' When the ambient convection coefficient is not blank, layer 6 is
                                ' replaced from the source but keeps its own HTAreaRatio, which is
                                ' saved before the copy and written back after it. An ambient
                                ' fluid type other than 1 is reset to the standard-gas AIR entry.
                                Dim ratio As Single = mvarHTResistance(6).HTAreaRatio
                                mvarHTResistance(6).CopyMeFrom(.HTResistance(6))
                                mvarHTResistance(6).HTAreaRatio = ratio
                                If AmbientFluidType <> 1 Then
                                    AmbientFluidDB = FluidsDB.CO2HFStandardGases
                                    AmbientFluidType = AmbientFluidTypeEnum.StandardGas
                                    AmbientFluidName = "AIR"
                                    AmbientFluidID = 2810321184
                                    AmbientFluidPhase = FluidPhaseEnum.Gas
                                End If
                            End If

                            ' Velocity and units are copied whether or not the layer 6 refresh
                            ' ran.
                            AmbientFluidVelocity = .AmbientFluidVelocity
                            AmbientFluidVelocityUnits = .AmbientFluidVelocityUnits

                        Case pipelistItems.pipelisetAmbientFluid
                            ' The five ambient fluid fields are copied as one record, so database,
                            ' type, name, ID and phase stay matched.
                            AmbientFluidDB = .AmbientFluidDB
                            AmbientFluidType = .AmbientFluidType
                            AmbientFluidName = .AmbientFluidName
                            AmbientFluidID = .AmbientFluidID
                            AmbientFluidPhase = .AmbientFluidPhase

                        Case pipelistItems.pipelistBuriedPipeDepth
                            ' Burial depth is stored as layer 6's Thickness and is read from the
                            ' source's private field. It carries its own PipeSoilDepthUnits rather
                            ' than ThicknessUnits.
                            mvarHTResistance(6).Thickness = .mvarHTResistance(6).Thickness
                            PipeSoilDepthUnits = .PipeSoilDepthUnits

                        Case pipelistItems.pipelistInitFlow

                            ' Replace copies the initial flow type, value and units. The apply
                            ' option copies them only when this pipe's InitialFlowUnits fail
                            ' UnitsExist, so an initial flow that is already set is kept.
                            If GetGEPipeGridComboListEnum(gePipeInitialFlowComboText) = geDialComboEnum.DialRadioReplaceCombo Then
                                InitialFlowType = .InitialFlowType
                                InitialFlow = .InitialFlow
                                InitialFlowUnits = .InitialFlowUnits

                            ElseIf GetGEPipeGridComboListEnum(gePipeInitialFlowComboText) = geDialComboEnum.DialChkInitialFlowApply Then
                                'Only apply it not already set
                                If UnitsExist(InitialFlowUnits) = False Then
                                    InitialFlowType = .InitialFlowType
                                    InitialFlow = .InitialFlow
                                    InitialFlowUnits = .InitialFlowUnits
                                End If
                            End If

                        Case pipelistItems.pipelistOptFlag
                            OptimizeFlag = .OptimizeFlag

                        Case pipelistItems.pipelistOptSize
                        Case pipelistItems.pipelistOptZeroInitalCost
                            ZeroCostIfOptIsInitial = .ZeroCostIfOptIsInitial
                        Case pipelistItems.pipelistCostDBsUsed

                            'Combine the cost databases to use
                            If GetGEPipeGridComboListEnum(gePipeCostDBComboText) = geDialComboEnum.DialRadioReplaceCombo Then

                                'Need to clear existing DBs
                                Call ClearAllCostDBs()

                                'Replace old dbs with new ones in the dialog
                                For idx = 1 To .NumCostDBsUsed
                                    ' Replace clears the list first and then adds each source
                                    ' description in order, from 1 to NumCostDBsUsed.
                                    AddCostDB(.CostDBDesc(idx))
                                Next

                            ElseIf GetGEPipeGridComboListEnum(gePipeCostDBComboText) = geDialComboEnum.DialRadioModifyCombo Then

                                'Add dbs in the dialog
                                For jdx = 1 To .NumCostDBsUsed
                                    ' found is reset for each source entry. The inner bound
                                    ' NumCostDBsUsed is re-read for each source entry, so names
                                    ' added earlier in this pass are compared too, and a name
                                    ' repeated in the source list is added only once.
                                    Dim found As Boolean
                                    found = False
                                    For idx = 1 To NumCostDBsUsed
                                        'Check if we already have name
                                        If CostDBDesc(idx) = .CostDBDesc(jdx) Then
                                            found = True
                                            Exit For
                                        End If
                                    Next
                                    If found = False Then
                                        'Add the name
                                        AddCostDB(.CostDBDesc(jdx))
                                    End If
                                Next

                            ElseIf GetGEPipeGridComboListEnum(gePipeCostDBComboText) = geDialComboEnum.DialRadioRemoveCombo Then

                                'Remove db's in the grid list from the dialog
                                For jdx = 1 To .NumCostDBsUsed
                                    For idx = 1 To NumCostDBsUsed
                                        'Check if we already have name
                                        If CostDBDesc(idx) = .CostDBDesc(jdx) Then
                                            ' Remove stops the inner scan after the first match,
                                            ' so the list is not indexed again after RemoveCostDB
                                            ' shortens it.
                                            RemoveCostDB(.CostDBDesc(jdx))
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If

                        Case pipelistItems.pipelistCostMultMaterial
                            'Change the cost multiplier type for all values

                            'Convert cost electricity multiplier shown in the grid from deltas to the native data
                            'for the units in the dialog (to the current project units)
                            If .CostMultUnits <> mvarCostMultUnits Then
                                ' When the unit types differ, all cost multipliers are first moved
                                ' to the source units as value × to-decimal factor of the old
                                ' units × from-decimal factor of the new units. With factors 0.01
                                ' and 1, a stored 50 becomes 0.5. Only material-type multipliers
                                ' then take the source values.
                                For idx = 1 To mvarNumCostMults
                                    Dim Alpha As Single = GetCostMult(mvarCostMultType(idx))
                                    SetCostMult(mvarCostMultType(idx), (Alpha * Convert_To_decimal(mvarCostMultUnits) * Convert_From_decimal(.CostMultUnits)))
                                Next idx
                                mvarCostMultUnits = .CostMultUnits
                            End If

                            'Changethe materials multiplier equal to that in the grid
                            For idx = 1 To mvarNumCostMults
                                ' Multipliers of any other type keep the values just converted to
                                ' the new units.
                                If mvarCostMultType(idx) = optobjCostTypeEnum.optobjCostTypeMaterial Then
                                    SetCostMult(mvarCostMultType(idx), .GetCostMult(mvarCostMultType(idx)))
                                End If
                            Next idx

                        Case pipelistItems.pipelistCostMultInstall

                            'Convert cost electricity multiplier shown in the grid from deltas to the native data
                            'for the units in the dialog (to the current project units)
                            If .CostMultUnits <> mvarCostMultUnits Then
                                ' Installation follows the same two steps: every multiplier is
                                ' moved to the source units, then installation-type values are
                                ' copied from the source.
                                For idx = 1 To mvarNumCostMults
                                    Dim Beta As Single = GetCostMult(mvarCostMultType(idx))
                                    SetCostMult(mvarCostMultType(idx), (Beta * Convert_To_decimal(mvarCostMultUnits) * Convert_From_decimal(.CostMultUnits)))
                                Next idx
                                mvarCostMultUnits = .CostMultUnits
                            End If

                            'Changethe materials multiplier equal to that in the grid
                            For idx = 1 To mvarNumCostMults
                                If mvarCostMultType(idx) = optobjCostTypeEnum.optobjCostTypeInstallation Then
                                    SetCostMult(mvarCostMultType(idx), .GetCostMult(mvarCostMultType(idx)))
                                End If
                            Next idx

                        Case pipelistItems.pipelistCostMultMaint

                            'Convert cost electricity multiplier shown in the grid from deltas to the native data
                            'for the units in the dialog (to the current project units)
                            If .CostMultUnits <> mvarCostMultUnits Then
                                ' Maintenance follows the same two steps: every multiplier is
                                ' converted, then maintenance-type values are copied.
                                For idx = 1 To mvarNumCostMults
                                    Dim Beta As Single = GetCostMult(mvarCostMultType(idx))
                                    SetCostMult(mvarCostMultType(idx), (Beta * Convert_To_decimal(mvarCostMultUnits) * Convert_From_decimal(.CostMultUnits)))
                                Next idx
                                mvarCostMultUnits = .CostMultUnits
                            End If

                            'Changethe materials multiplier equal to that in the grid
                            For idx = 1 To mvarNumCostMults
                                If mvarCostMultType(idx) = optobjCostTypeEnum.optobjCostTypeMaintenance Then
                                    SetCostMult(mvarCostMultType(idx), .GetCostMult(mvarCostMultType(idx)))
                                End If
                            Next idx

                        Case pipelistItems.pipelistCostMultAddLoss

                        Case pipelistItems.pipelistServiceStart
                            'Update the time units if necessary
                            If .ServiceUnits <> ServiceUnits Then
                                ' When units change, the opposite end of the service window is
                                ' converted through seconds so both ends share the new units;
                                ' -9999 marks an unset time and is left alone. An end of 2 in
                                ' units of 60 seconds becomes 120 seconds before the from-seconds
                                ' factor of the new units is applied.
                                If ServiceEnd <> -9999 Then
                                    ServiceEnd = ServiceEnd * Convert_To_seconds(ServiceUnits) * Convert_From_seconds(.ServiceUnits)
                                End If
                            End If
                            'Update the pipe data
                            ServiceUnits = .ServiceUnits
                            ' The start is copied as stored in the source, which matches the units
                            ' just adopted.
                            ServiceStart = .ServiceStart

                        Case pipelistItems.pipelistServiceEnd
                            'Update the time units if necessary
                            If .ServiceUnits <> ServiceUnits Then
                                ' This mirrors the service start row: the existing start is
                                ' converted to the new units unless it holds the -9999 unset
                                ' marker.
                                If ServiceStart <> -9999 Then
                                    ServiceStart = ServiceStart * Convert_To_seconds(ServiceUnits) * Convert_From_seconds(.ServiceUnits)
                                End If
                            End If
                            'Update the pipe data
                            ServiceUnits = .ServiceUnits
                            ServiceEnd = .ServiceEnd

                        Case pipelistItems.pipelistOptConstraint

                            ' Replace clears the list and re-adds every source constraint. The
                            ' insert option adds only names that FindConstraint does not find, and
                            ' the remove option deletes each source name that is found.
                            If GetGEPipeGridComboListEnum(gePipeConstraintsComboText) = geDialComboEnum.DialRadioReplaceCombo Then
                                'Clears the current constraint list
                                Call ClearConstraints()

                                'Add the constraints to the pipe list
                                NumCons = .NumConstraints
                                For idx = 1 To NumCons
                                    ConsName = .ConstraintName(idx)
                                    AddConstraint(ConsName)
                                Next

                            ElseIf GetGEPipeGridComboListEnum(gePipeConstraintsComboText) = geDialComboEnum.DialInsConstCombo Then
                                'Insert constraints only if not already in the pipes constraint list
                                NumCons = .NumConstraints
                                For idx = 1 To NumCons
                                    ConsName = .ConstraintName(idx)
                                    ' Only the True or False result of FindConstraint is used
                                    ' here, so 0 is passed for the index.
                                    If FindConstraint(ConsName, 0) = False Then
                                        AddConstraint(ConsName)
                                    End If
                                Next

                            ElseIf GetGEPipeGridComboListEnum(gePipeConstraintsComboText) = geDialComboEnum.DialRemoveAlert Then
                                'Remove constraints in the pipe list from the pipe
                                Dim ConstraintIndx As Integer
                                For idx = 1 To .NumConstraints
                                    'Check if we already have name
                                    ConsName = .ConstraintName(idx)
                                    ' FindConstraint fills ConstraintIndx, which is passed
                                    ' together with the name to RemoveConstraint.
                                    If FindConstraint(ConsName, ConstraintIndx) Then
                                        'Check found ID and remove it.
                                        RemoveConstraint(ConsName, ConstraintIndx)
                                    End If
                                Next
                            Else
                                WriteLog()
                            End If

                        Case pipelistItems.pipelistDesignAlert

                            ' Design alerts follow the constraint pattern, keyed by alert set ID,
                            ' and GetDesignAlertIndexInObject returns 0 when the set is not on
                            ' this pipe. Replace and insert carry each alert's version along with
                            ' it.
                            If GetGEPipeGridComboListEnum(gePipeDesignLimitsComboText) = geDialComboEnum.DialRadioReplaceCombo Then
                                Call ClearAllDesignAlerts()
                                'Add design alerts from the pipe list
                                For idx = 1 To .NumDesignAlerts
                                    AddDesignAlert(.DesignAlertSetID(idx), .DesignAlertVersion(idx))
                                Next

                            ElseIf GetGEPipeGridComboListEnum(gePipeDesignLimitsComboText) = geDialComboEnum.DialInsConstCombo Then
                                'Add design alerts from pipe list
                                For idx = 1 To .NumDesignAlerts
                                    'Check if we already have name
                                    If GetDesignAlertIndexInObject(.DesignAlertSetID(idx)) = 0 Then
                                        AddDesignAlert(.DesignAlertSetID(idx), .DesignAlertVersion(idx))
                                    End If
                                Next

                            ElseIf GetGEPipeGridComboListEnum(gePipeDesignLimitsComboText) = geDialComboEnum.DialUpdateVersion Then
                                'Do nothing. Design Alerts aren't versioned

                            ElseIf GetGEPipeGridComboListEnum(gePipeDesignLimitsComboText) = geDialComboEnum.DialRemoveAlert Then
                                'Remove design alerts
                                For idx = 1 To .NumDesignAlerts
                                    Dim AlertIndx As Integer
                                    AlertIndx = GetDesignAlertIndexInObject(.DesignAlertSetID(idx))
                                    ' An alert is removed only when the lookup returns an index
                                    ' above zero, so source alerts this pipe lacks are skipped.
                                    If AlertIndx > 0 Then
                                        RemoveDesignAlert(.DesignAlertSetID(idx))
                                    End If
                                Next
                            Else
                                WriteLog()
                            End If

                        Case pipelistItems.pipelistNotes

                            ' Replace overwrites the notes. Modify appends the source notes after
                            ' a blank line and passes the result through RemoveNotesCRLF; when
                            ' this pipe's notes are empty, the source notes are taken as they are.
                            If GetGEPipeGridComboListEnum(gePipeNotesComboText) = geDialComboEnum.DialRadioReplaceCombo Then
                                Notes = .Notes

                            ElseIf GetGEPipeGridComboListEnum(gePipeNotesComboText) = geDialComboEnum.DialRadioModifyCombo Then
                                If EmptyString(Notes) = False Then
                                    Notes = RemoveNotesCRLF(Notes & vbCrLf & vbCrLf & .Notes, "", True)
                                Else
                                    Notes = .Notes
                                End If
                            Else
                                WriteLog()
                            End If

                        Case pipelistItems.pipelistWallThickness
                            ' Wall thickness and its units are copied as a pair, as are the other
                            ' value-and-units properties that follow.
                            WallThickness = .WallThickness
                            WallThicknessUnits = .WallThicknessUnits

                        Case pipelistItems.pipelistModulusElasticity
                            ModulusElasticity = .ModulusElasticity
                            ModulusElasticityUnits = .ModulusElasticityUnits

                        Case pipelistItems.pipelistPoissonRatio
                            PoissonRatio = .PoissonRatio

                        Case pipelistItems.pipelistRestraintType, pipelistItems.pipelistRestraintValue
                            ' Restraint type and value are copied together, whichever of the two
                            ' rows is checked.
                            RestraintType = .RestraintType
                            RestraintValue = .RestraintValue

                        Case pipelistItems.pipelistWavespeedSource
                            'Wavespeed Source
                            WavespeedSource = .WavespeedSource

                        Case pipelistItems.pipelistWavespeed
                            Wavespeed = .Wavespeed
                            WavespeedUnits = .WavespeedUnits

                        Case pipelistItems.pipelistRockSoilRigidity
                            RockSoilRigidity = .RockSoilRigidity
                            RockSoilRigidityUnits = .RockSoilRigidityUnits

                        Case pipelistItems.pipelistBuriedPipeWaveSpeedIncrease
                            'Increase
                            BuriedPipePercentWavespeedIncreased = .BuriedPipePercentWavespeedIncreased

                        Case pipelistItems.pipelistShowEquivalentLengths
                            'Show Equivalent length data flag
                            ShowEquivalentLengths = .ShowEquivalentLengths

                        Case pipelistItems.pipelistEquivalentLengthUnits
                            'Equivalent length units
                            EquivLengthUnits = .EquivLengthUnits

                    End Select
                End If
            Next rowIndx

            'Reload the pipe data if any of the key fields were changed
            If SizeFlag = True Or TypeFlag = True Or MatFlag = True Then
                'Update the key properties in the Pipe object if they have not been
                'already set in the code
                '(Note: I made them not settable to prevent accidental errors)

                'Get the material name from the source pipe if it is selected
                Dim SrcMaterial As String
                Dim SrcSize As String
                Dim SrcType As String

                ' Each of the three keys comes from the source only if its row was checked, and
                ' otherwise from this pipe. A size-only change therefore looks up this pipe's
                ' material and type together with the source's size.
                If MatFlag = True Then
                    SrcMaterial = .Material
                Else
                    SrcMaterial = Me.Material
                End If
                'Get the size name from the source pipe if it is selected
                If SizeFlag = True Then
                    SrcSize = .Size
                Else
                    SrcSize = Me.Size
                End If
                'Get the type name from the source pipe if it is selected
                If TypeFlag = True Then
                    SrcType = .MaterialType
                Else
                    SrcType = Me.MaterialType
                End If

                ' All three indices must be above zero for the combination to be accepted. A zero
                ' in any of them leaves material, size and type unchanged and logs the combination
                ' that failed.
                Call GetPipeMST(SrcMaterial, SrcSize, SrcType, SourceMat, SourceSize, SourceType)

                'Check if the new material is available
                If SourceMat > 0 And SourceSize > 0 And SourceType > 0 Then
                    'Set new pipe data to changed
                    If MatFlag Then Material = .Material
                    ' A size change writes the private unit, geometry and non-cylinder unit fields
                    ' straight from the source, then takes the ID from the PipeMaterialList entry,
                    ' converted from the table's ID units to mvarIDUnits. For example, a table ID
                    ' of 10 with a conversion factor of 0.5 stores 5.
                    If SizeFlag Then
                        Size = .Size
                        'Set the data directly to the pipe. This will save time for copies
                        'IDChange called with the UpdatePipeOnMST below
                        'Replace the pipe diameter  with that from the master pipe list (This is the old value)

                        mvarIDUnits = .IDUnits
                        mvarGeometry = .Geometry

                        mvarNonCylinderDimension1Units = .mvarNonCylinderDimension1Units
                        mvarNonCylinderDimension2Units = .mvarNonCylinderDimension2Units

                        Me.mvarID = PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).ID * GetConversionFactor(DimType.Diam, PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).IDUnits, mvarIDUnits)
                        ' Geometry now reads the value just copied from the source.
                        ' Non-cylindrical pipes also take both cross-section dimensions from the
                        ' table, converted to their own units, and run IDChange at this point.
                        If Geometry <> GeometryEnum.Cylinder Then
                            Me.mvarNonCylinderDimension1 = PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder1 * GetConversionFactor(DimType.Diam, PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder1Units, NonCylinderDimension1Units)
                            Me.mvarNonCylinderDimension2 = PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder2 * GetConversionFactor(DimType.Diam, PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder2Units, NonCylinderDimension2Units)
                            Call IDChange()
                        End If

                    End If
                    ' A type change repeats the size block's steps. When both rows were checked,
                    ' the same values are written twice from the same table entry.
                    If TypeFlag Then
                        MaterialType = .MaterialType

                        'Set the data directly to the pipe. This will save time for copies
                        'IDChange called with the UpdatePipeOnMST below
                        mvarIDUnits = .IDUnits
                        mvarGeometry = .Geometry

                        mvarNonCylinderDimension1Units = .mvarNonCylinderDimension1Units
                        mvarNonCylinderDimension2Units = .mvarNonCylinderDimension2Units

                        Me.mvarID = PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).ID * GetConversionFactor(DimType.Diam, PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).IDUnits, mvarIDUnits)
                        If Geometry <> GeometryEnum.Cylinder Then
                            Me.mvarNonCylinderDimension1 = PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder1 * GetConversionFactor(DimType.Diam, PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder1Units, NonCylinderDimension1Units)
                            Me.mvarNonCylinderDimension2 = PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder2 * GetConversionFactor(DimType.Diam, PipeMaterialList(SourceMat).PipeSize(SourceSize).PipeType(SourceType).NonCylinder2Units, NonCylinderDimension2Units)
                            Call IDChange()
                        End If
                    End If

                    'Set new and old roughness to same - 5/18/2011
                    If RoughnessFlag = False Then
                        ' Roughness is filled from the source only if no roughness was copied in
                        ' the loop and this pipe's roughness looks unset: database "None",
                        ' CornerInput type and a value of zero or less.
                        If RoughnessDB = "None" And RoughnessType = RoughnessTypeEnum.CornerInput And Roughness <= 0 Then
                            RoughnessDB = .RoughnessDB
                            RoughnessType = .RoughnessType
                            Roughness = .Roughness
                            RoughnessUnits = .RoughnessUnits
                        End If
                    End If

                Else
                    ' The message names the material, size and type that failed the lookup, each
                    ' taken from the source or from this pipe as chosen above.
                    mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & ", " & SrcMaterial & " / " & SrcSize & " / " & SrcType & " is not available. MST data not changed."
                    'Add error string to the error string array
                    AddStringToErrorArray(mvarErrorString)
                    errorFlag = True
                End If
            End If

            'Now fix the IDChangeFlag values
            If IDChangeFlag = True Then
                ' Runs after all rows so that both non-cylinder dimensions set by flow area and
                ' wetted perimeter rows are in place first.
                Call IDChange()
            End If
        End With

        'Get material and dimension correspondence
        If ReLoadMST = True Then
            ' When ReLoadMST is set, the source index and geometry are checked against the MST
            ' table. A nonzero ErrorCode stores the message only in mvarErrorString, sets the
            ' error result and restores this pipe from PipeCopy.
            Call ChkPipeMSTConsistency(SourcePipe.PipeIndex, SourcePipe.Geometry, ErrorCode, ErrorString)

            If ErrorCode Then
                mvarErrorString = ErrorString & "'. Material and diameter changes not made."
                errorFlag = True

                'Recover original pipe data
                CopyMeFromMST(PipeCopy, False)
            End If
        End If

        'Restore original load flag
        LoadFlag = False
        'Make everything consistent
        Call UpdatePipeOnMSTAndIDChange(False)
        ' LoadFlag is forced False just before UpdatePipeOnMSTAndIDChange so that call runs with
        ' recalculation allowed. The value saved on entry is put back only after that call
        ' returns.
        LoadFlag = oldload

        ' With ID units present and internal insulation on, the reduced hydraulic diameter is
        ' computed for its DiamToSmall output. The diameter itself is not used further, and
        ' insulation thicker than the pipe bore is reported as an error.
        If UnitsExist(mvarIDUnits) = True And InternalInsulationExists = True Then
            Diam = ReducedHydraulicDiameterForInternalInsulation(diaChangeEnum.diaInput, DiamToSmall)
            If DiamToSmall Then
                'Add error string to the error string array
                mvarErrorString = "Pipe " & CommonStrings.ToSTR(mvarNumber) & " internal insulation thickness is greater than the internal pipe dimensions."
                AddStringToErrorArray(mvarErrorString)
                errorFlag = True
            End If
        End If

        'Return the error value
        CopyDataFromGrid = errorFlag

        'Discard the local copies
        PipeCopy = Nothing

    End Function
End Class
