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
    ''' <summary>The pipe list's context menu: a parameter change by ID, renumber, rename, add a fitting, combine another pipe's losses.</summary>
    Friend PipeMenu As New ContextMenuStrip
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
        PipeMenu.Items.Add("Change &Parameter...", Nothing, AddressOf PipeMenu_ChangeParameter)
        PipeMenu.Items.Add("Re&number...", Nothing, AddressOf PipeMenu_Renumber)
        PipeMenu.Items.Add("Re&name...", Nothing, AddressOf PipeMenu_Rename)
        PipeMenu.Items.Add("Add &Fitting...", Nothing, AddressOf PipeMenu_AddFitting)
        PipeMenu.Items.Add("&Combine Losses From Pipe...", Nothing, AddressOf PipeMenu_CombineLosses)
        AddHandler PipeMenu.Opening, Sub(sender, e) e.Cancel = SelectedPipeIndexes().Count = 0
        ModelList.ContextMenuStrip = PipeMenu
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
                Dim Item As New ListViewItem({"P" & .Number, .Name, CommonStrings.ToSTR(.LengthTotal) & " " & .LengthUnits}, ModelList.Groups("Pipes")) With {.Tag = i}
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

    ''' <summary>The model indexes of the pipes selected in the list.</summary>
    Friend Function SelectedPipeIndexes() As List(Of Integer)
        Return ModelList.SelectedItems.Cast(Of ListViewItem).Where(Function(I) I.Tag IsNot Nothing).Select(Function(I) CInt(I.Tag)).ToList()
    End Function

    ''' <summary>
    ''' A small dialog with a box per label, a drop-down of Choices(i) where it has any, starting
    ''' at Defaults(i); the texts entered (a drop-down's one of its choices), or Nothing when cancelled.
    ''' </summary>
    Friend Function AskValues(ByVal Title As String, ByVal Labels() As String, ByVal Choices()() As String, ByVal Defaults() As String) As String()
        Using Dialog As New Form With {.Text = Title, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False,
                                       .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(460, 50 + 30 * Labels.Length)}
            Dim Boxes As New List(Of ComboBox)
            For i As Integer = 0 To Labels.Length - 1
                Dim Box As New ComboBox With {.Location = New Point(130, 10 + 30 * i), .Width = 320, .Text = Defaults(i)}
                If Choices(i) IsNot Nothing Then Box.Items.AddRange(Choices(i))
                Dialog.Controls.Add(New Label With {.Text = Labels(i), .Location = New Point(10, 13 + 30 * i), .AutoSize = True})
                Dialog.Controls.Add(Box)
                Boxes.Add(Box)
            Next
            Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(290, 15 + 30 * Labels.Length)}
            Dim Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(375, 15 + 30 * Labels.Length)}
            Dialog.Controls.AddRange({OK, Cancel})
            Dialog.AcceptButton = OK
            Dialog.CancelButton = Cancel
            ' A drop-down takes only its choices: OK with any other text names it and keeps the dialog open.
            AddHandler Dialog.FormClosing, Sub(sender As Object, e As FormClosingEventArgs)
                                               If Dialog.DialogResult <> DialogResult.OK Then Exit Sub
                                               For i As Integer = 0 To Labels.Length - 1
                                                   If Choices(i) Is Nothing OrElse Choices(i).Contains(Boxes(i).Text) Then Continue For
                                                   ShowMessage("'" & Boxes(i).Text & "' is not one of the choices for " & Labels(i) & ".", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Dialog)
                                                   e.Cancel = True
                                                   Exit Sub
                                               Next
                                           End Sub
            If Dialog.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            Return Boxes.Select(Function(B) B.Text).ToArray()
        End Using
    End Function

    ''' <summary>Changes one parameter of the selected pipe (ChangePipeParams); a refused change is shown with its reason.</summary>
    Private Sub PipeMenu_ChangeParameter(sender As Object, e As EventArgs)
        Dim Pipe As Pipe_Cls = PipeObj(SelectedPipeIndexes()(0))
        Dim Names() As String = [Enum].GetNames(GetType(ComponentData.ChangeParamsEnum)).Where(Function(N) N.StartsWith("prmPipe")).ToArray()
        Dim Values() As String = AskValues("Change Parameter of P" & Pipe.Number, {"Parameter", "Change", "Value", "Units"},
                                           {Names, [Enum].GetNames(GetType(ComponentData.ChangeCodeEnum)), Nothing, Nothing}, {Names(0), "chngSet", "", ""})
        If Values Is Nothing Then Exit Sub
        Dim Result As ChangeObjErrorEnum = Pipe.ChangePipeParams([Enum].Parse(GetType(ComponentData.ChangeParamsEnum), Values(0)), [Enum].Parse(GetType(ComponentData.ChangeCodeEnum), Values(1)),
                                                                 CSng(Val(Values(2))), CInt(Val(Values(2))), Values(2), Nothing, If(Values(3) = "", Nothing, Values(3)))
        If Result <> ChangeObjErrorEnum.chngerrNone Then
            ShowMessage(Values(0) & " of P" & Pipe.Number & " was not changed: " & Result.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
        End If
        RefreshModelList()
    End Sub

    ''' <summary>The Number setter shows why a number is refused and keeps the old one.</summary>
    Private Sub PipeMenu_Renumber(sender As Object, e As EventArgs)
        Dim Pipe As Pipe_Cls = PipeObj(SelectedPipeIndexes()(0))
        Dim Values() As String = AskValues("Renumber P" & Pipe.Number, {"New number"}, {Nothing}, {CStr(Pipe.Number)})
        If Values Is Nothing Then Exit Sub
        Pipe.Number = CInt(Val(Values(0)))
        RefreshModelList()
    End Sub

    Private Sub PipeMenu_Rename(sender As Object, e As EventArgs)
        Dim Pipe As Pipe_Cls = PipeObj(SelectedPipeIndexes()(0))
        Dim Values() As String = AskValues("Rename P" & Pipe.Number, {"New name"}, {Nothing}, {Pipe.Name})
        If Values Is Nothing Then Exit Sub
        Pipe.Name = Values(0)
        RefreshModelList()
    End Sub

    ''' <summary>Adds a fitting of the loss library (by its ID, the first word of the choice) to the selected pipe.</summary>
    Private Sub PipeMenu_AddFitting(sender As Object, e As EventArgs)
        Dim Pipe As Pipe_Cls = PipeObj(SelectedPipeIndexes()(0))
        Dim Fittings As New List(Of String)
        For i As Integer = 1 To ComponentData.AddLossMgr.NumAddLossItems
            Fittings.Add(ComponentData.AddLossMgr.AddLossItem(i).RefID & " " & ComponentData.AddLossMgr.AddLossItem(i).AddLossType)
        Next
        Dim Values() As String = AskValues("Add Fitting to P" & Pipe.Number, {"Fitting", "Quantity"}, {Fittings.ToArray(), Nothing}, {Fittings(0), "1"})
        If Values Is Nothing Then Exit Sub
        Pipe.AddNewLossToPipe(CInt(Val(Values(0))), CInt(Val(Values(1))))
        RefreshModelList()
    End Sub

    ''' <summary>Adds the fittings of another pipe (picked by its number) to the selected pipe.</summary>
    Private Sub PipeMenu_CombineLosses(sender As Object, e As EventArgs)
        Dim Pipe As Pipe_Cls = PipeObj(SelectedPipeIndexes()(0))
        Dim Others As New List(Of String)
        For i As Integer = 1 To MaxPipeIndex
            If i <> Pipe.PipeIndex Then Others.Add(PipeObj(i).Number & " " & PipeObj(i).Name)
        Next
        Dim Values() As String = AskValues("Combine Losses Into P" & Pipe.Number, {"From pipe"}, {Others.ToArray()}, {""})
        If Values Is Nothing Then Exit Sub
        Pipe.CombineLossesFromPipe(PipeIndexFromTag(CInt(Val(Values(0)))))
        RefreshModelList()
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

