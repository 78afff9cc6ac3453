Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports CodeBase.Units_Mod
Imports CodeBase.Utilities_Math
Imports CodeBase.frmWorkspace
Imports CodeBase.PipeBase_Mod
Imports CodeBase.GlobalDeclarations
Imports CodeBase.JunctionBase_Mod
Imports CodeBase.CommonStrings
Imports CodeBase.ComponentData
Imports CodeBase.Annotation_Cls
Imports CodeBase.CommonFiles
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports CodeBase.PumpComponent_Mod
Imports DevExpress.XtraCharts.Native
Imports CodeBase.InputFileData_Mod
Imports DevExpress.XtraCharts
Imports CodeBase.ComponentGeometry_Mod
Imports VB6 = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports CodeBase.SectionCommonData_Mod
Imports DevExpress.XtraEditors.ImageGallery
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraLayout
Imports CodeBase.PipingComponent_Cls
Imports CodeBase.PropertyNodes_Mod
Imports CodeBase.Fluids_Mod
Imports CodeBase.Solver_NET_COM_Interface_MOD
Imports Northwoods.Go
Imports Northwoods.Go.Draw
Partial Friend Class Pipe_Cls

    Friend Function SetConnectedJcts(Optional ByRef FastCheck As Boolean = True, Optional ByVal FromLoad As Boolean = False) As Integer
        'Returns 0 for no invalid changes; -1 for too complicated. could also be a JCT that is closed
        Dim UpstreamJctIndex1 As Integer 'indexes and tags of graphic parent junctions;
        Dim DownstreamJctIndex1 As Integer
        Dim ii As Integer
        Dim PipeEndJctIndex As Integer
        Dim PipeEndJctTag As Integer
        Dim X As Integer
        Dim JCol As GoCollection
        Dim JObj As GoObject
        Dim FoundTooComplicated As Boolean
        Dim PipeGraphic As AFTView_Pipe

        Dim Temp As JunctionCommon
        ' Labels are junction numbers (tags), and 0 means the end is unattached. These indexes are
        ' taken before any label changes, so they still point at the old junctions when the end
        ' has moved away.
        If Me.UpstreamJctLabel > 0 Then UpstreamJctIndex1 = JctIndexFromTag(UpstreamJctLabel)
        If Me.DownstreamJctLabel > 0 Then DownstreamJctIndex1 = JctIndexFromTag(DownstreamJctLabel)

        With Me
            ' Both graphic ports are cleared before the ends are worked out again.
            GoPipe.ToPort = Nothing
            GoPipe.FromPort = Nothing
            FoundTooComplicated = False
            PipeEndJctTag = 0
            If Me.UpstreamJctLabel > 0 And FastCheck = True Then
                'use fixed piping junctions 
                ' Try fast check to see if ends are still what they were
                ii = UpstreamJctIndex1 'index number of Jct
                If ii > 0 Then
                    Temp = JctObj(ii)
                    With Temp.GoJunction.Image
                        ' The fast path keeps the old junction only while its image still contains
                        ' the pipe's start point. Otherwise the tag stays 0 and the full search
                        ' runs.
                        If .Bounds.Contains(PointStart) = True Then
                            PipeEndJctTag = Temp.Number
                        Else
                            'it is no longer there
                        End If
                    End With
                    Temp = Nothing
                Else
                    'not found, search for a JCT
                End If
            End If
            If PipeEndJctTag = 0 Then
                'end points did not change or we do not know which is which
                JCol = FORMWorkspace.DiagramWS.PickObjectsInRectangle(True, True, GoPipe.Bounds, GoPickInRectangleStyle.SelectableOnly, Nothing, 100)
                For Each JObj In JCol
                    If TypeOf JObj Is AFTView_Junction Then
                        With CType(JObj, AFTView_Junction).Image
                            If .Bounds.Contains(PointStart) = True Then
                                PipeEndJctTag = CType(JObj, AFTView_Junction).AFTJunction.Number
                                Exit For
                            End If
                        End With
                    End If
                Next
            End If

            'Different subs may over ride connect routine used in loads, etc.
            If PipeEndJctTag > 0 Then
                PipeEndJctIndex = JctIndexFromTag(PipeEndJctTag)
                If JctObj(PipeEndJctIndex).PipeConnectedAt(mvarNumber) = 0 Then
                    ' The sign of the pipe number marks the end: -mvarNumber is this pipe's
                    ' upstream end at the junction and +mvarNumber its downstream end. The same
                    ' sign must be used in AddPipe and RemovePipe for an end.
                    X = JctObj(PipeEndJctIndex).AddPipe(-mvarNumber, -1, False, FromLoad)
                    If X > 0 Then
                        'It is at a closed junction.
                        PipeEndJctTag = 0
                    ElseIf (X = -1) Then
                        'Already connected too compilicated to handle
                        FoundTooComplicated = True
                    Else
                        'we have connected the pipe to the junction and it is open
                    End If
                End If
            End If
            If UpstreamJctLabel <> PipeEndJctTag And UpstreamJctLabel > 0 Then
                'Remove JCT
                'pipe end changed would need to remove pipe from its old junction is it is different or it is not connected
                PipeEndJctIndex = JctIndexFromTag(UpstreamJctLabel)
                If PipeEndJctIndex > 0 Then
                    X = JctObj(PipeEndJctIndex).RemovePipe(-mvarNumber)
                    'We do not really care if it is not found since we will add the correct JCT is is connected
                    If X = -1 Then FoundTooComplicated = True
                End If
            ElseIf PipeEndJctTag = DownstreamJctLabel And PipeEndJctTag > 0 Then
                'remove from down stream
                PipeEndJctIndex = JctIndexFromTag(DownstreamJctLabel)
                If PipeEndJctIndex > 0 Then
                    X = JctObj(PipeEndJctIndex).RemovePipe(mvarNumber)
                    If X = -1 Then FoundTooComplicated = True
                End If
            Else

            End If

            If UpstreamJctLabel <> PipeEndJctTag And PipeEndJctTag > 0 Then
                'add JCT
                'Do not need to add JCT, only add the pipe it may already be connected
                PipeEndJctIndex = JctIndexFromTag(PipeEndJctTag)
                If PipeEndJctIndex > 0 Then
                    X = JctObj(PipeEndJctIndex).AddPipe(-mvarNumber, -1, False, FromLoad)
                    If X > 0 Then
                        'It is at a closed junction.
                    Else
                        UpstreamJctLabel = PipeEndJctTag
                        UpstreamJctIndex = PipeEndJctIndex
                        'Already connected too compilicated to handle
                        If X = -1 Then FoundTooComplicated = True
                    End If
                Else 'Invalid Tag, could not find it
                    UpstreamJctLabel = 0
                    UpstreamJctIndex = 0
                End If
            ElseIf PipeEndJctTag = 0 Then
                'no pipe end set
                UpstreamJctLabel = 0
                UpstreamJctIndex = 0
            Else
                'even if it connected we might not have touched it so set index anyway 
                If UpstreamJctLabel > 0 Then UpstreamJctIndex = JctIndexFromTag(UpstreamJctLabel)

            End If

            PipeEndJctTag = 0
            If DownstreamJctLabel > 0 And FastCheck = True Then
                'use fixed piping junctions 
                ' Try fast check to see if ends are still what they were
                ii = DownstreamJctIndex1 'index number of Jct
                If ii > 0 Then
                    Temp = JctObj(ii)
                    With Temp.GoJunction.Image
                        If .Bounds.Contains(PointEnd) = True Then
                            PipeEndJctTag = Temp.Number
                        Else
                            'it is no longer there
                        End If
                    End With
                    Temp = Nothing
                Else
                    'not found, search for a JCT
                End If
            End If
            If PipeEndJctTag = 0 Then
                'end points did not change or we do not know which is which
                JCol = FORMWorkspace.DiagramWS.PickObjectsInRectangle(True, True, GoPipe.Bounds, GoPickInRectangleStyle.SelectableOnly, Nothing, 100)
                For Each JObj In JCol
                    If TypeOf JObj Is AFTView_Junction Then
                        With CType(JObj, AFTView_Junction).Image
                            If .Bounds.Contains(PointEnd) = True Then
                                PipeEndJctTag = CType(JObj, AFTView_Junction).AFTJunction.Number
                                Exit For
                            End If
                        End With
                    End If
                Next
            End If

            If PipeEndJctTag > 0 Then
                PipeEndJctIndex = JctIndexFromTag(PipeEndJctTag)
                If JctObj(PipeEndJctIndex).PipeConnectedAt(mvarNumber) = 0 Then
                    X = JctObj(PipeEndJctIndex).AddPipe(mvarNumber, -1, False, FromLoad)
                    If X > 0 Then
                        'It is at a closed junction.
                        PipeEndJctTag = 0
                    ElseIf (X = -1) Then
                        'Already connected too compilicated to handle
                        FoundTooComplicated = True
                    Else
                        'we have connected the pipe to the junction and it is open
                    End If
                End If

            End If
            If DownstreamJctLabel <> PipeEndJctTag And DownstreamJctLabel > 0 Then
                'Remove JCT
                'pipe end changed would need to remove pipe from its old junction is it is different or it is not connected
                PipeEndJctIndex = JctIndexFromTag(DownstreamJctLabel)
                If PipeEndJctIndex > 0 Then
                    X = JctObj(PipeEndJctIndex).RemovePipe(mvarNumber)
                    'We do not really care if it is not found since we will add the correct JCT is is connected
                    If X = -1 Then FoundTooComplicated = True
                End If
            ElseIf PipeEndJctTag = UpstreamJctLabel And PipeEndJctTag > 0 Then
                'remove from up stream
                PipeEndJctIndex = JctIndexFromTag(UpstreamJctLabel)
                If PipeEndJctIndex > 0 Then
                    X = JctObj(PipeEndJctIndex).RemovePipe(-mvarNumber)
                    If X = -1 Then FoundTooComplicated = True
                Else
                    'could not find index
                End If
            Else

            End If

            If DownstreamJctLabel <> PipeEndJctTag And PipeEndJctTag > 0 Then
                'add JCT
                'Do not need to add JCT, only add the pipe it may already be connected
                PipeEndJctIndex = JctIndexFromTag(PipeEndJctTag)
                If PipeEndJctIndex > 0 Then
                    X = JctObj(PipeEndJctIndex).AddPipe(mvarNumber, -1, False, FromLoad)
                    If X > 0 Then
                        'It is at a closed junction.
                    Else
                        DownstreamJctLabel = PipeEndJctTag
                        DownstreamJctIndex = PipeEndJctIndex
                        'Already connected too compilicated to handle
                        If X = -1 Then FoundTooComplicated = True
                    End If
                Else 'Invalid Tag, could not find it
                    DownstreamJctLabel = 0
                    DownstreamJctIndex = 0
                End If
            ElseIf PipeEndJctTag = 0 Then
                'no pipe end set
                DownstreamJctLabel = 0
                DownstreamJctIndex = 0
            Else
                'even if it connected we might not have touched it so set index anyway 
                If DownstreamJctLabel > 0 Then DownstreamJctIndex = JctIndexFromTag(DownstreamJctLabel)

            End If

            'Find a closed JCT on either end 
            PipeEndJctIndex = JctIndexFromTag(UpstreamJctLabel)
            If PipeEndJctIndex > 0 Then
                If String.IsNullOrEmpty(JctObj(PipeEndJctIndex).JctClosedBy) = False Then FoundTooComplicated = True
            End If
            PipeEndJctIndex = JctIndexFromTag(DownstreamJctLabel)
            If PipeEndJctIndex > 0 Then
                If String.IsNullOrEmpty(JctObj(PipeEndJctIndex).JctClosedBy) = False Then FoundTooComplicated = True
            End If

            'We need to connnect everone and not stop just because of the failure are not connected.
            SetConnectedJcts = CInt(FoundTooComplicated)
            PipeGraphic = GoPipe
            ' When the end is now unattached, the old junction is refreshed instead, so it can
            ' update its own list of connected pipes.
            If UpstreamJctIndex > 0 Then
                JctObj(UpstreamJctIndex).SetConnectedPipes(True, FromLoad)
            Else
                If UpstreamJctIndex1 > 0 Then
                    JctObj(UpstreamJctIndex1).SetConnectedPipes(True, FromLoad)
                End If
            End If
            If DownstreamJctIndex > 0 Then
                JctObj(DownstreamJctIndex).SetConnectedPipes(True, FromLoad)
            Else
                If DownstreamJctIndex1 > 0 Then
                    JctObj(DownstreamJctIndex1).SetConnectedPipes(True, FromLoad)
                End If
            End If
            ' The first and last points of the stored path, at index 1 and index PointsCount, are
            ' snapped to the junction centers. This happens only for ends that are attached.
            If UpstreamJctIndex > 0 Then
                mvarX(1) = JctObj(UpstreamJctIndex).GoJunction.Center.X
                mvarY(1) = JctObj(UpstreamJctIndex).GoJunction.Center.Y
            End If
            If DownstreamJctIndex > 0 Then
                mvarX(GoPipe.RealLink.PointsCount) = JctObj(DownstreamJctIndex).GoJunction.Center.X
                mvarY(GoPipe.RealLink.PointsCount) = JctObj(DownstreamJctIndex).GoJunction.Center.Y
            End If
        End With
    End Function

    Private Sub IDChange()
        'call this after change in location or ID so we just have a nice diameter in feet.
        '7/28/05 Add setting of IDFeet when noncylindrical geometry is input/selected/loaded.
        'now calculates the area from the ducct dimensions and 
        'sets the ID from the area so we have a hydraulic diameter so it is based on how much of an obstruction
        'It provides.
        Dim Perimeter As Single
        Dim E As Single
        ' In EXE mode a run-time error moves on to the next statement instead of being raised.
        If EXE_Mode = True Then
            On Error Resume Next
        End If
        With Me
            ' The previous diameter is kept to decide below whether the model's max/min must be
            ' rescanned.
            E = mvarIDFeet
            ' Width and height are zeroed first, so any geometry other than a rectangle leaves
            ' them, and their solver copies, at 0.
            mvarDuctWidthFeet = 0
            mvarDuctHeightFeet = 0
            Select Case Geometry
                Case 0, 3 'Cylinder or user specified area
                    ' Only cases 0, 2, 3 and 4 are handled. For any other geometry the diameter
                    ' keeps its old value and is still copied to the solver fields below.
                    If UnitsExist(mvarIDUnits) = True And mvarID > 0 Then
                        mvarIDFeet = Convert_To_Feet(mvarIDUnits) * mvarID
                    Else
                        mvarIDUnits = "None"
                        mvarIDFeet = 0.0#
                        mvarArea = 0.0#
                    End If
                Case 4 'Rectangual duct
                    If UnitsExist(mvarNonCylinderDimension1Units) = True And mvarNonCylinderDimension1 > 0 Then
                        mvarDuctWidthFeet = mvarNonCylinderDimension1 * Convert_To_Feet(mvarNonCylinderDimension1Units)
                    Else
                        mvarNonCylinderDimension1Units = "None"
                        mvarNonCylinderDimension1 = 0.0#
                        mvarDuctWidthFeet = 0.0#
                    End If
                    If UnitsExist(mvarNonCylinderDimension2Units) = True And mvarNonCylinderDimension2 > 0 Then
                        mvarDuctHeightFeet = mvarNonCylinderDimension2 * Convert_To_Feet(mvarNonCylinderDimension2Units)
                    Else
                        mvarNonCylinderDimension2Units = "None"
                        mvarNonCylinderDimension2 = 0.0#
                        mvarDuctHeightFeet = 0.0#
                    End If
                    'Passages area and wetted perimeter do not include structural elements and insulation
                    If mvarDuctWidthFeet > 0 And mvarDuctHeightFeet > 0 Then
                        mvarArea = mvarDuctWidthFeet * mvarDuctHeightFeet
                        Perimeter = 2.0# * mvarDuctWidthFeet + 2.0# * mvarDuctHeightFeet
                        ' Hydraulic diameter is 4 × area ÷ perimeter. A 2 ft × 1 ft duct gives
                        ' area 2 ft², perimeter 6 ft and a diameter of 1.333 ft. A 1 ft square
                        ' gives 1 ft.
                        mvarIDFeet = 4 * mvarArea / Perimeter
                    Else
                        mvarIDFeet = 0.0#
                        mvarArea = 0.0#
                    End If
                Case 2 'circle segment
                    'Find Area
                    Dim ID2 As Single
                    If UnitsExist(mvarNonCylinderDimension1Units) = True And mvarNonCylinderDimension1 > 0 Then
                        ' The first dimension is an area, so it is converted with the
                        ' squared-units factor, not the length factor.
                        mvarArea = mvarNonCylinderDimension1 * Convert_To_Feet_Squared(mvarNonCylinderDimension1Units)
                    Else
                        mvarNonCylinderDimension1Units = "None"
                        mvarNonCylinderDimension1 = 0.0#
                        mvarArea = 0.0#
                    End If
                    If UnitsExist(mvarNonCylinderDimension2Units) = True And mvarNonCylinderDimension2 > 0 Then
                        ID2 = mvarNonCylinderDimension2 * Convert_To_Feet(mvarNonCylinderDimension2Units)
                    Else
                        mvarNonCylinderDimension2Units = "None"
                        mvarNonCylinderDimension2 = 0.0#
                    End If
                    'Passages area and wetted perimeter do not include structural elements and insulation
                    If mvarArea > 0 And ID2 > 0 Then
                        ' For example, an area of 0.5 ft² with a second dimension of 1 ft gives 4
                        ' × 0.5 ÷ 1 = 2 ft.
                        mvarIDFeet = 4 * mvarArea / ID2
                    Else
                        mvarIDFeet = 0.0#
                    End If
                    'Post the resluts to User Data controls so we will not have a loss or gain of precision.
                    If UnitsExist(IDUnits) = True Then
                        mvarID = mvarIDFeet * Convert_From_Feet(IDUnits)
                    End If
            End Select
            ' The solver copies are overwritten from the input values every time this runs, so any
            ' earlier solver-side change is lost.
            mvarSolverIDFeet = mvarIDFeet
            mvarSolverDuctWidthFeet = mvarDuctWidthFeet
            mvarSolverDuctHeightFeet = mvarDuctHeightFeet
            ' While LoadFlag is set, the model max/min diameters are not touched.
            If LoadFlag = False Then
                ' If the old diameter was the model's max or min, this pipe may have held that
                ' extreme, so a full rescan is needed. Otherwise the bounds only need widening.
                If E = WorkspacePref.MaxDiameter Or E = WorkspacePref.MinDiameter Then
                    FindMaxMinDia()
                Else
                    If mvarIDFeet > WorkspacePref.MaxDiameter Then
                        WorkspacePref.MaxDiameter = mvarIDFeet
                    End If
                    ' A diameter cleared to 0 by bad input is compared like any other, so it can
                    ' pull MinDiameter down to 0.
                    If mvarIDFeet < WorkspacePref.MinDiameter Then
                        WorkspacePref.MinDiameter = mvarIDFeet
                    End If
                End If
            End If
        End With
    End Sub

    Friend Sub DuctWidthFeetSet(ByRef vdata As Double, Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)
        'diaChangeType:
        '  1 = vdata is a changed diameter from the input control on the pipe dialog
        '  2 = vdata is a changed diameter from a change in a control on the workspace during the solve
        '  3 = vdata is a change (by the program) in the diameter to a reduced diameter, reading from the pipe track file
        '  4 = vdata is a change (by the program) in the diameter based on a solver update for the solver next diameter
        With Me
            If EXE_Mode = True Then
                On Error Resume Next
            End If
            Select Case diaChangeType
                Case diaChangeEnum.diaInput
                    ' The area is recalculated only when the value actually changes.
                    If mvarDuctWidthFeet <> vdata Then
                        mvarDuctWidthFeet = vdata
                        CalcPipeArea(diaChangeEnum.diaInput, False)
                    End If
                Case diaChangeEnum.diaSolver
                    ' The Single field is widened for comparison. A Double that Single cannot hold
                    ' exactly always differs, so the area is recalculated and the stored value is
                    ' rounded to Single.
                    If mvarSolverDuctWidthFeet <> vdata Then
                        mvarSolverDuctWidthFeet = vdata
                        CalcPipeArea(diaChangeEnum.diaSolver, False)
                    End If
                ' The reduced change types only write the log. The width is not changed.
                Case diaChangeEnum.diaInputReduced, diaChangeEnum.diaSolverReduced
                    WriteLog()
            End Select
        End With
    End Sub

    ''' <summary>
    ''' The setter is empty, so assigning to dz has no effect.
    ''' </summary>
    Friend Property dz(ByVal LocalSection As Long) As Single 'relative elevation difference between ends of given section
        Get
            ' Sections are numbered from 1 to NSections. Outside that range the getter asserts in
            ' debug builds and returns 0.
            If LocalSection >= 1 And LocalSection <= NSections Then
                dz = mvarDZ(LocalSection)
            Else
                Debug.Assert(False) 'oops
            End If
        End Get
        Set(ByVal value As Single)
            'You should not set this, it is set on the thermal solve
        End Set

    End Property

    Friend Sub DuctHeightFeetSet(ByRef vdata As Double, Optional ByRef diaChangeType As diaChangeEnum = diaChangeEnum.diaInput)
        'diaChangeType:
        '  1 = vdata is a changed diameter from the input control on the pipe dialog
        '  2 = vdata is a changed diameter from a change in a control on the workspace during the solve
        '  3 = vdata is a change (by the program) in the diameter to a reduced diameter, reading from the pipe track file
        '  4 = vdata is a change (by the program) in the diameter based on a solver update for the solver next diameter
        With Me
            If EXE_Mode = True Then
                On Error Resume Next
            End If
            Select Case diaChangeType
                Case diaChangeEnum.diaInput
                    If Me.mvarDuctHeightFeet <> vdata Then
                        Me.mvarDuctHeightFeet = vdata
                        CalcPipeArea(diaChangeEnum.diaInput, False)
                    End If
                Case diaChangeEnum.diaSolver
                    ' The Single field is widened for comparison. A Double that Single cannot hold
                    ' exactly always differs, so the area is recalculated and the stored value is
                    ' rounded to Single.
                    If mvarSolverDuctHeightFeet <> vdata Then
                        mvarSolverDuctHeightFeet = vdata
                        CalcPipeArea(diaChangeEnum.diaSolver, False)
                    End If
                ' The reduced change types only write the log. The height is not changed.
                Case diaChangeEnum.diaInputReduced, diaChangeEnum.diaSolverReduced
                    WriteLog()
            End Select
        End With
    End Sub

End Class
