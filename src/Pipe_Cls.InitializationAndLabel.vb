' Sets up a pipe object's default state, keeps two pieces of derived state in order, and builds
' and places the pipe's workspace label. The constructor runs the initializer, which creates the
' six heat-transfer resistances before calling the ordering routine and seeds the cost database
' list with "%ALL%" through AddCostDB. UpdateLabel takes the first and last of the pipe's vertex
' coordinates, using the diagram link's point count as the last index, to pick one of four
' orientation cases. It then builds the label text from the workspace display flags and, when
' default placement is on, positions the label beside the midpoint or middle vertex. Finally it
' adds color-map and display-text layer lines and symbol text, then repaints the views.
Option Strict Off
Option Explicit On

Imports Northwoods.Go

Partial Friend Class Pipe_Cls
#Region "Public Methods"
    ''' <summary>
    ''' Builds a 1-based order of the six resistances. Slots 1, 2 and 6 always end up holding 1, 2
    ''' and 6. Each of resistances 3 to 5 whose InternalResistanceFlag is -1 swaps with the slot
    ''' just before it. For example, if only 3 is flagged the order is 1,3,2,4,5,6. If 3 and 4 are
    ''' flagged it is 1,3,4,2,5,6, because the displaced 2 keeps moving right. If only 5 is flagged
    ''' it is 1,2,3,5,4,6. Entries 3 to 5 of mvarHTResistance must exist before this runs.
    ''' </summary>
    Friend Sub UpdateHTResistanceOrder()
        mvarHTResistanceOrder(1) = 1
        mvarHTResistanceOrder(2) = 2
        Dim Index As Integer = 2
        Dim Num As Integer = 3
        Do Until Num > 5
            Index = Index + 1
            If mvarHTResistance(Num).InternalResistanceFlag = -1 Then
                Dim TempNum As Integer = mvarHTResistanceOrder(Index - 1)
                mvarHTResistanceOrder(Index - 1) = Num
                mvarHTResistanceOrder(Index) = TempNum
            Else
                mvarHTResistanceOrder(Index) = Num
            End If
            Num = Num + 1
        Loop
        Index = Index + 1
        mvarHTResistanceOrder(Index) = 6
    End Sub
    ''' <summary>
    ''' Adds a description to the 1-based cost database list unless an equal string is already
    ''' present, so duplicates are ignored. For example, the initializer's "%ALL%" call takes the
    ''' count from 0 to 1.
    ''' </summary>
    Friend Sub AddCostDB(ByRef DBDesc As String)
        Dim I As Integer
        Dim Index As Integer = 0

        For I = 1 To mvarNumCostDBsUsed
            If mvarCostDBDesc(I) = DBDesc Then
                Index = I
                Exit For
            End If
        Next I

        If Index = 0 Then
            mvarNumCostDBsUsed = mvarNumCostDBsUsed + 1
            ' ReDim Preserve keeps the earlier entries. It also works after ClearAllCostDBs has
            ' erased the array, in which case it allocates a new one.
            ReDim Preserve mvarCostDBDesc(mvarNumCostDBsUsed)
            mvarCostDBDesc(mvarNumCostDBsUsed) = DBDesc
        End If

    End Sub
    ''' <summary>
    ''' Removes the first matching description by moving the last entry into its slot and shrinking
    ''' the array. For example, removing A from A,B,C leaves C,B, so list order is not kept. A
    ''' description that is not present changes nothing.
    ''' </summary>
    Friend Sub RemoveCostDB(ByRef DBDesc As String)
        Dim I As Integer
        Dim Index As Integer = 0

        For I = 1 To mvarNumCostDBsUsed
            If mvarCostDBDesc(I) = DBDesc Then
                Index = I
                Exit For
            End If
        Next I

        If Index > 0 Then
            mvarCostDBDesc(Index) = mvarCostDBDesc(mvarNumCostDBsUsed)
            mvarNumCostDBsUsed = mvarNumCostDBsUsed - 1
            ' When the count drops to 0, this leaves an array with only the unused slot 0.
            ReDim Preserve mvarCostDBDesc(mvarNumCostDBsUsed)
        End If

    End Sub
    ''' <summary>
    ''' Erase sets the array to Nothing. A later AddCostDB reallocates it through its ReDim
    ''' Preserve.
    ''' </summary>
    Friend Sub ClearAllCostDBs()
        mvarNumCostDBsUsed = 0
        Erase mvarCostDBDesc
    End Sub
#End Region

    ''' <summary>
    ''' Sets every field to its starting value. Many unit strings start as "None", and several
    ''' numeric fields start at -1. Ordering matters in two places: the resistances must exist
    ''' before UpdateHTResistanceOrder runs, and the cost-multiplier units must be read before the
    ''' multiplier defaults are chosen.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' In EXE_Mode, a failing assignment is skipped and the remaining defaults are still set.
        If EXE_Mode Then On Error Resume Next

        LoadFlag = False
        PipeIndex = 0 'index to the PIPE array
        Name = "Pipe"
        InternalInsulationExists = False

        mvarLengthUnits = "None"
        mvarElevationUnits = "None"
        mvarNumLengthSegments = 0
        mvarGeometry = 0
        VertexType = 0

        ' New Single(2) {} gives indices 0 to 2.
        mvarXactual = New Single(2) {}
        mvarYactual = New Single(2) {}
        mvarZactual = New Single(2) {}
        ActualXYZUnits = "None"

        mvarIDUnits = "None"

        NonCylinderDimension1Units = "None"
        NonCylinderDimension2Units = "None"

        RoughnessDB = "None"
        ' ShowEquivalentLengths is read here, before this routine sets it to False near the end.
        ' Otherwise the loss type comes from the global parameter data.
        If ShowEquivalentLengths Then
            RoughnessType = 3
        Else
            RoughnessType = ComponentData.ParameterData.LossType
        End If

        RoughnessUnits = "None"
        Material = "None"

        Size = "None"
        MaterialType = "None"
        SolverSize = "None"
        SolverMaterialType = "None"

        mvarAddLossObj = New PipeFittingLoss
        PipeLossString = ""
        NumberOfEquivLengthTypes = 0
        PipeTotalEquivLengthFeet = 0.0#
        PipeEquivLengthTableQuantities = New Single(7) {}

        DesignFactor(diaChangeEnum.diaInput) = ComponentData.ParameterData.DesignFactorPipe
        DesignFactorLosses = ComponentData.ParameterData.DesignFactorPipeLosses
        DesignFactorHeatTransfer = ComponentData.ParameterData.DesignFactorHeatTransfer
        mvarNumParallelPipes = 1
        mvarPartialFullPct = -1

        InitialFlowUnits = "None"

        FluidPressureUnits = "None"
        FluidTemperatureUnits = "None"
        FluidDensityUnits = "None"
        FluidViscosityUnits = "None"
        FluidBulkModulusUnits = "None"
        FluidVaporPressureUnits = "None"

        WallThicknessUnits = "None"
        ModulusElasticityUnits = "None"
        PoissonRatio = 0
        RockSoilRigidity = 0
        RockSoilRigidityUnits = "None"

        BuriedPipePercentWavespeedIncreased = 7.0#

        WavespeedUnits = "None"
        WavespeedSource = PipeWavespeedSource.LookupSolver
        B = 0
        NSections = 0

        '==============================
        'INITIALIZE DEFAULT SUPPORTS
        RestraintType = RestraintTypeEnum.UnRestrained
        mvarViscosityData = New ViscosityModel

        PipeClosedBy = ""
        SpecialCondition = 0
        ModelStatus = 0

        WorkspaceID = 1

        ' The pipe's own diagram link, as ReverseFlow makes it; the label and point accessors
        ' below go through it.
        mGoPipe = New AFTView_Pipe("")
        mGoPipe.AFTPipe = Me
        ' These placeholder label coordinates are replaced by UpdateLabel only while
        ' WSLabelDefaultLocation is True, and it is set True below.
        LabelX = -999999
        LabelY = -999999
        VRLabelX = -999999
        VRLabelY = -999999

        ShowNameNum = ComponentData.WorkspacePref.ShowNameNum
        ShowOnWorkspace = 5
        ShowInModelData = -1
        ShowInOutput = -1
        Call SetShowOnVRDefault()

        PipeColor = System.Drawing.Color.Empty
        PipeStyle = -1
        PipeThickness = -1


        'Thermal
        HeatTransferModel = HT.Adiabatic
        U = 0
        U_Units = "None"
        Internal_hc = 0
        AmbientTemperature = 0
        AmbientTemperatureUnits = "None"
        HTAreaRatio = 1
        WallTempUnits = "None"
        HeatFluxWithConvectionUnits = "None"
        TraceType = TraceTypeEnum.Flux
        PowerPerLenUnits = "None"
        NumTurnsPerLenUnits = "None"
        mvarIsothermalTemperatureDegR = -1

        NumDesignAlerts = 0
        Notes = ""

        ScalingFactor(diaChangeEnum.diaInput) = 0.0#

        NSLResistanceData = New RawDataSet

        WSLabelDefaultLocation = True   ' Workspace Label Location (True = default)
        mvarOptimizeFlag = 0
        PipeSizeRangeName = "None"
        mvarLinkData = 0

        ClearConstraints()
        mvarMaxNumConstParams = 0
        ZeroCostIfOptIsInitial = 0

        StaticBoundaryAngle = -1
        StaticBoundaryAngleDownstream = -1


        MomentumMixingLossUpstream = 0

        ResistanceGeometry = 0
        For I As Integer = 1 To 6
            mvarHTResistance(I) = New HeatTransferResistance()
            mvarHTResistance(I).ResistanceType = I
            mvarHTResistance(I).Conductivity = -1
        Next
        ' This must follow the loop, because the ordering reads InternalResistanceFlag of entries
        ' 3 to 5.
        Call UpdateHTResistanceOrder()

        mvarPipeWallHT = New PipeHeatTransfer()

        mvarAmbientConvectionCoef = -1
        mvarInternalConvectionCoefUser = -1

        ConductivityUnits = "None"
        ThicknessUnits = "None"
        ' Set initial cost DB flags.
        PipeCostDBDesc = "NA"
        AddLossCostDBDesc = "NA"
        FlangeCostDBDesc = "NA"
        ' This starts the cost database list with one entry, making mvarNumCostDBsUsed equal to 1.
        Call AddCostDB("%ALL%")

        mvarNumCostMults = 4
        mvarCostMultUnits = ComponentData.ParameterData.PreferredUnits(PreferredUnitSystem.Pipe_Cls_CostMultiplierUnit)
        ' ReDim to 4 gives indices 0 to 4. Only 1 to 4 are filled.
        ReDim mvarCostMultType(mvarNumCostMults)
        ReDim mvarCostMultValue(mvarNumCostMults)

        mvarCostMultType(1) = optobjCostTypeEnum.optobjCostTypeMaterial
        mvarCostMultType(2) = optobjCostTypeEnum.optobjCostTypeInstallation
        mvarCostMultType(3) = optobjCostTypeEnum.optobjCostTypeMaintenance
        mvarCostMultType(4) = CType(0, optobjCostTypeEnum)
        ' Either choice is a neutral multiplier: 100 when the preferred unit is "Percent", and 1.0
        ' otherwise.
        If mvarCostMultUnits = "Percent" Then
            mvarCostMultValue(1) = 100.0#
            mvarCostMultValue(2) = 100.0#
            mvarCostMultValue(3) = 100.0#
            mvarCostMultValue(4) = 100.0#
        Else
            mvarCostMultValue(1) = 1.0#
            mvarCostMultValue(2) = 1.0#
            mvarCostMultValue(3) = 1.0#
            mvarCostMultValue(4) = 1.0#
        End If

        NumService = 2       'Total number of all cost items
        ServiceUnits = ComponentData.ParameterData.PreferredUnits(PreferredUnitSystem.Pipe_Cls_ServiceUnit)
        ServiceStart = -9999.0#
        ServiceEnd = -9999.0#

        mvarNumCostTypeAmounts = 0
        mvarNumAddLossCostTypeAmounts = 0

        mvarLengthTotalFeet = 0.0#
        mvarIDFeet = 0.0#
        mvarSolverIDFeet = 0.0#
        mvarArea = 0.0#
        mvarSolverAreaSqFt = 0.0#
        mvarDuctWidthFeet = 0.0#
        mvarSolverDuctWidthFeet = 0.0#
        mvarDuctHeightFeet = 0.0#
        mvarSolverDuctHeightFeet = 0.0#

        'System required variables for sizing.
        ContinuousDiaFt = 0.0#
        ContinuousWidthFt = 0.0#
        ContinuousHeightFt = 0.0#
        DiaNumDiscreteFromCont = 0
        WidthNumDiscreteFromCont = 0
        HeightNumDiscreteFromCont = 0

        DesignFactorSolver = -1
        epsSolver = -1
        ScalingFactorSolver = -1

        NumThermalPipeSections = 10
        FluidIndex = 1
        FluidGroup = 0

        NumTransientOutputSectionsUser = 5
        ' This fills user output sections 1 to 5 with -1. The array must already hold index 5.
        For I As Integer = 1 To NumTransientOutputSectionsUser
            mvarTransientOutputSectionsUser(I) = -1
        Next I

        ReferencePressureType = ComponentData.ParameterData.PressureType
        ReferencePressureUnits = "None"
        ReferencePressureLocation = PipeReferencePressureLocation.Start
        'flag indicating whether this should be used in sectioning
        IncludeInSectioning = True
        SegmentLenghtDisplayType = PipeSegmentLengthDisplayType.AutoLine

        AmbientFluidDB = 6
        AmbientFluidType = 0
        AmbientFluidName = "AIR"
        AmbientFluidID = 2810321184
        AmbientFluidPhase = 1
        AmbientFluidPressure = 0
        AmbientFluidPressureUnits = "None"
        AmbientFluidVelocity = 0
        AmbientFluidVelocityUnits = "None"
        PipeSoilDepthUnits = "None"

        NoSnap = False
        isJctConnector = False
        JctConnectorLinkGroup = 0

        UseTemperatureOverride = False
        TemperatureOverride = 0.0#
        TemperatureOverrideUnits = "None"

        ShowEquivalentLengths = False
        EquivLengthUnits = "None"

        Exit Sub
    End Sub
    ''' <summary>
    ''' Any exception thrown by the initializer is caught and discarded, so construction still
    ''' completes. Fields assigned before the failing step keep their defaults, and the later ones
    ''' are left unset.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Try
            Class_Initialize_Renamed()
        Catch ex As Exception

        End Try
    End Sub
