Imports CodeBase.AnalysisSetup
Imports CodeBase.GOMessaging

''' <summary>
''' Settings panel for the advanced gas transient solver options. Every numeric box has a matching
''' field in GTS_Advanced_Local, where -1 (Single.MinValue for the temperature margin) means not
''' set. Values come in through LoadData and go out through TransferData; nothing is written back
''' while the user types.
''' </summary>
Public Class AS_AdvancedTransientParameters_xStreamUC


    ''' <summary>
    ''' Starts True and stays True while the constructor loads data, hooks the handlers and runs the
    ''' first validation pass. The constructor's last statement sets it False, and nothing else in
    ''' this class changes it afterwards.
    ''' </summary>
    Private LoadFlag As Boolean = True
    ''' <summary>
    ''' Friend so that code outside the class can read the results after calling TransferData.
    ''' LoadData reads GTS_Advanced_Local from it, while TransferData and the default button write
    ''' GTS_Advanced_Local into it, so it is the one store the controls are kept in step with.
    ''' </summary>
    Friend AdvancedTransientData As MiscData

    ''' <summary>
    ''' The steps run in a fixed order: copy the input, fill the boxes, hook TextChanged on every
    ''' text box, mark every box once, then clear LoadFlag. The panel is ready for TransferData as
    ''' soon as New returns, with no separate load call needed.
    ''' </summary>
    Friend Sub New(ByVal AdvancedTransientDataIn As MiscData)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        AdvancedTransientData = New MiscData
        ' Edits go to this new MiscData rather than to AdvancedTransientDataIn. TransferData and
        ' the default button both write into AdvancedTransientData, so the caller reads the
        ' results from it after calling TransferData.
        AdvancedTransientData.CopyMeFrom(AdvancedTransientDataIn, AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP)

        'add data to controls.
        LoadData()

        ' Handlers are attached only after LoadData has filled the boxes, so loading does not run
        ' ValidateInput once per field. The explicit call on the next line then marks every box in
        ' a single pass, including boxes LoadData left empty.
        AddValidateEvents(Me)

        ' ValidateInput ignores sender and e, so Nothing is enough here. Without this call, a box
        ' left blank by LoadData would show no icon until something is typed.
        ValidateInput(Nothing, Nothing)

        ' Cleared only after the first ValidateInput pass, so LoadFlag is True for the whole of
        ' the constructor.
        LoadFlag = False

    End Sub

    ''' <summary>
    ''' Handles Disposed rather than a closing event, so this runs when the control itself is
    ''' disposed. Any exception from DisposeControls is caught here and goes no further.
    ''' </summary>
    Private Sub FrmClosing(sender As Object, e As EventArgs) Handles MyBase.Disposed
        Try
            ' Me is passed as the root, the same root AddValidateEvents started from in New.
            CommonControls.DisposeControls(Me)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Walks the control tree recursively so that text boxes inside Panel1 and the group box are
    ''' reached. Only TextBox.TextChanged is hooked, so check boxes are never validated. Calling
    ''' this a second time would attach the handler again and run every check twice per keystroke.
    ''' </summary>
    Private Sub AddValidateEvents(ByVal ControlIn As Control)

        Dim ctl As Control

        ' Text boxes are not searched for children; only other controls with a non-empty Controls
        ' collection are recursed into.
        For Each ctl In ControlIn.Controls

            ' TypeOf also matches any class derived from TextBox, so such boxes get the handler
            ' too. A matched box is never searched for children, even if it has some.
            If TypeOf ctl Is TextBox Then

                ' The handler stays attached for the life of the box, since nothing here calls
                ' RemoveHandler. Every box shares the same method, so ValidateInput never needs
                ' sender to know which box changed.
                AddHandler ctl.TextChanged, AddressOf ValidateInput

            Else
                ' A container with no children ends that branch. For a text box inside a group box
                ' inside a panel, the calls go Me, then the panel, then the group box, which hooks
                ' the text box: three calls deep.
                If ctl.Controls.Count > 0 Then
                    AddValidateEvents(ctl)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Copies GTS_Advanced_Local into the controls. It only sets text and never clears it, because
    ''' a numeric box is written only when its field passes its not-set test. That is why one method
    ''' can serve both the first load in New, where every box starts blank, and the reset from the
    ''' default button, where boxes may already hold typed text.
    ''' </summary>
    Private Sub LoadData()

        With AdvancedTransientData.GTS_Advanced_Local

            ' Check boxes are copied without a test because they have no not-set marker.
            ' TransferData likewise writes them back every time.
            CHK_Adv_CreateTransientDebugFile.Checked = .GasTranDebug_WriteDebugToFile

            CHK_Adv_LimitToSaturation.Checked = .LimitPropertiesToSaturation

            CHK_Adv_HaltOnCondensation.Checked = .HaltSolverWhenCondensationEncountered

            ' The test is strictly greater than -1, so -1 and any lower value leave the box as it
            ' is, while 0 is shown. For example, MachChoke = 0.9 puts "0.9" in the box, and
            ' MachChoke = -1 or -3 writes nothing.
            If .MachChoke > -1 Then
                TXT_Adv_MachChoke.Text = .MachChoke
            End If

            ' FiniteTank_PSI follows the MachChoke rule: a stored 0 is shown as "0", and a stored
            ' -1 leaves the box alone.
            If .FiniteTank_PSI > -1 Then
                TXT_Adv_FiniteTankPsi.Text = .FiniteTank_PSI
            End If


            ' Warning thresholds use the same strictly-greater-than -1 test as the solver values
            ' above. A threshold stored as 0.7 shows "0.7", and a stored -1 leaves the box blank
            ' on the first load.
            If .Warn_ExcessivePipeMach_Amount > -1 Then
                TXT_Adv_ExcessivePipeMachWarn.Text = .Warn_ExcessivePipeMach_Amount
            End If

            If .Warn_Substantial_MachIncrease_Amount > -1 Then
                TXT_Adv_MachIncreaseWarn.Text = .Warn_Substantial_MachIncrease_Amount
            End If

            ' This field uses Single.MinValue as its not-set marker instead of -1, because a
            ' negative margin is a valid entry here and ValidateInput accepts the whole Single
            ' range for it. For example, a stored -1 is shown in this box, while -1 in any other
            ' field means blank.
            If .Warn_MaxTempLowerMargin_Rankine > Single.MinValue Then
                TXT_Adv_MaxTransTempTooLowWarn.Text = .Warn_MaxTempLowerMargin_Rankine
            End If


            ' The condensation margin goes back to the -1 rule, unlike the temperature margin just
            ' above: a stored 0 is shown and a stored -1 is not.
            If .Warn_Condensation_Margin_Amount > -1 Then
                TXT_Adv_SaturationTempMarginWarn.Text = .Warn_Condensation_Margin_Amount
            End If


            If .Warn_MaxMachLowerThanEstimate_Margin > -1 Then
                TXT_Adv_MachMarginWarn.Text = .Warn_MaxMachLowerThanEstimate_Margin
            End If


            ' The iteration limit is displayed like the other fields and differs only on the way
            ' back, where TransferData parses it as Int32. A stored 500 shows "500".
            If .GeneralInternalIterationLimit > -1 Then
                TXT_Adv_InternalIterationLimit.Text = .GeneralInternalIterationLimit
            End If

            ' This check box is read among the numeric fields rather than with the other check
            ' boxes, and TransferData writes it back at the matching point.
            CHK_Adv_AllowSmallObjConvergence.Checked = .AllowSmallObjectiveConvergence

            ' From here through StaticPressOutflowKFactor_Tol, each tolerance field fills one box
            ' under the same > -1 rule, and ValidateInput checks all of these boxes with the same
            ' bounds.
            If .BranchMass_Tol > -1 Then
                TXT_Adv_BranchMassTol.Text = .BranchMass_Tol
            End If

            If .CompCurve_Tol > -1 Then
                TXT_Adv_CompCurveTol.Text = .CompCurve_Tol
            End If

            If .CompCurveEnergy_Tol > -1 Then
                TXT_Adv_CompCurveEnergyTol.Text = .CompCurveEnergy_Tol
            End If

            ' Box and field names do not always match: CompFixed_Tol fills the box named
            ' CompControlledTol, and CompFixedEnergy_Tol fills CompControlledEnergyTol.
            ' TransferData uses the same pairs, so a change to one side must be made in both
            ' methods.
            If .CompFixed_Tol > -1 Then
                TXT_Adv_CompControlledTol.Text = .CompFixed_Tol
            End If

            If .CompFixedEnergy_Tol > -1 Then
                TXT_Adv_CompControlledEnergyTol.Text = .CompFixedEnergy_Tol
            End If


            If .ControlValveParam_Tol > -1 Then
                TXT_Adv_ControlValveTol.Text = .ControlValveParam_Tol
            End If

            If .CvFromFlow_Tol > -1 Then
                TXT_Adv_CvFromFlowTol.Text = .CvFromFlow_Tol
            End If

            If .ExitCdSubsonic_Tol > -1 Then
                TXT_Adv_ExitCdSubsonicTol.Text = .ExitCdSubsonic_Tol
            End If

            ' ExitCdA_Tol fills the box named ExitCdASonicTol, and the inline pair below follows
            ' the same naming, with InlineCdA_Tol going into InlineCdASonicTol.
            If .ExitCdA_Tol > -1 Then
                TXT_Adv_ExitCdASonicTol.Text = .ExitCdA_Tol
            End If

            If .ExitCv_Tol > -1 Then
                TXT_Adv_ExitCvTol.Text = .ExitCv_Tol
            End If

            If .FiniteTankMassDens_Tol > -1 Then
                TXT_Adv_FiniteTankMassDens.Text = .FiniteTankMassDens_Tol
            End If

            ' FiniteTankEnerDens_Tol fills FiniteTankEnergyDens. The tank pressure and temperature
            ' fields below use PStag and TStag in the field names, but Press and Temp in the box
            ' names.
            If .FiniteTankEnerDens_Tol > -1 Then
                TXT_Adv_FiniteTankEnergyDens.Text = .FiniteTankEnerDens_Tol
            End If

            If .FiniteTankPStag_Tol > -1 Then
                TXT_Adv_FiniteTankPressTol.Text = .FiniteTankPStag_Tol
            End If

            If .FiniteTankTStag_Tol > -1 Then
                TXT_Adv_FiniteTankTempTol.Text = .FiniteTankTStag_Tol
            End If

            ' The five inline tolerances fill their boxes in the same order in which ValidateInput
            ' checks them.
            If .InlineCdSubsonic_Tol > -1 Then
                TXT_Adv_InlineCdSubsonicTol.Text = .InlineCdSubsonic_Tol
            End If

            If .InlineCdA_Tol > -1 Then
                TXT_Adv_InlineCdASonicTol.Text = .InlineCdA_Tol
            End If

            If .InlineCv_Tol > -1 Then
                TXT_Adv_InlineCvTol.Text = .InlineCv_Tol
            End If

            If .InlineKFactor_Tol > -1 Then
                TXT_Adv_InlineKFactorTol.Text = .InlineKFactor_Tol
            End If

            If .InlineResistCurve_Tol > -1 Then
                TXT_Adv_InlineResistCurveTol.Text = .InlineResistCurve_Tol
            End If

            If .KnownMassFlow_Tol > -1 Then
                TXT_Adv_KnownMassTol.Text = .KnownMassFlow_Tol
            End If

            If .KnownSonic_Tol > -1 Then
                TXT_Adv_KnownSonicTol.Text = .KnownSonic_Tol
            End If

            ' SonicAreaKnownMassFlow_Tol fills the box named SonicAreaFromFlowTol.
            If .SonicAreaKnownMassFlow_Tol > -1 Then
                TXT_Adv_SonicAreaFromFlowTol.Text = .SonicAreaKnownMassFlow_Tol
            End If

            ' The four stagnation tolerances fill boxes named Stag...Tol, dropping Press from the
            ' field names, and the two static K-factor tolerances after them do the same.
            If .StagPressInflow_Tol > -1 Then
                TXT_Adv_StagInflowTol.Text = .StagPressInflow_Tol
            End If

            If .StagPressInflowKFactor_Tol > -1 Then
                TXT_Adv_StagInflowKTol.Text = .StagPressInflowKFactor_Tol
            End If

            If .StagPressOutflow_Tol > -1 Then
                TXT_Adv_StagOutflowTol.Text = .StagPressOutflow_Tol
            End If

            If .StagPressOutflowKFactor_Tol > -1 Then
                TXT_Adv_StagOutflowKTol.Text = .StagPressOutflowKFactor_Tol
            End If

            If .StaticPressInflowKFactor_Tol > -1 Then
                TXT_Adv_StaticInflowKTol.Text = .StaticPressInflowKFactor_Tol
            End If

            If .StaticPressOutflowKFactor_Tol > -1 Then
                TXT_Adv_StaticOutflowKTol.Text = .StaticPressOutflowKFactor_Tol
            End If

            ' BranchAbsolutePressureBand is the last field that uses the > -1 test.
            If .BranchAbsolutePressureBand > -1 Then
                TXT_Adv_BranchAbsPressureBand.Text = .BranchAbsolutePressureBand
            End If

            ' The three bypass values use <> -1 instead, so only the exact marker is skipped. A
            ' stored -5 is shown as "-5", while -5 in a tolerance field would leave its box
            ' unchanged. This fits ValidateInput accepting negatives for these boxes.
            If .BypassArrowInitialPressure_psia <> -1 Then
                TXT_Adv_BypassPressure.Text = .BypassArrowInitialPressure_psia
            End If
            If .BypassArrowInitialVelocity_fps <> -1 Then
                TXT_Adv_BypassVelocity.Text = .BypassArrowInitialVelocity_fps
            End If
            If .BypassArrowInitialTemperature_rankine <> -1 Then
                TXT_Adv_BypassTemperature.Text = .BypassArrowInitialTemperature_rankine
            End If

            ' This method copies five check boxes in all, each without a not-set test, and this is
            ' the last of them.
            CHK_Adv_CalculateAxialConduction.Checked = .ConsiderAxialHeatTransfer

        End With


    End Sub


    ''' <summary>
    ''' Copies every control back into GTS_Advanced_Local, in the same order as LoadData. Each
    ''' numeric box is parsed only when Graphics.ControlDefined is true for it; otherwise its field
    ''' gets the not-set marker that LoadData skips. There is no Try here, so the first Convert call
    ''' that throws ends the method. The fields before it are then already updated, and the fields
    ''' after it still hold their previous values.
    ''' </summary>
    Friend Sub TransferData()

        With AdvancedTransientData.GTS_Advanced_Local


            ' Check boxes are written unconditionally, so their current state always replaces the
            ' stored one.
            .GasTranDebug_WriteDebugToFile = CHK_Adv_CreateTransientDebugFile.Checked

            .LimitPropertiesToSaturation = CHK_Adv_LimitToSaturation.Checked

            .HaltSolverWhenCondensationEncountered = CHK_Adv_HaltOnCondensation.Checked

            If Graphics.ControlDefined(TXT_Adv_MachChoke) Then
                .MachChoke = Convert.ToDouble(TXT_Adv_MachChoke.Text)
            Else
                ' -1 is the marker LoadData tests with > -1, so a box left undefined here loads
                ' back blank next time.
                .MachChoke = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_FiniteTankPsi) Then
                .FiniteTank_PSI = Convert.ToDouble(TXT_Adv_FiniteTankPsi.Text)
            Else
                .FiniteTank_PSI = -1
            End If


            ' The warning thresholds follow the same parse-or-minus-one pattern as the two solver
            ' values above.
            If Graphics.ControlDefined(TXT_Adv_ExcessivePipeMachWarn) Then
                .Warn_ExcessivePipeMach_Amount = Convert.ToDouble(TXT_Adv_ExcessivePipeMachWarn.Text)
            Else
                .Warn_ExcessivePipeMach_Amount = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_MachIncreaseWarn) Then
                .Warn_Substantial_MachIncrease_Amount = Convert.ToDouble(TXT_Adv_MachIncreaseWarn.Text)
            Else
                .Warn_Substantial_MachIncrease_Amount = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_MaxTransTempTooLowWarn) Then
                ' A negative entry such as "-20" is stored as -20 and shown again by LoadData,
                ' since only Single.MinValue is skipped there.
                .Warn_MaxTempLowerMargin_Rankine = Convert.ToDouble(TXT_Adv_MaxTransTempTooLowWarn.Text)
            Else
                ' Keep this marker in step with the Single.MinValue test in LoadData. Writing -1
                ' here would load back as a real margin of -1.
                .Warn_MaxTempLowerMargin_Rankine = Single.MinValue
            End If

            If Graphics.ControlDefined(TXT_Adv_SaturationTempMarginWarn) Then
                .Warn_Condensation_Margin_Amount = Convert.ToDouble(TXT_Adv_SaturationTempMarginWarn.Text)
            Else
                .Warn_Condensation_Margin_Amount = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_MachMarginWarn) Then
                .Warn_MaxMachLowerThanEstimate_Margin = Convert.ToDouble(TXT_Adv_MachMarginWarn.Text)
            Else
                .Warn_MaxMachLowerThanEstimate_Margin = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_InternalIterationLimit) Then
                ' Convert.ToInt32 throws FormatException on text with a decimal part such as
                ' "10.5" and OverflowException above 2147483647. This matches the Int type and
                ' Integer.MaxValue ceiling used for this box in ValidateInput.
                .GeneralInternalIterationLimit = Convert.ToInt32(TXT_Adv_InternalIterationLimit.Text)
            Else
                ' -1 fails LoadData's > -1 test for this field, so the box comes back empty.
                .GeneralInternalIterationLimit = -1
            End If

            ' Written at the same point in the sequence where LoadData reads it.
            .AllowSmallObjectiveConvergence = CHK_Adv_AllowSmallObjConvergence.Checked


            ' From here through StaticPressOutflowKFactor_Tol, each box is paired with the same
            ' field as in LoadData, including the pairs whose names differ.
            If Graphics.ControlDefined(TXT_Adv_BranchMassTol) Then
                .BranchMass_Tol = Convert.ToDouble(TXT_Adv_BranchMassTol.Text)
            Else
                .BranchMass_Tol = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_CompCurveTol) Then
                .CompCurve_Tol = Convert.ToDouble(TXT_Adv_CompCurveTol.Text)
            Else
                .CompCurve_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_CompCurveEnergyTol) Then
                .CompCurveEnergy_Tol = Convert.ToDouble(TXT_Adv_CompCurveEnergyTol.Text)
            Else
                .CompCurveEnergy_Tol = -1
            End If


            ' CompControlledTol is read into CompFixed_Tol, the reverse of LoadData's pairing, so
            ' both methods must stay in step if either side is renamed.
            If Graphics.ControlDefined(TXT_Adv_CompControlledTol) Then
                .CompFixed_Tol = Convert.ToDouble(TXT_Adv_CompControlledTol.Text)
            Else
                .CompFixed_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_CompControlledEnergyTol) Then
                .CompFixedEnergy_Tol = Convert.ToDouble(TXT_Adv_CompControlledEnergyTol.Text)
            Else
                .CompFixedEnergy_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_ControlValveTol) Then
                .ControlValveParam_Tol = Convert.ToDouble(TXT_Adv_ControlValveTol.Text)
            Else
                .ControlValveParam_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_CvFromFlowTol) Then
                .CvFromFlow_Tol = Convert.ToDouble(TXT_Adv_CvFromFlowTol.Text)
            Else
                .CvFromFlow_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_ExitCdSubsonicTol) Then
                .ExitCdSubsonic_Tol = Convert.ToDouble(TXT_Adv_ExitCdSubsonicTol.Text)
            Else
                .ExitCdSubsonic_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_ExitCdASonicTol) Then
                .ExitCdA_Tol = Convert.ToDouble(TXT_Adv_ExitCdASonicTol.Text)
            Else
                .ExitCdA_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_ExitCvTol) Then
                .ExitCv_Tol = Convert.ToDouble(TXT_Adv_ExitCvTol.Text)
            Else
                .ExitCv_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_FiniteTankMassDens) Then
                .FiniteTankMassDens_Tol = Convert.ToDouble(TXT_Adv_FiniteTankMassDens.Text)
            Else
                .FiniteTankMassDens_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_FiniteTankEnergyDens) Then
                .FiniteTankEnerDens_Tol = Convert.ToDouble(TXT_Adv_FiniteTankEnergyDens.Text)
            Else
                .FiniteTankEnerDens_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_FiniteTankPressTol) Then
                .FiniteTankPStag_Tol = Convert.ToDouble(TXT_Adv_FiniteTankPressTol.Text)
            Else
                .FiniteTankPStag_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_FiniteTankTempTol) Then
                .FiniteTankTStag_Tol = Convert.ToDouble(TXT_Adv_FiniteTankTempTol.Text)
            Else
                .FiniteTankTStag_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_InlineCdSubsonicTol) Then
                .InlineCdSubsonic_Tol = Convert.ToDouble(TXT_Adv_InlineCdSubsonicTol.Text)
            Else
                .InlineCdSubsonic_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_InlineCdASonicTol) Then
                .InlineCdA_Tol = Convert.ToDouble(TXT_Adv_InlineCdASonicTol.Text)
            Else
                .InlineCdA_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_InlineCvTol) Then
                .InlineCv_Tol = Convert.ToDouble(TXT_Adv_InlineCvTol.Text)
            Else
                .InlineCv_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_InlineKFactorTol) Then
                .InlineKFactor_Tol = Convert.ToDouble(TXT_Adv_InlineKFactorTol.Text)
            Else
                .InlineKFactor_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_InlineResistCurveTol) Then
                .InlineResistCurve_Tol = Convert.ToDouble(TXT_Adv_InlineResistCurveTol.Text)
            Else
                .InlineResistCurve_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_KnownMassTol) Then
                .KnownMassFlow_Tol = Convert.ToDouble(TXT_Adv_KnownMassTol.Text)
            Else
                .KnownMassFlow_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_KnownSonicTol) Then
                .KnownSonic_Tol = Convert.ToDouble(TXT_Adv_KnownSonicTol.Text)
            Else
                .KnownSonic_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_SonicAreaFromFlowTol) Then
                .SonicAreaKnownMassFlow_Tol = Convert.ToDouble(TXT_Adv_SonicAreaFromFlowTol.Text)
            Else
                .SonicAreaKnownMassFlow_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_StagInflowTol) Then
                .StagPressInflow_Tol = Convert.ToDouble(TXT_Adv_StagInflowTol.Text)
            Else
                .StagPressInflow_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_StagInflowKTol) Then
                .StagPressInflowKFactor_Tol = Convert.ToDouble(TXT_Adv_StagInflowKTol.Text)
            Else
                .StagPressInflowKFactor_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_StagOutflowTol) Then
                .StagPressOutflow_Tol = Convert.ToDouble(TXT_Adv_StagOutflowTol.Text)
            Else
                .StagPressOutflow_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_StagOutflowKTol) Then
                .StagPressOutflowKFactor_Tol = Convert.ToDouble(TXT_Adv_StagOutflowKTol.Text)
            Else
                .StagPressOutflowKFactor_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_StaticInflowKTol) Then
                .StaticPressInflowKFactor_Tol = Convert.ToDouble(TXT_Adv_StaticInflowKTol.Text)
            Else
                .StaticPressInflowKFactor_Tol = -1
            End If


            If Graphics.ControlDefined(TXT_Adv_StaticOutflowKTol) Then
                .StaticPressOutflowKFactor_Tol = Convert.ToDouble(TXT_Adv_StaticOutflowKTol.Text)
            Else
                .StaticPressOutflowKFactor_Tol = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_BranchAbsPressureBand) Then
                .BranchAbsolutePressureBand = Convert.ToDouble(TXT_Adv_BranchAbsPressureBand.Text)
            Else
                .BranchAbsolutePressureBand = -1
            End If

            ' The bypass fields share the -1 marker with the others, but LoadData skips only an
            ' exact -1 for them. An entry of -1 typed into one of these boxes is therefore stored
            ' as -1 and comes back blank on the next load, while -2 comes back as "-2".
            If Graphics.ControlDefined(TXT_Adv_BypassPressure) Then
                .BypassArrowInitialPressure_psia = Convert.ToDouble(TXT_Adv_BypassPressure.Text)
            Else
                .BypassArrowInitialPressure_psia = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_BypassVelocity) Then
                .BypassArrowInitialVelocity_fps = Convert.ToDouble(TXT_Adv_BypassVelocity.Text)
            Else
                .BypassArrowInitialVelocity_fps = -1
            End If

            If Graphics.ControlDefined(TXT_Adv_BypassTemperature) Then
                .BypassArrowInitialTemperature_rankine = Convert.ToDouble(TXT_Adv_BypassTemperature.Text)
            Else
                .BypassArrowInitialTemperature_rankine = -1
            End If


            ' Last write of the method. As a check box it cannot throw, so reaching it means every
            ' numeric box above either parsed or took its marker.
            .ConsiderAxialHeatTransfer = CHK_Adv_CalculateAxialConduction.Checked

        End With

    End Sub



    ''' <summary>
    ''' Any change in any box rechecks all of them, which keeps the icons right after LoadData sets
    ''' many boxes at once. The icons only mark entries and do not block TransferData.
    ''' </summary>
    Private Sub ValidateInput(sender As Object, e As EventArgs)

        ' Every box except the temperature margin and the three bypass values is checked between 0
        ' and Single.MaxValue with the same flags. The iteration limit alone uses the Int type.
        If CommonNumbers.ValueOK(TXT_Adv_MachChoke.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            ' Each box's icon is hidden or shown on every pass, so a box that becomes valid loses
            ' its icon at the next keystroke anywhere in the panel, not only in that box.
            Graphics.HideControlUndefinedIcon(TXT_Adv_MachChoke)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_MachChoke, ArrowDirection.Right, Nothing, "")
        End If


        ' Each TextChanged event runs all 40 checks in this method, one per numeric box, in the
        ' same order that LoadData and TransferData handle the boxes.
        If CommonNumbers.ValueOK(TXT_Adv_FiniteTankPsi.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_FiniteTankPsi)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_FiniteTankPsi, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_ExcessivePipeMachWarn.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_ExcessivePipeMachWarn)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_ExcessivePipeMachWarn, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_MachIncreaseWarn.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_MachIncreaseWarn)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_MachIncreaseWarn, ArrowDirection.Right, Nothing, "")
        End If

        ' The lower bound is Single.MinValue so negative margins pass, matching the
        ' Single.MinValue not-set marker used in LoadData and TransferData.
        If CommonNumbers.ValueOK(TXT_Adv_MaxTransTempTooLowWarn.Text, Single.MinValue, True, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_MaxTransTempTooLowWarn)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_MaxTransTempTooLowWarn, ArrowDirection.Right, Nothing, "")
        End If

        ' The condensation and Mach margins return to the 0 lower bound after the temperature
        ' margin's full-range check.
        If CommonNumbers.ValueOK(TXT_Adv_SaturationTempMarginWarn.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_SaturationTempMarginWarn)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_SaturationTempMarginWarn, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_MachMarginWarn.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_MachMarginWarn)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_MachMarginWarn, ArrowDirection.Right, Nothing, "")
        End If

        ' Checked as Int with Integer.MaxValue as the ceiling, because TransferData parses this
        ' box with Convert.ToInt32.
        If CommonNumbers.ValueOK(TXT_Adv_InternalIterationLimit.Text, 0, False, Integer.MaxValue, True, CommonNumbers.ValidationDataType.Int) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_InternalIterationLimit)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_InternalIterationLimit, ArrowDirection.Right, Nothing, "")
        End If

        ' The tolerance checks from here to BranchAbsPressureBand differ only in the box they
        ' read.
        If CommonNumbers.ValueOK(TXT_Adv_BranchMassTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_BranchMassTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_BranchMassTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_CompCurveTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_CompCurveTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_CompCurveTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_CompCurveEnergyTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_CompCurveEnergyTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_CompCurveEnergyTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_CompControlledTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_CompControlledTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_CompControlledTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_CompControlledEnergyTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_CompControlledEnergyTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_CompControlledEnergyTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_ControlValveTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_ControlValveTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_ControlValveTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_CvFromFlowTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_CvFromFlowTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_CvFromFlowTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_ExitCdSubsonicTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_ExitCdSubsonicTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_ExitCdSubsonicTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_ExitCdASonicTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_ExitCdASonicTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_ExitCdASonicTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_ExitCvTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_ExitCvTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_ExitCvTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_FiniteTankMassDens.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_FiniteTankMassDens)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_FiniteTankMassDens, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_FiniteTankEnergyDens.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_FiniteTankEnergyDens)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_FiniteTankEnergyDens, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_FiniteTankPressTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_FiniteTankPressTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_FiniteTankPressTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_FiniteTankTempTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_FiniteTankTempTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_FiniteTankTempTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_InlineCdSubsonicTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_InlineCdSubsonicTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_InlineCdSubsonicTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_InlineCdASonicTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_InlineCdASonicTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_InlineCdASonicTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_InlineCvTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_InlineCvTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_InlineCvTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_InlineKFactorTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_InlineKFactorTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_InlineKFactorTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_InlineResistCurveTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_InlineResistCurveTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_InlineResistCurveTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_KnownMassTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_KnownMassTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_KnownMassTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_KnownSonicTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_KnownSonicTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_KnownSonicTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_SonicAreaFromFlowTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_SonicAreaFromFlowTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_SonicAreaFromFlowTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_StagInflowTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_StagInflowTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_StagInflowTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_StagInflowKTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_StagInflowKTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_StagInflowKTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_StagOutflowTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_StagOutflowTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_StagOutflowTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_StagOutflowKTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_StagOutflowKTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_StagOutflowKTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_StaticInflowKTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_StaticInflowKTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_StaticInflowKTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_StaticOutflowKTol.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_StaticOutflowKTol)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_StaticOutflowKTol, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_BranchAbsPressureBand.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_BranchAbsPressureBand)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_BranchAbsPressureBand, ArrowDirection.Right, Nothing, "")
        End If

        ' The three bypass boxes accept any value in the Single range, negatives included, like
        ' the temperature margin. LoadData and TransferData still use -1 as their not-set marker.
        If CommonNumbers.ValueOK(TXT_Adv_BypassPressure.Text, Single.MinValue, True, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_BypassPressure)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_BypassPressure, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_BypassVelocity.Text, Single.MinValue, True, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_BypassVelocity)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_BypassVelocity, ArrowDirection.Right, Nothing, "")
        End If

        If CommonNumbers.ValueOK(TXT_Adv_BypassTemperature.Text, Single.MinValue, True, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            Graphics.HideControlUndefinedIcon(TXT_Adv_BypassTemperature)
        Else
            Graphics.ShowControlUndefinedIcon(TXT_Adv_BypassTemperature, ArrowDirection.Right, Nothing, "")
        End If

    End Sub


    ''' <summary>
    ''' Resets from a freshly built SolverGasTranSettings with LoadDefaults applied, not from the
    ''' data passed to the constructor. The TextChanged handlers are live by now, so LoadData reruns
    ''' ValidateInput for each box whose text it changes.
    ''' </summary>
    Private Sub BTN_Default_AdvancedParams_Click(sender As Object, e As EventArgs) Handles BTN_Default_AdvancedParams.Click

        ' Only GTS_Advanced_Local is replaced below, so the other sections that New copied into
        ' AdvancedTransientData keep their values. Because a fresh object is built on each click,
        ' a reset never depends on earlier clicks.
        Dim Defaults As New SolverGasTranSettings
        ' CopyMeFrom takes the object as it stands, so the defaults must be loaded into it before
        ' the copy.
        Defaults.LoadDefaults()

        ' The defaults go straight into AdvancedTransientData before any TransferData. Boxes whose
        ' default is their not-set value keep their previous text, since LoadData skips those values.
        AdvancedTransientData.GTS_Advanced_Local.CopyMeFrom(Defaults)

        'add data to controls.
        LoadData()

    End Sub


End Class
