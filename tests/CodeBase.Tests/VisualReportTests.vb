Imports System.Drawing

''' <summary>
''' Output > Visual Report after a run of example (a): pipe colours from the output file, the step
''' slider and the zoom slider. The example is run once (in a folder of its own) for all the tests.
''' </summary>
Public Class VisualReportTests
    Implements IClassFixture(Of VisualReportTests.ExampleRun)

    ''' <summary>Example (a) run once (ExampleARun), opened by ModelFile_Mod, and its Visual Report loaded.</summary>
    Public Class ExampleRun
        Inherits ExampleARun

        Friend ReadOnly Report As VisualReport_Form

        Public Sub New()
            MyBase.New(Sub(Model) ModelFile_Mod.OpenModelFile(Model))
            Report = New VisualReport_Form
            FORMVisual = Report
            Report.LoadModel()
        End Sub

        Public Overrides Sub Dispose()
            Report.Dispose()
            FORMVisual = Nothing
            MyBase.Dispose()
        End Sub
    End Class

    Private ReadOnly Run As ExampleRun

    Public Sub New(ByVal Run As ExampleRun)
        Me.Run = Run
    End Sub

    ''' <summary>Pipe 1's static pressure at its valve end (its last result point) at a step, from the output file.</summary>
    Private Shared Function ValveEndPressure(ByVal AtStep As Long) As Single
        Dim NumPts As Integer
        Dim Vals() As Single = Nothing
        TransOutFile.OpenFile(False, -1, False, False)
        Try
            Assert.True(TransOutFile.GetPipeWHValuesForEntirePipe(transFilePipeEnum.transFilePipePressureStatic, PipeObj(1).Number, AtStep, NumPts, Vals))
        Finally
            TransOutFile.CloseFile(False)
        End Try
        Return Vals(NumPts - 1)
    End Function

    <Fact>
    Public Sub ValveEndColourChangesWithThePressureOnTheScale()
        Dim Last As Long = ComponentData.TransientControl.TotalTimeSteps
        Dim Colors() As Color
        With Graphics.VisualOutput
            Run.Report.SetStep(0)
            Colors = PipeObj(1).VRObject.ColorBlend.Colors
            Dim AtStart As Color = Colors(Colors.Length - 1)
            Assert.Equal(Graphics.SelectColorFromSpectrum(Run.Report.PipeAnimationColors, ValveEndPressure(0), .AnimateScaleMin, .AnimateScaleMax).ToArgb, AtStart.ToArgb)

            Run.Report.SetStep(Last)
            Colors = PipeObj(1).VRObject.ColorBlend.Colors
            Dim AtEnd As Color = Colors(Colors.Length - 1)
            Dim EndPressure As Single = ValveEndPressure(Last)
            Assert.Equal(Graphics.SelectColorFromSpectrum(Run.Report.PipeAnimationColors, EndPressure, .AnimateScaleMin, .AnimateScaleMax).ToArgb, AtEnd.ToArgb)
            Assert.NotEqual(AtStart.ToArgb, AtEnd.ToArgb)
            ' The valve has closed: the pressure at it has risen, so its colour has moved up the scale (towards red).
            Assert.True(EndPressure > ValveEndPressure(0))
            Assert.True(AtEnd.R > AtStart.R)
            Assert.InRange(EndPressure, .AnimateScaleMin, .AnimateScaleMax)
        End With
    End Sub

    <Fact>
    Public Sub SetStepKeepsTheStepOnTheSlider()
        Dim Last As Long = ComponentData.TransientControl.TotalTimeSteps
        Assert.True(Last > 0)
        Dim Wanted As Long = Last + 50
        Run.Report.SetStep(Wanted)
        Assert.Equal(Last, Wanted)
        Assert.Equal(Last, Run.Report.PipeAnimationCurrentStep)
        Assert.Equal(Last, CLng(Run.Report.TB_Step.EditValue))
        Wanted = -3
        Run.Report.SetStep(Wanted)
        Assert.Equal(0L, Run.Report.PipeAnimationCurrentStep)
    End Sub

    ''' <summary>
    ''' The model opened again, its output file from the run beside it and its step count unknown to
    ''' the session, and its Visual Report opened: the step slider spans the file's time steps, and
    ''' the last of them falls within a time step of the run's stop time.
    ''' </summary>
    <Fact>
    Public Sub ReopenedModelsReportTakesTheStepsFromItsOutputFile()
        Dim Steps As Integer = TransOutFile.GetActualNumTimeSteps
        FORMMDI.OpenModel(IO.Path.Combine(Run.Folder, "a.xstm"))
        Assert.Equal(0L, ComponentData.TransientControl.TotalTimeSteps)
        Run.Report.LoadModel()
        Assert.True(Steps > 0)
        Assert.Equal(Steps, Run.Report.RepositoryItemZoomTrackBar3.Maximum)
        With ComponentData.TransientControl
            Assert.InRange(.StartTimeSeconds + Steps * .TimeStepSeconds, .StopTimeSeconds - .TimeStepSeconds, .StopTimeSeconds + .TimeStepSeconds)
        End With
    End Sub

    <Fact>
    Public Sub ZoomSliderSetsTheDiagramScale()
        Run.Report.tb_ZoomGlobalTrack.EditValue = 250
        Assert.Equal(2.5F, Run.Report.DiagramVR.DocScale)
        Run.Report.tb_ZoomGlobalTrack.EditValue = 40
        Assert.Equal(0.4F, Run.Report.DiagramVR.DocScale, 5)
    End Sub

End Class
