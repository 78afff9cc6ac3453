' Solves the inline compressor boundary between the two pipe sections that meet at a junction,
' returning static pressure, velocity and density on each side to the transient gas solver. The
' curve and fixed-parameter routines both run an outer Brent search on the velocity at the side
' the gas enters. They derive that side's state from its compatibility constants, pass the
' resulting mass flow to Boundary_Known_MassFlow on the leaving side through an inner Brent loop,
' and score each trial against the compressor curve or the control target. A failed trial is
' reported to the root finder rather than thrown, and the shared SolveMod.TransientSolverError
' flag is cleared after each failed boundary call so one bad trial does not end the step. With no
' root, both routines fall back to a sonic state from Boundary_Known_Sonic, or set a convergence
' error and return before writing any output. The reciprocating routine instead advances one
' cylinder by a time step and stores its new state on the junction.
Partial Module SolverGasTransCalc
#Region "Boundary Calculations"
    ''' <summary>
    ''' Finds the junction velocity at which the pressure rise across the compressor matches its
    ''' curve at the given Alpha; a positive velocity means flow from the upstream pipe to the
    ''' downstream pipe. The side the gas enters is called end (h prefix) and the side it leaves is
    ''' start (s prefix), so the two swap with the sign of each trial velocity. IsChoked is only
    ''' ever set to True here, never cleared.
    ''' </summary>
    Friend Sub Boundary_Inline_Compressor_Curve(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double,
                                            ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByRef IsChoked As Boolean,
                                            ByVal Junction As Integer, Optional ByVal Alpha As Double = 1.0)
        Dim upPipeNum, upPipeSection, downPipeNum, downPipeSection As Integer
        GetConnectingPipeSectionNums(Junction, upPipeNum, upPipeSection, downPipeNum, downPipeSection)

        ' Use the properties one grid down to get the initial guess
        Dim VInit As Double
        ' Seeds the search with the previous upstream velocity when it is positive, otherwise with
        ' the previous downstream velocity, so a stalled or reversed upstream pipe defers to the
        ' downstream flow.
        If PipeObj(upPipeNum).VelSecOld(upPipeSection) > 0.0 Then
            VInit = PipeObj(upPipeNum).VelSecOld(upPipeSection)
        Else
            VInit = PipeObj(downPipeNum).VelSecOld(downPipeSection)
        End If

        Dim VMin, VMax As Double
        Dim cx As Double
        Dim cx2 As Double
        Dim cx3 As Double
        Dim cx4 As Double
        Get_CompatibilityConstants(cx, cx2, cx3, cx4, upPipeSection, upPipeNum)
        Dim cx_d As Double
        Dim cx2_d As Double
        Dim cx3_d As Double
        Dim cx4_d As Double
        Get_CompatibilityConstants(cx_d, cx2_d, cx3_d, cx4_d, downPipeSection, downPipeNum)
        ' In the loop hPStat = cx + cx2 * v for forward trials, which reaches zero at v = -cx /
        ' cx2, so capping VMax there keeps the trial pressure from going negative; the grid speed
        ' over the Courant factor also bounds it. VMin does the same for reverse flow with the
        ' downstream constants. Example: cx = 100 and cx2 = -0.05 give a cap of 2000.
        VMax = Math.Min(PipeObj(upPipeNum).GridSpeed / GasTranSettings.GridCourantFactor, -cx / cx2)
        VMin = Math.Max(-PipeObj(downPipeNum).GridSpeed / GasTranSettings.GridCourantFactor, -cx_d / cx2_d)

        Dim changeFactor As Double = 0.05

        Dim relaxFactor As Double = 10.0

        Dim endNum As Integer
        Dim endSection As Integer
        Dim strtNum As Integer
        Dim strtSection As Integer
        Dim hPStat As Double
        Dim hRhoStat As Double
        Dim hA As Double
        Dim hB As Double
        Dim hC As Double
        Dim hD As Double
        Dim sPStat As Double
        Dim svel As Double
        Dim sRhoStat As Double
        Dim sA As Double
        Dim sB As Double
        Dim sC As Double
        Dim sD As Double
        Dim gamma As Double
        Dim gammaStrt As Double, gammaEnd As Double
        Dim relaxSonic As Boolean
        Dim relaxReverse As Boolean
        Dim v As Double
        Dim brentError As CommonRootFinders.RootFinderErrorEnum
        Dim brentEnergyError As CommonRootFinders.RootFinderErrorEnum

        ' define root finder (Brent's method)
        Dim brentSolve = New CommonRootFinders.Brent(VInit, changeFactor, relaxFactor, VMin, VMax, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.CompCurve_Tol,
                                                     GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)
        ' Each pass takes a trial velocity from Brent and reports it back exactly once, through
        ' AddEvaluation or AddErroredEvaluation, before IterationComplete decides whether to go
        ' on; Continue Do jumps straight to that test.
        Do
            v = brentSolve.GetNextEvaluation(False)

            Try
                ' Math.Sign of 0 is 0, so a zero trial with a nonzero VInit, or any nonzero trial
                ' with VInit = 0, counts as reversed here.
                Dim reverseMassFlowRate As Boolean = (Math.Sign(v) <> Math.Sign(VInit))

                ' A zero trial is treated as forward flow, entering from the upstream pipe.
                If v >= 0.0 Then
                    endNum = upPipeNum
                    endSection = upPipeSection
                    strtNum = downPipeNum
                    strtSection = downPipeSection
                Else
                    endNum = downPipeNum
                    endSection = downPipeSection
                    strtNum = upPipeNum
                    strtSection = upPipeSection
                End If

                'Calculate the starting and ending static properties, isentropic exponent
                Get_CompatibilityConstants(hA, hB, hC, hD, endSection, endNum)
                Get_CompatibilityConstants(sA, sB, sC, sD, strtSection, strtNum)
                gammaEnd = PipeObj(endNum).GammaSecOld(endSection)
                gammaStrt = PipeObj(strtNum).GammaSecOld(strtSection)
                ' The mean exponent is used only in the isentropic temperature ratio; every Mach
                ' number uses its own side's exponent.
                gamma = (gammaEnd + gammaStrt) / 2.0

                'Guess the static pressure with isentropic assumption
                hPStat = hA + hB * v

                Dim hTStat As Double
                ' Against the seed direction the linear density relation is not used; density
                ' comes instead from the end section's old stagnation enthalpy, reduced to static
                ' enthalpy at the trial velocity.
                If reverseMassFlowRate Then
                    hTStat = StaticEnthalpy_From_StagEnthalpy(PipeObj(endNum).EnthalpyStagSecOld(endSection), v)
                    hRhoStat = XStream_Density_Static(hPStat, -1, hTStat)
                Else
                    hRhoStat = hC + (hD * hPStat)
                End If

                'get the at end boundary mach number
                Dim hsonicvel As Double
                Dim vmach As Double
                ' Sound speed from the end side's exponent, pressure and density, with the same
                ' constants used for every Mach number in this file.
                hsonicvel = Math.Sqrt(gammaEnd * hPStat * 32.17404 / (hRhoStat * (0.0069444438888889)))
                vmach = v / hsonicvel

                ' A supersonic or undefined Mach number, for example from a negative
                ' pressure-to-density ratio under the square root, is reported as errored so Brent
                ' steers away from it instead of scoring it.
                If Math.Abs(vmach) > 1 Or Double.IsNaN(vmach) Then
                    brentSolve.AddErroredEvaluation(v)
                    Continue Do
                End If

                'Calculate the required pressure rise delta
                Dim hPStagDelta As Double
                Dim hProductionEnergy As Double
                Dim hPStagIncoming As Double

                If v >= 0.0 Then
                    ' For forward flow the curve is read with the end pipe and the trial velocity.
                    ' A static curve gives the leaving static pressure directly; a stagnation
                    ' curve gives the target leaving stagnation pressure from the entering
                    ' stagnation pressure.
                    hPStagDelta = Get_CompressorPressureRiseKnownInflowKnownSpeed(Junction, Alpha, endNum, hPStat, v, hRhoStat, False)
                    Select Case JctObj(Junction).JPump.Stagnation
                        Case GlobalDeclarations.CurveStatnessEnum.StaticCurve
                            sPStat = hPStat + hPStagDelta
                        Case GlobalDeclarations.CurveStatnessEnum.StagCurve
                            hPStagIncoming = StagPressure_From_StaticPressure_Isentropic(hPStat, vmach, gammaEnd)
                            hProductionEnergy = hPStagIncoming + hPStagDelta
                    End Select
                Else
                    ' For reverse flow the lookup uses the start pipe and zero velocity, and the
                    ' rise is subtracted, so the leaving side sits below the entering side by the
                    ' curve rise.
                    hPStagDelta = Get_CompressorPressureRiseKnownInflowKnownSpeed(Junction, Alpha, strtNum, hPStat, 0.0, hRhoStat, False)
                    Select Case JctObj(Junction).JPump.Stagnation
                        Case GlobalDeclarations.CurveStatnessEnum.StaticCurve
                            sPStat = hPStat - hPStagDelta
                        Case GlobalDeclarations.CurveStatnessEnum.StagCurve
                            hPStagIncoming = StagPressure_From_StaticPressure_Isentropic(hPStat, vmach, gammaEnd)
                            hProductionEnergy = hPStagIncoming - hPStagDelta
                    End Select
                End If

                ' define mass flow rate for the JctObj, assume that it is constant across the Jct
                Dim mProduction As Double
                ' This mass flow carries across the junction unchanged and keeps the sign of v.
                mProduction = hRhoStat * v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                Dim massFlowRate As Double = mProduction

                Dim hTStag As Double
                Dim sTStat_OutOld As Double

                ' With a static curve the leaving pressure is already known, so the leaving
                ' temperature follows from one isentropic ratio. Example: 300 entering and a
                ' pressure ratio of 2 with gamma 1.4 give 300 × 2^0.2857 ≈ 366.
                If JctObj(Junction).JPump.Stagnation = GlobalDeclarations.CurveStatnessEnum.StaticCurve Then
                    ' Calculate the static exit temperature, this is constant across each brent iteration
                    sTStat_OutOld = XStream_Temp_Static(hPStat, hRhoStat, -1)


                    'Find an isentropic estimate for the end static temperature
                    hTStag = (sTStat_OutOld * Math.Pow((sPStat / hPStat), ((gamma - 1.0) / gamma)))
                Else
                    ' Adjust the stagnation energy here so we get the appropriate static pressure below
                    If JctObj(Junction).JPump.PressureType = GlobalDeclarations.PipeLinkToTypeEnum.ToValve Then hProductionEnergy = 10.0 * PipeObj(strtNum).PStagSecOld(strtSection)

                    ' Add an internal Brent solver loop to solve for the static pressure at the start to give us the stagnation energy that is provided by the compressor
                    Dim brentSolveEnergy = New CommonRootFinders.Brent(PipeObj(strtNum)(strtSection), 10.0, 0.1,
                                                                       0.0, hProductionEnergy, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.CompCurveEnergy_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)

                    ' Fix the upstream static temperature and find an outlet temperature
                    sTStat_OutOld = XStream_Temp_Static(hPStat, hRhoStat, -1)
                    ' The inner search is on the leaving static pressure, bounded by zero and
                    ' hProductionEnergy. It runs until the stagnation pressure rebuilt from that
                    ' pressure, the isentropic temperature and the fixed mass flow equals the
                    ' target. For a ToValve pressure type the target has just been raised to ten
                    ' times the start section's old stagnation pressure.
                    Do
                        sPStat = brentSolveEnergy.GetNextEvaluation(False)

                        Try
                            ' Problems with bad guesses can makes it worse before it gets better when doing low pressure stuff. If the guess is at zero, reset it to something else
                            If sPStat = 0.0 Then
                                brentSolveEnergy.AddErroredEvaluation(sPStat)
                                Continue Do
                            End If

                            ' Same isentropic temperature as the static-curve branch, now at the
                            ' trial pressure; this value is what Boundary_Known_MassFlow later
                            ' receives as the static temperature.
                            hTStag = (sTStat_OutOld * Math.Pow((sPStat / hPStat), ((gamma - 1.0) / gamma)))
                            ' Convert static pressure and stagnation temperature to density and velocity
                            sRhoStat = XStream_Density_Static(sPStat, hTStag, -1)
                            ' Velocity needed to carry the fixed mass flow through the leaving
                            ' pipe's reduced area at the trial density.
                            svel = massFlowRate / (PipeObj(strtNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) * sRhoStat)
                            ' Apply generic outside function
                            Dim savgvmach As Double
                            savgvmach = svel / Math.Sqrt(gammaStrt * sPStat * 32.17404 / (sRhoStat * (0.0069444438888889)))
                            Dim spstagy As Double
                            spstagy = StagPressure_From_StaticPressure_Isentropic(sPStat, savgvmach, gammaStrt)
                            Dim hPStagOutNew As Double
                            hPStagOutNew = spstagy

                            ' Calculate a difference
                            Dim obj As Double
                            obj = hPStagOutNew - hProductionEnergy

                            ' Add to the root finder
                            brentSolveEnergy.AddEvaluation(sPStat, obj)
                        Catch ex As Exception
                            ' Add an errored evaluation for any exception in the first inner loop
                            brentSolveEnergy.AddErroredEvaluation(sPStat)
                        End Try
                    Loop While Not brentSolveEnergy.IterationComplete(brentEnergyError)


                    ' A failed inner loop makes the whole outer trial errored and logs a debug
                    ' message naming the junction.
                    If brentEnergyError <> CommonRootFinders.RootFinderErrorEnum.NO_ERRORS Then
                        GasTranSettings.GasTranDebug_AddMessage("Compressor Curve Internal Stagnation Energy Loop Failure", Junction, -1, True, False)
                        brentSolve.AddErroredEvaluation(v)
                        Continue Do
                    End If

                End If

                ' Calculate boundary conditions
                Boundary_Known_MassFlow(sPStat, svel, sRhoStat, relaxReverse, strtSection, strtNum, massFlowRate, StatePropertyTypeEnum.TStat, hTStag, 0.0)

                ' The call above returns the leaving side's pressure, velocity, density and
                ' reverse flag for this mass flow and temperature, replacing the curve-based
                ' sPStat, which only set the temperature. Its failure is reported through the
                ' shared solver error, which is reset here so the failure only marks this velocity
                ' as errored instead of ending the time step.
                If SolveMod.TransientSolverError <> SolveMod.SolverErrorEnum.NO_ERRORS Then
                    SolveMod.TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS
                    brentSolve.AddErroredEvaluation(v)
                    Continue Do
                End If

                ' For a stagnation curve, recalculate the delivered stagnation pressure from the boundary state
                If JctObj(Junction).JPump.Stagnation = GlobalDeclarations.CurveStatnessEnum.StagCurve Then
                    Dim svgvmach As Double
                    svgvmach = svel / Math.Sqrt(gammaStrt * sPStat * 32.17404 / (sRhoStat * (0.0069444438888889)))
                    Dim spstagy As Double
                    spstagy = StagPressure_From_StaticPressure_Isentropic(sPStat, svgvmach, gammaStrt)
                    hProductionEnergy = spstagy
                End If

                ' Calculate Differences
                Dim obj_x As Double
                ' The objective is the achieved rise in the flow direction minus the curve rise,
                ' so a root means the boundaries and the curve agree. Example, static forward:
                ' hPStat 100, boundary sPStat 130 and a curve rise of 25 give 130 - 100 - 25 = +5.
                If v >= 0.0 Then
                    Select Case JctObj(Junction).JPump.Stagnation
                        Case GlobalDeclarations.CurveStatnessEnum.StaticCurve
                            obj_x = sPStat - hPStat
                        Case GlobalDeclarations.CurveStatnessEnum.StagCurve
                            obj_x = hProductionEnergy - hPStagIncoming
                    End Select
                Else
                    Select Case JctObj(Junction).JPump.Stagnation
                        Case GlobalDeclarations.CurveStatnessEnum.StaticCurve
                            obj_x = hPStat - sPStat
                        Case GlobalDeclarations.CurveStatnessEnum.StagCurve
                            obj_x = hPStagIncoming - hProductionEnergy
                    End Select
                End If
                Dim obj_f As Double
                obj_f = obj_x - hPStagDelta

                ' Add to the root finder
                brentSolve.AddEvaluation(v, obj_f)
            Catch ex As Exception
                ' Add an errored evaluation for any exception in the first inner loop
                brentSolve.AddErroredEvaluation(v)
            End Try
        Loop While Not brentSolve.IterationComplete(brentError)

        ' Without a root, the sign of Brent's SmallestRoot picks the direction, and a unit
        ' velocity of that sign seeds Boundary_Known_Sonic, which returns the sonic pressure,
        ' velocity and density at the entering section.
        If brentError <> CommonRootFinders.RootFinderErrorEnum.NO_ERRORS Then

            If brentSolve.SmallestRoot > 0.0 Then
                endNum = upPipeNum
                endSection = upPipeSection
                strtNum = downPipeNum
                strtSection = downPipeSection
                v = 1.0 ' Start the sonic calculation in the forward direction
            Else
                endNum = downPipeNum
                endSection = downPipeSection
                strtNum = upPipeNum
                strtSection = upPipeSection
                v = -1.0 ' Start the sonic calculation in the reverse direction
            End If

            Boundary_Known_Sonic(hPStat, v, hRhoStat, endSection, endNum, StatePropertyTypeEnum.hStat, 0.0)
            ' Despite its name, this holds the sonic velocity returned in v.
            Dim sonicMach As Double = v

            ' The failure is accepted as choking only if the best trial came within 0.1 percent of
            ' sonic speed. Example: a sonic velocity of 1200 accepts a SmallestRoot above 1198.8
            ' in magnitude, while 1190 leads to the convergence error.
            If Math.Abs(brentSolve.SmallestRoot) > Math.Abs(0.999 * sonicMach) Then

                Dim mProduction As Double
                mProduction = hRhoStat * v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)

                Dim massFlowRate As Double = mProduction
                Dim hTStat As Double = XStream_Temp_Static(hPStat, hRhoStat, -1)
                Dim hTStag As Double

                Dim relaxSonicIter As Integer
                ' Three fixed passes relax the leaving state at the sonic mass flow. Each pass
                ' derives the temperature from the sPStat left by the previous one, the first
                ' using the last trial's value.
                For relaxSonicIter = 1 To 3
                    hTStag = hTStat * Math.Pow(sPStat / hPStat, (gamma - 1.0) / gamma)

                    ' Calculate boundary conditions
                    Boundary_Known_MassFlow(sPStat, svel, sRhoStat, relaxReverse, strtSection, strtNum, massFlowRate, StatePropertyTypeEnum.TStat, hTStag, 0.0)
                Next relaxSonicIter

                ' Recalculate boundary as sonically choked at the current upstream P and pT
                relaxSonic = True
            Else
                GasTranSettings.GasTranDebug_AddMessage("Compressor Curve Convergence Failure", Junction, -1, True, False)
                ' Sets the shared solver error and returns before any output is assigned, so the
                ' caller's ByRef values keep what they held.
                SolveMod.TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_COMPRESSOR_CURVE_CONVERGENCE
                Exit Sub
            End If
        End If

        ' Either a sonic fallback or a reverse flag from Boundary_Known_MassFlow marks the
        ' junction choked.
        If relaxSonic Or relaxReverse Then IsChoked = True

        ' Maps end and start back to upstream and downstream by the final velocity sign; after a
        ' sonic fallback, v is the sonic velocity.
        If v >= 0.0 Then
            PStat_Up = hPStat
            RhoStat_Up = hRhoStat
            Vel_Up = v
            PStat_Down = sPStat
            RhoStat_Down = sRhoStat
            Vel_Down = svel
        Else
            PStat_Down = hPStat
            RhoStat_Down = hRhoStat
            Vel_Down = v
            PStat_Up = sPStat
            RhoStat_Up = sRhoStat
            Vel_Up = svel
        End If

    End Sub
    ''' <summary>
    ''' Finds the junction velocity that meets a fixed mass flow, volumetric flow or stagnation
    ''' pressure ratio, chosen by ControlType with target ControlValue. It uses the same end and
    ''' start convention and the same outputs as the curve routine. ControlValue is passed by value,
    ''' so clamping it below never reaches the caller.
    ''' </summary>
    Private Sub Boundary_Inline_Compressor_FixedParameter(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double,
                                            ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByRef IsChoked As Boolean,
                                            ByVal Junction As Integer, ControlType As GlobalDeclarations.PumpCtrlTypeEnum, ControlValue As Double)
        Dim upPipeNum, upPipeSection, downPipeNum, downPipeSection As Integer
        GetConnectingPipeSectionNums(Junction, upPipeNum, upPipeSection, downPipeNum, downPipeSection)


        ' Use the properties one grid down to get the initial guess
        Dim VInit As Double
        ' Same seeding as the curve routine.
        If PipeObj(upPipeNum).VelSecOld(upPipeSection) > 0.0 Then
            VInit = PipeObj(upPipeNum).VelSecOld(upPipeSection)
        Else
            VInit = PipeObj(downPipeNum).VelSecOld(downPipeSection)
        End If

        Dim VMin, VMax As Double
        Dim cx As Double
        Dim cx2 As Double
        Dim cx3 As Double
        Dim cx4 As Double
        Get_CompatibilityConstants(cx, cx2, cx3, cx4, upPipeSection, upPipeNum)
        Dim cx_d As Double
        Dim cx2_d As Double
        Dim cx3_d As Double
        Dim cx4_d As Double
        Get_CompatibilityConstants(cx_d, cx2_d, cx3_d, cx4_d, downPipeSection, downPipeNum)
        ' Same velocity bounds as the curve routine: the grid speed over the Courant factor, and
        ' the velocities at which each side's compatibility pressure reaches zero.
        VMax = Math.Min(PipeObj(upPipeNum).GridSpeed / GasTranSettings.GridCourantFactor, -cx / cx2)
        VMin = Math.Max(-PipeObj(downPipeNum).GridSpeed / GasTranSettings.GridCourantFactor, -cx_d / cx2_d)


        Dim changeFactor As Double = 0.10

        Dim relaxFactor As Double = 10.0

        Dim endNum As Integer
        Dim endSection As Integer
        Dim strtNum As Integer
        Dim strtSection As Integer
        Dim hPStat As Double
        Dim hRhoStat As Double
        Dim hA As Double
        Dim hB As Double
        Dim hC As Double
        Dim hD As Double
        Dim sPStat As Double
        Dim svel As Double
        Dim sRhoStat As Double
        Dim sA As Double
        Dim sB As Double
        Dim sC As Double
        Dim sD As Double
        Dim gamma As Double
        Dim gammaStrt As Double, gammaEnd As Double
        Dim relaxSonic As Boolean
        Dim relaxReverse As Boolean
        Dim production As Double
        Dim v As Double
        Dim brentError As CommonRootFinders.RootFinderErrorEnum
        Dim brentEnergyError As CommonRootFinders.RootFinderErrorEnum

        'define root finder (Brent's method)
        Dim brentSolve = New CommonRootFinders.Brent(VInit, changeFactor, relaxFactor, VMin, VMax, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.CompFixed_Tol,
                                                     GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)

        ' When the junction was already choked, the target is capped at the sonic capacity of the
        ' entering side, picked by the target's sign. Boundary_Known_Sonic overwrites VInit with
        ' the sonic velocity, and that value is what the direction test in the loop sees; the
        ' Brent seed was taken before this.
        If JctObj(Junction).TransientChoked Then ' Restrict to maximum sonic flow
            If ControlValue > 0.0 Then
                endNum = upPipeNum
                endSection = upPipeSection
            Else
                endNum = downPipeNum
                endSection = downPipeSection
            End If
            Boundary_Known_Sonic(hPStat, VInit, hRhoStat, endSection, endNum, StatePropertyTypeEnum.hStat, 0.0)
            Select Case ControlType
                Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypeMassFlow
                    Dim scrp_Check As Double
                    scrp_Check = hRhoStat * VInit * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                    ' Example: sonic density 0.5, velocity 1000 and area 0.1 allow 50, so a target
                    ' of 60 is cut to 50 and the sonic flag is set.
                    If ControlValue > scrp_Check Then
                        ControlValue = scrp_Check
                        relaxSonic = True
                    End If
                ' Volumetric flow is capped at sonic velocity times area; a pressure-ratio target
                ' is not capped.
                Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypeVolFlow
                    Dim scrp_Check As Double
                    scrp_Check = VInit * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                    If ControlValue > scrp_Check Then
                        ControlValue = scrp_Check
                        relaxSonic = True
                    End If
            End Select
        End If

        Do
            v = brentSolve.GetNextEvaluation(False)
            Try
                ' Reversal is tested by the sign of the product: unlike the curve routine, a zero
                ' v or a zero VInit gives zero and counts as not reversed.
                Dim reverseMassFlowRate As Boolean = Math.Sign(v * VInit) < 0

                If v >= 0.0 Then
                    endNum = upPipeNum
                    endSection = upPipeSection
                    strtNum = downPipeNum
                    strtSection = downPipeSection
                Else
                    endNum = downPipeNum
                    endSection = downPipeSection
                    strtNum = upPipeNum
                    strtSection = upPipeSection
                End If

                'Calculate starting and ending static properties, isentropic exponent
                Get_CompatibilityConstants(hA, hB, hC, hD, endSection, endNum)
                Get_CompatibilityConstants(sA, sB, sC, sD, strtSection, strtNum)
                gammaEnd = PipeObj(endNum).GammaSecOld(endSection)
                gammaStrt = PipeObj(strtNum).GammaSecOld(strtSection)
                gamma = (gammaEnd + gammaStrt) / 2.0

                'Guess the static pressure with isentropic assumption
                hPStat = hA + hB * v

                Dim hTStat As Double
                If reverseMassFlowRate Then
                    hTStat = StaticEnthalpy_From_StagEnthalpy(PipeObj(endNum).EnthalpyStagSecOld(endSection), v)
                    hRhoStat = XStream_Density_Static(hPStat, -1, hTStat)
                Else
                    hRhoStat = hC + (hD * hPStat)
                End If

                'get the at end boundary mach number
                Dim hsonicvel As Double
                Dim vmach As Double
                hsonicvel = Math.Sqrt(gammaEnd * hPStat * 32.17404 / (hRhoStat * (0.0069444438888889)))
                vmach = v / hsonicvel

                If Math.Abs(vmach) > 1 Or Double.IsNaN(vmach) Then
                    brentSolve.AddErroredEvaluation(v)
                    Continue Do
                End If

                'define mass flow rate for the JctObj, assume that it is constant across the Jct
                Dim mProduction As Double
                mProduction = hRhoStat * v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                Dim massFlowRate As Double = mProduction

                ' The inner search is on the leaving static temperature, seeded with the start
                ' section's old value and bounded by zero and twice that value. It looks for the
                ' temperature that equals the entering temperature carried isentropically to
                ' whatever pressure the boundary returns for it.
                Dim brentSolveEnergy = New CommonRootFinders.Brent(PipeObj(strtNum).TStaticSecOld(strtSection), 0.1, 10.0, 0.0, 2.0 * PipeObj(strtNum).TStaticSecOld(strtSection),
                                                                   GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.CompFixedEnergy_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)
                ' Static temperature at the end boundary
                Dim hTStagIncoming As Double = XStream_Temp_Static(hPStat, hRhoStat, -1)

                Do
                    Dim tStrt As Double = brentSolveEnergy.GetNextEvaluation(False)

                    Try
                        ' Problems with bad guesses can makes it worse before it gets better when doing low pressure stuff. If the guess is at zero, reset it to something else
                        If tStrt = 0.0 Then
                            brentSolveEnergy.AddErroredEvaluation(tStrt)
                            Continue Do
                        End If

                        ' Calculate boundary conditions
                        Boundary_Known_MassFlow(sPStat, svel, sRhoStat, relaxReverse, strtSection, strtNum, massFlowRate, StatePropertyTypeEnum.TStat, tStrt, 0.0)

                        ' A boundary failure at this temperature is cleared from the shared flag
                        ' and marks only this inner trial as errored.
                        If SolveMod.TransientSolverError <> SolveMod.SolverErrorEnum.NO_ERRORS Then
                            SolveMod.TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS
                            brentSolveEnergy.AddErroredEvaluation(tStrt)
                            Continue Do
                        End If

                        ' Apply generic outside function
                        Dim hTStagOutNew As Double
                        ' Despite its name, hTStagIncoming holds the entering static temperature,
                        ' and sPStat is the pressure the boundary just returned for tStrt.
                        ' Example: 300 at a ratio of 1.5 with gamma 1.3 gives 300 × 1.5^0.2308 ≈
                        ' 329.
                        hTStagOutNew = hTStagIncoming * Math.Pow((sPStat / hPStat), (gamma - 1.0) / gamma)

                        Dim objEnergy As Double
                        objEnergy = hTStagOutNew - tStrt

                        ' Add to the root finder
                        brentSolveEnergy.AddEvaluation(tStrt, objEnergy)
                    Catch ex As Exception
                        ' Add an errored evaluation for any exception in the first inner loop
                        brentSolveEnergy.AddErroredEvaluation(tStrt)
                    End Try
                Loop While Not brentSolveEnergy.IterationComplete(brentEnergyError)

                ' A failed inner loop makes the whole outer trial errored and logs a debug
                ' message.
                If brentEnergyError <> CommonRootFinders.RootFinderErrorEnum.NO_ERRORS Then
                    GasTranSettings.GasTranDebug_AddMessage("Compressor Fixed Flow Internal Energy Loop Failure", Junction, -1, True, False)
                    brentSolve.AddErroredEvaluation(v)
                    Continue Do
                End If

                ' Define the production parameter
                Select Case ControlType
                    Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypeMassFlow
                        ' Mass and volumetric production use the entering side's density and
                        ' reduced area, so both carry the sign of v.
                        production = hRhoStat * v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                    Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypeVolFlow
                        production = v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                    ' Ratio of the leaving side's stagnation pressure to the entering side's, each
                    ' from its own Mach number and exponent; svel and sPStat come from the last
                    ' boundary call of the inner loop.
                    Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypePressureRatio
                        Dim sgvmach As Double
                        Dim sstagx As Double
                        Dim sstagy As Double

                        ' Static upstream conditions
                        sstagx = StagPressure_From_StaticPressure_Isentropic(hPStat, vmach, gammaEnd)

                        ' Static downstream conditions
                        sgvmach = svel / Math.Sqrt((gammaStrt * sPStat * 32.17404) / (sRhoStat * 0.0069444438888889))
                        sstagy = StagPressure_From_StaticPressure_Isentropic(sPStat, sgvmach, gammaStrt)
                        ' Downstream stagnation conditions
                        Dim hPStagY = sstagy
                        ' Stagnation pressure ratio
                        production = (hPStagY / sstagx)
                End Select

                ' Calculate Differences
                Dim obj_f As Double
                ' A root means the production equals the target.
                obj_f = production - ControlValue

                ' Add to the root finder
                brentSolve.AddEvaluation(v, obj_f)
            Catch ex As Exception
                ' Add an errored evaluation for any exception in the first inner loop
                brentSolve.AddErroredEvaluation(v)
            End Try
        Loop While Not brentSolve.IterationComplete(brentError)

        ' Assign a new root and new evaluation if there is no root
        If brentError <> CommonRootFinders.RootFinderErrorEnum.NO_ERRORS Then

            ' Define outlet stagnation temps and flows based on what direction the change came from
            If brentSolve.SmallestRoot > 0.0 Then
                endNum = upPipeNum
                endSection = upPipeSection
                strtNum = downPipeNum
                strtSection = downPipeSection
                v = 1.0 ' Start the sonic calculation in the forward direction
            Else
                endNum = downPipeNum
                endSection = downPipeSection
                strtNum = upPipeNum
                strtSection = upPipeSection
                v = -1.0 ' Start the sonic calculation in the reverse direction
            End If

            ' Adjust upstream static pressure to give max mass flow rate
            Boundary_Known_Sonic(hPStat, v, hRhoStat, endSection, endNum, StatePropertyTypeEnum.hStat, 0.0)

            ' Without a root, the entering side is set sonic in the direction of SmallestRoot, and
            ' a single boundary call gives the leaving state at that flow. Unlike the curve
            ' routine, there is no closeness test and no repeated relaxation.
            Dim mProduction As Double
            mProduction = hRhoStat * v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
            Dim massFlowRate As Double = mProduction
            Dim hTStat As Double = XStream_Temp_Static(hPStat, hRhoStat, -1)
            ' The temperature still uses sPStat from the last trial, because the boundary call
            ' that updates it comes after.
            Dim hTStag As Double = hTStat * Math.Pow(sPStat / hPStat, (gamma - 1.0) / gamma)

            ' Calculate boundary conditions
            Boundary_Known_MassFlow(sPStat, svel, sRhoStat, relaxReverse, strtSection, strtNum, massFlowRate, StatePropertyTypeEnum.TStat, hTStag, 0.0)

            ' Sonic flow is accepted only when even the sonic production falls short of the
            ' target, meaning the target cannot be reached. Otherwise the failure is reported and
            ' the sub exits with the outputs unassigned. Example: a target of 60 against a sonic
            ' capacity of 50 is accepted as choked.
            Select Case ControlType
                Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypeMassFlow
                    production = hRhoStat * v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                Case GlobalDeclarations.PumpCtrlTypeEnum.PumpCtrlTypeVolFlow
                    production = v * PipeObj(endNum).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
            End Select

            ' Accept the sonic limit if the production is less than the target at maximum flow
            If production < ControlValue Then
                relaxSonic = True
            Else
                GasTranSettings.GasTranDebug_AddMessage("Compressor Fixed Flow Convergence Failure", Junction, -1, True, False)
                SolveMod.TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_COMPRESSOR_FIXED_CONVERGENCE
                Exit Sub
            End If

        End If
        ' Either a sonic cap or fallback, or a reverse flag from the boundary, marks the junction
        ' choked; nothing here clears it.
        If relaxSonic Or relaxReverse Then IsChoked = True

        ' Assign the pressures, velocities, and densities to the appropriate items
        If v >= 0.0 Then
            PStat_Up = hPStat
            RhoStat_Up = hRhoStat
            Vel_Up = v
            PStat_Down = sPStat
            RhoStat_Down = sRhoStat
            Vel_Down = svel
        Else
            PStat_Down = hPStat
            RhoStat_Down = hRhoStat
            Vel_Down = v
            PStat_Up = sPStat
            RhoStat_Up = sRhoStat
            Vel_Up = svel
        End If
    End Sub
    ''' <summary>
    ''' Advances one reciprocating cylinder by one base time step. The crank turns, the new gas
    ''' volume and valve states follow from the new angle, and Boundary_Inline_KnownGasVolume solves
    ''' the cylinder gas from its old state. The stored state in slot 1 of each cylinder array is
    ''' read before the solve and overwritten only after it.
    ''' </summary>
    Private Sub Boundary_Inline_Compressor_Reciprocating_SingleCylinder(jct As Integer, ByVal CurrentTime As Single)
        ' Get stuff we need to hold onto
        Dim SonicallyChoked As Boolean = JctObj(jct).TransientChoked ' Logical keeping track of sonic choking status

        ' Set the timestep
        Dim ts As Double = GasTranSettings.GasTranBaseTimeStep

        ' Set cylinder properties
        Dim cyl As New SolverGasTransCalc.Cylinder
        Dim crank As Double
        Dim crankDegreesAfterUpdate As Double

        ' Get cylinder values  ' For now we'll use the values that will not change because of the connecting pipes
        Dim mrcyl As Single = JctObj(jct).JPump.PD_StrokeFeet / 2.0
        Dim l As Single = JctObj(jct).JPump.PD_RodLengthFeet
        Dim vnut As Single = JctObj(jct).JPump.PD_ClearanceVolumeFt3
        Dim ABore As Double = JctObj(jct).JPump.PD_BoreAreaFeet2

        ' Get the old cylinder values
        With cyl.OldProperties
            .Pressure = JctObj(jct).JPump.TransientCylinderGasPressure(1)
            .Temperature = JctObj(jct).JPump.TransientCylinderGasTemperature(1)
            .Mass = JctObj(jct).JPump.TransientCylinderGasMass(1)
            .Energy = JctObj(jct).JPump.TransientCylinderInternalEnergy(1)
            .Volume = JctObj(jct).JPump.TransientCylinderGasVolume(1)
        End With ' cyl

        With JctObj(jct).JPump
            crank = .TransientCylinderCrankAngle                    ' old crank angle
            ' 6 × RPM is the crank's turn in degrees per second (360 degrees over 60 seconds), and
            ' Mod wraps the result. Example: 600 RPM over a 0.001 s step moves 3.6 degrees, so 358
            ' becomes 1.6.
            crankDegreesAfterUpdate = (crank + 6 * .PD_SpeedRPM * ts) Mod 360

            ' Set the cylinder volume and the valve states
            cyl.NewProperties.Volume = Pump_Mod.GetCylinderGasVolumeUsingCrankAngle(crankDegreesAfterUpdate, ABore, mrcyl, l, vnut, False, 0.0)
            ' A valve is open only strictly between its opening and closing angles, with no wrap
            ' past 360, so it can open only when the opening angle is below the closing angle;
            ' landing exactly on either angle counts as closed.
            If crankDegreesAfterUpdate > .SuctionValve_OpeningAngle AndAlso crankDegreesAfterUpdate < .SuctionValve_ClosingAngle Then
                cyl.SuctionValveOpen = True

            Else
                cyl.SuctionValveOpen = False
            End If
            If crankDegreesAfterUpdate > .DischargeValve_OpeningAngle AndAlso crankDegreesAfterUpdate < .DischargeValve_ClosingAngle Then
                cyl.DischargeValveOpen = True
            Else
                cyl.DischargeValveOpen = False
            End If
        End With ' JPump

        ' Call cylinder behavior
        With cyl
            ' Fills the new pressure, temperature, density, mass and energy at the new volume set
            ' above, from the old state and the two valve flags.
            Boundary_Inline_KnownGasVolume(jct, CurrentTime, Tank.FiniteTankThermodynamicType.KnownHeatAndVolume, .OldProperties.Pressure, .OldProperties.Temperature, .OldProperties.Mass,
                                            .OldProperties.Energy, .OldProperties.Volume, .NewProperties.Pressure, .NewProperties.Temperature, .NewProperties.Density, .NewProperties.Mass, .NewProperties.Energy,
                                            .NewProperties.Volume, 0.0, 0.0, True, .SuctionValveOpen, .DischargeValveOpen)
        End With ' cyl

        ' Add transient messages
        If JctObj(jct).TransientChoked Then
            ' The choking flag captured before the solve is compared with its value after, so each
            ' message fires once on a transition rather than on every step.
            If Not SonicallyChoked Then JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
        Else
            If SonicallyChoked Then JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
        End If

        ' Now update the new cylinder values
        JctObj(jct).JPump.TransientCylinderCrankAngle = crankDegreesAfterUpdate
        ' Written back only after the solve, so the next step starts from this state.
        With cyl.NewProperties
            JctObj(jct).JPump.TransientCylinderGasPressure(1) = .Pressure
            JctObj(jct).JPump.TransientCylinderGasTemperature(1) = .Temperature
            JctObj(jct).JPump.TransientCylinderGasMass(1) = .Mass
            JctObj(jct).JPump.TransientCylinderInternalEnergy(1) = .Energy
            JctObj(jct).JPump.TransientCylinderGasVolume(1) = .Volume
        End With

    End Sub
#End Region

End Module
