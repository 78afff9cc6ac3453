' Provides the junction helpers and fitting solvers for the transient gas solver. They classify
' inline flow direction, find the pipe section that touches a junction, evaluate loss curves, sum
' mass and energy flux at a junction, and write a full set of gas properties into a pipe end
' section from pressure, velocity and density. The area-change and bend routines get both pipe
' ends from Boundary_Inline_KFactor, report changes in choking, then store both ends through
' Set_PipeParametersFromPVRho. The branch routine either reuses the lossless inline boundary or
' runs a Brent search on the junction stagnation pressure, calling JctCalc_PressureKnown twice per
' trial. It saves the converged pressure and temperature as the next call's starting guess.
' Results go into the PipeObj New arrays and JctObj fields, and failures are signalled through
' TransientSolverError.
Imports CodeBase.Method
Imports CodeBase.CommonRootFinders.Brent


Partial Module SolverGasTransCalc
#Region " Flow State "

    ' Given a junction, determine which of the inflow pipes dominates flow into the junction.
    Private Function Get_InlineFlowState(ByVal Junction As Integer) As InlineFlowStateEnum
        ' GetConnectingPipeSectionNums fills, in order, a pipe number, its section, a second pipe
        ' number and its section. The calls below pass the second and fourth outputs as the
        ' section and the first and third as the pipe, which is the same section-then-pipe order
        ' used with Get_CompatibilityConstants in JctCalc_Branch.
        Dim Pipe1 As Integer
        Dim Pipe2 As Integer
        Dim JEnd1 As Integer
        Dim JEnd2 As Integer
        SolverGasTransLoop.GetConnectingPipeSectionNums(Junction, Pipe1, Pipe2, JEnd1, JEnd2)

        Dim StagPressure1 As Double
        Dim Vel1 As Double
        Dim Rho1 As Double
        Dim Gamma1 As Double
        Get_CompatibilityConstants(StagPressure1, Vel1, Rho1, Gamma1, Pipe2, Pipe1)

        Dim StagPressure2 As Double
        Dim Vel2 As Double
        Dim Rho2 As Double
        Dim Gamma2 As Double
        Get_CompatibilityConstants(StagPressure2, Vel2, Rho2, Gamma2, JEnd2, JEnd1)

        ' The side with the higher first output of Get_CompatibilityConstants is taken as the
        ' reference direction, and a zero density on that side gives the _Reversal variant.
        ' Example: 50 vs 40 with Rho1 = 0.2 gives RefPositive, 40 vs 50 with Rho2 = 0 gives
        ' RefNegative_Reversal, and exact equality gives NoFlow.
        If StagPressure1 > StagPressure2 Then
            If (Rho1 <> 0) Then
                Return InlineFlowStateEnum.RefPositive
            Else
                Return InlineFlowStateEnum.RefPositive_Reversal
            End If
        ElseIf StagPressure1 < StagPressure2 Then
            If (Rho2 <> 0) Then
                Return InlineFlowStateEnum.RefNegative
            Else
                Return InlineFlowStateEnum.RefNegative_Reversal
            End If
        Else
            Return InlineFlowStateEnum.NoFlow
        End If

    End Function

#End Region

    ' Given a junction and pipe, returns the section index at the pipe end
    ' adjacent to the junction.
    ' ConnectIndex is the connectivity array row for the pipe, use -1 for no preference.
    Private Function Get_PipeSectionAtEnd(ByVal Jct As Integer, ByVal Pipe As Integer, Optional ByVal ConnectIndex As Integer = -1) As Integer
        ' Scans the junction's connection rows for Pipe. A positive signed index means the pipe's
        ' last section (NSections) touches the junction, and a negative one means section 0 does.
        Dim ConnectingSection As Integer
        Dim Idx As Integer
        Dim iStart As Integer = 0
        Dim iEnd As Integer = JctObj(Jct).NumberOfPipes
        ' A ConnectIndex in 1..NumberOfPipes whose row really holds Pipe narrows the scan to that
        ' single row. An out-of-range or mismatched hint leaves iStart at 0, so the full
        ' 1..NumberOfPipes scan is used. Example: ConnectIndex 2 with PipeIndex(2) = Pipe checks
        ' row 2 only.
        If ConnectIndex >= 1 And ConnectIndex <= JctObj(Jct).NumberOfPipes Then
            If JctObj(Jct).PipeIndex(ConnectIndex) = Pipe Then
                iStart = ConnectIndex
                iEnd = ConnectIndex
            End If
        End If
        If iStart = 0 Then
            iStart = 1
            iEnd = JctObj(Jct).NumberOfPipes
        End If
        With JctObj(Jct)
            For Idx = iStart To iEnd
                If (Pipe = .PipeIndex(Idx)) Then
                    If .PipeIndexSigned(Idx) > 0 Then
                        ConnectingSection = PipeObj(Pipe).NSections
                    Else
                        ConnectingSection = 0
                    End If
                    Exit For
                End If
            Next Idx
        End With
        ' If no row matched, the For loop leaves Idx at iEnd + 1 and the assertion fires in debug
        ' builds, while ConnectingSection still holds its default 0.
        Debug.Assert(Idx <= iEnd, "Pipe connection not found")
        Return ConnectingSection
    End Function

