' Keeps a working copy of the transient run settings (start and stop time with units, simulation
' mode, the solver-initiation tolerances and settling controls, plus the cavitation, friction and
' checkpoint values held in gp) apart from the global ComponentData records it is loaded from. The
' constructor reads ComponentData.TransientControl and ComponentData.GasTranSettings. CopyMeFrom
' copies between instances, and IsEquivalentTo and GetMyDifferencesListRelativeTo compare two
' instances one Section at a time. TransferDataToExternalObjects writes the duration, mode and
' solver fields back to the globals. Status grades each section, and for ALL_SECTIONS_IN_GROUP it
' folds the per-section grades into one. Only the constructor and SyncInternalData fill gp, from
' the global transient control record.
Namespace AnalysisSetup
''' <summary>
''' One DataSection covering several Sections: SimulationDuration, Cavitation, TransientFriction,
''' TransientCheckpoint and TransientSolverInitiation. The Section argument on the overrides limits
''' the work to one of them, and ALL_SECTIONS_IN_GROUP covers them all.
''' </summary>
Friend Class TransientData
    Inherits DataSection

    ''' <summary>
    ''' Copy of the global transient control record. The cavitation, friction, checkpoint and
    ''' difference-method values are read from it, not from the flat fields below. CopyMeFrom and
    ''' TransferDataToExternalObjects leave it untouched, so it changes only through the constructor
    ''' and SyncInternalData.
    ''' </summary>
    Friend gp As ComponentData.TransientControlStyle

#Region "Variables"
    ''controls for MOC Transient types of analysis
    'Transient Control Interface
    Friend StartTime, StopTime As Single
    ''' <summary>
    ''' Units shared by StartTime and StopTime. TransferDataToExternalObjects passes it to
    ''' Units_Mod.Convert_To_seconds to get the seconds values. A change of units alone counts as a
    ''' difference for both times in GetMyDifferencesListRelativeTo.
    ''' </summary>
    Friend TimeUnits As String

    'Advanced Settings - Transient Solver Settings
    Friend DisableTransientJunctionBehavior As Boolean

    ''' <summary>
    ''' These solver-initiation fields mirror the same-named members of
    ''' ComponentData.GasTranSettings one to one. The constructor, CopyMeFrom, IsEquivalentTo, the
    ''' difference list, TransferDataToExternalObjects and TransientInitiationStatus each walk the
    ''' same list, so a new field has to be added to all six.
    ''' </summary>
    Friend ByPassAFTArrowSteady As Boolean
    ''' <summary>
    ''' Typed with the ToleranceType enum nested in this class, while the other tolerance-type
    ''' fields use SolverGasTranSettings.ToleranceType. TransientInitiationStatus compares it
    ''' against the nested enum's EitherAbsoluteOrRelative.
    ''' </summary>
    Friend AllowedMismatchVel_TolType As ToleranceType
    Friend AllowedMismatchVel_AbsoluteUnits As String
    Friend AllowedMismatchPress_IsUsed As Boolean
    Friend AllowedMismatchPress_TolType As SolverGasTranSettings.ToleranceType
    ''' <summary>
    ''' Absolute and Relative fields are Doubles compared with exact equality everywhere in this
    ''' class. A value that differs only in the last bit therefore counts as changed and as
    ''' non-default.
    ''' </summary>
    Friend AllowedMismatchPress_Absolute As Double
    Friend AllowedMismatchPress_Relative As Double
    Friend AllowedMismatchPress_AbsoluteUnits As String
    Friend AllowedMismatchTemp_IsUsed As Boolean
    Friend AllowedMismatchTemp_TolType As SolverGasTranSettings.ToleranceType
    Friend AllowedMismatchTemp_Absolute As Double
    Friend AllowedMismatchTemp_Relative As Double
    Friend AllowedMismatchTemp_AbsoluteUnits As String
    Friend BlockTolPress_IsUsed As Boolean
    Friend BlockTolPress_TolType As SolverGasTranSettings.ToleranceType
    Friend BlockTolPress_Absolute As Double
    Friend BlockTolPress_Relative As Double
    Friend BlockTolPress_AbsoluteUnits As String
    Friend BlockTolVel_TolType As SolverGasTranSettings.ToleranceType
    Friend BlockTolTemp_IsUsed As Boolean
    Friend BlockTolTemp_TolType As SolverGasTranSettings.ToleranceType
    Friend BlockTolTemp_Absolute As Double
    Friend BlockTolTemp_Relative As Double
    Friend BlockTolTemp_AbsoluteUnits As String
    ''' <summary>
    ''' Chooses between the ArrowSteady and MOCTransient modes. TransferDataToExternalObjects also
    ''' uses it to set FORMMDI.AnalysisType, and DurationStatus in turn reads FORMMDI.AnalysisType.
    ''' </summary>
    Friend SimulationMode As SolverGasTranSettings.SimulationModeEnum
    Friend UseSettlingCriteria As Boolean

    ''' <summary>
    ''' TransientInitiationStatus requires both this and UseSettlingCriteria to be True before the
    ''' section can count as OptionalDefault.
    ''' </summary>
    Friend HaltOnExcessiveSteadyToSettledChanges As Boolean
    Friend SteadyToSettledWarnTolAbsolute As Double
    Friend SteadyToSettledWarnTolerance As Double
    ''' <summary>
    ''' The settling tolerances and counts are judged against literal defaults in
    ''' TransientInitiationStatus: SettleToleranceAbsolute 10.0, SettleToleranceRelative 0.002,
    ''' MaximumSettlingIterations 10, NumberOfSettlingSteps 100,
    ''' SuccessiveSettlingIterationsRequired 2, units "feet/sec".
    ''' </summary>
    Friend SettleToleranceAbsolute As Double
    Friend SettleToleranceRelative As Double
    Friend MaximumSettlingIterations As Integer
    Friend NumberOfSettlingSteps As Integer
    Friend SuccessiveSettlingIterationsRequired As Integer
    Friend SettleToleranceAbsoluteUnits As String

