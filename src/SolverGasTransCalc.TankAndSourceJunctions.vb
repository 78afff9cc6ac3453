Imports CodeBase.SolveMod
Imports CodeBase.ComponentData
Imports CodeBase.SOLVMOD2
Imports CodeBase.Solver3
Imports CodeBase.Options_Mod
Imports System.Runtime.InteropServices

Partial Module SolverGasTransCalc

''' <summary>
''' A dead end is a zero mass-flow boundary on the junction's first pipe. Temperature is held at the
''' previous step's static temperature of the end section.
''' </summary>
Friend Sub JctCalc_DeadEnd(jct As Integer)

  Dim PipeIndex, PipeSection As Integer
  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver As Double
  Dim Choked As Boolean

  PipeIndex = JctObj(jct).PipeIndex(1)
  PipeSection = Get_PipeSectionAtEnd(jct, PipeIndex, -1)
  Boundary_Known_MassFlow(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, Choked, PipeSection, PipeIndex, 0, StatePropertyTypeEnum.TStat, PipeObj(PipeIndex).TStaticSecOld(PipeSection), 0)
  If TransientSolverError Then Exit Sub
  Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, PipeSection, PipeIndex)

End Sub

''' <summary>
''' Copies the boundary state used for the pipes into the tank's transient fields, so later junction
''' updates read this step's values.
''' </summary>
Friend Sub JctCalc_FiniteTank(jct As Integer, CurrentTime As Single)

  'Description:   Updates pressure, density, etc., in junctions that are either ullage tanks or 
  '               ullage open ends. These junctions serve as flow boundaries. Updating this
  '               information is done in the pipe-solving routine automatically; in effect two flow boundaries 
  '               exist for each junction--the inlet or exit of the pipe. But, when updating the status
  '               of junctions, the transient status stored in the junction object is used. Thus the temporary
  '               pipe values used to establish the flow need to be transferred to the ullage junction object.
  'Inputs:        jct                   junction under consideration
  '               CurrentTime           current solver time
  'Output:        None
  'Called By:     UpdateBoundariesSteady

  Dim PStag, TStag, Density, Mass, InternalEnergy, Volume, HeatRate As Double

  Select Case JctObj(jct).JTank.TankType

    Case JctTankEnum.openend
      'Future versions of the program may be augmented with the ability to change the openend FBC
      'parameters with time. For time being, openends have fixed P,T,and Rho
      'Therefore, the main task in open ends is to set the fluid properties they're like a P,T BC for outlet openends

      PStag = GetControlParameterValue(jct, CurrentTime, Convert.ToSingle(JctObj(jct).JTank.SurfacePressureSteady))
      TStag = GetControlParameterValue(jct, CurrentTime, Convert.ToSingle(JctObj(jct).JTank.TemperatureSteady), , , , , , 2)
      ' An open end is applied as a known stagnation-P,T boundary on all of its pipes, using
      ' control-parameter values at CurrentTime.
      JctCalc_PressureKnown(jct, CurrentTime, KnownPStag:=PStag, KnownTStag:=TStag, IsBranch:=True)
      Density = XStream_Density_Static(PStag, TStag)
      ' Open ends keep their previous mass, internal energy, volume and heat rate. Only pressure,
      ' temperature and density are refreshed at the end of this routine.
      Mass = JctObj(jct).JTank.TransientTankMass
      InternalEnergy = JctObj(jct).JTank.TransientInternalEnergy
      Volume = JctObj(jct).JTank.TransientVolume
      HeatRate = JctObj(jct).JTank.TransientHeatRate

    Case JctTankEnum.ullage

      'model is mass in first timestep without solver, use without solver at all times
      If (GasTranSettings.DisableTransientJunctionBehavior OrElse CurrentTime = 0) Then
        'assume simple tank model

        If (JctObj(jct).JTank.IsReferencePressure) Then
          PStag = JctObj(jct).JTank.TransientTankPressure
          TStag = JctObj(jct).JTank.TransientTankTemperature
          'this ensures pipes downstream of finite tank have correct b.c.
          Call JctCalc_PressureKnown(jct, CurrentTime, KnownPStag:=PStag, KnownTStag:=TStag, IsBranch:=True)
        Else
          ' The tank P and T are read after JctCalc_Branch runs, so any values it leaves in the
          ' tank fields are the ones used.
          Call JctCalc_Branch(jct, CurrentTime)
          PStag = JctObj(jct).JTank.TransientTankPressure
          TStag = JctObj(jct).JTank.TransientTankTemperature
        End If

        Density = XStream_Density_Static(PStag, TStag)
        Mass = Density * JctObj(jct).JTank.TransientVolume
        ' Mass and internal energy are rebuilt from P, T and the current volume, so earlier mass
        ' and energy values are not carried forward in this mode.
        InternalEnergy = (Density * XStream_Enthalpy_Static(PStag, Density) - PStag / 0.0069444438888889 * 0.00128506746) * JctObj(jct).JTank.TransientVolume
        Volume = JctObj(jct).JTank.TransientVolume
        HeatRate = JctObj(jct).JTank.TransientHeatRate

      Else


        'uses same model as in dynamic transient preprocessor
        'sets PStag, TStag, Density, all other references to Finite tank conditions.
        Dim BaseTimeStep As Double = GasTranSettings.GasTranBaseTimeStep
        Dim PStag0 As Double = JctObj(jct).JTank.TransientTankPressure
        Dim TStag0 As Double = JctObj(jct).JTank.TransientTankTemperature

        Dim EndGasVol As Double
        Dim TotalQdot As Double
        ' KnownHeatAndVolume integrates toward the stored transient volume with the stored heat
        ' rate. Every other type keeps the initial volume and adds no heat.
        If JctObj(jct).JTank.FiniteTankThermodynamics = Tank.FiniteTankThermodynamicType.KnownHeatAndVolume Then
          EndGasVol = JctObj(jct).JTank.TransientVolume
          TotalQdot = JctObj(jct).JTank.TransientHeatRate
        Else
          EndGasVol = JctObj(jct).JTank.InitialTankVolumeSolver
          TotalQdot = 0.0
        End If

        Dim GasMass As Double
        Dim InternalEnergy0 As Double
        GasMass = JctObj(jct).JTank.TransientTankMass
        InternalEnergy0 = JctObj(jct).JTank.TransientInternalEnergy
        ' The Volume and HeatRate reported for KnownHeatAndVolume come from control parameters at
        ' CurrentTime, while the integration uses the stored values set above. With no control,
        ' the heat rate falls back to 0.
        If JctObj(jct).JTank.FiniteTankThermodynamics = Tank.FiniteTankThermodynamicType.KnownHeatAndVolume Then
          Volume = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JTank.VolumeSteady, , , , , , 2)
          HeatRate = GetControlParameterValue(jct, CurrentTime, 0)
        Else
          Volume = EndGasVol
          HeatRate = TotalQdot
        End If

        ' Saved before the update so the checks below compare against the previous step's state,
        ' because TransientChoked is read again after the call.
        Dim TransientChokedBeforeUpdate As Boolean = JctObj(jct).TransientChoked
        Boundary_Inline_KnownGasVolume(jct, CurrentTime, JctObj(jct).JTank.FiniteTankThermodynamics, PStag0, TStag0, GasMass, InternalEnergy0, EndGasVol, PStag, TStag, Density, Mass, InternalEnergy, Volume, TotalQdot, HeatRate, JctObj(jct).JTank.UseHighAccuracyTransientMethod, True, True)

        If JctObj(jct).TransientChoked Then
          If Not TransientChokedBeforeUpdate Then
            ' junction conditions are now sonically choked in one or more pipes
            JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked in one or more connected pipes"), CurrentTime)
          End If
        Else
          If TransientChokedBeforeUpdate Then
            ' the flow is no longer sonically choked in any connected pipes
            JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking in all connected pipes"), CurrentTime)
          End If
        End If

      End If

  End Select

  ' Runs for every tank type. For a TankType that neither case handles, all seven locals still
  ' hold 0 and the tank state is written as zeros.
  JctObj(jct).JTank.TransientTankPressure = PStag
  JctObj(jct).JTank.TransientTankTemperature = TStag
  JctObj(jct).JTank.TransientTankDensity = Density
  JctObj(jct).JTank.TransientTankMass = Mass
  JctObj(jct).JTank.TransientInternalEnergy = InternalEnergy
  JctObj(jct).JTank.TransientVolume = Volume
  JctObj(jct).JTank.TransientHeatRate = HeatRate

