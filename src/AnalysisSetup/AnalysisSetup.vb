' Holds editable working copies of three groups of analysis setup data, each derived from
' DataSection: the PFA pulse settings, a goal-seek group and the force sets. Each constructor
' takes a snapshot of global state: ComponentData.PFAParameters for the PFA group and
' ForceSetManager for the forces group. Edits then go to that local copy.
' TransferDataToExternalObjects writes the copy back to the global object. CopyMeFrom,
' IsEquivalentTo and GetMyDifferencesListRelativeTo compare or copy two instances of the same
' class. Status reports whether a section counts as defined, and FORMMDI.pfaAccess can turn the
' PFA sections into optional defaults.
Imports System.IO

Namespace AnalysisSetup

    ''' <summary>
    ''' Working copy of the PFA settings. The whole PFAParamsStruct lives in PFAData, alongside a
    ''' few fields that sit outside that struct.
    ''' </summary>
    Friend Class PulsationData
        Inherits DataSection

        'Pulsation Frequncy Analysis Data Fields
        Friend PFAData As ComponentData.PFAParamsStruct

        ''' <summary>
        ''' MinSectionCount and MinDurationSeconds start at -1. CopyMeFrom, IsEquivalentTo and
        ''' TransferDataToExternalObjects never touch them.
        ''' </summary>
        Friend MinSectionCount As Int32
        Friend MinDurationSeconds As Single

        ''' <summary>
        ''' Private copy of the global summary flag. PulseSetupStatus reads it, and a False value
        ''' makes both analysis modes Undefined.
        ''' </summary>
        Friend PulsationSummarySuccessful_xStream As Boolean

        Sub New()
            ' Snapshot of the global PFA parameters. The checks that follow clean up the snapshot
            ' only, not the global struct.
            PFAData.CopyMeFrom(ComponentData.PFAParameters)
            '----------------------------------------------
            'Refresh to handle possible invalid references due to bogus (deleted) nodes
            '----------------------------------------------
            If PFAData.PFAPulseLocationTag > 0 Then
                ' An index of zero or less means the tag did not resolve to a junction. OrElse on
                ' the next line keeps JctObj from being indexed with such a value.
                Dim PulseJctIndex As Int32 = Workspace_Mod.JctIndexFromTag(PFAData.PFAPulseLocationTag)
                ' The pulse location is kept only if it resolves to a pump suction or a
                ' reciprocating compressor junction. Otherwise both the cached junction index and
                ' the tag are reset to 0, the value PulseSetupStatus treats as unset.
                If PulseJctIndex <= 0 OrElse (Not (JctObj(PulseJctIndex).JctType = JunctionType.PumpSuction Or JctObj(PulseJctIndex).JctType = JunctionType.ReciprocatingCompressor)) Then
                    PFAData.PFAPulseLocationJctIndex = 0
                    PFAData.PFAPulseLocationTag = 0
                End If
            End If
            '----------------------------------------------
            'Analyis Setup Min Section Count and Duration
            '----------------------------------------------
            'Below variables will be set to values based on whether DA xStream (True) or xStream (False), read from the Scenario file
            MinSectionCount = -1
            MinDurationSeconds = -1
            '----------------------------------------------
            'Check for empty or bogus Reciprocating Compressor Tag, just in case
            '----------------------------------------------
            If PFAData.ReciprocatingCompressorTag > 0 Then
                ' Same resolve-then-check pattern as for the pulse location. Here the junction
                ' must also have a pump of PressureRatio form.
                Dim PumpJctIndex As Int32 = Workspace_Mod.JctIndexFromTag(PFAData.ReciprocatingCompressorTag)
                ' If any test fails, the tag, speed and head count all become -1. With
                ' IsReciprocatingCompressorAnalysis set, PulseSetupStatus then reports Undefined
                ' because speed and heads are not positive.
                If PumpJctIndex <= 0 OrElse JctObj(PumpJctIndex).JctType <> JunctionType.ReciprocatingCompressor OrElse JctObj(PumpJctIndex).JPump.PumpType <> PumpForm.PressureRatio Then
                    'The following code should probably never execute, but being safe...
                    PFAData.ReciprocatingCompressorTag = -1
                    PFAData.PFAPumpSpeed = -1
                    PFAData.PFAPumpNumHeads = -1
                End If
            End If
            ' Taken from the global parameters, not from PFAData, because this flag is held in its
            ' own field on this class.
            PulsationSummarySuccessful_xStream = ComponentData.PFAParameters.PulsationSummarySuccessful_xStream
        End Sub

        ''' <summary>
        ''' SubSection is ignored: the whole PFAData struct and the summary flag are copied every
        ''' time. An input that is not a PulsationData leaves this instance unchanged.
        ''' </summary>
        Friend Overrides Sub CopyMeFrom(ByVal PulsationDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim PulsationDataReference = TryCast(PulsationDataIn, PulsationData)
            If PulsationDataReference IsNot Nothing Then
                With PulsationDataReference
                    PFAData.CopyMeFrom(PulsationDataReference.PFAData)
                    PulsationSummarySuccessful_xStream = .PulsationSummarySuccessful_xStream
                End With
            End If
        End Sub

        ''' <summary>
        ''' Returns False for a non-PulsationData input. Otherwise only the PFAData fields in the
        ''' requested group are compared, and the first mismatch returns False.
        ''' </summary>
        Friend Overrides Function IsEquivalentTo(ByVal PulsationDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim PulsationDataReference = TryCast(PulsationDataIn, PulsationData)
            If PulsationDataReference IsNot Nothing Then
                ' Inside this With, a leading dot refers to the other instance's PFAData, while
                ' the plain PFAData is this instance's.
                With PulsationDataReference.PFAData
                    If SubSection = Section.PFA_PulseSetup Or SubSection = Section.ALL_SECTIONS_IN_GROUP Then
                        If PFAData.PFAPulseLocationTag <> .PFAPulseLocationTag Then Return False
                        ' Time and units are compared as a pair. The same value in different units
                        ' counts as a difference.
                        If PFAData.PFAPulseStartTime <> .PFAPulseStartTime Or PFAData.PFAPulseStartTimeUnits <> .PFAPulseStartTimeUnits Then Return False
                        If PFAData.PFAPulseMagnitudeType <> .PFAPulseMagnitudeType Then Return False
                        If PFAData.PFAUserPulseMagnitudeValue <> .PFAUserPulseMagnitudeValue Then Return False
                        If PFAData.PFAPulseSource <> .PFAPulseSource Then Return False
                        ' The speed buffer is compared only for a PD pump source; speed and head
                        ' count are compared again unconditionally further down. So two instances
                        ' with source Other that differ only in PFAPumpSpeedBuffer are still
                        ' equivalent.
                        If PFAData.PFAPulseSource = ComponentData.PFAPulseSourceEnum.PFAPulseSourcePDPump Then
                            If PFAData.PFAPumpNumHeads <> .PFAPumpNumHeads Then Return False
                            If PFAData.PFAPumpSpeed <> .PFAPumpSpeed Then Return False
                            If PFAData.PFAPumpSpeedBuffer <> .PFAPumpSpeedBuffer Then Return False
                        End If
                        If PFAData.PFAUseFiltering <> .PFAUseFiltering Then Return False
                        If PFAData.PFAFilterType <> .PFAFilterType Then Return False
                        If PFAData.PFAFilterOrder <> .PFAFilterOrder Then Return False
                        If PFAData.PFAFilterRipple <> .PFAFilterRipple Then Return False
                        If PFAData.PFACutoffFequencyType <> .PFACutoffFequencyType Then Return False
                        ' For a non-user cutoff type, differing PFACutoffFrequency values do not
                        ' affect the result.
                        If PFAData.PFACutoffFequencyType = ComponentData.pfacutofftypeEnum.pfacutofftypeUser Then
                            If PFAData.PFACutoffFrequency <> .PFACutoffFrequency Then Return False
                        End If
                        If PFAData.PulsationFrequencyAnalysisMode <> .PulsationFrequencyAnalysisMode Then Return False
                        If PFAData.UsePulsationSteadying <> .UsePulsationSteadying Then Return False
                        If PFAData.AllowedMismatchAvgPressure_ToleranceType <> .AllowedMismatchAvgPressure_ToleranceType Then Return False
                        If PFAData.AllowedMismatchAvgPressure_Absolute <> .AllowedMismatchAvgPressure_Absolute Then Return False
                        If PFAData.AllowedMismatchAvgPressure_Absolute_Units <> .AllowedMismatchAvgPressure_Absolute_Units Then Return False
                        If PFAData.AllowedMismatchAvgPressure_Relative <> .AllowedMismatchAvgPressure_Relative Then Return False
                        If PFAData.IsReciprocatingCompressorAnalysis <> .IsReciprocatingCompressorAnalysis Then Return False
                        If PFAData.PFAPumpSpeed <> .PFAPumpSpeed Then Return False
                        If PFAData.PFAPumpNumHeads <> .PFAPumpNumHeads Then Return False
                        If PFAData.MaximumSettlingBlocks <> .MaximumSettlingBlocks Then Return False
                        If PFAData.RevolutionsOrStepsPerSettlingBlock <> .RevolutionsOrStepsPerSettlingBlock Then Return False
                        If PFAData.SuccessiveSettlingBlocksRequired <> .SuccessiveSettlingBlocksRequired Then Return False
                        If PFAData.EvaluatingAPI618 <> .EvaluatingAPI618 Then Return False
                        If PFAData.ReciprocatingCompressorTag <> .ReciprocatingCompressorTag Then Return False
                    End If
                    ' PD pump settings group: the seven values are compared first, then their
                    ' seven unit strings.
                    If SubSection = Section.PFA_PDPumpSettings Or SubSection = Section.ALL_SECTIONS_IN_GROUP Then
                        If PFAData.PFAPumpMinRPM <> .PFAPumpMinRPM Then Return False
                        If PFAData.PFAPumpBore <> .PFAPumpBore Then Return False
                        If PFAData.PFAPumpStroke <> .PFAPumpStroke Then Return False
                        If PFAData.PFAPumpRodLength <> .PFAPumpRodLength Then Return False
                        If PFAData.PFAPumpClearance <> .PFAPumpClearance Then Return False
                        If PFAData.PFAPumpSuctionPress <> .PFAPumpSuctionPress Then Return False
                        If PFAData.PFAPumpDischargePress <> .PFAPumpDischargePress Then Return False

                        If PFAData.PFAPumpMinRPMUnits <> .PFAPumpMinRPMUnits Then Return False
                        If PFAData.PFAPumpBoreUnits <> .PFAPumpBoreUnits Then Return False
                        If PFAData.PFAPumpStrokeUnits <> .PFAPumpStrokeUnits Then Return False
                        If PFAData.PFAPumpRodLengthUnits <> .PFAPumpRodLengthUnits Then Return False
                        If PFAData.PFAPumpClearanceUnits <> .PFAPumpClearanceUnits Then Return False
                        If PFAData.PFAPumpSuctionPressUnits <> .PFAPumpSuctionPressUnits Then Return False
                        If PFAData.PFAPumpDischargePressUnits <> .PFAPumpDischargePressUnits Then Return False
                    End If
                End With
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds readable difference lines for a change log. Each call to
        ''' GetDifferenceStringForInput passes the label, then the other instance's text, then this
        ''' instance's text. It covers fewer fields than IsEquivalentTo, so two instances can be
        ''' non-equivalent yet yield an empty list.
        ''' </summary>
        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal PulsationDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As System.Text.StringBuilder
            Dim DiffSB As New System.Text.StringBuilder
            Dim PulsationDataReference = TryCast(PulsationDataIn, PulsationData)
            If PulsationDataReference IsNot Nothing Then
                With PulsationDataReference
                    If SubSection = Section.PFA_PulseSetup Or SubSection = Section.ALL_SECTIONS_IN_GROUP Then
                        ' A tag of 0 on the other instance is shown as "Undefined"; this
                        ' instance's tag is passed as a number.
                        If PFAData.PFAPulseLocationTag <> .PFAData.PFAPulseLocationTag Then DiffSB.AppendLine(GetDifferenceStringForInput("Pulse Applied At", If(.PFAData.PFAPulseLocationTag = 0, "Undefined", CType(.PFAData.PFAPulseLocationTag, String)), PFAData.PFAPulseLocationTag))
                        If PFAData.PFAPulseStartTime <> .PFAData.PFAPulseStartTime Or PFAData.PFAPulseStartTimeUnits <> .PFAData.PFAPulseStartTimeUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Pulse Start Time", CType(.PFAData.PFAPulseStartTime, String) & " " & .PFAData.PFAPulseStartTimeUnits, CType(PFAData.PFAPulseStartTime, String) & " " & PFAData.PFAPulseStartTimeUnits))
                        ' The comparison uses the display strings, not the raw fields. With
                        ' magnitude type 0 on both sides, both strings read "Automatic", so
                        ' differing user magnitude values add no line.
                        If PulseMagnitudeString() <> .PulseMagnitudeString Then DiffSB.AppendLine(GetDifferenceStringForInput("Pulse Magnitude", .PulseMagnitudeString, PulseMagnitudeString))
                        ' The PD pump string embeds heads, speed and buffer. Changes to those
                        ' appear here only when a PD pump is the source.
                        If PulseSourceString() <> .PulseSourceString Then DiffSB.AppendLine(GetDifferenceStringForInput("Pulse Source", .PulseSourceString, PulseSourceString()))
                        ' With filtering off, both sides read "None", so order and ripple changes
                        ' are not listed.
                        If LowPassFilteringString() <> .LowPassFilteringString Then DiffSB.AppendLine(GetDifferenceStringForInput("Low-Pass Filtering", .LowPassFilteringString, LowPassFilteringString))
                        If CutoffFrequencyString() <> .CutoffFrequencyString Then DiffSB.AppendLine(GetDifferenceStringForInput("Cutoff Frequency", .CutoffFrequencyString, CutoffFrequencyString))
                    End If
                    If SubSection = Section.PFA_PDPumpSettings Or SubSection = Section.ALL_SECTIONS_IN_GROUP Then
                        ' This nested With moves the leading dot from the other instance to its
                        ' PFAData for the pump fields.
                        With PulsationDataReference.PFAData
                            ' A units-only change still adds a line, but the text always says
                            ' "RPM" whatever PFAPumpMinRPMUnits holds. The same applies to
                            ' clearance, which is always shown with "%".
                            If PFAData.PFAPumpMinRPM <> .PFAPumpMinRPM Or PFAData.PFAPumpMinRPMUnits <> .PFAPumpMinRPMUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Minimum Pump Speed", CType(.PFAPumpMinRPM, String) & " " & "RPM", CType(PFAData.PFAPumpMinRPM, String) & " " & "RPM"))
                            If PFAData.PFAPumpBore <> .PFAPumpBore Or PFAData.PFAPumpBoreUnits <> .PFAPumpBoreUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Bore", CType(.PFAPumpBore, String) & " " & .PFAPumpBoreUnits, CType(PFAData.PFAPumpBore, String) & " " & PFAData.PFAPumpBoreUnits))
                            If PFAData.PFAPumpStroke <> .PFAPumpStroke Or PFAData.PFAPumpStrokeUnits <> .PFAPumpStrokeUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Stroke", CType(.PFAPumpStroke, String) & " " & .PFAPumpStrokeUnits, CType(PFAData.PFAPumpStroke, String) & " " & PFAData.PFAPumpStrokeUnits))
                            If PFAData.PFAPumpRodLength <> .PFAPumpRodLength Or PFAData.PFAPumpRodLengthUnits <> .PFAPumpRodLengthUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Rod Length", CType(.PFAPumpRodLength, String) & " " & .PFAPumpRodLengthUnits, CType(PFAData.PFAPumpRodLength, String) & " " & PFAData.PFAPumpRodLengthUnits))
                            If PFAData.PFAPumpClearance <> .PFAPumpClearance Or PFAData.PFAPumpClearanceUnits <> .PFAPumpClearanceUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Clearance", CType(.PFAPumpClearance, String) & "%", CType(PFAData.PFAPumpClearance, String) & "%"))
                            If PFAData.PFAPumpSuctionPress <> .PFAPumpSuctionPress Or PFAData.PFAPumpSuctionPressUnits <> .PFAPumpSuctionPressUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Suction Pressure", CType(.PFAPumpSuctionPress, String) & " " & .PFAPumpSuctionPressUnits, CType(PFAData.PFAPumpSuctionPress, String) & " " & PFAData.PFAPumpSuctionPressUnits))
                            If PFAData.PFAPumpDischargePress <> .PFAPumpDischargePress Or PFAData.PFAPumpDischargePressUnits <> .PFAPumpDischargePressUnits Then DiffSB.AppendLine(GetDifferenceStringForInput("Discharge Pressure", CType(.PFAPumpDischargePress, String) & " " & .PFAPumpDischargePressUnits, CType(PFAData.PFAPumpDischargePress, String) & " " & PFAData.PFAPumpDischargePressUnits))
                        End With
                    End If
                End With
            End If
            ' The leading newline is added only when there is at least one difference. An empty
            ' result stays at Length 0, so callers can test for no differences.
            If DiffSB.Length > 0 Then DiffSB.Insert(0, ControlChars.NewLine)
            Return DiffSB
        End Function

        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            ' Writes the whole PFAData back to the global parameters whatever SubSection is. The
            ' summary flag and the min count and duration fields are not written.
            ComponentData.PFAParameters.CopyMeFrom(PFAData)
        End Sub

        ''' <summary>
        ''' A single subsection maps straight to its checker. For the whole group the result starts
        ''' as Defined and becomes Undefined if any subsection valid for the app reports something
        ''' other than Defined, OptionalDefault or OptionalUserDefined.
        ''' </summary>
        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status
            Select Case SubSection
                Case Section.PFA_PulseSetup
                    Return PulseSetupStatus()
                Case Section.PFA_PDPumpSettings
                    Return PDPumpStatus()
                Case Section.ALL_SECTIONS_IN_GROUP
                    Dim RetVal As Status = AnalysisSetup.Status.Defined
                    ' The loop walks every enum value from PFA_PulseSetup through
                    ' PFA_PDPumpSettings, so it depends on the order of the Section enum.
                    For SectionIndex As Section = Section.PFA_PulseSetup To Section.PFA_PDPumpSettings
                        If IsAnalysisSetupSectionValidForApp(SectionIndex) Then
                            ' Recursive call with one specific subsection, which lands in one of
                            ' the first two Case branches.
                            Select Case Status(SectionIndex)
                                Case AnalysisSetup.Status.Defined, AnalysisSetup.Status.OptionalDefault, AnalysisSetup.Status.OptionalUserDefined
                                    'Skip these "soft" data values
                                Case Else
                                    RetVal = AnalysisSetup.Status.Undefined
                            End Select
                        End If
                    Next
                    Return RetVal
            End Select
        End Function

        ''' <summary>
        ''' With PFA access ignored, the section is only an optional default. Otherwise the checks
        ''' depend on the analysis mode. None is Defined straight away; each other mode returns
        ''' Undefined at the first missing input, and any mode that passes or is not listed reaches
        ''' Defined at the end.
        ''' </summary>
        Private Function PulseSetupStatus() As Status
            If FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessIgnore Then
                Return AnalysisSetup.Status.OptionalDefault
            Else
                With PFAData
                    Select Case .PulsationFrequencyAnalysisMode
                        Case pulsationFreqAnalysisModeEnum.None
                            Return AnalysisSetup.Status.Defined
                        Case pulsationFreqAnalysisModeEnum.NaturalFrequencyEvaluation
                            'Ensure that all key pulse setup parameters were given values
                            If PFAData.PFAPulseLocationTag <= 0 Then Return AnalysisSetup.Status.Undefined
                            'xStream ALWAYS defines a valid value for PFAData.PFAPulseMagnitudeValue
                            If PFAData.PFAPulseMagnitudeType = 1 Then
                                'User PulseMagnitudeType (i.e., not Automatic), means there must be a positive PulseMagnitude.  This code defines the AnalysisSetupStatus based on whether user input data exists, not if it is valid, but the Scenario Manager will perform these validations
                                If PFAData.PFAPulseMagnitudeValue = -1 Then Return AnalysisSetup.Status.Undefined
                                ' Both the stored magnitude and the user magnitude are checked. A
                                ' user magnitude of 0 or less counts as missing, not merely
                                ' invalid.
                                If PFAData.PFAUserPulseMagnitudeValue <= 0 Then Return AnalysisSetup.Status.Undefined
                            End If
                            ' -1 marks a cutoff frequency that has not been set.
                            If PFAData.PFACutoffFrequency = -1 Then Return AnalysisSetup.Status.Undefined
                            If PFAData.MinNumFequencySamples <= 0 Then Return AnalysisSetup.Status.Undefined
                            ' Even with all inputs present, a False summary flag from the
                            ' constructor or from CopyMeFrom keeps this mode Undefined.
                            If Not PulsationSummarySuccessful_xStream Then Return AnalysisSetup.Status.Undefined
                        Case pulsationFreqAnalysisModeEnum.SteadyStatePulsation
                            'Ensure that all key pulse setup parameters were given values
                            If .UsePulsationSteadying Then
                                ' Which mismatch fields are required depends on the tolerance
                                ' type. For the absolute part only the existence of its units is
                                ' checked, not the value. The relative value must be above zero.
                                Select Case .AllowedMismatchAvgPressure_ToleranceType
                                    Case SolverGasTranSettings.ToleranceType.AbsoluteOnly
                                        If Not CommonStrings.UnitsExist(.AllowedMismatchAvgPressure_Absolute_Units) Then Return AnalysisSetup.Status.Undefined
                                    Case SolverGasTranSettings.ToleranceType.RelativeOnly
                                        If .AllowedMismatchAvgPressure_Relative <= 0.0 Then Return AnalysisSetup.Status.Undefined
                                    Case Else
                                        'SolverGasTranSettings.ToleranceType.AbsoluteAndRelativeRequired
                                        If Not CommonStrings.UnitsExist(.AllowedMismatchAvgPressure_Absolute_Units) Then Return AnalysisSetup.Status.Undefined
                                        If .AllowedMismatchAvgPressure_Relative <= 0.0 Then Return AnalysisSetup.Status.Undefined
                                End Select
                                ' The three settling-block counts must all be positive, but only
                                ' when steadying is on.
                                If .MaximumSettlingBlocks <= 0 Then Return AnalysisSetup.Status.Undefined
                                If .SuccessiveSettlingBlocksRequired <= 0 Then Return AnalysisSetup.Status.Undefined
                                If .RevolutionsOrStepsPerSettlingBlock <= 0 Then Return AnalysisSetup.Status.Undefined
                            End If
                            If .IsReciprocatingCompressorAnalysis Then
                                ' These are the fields the constructor sets to -1 when the
                                ' compressor tag fails to resolve.
                                If PFAData.PFAPumpSpeed <= 0 OrElse PFAData.PFAPumpNumHeads <= 0 Then Return AnalysisSetup.Status.Undefined
                            End If
                            If PFAData.PFACutoffFrequency = -1 Then Return AnalysisSetup.Status.Undefined
                            If PFAData.MinNumFequencySamples <= 0 Then Return AnalysisSetup.Status.Undefined
                            If Not PulsationSummarySuccessful_xStream Then Return AnalysisSetup.Status.Undefined
                    End Select
                End With
                Return AnalysisSetup.Status.Defined
            End If
        End Function

        ''' <summary>
        ''' With PFA access ignored, this is an optional default. A pulse source of Other needs no
        ''' pump data. Any other source needs all seven pump unit strings to exist; the numeric
        ''' values themselves are not checked here.
        ''' </summary>
        Private Function PDPumpStatus() As Status
            If FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessIgnore Then
                Return AnalysisSetup.Status.OptionalDefault
            Else
                If PFAData.PFAPulseSource = ComponentData.PFAPulseSourceEnum.PFAPulseSourceOther Then
                    Return AnalysisSetup.Status.Defined
                Else
                    With PFAData
                        'Just checking to see if all PD-Pump values are given valid units...
                        If Not CommonStrings.UnitsExist(.PFAPumpMinRPMUnits) Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.PFAPumpBoreUnits) Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.PFAPumpStrokeUnits) Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.PFAPumpRodLengthUnits) Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.PFAPumpClearanceUnits) Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.PFAPumpSuctionPressUnits) Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.PFAPumpDischargePressUnits) Then Return AnalysisSetup.Status.Undefined
                    End With
                    Return AnalysisSetup.Status.Defined
                End If
            End If
        End Function

        ''' <summary>
        ''' A type of 0 means automatic. Any other type shows PFAUserPulseMagnitudeValue with its units.
        ''' </summary>
        Private Function PulseMagnitudeString() As String
            If PFAData.PFAPulseMagnitudeType = 0 Then
                Return "Automatic"
            Else
                ' A value of 2.5 with units U gives "User (2.5 U)". Any non-zero type reaches this
                ' branch, while PulseSetupStatus checks only type 1.
                Return "User (" & CType(PFAData.PFAUserPulseMagnitudeValue, String) & " " & PFAData.PFAPulseMagnitudeUnits & ")"
            End If
        End Function

        ''' <summary>
        ''' Three heads at 300 give "Positive Displacement Pump (Num Heads = 3, Pump Speed = 300
        ''' RPM, Speed Buffer = 10 %)" when the buffer is 10.
        ''' </summary>
        Private Function PulseSourceString() As String
            If PFAData.PFAPulseSource = ComponentData.PFAPulseSourceEnum.PFAPulseSourcePDPump Then
                Return "Positive Displacement Pump (Num Heads = " & CType(PFAData.PFAPumpNumHeads, String) & ", Pump Speed = " & CType(PFAData.PFAPumpSpeed, String) & " RPM, Speed Buffer = " & CType(PFAData.PFAPumpSpeedBuffer, String) & " %)"
            Else
                Return "Other"
            End If
        End Function

        Private Function LowPassFilteringString() As String
            If PFAData.PFAUseFiltering Then
                ' The filter type text is fixed, so a change to PFAFilterType alone leaves this
                ' string unchanged and is not listed as a difference.
                Return "Filter Type = Chebyshev, Order = " & CType(PFAData.PFAFilterOrder, String) & ", Ripple Allowed = " & CType(PFAData.PFAFilterRipple, String)
            Else
                Return "None"
            End If
        End Function

        ''' <summary>
        ''' Both branches include the frequency value, so the differences list reports cutoff
        ''' changes even for a non-user type, which IsEquivalentTo ignores.
        ''' </summary>
        Private Function CutoffFrequencyString() As String
            If PFAData.PFACutoffFequencyType = ComponentData.pfacutofftypeEnum.pfacutofftypeUser Then
                Return "User Specified (" & CType(PFAData.PFACutoffFrequency, String) & ")"

            Else
                Return "PD Pump Characteristics (" & CType(PFAData.PFACutoffFrequency, String) & ")"
            End If
        End Function

        Friend Sub SyncInternalData()
        End Sub
    End Class

    ''' <summary>
    ''' Goal-seek group with no data of its own. Every override accepts a GoalSeekData input and
    ''' changes nothing.
    ''' </summary>
    Friend Class GoalSeekData
        Inherits DataSection

        'Add special members here.  Default action is Do Nothing, goal seek work is done directly 

        Sub New()
        End Sub

        Friend Overrides Sub CopyMeFrom(ByVal GoalSeekDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim GoalSeekDataReference = TryCast(GoalSeekDataIn, GoalSeekData)
            If GoalSeekDataReference IsNot Nothing Then
                With GoalSeekDataReference
                    'Do Nothing, in this version
                End With
            End If
        End Sub

        ''' <summary>
        ''' Any two GoalSeekData instances are equivalent; any other type gives False.
        ''' </summary>
        Friend Overrides Function IsEquivalentTo(ByVal GoalSeekDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim GoalSeekDataReference = TryCast(GoalSeekDataIn, GoalSeekData)
            If GoalSeekDataReference IsNot Nothing Then
                With GoalSeekDataReference
                    'Do Nothing, in this version
                End With
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Nothing is ever appended, so the builder returned is always empty.
        ''' </summary>
        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal GoalSeekDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As System.Text.StringBuilder
            Dim DiffSB As New System.Text.StringBuilder
            Dim GoalSeekDataReference = TryCast(GoalSeekDataIn, GoalSeekData)
            If GoalSeekDataReference IsNot Nothing Then
                With GoalSeekDataReference
                    'Do Nothing, in this version
                End With
            End If
            If DiffSB.Length > 0 Then DiffSB.Insert(0, ControlChars.NewLine)
            Return DiffSB
        End Function

        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            'No action - 'Do Nothing, in this version
        End Sub

        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status
            Select Case SubSection
                Case Section.GSC_Variables
                    'Do Nothing, in this version

                Case Section.GSC_Goals
                    'Do Nothing, in this version

                Case Section.GSC_NumericalControls
                    ' This is the only goal-seek subsection that gets its own checker.
                    Return NumericalControlsStatus()

                Case Section.ALL_SECTIONS_IN_GROUP
                    ' The aggregate starts at OptionalDefault, unlike PulsationData, which starts
                    ' at Defined. It drops to Undefined on the same condition as in PulsationData.
                    Dim RetVal As Status = AnalysisSetup.Status.OptionalDefault
                    ' As in PulsationData, the loop relies on GSC_Variables through
                    ' GSC_NumericalControls being consecutive in the Section enum.
                    For SectionIndex As Section = Section.GSC_Variables To Section.GSC_NumericalControls
                        If IsAnalysisSetupSectionValidForApp(SectionIndex) Then
                            Select Case Status(SectionIndex)
                                Case AnalysisSetup.Status.Defined, AnalysisSetup.Status.OptionalDefault, AnalysisSetup.Status.OptionalUserDefined
                                    'Skip these "soft" data values
                                Case Else
                                    RetVal = AnalysisSetup.Status.Undefined
                            End Select
                        End If
                    Next
                    Return RetVal

            End Select
        End Function

        Private Function NumericalControlsStatus() As Status
            'Do Nothing, in this version 

        End Function

        ''' <summary>
        ''' Always returns an empty string, whatever section is passed.
        ''' </summary>
        Friend Function GSCUndefinedText(ByVal Section As Section) As String
            'Do Nothing, in this version 

            GSCUndefinedText = ""
        End Function
    End Class

    ''' <summary>
    ''' Force-set group. It holds a private ForceSetManager_Cls copy so that edits do not reach the
    ''' global ForceSetManager until TransferDataToExternalObjects runs.
    ''' </summary>
    Friend Class ForcesData
        Inherits DataSection

        Friend LocalForceSetMgr As ForceSetManager_Cls

        Sub New()
            ' A new manager is created first so that the local copy is a separate object from the
            ' global one, and then filled from it.
            LocalForceSetMgr = New ForceSetManager_Cls
            LocalForceSetMgr.CopyMeFrom(ForceSetManager)

        End Sub

        Friend Overrides Sub CopyMeFrom(ByVal ForcesDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim ForcesDataReference = TryCast(ForcesDataIn, ForcesData)
            If ForcesDataReference IsNot Nothing Then
                With ForcesDataReference
                    ' SubSection is ignored; the whole manager state is copied. A non-ForcesData
                    ' input changes nothing.
                    LocalForceSetMgr.CopyMeFrom(.LocalForceSetMgr)
                End With
            End If
        End Sub

        Friend Overrides Function IsEquivalentTo(ByVal ForcesDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim ForcesDataReference = TryCast(ForcesDataIn, ForcesData)
            If ForcesDataReference IsNot Nothing Then
                ' Equivalence is left entirely to the manager's own comparison; any other input
                ' type gives False.
                If Not LocalForceSetMgr.IsEquivalentTo(ForcesDataReference.LocalForceSetMgr) Then Return False
            Else
                Return False
            End If
            Return True
        End Function

        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal ForcesDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As System.Text.StringBuilder
            Dim DiffSB As New System.Text.StringBuilder
            Dim ForcesDataReference = TryCast(ForcesDataIn, ForcesData)
            If ForcesDataReference IsNot Nothing Then
                With ForcesDataReference
                    ' Only the number of force sets is reported. With 3 local sets and 2 on the
                    ' other instance, one line is added with "2" as the other's text and "3" as
                    ' this instance's text.
                    If LocalForceSetMgr.NumberofForceSets <> .LocalForceSetMgr.NumberofForceSets Then DiffSB.AppendLine(GetDifferenceStringForInput("Number of Force Sets", CType(.LocalForceSetMgr.NumberofForceSets, String), CType(LocalForceSetMgr.NumberofForceSets, String)))
                End With
            End If
            If DiffSB.Length > 0 Then DiffSB.Insert(0, ControlChars.NewLine)
            Return DiffSB
        End Function

        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            ' Writes the local force sets back to the global manager whatever SubSection is.
            ForceSetManager.CopyMeFrom(LocalForceSetMgr)
        End Sub

        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status
            ' The flag is a local fixed at False, so Status always returns OptionalDefault.
            Dim RequiresForceSetIndicesList As Boolean = False

            If RequiresForceSetIndicesList Then
                Status = CodeBase.AnalysisSetup.Status.Undefined
            Else
                Status = AnalysisSetup.Status.OptionalDefault
            End If
        End Function

        ''' <summary>
        ''' Reloads the local copy from the global manager, which replaces any local edits that were
        ''' not transferred.
        ''' </summary>
        Friend Sub SyncInternalData()
            'Sync whenever the Forces form is opened for editing...
            LocalForceSetMgr.CopyMeFrom(ForceSetManager)
        End Sub
    End Class

End Namespace
