' Advances a pipe wall's thermal nodes by one explicit time step and supplies the per-layer
' conductivity, specific heat, density, convection and injected-heat lookups that step uses. The
' step reads shared mvarThermal_* arrays (old temperatures, masses, flux factors, layer
' assignments) and writes new temperatures, net heat per node and running stability maxima. It
' also holds small algebraic helpers built from shared FScript, F1 and F2 pieces, a per-section
' flow resistance, and inlet/outlet output properties chosen by a Location argument.
' Length-segment edits cascade in a fixed order: AddLengthSegment calls SetPipeLength, which
' totals the length and then calls CalcSinePipe and CalcPipeVolume, both of which need the new
' total in feet.
#Region " Option Statements "

Option Strict Off          ' Allow implicit type conversions
Option Explicit On         ' Require explicit declaration of variables

#End Region

#Region " Imports Statements "


Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTreeList

#End Region

#Region " Pipe_Cls "

''' ======================================================================
''' <summary>
'''		Handles the data associated with a single Pipe
'''   </summary>
''' <remarks></remarks>
''' ======================================================================
Partial Friend Class Pipe_Cls



#Region " Avalible Property Statements (27)"

    '------------------------------------------------------------------------
    '		Read/Write	Property		Data Type		Object
    '------------------------------------------------------------------------
    '		   OK      HTAreaRatio         single            *
    '--------------------------------------------------------

#End Region

#Region " Private Variable Definitions - Instance Level  (51)"





#Region " Optimization Variables "
  
#End Region

#End Region 'Variable Defs

#Region " Thermal Component Private Variables"
    ' Thermal Component Private Variables
    '****************************************************************************


    'New theramal node temperature
    'Old theramal node temperature
    'Net heat added to node by all fluxes, averaged over time step (btu/sec)
    'Stability number of node(s) with the highest stability number
    'number of radial nodes for each axial node

    'Radial node location
    'If the radial node contains multiple materials then the ratio is held here
    'Indexed by radial node
    'mass of each node
    'Indexed by radial node then axial node
    'Radial heat flux factor
    'Indexed by radial node then axial node
    'Axial heat flux factor
    'Indexed by radial node then axial node
    'Injected heat
    'Indexed by radial node then axial node

    'Maximum abs(TemperatureNew - TemperatureOld) in temp units that violates stability limits

#End Region

#Region " Public Variable Definitions - Instance Level  (46)"

  
    '******************  Length of individual pipe


#Region " Variables used to update segment data"
    'Used to update segments data

    '******************  Number of length segments (# elevations - 1)

    '******************  Delta Length Segments () () (1 segment = 1 elevation)

    '******************  Delta Length Segments Elevation () ()

#End Region

  

    '******************  heat transfer surface area ratio (only for defined HT surfaces) (1.) 

    ' (for screen rendering purposes only)


    ' shadows the ID edited by the user in English units to support 4 digits past lbm/ft/sec

    '*** Elevation - Units ----  PropertyName:="Elevation"



    'Added 2/20/2009

    '************************************************************
    'Used for error checking
#End Region 'Variable Definitions

#Region " Used for error processing Declarations  (2)"

#End Region


