Imports System.IO

''' <summary>
''' The transient output file written and read back through GlobalDeclarations.TransOutFile, as a
''' run uses it: a reservoir (J10), 100 ft pipe P1, a valve (J20), 100 ft pipe P2 and an outlet
''' (J30), two sections per pipe, three time steps of 0.01 s.
''' </summary>
Public Class OutputFileTests
    Implements IDisposable

    ''' <summary>
    ''' Three steps of 0.01 s give a stop time of 0.03 s. The helpers and assertions below use these
    ''' two constants for step counts and times.
    ''' </summary>
    Private Const Steps As Integer = 3
    Private Const Dt As Single = 0.01F
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath, "OutputFileTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The shared settings are captured when the fields are initialised, which is before the
    ''' constructor replaces them. Dispose puts them back.
    ''' </summary>
    Private ReadOnly SavedControl As ComponentData.TransientControlStyle = ComponentData.TransientControl
    Private ReadOnly SavedSystem As ComponentData.SystemProperties = ComponentData.SystemData
    Private ReadOnly SavedDir As String = FileIO_Mod.LastCalcDir
    Private ReadOnly SavedProject As String = ProjectName

    Public Sub New()
        SetVersionInfo()
        ' A main window that another test left open and undisposed is reused; a new one is made
        ' only when there is none.
        If FORMMDI Is Nothing OrElse FORMMDI.IsDisposed Then FORMMDI = New MDI_Form
        Directory.CreateDirectory(Folder)
        ' With the scenario's output file name blank and the calculation folder set to the test
        ' folder, the test that deletes the file reads its full path back from the active
        ' scenario.
        FileIO_Mod.LastCalcDir = Folder
        ProjectName = "OutputFileTest"
        ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = ""
        ComponentData.SystemData = New ComponentData.SystemProperties
        With ComponentData.SystemData.ProjectFluid(1)
            .MolecularWeight = 28.964 : .CriticalTemperature = 238.5 : .CriticalPressure = 546.9
            .AcentricFactor = 0.035 : .CpCoefficients = {0.24}
            .SutherlandViscosity = 0.00001216 : .SutherlandTemperature = 518.67 : .SutherlandConstant = 198.72
        End With
        ' Frequency 1 and TotalTimeSteps equal to Steps describe a run that writes every step from
        ' 0 to 0.03 s.
        ComponentData.TransientControl = New ComponentData.TransientControlStyle With {
            .StartTimeSeconds = 0, .StopTimeSeconds = Steps * Dt, .TimeStepSeconds = Dt, .Frequency = 1, .TotalTimeSteps = Steps}
        ' Slot 0 holds Nothing so that objects sit at indexes 1 and up. The helpers set the
        ' highest index to Count - 1.
        PipeObj.Clear() : PipeObj.Add(Nothing)
        JctObj.Clear() : JctObj.Add(Nothing)
        ComponentData.PipeTagRegister = New ComponentData.TagRegister
        ' Junctions J10, J20 and J30 land at indexes 1, 2 and 3. The pipes below name their ends
        ' by these numbers, not by index.
        AddJct(10, JunctionTypes.jnctypPRESSUREKNOWN, 100)
        AddJct(20, JunctionTypes.jnctypVALVE, 0)
        AddJct(30, JunctionTypes.jnctypPRESSUREKNOWN, 95)
        AddPipe(1, 10, 20)
        AddPipe(2, 20, 30)
        ' A pipe that supports partially full flow must not shift the pipe records read back.
        PipeObj(2).PartialFullPct = 0
        ' This runs after both pipes exist, so each junction can find the pipes that name it.
        For j As Integer = 1 To MaxJctIndex
            JctObj(j).SetConnectedPipes(False)
        Next
        ' The steady values are set before the sectioning and array setup that follow, in the
        ' order a run uses.
        SteadySolverStandIn.SolveSteady()
        ' As the solver sets the model up: sectioning, output junctions, transient arrays.
        For p As Integer = 1 To MaxPipeIndex
            ' Two sections give section points 0, 1 and 2 on each pipe, which are the three that
            ' WriteSteps fills.
            PipeObj(p).NSections = 2
            PipeObj(p).TransientOutputType = 0
            PipeObj(p).SetupTransOutSections()
            PipeObj(p).DimensionTransientPropertyArrays()
        Next
        ' Valve J20 is flagged for output here. The valve Cv read-back in the first test needs
        ' this.
        JctObj(2).TransientOutput = -1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The output file is closed before the folder is deleted, since Windows will not delete a
        ' folder that holds an open file.
        TransOutFile.CloseFile(True)
        PipeObj.Clear() : PipeObj.Add(Nothing)
        JctObj.Clear() : JctObj.Add(Nothing)
        MaxPipeIndex = 0 : MaxJctIndex = 0
        ComponentData.PipeTagRegister = New ComponentData.TagRegister
        ' The global partial-flow flag is reset so that no later test inherits it.
        PipesSupportPartiallyFull = False
        ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = ""
        ComponentData.TransientControl = SavedControl
        ComponentData.SystemData = SavedSystem
        FileIO_Mod.LastCalcDir = SavedDir
        ProjectName = SavedProject
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Only pressure-known junctions get a pressure, in psia, and a solver temperature of 530. For
    ''' the valve, Psia is ignored.
    ''' </summary>
    Private Shared Sub AddJct(ByVal Number As Integer, ByVal JctType As Integer, ByVal Psia As Single)
        Dim J As New JunctionCommon With {.Number = Number, .ElevationUnits = "feet"}
        J.JctType = JctType
        If JctType = JunctionTypes.jnctypPRESSUREKNOWN Then
            J.JPresKnown.Pressure = Psia : J.JPresKnown.PressureUnits = "psia"
            J.JPresKnown.PressureSolver = Psia : J.JPresKnown.TemperatureSolver = 530
        End If
        JctObj.Add(J)
        MaxJctIndex = JctObj.Count - 1
    End Sub

    Private Shared Sub AddPipe(ByVal Number As Integer, ByVal UpJ As Integer, ByVal DownJ As Integer)
        Dim P As New Pipe_Cls
        ' The pipe is added before its index is set, so PipeIndex equals its position in PipeObj
        ' and becomes the new highest index.
        PipeObj.Add(P)
        MaxPipeIndex = PipeObj.Count - 1
        P.PipeIndex = MaxPipeIndex : P.Number = Number
        P.UpstreamJctLabel = UpJ : P.DownstreamJctLabel = DownJ
        P.LengthUnits = "feet" : P.AddLengthSegment(100, 0)
        P.ID = 6.065 : P.IDUnits = "inches"
        P.Roughness = 0.00015 : P.RoughnessUnits = "feet"
        ' This runs after the ID and its units are set, so the values derived from the diameter
        ' match the 6.065 inch input.
        P.UpdatePipeOnMSTAndIDChange()
        P.InitialFlow = 3 : P.InitialFlowUnits = "lbm/sec"
    End Sub

    ''' <summary>Static pressure written for pipe index p, section s at step n.</summary>
    Private Shared Function Pressure(ByVal p As Integer, ByVal s As Integer, ByVal n As Integer) As Single
        ' For example, pipe 2, section 1, step 3 gives 100 + 20 + 1 + 3 = 124, the last value
        ' expected in the pipe 2 read-back.
        Return 100 + 10 * p + s + n
    End Function

    ''' <summary>Creates the file and writes steps 0 to LastStep as the main loop does.</summary>
    Private Shared Sub WriteSteps(ByVal LastStep As Integer)
        TransOutFile.CreateAndOpenFile()
        ' The current output is written once, before the step loop.
        TransOutFile.WriteCurrentOutput()
        ' The bounds are inclusive. WriteSteps(3) writes four step records, for steps 0 to 3.
        For n As Integer = 0 To LastStep
            For p As Integer = 1 To MaxPipeIndex
                For s As Integer = 0 To 2
                    PipeObj(p).PStaticSecNew(s) = Pressure(p, s, n)
                Next
                ' Step 0 starts the running max and min. Later steps update them at time n * Dt,
                ' so the maximum time checked below comes out as 0.03 s.
                If n = 0 Then PipeObj(p).InitializeMaxMinValues_xStream() Else PipeObj(p).UpdateTransientMaxMin_XStream(n * Dt)
            Next
            ' The valve Cv is 170, 160, 150 and 140 for steps 0 to 3, the series read back later.
            JctObj(2).JValve.LastCv = 170 - 10 * n
            TransOutFile.WriteXStreamOutput()
            ' The last step and time written are recorded after each record, as the main loop
            ' does. The truncating test relies on step 1 being the last.
            SolverTransientCommon.LastStepWritten = n
            SolverTransientCommon.LastTimeWritten = n * Dt
        Next
    End Sub

    <Fact>
    Public Sub WhatTheRunWritesIsReadBack()
        WriteSteps(Steps)
        TransOutFile.WriteXStreamSummaryOutput()
        TransOutFile.WriteWHDesignAlertStatus()
        TransOutFile.WriteForceSetInfo()
        TransOutFile.WriteRunCompleteStatus(0, Steps, Steps * Dt)
        ' While the file is written, its own tables and record pointers serve reads too.
        Assert.Equal(2, TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, 20))
        Assert.Equal(CSng(PipeObj(2).OutputPressureStatic(1)), TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, 2, SolveMod.PipeOutParamEnum.PStaticIn))
        TransOutFile.CloseFile(False)

        TransOutFile.OpenFile()
        Assert.True(TransOutFile.FileIsOpen)
        Dim NumPoints As Long, Values() As Single = Nothing
        ' The returned array has an empty first element of 0, so step n sits at position n + 1.
        ' For pipe 2, section 1, the values are 121 to 124.
        TransOutFile.GetRangePipeXStreamValues(transFilePipeEnum.transFilePipePressureStatic, 2, 1, NumPoints, Values, , , 0, Steps, , True)
        Assert.Equal({0, Pressure(2, 1, 0), Pressure(2, 1, 1), Pressure(2, 1, 2), Pressure(2, 1, 3)}, Values)

        Dim Count As Integer, Profile() As Single = Nothing
        Assert.True(TransOutFile.GetPipeWHValuesForEntirePipe(transFilePipeEnum.transFilePipePressureStatic, 1, 2, Count, Profile))
        ' These are pipe 1 at step 2: Pressure(1, s, 2) gives 112, 113 and 114 for sections 0 to
        ' 2.
        Assert.Equal({Pressure(1, 0, 2), Pressure(1, 1, 2), Pressure(1, 2, 2)}, Profile)

        ' The pressure rises every step, so the maximum at section 2 of pipe 1 is the last step's
        ' value, 100 + 10 + 2 + 3 = 115, reached at 0.03 s.
        Assert.Equal(Pressure(1, 2, Steps), TransOutFile.GetMaxMinTransWHSummaryValue(transFilePipeEnum.transFilePipePressureStatic, 1, 2, MaxMinEnum.MaxFlag, "None", True))
        Assert.Equal(Steps * Dt, TransOutFile.GetMaxMinXStreamSummaryValueTime(transFilePipeEnum.transFilePipePressureStatic, 1, 2, MaxMinEnum.MaxFlag, "None", True))
        ' A time range alone picks its steps. Axial points are kept for the start only, so steps 1
        ' to 3 hold none.
        Dim FirstStep As Integer = -1, LastStep As Integer = -1
        Assert.Equal(0F, TransOutFile.GetMaxMinAxialPointValue(1, GraphProfileEnum.GraphProfilePressureStatic, 1, MaxMinEnum.MaxFlag, False, Dt, Steps * Dt, FirstStep, LastStep))
        ' The range from 0.01 s to 0.03 s selects steps 1 to 3, which excludes the starting step
        ' 0.
        Assert.Equal({1, Steps}, {FirstStep, LastStep})

        TransOutFile.GetRangeJunctionXStreamValues(transJctOutEnum.transJctOutValveCv, 20, NumPoints, Values, , , 0, Steps, , True)
        Assert.Equal(New Single() {0, 170, 160, 150, 140}, Values)

        TransOutFile.ReadRunCompleteStatus()
        Assert.Equal(0, TransOutFile.RunCompleteStatus)
        ' The complete run reports status 0, ended at step 3 and time 0.03 s, as passed to
        ' WriteRunCompleteStatus.
        Assert.Equal(Steps, RunTerminatedTimeStep)
        Assert.Equal(Steps * Dt, RunTerminatedTime)
    End Sub

    <Fact>
    Public Sub ARunCancelledKeepingOutputLeavesATruncatedReadableFile()
        ' Steps 0 and 1 are written, and then the file is cut at the current step with no summary
        ' written.
        WriteSteps(1)
        FileIO_Mod.TruncateOUTFileToCurrentTimeStep()

        TransOutFile.OpenFile()
        Assert.True(TransOutFile.FileIsOpen)
        ' The count excludes the starting step, since steps 0 and 1 are both read back below.
        Assert.Equal(1, TransOutFile.GetNumberOfTimeSteps)
        Dim NumPoints As Long, Values() As Single = Nothing
        TransOutFile.GetRangePipeXStreamValues(transFilePipeEnum.transFilePipePressureStatic, 1, 0, NumPoints, Values, , , 0, Steps, , True)
        Assert.Equal({0, Pressure(1, 0, 0), Pressure(1, 0, 1)}, Values)
        TransOutFile.ReadRunCompleteStatus()
        ' The truncated file reports status 1, unlike the 0 of the completed run, and records step
        ' 1 at 0.01 s.
        Assert.Equal(1, TransOutFile.RunCompleteStatus)
        Assert.Equal(1, RunTerminatedTimeStep)
        Assert.Equal(Dt, RunTerminatedTime)
    End Sub

    <Fact>
    Public Sub AFileEndingAfterAStepIsDeletedWhenOpened()
        WriteSteps(1)
        ' Closing with False after step 1 leaves a file with no summary or run status.
        TransOutFile.CloseFile(False)
        Dim FullPath As String = ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath
        Assert.True(File.Exists(FullPath))

        TransOutFile.OpenFile()
        ' Opening such a file does not open it, and it removes the file from disk.
        Assert.False(TransOutFile.FileIsOpen)
        Assert.False(File.Exists(FullPath))
    End Sub

End Class