End Sub

''' <summary>
''' Sets the end conditions of every pipe at a gas-volume junction from stagnation P0, T0, then
''' returns the net mass and energy inflow, density and energy density. A positive PipeIndexSigned
''' is treated as an inlet end and a negative one as an outlet end. InletOpen and OutletOpen choose
''' which ends take P0, T0 and which are closed.
''' </summary>
Private Sub Get_GasVolumeConditions(P0 As Double, T0 As Double, Junction As Integer, ByRef NetMassInflow As Double, ByRef NetEnergyInflowPipes As Double, ByRef Rho As Double, ByRef EnergyDensity As Double, Optional InletOpen As Boolean = True, Optional OutletOpen As Boolean = True)
  'sonic or not a question is buried in this call chain (get_pipesectionatend)
  Dim NumberOfPipes, PipeIndex, PipeIndexSigned, PipeSection As Integer
  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver As Double
  Dim Choked As Boolean
  'knownpT boundary conditions

  Dim LocallySonic As Boolean = False

  NumberOfPipes = JctObj(Junction).NumberOfPipes

  For i As Integer = 0 To NumberOfPipes - 1
    PipeIndexSigned = JctObj(Junction).PipeIndexSigned(i + 1)
    PipeIndex = Math.Abs(PipeIndexSigned)
    PipeSection = Get_PipeSectionAtEnd(Junction, PipeIndex, -1)
    If (Not InletOpen AndAlso PipeIndexSigned > 0) OrElse (Not OutletOpen AndAlso PipeIndexSigned < 0) Then 'end is closed
      Boundary_Known_MassFlow(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, Choked, PipeSection, PipeIndex, 0, StatePropertyTypeEnum.TStat, PipeObj(PipeIndex).TStaticSecOld(PipeSection), 0.0)
    Else 'end is open
      Boundary_Known_StagnationPT(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, Choked, PipeSection, PipeIndex, P0, T0)
    End If
    ' An error stops the loop before TransientChoked is updated, so the junction keeps the choked
    ' state of the previous step.
    If TransientSolverError Then Exit Sub
    Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, PipeSection, PipeIndex)
    If Choked Then LocallySonic = True
  Next

  ' The junction counts as choked if any one pipe choked, because LocallySonic only ever goes from
  ' False to True inside the loop.
  If LocallySonic Then
    JctObj(Junction).TransientChoked = True
  Else
    JctObj(Junction).TransientChoked = False
  End If

  ' When both ends are closed, NetMassInflow, NetEnergyInflowPipes, Rho and EnergyDensity are
  ' never assigned here, so they keep whatever values the caller passed in.
  If InletOpen OrElse OutletOpen Then 'else vessel is totally sealed and mass, energy inflow are zero
    Call Get_SumMassEnergyFlowAtJunction(Junction, NetMassInflow, NetEnergyInflowPipes, True, InletOpen:=InletOpen, OutletOpen:=OutletOpen)
    Rho = XStream_Density_Static(P0, T0)
    ' This is the same energy-density expression used for the simple tank model in
    ' JctCalc_FiniteTank. Keep the two in step so tank energy is computed the same way in both
    ' models.
    EnergyDensity = Rho * XStream_Enthalpy_Static(P0, Rho) - P0 / 0.0069444438888889 * 0.00128506746
  End If