#End Region
    ''' <summary>
    ''' Loads the instance from the globals. Times and units come from
    ''' ComponentData.TransientControl, and gp gets a copy of that same record through its own
    ''' CopyMeFrom. Every solver-initiation field comes from ComponentData.GasTranSettings, and
    ''' SimulationMode is read from it last.
    ''' </summary>
    Sub New()
        Dim tempGasTranSettings As SolverGasTranSettings
        'Transient Control Interface
        gp.CopyMeFrom(ComponentData.TransientControl)
        With ComponentData.TransientControl
            StartTime = .StartTime
            StopTime = .StopTime
            TimeUnits = .TimeUnits
        End With

        'Advanced Settings - Transient Solver Settings
        tempGasTranSettings = ComponentData.GasTranSettings
        With tempGasTranSettings
            DisableTransientJunctionBehavior = .DisableTransientJunctionBehavior
            ByPassAFTArrowSteady = .ByPassAFTArrowSteady
            AllowedMismatchVel_TolType = .AllowedMismatchVel_TolType
            AllowedMismatchVel_AbsoluteUnits = .AllowedMismatchVel_AbsoluteUnits
            AllowedMismatchPress_IsUsed = .AllowedMismatchPress_IsUsed
            AllowedMismatchPress_TolType = .AllowedMismatchPress_TolType
            AllowedMismatchPress_Absolute = .AllowedMismatchPress_Absolute
            AllowedMismatchPress_Relative = .AllowedMismatchPress_Relative
            AllowedMismatchPress_AbsoluteUnits = .AllowedMismatchPress_AbsoluteUnits
            AllowedMismatchTemp_IsUsed = .AllowedMismatchTemp_IsUsed
            AllowedMismatchTemp_TolType = .AllowedMismatchTemp_TolType
            AllowedMismatchTemp_Absolute = .AllowedMismatchTemp_Absolute
            AllowedMismatchTemp_Relative = .AllowedMismatchTemp_Relative
            AllowedMismatchTemp_AbsoluteUnits = .AllowedMismatchTemp_AbsoluteUnits
            BlockTolPress_IsUsed = .BlockTolPress_IsUsed
            BlockTolPress_TolType = .BlockTolPress_TolType
            BlockTolPress_Absolute = .BlockTolPress_Absolute
            BlockTolPress_Relative = .BlockTolPress_Relative
            BlockTolPress_AbsoluteUnits = .BlockTolPress_AbsoluteUnits
            BlockTolVel_TolType = .BlockTolVel_TolType
            BlockTolTemp_IsUsed = .BlockTolTemp_IsUsed
            BlockTolTemp_TolType = .BlockTolTemp_TolType
            BlockTolTemp_Absolute = .BlockTolTemp_Absolute
            BlockTolTemp_Relative = .BlockTolTemp_Relative
            BlockTolTemp_AbsoluteUnits = .BlockTolTemp_AbsoluteUnits
            UseSettlingCriteria = .UseSettlingCriteria
            HaltOnExcessiveSteadyToSettledChanges = .HaltOnExcessiveSteadyToSettledChanges
            SteadyToSettledWarnTolAbsolute = .SteadyToSettledWarnTolAbsolute
            SteadyToSettledWarnTolerance = .SteadyToSettledWarnTolerance
            SettleToleranceAbsolute = .SettleToleranceAbsolute
            SettleToleranceRelative = .SettleToleranceRelative
            MaximumSettlingIterations = .MaximumSettlingIterations
            NumberOfSettlingSteps = .NumberOfSettlingSteps
            SuccessiveSettlingIterationsRequired = .SuccessiveSettlingIterationsRequired
            SettleToleranceAbsoluteUnits = .SettleToleranceAbsoluteUnits
        End With
        ' Reads ComponentData.GasTranSettings directly rather than through tempGasTranSettings.
        ' The result is the same field of the same global record.
        SimulationMode = ComponentData.GasTranSettings.SimulationMode
    End Sub

