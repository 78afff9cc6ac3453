''' <summary>
''' The main window's menu commands. MDI_Form places them on its menu bar.
''' </summary>
Module FORMMenus

    Friend tb_File As New ToolStripMenuItem("&File")
    Friend tb_Edit As New ToolStripMenuItem("&Edit")
    Friend tb_Analysis As New ToolStripMenuItem("&Analysis")
    Friend tb_Output As New ToolStripMenuItem("&Output")
    Friend tb_Help As New ToolStripMenuItem("&Help")

    Friend WithEvents tb_File_Exit As New ToolStripMenuItem("E&xit")
    Friend WithEvents tb_Analysis_RunTransient As New ToolStripMenuItem("&Run Transient")
    Friend WithEvents tb_Analysis_AnalysisSetup As New ToolStripMenuItem("Analysis &Setup...")
    Friend WithEvents tb_Analysis_ContinueFromCheckpoint As New ToolStripMenuItem("&Continue From Checkpoint...")
    Friend WithEvents tb_Output_Graph As New ToolStripMenuItem("&Graph")
    Friend WithEvents tb_Output_BillOfMaterials As New ToolStripMenuItem("&Bill of Materials")
    Friend WithEvents tb_File_Open As New ToolStripMenuItem("&Open...") With {.ShortcutKeys = Keys.Control Or Keys.O}
    Friend WithEvents tb_File_Save As New ToolStripMenuItem("&Save") With {.ShortcutKeys = Keys.Control Or Keys.S}
    Friend WithEvents tb_File_SaveAs As New ToolStripMenuItem("Save &As...")
    Friend WithEvents tb_Edit_BackUp As New ToolStripMenuItem("&Back Up Model")
    Friend WithEvents tb_Edit_Restore As New ToolStripMenuItem("&Restore Model")
    Friend WithEvents tb_Edit_GlobalPipeEdit As New ToolStripMenuItem("&Global Pipe Edit...")
    Friend WithEvents tb_Output_ModelData As New ToolStripMenuItem("&Model Data")
    Friend WithEvents tb_Help_About As New ToolStripMenuItem("&About")
    Friend WithEvents tb_Help_Keyboard As New ToolStripMenuItem("&Keyboard Shortcuts")
    Friend WithEvents tb_Help_Support As New ToolStripMenuItem("&Technical Support")
    Friend WithEvents tb_Help_DBReview As New ToolStripMenuItem("&Database Review")
    Friend tb_Help_HowtoOrder As New ToolStripMenuItem("How to Order")
    Friend tb_Help_ChangeDemoOption As New ToolStripMenuItem("Change Demo Option")

    ''' <summary>Output > Visual Report: the report of the open model's output file.</summary>
    Friend WithEvents tb_Window_VisualReport As New ToolStripMenuItem("&Visual Report", New Bitmap(16, 16))
    ''' <summary>The Visual Report's toolbar, docked in the report window (AddToolBar).</summary>
    Friend tsb_Visual_Report As New DevExpress.XtraBars.Bar
    Friend WithEvents tsbPointVR As New DevExpress.XtraBars.BarCheckItem With {.Caption = "Select", .Checked = True}
    Friend WithEvents tsbPanVR As New DevExpress.XtraBars.BarCheckItem With {.Caption = "Pan"}
    Friend WithEvents tb_VR_Create_Annotation As New DevExpress.XtraBars.BarCheckItem With {.Caption = "Annotate"}
    Friend tb_Edit_CreateAnnotation As New ToolStripMenuItem("Create &Annotation")
    Friend WithEvents tb_VR_Parameter As New DevExpress.XtraBars.BarListItem With {.Caption = "Parameter", .ItemIndex = 0}
    Friend WithEvents tb_VR_DataType As New DevExpress.XtraBars.BarListItem With {.Caption = "Show", .ItemIndex = 0}
    Friend WithEvents TB_VR_LEGEND As New DevExpress.XtraBars.BarCheckItem With {.Caption = "Legend", .Checked = True}
    Friend WithEvents tb_VR_Copy As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Copy"}
    Friend TB_VR_FONTS As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Fonts"}
    Friend TB_VR_FONT_INC As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Larger Font"}
    Friend TB_VR_FONT_DEC As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Smaller Font"}
    Friend TB_ZOOMHEADER_VR As New DevExpress.XtraBars.BarButtonItem With {.Caption = "Zoom"}

    Friend tb_View As New ToolStripMenuItem("&View")
    ''' <summary>Toggle: labels of objects with undefined data are drawn in the "undefined" colour.</summary>
    Friend tb_View_ShowObjectStatus As New ToggleMenuItem("Show Object &Status")
    ''' <summary>Developer toggles adding pipe index, leg number and leg type to the workspace labels.</summary>
    Friend tb_Developer As New ToolStripMenuItem("&Developer")
    Friend TB_DEVELOPER_PRINTINDEXES As New ToolStripMenuItem("Print Indexes") With {.CheckOnClick = True}
    Friend TB_DEVELOPER_PRINTLEGS As New ToolStripMenuItem("Print Legs") With {.CheckOnClick = True}
    Friend TB_DEVELOPER_PRINTLEGTYPES As New ToolStripMenuItem("Print Leg Types") With {.CheckOnClick = True}

    ''' <summary>A menu command that stays down (Pressed) after a click until clicked again.</summary>
    Friend Class ToggleMenuItem
        Inherits ToolStripMenuItem

        Friend Sub New(ByVal Text As String)
            MyBase.New(Text)
            CheckOnClick = True
        End Sub

        Friend Shadows Property Pressed As Boolean
            Get
                Return Checked
            End Get
            Set(ByVal Value As Boolean)
                Checked = Value
            End Set
        End Property
    End Class

    Friend Function BuildMenuBar() As MenuStrip
        Dim Bar As New MenuStrip
        tb_Help_DBReview.DropDownItems.Add("&Other...")
        tb_File.DropDownItems.AddRange({tb_File_Open, tb_File_Save, tb_File_SaveAs, New ToolStripSeparator, tb_File_Exit})
        tb_Edit.DropDownItems.AddRange({tb_Edit_BackUp, tb_Edit_Restore, New ToolStripSeparator, tb_Edit_GlobalPipeEdit})
        tb_Output.DropDownItems.Add(tb_Output_ModelData)
        tb_Analysis.DropDownItems.AddRange({tb_Analysis_AnalysisSetup, tb_Analysis_RunTransient, tb_Analysis_ContinueFromCheckpoint})
        tb_Output.DropDownItems.Add(tb_Output_Graph)
        tb_Output.DropDownItems.Add(tb_Output_BillOfMaterials)
        tb_Help.DropDownItems.AddRange({tb_Help_About, tb_Help_Keyboard, tb_Help_Support, tb_Help_DBReview})
        tb_View.DropDownItems.Add(tb_View_ShowObjectStatus)
        tb_Developer.DropDownItems.AddRange({TB_DEVELOPER_PRINTINDEXES, TB_DEVELOPER_PRINTLEGS, TB_DEVELOPER_PRINTLEGTYPES})
        tb_Developer.Visible = Not EXE_Mode
        tb_Output.DropDownItems.Add(tb_Window_VisualReport)
        Bar.Items.AddRange({tb_File, tb_Edit, tb_View, tb_Analysis, tb_Output, tb_Developer, tb_Help})
        Return Bar
    End Function

    ''' <summary>The Visual Report toolbar: select, pan, annotate, the main window's magnifier button, parameter, what is shown, legend, copy.</summary>
    Friend Sub BuildVisualReportBar(ByVal Magnifier As DevExpress.XtraBars.BarItem)
        tsb_Visual_Report.Items.Clear()
        tsb_Visual_Report.ItemLinks.Clear()
        tb_VR_DataType.Strings.Clear()
        tb_VR_DataType.Strings.AddRange([Enum].GetNames(GetType(Graphics.PipeAnimationTypeEnum)))
        For Each Item As DevExpress.XtraBars.BarItem In {tsbPointVR, tsbPanVR, tb_VR_Create_Annotation, Magnifier, tb_VR_Parameter, tb_VR_DataType, TB_VR_LEGEND, tb_VR_Copy}
            tsb_Visual_Report.AddItem(Item)
        Next
    End Sub

    ''' <summary>Docks a toolbar at the top of a window's bar dock.</summary>
    Friend Sub AddToolBar(ByVal Dock As DevExpress.XtraBars.StandaloneBarDockControl, ByVal ToolBar As DevExpress.XtraBars.Bar)
        ToolBar.Dock = DockStyle.Top
        Dock.Controls.Add(ToolBar)
    End Sub

    ''' <summary>Shows the toolbar of the primary window in use: 5 is the Visual Report.</summary>
    Friend Sub ChangeMenus(ByVal WindowType As Integer)
        tsb_Visual_Report.Visible = (WindowType = 5)
    End Sub

    ''' <summary>
    ''' Zooms a diagram: Zoom 1 or -1 one step in or out, "Fit" the whole drawing into the window,
    ''' any other text that scale in percent ("100" full size).
    ''' </summary>
    Friend Sub DoZoom(ByVal Zoom As Object, ByVal Diagram As Northwoods.Go.GoView)
        If TypeOf Zoom Is String Then
            If Zoom = "Fit" Then
                Diagram.RescaleToFit()
            Else
                Diagram.DocScale = CSng(Zoom) / 100
            End If
        Else
            Diagram.DocScale *= If(Zoom > 0, 1.25F, 0.8F)
        End If
    End Sub

    Private Sub tb_File_Exit_Click(sender As Object, e As EventArgs) Handles tb_File_Exit.Click
        FORMMDI.Close()
    End Sub

    Private Sub tb_File_Open_Click(sender As Object, e As EventArgs) Handles tb_File_Open.Click
        Using Dialog As New OpenFileDialog With {.Filter = ModelFile_Mod.ModelFileFilter}
            If Dialog.ShowDialog(FORMMDI) = DialogResult.OK Then FORMMDI.OpenModel(Dialog.FileName)
        End Using
    End Sub

    ''' <summary>Saves to the model's file; a model never saved asks for a name first.</summary>
    Private Sub tb_File_Save_Click(sender As Object, e As EventArgs) Handles tb_File_Save.Click
        If ModelFile_Mod.ModelFilePath = "" Then
            tb_File_SaveAs.PerformClick()
        Else
            FORMMDI.SaveModel(ModelFile_Mod.ModelFilePath)
        End If
    End Sub

    Private Sub tb_File_SaveAs_Click(sender As Object, e As EventArgs) Handles tb_File_SaveAs.Click
        ' The dialog is shared with Output > Bill of Materials > Export, which sets its own title and filter.
        FORMMDI.CMDialogSave.Title = "Save As" : FORMMDI.CMDialogSave.Filter = ModelFile_Mod.ModelFileFilter : FORMMDI.CMDialogSave.DefaultExt = ModelFile_Mod.ModelFileExtension
        FORMMDI.CMDialogSave.FileName = ProjectName & ModelFile_Mod.ModelFileExtension
        If FORMMDI.CMDialogSave.ShowDialog(FORMMDI) = DialogResult.OK Then FORMMDI.SaveModel(FORMMDI.CMDialogSave.FileName)
    End Sub

    Private Sub tb_Edit_BackUp_Click(sender As Object, e As EventArgs) Handles tb_Edit_BackUp.Click
        FORMMDI.BackupMgr.SaveObjects(backupEnum.backupPipesAndJunctions)
        FORMMDI.displayStatus("Pipes and junctions backed up")
    End Sub

    ''' <summary>Puts the backed-up pipes and junctions back (once per backup) and refreshes the list.</summary>
    Private Sub tb_Edit_Restore_Click(sender As Object, e As EventArgs) Handles tb_Edit_Restore.Click
        FORMMDI.BackupMgr.RestoreObjects(backupEnum.backupPipesAndJunctions)
        FORMMDI.RefreshModelList()
        FORMMDI.displayStatus("Pipes and junctions restored")
    End Sub

    Private Sub tb_Help_About_Click(sender As Object, e As EventArgs) Handles tb_Help_About.Click
        MessageBox.Show(FORMMDI, GetAppVersionString(0) & vbNewLine & "Build " & GetAppVersionString(8) & vbNewLine & vbNewLine &
                        GetCopyrightInfo(True) & vbNewLine & vbNewLine & GetWarningText(), "About " & GetAppVersionString(5))
    End Sub

    Private Sub tb_Help_Keyboard_Click(sender As Object, e As EventArgs) Handles tb_Help_Keyboard.Click
        Dim Lines() As String = Nothing
        Dim NumLines As Integer
        BuildKeyboardString(Lines, NumLines)
        MessageBox.Show(FORMMDI, String.Join(vbNewLine, Lines, 1, NumLines), "Keyboard Shortcuts")
    End Sub

    Private Sub tb_Help_Support_Click(sender As Object, e As EventArgs) Handles tb_Help_Support.Click
        ShowSupportForm()
    End Sub

    ''' <summary>One entry per database file of the program, then Other... to pick any file.</summary>
    Private Sub tb_Help_DBReview_DropDownOpening(sender As Object, e As EventArgs) Handles tb_Help_DBReview.DropDownOpening
        tb_Help_DBReview.DropDownItems.Clear()
        If IO.Directory.Exists(DatabaseFolder) Then
            For Each FileName As String In IO.Directory.GetFiles(DatabaseFolder)
                Dim FileDescr As String = IO.Path.GetFileNameWithoutExtension(FileName)
                tb_Help_DBReview.DropDownItems.Add(FileDescr, Nothing, Sub() ShowDBFromCnnct(FileDescr))
            Next
        End If
        tb_Help_DBReview.DropDownItems.Add("&Other...", Nothing, Sub() DBReview())
    End Sub

    ''' <summary>The pipes selected in the main window's list are ticked (else the first pipe); the list shows the new values.</summary>
    Private Sub tb_Edit_GlobalPipeEdit_Click(sender As Object, e As EventArgs) Handles tb_Edit_GlobalPipeEdit.Click
        If MaxPipeIndex = 0 Then Exit Sub
        Using Dialog As New GlobalPipeEdit_Form
            Dim Chosen As List(Of Integer) = FORMMDI.SelectedPipeIndexes()
            Dialog.ChoosePipes(If(Chosen.Count > 0, Chosen, New List(Of Integer) From {1}))
            Dialog.ShowDialog(FORMMDI)
        End Using
        FORMMDI.RefreshModelList()
    End Sub

    Private Sub tb_Output_ModelData_Click(sender As Object, e As EventArgs) Handles tb_Output_ModelData.Click
        Dim Window As New ModelData_Form
        Window.Show(FORMMDI)
    End Sub

    Private Sub tb_Analysis_RunTransient_Click(sender As Object, e As EventArgs) Handles tb_Analysis_RunTransient.Click
        RunTransientFromMenu()
    End Sub

    ''' <summary>The Analysis Setup dialog on the open model; OK writes its sections to the model.</summary>
    Private Sub tb_Analysis_AnalysisSetup_Click(sender As Object, e As EventArgs) Handles tb_Analysis_AnalysisSetup.Click
        Using Dialog As New AnalysisSetup_Form
            If Dialog.ShowDialog(FORMMDI) = DialogResult.OK Then FORMMDI.displayStatus("Analysis Setup applied to the model")
        End Using
    End Sub

    ''' <summary>Output > Visual Report: the open model's pipes coloured from its output file.</summary>
    Private Sub tb_Window_VisualReport_Click(sender As Object, e As EventArgs) Handles tb_Window_VisualReport.Click
        GeneralPref.ShowVisualReportWindow = True
        FORMMDI.ShowHideVisualReportWindow()
        FORMVisual.LoadModel()
    End Sub

    Private Sub tsbPointVR_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tsbPointVR.ItemClick
        FORMVisual.VisualReportMode = visualReportModeEnum.visualReportModeNone
    End Sub

    Private Sub tsbPanVR_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tsbPanVR.ItemClick
        FORMVisual.VisualReportMode = visualReportModeEnum.visualReportModePan
    End Sub

    ''' <summary>The next click on the report places a new annotation.</summary>
    Private Sub tb_VR_Create_Annotation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tb_VR_Create_Annotation.ItemClick
        GoCurrentAnnotation = Nothing
        FORMVisual.VisualReportMode = visualReportModeEnum.visualReportModeAnnotate
    End Sub

    Private Sub tb_VR_Parameter_ListItemClick(sender As Object, e As DevExpress.XtraBars.ListItemClickEventArgs) Handles tb_VR_Parameter.ListItemClick
        Graphics.VisualOutput.AnimateParameter = Graphics.VisualOutputParameters(e.Index).Param
        Graphics.VisualOutput.AnimateParameterUnits = Graphics.VisualOutputParameters(e.Index).Units
        FORMVisual.ShowVisualOutput()
    End Sub

    Private Sub tb_VR_DataType_ListItemClick(sender As Object, e As DevExpress.XtraBars.ListItemClickEventArgs) Handles tb_VR_DataType.ListItemClick
        Graphics.VisualOutput.AnimateDataType = CType(e.Index, Graphics.PipeAnimationTypeEnum)
        FORMVisual.ShowVisualOutput()
    End Sub

    Private Sub TB_VR_LEGEND_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles TB_VR_LEGEND.ItemClick
        FORMVisual.ShowVisualOutput()
    End Sub

    ''' <summary>Puts a picture of the report's diagram on the clipboard.</summary>
    Private Sub tb_VR_Copy_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tb_VR_Copy.ItemClick
        Using Picture As New Bitmap(FORMVisual.DiagramVR.Width, FORMVisual.DiagramVR.Height)
            FORMVisual.DiagramVR.DrawToBitmap(Picture, New Rectangle(Point.Empty, Picture.Size))
            Clipboard.SetImage(Picture)
        End Using
    End Sub

    ''' <summary>Picks one of the open model's checkpoint files (beside its output file) and runs on from it.</summary>
    Private Sub tb_Analysis_ContinueFromCheckpoint_Click(sender As Object, e As EventArgs) Handles tb_Analysis_ContinueFromCheckpoint.Click
        Dim BaseName As String = IO.Path.GetFileNameWithoutExtension(FileIO_Mod.GetAvailableTransientOutputFilename())
        Using Dialog As New OpenFileDialog With {.InitialDirectory = FileIO_Mod.LastCalcDir, .Filter = "Checkpoint files|" & BaseName & "_Step*.chk"}
            If Dialog.ShowDialog(FORMMDI) = DialogResult.OK Then ContinueFromCheckpointFromMenu(Dialog.FileName)
        End Using
    End Sub

    ''' <summary>Output > Graph: the graph window (FORMGraph) of the open model's transient output; one at a time.</summary>
    Private Sub tb_Output_Graph_Click(sender As Object, e As EventArgs) Handles tb_Output_Graph.Click
        If FORMGraph IsNot Nothing Then
            FORMGraph.FindForm.Activate()
            Return
        End If
        FORMGraph = New Graph_UC With {.Dock = DockStyle.Fill}
        Dim Window As New Form With {.Text = "Graph - " & ProjectName, .ClientSize = New Size(1150, 720), .StartPosition = FormStartPosition.CenterScreen}
        Window.Controls.Add(FORMGraph)
        AddHandler Window.FormClosed, Sub()
                                          FORMGraph = Nothing
                                          TransOutFile.CloseFile()
                                      End Sub
        Window.Show(FORMMDI)
    End Sub

    ''' <summary>The bill of materials of the open model (pipes, then one section per component kind).</summary>
    Private Sub tb_Output_BillOfMaterials_Click(sender As Object, e As EventArgs) Handles tb_Output_BillOfMaterials.Click
        Using BillForm As New BillOfMaterials_Form
            BillForm.ShowDialog(FORMMDI)
        End Using
    End Sub

End Module