End Sub

''' <summary>
''' Sets a known mass flow and static temperature on the junction's first pipe. The flow is either a
''' steady value plus a sine, or a control-parameter value.
''' </summary>
Friend Sub JctCalc_FlowKnownStatic(jct As Integer, CurrentTime As Single)

  'Routine Name:        JctCalc_FlowKnownStatic
  'Version:           1.0
  'Function:        Updates knownstatic junction flow bc.

  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver As Double
  Dim KnownMassFlowSolver, KnownStaticTempSolver As Double
  Dim Choked As Boolean
  Dim PipeIndex, PipeSection As Integer
  Dim PeriodicComponent As Double
  Dim FlowNow, TempNow As Double
  'mass flow is sum of steady value and periodic value

  KnownMassFlowSolver = JctObj(jct).JFlowKnown.FlowSolver
  KnownStaticTempSolver = JctObj(jct).JFlowKnown.TemperatureSolver

  ' The periodic form is used only when a transient exists. Otherwise the flow follows control
  ' parameters. The constant is 2*pi, so the frequency is in cycles per unit time.
  If ((JctObj(jct).JFlowKnown.Periodic) And (JctObj(jct).TransientExists)) Then
    PeriodicComponent = JctObj(jct).JFlowKnown.AmplitudeSolver * Math.Sin(6.2831854 * JctObj(jct).JFlowKnown.Frequency * CurrentTime)
    If JctObj(jct).JFlowKnown.ChoppedSine Then
      ' A chopped sine folds the negative half-cycles up, so the periodic part is never negative.
      ' For example, amplitude 2 with sine -0.5 gives +1, not -1.
      PeriodicComponent = Math.Abs(PeriodicComponent)
    End If
    FlowNow = KnownMassFlowSolver + PeriodicComponent
    TempNow = KnownStaticTempSolver
  Else
    ' The base values are narrowed to Single before being passed to GetControlParameterValue.
    FlowNow = GetControlParameterValue(jct, CurrentTime, Convert.ToSingle(KnownMassFlowSolver))
    TempNow = GetControlParameterValue(jct, CurrentTime, Convert.ToSingle(KnownStaticTempSolver), , , , , , 2)
  End If

  PipeIndex = JctObj(jct).PipeIndex(1)
  PipeSection = Get_PipeSectionAtEnd(jct, PipeIndex, -1)

  Boundary_Known_MassFlow(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, Choked, PipeSection, PipeIndex, FlowNow, StatePropertyTypeEnum.TStat, TempNow)
  If TransientSolverError Then Exit Sub
  Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, PipeSection, PipeIndex)

  ' A message is added only when the choked state changes. TransientChoked carries that state from
  ' one step to the next.
  If Choked Then
    ' TransientFlowChoked is only ever set True here. It is not cleared when choking ends.
    JctObj(jct).JFlowKnown.TransientFlowChoked = True
    If Not (JctObj(jct).TransientChoked) Then
      ' junction flow is now sonically choked
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
      JctObj(jct).TransientChoked = True
    End If
  Else
    If JctObj(jct).TransientChoked Then
      ' the flow is no longer sonically choked
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
      JctObj(jct).TransientChoked = False
    End If
  End If

