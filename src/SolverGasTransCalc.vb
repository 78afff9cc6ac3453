Option Strict On
Option Explicit On


Imports System.Math
Imports CodeBase.SolveMod
Imports EGIS.ShapeFileLib
Imports c1rt = C1.C1Report
Imports CodeBase.c1mod
Imports Ch = DevExpress.XtraCharts
Imports CodeBase.GlobalDeclarations
Imports CodeBase.NumPad
Imports CodeBase.CommonRootFinders
Imports CodeBase.DebugMod
Imports CodeBase.ErrorMessageModule
Partial Module SolverGasTransCalc


    Friend Sub Set_GasTran_Warning_Flags()
        Dim MaxMach As Double
        Dim minMach As Double
        Dim MaxMinDummy As Long
        Try
            Call TransOutFile.OpenFile(False, -1, False, False)


            ' Leaving through Bye still runs the Finally block, so CloseFile is called even when
            ' the file did not open.
            If Not TransOutFile.FileIsOpen Then GoTo Bye

            If GasTranSettings.Warn_MaxTransTemperature_Actual > GasTranSettings.EstimatedMaxTempRankine Then GasTranSettings.Warn_MaxTemperatureHigherThanEstimate = True

            ' The actual peak must fall short of the estimate by more than the margin. Example:
            ' with an estimate of 700 and a margin of 50, an actual of 640 flags (690 < 700) and
            ' 660 does not.
            If GasTranSettings.Warn_MaxTransTemperature_Actual + GasTranSettings.Warn_MaxTempLowerMargin_Rankine < GasTranSettings.EstimatedMaxTempRankine Then GasTranSettings.Warn_MaxTemperatureLowerThanEstimate = True

            ' Each pipe's transient peak |Mach| from the output file is compared with the larger
            ' |Mach| at its two ends. One pipe over the limit is enough, so the loop stops at the
            ' first.
            For i As Integer = 1 To MaxPipeIndex
                MaxMach = TransOutFile.GetMaxMinWHValueOverall(GlobalDeclarations.transFilePipeEnum.transFilePipeMachNumber, i, MaxMinDummy, MaxMinEnum.MaxFlag, "None", False)
                minMach = TransOutFile.GetMaxMinWHValueOverall(GlobalDeclarations.transFilePipeEnum.transFilePipeMachNumber, i, MaxMinDummy, MaxMinEnum.MinFlag, "None", False)

                ' Mach carries the flow direction, so the peak magnitude is taken from both
                ' extremes. Example: a max of 0.2 and a min of -0.45 give 0.45.
                Dim MaxAbsMach As Double = Max(Abs(MaxMach), Abs(minMach))
                Dim IdealMaxMach As Double = Max(PipeObj(i).OutputMachNumber(1), PipeObj(i).OutputMachNumber(2))
                Dim IdealMinMach As Double = Min(PipeObj(i).OutputMachNumber(1), PipeObj(i).OutputMachNumber(2))
                Dim IdealAbsMaxMach As Double = Max(Abs(IdealMaxMach), Abs(IdealMinMach))
                ' Example: a peak of 0.45 against end values of 0.1 and -0.3 (ideal 0.3) is a rise
                ' of 0.15, which flags when the amount is 0.1.
                If Abs(MaxAbsMach) - Abs(IdealAbsMaxMach) > GasTranSettings.Warn_Substantial_MachIncrease_Amount Then
                    GasTranSettings.Warn_Substantial_MachIncrease = True
                    Exit For
                End If
            Next i

            ' A margin warning is dropped when the matching violation is also set, so only the
            ' stronger of the two is reported. The same rule applies to the next two lines.
            If GasTranSettings.Warn_MaxFluidTemp_Margin AndAlso GasTranSettings.Warn_MaxFluidTemp_Violation Then GasTranSettings.Warn_MaxFluidTemp_Margin = False

            If GasTranSettings.Warn_MinFluidTemp_Margin AndAlso GasTranSettings.Warn_MinFluidTemp_Violation Then GasTranSettings.Warn_MinFluidTemp_Margin = False

            If GasTranSettings.Warn_Condensation_Margin AndAlso GasTranSettings.Warn_Condensation_Violation Then GasTranSettings.Warn_Condensation_Margin = False

            If GasTranSettings.Warn_MaxMach_Actual > GasTranSettings.Warn_ExcessivePipeMach_Amount Then GasTranSettings.Warn_ExcessivePipeMach = True

            ' This test allows a slack of Warn_ExcessivePipeMach_Amount - 1. Example: with an
            ' amount of 1.2 and an estimate of 0.5, an actual of 0.75 gives 0.75 - 0.2 = 0.55 >
            ' 0.5 and raises the flag. An actual of 0.65 gives 0.45 and does not.
            If GasTranSettings.Warn_MaxMach_Actual - (GasTranSettings.Warn_ExcessivePipeMach_Amount - 1.0) > GasTranSettings.EstimatedMaxMachNumber Then
                GasTranSettings.Warn_MaxMachHigherThanEstimate = True
            End If

            If GasTranSettings.Warn_MaxMach_Actual + GasTranSettings.Warn_MaxMachLowerThanEstimate_Margin < GasTranSettings.EstimatedMaxMachNumber Then GasTranSettings.Warn_MaxMachLowerThanEstimate = True
        Catch ex As Exception
        Finally
            ' Any exception ends the checks silently. Flags set before it stay set, and the file
            ' is closed either way.
            Call TransOutFile.CloseFile(False)
        End Try
