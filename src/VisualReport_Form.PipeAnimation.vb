' Plays a time-stepped colour animation of pipe results on the visual report diagram and saves a
' screen recording of it. GeneratePointsForPipeColoring splits each shown pipe's drawn path into
' one short run of line pieces per result point. PipeAnimationBackgroundWorker_DoWork then reads
' each time step from TransOutFile, turns the values into one ColorBlend per pipe and reports it.
' ProgressChanged and RunWorkerCompleted apply the blends on the form and move the step display.
' The Play, Pause and Stop buttons talk to the worker only through PipeAnimationMode and
' CancelAsync, and the completion handler reads that mode to decide whether the display goes back
' to step 0.
Imports System.IO
Imports System.ComponentModel.Container
Imports System.Drawing.Drawing2D

Imports Northwoods.Go
Imports EGIS.ShapeFileLib

Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Partial Friend Class VisualReport_Form
    Inherits Form

    ''' <summary>
    ''' The recorder is stopped and copied out by StopRecordingPipeAnimation, which does anything
    ''' only while PipeAnimationIsRecording is True.
    ''' </summary>
    Private PipeAnimationRecorder As AFTScreenRecorder
    Private PipeAnimationIsRecording As Boolean

    ''' <summary>
    ''' Stops the recording, asks for a file name, stores the chosen format as the preference,
    ''' copies the recording in that format and reports success or failure in a message box.
    ''' </summary>
    Friend Sub StopRecordingPipeAnimation()
        If PipeAnimationIsRecording Then

            ' Stop recording
            PipeAnimationRecorder.RecordStop()
            ' The flag is cleared before the dialog opens, so cancelling the dialog still ends the
            ' recording, and a second call does nothing.
            PipeAnimationIsRecording = False

            ' Select a filename
            Dim SaveFileDialog1 As New SaveFileDialog
            SaveFileDialog1.Title = "Save Recording As"
            SaveFileDialog1.Filter = "MP4 Movie (*.mp4)|*.mp4|Windows Movie File (*.wmv)|*.wmv"
            ' Any stored preference other than "WMV", in any letter case, preselects the MP4
            ' filter.
            If GeneralPref.GraphAnimationFilePreference.ToUpper = "WMV" Then
                SaveFileDialog1.FilterIndex = 2
            Else
                SaveFileDialog1.FilterIndex = 1
            End If

            Dim SaveSucceeded As Boolean
            If SaveFileDialog1.ShowDialog = DialogResult.OK Then
                Cursor = Cursors.WaitCursor

                ' Save the preference
                If SaveFileDialog1.FilterIndex = 2 Then
                    GeneralPref.GraphAnimationFilePreference = "WMV"
                Else
                    GeneralPref.GraphAnimationFilePreference = "MP4"
                End If
                ' The preference follows the filter index, not the extension typed into the file
                ' name.
                Write_INI_GeneralPref()

                ' Save the file
                Select Case SaveFileDialog1.FileName.Substring(SaveFileDialog1.FileName.Length - 3).ToUpper
                    ' The format is picked from the last three characters of the file name, not
                    ' from the filter. A name ending in anything else matches no Case, so
                    ' SaveSucceeded stays False and the error message is shown.
                    Case "MP4"
                        SaveSucceeded = PipeAnimationRecorder.RecordCopy(SaveFileDialog1.FileName)
                    Case "WMV"
                        SaveSucceeded = PipeAnimationRecorder.RecordCopyToWMV(SaveFileDialog1.FileName)
                End Select

                ' Display a completion message
                Dim Message As String
                If SaveSucceeded Then
                    Message = SaveFileDialog1.FileName & " saved successfully."
                    ShowMessage(Message, MessageBoxButtons.OK, MessageBoxIcon.Information, Me, HelpSource.HelpEnum.None, MessageBoxDefaultButton.Button1, Nothing, 0)
                Else
                    Message = "Error saving " & SaveFileDialog1.FileName & "."
                    ShowMessage(Message, MessageBoxButtons.OK, MessageBoxIcon.Error, Me, HelpSource.HelpEnum.None, MessageBoxDefaultButton.Button1, Nothing, 0)
                End If

                Cursor = Cursors.Default
            End If
        End If
    End Sub

    Friend Sub PausePipeAnimation()
        PipeAnimationMode = AnimationModeEnum.AnimationModePause
    End Sub

    Friend Sub StopPipeAnimation()
        PipeAnimationMode = AnimationModeEnum.AnimationModeStop
    End Sub

    ''' <summary>Plays the animation from the step shown; after a stop, from step 0.</summary>
    Private Sub BTN_PlayAnimation_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BTN_PlayAnimation.ItemClick
        ' A second Play while the worker runs is ignored. After a pause the mode is not Stop, so
        ' PipeAnimationCurrentStep is kept and the run resumes from it.
        If PipeAnimationBackgroundWorker.IsBusy Then Exit Sub
        If PipeAnimationMode = AnimationModeEnum.AnimationModeStop Then PipeAnimationCurrentStep = 0
        PipeAnimationMode = AnimationModeEnum.AnimationModeRun
        PipeAnimationBackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub BTN_PauseAnimation_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BTN_PauseAnimation.ItemClick
        If Not PipeAnimationBackgroundWorker.IsBusy Then Exit Sub
        PausePipeAnimation()
        ' The mode is set to Pause before cancelling, so RunWorkerCompleted leaves the current
        ' step shown instead of resetting it to 0.
        PipeAnimationBackgroundWorker.CancelAsync()
    End Sub

    ''' <summary>Stops the animation; the display goes back to step 0 (when the run ends, or at once when paused).</summary>
    Private Sub BTN_StopAnimation_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BTN_StopAnimation.ItemClick
        StopPipeAnimation()
        ' While the worker runs, the reset to step 0 is left to RunWorkerCompleted, which sees the
        ' Stop mode after the loop ends.
        If PipeAnimationBackgroundWorker.IsBusy Then
            PipeAnimationBackgroundWorker.CancelAsync()
        Else
            SetStep(0)
        End If
    End Sub

    ''' <summary>
    ''' Pause in seconds after each frame for slider positions 0 to 9. DoWork turns it into
    ''' milliseconds, so speed 3 gives 400 ms and speed 10 or above gives no extra pause.
    ''' </summary>
    Private Function GetDelay(ByVal speed As Integer) As Double
        Select Case speed
            Case 0 : Return 3.0
            Case 1 : Return 2.0
            Case 2 : Return 1.0
            Case 3 : Return 0.4
            Case 4 : Return 0.1
            Case 5 : Return 0.04
            Case 6 : Return 0.02
            Case 7 : Return 0.01
            Case 8 : Return 0.005
            Case 9 : Return 0.002
            Case Else : Return 0.0
        End Select
    End Function

    ''' <summary>
    ''' Number of time steps to advance per frame. For speeds up to 10 this is one frequency unit;
    ''' above 10 it grows. With TransientControl.Frequency = 5, speed 14 advances 50 steps per
    ''' frame.
    ''' </summary>
    Private Function GetStepSize(ByVal speed As Integer) As Integer
        Select Case speed
            Case 0 To 10
                Return 1 * TransientControl.Frequency
            Case 11
                Return 2 * TransientControl.Frequency
            Case 12
                Return 3 * TransientControl.Frequency
            Case 13
                Return 5 * TransientControl.Frequency
            Case 14
                Return 10 * TransientControl.Frequency
            Case 15
                Return 20 * TransientControl.Frequency
            Case 16
                Return 40 * TransientControl.Frequency
            Case 17
                Return 100 * TransientControl.Frequency
            Case 18
                Return 200 * TransientControl.Frequency
            Case 19
                Return 400 * TransientControl.Frequency
            Case 20
                Return 1000 * TransientControl.Frequency
            ' Values outside 0 to 20 advance one step, not multiplied by the frequency.
            Case Else
                Return 1
        End Select
    End Function
    ''' <summary>
    ''' For each shown pipe, builds SectionCoords: key k holds line pieces, stored as point pairs,
    ''' covering the stretch of the drawn stroke nearest result point k. The first and last result
    ''' points get half-length stretches and the inner ones get full-length stretches, so DoWork's
    ''' blend positions line up with them.
    ''' </summary>
    Friend Sub GeneratePointsForPipeColoring()
        TransOutFile.OpenFile(False, -1, False, False)


        Try
            For index As Integer = 1 To MaxPipeIndex
                With PipeObj(index)
                    ' Pipes without bit 5 set only lose SectionCoords; SectionGaps, SectionEnds
                    ' and SectionTriangles keep whatever they held before.
                    If GetBit(5, .ShowOnVR) <> 1 Then
                        .VRObject.SectionCoords = Nothing
                    Else
                        Dim dicCoords As New Dictionary(Of Integer, List(Of PointF))
                        Dim dicGaps As New Dictionary(Of Integer, List(Of PointF))
                        Dim tris As New Dictionary(Of Integer, List(Of PointF()))


                        Dim pipeW As Integer
                        Dim pipeH As Single()
                        ' Parameter -1 at step 0 is used here only to learn pipeW, the number of
                        ' result points along the pipe.
                        If Not TransOutFile.GetPipeWHValuesForEntirePipe(-1, PipeObj(index).Number, 0, pipeW, pipeH, -1) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")

                        ' PW1 is the number of intervals between result points; SO1 is the number
                        ' of straight segments in the drawn stroke.
                        Dim PW1 As Integer = pipeW - 1
                        Dim SO1 As Integer = DirectCast(.VRObject.RealLink, GoStroke).PointsCount - 1

                        ' Straight pipe, worked example: pipeW = 5, A = (0,0), B = (8,0) gives DSX
                        ' = 2 and pieces 0-1, 1-3, 3-5, 5-7, 7-8, one per result point.
                        If SO1 = 1 Then

                            Dim numPoints As Integer = PW1 + 1

                            Dim PointA As PointF = DirectCast(.VRObject.RealLink, GoStroke).GetPoint(0)
                            Dim PointB As PointF = DirectCast(.VRObject.RealLink, GoStroke).GetPoint(1)
                            Dim DX As Single = PointB.X - PointA.X
                            Dim DY As Single = PointB.Y - PointA.Y
                            Dim m As Single
                            If DX = 0 Then
                                m = 1
                            Else
                                m = DY / DX
                            End If
                            Dim DSX As Single = DX / PW1
                            Dim DSY As Single = DY / PW1

                            ' Starting half an interval in makes the first piece half length.
                            Dim x As Single = PointA.X + DSX / 2
                            Dim y As Single = PointA.Y + DSY / 2

                            dicCoords(0) = New List(Of PointF)(New PointF() {PointA, New PointF(x, y)})
                            For i As Integer = 1 To numPoints - 2
                                dicCoords(i) = New List(Of PointF)(New PointF() {New PointF(x, y), New PointF(x + DSX, y + DSY)})
                                x += DSX
                                y += DSY
                            Next
                            dicCoords(numPoints - 1) = New List(Of PointF)(New PointF() {New PointF(x, y), PointB})

                        Else
                            ' Bent pipe: each segment receives a share of the PW1 intervals in
                            ' proportion to its length. A section that crosses a bend gets one
                            ' point pair on each side of the bend.
                            Dim numPoints As Integer = PW1 + 1

                            Dim currSection As Integer = 0
                            ' Fractions are measured in result intervals. The first section needs
                            ' only half an interval, the inner ones a whole interval, and the last
                            ' one half again.
                            Dim currSectionFinishFraction As Single = 0.5
                            Dim sectionLength As Single = PW1 / SO1
                            Dim pipeLength As Single = 0.0

                            ' The total drawn length of the stroke is used to share the intervals
                            ' out between the segments.
                            For pointIndex As Integer = 0 To DirectCast(.VRObject.RealLink, GoStroke).PointsCount - 2
                                pipeLength += Distance(DirectCast(.VRObject.RealLink, GoStroke).GetPoint(pointIndex), DirectCast(.VRObject.RealLink, GoStroke).GetPoint(pointIndex + 1))
                            Next

                            Dim nextHalf As Boolean = False
                            Dim nextHalfFraction As Single = 0.0

                            ' Worked example: pipeW = 3 and points (0,0), (5,0), (10,0). Each
                            ' segment gets 1 interval. Section 0 is 0-2.5, section 1 is 2.5-5 plus
                            ' 5-7.5 across the bend, and section 2 is 7.5-10.
                            For pointIndex As Integer = 0 To DirectCast(.VRObject.RealLink, GoStroke).PointsCount - 2
                                Dim linkLength As Single = Distance(DirectCast(.VRObject.RealLink, GoStroke).GetPoint(pointIndex), DirectCast(.VRObject.RealLink, GoStroke).GetPoint(pointIndex + 1))
                                ' The segment's length is converted into result-interval units.
                                sectionLength = linkLength / pipeLength * PW1

                                Dim PointA As PointF = DirectCast(.VRObject.RealLink, GoStroke).GetPoint(pointIndex)
                                Dim PointB As PointF = DirectCast(.VRObject.RealLink, GoStroke).GetPoint(pointIndex + 1)
                                Dim DX As Single = PointB.X - PointA.X
                                Dim DY As Single = PointB.Y - PointA.Y
                                Dim m As Single
                                If DX = 0 Then
                                    m = 1
                                Else
                                    m = DY / DX
                                End If

                                Dim x As Single = PointA.X
                                Dim y As Single = PointA.Y

                                Dim remainingDistanceToSolve As Single = sectionLength
                                ' The part of a section left unfinished at the end of the previous
                                ' segment continues at the start of this one.
                                If nextHalf Then currSectionFinishFraction = nextHalfFraction
                                ' Dividing a fraction by DSX equals multiplying it by
                                ' DX/sectionLength, which turns interval units into coordinate
                                ' distance. With DX or DY = 0 the Single division gives infinity,
                                ' so that coordinate does not move.
                                Dim DSX As Single = remainingDistanceToSolve / DX
                                Dim DSY As Single = remainingDistanceToSolve / DY

                                Do
                                    Dim gap1 As New PointF(x, y)
                                    If nextHalf Then nextHalf = False
                                    If currSectionFinishFraction <= remainingDistanceToSolve Then
                                        x += currSectionFinishFraction / DSX
                                        y += currSectionFinishFraction / DSY
                                        remainingDistanceToSolve -= currSectionFinishFraction
                                        Dim TriPoint As New PointF
                                        TriPoint.X = x
                                        TriPoint.Y = y
                                        If dicCoords.ContainsKey(currSection) Then
                                            dicCoords(currSection).AddRange(New PointF() {gap1, TriPoint})
                                        Else
                                            dicCoords(currSection) = New List(Of PointF)(New PointF() {gap1, TriPoint})
                                        End If
                                        currSection += 1
                                        ' The section that ends at the last result point is only
                                        ' half an interval long.
                                        If currSection = PW1 Then
                                            currSectionFinishFraction = 0.5
                                        Else
                                            currSectionFinishFraction = 1.0
                                        End If
                                        ' The walk stops once the section counter passes pipeW.
                                        If currSection > pipeW Then
                                            Exit Do
                                        End If
                                    Else
                                        ' The segment ends inside the current section. The piece
                                        ' up to the segment end is stored, and the rest of the
                                        ' section is carried into the next segment.
                                        x += remainingDistanceToSolve / DSX
                                        y += remainingDistanceToSolve / DSY
                                        currSectionFinishFraction -= remainingDistanceToSolve
                                        remainingDistanceToSolve = 0
                                        Dim gap2 As New PointF(x, y)
                                        If dicCoords.ContainsKey(currSection) Then
                                            dicCoords(currSection).AddRange(New PointF() {gap1, gap2})
                                        Else
                                            dicCoords(currSection) = New List(Of PointF)(New PointF() {gap1, gap2})
                                        End If
                                        nextHalf = True
                                        nextHalfFraction = currSectionFinishFraction
                                        Exit Do
                                    End If

                                Loop While remainingDistanceToSolve > 0
                            Next
                        End If
                        ' Rounding in the walk can leave extra trailing sections. Drop the highest
                        ' keys until there is at most one entry per result point.
                        While dicCoords.Count > pipeW
                            ' Keys are added in order from 0, so Keys.Count - 1 is always the
                            ' highest key.
                            dicCoords.Remove(dicCoords.Keys.Count - 1)
                        End While

                        .VRObject.SectionCoords = dicCoords
                        ' Gaps and ends are derived from the final point lists, so they must be
                        ' computed after the trimming above.
                        .VRObject.SectionGaps = ComputeSectionGaps(dicCoords)
                        .VRObject.SectionEnds = ComputeSectionEnds(dicCoords)
                        ' SectionTriangles receives the empty dictionary created above.
                        .VRObject.SectionTriangles = tris
                    End If
                End With
            Next


        Catch ex As Exception
            ' An exception ends processing for all remaining pipes, which keep their previous
            ' section data; the Finally block still closes the output file.
            Debug.Print(ex.Message)
        Finally
            TransOutFile.CloseFile(False)
        End Try
    End Sub

    ''' <summary>
    ''' For each section, adds one point per pair of neighbouring points in its list, using
    ''' GetPointOnLine with -1. A list of n points therefore gives n - 1 gap points. Nothing in
    ''' gives Nothing out.
    ''' </summary>
    Public Function ComputeSectionGaps(Coords As Dictionary(Of Integer, List(Of PointF))) As Dictionary(Of Integer, List(Of PointF))
        If Coords Is Nothing Then Return Nothing
        Dim gaps As New Dictionary(Of Integer, List(Of PointF))

        For Each i As Integer In Coords.Keys
            Dim gapcoords As New List(Of PointF)

            For nextpt As Integer = 0 To Coords(i).Count - 2
                gapcoords.Add(GetPointOnLine(Coords(i)(nextpt), Coords(i)(nextpt + 1), -1))
            Next
            gaps.Add(i, gapcoords)
        Next
        Return gaps
    End Function
    ' Computes the start and end points of the gap between the last section and the first section
    Public Function ComputeSectionEnds(Coords As Dictionary(Of Integer, List(Of PointF))) As Dictionary(Of Integer, List(Of PointF))

        If Coords Is Nothing Then Return Nothing
        If Coords.Count = 0 Then Return Nothing
        Dim ends As New Dictionary(Of Integer, List(Of PointF))

        Dim secs As New List(Of PointF)

        ' Stores two groups of four points under key 0, built with GetPointOnLine arguments 2 and
        ' then 1. Each group is the pipe start, a point from the start toward the first section's
        ' second point, a point from the pipe end back toward the last section's first point, and
        ' the pipe end. This needs keys 0 to Count - 1 and at least two points in section 0.
        secs.Add(Coords(0)(0))
        secs.Add(GetPointOnLine(Coords(0)(0), Coords(0)(1), 2))
        secs.Add(GetPointOnLine(Coords(Coords.Count - 1)(Coords(Coords.Count - 1).Count - 1), Coords(Coords.Count - 1)(0), 2))
        secs.Add(Coords(Coords.Count - 1)(Coords(Coords.Count - 1).Count - 1))
        secs.Add(Coords(0)(0))
        secs.Add(GetPointOnLine(Coords(0)(0), Coords(0)(1), 1))
        secs.Add(GetPointOnLine(Coords(Coords.Count - 1)(Coords(Coords.Count - 1).Count - 1), Coords(Coords.Count - 1)(0), 1))
        secs.Add(Coords(Coords.Count - 1)(Coords(Coords.Count - 1).Count - 1))
        ends.Add(0, secs)

        Return ends

    End Function


    ''' <summary>
    ''' Runs on the worker thread. It first loads the per-pipe data that does not change between
    ''' steps, then repeatedly reads one time step, builds ColorBlends, reports them and waits,
    ''' until cancelled or the last step is reached.
    ''' </summary>
    Private Sub PipeAnimationBackgroundWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles PipeAnimationBackgroundWorker.DoWork

        ' Starts from the step currently shown, which is how a paused animation resumes.
        Dim i As Long = PipeAnimationCurrentStep
        Dim slope As Single = 1
        Dim intercept As Single = 0
        Dim IsGaugeUnits As Boolean = False

        TransOutFile.OpenFile(False, -1, False, False)

        Dim filteredTags As New List(Of Integer)
        ' Pipes whose tags are disabled for animation are skipped in every loop below and keep
        ' their current colouring.
        For Each v In Graphics.VisualOutput.AnimatePipeTagsDisabled
            filteredTags.Add(PipeIndexFromTag(v))
        Next

        Try

            Dim pwL1 As Integer
            Dim SS_Values() As Single

            ' Non-pressure and absolute values are converted as value * slope + intercept. Gauge
            ' pressure needs the ambient pressure at each section, so it goes through
            ' ConvertPressure instead.
            SetUnitConversionFactors(Graphics.VisualOutput.AnimateParameter, Graphics.VisualOutput.AnimateParameterUnits, slope, intercept)

            If IsUnitsInFamily(UnitTypeEnum.Pressure, Graphics.VisualOutput.AnimateParameterUnits) Then
                If Not IsPressAbsolute(Graphics.VisualOutput.AnimateParameterUnits) Then IsGaugeUnits = True
            End If

            ' Relative mode stores each section's step 0 value in display units, so every later
            ' frame shows only the change from step 0.
            If Graphics.VisualOutput.AnimateDataType = Graphics.PipeAnimationTypeEnum.Relative Then
                For j As Integer = 1 To MaxPipeIndex
                    If filteredTags.Contains(j) Then Continue For
                    With PipeObj(j)
                        .VRAnimateFilePipeIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(j).Number, 0)
                        If Not TransOutFile.GetPipeWHValuesForEntirePipe(Graphics.VisualOutput.AnimateParameter, PipeObj(j).Number, 0, pwL1, SS_Values, PipeObj(j).VRAnimateFilePipeIndex) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")
                        ' ReDim gives pwL1 + 1 elements; only indices 0 to pwL1 - 1 are filled.
                        ReDim PipeObj(j).VRAnimateSSVal(pwL1)
                        If IsGaugeUnits Then
                            ReDim PipeObj(j).VRAnimatePAmb(pwL1)
                        End If
                        For k As Long = 0 To pwL1 - 1
                            If IsGaugeUnits Then
                                PipeObj(j).VRAnimatePAmb(k) = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(j).ZSec(k), 0)
                                PipeObj(j).VRAnimateSSVal(k) = ConvertPressure(SS_Values(k), UnitFamily(UnitTypeEnum.Pressure).BaseUnit, Graphics.VisualOutput.AnimateParameterUnits, PipeObj(j).VRAnimatePAmb(k))
                            Else
                                PipeObj(j).VRAnimateSSVal(k) = SS_Values(k) * slope + intercept
                            End If
                        Next
                    End With
                Next
            Else
                For j As Integer = 1 To MaxPipeIndex
                    If filteredTags.Contains(j) Then Continue For
                    With PipeObj(j)
                        .VRAnimateFilePipeIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(j).Number, 0)
                        ' Absolute mode reads with parameter -1 only to get the section count,
                        ' which is needed to fill the ambient pressure for gauge units.
                        If Not TransOutFile.GetPipeWHValuesForEntirePipe(-1, PipeObj(j).Number, i, pwL1, SS_Values, PipeObj(j).VRAnimateFilePipeIndex) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")
                        If IsGaugeUnits Then
                            ReDim PipeObj(j).VRAnimatePAmb(pwL1)
                            For k As Long = 0 To pwL1 - 1
                                PipeObj(j).VRAnimatePAmb(k) = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(j).ZSec(k), 0)
                            Next
                        End If

                    End With
                Next
            End If

            ' Each pass builds the frame for step i, advances i and hands the frame to the UI
            ' thread through ReportProgress.
            Do Until PipeAnimationBackgroundWorker.CancellationPending

                Dim tmp As New Dictionary(Of Integer, ColorBlend)

                For j As Integer = 1 To MaxPipeIndex
                    If filteredTags.Contains(j) Then Continue For
                    Dim pwL As Integer
                    Dim StepValues() As Single
                    If Not TransOutFile.GetPipeWHValuesForEntirePipe(Graphics.VisualOutput.AnimateParameter, PipeObj(j).Number, i, pwL, StepValues, PipeObj(j).VRAnimateFilePipeIndex) Then Throw New Exception("GetPipeWHValuesForEntirePipe Failed")

                    Dim Colors(pwL - 1) As Color
                    Dim Positions(pwL - 1) As Single
                    ' Result points are spread evenly from 0 to 1; with pwL = 5 the positions are
                    ' 0, 0.25, 0.5, 0.75 and 1.
                    Dim Size As Single = 1 / (pwL - 1)
                    Dim Start As Single = 0
                    If Graphics.VisualOutput.AnimateDataType = Graphics.PipeAnimationTypeEnum.Relative Then
                        For x As Integer = 0 To pwL - 1
                            If IsGaugeUnits Then
                                StepValues(x) = ConvertPressure(StepValues(x), UnitFamily(UnitTypeEnum.Pressure).BaseUnit, Graphics.VisualOutput.AnimateParameterUnits, PipeObj(j).VRAnimatePAmb(x)) - PipeObj(j).VRAnimateSSVal(x)
                            Else
                                StepValues(x) = StepValues(x) * slope + intercept - PipeObj(j).VRAnimateSSVal(x)
                            End If
                            ' Values are mapped onto PipeAnimationColors between the user's
                            ' AnimateScaleMin and AnimateScaleMax.
                            Colors(x) = SelectColorFromSpectrum(PipeAnimationColors, StepValues(x), Graphics.VisualOutput.AnimateScaleMin, Graphics.VisualOutput.AnimateScaleMax)
                            Positions(x) = Start
                            Start += Size
                        Next
                    Else
                        For x As Integer = 0 To pwL - 1
                            If IsGaugeUnits Then
                                StepValues(x) = ConvertPressure(StepValues(x), UnitFamily(UnitTypeEnum.Pressure).BaseUnit, Graphics.VisualOutput.AnimateParameterUnits, PipeObj(j).VRAnimatePAmb(x))
                            Else
                                StepValues(x) = StepValues(x) * slope + intercept
                            End If
                            Colors(x) = SelectColorFromSpectrum(PipeAnimationColors, StepValues(x), Graphics.VisualOutput.AnimateScaleMin, Graphics.VisualOutput.AnimateScaleMax)
                            Positions(x) = Start
                            Start += Size
                        Next

                    End If
                    ' Forcing the last position to exactly 1 removes rounding drift; a GDI+
                    ' ColorBlend used for interpolation colours must start at 0 and end at 1.
                    If Positions.Length > 0 Then
                        Positions(Positions.Length - 1) = 1
                    End If
                    Dim cb As New ColorBlend(Colors.Length)
                    cb.Colors = Colors
                    cb.Positions = Positions


                    tmp.Add(j, cb)
                Next

                ' i is never pushed past TotalTimeSteps; at the end it stays there, so the loop
                ' below exits after reporting.
                If i < TransientControl.TotalTimeSteps Then
                    i = Math.Min(i + GetStepSize(CInt(TB_Speed.EditValue)), TransientControl.TotalTimeSteps)
                End If
                Dim output As New PipeAnimationBackgroundWorkerOutput
                output.TimeStep = CInt(i)
                output.ColorBlends = tmp

                ' The percentage passed with the frame is i as a share of TotalTimeSteps; the
                ' frame itself goes in UserState.
                PipeAnimationBackgroundWorker.ReportProgress(CInt(i / TransientControl.TotalTimeSteps * 100.0), output)
                Threading.Thread.Sleep(50)

                ' The speed-dependent pause is skipped after a cancel request so the loop can end
                ' promptly.
                If PipeAnimationBackgroundWorker.CancellationPending = False Then ' if we've been cancelled then the window might be closed or something, so no point in a delay
                    If i < TransientControl.TotalTimeSteps Then
                        Dim delay As Integer = CInt(GetDelay(CInt(TB_Speed.EditValue)) * 1000)
                        If delay > 0 Then
                            Threading.Thread.Sleep(delay)
                        End If
                    Else
                        Exit Do
                    End If
                End If
            Loop
        Catch ex As Exception
            ' Exceptions raised inside the Try are swallowed here and end the run as a cancel, so
            ' RunWorkerCompleted gets no Error for them.
            PipeAnimationBackgroundWorker.CancelAsync()
        Finally
            TransOutFile.CloseFile(False)
        End Try
    End Sub

    Private CurrentOutput As PipeAnimationBackgroundWorkerOutput
    ''' <summary>
    ''' BackgroundWorker raises this on the UI thread, so the pipe ColorBlends and the step bar can
    ''' be changed here. The frame is also kept in CurrentOutput for RunWorkerCompleted.
    ''' </summary>
    Private Sub PipeAnimationBackgroundWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles PipeAnimationBackgroundWorker.ProgressChanged
        CurrentOutput = DirectCast(e.UserState, PipeAnimationBackgroundWorkerOutput)
        With CurrentOutput
            For Each j As Integer In .ColorBlends.Keys
                PipeObj(j).VRObject.ColorBlend = .ColorBlends(j)
            Next
            PipeAnimationCurrentStep = .TimeStep
            ShowStepOnBar(.TimeStep)
        End With



    End Sub

    Friend WithEvents TB_Speed As DevExpress.XtraBars.BarEditItem
    Friend WithEvents PipeAnimationBackgroundWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Runs after the DoWork loop ends, whether by pause, stop, error or reaching the last step,
    ''' and settles the final display and mode.
    ''' </summary>
    Private Sub PipeAnimationBackgroundWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles PipeAnimationBackgroundWorker.RunWorkerCompleted
        If EXE_Mode = False Then
            If Not e.Error Is Nothing Then
                ShowMessage(e.Error.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Error, Me, HelpSource.HelpEnum.None, MessageBoxDefaultButton.Button1, "Error in PipeAnimationBackgroundWorker", 0)
            End If
        End If
        ' Reapplies the last reported frame, so a paused animation keeps showing it.
        If CurrentOutput.ColorBlends IsNot Nothing Then
            With CurrentOutput
                For Each j As Integer In .ColorBlends.Keys
                    PipeObj(j).VRObject.ColorBlend = .ColorBlends(j)
                Next
                PipeAnimationCurrentStep = .TimeStep
            End With
        End If

        ' A Stop request resets the pipe values to step 0.
        If PipeAnimationMode = AnimationModeEnum.AnimationModeStop Then
            PipeAnimationMode = AnimationModeEnum.AnimationModeStop
            CalculatePipeValuesAnimate(0)
        End If

        ' Reaching the last step counts as a stop, so the next Play starts again from step 0.
        If TransientControl.TotalTimeSteps = PipeAnimationCurrentStep Then
            PipeAnimationMode = AnimationModeEnum.AnimationModeStop
            CalculatePipeValuesAnimate(0)
        End If
        If PipeAnimationMode = AnimationModeEnum.AnimationModeStop Then ShowStepOnBar(0)
    End Sub

    ''' <summary>The step slider and the step and time boxes show the step the diagram is coloured for.</summary>
    Private Sub ShowStepOnBar(ByVal StepShown As Long)
        ' The time shown is StartTimeSeconds + step * TimeStepSeconds; for example, a start of 0
        ' s, steps of 0.01 s and step 250 give 2.5.
        TB_Step.EditValue = StepShown
        TXT_Step.EditValue = CStr(StepShown)
        TXT_Time.EditValue = CStr(TransientControl.StartTimeSeconds + StepShown * TransientControl.TimeStepSeconds)
    End Sub
End Class