End Sub

''' <summary>
''' Sets both pipe ends at a general component. SpecialCondition 1 forces no flow. For -1 or 0,
''' LossType 1 uses a K factor at the input diameter and LossType 3 uses a general pressure loss.
''' </summary>
Friend Sub JctCalc_GeneralComponent(jct As Integer, CurrentTime As Single)

  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver As Double
  Dim DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver As Double
  Dim Choked As Boolean

  Dim UpPipeIndex, UpPipeSection As Integer
  Dim DownPipeIndex, DownPipeSection As Integer
  Dim KEquivSolver As Double

  KEquivSolver = JctObj(jct).CdASolver(False)

  Call GetConnectingPipeSectionNums(jct, UpPipeIndex, UpPipeSection, DownPipeIndex, DownPipeSection)

  Select Case JctObj(jct).SpecialCondition

    Case -1, 0
      Dim PipeDiameter As Double

      ' For any other LossType, Choked stays False and all six values stay 0. Those zeros are then
      ' written to both pipes below.
      Select Case JctObj(jct).JGenComp.LossType
        Case 1
          PipeDiameter = JctObj(jct).JGenComp(diaChangeEnum.diaInput)
          Boundary_Inline_KFactor(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, Choked, jct, PipeDiameter, KEquivSolver, 0)
        Case 3
          Boundary_Inline_GeneralPressureLoss(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, Choked, jct, KEquivSolver)
      End Select
    Case 1
      Boundary_Inline_NoFlow(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, jct)
  End Select

  ' An error exit skips both the choke messages and the pipe updates, so the pipes keep their
  ' previous-step values.
  If TransientSolverError Then Exit Sub

  If Choked Then
    If Not (JctObj(jct).TransientChoked) Then
      ' the flow is now sonically choked
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
      JctObj(jct).TransientChoked = True
    End If
  Else
    If JctObj(jct).TransientChoked Then
      ' the flow is no longer sonically choked
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
      JctObj(jct).TransientChoked = False
    End If
  End If

  Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, UpPipeSection, UpPipeIndex)
  ' The Dummy values are the downstream pipe's results, not discarded values.
  Set_PipeParametersFromPVRho(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, DownPipeSection, DownPipeIndex)

