Imports System
Imports System.IO

''' <summary>
''' Property lookups for the gas transient solver. Each one switches on
''' ComponentData.SystemData.DatabaseSource and always uses Index = 1, so every pipe is evaluated
''' with pipe 1's fluid composition. Pressures are psia and densities lbm/ft3 throughout.
''' </summary>
Module SolverGasTransFluidProperties
#Region "Defintions"
    ''' <summary>
    ''' Carries every property lookup failure from this module. When a library exception caused the
    ''' failure, it is kept as InnerException.
    ''' </summary>
    Friend Class PropertyModelException
        Inherits Exception
        ' Constructors are not inherited; they must be reimplemented. 
        ' Call constructors in the base class.
        Friend Sub New()
            MyBase.New()
        End Sub
        Friend Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Friend Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class
#End Region 'Defintions


#Region "Defintions-Functions"

    ''' <summary>
    ''' Beta
    ''' </summary>
    ''' <param name="StaticPressure_psia">Pressure, psia</param>
    ''' <param name="Density_lbmft3">Specific Density in lbm/ft^3</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Beta(ByVal StaticPressure_psia As Double, ByVal Density_lbmft3 As Double) As Double
        Dim Index As Integer = 1
        Dim TMinus As Double
        Dim TPlus As Double
        Dim DensPlus As Double
        Dim DensMinus As Double
        Dim Temperature_R As Double
        Dim ChempakError As Integer

        Try

            'Find the temp first
            Temperature_R = XStream_Temp_Static(StaticPressure_psia, Density_lbmft3)

            ' Temperatures 0.1 R either side of the point; both densities are taken at the same fixed
            ' pressure.
            TPlus = Temperature_R + 0.1
            TMinus = Temperature_R - 0.1

            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.AFT
                    DensMinus = Chempak.AFTGetChempakPropertyPT(2, StaticPressure_psia, TMinus, 0, ChempakError, 1, True, 1)
                    DensPlus = Chempak.AFTGetChempakPropertyPT(2, StaticPressure_psia, TPlus, 0, ChempakError, 1, True, 1)
                Case DataFluidModel.Refprop
                    DensMinus = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, StaticPressure_psia, TMinus, 1, True, 1)
                    DensPlus = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, StaticPressure_psia, TPlus, 1, True, 1)
                Case DataFluidModel.XStream
                    DensPlus = SOLVMOD2.rho(Index, StaticPressure_psia, TPlus, -1, -1)
                    DensMinus = SOLVMOD2.rho(Index, StaticPressure_psia, TMinus, -1, -1)
                Case DataFluidModel.CoolProp
                    ' This branch returns beta straight from the library using pressure and
                    ' density, skipping the finite difference.
                    Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.BETA, StaticPressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(Index).FluidComposition, 1)

            End Select

            ' Central difference giving beta = -(1/rho)(d rho/dT) at constant pressure over a 0.2
            ' R step. For example, rho 1.0 with densities 0.9997 at +0.1 R and 0.9999 at -0.1 R
            ' gives -(1/1)(-0.0002/0.2) = 0.001 per R.
            Return (-1 / Density_lbmft3) * (DensPlus - DensMinus) / (TPlus - TMinus)

        Catch ex As Exception
            Throw New PropertyModelException("Property Beta Failure", ex)
        Finally

            ' This runs on every exit, including after a Return. If a library call left a fatal
            ' solver error, the flag is cleared, a debug message is logged, and a
            ' PropertyModelException replaces the value about to be returned. An exception thrown
            ' here also replaces any exception already thrown from the Catch. The other lookups in
            ' this module follow the same pattern.
            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Beta Lookup Failed with pressure of {0} and density of {1}", StaticPressure_psia, Density_lbmft3), -1, -1, True, False)
                Throw New PropertyModelException("Property Beta Failure" & originalError)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Conductivity,  BTU/sec/ft/R
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Conductivity(ByVal Pressure_psia As Double, ByVal Density_lbmft3 As Double) As Double
        Dim Index As Integer = 1
        Dim Temperature_R As Double

        Try
            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.AFT
                    Return SolveMod.ChempakPropertyFromP_Any(7, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                Case DataFluidModel.Refprop
                    Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcThermalConductivity, Pressure_psia, Density_lbmft3, 1, True, 1)
                Case DataFluidModel.XStream
                    Temperature_R = XStream_Temp_Static(Pressure_psia, Density_lbmft3)
                    ' Like the other XStream branches in this module, this one goes through
                    ' temperature first. A failure in that nested lookup arrives already wrapped
                    ' as a PropertyModelException and is wrapped again below, so the
                    ' InnerException chain shows both.
                    Return SOLVMOD2.kt(Index, Temperature_R, Pressure_psia)
                Case DataFluidModel.CoolProp
                    Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.ThermalConductivity, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(1).FluidComposition, 1)
            End Select
        Catch ex As Exception
            Throw New PropertyModelException("Conductivity Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Conductivity Lookup Failed with pressure of {0} and density of {1}", Pressure_psia, Density_lbmft3), -1, -1, True, False)
                Throw New PropertyModelException("Property Conductivity Failure" & originalError)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Cp,  BTU per lbm-R
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Cp_SpecificHeat(ByRef Pressure_psia As Double, ByRef Density_lbmft3 As Double) As Double
        Dim Index As Integer = 1
        Dim Temperature_R As Double

        Try
            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.AFT
                    Return SolveMod.ChempakPropertyFromP_Any(5, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                Case DataFluidModel.Refprop
                    Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcCp, Pressure_psia, Density_lbmft3, 1, True, 1)
                Case DataFluidModel.XStream
                    Temperature_R = XStream_Temp_Static(Pressure_psia, Density_lbmft3)
                    Return SOLVMOD2.CP_Arrow(Index, Temperature_R, Pressure_psia)
                Case DataFluidModel.CoolProp
                    Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.Cp, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(1).FluidComposition, 1)
            End Select
        Catch ex As Exception
            Throw New PropertyModelException("Property Specific Heat Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Specific Heat Lookup Failed with pressure of {0} and density of {1}", Pressure_psia, Density_lbmft3), -1, -1, True, False)
                Throw New PropertyModelException("Property Specific Heat Failure" & originalError)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Density, lbm/ft^3
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Temperature_R"></param>
    ''' <param name="Enthalpy_BtuPerLbm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Density_Static(ByRef Pressure_psia As Double, Optional ByRef Temperature_R As Double = -1, Optional ByRef Enthalpy_BtuPerLbm As Double = -1) As Double
        Dim Index As Integer = 1
        Try
            ' Temperature_R > 0 selects the pressure-temperature path. Zero, a negative value or
            ' the default -1 falls to the enthalpy path, and the enthalpy default of -1 would then
            ' be passed on as a real enthalpy.
            If Temperature_R > 0 Then
                Select Case ComponentData.SystemData.DatabaseSource
                    Case DataFluidModel.AFT
                        Return SolveMod.ChempakPropertyFromP_Any(2, ChempakPropertyAPIAdd.Property.Temperature, Pressure_psia, Temperature_R)
                    Case DataFluidModel.Refprop
                        Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, Pressure_psia, Temperature_R, 1, True, 1)
                    Case DataFluidModel.CoolProp
                        Return RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, Pressure_psia, Temperature_R, GlobalDeclarations.PipeObj(Index).FluidComposition, 1, False, False, "")
                    Case DataFluidModel.XStream
                        Return SOLVMOD2.rho(Index, Pressure_psia, Temperature_R, -1, -1)

                End Select
            Else 'if T is negative use enthalpy
                Select Case ComponentData.SystemData.DatabaseSource
                    Case DataFluidModel.AFT
                        Return SolveMod.ChempakPropertyFromP_Any(2, ChempakPropertyAPIAdd.Property.Enthalpy, Pressure_psia, Enthalpy_BtuPerLbm)
                    Case DataFluidModel.Refprop
                        Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcEnthalpy, stmcalcPropEnum.stmcalcDensity, Pressure_psia, Enthalpy_BtuPerLbm, 1, True, 1)
                    Case DataFluidModel.CoolProp
                        Dim originalTemperature = RefProp.GetT_FromPh(Pressure_psia, Enthalpy_BtuPerLbm, GlobalDeclarations.PipeObj(Index).FluidComposition, 1, False, "")
                        Return RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, Pressure_psia, originalTemperature, GlobalDeclarations.PipeObj(Index).FluidComposition, 1, False, False, "")
                    Case DataFluidModel.XStream
                        Dim originalTemperature = SOLVMOD2.T_FROM_H_Arrow(Enthalpy_BtuPerLbm, Pressure_psia, Index)
                        Return SOLVMOD2.rho(Index, Pressure_psia, originalTemperature, -1, -1)
                End Select
            End If

        Catch ex As Exception
            Throw New PropertyModelException("Property Density Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Density Lookup Failed with pressure of {0} and temperature of {1} and enthalpy of {2}", Pressure_psia, Temperature_R, Enthalpy_BtuPerLbm), -1, -1, True, False)
                Throw New PropertyModelException("Property Density Failure" & originalError)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Enthalpy, BTU/lbm
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <param name="Temperature_R"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Enthalpy_Static(ByRef Pressure_psia As Double, Optional ByRef Density_lbmft3 As Double = -1, Optional ByRef Temperature_R As Double = -1) As Double
        Dim Index As Integer = 1
        Try
            ' Temperature_R > 0 selects the pressure-temperature path. Anything else uses density,
            ' so one of the two must be supplied.
            If Temperature_R > 0 Then
                Select Case ComponentData.SystemData.DatabaseSource
                    Case DataFluidModel.AFT
                        Return SolveMod.ChempakPropertyFromP_Any(3, ChempakPropertyAPIAdd.Property.Temperature, Pressure_psia, Temperature_R)
                    Case DataFluidModel.Refprop
                        Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcEnthalpy, Pressure_psia, Temperature_R, 1, True, 1)
                    Case DataFluidModel.CoolProp
                        Return RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Enthalpy, Pressure_psia, Temperature_R, GlobalDeclarations.PipeObj(Index).FluidComposition, 1, False, False, "")
                    Case DataFluidModel.XStream
                        Return SOLVMOD2.H_From_T(Temperature_R, Pressure_psia, Index)
                End Select
            Else 'if T is negative use density
                Select Case ComponentData.SystemData.DatabaseSource
                    Case DataFluidModel.AFT
                        Return SolveMod.ChempakPropertyFromP_Any(3, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                    Case DataFluidModel.Refprop
                        Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcEnthalpy, Pressure_psia, Density_lbmft3, 1, True, 1)
                    Case DataFluidModel.CoolProp
                        Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.Enthalpy, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(Index).FluidComposition, 1)
                    Case DataFluidModel.XStream
                        Dim originalTemperature = XStream_Temp_Static(Pressure_psia, Density_lbmft3)
                        Return SOLVMOD2.H_From_T(originalTemperature, Pressure_psia, Index)

                End Select
            End If

        Catch ex As Exception
            Throw New PropertyModelException("Property Enthalpy Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Enthalpy Lookup Failed with pressure of {0} and density of {1} and temperature of {2}", Pressure_psia, Density_lbmft3, Temperature_R), -1, -1, True, False)
                Throw New PropertyModelException("Property Enthalpy Failure" & originalError)
            End If

        End Try

    End Function

    ''' <summary>
    ''' gamma, ratio
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Gamma(ByRef Pressure_psia As Double, ByRef Density_lbmft3 As Double) As Double
        Dim Index As Integer = 1
        Dim Temperature_R As Double
        Dim Cp As Double

        Try
            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.AFT
                    Return SolveMod.ChempakPropertyFromP_Any(11, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                Case DataFluidModel.Refprop
                    Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcGamma, Pressure_psia, Density_lbmft3, 1, True, 1)
                Case DataFluidModel.CoolProp
                    Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.Gamma, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(Index).FluidComposition, 1)
                Case DataFluidModel.XStream
                    Temperature_R = XStream_Temp_Static(Pressure_psia, Density_lbmft3)
                    Cp = SOLVMOD2.CP_Arrow(Index, Temperature_R, Pressure_psia)
                    ' Cp is narrowed to Single for GammaInPipe, so gamma rests on a Cp rounded to
                    ' about 7 significant digits.
                    Return SOLVMOD2.GammaInPipe(Index, Temperature_R, Pressure_psia, Convert.ToSingle(Cp), False)

            End Select
        Catch ex As Exception
            Throw New PropertyModelException("Property Gamma Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Gamma Lookup Failed with pressure of {0} and density of {1}", Pressure_psia, Density_lbmft3), -1, -1, True, False)
                Throw New PropertyModelException("Property Gamma Failure" & originalError)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Dynamic Viscosity, lbm/ft/sec
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_DynamicViscosity(ByRef Pressure_psia As Double, ByRef Density_lbmft3 As Double) As Double
        Dim Index As Integer = 1
        Dim Temperature_R As Double

        Try
            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.XStream
                    Temperature_R = XStream_Temp_Static(Pressure_psia, Density_lbmft3)
                    Return SOLVMOD2.mu(Index, Temperature_R, Pressure_psia)
                Case DataFluidModel.AFT
                    Return SolveMod.ChempakPropertyFromP_Any(6, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                Case DataFluidModel.Refprop
                    Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcViscosity, Pressure_psia, Density_lbmft3, 1, True, 1)
                Case DataFluidModel.CoolProp
                    Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.Viscosity, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(Index).FluidComposition, 1)

            End Select
        Catch ex As Exception
            Throw New PropertyModelException("Property Dynamic Viscosity Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Dynamic Viscosity Lookup Failed with pressure of {0} and density of {1}", Pressure_psia, Density_lbmft3), -1, -1, True, False)
                Throw New PropertyModelException("Property Dynamic Viscosity Failure" & originalError)
            End If

        End Try

    End Function


    ''' <summary>
    ''' 'Gas dynamics calculating the area of a defined mach 1 cross-section for steady flow
    ''' </summary>
    ''' <param name="PStat">Static Pressure, psia</param>
    ''' <param name="Vel">Velocity, fps</param>
    ''' <param name="RhoStat">Static Density, lbm/ft3</param>
    ''' <param name="Gamma">Gamma, i.e. Cp/CV</param>
    ''' <param name="Area">Area of Cross Section, ft2</param>
    ''' <returns>Mach*area multiplication factor</returns>
    ''' <remarks>
    ''' Units are not important as long as they are consistent with each other (i.e. feet or inches) and relative static/dynamic
    ''' </remarks>
    Friend Function Xstream_SonicArea(ByVal PStat As Double, ByVal Vel As Double, ByVal RhoStat As Double, ByVal Gamma As Double, ByVal Area As Double) As Double
        'Determine the lower Mset

        Dim MSet As Double = Vel / _
             (Math.Sqrt(Gamma * PStat * 32.17404 / (RhoStat * 0.0069444438888889)))

        'Determine the area of the associated mach 1 cross-section. save m/mset
        Xstream_SonicArea = Math.Abs(Area * MSet * _
            (2 / (Gamma + 1) * (1 + (Gamma - 1) * MSet ^ 2 / 2)) ^ (-0.5 * ((Gamma + 1) / (Gamma - 1))))
    End Function

    ''' <summary>
    ''' Gas dynamics calculating the area of a defined mach 1 cross-section for steady flow
    ''' </summary>
    ''' <param name="MassFlow">Mass Flow, lbm/sec</param>
    ''' <param name="PStag">Stagnation pressure, psia</param>
    ''' <param name="TStag">Stagnation Temperature, R</param>
    ''' <param name="Area">Area of Cross Section, ft2</param>
    ''' <returns>Mach number for the conditions</returns>
    ''' <remarks>
    ''' Units are not important as long as they are consistent with each other (i.e. feet or inches) and relative static/dynamic
    ''' </remarks>
    Friend Function Xstream_SonicArea(ByVal MassFlow As Double, ByVal PStag As Double, ByVal TStag As Double, ByVal Area As Double) As Double

        Dim bestEval As Double

        Dim brentError As CommonRootFinders.RootFinderErrorEnum

        Dim seekDensity As Double
        Dim seekVel As Double
        Dim seekMach As Double
        Dim seekPressure As Double
        Dim seekMassFlow As Double
        Dim rvalue As Double
        Dim Gamma As Double
        Dim DensityStag As Double

        ' Brent search on the Mach number. The iteration limit and tolerance come from the GasTran
        ' settings.
        Dim brentFunct As New CommonRootFinders.Brent(0.5, 0.1, 0.5, 0.0R, 10, ComponentData.GasTranSettings.GeneralInternalIterationLimit, ComponentData.GasTranSettings.SonicAreaKnownMassFlow_Tol, ComponentData.GasTranSettings.AllowSmallObjectiveConvergence, 5, 0.0R)

        ' TStag fills the temperature slot, so the pressure-temperature path is used. Gamma is
        ' then taken once at the stagnation state and held fixed for the whole search.
        DensityStag = XStream_Density_Static(PStag, TStag)

        Gamma = XStream_Gamma(PStag, DensityStag)

        Do
            bestEval = brentFunct.GetNextEvaluation(False)

            Try
                ' The trial value is a Mach number. Static pressure and density follow from it by
                ' the isentropic relations.
                seekPressure = StaticPressure_From_StagPressure_Isentropic(PStag, bestEval, Gamma)
                seekDensity = StaticDensity_From_StagDensity_Isentropic(DensityStag, bestEval, Gamma)
                ' Local sonic speed, sqrt(gamma * P * gc / rho). P is turned from psia to lbf/ft2
                ' by dividing by 0.0069444438888889, and gc is 32.17404.
                seekVel = Math.Sqrt(Gamma * seekPressure * 32.17404 / (seekDensity * 0.0069444438888889))

                ' seekMach holds a velocity in ft/s, the trial Mach number times the sonic speed.
                seekMach = bestEval * seekVel

                seekMassFlow = seekDensity * seekMach * Area
                ' The residual is taken against the magnitude of the flow, so reverse flow solves
                ' the same as forward flow.
                rvalue = seekMassFlow - Math.Abs(MassFlow)

                brentFunct.AddEvaluation(bestEval, rvalue)

            Catch ex As Exception
                ' A trial that throws is reported to the root finder as errored rather than ending
                ' the search.
                brentFunct.AddErroredEvaluation(bestEval)
            End Try

        Loop Until brentFunct.IterationComplete(brentError)

        If brentError <> CommonRootFinders.RootFinderErrorEnum.NO_ERROR Then

            ComponentData.GasTranSettings.GasTranDebug_AddMessage("Mach for sonic area from known mass flow Convergence Failure", -1, -1, True, False)
            SolveMod.TransientSolverError = SolverErrorEnum.GASTRAN_SONICAREAFROMFLOW_CONVERGENCE
            ' Non-convergence sets the transient solver error and returns 0 as the area instead of
            ' throwing.
            Return 0
        End If

        ' Uses the static pressure, velocity and density from the last trial in the loop. The
        ' first overload gives A* = |A * M *
        ' [(2/(gamma+1))(1+(gamma-1)M^2/2)]^(-(gamma+1)/(2(gamma-1)))|. For example, gamma 1.4 and
        ' M 0.5 give 0.5 * 0.875^-3 = 0.746, so A* = 0.746 A. At M = 1, A* equals A.
        Return Xstream_SonicArea(seekPressure, seekMach, seekDensity, Gamma, Area)

    End Function


    ''' <summary>
    ''' Sonic Velocity, ft/sec
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_SonicVelocity(ByRef Pressure_psia As Double, ByRef Density_lbmft3 As Double) As Double
        Dim Index As Integer = 1
        Dim Temperature_R As Double
        Dim Cp As Double
        Dim Gamma As Double
        Dim Z_Compress As Double
        Dim MolWeight As Double

        Try
            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.AFT
                    Dim MinusP As Double = 1
                    Dim PlusP As Double = 1
                    Dim PlusBeta As Double = 1
                    Dim MinusBeta As Double = 1
                    Dim Beta As Double

                    ' The names run opposite to the values: PlusP is P - 1 psi and MinusP is P + 1
                    ' psi.
                    PlusP = Pressure_psia - MinusP
                    MinusP = Pressure_psia + MinusP

                    ' Beta holds a temperature here, from the same pressure-density call the
                    ' temperature lookup uses. It is the fixed temperature for the two densities
                    ' below.
                    Beta = SolveMod.ChempakPropertyFromP_Any(1, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                    ' MinusBeta is the density at P - 1 psi and PlusBeta the density at P + 1 psi,
                    ' both at that temperature.
                    MinusBeta = SolveMod.ChempakPropertyFromP_Any(2, ChempakPropertyAPIAdd.Property.Temperature, PlusP, Beta)
                    PlusBeta = SolveMod.ChempakPropertyFromP_Any(2, ChempakPropertyAPIAdd.Property.Temperature, MinusP, Beta)
                    ' This branch only returns when density changes and rises with pressure.
                    ' Otherwise no Return is reached and the function returns 0.
                    If ((PlusBeta - MinusBeta) <> 0 And Math.Sign(PlusBeta - MinusBeta) = Math.Sign(MinusP - PlusP)) Then
                        ' (rho/P)(dP/drho) over a 2 psi step gives a dimensionless modulus, which
                        ' is then scaled by gamma. For example, P 100 psia, rho 0.1 and densities
                        ' 0.099 and 0.101 give (0.1/100)(2/0.002) = 1.
                        Dim BulkModElastic As Double = (Density_lbmft3 / Pressure_psia * (MinusP - PlusP) / (PlusBeta - MinusBeta)) * XStream_Gamma(Pressure_psia, Density_lbmft3)
                        Return Math.Sqrt(BulkModElastic / 0.0002158399718807119 * (Pressure_psia / Density_lbmft3))
                    End If

                Case DataFluidModel.Refprop
                    Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcSonicVelocity, Pressure_psia, Density_lbmft3, 1, True, 1)

                Case DataFluidModel.CoolProp
                    Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.SonicVelocity, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(Index).FluidComposition, 1)

                Case DataFluidModel.XStream
                    Temperature_R = XStream_Temp_Static(Pressure_psia, Density_lbmft3)
                    ' The function name stands for its return variable here, so this branch
                    ' returns whatever that argument holds after the call.
                    Call SOLVMOD2.GetProps_Cp_Gamma_Z_ASonic(Index, Temperature_R, Pressure_psia, Convert.ToSingle(Cp), MolWeight, Z_Compress, XStream_SonicVelocity, False, 0, 0, 0, 0, False, False)

            End Select
        Catch ex As Exception
            Throw New PropertyModelException("Property Sonic Vel Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Sonic Vel Lookup Failed with pressure of {0} and density of {1}", Pressure_psia, Density_lbmft3), -1, -1, True, False)
                Throw New PropertyModelException("Property Sonic Vel Failure" & originalError)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Temperature, F
    ''' </summary>
    ''' <param name="Pressure_psia"></param>
    ''' <param name="Density_lbmft3"></param>
    ''' <param name="Enthalpy_BtuPerLbm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function XStream_Temp_Static(ByRef Pressure_psia As Double, Optional ByRef Density_lbmft3 As Double = -1, Optional ByRef Enthalpy_BtuPerLbm As Double = -1) As Double
        Dim Index As Integer = 1

        Try
            ' An enthalpy of exactly -1 means "not given". Any other value, including 0, takes the
            ' enthalpy path.
            If Enthalpy_BtuPerLbm <> -1 Then
                Select Case ComponentData.SystemData.DatabaseSource
                    Case DataFluidModel.AFT
                        Return SolveMod.ChempakPropertyFromP_Any(1, ChempakPropertyAPIAdd.Property.Enthalpy, Pressure_psia, Enthalpy_BtuPerLbm)
                    Case DataFluidModel.Refprop
                        Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcEnthalpy, stmcalcPropEnum.stmcalcTemperature, Pressure_psia, Enthalpy_BtuPerLbm, 1, True, 1)
                    Case DataFluidModel.CoolProp
                        Return RefProp.GetT_FromPh(Pressure_psia, Enthalpy_BtuPerLbm, GlobalDeclarations.PipeObj(Index).FluidComposition, 1, False, "")
                    Case DataFluidModel.XStream
                        Return SOLVMOD2.T_FROM_H_Arrow(Enthalpy_BtuPerLbm, Pressure_psia, Index)
                End Select
            Else 'if no enthalpy is given use density
                Select Case ComponentData.SystemData.DatabaseSource
                    Case DataFluidModel.AFT
                        Return SolveMod.ChempakPropertyFromP_Any(1, ChempakPropertyAPIAdd.Property.Density, Pressure_psia, Density_lbmft3)
                    Case DataFluidModel.Refprop
                        Return SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcDensity, stmcalcPropEnum.stmcalcTemperature, Pressure_psia, Density_lbmft3, 1, True, 1)
                    Case DataFluidModel.CoolProp
                        Return RefProp.GetProperty_FromPD(RefProp.DynamicPropertyEnum.Temperature, Pressure_psia, Density_lbmft3, GlobalDeclarations.PipeObj(Index).FluidComposition, 1)
                    Case DataFluidModel.XStream
                        If ComponentData.SystemData.StateModel = StateModelEnum.StateModelTable Then
                            'if the state model is tables, we need to use the compressibility factor instead
                            Dim RgTable As Double = GlobalDeclarations.PipeObj(Index).OutputRg(1)
                            ' The first guess treats Z as 1.
                            Dim TRankine As Double = Pressure_psia / (Density_lbmft3 * RgTable * GasProperties_Mod.PsiaPerBtuFt3)
                            Dim BetaSolve As Double = 0.0
                            Dim ErrorTol As Double = 0.000001
                            Dim dampening As Double = 0.5
                            Dim TRankineLastError As SolverErrorEnum = SolveMod.SolverError

                            ' If all 100 passes miss the tolerance, the error state from entry
                            ' is restored and a PropertyModelException is thrown instead of
                            ' returning a temperature.
                            For x As Integer = 1 To 100
                                SolveMod.SolverError = SolverErrorEnum.NO_ERRORS 'make sure we start fresh
                                ' Fixed-point solve of T = P / (rho * Rg * Z(T) *
                                ' PsiaPerBtuFt3), with the previous T fed into Z. Each pass
                                ' clears the solver error first, so a flag left by an earlier pass
                                ' or call is not read as this pass failing.
                                BetaSolve = Pressure_psia / (Density_lbmft3 * RgTable * SOLVMOD2.Z(Convert.ToInt16(Index), Pressure_psia, TRankine, 1) * GasProperties_Mod.PsiaPerBtuFt3)
                                If FatalSolverErrorExists() Then
                                    ' A fatal error from the Z lookup is handled by doubling the
                                    ' guess and retrying, so recovery only ever moves T upward.
                                    TRankine = TRankine * 2
                                Else
                                    ' This is a relative test. At 500 R, a pass is accepted once
                                    ' the new value is within 0.0005 R of the guess.
                                    If Math.Abs((BetaSolve - TRankine) / TRankine) < ErrorTol Then
                                        ' The error state from entry is restored, so a successful
                                        ' table solve leaves the caller's solver error as it found
                                        ' it.
                                        SolveMod.SolverError = TRankineLastError 'reset the beginning error, so as not to corrupt any current solve that is actually flagged with an error
                                        Return BetaSolve
                                    Else
                                        ' An even blend of the old guess and the new value damps
                                        ' the substitution. For example, a guess of 500 R and a
                                        ' new value of 520 R give 510 R for the next pass.
                                        TRankine = dampening * TRankine + (1 - dampening) * BetaSolve
                                    End If
                                End If
                            Next
                            SolveMod.SolverError = TRankineLastError
                            Throw New PropertyModelException("Property Temperature Failure")

                        Else
                            ' Non-table XStream models go through the equation-of-state inversion
                            ' below, which returns -1 for models it does not handle.
                            Return Temperature_From_PressureDensity_Arrow(Pressure_psia, Density_lbmft3)
                        End If

                End Select
            End If
        Catch ex As Exception
            Throw New PropertyModelException("Property Temperature Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalError As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("Temperature Lookup Failed with pressure of {0} and density of {1} and enthalpy of {2}", Pressure_psia, Density_lbmft3, Enthalpy_BtuPerLbm), -1, -1, True, False)
                Throw New PropertyModelException("Property Temperature Failure" & originalError)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Calculates the temperature as a saturated value based on the static pressure
    ''' </summary>
    ''' <param name="PStat">Static Pressure, psia</param>
    ''' <returns>Temperature as a saturated value, Fahrenheit</returns>
    ''' <remarks></remarks>
    Friend Function XStream_Temperature_Saturation(ByVal PStat As Double) As Double
        Dim Index As Integer = 1
        Dim ChempakError As Integer
        Dim Result As Double

        Try

            Select Case ComponentData.SystemData.DatabaseSource
                Case DataFluidModel.AFT
                    Result = Chempak.AFTGetChempakPropertyPT(1, PStat, 0, -1, ChempakError, 0, True, 1)
                    ' A Chempak error is not thrown. The solver error is cleared and 0 is
                    ' returned, so callers must read 0 as no saturation temperature.
                    If ChempakError > 0 Then
                        SolveMod.SolverError = SolverErrorEnum.NO_ERRORS
                        Return 0.0
                    End If
                    Return Result
                Case DataFluidModel.Refprop
                    Result = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcSaturatedVapor, stmcalcPropEnum.stmcalcTemperature, PStat, 0, -1, True, 1)
                    ' A result at or below 0 is returned as 0 with the solver error cleared.
                    If Result <= 0 Then
                        Result = 0.0
                        SolveMod.SolverError = SolverErrorEnum.NO_ERRORS
                    End If
                    Return Result
                Case DataFluidModel.CoolProp
                    Return RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.SaturationTemperature, PStat, 0, GlobalDeclarations.PipeObj(Index).FluidComposition, 1, False, False, "")
                Case DataFluidModel.XStream
                    Return SOLVMOD2.GetSaturationTemperatureAFTFluid(PStat) 'done this way because it uses the "proper" composition as determined by the fluid loader rather than the pipe
            End Select

        Catch ex As Exception
            Throw New PropertyModelException("Property TempSaturation Failure", ex)
        Finally

            If FatalSolverErrorExists() Then
                Dim originalMessage As String = SolverError.ToString()
                SolverError = SolverErrorEnum.NO_ERRORS
                ComponentData.GasTranSettings.GasTranDebug_AddMessage(String.Format("TempSaturation Lookup Failed with pressure of {0}", PStat), -1, -1, True, False)
                Throw New PropertyModelException("Property TempSaturation Failure" & originalMessage)
            End If

        End Try
    End Function


    ''' <summary>
    ''' Calculates the saturation pressure at the given static temperature
    ''' </summary>
    ''' <param name="TStat">Static Temperature, Fahrenheit</param>
    ''' <returns>Pressure, psia</returns>
    ''' <remarks></remarks>
    Friend Function XStream_Pressure_Saturation(ByVal TStat As Double) As Double
        Dim Index As Integer = 1
        'this is a function for mass flow, phase change is never considered in gastran except for when filling a pipe

        'changed to the Chempak saturation routine.
        'The add-in had major flaws in its saturation routine.  For TP points in the <0% to 10%  range and 90% to >100% ranges it would throw out
        'an invalid input error.  Chempak can handle points outside those ranges (and it also has significant precision problems at those points)
        Dim ChempakError As Integer
        Dim X As Double

        ' There is no Try or Finally here, so library failures propagate unwrapped and the fatal
        ' solver error is not checked. A source that matches no case returns 0.
        Select Case ComponentData.SystemData.DatabaseSource
            Case DataFluidModel.AFT
                X = Chempak.AFTGetChempakPropertyPT(0, 0, TStat, -1, ChempakError, 0, True, 1)
                ' A Chempak error gives 0 psia rather than an exception.
                If ChempakError > 0 Then
                    'return really low pressure
                    Return 0.0
                End If
                Return X

            Case DataFluidModel.Refprop
                X = SteamCalcProp(stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcSaturatedVapor, stmcalcPropEnum.stmcalcPressure, TStat, 0, -1, True, 1)
                Return X
            Case DataFluidModel.CoolProp
                Return RefProp.GetVaporPressure_FromT(TStat, GlobalDeclarations.PipeObj(Index).FluidComposition)
            Case DataFluidModel.XStream
                ' Every temperature gets a fixed 10000 psia here, not a computed value.
                Return 10000 'high pressure warning

        End Select

    End Function


    ''' <summary>
    ''' Returns the temperature as a function of static pressure and density in the XStream NewTab using PropertyDataType for the working fluid
    ''' </summary>
    ''' <param name="StaticPressure">Static Pressure, psia</param>
    ''' <param name="StaticDensity">Static Density, lbm/ft3</param>
    ''' <returns>Temperature, F</returns>
    ''' <remarks>Right now this barely solves for anything other than AFT full library
    ''' Because it doesn't handle the superheated/dome/subcooled distinction to
    ''' nail down the root balance change over like XStream we must make sure to
    ''' get the initial direction correct.  XStream performs multiple solutions to ensure this.
    ''' This routine would only work for AFT in its traditional "single" fluid mode.
    ''' This routine will implement and converge to 100%, but if near the dome or near saturated it may converge for the wrong value
    ''' when the correct value is the saturated branch</remarks>
    Friend Function Temperature_From_PressureDensity_Arrow(ByVal StaticPressure As Double, _
                                            ByVal StaticDensity As Double) As Double

        Dim OldTemp As Double
        Dim NewTemp As Double
        Dim ReducedPressure As Double
        Dim ReducedTemperature As Double


        ' -1 with an assert marks a call for the wrong source. It can never be a real absolute
        ' temperature, so callers can test for it.
        If ComponentData.SystemData.DatabaseSource <> DataFluidModel.XStream Then
            Debug.Assert(False)
            Return -1
        End If

        If ComponentData.SystemData.StateModel = StateModelEnum.StateModelTable Then
            Debug.Assert(False)
            'pressure density table is dual domain - this code cannot find which root to select
            'either use beta directly or XStream domain point
            Return -1
        End If

        Dim PsfC As Double = StaticPressure / 0.0069444438888889 '(psf)
        Dim Pipe As Integer = 1 '(-) use pipe 1 for everything
        Dim RgfC As Double = GlobalDeclarations.PipeObj(Pipe).OutputRg(1) / 0.00128506746 '(ft2/Sec2R)
        Dim SPsfC As Double = PsfC / (StaticDensity * RgfC)  '(R) guess at temperature with the AFT Zfactor = 1

        'in AFT we know that Zfc only has LocalDensityInverse and LocalTemperaturefC as the only U terms, everything else has been constrained
        'per the explanation in the green book.

        Dim LocalEpsilonError As Double = 0.000001
        Dim Fluid As Integer = 1
        Dim LocalTemperaturefC As Double
        Dim LocalPressurefC As Double
        Dim LocalDensityInverse As Double

        LocalTemperaturefC = Tc_Prop(Fluid)
        LocalPressurefC = Pc_Prop(Fluid) / 0.0069444438888889
        LocalDensityInverse = 1 / StaticDensity

        Dim Accepted_Z As Boolean = False

        OldTemp = SPsfC

        Select Case ComponentData.SystemData.StateModel
            Case StateModelEnum.StateModelIdealGas ' ideal gas is one of the few equations solvable using successive substitution 
                Return SPsfC

            Case StateModelEnum.StateModelThreeParameter
                Dim B0 As Double
                Dim B1 As Double
                Dim PressureRatio As Double

                ' Virial model Z = 1 + (B0 + omega*B1) * Pr/Tr, solved as T = T_ideal / Z by
                ' substitution. For example, Tr 2 and Pr 1 give B0 = -0.0562 and B1 = 0.1296. With
                ' omega 0, Z = 0.972.
                ReducedPressure = PsfC / LocalPressurefC

                For count = 1 To 1000
                    ReducedTemperature = OldTemp / LocalTemperaturefC
                    PressureRatio = ReducedPressure / ReducedTemperature
                    B0 = 0.083 - 0.422 * Math.Pow(ReducedTemperature, -1.6)
                    B1 = 0.139 - 0.172 * Math.Pow(ReducedTemperature, -4.2)
                    NewTemp = SPsfC / (1 + B0 * PressureRatio + ComponentData.SystemData.ProjectFluid(Fluid).AcentricFactor * B1 * PressureRatio)

                    ' Absolute tolerance of 1e-6 R, with up to 1000 passes here and 100 for the
                    ' cubic models.
                    If (Math.Abs(NewTemp - OldTemp) < LocalEpsilonError) Then
                        Return NewTemp
                    Else
                        OldTemp = NewTemp
                    End If
                Next

            Case StateModelEnum.StateModelRedlichKwong, StateModelEnum.StateModelSoave_RedlichKwong, StateModelEnum.StateModelPengRobinson

                ' Everything except alpha is computed once, because only alpha depends on T. The
                ' loop solves P = RT/(v-b) - alpha*a/((v+eps*b)(v+sigma*b)) for T as (v-b)P/R +
                ' alpha*a(v-b)/((v+eps*b)(v+sigma*b))/R, with gc factors keeping the units
                ' consistent.
                Dim BCoefCInSI As Double = CubicEOS_Psi * (RgfC ^ 2) * (LocalTemperaturefC ^ 2) / LocalPressurefC * 32.17404

                Dim BetaCompC As Double = CubicEOS_Omega * RgfC * LocalTemperaturefC / LocalPressurefC
                Dim MinusPlusBetacompC As Double = PsfC * (LocalDensityInverse - BetaCompC) / RgfC
                Dim ErrFC As Double = BCoefCInSI * (LocalDensityInverse - BetaCompC) / (LocalDensityInverse + CubicEOS_Epsilon * BetaCompC) / (LocalDensityInverse + CubicEOS_Sigma * BetaCompC) / RgfC / 32.17404

                Dim Alpha_Prop As Double

                For count = 1 To 100
                    ReducedTemperature = OldTemp / LocalTemperaturefC
                    Select Case ComponentData.SystemData.StateModel
                        Case StateModelEnum.StateModelRedlichKwong
                            'this is applying a different Alpha for Redlich
                            Alpha_Prop = 1 / Math.Sqrt(ReducedTemperature)
                        Case StateModelEnum.StateModelSoave_RedlichKwong, StateModelEnum.StateModelPengRobinson
                            ' Soave and Peng-Robinson use alpha = (1 + m(1 - sqrt(Tr)))^2, which
                            ' equals 1 at Tr = 1.
                            Alpha_Prop = Math.Pow((1 + CubicEOS_mFactor * (1 - Math.Pow(ReducedTemperature, 0.5))), 2)
                        Case Else
                            Debug.Assert(False) 'should never reach this point

                    End Select

                    NewTemp = MinusPlusBetacompC + Alpha_Prop * ErrFC

                    If (Math.Abs(NewTemp - OldTemp) < LocalEpsilonError) Then
                        Return NewTemp
                    Else
                        OldTemp = NewTemp
                    End If

                Next

            Case Else
                'need to write rest of the model
                Debug.Assert(False)
                Return -1
        End Select


        ' Accepted_Z is never set True. Any model that leaves the Select without returning,
        ' including loops that run out of passes, sets REDLICHKWONG_ERROR and returns Nothing,
        ' which is 0 for a Double.
        If Accepted_Z = False Then
            Debug.Assert(False)
            SolveMod.SolverError = SolverErrorEnum.REDLICHKWONG_ERROR
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Stagnation Pressure From Static Pressure, psia
    ''' </summary>
    ''' <param name="StaticPressure">psia</param>
    ''' <param name="MachNumber">ratio</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StagPressure_From_StaticPressure_Isentropic(ByVal StaticPressure As Double, ByVal MachNumber As Double, ByVal Gamma As Double) As Double

        ' P0 = P(1 + (gamma-1)M^2/2)^(gamma/(gamma-1)). Gamma 1.4 and M 1 give 1.2^3.5 = 1.893 P.
        ' Gamma must not be 1, or the exponent divides by zero.
        Return StaticPressure * Math.Pow((1 + ((Gamma - 1) * (MachNumber ^ 2) / 2)), (Gamma / (Gamma - 1)))

    End Function

    ''' <summary>
    ''' Static Pressure from stagnation pressure, psia
    ''' </summary>
    ''' <param name="StagnationPressure">psia</param>
    ''' <param name="MachNumber">ratio</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StaticPressure_From_StagPressure_Isentropic(ByVal StagnationPressure As Double, ByVal MachNumber As Double, ByVal Gamma As Double) As Double

        ' This is the inverse of the stagnation relation. Gamma 1.4 and M 1 give 0.528 P0.
        Return StagnationPressure / Math.Pow((1 + ((Gamma - 1) * (MachNumber ^ 2) / 2)), (Gamma / (Gamma - 1)))

    End Function

    ''' <summary>
    ''' Stagnation density From static density, lbm/ft^3
    ''' </summary>
    ''' <param name="StaticDensity">lbm/ft^3</param>
    ''' <param name="MachNumber">ratio</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StagDensity_From_StaticDensity_Isentropic(ByVal StaticDensity As Double, ByVal MachNumber As Double, ByVal Gamma As Double) As Double

        ' Density uses the exponent 1/(gamma-1). Gamma 1.4 and M 1 give 1.2^2.5 = 1.577 rho.
        Return StaticDensity * Math.Pow((1 + ((Gamma - 1) * (MachNumber ^ 2) / 2)), (1 / (Gamma - 1)))

    End Function

    ''' <summary>
    ''' Static density from stagnation density, lbm/ft^3
    ''' </summary>
    ''' <param name="StagnationDensity">lbm/ft^3</param>
    ''' <param name="MachNumber">ratio</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StaticDensity_From_StagDensity_Isentropic(ByVal StagnationDensity As Double, ByVal MachNumber As Double, ByVal Gamma As Double) As Double

        ' Gamma 1.4 and M 1 give 0.634 times the stagnation density.
        Return StagnationDensity / Math.Pow((1 + ((Gamma - 1) * (MachNumber ^ 2) / 2)), 1 / (Gamma - 1))

    End Function

    ''' <summary>
    ''' Stagnation temperature From static temperature, R
    ''' </summary>
    ''' <param name="StaticTemperature">R</param>
    ''' <param name="MachNumber">ratio</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StagTemp_From_StaticTemp_Isentropic(ByVal StaticTemperature As Double, ByVal MachNumber As Double, ByVal Gamma As Double) As Double

        ' Gamma 1.4 and M 1 give 1.2 T. This relation has no exponent, so gamma 1 gives T0 = T.
        Return StaticTemperature * (1 + ((Gamma - 1) * (MachNumber ^ 2) / 2))

    End Function

    ''' <summary>
    ''' Static temperature from stagnation temperature, R
    ''' </summary>
    ''' <param name="StagnationTemperature">R</param>
    ''' <param name="MachNumber">ratio</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StaticTemp_From_StagTemp_Isentropic(ByVal StagnationTemperature As Double, ByVal MachNumber As Double, ByVal Gamma As Double) As Double

        ' Gamma 1.4 and M 1 give 0.833 T0.
        Return StagnationTemperature / (1 + ((Gamma - 1) * (MachNumber ^ 2) / 2))

    End Function

    ''' <summary>
    ''' Stagnation enthalpy from static enthalpy, BTU lbm
    ''' </summary>
    ''' <param name="StaticEnthalpy">BTU/lbm</param>
    ''' <param name="Velocity">fps</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StagEnthalpy_From_StaticEnthalpy(ByVal StaticEnthalpy As Double, ByVal Velocity As Double) As Double

        'multiply velocity*velocity by 1/(2*gc*J) as a collapsed term

        Return StaticEnthalpy + 1.997056415669279E-05 * (Velocity ^ 2)

    End Function

    ''' <summary>
    ''' static enthalpy from stagnation enthalpy, BTU/lbm
    ''' </summary>
    ''' <param name="StagnationEnthalpy">BTU/lbm</param>
    ''' <param name="Velocity">fps</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StaticEnthalpy_From_StagEnthalpy(ByVal StagnationEnthalpy As Double, ByVal Velocity As Double) As Double

        'multiply velocity*velocity by 1/(2*gc*J) as a collapsed term

        Return StagnationEnthalpy - 1.997056415669279E-05 * (Velocity ^ 2)

    End Function

    ''' <summary>
    ''' Mach calculation From static pressure and stagnation pressure, ratio
    ''' </summary>
    ''' <param name="StaticPressure">psia</param>
    ''' <param name="StagnationPressure">psia</param>
    ''' <param name="Gamma">ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Mach_From_PressureRatio_Isentropic(ByVal StaticPressure As Double, ByVal StagnationPressure As Double, ByVal Gamma As Double) As Double
        ' This inverts the stagnation pressure relation. A ratio of 1.893 with gamma 1.4 gives M =
        ' 1. A stagnation pressure below static makes the root argument negative and the result
        ' NaN.
        Return Math.Sqrt((2 / (Gamma - 1)) * (((StagnationPressure / StaticPressure) ^ ((Gamma - 1) / Gamma)) - 1))
    End Function

    ''' <summary>
    ''' Each input line is "pressure,density". Each output line holds pressure, density, enthalpy,
    ''' temperature, sonic speed, beta, gamma and Cp, separated by commas, all computed with the
    ''' current DatabaseSource. All rows stay in memory until the input ends.
    ''' </summary>
    Friend Sub DebugPropsFromFile()
        'be nicer to make this file entered from the menu page

        Dim PropFile As New StreamReader("C:\Users\jdoe\Desktop\AFT Stuff\Properties.txt")
        Dim currentline(2) As String
        Dim output As New List(Of List(Of Double))
        Try

            Do
                Dim PropertiesForThisPoint As New List(Of Double)
                'reading in file
                currentline(0) = PropFile.ReadLine
                ' ReadLine returns Nothing at end of file, which ends the loop.
                If currentline(0) Is Nothing Then Exit Do

                'breaking file down
                currentline = currentline(0).Split(","c)

                'setting variables for this file
                Dim Pstat As Double = System.Convert.ToDouble(currentline(0))
                Dim Dens As Double = System.Convert.ToDouble(currentline(1))

                'calculating property verification
                Dim Enthalpy As Double = XStream_Enthalpy_Static(Pstat, Dens)
                Dim Temperature As Double = XStream_Temp_Static(Pstat, Dens)
                Dim SonicVel As Double = XStream_SonicVelocity(Pstat, Dens)
                Dim Beta As Double = XStream_Beta(Pstat, Dens)
                Dim Gamma As Double = XStream_Gamma(Pstat, Dens)
                Dim Cp As Double = XStream_Cp_SpecificHeat(Pstat, Dens)

                'building the output
                PropertiesForThisPoint.Add(Pstat)
                PropertiesForThisPoint.Add(Dens)
                PropertiesForThisPoint.Add(Enthalpy)
                PropertiesForThisPoint.Add(Temperature)
                PropertiesForThisPoint.Add(SonicVel)
                PropertiesForThisPoint.Add(Beta)
                PropertiesForThisPoint.Add(Gamma)
                PropertiesForThisPoint.Add(Cp)
                output.Add(PropertiesForThisPoint)

            Loop

        Finally
            PropFile.Close()
        End Try

        Dim WriteOutput As New StreamWriter("C:\Users\jdoe\Desktop\AFT Stuff\PropertiesOut.txt")

        Dim TextOutputString As String
        Try

            For Each outputFromFile In output
                TextOutputString = String.Join(",", outputFromFile)
                WriteOutput.WriteLine(TextOutputString)
            Next

        Finally
            'close
            WriteOutput.Close()
        End Try
    End Sub

#End Region 'Defintions-Functions

End Module
