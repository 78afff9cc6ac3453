' Solves the pressure, velocity and density at both faces of an inline junction joining two pipe
' ends during a transient step. Each routine looks up the two connecting pipe sections and reads
' each side's compatibility constants, used as P = CC1 + CC2·V and Rho = CC3 + CC4·P. It then
' picks a reference (inflow) side from the inline flow state, solves from that side, and maps the
' results back onto the up/down ByRef outputs. The pressure-loss and K-factor routines search the
' inflow velocity with a Brent root finder, rejecting bad guesses. The lossless routine solves
' directly when both areas are equal and otherwise delegates to the K-factor routine with K = 0;
' the no-flow routine sets both velocities to zero. Failures travel through the shared
' TransientSolverError, which inner boundary calls set and these routines reset per guess or leave
' set on exit.
Option Strict Off
Option Explicit On

Partial Module SolverGasTransCalc

#Region "Boundary"

#Region "Inline Components"

	''' <summary>
	''' Calculates flow conditions thru and end Inline Cd component using known upstream condtions.
	''' </summary>
	''' <param name="PStat_Up"></param>
	''' <param name="Vel_Up"></param>
	''' <param name="RhoStat_Up"></param>
	''' <param name="PStat_Down"></param>
	''' <param name="Vel_Down"></param>
	''' <param name="RhoStat_Down"></param>
	''' <param name="Junction"></param>
	''' <param name="CdA"></param>
	''' <remarks></remarks>
	Friend Sub Boundary_Inline_GeneralPressureLoss(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double, ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByRef IsChoked As Boolean, ByVal Junction As Integer, Optional ByVal CdA As Double = 0)

		' Searches the reference-side inflow velocity until the mass flow entering matches the
		' mass flow leaving the other side. The outlet pressure is the inflow pressure plus the
		' resistance-curve loss, and the outlet carries the inflow stagnation enthalpy. IsChoked
		' is only ever set True here, never cleared, so the caller must reset it. On convergence
		' failure the sub exits before writing any ByRef output.
		Dim PipeUpID As Integer
		Dim PipeUpSectionNum As Integer
		Dim PipeDownID As Integer
		Dim PipeDownSectionNum As Integer
		Call GetConnectingPipeSectionNums(Junction, PipeUpID, PipeUpSectionNum, PipeDownID, PipeDownSectionNum)
		Dim InlineFlowState As InlineFlowStateEnum = Get_InlineFlowState(Junction)

		'Set Reference Pipe Constants
		Dim PipeRefSectionNum As Integer
		Dim PipeRefID As Integer
		Dim PipeOtherSectionNum As Integer
		Dim PipeOtherID As Integer
		' No-flow and positive states take the upstream pipe as reference; negative states swap
		' sides so the solve below is always written from the inflow side.
		Select Case InlineFlowState
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PipeRefID = PipeUpID
				PipeRefSectionNum = PipeUpSectionNum
				PipeOtherID = PipeDownID
				PipeOtherSectionNum = PipeDownSectionNum
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PipeRefID = PipeDownID
				PipeRefSectionNum = PipeDownSectionNum
				PipeOtherID = PipeUpID
				PipeOtherSectionNum = PipeUpSectionNum
		End Select
		Dim CC1RefConstant As Double
		Dim CC2RefConstant As Double
		Dim CC3RefConstant As Double
		Dim CC4RefConstant As Double
		Call Get_CompatibilityConstants(CC1RefConstant, CC2RefConstant, CC3RefConstant, CC4RefConstant, PipeRefSectionNum, PipeRefID)
		Dim CC1OtherConstant As Double
		Dim CC2OtherConstant As Double
		Dim CC3OtherConstant As Double
		Dim CC4OtherConstant As Double
		Call Get_CompatibilityConstants(CC1OtherConstant, CC2OtherConstant, CC3OtherConstant, CC4OtherConstant, PipeOtherSectionNum, PipeOtherID)


		Dim P1 As Double
		Dim Vel_In As Double
		Dim Rho1 As Double
		Dim P2 As Double
		Dim V2 As Double
		Dim Rho2 As Double
		Dim StaticChoked As Boolean = False
		Dim InUpDnMachValid As Boolean = False
		Dim CdAChoked As Boolean = False

		' No root search is needed here; IsChoked is left untouched on this path.
		If InlineFlowState = InlineFlowStateEnum.NoFlow Then
			Call Boundary_Inline_NoFlow(P1, Vel_In, Rho1, P2, V2, Rho2, Junction)
		Else

			'Setup Upstream Boundary - solve for velocity by matching resistance curve
			Dim Flow_Ref As Double
			Dim Flow_Other As Double
			' Brackets the velocity search on one side of zero. -CC1/CC2 is the velocity where P1
			' = CC1 + CC2·V reaches zero, e.g. CC1 = 100, CC2 = -2 gives 50 and P1 = 0, so the
			' bracket also stops at that velocity.
			Select Case InlineFlowState
				Case InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
					Flow_Ref = 0.0#
					Flow_Other = Math.Min(PipeObj(PipeRefID).Gridspeed / GasTranSettings.GridCourantFactor, -CC1RefConstant / CC2RefConstant)
				Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
					Flow_Ref = Math.Min(-PipeObj(PipeRefID).Gridspeed / GasTranSettings.GridCourantFactor, -CC1RefConstant / CC2RefConstant)
					Flow_Other = 0.0#
			End Select
			Dim VeU As Double = PipeObj(PipeRefID).VelSecOld(PipeRefSectionNum)
			Dim Vu As Double
			Dim Vu_Max = 1.0#
			Dim Vu_Delta = 0.05#
			' The search is seeded with the reference section's previous-level velocity, together
			' with the bracket, step, maximum, iteration limit and tolerance.
			Dim Brent_Guess1 As New CommonRootFinders.Brent(VeU, Vu_Delta, Vu_Max, Flow_Ref, Flow_Other, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.InlineResistCurve_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
			Dim RootFinderError As CommonRootFinders.RootFinderErrorEnum

			Dim GammaUp = PipeObj(PipeRefID).GammaSecOld(PipeRefSectionNum)
			Dim GammaDown = PipeObj(PipeOtherID).GammaSecOld(PipeOtherSectionNum)
			Dim HStat2_In As Double
			Dim HStat1_In As Double
			Dim HStag1_In As Double
			' Each pass evaluates one guess; any guess that fails is reported as errored so the
			' root finder moves away from it instead of stopping.
			Do
				'Guess inflow velocities based on guesses from brent solver
				Vel_In = Brent_Guess1.GetNextEvaluation(False)
				Try
					'Solve partially (only known constants needed for resistance curve) for inflow state guess
					P1 = CC1RefConstant + CC2RefConstant * Vel_In
					' In reversal states the inflow enthalpy comes from the other pipe's old
					' stagnation enthalpy, and density is found from pressure and enthalpy rather
					' than the linear density relation. HStat2_In holds a stagnation value, so
					' HStag1_In equals it.
					If InlineFlowState = InlineFlowStateEnum.RefPositive_Reversal Or InlineFlowState = InlineFlowStateEnum.RefNegative_Reversal Then
						HStat2_In = PipeObj(PipeOtherID).EnthalpyStagSecOld(PipeOtherSectionNum)
						HStat1_In = StaticEnthalpy_From_StagEnthalpy(HStat2_In, Vel_In)
						HStag1_In = HStat2_In
						Rho1 = XSTREAM_Density_Static(P1, -1.0#, HStat1_In)
					Else
						Rho1 = CC3RefConstant + CC4RefConstant * P1
						HStat1_In = XSTREAM_Enthalpy_Static(P1, Rho1, -1.0#)
						HStag1_In = StagEnthalpy_From_StaticEnthalpy(HStat1_In, Vel_In)
					End If
					Dim Flow As Double = Rho1 * Vel_In * PipeObj(PipeRefID).Area(diaChangeEnum.diaSolverReduced)
					Dim PressureLoss As Double = Get_ResistanceCurveStaticPressureLossKnownInflow(Junction, PipeRefID, P1, Vel_In, Rho1)
					' A guess whose loss drives the outlet pressure below zero is rejected.
					P2 = P1 + PressureLoss
					If P2 < 0.0# Then
						Brent_Guess1.AddErroredEvaluation(Vel_In)
						Continue Do
					End If

					'CheckSubsonicChoked
					Dim C_Up = Math.Sqrt(GammaUp * P1 * 32.17404 / (Rho1 * 0.0069444438888889))
					Dim M_Up = Vel_In / C_Up
					If Math.Abs(M_Up) > 1.0# Or Double.IsNaN(M_Up) Then
						Brent_Guess1.AddErroredEvaluation(Vel_In)
						Continue Do
					End If

					'Setup Downstream Constraint - pass all lost energy to outgoing flow
					V2 = (P2 - CC1OtherConstant) / CC2OtherConstant
					Dim HStat2_Out As Double = StaticEnthalpy_From_StagEnthalpy(HStag1_In, V2)
					Dim TStat2_Out As Double = XSTREAM_Temp_Static(P2, -1.0#, HStat2_Out)
					Call Boundary_Known_StaticPT(P2, V2, Rho2, StaticChoked, PipeOtherSectionNum, PipeOtherID, P2, TStat2_Out, 0.0#, 0.0#)
					' The error flag is cleared before rejecting the guess so the next evaluation
					' does not start in a failed state.
					If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then
						TransientSolverError = SolverErrorEnum.NO_ERRORS
						GasTranSettings.GasTranDebug_AddMessage("Generalized Pressure Delta - Internal Outflow Static Boundary Failure", Junction, -1, True, False)
						Brent_Guess1.AddErroredEvaluation(Vel_In)
						Continue Do
					End If

					'Evaluate Resistance Curve Error Function
					Dim Flow_Other_New As Double
					Dim HStat2_Out_Temp As Double
					Flow_Other_New = Rho2 * V2 * PipeObj(PipeOtherID).Area(diaChangeEnum.diaSolverReduced)
					' The root is where mass is conserved: inflow mass flow minus the other side's
					' mass flow, each using its own solver-reduced area.
					Dim ErrorFunc As Double = Flow - Flow_Other_New
					Brent_Guess1.AddEvaluation(Vel_In, ErrorFunc)
				Catch ex As Exception
					Brent_Guess1.AddErroredEvaluation(Vel_In)
				End Try
			Loop Until Brent_Guess1.IterationComplete(RootFinderError)

			' The outputs keep their incoming values on this exit, and the error stays set for the
			' caller.
			If RootFinderError <> CommonRootFinders.RootFinderErrorEnum.NO_ERRORS Then
				GasTranSettings.GasTranDebug_AddMessage("Resistance Curve Convergence Problem", Junction, -1, True, False)
				TransientSolverError = SolverErrorEnum.GASTRAN_RESISTANCECURVE_CONVERGENCE
				Exit Sub
			End If

			'Now that upstream static pressure is calculated, check against CdA
			If CdA <> 0.0# Then
				Dim PotentialSonicMassFlow As Double = XStream_SonicArea(P1, Vel_In, Rho1, GammaUp, PipeObj(PipeRefID).Area(diaChangeEnum.diaSolverReduced))
				If PotentialSonicMassFlow > CdA Then
					CdAChoked = True
					Call Boundary_Inline_CdA(P1, Vel_In, Rho1, P2, V2, Rho2, Junction, CdA, 0.0#)
				End If
			End If

			'Check for validity of velocity - for supersonic then go to pressure boundary
			Call Boundary_Inline_Check_Sonic(P1, Vel_In, Rho1, P2, V2, Rho2, InUpDnMachValid, InlineFlowState, Junction, GasTranSettings.MachChoke, 0.0#, False)
			' Any one of the sonic check, a choked static boundary or a choked CdA marks the
			' junction choked.
			If InUpDnMachValid Or StaticChoked Or CdAChoked Then IsChoked = True

		End If

		'Store Reference Constants based on flow direction
		Select Case InlineFlowState
			' Reference results go to the up outputs for no-flow and positive states and to the
			' down outputs for negative states, undoing the earlier swap.
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PStat_Up = P1
				RhoStat_Up = Rho1
				Vel_Up = Vel_In
				PStat_Down = P2
				RhoStat_Down = Rho2
				Vel_Down = V2
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PStat_Down = P1
				RhoStat_Down = Rho1
				Vel_Down = Vel_In
				PStat_Up = P2
				RhoStat_Up = Rho2
				Vel_Up = V2
		End Select

	End Sub

	''' <summary>
	''' Solves upstream and downstream boundary conditions for an inline K factor component.
	''' </summary>
	''' <param name="PStat_Up"></param>
	''' <param name="Vel_Up"></param>
	''' <param name="RhoStat_Up"></param>
	''' <param name="PStat_Down"></param>
	''' <param name="Vel_Down"></param>
	''' <param name="RhoStat_Down"></param>
	''' <param name="IsChoked"></param>
	''' <param name="Junction"></param>
	''' <param name="KFactor"></param>
	''' <param name="CdA"></param>
	''' <param name="EnergyFlow_Added"></param>
	''' <remarks></remarks>
	Private Sub Boundary_Inline_KFactor(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double, ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByRef IsChoked As Boolean, ByVal Junction As Integer, ByVal KFactor As Double, Optional ByVal CdA As Double = 0, Optional ByVal EnergyFlow_Added As Double = 0)

		' Searches the inflow velocity until the stagnation-pressure drop across the junction
		' equals the K-factor loss term. The other side is fixed by the inflow mass flow and an
		' outlet stagnation enthalpy raised by EnergyFlow_Added per unit mass flow. A KFactor of
		' -1 forces the no-flow solution.
		Dim PipeUpID As Integer
		Dim PipeUpSectionNum As Integer
		Dim PipeDownID As Integer
		Dim PipeDownSectionNum As Integer
		Call GetConnectingPipeSectionNums(Junction, PipeUpID, PipeUpSectionNum, PipeDownID, PipeDownSectionNum)
		Dim InlineFlowState As InlineFlowStateEnum = Get_InlineFlowState(Junction)

		'Set Reference Pipe Constants
		Dim PipeRefSectionNum As Integer
		Dim PipeRefID As Integer
		Dim PipeOtherSectionNum As Integer
		Dim PipeOtherID As Integer
		Select Case InlineFlowState
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PipeRefID = PipeUpID
				PipeRefSectionNum = PipeUpSectionNum
				PipeOtherID = PipeDownID
				PipeOtherSectionNum = PipeDownSectionNum
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PipeRefID = PipeDownID
				PipeRefSectionNum = PipeDownSectionNum
				PipeOtherID = PipeUpID
				PipeOtherSectionNum = PipeUpSectionNum
		End Select
		Dim CC1RefConstant As Double
		Dim CC2RefConstant As Double
		Dim CC3RefConstant As Double
		Dim CC4RefConstant As Double
		Call Get_CompatibilityConstants(CC1RefConstant, CC2RefConstant, CC3RefConstant, CC4RefConstant, PipeRefSectionNum, PipeRefID)
		Dim CC1OtherConstant As Double
		Dim CC2OtherConstant As Double
		Dim CC3OtherConstant As Double
		Dim CC4OtherConstant As Double
		Call Get_CompatibilityConstants(CC1OtherConstant, CC2OtherConstant, CC3OtherConstant, CC4OtherConstant, PipeOtherSectionNum, PipeOtherID)

		Dim GammaRef = PipeObj(PipeRefID).GammaSecOld(PipeRefSectionNum)
		Dim GammaOther = PipeObj(PipeOtherID).GammaSecOld(PipeOtherSectionNum)

		Dim P1 As Double
		Dim Vel_In As Double
		Dim Rho1 As Double
		Dim P2 As Double
		Dim V2 As Double
		Dim Rho2 As Double
		Dim InUpDnMachValid As Boolean = False
		Dim CdAChoked As Boolean = False
		Dim MassFlowChoked As Boolean = False

		' For negative states the arguments are passed swapped, so P1 ends up holding the
		' reference (downstream pipe) side, as the final mapping expects.
		If KFactor = -1.0# Or InlineFlowState = InlineFlowStateEnum.NoFlow Then
			Select Case InlineFlowState
				Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
					Call Boundary_Inline_NoFlow(P1, Vel_In, Rho1, P2, V2, Rho2, Junction)
				Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
					Call Boundary_Inline_NoFlow(P2, V2, Rho2, P1, Vel_In, Rho1, Junction)
			End Select
		Else

			'Setup Upstream Boundary - solve for velocity by matching resistance curve
			Dim Flow_Ref As Double = 0.0#
			' Unlike the pressure-loss routine, the bracket runs from 0 up to the smaller of the
			' grid-speed limit and the zero-pressure velocity for every flowing state.
			Dim Flow_Other As Double = Math.Min(PipeObj(PipeRefID).Gridspeed / GasTranSettings.GridCourantFactor, -CC1RefConstant / CC2RefConstant)

			Dim VeU As Double = PipeObj(PipeRefID).VelSecOld(PipeRefSectionNum)
			Dim Vu_Max = 10.0#
			Dim Vu_Delta = 0.1#
			Dim Brent_Guess1 As New CommonRootFinders.Brent(VeU, Vu_Delta, Vu_Max, Flow_Ref, Flow_Other, GasTranSettings.GeneralInternalIterationLimit, GasTranSettings.InlineKFactor_Tol, GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0#)
			Dim RootFinderError As CommonRootFinders.RootFinderErrorEnum
			Do
				'Guess inflow velocities based on guesses from brent solver
				Vel_In = Brent_Guess1.GetNextEvaluation(False)
				Try
					'Solve partially (only known constants needed for resistance curve) for inflow state guess
					P1 = CC1RefConstant + CC2RefConstant * Vel_In
					Dim HStat1_In As Double
					' Reversal states here read the reference pipe's own old stagnation enthalpy,
					' not the other pipe's.
					If InlineFlowState = InlineFlowStateEnum.RefPositive_Reversal Or InlineFlowState = InlineFlowStateEnum.RefNegative_Reversal Then
						Dim HStat2_In As Double = PipeObj(PipeRefID).EnthalpyStagSecOld(PipeRefSectionNum)
						HStat1_In = StaticEnthalpy_From_StagEnthalpy(HStat2_In, Vel_In)
						Rho1 = XSTREAM_Density_Static(P1, -1.0#, HStat1_In)  's1 state
					Else
						Rho1 = CC3RefConstant + CC4RefConstant * P1 'p1 state
					End If

					Dim Flow = Rho1 * Vel_In * PipeObj(PipeRefID).Area(diaChangeEnum.diaSolverReduced)

					Dim Usonic = Math.Sqrt(GammaRef * P1 * 32.17404 / (Rho1 * 0.0069444438888889))
					Dim Mup = Vel_In / Usonic

					' Guesses that are supersonic at the inflow face, or that give NaN from a
					' negative P1/Rho1, are rejected before the outlet boundary is solved.
					If Math.Abs(Mup) > 1.0# Or Double.IsNaN(Mup) Then
						Brent_Guess1.AddErroredEvaluation(Vel_In)
						Continue Do
					End If

					Flow = Rho1 * Vel_In * PipeObj(PipeRefID).Area(diaChangeEnum.diaSolverReduced)
					Dim ito As Double = Flow

					' The static enthalpy is recomputed from P1 and Rho1 on both branches,
					' overwriting the reversal value above.
					HStat1_In = XSTREAM_Enthalpy_Static(P1, Rho1, -1.0#)
					Dim HStag1 As Double = StagEnthalpy_From_StaticEnthalpy(HStat1_In, Vel_In)

					' The outlet stagnation enthalpy is the total energy flow divided by the mass
					' flow magnitude. E.g. HStag1 = 500, Flow = -2, EnergyFlow_Added = 100 gives
					' 1000 + 100 = 1100, and 1100 / 2 = 550. At zero flow it falls back to HStag1,
					' avoiding division by zero and ignoring the added energy.
					Dim check = HStag1 * Math.Abs(Flow)
					Dim ito2 As Double = check + EnergyFlow_Added

					'Setup Downstream Constraint - pass energy as flow work or added thrust force to flow
					Dim Error_Rate As Double
					If (ito = 0.0#) Then
						Error_Rate = HStag1
					Else
						Error_Rate = (ito2) / (Math.Abs(ito))
					End If

					' The other side is solved from the known mass flow and stagnation enthalpy;
					' it can report choking through MassFlowChoked.
					Call Boundary_Known_MassFlow(P2, V2, Rho2, MassFlowChoked, PipeOtherSectionNum, PipeOtherID, ito, StatePropertyTypeEnum.hStag, Error_Rate, 0.0#)

					If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then
						GasTranSettings.GasTranDebug_AddMessage("Inline K Factor Internal Mass Boundary Convergence Failure", Junction, -1, True, False)
						TransientSolverError = SolverErrorEnum.NO_ERRORS
						Brent_Guess1.AddErroredEvaluation(Vel_In)
						Continue Do
					End If
					' Stagnation pressures on both sides use the isentropic relation with each
					' side's own Mach number and gamma.
					Dim P1_ST As Double = StagPressure_From_StaticPressure_Isentropic(P1, Mup, GammaRef)
					Dim Ddown = Math.Sqrt(GammaOther * P2 * 32.17404 / (Rho2 * 0.0069444438888889))
					Dim Mupdown = V2 / Ddown
					Dim P2_ST As Double = StagPressure_From_StaticPressure_Isentropic(P2, Mupdown, GammaOther)

					Dim ErrorFunc As Double
					' The residual is the K-factor dynamic-pressure loss minus the
					' stagnation-pressure drop. With K = 0, as passed by the lossless routine, the
					' root is equal stagnation pressures on both sides.
					Dim Diffp As Double = 0.5 * KFactor * Rho1 * (Vel_In ^ 2) * 0.0069444438888889 / 32.17404
					ErrorFunc = Diffp - (P1_ST - P2_ST)

					Brent_Guess1.AddEvaluation(Vel_In, ErrorFunc)
				Catch ex As Exception
					Brent_Guess1.AddErroredEvaluation(Vel_In)
				End Try
			Loop Until Brent_Guess1.IterationComplete(RootFinderError)

			'Check for Sub/Trans/Supersonic
			If RootFinderError <> CommonRootFinders.RootFinderErrorEnum.NO_ERRORS Then
				' A failed search is not fatal if the sonic check, run with its final flag True,
				' finds a valid state; only when it does not is the error raised and the sub left
				' with the outputs unchanged.
				Call Boundary_Inline_Check_Sonic(P1, Vel_In, Rho1, P2, V2, Rho2, InUpDnMachValid, InlineFlowState, Junction, GasTranSettings.MachChoke, EnergyFlow_Added, True)
				If InUpDnMachValid = False Then
					GasTranSettings.GasTranDebug_AddMessage("Inline K Factor Subsonic Convergence Failure", Junction, -1, True, False)
					TransientSolverError = SolverErrorEnum.GASTRAN_KFACTOR_INLINE_SUBSONIC_CONVERGENCE
					Exit Sub
				End If
			End If

			'Now that upstream static pressure is calculated, check against CdA
			If CdA <> 0.0# Then
				' Unlike the pressure-loss routine, an error from the CdA solution stops this sub
				' before the outputs are written.
				Dim PotentialSonicMassFlow As Double = XStream_SonicArea(P1, Vel_In, Rho1, GammaRef, PipeObj(PipeRefID).Area(diaChangeEnum.diaSolverReduced))
				If PotentialSonicMassFlow > CdA Then
					CdAChoked = True
					Call Boundary_Inline_CdA(P1, Vel_In, Rho1, P2, V2, Rho2, Junction, CdA, EnergyFlow_Added)
					If TransientSolverError <> SolverErrorEnum.NO_ERRORS Then
						Exit Sub
					End If
				End If
			End If

		End If

		' The sonic check runs on every path, including the no-flow one, before the results are
		' mapped back.
		Call Boundary_Inline_Check_Sonic(P1, Vel_In, Rho1, P2, V2, Rho2, InUpDnMachValid, InlineFlowState, Junction, GasTranSettings.MachChoke, EnergyFlow_Added, False)
		If InUpDnMachValid Or CdAChoked Or MassFlowChoked Then IsChoked = True

		'Store Reference Constants based on flow direction
		Select Case InlineFlowState
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PStat_Up = P1
				RhoStat_Up = Rho1
				Vel_Up = Vel_In
				PStat_Down = P2
				RhoStat_Down = Rho2
				Vel_Down = V2
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PStat_Down = P1
				RhoStat_Down = Rho1
				Vel_Down = Vel_In
				PStat_Up = P2
				RhoStat_Up = Rho2
				Vel_Up = V2
		End Select

	End Sub

	''' <summary>
	''' Calculates flow conditions thru an Inline Lossless Junction Component using known upstream condtions.
	''' <para></para>
	''' Used for all 2 connection lossless inline components.
	''' </summary>
	Private Sub Boundary_Inline_Lossless(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double, ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByRef IsChoked As Boolean, ByVal Junction As Integer)

		' With equal areas both faces share one static pressure and density, so the velocity is
		' solved in closed form from the two compatibility lines. With unequal areas it hands off
		' to the K-factor solve with K, CdA and added energy all zero.
		Dim PipeUpSectionNum As Integer
		Dim PipeUpID As Integer
		Dim PipeDownSectionNum As Integer
		Dim PipeDownID As Integer
		Call GetConnectingPipeSectionNums(Junction, PipeUpID, PipeUpSectionNum, PipeDownID, PipeDownSectionNum)

		Dim CC1Up As Double
		Dim CC2Up As Double
		Dim CC3Up As Double
		Dim CC4Up As Double
		Call Get_CompatibilityConstants(CC1Up, CC2Up, CC3Up, CC4Up, PipeUpSectionNum, PipeUpID)
		Dim CC1Down As Double
		Dim CC2Down As Double
		Dim CC3Down As Double
		Dim CC4Down As Double
		Call Get_CompatibilityConstants(CC1Down, CC2Down, CC3Down, CC4Down, PipeDownSectionNum, PipeDownID)

		' This tests the areas for exact equality; any difference at all takes the K-factor path.
		If PipeObj(PipeUpID).Area(diaChangeEnum.diaSolverReduced) = PipeObj(PipeDownID).Area(diaChangeEnum.diaSolverReduced) Then
			' Equating the two compatibility lines gives the shared speed, e.g. CC1Up = 110,
			' CC1Down = 100 and |CC2| = 5 on each side gives 10 / 10 = 1. The section numbers,
			' zero or positive, then decide which velocity takes the negative sign.
			Vel_Up = (CC1Up - CC1Down) / (Math.Abs(CC2Up) + Math.Abs(CC2Down))
			If PipeUpSectionNum > 0 And PipeDownSectionNum > 0 Then
				Vel_Down = -Vel_Up
			ElseIf PipeUpSectionNum = 0 And PipeDownSectionNum = 0 Then
				Vel_Down = Vel_Up
				Vel_Up = -Vel_Up
			Else
				Vel_Down = Vel_Up
			End If
			PStat_Up = CC1Up + CC2Up * Vel_Up
			' Density uses the upstream linear relation unless its CC3 is zero, then the
			' downstream one, both evaluated at the shared pressure.
			If CC3Up <> 0.0# Then
				RhoStat_Up = CC3Up + CC4Up * PStat_Up
			Else
				RhoStat_Up = CC3Down + CC4Down * PStat_Up
			End If
			RhoStat_Down = RhoStat_Up
			PStat_Down = PStat_Up
		Else
			Boundary_Inline_KFactor(PStat_Up, Vel_Up, RhoStat_Up, PStat_Down, Vel_Down, RhoStat_Down, IsChoked, Junction, 0.0, 0.0, 0.0)
		End If

	End Sub

#End Region

	''' <summary>
	''' Sets the statics states (pressure, density) to have no flow through this connection.
	''' </summary>
	Private Sub Boundary_Inline_NoFlow(ByRef PStat_Up As Double, ByRef Vel_Up As Double, ByRef RhoStat_Up As Double, ByRef PStat_Down As Double, ByRef Vel_Down As Double, ByRef RhoStat_Down As Double, ByVal Junction As Integer)

		' Gives each side zero velocity and its own CC1 as static pressure, since CC1 + CC2·0 =
		' CC1. Each side's density comes from its linear relation or from old stagnation enthalpy.
		' Junction is used only to find the two pipes and the flow state.
		Dim PipeUpID As Integer
		Dim PipeUpSectionNum As Integer
		Dim PipeDownID As Integer
		Dim PipeDownSectionNum As Integer
		Call GetConnectingPipeSectionNums(Junction, PipeUpID, PipeUpSectionNum, PipeDownID, PipeDownSectionNum)
		Dim InlineFlowState As InlineFlowStateEnum = Get_InlineFlowState(Junction)

		'Set Reference Pipe Constants
		Dim PipeRefSectionNum As Integer
		Dim PipeRefID As Integer
		Dim PipeOtherSectionNum As Integer
		Dim PipeOtherID As Integer
		Select Case InlineFlowState
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PipeRefID = PipeUpID
				PipeRefSectionNum = PipeUpSectionNum
				PipeOtherID = PipeDownID
				PipeOtherSectionNum = PipeDownSectionNum
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PipeRefID = PipeDownID
				PipeRefSectionNum = PipeDownSectionNum
				PipeOtherID = PipeUpID
				PipeOtherSectionNum = PipeUpSectionNum
		End Select
		Dim CC1RefConstant As Double
		Dim CC2RefConstant As Double
		Dim CC3RefConstant As Double
		Dim CC4RefConstant As Double
		Call Get_CompatibilityConstants(CC1RefConstant, CC2RefConstant, CC3RefConstant, CC4RefConstant, PipeRefSectionNum, PipeRefID)
		Dim CC1OtherConstant As Double
		Dim CC2OtherConstant As Double
		Dim CC3OtherConstant As Double
		Dim CC4OtherConstant As Double
		Call Get_CompatibilityConstants(CC1OtherConstant, CC2OtherConstant, CC3OtherConstant, CC4OtherConstant, PipeOtherSectionNum, PipeOtherID)

		Dim PUp As Double
		Dim VUp As Double
		Dim RhoUp As Double
		Dim PDown As Double
		Dim VDown As Double
		Dim RhoDown As Double

		Select Case InlineFlowState
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PUp = CC1RefConstant
				VUp = 0.0#
				' When the linear density relation has a zero CC3 (no path characteristic reaches
				' the pipe end), density is taken from pressure and old stagnation enthalpy
				' instead, on either side.
				If CC3RefConstant <> 0.0# Then
					RhoUp = CC3RefConstant + CC4RefConstant * PUp
				Else
					RhoUp = XSTREAM_Density_Static(PUp, -1.0#, PipeObj(PipeRefID).EnthalpyStagSecOld(PipeRefSectionNum))
				End If
				' The other side's pressure and velocity are the same on both branches; only its
				' density source depends on whether its CC3 is zero.
				If CC3OtherConstant <> 0.0# Then
					PDown = CC1OtherConstant
					VDown = 0.0#
					RhoDown = CC3OtherConstant + CC4OtherConstant * PDown
				Else
					PDown = CC1OtherConstant
					VDown = 0.0#
					RhoDown = XSTREAM_Density_Static(PDown, -1.0#, PipeObj(PipeOtherID).EnthalpyStagSecOld(PipeOtherSectionNum))
				End If
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PUp = CC1RefConstant
				VUp = 0.0#
				' In negative states the reference density always comes from pressure and old
				' stagnation enthalpy, whatever CC3 holds.
				RhoUp = XSTREAM_Density_Static(PUp, -1.0#, PipeObj(PipeRefID).EnthalpyStagSecOld(PipeRefSectionNum))
				PDown = CC1OtherConstant
				VDown = 0.0#
				If CC3OtherConstant <> 0.0# Then
					RhoDown = CC3OtherConstant + CC4OtherConstant * PDown
				Else
					RhoDown = XSTREAM_Density_Static(PDown, -1.0#, PipeObj(PipeOtherID).EnthalpyStagSecOld(PipeOtherSectionNum))
				End If
		End Select


		'Store Reference Constants based on flow direction
		Select Case InlineFlowState
			' This mapping matches the one in the callers, so a caller that passes its arguments
			' swapped gets the sides back in its own order.
			Case InlineFlowStateEnum.NoFlow, InlineFlowStateEnum.RefPositive, InlineFlowStateEnum.RefPositive_Reversal
				PStat_Up = PUp
				RhoStat_Up = RhoUp
				Vel_Up = VUp
				PStat_Down = PDown
				RhoStat_Down = RhoDown
				Vel_Down = VDown
			Case InlineFlowStateEnum.RefNegative, InlineFlowStateEnum.RefNegative_Reversal
				PStat_Down = PUp
				RhoStat_Down = RhoUp
				Vel_Down = VUp
				PStat_Up = PDown
				RhoStat_Up = RhoDown
				Vel_Up = VDown
		End Select

	End Sub

#End Region

End Module