End Sub

Friend Sub JctCalc_HeatExchanger(jct As Integer, CurrentTime As Single)

  ' Set pipe array values for a junction with a heat exchanger
  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver As Double
  Dim DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver As Double
  Dim Choked As Boolean

  Dim pipenum1, section1, pipenum2, section2 As Integer

  Dim PipeDiameter As Double
  Dim KEquivSolver, HeatRate As Double

  KEquivSolver = JctObj(jct).CdASolver(False)

  Call GetConnectingPipeSectionNums(jct, pipenum1, section1, pipenum2, section2)

  ' Only LossType 1 is solved. For other types the six values stay 0 and are written to both
  ' pipes.
  Select Case JctObj(jct).JHeatExch.LossType
    Case 1
      PipeDiameter = JctObj(jct).JHeatExch(diaChangeEnum.diaInput)
      ' SpecialCondition 2 forces zero heat transfer. Any other value takes the heat rate from
      ' control parameters.
      Select Case JctObj(jct).SpecialCondition
        Case 2
          HeatRate = 0
        Case Else
          HeatRate = GetControlParameterValue(jct, CurrentTime, JctObj(jct).JHeatExch.HeatRateSolver)
      End Select
      Boundary_Inline_KFactor(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, Choked, jct, PipeDiameter, KEquivSolver, HeatRate)
  End Select

  If TransientSolverError Then Exit Sub

  If Choked Then
    ' the flow is now sonically choked
    If Not (JctObj(jct).TransientChoked) Then
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
      JctObj(jct).TransientChoked = True
    End If
  Else
    If JctObj(jct).TransientChoked Then
      ' the flow is no longer sonically choked
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
      JctObj(jct).TransientChoked = False
    End If
  End If

  Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, section1, pipenum1)
  Set_PipeParametersFromPVRho(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, section2, pipenum2)

End Sub

