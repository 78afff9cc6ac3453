''' <summary>
''' Solver state shared by the steady stand-in and the gas transient: error codes, the cancel and
''' pause requests of the progress window, the steady pipe results, pipe friction and convection,
''' and the steady values the transient output file writes. Solver units: psia, deg. R, lbm/s,
''' ft/s, lbm/ft3, Btu/lbm, feet.
''' </summary>
Module SolveMod

    ''' <summary>Radial layers of a pipe wall; 2 to 5 equal the HeatTransferResistance.ResistanceType of the layer.</summary>
    Friend Enum wallNodeEnum
        wallNodeFluid = 1
        wallNodePipe = 2
        wallNodeInsulation1 = 3
        wallNodeInsulation2 = 4
        wallNodeInsulation3 = 5
        wallNodeExternal = 6
    End Enum

    ''' <summary>Solver error codes. The "no error" spellings the code uses are one value, 0.</summary>
    Friend Enum SolverErrorEnum
        NO_ERRORS = 0
        NoError = 0
        NO_ERROR = 0
        None = 0
        CANCEL_SOLVER
        CANCEL_SOLVER_KEEP_OUTPUT
        GENERAL_ERROR
        GENERAL_TRANSIENT_ERROR
        FORCE_SET_ERROR
        OUT_FILE_PERMISSIONS_ERROR
        REDLICHKWONG_ERROR
        REFPROP_FLUID_NOT_FOUND_EXTERNAL
        REFPROP_FLUID_NOT_FOUND_INTERNAL
        REFPROP_MIXTURE_COMPONENT_NOT_FOUND
        GASTRAN_BOUNDARY_FLOW_INFLOW_CONVERGENCE
        GASTRAN_BOUNDARY_SONIC_CONVERGENCE
        GASTRAN_BOUNDARY_STAGNATION_INFLOW_CONVERGENCE
        GASTRAN_BOUNDARY_STAGNATION_OUTFLOW_CONVERGENCE
        GASTRAN_BOUNDARY_STATICPRESSURE_KFACTOR_INFLOW_CONVERGENCE
        GASTRAN_BOUNDARY_STATICPRESSURE_KFACTOR_OUTFLOW_CONVERGENCE
        GASTRAN_BRANCH_CONVERGENCE
        GASTRAN_CDA_EXIT_CONVERGENCE
        GASTRAN_CDA_INLINE_CONVERGENCE
        GASTRAN_CD_SUBSONIC_CONVERGENCE
        GASTRAN_COMPRESSOR_CURVE_CONVERGENCE
        GASTRAN_COMPRESSOR_FIXED_CONVERGENCE
        GASTRAN_CONTROLVALVE_CONVERGENCE
        GASTRAN_CV_FROM_FLOW_CONVERGENCE
        GASTRAN_FLOWCOEFF_EXIT_CONVERGENCE
        GASTRAN_FLOWCOEFF_INLINE_SUBSONIC_CONVERGENCE
        GASTRAN_GAS_VOLUME_CONVERGENCE
        GASTRAN_KFACTOR_INLINE_SUBSONIC_CONVERGENCE
        GASTRAN_RESISTANCECURVE_CONVERGENCE
        GASTRAN_SECTION_CONDENSATION_VIOLATION
        GASTRAN_SONICAREAFROMFLOW_CONVERGENCE
        GASTRAN_SUPERSONIC_FLOW_DETECTION
        GASTRAN_TRANSIENT_SETUP_EXCESSIVE_STEADYTOTRANS
        GASTRAN_TRANSIENT_SETUP_GRIDSPEED
        GASTRAN_TRANSIENT_SETUP_INPUT
    End Enum

    ''' <summary>Stage of the current solution (GlobalDeclarations.SolutionStage).</summary>
    Friend Enum SolutionStageEnum
        NotStarted = 0
        TransientInitialized
        TransientSettlingAndSectioning
        TransientRunning
        TransientComplete
        SolutionError
    End Enum

    ''' <summary>Error of the current transient step; any nonzero value stops the run.</summary>
    Friend TransientSolverError As SolverErrorEnum
    ''' <summary>Error or cancel code of the solution as a whole.</summary>
    Friend SolverError As SolverErrorEnum
    ''' <summary>The code that halted the last transient run (kept after TransientSolverError is cleared).</summary>
    Friend HaltingTransientError As SolverErrorEnum
    ''' <summary>Batch runs only: stop halfway and write a checkpoint.</summary>
    Friend BatchFlagDebugCreateCheckpointFiles As Boolean

    ''' <summary>Set by the progress window: CANCEL_SOLVER or CANCEL_SOLVER_KEEP_OUTPUT.</summary>
    Friend CancelRequest As SolverErrorEnum
    ''' <summary>Set by the progress window's Pause button; CancelSolver waits while it is True.</summary>
    Friend PauseRequested As Boolean

    ''' <summary>Material properties of pipe walls and insulation (set up by the steady stand-in).</summary>
    Friend ConductivityObj As New InsulationMaterialThermal

    ''' <summary>One steady result point along a pipe.</summary>
    Friend Structure PipeResultsType
        ''' <summary>Distance from the pipe inlet, feet.</summary>
        Public X As Double
        ''' <summary>Static pressure, psia.</summary>
        Public p As Double
        ''' <summary>Static temperature, deg. R.</summary>
        Public T As Double
        ''' <summary>Velocity, ft/s.</summary>
        Public V As Double
        ''' <summary>Static density, lbm/ft3.</summary>
        Public rho As Double
        ''' <summary>Mach number.</summary>
        Public M As Double
        ''' <summary>The other steady values, one per PipeInternalParameters member (solver units), read by name.</summary>
        Public A, CP, FF, H, HCONV_EXT, HCONV_INT, HO, KT, MDOT, MU, PO, Q, RHO_O, RN, [TO], TSAT, TSUPHEAT, TWALL, T_OUT_SURF, U_TOT, Z As Double
    End Structure

    ''' <summary>Transient friction model switches TransientUpdate reads: the simple time-varying model, and its relative trigger tolerance.</summary>
    Friend TVSimpleType As Boolean
    Friend RSecTriggerRelTolerance As Double = 0.001

    ''' <summary>Steady results per pipe (1-based) and point (0 to ActualPipeResultsSegments(pipe)).</summary>
    Friend InternalPipeResults(,) As PipeResultsType
    Friend ActualPipeResultsSegments() As Integer

    ''' <summary>True when a non-cancel solver error is set: property or setup failures the transient must stop on.</summary>
    Friend Function FatalSolverErrorExists() As Boolean
        Return SolverError <> SolverErrorEnum.NO_ERRORS AndAlso SolverError <> SolverErrorEnum.CANCEL_SOLVER AndAlso SolverError <> SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT
    End Function

    ''' <summary>
    ''' Lets the progress window work, waits while the run is paused, and returns the cancel code
    ''' (nonzero) once the user cancelled; SolverError then holds the cancel code.
    ''' </summary>
    Friend Function CancelSolver() As Integer
        Application.DoEvents()
        Do While PauseRequested AndAlso CancelRequest = SolverErrorEnum.NO_ERRORS
            Threading.Thread.Sleep(50)
            Application.DoEvents()
        Loop
        If CancelRequest <> SolverErrorEnum.NO_ERRORS Then SolverError = CancelRequest
        Return CInt(CancelRequest)
    End Function

#Region "Friction and heat transfer"

    ''' <summary>
    ''' Darcy friction factor of a pipe at MassFlow (lbm/s). ReynoldsNumber below 0 is worked out
    ''' from the pipe's steady mean state. The pipe's friction type decides the model: laminar
    ''' 64/Re, Colebrook for turbulent flow (linear blend over 2300 to 4000), Churchill, Moody's
    ''' explicit estimate, or a value given directly.
    ''' </summary>
    Friend Function f_factor(ByVal PipeIndex As Integer, ByVal MassFlow As Double, ByVal ReynoldsNumber As Double, ByVal Reserved As Boolean,
                             ByVal Section As Integer, ByVal UpdateSavedFrictionFactor As Boolean, ByVal FluidIndex As Integer) As Double
        Dim f As Double
        With PipeObj(PipeIndex)
            Dim D As Double = .IDFeet(diaChangeEnum.diaSolverReduced)
            Dim A As Double = .Area(diaChangeEnum.diaSolverReduced)
            Dim Re As Double = ReynoldsNumber
            If Re < 0 Then
                Dim T As Double = (.OutputTemperatureStatic(1) + .OutputTemperatureStatic(2)) / 2
                Dim P As Double = (.OutputPressureStatic(1) + .OutputPressureStatic(2)) / 2
                Re = SOLVMOD2.Re_Arrow(PipeIndex, Math.Abs(MassFlow), T, P, False, False, 0, 0, 0, 0)
            End If
            Re = Math.Max(Math.Abs(Re), 1.0)
            Dim RelRough As Double = .eps(diaChangeEnum.diaSolver) / D

            Select Case .RoughnessTypeSelect(diaChangeEnum.diaSolver)
                Case FrictionTypeEnum.frctFrictionless_U3
                    f = 0
                Case FrictionTypeEnum.frctFrictionFactor_dimless
                    f = .RoughnessSelect(diaChangeEnum.diaSolver)
                Case FrictionTypeEnum.frctFanning_f
                    f = 4 * .RoughnessSelect(diaChangeEnum.diaSolver)
                Case FrictionTypeEnum.frctHazenWilliams_C
                    ' Hazen-Williams slope S = (V / (1.318 C R^0.63))^(1/0.54) with R = D/4, as a
                    ' Darcy factor f = 2 g D S / V^2 at the current velocity.
                    Dim V As Double = Math.Max(Math.Abs(MassFlow) / (.rho * A), 0.001)
                    Dim S As Double = (V / (1.318 * .RoughnessSelect(diaChangeEnum.diaSolver) * (D / 4) ^ 0.63)) ^ (1 / 0.54)
                    f = 2 * 32.174 * D * S / V ^ 2
                Case FrictionTypeEnum.frctResistance_OHM
                    ' Head loss = R Q^2 (R in s2/ft5, eps) as f = 2 g D A^2 R / L.
                    f = 2 * 32.174 * D * A ^ 2 * .eps(diaChangeEnum.diaSolver) / .LengthTotalFeet
                Case FrictionTypeEnum.frctChurchillsEquation
                    Dim ca As Double = (2.457 * Math.Log(1 / ((7 / Re) ^ 0.9 + 0.27 * RelRough))) ^ 16
                    Dim cb As Double = (37530 / Re) ^ 16
                    f = 8 * ((8 / Re) ^ 12 + 1 / (ca + cb) ^ 1.5) ^ (1 / 12)
                Case FrictionTypeEnum.frctMoodysEstimate
                    f = 0.0055 * (1 + (20000 * RelRough + 1000000.0 / Re) ^ (1 / 3))
                Case Else
                    If Re <= 2300 Then
                        f = 64 / Re
                    ElseIf Re >= 4000 Then
                        f = Colebrook(Re, RelRough)
                    Else
                        Dim w As Double = (Re - 2300) / 1700
                        f = (1 - w) * 64 / 2300 + w * Colebrook(4000, RelRough)
                    End If
            End Select

            If UpdateSavedFrictionFactor Then
                .PreviousFfactor = CSng(f)
                .PreviousFlow = CSng(MassFlow)
            End If
        End With
        Return f
    End Function

    ''' <summary>Colebrook-White solved by fixed-point iteration on 1/sqrt(f), started from Haaland.</summary>
    Private Function Colebrook(ByVal Re As Double, ByVal RelRough As Double) As Double
        Dim x As Double = -1.8 * Math.Log10((RelRough / 3.7) ^ 1.11 + 6.9 / Re)
        For i As Integer = 1 To 50
            Dim xNew As Double = -2 * Math.Log10(RelRough / 3.7 + 2.51 * x / Re)
            If Math.Abs(xNew - x) < 0.000000001 * x Then x = xNew : Exit For
            x = xNew
        Next
        Return 1 / (x * x)
    End Function

    ''' <summary>Total K factor of the pipe's fittings and losses (negative stored values mean none).</summary>
    Friend Function GetPipeKFactor(ByVal PipeIndex As Integer, ByVal MassFlow As Single) As Single
        Return Math.Max(PipeObj(PipeIndex).Losses, 0.0F)
    End Function

    ''' <summary>
    ''' Internal convection coefficient (Btu/hr-ft2-R) at MassFlow (lbm/s), static temperature
    ''' (deg. R) and pressure (psia). A user coefficient wins; otherwise Gnielinski for turbulent
    ''' flow, 3.66 for laminar flow and a linear blend between Re 2300 and 3000.
    ''' </summary>
    Friend Function hc_internal(ByVal PipeIndex As Integer, ByVal MassFlow As Double, ByVal Temperature As Double, ByVal Pressure As Double) As Double
        With PipeObj(PipeIndex)
            If .InternalConvectionCoefUser > 0 Then Return .InternalConvectionCoefUser
            Dim D As Double = .IDFeet(diaChangeEnum.diaSolverReduced)
            Dim P As Double = Pressure, T As Double = Temperature
            Dim rho As Double = SolverGasTransFluidProperties.XStream_Density_Static(P, T, -1)
            Dim mu As Double = SolverGasTransFluidProperties.XStream_DynamicViscosity(P, rho)
            Dim cp As Double = SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(P, rho)
            Dim k As Double = SolverGasTransFluidProperties.XStream_Conductivity(P, rho) * 3600
            Dim Re As Double = Math.Abs(MassFlow) * D / (.Area(diaChangeEnum.diaSolverReduced) * mu)
            Dim Pr As Double = mu * 3600 * cp / k
            Dim NuLam As Double = 3.66
            Dim Nu As Double
            If Re <= 2300 Then
                Nu = NuLam
            Else
                Dim NuTurb As Double = Gnielinski(Math.Max(Re, 3000), Pr)
                If Re >= 3000 Then
                    Nu = Gnielinski(Re, Pr)
                Else
                    Nu = NuLam + (NuTurb - NuLam) * (Re - 2300) / 700
                End If
            End If
            Return Nu * k / D
        End With
    End Function

    Private Function Gnielinski(ByVal Re As Double, ByVal Pr As Double) As Double
        Dim f As Double = (0.79 * Math.Log(Re) - 1.64) ^ -2
        Return (f / 8) * (Re - 1000) * Pr / (1 + 12.7 * Math.Sqrt(f / 8) * (Pr ^ (2 / 3) - 1))
    End Function

    ''' <summary>
    ''' External coefficient (Btu/hr-ft2-R) at the outer surface temperature (deg. R). A user
    ''' coefficient wins. A buried pipe uses the soil shape factor of a cylinder at its depth.
    ''' Otherwise the ambient (taken as air at the ambient fluid pressure) gives forced convection
    ''' across a cylinder (Churchill-Bernstein) when it moves, natural convection (Churchill-Chu)
    ''' when it does not.
    ''' </summary>
    Friend Function hc_external(ByVal PipeIndex As Integer, ByVal SurfaceTemperature As Double, ByVal IsTransient As Boolean) As Double
        With PipeObj(PipeIndex)
            If .AmbientConvectionCoef > 0 Then Return .AmbientConvectionCoef
            Dim OuterRadius As Double = .IDFeet(diaChangeEnum.diaSolverReduced) / 2
            For Layer As Integer = 2 To 5
                If .HTResistance(.HTResistanceOrder(Layer)).Applied <> 0 Then
                    OuterRadius += .HTResistance(.HTResistanceOrder(Layer))(diaChangeEnum.diaSolver)
                End If
            Next
            Dim Dout As Double = 2 * OuterRadius

            If .HeatTransferModel = HT.BuriedPipe Then
                Dim kSoil As Double = .HTResistance(6).Conductivity * Units_Mod.Convert_To_Btu_p_hr_ft_R(.ConductivityUnits)
                Dim Depth As Double = .HTResistance(6).Thickness * Units_Mod.Convert_To_Feet(.PipeSoilDepthUnits)
                Dim r As Double = Math.Max(2 * Depth / Dout, 1.000001)
                ' Heat per length = k 2 pi dT / acosh(2z/D), spread over the outer circumference.
                Return 2 * kSoil / (Dout * Math.Log(r + Math.Sqrt(r * r - 1)))
            End If

            Dim Tamb As Double = .AmbientTemperatureDegR
            Dim Tf As Double = Math.Max((SurfaceTemperature + Tamb) / 2, 100)
            Dim Pamb As Double = ComponentData.SystemData.PAmbientPSIA
            If CommonStrings.UnitsExist(.AmbientFluidPressureUnits) AndAlso .AmbientFluidPressure > 0 Then
                Pamb = Units_Mod.ConvertPressure(.AmbientFluidPressure, .AmbientFluidPressureUnits, "psia", ComponentData.SystemData.PAmbientPSIA)
            End If
            ' Air: Sutherland viscosity, power-law conductivity, ideal-gas density.
            Dim TK As Double = Tf / 1.8
            Dim mu As Double = 0.000017894 * (TK / 288.15) ^ 1.5 * (288.15 + 110.4) / (TK + 110.4) * 0.671969  ' lbm/ft-s
            Dim k As Double = 0.0241 * (TK / 273.15) ^ 0.81 * 0.577789                                           ' Btu/hr-ft-R
            Dim cp As Double = 0.24
            Dim rho As Double = 144 * Pamb / (53.35 * Tf)
            Dim Pr As Double = mu * 3600 * cp / k
            Dim Vel As Double = 0
            If CommonStrings.UnitsExist(.AmbientFluidVelocityUnits) Then Vel = Math.Abs(.AmbientFluidVelocity * Units_Mod.Convert_to_FPS(.AmbientFluidVelocityUnits))
            Dim Nu As Double
            If Vel > 0 Then
                Dim Re As Double = rho * Vel * Dout / mu
                Nu = 0.3 + 0.62 * Math.Sqrt(Re) * Pr ^ (1 / 3) / (1 + (0.4 / Pr) ^ (2 / 3)) ^ 0.25 * (1 + (Re / 282000) ^ 0.625) ^ 0.8
            Else
                Dim Ra As Double = 32.174 * (1 / Tf) * Math.Abs(SurfaceTemperature - Tamb) * Dout ^ 3 * (rho / mu) ^ 2 * Pr
                Nu = (0.6 + 0.387 * Ra ^ (1 / 6) / (1 + (0.559 / Pr) ^ (9 / 16)) ^ (8 / 27)) ^ 2
            End If
            Return Nu * k / Dout
        End With
    End Function

#End Region

#Region "Temperature units of material data"

    ''' <summary>Index of temperature units: 0 deg. R, 1 deg. F, 2 deg. C, 3 K.</summary>
    Friend Function GetTemperatureUnitsIndex(ByVal Units As String) As Integer
        Select Case CommonStrings.ToUpperAFT(Units).Trim
            Case "DEG. F", "F" : Return 1
            Case "DEG. C", "C" : Return 2
            Case "K" : Return 3
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>A solver temperature (deg. R) in the units GetTemperatureUnitsIndex numbered.</summary>
    Friend Function GetTemperatureForProperty(ByVal Temperature As Single, ByVal UnitsIndex As Integer) As Single
        Select Case UnitsIndex
            Case 1 : Return CSng(Units_Mod.ConvertTemperature(Temperature, "deg. R", "deg. F"))
            Case 2 : Return CSng(Units_Mod.ConvertTemperature(Temperature, "deg. R", "deg. C"))
            Case 3 : Return CSng(Units_Mod.ConvertTemperature(Temperature, "deg. R", "K"))
            Case Else : Return Temperature
        End Select
    End Function