#Region "Interface Functions"
    ''' <summary>
    ''' Copies every flat field from another TransientData whatever SubSection is given. gp is not
    ''' copied, so the cavitation, friction and checkpoint values of this instance stay as they
    ''' were. Input that is Nothing or not a TransientData is ignored, and nothing changes.
    ''' </summary>
    Friend Overrides Sub CopyMeFrom(ByVal TransientDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)

        ' TryCast yields Nothing for a DataSection of another type, which the next test turns into
        ' a silent no-op.
        Dim TData As TransientData = TryCast(TransientDataIn, TransientData)

        If TData IsNot Nothing Then

            With TData

                'Transient Control Interface
                StartTime = .StartTime
                StopTime = .StopTime
                TimeUnits = .TimeUnits
                ' SimulationMode is copied here with the duration fields, matching the
                ' SimulationDuration grouping used by IsEquivalentTo.
                SimulationMode = .SimulationMode

                'Advanced Settings - Transient Solver Settings
                DisableTransientJunctionBehavior = .DisableTransientJunctionBehavior
                ByPassAFTArrowSteady = .ByPassAFTArrowSteady
                AllowedMismatchVel_TolType = .AllowedMismatchVel_TolType
                AllowedMismatchVel_AbsoluteUnits = .AllowedMismatchVel_AbsoluteUnits
                AllowedMismatchPress_IsUsed = .AllowedMismatchPress_IsUsed
                AllowedMismatchPress_TolType = .AllowedMismatchPress_TolType
                AllowedMismatchPress_Absolute = .AllowedMismatchPress_Absolute
                AllowedMismatchPress_Relative = .AllowedMismatchPress_Relative
                AllowedMismatchPress_AbsoluteUnits = .AllowedMismatchPress_AbsoluteUnits
                AllowedMismatchTemp_IsUsed = .AllowedMismatchTemp_IsUsed
                AllowedMismatchTemp_TolType = .AllowedMismatchTemp_TolType
                AllowedMismatchTemp_Absolute = .AllowedMismatchTemp_Absolute
                AllowedMismatchTemp_Relative = .AllowedMismatchTemp_Relative
                AllowedMismatchTemp_AbsoluteUnits = .AllowedMismatchTemp_AbsoluteUnits
                BlockTolPress_IsUsed = .BlockTolPress_IsUsed
                BlockTolPress_TolType = .BlockTolPress_TolType
                BlockTolPress_Absolute = .BlockTolPress_Absolute
                BlockTolPress_Relative = .BlockTolPress_Relative
                BlockTolPress_AbsoluteUnits = .BlockTolPress_AbsoluteUnits
                BlockTolVel_TolType = .BlockTolVel_TolType
                BlockTolTemp_IsUsed = .BlockTolTemp_IsUsed
                BlockTolTemp_TolType = .BlockTolTemp_TolType
                BlockTolTemp_Absolute = .BlockTolTemp_Absolute
                BlockTolTemp_Relative = .BlockTolTemp_Relative
                BlockTolTemp_AbsoluteUnits = .BlockTolTemp_AbsoluteUnits
                UseSettlingCriteria = .UseSettlingCriteria
                HaltOnExcessiveSteadyToSettledChanges = .HaltOnExcessiveSteadyToSettledChanges
                SteadyToSettledWarnTolAbsolute = .SteadyToSettledWarnTolAbsolute
                SteadyToSettledWarnTolerance = .SteadyToSettledWarnTolerance
                SettleToleranceAbsolute = .SettleToleranceAbsolute
                SettleToleranceRelative = .SettleToleranceRelative
                MaximumSettlingIterations = .MaximumSettlingIterations
                NumberOfSettlingSteps = .NumberOfSettlingSteps
                SuccessiveSettlingIterationsRequired = .SuccessiveSettlingIterationsRequired
                SettleToleranceAbsoluteUnits = .SettleToleranceAbsoluteUnits

            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when every field of the requested Section matches, stopping at the first
    ''' mismatch. For ALL_SECTIONS_IN_GROUP every block below runs in turn. A null or foreign-typed
    ''' argument returns False, even for a Section this class does not check. A Section not named
    ''' below falls through every block and returns True.
    ''' </summary>
    Friend Overrides Function IsEquivalentTo(ByVal TransientDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
        ' b holds each single comparison. Any False returns at once, so reaching the end means
        ' every comparison in the selected blocks held.
        Dim b As Boolean = True

        Dim TData As TransientData = TryCast(TransientDataIn, TransientData)

        If TData IsNot Nothing Then

            With TData

                ' The duration block compares SimulationMode as well as the times and units. A
                ' switch between steady and transient therefore shows up under SimulationDuration.
                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or _
                    SubSection = Section.SimulationDuration Then
                    b = (Me.StartTime = .StartTime)
                    If Not b Then Return False
                    b = (Me.StopTime = .StopTime)
                    If Not b Then Return False
                    b = (Me.TimeUnits = .TimeUnits)
                    If Not b Then Return False
                    b = (Me.SimulationMode = .SimulationMode)
                    If Not b Then Return False
                End If

                ' Cavitation values are read from gp on both sides. The reference-pressure
                ' comparison goes through VoidReferenceString, which is "N/A" unless
                ' CavitationModel is 2. Two instances with other models therefore match even if
                ' their stored reference pressures differ.
                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Cavitation Then
                    b = (.gp.CavitationModel = Me.gp.CavitationModel)
                    If Not b Then Return False
                    b = (.gp.PSI = Me.gp.PSI)
                    If Not b Then Return False
                    b = (.gp.VoidFraction = Me.gp.VoidFraction)
                    If Not b Then Return False
                    ' VoidReferenceString is a private function, but VB lets a class call it on
                    ' another instance of the same class, here TData.
                    b = (.VoidReferenceString = Me.VoidReferenceString)
                    If Not b Then Return False
                End If

                ' Compares the raw enum value, while GetMyDifferencesListRelativeTo compares the
                ' display text from FrictionModelString.
                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientFriction Then
                    b = (.gp.TransientFrictionModel = Me.gp.TransientFrictionModel)
                    If Not b Then Return False
                End If

                ' Checks all eleven checkpoint settings in gp, the same set that
                ' TransientCheckpointStatus tests against the loaded defaults.
                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientCheckpoint Then
                    b = (.gp.CheckpointCreateAtPeriodicStepOpt = Me.gp.CheckpointCreateAtPeriodicStepOpt)
                    If Not b Then Return False
                    b = (.gp.CheckpointCreateAtStepOpt = Me.gp.CheckpointCreateAtStepOpt)
                    If Not b Then Return False
                    b = (.gp.CheckpointCreateAtTimeOpt = Me.gp.CheckpointCreateAtTimeOpt)
                    If Not b Then Return False
                    b = (.gp.CheckpointCreateForFinalStepsOpt = Me.gp.CheckpointCreateForFinalStepsOpt)
                    If Not b Then Return False
                    b = (.gp.CheckpointOnErrorFileLimit = Me.gp.CheckpointOnErrorFileLimit)
                    If Not b Then Return False
                    b = (.gp.CheckpointSpecifiedFinalStepCount = Me.gp.CheckpointSpecifiedFinalStepCount)
                    If Not b Then Return False
                    b = (.gp.CheckpointSpecifiedStep = Me.gp.CheckpointSpecifiedStep)
                    If Not b Then Return False
                    b = (.gp.CheckpointSpecifiedStepInterval = Me.gp.CheckpointSpecifiedStepInterval)
                    If Not b Then Return False
                    b = (.gp.CheckpointSpecifiedTime = Me.gp.CheckpointSpecifiedTime)
                    If Not b Then Return False
                    b = (.gp.CheckpointSpecifiedTimeUnits = Me.gp.CheckpointSpecifiedTimeUnits)
                    If Not b Then Return False
                    b = (.gp.CheckpointWriteAtEndOfRun = Me.gp.CheckpointWriteAtEndOfRun)
                    If Not b Then Return False
                End If


                ' Covers every solver-initiation field, including UseSettlingCriteria and
                ' HaltOnExcessiveSteadyToSettledChanges, which the difference list reports on
                ' separate lines.
                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverInitiation Then
                    b = (Me.DisableTransientJunctionBehavior = .DisableTransientJunctionBehavior)
                    If Not b Then Return False
                    b = (Me.ByPassAFTArrowSteady = .ByPassAFTArrowSteady)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchVel_TolType = .AllowedMismatchVel_TolType)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchVel_AbsoluteUnits = .AllowedMismatchVel_AbsoluteUnits)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchPress_IsUsed = .AllowedMismatchPress_IsUsed)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchPress_TolType = .AllowedMismatchPress_TolType)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchPress_Absolute = .AllowedMismatchPress_Absolute)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchPress_Relative = .AllowedMismatchPress_Relative)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchPress_AbsoluteUnits = .AllowedMismatchPress_AbsoluteUnits)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchTemp_IsUsed = .AllowedMismatchTemp_IsUsed)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchTemp_TolType = .AllowedMismatchTemp_TolType)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchTemp_Absolute = .AllowedMismatchTemp_Absolute)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchTemp_Relative = .AllowedMismatchTemp_Relative)
                    If Not b Then Return False
                    b = (Me.AllowedMismatchTemp_AbsoluteUnits = .AllowedMismatchTemp_AbsoluteUnits)
                    If Not b Then Return False
                    b = (Me.BlockTolPress_IsUsed = .BlockTolPress_IsUsed)
                    If Not b Then Return False
                    b = (Me.BlockTolPress_TolType = .BlockTolPress_TolType)
                    If Not b Then Return False
                    b = (Me.BlockTolPress_Absolute = .BlockTolPress_Absolute)
                    If Not b Then Return False
                    b = (Me.BlockTolPress_Relative = .BlockTolPress_Relative)
                    If Not b Then Return False
                    b = (Me.BlockTolPress_AbsoluteUnits = .BlockTolPress_AbsoluteUnits)
                    If Not b Then Return False
                    b = (Me.BlockTolVel_TolType = .BlockTolVel_TolType)
                    If Not b Then Return False
                    b = (Me.BlockTolTemp_IsUsed = .BlockTolTemp_IsUsed)
                    If Not b Then Return False
                    b = (Me.BlockTolTemp_TolType = .BlockTolTemp_TolType)
                    If Not b Then Return False
                    b = (Me.BlockTolTemp_Absolute = .BlockTolTemp_Absolute)
                    If Not b Then Return False
                    b = (Me.BlockTolTemp_Relative = .BlockTolTemp_Relative)
                    If Not b Then Return False
                    b = (Me.BlockTolTemp_AbsoluteUnits = .BlockTolTemp_AbsoluteUnits)
                    If Not b Then Return False
                    b = (Me.UseSettlingCriteria = .UseSettlingCriteria)
                    If Not b Then Return False
                    b = (Me.HaltOnExcessiveSteadyToSettledChanges = .HaltOnExcessiveSteadyToSettledChanges)
                    If Not b Then Return False
                    b = (Me.SteadyToSettledWarnTolAbsolute = .SteadyToSettledWarnTolAbsolute)
                    If Not b Then Return False
                    b = (Me.SteadyToSettledWarnTolerance = .SteadyToSettledWarnTolerance)
                    If Not b Then Return False
                    b = (Me.SettleToleranceAbsolute = .SettleToleranceAbsolute)
                    If Not b Then Return False
                    b = (Me.SettleToleranceRelative = .SettleToleranceRelative)
                    If Not b Then Return False
                    b = (Me.MaximumSettlingIterations = .MaximumSettlingIterations)
                    If Not b Then Return False
                    b = (Me.NumberOfSettlingSteps = .NumberOfSettlingSteps)
                    If Not b Then Return False
                    b = (Me.SuccessiveSettlingIterationsRequired = .SuccessiveSettlingIterationsRequired)
                    If Not b Then Return False
                    b = (Me.SettleToleranceAbsoluteUnits = .SettleToleranceAbsoluteUnits)
                    If Not b Then Return False

                End If

            End With

        Else
            ' Reached only when the argument is not a TransientData.
            Return False
        End If

        ' Reached when all comparisons in the selected blocks matched, or no block applied to
        ' SubSection.
        Return True

    End Function

    ''' <summary>
    ''' Builds readable lines describing how TData differs from this instance for the requested
    ''' Section. Each call to GetDifferenceStringForInput passes a label, then TData's value, then
    ''' this instance's value. Nothing is added for a null or foreign-typed argument, so the result
    ''' is an empty StringBuilder, never Nothing.
    ''' </summary>
    Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal TransientDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As System.Text.StringBuilder
        Dim mysb As New System.Text.StringBuilder
        Dim TData As TransientData = TryCast(TransientDataIn, TransientData)

        If TData IsNot Nothing Then
            With TData

                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.SimulationDuration Then
                    ' A units change alone also reports Start Time, because the same number in
                    ' other units is a different time. The line shows StartTime.ToString without
                    ' units, while Stop Time below uses StopTimeString, which appends them.
                    If Not (Me.StartTime = .StartTime) Or Not (Me.TimeUnits = .TimeUnits) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Start Time", .StartTime.ToString, Me.StartTime.ToString))
                    End If
                    ' StopTimeString prints -1 as "Undefined (units)". For example, StopTime 5
                    ' against -1 with the same units lists "5 units" against "Undefined (units)".
                    If Not (Me.StopTime = .StopTime) Or Not (Me.TimeUnits = .TimeUnits) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Stop Time", .StopTimeString, Me.StopTimeString))
                    End If
                    ' GetSimulationModeText runs on each side, so each label reflects that
                    ' instance's own SimulationMode.
                    If Not (Me.SimulationMode = .SimulationMode) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Simulation Mode", .GetSimulationModeText, Me.GetSimulationModeText))
                    End If
                End If

                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Cavitation Then

                    If Not (.gp.CavitationModel = Me.gp.CavitationModel) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Cavitation Model", .CavitationModelString, Me.CavitationModelString))
                    End If
                    If Not (.gp.PSI = Me.gp.PSI) Then
                        ' PSI and VoidFraction are passed as raw values from gp, unlike the model
                        ' and reference pressure, which go through their text helpers.
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("PSI", .gp.PSI, Me.gp.PSI))
                    End If
                    If Not (.gp.VoidFraction = Me.gp.VoidFraction) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Initial Void Fraction", .gp.VoidFraction, Me.gp.VoidFraction))
                    End If
                    ' Equal "N/A" strings produce no line, so reference-pressure edits under
                    ' models other than 2 are never listed.
                    If Not (.VoidReferenceString = Me.VoidReferenceString) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Void Fraction Reference Pressure", .VoidReferenceString, Me.VoidReferenceString))
                    End If
                End If

                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientFriction Then
                    ' Compared through the display text, so only models that FrictionModelString
                    ' names are told apart by their text.
                    If Not (.FrictionModelString = Me.FrictionModelString) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Pipe Friction During Simulation", .FrictionModelString, Me.FrictionModelString))
                    End If
                End If

                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientCheckpoint Then
                    If Not (.gp.CheckpointCreateAtPeriodicStepOpt = Me.gp.CheckpointCreateAtPeriodicStepOpt) Then
                        ' Each checkpoint option flag passes through ComponentData.Text before
                        ' reaching the difference line. The counts, step, time, units and
                        ' end-of-run values are passed as they are.
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create every'", ComponentData.Text(.gp.CheckpointCreateAtPeriodicStepOpt), ComponentData.Text(Me.gp.CheckpointCreateAtPeriodicStepOpt)))
                    End If
                    If Not (.gp.CheckpointCreateAtStepOpt = Me.gp.CheckpointCreateAtStepOpt) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create at time step'", ComponentData.Text(.gp.CheckpointCreateAtStepOpt), ComponentData.Text(Me.gp.CheckpointCreateAtStepOpt)))
                    End If
                    If Not (.gp.CheckpointCreateAtTimeOpt = Me.gp.CheckpointCreateAtTimeOpt) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create at time'", ComponentData.Text(.gp.CheckpointCreateAtTimeOpt), ComponentData.Text(Me.gp.CheckpointCreateAtTimeOpt)))
                    End If
                    If Not (.gp.CheckpointCreateForFinalStepsOpt = Me.gp.CheckpointCreateForFinalStepsOpt) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create for final'", ComponentData.Text(.gp.CheckpointCreateForFinalStepsOpt), ComponentData.Text(Me.gp.CheckpointCreateForFinalStepsOpt)))
                    End If
                    If Not (.gp.CheckpointOnErrorFileLimit = Me.gp.CheckpointOnErrorFileLimit) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'File count limit'", .gp.CheckpointOnErrorFileLimit, Me.gp.CheckpointOnErrorFileLimit))
                    End If
                    If Not (.gp.CheckpointSpecifiedFinalStepCount = Me.gp.CheckpointSpecifiedFinalStepCount) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create for the final _ time steps' value", .gp.CheckpointSpecifiedFinalStepCount, Me.gp.CheckpointSpecifiedFinalStepCount))
                    End If
                    If Not (.gp.CheckpointSpecifiedStep = Me.gp.CheckpointSpecifiedStep) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create at time step' value", .gp.CheckpointSpecifiedStep, Me.gp.CheckpointSpecifiedStep))
                    End If
                    If Not (.gp.CheckpointSpecifiedStepInterval = Me.gp.CheckpointSpecifiedStepInterval) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create every' value", .gp.CheckpointSpecifiedStepInterval, Me.gp.CheckpointSpecifiedStepInterval))
                    End If
                    If Not (.gp.CheckpointSpecifiedTime = Me.gp.CheckpointSpecifiedTime) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create at time' value", .gp.CheckpointSpecifiedTime, Me.gp.CheckpointSpecifiedTime))
                    End If
                    If Not (.gp.CheckpointSpecifiedTimeUnits = Me.gp.CheckpointSpecifiedTimeUnits) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Create at time' units", .gp.CheckpointSpecifiedTimeUnits, Me.gp.CheckpointSpecifiedTimeUnits))
                    End If
                    If Not (.gp.CheckpointWriteAtEndOfRun = Me.gp.CheckpointWriteAtEndOfRun) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Checkpoint 'Write a checkpoint file at the end of the transient run'", .gp.CheckpointWriteAtEndOfRun, Me.gp.CheckpointWriteAtEndOfRun))
                    End If
                End If

                ' Only the two user-facing settling switches get lines of their own. Every other
                ' solver-initiation field only sets bAdvanced.
                If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverInitiation Then

                    ' UseSettlingCriteria and HaltOnExcessiveSteadyToSettledChanges are left out
                    ' of the bAdvanced checks below, so a change to them gives its own line
                    ' without adding "Advanced Settings changed".
                    If Not (Me.UseSettlingCriteria = .UseSettlingCriteria) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Delay start of transient simulation until artificial transients resolved", .UseSettlingCriteria, Me.UseSettlingCriteria))
                    End If
                    If Not (Me.HaltOnExcessiveSteadyToSettledChanges = .HaltOnExcessiveSteadyToSettledChanges) Then
                        mysb.AppendLine(DataSection.GetDifferenceStringForInput("Do not proceed to the transient simulation if mismatch is greater than allowed", .HaltOnExcessiveSteadyToSettledChanges, Me.HaltOnExcessiveSteadyToSettledChanges))
                    End If
                    ' Any number of differing advanced fields collapse into one summary line.
                    ' Three changed tolerances still yield a single "Advanced Settings changed".
                    Dim bAdvanced As Boolean = False
                    If Not (Me.DisableTransientJunctionBehavior = .DisableTransientJunctionBehavior) Then bAdvanced = True
                    If Not (Me.ByPassAFTArrowSteady = .ByPassAFTArrowSteady) Then bAdvanced = True
                    If Not (Me.AllowedMismatchVel_TolType = .AllowedMismatchVel_TolType) Then bAdvanced = True
                    If Not (Me.AllowedMismatchVel_AbsoluteUnits = .AllowedMismatchVel_AbsoluteUnits) Then bAdvanced = True
                    If Not (Me.AllowedMismatchPress_IsUsed = .AllowedMismatchPress_IsUsed) Then bAdvanced = True
                    If Not (Me.AllowedMismatchPress_TolType = .AllowedMismatchPress_TolType) Then bAdvanced = True
                    If Not (Me.AllowedMismatchPress_Absolute = .AllowedMismatchPress_Absolute) Then bAdvanced = True
                    If Not (Me.AllowedMismatchPress_Relative = .AllowedMismatchPress_Relative) Then bAdvanced = True
                    If Not (Me.AllowedMismatchPress_AbsoluteUnits = .AllowedMismatchPress_AbsoluteUnits) Then bAdvanced = True
                    If Not (Me.AllowedMismatchTemp_IsUsed = .AllowedMismatchTemp_IsUsed) Then bAdvanced = True
                    If Not (Me.AllowedMismatchTemp_TolType = .AllowedMismatchTemp_TolType) Then bAdvanced = True
                    If Not (Me.AllowedMismatchTemp_Absolute = .AllowedMismatchTemp_Absolute) Then bAdvanced = True
                    If Not (Me.AllowedMismatchTemp_Relative = .AllowedMismatchTemp_Relative) Then bAdvanced = True
                    If Not (Me.AllowedMismatchTemp_AbsoluteUnits = .AllowedMismatchTemp_AbsoluteUnits) Then bAdvanced = True
                    If Not (Me.BlockTolPress_IsUsed = .BlockTolPress_IsUsed) Then bAdvanced = True
                    If Not (Me.BlockTolPress_TolType = .BlockTolPress_TolType) Then bAdvanced = True
                    If Not (Me.BlockTolPress_Absolute = .BlockTolPress_Absolute) Then bAdvanced = True
                    If Not (Me.BlockTolPress_Relative = .BlockTolPress_Relative) Then bAdvanced = True
                    If Not (Me.BlockTolPress_AbsoluteUnits = .BlockTolPress_AbsoluteUnits) Then bAdvanced = True
                    If Not (Me.BlockTolVel_TolType = .BlockTolVel_TolType) Then bAdvanced = True
                    If Not (Me.BlockTolTemp_IsUsed = .BlockTolTemp_IsUsed) Then bAdvanced = True
                    If Not (Me.BlockTolTemp_TolType = .BlockTolTemp_TolType) Then bAdvanced = True
                    If Not (Me.BlockTolTemp_Absolute = .BlockTolTemp_Absolute) Then bAdvanced = True
                    If Not (Me.BlockTolTemp_Relative = .BlockTolTemp_Relative) Then bAdvanced = True
                    If Not (Me.BlockTolTemp_AbsoluteUnits = .BlockTolTemp_AbsoluteUnits) Then bAdvanced = True
                    If Not (Me.SteadyToSettledWarnTolAbsolute = .SteadyToSettledWarnTolAbsolute) Then bAdvanced = True
                    If Not (Me.SteadyToSettledWarnTolerance = .SteadyToSettledWarnTolerance) Then bAdvanced = True
                    If Not (Me.SettleToleranceAbsolute = .SettleToleranceAbsolute) Then bAdvanced = True
                    If Not (Me.SettleToleranceRelative = .SettleToleranceRelative) Then bAdvanced = True
                    If Not (Me.MaximumSettlingIterations = .MaximumSettlingIterations) Then bAdvanced = True
                    If Not (Me.NumberOfSettlingSteps = .NumberOfSettlingSteps) Then bAdvanced = True
                    If Not (Me.SuccessiveSettlingIterationsRequired = .SuccessiveSettlingIterationsRequired) Then bAdvanced = True
                    If Not (Me.SettleToleranceAbsoluteUnits = .SettleToleranceAbsoluteUnits) Then bAdvanced = True
                    ' Appended at most once, after the two individual settling lines.
                    If bAdvanced Then
                        mysb.AppendLine("Advanced Settings changed")
                    End If
                End If

            End With
        End If

        ' When there is any content, a leading newline separates the list from whatever the caller
        ' puts before it. An empty result stays at length zero, so a caller can test Length to see
        ' if anything differs.
        If mysb.Length > 0 Then
            mysb.Insert(0, vbNewLine)
        End If
        Return mysb

    End Function

#Region "For clean printing of data"
    Private Function TimeSimulationText() As String
    End Function
    ''' <summary>
    ''' Reads gp.DifferenceMethod: 0 gives "Forward Difference" and any other value gives "Central
    ''' Difference".
    ''' </summary>
    Private Function DifferenceMethodString() As String
        If gp.DifferenceMethod = 0 Then
            Return "Forward Difference"
        Else
            Return "Central Difference"
        End If
    End Function
    ''' <summary>
    ''' -1.0 is the stop-time value that DurationStatus also treats as undefined. For example,
    ''' StopTime 5 with TimeUnits "s" gives "5 s", and -1 with the same units gives "Undefined (s)".
    ''' </summary>
    Private Function StopTimeString() As String
        If StopTime = -1.0 Then
            Return "Undefined (" & TimeUnits & ")"
        Else
            Return StopTime.ToString & " " & TimeUnits
        End If
    End Function
    ''' <summary>
    ''' Only gp.CavitationModel 2 uses the void fraction reference pressure. Then the text is the
    ''' pressure and its units joined by a space. Every other model gives "N/A", which is what the
    ''' equality and difference checks compare.
    ''' </summary>
    Private Function VoidReferenceString() As String
        If gp.CavitationModel = 2 Then
            Return gp.VoidFractionReferencePressure & " " & gp.VoidFractionReferencePressureUnits
        Else
            Return "N/A"
        End If
    End Function
    ''' <summary>
    ''' Maps gp.CavitationModel 0, 1 and 2 to the labels the difference list shows. CavitationStatus
    ''' uses the same three codes.
    ''' </summary>
    Private Function CavitationModelString() As String
        Dim ReturnString As String
        Select Case gp.CavitationModel
            Case 0
                ReturnString = "None"
            Case 1
                ReturnString = "Discrete Vapor Cavity Model"
            Case 2
                ReturnString = "Discrete Gas Cavity Model"
        End Select
        Return ReturnString
    End Function
    ''' <summary>
    ''' Maps the three transientFrictionModelEnum values to the labels compared and shown by
    ''' GetMyDifferencesListRelativeTo.
    ''' </summary>
    Private Function FrictionModelString() As String
        Dim Returnstring As String

        Select Case gp.TransientFrictionModel
            Case transientFrictionModelEnum.FixedSteady
                Returnstring = "Constant"
            Case transientFrictionModelEnum.TV_Simple
                Returnstring = "Time Varying (Simple)"
            Case transientFrictionModelEnum.TV_Brunone
                Returnstring = "Time Varying (Advanced - Unsteady Brunone)"
        End Select

        Return Returnstring

    End Function
    ''' <summary>
    ''' Returns the label for ArrowSteady or MOCTransient, used as both values of the "Simulation
    ''' Mode" difference line.
    ''' </summary>
    Private Function GetSimulationModeText()
        Dim ReturnStr As String
        Select Case SimulationMode
            Case SolverGasTranSettings.SimulationModeEnum.ArrowSteady
                ReturnStr = "Arrow Steady"
            Case SolverGasTranSettings.SimulationModeEnum.MOCTransient
                ReturnStr = "Transient"
        End Select
        Return ReturnStr
    End Function

