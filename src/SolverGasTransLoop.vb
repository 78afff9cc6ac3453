' Runs a gas transient simulation from setup to finished output. RunSolverTransient calls
' SetupTransientToRun, which builds the grid, time step, OUT file and initial data. It then runs
' one of two resolution routines, which march blocks of unsaved steps until the solution stops
' changing, followed by InitializeMainTransientLoop, MainTransientLoop and FinalizeTransientRun.
' Each stage after setup first checks TransientSolverError and the cancel state and returns at
' once, so any failure ends up in the Finally block. Every step solves pipe interior stations,
' then each junction by type, then advances the pipes. Option Compare Text makes string
' comparisons in this module ignore case.
Option Compare Text

Imports System.IO
Imports DevExpress.XtraRichEdit.Utils

Module SolverGasTransLoop

#Region " Module Variables "
    ''' <summary>
    ''' Set by SetupTransientInput from Solver3.CheckEventsExist. When False, both the start-time
    ''' UpdateEvents call and the per-step call are skipped. SetupTransientToRun calls
    ''' SetupTransientInput on fresh and checkpoint runs alike, so the flag is current either way.
    ''' </summary>
    Private EventsExist As Boolean

    ''' <summary>
    ''' Captured at the start of setup. InitializeMainTransientLoop turns the gap up to its handover
    ''' into PreReqExecutionTimeSpan and stores the total seconds in
    ''' TransientPreReqExecTotalSeconds.
    ''' </summary>
    Private PreReqExecutionStartTime As Date
    Private PreReqExecutionTimeSpan As TimeSpan
    ''' <summary>
    ''' Assigned only in InitializeMainTransientLoop, just before the main loop.
    ''' FinalizeTransientRun and RunSolverTransient_Error subtract it from Now to give
    ''' TransientExecutionTotalSeconds.
    ''' </summary>
    Private TransientExecutionStartTime As Date
    Private TransientExecutionTimeSpan As TimeSpan

    ''' <summary>
    ''' Whether the AutoSave preference was non-zero before setup forced it to 0 for the run. The
    ''' cancel, error, batch-checkpoint and normal-finish paths write it back with CInt. In Visual
    ''' Basic, CInt turns True into -1 and False into 0, so a non-zero earlier setting comes back as
    ''' -1 rather than its earlier number.
    ''' </summary>
    Private UserAutoSaveSetting As Boolean

    ''' <summary>
    ''' These seven stopwatches exist only when GasTranDebug_WriteDebugToFile is on at setup. Every
    ''' Start and Stop is guarded by that same flag, so the flag must not change between
    ''' SetupTransientToRun and the end of the run, or a guarded call reaches a Nothing reference.
    ''' FinalizeTransientRun prints their totals in milliseconds to the debug file.
    ''' </summary>
    Private TimeInJunctionCalcs As Stopwatch
    Private TimeInPipeInteriorCalcs As Stopwatch
    Private TimeinPipeUpdate As Stopwatch
    Private TimeInSetup As Stopwatch
    Private TimeInMainLoop As Stopwatch
    Private TimeInSettleSectionLoops As Stopwatch
    Private TimeWritingOutput As Stopwatch

    ''' <summary>
    ''' Created fresh in setup for every run. The two resolution routines use it to redraw the step
    ''' counter and replace the last progress line about every 500 ms. The main loop compares it
    ''' with 3000 ms.
    ''' </summary>
    Private ForceInterfaceRefreshTimer As Stopwatch
    ''' <summary>
    ''' Not tied to the debug flag, because both resolution routines Restart it and always report
    ''' its elapsed time.
    ''' </summary>
    Private TimeInArtificalTransientResolution As Stopwatch


    ''' <summary>
    ''' Step index shared with other modules and shown in halt messages. Setup zeroes it, and the
    ''' resolution blocks leave it at 0 because they pass their own block step to SolverTransient.
    ''' The main loop starts it at startingTimeStep and finishes with it one past endingTimeStep.
    ''' </summary>
    Friend CurrentStep As Integer
    ''' <summary>
    ''' Counts steps since the last OUT-file write and is compared with TransientControl.Frequency.
    ''' Setup forces Frequency to 1, so each main-loop step writes and the counter returns to 0.
    ''' </summary>
    Private WriteCount As Integer
    ''' <summary>
    ''' Simulation time in seconds for CurrentStep. The main loop recomputes it each step as
    ''' StartTimeSeconds + CurrentStep × base step instead of adding one step at a time, so Single
    ''' rounding does not pile up. With start 0 and a 0.001 s step, step 2500 gives 2.5 s directly.
    ''' </summary>
    Friend CurrentTime As Single

    ''' <summary>
    ''' Holds the exception caught by RunSolverTransient, so RunSolverTransient_Error can hand it to
    ''' ShowMessage when the code is GENERAL_TRANSIENT_ERROR.
    ''' </summary>
    Private IntException As Exception

    ''' <summary>
    ''' Filled when the main loop starts. The loop sets MoreTimeConsumingCalculations on it if the
    ''' step rate falls below half the initial rate.
    ''' </summary>
    Friend LongRuntimeChecks As SolverTransientCommon.ExcessiveRunTimeChecks

    ''' <summary>
    ''' Pressure history for steady-state pulsation runs with the evaluation flag on. It is indexed
    ''' [recorded step][pipe, 0 = pipe 1][station 0..NSections]. One entry is appended for the
    ''' initial state and one for each written step.
    ''' </summary>
    Friend StaticPressureOfAllSectionsAcrossAllTime As New List(Of List(Of List(Of Single)))
    ''' <summary>
    ''' Scratch lists that RecordAllStaticPressuresAtTimeStep_ForPFA clears on every call. Only
    ''' copies of them are stored in the history, so clearing them never alters saved entries.
    ''' </summary>
    Friend StaticPressuresOfAllPipesSections As New List(Of List(Of Single))
    Friend StaticPressuresOf1PipesSections As New List(Of Single)

    ''' <summary>
    ''' Indent placed before detail lines so they sit under their heading in the progress list and
    ''' the debug file.
    ''' </summary>
    Private MessageSpacer As String = "   "
    Private LineSeparator As String = "—————————————————————————————————————————————————————————————————————————————————————————————————————————————————————————————"

#End Region

    ''' <summary>
    ''' Order matters: setup must size the grid and open the OUT file before any step is solved, and
    ''' resolution must finish before InitializeMainTransientLoop resets maxima and fires start-time
    ''' events. A run resumed from a checkpoint skips resolution and InitializeMainTransientLoop,
    ''' because setup has already loaded the checkpoint, and goes straight to MainTransientLoop.
    ''' Exceptions are turned into error codes in Catch. Codes are reported in Finally.
    ''' </summary>
    Friend Sub RunSolverTransient()

        Try

            SetupTransientToRun()

            'If the option to run from a check point is enabled, don't run the artificial transient solutions here
            If Not GlobalDeclarations.CheckpointIsActive Then
                ' When pulsation analysis is available, its mode chooses the resolution routine.
                ' No analysis and natural-frequency evaluation use block resolution when
                ' UseSettlingCriteria is on. Steady-state pulsation uses averaged-pressure
                ' resolution when UsePulsationSteadying is on. Any other mode runs neither.
                If GlobalDeclarations.FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse Then
                    Select Case ComponentData.PFAParameters.PulsationFrequencyAnalysisMode
                        Case pulsationFreqAnalysisModeEnum.None, pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation
                            'Run Artificial Resolution
                            If ComponentData.GasTranSettings.UseSettlingCriteria Then RunArtificialTransientResolution()
                        Case pulsationFreqAnalysisModeEnum.SteadyStatePulsation
                            'Run PFA Specific Resolution
                            If ComponentData.PFAParameters.UsePulsationSteadying Then RunSteadyStatePulsationResolution()
                    End Select
                Else
                    'Run Artificial Resolution
                    If ComponentData.GasTranSettings.UseSettlingCriteria Then RunArtificialTransientResolution()
                End If

                ' Still called after a resolution that halted or was cancelled; its own guard
                ' returns at once in that case.
                InitializeMainTransientLoop()
            End If

            ' Runs on both paths. On a checkpoint run it takes its step range from the loaded
            ' checkpoint.
            MainTransientLoop()

            FinalizeTransientRun()

        Catch Exp As Exception

            ' Stored first, so the Finally block's error handling can show it.
            IntException = Exp

            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Internal Exception in Transient Solver:")
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(Exp.Message)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(Exp.StackTrace)

            ' Once the main loop has begun, output already exists. The OUT file is cut back to the
            ' current step and the run is marked halted with GENERAL_ERROR. TransientSolverError
            ' is then cleared so Finally does not also call RunSolverTransient_Error, leaving the
            ' message below as the only report. Before that stage, GENERAL_TRANSIENT_ERROR is set
            ' instead, which makes Finally call RunSolverTransient_Error and show the exception.
            If SolutionStage = SolutionStageEnum.TransientRunning Or
               SolutionStage = SolutionStageEnum.TransientComplete Then

                ' A failure while truncating is only logged, so the halt message below is still
                ' added.
                Try
                    FileIO_Mod.TruncateOUTFileToCurrentTimeStep()
                Catch ex As Exception
                    CommonFiles.WriteLog(ex)
                End Try

                HaltingTransientError = SolverErrorEnum.GENERAL_ERROR
                TransientSolverError = SolverErrorEnum.NO_ERRORS

            Else
                TransientSolverError = SolverErrorEnum.GENERAL_TRANSIENT_ERROR

            End If

            Dim stackTrace2 As StackTrace
            Dim stackFrame2 As StackFrame
            Dim stackLineNumber2 As Integer

            stackTrace2 = New StackTrace(Exp, True)
            stackFrame2 = stackTrace2.GetFrame(0)
            stackLineNumber2 = stackFrame2.GetFileLineNumber

            Dim Message As List(Of String)

            Message = New List(Of String)

            ' The three strings are time, step and text, the same layout RunSolverTransient_Error
            ' uses for TransientSolverHaltedOnError.
            Message.Add(CurrentTime.ToString & " seconds")
            Message.Add(CurrentStep.ToString)
            Message.Add("INTERNAL EXCEPTION: """ & Exp.Message & """ on line " & stackLineNumber2.ToString & " in " & Exp.TargetSite.Name & " in " & Exp.TargetSite.DeclaringType.FullName)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.TransientSolverHaltedOnError, Message)

        Finally

            ' Runs on normal returns too. Any code a stage left behind is reported here, such as
            ' grid or force-set errors from setup, condensation halts, or excessive mismatch after
            ' resolution.
            If Not TransientSolverError = SolverErrorEnum.NO_ERRORS Then
                RunSolverTransient_Error()
            End If

            ' Flushed on every path, including errors and cancels, so checkpoints cached during
            ' the run reach disk.
            SolverTransientCommon.WriteCachedCheckpoints()

        End Try

    End Sub

    ''' <summary>
    ''' Prepares one run: records timing, switches off autosave, derives the section count and time
    ''' step, checks event pipes and force sets, and deletes or keeps the OUT file. It then sections
    ''' every pipe, opens the OUT file, writes the initial state, and loads transient input for
    ''' pipes and junctions, plus the checkpoint when resuming. It returns early on invalid event
    ''' pipes or on a grid or force-set error.
    ''' </summary>
    Private Sub SetupTransientToRun()

        ' The stage becomes TransientSettlingAndSectioning further down. RunSolverTransient's
        ' Catch only truncates output for the later running and complete stages.
        SolutionStage = SolutionStageEnum.TransientInitialized

        FORMSolutionProgress.TXT_EstimatedTimeToDone.Text = "Calculating..."
        PreReqExecutionStartTime = Now()

        ForceInterfaceRefreshTimer = New Stopwatch
        TimeInArtificalTransientResolution = New Stopwatch
        ' TimeInSetup starts at once, so it covers the rest of this routine up to the resolution
        ' stage.
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then
            TimeInJunctionCalcs = New Stopwatch
            TimeInPipeInteriorCalcs = New Stopwatch
            TimeinPipeUpdate = New Stopwatch
            TimeInSetup = New Stopwatch
            TimeInMainLoop = New Stopwatch
            TimeInSettleSectionLoops = New Stopwatch
            TimeWritingOutput = New Stopwatch
            TimeInSetup.Start()
        End If

        ComponentData.TransientControl.UseDirectOverallReactionMethod = True
        ' Captured before AutoSave is forced to 0, so the exit paths can put it back.
        UserAutoSaveSetting = ComponentData.GeneralPref.AutoSave <> 0
        ComponentData.GeneralPref.AutoSave = 0

        ' determine min & max estimates, desired section count, global time step, & estimated section counts
        ComponentData.GasTranSettings.SetupForTransient(ComponentData.SectioningData, ComponentData.TransientControl)

        ' Deleting first means the debug file holds only this run, with the scenario line as its
        ' first entry.
        ComponentData.GasTranSettings.GasTranDebug_DeleteFile()
        ComponentData.GasTranSettings.GasTranDebug_AddMessage("Scenario: " & ComponentData.ScenarioMgr.CurrentPathName)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage("===== Transient Routine Started =====")

        ' Message clearing and event-pipe validation are skipped when resuming from a checkpoint.
        ' If the event pipes are invalid, the routine returns before any sectioning or file work.
        If Not CheckpointIsActive Then
            'Look for error conditions that would preclude the solver from starting
            Solver3.ClearTransientMessagesByTime()

            'Do not continue running the solver if the event pipes are invalid
            If Not Solver3.CheckEventPipes() Then Exit Sub
        End If

        'We are now in the transient.
        Solver3.AddMessageToIterateForm(LineSeparator)

        If CheckpointIsActive Then
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Continuing transient simulation from checkpoint...",,,, True)
            MessageManager.addMessage(MessageMgr.messageTypeEnum.TransientContinuingFromCP, New List(Of String))
        End If

        ' The count printed here is the value before the pulsation-frequency check below, which
        ' can raise it. That later change writes its own message.
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Transient simulation proceeding with {0} sections in the shortest pipe", ComponentData.GasTranSettings.MinSectionsInShortestPipe),,,, True)
        Solver3.AddMessageToIterateForm(LineSeparator)

        ' These explanatory lines are written only for a fresh run, since resolution does not run
        ' when resuming.
        If Not CheckpointIsActive Then
            If ComponentData.GasTranSettings.UseSettlingCriteria Then
                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Artificial Transient Resolution is Enabled",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "The transient solver will run with transient junction behavior disabled until a Resolved Solution is found",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "The Resolved Solution and AFT Arrow Steady solution will differ, especially at high Mach numbers or low section counts",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "Artificial Transient Resolution will run in blocks of {0} time steps, for a maximum of {1} blocks", ComponentData.GasTranSettings.NumberOfSettlingSteps, ComponentData.GasTranSettings.MaximumSettlingIterations),,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "These time steps are not saved and are only used to find the Resolved Solution",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "For each block, properties for all stations at the final and initial block time steps will be compared",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "A block is considered steady when these changes are less than user specified tolerances.",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "{0} successive steady blocks are required to continue to the Transient Simulation", ComponentData.GasTranSettings.SuccessiveSettlingIterationsRequired),,,, True)
            Else
                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Artificial Transient Resolution has been disabled by the user",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "CAUTION: This is a diagnostic option and should only be used for troubleshooting",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "The MOC may have determined a significantly different steady state than AFT Arrow Steady",,,, True)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "These unresolved differences will create artificial transient waves",,,, True)
            End If
        End If
        Solver3.AddMessageToIterateForm(LineSeparator)

        ' The progress window title changes only when block resolution will actually run.
        If ComponentData.GasTranSettings.UseSettlingCriteria Then
            If Not CheckpointIsActive Then
                FORMSolutionProgress.Text = "Resolving Artificial Transients..."
                Application.DoEvents()
            End If
        End If

        ' TimeInSettleSectionLoops runs from here until InitializeMainTransientLoop stops it, so
        ' it covers the grid setup below and the resolution blocks.
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInSetup.Stop()
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInSettleSectionLoops.Start()

        ' For pulsation analysis, the base step must resolve the cutoff frequency and the run must
        ' be long enough for the required number of samples. Both are enforced here, before the
        ' final sectioning below.
        If GlobalDeclarations.FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse Then
            SetIdealSectionLengthAndTimeStep(ComponentData.GasTranSettings.MinSectionsInShortestPipe)

            ' Half the sampling rate of one value per base step. Example: a 0.001 s step gives 1 /
            ' (2 × 0.001) = 500 Hz.
            Dim CheckBaseFrequency As Double = 1.0 / (2.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep)

            ' If that rate is below the cutoff, the section count is replaced by the count
            ' computed for the cutoff and the step is recomputed. Example: with 500 Hz available
            ' and an 800 Hz cutoff, the grid is refined for 800 Hz and the new rate is
            ' recalculated for the duration check.
            If (CheckBaseFrequency < ComponentData.PFAParameters.PFACutoffFrequency) Then
                'Sampling should include any frequencies at or above the cutoff frequency
                ComponentData.GasTranSettings.MinSectionsInShortestPipe = GetMinimumSectionsForFrequency(ComponentData.PFAParameters.PFACutoffFrequency)
                SetIdealSectionLengthAndTimeStep(ComponentData.GasTranSettings.MinSectionsInShortestPipe)
                CheckBaseFrequency = 1.0 / (2.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("The minimum section count was too low for PFA, it was reset to {0} sections",
                                                                                    ComponentData.GasTranSettings.MinSectionsInShortestPipe),,,, True)

            End If

            ' Duration in seconds, taken from the same start and stop fields the main loop uses.
            Dim SimulationDuration As Single = ComponentData.TransientControl.StopTimeSeconds - ComponentData.TransientControl.StartTimeSeconds

            ' Number of whole periods of the half-rate frequency in the run, floored. Example: 0.5
            ' s at 500 Hz gives 250.
            Dim MinSampleRequiredToDeduceAtLeast1Cycle As Integer = CInt(Math.Floor(SimulationDuration * CheckBaseFrequency))

            ' Too few samples lengthens the run: the stop time becomes start +
            ' MinNumFequencySamples / frequency, so 1000 required samples at 500 Hz give a 2 s
            ' run. StopTime in the user's time units is updated to match, so both stored forms
            ' agree.
            If MinSampleRequiredToDeduceAtLeast1Cycle < ComponentData.PFAParameters.MinNumFequencySamples Then
                Dim DurationForAtLeast1OptimumFrequencyCycle As Single = CSng(ComponentData.PFAParameters.MinNumFequencySamples / CheckBaseFrequency)
                ComponentData.TransientControl.StopTimeSeconds = ComponentData.TransientControl.StartTimeSeconds + DurationForAtLeast1OptimumFrequencyCycle

                ComponentData.TransientControl.StopTime = ComponentData.TransientControl.StopTimeSeconds * Units_Mod.Convert_From_seconds(ComponentData.TransientControl.TimeUnits)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("The simulation duration was too short for PFA, it was reset to {0} seconds",
                                                                                    ComponentData.TransientControl.StopTimeSeconds - ComponentData.TransientControl.StartTimeSeconds),,,, True)
            End If

        End If

        ' Reset so the resolution progress updates, which pass CurrentStep, show 0 until the main
        ' loop sets it.
        CurrentStep = 0

        GlobalDeclarations.SolutionStage = SolutionStageEnum.TransientSettlingAndSectioning

        ' A fresh run starts with no OUT file. A checkpoint run keeps the existing one, since
        ' append mode continues it.
        If Not CheckpointIsActive Then TransOutFile.CloseAndDeleteFile()

        ' Runs on every path. On the pulsation path it repeats the last calculation with the same
        ' count, giving the same step; on other paths it is the first calculation.
        SetIdealSectionLengthAndTimeStep(ComponentData.GasTranSettings.MinSectionsInShortestPipe)

        'Apply sectioning here the first time and if a user stops the simulation calls this setup again
        ApplySectioningToPipes()

        ' Force sets are checked only when any exist. A problem becomes FORCE_SET_ERROR, which
        ' makes the check below return early. CheckandUpdatePipeOutputStations runs after
        ' sectioning because station counts have just changed.
        If ForceSetManager.NumberofForceSets <> 0 Then
            Dim forceErr As Boolean

            ForceSetManager.CheckForceSetsForProblems(forceErr, True, False, True)

            If forceErr Then TransientSolverError = SolverErrorEnum.FORCE_SET_ERROR

            ForceSetManager.CheckandUpdatePipeOutputStations()
        End If

        ' An invalid grid or force set halts the run here, before SetupTransientInput clears
        ' the error code.
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        ' Runs after sectioning and before the OUT file is created and opened, so the value is in
        ' place when the file is set up.
        For jct As Integer = 1 To MaxJctIndex
            If JctObj(jct).JctSupportsTransientDataInOutfile() Then
                JctObj(jct).TransientOutput = -1
            End If
        Next

        ' The same base step is copied into both TransientControl fields and into SectioningData,
        ' so every consumer sees one value. Frequency 1 makes the main loop write every step.
        ' TotalTimeSteps rounds duration / step to the nearest whole number: 10 s at 0.003 s is
        ' 3333.3, giving 3333 steps.
        ComponentData.TransientControl.TimeStep = Convert.ToSingle(ComponentData.GasTranSettings.GasTranBaseTimeStep)
        ComponentData.TransientControl.TimeStepSeconds = Convert.ToSingle(ComponentData.GasTranSettings.GasTranBaseTimeStep)
        ComponentData.SectioningData.TimeStep = Convert.ToSingle(ComponentData.GasTranSettings.GasTranBaseTimeStep)
        ComponentData.TransientControl.Frequency = 1
        ComponentData.TransientControl.TotalTimeSteps =
            CommonNumbers.NearLong((ComponentData.TransientControl.StopTimeSeconds - ComponentData.TransientControl.StartTimeSeconds) / ComponentData.GasTranSettings.GasTranBaseTimeStep)

        'Fix final time step for the progress area
        FORMSolutionProgress.UpdateIterateFormTimeStep()

        ' Created only after the step count is final. The time-zero record is written now only
        ' when not appending to an earlier OUT file.
        TransOutFile.CreateAndOpenFile()

        If Not GlobalDeclarations.CheckpointAppendMode Then
            'Initial output at time=0 of transient
            TransOutFile.WriteCurrentOutput()
        End If

        'Set up the transient input data.
        ComponentData.GasTranSettings.GasTranDebug_AddMessage("Initializing MOC computing stations with AFT Arrow Steady results",,,, True)
        ' When a checkpoint is active, it is loaded right after this call, so its saved state
        ' replaces the freshly prepared input.
        SetupTransientInput(True)

        If GlobalDeclarations.CheckpointIsActive Then GlobalDeclarations.Checkpoint.Load()

        ' Called once after input setup and any checkpoint load, the same call the loops make
        ' after each solved step.
        UpdateAllPipes()

    End Sub

    ''' <summary>
    ''' Marches the model from the steady start in blocks of NumberOfSettlingSteps unsaved steps
    ''' until the solution stops changing. In each block, station velocity, pressure and temperature
    ''' after the first step are compared with those after the last step. A block passes when the
    ''' largest changes meet the tolerances. SuccessiveSettlingIterationsRequired passes in a row
    ''' end the search; MaximumSettlingIterations blocks end it unresolved. The final state is then
    ''' checked against the steady values, the mismatch is stored and may halt the run, and mass and
    ''' energy imbalance are reported.
    ''' </summary>
    Private Sub RunArtificialTransientResolution()
        ' Returns at once if setup already failed, leaving the code for RunSolverTransient's
        ' Finally block.
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
        TimeInArtificalTransientResolution.Restart()

        Dim message As String
        Dim settlingStep As Integer
        Dim finalIteration As Boolean

        'Steady state (old values) and the initial and final states of each block from the MOC solution
        Dim steadyVels As List(Of List(Of Double)) = CacheCurrentModelVelocities(True)
        ' Block snapshots are replaced by new lists returned from the cache routines, not filled
        ' in place.
        Dim initialVels As New List(Of List(Of Double))
        Dim finalVels As New List(Of List(Of Double))
        Dim steadyPress As List(Of List(Of Double)) = CacheCurrentModelPressures(True)
        Dim initialPress As New List(Of List(Of Double))
        Dim finalPress As New List(Of List(Of Double))
        Dim steadyTemp As List(Of List(Of Double)) = CacheCurrentModelTemperatures(True)
        Dim initialTemp As New List(Of List(Of Double))
        Dim finalTemp As New List(Of List(Of Double))

        Dim successfulBlocksCount As Integer
        Dim thisPipeRatioDiffOfMassFlow As Double
        Dim thisPipeRatioDiffOfEnergyFlow As Double
        Dim thisPipeDiffOfMassFlow As Double
        Dim thisPipeDiffOfEnergyFlow As Double
        Dim pctDiffOfMassFlow As Double
        Dim pctDiffOfEnergyFlow As Double
        Dim absDiffOfMassFlow As Double
        Dim absDiffOfEnergyFlow As Double

        Dim velMax As Double
        Dim totalVelChg As Double
        ' Pipe positions start at 1 and stations at 0. If no change exceeds zero, the report names
        ' station 0 of the first pipe.
        Dim chgVelMaxPipe As Integer = 1
        Dim chgVelMaxSection As Integer = 0
        Dim velMaxPct As Double
        Dim totalVelPctChg As Double
        Dim chgVelMaxPctPipe As Integer = 1
        Dim chgVelMaxPctSection As Integer = 0
        Dim pressAbs As Double
        Dim totalPressChg As Double
        Dim chgPressAbsPipe As Integer = 1
        Dim chgPressAbsPipeStation As Integer = 0
        Dim pressRel As Double
        Dim totalPressPctChg As Double
        Dim chgPressRelPipe As Integer = 1
        Dim chgPressRelPipeStation As Integer = 0
        Dim tempAbs As Double
        Dim totalTempChg As Double
        Dim chgTempAbsPipe As Integer = 1
        Dim chgTempAbsPipeStation As Integer = 0
        Dim tempRel As Double
        Dim totalTempPctChg As Double
        Dim chgTempRelPipe As Integer = 1
        Dim chgTempRelPipeStation As Integer = 0

        Dim converged As Boolean
        Dim velChangeAcceptable As Boolean
        Dim velPctChangeAcceptable As Boolean
        Dim pressToleranceMet As Boolean
        Dim pressChangeAcceptable As Boolean
        Dim pressPctChangeAcceptable As Boolean
        Dim tempToleranceMet As Boolean
        Dim tempChangeAcceptable As Boolean
        Dim tempPctChangeAcceptable As Boolean
        Dim stationChangesAcceptable As Boolean
        ' Labels shown in the report next to each measure. Not Used marks a pressure or
        ' temperature check that is switched off.
        Dim Met As String = "Met"
        Dim NotMet As String = "Not Met"
        Dim NotUsed As String = "Not Used"
        Dim velChangeMeasures As String
        Dim velPctChangeMeasures As String
        Dim pressChangeMeasures As String
        Dim pressPctChangeMeasures As String
        Dim tempChangeMeasures As String
        Dim tempPctChangeMeasures As String
        Dim timeElapsedString As String

        Dim pipeNumberWithLargestPctMassFlowImbalance As Integer
        Dim pipeNumberWithLargestMassFlowImbalance As Integer
        Dim pipeNumberWithLargestPctEnergyFlowImbalance As Integer
        Dim pipeNumberWithLargestEnergyFlowImbalance As Integer

        ' True once a "steps done" line has been added in the current block. The next update
        ' removes that line first, so the list shows only the latest count.
        Dim someMessagesDeleted As Boolean

        Do
            settlingStep += 1
            Solver3.AddMessageToIterateForm("")
            ' settlingStep counts blocks from 1. It is the value stored in MOCSteadyBlocksRequired
            ' on success.
            message = String.Format("Artificial Transient Resolution Block Iteration {0} of {1}", settlingStep, ComponentData.GasTranSettings.MaximumSettlingIterations)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(message,,,, True)
            ForceInterfaceRefreshTimer.Start()
            someMessagesDeleted = False
            ' Each block restarts blockStep at 0 and always passes StartTimeSeconds as the time.
            ' Every resolution step is therefore solved at the start time.
            For blockStep As Integer = 0 To ComponentData.GasTranSettings.NumberOfSettlingSteps - 1
                ' After more than 500 ms, the previous progress line (if any) is removed and a
                ' fresh count is added, so a long block updates the list in place.
                If ForceInterfaceRefreshTimer.ElapsedMilliseconds > 500 Then
                    If someMessagesDeleted Then
                        FORMSolutionProgress.LST_Message.Items.RemoveAt(FORMSolutionProgress.LST_Message.Items.Count - 1)
                    End If
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(String.Concat(MessageSpacer, "{0} of {1} steps done..."), blockStep, ComponentData.GasTranSettings.NumberOfSettlingSteps),,,, True)
                    someMessagesDeleted = True
                    UpdateFormIterateTimeStep(CurrentStep)
                    ForceInterfaceRefreshTimer.Reset()
                    ForceInterfaceRefreshTimer.Start()
                End If

                ' The halt check right after this call leaves before the pipes are advanced.
                SolverTransient(ComponentData.TransientControl.StartTimeSeconds, blockStep)
                If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

                UpdateAllPipes()

                ' A cancel restores autosave and, for a plain cancel, deletes the OUT file; other
                ' cancel kinds keep it. Err.Number is cleared so the Err object is left clean on
                ' the way out.
                If SolveMod.CancelSolver() <> 0 Then
                    ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then TransOutFile.CloseAndDeleteFile()
                    Err.Number = 0
                    Exit Sub
                End If
                If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                ' Snapshots follow the step solve and the pipe update. blockStep 0 gives the
                ' initial state and the last blockStep gives the final state. Because the final
                ' capture sits in ElseIf, a block needs at least two steps for the final lists to
                ' be filled before the comparison below.
                If blockStep = 0 Then
                    initialVels = CacheCurrentModelVelocities()
                    initialPress = CacheCurrentModelPressures()
                    initialTemp = CacheCurrentModelTemperatures()
                ElseIf blockStep = ComponentData.GasTranSettings.NumberOfSettlingSteps - 1 Then
                    finalVels = CacheCurrentModelVelocities()
                    finalPress = CacheCurrentModelPressures()
                    finalTemp = CacheCurrentModelTemperatures()
                End If
            Next blockStep
            ' Replaces the last partial count with the completed count, so each block ends on an
            ' "N of N" line.
            If someMessagesDeleted Then
                FORMSolutionProgress.LST_Message.Items.RemoveAt(FORMSolutionProgress.LST_Message.Items.Count - 1)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(String.Concat(MessageSpacer, "{0} of {0} steps done..."), ComponentData.GasTranSettings.NumberOfSettlingSteps),,,, True)
            End If

            ' Maxima are reset for each block, so a block is judged only on its own change.
            totalVelChg = 0
            totalVelPctChg = 0
            totalPressChg = 0
            totalPressPctChg = 0
            totalTempChg = 0
            totalTempPctChg = 0
            converged = False
            velChangeAcceptable = False
            velPctChangeAcceptable = False
            pressToleranceMet = False
            pressChangeAcceptable = False
            pressPctChangeAcceptable = False
            tempToleranceMet = False
            tempChangeAcceptable = False
            tempPctChangeAcceptable = False
            stationChangesAcceptable = False

            ' Walks every station of every pipe, keeping the largest absolute and relative change
            ' of each quantity and where it occurred. Pipe positions are stored as iPipe + 1 to
            ' match PipeObj numbering.
            For iPipe As Integer = 0 To steadyVels.Count - 1
                For iPipeStation As Integer = 0 To steadyVels(iPipe).Count - 1
                    'Changes between the state at the start and the state at the end of the block
                    velMax = Math.Abs(finalVels(iPipe)(iPipeStation) - initialVels(iPipe)(iPipeStation))
                    If velMax > totalVelChg Then
                        totalVelChg = velMax
                        chgVelMaxPipe = iPipe + 1
                        chgVelMaxSection = iPipeStation
                    End If

                    ' A zero starting value would make the ratio undefined, so its relative change
                    ' counts as 0. Example: 100 to 101 ft/s gives an absolute change of 1 and a
                    ' relative change of 0.01, reported as 1%.
                    If initialVels(iPipe)(iPipeStation) = 0 Then
                        velMaxPct = 0
                    Else
                        velMaxPct = Math.Abs(velMax / initialVels(iPipe)(iPipeStation))
                    End If
                    If velMaxPct > totalVelPctChg Then
                        totalVelPctChg = velMaxPct
                        chgVelMaxPctPipe = iPipe + 1
                        chgVelMaxPctSection = iPipeStation
                    End If

                    pressAbs = Math.Abs(finalPress(iPipe)(iPipeStation) - initialPress(iPipe)(iPipeStation))
                    If pressAbs > totalPressChg Then
                        totalPressChg = pressAbs
                        chgPressAbsPipe = iPipe + 1
                        chgPressAbsPipeStation = iPipeStation
                    End If

                    If initialPress(iPipe)(iPipeStation) = 0 Then
                        pressRel = 0
                    Else
                        pressRel = Math.Abs(pressAbs / initialPress(iPipe)(iPipeStation))
                    End If
                    If pressRel > totalPressPctChg Then
                        totalPressPctChg = pressRel
                        chgPressRelPipe = iPipe + 1
                        chgPressRelPipeStation = iPipeStation
                    End If

                    tempAbs = Math.Abs(finalTemp(iPipe)(iPipeStation) - initialTemp(iPipe)(iPipeStation))
                    If tempAbs > totalTempChg Then
                        totalTempChg = tempAbs
                        chgTempAbsPipe = iPipe + 1
                        chgTempAbsPipeStation = iPipeStation
                    End If

                    If initialTemp(iPipe)(iPipeStation) = 0 Then
                        tempRel = 0
                    Else
                        tempRel = Math.Abs(tempAbs / initialTemp(iPipe)(iPipeStation))
                    End If
                    If tempRel > totalTempPctChg Then
                        totalTempPctChg = tempRel
                        chgTempRelPipe = iPipe + 1
                        chgTempRelPipeStation = iPipeStation
                    End If

                Next iPipeStation
            Next iPipe

            ' Absolute tolerances are entered in user units. Multiplying the tolerance by the
            ' factor to the solver unit puts it in the same unit as the stored change. The
            ' relative tolerance is a fraction compared directly with the fractional change, so
            ' 0.01 means 1%. Velocity always takes part in the block test.
            velChangeAcceptable = totalVelChg < Units_Mod.Convert_to_FPS(ComponentData.GasTranSettings.SettleToleranceAbsoluteUnits) * ComponentData.GasTranSettings.SettleToleranceAbsolute
            velChangeMeasures = If(velChangeAcceptable, Met, NotMet)
            velPctChangeAcceptable = totalVelPctChg < ComponentData.GasTranSettings.SettleToleranceRelative
            velPctChangeMeasures = If(velPctChangeAcceptable, Met, NotMet)
            ' The tolerance type sets how the two measures combine: AbsoluteOnly and RelativeOnly
            ' use one measure, Both needs both, and Either accepts one. Example: a 0.5 ft/s change
            ' against a 1 ft/s limit, with a 2% change against a 1% limit, passes under Either and
            ' AbsoluteOnly but fails under Both and RelativeOnly. Any other type leaves converged
            ' False.
            Select Case ComponentData.GasTranSettings.BlockTolVel_TolType
                Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                    converged = velChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.RelativeOnly
                    converged = velPctChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                    converged = velChangeAcceptable AndAlso velPctChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                    converged = velChangeAcceptable OrElse velPctChangeAcceptable
            End Select

            pressChangeAcceptable = totalPressChg < Units_Mod.Convert_To_psid(ComponentData.GasTranSettings.BlockTolPress_AbsoluteUnits) * ComponentData.GasTranSettings.BlockTolPress_Absolute
            pressChangeMeasures = If(pressChangeAcceptable, Met, NotMet)
            pressPctChangeAcceptable = totalPressPctChg < ComponentData.GasTranSettings.BlockTolPress_Relative
            pressPctChangeMeasures = If(pressPctChangeAcceptable, Met, NotMet)
            ' When the pressure check is switched off, it counts as met and both labels read Not
            ' Used. The measures are still computed for the report.
            If ComponentData.GasTranSettings.BlockTolPress_IsUsed Then
                Select Case ComponentData.GasTranSettings.BlockTolPress_TolType
                    Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                        pressToleranceMet = pressChangeAcceptable
                    Case SolverGasTranSettings.ToleranceType.RelativeOnly
                        pressToleranceMet = pressPctChangeAcceptable
                    Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                        pressToleranceMet = pressChangeAcceptable AndAlso pressPctChangeAcceptable
                    Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                        pressToleranceMet = pressChangeAcceptable OrElse pressPctChangeAcceptable
                End Select
            Else
                pressToleranceMet = True
                pressChangeMeasures = NotUsed
                pressPctChangeMeasures = NotUsed
            End If

            tempChangeAcceptable = totalTempChg < Units_Mod.Convert_To_DeltaRankine(ComponentData.GasTranSettings.BlockTolTemp_AbsoluteUnits) * ComponentData.GasTranSettings.BlockTolTemp_Absolute
            tempChangeMeasures = If(tempChangeAcceptable, Met, NotMet)
            tempPctChangeAcceptable = totalTempPctChg < ComponentData.GasTranSettings.BlockTolTemp_Relative
            tempPctChangeMeasures = If(tempPctChangeAcceptable, Met, NotMet)
            ' Same rule as pressure: a switched-off temperature check counts as met.
            If ComponentData.GasTranSettings.BlockTolTemp_IsUsed Then
                Select Case ComponentData.GasTranSettings.BlockTolTemp_TolType
                    Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                        tempToleranceMet = tempChangeAcceptable
                    Case SolverGasTranSettings.ToleranceType.RelativeOnly
                        tempToleranceMet = tempPctChangeAcceptable
                    Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                        tempToleranceMet = tempChangeAcceptable AndAlso tempPctChangeAcceptable
                    Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                        tempToleranceMet = tempChangeAcceptable OrElse tempPctChangeAcceptable
                End Select
            Else
                tempToleranceMet = True
                tempChangeMeasures = NotUsed
                tempPctChangeMeasures = NotUsed
            End If

            ' A block passes only when velocity and every enabled pressure and temperature check
            ' are met.
            stationChangesAcceptable = converged AndAlso
                    pressToleranceMet AndAlso
                    tempToleranceMet

            message = String.Format("Maximum Changes:")
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)
            ' Changes are converted back to the user's absolute units for display, and relative
            ' changes are shown as percentages. Pipes appear by their user numbers and stations
            ' from 0.
            message = String.Format("Velocity Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                                    totalVelChg * Units_Mod.Convert_From_FPS(ComponentData.GasTranSettings.SettleToleranceAbsoluteUnits),
                                    ComponentData.GasTranSettings.SettleToleranceAbsoluteUnits, PipeObj(chgVelMaxPipe).Number, chgVelMaxSection, velChangeMeasures,
                                    totalVelPctChg * 100, PipeObj(chgVelMaxPctPipe).Number, chgVelMaxPctSection, velPctChangeMeasures)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)
            message = String.Format("Pressure Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                                    totalPressChg * Units_Mod.Convert_From_psid(ComponentData.GasTranSettings.BlockTolPress_AbsoluteUnits),
                                    ComponentData.GasTranSettings.BlockTolPress_AbsoluteUnits, PipeObj(chgPressAbsPipe).Number, chgPressAbsPipeStation, pressChangeMeasures,
                                    totalPressPctChg * 100, PipeObj(chgPressRelPipe).Number, chgPressRelPipeStation, pressPctChangeMeasures)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)
            message = String.Format("Temperature Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                                    totalTempChg * Units_Mod.Convert_From_DeltaRankine(ComponentData.GasTranSettings.BlockTolTemp_AbsoluteUnits),
                                    ComponentData.GasTranSettings.BlockTolTemp_AbsoluteUnits, PipeObj(chgTempAbsPipe).Number, chgTempAbsPipeStation, tempChangeMeasures,
                                    totalTempPctChg * 100, PipeObj(chgTempRelPipe).Number, chgTempRelPipeStation, tempPctChangeMeasures)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)

            ' A failing block resets the count of passes. Example with three required: pass, pass,
            ' fail, pass, pass, pass ends after block 6, and MOCSteadyBlocksRequired becomes 6.
            If stationChangesAcceptable Then
                successfulBlocksCount += 1
            Else
                successfulBlocksCount = 0
            End If
            If stationChangesAcceptable Then
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(String.Concat(MessageSpacer, "Changes are acceptable for {0} of {1} required successive blocks"), successfulBlocksCount, ComponentData.GasTranSettings.SuccessiveSettlingIterationsRequired),,,, True)
            Else
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "Changes are greater than allowed, continue trying"),,,, True)
            End If
            If successfulBlocksCount >= ComponentData.GasTranSettings.SuccessiveSettlingIterationsRequired Then
                finalIteration = True
            Else
                finalIteration = False
            End If
            If finalIteration Then
                ComponentData.GasTranSettings.MOCSteadyBlocksRequired = settlingStep
            End If
        Loop Until finalIteration Or settlingStep >= ComponentData.GasTranSettings.MaximumSettlingIterations

        TimeInArtificalTransientResolution.Stop()
        Solver3.AddMessageToIterateForm("")

        ' Reaching the block limit sets Warn_MOCSteady_SteadyNotFound, which
        ' Display_GasTran_Warnings turns into a message. The run continues from the unresolved
        ' state.
        If settlingStep >= ComponentData.GasTranSettings.MaximumSettlingIterations Then
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("WARNING: Block iteration limit reached, continuing with potentially unsteady results",,,, True)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("It is recommended to stop the solution and diagnose with Artificial Transient Resolution disabled",,,, True)
            ComponentData.GasTranSettings.Warn_MOCSteady_SteadyNotFound = True
        Else
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Changes are acceptable for all required blocks - found an acceptable Resolved Solution",,,, True)
        End If

        ' Over 60 seconds, the time is shown as plain seconds with two decimals; shorter times go
        ' through TimeElapsedDisplay.
        If TimeInArtificalTransientResolution.ElapsedMilliseconds / 1000 > 60 Then
            timeElapsedString = String.Format("{0:F2}", TimeInArtificalTransientResolution.ElapsedMilliseconds / 1000)
        Else
            timeElapsedString = TimeElapsedDisplay(TimeInArtificalTransientResolution.ElapsedMilliseconds / 1000)
        End If
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Artificial Transient Resolution took {0} seconds", timeElapsedString),,,, True)

        'Compare the resolved solution to the steady state solution
        totalVelChg = 0
        totalVelPctChg = 0
        totalPressChg = 0
        totalPressPctChg = 0
        totalTempChg = 0
        totalTempPctChg = 0
        converged = False
        velChangeAcceptable = False
        velPctChangeAcceptable = False
        pressToleranceMet = False
        pressChangeAcceptable = False
        pressPctChangeAcceptable = False
        tempToleranceMet = False
        tempChangeAcceptable = False
        tempPctChangeAcceptable = False
        stationChangesAcceptable = False
        ' Same scan as a block, but the final state of the last block is measured against the
        ' steady values captured before resolution. Zero steady values again give a relative
        ' change of 0.
        For iPipe As Integer = 0 To steadyVels.Count - 1
            For iPipeStation As Integer = 0 To steadyVels(iPipe).Count - 1
                velMax = Math.Abs(finalVels(iPipe)(iPipeStation) - steadyVels(iPipe)(iPipeStation))
                If velMax > totalVelChg Then
                    totalVelChg = velMax
                    chgVelMaxPipe = iPipe + 1
                    chgVelMaxSection = iPipeStation
                End If

                If steadyVels(iPipe)(iPipeStation) = 0 Then
                    velMaxPct = 0
                Else
                    velMaxPct = Math.Abs(velMax / steadyVels(iPipe)(iPipeStation))
                End If
                If velMaxPct > totalVelPctChg Then
                    totalVelPctChg = velMaxPct
                    chgVelMaxPctPipe = iPipe + 1
                    chgVelMaxPctSection = iPipeStation
                End If

                pressAbs = Math.Abs(finalPress(iPipe)(iPipeStation) - steadyPress(iPipe)(iPipeStation))
                If pressAbs > totalPressChg Then
                    totalPressChg = pressAbs
                    chgPressAbsPipe = iPipe + 1
                    chgPressAbsPipeStation = iPipeStation
                End If

                If steadyPress(iPipe)(iPipeStation) = 0 Then
                    pressRel = 0
                Else
                    pressRel = Math.Abs(pressAbs / steadyPress(iPipe)(iPipeStation))
                End If
                If pressRel > totalPressPctChg Then
                    totalPressPctChg = pressRel
                    chgPressRelPipe = iPipe + 1
                    chgPressRelPipeStation = iPipeStation
                End If

                tempAbs = Math.Abs(finalTemp(iPipe)(iPipeStation) - steadyTemp(iPipe)(iPipeStation))
                If tempAbs > totalTempChg Then
                    totalTempChg = tempAbs
                    chgTempAbsPipe = iPipe + 1
                    chgTempAbsPipeStation = iPipeStation
                End If

                If steadyTemp(iPipe)(iPipeStation) = 0 Then
                    tempRel = 0
                Else
                    tempRel = Math.Abs(tempAbs / steadyTemp(iPipe)(iPipeStation))
                End If
                If tempRel > totalTempPctChg Then
                    totalTempPctChg = tempRel
                    chgTempRelPipe = iPipe + 1
                    chgTempRelPipeStation = iPipeStation
                End If

            Next iPipeStation
        Next iPipe

        ' Acceptance here uses the allowed-mismatch settings, not the block tolerances, with the
        ' same unit handling and the same tolerance-type rules.
        velChangeAcceptable = totalVelChg < Units_Mod.Convert_to_FPS(ComponentData.GasTranSettings.AllowedMismatchVel_AbsoluteUnits) * ComponentData.GasTranSettings.SteadyToSettledWarnTolAbsolute
        velChangeMeasures = If(velChangeAcceptable, Met, NotMet)
        velPctChangeAcceptable = totalVelPctChg < ComponentData.GasTranSettings.SteadyToSettledWarnTolerance
        velPctChangeMeasures = If(velPctChangeAcceptable, Met, NotMet)
        Select Case ComponentData.GasTranSettings.AllowedMismatchVel_TolType
            Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                converged = velChangeAcceptable
            Case SolverGasTranSettings.ToleranceType.RelativeOnly
                converged = velPctChangeAcceptable
            Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                converged = velChangeAcceptable AndAlso velPctChangeAcceptable
            Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                converged = velChangeAcceptable OrElse velPctChangeAcceptable
        End Select

        pressChangeAcceptable = totalPressChg < Units_Mod.Convert_To_psid(ComponentData.GasTranSettings.AllowedMismatchPress_AbsoluteUnits) * ComponentData.GasTranSettings.AllowedMismatchPress_Absolute
        pressChangeMeasures = If(pressChangeAcceptable, Met, NotMet)
        pressPctChangeAcceptable = totalPressPctChg < ComponentData.GasTranSettings.AllowedMismatchPress_Relative
        pressPctChangeMeasures = If(pressPctChangeAcceptable, Met, NotMet)
        If ComponentData.GasTranSettings.AllowedMismatchPress_IsUsed Then
            Select Case ComponentData.GasTranSettings.AllowedMismatchPress_TolType
                Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                    pressToleranceMet = pressChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.RelativeOnly
                    pressToleranceMet = pressPctChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                    pressToleranceMet = pressChangeAcceptable AndAlso pressPctChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                    pressToleranceMet = pressChangeAcceptable OrElse pressPctChangeAcceptable
            End Select
        Else
            pressToleranceMet = True
            pressChangeMeasures = NotUsed
            pressPctChangeMeasures = NotUsed
        End If

        tempChangeAcceptable = totalTempChg < Units_Mod.Convert_To_DeltaRankine(ComponentData.GasTranSettings.AllowedMismatchTemp_AbsoluteUnits) * ComponentData.GasTranSettings.AllowedMismatchTemp_Absolute
        tempChangeMeasures = If(tempChangeAcceptable, Met, NotMet)
        tempPctChangeAcceptable = totalTempPctChg < ComponentData.GasTranSettings.AllowedMismatchTemp_Relative
        tempPctChangeMeasures = If(tempPctChangeAcceptable, Met, NotMet)
        If ComponentData.GasTranSettings.AllowedMismatchTemp_IsUsed Then
            Select Case ComponentData.GasTranSettings.AllowedMismatchTemp_TolType
                Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                    tempToleranceMet = tempChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.RelativeOnly
                    tempToleranceMet = tempPctChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                    tempToleranceMet = tempChangeAcceptable AndAlso tempPctChangeAcceptable
                Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                    tempToleranceMet = tempChangeAcceptable OrElse tempPctChangeAcceptable
            End Select
        Else
            tempToleranceMet = True
            tempChangeMeasures = NotUsed
            tempPctChangeMeasures = NotUsed
        End If

        stationChangesAcceptable = converged AndAlso
                        pressToleranceMet AndAlso
                        tempToleranceMet

        Solver3.AddMessageToIterateForm("")
        ComponentData.GasTranSettings.GasTranDebug_AddMessage("Checking Resolved Solution",,,, True)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "The accuracy of the MOC for gas flow is correlated to section count"),,,, True)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "Higher section counts will result in a more accurate solution"),,,, True)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "These basic checks are intended to approximate this inaccuracy. They do not catch all inaccuracies."),,,, True)
        Solver3.AddMessageToIterateForm("")
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "Comparing changes from AFT Arrow Steady to Resolved Solution"),,,, True)
        message = String.Format("Velocity Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                               totalVelChg * Units_Mod.Convert_From_FPS(ComponentData.GasTranSettings.SettleToleranceAbsoluteUnits),
                               ComponentData.GasTranSettings.SettleToleranceAbsoluteUnits, PipeObj(chgVelMaxPipe).Number, chgVelMaxSection, velChangeMeasures,
                               totalVelPctChg * 100, PipeObj(chgVelMaxPctPipe).Number, chgVelMaxPctSection, velPctChangeMeasures)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)
        message = String.Format("Pressure Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                               totalPressChg * Units_Mod.Convert_From_psid(ComponentData.GasTranSettings.BlockTolPress_AbsoluteUnits),
                               ComponentData.GasTranSettings.BlockTolPress_AbsoluteUnits, PipeObj(chgPressAbsPipe).Number, chgPressAbsPipeStation, pressChangeMeasures,
                               totalPressPctChg * 100, PipeObj(chgPressRelPipe).Number, chgPressRelPipeStation, pressPctChangeMeasures)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)
        message = String.Format("Temperature Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                               totalTempChg * Units_Mod.Convert_From_DeltaRankine(ComponentData.GasTranSettings.BlockTolTemp_AbsoluteUnits),
                               ComponentData.GasTranSettings.BlockTolTemp_AbsoluteUnits, PipeObj(chgTempAbsPipe).Number, chgTempAbsPipeStation, tempChangeMeasures,
                               totalTempPctChg * 100, PipeObj(chgTempRelPipe).Number, chgTempRelPipeStation, tempPctChangeMeasures)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, message),,,, True)

        ' Stored as Single, with absolute values in solver units and relative values as fractions.
        ComponentData.GasTranSettings.MismatchArrowToResolvedAbsVel = CSng(totalVelChg)
        ComponentData.GasTranSettings.ArrowToMOCSteadyMaxPercentVelChange = CSng(totalVelPctChg)
        ComponentData.GasTranSettings.MismatchArrowToResolvedAbsPress = CSng(totalPressChg)
        ComponentData.GasTranSettings.MismatchArrowToResolvedRelPress = CSng(totalPressPctChg)
        ComponentData.GasTranSettings.MismatchArrowToResolvedAbsTemp = CSng(totalTempChg)
        ComponentData.GasTranSettings.MismatchArrowToResolvedRelTemp = CSng(totalTempPctChg)

        ' A mismatch beyond the allowed values raises the velocity-difference warning flag
        ' whichever quantity failed. Only with HaltOnExcessiveSteadyToSettledChanges does it also
        ' set an error code and skip the conservation report. That code makes RunSolverTransient's
        ' later stages return and its Finally block report the halt.
        If Not stationChangesAcceptable Then
            message = "WARNING: One or more values exceed user specified allowable mismatch!"
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, MessageSpacer, message),,,, True)
            ComponentData.GasTranSettings.Warn_ArrowToMOCSteady_VelocityDiff = True
            If ComponentData.GasTranSettings.HaltOnExcessiveSteadyToSettledChanges Then
                TransientSolverError = SolverErrorEnum.GASTRAN_TRANSIENT_SETUP_EXCESSIVE_STEADYTOTRANS
                Exit Sub
            End If
        End If

        'Identify the pipes with the largest mass and energy flow imbalances
        pctDiffOfMassFlow = 0
        pctDiffOfEnergyFlow = 0
        absDiffOfMassFlow = 0
        absDiffOfEnergyFlow = 0
        ' For each pipe, imbalance is station 0 minus station NSections, for mass flow and for
        ' flow × stagnation enthalpy. Example: 10 lbm/s in and 9.9 out gives 0.1 absolute and 0.01
        ' relative, reported as 1%. Signed values are kept, but pipes are ranked by magnitude, and
        ' >= lets a later pipe win a tie.
        For iPipe As Integer = 1 To MaxPipeIndex
            With PipeObj(iPipe)
                thisPipeDiffOfMassFlow = .FlowUpSecNew(0) - .FlowUpSecNew(.NSections)
                thisPipeDiffOfEnergyFlow = .FlowUpSecNew(0) * .EnthalpyStagSecNew(0) -
                                           .FlowUpSecNew(.NSections) * .EnthalpyStagSecNew(.NSections)

                ' Ratios divide by the inlet flow, so they are computed only when both end flows
                ' are non-zero. Not binds more loosely than = in Visual Basic, so each test reads
                ' Not (x = 0).
                If Not .FlowUpSecNew(0) = 0 And Not .FlowUpSecNew(.NSections) = 0 Then
                    thisPipeRatioDiffOfMassFlow = (.FlowUpSecNew(0) - .FlowUpSecNew(.NSections)) / .FlowUpSecNew(0)
                    thisPipeRatioDiffOfEnergyFlow = (.FlowUpSecNew(0) * .EnthalpyStagSecNew(0) - .FlowUpSecNew(.NSections) * .EnthalpyStagSecNew(.NSections)) /
                                                    (.FlowUpSecNew(0) * .EnthalpyStagSecNew(0))
                End If
            End With

            If Math.Abs(thisPipeRatioDiffOfMassFlow) >= Math.Abs(pctDiffOfMassFlow) Then
                pctDiffOfMassFlow = thisPipeRatioDiffOfMassFlow
                pipeNumberWithLargestPctMassFlowImbalance = iPipe
            End If

            If Math.Abs(thisPipeRatioDiffOfEnergyFlow) >= Math.Abs(pctDiffOfEnergyFlow) Then
                pctDiffOfEnergyFlow = thisPipeRatioDiffOfEnergyFlow
                pipeNumberWithLargestPctEnergyFlowImbalance = iPipe
            End If

            If Math.Abs(thisPipeDiffOfMassFlow) >= Math.Abs(absDiffOfMassFlow) Then
                absDiffOfMassFlow = thisPipeDiffOfMassFlow
                pipeNumberWithLargestMassFlowImbalance = iPipe
            End If

            If Math.Abs(thisPipeDiffOfEnergyFlow) >= Math.Abs(absDiffOfEnergyFlow) Then
                absDiffOfEnergyFlow = thisPipeDiffOfEnergyFlow
                pipeNumberWithLargestEnergyFlowImbalance = iPipe
            End If
        Next iPipe

        ' Signed worst values, in solver units and as fractions.
        ComponentData.GasTranSettings.ConservationMassErrorMaxRelActual = pctDiffOfMassFlow
        ComponentData.GasTranSettings.ConservationMassErrorMaxAbsActual = absDiffOfMassFlow
        ComponentData.GasTranSettings.ConservationEnergyErrorMaxRelActual = pctDiffOfEnergyFlow
        ComponentData.GasTranSettings.ConservationEnergyErrorMaxAbsActual = absDiffOfEnergyFlow

        Solver3.AddMessageToIterateForm("")
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "Checking Mass Flow Conservation"),,,, True)
        ' Mass imbalance is converted from lbm/s, and energy imbalance from Btu/s, to the user's
        ' chosen units for display.
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, MessageSpacer, String.Format("Pipe {0} had a final absolute inlet to outlet difference in mass flow of {1:G4} {2}",
                                                      PipeObj(pipeNumberWithLargestMassFlowImbalance).Number, Units_Mod.Convert_from_lbm_s(ComponentData.GasTranSettings.AllowableAbsoluteConsMassErrorUnits) * absDiffOfMassFlow,
                                                      ComponentData.GasTranSettings.AllowableAbsoluteConsMassErrorUnits)),,,, True)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, MessageSpacer, String.Format("Pipe {0} had a final relative inlet to outlet difference in mass flow of {1:G4}%",
                                                      PipeObj(pipeNumberWithLargestPctMassFlowImbalance).Number, pctDiffOfMassFlow * 100)),,,, True)

        Solver3.AddMessageToIterateForm("")
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "Checking Energy Flow Conservation"),,,, True)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, MessageSpacer, String.Format("Pipe {0} had a final absolute inlet to outlet difference in energy flow of {1:G4} {2}",
                                                      PipeObj(pipeNumberWithLargestEnergyFlowImbalance).Number, Units_Mod.Convert_From_Btu_p_s(ComponentData.GasTranSettings.AllowableAbsoluteConsEnergyErrorUnits) * absDiffOfEnergyFlow,
                                                      ComponentData.GasTranSettings.AllowableAbsoluteConsEnergyErrorUnits)),,,, True)
        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, MessageSpacer, String.Format("Pipe {0} had a final relative inlet to outlet difference in energy flow of {1:G4}%",
                                                      PipeObj(pipeNumberWithLargestPctEnergyFlowImbalance).Number, pctDiffOfEnergyFlow * 100)),,,, True)
    End Sub

    ''' <summary>
    ''' Pulsation counterpart of block resolution. Each block runs a fixed number of steps, sums
    ''' every station's static pressure over the block, and divides by the step count to get a time
    ''' average. The first block only records these averages; each later block compares its averages
    ''' with the previous block's. SuccessiveSettlingBlocksRequired passing blocks in a row end the
    ''' search. Unlike the ordinary routine, it tests only averaged pressure and makes no comparison
    ''' with the steady state afterwards.
    ''' </summary>
    Private Sub RunSteadyStatePulsationResolution()

        ' Returns at once if setup already failed.
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        TimeInArtificalTransientResolution.Restart()

        Dim message As String
        Dim settlingStep As Integer
        Dim finalIteration As Boolean = False

        'Pressures of all pipe sections at the current time step
        Dim pressSect As List(Of List(Of Double))
        'Sum of the section pressures over the current block
        Dim AvgCurPipe As New List(Of List(Of Double))
        'Average section pressures of the previous block
        Dim OldAvgCurPipe As New List(Of List(Of Double))
        ' Holds one pipe's averages for the first block. A copy goes into NewAvgCurPipe, so the
        ' old and new lists never share storage.
        Dim curSectionTimeAvg As List(Of Double)
        'Average section pressures of the current block
        Dim NewAvgCurPipe As New List(Of List(Of Double))

        Dim successfulBlocksCount As Integer
        Dim pressAvgChange As Double
        Dim chgAvgPressMax As Double
        Dim chgAvgPressPipe As Integer = 1
        Dim chgAvgPressAxPt As Integer = 0
        Dim pressAvgChangePct As Double
        Dim chgAvgPressMaxPct As Double
        Dim chgAvgPressPipePct As Integer = 1
        Dim chgAvgPressAxPtPct As Integer = 0

        Dim Converged As Boolean
        Dim PfaGenericToleranceChgAcceptable As Boolean
        Dim PfaGenericTolerancePctChgAcceptable As Boolean

        Dim Met As String = "Met"
        Dim NotMet As String = "Not Met"

        Dim pPressChangeMeasures As String
        Dim PPctChangeMeasures As String

        'Calculate the arrow cycles per run based on the arrow pump speed, transient base time step and revs per run
        Dim arrowTimeSpacing As Single = ComponentData.TransientControl.TimeStep
        Dim arrowCurrentTime As Single = 0
        Dim arrowPumpSpeed As Single
        Dim arrowStepsPerRun As Integer
        Dim revTime As Double
        Dim revTimeInSteps As Integer
        Dim revCount As Integer

        ' For a reciprocating compressor analysis, the block is a whole number of revolutions: 60
        ' / speed seconds per revolution, rounded to whole steps, times the revolution count.
        ' Example: 600 rpm gives 0.1 s; with 0.001 s steps that is 100 steps, and 5 revolutions
        ' make a 500-step block. Otherwise the same setting is used directly as the step count.
        ' TimeStep was set to the base step during setup.
        If ComponentData.PFAParameters.IsReciprocatingCompressorAnalysis Then
            arrowPumpSpeed = ComponentData.PFAParameters.PFAPumpSpeed
            revCount = ComponentData.PFAParameters.RevolutionsOrStepsPerSettlingBlock
            revTime = 60 / arrowPumpSpeed
            revTimeInSteps = CInt(revTime / arrowTimeSpacing)
            arrowStepsPerRun = revTimeInSteps * revCount
        Else
            arrowStepsPerRun = ComponentData.PFAParameters.RevolutionsOrStepsPerSettlingBlock
        End If

        Dim timeElapsedString As String
        Dim someMessagesDeleted As Boolean

        Do
            settlingStep += 1
            Solver3.AddMessageToIterateForm("")
            message = String.Format("Artificial Transient Resolution Block Iteration {0} of {1}", settlingStep, ComponentData.PFAParameters.MaximumSettlingBlocks)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(message,,,, True)
            ForceInterfaceRefreshTimer.Start()
            someMessagesDeleted = False
            ' blockStep restarts at 0 in each block, and the time passed is start + step ×
            ' blockStep. Every block therefore replays the same time span from the start time.
            For blockStep As Integer = 0 To arrowStepsPerRun - 1
                If ForceInterfaceRefreshTimer.ElapsedMilliseconds > 500 Then
                    If someMessagesDeleted Then
                        FORMSolutionProgress.LST_Message.Items.RemoveAt(FORMSolutionProgress.LST_Message.Items.Count - 1)
                    End If
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "{0} of {1} steps done...", blockStep, arrowStepsPerRun),,,, True)
                    someMessagesDeleted = True
                    UpdateFormIterateTimeStep(CurrentStep)
                    ForceInterfaceRefreshTimer.Reset()
                    ForceInterfaceRefreshTimer.Start()
                End If

                arrowCurrentTime = ComponentData.TransientControl.StartTimeSeconds + arrowTimeSpacing * blockStep
                SolverTransient(arrowCurrentTime, blockStep)
                If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                UpdateAllPipes()

                If SolveMod.CancelSolver() <> 0 Then
                    ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then TransOutFile.CloseAndDeleteFile()
                    Err.Number = 0
                    Exit Sub
                End If
                If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                ' Each call returns new lists. The first step's lists can therefore serve as the
                ' running sums and be added to in place without touching pipe data.
                pressSect = CacheCurrentModelPressures()
                'record data for new block
                If blockStep = 0 Then
                    AvgCurPipe.Clear()
                    For i As Integer = 0 To pressSect.Count - 1
                        AvgCurPipe.Add(pressSect(i))
                    Next i
                Else
                    'add to average
                    For i As Integer = 0 To pressSect.Count - 1
                        For j As Integer = 0 To pressSect(i).Count - 1
                            AvgCurPipe(i)(j) += pressSect(i)(j)
                        Next j
                    Next i
                End If

            Next blockStep
            If someMessagesDeleted Then
                FORMSolutionProgress.LST_Message.Items.RemoveAt(FORMSolutionProgress.LST_Message.Items.Count - 1)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "{0} of {0} steps done...", arrowStepsPerRun, arrowStepsPerRun),,,, True)
            End If

            chgAvgPressMax = 0
            chgAvgPressMaxPct = 0
            Converged = False
            PfaGenericToleranceChgAcceptable = False
            PfaGenericTolerancePctChgAcceptable = False

            ' Block 1 cannot pass because it only fills the old and new averages. The earliest
            ' finish is block 1 + SuccessiveSettlingBlocksRequired; with 2 required, passing
            ' blocks 2 and 3 end the search after block 3.
            If settlingStep = 1 Then
                'First block only stores the averages for comparison
                For i As Integer = 0 To AvgCurPipe.Count - 1
                    curSectionTimeAvg = New List(Of Double)
                    For j As Integer = 0 To AvgCurPipe(i).Count - 1
                        ' Sum divided by step count gives the time average: a station summing
                        ' 50,000 over 500 steps averages 100.
                        curSectionTimeAvg.Add(AvgCurPipe(i)(j) / arrowStepsPerRun)
                    Next j
                    OldAvgCurPipe.Add(curSectionTimeAvg)
                    NewAvgCurPipe.Add(New List(Of Double)(curSectionTimeAvg))
                Next i
            Else
                'compare new with previous
                For i As Integer = 0 To AvgCurPipe.Count - 1
                    For j As Integer = 0 To AvgCurPipe(i).Count - 1
                        ' The previous average is overwritten only after this station's change has
                        ' been measured, so the next block compares against this one.
                        NewAvgCurPipe(i)(j) = AvgCurPipe(i)(j) / arrowStepsPerRun
                        pressAvgChange = Math.Abs(NewAvgCurPipe(i)(j) - OldAvgCurPipe(i)(j))
                        If pressAvgChange > chgAvgPressMax Then
                            chgAvgPressMax = pressAvgChange
                            chgAvgPressPipe = i + 1
                            chgAvgPressAxPt = j
                        End If
                        ' A change of 0 gives 0% without dividing.
                        If pressAvgChange = 0 Then
                            pressAvgChangePct = 0
                        Else
                            pressAvgChangePct = Math.Abs(pressAvgChange / OldAvgCurPipe(i)(j))
                        End If
                        If pressAvgChangePct > chgAvgPressMaxPct Then
                            chgAvgPressMaxPct = pressAvgChangePct
                            chgAvgPressPipePct = i + 1
                            chgAvgPressAxPtPct = j
                        End If
                        OldAvgCurPipe(i)(j) = NewAvgCurPipe(i)(j)
                    Next j
                Next i

                'Test for convergence.
                PfaGenericToleranceChgAcceptable = chgAvgPressMax <
                                 Units_Mod.Convert_To_psid(ComponentData.PFAParameters.AllowedMismatchAvgPressure_Absolute_Units) * ComponentData.PFAParameters.AllowedMismatchAvgPressure_Absolute
                pPressChangeMeasures = If(PfaGenericToleranceChgAcceptable, Met, NotMet)
                PfaGenericTolerancePctChgAcceptable = chgAvgPressMaxPct < ComponentData.PFAParameters.AllowedMismatchAvgPressure_Relative
                PPctChangeMeasures = If(PfaGenericTolerancePctChgAcceptable, Met, NotMet)

                ' Same combining rules as block resolution. A type outside the four leaves
                ' Converged False.
                Select Case ComponentData.PFAParameters.AllowedMismatchAvgPressure_ToleranceType
                    Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                        Converged = PfaGenericToleranceChgAcceptable
                    Case SolverGasTranSettings.ToleranceType.RelativeOnly
                        Converged = PfaGenericTolerancePctChgAcceptable
                    Case SolverGasTranSettings.ToleranceType.BothAbsoluteAndRelative
                        Converged = PfaGenericToleranceChgAcceptable AndAlso PfaGenericTolerancePctChgAcceptable
                    Case SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative
                        Converged = PfaGenericToleranceChgAcceptable OrElse PfaGenericTolerancePctChgAcceptable
                End Select

                message = String.Format("Maximum Changes in Pressure Averages:")
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & message,,,, True)
                message = String.Format("Pressure Absolute ({4}): {0:G4} {1} at P{2}-{3}       Relative ({8}): {5:G4}% at P{6}-{7}",
                                        chgAvgPressMax * Units_Mod.Convert_From_psid(ComponentData.PFAParameters.AllowedMismatchAvgPressure_Absolute_Units),
                                        ComponentData.PFAParameters.AllowedMismatchAvgPressure_Absolute_Units, PipeObj(chgAvgPressPipe).Number, chgAvgPressAxPt, pPressChangeMeasures,
                                        chgAvgPressMaxPct * 100,
                                        PipeObj(chgAvgPressPipePct).Number, chgAvgPressAxPtPct, PPctChangeMeasures)
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & message,,,, True)

                If Converged Then
                    successfulBlocksCount += 1
                Else
                    successfulBlocksCount = 0
                End If

                If Converged Then
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "Changes are acceptable for {0} of {1} required successive blocks", successfulBlocksCount, ComponentData.PFAParameters.SuccessiveSettlingBlocksRequired),,,, True)
                Else
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage(MessageSpacer & "Changes are greater than allowed, continue trying",,,, True)
                End If

                If successfulBlocksCount >= ComponentData.PFAParameters.SuccessiveSettlingBlocksRequired Then
                    finalIteration = True
                Else
                    finalIteration = False
                End If
                If finalIteration Then
                    ComponentData.GasTranSettings.MOCSteadyBlocksRequired = settlingStep
                End If
            End If
        Loop Until finalIteration Or settlingStep >= ComponentData.PFAParameters.MaximumSettlingBlocks
        TimeInArtificalTransientResolution.Stop()
        Solver3.AddMessageToIterateForm("")
        ' Reaching the limit flags Warn_MOCSteady_SteadyNotFound, and the run continues from the
        ' unresolved state.
        If settlingStep >= ComponentData.PFAParameters.MaximumSettlingBlocks Then
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("WARNING: Block iteration limit reached, continuing with potentially unsteady results",,,, True)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("It is recommended to stop the solution and diagnose with Artificial Transient Resolution disabled",,,, True)
            ComponentData.GasTranSettings.Warn_MOCSteady_SteadyNotFound = True
        Else
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Changes are acceptable for all required blocks - found an acceptable Resolved Solution",,,, True)
        End If

        If TimeInArtificalTransientResolution.ElapsedMilliseconds / 1000 > 60 Then
            timeElapsedString = String.Format("{0:F2}", TimeInArtificalTransientResolution.ElapsedMilliseconds / 1000)
        Else
            timeElapsedString = TimeElapsedDisplay(TimeInArtificalTransientResolution.ElapsedMilliseconds / 1000)
        End If

        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Artificial Transient Resolution took {0} seconds", timeElapsedString),,,, True)

    End Sub

    ''' <summary>
    ''' Bridges resolution and the main loop on a fresh run. It warns once if any station starts
    ''' below saturation temperature, handles a cancel made during resolution, and prints the run
    ''' size. It also applies the pulse for natural-frequency analysis, closes the setup timing,
    ''' resets pipe maxima and minima, and fires events due at the start time.
    ''' </summary>
    Private Sub InitializeMainTransientLoop()
        ' Same guard as MainTransientLoop and FinalizeTransientRun: return on any error code, on a
        ' pending cancel, or after a keep-output cancel.
        If Not (TransientSolverError = SolverErrorEnum.NO_ERRORS AndAlso SolveMod.CancelSolver() = 0) OrElse
           SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then Exit Sub
        Solver3.AddMessageToIterateForm(LineSeparator)

        'Add message if pipe conditions are too low
        Dim pipeTempLowMsgDisplayed As Boolean = False
        Dim totalSections As Integer
        Dim Message As String
        ' Scans stations 1..NSections of the old-value temperatures, reports the first station
        ' below saturation, and leaves both loops, so at most one warning is written.
        For J As Integer = 1 To MaxPipeIndex
            For K As Integer = 1 To PipeObj(J).NSections
                If PipeObj(J).TStaticSecOld(K) < PipeObj(J).TemperatureSaturationSecOld(K) Then
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("WARNING: Temperature below saturation was encountered at Pipe {0}, Section {1}, and possibly other stations.", PipeObj(J).Number, K),,,, True)
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "If this is unexpected, it is recommended to stop the solution and diagnose with AFT Arrow Steady mode"),,,, True)
                    Message = ""
                    Solver3.AddMessageToIterateForm(Message)
                    pipeTempLowMsgDisplayed = True
                    Exit For
                End If
            Next
            If pipeTempLowMsgDisplayed Then Exit For
        Next

        ' A cancel here restores autosave and deletes the OUT file for a plain cancel. The rest of
        ' the setup is skipped, and the main loop's guard then returns.
        If SolveMod.CancelSolver() <> 0 Then
            ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)
            If SolverError = SolverErrorEnum.CANCEL_SOLVER Then TransOutFile.CloseAndDeleteFile()
            Err.Number = 0
        Else

            If ComponentData.GasTranSettings.UseSettlingCriteria Then
                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Setting up Transient Simulation with Resolved Solution as the initial condition",,,, True)
            Else
                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Setting up Transient Simulation with AFT Arrow Steady results as the initial condition",,,, True)
            End If

            ' Sums NSections over the pipes. This is the figure printed as total stations and used
            ' for the computation total.
            For i As Integer = 1 To MaxPipeIndex
                totalSections += PipeObj(i).NSections
            Next
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "Time step is {0:0.000000e+00} seconds", ComponentData.GasTranSettings.GasTranBaseTimeStep),,,, True)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "There are {0:N0} total stations in the model", totalSections),,,, True)
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "The simulation will run for {0:F2} seconds and {1:N0} time steps", ComponentData.TransientControl.StopTimeSeconds - ComponentData.TransientControl.StartTimeSeconds, ComponentData.TransientControl.TotalTimeSteps),,,, True)
            ' The product is taken in Long because it can exceed the Integer range: 100,000 steps
            ' × 50,000 stations is 5,000,000,000.
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format(MessageSpacer & "{0:N0} total pipe computations will be required", CLng(ComponentData.TransientControl.TotalTimeSteps) * CLng(totalSections)),,,, True)

            'Pulse Stuff
            If FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse Then
                Select Case ComponentData.PFAParameters.PulsationFrequencyAnalysisMode
                    Case pulsationFreqAnalysisModeEnum.None
                    Case pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation
                        ' For natural-frequency evaluation, a short pulse is written into the
                        ' chosen junction's transient data here, after resolution, so the
                        ' resolution blocks ran without it. No step is passed, so the current base
                        ' step is kept.
                        ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "PFA is active - applying pulse to ", JctObj(JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag)).NumberAndName(True, 1, False)),,,, True)
                        ApplyPFAPulseForXstream()
                    Case pulsationFreqAnalysisModeEnum.SteadyStatePulsation
                        If ComponentData.PFAParameters.EvaluatingAPI618 Then ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Concat(MessageSpacer, "Evaluating against API 618"),,,, True)
                End Select

            End If

            If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInSettleSectionLoops.Stop()
            ' Setup time ends here and covers setup, sectioning and resolution.
            PreReqExecutionTimeSpan = Now - PreReqExecutionStartTime
            ComponentData.GasTranSettings.TransientPreReqExecTotalSeconds = Convert.ToSingle(PreReqExecutionTimeSpan.TotalSeconds)

            If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInMainLoop.Start()
            TransientExecutionStartTime = Now()

            ' Resets each pipe's transient maxima and minima so they reflect only the main loop.
            InitializeMaxMinValues_xStream()

            FORMSolutionProgress.FRM_Transient.Enabled = True
            Application.DoEvents()

            'We are now in the transient.
            Solver3.AddMessageToIterateForm(LineSeparator)
            Message = "Running Transient Simulation..."
            Solver3.AddMessageToIterateForm(Message)
            FORMSolutionProgress.Text = "Running Transient..."
            Application.DoEvents()

            WriteCount = 0

            ' Events are tested once at the start time, before the first step. An event that sets
            ' an error code stops the run here.
            If EventsExist Then
                UpdateEvents(ComponentData.TransientControl.StartTimeSeconds)
            End If
            If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

            ' Stops and zeroes the refresh timer and clears the tracked maximum Mach number and
            ' temperature, so the main loop starts tracking from zero.
            ForceInterfaceRefreshTimer.Reset()
            ComponentData.GasTranSettings.Warn_MaxMach_Actual = 0#
            ComponentData.GasTranSettings.Warn_MaxTransTemperature_Actual = 0#
        End If
    End Sub

    ''' <summary>
    ''' Runs the saved steps from startingTimeStep to endingTimeStep. Each step solves pipes and
    ''' junctions, computes force outputs, updates maxima, checks temperature limits, processes
    ''' events and writes output. It then checks design alerts, updates progress and the time
    ''' estimate, handles cancels, caches checkpoints, and finally advances the pipes. It returns
    ''' early on an error code, a cancel, a condensation halt, or the batch test checkpoint at the
    ''' halfway step.
    ''' </summary>
    Private Sub MainTransientLoop()
        ' GasTran does not support checkpointing for PFA Steady State Pulsation

        If GlobalDeclarations.FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse AndAlso ComponentData.PFAParameters.PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.SteadyStatePulsation Then
            GlobalDeclarations.CheckpointDisable = True
        Else
            GlobalDeclarations.CheckpointDisable = False
        End If

        If Not (TransientSolverError = SolverErrorEnum.NO_ERRORS AndAlso SolveMod.CancelSolver() = 0) OrElse
           SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then Exit Sub

        ComponentData.GasTranSettings.GasTranDebug_AddMessage("===== Main Simulation Loop Started =====")

        ' Counters for the refresh and cancel-check intervals; each is reset when its interval
        ' fires.
        Dim cycleCount As Integer = 0
        Dim writeTimerCount As Integer = 0
        Dim cancelCheckFrequency As Integer
        Dim refreshFrequency As Integer

        Dim isFinalStep As Boolean = False

        Dim startingTimeStep As Integer
        Dim endingTimeStep As Integer

        Dim longRuntimeMinSecondsForWarning As Double
        Dim longRuntimeMinSecondsForFlyout As Double
        Dim remainingEstimator As TimeRemainingEstimator

        Dim DebugComparePriorToAfterCheckpoint As Boolean
        Dim DbgPriorToCheckpoint As Dictionary(Of String, List(Of Tuple(Of String, Object)))
        Dim cp As Checkpoint
        Dim checkpointStepToCreateAt As Integer
        Dim checkpointWallClockTimeToCreateAt As Single

        ' Both intervals come from TotalTimeSteps through the tiers in SetupOutputFrequencies.
        SetupOutputFrequencies(cancelCheckFrequency, refreshFrequency)

        ' Setup information for the main transient loop
        SolutionStage = SolutionStageEnum.TransientRunning
        ' Cleared so a halt code from an earlier run is not reported for this one.
        ' RunSolverTransient's Catch records halts only once the stage is TransientRunning.
        HaltingTransientError = SolverErrorEnum.NO_ERRORS

        If CheckpointIsActive Then
            ' A resumed run starts one step after the saved step.
            startingTimeStep = GlobalDeclarations.Checkpoint.AnalysisData.CurrentStep + 1
            ' If the checkpoint file is to be appended to the OUT file of a previous run
            If GlobalDeclarations.CheckpointAppendMode Then
                ' In append mode the last step counts from StartTimeSeconds, rounded to the
                ' nearest whole step as TotalTimeSteps is, so the run ends where the run done in
                ' one go ends. With start 0, a 0.5 s step and a 10 s stop, the last step is 20.
                endingTimeStep = CInt(CommonNumbers.NearLong((CheckpointStopTimeSeconds - ComponentData.TransientControl.StartTimeSeconds) / ComponentData.TransientControl.TimeStepSeconds))
                GlobalDeclarations.TransOutFile.SetupForCheckpointContinuation()
            Else ' checkpoint file standalone
                ' Standalone checkpoint runs count the whole steps left after the saved time.
                ' Example: saved at step 8 and 4.0 s, with 0.5 s steps and a 10 s stop, gives
                ' steps 9 through 9 + 12 = 21.
                endingTimeStep = CInt(startingTimeStep + Math.Floor((CheckpointStopTimeSeconds - GlobalDeclarations.Checkpoint.AnalysisData.CurrentTime) / ComponentData.TransientControl.TimeStepSeconds))
                ' Output must be made at initial time
                GlobalDeclarations.TransOutFile.WriteXStreamOutput()
            End If
        Else
            ' A fresh run starts at step 1; step 0 is the initial state written before the loop.
            startingTimeStep = 1
            endingTimeStep = ComponentData.TransientControl.TotalTimeSteps
        End If

        CurrentStep = startingTimeStep
        ' Time of the first step to solve. It is set here because the checkpoint-time conversion
        ' below uses it.
        CurrentTime = CSng(ComponentData.TransientControl.StartTimeSeconds + CurrentStep * ComponentData.GasTranSettings.GasTranBaseTimeStep)

        ' Thresholds in seconds of estimated total run time: above 900 the slow-run icon appears,
        ' and above 7200 the long-runtime flyout also appears.
        longRuntimeMinSecondsForWarning = 900
        longRuntimeMinSecondsForFlyout = 7200
        ' Estimates the loop execution rate and how long the run will take
        remainingEstimator = New TimeRemainingEstimator(endingTimeStep, 1, 60, 5)
        remainingEstimator.RestartTimers()

        LongRuntimeChecks = SolverTransientCommon.CheckModelForCommonSourcesOfLongRuntime()

        If ComponentData.GasTranSettings.DisableTransientJunctionBehavior Then
            For jct As Integer = 1 To MaxJctIndex
                JctObj(jct).TransientExists = False
            Next
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("CAUTION: All transient junction behavior has been disabled.",,,, True)
        End If

        If Not CheckpointIsActive Then
            ' Calculate and write the initial condition
            CalcForceOutputValuesForCurrentTimeStep(0, ComponentData.TransientControl.StartTimeSeconds)
            GlobalDeclarations.TransOutFile.WriteXStreamOutput()
        End If

        ' Starts a new pressure history with the initial state when pulsation evaluation is on.
        If ComponentData.PFAParameters.PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.SteadyStatePulsation AndAlso ComponentData.PFAParameters.EvaluatingAPI618 Then RecordAllStaticPressuresAtTimeStep_ForPFA(True)

        ' Capture the settings for a comparison before and after a checkpoint
        DebugComparePriorToAfterCheckpoint = False
        DbgPriorToCheckpoint = New Dictionary(Of String, List(Of Tuple(Of String, Object)))
        ' The comparison is off as written. When turned on, the settings object's fields are
        ' captured here and again after the loop, and any values that differ are printed.
        If DebugComparePriorToAfterCheckpoint Then
            Dim alreadyReported As New HashSet(Of Object)
            DbgPriorToCheckpoint.Add("gassettings", SolverTransientCommon.DbgGetFieldDictionary(ComponentData.GasTranSettings, alreadyReported, 0))
            If CheckpointIsActive Then
                SolverTransientCommon.DbgAfterCheckpoint = DbgPriorToCheckpoint
            End If
        End If

        ' Initialize checkpoint settings
        If ComponentData.TransientControl.CheckpointCreateAtTimeOpt = ComponentData.CheckpointDiagFreq.Always OrElse ComponentData.TransientControl.CheckpointCreateAtTimeOpt = ComponentData.CheckpointDiagFreq.OnError Then
            checkpointWallClockTimeToCreateAt = CSng(Units_Mod.Convert_To_seconds(ComponentData.TransientControl.CheckpointSpecifiedTimeUnits) * ComponentData.TransientControl.CheckpointSpecifiedTime)
            checkpointStepToCreateAt = CInt(startingTimeStep + Math.Floor((checkpointWallClockTimeToCreateAt - CurrentTime) / ComponentData.GasTranSettings.GasTranBaseTimeStep) - 1)
        End If

        ' The caches are cleared so checkpoints from an earlier run are not written at the end of
        ' this one. The last-written markers start at the first step.
        SolverTransientCommon.CheckpointCache.Clear()
        SolverTransientCommon.CheckpointFinalStepsCache.Clear()
        SolverTransientCommon.CheckpointStepsCached.Clear()
        SolverTransientCommon.LastTimeWritten = CurrentTime
        SolverTransientCommon.LastStepWritten = CurrentStep

        Do
            ' Update the Progress Form time once every 3 seconds
            If ForceInterfaceRefreshTimer.ElapsedMilliseconds > 3000 Then
                UpdateFormIterateTimeStep(CurrentStep)
                ForceInterfaceRefreshTimer.Reset()
                ForceInterfaceRefreshTimer.Start()
            End If

            CurrentTime = CSng(ComponentData.TransientControl.StartTimeSeconds + CurrentStep * ComponentData.GasTranSettings.GasTranBaseTimeStep)
            ' These two debug variables are used by the input status form and any MOCTracePipe objects
            ComponentData.GasTranSettings.GasTranDebug_CurrentStep = CurrentStep
            ComponentData.GasTranSettings.GasTranDebug_CurrentTime = CurrentTime


            WriteCount = WriteCount + 1
            cycleCount = cycleCount + 1
            writeTimerCount = writeTimerCount + 1

            ' The module fields are passed by reference. SolverTransient's parameters share their
            ' names, so inside it those names mean these arguments.
            SolverTransient(CurrentTime, CurrentStep)
            If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

            ' Force outputs are computed right after the step and before the write below, so each
            ' record includes them.
            CalcForceOutputValuesForCurrentTimeStep(CurrentStep, CurrentTime)

            UpdateMaxMin(CurrentTime)

            ' Need to identify warning information for each time step
            For iPipe As Integer = 1 To MaxPipeIndex
                For iSec As Integer = 0 To PipeObj(iPipe).NSections
                    ' Save the maximum temperature
                    If PipeObj(iPipe).TStaticSecNew(iSec) > ComponentData.GasTranSettings.Warn_MaxTransTemperature_Actual Then
                        ComponentData.GasTranSettings.Warn_MaxTransTemperature_Actual = PipeObj(iPipe).TStaticSecNew(iSec)
                    End If
                    ' Check for condensation limit
                    If PipeObj(iPipe).TStaticSecNew(iSec) <= PipeObj(iPipe).TemperatureSaturationSecNew(iSec) + ComponentData.GasTranSettings.Warn_Condensation_Margin_Amount Then
                        ' Report only the first time a margin to condensation is detected
                        If Not ComponentData.GasTranSettings.Warn_Condensation_Margin Then
                            ComponentData.GasTranSettings.Warn_Condensation_Margin = True
                            ComponentData.GasTranSettings.Warn_Condensation_Margin_Time = CurrentTime
                        End If
                        If PipeObj(iPipe).TStaticSecNew(iSec) <= PipeObj(iPipe).TemperatureSaturationSecNew(iSec) + ComponentData.GasTranSettings.SaturationTempOffsetForProps Then
                            If Not ComponentData.GasTranSettings.Warn_Condensation_Violation Then
                                ComponentData.GasTranSettings.Warn_Condensation_Violation = True
                                ComponentData.GasTranSettings.Warn_Condensation_Violation_Time = CurrentTime
                                If ComponentData.GasTranSettings.HaltSolverWhenCondensationEncountered Then
                                    TransientSolverError = SolverErrorEnum.GASTRAN_SECTION_CONDENSATION_VIOLATION
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' Check for an acceptable margin to the maximum fluid compatible temperature
                    If PipeObj(iPipe).TStaticSecNew(iSec) >= (ComponentData.GasTranSettings.MaximumAFTFluidTemp - ComponentData.GasTranSettings.Warn_Condensation_Margin_Amount) Then
                        If Not ComponentData.GasTranSettings.Warn_MaxFluidTemp_Margin Then
                            ComponentData.GasTranSettings.Warn_MaxFluidTemp_Margin = True
                            ComponentData.GasTranSettings.Warn_MaxFluidTemp_Margin_Time = CurrentTime
                        End If
                        If PipeObj(iPipe).TStaticSecNew(iSec) >= ComponentData.GasTranSettings.MaximumAFTFluidTemp Then
                            If Not ComponentData.GasTranSettings.Warn_MaxFluidTemp_Violation Then
                                ComponentData.GasTranSettings.Warn_MaxFluidTemp_Violation = True
                                ComponentData.GasTranSettings.Warn_MaxFluidTemp_Violation_Time = CurrentTime
                            End If
                        End If
                    End If
                    ' Check for an acceptable margin to the minimum fluid compatible temperature
                    If PipeObj(iPipe).TStaticSecNew(iSec) <= (ComponentData.GasTranSettings.MinimumAFTFluidTemp + ComponentData.GasTranSettings.Warn_Condensation_Margin_Amount) Then
                        If Not ComponentData.GasTranSettings.Warn_MinFluidTemp_Margin Then
                            ComponentData.GasTranSettings.Warn_MinFluidTemp_Margin = True
                            ComponentData.GasTranSettings.Warn_MinFluidTemp_Margin_Time = CurrentTime
                        End If
                        If PipeObj(iPipe).TStaticSecNew(iSec) <= ComponentData.GasTranSettings.MinimumAFTFluidTemp Then
                            If Not ComponentData.GasTranSettings.Warn_MinFluidTemp_Violation Then
                                ComponentData.GasTranSettings.Warn_MinFluidTemp_Violation = True
                                ComponentData.GasTranSettings.Warn_MinFluidTemp_Violation_Time = CurrentTime
                            End If
                        End If
                    End If
                Next
            Next

            If EventsExist Then
                UpdateEvents(CurrentTime)
            End If

            ' With Frequency forced to 1 at setup, this writes every step. The last-written
            ' markers feed the completion record in FinalizeTransientRun.
            If WriteCount >= ComponentData.TransientControl.Frequency Then

                If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeWritingOutput.Start()
                GlobalDeclarations.TransOutFile.WriteXStreamOutput()
                SolverTransientCommon.LastTimeWritten = CurrentTime
                SolverTransientCommon.LastStepWritten = CurrentStep
                If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeWritingOutput.Stop()

                WriteCount = 0

                ' Pressure history entries line up one-to-one with written records.
                If ComponentData.PFAParameters.PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.SteadyStatePulsation AndAlso ComponentData.PFAParameters.EvaluatingAPI618 Then
                    RecordAllStaticPressuresAtTimeStep_ForPFA(False)
                End If
            End If

            ' Design alerts are checked on every step.
            ComponentData.DesignAlertMgr.CheckDAHitStatus(CurrentStep)

            ' Update the progress once every N time steps
            If (cycleCount >= refreshFrequency) Or (CurrentStep = endingTimeStep) Then
                ' The last step always updates it.
                UpdateFormIterateTimeStep(CurrentStep)
                cycleCount = 0
            End If

            ' PeriodicUpdate returns True on its own schedule. The estimate display, slow-run
            ' warnings, screen events and the first cancel check happen only then.
            If remainingEstimator.PeriodicUpdate(CurrentStep) Then
                ' indicates whether we have enough samples to provide a good estimate
                If remainingEstimator.EstimateIsReady Then
                    FORMSolutionProgress.TXT_EstimatedTimeToDone.Text = remainingEstimator.EstimatedTimeRemainingFormatted
                    If remainingEstimator.EstimatedTotalSeconds > longRuntimeMinSecondsForWarning Then
                        FORMSolutionProgress.IMG_SlowRunWarning.Visible = True
                        If remainingEstimator.EstimatedTotalSeconds > longRuntimeMinSecondsForFlyout Then
                            FORMSolutionProgress.ShowLongRuntimeFlyout()
                        End If
                    End If

                    'Long Runtime Options
                    If remainingEstimator.CurrentOverInitialRate < 0.5 Then
                        ' A rate below half the initial rate flags slower calculations on
                        ' LongRuntimeChecks and shows the slow-run icon, even when the estimate is
                        ' short.
                        FORMSolutionProgress.IMG_SlowRunWarning.Visible = True
                        LongRuntimeChecks.MoreTimeConsumingCalculations = True
                    End If
                End If

                ' Need to process screen changes and messages periodically
                Application.DoEvents()

                ' A keep-output cancel can cache a final checkpoint and cuts the OUT file back to
                ' this step. Both cancel kinds restore autosave, and a plain cancel also deletes
                ' the OUT file. FinalizeTransientRun's guard then skips the summary when
                ' SolverError is the keep-output code or a cancel is still pending.
                If SolveMod.CancelSolver() <> 0 Then
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
                        ' The user has requested that the OUT file be saved up to the current time step
                        If ComponentData.TransientControl.CheckpointWriteAtEndOfRun Then
                            SolverTransientCommon.AddCheckpointToCache(ComponentData.CheckpointDiagFreq.Always)
                        End If
                        FileIO_Mod.TruncateOUTFileToCurrentTimeStep()
                    End If

                    ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then TransOutFile.CloseAndDeleteFile()
                    Err.Number = 0
                    Exit Sub
                End If
            End If

            ' A second cancel check on a fixed step interval. The estimator timers are paused
            ' while it runs and resumed afterwards, and the cancel handling is the same as above.
            If writeTimerCount >= cancelCheckFrequency Then

                remainingEstimator.PauseTimers()

                If SolveMod.CancelSolver() <> 0 Then
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
                        ' The user has requested that the OUT file be saved up to the current time step
                        If ComponentData.TransientControl.CheckpointWriteAtEndOfRun Then
                            SolverTransientCommon.AddCheckpointToCache(ComponentData.CheckpointDiagFreq.Always)
                        End If
                        FileIO_Mod.TruncateOUTFileToCurrentTimeStep()
                    End If

                    ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then TransOutFile.CloseAndDeleteFile()
                    Err.Number = 0
                    Exit Sub
                End If

                writeTimerCount = 0

                ' Resume the estimate timers
                remainingEstimator.ResumeTimers()

            End If

            ' Batch test hook: at step floor(endingTimeStep / 2), for example step 50 of 101, it
            ' writes a checkpoint, truncates the OUT file and sets the keep-output cancel code, so
            ' FinalizeTransientRun skips the summary.
            If BatchMode AndAlso SolveMod.BatchFlagDebugCreateCheckpointFiles AndAlso CurrentStep = Math.Floor(endingTimeStep / 2) Then
                cp = New Checkpoint
                cp.Generate()
                Checkpoint.WriteCheckpointFile(cp)
                FileIO_Mod.TruncateOUTFileToCurrentTimeStep()
                SolveMod.SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT
                ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)
                Exit Sub
            End If

            If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

            ' Every step is offered to the final-steps cache when that option is Always or
            ' OnError.
            If ComponentData.TransientControl.CheckpointCreateForFinalStepsOpt = ComponentData.CheckpointDiagFreq.Always OrElse ComponentData.TransientControl.CheckpointCreateForFinalStepsOpt = ComponentData.CheckpointDiagFreq.OnError Then
                SolverTransientCommon.AddCheckpointToFinalStepsCache(ComponentData.TransientControl.CheckpointCreateForFinalStepsOpt)
            End If

            ' Creates checkpoint at the user specified step interval
            If (ComponentData.TransientControl.CheckpointCreateAtPeriodicStepOpt = ComponentData.CheckpointDiagFreq.Always OrElse ComponentData.TransientControl.CheckpointCreateAtPeriodicStepOpt = ComponentData.CheckpointDiagFreq.OnError) AndAlso
                CurrentStep >= 0 AndAlso (CurrentStep - startingTimeStep + 1) Mod ComponentData.TransientControl.CheckpointSpecifiedStepInterval = 0 Then
                ' Steps are counted within this run: a checkpoint is cached when (step − start +
                ' 1) divides by the interval. A fresh run with interval 100 caches at 100, 200, …;
                ' a run resumed at step 401 caches at 500, 600, …. The interval must be non-zero
                ' while this option is on, because Mod by 0 throws.
                SolverTransientCommon.AddCheckpointToCache(ComponentData.TransientControl.CheckpointCreateAtPeriodicStepOpt)
            End If

            ' Create a checkpoint cache entry at the user specified step
            If (ComponentData.TransientControl.CheckpointCreateAtStepOpt = ComponentData.CheckpointDiagFreq.Always OrElse ComponentData.TransientControl.CheckpointCreateAtStepOpt = ComponentData.CheckpointDiagFreq.OnError) AndAlso CurrentStep = ComponentData.TransientControl.CheckpointSpecifiedStep Then
                SolverTransientCommon.AddCheckpointToCache(ComponentData.TransientControl.CheckpointCreateAtStepOpt)
            End If

            ' Create a checkpoint cache entry at the user specified time
            If (ComponentData.TransientControl.CheckpointCreateAtTimeOpt = ComponentData.CheckpointDiagFreq.Always OrElse ComponentData.TransientControl.CheckpointCreateAtTimeOpt = ComponentData.CheckpointDiagFreq.OnError) AndAlso CurrentStep = checkpointStepToCreateAt Then
                SolverTransientCommon.AddCheckpointToCache(ComponentData.TransientControl.CheckpointCreateAtTimeOpt)
            End If

            ' Adds a checkpoint for the final step of the solution
            If ComponentData.TransientControl.CheckpointWriteAtEndOfRun AndAlso CurrentStep = endingTimeStep Then
                SolverTransientCommon.AddCheckpointToCache(ComponentData.CheckpointDiagFreq.Always)
            End If

            ' Pipes are advanced only after every check and checkpoint has seen this step's
            ' values.
            UpdateAllPipes()

            CurrentStep += 1

            ' The loop ends after endingTimeStep has been solved, leaving CurrentStep one past it.
            If CurrentStep > endingTimeStep Then
                isFinalStep = True
            End If
        Loop Until isFinalStep

        If DebugComparePriorToAfterCheckpoint Then
            SolverTransientCommon.DbgIsSimpleTypeCache.Clear()
            Dim DbgAfterCheckpoint As New Dictionary(Of String, List(Of Tuple(Of String, Object)))
            Dim alreadyReported As New HashSet(Of Object)
            DbgAfterCheckpoint.Add("gassettings", SolverTransientCommon.DbgGetFieldDictionary(ComponentData.GasTranSettings, alreadyReported, 0))
            If Not CheckpointIsActive Then
                SolverTransientCommon.DbgPriorToCheckpoint = DbgAfterCheckpoint
            End If
            ' Entries are matched by position in each list. A pair is printed only when both
            ' values are present and differ.
            For Each kvp As KeyValuePair(Of String, List(Of Tuple(Of String, Object))) In SolverTransientCommon.DbgAfterCheckpoint
                For i As Integer = 0 To kvp.Value.Count - 1
                    Dim value1 As Object = SolverTransientCommon.DbgPriorToCheckpoint(kvp.Key)(i).Item2
                    Dim value2 As Object = kvp.Value(i).Item2
                    If value1 IsNot Nothing AndAlso value2 IsNot Nothing AndAlso value1 <> value2 Then
                        Debug.Print(kvp.Key & " " & kvp.Value(i).Item1 & " had differences, Initial Value: [" & value1.ToString() & "] Final Value: [" & value2.ToString() & "]")
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the closing sections of a completed run. It finishes the force calculations and
    ''' writes the summary, design-alert status, force-set data, and a completion record with
    ''' TotalTimeSteps and the last time written. It also stores the run time, restores autosave,
    ''' closes the OUT file and sets warning flags. After an error code, a pending cancel or a
    ''' keep-output cancel it does none of this.
    ''' </summary>
    Private Sub FinalizeTransientRun()
        If Not (TransientSolverError = SolverErrorEnum.NO_ERRORS AndAlso SolveMod.CancelSolver() = 0) OrElse
           SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then Exit Sub
        FORMSolutionProgress.TXT_EstimatedTimeToDone.Text = "0.0"
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInMainLoop.Stop()

        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeWritingOutput.Start()
        FinalizeAllForceCalcs()

        GlobalDeclarations.TransOutFile.WriteXStreamSummaryOutput()
        GlobalDeclarations.TransOutFile.WriteWHDesignAlertStatus()
        GlobalDeclarations.TransOutFile.WriteForceSetInfo()
        GlobalDeclarations.TransOutFile.WriteRunCompleteStatus(0, ComponentData.TransientControl.TotalTimeSteps, SolverTransientCommon.LastTimeWritten)

        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeWritingOutput.Stop()

        TransientExecutionTimeSpan = Now - TransientExecutionStartTime
        ComponentData.GasTranSettings.TransientExecutionTotalSeconds = Convert.ToSingle(TransientExecutionTimeSpan.TotalSeconds)
        ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)

        GlobalDeclarations.TransOutFile.CloseFile(False)

        'Set flags for GasTran warnings
        SolverGasTransCalc.Set_GasTran_Warning_Flags()

        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("===== Transient Simulation Completed =====")
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time in setup: {0} ms", TimeInSetup.ElapsedMilliseconds))
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time in settle/section: {0} ms", TimeInSettleSectionLoops.ElapsedMilliseconds))
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time in main loop: {0} ms", TimeInMainLoop.ElapsedMilliseconds))
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time in pipe update: {0} ms", TimeinPipeUpdate.ElapsedMilliseconds))
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time in pipe interior: {0} ms", TimeInPipeInteriorCalcs.ElapsedMilliseconds))
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time in junction: {0} ms", TimeInJunctionCalcs.ElapsedMilliseconds))
            ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Time writing output: {0} ms", TimeWritingOutput.ElapsedMilliseconds))
        End If

        ' TransientComplete is set last, so an exception thrown later still counts as a halt in
        ' RunSolverTransient's Catch.
        GlobalDeclarations.SolutionStage = SolutionStageEnum.TransientComplete
    End Sub


    ''' <summary>
    ''' Turns the warning flags gathered during resolution and the main loop into messages. Most
    ''' messages are global (-1), while junction messages carry the junction number. For the
    ''' temperature limits and condensation, the margin message appears only when the violation flag
    ''' is not set, so only the more serious message is shown. Temperatures are converted from
    ''' Rankine to the units of the maximum-temperature estimate.
    ''' </summary>
    Friend Sub Display_GasTran_Warnings()

        Dim Message As List(Of String)
        Dim MessageType As MessageMgr.messageTypeEnum

        Message = New List(Of String)

        If ComponentData.GasTranSettings.Warn_ArrowToMOCSteady_VelocityDiff Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MOCSteadyVelocityDiff
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_MOCSteady_SteadyNotFound Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MOCSteadyNotSettled
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        ' Each flow-known junction that choked during the transient gets its own message with its
        ' number and name.
        For jct As Integer = 1 To MaxJctIndex
            If JctObj(jct).JctType = JunctionTypes.jnctypFLOWKNOWNSTATIC AndAlso
               JctObj(jct).JFlowKnown.TransientFlowChoked Then
                Message = New List(Of String)
                MessageType = MessageMgr.messageTypeEnum.AssignedFlowTransChoking
                Message.Add(JctObj(jct).NumberAndName(True, 1, False))
                MessageManager.addMessage(MessageType, Message, JctObj(jct).Number, False)
            End If
        Next

        For jct As Integer = 1 To MaxJctIndex
            If JctObj(jct).JctType = JunctionTypes.jnctypPUMP AndAlso
               JctObj(jct).JPump.TransWarnFlag_StandPumpCurveReverseFlow Then
                Message = New List(Of String)
                MessageType = MessageMgr.messageTypeEnum.CompressorReverseFlow
                Message.Add(JctObj(jct).NumberAndName(True, 1, False))
                MessageManager.addMessage(MessageType, Message, JctObj(jct).Number, False)
            End If
        Next

        If ComponentData.GasTranSettings.Warn_MaxTemperatureHigherThanEstimate Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MaxTempAboveEst
            Message.Add(String.Format("{0:F} {1}", Units_Mod.ConvertTemperature(CSng(ComponentData.GasTranSettings.Warn_MaxTransTemperature_Actual), "deg. R",
                ComponentData.SectioningData.MaxtempEst_Units), ComponentData.SectioningData.MaxtempEst_Units))
            Message.Add(String.Format("{0:F} {1}", Units_Mod.ConvertTemperature(CSng(ComponentData.GasTranSettings.EstimatedMaxTempRankine), "deg. R",
                ComponentData.SectioningData.MaxtempEst_Units), ComponentData.SectioningData.MaxtempEst_Units))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_MaxTemperatureLowerThanEstimate Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MaxTempBelowEst
            Message.Add(String.Format("{0:F} {1}", Units_Mod.ConvertTemperature(CSng(ComponentData.GasTranSettings.Warn_MaxTransTemperature_Actual), "deg. R",
                ComponentData.SectioningData.MaxtempEst_Units), ComponentData.SectioningData.MaxtempEst_Units))
            Message.Add(String.Format("{0:F} {1}", Units_Mod.ConvertTemperature(CSng(ComponentData.GasTranSettings.EstimatedMaxTempRankine), "deg. R",
                ComponentData.SectioningData.MaxtempEst_Units), ComponentData.SectioningData.MaxtempEst_Units))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_MaxMachHigherThanEstimate Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MaxMachAboveEst
            Message.Add(String.Format("{0:G2}", ComponentData.GasTranSettings.Warn_MaxMach_Actual))
            Message.Add(String.Format("{0:G2}", ComponentData.GasTranSettings.EstimatedMaxMachNumber))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        ' The third value is the actual maximum plus 0.1, so an actual maximum of 0.42 appears as
        ' 0.52.
        If ComponentData.GasTranSettings.Warn_MaxMachLowerThanEstimate Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MaxMachBelowEst
            Message.Add(String.Format("{0:G2}", ComponentData.GasTranSettings.Warn_MaxMach_Actual))
            Message.Add(String.Format("{0:G2}", ComponentData.GasTranSettings.EstimatedMaxMachNumber))
            Message.Add(String.Format("{0:G2}", ComponentData.GasTranSettings.Warn_MaxMach_Actual + 0.1))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_AutoSectioning_ConsErrorFailed Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.AutoSecNotDesiredError
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_Substantial_MachIncrease Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MaxMachAboveSteadyMach
            Message.Add(String.Format("{0:G2}", ComponentData.GasTranSettings.Warn_Substantial_MachIncrease_Amount))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_MaxFluidTemp_Violation Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransTempAboveFluidMaxTemp
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_MaxFluidTemp_Violation_Time))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If
        If ComponentData.GasTranSettings.Warn_MaxFluidTemp_Margin AndAlso Not ComponentData.GasTranSettings.Warn_MaxFluidTemp_Violation Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransTempNearFluidMaxTemp
            ' The margin amount is stored in delta Rankine and converted to preferred-units entry
            ' 26, whose name is shown next to it.
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_Condensation_Margin_Amount * Units_Mod.Convert_From_DeltaRankine(ComponentData.ParameterData.PreferredUnits(26))))
            Message.Add(String.Format("{0}", ComponentData.ParameterData.PreferredUnits(26)))
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_MaxFluidTemp_Margin_Time))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If
        If ComponentData.GasTranSettings.Warn_MinFluidTemp_Violation Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransTempBelowFluidMinTemp
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_MinFluidTemp_Violation_Time))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If
        If ComponentData.GasTranSettings.Warn_MinFluidTemp_Margin AndAlso Not ComponentData.GasTranSettings.Warn_MinFluidTemp_Violation Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransTempNearFluidMinTemp
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_Condensation_Margin_Amount * Units_Mod.Convert_From_DeltaRankine(ComponentData.ParameterData.PreferredUnits(26))))
            Message.Add(String.Format("{0}", ComponentData.ParameterData.PreferredUnits(26)))
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_MinFluidTemp_Margin_Time))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If
        If ComponentData.GasTranSettings.Warn_Condensation_Violation Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransTempBelowSatTemp
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_Condensation_Violation_Time))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If
        If ComponentData.GasTranSettings.Warn_Condensation_Margin AndAlso Not ComponentData.GasTranSettings.Warn_Condensation_Violation Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransTempNearSatTemp
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_Condensation_Margin_Amount * Units_Mod.Convert_From_DeltaRankine(ComponentData.ParameterData.PreferredUnits(26))))
            Message.Add(String.Format("{0}", ComponentData.ParameterData.PreferredUnits(26)))
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_Condensation_Margin_Time))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_InterpolationDistanceWasAboveOne Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.MOCInterpolationAbove1
            Message.Add(String.Format("{0:F}", ComponentData.GasTranSettings.Warn_InterpolationDistanceWasAboveOneTime))
            Message.Add(String.Format("{0}", ComponentData.GasTranSettings.Warn_InterpolationDistanceWasAboveOnePipe))
            Message.Add(String.Format("{0}", ComponentData.GasTranSettings.Warn_InterpolationDistanceWasAboveOneSection))
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.Warn_ExcessivePipeMach Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.PipeMachAbove1
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.DisableTransientJunctionBehavior Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.TransientJunctionBehaviorDisabled
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If Not ComponentData.GasTranSettings.UseSettlingCriteria Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.ArtificialTransientResolutionDisabled
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        If ComponentData.GasTranSettings.ByPassAFTArrowSteady Then
            Message = New List(Of String)
            MessageType = MessageMgr.messageTypeEnum.AFTArrowSteadyBypassed
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

        ' Takes the largest thermal stability number and the largest temperature violation over
        ' all pipes, separately. A message appears only when the number exceeds 1 and the
        ' violation exceeds 0.1 in solver units. It suggests base step / number as a step: 0.002 s
        ' with a number of 4 gives 0.0005 s.
        Dim maxThermalStabilityNumber As Double = 0
        Dim maxTempStabilityViolation As Double = 0
        For pipeIndex As Integer = 1 To MaxPipeIndex
            If PipeObj(pipeIndex).Thermal_MaximumStabilityNumber > maxThermalStabilityNumber Then
                maxThermalStabilityNumber = PipeObj(pipeIndex).Thermal_MaximumStabilityNumber
            End If
            If PipeObj(pipeIndex).Thermal_MaxTempStabilityViolation > maxTempStabilityViolation Then
                maxTempStabilityViolation = CDbl(PipeObj(pipeIndex).Thermal_MaxTempStabilityViolation)
            End If
        Next
        If maxThermalStabilityNumber > 1 AndAlso maxTempStabilityViolation > 0.1 Then
            Dim maxNumericalTimeStep As Double = ComponentData.GasTranSettings.GasTranBaseTimeStep / maxThermalStabilityNumber
            Message = New List(Of String)
            Message.Add(String.Format("{0:G4}", maxTempStabilityViolation * Units_Mod.Convert_From_DeltaRankine(ComponentData.ParameterData.PreferredUnits(26))))
            Message.Add(ComponentData.ParameterData.PreferredUnits(26))
            Message.Add(String.Format("{0:G4}", maxNumericalTimeStep))
            MessageType = MessageMgr.messageTypeEnum.TransientThermalStabilityCriteriaExceeded
            MessageManager.addMessage(MessageType, Message, -1, False)
        End If

    End Sub

    ''' <summary>
    ''' Snapshot of every station's velocity, built as new lists indexed [pipe, 0 = pipe 1][station
    ''' 0..NSections]. UseOldValues reads the old-value array; otherwise the new one is read. Values
    ''' are copied into the lists, so later steps do not change a snapshot.
    ''' </summary>
    Private Function CacheCurrentModelVelocities(Optional UseOldValues As Boolean = False) As List(Of List(Of Double))
        Dim avgVelocities As New List(Of List(Of Double))
        For i As Integer = 1 To MaxPipeIndex
            Dim velocities As New List(Of Double)
            For j As Integer = 0 To PipeObj(i).NSections
                If UseOldValues Then
                    velocities.Add(PipeObj(i).VelSecOld(j))
                Else
                    velocities.Add(PipeObj(i).VelSecNew(j))
                End If
            Next
            avgVelocities.Add(velocities)
        Next
        Return avgVelocities
    End Function

    ''' <summary>
    ''' Pressure snapshot with the same layout as the velocity snapshot; the new-value branch reads
    ''' static pressure.
    ''' </summary>
    Private Function CacheCurrentModelPressures(Optional UseOldValues As Boolean = False) As List(Of List(Of Double))
        Dim avgPressures As New List(Of List(Of Double))
        For i As Integer = 1 To MaxPipeIndex
            Dim pressures As New List(Of Double)
            For j As Integer = 0 To PipeObj(i).NSections
                If UseOldValues Then
                    pressures.Add(PipeObj(i)(j))
                Else
                    pressures.Add(PipeObj(i).PStaticSecNew(j))
                End If
            Next
            avgPressures.Add(pressures)
        Next
        Return avgPressures
    End Function

    ''' <summary>
    ''' Static temperature snapshot with the same layout.
    ''' </summary>
    Private Function CacheCurrentModelTemperatures(Optional UseOldValues As Boolean = False) As List(Of List(Of Double))
        Dim avgTemperatures As New List(Of List(Of Double))
        For i As Integer = 1 To MaxPipeIndex
            Dim temps As New List(Of Double)
            For j As Integer = 0 To PipeObj(i).NSections
                If UseOldValues Then
                    temps.Add(PipeObj(i).TStaticSecOld(j))
                Else
                    temps.Add(PipeObj(i).TStaticSecNew(j))
                End If
            Next
            avgTemperatures.Add(temps)
        Next
        Return avgTemperatures
    End Function

    ''' <summary>
    ''' Turns a flat index over all pipes' stations, where each pipe takes NSections + 1 entries,
    ''' into a pipe and station. Example: pipes with 4 and 3 sections take 5 and 4 entries. Index 6
    ''' exceeds the first pipe's range (6 &gt; 4), so 5 entries are skipped; in the second pipe 6 ≤
    ''' 5 + 3, giving pipe 2, station 1. An index past the last pipe leaves both outputs unchanged.
    ''' </summary>
    Private Sub GetPipeSectionFromVelocityListIndex(ByVal ListIndex As Integer, ByRef PipeIndex As Integer, ByRef SectionIndex As Integer)
        Dim ranSectionsSoFar As Integer = 0
        For i As Integer = 1 To MaxPipeIndex
            If ListIndex > ranSectionsSoFar + PipeObj(i).NSections Then
                ranSectionsSoFar += PipeObj(i).NSections + 1
            Else
                PipeIndex = i
                SectionIndex = ListIndex - ranSectionsSoFar
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces the pulse junction's transient data with a single pulse. The table has four rows,
    ''' at 0, 1, 2 and 3 base steps: the steady value, the pulse magnitude twice, then the steady
    ''' value again, so the pulse lasts two steps. A flow-known junction also gets a constant
    ''' temperature group; a compressor uses its design flow/head. The settings after the copy make
    ''' the table non-repeating, relative in time and not percentage-based. Other junction types are
    ''' left unchanged.
    ''' </summary>
    Friend Sub ApplyPFAPulseForXstream(Optional ByVal TimeStepFromAnalysisSetup As Single = -1)

        Dim JctIndex As Integer
        Dim countOfDataSets As Integer = 0

        Dim PFAData As New RawDataSet

        'Use the user's specified GasTran time step since this is a new transient run
        If TimeStepFromAnalysisSetup > -1 Then ComponentData.GasTranSettings.GasTranBaseTimeStep = TimeStepFromAnalysisSetup

        ' Section variables and the pulse magnitude are computed before the table is built,
        ' because the table uses PFAPulseMagnitudeValue.
        PFA_Mod.CalculateSectionPipesVariables()

        PFA_Mod.CalculatePulseMagnitude(ComponentData.PFAParameters)

        JctIndex = JctIndexFromTag(ComponentData.PFAParameters.PFAPulseLocationTag)

        Select Case JctObj(JctIndex).JctType
            Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                With JctObj(JctIndex).JFlowKnown

                    With PFAData
                        .ResetNumYGroups(2)
                        .XUnits = ComponentData.TransientControl.TimeStepUnits
                        .YUnits(1) = ComponentData.PFAParameters.PFAPulseMagnitudeUnits
                        .YUnits(2) = JctObj(JctIndex).JFlowKnown.TemperatureUnits
                        .ReDimNumRows(4)
                        ' Going by ResetNumYGroups and ReDimNumRows, the last two arguments select
                        ' group and row, so rows 1 to 4 of group 1 hold the pulse shape.
                        .AddXYData(0, JctObj(JctIndex).JFlowKnown.Flow, 1, 1)
                        .AddXYData(CSng(1.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), ComponentData.PFAParameters.PFAPulseMagnitudeValue, 1, 2)
                        .AddXYData(CSng(2.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), ComponentData.PFAParameters.PFAPulseMagnitudeValue, 1, 3)
                        .AddXYData(CSng(3.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), JctObj(JctIndex).JFlowKnown.Flow, 1, 4)
                        .AddXYData(0, JctObj(JctIndex).JFlowKnown.Temperature, 2, 1)
                        .AddXYData(CSng(1.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), JctObj(JctIndex).JFlowKnown.Temperature, 2, 2)
                        .AddXYData(CSng(2.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), JctObj(JctIndex).JFlowKnown.Temperature, 2, 3)
                        .AddXYData(CSng(3.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), JctObj(JctIndex).JFlowKnown.Temperature, 2, 4)
                    End With

                    ' Copy the pulse to the object
                    .ClearAllTransientData(countOfDataSets, False, 1)
                    ' Copied into slot 0, converted to solver units and set up on the junction.
                    ' TransientExists then makes the junction use it.
                    .TransientData(0).CopyMeFrom(PFAData)
                    .TransientData(0).SetupArraysInSolverUnits()
                    JctObj(JctIndex).SetupTransientData(True)
                    JctObj(JctIndex).TransientExists = True
                    JctObj(JctIndex).UpdateJctLabel(True)

                    ' Set up the other necessary variables for execution
                    .RepeatTransient(countOfDataSets) = False
                    .TransientSpecialCondition = 0
                    .PctDependentValues = PercentDependentFlag.ValuesNotPercent
                    .AbsoluteTime = TimeFlag.timeRelative
                    .Periodic = Periodic_Calcs.flgFalse
                    .ChoppedSine = DampedFlag.flgFalse
                End With
            Case JunctionTypes.jnctypPUMP
                With JctObj(JctIndex).JPump

                    With PFAData
                        .ResetNumYGroups(1)
                        .XUnits = ComponentData.TransientControl.TimeStepUnits
                        .YUnits(1) = ComponentData.PFAParameters.PFAPulseMagnitudeUnits
                        .ReDimNumRows(4)
                        .AddXYData(0, JctObj(JctIndex).JPump.DesignFlowHead, 1, 1)
                        .AddXYData(CSng(1.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), ComponentData.PFAParameters.PFAPulseMagnitudeValue, 1, 2)
                        .AddXYData(CSng(2.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), ComponentData.PFAParameters.PFAPulseMagnitudeValue, 1, 3)
                        .AddXYData(CSng(3.0 * ComponentData.GasTranSettings.GasTranBaseTimeStep), JctObj(JctIndex).JPump.DesignFlowHead, 1, 4)
                    End With

                    'NOTE: This requires ComponentData.TransientControl.TimeStepSeconds to be the *NEW* value
                    .ClearAllTransientData(countOfDataSets, False)
                    .TransientData(0).CopyMeFrom(PFAData)
                    .TransientData(0).SetupArraysInSolverUnits()
                    JctObj(JctIndex).SetupTransientData(True)
                    JctObj(JctIndex).TransientExists = True
                    JctObj(JctIndex).UpdateJctLabel(True)

                    ' Set up the other necessary variables for execution
                    .RepeatTransient(countOfDataSets) = False
                    .TransientSpecialCondition = 0
                    .PctDependentValues = PercentDependentFlag.ValuesNotPercent
                    .AbsoluteTime = TimeFlag.timeRelative
                End With

        End Select

    End Sub

    ''' <summary>
    ''' Reports a halt recorded in TransientSolverError. It stops the debug timers, restores
    ''' autosave, cuts the OUT file back to the current step, records the halting code, and adds a
    ''' halt message with time and step. For anything but a user cancel, it also writes the debug
    ''' line and run time, shows a dialog, marks the progress window and sets the stage to
    ''' SolutionError. The dialog includes the exception for a general error and is skipped for
    ''' supersonic detection. It ends by clearing TransientSolverError so the next run starts clean.
    ''' </summary>
    Private Sub RunSolverTransient_Error()

        Dim builder As New Text.StringBuilder

        ' Guarded like the matching Start calls; TimeWritingOutput is not stopped here.
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then
            TimeInJunctionCalcs.Stop()
            TimeInPipeInteriorCalcs.Stop()
            TimeinPipeUpdate.Stop()
            TimeInSetup.Stop()
            TimeInMainLoop.Stop()
            TimeInSettleSectionLoops.Stop()
        End If

        ComponentData.GeneralPref.AutoSave = CInt(UserAutoSaveSetting)

        Dim Message As List(Of String)

        Try
            FileIO_Mod.TruncateOUTFileToCurrentTimeStep()
        Catch ex As Exception
            CommonFiles.WriteLog(ex)
        End Try

        HaltingTransientError = TransientSolverError

        Message = New List(Of String)

        Message.Add(CurrentTime.ToString & " seconds")
        Message.Add(CurrentStep.ToString)
        Message.Add(GetErrorMessage(HaltingTransientError))
        MessageManager.addMessage(MessageMgr.messageTypeEnum.TransientSolverHaltedOnError, Message)

        ' Report the error unless the run was cancelled by the user
        If TransientSolverError <> SolverErrorEnum.CANCEL_SOLVER Then

            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Solver Halted: " & GetErrorMessage(TransientSolverError))
            TransientExecutionTimeSpan = Now - TransientExecutionStartTime
            ComponentData.GasTranSettings.TransientExecutionTotalSeconds = Convert.ToSingle(TransientExecutionTimeSpan.TotalSeconds)

            builder.AppendLine("Error occurred while running Transient Solver.")
            builder.AppendLine(GetErrorMessage(TransientSolverError))

            ' When the interpolation distance exceeded one, the dialog adds the estimated and
            ' actual maximum Mach number and temperature, with temperatures converted from Rankine
            ' to the estimate's units.
            If ComponentData.GasTranSettings.Warn_InterpolationDistanceWasAboveOne Then
                builder.AppendLine()
                builder.AppendLine("The characteristic speed exceeded the maximum determined from estimated maximum pipe temperature and Mach number. " &
                                "The estimated values may be too low.")
                builder.AppendLine()
                builder.AppendLine(String.Format("Mach Number: Estimate = {0:G2}, Actual Maximum = {1:G2}",
                                   ComponentData.GasTranSettings.EstimatedMaxMachNumber,
                                   ComponentData.GasTranSettings.Warn_MaxMach_Actual))
                builder.AppendLine()
                builder.AppendLine(String.Format("Temperature ({0}): Estimate = {1:F2}, Actual Maximum = {2:F2}", ComponentData.SectioningData.MaxtempEst_Units,
                    Units_Mod.ConvertTemperature(CSng(ComponentData.GasTranSettings.EstimatedMaxTempRankine), "deg. R", ComponentData.SectioningData.MaxtempEst_Units), Units_Mod.ConvertTemperature(CSng(ComponentData.GasTranSettings.Warn_MaxTransTemperature_Actual), "deg. R", ComponentData.SectioningData.MaxtempEst_Units)))

            End If

            ' Specific errors from known sources
            If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then
                If TransientSolverError = SolverErrorEnum.GENERAL_TRANSIENT_ERROR Then
                    ShowMessage(IntException, Nothing, builder.ToString)
                ElseIf TransientSolverError = SolverErrorEnum.GASTRAN_SUPERSONIC_FLOW_DETECTION Then
                    'do nothing. run should continue (pipes flagged)
                Else
                    Dim vbOKOnly As Integer = 0            ' Value for OK-only message box.
                    Dim vbExclamation As Integer = 48      ' Value for exclamation-point message icon.
                    ShowMessage(builder, vbOKOnly, vbExclamation, Nothing,,, Nothing)
                End If
                Solver3.AddMessageToIterateForm("Error occurred running transient solver. " & GetErrorMessage(TransientSolverError))
            End If

            With FORMSolutionProgress
                .Text = "Error"
                .BTN_Pause.Enabled = False
                Application.DoEvents()
            End With

            SolutionStage = SolutionStageEnum.SolutionError

        End If

        TransientSolverError = SolverErrorEnum.NO_ERRORS

    End Sub

    'Set up the Pipe Variables
    Private Sub SetupTransientPipeInput()

        Dim utPipe As Integer
        Dim AxPtObj As New List(Of Double())
        Dim aptObj As New System.Collections.Generic.SortedList(Of Double, Double())
        Dim UpStreamAxPt As New List(Of Double)
        Dim Heat As New List(Of Double)
        Dim Dx As Double, CurrentDistance As Double

        ' For each pipe, sizes the transient property arrays and steps a distance along the pipe
        ' by Dx from 0 to the full length. Example: 100 ft in 4 sections gives Dx = 25 and
        ' positions 0, 25, 50, 75 and 100.
        For utPipe = 1 To MaxPipeIndex
            With PipeObj(utPipe)
                .DimensionTransientPropertyArrays()

                CurrentDistance = 0
                Dx = .LengthTotalFeet / .NSections
                For AxPt As Integer = 0 To .NSections
                    UpStreamAxPt.Add(CurrentDistance)
                    CurrentDistance = CurrentDistance + Dx
                Next
            End With
        Next

    End Sub

    ''' <summary>
    ''' Fills TransientArray(0..NSections) for one pipe from results stored in the OUT file. It
    ''' reads station distances and the chosen property, fits a spline of the given order through
    ''' the (distance, value) pairs, and samples it at TargetX. TargetX must hold at least NSections
    ''' + 1 positions, and TransientArray must be that long. With fewer than two stored points it
    ''' asserts in debug builds and leaves the array untouched.
    ''' </summary>
    Friend Sub MapTransientArray(PipeIndex As Integer, TargetX As List(Of Double), SourceProp As GlobalDeclarations.PipeInternalParameters, TransientArray() As Double, Order As Integer)
        Dim transientAxPtObj As New List(Of Double())
        Dim SplineHeat As System.Collections.Generic.SortedList(Of Double, Double())
        Dim newheat As List(Of Double)

        Dim nAxPoints As Integer
        Dim pipeList As Integer

        Dim HeatFromFile() As Single
        Dim CurrentDistance() As Single

        ' Open the transient output file
        TransOutFile.OpenFile(False, -1, False, False)

        ' Finds the pipe's record in the OUT file by its user number.
        pipeList = TransOutFile.GetObjIndexFromTag(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, PipeObj(PipeIndex).Number, 0)
        ' Find the number of output data points
        nAxPoints = TransOutFile.GetNumAxPointsForPipe(pipeList, 0, -1)
        ' ReDim to nAxPoints gives nAxPoints + 1 elements, 0 through nAxPoints, and the loop below
        ' copies all of them.
        ReDim HeatFromFile(nAxPoints)
        ReDim CurrentDistance(nAxPoints)

        ' Now get the required data
        TransOutFile.GetAxPointValuesForPipe(CurrentDistance, 1, PipeObj(PipeIndex).Number, nAxPoints, 0, "None", False, 0, 0)
        TransOutFile.GetAxPointValuesForPipe(HeatFromFile, SourceProp, PipeObj(PipeIndex).Number, nAxPoints, 0, "None", False, 0, 0)

        TransOutFile.CloseFile(False)

        For i As Integer = 0 To UBound(HeatFromFile)
            transientAxPtObj.Add({CurrentDistance(i), HeatFromFile(i)})
        Next i

        If transientAxPtObj.Count <= 1 Then
            Debug.Assert(False)
            Exit Sub
        End If

        ' Only the first NSections + 1 sampled values are copied into the target array.
        SplineHeat = CommonNumbers.BuildSpline(transientAxPtObj, Order)

        newheat = CommonNumbers.InterpolateFromSpline(SplineHeat, TargetX)

        For newheatIndex As Integer = 0 To PipeObj(PipeIndex).NSections
            TransientArray(newheatIndex) = newheat(newheatIndex)
        Next
    End Sub

    ''' <summary>
    ''' Same mapping, but the source is the steady results for the pipe. For each segment
    ''' 0..ActualPipeResultsSegments it reads the segment's X and the PipeResultsType field named by
    ''' SourceProp, through reflection, converted to Double. The name must match a public field
    ''' exactly, including case, because GetField is not affected by Option Compare Text.
    ''' </summary>
    Friend Sub MapTransientArray(Pipe As Integer, TargetX As List(Of Double), SourceProp As String, TransientArray() As Double, Order As Integer)
        Dim transientAxPtObj As New List(Of Double())
        Dim SplineHeat As System.Collections.Generic.SortedList(Of Double, Double())
        Dim newheat As List(Of Double)

        For i As Integer = 0 To CInt(SolveMod.ActualPipeResultsSegments(Pipe))
            Dim heatspot As Double = CDbl(GetType(SolveMod.PipeResultsType).GetField(SourceProp).GetValue(SolveMod.InternalPipeResults(Pipe, i)))
            transientAxPtObj.Add({SolveMod.InternalPipeResults(Pipe, i).X, heatspot})
        Next i

        If transientAxPtObj.Count <= 1 Then
            Debug.Assert(False)
            Exit Sub
        End If

        SplineHeat = CommonNumbers.BuildSpline(transientAxPtObj, Order)

        newheat = CommonNumbers.InterpolateFromSpline(SplineHeat, TargetX)

        For newheatIndex As Integer = 0 To PipeObj(Pipe).NSections
            TransientArray(newheatIndex) = newheat(newheatIndex)
        Next
    End Sub

    ''' <summary>
    ''' Clears the error code, optionally clears transient messages, prepares every pipe and
    ''' junction, and records whether events exist. Any exception becomes
    ''' GASTRAN_TRANSIENT_SETUP_INPUT instead of propagating, so callers see the failure only
    ''' through TransientSolverError.
    ''' </summary>
    Friend Sub SetupTransientInput(Optional ByRef ClearMessagesFlag As Boolean = True)

        Dim iPipe As Integer, iJct As Integer

        Try

            ' always have the transient solver error cleared before setting up solver inputs.
            TransientSolverError = SolverErrorEnum.NO_ERRORS

            ' Look for error conditions that would preclude the solver from starting
            If ClearMessagesFlag Then Solver3.ClearTransientMessagesByTime()

            ' Set up each pipe for the transient solver
            For iPipe = 1 To MaxPipeIndex
                PipeObj(iPipe).SetupTransientData_XStream(ClearMessagesFlag)
            Next

            ' Set up the transient data for each junction
            For iJct = 1 To MaxJctIndex
                JctObj(iJct).SetupTransientData(ClearMessagesFlag)
            Next

            EventsExist = Solver3.CheckEventsExist()

        Catch Exp As Exception
            TransientSolverError = SolverErrorEnum.GASTRAN_TRANSIENT_SETUP_INPUT

        End Try

    End Sub

    Friend Sub InitializeMaxMinValues_xStream()
        For iPipe As Integer = 1 To MaxPipeIndex
            PipeObj(iPipe).InitializeMaxMinValues_xStream()
        Next iPipe
    End Sub

    ''' <summary>
    ''' Advances each pipe with TransientUpdate and stops at the first pipe that sets an error code;
    ''' in that case the timer Stop at the end is skipped.
    ''' </summary>
    Private Sub UpdateAllPipes()
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeinPipeUpdate.Start()
        Dim ipipe As Integer
        For ipipe = 1 To MaxPipeIndex
            PipeObj(ipipe).TransientUpdate()
            If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
        Next
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeinPipeUpdate.Stop()
    End Sub

    ''' <summary>
    ''' Solves one time step. PipeCalc solves interior stations 1..NSections-1 of every pipe, then
    ''' each junction is solved by its type's routine with the time passed in. Junction types not
    ''' listed throw NotImplementedException, which RunSolverTransient catches. Both loops stop at
    ''' the first error code. The parameters hide the module's CurrentTime and CurrentStep, and
    ''' resolution passes its own values here.
    ''' </summary>
    Private Sub SolverTransient(ByRef CurrentTime As Single, ByRef CurrentStep As Integer)

        ' Update the conditions of the pipe between junctions
        PipeCalc()
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInJunctionCalcs.Start()

        Dim iJunction As Integer
        For iJunction = 1 To MaxJctIndex
            With JctObj(iJunction)
                Select Case .JctType

                    Case JunctionTypes.jnctypAREACHANGE
                        SolverGasTransCalc.JctCalc_AreaChange(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypBRANCH, JunctionTypes.jnctypWYE
                        SolverGasTransCalc.JctCalc_Branch(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypCHECKVALVE
                        SolverGasTransCalc.JctCalc_CheckValve(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypCONTROLVALVE
                        SolverGasTransCalc.JctCalc_ControlValve(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypDEADEND
                        ' The dead-end routine takes no time argument.
                        SolverGasTransCalc.JctCalc_DeadEnd(iJunction)

                    Case JunctionTypes.jnctypBEND
                        SolverGasTransCalc.JctCalc_Bend(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypFLOWKNOWNSTATIC
                        SolverGasTransCalc.JctCalc_FlowKnownStatic(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypGENERALCOMPONENT  ' General Component
                        SolverGasTransCalc.JctCalc_GeneralComponent(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypHEATEXCHANGER
                        SolverGasTransCalc.JctCalc_HeatExchanger(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypORIFICE
                        SolverGasTransCalc.JctCalc_Orifice(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypPRESSUREKNOWN
                        SolverGasTransCalc.JctCalc_PressureKnown(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypPUMP
                        SolverGasTransCalc.JctCalc_Compressor(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypRELIEFVALVE
                        SolverGasTransCalc.JctCalc_ReliefValve(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypSCREEN
                        SolverGasTransCalc.JctCalc_Screen(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypFINITETANK
                        SolverGasTransCalc.JctCalc_FiniteTank(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypVALVE
                        SolverGasTransCalc.JctCalc_Valve(iJunction, CurrentTime)

                    Case JunctionTypes.jnctypVENTURI
                        SolverGasTransCalc.JctCalc_Venturi(iJunction, CurrentTime)

                    Case Else
                        Throw New NotImplementedException()

                End Select

            End With

            If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        Next iJunction

        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInJunctionCalcs.Stop()

    End Sub

    ''' <summary>
    ''' Returns the index of the pipe with the smallest LengthTotalFeet. SortedList keeps keys in
    ''' ascending order, so key 0 is the shortest length. Among pipes of equal length the lowest
    ''' index is kept, because later duplicates are skipped. With no pipes, GetKey(0) throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend Function FindShortestPipe() As Integer

        Dim iPipe As Integer
        Dim sortedPipeLengths As New System.Collections.SortedList

        For iPipe = 1 To MaxPipeIndex
            With PipeObj(iPipe)
                If Not sortedPipeLengths.Contains(.LengthTotalFeet) Then
                    sortedPipeLengths.Add(.LengthTotalFeet, iPipe)
                End If
            End With
        Next

        Return CInt(sortedPipeLengths.Item(sortedPipeLengths.GetKey(0)))

    End Function

    ''' <summary>
    ''' Returns ceiling(exp(8.2 × Mmax × exp(−0.035 × allowed error))), where Mmax is the largest
    ''' end-segment Mach number. Example: Mmax 0.2 and an allowed error of 10 give exp(−0.35) ≈
    ''' 0.705, then 8.2 × 0.2 × 0.705 ≈ 1.156, and exp of that ≈ 3.18, so 4 sections.
    ''' </summary>
    Private Function FindEstimatedSectionCount(ByVal AllowableEstimatedError As Double) As Integer

        'steady error = a * Ln(M)^b / N ^ c

        Dim EstimatedAValue As Double = 8.2
        Dim EstimatedBValue As Double = -0.035

        Return CInt(Math.Ceiling(Math.Exp(EstimatedAValue * FindMaxArrowSteadyMachNumber() * Math.Exp(EstimatedBValue * AllowableEstimatedError))))

    End Function

    ''' <summary>
    ''' Uses the last results segment of each pipe and keeps the largest magnitude. With no pipes it
    ''' returns 0.
    ''' </summary>
    Private Function FindMaxArrowSteadyMachNumber() As Double

        Dim machCurrent As Single
        Dim machMax As Single
        For iPipe As Integer = 1 To MaxPipeIndex
            machCurrent = Math.Abs(SolveMod.InternalPipeResults(iPipe, CInt(SolveMod.ActualPipeResultsSegments(iPipe))).M)
            If machCurrent > machMax Then machMax = machCurrent
        Next
        Return Convert.ToDouble(machMax)

    End Function

    ''' <summary>
    ''' Derives the grid from a section count. The ideal section length is the shortest pipe length
    ''' divided by the count. The base step is that length divided by a speed of sound, then divided
    ''' by the Courant factor. The speed of sound uses the estimated maximum temperature, the gamma
    ''' at the highest boundary pressure found, and PipeObj(1).OutputRg(1). Example: 100 ft in 10
    ''' sections gives 10 ft; at 1000 ft/s that is 0.01 s, and a factor of 1.25 gives 0.008 s.
    ''' </summary>
    Private Sub SetIdealSectionLengthAndTimeStep(ByVal SectionsInShortestPipe As Integer)

        ' Section length from the user specified section count in the shortest pipe
        ComponentData.GasTranSettings.IdealSectionLength = ComponentData.GasTranSettings.ShortestPipeLength / SectionsInShortestPipe

        Dim arrowSteadyMaxSpeedOfSound As Double
        Dim initialTimeStepUnscaled As Double
        Dim pSolverMax As Single = 0
        Dim pSolver As Single
        Dim initialDensity As Single

        'Find the largest outlet pressure at a non-running junction
        For iJct As Integer = 1 To MaxJctIndex

            ' Boundary pressures come from pressure-known and tank junctions, converted to psia
            ' with the system ambient pressure, and from subsonic-exit valve back pressures, which
            ' are used as stored. Only the largest is kept.
            With JctObj(iJct)
                Select Case .JctType
                    Case JunctionTypes.jnctypPRESSUREKNOWN
                        pSolver = Units_Mod.ConvertPressure(.JPresKnown.Pressure, .JPresKnown.PressureUnits, "psia", ComponentData.SystemData.PAmbientPSIA)
                    Case JunctionTypes.jnctypFINITETANK
                        pSolver = Units_Mod.ConvertPressure(.JTank.SurfacePressure, .JTank.SurfacePressureUnits, "psia", ComponentData.SystemData.PAmbientPSIA)
                    Case JunctionTypes.jnctypVALVE
                        If .JValve.ExitType = GasTranRunData.ExitTypeEnum.ValveExitIsSubsonic Then
                            pSolver = .JValve.BackPressureSolver
                        End If
                End Select
            End With

            If pSolver > pSolverMax Then pSolverMax = pSolver
        Next

        'Before we can find an acceptable velocity we need a density
        initialDensity = CSng(SolverGasTransFluidProperties.XStream_Density_Static(pSolverMax, ComponentData.GasTranSettings.EstimatedMaxTempRankine))

        'Calculate delta time step from the section length and the maximum speed of sound
        arrowSteadyMaxSpeedOfSound = SOLVMOD2.a_calc(ComponentData.GasTranSettings.EstimatedMaxTempRankine, 1, SolverGasTransFluidProperties.XStream_Gamma(pSolverMax, initialDensity), PipeObj(1).OutputRg(1))
        initialTimeStepUnscaled = ComponentData.GasTranSettings.IdealSectionLength / arrowSteadyMaxSpeedOfSound

        ' Scale the time step by the Courant factor
        ComponentData.GasTranSettings.GasTranBaseTimeStep = initialTimeStepUnscaled / ComponentData.GasTranSettings.GridCourantFactor

    End Sub

    ''' <summary>
    ''' Inverts the step rule so the half-rate frequency reaches the cutoff. With step = L / (N × a
    ''' × C), requiring 1 / (2 × step) = f gives N = 2fL / (a × C), rounded up. Example: 500 Hz, 100
    ''' ft, 1000 ft/s and C = 1 give 100 sections, a 0.001 s step. Its speed of sound uses only
    ''' pressure-known and tank pressures, so it can differ from the one
    ''' SetIdealSectionLengthAndTimeStep computes.
    ''' </summary>
    Private Function GetMinimumSectionsForFrequency(CutoffFrequency As Double) As Integer
        '        N = 2 * Cutoff * L / (a0 * CourantFactor)

        Dim initialSteadyStateSpeedOfSound As Double
        Dim SectionsForCutoffFrequency As Double
        Dim pSolverMax As Single = 0
        Dim pSolver As Single
        Dim initialDensity As Single

        'Find the largest outlet pressure at a non-running junction
        For iJct As Integer = 1 To MaxJctIndex

            With JctObj(iJct)
                Select Case .JctType
                    Case JunctionTypes.jnctypPRESSUREKNOWN
                        pSolver = Units_Mod.ConvertPressure(.JPresKnown.Pressure, .JPresKnown.PressureUnits, "psia", -1)
                    Case JunctionTypes.jnctypFINITETANK
                        pSolver = Units_Mod.ConvertPressure(.JTank.SurfacePressure, .JTank.SurfacePressureUnits, "psia", ComponentData.SystemData.PAmbientPSIA)
                End Select
            End With

            If pSolver > pSolverMax Then pSolverMax = pSolver
        Next

        'Before we can find an acceptable velocity we need a density
        initialDensity = CSng(SolverGasTransFluidProperties.XStream_Density_Static(pSolverMax, ComponentData.GasTranSettings.EstimatedMaxTempRankine))

        initialSteadyStateSpeedOfSound = SOLVMOD2.a_calc(ComponentData.GasTranSettings.EstimatedMaxTempRankine, 1, SolverGasTransFluidProperties.XStream_Gamma(pSolverMax, initialDensity), PipeObj(1).OutputRg(1))

        SectionsForCutoffFrequency = 2.0 * CutoffFrequency * ComponentData.GasTranSettings.ShortestPipeLength / (initialSteadyStateSpeedOfSound * ComponentData.GasTranSettings.GridCourantFactor)
        Return CInt(Math.Ceiling(SectionsForCutoffFrequency))
    End Function

    ''' <summary>
    ''' Appends one history entry holding the current static pressure of every station, but only for
    ''' steady-state pulsation with analysis access and the evaluation flag on. clearAllPressureData
    ''' starts a new history. Each pipe's values are copied out of the shared scratch list before
    ''' being stored.
    ''' </summary>
    Public Sub RecordAllStaticPressuresAtTimeStep_ForPFA(Optional clearAllPressureData As Boolean = False)
        If GlobalDeclarations.FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse AndAlso ComponentData.PFAParameters.PulsationFrequencyAnalysisMode = pulsationFreqAnalysisModeEnum.SteadyStatePulsation AndAlso ComponentData.PFAParameters.EvaluatingAPI618 Then
            ' Clear for each study but not for each run
            If clearAllPressureData Then StaticPressureOfAllSectionsAcrossAllTime.Clear()
            ' Then clear for each time step
            StaticPressuresOfAllPipesSections.Clear()
            Dim oneCycle As List(Of List(Of Single))
            For i As Integer = 1 To MaxPipeIndex
                StaticPressuresOf1PipesSections.Clear()
                Dim onePipe As List(Of Single)
                With PipeObj(i)
                    For ax As Integer = 0 To .NSections
                        StaticPressuresOf1PipesSections.Add(CSng(.PStaticSecNew(ax)))
                    Next
                End With
                onePipe = New List(Of Single)(StaticPressuresOf1PipesSections)
                StaticPressuresOfAllPipesSections.Add(onePipe)
            Next i
            oneCycle = New List(Of List(Of Single))(StaticPressuresOfAllPipesSections)
            StaticPressureOfAllSectionsAcrossAllTime.Add(oneCycle)
        End If
    End Sub

    ''' <summary>
    ''' Sets each pipe's section count to its length divided by the ideal section length, rounded by
    ''' Math.Round, which rounds halves to even: 25 ft at 10 ft gives 2, and 35 ft gives 4.
    ''' Gridspeed is length / (sections × step), so 100 ft in 10 sections at 0.008 s gives 1250
    ''' ft/s. A pipe shorter than half the ideal length rounds to 0 sections, which makes Gridspeed
    ''' infinite. That sets GASTRAN_TRANSIENT_SETUP_GRIDSPEED and stops the loop, leaving later
    ''' pipes unsectioned. A zero or negative step or length throws instead.
    ''' </summary>
    Private Sub ApplySectioningToPipes()
        If ComponentData.GasTranSettings.GasTranBaseTimeStep <= 0 Or ComponentData.GasTranSettings.IdealSectionLength <= 0 Then
            Throw New Exception("Cannot apply sectioning with zero delta time or section length.")
        End If

        Dim iPipe As Integer
        For iPipe = 1 To MaxPipeIndex
            With PipeObj(iPipe)
                .NSections = Convert.ToInt32(Math.Round(.LengthTotalFeet / ComponentData.GasTranSettings.IdealSectionLength))
                .Gridspeed = .LengthTotalFeet / (.NSections * ComponentData.GasTranSettings.GasTranBaseTimeStep)
                If .Gridspeed <= 0 Or Double.IsNaN(.Gridspeed) Or Double.IsInfinity(.Gridspeed) Then
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage("Gridspeed is not a real positive number")
                    TransientSolverError = SolverErrorEnum.GASTRAN_TRANSIENT_SETUP_GRIDSPEED
                    Exit For
                End If

                Select Case ComponentData.GasTranSettings.OutputResolution
                    Case SolverGasTranSettings.OutputResolutionEnum.InletOutletStations
                        .TransientOutputType = 1    ' 1 = INLET OUTLET
                    Case SolverGasTranSettings.OutputResolutionEnum.AllStations
                        .TransientOutputType = 0    ' 0 = ALL STATIONS
                End Select
                .SetupTransOutSections()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Interior stations only, 1..NSections-1, so a pipe with one section has none. The loop stops
    ''' at the first error code.
    ''' </summary>
    Private Sub PipeCalc()
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInPipeInteriorCalcs.Start()
        Dim countIPipe As Integer
        Dim countISec As Long
        For countIPipe = 1 To MaxPipeIndex
            With PipeObj(countIPipe)
                For countISec = 1 To .NSections - 1
                    SolverGasTransCalc.PipeCalc_Interior(countIPipe, CInt(countISec))
                    If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                Next
            End With
        Next
        If ComponentData.GasTranSettings.GasTranDebug_WriteDebugToFile Then TimeInPipeInteriorCalcs.Stop()
    End Sub

    ''' <summary>
    ''' Returns the pipes on either side of a junction. A pipe's section count is returned only when
    ''' its signed index is positive; otherwise 0 is returned. With one pipe, only Up_Pipe is set,
    ''' to the absolute value of PipeIndex(1). With two pipes, the entry with the larger signed
    ''' index becomes Up_Pipe. Example: signed entries 3 and −5 make the first Up_Pipe with its
    ''' section count and the second Down_Pipe with count 0.
    ''' </summary>
    Friend Sub GetConnectingPipeSectionNums(ByRef jct As Integer, ByRef Up_Pipe As Integer, ByRef nSecUp As Integer,
                                            Optional ByRef Down_Pipe As Integer = 0, Optional ByRef nSecDown As Integer = -1)

        With JctObj(jct)

            Dim PipeIndex1 As Integer = .PipeIndex(1)
            Dim NSections1 As Integer
            If .PipeIndexSigned(1) > 0 Then
                NSections1 = PipeObj(PipeIndex1).NSections
            Else
                NSections1 = 0
            End If

            If .NumberOfPipes = 1 Then
                Up_Pipe = Math.Abs(PipeIndex1)
                nSecUp = NSections1
            Else
                Dim PipeIndex2 As Integer = .PipeIndex(2)
                Dim NSections2 As Integer
                If .PipeIndexSigned(2) > 0 Then
                    NSections2 = PipeObj(PipeIndex2).NSections
                Else
                    NSections2 = 0
                End If

                If .PipeIndexSigned(1) > .PipeIndexSigned(2) Then
                    Up_Pipe = PipeIndex1
                    nSecUp = NSections1
                    Down_Pipe = PipeIndex2
                    nSecDown = NSections2
                Else
                    Up_Pipe = PipeIndex2
                    nSecUp = NSections2
                    Down_Pipe = PipeIndex1
                    nSecDown = NSections1
                End If

            End If
        End With

    End Sub

    Private Sub UpdateMaxMin(ByRef CurrentTime As Single)
        Dim iPipe As Integer
        For iPipe = 1 To MaxPipeIndex
            PipeObj(iPipe).UpdateTransientMaxMin_XStream(CurrentTime)
        Next
    End Sub

    ''' <summary>
    ''' Smaller runs refresh and check for cancel more often. Example: 100 steps or fewer refresh
    ''' and check every step. 3000 steps fall in the 4000 tier, so they refresh every 20 steps and
    ''' check for cancel every 10.
    ''' </summary>
    Private Sub SetupOutputFrequencies(ByRef CancelCheckFrequency As Long, ByRef RefreshFrequency As Long)
        ' Decides how often to check the screen every N loop cycles
        Select Case ComponentData.TransientControl.TotalTimeSteps
            Case Is <= 100
                RefreshFrequency = 1
                CancelCheckFrequency = 1
            Case Is <= 400
                RefreshFrequency = 4
                CancelCheckFrequency = 2
            Case Is <= 1000
                RefreshFrequency = 10
                CancelCheckFrequency = 5
            Case Is <= 4000
                RefreshFrequency = 20
                CancelCheckFrequency = 10
            Case Is <= 10000
                RefreshFrequency = 40
                CancelCheckFrequency = 20
            Case Else
                RefreshFrequency = 50
                CancelCheckFrequency = 25
        End Select
    End Sub

    ''' <summary>
    ''' Tests whether a junction's next event should start. NextIndex arrives 1-based and is made
    ''' 0-based here. Nothing happens when the junction has no events or an event is active. A valve
    ''' with its special flow option also waits during its first event until the time since that
    ''' event started reaches the last time in its table. A single condition is read by parameter
    ''' code and tested with TestEvent; code 31 goes to StartNewEventsMulti instead.
    ''' </summary>
    Friend Sub StartNewEvents(ByRef JctIndex As Integer, NextIndex As Integer, ByRef CurrentTime As Single)
        ' branch on values for all events that are not checked directly with junction characteristics
        Dim CurrentValue As Single
        Dim ThresholdValue As Single
        Dim currentOperator As Integer = -1
        NextIndex = NextIndex - 1
        Dim currentStation As Long
        Dim firstJctObj As Integer
        Dim firstSectionValue As Single
        Dim secondSectionValue As Single
        Dim firstPipeObj As Integer
        Dim secondPipeObj As Integer
        Dim eventMessage As String = Nothing

        With JctObj(JctIndex)

            ' Don't restart this event until the current event is done
            If Not .JctHasEvents Or .TransientSpecialCondition = TransientHandlingCode.ActiveEvent Then Exit Sub
            If .JctType = JunctionTypes.jnctypVALVE Then
                If .JValve.GroveFlexflowUsed And .TransEventFlag = 1 Then
                    If CurrentTime - .EventStartTime < .TransientData0.LastValidSolverXValue(1) Then
                        Exit Sub
                    End If
                End If
            End If

            ' Get the parameter used to watch for a restart
            If .EventParameter(NextIndex) <> 31 Then
                Select Case .EventParameter(NextIndex)
                    Case 0 'Absolute time
                        CurrentValue = CurrentTime
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 23 ' check time between events
                        CurrentValue = CSng(CurrentTime - .TimeLastEvent)
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 1 ' Pressure (static)
                        firstPipeObj = .EventFirstObjectIndex(NextIndex)
                        ' Location 1 reads station 0 of the pipe; any other location reads the
                        ' last station.
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(firstPipeObj).NSections
                        End If
                        CurrentValue = CSng(PipeObj(firstPipeObj).PStaticSecNew(currentStation))
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 2 ' Pressure (total)
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(.EventFirstObjectIndex(NextIndex)).NSections
                        End If
                        CurrentValue = CSng(PipeObj(.EventFirstObjectIndex(NextIndex)).PStagSecNew(currentStation))
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 3 ' Mass Flow
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(.EventFirstObjectIndex(NextIndex)).NSections
                        End If
                        CurrentValue = CSng(PipeObj(.EventFirstObjectIndex(NextIndex)).FlowUpSecNew(currentStation))
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 4 ' Flow (volumetric)
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(.EventFirstObjectIndex(NextIndex)).NSections
                        End If
                        CurrentValue = CSng(PipeObj(.EventFirstObjectIndex(NextIndex)).FlowUpSecNew(currentStation) / PipeObj(.EventFirstObjectIndex(NextIndex)).RhoStaticSecNew(currentStation))
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 22 ' Velocity
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(.EventFirstObjectIndex(NextIndex)).NSections
                        End If
                        CurrentValue = CSng(PipeObj(.EventFirstObjectIndex(NextIndex)).VelSecNew(currentStation))
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 7 ' Speed change
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        ' When the referenced object is not the expected junction type,
                        ' CurrentValue stays at its initial 0.
                        If JctObj(firstJctObj).JctType = JunctionTypes.jnctypPUMP Then
                            CurrentValue = JctObj(firstJctObj).JPump.LastSpeed
                        End If
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 8
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        If JctObj(firstJctObj).JctType = JunctionTypes.jnctypCHECKVALVE Then
                            CurrentValue = JctObj(firstJctObj).JCheckValve.TransientState
                        End If

                        ThresholdValue = .EventValueSolver(NextIndex)
                        ' State comparisons round both sides to whole numbers before testing
                        ' equality.
                        currentOperator = JntEvtOprIncludesThresholdEnum.equalAfterRounding
                    Case 9
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        If JctObj(firstJctObj).JctType = JunctionTypes.jnctypRELIEFVALVE Then
                            ' The relief valve has a set of states that are preprogrammed
                            If .EventValueSolver(NextIndex) = 3 Then
                                If JctObj(firstJctObj).JReliefValve.TransientExistsOpening Then
                                    CurrentValue = JctObj(firstJctObj).JReliefValve.TransientState
                                ElseIf JctObj(firstJctObj).JReliefValve.TransientState = 0 Then
                                    CurrentValue = 3
                                End If
                            ElseIf .EventValueSolver(NextIndex) = 4 Then
                                If JctObj(firstJctObj).JReliefValve.TransientExistsClosing Then
                                    CurrentValue = JctObj(firstJctObj).JReliefValve.TransientState
                                ElseIf JctObj(firstJctObj).JReliefValve.TransientState = 1 Then
                                    CurrentValue = 4
                                End If
                            Else
                                CurrentValue = JctObj(firstJctObj).JReliefValve.TransientState
                            End If
                        End If
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = JntEvtOprIncludesThresholdEnum.equalAfterRounding
                    Case 10
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        If JctObj(firstJctObj).JctType = JunctionTypes.jnctypCONTROLVALVE Then
                            CurrentValue = JctObj(firstJctObj).JControlValve.TransientState
                        End If
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = JntEvtOprIncludesThresholdEnum.equalAfterRounding
                    ' Pressure at the last station of PipeIndex(1) minus pressure at the first
                    ' station of PipeIndex(2) around the referenced junction. Example: 120 and 100
                    ' give 20.
                    Case 11 ' Delta Pressure
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        firstPipeObj = JctObj(firstJctObj).PipeIndex(2)
                        currentStation = 0
                        firstSectionValue = CSng(PipeObj(firstPipeObj).PStaticSecNew(currentStation))
                        firstPipeObj = JctObj(firstJctObj).PipeIndex(1)
                        currentStation = PipeObj(firstPipeObj).NSections
                        secondSectionValue = CSng(PipeObj(firstPipeObj).PStaticSecNew(currentStation))
                        CurrentValue = secondSectionValue - firstSectionValue
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)
                    Case 12 ' Delta Total Pressure
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        firstPipeObj = JctObj(firstJctObj).PipeIndex(2)
                        currentStation = 0
                        firstSectionValue = CSng(PipeObj(firstPipeObj).PStagSecNew(currentStation))
                        firstPipeObj = JctObj(firstJctObj).PipeIndex(1)
                        currentStation = PipeObj(firstPipeObj).NSections
                        secondSectionValue = CSng(PipeObj(firstPipeObj).PStagSecNew(currentStation))
                        CurrentValue = secondSectionValue - firstSectionValue
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)
                    ' The first object's chosen end minus the second object's chosen end, each end
                    ' chosen by its location as above.
                    Case 15 ' Delta Pressure
                        firstPipeObj = .EventFirstObjectIndex(NextIndex)
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(firstPipeObj).NSections
                        End If
                        secondSectionValue = CSng(PipeObj(firstPipeObj).PStaticSecNew(currentStation))
                        secondPipeObj = .EventSecondObjectIndex(NextIndex)
                        If .EventSecondLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(secondPipeObj).NSections
                        End If
                        firstSectionValue = CSng(PipeObj(secondPipeObj).PStaticSecNew(currentStation))
                        CurrentValue = secondSectionValue - firstSectionValue
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 16 ' Delta Total Pressure
                        firstPipeObj = .EventFirstObjectIndex(NextIndex)
                        If .EventFirstLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(firstPipeObj).NSections
                        End If
                        secondSectionValue = CSng(PipeObj(firstPipeObj).PStagSecNew(currentStation))
                        secondPipeObj = .EventSecondObjectIndex(NextIndex)
                        If .EventSecondLocation(NextIndex) = 1 Then
                            currentStation = 0
                        Else
                            currentStation = PipeObj(secondPipeObj).NSections
                        End If
                        firstSectionValue = CSng(PipeObj(secondPipeObj).PStagSecNew(currentStation))
                        CurrentValue = secondSectionValue - firstSectionValue
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 25 'Valve open percent
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        If JctObj(firstJctObj).JValve.LossType = JValveTypeEnum.FixedCvKnown Then
                            ' The open fraction is derived from the last Cv or Kv and scaled by
                            ' Convert_To_Decimal("Percent") before being compared with the
                            ' threshold.
                            CurrentValue = JctObj(firstJctObj).JValve.GetOpenPctFromCV(JctObj(firstJctObj).JValve.LastCv, False) * Units_Mod.Convert_To_Decimal("Percent")
                        ElseIf JctObj(firstJctObj).JValve.LossType = JValveTypeEnum.FixedKvKnown Then
                            CurrentValue = JctObj(firstJctObj).JValve.GetOpenPctFromCV(JctObj(firstJctObj).JValve.LastKv, False) * Units_Mod.Convert_To_Decimal("Percent")
                        End If

                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 28, 29 ' CV
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        Select Case JctObj(firstJctObj).JctType
                            Case JunctionTypes.jnctypVALVE
                                CurrentValue = JctObj(firstJctObj).JValve.LastCv
                            Case JunctionTypes.jnctypCONTROLVALVE
                                CurrentValue = JctObj(firstJctObj).JControlValve.LastCv
                            Case JunctionTypes.jnctypCHECKVALVE
                                CurrentValue = JctObj(firstJctObj).JCheckValve.LastCv
                            Case JunctionTypes.jnctypRELIEFVALVE
                                CurrentValue = JctObj(firstJctObj).JReliefValve.LastCv
                        End Select

                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                    Case 24 ' Tank pressure
                        firstJctObj = .EventFirstObjectIndex(NextIndex)
                        CurrentValue = CSng(JctObj(firstJctObj).JTank.TransientTankPressure)
                        ThresholdValue = .EventValueSolver(NextIndex)
                        currentOperator = .EventOperator(NextIndex)

                End Select

                ' A trigger stores NextIndex + 1, so TransEventFlag 1 is the first event and 2 the
                ' second. EventStartTime is set back from now by GetEventStartTime, and
                ' TimeLastEvent feeds the time-between-events test next time. Pump wording depends
                ' on the transient model: models 2 and 3 read tripped then restarted, and models 4
                ' to 6 read started then tripped.
                If TestEvent(CurrentValue, ThresholdValue, currentOperator) Then
                    .TransEventFlag = NextIndex + 1
                    .EventStartTime = CurrentTime - Solver3.GetEventStartTime(JctIndex, NextIndex)
                    .TimeLastEvent = CurrentTime
                    If .TransEventFlag = 1 Then
                        If Not .JctType = JunctionTypes.jnctypPUMP Then
                            eventMessage = BuildEventMessage(JctIndex, CurrentTime, "first event started")
                        Else
                            Select Case .JPump.TransientModel
                                Case 1
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "first event started")
                                Case 2, 3
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "tripped")
                                Case 4, 5, 6
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "started")
                            End Select
                        End If
                    ElseIf .TransEventFlag = 2 Then
                        If Not .JctType = JunctionTypes.jnctypPUMP Then
                            eventMessage = BuildEventMessage(JctIndex, CurrentTime, "second event started")
                        Else
                            Select Case .JPump.TransientModel
                                Case 1
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "second event started")
                                Case 2, 3
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "restarted")
                                Case 4, 5, 6
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "tripped")
                            End Select
                        End If
                    End If

                    .AddTransientMessage(eventMessage, CurrentTime)

                End If

            Else
                ' Multiple events
                If SolveMod.StartNewEventsMulti(JctIndex, NextIndex, .EventOperator(NextIndex), CurrentTime, 0) Then
                    ' Same bookkeeping and message wording as the single-condition trigger above.
                    .TransEventFlag = NextIndex + 1
                    .EventStartTime = CurrentTime - Solver3.GetEventStartTime(JctIndex, NextIndex)
                    .TimeLastEvent = CurrentTime
                    If .TransEventFlag = 1 Then
                        If Not .JctType = JunctionTypes.jnctypPUMP Then
                            eventMessage = BuildEventMessage(JctIndex, CurrentTime, "first event started")
                        Else
                            Select Case .JPump.TransientModel
                                Case 1
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "first event started")
                                Case 2, 3
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "tripped")
                                Case 4, 5, 6
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "started")
                            End Select
                        End If
                    ElseIf .TransEventFlag = 2 Then
                        If Not .JctType = JunctionTypes.jnctypPUMP Then
                            eventMessage = BuildEventMessage(JctIndex, CurrentTime, "second event started")
                        Else
                            Select Case .JPump.TransientModel
                                Case 1
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "second event started")
                                Case 2, 3
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "restarted")
                                Case 4, 5, 6
                                    eventMessage = BuildEventMessage(JctIndex, CurrentTime, "tripped")
                            End Select
                        End If
                    End If

                    .AddTransientMessage(eventMessage, CurrentTime)

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Compares using the operator code. An unknown operator, including the −1 left when
    ''' StartNewEvents matched no parameter code, returns False. equalAfterRounding uses CLng, which
    ''' rounds halves to even: 2.6 and 3 both give 3 and pass, while 2.5 gives 2.
    ''' </summary>
    Private Function TestEvent(ByRef CurrentValue As Single, ByRef ThresholdValue As Single, ByRef CurrentOperator As Integer) As Boolean
        Dim passed As Boolean = False

        Select Case CurrentOperator
            Case JntEvtOprIncludesThresholdEnum.greater
                If CurrentValue > ThresholdValue Then passed = True
            Case JntEvtOprIncludesThresholdEnum.GreaterOrEqual
                If CurrentValue >= ThresholdValue Then passed = True
            Case JntEvtOprIncludesThresholdEnum.equal
                If CurrentValue = ThresholdValue Then passed = True
            Case JntEvtOprIncludesThresholdEnum.LessOrEqual
                If CurrentValue <= ThresholdValue Then passed = True
            Case JntEvtOprIncludesThresholdEnum.less
                If CurrentValue < ThresholdValue Then passed = True
            Case JntEvtOprIncludesThresholdEnum.equalAfterRounding
                If CLng(CurrentValue) = CLng(ThresholdValue) Then passed = True
        End Select

        Return passed
    End Function

    ''' <summary>
    ''' Passes an English template, the junction type text, number and name, and the time to the
    ''' language object, which supplies the message text.
    ''' </summary>
    Private Function BuildEventMessage(ByRef jct As Integer, ByRef CurrentTime As Single, ByRef ShortMessage As String) As String

        With JctObj(jct)
            BuildEventMessage = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupEVENT_MESSAGES, "xxxx Junction yyyy " & ShortMessage & " at Time: zzzz seconds", ComponentData.JunctionTypeText(.JctType), .NumberAndName(False, 1, True), CStr(CurrentTime))
        End With

    End Function

    ''' <summary>
    ''' Returns the captured flag as Single: −1 when autosave was on and 0 when it was off.
    ''' </summary>
    Friend Function GetUserAutoSaveSetting() As Single
        Return CSng(UserAutoSaveSetting)
    End Function

End Module