#Region " Thermal Component Functions "
    ''' <summary>
    ''' Walks every axial section 0..NSections and every radial node. For each node it computes the
    ''' heat leaving axially toward section j+1 and radially toward node i+1 or ambient, takes the
    ''' heat entering from section j-1 and node i-1, forms the net heat, and advances non-fluid node
    ''' temperatures explicitly. It reads only TemperatureOld for gradients, so the new temperatures
    ''' do not feed back within one call.
    ''' </summary>
    Friend Sub TransientUpdateThermal()

        ' These are locals sized radial-node count by NSections+1 and zeroed on every call. The
        ' "In" arrays are filled from neighbouring entries of the "leaving" arrays, so any heat
        ' that leaves one node is booked as entering the next.
        Dim AxNodeHeatFlux(mvarThermal_NumberRadialThermalNodes - 1, NSections) As Double 'heat leaving node axially AxNodeHeatFlux[radialnode][axialnode]
        Dim AxNodeHeatFluxIn(mvarThermal_NumberRadialThermalNodes - 1, NSections) As Double 'heat entering node axially AxNodeHeatFluxIn[radialnode][axialnode]
        Dim RadNodeHeatFlux(mvarThermal_NumberRadialThermalNodes - 1, NSections) As Double 'heat leaving node radially RadNodeHeatFlux[radialnode][axialnode]
        Dim RadNodeHeatFluxIn(mvarThermal_NumberRadialThermalNodes - 1, NSections) As Double 'heat entering node radially RadNodeHeatFluxIn[radialnode][axialnode]

        '***********************************
        'Output values
        Dim cPstar As Double       'J/kg*K - Specific heat
        Dim kstar As Double        'W/m*K - conductivity
        Dim TAvg As Double         'K

        'temp variables
        Dim cP1 As Double         'J/kg*K - Specific heat
        Dim cP2 As Double         'J/kg*K - Specific heat
        Dim k1 As Double          'W/m/K - fluid/solid conductivity
        Dim k2 As Double          'W/m/K - fluid/solid conductivity
        Dim TAvg1 As Double       'K - average temperature between axial nodes
        Dim TAvg2 As Double       'K - average temperature between radial nodes
        Dim dTdr As Double        'degR - Bulk temperature change over radial node to temperature change heat flux between layers
        Dim dTdx As Double        'Tdegr
        Dim dTdz As Double        'time step divided by node heat capacity
        Dim h As Double           'W/m^2/K
        Dim CX As Double
        Dim CY As Double


        ' For models at or below the constant-surface model the wall is not simulated, and
        ' temperatures, net heat and stability maxima stay as they were.
        If Me.HeatTransferModel <= HTModels.HTModel_Constant_Surface Then
            Exit Sub
        End If


        ' Sections are the outer loop and nodes the inner loop, both ascending. This order is
        ' required because axial inflow at section j reads the outflow stored on pass j-1, and
        ' radial inflow at node i reads node i-1 from the same pass.
        For counterj As Integer = 0 To NSections

            For counteri As Integer = 0 To mvarThermal_NumberRadialThermalNodes - 1

                ' Radial node 0 is the fluid. Its old temperature is reloaded from the section's
                ' static fluid temperature each step, and it is skipped by the temperature update
                ' below.
                If counteri = 0 Then
                    mvarThermal_TemperatureOld(counteri, counterj) = TStaticSecOld(counterj)
                End If

                TAvg = mvarThermal_TemperatureOld(counteri, counterj)


                ' When axial conduction is off, AxNodeHeatFlux keeps its zero initial value, so
                ' all axial inflows and outflows are zero.
                If ComponentData.GasTranSettings.ConsiderAxialHeatTransfer = True Then


                    ' The last section has no downstream neighbour, so its axial outflow is forced
                    ' to zero. With NSections = 4, section 4 gets dTdx = 0 and kstar = 0.
                    If counterj = NSections Then
                        TAvg1 = 0
                        dTdx = 0
                        kstar = 0
                    Else
                        TAvg1 = 0.5 * (mvarThermal_TemperatureOld(counteri, counterj + 1) + TAvg)

                        ' A positive dTdx means this node is hotter than the next section, so heat
                        ' leaves it downstream. A negative value means heat arrives from
                        ' downstream.
                        dTdx = TAvg - mvarThermal_TemperatureOld(counteri, counterj + 1)

                        'conductivity is based on the average temperature between the axial nodes
                        Select Case mvarThermal_RadialNodeType(counteri)
                            ' The fluid node uses the stream conductivity at the section's old
                            ' density. Solid nodes evaluate their layer's conductivity at TAvg1,
                            ' the mean of the two sections' old temperatures.
                            Case ThermalRadialNodeType.Fluid
                                kstar = SolverGasTransFluidProperties.XStream_Conductivity(Me(counterj), RhoStaticSecOld(counterj))
                            Case ThermalRadialNodeType.InternalSurface, ThermalRadialNodeType.SolidInterior
                                kstar = GetConductivityOfLayerAtTemp(mvarThermal_OuterLayer(counteri), TAvg1)
                            Case ThermalRadialNodeType.ExternalSurface
                                kstar = GetConductivityOfLayerAtTemp(mvarThermal_InnerLayer(counteri), TAvg1)
                            ' An interface node spans two layers, so it blends their
                            ' conductivities by MaterialRatio. With ratio 0.25, k1 = 10 and k2 =
                            ' 2, kstar = 0.25*10 + 0.75*2 = 4.
                            Case ThermalRadialNodeType.SolidInterface
                                k1 = GetConductivityOfLayerAtTemp(mvarThermal_InnerLayer(counteri), TAvg1)
                                k2 = GetConductivityOfLayerAtTemp(mvarThermal_OuterLayer(counteri), TAvg1)
                                kstar = k1 * mvarThermal_MaterialRatio(counteri) + k2 * (1 - mvarThermal_MaterialRatio(counteri))
                        End Select

                    End If

                    ' Axial outflow is the temperature drop times the precomputed geometric axial
                    ' factor times conductivity.
                    AxNodeHeatFlux(counteri, counterj) = dTdx * mvarThermal_AxialFluxFactor(counteri, counterj) * kstar

                End If


                ' Radial outflow always goes from node i outward, to node i+1 or, for the external
                ' surface, to ambient. The heat transfer coefficient used depends on the node
                ' type.
                Select Case mvarThermal_RadialNodeType(counteri)
                    ' From the fluid to the inner wall node, heat crosses by internal convection.
                    ' The coefficient is scaled by the HTAreaRatio of the inner layer's resistance
                    ' entry.
                    Case ThermalRadialNodeType.Fluid
                        TAvg2 = TAvg
                        dTdr = TAvg - mvarThermal_TemperatureOld(counteri + 1, counterj)

                        h = GetConvectionCoefficientForLayer(mvarThermal_InnerLayer(counteri), counterj) * HTResistance(HTResistanceOrder(mvarThermal_InnerLayer(counteri))).HTAreaRatio

                    ' The outermost node loses heat to ambient through the outer layer's external
                    ' convection coefficient, scaled by its area ratio.
                    Case ThermalRadialNodeType.ExternalSurface
                        TAvg2 = TAvg

                        dTdr = TAvg - GetAmbientTemperature()

                        h = GetConvectionCoefficientForLayer(mvarThermal_OuterLayer(counteri), counterj) * HTResistance(HTResistanceOrder(mvarThermal_OuterLayer(counteri))).HTAreaRatio

                    ' Solid nodes conduct to the next node outward using the outer layer's
                    ' conductivity at the midpoint temperature TAvg2. For example, temperatures of
                    ' 520 and 500 give TAvg2 = 510.
                    Case Else
                        'interlayers: temperature change depends on middle node temp and layer conduction
                        TAvg2 = 0.5 * (mvarThermal_TemperatureOld(counteri + 1, counterj) + TAvg)
                        dTdr = TAvg - mvarThermal_TemperatureOld(counteri + 1, counterj)

                        h = GetConductivityOfLayerAtTemp(mvarThermal_OuterLayer(counteri), TAvg2) * HTResistance(HTResistanceOrder(mvarThermal_OuterLayer(counteri))).HTAreaRatio

                End Select

                ' A negative result means heat flows inward, and the node below then receives a
                ' negative inflow.
                RadNodeHeatFlux(counteri, counterj) = dTdr * mvarThermal_RadialFluxFactor(counteri, counterj) * h


                ' Specific heat follows the same layer choice as conductivity. The fluid gets none
                ' because its temperature is not advanced here.
                Select Case mvarThermal_RadialNodeType(counteri)
                    Case ThermalRadialNodeType.SolidInterface
                        '       If interlayer
                        cP1 = GetSpecificHeatOfLayerAtTemp(mvarThermal_InnerLayer(counteri), TAvg)
                        cP2 = GetSpecificHeatOfLayerAtTemp(mvarThermal_OuterLayer(counteri), TAvg)
                        ' This is the same ratio blend as conductivity. With ratio 0.5, cP1 = 400
                        ' and cP2 = 800, cPstar = 600.
                        cPstar = cP1 * mvarThermal_MaterialRatio(counteri) + cP2 * (1 - mvarThermal_MaterialRatio(counteri))

                    Case ThermalRadialNodeType.InternalSurface, ThermalRadialNodeType.SolidInterior
                        cPstar = GetSpecificHeatOfLayerAtTemp(mvarThermal_OuterLayer(counteri), TAvg)
                    Case ThermalRadialNodeType.ExternalSurface
                        'If outer layer
                        cPstar = GetSpecificHeatOfLayerAtTemp(mvarThermal_InnerLayer(counteri), TAvg)
                    Case ThermalRadialNodeType.Fluid

                End Select

                ' dTdz is the time step divided by the node's heat capacity, so dTdz times net
                ' heat gives this step's temperature change.
                If mvarThermal_RadialNodeType(counteri) <> ThermalRadialNodeType.Fluid Then
                    dTdz = ComponentData.GasTranSettings.GasTranBaseTimeStep / (cPstar * mvarThermal_Mass(counteri, counterj))

                End If

                'heat entering from the previous axial node and from the inner radial node
                If counteri = 0 Then

                    ' Boundary nodes get zero inflow: section 0 has no upstream axial neighbour
                    ' and node 0 has no inner radial neighbour. Every other node takes its
                    ' neighbours' outflows computed earlier in the loops.
                    If counterj = 0 Then
                        AxNodeHeatFluxIn(counteri, counterj) = 0
                        RadNodeHeatFluxIn(counteri, counterj) = 0

                    Else
                        AxNodeHeatFluxIn(counteri, counterj) = AxNodeHeatFlux(counteri, counterj - 1)
                        RadNodeHeatFluxIn(counteri, counterj) = 0
                    End If

                Else
                    If counterj = 0 Then
                        AxNodeHeatFluxIn(counteri, counterj) = 0
                        RadNodeHeatFluxIn(counteri, counterj) = RadNodeHeatFlux(counteri - 1, counterj)
                    Else
                        AxNodeHeatFluxIn(counteri, counterj) = AxNodeHeatFlux(counteri, counterj - 1)
                        RadNodeHeatFluxIn(counteri, counterj) = RadNodeHeatFlux(counteri - 1, counterj)
                    End If

                End If


                'update temp
                mvarThermal_NetHeatToNode(counteri, counterj) = (AxNodeHeatFluxIn(counteri, counterj) + RadNodeHeatFluxIn(counteri, counterj) - AxNodeHeatFlux(counteri, counterj) - RadNodeHeatFlux(counteri, counterj)) / 3600
                ' The conduction balance above (inflow minus outflow) is divided by 3600, and then
                ' injected heat for one section's length is added. With 2 per foot, a 100 ft pipe
                ' and 4 sections, 2*100/4 = 50 is added.
                mvarThermal_NetHeatToNode(counteri, counterj) += (mvarThermal_NodeInjectedHeatPerLength(counteri, counterj) * LengthTotalFeet / NSections)

                ' This is an explicit forward step: with TAvg = 500, dTdz = 0.01 and net heat 200,
                ' the new temperature is 502. The fluid node is left to the flow solver.
                If counteri <> 0 Then
                    mvarThermal_TemperatureNew(counteri, counterj) = TAvg + dTdz * mvarThermal_NetHeatToNode(counteri, counterj)

                End If

                'THIS BLOCK CAN BE USED TO CALCULATE MAXIMUM STABILITY NUMBER
                'NEEDS TO BE CALLED AFTER ALL THERMAL COMPONENTS ARE DONE BUT BEFORE THERMAL OLD = THERMAL NEW
                'BUT BEFORE HEAT DISTRIBUTED TO FLUID
                'THIS BLOCK CHECKS FOR THE LARGEST STABILITY NUMBER
                If counteri <> 0 OrElse mvarThermal_NodeInjectedHeatPerLength(counteri, counterj) <> 0 Then
                    ' The block below compares this step's temperature change with the distance to
                    ' the neighbour temperature the heat is driving the node toward. Working
                    ' through the algebra, StabilityNumber equals (TNew - TAvg) / (CX - TAvg).
                    Dim MinMaxTemp As Double
                    Dim StoredStabilityNumber As Double
                    Dim StoredMass As Double
                    Dim StabilityNumber As Double

                    ' MinMaxTemp is the inner neighbour's old temperature.
                    MinMaxTemp = mvarThermal_TemperatureOld(counteri - 1, counterj)

                    Select Case mvarThermal_RadialNodeType(counteri)
                        ' CY is the outer neighbour's old temperature, or ambient for the external
                        ' surface.
                        Case ThermalRadialNodeType.SolidInterface
                            CY = mvarThermal_TemperatureOld(counteri + 1, counterj)
                        Case ThermalRadialNodeType.InternalSurface, ThermalRadialNodeType.SolidInterior
                            CY = mvarThermal_TemperatureOld(counteri + 1, counterj)
                        Case ThermalRadialNodeType.ExternalSurface
                            CY = GetAmbientTemperature()
                        Case Else
                            Debug.Assert(False)
                    End Select

                    ' When heating, the bound is the hotter of the two neighbours; when cooling,
                    ' it is the colder. For neighbours at 510 and 490 and positive net heat, CX =
                    ' 510.
                    If mvarThermal_NetHeatToNode(counteri, counterj) >= 0 Then
                        CX = Math.Max(MinMaxTemp, CY)
                    Else
                        CX = Math.Min(MinMaxTemp, CY)
                    End If


                    '*************************************************************************************************


                    StoredStabilityNumber = (CX - TAvg) / mvarThermal_NetHeatToNode(counteri, counterj)
                    ' StoredMass is the heat capacity whose time step would move the node exactly
                    ' to CX. Dividing the real time step by it yields the ratio described above.
                    StoredMass = StoredStabilityNumber * (cPstar * mvarThermal_Mass(counteri, counterj))

                    ' With TAvg = 500, CX = 510 and a step that would reach 520, StabilityNumber =
                    ' 20/10 = 2, meaning the node overshoots its neighbour.
                    StabilityNumber = (ComponentData.GasTranSettings.GasTranBaseTimeStep / (StoredMass))
                    ' This maximum is never reset by this method, so it accumulates over every
                    ' node and every call until cleared elsewhere.
                    If StabilityNumber > mvarThermal_MaximumStabilityNumber Then
                        mvarThermal_MaximumStabilityNumber = StabilityNumber
                    End If


                    ' Only nodes that overshoot contribute their absolute temperature change to
                    ' the maximum violation.
                    If StabilityNumber > 1 Then
                        Dim temp As Double
                        temp = Math.Abs((mvarThermal_TemperatureNew(counteri, counterj) - mvarThermal_TemperatureOld(counteri, counterj)))
                        If temp > mvarThermal_MaxTempStabilityViolation Then
                            mvarThermal_MaxTempStabilityViolation = temp

                        End If
                    End If
                End If


            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns the stored ambient temperature in degrees Rankine, used as the external boundary for
    ''' radial flux and for the stability bound.
    ''' </summary>
    Friend Function GetAmbientTemperature() As Double
        Return mvarAmbientTemperatureDegR
    End Function

    ''' <summary>
    ''' Only wall layers from pipe through the third insulation layer have material data. Any other
    ''' layer asserts in debug builds and returns 0.
    ''' </summary>
    Private Function GetConductivityOfLayerAtTemp(ByVal Layer As SolveMod.wallNodeEnum, ByVal Temperature As Double) As Double
        Dim Conductivity As Double

        Select Case Layer
            Case SolveMod.wallNodeEnum.wallNodePipe To SolveMod.wallNodeEnum.wallNodeInsulation3
                Conductivity = WallConductivity(Layer, Temperature)
            Case Else
                Debug.Assert(False)
        End Select

        Return Conductivity
    End Function

    ''' <summary>
    ''' Uses the same layer range check as the conductivity lookup. Out-of-range layers return 0.
    ''' </summary>
    Private Function GetDensityOfLayerAtTemp(ByVal Layer As SolveMod.wallNodeEnum, ByVal Temperature As Double) As Double
        Dim Density As Double

        Select Case Layer
            Case SolveMod.wallNodeEnum.wallNodePipe To SolveMod.wallNodeEnum.wallNodeInsulation3
                Density = WallDensity(Layer, Temperature)
            Case Else
                Debug.Assert(False)
        End Select

        Return Density
    End Function

    ''' <summary>
    ''' Returns injected heat per foot for one radial node. Under the heat-flux model only the
    ''' external surface receives heat. Under the heat-trace model only the interface whose inner
    ''' layer is the pipe receives it. Every other node and model returns Nothing.
    ''' </summary>
    Private Function GetNodeInjectedHeatPerLength(ByVal Node As Integer) As Object
        Dim OuterRadius As Single
        Dim Circumference As Single
        Dim counter As Integer
        Dim PipeRadius As Single
        Dim TraceRadius As Single
        Dim HeatPerArea As Single

        Select Case HeatTransferModel
            Case HT.Convection_HeatFlux
                If mvarThermal_RadialNodeType(Node) = ThermalRadialNodeType.ExternalSurface Then
                    ' The outer radius starts at half the reduced inside diameter and adds the
                    ' thickness of each applied resistance layer 2 to 5. For a 1 ft ID plus one
                    ' 0.1 ft layer, it is 0.6 ft, giving a circumference of about 3.77 ft.
                    OuterRadius = IDFeet(diaChangeEnum.diaSolverReduced) / 2
                    For counter = 2 To 5
                        If HTResistance(HTResistanceOrder(counter)).Applied <> 0 Then
                            OuterRadius += HTResistance(HTResistanceOrder(counter))(diaChangeEnum.diaSolver)
                        End If
                    Next counter
                    Circumference = 2 * OuterRadius * Math.PI
                    ' The flux per area times the outer circumference gives heat per foot, and
                    ' this is divided by 3600.
                    GetNodeInjectedHeatPerLength = PipeHeatFluxWithConvection * Circumference / 3600.0#
                End If

            Case HT.Convection_HeatTrace
                If mvarThermal_RadialNodeType(Node) = ThermalRadialNodeType.SolidInterface AndAlso mvarThermal_InnerLayer(Node) = SolveMod.wallNodeEnum.wallNodePipe Then
                    ' The trace sits at the pipe's outer wall: the inside radius plus layer 2's
                    ' thickness when that layer is applied.
                    PipeRadius = IDFeet(diaChangeEnum.diaSolverReduced) / 2
                    TraceRadius = PipeRadius
                    If HTResistance(HTResistanceOrder(2)).Applied <> 0 Then
                        TraceRadius += HTResistance(HTResistanceOrder(2))(diaChangeEnum.diaSolver)
                    End If

                    Select Case TraceType
                        Case TraceTypeEnum.Flux
                            HeatPerArea = PipeHeatFluxWithConvection / 3600.0#
                        ' The factor sqrt(1/(2πr)^2 + n^2) equals sqrt(1 + (2πr·n)^2)/(2πr). After
                        ' the circumference multiplication below, the result is power per foot
                        ' times sqrt(1 + (2πr·n)^2). With zero turns it reduces to the power per
                        ' foot itself.
                        Case TraceTypeEnum.PowerAndNumberTurns
                            Dim TurnsPerFoot As Single
                            Dim PowerPerFoot As Single = PowerPerLen * Units_Mod.Convert_To_Btu_p_s_ft(PowerPerLenUnits)
                            TurnsPerFoot = NumTurnsPerLen / Units_Mod.Convert_To_Feet(NumTurnsPerLenUnits)
                            HeatPerArea = PowerPerFoot * Math.Sqrt(1 / (2 * Math.PI * TraceRadius) ^ 2 + TurnsPerFoot ^ 2)
                    End Select

                    ' Converts per-area heat back to per-length at the trace radius. If TraceType
                    ' matches neither case, HeatPerArea stays 0.
                    GetNodeInjectedHeatPerLength = HeatPerArea * (2 * Math.PI * TraceRadius)
                End If

            Case Else

        End Select

    End Function

    ''' <summary>
    ''' Uses the same layer range rule as the other material lookups. A zero result for a bad layer
    ''' would make dTdz divide by zero.
    ''' </summary>
    Private Function GetSpecificHeatOfLayerAtTemp(ByVal Layer As SolveMod.wallNodeEnum, ByVal Temperature As Double) As Double
        Dim SpecificHeat As Double

        Select Case Layer
            Case SolveMod.wallNodeEnum.wallNodePipe To SolveMod.wallNodeEnum.wallNodeInsulation3
                SpecificHeat = WallSpecificHeat(Layer, Temperature)
            Case Else
                Debug.Assert(False)
        End Select

        Return SpecificHeat
    End Function

    ''' <summary>
    ''' The fluid side uses the internal correlation with the section's old flow and static
    ''' temperature. The external side uses the outermost node's old temperature. Other layers
    ''' assert and return 0.
    ''' </summary>
    Private Function GetConvectionCoefficientForLayer(ByVal Layer As SolveMod.wallNodeEnum, ByVal PipeSection As Integer) As Double
        Dim Coefficient As Double

        Select Case Layer
            Case SolveMod.wallNodeEnum.wallNodeFluid
                Coefficient = SolveMod.hc_internal(PipeIndex, FlowUpSecOld(PipeSection), TStaticSecOld(PipeSection), Me(PipeSection))
            Case SolveMod.wallNodeEnum.wallNodeExternal
                Coefficient = SolveMod.hc_external(PipeIndex, mvarThermal_TemperatureOld(mvarThermal_NumberRadialThermalNodes - 1, PipeSection), True)
            Case Else
                Debug.Assert(False)
        End Select

        Return Coefficient
    End Function
