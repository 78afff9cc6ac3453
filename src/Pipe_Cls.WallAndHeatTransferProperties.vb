' Pipe_Cls keeps a pipe's wall, heat-transfer, pressure and fluid-property state, checks its
' material/size/type dimensions, and manages its fitting losses. Setters that change a stored
' input also refresh the values derived from it. Wall and elastic inputs call UpdateWavespeed, and
' wavespeed inputs call UpdateImpedance. Ambient temperature, model and U inputs refresh cached
' Rankine, flux, rate and coefficient values, using -1 to mean "not available". The density setter
' refreshes HToP, a downstream pump and the NSL resistance curve. Each loss-editing method changes
' mvarAddLossObj, then rebuilds mvarPipeLossString and calls UpdateAdditionalLossK.
#Region "Imports"
Imports System.Math
#End Region

Partial Friend Class Pipe_Cls

    ''ADD LOSS CLASS
    '-----------------
    Private mvarAddLossObj As PipeFittingLoss

    'Heat Transfer properties
    ''HT OBJECT
    '-----------------
    Private mvarHTObj As HeatTransferClass

    'Steel and Concrete properties

    'DEFINED PIPE PROPERTIES

    'Heat Transfer properties

    'Wall properties for baseline solution (pipes)

    'Wall properties for surge analyses

    'Overall heat transfer coefficient

    'HT geometry 

    'DEFINED PIPE PROPERTIES

    'STATES-CURR ITERATION

    'RasterDB

    'SWAP

    Friend ReadOnly Property PointEnd() As System.Drawing.PointF
        Get
            ' Any failure reading the drawn link, such as a missing or non-stroke link, jumps past
            ' the assignment, so the property returns the default PointF of (0, 0).
            On Error GoTo PointUnavailable
            ' The last point of the stroke is at index PointsCount - 1, so a link with four points
            ' returns GetPoint(3).
            PointEnd = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke).GetPoint(CType(mGoPipe.RealLink, Northwoods.Go.GoStroke).PointsCount - 1)
PointUnavailable:
        End Get
    End Property
    ''' <summary>
    ''' Returns the first point (index 0) of the drawn link, with the same (0, 0) fallback on error
    ''' as PointEnd.
    ''' </summary>
    Friend ReadOnly Property PointStart() As System.Drawing.PointF
        Get
            On Error GoTo PointUnavailable
            PointStart = CType(mGoPipe.RealLink, Northwoods.Go.GoStroke).GetPoint(0)
PointUnavailable:
        End Get
    End Property

    'HT PROPERTIES
    ''HT RESISTANCES
    Friend Property HTResistance(Index As Integer) As HeatTransferResistance
        Get
            ' An index outside the resistance array lands on the label and returns Nothing instead
            ' of raising an error.
            On Error GoTo HTRError
            HTResistance = mvarHTResistance(Index)
            Exit Property
HTRError:
        End Get
        Set(value As HeatTransferResistance)
            On Error GoTo HTRError
            ' The slot is cleared before the new object is stored, so the old reference is
            ' released even if the assignment below fails.
            mvarHTResistance(Index) = Nothing
            mvarHTResistance(Index) = value
            ' Only slots 1 and 6 trigger a coefficient refresh; U_Units reads slot 1 as the
            ' internal convection coefficient and slot 6 as the ambient one.
            Select Case Index
                Case 1
                    Call UpdateConvCoefficients(Index)
                Case 6
                    Call UpdateConvCoefficients(Index)
            End Select
HTRError:
        End Set
    End Property

    ''' <summary>
    ''' SectionNumber -1 (the default) asks for the whole-pipe average; a section number of 0 or
    ''' more asks for a value at that section along the pipe.
    ''' </summary>
    Friend ReadOnly Property OutputPipePressureAverage(Optional ByVal SectionNumber As Integer = -1) As Double
        Get
            Dim Yint As Double

            ' A zero sum of inlet and outlet pressures is taken to mean the pipe has no solved
            ' pressures yet, so the estimate comes from the junctions or the fluid instead.
            If (mvarPipePressureInlet + mvarPipePressureOutlet) <> 0 Then
                If SectionNumber >= 0 Then
                    ' The section number is placed on a scale from 0 to twice the section count,
                    ' with the inlet pressure at 0 and the outlet pressure at the top; with 5
                    ' sections the scale runs 0 to 10.
                    Yint = Interpolate_Y_Variant(SectionNumber, 0, 2 * mvarPipeWallHT.NumSections, mvarPipePressureInlet, mvarPipePressureOutlet)
                    OutputPipePressureAverage = Yint
                Else
                    ' Plain midpoint: an inlet of 100 and an outlet of 80 give 90.
                    OutputPipePressureAverage = (mvarPipePressureInlet + mvarPipePressureOutlet) / 2
                End If
            Else
                'Compute from upstream and downstream pressures
                If UpstreamJctIndex > 0 And DownstreamJctIndex > 0 Then
                    ' Both end junctions exist, so their stagnation pressures are averaged
                    ' instead.
                    OutputPipePressureAverage = (JctObj(UpstreamJctIndex).OutputPressureStag + JctObj(DownstreamJctIndex).OutputPressureStag) / 2
                    ' A zero or negative junction average is not used; it is replaced by a fixed
                    ' or fluid-based value below.
                    If OutputPipePressureAverage <= 0 Then
                        ' Only FluidGroup 0 uses the user's fluid pressure; any other group falls
                        ' back to 14.7 directly.
                        If FluidGroup <> 0 Then
                            OutputPipePressureAverage = 14.7
                        Else
                            If UnitsExist(FluidPressureUnits) Then
                                'Convert to absolute pressure because we will be looking for the saturation temperature from a table of absolute pressures
                                OutputPipePressureAverage = ConvertPressure(FluidPressure, FluidPressureUnits, "psia", -1S)
                            Else
                                OutputPipePressureAverage = 14.7
                            End If
                        End If
                    End If
                Else
                    'Estimate pipe pressure
                    If FluidGroup <> 0 Then
                        OutputPipePressureAverage = 14.7
                    Else
                        If UnitsExist(FluidPressureUnits) Then
                            'Convert to absolute pressure because we will be looking for the saturation temperature from a table of absolute pressures
                            OutputPipePressureAverage = ConvertPressure(FluidPressure, FluidPressureUnits, "psia", -1S)
                        Else
                            OutputPipePressureAverage = 14.7
                        End If
                    End If
                End If

            End If

        End Get
    End Property

    ''' <summary>
    ''' Location 1 returns the starting elevation and 2 the end elevation of the last length
    ''' segment; any other value, or an indexing error, returns 0.
    ''' </summary>
    Friend ReadOnly Property PipeElevationFeet(Location As Integer) As Single
        Get
            On Error GoTo PipeElevError
            Select Case Location
                Case 1
                    PipeElevationFeet = mvarBeginElevationFeet
                Case 2
                    ' The end elevation is read from the last length segment, so
                    ' mvarNumLengthSegments must already index a filled entry.
                    PipeElevationFeet = mvarLengthSegmentEndElevFeet(mvarNumLengthSegments)
            End Select
