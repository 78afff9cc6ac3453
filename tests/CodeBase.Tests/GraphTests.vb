Imports DevExpress.XtraCharts

''' <summary>Output > Graph after a run of example (a): profiles along pipes P1 (reservoir to the closing valve J2) and P2, and time histories.</summary>
Public Class GraphTests
    Implements IClassFixture(Of ExampleARun), IDisposable

    Private ReadOnly Graph As Graph_UC

    Public Sub New(ByVal Run As ExampleARun)
        Graph = New Graph_UC
        FORMGraph = Graph
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        FORMGraph = Nothing
        Graph.Dispose()
    End Sub

    ''' <summary>Plots only the given lines of the parameter (index in the parameter list) along P1 and P2; returns the series by name.</summary>
    Private Function Profile(ByVal Parameter As Integer, ByVal Max As Boolean, ByVal Min As Boolean, ByVal Steady As Boolean, ByVal Alerts As Boolean) As Dictionary(Of String, Series)
        Graph.cboParam.SelectedIndex = Parameter
        Graph.chkMax.Checked = Max : Graph.chkMin.Checked = Min : Graph.chkSteady.Checked = Steady : Graph.chkAlerts.Checked = Alerts
        Assert.True(Graph.PlotProfile(False, 0), Graph.lblStatus.Text)
        Return Graph.GRA_Data.Series.ToDictionary(Function(S) S.Name)
    End Function

    <Fact>
    Public Sub MaxPressureProfileIsHighestAtTheClosedValveAndEqualsTheFileSummaryThere()
        Dim Lines = Profile(0, True, False, False, True)
        Dim MaxLine As Series = Lines("Maximum")
        Dim Highest As SeriesPoint = MaxLine.Points.OrderByDescending(Function(P) P.Values(0)).First
        Assert.Equal(1000.0, Highest.NumericalArgument, 3)
        Dim ValveSection As Long = PipeObj(1).NSections
        Dim Summary As Single = TransOutFile.GetMaxMinXStreamSummaryValue(transFilePipeEnum.transFilePipePressureStatic, 1, ValveSection, MaxMinEnum.MaxFlag, "None", True)
        Assert.Equal(Summary, Highest.Values(0), 3)
        Assert.True(Summary > 100, "the closure raises the pressure above the supply's 100 psia")
        ' The pipes' design alert (static pressure, 20 to 150 psia) is drawn along the whole path,
        ' and the scale set by SetupMaxMinScale takes it in.
        Assert.All(Lines("Design alert max").Points, Sub(P) Assert.Equal(150.0, P.Values(0), 3))
        Assert.All(Lines("Design alert min").Points, Sub(P) Assert.Equal(20.0, P.Values(0), 3))
        Assert.True(CDbl(Graph.GraphAxisY.WholeRange.MaxValue) >= 150 And CDbl(Graph.GraphAxisY.WholeRange.MinValue) <= 20)
        ' A second axis of the same parameter along the same path has the same extrema.
        Graph.GraphGrTransObj.SetupGraph(transFilePipeEnum.transFilePipePressureStatic, "feet", "psia", True)
        Graph.GraphGrTransObj.SetupMaxMinVals(ProfilePlotTypeEnum.pDS_PlotProfile)
        Assert.Equal(Summary, Graph.GraphGrTransObj.Y2Max, 3)
        Assert.Equal(Graph.GraphGrTransObj.YMin, Graph.GraphGrTransObj.Y2Min, 3)
        ' The junctions along the path are labelled where the pipes meet.
        Assert.Equal({0.0F, 1000.0F, 1500.0F}, Graph.JunctionLabels.Select(Function(L) L.XValue).OrderBy(Function(X) X).ToArray)
    End Sub

    ''' <summary>The steady line of the transient's static pressure (PlotProfile) and of the steady results' (PlotProfileSteady, from the file's axial points).</summary>
    <Theory>
    <InlineData(0)>
    <InlineData(12)>
    Public Sub SteadyProfileFallsInTheFlowDirection(ByVal Parameter As Integer)
        Dim Steady As Series = Profile(Parameter, False, False, True, False)("Steady")
        Dim Values As Double() = Steady.Points.Select(Function(P) P.Values(0)).ToArray
        For i As Integer = 1 To Values.Length - 1
            Assert.True(Values(i) <= Values(i - 1) + 0.001, "point " & i & " rises")
        Next
        Assert.True(Values.First - Values.Last > 5, "from the 100 psia supply towards the 90 psia receiver")
        Assert.InRange(Values.First, 95, 100.01)
        Assert.InRange(Values.Last, 89.5, 95)
        Assert.Equal(1500.0, Steady.Points.Last.NumericalArgument, 2)
    End Sub

    ''' <summary>Steady velocity has no design alert on any pipe: the alert lines stay empty, and the axis stays on the velocities.</summary>
    <Fact>
    Public Sub SteadyAlertLinesOfAParameterWithoutAlertsStayOffTheAxis()
        Dim Lines = Profile(14, False, False, True, True)
        Assert.All(Lines("Design alert max").Points, Sub(P) Assert.True(Double.IsNaN(P.Values(0))))
        Assert.True(CDbl(Graph.GraphAxisY.WholeRange.MinValue) >= 0)
    End Sub

    ''' <summary>Only the chart's points set the scale here (no gradeline paths).</summary>
    <Theory>
    <InlineData(0.0, -347.0, 0.0, -400.0)>
    <InlineData(-310.0, -347.0, -300.0, -400.0)>
    Public Sub ScaleOfValuesAtOrBelowZeroSpansThem(ByVal High As Double, ByVal Low As Double, ByVal Top As Double, ByVal Bottom As Double)
        Graph.GRA_Data.Series.Clear()
        Dim Line As New Series("Line")
        Line.Points.Add(New SeriesPoint(0, High)) : Line.Points.Add(New SeriesPoint(1, Low))
        Graph.GRA_Data.Series.Add(Line)
        Graph.GraphGrTransObj.SetupMaxMinScale(Graph.GRA_Data, ProfilePlotTypeEnum.pDS_PlotGradeline)
        Assert.Equal(Top, CDbl(Graph.GraphAxisY.WholeRange.MaxValue), 6)
        Assert.Equal(Bottom, CDbl(Graph.GraphAxisY.WholeRange.MinValue), 6)
    End Sub

    <Fact>
    Public Sub MassFlowLinesReadTheStoredFlowNotAnotherRecord()
        ' The file stores one flow per section: the max line is the file's mass-flow summary and
        ' draws one point per section (no second, downstream point).
        Dim MaxLine As Series = Profile(6, True, False, False, False)("Maximum")
        Assert.Equal(PipeObj(1).NSections + PipeObj(2).NSections + 2, MaxLine.Points.Count)
        Dim Summary As Single = TransOutFile.GetMaxMinXStreamSummaryValue(transFilePipeEnum.transFilePipeMassFlow, 1, 0, MaxMinEnum.MaxFlag, "None", True)
        Assert.Equal(Summary, MaxLine.Points(0).Values(0), 3)
        Assert.True(Summary > 0 And Summary < 100)
    End Sub

    <Fact>
    Public Sub TimeHistoriesAtTheValveShowTheRiseAfterClosure()
        Graph.cboParam.SelectedIndex = 0
        Graph.cboHistPipe.SelectedIndex = 0
        Graph.nudSection.Value = PipeObj(1).NSections
        Graph.PlotPipeHistory()
        Dim Pipe As Series = Graph.GRA_Data.Series.Single
        Graph.cboHistJct.SelectedIndex = 1
        Graph.cboJctParam.SelectedIndex = 0
        Graph.PlotJunctionHistory()
        Dim Junction As Series = Graph.GRA_Data.Series.Single
        For Each History As Series In {Pipe, Junction}
            Dim Start As Double = History.Points.First.Values(0)
            Assert.Equal(0.0, History.Points.First.NumericalArgument, 3)
            Assert.True(History.Points.Last.NumericalArgument >= 3.0)
            ' Steady until the valve starts to close at 0.5 s, then well above the start.
            Assert.All(History.Points.Where(Function(P) P.NumericalArgument < 0.45), Sub(P) Assert.Equal(Start, P.Values(0), 1))
            Assert.True(History.Points.Where(Function(P) P.NumericalArgument > 1.5).Min(Function(P) P.Values(0)) > Start + 5, History.Name)
        Next
        Assert.Equal(Pipe.Points.Max(Function(P) P.Values(0)), Junction.Points.Max(Function(P) P.Values(0)), 2)
    End Sub

    <Fact>
    Public Sub AnimationFramesShowTheStoredStepsAlongThePath()
        Graph.cboParam.SelectedIndex = 0
        Graph.chkMax.Checked = False : Graph.chkMin.Checked = False : Graph.chkSteady.Checked = False : Graph.chkAlerts.Checked = False
        Assert.True(Graph.PlotProfile(True, 0))
        Dim StepLine As Series = Graph.GRA_Data.Series.Single
        Dim LastStep As Integer = TransOutFile.GetNumberOfTimeSteps
        Graph.GraphGrTransObj.PlotProfile(0, LastStep, False)
        Dim NumPoints As Long, Values As Single() = Nothing
        TransOutFile.GetRangePipeXStreamValues(transFilePipeEnum.transFilePipePressureStatic, 1, PipeObj(1).NSections, NumPoints, Values, 0, -1, LastStep, LastStep, "None", True)
        Assert.Same(StepLine, Graph.GRA_Data.Series.Single)
        Assert.Equal(Values(1), StepLine.Points(PipeObj(1).NSections).Values(0), 3)
    End Sub

    <Fact>
    Public Sub WithoutAnOutputFileTheWindowSaysSo()
        Dim Name As String = ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName
        TransOutFile.CloseFile()
        ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = "none.out"
        Try
            Using Empty As New Graph_UC
                Assert.Contains("Run the transient", Empty.lblStatus.Text)
                Assert.False(Empty.PlotProfile(False, 0))
                Assert.Empty(Empty.GRA_Data.Series)
            End Using
        Finally
            ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = Name
        End Try
    End Sub

End Class
