' Advances the gas transient solution by one step at relief valve, screen, valve and venturi
' junctions and at interior pipe sections, writing each result to the pipe sections through
' Set_PipeParametersFromPVRho. Each junction routine finds its connecting pipe sections, picks a
' boundary solver from the component's loss type, then compares the returned choked flag with the
' junction's TransientChoked so that an event message is logged only when choking starts or ends.
' Boundary_Exit_Cd and Boundary_Exit_CdA each drive a Brent root finder over trial pipe
' velocities, bounded by grid speed and by the pressure compatibility line, until the pipe mass
' flow or sonic area matches the exit restriction. The shared TransientSolverError is checked
' after the solver calls, and each junction routine returns before writing any pipe once it is
' set; the two exit solvers set it themselves when their root finder fails.
Partial Module SolverGasTransCalc

#Region "Junction Control Types"
    '********************************************************************************************
    '******************** Junction Control Types ************************************************
    '********************************************************************************************

#Region "Main Controller"
    ''' <summary>
    ''' Solves the single pipe end at a relief valve. TransientState 1 holds the valve shut and only
    ''' tests the crack pressure; TransientState 0 discharges to the valve's back pressure and
    ''' temperature. The junction's CdA from CdASolver caps the flow in both loss types: when the
    ''' pipe state would need more sonic area than CdA, the result is replaced by a CdA exit
    ''' solution and reported as choked.
    ''' </summary>
    Friend Sub JctCalc_ReliefValve(ByVal jct As Integer, ByVal CurrentTime As Single)
        Dim CdA As Double 'KnownMassFlow of junction considered non-area change (what is known about the junction)
        '                     NOTE - component can set to known sonic model to allow sonic passage
        '                     for junction solver when non-sonic, all area change exists
        'these must be typed from junction 1 to junction 2
        Dim PipeNum1 As Integer
        Dim SectionNum1 As Integer
        Dim InternalPStat As Double
        Dim InternalVel As Double
        Dim InternalRhoStat As Double
        Dim InternalIsChoked As Boolean
        Dim KnownFlowError As Boolean
        Dim BackPressure As Double
        Dim BackTemperature As Double

        ' This CdA is the sonic limit for both open-valve loss types; a value of zero turns off
        ' the sonic-area check in the KFactor branch.
        CdA = JctObj(jct).CdASolver(False)

        Dim MarchingCrackPressure As Double
        Dim EventMsg As String

        ' Only the first pipe and section are requested, because the relief valve is a one-sided
        ' exit boundary.
        SolverGasTransLoop.GetConnectingPipeSectionNums(jct, PipeNum1, SectionNum1, , )

        Select Case JctObj(jct).JReliefValve.TransientState
            Case 1 'closed, solve for PipeStat_1 to open
                ' Zero known mass flow treats the closed valve as a wall, with the static
                ' temperature taken from the previous step, and yields the pipe pressure that is
                ' compared with the crack pressure.
                Boundary_Known_MassFlow(InternalPStat, InternalVel, InternalRhoStat, KnownFlowError, SectionNum1, PipeNum1, 0.0, StatePropertyTypeEnum.TStat, PipeObj(PipeNum1).TStaticSecOld(SectionNum1), 0.0)
                If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                ' The crack test runs only when SpecialCondition is zero; any other value keeps
                ' the valve in state 1 however high the pressure rises.
                If JctObj(jct).SpecialCondition = 0 Then
                    MarchingCrackPressure = JctObj(jct).JReliefValve.CrackPressureSolver
                    If InternalPStat > MarchingCrackPressure Then
                        ' The state change takes effect at the next call, so on the step the valve
                        ' opens the pipe still receives the closed-wall solution computed above.
                        JctObj(jct).JReliefValve.TransientState = 0
                        EventMsg = solver3.BuildEventMessage(jct, CurrentTime, "opened")
                        JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                    End If
                End If
            Case 0 'open, solve for MassFlow
                BackPressure = JctObj(jct).JReliefValve.BackPressureSolver
                ' The exit temperature is converted from its stored units to deg. R before it is
                ' handed to the boundary solvers as the back temperature.
                BackTemperature = Units_Mod.ConvertTemperature(JctObj(jct).JReliefValve.ExitTemperature, JctObj(jct).JReliefValve.ExitTemperatureUnits, "deg. R")
                Select Case JctObj(jct).JReliefValve.LossType
                    Case LossTypeEnum.KFactor
                        Dim K As Double = JctObj(jct).JReliefValve.LossValue(diaChangeEnum.diaInput)
                        ' The same K is passed for both flow directions, so reverse flow through
                        ' the valve sees the same loss as forward flow.
                        Boundary_Known_StagnationPT(InternalPStat, InternalVel, InternalRhoStat, InternalIsChoked, SectionNum1, PipeNum1, BackPressure, BackTemperature, K, K)
                        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                        ' The sign of the solved velocity selects which sonic-area form is used to
                        ' test the result against CdA.
                        If InternalVel > 0.0 Then
                            'subsonic or choked flow
                            If CdA <> 0 Then
                                ' The sonic area is evaluated from the pipe-side static state,
                                ' with gamma taken from that same state; if it exceeds CdA, the K
                                ' factor solution would pass more flow than the junction allows,
                                ' so the boundary is re-solved with CdA alone.
                                Dim AreaData As Double = Xstream_SonicArea(InternalPStat, InternalVel, InternalRhoStat, XStream_Gamma(InternalPStat, InternalRhoStat), PipeObj(PipeNum1).Area(diaChangeEnum.diaSolverReduced))
                                If AreaData > CdA Then
                                    InternalIsChoked = True 'show it as choked because the junction can not allow the total flow through
                                    'ALSO, DO NOT SET OBJECT "CHOKED" since the flow does not occur at the object location
                                    Boundary_Exit_CdA(InternalPStat, InternalVel, InternalRhoStat, jct, CdA, BackPressure, BackTemperature)
                                End If
                            End If
                        Else
                            If CdA <> 0 Then
                                ' For non-positive velocity, this form is given the mass flow
                                ' (density × velocity × reduced pipe area) together with the back
                                ' pressure and temperature, rather than the pipe-side static
                                ' state.
                                Dim AreaData As Double = Xstream_SonicArea(InternalRhoStat * InternalVel * PipeObj(PipeNum1).Area(diaChangeEnum.diaSolverReduced), BackPressure, BackTemperature, PipeObj(PipeNum1).Area(diaChangeEnum.diaSolverReduced))
                                If AreaData > CdA Then
                                    InternalIsChoked = True 'show it as choked because the junction can not allow the total flow through
                                    'ALSO, DO NOT SET OBJECT "CHOKED" since the flow does not occur at the object location
                                    Boundary_Exit_CdA(InternalPStat, InternalVel, InternalRhoStat, jct, CdA, BackPressure, BackTemperature)
                                End If
                            End If
                        End If
                    Case LossTypeEnum.CdA
                        With JctObj(jct).JReliefValve
                            ' The Cd loss value times FlowAreaSolver is the subsonic CdA and the
                            ' junction CdA is the sonic limit; Boundary_Exit_Cd sets
                            ' InternalIsChoked itself.
                            Boundary_Exit_Cd(InternalPStat, InternalVel, InternalRhoStat, InternalIsChoked, jct, .LossValue(diaChangeEnum.diaInput) * .FlowAreaSolver, BackPressure, BackTemperature, CdA)
                        End With
                End Select

                ' An equivalent Cv is derived from the solved state and mass flow; the previous
                ' LastCv is passed in along with them.
                JctObj(jct).JReliefValve.LastCv = Convert.ToSingle(Get_GenericCvFromFlow(InternalPStat, InternalRhoStat, InternalRhoStat * InternalVel * PipeObj(PipeNum1).Area(diaChangeEnum.diaSolverReduced), BackPressure,
                                                                                PipeNum1, SectionNum1, jct, JctObj(jct).JReliefValve.LastCv))

        End Select
        ' The choked block runs for both states, so a closed valve (whose choked flag stays False)
        ' clears an earlier choked status and logs "lost sonic choking".
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
        ' TransientChoked holds the status from earlier steps; a message is written only when the
        ' new flag differs, so a junction that stays choked logs once.
        If InternalIsChoked Then
            If JctObj(jct).TransientChoked = False Then
                EventMsg = solver3.BuildEventMessage(jct, CurrentTime, "became sonically choked")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = True
            End If
        Else
            If JctObj(jct).TransientChoked = True Then
                EventMsg = solver3.BuildEventMessage(jct, CurrentTime, "lost sonic choking")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = False
            End If
        End If

        ' Only the upstream section is written; the valve's exit side has no pipe.
        Set_PipeParametersFromPVRho(InternalPStat, InternalVel, InternalRhoStat, SectionNum1, PipeNum1)
    End Sub
    ''' <summary>
    ''' Solves an inline screen between two pipe sections. The K factor loss also receives the
    ''' junction CdA as a sonic limit, while the general pressure loss form receives only CdA. The
    ''' choked flag is then reconciled with TransientChoked, and both sections are written.
    ''' </summary>
    Friend Sub JctCalc_Screen(ByVal jct As Integer, ByVal CurrentTime As Single)
        Dim CdA As Single 'KnownMassFlow of junction considered non-area change (what is known about the junction)
        '                     NOTE - component can set to known sonic model to allow sonic passage
        '                     for junction solver when non-sonic, all area change exists
        'these must be typed from junction 1 to junction 2
        Dim PipeNum1 As Integer
        Dim SectionNum1 As Integer
        Dim PipeNum2 As Integer
        Dim SectionNum2 As Integer
        Dim InternalPStat_1 As Double, InternalPStat_2 As Double
        Dim InternalVel_1 As Double, InternalVel_2 As Double
        Dim InternalRhoStat_1 As Double, InternalRhoStat_2 As Double
        Dim InternalIsChoked As Boolean

        ' CdA is held as Single here, so the value from CdASolver is narrowed before it reaches
        ' the inline solvers.
        CdA = JctObj(jct).CdASolver(False)

        SolverGasTransLoop.GetConnectingPipeSectionNums(jct, PipeNum1, SectionNum1, PipeNum2, SectionNum2)

        ' Only KFactor and GeneralPressureLoss are handled; with any other loss type no solver
        ' runs and both sections are written with the locals' default zero values.
        Select Case JctObj(jct).JScreen.LossType
            Case LossTypeEnum.KFactor
                Boundary_Inline_KFactor(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                        InternalPStat_2, InternalVel_2, InternalRhoStat_2, InternalIsChoked,
                                        jct, JctObj(jct).JScreen.LossValue(diaChangeEnum.diaInput), CdA, 0.0)
            Case LossTypeEnum.GeneralPressureLoss
                Boundary_Inline_GeneralPressureLoss(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                        InternalPStat_2, InternalVel_2, InternalRhoStat_2, InternalIsChoked,
                                        jct, CdA)
        End Select
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        If InternalIsChoked Then
            If JctObj(jct).TransientChoked = False Then
                Dim EventMsg As String = solver3.BuildEventMessage(jct, CurrentTime, "became sonically choked")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = True
            End If
        Else
            If JctObj(jct).TransientChoked = True Then
                Dim EventMsg As String = solver3.BuildEventMessage(jct, CurrentTime, "lost sonic choking")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = False
            End If
        End If

        ' Both sides are written only after the error check, so a failed solve leaves both pipe
        ' sections unchanged.
        Set_PipeParametersFromPVRho(InternalPStat_1, InternalVel_1, InternalRhoStat_1, SectionNum1, PipeNum1)
        Set_PipeParametersFromPVRho(InternalPStat_2, InternalVel_2, InternalRhoStat_2, SectionNum2, PipeNum2)

    End Sub
    ''' <summary>
    ''' Solves a valve junction, either inline between two pipes or vented to a back pressure. Cv
    ''' and Kv inputs are both reduced to a Cv and an XT, taken from a control parameter either
    ''' directly or through an open-percent table, and then passed to a Cv solver. A K factor input
    ''' uses a known static-state exit or an inline K factor solve. The Cv, Kv and XT used are
    ''' stored on the valve afterwards.
    ''' </summary>
    Friend Sub JctCalc_Valve(ByVal jct As Integer, ByVal CurrentTime As Single)
        Dim Cv As Double 'KnownMassFlow of junction considered non-area change (what is known about the junction)
        '                     NOTE - component can set to known sonic model to allow sonic passage
        '                     for junction solver when non-sonic, all area change exists
        Dim XT As Double
        'these must be typed from junction 1 to junction 2
        Dim PipeNum1 As Integer
        Dim SectionNum1 As Integer
        Dim PipeNum2 As Integer
        Dim SectionNum2 As Integer

        Dim InternalPStat_1 As Double, InternalPStat_2 As Double
        Dim InternalVel_1 As Double, InternalVel_2 As Double
        Dim InternalRhoStat_1 As Double, InternalRhoStat_2 As Double
        Dim InternalIsChoked As Boolean

        SolverGasTransLoop.GetConnectingPipeSectionNums(jct, PipeNum1, SectionNum1, PipeNum2, SectionNum2)

        Dim CdA As Double
        Select Case JctObj(jct).JValve.LossType
            Case LossTypeEnum.Cv, LossTypeEnum.Kv
                'we are actually using a variable Cv and XT here for both Cv and Kv values to simplify storage and data retrieval
                If JctObj(jct).JValve.PctDependentValues = 2 Then
                    Dim OpenPct As Single
                    Select Case JctObj(jct).JValve.LossType
                        Case LossTypeEnum.Cv
                            ' The steady Cv is turned into its open percent, divided by 100 and
                            ' given to GetControlParameterValue as a fraction, and the returned
                            ' fraction is multiplied back to a percent; for example, 40 % enters
                            ' as 0.4 and, if unchanged, gives OpenPct = 40.
                            OpenPct = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JValve.GetOpenPctFromCV(JctObj(jct).JValve.SteadyCv, False) / 100, -1, -1, False, False, False, 1, 0.0F) * 100.0
                            ' Column 1 of OpenPctInfo holds the flow coefficient and column 3
                            ' holds XT, both interpolated at the same OpenPct.
                            Cv = JctObj(jct).JValve.OpenPctInfo.GetInterpolatedValue(OpenPct, 1, True, False, 0)
                        Case LossTypeEnum.Kv
                            OpenPct = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JValve.GetOpenPctFromCV(JctObj(jct).JValve.SteadyKv, False) / 100, -1, -1, False, False, False, 1, 0.0F) * 100.0
                            ' A Kv read from the table is converted to Cv, so the solvers below
                            ' always receive Cv regardless of the loss type entered.
                            Cv = Units_Mod.Kv_To_Cv(JctObj(jct).JValve.OpenPctInfo.GetInterpolatedValue(OpenPct, 1, True, False, 0))
                    End Select
                    XT = JctObj(jct).JValve.OpenPctInfo.GetInterpolatedValue(OpenPct, 3, True, False, 0)
                Else
                    Select Case JctObj(jct).JValve.LossType
                        Case LossTypeEnum.Cv
                            ' Without the percent table, the steady Cv or Kv itself is the control
                            ' parameter's base value; the ninth argument is 1 here and 2 for XT
                            ' below.
                            Cv = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JValve.SteadyCv, -1, -1, False, False, False, 1, 0.0F)
                        Case LossTypeEnum.Kv
                            Cv = Units_Mod.Kv_To_Cv(GetControlParameterValue(jct, CurrentTime, JctObj(jct).JValve.SteadyKv, -1, -1, False, False, False, 1, 0.0F))
                    End Select
                    XT = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JValve.XT(diaChangeEnum.diaInput), -1, -1, False, False, False, 2, 0.0F)
                End If
                ' A vented valve has no downstream pipe, so only the first section's state is
                ' solved and later written.
                If JctObj(jct).JValve.ExitType = ExitTypeEnum.Vented Then
                    Dim BackPressure As Double = JctObj(jct).JValve.BackPressureSolver
                    Dim BackTemperature As Double = Units_Mod.ConvertTemperature(JctObj(jct).JValve.BackTemperature, JctObj(jct).JValve.BackTemperatureUnits, "")
                    ' The Cv exit solver receives the back pressure and temperature as the outside
                    ' state, along with XT.
                    Boundary_Exit_Cv(InternalPStat_1, InternalVel_1, InternalRhoStat_1, BackPressure, BackTemperature, InternalIsChoked, jct, Cv, XT)
                Else
                    Boundary_Inline_Cv(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                       InternalPStat_2, InternalVel_2, InternalRhoStat_2,
                                       InternalIsChoked, jct, Cv, XT)
                End If
            Case LossTypeEnum.KFactor
                Dim KFactor As Double
                KFactor = JctObj(jct).JValve.LossValue(diaChangeEnum.diaInput)
                If JctObj(jct).JValve.ExitType = ExitTypeEnum.Vented Then
                    Dim BackPressure As Double = JctObj(jct).JValve.BackPressureSolver
                    Dim BackTemperature As Double = Units_Mod.ConvertTemperature(JctObj(jct).JValve.BackTemperature, JctObj(jct).JValve.BackTemperatureUnits, "")
                    ' For a vented valve with a K factor, the back pressure and temperature are
                    ' applied as a known static state at the pipe end, with the same K in both
                    ' directions.
                    Boundary_Known_StaticPT(InternalPStat_1, InternalVel_1, InternalRhoStat_1, InternalIsChoked, SectionNum1, PipeNum1,
                                            BackPressure, BackTemperature, KFactor, KFactor)
                Else
                    ' The junction CdA is fetched only for the inline K factor case, where it is
                    ' passed as the sonic limit.
                    CdA = JctObj(jct).CdASolver(False)
                    Boundary_Inline_KFactor(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                            InternalPStat_2, InternalVel_2, InternalRhoStat_2, InternalIsChoked,
                                            jct, KFactor, CdA, 0.0)
                    If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                End If
        End Select

        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub
        If InternalIsChoked Then
            If JctObj(jct).TransientChoked = False Then
                Dim EventMsg As String = solver3.BuildEventMessage(jct, CurrentTime, "became sonically choked")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = True
            End If
        Else
            If JctObj(jct).TransientChoked = True Then
                Dim EventMsg As String = solver3.BuildEventMessage(jct, CurrentTime, "lost sonic choking")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = False
            End If
        End If
        Set_PipeParametersFromPVRho(InternalPStat_1, InternalVel_1, InternalRhoStat_1, SectionNum1, PipeNum1)
        ' The second section is written only for inline valves; for a vented valve the _2 locals
        ' were never solved.
        If JctObj(jct).JValve.ExitType <> ExitTypeEnum.Vented Then
            Set_PipeParametersFromPVRho(InternalPStat_2, InternalVel_2, InternalRhoStat_2, SectionNum2, PipeNum2)
        End If

        'storage
        JctObj(jct).JValve.LastCv = Convert.ToSingle(Cv)
        ' The stored Cv, Kv and XT are zero for the KFactor loss type, where Cv and XT are
        ' never assigned.
        JctObj(jct).JValve.LastKv = Units_Mod.Cv_To_Kv(Convert.ToSingle(Cv))
        ' XT is stored alongside Cv and Kv so that the values used on this step are kept on the
        ' valve.
        JctObj(jct).JValve.LastXt = Convert.ToSingle(XT)
    End Sub
    ''' <summary>
    ''' Solves an inline venturi between two pipes with a K factor, a general pressure loss or a Cd
    ''' loss. In each case the junction CdA is passed as the sonic limit, the choked status is
    ''' reconciled with TransientChoked, and both sections are written.
    ''' </summary>
    Friend Sub JctCalc_Venturi(ByVal jct As Integer, ByVal CurrentTime As Single)
        'KnownMassFlow of junction considered non-area change (what is known about the junction)
        '                     NOTE - component can set to known sonic model to allow sonic passage
        '                     for junction solver when non-sonic, all area change exists
        'these must be typed from junction 1 to junction 2
        Dim PipeNum1 As Integer
        Dim SectionNum1 As Integer
        Dim PipeNum2 As Integer
        Dim SectionNum2 As Integer
        Dim InternalPStat_1 As Double, InternalPStat_2 As Double
        Dim InternalVel_1 As Double, InternalVel_2 As Double
        Dim InternalRhoStat_1 As Double, InternalRhoStat_2 As Double
        Dim InternalIsChoked As Boolean
        Dim CdA As Single

        CdA = JctObj(jct).CdASolver(False)

        SolverGasTransLoop.GetConnectingPipeSectionNums(jct, PipeNum1, SectionNum1, PipeNum2, SectionNum2)

        Select Case JctObj(jct).JVenturi.LossType
            Case LossTypeEnum.KFactor
                Dim K As Double = JctObj(jct).JVenturi.LossValue(diaChangeEnum.diaInput)
                Boundary_Inline_KFactor(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                        InternalPStat_2, InternalVel_2, InternalRhoStat_2, InternalIsChoked,
                                        jct, K, CdA, 0.0)
            Case LossTypeEnum.GeneralPressureLoss
                Boundary_Inline_GeneralPressureLoss(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                        InternalPStat_2, InternalVel_2, InternalRhoStat_2, InternalIsChoked,
                                        jct, CdA)
            Case LossTypeEnum.Cd
                ' The effective subsonic area is Cd × the entered flow area, converted to square
                ' feet by Convert_To_Feet_Squared for the area units entered; for example, Cd 0.9
                ' on 0.5 ft² gives 0.45 ft².
                Dim AreaIn As Double = (JctObj(jct).JVenturi.LossValue(diaChangeEnum.diaInput) * JctObj(jct).JVenturi.FlowArea * Units_Mod.Convert_To_Feet_Squared(JctObj(jct).JVenturi.FlowAreaUnits))
                Boundary_Inline_Cd(InternalPStat_1, InternalVel_1, InternalRhoStat_1,
                                        InternalPStat_2, InternalVel_2, InternalRhoStat_2, InternalIsChoked,
                                        jct, AreaIn, CdA)
        End Select
        ' Loss types other than the three handled leave the locals at zero, and those zeros are
        ' written to both sections below.
        If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        If InternalIsChoked Then
            If JctObj(jct).TransientChoked = False Then
                Dim EventMsg As String = solver3.BuildEventMessage(jct, CurrentTime, "became sonically choked")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = True
            End If
        Else
            If JctObj(jct).TransientChoked = True Then
                Dim EventMsg As String = solver3.BuildEventMessage(jct, CurrentTime, "lost sonic choking")
                JctObj(jct).AddTransientMessage(EventMsg, CurrentTime)
                JctObj(jct).TransientChoked = False
            End If
        End If

        Set_PipeParametersFromPVRho(InternalPStat_1, InternalVel_1, InternalRhoStat_1, SectionNum1, PipeNum1)
        Set_PipeParametersFromPVRho(InternalPStat_2, InternalVel_2, InternalRhoStat_2, SectionNum2, PipeNum2)

    End Sub
