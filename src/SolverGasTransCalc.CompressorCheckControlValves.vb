#Region " References "
Imports System.Math
Imports CodeBase.SolverGasTransFluidProperties
Imports CodeBase.CommonRootFinders
Imports CodeBase.ComponentData
#End Region

Partial Module SolverGasTransCalc


#Region "Check Valves"

    ''' <summary>
    ''' Solves one time step for a check valve. It is closed (state 1) with a no-flow boundary, or
    ''' open (state 0) with a K-factor or Cv boundary. It then tests the state change and choking,
    ''' and writes both pipe ends.
    ''' </summary>
    Friend Sub JctCalc_CheckValve(ByVal jct As Integer, ByVal CurrentTime As Single)


        'Get the CdA used by the solver
        Dim K_CdA As Double = JctObj(jct).CdASolver(False)

        'Find which pipe sections are connected
        Dim upPipe As Integer, dnPipe As Integer, upSec As Integer, dnSec As Integer
        GetConnectingPipeSectionNums(jct, upPipe, upSec, dnPipe, dnSec)

        'Pressure, velocity and density at the pipe ends either side of the junction
        Dim g_AvgP As Double, g_AvgVel As Double, g_AvgRho As Double
        Dim avgP As Double, avgVel As Double, avgRho As Double
        Dim TransientChoked As Boolean


        'Check if the valve is closed 
        Select Case JctObj(jct).JCheckValve.TransientState

            ' Closed
            Case 1

                '                KEY MODELLING ASSUMPTIONS AND CONDITIONS
                'Boundary (no flow) condition used for closed check valve

                'Only adjacent 2 pipes considered on either side of junction. 
                '   Boundary(no flow) condition used in solver   


                '                PROCEDURE COMPLETE

                'If valve is closed, use the boundary (no flow) condition 
                '   Iterate at the interface / junction
                Boundary_Inline_NoFlow(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, jct)
                ' On a solver error the state test, the messages and the pipe end updates are all
                ' skipped for this step.
                If TransientSolverError Then Exit Sub

                'valve is being modelled using the self-contained transient characteristics 
                '   do opening criteria test

                JctObj(jct).JCheckValve.LastCv = 0.0
                ' State changes are tested only in the dynamic condition. Under any other
                ' SpecialCondition the valve keeps its state.
                If JctObj(jct).SpecialCondition = 0 Then

                    Dim DeltaPressureSolver As Double = JctObj(jct).JCheckValve.DeltaPressureSolver

                    ' This is the pressure at the upPipe end minus the pressure at the dnPipe end.
                    ' The valve opens only when this exceeds the solver opening pressure
                    ' difference. The new state takes effect from the next time step.
                    Dim DeltaPressure As Double = g_AvgP - avgP

                    If DeltaPressure > DeltaPressureSolver Then
                        JctObj(jct).JCheckValve.TransientState = 0
                        JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "opened"), CurrentTime)
                    End If
                End If


                ' Open
            Case 0

                '                KEY MODELLING ASSUMPTIONS AND CONDITIONS
                'Boundary(general) condition used for open check valve.


                '                SOLUTION PROCEDURE
                'Boundary(general) condition used for the valve flowrate and pressure drop (KFactor or Cv) calculations. 
                'When a solution (to the current timestep) is obtained, 
                '   then the valve closing criteria Is tested And if required the valve state changes.

                Select Case JctObj(jct).JCheckValve.LossType
                    Case 1 'k factor
                        Dim KFactor As Double = JctObj(jct).JCheckValve.LossValue(diaChangeEnum.diaInput)
                        ' K_CdA from CdASolver is passed only to the K-factor boundary; the Cv
                        ' boundary uses SteadyCV and XtSolver instead.
                        Boundary_Inline_KFactor(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct, KFactor, K_CdA, 0)
                    Case 0, 7 'CV
                        Boundary_Inline_Cv(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct, JctObj(jct).JCheckValve.SteadyCV, JctObj(jct).JCheckValve.XtSolver)
                End Select

                'Complete solution to the current timestep obtained. Now test for closing criteria and if required the valve state changes
                If TransientSolverError Then Exit Sub

                'valve is being modeled using the self-contained transient characteristics 
                '   do closing criteria test

                JctObj(jct).JCheckValve.LastCv = JctObj(jct).JCheckValve.SteadyCV

                If JctObj(jct).SpecialCondition = 0 Then

                    ' The closing velocity is scaled by its units factor before it is compared. It
                    ' is tested against the velocity at the dnPipe end, after this step's
                    ' open-valve solution.
                    Dim CloseVelocity As Double = Units_Mod.Convert_to_FPS(JctObj(jct).JCheckValve.CloseVelocityUnits) * JctObj(jct).JCheckValve.CloseVelocity
                    If avgVel < CloseVelocity Then
                        JctObj(jct).JCheckValve.TransientState = 1
                        JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "closed"), CurrentTime)
                    End If
                End If


        End Select

        'Junction calculations complete for this timestep
        If TransientSolverError Then Exit Sub


        'valve is being modelled using the self-contained transient characteristics 
        '           do sonic choking test

        If TransientChoked Then
            'valve choked 
            If JctObj(jct).TransientChoked = False Then
                ' Messages are sent only when the stored choke flag changes, never on every step.
                JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
                JctObj(jct).TransientChoked = True
            End If
        Else
            'valve not choked
            If JctObj(jct).TransientChoked = True Then
                JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
                JctObj(jct).TransientChoked = False
            End If
        End If


        'Enter calculated values into appropriate pipe cell...Upstream Pipe End
        Set_PipeParametersFromPVRho(g_AvgP, g_AvgVel, g_AvgRho, upSec, upPipe)
        'Enter calculated values into appropriate pipe cell...Downstream Pipe End
        Set_PipeParametersFromPVRho(avgP, avgVel, avgRho, dnSec, dnPipe)
        'Junction calculations complete for this timestep

    End Sub

#End Region

#Region "Compressors"
    ''' <summary>
    ''' Solves one time step for a compressor, by speed, mass flow, volumetric flow, pressure ratio
    ''' or cylinders, or under a no-flow or lossless condition. It then records speed, power and
    ''' flow, and sets the warning flags.
    ''' </summary>
    Friend Sub JctCalc_Compressor(ByVal jct As Integer, ByVal CurrentTime As Single)


        Dim pumpSpeed As Double
        Dim g_AvgP As Double, g_AvgVel As Double
        Dim g_AvgRho As Double
        Dim avgP As Double, avgVel As Double, avgRho As Double
        Dim TransientChoked As Boolean

        'Find which pipe sections are connected
        Dim upPipe As Integer, dnPipe As Integer, upSec As Integer, dnSec As Integer
        GetConnectingPipeSectionNums(jct, upPipe, upSec, dnPipe, dnSec)

        Select Case JctObj(jct).SpecialCondition

            'Dynamic condition
            Case 0

                'CALCULATE THE COMPRESSOR BEHAVIOR BASED ON
                '   1. "Speed" 
                '   2. "Mass Flow" 
                '   3. "Volumetric Flow" 
                '   4. "Pressure Ratio" or reciprocating cylinders

                Select Case JctObj(jct).JPump.PumpType

                    'Compressor Speed
                    Case 0

                        'calculate the pressure head based on the speed 
                        '   pump speed specified as fraction of nameplate speed

                        pumpSpeed = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JPump.SteadySpeed, -1, -1, False, False, False, 1, 0.0F)


                        'apply the boundary condition using the compressor curve at this speed

                        Boundary_Inline_Compressor_Curve(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct, pumpSpeed)

                    Case 2
                        'calculate the pressure head based on the mass flow
                        'apply the boundary(general) condition 

                        Dim SteadySpeed As Double = GetControlParameterValue(jct, CurrentTime, Convert.ToSingle(JctObj(jct).JPump.SteadyFlowCombinedPump), -1, -1, False, False, False, 1, 0.0F)

                        Boundary_Inline_Compressor_FixedParameter(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct, PumpCtrlTypeEnum.PumpCtrlTypeMassFlow, SteadySpeed)


                    Case 1
                        'pump Flow type
                        Dim VolumetricSteadyFlow As Double = JctObj(jct).JPump.SteadyFlowCombinedPump / JctObj(jct).JPump.OutputRhoStatic(1)
                        Dim SteadySpeed As Double = GetControlParameterValue(jct, CurrentTime, Convert.ToSingle(VolumetricSteadyFlow), -1, -1, False, False, False, 1, 0.0F)

                        Boundary_Inline_Compressor_FixedParameter(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct, PumpCtrlTypeEnum.PumpCtrlTypeVolFlow, SteadySpeed)


                    Case 6      'IsoPrsDynamic)

                        Dim SteadySpeed As Double

                        ' The fixed pressure ratio model applies only when transient behaviour is
                        ' disabled or time is zero, and no steady-state pulsation analysis is
                        ' running. Otherwise the cylinder models run, even at time zero.
                        If (ComponentData.GasTranSettings.DisableTransientJunctionBehavior OrElse CurrentTime = 0) AndAlso
                            (FORMMDI.pfaAccess <> pfaAccessEnum.pfaAccessUse OrElse
                             PFAParameters.PulsationFrequencyAnalysisMode <> pulsationFreqAnalysisModeEnum.SteadyStatePulsation) Then

                            'Transient junction behavior is disabled (or the transient is starting) and no steady state pulsation
                            '   analysis is being run. The compressor behaves as a fixed pressure ratio compressor model

                            SteadySpeed = JctObj(jct).JPump.DesignFlowHead

                            Boundary_Inline_Compressor_FixedParameter(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct, PumpCtrlTypeEnum.PumpCtrlTypePressureRatio, SteadySpeed)

                        Else
                            'Model the reciprocating compressor cylinders


                            If JctObj(jct).JPump.PD_NumHeads = 1 Then

                                'Single cylinder
                                Boundary_Inline_Compressor_Reciprocating_SingleCylinder(jct, CurrentTime)
                            Else
                                'Multiple cylinders

                                Boundary_Inline_Compressor_Reciprocating_MultiCylinder(jct, CurrentTime)

                            End If
                        End If

                End Select

            Case 1
                'No flow condition
                Boundary_Inline_NoFlow(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, jct)


            Case 2
                'Lossless condition
                Boundary_Inline_Lossless(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, TransientChoked, jct)


        End Select

        'Junction calculations complete for this timestep
        If TransientSolverError Then Exit Sub

        ' This check depends only on PumpType, not on SpecialCondition. For this type the choke
        ' test, the power and the warning flags below are always skipped. The cylinder models
        ' write the pipe ends themselves; the fixed-ratio, no-flow and lossless solutions are
        ' written here.
        If JctObj(jct).JPump.PumpType = 6 Then 'IsoPrsDynamic) Then

            'Set of variables needed to write to the figures
            JctObj(jct).JPump.LastSpeed = 1
            JctObj(jct).JPump.LastPower = 0 'LastPower is not used for this compressor model, therefore, setting it to 0
            JctObj(jct).JPump.LastPumpFlow = PipeObj(JctObj(jct).PipeIndex(2)).OutputFlowPipe

            If g_AvgRho <> 0 Then
                Set_PipeParametersFromPVRho(g_AvgP, g_AvgVel, g_AvgRho, upSec, upPipe)
                Set_PipeParametersFromPVRho(avgP, avgVel, avgRho, dnSec, dnPipe)
            End If
            Exit Sub

        End If

        '       do sonic choking test

        If TransientChoked = True Then
            'pump is choking
            If JctObj(jct).TransientChoked = False Then
                JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
                JctObj(jct).TransientChoked = True
            End If
        Else
            'pump not choked
            If JctObj(jct).TransientChoked = True Then
                JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
                JctObj(jct).TransientChoked = False
            End If
        End If

        'set new values

        'gas compressor  section 
        '       evaluate gas compressor parameters based on "flowrate" through compressor
        'Calculate and set the Pump Power
        Dim upMassFlow As Double = g_AvgRho * g_AvgVel * PipeObj(upPipe).Area(diaChangeEnum.diaSolverReduced)
        ' Stream power is mass flow times static enthalpy, converted from Btu/s to ft-lbf/s. For
        ' example, 10 lb/s at 300 Btu/lb upstream and 320 Btu/lb downstream differ by 200 Btu/s,
        ' which is about 155,600 ft-lbf/s.
        Dim upStreamPower As Double = upMassFlow * XStream_Enthalpy_Static(g_AvgP, g_AvgRho, -1.0) * Units_Mod.Convert_From_Btu_p_s("ft-lbf/s") '[ft-lbf/s]

        Dim dnMassFlow As Double = avgRho * avgVel * PipeObj(dnPipe).Area(diaChangeEnum.diaSolverReduced)
        Dim dnStreamPower As Double = dnMassFlow * XStream_Enthalpy_Static(avgP, avgRho, -1.0) * Units_Mod.Convert_From_Btu_p_s("ft-lbf/s") '[ft-lbf/s]

        Dim MechPowerChange As Double = dnStreamPower - upStreamPower '[ft-lbf/s] 
        ' With unit efficiency, the recorded power equals the change in enthalpy flux.
        Dim PumpEfficiency As Double = 1.0
        Dim pwr As Double = MechPowerChange / PumpEfficiency

        ' pumpSpeed is assigned only for the speed type. The flow types and the no-flow and
        ' lossless conditions record a speed of 0.
        JctObj(jct).JPump.LastSpeed = Convert.ToSingle(pumpSpeed)

        JctObj(jct).JPump.LastPower = Convert.ToSingle(pwr)
        JctObj(jct).JPump.LastPumpFlow = g_AvgRho * g_AvgVel * PipeObj(upPipe).Area(diaChangeEnum.diaSolverReduced)
        Set_Compressor_WarningFlags(jct, CurrentTime)

        'Enter calculated values into appropriate pipe cell...Upstream Pipe End
        Set_PipeParametersFromPVRho(g_AvgP, g_AvgVel, g_AvgRho, upSec, upPipe)

        'Enter calculated values into appropriate pipe cell...Downstream Pipe End
        Set_PipeParametersFromPVRho(avgP, avgVel, avgRho, dnSec, dnPipe)
        'Junction calculations complete for this timestep

    End Sub

    ''' <summary>
    ''' Sets sticky warning flags from the last recorded flow, speed and power. Flags are only ever
    ''' set here, never cleared.
    ''' </summary>
    Private Sub Set_Compressor_WarningFlags(ByVal jct As Integer, ByVal CurrentTime As Single)

        Dim upPipeNum As Integer, dnPipeNum As Integer, upCell As Long, dnCell As Long
        GetConnectingPipeSectionNums(jct, upPipeNum, upCell, dnPipeNum, dnCell)

        With JctObj(jct).JPump

            'TransWarnFlag_PDPumpAddedNegativeDP----------------------------
            If .PumpType = 2 Or .PumpType = 1 Then
                Dim ActualDeltaP As Double = PipeObj(dnPipeNum).PStagSecNew(dnCell) - PipeObj(upPipeNum).PStagSecNew(upCell)
                If ActualDeltaP < 0 Then .TransWarnFlag_PDPumpAddedNegativeDP = True
            End If

            'TransWarnFlag_NegativePower and "TransWarnFlag_SPCNegativeHeadRegion"----------------------------
            If .PumpType = 0 Then
                Dim ActualDeltaP As Double = PipeObj(dnPipeNum).PStagSecNew(dnCell) - PipeObj(upPipeNum).PStagSecNew(upCell)

                If .LastPower < 0 Then .TransWarnFlag_NegativePower = True

                If .TransientModel = 0 Or .TransientModel = 1 Then
                    'Flag if the pump is transferring power but is pumping backwards
                    If .LastPumpFlow < 0 AndAlso .LastSpeed <> 0 Then .TransWarnFlag_StandPumpCurveReverseFlow = True

                    'TransWarnFlag_SPCEndOfCurveExceeded----------------------------
                    If .TransWarnFlag_SPCEndOfCurveExceeded = False Then
                        Dim FlowAtRO As Single = GetRunoutFlow(jct, .LastSpeed)
                        ' A zero runout flow means there is no limit to test against. The time,
                        ' flow and speed are recorded only the first time the limit is exceeded.
                        If .LastPumpFlow > FlowAtRO And FlowAtRO <> 0 Then
                            .TransWarnFlag_SPCEndOfCurveExceeded = True
                            .TransWarnFlag_SPCEndofCurveExceededTime = CurrentTime
                            .TransWarnFlag_SPCEndofCurveExceededValue = FlowAtRO
                            .TransWarnFlag_SPCEndofCurveExceededSpeed = .LastSpeed
                        End If
                    End If

                    'Has the pump operated in its negative head regime with significant speed (speed greater than 0)
                    If Not .TransWarnFlag_SPCNegativeHeadRegion Then

                        Dim FlowAtRO As Single = GetRunoutFlow(jct, .LastSpeed)

                        ' The negative head check needs a positive speed. It writes its time, flow
                        ' and speed into the end-of-curve fields, overwriting any earlier
                        ' end-of-curve record.
                        If .LastSpeed > 0 Then
                            If CompressorDP(jct, .LastPumpFlow, False, .LastSpeed, True, False, -1.0F) < 0 Then
                                .TransWarnFlag_SPCNegativeHeadRegion = True
                                .TransWarnFlag_SPCEndofCurveExceededTime = CurrentTime
                                .TransWarnFlag_SPCEndofCurveExceededValue = FlowAtRO
                                .TransWarnFlag_SPCEndofCurveExceededSpeed = .LastSpeed
                            End If
                        End If
                    End If
                End If

            End If

        End With

    End Sub

