''' <summary>
''' Questions about the model's pipes as a whole, the pipe material table lookups and the texts the
''' pipe object shows.
''' </summary>
Module Pipe_Mod

    ' Roughness type codes (Pipe_Cls.RoughnessType) as the GSC and XTS transfers name them: eps in
    ' length units, eps/D, smooth (nothing to scale), Hazen-Williams C and explicit f (both scaled by
    ' the design factor), absolute resistance.
    Friend Const RoughnessTypeEpsDirect As Integer = 0
    Friend Const RoughnessTypeEpsDirectOverIDFraction As Integer = 1
    Friend Const RoughnessTypeIgnore As Integer = 2
    Friend Const RoughnessTypeAbsolute As Integer = 3
    Friend Const RoughnessTypeRelative As Integer = 4
    Friend Const RoughnessTypeEpsDirectUnits As Integer = 10

    ' Rows of Pipe_Cls.PipeEquivLengthTableQuantities.
    Friend Const equivLengthLossTypeElbow_Large_Screwed As Integer = equivLengthLossTypeElbowEnum.equivLengthLossTypeElbow_Large_Screwed
    Friend Const equivLengthLossTypeElbow_90_Reg_Welded As Integer = equivLengthLossTypeElbowEnum.equivLengthLossTypeElbow_90_Reg_Welded
    Friend Const equivLengthLossTypeElbow_45_Reg_Flanged As Integer = equivLengthLossTypeElbowEnum.equivLengthLossTypeElbow_45_Reg_Flanged
    Friend Const equivLengthLossTypeTee_Flow_Thru_Run_Screwed As Integer = 1
    Friend Const equivLengthLossTypeValve_Gate_Fullopen As Integer = equivLengthLossTypeValveEnum.equivLengthLossTypeValve_Gate_Fullopen
    Friend Const equivLengthLossTypeValve_Glove_Wide_Open As Integer = equivLengthLossTypeValveEnum.equivLengthLossTypeValve_Glove_Wide_Open
    Friend Const equivLengthLossTypeValve_Plug_Cock_90Degree As Integer = equivLengthLossTypeValveEnum.equivLengthLossTypeValve_Plug_Cock_90Degree

    ''' <summary>True when at least one pipe takes a partially full initial state (PartialFullPct >= 0).</summary>
    Friend PipesSupportPartiallyFull As Boolean

    ''' <summary>Radial wall temperatures written to the transient output file (a PipeRadialTempModeEnum value).</summary>
    Friend PipeRadialTempMode As Integer = PipeRadialTempModeEnum.Radial1PhaseSurfMidTempMode
    ''' <summary>Radial temperature position read back for the "selected location" output parameter.</summary>
    Friend PipeRadLocForTemperature As Integer

    ' The choice made in each combo box of the global pipe edit grid (texts of GetGEPipeGridComboListText).
    Friend gePipeShowOnWorkspaceComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)
    Friend gePipeLossesComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)
    Friend gePipeHTFluidInternalComboText As String = GetGEPipeGridComboListText(1)
    Friend gePipeHTPipeWallComboText As String = GetGEPipeGridComboListText(1)
    Friend gePipeHTInsulation1ComboText As String = GetGEPipeGridComboListText(1)
    Friend gePipeHTInsulation2ComboText As String = GetGEPipeGridComboListText(1)
    Friend gePipeHTInsulation3ComboText As String = GetGEPipeGridComboListText(1)
    Friend gePipeHTExternalComboText As String = GetGEPipeGridComboListText(1)
    Friend gePipeDesignLimitsComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)
    Friend gePipeInitialFlowComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)
    Friend gePipeNotesComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)
    Friend gePipeCostDBComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)
    Friend gePipeConstraintsComboText As String = GetGEPipeGridComboListText(geDialComboEnum.DialRadioReplaceCombo)

    ''' <summary>True when any pipe is flagged for automated sizing or costing (OptimizeFlag not 0).</summary>
    ''' <summary>
    ''' Which end of pipe PipeIndex touches junction JctIndex: 1 its inlet (a path through the
    ''' junction reads the pipe in stored order), 2 its outlet (read in reverse), 0 neither.
    ''' </summary>
    Friend Function FindPipeEndpoint(ByVal PipeIndex As Integer, ByVal JctIndex As Integer) As Integer
        If JctIndex < 1 Or JctIndex > MaxJctIndex Then Return 0
        If PipeObj(PipeIndex).UpstreamJctLabel = JctObj(JctIndex).Number Then Return 1
        If PipeObj(PipeIndex).DownstreamJctLabel = JctObj(JctIndex).Number Then Return 2
        Return 0
    End Function

    Friend Function IsAutomatedSizingUsedAny() As Boolean
        For iPipe As Integer = 1 To MaxPipeIndex
            If PipeObj(iPipe).OptimizeFlag <> 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The 1-based indexes of a material, size and type in ComponentData.PipeMaterialList. An
    ''' index not found is 0, and so are the ones after it.
    ''' </summary>
    Friend Sub GetPipeMST(ByVal Material As String, ByVal Size As String, ByVal MaterialType As String, ByRef MatIndex As Integer, ByRef SizeIndex As Integer, ByRef TypeIndex As Integer)
        SizeIndex = 0
        TypeIndex = 0
        MatIndex = 0
        If CommonStrings.EmptyString(Material) Then Exit Sub
        MatIndex = DBCustom_Mod.GetMatNameIndex(Material)
        If MatIndex <= 0 Then
            MatIndex = 0
            Exit Sub
        End If
        SizeIndex = ComponentData.PipeMaterialList(MatIndex).GetSizeIndex(Size)
        If SizeIndex <= 0 Then
            SizeIndex = 0
            Exit Sub
        End If
        TypeIndex = Math.Max(0, ComponentData.PipeMaterialList(MatIndex).PipeSize(SizeIndex).GetTypeIndex(MaterialType))
    End Sub

    Friend Function IsPipeMSTInDatabase(ByVal Material As String, ByVal Size As String, ByVal MaterialType As String) As Boolean
        Dim MatIndex, SizeIndex, TypeIndex As Integer
        GetPipeMST(Material, Size, MaterialType, MatIndex, SizeIndex, TypeIndex)
        Return TypeIndex > 0
    End Function

    ''' <summary>The inner diameter and its units that the material table gives pipe PipeIndex (0 when not in the table).</summary>
    Friend Sub GetTrueSize(ByVal PipeIndex As Integer, ByRef ID As Single, ByRef IDUnits As String)
        Dim MatIndex, SizeIndex, TypeIndex As Integer
        ID = 0
        IDUnits = "None"
        With PipeObj(PipeIndex)
            GetPipeMST(.Material, .Size, .MaterialType, MatIndex, SizeIndex, TypeIndex)
        End With
        If TypeIndex = 0 Then Exit Sub
        With ComponentData.PipeMaterialList(MatIndex).PipeSize(SizeIndex).PipeType(TypeIndex)
            ID = .ID
            IDUnits = .IDUnits
        End With
    End Sub

    ''' <summary>The two non-cylindrical dimensions and the diameter the material table gives pipe PipeIndex (0 when not in the table).</summary>
    Friend Sub GetTrueDimNonCyl(ByVal PipeIndex As Integer, ByRef Dimension1 As Single, ByRef Dimension1Units As String, ByRef Dimension2 As Single, ByRef Dimension2Units As String, ByRef ID As Single, ByRef IDUnits As String)
        Dim MatIndex, SizeIndex, TypeIndex As Integer
        Dimension1 = 0
        Dimension2 = 0
        Dimension1Units = "None"
        Dimension2Units = "None"
        GetTrueSize(PipeIndex, ID, IDUnits)
        With PipeObj(PipeIndex)
            GetPipeMST(.Material, .Size, .MaterialType, MatIndex, SizeIndex, TypeIndex)
        End With
        If TypeIndex = 0 Then Exit Sub
        With ComponentData.PipeMaterialList(MatIndex).PipeSize(SizeIndex).PipeType(TypeIndex)
            Dimension1 = .NonCylinder1
            Dimension1Units = .NonCylinder1Units
            Dimension2 = .NonCylinder2
            Dimension2Units = .NonCylinder2Units
        End With
    End Sub

    ''' <summary>Duct width (first non-cylindrical dimension) of a material table entry, in feet; 0 when not in the table.</summary>
    Friend Function GetMaterialDuctWidth_Feet(ByVal Material As String, ByVal Size As String, ByVal MaterialType As String) As Single
        Dim MatIndex, SizeIndex, TypeIndex As Integer
        GetPipeMST(Material, Size, MaterialType, MatIndex, SizeIndex, TypeIndex)
        If TypeIndex = 0 Then Return 0
        With ComponentData.PipeMaterialList(MatIndex).PipeSize(SizeIndex).PipeType(TypeIndex)
            Return .NonCylinder1 * Units_Mod.Convert_To_Feet(.NonCylinder1Units)
        End With
    End Function

    ''' <summary>Duct height (second non-cylindrical dimension) of a material table entry, in feet; 0 when not in the table.</summary>
    Friend Function GetMaterialDuctHeight_Feet(ByVal Material As String, ByVal Size As String, ByVal MaterialType As String) As Single
        Dim MatIndex, SizeIndex, TypeIndex As Integer
        GetPipeMST(Material, Size, MaterialType, MatIndex, SizeIndex, TypeIndex)
        If TypeIndex = 0 Then Return 0
        With ComponentData.PipeMaterialList(MatIndex).PipeSize(SizeIndex).PipeType(TypeIndex)
            Return .NonCylinder2 * Units_Mod.Convert_To_Feet(.NonCylinder2Units)
        End With
    End Function

    ''' <summary>
    ''' Brings a material, size and type from an older file in line with the material table: a
    ''' size or type not found is matched ignoring case and spaces, and a schedule is tried with
    ''' and without its trailing "S". Names the table does not know are left as they are.
    ''' </summary>
    Friend Sub ConvertOldAFTMaterial(ByRef Material As String, ByRef Size As String, ByRef MaterialType As String)
        Dim MatIndex, SizeIndex, TypeIndex As Integer
        GetPipeMST(Material, Size, MaterialType, MatIndex, SizeIndex, TypeIndex)
        If MatIndex = 0 Or TypeIndex > 0 Then Exit Sub
        With ComponentData.PipeMaterialList(MatIndex)
            If SizeIndex = 0 Then
                For i As Integer = 1 To .NumSizes
                    If SameName(.PipeSize(i).Name, Size) Then
                        Size = .PipeSize(i).Name
                        SizeIndex = i
                        Exit For
                    End If
                Next
                If SizeIndex = 0 Then Exit Sub
            End If
            Dim Candidates As New List(Of String) From {MaterialType.Trim}
            If MaterialType.Trim.ToUpperInvariant.EndsWith("S") Then
                Candidates.Add(MaterialType.Trim.Substring(0, MaterialType.Trim.Length - 1))
            Else
                Candidates.Add(MaterialType.Trim & "S")
            End If
            For Each Candidate As String In Candidates
                If .PipeSize(SizeIndex).GetTypeIndex(Candidate) > 0 Then
                    MaterialType = Candidate
                    Exit Sub
                End If
            Next
        End With
    End Sub

    Private Function SameName(ByVal A As String, ByVal B As String) As Boolean
        If A Is Nothing Or B Is Nothing Then Return False
        Return String.Equals(A.Replace(" ", ""), B.Replace(" ", ""), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Turns a version 6.0 loss string, colon-joined "ID:Quantity" pairs, into the later layout of
    ''' four fields per loss, "ID:Quantity:Angle:AreaRatio" with no angle and no area ratio (-1).
    ''' </summary>
    Friend Function ConvertF4AddLossString(ByVal LossString As String) As String
        If CommonStrings.EmptyString(LossString) Then Return ""
        Dim Fields() As String = LossString.Trim.Split(":"c)
        Dim Terms As New List(Of String)
        For i As Integer = 0 To Fields.Length - 2 Step 2
            Terms.Add(Fields(i).Trim & ":" & Fields(i + 1).Trim & ":0:-1")
        Next
        Return String.Join(":", Terms)
    End Function

    ''' <summary>
    ''' Brings a version 7.0 loss string to the current layout. Both hold four fields per loss,
    ''' "ID:Quantity:Angle:AreaRatio"; the fields are trimmed and an incomplete last term dropped.
    ''' </summary>
    Friend Function ConvertF5AddLossString(ByVal LossString As String) As String
        If CommonStrings.EmptyString(LossString) Then Return ""
        Dim Fields() As String = LossString.Trim.Split(":"c)
        Dim Terms As New List(Of String)
        For i As Integer = 0 To Fields.Length - 4 Step 4
            Terms.Add(Fields(i).Trim & ":" & Fields(i + 1).Trim & ":" & Fields(i + 2).Trim & ":" & Fields(i + 3).Trim)
        Next
        Return String.Join(":", Terms)
    End Function

    ' Roughness type codes a pipe accepts, in list order.
    Private ReadOnly RoughnessTypeCodes() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 10}

    ''' <summary>Fills a list (an AFTComboBox) with the roughness types a pipe accepts: text and roughness type code.</summary>
    Friend Sub Load_Roughness_Text(ByVal List As Object)
        Dim Combo As AFTComboBox = List
        For Each Code As Integer In RoughnessTypeCodes
            Combo.AFTListAdd(GetRoughText(Code), Code)
        Next
    End Sub

    ''' <summary>Name of a roughness type code.</summary>
    Friend Function GetRoughText(ByVal RoughnessType As Integer) As String
        Select Case RoughnessType
            Case RoughnessTypeEnum.Absolute : Return "Absolute Roughness"
            Case RoughnessTypeEnum.Relative : Return "Relative Roughness (Eps/D)"
            Case RoughnessTypeEnum.Smooth : Return "Smooth"
            Case RoughnessTypeEnum.Hazen_Williams : Return "C Hazen-Williams"
            Case RoughnessTypeEnum.UserSpecifiedRelativeResistance : Return "Explicit f"
            Case RoughnessTypeEnum.MITCrudeOil : Return "MIT Crude Oil"
            Case RoughnessTypeEnum.MillerTurbulent : Return "Miller Turbulent"
            Case RoughnessTypeEnum.Frictionless : Return "Frictionless"
            Case RoughnessTypeEnum.AbsoluteWithEquationLosses : Return "Absolute Resistance"
        End Select
        Return "Unspecified"
    End Function

    ''' <summary>Name of a pipe geometry code (Pipe_Cls.Geometry).</summary>
    Friend Function GeometryText(ByVal Geometry As Integer) As String
        Select Case Geometry
            Case GlobalDeclarations.PipeGeoTyp.pgeoCircularDuct : Return "Cylindrical Pipe"
            Case GlobalDeclarations.PipeGeoTyp.pcgeoAnnular : Return "Annulus"
            Case GlobalDeclarations.PipeGeoTyp.pgeoRectangular : Return "Flow Area and Wetted Perimeter"
            Case GlobalDeclarations.PipeGeoTyp.pgeoCoiled : Return "Coiled Tubing"
            Case GlobalDeclarations.PipeGeoTyp.pgeoDuct : Return "Rectangular Duct"
        End Select
        Return "Unspecified"
    End Function

    ''' <summary>Name of a thermal resistance geometry (Pipe_Cls.ResistanceGeometry).</summary>
    Friend Function GetResistanceText(ByVal ResistanceGeometry As Integer) As String
        Select Case ResistanceGeometry
            Case GeoType.Cylinder : Return "Cylindrical"
            Case GeoType.HalfSpace : Return "Half Space (Buried)"
        End Select
        Return "Unspecified"
    End Function

    ''' <summary>Name of a pipe restraint type (Pipe_Cls.RestraintType); ShortText gives the short form.</summary>
    Friend Function GetRestraintText(ByVal RestraintType As Integer, ByVal ShortText As Boolean) As String
        Select Case RestraintType
            Case RestraintTypeEnum.UnRestrained : Return If(ShortText, "None", "Unrestrained")
            Case RestraintTypes.BuriedPipe : Return If(ShortText, "Buried", "Buried Pipe")
            Case RestraintTypes.ZBracesAndAnchors : Return If(ShortText, "Z-Braces", "Z-Braces and Anchors")
            Case RestraintTypes.AnchorsOnly : Return If(ShortText, "Anchors", "Anchors Only")
            Case RestraintTypes.BuriedPipeSpecifyPercent : Return If(ShortText, "Buried %", "Buried Pipe (Specified Wavespeed Increase)")
        End Select
        Return "Unspecified"
    End Function

    ''' <summary>Sets PipesSupportPartiallyFull from the pipes' own flags.</summary>
    Friend Sub CheckPipesSupportPartiallyFull()
        PipesSupportPartiallyFull = False
        For iPipe As Integer = 1 To MaxPipeIndex
            If PipeObj(iPipe) IsNot Nothing AndAlso PipeObj(iPipe).SupportsPartiallyFull Then
                PipesSupportPartiallyFull = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scales a non-settling slurry resistance curve measured in a pipe of diameter ScaleIDFeet to
    ''' a pipe of diameter IDFeet. The curve gives the pressure gradient (Y) against velocity (X).
    ''' In laminar slurry flow the wall shear stress, D/4 times the gradient, depends only on 8V/D,
    ''' so the new pipe at velocity V has the gradient of the measured one at V·Ds/D times Ds/D.
    ''' The result keeps the measured velocities and units. Density enters neither term.
    ''' </summary>
    Friend Sub NSLCalcScaledCurve(ByVal ScaleIDFeet As Single, ByVal ScaleData As RawDataSet, ByVal IDFeet As Single, ByRef ScaledData As RawDataSet, ByVal rho As Single)
        If ScaleData Is Nothing Or ScaleIDFeet <= 0 Or IDFeet <= 0 Then Exit Sub
        Dim Ratio As Double = ScaleIDFeet / IDFeet
        Dim N As Integer = ScaleData.NumDataPoints
        ScaledData = New RawDataSet
        ScaledData.CopyMeFrom(ScaleData)
        For i As Integer = 1 To N
            Dim VScale As Double = ScaleData.XValue(i) * Ratio
            ' Linear interpolation (or extrapolation from the end pair) on the measured curve.
            Dim j As Integer = 2
            Do While j < N AndAlso ScaleData.XValue(j) < VScale
                j += 1
            Loop
            Dim Gradient As Double = ScaleData.YValue(Math.Min(i, N), 1)
            If N >= 2 Then
                Dim X1 As Double = ScaleData.XValue(j - 1), X2 As Double = ScaleData.XValue(j)
                Dim Y1 As Double = ScaleData.YValue(j - 1, 1), Y2 As Double = ScaleData.YValue(j, 1)
                If X2 <> X1 Then Gradient = Y1 + (Y2 - Y1) * (VScale - X1) / (X2 - X1)
            End If
            ScaledData.SetYValue(i, CSng(Gradient * Ratio), 1)
        Next
    End Sub

    ' Length over diameter of one fitting (resistance of fittings as an equivalent pipe length,
    ' turbulent flow in clean commercial steel pipe).
    Private Function FittingLengthOverDiameter(ByVal FittingType As equivLengthFittingTypeEnum, ByVal LossType As Integer) As Single
        Select Case FittingType
            Case equivLengthFittingTypeEnum.equivLengthFittingTypeElbow
                Select Case LossType
                    Case equivLengthLossTypeElbow_Large_Screwed : Return 20   ' long-radius 90 degree
                    Case equivLengthLossTypeElbow_90_Reg_Welded : Return 30   ' standard 90 degree
                    Case equivLengthLossTypeElbow_45_Reg_Flanged : Return 16  ' standard 45 degree
                End Select
            Case equivLengthFittingTypeEnum.equivLengthFittingTypeTee
                If LossType = equivLengthLossTypeTee_Flow_Thru_Run_Screwed Then Return 20
            Case equivLengthFittingTypeEnum.equivLengthFittingTypeValve
                Select Case LossType
                    Case equivLengthLossTypeValve_Gate_Fullopen : Return 8
                    Case equivLengthLossTypeValve_Glove_Wide_Open : Return 340
                    Case equivLengthLossTypeValve_Plug_Cock_90Degree : Return 90  ' flow turned through the branch
                End Select
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Equivalent length of one fitting in a pipe of DiameterInches: EquivLengthFT is the length
    ''' for Hazen-Williams C = 120 and AddLength the length in a pipe of C = HazenWilliamsC (lengths
    ''' scale as C^1.852 at equal head loss). Both are in feet.
    ''' </summary>
    Private Sub EquivLengthLossTypeValues(ByVal FittingType As equivLengthFittingTypeEnum, ByVal LossType As Integer, ByVal DiameterInches As Single, ByRef EquivLengthFT As Single, ByRef AddLength As Single, ByVal HazenWilliamsC As Single)
        EquivLengthFT = FittingLengthOverDiameter(FittingType, LossType) * DiameterInches / 12.0F
        If HazenWilliamsC <= 0 Then HazenWilliamsC = 120
        AddLength = CSng(EquivLengthFT * (HazenWilliamsC / 120.0) ^ 1.852)
    End Sub

    Friend Sub EquivLengthLossTypeValues_Elbows(ByVal LossType As equivLengthLossTypeElbowEnum, ByVal DiameterInches As Single, ByRef EquivLengthFT As Single, ByRef AddLength As Single, ByVal HazenWilliamsC As Single)
        EquivLengthLossTypeValues(equivLengthFittingTypeEnum.equivLengthFittingTypeElbow, LossType, DiameterInches, EquivLengthFT, AddLength, HazenWilliamsC)
    End Sub

    Friend Sub EquivLengthLossTypeValues_Tees(ByVal LossType As Integer, ByVal DiameterInches As Single, ByRef EquivLengthFT As Single, ByRef AddLength As Single, ByVal HazenWilliamsC As Single)
        EquivLengthLossTypeValues(equivLengthFittingTypeEnum.equivLengthFittingTypeTee, LossType, DiameterInches, EquivLengthFT, AddLength, HazenWilliamsC)
    End Sub

    Friend Sub EquivLengthLossTypeValues_Valves(ByVal LossType As equivLengthLossTypeValveEnum, ByVal DiameterInches As Single, ByRef EquivLengthFT As Single, ByRef AddLength As Single, ByVal HazenWilliamsC As Single)
        EquivLengthLossTypeValues(equivLengthFittingTypeEnum.equivLengthFittingTypeValve, LossType, DiameterInches, EquivLengthFT, AddLength, HazenWilliamsC)
    End Sub

    ''' <summary>Text of a global-edit combo choice (a geDialComboEnum value; see there for 1, 2 and 10).</summary>
    Friend Function GetGEPipeGridComboListText(ByVal Choice As Integer) As String
        Select Case Choice
            Case geDialComboEnum.DialRadioReplaceCombo : Return "Replace"
            Case 1 : Return "Replace All Data"
            Case 2 : Return "Apply Where Not Applied"
            Case geDialComboEnum.DialRadioModifyCombo : Return "Modify"
            Case geDialComboEnum.DialRadioRemoveCombo : Return "Remove"
            Case geDialComboEnum.DialFlxConvAdjCombo : Return "Change Convection"
            Case geDialComboEnum.DialChkInsulationApply : Return "Apply"
            Case geDialComboEnum.DialCmbInsApplyRatio : Return "Change Area Ratio"
            Case geDialComboEnum.DialCmbInsThicknessCombo : Return "Change Insulation Thickness"
            Case geDialComboEnum.DialCmbPipeThicknessCombo : Return "Change Wall Thickness"
            Case 10 : Return "Change Conductivity"
            Case geDialComboEnum.DialChkInitialFlowApply : Return "Apply Initial Flow"
            Case geDialComboEnum.DialInsConstCombo : Return "Add"
            Case geDialComboEnum.DialUpdateVersion : Return "Update Version"
            Case geDialComboEnum.DialRemoveAlert : Return "Remove Selected"
        End Select
        Return ""
    End Function

End Module
