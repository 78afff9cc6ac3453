' Exposes a pipe's drawing state (the points of its diagram link, its label's position and text,
' its lock state) and its cost, constraint, link and slope data to the rest of the program. Most
' members read or write backing fields kept elsewhere in the partial class. The geometry members
' work directly on the Go diagram objects: mGoPipe, its RealLink stroke and its AFTLabel.
' SetPipeOrientation classifies the pipe from the elevations of its end junctions and its segment
' ends, and hands the single-segment sloped case to GetPipeAngleValues. The cost lists are
' 1-based, and slot 0 of each amount array holds a running total that is rebuilt on every write.
' Many members start with "If EXE_Mode Then On Error Resume Next", so in that mode a failing
' statement is skipped and execution continues with the next one.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars

Imports PropertyHelper
Imports xstmenums
Imports System.ComponentModel

Partial Friend Class Pipe_Cls

    Friend Property NoSnap() As Boolean
        Get
            Return _NoSnap
        End Get
        Set(ByVal Value As Boolean)
            _NoSnap = Value
        End Set
    End Property

    ''' <summary>
    ''' Point index is 1-based and maps to stroke point index-1, so mvarX(1) reads the stroke's
    ''' first point. Any failure returns 0, for example when RealLink is not a GoStroke or the index
    ''' is out of range.
    ''' </summary>
    Public Property mvarX(ByVal index As Integer) As Single
        Get
            Try
                Dim mGoStroke As Northwoods.Go.GoStroke
                mGoStroke = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke)
                mvarX = mGoStroke.GetPoint(index - 1).X
            Catch ex As Exception
                mvarX = 0
            End Try
        End Get
        Set(ByVal Value As Single)
            Try
                ' Negative coordinates are clamped to zero before the point is written.
                If Value < 0 Then Value = 0
                Dim mGoStroke As Northwoods.Go.GoStroke
                mGoStroke = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke)
                ' Only X changes; the point's current Y is read back through mvarY(index) so it is
                ' kept. Any failure is ignored and the point is left as it was.
                mGoStroke.SetPoint(index - 1, New System.Drawing.PointF(Value, mvarY(index)))
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same 1-based mapping and zero-on-failure behaviour as mvarX, for the Y coordinate.
    ''' </summary>
    Public Property mvarY(ByVal index As Integer) As Single
        Get
            Try
                Dim mGoStroke As Northwoods.Go.GoStroke
                mGoStroke = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke)
                mvarY = mGoStroke.GetPoint(index - 1).Y
            Catch ex As Exception
                mvarY = 0
            End Try
        End Get
        Set(ByVal Value As Single)
            Try
                If Value < 0 Then Value = 0
                Dim mGoStroke As Northwoods.Go.GoStroke
                mGoStroke = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke)
                ' Keeps the current X by reading it through mvarX(index) and replaces only Y.
                mGoStroke.SetPoint(index - 1, New System.Drawing.PointF(mvarX(index), Value))
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Always reads as 0, and the setter discards its value.
    ''' </summary>
    Public Property mvarZ(ByVal index As Integer) As Single
        Get
            mvarZ = 0
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property

    ''' <summary>
    ''' The getter reports the lock from mGoPipe.Movable alone, while the setter pushes the inverse
    ''' of the flag to several objects.
    ''' </summary>
    Friend Property Locked() As Boolean
        Get
            Locked = Not mGoPipe.Movable
        End Get
        Set(ByVal Value As Boolean)
            ' Locking clears move and resize on the pipe group and on its real link, and move on
            ' its label, so none of them can be dragged separately.
            mGoPipe.Movable = Not Value
            mGoPipe.Resizable = Not Value
            CType(mGoPipe.RealLink, Northwoods.Go.GoObject).Movable = Not Value
            CType(mGoPipe.RealLink, Northwoods.Go.GoObject).Resizable = Not Value
            mGoPipe.AFTLabel.Movable = Not Value
        End Set
    End Property

    Friend Property ModelStatus() As Integer
        Get
            ModelStatus = mvarModelStatus
        End Get
        Set(ByVal Value As Integer)
            mvarModelStatus = Value
        End Set
    End Property


    Friend Property LabelX() As Single
        Get
            ' Label position is read through GoPipe rather than mGoPipe, and any failure in
            ' reaching the label returns 0.
            Try
                LabelX = GoPipe.AFTLabel.Left
            Catch ex As Exception
                LabelX = 0
            End Try
        End Get
        Set(ByVal Value As Single)
            Try
                GoPipe.AFTLabel.Left = Value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Friend Property LabelY() As Single
        Get
            ' This has no Try, unlike LabelX, so a failure in reaching the label is passed to the
            ' caller.
            LabelY = GoPipe.AFTLabel.Top
        End Get
        Set(ByVal Value As Single)
            GoPipe.AFTLabel.Top = Value
        End Set
    End Property

    Friend Property PipeColor() As Color
        Get
            PipeColor = mvarPipeColor
        End Get
        Set(ByVal Value As Color)
            mvarPipeColor = Value
        End Set
    End Property

    Friend Property PipeThickness() As Integer
        Get
            PipeThickness = mvarPipeThickness
        End Get
        Set(ByVal Value As Integer)
            mvarPipeThickness = Value
        End Set
    End Property

    Friend Property TraceType() As TraceTypeEnum
        Get
            Return _TraceType
        End Get
        Set(ByVal value As TraceTypeEnum)
            _TraceType = value
        End Set
    End Property

    Friend Property PowerPerLen() As Single
        Get
            Return _PowerPerLen
        End Get
        Set(ByVal Value As Single)
            _PowerPerLen = Value
        End Set
    End Property
    Friend Property PowerPerLenUnits() As String
        Get
            Return _PowerPerLenUnits
        End Get
        Set(ByVal Value As String)
            _PowerPerLenUnits = Value
        End Set
    End Property

    Friend Property NumTurnsPerLen() As Single
        Get
            Return _NumTurnsPerLen
        End Get
        Set(ByVal Value As Single)
            _NumTurnsPerLen = Value
        End Set
    End Property


    Friend Property NumTurnsPerLenUnits() As String
        Get
            Return _NumTurnsPerLenUnits
        End Get
        Set(ByVal Value As String)
            _NumTurnsPerLenUnits = Value
        End Set
    End Property

    '''''''' Dimension Arrays '''''
    Friend Property DesignAlertSetID(ByVal Index As Integer) As Integer
        Get
            ' Index goes straight into the array with no range check, so an index outside the
            ' array throws unless EXE_Mode handling elsewhere catches it.
            DesignAlertSetID = mvarDesignAlertSetID(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarDesignAlertSetID(Index) = Value
        End Set
    End Property

    Friend Property DesignAlertVersion(ByVal Index As Integer) As Integer
        Get
            DesignAlertVersion = mvarDesignAlertVersion(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarDesignAlertVersion(Index) = Value
        End Set
    End Property

    Friend Property WSLabelDefaultLocation() As Boolean
        Get
            Return _WSLabelDefaultLocation
        End Get
        Set(ByVal Value As Boolean)
            _WSLabelDefaultLocation = Value
        End Set
    End Property

    Friend Property WSLabelColor() As Color
        Get
            Return _WSLabelColor
        End Get
        Set(ByVal Value As Color)
            _WSLabelColor = Value
        End Set
    End Property

    Friend Property WSLabelFont() As Font
        Get
            Return _WSLabelFont
        End Get
        Set(ByVal Value As Font)
            _WSLabelFont = Value
        End Set
    End Property

    Friend Property WSLabelFontItalic() As Integer
        Get
            Return _WSLabelFontItalic
        End Get
        Set(ByVal Value As Integer)
            _WSLabelFontItalic = Value
        End Set
    End Property
    Friend Property WSLabelFontBold() As Integer
        Get
            Return _WSLabelFontBold
        End Get
        Set(ByVal Value As Integer)
            _WSLabelFontBold = Value
        End Set
    End Property
    Friend Property WSLabelFontSize() As Single
        Get
            Return _WSLabelFontSize
        End Get
        Set(ByVal Value As Single)
            _WSLabelFontSize = Value
        End Set
    End Property
    Friend Property WSLabelFontname() As String
        Get
            Return _WSLabelFontname
        End Get
        Set(ByVal Value As String)
            _WSLabelFontname = Value
        End Set
    End Property

    Friend Property LabelText() As String
        Get
            ' Label text is stored only on the diagram label, not in a field of this class.
            LabelText = mGoPipe.AFTLabel.Text
        End Get
        Set(ByVal Value As String)
            mGoPipe.AFTLabel.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Works out the slope of one length segment from the rise between its ends: Sine is rise over
    ''' segment length, Cosine comes from Pythagoras, and Angle is in degrees. The ByRef outputs are
    ''' left unchanged when the segment number is outside 1..mvarNumLengthSegments or either end
    ''' junction index is 0.
    ''' </summary>
    Friend Sub GetPipeAngleValues(ByRef LengthSegNumber As Integer, ByRef LocalAngle As Single, _
                                  ByRef LocalSine As Single, ByRef LocalCosine As Single)
        If EXE_Mode Then On Error Resume Next
        Dim UpEndElev As Single
        Dim DnEndElev As Single

        If LengthSegNumber < 1 Or LengthSegNumber > mvarNumLengthSegments Then Exit Sub
        If UpstreamJctIndex = 0 Or DownstreamJctIndex = 0 Then Exit Sub
        ' Segment 1 starts at this pipe's elevation at the upstream junction and ends at the
        ' stored end elevation of segment 1. The last segment ends at the downstream junction.
        ' Interior segments run from the previous segment's stored end to their own.
        If LengthSegNumber = 1 Then
            UpEndElev = JctObj(UpstreamJctIndex).PipeElevationFeet(mvarNumber)
            DnEndElev = mvarLengthSegmentEndElevFeet(LengthSegNumber)
        ElseIf LengthSegNumber = mvarNumLengthSegments Then
            UpEndElev = mvarLengthSegmentEndElevFeet(LengthSegNumber - 1)
            DnEndElev = JctObj(DownstreamJctIndex).PipeElevationFeet(mvarNumber)
        Else
            UpEndElev = mvarLengthSegmentEndElevFeet(LengthSegNumber - 1)
            DnEndElev = mvarLengthSegmentEndElevFeet(LengthSegNumber)
        End If

        ' protect against large ratio
        If Math.Abs(DnEndElev - UpEndElev) > mvarLengthSegmentLengthFeet(LengthSegNumber) Then
            If DnEndElev > UpEndElev Then
                LocalSine = 1
                LocalCosine = 0
                LocalAngle = 90
            Else
                LocalSine = -1
                LocalCosine = 0
                LocalAngle = -90
            End If
        Else
            ' Example: length 10 and rise 6 give sine 0.6, cosine sqrt(100-36)/10 = 0.8 and angle
            ' atan(0.75), about 36.87 degrees.
            LocalSine = (DnEndElev - UpEndElev) / mvarLengthSegmentLengthFeet(LengthSegNumber)
            LocalCosine = Sqrt(Math.Pow(mvarLengthSegmentLengthFeet(LengthSegNumber), 2) - Math.Pow((DnEndElev - UpEndElev), 2)) / mvarLengthSegmentLengthFeet(LengthSegNumber)
            ' Cosine is 0 when the rise equals the segment length. The angle is then set straight
            ' from the sign of the rise, which avoids dividing by zero in the Atan call.
            If LocalCosine <> 0 Then
                LocalAngle = Math.Atan(LocalSine / LocalCosine) * 180 / 3.1415927
            Else
                LocalAngle = 90 * Math.Sign(DnEndElev - UpEndElev)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets PipeOrientation and, for a single segment, PipeAngle, PipeSineValue and
    ''' PipeCosineValue. For several segments only PipeOrientation is updated here. Nothing changes
    ''' if either end junction index is 0.
    ''' </summary>
    Friend Sub SetPipeOrientation()
        If EXE_Mode Then On Error Resume Next
        Dim UpEndElev As Single
        Dim DnEndElev As Single
        Dim Element As Integer

        If UpstreamJctIndex = 0 Or DownstreamJctIndex = 0 Then Exit Sub
        If mvarNumLengthSegments = 1 Then
            UpEndElev = JctObj(UpstreamJctIndex).PipeElevationFeet(mvarNumber)
            DnEndElev = JctObj(DownstreamJctIndex).PipeElevationFeet(mvarNumber)
            ' Near-equality uses NearRealNumbers with 0.99999 as its third argument. A flat pipe
            ' gets angle 0, sine 0 and cosine 1, and a rise about equal to the length makes the
            ' pipe vertical.
            If NearRealNumbers(UpEndElev, DnEndElev, 0.99999) Then
                PipeOrientation = pipeorientationEnum.pipeorientationHorizontal
                PipeAngle = 0
                PipeSineValue = 0
                PipeCosineValue = 1
            ElseIf NearRealNumbers(Math.Abs(UpEndElev - DnEndElev), mvarLengthSegmentLengthFeet(1), 0.99999) Then
                PipeOrientation = pipeorientationEnum.pipeorientationVertical
                PipeAngle = 90 * Math.Sign(DnEndElev - UpEndElev)
                PipeSineValue = 1 * Math.Sign(DnEndElev - UpEndElev)
                PipeCosineValue = 0
            Else
                ' Sloped single segments take their values from GetPipeAngleValues for segment 1.
                ' They are recast as vertical when that call pins the sine to plus or minus 1,
                ' because the rise exceeded the length.
                PipeOrientation = pipeorientationEnum.pipeorientationAngled
                GetPipeAngleValues(1, PipeAngle, PipeSineValue, PipeCosineValue)
                If Math.Abs(PipeSineValue) = 1 Then
                    PipeOrientation = pipeorientationEnum.pipeorientationVertical
                End If
            End If

        Else
            ' multiple segments:
            ' --use horizontal if all segments are horizontal
            ' --use vertical if all segments are vertical
            For Element = 1 To mvarNumLengthSegments
                ' Each segment's ends are chosen the same way as in GetPipeAngleValues: junction
                ' elevations at the two pipe ends and stored segment-end elevations between them.
                If Element = 1 Then
                    UpEndElev = JctObj(UpstreamJctIndex).PipeElevationFeet(mvarNumber)
                    DnEndElev = mvarLengthSegmentEndElevFeet(Element)
                ElseIf Element = mvarNumLengthSegments Then
                    UpEndElev = mvarLengthSegmentEndElevFeet(Element - 1)
                    DnEndElev = JctObj(DownstreamJctIndex).PipeElevationFeet(mvarNumber)
                Else
                    UpEndElev = mvarLengthSegmentEndElevFeet(Element - 1)
                    DnEndElev = mvarLengthSegmentEndElevFeet(Element)
                End If

                ' Segment 1 sets the starting class. A later segment keeps Horizontal or Vertical
                ' only if the state so far is the same class. A horizontal segment after a
                ' vertical one, or a sloped segment after a horizontal one, falls to the Else
                ' branch and becomes Mixed.
                If NearRealNumbers(UpEndElev, DnEndElev, 0.99999) And _
                    (PipeOrientation = pipeorientationEnum.pipeorientationHorizontal Or Element = 1) Then
                    PipeOrientation = pipeorientationEnum.pipeorientationHorizontal
                ElseIf NearRealNumbers(Math.Abs(UpEndElev - DnEndElev), mvarLengthSegmentLengthFeet(Element), 0.99999) And _
                    (PipeOrientation = pipeorientationEnum.pipeorientationVertical Or Element = 1) Then
                    PipeOrientation = pipeorientationEnum.pipeorientationVertical
                Else
                    ' Once the state is Angled, every later segment keeps it Angled, even a flat
                    ' or vertical one. So the result depends on order: sloped then flat gives
                    ' Angled, while flat then sloped gives Mixed.
                    If PipeOrientation = pipeorientationEnum.pipeorientationAngled Or Element = 1 Then
                        PipeOrientation = pipeorientationEnum.pipeorientationAngled
                    Else
                        PipeOrientation = pipeorientationEnum.pipeorientationMixed
                    End If
                End If
                ' Mixed is final, so the loop stops at the first segment that breaks the pattern.
                If PipeOrientation = pipeorientationEnum.pipeorientationMixed Then Exit Sub
            Next Element
        End If
    End Sub

    Friend ReadOnly Property OutputPipeTemperature(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            ' Location 1 gives the inlet temperature, and any other value gives the outlet
            ' temperature.
            If Location = 1 Then
                OutputPipeTemperature = mvarPipeTempInlet
            Else
                OutputPipeTemperature = mvarPipeTempOutlet
            End If
        End Get
    End Property

    Friend Property HTResistanceOrder(ByVal Index As Integer) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            ' Only indices 1 to 6 are used. Outside that range the getter returns 0 and the setter
            ' does nothing.
            If Index >= 1 And Index <= 6 Then HTResistanceOrder = mvarHTResistanceOrder(Index)
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            If Index >= 1 And Index <= 6 Then mvarHTResistanceOrder(Index) = Value
        End Set
    End Property

    Friend Property ContinousConstraintStatus(ByVal nConst As Integer, ByVal nParam As Integer) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            ' Both indices are checked against the current constraint count and the maximum
            ' parameter count. Out-of-range reads return 0, and out-of-range writes are dropped.
            If nConst > 0 And nConst <= mvarNumConstraints And nParam > 0 And nParam <= mvarMaxNumConstParams Then
                ContinousConstraintStatus = mvarContinousConstraintStatus(nConst, nParam)
            Else
                ContinousConstraintStatus = 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            If nConst > 0 And nConst <= mvarNumConstraints And nParam > 0 And nParam <= mvarMaxNumConstParams Then
                mvarContinousConstraintStatus(nConst, nParam) = Value
            End If
        End Set
    End Property

    Friend ReadOnly Property GetOtherJctIndex(ByVal CurrentJctIndex As Integer) As Integer
        Get
            ' Any index that is not the upstream one, even one that matches neither end, returns
            ' the upstream index. With upstream 3 and downstream 7, passing 3 gives 7, while 7 or
            ' 5 gives 3.
            If UpstreamJctIndex = CurrentJctIndex Then
                GetOtherJctIndex = DownstreamJctIndex
            Else
                GetOtherJctIndex = UpstreamJctIndex
            End If
        End Get
    End Property

    Friend ReadOnly Property JctIndexAtPipeEnd(ByVal EndPoint As Integer) As Integer
        Get
            Select Case EndPoint
                Case 1
                    JctIndexAtPipeEnd = UpstreamJctIndex
                Case 2
                    JctIndexAtPipeEnd = DownstreamJctIndex
                ' Any end point other than 1 or 2 is treated as the upstream end.
                Case Else
                    JctIndexAtPipeEnd = UpstreamJctIndex
            End Select
        End Get
    End Property

    Friend ReadOnly Property GetUltimateLinkPipeIndex(Optional ByVal AllowLinkBasis As Boolean = False) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            Dim LinkPipeNum As Integer
            Dim LocalPipeIndex As Integer
            ' so we do not have to search as far, start with the ultimate link pipe number
            ' if there is no ultimate link pipe, then check if this pipe has a sequence, if so then
            ' check if this pipe is the lowest sequence pipe...if not it should be linked to the last lowsest sequence pipe
            Select Case mvarOptimizeFlag
                ' Returns the PipeObj index of the pipe this one is tied to through LinkData, or
                ' -1. With optOption3 the LinkData value is used directly as the target pipe
                ' number.
                Case optimizeDistributionEnum.optOption3
                    LinkPipeNum = LinkData
                Case optimizeDistributionEnum.optOption1
                    LinkPipeNum = LinkData
                    ' With optOption1 the chain is followed one step further. If this pipe links
                    ' to pipe 12 and pipe 12's LinkData is 5, the target becomes pipe 5. If pipe
                    ' 12's LinkData is not positive, pipe 12 itself is the target. Longer chains
                    ' are not followed beyond that step.
                    LocalPipeIndex = PipeIndexFromTag(LinkPipeNum)
                    If LocalPipeIndex > 0 Then
                        If PipeObj(LocalPipeIndex).LinkData > 0 Then
                            LinkPipeNum = PipeObj(LocalPipeIndex).LinkData
                        ElseIf PipeObj(LocalPipeIndex).LinkData = -1 Then
                            LinkPipeNum = PipeObj(LocalPipeIndex).Number
                        Else
                            LinkPipeNum = PipeObj(LocalPipeIndex).Number
                        End If
                    Else
                        LinkPipeNum = -1
                    End If
                Case Else
                    LinkPipeNum = -1
            End Select
            '
            If LinkPipeNum > 0 Then
                ' check for valid pipe
                LocalPipeIndex = PipeIndexFromTag(LinkPipeNum)
                If LocalPipeIndex > 0 Then
                    GetUltimateLinkPipeIndex = LocalPipeIndex
                Else
                    GetUltimateLinkPipeIndex = -1
                End If
            Else
                ' set to the pipe number of this pipe if any pipes link to this pipe
                If AllowLinkBasis And LinkData = -1 Then
                    ' When there is no link target and AllowLinkBasis is set, LinkData = -1 makes
                    ' this pipe its own basis, so its own index is returned.
                    GetUltimateLinkPipeIndex = PipeIndexFromTag(mvarNumber)
                Else
                    GetUltimateLinkPipeIndex = -1
                End If
            End If
        End Get
    End Property

    Friend ReadOnly Property IsPipeDiscreteOrDependent() As Boolean
        Get
            ' Any other optimize flag leaves the Boolean at its default of False.
            Select Case mvarOptimizeFlag
                Case optimizeDistributionEnum.optOption1, optimizeDistributionEnum.optOption3
                    IsPipeDiscreteOrDependent = True
            End Select
        End Get
    End Property

    Friend Property LinkData() As Integer
        Get
            LinkData = mvarLinkData
        End Get
        Set(ByVal value As Integer)
            If EXE_Mode Then On Error Resume Next
            If mvarLinkData <> value Then
                mvarLinkData = value
            End If
        End Set
    End Property

    Friend Property CostTypeDBDesc(ByVal Index As Integer) As String
        Get
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumCostTypeAmounts Then
                ' Descriptions are stored as a tab-separated list and shown with ", " in place of
                ' the tabs.
                CostTypeDBDesc = ReplaceStringWithString(mvarCostTypeDBDesc(Index), vbTab, ", ", False)
            End If
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumCostTypeAmounts Then
                Dim ElementIndex As Integer
                Dim maxElementLength As Integer
                Dim StringLen As Integer
                Dim ExistsAlready As Boolean
                Dim LocalName As String
                '
                ' if this value is in the list, do nothing
                ElementIndex = 0
                '
                maxElementLength = mvarCostTypeDBDesc(Index).Length

                ExistsAlready = False
                ' The scan stops on a match or when ElementIndex reaches the stored string's
                ' length, so it relies on GetStringData advancing ElementIndex past each
                ' tab-separated element.
                Do While Not ExistsAlready And ElementIndex < maxElementLength

                    GetStringData(mvarCostTypeDBDesc(Index), ElementIndex, sepTypeEnum.septypeTAB, LocalName, StringLen, True)

                    If LocalName = Value Then
                        ExistsAlready = True
                    End If

                Loop
                If Not ExistsAlready Then
                    ' add the original value to the list
                    If maxElementLength = 0 Then
                        mvarCostTypeDBDesc(Index) = Value
                    Else
                        mvarCostTypeDBDesc(Index) = mvarCostTypeDBDesc(Index) & vbTab & Value
                    End If
                End If
            End If
        End Set
    End Property

    Friend Property AddLossCostTypeDBDesc(ByVal Index As Integer) As String
        Get
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumAddLossCostTypeAmounts Then
                ' Same tab-separated, no-duplicates list as CostTypeDBDesc, kept for the
                ' additional-loss cost types and bounded by their own count.
                AddLossCostTypeDBDesc = ReplaceStringWithString(mvarAddLossCostTypeDBDesc(Index), vbTab, ", ", False)
            End If
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumAddLossCostTypeAmounts Then
                Dim ElementIndex As Integer
                Dim maxElementLength As Integer
                Dim StringLen As Integer
                Dim ExistsAlready As Boolean
                Dim LocalName As String
                '
                ' if this value is in the list, do nothing
                ElementIndex = 0
                '
                maxElementLength = mvarAddLossCostTypeDBDesc(Index).Length

                ExistsAlready = False
                Do While Not ExistsAlready And ElementIndex < maxElementLength

                    GetStringData(mvarAddLossCostTypeDBDesc(Index), ElementIndex, sepTypeEnum.septypeTAB, LocalName, StringLen, True)

                    If LocalName = Value Then
                        ExistsAlready = True
                    End If

                Loop
                If Not ExistsAlready Then
                    ' add the original value to the list
                    If maxElementLength = 0 Then
                        mvarAddLossCostTypeDBDesc(Index) = Value
                    Else
                        mvarAddLossCostTypeDBDesc(Index) = mvarAddLossCostTypeDBDesc(Index) & vbTab & Value
                    End If
                End If
            End If
        End Set
    End Property

    Friend ReadOnly Property NumCostTypeAmounts(Optional ByVal LocalPipeCostType As objtypesEnum = objtypesEnum.objtypePipe) As Integer
        Get
            ' Chooses between the pipe and the additional-loss cost lists. Any other object type
            ' returns 0.
            Select Case LocalPipeCostType
                Case objtypesEnum.objtypePipe
                    NumCostTypeAmounts = mvarNumCostTypeAmounts
                Case objtypesEnum.objtypeAddLoss
                    NumCostTypeAmounts = mvarNumAddLossCostTypeAmounts
            End Select
        End Get
    End Property

    Friend ReadOnly Property NumCostDBsUsed() As Integer
        Get
            NumCostDBsUsed = mvarNumCostDBsUsed
        End Get
    End Property

    Friend ReadOnly Property NumCostMults() As Integer
        Get
            NumCostMults = mvarNumCostMults
        End Get
    End Property

    Friend Property Losses() As Single
        Get
            Losses = mvarLosses
        End Get
        Set(ByVal Value As Single)
            mvarLosses = Value
        End Set
    End Property


    Friend Property AddLossCostType(ByVal Index As Integer) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            ' Indices run from 1 to the add-loss count. Outside that range the getter returns 0
            ' and the setter ignores the value.
            If Index > 0 And Index <= mvarNumAddLossCostTypeAmounts Then AddLossCostType = mvarAddLossCostType(Index)
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumAddLossCostTypeAmounts Then mvarAddLossCostType(Index) = Value
        End Set
    End Property


    Friend Property CostType(ByVal Index As Integer) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            ' Indices run from 1 to the pipe cost-type count, and the out-of-range handling
            ' matches AddLossCostType.
            If Index > 0 And Index <= mvarNumCostTypeAmounts Then CostType = mvarCostType(Index)
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumCostTypeAmounts Then mvarCostType(Index) = Value
        End Set
    End Property

    Friend ReadOnly Property GetCostForType(ByVal LocalCostType As optobjCostTypeEnum, Optional ByVal LocalPipeCostType As objtypesEnum = objtypesEnum.objtypePipe) As Single
        Get
            ' Returns the amount of the first entry whose cost type matches, searching the list
            ' chosen by LocalPipeCostType. It returns 0 when nothing matches or the list is empty.
            If EXE_Mode Then On Error Resume Next
            Dim CTIndex As Integer
            GetCostForType = 0
            '
            Select Case LocalPipeCostType
                Case objtypesEnum.objtypePipe
                    For CTIndex = 1 To mvarNumCostTypeAmounts
                        If mvarCostType(CTIndex) = LocalCostType Then
                            GetCostForType = mvarCostTypeAmount(CTIndex)
                            Exit For
                        End If
                    Next CTIndex
                Case objtypesEnum.objtypeAddLoss
                    For CTIndex = 1 To mvarNumAddLossCostTypeAmounts
                        If mvarAddLossCostType(CTIndex) = LocalCostType Then
                            GetCostForType = mvarAddLossCostTypeAmount(CTIndex)
                            Exit For
                        End If
                    Next CTIndex
            End Select
            '
            If GetCostForType > GetSpecialOutputFlags(0, True) Then Exit Property
            GetCostForType = GetCostForType


        End Get
    End Property

    Friend Property PipeLossString() As String
        Get
            PipeLossString = mvarPipeLossString
        End Get
        Set(ByVal Value As String)
            mvarPipeLossString = Value
            ' The new string is parsed into the fitting-loss object before UpdateAdditionalLossK
            ' runs, so the K update works from the parsed losses.
            mvarAddLossObj.ParseLossString(mvarPipeLossString, False)
            UpdateAdditionalLossK(diaChangeEnum.diaInput)
        End Set
    End Property

    Friend Property PartialFullPct() As Single
        Get
            PartialFullPct = mvarPartialFullPct
        End Get
        Set(ByVal Value As Single)
            mvarPartialFullPct = Value
            ' support partially full by checking the sign 
            If mvarPartialFullPct >= 0 Then
                SupportsPartiallyFull = True
            Else
                SupportsPartiallyFull = False
            End If
            ' The shared check runs only when this pipe's setting now differs from
            ' PipesSupportPartiallyFull.
            If SupportsPartiallyFull <> PipesSupportPartiallyFull Then CheckPipesSupportPartiallyFull()
        End Set
    End Property

    Friend ReadOnly Property AddLossObj() As PipeFittingLoss
        Get
            AddLossObj = mvarAddLossObj
        End Get
    End Property

    Friend Property PipeSizeRangeName() As String
        Get
            PipeSizeRangeName = mvarPipeSizeRangeName
        End Get
        Set(ByVal Value As String)
            ' Writing the same name again changes nothing.
            If mvarPipeSizeRangeName = Value Then Exit Property
            mvarPipeSizeRangeName = Value

        End Set
    End Property

    Friend Property CostTypeAmount(ByVal Index As Integer) As Double
        Get
            Dim CTIndex As Integer
            If EXE_Mode Then On Error Resume Next
            ' Index 0 is accepted here and returns the running total kept in slot 0. If the array
            ' is Nothing, the result is 0.
            If mvarCostTypeAmount Is Nothing Then Exit Property
            If Index >= 0 And Index <= mvarNumCostTypeAmounts Then CostTypeAmount = mvarCostTypeAmount(Index)
        End Get
        Set(ByVal Value As Double)
            Dim CTIndex As Integer
            If EXE_Mode Then On Error Resume Next
            ' An index outside 1..count is not stored, but the total below is still rebuilt.
            If Index > 0 And Index <= mvarNumCostTypeAmounts Then mvarCostTypeAmount(Index) = Value
            ' update the total cost type
            mvarCostTypeAmount(0) = 0
            For CTIndex = 1 To mvarNumCostTypeAmounts
                If mvarCostTypeAmount(CTIndex) > GetSpecialOutputFlags(0, True) Then
                    mvarCostTypeAmount(0) = mvarCostTypeAmount(0) + mvarCostTypeAmount(CTIndex)
                End If
            Next CTIndex
        End Set
    End Property

    Friend Property AddLossCostTypeAmount(ByVal Index As Integer) As Double
        Get
            Dim CTIndex As Integer
            If EXE_Mode Then On Error Resume Next
            ' Unlike CostTypeAmount, index 0 is rejected here, so the add-loss total in slot 0
            ' cannot be read through this property.
            If Index > 0 And Index <= mvarNumAddLossCostTypeAmounts Then AddLossCostTypeAmount = mvarAddLossCostTypeAmount(Index)
        End Get
        Set(ByVal Value As Double)
            Dim CTIndex As Integer
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumAddLossCostTypeAmounts Then mvarAddLossCostTypeAmount(Index) = Value
            ' update the total cost type
            mvarAddLossCostTypeAmount(0) = 0
            For CTIndex = 1 To mvarNumAddLossCostTypeAmounts
                If mvarAddLossCostTypeAmount(CTIndex) > GetSpecialOutputFlags(0, True) Then
                    mvarAddLossCostTypeAmount(0) = mvarAddLossCostTypeAmount(0) + mvarAddLossCostTypeAmount(CTIndex)
                End If
            Next CTIndex
        End Set
    End Property

    Friend ReadOnly Property GetConstraintIndexForPipe(ByVal ConstraintName As String) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            Dim ConstIndex As Integer
            ' Returns the 1-based position of the first constraint with exactly this name, or 0 if
            ' there is none.
            GetConstraintIndexForPipe = 0
            '
            For ConstIndex = 1 To mvarNumConstraints
                If mvarConstraintName(ConstIndex) = ConstraintName Then
                    GetConstraintIndexForPipe = ConstIndex
                    Exit For
                End If
            Next ConstIndex
        End Get
    End Property

    Friend ReadOnly Property AbsoluteLabelX_VR() As Single
        Get
            ' VRLabelX is an offset from XCenter. For example, offset 15 with XCenter 100 gives
            ' 115. Values at or below -999990 fall back to XCenter alone.
            If VRLabelX > -999990 Then
                AbsoluteLabelX_VR = VRLabelX + XCenter
            Else
                AbsoluteLabelX_VR = XCenter
            End If
        End Get
    End Property

    Friend ReadOnly Property AbsoluteLabelY_VR() As Single
        Get
            ' Same offset-or-fallback rule as AbsoluteLabelX_VR, applied to the Y offset and
            ' YCenter.
            If VRLabelY > -999990 Then
                AbsoluteLabelY_VR = VRLabelY + YCenter
            Else
                AbsoluteLabelY_VR = YCenter
            End If
        End Get
    End Property


    Friend ReadOnly Property AbsoluteLabelX() As Single
        Get
            ' LabelX is taken as an offset and added to XCenter to give the absolute position.
            AbsoluteLabelX = LabelX + XCenter
        End Get
    End Property

    Friend ReadOnly Property AbsoluteLabelY() As Single
        Get
            AbsoluteLabelY = LabelY + YCenter
        End Get
    End Property

    Friend Property bulkMod() As Single
        Get
            bulkMod = mvarbulkMod
        End Get
        Set(ByVal Value As Single)
            ' The wavespeed is recomputed only when the bulk modulus actually changes.
            If mvarbulkMod = Value Then Exit Property
            mvarbulkMod = Value
            UpdateWavespeed()
        End Set
    End Property

End Class
