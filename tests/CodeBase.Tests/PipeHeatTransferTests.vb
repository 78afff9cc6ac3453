Imports System.IO

''' <summary>
''' Pipe heat transfer in the transient run (Analysis > Run Transient) on the example model
''' e-pipe-heat-transfer.xstm: hot air in two insulated steel pipes held in 40 deg. F air, the
''' insulation's conductivity a table of the model file.
''' </summary>
Public Class PipeHeatTransferTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "PipeHeatTransferTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Model As String = Path.Combine(Folder, "e-pipe-heat-transfer.xstm")

    ' The open model before the test, put back afterwards.
    Private ReadOnly SavedModel As New TestModel

    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.Copy(TestModel.FindExample("e-pipe-heat-transfer.xstm"), Model)
        SetVersionInfo()
        FORMMDI = New MDI_Form
        ModelFile_Mod.OpenModelFile(Model)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestModel.CloseRunAndMainWindow()
        FORMMDI = Nothing
        SavedModel.Dispose()
        MessageManager.ClearMessages()
        SolutionStage = SolutionStageEnum.NotStarted
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' The example's convection (8), and the same pipes with 100 Btu/hr-ft2 put on the outer
    ''' surface (9), or by a heat trace between steel and insulation (10), or buried 3 ft deep in
    ''' soil of 1 Btu/hr-ft-R (11).
    ''' </summary>
    <Theory>
    <InlineData(GlobalDeclarations.HT.Convection)>
    <InlineData(GlobalDeclarations.HT.Convection_HeatFlux)>
    <InlineData(GlobalDeclarations.HT.Convection_HeatTrace)>
    <InlineData(GlobalDeclarations.HT.BuriedPipe)>
    Public Sub HotGasLeavesTheColdPipeCoolerAndTheWallLiesBetweenGasAndAmbient(ByVal Model As Integer)
        For Each P As Pipe_Cls In PipeObj.Skip(1)
            P.HeatTransferModel = Model
            P.HeatFluxWithConvectionUnits = "Btu/hr-ft2"
            P.HeatFluxWithConvection = 100
            P.TraceType = TraceTypeEnum.Flux
            If P.HeatTransferModel = GlobalDeclarations.HT.BuriedPipe Then
                With P.HTResistance(6)
                    .ConductivitySourceType = 0 : .Conductivity = 1 : .Thickness = 3
                End With
                P.PipeSoilDepthUnits = "feet"
            End If
        Next
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim Ambient As Double = PipeObj(1).AmbientTemperatureDegR
        ' 30 s is longer than the gas takes through pipe 1, so its outlet gas has been cooled by the run.
        Dim P1 As Pipe_Cls = PipeObj(1)
        Assert.True(P1.TStaticSecNew(P1.NSections) < P1.TStaticSecNew(0) - 10, P1.TStaticSecNew(0) & " -> " & P1.TStaticSecNew(P1.NSections))
        For Each P As Pipe_Cls In PipeObj.Skip(1)
            For Section As Integer = 0 To P.NSections
                Dim Gas As Double = P.TStaticSecNew(Section)
                Dim Inner As Double = P.Thermal_TemperatureNew(0, Section, 0), Outer As Double = P.Thermal_TemperatureNew(0, Section, 1)
                Assert.InRange(Inner, Ambient, Gas)
                Assert.InRange(Outer, Ambient, Inner)
            Next
        Next
        ' The output file holds the cooled gas.
        TransOutFile.OpenFile(False, -1, True, False)
        Dim NumPoints As Long, Values As Single() = Nothing
        TransOutFile.GetRangePipeXStreamValues(transFilePipeEnum.transFilePipeTemperature, 1, P1.NSections, NumPoints, Values, 0, -1, 0, Integer.MaxValue, "None", True, True)
        Assert.Equal(P1.TStaticSecNew(P1.NSections), Values(CInt(NumPoints)), 1)
        ' Pipe 2 goes on cooling what pipe 1 delivered.
        Assert.True(PipeObj(2).TStaticSecNew(PipeObj(2).NSections) < P1.TStaticSecNew(P1.NSections) - 5)
    End Sub

    <Fact>
    Public Sub WithTheAdiabaticModelTheGasLeavesWithTheReservoirsStagnationTemperature()
        For Each P As Pipe_Cls In PipeObj.Skip(1)
            P.HeatTransferModel = GlobalDeclarations.HT.Adiabatic
        Next
        ' Up to 15 s, before the valve moves, the flow stays as it settled.
        Dim Control As ComponentData.TransientControlStyle = ComponentData.TransientControl
        Control.StopTime = 15 : Control.StopTimeSeconds = 15
        ComponentData.TransientControl = Control
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim P2 As Pipe_Cls = PipeObj(2)
        ' No heat leaves the gas: once the gas of the settled flow has passed through, each outlet
        ' has the stagnation temperature of the supply reservoir (759.67 R).
        Assert.InRange(PipeObj(1).TStagSecNew(PipeObj(1).NSections), 759.17, 760.17)
        Assert.InRange(P2.TStagSecNew(P2.NSections), 758.67, 760.67)
    End Sub

    <Fact>
    Public Sub TheInsulationConductivityIsInterpolatedInTheModelFilesTable()
        ' The file's table: 0.025 Btu/hr-ft-R at 200 deg. F and 0.032 at 400 deg. F; saved and opened again.
        ModelFile_Mod.SaveModelFile(Path.Combine(Folder, "saved.xstm"))
        ModelFile_Mod.OpenModelFile(Path.Combine(Folder, "saved.xstm"))
        ModelFile_Mod.SaveModelFile(Path.Combine(Folder, "again.xstm"))
        Assert.Equal(File.ReadAllText(Path.Combine(Folder, "saved.xstm")), File.ReadAllText(Path.Combine(Folder, "again.xstm")))
        Assert.Contains("Insulation,Mineral Wool,deg. F,", File.ReadAllText(Path.Combine(Folder, "again.xstm")))
        SolveMod.ConductivityObj.SetupObj()
        Dim T250F As Single = 709.67F, T200F As Single = 659.67F
        Assert.Equal(0.02675, PipeObj(1).WallConductivity(3, T250F), 5)
        Assert.Equal(0.025, PipeObj(1).WallConductivity(3, T200F), 5)
        Assert.Equal(0.2, PipeObj(1).WallSpecificHeat(3, T250F), 5)
        ' The steel of the file: 30.1 - 0.0075 T(deg. F) Btu/hr-ft-R.
        Assert.Equal(30.1 - 0.0075 * 250, PipeObj(1).WallConductivity(2, T250F), 3)
    End Sub

End Class
