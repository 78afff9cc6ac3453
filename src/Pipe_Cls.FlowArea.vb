' Saves and restores this pipe's concentrations, formats its labels, and answers output-section
' and cost-database questions. It lists undefined properties and manages multi-dimensional
' parameter selections. CalcPipeArea is the core routine: it reads the input or the solver data
' set and looks up wall thickness and density from the material/size/type tables. It then derives
' area and hydraulic diameter for each geometry code, both plain and reduced by internal
' insulation, and writes them back. Last, it notifies the connected junctions, the friction
' factor, insulation, added losses and volume. CalcPipeArea calls CheckInternalInsulationExists
' first, because the flag that routine sets decides whether reduced sizes are re-derived after
' insulation updates. ShowSpecWindowStatus drives GetPropertyDefinedString as an iterator through
' its ByRef line number.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid

Imports C1.Win.C1FlexGrid.Classic
Imports NationalInstruments.Analysis.Dsp
Imports NationalInstruments.Analysis.Dsp.Filters

Partial Friend Class Pipe_Cls


    ''' <summary>
    ''' Copies between the live concentrations and the saved copy over indices 1 to
    ''' mvarNumConcentrations, so InitializeConcentrations must have sized both arrays first, and
    ''' index 0 is never touched. dataClear zeroes only the saved copy and leaves the live values as
    ''' they are. In EXE_Mode a runtime error, such as an array not yet allocated, is skipped and
    ''' execution continues with the next statement.
    ''' </summary>
    Friend Sub SaveRestoreConcentrations(ByVal Action As GlobalDeclarations.saverestoreEnum)

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        Select Case Action
            Case GlobalDeclarations.saverestoreEnum.dataSave
                For I As Integer = 1 To mvarNumConcentrations
                    mvarOutputConcSave(I) = mvarOutputConc(I)
                Next I
            Case GlobalDeclarations.saverestoreEnum.dataRestore
                For I As Integer = 1 To mvarNumConcentrations
                    mvarOutputConc(I) = mvarOutputConcSave(I)
                Next I
            Case GlobalDeclarations.saverestoreEnum.dataClear
                For I As Integer = 1 To mvarNumConcentrations
                    mvarOutputConcSave(I) = 0.0#
                Next I
        End Select
    End Sub

    ''' <summary>
    ''' ReDim without Preserve discards all earlier values, so both arrays restart at their default
    ''' values. Each gets NumConcentrations+1 elements (0 to N), of which the save/restore loops use
    ''' only 1 to N.
    ''' </summary>
    Friend Sub InitializeConcentrations(ByVal NumConcentrations As Integer)
        ReDim mvarOutputConc(NumConcentrations)
        ReDim mvarOutputConcSave(NumConcentrations)
        mvarNumConcentrations = NumConcentrations
    End Sub
    Friend Function MST() As String
        'RETURNS MATERIAL SIZE TYPE STRING
        MST = Material
        ' Material, size and type are joined with single spaces. When Material is empty, the
        ' result is that empty material alone and size and type are dropped.
        If Not CommonStrings.EmptyString(MST) Then MST = MST & " " & Size & " " & MaterialType
    End Function

    ''' <summary>
    ''' Decides whether a computation section of this pipe goes to transient output, based on
    ''' TransientOutputType. Sections outside 0..NSections are rejected before the type is looked
    ''' at, and a type code not handled below leaves the default False.
    ''' </summary>
    Friend Function IsSectionInOutput(ByVal nSec As Long) As Boolean

        Dim SectionNumber As Long
        ' A negative nSec stands for the last section, so nSec = -1 with NSections = 10 tests
        ' section 10, which is True for type 1 or 3.
        If nSec > -1 Then
            SectionNumber = nSec 'SECTIONS ARE INDEXED 1,2,....,NumComputationSections-1
        Else
            SectionNumber = NSections
        End If

        If SectionNumber < 0 Or SectionNumber > NSections Then
            Return False
        End If

        Select Case TransientOutputType
            Case 0 'USER SPECIFIED FITTINGS AND USER SPECIFIED SECTIONS
                IsSectionInOutput = True
            Case 4 'IGNORE OUTPUT ON THIS PIPE
                IsSectionInOutput = False
            Case 1 ' Ends And Fittings
                'ABOVE CHECK ALREADY DID NSECTIONS CHECK, THIS IS CORRECT AS WRITTEN
                If SectionNumber = 0 Or SectionNumber = NSections Then
                    IsSectionInOutput = True
                Else
                    IsSectionInOutput = False
                End If
            Case 2 ' Only Upstream end
                If SectionNumber = 0 Then
                    IsSectionInOutput = True
                Else
                    IsSectionInOutput = False
                End If
            Case 3 ' Only Downstream end
                If SectionNumber = NSections Then
                    IsSectionInOutput = True
                Else
                    IsSectionInOutput = False
                End If
            Case 5 'User Selected
                IsSectionInOutput = False
                ' Only the first five user-selected section slots are checked, and a match in any
                ' one of them is enough.
                For I As Integer = 1 To 5
                    If TransientOutputSectionsUser(I) = SectionNumber Then
                        IsSectionInOutput = True
                        Exit For
                    End If
                Next I
        End Select
    End Function
    ''' <summary>
    ''' Builds a label such as "P12 (Suction)" from the number and name, with NumSpaces spaces
    ''' before the parenthesis. ShowP = False drops the leading P.
    ''' </summary>
    Friend Function NumberAndName(Optional ByRef ShowP As Boolean = True, Optional ByRef NumSpaces As Integer = 1, Optional ByRef HideNameIfDefaultName As Boolean = False) As String
        'RETURNS NUMBER AND PIPE WORKSPACE ITEM NAME
        'ShowP IS ONLY CONSIDERED IF THE SCENARIO FLAG SHOWBROCHURELINENAMES IS FALSE
        'HideNameIfDefaultName N/A IF THE SCENARIO FLAG SHOWBROCHURELINENAMES IS TRUE
        NumberAndName = ""
        If ShowP Then NumberAndName = "P"
        ' With HideNameIfDefaultName False, any non-empty name is shown. Otherwise the name is
        ' left off only when it is empty or equals "Pipe", so number 12 named "Pipe" gives "P12"
        ' while a custom name still appears.
        If HideNameIfDefaultName = False And Not String.IsNullOrEmpty(mvarName) Then
            NumberAndName = NumberAndName & CommonStrings.ToSTR(mvarNumber) & "".PadLeft(NumSpaces) & "(" & mvarName & ")"
        Else
            'THIS SECTION SUPPRESSES SHOWING DEFAULT NAMES
            'UNLESS USER NAMES ARE BEING DISPLAYED
            'WHICH PREVENTS MISMATCHES ON PRINTED BROCHURE/SERVICE REPORTS
            If mvarName = "Pipe" Or mvarName = "" Then
                NumberAndName = NumberAndName & CommonStrings.ToSTR(mvarNumber)
            Else
                NumberAndName = NumberAndName & CommonStrings.ToSTR(mvarNumber) & "".PadLeft(NumSpaces) & "(" & mvarName & ")"
            End If
        End If

    End Function
    ''' <summary>
    ''' Delegates to the additional-loss object with this pipe's PipeIndex and zeros for the two
    ''' remaining arguments.
    ''' </summary>
    Friend Function AddLoss3K() As Single
        Return mvarAddLossObj.CalcPipe3KLoss(PipeIndex, 0.0F, 0.0#)
    End Function

    ''' <summary>
    ''' Both branches pass this pipe's index to CalcTotalK. Only the last argument differs: 0 when
    ''' only dynamic losses are asked for, otherwise the result of
    ''' Common_Mod.GetSpecialOutputFlags(3, False).
    ''' </summary>
    Friend Function AddLossK(ByRef CalcDynamicLossesOnly As Boolean) As Single
        If CalcDynamicLossesOnly Then
            Return mvarAddLossObj.CalcTotalK(CalcDynamicLossesOnly, PipeIndex, 0.0F, 0.0#)
        Else
            Return mvarAddLossObj.CalcTotalK(CalcDynamicLossesOnly, PipeIndex, 0.0F, Common_Mod.GetSpecialOutputFlags(3, False))
        End If
    End Function

    ''' <summary>
    ''' Returns the value stored for the first entry in mvarCostMultType that matches CostMultType.
    ''' With no match, the result is a default set by the units: 100 when mvarCostMultUnits is
    ''' "Percent", 1 otherwise.
    ''' </summary>
    Friend Function GetCostMult(ByRef CostMultType As GlobalDeclarations.optobjCostTypeEnum) As Single
        Dim I As Integer

        If mvarCostMultUnits = "Percent" Then
            GetCostMult = 100.0!
        Else
            GetCostMult = 1.0!
        End If
        For I = 1 To mvarNumCostMults
            If mvarCostMultType(I) = CostMultType Then
                GetCostMult = mvarCostMultValue(I)
                Exit For
            End If
        Next I

    End Function
    ''' <summary>
    ''' The all-databases selection is stored as a single entry "%ALL%". An "%ALL%" entry alongside
    ''' others, or an empty list, does not count.
    ''' </summary>
    Friend Function IsAllCostDBsSelected() As Boolean
        If mvarNumCostDBsUsed = 1 Then
            If mvarCostDBDesc(1) = "%ALL%" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' When all databases are selected, any description is reported as used, even one not in the
    ''' list. Otherwise DBIndex takes the 1-based position of the first matching description and
    ''' stays 0 on no match, so an empty list gives False.
    ''' </summary>
    Friend Function IsCostDBUsed(ByRef DBDesc As String) As Boolean
        Dim I As Integer
        Dim DBIndex As Integer

        If IsAllCostDBsSelected() Then
            DBIndex = 1
        Else
            DBIndex = 0
            For I = 1 To mvarNumCostDBsUsed
                If mvarCostDBDesc(I) = DBDesc Then
                    DBIndex = I
                    Exit For
                End If
            Next I
        End If
        If DBIndex > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Get converts nSec with CInt, so a section number outside the Integer range raises an
    ''' overflow before the array is indexed.
    ''' </summary>
    Friend Property RTM(ByVal nSec As Long) As Double
        Get
            Return mvarRTM(CInt(nSec))
        End Get
        Set(ByVal Value As Double)

        End Set
    End Property

    ''' <summary>
    ''' Fills LocalListBox with this pipe's undefined items, numbered from 1, or with a single "All
    ''' Items Defined" line. It steps GetPropertyDefinedString with ReturnStatus 0 and
    ''' DefinitionOnly True, so each entry is the bare property text without a Defined/Undefined
    ''' suffix.
    ''' </summary>
    Friend Sub ShowSpecWindowStatus(ByRef LocalListBox As CodeBase.AFTListBox)
        Dim NumUndefinedItems As Integer
        Dim PropDefinedString As String
        Dim lineIndex As Integer
        ' Entry 0 holds the heading text and entries 1 to 100 hold the undefined items, so at most
        ' 100 items fit.
        Dim DefinedString(100) As String
        Dim I As Integer

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        I = IsPipeDefined(False, False)

        'GET LIST OF UNDEFINED ITEMS
        NumUndefinedItems = 0
        ' Starting at 0 rather than a negative value puts GetPropertyDefinedString in step mode
        ' from item 1. Each call leaves the index of the item found, and 0 once none remain, which
        ' ends the loop.
        lineIndex = 0

        Do
            Call GetPropertyDefinedString(lineIndex, 0, True, PropDefinedString)
            If lineIndex > 0 Then
                NumUndefinedItems = NumUndefinedItems + 1
                DefinedString(NumUndefinedItems) = PropDefinedString
            End If
        Loop While lineIndex > 0

        If NumUndefinedItems > 0 Then
            DefinedString(0) = "(Undefined Items)"
        Else
            DefinedString(0) = "All Items Defined"
        End If

        With LocalListBox
            .BindStart()
            If NumUndefinedItems = 0 Then
                .AFTListAdd("   " & DefinedString(0).Trim, -1)
            Else
                For I = 1 To NumUndefinedItems
                    ' Format(I, " #0") pads single digits, so item 3 reads " 3)   " followed by
                    ' the trimmed property text.
                    .AFTListAdd(Format(I, " #0") & ")   " & DefinedString(I).Trim, -1)
                Next I
            End If
            .BindEnd()
        End With
    End Sub

    ''' <summary>
    ''' Works in two modes chosen by PrevLineNumber. When it is negative, the routine counts each
    ''' property whose status equals ReturnStatus (2 matches any status); if PrevLineNumber is still
    ''' negative after the scan, the count is returned in it. When it is zero or positive, the
    ''' routine scans from PrevLineNumber+1 for the next match. It returns that property's text in
    ''' DefinedString, with " = Defined" or " = Undefined" appended unless DefinitionOnly is set,
    ''' and its 1-based index in PrevLineNumber.
    ''' </summary>
    Friend Sub GetPropertyDefinedString(ByRef PrevLineNumber As Integer, ByRef ReturnStatus As Integer, ByRef DefinitionOnly As Boolean, ByRef DefinedString As String)


        Dim TempLineNumber As Integer
        Dim I As Integer
        Dim NumProperties As Integer
        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        'INITIALIZE LINE NUMBER
        If PrevLineNumber < 0 Then
            TempLineNumber = 1
        Else
            TempLineNumber = PrevLineNumber + 1
        End If

        'GET TOTAL NUMBER OF UNDEFINED ITEMS
        NumProperties = 0

        ' In step mode this loop leaves through Exit Sub on the first match, so falling out of it
        ' means no further match exists.
        For I = TempLineNumber To mvarNumPropDefs
            If mvarPropDefStatus(I) = ReturnStatus Or ReturnStatus = 2 Then
                If PrevLineNumber < 0 Then
                    NumProperties = NumProperties + 1
                Else
                    If DefinitionOnly Then
                        DefinedString = mvarPropDefString(I)
                    Else
                        If mvarPropDefStatus(I) = 0 Then
                            DefinedString = mvarPropDefString(I) & " = " & "Undefined"
                        Else
                            DefinedString = mvarPropDefString(I) & " = " & "Defined"
                        End If
                    End If
                    PrevLineNumber = I
                    Exit Sub
                End If
            Else
                ' When the last property does not match, PrevLineNumber is set to 0 and the text
                ' is cleared; the adjustment after the loop keeps that 0.
                If I = mvarNumPropDefs Then
                    PrevLineNumber = 0
                    DefinedString = ""
                End If
            End If
        Next I

        'IF PrevLineNumber < 0 THEN NO PROPERTIES WERE DEFINED, RETURN NumProperties AND EXIT SUB
        '    ELSE, PREVLINENUMBER WAS A VALID LINE NUMBER, RETURN OFFSET LINE NUMBER IF FINAL UNDEFINED PROPERTY
        If PrevLineNumber < 0 Then
            PrevLineNumber = NumProperties
            DefinedString = ""
        Else
            ' Reached in step mode with no match left. If the scan started past the end,
            ' PrevLineNumber still holds the old index, so 5 properties with PrevLineNumber 5 give
            ' 5 - 5 = 0. A value already set to 0 above goes negative and is raised back to 0, so
            ' the caller always sees 0 at the end of the list.
            PrevLineNumber = PrevLineNumber - mvarNumPropDefs 'PUTS BACK LINE NUMBER BEFORE FINAL MESSAGE
            If PrevLineNumber < 0 Then PrevLineNumber = 0 'FINAL NUMBER OF AN UNDEFINED ITEM
        End If

    End Sub

    Friend Sub AddDesignLimit_DEAD(ByRef Param As Integer, ByRef MinMax As Integer, ByRef Value As Single, ByRef Units As String)

    End Sub

    ''' <summary>
    ''' Writes the selected parameter codes as the count followed by each code, comma separated,
    ''' with each code passed through CommonNumbers.CDecimalWrite. Two codes, 9 and 11, give the
    ''' count 2 and then both codes; with no codes the string is just the count.
    ''' </summary>
    Friend Function BuildMDParams() As String
        Dim BuildString As String
        Dim I As Integer

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        BuildString = CommonStrings.ToSTR(mvarNumMDParameters)
        For I = 1 To mvarNumMDParameters
            BuildString = BuildString & "," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(mvarMDParameters(I)))
        Next I

        Return BuildString
    End Function

    ''' <summary>
    ''' Recomputes flow area and hydraulic diameter, plain and reduced by internal insulation, for
    ''' either the input or the solver data set, then pushes any change on to connected junctions
    ''' and dependent quantities. The reduced change types select the same data set as their base
    ''' type, and only UpdateFrictionFactor receives the original value. Nothing is done while
    ''' LoadFlag is set.
    ''' </summary>
    Private Sub CalcPipeArea(Optional ByRef diaChangeType As GlobalDeclarations.diaChangeEnum = GlobalDeclarations.diaChangeEnum.diaInput, Optional ByRef ForceUpdate As Boolean = False)
        Dim AreaOld As Single
        Dim AreaOldReduced As Single
        Dim DiaNew As Single
        Dim DiaNewReduced As Single
        Dim AreaNew As Single
        Dim AreaNewReduced As Single

        Dim SizeInput As String
        Dim TypeInput As String

        Dim PipeMatIndex As Integer
        Dim PipeSizeIndex As Integer
        Dim PipeTypeIndex As Integer

        Dim DuctWidth As Single
        Dim DuctHeight As Single
        Dim DuctWidthReduced As Single
        Dim DuctHeightReduced As Single
        Dim DiaOldReduced As Single

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        If LoadFlag Then Exit Sub

        Dim WallVolume As Single
        Dim WallThickness As Single
        Dim Density As Single
        Dim DensityUnits As String
        Dim PerimeterTotalFeet As Single
        ' DiaOld stays -1, and DiaOldReduced stays 0, unless the geometry is a duct (code 4). The
        ' diameter comparisons in the change test below therefore apply only to ducts, and other
        ' geometries are compared by area alone.
        Dim DiaOld As Single = -1.0#

        'CHECK FOR INTERNAL INSULATION
        Call CheckInternalInsulationExists()

        Dim LeftNew As Single
        Dim LeftNewReduced As Single
        Dim BottomNew As Single
        Dim BottomNewReduced As Single

        ' The reduced change types collapse onto input or solver, so one set of branches below
        ' serves both.
        Dim diaChangeTypeBase As GlobalDeclarations.diaChangeEnum
        Select Case diaChangeType
            Case GlobalDeclarations.diaChangeEnum.diaSolverReduced
                diaChangeTypeBase = GlobalDeclarations.diaChangeEnum.diaSolver
            Case GlobalDeclarations.diaChangeEnum.diaInputReduced
                diaChangeTypeBase = GlobalDeclarations.diaChangeEnum.diaInput
            Case Else
                diaChangeTypeBase = diaChangeType
        End Select

        Dim InsulationOld As Single

        Select Case diaChangeTypeBase
            ' Input case: the user diameter and the current areas are the starting point. For a
            ' duct, DuctSizeChange runs first, the diameter read after it becomes DiaOld, and the
            ' input width and height are reduced for insulation.
            Case GlobalDeclarations.diaChangeEnum.diaInput
                DiaNew = CSng(mvarIDFeet)
                DiaNewReduced = ReducedHydraulicDiameterForInternalInsulation(GlobalDeclarations.diaChangeEnum.diaInput)
                AreaOld = mvarArea
                AreaOldReduced = ReducedAreaForInternalInsulation(GlobalDeclarations.diaChangeEnum.diaInput, False)
                SizeInput = Size
                TypeInput = MaterialType
                If Geometry = 4 Then
                    DuctSizeChange()
                    DiaOld = CSng(mvarIDFeet)
                    DiaOldReduced = DiaOld
                    DuctWidth = CSng(mvarDuctWidthFeet)
                    DuctHeight = CSng(mvarDuctHeightFeet)
                    DuctWidthReduced = ReducedDuctDimensionForInternalInsulation(DuctWidth)
                    DuctHeightReduced = ReducedDuctDimensionForInternalInsulation(DuctHeight)
                End If
            ' Solver case: DiaOld is taken from the stored solver diameter before the geometry
            ' code recalculates DiaNew, so a duct whose width or height changed shows up as a
            ' diameter change.
            Case GlobalDeclarations.diaChangeEnum.diaSolver
                DiaNew = mvarSolverIDFeet
                DiaNewReduced = ReducedHydraulicDiameterForInternalInsulation(GlobalDeclarations.diaChangeEnum.diaSolver)
                AreaOld = mvarSolverAreaSqFt
                AreaOldReduced = ReducedAreaForInternalInsulation(GlobalDeclarations.diaChangeEnum.diaSolver, False)
                SizeInput = SolverSize
                TypeInput = SolverMaterialType
                If Geometry = 4 Then
                    DiaOld = DiaNew
                    DiaOldReduced = DiaNewReduced
                    DuctWidth = mvarSolverDuctWidthFeet
                    DuctHeight = mvarSolverDuctHeightFeet
                    DuctWidthReduced = ReducedDuctDimensionForInternalInsulation(DuctWidth)
                    DuctHeightReduced = ReducedDuctDimensionForInternalInsulation(DuctHeight)
                End If
        End Select

        'SET INITIAL VALUES FOR PERIMETER AND DENSITY TO FLAGS
        PerimeterTotalFeet = -1.0#
        ' Wall volume and density start at 0, so the stored mass stays 0 when the material, size
        ' or type is not found or has no density units.
        WallVolume = 0.0#
        Density = 0.0#

        'GET PIPE MATERIAL SIZE TYPE INFORMATION
        Call Pipe_Mod.GetPipeMST(Material, SizeInput, TypeInput, PipeMatIndex, PipeSizeIndex, PipeTypeIndex)

        ' All three indices must be positive for the table lookup; otherwise WallThickness -1
        ' skips the wall-volume formulas below.
        If PipeMatIndex > 0 And PipeSizeIndex > 0 And PipeTypeIndex > 0 Then
            'VALID PIPE MATERIAL SELECTED
            WallThickness = ComponentData.PipeMaterialList(PipeMatIndex).PipeSize(PipeSizeIndex).PipeType(PipeTypeIndex).WallThicknessFeet
            DensityUnits = ComponentData.PipeMaterialList(PipeMatIndex).PropertyUnits(0)
            If CommonStrings.UnitsExist(DensityUnits) Then
                ' Density comes from the material's first property value converted to lbm/ft3, so
                ' the mass below is wall volume in cubic feet times density.
                Density = ComponentData.PipeMaterialList(PipeMatIndex).value(0, 0) * Units_Mod.Convert_To_lbm_ft3(DensityUnits)
            End If
        Else
            WallThickness = -1.0#
        End If
        'END OF VALID PIPE MATERIAL SELECTION

        Select Case Geometry
            ' 0.785398175 is pi/4, so a diameter of 0.5 ft gives about 0.1963 sq ft. Wall volume
            ' is length times the ring between D+2t and D: with D = 0.5 ft, t = 0.01 ft and 100 ft
            ' of length, 100*0.7854*(0.52^2 - 0.25) ≈ 1.60 cu ft.
            Case 0 'CYLINDER
                AreaNew = 0.785398175 * DiaNew ^ 2
                AreaNewReduced = 0.785398175 * DiaNewReduced ^ 2
                If WallThickness > 0.0# Then
                    'CALCULATE WALL VOLUME FOR PIPE USING MST
                    WallVolume = LengthTotalFeet * 3.1415927 / 4.0# * ((DiaNew + 2 * WallThickness) ^ 2 - DiaNew ^ 2)
                End If
            ' Coil: the area is circular as for a cylinder, and is valid only when coil dimension
            ' units exist and the diameter is non-zero. mvarCoil_D_Ratio is the reduced diameter
            ' over the coil dimension in feet, for example 0.1 / 2.0 = 0.05, and is updated only
            ' for family-0 units.
            Case 3 'COIL
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And DiaNew <> 0 Then
                    AreaNew = 0.785398175 * DiaNew ^ 2
                    AreaNewReduced = 0.785398175 * DiaNewReduced ^ 2
                    If Units_Mod.IsUnitsInFamily(0, NonCylinderDimension1Units) Then mvarCoil_D_Ratio = DiaNewReduced / (NonCylinderDimension1 * Units_Mod.Convert_To_Feet(NonCylinderDimension1Units))
                Else
                    AreaNew = 0.0#
                    DiaNew = 0.0#
                    DiaNewReduced = DiaNew
                    AreaNewReduced = AreaNew
                End If
            ' Annulus: dimension 1 is the outer diameter and dimension 2 the inner one, as the
            ' area pi/4*(D1^2 - D2^2) shows, and insulation reduces only the outer one. The
            ' hydraulic diameter 4A/P simplifies to D1 - D2: 0.5 ft and 0.3 ft give an area of
            ' 0.1257 sq ft, a perimeter of 2.513 ft and 0.2 ft.
            Case 1 'ANNULUS
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And CommonStrings.UnitsExist(NonCylinderDimension2Units) Then
                    If Units_Mod.IsUnitsInFamily(0, NonCylinderDimension1Units) And Units_Mod.IsUnitsInFamily(0, NonCylinderDimension2Units) Then
                        LeftNew = NonCylinderDimension1 * Units_Mod.Convert_To_Feet(NonCylinderDimension1Units)
                        BottomNew = NonCylinderDimension2 * Units_Mod.Convert_To_Feet(NonCylinderDimension2Units)
                        LeftNewReduced = ReducedDuctDimensionForInternalInsulation(LeftNew)
                        BottomNewReduced = BottomNew
                        AreaNewReduced = 0.785398175 * (LeftNewReduced ^ 2 - BottomNewReduced ^ 2)
                        PerimeterTotalFeet = 3.1415927 * LeftNewReduced + 3.1415927 * BottomNewReduced
                        DiaNewReduced = 4 * AreaNewReduced / PerimeterTotalFeet

                        'REPEAT BUT WITHOUT INSULATION
                        AreaNew = 0.785398175 * (LeftNew ^ 2 - BottomNew ^ 2)
                        PerimeterTotalFeet = 3.1415927 * LeftNew + 3.1415927 * BottomNew
                        DiaNew = 4 * AreaNew / PerimeterTotalFeet
                    End If
                Else
                    AreaNew = 0.0#
                    DiaNew = 0.0#
                    DiaNewReduced = DiaNew
                    AreaNewReduced = AreaNew
                End If
            ' Area and perimeter given directly: dimension 1 must be area units (family 1) and
            ' dimension 2 length units (family 0), and D = 4A/P, so 0.5 sq ft with 3 ft gives
            ' 0.667 ft. Insulation is not applied to this geometry, so the reduced values equal
            ' the plain ones.
            Case 2 'AREA AND PERIMETER DEFINED
                If CommonStrings.UnitsExist(NonCylinderDimension1Units) And CommonStrings.UnitsExist(NonCylinderDimension2Units) Then
                    If Units_Mod.IsUnitsInFamily(1, NonCylinderDimension1Units) And Units_Mod.IsUnitsInFamily(0, NonCylinderDimension2Units) Then
                        LeftNew = NonCylinderDimension1 * Units_Mod.Convert_To_Feet_Squared(NonCylinderDimension1Units)
                        AreaNew = LeftNew
                        BottomNew = NonCylinderDimension2 * Units_Mod.Convert_To_Feet(NonCylinderDimension2Units)
                        PerimeterTotalFeet = BottomNew
                        DiaNew = 4 * LeftNew / PerimeterTotalFeet
                    End If
                Else
                    AreaNew = 0.0#
                    DiaNew = 0.0#
                    ' With missing units, an input change also clears the stored input diameter to
                    ' 0.
                    If diaChangeTypeBase = GlobalDeclarations.diaChangeEnum.diaInput Then mvarIDFeet = 0.0#
                End If
                DiaNewReduced = DiaNew
                AreaNewReduced = AreaNew
            ' Rectangular duct: reduced area and diameter come from the insulation-reduced sides,
            ' and the plain values from the solver width and height. With D = 4A/P, a 1 x 0.5 ft
            ' duct with 0.05 ft of insulation gives 0.9 x 0.4 ft, area 0.36 sq ft, perimeter 2.6
            ' ft and 0.554 ft reduced, and 4*0.5/3 = 0.667 ft plain.
            Case 4 'RECTANGULAR DUCT
                If DuctWidth > 0.0# And DuctHeight > 0.0# Then
                    AreaNewReduced = DuctWidthReduced * DuctHeightReduced
                    PerimeterTotalFeet = 2 * DuctWidthReduced + 2 * DuctHeightReduced
                    If PerimeterTotalFeet > 0.0# Then
                        DiaNewReduced = 4 * AreaNewReduced / PerimeterTotalFeet
                    Else
                        DiaNewReduced = 0.0#
                    End If
                    DuctWidth = mvarSolverDuctWidthFeet
                    DuctHeight = mvarSolverDuctHeightFeet
                    AreaNew = DuctWidth * DuctHeight
                    PerimeterTotalFeet = 2 * DuctWidth + 2 * DuctHeight
                    If PerimeterTotalFeet > 0.0# Then
                        DiaNew = 4 * AreaNew / PerimeterTotalFeet
                    Else
                        DiaNew = 0.0#
                    End If
                    ' Wall volume is length times the shell area (w+2t)(h+2t) - wh = 2wt + 2ht +
                    ' 4t^2.
                    If WallThickness > 0.0# Then
                        'CALCULATE WALL VOLUME FOR PIPE USING MST
                        WallVolume = LengthTotalFeet * (2 * DuctWidth * WallThickness + 2 * DuctHeight * WallThickness + 4 * WallThickness * WallThickness)
                    End If
                Else
                    DiaNew = 0.0#
                    AreaNew = 0.0#
                    DiaNewReduced = 0.0#
                    AreaNewReduced = 0.0#
                End If
        End Select

        ' PerimeterTotalFeet is still -1 for cylinder and coil, and for other geometries whose
        ' inputs were rejected. Only valid annulus, area/perimeter and duct results write their
        ' hydraulic diameter back here.
        If PerimeterTotalFeet > 0.0# Then
            Select Case diaChangeTypeBase
                Case GlobalDeclarations.diaChangeEnum.diaInput
                    mvarIDFeet = CDbl(DiaNew)
                Case GlobalDeclarations.diaChangeEnum.diaSolver
                    mvarSolverIDFeet = DiaNew
                    mvarSolverIDFeetReduced = DiaNewReduced
            End Select
        End If

        ' An input change also overwrites the solver diameter, area, size, type and mass, so
        ' solver data follows the input. A solver change leaves the input fields alone.
        Select Case diaChangeTypeBase
            Case GlobalDeclarations.diaChangeEnum.diaInput
                mvarSolverIDFeet = DiaNew
                mvarSolverIDFeetReduced = DiaNewReduced
                SolverSize = SizeInput
                SolverMaterialType = TypeInput
                mvarArea = AreaNew
                mvarSolverAreaSqFt = AreaNew
                mvarSolverAreaSqFtReduced = AreaNewReduced
                mvarLbs_Mass = WallVolume * Density
                SolverLbs_Mass = WallVolume * Density

                If Geometry = 4 Then
                    mvarDuctWidthFeet = DuctWidth
                    mvarDuctHeightFeet = DuctHeight
                End If
            Case GlobalDeclarations.diaChangeEnum.diaSolver
                mvarSolverAreaSqFt = AreaNew
                mvarSolverAreaSqFtReduced = AreaNewReduced
                SolverLbs_Mass = WallVolume * Density
                If Geometry = 4 Then
                    mvarSolverDuctWidthFeet = DuctWidth
                    mvarSolverDuctHeightFeet = DuctHeight
                    mvarSolverDuctWidthFeetReduced = DuctWidthReduced
                    mvarSolverDuctHeightFeetReduced = DuctHeightReduced
                End If
        End Select

        ' Downstream updates run only for a pipe with a positive PipeIndex. They also need one of
        ' these: a change in area or reduced area, a change in either diameter for a duct,
        ' equivalent lengths being shown, or a forced update.
        If (AreaOld <> AreaNew Or AreaOldReduced <> AreaNewReduced Or
                (DiaOld > 0.0# And DiaOld <> DiaNew) Or
                (DiaOldReduced > 0.0# And DiaOldReduced <> DiaNewReduced) Or
                ShowEquivalentLengths Or ForceUpdate) And PipeIndex > 0 Then
            ' When a junction index is still 0, it is resolved from the junction label and stored
            ' in the pipe's field for later calls.
            If UpstreamJctLabel <> 0 And UpstreamJctIndex = 0 Then
                UpstreamJctIndex = Workspace_Mod.JctIndexFromTag(UpstreamJctLabel)
            End If
            If DownstreamJctLabel <> 0 And DownstreamJctIndex = 0 Then
                DownstreamJctIndex = Workspace_Mod.JctIndexFromTag(DownstreamJctLabel)
            End If
            If UpstreamJctIndex <> 0 Then GlobalDeclarations.JctObj(UpstreamJctIndex).UpdatePipeAreaForLoss(diaChangeTypeBase)
            If DownstreamJctIndex <> 0 Then GlobalDeclarations.JctObj(DownstreamJctIndex).UpdatePipeAreaForLoss(diaChangeTypeBase)
            ' Receives the original diaChangeType rather than the mapped base type.
            UpdateFrictionFactor(diaChangeType)
        End If

        ' When internal insulation counts, the total thickness is compared before and after
        ' UpdateInsulationData using NearRealNumbers at 0.99999. A change re-derives the solver's
        ' reduced diameter, area and duct sides, whichever change type ran.
        If InternalInsulationExists Then
            InsulationOld = InternalInsulationTotalThicknessFt()
            Call UpdateInsulationData(diaChangeTypeBase)
            If Not CommonNumbers.NearRealNumbers(InsulationOld, InternalInsulationTotalThicknessFt(), 0.99999) Then
                'INSULATION HAS CHANGED, UPDATE REDUCED DIAMETERS
                mvarSolverIDFeetReduced = ReducedHydraulicDiameterForInternalInsulation(diaChangeTypeBase)
                mvarSolverAreaSqFtReduced = ReducedAreaForInternalInsulation(diaChangeTypeBase, False)
                If Geometry = 4 Then
                    mvarSolverDuctWidthFeetReduced = ReducedDuctDimensionForInternalInsulation(DuctWidth)
                    mvarSolverDuctHeightFeetReduced = ReducedDuctDimensionForInternalInsulation(DuctHeight)
                End If
            End If
        Else
            Call UpdateInsulationData(diaChangeTypeBase)
        End If

        ' Added losses and volume are refreshed on every call that gets this far, whether or not
        ' the area changed.
        Call UpdateAdditionalLossK(diaChangeTypeBase)
        'UPDATE VOLUMES
        Call CalcPipeVolume(False)

    End Sub

    ''' <summary>
    ''' Sums the thicknesses of resistance layers 3 to 5 that are both flagged internal (-1) and
    ''' applied, always using the solver value, so layers of 0.02 ft and 0.03 ft give 0.05 ft.
    ''' </summary>
    Private Function InternalInsulationTotalThicknessFt() As Single
        Dim I As Integer
        InternalInsulationTotalThicknessFt = 0.0#
        For I = 3 To 5
            With mvarHTResistance(I)
                If .InternalResistanceFlag = -1 And .Applied <> 0 Then InternalInsulationTotalThicknessFt = InternalInsulationTotalThicknessFt + .value(GlobalDeclarations.diaChangeEnum.diaSolver)
            End With
        Next I
    End Function

    ''' <summary>
    ''' Only layer 3 decides the flag, while the thickness sums cover layers 3 to 5. Insulation
    ''' counts when XTSEnabled is off, or when it is on and the heat transfer model is adiabatic.
    ''' CalcPipeArea calls this before its insulation block reads the flag.
    ''' </summary>
    Private Sub CheckInternalInsulationExists()
        'CHECKS IF INTERNAL INSULATION SHOULD BE INCLUDED IN DIAMETER CALCULATIONS
        With mvarHTResistance(3)
            If .InternalResistanceFlag = -1 And .Applied <> 0 Then
                'PIPE HAS INTERNAL INSULATION, CHECK IF ASSUMED ADIABATIC OR NOT
                If Not GlobalDeclarations.XTSEnabled OrElse (GlobalDeclarations.XTSEnabled And HeatTransferModel = GlobalDeclarations.HT.Adiabatic) Then
                    InternalInsulationExists = True
                Else
                    'PIPE HAS INTERNAL INSULATION BUT IS NOT ASSUMED ADIABATIC
                    InternalInsulationExists = False
                End If
            Else
                'PIPE DOES NOT HAVE INTERNAL INSULATION
                InternalInsulationExists = False
            End If
        End With
    End Sub


    ''' <summary>
    ''' Only rectangular ducts (geometry 4) are reduced, by twice the total internal thickness, so a
    ''' 1.0 ft side with 0.05 ft gives 0.9 ft; other geometries pass the value through. A
    ''' non-positive result is floored at 0.001 ft and ErrorFlag is set. The flag is never reset
    ''' here, so callers should start it False.
    ''' </summary>
    Private Function ReducedDuctDimensionForInternalInsulation(ByVal DuctWidthOrHeightFt As Single, Optional ByRef ErrorFlag As Boolean = False) As Single
        'RETURNS DUCT DIMENSION REDUCED BY INTERNAL INSULATION

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next
        ReducedDuctDimensionForInternalInsulation = DuctWidthOrHeightFt
        If mvarGeometry = 4 Then
            ReducedDuctDimensionForInternalInsulation = ReducedDuctDimensionForInternalInsulation - 2 * InternalInsulationTotalThicknessFt()
            If ReducedDuctDimensionForInternalInsulation <= 0.0# Then
                ReducedDuctDimensionForInternalInsulation = 0.001
                ErrorFlag = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Starts from the input or solver diameter according to diaChangeType and subtracts insulation
    ''' by geometry. Cylinder and coil lose twice the total thickness, and the annulus becomes the
    ''' reduced outer minus the inner diameter. The area/perimeter geometry is returned unchanged. A
    ''' duct uses 2wh/(w+h), equal to 4A/P, from the reduced solver sides whatever diaChangeType is.
    ''' Non-positive results are floored at 0.001 ft with ErrorFlag set.
    ''' </summary>
    Private Function ReducedHydraulicDiameterForInternalInsulation(Optional ByRef diaChangeType As GlobalDeclarations.diaChangeEnum = GlobalDeclarations.diaChangeEnum.diaSolver, Optional ByRef ErrorFlag As Boolean = False) As Single
        ' Must alway use the diaChangeType argument to access an input (not solver) dia

        'RETURNS HYDRAULIC DIAMETER REDUCED BY INTERNAL INSULATION
        Dim LeftNew As Single
        Dim RightNew As Single
        Dim DuctWidthOldReduced As Single
        Dim DuctHeightOldReduced As Single

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next
        Select Case diaChangeType
            Case GlobalDeclarations.diaChangeEnum.diaInput, GlobalDeclarations.diaChangeEnum.diaInputReduced
                ReducedHydraulicDiameterForInternalInsulation = CSng(mvarIDFeet)
            Case GlobalDeclarations.diaChangeEnum.diaSolver, GlobalDeclarations.diaChangeEnum.diaSolverReduced
                ReducedHydraulicDiameterForInternalInsulation = mvarSolverIDFeet
        End Select

        Select Case mvarGeometry
            Case 0, 3
                ReducedHydraulicDiameterForInternalInsulation = ReducedHydraulicDiameterForInternalInsulation - 2 * InternalInsulationTotalThicknessFt()
                If ReducedHydraulicDiameterForInternalInsulation <= 0.0# Then
                    ReducedHydraulicDiameterForInternalInsulation = 0.001
                    ErrorFlag = True
                End If
            ' Sums the applied internal layers directly, which gives the same total as
            ' InternalInsulationTotalThicknessFt. A 0.5 ft outer diameter, a 0.3 ft inner diameter
            ' and 0.05 ft of insulation give 0.4 - 0.3 = 0.1 ft; with either unit missing, the
            ' unreduced diameter is returned.
            Case 1
                If CommonStrings.UnitsExist(mvarNonCylinderDimension1Units) And CommonStrings.UnitsExist(mvarNonCylinderDimension2Units) Then
                    LeftNew = Units_Mod.Convert_To_Feet(mvarNonCylinderDimension1Units) * mvarNonCylinderDimension1
                    For I As Integer = 3 To 5
                        With mvarHTResistance(I)
                            If .InternalResistanceFlag = -1 And .Applied <> 0 Then LeftNew = LeftNew - 2 * .value(GlobalDeclarations.diaChangeEnum.diaSolver)
                        End With
                    Next I
                    RightNew = Units_Mod.Convert_To_Feet(mvarNonCylinderDimension2Units) * mvarNonCylinderDimension2
                    ReducedHydraulicDiameterForInternalInsulation = LeftNew - RightNew
                    If ReducedHydraulicDiameterForInternalInsulation <= 0.0# Then
                        ReducedHydraulicDiameterForInternalInsulation = 0.001
                        ErrorFlag = True
                    End If
                End If
            Case 2
            Case 4
                DuctWidthOldReduced = ReducedDuctDimensionForInternalInsulation(mvarSolverDuctWidthFeet)
                DuctHeightOldReduced = ReducedDuctDimensionForInternalInsulation(mvarSolverDuctHeightFeet)
                ' A 0.9 x 0.4 ft reduced duct gives 2*0.36/1.3 ≈ 0.554 ft.
                ReducedHydraulicDiameterForInternalInsulation = 2 * DuctWidthOldReduced * DuctHeightOldReduced / (DuctWidthOldReduced + DuctHeightOldReduced)
                If DuctWidthOldReduced <= 0.0# Then
                    ReducedHydraulicDiameterForInternalInsulation = 0.001
                    ErrorFlag = True
                End If

                If DuctHeightOldReduced <= 0.0# Then
                    ReducedHydraulicDiameterForInternalInsulation = 0.001
                    ErrorFlag = True
                End If

        End Select
    End Function

    Friend Sub ClearAllDesignLimits_DEAD()

    End Sub

    ''' <summary>
    ''' Maps each parameter code to its display label, and key -1 is reserved. Keys 104, 105 and 12,
    ''' the heat transfer group and key 52 are added only below ComplexityLevel 100. Key 13 changes
    ''' label with ShowEquivalentLengths, and key 70 with whether heat transfer is modelled. Each
    ''' key is added at most once per call.
    ''' </summary>
    Friend Function GetMDParamDictionary() As Dictionary(Of Integer, String)
        'GETS DICTIONARY FOR STORING DESIRED MULTIDIMENSIONAL INPUT

        Dim TempDictionary As New Dictionary(Of Integer, String)

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next


        With TempDictionary

            'KEY VALUE OF -1 RESERVED - ITEM EXISTS IN CURRENT SCENARIO
            .Add(-1, "_Exists in Scenario")
            .Add(1, "Name")
            .Add(10, "Pipe Defined")
            .Add(7, "Length")
            .Add(9, "Hydraulic Diameter")
            .Add(11, "Roughness")
            If ShowEquivalentLengths Then
                .Add(13, "Added Equivalent Length")
            Else
                .Add(13, "Losses (K)")
            End If
            .Add(53, "Design Factor")
            .Add(54, "Design Factor For Losses")
            If GlobalDeclarations.ComplexityLevel < 100 Then
                .Add(104, "Scaling Factor")
                .Add(105, "Scaled Hydraulic Diameter")
                .Add(12, "Number Parallel Pipes")
            End If
            .Add(28, "Initial Flow Guess")
            .Add(40, "Connected Junctions")
            .Add(4, "Material")
            .Add(5, "Size")
            .Add(6, "Type")
            If GlobalDeclarations.ComplexityLevel < 100 Then
                .Add(25, "HT Model/Thermal Boundary")
                .Add(26, "Ambient Temperature")
                .Add(142, "Ambient Fluid")
                .Add(141, "Ambient Fluid Velocity")
                .Add(27, "Heat Flux/Rate")
                .Add(146, "Heat Trace Type")
                .Add(144, "Heat Trace Flux")
                .Add(147, "Heat Trace Power Per Length")
                .Add(148, "Heat Trace Number of Turns")
                If Output_Mod.IsHeatTransferModeled() Then
                    .Add(70, "Heat Transfer Resistance Data")
                Else
                    .Add(70, "Insulation Data")
                End If

                .Add(151, "Temperature Override")
            End If
            If GlobalDeclarations.ComplexityLevel < 100 Then .Add(52, "Number of Design Alerts")
            .Add(2, "Show Number/Name/Size/Schedule")
            .Add(41, "Show On Workspace")
            .Add(42, "Show In Output")
            .Add(43, "Show On Visual Report")
            .Add(153, "Show Equivalent Length Fittings")
            .Add(154, "Equivalent Length Units")
        End With


        GetMDParamDictionary = TempDictionary

    End Function

    ''' <summary>
    ''' Lists the labels from GeneralPipeDataObj's dictionary, not this pipe's, each carrying its
    ''' parameter code as the item value. It then ticks the codes this pipe already holds in
    ''' mvarMDParameters. The reserved -1 entry is removed first so it never appears in the list.
    ''' </summary>
    Friend Sub FillMDSelection(ByRef LocalList As AFTCheckedListBox)
        Dim I As Integer
        Dim J As Integer
        Dim TempName As String
        Dim TempIndex As Integer

        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        With LocalList

            .BindStart()
            Dim MDDictionary As Dictionary(Of Integer, String) = GlobalDeclarations.GeneralPipeDataObj.GetMDParamDictionary()
            If MDDictionary.ContainsKey(-1) Then MDDictionary.Remove(-1)
            For Each tmpkey As Integer In MDDictionary.Keys
                TempName = MDDictionary.Item(tmpkey)
                'VALUE IS JUST PASSED ALONG, NOT NEEDED HERE (AND NOT WORKSPACE INDEX WHICH IS OBTAINED FROM NODE)
                TempIndex = tmpkey
                .AFTListAdd(TempName, TempIndex)
            Next
            .BindEnd()

        End With

        ' A code is ticked when MDParamIndex finds it, and SelectedIndex -1 leaves no row selected
        ' afterwards.
        With LocalList
            For I = 0 To .AFTList.Count - 1
                J = MDParamIndex(LocalList.AFTList(I).Value)
                If J > 0 Then .SetItemChecked(I, True)
            Next I
            .SelectedIndex = -1
        End With

    End Sub

    ''' <summary>
    ''' Resets the count to 0 and reallocates the array with two default elements; loops here run
    ''' from 1 to the count, so none of them are read.
    ''' </summary>
    Friend Sub ClearAllMDParams()
        If GlobalDeclarations.EXE_Mode Then On Error Resume Next
        mvarNumMDParameters = 0
        ReDim mvarMDParameters(1)
    End Sub

    ''' <summary>The 1-based position of a model-data code in mvarMDParameters, 0 when it is not listed.</summary>
    Private Function MDParamIndex(ByVal Param As Integer) As Integer
        ' A linear scan, in which the first position wins when codes are duplicated.
        For I As Integer = 1 To mvarNumMDParameters
            If mvarMDParameters(I) = Param Then Return I
        Next I
        Return 0
    End Function


End Class
