Imports C1.Win.C1FlexGrid.Classic

''' <summary>The pipe object's own jobs: its model-file record, input recalculations, parameter
''' changes, model-data table, global edit grid and result archives.</summary>
Public Class PipeTests
    Implements IDisposable

    ''' <summary>
    ''' The workspace diameter limits are captured before any test and restored in Dispose.
    ''' </summary>
    Private ReadOnly SavedMaxDiameter As Single = ComponentData.WorkspacePref.MaxDiameter
    Private ReadOnly SavedMinDiameter As Single = ComponentData.WorkspacePref.MinDiameter

    ''' <summary>
    ''' There is no constructor, so every test appends to the shared lists. Dispose replaces them
    ''' with lists holding only the slot-0 Nothing, and it resets the indexes, model-data choices,
    ''' tag register and scenarios.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GlobalDeclarations.PipeObj = New List(Of Pipe_Cls) From {Nothing}
        GlobalDeclarations.JctObj = New List(Of JunctionCommon) From {Nothing}
        GlobalDeclarations.MaxPipeIndex = 0
        GlobalDeclarations.MaxJctIndex = 0
        GlobalDeclarations.GeneralPipeDataObj.ClearAllMDParams()
        ComponentData.PipeTagRegister = New ComponentData.TagRegister
        ComponentData.ScenarioMgr = New ComponentData.ScenarioManager
        ComponentData.WorkspacePref.MaxDiameter = SavedMaxDiameter
        ComponentData.WorkspacePref.MinDiameter = SavedMinDiameter
    End Sub

    ''' <summary>A one-segment pipe in feet with a 6-inch ID, as the model holds it at PipeObj(Index).</summary>
    Private Shared Function AddPipe(Number As Integer, Optional Length As Single = 100, Optional Rise As Single = 0) As Pipe_Cls
        Dim P As New Pipe_Cls
        P.Number = Number
        P.LengthUnits = "feet"
        P.ElevationUnits = "feet"
        ' A single segment of Length feet is added, ending at elevation Rise.
        P.AddLengthSegment(Length, Rise)
        P.ID = 6
        P.IDUnits = "inches"
        ' This is called after the ID and its units are set, so Area and IDFeet agree with them.
        ' For example, 6 inches gives 0.5 ft and pi/4 * 0.25 = 0.19635 ft2.
        P.UpdatePipeOnMSTAndIDChange()
        GlobalDeclarations.PipeObj.Add(P)
        ' The index is taken after the pipe is added, so PipeIndex equals its position and loops
        ' up to MaxPipeIndex reach it.
        P.PipeIndex = GlobalDeclarations.PipeObj.Count - 1
        GlobalDeclarations.MaxPipeIndex = P.PipeIndex
        Return P
    End Function

    Private Shared Function AddJunction(Number As Integer, ElevationFeet As Single) As JunctionCommon
        Dim J As New JunctionCommon With {.Number = Number, .Elevation = ElevationFeet, .ElevationUnits = "feet"}
        J.JctType = 1
        GlobalDeclarations.JctObj.Add(J)
        GlobalDeclarations.MaxJctIndex = GlobalDeclarations.JctObj.Count - 1
        Return J
    End Function

    <Fact>
    Public Sub RecordReadBackWritesTheSameRecord()
        Dim P = AddPipe(7, 100, 25)
        P.Name = "Main line"
        P.BeginElevation = 10
        ' The drawn link is a Northwoods GoStroke. Adding two points makes the record carry
        ' drawing points as well.
        Dim Stroke = CType(P.GoPipe.RealLink, Northwoods.Go.GoStroke)
        Stroke.AddPoint(10, 20) : Stroke.AddPoint(110, 40)
        P.VertexType = 1
        P.XActual(1) = 1 : P.YActual(1) = 2 : P.ZActual(1) = 3
        P.XActual(2) = 4 : P.YActual(2) = 5 : P.ZActual(2) = 6
        P.ActualXYZUnits = "meters"
        P.InitialFlowType = 1 : P.InitialFlow = 5 : P.InitialFlowUnits = "lbm/sec"
        P.FluidTemperatureUnits = ""
        P.AddNewLossToPipe(816, 1)
        P.AddNewLossToPipe(801, 2)
        ' The notes carry edge spaces and a comma. Because the records compare equal, the written
        ' record already holds the trimmed text, and the comma must survive field splitting.
        P.Notes = "  Two words, with a comma "
        P.HeatTransferModel = GlobalDeclarations.HT.HeatFlux
        P.U = 2 : P.U_Units = "Btu/hr-ft2"
        P.AmbientTemperature = 70 : P.AmbientTemperatureUnits = "deg. F"
        P.ThicknessUnits = "inches"
        P.HTResistance(3).Applied = -1
        P.HTResistance(3).Thickness = 1.5
        P.HTResistance(3).Conductivity = 0.03
        P.SetCostMult(GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeMaterial, 120)
        Dim Record = P.BuildData()

        Dim Q As New Pipe_Cls
        Q.ParseData(Record)

        ' Equal records show that every written field, including losses, heat-transfer layers and
        ' cost multipliers, is parsed back in place.
        Assert.Equal(Record, Q.BuildData())
        Assert.Equal("Two words, with a comma", Q.Notes)
        Assert.Equal(1.5!, Q.HTResistance(3).Thickness)
    End Sub

    <Fact>
    Public Sub RecordWithoutCostMultipliersKeepsTheLaterFieldsInPlace()
        Dim P As New Pipe_Cls With {.InitialFlowType = 1, .FluidTemperatureUnits = "", .Notes = "n"}
        P.WallThickness = 0.25
        Dim Record = P.BuildData()
        ' After the count of 4 and an empty units field come the four multipliers as pairs.
        Const Multipliers As String = ",%ALL%,4,,1,1,2,1,3,1,0,1,"
        Assert.Contains(Multipliers, Record)

        ' A record with no multipliers has no units field; the pipe keeps its neutral ones.
        Dim Q As New Pipe_Cls
        ' With the count set to 0, both the units field and the pairs disappear. Rewriting gives
        ' the full default block again, and the wall thickness after it shows that no field was
        ' shifted.
        Q.ParseData(Record.Replace(Multipliers, ",%ALL%,0,"))

        Assert.Equal(Record, Q.BuildData())
        Assert.Equal(0.25!, Q.WallThickness)
    End Sub

    <Fact>
    Public Sub ReaderJoinsTheSegmentsIntoOne()
        ' The segments are 60 ft ending at 15 ft and 40 ft ending at 25 ft. Read back, they form
        ' one 100 ft segment ending at 25 ft.
        Dim P = AddPipe(3, 60, 15)
        P.AddLengthSegment(40, 25)
        Dim Q As New Pipe_Cls
        Q.ParseData(P.BuildData())
        Assert.Equal(1, Q.NumLengthSegments)
        Assert.Equal(100.0!, Q.LengthTotal)
        Assert.Equal(25.0!, Q.LengthSegmentEndElev(1))
    End Sub

    <Fact>
    Public Sub FlowAreaAndHydraulicDiameterComeFromTheIDAndItsUnits()
        Dim P = AddPipe(1)
        Assert.Equal(0.19635, P.Area(GlobalDeclarations.diaChangeEnum.diaInput), 5)
        Assert.Equal(0.5, P.IDFeet(GlobalDeclarations.diaChangeEnum.diaInput), 5)
        P.IDUnits = "feet"
        P.UpdatePipeOnMSTAndIDChange()
        ' With the units changed to feet, the same 6 becomes 6 ft: pi/4 * 36 = 28.2743 ft2.
        Assert.Equal(28.2743, P.Area(GlobalDeclarations.diaChangeEnum.diaInput), 3)
    End Sub

    <Fact>
    Public Sub AnnulusTakesItsOuterIDAndInnerODByParameterChange()
        Dim P = AddPipe(1)
        P.Geometry = PipeGeoTyp.pcgeoAnnular
        P.NonCylinderDimension1 = 6 : P.NonCylinderDimension1Units = "inches"
        P.NonCylinderDimension2 = 3.6 : P.NonCylinderDimension2Units = "inches"
        ' The hydraulic diameter is the outer ID minus the inner OD: 0.5 - 0.3 = 0.2 ft.
        Assert.Equal(0.2, P.IDFeet(GlobalDeclarations.diaChangeEnum.diaInput), 5)

        ' Outer pipe ID 1 ft: area pi/4 (1 - 0.09) ft2, hydraulic diameter 1 - 0.3 ft.
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeAnnularID, ComponentData.ChangeCodeEnum.chngSet, 1, 0, "", Nothing, "feet"))
        Assert.Equal(0.71471, P.Area(GlobalDeclarations.diaChangeEnum.diaInput), 4)
        Assert.Equal(0.7, P.IDFeet(GlobalDeclarations.diaChangeEnum.diaInput), 5)
        ' Only the outer dimension takes the units of the change. The inner 3.6 inches keeps its
        ' own units.
        Assert.Equal("inches", P.NonCylinderDimension2Units)
    End Sub

    <Theory>
    <InlineData(0, GlobalDeclarations.pipeorientationEnum.pipeorientationHorizontal, 0)>
    <InlineData(30, GlobalDeclarations.pipeorientationEnum.pipeorientationAngled, 17.4576)>
    <InlineData(-100, GlobalDeclarations.pipeorientationEnum.pipeorientationVertical, -90)>
    Public Sub OrientationAndSlopeComeFromTheEndElevations(Rise As Single, Orientation As Integer, Angle As Single)
        ' The two junction elevations carry the rise, and SetPipeOrientation works from the pipe's
        ' ends.
        Dim P = AddPipe(1, 100, Rise)
        P.UpstreamJctIndex = AddJunction(1, 0).JctIndex
        P.DownstreamJctIndex = AddJunction(2, Rise).JctIndex

        P.SetPipeOrientation()

        Assert.Equal(Orientation, CInt(P.PipeOrientation))
        ' The sine is the rise over the pipe length, not over a horizontal run. A rise of 30 over
        ' 100 gives asin(0.3) = 17.4576 degrees, and -100 gives -90, vertical.
        Assert.Equal(Angle, P.PipeAngle, 3)
        Assert.Equal(Rise / 100, P.PipeSineValue, 5)
        Assert.Equal(Rise / 100, P.SinePipe, 5)
    End Sub

    <Fact>
    Public Sub FittingsAddTheirKAndCombiningCopiesTheOtherPipesFittings()
        Dim P = AddPipe(1)
        Dim Other = AddPipe(2)
        ' The other pipe holds one 818 fitting, whose K of 1 shows in its own loss below.
        Other.AddNewLossToPipe(818, 1)

        ' Two 3-K standard elbows at 6 inches: 2 x 0.14 (1 + 4 / 6^0.3).
        P.AddNewLossToPipe(801, 2)
        Assert.Equal(0.93429, P.Losses, 4)

        ' Combining adds the other pipe's K of 1 and appends its entry to the loss string. The
        ' other pipe keeps its fitting, so this copies rather than moves.
        P.CombineLossesFromPipe(Other.PipeIndex)
        Assert.Equal(1.93429, P.Losses, 4)
        Assert.Equal("801:2:0:0:818:1:0:0", P.PipeLossString)
        Assert.Equal(1.0!, Other.Losses)
    End Sub

    <Fact>
    Public Sub LengthChangesBySetAndScaleAndRefusesANegativeLength()
        Dim P = AddPipe(1)
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeLength, ComponentData.ChangeCodeEnum.chngSet, 250, 0, ""))
        ' Setting gives 250 ft and scaling by 2 gives 500 ft. In feet, LengthTotalFeet matches,
        ' and the change marks the sectioning as needing renewal.
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeLength, ComponentData.ChangeCodeEnum.chngScale, 2, 0, ""))
        Assert.Equal(500.0!, P.LengthTotal)
        Assert.Equal(500.0!, P.LengthTotalFeet)
        Assert.True(P.SectioningChange)

        ' A negative length is refused as invalid, and the 500 ft is kept.
        Assert.Equal(ChangeObjErrorEnum.chngerrParamValueInvalid, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeLength, ComponentData.ChangeCodeEnum.chngSet, -5, 0, ""))
        Assert.Equal(500.0!, P.LengthTotal)
    End Sub

    <Fact>
    Public Sub SpecifiedLossCanBeChangedAgainBySetIncrementAndScale()
        Dim P = AddPipe(1)
        ' A pipe without losses, as its record reads back from a model file.
        P.ParseData(P.BuildData())
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeSpecifiedLoss, ComponentData.ChangeCodeEnum.chngSet, 2, 0, ""))
        ' A second set replaces the specified loss rather than adding to it, so the result is 3,
        ' not 5.
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeSpecifiedLoss, ComponentData.ChangeCodeEnum.chngSet, 3, 0, ""))
        Assert.Equal(3.0!, P.Losses)
        Assert.Equal("800:1:3:-1", P.PipeLossString)
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeSpecifiedLoss, ComponentData.ChangeCodeEnum.chngIncrement, 0.5, 0, ""))
        ' Incrementing 3 by 0.5 gives 3.5, and scaling by 2 gives 7. Each change rewrites the
        ' single 800 entry in the loss string.
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeSpecifiedLoss, ComponentData.ChangeCodeEnum.chngScale, 2, 0, ""))
        Assert.Equal(7.0!, P.Losses)
        Assert.Equal("800:1:7:-1", P.PipeLossString)
    End Sub

    <Fact>
    Public Sub InsideConvectionCoefficientChangesOnlyWhenTheInsideLayerIsSpecified()
        Dim P = AddPipe(1)
        P.HeatTransferModel = GlobalDeclarations.HT.Convection
        P.HTResistance(1).ConductivitySourceType = 0
        P.HTResistance(6).ConductivitySourceType = 1
        Assert.Equal(ChangeObjErrorEnum.chngerrNone, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeUserIntConvectionCoeff, ComponentData.ChangeCodeEnum.chngSet, 4, 0, ""))
        Assert.Equal(4.0!, P.HTResistance(1).ConvectionCoeff)

        ' A calculated inside layer holds a model selector, which the change must not overwrite.
        P.HTResistance(1).ConductivitySourceType = 1 : P.HTResistance(1).ConvectionCoeff = 1
        ' Layer 6 is flipped opposite to layer 1 in both cases, which shows that layer 1 alone
        ' decides whether the change is allowed.
        P.HTResistance(6).ConductivitySourceType = 0
        Assert.Equal(ChangeObjErrorEnum.chngerrParamConflict, P.ChangePipeParams(ComponentData.ChangeParamsEnum.prmPipeUserIntConvectionCoeff, ComponentData.ChangeCodeEnum.chngSet, 4, 0, ""))
        Assert.Equal(1.0!, P.HTResistance(1).ConvectionCoeff)
    End Sub

    <Fact>
    Public Sub RenumberingMovesTheJunctionReferencesAndRenamingKeepsTheName()
        Dim P = AddPipe(1)
        Dim Up = AddJunction(10, 0), Down = AddJunction(20, 0)
        ' The upstream junction holds the pipe as -1 and the downstream one as +1.
        Up.AddPipe(-1, -1, True, True) : Down.AddPipe(1, -1, True, True)
        P.UpstreamJctLabel = 10 : P.DownstreamJctLabel = 20

        P.Number = 5
        P.Name = "Header"

        Assert.Equal(5, P.Number)
        ' After renumbering, the junction entries keep their signs, so the upstream one reads -5.
        ' Tag 5 becomes taken and tag 1 becomes free again.
        Assert.Equal(-5, Up.PipeNumber(1))
        Assert.Equal(5, Down.PipeNumber(1))
        Assert.Equal(P.PipeIndex, Down.PipeIndex(1))
        Assert.False(ComponentData.PipeTagRegister.IsTagOKToUse(5))
        Assert.True(ComponentData.PipeTagRegister.IsTagOKToUse(1))
        Assert.Equal("Header", P.Name)
    End Sub

    <Fact>
    Public Sub RenumberToANumberInUseIsRefused()
        Dim P = AddPipe(1), Q = AddPipe(2)
        ' The refusal is shown in a message box, which WatchMessageBoxes captures. The pipe keeps
        ' number 2.
        TestModel.WatchMessageBoxes(Sub() Q.Number = 1)
        Assert.Equal(2, Q.Number)
        Assert.Equal({"Pipe P2 cannot be changed to P1."}, TestModel.Shown)
    End Sub

    <Fact>
    Public Sub ModelDataRowFillsTheColumnsItsHeaderNames()
        Dim P = AddPipe(1)
        P.Name = "Probe"
        ' Each column choice followed by the Name column: a choice that writes more or fewer
        ' cells than its header columns moves Name away from its heading.
        For Each Key In GlobalDeclarations.GeneralPipeDataObj.GetMDParamDictionary().Keys.Where(Function(K) K > 0)
            GlobalDeclarations.GeneralPipeDataObj.ClearAllMDParams()
            GlobalDeclarations.GeneralPipeDataObj.SetMDParam(Key, True)
            GlobalDeclarations.GeneralPipeDataObj.SetMDParam(1, True)
            P.TransferMDSettings()
            Dim Grid As New AFTGrid With {.Rows = 1}
            P.LoadMDHeader(Grid)
            P.FillMDGrid(0, Grid)
            ' Row 0 holds the headers, and the pipe's cells are read from row 1.
            Assert.True("Name" = CStr(Grid.Cell(CellPropertySettings.flexcpText, 0, Grid.Cols - 1)), "header of column " & Key)
            Assert.True("Probe" = CStr(Grid.Cell(CellPropertySettings.flexcpText, 1, Grid.Cols - 1)), "row of column " & Key)
        Next
        ' Six columns and then the four of soil conductivity fill a new grid's ten columns and one more.
        GlobalDeclarations.GeneralPipeDataObj.ClearAllMDParams()
        For Each Key In {7, 11, 1, 143}
            GlobalDeclarations.GeneralPipeDataObj.SetMDParam(Key, True)
        Next
        P.TransferMDSettings()
        Dim Full As New AFTGrid With {.Rows = 1}
        P.LoadMDHeader(Full)
        ' Column 10 is the eleventh, one past a new grid's ten, so loading the header must add
        ' columns beyond the starting ten.
        Assert.Equal("Buried Pipe" & vbNewLine & "Depth Units", CStr(Full.Cell(CellPropertySettings.flexcpText, 0, 10)))
    End Sub

    <Fact>
    Public Sub ModelDataValuesReadAsTheirGridCells()
        Dim P = AddPipe(1, 30)
        P.LengthUnits = "meters"
        P.UseTemperatureOverride = True : P.TemperatureOverride = 100 : P.TemperatureOverrideUnits = "deg. F"
        GlobalDeclarations.GeneralPipeDataObj.SetMDDefaults()
        GlobalDeclarations.GeneralPipeDataObj.SetMDParam(151, True)
        P.TransferMDSettings()
        Dim Grid As New AFTGrid With {.Rows = 1}
        P.LoadMDHeader(Grid)
        P.FillMDGrid(0, Grid)
        ' The lambda finds a column by its header text in row 0 and reads row 1 at that column
        ' plus Offset.
        Dim Cell = Function(Header As String, Offset As Integer) CStr(Grid.Cell(CellPropertySettings.flexcpText, 1,
            Enumerable.Range(0, Grid.Cols).First(Function(C) CStr(Grid.Cell(CellPropertySettings.flexcpText, 0, C)) = Header) + Offset))

        ' The length value and its units sit in adjacent cells, and GetMDParameterValue joins them
        ' with a space.
        Assert.Equal("30 meters", Cell("Length", 0) & " " & Cell("Length", 1))
        Assert.Equal(Cell("Length", 0) & " " & Cell("Length", 1), P.GetMDParameterValue(ModelDataIDs.mdPIPE_Length))
        ' The temperature override keeps its value and units together in one cell.
        Assert.Equal("100 deg. F", Cell("Temperature" & vbNewLine & "Override", 0))
        Assert.Equal("100 deg. F", P.GetMDParameterValue(ModelDataIDs.mdPIPE_Temperature))
    End Sub

    <Fact>
    Public Sub SpecWindowListsWhatAnIncompletePipeLacks()
        Dim P As New Pipe_Cls
        P.LengthUnits = "feet"
        Dim List As New AFTListBox
        P.ShowSpecWindowStatus(List)
        Dim Lines = List.AFTList.Select(Function(I) I.Text).ToList()
        ' The pipe has no ID, so the list names it as item 1. It has length units but no length
        ' segment, yet no Pipe Length item appears.
        Assert.Contains(" 1)   Pipe Inner Diameter", Lines)
        Assert.DoesNotContain(Lines, Function(L) L.Contains("Pipe Length"))
    End Sub

    <Fact>
    Public Sub EditGridRowCopiesTheLengthToAnotherPipe()
        Dim Source = AddPipe(1, 250)
        Dim Target = AddPipe(2, 80)
        Dim Grid As New C1FlexGridClassic
        Source.FillEditGrid(Grid)
        ' The row whose RowData is 7 shows the length, with its text in column 3.
        Dim Row = Enumerable.Range(0, Grid.Rows).Single(Function(R) CInt(Grid.RowData(R)) = 7)
        Assert.Equal("250 feet", CStr(Grid.Cell(CellPropertySettings.flexcpText, Row, 3)))

        ' Checking column 1 of that row selects it for copying.
        Grid.Cell(CellPropertySettings.flexcpChecked, Row, 1) = CellCheckedSettings.flexChecked
        Assert.False(Target.CopyDataFromGrid(Source, Grid))
        Assert.Equal(250.0!, Target.LengthTotal)
        ' The target's area still comes from its own 6-inch ID, because only the length row was
        ' checked.
        Assert.Equal(0.19635, Target.Area(GlobalDeclarations.diaChangeEnum.diaInput), 5)
    End Sub

    <Fact>
    Public Sub GlobalEditSetsTheRoughnessOfTwoPipesAndRefusesABadValue()
        Dim P1 = AddPipe(1), P2 = AddPipe(2), P3 = AddPipe(3)
        Using Dialog As New GlobalPipeEdit_Form
            Dialog.ChoosePipes({1, 2})
            Dim Row = Enumerable.Range(0, Dialog.EditGrid.Rows).First(Function(R) CStr(Dialog.EditGrid.Cell(CellPropertySettings.flexcpText, R, 2)) = "Roughness")
            ' A negative roughness is refused and logged in Refusals. The valid value is then
            ' accepted.
            Assert.False(Dialog.SetRowValue(Row, "-0.002", "inches"))
            Assert.True(Dialog.SetRowValue(Row, "0.0025", "inches"))
            Assert.Equal("Roughness: -0.002 inches refused (chngerrParamValueInvalid)", Dialog.Refusals.Items.Cast(Of String).Single())
            Assert.Equal(0, Dialog.ApplyToPipes())
        End Using
        ' Both chosen pipes take the new roughness and its inches units. Pipe 3 was not chosen and
        ' keeps its own roughness.
        Assert.Equal({0.0025!, 0.0025!}, {P1.Roughness, P2.Roughness})
        Assert.Equal("inches", P2.RoughnessUnits)
        Assert.NotEqual(0.0025!, P3.Roughness)
    End Sub

    <Fact>
    Public Sub ResultsArchiveReadsBackWhatItWrote()
        Dim P = AddPipe(4)
        P.HeatTransferModel = GlobalDeclarations.HT.HeatFlux
        Dim Wall = "2," & String.Join(",", Enumerable.Range(1, 14).Select(Function(I) CStr(500 + I)))
        ' The archive holds the pipe number and result fields, followed by the wall block, which
        ' is a 2 and 14 values from 501 to 514.
        Dim Archive = "4,12.5,114.7,100.2,530,525.5,300,299,1100,1095,1.4,1.41,0.1,0.12,53.3,53.4,0.99,0.98,2,0.25,0.75,0,1," & Wall

        P.UnarchiveOutput(Archive)

        ' Writing back what was read gives the same text, and the third field becomes the inlet
        ' stagnation pressure, 114.7.
        Assert.Equal(Archive, P.ArchiveOutput())
        Assert.Equal(114.7, P.OutputPressureStag(1), 5)
        ' The value picker reads the same layout: -2 the inlet pressure, -1 the choke status.
        Dim Value As String = Nothing, Err As Integer
        P.GetArchiveOutputValue(P.ArchiveOutput(), -2, Value, Err)
        Assert.Equal("114.7", Value)
        P.GetArchiveOutputValue(P.ArchiveOutput(), -1, Value, Err)
        Assert.Equal("1", Value)
        Assert.Equal(0, Err)
    End Sub

    <Fact>
    Public Sub CostArchiveReadsBackWhatItWrote()
        Dim P = AddPipe(4)
        P.OptimizeFlag = 2
        ' The cost archive is written and read with OptimizeFlag set to 2. Among its entries, 75
        ' is read back as the installation cost.
        Dim Archive = "4,1,2,2,1,150.5,Cost DB A,2,75,Cost DB A,1,3,20,Cost DB B"

        P.UnarchiveCostOutput(Archive)

        Assert.Equal(Archive, P.ArchiveCostOutput())
        Assert.Equal(75.0!, P.GetCostForType(GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeInstallation))
    End Sub

End Class
