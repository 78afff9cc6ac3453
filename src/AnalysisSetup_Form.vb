Imports CodeBase.AnalysisSetup

''' <summary>
''' Analysis > Analysis Setup: the data sections of the open model (working copies), the four
''' panels that edit them, each section's status and its differences from the model. OK moves the
''' panels' edits into the sections and writes the sections back to the model; Cancel leaves the
''' model as it was.
''' </summary>
Friend Class AnalysisSetup_Form
    Inherits Form

    ''' <summary>The sections as the model holds them when the dialog opens (the reference of the differences).</summary>
    Friend ReadOnly Initial As New List(Of DataSection)
    ''' <summary>The working copies the panels' edits go into, in the same order as Initial.</summary>
    Friend ReadOnly Edited As New List(Of DataSection)
    Friend Shared ReadOnly SectionNames() As String = {"Transient Control", "Pipe Sectioning and Output", "Miscellaneous and Advanced Parameters",
        "Pulsation Frequency Analysis", "Force Sets", "Solution Control", "Environmental Properties", "Goal Seek and Control", "Cost"}

    Friend ReadOnly SimulationDurationPanel As AS_SimulationDuration_xStreamUC
    Friend ReadOnly TransientInitiationPanel As AS_TransientInitiation_xStreamUC
    Friend ReadOnly SectioningPanel As AS_Sectioning_xStreamUC
    Friend ReadOnly AdvancedPanel As AS_AdvancedTransientParameters_xStreamUC

    Friend ReadOnly Tabs As New TabControl With {.Dock = DockStyle.Fill}
    Friend ReadOnly StatusList As New ListView With {.View = View.Details, .Dock = DockStyle.Fill, .FullRowSelect = True, .HideSelection = False}
    Friend ReadOnly DifferencesBox As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Friend ReadOnly OKButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Width = 90}
    Friend ReadOnly CancelDialogButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Width = 90}
    Private ReadOnly OriginalAnalysisType As GlobalDeclarations.analysisTypeEnum
    Private ShownSection As Integer
    ''' <summary>The pipes' gas constants (inlet, outlet) when the dialog opens: the sectioning estimate sets them up, and Cancel puts them back.</summary>
    Private ReadOnly OriginalGasConstants As New List(Of Double())

    Friend Sub New()
        OriginalAnalysisType = FORMMDI.AnalysisType
        For i As Integer = 1 To MaxPipeIndex
            OriginalGasConstants.Add({PipeObj(i).OutputRg(1), PipeObj(i).OutputRg(2)})
        Next
        Initial.AddRange(ModelSections())
        Edited.AddRange(ModelSections())

        SimulationDurationPanel = New AS_SimulationDuration_xStreamUC(EditedTransient)
        TransientInitiationPanel = New AS_TransientInitiation_xStreamUC(EditedTransient)
        SectioningPanel = New AS_Sectioning_xStreamUC(CType(Edited(1), PipeSectioningData), EditedTransient, CType(Edited(2), MiscData), New FluidPropertiesData)
        AdvancedPanel = New AS_AdvancedTransientParameters_xStreamUC(CType(Edited(2), MiscData))
        AddPanel("Simulation Duration", SimulationDurationPanel)
        AddPanel("Transient Initiation", TransientInitiationPanel)
        AddPanel("Sectioning", SectioningPanel)
        AddPanel("Advanced Parameters", AdvancedPanel)
        ' A check box's text is wider in this system's font than in the designer's: the label beside it moves past it.
        With TransientInitiationPanel
            .LBL_UseATRStronglyRecommended.Left = Math.Max(.LBL_UseATRStronglyRecommended.Left, .CHK_UseArtificialTransientResolution.Right)
        End With

        StatusList.Columns.Add("Section", 260)
        StatusList.Columns.Add("Status", 140)
        Dim CheckButton As New Button With {.Text = "Check Status", .Width = 110}
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        Buttons.Controls.AddRange({CancelDialogButton, OKButton, CheckButton})
        Dim Side As New SplitContainer With {.Dock = DockStyle.Left, .Orientation = Orientation.Horizontal, .Width = 410}
        Side.Panel1.Controls.Add(StatusList)
        Side.Panel2.Controls.Add(DifferencesBox)
        Controls.Add(Tabs)
        Controls.Add(Side)
        Controls.Add(Buttons)
        AcceptButton = OKButton
        CancelButton = CancelDialogButton
        Text = "Analysis Setup - " & ProjectName
        ClientSize = New Size(1250, 900)
        StartPosition = FormStartPosition.CenterParent
        Side.SplitterDistance = 300

        AddHandler CheckButton.Click, Sub() RefreshStatus()
        AddHandler Tabs.SelectedIndexChanged, Sub() RefreshStatus()
        AddHandler StatusList.SelectedIndexChanged, Sub()
                                                        If StatusList.SelectedIndices.Count > 0 Then ShowDifferences(StatusList.SelectedIndices(0))
                                                    End Sub
        RefreshStatus()
    End Sub

    ''' <summary>The data sections of the open model, in the order of SectionNames.</summary>
    Friend Shared Function ModelSections() As List(Of DataSection)
        Return New List(Of DataSection) From {New TransientData, New PipeSectioningData, New MiscData, New PulsationData, New ForcesData,
                                              New SolutionControlData, New EnvironmentalPropertiesData, New GoalSeekData, New CostData}
    End Function

    Private ReadOnly Property EditedTransient As TransientData
        Get
            Return CType(Edited(0), TransientData)
        End Get
    End Property

    Private Sub AddPanel(ByVal Caption As String, ByVal Panel As UserControl)
        Dim Page As New TabPage(Caption) With {.AutoScroll = True}
        Panel.Location = New Point(0, 0)
        Page.Controls.Add(Panel)
        Tabs.TabPages.Add(Page)
    End Sub

    ''' <summary>
    ''' Moves the panels' edits into the working sections. Both the duration panel and the
    ''' initiation panel hold a whole TransientData: the initiation panel's copy is taken, then
    ''' the duration panel's start, stop, units and mode over it, so neither undoes the other.
    ''' </summary>
    Friend Sub TransferPanels()
        SimulationDurationPanel.TransferData()
        TransientInitiationPanel.TransferData()
        SectioningPanel.TransferData()
        AdvancedPanel.TransferData()
        With EditedTransient
            .CopyMeFrom(TransientInitiationPanel.TransientInitiationData)
            .StartTime = SimulationDurationPanel.SimulationDurationData.StartTime
            .StopTime = SimulationDurationPanel.SimulationDurationData.StopTime
            .TimeUnits = SimulationDurationPanel.SimulationDurationData.TimeUnits
            .SimulationMode = SimulationDurationPanel.SimulationDurationData.SimulationMode
        End With
        Edited(1).CopyMeFrom(SectioningPanel.SectioningData_)
        ' The sectioning estimate counts its steps over the duration now entered.
        SectioningPanel.TransientData.CopyMeFrom(EditedTransient)
        SectioningPanel.Update_Sectioning_Summary()
        Edited(2).CopyMeFrom(AdvancedPanel.AdvancedTransientData)
    End Sub

    ''' <summary>Takes the panels' current values and lists each section's status; a section that differs from the model is marked.</summary>
    Friend Sub RefreshStatus()
        Dim Selected As Integer = If(StatusList.SelectedIndices.Count > 0, StatusList.SelectedIndices(0), ShownSection)
        Try
            TransferPanels()
        Catch ex As Exception
            DifferencesBox.Text = "A value could not be read: " & ex.Message
            Exit Sub
        End Try
        StatusList.BeginUpdate()
        StatusList.Items.Clear()
        For i As Integer = 0 To Edited.Count - 1
            Dim Changed As Boolean = Not Edited(i).IsEquivalentTo(Initial(i))
            StatusList.Items.Add(New ListViewItem({SectionNames(i) & If(Changed, " *", ""), StatusText(Edited(i).Status())}))
        Next
        StatusList.EndUpdate()
        StatusList.Items(Selected).Selected = True
        ShowDifferences(Selected)
    End Sub

    Friend Shared Function StatusText(ByVal Value As Status) As String
        Select Case Value
            Case Status.Undefined : Return "Undefined"
            Case Status.OptionalDefault : Return "Default"
            Case Status.OptionalUserDefined : Return "User Defined"
            Case Else : Return "Defined"
        End Select
    End Function

    ''' <summary>Section i's status and its changes from the model, below the list.</summary>
    Private Sub ShowDifferences(ByVal i As Integer)
        ShownSection = i
        Dim Differences As String = Edited(i).GetMyDifferencesListRelativeTo(Initial(i)).ToString.Trim
        DifferencesBox.Text = SectionNames(i) & ": " & StatusText(Edited(i).Status()) & vbNewLine & vbNewLine &
            If(Differences = "", "No changes from the model.", "Changes from the model:" & vbNewLine & Differences)
    End Sub

    ''' <summary>OK: the panels' edits go into the sections and the sections into the model. Cancel: the model keeps its values.</summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If DialogResult = DialogResult.OK Then
            Try
                TransferPanels()
            Catch ex As Exception
                Common_Mod.ShowMessage("A value could not be read: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
                e.Cancel = True
                Exit Sub
            End Try
            For Each Section As DataSection In Edited
                Section.TransferDataToExternalObjects()
            Next
        Else
            FORMMDI.AnalysisType = OriginalAnalysisType
            For i As Integer = 1 To OriginalGasConstants.Count
                PipeObj(i).OutputRg(1) = OriginalGasConstants(i - 1)(0)
                PipeObj(i).OutputRg(2) = OriginalGasConstants(i - 1)(1)
            Next
        End If
    End Sub

End Class