Bye:
    End Sub

    ''' <summary>Checks pressure and either density or temperature against saturation condition and layers with appropriate correction.</summary>
    ''' <param name="Pressure">Pressure for phase transition lookup. (psia)</param>
    ''' <param name="DensityOrTemp">Fluid density (Solve or Transient Units) or Temperature (deg F or R) depending on the value of UseTemperature. If using density this variable will be changed if the condensation check fails. If using temperature, then this variable will be raised to saturation temperature if the condensation check fails.</param>
    ''' <param name="UseTemperature">Optional and defaults to False. When True, temperature is tested against saturation temperature instead of density.</param>
    Friend Sub Check_Condensation_Limit(ByVal Pressure As Double, _
                                        ByRef DensityOrTemp As Double, _
                                        ByVal Pipe As Integer, ByVal Sec As Integer, _
                                        Optional ByVal UseTemperature As Boolean = False)


        Dim TempSat As Double = XStream_Temperature_Saturation(Pressure)
        Dim TempDiff As Double
        Dim ErrorFlag As Boolean = False
        Dim Temp As Double
        Dim Density As Double
        Dim PastDLimit As Boolean = False

        If Not UseTemperature Then
            Density = DensityOrTemp
        Else
            Temp = DensityOrTemp
        End If

        ' A non-positive saturation temperature skips the whole check and leaves DensityOrTemp
        ' unchanged.
        If TempSat > 0.0 Then

            Try
                If UseTemperature Then
                    TempDiff = Temp - TempSat
                Else 'use density
                    Temp = XStream_Temp_Static(Pressure, Density, -1.0)
                    TempDiff = Temp - TempSat
                End If
                ' Only a temperature strictly below saturation counts; a temperature exactly at
                ' saturation passes.
                If TempDiff < 0.0 Then PastDLimit = True
            Catch
                ' A failed lookup is logged and then handled like condensation. With limiting on,
                ' the value is still reset to the saturation state.
                Call GasTranSettings.GasTranDebug_AddMessage("Temperature lookup failed in condensation check.", Pipe, Sec, True, False)
                ErrorFlag = True
            End Try

            ' With limiting off, DensityOrTemp is never changed.
            If GasTranSettings.LimitPropertiesToSaturation Then
                If PastDLimit OrElse ErrorFlag Then
                    If UseTemperature Then
                        Temp = TempSat
                        DensityOrTemp = Temp

                        Call GasTranSettings.GasTranDebug_AddMessage("Saturation Limited", Pipe, Sec, True, False)
                    Else
                        ' The density path sets density at TempSat plus
                        ' SaturationTempOffsetForProps, while the temperature path lands exactly
                        ' on TempSat. The two paths therefore limit to different states whenever
                        ' the offset is non-zero.
                        Density = XStream_Density_Static(Pressure, TempSat + GasTranSettings.SaturationTempOffsetForProps, -1.0)
                        DensityOrTemp = Density
                        Call GasTranSettings.GasTranDebug_AddMessage("Saturation Limited", Pipe, Sec, True, False)
                    End If

                End If
            End If

        End If


    End Sub

    ''' <summary>Returns the coniuit compatibility constants for a given pipe and section. In GasTran the time stepping is variable and thus the wave speed constants will be different before each solution.</summary>
    Private Sub Get_CompatibilityConstants(ByRef WaveC As Double, ByRef WaveB As Double, ByRef PathC As Double, ByRef PathB As Double, ByVal Sec As Integer, ByVal Pipe As Integer)
        With PipeObj(Pipe)
            ' Section 0 reads the ...M arrays and every other section reads the ...P arrays. This
            ' matches the tests against mvarWaveCM and mvarWaveCP in Get_ExitFlowState. Sec comes
            ' before Pipe in the argument list.
            If Sec = 0 Then
                WaveC = .mvarWaveCM(Sec)
                WaveB = .mvarWaveBM(Sec)
                PathC = .mvarPathCM(Sec)
                PathB = .mvarPathBM(Sec)
            Else
                WaveC = .mvarWaveCP(Sec)
                WaveB = .mvarWaveBP(Sec)
                PathC = .mvarPathCP(Sec)
                PathB = .mvarPathBP(Sec)
            End If

        End With

    End Sub
    ''' <summary>Evaluates a generic gas compressor on a known inflowing boundary.</summary>
    ''' <param name="Junction">Junction number beteween inflowing pipe section and following boundary</param>
    ''' <param name="Alpha">Speed ratio for compressor (unitless)</param>
    ''' <param name="Pipe_Inflow">Which pipe flows into the compressor</param>
    ''' <param name="PStat_Inflow">Static Pressure of flowing fluid (psia)</param>
    ''' <param name="Vel_Inflow">Fluid velocity in the upstream piep (feet/second)</param>
    ''' <param name="RhoStat_Inflow">Static density of fluid flowing into compressor</param>
    ''' <param name="AllowNegativeDP">The default (False) allows the compressor to "fail" if predicted DP is negative</param>
    ''' <returns>
    ''' Predicted pressure rise across compressor (pisd). Includes an optional negative pressure rise flag, otherwise a
    ''' zero is returned when forcing the backflow condition
    ''' </returns>
    Private Function Get_CompressorPressureRiseKnownInflowKnownSpeed(ByVal Junction As Integer, _
                                                                 ByVal Alpha As Double, _
                                                                 ByVal Pipe_Inflow As Integer, _
                                                                 ByVal PStat_Inflow As Double, _
                                                                 ByVal Vel_Inflow As Double, _
                                                                 ByVal RhoStat_Inflow As Double, _
                                                                 Optional ByVal AllowNegativeDP As Boolean = False) As Double


        If Not JctObj(Junction).JctType = JunctionTypeEnum.JunctionTypeCompressor Then
            Throw New ArgumentException("Incorrect Junction Type")
        End If

        ' Reverse flow is evaluated as zero flow, so a polynomial curve is read at its constant
        ' term.
        If Vel_Inflow < 0.0 Then Vel_Inflow = 0.0

        Dim G As Double 'g-function
        Dim RawFunction As Double
        Dim FrictionFlow As Double
        Dim DP As Double
        Dim CorrectedFlow As Double


        Dim Pump As Pump
        Pump = JctObj(Junction).JPump

        ' A non-positive speed ratio returns 0 at once, before any division by Alpha.
        ' AllowNegativeDP has no effect on this path.
        If Alpha <= 0.0 Then DP = 0.0 : GoTo Bye

        'Here the G-value relll is basically the uncorrected volume flow through the compressor (targeted speed)
        Select Case Pump.FlowType
            ' Corrected curves take mass flow (rho*V*A in lb/s), and volumetric curves take V*A in
            ' ft^3/s; each is converted to the curve's flow units. Any other FlowType leaves
            ' FrictionFlow at 0.
            Case PumpFlowTypeEnum.PumpFlowTypeCorrected
                CorrectedFlow = RhoStat_Inflow * Vel_Inflow * PipeObj(Pipe_Inflow).Area(diaChangeEnum.diaSolverReduced) 'lb/s
                FrictionFlow = CorrectedFlow * Convert_from_lbm_s(Pump.FlowUnits, -1, -1.0!, -1.0!)
            Case PumpFlowTypeEnum.PumpFlowTypeVolumetric
                CorrectedFlow = Vel_Inflow * PipeObj(Pipe_Inflow).Area(diaChangeEnum.diaSolverReduced) 'ft^3/s
                FrictionFlow = CorrectedFlow * Convert_From_CFS(Pump.FlowUnits)
        End Select

        Select Case Pump.PumpConfig(Pump.CurrentConfig).CurveFitType
            Case GlobalDeclarations.PumpCurveFitTypeEnum.PumpCurveFit_Polynomial
                ' Affinity scaling reads the curve at FrictionFlow/Alpha, and the result is
                ' multiplied by Alpha^2 further down. Example: Alpha = 0.5 with a flow of 10 reads
                ' the curve at 20, and the value found there is quartered.
                For i As Integer = 0 To Pump.PumpConfig(Pump.CurrentConfig).NumCurveFitConsts - 1
                    RawFunction += Pump.PumpConfig(Pump.CurrentConfig).CurveFitConstant(i) * (FrictionFlow / Alpha) ^ i
                Next i

                Select Case Pump.PressureType
                    Case PumpPressureTypeEnum.PumpPressureTypeCorrected
                        DP = RawFunction * Convert_To_psid(Pump.PressureUnits)
                    Case PumpPressureTypeEnum.PumpPressureTypeDynamic
                        DP = RawFunction * Convert_To_Feet(Pump.PressureUnits)
                End Select

            Case GlobalDeclarations.PumpCurveFitTypeEnum.PumpCurveFit_RawDataWO
                Dim ind As Integer = RawDataManager.GetDataSetIndex(Pump.PumpConfig(Pump.CurrentConfig).RawDataFileName)
                With RawDataManager.Item(ind)

                    ' Raw data is interpolated directly in solver units, so no PressureType
                    ' conversion is applied on this path.
                    DP = .GetInterpolatedValueSolverUnits(CSng(FrictionFlow / Alpha), 1, True, 0, False, False, False)

                End With
        End Select

        G = DP

        DP = Alpha ^ 2 * G

        ' Dynamic curves give head in feet, and this converts it to psid isentropically. P/rho
        ' divided by (1/12)^2 is P*144/rho, which is multiplied by k/(k-1). Example: P = 100 psia,
        ' rho = 0.5 and k = 1.4 give 28800 * 3.5 = 100800 ft. A head of 1008 ft then makes the
        ' bracket 1.01, so DP = 100*(1.01^3.5 - 1), about 3.54 psid.
        If Pump.PressureType = PumpPressureTypeEnum.PumpPressureTypeDynamic Then 'Convert to differential for dynamic head rise (ft) to psid 
            If Vel_Inflow = 0.0 Then
                Dim gamma As Double = XStream_Gamma(PStat_Inflow, RhoStat_Inflow)
                ' With zero inflow velocity the (1 - H/term) form is used instead, and the same
                ' numbers give 100*(1 - 0.99^3.5), about 3.46 psid. The bracket must stay positive
                ' for the fractional power to give a real number.
                DP = PStat_Inflow - PStat_Inflow * (1.0 - DP / _
                    (PStat_Inflow / 0.08333333 ^ 2 / RhoStat_Inflow * (gamma / (gamma - 1)))) ^ (gamma / (gamma - 1))
            Else
                Dim gamma As Double = XStream_Gamma(PStat_Inflow, RhoStat_Inflow)
                DP = PStat_Inflow * (DP / (PStat_Inflow / RhoStat_Inflow / 0.08333333 ^ 2 * (gamma / (gamma - 1))) + 1) _
                    ^ (gamma / (gamma - 1)) - PStat_Inflow
            End If

        End If

        ' Non-positive rises are reported as 0 unless the caller asks for the signed value.
        If DP <= 0 And Not AllowNegativeDP Then
            DP = 0.0
        End If

        Pump = Nothing

Bye:
        Get_CompressorPressureRiseKnownInflowKnownSpeed = DP

    End Function

    ''' <summary>Calculates a control valve Cv from known flow rate and inflow / outflow states. Assumes incompressible flow, but uses a correction factor Y to correct from piping ID to valve ID.</summary>
    ''' <returns>Calculated control valve Cv (US Gallons per minute) and does not apply Q factors.</returns>
    ''' <remarks>
    ''' Standard incompressible flow Cv equation
    ''' Uses a constant viscosity factor (fk) in the absence of a valid flow coefficient to generate R factor.
    ''' Y correction factor uses inflow and outflow pipe ID.
    ''' Assumes that x has been correctly calculated from Y and ignores control valve coefficients XT and Y and treats both as 1.
    ''' </remarks>
    Private Function Get_GenericCvFromFlow(ByVal PStat_Inflow As Double, ByVal RhoStat_Inflow As Double, ByVal _
                                 MassFlow As Double, ByVal PStat_Outflow As Double, _
                                 ByVal Pipe_Inflow As Integer, ByVal Sec_Inflow As Integer, ByVal _
                                 Junction As Integer, ByVal GuessCv As Double) As Double


        Try

            Dim x As Double

            ' x is the fractional pressure drop, so 100 in and 70 out gives 0.3. An outflow
            ' pressure above the inflow pressure makes x negative. A zero inflow pressure gives an
            ' infinite or NaN value rather than an exception.
            x = (PStat_Inflow - PStat_Outflow) / PStat_Inflow

            Dim NMsconst As Double = 63.3
            ' Ek is gamma divided by 1.4, so gamma = 1.4 gives Ek = 1 and DeltaX equals the XT
            ' used.
            Dim Ek As Double = PipeObj(Pipe_Inflow).GammaSecOld(Sec_Inflow) / 1.4
            Dim DeltaX As Double
            Dim Flow_min As Double
            Dim Fp As Double

            'Results are cubic with three possible roots near one, the standard bounds must be significantly extended to ensure 
            'That bracketing can be achieved regardless of what the outflow pressure is! FrictionFlow is always positive or zero, 
            'But the first good bounding guess depends on outflow pressure
            'Therefore is quite likely that only one pe-bounded cubic root will be found, the large bound will find all or most valid roots
            'The search mechanism will then do one of the following:
            '1. Converge on zero error using a regula-falsi step on the prebounded interval
            '2. Converge on base error (objective) using a biscetion step on the outside bounded interval
            '3. Simply die at the ceiling and return the best-closest fit possible and throw an error.
            'Regardless, the potentially large number of roots present in this problem, the predicitablitity of at least one root,
            'and the philosophy tha root finding be managed in a transparent manner behind the scenes with common tools
            'Lead the author to force the search tolerance way down ton at least 1e-10.

            Dim CalcFunction2 As Double
            Dim FrictionFlow2 As Double
            Dim CvGuess2 As Double

            Dim LowBoundExtended As Single = 1.0E+10!
            Dim errEnum1 As RootFinderErrorEnum
            Dim Br1 As New Brent(GuessCv, 0.1, 10.0, _
             0.0, LowBoundExtended, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.CvFromFlow_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)

            Do
                CvGuess2 = Br1.GetNextEvaluation(False)
                Try
                    ' The generic valve uses a fixed XT of 0.6 and no piping correction. Only
                    ' CvGuess2 changes between evaluations, so the residual is linear in Cv.
                    Dim XT_LI As Double = 0.6
                    FrictionFlow2 = XT_LI
                    DeltaX = (Ek * FrictionFlow2)
                    If x > DeltaX Then
                        Flow_min = DeltaX
                    Else
                        Flow_min = x
                    End If
                    ' Fp = 1 - x/(3*DeltaX), with x capped at DeltaX, so Fp stays between 2/3 and
                    ' 1 for a positive drop. Example: with DeltaX = 0.6, x = 0.3 gives 0.833, and
                    ' x = 0.9 is capped to 0.6 and gives 0.667. A negative x gives an Fp above 1,
                    ' and Abs keeps the square root real.
                    Fp = 1.0 - Flow_min / (3.0 * DeltaX)
                    ' The division by 3600 inside the denominator means MassFlow is effectively
                    ' multiplied by 3600 before being set against 63.3*Fp*sqrt(x*P*rho).
                    CalcFunction2 = CvGuess2 - MassFlow / (NMsconst * Fp * (Sqrt(Abs(Flow_min) * PStat_Inflow * RhoStat_Inflow) / 3600.0))
                    Br1.AddEvaluation(CvGuess2, CalcFunction2)
                Catch 'when the bracket is still huge, this guess creates errors, so we ignore them silently
                    ' A guess that throws is reported to the solver as errored instead of ending
                    ' the search.
                    Br1.AddErroredEvaluation(CvGuess2)
                End Try
            Loop Until Br1.IterationComplete(errEnum1)
            ' On non-convergence this routine logs and falls back to Br1.SmallestRoot without
            ' setting TransientSolverError.
            If errEnum1 <> RootFinderErrorEnum.NoError Then
                GasTranSettings.GasTranDebug_AddMessage("Cv From Flow Convergence Failure", Junction, -1, True, False)
                CvGuess2 = Br1.SmallestRoot
            End If

            Get_GenericCvFromFlow = CvGuess2
        Catch
            ' Any other failure returns a Cv of 0.
            Get_GenericCvFromFlow = 0.0
        End Try


    End Function
    Private Function Get_ControlValveCvFromFlow(ByVal PStat_Inflow As Double, ByVal RhoStat_Inflow As Double, ByVal _
                                 MassFlow As Double, ByVal PStat_Outflow As Double, _
                                 ByVal Pipe_Inflow As Integer, ByVal Sec_Inflow As Integer, ByVal _
                                 Junction As Integer) As Double


        Dim x As Double
        Dim Rc As Double = 1000.0
        Dim Y As Double = 1.0

        x = (PStat_Inflow - PStat_Outflow) / PStat_Inflow

        Dim Nmsconst As Double = 63.3
        ' This value is IDSolver times 12. At 374 it is compared with the pipe ID in feet times
        ' 12, so both sides of the diameter ratio are on the same scale. A zero value skips the
        ' piping correction.
        Dim valve_id_ratio As Double = JctObj(Junction).JControlValve.IDSolver / 0.08333333
        Dim Ek As Double = PipeObj(Pipe_Inflow).GammaSecOld(Sec_Inflow) / 1.4
        Dim DeltaX As Double
        Dim Flow_min As Double
        Dim Fp As Double

        'Results are cubic with three possible roots near one, the standard bounds must be significantly extended to ensure 
        'That bracketing can be achieved regardless of what the outflow pressure is! FrictionFlow is always positive or zero, 
        'But the first good bounding guess depends on outflow pressure
        'Therefore is quite likely that only one pe-bounded cubic root will be found, the large bound will find all or most valid roots
        'The search mechanism will then do one of the following:
        '1. Converge on zero error using a regula-falsi step on the prebounded interval
        '2. Converge on base error (objective) using a biscetion step on the outside bounded interval
        '3. Simply die at the ceiling and return the best-closest fit possible and throw an error.
        'Regardless, the potentially large number of roots present in this problem, the predicitablitity of at least one root,
        'and the philosophy tha root finding be managed in a transparent manner behind the scenes with common tools
        'Lead the author to force the search tolerance way down ton at least 1e-10.

        Dim CalcFunction2 As Double
        Dim FrictionFlow2 As Double
        Dim CvGuess2 As Double

        Dim LowBoundExtended As Single = 1.0E+10!
        Dim errEnum1 As RootFinderErrorEnum
        ' The search starts from the valve's LastCv.
        Dim Br1 As New Brent(JctObj(Junction).JControlValve.LastCv, 0.1, 10.0, _
            0.0, LowBoundExtended, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.CvFromFlow_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)

        Do
            CvGuess2 = Br1.GetNextEvaluation(False)
            Try
                ' XT depends on the current Cv guess, so unlike the generic routine this residual
                ' is nonlinear in Cv.
                Dim XT_LI As Double = Get_ControlValveXTFromCv(CvGuess2, Junction)

                If valve_id_ratio = 0.0 Then
                    FrictionFlow2 = XT_LI
                Else
                    ' With a diameter ratio of 0.5, K1 = 0.5*0.75^2 = 0.28125 and K2 = 1 - 0.0625
                    ' = 0.9375, so Xtotal = 1.21875.
                    Dim K1 As Double = 0.5 * (1.0 - (valve_id_ratio / (PipeObj(Pipe_Inflow).IDFeet(diaChangeEnum.diaSolverReduced) * 12.0)) ^ 2) ^ 2
                    Dim K2 As Double = (1.0 - (valve_id_ratio / (PipeObj(Pipe_Inflow).IDFeet(diaChangeEnum.diaSolverReduced) * 12.0)) ^ 4)
                    Dim Xtotal As Double = K1 + K2
                    ' Example: XT = 0.7, Xtotal = 1.21875, CvGuess2 = 50 and a valve value of 4
                    ' give (50/16)^2 = 9.77. That makes the denominator 1.0083 and the corrected
                    ' XT about 0.694. Rc and Y are fixed here, and Y = 1 drops out both here and
                    ' at 388.
                    FrictionFlow2 = XT_LI / Y ^ 2 / (1.0 + XT_LI * Xtotal * (CvGuess2 / valve_id_ratio ^ 2) ^ 2 / Rc)
                End If

                DeltaX = (Ek * FrictionFlow2)
                If x > DeltaX Then
                    Flow_min = DeltaX
                Else
                    Flow_min = x
                End If

                Fp = 1.0 - Flow_min / (3.0 * DeltaX)
                CalcFunction2 = CvGuess2 - MassFlow / (Nmsconst * Y * Fp * (Sqrt(Abs(Flow_min) * PStat_Inflow * RhoStat_Inflow) / 3600.0))
                Br1.AddEvaluation(CvGuess2, CalcFunction2)

            Catch 'when the bracket is still huge, this guess creates errors, so we ignore them silently
                Br1.AddErroredEvaluation(CvGuess2)
            End Try
        Loop Until Br1.IterationComplete(errEnum1)
        If errEnum1 <> RootFinderErrorEnum.NoError Then
            GasTranSettings.GasTranDebug_AddMessage("Cv From Flow Convergence Failure", Junction, -1, True, False)
            ' On non-convergence this sets TransientSolverError and returns the last evaluated
            ' guess, with no SmallestRoot fallback. There is no outer handler, so exceptions
            ' outside the per-guess Try reach the caller.
            TransientSolverError = SolverErrorEnum.GASTRAN_CV_FROM_FLOW_CONVERGENCE
        End If

        Get_ControlValveCvFromFlow = CvGuess2

    End Function
    ''' <summary>Returns the ideal control valve state based on a summary of control knowledge (type, flow knowledge, contorl parameter)</summary>
    ''' <returns>Ideal state of control valve (no flow, fully open, controlling point (modulating controller))</returns>
    Private Function Get_ControlValveIdealState(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double, ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByVal Junction As Integer, ByVal CurrentTime As Single) As ControlValveStateEnum

        Dim InflowPipe As Integer, InflowSec As Integer, OutflowPipe As Integer, OutflowSec As Integer
        Dim Lossy As Boolean
        Dim ControlParam As Double
        Dim CheckPStat As Double
        ' SPECIAL_OPEN becomes never-control at time zero or when transient junction behavior is
        ' disabled. Otherwise it is handled as a normally controlled valve.
        Dim SpecCond As SpecCondEnum = CType(JctObj(Junction).SpecialCondition, SpecCondEnum)
        Select Case SpecCond
            Case SpecCondEnum.SPECIAL_OPEN
                ' CurrentTime is compared exactly with 0, so only the initial time qualifies.
                If GasTranSettings.DisableTransientJunctionBehavior OrElse CurrentTime = 0.0! Then
                    SpecCond = SpecCondEnum.SPECIAL_OPEN_NEVER_CONTROL
                Else
                    SpecCond = SpecCondEnum.SPECIAL_NONE
                End If
        End Select

        Select Case SpecCond
            Case SpecCondEnum.SPECIAL_CLOSED
                ' Every Boundary_Inline_* call overwrites the ByRef up and down states. On return
                ' they hold the last trial boundary, which is not necessarily the one that matches
                ' the returned state.
                Call Boundary_Inline_NoFlow(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Junction)
                Get_ControlValveIdealState = ControlValveStateEnum.FullyClosed
            Case SpecCondEnum.SPECIAL_OPEN_NEVER_CONTROL
                Call Boundary_Inline_Lossless(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Lossy, Junction)
                Get_ControlValveIdealState = ControlValveStateEnum.FullyOpen

            Case SpecCondEnum.SPECIAL_NONE
                Call GetConnectingPipeSectionNums(Junction, InflowPipe, InflowSec, OutflowPipe, OutflowSec)

                Dim InflowState As InlineFlowStateEnum = Get_InlineFlowState(Junction)
                Dim k, Sonic As Double

                Select Case JctObj(Junction).JControlValve.ValveType
                    Case ControlValveTypeEnum.ControlValveTypeFullOpening

                        ControlParam = GetControlParameterValue(Junction, CurrentTime:=CurrentTime, Solver:=JctObj(Junction).JControlValve.PressureControlSolver,
                                                InPipeNum:=-1, ControlPhaseNum:=-1, UseMeterFlowOrientation:=False,
                                                AssumeStagControlParam:=False, IsOnLastSSIteration:=False, ForceTimeIndex:=1,
                                                LastSSTimeValue:=0.0!)

                        ' For forward or no flow, the valve is first tried closed and stays closed
                        ' if the downstream pressure already exceeds the set point. It is then
                        ' tried open and opens fully if downstream is still below the set point.
                        ' Anything between these is Controlling.
                        Select Case InflowState
                            Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                                Call Boundary_Inline_NoFlow(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Junction)
                                ' Leaving on a solver error returns the enum's default value,
                                ' since no state has been assigned. Special conditions not handled
                                ' below return the same default.
                                If TransientSolverError <> SolverErrorEnum.NoError Then Exit Function
                                Select Case JctObj(Junction).JControlValve.Stagnation
                                    ' With GSSStag_OptionUsed the static pressure is compared as
                                    ' is. With GSSStag_OptionNotUsed it is raised to stagnation
                                    ' pressure at Mach Vel/Sonic.
                                    Case StagOption.GSSStag_OptionUsed
                                        CheckPStat = PStat_Down
                                    Case StagOption.GSSStag_OptionNotUsed
                                        k = PipeObj(OutflowPipe).GammaSecOld(OutflowSec)
                                        ' This is the sonic speed in ft/s from psia and lb/ft^3:
                                        ' dividing by (1/12)^2 supplies the factor 144, with
                                        ' 32.17404 as the gravitational constant. Example: k =
                                        ' 1.4, P = 100 and rho = 0.5 give about 1139 ft/s.
                                        Sonic = Sqrt(k * PStat_Down * 32.17404# / (RhoStat_Down * 0.08333333 ^ 2))
                                        CheckPStat = StagPressure_From_StaticPressure_Isentropic(PStat_Down, Vel_Down / Sonic, k)
                                End Select
                                If CheckPStat > ControlParam Then Get_ControlValveIdealState = ControlValveStateEnum.FullyClosed : Exit Function
                                Call Boundary_Inline_Lossless(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Lossy, Junction)
                                If TransientSolverError <> SolverErrorEnum.NoError Then Exit Function
                                Select Case JctObj(Junction).JControlValve.Stagnation
                                    Case StagOption.GSSStag_OptionUsed
                                        CheckPStat = PStat_Down
                                    Case StagOption.GSSStag_OptionNotUsed
                                        k = PipeObj(OutflowPipe).GammaSecOld(OutflowSec)
                                        Sonic = Sqrt(k * PStat_Down * 32.17404# / (RhoStat_Down * 0.08333333 ^ 2))
                                        CheckPStat = StagPressure_From_StaticPressure_Isentropic(PStat_Down, Vel_Down / Sonic, k)
                                End Select
                                If CheckPStat < ControlParam Then Get_ControlValveIdealState = ControlValveStateEnum.FullyOpen : Exit Function
                                'if Pset forces opening then open fully regardless of modulate state
                            Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                                Select Case JctObj(Junction).JControlValve.Stagnation
                                    Case StagOption.GSSStag_OptionUsed
                                        CheckPStat = PipeObj(OutflowPipe)(OutflowSec)
                                    Case StagOption.GSSStag_OptionNotUsed
                                        ' Reverse flow uses the outflow pipe's previous-step
                                        ' values with no trial boundary. Below the set point the
                                        ' valve opens fully; otherwise it closes.
                                        CheckPStat = PipeObj(OutflowPipe).PStagSecOld(OutflowSec)
                                End Select

                                If CheckPStat < ControlParam Then
                                    Call Boundary_Inline_Lossless(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Lossy, Junction)
                                    Get_ControlValveIdealState = ControlValveStateEnum.FullyOpen : Exit Function
                                Else
                                    Call Boundary_Inline_NoFlow(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Junction)
                                    Get_ControlValveIdealState = ControlValveStateEnum.FullyClosed : Exit Function
                                End If
                        End Select

                    Case ControlValveTypeEnum.ControlValveTypeRelief
                        ControlParam = GetControlParameterValue(Junction, CurrentTime:=CurrentTime, Solver:=JctObj(Junction).JControlValve.PressureControlSolver,
                                                InPipeNum:=-1, ControlPhaseNum:=-1, UseMeterFlowOrientation:=False,
                                                AssumeStagControlParam:=False, IsOnLastSSIteration:=False, ForceTimeIndex:=1,
                                                LastSSTimeValue:=0.0!)
                        'Calculate the control valve inlet stagnation pressure based on control valve calc settings

                        Select Case InflowState
                            ' Relief mirrors the full-opening case on the upstream side. It closes
                            ' if upstream stays below the set point with no flow, opens if
                            ' upstream still exceeds it with the valve open, and is Controlling
                            ' otherwise.
                            Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                                Call Boundary_Inline_NoFlow(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Junction)
                                If TransientSolverError <> SolverErrorEnum.NoError Then Exit Function
                                Select Case JctObj(Junction).JControlValve.Stagnation
                                    Case StagOption.GSSStag_OptionUsed
                                        CheckPStat = PStat_Up
                                    Case StagOption.GSSStag_OptionNotUsed
                                        k = PipeObj(InflowPipe).GammaSecOld(InflowSec)
                                        Sonic = Sqrt(k * PStat_Up * 32.17404# / (RhoStat_Up * 0.08333333 ^ 2))
                                        CheckPStat = StagPressure_From_StaticPressure_Isentropic(PStat_Up, Vel_Up / Sonic, k)
                                End Select

                                If CheckPStat < ControlParam Then Get_ControlValveIdealState = ControlValveStateEnum.FullyClosed : Exit Function
                                Call Boundary_Inline_Lossless(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Lossy, Junction)
                                If TransientSolverError <> SolverErrorEnum.NoError Then Exit Function
                                Select Case JctObj(Junction).JControlValve.Stagnation
                                    Case StagOption.GSSStag_OptionUsed
                                        CheckPStat = PStat_Up
                                    Case StagOption.GSSStag_OptionNotUsed
                                        k = PipeObj(InflowPipe).GammaSecOld(InflowSec)
                                        Sonic = Sqrt(k * PStat_Up * 32.17404# / (RhoStat_Up * 0.08333333 ^ 2))
                                        CheckPStat = StagPressure_From_StaticPressure_Isentropic(PStat_Up, Vel_Up / Sonic, k)
                                End Select
                                If CheckPStat > ControlParam Then Get_ControlValveIdealState = ControlValveStateEnum.FullyOpen : Exit Function
                                'if Pset forces opening then open fully regardless of modulate state
                            Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                                Select Case JctObj(Junction).JControlValve.Stagnation
                                    Case StagOption.GSSStag_OptionUsed
                                        CheckPStat = PipeObj(InflowPipe)(InflowSec)
                                    Case StagOption.GSSStag_OptionNotUsed
                                        CheckPStat = PipeObj(InflowPipe).PStagSecOld(InflowSec)
                                End Select

                                If CheckPStat > ControlParam Then
                                    Call Boundary_Inline_Lossless(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Lossy, Junction)
                                    Get_ControlValveIdealState = ControlValveStateEnum.FullyOpen : Exit Function
                                Else
                                    Call Boundary_Inline_NoFlow(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Junction)
                                    Get_ControlValveIdealState = ControlValveStateEnum.FullyClosed : Exit Function
                                End If
                        End Select

                    Case ControlValveTypeEnum.ControlValveTypeThrottle
                        'Note that throttle valves always have two control parameters, with the FLOW control parameter dominating the PRESSURE limit parameter
                        'Because of this, if a flow limited condition is hit during the ideal calculation, the ideal state is fully open.

                        Select Case JctObj(Junction).JControlValve.ControlType
                            Case FlowControlTypeEnum.FlowControlTypeMass
                                ControlParam = GetControlParameterValue(Junction, CurrentTime:=CurrentTime, Solver:=JctObj(Junction).JControlValve.FlowControlSolver,
                                                        InPipeNum:=-1, ControlPhaseNum:=-1, UseMeterFlowOrientation:=False,
                                                        AssumeStagControlParam:=False, IsOnLastSSIteration:=False, ForceTimeIndex:=1,
                                                        LastSSTimeValue:=0.0!)

                            Case FlowControlTypeEnum.FlowControlTypeVel
                                ControlParam = GetControlParameterValue(Junction, CurrentTime:=CurrentTime, Solver:=JctObj(Junction).JControlValve(diaChangeEnum.diaSolver),
                                                        InPipeNum:=-1, ControlPhaseNum:=-1, UseMeterFlowOrientation:=False,
                                                        AssumeStagControlParam:=False, IsOnLastSSIteration:=False, ForceTimeIndex:=1,
                                                        LastSSTimeValue:=0.0!)
                        End Select
                        Call Boundary_Inline_Lossless(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Lossy, Junction)
                        If TransientSolverError <> SolverErrorEnum.NoError Then Exit Function

                        'Flow Calculations in the ideal state require special testing 
                        Select Case JctObj(Junction).JControlValve.ControlType


                            Case FlowControlTypeEnum.FlowControlTypeMass
                                ' CheckPStat holds a flow here, either mass rho*V*A or volumetric
                                ' V*A, for comparison with the flow set point.
                                CheckPStat = RhoStat_Up * Vel_Up * PipeObj(InflowPipe).Area(diaChangeEnum.diaSolverReduced)

                            Case FlowControlTypeEnum.FlowControlTypeVel
                                CheckPStat = Vel_Up * PipeObj(InflowPipe).Area(diaChangeEnum.diaSolverReduced)
                        End Select

                        If CheckPStat < ControlParam Then Get_ControlValveIdealState = ControlValveStateEnum.FullyOpen : Exit Function
                        'Exit early if an ideal flow condition results in full opening

                    Case ControlValveTypeEnum.ControlValveTypeDPCV

                        ControlParam = GetControlParameterValue(Junction, CurrentTime:=CurrentTime, Solver:=JctObj(Junction).JControlValve.PressureControlSolver,
                                                InPipeNum:=-1, ControlPhaseNum:=-1, UseMeterFlowOrientation:=False,
                                                AssumeStagControlParam:=False, IsOnLastSSIteration:=False, ForceTimeIndex:=1,
                                                LastSSTimeValue:=0.0!)
                        Call Boundary_Inline_NoFlow(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, Junction)
                        If TransientSolverError <> SolverErrorEnum.NoError Then Exit Function
                        ' The differential-pressure valve has no fully open ideal state. It closes
                        ' if the drop is below the set point with no flow, and controls otherwise.
                        CheckPStat = PStat_Up - PStat_Down
                        If CheckPStat < ControlParam Then Get_ControlValveIdealState = ControlValveStateEnum.FullyClosed : Exit Function

                End Select

                'Note that BP operation DOES NOT EVER use a PI controller per TRACE documentation!
                Get_ControlValveIdealState = ControlValveStateEnum.Controlling

        End Select

    End Function
    Private Function Get_ControlValveXTFromCv(ByVal CV As Double, ByVal Junction As Integer) As Double

        With JctObj(Junction).JControlValve
            Dim UseRawData As Boolean = .CvKvFromTable = YesNoEnum.Yes

            ' Or evaluates both sides, so OpenPctInfo is read even when the table flag is set. The
            ' Cv is mapped to an open percent, and column 3 of OpenPctInfo at that percent gives
            ' XT.
            If UseRawData Or .OpenPctInfo.NumValidYDataPoints(1) >= 2 Then
                Dim OpenPCt As Single = .GetOpenPctFromCV(CSng(CV))
                Return .OpenPctInfo.GetInterpolatedValue(OpenPCt, 3, False, False, 0)
            ElseIf .LossType = LossCalcMethodEnum.CalculateBelanger Or .LossType = LossCalcMethodEnum.CalculateCCI Then
                ' These loss methods use the same fixed 0.6 as the generic Cv routine.
                Return 0.6
            Else
                Return .XtSolver
            End If

        End With

    End Function
    Private Function Get_ExitFlowState(ByVal Pipe As Integer, ByVal Sec As Integer, _
        Optional ByVal PKnown As Double = Double.NaN _
    , Optional ByVal Velocity As Double = Double.NaN) As ExitFlowStateEnum

        ' Exactly one of PKnown or Velocity is expected, but Debug.Assert only acts in debug
        ' builds. With both NaN every test below fails and NoFlow is returned.
        If (Double.IsNaN(PKnown) And Double.IsNaN(Velocity)) Or (Not Double.IsNaN(PKnown) And Not Double.IsNaN(Velocity)) Then
            Debug.Assert(False) 'throws either for both being NAN (normal use) or both named (coding error)
        End If

        ' Math.Sign throws if the stored velocity is NaN. A previous velocity of zero counts as
        ' positive for the Ref states but never produces a reversal.
        Dim LastVelocitySign As Integer = Sign(PipeObj(Pipe).VelSecOld(Sec))

        ' The pressure direction flips between ends. At section 0 a pressure above mvarWaveCM
        ' means inflow, while at the far end a pressure below mvarWaveCP means outflow. Likewise a
        ' positive velocity means inflow at section 0 and outflow at the far end. A pressure equal
        ' to the wave constant gives NoFlow.
        If Sec = 0 Then
            'Eval interior condition based on known pressure or velocity
            If (Not Double.IsNaN(PKnown) AndAlso (PKnown > PipeObj(Pipe).mvarWaveCM(Sec))) OrElse (Not Double.IsNaN(Velocity) AndAlso Velocity > 0.0) Then
                'occurs when known pressure is above wave speed (leftward in physical drawing Interior to exterior)
                'or is an choked velocity (>=sonic)
                If LastVelocitySign >= 0 Then
                    Return ExitFlowStateEnum.Inflow_RefPositive
                Else
                    Return ExitFlowStateEnum.Inflow_ReversalNegToPos
                End If
            ElseIf (Not Double.IsNaN(PKnown) AndAlso (PKnown < PipeObj(Pipe).mvarWaveCM(Sec))) OrElse (Not Double.IsNaN(Velocity) AndAlso Velocity < 0.0) Then
                'occurs when known pressure is below wave speed (rightward in physical drawing Exterior to interior)
                'or is an choked velocity (<=-Sonic) 
                If LastVelocitySign > 0 Then
                    Return ExitFlowStateEnum.Outflow_ReversalPosToNeg
                Else
                    Return ExitFlowStateEnum.Outflow_RefNegative
                End If
            Else
                Return ExitFlowStateEnum.NoFlow
            End If
        Else
            'Eval exterior condition based on pressure or velocity
            If (Not Double.IsNaN(PKnown) AndAlso (PKnown < PipeObj(Pipe).mvarWaveCP(Sec))) OrElse (Not Double.IsNaN(Velocity) AndAlso Velocity > 0.0) Then
                'occurs when known pressure is below wave speed (rightward in physical drawing Interior to exterior)
                'or is an choked velocity (>=sonic)
                If LastVelocitySign >= 0 Then
                    Return ExitFlowStateEnum.Outflow_RefPositive
                Else
                    Return ExitFlowStateEnum.Outflow_ReversalNegToPos
                End If
            ElseIf (Not Double.IsNaN(PKnown) AndAlso (PKnown > PipeObj(Pipe).mvarWaveCP(Sec))) OrElse (Not Double.IsNaN(Velocity) AndAlso Velocity < 0.0) Then
                'occurs when known pressure is above wave speed (leftward in physical drawing Exterior to interior)
                'or is an choked velocity (<-Sonic)
                If LastVelocitySign > 0 Then
                    Return ExitFlowStateEnum.Inflow_ReversalPosToNeg
                Else
                    Return ExitFlowStateEnum.Inflow_RefNegative
                End If
            Else
                Return ExitFlowStateEnum.NoFlow
            End If

        End If



    End Function

End Module