#End Region

#Region "Control Valves"

#Region "JctCalc"

    ''' <summary>
    ''' Solves one time step for a control valve. A controlling valve's inflow velocity is found by
    ''' Brent so that the controlled parameter meets its set point. The resulting Cv or K is clamped
    ''' to fully open, and the ends are re-solved when needed.
    ''' </summary>
    Friend Sub JctCalc_ControlValve(ByVal jct As Integer, ByVal CurrentTime As Single)


        ' Inline sign conventions and flow reversal at junctions / elxsec cells with multiple connecting pipes
        '   Connecting pipe_sec (cell) with the lowest pipe numbering (& lowest cell number) is the reference pipe_sec (cell).
        '   Positive flow is in the direction "upstream to downstream" of reference pipe_sec (cell) 
        '   Negative flow is in the direction "downstream to upstream" of reference pipe_sec (cell)


        '                   KEY MODELLING ASSUMPTIONS
        'Valve model parameter states are fixed at the start of each time step

        '                   SOLUTION PROCEDURE
        'IF VALVE "CONTROLLING", the velocity into the valve is iterated (Brent) until the
        '   controlled parameter matches its set point.
        'IF VALVE "FULLY OPEN" OR "FULLY CLOSED", the conditions from the ideal valve state are used.


        'Find which pipe sections are connected
        Dim upPipe As Integer, dnPipe As Integer, upSec As Integer, dnSec As Integer
        GetConnectingPipeSectionNums(jct, upPipe, upSec, dnPipe, dnSec)

        ' The inflow state decides which connecting cell is the inflow (iPipeNum) and which is the
        ' outflow (iPipeNumR). No-flow is handled like positive reference flow.
        Dim InlineFlowState As InlineFlowStateEnum = Get_InlineFlowState(jct)

        'Note these are local variables. They represent either the refpipe values or the nonrefpipe values.
        '   They DO NOT store the ACTUAL REFERENCEPIPE VALUES. Do not confuse the two.
        'Get the connecting pipe numbers
        Dim iPipeNum As Integer, iCellNum As Integer
        Dim iPipeNumR As Integer, iCellNumR As Integer

        Select Case InlineFlowState
            Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                iPipeNum = upPipe
                iCellNum = upSec
                iPipeNumR = dnPipe
                iCellNumR = dnSec

            Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                iPipeNum = dnPipe
                iCellNum = dnSec
                iPipeNumR = upPipe
                iCellNumR = upSec

        End Select

        'Get the compatibility constants from the inflow pipe cell
        Dim c1u As Double, c2u As Double, cbu As Double, cfu As Double
        Get_CompatibilityConstants(c1u, c2u, cbu, cfu, iCellNum, iPipeNum)

        'Get the compatibility constants from the outflow pipe cell
        Dim c1d As Double, c2d As Double, cbd As Double, cfd As Double
        Get_CompatibilityConstants(c1d, c2d, cbd, cfd, iCellNumR, iPipeNumR)

        'Pressure, velocity and density at the pipe ends either side of the valve
        Dim g_AvgP As Double, g_AvgVel As Double, g_AvgRho As Double
        Dim avgP As Double, avgVel As Double, avgRho As Double

        'Pressure, velocity and density upstream and downstream of the valve in the direction of flow
        Dim upPressure As Double, upVel As Double, upRho As Double
        Dim dnPressure As Double, dnVel As Double, dnRho As Double
        Dim massFlow As Double
        Dim TransientChoked As Boolean


        'VALVE STATE (CONTROLLING / FULLY OPEN / FULLY CLOSED / RATE LIMITED)

        Dim ValveState As ControlValveStateEnum = Get_ControlValveIdealState(g_AvgP, g_AvgVel, g_AvgRho, avgP, avgVel, avgRho, jct, CurrentTime)

        Select Case ValveState
            Case ControlValveStateEnum.FullyClosed, ControlValveStateEnum.FullyOpen
                ' (valve fully open or fully closed)
                ' Use the conditions from the ideal valve state.

                Select Case InlineFlowState
                    Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                        upPressure = g_AvgP
                        upRho = g_AvgRho
                        upVel = g_AvgVel
                        dnPressure = avgP
                        dnRho = avgRho
                        dnVel = avgVel
                    Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                        upPressure = avgP
                        upRho = avgRho
                        upVel = avgVel
                        dnPressure = g_AvgP
                        dnRho = g_AvgRho
                        dnVel = g_AvgVel
                End Select

            Case ControlValveStateEnum.Controlling
                ' IF CONTROLVALVE "CONTROLLING", iterate the velocity into the valve until the controlled
                '   parameter matches its set point.

                With JctObj(jct).JControlValve

                    'Get the set point of the controlled parameter
                    Dim ControlSetPoint As Double
                    Select Case .ValveType
                        Case 0, 1, 3
                            ControlSetPoint = GetControlParameterValue(jct, CurrentTime, .PressureControlSolver, -1, -1, False, False, False, 1, 0.0F)
                        Case 2
                            Select Case JctObj(jct).JControlValve.ControlType
                                Case 1
                                    ControlSetPoint = GetControlParameterValue(jct, CurrentTime, .FlowControlSolver, -1, -1, False, False, False, 1, 0.0F)
                                Case 0
                                    ControlSetPoint = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JControlValve(diaChangeEnum.diaSolver), -1, -1, False, False, False, 1, 0.0F)
                            End Select
                    End Select

                    'Bounds of the velocity into the valve. The velocity at which the inflow pressure is zero is one of the bounds.
                    Dim minVelocity As Double
                    Dim maxVelocity As Double

                    Select Case InlineFlowState
                        Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                            minVelocity = 0
                            ' The inflow pressure follows the compatibility line upPressure = c1u
                            ' + c2u * upVel, so it reaches zero at upVel = -c1u / c2u. That
                            ' velocity is the far bound of the search, and the valve inlet is the
                            ' near bound. For example, c1u = 100 and c2u = -0.2 give a bound of
                            ' 500. In the negative states the same bound becomes the lower limit.
                            maxVelocity = -c1u / c2u

                        Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                            minVelocity = -c1u / c2u
                            maxVelocity = 0

                    End Select

                    ' The search starts from the inflow cell's old velocity. The gammas come from
                    ' the fixed upPipe and dnPipe ends, not from the inflow and outflow roles.
                    Dim vu_old As Double = PipeObj(iPipeNum).VelSecOld(iCellNum)
                    Dim gammaUp_old As Double = PipeObj(upPipe).GammaSecOld(upSec)
                    Dim gammadn_old As Double = PipeObj(dnPipe).GammaSecOld(dnSec)

                    'Initial iteration parameters
                    Dim pInitialGuess As Double = 10
                    Dim pInitialGuessChange As Double = 0.1
                    Dim myBrent As New Brent(vu_old, pInitialGuessChange, pInitialGuess, minVelocity, maxVelocity, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.ControlValveParam_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0)

                    Dim pressureValveEquation As Double
                    Dim err As RootFinderErrorEnum
                    Do

                        upVel = myBrent.GetNextEvaluation(False)

                        Try

                            'Inflow pressure from the compatibility equation
                            upPressure = c1u + c2u * upVel

                            Dim StaticEnthalpy As Double
                            Dim Therm_energy_STAG_new As Double
                            ' In the reversal states, density comes from pressure and the old
                            ' stagnation enthalpy of the outflow cell, not from the inflow cell's
                            ' linear density relation. Either way the stagnation enthalpy is held
                            ' across the valve and handed to the outflow side.
                            If InlineFlowState = InlineFlowStateEnum.RefPositive_Reversal Or InlineFlowState = InlineFlowStateEnum.RefNegative_Reversal Then
                                Dim RefEnthalpyStagOld As Double = PipeObj(iPipeNumR).EnthalpyStagSecOld(iCellNumR)
                                StaticEnthalpy = StaticEnthalpy_From_StagEnthalpy(RefEnthalpyStagOld, upVel)
                                Therm_energy_STAG_new = RefEnthalpyStagOld
                                upRho = XStream_Density_Static(upPressure, -1.0, StaticEnthalpy)
                            Else
                                upRho = cbu + cfu * upPressure
                                StaticEnthalpy = XStream_Enthalpy_Static(upPressure, upRho, -1.0)
                                Therm_energy_STAG_new = StagEnthalpy_From_StaticEnthalpy(StaticEnthalpy, upVel) '[Btu/lb.]
                            End If

                            massFlow = upRho * upVel * PipeObj(iPipeNum).Area(diaChangeEnum.diaSolverReduced)

                            ' The outflow end is solved for the same mass flow and stagnation
                            ' enthalpy. Mass flow therefore balances across the valve at every
                            ' trial velocity.
                            Call Boundary_Known_MassFlow(dnPressure, dnVel, dnRho, TransientChoked, iCellNumR, iPipeNumR, massFlow, StatePropertyTypeEnum.hStag, Therm_energy_STAG_new, 0)


                            ' A trial velocity whose mass flow the outflow side cannot take is
                            ' marked as errored, and the error flag is cleared. This way one bad
                            ' guess does not abort the time step, and Brent picks another point.
                            If TransientSolverError Then
                                'can not find the outflow state for this mass flow.  
                                'Discard this evaluation and try the next one
                                TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS
                                myBrent.AddErroredEvaluation(upVel)
                                Continue Do

                            End If

                            Select Case .ValveType
                                Case 0 '"Downstream pressure"
                                    ' Here "downstream" means the dnPipe side in the reference
                                    ' orientation. With positive flow that side is the outflow,
                                    ' and with negative flow it is the inflow (upPressure). So the
                                    ' controlled pressure always stays on the same physical pipe
                                    ' end, whatever the flow direction.
                                    Select Case InlineFlowState
                                        Case InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                                            Select Case .Stagnation
                                                Case 1  '"total"
                                                    pressureValveEquation = dnPressure
                                                ' For the static option, the computed static
                                                ' pressure is raised to stagnation with the
                                                ' isentropic relation. The Mach number uses a speed
                                                ' of sound built from the old gamma, which stays
                                                ' fixed for the whole iteration.
                                                Case 0 ' "static"
                                                    ' Add velocity of sound
                                                    Dim sonicVelocity As Double = System.Math.Sqrt(gammadn_old * dnPressure * 32.17404 / (dnRho * 0.0069444438888889))

                                                    ' Static to Stagnation Pressure
                                                    pressureValveEquation = StagPressure_From_StaticPressure_Isentropic(dnPressure, dnVel / sonicVelocity, gammadn_old)

                                            End Select

                                        Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                                            Select Case .Stagnation
                                                Case 1 '"total"
                                                    pressureValveEquation = upPressure

                                                Case 0 '"static"
                                                    ' Add velocity of sound
                                                    Dim sonicVelocity As Double = System.Math.Sqrt(gammadn_old * upPressure * 32.17404 / (upRho * 0.0069444438888889))

                                                    ' Static to stagnation pressures
                                                    pressureValveEquation = StagPressure_From_StaticPressure_Isentropic(upPressure, upVel / sonicVelocity, gammadn_old)

                                            End Select

                                    End Select

                                Case 1 '"Upstream pressure"
                                    ' As with downstream control, "upstream" is the upPipe side in
                                    ' the reference orientation. With negative flow that side is
                                    ' the outflow, so dnPressure is the value compared with the
                                    ' set point.
                                    Select Case InlineFlowState
                                        Case InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                                            Select Case .Stagnation
                                                Case 1  '"total"
                                                    pressureValveEquation = upPressure
                                                Case 0 '"static"
                                                    ' Add velocity of sound
                                                    Dim sonicVelocity As Double = System.Math.Sqrt(gammaUp_old * upPressure * 32.17404 / (upRho * 0.0069444438888889))

                                                    ' Static to Stagnation Pressures
                                                    pressureValveEquation = StagPressure_From_StaticPressure_Isentropic(upPressure, upVel / sonicVelocity, gammaUp_old)

                                            End Select

                                        Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                                            Select Case .Stagnation
                                                Case 1 '"total"
                                                    pressureValveEquation = dnPressure

                                                Case 0 '"static"
                                                    ' Add velocity of sound
                                                    Dim sonicVelocity As Double = System.Math.Sqrt(gammaUp_old * dnPressure * 32.17404 / (dnRho * 0.0069444438888889))

                                                    ' Static to stagnation pressures
                                                    pressureValveEquation = StagPressure_From_StaticPressure_Isentropic(dnPressure, dnVel / sonicVelocity, gammaUp_old)

                                            End Select

                                    End Select

                                Case 2 '"Flow"
                                    Select Case .ControlType
                                        Case 1 'mass flow
                                            pressureValveEquation = upRho * upVel * PipeObj(iPipeNum).Area(diaChangeEnum.diaSolverReduced)
                                        Case 0 'volumetric flow
                                            pressureValveEquation = upVel * PipeObj(iPipeNum).Area(diaChangeEnum.diaSolverReduced)
                                    End Select

                                ' Both values are taken in the direction of flow, so the drop is
                                ' positive for either flow direction.
                                Case 3 '"Pressure drop"
                                    pressureValveEquation = upPressure - dnPressure

                            End Select


                            'Compare the controlled parameter with its set point
                            Dim pressureValveError As Double = pressureValveEquation - ControlSetPoint

                            myBrent.AddEvaluation(upVel, pressureValveError)

                        Catch ex As Exception

                            ' Any exception from the property routines also only discards this
                            ' trial point.
                            myBrent.AddErroredEvaluation(upVel)

                        End Try

                    Loop Until myBrent.IterationComplete(err)
                    ' When Brent fails to converge, the step stops here. The pipe ends, LastCv and
                    ' LastState are then left unwritten for this junction.
                    If err <> RootFinderErrorEnum.NoError Then
                        ComponentData.GasTranSettings.GasTranDebug_AddMessage("Control Valve Convergence failure", jct, -1, True, False)
                        TransientSolverError = SolveMod.SolverErrorEnum.GASTRAN_CONTROLVALVE_CONVERGENCE
                        Exit Sub

                    End If

                End With

        End Select

        'Complete solution to the current timestep obtained.
        'IF control valve "fully open" OR "fully closed" THEN same boundary condition type used
        Dim FoundOpenCv As Boolean = False
        Dim KValvePresentEnd As Boolean = False

        '' IF VALVE "FULLY CLOSED", MAXIMUM POSSIBLE CV IS ZERO.
        Dim newCV As Double
        Dim newLossCoeff As Double

        Select Case ValveState

            'CONTROL VALVE "FULLY OPEN"
            Case ControlValveStateEnum.FullyOpen
                'Use the fully open flow coefficient or loss
                newCV = JctObj(jct).JControlValve.FullyOpenCV
                newLossCoeff = JctObj(jct).JControlValve.FullOpenLoss

                If JctObj(jct).JControlValve.LossType = 1 Then
                    If newLossCoeff <> 0 Then KValvePresentEnd = True
                Else
                    If newCV <> -1 Then
                        FoundOpenCv = True
                    End If

                End If

            Case ControlValveStateEnum.FullyClosed
                newCV = 0
                newLossCoeff = -1

            Case ControlValveStateEnum.Controlling

                'Get the control valve's cv from the successfully iterated mass flow
                newCV = Get_ControlValveCvFromFlow(upPressure, upRho, massFlow, dnPressure, iPipeNum, iCellNum, jct)


                Select Case JctObj(jct).JControlValve.LossType
                    Case 1 'Kfac
                        Dim upGamma As Double = PipeObj(iPipeNum).GammaSecOld(iCellNum)

                        ' This is the speed of sound sqrt(gamma * P * gc / rho), with P in psi
                        ' scaled by 144 to lbf/ft2. For example, gamma = 1.4, P = 100 and rho =
                        ' 0.5 give sqrt(1.4 * 100 * 32.174 * 144 / 0.5), which is about 1139 ft/s.
                        Dim cup As Double = System.Math.Sqrt(upGamma * upPressure * 32.17404 / (upRho * 0.0069444438888889)) '[ft/s]
                        Dim MuValveUp As Double = upVel / cup ' Mach number upstream

                        Dim ptp_CmpValveUpstream As Double = StagPressure_From_StaticPressure_Isentropic(upPressure, MuValveUp, upGamma) ' psi total Upstream.
                        Dim dnGamma As Double = PipeObj(iPipeNumR).GammaSecOld(iCellNumR)

                        Dim cdn As Double = System.Math.Sqrt(dnGamma * dnPressure * 32.17404 / (dnRho * 0.0069444438888889)) '[ft/s]
                        Dim MuValveDn As Double = dnVel / cdn ' Mach number downstream
                        Dim ptp_CmpValveDownstream As Double = StagPressure_From_StaticPressure_Isentropic(dnPressure, MuValveDn, dnGamma) ' psi total Downstream.

                        ' This is the loss coefficient implied by the converged state: K = 2 *
                        ' dPtotal * gc / (rho * v^2). The 1/144 factor turns psi into lbf/ft2. For
                        ' example, a 5 psi total pressure drop with rho = 0.5 and v = 100 gives 2
                        ' * 5 * 32.174 * 144 / (0.5 * 10000), which is about 9.27. A zero inflow
                        ' velocity makes this a division by zero.
                        newLossCoeff = 2 * (ptp_CmpValveUpstream - ptp_CmpValveDownstream) * 32.17404 / (upRho * upVel ^ 2 * 0.0069444438888889)

                        ' An implied K below the fully open loss means the set point cannot be
                        ' reached. The loss is clamped to the fully open value, the valve is
                        ' treated as fully open, and KValvePresentEnd forces a re-solve with that
                        ' K.
                        If newLossCoeff < JctObj(jct).JControlValve.FullOpenLoss Then
                            KValvePresentEnd = True
                            newLossCoeff = JctObj(jct).JControlValve.FullOpenLoss
                            newCV = Get_ControlValveCvFromFlow(upPressure, upRho, massFlow, dnPressure, iPipeNum, iCellNum, jct)
                            ValveState = ControlValveStateEnum.FullyOpen
                        End If

                    Case -1
                    Case Else
                        'The valve can not open further than fully open
                        If newCV > JctObj(jct).JControlValve.FullyOpenCV Then
                            FoundOpenCv = True
                            newCV = JctObj(jct).JControlValve.FullyOpenCV
                            ValveState = ControlValveStateEnum.FullyOpen
                        End If

                End Select


        End Select

        Dim newXT As Double
        If JctObj(jct).JControlValve.LossType = 1 Then
            ' For the K-factor loss type, XT is a fixed 0.6 rather than being derived from a Cv.
            newXT = 0.6
        Else
            newXT = Get_ControlValveXTFromCv(newCV, jct)
        End If


        'Flow coefficient change limiter
        Dim RateChanged As Boolean = False
        Dim OldCv As Double = JctObj(jct).JControlValve.LastCv
        Dim CvChangeLimit As Double = 1
        Dim finalCV As Double
        Dim finalXT As Double

        'Check if the CV change exceeds CvChangeLimit.  If it does, limit the Cv and change the 
        'Control Valve state
        If RateChanged AndAlso Math.Abs(newCV - OldCv) > CvChangeLimit Then
            FoundOpenCv = True
            ValveState = ControlValveStateEnum.RateLimited

            'Change the Control Valve Cv and xt if they have exceeded the rate of change
            If newCV > OldCv Then
                'Rate is going up too fast, hence, reduce it
                finalCV = OldCv + CvChangeLimit
            Else
                finalCV = OldCv - CvChangeLimit
            End If
            finalXT = Get_ControlValveXTFromCv(finalCV, jct)
        Else
            finalCV = newCV
            finalXT = newXT
        End If

        'Check for choked flow using XT
        Dim FoundXT As Boolean

        If ValveState <> ControlValveStateEnum.FullyClosed AndAlso finalXT >= 0 Then
            'The flow is choked when the pressure drop ratio across the valve exceeds XT
            'This is based on the equations in the 2nd half of Page D-54, Crane

            Dim pressureDropRatio As Double = (upPressure - dnPressure) / upPressure

            ' For example, 100 psi upstream and 40 psi downstream give a ratio of 0.6. With XT =
            ' 0.5 this counts as choked. A closed valve and a negative XT skip this test.
            If pressureDropRatio > finalXT Then FoundXT = True

        End If

        'redo calculations if a new flow coefficient or loss was found
        If FoundOpenCv Then

            'A new flow coefficient is available.  The solver calculations must be based on this

            Select Case InlineFlowState
                Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                    Boundary_Inline_Cv(upPressure, upVel, upRho, dnPressure, dnVel, dnRho, TransientChoked, jct, finalCV, finalXT)

                Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                    Boundary_Inline_Cv(dnPressure, dnVel, dnRho, upPressure, upVel, upRho, TransientChoked, jct, finalCV, finalXT)

            End Select

        ElseIf KValvePresentEnd Then

            'A new Kfactor loss value is available

            Select Case InlineFlowState
                Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                    Boundary_Inline_KFactor(upPressure, upVel, upRho, dnPressure, dnVel, dnRho, TransientChoked, jct, newLossCoeff, 0, 0)

                Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                    Boundary_Inline_KFactor(dnPressure, dnVel, dnRho, upPressure, upVel, upRho, TransientChoked, jct, newLossCoeff, 0, 0)

            End Select

        End If

        'Junction calculations complete for this timestep
        If TransientSolverError Then Exit Sub

        '       VALVE SONIC CHOKING TEST
        Dim chokeStat As Boolean
        Boundary_Inline_Check_Sonic(upPressure, upVel, upRho, dnPressure, dnVel, dnRho, chokeStat, InlineFlowState, jct, ComponentData.GasTranSettings.MachChoke, 0, False)
        'Do sonic choking test.
        If TransientSolverError Then Exit Sub

        ' When the sonic test reports choking, Cv and XT are recomputed from the mass flow of the
        ' choked inflow state, so the stored values reflect the choked state.
        If chokeStat Then

            'update to the most choked condition available
            massFlow = upRho * upVel * PipeObj(iPipeNum).Area(diaChangeEnum.diaSolverReduced)
            finalCV = Get_ControlValveCvFromFlow(upPressure, upRho, massFlow, dnPressure, iPipeNum, iCellNum, jct)
            finalXT = Get_ControlValveXTFromCv(finalCV, jct)
        End If

        'Report a change of the valve state
        If JctObj(jct).JControlValve.LastState <> ValveState Then
            Select Case ValveState
                Case ControlValveStateEnum.FullyClosed, ControlValveStateEnum.FullyOpen
                    JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "could not maintain control"), CurrentTime)
                Case ControlValveStateEnum.Controlling
                    JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "regained control"), CurrentTime)
                Case ControlValveStateEnum.RateLimited
                    JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became rate-limited"), CurrentTime)
            End Select
        End If

        'Detect whether valve is choking
        If chokeStat Or FoundXT Or TransientChoked Then

            'valve is choked 
            If JctObj(jct).TransientChoked = False Then

                JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
                JctObj(jct).TransientChoked = True
            End If

        Else

            'valve not choking
            If JctObj(jct).TransientChoked = True Then

                JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
                JctObj(jct).TransientChoked = False
            End If

        End If

        ' The flow-direction values are mapped back to the reference upPipe and dnPipe ends before
        ' they are stored.
        Select Case InlineFlowState
            Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                g_AvgP = upPressure
                g_AvgRho = upRho
                g_AvgVel = upVel
                avgP = dnPressure
                avgRho = dnRho
                avgVel = dnVel

            Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                avgP = upPressure
                avgRho = upRho
                avgVel = upVel
                g_AvgP = dnPressure
                g_AvgRho = dnRho
                g_AvgVel = dnVel

        End Select

        'Used to output the corrected cv
        JctObj(jct).JControlValve.LastCv = Convert.ToSingle(finalCV)
        JctObj(jct).JControlValve.LastXT = Convert.ToSingle(finalXT)
        'Always update to the specific control valve state at the end of the time step.
        JctObj(jct).JControlValve.LastState = ValveState

        'Enter calculated values into appropriate pipe cell...Upstream Pipe End
        Set_PipeParametersFromPVRho(g_AvgP, g_AvgVel, g_AvgRho, upSec, upPipe)
        'Enter calculated values into appropriate pipe cell...Downstream Pipe End
        Set_PipeParametersFromPVRho(avgP, avgVel, avgRho, dnSec, dnPipe)
        'Junction calculations complete for this timestep
    End Sub

#End Region

#End Region

End Module
