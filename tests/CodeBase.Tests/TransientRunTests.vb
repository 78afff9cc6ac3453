Imports System.Windows.Forms

''' <summary>
''' The gas transient run (Analysis > Run Transient), its junction boundaries and the gas property
''' model, on models built in code. Each test leaves the global model empty again.
''' </summary>
Public Class TransientRunTests
    Implements IDisposable

    ''' <summary>
    ''' One folder per class load, named with a fresh GUID, so test runs going on at the same time
    ''' never share files. NewModel empties it before every model, so the *.out and *.chk files the
    ''' tests count belong to the current test only.
    ''' </summary>
    Private Shared ReadOnly OutDir As String = IO.Path.Combine(IO.Path.GetTempPath, "TransientRunTests_" & Guid.NewGuid().ToString("N"))

#Region "Models"

    ''' <summary>
    ''' Every builder starts here, and ClearModel must come first. It disposes the old main window
    ''' and replaces SystemData, GasTranSettings and TransientControl with fresh objects. A new
    ''' MDI_Form made before it would be disposed, and UseAir's air and stop time set before it
    ''' would be wiped.
    ''' </summary>
    Private Shared Sub NewModel(ByVal StopTime As Single, ByVal Sections As Integer)
        TestModel.ClearModel()
        SetVersionInfo()
        FORMMDI = New MDI_Form
        TestModel.UseAir(StopTime, Sections)
        ProjectName = "TransientRunTest"
        IO.Directory.CreateDirectory(OutDir)
        ' The model and output files of the previous test in this class are removed, so a later
        ' check such as "no .out file after Cancel" cannot pass or fail on a stale file.
        For Each OldFile As String In IO.Directory.GetFiles(OutDir)
            IO.File.Delete(OldFile)
        Next
        FileIO_Mod.LastCalcDir = OutDir
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so this puts the
    ''' globals back to an empty model after every test. OutDir stays, and the next NewModel empties
    ''' it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        TestModel.ClearModel()
    End Sub

    ''' <summary>
    ''' After ClearModel, JctObj holds Nothing at index 0, so the first junction added sits at index
    ''' 1 and MaxJctIndex equals the count of junctions. The index follows the order of adding, not
    ''' Number: in the Branch and Tee models junction 4 is added before junction 3 and so sits at
    ''' index 3.
    ''' </summary>
    Private Shared Function AddJct(ByVal Number As Integer, ByVal JctType As Integer) As JunctionCommon
        Dim J As New JunctionCommon With {.Number = Number, .JctType = JctType, .ElevationUnits = "feet"}
        JctObj.Add(J)
        MaxJctIndex = JctObj.Count - 1
        Return J
    End Function

    ''' <summary>A reservoir (stagnation pressure and temperature) at Psia and 530 R.</summary>
    Private Shared Function AddPressureKnown(ByVal Number As Integer, ByVal Psia As Single) As JunctionCommon
        ' Both the entered pressure with its units and the solver value are set; the temperature
        ' is given only as its solver value.
        Dim J As JunctionCommon = AddJct(Number, JunctionTypes.jnctypPRESSUREKNOWN)
        J.JPresKnown.Pressure = Psia
        J.JPresKnown.PressureUnits = "psia"
        J.JPresKnown.PressureSolver = Psia
        J.JPresKnown.TemperatureSolver = 530
        Return J
    End Function

    ''' <summary>A steel pipe (roughness 0.00015 ft) with its initial flow in lbm/s; added after its junctions.</summary>
    Private Shared Sub AddPipe(ByVal Number As Integer, ByVal UpJ As Integer, ByVal DownJ As Integer, ByVal LengthFeet As Single,
                               ByVal MassFlow As Double, Optional ByVal IDInches As Single = 6.065F)
        ' The pipe goes into PipeObj before its fields are set, and PipeIndex is its position
        ' there. As with junctions, position follows the order of adding, so in the Branch and Tee
        ' models pipe 3, added first, is PipeObj(1).
        Dim P As New Pipe_Cls
        PipeObj.Add(P)
        MaxPipeIndex = PipeObj.Count - 1
        P.PipeIndex = MaxPipeIndex
        P.Number = Number
        P.UpstreamJctLabel = UpJ
        P.DownstreamJctLabel = DownJ
        P.LengthUnits = "feet"
        P.AddLengthSegment(LengthFeet, 0)
        P.ID = IDInches
        P.IDUnits = "inches"
        P.Roughness = 0.00015
        P.RoughnessUnits = "feet"
        ' Called once the bore and roughness are in place, and called again wherever a test
        ' changes ID afterwards, as the choked control valve test does.
        P.UpdatePipeOnMSTAndIDChange()
        P.InitialFlow = MassFlow
        P.InitialFlowUnits = "lbm/sec"
    End Sub

    ''' <summary>
    ''' Called last in each builder, once every pipe exists; the loop starts at 1 because index 0 of
    ''' JctObj is Nothing.
    ''' </summary>
    Private Shared Sub Connect()
        For j As Integer = 1 To MaxJctIndex
            JctObj(j).SetConnectedPipes(False)
        Next
    End Sub

    ''' <summary>
    ''' Model (a): a reservoir (J1, 100 psia, 530 R), 1000 ft of 6 in pipe, a valve (J2, Cv 174,
    ''' XT 0.7) that closes from t = 0.05 s to 0.06 s, 1000 ft more, and an outlet at 95 psia (J3).
    ''' </summary>
    Private Shared Sub BuildModelA(ByVal StopTime As Single, ByVal Sections As Integer)
        NewModel(StopTime, Sections)
        AddPressureKnown(1, 100)
        With AddJct(2, JunctionTypes.jnctypVALVE).JValve
            .LossType = LossTypeEnum.Cv
            .SteadyCv = 174
            .XT(diaChangeEnum.diaInput) = 0.7
            ' With percent values the table below scales the steady Cv and XT set above.
            .PctDependentValues = PercentDependentFlag.ValuesPercent
            ' Percent of the steady Cv (column 1) and of XT (column 2).
            .TransientData(0).ResetNumYGroups(2)
            .TransientData(0).XUnits = "seconds"
            ' For each point the first call adds a row for column 1, and the second writes column
            ' 2 into the row numbered NumDataPoints, the one just added. The table reads (0 s: 100
            ' %, 100 %), (0.05 s: 100 %, 100 %), (0.06 s: 0 %, 100 %). The Cv stays full until
            ' 0.05 s and falls to zero by 0.06 s, while XT stays at full value.
            For Each Point As Single() In {New Single() {0, 100}, New Single() {0.05, 100}, New Single() {0.06, 0}}
                .TransientData(0).AddXYData(Point(0), Point(1), 1, 0)
                .TransientData(0).AddXYData(Point(0), 100, 2, .TransientData(0).NumDataPoints)
            Next
        End With
        AddPressureKnown(3, 95)
        ' Both pipes start from 3 lbm/s. Added in number order, pipes 1 and 2 become PipeObj(1)
        ' and PipeObj(2), which the assertions index directly.
        AddPipe(1, 1, 2, 1000, 3)
        AddPipe(2, 2, 3, 1000, 3)
        Connect()
    End Sub

    ''' <summary>Artificial transient resolution to 0.05 ft/s or 0.1 % between blocks.</summary>
    Private Shared Sub SettleTightly()
        ' Tightens the change allowed between settling blocks and allows up to 40 iterations.
        ' ArtificialTransientResolutionEndsInASteadyState relies on it to reach one flow within
        ' 0.5 % along both pipes.
        With ComponentData.GasTranSettings
            .SettleToleranceAbsolute = 0.05
            .SettleToleranceRelative = 0.001
            .MaximumSettlingIterations = 40
        End With
    End Sub

    ''' <summary>
    ''' A small model around one junction of each kind the solver has: inline between a 100 psia
    ''' reservoir and an outlet (two 200 ft pipes), or at the end of one pipe from the reservoir.
    ''' </summary>
    Private Shared Sub BuildJunctionModel(ByVal Kind As String)
        ' 0.1 s with at least 10 sections keeps each junction case of the theory short.
        NewModel(0.1, 10)
        With ComponentData.GasTranSettings
            ' Only 20 settling steps and at most 3 iterations, and no halt when the settled state
            ' moves far from the steady one. Every junction kind therefore reaches its transient
            ' even where the starting guess is rough.
            .NumberOfSettlingSteps = 20
            .MaximumSettlingIterations = 3
            .HaltOnExcessiveSteadyToSettledChanges = False
        End With
        ' Defaults are an outlet at 95 psia, a second pipe of the same 6.065 in bore, and no exit.
        ' Cases that end the model at J2 set IsExit, so no J3 and pipe 2 are added. AreaChange
        ' narrows pipe 2 to 4.026 in, and the compressors raise the outlet to 105 psia.
        Dim Outlet As Single = 95, IsExit As Boolean, Pipe2ID As Single = 6.065F
        ' FlowKnown replaces the inlet reservoir with an assigned flow of 2 lbm/s at 530 R, while
        ' pipe 1 still starts at 3 lbm/s. Its J2, the outlet reservoir, is added by the FlowKnown
        ' case below.
        If Kind = "FlowKnown" Then
            With AddJct(1, JunctionTypes.jnctypFLOWKNOWNSTATIC).JFlowKnown
                .FlowSolver = 2
                .TemperatureSolver = 530
            End With
        Else
            AddPressureKnown(1, 100)
        End If
        Select Case Kind
            Case "AreaChange"
                AddJct(2, JunctionTypes.jnctypAREACHANGE)
                Pipe2ID = 4.026F
            Case "Bend"
                AddJct(2, JunctionTypes.jnctypBEND).JElbow.LossValue(diaChangeEnum.diaInput) = 0.3
            Case "Branch", "Tee"
                AddJct(2, If(Kind = "Branch", JunctionTypes.jnctypBRANCH, JunctionTypes.jnctypWYE))
                AddPressureKnown(4, 90)
                ' This third pipe runs from J2 to the 90 psia reservoir J4 and is added before
                ' pipes 1 and 2. The model then has three pipes, so the mass balance check of the
                ' theory, which needs MaxPipeIndex = 2, does not run for these kinds.
                AddPipe(3, 2, 4, 200, 1)
            Case "CheckValveK", "CheckValveCv"
                With AddJct(2, JunctionTypes.jnctypCHECKVALVE).JCheckValve
                    ' LossType is 1 for CheckValveK and 0 for CheckValveCv. Both the K value and
                    ' the Cv are filled, so either choice has its data.
                    .LossType = If(Kind = "CheckValveK", 1, 0)
                    .LossValue(diaChangeEnum.diaInput) = 2
                    .SteadyCV = 500
                    .XtSolver = 0.7
                    .CloseVelocity = 0.1
                    .CloseVelocityUnits = "feet/sec"
                End With
            Case "CompressorCurve", "CompressorMassFlow", "CompressorVolumeFlow", "CompressorCylinder", "CompressorCylinders"
                ' The outlet is above the 100 psia reservoir, so flow from J1 to J3 needs the
                ' compressor's rise. By the curve below, at the starting 3 lbm/s the rise is 20 -
                ' 2 x 3 = 14 psid.
                Outlet = 105
                With AddJct(2, JunctionTypes.jnctypPUMP).JPump
                    ' The type is Speed for the curve kind, MassFlow and VolumetricFlow for
                    ' theirs, and PressureRatio for both cylinder kinds, which differ only in
                    ' PD_NumHeads.
                    .PumpType = If(Kind = "CompressorCurve", PumpForm.Speed, If(Kind = "CompressorMassFlow", PumpForm.MassFlow,
                                If(Kind = "CompressorVolumeFlow", PumpForm.VolumetricFlow, PumpForm.PressureRatio)))
                    .SteadySpeed = 1
                    .SteadyFlowCombinedPump = 3
                    .FlowUnits = "lbm/sec"
                    .PressureUnits = "psid"
                    ' Pressure rise 20 - 2 Q psid, Q in lbm/s.
                    .PumpConfig(1).NumCurveFitConsts = 2
                    .PumpConfig(1).CurveFitConstant(0) = 20
                    .PumpConfig(1).CurveFitConstant(1) = -2
                    .DesignFlowHead = 1.05
                    .PD_NumHeads = If(Kind = "CompressorCylinders", 2, 1)
                    ' Two crank offsets, 0 and 180 degrees, are given whatever the number of
                    ' heads; only CompressorCylinders sets two heads.
                    .PD_CrankAngleOffsets = {0, 180}
                    .PD_StrokeFeet = 0.5
                    .PD_RodLengthFeet = 1.5
                    .PD_BoreAreaFeet2 = 0.2
                    .PD_ClearanceVolumeFt3 = 0.01
                    .PD_SpeedRPM = 300
                    .SuctionValve_OpeningAngle = 10
                    .SuctionValve_ClosingAngle = 180
                    .DischargeValve_OpeningAngle = 270
                    .DischargeValve_ClosingAngle = 359
                End With
            Case "ControlValve", "ControlValveSustaining", "ControlValveFlow", "ControlValveDifferential"
                With AddJct(2, JunctionTypes.jnctypCONTROLVALVE).JControlValve
                    ' Downstream 97 psia, upstream 99 psia, 2 lbm/s, or 2 psid across it.
                    .ValveType = {"ControlValve", "ControlValveSustaining", "ControlValveFlow", "ControlValveDifferential"}.ToList().IndexOf(Kind)
                    ' The setpoint is 97 for ControlValve, 99 for ControlValveSustaining, and 2
                    ' for both the flow and the differential kinds.
                    .PressureControlSolver = If(Kind = "ControlValve", 97, If(Kind = "ControlValveSustaining", 99, 2))
                    .ControlType = FlowControlTypeEnum.FlowControlTypeMass
                    .FlowControlSolver = 2
                    .LossType = LossTypeEnum.Cv
                    .FullyOpenCV = 600
                    .XtSolver = 0.7
                End With
            Case "DeadEnd"
                AddJct(2, JunctionTypes.jnctypDEADEND)
                ' A dead end closes pipe 1, so no outlet and no second pipe follow.
                IsExit = True
            Case "FiniteTank", "FiniteTankIsothermal", "FiniteTankKnownHeatAndVolume"
                ' The tank starts at a surface pressure of 98 psia, below the 100 psia reservoir,
                ' and ends the model at J2. Only the thermodynamic model differs between the three
                ' tank kinds.
                With AddJct(2, JunctionTypes.jnctypFINITETANK).JTank
                    .TankType = JctTankEnum.ullage
                    .FiniteTankThermodynamics = If(Kind = "FiniteTank", Tank.FiniteTankThermodynamicType.Adiabatic,
                        If(Kind = "FiniteTankIsothermal", Tank.FiniteTankThermodynamicType.Isothermal, Tank.FiniteTankThermodynamicType.KnownHeatAndVolume))
                    .VolumeSteady = 50
                    .SurfacePressure = 98
                    .SurfacePressureUnits = "psia"
                    .SurfacePressureSteady = 98
                    .TemperatureSteady = 530
                    .InitialTankVolumeSolver = 50
                End With
                IsExit = True
            Case "GeneralComponent"
                With AddJct(2, JunctionTypes.jnctypGENERALCOMPONENT).JGenComp
                    .LossType = 1
                    .LossValue(diaChangeEnum.diaInput) = 1
                End With
            Case "HeatExchanger"
                With AddJct(2, JunctionTypes.jnctypHEATEXCHANGER).JHeatExch
                    .LossType = 1
                    .LossValue(diaChangeEnum.diaInput) = 1
                    .HeatRateSolver = 5
                End With
            Case "Orifice"
                With AddJct(2, JunctionTypes.jnctypORIFICE).JOrifice
                    .LossType = 1
                    .LossValue(diaChangeEnum.diaInput) = 2
                End With
            Case "ReliefValve"
                With AddJct(2, JunctionTypes.jnctypRELIEFVALVE).JReliefValve
                    ' The valve cracks at 99 psia, below the 100 psia reservoir, and discharges to
                    ' 14.7 psia at J2, so no outlet reservoir or second pipe is added.
                    ' TheReliefValveOpensWhenItsPipeEndPassesTheCrackPressure raises the crack
                    ' pressure to 102 psia and starts from no flow.
                    .CrackPressureSolver = 99
                    .BackPressureSolver = 14.7
                    .ExitTemperature = 530
                    .ExitTemperatureUnits = "deg. R"
                    .LossType = LossTypeEnum.KFactor
                    .LossValue(diaChangeEnum.diaInput) = 5
                End With
                IsExit = True
            Case "Screen"
                With AddJct(2, JunctionTypes.jnctypSCREEN).JScreen
                    .LossType = LossTypeEnum.KFactor
                    .LossValue(diaChangeEnum.diaInput) = 1
                End With
            Case "Valve", "ValveCv", "ValveKv", "ValveVentedExit", "ValveCvVentedExit"
                With AddJct(2, JunctionTypes.jnctypVALVE).JValve
                    ' The loss type is Cv for ValveCv and ValveCvVentedExit, Kv for ValveKv, and K
                    ' factor otherwise. All three values are set, so each loss type has its data.
                    .LossType = If(Kind.StartsWith("ValveCv"), LossTypeEnum.Cv, If(Kind = "ValveKv", LossTypeEnum.Kv, LossTypeEnum.KFactor))
                    .LossValue(diaChangeEnum.diaInput) = 3
                    .SteadyCv = 500
                    .SteadyKv = 430
                    .XT(diaChangeEnum.diaInput) = 0.7
                    ' The vented kinds end the model at J2 against a 95 psia, 530 R back condition
                    ' instead of an outlet pipe.
                    If Kind.EndsWith("VentedExit") Then
                        .ExitType = ExitTypeEnum.Vented
                        .BackPressureSolver = 95
                        .BackTemperature = 530
                        .BackTemperatureUnits = "deg. R"
                        IsExit = True
                    End If
                End With
            Case "Venturi"
                With AddJct(2, JunctionTypes.jnctypVENTURI).JVenturi
                    .LossType = LossTypeEnum.KFactor
                    .LossValue(diaChangeEnum.diaInput) = 0.5
                End With
            Case "FlowKnown", "PressureKnownStatic", "PressureKnownPeriodic"
                ' PressureKnownPeriodic changes the inlet reservoir J1, which sits at JctObj(1)
                ' because it was added first.
                If Kind = "PressureKnownPeriodic" Then
                    ' The reservoir swings 2 psi at 10 Hz.
                    JctObj(1).JPresKnown.Periodic = True
                    JctObj(1).JPresKnown.AmplitudeSolver = 2
                    JctObj(1).JPresKnown.Frequency = 10
                End If
                ' For these three kinds J2 is the outlet reservoir at the end of pipe 1.
                ' PressureKnownStatic switches its Stagnation option to GSSStag_OptionNotUsed.
                Dim J As JunctionCommon = AddPressureKnown(2, Outlet)
                If Kind = "PressureKnownStatic" Then J.JPresKnown.Stagnation = StagOption.GSSStag_OptionNotUsed
                IsExit = True
        End Select
        ' Pipe 1 always runs 200 ft from J1 to J2, starting from 3 lbm/s. Inline kinds then get J3
        ' at Outlet and, after it, pipe 2 with the Pipe2ID bore.
        AddPipe(1, 1, 2, 200, 3)
        If Not IsExit Then
            AddPressureKnown(3, Outlet)
            AddPipe(2, 2, 3, 200, 3, Pipe2ID)
        End If
        Connect()
    End Sub

