' Computes boundary states at gas-transient junctions where flow is set by a valve flow
' coefficient at a pipe exit, or by a discharge-coefficient area between two pipes. Each solver
' asks a Brent root finder for a trial boundary velocity. It takes pressure from the compatibility
' line P = CA + CB·V and density from CP + Gamma·P or from an enthalpy relation. It then reports a
' mass-flow or area mismatch as the residual. Boundary_Inline_Cd may hand over to
' Boundary_Inline_CdA when a sonic area limit is exceeded, and it always ends in
' Boundary_Inline_Check_Sonic. Errors travel through the shared TransientSolverError, which the
' search loops reset to NO_ERRORS after marking a trial as bad.
Imports System.Math
Imports CodeBase.ComponentData
Imports CodeBase.GlobalDeclarations

Partial Module SolverGasTransCalc

#Region "Boundary Conditions"
    ''' <summary>
    ''' Solves the exit-section pressure, velocity and density of a pipe that vents to an ambient
    ''' state through a valve with flow coefficient Cv. A nonzero XT caps the usable pressure-drop
    ''' fraction. The ByRef outputs are written only at the end. A convergence failure or a fatal
    ''' solver error leaves them untouched and reports through TransientSolverError. IsChoked is
    ''' only ever raised here and never cleared, so its incoming value persists otherwise.
    ''' </summary>
    Private Sub Boundary_Exit_Cv(ByRef PStat_Internal As Double, _
                                 ByRef Vel_Internal As Double, _
                                 ByRef RhoStat_Internal As Double, _
                                 ByVal PStat_Ambient As Double, _
                                 ByVal TStat_Ambient As Double, _
                                 ByRef IsChoked As Boolean, _
                                 ByVal Junction As Integer, _
                                 ByVal Cv As Double, _
                                 Optional ByVal XT As Double = 0)

        'This is an analog of Boundary_Exit_Sonic_Ref, with flow calculated by user-specified Cv or by no flow. Cv = 0 indicates no flow.

        Dim PipeNum As Integer, PipeSecNum As Integer
        ' The second pipe and section are filled only when the junction has a second connection;
        ' neither is read again in this method.
        Dim PipeNum2 As Integer = 0
        Dim PipeSecNum2 As Integer = -1
        SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, PipeNum, PipeSecNum, PipeNum2, PipeSecNum2)

        'Determine the flow state.
        Dim FlowState As ExitFlowStateEnum = Get_ExitFlowState(PipeNum, PipeSecNum, PStat_Ambient, Double.NaN)

        'Define driving compatibility constants.
        Dim CA_Driving As Double, CB_Driving As Double, CP_Driving As Double, Gamma_Driving As Double
        ' Every trial state below is built from these: CA and CB give the driving section's
        ' compatibility line P = CA + CB·V, and CP with Gamma give density as CP + Gamma·P.
        Get_CompatibilityConstants(CA_Driving, CB_Driving, CP_Driving, Gamma_Driving, PipeSecNum, PipeNum)

        Dim PStat_Result As Double, Vel_Result As Double, RhoStat_Result As Double
        Dim HStag_Boundary_Internal As Double, SonicVelocity_Internal As Double
        Dim IsOverventilating As Boolean, IsMassFlowLimited As Boolean, IsSonicInternal As Boolean
        Dim RhoStatAmbient As Double

        'Assign boundary values to no flow and Cv cases.
        If Cv = 0 Then
            'Assign no flow.
            PStat_Result = CA_Driving
            ' With Cv = 0 the velocity is zero, so the compatibility line gives the pressure
            ' directly as CA.
            Vel_Result = 0.0#

            ' When CP is zero the linear relation is not used. Density then comes from the
            ' section's old stagnation enthalpy, which equals the static enthalpy at zero
            ' velocity.
            If CP_Driving <> 0.0# Then
                'Calculate from the compatibility constants.
                RhoStat_Result = CP_Driving + Gamma_Driving * PStat_Result

            Else
                'Calculate from the stagnation enthalpy since the isentropic pressure at that state is constant with reference frame.
                Dim HStag_Old As Double = PipeObj.item(PipeNum).EnthalpyStagSecOld(PipeSecNum)
                RhoStatAmbient = -1
                RhoStat_Result = XStream_Density_Static(PStat_Result, RhoStatAmbient, HStag_Old)
            End If

        Else
            Select Case FlowState
                ' A NoFlow state takes the same zero-velocity state as the Cv = 0 case, but always
                ' uses the linear density relation.
                Case Is = ExitFlowStateEnum.NoFlow
                    'Assign no flow.
                    PStat_Result = CA_Driving
                    Vel_Result = 0.0#
                    RhoStat_Result = CP_Driving + Gamma_Driving * PStat_Result

                Case Else

                    ' These two constants scale the valve equations below: 1000 divides the Cv
                    ' term in the drop limit, and 63.3 multiplies Cv in the flow rate.
                    Dim EngUnitConversionFactor As Double = 1000
                    Dim [Const] As Double = 63.3

                    Dim xA As Double
                    Dim CvFactor As Double

                    ' Diameter of the valve at the exit, in inches.
                    Select Case JctObj.item(Junction).JctType
                        ' Dividing by 0.08333333 multiplies by 12, so an IDSolver of 0.1667 gives
                        ' an xA of 2.0. For any other junction type neither case runs, and both xA
                        ' and CvFactor stay zero.
                        Case Is = JunctionTypeEnum.GasTran_Valve
                            CvFactor = 1.0#
                            xA = JctObj.item(Junction).JValve.IDSolver / 0.08333333
                        Case Is = JunctionTypeEnum.GasTran_ControlValve
                            CvFactor = 1.0#
                            xA = JctObj.item(Junction).JControlValve.IDSolver / 0.08333333
                    End Select

                    ' Scales the drop limit by the section gamma relative to 1.4, so a gamma of
                    ' 1.4 leaves the limit unchanged.
                    Dim GammaFactor As Double = PipeObj.item(PipeNum).GammaSecOld(PipeSecNum) / 1.4

                    Dim Pdrop As Double
                    ' XT = 0 sets Pdrop to 1, the whole pressure fraction. The cap below can then
                    ' engage only if the driving pressure is negative.
                    If XT = 0.0# Then
                        Pdrop = 1.0#
                    Else

                        ' Calculate the effective pressure drop.
                        ' This requires an ugly bit of code:
                        Dim Pd As Double
                        ' A zero bore would divide by zero in the Cv/xA² term, so the limit falls
                        ' back to XT itself.
                        If xA = 0.0 Then
                            Pd = XT
                        Else
                            Dim P1, P2, PTot As Double
                            ' P1 and P2 use the ratio of valve bore to the pipe's reduced bore in
                            ' inches. Their sum PTot is 1.5 when the ratio is zero and 0 when the
                            ' bore fills the pipe.
                            P1 = 0.5 * ((1.0 - (xA / (PipeObj.item(PipeNum).IDFeet(diaChangeEnum.diaSolverReduced) * 12.0)) ^ 2.0) ^ 2.0)
                            P2 = 1.0 - (xA / (PipeObj.item(PipeNum).IDFeet(diaChangeEnum.diaSolverReduced) * 12.0)) ^ 4.0
                            PTot = P1 + P2
                            ' Worked example: XT = 0.7, xA = 2, a 4-inch pipe bore, Cv = 100 and
                            ' CvFactor = 1 give P1 = 0.5*(1 - 0.5^2)^2 = 0.281, P2 = 1 - 0.5^4 =
                            ' 0.9375 and PTot = 1.219. With (Cv/xA^2)^2 = 625, Pd = 0.7 / (1 +
                            ' 0.7*1.219/1000*625) = 0.7/1.533 = 0.457.
                            Pd = XT / (CvFactor ^ 2.0) / (1.0 + XT * PTot / EngUnitConversionFactor * (Cv / xA ^ 2) ^ 2.0)
                        End If


                        ' With the numbers above and a section gamma of 1.3, Pdrop = 0.929 * 0.457
                        ' = 0.424.
                        Pdrop = GammaFactor * Pd

                    End If


                    ' VD, the section velocity from the previous step, is passed to the root
                    ' finder and also decides below whether a trial velocity reverses the flow.
                    Dim VD As Double = PipeObj.item(PipeNum).VelSecOld(PipeSecNum)

                    'Set the velocity bounds of the search based on the flow state.
                    Dim ChokeMachIfTurbulentUnchoked As Double
                    Dim MinMach As Double
                    ' The flow state fixes which sign of velocity is searched. -CA/CB is the
                    ' velocity at which CA + CB·V reaches zero pressure; for example, CA = 100 and
                    ' CB = -2 give 50. Positive states cap the search at the smaller of this and
                    ' the grid-speed limit, with the other limit at zero. Negative states mirror
                    ' this with the negated grid-speed limit.
                    Select Case FlowState
                        Case Is = ExitFlowStateEnum.Inflow_RefPositive, _
                                  ExitFlowStateEnum.Inflow_ReversalNegToPos, _
                                  ExitFlowStateEnum.Outflow_RefPositive, _
                                  ExitFlowStateEnum.Outflow_ReversalNegToPos

                            ChokeMachIfTurbulentUnchoked = 0.0#
                            MinMach = Min((PipeObj.item(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor), (-CA_Driving / CB_Driving))

                        Case Is = ExitFlowStateEnum.Inflow_RefNegative, _
                                  ExitFlowStateEnum.Inflow_ReversalPosToNeg, _
                                  ExitFlowStateEnum.Outflow_RefNegative, _
                                  ExitFlowStateEnum.Outflow_ReversalPosToNeg

                            ChokeMachIfTurbulentUnchoked = Min(-PipeObj.item(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, (-CA_Driving / CB_Driving))
                            MinMach = 0.0#
                    End Select

                    ' The Brent object drives the loop. Each pass takes a trial velocity from it
                    ' and returns either a residual or an errored point, and IterationComplete
                    ' ends the loop and sets ErrorEnum. VD, the two flow-state limits and the
                    ' ExitCv tolerance are passed in.
                    Dim BrentSearch As New CommonRootFinders.Brent(VD, 0.05#, 10.0#, ChokeMachIfTurbulentUnchoked, MinMach, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.ExitCv_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
                    Dim ErrorEnum As CommonRootFinders.RootFinderErrorEnum
                    Dim PStat_Boundary_Internal As Double, Gamma_Boundary_Internal As Double, Vel_iteration As Double, SonicFactor_Temp As Double
                    Dim RhoStat_Boundary_Internal As Double, Ma_Boundary_Internal As Double, HStat_Boundary_Internal As Double, HStag_Driving As Double
                    Dim MassFlowRate_Boundary_Internal As Double, MassFlowRate_Boundary_External As Double
                    Dim PStat_Driving As Double, Vel_Driving As Double, RhoStat_Driving As Double
                    Dim PDiff_Fraction_Internal As Double, PDiff_Fraction_Limited As Double, PressureDroopFactor As Double, fret As Double
                    Dim Does_Inflow As Boolean 'True indicates reversal (inflow), false indicates reversion to no change (outflow).
                    Dim Is_Ambient_Inflow As Boolean 'True indicates that the boundary takes the ambient state.

                    Dim Gamma_Internal As Double = PipeObj.item(PipeNum).GammaSecOld(PipeSecNum)
                    RhoStatAmbient = -1
                    ' The ambient density and gamma do not depend on the trial velocity, so they
                    ' are computed once, before the loop.
                    Dim RhoStat_Boundary_External As Double = XStream_Density_Static(PStat_Ambient, TStat_Ambient, RhoStatAmbient)

                    Dim Gamma_Boundary_External As Double = XStream_Gamma(PStat_Ambient, RhoStat_Boundary_External)
                    Do

                        Vel_iteration = BrentSearch.GetNextEvaluation(False)

                        Try
                            ' True when the trial has the opposite sign to VD or either one is
                            ' zero, i.e. the trial reverses the previous step's flow.
                            Does_Inflow = (Sign(Vel_iteration * VD) <= 0.0#)
                            ' Ambient gas enters when the trial points into the pipe: a
                            ' non-negative velocity at section 0, or a negative velocity at any
                            ' other section. For example, +3 at section 0 is inflow, while +3 at a
                            ' later section is outflow.
                            Is_Ambient_Inflow = (PipeSecNum = 0 And Vel_iteration >= 0.0#) Or (PipeSecNum <> 0 And Vel_iteration < 0.0#)

                            ' On ambient inflow the boundary takes the fixed ambient state, and
                            ' the pipe-side state is solved later from the mass flow.
                            If Is_Ambient_Inflow Then
                                PStat_Boundary_Internal = PStat_Ambient
                                RhoStat_Boundary_Internal = RhoStat_Boundary_External
                                Gamma_Boundary_Internal = Gamma_Boundary_External
                            Else
                                PStat_Boundary_Internal = CA_Driving + CB_Driving * Vel_iteration
                                ' On a reversal, density is rebuilt from the section's old
                                ' stagnation enthalpy, converted to static at the trial velocity.
                                ' Otherwise the linear relation of the driving section is used.
                                If Does_Inflow Then
                                    'Then do "RhoMode" conversions, because density will be more precise using the static enthalpy methods.

                                    'Calculate density from the given pressure function and the global static enthalpy.
                                    Dim HStat As Double
                                    HStat = StaticEnthalpy_From_StagEnthalpy(PipeObj.item(PipeNum).EnthalpyStagSecOld(PipeSecNum), Vel_iteration)
                                    RhoStatAmbient = -1
                                    RhoStat_Boundary_Internal = XStream_Density_Static(PStat_Boundary_Internal, RhoStatAmbient, HStat)
                                Else
                                    RhoStat_Boundary_Internal = CP_Driving + Gamma_Driving * PStat_Boundary_Internal
                                End If
                                Gamma_Boundary_Internal = Gamma_Internal

                            End If

                            ' Sound speed is the square root of gamma·P/ρ times the code's fixed
                            ' factors, and Ma is the trial Mach number.
                            SonicFactor_Temp = Sqrt(Gamma_Boundary_Internal * PStat_Boundary_Internal * 32.17404 / (RhoStat_Boundary_Internal * 0.0069444438888889))

                            Ma_Boundary_Internal = Vel_iteration / SonicFactor_Temp

                            ' Trials above Mach 1, or with an undefined Mach number (for example,
                            ' the square root of a negative value gives NaN), are rejected rather
                            ' than evaluated. This keeps the root in the subsonic range.
                            If Abs(Ma_Boundary_Internal) > 1.0# Or Double.IsNaN(Ma_Boundary_Internal) Then
                                BrentSearch.AddErroredEvaluation(Vel_iteration)
                            Else

                                ' Mass flow is density times trial velocity times the reduced
                                ' area, signed by the velocity; the outside carries the same mass
                                ' flow.
                                MassFlowRate_Boundary_Internal = RhoStat_Boundary_Internal * Vel_iteration * PipeObj.item(PipeNum).Area(diaChangeEnum.diaSolverReduced)
                                MassFlowRate_Boundary_External = MassFlowRate_Boundary_Internal

                                ' The trial state's stagnation enthalpy is carried to the driving
                                ' side, so Boundary_Known_MassFlow matches both mass and energy.
                                HStat_Boundary_Internal = XStream_Enthalpy_Static(PStat_Boundary_Internal, RhoStat_Boundary_Internal, -1)
                                HStag_Boundary_Internal = StagEnthalpy_From_StaticEnthalpy(HStat_Boundary_Internal, Vel_iteration)
                                HStag_Driving = HStag_Boundary_Internal

                                ' For outflow the valve discharges to ambient pressure. For
                                ' ambient inflow, the pipe-side state is solved from the known
                                ' mass flow and stagnation enthalpy, and its pressure becomes the
                                ' downstream one.
                                If Not Is_Ambient_Inflow Then
                                    PStat_Driving = PStat_Ambient
                                Else
                                    Call Boundary_Known_MassFlow(PStat_Driving, Vel_Driving, RhoStat_Driving, IsOverventilating, PipeSecNum, PipeNum, MassFlowRate_Boundary_External, StatePropertyTypeEnum.hStag, HStag_Driving, 0.0#)

                                    ' Boundary_Known_MassFlow signals failure through the shared
                                    ' TransientSolverError. The error is cleared so it does not
                                    ' escape the search, and the trial is marked errored so Brent
                                    ' picks another velocity.
                                    If TransientSolverError <> SolveMod.SolverErrorEnum.NO_ERRORS Then
                                        'Add the evaluation as bad depending on the error.
                                        TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS
                                        BrentSearch.AddErroredEvaluation(Vel_iteration)
                                        Continue Do
                                    End If
                                End If

                                ' The drop fraction is relative to the upstream-side pressure; for
                                ' example, 100 inside and 60 outside give 0.4. It is negative when
                                ' the outside pressure is higher.
                                PDiff_Fraction_Internal = (PStat_Boundary_Internal - PStat_Driving) / PStat_Boundary_Internal

                                'If the pressure difference exceeds specified values, constrain it.
                                If PDiff_Fraction_Internal > Pdrop Then
                                    IsMassFlowLimited = True
                                    PDiff_Fraction_Limited = Pdrop
                                Else
                                    IsMassFlowLimited = False
                                    PDiff_Fraction_Limited = PDiff_Fraction_Internal
                                End If

                                ' Falls linearly from 1 at no drop to 2/3 at the cap. With Pdrop =
                                ' 1 and a fraction of 0.3 it is 1 - 0.3/3 = 0.9.
                                PressureDroopFactor = 1 - PDiff_Fraction_Limited / (3 * Pdrop)

                                'Calculate the mass flow through the valve.

                                Dim VDotMod_Internal As Double
                                ' The valve flow is signed by the drop fraction. For a negative
                                ' trial velocity the whole term is negated, so it is compared with
                                ' the pipe mass flow in the trial's own direction.
                                If Vel_iteration >= 0.0# Then
                                    VDotMod_Internal = Cv * [Const] * CvFactor * PressureDroopFactor * Sign(PDiff_Fraction_Limited) * Sqrt(Abs(PDiff_Fraction_Limited) * PStat_Boundary_Internal * RhoStat_Boundary_Internal) / 3600.0#
                                Else
                                    VDotMod_Internal = -Cv * [Const] * CvFactor * PressureDroopFactor * Sign(PDiff_Fraction_Limited) * Sqrt(Abs(PDiff_Fraction_Limited) * PStat_Boundary_Internal * RhoStat_Boundary_Internal) / 3600.0#

                                End If

                                ' The residual is zero when the mass flow implied by the
                                ' compatibility state equals the valve flow at that same state.
                                fret = MassFlowRate_Boundary_Internal - VDotMod_Internal
                                'This is the evaluation for this iteration of the Brent method.
                                BrentSearch.AddEvaluation(Vel_iteration, fret)

                            End If
                        Catch ex As Exception
                            ' Any exception from the property or state calls marks the trial as
                            ' errored instead of ending the solve.
                            BrentSearch.AddErroredEvaluation(Vel_iteration)
                        End Try
                    Loop Until BrentSearch.IterationComplete(ErrorEnum)

                    If ErrorEnum <> CommonRootFinders.RootFinderErrorEnum.Success Then
                        ' A search that stopped at the edge of the valid region, with the last
                        ' Mach number that was computed above MachChoke, is accepted: the last
                        ' trial state is kept and left to the sonic test below. Any other failure
                        ' logs a debug message, sets the Cv exit convergence error and leaves the
                        ' outputs unchanged.
                        If ErrorEnum = CommonRootFinders.RootFinderErrorEnum.EdgeOfDefinedRegionLocated AndAlso Ma_Boundary_Internal > ComponentData.GasTranSettings.MachChoke Then
                            'Then treat this as a higher Mach number flow condition that can be satisfied with choked flow.
                        Else
                            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Exit Cv Convergence Failure", Junction, -1, True, False)
                            TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_FLOWCOEFF_EXIT_CONVERGENCE
                            Exit Sub
                        End If
                    End If

                    ' Uses the flags from the last trial. For outflow the trial state is the
                    ' pipe-side result. For ambient inflow the trial state is the ambient one, so
                    ' the state from Boundary_Known_MassFlow is used instead.
                    If Not Is_Ambient_Inflow Then
                        PStat_Result = PStat_Boundary_Internal
                        Vel_Result = Vel_iteration
                        RhoStat_Result = RhoStat_Boundary_Internal
                    Else
                        PStat_Result = PStat_Driving
                        Vel_Result = Vel_Driving
                        RhoStat_Result = RhoStat_Driving
                    End If
            End Select

        End If

        ' This shared tail runs after both the no-flow path and the Cv search.
        SonicVelocity_Internal = XStream_SonicVelocity(PStat_Result, RhoStat_Result)

        ' A fatal error copies SolverError into TransientSolverError and leaves every output
        ' untouched.
        If FatalSolverErrorExists() Then

            TransientSolverError = SolverError

        Else
            ' Speeds above MachChoke times the local sound speed are replaced by the sonic state,
            ' using the last trial's stagnation enthalpy. For example, MachChoke 0.99 and a sound
            ' speed of 1100 choke any speed above 1089. On the zero-velocity paths this test
            ' cannot pass for a positive sound speed.
            If Abs(Vel_Result) > (ComponentData.GasTranSettings.MachChoke * SonicVelocity_Internal) Then
                'If the velocity is choked, establish the sonic boundary condition.

                Call Boundary_Known_Sonic(PStat_Result, Vel_Result, RhoStat_Result, PipeSecNum, PipeNum, StatePropertyTypeEnum.hStag, HStag_Boundary_Internal)
                IsSonicInternal = True

            Else
                IsSonicInternal = False
            End If

            ' IsChoked is raised when the exit is sonic, capped by the drop limit, or reported
            ' overventilating; it is never set to False here.
            If IsSonicInternal Or IsMassFlowLimited Or IsOverventilating Then IsChoked = True

            PStat_Internal = PStat_Result
            Vel_Internal = Vel_Result
            RhoStat_Internal = RhoStat_Result
        End If

    End Sub

    ''' <summary>
    ''' Solves the boundary states on both sides of an inline restriction between two pipes, given
    ''' an effective area CdA_SubSonic and, when nonzero, a sonic area limit CdA_Sonic. A Brent
    ''' search on the upstream velocity matches the compatibility mass flow to a compressible
    ''' orifice flow driven by the ratio of the two stagnation pressures. Outputs are written only
    ''' on success, and are mapped back so that *_In belongs to the junction's first connection.
    ''' </summary>
    Private Sub Boundary_Inline_Cd(ByRef PStat_In As Double, _
                                ByRef Vel_In As Double, _
                                ByRef RhoStat_In As Double, _
                                ByRef PStat_Out As Double, _
                                ByRef Vel_Out As Double, _
                                ByRef RhoStat_Out As Double, _
                                ByRef IsChoked As Boolean, _
                                ByVal Junction As Integer, _
                                ByVal CdA_SubSonic As Double, _
                                Optional ByVal CdA_Sonic As Double = 0)


        'Based on Boundary_Inline, specifically Ref frame case, with a user-specified subsonic CdA, and optionally a sonic CdA, rather than an explicit area.

        Dim PipeNum As Integer, PipeSecNum As Integer, PipeNum2 As Integer, PipeSecNum2 As Integer
        ' The first connection pairs with the *_In outputs and the second with *_Out, as the final
        ' Select shows.
        SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, PipeNum, PipeSecNum, PipeNum2, PipeSecNum2)

        'Determine the flow state.
        Dim FlowState As InlineFlowStateEnum = Get_InlineFlowState(Junction)
        Dim CA_Driving As Double, CB_Driving As Double, CP_Driving As Double, Gamma_Driving As Double
        Dim CA_External As Double, CB_External As Double, CP_External As Double, Gamma_External As Double


        ' Define the internal and external conditions, depending on whether flow is positive or negative (or none).
        'External numbers are always the other pipe that the junction joins.
        Dim PipeSecNum_Internal As Integer
        Dim PipeNum_Internal As Integer
        Dim PipeSecNum_External As Integer
        Dim PipeNum_External As Integer

        ' NoFlow and positive states take the first connection as upstream ("internal"); negative
        ' states swap the roles. All later code therefore works from upstream to downstream.
        Select Case FlowState
            Case Is = InlineFlowStateEnum.NoFlow, _
                      InlineFlowStateEnum.RefPositive, _
                      InlineFlowStateEnum.RefPositive_Reversal
                PipeNum_Internal = PipeNum
                PipeSecNum_Internal = PipeSecNum
                PipeNum_External = PipeNum2
                PipeSecNum_External = PipeSecNum2

            Case Is = InlineFlowStateEnum.RefNegative, _
                      InlineFlowStateEnum.RefNegative_Reversal
                PipeNum_Internal = PipeNum2
                PipeSecNum_Internal = PipeSecNum2
                PipeNum_External = PipeNum
                PipeSecNum_External = PipeSecNum
        End Select

        'Get compatibility constants.
        Get_CompatibilityConstants(CA_Driving, CB_Driving, CP_Driving, Gamma_Driving, PipeSecNum_Internal, PipeNum_Internal)
        Get_CompatibilityConstants(CA_External, CB_External, CP_External, Gamma_External, PipeSecNum_External, PipeNum_External)

        Dim VD As Double = PipeObj.item(PipeNum_Internal).VelSecOld(PipeSecNum_Internal)

        ' The previous step's gammas of both sections stay fixed for every trial in the search.
        Dim VD_Gamma As Double = PipeObj.item(PipeNum_Internal).GammaSecOld(PipeSecNum_Internal)
        Dim VD_GammaExternal As Double = PipeObj.item(PipeNum_External).GammaSecOld(PipeSecNum_External)

        'Set the velocity bounds and flow direction based on the flow state.
        Dim ChokeMachIfTurbulentUnchoked As Double
        Dim vMax As Double
        Dim FlowDirection As Integer

        ' Limits follow the exit solver: a positive search is capped by the grid-speed limit and
        ' -CA/CB, and a negative one mirrors it. FlowDirection signs the orifice flow. For NoFlow
        ' no case runs, so the limits and FlowDirection stay zero, and the orifice term in the
        ' residual is zero.
        Select Case FlowState
            Case Is = InlineFlowStateEnum.RefPositive, _
                      InlineFlowStateEnum.RefPositive_Reversal

                ChokeMachIfTurbulentUnchoked = 0
                vMax = Min(PipeObj.item(PipeNum_Internal).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, (-1 * CA_Driving / CB_Driving))
                FlowDirection = 1
            Case Is = InlineFlowStateEnum.RefNegative, _
                      InlineFlowStateEnum.RefNegative_Reversal

                ChokeMachIfTurbulentUnchoked = Min(-1 * PipeObj.item(PipeNum_Internal).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, (-1 * CA_Driving / CB_Driving))
                vMax = 0
                FlowDirection = -1
        End Select
        'Establish a fixed Brent search minimum velocity to enable a still framework.
        Dim vMin As Double = 0.1

        ' Same loop protocol as the exit solver, with vMin, the flow-state limits and the
        ' InlineCdSubsonic tolerance.
        Dim BrentSearch As New CommonRootFinders.Brent(VD, vMin, 10.0#, ChokeMachIfTurbulentUnchoked, vMax, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.InlineCdSubsonic_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
        Dim ErrorEnum As CommonRootFinders.RootFinderErrorEnum
        Dim VelocityOfSound_BoundaryInternal As Double
        Dim PStat_Boundary_Internal As Double, Vel_Boundary_Internal As Double, RhoStat_Boundary_Internal As Double, PStag_Boundary_Internal As Double, RhoStag_Boundary_Internal As Double, HStat_Boundary_Internal As Double, HStag_Boundary_Internal As Double, Ma_Boundary_Internal As Double
        Dim iFlow_Boundary_Internal As Double, HStag_Boundary_External As Double, RhoStat_Boundary_External As Double
        Dim PStat_Boundary_External As Double, PStag_Boundary_External As Double, SonicFactor_Boundary_External As Double, Ma_Boundary_External As Double, Vel_total_Boundary_External As Double
        Dim iFlow_check As Double, Pratio As Double, PratioCrit As Double, DensRatioInm As Double, Fret As Double
        Dim IsMassFlowLimited As Boolean, IsInternallySonic As Boolean, IsOverventilating As Boolean
        'Find the internal/current  {1} boundary state [rho_7,v_1]. Note the PressureFunction is automatically zero at the converged condition.

        Do
            Vel_Boundary_Internal = BrentSearch.GetNextEvaluation(False)
            Try

                ' Trial pressure on the upstream compatibility line.
                PStat_Boundary_Internal = CA_Driving + CB_Driving * Vel_Boundary_Internal

                ' On either reversal state, density comes from the downstream pipe's old
                ' stagnation enthalpy, converted to static at the trial velocity.
                If FlowState = InlineFlowStateEnum.RefPositive_Reversal _
                    Or FlowState = InlineFlowStateEnum.RefNegative_Reversal Then
                    'Then get the density from the global static enthalpy.

                    Dim RhoStatAmbient As Double
                    HStag_Boundary_External = PipeObj.item(PipeNum_External).EnthalpyStagSecOld(PipeSecNum_External)
                    HStat_Boundary_Internal = StaticEnthalpy_From_StagEnthalpy(HStag_Boundary_External, Vel_Boundary_Internal)
                    RhoStatAmbient = -1
                    RhoStat_Boundary_Internal = XStream_Density_Static(PStat_Boundary_Internal, RhoStatAmbient, HStat_Boundary_Internal)

                Else
                    RhoStat_Boundary_Internal = CP_Driving + Gamma_Driving * PStat_Boundary_Internal 'internal
                End If

                ' Unlike the exit solver, the sound speed here uses the old upstream gamma
                ' VD_Gamma for every trial.
                VelocityOfSound_BoundaryInternal = Sqrt(VD_Gamma * PStat_Boundary_Internal * 32.17404 / (RhoStat_Boundary_Internal * 0.0069444438888889))

                Ma_Boundary_Internal = Vel_Boundary_Internal / VelocityOfSound_BoundaryInternal
                If Abs(Ma_Boundary_Internal) > 1 Or Double.IsNaN(Ma_Boundary_Internal) Then
                    'This control volume cannot determine the inline flow, but another may, because of the velocity adjustments made that change the flow state. 
                    BrentSearch.AddErroredEvaluation(Vel_Boundary_Internal)
                Else

                    ' iFlow_check keeps this compatibility mass flow, while
                    ' iFlow_Boundary_Internal is overwritten below by the orifice flow.
                    iFlow_Boundary_Internal = RhoStat_Boundary_Internal * Vel_Boundary_Internal * PipeObj.item(PipeNum_Internal).Area(diaChangeEnum.diaSolverReduced)
                    iFlow_check = iFlow_Boundary_Internal 'The external pipe always has the same mass flow magnitude but is directional.

                    HStat_Boundary_Internal = XStream_Enthalpy_Static(PStat_Boundary_Internal, RhoStat_Boundary_Internal, -1)
                    HStag_Boundary_Internal = StagEnthalpy_From_StaticEnthalpy(HStat_Boundary_Internal, Vel_Boundary_Internal)
                    ' The downstream side receives the same stagnation enthalpy, so no energy is
                    ' added across the restriction.
                    HStag_Boundary_External = HStag_Boundary_Internal

                    'Establish known global mass flow.
                    Call Boundary_Known_MassFlow(PStat_Boundary_External, Vel_total_Boundary_External, RhoStat_Boundary_External, IsOverventilating, PipeSecNum_External, PipeNum_External, iFlow_check, StatePropertyTypeEnum.hStag, HStag_Boundary_External, 0.0#)

                    ' As in the exit solver, a failed downstream solve is cleared and the trial is
                    ' marked errored.
                    If TransientSolverError <> SolveMod.SolverErrorEnum.NO_ERRORS Then
                        BrentSearch.AddErroredEvaluation(Vel_Boundary_Internal)
                        TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS
                        Continue Do
                    End If

                    'Calculate Mach number in the external pipe.
                    SonicFactor_Boundary_External = Sqrt(VD_GammaExternal * PStat_Boundary_External * 32.17404 / (RhoStat_Boundary_External * 0.0069444438888889))
                    ' The downstream Mach number comes from the state just solved for the
                    ' downstream pipe.
                    Ma_Boundary_External = Vel_total_Boundary_External / SonicFactor_Boundary_External

                    ' Each side's stagnation values follow isentropically from its own Mach number
                    ' and gamma. For example, stagnation pressures of 150 upstream and 100
                    ' downstream give a Pratio of 1.5.
                    PStag_Boundary_Internal = StagPressure_From_StaticPressure_Isentropic(PStat_Boundary_Internal, Ma_Boundary_Internal, VD_Gamma)
                    RhoStag_Boundary_Internal = StagDensity_From_StaticDensity_Isentropic(RhoStat_Boundary_Internal, Ma_Boundary_Internal, VD_Gamma)
                    PStag_Boundary_External = StagPressure_From_StaticPressure_Isentropic(PStat_Boundary_External, Ma_Boundary_External, VD_GammaExternal)
                    Pratio = PStag_Boundary_Internal / PStag_Boundary_External

                    ' The critical ratio is ((γ+1)/2)^(γ/(γ-1)). At γ = 1.4 it is 1.2^3.5 ≈ 1.893,
                    ' so a Pratio of 1.5 stays subsonic and 2.0 chokes.
                    PratioCrit = Pow((VD_Gamma + 1) / 2, (VD_Gamma / (VD_Gamma - 1)))

                    ' In the choked branch the flow depends only on the upstream stagnation state,
                    ' gamma and CdA_SubSonic, and the junction is flagged as mass-flow limited.
                    If Pratio > PratioCrit Then
                        IsMassFlowLimited = True
                        'Flow is choked for this subsonic calc.
                        iFlow_Boundary_Internal = FlowDirection * CdA_SubSonic * Sqrt(VD_Gamma * PStag_Boundary_Internal / 0.0069444438888889 * RhoStag_Boundary_Internal * 32.17404 * Pow(2 / (VD_Gamma + 1), ((VD_Gamma + 1) / (VD_Gamma - 1))))

                    Else
                        IsMassFlowLimited = False
                        ' The subsonic formula uses the exponent (γ-1)/γ, which is 0.2857 at γ =
                        ' 1.4. Below a Pratio of 1 the bracketed term is negative, so Abs keeps
                        ' the square root real, and the sign is then flipped.
                        DensRatioInm = (VD_Gamma - 1) / VD_Gamma
                        iFlow_Boundary_Internal = FlowDirection * CdA_SubSonic * Sqrt(Abs(64.34808 * PStag_Boundary_External / 0.0069444438888889 * RhoStag_Boundary_Internal * (1 / DensRatioInm) * Pow(Pratio, (-1.0 / VD_Gamma)) * (Pow(Pratio, DensRatioInm) - 1)))
                        If Pratio < 1 Then
                            iFlow_Boundary_Internal = -iFlow_Boundary_Internal
                        End If

                    End If

                    'The residual evaluation is the mass flow difference.
                    Fret = iFlow_check - iFlow_Boundary_Internal

                    'This is the evaluation for this iteration of the Brent method.
                    BrentSearch.AddEvaluation(Vel_Boundary_Internal, Fret)

                End If

            Catch ex As Exception

                'Add the evaluation as bad depending on the error.
                BrentSearch.AddErroredEvaluation(Vel_Boundary_Internal)

            End Try
        Loop Until BrentSearch.IterationComplete(ErrorEnum)

        'Assign boundary to now converged values.
        If ErrorEnum <> CommonRootFinders.RootFinderErrorEnum.Success Then
            ' On failure the subsonic Cd convergence error is set, and neither the outputs nor
            ' IsChoked are written.
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Inline Cd Convergence Failure", Junction, -1, True, False)
            TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_CD_SUBSONIC_CONVERGENCE
            Exit Sub
        End If

        ' A zero CdA_Sonic, the default, skips this limit. Otherwise, if the converged upstream
        ' state needs more sonic area than CdA_Sonic, Boundary_Inline_CdA re-solves both states in
        ' place at CdA_Sonic, and the result counts as mass-flow limited.
        If 0.0# <> CdA_Sonic AndAlso XStream_SonicArea(PStat_Boundary_Internal, Vel_Boundary_Internal, RhoStat_Boundary_Internal, VD_Gamma, PipeObj.item(PipeNum_Internal).Area(diaChangeEnum.diaSolverReduced)) > CdA_Sonic Then
            IsMassFlowLimited = True
            Call Boundary_Inline_CdA(PStat_Boundary_Internal, Vel_Boundary_Internal, RhoStat_Boundary_Internal, PStat_Boundary_External, Vel_total_Boundary_External, RhoStat_Boundary_External, Junction, CdA_Sonic, 0.0#)
        End If

        'Check for sonic flow.
        Call Boundary_Inline_Check_Sonic(PStat_Boundary_Internal, Vel_Boundary_Internal, RhoStat_Boundary_Internal, PStat_Boundary_External, Vel_total_Boundary_External, RhoStat_Boundary_External, IsInternallySonic, FlowState, Junction, ComponentData.GasTranSettings.MachChoke, 0.0#, False)

        'Is choked flow.
        If IsInternallySonic Or IsOverventilating Or IsMassFlowLimited Then IsChoked = True

        'Assign values if successful.
        Select Case FlowState
            ' Undoes the upstream/downstream swap: for negative states the upstream state goes to
            ' the *_Out arguments and the downstream state to *_In.
            Case Is = InlineFlowStateEnum.NoFlow, _
                      InlineFlowStateEnum.RefPositive, _
                      InlineFlowStateEnum.RefPositive_Reversal

                'Boundary is inflow, external to internal.
                PStat_In = PStat_Boundary_Internal
                RhoStat_In = RhoStat_Boundary_Internal
                Vel_In = Vel_Boundary_Internal

                'Other boundary is secondary.
                PStat_Out = PStat_Boundary_External
                RhoStat_Out = RhoStat_Boundary_External
                Vel_Out = Vel_total_Boundary_External

            Case Is = InlineFlowStateEnum.RefNegative, _
                      InlineFlowStateEnum.RefNegative_Reversal

                'Boundary is inflow, external to internal.
                PStat_Out = PStat_Boundary_Internal
                RhoStat_Out = RhoStat_Boundary_Internal
                Vel_Out = Vel_Boundary_Internal

                'Other boundary is secondary.
                PStat_In = PStat_Boundary_External
                RhoStat_In = RhoStat_Boundary_External
                Vel_In = Vel_total_Boundary_External
        End Select

    End Sub

    ''' <summary>
    ''' Finds the upstream velocity at which XStream_SonicArea of the compatibility state equals
    ''' CdA. It then passes the resulting mass flow, with its stagnation enthalpy plus
    ''' EnergyFlow_Added, to the downstream pipe through Boundary_Known_MassFlow. The upstream state
    ''' always goes to *_In and the downstream state to *_Out. Boundary_Inline_Cd calls it with its
    ''' own upstream/downstream variables and maps the direction afterwards.
    ''' </summary>
    Private Sub Boundary_Inline_CdA(ByRef PStat_In As Double, _
                                 ByRef Vel_In As Double, _
                                 ByRef RhoStat_In As Double, _
                                 ByRef PStat_Out As Double, _
                                 ByRef Vel_Out As Double, _
                                 ByRef RhoStat_Out As Double, _
                                 ByVal Junction As Integer, _
                                 ByVal CdA As Double, _
                                 Optional ByVal EnergyFlow_Added As Double = 0)

        'Based on Boundary_Inline, specifically Ref frame case, with a user-defined sonic CdA instead of the pipe diameter determining sonic area.

        Dim PipeNum As Integer, PipeSecNum As Integer, PipeNum2 As Integer, PipeSecNum2 As Integer
        SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, PipeNum, PipeSecNum, PipeNum2, PipeSecNum2)

        'Determine the flow state.
        Dim FlowState As InlineFlowStateEnum = Get_InlineFlowState(Junction)
        Dim CA_Driving As Double, CB_Driving As Double, CP_Driving As Double, Gamma_Driving As Double
        Dim CA_External As Double, CB_External As Double, CP_External As Double, Gamma_External As Double


        ' Define the internal and external conditions, depending on whether flow is positive or negative (or none).
        'External numbers are always the other pipe that the junction joins.
        Dim PipeSecNum_Internal As Integer
        Dim PipeNum_Internal As Integer
        Dim PipeSecNum_External As Integer
        Dim PipeNum_External As Integer

        ' Upstream/downstream selection is the same as in Boundary_Inline_Cd.
        Select Case FlowState
            Case Is = InlineFlowStateEnum.NoFlow, _
                      InlineFlowStateEnum.RefPositive, _
                      InlineFlowStateEnum.RefPositive_Reversal
                PipeNum_Internal = PipeNum
                PipeSecNum_Internal = PipeSecNum
                PipeNum_External = PipeNum2
                PipeSecNum_External = PipeSecNum2

            Case Is = InlineFlowStateEnum.RefNegative, _
                      InlineFlowStateEnum.RefNegative_Reversal
                PipeNum_Internal = PipeNum2
                PipeSecNum_Internal = PipeSecNum2
                PipeNum_External = PipeNum
                PipeSecNum_External = PipeSecNum
        End Select

        'Get compatibility constants.
        Get_CompatibilityConstants(CA_Driving, CB_Driving, CP_Driving, Gamma_Driving, PipeSecNum_Internal, PipeNum_Internal)
        Get_CompatibilityConstants(CA_External, CB_External, CP_External, Gamma_External, PipeSecNum_External, PipeNum_External)

        ' VD is passed to the root finder, and VD_Gamma is the upstream gamma used by the
        ' sonic-area calculation.
        Dim VD As Double = PipeObj.item(PipeNum_Internal).VelSecOld(PipeSecNum_Internal)

        Dim VD_Gamma As Double = PipeObj.item(PipeNum_Internal).GammaSecOld(PipeSecNum_Internal)

        'Set the velocity bounds based on the flow state.
        Dim ChokeMachIfTurbulentUnchoked As Double
        Dim vMax As Double

        ' For NoFlow neither case runs, and both limits stay zero.
        Select Case FlowState
            Case Is = InlineFlowStateEnum.RefPositive, _
                      InlineFlowStateEnum.RefPositive_Reversal

                ChokeMachIfTurbulentUnchoked = 0
                vMax = Min(PipeObj.item(PipeNum_Internal).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, (-1 * CA_Driving / CB_Driving))
            Case Is = InlineFlowStateEnum.RefNegative, _
                      InlineFlowStateEnum.RefNegative_Reversal

                ChokeMachIfTurbulentUnchoked = Min(-1 * PipeObj.item(PipeNum_Internal).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, (-1 * CA_Driving / CB_Driving))
                vMax = 0
        End Select
        'Establish a fixed Brent search minimum velocity to enable a still framework.
        Dim vMin As Double = 0.1

        ' Same loop protocol as the other solvers, with the InlineCdA tolerance.
        Dim BrentSearch As New CommonRootFinders.Brent(VD, vMin, 10.0#, ChokeMachIfTurbulentUnchoked, vMax, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.InlineCdA_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
        Dim ErrorEnum As CommonRootFinders.RootFinderErrorEnum
        Dim PStat_Boundary_Internal As Double, Vel_Boundary_Internal As Double, RhoStat_Boundary_Internal As Double, HStat_Boundary_Internal As Double, HStag_Boundary_Internal As Double
        Dim iFlow_Boundary_Internal As Double, iFlow_check As Double, EnergyFlow_Boundary_Internal As Double, EnergyFlow_Boundary_External As Double, HStag_Boundary_External As Double, RhoStat_Boundary_External As Double
        Dim PStat_Boundary_External As Double, Vel_Boundary_External As Double
        Dim CdA_Internal As Double, Fret As Double
        Dim IsOverventilating As Boolean

        'Find the internal/current  {1} boundary state [rho_7,v_1]. Note the PressureFunction is automatically zero at the converged condition.
        Do
            Vel_Boundary_Internal = BrentSearch.GetNextEvaluation(False)
            Try

                ' The trial pressure and density are built exactly as in Boundary_Inline_Cd.
                PStat_Boundary_Internal = CA_Driving + CB_Driving * Vel_Boundary_Internal
                If FlowState = InlineFlowStateEnum.RefPositive_Reversal _
                    Or FlowState = InlineFlowStateEnum.RefNegative_Reversal Then
                    'Then get the density from the global static enthalpy.

                    Dim RhoStatAmbient As Double
                    HStag_Boundary_External = PipeObj.item(PipeNum_External).EnthalpyStagSecOld(PipeSecNum_External)
                    HStat_Boundary_Internal = StaticEnthalpy_From_StagEnthalpy(HStag_Boundary_External, Vel_Boundary_Internal)
                    RhoStatAmbient = -1
                    RhoStat_Boundary_Internal = XStream_Density_Static(PStat_Boundary_Internal, RhoStatAmbient, HStat_Boundary_Internal)

                Else
                    RhoStat_Boundary_Internal = CP_Driving + Gamma_Driving * PStat_Boundary_Internal 'internal
                End If

                ' There is no Mach rejection in this loop, so only exceptions mark a trial as
                ' errored.
                CdA_Internal = XStream_SonicArea(PStat_Boundary_Internal, Vel_Boundary_Internal, RhoStat_Boundary_Internal, VD_Gamma, PipeObj.item(PipeNum_Internal).Area(diaChangeEnum.diaSolverReduced))

                'Get the next residual evaluation, which is the difference.
                Fret = CdA_Internal - CdA

                'This is the evaluation for this iteration of the Brent method.
                BrentSearch.AddEvaluation(Vel_Boundary_Internal, Fret)
            Catch ex As Exception
                'Add the evaluation as bad depending on the error.
                BrentSearch.AddErroredEvaluation(Vel_Boundary_Internal)

            End Try
        Loop Until BrentSearch.IterationComplete(ErrorEnum)


        'Assign boundary to now converged values.
        If ErrorEnum <> CommonRootFinders.RootFinderErrorEnum.Success Then
            ' On failure the inline CdA convergence error is set, and the ByRef outputs are left
            ' as they were.
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Inline CdA Convergence Failure", Junction, -1, True, False)
            TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_CDA_INLINE_CONVERGENCE
            Exit Sub

        End If

        'Establish known global mass flow.
        iFlow_Boundary_Internal = RhoStat_Boundary_Internal * Vel_Boundary_Internal * PipeObj.item(PipeNum_Internal).Area(diaChangeEnum.diaSolverReduced)
        ' The mass flow is recomputed from the converged upstream state, and the downstream side
        ' carries it with the same sign.
        iFlow_check = iFlow_Boundary_Internal 'The external pipe always has the same mass flow magnitude but is directional.

        HStat_Boundary_Internal = XStream_Enthalpy_Static(PStat_Boundary_Internal, RhoStat_Boundary_Internal, -1)
        HStag_Boundary_Internal = StagEnthalpy_From_StaticEnthalpy(HStat_Boundary_Internal, Vel_Boundary_Internal)

        'EnergyFlow_Boundary_Internal takes the absolute value of mass flow because total enthalpy flows in the direction of local mass/volume energy flow.
        EnergyFlow_Boundary_Internal = Abs(iFlow_Boundary_Internal) * HStag_Boundary_Internal

        'Add EnergyFlow_Added and get the resulting HStag of the mass flow.
        EnergyFlow_Boundary_External = EnergyFlow_Boundary_Internal + EnergyFlow_Added
        ' For example, a mass flow of 2 at stagnation enthalpy 300 with 100 added gives an energy
        ' flow of 700 and a downstream stagnation enthalpy of 350. With nothing added, the
        ' downstream value equals the upstream one.
        HStag_Boundary_External = EnergyFlow_Boundary_External / Abs(iFlow_check)

        ' No error check follows: an error from this call stays in TransientSolverError for the
        ' caller, and the outputs below are still written.
        Call Boundary_Known_MassFlow(PStat_Boundary_External, Vel_Boundary_External, RhoStat_Boundary_External, IsOverventilating, PipeSecNum_External, PipeNum_External, iFlow_check, StatePropertyTypeEnum.hStag, HStag_Boundary_External, 0.0#)

        'Assign values if successful.
        PStat_In = PStat_Boundary_Internal
        RhoStat_In = RhoStat_Boundary_Internal
        Vel_In = Vel_Boundary_Internal

        PStat_Out = PStat_Boundary_External
        RhoStat_Out = RhoStat_Boundary_External
        Vel_Out = Vel_Boundary_External

    End Sub

    ''' <summary>
    ''' Tests an inline junction for choking. If the inflow speed exceeds MachTolerance times its
    ''' sound speed, or ForceSonicInflow is set, the inflow state is replaced by the sonic state,
    ''' and the outflow state is re-solved from the carried mass and energy flow. The solver is then
    ''' halted if the outflow side exceeds the same Mach limit. IsChoked is only ever set to True.
    ''' </summary>
    Private Sub Boundary_Inline_Check_Sonic(ByRef PStat_Inflow As Double, _
                                            ByRef Vel_Inflow As Double, _
                                            ByRef RhoStat_Inflow As Double, _
                                            ByRef PStat_Outflow As Double, _
                                            ByRef Vel_Outflow As Double, _
                                            ByRef RhoStat_Outflow As Double, _
                                            ByRef IsChoked As Boolean, _
                                            ByVal InlineFlowState As InlineFlowStateEnum, _
                                            ByVal Junction As Integer, _
                                            ByVal MachTolerance As Double, _
                                            Optional ByVal EnergyFlow_Added As Double = 0, _
                                            Optional ByVal ForceSonicInflow As Boolean = False)

        Dim PipeNum As Integer, PipeSecNum As Integer, PipeNum2 As Integer, PipeSecNum2 As Integer
        SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, PipeNum, PipeSecNum, PipeNum2, PipeSecNum2)

        'Define the inflow and outflow pipes, depending on the flow state.
        Dim PipeSecNum_Inflow As Integer
        Dim PipeNum_Inflow As Integer
        Dim PipeSecNum_Outflow As Integer
        Dim PipeNum_Outflow As Integer

        ' Same upstream/downstream selection as the inline solvers, so the *_Inflow arguments must
        ' hold the upstream pipe's state as chosen here.
        Select Case InlineFlowState
            Case Is = InlineFlowStateEnum.NoFlow, _
                      InlineFlowStateEnum.RefPositive, _
                      InlineFlowStateEnum.RefPositive_Reversal
                PipeNum_Inflow = PipeNum
                PipeSecNum_Inflow = PipeSecNum
                PipeNum_Outflow = PipeNum2
                PipeSecNum_Outflow = PipeSecNum2

            Case Is = InlineFlowStateEnum.RefNegative, _
                      InlineFlowStateEnum.RefNegative_Reversal
                PipeNum_Inflow = PipeNum2
                PipeSecNum_Inflow = PipeSecNum2
                PipeNum_Outflow = PipeNum
                PipeSecNum_Outflow = PipeSecNum
        End Select

        ' Computed before the fatal-error check, which then covers this property call too.
        Dim SonicVelocity_Inflow As Double = XStream_SonicVelocity(PStat_Inflow, RhoStat_Inflow)
        Dim SonicVelocity_Outflow As Double
        Dim IsSonicInflow As Boolean, IsOverventilating As Boolean

        If FatalSolverErrorExists() Then
            TransientSolverError = SolverError
        Else
            ' Boundary_Known_Sonic takes the static-enthalpy property type with a value of 0.0
            ' here, whereas the exit solver passes a stagnation enthalpy.
            If Abs(Vel_Inflow) > MachTolerance * SonicVelocity_Inflow OrElse ForceSonicInflow Then
                'Set the inflow boundary to sonic conditions.
                Call Boundary_Known_Sonic(PStat_Inflow, Vel_Inflow, RhoStat_Inflow, PipeSecNum_Inflow, PipeNum_Inflow, StatePropertyTypeEnum.hStat, 0.0#)
                ' Each property call is followed by a fatal check, so a failed state is never
                ' carried into the outflow solve.
                If FatalSolverErrorExists() Then
                    TransientSolverError = SolverError
                    Exit Sub
                End If
                IsSonicInflow = True

                'Carry the mass and energy flow to the outflow pipe.
                Dim MassFlow_Inflow As Double = RhoStat_Inflow * Vel_Inflow * PipeObj.item(PipeNum_Inflow).Area(diaChangeEnum.diaSolverReduced)
                ' The outflow pipe carries the same signed mass flow as the now-sonic inflow.
                Dim MassFlow_Outflow As Double = MassFlow_Inflow
                Dim HStat_Inflow As Double, HStag_Inflow As Double, HStag_Outflow As Double, EnergyFlow_Inflow As Double, EnergyFlow_Outflow As Double

                HStat_Inflow = XStream_Enthalpy_Static(PStat_Inflow, RhoStat_Inflow, -1)
                If FatalSolverErrorExists() Then
                    TransientSolverError = SolverError
                    Exit Sub
                End If
                HStag_Inflow = StagEnthalpy_From_StaticEnthalpy(HStat_Inflow, Vel_Inflow)

                ' Energy flow uses the signed mass flow, and HStag_Outflow divides by its
                ' magnitude. For example, a mass flow of 4 at 250 with 200 added gives 1200/4 =
                ' 300.
                EnergyFlow_Inflow = MassFlow_Inflow * HStag_Inflow
                EnergyFlow_Outflow = EnergyFlow_Inflow + EnergyFlow_Added
                HStag_Outflow = EnergyFlow_Outflow / Abs(MassFlow_Outflow)

                Call Boundary_Known_MassFlow(PStat_Outflow, Vel_Outflow, RhoStat_Outflow, IsOverventilating, PipeSecNum_Outflow, PipeNum_Outflow, MassFlow_Outflow, StatePropertyTypeEnum.hStag, HStag_Outflow, 0.0#)
                ' A failed outflow solve ends the check, with the error left in
                ' TransientSolverError and IsChoked unchanged.
                If TransientSolverError <> SolveMod.SolverErrorEnum.NO_ERRORS Then Exit Sub

                If IsSonicInflow Or IsOverventilating Then IsChoked = True
            End If

            'Check the outflow pipe for supersonic flow.
            SonicVelocity_Outflow = XStream_SonicVelocity(PStat_Outflow, RhoStat_Outflow)
            ' The outflow test runs whether or not the inflow was made sonic. It uses the outflow
            ' arguments as passed in or as just re-solved.
            If FatalSolverErrorExists() Then
                TransientSolverError = SolverError
            ElseIf Abs(Vel_Outflow) > MachTolerance * SonicVelocity_Outflow Then
                ' Supersonic outflow is unsupported. The error code is set, a debug message is
                ' logged, and a modal warning names the junction and outflow pipe numbers.
                TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_SUPERSONIC_FLOW_DETECTION
                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Possible supersonic flow detected, solver halted.", -1, -1, False, True)
                Dim Message As String = String.Format("Possible supersonic flow detected at the connection of Junction {0} and Pipe {1}." & vbCrLf & vbCrLf & "Modeling of supersonic conditions is not supported and the solver was halted.", JctObj.item(Junction).Number, PipeObj.item(PipeNum_Outflow).Number)
                Common_Mod.ShowMessage(Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, HelpSource.HelpEnum.SupersonicFlow, MessageBoxDefaultButton.Button1, Nothing, Nothing)
            End If
        End If

    End Sub

#End Region

End Module