Friend Sub JctCalc_Orifice(jct As Integer, CurrentTime As Single)

  'Set pipe array values for a junction with an orifice often simulating a canister
  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver As Double
  Dim DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver As Double
  Dim UpPipeIndex, UpPipeSection As Integer
  Dim DownPipeIndex, DownPipeSection As Integer

  Dim Diameter As Double
  Dim Cd As Double
  Dim Choked As Boolean

  ' Get first the orifice Cd*A product. This will be < 0 if reversed Cd  should be used.
  Diameter = JctObj(jct).JOrifice.LossValue(diaChangeEnum.diaInput)

  Cd = JctObj(jct).CdASolver(False)

  ' Exit-type orifices have only an upstream pipe, so only that pipe is updated. Inline orifices
  ' update both sides.
  If Is_Exit_Type(jct) Then
    With JctObj(jct).JOrifice
      Dim StagnationPressure, StagnationTemperature As Double
      StagnationPressure = Units_Mod.ConvertPressure(.BackPressure, .BackPressureUnits, "")
      StagnationTemperature = Units_Mod.ConvertTemperature(.BackTemperature, .BackTemperatureUnits, "")
      Call GetConnectingPipeSectionNums(jct, UpPipeIndex, UpPipeSection, 0, -1)
      Select Case JctObj(jct).JOrifice.LossType
        Case 0
          ' The flow area passed here is Diameter multiplied by FlowAreaSolver.
          Boundary_Exit_Cd(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, Choked, jct, Diameter * .FlowAreaSolver, StagnationPressure, StagnationTemperature, Cd)
        Case 1
          'assume we have a constant pressure talking to an orifice
          'exit calculation; this is equivalent to setting local conditions in the last volume
          'to tank or reservoir conditions, but with different flow area.
          Boundary_Known_StagnationPT(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, Choked, UpPipeSection, UpPipeIndex, StagnationPressure, StagnationTemperature, Diameter, Diameter)
          'temporary check for sonic flow in first volume of pipe
          If DummyGasVelDensitySolverOld > 0 Then
            ' A Cd of 0 skips the sonic check, so this path never reports choking.
            If Not Cd = 0 Then
              If (Xstream_SonicArea(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, XStream_Gamma(DummyGasVelDensitySolver, DummyGasVelStaticPress_Solver), PipeObj(UpPipeIndex).Area(diaChangeEnum.diaSolverReduced))) > Cd Then
                Choked = True
                'if sonically choked, entire exit is choked--should have been already caught in the above
                Boundary_Exit_CdA(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, jct, Cd, StagnationPressure, StagnationTemperature)
              End If
            End If
          Else
            ' When the stored value is not positive, the sonic area is computed from the product
            ' of the density slot, that value and the reduced pipe area, evaluated at the orifice
            ' stagnation conditions.
            If Not Cd = 0 Then
              If (Xstream_SonicArea(DummyGasVelStaticPress_Solver * DummyGasVelDensitySolverOld * PipeObj(UpPipeIndex).Area(diaChangeEnum.diaSolverReduced), StagnationPressure, StagnationTemperature, PipeObj(UpPipeIndex).Area(diaChangeEnum.diaSolverReduced))) > Cd Then
                Choked = True
                'if sonically choked, entire exit is choked--should have been already caught in the above
                Boundary_Exit_CdA(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, jct, Cd, StagnationPressure, StagnationTemperature)
              End If
            End If
          End If
      End Select

      ' An error exit skips the pipe update and the choke messages.
      If TransientSolverError Then Exit Sub
      Set_PipeParametersFromPVRho(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, UpPipeSection, UpPipeIndex)
    End With
  Else
    Call GetConnectingPipeSectionNums(jct, UpPipeIndex, UpPipeSection, DownPipeIndex, DownPipeSection)
    Select Case JctObj(jct).JOrifice.LossType
      Case 0
        ' In the inline case the Dummy values belong to the upstream pipe and the New values to
        ' the downstream pipe. This is the reverse of the general component and heat exchanger
        ' routines.
        Boundary_Inline_Cd(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, Choked, jct, Diameter * JctObj(jct).JOrifice.FlowAreaSolver, Cd)
      Case 1
        Boundary_Inline_KFactor(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, Choked, jct, Diameter, Cd, 0)
    End Select

    If TransientSolverError Then Exit Sub

    Set_PipeParametersFromPVRho(DummyGasVelDensitySolver, DummyGasVelDensitySolverOld, DummyGasVelStaticPress_Solver, UpPipeSection, UpPipeIndex)
    Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewGasVelStaticPress_Solver, DownPipeSection, DownPipeIndex)
  End If

  'track choking and sonic state, orifice
  If Choked Then
    ' the flow is now sonically choked
    If Not (JctObj(jct).TransientChoked) Then
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
      JctObj(jct).TransientChoked = True
    End If
  Else
    ' the flow is no longer sonically choked
    If JctObj(jct).TransientChoked Then
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
      JctObj(jct).TransientChoked = False
    End If
  End If

End Sub