#End Region

#Region "Running and reading"

    ''' <summary>Analysis > Run Transient; no message box may appear.</summary>
    Private Shared Sub RunFromMenu()
        ' Fails the test with the text of any message box the run shows. TestModel's timer closes
        ' each box, so a run that asks for a click cannot hang.
        TestModel.RunWithoutMessageBoxes(AddressOf RunTransient_Mod.RunTransientFromMenu)
    End Sub

    ''' <summary>
    ''' The default instance of My.Forms: once it is set to Nothing, as ClearModel and
    ''' RunCancelledAt do, the next read makes a new window.
    ''' </summary>
    Private Shared ReadOnly Property Window As FORMSolutionProgress
        Get
            Return CodeBase.My.MyProject.Forms.FORMSolutionProgress
        End Get
    End Property

    ''' <summary>
    ''' The steady stand-in and the run, as the menu starts them, with the request the progress
    ''' window's Cancel (or Cancel, Keep Output) button makes once the main loop shows time step AtStep.
    ''' </summary>
    Private Shared Sub RunCancelledAt(ByVal AtStep As Integer, ByVal Request As SolverErrorEnum)
        ' A fresh window comes first, so the handlers below sit on the labels of the window this
        ' run writes to, and none are left over from an earlier run.
        CodeBase.My.MyProject.Forms.FORMSolutionProgress = Nothing
        Window.Show()
        ' Each label of the transient frame watches its own text. A text such as "Time step 1,040
        ' ..." has "1,040" as its third word, read as 1040, and once that reaches AtStep the
        ' request is set. The stage check keeps labels written before the transient loop from
        ' cancelling.
        For Each StepLabel As Label In Window.FRM_Transient.Controls.OfType(Of Label)()
            AddHandler StepLabel.TextChanged,
                Sub(sender As Object, e As EventArgs)
                    Dim Text As String = CType(sender, Label).Text
                    If SolutionStage = SolutionStageEnum.TransientRunning AndAlso Text.StartsWith("Time step ") AndAlso
                       CInt(Text.Split(" "c)(2).Replace(",", "")) >= AtStep Then SolveMod.CancelRequest = Request
                End Sub
        Next
        TestModel.RunWithoutMessageBoxes(Sub()
                                             SteadySolverStandIn.SolveSteady()
                                             SolverGasTransLoop.RunSolverTransient()
                                         End Sub)
    End Sub

    ''' <summary>A pipe station's values at every stored time step (index 1 is time 0), from the open output file.</summary>
    Private Shared Function History(ByVal Param As transFilePipeEnum, ByVal PipeTag As Integer, ByVal Station As Long, Optional ByRef Times As Single() = Nothing) As Single()
        ' Times comes back ByRef with the same indexing as the values. The assertion stops the
        ' test here when the file returns no points.
        Dim NumPoints As Long, Values As Single() = Nothing
        TransOutFile.GetRangePipeXStreamValues(Param, PipeTag, Station, NumPoints, Values, 0, -1, 0, Integer.MaxValue, "None", True, True, Times)
        Assert.True(NumPoints > 0)
        Return Values
    End Function

    ''' <summary>Value at time T, linear between the stored steps.</summary>
    Private Shared Function At(ByVal Times As Single(), ByVal Values As Single(), ByVal T As Double) As Double
        ' The scan starts at 2, so i - 1 is at least the first stored step, and it stops at the
        ' first time not below T or at the last index. For example, times 0, 0.01 and 0.02 at
        ' indexes 1 to 3 with T = 0.015 give i = 3 and the value halfway between indexes 2 and 3.
        ' Outside the stored times, the first or last pair is extended.
        Dim i As Integer = 2
        Do While i < Times.Length - 1 AndAlso Times(i) < T
            i += 1
        Loop
        Return Values(i - 1) + (T - Times(i - 1)) * (Values(i) - Values(i - 1)) / (Times(i) - Times(i - 1))
    End Function

#End Region

#Region "Gas properties"

    <Fact>
    Public Sub AirAsAnIdealGasHasItsTextbookDensityAndSonicSpeed()
        BuildModelA(0.04F, 10)
        SteadySolverStandIn.SolveSteady()
        ' For an ideal gas at 100 psia and 530 R, R = 1545.35 / 28.964 = 53.35 ft-lbf/lbm-R and
        ' rho = 100 x 144 / (53.35 x 530) = 0.5092 lbm/ft3. The sonic speed sqrt(1.4 x 32.174 x
        ' 53.35 x 530) is about 1128.6 ft/s. Both values fall inside the ranges.
        Dim Rho As Double = SolverGasTransFluidProperties.XStream_Density_Static(100, 530)
        Assert.InRange(Rho, 0.5088, 0.5098)
        Assert.InRange(SolverGasTransFluidProperties.XStream_SonicVelocity(100, Rho), 1127.5, 1129.7)
    End Sub

    <Fact>
    Public Sub PengRobinsonMethaneIsWithinThreePercentOfThePublishedCompressibility()
        BuildModelA(0.04F, 10)
        ComponentData.SystemData.StateModel = StateModelEnum.StateModelPengRobinson
        With ComponentData.SystemData.ProjectFluid(1)
            .MolecularWeight = 16.043
            .CriticalTemperature = 343.0
            .CriticalPressure = 667.0
            .AcentricFactor = 0.011
            .CpCoefficients = {0.53}
        End With
        SteadySolverStandIn.SolveSteady()
        ' Z = P / (rho Rg T) at 1450.38 psia and 630 R, which are 100 bar and 350 K. The reduced
        ' temperature there is 630 / 343 = 1.84 and the reduced pressure 1450.38 / 667 = 2.17.
        Dim Rg As Double = GasProperties_Mod.UniversalGasConstant / 16.043
        Dim Rho As Double = SolverGasTransFluidProperties.XStream_Density_Static(1450.38, 630)
        Dim Z As Double = 1450.38 / (Rho * Rg * 630 * GasProperties_Mod.PsiaPerBtuFt3)
        ' Published Z = 0.9303 (350 K, 100 bar); Peng-Robinson gives about 0.9115.
        Assert.InRange(Z, 0.9303 * 0.97, 0.9303 * 1.03)
        ' The equation-of-state inversion gives the temperature back from pressure and density.
        Assert.Equal(630, SolverGasTransFluidProperties.XStream_Temp_Static(1450.38, Rho), 2)
    End Sub

#End Region

#Region "The run"

    <Fact>
    Public Sub ClosingTheValveRaisesTheJoukowskyPressureAndTheWaveReachesTheReservoirAfterLOverA()
        ' The run lasts 1.2 s, longer than the wave's trip of about 1000 / 1128 = 0.89 s from the
        ' valve back to the reservoir.
        BuildModelA(1.2F, 50)
        SettleTightly()
        RunFromMenu()
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
        Assert.Equal("Transient Complete", Window.Text)

        ' RunCompleteStatus reads 0 here for a run that reached its stop time, and 1 after a
        ' cancel that keeps the output.
        TransOutFile.OpenFile(False, -1, True, False)
        TransOutFile.ReadRunCompleteStatus()
        Assert.Equal(0, TransOutFile.RunCompleteStatus)
        Assert.Equal(1.2, GasTranRunData.RunTerminatedTime, 2)

        ' At the valve (pipe 1's last station) the pressure rises by rho a dV, in psi.
        Dim Times As Single() = Nothing
        ' With 50 sections, station 50 is pipe 1's last station, on the valve's side.
        Dim P As Single() = History(transFilePipeEnum.transFilePipePressureStatic, 1, 50, Times)
        Dim V As Single() = History(transFilePipeEnum.transFilePipeVelocity, 1, 50)
        Dim Rho As Single() = History(transFilePipeEnum.transFilePipeDensity, 1, 50)
        Dim A As Single() = History(transFilePipeEnum.transFilePipeSonicVelocity, 1, 50)
        ' Rho, a and V are taken at 0.04 s, before the valve moves at 0.05 s, and the rise is
        ' measured up to 0.08 s, after the valve is shut at 0.06 s. Dividing by 32.17404 and 144
        ' gives psi; for example, 0.509 x 1128 x 10 ft/s / 32.174 / 144 = 1.24 psi.
        Dim Joukowsky As Double = At(Times, Rho, 0.04) * At(Times, A, 0.04) * At(Times, V, 0.04) / 32.17404 / 144
        Assert.InRange(At(Times, P, 0.08) - At(Times, P, 0.04), 0.97 * Joukowsky, 1.03 * Joukowsky)

        ' At the reservoir the flow reverses once the wave arrives: the middle of that change
        ' comes L/a after the middle of the closing (0.055 s).
        Dim VRes As Single() = History(transFilePipeEnum.transFilePipeVelocity, 1, 0)
        ' 0.5 s is before the wave can reach the reservoir (about 0.055 + 0.89 s) and 1.2 s is
        ' after it, so Middle lies halfway between the flow before and after arrival.
        Dim Middle As Double = (At(Times, VRes, 0.5) + At(Times, VRes, 1.2)) / 2
        ' Walks forward from the first step after time 0 to the first stored velocity at or below
        ' Middle, then interpolates the crossing time between that step and the one before. The
        ' loop needs the velocity to fall to Middle before the file ends.
        Dim i As Integer = 2
        Do While VRes(i) > Middle
            i += 1
        Loop
        Dim Arrival As Double = Times(i - 1) + (Middle - VRes(i - 1)) / (VRes(i) - VRes(i - 1)) * (Times(i) - Times(i - 1))
        Dim LOverA As Double = 1000 / At(Times, A, 0.04)
        ' The arrival minus the middle of the closing must equal L / a within 4 %.
        Assert.InRange(Arrival - 0.055, 0.96 * LOverA, 1.04 * LOverA)
    End Sub

    <Fact>
    Public Sub ArtificialTransientResolutionEndsInASteadyState()
        ' The run stops at 0.04 s, before the valve starts to close, so what it leaves in the
        ' pipes is the settled state.
        BuildModelA(0.04F, 50)
        SettleTightly()
        RunFromMenu()
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
        Assert.False(ComponentData.GasTranSettings.Warn_MOCSteady_SteadyNotFound)
        ' The valve is still open: one mass flow all along both pipes.
        Dim Flow As Double = PipeObj(1).FlowUpSecNew(0)
        ' Skip(1) drops only the Nothing at index 0, so pipe 1 is also checked against its own
        ' inlet; every station of both pipes must be within 0.5 % of that flow.
        For Each Pipe As Pipe_Cls In PipeObj.Skip(1)
            For Station As Integer = 0 To Pipe.NSections
                Assert.InRange(Pipe.FlowUpSecNew(Station), 0.995 * Flow, 1.005 * Flow)
            Next
        Next
    End Sub

    <Fact>
    Public Sub TheBypassStartBeginsFromTheBypassValues()
        ' With the steady solution bypassed, the run starts from 97 psia, 20 ft/s and 540 R. With
        ' settling off, the file must hold these values unchanged at time 0, as read below at pipe
        ' 2 station 5.
        BuildModelA(0.04F, 10)
        With ComponentData.GasTranSettings
            .UseSettlingCriteria = False
            .ByPassAFTArrowSteady = True
            .BypassArrowInitialPressure_psia = 97
            .BypassArrowInitialVelocity_fps = 20
            .BypassArrowInitialTemperature_rankine = 540
        End With
        RunFromMenu()
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
        Assert.Contains(MessageManager.Messages, Function(M) M.MessageType = MessageMgr.messageTypeEnum.AFTArrowSteadyBypassed)

        TransOutFile.OpenFile(False, -1, True, False)
        Assert.Equal(97, History(transFilePipeEnum.transFilePipePressureStatic, 2, 5)(1), 3)
        Assert.Equal(20, History(transFilePipeEnum.transFilePipeVelocity, 2, 5)(1), 3)
        Assert.Equal(540, History(transFilePipeEnum.transFilePipeTemperature, 2, 5)(1), 2)
        ' Set up again from the same values, the pipe's stagnation state is the one the file gives at time 0.
        PipeObj(2).SetupTransientData_XStream(False)
        Assert.Equal(History(transFilePipeEnum.transFilePipePressureStag, 2, 5)(1), PipeObj(2).PStagSecNew(5), 0.001)
        Assert.Equal(History(transFilePipeEnum.transFilePipeDensityStag, 2, 5)(1), PipeObj(2).RhoStagSecNew(5), 0.000001)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CancelDeletesTheOutputFileAndCancelKeepingOutputTruncatesIt(ByVal KeepOutput As Boolean)
        BuildModelA(1.2F, 50)
        ' The label handler sets the request once step 40 or later is shown.
        RunCancelledAt(40, If(KeepOutput, SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT, SolverErrorEnum.CANCEL_SOLVER))
        If Not KeepOutput Then
            Assert.Empty(IO.Directory.GetFiles(OutDir, "*.out"))
            Return
        End If
        TransOutFile.OpenFile(False, -1, True, False)
        TransOutFile.ReadRunCompleteStatus()
        ' 1 marks the run as stopped before its end, unlike the 0 of a finished run.
        Assert.Equal(1, TransOutFile.RunCompleteStatus)
        Dim StepsKept As Integer = TransOutFile.GetActualNumTimeSteps()
        ' The request is set once step 40 is shown, so the kept output ends at step 40 or a few
        ' steps later.
        Assert.InRange(StepsKept, 40, 50)
        Assert.Equal(StepsKept, GasTranRunData.RunTerminatedTimeStep)
        ' Length - 1 leaves out the unused index 0, and the extra point is time 0, so a run kept
        ' to 45 steps gives 46 values.
        Assert.Equal(StepsKept + 1, History(transFilePipeEnum.transFilePipePressureStatic, 1, 50).Length - 1)
    End Sub

    <Fact>
    Public Sub OnErrorCheckpointsReachDiskOnlyWhenTheRunStopsEarly()
        BuildModelA(1.2F, 50)
        ' Checkpoints are asked for at step 10 only on error. A full run must leave none, while
        ' the cancelled run past step 40 must leave exactly the step 10 file, named after
        ' ProjectName.
        ComponentData.TransientControl.CheckpointCreateAtStepOpt = ComponentData.CheckpointDiagFreq.OnError
        ComponentData.TransientControl.CheckpointSpecifiedStep = 10
        RunFromMenu()
        Assert.Empty(IO.Directory.GetFiles(OutDir, "*.chk"))
        RunCancelledAt(40, SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT)
        Assert.Equal("TransientRunTest_1_Step10.chk", IO.Path.GetFileName(Assert.Single(IO.Directory.GetFiles(OutDir, "*.chk"))))
    End Sub

    <Fact>
    Public Sub AnErrorEndsInTheProgramsErrorMessage()
        BuildModelA(0.04F, 10)
        ' A state model the program's own gas model does not have.
        ComponentData.SystemData.StateModel = StateModelEnum.StateModelTable
        TestModel.WatchMessageBoxes(AddressOf RunTransient_Mod.RunTransientFromMenu)
        ' The run must end in SolutionError, and WatchMessageBoxes must catch exactly one box with
        ' the program's error text.
        Assert.Equal(SolutionStageEnum.SolutionError, SolutionStage)
        Assert.StartsWith("Error occurred while running Transient Solver.", Assert.Single(TestModel.Shown))
        ' So does a force set on a pipe the model does not have.
        Using New TestModel
            ' The Using block above snapshots the globals, including ForceSetManager, which
            ' ClearModel does not reset, and puts them back when it ends.
            BuildModelA(0.04F, 10)
            ForceSetManager = New ForceSetManager_Cls
            ' ToPipeTag 9 names a pipe that the two-pipe model of (a) lacks.
            ForceSetManager.AddForceSet(New ForceSet With {.FromPipeTag = 1, .ToPipeTag = 9})
            TestModel.WatchMessageBoxes(AddressOf RunTransient_Mod.RunTransientFromMenu)
            Assert.Equal(SolutionStageEnum.SolutionError, SolutionStage)
            ' Each WatchMessageBoxes clears Shown first, so it holds only this run's boxes; Last
            ' takes the final one.
            Assert.StartsWith("Error occurred while running Transient Solver.", TestModel.Shown.Last())
        End Using
    End Sub

#End Region

#Region "Junction boundaries"

    <Theory>
    <InlineData("AreaChange")>
    <InlineData("Bend")>
    <InlineData("Branch")>
    <InlineData("Tee")>
    <InlineData("CheckValveK")>
    <InlineData("CheckValveCv")>
    <InlineData("CompressorCurve")>
    <InlineData("CompressorMassFlow")>
    <InlineData("CompressorVolumeFlow")>
    <InlineData("CompressorCylinder")>
    <InlineData("CompressorCylinders")>
    <InlineData("ControlValve")>
    <InlineData("DeadEnd")>
    <InlineData("FiniteTank")>
    <InlineData("FlowKnown")>
    <InlineData("GeneralComponent")>
    <InlineData("HeatExchanger")>
    <InlineData("Orifice")>
    <InlineData("PressureKnownStatic")>
    <InlineData("ReliefValve")>
    <InlineData("Screen")>
    <InlineData("Valve")>
    <InlineData("Venturi")>
    <InlineData("ValveCv")>
    <InlineData("ValveKv")>
    <InlineData("ValveVentedExit")>
    <InlineData("ValveCvVentedExit")>
    <InlineData("ControlValveSustaining")>
    <InlineData("ControlValveFlow")>
    <InlineData("ControlValveDifferential")>
    <InlineData("FiniteTankIsothermal")>
    <InlineData("FiniteTankKnownHeatAndVolume")>
    <InlineData("PressureKnownPeriodic")>
    Public Sub EachJunctionKindRunsToTheEndFromItsModelFile(ByVal Kind As String)
        ' Saving and reopening makes the run read the model as File > Open would. The file is
        ' named after the kind, so each case writes its own file in OutDir.
        BuildJunctionModel(Kind)
        SaveAndReopen(Kind)
        RunFromMenu()
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
        ' Mass is conserved through the junction: what leaves pipe 1 enters the others (to the 0.01 % pressure
        ' tolerance of the boundary solvers, a few tenths of a percent of the flow).
        If MaxPipeIndex = 2 AndAlso Not Kind.StartsWith("Compressor") Then
            Dim Out As Double = PipeObj(1).FlowUpSecNew(PipeObj(1).NSections)
            Assert.InRange(PipeObj(2).FlowUpSecNew(0), 0.995 * Out, 1.005 * Out)
        End If
    End Sub

    <Fact>
    Public Sub AValveWhoseBoreIsThePipeBoreFlowsAsOneWithNoBoreGiven()
        BuildJunctionModel("ValveCv")
        SaveAndReopen("ValveNoBore")
        RunFromMenu()
        ' NoBore is the flow entering pipe 2 when no valve bore is set.
        Dim NoBore As Double = PipeObj(2).FlowUpSecNew(0)
        BuildJunctionModel("ValveCv")
        ' The bore of the 6.065 in pipes: d/D = 1, so the piping factors 1 - (d/D)^2 and 1 - (d/D)^4 are 0.
        JctObj(2).JValve.IDSolver = 6.065 / 12
        SaveAndReopen("ValveFullBore")
        RunFromMenu()
        ' The two flows must agree within 0.001 %.
        Assert.InRange(PipeObj(2).FlowUpSecNew(0), NoBore * 0.99999, NoBore * 1.00001)
    End Sub

    <Fact>
    Public Sub AChokedFullyOpenControlValveKeepsTheCvOfItsFlow()
        BuildJunctionModel("ControlValve")
        ' Fully open (Cv 5000) into a 12 in pipe at 15 psia: the flow chokes at pipe 1's outlet.
        JctObj(2).JControlValve.FullyOpenCV = 5000
        JctObj(3).JPresKnown.Pressure = 15 : JctObj(3).JPresKnown.PressureSolver = 15
        PipeObj(2).ID = 12 : PipeObj(2).UpdatePipeOnMSTAndIDChange()
        RunFromMenu()
        Assert.True(JctObj(2).TransientChoked)
        ' LastCv must be at least 1 and no larger than the fully open Cv.
        Assert.InRange(JctObj(2).JControlValve.LastCv, 1, 5000)
    End Sub

    ''' <summary>File > Save and File > Open of the built model, so the run reads it from its file.</summary>
    Private Shared Sub SaveAndReopen(ByVal Name As String)
        ' The files land in OutDir, where the next NewModel deletes them.
        Dim ModelFile As String = IO.Path.Combine(OutDir, Name & ".xstm")
        ModelFile_Mod.SaveModelFile(ModelFile)
        ModelFile_Mod.OpenModelFile(ModelFile)
    End Sub

    ''' <summary>Runs 0.3 s while the reservoir (J1) rises from 100 to 106 psia over the first 0.2 s.</summary>
    Private Shared Sub RaiseTheReservoir()
        ' Both stop time fields are set, as UseAir sets them.
        ComponentData.TransientControl.StopTimeSeconds = 0.3
        ComponentData.TransientControl.StopTime = 0.3
        With JctObj(1).JPresKnown
            .PctDependentValues = PercentDependentFlag.ValuesPercent
            .TransientData(0).ResetNumYGroups(2)
            .TransientData(0).XUnits = "seconds"
            ' Rows 1 and 2 are written by number: column 1 goes from 100 % to 106 % of the
            ' reservoir's 100 psia by 0.2 s, and column 2 stays at 100 %.
            .TransientData(0).AddXYData(0, 100, 1, 1) : .TransientData(0).AddXYData(0, 100, 2, 1)
            .TransientData(0).AddXYData(0.2, 106, 1, 2) : .TransientData(0).AddXYData(0.2, 100, 2, 2)
        End With
    End Sub

    ''' <summary>The stored step at time T, and the static pressure at pipe 1's outlet there and one step before.</summary>
    Private Shared Function OutletPressureAround(ByVal T As Single) As Double()
        TransOutFile.OpenFile(False, -1, True, False)
        Dim Times As Single() = Nothing
        Dim P As Single() = History(transFilePipeEnum.transFilePipePressureStatic, 1, PipeObj(1).NSections, Times)
        ' The search starts at index 1 for the stored time within 0.00001 s of T. FindIndex
        ' returns -1 when nothing matches, and then P(i - 1) fails, so T must be a stored time.
        Dim i As Integer = Array.FindIndex(Times, 1, Function(X) Math.Abs(X - T) < 0.00001)
        Return {P(i - 1), P(i)}
    End Function

    <Fact>
    Public Sub TheReliefValveOpensWhenItsPipeEndPassesTheCrackPressure()
        BuildJunctionModel("ReliefValve")
        ' No flow at the start, so the closed valve sees no start-up surge.
        PipeObj(1).InitialFlow = 0
        ' J1 rises linearly from 100 to 106 psia over 0.2 s, so it passes 102 psia at 0.2 x 2 / 6
        ' = 0.067 s; the pipe end follows later.
        JctObj(2).JReliefValve.CrackPressureSolver = 102
        RaiseTheReservoir()
        SaveAndReopen("Relief")
        RunFromMenu()
        ' Exactly one message may contain " opened at Time". Its Key is the time of opening, which
        ' OutletPressureAround needs.
        Dim Opened = Assert.Single(JctObj(2).TransientMessages, Function(M) M.Value.Contains(" opened at Time"))
        Dim P As Double() = OutletPressureAround(Opened.Key)
        ' One step before opening, the pipe end was below the crack pressure (100 to 102 psia); at
        ' the opening step it is at or just above it.
        Assert.InRange(P(0), 100, 102)
        Assert.InRange(P(1), 102, 103)
    End Sub

    <Fact>
    Public Sub AnEventStartsWhenItsPressureCrossesTheThresholdAndItsMessageIsPosted()
        BuildJunctionModel("ValveCv")
        RaiseTheReservoir()
        ' The valve closes over 0.05 s once the pressure at pipe 1's outlet is above 100 psia.
        With JctObj(2).JValve
            .JctHasEvents = True
            .AbsoluteTime = TransientTypeEnum.TransientTypeSingleEvent
            .EventParameter(0) = 1
            .EventOperator(0) = JntEvtOprIncludesThresholdEnum.greater
            .EventValueSolver(0) = 100
            .EventFirstObject(0) = 1
            .EventFirstLocation(0) = 2
            ' In the event's data, column 1 takes the Cv from 100 % to 0 % over 0.05 s while
            ' column 2 stays at 100 %.
            .PctDependentValues = PercentDependentFlag.ValuesPercent
            .TransientData(0).ResetNumYGroups(2)
            .TransientData(0).XUnits = "seconds"
            .TransientData(0).AddXYData(0, 100, 1, 1) : .TransientData(0).AddXYData(0, 100, 2, 1)
            .TransientData(0).AddXYData(0.05, 0, 1, 2) : .TransientData(0).AddXYData(0.05, 100, 2, 2)
        End With
        SaveAndReopen("Event")
        RunFromMenu()
        ' Exactly one message may say the first event started; its Key is the time of the event.
        Dim Started = Assert.Single(JctObj(2).TransientMessages, Function(M) M.Value.Contains("first event started"))
        ' The same text must also appear in the progress window's message list.
        Assert.Contains(Started.Value, Window.LST_Message.Items.Cast(Of Object).Select(Function(Item) Item.ToString()))
        Dim P As Double() = OutletPressureAround(Started.Key)
        ' The pipe end was at most 100 psia one step before the event, and just above 100 psia at
        ' the event's step.
        Assert.InRange(P(0), 97, 100)
        Assert.InRange(P(1), 100, 101)
        ' The event's data then closes the valve.
        Assert.InRange(PipeObj(2).FlowUpSecNew(0), -0.05, 0.05)
    End Sub

#End Region

End Class