#End Region

    ''' <summary>
    ''' Writes this instance back to the globals. Times, units and SimulationMode are always
    ''' written, whatever SubSection is, and FORMMDI.AnalysisType is updated from the mode. The
    ''' solver-initiation fields are written only for ALL_SECTIONS_IN_GROUP or
    ''' TransientSolverInitiation. gp is not written back.
    ''' </summary>
    Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)

        With ComponentData.TransientControl
            .StartTime = Me.StartTime
            ' The seconds values are the stored numbers times the factor from Convert_To_seconds
            ' for TimeUnits. For example, a factor of 60 and StartTime 2 give StartTimeSeconds
            ' 120. An undefined StopTime of -1 becomes -60 with that factor, so the -1 marker
            ' survives only in StopTime itself.
            .StartTimeSeconds = Me.StartTime * Units_Mod.Convert_To_seconds(Me.TimeUnits)
            .StopTime = Me.StopTime
            .StopTimeSeconds = Me.StopTime * Units_Mod.Convert_To_seconds(Me.TimeUnits)
            .TimeUnits = Me.TimeUnits
        End With

        With ComponentData.GasTranSettings
            .SimulationMode = Me.SimulationMode

            'Must set this in order to calc node flows correctly.
            Select Case Me.SimulationMode
                Case SolverGasTranSettings.SimulationModeEnum.ArrowSteady
                    FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady
                Case SolverGasTranSettings.SimulationModeEnum.MOCTransient
                    FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH
            End Select

            ' Same field list as the constructor reads, in the opposite direction, so loading and
            ' then transferring with no edits leaves GasTranSettings with the values it had.
            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverInitiation Then
                .DisableTransientJunctionBehavior = Me.DisableTransientJunctionBehavior

                .ByPassAFTArrowSteady = Me.ByPassAFTArrowSteady
                .AllowedMismatchVel_TolType = Me.AllowedMismatchVel_TolType
                .AllowedMismatchVel_AbsoluteUnits = Me.AllowedMismatchVel_AbsoluteUnits
                .AllowedMismatchPress_IsUsed = Me.AllowedMismatchPress_IsUsed
                .AllowedMismatchPress_TolType = Me.AllowedMismatchPress_TolType
                .AllowedMismatchPress_Absolute = Me.AllowedMismatchPress_Absolute
                .AllowedMismatchPress_Relative = Me.AllowedMismatchPress_Relative
                .AllowedMismatchPress_AbsoluteUnits = Me.AllowedMismatchPress_AbsoluteUnits
                .AllowedMismatchTemp_IsUsed = Me.AllowedMismatchTemp_IsUsed
                .AllowedMismatchTemp_TolType = Me.AllowedMismatchTemp_TolType
                .AllowedMismatchTemp_Absolute = Me.AllowedMismatchTemp_Absolute
                .AllowedMismatchTemp_Relative = Me.AllowedMismatchTemp_Relative
                .AllowedMismatchTemp_AbsoluteUnits = Me.AllowedMismatchTemp_AbsoluteUnits
                .BlockTolPress_IsUsed = Me.BlockTolPress_IsUsed
                .BlockTolPress_TolType = Me.BlockTolPress_TolType
                .BlockTolPress_Absolute = Me.BlockTolPress_Absolute
                .BlockTolPress_Relative = Me.BlockTolPress_Relative
                .BlockTolPress_AbsoluteUnits = Me.BlockTolPress_AbsoluteUnits
                .BlockTolVel_TolType = Me.BlockTolVel_TolType
                .BlockTolTemp_IsUsed = Me.BlockTolTemp_IsUsed
                .BlockTolTemp_TolType = Me.BlockTolTemp_TolType
                .BlockTolTemp_Absolute = Me.BlockTolTemp_Absolute
                .BlockTolTemp_Relative = Me.BlockTolTemp_Relative
                .BlockTolTemp_AbsoluteUnits = Me.BlockTolTemp_AbsoluteUnits
                .UseSettlingCriteria = Me.UseSettlingCriteria
                .HaltOnExcessiveSteadyToSettledChanges = Me.HaltOnExcessiveSteadyToSettledChanges
                .SteadyToSettledWarnTolAbsolute = Me.SteadyToSettledWarnTolAbsolute
                .SteadyToSettledWarnTolerance = Me.SteadyToSettledWarnTolerance
                .SettleToleranceAbsolute = Me.SettleToleranceAbsolute
                .SettleToleranceRelative = Me.SettleToleranceRelative
                .MaximumSettlingIterations = Me.MaximumSettlingIterations
                .NumberOfSettlingSteps = Me.NumberOfSettlingSteps
                .SuccessiveSettlingIterationsRequired = Me.SuccessiveSettlingIterationsRequired
                .SettleToleranceAbsoluteUnits = Me.SettleToleranceAbsoluteUnits
            End If

        End With

    End Sub


