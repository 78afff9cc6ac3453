''' <summary>
''' The main window's part in the Visual Report: which primary window is active, showing and
''' hiding the report, its magnifier button and choices, the layer panel its links open, and the
''' design-alert text.
''' </summary>
Partial Friend Class MDI_Form

    Friend PrimaryWindowActive As PrimaryWindowEnum = PrimaryWindowEnum.WORKSPACE_WINDOW
    ''' <summary>The Visual Report's magnifier button (on the Visual Report toolbar).</summary>
    Friend WithEvents tsbMagnifierVR As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Magnifier"}
    Friend tb_Workspace_Magnifier_ZoomSize50 As New ToolStripMenuItem("Zoom 50%")
    Friend tb_Workspace_Magnifier_ZoomSize100 As New ToolStripMenuItem("Zoom 100%") With {.Checked = True}
    Friend tb_Workspace_Magnifier_ZoomSize200 As New ToolStripMenuItem("Zoom 200%")
    Friend tb_Workspace_Magnifier_EyeSizeSmall As New ToolStripMenuItem("Small")
    Friend tb_Workspace_Magnifier_EyeSizeMedium As New ToolStripMenuItem("Medium") With {.Checked = True}
    Friend tb_Workspace_Magnifier_EyeSizeLarge As New ToolStripMenuItem("Large")
    ''' <summary>The layer panel (at the right, shown when a Visual Report link asks for it).</summary>
    Friend DockLayer As New LayerDock
    Friend LBL_LayerOptions As New Label With {.Dock = DockStyle.Fill}

    ''' <summary>The dock of the workspace layers: its panel holds the Layers tab.</summary>
    Friend Class LayerDock
        Friend DockManager1 As New DevExpress.XtraBars.Docking.DockManager
        Friend DockPanel1 As New DevExpress.XtraBars.Docking.DockPanel With {.Dock = DockStyle.Right, .Width = 260, .Visible = False}
    End Class

    ''' <summary>
    ''' Puts the layer panel, with the Layers tab of FORMMDIControls.tabTop, at the window's right,
    ''' and the magnifier button and the parameter list on the Visual Report toolbar.
    ''' </summary>
    Private Sub SetupVisualReportParts()
        FORMMenus.BuildVisualReportBar(tsbMagnifierVR)
        SetupAllToolbarCombos()
        FORMMDIControls.tbLayers.Controls.Clear()
        FORMMDIControls.tbLayers.Controls.Add(LBL_LayerOptions)
        If Not FORMMDIControls.tabTop.TabPages.Contains(FORMMDIControls.tbLayers) Then FORMMDIControls.tabTop.TabPages.Add(FORMMDIControls.tbLayers)
        DockLayer.DockPanel1.Controls.Add(FORMMDIControls.tabTop)
        Controls.Add(DockLayer.DockPanel1)
        DockLayer.DockPanel1.BringToFront()
        ModelList.BringToFront()
    End Sub

    ''' <summary>Notes which primary window (by its Tag) now has the user's attention.</summary>
    Friend Sub ActiveContentChanged(ByVal Content As Form)
        PrimaryWindowActive = If(TypeOf Content.Tag Is PrimaryWindowEnum, CType(Content.Tag, PrimaryWindowEnum), PrimaryWindowEnum.WORKSPACE_WINDOW)
    End Sub

    ''' <summary>Brings the window forward (this window when that one is not shown) and makes it the active one.</summary>
    Friend Sub SetActiveForm(ByVal Content As Form)
        If Content.Visible Then Content.Activate() Else Activate()
        ActiveContentChanged(Content)
    End Sub

    ''' <summary>Shows the Visual Report (made when first needed) or hides it, as GeneralPref.ShowVisualReportWindow says.</summary>
    Friend Sub ShowHideVisualReportWindow()
        If GeneralPref.ShowVisualReportWindow Then
            If FORMVisual Is Nothing OrElse FORMVisual.IsDisposed Then FORMVisual = New VisualReport_Form
            FORMVisual.Show(Me)
            FORMVisual.Activate()
        ElseIf FORMVisual IsNot Nothing Then
            FORMVisual.Hide()
        End If
    End Sub

    Private Sub tsbMagnifierVR_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tsbMagnifierVR.ItemClick
        FORMVisual.MagnifierShowOrHide()
    End Sub

    ''' <summary>The model's design alerts: each group with its limits.</summary>
    Friend Sub BTN_AlertText_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Text As New Text.StringBuilder
        With ComponentData.DesignAlertMgr
            For i As Integer = 1 To .NumDesignAlertSets
                Text.AppendLine(.DesignAlertSet(i).DASetName)
                For k As Integer = 1 To .DesignAlertSet(i).NumDesignAlertParams
                    Text.AppendLine("    " & .DesignAlertSet(i).DesignAlertParam(k).GetDisplayString())
                Next
            Next
        End With
        MessageBox.Show(Me, If(Text.Length = 0, "The model has no design alerts.", Text.ToString), "Design Alerts")
    End Sub

    ''' <summary>Fills the Visual Report toolbar's parameter list from the parameters it can show.</summary>
    Friend Sub SetupAllToolbarCombos()
        FORMMenus.tb_VR_Parameter.Strings.Clear()
        FORMMenus.tb_VR_Parameter.Strings.AddRange(Graphics.VisualOutputParameters.Select(Function(P) P.Name))
    End Sub

End Class
