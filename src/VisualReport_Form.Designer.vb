<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class VisualReport_Form
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        Form_Initialize_Renamed()
        FormMagnifierVR = New RENVEVIAView_Magnifier_Form(DiagramVR)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents StandaloneBarDockControl1 As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents barAnimate As DevExpress.XtraBars.Bar
    Friend WithEvents barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents BTN_PlayAnimation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BTN_PauseAnimation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BTN_StopAnimation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RepositoryItemTextEdit5 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemZoomTrackBarSpeed As DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar
    Friend WithEvents RenveviaLabelPoweredBy1 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BTN_AlertText As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents AftPanel1 As System.Windows.Forms.Panel
    Friend WithEvents LBL_Directions As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager()
        Me.StandaloneBarDockControl1 = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.barAnimate = New DevExpress.XtraBars.Bar()
        Me.barStatus = New DevExpress.XtraBars.Bar()
        Me.BTN_PlayAnimation = New DevExpress.XtraBars.BarButtonItem()
        Me.BTN_PauseAnimation = New DevExpress.XtraBars.BarButtonItem()
        Me.BTN_StopAnimation = New DevExpress.XtraBars.BarButtonItem()
        Me.TB_Step = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemZoomTrackBar3 = New DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar()
        Me.TXT_Step = New DevExpress.XtraBars.BarEditItem()
        Me.TXT_Time = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemTextEdit5 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.TB_Speed = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemZoomTrackBarSpeed = New DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar()
        Me.SBR_Text = New DevExpress.XtraBars.BarStaticItem()
        Me.SB_PipeInfo = New DevExpress.XtraBars.BarStaticItem()
        Me.SB_JunctionInfo = New DevExpress.XtraBars.BarStaticItem()
        Me.tb_ZoomGlobalTrack = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemZoomTrackBar4 = New DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar()
        Me.BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemTextEdit6 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.BarListItem1 = New DevExpress.XtraBars.BarListItem()
        Me.BarStaticItem5 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.RepositoryItemHyperLinkEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.RenveviaLabelPoweredBy1 = New DevExpress.XtraBars.BarStaticItem()
        Me.BTN_AlertText = New DevExpress.XtraBars.BarButtonItem()
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.DiagramVR = New RENVEVIADiagram()
        Me.AftPanel1 = New System.Windows.Forms.Panel()
        Me.LBL_Directions = New System.Windows.Forms.Label()
        Me.LinkLBL_ViewBaseLayer = New System.Windows.Forms.LinkLabel()
        Me.LinkLBL_VRLayers = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLBL_HideVisualReport = New System.Windows.Forms.LinkLabel()
        Me.PipeAnimationBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.AftPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StandaloneBarDockControl1
        '
        Me.StandaloneBarDockControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.StandaloneBarDockControl1.Name = "StandaloneBarDockControl1"
        '
        'animation bar: play, pause, stop, the step slider, the step and time boxes, the speed slider
        '
        Me.BTN_PlayAnimation.Caption = "Play"
        Me.BTN_PlayAnimation.ImageOptions.Image = My.Resources.aft16_animationPlay
        Me.BTN_PauseAnimation.Caption = "Pause"
        Me.BTN_PauseAnimation.ImageOptions.Image = My.Resources.aft16_animationPause
        Me.BTN_StopAnimation.Caption = "Stop"
        Me.BTN_StopAnimation.ImageOptions.Image = My.Resources.aft16_animationStop
        Me.RepositoryItemZoomTrackBar3.Minimum = 0
        Me.RepositoryItemZoomTrackBar3.Maximum = 0
        Me.TB_Step.Caption = "Step"
        Me.TB_Step.Edit = Me.RepositoryItemZoomTrackBar3
        Me.TB_Step.EditWidth = 220
        Me.TB_Step.EditValue = 0
        Me.TXT_Step.Edit = Me.RepositoryItemTextEdit5
        Me.TXT_Step.EditWidth = 60
        Me.TXT_Step.EditValue = "0"
        Me.TXT_Time.Caption = "Time (s)"
        Me.TXT_Time.Edit = Me.RepositoryItemTextEdit5
        Me.TXT_Time.EditWidth = 70
        Me.TXT_Time.EditValue = "0"
        Me.RepositoryItemZoomTrackBarSpeed.Minimum = 0
        Me.RepositoryItemZoomTrackBarSpeed.Maximum = 20
        Me.TB_Speed.Caption = "Speed"
        Me.TB_Speed.Edit = Me.RepositoryItemZoomTrackBarSpeed
        Me.TB_Speed.EditWidth = 100
        Me.TB_Speed.EditValue = 5
        Me.barAnimate.Dock = System.Windows.Forms.DockStyle.Top
        Me.barAnimate.Name = "barAnimate"
        Me.barAnimate.AddItem(Me.BTN_PlayAnimation)
        Me.barAnimate.AddItem(Me.BTN_PauseAnimation)
        Me.barAnimate.AddItem(Me.BTN_StopAnimation)
        Me.barAnimate.AddItem(Me.TB_Step)
        Me.barAnimate.AddItem(Me.TXT_Step)
        Me.barAnimate.AddItem(Me.TXT_Time)
        Me.barAnimate.AddItem(Me.TB_Speed)
        '
        'status bar: the parameter shown, pipe and junction counts, the zoom slider
        '
        Me.RepositoryItemZoomTrackBar4.Minimum = 10
        Me.RepositoryItemZoomTrackBar4.Maximum = 400
        Me.tb_ZoomGlobalTrack.Caption = "Zoom %"
        Me.tb_ZoomGlobalTrack.Edit = Me.RepositoryItemZoomTrackBar4
        Me.tb_ZoomGlobalTrack.EditWidth = 160
        Me.tb_ZoomGlobalTrack.EditValue = 100
        Me.barStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barStatus.Name = "barStatus"
        Me.barStatus.AddItem(Me.SBR_Text)
        Me.barStatus.AddItem(Me.SB_PipeInfo)
        Me.barStatus.AddItem(Me.SB_JunctionInfo)
        Me.barStatus.AddItem(Me.tb_ZoomGlobalTrack)
        '
        'items of the window not on a bar
        '
        Me.BarEditItem1.Edit = Me.RepositoryItemTextEdit6
        Me.BarManager1.Items.AddRange({Me.BTN_PlayAnimation, Me.BTN_PauseAnimation, Me.BTN_StopAnimation, Me.TB_Step, Me.TXT_Step, Me.TXT_Time, Me.TB_Speed,
                                      Me.SBR_Text, Me.SB_PipeInfo, Me.SB_JunctionInfo, Me.tb_ZoomGlobalTrack, Me.BarEditItem1, Me.BarSubItem1, Me.BarListItem1,
                                      Me.BarStaticItem5, Me.BarButtonItem2, Me.RenveviaLabelPoweredBy1, Me.BTN_AlertText})
        '
        'DiagramVR
        '
        Me.DiagramVR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DiagramVR.Name = "DiagramVR"
        '
        'AftPanel1: where the Visual Report's features went, and the links
        '
        Me.AftPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.AftPanel1.Height = 44
        Me.AftPanel1.Name = "AftPanel1"
        Me.LBL_Directions.AutoSize = True
        Me.LBL_Directions.Location = New System.Drawing.Point(4, 4)
        Me.LBL_Directions.Name = "LBL_Directions"
        Me.LinkLBL_ViewBaseLayer.AutoSize = True
        Me.LinkLBL_ViewBaseLayer.Location = New System.Drawing.Point(4, 24)
        Me.LinkLBL_ViewBaseLayer.Name = "LinkLBL_ViewBaseLayer"
        Me.LinkLBL_ViewBaseLayer.Text = "Layer Settings"
        Me.LinkLBL_VRLayers.AutoSize = True
        Me.LinkLBL_VRLayers.Location = New System.Drawing.Point(110, 24)
        Me.LinkLBL_VRLayers.Name = "LinkLBL_VRLayers"
        Me.LinkLBL_VRLayers.Text = "Visual Report Layers"
        Me.LinkLBL_VRLayers.Visible = False
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(250, 24)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Text = "Help"
        Me.LinkLBL_HideVisualReport.AutoSize = True
        Me.LinkLBL_HideVisualReport.Location = New System.Drawing.Point(300, 24)
        Me.LinkLBL_HideVisualReport.Name = "LinkLBL_HideVisualReport"
        Me.LinkLBL_HideVisualReport.Text = "Hide this window"
        Me.AftPanel1.Controls.AddRange({Me.LBL_Directions, Me.LinkLBL_ViewBaseLayer, Me.LinkLBL_VRLayers, Me.LinkLabel1, Me.LinkLBL_HideVisualReport})
        '
        'PipeAnimationBackgroundWorker
        '
        Me.PipeAnimationBackgroundWorker.WorkerReportsProgress = True
        Me.PipeAnimationBackgroundWorker.WorkerSupportsCancellation = True
        '
        'VisualReport_Form
        '
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.DiagramVR)
        Me.Controls.Add(Me.AftPanel1)
        Me.Controls.Add(Me.barAnimate)
        Me.Controls.Add(Me.StandaloneBarDockControl1)
        Me.Controls.Add(Me.barStatus)
        Me.KeyPreview = True
        Me.Name = "VisualReport_Form"
        Me.Text = "Visual Report"
        Me.AftPanel1.ResumeLayout(False)
        Me.AftPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