#End Region

#Region "Junctions and events"

    ''' <summary>
    ''' True for a flow-through junction with only one pipe: it discharges to (or draws from) a
    ''' back pressure rather than a second pipe.
    ''' </summary>
    Friend Function Is_Exit_Type(ByVal JctIndex As Integer) As Boolean
        With JctObj(JctIndex)
            If .NumberOfPipes <> 1 Then Return False
            Select Case .JctType
                Case JunctionTypes.jnctypORIFICE, JunctionTypes.jnctypVALVE, JunctionTypes.jnctypRELIEFVALVE,
                     JunctionTypes.jnctypPUMP, JunctionTypes.jnctypCONTROLVALVE, JunctionTypes.jnctypCHECKVALVE
                    Return True
                Case Else
                    Return False
            End Select
        End With
    End Function

    ''' <summary>
    ''' Tests a multi-condition event (parameter 31) of a junction: its conditions in
    ''' JctObj.EventConditions(EventIndex) from FirstCondition on. Operator 0 needs all of them,
    ''' any other operator needs one.
    ''' </summary>
    Friend Function StartNewEventsMulti(ByVal JctIndex As Integer, ByVal EventIndex As Integer, ByVal EventOperator As Integer, ByVal CurrentTime As Single, ByVal FirstCondition As Integer) As Boolean
        Dim Conditions As List(Of Events_Mod.EventCondition) = JctObj(JctIndex).EventConditions(EventIndex)
        If Conditions Is Nothing OrElse Conditions.Count <= FirstCondition Then Return False
        For i As Integer = FirstCondition To Conditions.Count - 1
            Dim Met As Boolean = Events_Mod.EventConditionMet(JctIndex, Conditions(i), CurrentTime)
            If EventOperator = 0 AndAlso Not Met Then Return False
            If EventOperator <> 0 AndAlso Met Then Return True
        Next
        Return EventOperator = 0
    End Function

#End Region

#Region "Legs"

    ''' <summary>Leg end kinds set by the steady stand-in, per leg (1-based): "B" boundary, "J" branch.</summary>
    Friend LegEndKinds As New List(Of String) From {""}

    ''' <summary>Short text of a leg's type from its two end kinds, e.g. "B-J".</summary>
    Friend Function GetLegTypeShort(ByVal LegIndex As Integer) As String
        If LegIndex < 1 OrElse LegIndex >= LegEndKinds.Count Then Return "?"
        Return LegEndKinds(LegIndex)
    End Function

#End Region

#Region "Steady output values written to the transient output file"

    ''' <summary>Pipe output parameters (PipeOutputParams numbers) the steady results give.</summary>
    Friend Enum PipeOutParamEnum
        MassFlow = 1
        VolFlowIn = 2
        VelocityIn = 3
        VelocityOut = 4
        PStaticIn = 5
        PStaticOut = 6
        PStagIn = 7
        PStagOut = 8
        dPStag = 9
        dPStatic = 10
        TStaticIn = 11
        TStaticOut = 12
        TStagIn = 13
        TStagOut = 14
        RhoIn = 15
        RhoOut = 16
        MachIn = 17
        MachOut = 18
        HStagIn = 19
        HStagOut = 20
        SonicIn = 21
        SonicOut = 22
        GammaIn = 23
        GammaOut = 24
        ZIn = 25
        ZOut = 26
        LengthFeet = 27
        IDFeet = 28
        AreaFt2 = 29
        FrictionFactor = 30
        KFactor = 31
        VolFlowOut = 32
        Viscosity = 56
        Reynolds = 57
        MassFractionIn = 123
        MassFractionOut = 124
        BaseMassFractionIn = 125
        BaseMassFractionOut = 126
    End Enum

    ''' <summary>Junction output parameters (JctOutputParams numbers).</summary>
    Friend Enum JctOutParamEnum
        MassFlow = 1
        PStaticIn = 2
        PStaticOut = 3
        PStagIn = 4
        PStagOut = 5
        TStaticIn = 6
        TStaticOut = 7
        TStagIn = 8
        TStagOut = 9
        dPStag = 10
        dPStatic = 11
        RhoIn = 12
        RhoOut = 13
        VelocityIn = 14
        VelocityOut = 15
        HStag = 31
        MassFraction = 32
    End Enum

    ''' <summary>Marker the output file stores for a value that does not apply.</summary>
    Private Function NotApplicable() As Double
        Return Common_Mod.GetSpecialOutputFlags(4, False)
    End Function

    ''' <summary>
    ''' Steady value of pipe output parameter Param for every pipe (ObjIndex 0) or only pipe
    ''' ObjIndex, into Values(pipe), in solver units.
    ''' </summary>
    Friend Sub GetPipeOutputVars(ByRef Values() As Double, ByVal Param As Integer, ByRef IVTag As String, ByRef ObjIndex As Integer,
                                 ByVal Flag1 As Boolean, ByVal Flag2 As Boolean, ByVal TimeStep As Integer, ByVal Flag3 As Boolean)
        For p As Integer = 1 To Math.Min(MaxPipeIndex, Values.Length - 1)
            If ObjIndex <= 0 OrElse p = ObjIndex Then Values(p) = PipeSteadyValue(p, Param, 1)
        Next
    End Sub

    Private Function PipeSteadyValue(ByVal PipeIdx As Integer, ByVal Param As Integer, ByVal FluidIndex As Integer) As Double
        With PipeObj(PipeIdx)
            Dim A As Double = .Area(diaChangeEnum.diaSolverReduced)
            Dim mdot As Double = .OutputFlowPipe
            Select Case CType(Param, PipeOutParamEnum)
                Case PipeOutParamEnum.MassFlow : Return mdot
                Case PipeOutParamEnum.VolFlowIn : Return mdot / .OutputRhoStatic(1)
                Case PipeOutParamEnum.VolFlowOut : Return mdot / .OutputRhoStatic(2)
                Case PipeOutParamEnum.VelocityIn : Return mdot / (.OutputRhoStatic(1) * A)
                Case PipeOutParamEnum.VelocityOut : Return mdot / (.OutputRhoStatic(2) * A)
                Case PipeOutParamEnum.PStaticIn : Return .OutputPressureStatic(1)
                Case PipeOutParamEnum.PStaticOut : Return .OutputPressureStatic(2)
                Case PipeOutParamEnum.PStagIn : Return .OutputPressureStag(1)
                Case PipeOutParamEnum.PStagOut : Return .OutputPressureStag(2)
                Case PipeOutParamEnum.dPStag : Return .OutputPressureStag(1) - .OutputPressureStag(2)
                Case PipeOutParamEnum.dPStatic : Return .OutputPressureStatic(1) - .OutputPressureStatic(2)
                Case PipeOutParamEnum.TStaticIn : Return .OutputTemperatureStatic(1)
                Case PipeOutParamEnum.TStaticOut : Return .OutputTemperatureStatic(2)
                Case PipeOutParamEnum.TStagIn : Return .OutputTemperatureStag(1)
                Case PipeOutParamEnum.TStagOut : Return .OutputTemperatureStag(2)
                Case PipeOutParamEnum.RhoIn : Return .OutputRhoStatic(1)
                Case PipeOutParamEnum.RhoOut : Return .OutputRhoStatic(2)
                Case PipeOutParamEnum.MachIn : Return .OutputMachNumber(1)
                Case PipeOutParamEnum.MachOut : Return .OutputMachNumber(2)
                Case PipeOutParamEnum.HStagIn : Return .OutputEnthalpyStag(1)
                Case PipeOutParamEnum.HStagOut : Return .OutputEnthalpyStag(2)
                Case PipeOutParamEnum.SonicIn : Return .OutputASonic(1)
                Case PipeOutParamEnum.SonicOut : Return .OutputASonic(2)
                Case PipeOutParamEnum.GammaIn : Return .OutputGamma(1)
                Case PipeOutParamEnum.GammaOut : Return .OutputGamma(2)
                Case PipeOutParamEnum.ZIn : Return .OutputZ(1)
                Case PipeOutParamEnum.ZOut : Return .OutputZ(2)
                Case PipeOutParamEnum.LengthFeet : Return .LengthTotalFeet
                Case PipeOutParamEnum.IDFeet : Return .IDFeet(diaChangeEnum.diaSolverReduced)
                Case PipeOutParamEnum.AreaFt2 : Return A
                Case PipeOutParamEnum.FrictionFactor : Return f_factor(PipeIdx, mdot, -1, False, -1, False, -1)
                Case PipeOutParamEnum.KFactor : Return GetPipeKFactor(PipeIdx, CSng(mdot))
                Case PipeOutParamEnum.Viscosity
                    Dim P As Double = (.OutputPressureStatic(1) + .OutputPressureStatic(2)) / 2
                    Dim rho As Double = (.OutputRhoStatic(1) + .OutputRhoStatic(2)) / 2
                    Return SolverGasTransFluidProperties.XStream_DynamicViscosity(P, rho)
                Case PipeOutParamEnum.Reynolds
                    Dim T As Double = (.OutputTemperatureStatic(1) + .OutputTemperatureStatic(2)) / 2
                    Dim P As Double = (.OutputPressureStatic(1) + .OutputPressureStatic(2)) / 2
                    Return SOLVMOD2.Re_Arrow(PipeIdx, Math.Abs(mdot), T, P, False, False, 0, 0, 0, 0)
                Case PipeOutParamEnum.MassFractionIn, PipeOutParamEnum.MassFractionOut, PipeOutParamEnum.BaseMassFractionIn, PipeOutParamEnum.BaseMassFractionOut
                    Return MassFraction(.FluidComposition, FluidIndex)
                Case Else
                    Return NotApplicable()
            End Select
        End With
    End Function

    ''' <summary>Mass fraction of fluid FluidIndex in a composition (a single fluid is 1).</summary>
    Private Function MassFraction(ByVal Composition() As Double, ByVal FluidIndex As Integer) As Double
        If Composition Is Nothing OrElse FluidIndex >= Composition.Length Then Return 1
        Return Composition(FluidIndex)
    End Function

    ''' <summary>The pipes at a junction: the inflow pipe and outflow pipe, with the station (1 inlet, 2 outlet) of each that touches the junction.</summary>
    Private Sub JctPipeEnds(ByVal j As Integer, ByRef UpPipe As Integer, ByRef UpLoc As Integer, ByRef DnPipe As Integer, ByRef DnLoc As Integer)
        Dim UpSec As Integer, DnSec As Integer = -1
        UpPipe = 0 : DnPipe = 0
        SolverGasTransLoop.GetConnectingPipeSectionNums(j, UpPipe, UpSec, DnPipe, DnSec)
        UpLoc = If(UpPipe > 0 AndAlso PipeObj(UpPipe).DownstreamJctLabel = JctObj(j).Number, 2, 1)
        If DnPipe <= 0 Then DnPipe = UpPipe : DnLoc = UpLoc Else DnLoc = If(PipeObj(DnPipe).DownstreamJctLabel = JctObj(j).Number, 2, 1)
    End Sub

    ''' <summary>Steady value of junction output parameter Param for every junction (ObjIndex 0) or only ObjIndex.</summary>
    Friend Sub GetJctOutputVars(ByRef Values() As Double, ByVal Param As Integer, ByRef IVTag As String, ByRef ObjIndex As Integer, ByVal Flag1 As Boolean,
                                ByVal TimeStep As Integer, ByVal Flag2 As Boolean, ByVal ObjectType As TransObjTypeEnum, ByVal Flag3 As Boolean)
        For j As Integer = 1 To Math.Min(MaxJctIndex, Values.Length - 1)
            If ObjIndex <= 0 OrElse j = ObjIndex Then Values(j) = JctSteadyValue(j, Param, 1)
        Next
    End Sub

    Private Function JctSteadyValue(ByVal j As Integer, ByVal Param As Integer, ByVal FluidIndex As Integer) As Double
        Dim Up As Integer, UpLoc As Integer, Dn As Integer, DnLoc As Integer
        JctPipeEnds(j, Up, UpLoc, Dn, DnLoc)
        If Up <= 0 Then Return NotApplicable()
        Dim PU As Pipe_Cls = PipeObj(Up), PD As Pipe_Cls = PipeObj(Dn)
        Select Case CType(Param, JctOutParamEnum)
            Case JctOutParamEnum.MassFlow : Return Math.Abs(PU.OutputFlowPipe)
            Case JctOutParamEnum.PStaticIn : Return PU.OutputPressureStatic(UpLoc)
            Case JctOutParamEnum.PStaticOut : Return PD.OutputPressureStatic(DnLoc)
            Case JctOutParamEnum.PStagIn : Return PU.OutputPressureStag(UpLoc)
            Case JctOutParamEnum.PStagOut : Return PD.OutputPressureStag(DnLoc)
            Case JctOutParamEnum.TStaticIn : Return PU.OutputTemperatureStatic(UpLoc)
            Case JctOutParamEnum.TStaticOut : Return PD.OutputTemperatureStatic(DnLoc)
            Case JctOutParamEnum.TStagIn : Return PU.OutputTemperatureStag(UpLoc)
            Case JctOutParamEnum.TStagOut : Return PD.OutputTemperatureStag(DnLoc)
            Case JctOutParamEnum.dPStag : Return PU.OutputPressureStag(UpLoc) - PD.OutputPressureStag(DnLoc)
            Case JctOutParamEnum.dPStatic : Return PU.OutputPressureStatic(UpLoc) - PD.OutputPressureStatic(DnLoc)
            Case JctOutParamEnum.RhoIn : Return PU.OutputRhoStatic(UpLoc)
            Case JctOutParamEnum.RhoOut : Return PD.OutputRhoStatic(DnLoc)
            Case JctOutParamEnum.VelocityIn : Return PU.OutputFlowPipe / (PU.OutputRhoStatic(UpLoc) * PU.Area(diaChangeEnum.diaSolverReduced))
            Case JctOutParamEnum.VelocityOut : Return PD.OutputFlowPipe / (PD.OutputRhoStatic(DnLoc) * PD.Area(diaChangeEnum.diaSolverReduced))
            Case JctOutParamEnum.HStag : Return PU.OutputEnthalpyStag(UpLoc)
            Case JctOutParamEnum.MassFraction : Return MassFraction(PU.FluidComposition, FluidIndex)
            Case Else : Return NotApplicable()
        End Select
    End Function

    ''' <summary>Per-fluid pipe (TransObjTypeFluidPipeInfo) or junction values of fluid FluidIndex into Values(object).</summary>
    Friend Sub GetFluidPipeJctOutputVars(ByVal ObjectType As TransObjTypeEnum, ByVal ParamID As Integer, ByVal FluidIndex As Integer, ByVal Reserved As Integer, ByRef Values() As Double)
        If ObjectType = TransObjTypeEnum.TransObjTypeFluidPipeInfo Then
            For p As Integer = 1 To Math.Min(MaxPipeIndex, Values.Length - 1)
                Values(p) = PipeSteadyValue(p, ParamID, FluidIndex)
            Next
        Else
            For j As Integer = 1 To Math.Min(MaxJctIndex, Values.Length - 1)
                Values(j) = JctSteadyValue(j, ParamID, FluidIndex)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Compressor curves of this gas program carry no viscosity-corrected data (the correction
    ''' applies to liquid pumps), so no viscous corrections exist for any fluid.
    ''' </summary>
    Friend Function ViscousPumpCorrectionsExist(ByVal FluidIndex As Integer) As Boolean
        Return False
    End Function

    ''' <summary>Fills Values for the summary objects ObjIndices(1..Count) (only slot Index when Index is above 0), converted to Units when given.</summary>
    Private Sub FillSummary(ByVal Count As Integer, ByVal ObjIndices() As Integer, ByRef Values() As Double, ByVal Param As Integer, ByVal Units As String,
                            ByVal Index As Integer, ByVal ObjectType As TransObjTypeEnum, ByVal Getter As Func(Of Integer, Integer, Double))
        For i As Integer = 1 To Math.Min(Math.Max(Count, Index), Values.Length - 1)
            If Index > 0 AndAlso i <> Index Then Continue For
            Dim v As Double = Getter(ObjIndices(i), Param)
            If Not String.IsNullOrEmpty(Units) AndAlso v <> NotApplicable() Then v = Units_Mod.ConvertValue(ObjectType, CSng(v), Units, "None", -1)
            Values(i) = v
        Next
    End Sub

    ''' <summary>Pump summary: 1 mass flow, 2 inlet volumetric flow, 3 stagnation pressure rise, 4 pressure ratio, 5 speed, 6 power (Btu/s).</summary>
    Friend Sub GetPumpSumOutputVars(ByVal Count As Integer, ByRef ObjIndices() As Integer, ByRef Values() As Double, ByVal Param As Integer, ByVal Units As String,
                                    ByVal Index As Integer, ByVal UseViscosityCorrection As Boolean, ByVal Flag1 As Boolean, ByVal TimeStep As Integer, ByVal Flag2 As Boolean)
        FillSummary(Count, ObjIndices, Values, Param, Units, Index, TransObjTypeEnum.TransObjTypePump,
            Function(j, n)
                Select Case n
                    Case 1 : Return JctSteadyValue(j, JctOutParamEnum.MassFlow, 1)
                    Case 2 : Return JctSteadyValue(j, JctOutParamEnum.MassFlow, 1) / JctSteadyValue(j, JctOutParamEnum.RhoIn, 1)
                    Case 3 : Return -JctSteadyValue(j, JctOutParamEnum.dPStag, 1)
                    Case 4 : Return JctSteadyValue(j, JctOutParamEnum.PStagOut, 1) / JctSteadyValue(j, JctOutParamEnum.PStagIn, 1)
                    Case 5 : Return JctObj(j).JPump.SteadySpeed
                    Case 6 : Return JctSteadyValue(j, JctOutParamEnum.MassFlow, 1) * (JctEnthalpy(j, 2) - JctEnthalpy(j, 1))
                    Case Else : Return NotApplicable()
                End Select
            End Function)
    End Sub

    ''' <summary>Stagnation enthalpy at the junction's inflow (1) or outflow (2) pipe end.</summary>
    Private Function JctEnthalpy(ByVal j As Integer, ByVal Side As Integer) As Double
        Dim Up As Integer, UpLoc As Integer, Dn As Integer, DnLoc As Integer
        JctPipeEnds(j, Up, UpLoc, Dn, DnLoc)
        If Side = 1 Then Return PipeObj(Up).OutputEnthalpyStag(UpLoc)
        Return PipeObj(Dn).OutputEnthalpyStag(DnLoc)
    End Function

    ''' <summary>Valve summary: 1 mass flow, 2 stagnation pressure drop, 3 static pressure drop, 4 inlet and 5 outlet stagnation pressure.</summary>
    Friend Sub GetValveSumOutputVars(ByVal Count As Integer, ByRef ObjIndices() As Integer, ByRef Values() As Double, ByVal Param As Integer, ByVal Units As String,
                                     ByVal Index As Integer, ByVal Flag1 As Boolean, ByVal TimeStep As Integer, ByVal Flag2 As Boolean)
        FillSummary(Count, ObjIndices, Values, Param, Units, Index, TransObjTypeEnum.TransObjTypeValve,
            Function(j, n)
                Select Case n
                    Case 1 : Return JctSteadyValue(j, JctOutParamEnum.MassFlow, 1)
                    Case 2 : Return JctSteadyValue(j, JctOutParamEnum.dPStag, 1)
                    Case 3 : Return JctSteadyValue(j, JctOutParamEnum.dPStatic, 1)
                    Case 4 : Return JctSteadyValue(j, JctOutParamEnum.PStagIn, 1)
                    Case 5 : Return JctSteadyValue(j, JctOutParamEnum.PStagOut, 1)
                    Case Else : Return NotApplicable()
                End Select
            End Function)
    End Sub

    ''' <summary>Heat exchanger summary: 1 mass flow, 2 stagnation pressure drop, 3 inlet and 4 outlet stagnation temperature, 5 heat rate (Btu/s).</summary>
    Friend Sub GetHexSumOutputVars(ByVal Count As Integer, ByRef ObjIndices() As Integer, ByRef Values() As Double, ByVal Param As Integer, ByVal Units As String,
                                   ByVal Index As Integer, ByVal Flag1 As Boolean, ByVal TimeStep As Integer, ByVal Flag2 As Boolean)
        FillSummary(Count, ObjIndices, Values, Param, Units, Index, TransObjTypeEnum.TransObjTypeHex,
            Function(j, n)
                Select Case n
                    Case 1 : Return JctSteadyValue(j, JctOutParamEnum.MassFlow, 1)
                    Case 2 : Return JctSteadyValue(j, JctOutParamEnum.dPStag, 1)
                    Case 3 : Return JctSteadyValue(j, JctOutParamEnum.TStagIn, 1)
                    Case 4 : Return JctSteadyValue(j, JctOutParamEnum.TStagOut, 1)
                    Case 5 : Return JctSteadyValue(j, JctOutParamEnum.MassFlow, 1) * (JctEnthalpy(j, 2) - JctEnthalpy(j, 1))
                    Case Else : Return NotApplicable()
                End Select
            End Function)
    End Sub

    ''' <summary>Tank summary: 1 pressure (psia), 2 temperature (deg. R), 3 volume (ft3), 4 density, 5 gas mass (lbm).</summary>
    Friend Sub GetTankSumOutputVars(ByVal Count As Integer, ByRef ObjIndices() As Integer, ByRef Values() As Double, ByVal Param As Integer, ByVal Units As String,
                                    ByVal Index As Integer, ByVal Flag1 As Boolean, ByVal TimeStep As Integer, ByVal Flag2 As Boolean)
        FillSummary(Count, ObjIndices, Values, Param, Units, Index, TransObjTypeEnum.TransObjTypeTank,
            Function(j, n)
                With JctObj(j).JTank
                    Dim P As Double = .SurfacePressureSteady, T As Double = .TemperatureSteady
                    Select Case n
                        Case 1 : Return P
                        Case 2 : Return T
                        Case 3 : Return .VolumeSteady
                        Case 4 : Return SolverGasTransFluidProperties.XStream_Density_Static(P, T, -1)
                        Case 5 : Return SolverGasTransFluidProperties.XStream_Density_Static(P, T, -1) * .VolumeSteady
                        Case Else : Return NotApplicable()
                    End Select
                End With
            End Function)
    End Sub

    ''' <summary>
    ''' Pipe heat transfer: 1 heat rate into the gas (Btu/s), 2 internal and 3 external
    ''' coefficient (Btu/hr-ft2-R) at the mean state, 4 ambient temperature (deg. R).
    ''' </summary>
    Friend Sub GetPipeHTOutputVars(ByRef Values() As Double, ByVal Param As Integer, ByRef IVTag As String, ByRef ObjIndex As Integer, ByVal Flag1 As Boolean, ByVal Flag2 As Boolean)
        For PipeIdx As Integer = 1 To Math.Min(MaxPipeIndex, Values.Length - 1)
            If ObjIndex > 0 AndAlso PipeIdx <> ObjIndex Then Continue For
            With PipeObj(PipeIdx)
                Dim T As Double = (.OutputTemperatureStatic(1) + .OutputTemperatureStatic(2)) / 2
                Dim P As Double = (.OutputPressureStatic(1) + .OutputPressureStatic(2)) / 2
                Select Case Param
                    Case 1 : Values(PipeIdx) = .OutputFlowPipe * (.OutputEnthalpyStag(2) - .OutputEnthalpyStag(1))
                    Case 2 : Values(PipeIdx) = If(.HeatTransferModel = HT.Adiabatic, NotApplicable(), hc_internal(PipeIdx, .OutputFlowPipe, T, P))
                    Case 3 : Values(PipeIdx) = If(.HeatTransferModel = HT.Adiabatic, NotApplicable(), hc_external(PipeIdx, T, False))
                    Case 4 : Values(PipeIdx) = .AmbientTemperatureDegR
                    Case Else : Values(PipeIdx) = NotApplicable()
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Sizing results per pipe ObjIndices(i): 4 is the sized inner diameter, which without
    ''' automated sizing is the solver diameter (feet, or Units when given).
    ''' </summary>
    Friend Sub GetPipeOptOutputVars(ByVal Count As Integer, ByRef ObjIndices() As Integer, ByRef Values() As Double, ByVal Param As Integer, ByVal Units As String,
                                    ByVal Index As Integer, ByVal Flag1 As Boolean, ByVal Flag2 As Boolean)
        For i As Integer = 1 To Math.Min(Math.Max(Count, Index), Values.Length - 1)
            If Index > 0 AndAlso i <> Index Then Continue For
            If Param = 4 Then
                Dim ID As Double = PipeObj(ObjIndices(i)).IDFeet(diaChangeEnum.diaSolver)
                If Not String.IsNullOrEmpty(Units) Then ID *= Units_Mod.Convert_From_Feet(Units)
                Values(i) = ID
            Else
                Values(i) = NotApplicable()
            End If
        Next
    End Sub

#End Region

    ''' <summary>True when the model has pipes and every pipe has its required data.</summary>
    Friend Function AreAllObjDefined() As Boolean
        If MaxPipeIndex < 1 Then Return False
        For i As Integer = 1 To MaxPipeIndex
            If Not PipeObj(i).IsPipeDefined(False) Then Return False
        Next
        Return True
    End Function

    ''' <summary>True when the model's fluid is given: its molecular weight for the program's own gas model, a fluid at all for a library.</summary>
    Friend Function IsFluidAllDefined() As Boolean
        With ComponentData.SystemData
            If .ProjectFluid.Length < 2 OrElse .ProjectFluid(1) Is Nothing Then Return False
            Return .DatabaseSource <> DataFluidModel.XStream OrElse .ProjectFluid(1).MolecularWeight > 0
        End With
    End Function

End Module
