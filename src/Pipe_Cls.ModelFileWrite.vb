' Serializes one pipe into a single comma-separated record, appending fields in a fixed order that
' the matching reader must take in the same sequence. BuildData walks the pipe's geometry, fluid,
' loss, heat-transfer, cost, transient, ambient and display settings in turn. Each variable-length
' run is preceded by a count, or governed by an earlier field, so the reader knows how many fields
' follow. When OutputDependentDataOnly is True, drawing vertices, label placement, display flags,
' notes and label fonts are left out, and elevation data is kept only for multi-segment pipes.
' Nested objects such as the viscosity data and the heat-transfer resistances add their own
' BuildData text inline.
Option Strict Off
Option Explicit On

Imports Northwoods.Go
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Partial Friend Class Pipe_Cls

#Region "Member Variable Declarations"

#End Region

    ''' <summary>
    ''' Builds and returns the record as one string. The first field has no leading comma and every
    ''' later field starts with one, so the result has neither a leading nor a trailing separator.
    ''' The field layout changes with OutputDependentDataOnly, VertexType, FluidType, the various
    ''' counts and SystemData.VariableProperties, so any reader must apply the same conditions in
    ''' the same order.
    ''' </summary>
    Friend Function BuildData(Optional ByVal OutputDependentDataOnly As Boolean = False) As String

        ' A StringBuilder collects the roughly two hundred appends without copying the growing
        ' text each time.
        Dim tString As System.Text.StringBuilder
        Dim Idx As Integer
        Dim i As Integer
        ' Holds the number of heat-transfer resistance layers that will be written, so the count
        ' can come before the layers themselves.
        Dim numNonZeroHTRes As Integer

        tString = New System.Text.StringBuilder()

        ' In EXE_Mode, an error in any later append is skipped and the method goes on with the
        ' next line, still returning what it has built. Outside that mode the error reaches the
        ' caller.
        If EXE_Mode Then
            On Error Resume Next
        End If

        ' The pipe number is the only field written without a leading comma.
        tString.Append(CDecimalWrite(ToSTR(mvarNumber)))
        tString.Append("," & mvarName.Trim)
        tString.Append("," & mvarLengthUnits.Trim)
        ' Elevation units and begin elevation are written in full output, and in dependent-only
        ' output only when there is more than one segment. For example, a one-segment pipe with
        ' OutputDependentDataOnly True writes number, name, length units, the count 1 and a single
        ' length.
        If (OutputDependentDataOnly = False) Or (NumLengthSegments > 1) Then
            tString.Append("," & mvarElevationUnits.Trim)
            tString.Append("," & CDecimalWrite(ToSTR(mvarBeginElevation)))
        End If
        tString.Append("," & CDecimalWrite(ToSTR(mvarNumLengthSegments)))
        ' Segments are indexed from 1. Each one writes its length, followed by its end elevation
        ' under the same condition as above, so fields either alternate length and elevation or
        ' are lengths only.
        For Idx = 1 To mvarNumLengthSegments
            tString.Append("," & CDecimalWrite(ToSTR(mvarLengthSegmentLength(Idx))))
            If (OutputDependentDataOnly = False) Or (NumLengthSegments > 1) Then
                tString.Append("," & CDecimalWrite(ToSTR(mvarLengthSegmentEndElev(Idx))))
            End If
        Next

        If OutputDependentDataOnly = False Then
            tString.Append("," & CDecimalWrite(ToSTR(VertexType)))
            ' The point count comes from the drawn link's GoStroke rather than from a stored
            ' count, so the vertex arrays are read up to the number of points the diagram link has
            ' now.
            tString.Append("," & CDecimalWrite(ToSTR(CType(mGoPipe.RealLink, GoStroke).PointsCount)))
            ' Each vertex writes X, Y and Z. When VertexType is 1 it also writes three actual
            ' coordinates, giving 3 or 6 fields per point.
            For Idx = 1 To CType(mGoPipe.RealLink, GoStroke).PointsCount
                tString.Append("," & CDecimalWrite(mvarX(Idx).ToString))
                tString.Append("," & CDecimalWrite(mvarY(Idx).ToString))
                tString.Append("," & CDecimalWrite(mvarZ(Idx).ToString))
                If VertexType = 1 Then
                    tString.Append("," & CDecimalWrite(mvarXactual(Idx).ToString))
                    tString.Append("," & CDecimalWrite(mvarYactual(Idx).ToString))
                    tString.Append("," & CDecimalWrite(mvarZactual(Idx).ToString))
                End If
            Next
            ' The actual-coordinate units are written once after all vertices, whatever VertexType
            ' is.
            tString.Append("," & ActualXYZUnits.Trim)
        End If

        tString.Append("," & CBooleanWrite(Defined))
        tString.Append("," & CBooleanWrite(Locked))
        tString.Append("," & CDecimalWrite(ToSTR(UpstreamJctLabel)))
        tString.Append("," & CDecimalWrite(ToSTR(DownstreamJctLabel)))
        tString.Append("," & CDecimalWrite(ToSTR(mvarID)))
        tString.Append("," & mvarIDUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(NonCylinderDimension1)))
        tString.Append("," & NonCylinderDimension1Units.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(NonCylinderDimension2)))
        tString.Append("," & NonCylinderDimension2Units.Trim)

        tString.Append("," & mvarRoughnessDB.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(mvarRoughnessType)))
        tString.Append("," & CDecimalWrite(ToSTR(mvarRoughness)))
        tString.Append("," & mvarRoughnessUnits.Trim)
        ' The viscosity data serializes itself, and its fields are joined straight into this
        ' record, so the reader must pass that span to the matching parser.
        tString.Append("," & mvarViscosityData.BuildData)

        tString.Append("," & CDecimalWrite(ToSTR(Geometry)))
        tString.Append("," & Material.Trim)
        tString.Append("," & Size.Trim)
        tString.Append("," & MaterialType.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(mvarLosses)))

        ' The loss field is the AddLossMgr version text joined directly to the loss string, or to
        ' "None" when that string is empty. Both parts go into one field, with no comma between
        ' them.
        If EmptyString(PipeLossString) Then
            tString.Append("," & AddLossMgr.addLossVer & "None")
        Else
            tString.Append("," & AddLossMgr.addLossVer & PipeLossString)
        End If

        ' The design factor written here is the one for diaChangeEnum.diaInput, the same member
        ' used for the scaling factor further down.
        tString.Append("," & CDecimalWrite(ToSTR(DesignFactor(diaChangeEnum.diaInput))))
        tString.Append("," & CDecimalWrite(ToSTR(DesignFactorLosses)))
        tString.Append("," & CDecimalWrite(ToSTR(InitialFlowType)))
        tString.Append("," & CDecimalWrite(ToSTR(InitialFlow)))
        tString.Append("," & InitialFlowUnits.Trim)

        tString.Append("," & CDecimalWrite(ToSTR(FluidType)))
        tString.Append("," & If(Not String.IsNullOrEmpty(FluidName), RemoveFluidComma(FluidName.Trim, "", True), ""))

        ' Fluid pressure and its units are written only for fluid types 2, 3, 4, 6 and 7. Other
        ' types skip both fields, so the reader must branch on the FluidType written just above.
        Select Case FluidType
            Case 2, 3, 4, 6, 7
                tString.Append("," & CDecimalWrite(ToSTR(FluidPressure)))
                tString.Append("," & If(Not String.IsNullOrEmpty(FluidPressureUnits), FluidPressureUnits.Trim, ""))
        End Select
        tString.Append("," & CDecimalWrite(ToSTR(FluidTemperature)))
        tString.Append("," & If(Not String.IsNullOrEmpty(FluidTemperatureUnits), FluidTemperatureUnits.Trim, ""))

        tString.Append("," & CDecimalWrite(ToSTR(FluidDensity)))
        tString.Append("," & FluidDensityUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(FluidViscosity)))
        tString.Append("," & FluidViscosityUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(FluidVaporPressure)))
        tString.Append("," & FluidVaporPressureUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(SpecialCondition)))

        tString.Append("," & CDecimalWrite(ToSTR(ModelStatus)))
        ' An empty or missing PipeClosedBy is written as "None", so this field is never blank.
        tString.Append("," & If(Not String.IsNullOrEmpty(PipeClosedBy), PipeClosedBy, "None"))
        tString.Append("," & CDecimalWrite(ToSTR(WorkspaceID)))
        If OutputDependentDataOnly = False Then
            tString.Append("," & CDecimalWrite(LabelX.ToString))
            tString.Append("," & CDecimalWrite(LabelY.ToString))
            tString.Append("," & CDecimalWrite(VRLabelX.ToString))
            tString.Append("," & CDecimalWrite(VRLabelY.ToString))
            tString.Append("," & CDecimalWrite(ToSTR(ShowNameNum)))
            tString.Append("," & CDecimalWrite(ToSTR(ShowOnWorkspace)))
            tString.Append("," & CDecimalWrite(ToSTR(ShowInModelData)))
            tString.Append("," & CDecimalWrite(ToSTR(ShowInOutput)))
            tString.Append("," & CDecimalWrite(ToSTR(ShowOnVR)))
            ' An unset color is written as -1. Any other color is stored as its OLE integer from
            ' ColorTranslator.ToOle.
            If PipeColor = Color.Empty Then
                tString.Append("," & CDecimalWrite(ToSTR(-1)))
            Else
                tString.Append("," & CDecimalWrite(ToSTR(System.Drawing.ColorTranslator.ToOle(PipeColor))))
            End If
            tString.Append("," & CDecimalWrite(ToSTR(PipeStyle)))
            tString.Append("," & CDecimalWrite(ToSTR(PipeThickness)))
        End If

        tString.Append("," & CDecimalWrite(ToSTR(HeatTransferModel)))
        tString.Append("," & CDecimalWrite(ToSTR(U)))
        tString.Append("," & mvarU_Units.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(Internal_hc)))
        tString.Append("," & CDecimalWrite(ToSTR(mvarAmbientTemperature)))
        tString.Append("," & mvarAmbientTemperatureUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(HTAreaRatio)))
        tString.Append("," & CDecimalWrite(ToSTR(NumDesignAlerts)))
        ' Each design alert writes four fields: set ID, version, then the constant 0 and the text
        ' "None".
        For Idx = 1 To NumDesignAlerts
            tString.Append("," & CDecimalWrite(ToSTR(mvarDesignAlertSetID(Idx))))
            tString.Append("," & CDecimalWrite(ToSTR(mvarDesignAlertVersion(Idx))))
            tString.Append(",0")
            tString.Append(",None")
        Next

        If OutputDependentDataOnly = False Then
            ' The length is that of the trimmed text that follows: "  abc " writes 3 followed by
            ' abc. The reader takes exactly that many characters.
            tString.Append("," & CDecimalWrite(ToSTR(Notes.Trim.Length)))
            tString.Append("," & Notes.Trim)
        End If
        ' version 25 starts here
        tString.Append("," & CDecimalWrite(ToSTR(DesignFactorHeatTransfer)))
        ' Label font settings belong to the workspace display, so they follow the same
        ' full-output-only rule as the label positions.
        If OutputDependentDataOnly = False Then
            tString.Append("," & CBooleanWrite(WSLabelDefaultLocation))
            tString.Append("," & WSLabelFontname)
            tString.Append("," & CDecimalWrite(ToSTR(WSLabelFontSize)))
            tString.Append("," & CDecimalWrite(WSLabelFontBold))
            tString.Append("," & CDecimalWrite(ToSTR(WSLabelFontItalic)))
            tString.Append("," & CDecimalWrite(ToSTR(System.Drawing.ColorTranslator.ToOle(WSLabelColor))))
        End If
        tString.Append("," & CDecimalWrite(ToSTR(mvarOptimizeFlag)))
        ' The size-range name, like the fluid and constraint names, goes through RemoveFluidComma
        ' before it is placed in a comma-separated field.
        tString.Append("," & RemoveFluidComma(PipeSizeRangeName, "", True))
        tString.Append("," & CDecimalWrite(ToSTR(mvarLinkData)))
        tString.Append("," & CDecimalWrite(ToSTR(mvarNumConstraints)))
        ' Writes one constraint name per count, indexed from 1.
        For Idx = 1 To mvarNumConstraints
            tString.Append("," & RemoveFluidComma(mvarConstraintName(Idx), "", True))
        Next
        tString.Append("," & CDecimalWrite(ToSTR(StaticBoundaryAngle)))
        tString.Append("," & ConductivityUnits.Trim)
        tString.Append("," & ThicknessUnits.Trim)
        tString.Append("," & ToSTR(ResistanceGeometry).Trim)
        ' Only the six resistance slots with a nonzero thickness, a nonzero convection
        ' coefficient, or ConductivitySourceType 1 are counted. Empty slots write no field, so
        ' this count is the only way to know how many layer blocks follow.
        numNonZeroHTRes = 0
        For i = 1 To 6
            If mvarHTResistance(i).Thickness <> 0 Or mvarHTResistance(i).ConvectionCoeff <> 0 Or mvarHTResistance(i).ConductivitySourceType = 1 Then numNonZeroHTRes = numNonZeroHTRes + 1
        Next i
        tString.Append("," & CDecimalWrite(ToSTR(numNonZeroHTRes)))
        ' This test is the same one used in the counting loop above. The two must stay identical,
        ' or the count written before them will not match the number of layer blocks that follow.
        For i = 1 To 6
            If (mvarHTResistance(i).Thickness <> 0 Or mvarHTResistance(i).ConvectionCoeff <> 0) Or (mvarHTResistance(i).ConductivitySourceType = 1) Then tString.Append("," & HTResistance(i).BuildData)
        Next i
        tString.Append("," & CDecimalWrite(ToSTR(0))) 'leaving the place for the number of system cost dbs
        tString.Append(",NA") 'Place holder for Cost DB system description
        tString.Append(",NA") 'Place holder for for cost multiplier units
        tString.Append(",NA") 'Place holder for cost multiplier type
        tString.Append("," & CDecimalWrite(ToSTR(StaticBoundaryAngleDownstream)))
        tString.Append("," & CDecimalWrite(ToSTR(MomentumMixingLossUpstream)))
        tString.Append("," & CDecimalWrite(ToSTR(ScalingFactor(diaChangeEnum.diaInput))))
        tString.Append("," & CDecimalWrite(ToSTR(KbaseComponentType)))
        tString.Append("," & CDecimalWrite(ToSTR(NumParallelPipes)))
        ' The count of cost databases in use comes first, followed by one description per
        ' database.
        tString.Append("," & ToSTR(mvarNumCostDBsUsed))
        For i = 1 To mvarNumCostDBsUsed
            tString.Append("," & RemoveFluidComma(mvarCostDBDesc(i), "", True))
        Next i
        tString.Append("," & ToSTR(mvarNumCostMults))
        ' The reader takes the units only when there are multipliers.
        If mvarNumCostMults > 0 Then tString.Append("," & mvarCostMultUnits)

        ' Each multiplier writes a pair: its type, then its value.
        For i = 1 To mvarNumCostMults
            tString.Append("," & ToSTR(mvarCostMultType(i)))
            tString.Append("," & CDecimalWrite(ToSTR(mvarCostMultValue(i))))
        Next
        tString.Append("," & ToSTR(NumService))
        tString.Append("," & ServiceUnits)
        tString.Append("," & CDecimalWrite(ToSTR(ServiceStart)))
        tString.Append("," & CDecimalWrite(ToSTR(ServiceEnd)))
        tString.Append("," & ToSTR(ZeroCostIfOptIsInitial))
        'If variable property are turned off we need to save the fluidindex for every pipe.  If variable
        'properties are turned on, we only need to save the index for temporary pipes
        If SystemData.VariableProperties = 1 Then
            tString.Append("," & ToSTR(FluidIndex))
        Else
            ' When VariableProperties is not 1, only a temporary object with a positive fluid
            ' index keeps that index. Every other pipe writes 0 in this field.
            If ThisIsATempObj And FluidIndex > 0 Then
                tString.Append("," & ToSTR(FluidIndex))
            Else
                'For real pipes, only save the fluid index when variable properties are off
                tString.Append("," & ToSTR(0))
            End If
        End If

        'Note that it is not intuitive that I am saving these things as
        'Single which is not right for the bulk modulus, but the idea is that
        'in the future they could be expressions
        tString.Append("," & CDecimalWrite(ToSTR(FluidBulkModulus)))
        ' The bulk modulus units are written trimmed, directly after the value, the same way as
        ' the other value-and-unit pairs.
        tString.Append("," & FluidBulkModulusUnits.Trim)

        tString.Append("," & CDecimalWrite(ToSTR(PartialFullPct)))

        tString.Append("," & CDecimalWrite(ToSTR(WallThickness)))
        tString.Append("," & WallThicknessUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(ModulusElasticity)))
        tString.Append("," & ModulusElasticityUnits.Trim)
        tString.Append("," & CDecimalWrite(ToSTR(PoissonRatio)))

        tString.Append("," & CDecimalWrite(ToSTR(WavespeedSource)))
        tString.Append("," & CDecimalWrite(ToSTR(Wavespeed)))
        tString.Append("," & WavespeedUnits.Trim)

        tString.Append("," & CDecimalWrite(ToSTR(B)))
        tString.Append("," & CDecimalWrite(ToSTR(NSections)))
        tString.Append("," & CDecimalWrite(ToSTR(RestraintType)))
        tString.Append("," & CDecimalWrite(ToSTR(RestraintValue)))
        tString.Append("," & CDecimalWrite(ToSTR(TransientOutputType)))
        tString.Append("," & ToSTR(NumTransientOutputSections))
        ' Writes the user-entered output sections in order from index 1.
        For Idx = 1 To NumTransientOutputSectionsUser
            tString.Append("," & CDecimalWrite(ToSTR(TransientOutputSectionsUser(Idx))))
        Next Idx

        tString.Append("," & CDecimalWrite(ToSTR(NumThermalPipeSections)))
        tString.Append("," & CDecimalWrite(mvarHeatFluxWithConvection))
        tString.Append("," & mvarHeatFluxWithConvectionUnits.Trim)

        'Reference Pressure
        tString.Append("," & CDecimalWrite(ReferencePressureType))
        tString.Append("," & CDecimalWrite(ReferencePressure))
        tString.Append("," & ReferencePressureUnits.Trim)
        tString.Append("," & CDecimalWrite(ReferencePressureLocation))


        ' The eight equivalent-length slots 0 to 7 write an index and quantity pair only where the
        ' quantity is positive. For example, a quantity of 2 in slot 0 and 1 in slot 5 gives
        ' ",0,2,5,1" after the count.
        tString.Append("," & CDecimalWrite(ToSTR(NumberOfEquivLengthTypes)))
        For i = 0 To 7
            If PipeEquivLengthTableQuantities(i) > 0 Then
                tString.Append("," & CDecimalWrite(i))
                tString.Append("," & CDecimalWrite(PipeEquivLengthTableQuantities(i)))
            End If
        Next
        tString.Append("," & CBooleanWrite(IncludeInSectioning))
        tString.Append("," & ToSTR(SegmentLenghtDisplayType))

        'For ambient fluid
        tString.Append("," & ToSTR(AmbientFluidDB))
        tString.Append("," & ToSTR(AmbientFluidType))
        tString.Append("," & AmbientFluidName.Trim)

        tString.Append("," & ToSTR(AmbientFluidID))
        tString.Append("," & CDecimalWrite(AmbientFluidPressure))
        tString.Append("," & AmbientFluidPressureUnits.Trim)
        tString.Append("," & CDecimalWrite(AmbientFluidVelocity))
        tString.Append("," & AmbientFluidVelocityUnits.Trim)
        tString.Append("," & PipeSoilDepthUnits.Trim)
        tString.Append("," & ToSTR(AmbientFluidPhase))

        tString.Append("," & CDecimalWrite(ToSTR(RockSoilRigidity)))
        tString.Append("," & RockSoilRigidityUnits.Trim)

        ' TraceType goes through CStr rather than ToSTR before it is written.
        tString.Append("," & CDecimalWrite(CStr(TraceType)))
        tString.Append("," & CDecimalWrite(PowerPerLen.ToString))
        tString.Append("," & PowerPerLenUnits.Trim)
        tString.Append("," & CDecimalWrite(NumTurnsPerLen.ToString))
        tString.Append("," & NumTurnsPerLenUnits.Trim)
        tString.Append("," & CBooleanWrite(NoSnap))
        tString.Append("," & CBooleanWrite(isJctConnector))

        'Pipe temperature override
        tString.Append("," & CBooleanWrite(UseTemperatureOverride))
        tString.Append("," & CDecimalWrite(TemperatureOverride))
        tString.Append("," & TemperatureOverrideUnits.Trim)

        tString.Append("," & CBooleanWrite(ShowEquivalentLengths))
        tString.Append("," & EquivLengthUnits.Trim)

        ' This is the last field. No separator follows it.
        tString.Append("," & CDecimalWrite(BuriedPipePercentWavespeedIncreased))

        ' Returns the finished record. The method does not store it, and the pipe's state is left
        ' as it was.
        Return tString.ToString

    End Function

End Class
