Imports System.Data
Imports System.Windows.Forms

''' <summary>
''' Pulsation frequency analysis (PFA_Mod) behind its module access: each test grants
''' FORMMDI.pfaAccess itself, or leaves it as the program starts (none).
''' </summary>
Public Class PulsationTests
    Implements IDisposable

    ''' <summary>A folder of this run's own: other runs of the tests may go on at the same time.</summary>
    Private Shared ReadOnly OutDir As String = IO.Path.Combine(IO.Path.GetTempPath, "PulsationTests_" & Guid.NewGuid().ToString("N"))

    ''' <summary>tests/data/pulse-pipe.xstm: 2 lbm/s of air at 530 R assigned at J1 into 100 ft of 6 in pipe ending at a 100 psia reservoir (J2); a natural-frequency pulse of 1 lbm/s on J1 (its transient data holds the pulse), cutoff 40 Hz, 2 s.</summary>
    Private Shared Sub OpenPulseModel(ByVal Access As pfaAccessEnum)
        NewMainWindow(Access)
        Dim Model As String = IO.Path.Combine(OutDir, "pulse-pipe.xstm")
        IO.File.Copy(TestModel.FindExample("pulse-pipe.xstm", IO.Path.Combine("tests", "data")), Model, True)
        ModelFile_Mod.OpenModelFile(Model)
        FileIO_Mod.LastCalcDir = OutDir
    End Sub

    Private Shared Sub NewMainWindow(ByVal Access As pfaAccessEnum)
        TestModel.ClearModel()
        SetVersionInfo()
        FORMMDI = New MDI_Form
        FORMMDI.pfaAccess = Access
        FORMMDI.Show()
        IO.Directory.CreateDirectory(OutDir)
        FileIO_Mod.LastCalcDir = OutDir
    End Sub

    ''' <summary>
    ''' Air at 530 R: an assigned flow of 1 lbm/s pulsing by ±0.8 lbm/s at 10 Hz (J1) into 100 ft
    ''' of 2 in pipe ending at a 100 psia reservoir (J2), for 1 s, set for a steady pulsation
    ''' analysis of a 600 rpm reciprocating compressor against API 618. Systems above 1 adds that
    ''' many identical, separate copies (J3, P2, J4 and on).
    ''' </summary>
    Private Shared Sub BuildPulsingCompressorModel(ByVal Access As pfaAccessEnum, Optional ByVal Systems As Integer = 1)
        NewMainWindow(Access)
        TestModel.UseAir(1, 20)
        ComponentData.GasTranSettings.UseSettlingCriteria = False
        ProjectName = "PulsationTest"
        For N As Integer = 1 To Systems
            Dim J1 As New JunctionCommon With {.Number = 2 * N - 1, .JctType = JunctionTypes.jnctypFLOWKNOWNSTATIC, .ElevationUnits = "feet"}
            With J1.JFlowKnown
                .Flow = 1 : .FlowUnits = "lbm/sec" : .FlowSolver = 1 : .Temperature = 530 : .TemperatureUnits = "deg. R" : .TemperatureSolver = 530
                .Periodic = True : .AmplitudeSolver = 0.8 : .Frequency = 10
                .TransientData(0).ResetNumYGroups(2)
                .TransientData(0).XUnits = "seconds"
                .TransientData(0).YUnits(1) = "lbm/sec"
                .TransientData(0).YUnits(2) = "deg. R"
                For Each T As Single In {0, 10}
                    .TransientData(0).AddXYData(T, 1, 1, 0)
                    .TransientData(0).AddXYData(T, 530, 2, .TransientData(0).NumDataPoints)
                Next
            End With
            Dim J2 As New JunctionCommon With {.Number = 2 * N, .JctType = JunctionTypes.jnctypPRESSUREKNOWN, .ElevationUnits = "feet"}
            With J2.JPresKnown
                .Pressure = 100 : .PressureUnits = "psia" : .PressureSolver = 100 : .TemperatureSolver = 530
            End With
            JctObj.Add(J1) : JctObj.Add(J2)
            MaxJctIndex = 2 * N
            Dim P As New Pipe_Cls
            PipeObj.Add(P)
            MaxPipeIndex = N
            P.PipeIndex = N : P.Number = N : P.UpstreamJctLabel = J1.Number : P.DownstreamJctLabel = J2.Number
            P.LengthUnits = "feet" : P.AddLengthSegment(100, 0)
            P.ID = 2.067F : P.IDUnits = "inches" : P.Roughness = 0.00015 : P.RoughnessUnits = "feet"
            P.UpdatePipeOnMSTAndIDChange()
            P.InitialFlow = 1 : P.InitialFlowUnits = "lbm/sec"
            J1.SetConnectedPipes(False) : J2.SetConnectedPipes(False)
        Next
        ComponentData.PFAParameters = New ComponentData.PFAParamsStruct With {
            .PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.SteadyStatePulsation, .EvaluatingAPI618 = True,
            .IsReciprocatingCompressorAnalysis = True, .PFAPumpSpeed = 600, .PFAPumpNumHeads = 1,
            .PFACutoffFequencyType = ComponentData.pfacutofftypeEnum.pfacutofftypeUser, .PFACutoffFrequency = 40}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestModel.ClearModel()
        If IO.Directory.Exists(OutDir) Then IO.Directory.Delete(OutDir, True)
    End Sub

    ''' <summary>Analysis > Run Transient, which must complete.</summary>
    Private Shared Sub RunFromMenu()
        Assert.Empty(TestModel.RunListingErrors())
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
    End Sub

    ''' <summary>Sample rate 1000 Hz and 1000 samples for the spectra and the filter.</summary>
    Private Shared Function Samples(ByVal ParamArray Tones()() As Double) As RawDataSet
        ComponentData.TransientControl = New ComponentData.TransientControlStyle With {
            .TimeStep = 0.001, .TimeStepSeconds = 0.001, .TimeStepUnits = "seconds", .TotalTimeSteps = 1000}
        PFA_Mod.CalculateSectionPipesVariables()
        Dim Data As New RawDataSet
        Data.ResetNumYGroups(1)
        Data.ReDimNumRows(1000)
        For i As Integer = 0 To 999
            Dim Y As Double = 0
            For Each Tone As Double() In Tones
                Y += Tone(1) * Math.Sin(2 * Math.PI * Tone(0) * i * 0.001)
            Next
            Data.AddXYData(i * 0.001F, CSng(Y), 1, i + 1)
        Next
        Return Data
    End Function

    <Fact>
    Public Sub TheSpectrumOfASampledSineShowsItsFrequencyAndAmplitude()
        Dim Spectrum As RawDataSet = PFA_Mod.FFTPulse(Samples({50, 3}))
        Dim Peak As Integer = 2
        For Row As Integer = 2 To 500
            If Spectrum.YValue(Row, 1) > Spectrum.YValue(Peak, 1) Then Peak = Row
        Next
        Assert.Equal(50, Spectrum.XValue(Peak), 3)
        Assert.Equal(3, Spectrum.YValue(Peak, 1), 3)
    End Sub

    <Fact>
    Public Sub TheLowPassFilterPassesALowToneAndDampsOneAboveTheCutoff()
        ComponentData.PFAParameters = New ComponentData.PFAParamsStruct With {.PFAFilterOrder = 4, .PFAFilterRipple = 0.5, .PFACutoffFrequency = 20}
        Dim Filtered As RawDataSet = PFA_Mod.LPF(Samples({5, 1}, {100, 1}), "lbm/sec")
        Dim Spectrum As RawDataSet = PFA_Mod.FFTPulse(Filtered)
        ' Bins are 1 Hz wide: row 6 is 5 Hz, row 101 is 100 Hz.
        Assert.InRange(Spectrum.YValue(6, 1), 0.9, 1.1)
        Assert.InRange(Spectrum.YValue(101, 1), 0, 0.01)
    End Sub

    <Fact>
    Public Sub ThePulseResponsePeaksAtTheQuarterWaveFrequencyOfTheClosedOpenPipe()
        OpenPulseModel(pfaAccessEnum.pfaAccessUse)
        RunFromMenu()
        ' The panel lists the stations; picking the pipe's inlet shows its frequency response.
        Assert.True(FORMMDI.PulsationMgrControl1.Visible)
        FORMMDI.PulsationMgrControl1.LST_Stations.SelectedItem = "P1,0"
        Dim Response As DataView = CType(FORMMDI.PulsationMgrControl1.GRD_Response.DataSource, DataView)
        Dim PeakHz As Double = 0, Peak As Double = 0
        For Each Row As DataRowView In Response
            If CDbl(Row("Argument")) > 0.1 AndAlso CDbl(Row("Argument")) < 20 AndAlso CDbl(Row("Value")) > Peak Then
                Peak = CDbl(Row("Value")) : PeakHz = CDbl(Row("Argument"))
            End If
        Next
        ' The assigned flow is a closed end, the reservoir an open one: f = a / 4L, a = sqrt(gamma R T).
        Dim A As Double = Math.Sqrt(1.4 * 32.174 * 1545.35 / 28.964 * 530)
        Assert.InRange(PeakHz, A / 400 - 0.5, A / 400 + 0.5)
        FORMMDI.PulsationMgrControl1.LST_Stations.SelectedItem = PulsationManagerControl.ForcingFunctionItem
        Dim FF As DataTable = CType(FORMMDI.PulsationMgrControl1.GRD_Response.DataSource, DataTable)
        ' The pulse is two samples 1 lbm/s above the steady flow: at low frequency its spectrum reads 2 x 2 x 1 / N.
        Assert.Equal(4.0 / FF.Rows.Count, CDbl(FF.Rows(1)("Value")), 5)
    End Sub

    <Fact>
    Public Sub APulseJunctionWithoutItsPulseStopsTheRunWithTheErrorsListed()
        OpenPulseModel(pfaAccessEnum.pfaAccessUse)
        JctObj(1).JFlowKnown.ClearAllTransientData(0)
        Dim Listed As List(Of String) = TestModel.RunListingErrors()
        Assert.Equal("Pulsation Data Errors", CodeBase.My.MyProject.Forms.FORMSolutionProgress.Text)
        Assert.Equal(SolutionStageEnum.NotStarted, SolutionStage)
        Assert.Contains(Listed, Function(Line) Line.Contains("where the pulse was applied is no longer valid"))
    End Sub

    <Fact>
    Public Sub AnAPI618CheckPostsTheStationsThatExceedTheLimit()
        BuildPulsingCompressorModel(pfaAccessEnum.pfaAccessUse)
        RunFromMenu()
        Dim Posted As List(Of MessageMgr.messageTypeEnum) = MessageManager.Messages.Select(Function(M) M.MessageType).ToList()
        Assert.Contains(MessageMgr.messageTypeEnum.PFANumMaxPeakExceeded, Posted)
        Assert.Contains(MessageMgr.messageTypeEnum.PSItemsPSI, Posted)
        ' Two identical systems exceed the limit by the same percent at their stations: the run ends and lists both.
        BuildPulsingCompressorModel(pfaAccessEnum.pfaAccessUse, 2)
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim Stations As List(Of String) = MessageManager.Messages.Where(Function(M) M.MessageType = MessageMgr.messageTypeEnum.PSItemsPSI).Select(Function(M) M.Text).ToList()
        Assert.Contains(Stations, Function(S) S.StartsWith("Pipe 1 station 2:"))
        Assert.Contains(Stations, Function(S) S.StartsWith("Pipe 2 station 2:"))
    End Sub

    <Fact>
    Public Sub WithoutAccessTheRunTakesNoneOfThePulsationPaths()
        OpenPulseModel(pfaAccessEnum.pfaAccessNone)
        RunFromMenu()
        ' The pulse stays as the model file holds it (steps of 0.002 s), not put in again at the run's time step.
        Assert.Equal(0.002F, JctObj(1).JFlowKnown.TransientData(0).XValue(2))
        Assert.False(FORMMDI.PulsationMgrControl1.Visible)
        BuildPulsingCompressorModel(pfaAccessEnum.pfaAccessNone)
        RunFromMenu()
        Assert.Empty(SolverGasTransLoop.StaticPressureOfAllSectionsAcrossAllTime)
        Assert.DoesNotContain(MessageManager.Messages, Function(M) M.MessageType.ToString.StartsWith("P"))
        Assert.False(FORMMDI.PulsationMgrControl1.Visible)
    End Sub

End Class