#End Region

    ''' <summary>
    ''' For a single Section, hands off to that section's status helper. For ALL_SECTIONS_IN_GROUP,
    ''' starts at Defined and downgrades to Undefined if any section valid for the app reports a
    ''' status other than zero, OptionalDefault or OptionalUserDefined. A Section value with no case
    ''' returns the default value of Status.
    ''' </summary>
    Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status

        Dim DefaultStateData As New ComponentData.TransientControlStyle
        ComponentData.LoadTransientControlDefaults(DefaultStateData)

        Select Case SubSection
            Case Section.SimulationDuration
                Return DurationStatus()
            Case Section.Cavitation
                Return CavitationStatus()
            Case Section.TransientFriction
                Return FrictionStatus()
            Case Section.TransientSolverInitiation
                Return TransientInitiationStatus()
            Case Section.TransientCheckpoint
                Return TransientCheckpointStatus()
            Case Section.ALL_SECTIONS_IN_GROUP
                Dim TempStatus As Status = CodeBase.AnalysisSetup.Status.Defined
                ' Iterates Section values from SimulationDuration up to the value 21 and skips
                ' those IsAnalysisSetupSectionValidForApp rejects. Each remaining value calls
                ' Status again with that single Section, so the recursion reaches a helper and
                ' never loops back here. A value with no helper yields the default value of
                ' Status, which passes the zero check.
                For ii As Section = Section.SimulationDuration To CType(21, Section) 'loop over this group
                    If GlobalDeclarations.IsAnalysisSetupSectionValidForApp(ii) Then
                        ' Not binds looser than =, so each term reads Not (Status = x). Status(ii)
                        ' is evaluated up to three times per section, and each time recomputes the
                        ' helper. The group stays Defined only while every sub-status is zero,
                        ' OptionalDefault or OptionalUserDefined.
                        If Not Me.Status(ii) = 0 And Not Me.Status(ii) = CodeBase.AnalysisSetup.Status.OptionalDefault And Not Me.Status(ii) = CodeBase.AnalysisSetup.Status.OptionalUserDefined Then TempStatus = CodeBase.AnalysisSetup.Status.Undefined
                    End If
                Next
                Return TempStatus
        End Select

    End Function

    ''' <summary>
    ''' A steady analysis does not use the duration, so it reports OptionalDefault before the times
    ''' are checked. This depends on FORMMDI.AnalysisType, which TransferDataToExternalObjects sets
    ''' from SimulationMode.
    ''' </summary>
    Private Function DurationStatus() As Status
        Dim rv As Boolean = True
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            Return CodeBase.AnalysisSetup.Status.OptionalDefault
        End If

        ' -1 marks an unset time, so either time at -1 makes the duration Undefined.
        If StopTime = -1 Or StartTime = -1 Then rv = False
        ' The stop time must be strictly after the start. For example, start 0 and stop 10 give
        ' Defined, while start 5 and stop 5 give Undefined.
        If StopTime <= StartTime Then rv = False

        Return If(rv, CodeBase.AnalysisSetup.Status.Defined, CodeBase.AnalysisSetup.Status.Undefined)
    End Function

    ''' <summary>
    ''' Grades the cavitation settings in gp by model code. Model 0 gives OptionalUserDefined and
    ''' model 1 gives OptionalDefault. Any other code needs a positive PSI, a positive VoidFraction
    ''' and known reference-pressure units, or the section is Undefined.
    ''' </summary>
    Private Function CavitationStatus() As Status
        With gp
            If .CavitationModel = 0 Then
                Return CodeBase.AnalysisSetup.Status.OptionalUserDefined
            ElseIf .CavitationModel = 1 Then
                Return CodeBase.AnalysisSetup.Status.OptionalDefault
            Else
                ' Written as Not > 0, so zero and negative values both fail. A PSI of 0 makes the
                ' section Undefined.
                If Not .PSI > 0 Then
                    Return CodeBase.AnalysisSetup.Status.Undefined
                ElseIf Not .VoidFraction > 0 Then
                    Return CodeBase.AnalysisSetup.Status.Undefined
                ElseIf Not CommonStrings.UnitsExist(.VoidFractionReferencePressureUnits) Then
                    Return CodeBase.AnalysisSetup.Status.Undefined
                Else
                    Return CodeBase.AnalysisSetup.Status.OptionalUserDefined
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' TV_Simple is the value graded OptionalDefault. Any other friction model is
    ''' OptionalUserDefined, never Undefined.
    ''' </summary>
    Private Function FrictionStatus() As Status
        With gp
            If .TransientFrictionModel = transientFrictionModelEnum.TV_Simple Then
                Return CodeBase.AnalysisSetup.Status.OptionalDefault
            Else
                Return CodeBase.AnalysisSetup.Status.OptionalUserDefined
            End If
        End With
    End Function

    ''' <summary>
    ''' Grades the solver-initiation settings as OptionalDefault only when every field equals the
    ''' literal default in the condition below, and as OptionalUserDefined otherwise. This section
    ''' never reports Undefined.
    ''' </summary>
    Private Function TransientInitiationStatus() As Status

        Dim ReturnStatus As Boolean = True

        ' VB And evaluates every term, with no short-circuit. Floating-point values and unit
        ' strings must match exactly. For example, SettleToleranceRelative 0.003, or "psi" where
        ' "psia" is expected, is enough to make the result OptionalUserDefined. Every IsUsed flag
        ' must be False and both settling switches True.
        If Not DisableTransientJunctionBehavior And
            Not ByPassAFTArrowSteady And
            AllowedMismatchVel_TolType = ToleranceType.EitherAbsoluteOrRelative And
            AllowedMismatchVel_AbsoluteUnits = "feet/sec" And
            AllowedMismatchPress_TolType = SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative And
            AllowedMismatchPress_Absolute = 10.0 And
            AllowedMismatchPress_Relative = 0.1 And
            AllowedMismatchPress_AbsoluteUnits = "psia" And
            AllowedMismatchTemp_TolType = SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative And
            AllowedMismatchTemp_Absolute = 15.0 And
            AllowedMismatchTemp_Relative = 0.1 And
            AllowedMismatchTemp_AbsoluteUnits = "deg. R" And
            BlockTolPress_TolType = SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative And
            BlockTolPress_Absolute = 10.0 And
            BlockTolPress_Relative = 0.1 And
            BlockTolPress_AbsoluteUnits = "psia" And
            BlockTolVel_TolType = SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative And
            BlockTolTemp_TolType = SolverGasTranSettings.ToleranceType.EitherAbsoluteOrRelative And
            BlockTolTemp_Absolute = 15.0 And
            BlockTolTemp_Relative = 0.1 And
            BlockTolTemp_AbsoluteUnits = "deg. R" And
            MaximumSettlingIterations = 10 And
            NumberOfSettlingSteps = 100 And
            SuccessiveSettlingIterationsRequired = 2 And
            SettleToleranceAbsoluteUnits = "feet/sec" And
            UseSettlingCriteria And
            HaltOnExcessiveSteadyToSettledChanges And
            SteadyToSettledWarnTolAbsolute = 25.0 And
            SteadyToSettledWarnTolerance = 0.1 And
            SettleToleranceAbsolute = 10.0 And
            SettleToleranceRelative = 0.002 And
            Not AllowedMismatchPress_IsUsed And
            Not AllowedMismatchTemp_IsUsed And
            Not BlockTolPress_IsUsed And
            Not BlockTolTemp_IsUsed Then

        Else
            ReturnStatus = False
        End If

        ' Applies the settling-switch rule again after the combined test: turning off either
        ' switch forces OptionalUserDefined.
        If Not UseSettlingCriteria Or Not HaltOnExcessiveSteadyToSettledChanges Then ReturnStatus = False

        ' True maps to OptionalDefault and False to OptionalUserDefined.
        Return If(ReturnStatus, CodeBase.AnalysisSetup.Status.OptionalDefault, CodeBase.AnalysisSetup.Status.OptionalUserDefined)

    End Function

    ''' <summary>
    ''' Loads a fresh defaults record on each call through LoadTransientControlDefaults and compares
    ''' gp's eleven checkpoint settings against it.
    ''' </summary>
    Private Function TransientCheckpointStatus() As Status

        Dim DefaultData As New ComponentData.TransientControlStyle
        ComponentData.LoadTransientControlDefaults(DefaultData)

        ' AndAlso stops at the first setting that differs from its default, and any difference
        ' gives OptionalUserDefined.
        If gp.CheckpointCreateAtPeriodicStepOpt = DefaultData.CheckpointCreateAtPeriodicStepOpt AndAlso
            gp.CheckpointCreateAtStepOpt = DefaultData.CheckpointCreateAtStepOpt AndAlso
            gp.CheckpointCreateAtTimeOpt = DefaultData.CheckpointCreateAtTimeOpt AndAlso
            gp.CheckpointCreateForFinalStepsOpt = DefaultData.CheckpointCreateForFinalStepsOpt AndAlso
            gp.CheckpointOnErrorFileLimit = DefaultData.CheckpointOnErrorFileLimit AndAlso
            gp.CheckpointSpecifiedFinalStepCount = DefaultData.CheckpointSpecifiedFinalStepCount AndAlso
            gp.CheckpointSpecifiedStep = DefaultData.CheckpointSpecifiedStep AndAlso
            gp.CheckpointSpecifiedStepInterval = DefaultData.CheckpointSpecifiedStepInterval AndAlso
            gp.CheckpointSpecifiedTime = DefaultData.CheckpointSpecifiedTime AndAlso
            gp.CheckpointSpecifiedTimeUnits = DefaultData.CheckpointSpecifiedTimeUnits AndAlso
            gp.CheckpointWriteAtEndOfRun = DefaultData.CheckpointWriteAtEndOfRun Then

            Return CodeBase.AnalysisSetup.Status.OptionalDefault
        Else
            Return CodeBase.AnalysisSetup.Status.OptionalUserDefined
        End If
    End Function
    ''' <summary>
    ''' Nested enum with implicit values 0 to 3 in declaration order. Only
    ''' AllowedMismatchVel_TolType uses it. The other tolerance-type fields use
    ''' SolverGasTranSettings.ToleranceType.
    ''' </summary>
    Enum ToleranceType
        BothAbsoluteAndRelative
        EitherAbsoluteOrRelative
        AbsoluteOnly
        RelativeOnly
    End Enum
    ''' <summary>
    ''' Reloads gp from ComponentData.TransientControl, the same copy the constructor makes. It is
    ''' the only way after construction to refresh the cavitation, friction and checkpoint values,
    ''' because CopyMeFrom does not copy gp.
    ''' </summary>
    Friend Sub SyncInternalData()
        gp.CopyMeFrom(ComponentData.TransientControl)
    End Sub

End Class
End Namespace
