' Keeps a pipe's size, duct dimensions, insulation thickness and wall thickness in step with the
' pipe material database, for either the user input values or the solver values, as chosen by a
' diaChangeEnum argument. The database methods call GetPipeMST to turn material, size and type
' text into indices into PipeMaterialList, and they stop when any index is zero.
' SetPipeSizeToOptimum copies solver sizing back into the input fields, then calls CalcPipeArea
' and UpdateHTWallThickness so that derived values follow. Other members adjust the vertex
' workspace arrays Xwksp and Ywksp, write and read cost data as comma-separated text, reset heat
' transfer resistance rows and choose transient output sections.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Friend Class Pipe_Cls

    Private Sub UpdateInsulationData(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)
        'This routin checks the material and insulation name which may have been
        'ported across from another component to see if it exists in the database.
        'This situation arises when a material and insulation exists in both the
        'pipe database and the material/insulation database, but are not exactly
        'the same
        Dim HTIndex As Integer
        Dim InsulIndex As Integer

        Dim MatCount As Integer
        Dim SizeCount As Integer
        Dim TypeCount As Integer

        Dim InsulationName As String
        Dim UseName As String


        ' Insulation is only resolved for the convection, heat flux, heat trace and buried pipe
        ' models; any other model leaves the resistance rows untouched.
        If (HeatTransferModel <> HT.Convection) And (HeatTransferModel <> HT.Convection_HeatFlux) And (HeatTransferModel <> HT.Convection_HeatTrace) And (HeatTransferModel <> HT.BuriedPipe) Then Exit Sub

        If EmptyString(Material) Then Exit Sub
        Select Case diaChangeType
            Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                GetPipeMST(Material, Size, MaterialType, MatCount, SizeCount, TypeCount)
            Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                ' For solver lookups, blank solver size and type are first filled from the input
                ' values, so this call also sets SolverSize and SolverMaterialType as a side
                ' effect.
                If EmptyString(SolverSize) Then SolverSize = Size
                If EmptyString(SolverMaterialType) Then SolverMaterialType = MaterialType
                GetPipeMST(Material, SolverSize, SolverMaterialType, MatCount, SizeCount, TypeCount)
        End Select
        ' A zero index means the material, size or type text was not found in the database, so
        ' there is nothing to match the insulation against.
        If MatCount = 0 Or SizeCount = 0 Or TypeCount = 0 Then Exit Sub
        With PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount)
            ' Only resistance rows 3 to 5 are checked, and of those only rows whose
            ' ConductivitySourceType is 1 take their insulation from the database.
            For HTIndex = 3 To 5
                With mvarHTResistance(HTIndex)
                    If .ConductivitySourceType = 1 Then
                        InsulationName = .ConductivitySourceName
                        'If the selected insulation does not exist for this material and size,
                        'then get the default insulation for this material and size
                        InsulIndex = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationDataSetIndex(InsulationName, -1, True)
                        ' InsulationDataSetIndex returns 0 when the name is not listed for this
                        ' material, size and type. The database default name is then tried, and
                        ' that lookup may also return 0.
                        If InsulIndex = 0 Then
                            'No insulation for the current material and size
                            UseName = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationDataSetAndDatabaseDefault
                            InsulIndex = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationDataSetIndex(UseName, -1, True)
                        Else
                            UseName = InsulationName
                        End If
                        ' The input case writes the user-facing fields and the solver case writes
                        ' the Solver fields, so one call never changes both sets.
                        Select Case diaChangeType
                            Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                                .ConductivitySourceName = UseName
                                ' When no insulation index was found, the name is still stored but
                                ' the thickness and its units keep their earlier values; thickness
                                ' is also skipped when the database entry has no valid units.
                                If InsulIndex > 0 Then
                                    If UnitsExist(PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationThicknessUnits(InsulIndex)) Then
                                        .Thickness = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationThickness(InsulIndex)
                                        .ThicknessUnits = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationThicknessUnits(InsulIndex)
                                    End If
                                End If
                            Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                                .SolverConductivitySourceName = UseName
                                If InsulIndex > 0 Then
                                    If UnitsExist(PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationThicknessUnits(InsulIndex)) Then
                                        .SolverThickness = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationThickness(InsulIndex)
                                        .SolverThicknessUnits = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).InsulationThicknessUnits(InsulIndex)
                                    End If
                                End If
                        End Select
                    End If
                End With
            Next
        End With 'pipe material
    End Sub

    Friend Sub IDFeetSet(ByRef vdata As Double, Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)

        ' In EXE_Mode, runtime errors are ignored and execution goes on with the next statement.
        If EXE_Mode Then On Error Resume Next
        Select Case diaChangeType
            Case diaChangeEnum.diaInput
                ' Nothing is recalculated when the value is unchanged, so setting the same
                ' diameter again does not rerun CalcPipeArea.
                If mvarIDFeet <> vdata Then
                    mvarIDFeet = vdata
                    CalcPipeArea(diaChangeEnum.diaInput, False)
                End If

            Case diaChangeEnum.diaSolver
                If mvarSolverIDFeet <> vdata Then
                    mvarSolverIDFeet = vdata

                    ' For a duct, the solver diameter is copied to both width and height, which
                    ' makes the solver duct square. A square of side s has area s squared and
                    ' perimeter 4s, so its hydraulic diameter 4A/P equals s, matching vdata.
                    If Geometry = 4 Then 'Duct
                        mvarSolverDuctWidthFeet = vdata
                        mvarSolverDuctHeightFeet = vdata
                    End If
                    CalcPipeArea(diaChangeEnum.diaSolver, False)
                End If

            ' The reduced change types only call WriteLog; no diameter is stored for them.
            Case diaChangeEnum.diaInputReduced, diaChangeEnum.diaSolverReduced
                WriteLog()
        End Select

    End Sub

    Friend Sub SetPipeSizeToOptimum(Optional ByRef ResetFlag As Boolean = False)
        'Update pipe size variables based on Solver data returned from asdped
        Dim MatCount As Integer
        Dim SizeCount As Integer
        Dim TypeCount As Integer
        Dim UseUnits As String

        ' Does nothing unless some automated sizing is in use.
        If Not IsAutomatedSizingUsedAny() Then Exit Sub

        ' The current material, size and type are saved only on a normal call. A later call with
        ' ResetFlag True restores these saved values, so it relies on an earlier call with
        ' ResetFlag False.
        If Not ResetFlag Then
            OriginalMaterial = Material
            OriginalSize = Size
            OriginalType = MaterialType
        End If
        'Change the size and material to that determined in asdped regardless of flag value
        'use asdped material and size to determine the indices into the material and component
        'arrays to use for accessing component data
        If IsPipeDiscreteOrDependent Then
            If ResetFlag Then
                Material = OriginalMaterial
                Size = OriginalSize
                MaterialType = OriginalType
            Else
                If Not EmptyString(SolverSize) Then Size = SolverSize
                If Not EmptyString(SolverMaterialType) Then MaterialType = SolverMaterialType
            End If

            GetPipeMST(Material, Size, MaterialType, MatCount, SizeCount, TypeCount)
            If TypeCount > 0 Then 'Got index into the component arrays for the current material name and size text
                ' The database ID is converted to feet and then into the pipe's current display
                ' units, so the units the user sees stay the same and only the number changes.
                UseUnits = mvarIDUnits
                Geometry = PipeMaterialList(MatCount).Geometry
                With PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount)
                    mvarID = .ID * Convert_To_Feet(.IDUnits) * Convert_From_Feet(UseUnits)
                    mvarIDUnits = UseUnits
                    If Geometry = 4 Then 'Duct
                        UseUnits = mvarNonCylinderDimension1Units
                        mvarNonCylinderDimension1 = .NonCylinder1 * Convert_To_Feet(.NonCylinder1Units) * Convert_From_Feet(UseUnits)
                        mvarNonCylinderDimension1Units = UseUnits

                        UseUnits = mvarNonCylinderDimension2Units
                        mvarNonCylinderDimension2 = .NonCylinder2 * Convert_To_Feet(.NonCylinder2Units) * Convert_From_Feet(UseUnits)
                        mvarNonCylinderDimension2Units = UseUnits
                    End If
                End With 'pipe type
            End If
            ' On reset, the feet values are rebuilt from the restored display values. Otherwise
            ' the solver's feet values replace the current ones, but only where they are positive,
            ' since a zero solver value means no result came back.
            If ResetFlag Then
                mvarIDFeet = mvarID * Convert_To_Feet(mvarIDUnits)
                If Geometry = 4 Then 'Duct
                    mvarDuctWidthFeet = mvarNonCylinderDimension1 * Convert_To_Feet(mvarNonCylinderDimension1Units)
                    mvarDuctHeightFeet = mvarNonCylinderDimension2 * Convert_To_Feet(mvarNonCylinderDimension2Units)
                End If
            Else
                If mvarSolverIDFeet > 0 Then mvarIDFeet = mvarSolverIDFeet 'If asdped optimization was successful then set pipe's current values to the returned optimum values
                If mvarSolverAreaSqFt > 0 Then mvarArea = mvarSolverAreaSqFt
                If Geometry = 4 Then 'Duct
                    If mvarSolverDuctWidthFeet > 0 Then mvarDuctWidthFeet = mvarSolverDuctWidthFeet
                    If mvarSolverDuctHeightFeet > 0 Then mvarDuctHeightFeet = mvarSolverDuctHeightFeet
                End If
            End If


            ' Area and HT wall thickness are recalculated from the new input values; the solver
            ' values cannot stand in for the other derived fields.
            CalcPipeArea(diaChangeEnum.diaInput, True)
            ' Solver values were used, but can not just copied to the mvar value
            UpdateHTWallThickness(diaChangeEnum.diaInput)
        End If
    End Sub

    Private Sub DuctSizeChange()
        Dim lngTempGeometry As Integer
        Dim dPerimeter As Single
        Dim ValidW As Boolean
        Dim ValidH As Boolean

        ' Skipped while loading, so saved values are not overwritten by recalculation.
        If LoadFlag Then Exit Sub

        lngTempGeometry = Geometry
        Select Case lngTempGeometry
            Case 4 'Duct
                ValidW = False
                ValidH = False
                ' Width and height are converted separately, and each one only when its units are
                ' known. Area and diameter are rebuilt only when both are valid.
                If UnitsExist(mvarNonCylinderDimension1Units) Then
                    mvarDuctWidthFeet = mvarNonCylinderDimension1 * Convert_To_Feet(mvarNonCylinderDimension1Units)
                    mvarSolverDuctWidthFeet = mvarDuctWidthFeet
                    ValidW = True
                End If
                If UnitsExist(mvarNonCylinderDimension2Units) Then
                    mvarDuctHeightFeet = mvarNonCylinderDimension2 * Convert_To_Feet(mvarNonCylinderDimension2Units)
                    mvarSolverDuctHeightFeet = mvarDuctHeightFeet
                    ValidH = True
                End If
                If ValidW And ValidH Then
                    mvarArea = mvarDuctWidthFeet * mvarDuctHeightFeet
                    ' Hydraulic diameter is 4A/P. For example, a 2 ft by 1 ft duct gives area 2,
                    ' perimeter 6 and IDFeet 8/6, about 1.333 ft.
                    dPerimeter = (2 * mvarDuctWidthFeet) + (2 * mvarDuctHeightFeet)
                    ' With a zero perimeter, mvarIDFeet keeps its earlier value, and that earlier
                    ' value is still copied to the solver diameter below.
                    If dPerimeter > 0 Then
                        mvarIDFeet = (4 * mvarArea / dPerimeter)
                    End If
                    mvarSolverIDFeet = mvarIDFeet
                    mvarSolverAreaSqFt = mvarArea
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Index picks which coefficient to refresh: 0 refreshes both, 1 the internal one and 6 the
    ''' ambient one. Any other value changes nothing.
    ''' </summary>
    Private Sub UpdateConvCoefficients(Optional ByRef Index As Integer = 0)
        'Update pipe inlet and ambient convection coefficients based on the convection coefficient.
        '0=all U values, 1=U value for convection layer 1, 6= U value for convection layer 6
        Dim UnitsAreValid As Boolean
        Dim NewValue As Single
        With Me
            UnitsAreValid = UnitsExist(mvarU_Units)
            Select Case HeatTransferModel
                Case HT.Convection, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                    If UnitsAreValid Then
                        ' The unit conversion factor multiplies the stored coefficient of each
                        ' convection layer, so the results are expressed in the units that
                        ' NewValue converts to.
                        NewValue = Convert_To_Btu_p_hr_ft2_R(mvarU_Units)

                        If Index = 0 Or Index = 1 Then
                            mvarInternalConvectionCoefUser = NewValue * mvarHTResistance(1).ConvectionCoeff
                        End If
                        If Index = 0 Or Index = 6 Then
                            ' The ambient coefficient is only set when resistance row 6 has
                            ' ConductivitySourceType 0, and never for a buried pipe.
                            If (mvarHTResistance(6).ConductivitySourceType = 0) And (HeatTransferModel <> HT.BuriedPipe) Then
                                mvarAmbientConvectionCoef = NewValue * Me.mvarHTResistance(6).ConvectionCoeff
                            End If
                        End If
                    End If
            End Select
        End With
    End Sub

    Friend Property Perimeter(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Single
        Get
            ' P = 4A/D_h. For a circle, 4(πD²/4)/D gives πD; for a 2 ft by 1 ft duct, 4 times 2
            ' divided by 1.333 gives 6. IDFeet must be nonzero for the result to be finite.
            Perimeter = 4 * Area(diaChangeType) / IDFeet(diaChangeType)
        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Friend Sub RemoveAllVertices()
        Dim Idx As Integer

        ' Vertex 2 is removed again and again until only the two end vertices are left, so the
        ' pipe becomes one straight segment between its original ends. The loop relies on there
        ' being at least two vertices.
        Do While NumVerticies <> 2
            Idx = 2
            Me.RemoveVertex(Idx)
        Loop

    End Sub

    Private Sub UpdateWallThickness(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)
        'Fill in the setting for the wall thickness for the material, size and
        'selected type - pipe specification
        Dim MatCount As Integer
        Dim SizeCount As Integer
        Dim TypeCount As Integer

        Dim WallThickness As Single

        ' Skipped while loading. Unlike UpdateHTWallThickness, this runs for every heat transfer
        ' model.
        If LoadFlag Then Exit Sub

        Select Case diaChangeType
            Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                GetPipeMST(Material, Size, MaterialType, MatCount, SizeCount, TypeCount)
            Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                GetPipeMST(Material, SolverSize, SolverMaterialType, MatCount, SizeCount, TypeCount)
        End Select
        If MatCount > 0 And SizeCount > 0 And TypeCount > 0 Then
            WallThickness = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).WallThicknessFeet
            'Setup wall thickness fields for display
            If Not UnitsExist(WallThicknessUnits) Then WallThicknessUnits = ParameterData.PreferredUnits(10)
            mvarWallThickness = WallThickness * Convert_From_Feet(WallThicknessUnits)
        End If
    End Sub

    Private Sub UpdateHTWallThickness(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)
        'Fill in the setting for the wall thickness for the material, size and
        'selected type - pipe specification
        Dim MatCount As Integer
        Dim SizeCount As Integer
        Dim TypeCount As Integer

        Dim WallThickness As Single

        If LoadFlag Then Exit Sub

        If (HeatTransferModel <> HT.Convection) And (HeatTransferModel <> HT.Convection_HeatFlux) And (HeatTransferModel <> HT.Convection_HeatTrace) And (HeatTransferModel <> HT.BuriedPipe) Then Exit Sub

        Select Case diaChangeType
            Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                GetPipeMST(Material, Size, MaterialType, MatCount, SizeCount, TypeCount)
            Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                GetPipeMST(Material, SolverSize, SolverMaterialType, MatCount, SizeCount, TypeCount)
        End Select
        ' If the material, size or type is not found, the layer thickness keeps its current value.
        If MatCount > 0 And SizeCount > 0 And TypeCount > 0 Then
            WallThickness = PipeMaterialList(MatCount).PipeSize(SizeCount).PipeType(TypeCount).WallThicknessFeet
        Else
            Exit Sub
        End If

        ' The database thickness is written to the Thickness field for both change types; the
        ' change type only decides which size and type text are looked up.
        With mvarHTResistance(ePipeLayers.Conductivity_Pipe)
            ' The pipe conductivity layer is only updated when its units are valid, it is applied,
            ' and its ConductivitySourceType is not 0.
            If UnitsExist(.ThicknessUnits) And .Applied And .ConductivitySourceType <> 0 Then
                .Thickness = WallThickness * Convert_From_Feet(.ThicknessUnits)
            End If
        End With

    End Sub


    Friend Sub RemoveRedundantVertices()
        'Remove any redundant vertices (vertices that are exactly horizontal or vertical
        'while the vertices to either side are along the same X or Y axis
        'This situation is caused by having three vertices along a region edge and
        'the user moves the middle vertex to make the region no longer have all the
        'vertices exactly on the edge of the region.  When this happens, the middle vertex
        'mst be colinear and separate from the other two vertices by at least a minimum separation distance
        Dim Index As Integer

        ' The loop runs backwards so that removing a vertex does not shift the indices of vertices
        ' still to be checked. Index goes from PointsCount minus 1 down to 2, so each tested
        ' vertex has a neighbour on both sides and the end vertices are never removed.
        For Index = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke).PointsCount - 1 To 2 Step -1
            ' A vertex is removed when it shares X with both neighbours or shares Y with both
            ' neighbours. For example, in (0,0), (5,0), (10,0) the middle point lies on a straight
            ' horizontal run and is removed.
            If ((Xwksp(Index) = Xwksp(Index - 1)) And (Xwksp(Index) = Xwksp(Index + 1))) Or _
            (((Ywksp(Index) = Ywksp(Index - 1)) And (Ywksp(Index) = Ywksp(Index + 1)))) Then
                RemoveVertex(Index)
            End If
        Next Index

    End Sub
    Friend Function IsPipeOrthogonal() As Boolean
        Dim Index As Integer

        IsPipeOrthogonal = True

        ' Each segment must be horizontal or vertical, meaning the two ends share an X or a Y. The
        ' first segment that does neither returns False; with fewer than two vertices the loop
        ' does not run and the result stays True.
        For Index = 2 To NumVerticies
            If (Xwksp(Index) = Xwksp(Index - 1)) Or (Ywksp(Index) = Ywksp(Index - 1)) Then
            Else
                IsPipeOrthogonal = False
                Exit For
            End If
        Next Index
    End Function

    Friend Sub FlipVertex(ByRef VertIndex As Integer)
        'Move the a single vertex by making it come into the horizontal
        'or vertical plane of the previous vertex
        If (Xwksp(VertIndex) = Xwksp(VertIndex + 1)) And (Ywksp(VertIndex) = Ywksp(VertIndex - 1)) Then
            Xwksp(VertIndex) = Xwksp(VertIndex - 1)
            Ywksp(VertIndex) = Ywksp(VertIndex + 1)
        ElseIf (Xwksp(VertIndex) = Xwksp(VertIndex - 1)) And (Ywksp(VertIndex) = Ywksp(VertIndex + 1)) Then
            Xwksp(VertIndex) = Xwksp(VertIndex + 1)
            Ywksp(VertIndex) = Ywksp(VertIndex - 1)
        End If

    End Sub

    Friend Function IsVertexOrthogonal(ByRef Vertex As Integer) As Boolean

        IsVertexOrthogonal = True

        ' The first vertex is checked against the next one, and every other vertex only against
        ' the previous one. True means the segment is horizontal or vertical.
        If Vertex = 1 Then
            If (Xwksp(Vertex) <> Xwksp(Vertex + 1)) And (Ywksp(Vertex) <> Ywksp(Vertex + 1)) Then
                IsVertexOrthogonal = False
            End If
        ElseIf Vertex = NumVerticies Then
            If (Xwksp(Vertex) <> Xwksp(Vertex - 1)) And (Ywksp(Vertex) <> Ywksp(Vertex - 1)) Then
                IsVertexOrthogonal = False
            End If
        Else
            If (Xwksp(Vertex) <> Xwksp(Vertex - 1)) And (Ywksp(Vertex) <> Ywksp(Vertex - 1)) Then
                IsVertexOrthogonal = False
            End If
        End If
    End Function

    Friend Sub SetLoadFlagForObj(ByRef LoadFlagValue As Integer)

        ' Any nonzero value sets LoadFlag True. While it is set, DuctSizeChange,
        ' UpdateWallThickness and UpdateHTWallThickness do nothing.
        LoadFlag = (LoadFlagValue <> 0)
    End Sub

    Public Property PipeTransientFrictionModel() As transientFrictionModelEnum
        Get
            PipeTransientFrictionModel = mvarPipeTransientFrictionModel
        End Get
        Set(Value As transientFrictionModelEnum)
            mvarPipeTransientFrictionModel = Value
        End Set
    End Property

    Friend Function ArchiveCostOutput() As String
        Dim sAns As StringBuilder = New StringBuilder

        ' In EXE_Mode, errors are ignored, so a failed append leaves a shorter string rather than
        ' raising.
        If EXE_Mode Then On Error Resume Next

        ' The record starts with the pipe number, a constant unit number of 1 and the optimize
        ' flag. Any field after these is written only for flags 1, 2 and 5; other flags write only
        ' these three.
        sAns.Append(ToSTR(mvarNumber))
        sAns.Append("," & ToSTR(1)) 'Unit number
        sAns.Append("," & ToSTR(mvarOptimizeFlag))

        Select Case mvarOptimizeFlag
            Case 0
            Case 2 'Optimize, specified cost in Input dialog
                ' Each list is written as a count followed by that many triplets of cost type,
                ' amount and trimmed description. The pipe costs come first and the additional
                ' loss costs second.
                sAns.Append("," & CDecimalWrite(ToSTR(mvarNumCostTypeAmounts)))

                For LoopIndex As Integer = 1 To mvarNumCostTypeAmounts
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarCostType(LoopIndex))))
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarCostTypeAmount(LoopIndex))))
                    sAns.Append("," & mvarCostTypeDBDesc(LoopIndex).Trim())
                Next LoopIndex

                sAns.Append("," & CDecimalWrite(ToSTR(mvarNumAddLossCostTypeAmounts)))

                For LoopIndex As Integer = 1 To mvarNumAddLossCostTypeAmounts
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarAddLossCostType(LoopIndex))))
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarAddLossCostTypeAmount(LoopIndex))))
                    sAns.Append("," & mvarAddLossCostTypeDBDesc(LoopIndex).Trim())
                Next LoopIndex

            ' Flags 1 and 5 write exactly the same layout as flag 2.
            Case 1, 5 'Optimize, estimate cost, or flow measurement
                sAns.Append("," & CDecimalWrite(ToSTR(mvarNumCostTypeAmounts)))

                For LoopIndex As Integer = 1 To mvarNumCostTypeAmounts
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarCostType(LoopIndex))))
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarCostTypeAmount(LoopIndex))))
                    sAns.Append("," & mvarCostTypeDBDesc(LoopIndex).Trim())
                Next LoopIndex

                sAns.Append("," & CDecimalWrite(ToSTR(mvarNumAddLossCostTypeAmounts)))

                For LoopIndex As Integer = 1 To mvarNumAddLossCostTypeAmounts
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarAddLossCostType(LoopIndex))))
                    sAns.Append("," & CDecimalWrite(ToSTR(mvarAddLossCostTypeAmount(LoopIndex))))
                    sAns.Append("," & mvarAddLossCostTypeDBDesc(LoopIndex).Trim())
                Next LoopIndex
        End Select

        ArchiveCostOutput = sAns.ToString
    End Function

    Friend Sub UnarchiveCostOutput(ByRef ArchiveString As String)
        Dim StartIndex As Integer
        Dim iValue As Integer
        Dim PipeID As Integer
        Dim uRSingle As Single
        Dim uRString As String
        Dim uRInteger As Integer
        Dim SepType As Integer
        Dim ReadFlag As Integer
        If EXE_Mode Then On Error Resume Next

        StartIndex = 1
        SepType = 0 'Comma
        ' The fields must be read in the order ArchiveCostOutput writes them. The pipe number,
        ' unit number and archived optimize flag are read only to move StartIndex past them.
        GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
        GetIntegerData(ArchiveString, StartIndex, SepType, iValue, ReadFlag)

        GetIntegerData(ArchiveString, StartIndex, SepType, uRInteger, ReadFlag)

        ' The branch uses the object's current mvarOptimizeFlag, not the flag just read, so the
        ' string must have been written under the same flag for the fields to line up.
        Select Case mvarOptimizeFlag
            Case 0
            Case 2 'Optimize, specified cost in Input dialog
                PipeID = 0
                GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                ' The count just read is passed to ResetCostTypeAmounts. The loop that follows
                ' runs to mvarNumCostTypeAmounts, as that field stands after the call.
                ResetCostTypeAmounts(PipeID, objtypesEnum.objtypePipe)
                For LoopIndex As Integer = 1 To mvarNumCostTypeAmounts
                    GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                    Me.CostType(LoopIndex) = PipeID
                    GetSingleData(ArchiveString, StartIndex, SepType, uRSingle, ReadFlag)
                    Me.CostTypeAmount(LoopIndex) = uRSingle
                    GetStringData(ArchiveString, StartIndex, SepType, uRString, ReadFlag, True)
                    Me.CostTypeDBDesc(LoopIndex) = uRString
                Next LoopIndex
                PipeID = 0
                GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                ' The additional loss list is read the same way, after the whole pipe cost list
                ' has been read.
                ResetCostTypeAmounts(PipeID, objtypesEnum.objtypeAddLoss)
                For LoopIndex As Integer = 1 To mvarNumAddLossCostTypeAmounts
                    GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                    Me.AddLossCostType(LoopIndex) = PipeID
                    GetSingleData(ArchiveString, StartIndex, SepType, uRSingle, ReadFlag)
                    Me.AddLossCostTypeAmount(LoopIndex) = uRSingle
                    GetStringData(ArchiveString, StartIndex, SepType, uRString, ReadFlag, True)
                    Me.AddLossCostTypeDBDesc(LoopIndex) = uRString
                Next LoopIndex
            Case 1, 5 'Optimize, estimate cost, or flow measurement
                PipeID = 0
                GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                ResetCostTypeAmounts(PipeID, objtypesEnum.objtypePipe)
                For LoopIndex As Integer = 1 To mvarNumCostTypeAmounts
                    GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                    Me.CostType(LoopIndex) = PipeID
                    GetSingleData(ArchiveString, StartIndex, SepType, uRSingle, ReadFlag)
                    Me.CostTypeAmount(LoopIndex) = uRSingle
                    GetStringData(ArchiveString, StartIndex, SepType, uRString, ReadFlag, True)
                    Me.CostTypeDBDesc(LoopIndex) = uRString
                Next LoopIndex
                PipeID = 0
                GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                ResetCostTypeAmounts(PipeID, objtypesEnum.objtypeAddLoss)
                For LoopIndex As Integer = 1 To mvarNumAddLossCostTypeAmounts
                    GetIntegerData(ArchiveString, StartIndex, SepType, PipeID, ReadFlag)
                    Me.AddLossCostType(LoopIndex) = PipeID
                    GetSingleData(ArchiveString, StartIndex, SepType, uRSingle, ReadFlag)
                    Me.AddLossCostTypeAmount(LoopIndex) = uRSingle
                    GetStringData(ArchiveString, StartIndex, SepType, uRString, ReadFlag, True)
                    Me.AddLossCostTypeDBDesc(LoopIndex) = uRString

                Next LoopIndex
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same 4A/D_h formula as Perimeter, with the solver reduced values by default.
    ''' </summary>
    Friend Function WettedPerimeter(Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Single
        Return (4.0F * Area(diaChangeType) / IDFeet(diaChangeType))
    End Function

    Friend Sub ClearHTResistance(Optional ByRef ClearRow As Integer = 0) '(element to clear in array)
        'Clear the parameters in the object array
        If ClearRow = 0 Then
            For Index As Integer = 1 To 6
                mvarHTResistance(Index) = Nothing
                mvarHTResistance(Index) = New HeatTransferResistance With {.ResistanceType = Index}
            Next Index
        Else
            mvarHTResistance(ClearRow) = Nothing
            mvarHTResistance(ClearRow) = New HeatTransferResistance With {.ResistanceType = ClearRow}
        End If
    End Sub
    Friend Sub SetupTransOutSections()
        Select Case Me.TransientOutputType
            Case 0 'All sections
                ' Sections are numbered from 0 at the inlet to NSections at the exit, so all
                ' sections count NSections plus 1.
                Me.NumTransientOutputSections = Me.NSections + 1
            Case 4 'No sections
                Me.NumTransientOutputSections = 0
            Case 1 'Inlet and exit
                Me.NumTransientOutputSections = 2
                Me.TransientOutputSectionsUser(1) = 0
                Me.TransientOutputSectionsUser(2) = NSections
            Case 2 'Inlet
                Me.NumTransientOutputSections = 1
                Me.TransientOutputSectionsUser(1) = 0
            Case 3 'Exit
                Me.NumTransientOutputSections = 1
                Me.TransientOutputSectionsUser(1) = NSections
            ' Up to five user entries are used, and the first negative entry ends the list. For
            ' example, entries 0, 3, 7 and -1 give 3 sections; with no negative entry, all 5 are
            ' used.
            Case 5 'Specified
                Me.NumTransientOutputSections = 5
                For Index As Integer = 1 To 5
                    If Me.TransientOutputSectionsUser(Index) < 0 Then
                        Me.NumTransientOutputSections = Index - 1
                        Exit For
                    End If
                Next Index
        End Select
    End Sub

End Class
