' Solves two kinds of boundary: the gas state of a junction volume over one base time step, and
' the pipe-end state where mass flow, or sonic flow, is the known condition. A junction with both
' flows closed is handed to the closed-cylinder solver. Otherwise the net mass and energy flow is
' summed once and used either in an explicit update with a one-variable pressure solve, or in a
' PSI-weighted implicit update solved by a two-variable Newton iteration. Root finders are driven
' by one loop protocol: request a trial, report its residual (or report it as errored), and repeat
' until IterationComplete. Any failure logs a debug message, sets TransientSolverError and returns
' early.
Imports NationalInstruments.Analysis.Math
Imports System.Math
Imports System.Windows.Forms
Imports DevX = DevExpress.XtraEditors
Imports DevEx = DevExpress.Utils
Imports DevExCharts = DevExpress.XtraCharts
Imports DevExChartsUI = DevExpress.XtraCharts.UI
Imports EGIS.ShapeFileLib

Partial Module SolverGasTransCalc

#Region "Junction Calculation"

    ''' <summary>
    ''' Advances a junction gas volume by one GasTranBaseTimeStep and returns its new pressure,
    ''' temperature, density, mass and energy through the ByRef outputs. Isothermal holds T at
    ''' T_Old. Adiabatic and KnownHeatAndVolume carry an energy balance that includes external heat
    ''' and volume-change work. On any convergence failure the sub exits early, so some outputs may
    ''' keep their incoming values.
    ''' </summary>
    Private Sub Boundary_Inline_KnownGasVolume(ByVal jct As Integer,
                                            ByVal CurrentTime As Single,
                                            ByVal ThermodynamicProcess As Tank.FiniteTankThermodynamicType,
                                            ByVal P_Old As Double,
                                            ByVal T_Old As Double,
                                            ByVal Mass_Old As Double,
                                            ByVal Energy_Old As Double,
                                            ByVal Volume_Old As Double,
                                            ByRef P_New As Double,
                                            ByRef T_New As Double,
                                            ByRef Rho_New As Double,
                                            ByRef Mass_New As Double,
                                            ByRef Energy_New As Double,
                                            Optional ByVal Volume_New As Double = -1,
                                            Optional ByVal ExternalHeatIn_Old As Double = 0,
                                            Optional ByVal ExternalHeatIn_New As Double = 0,
                                            Optional ByVal HighAccuracy As Boolean = False,
                                            Optional ByVal InletOpen As Boolean = True,
                                            Optional ByVal OutletOpen As Boolean = True)

        ' A single global step is used, so the result depends on the solver's base time step and
        ' not on CurrentTime.
        Dim TimeStep As Double = ComponentData.GasTranSettings.GasTranBaseTimeStep

        ' -1 is the default marker for "volume unchanged"; from here on Volume_New is always a
        ' real volume, so later divisions use it directly.
        If Volume_New = -1 Then Volume_New = Volume_Old

        ' With both sides closed no mass can cross the boundary, so mass is fixed and only
        ' pressure and energy are solved for the compressed or expanded trapped gas.
        If (Not InletOpen) AndAlso (Not OutletOpen) Then

            Get_ClosedCylinderProperties(jct, TimeStep, P_Old, T_Old, Mass_Old, Energy_Old, Volume_Old, Volume_New,
                                         P_New, T_New, Rho_New, Mass_New, Energy_New, ExternalHeatIn_Old, ExternalHeatIn_New)

            ' The trapped-gas result is passed on as the static state, together with zero rates
            ' and both flows closed.
            Dim vP_Static As Double = P_New
            Dim vT_Static As Double = T_New
            Dim vJunc As Integer = jct
            Dim vRhoDot As Double = 0.0
            Dim vTmDot As Double = 0.0
            Dim vEnDot As Double = 0.0
            Dim vVolDot As Double = 0.0

            Get_GasVolumeConditions(vP_Static, vT_Static, vJunc, vRhoDot, vTmDot, vEnDot, vVolDot, False, False)

            Exit Sub

        Else
            ' Both start at zero and are filled by the junction summation; with only one side
            ' open, only that side's pipes should contribute.
            Dim MassFlow As Double = 0
            Dim EnergyFlow As Double = 0

            Get_SumMassEnergyFlowAtJunction(jct, MassFlow, EnergyFlow, True, True, InletOpen, OutletOpen)

            If Not HighAccuracy Then

                Dim RhoDot As Double
                Dim TmDot As Double

                ' Receives the old P and T together with the summed flows; RhoDot and TmDot are
                ' not read again before TmDot is overwritten below.
                Get_GasVolumeConditions(P_Old, T_Old, jct, MassFlow, EnergyFlow, RhoDot, TmDot, InletOpen, OutletOpen)

                ' Explicit mass update, e.g. Mass_Old 2, step 0.01, MassFlow 5 gives 2.05, and a
                ' 0.5 volume gives Rho_New 4.1. Density is then held fixed in the pressure solve
                ' below.
                Mass_New = Mass_Old + TimeStep * MassFlow
                Rho_New = Mass_New / Volume_New

                Select Case ThermodynamicProcess

                    ' Both types share the energy path. ExternalHeatIn_Old is the only heat input
                    ' used in this explicit branch.
                    Case Tank.FiniteTankThermodynamicType.Adiabatic, Tank.FiniteTankThermodynamicType.KnownHeatAndVolume

                        'Use modified Newton-Raphson to solve for new pressure and energy.
                        'Use TmDot/RhoDot for energy/pressure relationship.

                        'Solve for new energy:
                        Energy_New = Energy_Old + TimeStep * (EnergyFlow + ExternalHeatIn_Old) + (Volume_Old - Volume_New) * P_Old / 0.0069444438888889 * 0.00128506746

                        ' TmDot is reused as the new energy per unit volume. The residual below
                        ' rebuilds enthalpy from it as (E/V + scaled P)/rho, which matches the
                        ' relation used for Isothermal energy further down.
                        TmDot = Energy_New / Volume_New

                        'Use a modified Newton-Raphson pressure solver:

                        Dim PguessMin As Double = 0.25
                        Dim PguessMax As Double = 5

                        ' Seeded at P_Old, with 0 and 4*P_Old in the same argument slots that
                        ' receive Vel_Min and Vel_Max in the sonic solver. The Isothermal branches
                        ' pass 2*P_Old there instead.
                        Dim T_NR As New CommonRootFinders.Brent(P_Old, PguessMin, PguessMax, 0, 4 * P_Old, ComponentData.GasTranSettings.GeneralInternalIterationLimit,
                                              ComponentData.GasTranSettings.FiniteTankPStag_Tol, False, 5, 0)

                        Dim evalValue As Double
                        Dim error_T_NR As CommonRootFinders.RootFinderErrorEnum

                        ' Standard root-finder loop: each trial pressure is either reported with
                        ' its residual or reported as errored, so the finder can step away from
                        ' property-table failures without aborting the time step.
                        Do

                            evalValue = T_NR.GetNextEvaluation(False)

                            Try
                                ' A zero trial pressure is rejected before any property call is
                                ' made.
                                If evalValue = 0.0 Then
                                    T_NR.AddErroredEvaluation(evalValue)
                                    Continue Do
                                End If

                                Dim Hnew As Double

                                ' Enthalpy implied by the energy balance at this trial pressure,
                                ' for the fixed Rho_New.
                                Hnew = (TmDot + evalValue / 0.0069444438888889 * 0.00128506746) / Rho_New

                                Dim ObjError As Double

                                ' The residual is zero when the balance enthalpy equals the
                                ' property enthalpy at (P, Rho_New); that pressure is accepted as
                                ' P_New.
                                ObjError = Hnew - XStream_Enthalpy_Static(evalValue, Rho_New, -1)

                                T_NR.AddEvaluation(evalValue, ObjError)

                            Catch ex As Exception
                                T_NR.AddErroredEvaluation(evalValue)
                            End Try

                        Loop Until T_NR.IterationComplete(error_T_NR)

                        Select Case error_T_NR

                            Case CommonRootFinders.RootFinderErrorEnum.NoError
                                ' evalValue holds the last trial, which is the converged pressure
                                ' when the finder reports NoError.
                                P_New = evalValue

                            Case Else

                                ' On failure the mass and density outputs have already been
                                ' written, but P_New, T_New and Energy_New keep their incoming
                                ' values.
                                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Gas Volume Implicit Mass/Energy Solution Failure", jct, -1, True, False)
                                TransientSolverError = SolverErrorEnum.GASTRAN_GAS_VOLUME_CONVERGENCE

                                Exit Sub

                        End Select

                        'Finish - given P_New and Rho_New, we can calculate T_New.
                        T_New = XStream_Temp_Static(P_New, Rho_New, -1)

                    Case Tank.FiniteTankThermodynamicType.Isothermal

                        'Use N-R solver for pressure.

                        'Since Isothermal, T is implicitly held constant.
                        T_New = T_Old

                        Dim PguessMin As Double = 0.25
                        Dim PguessMax As Double = 5

                        ' Same loop protocol as above, but the range argument is 2*P_Old.
                        Dim T_NR As New CommonRootFinders.Brent(P_Old, PguessMin, PguessMax, 0, 2 * P_Old, ComponentData.GasTranSettings.GeneralInternalIterationLimit,
                                              ComponentData.GasTranSettings.FiniteTankPStag_Tol, False, 5, 0)

                        Dim evalValue As Double
                        Dim error_T_NR As CommonRootFinders.RootFinderErrorEnum

                        Do

                            evalValue = T_NR.GetNextEvaluation(False)

                            Try
                                Dim ObjError As Double

                                ' Finds the pressure at which the property temperature at the
                                ' fixed Rho_New equals T_Old.
                                ObjError = XStream_Temp_Static(evalValue, Rho_New, -1) - T_New

                                T_NR.AddEvaluation(evalValue, ObjError)

                            Catch ex As Exception
                                T_NR.AddErroredEvaluation(evalValue)
                            End Try

                        Loop Until T_NR.IterationComplete(error_T_NR)

                        Select Case error_T_NR

                            Case CommonRootFinders.RootFinderErrorEnum.NoError
                                ' After convergence Energy_New is rebuilt as (rho*h - scaled P)*V,
                                ' the inverse of the enthalpy relation used in the adiabatic
                                ' branch.
                                P_New = evalValue

                            Case Else

                                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Gas Volume Implicit Mass/Energy Solution Failure", jct, -1, True, False)
                                TransientSolverError = SolverErrorEnum.GASTRAN_GAS_VOLUME_CONVERGENCE

                                Exit Sub

                        End Select

                        'Now that we have P_New, and Rho_New, we just get Energy_New to finish the implicit solution ...
                        Energy_New = (Rho_New * XStream_Enthalpy_Static(P_New, Rho_New, -1) - P_New / 0.0069444438888889 * 0.00128506746) * Volume_New

                End Select

            Else

                'High accuracy case.
                'Still more efficient than implicit N-R solver, though still not perfect ...

                Dim PSI As Double = ComponentData.GasTranSettings.FiniteTank_PSI

                'Calc iterative mass/mass density:
                Dim StaticMassDensA As Double = (Mass_Old + TimeStep * (1 - PSI) * MassFlow) / Volume_New
                ' The new density is written as StaticMassDensA + StaticMassDensB * (new mass
                ' flow). PSI weights old against new flow: 0 is fully explicit and 1 is fully
                ' implicit. For example, Mass_Old 2, step 0.01, PSI 0.5, MassFlow 4 and volume 0.5
                ' give A = 4.04 and B = 0.01.
                Dim StaticMassDensB As Double = TimeStep * PSI / Volume_New

                Select Case ThermodynamicProcess

                    Case Tank.FiniteTankThermodynamicType.Adiabatic, Tank.FiniteTankThermodynamicType.KnownHeatAndVolume

                        'Calc iterative energy/energy density:
                        Dim H_New As Double = (Energy_Old + TimeStep * (1 - PSI) * (EnergyFlow + ExternalHeatIn_Old) + TimeStep * PSI * ExternalHeatIn_New +
                                            (1 - PSI) * (Volume_Old - Volume_New) * P_Old / 0.0069444438888889 * 0.00128506746) / Volume_New

                        ' Multiplied by the trial pressure in the residual, this gives the PSI
                        ' share of the volume-change work at the new pressure. H_New carries the
                        ' (1-PSI) share at P_Old, along with both heat terms.
                        Dim RhoH_New_PartTwo As Double = PSI * (Volume_Old - Volume_New) / Volume_New

                        'Iteratively solve for P, Rho, H.
                        Dim delP As Double = 0.001
                        Dim delT As Double = 0.001
                        ' Convergence is judged on residuals in density and energy-density units,
                        ' not on the size of the step.
                        Dim PassEPSI As Double = ComponentData.GasTranSettings.FiniteTankMassDens_Tol
                        Dim PassRhoHPSI As Double = ComponentData.GasTranSettings.FiniteTankEnerDens_Tol

                        'Newton-Raphson multidimensional solver.
                        'Purpose of the following value is to help limit step sizes when the solver chatters ... hopefully.
                        Dim SmoothingValue As Double = 1.0

                        'Track loop success in this Boolean:

                        Dim LoopSuccessful As Boolean = False

                        ' Pn and Tn are the two Newton unknowns, started from the old state so
                        ' that a quiet step converges at once.
                        Dim Pn, Tn As Double
                        Pn = P_Old
                        Tn = T_Old

                        Dim Pr, Tr, Rhor, Hr As Double
                        Dim uPstg As Double, uTstg As Double

                        'Iterations:
                        For ii As Integer = 0 To ComponentData.GasTranSettings.GeneralInternalIterationLimit

                            ' Damping schedule: full steps for iterations 0-99, half from 100, a
                            ' tenth from 300, and a hundredth from 500. A damping stage applies
                            ' only if GeneralInternalIterationLimit reaches it. The loop runs
                            ' limit+1 times.
                            If ii = 100 Then SmoothingValue = 0.5
                            If ii = 300 Then SmoothingValue = 0.1
                            If ii = 500 Then SmoothingValue = 0.01

                            'Calculate necessary variables for set of equations:
                            Get_GasVolumeConditions(Pn, Tn, jct, Pr, Tr, Rhor, Hr, InletOpen, OutletOpen)

                            ' The property routine reports problems through TransientSolverError,
                            ' so the sub returns here with all outputs untouched.
                            If TransientSolverError <> SolverErrorEnum.NO_ERROR Then Exit Sub

                            'Evaluate Equation Set:
                            Dim e As Double = StaticMassDensA + StaticMassDensB * Pr - Rhor
                            ' Pr and Tr enter where the new mass and energy flow rates belong
                            ' (scaled by the time step times PSI over the volume). Rhor and Hr
                            ' enter as the trial density and energy density, so e is the mass
                            ' residual and f the energy residual.
                            Dim f As Double = H_New + StaticMassDensB * Tr + RhoH_New_PartTwo * Pn / 0.0069444438888889 * 0.00128506746 - Hr

                            'Test for convergence of Newton-Raphson solver:

                            If (System.Math.Abs(e) < PassEPSI) AndAlso (System.Math.Abs(f) < PassRhoHPSI) Then
                                ' Both residuals must pass in the same iteration; Pn and Tn are
                                ' then used without a further step.
                                LoopSuccessful = True
                                Exit For
                            End If

                            'Evaluate partial deriviatives of set of equations (noting that dH/dV = 0).
                            'Finite-difference Jacobian evaluation df1/dVariable1.

                            'Partials of Equation Set 1 and 3:

                            Dim PValue_dP, TValue_dP As Double
                            Dim RhoValue_dP, HValue_dP As Double
                            Dim PValue_dT, TValue_dT As Double
                            Dim RhoValue_dT, HValue_dT As Double

                            'Partial of Equation set 1 and 3 w.r.t. P:
                            Get_GasVolumeConditions(Pn + delP, Tn, jct, PValue_dP, TValue_dP, RhoValue_dP, HValue_dP, InletOpen, OutletOpen)

                            'Partial of Equation set 1 and 3 w.r.t. T:
                            Get_GasVolumeConditions(Pn, Tn + delT, jct, PValue_dT, TValue_dT, RhoValue_dT, HValue_dT, InletOpen, OutletOpen)

                            If TransientSolverError <> SolverErrorEnum.NO_ERROR Then Exit Sub

                            ' Forward differences with fixed 0.001 steps cost two extra property
                            ' evaluations per iteration, taken at (Pn+delP, Tn) and (Pn, Tn+delT).
                            Dim e_dP As Double = (RhoValue_dP - Rhor) / delP
                            Dim Pr_dP As Double = (PValue_dP - Pr) / delP
                            Dim Tr_dP As Double = (TValue_dP - Tr) / delP
                            Dim f_dP As Double = (HValue_dP - Hr) / delP
                            Dim e_dT As Double = (RhoValue_dT - Rhor) / delT
                            Dim Pr_dT As Double = (PValue_dT - Pr) / delT
                            Dim Tr_dT As Double = (TValue_dT - Tr) / delT
                            Dim f_dT As Double = (HValue_dT - Hr) / delT

                            'Construct Jacobian for Simultaneous Linear Solution
                            Dim Jac1 As Double = StaticMassDensB * Pr_dP - e_dP
                            ' Jac1..Jac4 form the 2x2 Jacobian [[de/dP, de/dT],[df/dP, df/dT]].
                            ' The pressure-work term of f contributes its constant coefficient
                            ' directly to df/dP.
                            Dim Jac2 As Double = StaticMassDensB * Pr_dT - e_dT
                            Dim Jac3 As Double = StaticMassDensB * Tr_dP + RhoH_New_PartTwo / 0.0069444438888889 * 0.00128506746 - f_dP
                            Dim Jac4 As Double = StaticMassDensB * Tr_dT - f_dT
                            ' uDen is the Jacobian determinant; the next two lines apply Cramer's
                            ' rule to J*u = -(e, f).
                            Dim uDen As Double = Jac1 * Jac4 - Jac2 * Jac3

                            'Solve for step size (uh = unknown h):
                            uPstg = -(e * Jac4 - f * Jac2) / uDen
                            uTstg = -(f * Jac1 - e * Jac3) / uDen

                            ' Avoid possibility of negative values for P or T ...
                            If (uPstg + Pn) < 0.0 Then uPstg = -Pn * 0.5
                            ' A step that would make P or T negative is replaced by moving halfway
                            ' to zero. For example, Pn 10 with a step of -15 becomes a step of -5.
                            If (uTstg + Tn) < 0.0 Then uTstg = -Tn * 0.5

                            'Adjust unknowns:
                            Pn += SmoothingValue * uPstg
                            Tn += SmoothingValue * uTstg

                        Next

                        If Not LoopSuccessful Then

                            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Finite Volume Explicit Mass/Energy Solution Failure", jct, -1, True, False)

                            ' With no converged residuals, the result is still accepted if the
                            ' last Newton step was below both stagnation tolerances; only then
                            ' does execution fall through to the outputs below.
                            If (System.Math.Abs(uPstg) < ComponentData.GasTranSettings.FiniteTankPStag_Tol) _
                            AndAlso (System.Math.Abs(uTstg) < ComponentData.GasTranSettings.FiniteTankTStag_Tol) Then

                                ComponentData.GasTranSettings.GasTranDebug_AddMessage(
                                    "Finite Volume Explicit Mass/Energy Solution Failure, accepting low P/T change for convergence.",
                                    jct, -1, True, False)

                            Else

                                TransientSolverError = SolverErrorEnum.GASTRAN_GAS_VOLUME_CONVERGENCE

                                Exit Sub

                            End If

                        End If

                        ' Mass and energy are derived from the final density and energy density,
                        ' so they stay consistent with Rho_New and the new volume.
                        P_New = Pn
                        T_New = Tn
                        Rho_New = Rhor
                        Mass_New = Rho_New * Volume_New
                        Energy_New = Hr * Volume_New

                    Case Tank.FiniteTankThermodynamicType.Isothermal

                        'No implicit iterative energy solution - just implicit N-R solver for pressure using finite difference step approx.

                        Dim PguessMin As Double = 0.1
                        ' Only the mass equation is solved, with temperature pinned at T_Old in
                        ' every property evaluation.
                        Dim PguessMax As Double = 0.1

                        Dim T_NR As New CommonRootFinders.Brent(P_Old, PguessMin, PguessMax, 0, 2 * P_Old, ComponentData.GasTranSettings.GeneralInternalIterationLimit,
                                              ComponentData.GasTranSettings.FiniteTankPStag_Tol, False, 5, 0)

                        Dim evalValue As Double
                        Dim error_T_NR As CommonRootFinders.RootFinderErrorEnum
                        Dim Pr, Tr, Rhor, Hr As Double

                        Do

                            evalValue = T_NR.GetNextEvaluation(False)

                            Try
                                Get_GasVolumeConditions(evalValue, T_Old, jct, Pr, Tr, Rhor, Hr, InletOpen, OutletOpen)

                                'Evaluate Equation Set:
                                Dim ObjError As Double

                                ' Mass residual of the PSI-weighted balance, with the flow
                                ' evaluated at the trial pressure.
                                ObjError = StaticMassDensA + StaticMassDensB * Pr - Rhor

                                T_NR.AddEvaluation(evalValue, ObjError)

                            Catch ex As Exception
                                T_NR.AddErroredEvaluation(evalValue)
                            End Try

                        Loop Until T_NR.IterationComplete(error_T_NR)

                        Select Case error_T_NR

                            Case CommonRootFinders.RootFinderErrorEnum.NoError

                                P_New = evalValue

                            Case Else

                                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Finite Volume Explicit Energy Solution Failure", jct, -1, True, False)
                                TransientSolverError = SolverErrorEnum.GASTRAN_GAS_VOLUME_CONVERGENCE

                                Exit Sub

                        End Select

                        'Since Isothermal, T is implicitly held constant.
                        T_New = T_Old

                        ' Rhor and Hr come from the last evaluation, which matches P_New when the
                        ' finder stops on a converged trial.
                        Rho_New = Rhor
                        Mass_New = Rho_New * Volume_New
                        Energy_New = Hr * Volume_New

                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Solves a gas charge that neither gains nor loses mass while its volume changes from
    ''' Volume_Old to Volume_New. It uses a trapezoidal energy balance averaged over old and new
    ''' pressure and heat, solves for pressure with density fixed at Mass_Old/Volume_New, and
    ''' reports failures through TransientSolverError.
    ''' </summary>
    Private Sub Get_ClosedCylinderProperties(ByVal jct As Integer,
                                             ByVal timestep As Double,
                                             ByVal P_Old As Double,
                                             ByVal T_Old As Double,
                                             ByVal Mass_Old As Double,
                                             ByVal Energy_Old As Double,
                                             ByVal Volume_Old As Double,
                                             ByVal Volume_New As Double,
                                             ByRef P_New As Double,
                                             ByRef T_New As Double,
                                             ByRef Rho_New As Double,
                                             ByRef Mass_New As Double,
                                             ByRef Energy_New As Double,
                                             Optional ByVal ExternalHeatIn_Old As Double = 0,
                                             Optional ByVal ExternalHeatIn_New As Double = 0)

        ' Solve for Pressure, Mass, and Energy Trapped in Cylinder ("no in or out flow").

        Dim h_New As Double

        ' This numeric value equals the divide-then-multiply constant pair applied to pressures in
        ' the junction solver, so work terms use the same scaling throughout.
        Dim DCV_Dt_Factor As Double = 0.18504972904397804

        Dim Z As Double

        ' Z times the new pressure is the new-pressure half of the averaged volume-work term,
        ' combined with the P*V part of Mass*h.
        Z = -((Volume_New + Volume_Old) / 2) * DCV_Dt_Factor

        Dim y_star As Double

        ' y_star collects every term known before the solve: old energy, the old-pressure half of
        ' the work, and the averaged external heat.
        y_star = Energy_Old - (Volume_New - Volume_Old) * P_Old / 2 * DCV_Dt_Factor + timestep * (ExternalHeatIn_Old + ExternalHeatIn_New) / 2
        ' Mass is fixed, so the new density is known before the solve. It is written even if the
        ' solve later fails.
        Rho_New = Mass_Old / Volume_New

        'Calculate new Stagnation Pressure Change via Newton-Raphson:

        Dim PguessMin As Double = 0.1
        Dim PguessMax As Double = 0.1

        ' This call passes AllowSmallObjectiveConvergence from settings, where the junction solver
        ' passes False.
        Dim T_NR As New CommonRootFinders.Brent(P_Old, PguessMin, PguessMax, 0, 2 * P_Old, ComponentData.GasTranSettings.GeneralInternalIterationLimit,
                              ComponentData.GasTranSettings.FiniteTankPStag_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0)

        Dim evalValue As Double
        Dim error_T_NR As CommonRootFinders.RootFinderErrorEnum

        Do

            evalValue = T_NR.GetNextEvaluation(False)

            Try

                ' Zero pressure is never evaluated and is reported as errored instead.
                If evalValue = 0 Then

                    T_NR.AddErroredEvaluation(evalValue)

                Else

                    Dim ObjError As Double

                    h_New = XStream_Enthalpy_Static(evalValue, Rho_New, -1)

                    ' Zero when Mass*h(P, rho) - (average volume)*P*factor equals y_star.
                    ' Expanding this gives the trapezoidal energy update written out after
                    ' convergence.
                    ObjError = Z * evalValue + Mass_Old * h_New - y_star    'Eq 45

                    T_NR.AddEvaluation(evalValue, ObjError)

                End If

            Catch ex As Exception
                T_NR.AddErroredEvaluation(evalValue)
            End Try

        Loop Until T_NR.IterationComplete(error_T_NR)

        Select Case error_T_NR

            Case CommonRootFinders.RootFinderErrorEnum.NoError

                P_New = evalValue
                ' h_New is the enthalpy from the last trial, i.e. at the converged pressure, so
                ' temperature is looked up from pressure and enthalpy.
                T_New = XStream_Temp_Static(P_New, -1, h_New)
                Mass_New = Mass_Old
                ' Same balance as the residual, evaluated with the converged pressure.
                Energy_New = Energy_Old - (Volume_New - Volume_Old) * (P_Old + P_New) / 2 * DCV_Dt_Factor + timestep * (ExternalHeatIn_Old + ExternalHeatIn_New) / 2

            Case Else

                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Closed Cylinder Reciprocating Compressor Solution Failure", _
                jct, -1, True, False)
                ' There is no Exit Sub here because the Select ends the method; P_New, T_New,
                ' Mass_New and Energy_New keep their incoming values.
                TransientSolverError = SolverErrorEnum.GASTRAN_GAS_VOLUME_CONVERGENCE

        End Select

    End Sub

#End Region

#Region " Boundary Data "

    ''' <summary>
    ''' Finds the static pressure, velocity and density at a pipe end section where the mass flow is
    ''' prescribed. Pressure and velocity are tied by the linear compatibility relation P = K1 +
    ''' K2*Vel from Get_CompatibilityConstants. Handling depends on the exit-flow state: no flow,
    ''' inflow (solved with a root finder), or outflow (closed form). A choked result is then
    ''' re-solved as a sonic boundary.
    ''' </summary>
    Private Sub Boundary_Known_MassFlow(ByRef PStat_Internal As Double, ByRef Vel_Internal As Double, ByRef RhoStat_Internal As Double,
                                             ByRef IsBoundaryChoked As Boolean, ByVal Sec As Integer, ByVal Pipe As Integer,
                                             ByVal MassFlow_Known As Double, ByVal StatePropertyType As StatePropertyTypeEnum, ByVal StateProperty_Known As Double,
                                             Optional ByVal KFactor As Double = 0)

        ' Only KFactor = 0 is supported; any other value throws before any output is written.
        If KFactor <> 0 Then Throw New System.NotImplementedException

        Dim DFoverDXactual As Double

        'Get Unknown-Known constants:
        Dim K1, K2, K3, K4 As Double
        ' K1 and K2 give the linear pressure-velocity relation. K3 and K4 give a linear
        ' density-pressure relation, with K4 = 0 used as the marker that it is not available.
        Get_CompatibilityConstants(K1, K2, K3, K4, Sec, Pipe)

        'Get velocity state:
        Dim FlowState As ExitFlowStateEnum
        ' The known mass flow is passed in the velocity-like argument, so its sign and magnitude
        ' select between inflow, outflow, reversal and no flow.
        FlowState = Get_ExitFlowState(Pipe, Sec, Double.NaN, MassFlow_Known)

        Select Case FlowState

            Case ExitFlowStateEnum.NoFlow

                'Boundary Condition has Stagnation pressure = Static pressure, so Mach = 0 and Velocity = 0
                Vel_Internal = 0.0
                ' With zero velocity, the compatibility relation reduces to P = K1.
                PStat_Internal = K1

                If K4 <> 0 Then    'DH/DV Flag
                    RhoStat_Internal = K3 + K4 * PStat_Internal
                Else
                    RhoStat_Internal = XStream_Density_Static(PStat_Internal, -1, PipeObj(Pipe).EnthalpyStagSecOld(Sec))
                End If

            Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_RefNegative,
                      ExitFlowStateEnum.Inflow_ReversalPosToNeg, ExitFlowStateEnum.Inflow_ReversalNegToPos

                'Assume flow at boundary is "choked" for inflow if Mach exceeds 1.
                'Then, solve for inflow velocity by simple Newton-Raphson while
                'iterating on Pstat due to the D part of the transient Riemann invariant
                'solution, assuming the supply reservoir is "infinite".

                'Begin inflow Mach calculations:

                Dim PguessMin, PguessMax As Double

                Select Case FlowState

                    Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos

                        'Set upper limit on Pstat to the stagnation pressure, if Vel >= 0.
                        PguessMin = Max(K1, 0.0)
                        ' The search runs from the velocity-zero pressure (K1, floored at 0) to
                        ' the pressure at the grid speed limit (Gridspeed / GridCourantFactor).
                        PguessMax = K1 + K2 * PipeObj(Pipe).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor

                    Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg

                        'Set upper limit on Pstat to the stagnation pressure, if Vel <= 0.
                        PguessMin = Max(K1, 0.0)
                        ' Same bound as above, with the limiting velocity negated for negative
                        ' reference flow.
                        PguessMax = K1 + K2 * -PipeObj(Pipe).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor

                End Select

                Dim PstatValue As Double = PipeObj(Pipe)(Sec)

                ' Here the bounds go in the limit slots, and the seed is the pipe's indexed value
                ' at Sec.
                Dim T_NR As New CommonRootFinders.Brent(PstatValue, 0.1, 1, PguessMin, PguessMax, ComponentData.GasTranSettings.GeneralInternalIterationLimit,
                   ComponentData.GasTranSettings.KnownMassFlow_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0)

                Dim evalValue As Double
                Dim error_T_NR As CommonRootFinders.RootFinderErrorEnum

                Do

                    evalValue = T_NR.GetNextEvaluation(False)

                    Try

                        ' Each trial pressure fixes velocity through the compatibility relation;
                        ' density then follows from the known state property.
                        Vel_Internal = (evalValue - K1) / K2

                        Select Case StatePropertyType

                            Case StatePropertyTypeEnum.TStat
                                RhoStat_Internal = XStream_Density_Static(evalValue, StateProperty_Known, -1)

                            Case StatePropertyTypeEnum.TStag
                                ' Because this throw happens inside the Try, every trial with
                                ' TStag is reported as errored and the loop ends with a finder
                                ' error.
                                Throw New System.NotImplementedException

                            Case StatePropertyTypeEnum.hStat
                                RhoStat_Internal = XStream_Density_Static(evalValue, -1, StateProperty_Known)

                            Case StatePropertyTypeEnum.hStag
                                'hstag = hstat + vel^2*Cvel2/2 implies hstatic = hstag - Cvel2*vel2/2
                                RhoStat_Internal = XStream_Density_Static(evalValue, -1, StateProperty_Known - 0.00001997056415669279 * Vel_Internal ^ 2)

                        End Select

                        'DFoverDXactual is the QUASI Mass Flow error between the Unknown and Known values.
                        DFoverDXactual = RhoStat_Internal * Vel_Internal * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced) - MassFlow_Known

                        ' The residual is the mass flow implied by the trial minus the known mass
                        ' flow; its root makes rho*V*A match the prescribed value.
                        T_NR.AddEvaluation(evalValue, DFoverDXactual)

                    Catch ex As Exception
                        T_NR.AddErroredEvaluation(evalValue)
                    End Try

                Loop Until T_NR.IterationComplete(error_T_NR)

                Select Case error_T_NR

                    Case CommonRootFinders.RootFinderErrorEnum.NoError
                        'Run complete:
                        PStat_Internal = evalValue

                    Case Else
                        ' Inflow failure exits before the choke check, leaving the outputs at
                        ' their last trial values.
                        ComponentData.GasTranSettings.GasTranDebug_AddMessage("Massflow Inflow Convergence Failed", Pipe, Sec, True, False)
                        TransientSolverError = SolverErrorEnum.GASTRAN_BOUNDARY_FLOW_INFLOW_CONVERGENCE
                        Exit Sub

                End Select

            Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative,
                    ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos

                Select Case FlowState

                    Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos

                        RhoStat_Internal = PipeObj(Pipe).RhoStaticSecOld(Sec)
                        ' With density taken from the old section value, velocity follows
                        ' directly. For example, MassFlow 2, density 1 and area 0.5 give Vel 4;
                        ' with K1 100 and K2 -3, P is 88.
                        Vel_Internal = MassFlow_Known / (RhoStat_Internal * PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced))
                        PStat_Internal = K1 + K2 * Vel_Internal

                    Case ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg

                        'Pressure, velocity and density are combined into one quadratic in static pressure:
                        Dim CoefA, CoefB, CoefC As Double
                        ' Substituting Vel = (P-K1)/K2 and Rho = K3 + K4*P into Rho*Vel = m/A
                        ' gives K4*P^2 + (K3 - K1*K4)*P - K1*K3 - K2*m/A = 0.
                        CoefA = K4
                        CoefB = (K3 - K1 * K4)
                        CoefC = -K1 * K3 - K2 * MassFlow_Known / PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)

                        Dim Pstat1, Pstat2 As Double
                        Dim num_real_roots As Integer

                        PolynomialRoot_Mod.QUADRATIC(CoefA, CoefB, CoefC, Pstat1, Pstat2, num_real_roots)
                        ' The larger root is kept. For example, K1 100, K2 -2, K3 0, K4 0.01 and
                        ' m/A 5 give roots 88.73 and 11.27; 88.73 yields Vel 5.63 and Rho 0.8873,
                        ' whose product is 5.
                        PStat_Internal = Max(Pstat1, Pstat2)
                        Vel_Internal = (PStat_Internal - K1) / K2
                        RhoStat_Internal = K3 + K4 * PStat_Internal

                End Select

        End Select

        '*********************************************************************************
        '  Vel_Internal has been calculated.
        '  Check for stationary flow (Pstat (Internal) = Pstag (Boundary)):
        If PStat_Internal = 0.0 Then

            ' A static pressure of exactly zero is not passed to the sonic-velocity check; it goes
            ' straight to the sonic solve, seeded from the old stagnation enthalpy.
            Boundary_Known_Sonic(PStat_Internal, Vel_Internal, RhoStat_Internal, Sec, Pipe,
                                 StatePropertyType:=StatePropertyTypeEnum.hStag,
                                 StatePropertyValue:=PipeObj(Pipe).EnthalpyStagSecOld(Sec))
            IsBoundaryChoked = True

        Else
            'Check for sonic condition if not stationary flow (we're using SOLVER_TWO local speed of sound because that is where DP will be tracked):
            Dim Vtest As Double = XStream_SonicVelocity(PStat_Internal, RhoStat_Internal)

            ' A fatal error raised by the property routine is copied into the transient error and
            ' stops the sub before choke handling.
            If SolveMod.FatalSolverErrorExists() Then

                TransientSolverError = SolverError

                Exit Sub

            End If

            ' Above MachChoke times the local sonic velocity, the mass-flow solution is discarded
            ' and replaced by the sonic-boundary solution, which overwrites all three ByRef
            ' outputs.
            If Abs(Vel_Internal) > ComponentData.GasTranSettings.MachChoke * Vtest Then
                'Boundary controls momentum at the boundary:
                Boundary_Known_Sonic(PStat_Internal, Vel_Internal, RhoStat_Internal, Sec, Pipe,
                                     StatePropertyType:=StatePropertyTypeEnum.hStag,
                                     StatePropertyValue:=PipeObj(Pipe).EnthalpyStagSecOld(Sec))
                IsBoundaryChoked = True
            Else
                IsBoundaryChoked = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Finds the end-section state at which flow speed equals the local sonic velocity, with the
    ''' sign set by the flow direction. Velocity is the unknown, pressure follows from P = K1 +
    ''' K2*Vel, and density comes from the given state property for inflow or from section data for
    ''' outflow.
    ''' </summary>
    Private Sub Boundary_Known_Sonic(ByRef PStat As Double,
                                     ByRef Vel As Double,
                                     ByRef RhoStat As Double,
                                     ByVal Sec As Integer,
                                     ByVal Pipe As Integer,
                                     ByVal StatePropertyType As StatePropertyTypeEnum,
                                     ByVal StatePropertyValue As Double)

        'Get Unknown-Known constants:
        Dim K1, K2, K3, K4 As Double
        Get_CompatibilityConstants(K1, K2, K3, K4, Sec, Pipe)

        'Get velocity state:
        Dim FlowState As ExitFlowStateEnum
        ' The incoming Vel selects the flow state, so the caller's direction decides whether the
        ' sonic root is sought at positive or negative speed.
        FlowState = Get_ExitFlowState(Pipe, Sec, Double.NaN, Vel)

        Dim SDotKnown As Double

        Select Case FlowState

            Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos,
                     ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos

                ' The seed is the old static sonic velocity at the section, signed to match the
                ' flow direction.
                SDotKnown = PipeObj(Pipe).SonicVelStaticSecOld(Sec)

            Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg,
                     ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg

                SDotKnown = -PipeObj(Pipe).SonicVelStaticSecOld(Sec)

        End Select

        Dim Vel_Min, Vel_Max As Double

        Select Case FlowState

            Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos
                ' -K1/K2 is the velocity at which K1 + K2*v reaches zero pressure. For example, K1
                ' 100 and K2 -2 give 50. Bounding there keeps trial pressures from crossing zero,
                ' and the grid speed caps the other side.
                Vel_Min = Max(-K1 / K2, 0)
                Vel_Max = PipeObj(Pipe).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor
            Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos
                Vel_Min = 0
                ' For positive outflow, the search runs from rest up to the zero-pressure
                ' velocity.
                Vel_Max = -K1 / K2
            Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg
                Vel_Min = -PipeObj(Pipe).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor
                Vel_Max = Min(-K1 / K2, 0)
            Case ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg
                Vel_Min = -K1 / K2
                Vel_Max = 0
        End Select

        ' The final argument is 0.1 here, whereas every other Brent construction in this file
        ' passes 0.
        Dim T_NR As New CommonRootFinders.Brent(SDotKnown, 0.1, 10, Vel_Min, Vel_Max, ComponentData.GasTranSettings.GeneralInternalIterationLimit,
                                  ComponentData.GasTranSettings.KnownSonic_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.1)

        Dim evalValue As Double
        Dim error_T_NR As CommonRootFinders.RootFinderErrorEnum
        Dim PStatLoopValue, RhoStatLoopValue As Double

        Do

            evalValue = T_NR.GetNextEvaluation(False)

            Try

                Dim Sdot_part_two As Double

                ' Every trial velocity maps to a pressure through the compatibility relation
                ' before any density is computed.
                PStatLoopValue = K1 + K2 * evalValue

                Select Case FlowState

                    Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_RefNegative,
                              ExitFlowStateEnum.Inflow_ReversalPosToNeg, ExitFlowStateEnum.Inflow_ReversalNegToPos

                        Select Case StatePropertyType

                            Case StatePropertyTypeEnum.hStat
                                ' RhoStatLoopValue receives the density from XStream_Density_Static and is
                                ' later returned as RhoStat.
                                RhoStatLoopValue = XStream_Density_Static(PStatLoopValue, -1, StatePropertyValue)

                            Case StatePropertyTypeEnum.hStag
                                'hstag = hstat + vel^2*Cvel2/2 implies hstatic = hstag - Cvel2*vel2/2
                                RhoStatLoopValue = XStream_Density_Static(PStatLoopValue, -1, StatePropertyValue - 0.00001997056415669279 * evalValue ^ 2)

                            Case StatePropertyTypeEnum.TStat
                                RhoStatLoopValue = XStream_Density_Static(PStatLoopValue, StatePropertyValue, -1)

                            ' This is the stagnation-to-static relation in the comment with Mach
                            ' set to 1, since the sought state is sonic.
                            Case StatePropertyTypeEnum.TStag
                                'tstag = tstat*(1+((gamma-1)/2)mach^2) implies tstat = tstag / (1+((gamma-1)/2)mach^2)
                                RhoStatLoopValue = XStream_Density_Static(PStatLoopValue, StatePropertyValue / (1 + (PipeObj(Pipe).GammaSecOld(Sec) - 1) / 2), -1)

                        End Select

                    Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative

                        ' Same linear density-pressure relation used in the mass-flow quadratic.
                        RhoStatLoopValue = K3 + K4 * PStatLoopValue

                    Case ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos

                        ' Reversal outflow takes the old section stagnation temperature, reduced
                        ' to its Mach-1 static value.
                        RhoStatLoopValue = XStream_Density_Static(PStatLoopValue, PipeObj(Pipe).TStagSecOld(Sec) / (1 + (PipeObj(Pipe).GammaSecOld(Sec) - 1) / 2), -1)

                End Select

                Select Case FlowState

                    Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos,
                              ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos

                        ' The residual is zero where the trial velocity equals the local sonic
                        ' velocity at the trial's own pressure and density.
                        Sdot_part_two = XStream_SonicVelocity(PStatLoopValue, RhoStatLoopValue) - evalValue

                    Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg,
                              ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg

                        Sdot_part_two = -XStream_SonicVelocity(PStatLoopValue, RhoStatLoopValue) - evalValue

                End Select

                T_NR.AddEvaluation(evalValue, Sdot_part_two)

            Catch ex As Exception

                T_NR.AddErroredEvaluation(evalValue)

            End Try

        Loop Until T_NR.IterationComplete(error_T_NR)

        Select Case error_T_NR

            Case CommonRootFinders.RootFinderErrorEnum.NoError
                ' Pressure and density are those of the last evaluation; velocity is recomputed as
                ' the signed sonic speed rather than taken from the trial value.
                PStat = PStatLoopValue
                Select Case FlowState
                    Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_ReversalNegToPos,
                              ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos

                        Vel = XStream_SonicVelocity(PStatLoopValue, RhoStatLoopValue)

                    Case ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg,
                              ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg

                        Vel = -XStream_SonicVelocity(PStatLoopValue, RhoStatLoopValue)

                End Select

                RhoStat = RhoStatLoopValue

            Case Else
                ComponentData.GasTranSettings.GasTranDebug_AddMessage("Sonic Boundary Convergence Failure", _
                                                                      Pipe, Sec, True, False)
                ' On failure PStat, Vel and RhoStat keep their incoming values.
                TransientSolverError = SolverErrorEnum.GASTRAN_BOUNDARY_SONIC_CONVERGENCE
        End Select

    End Sub

#End Region

End Module