#Region "Update Graphic"
    ''' <summary>
    ''' Recomputes the label text, colors, symbols and, when default placement is on, LabelX and
    ''' LabelY. All four orientation cases build the text the same way. Names 1, 2, 4 and 8 of
    ''' IsTextShownOnWksp add, in turn, the current LabelText, the pipe Name, and the size or
    ''' schedule, each on its own line.
    ''' </summary>
    Friend Sub UpdateLabel(Optional ByRef UpdateLocation As Boolean = True)
        Dim LabelOffset, nY, HorizontalCoordinateOffset, lng, hgt, alpha, beta, gamma, sinA As Single
        Dim text As String
        Dim x, y As Single
        Dim mid_index As Integer

        Dim SingleSizeSchedText As Boolean = True
        Dim PrintSizeText As Boolean
        Dim PrintScheduleText As Boolean

        Dim drawLabel As AFTDiagramLabel = GoPipe.AFTLabel
        Dim labelMargin As Integer = 4
        ' A link with no points has no end vertices to measure from, so nothing is updated.
        If (CType(mGoPipe.RealLink, GoStroke).PointsCount = 0) Then Exit Sub

        'Change pipe label color to "undefined" if status menu is active and pipe has a material with undefined physical properties
        If FORMMenus.tb_View_ShowObjectStatus.Pressed And Not Defined Then
            drawLabel.TextColor = ComponentData.WorkspacePref.UndefinedColor
        Else
            If WSLabelColor.IsEmpty Then
                drawLabel.TextColor = ComponentData.WorkspacePref.PipeLabelColor
            Else
                drawLabel.TextColor = WSLabelColor
            End If
        End If

        ' A per-pipe font overrides the workspace font only when one has been set.
        If WSLabelFont Is Nothing Then
            drawLabel.Font = ComponentData.WorkspacePref.WkspFont
        Else
            drawLabel.Font = WSLabelFont
        End If

        ' From here on, errors in EXE_Mode skip to the next statement. The early exit and the
        ' color and font setup above are not covered.
        If EXE_Mode Then On Error Resume Next

        'Select case what to display next to pipe
        If ShowNameNum = PropertyGridNameNumber.isNameNumber Then
            text = LabelText
        Else
            text = ""
        End If

        ' The direction cosine and sine run from the first vertex to the last. The sine uses y1
        ' minus yLast so that upward on screen, where y grows downward, counts as positive. When
        ' both ends coincide, travN is 0 and both values become NaN, so none of the four cases
        ' below matches and the label is neither rewritten nor moved.
        Dim travN As Single = Math.Sqrt(
            (mvarX(1) - mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount)) ^ 2 + (mvarY(1) - mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) ^ 2)
        Dim dirCosN As Single = (mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount) - mvarX(1)) / travN
        Dim dirSinN As Single = (mvarY(1) - mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) / travN
        'offset for vertices of T, Y connector
        HorizontalCoordinateOffset = 12
        'Assign mid_index
        mid_index = CType(mGoPipe.RealLink, GoStroke).PointsCount \ 2 + 1
        ' At this point LabelText holds the "P" number prefix, and the cases below copy that into
        ' the label when flag 1 is shown.
        LabelText = "P" & CommonStrings.ToSTR(Number) & " "
        'Print indexes and leg number/type if Dev menu Analysis checkbox is enabled
        Dim DevInfo As String = ""
        ' Index, leg and leg-type text is collected only outside EXE_Mode, from the developer menu
        ' toggles. It is appended to LabelText at the end.
        If EXE_Mode = False Then
            If FORMMenus.TB_DEVELOPER_PRINTINDEXES.Checked Then
                DevInfo = DevInfo & "(" & PipeIndex.ToString() & ") "
            End If
            If FORMMenus.TB_DEVELOPER_PRINTLEGS.Checked Then
                DevInfo = DevInfo & "L" & PipeInWhichLeg.ToString & " "
            End If
            If FORMMenus.TB_DEVELOPER_PRINTLEGTYPES.Checked Then
                DevInfo = DevInfo & "- " & SolveMod.GetLegTypeShort(PipeInWhichLeg) & " "
            End If
        End If

        ' This case covers a pipe running right and down (or level), or left and up (or level) on
        ' screen.
        If (dirCosN > 0 And dirSinN <= 0) Or (dirCosN < 0 And dirSinN >= 0) Then
            If IsTextShownOnWksp(1) Then
                text = LabelText
            Else
                text = ""
            End If

            'Check whether wrap Pipe Identifier
            If IsTextShownOnWksp(2) Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + Name
            End If

            'Check whether wrap pipe size & schedule
            PrintSizeText = IsTextShownOnWksp(4)
            PrintScheduleText = IsTextShownOnWksp(8)

            If PrintSizeText Or PrintScheduleText Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + GetSizeSchedText(SingleSizeSchedText, PrintSizeText, PrintScheduleText)
            End If

            drawLabel.Text = text
            GoPipe.AFTLabel = drawLabel

            ' The offset math uses absolute direction components. The signs of the perpendicular
            ' shift are therefore fixed separately in each case.
            If WSLabelDefaultLocation Then
                dirCosN = Math.Abs(dirCosN)
                dirSinN = Math.Abs(dirSinN)
                ' Width is padded by the margin and height is reduced by it. The offset is half
                ' the padded box's diagonal plus 12.
                lng = drawLabel.Width + labelMargin
                hgt = drawLabel.Height - labelMargin
                ' Worked example: a 40 by 24 label gives lng 44 and hgt 20. The half diagonal is
                ' 24.17, so the offset is 36.17. On a level pipe from (0,100) to (200,100), beta
                ' is 0 and gamma is atan(20/44), about 0.427. That gives nY of about 14.97, x of
                ' 100, y of about 114.97, and a final label corner of (78, 124.97).
                LabelOffset = 0.5 * Math.Sqrt(hgt ^ 2 + lng ^ 2) + HorizontalCoordinateOffset
                ' alpha is the end-to-end slope and beta is its angle. A vertical pipe never
                ' reaches this line, because vertical pipes fall into the last two cases.
                alpha = (mvarY(1) - mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) / (mvarX(1) - mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount))
                beta = Math.Atan(alpha)
                ' This avoids dividing by zero, using roughly a right angle when the padded width
                ' is 0.
                If lng = 0 Then
                    gamma = 1.57
                Else
                    gamma = Math.Atan(hgt / lng)
                End If
                ' Adding the label's diagonal angle to the pipe's angle scales the offset, so a
                ' label on a steeper pipe is pushed further out.
                sinA = beta + gamma
                nY = LabelOffset * Math.Sin(sinA)
                'If no curves
                If CType(mGoPipe.RealLink, GoStroke).PointsCount = 2 Then
                    ' A straight pipe is labelled at its midpoint, shifted nY along the
                    ' perpendicular.
                    x = 0.5 * (mvarX(1) + mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount)) - nY * dirSinN
                    y = 0.5 * (mvarY(1) + mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) + nY * dirCosN
                Else
                    Dim tempY As Single
                    ' tempY is the height of the straight end-to-end line at the middle vertex's
                    ' x. Comparing it with the middle vertex shows which side of that line the
                    ' bend lies on.
                    tempY = mvarY(1) - mvarX(1) * alpha + mvarX(mid_index) * alpha
                    ' The label is pushed from the middle vertex away from the chord, on the same
                    ' side as the vertex, so it sits outside the bend.
                    If mvarY(mid_index) < tempY Then
                        x = mvarX(mid_index) + nY * dirSinN
                        y = mvarY(mid_index) - nY * dirCosN
                    Else
                        x = mvarX(mid_index) - nY * dirSinN
                        y = mvarY(mid_index) + nY * dirCosN
                    End If
                End If
                LabelX = x - lng / 2
                LabelY = y + hgt / 2
            End If

        ElseIf (dirCosN > 0 And dirSinN > 0) Or (dirCosN < 0 And dirSinN < 0) Then

            ' This case covers a pipe running right and up, or left and down on screen. Here the
            ' perpendicular points the other way, so the x shifts below carry the opposite signs
            ' from the first case.
            If IsTextShownOnWksp(1) Then
                text = LabelText
            Else
                text = ""
            End If

            'Check whether wrap Pipe Identifier
            If IsTextShownOnWksp(2) Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + Name
            End If

            'Check whether wrap pipe size & schedule
            PrintSizeText = IsTextShownOnWksp(4)
            PrintScheduleText = IsTextShownOnWksp(8)

            If PrintSizeText Or PrintScheduleText Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + GetSizeSchedText(SingleSizeSchedText, PrintSizeText, PrintScheduleText)
            End If

            drawLabel.Text = text
            GoPipe.AFTLabel = drawLabel
            If WSLabelDefaultLocation Then
                dirCosN = Math.Abs(dirCosN)
                dirSinN = Math.Abs(dirSinN)
                lng = drawLabel.Width + labelMargin
                hgt = drawLabel.Height - labelMargin
                LabelOffset = 0.5 * Math.Sqrt(hgt ^ 2 + lng ^ 2) + HorizontalCoordinateOffset
                alpha = (mvarY(1) - mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) / (mvarX(1) - mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount))
                ' The absolute slope keeps beta positive for these rising or falling pipes.
                beta = Math.Atan(Math.Abs(alpha))
                If lng = 0 Then
                    gamma = 1.57
                Else
                    gamma = Math.Atan(hgt / lng)
                End If
                sinA = beta + gamma
                nY = LabelOffset * Math.Sin(sinA)
                'If no curves
                If CType(mGoPipe.RealLink, GoStroke).PointsCount = 2 Then
                    x = 0.5 * (mvarX(1) + mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount)) + nY * dirSinN
                    y = 0.5 * (mvarY(1) + mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) + nY * dirCosN
                Else
                    Dim tempY As Single
                    tempY = mvarY(1) - mvarX(1) * alpha + mvarX(mid_index) * alpha
                    If mvarY(mid_index) < tempY Then
                        x = mvarX(mid_index) - nY * dirSinN
                        y = mvarY(mid_index) - nY * dirCosN
                    Else
                        x = mvarX(mid_index) + nY * dirSinN
                        y = mvarY(mid_index) + nY * dirCosN
                    End If
                End If
                LabelX = x - lng / 2
                LabelY = y + hgt / 2
            End If

        ElseIf mvarY(1) < mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount) Then
            ' This case covers a vertical pipe drawn downward on screen, where dirCosN is 0 and
            ' the start is above the end.
            If IsTextShownOnWksp(1) Then
                text = LabelText
            Else
                text = ""
            End If

            'Check whether wrap Pipe Identifier
            If IsTextShownOnWksp(2) Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + Name
            End If

            'Check whether wrap pipe size & schedule
            PrintSizeText = IsTextShownOnWksp(4)
            PrintScheduleText = IsTextShownOnWksp(8)

            If PrintSizeText Or PrintScheduleText Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + GetSizeSchedText(SingleSizeSchedText, PrintSizeText, PrintScheduleText)
            End If

            drawLabel.Text = text
            GoPipe.AFTLabel = drawLabel
            If WSLabelDefaultLocation Then
                lng = drawLabel.Width + labelMargin
                ' In both vertical cases the height here is enlarged by the margin, unlike the
                ' sloped cases where it is reduced. The label is raised by this amount.
                hgt = drawLabel.Height + labelMargin

                If CType(mGoPipe.RealLink, GoStroke).PointsCount = 2 Then
                    ' A straight vertical pipe gets its label 12 units right of the midpoint and
                    ' one padded height above it.
                    LabelX = 0.5 * (mvarX(1) + mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount)) + HorizontalCoordinateOffset
                    LabelY = 0.5 * (mvarY(1) + mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) - hgt
                Else
                    'Update label position only when necessary
                    If (mvarX(mid_index) < mvarX(1)) Then
                        ' When the middle vertex lies left of the start, the label sits at the
                        ' vertex's x with no horizontal offset. Otherwise it is shifted 12 units
                        ' right.
                        LabelX = mvarX(mid_index)
                        LabelY = mvarY(mid_index) - hgt
                    Else
                        LabelX = mvarX(mid_index) + HorizontalCoordinateOffset
                        LabelY = mvarY(mid_index) - hgt
                    End If
                End If
            End If

        ElseIf mvarY(1) > mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount) Then
            ' This case covers a vertical pipe drawn upward on screen. The placement matches the
            ' previous case.
            If IsTextShownOnWksp(1) Then
                text = LabelText
            Else
                text = ""
            End If

            'Check whether wrap Pipe Identifier
            If IsTextShownOnWksp(2) Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + Name
            End If

            'Check whether wrap pipe size & schedule
            PrintSizeText = IsTextShownOnWksp(4)
            PrintScheduleText = IsTextShownOnWksp(8)

            If PrintSizeText Or PrintScheduleText Then
                If (Not String.IsNullOrEmpty(text)) Then
                    text = text + vbCrLf
                End If
                text = text + GetSizeSchedText(SingleSizeSchedText, PrintSizeText, PrintScheduleText)
            End If

            drawLabel.Text = text
            GoPipe.AFTLabel = drawLabel
            If WSLabelDefaultLocation Then
                hgt = drawLabel.Height + labelMargin

                If CType(mGoPipe.RealLink, GoStroke).PointsCount = 2 Then
                    LabelX = 0.5 * (mvarX(1) + mvarX(CType(mGoPipe.RealLink, GoStroke).PointsCount)) + HorizontalCoordinateOffset
                    LabelY = 0.5 * (mvarY(1) + mvarY(CType(mGoPipe.RealLink, GoStroke).PointsCount)) - hgt
                Else
                    'Update label position only when necessary
                    If (mvarX(mid_index) < mvarX(1)) Then
                        LabelX = mvarX(mid_index)
                        LabelY = mvarY(mid_index) - hgt
                    Else
                        LabelX = mvarX(mid_index) + HorizontalCoordinateOffset
                        LabelY = mvarY(mid_index) - hgt
                    End If
                End If
            End If
        End If
        'Add custom info to the pipe workspace label (legs and index OR from model data layering)
        Dim pmsAlreadyPrinted As New List(Of ParameterCombination)
        ' Extra lines come first from the active color-map layer, when it adds values to the
        ' workspace, and then from each visible display-text layer in ascending layersort order.
        Dim PrintPipeSymbols As Boolean = False
        Dim extraLabel As String = ""
        Dim mapLayerID As Integer = GlobalDeclarations.FORMMDI.WorkspaceLayers.CurrentColorMapLayerID()
        If mapLayerID > -1 AndAlso ColorMapInfoByLayer.ContainsKey(mapLayerID) Then
            Dim cmi As Graphics.ColorMapInfo = ColorMapInfoByLayer(mapLayerID)
            If cmi.AddValueToWorkspace Then
                Dim cmiText As String = cmi.GetEvaluatedValueStringForPipe(PipeIndex)
                If Not String.IsNullOrEmpty(cmiText) Then
                    extraLabel += cmiText + vbCrLf
                End If
            End If
        End If
        ' Layers are skipped unless they are visible display-text layers with a spec that lists
        ' this pipe's Number.
        For Each wl As Workspace_Layers_DS.LayerRow In WorkspaceLayersDS.Layer.Select("", "layersort asc")
            Dim ID As Integer = wl.LayerID
            If wl.LayerCategory = LayerCategoryEnum.categoryDisplayText And wl.LayerVisible Then
                If Not DisplayTextSpecByLayer.ContainsKey(ID) Then Continue For
                If Not DisplayTextSpecByLayer(ID).AppliedPipeTags.ContainsKey(Me.Number) Then Continue For
                Dim displayTextInfo As ObjectDisplayText = DisplayTextSpecByLayer(ID).AppliedPipeTags(Me.Number)

                'Use Pipe symbols - any layer
                If DisplayTextSpecByLayer(ID).ShowPipeSymbols Then PrintPipeSymbols = True
                For Each entry As String In displayTextInfo.DisplayTexts
                    ' Each entry holds three fields separated by "║" (group, ID and a name) before
                    ' a "┴", and the display text after it. CInt throws if either of the first two
                    ' fields is not numeric.
                    Dim parts As String() = entry.Split("┴"c)(0).Split("║"c)
                    Dim text2 As String = entry.Split("┴"c)(1)
                    Dim parm As New ParameterCombination(
                        CType(CInt(parts(0)), ComponentData.OutputParamGroupEnum), CInt(parts(1)), parts(2))
                    ' Duplicates are detected with List.Contains, so they depend on
                    ' ParameterCombination's equality. Only the first layer's line for a given
                    ' parameter is kept.
                    If pmsAlreadyPrinted.Contains(parm) Then 'prevent duplicate lines on the same label
                        Continue For
                    End If
                    pmsAlreadyPrinted.Add(parm)
                    ' This one parameter is placed at the top of the extra text. All other lines
                    ' are appended in order.
                    If parm.Group = ComponentData.OutputParamGroupEnum.paramGroupPipeSpecial AndAlso parm.ID = 2 Then
                        extraLabel = text2 + vbCrLf + extraLabel
                    Else
                        extraLabel = extraLabel + text2 + vbCrLf
                    End If
                Next
                displayTextInfo = Nothing
            End If
        Next
        ' Trimming removes the CR and LF characters from both ends, so the last line has no
        ' trailing break.
        extraLabel = extraLabel.Trim(vbCrLf.ToCharArray)
        ' LabelText keeps the layer text plus the developer info. The next call overwrites it at
        ' the "P" prefix assignment before the label text is built.
        LabelText = extraLabel + DevInfo
        ' The symbol text uses the closed-junction color. A connector pipe shows only "C" and
        ' skips the other symbols.
        If PrintPipeSymbols Then
            GoPipe.Label.SCLabelColor = ComponentData.WorkspacePref.ClosedJctColor
            If isJctConnector Then
                GoPipe.Label.SCLabelText = "C"
            Else
                GoPipe.Label.SCLabelText = ""
                ' The closed symbol is shown only when closed symbols are enabled and
                ' SpecialCondition is 1.
                If ComponentData.WorkspacePref.UseClosedSymbols = True Then
                    If SpecialCondition = 1 Then
                        GoPipe.Label.SCLabelText = ComponentData.WorkspacePref.ClosedPipeSymbol.ToString.Trim
                    Else
                        GoPipe.Label.SCLabelText = ""
                    End If
                End If
                'Add GSC symbol if activated and present
                If ComponentData.WorkspacePref.GSCVariable <> " " And IsGSCVariable = True And
                   FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                    ' Both GSC symbols need a preference symbol other than a single space, the
                    ' pipe's own flag, and use-level GSC access.
                    GoPipe.AFTLabel.SCLabelText = GoPipe.AFTLabel.SCLabelText & ComponentData.WorkspacePref.GSCVariable.ToString.Trim
                End If
                If ComponentData.WorkspacePref.GSCGoal <> " " And IsGSCGoal = True And
                   FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                    GoPipe.Label.SCLabelText = GoPipe.Label.SCLabelText & ComponentData.WorkspacePref.GSCGoal.ToString.Trim
                End If
                ' The fitting symbol is added when the pipe has loss text or a positive total
                ' equivalent length.
                If String.IsNullOrEmpty(PipeLossString) = False Then
                    GoPipe.Label.SCLabelText = GoPipe.Label.SCLabelText & ComponentData.WorkspacePref.PipeFittingSymbol.ToString.Trim
                Else
                    If PipeTotalEquivLengthFeet > 0.0# Then
                        GoPipe.Label.SCLabelText = GoPipe.Label.SCLabelText & ComponentData.WorkspacePref.PipeFittingSymbol.ToString.Trim
                    End If
                End If
            End If
        Else
            ' With no layer asking for symbols, the symbol text is cleared.
            GoPipe.AFTLabel.SCLabelText = ""
        End If

        ' The views are invalidated so the new text, color and position are repainted.
        GoPipe.InvalidateViews()
    End Sub

#End Region

End Class
