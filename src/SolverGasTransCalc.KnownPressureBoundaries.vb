' Solves the pipe-end state (static pressure, velocity and static density) at a boundary where
' either the stagnation or the static pressure and temperature are known. Each solver first gets
' linear compatibility constants for the section, so that pressure follows A + B*velocity and
' density follows C + D*pressure. It then classifies the boundary as no flow, inflow or outflow,
' and root-finds velocity or pressure until the known pressure, optionally corrected by a K-factor
' loss, is matched. Both solvers end with a condensation check and a choke test that hands over to
' Boundary_Known_Sonic, and they write their ByRef outputs only when no fatal solver error exists.
' For inflow with a loss, the static-pressure solver calls the stagnation solver once per trial
' velocity.
Option Explicit On
Option Strict On

Imports xUnitsDataMod

Partial Module SolverGasTransCalc

#Region "INDICATOR AND WORK PRIVATES"

    Private Enum InlineFlowStateEnum
        NoFlow
        RefPositive
        RefNegative
        RefPositive_Reversal
        RefNegative_Reversal
    End Enum

    ''' <summary>
    ''' Boundary classification returned by Get_ExitFlowState. The solvers handle the four Inflow
    ''' values as one group and the four Outflow values as another. Within a group, the
    ''' RefPositive/ReversalNegToPos pair searches positive velocities and the
    ''' RefNegative/ReversalPosToNeg pair searches negative ones. For outflow, the Reversal values
    ''' also move density away from the linear C + D*P form.
    ''' </summary>
    Private Enum ExitFlowStateEnum
        NoFlow
        Inflow_RefPositive
        Inflow_RefNegative
        Inflow_ReversalPosToNeg
        Inflow_ReversalNegToPos
        Outflow_RefPositive
        Outflow_RefNegative
        Outflow_ReversalPosToNeg
        Outflow_ReversalNegToPos
    End Enum

    ''' <summary>
    ''' Tells Boundary_Known_Sonic which property its last argument carries; the stagnation solver
    ''' passes hStag and the static solver passes hStat.
    ''' </summary>
    Private Enum StatePropertyTypeEnum
        TStat
        hStat
        TStag
        hStag
    End Enum

    Friend Enum ControlValveStateEnum
        Controlling
        RateLimited
        FullyClosed
        FullyOpen
    End Enum

#End Region

#Region "MISC OBJECT DEFINITIONS"

    ''' <summary>
    ''' Holds two property snapshots, New and Old, each created with the instance so that neither
    ''' starts as Nothing, plus the open state of the suction and discharge valves.
    ''' </summary>
    Public Class Cylinder
        Friend NewProperties As New Properties
        Friend OldProperties As New Properties
        Friend SuctionValveOpen As Boolean
        Friend DischargeValveOpen As Boolean

        ''' <summary>
        ''' Plain value holder for one cylinder state; all fields start at zero.
        ''' </summary>
        Public Class Properties
            Friend Pressure As Double
            Friend Temperature As Double
            Friend Density As Double
            Friend Mass As Double
            Friend Energy As Double
            Friend Volume As Double
        End Class
    End Class

#End Region

