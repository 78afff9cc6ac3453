Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Analysis > Analysis Setup on example (a): the panels, the data sections' status and differences,
''' OK and Cancel. Each test puts the open model back afterwards.
''' </summary>
Public Class AnalysisSetupTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "AnalysisSetupTests_" & Guid.NewGuid().ToString("N"))

    ' The open model before the test, put back afterwards.
    Private ReadOnly SavedModel As New TestModel
    Private ReadOnly SavedForm As MDI_Form = FORMMDI

    ''' <summary>
    ''' Field initializers run before this body, so SavedModel and SavedForm capture the open model
    ''' and main window before a fresh main window replaces FORMMDI and example (a) is opened in it.
    ''' Calculations are pointed at the test's own folder.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        FORMMDI = New MDI_Form
        ModelFile_Mod.OpenModelFile(TestModel.FindExample("a-reservoir-valve.xstm"))
        FileIO_Mod.LastCalcDir = Folder
        ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName = ""
    End Sub

    ''' <summary>
    ''' Undoes the constructor. The run and main windows are closed, then the saved main window and
    ''' model are put back. SolutionStage is reset so the next test does not start from a run this
    ''' one finished or refused. The folder and every file saved in it are deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        TestModel.CloseRunAndMainWindow()
        FORMMDI = SavedForm
        SavedModel.Dispose()
        SolutionStage = SolutionStageEnum.NotStarted
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Shows the dialog as the menu does, makes the edits once it is up, then presses Button.</summary>
    Private Shared Function RunDialog(ByVal Edit As Action(Of AnalysisSetup_Form), ByVal Press As Func(Of AnalysisSetup_Form, Button)) As DialogResult
        ' ShowDialog blocks until the dialog closes, so the edits and the click run from the Shown
        ' handler. PerformClick on the chosen button ends the modal loop, and ShowDialog returns
        ' the resulting DialogResult. Using disposes the form either way.
        Using Dialog As New AnalysisSetup_Form
            AddHandler Dialog.Shown, Sub()
                                         Edit(Dialog)
                                         Press(Dialog).PerformClick()
                                     End Sub
            Return Dialog.ShowDialog(FORMMDI)
        End Using
    End Function

    ''' <summary>
    ''' Each call saves to a new GUID-named file, so an earlier snapshot's file is never
    ''' overwritten, and returns the whole text. Two calls can then be compared as plain strings.
    ''' </summary>
    Private Function SavedModelText() As String
        Dim FilePath As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".xstm")
        ModelFile_Mod.SaveModelFile(FilePath)
        Return File.ReadAllText(FilePath)
    End Function

    <Fact>
    Public Sub DurationAndModeEditsGoToTheModelOnOKAndIntoItsFile()
        ' Force sets are read by 1-based index, 1 to NumberofForceSets. With two sets the string
        ' is "name1,from1,to1;name2,from2,to2", and with none it is empty.
        Dim ForceSetsBefore As String = String.Join(";", Enumerable.Range(1, ForceSetManager.NumberofForceSets).Select(
            Function(i) ForceSetManager(i).Name & "," & ForceSetManager(i).FromPipeTag & "," & ForceSetManager(i).ToPipeTag))
        Dim Result As DialogResult = RunDialog(
            Sub(Dialog)
                Dialog.SimulationDurationPanel.TXT_Transient_SimDuration.Text = "5"
                Dialog.SimulationDurationPanel.OPT_SimMode_ArrowSteady.Checked = True
                ' The initiation panel holds its own copy of the transient data; its edit must survive too.
                Dialog.TransientInitiationPanel.CHK_HaltIfSteadyToResolvedMismatchExcessive.Checked = False
                ' A bypass start in reverse flow: any value but the not-set -1 is kept.
                Dialog.AdvancedPanel.TXT_Adv_BypassVelocity.Text = "-5"
            End Sub, Function(Dialog) Dialog.OKButton)

        Assert.Equal(DialogResult.OK, Result)
        ' The typed "5" must land in both StopTime and StopTimeSeconds.
        Assert.Equal(5.0F, ComponentData.TransientControl.StopTime)
        Assert.Equal(5.0F, ComponentData.TransientControl.StopTimeSeconds)
        Assert.Equal(SolverGasTranSettings.SimulationModeEnum.ArrowSteady, ComponentData.GasTranSettings.SimulationMode)
        ' Choosing ArrowSteady and pressing OK also switches the main window's analysis type to
        ' steady.
        Assert.Equal(GlobalDeclarations.analysisTypeEnum.analysisTypeSteady, FORMMDI.AnalysisType)
        Assert.False(ComponentData.GasTranSettings.HaltOnExcessiveSteadyToSettledChanges)
        ' The other sections are written back as they were: the force sets stay the same.
        Assert.Equal(ForceSetsBefore, String.Join(";", Enumerable.Range(1, ForceSetManager.NumberofForceSets).Select(
            Function(i) ForceSetManager(i).Name & "," & ForceSetManager(i).FromPipeTag & "," & ForceSetManager(i).ToPipeTag)))

        ' Saving and reopening proves the edits reach the file. Values checked after OpenModelFile
        ' come from the reloaded model, not from what was left in memory.
        Dim FilePath As String = Path.Combine(Folder, "edited.xstm")
        ModelFile_Mod.SaveModelFile(FilePath)
        ModelFile_Mod.OpenModelFile(FilePath)
        Assert.Equal(5.0F, ComponentData.TransientControl.StopTime)
        Assert.Equal(SolverGasTranSettings.SimulationModeEnum.ArrowSteady, ComponentData.GasTranSettings.SimulationMode)
        ' A dialog built after reopening must read the -5 bypass velocity back from the model. Its
        ' third edited section must not be Undefined.
        Using Dialog As New AnalysisSetup_Form
            Assert.Equal("-5", Dialog.AdvancedPanel.TXT_Adv_BypassVelocity.Text)
            Assert.NotEqual(AnalysisSetup.Status.Undefined, Dialog.Edited(2).Status())
        End Using
    End Sub

    <Fact>
    Public Sub SectioningSummaryGivesTheShortestPipeSectionAndTheTimeStepTheRunUses()
        Dim Estimate As Double
        ' The time-step estimate is parsed with the invariant culture by stripping the label's
        ' prefix and unit. It is kept to compare with the time step the real run uses later.
        Using Dialog As New AnalysisSetup_Form
            With Dialog.SectioningPanel
                Assert.Equal("Shortest Pipe: 500.00 feet", .LBL_SecSum_ShortestPipe.Text)
                Assert.Equal("Ideal Section: 50.00 feet", .LBL_SecSum_IdealSection.Text)
                Dim StepText As String = .LBL_SecSum_TimeStep.Text.Replace("Estimated Time Step: ", "").Replace(" seconds", "")
                Estimate = Double.Parse(StepText, Globalization.CultureInfo.InvariantCulture)
                Assert.Equal("Pipe", .GRD_SectioningDetails.TextMatrix(0, 0))
                Assert.Equal("20", .GRD_SectioningDetails.TextMatrix(1, 2))
                Assert.Equal("10", .GRD_SectioningDetails.TextMatrix(2, 2))
            End With
            ' A new stop time in the duration panel is counted in the estimate's steps (3 s, then 6 s).
            Dim Steps As Long = Long.Parse(Dialog.SectioningPanel.LBL_SecSum_TotalSteps.Text.Split(":"c)(1).Replace(",", "").Trim)
            Dialog.SimulationDurationPanel.TXT_Transient_SimDuration.Text = "6"
            Dialog.RefreshStatus()
            Assert.InRange(Long.Parse(Dialog.SectioningPanel.LBL_SecSum_TotalSteps.Text.Split(":"c)(1).Replace(",", "").Trim), 2 * Steps - 1, 2 * Steps + 1)
            Dialog.SimulationDurationPanel.TXT_Transient_SimDuration.Text = "3"
        End Using

        ' The transient run from the menu must complete and use the 50-foot ideal section length.
        ' Its time step must be within 0.001% of the dialog's estimate, a ratio between 0.99999
        ' and 1.00001.
        TestModel.WatchMessageBoxes(AddressOf RunTransient_Mod.RunTransientFromMenu)
        Assert.Equal(SolutionStageEnum.TransientComplete, SolutionStage)
        Assert.Equal(50.0, ComponentData.GasTranSettings.IdealSectionLength, 4)
        Assert.InRange(ComponentData.TransientControl.TimeStepSeconds / Estimate, 0.99999, 1.00001)
    End Sub

    <Fact>
    Public Sub EmptyRequiredValueMakesTheSectionUndefinedAndIsListedAsAChange()
        ' Status and differences are recomputed only on RefreshStatus, so it is called after
        ' blanking the two required fields. A changed section's list entry gets " *" after its
        ' name.
        Using Dialog As New AnalysisSetup_Form
            Assert.Equal("Defined", Dialog.StatusList.Items(0).SubItems(1).Text)
            Dialog.SimulationDurationPanel.TXT_Transient_SimDuration.Text = ""
            Dialog.SectioningPanel.TXT_Sectioning_Custom_MinSections.Text = ""
            Dialog.RefreshStatus()

            Assert.Equal(AnalysisSetup.Status.Undefined, Dialog.Edited(0).Status(AnalysisSetup.Section.SimulationDuration))
            Assert.Equal("Transient Control *", Dialog.StatusList.Items(0).Text)
            Assert.Equal("Undefined", Dialog.StatusList.Items(0).SubItems(1).Text)
            ' The differences text quotes the old value with its unit ('3 seconds') and shows a
            ' blank one as 'Undefined (seconds)'.
            Assert.Contains("Stop Time changed from: '3 seconds' to 'Undefined (seconds)'", Dialog.DifferencesBox.Text)

            Assert.Equal(AnalysisSetup.Status.Undefined, Dialog.Edited(1).Status(AnalysisSetup.Section.PipeSectioning))
            Assert.Equal("Undefined", Dialog.StatusList.Items(1).SubItems(1).Text)
            Assert.Contains("Minimum Sections In Shortest Pipe", Dialog.Edited(1).GetMyDifferencesListRelativeTo(Dialog.Initial(1)).ToString)
        End Using
    End Sub

    <Fact>
    Public Sub AnUndefinedSectionOrPipeStopsTheRunAndNamesWhatIsUndefined()
        ' A stop time the duration panel could not read is written as -1; a pipe without diameter units has no diameter.
        ComponentData.TransientControl.StopTime = -1
        PipeObj(1).IDUnits = ""
        ' The run must be refused before solving: the progress window is titled "Undefined Model
        ' Data" and the stage stays NotStarted. Exactly three listed lines are expected once
        ' trimmed: the undefined section, pipe 1's header, and its numbered missing item.
        Dim Listed As List(Of String) = TestModel.RunListingErrors()

        Assert.Equal("Undefined Model Data", CodeBase.My.MyProject.Forms.FORMSolutionProgress.Text)
        Assert.Equal(SolutionStageEnum.NotStarted, SolutionStage)
        Assert.Equal({"Transient Control (Analysis Setup): Undefined", PipeObj(1).NumberAndName() & ":", "1)   Pipe Inner Diameter"}, Listed.Select(Function(Line) Line.Trim))
    End Sub

    <Fact>
    Public Sub CancelLeavesTheModelUnchanged()
        ' The whole saved file is compared before and after, so any edit that leaked into the
        ' model on Cancel shows up. The analysis type is checked separately, because ArrowSteady
        ' changes it when OK is pressed.
        Dim Before As String = SavedModelText()
        Dim AnalysisTypeBefore = FORMMDI.AnalysisType
        Dim Result As DialogResult = RunDialog(
            Sub(Dialog)
                Dialog.SimulationDurationPanel.TXT_Transient_SimDuration.Text = "7"
                Dialog.SimulationDurationPanel.OPT_SimMode_ArrowSteady.Checked = True
                Dialog.SectioningPanel.TXT_Sectioning_Custom_MinSections.Text = "20"
                Dialog.AdvancedPanel.TXT_Adv_MachChoke.Text = "0.5"
                ' RefreshStatus is called before Cancel so the dialog has recomputed its edited
                ' data. The test then shows that computed state is still discarded.
                Dialog.RefreshStatus()
            End Sub, Function(Dialog) Dialog.CancelDialogButton)

        Assert.Equal(DialogResult.Cancel, Result)
        Assert.Equal(AnalysisTypeBefore, FORMMDI.AnalysisType)
        Assert.Equal(Before, SavedModelText())
    End Sub

End Class
