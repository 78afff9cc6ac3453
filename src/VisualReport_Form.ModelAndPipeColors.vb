' Colours the pipes of a drawn network by transient output values, and drives the slider and the
' step and time boxes that choose which time step is shown. LoadModel rebuilds the drawing from
' the model's pipes and junctions and reads the step count and time step from the output file.
' ShowVisualOutput then sets the colour scale and legend, and DiagramVRRefresh chooses between
' per-step colouring (CalculatePipeValuesAnimate) and whole-run maximum or minimum colouring
' (CalculatePipeValuesForMaxOrMin). Each colouring pass opens the transient output file, builds
' one ColorBlend per pipe from its section values, and closes the file in Finally. The slider,
' step box and time box all lead to PipeAnimationCurrentStep, and the TBStepMousedown and
' ManualEdit flags separate dragging and typing from the program's own updates.
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports EGIS.ShapeFileLib
Imports DevExpress.XtraBars.Docking
Imports System.Math
Imports System.Drawing.Drawing2D

Partial Friend Class VisualReport_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True from mouse down to mouse up on the step slider. While it is set, slider changes only
    ''' update PipeAnimationCurrentStep, and recolouring waits for mouse up.
    ''' </summary>
    Private TBStepMousedown As Boolean
    ''' <summary>
    ''' Set by a key press that the step or time editor accepts. The step and time change handlers
    ''' act only while it is True, and they clear it afterwards, so values written by code are not
    ''' taken as typed input.
    ''' </summary>
    Private ManualEdit As Boolean

    Friend WithEvents DiagramVR As RENVEVIADiagram
    Friend WithEvents TXT_Time As DevExpress.XtraBars.BarEditItem
    Friend WithEvents TXT_Step As DevExpress.XtraBars.BarEditItem
    ''' <summary>
    ''' The slider item; SetStep clamps it to the Minimum and Maximum of
    ''' RepositoryItemZoomTrackBar3, whose range LoadModel sets.
    ''' </summary>
    Friend WithEvents TB_Step As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemZoomTrackBar3 As RepositoryItemZoomTrackBar

    ''' <summary>
    ''' Sets the unit conversion factors from system units.
    ''' </summary>
    ''' <param name="OutputParameter">output parameter type.</param>
    ''' <param name="ConverToUnits">unit to convert from system units.</param>
    ''' <param name="FactorY">slope of the line.</param>
    ''' <param name="OffsetY">offset with respect to zero.</param>
    ''' <remarks>y = factor * x + offset</remarks>
    Friend Sub SetUnitConversionFactors(ByVal OutputParameter As transFilePipeEnum, ByVal ConverToUnits As String, ByRef FactorY As Single, ByRef OffsetY As Single)

        Dim SystemPressUnit As String
        Dim ConvPressOffset As Single

        ' Only gauge pressures and temperatures set an offset; every other case gives a pure
        ' scale, y = FactorY * x.
        OffsetY = 0

        ' A parameter not listed here leaves FactorY as the caller passed it, with OffsetY 0.
        Select Case OutputParameter
            Case transFilePipeEnum.transFilePipePressureStag, transFilePipeEnum.transFilePipePressureStatic
                ' Absolute target units need a factor only: the number of target units in one
                ' psia.
                If IsPressAbsolute(ConverToUnits) Then
                    FactorY = ConvertPressure(1.0, "psia", ConverToUnits, -1)
                Else
                    ' Gauge target units: CnvToAbsPress reports, for a value of 1.0, the matching
                    ' absolute unit and an offset. FactorY then converts psia into that absolute
                    ' unit, and OffsetY is formed from the returned offset.
                    Call CnvToAbsPress(1.0, ConverToUnits, ConvPressOffset, SystemPressUnit)
                    FactorY = ConvertPressure(1.0, "psia", SystemPressUnit, -1)
                    OffsetY = 1.0 - ConvPressOffset
                End If
            ' Heads, elevations and liquid heights are all lengths held in feet, so they share one
            ' factor.
            Case transFilePipeEnum.transFilePipeEGL, transFilePipeEnum.transFilePipeHGL, transFilePipeEnum.transFilePipeElevation, transFilePipeEnum.transFilePipeLiquidHeight, transFilePipeEnum.transFilePipeLiquidElevation
                FactorY = Convert_From_Feet(ConverToUnits)
            Case transFilePipeEnum.transFilePipeMassFlow, transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeMassFlowDown
                FactorY = Convert_from_lbm_s(ConverToUnits, -1, -1, -1)
            Case transFilePipeEnum.transFilePipeMassFlowIntegrated, transFilePipeEnum.transFilePipeMassFlowUpIntegrated, transFilePipeEnum.transFilePipeMassFlowDownIntegrated
                FactorY = Convert_From_lbm(ConverToUnits)
            Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeVolFlowUp, transFilePipeEnum.transFilePipeVolFlowDown
                FactorY = Convert_From_CFS(ConverToUnits)
            Case transFilePipeEnum.transFilePipeVolFlowIntegrated, transFilePipeEnum.transFilePipeVolFlowUpIntegrated, transFilePipeEnum.transFilePipeVolFlowDownIntegrated
                FactorY = Convert_From_Feet_Cubed(ConverToUnits)
            Case transFilePipeEnum.transFilePipeVelocity, transFilePipeEnum.transFilePipeVelocityUp, transFilePipeEnum.transFilePipeVelocityDown
                FactorY = Convert_From_FPS(ConverToUnits)
            Case transFilePipeEnum.transFilePipeVaporVolume
                FactorY = Convert_From_Feet_Cubed(ConverToUnits)
            Case transFilePipeEnum.transFilePctLiquidFull
                FactorY = Convert_From_decimal(ConverToUnits)
            ' Station, VmVsm and friction factor are shown as stored (factor 1).
            Case transFilePipeEnum.transFileLiquidStation
                FactorY = 1
            Case transFilePipeEnum.transFilePipeVmVsm
                FactorY = 1
            Case transFilePipeEnum.transFilePipeIm
                FactorY = Convert_From_FtPerFt(ConverToUnits)
            Case transFilePipeEnum.transFilePipeFFactor
                FactorY = 1
            Case transFilePipeEnum.transFilePipeTemperature, transFilePipeEnum.transFilePipeTemperatureStag, transFilePipeEnum.transFilePipeTemperatureSaturation, transFilePipeEnum.transFilePipeTemperatureInnerSurface, transFilePipeEnum.transFilePipeTemperatureOuterSurface
                ' Temperatures need both a slope and an offset, and both are filled by this call.
                Call GetTemperatureConversionConstants(ConverToUnits, FactorY, OffsetY)
            Case transFilePipeEnum.transFilePipeTemperatureSuperheat
                ' Superheat is a temperature difference, so it takes a delta factor and keeps
                ' OffsetY at 0.
                FactorY = Convert_From_DeltaRankine(ConverToUnits)
            Case transFilePipeEnum.transFilePipeDynamicViscosity
                FactorY = Convert_From_lbm_p_sec_ft(ConverToUnits)
        End Select

    End Sub

    ''' <summary>
    ''' Refuses any slider value that is not a multiple of SmallChange, so the thumb only lands on
    ''' steps the animation reaches. For example, with SmallChange 5, 10 is accepted and 12 is
    ''' cancelled.
    ''' </summary>
    Private Sub RepositoryItemZoomTrackBar3_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles RepositoryItemZoomTrackBar3.EditValueChanging
        ' The sender is the track bar editor built from this repository item, so its Properties
        ' carry the SmallChange that LoadModel set.
        Dim Zoom_Slider As TrackBarControl = TryCast(sender, TrackBarControl)
        Dim NewValue As Integer = Convert.ToInt32(e.NewValue)
        e.Cancel = NewValue Mod Zoom_Slider.Properties.SmallChange <> 0
    End Sub

    Private Sub RepositoryItemZoomTrackBar3_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles RepositoryItemZoomTrackBar3.MouseDown
        ' Marks the start of a drag so that TB_Step_EditValueChanged only tracks the step number
        ' until release.
        TBStepMousedown = True
    End Sub

    Private Sub TB_Step_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TB_Step.EditValueChanged
        ' While dragging, colours are not recomputed, because each CalculatePipeValuesAnimate call
        ' opens and reads the output file. When the value is set by code (SetStep), the flag is
        ' False and nothing happens here.
        If TBStepMousedown = True Then
            PipeAnimationCurrentStep = CLng(TB_Step.EditValue)
        End If
    End Sub

    Private Sub RepositoryItemZoomTrackBar3_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles RepositoryItemZoomTrackBar3.MouseUp
        ' The flag is cleared first, then the final slider value becomes the current step and the
        ' pipes are recoloured once.
        TBStepMousedown = False
        PipeAnimationCurrentStep = CLng(TB_Step.EditValue)
        CalculatePipeValuesAnimate(PipeAnimationCurrentStep)
    End Sub

    Public Sub DiagramVRRefresh()
        ' Absolute and Relative colour one time step; Maximum and Minimum colour the whole-run
        ' extreme. Any other type leaves the existing blends, and Invalidate repaints either way.
        Select Case Graphics.VisualOutput.AnimateDataType
            Case PipeAnimationTypeEnum.Absolute, PipeAnimationTypeEnum.Relative
                CalculatePipeValuesAnimate(PipeAnimationCurrentStep)
            Case PipeAnimationTypeEnum.Maximum, PipeAnimationTypeEnum.Minimum
                CalculatePipeValuesForMaxOrMin()
        End Select
        DiagramVR.Invalidate()
    End Sub

    ''' <summary>
    ''' Draws the open model on the report, each pipe as its VRObject: along the points the model
    ''' gives it, else straight between its junctions (JunctionPlaces). Then the step slider spans
    ''' the output file's time steps and the pipes are coloured (ShowVisualOutput). Without an
    ''' output file the report says so and draws nothing.
    ''' </summary>
    Friend Sub LoadModel()
        ' The check comes before the drawing is cleared, so a missing output file leaves the
        ' current drawing as it is.
        If Not CommonFiles.FileExists(ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath) Then
            ShowMessage("The model has no transient output: run the transient first (Analysis > Run Transient).", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        For Each Lay As Northwoods.Go.GoLayer In DiagramVR.Document.Layers
            ' ToList takes a snapshot of the layer, so removing objects does not change the
            ' collection being enumerated.
            For Each Obj As Northwoods.Go.GoObject In Lay.ToList
                Lay.Remove(Obj)
            Next
        Next
        ' LBL_ObjText gathers every label. Junction labels carry a positive tag J and pipe labels
        ' a negative tag -I, so the sign tells them apart.
        LBL_ObjText.Clear()
        Dim Places As Dictionary(Of Integer, PointF) = JunctionPlaces()
        For J As Integer = 1 To MaxJctIndex
            Dim Label As New AFTDiagramLabel With {.Text = "J" & JctObj(J).Number & " " & JctObj(J).Name, .Tag = J}
            ' Centres the label under the junction's place, 8 units below it.
            Label.Left = Places(J).X - Label.Width / 2
            Label.Top = Places(J).Y + 8
            LBL_ObjText.Add(Label)
            DiagramVR.Document.Add(Label)
        Next
        For I As Integer = 1 To MaxPipeIndex
            With PipeObj(I)
                ' A new view object per pipe, linked back to PipeObj(I) so that colouring can
                ' reach it through PipeObj(I).VRObject.
                .VRObject = New AFTView_Pipe("P" & .Number) With {.AFTPipe = PipeObj(I)}
                Dim Model As Northwoods.Go.GoStroke = .GoPipe.RealLink
                ' Two or more model points keep the pipe's bends. With fewer points, a straight
                ' segment is drawn only when both end junctions are known (index above 0).
                If Model.PointsCount >= 2 Then
                    For P As Integer = 0 To Model.PointsCount - 1
                        .VRObject.RealLink.AddPoint(Model.GetPoint(P))
                    Next
                ElseIf .UpstreamJctIndex > 0 AndAlso .DownstreamJctIndex > 0 Then
                    .VRObject.RealLink.AddPoint(Places(.UpstreamJctIndex))
                    .VRObject.RealLink.AddPoint(Places(.DownstreamJctIndex))
                End If
                ' A pipe still without two points keeps its new VRObject but gets no label and is
                ' not added to the drawing.
                If .VRObject.RealLink.PointsCount < 2 Then Continue For
                ' The label sits 4 units above the point GetPointOnLine gives for the first
                ' segment (points 0 and 1), centred horizontally on it.
                Dim Middle As PointF = GetPointOnLine(.VRObject.RealLink.GetPoint(0), .VRObject.RealLink.GetPoint(1), -1)
                .VRObject.AFTLabel.Left = Middle.X - .VRObject.AFTLabel.Width / 2
                .VRObject.AFTLabel.Top = Middle.Y - .VRObject.AFTLabel.Height - 4
                .VRObject.AFTLabel.Tag = -I
                LBL_ObjText.Add(.VRObject.AFTLabel)
                DiagramVR.Document.LinksLayer.Add(.VRObject)
            End With
        Next
        ContentExists = True
        SB_PipeInfo.Caption = MaxPipeIndex & " pipes"
        SB_JunctionInfo.Caption = MaxJctIndex & " junctions"
        GeneratePointsForPipeColoring()
        ' The run's step count and time step as the output file's header (just read) gives them,
        ' also for a file from an earlier session.
        TransientControl.TotalTimeSteps = TransOutFile.GetNumberOfTimeSteps
        TransientControl.TimeStepSeconds = TransOutFile.GetTimeStepSecondsForData
        ' The slider spans step 0 to the run's last step. SmallChange is Frequency but at least 1,
        ' which keeps the Mod test in EditValueChanging from using 0.
        RepositoryItemZoomTrackBar3.Maximum = TransientControl.TotalTimeSteps
        RepositoryItemZoomTrackBar3.SmallChange = Math.Max(1, TransientControl.Frequency)
        ' Stopped at step 0 before colouring, so the refresh inside ShowVisualOutput draws step 0.
        PipeAnimationMode = AnimationModeEnum.AnimationModeStop
        PipeAnimationCurrentStep = 0
        ShowStepOnBar(0)
        ShowVisualOutput()
        ' Reapplies the options of the layer the workspace is showing, if any, to this view.
        If FORMMDI.WorkspaceLayers.ShownLayer > 0 Then FORMMDI.WorkspaceLayers.ShowLayerOptionsFromVR(FORMMDI.WorkspaceLayers.ShownLayer)
        DiagramVR.RescaleToFit()
        ' The zoom box shows DocScale as a whole percent; for example, a scale of 0.75 shows 75.
        tb_ZoomGlobalTrack.EditValue = CInt(DiagramVR.DocScale * 100)
    End Sub

    ''' <summary>
    ''' Where each junction is drawn: the centre of its workspace icon when it has one, else a
    ''' plain layout, in columns by the number of pipes from the first junction of its part of the
    ''' network and in rows within a column.
    ''' </summary>
    Private Function JunctionPlaces() As Dictionary(Of Integer, PointF)
        ' Column holds each junction's breadth-first depth, in pipes from its search's start.
        ' NextRow holds the next free row of each column.
        Dim Places As New Dictionary(Of Integer, PointF)
        Dim Column As New Dictionary(Of Integer, Integer)
        Dim NextRow As New Dictionary(Of Integer, Integer)
        For First As Integer = 1 To MaxJctIndex
            ' A junction not yet reached starts a new breadth-first search at column 0, so each
            ' separate part of the network begins in the left column.
            If Column.ContainsKey(First) Then Continue For
            Dim Queue As New Queue(Of Integer)
            Column(First) = 0
            Queue.Enqueue(First)
            While Queue.Count > 0
                Dim J As Integer = Queue.Dequeue
                ' Every pipe is scanned for each dequeued junction, so the work grows with
                ' junctions times pipes.
                For I As Integer = 1 To MaxPipeIndex
                    With PipeObj(I)
                        ' For each pipe, this yields the other end when J is one of its ends and 0
                        ' otherwise. A pipe with both ends at J yields J, which is already placed.
                        For Each Other As Integer In {If(.UpstreamJctIndex = J, .DownstreamJctIndex, 0), If(.DownstreamJctIndex = J, .UpstreamJctIndex, 0)}
                            ' The first visit fixes the column, one more than the junction it is
                            ' reached from. Breadth-first order makes that the fewest pipes from
                            ' the start.
                            If Other > 0 AndAlso Not Column.ContainsKey(Other) Then
                                Column(Other) = Column(J) + 1
                                Queue.Enqueue(Other)
                            End If
                        Next
                    End With
                Next
                Dim Row As Integer = 0
                ' The row is the count of junctions already placed in this column. For example,
                ' the third junction in column 2 gets row 2, at (80 + 360, 80 + 220) = (440, 300).
                NextRow.TryGetValue(Column(J), Row)
                NextRow(Column(J)) = Row + 1
                Places(J) = New PointF(80 + 180 * Column(J), 80 + 110 * Row)
                Dim Icon As RectangleF = JctObj(J).GoJunction.Bounds
                ' A non-empty icon overrides the grid place with the icon's centre, but the grid
                ' row is still used up.
                If Not Icon.IsEmpty Then Places(J) = New PointF(Icon.X + Icon.Width / 2, Icon.Y + Icon.Height / 2)
            End While
        Next
        Return Places
    End Function

    ''' <summary>
    ''' Colours the pipes as Graphics.VisualOutput says: the colour scale spans the run's lowest to
    ''' highest value of the parameter (for changes from step 0, that range either way); the
    ''' animation bar shows for values at a step, the legend when its button is down.
    ''' </summary>
    Friend Sub ShowVisualOutput()
        With Graphics.VisualOutput
            ' The scale is set first because the legend and the colour refresh below both read
            ' AnimateScaleMin and AnimateScaleMax.
            SetAnimateScale()
            barAnimate.Visible = (.AnimateDataType = PipeAnimationTypeEnum.Absolute OrElse .AnimateDataType = PipeAnimationTypeEnum.Relative)
            SBR_Text.Caption = GetVisualOutputParameterName(.AnimateParameter) & " (" & .AnimateParameterUnits & "), " & .AnimateDataType.ToString
            ' Removing the legend first means that at most one copy is shown, and an unchecked
            ' legend button leaves it off.
            DiagramVR.Document.Remove(Legend)
            Legend.Colors = PipeAnimationColors
            Legend.Title = SBR_Text.Caption
            Legend.ScaleMin = .AnimateScaleMin
            Legend.ScaleMax = .AnimateScaleMax
            If FORMMenus.TB_VR_LEGEND.Checked Then
                Dim Drawing As RectangleF = DiagramVR.Document.Bounds
                ' Bounds are read after the old legend is removed, so the new one goes 30 units
                ' below the pipes and labels, at 220 by 52.
                Legend.Bounds = New RectangleF(Drawing.Left, Drawing.Bottom + 30, 220, 52)
                DiagramVR.Document.Add(Legend)
            End If
        End With
        DiagramVRRefresh()
    End Sub

    ''' <summary>The run's lowest and highest value of the parameter over all pipes, in its units, as the colour scale's ends.</summary>
    Private Sub SetAnimateScale()
        ' The ends start inverted so that any real value replaces them. If no pipe gives values,
        ' High stays below Low.
        Dim Low As Single = Single.MaxValue, High As Single = Single.MinValue
        Dim NumPts As Integer
        Dim Vals() As Single
        TransOutFile.OpenFile(False, -1, False, False)
        Try
            With Graphics.VisualOutput
                For PipeIndex As Integer = 1 To MaxPipeIndex
                    ' Parameter -1 at step 0 is used here only to learn the pipe's section count
                    ' NumPts. Pipes for which the call fails are skipped.
                    If Not TransOutFile.GetPipeWHValuesForEntirePipe(CType(-1, transFilePipeEnum), PipeObj(PipeIndex).Number, 0, NumPts, Vals, -1) Then Continue For
                    For I As Integer = 0 To NumPts - 1
                        ' For each section, the run's minimum and maximum come from the output
                        ' file's summary, already in the chosen units.
                        Low = Math.Min(Low, TransOutFile.GetMaxMinTransWHSummaryValue(.AnimateParameter, PipeObj(PipeIndex).Number, I, MaxMinEnum.MinFlag, .AnimateParameterUnits, False))
                        High = Math.Max(High, TransOutFile.GetMaxMinTransWHSummaryValue(.AnimateParameter, PipeObj(PipeIndex).Number, I, MaxMinEnum.MaxFlag, .AnimateParameterUnits, False))
                    Next
                Next
                ' With no values, the previous scale stays; Finally still closes the file.
                If High < Low Then Exit Sub
                ' For Relative, the scale becomes symmetric about zero with half-width equal to
                ' the run's range. For example, Low 20 and High 50 give -30 to 30.
                If .AnimateDataType = PipeAnimationTypeEnum.Relative Then
                    High -= Low
                    Low = -High
                End If
                .AnimateScaleMin = Low
                .AnimateScaleMax = High
            End With
        Finally
            TransOutFile.CloseFile(False)
        End Try
    End Sub

    ''' <summary>
    ''' Colours each enabled pipe by its whole-run maximum or minimum at each section, one colour
    ''' per section, spread evenly along the pipe.
    ''' </summary>
    Private Sub CalculatePipeValuesForMaxOrMin()

        Dim MaxOrMin As MaxMinEnum
        Dim NumPts As Integer
        Dim Vals() As Single

        Dim Colors() As Color
        Dim PercentsNorm() As Single
        Dim PercentInc As Single
        Dim Percent As Single
        Dim CBlend As ColorBlend

        ' Other data types return before the file is opened.
        If Graphics.VisualOutput.AnimateDataType = PipeAnimationTypeEnum.Maximum Then
            MaxOrMin = MaxMinEnum.MaxFlag
        ElseIf Graphics.VisualOutput.AnimateDataType = PipeAnimationTypeEnum.Minimum Then
            MaxOrMin = MaxMinEnum.MinFlag
        Else
            Exit Sub
        End If

        Call TransOutFile.OpenFile(False, -1, False, False)

        Try

            For PipeIndex As Integer = 1 To MaxPipeIndex

                ' AnimatePipeTagsDisabled holds pipe numbers. A disabled pipe keeps whatever blend
                ' it had before.
                If Graphics.VisualOutput.AnimatePipeTagsDisabled.Contains(PipeObj(PipeIndex).Number) Then
                    Continue For
                End If

                With PipeObj(PipeIndex)
                    ' This reads only the section count. A failure throws, and the empty Catch
                    ' below ends the loop, so this pipe and the ones after it keep their old
                    ' blends.
                    If Not TransOutFile.GetPipeWHValuesForEntirePipe(CType(-1, transFilePipeEnum), .Number, 0, NumPts, Vals, -1) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")
                End With
                Colors = New Color(NumPts - 1) {}
                PercentsNorm = New Single(NumPts - 1) {}
                ' Positions step by 1/(NumPts-1); for example, 5 sections give 0, 0.25, 0.5, 0.75
                ' and 1.
                PercentInc = 1 / (NumPts - 1)
                Percent = 0
                For I As Integer = 0 To (NumPts - 1)
                    Vals(I) = TransOutFile.GetMaxMinTransWHSummaryValue(Graphics.VisualOutput.AnimateParameter, PipeObj(PipeIndex).Number, I, MaxOrMin, Graphics.VisualOutput.AnimateParameterUnits, False)
                    ' Each section's colour is its value's place on the spectrum between the scale
                    ' ends that SetAnimateScale set.
                    Colors(I) = SelectColorFromSpectrum(FORMVisual.PipeAnimationColors, _
                                                        Vals(I), Graphics.VisualOutput.AnimateScaleMin, _
                                                        Graphics.VisualOutput.AnimateScaleMax)
                    PercentsNorm(I) = Percent
                    Percent = Percent + PercentInc
                Next

                CBlend = New ColorBlend()
                CBlend.Colors = Colors
                CBlend.Positions = PercentsNorm
                '//ColorBlend.Positions contains numbers from 0 to 1, but represent 0% to 100% or 0.0F to 1.0F
                If CBlend.Positions.Length > 0 Then CBlend.Positions(CBlend.Positions.Length - 1) = 1.0F
                PipeObj(PipeIndex).VRObject.ColorBlend = CBlend
            Next

        Catch ex As Exception

        Finally

            Call TransOutFile.CloseFile(False)

        End Try

    End Sub

    ''' <summary>
    ''' Colours each enabled pipe for one time step. Absolute shows the converted value at that
    ''' step. Relative shows that value minus the step-0 value of the same section, both in the
    ''' chosen units. The parameter hides the form's field of the same name.
    ''' </summary>
    Private Sub CalculatePipeValuesAnimate(ByVal PipeAnimationCurrentStep As Long)

        Dim GetPipeValuesForStep As Long = PipeAnimationCurrentStep
        Dim VRAnimateScale As Single = 1
        Dim VRAnimateOffset As Single = 0
        Dim ShouldAbsolute As Boolean = False

        Dim PipeIndiciesWithDisabledAnimation As New List(Of Integer)
        Dim PipeColorBlendDict As New Dictionary(Of Integer, ColorBlend)

        Call TransOutFile.OpenFile(False, -1, False, False)

        Try

            'Find pipe indexes to disable
            For Each PipeTag As Integer In Graphics.VisualOutput.AnimatePipeTagsDisabled
                ' Pipe numbers are turned into pipe indexes so that the loops below, which run
                ' over indexes, can skip disabled pipes.
                PipeIndiciesWithDisabledAnimation.Add(PipeIndexFromTag(PipeTag))
            Next

            'Pipe values will be relative, if there is a mode then all will be absolute
            Call FORMVisual.SetUnitConversionFactors(Graphics.VisualOutput.AnimateParameter, Graphics.VisualOutput.AnimateParameterUnits, VRAnimateScale, VRAnimateOffset)
            ' The comment below treats family 6 as pressures. Gauge pressure units then set
            ' ShouldAbsolute, so conversion goes through ConvertPressure with each section's
            ' ambient pressure instead of the linear factor.
            If IsUnitsInFamily(6, Graphics.VisualOutput.AnimateParameterUnits) Then
                'pressures
                If Not IsPressAbsolute(Graphics.VisualOutput.AnimateParameterUnits) Then
                    ShouldAbsolute = True
                End If
            End If

            ' Relative needs a step-0 reference per section, stored in VRAnimateSSVal before any
            ' step is coloured.
            If Graphics.VisualOutput.AnimateDataType = PipeAnimationTypeEnum.Relative Then

                For PipeIndex As Integer = 1 To MaxPipeIndex

                    If PipeIndiciesWithDisabledAnimation.Contains(PipeIndex) Then
                        Continue For
                    End If

                    'Calculate TransientOutputFile PipeIndex For Step
                    PipeObj(PipeIndex).VRAnimateFilePipeIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(PipeIndex).Number, 0)

                    Dim NumPts As Integer
                    Dim VRAnimateVals() As Single

                    With PipeObj(PipeIndex)
                        If Not TransOutFile.GetPipeWHValuesForEntirePipe(Graphics.VisualOutput.AnimateParameter, .Number, 0, NumPts, VRAnimateVals, PipeObj(PipeIndex).VRAnimateFilePipeIndex) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")
                    End With

                    ' A VB upper bound of NumPts gives NumPts + 1 slots, one more than the loop
                    ' fills.
                    PipeObj(PipeIndex).VRAnimateSSVal = New Double(NumPts) {}
                    If ShouldAbsolute Then
                        PipeObj(PipeIndex).VRAnimatePAmb = New Single(NumPts) {}
                    End If

                    For I As Long = 0 To NumPts - 1

                        If ShouldAbsolute Then
                            ' Ambient pressure depends on the section's elevation ZSec(I).
                            PipeObj(PipeIndex).VRAnimatePAmb(I) = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, _
                                                                                PipeObj(PipeIndex).ZSec(I), 0)
                            PipeObj(PipeIndex).VRAnimateSSVal(I) = ConvertPressure(VRAnimateVals(I), UnitFamily(6).BaseUnit, Graphics.VisualOutput.AnimateParameterUnits, PipeObj(PipeIndex).VRAnimatePAmb(I))
                        Else
                            ' Linear conversion, y = factor * x + offset, as
                            ' SetUnitConversionFactors defines.
                            PipeObj(PipeIndex).VRAnimateSSVal(I) = VRAnimateVals(I) * VRAnimateScale + VRAnimateOffset
                        End If

                    Next

                Next

            Else

                'Pre-calculate some things, like the whole pipe values in absolute units and p-amb
                For PipeIndex As Integer = 1 To MaxPipeIndex

                    ' Absolute only needs the file index and, for gauge pressures, ambient
                    ' pressures per section. The step's values are read in the pass below.
                    If PipeIndiciesWithDisabledAnimation.Contains(PipeIndex) Then
                        Continue For
                    End If

                    'Calculate TransientOutputFile PipeIndex For Step
                    PipeObj(PipeIndex).VRAnimateFilePipeIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(PipeIndex).Number, 0)

                    Dim NumPts As Integer
                    Dim Vals() As Single

                    With PipeObj(PipeIndex)
                        ' Parameter -1 is used only to learn the section count at this step, which
                        ' sizes the ambient array.
                        If Not TransOutFile.GetPipeWHValuesForEntirePipe(CType(-1, transFilePipeEnum), .Number, GetPipeValuesForStep, NumPts, Vals, PipeObj(PipeIndex).VRAnimateFilePipeIndex) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")
                    End With

                    If ShouldAbsolute Then
                        PipeObj(PipeIndex).VRAnimatePAmb = New Single(NumPts) {}
                        For I As Long = 0 To NumPts - 1
                            PipeObj(PipeIndex).VRAnimatePAmb(I) = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, _
                                                                                PipeObj(PipeIndex).ZSec(I), 0)
                        Next
                    End If

                Next
            End If

            ' Main pass: reads the parameter at the step for every enabled pipe and turns each
            ' section into a colour.
            For PipeIndex As Integer = 1 To MaxPipeIndex

                If PipeIndiciesWithDisabledAnimation.Contains(PipeIndex) Then
                    Continue For
                End If

                Dim NumPts As Integer
                Dim Vals() As Single

                With PipeObj(PipeIndex)
                    ' Values come from the file in base units and are converted below. A failure
                    ' throws, and the empty Catch ends the pass, leaving the rest of the pipes as
                    ' they were.
                    If Not TransOutFile.GetPipeWHValuesForEntirePipe(Graphics.VisualOutput.AnimateParameter, .Number, GetPipeValuesForStep, NumPts, Vals, PipeObj(PipeIndex).VRAnimateFilePipeIndex) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")
                End With

                Dim Colors() As Color
                Dim PercentsNorm() As Single
                Dim PercentInc As Single
                Dim Percent As Single
                Dim CBlend As ColorBlend

                Colors = New Color(NumPts - 1) {}
                PercentsNorm = New Single(NumPts - 1) {}
                ' Even positions from 0 to 1, one per section, as in
                ' CalculatePipeValuesForMaxOrMin.
                PercentInc = 1 / (NumPts - 1)
                Percent = 0

                If Graphics.VisualOutput.AnimateDataType = PipeAnimationTypeEnum.Relative Then
                    For I As Integer = 0 To NumPts - 1

                        If ShouldAbsolute Then
                            ' The difference from the reference is what gets coloured. For
                            ' example, with factor 1, offset 0, a reference of 100 and a value of
                            ' 112, the section is coloured as 12.
                            Vals(I) = CType(ConvertPressure(Vals(I), UnitFamily(6).BaseUnit, Graphics.VisualOutput.AnimateParameterUnits, PipeObj(PipeIndex).VRAnimatePAmb(I)) - PipeObj(PipeIndex).VRAnimateSSVal(I), Single)
                        Else
                            Vals(I) = CType(Vals(I) * VRAnimateScale + VRAnimateOffset - PipeObj(PipeIndex).VRAnimateSSVal(I), Single)
                        End If

                        Colors(I) = SelectColorFromSpectrum(PipeAnimationColors, _
                                                           Vals(I), Graphics.VisualOutput.AnimateScaleMin, _
                                                           Graphics.VisualOutput.AnimateScaleMax)
                        PercentsNorm(I) = Percent
                        Percent = Percent + PercentInc
                    Next
                Else
                    For I As Integer = 0 To NumPts - 1

                        If ShouldAbsolute Then
                            Vals(I) = CType(ConvertPressure(Vals(I), UnitFamily(6).BaseUnit, Graphics.VisualOutput.AnimateParameterUnits, PipeObj(PipeIndex).VRAnimatePAmb(I)), Single)
                        Else
                            Vals(I) = CType(Vals(I) * VRAnimateScale + VRAnimateOffset, Single)
                        End If

                        Colors(I) = SelectColorFromSpectrum(PipeAnimationColors, _
                                                           Vals(I), Graphics.VisualOutput.AnimateScaleMin, _
                                                           Graphics.VisualOutput.AnimateScaleMax)
                        PercentsNorm(I) = Percent
                        Percent = Percent + PercentInc
                    Next
                End If

                ' Forces the last position to exactly 1, which GDI+ requires, since the summed
                ' increments can fall short.
                If PercentsNorm.Length > 0 Then PercentsNorm(PercentsNorm.Length - 1) = 1.0F
                ' A new blend is made every step, replacing the pipe's previous colours.
                PipeObj(PipeIndex).VRObject.ColorBlend = New ColorBlend(Colors.Length)
                PipeObj(PipeIndex).VRObject.ColorBlend.Colors = Colors
                PipeObj(PipeIndex).VRObject.ColorBlend.Positions = PercentsNorm

            Next


        Catch ex As Exception

        Finally

            ' The file is closed on every call, including one ended by a caught exception.
            Call TransOutFile.CloseFile(False)

        End Try

    End Sub

    ''' <summary>
    ''' Pairs a time step with a set of colour blends keyed by integer.
    ''' </summary>
    Private Structure PipeAnimationBackgroundWorkerOutput
        Friend TimeStep As Integer
        Friend ColorBlends As Dictionary(Of Integer, ColorBlend)
    End Structure

    Private Sub RenveviaLabelPoweredBy1_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles RenveviaLabelPoweredBy1.ItemClick
        ' Opens a web page in the system's default browser.
        Process.Start("https://www.vendor.example/PSIM")
    End Sub

    Private Sub BTN_AlertText_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BTN_AlertText.ItemClick
        ' Passes the click to the main window's alert handler.
        FORMMDI.BTN_AlertText_Click(sender, e)
    End Sub

    Friend Sub MagnifierShowOrHide()
        ' The toolbar image is switched along with the flag, so the button shows the magnifier's
        ' state.
        If FormMagnifierVR.MagnifierVisible Then
            FormMagnifierVR.MagnifierVisible = False
            FormMagnifierVR.Hide()
            FORMMDI.tsbMagnifierVR.ImageOptions.Image = My.Resources.RENVEVIA16_Fisheye
        Else
            FormMagnifierVR.MagnifierVisible = True
            FormMagnifierVR.TopMost = True
            FORMMDI.tsbMagnifierVR.ImageOptions.Image = My.Resources.RENVEVIA16_FisheyeChecked
        End If
    End Sub

    Friend Sub MagnifierZoom(ByVal ZoomLevel As RENVEVIAView_Magnifier_Form.MagnifierZoomEnum)

        ' All three zoom checks are cleared first, so exactly one is checked afterwards. A value
        ' outside the three cases leaves none checked and the magnifier's zoom unchanged.
        FORMMDI.tb_Workspace_Magnifier_ZoomSize100.Checked = False
        FORMMDI.tb_Workspace_Magnifier_ZoomSize200.Checked = False
        FORMMDI.tb_Workspace_Magnifier_ZoomSize50.Checked = False

        Select Case ZoomLevel
            Case RENVEVIAView_Magnifier_Form.MagnifierZoomEnum.Zoom100
                FormMagnifierVR.MagnifierZoom = RENVEVIAView_Magnifier_Form.MagnifierZoomEnum.Zoom100
                FORMMDI.tb_Workspace_Magnifier_ZoomSize100.Checked = True
            Case RENVEVIAView_Magnifier_Form.MagnifierZoomEnum.Zoom200
                FormMagnifierVR.MagnifierZoom = RENVEVIAView_Magnifier_Form.MagnifierZoomEnum.Zoom200
                FORMMDI.tb_Workspace_Magnifier_ZoomSize200.Checked = True
            Case RENVEVIAView_Magnifier_Form.MagnifierZoomEnum.Zoom50
                FormMagnifierVR.MagnifierZoom = RENVEVIAView_Magnifier_Form.MagnifierZoomEnum.Zoom50
                FORMMDI.tb_Workspace_Magnifier_ZoomSize50.Checked = True
        End Select
    End Sub

    Private Sub LinkLBL_ViewBaseLayer_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLBL_ViewBaseLayer.LinkClicked
        ' Brings up the layers panel and tab, then shows the options of layer 1 for this view.
        FORMMDI.DockLayer.DockManager1.ActivePanel = FORMMDI.DockLayer.DockPanel1
        FORMMDIControls.tabTop.SelectedTabPage = FORMMDIControls.tbLayers
        FORMMDI.WorkspaceLayers.ShowLayerOptionsFromVR(1)
    End Sub

    Private Sub LinkLBL_VRLayers_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLBL_VRLayers.LinkClicked
        ' The same path as the base-layer link, but for layer 2.
        FORMMDI.DockLayer.DockManager1.ActivePanel = FORMMDI.DockLayer.DockPanel1
        FORMMDIControls.tabTop.SelectedTabPage = FORMMDIControls.tbLayers
        FORMMDI.WorkspaceLayers.ShowLayerOptionsFromVR(2)
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        RENVEVIAHelp(HelpEnum.Layers_VisualReport).OpenHelpFile()
    End Sub

    Private Sub LinkLBL_HideVisualReport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLBL_HideVisualReport.LinkClicked

        ' The preference is written to the settings file before the window is hidden, so the
        ' choice persists.
        GeneralPref.ShowVisualReportWindow = False
        Call Write_INI_GeneralPref()
        FORMMDI.ShowHideVisualReportWindow()
        FORMMDI.SetActiveForm(FORMWorkspace)

    End Sub

    Friend Sub MagnifierSize(ByVal SizeLevel As RENVEVIAView_Magnifier_Form.MagnifierSizeEnum)

        ' All three size checks are cleared first, so only the matching one ends up checked. An
        ' unmatched value leaves none checked.
        FORMMDI.tb_Workspace_Magnifier_EyeSizeLarge.Checked = False
        FORMMDI.tb_Workspace_Magnifier_EyeSizeMedium.Checked = False
        FORMMDI.tb_Workspace_Magnifier_EyeSizeSmall.Checked = False

        Select Case SizeLevel
            Case RENVEVIAView_Magnifier_Form.MagnifierSizeEnum.Large
                FormMagnifierVR.MagnifierSize = RENVEVIAView_Magnifier_Form.MagnifierSizeEnum.Large
                FORMMDI.tb_Workspace_Magnifier_EyeSizeLarge.Checked = True
            Case RENVEVIAView_Magnifier_Form.MagnifierSizeEnum.Medium
                FormMagnifierVR.MagnifierSize = RENVEVIAView_Magnifier_Form.MagnifierSizeEnum.Medium
                FORMMDI.tb_Workspace_Magnifier_EyeSizeMedium.Checked = True
            Case RENVEVIAView_Magnifier_Form.MagnifierSizeEnum.Small
                FormMagnifierVR.MagnifierSize = RENVEVIAView_Magnifier_Form.MagnifierSizeEnum.Small
                FORMMDI.tb_Workspace_Magnifier_EyeSizeSmall.Checked = True
        End Select

    End Sub


    Private Sub txt_Step_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_Step.EditValueChanged
        ' with PipeAnimationMode <> AnimationModeEnum.AnimationModeRun then must be caused by manual edit
        If PipeAnimationMode = AnimationModeEnum.AnimationModeStop Or PipeAnimationMode = AnimationModeEnum.AnimationModePause Then
            If ManualEdit Then
                ' Non-numeric text is replaced by the slider's current step.
                If IsNumeric(TXT_Step.EditValue) Then
                    Dim NewVal As Long
                    ' The slider counts the run's time steps, as the box does (the animation
                    ' moves both by Frequency steps at a time).
                    NewVal = CLng(TXT_Step.EditValue)
                    Call SetStep(NewVal)
                Else
                    TXT_Step.EditValue = TB_Step.EditValue
                End If
                ManualEdit = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The time box mirrors the step box: typed time becomes a step, and invalid text reverts to
    ''' the slider's time.
    ''' </summary>
    Private Sub txt_Time_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_Time.EditValueChanged
        ' with PipeAnimationMode <> AnimationModeEnum.AnimationModeRun then must be caused by manual edit
        If PipeAnimationMode = AnimationModeEnum.AnimationModeStop Or PipeAnimationMode = AnimationModeEnum.AnimationModePause Then
            If ManualEdit Then
                If IsNumeric(TXT_Time.EditValue) Then
                    Dim NewVal As Long
                    Dim NewTime As Single
                    NewTime = TXT_Time.EditValue
                    ' This converts time to a slider step: elapsed time divided by the time step.
                    ' For example, start 0, time step 0.01 and time 2.0 give step 200.
                    NewVal = (NewTime - TransientControl.StartTimeSeconds) / TransientControl.TimeStepSeconds
                    Call SetStep(NewVal)
                Else
                    ' Text that is not numeric is replaced by the time of the slider's step.
                    TXT_Time.EditValue = CStr(TransientControl.StartTimeSeconds + TB_Step.EditValue * TransientControl.TimeStepSeconds)
                End If
                ManualEdit = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clamps the step to the slider's range and writes it back through ByRef, so the caller sees
    ''' the step actually used. For example, a Maximum of 1000 and a request of 1500 give 1000. It
    ''' then sets the slider and recolours. TBStepMousedown is False here, so the slider's change
    ''' handler adds nothing.
    ''' </summary>
    Public Function SetStep(ByRef NewVal As Long) As Boolean
        If NewVal > Me.RepositoryItemZoomTrackBar3.Maximum Then NewVal = Me.RepositoryItemZoomTrackBar3.Maximum
        If NewVal < Me.RepositoryItemZoomTrackBar3.Minimum Then NewVal = Me.RepositoryItemZoomTrackBar3.Minimum
        Me.TB_Step.EditValue = NewVal
        PipeAnimationCurrentStep = CLng(TB_Step.EditValue)
        Call CalculatePipeValuesAnimate(PipeAnimationCurrentStep)
        ' The step and time boxes show the step taken; the program's own change is not typed input.
        ManualEdit = False
        ShowStepOnBar(PipeAnimationCurrentStep)
    End Function

    Private Sub RepositoryItemTextEdit5_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles RepositoryItemTextEdit5.KeyPress
        ' Digits, minus, point, comma and backspace (character 8) are accepted and mark the edit
        ' as manual. Any other key is swallowed, so it never reaches the box.
        Select Case e.KeyChar
            Case CType("0", Char), CType("1", Char), CType("2", Char), CType("3", Char), CType("4", Char), CType("5", Char), CType("6", Char), CType("7", Char), CType("8", Char), CType("9", Char), CType("-", Char), CType(".", Char), CType(",", Char), Convert.ToChar(8)
                ManualEdit = True
            Case Else
                e.Handled = True
        End Select
    End Sub

End Class
