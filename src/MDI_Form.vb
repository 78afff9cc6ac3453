''' <summary>
''' The main window (GlobalDeclarations.FORMMDI): menu bar, the list of the open model's pipes and
''' junctions, status bar, the auto-save timer and worker, and the pipe and junction backup.
''' </summary>
Partial Friend Class MDI_Form
    Inherits Form

    Friend WithEvents TIM_AutoSave As New Timer With {.Interval = 60000}
    Friend WithEvents AutoSave_BackgroundWorker As New ComponentModel.BackgroundWorker
    Friend AutoSaveThreadInProgress As Boolean
    Private ReadOnly StatusText As New ToolStripStatusLabel
    ''' <summary>The open model's pipes (number, name, length) and junctions (number, name, type); a pipe's tool tip is its FillPopUp text.</summary>
    Friend ModelList As New ListView With {.View = View.Details, .Dock = DockStyle.Fill, .FullRowSelect = True, .ShowItemToolTips = True}
    ''' <summary>The copy Edit > Back Up Model keeps and Edit > Restore Model puts back.</summary>
    Friend BackupMgr As New BackupObjMgr
    Friend CMDialogSave As New SaveFileDialog With {.Filter = ModelFile_Mod.ModelFileFilter, .DefaultExt = ModelFile_Mod.ModelFileExtension}

    ''' <summary>The kind of analysis the model is set up for.</summary>
    Friend AnalysisType As GlobalDeclarations.analysisTypeEnum = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH
    ''' <summary>Module access (licences): goal seek and control, pulsation frequency analysis. Neither is granted at start.</summary>
    Friend gscAccess As GlobalDeclarations.gscAccessEnum = GlobalDeclarations.gscAccessEnum.gscAccessNone
    Friend pfaAccess As GlobalDeclarations.pfaAccessEnum = GlobalDeclarations.pfaAccessEnum.pfaAccessNone
    ''' <summary>The pulsation frequency analysis panel, shown when there are pulsation results.</summary>
    Friend PulsationMgrControl1 As New PulsationManagerControl With {.Visible = False, .Dock = DockStyle.Right}
    Friend WorkspaceLayers As New WorkspaceLayerManager

    Friend Sub New()
        Dim Bar As MenuStrip = BuildMenuBar()
        Dim Status As New StatusStrip
        Status.Items.Add(StatusText)
        ModelList.Columns.Add("Object", 80)
        ModelList.Columns.Add("Name", 220)
        ModelList.Columns.Add("Length / Type", 200)
        ModelList.Groups.Add("Pipes", "Pipes")
        ModelList.Groups.Add("Junctions", "Junctions")
        Controls.Add(ModelList)
        Controls.Add(PulsationMgrControl1)
        Controls.Add(Status)
        Controls.Add(Bar)
        SetupVisualReportParts()
        MainMenuStrip = Bar
        ClientSize = New Size(900, 600)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Friend Sub displayStatus(ByVal Text As String)
        StatusText.Text = Text
    End Sub

    ''' <summary>The title: the program's version string and the model's name.</summary>
    Friend Sub UpdateTitle()
        Text = GetAppVersionString(0) & " - " & ProjectName
    End Sub

    ''' <summary>Fills the list from PipeObj and JctObj.</summary>
    Friend Sub RefreshModelList()
        ModelList.BeginUpdate()
        ModelList.Items.Clear()
        For i As Integer = 1 To MaxPipeIndex
            With PipeObj(i)
                Dim Item As New ListViewItem({"P" & .Number, .Name, CommonStrings.ToSTR(.LengthTotal) & " " & .LengthUnits}, ModelList.Groups("Pipes"))
                Dim PopUp() As String = CType(.FillPopUp(GlobalDeclarations.PopUpConstants.popupAllData), String())
                Item.ToolTipText = String.Join(vbNewLine, PopUp, 1, .NumPopUpLines)
                ModelList.Items.Add(Item)
            End With
        Next
        For j As Integer = 1 To MaxJctIndex
            With JctObj(j)
                ModelList.Items.Add(New ListViewItem({"J" & .Number, .Name, Junction_Mod.JunctionTypeName(.JctType)}, ModelList.Groups("Junctions")))
            End With
        Next
        ModelList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Opens a model file (File > Open). A file that cannot be read leaves the open model as it
    ''' was and its message is shown. The backup of the previous model is let go.
    ''' </summary>
    Friend Sub OpenModel(ByVal FilePath As String)
        Try
            ModelFile_Mod.OpenModelFile(FilePath)
        Catch ex As ModelFileException
            MessageBox.Show(Me, ex.Message, "Open Model", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        BackupMgr.ReleaseObjects(backupEnum.backupPipesAndJunctions)
        RefreshModelList()
        UpdateTitle()
        displayStatus("Opened " & ModelFile_Mod.ModelFilePath)
    End Sub

    ''' <summary>Saves the model to FilePath (File > Save, Save As).</summary>
    Friend Sub SaveModel(ByVal FilePath As String)
        ModelFile_Mod.SaveModelFile(FilePath)
        UpdateTitle()
        displayStatus("Saved " & ModelFile_Mod.ModelFilePath)
    End Sub

    Private Sub MDI_Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AutoSaveMgr.NumMinuesToAutoSave = GeneralPref.AutoSaveMinutes
        AutoSaveMgr.StartAutoSave()
        UpdateTitle()
    End Sub

    Private Sub TIM_AutoSave_Tick(sender As Object, e As EventArgs) Handles TIM_AutoSave.Tick
        AutoSaveMgr.Increment()
    End Sub

    ''' <summary>The auto-save: the model is written to its own file.</summary>
    Private Sub AutoSave_BackgroundWorker_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs) Handles AutoSave_BackgroundWorker.DoWork
        ModelFile_Mod.SaveModelFile(ModelFile_Mod.ModelFilePath)
    End Sub

    Private Sub AutoSave_BackgroundWorker_RunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs) Handles AutoSave_BackgroundWorker.RunWorkerCompleted
        AutoSaveMgr.AutoSaveStarted = False
        AutoSaveThreadInProgress = False
        displayStatus(If(e.Error Is Nothing, "Model auto saved", "Auto save failed: " & e.Error.Message))
    End Sub

End Class

''' <summary>The pulsation frequency analysis panel of the main window: the frequency resolution of the spectra.</summary>
Friend Class PulsationManagerControl
    Inherits UserControl

    Friend LBL_FreqRes As New Label With {.AutoSize = True, .Dock = DockStyle.Top}

    Friend Sub New()
        Width = 240
        Controls.Add(LBL_FreqRes)
    End Sub

End Class

''' <summary>The workspace layers: which layer colours the pipes by a parameter.</summary>
Friend Class WorkspaceLayerManager

    ''' <summary>ID of the colour-map layer in use; -1 when none.</summary>
    Friend ColorMapLayerID As Integer = -1

    Friend Function CurrentColorMapLayerID() As Integer
        Return ColorMapLayerID
    End Function

    ''' <summary>
    ''' Shows the settings of a layer in the main window's layer panel: Layer 1 the All Objects
    ''' layer, 2 the layers made from the Visual Report; both colour the pipes as the Visual Report does.
    ''' </summary>
    Friend Sub ShowLayerOptionsFromVR(ByVal Layer As Integer)
        With Graphics.VisualOutput
            FORMMDI.LBL_LayerOptions.Text = If(Layer = 1, "All Objects layer", "Visual Report layers") & vbNewLine &
                "Pipes coloured by " & GetVisualOutputParameterName(.AnimateParameter) & " (" & .AnimateParameterUnits & "), " &
                .AnimateDataType.ToString & vbNewLine & "Colour scale " & .AnimateScaleMin.ToString("G5") & " to " & .AnimateScaleMax.ToString("G5")
        End With
    End Sub

End Class