#Region "BOUNDARY CONDITION CALCULATIONS"

    '''***************************************************************************
    ''' <Description> Stagnation Pressure specified boundary condition</Description>
    Private Sub Boundary_Known_StagnationPT(ByRef PStat_Internal As Double, ByRef Vel_Internal As Double, ByRef RhoStat_Internal As Double, ByRef IsBoundaryChoked As Boolean,
ByVal Sec As Integer, ByVal Pipe As Integer, ByVal PStag_Known As Double, ByVal TStag_Known As Double, Optional ByVal KFactor_Inflow As Double = 0.0#, Optional KFactor_Outflow As Double = 0.0#)

        'VARIABLES--------------------------
        Dim A, B, C, D As Double                                        'Compatibility constants for the current pipe: dP = A + B*dV
        Dim Vel_Local As Double                                         'Boundary velocity being iterated on
        Dim PStat_Local As Double                                       'Static pressure from dP = A + B*dV
        Dim RhoStat_Local As Double                                     'Static density at PStat_Local
        Dim UseKFactor As Boolean
        Dim h As Double                                                 'Enthalpy (Btu/lbm)
        ' Exit Mach from the inner mass-balance solve. Only the inflow K-factor path sets it, and
        ' each Brent search starts from the value left by the previous trial (zero the first
        ' time). The final choke test reads it.
        Dim Mach_MassBalance As Double
        Dim PStag_Local As Double
        Dim RhoStag_Local As Double
        ' Despite the names, these two bound the trial velocity handed to the inflow Newton
        ' solver, not a Mach number.
        Dim MachLowerBound As Double
        Dim MachUpperBound As Double
        Dim Mach_Local As Double
        Dim RhoStatExit As Double
        Dim PStatExit As Double
        Dim SonicVelExit As Double
        Dim VelExit_MassBalance As Double
        ' Mass flow through the pipe area at Mach 1 from the known stagnation state; trial
        ' velocities whose mass flow magnitude exceeds it are rejected.
        Dim UpstreamMassFlux As Double
        Dim rtrnErrorEnum As CommonRootFinders.RootFinderErrorEnum
        Dim MassUpstreamErrorEnum As CommonRootFinders.RootFinderErrorEnum
        Dim BoundaryVelLowerBound As Double
        Dim BoundaryVelUpperBound As Double
        Dim Mach_Outflow As Double
        Dim OutflowErrorEnum As CommonRootFinders.RootFinderErrorEnum
        Dim ExitFlowState As ExitFlowStateEnum
        ' Previous-time gamma of this section, held fixed through every iteration for the
        ' pipe-side sonic speed and isentropic relations.
        Dim Gamma As Double
        Dim RhoStag_Known As Double
        ' Gamma at the known stagnation state, used only for the exit-side isentropic relations of
        ' the K-factor path.
        Dim Gamma_Known As Double
        Dim SonicVel_Boundary As Double

        'WORK---------------------------------

        Call Get_CompatibilityConstants(A, B, C, D, Sec, Pipe)

        'Establish State Condition
        ExitFlowState = Get_ExitFlowState(Pipe, Sec, PStag_Known, Double.NaN)

        'GET PREVIOUS GAMMA TO USE AS CONSTANT
        Gamma = PipeObj(Pipe).GammaSecOld(Sec)

        ' Each branch fills Vel_Local, PStat_Local and RhoStat_Local; PStag_Local and
        ' RhoStag_Local are set only by the inflow and outflow iterations.
        Select Case ExitFlowState
            Case ExitFlowStateEnum.NoFlow 'Stagnant Flow Boundary
                Vel_Local = 0.0#
                ' With zero velocity the linear relation reduces to P = A, so A is the static
                ' pressure the pipe side gives at rest.
                PStat_Local = A
                ' A C of zero is taken as having no linear density relation. Density then comes
                ' from the equation of state at the old stagnation enthalpy, which equals static
                ' enthalpy when velocity is zero.
                If C <> 0.0# Then
                    RhoStat_Local = C + D * PStat_Local
                Else
                    RhoStat_Local = XStream_Density_Static(PStat_Local, -1.0#, PipeObj(Pipe).EnthalpyStagSecOld(Sec))
                End If

            Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg, ExitFlowStateEnum.Inflow_ReversalNegToPos 'INFLOW INTO THE PIPE
                ' The known stagnation conditions are checked before use; the call after the
                ' Select repeats the check on the solved static state, with its last argument
                ' False.
                Call Check_Condensation_Limit(PStag_Known, TStag_Known, Pipe, Sec, True) 'Check Condensation Limit
                ' At the known stagnation pressure and temperature this is the stagnation
                ' enthalpy, which stays fixed while each trial velocity subtracts its kinetic
                ' part.
                h = XStream_Enthalpy_Static(PStag_Known, -1.0#, TStag_Known)
                RhoStag_Known = XStream_Density_Static(PStag_Known, TStag_Known, -1.0#)
                Gamma_Known = XStream_Gamma(PStag_Known, RhoStag_Known)

                If KFactor_Inflow <> 0.0# Then UseKFactor = True

                ' Evaluating the known stagnation state at Mach 1 gives the largest mass flow the
                ' inlet can pass; it caps the trial flows below.
                If UseKFactor Then
                    'MASS FLUX AT THE BOUNDARY AT SONIC CONDITIONS
                    RhoStatExit = StaticDensity_From_StagDensity_Isentropic(RhoStag_Known, 1.0#, Gamma_Known)
                    PStatExit = StaticPressure_From_StagPressure_Isentropic(PStag_Known, 1.0#, Gamma_Known)
                    ' Sonic speed from gamma, static pressure and density with the solver's unit
                    ' constants; the same form recurs for every sonic speed in this file.
                    SonicVelExit = Math.Sqrt(Gamma_Known * PStatExit * 32.17404 / (RhoStatExit * 0.0069444438888889))
                    UpstreamMassFlux = RhoStatExit * SonicVelExit * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)
                End If

                'VELOCITY BOUNDS FOR THE INFLOW DIRECTION
                Select Case ExitFlowState
                    Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos
                        ' -A/B is the velocity at which A + B*V gives zero static pressure.
                        ' Positive inflow searches from the larger of that and zero up to the grid
                        ' speed divided by the Courant factor; negative inflow mirrors this.
                        ' Example: A = 100 and B = 4 give -25, so the lower bound is 0.
                        MachLowerBound = Math.Max(-A / B, 0.0#)
                        MachUpperBound = PipeObj(Pipe).Gridspeed / GasTranSettings.GridCourantFactor
                    Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg
                        MachLowerBound = -PipeObj(Pipe).Gridspeed / GasTranSettings.GridCourantFactor
                        MachUpperBound = Math.Min(-A / B, 0.0#)
                End Select

                ' Newton search on boundary velocity within the bounds, started from the section's
                ' old velocity. Evaluations that throw or are rejected are reported as errored
                ' instead of adding an objective value.
                Dim BoundaryVelNewton As New CommonRootFinders.NewtonBracketed(PipeObj(Pipe).VelSecOld(Sec), 0.25, 10.0#, MachLowerBound, MachUpperBound, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.StagPressInflow_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
                Do
                    Vel_Local = BoundaryVelNewton.GetNextEvaluation(False)
                    Try
                        PStat_Local = A + B * Vel_Local
                        ' Static enthalpy is the fixed stagnation enthalpy minus this trial's
                        ' kinetic term, so the density reflects the trial velocity.
                        Dim hStat_Local As Double = StaticEnthalpy_From_StagEnthalpy(h, Vel_Local)
                        RhoStat_Local = XStream_Density_Static(PStat_Local, -1.0#, hStat_Local)

                        Dim SonicVel_Local As Double = Math.Sqrt(Gamma * PStat_Local * 32.17404 / (RhoStat_Local * 0.0069444438888889))
                        Mach_Local = Vel_Local / SonicVel_Local

                        'GET COMPLIMENTARY STAGNATION PROPERTIES
                        PStag_Local = StagPressure_From_StaticPressure_Isentropic(PStat_Local, Mach_Local, Gamma)
                        RhoStag_Local = StagDensity_From_StaticDensity_Isentropic(RhoStat_Local, Mach_Local, Gamma)

                        ' Trials above Mach 1 are rejected without an objective value.
                        If Math.Abs(Mach_Local) > 1.0# Then
                            BoundaryVelNewton.AddErroredEvaluation(Vel_Local)
                            Continue Do
                        End If

                        Dim StagnationPAdjusted As Double
                        If UseKFactor Then
                            ' Pipe-side mass flow for this trial, signed by velocity.
                            Dim MassFlow_Local As Double = RhoStat_Local * Vel_Local * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)

                            ' A pipe flow larger than the choked flux could not be fed through the
                            ' inlet, so the trial is rejected.
                            If Math.Abs(MassFlow_Local) > UpstreamMassFlux Then
                                BoundaryVelNewton.AddErroredEvaluation(Vel_Local)
                                Continue Do
                            End If

                            'FIND THE EXIT MACH NUMBER THAT PASSES THE SAME MASS FLOW
                            Dim BoundaryMachBrent As New CommonRootFinders.Brent(Mach_MassBalance, 0.1, 0.1, -1.0#, 1.0#, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.StagPressInflowKFactor_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
                            Do
                                Mach_MassBalance = BoundaryMachBrent.GetNextEvaluation(False)
                                Try
                                    RhoStatExit = StaticDensity_From_StagDensity_Isentropic(RhoStag_Known, Mach_MassBalance, Gamma_Known)
                                    PStatExit = StaticPressure_From_StagPressure_Isentropic(PStag_Known, Mach_MassBalance, Gamma_Known)
                                    SonicVelExit = Math.Sqrt(Gamma_Known * PStatExit * 32.17404 / (RhoStatExit * 0.0069444438888889))
                                    VelExit_MassBalance = Mach_MassBalance * SonicVelExit
                                    Dim MassFlowExit As Double = RhoStatExit * VelExit_MassBalance * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)
                                    Dim MassBalance_Objective As Double = MassFlow_Local - MassFlowExit
                                    BoundaryMachBrent.AddEvaluation(Mach_MassBalance, MassBalance_Objective)
                                Catch ex As Exception
                                    BoundaryMachBrent.AddErroredEvaluation(Mach_MassBalance)
                                End Try
                            Loop Until BoundaryMachBrent.IterationComplete(MassUpstreamErrorEnum)
                            ' If the inner search fails, only this velocity trial is discarded and
                            ' the outer Newton search continues.
                            If MassUpstreamErrorEnum <> CommonRootFinders.RootFinderErrorEnum.None Then
                                GasTranSettings.GasTranDebug_AddMessage("Stagnation Pressure K Factor External Mach Convergence Failure", Pipe, Sec, True, False)
                                BoundaryVelNewton.AddErroredEvaluation(Vel_Local)
                                Continue Do
                            End If
                            ' The loss term 0.5*K*rho*V^2 uses the exit-side density and velocity,
                            ' scaled by the same unit constants as the sonic speed. Adding it
                            ' means the pipe stagnation pressure plus the inlet loss must equal
                            ' the known stagnation pressure.
                            Dim KFactorConstant As Double = 0.5 * KFactor_Inflow * RhoStatExit * VelExit_MassBalance ^ 2 * 0.0069444438888889 / 32.17404
                            StagnationPAdjusted = PStag_Local + KFactorConstant
                        Else
                            StagnationPAdjusted = PStag_Local
                        End If

                        ' The objective is zero when the adjusted stagnation pressure matches the
                        ' known one.
                        Dim BoundaryVelObjective_dp As Double = StagnationPAdjusted - PStag_Known
                        ' Analytic slope of pipe stagnation pressure with respect to velocity
                        ' along P = A + B*V; 0.0002158399718807119 equals 0.0069444438888889 /
                        ' 32.17404, the ratio of the two unit constants.
                        Dim BoundaryVelObjective_Slope As Double = B * (PStag_Local / PStat_Local) + 0.5 * (2.0# * RhoStat_Local * Vel_Local * 0.0002158399718807119 + B * Mach_Local ^ 2 - B * (RhoStat_Local / RhoStag_Local)) * (PStag_Local / PStat_Local) ^ (1.0# / Gamma)

                        Call BoundaryVelNewton.AddEvaluation(Vel_Local, BoundaryVelObjective_dp, BoundaryVelObjective_Slope)
                    Catch ex As Exception
                        BoundaryVelNewton.AddErroredEvaluation(Vel_Local)
                    End Try
                Loop Until BoundaryVelNewton.IterationComplete(rtrnErrorEnum)
                ' A failure is tolerated only when the solver stopped at the edge of its defined
                ' region with |Mach| above MachChoke; that state is passed on to the choke test
                ' below. Any other failure sets the inflow error and exits without writing the
                ' outputs.
                If rtrnErrorEnum <> CommonRootFinders.RootFinderErrorEnum.None Then
                    If Not (rtrnErrorEnum = CommonRootFinders.RootFinderErrorEnum.EdgeOfDefinedRegionLocated And Math.Abs(Mach_Local) > GasTranSettings.MachChoke) Then
                        GasTranSettings.GasTranDebug_AddMessage("Stagnation Pressure Inflow Failed To Converge", Pipe, Sec, True, False)
                        TransientSolverError = SolverErrorEnum.GASTRAN_BOUNDARY_STAGNATION_INFLOW_CONVERGENCE
                        Exit Sub
                    End If
                End If

            Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos 'OUTFLOW FROM THE PIPE
                If KFactor_Outflow <> 0.0# Then UseKFactor = True

                Select Case ExitFlowState
                    ' For positive outflow, velocity runs from zero, where P = A, up to -A/B,
                    ' where P = 0; negative outflow mirrors this. Example: A = 100 and B = -2 give
                    ' [0, 50].
                    Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos
                        BoundaryVelLowerBound = 0.0#
                        BoundaryVelUpperBound = -A / B

                    Case ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg
                        BoundaryVelLowerBound = -A / B
                        BoundaryVelUpperBound = 0.0#
                End Select

                Dim BoundaryVel_Guess As Double = PipeObj(Pipe).VelSecOld(Sec)
                ' An old velocity outside the bracket is replaced by the bracket midpoint; with
                ' [0, 50], an old velocity of 60 starts the search at 25.
                If BoundaryVel_Guess < BoundaryVelLowerBound Or BoundaryVel_Guess > BoundaryVelUpperBound Then BoundaryVel_Guess = (BoundaryVelLowerBound + BoundaryVelUpperBound) / 2.0#

                Dim OutflowVelNewton As New CommonRootFinders.NewtonBracketed(BoundaryVel_Guess, 0.1, 10.0#, BoundaryVelLowerBound, BoundaryVelUpperBound, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.StagPressOutflow_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
                Do
                    Vel_Local = OutflowVelNewton.GetNextEvaluation(False)
                    Try
                        PStat_Local = A + B * Vel_Local

                        ' Without reversal the linear C + D*P density holds. On reversal, density
                        ' comes from the equation of state at the section's old stagnation
                        ' enthalpy less the trial's kinetic term.
                        Select Case ExitFlowState
                            Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative
                                RhoStat_Local = C + D * PStat_Local
                            Case ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos
                                Dim hStag_Old As Double = PipeObj(Pipe).EnthalpyStagSecOld(Sec)
                                Dim hStat_Old As Double = StaticEnthalpy_From_StagEnthalpy(hStag_Old, Vel_Local)
                                RhoStat_Local = XStream_Density_Static(PStat_Local, -1.0#, hStat_Old)
                        End Select

                        Dim SonicVel_Local As Double = Math.Sqrt(Gamma * PStat_Local * 32.17404 / (RhoStat_Local * 0.0069444438888889))
                        Mach_Outflow = Vel_Local / SonicVel_Local
                        PStag_Local = StagPressure_From_StaticPressure_Isentropic(PStat_Local, Mach_Outflow, Gamma)
                        RhoStag_Local = StagDensity_From_StaticDensity_Isentropic(RhoStat_Local, Mach_Outflow, Gamma)

                        ' Supersonic pipe-side trials are rejected.
                        If Math.Abs(Mach_Outflow) > 1.0# Then
                            OutflowVelNewton.AddErroredEvaluation(Vel_Local)
                            Continue Do
                        End If

                        Dim StagnationPAdjusted As Double
                        Dim KFactorSlope As Double
                        If UseKFactor Then
                            ' The outflow loss uses the pipe-side density and velocity and is
                            ' subtracted, so the known pressure is what remains of the pipe
                            ' stagnation pressure after the exit loss.
                            Dim KFactorConstant As Double = 0.5 * KFactor_Outflow * RhoStat_Local * Vel_Local ^ 2 * 0.0069444438888889 / 32.17404
                            StagnationPAdjusted = PStag_Local - KFactorConstant
                            ' Derivative of the loss with respect to velocity: with rho = C + D*(A
                            ' + B*V), d(rho*V^2)/dV = V*(B*D*V + 2*rho), scaled by -0.5*K and the
                            ' unit constants.
                            KFactorSlope = -0.5 * KFactor_Outflow * Vel_Local * (B * D * Vel_Local + 2.0# * RhoStat_Local) * 0.0069444438888889 / 32.17404
                        Else
                            StagnationPAdjusted = PStag_Local
                            KFactorSlope = 0.0#
                        End If

                        Dim BoundaryVelObjective_dp As Double = StagnationPAdjusted - PStag_Known
                        Dim BoundaryVelObjective_Slope As Double = B * (PStag_Local / PStat_Local) + 0.5 * (2.0# * RhoStat_Local * Vel_Local * 0.0002158399718807119 + B * Mach_Outflow ^ 2 - B * (RhoStat_Local / RhoStag_Local)) * (PStag_Local / PStat_Local) ^ (1.0# / Gamma) + KFactorSlope

                        Call OutflowVelNewton.AddEvaluation(Vel_Local, BoundaryVelObjective_dp, BoundaryVelObjective_Slope)
                    Catch ex As Exception
                        Call OutflowVelNewton.AddErroredEvaluation(Vel_Local)
                    End Try
                Loop Until OutflowVelNewton.IterationComplete(OutflowErrorEnum)
                ' Same tolerance as for inflow: only an edge-of-region stop above MachChoke
                ' continues, and other failures set the outflow error and exit.
                If OutflowErrorEnum <> CommonRootFinders.RootFinderErrorEnum.None Then
                    If Not (OutflowErrorEnum = CommonRootFinders.RootFinderErrorEnum.EdgeOfDefinedRegionLocated And Math.Abs(Mach_Outflow) > GasTranSettings.MachChoke) Then
                        GasTranSettings.GasTranDebug_AddMessage("Stagnation Pressure Outflow Convergence Failure", Pipe, Sec, True, False)
                        TransientSolverError = SolverErrorEnum.GASTRAN_BOUNDARY_STAGNATION_OUTFLOW_CONVERGENCE
                        Exit Sub
                    End If
                End If

        End Select

        ' Condensation check on the solved static state; it runs for every flow state, no flow
        ' included.
        Call Check_Condensation_Limit(PStat_Local, RhoStat_Local, Pipe, Sec, False)

        ' Choking is judged against the sonic speed from the equation of state, not the frozen
        ' gamma used during iteration.
        SonicVel_Boundary = XStream_SonicVelocity(PStat_Local, RhoStat_Local)

        ' When a fatal error is recorded, it is copied into TransientSolverError and none of the
        ' ByRef outputs are written.
        If FatalSolverErrorExists() Then
            TransientSolverError = SolverError
        Else
            'CHECK IF THE BOUNDARY CONDITION IS CHOKED
            If Math.Abs(Vel_Local) > GasTranSettings.MachChoke * SonicVel_Boundary Then
                ' Stagnation enthalpy for Boundary_Known_Sonic is rebuilt from the last pipe
                ' stagnation pressure and density; the locals passed to it are what is written out
                ' afterwards.
                h = XStream_Enthalpy_Static(PStag_Local, RhoStag_Local, -1.0#)
                Call Boundary_Known_Sonic(PStat_Local, Vel_Local, RhoStat_Local, Sec, Pipe, StatePropertyTypeEnum.hStag, h)
                IsBoundaryChoked = True
            Else
                ' Without velocity choking, the boundary counts as choked when the last exit Mach
                ' evaluated was exactly 1. Only the inflow K-factor path sets Mach_MassBalance, so
                ' outflow and no flow leave it at zero and take the False branch.
                If UseKFactor And Mach_MassBalance = 1.0# Then
                    IsBoundaryChoked = True
                Else
                    IsBoundaryChoked = False
                End If
            End If

            'SET THE BOUNDARY VALUES AFTER CONVERGENCE
            PStat_Internal = PStat_Local
            Vel_Internal = Vel_Local
            RhoStat_Internal = RhoStat_Local
        End If

    End Sub

    '''***************************************************************************
    ''' <Description> Static Pressure Specified Boundary Condition</Description>
    Private Sub Boundary_Known_StaticPT(ByRef PStat_Internal As Double, ByRef Vel_Internal As Double, ByRef RhoStat_Internal As Double, ByRef IsBoundaryChoked As Boolean,
ByVal Sec As Integer, ByVal Pipe As Integer, ByVal PStat_Known As Double, ByVal TStat_Known As Double,
 Optional ByVal KFactor_Inflow As Double = 0.0#, Optional ByVal KFactor_Outflow As Double = 0.0#)

        'VARIABLES--------------------------
        Dim A, B, C, D As Double                                        'Compatibility constants for the current pipe: dP = A + B*dV
        Dim PStat_Local As Double
        Dim Vel_Local As Double
        Dim RhoStat_Local As Double
        Dim Mach_Local As Double
        Dim BoundaryVelLowerBound As Double
        Dim BoundaryVelUpperBound As Double
        Dim BoundVelocity_Etype As CommonRootFinders.RootFinderErrorEnum
        Dim BoundaryVel_Exit As Double
        Dim BoundPressure_Etype As CommonRootFinders.RootFinderErrorEnum
        Dim ExitFlowState As ExitFlowStateEnum
        ' Density at the known static state. The outflow K-factor loop reuses this variable for
        ' each trial's exit density, so after that loop it no longer holds the known density.
        Dim RhoStat_Known As Double
        ' Static enthalpy at the known state; it is also handed to Boundary_Known_Sonic when the
        ' boundary chokes.
        Dim hStat_Known As Double
        Dim GammaKnown As Double
        Dim UseKFactor As Boolean = False
        Dim SonicVel_Boundary As Double

        Call Get_CompatibilityConstants(A, B, C, D, Sec, Pipe)
        ExitFlowState = Get_ExitFlowState(Pipe, Sec, PStat_Known, Double.NaN)

        ' Only inflow checks the known pressure and temperature for condensation; every case
        ' checks the solved state at the end.
        If ExitFlowState = ExitFlowStateEnum.Inflow_RefNegative Or
           ExitFlowState = ExitFlowStateEnum.Inflow_RefPositive Or
           ExitFlowState = ExitFlowStateEnum.Inflow_ReversalNegToPos Or
           ExitFlowState = ExitFlowStateEnum.Inflow_ReversalPosToNeg Then
            Call Check_Condensation_Limit(PStat_Known, TStat_Known, Pipe, Sec, True) 'Check Condensation Limit
        End If

        'PROPERTIES AT THE KNOWN STATIC CONDITIONS
        RhoStat_Known = XStream_Density_Static(PStat_Known, TStat_Known, -1.0#)
        hStat_Known = XStream_Enthalpy_Static(PStat_Known, -1.0#, TStat_Known)
        GammaKnown = XStream_Gamma(PStat_Known, RhoStat_Known)

        Select Case ExitFlowState
            Case ExitFlowStateEnum.NoFlow 'Stagnant Flow Boundary
                Vel_Local = 0.0#
                PStat_Local = A
                If C <> 0.0# Then
                    RhoStat_Local = C + D * PStat_Local
                Else
                    RhoStat_Local = XStream_Density_Static(PStat_Local, -1.0#, PipeObj(Pipe).EnthalpyStagSecOld(Sec))
                End If

            Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg, ExitFlowStateEnum.Inflow_ReversalNegToPos 'INFLOW INTO THE PIPE
                If KFactor_Inflow <> 0.0# Then UseKFactor = True

                ' Without a loss, the pipe end takes the known static pressure and the known
                ' density. Velocity comes from inverting P = A + B*V: A = 100, B = 2 and
                ' PStat_Known = 110 give V = 5.
                If Not UseKFactor Then
                    PStat_Local = PStat_Known
                    Vel_Local = (PStat_Known - A) / B
                    RhoStat_Local = RhoStat_Known
                Else
                    ' Velocity is searched between zero and the known sonic speed, on the side set
                    ' by the flow direction.
                    Dim SonicVel_Known As Double = XStream_SonicVelocity(PStat_Known, RhoStat_Known)

                    Select Case ExitFlowState
                        Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos
                            BoundaryVelLowerBound = 0.0#
                            BoundaryVelUpperBound = SonicVel_Known
                        Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg
                            BoundaryVelLowerBound = -SonicVel_Known
                            BoundaryVelUpperBound = 0.0#
                    End Select

                    Dim BoundaryVel_Trial As Double
                    ' Brent search on velocity at the known static state. Each trial builds the
                    ' stagnation state behind it, lowers that by the inlet loss, solves the pipe
                    ' side with the stagnation solver and compares the two mass flows.
                    Dim BoundaryVelBrent As New CommonRootFinders.Brent(PipeObj(Pipe).VelSecOld(Sec), 0.25, 10.0#, BoundaryVelLowerBound, BoundaryVelUpperBound, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.StaticPressInflowKFactor_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
                    Do
                        BoundaryVel_Trial = BoundaryVelBrent.GetNextEvaluation(False)
                        Try
                            'STAGNATION PROPERTIES FOR THE TRIAL VELOCITY AND THE KNOWN STATIC PROPERTIES
                            Dim Mach_Trial As Double = BoundaryVel_Trial / SonicVel_Known
                            Dim PStag_Trial As Double = StagPressure_From_StaticPressure_Isentropic(PStat_Known, Mach_Trial, GammaKnown)
                            Dim hStag_Trial As Double = StagEnthalpy_From_StaticEnthalpy(hStat_Known, BoundaryVel_Trial)
                            ' Loss 0.5*K*rho*V^2 at the known static density and trial velocity;
                            ' subtracting it gives the stagnation pressure handed to the pipe-side
                            ' solve.
                            Dim KFactorConstant As Double = 0.5 * KFactor_Inflow * RhoStat_Known * BoundaryVel_Trial ^ 2 * 0.0069444438888889 / 32.17404
                            Dim StagnationPAdjusted As Double = PStag_Trial - KFactorConstant
                            ' A loss larger than the stagnation pressure leaves a negative
                            ' pressure, so the trial is rejected.
                            If StagnationPAdjusted < 0.0# Then
                                BoundaryVelBrent.AddErroredEvaluation(BoundaryVel_Trial)
                                Continue Do
                            End If
                            ' Temperature at the adjusted stagnation pressure and the trial's
                            ' stagnation enthalpy, so the loss lowers pressure while keeping
                            ' enthalpy.
                            Dim TStag_Adjusted As Double = XStream_Temp_Static(StagnationPAdjusted, -1.0#, hStag_Trial)

                            ' The nested call runs without K-factors. On success it fills the
                            ' local pressure, velocity and density, and it sets IsBoundaryChoked
                            ' directly.
                            Call Boundary_Known_StagnationPT(PStat_Local, Vel_Local, RhoStat_Local, IsBoundaryChoked, Sec, Pipe, StagnationPAdjusted, TStag_Adjusted, 0.0#, 0.0#)
                            ' A nested failure ends this sub at once without writing the pressure,
                            ' velocity and density outputs; IsBoundaryChoked keeps whatever the
                            ' nested calls last set.
                            If TransientSolverError <> SolverErrorEnum.None Then
                                GasTranSettings.GasTranDebug_AddMessage("Static Pressure Inflow Internal Stagnation Boundary Failure", Pipe, Sec, True, False)
                                Exit Sub
                            End If

                            ' Objective: pipe-side flow minus the flow at the known density and
                            ' trial velocity; the root is the velocity at which both sides pass
                            ' the same mass.
                            Dim MassFlow_Known As Double = RhoStat_Known * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced) * BoundaryVel_Trial
                            Dim MassFlow_Pipe As Double = RhoStat_Local * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced) * Vel_Local
                            Dim FlowDifference As Double = MassFlow_Pipe - MassFlow_Known
                            Call BoundaryVelBrent.AddEvaluation(BoundaryVel_Trial, FlowDifference)
                        Catch ex As Exception
                            Call BoundaryVelBrent.AddErroredEvaluation(BoundaryVel_Trial)
                        End Try
                    Loop Until BoundaryVelBrent.IterationComplete(BoundVelocity_Etype)
                    ' Any Brent failure here ends the boundary solve with the K-factor inflow
                    ' error; there is no edge-of-region exception.
                    If BoundVelocity_Etype <> CommonRootFinders.RootFinderErrorEnum.None Then
                        GasTranSettings.GasTranDebug_AddMessage("Static Pressure Inflow Convergence Failure", Pipe, Sec, True, False)
                        TransientSolverError = SolverErrorEnum.GASTRAN_BOUNDARY_STATICPRESSURE_KFACTOR_INFLOW_CONVERGENCE
                        Exit Sub
                    End If
                End If

            Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos 'OUTFLOW FROM THE PIPE
                If KFactor_Outflow <> 0.0# Then UseKFactor = True

                ' Without a loss the known pressure is imposed. Non-reversed outflow keeps the
                ' pipe's linear density at that pressure, while a reversal uses the known density.
                If Not UseKFactor Then
                    PStat_Local = PStat_Known
                    Vel_Local = (PStat_Known - A) / B
                    Select Case ExitFlowState
                        Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative
                            RhoStat_Local = C + D * PStat_Known
                        Case ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos
                            RhoStat_Local = RhoStat_Known
                    End Select
                Else
                    ' With a loss, the unknown is the pipe-end static pressure, bracketed by the
                    ' known exit pressure and A, the pipe pressure at zero velocity.
                    Dim PStat_Guess As Double = PipeObj(Pipe)(Sec)
                    Dim PStatLowerBound As Double = PStat_Known
                    Dim PStatUpperBound As Double = A
                    Dim BoundaryPrsBrent As New CommonRootFinders.Brent(PStat_Guess, 0.1, 20.0#, PStatLowerBound, PStatUpperBound, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.StaticPressOutflowKFactor_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
                    ' Old section gamma drives the pipe-side isentropic relation; the exit side
                    ' uses the gamma of the known state.
                    Dim Gamma_Old As Double = PipeObj(Pipe).GammaSecOld(Sec)
                    Do
                        PStat_Local = BoundaryPrsBrent.GetNextEvaluation(False)
                        Try
                            ' Inverting P = A + B*V means each trial pressure fixes a trial
                            ' velocity.
                            Vel_Local = (PStat_Local - A) / B

                            Select Case ExitFlowState
                                Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative
                                    RhoStat_Local = C + D * PStat_Local
                                Case ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos
                                    Dim hStat_Local As Double = StaticEnthalpy_From_StagEnthalpy(PipeObj(Pipe).EnthalpyStagSecOld(Sec), Vel_Local)
                                    RhoStat_Local = XStream_Density_Static(PStat_Local, -1.0#, hStat_Local)
                            End Select

                            Dim SonicVel_Local As Double = XStream_SonicVelocity(PStat_Local, RhoStat_Local)
                            Dim Mach_Pipe As Double = Vel_Local / SonicVel_Local
                            ' Supersonic pipe-side trials are rejected.
                            If Math.Abs(Mach_Pipe) > 1.0# Then
                                BoundaryPrsBrent.AddErroredEvaluation(PStat_Local)
                                Continue Do
                            End If

                            Dim PStag_Local As Double = StagPressure_From_StaticPressure_Isentropic(PStat_Local, Mach_Pipe, Gamma_Old)
                            ' The exit loss from pipe density and velocity is subtracted; a zero
                            ' or negative result is rejected.
                            Dim KFactorConstant As Double = 0.5 * KFactor_Outflow * RhoStat_Local * Vel_Local ^ 2 * 0.0069444438888889 / 32.17404
                            Dim StagnationPAdjusted As Double = PStag_Local - KFactorConstant
                            If StagnationPAdjusted <= 0.0# Then
                                BoundaryPrsBrent.AddErroredEvaluation(PStat_Local)
                                Continue Do
                            End If

                            ' If the adjusted stagnation pressure is below the known exit
                            ' pressure, the exit Mach is set to zero. Otherwise Mach comes from
                            ' the pressure ratio and is capped at 1.
                            If StagnationPAdjusted < PStat_Known Then
                                Mach_Local = 0.0#
                            Else
                                Mach_Local = Mach_From_PressureRatio_Isentropic(PStat_Known, StagnationPAdjusted, GammaKnown)
                            End If
                            If Mach_Local >= 1.0# Then Mach_Local = 1.0#

                            'EXIT STATE FROM THE ADJUSTED STAGNATION CONDITIONS
                            Dim hStat_Pipe As Double = XStream_Enthalpy_Static(PStat_Local, RhoStat_Local, -1.0#)
                            ' Exit stagnation density is taken at the adjusted stagnation pressure
                            ' and the pipe's stagnation enthalpy, so enthalpy carries across the
                            ' loss unchanged.
                            Dim hStag_Pipe As Double = StagEnthalpy_From_StaticEnthalpy(hStat_Pipe, Vel_Local)
                            Dim RhoStag_Exit As Double = XStream_Density_Static(StagnationPAdjusted, -1.0#, hStag_Pipe)
                            ' RhoStat_Known is overwritten here with this trial's exit static
                            ' density.
                            RhoStat_Known = StaticDensity_From_StagDensity_Isentropic(RhoStag_Exit, Mach_Local, GammaKnown)
                            Dim PStat_Exit As Double = StaticPressure_From_StagPressure_Isentropic(StagnationPAdjusted, Mach_Local, GammaKnown)
                            Dim SonicVel_Exit As Double = XStream_SonicVelocity(PStat_Exit, RhoStat_Known)

                            ' Exit velocity takes the sign of the flow direction.
                            Select Case ExitFlowState
                                Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos
                                    BoundaryVel_Exit = Mach_Local * SonicVel_Exit
                                Case ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg
                                    BoundaryVel_Exit = -Mach_Local * SonicVel_Exit
                            End Select

                            ' Objective: pipe mass flow minus exit mass flow, driven to zero over
                            ' the pressure bracket.
                            Dim MassFlow_Exit As Double = RhoStat_Known * BoundaryVel_Exit * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)
                            Dim MassFlow_Pipe As Double = RhoStat_Local * Vel_Local * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)
                            Dim BoundaryFlowDifference As Double = MassFlow_Pipe - MassFlow_Exit
                            Call BoundaryPrsBrent.AddEvaluation(PStat_Local, BoundaryFlowDifference)
                        Catch ex As Exception
                            Call BoundaryPrsBrent.AddErroredEvaluation(PStat_Local)
                        End Try
                    Loop Until BoundaryPrsBrent.IterationComplete(BoundPressure_Etype)
                    If BoundPressure_Etype <> CommonRootFinders.RootFinderErrorEnum.None Then
                        GasTranSettings.GasTranDebug_AddMessage("Static Pressure Outflow Convergence Failure", Pipe, Sec, True, False)
                        TransientSolverError = SolverErrorEnum.GASTRAN_BOUNDARY_STATICPRESSURE_KFACTOR_OUTFLOW_CONVERGENCE
                        Exit Sub
                    End If
                End If

        End Select

        ' Condensation check on the solved static state, for every flow state.
        Call Check_Condensation_Limit(PStat_Local, RhoStat_Local, Pipe, Sec, False)

        SonicVel_Boundary = XStream_SonicVelocity(PStat_Local, RhoStat_Local)

        ' When a fatal error is recorded, it is copied into TransientSolverError and no ByRef
        ' output except IsBoundaryChoked, possibly set by nested calls, is touched.
        If FatalSolverErrorExists() Then
            TransientSolverError = SolverError
        Else
            'CHECK IF THE BOUNDARY CONDITION IS CHOKED
            If Math.Abs(Vel_Local) > GasTranSettings.MachChoke * SonicVel_Boundary Then
                ' The choked state goes to Boundary_Known_Sonic with the known static enthalpy;
                ' the locals passed in are what get written out.
                Call Boundary_Known_Sonic(PStat_Local, Vel_Local, RhoStat_Local, Sec, Pipe, StatePropertyTypeEnum.hStat, hStat_Known)
                IsBoundaryChoked = True
            Else
                ' A capped exit Mach of exactly 1 also marks choking. Mach_Local is set only in
                ' the outflow K-factor loop, so other paths leave it at zero and set False.
                If UseKFactor And Mach_Local = 1.0# Then
                    IsBoundaryChoked = True
                Else
                    IsBoundaryChoked = False
                End If
            End If

            'SET THE BOUNDARY VALUES UPON CONVERGENCE
            PStat_Internal = PStat_Local
            Vel_Internal = Vel_Local
            RhoStat_Internal = RhoStat_Local
        End If

    End Sub

#End Region

End Module
