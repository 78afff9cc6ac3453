Option Strict Off
Option Explicit On

Imports System.Drawing.Color
Imports Northwoods.Go
Imports NationalInstruments.Analysis.Dsp.Filters
Imports EGIS.ShapeFileLib
Imports D2DPlotCls

Partial Friend Class Pipe_Cls


#Region "Model Data File Read Write"


	Friend Sub ParseData(ByRef DataString As String, Optional ByRef OrigFileAppNum As GlobalDeclarations.appNumbers = GlobalDeclarations.appNumbers.appNumberCurrent, Optional ByRef OrigFileVer As Single = 0)

        ' This subroutine reads an aft Model File that has already been opened.

        If GlobalDeclarations.EXE_Mode Then
            On Error Resume Next
        End If

        ' Local Variables
        Dim TestOKSource As Boolean
        Dim IntegerData As Integer
        Dim SingleData As Single
        Dim BooleanData As Boolean
        Dim N As Integer
        Dim n1 As Integer
        Dim NumPts As Integer
        Dim Index As Integer
        Dim Index1 As Integer
        Dim Sep As Integer
        Dim X As Single
        Dim Y As Single
        Dim XC, YC As Single
        Dim TestOK As Boolean
        Dim tmpStr As String
        Dim LossVersion As String
        Dim DAID As Integer
        Dim DATransType As Integer
        Dim TempHTResistance As HeatTransferResistance
        Dim LocErr As Integer
        Dim Len As Integer
        Dim BackupValue As Boolean
        Dim PipeLineColor As Integer
        Dim UseOld As Boolean

        ' Load Version
        BackupValue = LoadFlag
        LoadFlag = True

        TestOKSource = False
        Index = 1
        Sep = 0
        UseOld = False

        If (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberFathom And OrigFileVer <= 7.0!) _
          Or (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberArrow And OrigFileVer <= 4.0!) _
          Or (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberImpulse And OrigFileVer <= 4.0!) _
          Or (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberMercury And OrigFileVer <= 7.0!) _
          Or (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberTitan And OrigFileVer <= 4) Then
            UseOld = True
        End If


        ' -------------------------------------------------------------------------------
        ' mvarNumber - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, mvarNumber, LocErr)

        ' -------------------------------------------------------------------------------
        ' mvarName - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, mvarName, LocErr, True)

        ' -------------------------------------------------------------------------------
        ' mvarLengthUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        LengthUnits = tmpStr

        ' -------------------------------------------------------------------------------
        ' mvarElevationUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        If CommonStrings.EmptyString(tmpStr) Then tmpStr = LengthUnits
        ElevationUnits = tmpStr

        ' BeginElevation - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        BeginElevation = SingleData

        ' Number of Length Segments
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        ClearAllLengthSegments()

        ' Read Pipe Segment
        For N = 1 To IntegerData

            ' Length
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, X, LocErr)

            ' Elevation Change
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, Y, LocErr)

            AddLengthSegment(X, Y)

        Next N

        ' Collapse Segments into one
        '------------------------------------
        If mvarNumLengthSegments > 1 Then

            Y = LengthSegmentEndElev(mvarNumLengthSegments)
            X = LengthTotal
            ClearAllLengthSegments()
            AddLengthSegment(X, Y)

        End If

        ' ---------------------------------------------------------------------------

        ' Read Number Of Graphic Vertices
        ' ------------------------------------------------------------------------
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, VertexType, LocErr)
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, NumPts, LocErr)
        ReDim mvarXactual(NumPts)
        ReDim mvarYactual(NumPts)
        ReDim mvarZactual(NumPts)

        ' NumPts does not = NumLengthSegments + 1.  At the place where the
        ' flow splits, two vertices exist in the same spot.  In the model file re-write
        ' they are NOT re-written to the Model File.
        ' Points are 1-based like the writer's, and replace the ones the link held.
        CType(mGoPipe.RealLink, GoStroke).ClearPoints()
        For N = 1 To NumPts

            ' X coordinate
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, X, LocErr)

            ' Y coordinate
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, Y, LocErr)

            ' Convert from Twips to Pixels if loading from pre version 8 app
            If UseOld Then
                X = Graphics.ConvertTwipsToPixelsX(X)
                Y = Graphics.ConvertTwipsToPixelsY(Y)
            End If
            CType(mGoPipe.RealLink, GoStroke).AddPoint(X, Y)

            ' Get Z-axis coordinate (not converted)
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, mvarZ(N), LocErr)

            ' Actual X, Y and Z coordinates
            If VertexType = 1 Then

                ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, mvarXactual(N), LocErr)
                ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, mvarYactual(N), LocErr)
                ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, mvarZactual(N), LocErr)

            End If

        Next

        ' Read Actual X & Y Coordinate Units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, ActualXYZUnits, LocErr, True)

        ' Read Defined
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, Defined, LocErr)

        ' Read Locked
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, Locked, LocErr)

        ' Read Upstream Jct Index
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, UpstreamJctLabel, LocErr)

        ' Read Downstream Jct Index
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, DownstreamJctLabel, LocErr)

        ' Read Pipe ID
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        ID = SingleData

        ' Read Pipe ID Units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        IDUnits = tmpStr

        ' Read Non-Cylinder Dimension 1
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        NonCylinderDimension1 = SingleData

        ' Read Non-Cylinder Dimension 1 Units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        NonCylinderDimension1Units = tmpStr

        ' Read Non-Cylinder Dimension 2
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        NonCylinderDimension2 = SingleData

        ' Read Non-Cylinder Dimension 2 Units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        NonCylinderDimension2Units = tmpStr

        ' Read Roughness DB File
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        RoughnessDB = tmpStr

        ' Read Roughness Type
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        RoughnessType = IntegerData

        ' Read Roughness Value
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        Roughness = SingleData


        ' Read Roughness Units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        RoughnessUnits = tmpStr

        ' -------------------------------------------------------------------------------
        ' mvarViscosityData -  New object
        mvarViscosityData = Nothing
        mvarViscosityData = New ViscosityModel
        mvarViscosityData.ParseData(DataString, Index)
        mvarViscosityData.zs = 0

        ' -------------------------------------------------------------------------------
        ' Geometry.
        ' If Geometry is <> 0, then annulus.
        ' No mention of an Annulus in Pipes.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        Geometry = IntegerData
        If Geometry <> 0 Then
            Debug.Assert(False)
            Geometry = 0
        End If

        ' -------------------------------------------------------------------------------
        ' mvarMaterial - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, Material, LocErr, True)

        ' -------------------------------------------------------------------------------
        ' mvarSize - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, Size, LocErr, True)

        ' -------------------------------------------------------------------------------
        ' mvarMaterialType - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, MaterialType, LocErr, True)

        ' Hardcode Transition for Pipelines
        If Material = "Steel" And MaterialType.Length > 1 Then
            If (MaterialType.Substring(MaterialType.Length - 1) = "S" And MaterialType.Substring(0, 1) <> "X") Then
                Material = "Stainless Steel"
            End If
        End If

        ' ------------------------------------------------------------------------------
        ' Take care of all material conversions (ONLY FATHOM or ARROW files)
        If UseOld = True Then

            ' The following code block is to catch changes made to pipe parameters in the Pipe_Mod but were not made to the BuildSizeList module
            ' So several pipes in the new combined database would not be the same size as the corresponding values in the pipe property dialog.

            ConvertOldAFTMaterial(Material, Size, MaterialType)

        Else

            ' If the model came from current or Fathom 8 we don't need to convert the old files as they already have the new conventional diameters
            ' but we may fall into an exception where the database had S schedule instead of just S in a previous version

            If Material = "Stainless Steel - ANSI" Then
                ' only sch S pipe in pre exception database was 10S
                If (OrigFileAppNum = appNumbers.appNumberFathom And OrigFileVer = 8.0!) Then

                    If (CommonStrings.ToUpperAFT(MaterialType.Substring(MaterialType.Length - 1)) <> "S") Then

                        If Pipe_Mod.IsPipeMSTInDatabase(Material, Size, MaterialType) = False Then
                            MaterialType += "S"
                        End If

                    End If

                ElseIf OrigFileAppNum = appNumbers.appNumberCurrent And GetAppNumber("") = 1 And GetAppVersion("") = 8 Then

                    If (CommonStrings.ToUpperAFT(MaterialType.Substring(MaterialType.Length - 1)) <> "S") Then

                        If Pipe_Mod.IsPipeMSTInDatabase(Material, Size, MaterialType) = False Then
                            MaterialType += "S"
                        End If

                    End If

                End If
            End If

        End If

        ' -------------------------------------------------------------------------------
        ' Read Roughness type for Valid DB Check
        Dim tmpCombo As AFTComboBox = New AFTComboBox()
        Load_Roughness_Text(tmpCombo)
        ' Default to False
        TestOK = False
        For Len = 0 To tmpCombo.AFTList.Count - 1
            If tmpCombo.AFTList.Item(Len).Value = RoughnessType Then
                ' Match Found
                TestOK = True
            End If
        Next Len

        ' mvarLosses - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, mvarLosses, LocErr)

        ' mvarPipeLossString (Alternate Loss Patterns later versions 7.0+) - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)

        If tmpStr.Length < ComponentData.AddLossMgr.addLossVer.Length Then
            ' empty string - no add losses assigned to pipe
            PipeLossString = ""
        Else

            ' convert old style add losses (6.0) to new add loss scheme (7.0+)
            LossVersion = tmpStr.Substring(0, ComponentData.AddLossMgr.addLossVer.Length)

            Select Case LossVersion
                Case Is = "06 "
                    ' newest version no conversion necessary
                    tmpStr = CommonStrings.RightX(tmpStr, ComponentData.AddLossMgr.addLossVer.Length)
                Case Is = "05 "
                    ' converted to newest version ala 7.1 (had to change the conversion for valve loss for the bypass vlv element (866 now)
                    tmpStr = CommonStrings.RightX(tmpStr, ComponentData.AddLossMgr.addLossVer.Length)
                    tmpStr = ConvertF5AddLossString(tmpStr)
                    If (mvarLosses > 0.0! And CommonStrings.EmptyString(tmpStr)) Then
                        tmpStr = CommonStrings.ToSTR(800) + ":1:" + CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(mvarLosses)) + ":-1"
                    End If
                Case Else
                    ' 6.0 string format - need to convert to 7.1 format
                    ' ala 7.0
                    tmpStr = ConvertF4AddLossString(tmpStr)

                    ' ala 7.1
                    tmpStr = ConvertF5AddLossString(tmpStr)
                    ' and more recently added bypass loss
                    If (mvarLosses > 0.0! And CommonStrings.EmptyString(tmpStr)) Then
                        tmpStr = CommonStrings.ToSTR(800) + ":1:" + CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(mvarLosses)) + ":-1"
                    End If
            End Select

            If CommonStrings.EmptyString(tmpStr) OrElse tmpStr = "None" Then
                PipeLossString = ""
            Else
                PipeLossString = tmpStr
            End If

        End If

        ' mvarDesignFactor - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        DesignFactor(GlobalDeclarations.diaChangeEnum.diaInput) = SingleData

        ' mvarDesignFactorLosses - single.
        ' Attic variable...used for entry, but not displayed to user in maintenance dialog (different design factors for pipe and fittings - removed from code and dialog 12/06/02)
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, DesignFactorLosses, LocErr)

        ' InitialFlowType - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, InitialFlowType, LocErr)
        InitialFlowType = 1
        ' InitialFlow - double.
        ModelFileRead_Mod.GetDoubleData(DataString, Index, Sep, InitialFlow, LocErr)

        ' mvarInitialFlowUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, InitialFlowUnits, LocErr, True)

        ' FluidType - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, FluidType, LocErr)

        ' mvarFluidName - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidName, LocErr, True)
        FluidName = CommonStrings.AddFluidComma(FluidName, True)
        FluidName = If(FluidName = "None", "", FluidName)

        Select Case (FluidType)

            Case 2, 3, 4, 6, 7
                ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, FluidPressure, LocErr)
                ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidPressureUnits, LocErr, True)
                FluidPressureUnits = If(FluidPressureUnits = "None", "", FluidPressureUnits)

        End Select

        ' mvarFluidTemperature - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, FluidTemperature, LocErr)
        ' mvarFluidTemperatureUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidTemperatureUnits, LocErr, True)
        FluidTemperatureUnits = If(FluidTemperatureUnits = "None", "", FluidTemperatureUnits)

        ' mvarFluidDensity - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, FluidDensity, LocErr)
        ' mvarFluidDensityUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidDensityUnits, LocErr, True)

        ' mvarFluidViscosity - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, FluidViscosity, LocErr)
        ' mvarFluidViscosityUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidViscosityUnits, LocErr, True)

        ' FluidVaporPressure - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, FluidVaporPressure, LocErr)
        ' FluidVaporPressureUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidVaporPressureUnits, LocErr, True)

        ' mvarSpecialCondition - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        SpecialCondition = 0

        ' ModelStatus - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ModelStatus, LocErr)
        ' mvarPipeClosedBy - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, PipeClosedBy, LocErr, True)
        PipeClosedBy = If(PipeClosedBy = "None", "", PipeClosedBy)

        ' Read Workspace ID
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, WorkspaceID, LocErr)

        ' Read label points
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, XC, LocErr)
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, YC, LocErr)
        If UseOld Then
            LabelX = XCenter + Graphics.ConvertTwipsToPixelsX(XC)
            LabelY = YCenter + Graphics.ConvertTwipsToPixelsY(YC)
        Else
            LabelX = XC
            LabelY = YC
        End If

        ' Vertex Label Offsets
        '------------------------
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, VRLabelX, LocErr)
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, VRLabelY, LocErr)

        ' Convert from Twips to Pixels if loading from pre version 8 app
        If UseOld Then
            If VRLabelX > -99999 Then
                VRLabelX = Graphics.ConvertTwipsToPixelsX(VRLabelX)
                VRLabelY = Graphics.ConvertTwipsToPixelsY(VRLabelY)
                VRLabelX = XCenter + VRLabelX
                VRLabelY = YCenter + VRLabelY
            End If
        End If

        ' Read Show Name Number
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ShowNameNum, LocErr)

        ' Read Display in Input Window (rectangle centered text flag)
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

        ' Read Show in ModelData
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ShowInModelData, LocErr)

        ' Read Show in Output
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ShowInOutput, LocErr)

        ' Read Show on VR Flag
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ShowOnVR, LocErr)

        ' Read Pipe Line Color
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, PipeLineColor, LocErr)
        If PipeLineColor = -1 Then
            PipeColor = Empty
        Else
            PipeColor = ColorTranslator.FromOle(PipeLineColor)
        End If

        ' Read Pipe Line Style
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, PipeStyle, LocErr)

        ' Read Pipe Line Thickness
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, PipeThickness, LocErr)

        ' Load Version 2 Change (ARROW) Changed PipeColor = &H0
        ' to PipeColor = vbBlack.  In other words treat All blacks
        ' as empties...So they can take default values like other
        ' visuals

        If (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberArrow And OrigFileVer = 2.0!) Then
            PipeColor = Empty
            PipeStyle = -1
            PipeThickness = -1
        End If

        ' HT Version 6
        ' Read HeatTransferModel Flag
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        ' Parse Data
        If IntegerData = 7 Or IntegerData = 1 Or IntegerData = 4 Or IntegerData = 3 Then
            ' Pipe cannot have a convection HT model (i.e. last param..."userCurveModel". So HT is disabled.
            HeatTransferModel = GlobalDeclarations.HT.Adiabatic
        Else
            HeatTransferModel = IntegerData
        End If

        ' HT Version 3
        ' Read U For Pipe
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        U = SingleData
        ' Read U Units for Pipe
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        U_Units = tmpStr

        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, Internal_hc, LocErr)

        ' HT Version 6
        ' Read Exterior Fluid Temperature Value
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        ' Parse Data
        AmbientTemperature = SingleData

        ' Then the units (string data)
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        AmbientTemperatureUnits = tmpStr

        ' Read HTAreaRatio
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, HTAreaRatio, LocErr)
        If HTAreaRatio <= 0 Then HTAreaRatio = 1

        ' System Wall Thickness
        If (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberArrow And OrigFileVer = 2.0!) Then
            TestOKSource = True
        ElseIf (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberFathom And OrigFileVer = 4.0!) Then
            TestOKSource = True
        End If

        ' -----------------------------------------------------------------------------------

        ' Read Number Design Alerts from Model File
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

        ClearAllDesignAlerts()
        For N = 1 To IntegerData
            ' Read Index Unique ID
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, DAID, LocErr)
            ' Read Design Alert Type Number
            ' HT Version 6
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, DATransType, LocErr)

            ' DA ID conversion for all previous versions when Pipe HT Models were implemented
            Select Case OrigFileAppNum

                Case GlobalDeclarations.appNumbers.appNumberFathom, GlobalDeclarations.appNumbers.appNumberMercury

                    If OrigFileVer <= 7 Then
                        If DATransType = 1 Then
                            DATransType = 0
                        Else
                            DATransType = 1
                        End If
                    End If

                Case GlobalDeclarations.appNumbers.appNumberArrow, GlobalDeclarations.appNumbers.appNumberImpulse, GlobalDeclarations.appNumbers.appNumberTitan

                    If OrigFileVer <= 4 Then
                        If DATransType = 1 Then
                            DATransType = 0
                        Else
                            DATransType = 1
                        End If
                    End If

            End Select

            ' HT Version 6
            ' Read Design Alert Value
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            ' HT Version 6
            ' Read Design Alert Units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)

            ' If we found one of the Auto Convert conditions then...convert it to a disabled alert
            If DATransType >= 2 Then
                ' Add new DA to the list.
                AddDesignAlert(DAID, 3)
                ' compute any other alerts (pipe case the setting to disabled always adds at most one 2ndary alert
                If DATransType = 2 Then

                    If Not ComponentData.ConvertedAlertIDs Is Nothing AndAlso ComponentData.ConvertedAlertIDs.Keys.Count > 0 Then

                        If ComponentData.ConvertedAlertIDs.ContainsKey(DAID) Then

                            For n1 = 0 To ComponentData.ConvertedAlertIDs(DAID).Count - 1
                                AddDesignAlert(ComponentData.ConvertedAlertIDs(DAID)(n1), 3)
                            Next

                        End If

                    End If
                End If

            Else
                ' Add new DA to the list.
                IntegerData = ComponentData.DesignAlertMgr.ConvertAndAddOldDA(DAID, DATransType, SingleData, tmpStr)
                AddDesignAlert(ComponentData.DesignAlertMgr.DesignAlertSet(IntegerData).DASetID, 3)
            End If
        Next

        ' Read number characters required for model data in model data string
        ' ------------------------------------------------
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        If IntegerData > 0 And (Index + IntegerData - 1) <= DataString.Length Then
            ' Read Notes Cells steps back a character to include the beginning character of the note...in all other cases
            'its a delimeter...in notes its the opening double quotation mark.
            Notes = DataString.Substring(Index - 1, IntegerData)
            ' move index past the note string (skipping the end " delimeter
            Index = Index + IntegerData + 1
        Else
            ' progress counter by 1 for closing double quotation mark on empty string
            Index = Index + 1
        End If

        ' Read Design Factor Heat Transfer
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, DesignFactorHeatTransfer, LocErr)
        DesignFactorHeatTransfer = 1.0

        ' Read workspace default location flag
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, WSLabelDefaultLocation, LocErr)

        ' Read font name
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, WSLabelFontname, LocErr, True)

        ' Read font point size
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, WSLabelFontSize, LocErr)
        ' Read font bold flag
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, WSLabelFontBold, LocErr)
        ' Read font italic flag
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, WSLabelFontItalic, LocErr)

        If CommonStrings.EmptyString(WSLabelFontname) Then
            WSLabelFont = Nothing
        End If

        ' Read font color
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        WSLabelColor = Empty

        ' Read Pipe OptimizeFlag - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, mvarOptimizeFlag, LocErr)

        ' Check if in the Optimization Model if it was decided not to Optimize!
        If mvarOptimizeFlag = -1 Or mvarOptimizeFlag = 4 Then
            mvarOptimizeFlag = 5
        End If

        ' Read Pipe Size Range Name
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        PipeSizeRangeName = CommonStrings.AddFluidComma(tmpStr, True)

        ' Read LinkData flag - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, mvarLinkData, LocErr)

        ' Read number of constraints
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, n1, LocErr)

        ' Read constraints
        ' Reformat constraint database names to their comma delimited form
        For N = 1 To n1
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            AddConstraint(CommonStrings.AddFluidComma(tmpStr, True))
        Next N

        ' static pressure angle boundary condition
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, StaticBoundaryAngle, LocErr)

        ' Version 17 && EGP 20 Changes for new heat transfer scheme
        ' ---------------------------------------------------------
        If TestOKSource = False Then

            ' Read Conductivity Units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, ConductivityUnits, LocErr, True)
            ' Read Thickness Units
            tmpStr = "None"
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)

            ThicknessUnits = tmpStr

            ' Added to facilitate later versions (multiple source types for R2 later changed to fixed source type
            ' therefrom all successive versions will require multiple source types for R2
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ResistanceGeometry, LocErr)

        End If

        ' HT Version 8
        ClearHTResistance(0)

        If TestOKSource = False Then

            If LocErr = 0 Then

                ' Number of Heat Transfer Resistances
                ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

                For N = 1 To IntegerData

                    TempHTResistance = Nothing
                    TempHTResistance = New HeatTransferResistance

                    TempHTResistance.ParseData(DataString, Index, OrigFileAppNum, OrigFileVer)
                    DAID = TempHTResistance.ResistanceType

                    mvarHTResistance(DAID) = Nothing
                    mvarHTResistance(DAID) = TempHTResistance

                Next

                TempHTResistance = Nothing

            End If

        Else

            For N = 1 To 6

                mvarHTResistance(N).ResistanceType = N
                mvarHTResistance(N).Applied = 0

            Next N

            mvarHTResistance(6).Applied = True
            mvarHTResistance(6).ConvectionCoeff = U
            If Internal_hc = -1 Then
                mvarHTResistance(1).Applied = Internal_hc
                mvarHTResistance(1).ConvectionCoeff = 0.0!
                mvarHTResistance(1).ConductivitySourceType = 1
                mvarHTResistance(1).HTAreaRatio = HTAreaRatio
            Else
                mvarHTResistance(1).ConductivitySourceType = 1
                mvarHTResistance(1).Applied = 0
                mvarHTResistance(6).HTAreaRatio = HTAreaRatio
            End If

            HTAreaRatio = 1.0!
            U = -1.0!
            Internal_hc = 0

            If Not CommonStrings.UnitsExist(ConductivityUnits) Then ConductivityUnits = ComponentData.ParameterData.PreferredUnits(15)
            If Not CommonStrings.UnitsExist(ThicknessUnits) Then ThicknessUnits = ComponentData.ParameterData.PreferredUnits(10)

        End If

        ' -------------------------------------------------------------------------------
        ' Read pipe costing data

        If Not (OrigFileAppNum = GlobalDeclarations.appNumbers.appNumberArrow And OrigFileVer = 2.0!) Then

            ' Read number of component cost databases
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

            ' Read component cost databases
            For N = 1 To IntegerData
                ' aftdb file
                ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
                ' index
                ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

                ' don't add index...just get the file name for use with the new solution method
                tmpStr = CommonStrings.AddFluidComma(tmpStr, True)
            Next N

            ' read pipe cost description field 
            ' (just use the general CostDB member variable)
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            PipeCostDBDesc = CommonStrings.AddFluidComma(tmpStr, True)

            ' read addloss cost description field
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            AddLossCostDBDesc = CommonStrings.AddFluidComma(tmpStr, True)

            ' read surface amenities field    
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)

        End If

        ' ---------- BEGIN NEW DESIGN ALERTS (New Versions 7.1.1 and Fathom 4.1) -----------------------------
        ' Read Static Boundary Downstream Angle - single.
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, StaticBoundaryAngleDownstream, LocErr)
        ' Read Momentum Mixing Loss Upstream
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, MomentumMixingLossUpstream, LocErr)

        If StaticBoundaryAngleDownstream > 0 Then
            PipeStaticPressureBoundaryAvailable = True
        End If

        If MomentumMixingLossUpstream = -1 Then
            PipeStaticPressureBoundaryAvailable = True
        End If

        ' ---------- END NEW DESIGN ALERTS (New Versions 7.1.1 and Fathom 4.1) -----------------------------

        ' Read ScalingFactor
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        If LocErr = 0 Then
            ScalingFactor(GlobalDeclarations.diaChangeEnum.diaInput) = SingleData
        End If

        ' -------------------------------------------------------------------------------
        ' Read mvarKbaseComponentType - integer.
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, KbaseComponentType, LocErr)

        ' -------------------------------------------------------------------------------
        ' Read Number Parallel Pipes - integer.
        IntegerData = NumParallelPipes
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
        NumParallelPipes = IntegerData

        ' -------------------------------------------
        ' remove former cost databases (if any)
        ClearAllCostDBs()

        ' Number of Cost Databases
        ' -------------------------------
        ' NOTE: Due to migration of cost capability from here to the SolutionData and CostComponentData classes,
        ' this code needs to continue to "read in" the old values but not assign them to any (grandfathered) variables

        ' Read framework types
        IntegerData = 0
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

        If IntegerData > 0 Then

            ' read framework types list
            For N = 1 To IntegerData

                ' db filepath
                tmpStr = ""
                ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)

                If Not String.IsNullOrEmpty(tmpStr) Then
                    ' grab db filename
                    tmpStr = CommonStrings.AddFluidComma(tmpStr, True)
                    AddCostDB(tmpStr)
                End If

            Next

        Else

            ' If it's a v6.n or earlier model file with costing info - then set cost db to ALL
            If LocErr <> 0 Then
                AddCostDB("%ALL%")
            End If

        End If

        ' If user had "All Cost Databases" selected for pipe or fitting cost framework, then assign that value
        If PipeCostDBDesc = "All Cost Databases" And mvarNumCostDBsUsed = 0 Then
            AddCostDB("%ALL%")
        ElseIf (Not String.IsNullOrEmpty(PipeCostDBDesc)) And mvarNumCostDBsUsed = 0 Then

            If PipeCostDBDesc <> "NA" Then

                ' filter out and combine former cost db sources that are one in the same
                AddCostDB(PipeCostDBDesc)

            End If

        End If

        ' clear out description now that actual framework types are known
        PipeCostDBDesc = "NA"

        ' Read cost multipliers
        IntegerData = 0
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

        If IntegerData > 0 Then

            ' get the cost mult units
            tmpStr = ""
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)

            ' assign unless models created during baseline but with an enduall derivative model
            If Not String.IsNullOrEmpty(tmpStr) Then mvarCostMultUnits = tmpStr.Trim

            ' get all the "other" associated cost info which came later
            For N = 1 To IntegerData

                ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
                ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)

                Index1 = 0

                ' see if the existing cost mult type exists
                For Len = 1 To mvarNumCostMults

                    If mvarCostMultType(Len) = IntegerData Then
                        Index1 = Len
                        Exit For
                    End If

                Next Len

                If Index1 = 0 Then

                    ' add a new cost mult
                    mvarNumCostMults = mvarNumCostMults + 1

                    ' Size cost type array
                    ReDim Preserve mvarCostMultType(mvarNumCostMults)

                    ' Size cost value array
                    ReDim Preserve mvarCostMultValue(mvarNumCostMults)

                    ' Set Index1 pointer to the last element
                    Index1 = mvarNumCostMults

                End If

                ' Store the new data
                mvarCostMultType(Index1) = IntegerData
                mvarCostMultValue(Index1) = SingleData

            Next N

        End If

        ' -------------------------------------------------------------------------------
        ' Read General Costing Service Period
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, NumService, LocErr)

        ' -------------------------------------------------------------------------------
        ' Read ServiceUnits - string.
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, ServiceUnits, LocErr, True)

        ' -------------------------------------------------------------------------------
        ' Parse Data
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, ServiceStart, LocErr)

        ' -------------------------------------------------------------------------------
        ' Parse Data
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, ServiceEnd, LocErr)

        ' Read ZeroCostIfOptIsInitial
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, ZeroCostIfOptIsInitial, LocErr)

        ' Index Used when referencing a fluid database import
        ' -------------------------------------------------------------------------------
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, FluidIndex, LocErr)

        ' Read Bulk Modulus
        ' -------------------------------------------------------------------------------
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, FluidBulkModulus, LocErr)
        ' Read Bulk Modulus Units
        ' -------------------------------------------------------------------------------
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, FluidBulkModulusUnits, LocErr, True)

        ' read partial full flow percent
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        If LocErr = 0 Then
            PartialFullPct = SingleData
        End If

        ' read wall thickness
        If LocErr = 0 Then
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                WallThickness = SingleData
            End If

            ' read wall thickness units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            If LocErr = 0 Then
                WallThicknessUnits = tmpStr
            End If

            ' read modulus of elasticity
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                ModulusElasticity = SingleData
            End If

            ' modulus of elasticity units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            If LocErr = 0 Then
                ModulusElasticityUnits = tmpStr
            End If

            ' poisson ratio
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                PoissonRatio = SingleData
            End If

            ' read wavespeed source
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, WavespeedSource, LocErr)

            ' read wavespeed
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                Wavespeed = SingleData
            End If

            ' read wavespeed units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            If LocErr = 0 Then
                WavespeedUnits = tmpStr
            End If

            ' read pipe area
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, B, LocErr)

            ' read number sections
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
            If LocErr = 0 Then
                NSections = IntegerData
            End If

            ' read restraint type
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
            If LocErr = 0 Then
                RestraintType = IntegerData
            End If

            ' read restraint value
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                RestraintValue = SingleData
            End If

            ' read transient output type
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, TransientOutputType, LocErr)

            ' read num output sections
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
            If LocErr = 0 Then
                NumTransientOutputSections = IntegerData
            End If

            ' read output sections
            ' ---------------------------
            For N = 1 To NumTransientOutputSectionsUser

                ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)

                If LocErr = 0 Then
                    TransientOutputSectionsUser(N) = IntegerData
                End If

            Next N

        End If

        If LocErr = 0 Then
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, NumThermalPipeSections, LocErr)
        End If

        ' heat flux
        If LocErr = 0 Then
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                HeatFluxWithConvection = SingleData
            End If
            ' heat flux units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            If LocErr = 0 Then
                HeatFluxWithConvectionUnits = tmpStr
            End If

        End If

        ' read reference pressure type
        If LocErr = 0 Then
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
            If LocErr = 0 Then
                ReferencePressureType = IntegerData
            End If
            ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
            If LocErr = 0 Then
                ReferencePressure = SingleData
            End If
            ' reference pressure units
            ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
            If LocErr = 0 Then
                ReferencePressureUnits = tmpStr
            End If
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
            If LocErr = 0 Then
                ReferencePressureLocation = IntegerData
            End If
        End If

        If LocErr = 0 Then
            ' read number of various equivalent lengths units
            ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
            If LocErr = 0 Then
                NumberOfEquivLengthTypes = IntegerData
            End If

            ' read equivalent lengths
            For N = 1 To NumberOfEquivLengthTypes
                ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, IntegerData, LocErr)
                If LocErr = 0 Then

                    ' get the value
                    ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)

                    If LocErr = 0 Then
                        ' assign the value by units type into array
                        PipeEquivLengthTableQuantities(IntegerData) = SingleData
                    End If

                End If
            Next
        End If

        ' include in sectioning
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, BooleanData, LocErr)
        If LocErr = 0 Then
            IncludeInSectioning = BooleanData
        End If

        ' display units
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, SegmentLenghtDisplayType, LocErr)

        ' ambient fluid database
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, AmbientFluidDB, LocErr)

        ' ambient fluid type
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, AmbientFluidType, LocErr)

        ' ambient fluid name
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, AmbientFluidName, LocErr, True)

        ' ambient fluid ID
        ModelFileRead_Mod.GetLongData(DataString, Index, Sep, AmbientFluidID, LocErr)

        ' ambient fluid pressure
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, AmbientFluidPressure, LocErr)

        ' ambient fluid pressure units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, AmbientFluidPressureUnits, LocErr, True)

        ' ambient fluid velocity
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, AmbientFluidVelocity, LocErr)

        ' ambient fluid velocity units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, AmbientFluidVelocityUnits, LocErr, True)

        ' soil depth units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, PipeSoilDepthUnits, LocErr, True)

        ' ambient fluid phase
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, AmbientFluidPhase, LocErr)

        ' read rock soil rigidity
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, SingleData, LocErr)
        If LocErr = 0 Then
            RockSoilRigidity = SingleData
        End If

        ' read rock soil rigidity units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, tmpStr, LocErr, True)
        If LocErr = 0 Then
            RockSoilRigidityUnits = tmpStr
        End If

        ' read trace data
        ModelFileRead_Mod.GetIntegerData(DataString, Index, Sep, TraceType, LocErr)

        ' power per len data
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, PowerPerLen, LocErr)
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, PowerPerLenUnits, LocErr, True)

        ' num turns per len data
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, NumTurnsPerLen, LocErr)
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, NumTurnsPerLenUnits, LocErr, True)

        ' read snap property
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, NoSnap, LocErr)

        ' read jct connector 
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, isJctConnector, LocErr)

        ' read output temperture override data
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, UseTemperatureOverride, LocErr)
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, TemperatureOverride, LocErr)
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, TemperatureOverrideUnits, LocErr, True)

        ' show equiv length property
        ModelFileRead_Mod.GetBooleanData(DataString, Index, Sep, ShowEquivalentLengths, LocErr)

        ' equivalent lengths units
        ModelFileRead_Mod.GetStringData(DataString, Index, Sep, EquivLengthUnits, LocErr, True)

        ' read wavespeed increase for buried
        ModelFileRead_Mod.GetSingleData(DataString, Index, Sep, BuriedPipePercentWavespeedIncreased, LocErr)

        If (GlobalDeclarations.OriginalFileAppNum = appNumbers.appNumberFathom And GlobalDeclarations.OriginalFileVersion < 13.0) Then
            Select Case ComponentData.SystemData.AltLossFactorMethod_DEAD
                ' equivalent length
                Case Is = GlobalDeclarations.alternateLossMethodEnum.alternateLossMethodEquivLength_English
                    EquivLengthUnits = "feet"
                    ShowEquivalentLengths = True
                Case Is = GlobalDeclarations.alternateLossMethodEnum.alternateLossMethodEquivLength_Metric
                    EquivLengthUnits = "meters"
                    ShowEquivalentLengths = True
                Case Else
                    EquivLengthUnits = "None"
                    ShowEquivalentLengths = False
            End Select
        End If

        If GetAppNumber("") <> 1 Then
            ' override to disabled the equiv length data if not fathom
            If ShowEquivalentLengths Then
                ShowEquivalentLengths = False
                EquivLengthUnits = "None"
            End If
        End If

        ' reset the roughness type if it was not found in the roughness list
        If Not TestOK Then
            If ShowEquivalentLengths Then
                RoughnessType = 3
            Else
                RoughnessType = ComponentData.ParameterData.LossType
            End If
            RoughnessUnits = "None"
        End If

        ' Set Thickness and U Units
        ThicknessUnits = mvarThicknessUnits
        U_Units = mvarU_Units

        LoadFlag = False

        If NumThermalPipeSections < 1 Then
            NumThermalPipeSections = ComponentData.SolutionData.NumPipeThermSections
        End If

        If Not ThisIsATempObj Then
            ' Update control tag index 
            ComponentData.PipeTagRegister.UpdateTagIndexMap(mvarNumber, PipeIndex)
        End If

        ' CalcPipeArea depends on pipe ID units
        CalcPipeArea(GlobalDeclarations.diaChangeEnum.diaInput, False)
        RoughnessChange()
        UpdateHTWallThickness(GlobalDeclarations.diaChangeEnum.diaInput)
        'Important that this be called AFTER References and Wall Thickness are set so U_value
        'can be the correct computed heat transfer resistances
        UpdateConvCoefficients(0)

        ' if no equiv length - then set sum equiv length to zero
        PipeTotalEquivLengthFeet = 0.0!

        ' update pipe equivalent length total
        If ShowEquivalentLengths Then
            PipeTotalEquivLengthFeet = Update_Pipe_EquivLength_Total()

        End If

        ' HT Version 6
        UpdateHTResistanceOrder()

        ' do not spread for new modelfile created objects
        ' only undo/redo should dictate removal of jct connector property
        isJctConnector = False

        LoadFlag = BackupValue

    End Sub

#End Region

End Class
