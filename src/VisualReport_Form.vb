Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Northwoods.Go
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraBars

Partial Friend Class VisualReport_Form
    Inherits System.Windows.Forms.Form

    Friend WithEvents tb_ZoomGlobalTrack As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemZoomTrackBar4 As DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar
    Friend WithEvents SB_PipeInfo As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents SBR_Text As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents SB_JunctionInfo As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarEditItem1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemTextEdit6 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BarListItem1 As DevExpress.XtraBars.BarListItem
    Friend WithEvents BarStaticItem5 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RepositoryItemHyperLinkEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    Friend WithEvents LinkLBL_VRLayers As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLBL_ViewBaseLayer As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLBL_HideVisualReport As System.Windows.Forms.LinkLabel

    Private mvarContentExists As Boolean
    Private mvarVisualReportMode As visualReportModeEnum
    Private mvarAnnotationCreationEnabled As Boolean
    ''' <summary>Index of the annotation the mouse went down on (0: none).</summary>
    Private AnnotationObject As Integer
    Private AnchorX, AnchorY As Single
    Private DragX, DragY As Single
    Private FirstGraphic, EscapeKeyPressed, ReadyToUpdate As Boolean
    Friend Zoom As Double
    Friend MarginLeft, MarginRight, MarginTop, MarginBottom As Single
    Friend FitToPage, AllBW, PrintBWIcons, PrintBackgroundPicture, PrintGrid As Integer
    Friend MaxImageControlIndex As Integer
    ''' <summary>The diagram's pipe and junction labels (Tag: minus the pipe index, or the junction index).</summary>
    Friend ReadOnly LBL_ObjText As New List(Of AFTDiagramLabel)
    ''' <summary>The colour scale, low to high values.</summary>
    Friend PipeAnimationColors() As Color = {Color.Blue, Color.Cyan, Color.Lime, Color.Yellow, Color.Red}
    ''' <summary>The time step shown (a solver step; the file holds every Frequency-th).</summary>
    Friend PipeAnimationCurrentStep As Long
    Friend PipeAnimationMode As AnimationModeEnum = AnimationModeEnum.AnimationModeStop
    ''' <summary>The colour scale drawn under the diagram (Legend button).</summary>
    Friend ReadOnly Legend As New GoAFTLegend

    Friend Sub ClearAnnotationIndex()
        ' Zero is the no-annotation value that the mouse handlers test for.
        AnnotationObject = 0
    End Sub

#Region "Properties - Visual Report Form"

    ''' <summary>
    ''' The flag and the report toolbar buttons (legend, fonts, copy, zoom header) are kept in step.
    ''' Setting it to False disables all of them.
    ''' </summary>
    Friend Property ContentExists() As Boolean
        Get
            ContentExists = mvarContentExists
        End Get
        Set(ByVal value As Boolean)

            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.TB_VR_LEGEND.Enabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.TB_VR_LEGEND.Enabled = value
            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.TB_VR_FONTS.Enabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.TB_VR_FONTS.Enabled = value
            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.TB_VR_FONT_INC.Enabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.TB_VR_FONT_INC.Enabled = value
            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.TB_VR_FONT_DEC.Enabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.TB_VR_FONT_DEC.Enabled = value
            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.TB_VR_COPY.Enabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.tb_VR_Copy.Enabled = value
            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.TB_ZOOMHEADER_VR.Enabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.TB_ZOOMHEADER_VR.Enabled = value
            mvarContentExists = value

        End Set
    End Property

    ''' <summary>
    ''' The new mode is stored before the toolbar changes. Pan installs and starts an AFTPan tool.
    ''' Any other mode except Annotate stops the current tool and restarts the default one. Annotate
    ''' leaves the current tool in place.
    ''' </summary>
    Friend Property VisualReportMode() As visualReportModeEnum
        Get
            VisualReportMode = mvarVisualReportMode
        End Get

        Set(ByVal value As visualReportModeEnum)

            mvarVisualReportMode = value

            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tsbPanVR.Checked. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.tsbPanVR.Checked = False
            'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tsbPointVR.Checked. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            FORMMenus.tsbPointVR.Checked = True
            ' Both annotation buttons follow Annotate mode. Pan and point are reset to point
            ' first, and only the Pan branch flips them.
            If value = visualReportModeEnum.visualReportModeAnnotate Then
                'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tb_VR_Create_Annotation. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                FORMMenus.tb_VR_Create_Annotation.Checked = True

                'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tb_Edit_CreateAnnotation. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                FORMMenus.tb_Edit_CreateAnnotation.Checked = True
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tb_VR_Create_Annotation. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                FORMMenus.tb_VR_Create_Annotation.Checked = False

                'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tb_Edit_CreateAnnotation. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                FORMMenus.tb_Edit_CreateAnnotation.Checked = False

                If value = visualReportModeEnum.visualReportModePan Then

                    DiagramVR.Tool = New AFTPan(DiagramVR)
                    DiagramVR.Tool.Start()
                    'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tsbPanVR.Checked. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    FORMMenus.tsbPanVR.Checked = True
                    'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tsbPointVR.Checked. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    FORMMenus.tsbPointVR.Checked = False

                Else
                    DiagramVR.Tool.Stop()
                    DiagramVR.Tool = DiagramVR.DefaultTool
                    DiagramVR.Tool.Start()

                    'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tsbPanVR.Checked. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    FORMMenus.tsbPanVR.Checked = False
                    'UPGRADE_WARNING: Couldn't resolve default property of object FORMMenus.tsbPointVR.Checked. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    FORMMenus.tsbPointVR.Checked = True
                End If
            End If

        End Set
    End Property