#End Region

#Region " Avalible Function No-Arguments Statments (2) "

    '----------------------------------------------------------------

#End Region

#Region "Avalible Function Statements Arguemnts (18) "

    '----------------------------------------------------------------

    Private Function CompatibilityFScript(ByVal FrictionFactor As Double, ByVal Rho As Double, ByVal Vel As Double, ByVal ID As Double, ByVal NetHeatPerVolumeIn As Double) As Double
        ' FScript is the shared friction-dissipation term f·ρ·|v³|/(2·ID·32.17404) plus net heat
        ' per volume. CompatibilityF, CompatibilityG and CompatibilityH all start from it.
        Return FrictionFactor * Rho * Math.Abs(Vel ^ 3) / (2 * ID * 32.17404) + NetHeatPerVolumeIn
    End Function

    Private Function CompatibilityF1(ByVal FScript As Double, ByVal Beta As Double, ByVal SonicVel As Double, ByVal Cp As Double) As Double
        ' Scales FScript by Beta times the sonic velocity squared, over 32.17404 times Cp.
        Return Beta * SonicVel ^ 2 * FScript / (32.17404 * Cp)
    End Function

    Private Function CompatibilityF2(ByVal FrictionFactor As Double, ByVal Vel As Double, ByVal ID As Double, ByVal dz As Double, ByVal dx As Double) As Double
        ' Combines the friction term -f·v·|v|/(2·ID), whose sign follows the flow direction, with
        ' the elevation slope term 32.17404·dz/dx.
        Return -FrictionFactor * Vel * Math.Abs(Vel) / (2 * ID) + 32.17404 * (dz / dx)
    End Function

    ''' <summary>
    ''' F and G share F1 and F2 and differ only in the sign of the ρ·a·F2/32.17404 term, where a is
    ''' SonicVel. Keep the two in step when editing either.
    ''' </summary>
    Private Function CompatibilityF(ByVal FrictionFactor As Double, ByVal Beta As Double, ByVal Cp As Double, ByVal Rho As Double, ByVal Vel As Double, ByVal ID As Double, ByVal SonicVel As Double, ByVal dz As Double, ByVal dx As Double, ByVal NetHeatPerVolumeIn As Double) As Double
        Dim FScript As Double = CompatibilityFScript(FrictionFactor, Rho, Vel, ID, NetHeatPerVolumeIn)
        Dim F1 As Double = CompatibilityF1(FScript, Beta, SonicVel, Cp)
        Dim F2 As Double = CompatibilityF2(FrictionFactor, Vel, ID, dz, dx)
        Return F1 + Rho * SonicVel * F2 / 32.17404
    End Function

    Private Function CompatibilityG(ByVal FrictionFactor As Double, ByVal Beta As Double, ByVal Cp As Double, ByVal Rho As Double, ByVal Vel As Double, ByVal ID As Double, ByVal SonicVel As Double, ByVal dz As Double, ByVal dx As Double, ByVal NetHeatPerVolumeIn As Double) As Double
        Dim FScript As Double = CompatibilityFScript(FrictionFactor, Rho, Vel, ID, NetHeatPerVolumeIn)
        Dim F1 As Double = CompatibilityF1(FScript, Beta, SonicVel, Cp)
        Dim F2 As Double = CompatibilityF2(FrictionFactor, Vel, ID, dz, dx)
        Return F1 - Rho * SonicVel * F2 / 32.17404
    End Function

    ''' <summary>
    ''' H uses only FScript, scaled by -Beta/Cp, with no friction or slope term of its own.
    ''' </summary>
    Private Function CompatibilityH(ByVal FrictionFactor As Double, ByVal Beta As Double, ByVal Cp As Double, ByVal Rho As Double, ByVal Vel As Double, ByVal ID As Double, ByVal NetHeatPerVolumeIn As Double) As Double
        Dim FScript As Double = CompatibilityFScript(FrictionFactor, Rho, Vel, ID, NetHeatPerVolumeIn)
        Return -Beta * FScript / Cp
    End Function

    ''' <summary>
    ''' CP adds F·dt and the ρ·a·v momentum term. CM below uses G and subtracts that term. Both
    ''' scale by the same constant.
    ''' </summary>
    Private Function CompatibilityWaveCP(ByVal BaseP As Double, ByVal F As Double, ByVal dt As Double, ByVal BaseRho As Double, ByVal BaseSonicVel As Double, ByVal BaseVel As Double) As Double
        Return BaseP + F * dt * 0.0069444438888889 + BaseRho * BaseSonicVel * BaseVel * 0.0069444438888889 / 32.17404
    End Function

    Private Function CompatibilityWaveCM(ByVal BaseP As Double, ByVal G As Double, ByVal dt As Double, ByVal BaseRho As Double, ByVal BaseSonicVel As Double, ByVal BaseVel As Double) As Double
        Return BaseP + G * dt * 0.0069444438888889 - BaseRho * BaseSonicVel * BaseVel * 0.0069444438888889 / 32.17404
    End Function

    ''' <summary>
    ''' BP and BM have equal magnitude and opposite sign, mirroring the ± pairing of CP and CM.
    ''' </summary>
    Private Function CompatibilityWaveBP(ByVal BaseRho As Double, ByVal BaseSonicVel As Double) As Double
        Return -BaseRho * BaseSonicVel * 0.0069444438888889 / 32.17404
    End Function

    Private Function CompatibilityWaveBM(ByVal BaseRho As Double, ByVal BaseSonicVel As Double) As Double
        Return BaseRho * BaseSonicVel * 0.0069444438888889 / 32.17404
    End Function

    ''' <summary>
    ''' Subtracts the base pressure converted through the same constant, 32.17404 and the squared
    ''' sonic velocity, from the base density plus H·dt.
    ''' </summary>
    Private Function CompatibilityPathC(ByVal BaseP As Double, ByVal H As Double, ByVal dt As Double, ByVal BaseRho As Double, ByVal BaseSonicVel As Double) As Double
        Return BaseRho + H * dt - BaseP / 0.0069444438888889 * 32.17404 / BaseSonicVel ^ 2
    End Function

    ''' <summary>
    ''' Equals the factor that CompatibilityPathC multiplies BaseP by, so the two must change
    ''' together.
    ''' </summary>
    Private Function CompatibilityPathB(ByVal BaseSonicVel As Double) As Double
        Return 32.17404 / (BaseSonicVel ^ 2 * 0.0069444438888889)
    End Function

    ''' <summary>
    ''' Linear interpolation where dx is the fraction from x1 toward x2. For x1 = 2, x2 = 6 and dx =
    ''' 0.25, the result is 3.
    ''' </summary>
    Private Function CompatibilityInterpolation(ByVal x1 As Double, ByVal x2 As Double, ByVal dx As Double) As Double
        Return (x2 - x1) * dx + x1
    End Function

