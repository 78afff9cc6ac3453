' Keeps a working copy of the pipe sectioning inputs (maximum temperature estimate and its units,
' output resolution and radial nodes per layer) together with its own SolverGasTranSettings
' instance, all seeded from ComponentData when constructed. CopyMeFrom, IsEquivalentTo and
' GetMyDifferencesListRelativeTo copy or compare these values between two instances.
' TransferDataToExternalObjects writes the values back into ComponentData.SectioningData and
' ComponentData.GasTranSettings. Status decides whether the inputs are complete, using the
' analysis type and the subsection requested.
Option Strict On

Namespace AnalysisSetup
    Friend Class PipeSectioningData
        Inherits DataSection


        Friend MaxTempEst As Single
        Friend MaxTempEst_Units As String
        ''' <summary>
        ''' A separate SolverGasTranSettings instance for each object, filled through CopyMeFrom
        ''' rather than by taking the reference held in ComponentData.GasTranSettings.
        ''' </summary>
        Friend GTS_Sectioning_Local As New SolverGasTranSettings
        ''' <summary>
        ''' Set to zero in the constructor and never copied, compared or transferred by any method
        ''' in this class.
        ''' </summary>
        Friend MaxModelPressure As Single
        Friend OutputResolution As SolverGasTranSettings.OutputResolutionEnum
        Friend RadialNodesPerLayer As Integer

        ''' <summary>
        ''' Reads ComponentData.SectioningData and ComponentData.GasTranSettings, so both must
        ''' already be populated before an instance is created.
        ''' </summary>
        Public Sub New()

            With ComponentData.SectioningData
                MaxTempEst = .MaxTempEst
                MaxTempEst_Units = .MaxtempEst_Units
                OutputResolution = .OutputResolution
                RadialNodesPerLayer = .RadialNodesPerLayer
            End With

            GTS_Sectioning_Local.CopyMeFrom(ComponentData.GasTranSettings)

            MaxModelPressure = 0

        End Sub

        Friend Sub SyncInternalData()

        End Sub
        Friend Sub ForceResection()


        End Sub

        Friend Sub ResizeOutputStations()

        End Sub

        ''' <summary>
        ''' Only a PipeSectioningData argument is copied. Any other DataSection type, or Nothing,
        ''' leaves this object unchanged. SubSection is ignored and MaxModelPressure is not copied.
        ''' </summary>
        Friend Overrides Sub CopyMeFrom(SectioningDataIn As DataSection, Optional SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim PipeSectioningDataIn As PipeSectioningData = TryCast(SectioningDataIn, PipeSectioningData)
            If PipeSectioningDataIn IsNot Nothing Then
                With PipeSectioningDataIn
                    MaxTempEst = .MaxTempEst
                    MaxTempEst_Units = .MaxTempEst_Units
                    OutputResolution = .OutputResolution
                    RadialNodesPerLayer = .RadialNodesPerLayer
                End With
                GTS_Sectioning_Local.CopyMeFrom(PipeSectioningDataIn.GTS_Sectioning_Local)
            End If

        End Sub

        ''' <summary>
        ''' Returns False at the first field that differs, or when the argument is not a
        ''' PipeSectioningData. MaxTempEst is an exact Single comparison, and equality of the gas
        ''' transport settings rests on SolverGasTranSettings.Equals.
        ''' </summary>
        Friend Overrides Function IsEquivalentTo(SectioningDataIn As DataSection, Optional SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean

            'Assume the objects have different values then try to prove that they are the same
            Dim PipeSectioningDataIn As PipeSectioningData = TryCast(SectioningDataIn, PipeSectioningData)
            If PipeSectioningDataIn IsNot Nothing Then
                With PipeSectioningDataIn
                    If MaxTempEst <> .MaxTempEst Then Return False
                    If MaxTempEst_Units <> .MaxTempEst_Units Then Return False
                    If Not GTS_Sectioning_Local.Equals(.GTS_Sectioning_Local) Then Return False
                    If OutputResolution <> PipeSectioningDataIn.OutputResolution Then Return False
                    If RadialNodesPerLayer <> .RadialNodesPerLayer Then Return False

                End With
            Else
                Return False
            End If

            'All checks failed to prove differences so the objects are equivalent
            Return True

        End Function

        ''' <summary>
        ''' Only the gas transport settings are reported, so differences in MaxTempEst, its units,
        ''' OutputResolution or RadialNodesPerLayer produce no text here. A non-PipeSectioningData
        ''' argument gives an empty StringBuilder.
        ''' </summary>
        Friend Overrides Function GetMyDifferencesListRelativeTo(SectioningDataIn As DataSection, Optional SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As System.Text.StringBuilder

            Dim d1, d2 As Dictionary(Of String, String)
            Dim kvp As KeyValuePair(Of String, String)
            Dim s As New System.Text.StringBuilder
            Dim PipeSectioningDataIn As PipeSectioningData = TryCast(SectioningDataIn, PipeSectioningData)

            If PipeSectioningDataIn IsNot Nothing Then
                With PipeSectioningDataIn
                    d1 = GTS_Sectioning_Local.CreateDifferenceDictionary(.GTS_Sectioning_Local)
                    ' d2 supplies the other object's value for each key found in d1. Any key in d1
                    ' that is missing from d2 makes the dictionary lookup below throw
                    ' KeyNotFoundException.
                    d2 = .GTS_Sectioning_Local.CreateDictionary

                    For Each kvp In d1
                        ' KeyValuePair.ToString gives the form "[key, value]", so an entry is
                        ' skipped when "Advanced Options" appears in either its key or its value.
                        If Not kvp.ToString.Contains("Advanced Options") Then
                            s.AppendLine(GetDifferenceStringForInput(kvp.Key, d2(kvp.Key), d1(kvp.Key)))
                        End If
                    Next
                End With

            End If

            ' A leading line break is added only when at least one difference was appended, so an
            ' empty result stays empty.
            If s.Length > 0 And Not s.ToString.Contains("Advanced Options") Then s.Insert(0, vbCrLf)
            Return s

        End Function


        ''' <summary>
        ''' Builds display text from the value and its units. For example, 500 with units "F" gives
        ''' "500 " followed by AddParen("F", False). The whole result collapses to "Undefined" only
        ''' when the value is the undefined marker and the units are "None".
        ''' </summary>
        Private Function MaxTempEstString() As String

            'Get the maximum temperature output string parts
            Dim TempStr As String = MaxTempEst.ToString
            Dim TempUnitsStr As String
            Dim TempValueStr As String
            'Temperature may be defined, undefined, or displayed as actual units, or not defined units
            'If the output string indicates the special undefined value then show the undefined value and string
            If TempStr = (GetSpecialOutputFlags(3, False).ToString) Then
                TempValueStr = "Undefined"
            Else
                TempValueStr = CStr(MaxTempEst)
            End If
            'The user may not have specified the temperature output units. If the user did not specify the units then show both the undefined temperature value and output units.
            If MaxTempEst_Units = "None" Then
                TempUnitsStr = AddParen("Undefined Units", False)
            Else
                TempUnitsStr = AddParen(MaxTempEst_Units, False)
            End If

            If TempValueStr = "Undefined" And TempUnitsStr = AddParen("Undefined Units", False) Then
                Return "Undefined"
            End If

            'Create the maximum temperature output string
            Return TempValueStr & " " & TempUnitsStr

        End Function

        ''' <summary>
        ''' SubSection is ignored, and every value is pushed on each call.
        ''' </summary>
        Friend Overrides Sub TransferDataToExternalObjects(Optional SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            With ComponentData.SectioningData
                'Set the values in the sectioning data used by the dialogs
                .MaxTempEst = MaxTempEst
                .MaxtempEst_Units = MaxTempEst_Units
                .OutputResolution = OutputResolution
                ' The radial node count written to SectioningData comes from GTS_Sectioning_Local,
                ' not from this object's own RadialNodesPerLayer field.
                .RadialNodesPerLayer = GTS_Sectioning_Local.RadialNodesPerLayer
            End With

            'Transfer solution input data to GasTran solver
            With ComponentData.GasTranSettings
                .MinSectionsInShortestPipe = GTS_Sectioning_Local.MinSectionsInShortestPipe
                .AutomaticSectioningEnabled = GTS_Sectioning_Local.AutomaticSectioningEnabled
                .MaxSectionsInShortestPipe = GTS_Sectioning_Local.MaxSectionsInShortestPipe
                .AllowableAbsoluteConsMassError = GTS_Sectioning_Local.AllowableAbsoluteConsMassError
                .AllowableAbsoluteConsMassErrorUnits = GTS_Sectioning_Local.AllowableAbsoluteConsMassErrorUnits
                .AllowableAbsoluteConsEnergyError = GTS_Sectioning_Local.AllowableAbsoluteConsEnergyError
                .AllowableAbsoluteConsEnergyErrorUnits = GTS_Sectioning_Local.AllowableAbsoluteConsEnergyErrorUnits
                .AllowableRelativeConsMassError = GTS_Sectioning_Local.AllowableRelativeConsMassError
                .AllowableRelativeConsEnergyError = GTS_Sectioning_Local.AllowableRelativeConsEnergyError
                .EstimatedMaxMachNumber = GTS_Sectioning_Local.EstimatedMaxMachNumber
                .RadialNodesPerLayer = GTS_Sectioning_Local.RadialNodesPerLayer
                ' OutputResolution comes from this object's field, so both targets receive the
                ' same value.
                .OutputResolution = OutputResolution
            End With

        End Sub

        ''' <summary>
        ''' Sections not listed in the Select Case fall out of it and return the zero value of the
        ''' Status enum.
        ''' </summary>
        Friend Overrides Function Status(Optional SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status

            'If the analysis type is steady state then set sectioning status to always normal
            Select Case SubSection
                Case Section.PipeSectioning
                    ' For steady-state analysis the sectioning inputs are reported as
                    ' OptionalDefault, whatever their values.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then Return CodeBase.AnalysisSetup.Status.OptionalDefault
                    Return SectioningStatus_xStream()
                Case Section.OutputStations
                    'Currently optional for all applications
                    Return CodeBase.AnalysisSetup.Status.OptionalDefault
                Case Section.OutputJunctions
                    'Currently optional for all aplications
                    Return CodeBase.AnalysisSetup.Status.OptionalDefault
                Case Section.ALL_SECTIONS_IN_GROUP
                    Dim st As CodeBase.AnalysisSetup.Status = CodeBase.AnalysisSetup.Status.Defined
                    ' Checks each section value from PipeSectioning up to 16 that
                    ' IsAnalysisSetupSectionValidForApp accepts, recursing with that single
                    ' section. A result other than Defined, OptionalDefault or OptionalUserDefined
                    ' marks the whole group Undefined, and Status(s) may be evaluated up to three
                    ' times per section.
                    For s As Section = Section.PipeSectioning To CType(16, Section)
                        If IsAnalysisSetupSectionValidForApp(s) Then
                            If Status(s) <> CodeBase.AnalysisSetup.Status.Defined And Status(s) <> CodeBase.AnalysisSetup.Status.OptionalDefault And Status(s) <> CodeBase.AnalysisSetup.Status.OptionalUserDefined Then
                                st = CodeBase.AnalysisSetup.Status.Undefined
                            End If
                        End If
                    Next
                    Return st
            End Select

        End Function

        ''' <summary>
        ''' Returns Undefined at the first failed check, otherwise Defined. For example,
        ''' MinSectionsInShortestPipe = 4, a MaxTempEst above the marker and ShowAdvancedOptions off
        ''' gives Defined, with no check on the Mach number or error limits.
        ''' </summary>
        Private Function SectioningStatus_xStream() As Status


            If GTS_Sectioning_Local.MinSectionsInShortestPipe <= 0 Then
                Return CodeBase.AnalysisSetup.Status.Undefined
            End If

            'Confirm that maximum temperature is defined
            If Not MaxTempEst > GetSpecialOutputFlags(3, False) Then
                Return CodeBase.AnalysisSetup.Status.Undefined
            End If

            'Perform check for advanced options
            If GTS_Sectioning_Local.ShowAdvancedOptions Then
                If Not GTS_Sectioning_Local.EstimatedMaxMachNumber > 0 Then
                    Return CodeBase.AnalysisSetup.Status.Undefined
                End If
                ' The maximum section count and the error limits are checked only when automatic
                ' sectioning is enabled. For the absolute errors only their units are checked
                ' through UnitsExist, not their values.
                If GTS_Sectioning_Local.AutomaticSectioningEnabled Then
                    If GTS_Sectioning_Local.MaxSectionsInShortestPipe <= 0 Then
                        Return CodeBase.AnalysisSetup.Status.Undefined
                    End If
                    If Not UnitsExist(GTS_Sectioning_Local.AllowableAbsoluteConsMassErrorUnits) Then
                        Return CodeBase.AnalysisSetup.Status.Undefined
                    End If
                    If Not UnitsExist(GTS_Sectioning_Local.AllowableAbsoluteConsEnergyErrorUnits) Then
                        Return CodeBase.AnalysisSetup.Status.Undefined
                    End If
                    ' A relative error of 0 passes and -1 fails, so the limit must be greater than
                    ' -1.
                    If Not GTS_Sectioning_Local.AllowableRelativeConsMassError > -1 Then
                        Return CodeBase.AnalysisSetup.Status.Undefined
                    End If
                    If Not GTS_Sectioning_Local.AllowableRelativeConsEnergyError > -1 Then
                        Return CodeBase.AnalysisSetup.Status.Undefined
                    End If
                End If
            End If

            Return CodeBase.AnalysisSetup.Status.Defined
        End Function


    End Class
End Namespace