#End Region

#Region "Methods - Visual Report Form"

    Private Sub Form_Initialize_Renamed()


        Me.Zoom = 1.0#

        ReadyToUpdate = False

        ' Unload an Activate Form on very first start up.
        Me.ContentExists = False

        MarginLeft = -1
        MarginRight = -1
        MarginTop = -1
        MarginBottom = -1

        FitToPage = 0
        AllBW = 0
        PrintBWIcons = 0

        Graphics.VisualOutput.CurrentVRImage = -1
        MaxImageControlIndex = 0
        PrintBackgroundPicture = 0
        PrintGrid = 0
        EscapeKeyPressed = False

        ' This runs the mode setter, which touches FORMMenus and DiagramVR.Tool, so both must
        ' exist before initialization.
        VisualReportMode = visualReportModeEnum.visualReportModeNone
        mvarAnnotationCreationEnabled = False
    End Sub

    Private Sub Form_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Modifier bits sit above the low word of KeyData, so dividing by &H10000 leaves them as a
        ' small number: Shift gives 1, Control gives 2, Alt gives 4, and Ctrl+Shift gives 3.
        Dim Shift As Integer = eventArgs.KeyData \ &H10000


        If EXE_Mode Then
            ' On Error Resume Next
        End If
        If eventArgs.KeyCode = System.Windows.Forms.Keys.Escape Then
            If FormMagnifierVR Is Nothing Then
            Else
                If FormMagnifierVR.MagnifierVisible = True Then
                    MagnifierShowOrHide()
                End If
            End If
        End If
        ' Any key pressed here makes this window the active primary window if it is not already.
        If FORMMDI.PrimaryWindowActive = PrimaryWindowEnum.VISUAL_REPORT_WINDOW Then
        Else
            FORMMDI.ActiveContentChanged(Me)
        End If
        Dim FileName As String : FileName = Nothing
        Dim KeyHandled As Boolean
        If KeyHandled Then
            KeyCode = 0
            Shift = 0
        End If
        ' Each zoom shortcut exits at once, so no later branch runs for the same key.
        If eventArgs.Control = True AndAlso eventArgs.KeyCode = Keys.Add Then
            FORMMenus.DoZoom(1, DiagramVR) : Exit Sub
        ElseIf eventArgs.Control = True AndAlso eventArgs.KeyCode = Keys.Subtract Then
            FORMMenus.DoZoom(-1, DiagramVR) : Exit Sub
        ElseIf eventArgs.Control = True AndAlso eventArgs.KeyCode = Keys.Home Then
            FORMMenus.DoZoom("Fit", DiagramVR) : Exit Sub
        ElseIf eventArgs.Control = True AndAlso _
                (eventArgs.KeyCode = Keys.NumPad0 Or eventArgs.KeyCode = Keys.D0) Then
            FORMMenus.DoZoom("100", DiagramVR) : Exit Sub
            'only pan on key down in the custom AFT diagrams (add new diagrams here)
        ElseIf (eventArgs.Control = True AndAlso eventArgs.KeyCode = Keys.Left) Then
            ' AFTCheckBounds runs only after scrolling right or down, never left or up.
            DiagramVR.ScrollLine(-1, 0)
        ElseIf (eventArgs.Control = True AndAlso eventArgs.KeyCode = System.Windows.Forms.Keys.Right) Then
            DiagramVR.ScrollLine(1, 0)
            DiagramVR.AFTCheckBounds()
        ElseIf (eventArgs.Control = True AndAlso eventArgs.KeyCode = Keys.Up) Then
            DiagramVR.ScrollLine(0, -1)
        ElseIf (eventArgs.Control = True AndAlso eventArgs.KeyCode = Keys.Down) Then
            DiagramVR.ScrollLine(0, 1)
            DiagramVR.AFTCheckBounds()
        ElseIf (KeyCode = 13) Then
        ElseIf (KeyCode = 27) Then
            ' The flag is read and cleared by the next mouse down on the diagram.
            EscapeKeyPressed = True
        ElseIf KeyCode = 121 And EXE_Mode = True Then 'F10
            If FileExists(FileName) Then

                ' Apply last loaded colormap
                FORMMDI.SetupAllToolbarCombos()
                Read_INI_LastFiles()

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            End If

        End If
    End Sub

    ''' <summary>The zoom slider sets the diagram's scale to its value in percent, as Ctrl+0 sets 100.</summary>
    Private Sub tb_ZoomGlobalTrack_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tb_ZoomGlobalTrack.EditValueChanged
        FORMMenus.DoZoom(CStr(tb_ZoomGlobalTrack.EditValue), DiagramVR)
    End Sub

    'Set Toolbar and fonts
    Friend Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        CommonControls.SetFonts(Me)
        Dim bmp1 As Bitmap
        Dim hico1 As IntPtr
        bmp1 = New Bitmap(FORMMenus.tb_Window_VisualReport.Image)
        hico1 = bmp1.GetHicon
        'set the Form´s icon to the source
        Me.Icon = Icon.FromHandle(hico1)
        ' The form icon is built from the toolbar image of the Visual Report window button, so the
        ' two always match.
        Call AddToolBar(StandaloneBarDockControl1, FORMMenus.tsb_Visual_Report)

        ' Assign window tag
        Me.Tag = PrimaryWindowEnum.VISUAL_REPORT_WINDOW

        'Disable Animation Link for now
        Me.barAnimate.Visible = False

        'Remove object properties from view.
        AftPanel1.BringToFront()
        ' The diagram is docked last, so it fills only what the bars and the links panel leave.
        DiagramVR.BringToFront()

    End Sub

    Private Sub SetupBarManager() 'test code to try out bar manager
        ' The list is cleared first, so play, record, stop and pause take indices 0 to 3 in that
        ' order, and item image indices depend on that order.
        ImageList1.Images.Clear()
        ImageList1.Images.Add(My.Resources.aft16_animationPlay)
        ImageList1.Images.Add(My.Resources.aft16_animationRecord)
        ImageList1.Images.Add(My.Resources.aft16_animationStop)
        ImageList1.Images.Add(My.Resources.aft16_animationPause)

        Me.BarManager1.Images = ImageList1

        ' Each link is refreshed so it redraws with the new image list.
        For v As Integer = 0 To Me.barAnimate.ItemLinks.Count - 1
            Me.barAnimate.ItemLinks(v).Refresh()
        Next
    End Sub

    Private Sub Form_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.LostFocus
        ' On losing focus the mode returns to None and the report toolbar is hidden.
        Me.VisualReportMode = visualReportModeEnum.visualReportModeNone
        FORMMenus.tsb_Visual_Report.Visible = False

        'UPGRADE_TODO: Couldn't resolve default property of object LBL_Directions.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        LBL_Directions.Text = "In AFT " & GetAppNameFromNumber(CType(Common_Mod.GetAppNumber(""), appNumbers)) & Str(Common_Mod.GetAppVersion("")) & ", Visual Report is now incorporated into the Workspace through the Workspace Layers feature set."
        ' The layer link text is set only for these two application numbers.
        If Common_Mod.GetAppNumber("") = 9 Or Common_Mod.GetAppNumber("") = 20 Then
            LinkLBL_ViewBaseLayer.Text = "Output Parameters, Color Maps, Animations, and other Visual Report features can now be viewed directly on the Workspace with Layers. Click here to view Layer Settings for the All Objects Layer."
            ' Start 139 and length 4 cover the word "here" in the text above, so only that word
            ' acts as the link. Any edit to the earlier part of the text must move the start.
            LinkLBL_ViewBaseLayer.LinkArea = New System.Windows.Forms.LinkArea(139, 4)
        End If
        ' The layers link appears only once a converted parameter layer exists.
        If ConvertedVRParamLayerCreated Then LinkLBL_VRLayers.Visible = True
    End Sub

    Private Sub Form_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Try
        Catch ex As Exception
        End Try
    End Sub

    Private Sub vw_DragDrop(ByRef Source As System.Windows.Forms.Control, ByRef X As Single, ByRef Y As Single)

        'UPGRADE_TODO: Form property VisualReport_Form.VSDraw1 was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Source.SetBounds(CInt(Graphics.ConvertTwipsToPixelsX(X - DragX)), CInt(Graphics.ConvertTwipsToPixelsY(Y - DragY)), 0, 0, System.Windows.Forms.BoundsSpecified.Location)

    End Sub

#End Region

    Private Sub vw_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles DiagramVR.MouseDown
        Dim tempX, tempY As Single

        ' Both axes map at the same ratio, 6345 over 423 and 3435 over 229, which is 15 user units
        ' per pixel, so a click keeps its proportions.
        tempX = CSng(Graphics.ConvertFromPixelsUserX(eventArgs.X, 0.0#, 6345.0#, 423))
        tempY = CSng(Graphics.ConvertFromPixelsUserY(eventArgs.Y, 0.0#, 3435.0#, 229))
        Dim tempVRMode As visualReportModeEnum : tempVRMode = VisualReportMode
        FirstGraphic = False
        ' An Escape pressed earlier is used up by the next mouse down. It drops the mode to None
        ' before dispatch, so the click is handled as a plain selection.
        If EscapeKeyPressed Then
            EscapeKeyPressed = False
            VisualReportMode = visualReportModeEnum.visualReportModeNone
        End If

        With eventArgs
            'Repositioning from dragging
            If eventArgs.Button = System.Windows.Forms.MouseButtons.Left Then

                ' The 2 is the same form-type code passed as ParentFormType in the mouse-up
                ' handler.
                ComponentData.AnnotationMgr.HideHandles(2)
                Select Case VisualReportMode
                    Case visualReportModeEnum.visualReportModeAnnotate
                        tempVRMode = visualReportModeEnum.visualReportModeAnnotate
                        AnchorX = tempX
                        AnchorY = tempY

                    'Single click-down on a diagram object while currently allowed to select objects        
                    Case visualReportModeEnum.visualReportModeNone
                        AnchorX = tempX
                        AnchorY = tempY

                        'If an annotation or annotation element has been selected, allow the annotation element to be moved.
                        AnnotationObject = ComponentData.AnnotationMgr.FindAnnotationClick(2, tempX, tempY)
                        If AnnotationObject = 0 Then
                            tempVRMode = visualReportModeEnum.visualReportModeSelecting
                        Else
                            VisualReportMode = visualReportModeEnum.visualReportModeAnnotate
                            ComponentData.AnnotationMgr(AnnotationObject).LineClicked = True
                        End If

                        ' Zero from FindAnnotationClick means nothing was hit. The mode goes back
                        ' to None and the drag setup below is skipped.
                        If AnnotationObject = 0 Then
                            VisualReportMode = visualReportModeEnum.visualReportModeNone
                            Exit Sub
                        End If
                        ' An annotation was hit, so the rest of this mouse down prepares a group
                        ' drag of the selected annotations.
                        tempVRMode = visualReportModeEnum.visualReportModeGroupDrag
                        With ComponentData.AnnotationMgr(AnnotationObject)
                            'don't unselect everything if clicking on a object that is already selected
                            '(keeps selecting object deselected while doing "group" drag and drop)
                            If Not .Selected Then
                                ComponentData.AnnotationMgr.SelectAnnotation(2, AnnotationObject)
                            End If
                        End With

                        FirstGraphic = True
                        ComponentData.AnnotationMgr(AnnotationObject).LineClicked = True
                End Select
            End If
            ' The mode is put back to tempVRMode, which starts as the current mode, so a click
            ' that is not a left click leaves the mode as it was. The None branch that finds
            ' nothing exits before this line.
            VisualReportMode = tempVRMode
        End With

    End Sub

    Private Sub VSDraw1_DragDrop(ByRef Index As Integer, ByRef Source As System.Windows.Forms.Control, ByRef X As Single, ByRef Y As Single)
        'UPGRADE_WARNING: Form property VisualReport_Form.VSDraw1 was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'

    End Sub

    Friend Function getAnnotationIndex() As Integer
        ' Returns 0 when no annotation is current.
        getAnnotationIndex = AnnotationObject
    End Function

    Private Sub AnnotationDragDrop(ByRef Shift As Integer, ByRef X As Single, ByRef Y As Single)
        If EXE_Mode Then
            ' On Error Resume Next
        End If
        Dim DragDX, DragDY As Single
        ' The drag distance is measured from the anchor stored at mouse down.
        DragDX = X - AnchorX
        DragDY = Y - AnchorY
        ' A zero move exits without resetting the mode.
        If DragDX = 0 And DragDY = 0 Then Exit Sub
        ' Index 0 means no annotation, so nothing moves, but the mode still returns to None.
        If AnnotationObject > 0 Then
            ComponentData.AnnotationMgr.MoveAnnotation(AnnotationObject, DragDX, DragDY)
        End If
        VisualReportMode = visualReportModeEnum.visualReportModeNone

    End Sub

    Private Sub SLD_TimeStep_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    Friend Sub SLD_TimeStep_Scroll(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


    End Sub

    Friend Sub SetupSlider(Optional ByRef TimeStep As Integer = -1)


    End Sub

    Private Sub VisualForm_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'draw simple border
        e.Graphics.DrawLine(Pens.Black, 0, 0, 0, Me.Height)
        ' Width minus 1 is the last visible pixel column. Only the left, right and bottom edges
        ' are drawn.
        e.Graphics.DrawLine(Pens.Black, Me.Width - 1, 0, Me.Width - 1, Me.Height)
        e.Graphics.DrawLine(Pens.Black, 0, Me.Height - 1, Me.Width, Me.Height - 1)
    End Sub

    Friend Sub UpdateLabelLocations()
        ' The sign of a numeric Tag gives the kind and its absolute value the index. For example,
        ' Tag "-3" updates PipeObj(3), Tag "5" updates JctObj(5), and Tag "0" goes to JctObj(0).
        ' Labels without a numeric Tag are skipped.
        For Each label As AFTDiagramLabel In LBL_ObjText
            If IsNumeric(label.Tag) Then
                If CInt(label.Tag) < 0 Then 'a pipe label
                    PipeObj(Math.Abs(CInt(label.Tag))).VRLabelX = label.Left
                    PipeObj(Math.Abs(CInt(label.Tag))).VRLabelY = label.Top
                Else        'a junction label
                    JctObj(Math.Abs(CInt(label.Tag))).VRLabelX = label.Left
                    JctObj(Math.Abs(CInt(label.Tag))).VRLabelY = label.Top
                End If
            End If
        Next
    End Sub

    ''' <summary>The diagram's cursor for the mode: a hand to pan, a cross to place an annotation.</summary>
    Private Sub SetCursor()
        Select Case mvarVisualReportMode
            Case visualReportModeEnum.visualReportModePan : DiagramVR.Cursor = Cursors.Hand
            Case visualReportModeEnum.visualReportModeAnnotate : DiagramVR.Cursor = Cursors.Cross
            Case Else : DiagramVR.Cursor = Cursors.Default
        End Select
    End Sub

    ''' <summary>Keeps the places of the annotations on the diagram in the model's annotations.</summary>
    Private Sub StoreTextLocations()
        For i As Integer = 1 To ComponentData.AnnotationMgr.Count
            ComponentData.AnnotationMgr.StoreLocation(i)
        Next
    End Sub

    Private Sub vw_DragDrop1(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DiagramVR.DragDrop
        DiagramVR.Selection.Clear()
        StoreTextLocations()
    End Sub

    Private Sub vw_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DiagramVR.DragOver

    End Sub

    Private Sub vw_MouseUp1(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DiagramVR.MouseUp
        ' A middle-button release only restores the default tool and skips all selection and
        ' annotation handling.
        If e.Button = MouseButtons.Middle Then
            DiagramVR.Tool = DiagramVR.DefaultTool
            Exit Sub
        End If
        'check for a relocation of junctions, if so, they may alter the document structure
        'and then need their highlight color reset
        Try
            ' Any error while clearing junction highlights is ignored, so the rest of the release
            ' still runs.
            For Each j As AFTView_Junction In TempJunctions
                j.AFTPaintSelected = False
            Next
        Catch ex As Exception

        End Try
        Call SetCursor()
        If e.Button = MouseButtons.Left Then
            Select Case mvarVisualReportMode
                Case visualReportModeEnum.visualReportModeAnnotate
                    Dim anno_form As New Annotation_Form
                    Dim dialogResults As DialogResult
                    With anno_form
                        .ParentFormType = 2 'form_type_VisualReport_Form
                        ' The current annotation is taken out of the diagram document before the
                        ' dialog is shown with it.
                        DiagramVR.Document.Remove(GoCurrentAnnotation)
                        .ShowAnnotation(DiagramVR, GoCurrentAnnotation)

                        dialogResults = .ShowDialog()
                    End With
                    ' Z-orders are recomputed after the dialog closes.
                    ComponentData.AnnotationMgr.SetZorders()
                Case visualReportModeEnum.visualReportModeNone
                    Dim en As GoCollectionEnumerator = DiagramVR.Selection.GetEnumerator
                Case visualReportModeEnum.visualReportModePan
                    'do nothing
            End Select
            ' Selection is switched back on after every left-button release.
            DiagramVR.AllowSelect = True
        End If

        ' Only a single selected annotation, or annotation line, has its view geometry copied back
        ' to the stored annotation. Any other selection count clears the selection.
        If DiagramVR.Selection.Count = 1 Then


            Dim anno As AFTView_Annotation
            Dim anno_line As AFTDiagramAnnotationLine
            If TypeOf (DiagramVR.Selection.First) Is AFTView_Annotation Then
                anno = DiagramVR.Selection.First
                AnnotationObject = ComponentData.AnnotationMgr.GetAnnotationIndex(anno)

                If anno.AFTAnnotation Is Nothing Then

                Else
                    anno.AFTAnnotation.GoAnnotation.Location = anno.Location
                    anno.AFTAnnotation.GoAnnotation.Size = anno.Size
                    anno.AFTAnnotation.GoAnnotation.Line.Size = anno.Line.Size
                    ' The stored line gets exactly the two end points, index 0 and 1, of the view
                    ' line.
                    anno.AFTAnnotation.GoAnnotation.Line.SetPoints(New PointF() {anno.Line.GetPoint(0), anno.Line.GetPoint(1)})

                    anno.AFTAnnotation.GoAnnotation.Line.lockedalign = anno.Line.lockedalign
                End If
            End If
            If TypeOf (DiagramVR.Selection.First) Is AFTDiagramAnnotationLine Then
                anno_line = DiagramVR.Selection.First
                ' A selected line is resolved to its parent annotation, so AnnotationObject always
                ' names an annotation.
                anno = anno_line.parentAnnotation
                AnnotationObject = ComponentData.AnnotationMgr.GetAnnotationIndex(anno)

                If anno.AFTAnnotation Is Nothing Then

                Else
                    anno.AFTAnnotation.GoAnnotation.Location = anno.Location
                    anno.AFTAnnotation.GoAnnotation.Size = anno.Size
                    anno.AFTAnnotation.GoAnnotation.Line.SetPoints(New PointF() {anno.Line.GetPoint(0), anno.Line.GetPoint(1)})

                    anno.AFTAnnotation.GoAnnotation.Line.lockedalign = anno.Line.lockedalign
                End If

            End If
        Else
            DiagramVR.Selection.Clear()
        End If

        ' Adjust Tool Bar.
        ChangeMenus(5)

        ' Pan stays active across clicks. Every other mode falls back to None after a release.
        If Me.VisualReportMode <> visualReportModeEnum.visualReportModePan Then
            Me.VisualReportMode = visualReportModeEnum.visualReportModeNone
        End If

        DiagramVR.Invalidate()

        If SelectedGoObject Is Nothing Then
        Else
            Select Case True
                ' Pipes and junctions are never left selected after a release.
                Case TypeOf SelectedGoObject Is AFTView_Junction, TypeOf SelectedGoObject Is AFTView_Pipe
                    DiagramVR.Selection.Clear()
            End Select
        End If

        ' Label positions are written back to the pipe and junction objects before text locations
        ' are stored.
        UpdateLabelLocations()
        StoreTextLocations()
    End Sub

    Private Sub vw_ObjectGotSelection(ByVal sender As Object, ByVal e As Northwoods.Go.GoSelectionEventArgs) Handles DiagramVR.ObjectGotSelection
        Select Case True
            ' Only text, annotations, annotation lines and the legend may stay selected. Anything
            ' else is removed from the selection as soon as it is selected.
            Case TypeOf e.GoObject Is GoText,
                TypeOf e.GoObject Is AFTView_Annotation,
                TypeOf e.GoObject Is AFTDiagramAnnotationLine,
                TypeOf e.GoObject Is GoAFTLegend
            Case Else
                DiagramVR.Selection.Remove(e.GoObject)
        End Select
        StoreTextLocations()
    End Sub
End Class
