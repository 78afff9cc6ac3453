''' <summary>
''' Analysis > Run Transient: the gas transient of the open model, from the main window.
''' </summary>
Module RunTransient_Mod

    ''' <summary>
    ''' Shows a new progress window, fills the steady results the run starts from (the steady
    ''' solver stand-in), runs SolverGasTransLoop.RunSolverTransient on the open model, then posts
    ''' the run's warnings, the design-alert hits and the junction event messages (in time order) to the window's message
    ''' list. The window's title tells how the run ended. An error that escapes the run is shown
    ''' as the program's error message.
    ''' </summary>
    Friend Sub RunTransientFromMenu()
        ' A new window for each run: its constructor clears any cancel or pause request and the
        ' messages of an earlier run.
        My.Forms.FORMSolutionProgress = Nothing
        FORMSolutionProgress.Show(FORMMDI)
        Application.DoEvents()
        ' A model with undefined data does not run (CheckModelIsDefined lists what it lacks).
        If Not CheckModelIsDefined() Then
            FORMSolutionProgress.Text = "Undefined Model Data"
            Exit Sub
        End If
        ' With the pulsation module's access, a pulsation analysis's input is checked first
        ' (CheckPFADataIsConsistent lists what is wrong); its panel shows again after the run.
        PFA_Mod.HideFreqSelectPanel()
        Dim PFARun As Boolean = FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse AndAlso
            ComponentData.PFAParameters.PulsationFrequencyAnalysisMode <> pulsationFreqAnalysisModeEnum.None
        If PFARun AndAlso Not PFA_Mod.CheckPFADataIsConsistent() Then
            FORMSolutionProgress.Text = "Pulsation Data Errors"
            Exit Sub
        End If
        Try
            ' A cancel of an earlier run must not stop this one.
            SolveMod.SolverError = SolverErrorEnum.NO_ERRORS
            SteadySolverStandIn.SolveSteady()
            SolverGasTransLoop.RunSolverTransient()

            ' A run stopped early that kept its output (cancel keeping output, or a halt) gets
            ' its warning flags from the output file it left; a complete run already has them.
            Dim Complete As Boolean = GlobalDeclarations.SolutionStage = SolutionStageEnum.TransientComplete
            Dim OutputKept As Boolean = Not Complete AndAlso CommonFiles.FileExists(ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath)
            If OutputKept Then SolverGasTransCalc.Set_GasTran_Warning_Flags()
            If Complete OrElse OutputKept Then
                SolverGasTransLoop.Display_GasTran_Warnings()
                ' The hits come back from the status records of the output file (opening it
                ' brings the alert groups' object lists up to date, which clears their hits).
                TransOutFile.ReadWHDesignAlertStatus()
                TransOutFile.CloseFile(False)
                ComponentData.DesignAlertMgr.AddDAHitsToMessageManager()
            End If

            Solver3.ClearTransientMessagesByTime()
            For Jct As Integer = 1 To MaxJctIndex
                For Each Message As KeyValuePair(Of Single, String) In JctObj(Jct).TransientMessages
                    Solver3.AddTransientMessageByTime(Message.Key, Message.Value)
                Next
            Next
            For Each Message As KeyValuePair(Of Single, String) In Solver3.TransientMessagesByTime
                Solver3.AddMessageToIterateForm(Message.Value)
            Next

            ' The API 618 check for a reciprocating compressor, API 674 otherwise; each posts its
            ' messages from the pressure history kept in a steady pulsation run.
            If PFARun AndAlso Complete Then
                If ComponentData.PFAParameters.IsReciprocatingCompressorAnalysis Then PFA_Mod.CheckAPI618() Else PFA_Mod.CheckAPI674()
                PFA_Mod.ShowFreqSelectPanel()
            End If

            If Complete Then
                FORMSolutionProgress.Text = "Transient Complete"
            ElseIf SolveMod.SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                FORMSolutionProgress.Text = "Transient Cancelled"
            ElseIf SolveMod.SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
                FORMSolutionProgress.Text = "Transient Cancelled, Output Kept"
            End If
        Catch ex As Exception
            GlobalDeclarations.SolutionStage = SolutionStageEnum.SolutionError
            FORMSolutionProgress.Text = "Error"
            Common_Mod.ShowMessage(ex, FORMMDI, "Error occurred while running Transient Solver.")
        End Try
    End Sub

    ''' <summary>
    ''' True when the open model may run: no data section of the Analysis Setup (as the dialog
    ''' builds them from the model) but the pulsation one is Undefined, and every pipe is defined
    ''' (IsPipeDefined). Otherwise lists each undefined section and each undefined pipe with its
    ''' undefined items, as the PFA input check lists its errors, and returns False.
    ''' </summary>
    Friend Function CheckModelIsDefined() As Boolean
        Dim Undefined As New List(Of String)
        Dim Sections As List(Of AnalysisSetup.DataSection) = AnalysisSetup_Form.ModelSections()
        For i As Integer = 0 To Sections.Count - 1
            ' The pulsation section waits for a pulsation summary that no part of this program
            ' makes; its input is checked by CheckPFADataIsConsistent when the run takes that path.
            If TypeOf Sections(i) Is AnalysisSetup.PulsationData OrElse Sections(i).Status() <> AnalysisSetup.Status.Undefined Then Continue For
            Undefined.Add(AnalysisSetup_Form.SectionNames(i) & " (Analysis Setup): Undefined")
            Dim GoalSeek As AnalysisSetup.GoalSeekData = TryCast(Sections(i), AnalysisSetup.GoalSeekData)
            If GoalSeek IsNot Nothing AndAlso GoalSeek.GSCUndefinedText(AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP) <> "" Then
                Undefined.Add("      " & GoalSeek.GSCUndefinedText(AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP))
            End If
        Next
        Using Items As New AFTListBox
            For i As Integer = 1 To MaxPipeIndex
                If PipeObj(i).IsPipeDefined(False) Then Continue For
                PipeObj(i).ShowSpecWindowStatus(Items)
                Undefined.Add(PipeObj(i).NumberAndName() & ":")
                Undefined.AddRange(Items.AFTList.Select(Function(Item) "      " & Item.Text.Trim))
            Next
        End Using
        If Undefined.Count = 0 Then Return True
        Using UndefinedList As New General_Info_Form
            UndefinedList.HideHelp()
            UndefinedList.Text = "Undefined Model Data"
            UndefinedList.LBL_Header.Text = "The transient cannot run until these are defined:"
            UndefinedList.ShowDataWithList(0, 0, Undefined, False, True)
            UndefinedList.StartPosition = FormStartPosition.CenterParent
            UndefinedList.ShowDialog(FORMMDI)
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Analysis > Continue From Checkpoint: reads the checkpoint file into
    ''' GlobalDeclarations.Checkpoint and runs the open model on from it to the model's stop time,
    ''' as Run Transient does, appending to the output file of the run that wrote it.
    ''' </summary>
    Friend Sub ContinueFromCheckpointFromMenu(ByVal FileName As String)
        Try
            GlobalDeclarations.Checkpoint = Checkpoint.ReadCheckpointFile(FileName)
        Catch ex As Exception
            Common_Mod.ShowMessage(ex, FORMMDI, "The checkpoint file " & FileName & " could not be read.")
            Exit Sub
        End Try
        CheckpointIsActive = True
        CheckpointAppendMode = True
        CheckpointStopTimeSeconds = ComponentData.TransientControl.StopTimeSeconds
        Try
            RunTransientFromMenu()
        Finally
            CheckpointIsActive = False
            CheckpointAppendMode = False
        End Try
    End Sub

End Module
