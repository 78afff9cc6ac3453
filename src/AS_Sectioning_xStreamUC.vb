''' <summary>
''' A Windows Forms user control for editing pipe sectioning settings for a transient gas solve,
''' with live estimates of the run's size. The constructor fills fresh data objects from the
''' caller's objects, loads the controls, computes the summary and marks invalid inputs. Edits to
''' the max temperature and minimum sections boxes re-run Update_Sectioning_Summary, which works
''' through a chain: shortest pipe, ideal section length, station count, sonic velocity, time step
''' and total steps. It then refills the per-pipe grid. TransferData writes the control values back
''' into SectioningData_, which callers read through the Friend field. The fluid setup and the
''' model's maximum pressure are computed once and then cached in FluidData and SectioningData_.
''' </summary>
Public Class AS_Sectioning_xStreamUC

    ''' <summary>
    ''' True while the constructor fills the controls. It is cleared as the last step of New.
    ''' </summary>
    Dim LoadFlag As Boolean = True
    ''' <summary>
    ''' A field initializer, so it is evaluated once when the instance is created, before the
    ''' constructor body runs. When it is False, ShortestPipeLength stays 0 and every estimate that
    ''' depends on pipes shows "---".
    ''' </summary>
    Dim AllPipesJctsDefined As Boolean = AreAllObjDefined()
    ''' <summary>
    ''' Length in feet of the pipe that SolverGasTransLoop.FindShortestPipe returns. It is set only
    ''' when all pipes and junctions are defined.
    ''' </summary>
    Dim ShortestPipeLength As Single

    Friend SectioningData_ As AnalysisSetup.PipeSectioningData
    Friend TransientData As AnalysisSetup.TransientData
    Friend FluidData As AnalysisSetup.FluidPropertiesData
    Friend AdvancedTransientData As SolverGasTranSettings


    '======================================================================================================================================

    Friend Sub New(SectioningDataIn As AnalysisSetup.PipeSectioningData, TransientDataIn As AnalysisSetup.TransientData,
                   AdvancedTransientDataIn As AnalysisSetup.MiscData, FluidDataIn As AnalysisSetup.FluidPropertiesData)

        '   This call is required by the Windows Form Designer.
        If AllPipesJctsDefined Then ShortestPipeLength = PipeObj(SolverGasTransLoop.FindShortestPipe).LengthTotalFeet
        InitializeComponent()

        ' The form edits new instances filled by CopyMeFrom, not the objects passed in. These
        ' copies must exist before LoadData, because setting text there fires TextChanged handlers
        ' that read TransientData, AdvancedTransientData and FluidData.
        SectioningData_ = New AnalysisSetup.PipeSectioningData
        SectioningData_.CopyMeFrom(SectioningDataIn,AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP)

        TransientData = New AnalysisSetup.TransientData
        TransientData.CopyMeFrom(TransientDataIn,AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP)

        AdvancedTransientData = New SolverGasTranSettings
        AdvancedTransientData.CopyMeFrom(AdvancedTransientDataIn.GTS_Advanced_Local)

        FluidData = New AnalysisSetup.FluidPropertiesData
        FluidData.CopyMeFrom(FluidDataIn, AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP)
        ' The units combo is filled before LoadData so that the stored temperature units can be
        ' selected in it.
        Load_Temperature_Units(CMB_Sectioning_Custom_MaxTempUnits)

        ' Order matters: the controls are loaded first, then the summary is computed from them,
        ' then the validation icons are set from the same text.
        LoadData()
        Update_Sectioning_Summary()
        ValidateInputs(Nothing, Nothing)

        LoadFlag = False
     End Sub

    ''' <summary>
    ''' Runs on Disposed. Any exception from DisposeControls is swallowed so that disposal always
    ''' completes.
    ''' </summary>
    Private Sub FrmClosing(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            DisposeControls(Me)
        Catch ex As Exception
        End Try
    End Sub

    '======================================================================================================================================

    Private Sub LoadData()

        With SectioningData_

            ' The max temperature box is filled only when the stored value exceeds
            ' GetSpecialOutputFlags(3, False). Otherwise it is left empty, and TransferData writes
            ' that same value back when the box is empty, so an empty box round-trips.
            If (.MaxTempEst > GetSpecialOutputFlags(3, False)) Then
                TXT_Sectioning_Custom_MaxTemp.Text = .MaxTempEst
            End If
            ' Units are selected only when the stored unit name is recognized; otherwise the combo
            ' keeps its current selection.
            If UnitsExist(.MaxTempEst_Units) Then CMB_Sectioning_Custom_MaxTempUnits.AFTListSetSelectedItem(.MaxTempEst_Units, True)

            ' Only AllStations selects the Complete option. Every other stored value shows as
            ' Sparse, and TransferData saves Sparse as InletOutletStations.
            If .OutputResolution = SolverGasTranSettings.OutputResolutionEnum.AllStations Then
                OPT_Transient_OutputResolution_Complete.Checked = True
            Else
                OPT_Transient_OutputResolution_Sparse.Checked = True
            End If

            With .GTS_Sectioning_Local
                ' A count of 0 or less leaves the box empty, which TransferData turns back into 0
                ' when ControlDefined reports the box as not defined.
                If .MinSectionsInShortestPipe > 0 Then
                    TXT_Sectioning_Custom_MinSections.Text = .MinSectionsInShortestPipe.ToString
                End If
                TXT_RadialThermalNodes.Text = .RadialNodesPerLayer
                If .EstimatedMaxMachNumber > 0.0 Then
                    TXT_Sectioning_MaxMachNum.Text = .EstimatedMaxMachNumber
                End If
                ' The advanced panel starts collapsed only when both values equal the defaults
                ' that BTN_Default_Sectioning sets (Mach 1, 3 radial nodes). Any other value opens
                ' the panel so that it is visible.
                If .EstimatedMaxMachNumber = 1.0 And .RadialNodesPerLayer = 3 Then
                    RenveviaPanelXpand1.IsExpanded = False
                Else
                    RenveviaPanelXpand1.IsExpanded = True
                End If
            End With
        End With

        ' UpdateLayout can overwrite the Mach box with "1" when advanced options are off, so it
        ' runs after the box is filled.
        UpdateLayout()

    End Sub

    '======================================================================================================================================

    Friend Sub TransferData()

        With SectioningData_

            ' The conversions in this method throw on text that isn't numeric, so they depend on
            ' the boxes holding numbers. Units are saved only together with a temperature value.
            If Not String.IsNullOrEmpty(TXT_Sectioning_Custom_MaxTemp.Text) And ControlDefined(TXT_Sectioning_Custom_MaxTemp) Then
                .MaxTempEst = Convert.ToSingle(TXT_Sectioning_Custom_MaxTemp.Text)
                .MaxTempEst_Units = CMB_Sectioning_Custom_MaxTempUnits.Text
            Else
                ' An empty or undefined temperature box stores the same value that LoadData treats
                ' as "leave empty".
                .MaxTempEst = GetSpecialOutputFlags(3, False)
            End If

            If OPT_Transient_OutputResolution_Complete.Checked Then
                .OutputResolution = SolverGasTranSettings.OutputResolutionEnum.AllStations
            Else
                .OutputResolution = SolverGasTranSettings.OutputResolutionEnum.InletOutletStations
            End If

            With .GTS_Sectioning_Local
                ' An undefined box stores 0, the value for which LoadData leaves the box blank.
                If ControlDefined(TXT_Sectioning_Custom_MinSections) Then
                    .MinSectionsInShortestPipe = Convert.ToInt32(TXT_Sectioning_Custom_MinSections.Text)
                Else
                    .MinSectionsInShortestPipe = 0
                End If
                If ControlDefined(TXT_Sectioning_MaxMachNum) Then
                    .EstimatedMaxMachNumber = Convert.ToDouble(TXT_Sectioning_MaxMachNum.Text)
                Else
                    .EstimatedMaxMachNumber = 0
                End If
                ' Assigned from the box text by implicit conversion to the field's type.
                .RadialNodesPerLayer = TXT_RadialThermalNodes.Text
            End With

        End With

    End Sub

    ''' <summary>
    ''' Reapplies the read-only state of the Mach box and the panel positions.
    ''' </summary>
    Private Sub CHK_Sectioning_AutoSectioning_CheckedChanged(sender As Object, e As EventArgs)

        UpdateLayout()

    End Sub

    '======================================================================================================================================

    Friend Sub Update_Sectioning_Summary() Handles TXT_Sectioning_Custom_MaxTemp.TextChanged, TXT_Sectioning_Custom_MinSections.TextChanged

        '-----Setup--------------------------------------------------------------------------------------------------------------------------

        Dim FluidInitialized As Boolean = IsFluidAllDefined()
        ' TempOK and MinSectionsOK stay False when their box is empty or fails to parse. Every
        ' estimate below requires the flags it needs before it uses MaxTemp or MinSections.
        Dim TempOK As Boolean
        Dim MaxTemp As Double
        Dim MinSectionsOK As Boolean
        Dim MinSections As Integer

        Dim TotalTime As Single

        If Not String.IsNullOrEmpty(TXT_Sectioning_Custom_MaxTemp.Text) Then
            TempOK = Double.TryParse(TXT_Sectioning_Custom_MaxTemp.Text, MaxTemp)
            ' Converted to Rankine, the absolute scale used for the density, gamma and sonic
            ' velocity calls. If parsing failed, this converts 0, but TempOK then blocks its use.
            MaxTemp = ConvertTemperature(MaxTemp, CMB_Sectioning_Custom_MaxTempUnits.Text, "deg. R")
        End If
        If Not String.IsNullOrEmpty(TXT_Sectioning_Custom_MinSections.Text) Then
            MinSectionsOK = Integer.TryParse(TXT_Sectioning_Custom_MinSections.Text, MinSections)
        End If
        Dim TotalTimeDefined As Boolean
        ' Total time in seconds is defined only for a positive span with known units. For example,
        ' a 0 to 2 span in units that convert at 60 seconds each gives 120 s.
        If TransientData.StopTime > TransientData.StartTime AndAlso UnitsExist(TransientData.TimeUnits) Then
            TotalTimeDefined = True
            TotalTime = (TransientData.StopTime - TransientData.StartTime) * Units_Mod.Convert_To_seconds(TransientData.TimeUnits)
        End If
        Dim GridCourant As Boolean
        Dim GridCourantNum As Double
        ' A Courant factor of zero or less disables the time step and total steps estimates.
        If AdvancedTransientData.GridCourantFactor > 0.0 Then
            GridCourant = True
            GridCourantNum = AdvancedTransientData.GridCourantFactor
        End If


        '-----Shortest Pipe------------------------------------------------------------------------------------------------------------------

        If AllPipesJctsDefined Then
            ' ShortestPipeLength is in feet and is scaled into the preferred length units for
            ' display.
            LBL_SecSum_ShortestPipe.Text =
                String.Format("Shortest Pipe: {0:F} {1}", Units_Mod.Convert_From_Feet(ParameterData.PreferredUnits(0)) * ShortestPipeLength, ParameterData.PreferredUnits(0))
        Else
            LBL_SecSum_ShortestPipe.Text = "Shortest Pipe:  --- "
        End If

        '-----Ideal Section------------------------------------------------------------------------------------------------------------------

        Dim ShortestPipeIdealSection As Double
        Dim TotalPipeStations As Integer
        ' Ideal section = shortest length / minimum sections, for example 50 ft / 10 = 5 ft. Each
        ' pipe then adds CInt(length / section), which rounds to nearest with ties to even. A 23
        ' ft pipe gives 4.6 → 5, while 22.5 ft gives 4.5 → 4.
        If AllPipesJctsDefined AndAlso MinSectionsOK Then
            ShortestPipeIdealSection = ShortestPipeLength / MinSections
            LBL_SecSum_IdealSection.Text =
                String.Format("Ideal Section: {0:F} {1}", Units_Mod.Convert_From_Feet(ParameterData.PreferredUnits(0)) * ShortestPipeIdealSection, ParameterData.PreferredUnits(0))
            TotalPipeStations = 0
            For i = 1 To MaxPipeIndex
                TotalPipeStations = TotalPipeStations + CInt(PipeObj(i).LengthTotalFeet / ShortestPipeIdealSection)
            Next i
            LBL_SecSum_TotalStations.Text = String.Format("Total Stations: {0:N0}", TotalPipeStations)
        Else
            LBL_SecSum_IdealSection.Text = "Ideal Section:  --- "
            LBL_SecSum_TotalStations.Text = "Total Stations:  --- "
        End If

        '-----Max Sonic Velocity------------------------------------------------------------------------------------------------------------

        If AllPipesJctsDefined AndAlso FluidInitialized AndAlso TempOK Then

            'Find the highest steady pressure in the model
            Dim w As Double = 0.0
            Dim P As Single
            ' A stored MaxModelPressure of 0 means it has not been computed. The scan result is
            ' saved, so later summaries reuse it without rescanning the junctions.
            If SectioningData_.MaxModelPressure = 0 Then
                ' Takes the highest pressure, in psia, from the junction types whose known
                ' pressure, tank surface pressure or valve back pressure is read here. P is not
                ' reset between iterations, but a stale P is never above w, so it cannot raise the
                ' maximum.
                For i = 1 To MaxJctIndex
                    Select Case JctObj(i).JctType
                        Case 4
                            P = ConvertPressure(JctObj(i).JPresKnown.Pressure, JctObj(i).JPresKnown.PressureUnits, "psia", SystemData.PAmbientPSIA)
                        Case 2
                            P = ConvertPressure(JctObj(i).JTank.SurfacePressure, JctObj(i).JTank.SurfacePressureUnits, "psia", SystemData.PAmbientPSIA)
                        Case 8
                            If JctObj(i).JValve.ExitType = -1 Then
                                P = ConvertPressure(JctObj(i).JValve.BackPressure, JctObj(i).JValve.BackPressureUnits, "psia", SystemData.PAmbientPSIA)
                            End If
                    End Select
                    If P > w Then w = P
                Next i
                SectioningData_.MaxModelPressure = w
            Else
                w = SectioningData_.MaxModelPressure
            End If

            ' Hidden by default; it is shown only on the Chempak mixture early exit below.
            LBL_SecSum_CPMixture.Visible = False
            Try
                ' Fluid setup runs only while FluidData.FluidInitialized is False. If an exception
                ' occurs before the flag is set, the flag stays False, and the next summary
                ' attempts the setup again.
                If Not FluidData.FluidInitialized Then
                    Select Case SystemData.DatabaseSource
                        ' For a Chempak mixture, every estimate is blanked, the grid is refreshed,
                        ' and the method exits before the time step and total steps sections.
                        Case Is = 2, 3     ' Chempak

                            'No estimates for Chempak mixtures prior to solverload (FG/FL are unknown prior to solver load). Quit estimates if any Chempak mixture defined.
                            If SystemData.ProjectFluid(1).CPNumFluidsInMixture > 0 Then
                                FluidData.EstimatedSonicVel = 0.0
                                LBL_SecSum_CPMixture.Visible = True
                                LBL_SecSum_TotalSteps.Text = "Estimated Total Steps:  --- "
                                LBL_SecSum_MaxSonic.Text = "Estimated Max. Sonic Velocity:  --- "
                                LBL_SecSum_TimeStep.Text = "Estimated Time Step:  --- "
                                LBL_SecSum_TotalComputations.Text = "Estimated Total Pipe Computations:  --- "
                                LoadSectioningDetailsGrid()
                                Exit Sub
                            End If

                            ChempakInitialize(1, SystemData.NumberOfProjectFluids, Nothing)
                            Dim ChempakError As Integer
                            With FluidData
                                ' Rg is the universal gas constant divided by the value Chempak
                                ' returns for property code 9 at the model's maximum pressure and
                                ' the maximum temperature.
                                .FluidRg = GasProperties_Mod.UniversalGasConstant / Chempak.RENVEVIAGetChempakPropertyPT(9, w, MaxTemp, 0, ChempakError, 0, True, 1)
                            End With
                            SetupSolverOnlyArrays_Arrow(False)

                        Case Is = 6, 7     ' RefProp

                            ConfigureProjectFluidCompositionArrays(0)

                            ' The not-found lists are checked in this order, and only the first
                            ' non-empty one sets SolverError. Setup continues after setting it.
                            If SystemFluidIRsNotFound.Count > 0 Then
                                SolverError = SolverErrorEnum.REFPROP_FLUID_NOT_FOUND_INTERNAL
                            ElseIf MixtureFluidIRsNotFound.Count > 0 Then
                                SolverError = SolverErrorEnum.REFPROP_MIXTURE_COMPONENT_NOT_FOUND
                            ElseIf ConvectionFluidsNotFound.Count > 0 Then
                                SolverError = SolverErrorEnum.REFPROP_FLUID_NOT_FOUND_EXTERNAL
                            End If

                            Dim XMOLE As Double

                            'RefProp only accepts Mole fraction inputs. If mass fractions are provided, the non-weighted molecular weight cannot be determined. For mass fractions
                            'the gas constant will need to be calculated when all of the remaining flow values have been set up. This isn't possible at this stage of the solver
                            'initialization, so Rg will be determined a little later in the solver setup.
                            If ComponentData.SystemData.FractionUnitsType = 1 Then
                                RefProp.XMOLEdll(ComponentData.SystemData.ProjectFluid(1).RefPropComposition(0), ComponentData.SystemData.ProjectFluid(1).RefPropComposition(0), XMOLE)
                            ElseIf ComponentData.SystemData.FractionUnitsType = 2 Then
                                RefProp.WMOLdll(ComponentData.SystemData.ProjectFluid(1).RefPropComposition(0), XMOLE)
                            End If
                            ' XMOLE comes from XMOLEdll or WMOLdll depending on FractionUnitsType.
                            ' Rg is the universal constant divided by that molecular weight.
                            FluidData.FluidRg = GasProperties_Mod.UniversalGasConstant / XMOLE

                            'Setup RefProp for Heat Transfer stuff - Non flow related, like getting the diameter, wall properties and fluid temp parameters,
                            'along with insulation and ground values too.
                            SetupSolverOnlyArrays_Arrow(False)
                            ConfigureProjectFluidCompositionArrays(0)

                            PipeObj(1).FluidComposition = ComponentData.SystemData.ProjectFluid(1).RefPropComposition

                        Case Is = 4     ' Water
                            FluidData.FluidRg = 0.11022720348367009

                        ' Both the GasDyn code and DataFluidModel.XStream use the project fluid's
                        ' stored molecular weight for Rg.
                        Case Is = 1, DataFluidModel.XStream       ' GasDyn, the program's own gas model
                            SetupTPLimits()
                            SetupSolverOnlyArrays_Arrow(False)
                            FluidData.FluidRg = GasProperties_Mod.UniversalGasConstant / ComponentData.SystemData.ProjectFluid(1).MolecularWeight
                    End Select

                    FluidData.FluidInitialized = True

                End If

                Dim gamma As Double
                Dim density As Double

                ' Density and gamma are evaluated at the highest model pressure and the maximum
                ' temperature. A negative result from either raises PropertyModelException, which
                ' the Catch below turns into an error message and a zero sonic velocity.
                density = SolverGasTransFluidProperties.XStream_Density_Static(w, MaxTemp, -1)
                gamma = SolverGasTransFluidProperties.XStream_Gamma(w, density)

                If gamma < 0.0 OrElse density < 0.0 Then Throw New SolverGasTransFluidProperties.PropertyModelException

                ' A zero sonic velocity from the Catch also blocks the time step estimate, which
                ' requires EstimatedSonicVel > 0.
                FluidData.EstimatedSonicVel = SOLVMOD2.A_calc(MaxTemp, 1.0, gamma, FluidData.FluidRg)
                LBL_SecSum_MaxSonic.Text =
                    String.Format("Estimated Max. Sonic Velocity: {0:F} {1}", Units_Mod.Convert_From_FPS(ParameterData.PreferredUnits(3)) * FluidData.EstimatedSonicVel, ParameterData.PreferredUnits(3))
            Catch ex As Exception
                FluidData.EstimatedSonicVel = 0
                LBL_SecSum_MaxSonic.Text = "Estimated Max. Sonic Velocity: Error calculating properties"
            End Try
        Else
            LBL_SecSum_MaxSonic.Text = "Estimated Max. Sonic Velocity:  --- "
        End If

        '-----Time Step----------------------------------------------------------------------------------------------------------------------

        Dim TimeStep As Double
        ' Time step = section length / sonic velocity / Courant factor. For example, 5 ft / 1000
        ' ft/s / 0.5 gives 0.01 s.
        If AllPipesJctsDefined AndAlso MinSectionsOK AndAlso FluidInitialized AndAlso TempOK AndAlso GridCourant AndAlso FluidData.EstimatedSonicVel > 0.0 Then
            TimeStep = ShortestPipeIdealSection / FluidData.EstimatedSonicVel / GridCourantNum
            LBL_SecSum_TimeStep.Text = String.Format("Estimated Time Step: {0:0.000000e+00} seconds", TimeStep)
        Else
            LBL_SecSum_TimeStep.Text = "Estimated Time Step:  --- "
        End If

        '-----Total Steps--------------------------------------------------------------------------------------------------------------------

        If AllPipesJctsDefined AndAlso MinSectionsOK AndAlso FluidInitialized AndAlso TempOK AndAlso GridCourant AndAlso TotalTimeDefined AndAlso TimeStep > 0.0 Then
            ' Steps = total time / time step rounded by NearLong, for example 120 s / 0.01 s =
            ' 12,000. Multiplying by 50 stations gives 600,000 computations. Both are Long because
            ' this product can exceed the Int32 range.
            Dim TotalSteps As Long = CodeBase.NearLong(TotalTime / TimeStep, False)
            Dim TotalPipeComputations As Long = TotalSteps * TotalPipeStations
            LBL_SecSum_TotalSteps.Text = String.Format("Estimated Total Steps: {0:N0}", TotalSteps)
            LBL_SecSum_TotalComputations.Text = String.Format("Estimated Total Pipe Computations: {0:N0}", TotalPipeComputations)
        Else
            LBL_SecSum_TotalSteps.Text = "Estimated Total Steps:  --- "
            LBL_SecSum_TotalComputations.Text = "Estimated Total Pipe Computations:  --- "
        End If

        '-----Load Pipe Count Grid-----------------------------------------------------------------------------------------------------------

        LoadSectioningDetailsGrid()

    End Sub

    '======================================================================================================================================

    Private Sub LoadSectioningDetailsGrid()

        With GRD_SectioningDetails
            Dim SectionLength As String
            Dim PipeSectionCount As String

            ' Cells are read-only. The grid is cleared down to its header row before the pipes are
            ' added.
            .Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDNone

            GRD_SectioningDetails.Clear()
            GRD_SectioningDetails.Rows = 1
            GRD_SectioningDetails.Cols = 3
            GRD_SectioningDetails.FixedCols = 1
            GRD_SectioningDetails.FixedRows = 1

            .TextMatrix(0, 0) = "Pipe"
            .TextMatrix(0, 1) = "Length " & AddParen(ParameterData.PreferredUnits(0), False)
            .TextMatrix(0, 2) = "Section Count"

            Dim SectionLengthNum As Single
            ' SectionLengthNum stays 0 when the box is empty, doesn't parse or is not positive, or
            ' when there is no shortest pipe length. A 0 makes every section count "Undefined".
            If Not String.IsNullOrEmpty(TXT_Sectioning_Custom_MinSections.Text) And ShortestPipeLength > 0 Then
                Dim MinSections As Integer
                If Integer.TryParse(TXT_Sectioning_Custom_MinSections.Text, MinSections) AndAlso MinSections > 0 Then
                    SectionLengthNum = ShortestPipeLength / MinSections
                End If
            End If

            For i = 1 To MaxPipeIndex
                If UnitsExist(PipeObj(i).LengthUnits) Then
                    ' The displayed length is converted from the pipe's own units to the preferred
                    ' units, with two decimals. The count below instead uses the length in feet,
                    ' matching SectionLengthNum.
                    SectionLength = FormatNumber(GetConversionFactor(0, PipeObj(i).LengthUnits, ParameterData.PreferredUnits(0)) * PipeObj(i).LengthTotal, 2)
                Else
                    SectionLength = "Undefined"
                End If

                If UnitsExist(PipeObj(i).LengthUnits) And SectionLengthNum > 0 Then
                    ' Uses the same rounding as the Total Stations sum in
                    ' Update_Sectioning_Summary, so the grid's counts add up to that total.
                    PipeSectionCount = CInt(PipeObj(i).LengthTotalFeet / SectionLengthNum)
                Else
                    PipeSectionCount = "Undefined"
                End If

                ' The tab-separated text fills the three columns: pipe number, length and section
                ' count.
                GRD_SectioningDetails.AddItem(PipeObj(i).Number & vbTab & SectionLength & vbTab & PipeSectionCount)
            Next i

            SizeGridGeneric(GRD_SectioningDetails, 10, 0, False, False)
            ' Section counts are left-aligned.
            GRD_SectioningDetails.ColAlignment(2) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignLeftCenter

        End With

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Setting these texts fires the TextChanged handlers, so the summary and validation icons
    ''' refresh. Mach 1 with 3 radial nodes is the pair for which LoadData collapses the advanced
    ''' panel.
    ''' </summary>
    Private Sub BTN_Default_Sectioning_Click(sender As Object, e As EventArgs) Handles BTN_Default_Sectioning.Click
        TXT_Sectioning_Custom_MinSections.Text = "10"
        OPT_Transient_OutputResolution_Complete.Checked = True
        TXT_Sectioning_MaxMachNum.Text = "1"
        TXT_RadialThermalNodes.Text = "3"

    End Sub

    Private Sub ValidateInputs(sender As Object, e As EventArgs) Handles TXT_Sectioning_MaxMachNum.TextChanged, TXT_Sectioning_Custom_MaxTemp.TextChanged, TXT_Sectioning_Custom_MinSections.TextChanged
        ' The min sections box is flagged when the text fails ValueOK's integer check against the
        ' limits given here.
        If ValueOK(TXT_Sectioning_Custom_MinSections.Text, 0, False, Int32.MaxValue, True, ValidationDataType.Int) Then
            HideControlUndefinedIcon(TXT_Sectioning_Custom_MinSections)
        Else
            ShowControlUndefinedIcon(TXT_Sectioning_Custom_MinSections, ArrowDirection.Right, Nothing, "")
        End If

        ' The max temperature box is flagged when it is empty, not a number, or not above zero
        ' once converted to Rankine, which is absolute zero.
        If String.IsNullOrEmpty(TXT_Sectioning_Custom_MaxTemp.Text) Then
            ShowControlUndefinedIcon(TXT_Sectioning_Custom_MaxTemp, ArrowDirection.Right, Nothing, "")
        ElseIf Not Single.TryParse(TXT_Sectioning_Custom_MaxTemp.Text, 0.0) Then
            ShowControlUndefinedIcon(TXT_Sectioning_Custom_MaxTemp, ArrowDirection.Right, Nothing, "")
        ElseIf Not (ConvertTemperature(CSingle(TXT_Sectioning_Custom_MaxTemp.Text, False, False), CMB_Sectioning_Custom_MaxTempUnits.Text, "deg. R") > 0.0) Then
            ShowControlUndefinedIcon(TXT_Sectioning_Custom_MaxTemp, ArrowDirection.Right, Nothing, "")
        Else
            HideControlUndefinedIcon(TXT_Sectioning_Custom_MaxTemp)
        End If

    End Sub

    Friend Sub UpdateLayout()

        ' With advanced options off, the Mach box becomes read-only and grey and is forced to "1".
        ' That text change fires ValidateInputs.
        If SectioningData_.GTS_Sectioning_Local.ShowAdvancedOptions Then
            TXT_Sectioning_MaxMachNum.ReadOnly = False
            TXT_Sectioning_MaxMachNum.BackColor = Color.White
            LBL_Sectioning_MaxMachNum.Text = "Estimated Maximum Pipe Mach Number During Transient:"
        Else
            TXT_Sectioning_MaxMachNum.ReadOnly = True
            TXT_Sectioning_MaxMachNum.BackColor = SystemColors.ControlLight
            LBL_Sectioning_MaxMachNum.Text = "Estimated Maximum Pipe Mach Number During Transient (default):"
            TXT_Sectioning_MaxMachNum.Text = "1"
        End If

        PositionPanels()

    End Sub

    Private Sub LBL_MaxMachNumberHelp_Click(sender As Object, e As EventArgs) Handles LBL_MaxMachNumberHelp.Click
        ShowMessage("An input value of 1 will ensure stability. For simulations with lower maximum Mach Numbers, reducing this input value can improve accuracy and runtime." & vbNewLine + vbNewLine +
                    "If Mach Numbers higher than this input value are encountered during simulation, the results will not be valid, and the simulation can become unstable or fail to converge.",
                    MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, -1, MessageBoxDefaultButton.Button1, Nothing, 0)
    End Sub

    Private Sub PositionPanels() Handles RenveviaPanelXpand1.PanelExpanded, RenveviaPanelXpand3.PanelExpanded, RenveviaPanelXpand1.PanelContracted,
                                         RenveviaPanelXpand3.PanelContracted


        ' The 200 px difference matches RenveviaPanelXpand3's expanded height (225) minus its
        ' header height (25).
        If RenveviaPanelXpand3.IsExpanded Then
            ' The details frame is resized for the state of RenveviaPanelXpand3, and
            ' RenveviaPanelXpand1 is placed 5 px below the frame so that the panels never overlap.
            FRM_SectioningDetails.Height = 325
        Else
            FRM_SectioningDetails.Height = 125
        End If

        RenveviaPanelXpand1.Top = FRM_SectioningDetails.Bottom + 5

    End Sub
    Private Sub PositionPanels(p As RENVEVIAPanelXpand) Handles RenveviaPanelXpand1.PanelExpanded, RenveviaPanelXpand3.PanelExpanded, RenveviaPanelXpand1.PanelContracted,
                                         RenveviaPanelXpand3.PanelContracted

    End Sub

    Private Sub RenveviaPanelXpand3_Paint(sender As Object, e As PaintEventArgs) Handles RenveviaPanelXpand3.Paint

    End Sub

    ''' <summary>
    ''' Explains how the radial node count divides the wall and insulation layers.
    ''' </summary>
    Private Sub LBL_RadialMoreInfo_Click(sender As Object, e As EventArgs) Handles LBL_RadialMoreInfo.Click
        ShowMessage("When a non-adiabatic pipe heat transfer model is in use, the fluid, pipe wall, and any insulation layers, must be divided into radial nodes. " + Environment.NewLine + Environment.NewLine +
                    "Every wall or insulation layer is divided into an equal number of radial nodes, regardless of layer thickness. The number of nodes includes the inner and outer surfaces of the layer. For example, " +
                    "a value of three for a pipe wall without insulation would calculate temperatures for the bulk fluid temperature, the inner pipe surface, the outer pipe surface, and a single intermediate point within the pipe wall halfway between the inner and outer pipe surfaces.",
                    MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, -1, MessageBoxDefaultButton.Button1, Nothing, 0)
    End Sub


End Class
