Imports System.IO

''' <summary>
''' The examples and the junction, event, checkpoint, force and design-alert behaviour of the run,
''' each through Analysis > Run Transient (or Continue From Checkpoint) on a model file.
''' </summary>
Public Class ExampleRunTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ExampleRunTests_" & Guid.NewGuid().ToString("N"))

    ' The open model before the test, put back afterwards.
    Private ReadOnly SavedModel As New TestModel

    Public Sub New()
        Directory.CreateDirectory(Folder)
        SetVersionInfo()
        FORMMDI = New MDI_Form
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestModel.CloseRunAndMainWindow()
        FORMMDI = Nothing
        MessageManager.ClearMessages()
        SolutionStage = SolutionStageEnum.NotStarted
        SolveMod.SolverError = SolverErrorEnum.NO_ERRORS
        SavedModel.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Opens a copy of an example (or of a test model under tests/models) in the test's folder, as File > Open does.</summary>
    Private Function OpenCopy(ByVal Name As String, Optional ByVal Edit As Func(Of String, String) = Nothing) As String
        Dim Source As String = Path.Combine(Path.GetDirectoryName(TestModel.FindExample("a-reservoir-valve.xstm")), Name)
        If Not File.Exists(Source) Then Source = TestModel.FindExample(Name, Path.Combine("tests", "models"))
        Dim Text As String = File.ReadAllText(Source)
        If Edit IsNot Nothing Then Text = Edit(Text)
        Dim Copy As String = Path.Combine(Folder, Name)
        File.WriteAllText(Copy, Text)
        ModelFile_Mod.OpenModelFile(Copy)
        Return Copy
    End Function

    ''' <summary>The junction messages of the run, in time order.</summary>
    Private Shared Function JunctionMessages(ByVal Number As Integer) As List(Of KeyValuePair(Of Single, String))
        Return JctObj.Skip(1).First(Function(J) J.Number = Number).TransientMessages
    End Function

    ''' <summary>A pipe station's values at every stored step (index 1 is time 0) from the run's output file.</summary>
    Private Shared Function History(ByVal Param As transFilePipeEnum, ByVal PipeTag As Integer, ByVal Station As Long, Optional ByRef Times As Single() = Nothing) As Single()
        If Not TransOutFile.FileIsOpen Then TransOutFile.OpenFile(False, -1, True, False)
        Dim NumPoints As Long, Values As Single() = Nothing
        TransOutFile.GetRangePipeXStreamValues(Param, PipeTag, Station, NumPoints, Values, 0, -1, 0, Integer.MaxValue, "None", True, True, Times)
        Return Values
    End Function

    <Fact>
    Public Sub TheCompressorGivesItsCurvesRiseAndItsTripClosesTheCheckValveWhileTheControlValveHoldsItsSetPoint()
        OpenCopy("c-compressor-check-control.xstm")
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)

        ' At the start the compressor gives the rise of its curve, 60 - 0.15 Q^2 psid (Q in lbm/s).
        Dim Q As Single = History(transFilePipeEnum.transFilePipeMassFlow, 1, PipeObj(1).NSections)(1)
        Dim Rise As Double = History(transFilePipeEnum.transFilePipePressureStag, 2, 0)(1) - History(transFilePipeEnum.transFilePipePressureStag, 1, PipeObj(1).NSections)(1)
        Assert.Equal(60 - 0.15 * Q ^ 2, Rise, 1)

        ' The compressor runs down from 0.5 s; the check valve closes once the flow into it turns back.
        Dim Times As Single() = Nothing
        Dim Flow As Single() = History(transFilePipeEnum.transFilePipeMassFlow, 2, PipeObj(2).NSections, Times)
        Dim Closing = Assert.Single(JunctionMessages(3), Function(M) M.Value.EndsWith("closed at Time: " & M.Key & " seconds"))
        Assert.InRange(Closing.Key, 0.5, 1.5)
        Dim i As Integer = Array.FindIndex(Times, Function(T) T >= Closing.Key)
        Assert.True(Flow(i - 1) < 0.5 * Flow(1), "flow falling before the valve closed")
        Assert.Equal(0, Flow(Times.Length - 1), 3)

        ' The flow control valve keeps 12 ft/s in the 6 in pipe (2.406 ft3/s) while the compressor
        ' still delivers enough pressure.
        Dim VolumeSetPoint As Double = 12 * PipeObj(3).Area(diaChangeEnum.diaSolverReduced)
        Dim V As Single() = History(transFilePipeEnum.transFilePipeVelocity, 3, PipeObj(3).NSections)
        For k As Integer = 1 To Array.FindIndex(Times, Function(T) T >= 2)
            Assert.InRange(V(k) * PipeObj(3).Area(diaChangeEnum.diaSolverReduced), 0.97 * VolumeSetPoint, 1.03 * VolumeSetPoint)
        Next
    End Sub

    <Fact>
    Public Sub FittingsNetworkRunsToTheEndAndFlowsBalanceAtTheBranches()
        ' The first half second of the example's two.
        OpenCopy("d-fittings-network.xstm", Function(Text) Text.Replace("StopTimeSeconds=2" & vbLf & "StopTime=2", "StopTimeSeconds=0.5" & vbLf & "StopTime=0.5"))
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        ' At the tee (J4) pipe 3 feeds pipes 4 and 5; at the manifold (J7) pipes 7 and 10 feed 8 and 9.
        Dim Last As Func(Of Integer, Double) = Function(P) PipeObj(P).FlowUpSecNew(PipeObj(P).NSections)
        Dim First As Func(Of Integer, Double) = Function(P) PipeObj(P).FlowUpSecNew(0)
        Assert.InRange(First(4) + First(5), 0.995 * Last(3), 1.005 * Last(3))
        Assert.InRange(First(8) + First(9), 0.995 * (Last(7) + Last(10)), 1.005 * (Last(7) + Last(10)))
    End Sub

    ''' <summary>Sets "Key=Value" lines of a model file's text.</summary>
    Private Shared Function WithSettings(ByVal Text As String, ByVal ParamArray Settings() As String) As String
        For Each Setting As String In Settings
            Dim Key As String = Setting.Substring(0, Setting.IndexOf("="c) + 1)
            Text = Text.Replace(Text.Split({vbLf}, StringSplitOptions.None).First(Function(L) L.StartsWith(Key)), Setting)
        Next
        Return Text
    End Function

    Private Shared Function EndState() As Double()
        Return PipeObj.Skip(1).SelectMany(Function(P) Enumerable.Range(0, P.NSections + 1).SelectMany(Function(s) {P.PStaticSecNew(s), P.VelSecNew(s), P.TStaticSecNew(s)})).ToArray()
    End Function

    <Fact>
    Public Sub ARunContinuedFromItsCheckpointEndsAsTheRunDoneInOneGo()
        ' Example (a) at 20 sections: checkpoints at step 30, every 20 steps, at 1 s, for the last
        ' 2 steps and at the end.
        Dim Model As String = OpenCopy("a-reservoir-valve.xstm", Function(Text) WithSettings(Text, "Minimum Sections In Shortest Pipe=20",
            "CheckpointCreateAtStepOpt=1", "CheckpointSpecifiedStep=30", "CheckpointCreateAtPeriodicStepOpt=1", "CheckpointSpecifiedStepInterval=20",
            "CheckpointCreateAtTimeOpt=1", "CheckpointSpecifiedTime=1", "CheckpointCreateForFinalStepsOpt=1", "CheckpointSpecifiedFinalStepCount=2",
            "CheckpointWriteAtEndOfRun=1"))
        ' A first run gives the time step; the stop time is then put 0.7 of a step past step 150
        ' (about 1.5 s), so the run's 151 steps end past the stop time.
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim StopTime As String = (150.7 * ComponentData.TransientControl.TimeStepSeconds).ToString(Globalization.CultureInfo.InvariantCulture)
        File.WriteAllText(Model, WithSettings(File.ReadAllText(Model), "StopTimeSeconds=" & StopTime, "StopTime=" & StopTime))
        For Each OldFile As String In Directory.GetFiles(Folder, "*.chk")
            File.Delete(OldFile)
        Next
        ModelFile_Mod.OpenModelFile(Model)
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim OneGo As Double() = EndState()
        Dim LastStep As Integer = CInt(ComponentData.TransientControl.TotalTimeSteps)
        Assert.Equal(151, LastStep)
        Dim TimeStep As Double = ComponentData.TransientControl.TimeStepSeconds
        Dim Written As String() = Directory.GetFiles(Folder, "*.chk").Select(Function(F) Path.GetFileName(F)).ToArray()
        Dim AtTime As Checkpoint = Checkpoint.ReadCheckpointFile(Directory.GetFiles(Folder, "*_Step" & CInt(Math.Floor(1 / TimeStep)) - 1 & ".chk").Concat(
                                        Directory.GetFiles(Folder, "*_Step" & CInt(Math.Floor(1 / TimeStep)) & ".chk")).First())
        Assert.InRange(AtTime.Analysis.CurrentTime, 1 - 1.5 * TimeStep, 1.0001)
        For Each StepNumber As Integer In {20, 30, 40, 60, LastStep - 1, LastStep}
            Assert.Contains("a-reservoir-valve_1_Step" & StepNumber & ".chk", Written)
        Next

        ' Reopened, as a user would, and continued from step 30 with Analysis > Continue From Checkpoint.
        ModelFile_Mod.OpenModelFile(Model)
        TestModel.RunMenu(Sub() RunTransient_Mod.ContinueFromCheckpointFromMenu(Path.Combine(Folder, "a-reservoir-valve_1_Step30.chk")))
        Assert.False(CheckpointIsActive)
        Assert.Equal(OneGo, EndState())
        TransOutFile.OpenFile(False, -1, True, False)
        TransOutFile.ReadRunCompleteStatus()
        Assert.Equal(0, TransOutFile.RunCompleteStatus)
        Assert.Equal(LastStep, TransOutFile.GetActualNumTimeSteps())
        Assert.Equal(LastStep + 2, History(transFilePipeEnum.transFilePipePressureStatic, 1, 0).Length)
    End Sub

    <Fact>
    Public Sub TheBlowdownTanksPressureFallsAndItsMassBalancesWhatLeft()
        ' Example (b), the first second.
        OpenCopy("b-tank-blowdown.xstm", Function(Text) WithSettings(Text, "StopTimeSeconds=1", "StopTime=1"))
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        TransOutFile.OpenFile(False, -1, True, False)
        Dim NumPoints As Long, Mass As Single() = Nothing, Pressure As Single() = Nothing, Times As Single() = Nothing
        TransOutFile.GetRangeJunctionXStreamValues(transJctOutEnum.transJctOutFiniteTankMass, 1, NumPoints, Mass, 0, -1, 0, Integer.MaxValue, "None", True, True, Times)
        TransOutFile.GetRangeJunctionXStreamValues(transJctOutEnum.transJctOutFiniteTankPressureStag, 1, NumPoints, Pressure, 0, -1, 0, Integer.MaxValue, "None", True)
        Dim Last As Integer = CInt(NumPoints)
        Assert.True(Pressure(Last) < Pressure(1) - 5, "tank pressure " & Pressure(1) & " to " & Pressure(Last))
        ' What left through both pipes' tank ends, summed over the steps, is the mass the tank lost.
        Dim Orifice As Single() = History(transFilePipeEnum.transFilePipeMassFlow, 1, 0)
        Dim Relief As Single() = History(transFilePipeEnum.transFilePipeMassFlow, 2, 0)
        Dim Left As Double = 0
        For i As Integer = 2 To Last
            Left += (Orifice(i - 1) + Orifice(i) + Relief(i - 1) + Relief(i)) / 2 * (Times(i) - Times(i - 1))
        Next
        Assert.InRange(Mass(1) - Mass(Last), 0.98 * Left, 1.02 * Left)
    End Sub

    <Fact>
    Public Sub ACrossedDesignAlertLimitIsPostedWithItsTimeAndReadBackFromTheOutputFile()
        ' Example (a) with the pipes' high pressure alert at 103 psia: the closing valve passes it.
        OpenCopy("a-reservoir-valve.xstm", Function(Text) Text.Replace("1,Pipe pressure limits,100,0,2,10,1,150,psia", "1,Pipe pressure limits,100,0,2,10,1,103,psia"))
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim Hit As MessageMgr = Assert.Single(MessageManager.Messages, Function(M) M.MessageType = MessageMgr.messageTypeEnum.DesignAlertExceeded)

        ' The time posted is the first stored step at which a station of pipe 1 is above 103 psia.
        Dim Times As Single() = Nothing
        Dim Stations As New List(Of Single())
        For s As Integer = 0 To PipeObj(1).NSections
            Stations.Add(History(transFilePipeEnum.transFilePipePressureStatic, 1, s, Times))
        Next
        Dim First As Integer = Enumerable.Range(1, Times.Length - 1).First(Function(i) Stations.Any(Function(P) P(i) > 103))
        Assert.Equal("Design alert: P1 exceeded " & ComponentData.DesignAlertMgr.DesignAlertSet(1).DesignAlertParam(1).GetDisplayString() & " at " & CommonStrings.ToSTR(Times(First)) & " seconds", Hit.Text.Substring(0, Hit.Text.LastIndexOf(" (")))

        ' The status records of the output file give the same hit again.
        ComponentData.DesignAlertMgr.ReMapAllObjectsAndSets()
        MessageManager.ClearMessages()
        TransOutFile.ReadWHDesignAlertStatus()
        ComponentData.DesignAlertMgr.AddDAHitsToMessageManager()
        Assert.Equal(Hit.Text, Assert.Single(MessageManager.Messages).Text)
    End Sub

    ''' <summary>Junction J1 (index 1) of type JctType with pipes of two sections, each {upstream junction, downstream junction, stagnation psia}, static 5 psi less.</summary>
    Private Shared Function AlertJunction(ByVal JctType As Integer, ByVal ParamArray Pipes As Integer()()) As JunctionCommon
        PipeObj = New List(Of Pipe_Cls) From {Nothing} : ComponentData.PipeTagRegister = New ComponentData.TagRegister
        JctObj = New List(Of JunctionCommon) From {Nothing, New JunctionCommon With {.Number = 1, .JctType = JctType}}
        MaxJctIndex = 1
        For Each Pipe As Integer() In Pipes
            Dim P As New Pipe_Cls With {.Number = PipeObj.Count, .UpstreamJctLabel = Pipe(0), .DownstreamJctLabel = Pipe(1), .NSections = 2}
            PipeObj.Add(P) : MaxPipeIndex = P.Number
            P.DimensionTransientPropertyArrays()
            For s As Integer = 0 To 2
                P.PStagSecNew(s) = Pipe(2) : P.PStaticSecNew(s) = Pipe(2) - 5
            Next
        Next
        JctObj(1).SetConnectedPipes(False, True)
        Return JctObj(1)
    End Function

    ''' <summary>One alert of a summary group on J1, checked once at step 1; True when it is posted.</summary>
    Private Shared Function SummaryAlertHit(ByVal GroupType As ComponentData.objtypesEnum, ByVal Parameter As ComponentData.dalertTypeEnum, ByVal MinMax As Integer, ByVal Limit As Single, ByVal Units As String) As Boolean
        Dim Group As New DesignAlertGroup With {.DASetObjType = GroupType}
        Group.AddDAParameter(Parameter, MinMax, Limit, Units)
        Group.AddObjectIndex(1)
        Group.ResetAllDAHitStatus()
        Group.CheckDAHitStatus(1)
        Return Group.DesignAlertParam(1).HasObjectDAHitAlready(1)
    End Function

    <Fact>
    Public Sub JunctionAlertsTakeThePressureOfEachSide()
        ' A submerged pump (surface at 20 psia) feeding P1 at 100 psia rises 80 psid.
        With AlertJunction(JunctionTypes.jnctypPUMP, {1, 0, 100}).JPump
            .SubmergedPump = True : .SubmergedPumpPressure = 20 : .SubmergedPumpPressureUnits = "psia"
        End With
        PipeObj(1).FlowUpSecNew(0) = -5
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypePumpSummary, ComponentData.dalertTypeEnum.dalertFlowAbs, 1, 3, "lbm/sec"))
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypePumpSummary, ComponentData.dalertTypeEnum.dalertPump_dPEnd, 0, 90, "psid"))
        Assert.False(SummaryAlertHit(ComponentData.objtypesEnum.objtypePumpSummary, ComponentData.dalertTypeEnum.dalertPump_dPAmb, 0, 70, "psid"))
        ' A valve from P1 at 100 psia to P2 at 60 psia (55 static) drops 40 psid.
        AlertJunction(JunctionTypes.jnctypVALVE, {0, 1, 100}, {1, 0, 60})
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypeValveSummary, ComponentData.dalertTypeEnum.dalertValve_dPAmb, 1, 30, "psid"))
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypeValveSummary, ComponentData.dalertTypeEnum.dalertValvePStagDn, 1, 58, "psia"))
        ' At a system exit (back pressure 20 psia) it drops 80 psid from P1.
        AlertJunction(JunctionTypes.jnctypVALVE, {0, 1, 100}).JValve.BackPressureSolver = 20
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypeValveSummary, ComponentData.dalertTypeEnum.dalertValve_dPAmb, 1, 70, "psid"))
        ' Its downstream hydraulic grade line is taken with P1's density.
        PipeObj(1).rho = 0.5
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypeJct, ComponentData.dalertTypeEnum.dalertPstatInHt, 1, 0, "feet"))
        ' Flowing back at 5 lbm/sec, P1 and the valve pass the magnitude limit of 3.
        For s As Integer = 0 To 2 : PipeObj(1).FlowUpSecNew(s) = -5 : Next
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypePipe, ComponentData.dalertTypeEnum.dalertFlowUpAbs, 1, 3, "lbm/sec"))
        Assert.True(SummaryAlertHit(ComponentData.objtypesEnum.objtypeValveSummary, ComponentData.dalertTypeEnum.dalertValveFlowAbs, 1, 3, "lbm/sec"))
    End Sub

    <Fact>
    Public Sub AForceSetsMaximumAndMinimumAreWrittenAndReadBack()
        OpenCopy("a-reservoir-valve.xstm")
        TestModel.RunMenu(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Dim FS As ForceSet = ForceSetManager(1)
        Dim Run As Single()() = {FS.MaxForceIncludes.ToArray(), FS.MaxForceTimeIncludes.ToArray(), FS.MinForceIncludes.ToArray(), FS.MinForceTimeIncludes.ToArray()}
        Array.Clear(FS.MaxForceIncludes, 0, 4) : Array.Clear(FS.MinForceIncludes, 0, 4)

        TransOutFile.OpenFile(False, -1, True, False)
        Assert.Equal(Run, {FS.MaxForceIncludes, FS.MaxForceTimeIncludes, FS.MinForceIncludes, FS.MinForceTimeIncludes})
        ' They are the extremes of the force history the file holds (no friction or momentum part).
        Dim NumPoints As Long, Force As Single() = Nothing, Times As Single() = Nothing
        TransOutFile.GetRangeForceValues(NumPoints, False, False, 1, Force, 0, ComponentData.TransientControl.StopTimeSeconds, True, Times)
        Dim Values As Single() = Force.Skip(1).Take(CInt(NumPoints)).ToArray()
        Assert.NotEqual(Values.Max(), Values.Min())
        Assert.Equal(Values.Max(), FS.MaxForceIncludes(0))
        Assert.Equal(Values.Min(), FS.MinForceIncludes(0))
        Assert.Equal(Times(Array.IndexOf(Values, Values.Max()) + 1), FS.MaxForceTimeIncludes(0), 4)
    End Sub

End Class