PipeElevError:
        End Get
    End Property

    ''' <summary>
    ''' Write-only store of a wall conductivity constant; no recalculation follows, so dependent
    ''' heat-transfer values are not refreshed here.
    ''' </summary>
    Friend WriteOnly Property WallConductivityConstantData(Index As Integer) As Single

        Set(value As Single)
            mvarWallConductivityConstantData(Index) = value
        End Set

    End Property
    Friend WriteOnly Property WallDensityConstantData(Index As Integer) As Single

        Set(value As Single)
            mvarWallDensityConstantData(Index) = value
        End Set

    End Property
    Friend WriteOnly Property WallSpecificHeatConstantData(Index As Integer) As Single
        Set(value As Single)
            mvarWallSpecificHeatConstantData(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Wall thickness feeds the wavespeed, which in turn feeds the impedance through the Wavespeed
    ''' setter chain.
    ''' </summary>
    Friend Property WallThickness As Single
        Get
            WallThickness = mvarWallThickness
        End Get
        Set(value As Single)
            ' Writing the same value again does nothing, so repeated loads do not recompute the
            ' wavespeed.
            If mvarWallThickness <> value Then
                mvarWallThickness = value
                ' Without known thickness units the value is stored but the wavespeed is left as
                ' it was; setting WallThicknessUnits later triggers the recompute.
                If UnitsExist(mvarWallThicknessUnits) = True Then Call UpdateWavespeed()
            End If
        End Set
    End Property

    Friend Property WallThicknessUnits As String
        Get
            WallThicknessUnits = mvarWallThicknessUnits
        End Get
        Set(value As String)
            If mvarWallThicknessUnits <> value Then
                mvarWallThicknessUnits = value
                If UnitsExist(mvarWallThicknessUnits) = True Then Call UpdateWavespeed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as WallThickness: a changed value recomputes the wavespeed only once its units
    ''' are known.
    ''' </summary>
    Friend Property ModulusElasticity As Single
        Get
            ModulusElasticity = mvarModulusElasticity
        End Get
        Set(value As Single)
            If mvarModulusElasticity <> value Then
                mvarModulusElasticity = value
                If UnitsExist(mvarModulusElasticityUnits) = True Then Call UpdateWavespeed()
            End If
        End Set
    End Property

    Friend Property ModulusElasticityUnits As String
        Get
            ModulusElasticityUnits = mvarModulusElasticityUnits
        End Get
        Set(value As String)
            If mvarModulusElasticityUnits <> value Then
                mvarModulusElasticityUnits = value
                If UnitsExist(mvarModulusElasticityUnits) = True Then Call UpdateWavespeed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Poisson's ratio, restraint type, restraint value and the buried-pipe percentage have no
    ''' units, so a change always recomputes the wavespeed.
    ''' </summary>
    Friend Property PoissonRatio As Single
        Get
            PoissonRatio = mvarPoissonRatio
        End Get
        Set(value As Single)
            If mvarPoissonRatio <> value Then
                mvarPoissonRatio = value
                Call UpdateWavespeed()
            End If
        End Set
    End Property

    Friend Property RestraintType As Integer
        Get
            RestraintType = mvarRestraintType
        End Get
        Set(value As Integer)
            If mvarRestraintType <> value Then
                mvarRestraintType = value
                Call UpdateWavespeed()
            End If
        End Set
    End Property

    Friend Property RestraintValue As Single
        Get
            RestraintValue = mvarRestraintValue
        End Get
        Set(value As Single)
            If mvarRestraintValue <> value Then
                mvarRestraintValue = value
                Call UpdateWavespeed()
            End If
        End Set
    End Property

    Friend Property RockSoilRigidity As Single
        Get
            RockSoilRigidity = mvarRockSoilRigidity
        End Get
        Set(value As Single)
            If mvarRockSoilRigidity <> value Then
                mvarRockSoilRigidity = value
                If UnitsExist(mvarRockSoilRigidityUnits) = True Then Call UpdateWavespeed()
            End If
        End Set
    End Property

    Friend Property RockSoilRigidityUnits As String
        Get
            RockSoilRigidityUnits = mvarRockSoilRigidityUnits
        End Get
        Set(value As String)
            If mvarRockSoilRigidityUnits <> value Then
                mvarRockSoilRigidityUnits = value
                If UnitsExist(mvarRockSoilRigidityUnits) = True Then Call UpdateWavespeed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The percentage is stored as given; its effect on the wavespeed is applied inside
    ''' UpdateWavespeed.
    ''' </summary>
    Friend Property BuriedPipePercentWavespeedIncreased As Single
        Get
            BuriedPipePercentWavespeedIncreased = mvarBuriedPipePercentWavespeedIncreased
        End Get
        Set(value As Single)
            If mvarBuriedPipePercentWavespeedIncreased <> value Then
                mvarBuriedPipePercentWavespeedIncreased = value
                Call UpdateWavespeed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' A changed wavespeed or wavespeed unit recomputes the impedance, with no units check here.
    ''' </summary>
    Friend Property Wavespeed As Single
        Get
            Wavespeed = mvarWavespeed
        End Get
        Set(value As Single)
            If mvarWavespeed <> value Then
                mvarWavespeed = value
                Call UpdateImpedance()
            End If
        End Set
    End Property

    Friend Property WavespeedUnits As String
        Get
            WavespeedUnits = mvarWavespeedUnits
        End Get
        Set(value As String)
            If mvarWavespeedUnits <> value Then
                mvarWavespeedUnits = value
                Call UpdateImpedance()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three index properties store per-slot selections for wall conductivity, density and
    ''' specific heat with no side effects.
    ''' </summary>
    Friend Property WallConductivityIndex(Index As Integer) As Integer
        Get
            WallConductivityIndex = mvarWallConductivityIndex(Index)
        End Get
        Set(value As Integer)
            mvarWallConductivityIndex(Index) = value
        End Set
    End Property
    Friend Property WallDensityIndex(Index As Integer) As Integer
        Get
            WallDensityIndex = mvarWallDensityIndex(Index)
        End Get
        Set(value As Integer)
            mvarWallDensityIndex(Index) = value
        End Set
    End Property
    Friend Property WallSpecificHeatIndex(Index As Integer) As Integer
        Get
            WallSpecificHeatIndex = mvarWallSpecificHeatIndex(Index)
        End Get
        Set(value As Integer)
            mvarWallSpecificHeatIndex(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Both the ambient temperature and its units setters rebuild the same two cached Rankine
    ''' values, so they can be set in either order.
    ''' </summary>
    Friend Property AmbientTemperature As Single
        Get
            AmbientTemperature = mvarAmbientTemperature
        End Get
        Set(value As Single)
            mvarAmbientTemperature = value
            ' -1 marks the isothermal temperature as unset; it stays -1 unless the units are known
            ' and the model is isothermal.
            mvarIsothermalTemperatureDegR = -1
            If UnitsExist(mvarAmbientTemperatureUnits) = True Then
                ' The empty target unit in ConvertTemperature yields the Rankine value stored in
                ' the DegR field; if the units are unknown, the previous DegR value is kept.
                mvarAmbientTemperatureDegR = ConvertTemperature(mvarAmbientTemperature, mvarAmbientTemperatureUnits, "")
                ' Only the isothermal model uses the ambient temperature as a fixed fluid
                ' temperature.
                If mvarHeatTransferModel = HT.Isothermal Then mvarIsothermalTemperatureDegR = mvarAmbientTemperatureDegR
            End If
        End Set
    End Property

    Friend Property AmbientTemperatureUnits As String
        Get
            AmbientTemperatureUnits = mvarAmbientTemperatureUnits
        End Get
        Set(value As String)
            mvarAmbientTemperatureUnits = value
            mvarIsothermalTemperatureDegR = -1
            If UnitsExist(mvarAmbientTemperatureUnits) = True Then
                mvarAmbientTemperatureDegR = ConvertTemperature(mvarAmbientTemperature, mvarAmbientTemperatureUnits, "")
                If mvarHeatTransferModel = HT.Isothermal Then mvarIsothermalTemperatureDegR = mvarAmbientTemperatureDegR
            End If
        End Set
    End Property

    ''' <summary>
    ''' The model setter recomputes the isothermal temperature itself, so the model may be set
    ''' before or after the ambient temperature.
    ''' </summary>
    Friend Property HeatTransferModel As HT
        Get
            HeatTransferModel = mvarHeatTransferModel
        End Get
        Set(value As HT)
            mvarHeatTransferModel = value
            ' Both conditions are evaluated, so unknown units with the isothermal model still give
            ' -1.
            If mvarHeatTransferModel = HT.Isothermal And UnitsExist(mvarAmbientTemperatureUnits) = True Then
                mvarIsothermalTemperatureDegR = ConvertTemperature(mvarAmbientTemperature, mvarAmbientTemperatureUnits, "")
            Else
                mvarIsothermalTemperatureDegR = -1
            End If
        End Set
    End Property

    Friend Property HeatFluxWithConvection As Single

        Get
            HeatFluxWithConvection = mvarHeatFluxWithConvection
        End Get
        Set(value As Single)
            mvarHeatFluxWithConvection = value
            ' This stays 0 unless the units are known and the model is a heat-flux-with-convection
            ' model or the heat trace (its flux). Set the model before this value or its units.
            mvarPipeHeatFluxWithConvection = 0
            If UnitsExist(mvarHeatFluxWithConvectionUnits) = True Then
                Select Case HeatTransferModel
                    Case HT.HeatFluxWithConvection, HT.HeatFluxWithConvection_Variable, HT.Convection_HeatTrace
                        ' The per-second area conversion is multiplied by 3600 seconds per hour; a
                        ' value of 2 with a factor of 1 stores 7200.
                        mvarPipeHeatFluxWithConvection = mvarHeatFluxWithConvection * Convert_To_Btu_p_s_ft2(mvarHeatFluxWithConvectionUnits) * 3600.0#
                End Select
            End If
        End Set
    End Property

    Friend Property HeatFluxWithConvectionUnits As String
        Get
            HeatFluxWithConvectionUnits = mvarHeatFluxWithConvectionUnits
        End Get
        Set(value As String)
            ' Mirrors the HeatFluxWithConvection setter, so whichever of value and units is set
            ' last produces the final flux.
            mvarHeatFluxWithConvectionUnits = value
            mvarPipeHeatFluxWithConvection = 0
            If UnitsExist(mvarHeatFluxWithConvectionUnits) = True Then
                Select Case HeatTransferModel
                    Case HT.HeatFluxWithConvection, HT.HeatFluxWithConvection_Variable, HT.Convection_HeatTrace
                        mvarPipeHeatFluxWithConvection = mvarHeatFluxWithConvection * Convert_To_Btu_p_s_ft2(mvarHeatFluxWithConvectionUnits) * 3600.0#
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Location 1 reads or writes the inlet static pressure; any other number means the outlet.
    ''' </summary>
    Friend Property OutputPressureStatic(Location As Integer) As Double
        Get
            On Error GoTo OutputPressureError
            If Location = 1 Then
                OutputPressureStatic = mvarPipePressureInletStatic
            Else
                OutputPressureStatic = mvarPipePressureOutletStatic
            End If
OutputPressureError:
        End Get
        Set(value As Double)
            On Error GoTo PresError
            If Location = 1 Then
                mvarPipePressureInletStatic = value
            Else
                mvarPipePressureOutletStatic = value
            End If
PresError:
        End Set

    End Property

    ''' <summary>
    ''' Same inlet/outlet selection as OutputPressureStatic, applied to static temperatures.
    ''' </summary>
    Friend Property OutputTemperatureStatic(Location As Integer) As Double
        Get
            On Error GoTo OutputTError
            If Location = 1 Then
                OutputTemperatureStatic = mvarPipeTempInletStatic
            Else
                OutputTemperatureStatic = mvarPipeTempOutletStatic
            End If
OutputTError:
        End Get
        Set(value As Double)
            On Error GoTo OutputTError
            If Location = 1 Then
                mvarPipeTempInletStatic = value
            Else
                mvarPipeTempOutletStatic = value
            End If
OutputTError:
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Units carry most of the work here: U is a single number whose meaning depends on the
    ''' heat-transfer model, and the units decide how it is converted.
    ''' </summary>
    Friend Property U_Units As String
        Get
            U_Units = mvarU_Units
        End Get
        Set(value As String)

            mvarU_Units = value
            ' All four derived values are reset to -1 first, so a model that does not use one
            ' leaves it at -1.
            mvarAmbientConvectionCoef = -1
            mvarInternalConvectionCoefUser = -1
            mvarPipeHeatFlux = -1
            mvarPipeHeatRate = -1
            If UnitsExist(mvarU_Units) = True Then
                Select Case HeatTransferModel
                    'NO TRAP: U is a convection coefficient
                    Case HT.Convection, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                        ' In the convection models the units only scale the coefficients stored in
                        ' resistance slots 1 and 6; mvarU itself is not used.
                        Dim UConvert As Single
                        UConvert = Convert_To_Btu_p_hr_ft2_R(mvarU_Units)
                        'User-defined internal convection coefficient--NOT PIPE INSULATION 
                        If mvarHTResistance(1).Applied And mvarHTResistance(1).ConvectionCoeff > 0 Then mvarInternalConvectionCoefUser = UConvert * mvarHTResistance(1).ConvectionCoeff
                        'AMBIENT
                        If mvarHTResistance(6).Applied Then
                            'NO TRAP: Ignore conductivity attribute of user defined ambient coeff in buried pipes
                            If mvarHTResistance(6).ConductivitySourceType = 0 And _
                                HeatTransferModel <> HT.BuriedPipe Then mvarAmbientConvectionCoef = UConvert * mvarHTResistance(6).ConvectionCoeff
                        End If

                    ' In the heat-flux model U is a flux per area, stored per second; a U of 3
                    ' with a factor of 0.5 stores 1.5.
                    Case HT.HeatFlux
                        mvarPipeHeatFlux = mvarU * Convert_To_Btu_p_s_ft2(mvarU_Units)
                    ' In the fixed-heat-rate model U is a total rate, converted per second without
                    ' any area.
                    Case HT.FixedHeatRate
                        mvarPipeHeatRate = mvarU * Convert_To_Btu_p_s(mvarU_Units)
                End Select
            End If

        End Set
    End Property

    ''' <summary>
    ''' Setting U refreshes only the heat flux and heat rate; convection coefficients built from the
    ''' resistances are refreshed only by the U_Units setter.
    ''' </summary>
    Friend Property U As Single
        Get
            U = mvarU
        End Get
        Set(value As Single)
            mvarU = value
            ' Both cached values are reset to -1 so that a model switch cannot leave a stale flux
            ' or rate behind.
            mvarPipeHeatFlux = -1
            mvarPipeHeatRate = -1
            If UnitsExist(mvarU_Units) = True Then
                Select Case HeatTransferModel
                    Case HT.HeatFlux
                        mvarPipeHeatFlux = mvarU * Convert_To_Btu_p_s_ft2(mvarU_Units)
                    Case HT.FixedHeatRate
                        mvarPipeHeatRate = mvarU * Convert_To_Btu_p_s(mvarU_Units)
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the input roughness also overwrites the solver copy, so any solver-side roughness is
    ''' replaced.
    ''' </summary>
    Friend Property RoughnessDB As String
        'Only used for reducer chart label display
        Get
            RoughnessDB = mvarRoughnessDB
        End Get
        Set(value As String)
            mvarRoughnessDB = value
            ' The solver copy starts equal to the input value; other code can change it
            ' independently.
            mvarSolverRoughnessDB = mvarRoughnessDB
        End Set
    End Property

    ''' <summary>
    ''' Input and input-reduced both return the input roughness, and solver and solver-reduced both
    ''' return the solver copy; insulation does not change roughness.
    ''' </summary>
    Friend ReadOnly Property RoughnessDBSelect(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolver) As String
        'Only used for reducer chart label display
        Get
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    RoughnessDBSelect = mvarRoughnessDB
                Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                    RoughnessDBSelect = mvarSolverRoughnessDB
            End Select
        End Get
    End Property

    Friend ReadOnly Property InternalConvectionCoefUser As Single
        Get
            InternalConvectionCoefUser = mvarInternalConvectionCoefUser
        End Get
    End Property

    ''' <summary>
    ''' The default is solver-reduced, which gives the width the solver uses after any internal
    ''' insulation.
    ''' </summary>
    Friend ReadOnly Property DuctWidthFeet(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            Select Case diaChangeType
                Case diaChangeEnum.diaInput
                    DuctWidthFeet = mvarDuctWidthFeet
                Case diaChangeEnum.diaInputReduced
                    ' The input-reduced width is computed on each call from the input width, while
                    ' the solver-reduced width is read from a stored field.
                    If InternalInsulationExists Then
                        DuctWidthFeet = ReducedDuctDimensionForInternalInsulation(mvarDuctWidthFeet, False)
                    Else
                        DuctWidthFeet = mvarDuctWidthFeet
                    End If
                Case diaChangeEnum.diaSolver
                    DuctWidthFeet = mvarSolverDuctWidthFeet
                Case diaChangeEnum.diaSolverReduced
                    ' Without internal insulation both reduced variants equal their unreduced
                    ' widths.
                    If InternalInsulationExists Then
                        DuctWidthFeet = mvarSolverDuctWidthFeetReduced
                    Else
                        DuctWidthFeet = mvarSolverDuctWidthFeet
                    End If
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Height follows the same four-way selection as DuctWidthFeet.
    ''' </summary>
    Friend ReadOnly Property DuctHeightFeet(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            Select Case diaChangeType
                Case diaChangeEnum.diaInput
                    DuctHeightFeet = mvarDuctHeightFeet
                Case diaChangeEnum.diaInputReduced
                    If InternalInsulationExists Then
                        DuctHeightFeet = ReducedDuctDimensionForInternalInsulation(mvarDuctHeightFeet, False)
                    Else
                        DuctHeightFeet = mvarDuctHeightFeet
                    End If
                Case diaChangeEnum.diaSolver
                    DuctHeightFeet = mvarSolverDuctHeightFeet
                Case diaChangeEnum.diaSolverReduced
                    If InternalInsulationExists Then
                        DuctHeightFeet = mvarSolverDuctHeightFeetReduced
                    Else
                        DuctHeightFeet = mvarSolverDuctHeightFeet
                    End If
            End Select
        End Get
    End Property

    Friend Property SP_X(Index As Integer) As Single
        Get
            SP_X = mvarSP_X(Index)
        End Get
        Set(value As Single)
            mvarSP_X(Index) = value
        End Set
    End Property

    Friend Property SP_Y(Index As Integer) As Single
        Get
            SP_Y = mvarSP_Y(Index)
        End Get
        Set(value As Single)
            mvarSP_Y(Index) = value
        End Set
    End Property

    Friend ReadOnly Property HToP As Single
        Get
            HToP = mvarHToP
        End Get
    End Property

    ''' <summary>
    ''' Location 1, the default, is the inlet value; any other number is the outlet. Errors are
    ''' swallowed and a get then returns 0.
    ''' </summary>
    Friend Property vp(Optional ByVal Location As Integer = 1) As Single
        Get
            On Error GoTo vpError
            If Location = 1 Then
                vp = mvarvpInlet
            Else
                vp = mvarvpOutlet
            End If
vpError:
        End Get
        Set(value As Single)
            On Error GoTo vpsetError
            If Location = 1 Then
                mvarvpInlet = value
            Else
                mvarvpOutlet = value
            End If
vpsetError:
        End Set
    End Property

    'rho, mu PROPERTIES
    Friend Property rho As Single
        Get
            rho = mvarrho
        End Get
        Set(value As Single)
            ' J is only used inside the NSL update below.
            Dim J As CodeBase.Fluid

            ' The head ratio and pump refresh run only when the density actually changes, but the
            ' NSL refresh below runs on every set.
            If mvarrho <> value Then
                mvarrho = value
                'This only works this way if a water system
                mvarHToP = CType(mvarrho * ComponentData.SystemData.Gravity * 0.0069444438888889, Single)

                ' Only a downstream junction of type 17 gets its pump refreshed; its
                ' density-dependent values depend on this pipe's density.
                If DownstreamJctIndex > 0 Then
                    If JctObj(DownstreamJctIndex).JctType = 17 Then
                        JctObj(DownstreamJctIndex).JPump.UpdateDensityDependentValues()
                    End If
                End If

            End If

            'Update NSL resistance data if necessary
            If mvarrho > 0 And IDFeet(diaChangeEnum.diaSolverReduced) > 0 Then
                ' VariableProperties 1 and 3 use this pipe's own viscosity model and fluid; every
                ' other setting uses the system viscosity model and fluid 1.
                Select Case ComponentData.SystemData.VariableProperties
                    Case 1, 3
                        ' The NSL curve is rescaled only for viscosity model 6, and only when the
                        ' fluid has a positive scale diameter; otherwise NSLResistanceData is left
                        ' as it was.
                        If ViscosityData.zs = 6 Then
                            J = CodeBase.ComponentData.SystemData.ProjectFluid(FluidIndex)
                            If J.NSLScaleIDFeet > 0 Then _
                            Call NSLCalcScaledCurve(J.NSLScaleIDFeet, J.NSLScaleData, CType(IDFeet(diaChangeEnum.diaSolverReduced), Single), NSLResistanceData, rho)
                            J = Nothing
                        End If
                    Case Else
                        J = CodeBase.ComponentData.SystemData.ProjectFluid(1)
                        If ComponentData.SystemData.ViscosityData.zs = 6 Then
                            J = CodeBase.ComponentData.SystemData.ProjectFluid(1)
                            If J.NSLScaleIDFeet > 0 Then _
                            Call NSLCalcScaledCurve(J.NSLScaleIDFeet, J.NSLScaleData, CType(IDFeet(diaChangeEnum.diaSolverReduced), Single), NSLResistanceData, rho)
                            J = Nothing
                        End If

                End Select
            End If
        End Set
    End Property

    Friend Property mu() As Single
        Get
            mu = mvarmu
        End Get
        Set(value As Single)
            mvarmu = value
        End Set
    End Property

    Friend ReadOnly Property LengthTotalMeters As Single
        Get
            LengthTotalMeters = mvarLengthTotalMeters
        End Get
    End Property

    ''' <summary>
    ''' Read and write errors are swallowed; a failed get returns Nothing.
    ''' </summary>
    Friend Property ViscosityData As ViscosityModel
        Get
            On Error GoTo ViscosityFuncError
            ViscosityData = mvarViscosityData
ViscosityFuncError:
        End Get
        Set(value As ViscosityModel)
            On Error GoTo ViscosityFuncError
            mvarViscosityData = Nothing
            mvarViscosityData = value
ViscosityFuncError:
        End Set
    End Property

    ''' <summary>
    ''' SourcePipeIndex 0 checks this pipe's own material/size/type; a nonzero index copies
    ''' dimensions from that pipe using SourcePipeGeom. ErrorFlag returns 0 on success and 1 with a
    ''' message when no valid dimensions are found.
    ''' </summary>
    Friend Sub ChkPipeMSTConsistency(ByRef SourcePipeIndex As Integer, ByRef SourcePipeGeom As Integer, ByRef ErrorFlag As Integer, ByRef ErrorString As String)
        'NO TRAP: This can be called when the pipe is the source of the mst change, or not
        Dim ID As Single
        Dim IDUnits As String
        Dim NonCylinderDimension1 As Single
        Dim NonCylinderDimension1Units As String
        Dim NonCylinderDimension2 As Single
        Dim NonCylinderDimension2Units As String
        Dim PipeGeom As Integer
        Dim SourcePipeIndex2 As Integer

        ErrorFlag = 0 'No error
        ErrorString = ""

        ' A zero source means this pipe is the one whose material/size/type changed, so its own
        ' index and geometry are looked up.
        If SourcePipeIndex = 0 Then
            SourcePipeIndex2 = PipeIndex
            PipeGeom = mvarGeometry
        Else
            SourcePipeIndex2 = SourcePipeIndex
            PipeGeom = SourcePipeGeom
        End If

        ' Geometry 0 is cylindrical and returns only a diameter; other geometries also return two
        ' cross-section dimensions, each with units.
        If PipeGeom = 0 Then
            GetTrueSize(SourcePipeIndex2, ID, IDUnits)
        Else
            GetTrueDimNonCyl(SourcePipeIndex2, NonCylinderDimension1, NonCylinderDimension1Units, NonCylinderDimension2, NonCylinderDimension2Units, ID, IDUnits)
        End If

        'SET GEOMETRY AND TRUE DIMENSIONS (FEET);
        ' BUT ALWAYS SET REAL DIMENSIONS
        If ID > 0 And PipeGeom = 0 Then
            ' For this pipe's own change, with both unit strings known, the value is converted
            ' through feet into the pipe's existing units, so the user's chosen units are kept.
            If SourcePipeIndex = 0 And UnitsExist(IDUnits) = True And UnitsExist(mvarIDUnits) Then
                mvarID = ID * Convert_To_Feet(IDUnits) * Convert_From_Feet(mvarIDUnits)
                mvarIDUnits = mvarIDUnits.Trim
            Else
                ' When copying from another pipe, or when either unit is unknown, the value and
                ' its units are taken as returned.
                mvarID = ID
                mvarIDUnits = IDUnits.Trim
            End If
        ElseIf NonCylinderDimension1 > 0 And NonCylinderDimension2 > 0 And PipeGeom <> 0 Then
            If SourcePipeIndex = 0 And UnitsExist(NonCylinderDimension1Units) = True And UnitsExist(mvarNonCylinderDimension1Units) Then
                mvarNonCylinderDimension1 = NonCylinderDimension1 * Convert_To_Feet(NonCylinderDimension1Units) * Convert_From_Feet(mvarNonCylinderDimension1Units)
                mvarNonCylinderDimension1Units = mvarNonCylinderDimension1Units.Trim
            Else
                mvarNonCylinderDimension1 = NonCylinderDimension1
                mvarNonCylinderDimension1Units = NonCylinderDimension1Units
            End If

            If SourcePipeIndex = 0 And UnitsExist(NonCylinderDimension2Units) = True And UnitsExist(mvarNonCylinderDimension2Units) Then
                mvarNonCylinderDimension2 = NonCylinderDimension2 * Convert_To_Feet(NonCylinderDimension2Units) * Convert_From_Feet(mvarNonCylinderDimension2Units)
                mvarNonCylinderDimension2Units = mvarNonCylinderDimension2Units.Trim
            Else
                mvarNonCylinderDimension2 = NonCylinderDimension2
                mvarNonCylinderDimension2Units = NonCylinderDimension2Units
            End If

            ' The diameter is stored even for non-cylindrical shapes, using the same
            ' convert-or-copy rule.
            If SourcePipeIndex = 0 And UnitsExist(IDUnits) = True And UnitsExist(mvarIDUnits) Then
                mvarID = ID * Convert_To_Feet(IDUnits) * Convert_From_Feet(mvarIDUnits)
                mvarIDUnits = mvarIDUnits.Trim
            Else
                mvarID = ID
                mvarIDUnits = IDUnits.Trim
            End If
        Else
            ' When material, size and type are all empty, no error is raised here.
            If EmptyString(Material) And EmptyString(Size) And EmptyString(MaterialType) Then
                'This situation should already be handled by a call to "CheckGeomFromManualSize" in the ChkMSTInputData routine
            Else
                ' ErrorFlag 1 lets the caller report the message and carry on checking other
                ' pipes.
                ErrorString = "Pipe " + ToSTR(mvarNumber) + ", error setting '" & Material & " " & Size & " " + MaterialType
                ErrorFlag = 1 'Error occurred but processing can proceed to next error
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes everything that depends on the input diameter, in this order: ID, area, additional
    ''' loss K (only when a loss string exists), wall thickness for heat transfer, then convection
    ''' coefficients.
    ''' </summary>
    Friend Sub UpdatePipeOnMSTAndIDChange(Optional ByVal ForceJctLossUpdate As Boolean = False)
        Call IDChange()
        Call CalcPipeArea(diaChangeEnum.diaInput, ForceJctLossUpdate)
        If Not String.IsNullOrEmpty(PipeLossString) Then Call UpdateAdditionalLossK(diaChangeEnum.diaInput)
        Call UpdateHTWallThickness(diaChangeEnum.diaInput)
        ' Index 0 is passed here, not 1 or 6 as in the HTResistance setter.
        Call UpdateConvCoefficients(0)
    End Sub

    ''' <summary>
    ''' Returns True if any cost database listed on this pipe no longer exists or has neither its
    ''' cost nor its resistance field connected. Unless CheckOnly is set, each such entry is
    ''' removed.
    ''' </summary>
    Friend Function RemoveDisconnectedDBs(Optional ByRef CheckOnly As Boolean = False) As Boolean
        Dim CostDBIndex As Integer
        Dim Count As Integer
        Dim DBDesc As String
        Dim Found As Boolean

        ' In EXE_Mode errors show ErrorMsg and the function returns False; otherwise they
        ' propagate to the caller.
        If EXE_Mode Then
            On Error GoTo ErrorHandler
        Else
            On Error GoTo 0
        End If

        RemoveDisconnectedDBs = False
        Found = True
        ' After each removal the For loop is left and the scan restarts from entry 1, because the
        ' list has just changed; the loop ends after one pass with no removal.
        Do While Found = True
            Found = False
            For Count = 1 To mvarNumCostDBsUsed
                ' "%ALL%" stops the scan, so entries after it are not checked.
                If mvarCostDBDesc(Count) = "%ALL%" Then Exit For 'Exiting not patching routine
                DBDesc = mvarCostDBDesc(Count)
                CostDBIndex = GetDBIndex(DBDesc)
                If CostDBIndex = 0 Then
                    ' In CheckOnly mode Found stays False, so the function stops at the first bad
                    ' entry and returns True without changing anything.
                    If Not CheckOnly Then
                        Call RemoveCostDB(DBDesc)
                        Found = True
                    End If
                    RemoveDisconnectedDBs = True
                    Exit For 'Exiting not patching routine
                End If
                With ComponentData.DatabaseObj(CostDBIndex)
                    ' Index 0 was handled above, so the database object here is known to exist.
                    If Not .IsDBFieldConnected(DatabaseType_enum.CostDB) And Not .IsDBFieldConnected(DatabaseType_enum.RDB) Then
                        If Not CheckOnly Then
                            'This database is defined but not used by pipe; remove
                            Call RemoveCostDB(DBDesc)
                            Found = True
                        End If
                        RemoveDisconnectedDBs = True
                        Exit For 'Exiting not patching routine
                    End If
                End With
            Next Count
        Loop

        ' An emptied list gets "%ALL%" back, so the pipe is never left with no cost database
        ' entry.
        If mvarNumCostDBsUsed = 0 Then AddCostDB("%ALL%")

        Exit Function

ErrorHandler:
        Call ErrorMsg()
    End Function

    ''' <summary>
    ''' LossCategory -1 means the category is looked up from RefID; a RefID of 0 or less adds
    ''' nothing.
    ''' </summary>
    Friend Sub AddNewLossToPipe(ByRef RefID As Integer, ByRef LocalQuantity As Integer, Optional ByRef LossCategory As FittingLossItem.addlossCatEnum = -1, Optional ByRef LocalAngle As Single = 0, Optional ByRef LocalAreaRatio As Single = 0)
        Dim LossItemIndex As Integer
        If EXE_Mode Then
            On Error GoTo ErrorHandler
        Else
            On Error GoTo 0
        End If

        ' Checked before any lookup, so an invalid RefID reaches neither the loss manager nor the
        ' loss string.
        If RefID <= 0 Then Exit Sub
        If LossCategory = -1 Then LossCategory = ComponentData.AddLossMgr.GetAddLossCatFromRef(RefID)
        LossItemIndex = ComponentData.AddLossMgr.GetAddLossIndex(RefID)
        ' The loss index comes from the loss manager, not from the caller.
        mvarAddLossObj.AddNewLoss(LossCategory, RefID, LocalQuantity, LocalAngle, LocalAreaRatio, LossItemIndex)
        mvarPipeLossString = mvarAddLossObj.BuildLossString()
        Call UpdateAdditionalLossK(diaChangeEnum.diaInput)

        Exit Sub

ErrorHandler:
        Call ErrorMsg()
    End Sub

    ''' <summary>
    ''' Appends every loss of the other pipe to this one; nothing happens if that pipe slot is
    ''' empty.
    ''' </summary>
    Friend Sub CombineLossesFromPipe(ByRef OtherPipeIndex As Integer)
        Dim i As Integer
        Dim LI As Integer

        If EXE_Mode Then
            On Error GoTo ErrorHandler
        Else
            On Error GoTo 0
        End If

        If Not PipeObj(OtherPipeIndex) Is Nothing Then
            With PipeObj(OtherPipeIndex).AddLossObj
                For i = 1 To .NumAddLosses
                    ' The loss index is looked up again for this pipe rather than copied from the
                    ' other pipe's entry.
                    LI = ComponentData.AddLossMgr.GetAddLossIndex(.LossID(i))
                    mvarAddLossObj.AddNewLoss(.Cat(i), .LossID(i), .Quantity(i), .Angle(i), .AreaRatio(i), LI)
                Next i
            End With
            mvarPipeLossString = mvarAddLossObj.BuildLossString()
            Call UpdateAdditionalLossK(diaChangeEnum.diaInput)
        End If

        Exit Sub

ErrorHandler:
        Call ErrorMsg()

    End Sub

    ''' <summary>
    ''' Takes the other pipe's losses off this pipe: per loss ID, the other pipe's quantities are
    ''' subtracted from this pipe's, and a loss left with no quantity is dropped.
    ''' </summary>
    Friend Sub RemoveLossesFromPipe(ByRef OtherPipeIndex As Integer)
        Dim i As Integer
        Dim Remaining As Integer
        ' ToRemove holds the other pipe's total quantity per loss ID, still to be taken off this
        ' pipe.
        Dim ToRemove As New Dictionary(Of Integer, Integer)
        ' Kept losses are collected into a new object, which then replaces this pipe's loss object
        ' as a whole.
        Dim KeptLosses As New PipeFittingLoss

        If EXE_Mode Then
            On Error GoTo ErrorHandler
        Else
            On Error GoTo 0
        End If

        If Not PipeObj(OtherPipeIndex) Is Nothing Then
            With PipeObj(OtherPipeIndex).AddLossObj
                For i = 1 To .NumAddLosses
                    ' Duplicate IDs in the other pipe are summed: quantities of 2 and 3 for ID 5
                    ' give a pool of 5.
                    If ToRemove.ContainsKey(.LossID(i)) Then ToRemove(.LossID(i)) += .Quantity(i) Else ToRemove.Add(.LossID(i), .Quantity(i))
                Next i
            End With
            With mvarAddLossObj
                For i = 1 To .NumAddLosses
                    ' Example: this pipe has ID 5 twice, with quantities 3 and 2, and the pool is
                    ' 4. The first entry takes 3, leaving 0, and is dropped, and the pool becomes
                    ' 1. The second entry takes 1 and is kept with quantity 1.
                    Remaining = .Quantity(i)
                    If ToRemove.ContainsKey(.LossID(i)) Then
                        ' Min caps the amount taken at what this entry holds, so no quantity goes
                        ' below zero. Pool quantity left over after all entries is discarded.
                        Dim Taken As Integer = Math.Min(Remaining, ToRemove(.LossID(i)))
                        Remaining = Remaining - Taken
                        ToRemove(.LossID(i)) -= Taken
                    End If
                    ' Kept entries keep their own category, angle, area ratio and loss index.
                    If Remaining > 0 Then KeptLosses.AddNewLoss(.Cat(i), .LossID(i), Remaining, .Angle(i), .AreaRatio(i), .LossIndex(i))
                Next i
            End With
            ' The loss string and K are rebuilt only after the swap, so they describe the reduced
            ' set.
            mvarAddLossObj = KeptLosses
            mvarPipeLossString = mvarAddLossObj.BuildLossString()
            Call UpdateAdditionalLossK(diaChangeEnum.diaInput)
        End If

        Exit Sub

ErrorHandler:
        Call ErrorMsg()

    End Sub
End Class