#End Region

#Region " Avalible Property Statements (157)"

    ''' <summary>
    ''' Returns one section's flow resistance as (f·L/ID + K) / (2·ρ·A²) times a constant, divided
    ''' by NSections. The friction factor call passes UpdateSavedFrictionFactor through, so calls
    ''' with True also change the saved friction factor.
    ''' </summary>
    Friend Function RSecCalc(ByVal MassFlow As Double, Optional ByVal Nsec As Long = -1, Optional ByVal UpdateSavedFrictionFactor As Boolean = True) As Double

        'computes resistance of a section
        Dim Ff As Single                 'friction factor at this section at currently computed Mass flow
        Dim zs As viscModelConsts        'atmos pressure viscosity polynomial constants

        ' Shared system viscosity constants apply when properties are not variable; otherwise the
        ' pipe's own are used.
        If ComponentData.SystemData.VariableProperties = 0 Then
            zs = ComponentData.SystemData.ViscosityData.zs
        Else
            zs = Me.ViscosityData.zs
        End If

        ' Resistance is computed for the flow magnitude, so both flow directions give the same
        ' value.
        MassFlow = Math.Abs(MassFlow)


        Ff = SolveMod.f_factor(Me.PipeIndex, MassFlow, -1, False, -1, UpdateSavedFrictionFactor, -1)

        Return (Ff * mvarLengthTotalFeet / mvarIDFeet + SolveMod.GetPipeKFactor(Me.PipeIndex, CSng(MassFlow))) / (2 * mvarrho * (Me.Area(diaChangeEnum.diaSolverReduced) ^ 2)) * 0.0002158399718807119 / NSections

    End Function

    ''' <summary>
    ''' Location 1 selects the inlet value and any other number selects the outlet. The remaining
    ''' Output* properties below use the same pattern. In EXE_Mode, runtime errors inside the
    ''' accessor are skipped.
    ''' </summary>
    Friend Property OutputEnthalpyStag(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputEnthalpyStag = mvarPipeEnthInlet
            Else
                OutputEnthalpyStag = mvarPipeEnthOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeEnthInlet = value
            Else
                mvarPipeEnthOutlet = value
            End If
        End Set
    End Property

    Friend Property OutputRg(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputRg = mvarPipeRgInlet
            Else
                OutputRg = mvarPipeRgOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeRgInlet = value
            Else
                mvarPipeRgOutlet = value
            End If
        End Set
    End Property

    Friend Property OutputASonic(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputASonic = mvarPipeAInlet
            Else
                OutputASonic = mvarPipeAOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeAInlet = value
            Else
                mvarPipeAOutlet = value
            End If
        End Set
    End Property

    Friend Property OutputGamma(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputGamma = mvarPipeGammaInlet
            Else
                OutputGamma = mvarPipeGammaOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeGammaInlet = value
            Else
                mvarPipeGammaOutlet = value
            End If
        End Set
    End Property

    Friend Property OutputZ(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputZ = mvarPipeZInlet
            Else
                OutputZ = mvarPipeZOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeZInlet = value
            Else
                mvarPipeZOutlet = value
            End If
        End Set
    End Property

    Friend Property OutputRhoStatic(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputRhoStatic = mvarPipeRhoInlet
            Else
                OutputRhoStatic = mvarPipeRhoOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeRhoInlet = value
            Else
                mvarPipeRhoOutlet = value
            End If
        End Set
    End Property

    Friend Property OutputMachNumber(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                OutputMachNumber = mvarPipeMachInlet
            Else
                OutputMachNumber = mvarPipeMachOutlet
            End If
        End Get
        Set(ByVal value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipeMachInlet = value
            Else
                mvarPipeMachOutlet = value
            End If
        End Set
    End Property
#End Region 'Avalible Function Statements Arguemnts

#Region " Public Subroutines  (29)"
    '
    '***********************************************************
    '
    Friend Sub TransferMDSettings()

        ' Replaces the MD parameter array with a 1-based copy sized to the source count, so slot 0
        ' is unused and any previous values are discarded.
        If EXE_Mode Then On Error Resume Next
        Dim i As Integer

        With GeneralPipeDataObj
            mvarNumMDParameters = .NumMDParams
            ReDim mvarMDParameters(mvarNumMDParameters)
            For i = 1 To mvarNumMDParameters
                mvarMDParameters(i) = .MDParam(i)
            Next i

        End With

    End Sub
    '
    '***********************************************************
    '
    Friend Sub AddLengthSegment(ByRef SegLen As Single, Optional ByRef EndElev As Single = 0.0)

        If EXE_Mode Then On Error Resume Next


        ' Segment arrays are 1-based and grow by one with ReDim Preserve, so earlier segments keep
        ' their values.
        mvarNumLengthSegments = mvarNumLengthSegments + 1
        ReDim Preserve mvarLengthSegmentLength(mvarNumLengthSegments)
        ReDim Preserve mvarLengthSegmentEndElev(mvarNumLengthSegments)
        ReDim Preserve mvarLengthSegmentLengthFeet(mvarNumLengthSegments)
        ReDim Preserve mvarLengthSegmentEndElevFeet(mvarNumLengthSegments)

        mvarLengthSegmentLength(mvarNumLengthSegments) = SegLen
        mvarLengthSegmentEndElev(mvarNumLengthSegments) = EndElev

        ' The feet value and the length totals are only updated when the length unit is known;
        ' otherwise the feet entry stays 0.
        If UnitsExist(mvarLengthUnits) Then
            mvarLengthSegmentLengthFeet(mvarNumLengthSegments) = Units_Mod.Convert_To_Feet(mvarLengthUnits) * mvarLengthSegmentLength(mvarNumLengthSegments)
            SetPipeLength()
        End If

        ' The elevation is converted only for a known unit. CalcSinePipe runs again because the
        ' end elevation changes the rise.
        If UnitsExist(mvarElevationUnits) Then
            mvarLengthSegmentEndElevFeet(mvarNumLengthSegments) = Units_Mod.Convert_To_Feet(mvarElevationUnits) * mvarLengthSegmentEndElev(mvarNumLengthSegments)
            CalcSinePipe()
        End If


    End Sub


    '***********************************************************
    '
    Friend Sub ClearAllLengthSegments()

        If EXE_Mode Then On Error Resume Next

        ' Erase leaves the arrays as Nothing. The next AddLengthSegment recreates them through
        ' ReDim Preserve.
        Erase mvarLengthSegmentLength
        Erase mvarLengthSegmentEndElev
        Erase mvarLengthSegmentLengthFeet
        Erase mvarLengthSegmentEndElevFeet

        mvarNumLengthSegments = 0
        mvarLengthTotal = 0
        mvarLengthTotalFeet = 0
        SinePipe = 0

    End Sub
    '
    '***********************************************************
    '
    Friend Function ClearErrorArray()

        ' Resets the count and leaves a fresh two-slot array, 0 and 1.
        mvarNumErrorArray = 0
        ReDim mvarErrorArray(1)

    End Function
    '***********************************************************
    '
    Friend Sub RenameConstraint(ByRef Index As Integer, ByRef NewName As String)

        ' Only indices from 1 to the constraint count are renamed; others are ignored.
        If Index > 0 And Index <= mvarNumConstraints Then
            mvarConstraintName(Index) = NewName
        End If

    End Sub
    '
    '***********************************************************
    '

    Private Sub ResetIDData()


        ' Saves LoadFlag, forces it True around IDChange and restores the caller's value, so an
        ' already-set flag is not cleared.
        If EXE_Mode Then On Error Resume Next

        Dim Executing As Boolean

        '******---- Store last setting of LoadFlag ----**********
        Executing = LoadFlag

        '**** turn on LoadFlag
        LoadFlag = True

        ' this is so that all range values can be
        ' updated before the set method is executed.
        IDChange()

        '******---- Reset LoadFlag to original state ----**********
        LoadFlag = Executing

    End Sub

    Private Sub SetPipeElevs()

        If EXE_Mode Then On Error Resume Next

        Dim counter As Integer

        'check for legitimate Units before blasting out the Conversion Factor
        If UnitsExist(mvarElevationUnits) Then

            ' Begin elevation and every segment end elevation are converted with one factor. With
            ' an unknown unit, the previous feet values are left as they were.
            mvarBeginElevationFeet = Units_Mod.Convert_To_Feet(mvarElevationUnits) * mvarBeginElevation

            For counter = 1 To mvarNumLengthSegments
                mvarLengthSegmentEndElevFeet(counter) = Units_Mod.Convert_To_Feet(mvarElevationUnits) * mvarLengthSegmentEndElev(counter)
            Next counter

            CalcSinePipe()
        Else
            'was undefined units so don't cause the conversion to toss error and just leave values
        End If

    End Sub
    '
    '***********************************************************
    '
    Friend Sub SetPipeLength()

        If EXE_Mode Then On Error Resume Next

        Dim counter As Integer
        'the follow can be done, but currently, anytime the total length value is set, the entire
        'network is updated, so there in no need to set the individual lengths until the network has
        'been updated.

        'check for legitimate Units before blasting out the Conversion Factor
        If UnitsExist(mvarLengthUnits) Then
            ' Segment lengths are summed in user units through Decimal.Add and converted once. For
            ' segments of 10 and 15 with a factor of 2, the total is 25 and the feet total is 50.
            mvarLengthTotal = 0
            mvarLengthTotalFeet = 0

            For counter = 1 To mvarNumLengthSegments
                mvarLengthTotal = Decimal.Add(mvarLengthTotal, mvarLengthSegmentLength(counter))

            Next counter

            mvarLengthTotalFeet = Units_Mod.Convert_To_Feet(mvarLengthUnits) * mvarLengthTotal

            ' The sine must be recomputed before the volume, and both depend on
            ' mvarLengthTotalFeet being already updated.
            CalcSinePipe()

            Dim force As Boolean = False
            CalcPipeVolume(force)

        Else

        End If

    End Sub
    '
    '***********************************************************
    '
    Private Sub CalcSinePipe()

        ' The sine is rise over total length. For 30 ft of rise over 100 ft it is 0.3, and 150 ft
        ' over 100 ft is clamped to 1. No segments, a flat pipe or zero length all give 0.
        If mvarNumLengthSegments = 0 Then
            SinePipe = 0
        ElseIf Not (Me.PipeElevationFeet(1) = Me.PipeElevationFeet(2)) And mvarLengthTotalFeet > 0 Then
            SinePipe = (Me.PipeElevationFeet(2) - Me.PipeElevationFeet(1)) / mvarLengthTotalFeet

            If SinePipe < -1.0F Then SinePipe = -1.0F
            If SinePipe > 1.0F Then SinePipe = 1.0F
        Else
            SinePipe = 0
        End If


    End Sub
    '
    Private Sub CalcPipeVolume(Optional ByRef ForceUpdate As Boolean = False)

        ' Volume is the reduced area times length in feet, so it must follow any length or
        ' diameter change.
        Volume = Me.Area(diaChangeEnum.diaSolverReduced) * Me.LengthTotalFeet

    End Sub
    '
    '***********************************************************
    '
    Friend Sub UpdateRangeSetForLinkedPipes()

    End Sub
    '
    '***********************************************************
    '
    Friend Sub UpdateOptimizedParams()

    End Sub
    '
    '***********************************************************
    '
    Friend Sub AddConstraint(ByRef Name As String)

        If EXE_Mode Then On Error Resume Next

        ' Empty or null names are ignored. Other names are stored trimmed in a 1-based array.
        If String.IsNullOrEmpty(Name) Then
            Exit Sub
        End If

        mvarNumConstraints = mvarNumConstraints + 1
        ReDim Preserve mvarConstraintName(mvarNumConstraints)
        mvarConstraintName(mvarNumConstraints) = Name.Trim()

    End Sub
    '
    '***********************************************************
    '
    Friend Sub DeleteConstraint(ByRef Index As Integer)

        If EXE_Mode Then On Error Resume Next

        ' The last name is moved into the deleted slot, so order is not kept. Deleting index 1
        ' from A, B, C gives C, B.
        mvarConstraintName(Index) = mvarConstraintName(mvarNumConstraints)
        mvarNumConstraints = mvarNumConstraints - 1

        If mvarNumConstraints > 0 Then
            ReDim Preserve mvarConstraintName(mvarNumConstraints)
        Else
            ' When the last constraint is removed, the array returns to the same two-slot shape
            ' that ClearConstraints leaves.
            ReDim mvarConstraintName(1)
        End If

    End Sub
    '
    '***********************************************************
    '
    Friend Sub ClearConstraints()

        ' Resets the count and leaves a fresh two-slot array, matching ClearErrorArray.
        mvarNumConstraints = 0
        ReDim mvarConstraintName(1)

    End Sub
    '
    '***********************************************************
    '

#End Region 'Private subs

  
End Class 'Pipe_Cls
#End Region 'Pipe_Cls