#Region " Resistance Curve Computation "

    ''' <summary>
    ''' Computes the static pressure change across a curve-defined fitting from the inflow pipe's
    ''' end state. The flow is expressed in the curve's own flow variable and units, the curve is
    ''' evaluated, and the result is returned negated so that a loss appears as a pressure drop.
    ''' </summary>
    Private Function Get_ResistanceCurveStaticPressureLossKnownInflow(ByVal Junction As Integer, ByVal Pipe_Inflow As Integer, ByVal PStat_Inflow As Double, ByVal Vel_Inflow As Double, ByVal Rho_Inflow As Double) As Double
        Dim VolFlow As Double
        Dim MassFlow As Double
        Dim Consts As Double
        Dim DeltaPStat As Double

        ' LocalObj is typed Object, so FlowUnits, FlowType, LossType and the curve members below
        ' are resolved at run time (late binding). Only purchased equipment, screen and venturi
        ' junctions are accepted, and any other type throws.
        Dim LocalObj As Object
        Select Case JctObj(Junction).JctType
            Case JunctionComponentTypes.JctPurchasedEquipment
                LocalObj = JctObj(Junction).JGenComp
            Case JunctionComponentTypes.JctScreen
                LocalObj = JctObj(Junction).JScreen
            Case JunctionComponentTypes.JctVenturi
                LocalObj = JctObj(Junction).JVenturi
            Case Else
                Throw New ArgumentException("Incorrect Junction Type")
        End Select

        'dsflow
        Dim FlowUnits As String
        FlowUnits = System.Convert.ToString(LocalObj.FlowUnits)

        ' Whichever flow type is chosen, MassFlow ends up holding the curve's abscissa in the
        ' curve's stated units. It comes from rho·V·A for mass flow, V·A for volumetric flow,
        ' plain velocity, or a Reynolds-based value passed through Re_Arrow.
        Select Case CType(LocalObj.FlowType, FlowTypeEnum)
            Case FlowTypeEnum.TYPE_MASSFLOW
                VolFlow = Rho_Inflow * Vel_Inflow * PipeObj(Pipe_Inflow).Area(diaChangeEnum.diaSolverReduced)
                MassFlow = VolFlow * Convert_from_lbm_s(FlowUnits, -1, -1, -1)
            Case FlowTypeEnum.TYPE_VOLFLOW
                VolFlow = Vel_Inflow * PipeObj(Pipe_Inflow).Area(diaChangeEnum.diaSolverReduced)
                MassFlow = VolFlow * Convert_From_CFS(FlowUnits)
            Case FlowTypeEnum.TYPE_VELOCITY
                VolFlow = Vel_Inflow
                MassFlow = VolFlow * Convert_From_FPS(FlowUnits)
            Case FlowTypeEnum.TYPE_REYNOLDS
                Dim Re As Double
                Re = Rho_Inflow * Vel_Inflow * PipeObj(Pipe_Inflow).Area(diaChangeEnum.diaSolverReduced)
                Dim Temp_Static As Double = XStream_Temp_Static(PStat_Inflow, Rho_Inflow)
                MassFlow = Re_Arrow(Pipe_Inflow, Re, Temp_Static, PStat_Inflow)

        End Select
        ' Taking absolute values makes the curve lookup independent of direction, so an inflow of
        ' −3 is looked up as 3.
        MassFlow = Math.Abs(MassFlow)
        VolFlow = Math.Abs(VolFlow)

        Select Case CType(LocalObj.LossType, lossModelEnum)
            Case lossModelEnum.lossModelPolynomial
                Select Case CType(LocalObj.CurveFitType, CodeBase.curvefittypeEnums) 'dsvfut

                    Case CodeBase.curvefittypeEnums.curvefittypePolynomial
                        Dim myj As Integer
                        ' Evaluates c0 + c1·Q + c2·Q² … with Q = MassFlow, starting from Consts =
                        ' 0 because VB initialises Double locals to zero. For constants 1, 2, 0.5
                        ' and Q = 4 the sum is 1 + 8 + 8 = 17 in the curve's pressure units, which
                        ' is then scaled to psid.
                        For myj = 0 To (System.Convert.ToInt32(LocalObj.NumCurveFitConsts - 1))
                            Consts += System.Convert.ToDouble(LocalObj.CurveFitConstant(myj)) * Math.Pow(MassFlow, myj)
                        Next
                        'dsflow
                        DeltaPStat = Consts * Units_Mod.Convert_To_psid(System.Convert.ToString(LocalObj.PressureUnits))

                    Case CodeBase.curvefittypeEnums.curvefittypeXYInterpolation
                        ' The XY table is found by the junction's raw data file name and is
                        ' interpolated on VolFlow, not on the converted MassFlow.
                        Dim DatasetIndex As Integer = RawDataManager.GetDataSetIndex(JctObj(Junction).RawDataFileName)

                        With RawDataManager(DatasetIndex)

                            DeltaPStat = .GetInterpolatedValueSolverUnits(VelUnitConvert:=System.Convert.ToSingle(VolFlow), ValueColumn:=1, InputUnitsVelocity:=True)
                        End With


                End Select

            ' Only the polynomial loss model is handled, and any other loss type throws.
            Case Else
                Throw New ArgumentException("Incorrect Loss Type")
        End Select

        ' Negated so that a positive curve loss becomes a negative static pressure change for the
        ' caller.
        Return -DeltaPStat
    End Function

#End Region

    ' This subroutine returns the total mass and energy flow into (outflow positive) a defined
    ' junction. NetMassFlow and NetEnergyFlow are returned negative withe the opposite convention.
    Private Sub Get_SumMassEnergyFlowAtJunction(ByVal Junction As Integer, ByRef NetMassFlow As Double, ByRef NetEnergyFlow As Double, _
    Optional ByVal NetInflow As Boolean = True, Optional ByVal GetOldValues As Boolean = False, _
    Optional ByVal InletOpen As Boolean = True, Optional ByVal OutletOpen As Boolean = True)

        ' Sums the signed rho·V·A, and that flow times the stagnation enthalpy, over the connected
        ' pipe ends, reading either the Old or the New section arrays. The optional flags drop
        ' positively or negatively signed pipes from the sums.
        Dim PipeFlow As Double
        Dim PipeEnergy As Double
        Dim SumPipeFlow As Double = 0
        Dim SumPipeEnergy As Double = 0
        Dim PipeSection As Integer
        Dim PipeIdxSign As Integer
        Dim PipeIdx As Integer
        Dim Jdx As Integer

        ' Only checking net energy through junction, not temperature. Sum mass and energy flows scaled to contribution to Temperature.
        For Jdx = 1 To JctObj(Junction).NumberOfPipes
            PipeIdxSign = JctObj(Junction).PipeIndexSigned(Jdx)
            ' InletOpen = False skips pipes with a positive signed index, which are the ones whose
            ' last section touches the junction. OutletOpen = False skips the negatively signed
            ' ones.
            If Not InletOpen AndAlso PipeIdxSign > 0 Then Continue For
            If Not OutletOpen AndAlso PipeIdxSign < 0 Then Continue For

            PipeIdx = Math.Abs(PipeIdxSign)
            ' The sign of the index picks both the touching section and the flow sign. A velocity
            ' of +10 at the last section of pipe +3 adds to the sum, while a velocity of +10 at
            ' section 0 of pipe −5 subtracts.
            PipeSection = If(PipeIdxSign > 0, PipeObj(PipeIdx).NSections, 0)
            If GetOldValues Then
                PipeFlow = Math.Sign(PipeIdxSign) * PipeObj(PipeIdx).RhoStaticSecOld(PipeSection) * PipeObj(PipeIdx).VelSecOld(PipeSection) * PipeObj(PipeIdx).Area(diaChangeEnum.diaSolverReduced)
                PipeEnergy = PipeFlow * PipeObj(PipeIdx).EnthalpyStagSecOld(PipeSection)

            Else ' Use new values
                PipeFlow = Math.Sign(PipeIdxSign) * PipeObj(PipeIdx).RhoStaticSecNew(PipeSection) * PipeObj(PipeIdx).VelSecNew(PipeSection) * PipeObj(PipeIdx).Area(diaChangeEnum.diaSolverReduced)
                PipeEnergy = PipeFlow * PipeObj(PipeIdx).EnthalpyStagSecNew(PipeSection)

            End If
            SumPipeFlow += PipeFlow
            SumPipeEnergy += PipeEnergy
        Next Jdx

        ' NetInflow = False simply negates both totals.
        If NetInflow Then
            NetMassFlow = SumPipeFlow
            NetEnergyFlow = SumPipeEnergy
        Else
            NetMassFlow = -SumPipeFlow
            NetEnergyFlow = -SumPipeEnergy
        End If
    End Sub

    ' Set the pipe static pressure and velocity.
    Private Sub Set_PipeParametersFromPVRho(ByVal PStat As Double, ByVal Vel As Double, ByVal RhoStat As Double, ByVal Sec As Integer, ByVal Pipe As Integer)
        ' Writes only the New-time arrays for one section. Every derived property below reads
        ' PStaticSecNew and RhoStaticSecNew after Check_Condensation_Limit has run, so the order
        ' of these steps matters.
        With PipeObj(Pipe)
            .PStaticSecNew(Sec) = PStat
            .VelSecNew(Sec) = Vel

            .RhoStaticSecNew(Sec) = RhoStat
            ' Verify condensation limit not exceeded.
            Check_Condensation_Limit(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec), Pipe, Sec)

            ' Gamma must be stored before the stagnation relations, and sonic velocity before
            ' Mach, because those later lines read them back from the arrays.
            .GammaSecNew(Sec) = XStream_Gamma(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))
            .SonicVelStaticSecNew(Sec) = XStream_SonicVelocity(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))
            .EnthalpyStaticSecNew(Sec) = XStream_Enthalpy_Static(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))
            .TStaticSecNew(Sec) = XStream_Temp_Static(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))
            .BetaSecNew(Sec) = XStream_Beta(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))
            .CpSpecificHeatSecNew(Sec) = XStream_Cp_SpecificHeat(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))

            .MachSecNew(Sec) = .VelSecNew(Sec) / .SonicVelStaticSecNew(Sec)
            ' Warn_MaxMach_Actual is a running maximum of |Mach| over every section set through
            ' this routine.
            If Math.Abs(.MachSecNew(Sec)) > GasTranSettings.Warn_MaxMach_Actual Then GasTranSettings.Warn_MaxMach_Actual = Math.Abs(.MachSecNew(Sec))
            ' Uses isentropic stagnation relations with f = 1 + (γ−1)M²/2: P0 = P·f^(γ/(γ−1)), ρ0
            ' = ρ·f^(1/(γ−1)) and T0 = T·f. For γ = 1.4 and M = 0.5, f = 1.05, so P0 ≈ 1.186·P, ρ0
            ' ≈ 1.130·ρ and T0 = 1.05·T.
            .PStagSecNew(Sec) = .PStaticSecNew(Sec) * (1.0# + (.GammaSecNew(Sec) - 1.0#) * .MachSecNew(Sec) ^ 2 / 2.0#) ^ (.GammaSecNew(Sec) / (.GammaSecNew(Sec) - 1.0#))
            .RhoStagSecNew(Sec) = .RhoStaticSecNew(Sec) * (1.0# + (.GammaSecNew(Sec) - 1.0#) * .MachSecNew(Sec) ^ 2 / 2.0#) ^ (1.0# / (.GammaSecNew(Sec) - 1.0#))
            .TStagSecNew(Sec) = .TStaticSecNew(Sec) * (1.0# + (.GammaSecNew(Sec) - 1.0#) * .MachSecNew(Sec) ^ 2 / 2.0#)
            ' Stagnation enthalpy adds a fixed-coefficient V² term to the static enthalpy, and
            ' JctCalc_Branch repeats the same expression.
            .EnthalpyStagSecNew(Sec) = .EnthalpyStaticSecNew(Sec) + 1.997056415669279E-05 * .VelSecNew(Sec) ^ 2
            .FlowUpSecNew(Sec) = .VelSecNew(Sec) * .RhoStaticSecNew(Sec) * .Area(diaChangeEnum.diaSolverReduced)

            .DynamicViscositySecNew(Sec) = XStream_DynamicViscosity(.PStaticSecNew(Sec), .RhoStaticSecNew(Sec))
            ' With FlowUp = ρVA, sqrt(ρ·V·FlowUp/π) = |ρV|·sqrt(A/π), which is |ρV| times the
            ' radius of a circle of area A. The result is therefore |ρV|·D/μ, and it stays
            ' non-negative for reverse flow.
            .REUpSecNew(Sec) = 2.0# / .DynamicViscositySecNew(Sec) * Math.Sqrt(.RhoStaticSecNew(Sec) * .VelSecNew(Sec) * .FlowUpSecNew(Sec) / 3.1415927)

            .TemperatureSaturationSecNew(Sec) = XStream_Temperature_Saturation(.PStaticSecNew(Sec))
            ' Superheat is the static temperature minus the saturation temperature at the static
            ' pressure, so a negative value means the section is below saturation.
            .TemperatureSuperheatSecNew(Sec) = .TStaticSecNew(Sec) - .TemperatureSaturationSecNew(Sec)
        End With
    End Sub


#Region "  Junction Calculations       "

    ''' <summary>
    ''' Calculates an area change junction using specified known values
    ''' </summary>
    ''' <param name="jct">The absolute Junction Index</param>
    ''' <param name="CurrentTime">The time for which the calculation is being conducted</param>
    Friend Sub JctCalc_AreaChange(ByVal jct As Integer, ByVal CurrentTime As Single)
        ' Handles an inline two-pipe fitting. Boundary_Inline_KFactor returns pressure, velocity
        ' and density for the upstream and non-upstream pipe ends plus a sonic flag, using the
        ' input area, the solver CdA and a final argument of 0.
        Dim InputArea As Double = JctObj(jct).JAreaChange.Area(diaChangeEnum.diaInput)
        Dim InputCdA As Double = JctObj(jct).CdASolver()
        Dim Up_PipeNum As Integer
        Dim Up_PipeSec As Integer
        Dim NonUp_PipeNum As Integer
        Dim NonUp_PipeSec As Integer
        GetConnectingPipeSectionNums(jct, Up_PipeNum, Up_PipeSec, NonUp_PipeNum, NonUp_PipeSec) 'JCT

        Dim UpPStat As Double
        Dim NonUpPStat As Double
        Dim UpVel As Double
        Dim UpRho As Double
        Dim NonUpVel As Double
        Dim NonUpRho As Double
        Dim IsSonic As Boolean
        Boundary_Inline_KFactor(UpPStat, UpVel, UpRho, NonUpPStat, NonUpVel, NonUpRho, IsSonic, jct, InputArea, InputCdA, 0.0#)

        ' Report any calculation error
        If TransientSolverError <> 0 Then Exit Sub

        ' TransientChoked holds the state from earlier calls, so a message is logged only on a
        ' transition: once on becoming choked and once on losing choking.
        Dim Result As String
        Dim ResultString As String
        ' Report sonic state changes
        If IsSonic AndAlso Not JctObj(jct).TransientChoked = True Then
            Result = "became sonically choked"
            ResultString = Solver3.BuildEventMessage(jct, CurrentTime, Result)
            JctObj(jct).AddTransientMessage(ResultString, CurrentTime)
            JctObj(jct).TransientChoked = True
        ElseIf (Not IsSonic) AndAlso JctObj(jct).TransientChoked = True Then
            Result = "lost sonic choking"
            ResultString = Solver3.BuildEventMessage(jct, CurrentTime, Result)
            JctObj(jct).AddTransientMessage(ResultString, CurrentTime)
            JctObj(jct).TransientChoked = False
        End If

        ' These lines are reached only when there is no solver error, so after an error both pipe
        ' ends keep whatever New values they already held.
        Set_PipeParametersFromPVRho(UpPStat, UpVel, UpRho, Up_PipeSec, Up_PipeNum)
        Set_PipeParametersFromPVRho(NonUpPStat, NonUpVel, NonUpRho, NonUp_PipeSec, NonUp_PipeNum)
    End Sub

    ''' <summary>
    ''' Calculates a bend using specified known values
    ''' </summary>
    ''' <param name="jct">The absolute Junction Index</param>
    ''' <param name="CurrentTime">The time for which the calculation is being conducted</param>
    Friend Sub JctCalc_Bend(ByVal jct As Integer, ByVal CurrentTime As Single)

        ' Follows the same steps as JctCalc_AreaChange, but passes the elbow loss value instead of
        ' an area as the fitting input to Boundary_Inline_KFactor.
        Dim InputForm As Double = JctObj(jct).JElbow.LossValue(diaChangeEnum.diaInput)
        Dim InputCdA As Double = JctObj(jct).CdASolver()
        Dim Up_PipeNum As Integer
        Dim Up_PipeSec As Integer
        Dim NonUp_PipeNum As Integer
        Dim NonUp_PipeSec As Integer
        GetConnectingPipeSectionNums(jct, Up_PipeNum, Up_PipeSec, NonUp_PipeNum, NonUp_PipeSec)

        Dim UpPStat As Double
        Dim NonUpPStat As Double
        Dim UpVel As Double
        Dim UpRho As Double
        Dim NonUpVel As Double
        Dim NonUpRho As Double
        Dim IsSonic As Boolean

        Boundary_Inline_KFactor(UpPStat, UpVel, UpRho, NonUpPStat, NonUpVel, NonUpRho, IsSonic, jct, InputForm, InputCdA, 0.0#)

        ' Report any calculation error
        If TransientSolverError <> 0 Then Exit Sub

        ' Uses the same transition logic as the area change: a message fires only when IsSonic
        ' differs from the stored TransientChoked.
        Dim Result As String
        Dim ResultString As String
        ' Report sonic state changes
        If IsSonic AndAlso JctObj(jct).TransientChoked = False Then
            Result = "became sonically choked"
            ResultString = Solver3.BuildEventMessage(jct, CurrentTime, Result)
            JctObj(jct).AddTransientMessage(ResultString, CurrentTime)
            JctObj(jct).TransientChoked = True
        ElseIf Not IsSonic AndAlso JctObj(jct).TransientChoked = True Then
            Result = "lost sonic choking"
            ResultString = Solver3.BuildEventMessage(jct, CurrentTime, Result)
            JctObj(jct).AddTransientMessage(ResultString, CurrentTime)
            JctObj(jct).TransientChoked = False
        End If

        Set_PipeParametersFromPVRho(UpPStat, UpVel, UpRho, Up_PipeSec, Up_PipeNum)
        Set_PipeParametersFromPVRho(NonUpPStat, NonUpVel, NonUpRho, NonUp_PipeSec, NonUp_PipeNum)
    End Sub

#Region " Branch Calculations "

    ''' <summary>
    ''' Provides for branch calculations
    ''' </summary>
    ''' <param name="jct">The absolute junction index</param>
    ''' <param name="CurrentTime">The time for which the calculations are being conducted</param>
    Friend Sub JctCalc_Branch(ByVal jct As Integer, ByVal CurrentTime As Single)
        ' Solves a multi-pipe junction for the stagnation pressure at which the mass flow on pipe
        ' ends whose velocity matches their index sign equals the mass flow on the remaining ends.
        ' The mixed temperature is updated inside each trial.
        Dim PStag As Double
        Dim TStag As Double
        Dim Pressure As Double
        Dim Temperature As Double
        Dim Flow As Double
        Dim MaxPStat As Double
        Dim MinPStat As Double
        Dim PipeNum As Integer
        Dim Section As Integer
        Dim JctSec As Integer
        Dim JunctIdx As Integer
        Dim Mass As Double
        Dim EnthalpyMassSum As Double
        Dim EnthalpySum As Double
        Dim VolFlow As Double
        Dim DeltaP As Double
        Dim UpPressure As Double
        Dim DownPressure As Double
        Dim jctLen As Integer

        ' Simple calculation for 2-pipe branch.
        If JctObj(jct).NumberOfPipes = 2 AndAlso
        PipeObj(JctObj(jct).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) = PipeObj(JctObj(jct).PipeIndex(2)).Area(diaChangeEnum.diaSolverReduced) Then

            ' Two pipes with equal reduced area are treated as a lossless inline connection, with
            ' no pressure search.
            Dim Up_PipeNum As Integer
            Dim Up_PipeSec As Integer
            Dim NonUp_PipeNum As Integer
            Dim NonUp_PipeSec As Integer
            SolverGasTransLoop.GetConnectingPipeSectionNums(jct, Up_PipeNum, Up_PipeSec, NonUp_PipeNum, NonUp_PipeSec)

            Dim UpPStat As Double
            Dim NonUpPStat As Double
            Dim UpVel As Double
            Dim UpRho As Double
            Dim NonUpVel As Double
            Dim NonUpRho As Double
            Dim IsSonic As Boolean
            Boundary_Inline_Lossless(UpPStat, UpVel, UpRho, NonUpPStat, NonUpVel, NonUpRho, IsSonic, jct)

            Set_PipeParametersFromPVRho(UpPStat, UpVel, UpRho, Up_PipeSec, Up_PipeNum)
            Set_PipeParametersFromPVRho(NonUpPStat, NonUpVel, NonUpRho, NonUp_PipeSec, NonUp_PipeNum)

            ' Set tank pressures if applicable.
            If JctObj(jct).JctType = JunctionComponentTypes.JctTank Then
                ' For a tank, the stored tank state follows the upstream pipe's output stagnation
                ' pressure and temperature at its junction-side section.
                JctObj(jct).JTank.TransientTankPressure = PipeObj(Up_PipeNum).OutputPressureStag(Up_PipeSec)
                JctObj(jct).JTank.TransientTankTemperature = PipeObj(Up_PipeNum).OutputTemperatureStag(Up_PipeSec)
            End If

        Else

            ' The search starts from the last converged stagnation state stored on the component,
            ' or for a tank from the current tank pressure and temperature.
            jctLen = JctObj(jct).NumberOfPipes
            Select Case JctObj(jct).JctType
                Case JunctionComponentTypes.JctBranch
                    PStag = JctObj(jct).JBranch.PStagPrevious
                    TStag = JctObj(jct).JBranch.TStagPrevious
                Case JunctionComponentTypes.JctTeePlenum
                    PStag = JctObj(jct).JTeeWye.PStagPrevious
                    TStag = JctObj(jct).JTeeWye.TStagPrevious
                Case JunctionComponentTypes.JctTank
                    PStag = JctObj(jct).JTank.TransientTankPressure
                    TStag = JctObj(jct).JTank.TransientTankTemperature
            End Select

            ' Find range of static pressures from connecting pipes
            MaxPStat = Double.NegativeInfinity
            ' MaxPStat ends as the highest end pressure and MinPStat as the lowest: the upper and
            ' lower search bounds below.
            MinPStat = Double.PositiveInfinity
            ' The bounds come from the first output of Get_CompatibilityConstants at each pipe's
            ' junction-side section: the last section for a positive signed index and section 0
            ' for a negative one.
            For JunctIdx = 1 To jctLen
                PipeNum = JctObj(jct).PipeIndexSigned(JunctIdx)
                Section = Math.Abs(PipeNum)
                With PipeObj(Section)
                    ' Get static pressure at end of pipe PipeNum
                    If PipeNum > 0 Then
                        Get_CompatibilityConstants(Pressure, Flow, Mass, Temperature, .NSections, Section)
                    Else
                        Get_CompatibilityConstants(Pressure, Flow, Mass, Temperature, 0, Section)
                    End If

                    If Pressure > MaxPStat Then MaxPStat = Pressure
                    If Pressure < MinPStat Then MinPStat = Pressure
                End With
            Next JunctIdx

            ' Construct bounds for pressure search.
            DownPressure = MinPStat
            UpPressure = MaxPStat
            ' A negative lower bound is raised to 0, and a starting guess outside the bracket is
            ' replaced by the bracket's midpoint. Example: end pressures 80, 100 and 120 with a
            ' stored value of 130 give a start of 100.
            If DownPressure < 0.0# Then DownPressure = 0.0#
            If PStag > UpPressure Or PStag < DownPressure Then PStag = (UpPressure + DownPressure) / 2.0#

            Dim searchinterval As Double = GasTranSettings.BranchAbsolutePressureBand
            Dim RelTolerance As Double = 0.05

            ' Sets up a Brent search on PStag over [DownPressure, UpPressure], using a 5% relative
            ' tolerance, the configured search band, the iteration limit and the mass tolerance.
            Dim myBrent As New CodeBase.CommonRootFinders.Brent(PStag, RelTolerance, searchinterval,
                                                              DownPressure, UpPressure,
                                                              GasTranSettings.GeneralInternalIterationLimit,
                                                              GasTranSettings.BranchMass_Tol, GasTranSettings.AllowSmallObjectiveConvergence)

            Dim RootError As CommonRootFinders.RootFinderErrorEnum
            Do

                PStag = myBrent.GetNextEvaluation

                ' A trial pressure of exactly 0 is rejected without being evaluated.
                If PStag = 0 Then
                    myBrent.AddErroredEvaluation(PStag)
                Else
                    Try
                        ' The first pass sets the pipe ends at the trial pressure with the current
                        ' TStag so the end flows can be read back. On a solver error the flag is
                        ' cleared and the trial is marked as errored, so one bad point does not
                        ' abort the search.
                        JctCalc_PressureKnown(jct, CurrentTime, True, PStag, TStag)
                        If TransientSolverError Then
                            TransientSolverError = SolverErrorEnum.NO_ERRORS
                            myBrent.AddErroredEvaluation(PStag)
                            Continue Do
                        End If
                        Mass = 0.0#
                        EnthalpyMassSum = 0.0#
                        For JunctIdx = 0 To jctLen - 1
                            PipeNum = JctObj(jct).PipeIndexSigned(JunctIdx + 1)
                            Section = Math.Abs(PipeNum)
                            With PipeObj(Section)
                                If PipeNum > 0 Then
                                    JctSec = .NSections
                                Else
                                    JctSec = 0
                                End If
                                ' Pipe ends where velocity and signed index share a sign are
                                ' summed into Mass and weighted into the stagnation-enthalpy sum.
                                ' A zero velocity is counted on neither side.
                                If .VelSecNew(JctSec) * PipeNum > 0.0# Then
                                    Flow = Math.Abs(.RhoStaticSecNew(JctSec) * .VelSecNew(JctSec) * .Area(diaChangeEnum.diaSolverReduced))
                                    Mass += Flow
                                    EnthalpySum = XStream_Enthalpy_Static(.PStaticSecNew(JctSec), .RhoStaticSecNew(JctSec)) + 1.997056415669279E-05 * .VelSecNew(JctSec) ^ 2
                                    EnthalpyMassSum += Flow * EnthalpySum
                                End If
                            End With
                        Next JunctIdx
                        ' With no flow on that side, the stored previous temperature is kept, and
                        ' a tank keeps the TStag it started with. Otherwise TStag briefly holds
                        ' the mass-averaged enthalpy, which XStream_Temp_Static converts to a
                        ' temperature at the trial pressure.
                        If Mass = 0.0# Then
                            Select Case JctObj(jct).JctType
                                Case JunctionComponentTypes.JctBranch
                                    TStag = JctObj(jct).JBranch.TStagPrevious
                                Case JunctionComponentTypes.JctTeePlenum
                                    TStag = JctObj(jct).JTeeWye.TStagPrevious
                            End Select
                        Else
                            TStag = EnthalpyMassSum / Mass
                            TStag = XStream_Temp_Static(PStag, , TStag)
                        End If
                        ' The second pass repeats the junction update with the mixed temperature,
                        ' so the flows compared below match the trial's own temperature.
                        JctCalc_PressureKnown(jct, CurrentTime, True, PStag, TStag)
                        If TransientSolverError Then
                            TransientSolverError = SolverErrorEnum.NO_ERRORS
                            myBrent.AddErroredEvaluation(PStag)
                            Continue Do
                        End If
                        DeltaP = 0.0#
                        For JunctIdx = 0 To jctLen - 1
                            PipeNum = JctObj(jct).PipeIndexSigned(JunctIdx + 1)
                            Section = Math.Abs(PipeNum)
                            With PipeObj(Section)
                                If PipeNum > 0 Then
                                    JctSec = .NSections
                                Else
                                    JctSec = 0
                                End If
                                ' Ends with the opposite sign are summed here, and DeltaP and
                                ' VolFlow hold mass flows despite their names. The residual Mass −
                                ' DeltaP is what Brent drives to zero: for example, 3.0 on the
                                ' first side and 2.6 on the other gives +0.4.
                                If .VelSecNew(JctSec) * PipeNum < 0.0# Then
                                    Flow = Math.Abs(.RhoStaticSecNew(JctSec) * .VelSecNew(JctSec) * .Area(diaChangeEnum.diaSolverReduced))
                                    DeltaP += Flow
                                End If
                            End With
                        Next JunctIdx
                        VolFlow = Mass - DeltaP

                        myBrent.AddEvaluation(PStag, VolFlow)
                    Catch ex As Exception
                        ' Any exception during a trial counts as an errored evaluation rather than
                        ' ending the search.
                        myBrent.AddErroredEvaluation(PStag)
                    End Try
                End If
            Loop Until myBrent.IterationComplete(RootError)
            ' On failure the error code is set and the stored previous state is left unchanged. On
            ' success PStag and TStag are saved as the next call's starting guess, and also as the
            ' tank state for tanks.
            If RootError Then
                ' Indicate convergence failure.
                GasTranSettings.GasTranDebug_AddMessage("Branch Convergence Failed", jct, -1, True)
                TransientSolverError = SolverErrorEnum.GASTRAN_BRANCH_CONVERGENCE
            Else
                Select Case JctObj(jct).JctType
                    Case JunctionComponentTypes.JctBranch
                        JctObj(jct).JBranch.TStagPrevious = TStag
                        JctObj(jct).JBranch.PStagPrevious = PStag
                    Case JunctionComponentTypes.JctTeePlenum
                        JctObj(jct).JTeeWye.TStagPrevious = TStag
                        JctObj(jct).JTeeWye.PStagPrevious = PStag
                    Case JunctionComponentTypes.JctTank
                        JctObj(jct).JTank.TransientTankPressure = PStag
                        JctObj(jct).JTank.TransientTankTemperature = TStag
                End Select
            End If
        End If
    End Sub

#End Region

#End Region
End Module
