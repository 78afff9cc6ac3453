Imports DevExpress.XtraCharts

''' <summary>
''' The graph of Output > Graph (GlobalDeclarations.FORMGraph): a profile along a flow path of
''' connected pipes (maximum, minimum, steady, one stored time step, animation through the steps,
''' design-alert limits) drawn by GraphTransient from the transient output file, and time
''' histories of a pipe section and of a junction.
''' </summary>
Friend Class Graph_UC
    Inherits UserControl

    ''' <summary>Plot areas of GraphSetTicks.</summary>
    Friend Enum GraphAreaEnum
        GraphAreaY
    End Enum

    ''' <summary>
    ''' The chart is added to Controls before the side panel, so WinForms docks Side on the left
    ''' first and this Fill-docked chart takes only the space that is left.
    ''' </summary>
    Friend WithEvents GRA_Data As New ChartControl With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' PlotProfile reads these labels to draw one vertical constant line per junction at XValue
    ''' along the path. PlotHistory empties the list, because a time axis has no junction positions.
    ''' </summary>
    Friend JunctionLabels As New List(Of JunctionLabelData)
    ''' <summary>
    ''' The constructor sets this object's FRMGraph to Me, so the GraphTransient plotting code can
    ''' reach the chart helpers below.
    ''' </summary>
    Friend GraphGrTransObj As New GraphTransient
    ''' <summary>
    ''' A single instance is held so that GraphAxisY2AddSwift can test whether this exact axis is
    ''' already on the diagram before adding it.
    ''' </summary>
    Private ReadOnly SecondaryAxisY As New SwiftPlotDiagramSecondaryAxisY

    ''' <summary>The profile parameters: name, parameter, units (the first is the default).</summary>
    Private Shared ReadOnly Parameters() As Tuple(Of String, transFilePipeEnum, String()) = {
        Tuple.Create("Static Pressure", transFilePipeEnum.transFilePipePressureStatic, {"psia", "psig", "bar", "kPa", "kPa(g)", "MPa", "atm"}),
        Tuple.Create("Stagnation Pressure", transFilePipeEnum.transFilePipePressureStag, {"psia", "psig", "bar", "kPa", "kPa(g)", "MPa", "atm"}),
        Tuple.Create("Static Temperature", transFilePipeEnum.transFilePipeTemperature, {"deg. F", "deg. R", "deg. C", "K"}),
        Tuple.Create("Stagnation Temperature", transFilePipeEnum.transFilePipeTemperatureStag, {"deg. F", "deg. R", "deg. C", "K"}),
        Tuple.Create("Static Density", transFilePipeEnum.transFilePipeDensity, {"lbm/ft3", "kg/m3"}),
        Tuple.Create("Velocity", transFilePipeEnum.transFilePipeVelocity, {"feet/sec", "meters/sec"}),
        Tuple.Create("Mass Flow Rate", transFilePipeEnum.transFilePipeMassFlow, {"lbm/sec", "lbm/hr", "kg/sec", "kg/hr"}),
        Tuple.Create("Mach Number", transFilePipeEnum.transFilePipeMachNumber, {""}),
        Tuple.Create("Sonic Velocity", transFilePipeEnum.transFilePipeSonicVelocity, {"feet/sec", "meters/sec"}),
        Tuple.Create("Static Enthalpy", transFilePipeEnum.transFilePipeEnthalpy, {"Btu/lbm", "kJ/kg"}),
        Tuple.Create("Reynolds Number", transFilePipeEnum.transFilePipeReynoldsNum, {""}),
        Tuple.Create("Elevation", transFilePipeEnum.transFilePipeElevation, {"feet", "meters"})}

    ''' <summary>The parameters of the steady results kept in the output file (axial points), drawn by PlotProfileSteady: name, parameter, units.</summary>
    Private Shared ReadOnly SteadyParameters() As Tuple(Of String, GraphProfileEnum, String()) = {
        Tuple.Create("Steady Static Pressure", GraphProfileEnum.GraphProfilePressureStatic, {"psia", "psig", "bar", "kPa"}),
        Tuple.Create("Steady Static Temperature", GraphProfileEnum.GraphProfileTemperatureStatic, {"deg. F", "deg. R", "deg. C", "K"}),
        Tuple.Create("Steady Velocity", GraphProfileEnum.GraphProfileVelocity, {"feet/sec", "meters/sec"}),
        Tuple.Create("Steady Mach Number", GraphProfileEnum.GraphProfileMachNumber, {""}),
        Tuple.Create("Steady Static Density", GraphProfileEnum.GraphProfileDensityStatic, {"lbm/ft3", "kg/m3"})}

    ''' <summary>The junction time-history parameters: name, parameter, units.</summary>
    Private Shared ReadOnly JctParameters() As Tuple(Of String, transJctOutEnum, String) = {
        Tuple.Create("Static Pressure In", transJctOutEnum.transJctOutAllPStaticIn, "psia"),
        Tuple.Create("Static Pressure Out", transJctOutEnum.transJctOutAllPStaticOut, "psia"),
        Tuple.Create("Stagnation Pressure In", transJctOutEnum.transJctOutAllPStagIn, "psia"),
        Tuple.Create("Static Temperature In", transJctOutEnum.transJctOutAllTempStaticIn, "deg. F"),
        Tuple.Create("Mass Flow Rate In", transJctOutEnum.transJctOutAllMdotIn, "lbm/sec"),
        Tuple.Create("Velocity In", transJctOutEnum.transJctOutAllVelocityIn, "feet/sec")}

    ''' <summary>
    ''' Checked items give the flow path in list order, and item index i maps to PipeObj(i + 1).
    ''' PlotProfile sends their pipe Numbers, not these indexes, to SetPipes.
    ''' </summary>
    Friend ReadOnly lstPipes As New CheckedListBox With {.CheckOnClick = True, .Height = 90}
    Friend ReadOnly cboParam As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly cboUnits As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly chkMax As New CheckBox With {.Text = "Maximum", .Checked = True}
    Friend ReadOnly chkMin As New CheckBox With {.Text = "Minimum", .Checked = True}
    Friend ReadOnly chkSteady As New CheckBox With {.Text = "Steady (initial)", .Checked = True}
    Friend ReadOnly chkStep As New CheckBox With {.Text = "Time step (seconds):", .AutoSize = True}
    ''' <summary>
    ''' OpenOutputFile sets Minimum, Maximum and Increment from the open output file. The animation
    ''' timer writes here too, so the box shows the frame's time.
    ''' </summary>
    Friend ReadOnly nudTime As New NumericUpDown With {.DecimalPlaces = 4, .Width = 90}
    Friend ReadOnly chkAlerts As New CheckBox With {.Text = "Design alert limits", .Checked = True, .AutoSize = True}
    Private WithEvents btnPlot As New Button With {.Text = "Plot Profile", .Width = 110}
    Private WithEvents btnAnimate As New Button With {.Text = "Animate", .Width = 110}
    Friend ReadOnly cboHistPipe As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Only the NumericUpDown defaults bound this box. PlotPipeHistory clamps its value to the
    ''' chosen pipe's NSections.
    ''' </summary>
    Friend ReadOnly nudSection As New NumericUpDown With {.Width = 60}
    Private WithEvents btnPipeHistory As New Button With {.Text = "Pipe Section History", .Width = 220}
    Friend ReadOnly cboHistJct As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly cboJctParam As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents btnJctHistory As New Button With {.Text = "Junction History", .Width = 220}
    Friend ReadOnly lblStatus As New Label With {.AutoSize = False, .Width = 230, .Height = 110}
    ''' <summary>
    ''' Each 100 ms tick draws one animation frame. PlotHistory and the Plot button stop the timer
    ''' before they redraw the chart.
    ''' </summary>
    Private WithEvents AnimationTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' Index of the stored step shown in the animation, counted from 0. It moves by the file's
    ''' output frequency on each tick.
    ''' </summary>
    Private AnimationStep As Integer

    Friend Sub New()
        Dim Side As New FlowLayoutPanel With {.Dock = DockStyle.Left, .Width = 250, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        ' Sets every list and combo to 230 wide, so they fit inside the 250-wide side panel with
        ' room for its scroll bar.
        For Each C As Control In {lstPipes, cboParam, cboUnits, cboHistPipe, cboHistJct, cboJctParam}
            C.Width = 230
        Next
        Side.Controls.Add(New Label With {.Text = "Flow path (pipes in path order):", .AutoSize = True})
        Side.Controls.AddRange({lstPipes, New Label With {.Text = "Parameter:", .AutoSize = True}, cboParam, cboUnits, chkMax, chkMin, chkSteady, chkStep, nudTime, chkAlerts, btnPlot, btnAnimate})
        Side.Controls.AddRange({New Label With {.Text = "Time history of pipe, section:", .AutoSize = True}, cboHistPipe, nudSection, btnPipeHistory})
        Side.Controls.AddRange({New Label With {.Text = "Time history of junction:", .AutoSize = True}, cboHistJct, cboJctParam, btnJctHistory, lblStatus})
        Controls.Add(GRA_Data)
        Controls.Add(Side)
        ' cboParam lists all Parameters first and then the SteadyParameters. FillUnits,
        ' PlotProfile and PlotPipeHistory rely on this order: any index >= Parameters.Length is a
        ' steady-results entry at index minus Parameters.Length.
        For Each P In Parameters
            cboParam.Items.Add(P.Item1)
        Next
        For Each P In SteadyParameters
            cboParam.Items.Add(P.Item1)
        Next
        For Each P In JctParameters
            cboJctParam.Items.Add(P.Item1)
        Next
        ' The handler is attached before SelectedIndex is set to 0, so that assignment fires
        ' FillUnits and the units list is filled before the first plot.
        AddHandler cboParam.SelectedIndexChanged, Sub() FillUnits()
        cboParam.SelectedIndex = 0
        cboJctParam.SelectedIndex = 0
        For i As Integer = 1 To MaxPipeIndex
            ' Every pipe starts checked, so the opening profile runs along all pipes in model
            ' order. If they do not join end to end, SetPipes fails and the status asks for a
            ' path.
            lstPipes.Items.Add("P" & PipeObj(i).Number & " " & PipeObj(i).Name, True)
            cboHistPipe.Items.Add("P" & PipeObj(i).Number & " " & PipeObj(i).Name)
        Next
        For j As Integer = 1 To MaxJctIndex
            cboHistJct.Items.Add("J" & JctObj(j).Number & " " & JctObj(j).Name)
        Next
        ' Guards models with no pipes or junctions, because setting SelectedIndex 0 on an empty
        ' combo would throw.
        If cboHistPipe.Items.Count > 0 Then cboHistPipe.SelectedIndex = 0
        If cboHistJct.Items.Count > 0 Then cboHistJct.SelectedIndex = 0
        ' Must run before PlotProfile below, since the GraphTransient calls made there work on
        ' this control through FRMGraph.
        GraphGrTransObj.FRMGraph = Me
        ' With an output file the window opens on the profile along all the pipes (when they form a path).
        PlotProfile(False, 0)
    End Sub

    ''' <summary>The profile parameter's units in the units list.</summary>
    Private Sub FillUnits()
        cboUnits.Items.Clear()
        ' Maps the combined index back to its table. With 12 Parameters, index 13 gives
        ' SteadyParameters(1), the steady temperature units. Math.Max turns a SelectedIndex of -1
        ' into the first transient parameter.
        cboUnits.Items.AddRange(If(cboParam.SelectedIndex >= Parameters.Length, SteadyParameters(cboParam.SelectedIndex - Parameters.Length).Item3, Parameters(Math.Max(cboParam.SelectedIndex, 0)).Item3))
        ' Every units array has at least one entry (Mach and Reynolds have ""), so index 0 always
        ' exists and becomes the default unit.
        cboUnits.SelectedIndex = 0
    End Sub

    Private Sub ShowStatus(ByVal Text As String)
        lblStatus.Text = Text
    End Sub

    ''' <summary>Opens the active scenario's transient output file; False (with the graph emptied) when there is none.</summary>
    Private Function OpenOutputFile() As Boolean
        TransOutFile.OpenFile()
        If TransOutFile.FileIsOpen Then
            ' Changing Minimum and Maximum makes the NumericUpDown clamp its current Value into
            ' the new range, so a time left from another file cannot stay out of range.
            nudTime.Minimum = CDec(TransOutFile.GetStartTimeSecondsForData)
            ' The last stored time is start + steps × step. For example, start 0, 1000 steps of
            ' 0.001 s gives a maximum of 1.0 s.
            nudTime.Maximum = CDec(TransOutFile.GetStartTimeSecondsForData + TransOutFile.GetNumberOfTimeSteps * TransOutFile.GetTimeStepSecondsForData)
            ' The spinner moves by the stored spacing, step length × output frequency. For
            ' example, 0.001 s × 10 gives 0.01 s per click, the same spacing the animation uses.
            nudTime.Increment = CDec(TransOutFile.GetTimeStepSecondsForData * TransOutFile.GetFrequencyForData)
            Return True
        End If
        ' Without a file, the old series are removed, so a graph from an earlier run is not left
        ' on screen.
        GRA_Data.Series.Clear()
        GRA_Data.Invalidate()
        Return False
    End Function

#Region "Chart helpers GraphTransient calls"

    ''' <summary>The primary Y axis.</summary>
    Friend ReadOnly Property GraphAxisY As SwiftPlotDiagramAxisY
        Get
            Return GRA_Data.Diagram.AxisY
        End Get
    End Property

    ''' <summary>The secondary Y axis (on the chart once GraphAxisY2AddSwift has put it there).</summary>
    Friend ReadOnly Property GraphAxisY2 As SwiftPlotDiagramSecondaryAxisY
        Get
            Return SecondaryAxisY
        End Get
    End Property

    ''' <summary>Puts the secondary Y axis on the chart (once) and returns it.</summary>
    Friend Function GraphAxisY2AddSwift() As SwiftPlotDiagramSecondaryAxisY
        ' The Contains check lets GraphTransient call this on every plot without adding the same
        ' secondary axis twice.
        If Not GRA_Data.Diagram.SecondaryAxesY.Contains(SecondaryAxisY) Then GRA_Data.Diagram.SecondaryAxesY.Add(SecondaryAxisY)
        Return SecondaryAxisY
    End Function

    ''' <summary>A new line series on the primary Y axis.</summary>
    Friend Function GraphSeriesSwiftNew() As Series
        ' The series is only created here. The caller adds it to GRA_Data.Series, as PlotHistory
        ' does after adding its points.
        Return New Series With {.View = New SwiftPlotSeriesView}
    End Function

    ''' <summary>Adds the point (X, Y); a Y that is not a number leaves a gap when ShowGaps.</summary>
    Friend Sub GraphSeriesAddPoint(ByVal ChartSeries As Series, ByVal X As Single, ByVal Y As Single, ByVal ShowGaps As Boolean)
        ' With ShowGaps False, a NaN Y is skipped and the line joins its neighbours. With ShowGaps
        ' True the NaN point is added, which breaks the line there. PlotHistory passes True.
        If Single.IsNaN(Y) And Not ShowGaps Then Return
        ChartSeries.Points.Add(New SeriesPoint(X, Y))
    End Sub

    ''' <summary>The Y axis fits its data again with automatic grid lines.</summary>
    Friend Sub GraphSetMinMaxReset(ByVal Chart As ChartControl)
        ' Turning Auto on again undoes any fixed range from SetupMaxMinScale. Histories and steady
        ' profiles then fit their own data.
        Chart.Diagram.AxisY.WholeRange.Auto = True
        Chart.Diagram.AxisY.NumericScaleOptions.AutoGrid = True
        Chart.Invalidate()
    End Sub

    ''' <summary>Grid lines every Increment on the axis.</summary>
    Friend Sub GraphSetTicks(ByVal Chart As ChartControl, ByVal Area As GraphAreaEnum, ByVal Axis As GraphAxisXYEnum, ByVal Increment As Double)
        ' Any Axis value other than GraphAxisX sets the Y axis.
        Dim Options As NumericScaleOptions = If(Axis = GraphAxisXYEnum.GraphAxisX, Chart.Diagram.AxisX.NumericScaleOptions, Chart.Diagram.AxisY.NumericScaleOptions)
        ' An Increment of zero or less returns the axis to automatic grid spacing. GridSpacing is
        ' only written for a positive Increment.
        Options.AutoGrid = Increment <= 0
        If Increment > 0 Then Options.GridSpacing = Increment
        Chart.Invalidate()
    End Sub

#End Region

#Region "Profile"

    Private Sub btnPlot_Click(sender As Object, e As EventArgs) Handles btnPlot.Click
        ' The timer is stopped first, so its ticks do not keep moving a step line on the plot that
        ' is about to be rebuilt.
        AnimationTimer.Stop()
        btnAnimate.Text = "Animate"
        PlotProfile(chkStep.Checked, CSng(nudTime.Value))
    End Sub

    ''' <summary>
    ''' Plots the profile along the checked pipes: GraphTransient.SetupGraph, PlotProfile (which
    ''' fills the points and calls LoadChart) and SetupMaxMinScale. WithStep adds the line of the
    ''' stored step nearest Time. A steady-results parameter is drawn by SetupGraphSteady and
    ''' PlotProfileSteady instead: its steady line and design-alert limits, on an axis fitted to them.
    ''' False when nothing could be plotted (the reason is shown).
    ''' </summary>
    Friend Function PlotProfile(ByVal WithStep As Boolean, ByVal Time As Single) As Boolean
        If Not OpenOutputFile() Then
            ShowStatus("There is no transient output file for this model. Run the transient (Analysis > Run Transient) first.")
            Return False
        End If
        ' Pipe Numbers in checked order. SetPipes receives these, and the status text lists them
        ' as P-numbers.
        Dim Tags As New List(Of Integer)
        For Each i As Integer In lstPipes.CheckedIndices
            Tags.Add(PipeObj(i + 1).Number)
        Next
        Dim SteadyResults As Boolean = cboParam.SelectedIndex >= Parameters.Length
        Dim ParamName As String = cboParam.Text
        ' Index 0 of Lines and Names is a placeholder, so the real lines run from 1 to Count - 1,
        ' matching NumProfilePlots and ProfileFlowPathIndexForPlot. For example, Max, Min and
        ' Steady plus alerts give Count 6 and five plots.
        Dim Lines As New List(Of paramValEnum) From {paramValEnum.paramValMax}
        Dim Names As New List(Of String) From {""}
        ' A steady-results parameter drops Maximum, Minimum and the time-step line. Its Steady
        ' line is added whether or not chkSteady is ticked.
        If chkMax.Checked And Not SteadyResults Then Lines.Add(paramValEnum.paramValMax) : Names.Add("Maximum")
        If chkMin.Checked And Not SteadyResults Then Lines.Add(paramValEnum.paramValMin) : Names.Add("Minimum")
        If chkSteady.Checked Or SteadyResults Then Lines.Add(paramValEnum.paramValSteadyState) : Names.Add("Steady")
        If WithStep And Not SteadyResults Then Lines.Add(paramValEnum.paramValAnimateOutfile) : Names.Add("Time step")
        If chkAlerts.Checked Then
            Lines.Add(paramValEnum.paramValDesignAlertMax) : Names.Add("Design alert max")
            Lines.Add(paramValEnum.paramValDesignAlertMin) : Names.Add("Design alert min")
        End If
        With GraphGrTransObj
            .ClearProfileFlowPaths()
            .AddProfileFlowPath()
            ' A path that SetPipes rejects empties the chart, so no earlier profile stays on
            ' screen behind the message.
            If Not .ProfileFlowPaths(1).SetPipes(Tags) Then
                GRA_Data.Series.Clear()
                GRA_Data.Invalidate()
                ShowStatus("Check pipes that join end to end, in path order.")
                Return False
            End If
            ' Only the placeholder is left, so there is no line to plot. A steady-results
            ' parameter always carries its Steady line and never stops here.
            If Lines.Count = 1 Then
                ShowStatus("Check at least one line to plot.")
                Return False
            End If
            If SteadyResults Then
                .SetupGraphSteady(SteadyParameters(cboParam.SelectedIndex - Parameters.Length).Item2, "feet", cboUnits.Text, False)
            Else
                .SetupGraph(Parameters(cboParam.SelectedIndex).Item2, "feet", cboUnits.Text, False)
            End If
            .SetupGraph(CType(-1, transFilePipeEnum), "", "", True)
            .ProfilePlots = Lines
            ' A single group with a single flow path, index 1: every plot line is drawn along that
            ' path.
            .ProfileGroups = New List(Of Integer) From {1}
            .NumProfilePlots = Lines.Count - 1
            For i As Integer = 1 To .NumProfilePlots
                .ProfileFlowPathIndexForPlot(i) = 1
            Next
            .ProfilePlotMaxDesignAlert = chkAlerts.Checked
            .ProfilePlotMinDesignAlert = chkAlerts.Checked
            .AnimationPlots.Clear()
            ' The point count is taken from the path with the most points, after SetPipes has
            ' built the path.
            .NumProfilePoints = .GetMaxPointsInAnyProfileFlowPath(0)
            .SetupProfileOffsets()
            Dim Alerts(3) As String
            ' Auto range is turned on before the points are added, so the axis does not keep the
            ' range of the last plot while they go in.
            GraphAxisY.WholeRange.Auto = True
            If SteadyResults Then .PlotProfileSteady(Time, -1, True, Alerts, 0, False) Else .PlotProfile(Time, -1, True, Alerts, 0, False)
            ' Series are named in creation order against Lines(1..), on the basis that
            ' GraphTransient adds one series per line in that order. Math.Min stops at whichever
            ' list is shorter.
            For i As Integer = 1 To Math.Min(Names.Count - 1, GRA_Data.Series.Count)
                GRA_Data.Series(i - 1).Name = Names(i)
                If Lines(i) = paramValEnum.paramValDesignAlertMax Or Lines(i) = paramValEnum.paramValDesignAlertMin Then GRA_Data.Series(i - 1).View.Color = Color.Gray
            Next
            ' Steady profiles fit the axis to their own points. Transient profiles get the scale
            ' SetupMaxMinScale works out.
            If SteadyResults Then GraphSetMinMaxReset(GRA_Data) Else .SetupMaxMinScale(GRA_Data, ProfilePlotTypeEnum.pDS_PlotProfile)
        End With
        GRA_Data.Diagram.AxisX.Title.Text = "Length along path (feet)"
        ' Unitless parameters such as Mach and Reynolds get a bare title, with no empty "()".
        GRA_Data.Diagram.AxisY.Title.Text = ParamName & If(cboUnits.Text = "", "", " (" & cboUnits.Text & ")")
        ' Old junction lines are removed first. Otherwise each replot would stack another set on
        ' the X axis.
        GRA_Data.Diagram.AxisX.ConstantLines.Clear()
        For Each Label As JunctionLabelData In JunctionLabels
            GRA_Data.Diagram.AxisX.ConstantLines.Add(New ConstantLine("J" & JctObj(CInt(Label.JctIndex)).Number, Label.XValue))
        Next
        Dim Status As String = ParamName & " along " & String.Join(", ", Tags.Select(Function(T) "P" & T))
        ' Reports the time of the stored step actually drawn, not the time that was asked for. For
        ' example, start 0, step 0.001 s and a nearest step of 12 give "0.012 s".
        If WithStep Then Status &= " at " & (TransOutFile.GetStartTimeSecondsForData + TransOutFile.GetNearestTimeStepInFile(Time) * TransOutFile.GetTimeStepSecondsForData).ToString("0.####") & " s"
        For Each S As Series In GRA_Data.Series
            ' A gray (design-alert) series is named in the status only if it has at least one
            ' point that is a number. A gray series made only of NaN points is not listed.
            If S.View.Color = Color.Gray AndAlso S.Points.Any(Function(P) Not Double.IsNaN(P.Values(0))) Then Status &= "; " & S.Name & " (gray)"
        Next
        ShowStatus(Status)
        GRA_Data.Invalidate()
        Return True
    End Function

    Private Sub btnAnimate_Click(sender As Object, e As EventArgs) Handles btnAnimate.Click
        ' The same button toggles the animation: a second click while it runs stops it and
        ' restores the caption.
        If AnimationTimer.Enabled Then
            AnimationTimer.Stop()
            btnAnimate.Text = "Animate"
            Return
        End If
        ' Animation starts from the file's first stored time, with the time-step line included. If
        ' the plot cannot be made, no timer is started.
        If Not PlotProfile(True, TransOutFile.GetStartTimeSecondsForData) Then Return
        AnimationStep = 0
        btnAnimate.Text = "Stop"
        AnimationTimer.Start()
    End Sub

    ''' <summary>One animation frame: the time-step line moves on by the file's output frequency; the other lines stay.</summary>
    Private Sub AnimationTimer_Tick(sender As Object, e As EventArgs) Handles AnimationTimer.Tick
        ' Frames advance by the output frequency. For example, a frequency of 5 with 100 steps
        ' draws frames 5, 10, … 100; frame 105 is past the last step and stops the timer.
        AnimationStep += TransOutFile.GetFrequencyForData
        ' The file test stops the animation if the output file has been closed while the timer
        ' runs.
        If Not TransOutFile.FileIsOpen OrElse AnimationStep > TransOutFile.GetNumberOfTimeSteps Then
            AnimationTimer.Stop()
            btnAnimate.Text = "Animate"
            Return
        End If
        ' Redraws using the flow path and lines set up by the last PlotProfile call. Only the step
        ' index changes between frames.
        GraphGrTransObj.PlotProfile(0, AnimationStep, False)
        ' Math.Min keeps the value within nudTime.Maximum, because assigning a NumericUpDown value
        ' above Maximum throws.
        nudTime.Value = Math.Min(nudTime.Maximum, CDec(TransOutFile.GetStartTimeSecondsForData + AnimationStep * TransOutFile.GetTimeStepSecondsForData))
        ShowStatus("Animation: " & nudTime.Value.ToString("0.####") & " s")
        GRA_Data.Invalidate()
    End Sub

#End Region

#Region "Time histories"

    ''' <summary>Draws one time history: Values(1..NumPoints) against Times(1..NumPoints).</summary>
    Private Sub PlotHistory(ByVal Name As String, ByVal NumPoints As Long, ByVal Values() As Single, ByVal Times() As Single, ByVal YTitle As String)
        ' The series are replaced below, so a running animation is stopped first, because it would
        ' otherwise keep drawing a profile frame over the history.
        AnimationTimer.Stop()
        btnAnimate.Text = "Animate"
        GRA_Data.Series.Clear()
        GRA_Data.Diagram.AxisX.ConstantLines.Clear()
        ' A time axis has no junction positions, so junction lines and labels from a profile are
        ' dropped.
        JunctionLabels.Clear()
        Dim History As Series = GraphSeriesSwiftNew()
        History.Name = Name
        ' Values and Times are read from element 1 onward; element 0 is not plotted. NaN values
        ' leave gaps in the line, because ShowGaps is True.
        For i As Integer = 1 To CInt(NumPoints)
            GraphSeriesAddPoint(History, Times(i), Values(i), True)
        Next
        GRA_Data.Series.Add(History)
        GraphSetMinMaxReset(GRA_Data)
        GRA_Data.Diagram.AxisX.Title.Text = "Time (seconds)"
        GRA_Data.Diagram.AxisY.Title.Text = YTitle
        ShowStatus(Name & ": " & NumPoints & " stored steps")
        GRA_Data.Invalidate()
    End Sub

    ''' <summary>The chosen profile parameter at the chosen section of the chosen pipe, every stored step (TransientOutputFile.GetRangePipeXStreamValues).</summary>
    Friend Sub PlotPipeHistory()
        ' A model with no pipes gives SelectedIndex -1 and ends here with the same message as a
        ' missing output file.
        If Not OpenOutputFile() OrElse cboHistPipe.SelectedIndex < 0 Then
            ShowStatus("There is no transient output file for this model. Run the transient (Analysis > Run Transient) first.")
            Return
        End If
        ' Only the transient Parameters are stored per step, so a steady-results selection in the
        ' shared cboParam is refused.
        If cboParam.SelectedIndex >= Parameters.Length Then
            ShowStatus("A steady result has no time history: pick a transient parameter.")
            Return
        End If
        Dim Pipe As Pipe_Cls = PipeObj(cboHistPipe.SelectedIndex + 1)
        Dim Param As Tuple(Of String, transFilePipeEnum, String()) = Parameters(cboParam.SelectedIndex)
        ' Clamps the section to the pipe's section count. For example, a requested section 50 on a
        ' pipe with 20 sections plots section 20.
        Dim Section As Long = CLng(Math.Min(nudSection.Value, Pipe.NSections))
        Dim NumPoints As Long, Values() As Single = Nothing, Times() As Single = Nothing
        ' Asks for steps 0 through the last stored step in the units chosen for the profile
        ' parameter. The flag after the units is True when that parameter has no unit.
        TransOutFile.GetRangePipeXStreamValues(Param.Item2, Pipe.Number, Section, NumPoints, Values, 0, -1, 0, TransOutFile.GetNumberOfTimeSteps, cboUnits.Text, cboUnits.Text = "", True, Times)
        PlotHistory("P" & Pipe.Number & " section " & Section & " " & Param.Item1, NumPoints, Values, Times, Param.Item1 & If(cboUnits.Text = "", "", " (" & cboUnits.Text & ")"))
    End Sub

    ''' <summary>The chosen junction parameter of the chosen junction, every stored step (TransientOutputFile.GetRangeJunctionXStreamValues).</summary>
    Friend Sub PlotJunctionHistory()
        If Not OpenOutputFile() OrElse cboHistJct.SelectedIndex < 0 Then
            ShowStatus("There is no transient output file for this model. Run the transient (Analysis > Run Transient) first.")
            Return
        End If
        Dim Jct As JunctionCommon = JctObj(cboHistJct.SelectedIndex + 1)
        Dim Param As Tuple(Of String, transJctOutEnum, String) = JctParameters(cboJctParam.SelectedIndex)
        Dim NumPoints As Long, Values() As Single = Nothing, Times() As Single = Nothing
        ' Junction values use the fixed unit listed with each JctParameters entry. The profile
        ' units box does not affect them.
        TransOutFile.GetRangeJunctionXStreamValues(Param.Item2, Jct.Number, NumPoints, Values, 0, -1, 0, TransOutFile.GetNumberOfTimeSteps, Param.Item3, False, True, Times)
        PlotHistory("J" & Jct.Number & " " & Param.Item1, NumPoints, Values, Times, Param.Item1 & " (" & Param.Item3 & ")")
    End Sub

    Private Sub btnPipeHistory_Click(sender As Object, e As EventArgs) Handles btnPipeHistory.Click
        PlotPipeHistory()
    End Sub

    Private Sub btnJctHistory_Click(sender As Object, e As EventArgs) Handles btnJctHistory.Click
        PlotJunctionHistory()
    End Sub

#End Region

End Class
