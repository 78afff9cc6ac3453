' Holds an editable copy of miscellaneous solver settings for analysis setup: the pipe and
' heat-exchanger thermal section counts, the advanced balance and tolerance options, and a set of
' transient gas solver settings. The constructor takes a snapshot of the global ComponentData
' values, and edits stay in these fields until TransferDataToExternalObjects writes them back.
' CopyMeFrom, IsEquivalentTo, GetMyDifferencesListRelativeTo and TransferDataToExternalObjects
' each take a Section argument and act only on that subsection's fields. ALL_SECTIONS_IN_GROUP
' makes them act on every subsection. Status reports each subsection as default, user-defined or
' undefined by comparing the local values with fixed defaults.
#Region "Imports"
Imports System.ComponentModel
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraLayout
#End Region

Namespace AnalysisSetup
    ''' <summary>
    ''' Settings for one analysis-setup group, kept apart from the live ComponentData values so that
    ''' a copy can be edited, compared with another copy and then committed or discarded.
    ''' </summary>
    Friend Class MiscData
        Inherits DataSection

#Region "Data Data"
        ''' <summary>
        ''' Number of thermal sections per pipe and per heat exchanger; Status treats 10 for both as
        ''' the default.
        ''' </summary>
        Friend NumPipeThermSections As Integer
        Friend NumHEXThermSections As Integer
        ''' <summary>
        ''' Local solver settings object; the constructor replaces this initial instance with one
        ''' filled from the global gas solver settings.
        ''' </summary>
        Friend GTS_Advanced_Local As New SolverGasTranSettings

        ''' <summary>
        ''' Advanced solver options; Status treats true/true/true, a tolerance of 0.001, false/false
        ''' and a minimum pressure of 0.0001 as the defaults for these fields, in the order they are
        ''' declared.
        ''' </summary>
        Friend EnergyBalance As Boolean
        Friend FlowBalance As Boolean
        Friend CheckRelaxResistance As Boolean
        Friend ResistanceTol As Single
        Friend DisableEnthalpyMatchLogic As Boolean
        Friend UseImprovedStagStaticMethod As Boolean
        Friend PressureMinAllowed As Single

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Seeds every field from the current global solution data, so a new instance starts equal
        ''' to the committed settings and Status reflects what is currently in effect.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            'Take current data as starting point
            NumPipeThermSections = ComponentData.SolutionData.NumPipeThermSections
            NumHEXThermSections = ComponentData.SolutionData.NumHEXThermSections

            EnergyBalance = ComponentData.SolutionData.EnergyBalance
            FlowBalance = ComponentData.SolutionData.FlowBalance
            CheckRelaxResistance = ComponentData.SolutionData.CheckRelaxResistance
            ResistanceTol = ComponentData.SolutionData.ResistanceTol
            DisableEnthalpyMatchLogic = ComponentData.SolutionData.DisableEnthalpyMatchLogic
            UseImprovedStagStaticMethod = ComponentData.SolutionData.UseImprovedStagStaticMethod
            PressureMinAllowed = ComponentData.SolutionData.PressureMinAllowed

            ' A fresh instance is filled with CopyMeFrom rather than assigned the global object,
            ' so the local settings are never the same reference as ComponentData.GasTranSettings.
            GTS_Advanced_Local = New SolverGasTranSettings
            GTS_Advanced_Local.CopyMeFrom(ComponentData.GasTranSettings)

        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' Copies values from another MiscData for the chosen subsection only, leaving the other
        ''' subsections unchanged; input that is not a MiscData (including Nothing) makes the call
        ''' do nothing.
        ''' </summary>
        Friend Overrides Sub CopyMeFrom(ByVal MiscDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)
            Dim InData As MiscData = TryCast(MiscDataIn, MiscData)
            If InData IsNot Nothing Then
                With InData
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.NFPA Then
                    End If
                    ' Each If tests the requested subsection or ALL_SECTIONS_IN_GROUP, so one call
                    ' can copy a single group or all groups in turn.
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.HeatTransferSectioning Then
                        NumPipeThermSections = .NumPipeThermSections
                        NumHEXThermSections = .NumHEXThermSections
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.ArtificialTransientDetection Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Threading Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.AdvancedParameters Then
                        EnergyBalance = .EnergyBalance
                        FlowBalance = .FlowBalance
                        CheckRelaxResistance = .CheckRelaxResistance
                        ResistanceTol = .ResistanceTol
                        DisableEnthalpyMatchLogic = .DisableEnthalpyMatchLogic
                        UseImprovedStagStaticMethod = .UseImprovedStagStaticMethod
                        PressureMinAllowed = .PressureMinAllowed
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverAdvancedParameters Then
                        ' The existing local settings object is updated in place, so this instance
                        ' keeps its own object instead of sharing the source's.
                        GTS_Advanced_Local.CopyMeFrom(.GTS_Advanced_Local)
                    End If
                End With
            End If

        End Sub

        ''' <summary>
        ''' Returns False as soon as any compared field in the chosen subsection differs, and True
        ''' only after every selected check passes; input that is not a MiscData always gives False.
        ''' </summary>
        Friend Overrides Function IsEquivalentTo(ByVal MiscDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Boolean
            Dim InData As MiscData = TryCast(MiscDataIn, MiscData)
            If InData IsNot Nothing Then
                With InData
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.NFPA Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.HeatTransferSectioning Then
                        If NumPipeThermSections <> .NumPipeThermSections Then Return False
                        If NumHEXThermSections <> .NumHEXThermSections Then Return False
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.ArtificialTransientDetection Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Threading Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.AdvancedParameters Then
                        If EnergyBalance <> .EnergyBalance Then Return False
                        If FlowBalance <> .FlowBalance Then Return False
                        If CheckRelaxResistance <> .CheckRelaxResistance Then Return False
                        ' Single values are compared exactly, so 0.001 and a value differing only
                        ' in the last bit count as different.
                        If ResistanceTol <> .ResistanceTol Then Return False
                        If DisableEnthalpyMatchLogic <> .DisableEnthalpyMatchLogic Then Return False
                        If UseImprovedStagStaticMethod <> .UseImprovedStagStaticMethod Then Return False
                        If PressureMinAllowed <> .PressureMinAllowed Then Return False
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverAdvancedParameters Then
                        ' Equivalence of the transient solver settings depends entirely on
                        ' SolverGasTranSettings.Equals.
                        If GTS_Advanced_Local.Equals(.GTS_Advanced_Local) = False Then Return False
                    End If
                End With
            Else
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Builds a readable list, one line per field that differs from MiscDataIn in the chosen
        ''' subsection; it returns an empty builder when nothing differs or the input is not a
        ''' MiscData.
        ''' </summary>
        Friend Overrides Function GetMyDifferencesListRelativeTo(ByVal MiscDataIn As DataSection, Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As StringBuilder

            Dim MyDifsList As New StringBuilder
            Dim InData As MiscData = TryCast(MiscDataIn, MiscData)
            If InData IsNot Nothing Then
                With InData
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.NFPA Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.HeatTransferSectioning Then
                        ' The other object's value is passed before this object's value; for
                        ' example, a pipe count of 12 here against 10 in the input passes 10 and
                        ' then 12 with the label "Pipe Thermal Sections".
                        If NumPipeThermSections <> .NumPipeThermSections Then MyDifsList.AppendLine(GetDifferenceStringForInput("Pipe Thermal Sections", .NumPipeThermSections, NumPipeThermSections))
                        If NumHEXThermSections <> .NumHEXThermSections Then MyDifsList.AppendLine(GetDifferenceStringForInput("HEX Thermal Sections", .NumHEXThermSections, NumHEXThermSections))
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.ArtificialTransientDetection Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Threading Then
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.AdvancedParameters Then
                        ' These lines follow a different order from the field declarations, so
                        ' Mass Balance appears before Energy Balance in the output.
                        If FlowBalance <> .FlowBalance Then MyDifsList.AppendLine(GetDifferenceStringForInput("Mass Balance", .FlowBalance, FlowBalance))
                        If EnergyBalance <> .EnergyBalance Then MyDifsList.AppendLine(GetDifferenceStringForInput("Energy Balance", .EnergyBalance, EnergyBalance))
                        If CheckRelaxResistance <> .CheckRelaxResistance Then MyDifsList.AppendLine(GetDifferenceStringForInput("Check Relaxation", .CheckRelaxResistance, CheckRelaxResistance))
                        If ResistanceTol <> .ResistanceTol Then MyDifsList.AppendLine(GetDifferenceStringForInput("Resistance Tolerance", .ResistanceTol, ResistanceTol))
                        If DisableEnthalpyMatchLogic <> .DisableEnthalpyMatchLogic Then MyDifsList.AppendLine(GetDifferenceStringForInput("Enthalpy Match", .DisableEnthalpyMatchLogic, DisableEnthalpyMatchLogic))
                        If UseImprovedStagStaticMethod <> .UseImprovedStagStaticMethod Then MyDifsList.AppendLine(GetDifferenceStringForInput("Improved Stag/Static Method", .UseImprovedStagStaticMethod, UseImprovedStagStaticMethod))
                        If PressureMinAllowed <> .PressureMinAllowed Then MyDifsList.AppendLine(GetDifferenceStringForInput("Minimum Pressure Allowed", .PressureMinAllowed, PressureMinAllowed))
                    End If
                    If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverAdvancedParameters Then
                        ' The difference dictionary is keyed by setting name, and each of its keys
                        ' is looked up in the other object's full dictionary to get the other
                        ' value; a key missing from CreateDictionary would make the indexer throw
                        ' KeyNotFoundException.
                        Dim GTSDic As Dictionary(Of String, String) = GTS_Advanced_Local.CreateDifferenceDictionary(.GTS_Advanced_Local)
                        Dim GTSOriginalDic As Dictionary(Of String, String) = .GTS_Advanced_Local.CreateDictionary
                        For Each kvp As KeyValuePair(Of String, String) In GTSDic
                            MyDifsList.AppendLine(GetDifferenceStringForInput(kvp.Key, GTSOriginalDic(kvp.Key), GTSDic(kvp.Key)))
                        Next
                    End If

                End With
            End If

            ' A leading newline is added only when at least one difference was found, so callers
            ' can append the result directly after a heading and an empty result adds nothing.
            If MyDifsList.Length > 0 Then
                MyDifsList.Insert(0, vbNewLine)
            End If
            Return MyDifsList

        End Function

        ''' <summary>
        ''' Commits the local values for the chosen subsection to the global ComponentData,
        ''' overwriting what was captured when this instance was constructed.
        ''' </summary>
        Friend Overrides Sub TransferDataToExternalObjects(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP)

            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.NFPA Then
            End If
            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.HeatTransferSectioning Then
                ComponentData.SolutionData.NumPipeThermSections = NumPipeThermSections
                ComponentData.SolutionData.NumHEXThermSections = NumHEXThermSections
            End If
            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.ArtificialTransientDetection Then
            End If
            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.Threading Then
            End If
            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.AdvancedParameters Then
                ComponentData.SolutionData.FlowBalance = FlowBalance
                ComponentData.SolutionData.EnergyBalance = EnergyBalance
                ComponentData.SolutionData.CheckRelaxResistance = CheckRelaxResistance
                ComponentData.SolutionData.ResistanceTol = ResistanceTol
                ComponentData.SolutionData.DisableEnthalpyMatchLogic = DisableEnthalpyMatchLogic
                ComponentData.SolutionData.UseImprovedStagStaticMethod = UseImprovedStagStaticMethod
                ComponentData.SolutionData.PressureMinAllowed = PressureMinAllowed
            End If
            If SubSection = Section.ALL_SECTIONS_IN_GROUP Or SubSection = Section.TransientSolverAdvancedParameters Then
                ' The transient settings are assigned property by property onto the existing
                ' global object, so any SolverGasTranSettings property not listed here keeps its
                ' current global value.
                With ComponentData.GasTranSettings
                    .GasTranDebug_WriteDebugToFile = GTS_Advanced_Local.GasTranDebug_WriteDebugToFile
                    .LimitPropertiesToSaturation = GTS_Advanced_Local.LimitPropertiesToSaturation
                    .HaltSolverWhenCondensationEncountered = GTS_Advanced_Local.HaltSolverWhenCondensationEncountered
                    .GridCourantFactor = GTS_Advanced_Local.GridCourantFactor
                    .MachChoke = GTS_Advanced_Local.MachChoke

                    .FiniteTank_PSI = GTS_Advanced_Local.FiniteTank_PSI

                    .Warn_ExcessivePipeMach_Amount = GTS_Advanced_Local.Warn_ExcessivePipeMach_Amount
                    .Warn_Substantial_MachIncrease_Amount = GTS_Advanced_Local.Warn_Substantial_MachIncrease_Amount
                    .Warn_MaxTempLowerMargin_Rankine = GTS_Advanced_Local.Warn_MaxTempLowerMargin_Rankine
                    .Warn_Condensation_Margin_Amount = GTS_Advanced_Local.Warn_Condensation_Margin_Amount
                    .GeneralInternalIterationLimit = GTS_Advanced_Local.GeneralInternalIterationLimit
                    .AllowSmallObjectiveConvergence = GTS_Advanced_Local.AllowSmallObjectiveConvergence

                    .BranchMass_Tol = GTS_Advanced_Local.BranchMass_Tol

                    .CompCurve_Tol = GTS_Advanced_Local.CompCurve_Tol
                    .CompCurveEnergy_Tol = GTS_Advanced_Local.CompCurveEnergy_Tol
                    .CompFixed_Tol = GTS_Advanced_Local.CompFixed_Tol
                    .CompFixedEnergy_Tol = GTS_Advanced_Local.CompFixedEnergy_Tol
                    .ControlValveParam_Tol = GTS_Advanced_Local.ControlValveParam_Tol
                    .CvFromFlow_Tol = GTS_Advanced_Local.CvFromFlow_Tol

                    .ExitCdSubsonic_Tol = GTS_Advanced_Local.ExitCdSubsonic_Tol
                    .ExitCdA_Tol = GTS_Advanced_Local.ExitCdA_Tol
                    .ExitCv_Tol = GTS_Advanced_Local.ExitCv_Tol

                    .FiniteTankMassDens_Tol = GTS_Advanced_Local.FiniteTankMassDens_Tol
                    .FiniteTankEnerDens_Tol = GTS_Advanced_Local.FiniteTankEnerDens_Tol
                    .FiniteTankPStag_Tol = GTS_Advanced_Local.FiniteTankPStag_Tol
                    .FiniteTankTStag_Tol = GTS_Advanced_Local.FiniteTankTStag_Tol

                    .InlineCdSubsonic_Tol = GTS_Advanced_Local.InlineCdSubsonic_Tol
                    .InlineCdA_Tol = GTS_Advanced_Local.InlineCdA_Tol
                    .InlineCv_Tol = GTS_Advanced_Local.InlineCv_Tol
                    .InlineKFactor_Tol = GTS_Advanced_Local.InlineKFactor_Tol
                    .InlineResistCurve_Tol = GTS_Advanced_Local.InlineResistCurve_Tol

                    .KnownMassFlow_Tol = GTS_Advanced_Local.KnownMassFlow_Tol
                    .KnownSonic_Tol = GTS_Advanced_Local.KnownSonic_Tol

                    .SonicAreaKnownMassFlow_Tol = GTS_Advanced_Local.SonicAreaKnownMassFlow_Tol

                    .StagPressInflow_Tol = GTS_Advanced_Local.StagPressInflow_Tol
                    .StagPressInflowKFactor_Tol = GTS_Advanced_Local.StagPressInflowKFactor_Tol
                    .StagPressOutflow_Tol = GTS_Advanced_Local.StagPressOutflow_Tol
                    .StagPressOutflowKFactor_Tol = GTS_Advanced_Local.StagPressOutflowKFactor_Tol
                    .StaticPressInflowKFactor_Tol = GTS_Advanced_Local.StaticPressInflowKFactor_Tol
                    .StaticPressOutflowKFactor_Tol = GTS_Advanced_Local.StaticPressOutflowKFactor_Tol

                    .BranchAbsolutePressureBand = GTS_Advanced_Local.BranchAbsolutePressureBand
                    .BypassArrowInitialPressure_psia = GTS_Advanced_Local.BypassArrowInitialPressure_psia
                    .BypassArrowInitialVelocity_fps = GTS_Advanced_Local.BypassArrowInitialVelocity_fps
                    .BypassArrowInitialTemperature_rankine = GTS_Advanced_Local.BypassArrowInitialTemperature_rankine
                    .ConsiderAxialHeatTransfer = GTS_Advanced_Local.ConsiderAxialHeatTransfer
                End With

            End If

        End Sub

        ''' <summary>
        ''' Reports how complete and how customised a subsection is, using OptionalDefault,
        ''' OptionalUserDefined, Undefined and Defined.
        ''' </summary>
        Friend Overrides Function Status(Optional ByVal SubSection As Section = Section.ALL_SECTIONS_IN_GROUP) As Status

            Select Case SubSection

                Case Section.NFPA
                    Return AnalysisSetup.Status.OptionalDefault
                Case Section.ArtificialTransientDetection
                    Return AnalysisSetup.Status.OptionalDefault
                Case Section.Threading
                    Return AnalysisSetup.Status.OptionalDefault
                Case Section.HeatTransferSectioning
                    ' Either count off its default makes the subsection user-defined; for example,
                    ' pipe 10 with HEX 12 gives OptionalUserDefined, and 10 with 10 gives
                    ' OptionalDefault.
                    If NumPipeThermSections <> 10 Or NumHEXThermSections <> 10 Then
                        Return AnalysisSetup.Status.OptionalUserDefined
                    Else
                        Return AnalysisSetup.Status.OptionalDefault
                    End If
                Case Section.AdvancedParameters
                    ' Any one option away from its default marks the subsection user-defined; the
                    ' Single defaults are built with Convert.ToSingle so that they compare against
                    ' the stored Single values exactly.
                    If CheckRelaxResistance = False Or
                       ResistanceTol <> Convert.ToSingle(0.001) Or
                       FlowBalance = False Or
                       EnergyBalance = False Or
                       DisableEnthalpyMatchLogic = True Or
                       UseImprovedStagStaticMethod = True Or
                       PressureMinAllowed <> Convert.ToSingle(0.0001) Then
                        Return AnalysisSetup.Status.OptionalUserDefined
                    Else
                        Return AnalysisSetup.Status.OptionalDefault
                    End If
                Case Section.TransientSolverAdvancedParameters
                    ' The transient settings can also be Undefined, unlike the other subsections,
                    ' when required values are still unset.
                    Return xStreamAdvancedParamsStatus()

                Case Section.ALL_SECTIONS_IN_GROUP
                    Dim MySStat As Status
                    MySStat = AnalysisSetup.Status.Defined
                    ' Walks the sections from NFPA through TransientSolverAdvancedParameters in
                    ' enum order, skipping those not valid for the application, and starts from
                    ' Defined.
                    For iSection = Section.NFPA To Section.TransientSolverAdvancedParameters
                        If IsAnalysisSetupSectionValidForApp(iSection) Then
                            ' Any valid section whose status is none of Defined, OptionalDefault
                            ' or OptionalUserDefined makes the whole group Undefined, and it stays
                            ' Undefined for the rest of the loop; a group in which every valid
                            ' section is optional still reports Defined.
                            If Me.Status(iSection) <> AnalysisSetup.Status.Defined And Me.Status(iSection) <> AnalysisSetup.Status.OptionalDefault And Me.Status(iSection) <> AnalysisSetup.Status.OptionalUserDefined Then
                                MySStat = AnalysisSetup.Status.Undefined
                            End If
                        End If
                    Next
                    Return MySStat

            End Select
            ' Reached only when SubSection matches none of the cases above.
            Return Nothing
        End Function

#Region "Transient Solver Advanced Options"

        ''' <summary>
        ''' Works in two stages. It first checks that every required transient setting holds a real
        ''' value. Only then does it compare the whole object with a freshly loaded default object.
        ''' </summary>
        Private Function xStreamAdvancedParamsStatus() As Status

            'Check to see if all values are populated
            Dim ParamsPopulated As Boolean = True
            With GTS_Advanced_Local
                ' A value of -1 or lower is treated as unset, so any valid tolerance or limit here
                ' must be greater than -1.
                If .MachChoke <= -1 Then ParamsPopulated = False
                If .FiniteTank_PSI <= -1 Then ParamsPopulated = False
                If .Warn_ExcessivePipeMach_Amount <= -1 Then ParamsPopulated = False
                If .Warn_Substantial_MachIncrease_Amount <= -1 Then ParamsPopulated = False
                ' This margin is tested against Single.MinValue instead of -1, so negative margins
                ' such as -5 still count as set.
                If .Warn_MaxTempLowerMargin_Rankine <= Single.MinValue Then ParamsPopulated = False
                If .Warn_Condensation_Margin_Amount <= -1 Then ParamsPopulated = False
                If .GeneralInternalIterationLimit <= -1 Then ParamsPopulated = False

                'Branch Group
                If .BranchMass_Tol <= -1 Then ParamsPopulated = False

                'Component Group
                If .CompCurve_Tol <= -1 Then ParamsPopulated = False
                If .CompCurveEnergy_Tol <= -1 Then ParamsPopulated = False
                If .CompFixed_Tol <= -1 Then ParamsPopulated = False
                If .CompFixedEnergy_Tol <= -1 Then ParamsPopulated = False
                If .ControlValveParam_Tol <= -1 Then ParamsPopulated = False
                If .CvFromFlow_Tol <= -1 Then ParamsPopulated = False

                If .ExitCdSubsonic_Tol <= -1 Then ParamsPopulated = False
                If .ExitCdA_Tol <= -1 Then ParamsPopulated = False
                If .ExitCv_Tol <= -1 Then ParamsPopulated = False

                If .FiniteTankMassDens_Tol <= -1 Then ParamsPopulated = False
                If .FiniteTankEnerDens_Tol <= -1 Then ParamsPopulated = False
                If .FiniteTankPStag_Tol <= -1 Then ParamsPopulated = False
                If .FiniteTankTStag_Tol <= -1 Then ParamsPopulated = False

                If .InlineCdSubsonic_Tol <= -1 Then ParamsPopulated = False
                If .InlineCdA_Tol <= -1 Then ParamsPopulated = False
                If .InlineCv_Tol <= -1 Then ParamsPopulated = False
                If .InlineKFactor_Tol <= -1 Then ParamsPopulated = False
                If .InlineResistCurve_Tol <= -1 Then ParamsPopulated = False

                If .KnownMassFlow_Tol <= -1 Then ParamsPopulated = False
                If .KnownSonic_Tol <= -1 Then ParamsPopulated = False
                If .SonicAreaKnownMassFlow_Tol <= -1 Then ParamsPopulated = False

                If .StagPressInflow_Tol <= -1 Then ParamsPopulated = False
                If .StagPressInflowKFactor_Tol <= -1 Then ParamsPopulated = False
                If .StagPressOutflow_Tol <= -1 Then ParamsPopulated = False
                If .StagPressOutflowKFactor_Tol <= -1 Then ParamsPopulated = False
                If .StaticPressInflowKFactor_Tol <= -1 Then ParamsPopulated = False
                If .StaticPressOutflowKFactor_Tol <= -1 Then ParamsPopulated = False

                'Bypass Arrow
                If .BranchAbsolutePressureBand <= -1 Then ParamsPopulated = False
                ' The three initial bypass-arrow values must equal -1 exactly to count as unset,
                ' so other negative values pass the check.
                If .BypassArrowInitialPressure_psia = -1 Then ParamsPopulated = False
                If .BypassArrowInitialVelocity_fps = -1 Then ParamsPopulated = False
                If .BypassArrowInitialTemperature_rankine = -1 Then ParamsPopulated = False
            End With

            ' Unset values take priority: the default comparison below runs only when everything
            ' is populated.
            If ParamsPopulated = False Then
                Return AnalysisSetup.Status.Undefined
            End If

            'Check difference between default and specified solver settings

            Dim DefaultGTS As New SolverGasTranSettings
            ' The reference object is built from LoadDefaults, so the status follows whatever
            ' SolverGasTranSettings treats as default, not constants held in this class.
            DefaultGTS.LoadDefaults()
            Dim DifDic = DefaultGTS.CreateAdvancedParamDifferenceDictionary(GTS_Advanced_Local)

            ' One or more differing advanced parameters is enough to report the subsection as
            ' user-defined.
            If DifDic.Count > 0 Then
                Return AnalysisSetup.Status.OptionalUserDefined
            Else
                Return AnalysisSetup.Status.OptionalDefault
            End If

        End Function
#End Region

        ''' <summary>
        ''' Always returns Nothing.
        ''' </summary>
        Private Function ArtificialTransientIgnoreFlowString()
            Return Nothing
        End Function

        ''' <summary>
        ''' Always returns Nothing.
        ''' </summary>
        Private Function ThreadingString() As String
            Return Nothing
        End Function


#End Region
    End Class
End Namespace