''' <summary>
''' Sets pipe ends at a known-pressure junction. Stagnation sources and branches set every connected
''' pipe, while static sources set only the first pipe.
''' </summary>
Friend Sub JctCalc_PressureKnown(jct As Integer, CurrentTime As Single, Optional IsBranch As Boolean = False, Optional KnownPStag As Double = 0.0, Optional KnownTStag As Double = 0.0)

  Dim NumberOfPipes As Integer
  Dim PipeSection, PipeIndex As Integer
  Dim NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewPressureSolver As Double
  Dim NewTempSolver As Double
  Dim Choked As Boolean

  NumberOfPipes = JctObj(jct).NumberOfPipes

  'Following code is specific to problem around extensions to pipe in finite pt boundaries
  Dim UseOverridePressure As Boolean = False  'controls whether we're going to use overridden pressure
  Dim NumberOfExtrapolationPoints As Integer = 10
  Dim ExtrapolatedPressure As Double
  Dim HavePressurePoints As Boolean = False


  If UseOverridePressure Then
    'UseOverriddenPressure is set above, if we're going to override pressure we have this code
    'this is work in progress currently.

    PipeIndex = JctObj(jct).PipeIndex(1)
    PipeSection = Get_PipeSectionAtEnd(jct, PipeIndex, -1)

    'In this case we need to keep track of the pressures in the last number of volumes in the pipe
    'do the next few lines assume tip is the correct end to look at for extrapolation of pressure?
    Dim PressurePoints As New List(Of Double)

    For i As Integer = 0 To NumberOfExtrapolationPoints - 1
      Dim TempPNum As Integer
      If PipeSection = 0 Then
        TempPNum = 1 + i
      Else
        TempPNum = PipeObj(PipeIndex).NSections - i - 1
      End If
      PressurePoints.Add(PipeObj(PipeIndex)(TempPNum))
    Next

    JctObj(jct).LocalPressureMatrix.Add(PressurePoints)

    If JctObj(jct).LocalPressureMatrix.Count > NumberOfExtrapolationPoints Then
      JctObj(jct).LocalPressureMatrix.RemoveAt(0)

      'we trim array to correct number of points same as above, then fit curve.
      'spline of order 3 useds since we're doing a 2nd order extrapolation here.
      'the spline is at index i get linear for rest filling in spline variable.
      'interpolate value at index -1, or last spatial point. that is then finite pt pressure.
      Dim PSpline As New List(Of Double())
      For ind As Integer = 0 To NumberOfExtrapolationPoints - 1
        Dim ExtrapVals() As Double = {ind, JctObj(jct).LocalPressureMatrix(NumberOfExtrapolationPoints - 1 - ind)(ind)}
        PSpline.Add(ExtrapVals)
      Next

      Dim PValues As SortedList(Of Double, Double()) = BuildSpline(PSpline, 3)
      Dim IndexVals As New List(Of Double) From {-1}  'interpolate at index -1 which is last spatial point.
      Dim ExtrapolatedPressureVals As List(Of Double) = InterpolateFromSpline(PValues, IndexVals)
      ExtrapolatedPressure = ExtrapolatedPressureVals(0)
      HavePressurePoints = True

    End If


  End If


  If Not (IsBranch) Then
    NewPressureSolver = JctObj(jct).JPresKnown.PressureSolver
    NewTempSolver = JctObj(jct).JPresKnown.TemperatureSolver
  End If

  If IsSourceJctStagnation(jct) Or IsBranch Then

    ' Branch callers pass KnownPStag and KnownTStag directly. Otherwise they are built from
    ' JPresKnown before the loop, because NewPressureSolver is reused as the pressure slot in the
    ' boundary calls.
    If Not IsBranch Then
      ' On this stagnation path the periodic term is applied only when a transient exists, as on
      ' the static path below.
      If JctObj(jct).JPresKnown.Periodic And JctObj(jct).TransientExists Then
        Dim PeriodicComponent As Double = JctObj(jct).JPresKnown.AmplitudeSolver * Math.Sin(6.2831854 * JctObj(jct).JPresKnown.Frequency * CurrentTime)
        If JctObj(jct).JPresKnown.ChoppedSine Then
          PeriodicComponent = Math.Abs(PeriodicComponent)
        End If
        KnownPStag = NewPressureSolver + PeriodicComponent
        KnownTStag = NewTempSolver
      Else
        KnownPStag = GetControlParameterValue(jct, CurrentTime, CSng(NewPressureSolver))
        KnownTStag = GetControlParameterValue(jct, CurrentTime, CSng(NewTempSolver), , , , , , 2)
      End If
    End If

    ' Choked is reassigned for each pipe, so the choked state of any pipe is gathered here and
    ' used by the message logic below.
    Dim AnyPipeChoked As Boolean = False
    For i As Integer = 0 To NumberOfPipes - 1
      PipeIndex = JctObj(jct).PipeIndex(i + 1)
      PipeSection = Get_PipeSectionAtEnd(jct, PipeIndex, -1)
      If JctObj(jct).JctType = 4 Then
        ' Junction type 4 applies per-pipe inlet and outlet loss factors. Each index i+1 must have
        ' matching K_In and K_Out entries.
        Boundary_Known_StagnationPT(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewPressureSolver, Choked, PipeSection, PipeIndex, KnownPStag, KnownTStag, JctObj(jct).JPresKnown.K_In(i + 1), JctObj(jct).JPresKnown.K_Out(i + 1))
      Else
        Boundary_Known_StagnationPT(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewPressureSolver, Choked, PipeSection, PipeIndex, KnownPStag, KnownTStag)
      End If
      If TransientSolverError Then Exit Sub
      Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewPressureSolver, PipeSection, PipeIndex)
      If Choked Then AnyPipeChoked = True
    Next
    Choked = AnyPipeChoked
  Else
    ' A static-pressure junction sets only its first pipe, using loss factors K_In(1) and
    ' K_Out(1).
    Dim StaticPres As Double
    Dim StaticTemp As Double

    PipeIndex = JctObj(jct).PipeIndex(1)
    PipeSection = Get_PipeSectionAtEnd(jct, PipeIndex, -1)

    If UseOverridePressure And HavePressurePoints Then
      StaticPres = ExtrapolatedPressure
      StaticTemp = GetControlParameterValue(jct, CurrentTime, CSng(NewTempSolver), , , , , , 2)
    Else

      If JctObj(jct).JPresKnown.Periodic And JctObj(jct).TransientExists Then
        Dim PeriodicComponent As Double = JctObj(jct).JPresKnown.AmplitudeSolver * Math.Sin(6.2831854 * JctObj(jct).JPresKnown.Frequency * CurrentTime)
        If JctObj(jct).JPresKnown.ChoppedSine Then
          PeriodicComponent = Math.Abs(PeriodicComponent)
        End If
        StaticPres = NewPressureSolver + PeriodicComponent
        StaticTemp = NewTempSolver
      Else
        StaticPres = GetControlParameterValue(jct, CurrentTime, CSng(NewPressureSolver))
        StaticTemp = GetControlParameterValue(jct, CurrentTime, CSng(NewTempSolver), , , , , , 2)
      End If

    End If

    Boundary_Known_StaticPT(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewPressureSolver, Choked, PipeSection, PipeIndex, StaticPres, StaticTemp, JctObj(jct).JPresKnown.K_In(1), JctObj(jct).JPresKnown.K_Out(1))

    If TransientSolverError Then Exit Sub
    Set_PipeParametersFromPVRho(NewGasVelDensitySolver, NewGasVelDensitySolverOld, NewPressureSolver, PipeSection, PipeIndex)
  End If

  If Choked Then
    ' the flow is now sonically choked
    If Not (JctObj(jct).TransientChoked) Then
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "became sonically choked"), CurrentTime)
      JctObj(jct).TransientChoked = True
    End If
  Else
    If JctObj(jct).TransientChoked Then
      ' the flow is no longer sonically choked
      JctObj(jct).AddTransientMessage(BuildEventMessage(jct, CurrentTime, "lost sonic choking"), CurrentTime)
      JctObj(jct).TransientChoked = False
    End If
  End If

End Sub

End Module
