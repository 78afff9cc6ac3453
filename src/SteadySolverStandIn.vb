''' <summary>
''' STAND-IN FOR THE STEADY SOLVER ENGINE, which is not part of this program. It does not solve
''' the steady network. It only fills the steady results the gas transient starts from, from the
''' model's input: pressures and temperatures of the pressure-known junctions (and finite tank
''' pressures), spread over the other junctions by averaging their neighbours; straight-line
''' pressure and temperature along each pipe between its end junctions; each pipe's initial
''' flow; and the steady wall temperatures of pipes with a wall grid. The transient's artificial transient resolution then settles the real steady state.
''' </summary>
Module SteadySolverStandIn

    ''' <summary>Result points per pipe (segments), so 11 points from inlet to outlet.</summary>
    Private Const SegmentsPerPipe As Integer = 10

    ''' <summary>
    ''' The solver arrays the fluid properties read: the temperature from pressure and density reads
    ''' pipe 1's gas constant, so every pipe gets it (from the fluid's molecular weight) before any
    ''' property is asked for. KeepResults leaves pipes that already have one as they are.
    ''' </summary>
    Friend Sub SetupSolverOnlyArrays_Arrow(ByVal KeepResults As Boolean)
        For Pipe As Integer = 1 To MaxPipeIndex
            If KeepResults AndAlso PipeObj(Pipe).OutputRg(1) > 0 Then Continue For
            PipeObj(Pipe).OutputRg(1) = GasProperties_Mod.UniversalGasConstant / ComponentData.SystemData.ProjectFluid(1).MolecularWeight
            PipeObj(Pipe).OutputRg(2) = PipeObj(Pipe).OutputRg(1)
        Next
    End Sub

    ''' <summary>The fluid's temperature limits (deg. R) the run warns against, from the fluid's data when given.</summary>
    Friend Sub SetupTPLimits()
        With ComponentData.SystemData.ProjectFluid(1)
            If .MaxTemp > 0 Then ComponentData.GasTranSettings.MaximumAFTFluidTemp = Units_Mod.ConvertTemperature(.MaxTemp, .TemperatureUnits, "deg. R")
            If .MinTemp > 0 Then ComponentData.GasTranSettings.MinimumAFTFluidTemp = Units_Mod.ConvertTemperature(.MinTemp, .TemperatureUnits, "deg. R")
        End With
    End Sub

    ''' <summary>
    ''' Fills SolveMod.InternalPipeResults and ActualPipeResultsSegments, each pipe's steady
    ''' outputs (flow, inlet and outlet static and stagnation state, Mach, sonic velocity, gamma,
    ''' Z, gas constant, density), the pipe legs, and sets up the wall material properties.
    ''' </summary>
    Friend Sub SolveSteady()
        ConductivityObj.SetupObj()

        Dim P(MaxJctIndex) As Double, T(MaxJctIndex) As Double
        Dim PKnown(MaxJctIndex) As Boolean, TKnown(MaxJctIndex) As Boolean
        For j As Integer = 1 To MaxJctIndex
            With JctObj(j)
                Select Case .JctType
                    Case JunctionTypes.jnctypPRESSUREKNOWN
                        P(j) = Units_Mod.ConvertPressure(.JPresKnown.Pressure, .JPresKnown.PressureUnits, "psia", ComponentData.SystemData.PAmbientPSIA)
                        T(j) = .JPresKnown.TemperatureSolver
                        PKnown(j) = True : TKnown(j) = True
                    Case JunctionTypes.jnctypFINITETANK
                        P(j) = Units_Mod.ConvertPressure(.JTank.SurfacePressure, .JTank.SurfacePressureUnits, "psia", ComponentData.SystemData.PAmbientPSIA)
                        PKnown(j) = True
                End Select
            End With
        Next
        Spread(P, PKnown, ComponentData.SystemData.PAmbientPSIA)
        Spread(T, TKnown, 527.67)

        ReDim InternalPipeResults(MaxPipeIndex, SegmentsPerPipe)
        ReDim ActualPipeResultsSegments(MaxPipeIndex)
        SetupSolverOnlyArrays_Arrow(False)
        For Pipe As Integer = 1 To MaxPipeIndex
            With PipeObj(Pipe)
                Dim UpJ As Integer = JctIndexFromTag(.UpstreamJctLabel), DnJ As Integer = JctIndexFromTag(.DownstreamJctLabel)
                Dim A As Double = .Area(diaChangeEnum.diaSolverReduced)
                Dim MassFlow As Double = InitialMassFlow(Pipe, (P(UpJ) + P(DnJ)) / 2, (T(UpJ) + T(DnJ)) / 2)
                ActualPipeResultsSegments(Pipe) = SegmentsPerPipe
                .NumCompSections = SegmentsPerPipe
                For i As Integer = 0 To SegmentsPerPipe
                    Dim f As Double = i / SegmentsPerPipe
                    Dim Pt As New PipeResultsType With {.X = f * PipeObj(Pipe).LengthTotalFeet, .p = P(UpJ) + f * (P(DnJ) - P(UpJ)), .T = T(UpJ) + f * (T(DnJ) - T(UpJ))}
                    Pt.rho = SolverGasTransFluidProperties.XStream_Density_Static(Pt.p, Pt.T, -1)
                    Pt.V = MassFlow / (Pt.rho * A)
                    Pt.M = Pt.V / SolverGasTransFluidProperties.XStream_SonicVelocity(Pt.p, Pt.rho)
                    InternalPipeResults(Pipe, i) = Pt
                Next
                .OutputFlowPipe = MassFlow
                If .HeatTransferModel > HTModels.HTModel_Constant_Surface Then
                    ' The gas cools or warms along the pipe; the downstream junction takes the outlet temperature.
                    Dim TOut As Double = SetSteadyWallTemperatures(Pipe, MassFlow, A)
                    If Not TKnown(DnJ) Then T(DnJ) = TOut
                End If
                .rho = CSng((InternalPipeResults(Pipe, 0).rho + InternalPipeResults(Pipe, SegmentsPerPipe).rho) / 2)
                SetPipeEndOutputs(Pipe, 1, InternalPipeResults(Pipe, 0))
                SetPipeEndOutputs(Pipe, 2, InternalPipeResults(Pipe, SegmentsPerPipe))
            End With
        Next
        BuildLegs()
    End Sub

    ''' <summary>
    ''' The pipe's steady wall temperatures (PipeWallHT) at each result point: the heat per length
    ''' that flows from the gas to the ambient through the internal convection, each applied wall
    ''' and insulation layer (cylindrical conduction, conductivity at the layer's mean temperature)
    ''' and the external convection or soil, and the temperature at each layer boundary. The
    ''' surface-temperature-dependent coefficients and conductivities are found by repeating the
    ''' calculation. With a forward flow the gas temperature of each next point follows from that
    ''' heat (the gas approaches the ambient exponentially over the segment), and its density,
    ''' velocity and Mach number with it. Returns the outlet gas temperature.
    ''' </summary>
    Private Function SetSteadyWallTemperatures(ByVal Pipe As Integer, ByVal MassFlow As Double, ByVal Area As Double) As Double
        With PipeObj(Pipe)
            .PipeWallHT = New PipeHeatTransfer With {.NumSections = SegmentsPerPipe}
            Dim Layers As New List(Of Integer)
            For Order As Integer = 2 To 5
                Dim Slot As Integer = .HTResistanceOrder(Order)
                If .HTResistance(Slot).Applied <> 0 AndAlso Slot >= 2 AndAlso Slot <= 5 Then Layers.Add(Slot)
            Next
            Dim Radius(Layers.Count) As Double
            Radius(0) = .IDFeet(diaChangeEnum.diaSolverReduced) / 2
            For k As Integer = 1 To Layers.Count
                Radius(k) = Radius(k - 1) + .HTResistance(Layers(k - 1))(diaChangeEnum.diaSolver)
            Next
            Dim Tamb As Double = .AmbientTemperatureDegR
            Dim Resistance As Double
            For i As Integer = 0 To SegmentsPerPipe
                Dim Pt As PipeResultsType = InternalPipeResults(Pipe, i)
                Dim T(Layers.Count + 1) As Double
                For k As Integer = 0 To Layers.Count + 1
                    T(k) = Pt.T
                Next
                For Pass As Integer = 1 To 20
                    ' Resistances per foot of pipe (hr-ft-R/Btu), inside out.
                    Dim R(Layers.Count + 1) As Double
                    R(0) = 1 / (hc_internal(Pipe, MassFlow, Pt.T, Pt.p) * .HTResistance(1).HTAreaRatio * 2 * Math.PI * Radius(0))
                    For k As Integer = 1 To Layers.Count
                        Dim Conductivity As Double = .WallConductivity(Layers(k - 1), (T(k) + T(k + 1)) / 2)
                        R(k) = Math.Log(Radius(k) / Radius(k - 1)) / (2 * Math.PI * Conductivity)
                    Next
                    R(Layers.Count + 1) = 1 / (hc_external(Pipe, T(Layers.Count + 1), False) * .HTResistance(6).HTAreaRatio * 2 * Math.PI * Radius(Layers.Count))
                    Dim HeatPerLength As Double = (Pt.T - Tamb) / R.Sum
                    For k As Integer = 1 To Layers.Count + 1
                        T(k) = T(k - 1) - HeatPerLength * R(k - 1)
                    Next
                    Resistance = R.Sum
                Next
                For k As Integer = 0 To Layers.Count + 1
                    .PipeWallHT(k, i) = T(k)
                Next
                InternalPipeResults(Pipe, i).TWALL = T(1)
                InternalPipeResults(Pipe, i).T_OUT_SURF = T(Layers.Count + 1)
                If i = SegmentsPerPipe OrElse MassFlow <= 0 Then Continue For
                ' Heat capacity rate of the flow, Btu/hr-R.
                Dim FlowCp As Double = MassFlow * 3600 * SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(Pt.p, Pt.rho)
                With InternalPipeResults(Pipe, i + 1)
                    .T = Tamb + (Pt.T - Tamb) * Math.Exp(-(.X - Pt.X) / (Resistance * FlowCp))
                    .rho = SolverGasTransFluidProperties.XStream_Density_Static(.p, .T, -1)
                    .V = MassFlow / (.rho * Area)
                    .M = .V / SolverGasTransFluidProperties.XStream_SonicVelocity(.p, .rho)
                End With
            Next
            Return InternalPipeResults(Pipe, SegmentsPerPipe).T
        End With
    End Function

    ''' <summary>Gives each junction without a known value the mean of its neighbours' values (Default when none is known).</summary>
    Private Sub Spread(ByVal Values() As Double, ByVal Known() As Boolean, ByVal DefaultValue As Double)
        Dim Sum As Double, Count As Integer
        For j As Integer = 1 To MaxJctIndex
            If Known(j) Then Sum += Values(j) : Count += 1
        Next
        Dim Start As Double = If(Count > 0, Sum / Count, DefaultValue)
        For j As Integer = 1 To MaxJctIndex
            If Not Known(j) Then Values(j) = Start
        Next
        For Pass As Integer = 1 To 1000
            Dim Change As Double = 0
            For j As Integer = 1 To MaxJctIndex
                If Known(j) Then Continue For
                Dim NSum As Double = 0, N As Integer = 0
                For k As Integer = 1 To JctObj(j).NumberOfPipes
                    Dim Other As Integer = OtherJunction(Math.Abs(JctObj(j).PipeIndex(k)), j)
                    If Other > 0 Then NSum += Values(Other) : N += 1
                Next
                If N = 0 Then Continue For
                Change = Math.Max(Change, Math.Abs(NSum / N - Values(j)))
                Values(j) = NSum / N
            Next
            If Change < 0.000001 * Math.Max(Start, 1) Then Exit For
        Next
    End Sub

    ''' <summary>Index of the junction at the other end of a pipe from junction Jct (0 when none).</summary>
    Private Function OtherJunction(ByVal Pipe As Integer, ByVal Jct As Integer) As Integer
        If Pipe < 1 Then Return 0
        Dim UpJ As Integer = JctIndexFromTag(PipeObj(Pipe).UpstreamJctLabel)
        Return If(UpJ = Jct, JctIndexFromTag(PipeObj(Pipe).DownstreamJctLabel), UpJ)
    End Function

    ''' <summary>
    ''' A pipe's initial flow in lbm/s, whether it was given as a mass flow, a volumetric flow or
    ''' a velocity: the units are tried in that order (a conversion throws for units of another
    ''' kind).
    ''' </summary>
    Private Function InitialMassFlow(ByVal Pipe As Integer, ByVal MeanP As Double, ByVal MeanT As Double) As Double
        With PipeObj(Pipe)
            If Not CommonStrings.UnitsExist(.InitialFlowUnits) Then Return 0
            Try
                Return .InitialFlow * Units_Mod.Convert_To_lbm_s(.InitialFlowUnits)
            Catch ex As ArgumentException
            End Try
            Dim rho As Double = SolverGasTransFluidProperties.XStream_Density_Static(MeanP, MeanT, -1)
            Try
                Return .InitialFlow * Units_Mod.Convert_To_CFS(.InitialFlowUnits) * rho
            Catch ex As ArgumentException
            End Try
            Return .InitialFlow * Units_Mod.Convert_to_FPS(.InitialFlowUnits) * rho * .Area(diaChangeEnum.diaSolverReduced)
        End With
    End Function

    ''' <summary>Static and stagnation outputs of a pipe end (1 inlet, 2 outlet) from a result point.</summary>
    Private Sub SetPipeEndOutputs(ByVal Pipe As Integer, ByVal Location As Integer, ByVal Pt As PipeResultsType)
        Dim p As Double = Pt.p, T As Double = Pt.T, rho As Double = Pt.rho
        Dim Gamma As Double = SolverGasTransFluidProperties.XStream_Gamma(p, rho)
        ' The gas constant (Btu/lbm-R) is the low-pressure limit P / (rho T), where Z is 1.
        Dim pLow As Double = 0.01
        Dim Rg As Double = pLow / (SolverGasTransFluidProperties.XStream_Density_Static(pLow, T, -1) * T * 5.40395279239963)
        Dim Factor As Double = 1 + (Gamma - 1) / 2 * Pt.M ^ 2
        With PipeObj(Pipe)
            .OutputPressureStatic(Location) = p
            .OutputTemperatureStatic(Location) = T
            .OutputRhoStatic(Location) = rho
            .OutputMachNumber(Location) = Pt.M
            .OutputASonic(Location) = SolverGasTransFluidProperties.XStream_SonicVelocity(p, rho)
            .OutputGamma(Location) = Gamma
            .OutputRg(Location) = Rg
            .OutputZ(Location) = p / (rho * Rg * T * 5.40395279239963)
            .OutputPressureStag(Location) = p * Factor ^ (Gamma / (Gamma - 1))
            .OutputTemperatureStag(Location) = T * Factor
            .OutputEnthalpyStag(Location) = SolverGasTransFluidProperties.XStream_Enthalpy_Static(p, rho, -1) + Pt.V ^ 2 / (2 * 25036.849038259825)
        End With
    End Sub

    ''' <summary>
    ''' Groups pipes into legs: runs of pipes joined by two-pipe junctions. Each pipe gets its
    ''' leg number (PipeInWhichLeg); SolveMod.LegEndKinds gets the leg's end kinds ("B" one pipe,
    ''' "J" three or more).
    ''' </summary>
    Private Sub BuildLegs()
        LegEndKinds.Clear()
        LegEndKinds.Add("")
        For Pipe As Integer = 1 To MaxPipeIndex
            PipeObj(Pipe).PipeInWhichLeg = 0
        Next
        For Pipe As Integer = 1 To MaxPipeIndex
            If PipeObj(Pipe).PipeInWhichLeg <> 0 Then Continue For
            Dim Leg As Integer = LegEndKinds.Count
            PipeObj(Pipe).PipeInWhichLeg = Leg
            Dim UpKind As String = WalkLeg(Pipe, JctIndexFromTag(PipeObj(Pipe).UpstreamJctLabel), Leg)
            Dim DnKind As String = WalkLeg(Pipe, JctIndexFromTag(PipeObj(Pipe).DownstreamJctLabel), Leg)
            LegEndKinds.Add(UpKind & "-" & DnKind)
        Next
    End Sub

    ''' <summary>Follows the leg from Pipe through junction Jct while junctions join two pipes; returns the end kind.</summary>
    Private Function WalkLeg(ByVal Pipe As Integer, ByVal Jct As Integer, ByVal Leg As Integer) As String
        Do While Jct > 0 AndAlso JctObj(Jct).NumberOfPipes = 2
            Dim NextPipe As Integer = Math.Abs(JctObj(Jct).PipeIndex(1))
            If NextPipe = Pipe Then NextPipe = Math.Abs(JctObj(Jct).PipeIndex(2))
            If PipeObj(NextPipe).PipeInWhichLeg = Leg Then Return "J"
            PipeObj(NextPipe).PipeInWhichLeg = Leg
            Jct = OtherJunction(NextPipe, Jct)
            Pipe = NextPipe
        Loop
        If Jct <= 0 OrElse JctObj(Jct).NumberOfPipes <= 1 Then Return "B"
        Return "J"
    End Function

End Module
