' Three DataSection subclasses hold editable copies of analysis-setup inputs: solver control
' settings, ambient environmental properties, and a cost section that carries no data. Each
' constructor takes a snapshot of the shared ComponentData objects, so edits happen on the copy
' until TransferDataToExternalObjects writes them back. IsEquivalentTo gives a yes/no comparison
' against another instance of the same class, and GetMyDifferencesListRelativeTo writes a readable
' change log; both can be limited to one Section. Status classifies a section as Undefined,
' OptionalDefault or OptionalUserDefined. It first checks that required values are present, then
' compares against built-in defaults or against a temporary SolutionControlData loaded with
' preference defaults.
Imports System.Collections.Generic
Imports System.Text
#If CONFIG <> "DataTransfer" Then
Imports DevExpress.XtraGrid
#End If

Namespace AnalysisSetup

    ''' <summary>
    ''' Keeps the solver control settings in gq, a copy of ComponentData.SolutionData, and the
    ''' transient solver settings in GTS_MOCSolution_Local, a copy of ComponentData.GasTranSettings.
    ''' Both are compared and copied between instances, but TransferDataToExternalObjects writes
    ''' back only gq.
    ''' </summary>
    Friend Class SolutionControlData
        Inherits DataSection

        ''' <summary>
        ''' Most Status and comparison logic reads this object, either field by field or through
        ''' GetSolutionControlParameterValue keyed by parameter ID.
        ''' </summary>
        Friend gq As New ComponentData.SolutionInfo
        ''' <summary>
        ''' Compared only as a whole, through SolverGasTranSettings.Equals, under the
        ''' TransientSolverInitiation section.
        ''' </summary>
        Friend GTS_MOCSolution_Local As New SolverGasTranSettings 'transient solver parameters


        ''' <summary>
        ''' A new instance equals the current global state. ToleranceStatus and IterationStatus rely
        ''' on this and then overwrite gq with preference defaults.
        ''' </summary>
        Public Sub New()
            Call gq.CopyMeFrom(ComponentData.SolutionData)
            GTS_MOCSolution_Local.CopyMeFrom(ComponentData.GasTranSettings)
        End Sub
        ''' <summary>
        ''' Copies both members whatever SubSection is passed. An argument of another type, or
        ''' Nothing, leaves this instance unchanged without any error.
        ''' </summary>
        Friend Overrides Sub CopyMeFrom(ByVal SteadyStateDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim InitialData As SolutionControlData = TryCast(SteadyStateDataIn, SolutionControlData)
            If InitialData IsNot Nothing Then
                With InitialData
                    Call gq.CopyMeFrom(.gq)
                    GTS_MOCSolution_Local.CopyMeFrom(.GTS_MOCSolution_Local)
                End With
            End If
        End Sub
        ''' <summary>
        ''' Each group is checked only when SubSection is ALL_SECTIONS_IN_GROUP or names that group,
        ''' and the first mismatch returns False. An argument that is not a SolutionControlData
        ''' skips every check and reaches the final True.
        ''' </summary>
        Friend Overrides Function IsEquivalentTo(ByVal SteadyStateDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim InitialData As SolutionControlData = TryCast(SteadyStateDataIn, SolutionControlData)
            If InitialData IsNot Nothing Then
                With InitialData


                    ' The solution-method group also compares the increment-size summary, so the
                    ' segment count, segment units and Mach limit all count as part of the
                    ' solution method.
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.SolutionMethod Then
                        If IncrementSizeString() <> .IncrementSizeString() Then Return False

                        ' The two values are compared as returned by
                        ' GetSolutionControlParameterValue for the same parameter ID and flag, not
                        ' field by field.
                        If Not (gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDSolutionMethod, False) =
                                .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDSolutionMethod, False)) Then Return False
                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Tolerance Then
                        If Not (gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDTolerance, False) =
                                .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDTolerance, False)) Then Return False
                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Iterations Then
                        ' The Iterations section is compared through the SysPropIDGeneral
                        ' parameter, and this call passes True as the second argument.
                        If Not (gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDGeneral, True) =
                                .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDGeneral, True)) Then Return False
                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.PressureTemperatureLimits Then
                        ' Unit names must match exactly before any values are compared. See
                        ' PressureTemperatureLimitsDifferent.
                        If PressureTemperatureLimitsDifferent(InitialData) Then Return False
                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverInitiation Then
                        ' Any difference that SolverGasTranSettings.Equals detects makes the whole
                        ' transient section non-equivalent.
                        If Not GTS_MOCSolution_Local.Equals(.GTS_MOCSolution_Local) Then Return False
                    End If


                End With
            End If
            Return True

        End Function

        ''' <summary>
        ''' The argument is the earlier state, so each message reads "changed from" the argument's
        ''' value "to" this instance's value. The same section filter as IsEquivalentTo is applied.
        ''' An argument of the wrong type, or no differences, gives an empty builder.
        ''' </summary>
        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal SteadyStateDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As StringBuilder
            Dim DifferenceList As New StringBuilder
            Dim InitialData As SolutionControlData = TryCast(SteadyStateDataIn, SolutionControlData)

            If InitialData IsNot Nothing Then
                With InitialData

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.SolutionMethod Then
                        If Not (gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDSolutionMethod, False) =
                                .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDSolutionMethod, False)) Then _
                                    DifferenceList.AppendLine("Solution Method changed from: " & vbNewLine & "'" & .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDSolutionMethod, False) & "'" & vbNewLine & "to" & vbNewLine & "'" & gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDSolutionMethod, False) & "'")


                        ' One message covers the whole three-line increment summary, so a change
                        ' in any one of segments, units or Mach number reports all three lines for
                        ' both sides.
                        If IncrementSizeString() <> .IncrementSizeString() Then _
                            DifferenceList.AppendLine("Increment Size changed from: " & vbNewLine & "'" & .IncrementSizeString() & "'" & vbNewLine & "to" & vbNewLine & "'" & IncrementSizeString() & "'")

                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Tolerance Then
                        If Not (gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDTolerance, False) =
                                .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDTolerance, False)) Then _
                                    DifferenceList.AppendLine("Tolerance changed from: " & vbNewLine & "'" & .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDTolerance, False) & "'" & vbNewLine & "to" & vbNewLine & "'" & gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDTolerance, False) & "'")
                    End If


                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Iterations Then
                        If Not (gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDGeneral, False) =
                        .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDGeneral, False)) Then _
                            DifferenceList.AppendLine("General changed from: " & vbNewLine & "'" & .gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDGeneral, False) & "'" & vbNewLine & "to" & vbNewLine & "'" & gq.GetSolutionControlParameterValue(ComponentData.SolutionInfo.SolutionControlParameterID.SysPropIDGeneral, False) & "'")
                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.PressureTemperatureLimits Then
                        ' The two sides are compared through their text summaries, in which
                        ' numbers are converted to psia and deg. R and the stored unit names are
                        ' added. The message shows both full summaries.
                        If PressureTemperatureLimitsString() <> .PressureTemperatureLimitsString() Then _
                             DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Pressure/Temperature Limits", .PressureTemperatureLimitsString(), PressureTemperatureLimitsString()))
                    End If

                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverInitiation Then
                        ' The difference dictionary supplies the keys that changed and this
                        ' instance's values. The argument's full dictionary supplies the old value
                        ' for each key, matching the from/to order of the other messages. A key
                        ' absent from CreateDictionary would make the Dictionary indexer throw
                        ' KeyNotFoundException.
                        Dim Before As Dictionary(Of String, String) = GTS_MOCSolution_Local.CreateDifferenceDictionary(InitialData.GTS_MOCSolution_Local)
                        Dim After As Dictionary(Of String, String) = InitialData.GTS_MOCSolution_Local.CreateDictionary
                        For Each item In Before
                            DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput(item.Key, After(item.Key), Before(item.Key)))
                        Next
                    End If

                End With
            End If
            ' The leading newline separates this block from whatever text precedes it. An empty
            ' builder is returned untouched, so callers can test Length to see whether anything
            ' changed.
            If DifferenceList.Length > 0 Then DifferenceList.Insert(0, vbNewLine)
            Return DifferenceList
        End Function
        ''' <summary>
        ''' A segment-unit name of "None" means percentage mode, and then the unit is left out. For
        ''' example, 10 segments, units "None" and MachSize 0.01 give three lines: "Increment Size:
        ''' Percentage", "Segments Per Pipe: 10" and "Max. Mach Number: 0.01".
        ''' </summary>
        Private Function IncrementSizeString() As String
            With gq
                If (.LengthSegmentUnits = "None") Then
                    Return "Increment Size: Percentage" & vbNewLine & "Segments Per Pipe: " & .LengthSegments & vbNewLine & "Max. Mach Number: " & .MachSize
                Else
                    Return "Increment Size: Absolute" & vbNewLine & "Segments Per Pipe: " & .LengthSegments & " " & .LengthSegmentUnits & vbNewLine & "Max. Mach Number: " & .MachSize
                End If
            End With


        End Function
        ''' <summary>
        ''' SubSection is ignored, and GTS_MOCSolution_Local is not written back here.
        ''' </summary>
        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            ComponentData.SolutionData.CopyMeFrom(gq)
        End Sub
        ''' <summary>
        ''' A single section goes to its own check. TransientSolverInitiation has no Case, so it
        ''' returns the Status default value of 0. For ALL_SECTIONS_IN_GROUP, the result starts as
        ''' Defined and drops to Undefined if any section valid for the app reports something other
        ''' than 0, OptionalDefault or OptionalUserDefined.
        ''' </summary>
        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status
            Dim ReturnStatus As Status
            Select Case SubSection
                Case Section.SolutionMethod
                    ReturnStatus = SolutionMethodStatus()

                Case Section.Tolerance
                    ReturnStatus = ToleranceStatus()

                Case Section.Iterations
                    ReturnStatus = IterationStatus()

                Case Section.PressureTemperatureLimits
                    ReturnStatus = PressureTemperatureLimitsStatus()

                Case Section.ALL_SECTIONS_IN_GROUP
                    ReturnStatus = AnalysisSetup.Status.Defined
                    ' The loop steps through the Section values from SolutionMethod to
                    ' TransientSolverInitiation, so any enum member numbered between them is also
                    ' checked. Each section's Status can be evaluated up to three times per pass.
                    For SectionToCheck As Section = Section.SolutionMethod To Section.TransientSolverInitiation
                        If GlobalDeclarations.IsAnalysisSetupSectionValidForApp(SectionToCheck) Then
                            If Status(SectionToCheck) <> 0 And Status(SectionToCheck) <> AnalysisSetup.Status.OptionalDefault And Status(SectionToCheck) <> AnalysisSetup.Status.OptionalUserDefined Then ReturnStatus = AnalysisSetup.Status.Undefined
                        End If
                    Next

            End Select
            Return ReturnStatus
        End Function
        ''' <summary>
        ''' First records whether the settings differ from the defaults, then applies the
        ''' required-value checks for the chosen method. A failed check returns Undefined before the
        ''' default comparison is used.
        ''' </summary>
        Private Function SolutionMethodStatus() As Status
            Dim DiffersFromDefault As Boolean = False
            Dim DefaultLengthSegments As Single = 10

            With gq
                ' The defaults are method 5, 10 segments, Mach 0.01 and no segment units; a difference
                ' turns the result into OptionalUserDefined.
                If .SolutionMethod <> 5 Then
                    DiffersFromDefault = True
                Else
                    ' Convert.ToSingle(0.01) keeps the comparison Single against Single. Comparing
                    ' a Single holding 0.01 with the Double literal 0.01 would widen it and report
                    ' a difference.
                    If .LengthSegments <> DefaultLengthSegments Or .MachSize <> Convert.ToSingle(0.01) Or CommonStrings.UnitsExist(.LengthSegmentUnits) Then DiffersFromDefault = True
                End If


                ' Method 7 needs isothermal temperature units, methods 3, 4 and 5 need a nonzero
                ' segment count, and methods 2, 4 and 5 need a nonzero Mach size. Other methods
                ' have no requirement. For example, method 3 with MachSize 0 passes, while method
                ' 2 with MachSize 0 returns Undefined.
                Select Case .SolutionMethod
                    Case 7
                        If String.IsNullOrEmpty(.IsothermalTemperatureUnits) Then
                            Return AnalysisSetup.Status.Undefined
                        End If
                    Case 2 To 5
                        Select Case .SolutionMethod
                            Case 3, Is >= 4
                                If .LengthSegments = 0 Then Return AnalysisSetup.Status.Undefined

                        End Select
                        Select Case .SolutionMethod
                            Case 2, Is >= 4
                                If .MachSize = 0 Then Return AnalysisSetup.Status.Undefined

                        End Select
                End Select
            End With

            If DiffersFromDefault Then
                Return AnalysisSetup.Status.OptionalUserDefined
            Else
                Return AnalysisSetup.Status.OptionalDefault
            End If
        End Function
        ''' <summary>
        ''' Each quantity has a type field: type 0 needs the absolute value nonzero, type 1 needs
        ''' the relative value nonzero, and any other type needs both. For example, PressureType 0
        ''' with AbsPressure 0 returns Undefined. Temperature or enthalpy is checked only when
        ''' Output_Mod reports heat transfer is modeled.
        ''' </summary>
        Private Function ToleranceStatus() As Status
            Dim Defined As Boolean = True

            With gq
                If .PressureType <> 0 And .RelPressure = 0 Then Defined = False
                If .PressureType <> 1 And .AbsPressure = 0 Then Defined = False

                If Output_Mod.IsHeatTransferModeled() Then
                    If .TemperatureEnthalpyType <> 0 And .RelTemperatureEnthalpy = 0 Then Defined = False
                    If .TemperatureEnthalpyType <> 1 And .AbsTemperatureEnthalpy = 0 Then Defined = False
                End If

                If .FlowType <> 0 And .RelFlow = 0 Then Defined = False
                If .FlowType <> 1 And .AbsFlow = 0 Then Defined = False
            End With

            If Defined Then
                Dim SolutionCtrl As ComponentData.SolutionInfo
                ' Preference defaults are loaded into a local SolutionInfo and copied into a fresh
                ' SolutionControlData. That instance's constructor has already taken the current
                ' data, which gq is then overwritten with. Only the Tolerance section is compared,
                ' so other differences do not affect this result.
                Call ComponentData.LoadSolutionCtrlPrefDefaults(SolutionCtrl, True)
                Dim ControlToCompare As New SolutionControlData
                Call ControlToCompare.gq.CopyMeFrom(SolutionCtrl)
                If Me.IsEquivalentTo(ControlToCompare, Section.Tolerance) Then
                    Return AnalysisSetup.Status.OptionalDefault
                Else
                    Return AnalysisSetup.Status.OptionalUserDefined
                End If
            Else
                Return AnalysisSetup.Status.Undefined
            End If

        End Function
        ''' <summary>
        ''' Relaxation type 1 needs all three relaxation factors nonzero. Maximum iterations and
        ''' local iterations must be nonzero. MaxIterBetweenFlowChangeLowering must exceed 10, so 10
        ''' returns Undefined and 11 passes.
        ''' </summary>
        Private Function IterationStatus() As Status
            Dim Defined As Boolean = True

            With gq
                If .RelaxationType = 1 And (.FlowRelaxation = 0 Or .PressureRelaxation = 0 Or .ResistanceRelaxation = 0) Then Defined = False

                If .MaxIterations = 0 Then Defined = False
                If .MaxIterBetweenFlowChangeLowering <= 10 Then Defined = False
                If .Max_Local_Iterations = 0 Then Defined = False
            End With

            If Defined Then
                Dim SolutionCtrl As ComponentData.SolutionInfo
                Call ComponentData.LoadSolutionCtrlPrefDefaults(SolutionCtrl, True)
                Dim ControlToCompare As New SolutionControlData
                Call ControlToCompare.gq.CopyMeFrom(SolutionCtrl)
                ' The Iterations comparison goes through the SysPropIDGeneral parameter value, so
                ' default or user-defined follows that value alone.
                If Me.IsEquivalentTo(ControlToCompare, Section.Iterations) Then
                    Return AnalysisSetup.Status.OptionalDefault
                Else
                    Return AnalysisSetup.Status.OptionalUserDefined
                End If
            Else
                Return AnalysisSetup.Status.Undefined
            End If

        End Function
        ''' <summary>
        ''' This check never returns Undefined. It returns user-defined only when a unit is set and
        ''' a limit differs from the fixed default converted into that unit: 100000 and 0.001 psia
        ''' for pressure, 10000 and 0.00001 deg. R for temperature. Without units, the stored values
        ''' are ignored.
        ''' </summary>
        Private Function PressureTemperatureLimitsStatus() As Status

            If (CommonStrings.UnitsExist(gq.MaxMinPressureLimitUnits) AndAlso (gq.MaxPressureLimit <> Units_Mod.ConvertPressure(100000, "psia", gq.MaxMinPressureLimitUnits, -1) Or gq.MinPressureLimit <> Units_Mod.ConvertPressure(0.001, "psia", gq.MaxMinPressureLimitUnits, -1))) Or (CommonStrings.UnitsExist(gq.MaxMinTemperatureLimitUnits) AndAlso (gq.MaxTemperatureLimit <> Units_Mod.ConvertTemperature(10000, "deg. R", gq.MaxMinTemperatureLimitUnits) Or gq.MinTemperatureLimit <> Units_Mod.ConvertTemperature(0.00001, "deg. R", gq.MaxMinTemperatureLimitUnits))) Then
                Return AnalysisSetup.Status.OptionalUserDefined
            Else
                Return AnalysisSetup.Status.OptionalDefault
            End If
        End Function


        ''' <summary>
        ''' Pressure is tested before temperature. Different unit names count as different. With
        ''' units "None" the values are ignored. Otherwise the argument's values are converted from
        ''' its units to this instance's units, which are equal after the name check, and compared
        ''' exactly.
        ''' </summary>
        Friend Function PressureTemperatureLimitsDifferent(ByVal InitialData As SolutionControlData) As Boolean
            If gq.MaxMinPressureLimitUnits <> InitialData.gq.MaxMinPressureLimitUnits OrElse ((gq.MaxMinPressureLimitUnits <> "None") AndAlso (gq.MaxPressureLimit <> Units_Mod.ConvertPressure(InitialData.gq.MaxPressureLimit, InitialData.gq.MaxMinPressureLimitUnits, gq.MaxMinPressureLimitUnits, -1) OrElse gq.MinPressureLimit <> Units_Mod.ConvertPressure(InitialData.gq.MinPressureLimit, InitialData.gq.MaxMinPressureLimitUnits, gq.MaxMinPressureLimitUnits, -1))) Then
                Return True
            ElseIf gq.MaxMinTemperatureLimitUnits <> InitialData.gq.MaxMinTemperatureLimitUnits OrElse ((gq.MaxMinTemperatureLimitUnits <> "None") AndAlso (gq.MaxTemperatureLimit <> Units_Mod.ConvertTemperature(InitialData.gq.MaxTemperatureLimit, InitialData.gq.MaxMinTemperatureLimitUnits, gq.MaxMinTemperatureLimitUnits) OrElse gq.MinTemperatureLimit <> Units_Mod.ConvertTemperature(InitialData.gq.MinTemperatureLimit, InitialData.gq.MaxMinTemperatureLimitUnits, gq.MaxMinTemperatureLimitUnits))) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A limit of -10000 prints as "N/A". Other values are converted to psia or deg. R and
        ''' formatted with CommonNumbers.CSingle. The appended bracket line shows the stored unit
        ''' name, not the unit of the printed numbers.
        ''' </summary>
        Friend Function PressureTemperatureLimitsString() As String
            Dim ReturnValue As String
            If gq.MaxPressureLimit <> -10000 Then
                ReturnValue = "Maximum Pressure = " & CommonNumbers.CSingle(Units_Mod.ConvertPressure(gq.MaxPressureLimit, gq.MaxMinPressureLimitUnits, "psia", -1), False, False)
            Else
                ReturnValue = "Maximum Pressure = N/A"
            End If
            If gq.MinPressureLimit <> -10000 Then
                ReturnValue &= vbNewLine & "Minimum Pressure = " & CommonNumbers.CSingle(Units_Mod.ConvertPressure(gq.MinPressureLimit, gq.MaxMinPressureLimitUnits, "psia", -1), False, False)
            Else
                ReturnValue &= vbNewLine & "Minimum Pressure = N/A"
            End If
            If CommonStrings.UnitsExist(gq.MaxMinPressureLimitUnits) Then ReturnValue &= vbNewLine & "(" & gq.MaxMinPressureLimitUnits & ")"

            If gq.MaxTemperatureLimit <> -10000 Then
                ReturnValue &= vbNewLine & "Maximum Temperature = " & CommonNumbers.CSingle(Units_Mod.ConvertTemperature(gq.MaxTemperatureLimit, gq.MaxMinTemperatureLimitUnits, "deg. R"), False, False)
            Else
                ReturnValue &= vbNewLine & "Maximum Temperature = N/A"
            End If
            If gq.MinTemperatureLimit <> -10000 Then
                ReturnValue &= vbNewLine & "Minimum Temperature = " & CommonNumbers.CSingle(Units_Mod.ConvertTemperature(gq.MinTemperatureLimit, gq.MaxMinTemperatureLimitUnits, "deg. R"), False, False)
            Else
                ReturnValue &= vbNewLine & "Minimum Temperature = N/A"
            End If
            If CommonStrings.UnitsExist(gq.MaxMinTemperatureLimitUnits) Then ReturnValue &= vbNewLine & "(" & gq.MaxMinTemperatureLimitUnits & ")"

            Return ReturnValue
        End Function

    End Class

    ''' <summary>
    ''' Holds the ambient part of the system properties. Passing Section.EnvironmentalProperties to
    ''' SystemProperties.CopyMeFrom, both when loading and when transferring back, limits the copy
    ''' to that section.
    ''' </summary>
    Friend Class EnvironmentalPropertiesData
        Inherits DataSection

        'Just the Ambient Properties
        Friend gs As New ComponentData.SystemProperties

        Public Sub New()
            gs.CopyMeFrom(ComponentData.SystemData, Section.EnvironmentalProperties, True)
        End Sub
        Friend Overrides Sub CopyMeFrom(ByVal EnvironmentalPropertiesDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim InitialData As EnvironmentalPropertiesData = TryCast(EnvironmentalPropertiesDataIn, EnvironmentalPropertiesData)

            If InitialData IsNot Nothing Then
                With InitialData
                    gs.CopyMeFrom(.gs, Section.EnvironmentalProperties, True)
                End With
            End If
        End Sub
        ''' <summary>
        ''' SubSection is ignored, and an argument of the wrong type returns False. Values and unit
        ''' names are compared separately, so the same pressure entered in different units counts as
        ''' different. The table is compared with Equals.
        ''' </summary>
        Friend Overrides Function IsEquivalentTo(ByVal EnvironmentalPropertiesDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim InitialData As EnvironmentalPropertiesData = TryCast(EnvironmentalPropertiesDataIn, EnvironmentalPropertiesData)

            If InitialData IsNot Nothing Then
                With InitialData.gs
                    If .AmbientPressureVariation <> gs.AmbientPressureVariation Then Return False
                    If Not .AmbientPressureTable.Equals(gs.AmbientPressureTable) Then Return False

                    If .AmbientPressure <> gs.AmbientPressure Or .AmbientPressureUnits <> gs.AmbientPressureUnits Then Return False
                    If .AmbientPressSubZeroDensity <> gs.AmbientPressSubZeroDensity Or .AmbientPressSubZeroDensityUnits <> gs.AmbientPressSubZeroDensityUnits Then Return False
                    If .Gravity <> gs.Gravity Then Return False

                    If .ReTransLam <> gs.ReTransLam Then Return False
                    If .ReTransTurb <> gs.ReTransTurb Then Return False
                End With
            Else
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Old values come from the argument and new values from this instance. Table changes are
        ''' only flagged, not listed. The Reynolds transition limits are reported as the laminar
        ''' upper and turbulent lower limits.
        ''' </summary>
        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal EnvironmentalPropertiesDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As StringBuilder
            Dim DifferenceList As New StringBuilder
            Dim InitialData As EnvironmentalPropertiesData = TryCast(EnvironmentalPropertiesDataIn, EnvironmentalPropertiesData)

            If InitialData IsNot Nothing Then
                With InitialData.gs

                    ' AmbientPressureTypeString is private, but Visual Basic allows calling it on
                    ' InitialData because it is the same class.
                    If .AmbientPressureVariation <> gs.AmbientPressureVariation Then _
                        DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Ambient Pressure Type", InitialData.AmbientPressureTypeString, AmbientPressureTypeString))
                    If Not .AmbientPressureTable.Equals(gs.AmbientPressureTable) Then _
                        DifferenceList.AppendLine("Ambient Pressure Table data was changed")
                    If .AmbientPressure <> gs.AmbientPressure Or .AmbientPressureUnits <> gs.AmbientPressureUnits Then _
                        DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Ambient Pressure", .AmbientPressure & " " & .AmbientPressureUnits, gs.AmbientPressure & " " & gs.AmbientPressureUnits))
                    If .AmbientPressSubZeroDensity <> gs.AmbientPressSubZeroDensity Or .AmbientPressSubZeroDensityUnits <> gs.AmbientPressSubZeroDensityUnits Then _
                        DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Sub-Zero Density", .AmbientPressSubZeroDensity & " " & .AmbientPressSubZeroDensityUnits, gs.AmbientPressSubZeroDensity & " " & gs.AmbientPressSubZeroDensityUnits))
                    If .Gravity <> gs.Gravity Then _
                        DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Gravitational Acceleration", .Gravity, gs.Gravity))

                    If .ReTransLam <> gs.ReTransLam Then _
                        DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Laminar Flow Upper Limit", .ReTransLam, gs.ReTransLam))
                    If .ReTransTurb <> gs.ReTransTurb Then _
                        DifferenceList.AppendLine(DataSection.GetDifferenceStringForInput("Turbulent Flow Lower Limit", .ReTransTurb, gs.ReTransTurb))

                End With
            End If
            If DifferenceList.Length > 0 Then DifferenceList.Insert(0, vbNewLine)
            Return DifferenceList
        End Function
        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            ComponentData.SystemData.CopyMeFrom(gs, Section.EnvironmentalProperties, True)
        End Sub
        ''' <summary>
        ''' Required values depend on the ambient pressure mode. Constant and sub-zero density need
        ''' pressure units and a nonnegative pressure, sub-zero density also needs a positive
        ''' density with units, and the table needs X and Y units. Gravity must be nonnegative in
        ''' every mode.
        ''' </summary>
        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status
            With gs
                Select Case .AmbientPressureVariation
                    Case GlobalDeclarations.AmbientPressureVariationEnum.ConstantPressure
                        If Not CommonStrings.UnitsExist(.AmbientPressureUnits) Then Return AnalysisSetup.Status.Undefined
                        If .AmbientPressure < 0 Then Return AnalysisSetup.Status.Undefined

                    Case GlobalDeclarations.AmbientPressureVariationEnum.SubZeroDensity
                        If Not CommonStrings.UnitsExist(.AmbientPressureUnits) Then Return AnalysisSetup.Status.Undefined
                        If .AmbientPressure < 0 Then Return AnalysisSetup.Status.Undefined
                        If Not CommonStrings.UnitsExist(.AmbientPressSubZeroDensityUnits) Then Return AnalysisSetup.Status.Undefined
                        If .AmbientPressSubZeroDensity <= 0 Then Return AnalysisSetup.Status.Undefined

                    Case GlobalDeclarations.AmbientPressureVariationEnum.UseTable
                        If Not CommonStrings.UnitsExist(.AmbientPressureTable.XUnits) Then Return AnalysisSetup.Status.Undefined
                        ' Only the units of Y column 1 are checked, and the table values
                        ' themselves are not validated here.
                        If Not CommonStrings.UnitsExist(.AmbientPressureTable.YUnits(1)) Then Return AnalysisSetup.Status.Undefined
                End Select
                If .Gravity < 0 Then Return AnalysisSetup.Status.Undefined

                ' The defaults are mode 0, 1 atm, gravity 1 and Reynolds limits 2300 and 4000. The
                ' unit is compared as text, so 14.7 psia counts as user-defined. The sub-zero
                ' density and the table contents play no part in this test.
                If .AmbientPressureVariation <> 0 Or .AmbientPressure <> 1 Or .AmbientPressureUnits <> "atm" Or .Gravity <> 1 Or .ReTransLam <> 2300 Or .ReTransTurb <> 4000 Then
                    Return AnalysisSetup.Status.OptionalUserDefined
                Else
                    Return AnalysisSetup.Status.OptionalDefault
                End If
            End With
        End Function

        ''' <summary>
        ''' A mode outside the three cases leaves ReturnString as Nothing, which concatenates as
        ''' empty text in the difference message.
        ''' </summary>
        Private Function AmbientPressureTypeString() As String
            Dim ReturnString As String
            Select Case gs.AmbientPressureVariation
                Case GlobalDeclarations.AmbientPressureVariationEnum.ConstantPressure
                    ReturnString = "Constant"
                Case GlobalDeclarations.AmbientPressureVariationEnum.SubZeroDensity
                    ReturnString = "Density Below Zero Elevation"
                Case GlobalDeclarations.AmbientPressureVariationEnum.UseTable
                    ReturnString = "Pressure vs. Elevation Table"
            End Select

            Return ReturnString
        End Function
    End Class


    ''' <summary>
    ''' Carries no data. Copying and transferring do nothing, any two CostData instances are
    ''' equivalent, an argument of another type is not, the difference list is always empty, and
    ''' Status always reports OptionalDefault.
    ''' </summary>
    Friend Class CostData
        Inherits DataSection

        Public Sub New()

        End Sub
        Friend Overrides Sub CopyMeFrom(ByVal CostDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim InitialData As CostData = TryCast(CostDataIn, CostData)

            If InitialData IsNot Nothing Then
                With InitialData

                End With
            End If
        End Sub
        Friend Overrides Function IsEquivalentTo(ByVal CostDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim InitialData As CostData = TryCast(CostDataIn, CostData)

            If InitialData IsNot Nothing Then

            Else
                Return False
            End If

            Return True
        End Function

        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal CostDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As StringBuilder
            Dim DifferenceList As New StringBuilder
            Dim InitialData As CostData = TryCast(CostDataIn, CostData)

            If InitialData IsNot Nothing Then
                With InitialData

                End With
            End If
            If DifferenceList.Length > 0 Then DifferenceList.Insert(0, vbNewLine)
            Return DifferenceList
        End Function
        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)

        End Sub
        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status
            Return AnalysisSetup.Status.OptionalDefault
        End Function

    End Class
End Namespace