''' <summary>
''' The pulsation frequency analysis panel of the main window: the frequency resolution of the
''' spectra, the pipe stations to pick (as "P1,0") and the picked station's frequency response
''' (PFA_Mod.GetPFAFrequencyData): pressure per unit pulse flow for a natural-frequency
''' evaluation, the pressure spectrum otherwise. A natural-frequency evaluation also lists the
''' forcing function, the spectrum of the pulse put into the run (low-pass filtered when the PFA
''' data asks for filtering).
''' </summary>
Friend Class PulsationManagerControl
    Inherits UserControl

    Friend LBL_FreqRes As New Label With {.AutoSize = True, .Dock = DockStyle.Top}
    Friend WithEvents LST_Stations As New ListBox With {.Dock = DockStyle.Top, .Height = 120}
    Friend GRD_Response As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False}

    Friend Const ForcingFunctionItem As String = "Forcing function"

    Friend Sub New()
        Width = 300
        Controls.AddRange({GRD_Response, LST_Stations, LBL_FreqRes})
    End Sub

    ''' <summary>Lists every station of every pipe when the panel is shown.</summary>
    Private Sub PulsationManagerControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Return
        LST_Stations.Items.Clear()
        GRD_Response.DataSource = Nothing
        If ComponentData.PFAParameters.PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation Then LST_Stations.Items.Add(ForcingFunctionItem)
        For i As Integer = 1 To MaxPipeIndex
            For Station As Integer = 0 To PipeObj(i).NSections
                LST_Stations.Items.Add("P" & PipeObj(i).Number & "," & Station)
            Next
        Next
    End Sub

    Private Sub LST_Stations_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_Stations.SelectedIndexChanged
        If LST_Stations.SelectedItem Is Nothing Then Return
        If CStr(LST_Stations.SelectedItem) = ForcingFunctionItem Then
            GRD_Response.DataSource = ForcingFunctionSpectrum()
            Return
        End If
        Dim FlowUnits As String = If(ComponentData.PFAParameters.PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation,
                                     ComponentData.PFAParameters.PFAPulseMagnitudeUnits, "None")
        GRD_Response.DataSource = PFA_Mod.GetPFAFrequencyData(New List(Of String) From {CStr(LST_Stations.SelectedItem)},
                                                              ComponentData.GetPreferredPressureUnits(1, False), FlowUnits)
    End Sub

    ''' <summary>Frequency (Argument) and magnitude (Value) of the pulse's spectrum, in the pulse's flow units.</summary>
    Private Function ForcingFunctionSpectrum() As DataTable
        Dim Units As String = ComponentData.PFAParameters.PFAPulseMagnitudeUnits
        Dim Pulse As RawDataSet = PFA_Mod.GeneratePulse(Units)
        Dim Spectrum As RawDataSet = If(ComponentData.PFAParameters.PFAUseFiltering, PFA_Mod.FFTLPF(PFA_Mod.LPF(Pulse, Units)), PFA_Mod.FFTPulse(Pulse))
        Dim Table As New DataTable
        Table.Columns.Add("Argument", GetType(Double))
        Table.Columns.Add("Value", GetType(Double))
        For Row As Integer = 1 To Spectrum.NumDataPoints
            Table.Rows.Add(Spectrum.XValue(Row), Spectrum.YValue(Row, 1))
        Next
        Return Table
    End Function

End Class

''' <summary>The workspace layers: which layer colours the pipes by a parameter.</summary>
Friend Class WorkspaceLayerManager

    ''' <summary>The layer whose settings the layer panel shows (ShowLayerOptionsFromVR); 0 when none.</summary>
    Friend ShownLayer As Integer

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
        ShownLayer = Layer
        With Graphics.VisualOutput
            FORMMDI.LBL_LayerOptions.Text = If(Layer = 1, "All Objects layer", "Visual Report layers") & vbNewLine &
                "Pipes coloured by " & GetVisualOutputParameterName(.AnimateParameter) & " (" & .AnimateParameterUnits & "), " &
                .AnimateDataType.ToString & vbNewLine & "Colour scale " & .AnimateScaleMin.ToString("G5") & " to " & .AnimateScaleMax.ToString("G5")
        End With
    End Sub

End Class