#End Region
#End Region

#Region "Interior Point Calculation Routine"
    ''' <summary>
    ''' Solves an interior section by intersecting the two wave characteristics: pressure follows P
    ''' = CP + BP·V on one and P = CM + BM·V on the other, and density comes from the path line that
    ''' matches the old flow direction.
    ''' </summary>
    Friend Sub PipeCalc_Interior(ByVal Pipe As Integer, ByVal Sec As Integer)

        With PipeObj(Pipe)
            ' Setting the two pressure lines equal gives V = (CP − CM)/(BM − BP); for example CP
            ' 110, CM 90, BP −0.1 and BM 0.1 give V = 20/0.2 = 100, and then P = 110 − 0.1·100 =
            ' 100 (the other line agrees: 90 + 0.1·100 = 100).
            .VelSecNew(Sec) = (.mvarWaveCP(Sec) - .mvarWaveCM(Sec)) / (.mvarWaveBM(Sec) - .mvarWaveBP(Sec))
            .PStaticSecNew(Sec) = .mvarWaveCP(Sec) + .mvarWaveBP(Sec) * .VelSecNew(Sec)
            ' The path line is picked from the old velocity's sign, with zero counted as positive,
            ' so the density follows the old flow direction rather than the newly solved velocity.
            If .VelSecOld(Sec) >= 0.0# Then
                .RhoStaticSecNew(Sec) = .mvarPathCP(Sec) + .mvarPathBP(Sec) * .PStaticSecNew(Sec)
            Else
                .RhoStaticSecNew(Sec) = .mvarPathCM(Sec) + .mvarPathBM(Sec) * .PStaticSecNew(Sec)
            End If

            Set_PipeParametersFromPVRho(.PStaticSecNew(Sec), .VelSecNew(Sec), .RhoStaticSecNew(Sec), Sec, Pipe)

        End With

    End Sub
#End Region

#Region "Flow Regime Boundary Calculations"
    ''' <summary>
    ''' Solves a pipe end that exits through a Cd-based restriction to ambient stagnation
    ''' conditions. A Brent root finder varies the pipe velocity until the pipe mass flow matches
    ''' the subsonic orifice flow computed from the stagnation pressure ratio across the exit. If
    ''' CdA_Sonic is nonzero and the converged state would need more sonic area than it allows, the
    ''' result is replaced by a Boundary_Exit_CdA solution. IsChoked is only ever set True here,
    ''' never cleared.
    ''' </summary>
    Private Sub Boundary_Exit_Cd(ByRef PStat_Internal As Double, ByRef Vel_Internal As Double, ByRef RhoStat_Internal As Double, ByRef IsChoked As Boolean, ByVal Junction As Integer,
                                 ByVal CdA_SubSonic As Double, ByVal PStag_Ambient As Double, ByVal TStag_Ambient As Double,
                                 Optional ByVal CdA_Sonic As Double = 0.0, Optional ByVal pipeIndex As Integer = 0, Optional ByVal pipeSection As Integer = 0)

        '**************************************************************************************************************
        'This boundary exchange uses the Cd (with an area) for subsonic flow and the CdA for choked flow criteria
        'This is true because each section can have different flow areas, but the Cd takes the flow shape
        'into consideration which is more independent of change to the area of that section due to pressure
        'A given CdA will not change with a change in delta P across the object
        'so if the delta P changes enough, it could go into choked flow at that same CdA value
        'a given Cd will change with delta P (area increase and shape change) so as soon as the flow is choked, and no more flow increase occurs, the Cd value
        'will change, so it is difficult to set a critical Cd for the transition to choked flow
        '*************************************************************************************************************

        'This routine converts stagnation flows in component to static flows for the pipe
        'It will calculate it with the properties based on flow direction
#Region "Dimension"

        Dim PipeNum As Integer
        Dim SectionNum As Integer

        Dim exitFlowState As ExitFlowStateEnum
        Dim ex As Double, Cri As Double, LastPend As Double, PendStep As Double, MdotStep As Double
        Dim UsePStag_Amb As Boolean
        Dim ErrorEncountered As Boolean
        Dim PStat_Result As Double
        Dim RhoStat_Result As Double
        Dim Vel_Result As Double

        Dim SonicVelocity As Double
        Dim KnownSonicVelocity As Double
        Dim Cochran As Double, CochranDenomSec As Double, RhoStat_CochrSec As Double

        Dim DeltaMdot As Double
        Dim Area As Double

        Dim tmpGamma As Double
        Dim tmpGammaOther As Double

        Dim tmpEntring_Stag As Double
        Dim tmpEntring_Static As Double

        Dim VelSec_MdotSec As Double
        Dim curPStat As Double
        Dim curRhoStat As Double
        Dim curPStag As Double
        Dim curRhoStag As Double
        Dim KnownPStat As Double
        Dim KnownVel As Double
        Dim KnownRhoStat As Double
        Dim KnownMach As Double
        Dim PStag_Internal As Double
        Dim IsInflow As Boolean
#End Region

        ' A junction of −1 lets a caller name the pipe and section directly through the optional
        ' arguments instead of looking them up.
        If Junction = -1 Then
            PipeNum = pipeIndex
            SectionNum = pipeSection
        Else
            SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, PipeNum, SectionNum)
        End If

        ' The exit flow state is used in this routine only to detect the no-flow case; the flow
        ' direction of each trial is decided inside the loop.
        exitFlowState = Get_ExitFlowState(PipeNum, SectionNum, PStag_Ambient, Double.NaN)

        'intialize state first
        Call Get_CompatibilityConstants(Cochran, CochranDenomSec, RhoStat_CochrSec, DeltaMdot, SectionNum, PipeNum)

        ' With no flow, the velocity is zero and the compatibility line gives P = Cochran; density
        ' comes from the path line when its intercept is nonzero, and otherwise from the old
        ' stagnation enthalpy.
        If exitFlowState = ExitFlowStateEnum.NoFlow Then
            'if no flow occurs, just set everything to the same as the stationary pipe section
            Vel_Result = 0.0
            PStat_Result = Cochran
            If RhoStat_CochrSec <> 0.0 Then
                RhoStat_Result = RhoStat_CochrSec + DeltaMdot * PStat_Result
            Else
                RhoStat_Result = XStream_Density_Static(PStat_Result, -1.0, PipeObj(PipeNum).EnthalpyStagSecOld(SectionNum))
            End If

            GoTo ExitNow
        End If

        Dim VelSec_MARCH As Double
        Dim minVelOfFlowDir As Double
        Dim maxVelOfFlowDir As Double

        VelSec_MARCH = PipeObj(PipeNum).VelSecOld(SectionNum)
        ' −Cochran/CochranDenomSec is the velocity at which the compatibility pressure Cochran +
        ' CochranDenomSec·V reaches zero; for example Cochran 100, CochranDenomSec −0.5 and a grid
        ' limit of 150 give bounds of −150 to min(150, 200) = 150.
        minVelOfFlowDir = Math.Min(-PipeObj(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, -Cochran / CochranDenomSec)
        ' At section 0 the upper bound is set by grid speed alone.
        If SectionNum = 0 Then
            maxVelOfFlowDir = PipeObj(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor
        Else
            maxVelOfFlowDir = Math.Min(PipeObj(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, -Cochran / CochranDenomSec)
        End If

        ' Arguments follow the same order as in Boundary_Exit_CdA: a start at the old velocity, a
        ' relative step of 0.05 and an absolute step of 10, the velocity bounds, the iteration
        ' limit and the subsonic exit Cd tolerance.
        Dim ExitCdaFinder As New CommonRootFinders.Brent(VelSec_MARCH, 0.05, 10.0, minVelOfFlowDir, maxVelOfFlowDir, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.ExitCdSubsonic_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)
        Dim currentExitCdaError As Double
        Dim mach As Double
        Dim finderIterationState As CommonRootFinders.RootFinderErrorEnum
        Dim tmpGammaSec As Double = PipeObj(PipeNum).GammaSecOld(SectionNum)
        ' The ambient density and gamma do not depend on the trial velocity, so they are computed
        ' once before the loop.
        Dim aTmp As Double = XStream_Density_Static(PStag_Ambient, TStag_Ambient, -1.0)
        Dim tmpGamma2 As Double = XStream_Gamma(PStag_Ambient, aTmp)

        Do
            ' Each pass evaluates one trial velocity; evaluations that throw, are supersonic, or
            ' fail the inner mass-flow solve are reported as errored instead of ending the search.
            VelSec_MdotSec = ExitCdaFinder.GetNextEvaluation(False)
            Try
                ' VelDirRefPositive is True when the trial velocity and the old velocity differ in
                ' sign or either is zero.
                Dim VelDirRefPositive As Boolean = Math.Sign(VelSec_MdotSec * VelSec_MARCH) <= 0
                ' Positive velocity enters the pipe at section 0 and negative velocity enters it
                ' at the other end, so inflow is decided from the section index together with the
                ' sign.
                IsInflow = (SectionNum = 0 And VelSec_MdotSec >= 0.0) Or (SectionNum <> 0 And VelSec_MdotSec < 0.0)
                If Not IsInflow Then
                    'self calculated is outflow
                    'current CdA must be applied as if all conditions are within the pipe
                    curPStat = Cochran + CochranDenomSec * VelSec_MdotSec
                    ' When the trial reverses the old direction, the path-line density would
                    ' belong to the wrong side, so density is rebuilt from the old stagnation
                    ' enthalpy less the trial velocity's kinetic part.
                    If VelDirRefPositive = True Then
                        curRhoStat = XStream_Density_Static(curPStat, -1.0, StaticEnthalpy_From_StagEnthalpy(PipeObj(PipeNum).EnthalpyStagSecOld(SectionNum), VelSec_MdotSec))
                    Else
                        curRhoStat = RhoStat_CochrSec + DeltaMdot * curPStat
                    End If
                    tmpGamma = tmpGammaSec
                    tmpGammaOther = tmpGamma2
                    ' For outflow the sonic speed comes from the trial static state inside the
                    ' pipe, while for inflow it comes from the ambient stagnation state.
                    SonicVelocity = Math.Sqrt(tmpGamma * curPStat * 32.17404 / (curRhoStat * 0.0069444438888889))
                Else
                    'exterior is the reference condition, so pull exterior values
                    'sonic velocity is not reversed to match the section reference condition
                    curPStag = PStag_Ambient
                    curRhoStag = aTmp
                    tmpGamma = tmpGamma2
                    tmpGammaOther = tmpGammaSec
                    SonicVelocity = Math.Sqrt(tmpGamma * curPStag * 32.17404 / (curRhoStag * 0.0069444438888889))
                End If
                mach = VelSec_MdotSec / SonicVelocity
                ' sonic velocity calculated for each condition
                If Math.Abs(mach) > 1 Or Double.IsNaN(mach) Then
                    ExitCdaFinder.AddErroredEvaluation(VelSec_MdotSec)
                    Continue Do
                End If

                'total to static conversion
                If IsInflow Then
                    curRhoStat = StaticDensity_From_StagDensity_Isentropic(curRhoStag, mach, tmpGamma)
                    curPStat = StaticPressure_From_StagPressure_Isentropic(curPStag, mach, tmpGamma)
                Else
                    curPStag = StagPressure_From_StaticPressure_Isentropic(curPStat, mach, tmpGamma)
                    curRhoStag = StagDensity_From_StaticDensity_Isentropic(curRhoStat, mach, tmpGamma)
                End If

                ' Area here holds the pipe mass flow, density × velocity × reduced pipe area,
                ' which is the quantity compared with the orifice flow below.
                Area = curRhoStat * VelSec_MdotSec * PipeObj(PipeNum).Area(diaChangeEnum.diaSolverReduced)
                MdotStep = Area
                tmpEntring_Static = XStream_Enthalpy_Static(curPStat, curRhoStat, -1.0)
                Dim tmpEnthalpy_Stag As Double = StagEnthalpy_From_StaticEnthalpy(tmpEntring_Static, VelSec_MdotSec)
                tmpEntring_Stag = tmpEnthalpy_Stag

                ' For inflow, the pipe side is re-solved with the trial mass flow and the entering
                ' stagnation enthalpy, and its stagnation pressure becomes the reference for the
                ' pressure ratio.
                If IsInflow Then
                    Call Boundary_Known_MassFlow(KnownPStat, KnownVel, KnownRhoStat, ErrorEncountered, SectionNum, PipeNum,
                                     MdotStep, StatePropertyTypeEnum.hStag, tmpEntring_Stag, 0.0)
                    ' An error from the inner solve is cleared so that it does not stop the step,
                    ' and the trial is marked errored instead.
                    If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then
                        TransientSolverError = SolverErrorEnum.NO_ERRORS
                        ExitCdaFinder.AddErroredEvaluation(VelSec_MdotSec)
                        Continue Do
                    End If

                    ' The pipe-side Mach number uses the other side's gamma (the pipe section's
                    ' own gamma for inflow) to convert the known static pressure to stagnation.
                    KnownSonicVelocity = Math.Sqrt(tmpGammaOther * KnownPStat * 32.17404 / (KnownRhoStat * 0.0069444438888889))
                    KnownMach = KnownVel / KnownSonicVelocity
                    PStag_Internal = StagPressure_From_StaticPressure_Isentropic(KnownPStat, KnownMach, tmpGammaOther)
                Else
                    PStag_Internal = PStag_Ambient
                End If

                ' LastPend is the stagnation pressure ratio across the exit, and Cri is the
                ' critical ratio ((γ+1)/2)^(γ/(γ−1)); for γ = 1.4 this is 1.2^3.5 ≈ 1.893, so a
                ' ratio above about 1.893 is treated as choked.
                LastPend = curPStag / PStag_Internal
                Cri = (((tmpGamma + 1.0) / 2.0) ^ (tmpGamma / (tmpGamma - 1.0)))
                If LastPend > Cri Then
                    UsePStag_Amb = True
                    ' The choked flow is CdA_Subsonic·√(γ·P0·ρ0·(2/(γ+1))^((γ+1)/(γ−1))) with the
                    ' pressure scaling constants applied; for γ = 1.4 the bracketed factor is
                    ' (1/1.2)^6 ≈ 0.335. UsePStag_Amb records that this branch was used.
                    ex = CdA_SubSonic * System.Math.Sqrt(tmpGamma * curPStag / 0.0069444438888889 * curRhoStag * 32.17404 * ((2.0 / (tmpGamma + 1.0)) ^ ((tmpGamma + 1.0) / (tmpGamma - 1.0))))
                Else
                    UsePStag_Amb = False
                    PendStep = ((tmpGamma - 1.0) / tmpGamma)
                    ' The subsonic orifice flow is taken under an absolute value, so its direction
                    ' is restored separately: it is made negative when the ratio is below 1, since
                    ' the flow then runs the other way.
                    ex = CdA_SubSonic * System.Math.Sqrt(System.Math.Abs(64.34808 * PStag_Internal / 0.0069444438888889 *
                                                            curRhoStag * (1.0 / PendStep) * (LastPend ^ ((-1.0) / tmpGamma)) * ((LastPend ^ PendStep) - 1.0)))

                    If LastPend < 1.0 Then
                        ex *= -1.0
                    End If
                End If
                ' Negative pipe velocities flip the orifice flow again, so that the sign of ex
                ' matches the sign of the pipe mass flow it is compared with.
                If VelSec_MdotSec < 0 Then
                    ex = -ex
                End If
                ' The root sought is the velocity at which pipe mass flow equals orifice flow.
                currentExitCdaError = Area - ex
                ExitCdaFinder.AddEvaluation(VelSec_MdotSec, currentExitCdaError)
            Catch ex2 As Exception
                ' Any exception in the property calls or conversions rejects only this trial
                ' velocity.
                ExitCdaFinder.AddErroredEvaluation(VelSec_MdotSec)
            End Try
        Loop While Not ExitCdaFinder.IterationComplete(finderIterationState)

        ' Non-convergence is logged against the junction and TransientSolverError is set; the
        ' ByRef outputs keep their incoming values.
        If finderIterationState <> CommonRootFinders.RootFinderErrorEnum.NONE Then
            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Exit Cd Convergence Failure", Junction, -1, True, False)
            TransientSolverError = SolverErrorEnum.GASTRAN_CD_SUBSONIC_CONVERGENCE
            Exit Sub
        End If

        ' The result is the state left from the final loop pass: the trial's own values for
        ' outflow, or the inner mass-flow solve's values for inflow.
        If Not IsInflow Then
            PStat_Result = curPStat
            Vel_Result = VelSec_MdotSec
            RhoStat_Result = curRhoStat
        Else
            PStat_Result = KnownPStat
            Vel_Result = KnownVel
            RhoStat_Result = KnownRhoStat
        End If
ExitNow:
        ' After the subsonic solve (or the no-flow case) the result is tested against CdA_Sonic; a
        ' sonic area above it means the restriction cannot pass this flow, so Boundary_Exit_CdA
        ' overwrites the result and the exit is marked choked.
        If CdA_Sonic <> 0.0 Then
            Dim AreaData As Double = Xstream_SonicArea(curPStat, VelSec_MdotSec, curRhoStat, tmpGamma, PipeObj(PipeNum).Area(diaChangeEnum.diaSolverReduced))
            If AreaData > CdA_Sonic Then
                UsePStag_Amb = True
                'solves with the same areas (actually different areas, but with velocity check for change the same)
                'but, using the chocked CdA
                Call Boundary_Exit_CdA(PStat_Result, Vel_Result, RhoStat_Result, Junction, CdA_Sonic, PStag_Ambient, TStag_Ambient)
            End If
        End If

        ' An error flag left by the final inner solve is reported as choked, in the same way as a
        ' choked pressure ratio.
        If ErrorEncountered Or UsePStag_Amb Then
            IsChoked = True
        End If
        PStat_Internal = PStat_Result
        RhoStat_Internal = RhoStat_Result
        Vel_Internal = Vel_Result
    End Sub

    ''' <summary>
    ''' Solves a pipe end that exits through a fixed CdA treated as a sonic throat. No flow copies
    ''' the stationary compatibility state. Inflow admits exterior stagnation gas at its sonic state
    ''' through CdA and hands the resulting mass flow to Boundary_Known_MassFlow. Outflow searches
    ''' the pipe velocity whose sonic area equals CdA.
    ''' </summary>
    Private Sub Boundary_Exit_CdA(ByRef PStat_Internal As Double, ByRef Vel_Internal As Double, ByRef RhoStat_Internal As Double, ByVal Junction As Integer, ByVal CdA As Double, ByVal PStag_Ambient As Double, ByVal TStag_Ambient As Double)
        '***************************************************
        'This boundary exchange uses the CdA (without an area)
        'General equation for a CdA exit
        'Inflow enters the pipe at the sonic state of the exterior stagnation condition through the CdA
        'Outflow solves for the pipe velocity whose sonic area matches the CdA
        '*****************************************************************

#Region "Dimension"
        Dim PipeNum As Integer
        Dim SectionNum As Integer
        Dim ExitFlowState As ExitFlowStateEnum
        Dim InternalPStat As Double
        Dim InternalVel As Double
        Dim InternalRhoStat As Double
        Dim Cochran As Double
        Dim CochranDenomSec As Double
        Dim RhoStat_CochrSec As Double
        Dim SonicVelocity As Double
        Dim DeltaMdotSec As Double
        Dim tmpErrorEncountered As Boolean
#End Region
        Dim I1 As Integer = 0
        Dim I2 As Integer = -1
        ' I1 and I2 are passed preset to 0 and −1 for the routine's last two parameters.
        SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, PipeNum, SectionNum, I1, I2)
        ExitFlowState = Get_ExitFlowState(PipeNum, SectionNum, PStag_Ambient, Double.NaN)

        Dim SonicArea As Double

        ' Unlike Boundary_Exit_Cd, the direction here is fixed up front by the exit flow state,
        ' which picks one of the three solution forms.
        Select Case ExitFlowState
            Case ExitFlowStateEnum.NoFlow
                'if no flow occurs, just set everything to the same as the stationary pipe section
                Call Get_CompatibilityConstants(Cochran, CochranDenomSec, RhoStat_CochrSec, DeltaMdotSec, SectionNum, PipeNum)
                InternalVel = 0.0
                InternalPStat = Cochran
                If RhoStat_CochrSec <> 0.0 Then
                    InternalRhoStat = RhoStat_CochrSec + DeltaMdotSec * InternalPStat
                Else
                    InternalRhoStat = XStream_Density_Static(InternalPStat, -1.0, PipeObj(PipeNum).EnthalpyStagSecOld(SectionNum))
                End If

            Case ExitFlowStateEnum.Inflow_RefPositive, ExitFlowStateEnum.Inflow_RefNegative, ExitFlowStateEnum.Inflow_ReversalPosToNeg, ExitFlowStateEnum.Inflow_ReversalNegToPos
                'use stagnation values directly to build in the junction to pass flow to pipe

                'Here just assume the fluid properties are set by the stagnation condition exterior to the junction
                Dim Stat_Entering As Double
                Dim Gamma_Entering As Double

                '(rho pass to section) <--- this represents continuty
                Stat_Entering = XStream_Density_Static(PStag_Ambient, TStag_Ambient, -1.0)

                '(H pass to section) <--- this represents the devices interaction
                Dim Stat_Enthalpy As Double = XStream_Enthalpy_Static(PStag_Ambient, Stat_Entering, -1.0)

                '(Cv pass to section this represents entropy)
                Gamma_Entering = XStream_Gamma(PStag_Ambient, Stat_Entering)
                ' Expanding the stagnation state isentropically to Mach 1 gives the throat
                ' density, pressure and sonic velocity, which set the largest flow CdA can admit.
                Dim SonicRhoStat As Double = StaticDensity_From_StagDensity_Isentropic(Stat_Entering, 1, Gamma_Entering)
                Dim SonicPStat As Double = StaticPressure_From_StagPressure_Isentropic(PStag_Ambient, 1, Gamma_Entering)
                SonicVelocity = XStream_SonicVelocity(SonicPStat, SonicRhoStat)
                Dim EnteringVel As Double
                ' The entering velocity is positive for the RefPositive and NegToPos states and
                ' negative for the others, so the mass flow carries the pipe's sign convention.
                If ExitFlowState = ExitFlowStateEnum.Inflow_RefPositive OrElse ExitFlowState = ExitFlowStateEnum.Inflow_ReversalNegToPos Then
                    EnteringVel = SonicVelocity
                Else
                    EnteringVel = -SonicVelocity
                End If

                'then, just calculate the mass flow based on this velocity and the junction area
                Dim sonMdot As Double = SonicRhoStat * EnteringVel * CdA

                ' The sonic mass flow is imposed on the pipe end with the ambient-derived enthalpy
                ' passed as the stagnation enthalpy; the pipe-side pressure, velocity and density
                ' come from this solve.
                Call Boundary_Known_MassFlow(InternalPStat, InternalVel, InternalRhoStat, tmpErrorEncountered, SectionNum, PipeNum, sonMdot,
                                      StatePropertyTypeEnum.hStag, Stat_Enthalpy, 0.0)

                ' An error from the mass-flow solve leaves the ByRef outputs unchanged and is
                ' passed on to the caller.
                If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub


            Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg, ExitFlowStateEnum.Outflow_ReversalNegToPos
                'calculate the pipe values based on the fixed CdA specification as the CdA specifies both the PStat and the VelSec
                Call Get_CompatibilityConstants(Cochran, CochranDenomSec, RhoStat_CochrSec, DeltaMdotSec, SectionNum, PipeNum)
                Dim VelSec_MARCH As Double = PipeObj(PipeNum).VelSecOld(SectionNum)
                Dim minVelOfFlowDir As Double
                Dim maxVelOfFlowDir As Double

                Dim gamma2 As Double = PipeObj(PipeNum).GammaSecOld(SectionNum)
                Dim AbsoluteStep As Double = 10.0
                Dim RelativeStep As Double = 0.1

                ' The velocity search is confined to the outflow direction: 0 up to the grid or
                ' zero-pressure limit for positive states, and the matching negative limit up to 0
                ' for negative states.
                Select Case ExitFlowState
                    Case ExitFlowStateEnum.Outflow_RefPositive, ExitFlowStateEnum.Outflow_ReversalNegToPos
                        minVelOfFlowDir = 0.0
                        maxVelOfFlowDir = Math.Min(PipeObj(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, -Cochran / CochranDenomSec)
                    Case ExitFlowStateEnum.Outflow_RefNegative, ExitFlowStateEnum.Outflow_ReversalPosToNeg
                        minVelOfFlowDir = Math.Min(-PipeObj(PipeNum).Gridspeed / ComponentData.GasTranSettings.GridCourantFactor, -Cochran / CochranDenomSec)
                        maxVelOfFlowDir = 0.0
                End Select

                ' The search starts from the old velocity and uses the CdA exit tolerance; errored
                ' points are fed back so the finder avoids them.
                Dim ExitCdaFinder As New CommonRootFinders.Brent(VelSec_MARCH, RelativeStep, AbsoluteStep, minVelOfFlowDir, maxVelOfFlowDir, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.ExitCdA_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0)
                Dim currentExitCdaError As Double
                Dim finderIterationState As CommonRootFinders.RootFinderErrorEnum
                ' The ambient density and enthalpy do not depend on the trial, so they are
                ' computed once; they are used only for the reversal states.
                Dim RhoStat As Double = XStream_Density_Static(PStag_Ambient, TStag_Ambient, -1.0)
                Dim Hstat As Double = XStream_Enthalpy_Static(PStag_Ambient, RhoStat, -1.0)

                Do
                    InternalVel = ExitCdaFinder.GetNextEvaluation(False)
                    Try
                        ' The trial pressure always lies on the compatibility line, so the only
                        ' unknown is velocity.
                        InternalPStat = Cochran + CochranDenomSec * InternalVel
                        ' In a reversal, the path-line density belongs to the old flow direction,
                        ' so density is rebuilt from the ambient enthalpy less the trial
                        ' velocity's kinetic part.
                        If ExitFlowState = ExitFlowStateEnum.Outflow_ReversalNegToPos OrElse ExitFlowState = ExitFlowStateEnum.Outflow_ReversalPosToNeg Then
                            'build a static enthalpy at PStat because that varies with velocity
                            Dim enth As Double = StaticEnthalpy_From_StagEnthalpy(Hstat, InternalVel)
                            InternalRhoStat = XStream_Density_Static(InternalPStat, -1.0, enth)
                        Else
                            InternalRhoStat = RhoStat_CochrSec + DeltaMdotSec * InternalPStat
                        End If
                        ' The sonic area at the trial state uses the pipe section's old gamma; the
                        ' root is the velocity at which that area equals CdA.
                        SonicArea = Xstream_SonicArea(InternalPStat, InternalVel, InternalRhoStat, gamma2, PipeObj(PipeNum).Area(diaChangeEnum.diaSolverReduced))
                        currentExitCdaError = SonicArea - CdA
                        ExitCdaFinder.AddEvaluation(InternalVel, currentExitCdaError)
                    Catch ex As Exception
                        ExitCdaFinder.AddErroredEvaluation(InternalVel)
                    End Try
                Loop While Not ExitCdaFinder.IterationComplete(finderIterationState)

                ' Non-convergence is logged and TransientSolverError is set, and the routine
                ' returns before the outputs are written.
                If finderIterationState <> CommonRootFinders.RootFinderErrorEnum.NONE Then
                    ComponentData.GasTranSettings.GasTranDebug_AddMessage("Exit CdA Convergence Failure", Junction, -1, True, False)
                    TransientSolverError = SolverErrorEnum.GASTRAN_CDA_EXIT_CONVERGENCE
                    Exit Sub
                End If

        End Select


        ' All three flow states end here, and the ByRef outputs are written only on success.
        PStat_Internal = InternalPStat
        RhoStat_Internal = InternalRhoStat
        Vel_Internal = InternalVel

    End Sub

#End Region

End Module
