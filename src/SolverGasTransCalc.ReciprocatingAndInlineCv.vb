' Advances the gas state inside a multi-cylinder reciprocating compressor and solves flow through
' an inline valve described by a flow coefficient. The compressor routine moves the crank forward
' one time step and computes each cylinder's volume from its crank angle. It pools the cylinders
' whose suction or discharge valve is open into one gas volume per side and solves each pool, or
' solves each closed cylinder alone. It then applies the pooled state, or a zero-flow wall, as the
' boundary of the connecting pipe section and stores the new cylinder states back on the junction
' for the next step. The valve routine uses a Brent root search over upstream velocity until the
' valve mass flow matches the pipe mass flow, then reports the pipe states and whether the flow
' choked.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolverGasTransCalc

#Region "Reciprocating Compressor"

    ''' <summary>
    ''' Reads the last section of the suction pipe and the first section (index 0) of the discharge
    ''' pipe. Reads and writes the per-cylinder transient arrays and the crank angle on
    ''' JctObj(jct).JPump, so each call moves the compressor exactly one GasTranBaseTimeStep. It
    ''' returns early whenever a sub-solve sets TransientSolverError; in that case the stored
    ''' cylinder states and crank angle stay at their old values.
    ''' </summary>
    Private Sub Boundary_Inline_Compressor_Reciprocating_MultiCylinder(ByVal jct As Integer, ByVal CurrentTime As Single)
        '-----------------------------------------------------------------------------------------
        'This is the main function to calculate for a reciprocating compressor inline boundary
        '-----------------------------------------------------------------------------------------

        Dim LocalJunctionNum As Integer = JctObj(jct).PipeIndex(e_PipeNumber.SuctionPipe)
        ' The suction pipe's boundary is its last section (index NSections), where the pipe meets
        ' the compressor inlet.
        Dim LocalSectionNum As Integer = PipeObj(LocalJunctionNum).NSections
        Dim LocalJunctionNum2 As Integer = JctObj(jct).PipeIndex(e_PipeNumber.DischargePipe)
        ' The discharge pipe's boundary is its first section, index 0.
        Dim LocalSectionNum2 As Integer = 0

        Dim GasTimeStep As Double
        GasTimeStep = GasTranSettings.GasTranBaseTimeStep

        Dim NHeads As Integer
        NHeads = JctObj(jct).JPump.PD_NumHeads
        Dim LastChoked As Boolean
        ' Choke state from the previous step, compared at the end to decide whether to log a
        ' "became" or "lost" choking message.
        LastChoked = JctObj(jct).TransientChoked

        'Pump information
        Dim StrokeLengthFt As Single
        Dim ConnectingRodLengthFt As Single
        Dim RodDiameterFt As Single
        Dim BoreSideClearanceVolumeFt3 As Single
        Dim CrankEndClearanceVolumeFt3 As Single

        Dim thisCrankAngleDeg As Double
        Dim nextCrankAngleDeg As Double
        Dim BoreAreaFt2 As Double

        ' The value kept here is half of PD_StrokeFeet, and it is what the volume function
        ' receives as its stroke argument.
        StrokeLengthFt = JctObj(jct).JPump.PD_StrokeFeet / 2
        ConnectingRodLengthFt = JctObj(jct).JPump.PD_RodLengthFeet
        BoreSideClearanceVolumeFt3 = JctObj(jct).JPump.PD_ClearanceVolumeFt3
        BoreAreaFt2 = JctObj(jct).JPump.PD_BoreAreaFeet2

        Dim SuccValveIndex As Integer = 0
        Dim DischValveIndex As Integer = 0

        Dim IsEvenCyl As Boolean
        Dim ClearanceVolumeFt3 As Single
        Dim thisCrank As Double

        Dim OffsetMultiplier As Double

        ' Converts the pressure-times-volume term to energy units when internal energy is rebuilt
        ' from enthalpy as m*h - P*V*const below.
        Const CTempPresConversionConst As Double = 0.18504972904397804 'BTU/psia/fCyl

        Dim k1 As Integer
        ' Two accumulators that pool every cylinder with an open suction valve, or an open
        ' discharge valve, into one lumped volume per side.
        Dim SuccValve As New Cylinder
        Dim DischValve As New Cylinder

        'Setup and call the actual solve for cylinder gas states 

        Dim CylindersAreDoubleActing As Boolean = JctObj(jct).JPump.PD_CylindersAreDoubleActing

        thisCrankAngleDeg = JctObj(jct).JPump.TransientCylinderCrankAngle
        ' 6*RPM is degrees turned per second, since 360 degrees per revolution divided by 60
        ' seconds is 6. Example: RPM 300 and time step 0.01 s give 18 degrees, so an angle of 350
        ' becomes 368 Mod 360 = 8.
        nextCrankAngleDeg = (thisCrankAngleDeg + 6 * JctObj(jct).JPump.PD_SpeedRPM * GasTimeStep) Mod 360

        If CylindersAreDoubleActing Then
            ' A double-acting cylinder has a head end and a crank end, so each cylinder counts
            ' twice. Even-numbered heads use the crank-end clearance volume, and only these take
            ' the rod diameter into account.
            NHeads = 2 * NHeads
            RodDiameterFt = JctObj(jct).JPump.PD_RodDiameterFeet
            CrankEndClearanceVolumeFt3 = JctObj(jct).JPump.PD_CrankEndClearanceVolumeFt3
        End If

        Dim StagGasPres As Double
        Dim StagGasVel As Double
        Dim rhoStagGas As Double
        Dim DoCheckSonicLocal As Boolean

        ' Declared with upper bound NHeads, so indices run 0..NHeads; only 1..NHeads are used,
        ' which matches the 1-based transient arrays.
        Dim Cylinders(NHeads) As Cylinder

        For k1 = 1 To NHeads
            Cylinders(k1) = New Cylinder
            With Cylinders(k1).OldProperties
                .Pressure = JctObj(jct).JPump.TransientCylinderGasPressure(k1)
                .Temperature = JctObj(jct).JPump.TransientCylinderGasTemperature(k1)
                .Mass = JctObj(jct).JPump.TransientCylinderGasMass(k1)
                .Energy = JctObj(jct).JPump.TransientCylinderInternalEnergy(k1)
                .Volume = JctObj(jct).JPump.TransientCylinderGasVolume(k1)
            End With

            'Get the current volume
            If CylindersAreDoubleActing AndAlso k1 Mod 2 = 0 Then
                IsEvenCyl = True
                ClearanceVolumeFt3 = CrankEndClearanceVolumeFt3
            Else
                IsEvenCyl = False
                ClearanceVolumeFt3 = BoreSideClearanceVolumeFt3
            End If

            ' The offsets array is zero-based, hence k1 - 1. Each head's angle is the shared next
            ' crank angle plus its own phase offset.
            OffsetMultiplier = JctObj(jct).JPump.PD_CrankAngleOffsets(k1 - 1)

            thisCrank = (nextCrankAngleDeg + OffsetMultiplier) Mod 360

            ' Uses the angle at the end of the step, so NewProperties.Volume is the volume the
            ' cylinder will have after this step.
            Cylinders(k1).NewProperties.Volume = Pump_Mod.GetCylinderGasVolumeUsingCrankAngle(thisCrank, BoreAreaFt2, StrokeLengthFt, ConnectingRodLengthFt, ClearanceVolumeFt3, IsEvenCyl, RodDiameterFt)

            'Get whether the valves are open at this crank angle
            With JctObj(jct).JPump
                ' A valve counts as open when the head angle lies inside the inclusive range from
                ' its opening angle to its closing angle. The test compares plain angles in
                ' 0..360.
                If thisCrank >= .SuctionValve_OpeningAngle AndAlso thisCrank <= .SuctionValve_ClosingAngle Then Cylinders(k1).SuctionValveOpen = True Else Cylinders(k1).SuctionValveOpen = False
                If thisCrank >= .DischargeValve_OpeningAngle AndAlso thisCrank <= .DischargeValve_ClosingAngle Then Cylinders(k1).DischargeValveOpen = True Else Cylinders(k1).DischargeValveOpen = False
            End With

            ' A head whose suction valve is open joins the suction pool even if its discharge
            ' window also matches, because of the ElseIf. A head with both valves closed joins
            ' neither pool.
            If Cylinders(k1).SuctionValveOpen Then
                'assume that any flows will fully mix and distribute gas mass properites uniformly to all pistons attached to that suction line
                'Temperature and pressure will remain equal for all pistons on each pressure boundary
                SuccValve.NewProperties.Volume += Cylinders(k1).NewProperties.Volume
                With SuccValve.OldProperties
                    .Volume += Cylinders(k1).OldProperties.Volume
                    .Mass += Cylinders(k1).OldProperties.Mass
                    .Energy += Cylinders(k1).OldProperties.Energy
                End With
                SuccValveIndex += 1

            ElseIf Cylinders(k1).DischargeValveOpen Then
                DischValve.NewProperties.Volume += Cylinders(k1).NewProperties.Volume
                With DischValve.OldProperties
                    .Volume += Cylinders(k1).OldProperties.Volume
                    .Mass += Cylinders(k1).OldProperties.Mass
                    .Energy += Cylinders(k1).OldProperties.Energy
                End With
                DischValveIndex += 1
            End If
        Next k1

        'get average cylinder gas pressures/temperature for each open valve side
        'And average the variables from the open piston volumes in each valve stage
        If SuccValveIndex > 0 Then
            With SuccValve
                With .OldProperties
                    ' Pooled density is total mass divided by total old volume of the open heads.
                    .Density = .Mass / .Volume

                    ' With one open head, its own pressure and temperature are already consistent
                    ' with the pooled mass and energy, so they are copied instead of solved.
                    If SuccValveIndex = 1 Then
                        For k1 = 1 To NHeads
                            If Cylinders(k1).SuctionValveOpen Then
                                .Pressure = Cylinders(k1).OldProperties.Pressure
                                .Temperature = Cylinders(k1).OldProperties.Temperature
                                Exit For
                            End If
                        Next k1
                    Else
                        ' With several heads pooled, pressure and temperature are solved from the
                        ' pooled energy and density. The suction pipe's old stagnation pressure at
                        ' its boundary section seeds the search.
                        Get_EquivalentCylinderPressureAndTemperature(jct, .Energy, .Density, .Volume, PipeObj(LocalJunctionNum).PStagSecOld(LocalSectionNum), .Pressure, .Temperature)
                    End If
                End With

                ' Solves the pooled suction volume through its known change from old to new
                ' volume. The trailing flags differ from the discharge call below, so the two
                ' pools are handled as distinct sides.
                Boundary_Inline_KnownGasVolume(jct, CurrentTime, Tank.FiniteTankThermodynamicType.KnownHeatAndVolume,
                                               .OldProperties.Pressure, .OldProperties.Temperature, .OldProperties.Mass, .OldProperties.Energy, .OldProperties.Volume,
                                               .NewProperties.Pressure, .NewProperties.Temperature, .NewProperties.Density, .NewProperties.Mass, .NewProperties.Energy, .NewProperties.Volume,
                                               0, 0, True, True, False)
                If TransientSolverError Then Exit Sub
            End With
        End If

        If DischValveIndex > 0 Then
            With DischValve
                With .OldProperties
                    .Density = .Mass / .Volume

                    If DischValveIndex = 1 Then
                        For k1 = 1 To NHeads
                            If Cylinders(k1).DischargeValveOpen Then
                                .Pressure = Cylinders(k1).OldProperties.Pressure
                                .Temperature = Cylinders(k1).OldProperties.Temperature
                                Exit For
                            End If
                        Next k1

                    Else
                        ' Same as the suction side, but the discharge pipe's old stagnation
                        ' pressure at section 0 seeds the solve.
                        Get_EquivalentCylinderPressureAndTemperature(jct, .Energy, .Density, .Volume, PipeObj(LocalJunctionNum2).PStagSecOld(LocalSectionNum2), .Pressure, .Temperature)
                    End If
                End With

                Boundary_Inline_KnownGasVolume(jct, CurrentTime, Tank.FiniteTankThermodynamicType.KnownHeatAndVolume,
                                               .OldProperties.Pressure, .OldProperties.Temperature, .OldProperties.Mass, .OldProperties.Energy, .OldProperties.Volume,
                                               .NewProperties.Pressure, .NewProperties.Temperature, .NewProperties.Density, .NewProperties.Mass, .NewProperties.Energy, .NewProperties.Volume,
                                               0, 0, True, False, True)
                If TransientSolverError Then Exit Sub
            End With

        End If

        'now update the new cylinder gas states 
        For k1 = 1 To NHeads
            ' Every pooled head takes the pool's new pressure, temperature and density. With a
            ' single head, the pool's mass and energy belong to that head and are copied. With
            ' several heads, each head's share is rebuilt from its own new volume, so larger heads
            ' get more mass.
            With Cylinders(k1)
                If .SuctionValveOpen Then
                    With .NewProperties
                        .Pressure = SuccValve.NewProperties.Pressure
                        .Temperature = SuccValve.NewProperties.Temperature
                        .Density = SuccValve.NewProperties.Density
                        If SuccValveIndex = 1 Then
                            .Mass = SuccValve.NewProperties.Mass
                            .Energy = SuccValve.NewProperties.Energy
                        Else
                            .Mass = .Density * .Volume
                            ' Internal energy is rebuilt as mass times static enthalpy minus
                            ' pressure times volume, scaled to energy units. The -1 lets the
                            ' enthalpy routine take the state from pressure and density.
                            .Energy = .Mass * XStream_Enthalpy_Static(.Pressure, .Density, -1) - .Pressure * .Volume * CTempPresConversionConst
                        End If
                    End With

                ElseIf .DischargeValveOpen Then
                    With .NewProperties
                        .Pressure = DischValve.NewProperties.Pressure
                        .Temperature = DischValve.NewProperties.Temperature
                        .Density = DischValve.NewProperties.Density
                        If DischValveIndex = 1 Then
                            .Mass = DischValve.NewProperties.Mass
                            .Energy = DischValve.NewProperties.Energy
                        Else
                            .Mass = .Density * .Volume
                            .Energy = .Mass * XStream_Enthalpy_Static(.Pressure, .Density, -1) - .Pressure * .Volume * CTempPresConversionConst
                        End If
                    End With

                ElseIf Not .SuctionValveOpen AndAlso Not .DischargeValveOpen Then
                    ' A head with both valves closed is a sealed volume: it is solved
                    ' adiabatically from its own old state to its new crank-driven volume, with no
                    ' pipe flow.
                    Boundary_Inline_KnownGasVolume(jct, CurrentTime, Tank.FiniteTankThermodynamicType.Adiabatic,
                                                   .OldProperties.Pressure, .OldProperties.Temperature, .OldProperties.Mass, .OldProperties.Energy, .OldProperties.Volume,
                                                   .NewProperties.Pressure, .NewProperties.Temperature, .NewProperties.Density, .NewProperties.Mass, .NewProperties.Energy, .NewProperties.Volume,
                                                   0, 0, False, False, False)
                    If TransientSolverError Then Exit Sub
                End If
            End With

        Next k1

        ' An open suction pool acts as a stagnation pressure and temperature reservoir for the
        ' suction pipe end. Otherwise the pipe end is a closed wall: zero mass flow, with the
        ' section's old static temperature.
        If SuccValveIndex > 0 Then
            With SuccValve.NewProperties
                Boundary_Known_StagnationPT(StagGasPres, StagGasVel, rhoStagGas, DoCheckSonicLocal, LocalSectionNum, LocalJunctionNum,
                                            .Pressure, .Temperature, 0, 0)
                If TransientSolverError Then Exit Sub
            End With
        Else
            Boundary_Known_MassFlow(StagGasPres, StagGasVel, rhoStagGas, DoCheckSonicLocal, LocalSectionNum, LocalJunctionNum,
                                    0, StatePropertyTypeEnum.TStat, PipeObj(LocalJunctionNum).TStaticSecOld(LocalSectionNum), 0)
            If TransientSolverError Then Exit Sub
        End If
        ' The stagnation and wall routines both write into the same StagGas variables, which are
        ' applied to the suction pipe section here. They are then reused for the discharge side.
        Set_PipeParametersFromPVRho(StagGasPres, StagGasVel, rhoStagGas, LocalSectionNum, LocalJunctionNum)
        ' Any side that reports sonic conditions raises the junction's choke flag. Nothing in this
        ' routine lowers it.
        If DoCheckSonicLocal Then JctObj(jct).TransientChoked = True

        ' Mirrors the suction handling for the discharge pipe's first section.
        If DischValveIndex > 0 Then
            With DischValve.NewProperties
                Boundary_Known_StagnationPT(StagGasPres, StagGasVel, rhoStagGas, DoCheckSonicLocal, LocalSectionNum2, LocalJunctionNum2,
                                            .Pressure, .Temperature, 0, 0)
                If TransientSolverError Then Exit Sub
            End With
        Else
            Boundary_Known_MassFlow(StagGasPres, StagGasVel, rhoStagGas, DoCheckSonicLocal, LocalSectionNum2, LocalJunctionNum2,
                                    0, StatePropertyTypeEnum.TStat, PipeObj(LocalJunctionNum2).TStaticSecOld(LocalSectionNum2), 0)
            If TransientSolverError Then Exit Sub
        End If
        Set_PipeParametersFromPVRho(StagGasPres, StagGasVel, rhoStagGas, LocalSectionNum2, LocalJunctionNum2)
        If DoCheckSonicLocal Then JctObj(jct).TransientChoked = True

        If JctObj(jct).TransientChoked = True Then
            ' Messages are logged only on a change of choke state between steps, not on every step
            ' that is choked.
            If LastChoked = False Then JctObj(jct).AddTransientMessage(Solver3.BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
        Else
            If LastChoked = True Then JctObj(jct).AddTransientMessage(Solver3.BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
        End If

        'Now update all of the end variables
        JctObj(jct).JPump.TransientCylinderCrankAngle = nextCrankAngleDeg
        ' Writes the new states back so the next call starts from them as OldProperties.
        For k1 = 1 To NHeads
            With Cylinders(k1).NewProperties
                JctObj(jct).JPump.TransientCylinderGasPressure(k1) = .Pressure
                JctObj(jct).JPump.TransientCylinderGasTemperature(k1) = .Temperature
                JctObj(jct).JPump.TransientCylinderGasMass(k1) = .Mass
                JctObj(jct).JPump.TransientCylinderInternalEnergy(k1) = .Energy
                JctObj(jct).JPump.TransientCylinderGasVolume(k1) = .Volume
            End With
        Next k1

    End Sub


#End Region

    ''' <summary>
    ''' Finds the pressure at which a gas of the given density holds the given internal energy, then
    ''' gets temperature from that pressure and the enthalpy last evaluated. On failure it sets
    ''' TransientSolverError and leaves Pressure_psia and Temperature_R unchanged.
    ''' </summary>
    Private Sub Get_EquivalentCylinderPressureAndTemperature(ByVal Jct As Integer, ByVal Energy_BTU As Double, ByVal Density_lbm_per_ft3 As Double, ByVal Volume_ft3 As Double, ByVal InitialGuessPressure_psia As Double, ByRef Pressure_psia As Double, ByRef Temperature_R As Double)

        Dim NewPressure As Double
        Dim CurrentEnergy_BTUperlbm_static As Double
        Dim ObjectiveEnergy_BTUperlbm_static As Double

        Const PoverT_BTUperlbm_To_BTU_lbmoR As Double = 0.18504972904397804

        ' Although the name says per lbm, this is total energy divided by volume, so it is energy
        ' per unit volume. The objective below is built on the same per-volume basis.
        ObjectiveEnergy_BTUperlbm_static = Energy_BTU / Volume_ft3

        Dim DesignFlowHead As Single = JctObj(Jct).JPump.DesignFlowHead
        Dim Objective As Double

        Dim sectionObj As CommonRootFinders.Brent
        Dim Status As CommonRootFinders.RootFinderErrorEnum
        Dim minCp As Double = 0.1
        Dim minCv As Double = 0.1
        ' The search is bracketed between 0 and twice the seed pressure times the pump's
        ' DesignFlowHead. Example: a seed of 100 psia with DesignFlowHead 3 allows up to 600 psia.
        Dim MaxPressure As Double = 2 * InitialGuessPressure_psia * DesignFlowHead

        sectionObj = New CommonRootFinders.Brent(InitialGuessPressure_psia, minCp, minCv, 0, MaxPressure, GasTranSettings.GeneralInternalIterationLimit,
                                                 GasTranSettings.FiniteTankPStag_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0)
        Do
            NewPressure = sectionObj.GetNextEvaluation(False)
            Try
                ' A trial pressure of zero is rejected rather than evaluated, so the enthalpy call
                ' never sees it.
                If NewPressure = 0 Then
                    sectionObj.AddErroredEvaluation(NewPressure)
                Else
                    CurrentEnergy_BTUperlbm_static = XStream_Enthalpy_Static(NewPressure, Density_lbm_per_ft3, -1)
                    ' Objective is E/V - (rho*h - P*const); since u = h - P/rho, it reaches zero
                    ' when the trial pressure gives the target internal energy per volume.
                    Objective = ObjectiveEnergy_BTUperlbm_static - CurrentEnergy_BTUperlbm_static * Density_lbm_per_ft3 + NewPressure * PoverT_BTUperlbm_To_BTU_lbmoR
                    sectionObj.AddEvaluation(NewPressure, Objective)
                End If
            Catch ex As Exception
                ' Any exception from the property call marks only this trial as failed, and the
                ' root finder keeps searching.
                sectionObj.AddErroredEvaluation(NewPressure)
            End Try
        Loop Until sectionObj.IterationComplete(Status)

        ' A nonzero status from the root finder means it did not converge.
        If Status Then
            GasTranSettings.GasTranDebug_AddMessage("Equivalent Cylinder Pressure and Temperature Reciprocating Compressor Calculation Failure", Jct, -1, True, False)
            TransientSolverError = SolverErrorEnum.GASTRAN_GAS_VOLUME_CONVERGENCE
            Exit Sub
        Else
            ' Uses the last trial pressure together with the static enthalpy computed at that
            ' trial.
            Pressure_psia = NewPressure
            Temperature_R = XStream_Temp_Static(Pressure_psia, -1, CurrentEnergy_BTUperlbm_static)
        End If

    End Sub

    ''' <summary>
    ''' Solves one inline valve (junction types 8, 9 or 10) from its flow coefficient and optional
    ''' XT. It writes static pressure, velocity and density for both adjacent pipe ends in reference
    ''' orientation. IsChoked is only ever set to True here, so the caller's incoming value stays if
    ''' no test trips.
    ''' </summary>
    Private Sub Boundary_Inline_Cv(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double,
                                   ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double,
                                   ByRef IsChoked As Boolean,
                                   ByVal Junction As Integer, ByVal Cv As Double, Optional XT As Double = 0)

        Dim SectionNum_Known As Integer
        Dim JunctionNum_Known As Integer
        Dim SectionNum_Unknown As Integer
        Dim JunctionNum_Unknown As Integer
        GetConnectingPipeSectionNums(Junction, JunctionNum_Unknown, SectionNum_Unknown, JunctionNum_Known, SectionNum_Known)

        'UPSTREAM SIDE
        Dim PlusVar_Up As Double
        Dim Eq1Param_Up As Double
        Dim Eq2Param_Up As Double
        Dim Eq3Param_Up As Double

        'DOWNSTREAM SIDE
        Dim PlusVar_Down As Double
        Dim Eq1Param_Down As Double
        Dim Eq2Param_Down As Double
        Dim Eq3Param_Down As Double

        Dim JunctionNum_Unknown_15Law As Integer
        Dim SectionNum_Unknown_15Law As Integer
        Dim JunctionNum_Known_15Law As Integer
        Dim SectionNum_Known_15Law As Integer

        Dim PStat_Up_OneDir As Double
        Dim Vel_Up_OneDir As Double
        Dim RhoStat_Up_OneDir As Double
        Dim PStat_Down_OneDir As Double
        Dim Vel_Down_OneDir As Double
        Dim RhoStat_Down_OneDir As Double

        Dim Gamma_Up As Double
        Dim HStat_Up_OneDir As Double
        Dim HStag_Up_OneDir As Double

        Dim HStag_Down_OneDir As Double
        Dim MassFlow_SectUnknownJct As Double
        Dim SonicVel As Double


        Dim Mach As Double

        Dim InlineState As InlineFlowStateEnum


        InlineState = Get_InlineFlowState(Junction)

        ' For negative reference flow the known and unknown pipes are swapped, so that in the rest
        ' of the routine the "Up" variables always belong to the side the gas flows out of.
        Select Case InlineState
            Case InlineFlowStateEnum.NoFlow, _
                InlineFlowStateEnum.RefPositive, _
                InlineFlowStateEnum.RefPositive_Reversal
                JunctionNum_Unknown_15Law = JunctionNum_Unknown
                SectionNum_Unknown_15Law = SectionNum_Unknown
                JunctionNum_Known_15Law = JunctionNum_Known
                SectionNum_Known_15Law = SectionNum_Known

            Case InlineFlowStateEnum.RefNegative, _
                 InlineFlowStateEnum.RefNegative_Reversal
                JunctionNum_Unknown_15Law = JunctionNum_Known
                SectionNum_Unknown_15Law = SectionNum_Known
                JunctionNum_Known_15Law = JunctionNum_Unknown
                SectionNum_Known_15Law = SectionNum_Unknown
        End Select


        ' Each call yields a characteristic line for one side, P = PlusVar + Eq1*V, and a density
        ' relation rho = Eq2 + Eq3*P. These make the upstream state a function of velocity alone.
        Get_CompatibilityConstants(PlusVar_Up, Eq1Param_Up, Eq2Param_Up, Eq3Param_Up,
                                 SectionNum_Unknown_15Law, JunctionNum_Unknown_15Law)
        Get_CompatibilityConstants(PlusVar_Down, Eq1Param_Down, Eq2Param_Down, Eq3Param_Down,
                                   SectionNum_Known_15Law, JunctionNum_Known_15Law)

        Dim IsChokedSonic As Boolean
        Dim IsChokedNOneDir As Boolean
        Dim IsChokedLocal As Boolean

        Dim ExpansionFactor As Double
        Dim XT_EffectiveChokePressureRatio As Double
        Dim DischargeCoefficient As Double
        Dim ValveOpeningFrac As Double
        Dim FlowCharChoked As Double
        Dim FlowCharNonChoked As Double 'This one is the multiplier for this value in the Cv flow equation.
        Dim BetaDiam As Double
        Dim VelLowerBound As Double
        Dim VelUpperBound As Double
        Dim VelGuess As Double
        Dim ActualMassFlow As Double
        Dim objFunc As Double

        Dim sectionObj As CommonRootFinders.Brent
        Dim Status As CommonRootFinders.RootFinderErrorEnum
        Dim minCp As Double
        Dim minCv As Double


        ' A zero Cv or a no-flow state skips the root search. The no-flow boundary is applied with
        ' its arguments swapped for negative orientation, and the upstream and downstream
        ' velocities keep their default of zero.
        If Cv = 0 Or InlineState = InlineFlowStateEnum.NoFlow Then
            Select Case InlineState
                Case InlineFlowStateEnum.NoFlow, _
                  InlineFlowStateEnum.RefPositive, _
                  InlineFlowStateEnum.RefPositive_Reversal

                    Boundary_Inline_NoFlow(PStat_Up_OneDir, Vel_Up_OneDir, RhoStat_Up_OneDir, PStat_Down_OneDir, Vel_Down_OneDir, RhoStat_Down_OneDir, Junction)
                    'NOTE: all mass flow props stay to zero here

                Case InlineFlowStateEnum.RefNegative, _
                    InlineFlowStateEnum.RefNegative_Reversal

                    Boundary_Inline_NoFlow(PStat_Down_OneDir, Vel_Down_OneDir, RhoStat_Down_OneDir, PStat_Up_OneDir, Vel_Up_OneDir, RhoStat_Up_OneDir, Junction)
            End Select

        Else
            ' Constants of the Cv mass-flow equation used below: 63.3 multiplies the flow term,
            ' and 1000 scales the diaphragm resistance term when XT is adjusted.
            FlowCharChoked = 1000
            FlowCharNonChoked = 63.3

            Select Case JctObj(Junction).JctType
                Case 8
                    ValveOpeningFrac = 1
                    ' The junction's solver diameter divided by 0.08333333 is the same as
                    ' multiplying it by 12. The result is compared against the pipe diameter times
                    ' 12 below.
                    BetaDiam = JctObj(Junction).JValve.IDSolver / 0.08333333
                Case 9
                    ValveOpeningFrac = 1
                    BetaDiam = JctObj(Junction).JControlValve.IDSolver / 0.08333333
                Case 10
                    ValveOpeningFrac = 1
                    BetaDiam = 0
            End Select

            ' Scales the choke limit by the upstream specific-heat ratio relative to 1.4. For
            ' example, gamma 1.3 gives 0.929.
            ExpansionFactor = PipeObj(JunctionNum_Unknown_15Law).GammaSecOld(SectionNum_Unknown_15Law) / 1.4

            If XT = 0 Then
                ' With no XT given, the choke limit is 1. For any positive downstream pressure
                ' (P_up - P_down)/P_up stays below 1, so the limit never applies.
                XT_EffectiveChokePressureRatio = 1
            Else
                If BetaDiam = 0 Then
                    DischargeCoefficient = XT
                Else
                    Dim Beta1Part As Double
                    Dim Beta2Part As Double
                    Dim DiaphramResistance As Double
                    Beta1Part = 0.5 * (1 - (BetaDiam / (PipeObj(JunctionNum_Unknown_15Law).IDFeet(diaChangeEnum.diaSolverReduced) * 12)) ^ 2) ^ 2
                    Beta2Part = 1 - (BetaDiam / (PipeObj(JunctionNum_Unknown_15Law).IDFeet(diaChangeEnum.diaSolverReduced) * 12)) ^ 4
                    DiaphramResistance = Beta1Part + Beta2Part
                    ' XT is adjusted by the diameter ratio between the junction and the upstream
                    ' pipe. With no diameter (type 10), XT is used unchanged. Example: gamma 1.3,
                    ' XT 0.7 and no diameter give a choke limit of 0.929*0.7 = 0.65.
                    DischargeCoefficient = XT / ValveOpeningFrac ^ 2 / (1 + XT * DiaphramResistance / FlowCharChoked * (Cv / BetaDiam ^ 2) ^ 2)
                End If
                XT_EffectiveChokePressureRatio = ExpansionFactor * DischargeCoefficient
            End If

            Select Case InlineState
                Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive,
                    InlineFlowStateEnum.RefPositive_Reversal
                    VelLowerBound = 0
                    ' The far bound is the velocity at which the upstream characteristic drives
                    ' static pressure to zero: 0 = PlusVar + Eq1*V. The sign of the range follows
                    ' the flow orientation.
                    VelUpperBound = -PlusVar_Up / Eq1Param_Up

                Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                    VelLowerBound = -PlusVar_Up / Eq1Param_Up
                    VelUpperBound = 0
            End Select

            Gamma_Up = PipeObj(JunctionNum_Unknown_15Law).GammaSecOld(SectionNum_Unknown_15Law)
            ' Last step's velocity at the upstream section seeds the search.
            VelGuess = PipeObj(JunctionNum_Unknown_15Law).VelSecOld(SectionNum_Unknown_15Law)
            minCv = 10
            minCp = 0.1

            sectionObj = New CommonRootFinders.Brent(VelGuess, minCp, minCv, VelLowerBound, VelUpperBound, GasTranSettings.GeneralInternalIterationLimit,
                                                     GasTranSettings.InlineCv_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0)
            Do
                Vel_Up_OneDir = sectionObj.GetNextEvaluation(False)
                Try
                    PStat_Up_OneDir = PlusVar_Up + Eq1Param_Up * Vel_Up_OneDir
                    ' Trial velocities that give near-zero or negative upstream pressure are
                    ' rejected instead of evaluated.
                    If PStat_Up_OneDir <= 10 ^ -10 Then
                        sectionObj.AddErroredEvaluation(Vel_Up_OneDir)
                    Else
                        ' On a flow reversal, the gas now arriving carries the other side's old
                        ' stagnation enthalpy, so density comes from the equation of state.
                        ' Otherwise the upstream compatibility relation gives density directly.
                        If InlineState = InlineFlowStateEnum.RefPositive_Reversal Or InlineState = InlineFlowStateEnum.RefNegative_Reversal Then
                            HStag_Down_OneDir = PipeObj(JunctionNum_Known_15Law).EnthalpyStagSecOld(SectionNum_Known_15Law)
                            HStat_Up_OneDir = StaticEnthalpy_From_StagEnthalpy(HStag_Down_OneDir, Vel_Up_OneDir)
                            HStag_Up_OneDir = HStag_Down_OneDir
                            RhoStat_Up_OneDir = XStream_Density_Static(PStat_Up_OneDir, -1, HStat_Up_OneDir)
                        Else
                            RhoStat_Up_OneDir = Eq2Param_Up + Eq3Param_Up * PStat_Up_OneDir
                            HStat_Up_OneDir = XStream_Enthalpy_Static(PStat_Up_OneDir, RhoStat_Up_OneDir, -1)
                            HStag_Up_OneDir = StagEnthalpy_From_StaticEnthalpy(HStat_Up_OneDir, Vel_Up_OneDir)
                        End If

                        ' Pipe-side mass flow for this trial velocity, using the reduced solver
                        ' area of the upstream section.
                        MassFlow_SectUnknownJct = RhoStat_Up_OneDir * Vel_Up_OneDir * PipeObj(JunctionNum_Unknown_15Law).Area(diaChangeEnum.diaSolverReduced)
                        SonicVel = Sqrt(Gamma_Up * PStat_Up_OneDir * 32.17404 / (RhoStat_Up_OneDir * 0.0069444438888889))
                        Mach = Vel_Up_OneDir / SonicVel

                        ' The downstream pipe end is driven by the same mass flow and stagnation
                        ' enthalpy, which gives its static pressure for the pressure-ratio test.
                        Boundary_Known_MassFlow(PStat_Down_OneDir, Vel_Down_OneDir, RhoStat_Down_OneDir, IsChokedNOneDir, SectionNum_Known_15Law, JunctionNum_Known_15Law,
                                                MassFlow_SectUnknownJct, StatePropertyTypeEnum.hStag, HStag_Up_OneDir, 0)
                        If TransientSolverError Then
                            GasTranSettings.GasTranDebug_AddMessage("Inline Cv internal boundary failure", Junction, -1, True, False)
                            ' The global error is cleared so that a single bad trial velocity does
                            ' not abort the transient. The trial is only marked failed, and the
                            ' search goes on.
                            TransientSolverError = SolverErrorEnum.NO_ERRORS
                            sectionObj.AddErroredEvaluation(Vel_Up_OneDir)
                            Continue Do
                        End If

                        ' Pressure-drop ratio x. Above the choke limit, x is capped at that limit
                        ' and the trial is flagged as choked. IsChokedLocal keeps the result of
                        ' the last evaluated trial.
                        Dim StaticDiff As Double = (PStat_Up_OneDir - PStat_Down_OneDir) / PStat_Up_OneDir
                        If StaticDiff > XT_EffectiveChokePressureRatio Then
                            IsChokedLocal = True
                            ExpansionFactor = XT_EffectiveChokePressureRatio
                        Else
                            IsChokedLocal = False
                            ExpansionFactor = StaticDiff
                        End If
                        Dim EffectivePressureRatioCoefficient As Double
                        ' Expansion factor Y = 1 - x/(3*limit). Example: x 0.2 with a limit of 0.6
                        ' gives Y = 1 - 0.2/1.8 = 0.889. At the cap, Y = 2/3.
                        EffectivePressureRatioCoefficient = 1 - ExpansionFactor / (3 * XT_EffectiveChokePressureRatio)

                        Select Case InlineState
                            Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
                                ' Valve mass flow =
                                ' Cv*63.3*opening*Y*sign(x)*sqrt(|x|*P_up*rho_up)/3600. The sign
                                ' keeps the flow direction consistent when the downstream pressure
                                ' exceeds the upstream pressure.
                                ActualMassFlow = Cv * FlowCharNonChoked * ValveOpeningFrac * EffectivePressureRatioCoefficient * Sign(ExpansionFactor) * Sqrt(Abs(ExpansionFactor) * PStat_Up_OneDir * RhoStat_Up_OneDir) / 3600
                            Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
                                'Note that as the Cv and all are a function of pressure drop, we just assume that the Cv is set up with a positive direction of pressures in mind.
                                ActualMassFlow = -Cv * FlowCharNonChoked * ValveOpeningFrac * EffectivePressureRatioCoefficient * Sign(ExpansionFactor) * Sqrt(Abs(ExpansionFactor) * PStat_Up_OneDir * RhoStat_Up_OneDir) / 3600
                        End Select

                        ' The root is the velocity at which the valve equation and the pipe
                        ' characteristic agree on mass flow.
                        objFunc = ActualMassFlow - MassFlow_SectUnknownJct
                        sectionObj.AddEvaluation(Vel_Up_OneDir, objFunc)
                    End If

                Catch ex As Exception
                    sectionObj.AddErroredEvaluation(Vel_Up_OneDir)
                End Try

            Loop Until sectionObj.IterationComplete(Status)

            ' A nonzero status means the search did not converge within the iteration limit and
            ' tolerance. The routine flags the error and returns without writing its ByRef
            ' outputs.
            If Status Then
                GasTranSettings.GasTranDebug_AddMessage("Inline Cv Convergence failure", Junction, -1, True, False)
                TransientSolverError = SolverErrorEnum.GASTRAN_FLOWCOEFF_INLINE_SUBSONIC_CONVERGENCE
                Exit Sub
            End If

        End If

        'Check for sonic choking 
        Boundary_Inline_Check_Sonic(PStat_Up_OneDir, Vel_Up_OneDir, RhoStat_Up_OneDir, PStat_Down_OneDir, Vel_Down_OneDir, RhoStat_Down_OneDir, IsChokedSonic, InlineState, Junction, GasTranSettings.MachChoke, 0, False)

        ' Choking is reported if the Mach check, the pressure-ratio cap, or the downstream
        ' mass-flow boundary detected it.
        If IsChokedSonic = True Or IsChokedLocal = True Or IsChokedNOneDir = True Then
            IsChoked = True
        End If

        'Return the values according to the flow direction
        Select Case InlineState
            Case InlineFlowStateEnum.NoFlow, _
                InlineFlowStateEnum.RefPositive, _
                InlineFlowStateEnum.RefPositive_Reversal
                PStat_Up = PStat_Up_OneDir
                RhoStat_Up = RhoStat_Up_OneDir
                Vel_Up = Vel_Up_OneDir
                PStat_Down = PStat_Down_OneDir
                RhoStat_Down = RhoStat_Down_OneDir
                Vel_Down = Vel_Down_OneDir

            ' Negative orientation swaps the flow-direction results back, so that the outputs
            ' match the pipes' reference upstream and downstream ends.
            Case InlineFlowStateEnum.RefNegative, _
                InlineFlowStateEnum.RefNegative_Reversal
                PStat_Down = PStat_Up_OneDir
                RhoStat_Down = RhoStat_Up_OneDir
                Vel_Down = Vel_Up_OneDir
                PStat_Up = PStat_Down_OneDir
                RhoStat_Up = RhoStat_Down_OneDir
                Vel_Up = Vel_Down_OneDir
        End Select

    End Sub


End Module
