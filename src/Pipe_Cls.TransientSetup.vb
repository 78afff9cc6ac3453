Option Strict Off
Option Explicit On

Imports DevExpress.Utils.Extensions
Imports CodeBase.SolveMod
Imports CodeBase.HeatTransferMod
Imports System.Math
Imports CodeBase.HT_Verify

Partial Friend Class Pipe_Cls

    'Purpose:  Setup the radial thermal grid of the pipe wall and initialize the node wall temperatures

    'NOTE:  we get the injected heat from the HeatTransfer object

    Friend Sub SetupTransientHeatTransfer()

        Dim LayerList As New List(Of wallNodeEnum)    'Final list of wall layer types
        Dim NumNonFluidLayers As Int32 = 0 ' Number of wall layers
        ' Fluid is entry 0, so LayerList positions match PivotPoint rows.
        LayerList.Add(wallNodeEnum.wallNodeFluid) 'first layer is always fluid

        'Add each applied wall layer, going from inside to outside
        For ResNo As Int32 = 1 To 6
            If mvarHTResistance(HTResistanceOrder(ResNo)).Applied <> 0 Then
                ' Resistance types 1 and 6 never become radial wall layers. Other types are cast
                ' straight to wallNodeEnum, so their numeric values must match.
                If mvarHTResistance(HTResistanceOrder(ResNo)).ResistanceType <> 1 AndAlso mvarHTResistance(HTResistanceOrder(ResNo)).ResistanceType <> 6 Then
                    LayerList.Add(CType(mvarHTResistance(HTResistanceOrder(ResNo)).ResistanceType, wallNodeEnum))
                    NumNonFluidLayers += 1
                End If
            End If
        Next ResNo

        'This is the linear feet length to enter at each Element in order to find the thermal
        ' material thickness at that section for that layer
        Dim PipeLengthVector As New List(Of Double)
        Dim DeltaPipeLengthVector As Double = 0.0
        Dim DeltaElementLength As Double = LengthTotalFeet / NSections
        Dim InterpolatePointsVector As New List(Of Double())
        'Interpolated pipe wall values at each element boundary
        Dim PivotPoint(6, NSections) As Double
        'Instead of the number of elements in the piping, here we take it from user
        'input on Pipe length vs Wall thickness tab
        Dim delta_X As Double = LengthTotalFeet / NumCompSections
        ' These are NSections + 1 boundary positions. For 100 ft and 4 sections they are 0, 25,
        ' 50, 75 and 100.
        For i As Int32 = 0 To NSections
            PipeLengthVector.Add(DeltaPipeLengthVector)
            DeltaPipeLengthVector = DeltaPipeLengthVector + DeltaElementLength
        Next i

        ' Do once for each of the Pipe wall locations 0-6
        For m As Integer = 0 To 6
            ' Every wall location's input stations restart at length 0.
            DeltaPipeLengthVector = 0.0
            'The wall values vs length index from user input are sent in an array of constant length arrays
            For XSec As Integer = 0 To NumCompSections
                ' The user input has NumCompSections + 1 stations spaced delta_X apart. That count
                ' can differ from NSections.
                InterpolatePointsVector.Add(New Double() {DeltaPipeLengthVector, PipeWallHT(m, XSec)})
                DeltaPipeLengthVector += delta_X
            Next XSec
            ' Interpolated at each of the elements using the user input PW values and their L indexes
            Dim interpSplinePoints As SortedList(Of Double, Double())
            interpSplinePoints = CommonNumbers.BuildSpline(InterpolatePointsVector, 3)
            Dim Y_interp_list As List(Of Double)
            ' The result index matches PipeLengthVector, which is one value per element boundary
            ' 0..NSections.
            Y_interp_list = CommonNumbers.InterpolateFromSpline(interpSplinePoints, PipeLengthVector)
            'Load Pipewall array with interpolated wall values
            For k As Int32 = 0 To NSections
                PivotPoint(m, k) = Y_interp_list(k)
            Next k

            ' Clears lists for next loop
            interpSplinePoints.Clear()
            ' Without this clear, the next wall location's spline would also include this
            ' location's points.
            InterpolatePointsVector.Clear()
        Next m

        'Setup the physical thermal grid

        'Number and types of radial thermal nodes
        'Find out how many layers of solid layers exist based on hardware selection
        mvarThermal_NumberRadialThermalNodes = (ComponentData.GasTranSettings.RadialNodesPerLayer * NumNonFluidLayers - NumNonFluidLayers) + 2

        ' The node count is NumNonFluidLayers * (RadialNodesPerLayer - 1) + 2. This equals the
        ' length of mvarThermal_InnerLayer built below. For 2 layers with 3 nodes per layer, that
        ' is 2 * 2 + 2 = 6 nodes.
        ReDim mvarThermal_MaterialRatio(mvarThermal_NumberRadialThermalNodes - 1)

        ReDim mvarThermal_NodeInjectedHeatPerLength(mvarThermal_NumberRadialThermalNodes - 1, NSections)

        'Setup input data for temperature calculations
        'Thermal Parameters
        ReDim mvarThermal_InnerLayerDensity(mvarThermal_NumberRadialThermalNodes - 1)
        ReDim mvarThermal_OuterLayerDensity(mvarThermal_NumberRadialThermalNodes - 1)
        ReDim mvarThermal_ComputationVolume(mvarThermal_NumberRadialThermalNodes - 1, NSections)
        ReDim mvarThermal_Mass(mvarThermal_NumberRadialThermalNodes - 1, NSections)

        'Computed Quantities
        ReDim mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, NSections)
        ReDim mvarThermal_TemperatureOld(mvarThermal_NumberRadialThermalNodes - 1, NSections)
        ReDim mvarThermal_RadialFluxFactor(mvarThermal_NumberRadialThermalNodes - 1, NSections)
        ReDim mvarThermal_AxialFluxFactor(mvarThermal_NumberRadialThermalNodes - 1, NSections)
        ReDim mvarThermal_RadialNodeType(mvarThermal_NumberRadialThermalNodes - 1)
        ReDim mvarThermal_NetHeatToNode(mvarThermal_NumberRadialThermalNodes - 1, NSections)

        'Build the inner layer list, expanding each layer to the applicable number of nodes per layer
        'First the inner layer
        mvarThermal_InnerLayer = New List(Of wallNodeEnum)
        For Each Lyr As wallNodeEnum In LayerList
            'for each layer
            Dim NodesPerLayer As Int32
            'Handle the fact that at layer interfaces, we double up on that node
            If Lyr = wallNodeEnum.wallNodeFluid Then
                NodesPerLayer = 2 'because interface between fluid and wall would be counted twice-once for beginning of first wall node and once for termination of fluid node
            Else
                NodesPerLayer = ComponentData.GasTranSettings.RadialNodesPerLayer - 1 'if not interface
            End If

            For k As Int32 = 0 To NodesPerLayer - 1
                mvarThermal_InnerLayer.Add(Lyr)
            Next k
        Next
        'Now the outer layer
        mvarThermal_OuterLayer = New List(Of wallNodeEnum)
        mvarThermal_OuterLayer.AddRange(mvarThermal_InnerLayer)
        ' The outer list is the inner list shifted by one node with External appended. So
        ' OuterLayer(i) = InnerLayer(i + 1), and both lists have one entry per node.
        mvarThermal_OuterLayer.RemoveAt(0)
        mvarThermal_OuterLayer.Add(wallNodeEnum.wallNodeExternal)

        'Assign the wall type to the nodes (inner and outer layers as needed
        'Fluid is always node 0
        'Internal surface is always node 1
        'all surface internal node types start at node 2
        For NodeNo As Int32 = 0 To mvarThermal_NumberRadialThermalNodes - 1
            If NodeNo = 0 Then
                mvarThermal_RadialNodeType(NodeNo) = ThermalRadialNodeType.Fluid
            ElseIf NodeNo = 1 Then
                mvarThermal_RadialNodeType(NodeNo) = ThermalRadialNodeType.InternalSurface
            ElseIf NodeNo = mvarThermal_NumberRadialThermalNodes - 1 Then
                mvarThermal_RadialNodeType(NodeNo) = ThermalRadialNodeType.ExternalSurface
            Else
                ' A node is an interface when the materials on its inner and outer halves differ.
                If mvarThermal_OuterLayer(NodeNo) <> mvarThermal_InnerLayer(NodeNo) Then
                    mvarThermal_RadialNodeType(NodeNo) = ThermalRadialNodeType.SolidInterface
                Else
                    mvarThermal_RadialNodeType(NodeNo) = ThermalRadialNodeType.SolidInterior
                End If
            End If
        Next NodeNo

        'Compute the distances from the fluid for each radial node
        Dim DistanceFromFluidVector As List(Of Double)
        DistanceFromFluidVector = New List(Of Double)
        Dim Distance As Double = 0.0
        ' Node 0, the fluid, sits at radius 0 and node 1 at half the reduced ID. Each solid layer
        ' then adds one equal step per node. The loop stops after recording the external node's
        ' radius, so there is exactly one distance per node.
        For Each OuterLyr As wallNodeEnum In mvarThermal_OuterLayer
            DistanceFromFluidVector.Add(Distance)
            If OuterLyr = wallNodeEnum.wallNodeFluid Then
                Distance += 0.5 * IDFeet(diaChangeEnum.diaSolverReduced)
            ElseIf OuterLyr = wallNodeEnum.wallNodeExternal Then
                'skip it
                Exit For
            Else
                ' Each layer's value is split evenly over RadialNodesPerLayer - 1 steps. For 3
                ' nodes per layer, a value of 0.02 gives steps of 0.01.
                Distance += HTResistance(OuterLyr)(diaChangeEnum.diaSolver) / (ComponentData.GasTranSettings.RadialNodesPerLayer - 1)
            End If
        Next

        Dim InnerHalfArea(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim OuterHalfArea(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim OuterSurfaceArea(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim ComputationVolumeHomogeneous(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim SurfaceArea(mvarThermal_NumberRadialThermalNodes - 1, NSections) As Double
        Dim AreaLaminar(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim InnerEdgeDistance(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim OuterEdgeDistance(mvarThermal_NumberRadialThermalNodes - 1) As Double
        Dim NodeDensity(mvarThermal_NumberRadialThermalNodes - 1) As Double

        For NodeNo As Int32 = 0 To mvarThermal_NumberRadialThermalNodes - 1
            Distance = 0.5 * IDFeet(diaChangeEnum.diaSolverReduced)
            'The outer edge of the cell is midway between this node and the next one
            Select Case mvarThermal_RadialNodeType(NodeNo)
                Case ThermalRadialNodeType.Fluid
                    ' The fluid cell reaches out to the inner surface radius.
                    OuterEdgeDistance(NodeNo) = DistanceFromFluidVector(1)
                Case ThermalRadialNodeType.ExternalSurface
                    ' The external cell's outer edge is its own radius, so its OuterHalfArea is
                    ' zero.
                    OuterEdgeDistance(NodeNo) = DistanceFromFluidVector(mvarThermal_NumberRadialThermalNodes - 1)
                Case Else
                    OuterEdgeDistance(NodeNo) = _
                        0.5 * (DistanceFromFluidVector(NodeNo) + DistanceFromFluidVector(NodeNo + 1))
            End Select

            'The inner edge of the cell is the outer edge of the previous node
            Dim ThisFactor As Double
            Select Case mvarThermal_RadialNodeType(NodeNo)
                ' Every other type reads node NodeNo - 1, so node 0 must be the node with type
                ' value 0.
                Case 0
                    InnerEdgeDistance(NodeNo) = 0.0
                Case Else
                    InnerEdgeDistance(NodeNo) = OuterEdgeDistance(NodeNo - 1)
            End Select

            'Compute the cross-sectional areas inside and outside of the node
            InnerHalfArea(NodeNo) = PI * (DistanceFromFluidVector(NodeNo) ^ 2 - InnerEdgeDistance(NodeNo) ^ 2)
            OuterHalfArea(NodeNo) = PI * (OuterEdgeDistance(NodeNo) ^ 2 - DistanceFromFluidVector(NodeNo) ^ 2)
            AreaLaminar(NodeNo) = InnerHalfArea(NodeNo) + OuterHalfArea(NodeNo)
            'Compute the material fraction in the inner half of the cell--each material fraction is independent of length
            mvarThermal_MaterialRatio(NodeNo) = InnerHalfArea(NodeNo) / AreaLaminar(NodeNo)
            OuterSurfaceArea(NodeNo) = DeltaElementLength * 2 * PI * OuterEdgeDistance(NodeNo)

            'Now set the density for each node that's solid-can then find the capacitance for each node
            ' based on the length of each element.
            Select Case mvarThermal_RadialNodeType(NodeNo)
                Case ThermalRadialNodeType.Fluid
                    NodeDensity(NodeNo) = 0.0
                Case ThermalRadialNodeType.SolidInterface
                    ' Densities are evaluated at temperature 0.0, not at the node's initial
                    ' temperature.
                    Dim InnerDensity As Double = GetDensityOfLayerAtTemp(mvarThermal_InnerLayer(NodeNo), 0.0)
                    Dim OuterDensity As Double = GetDensityOfLayerAtTemp(mvarThermal_OuterLayer(NodeNo), 0.0)
                    ' This is an area-weighted mix of the two materials. For a ratio of 0.4, the
                    ' density is 0.4 * inner + 0.6 * outer.
                    NodeDensity(NodeNo) = InnerDensity * mvarThermal_MaterialRatio(NodeNo) + OuterDensity * (1.0 - mvarThermal_MaterialRatio(NodeNo))
                Case ThermalRadialNodeType.InternalSurface, ThermalRadialNodeType.SolidInterior
                    ' At node 1 the inner layer is the fluid, so the first wall material comes
                    ' from the outer list.
                    NodeDensity(NodeNo) = GetDensityOfLayerAtTemp(mvarThermal_OuterLayer(NodeNo), 0.0)
                Case ThermalRadialNodeType.ExternalSurface
                    ' The outer list holds External at the last node, so the material comes from
                    ' the inner list.
                    NodeDensity(NodeNo) = GetDensityOfLayerAtTemp(mvarThermal_InnerLayer(NodeNo), 0.0)
            End Select

            ComputationVolumeHomogeneous(NodeNo) = AreaLaminar(NodeNo) * DeltaElementLength

            For XSec As Int32 = 0 To NSections
                'Set the injected heat portion in this particular grid location array
                If XSec = 0 Or XSec = NSections Then
                    ' The end stations own half an element each. With NSections = 4, the weights
                    ' 0.5 + 1 + 1 + 1 + 0.5 sum back to 4 full elements.
                    ThisFactor = 0.5
                Else
                    ThisFactor = 1.0
                End If
                mvarThermal_NodeInjectedHeatPerLength(NodeNo, XSec) = GetNodeInjectedHeatPerLength(NodeNo) * ThisFactor

                SurfaceArea(NodeNo, XSec) = ThisFactor * OuterSurfaceArea(NodeNo)
                mvarThermal_ComputationVolume(NodeNo, XSec) = ThisFactor * ComputationVolumeHomogeneous(NodeNo)

                mvarThermal_Mass(NodeNo, XSec) = _
                    NodeDensity(NodeNo) * mvarThermal_ComputationVolume(NodeNo, XSec)

                Select Case mvarThermal_RadialNodeType(NodeNo)

                    ' The fluid and external nodes exchange heat through a surface area. The
                    ' others use the cylindrical conduction factor, which needs a nonzero radius
                    ' at NodeNo; the fluid node's radius is 0.
                    Case ThermalRadialNodeType.Fluid, ThermalRadialNodeType.ExternalSurface
                        mvarThermal_RadialFluxFactor(NodeNo, XSec) = SurfaceArea(NodeNo, XSec)
                    Case Else
                        mvarThermal_RadialFluxFactor(NodeNo, XSec) = _
                            2 * PI * ThisFactor * DeltaElementLength / Log(DistanceFromFluidVector(NodeNo + 1) / DistanceFromFluidVector(NodeNo))

                End Select

                If XSec = NSections Then
                    ' The last station has no downstream neighbour, so no axial conduction leaves
                    ' it.
                    mvarThermal_AxialFluxFactor(NodeNo, XSec) = 0.0
                Else
                    mvarThermal_AxialFluxFactor(NodeNo, XSec) = AreaLaminar(NodeNo) / DeltaElementLength
                End If

                'Initial temperature of the node from the interpolated wall values
                Select Case mvarThermal_RadialNodeType(NodeNo)
                    Case ThermalRadialNodeType.Fluid
                        ' Node 0 is the fluid, so it reads PivotPoint row 0, the fluid row,
                        ' because LayerList starts with fluid.
                        mvarThermal_TemperatureOld(NodeNo, XSec) = PivotPoint(NodeNo, XSec)
                    Case ThermalRadialNodeType.InternalSurface, ThermalRadialNodeType.SolidInterface, ThermalRadialNodeType.ExternalSurface

                        Dim index As Int32
                        If mvarThermal_RadialNodeType(NodeNo) = ThermalRadialNodeType.ExternalSurface Then
                            ' The external surface takes the row one past the last wall layer.
                            index = LayerList.Count
                        Else
                            ' The LayerList position of the node's outer material is also its
                            ' PivotPoint row. If the same material appears twice in LayerList,
                            ' FindIndex returns the first occurrence.
                            index = LayerList.FindIndex(Function(x) x = mvarThermal_OuterLayer(NodeNo))
                        End If

                        mvarThermal_TemperatureOld(NodeNo, XSec) = _
                            PivotPoint(index, XSec)
                    Case ThermalRadialNodeType.SolidInterior

                        Dim AboveLayerIndex As Int32 = LayerList.FindIndex(Function(x) x = mvarThermal_OuterLayer(NodeNo))
                        ' PivotPoint row AboveLayerIndex holds the layer's inner boundary and the
                        ' next row holds its outer boundary. The interior node is placed between
                        ' those two temperatures.
                        Dim BelowLayerIndex As Int32 = (AboveLayerIndex) + 1 ' add 1 to get to layer beneath layer above
                        Dim temp_a As Double = PivotPoint(AboveLayerIndex, XSec)
                        Dim temp_b As Double = PivotPoint(BelowLayerIndex, XSec)
                        ' Equal boundary temperatures would make temp_a - temp_b zero in the
                        ' conductivity slope below, so the node takes that temperature directly.
                        If temp_a = temp_b Then
                            mvarThermal_TemperatureOld(NodeNo, XSec) = temp_a
                            Exit Select 'skip calc if the same
                        End If

                        ' This is the node number where the node's layer starts. For
                        ' RadialNodesPerLayer = 3 and AboveLayerIndex = 2, indx_a = 1 * 2 + 1 = 3
                        ' and indx_b = 5, so the layer spans nodes 3 to 5.
                        Dim indx_a As Int32 = ((AboveLayerIndex) - 1) * (ComponentData.GasTranSettings.RadialNodesPerLayer - 1) + 1

                        Dim indx_b As Int32 = indx_a + (ComponentData.GasTranSettings.RadialNodesPerLayer - 1)
                        Dim rad_indx_a As Double = DistanceFromFluidVector(indx_a)
                        Dim rad_indx_b As Double = DistanceFromFluidVector(indx_b)
                        Dim cond_a, cond_b, cond_coef, cond_incpt, m1, m2 As Double
                        'Solve for the temperature at the node radius between two known layer temperatures,
                        'with the conductivity varying linearly with temperature and a constant radial heat flow

                        cond_a = GetConductivityOfLayerAtTemp(mvarThermal_OuterLayer(NodeNo), temp_a)
                        cond_b = GetConductivityOfLayerAtTemp(mvarThermal_OuterLayer(NodeNo), temp_b)
                        If cond_a = cond_b Then

                            ' Constant conductivity gives the logarithmic profile T = temp_b +
                            ' (temp_a - temp_b) * Log(r / rad_indx_b) / Log(rad_indx_a /
                            ' rad_indx_b).
                            m1 = (cond_a * (temp_a - temp_b)) / (Log(rad_indx_a / rad_indx_b))
                            m2 = cond_a * temp_b - m1 * Log(rad_indx_b)
                            mvarThermal_TemperatureOld(NodeNo, XSec) = (temp_a - temp_b) *
                                Log(DistanceFromFluidVector(NodeNo) / rad_indx_b) / Log(rad_indx_a / rad_indx_b) + temp_b
                        Else
                            cond_coef = (cond_a - cond_b) / (temp_a - temp_b) 'conductivity factor that converts dT to conductivity
                            cond_incpt = cond_a - cond_coef * temp_a 'conductivity = cond_coef * temp + cond_incpt = cond_a at temp_a.
                            ' m1 is the change in the integrated conductivity between the two
                            ' boundaries divided by Log(rad_indx_a / rad_indx_b). m2 makes the
                            ' profile pass through temp_b at rad_indx_b.
                            m1 = ((cond_incpt + 0.5 * cond_coef * (temp_a + temp_b)) * (temp_a - temp_b)) / Log(rad_indx_a / rad_indx_b)
                            m2 = (cond_incpt + 0.5 * cond_coef * temp_b) * temp_b - m1 * Log(rad_indx_b)
                            ' With conductivity linear in temperature, k = cond_coef * T +
                            ' cond_incpt, steady radial conduction makes cond_incpt * T + 0.5 *
                            ' cond_coef * T ^ 2 equal to m1 * Log(r) + m2. This takes the positive
                            ' root of that quadratic. A negative discriminant gives NaN.
                            mvarThermal_TemperatureOld(NodeNo, XSec) =
                                (-cond_incpt + Sqrt((cond_incpt ^ 2 + 2 * cond_coef * _
                                (m1 * Log(DistanceFromFluidVector(NodeNo)) + m2)))) / cond_coef
                        End If

                End Select

                ' New starts equal to Old so the first time step reads consistent values.
                mvarThermal_TemperatureNew(NodeNo, XSec) = mvarThermal_TemperatureOld(NodeNo, XSec)
            Next XSec
        Next NodeNo

        'Setup backwards links to node numbers
        mvarWallDensityIndex = mvarWallConductivityIndex
        ' Density and specific heat share the conductivity index.
        mvarWallSpecificHeatIndex = mvarWallConductivityIndex

        'Initialize data for VBC's--flags signifying status
        mvarThermal_MaximumStabilityNumber = 0.0
        mvarThermal_MaxTempStabilityViolation = 0.0

        'Done with the heat transfer arrays

    End Sub

    ''' <summary>
    ''' Sizes the transient arrays, fills every section's gas state, and copies it into the Old
    ''' arrays. The wall grid is built afterwards.
    ''' </summary>
    Friend Sub SetupTransientData_XStream(ByRef ClearMessagesFlag As Object)

        Dim XSec As Int32

        Dim ZSection As Double
        Dim Length_per_Section As Double   '  feet length per each section
        Dim xStrDz As New List(Of Double)
        Dim xStrTypeUsed As Int32 = 3

        ' The arrays must be sized before any section value is written below.
        DimensionTransientPropertyArrays()

        ZSection = 0.0
        Length_per_Section = LengthTotalFeet / NSections

        ' These are the NSections + 1 station positions that the mapped solution is sampled at.
        For XSec = 0 To NSections
            xStrDz.Add(ZSection)
            ZSection = ZSection + Length_per_Section ' Increment length by length_per_section
        Next

        If ComponentData.GasTranSettings.ByPassAFTArrowSteady Then
            'set fixed pressure and velocity values

            For XSec = 0 To NSections
                mvarPStaticSecNew(XSec) = ComponentData.GasTranSettings.BypassArrowInitialPressure_psia

                mvarVelSecNew(XSec) = ComponentData.GasTranSettings.BypassArrowInitialVelocity_fps
                mvarRhoStaticSecNew(XSec) = SolverGasTransFluidProperties.XStream_Density_Static(
                    ComponentData.GasTranSettings.BypassArrowInitialPressure_psia, ComponentData.GasTranSettings.BypassArrowInitialTemperature_rankine, -1)
            Next
        Else
            'map pressure, velocity and density values from the solution at this time step
            SolverGasTransLoop.MapTransientArray(PipeIndex, xStrDz, "p", mvarPStaticSecNew, xStrTypeUsed)
            SolverGasTransLoop.MapTransientArray(PipeIndex, xStrDz, "V", mvarVelSecNew, xStrTypeUsed)
            SolverGasTransLoop.MapTransientArray(PipeIndex, xStrDz, "rho", mvarRhoStaticSecNew, xStrTypeUsed)

        End If

        ' The loop is bounded by the pressure array, so the other section arrays must be at least
        ' that long.
        For XSec = 0 To mvarPStaticSecNew.Length - 1
            mvarGammaSecNew(XSec) = SolverGasTransFluidProperties.XStream_Gamma(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec))
            mvarSonicVelStaticSecNew(XSec) = SolverGasTransFluidProperties.XStream_SonicVelocity(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec))
            mvarTStaticSecNew(XSec) = SolverGasTransFluidProperties.XStream_Temp_Static(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec), -1)
            mvarEnthalpyStaticSecNew(XSec) = SolverGasTransFluidProperties.XStream_Enthalpy_Static(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec), -1)
            mvarCpSpecificHeatSecNew(XSec) = SolverGasTransFluidProperties.XStream_Cp_SpecificHeat(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec))
            mvarBetaSecNew(XSec) = SolverGasTransFluidProperties.XStream_Beta(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec))

            ' A zero sonic velocity makes Mach infinite or NaN, and that carries into every
            ' stagnation value below.
            mvarMachSecNew(XSec) = mvarVelSecNew(XSec) / mvarSonicVelStaticSecNew(XSec)

            mvarPStagSecNew(XSec) = mvarPStaticSecNew(XSec) * (1 + (mvarGammaSecNew(XSec) - 1.0) * mvarMachSecNew(XSec) ^ 2 / 2.0) ^ (mvarGammaSecNew(XSec) / (mvarGammaSecNew(XSec) - 1.0))
            ' For gamma = 1.4 and Mach 0.5, the factor is 1 + 0.2 * 0.25 = 1.05.
            mvarTStagSecNew(XSec) = mvarTStaticSecNew(XSec) * (1 + ((mvarGammaSecNew(XSec) - 1.0) * (mvarMachSecNew(XSec) ^ 2) / 2))
            ' Add KE Sp Enthalpy to Sp Enthalpy to get Sp Enthalpy Stag
            mvarEnthalpyStagSecNew(XSec) = mvarEnthalpyStaticSecNew(XSec) + 0.5 * mvarVelSecNew(XSec) ^ 2 / GasProperties_Mod.GcJ
            mvarRhoStagSecNew(XSec) = mvarRhoStaticSecNew(XSec) * (1 + (mvarGammaSecNew(XSec) - 1.0) * mvarMachSecNew(XSec) ^ 2 / 2.0) ^ (1.0 / (mvarGammaSecNew(XSec) - 1.0))
            ' The second argument is mass flow, density times velocity times the reduced flow
            ' area.
            mvarREUpSecNew(XSec) = SOLVMOD2.Re_Arrow(PipeIndex, mvarRhoStaticSecNew(XSec) * mvarVelSecNew(XSec) * Area(diaChangeEnum.diaSolverReduced), mvarTStaticSecNew(XSec), mvarPStaticSecNew(XSec), False, False, 0, 0, 0, 0)
            mvarDynamicViscositySecNew(XSec) = SolverGasTransFluidProperties.XStream_DynamicViscosity(mvarPStaticSecNew(XSec), mvarRhoStaticSecNew(XSec))

            'TEMPERATURE_Saturation is not a function of velocity (will need to adjust to account for velocity effect.
            mvarTemperatureSaturationSecNew(XSec) = SolverGasTransFluidProperties.XStream_Temperature_Saturation(mvarPStaticSecNew(XSec))
            ' This is negative when the static temperature is below saturation.
            mvarTemperatureSuperheatSecNew(XSec) = mvarTStaticSecNew(XSec) - mvarTemperatureSaturationSecNew(XSec)

        Next

        For XSec = 0 To NSections
            mvarPStaticSecOld(XSec) = mvarPStaticSecNew(XSec)
            mvarPStagSecOld(XSec) = mvarPStagSecNew(XSec)
            mvarTStaticSecOld(XSec) = mvarTStaticSecNew(XSec)
            mvarTStagSecOld(XSec) = mvarTStagSecNew(XSec)
            mvarEnthalpyStaticSecOld(XSec) = mvarEnthalpyStaticSecNew(XSec)
            mvarEnthalpyStagSecOld(XSec) = mvarEnthalpyStagSecNew(XSec)
            ' Every section starts with the same pipe flow, not a per-section value.
            mvarFlowUpSecOld(XSec) = OutputFlowPipe
            mvarVelSecOld(XSec) = mvarVelSecNew(XSec)
            mvarMachSecOld(XSec) = mvarMachSecNew(XSec)
            mvarRhoStaticSecOld(XSec) = mvarRhoStaticSecNew(XSec)
            mvarRhoStagSecOld(XSec) = mvarRhoStagSecNew(XSec)
            mvarREUpSecOld(XSec) = mvarREUpSecNew(XSec)
            mvarSonicVelStaticSecOld(XSec) = mvarSonicVelStaticSecNew(XSec)
            mvarBetaSecOld(XSec) = mvarBetaSecNew(XSec)
            mvarGammaSecOld(XSec) = mvarGammaSecNew(XSec)
            mvarCpSpecificHeatSecOld(XSec) = mvarCpSpecificHeatSecNew(XSec)
            mvarTStagSecOld(XSec) = mvarTStagSecNew(XSec)
            If XSec = 0 Then
                mvarZSec(XSec) = PipeElevationFeet(1)
            ElseIf XSec = NSections Then
                mvarZSec(XSec) = PipeElevationFeet(2)
            Else
                If mvarNumLengthSegments = 1 Then
                    ' A single length segment is interpolated linearly between the two end
                    ' elevations.
                    mvarZSec(XSec) = CommonNumbers.Interpolate_Y(XSec, 0, NSections, PipeElevationFeet(1), PipeElevationFeet(2))
                Else
                    ' Other cases read the elevation at that station's distance. For 100 ft and 4
                    ' sections, XSec 1 reads at 25 ft. The value passes through Single, so
                    ' precision drops to single.
                    mvarZSec(XSec) = IntermedElevFt(CSng(LengthTotalFeet * CDbl(XSec) / CDbl(NSections)))
                End If
            End If
            If XSec > 0 Then
                'ZSec() must be called with an index that has a Z value, so n must go to NSections
                'or you get an out of range index.
                mvarDZ(XSec) = ZSec(XSec - 1) - ZSec(XSec)
            End If
        Next XSec
        ' The wall grid is set up after this. InitializeMaxMinValues_xStream reads
        ' mvarThermal_TemperatureNew, so it must run after this method.
        SetupTransOutSections()

        'Setup algorithmic heat transfer data
        If HeatTransferModel > HTModels.HTModel_Constant_Surface Then SetupTransientHeatTransfer()

    End Sub

    ''' <summary>
    ''' Valid fluid numbers are 1..mvarNumConcentrations. Out of range, the getter returns 0.
    ''' </summary>
    Friend Property GetSavedConc(FluidNumber As Integer) As Double
        Get
            If FluidNumber > 0 And FluidNumber <= mvarNumConcentrations Then
                GetSavedConc = mvarOutputConcSave(FluidNumber)
            End If
        End Get
        Set(value As Double)

        End Set
    End Property

    ''' <summary>
    ''' Seeds each running maximum and minimum with the current New value and a time of 0. It needs
    ''' the section arrays and, for grid models, the wall grid to be set up first.
    ''' </summary>
    Friend Sub InitializeMaxMinValues_xStream()

        Dim SecNo As Int32

        For SecNo = 0 To NSections
            mvarPStaticSecMax(SecNo) = mvarPStaticSecNew(SecNo)
            mvarPStaticSecMin(SecNo) = mvarPStaticSecNew(SecNo)
            mvarPStaticSecMaxTime(SecNo) = 0
            mvarPStaticSecMinTime(SecNo) = 0
            mvarPStagSecMax(SecNo) = mvarPStagSecNew(SecNo)
            mvarPStagSecMin(SecNo) = mvarPStagSecNew(SecNo)
            mvarPStagSecMaxTime(SecNo) = 0
            mvarPStagSecMinTime(SecNo) = 0
            mvarTStaticSecMax(SecNo) = mvarTStaticSecNew(SecNo)
            mvarTStaticSecMin(SecNo) = mvarTStaticSecNew(SecNo)
            mvarTStaticSecMaxTime(SecNo) = 0
            mvarTStaticSecMinTime(SecNo) = 0
            mvarTStagSecMax(SecNo) = mvarTStagSecNew(SecNo)
            mvarTStagSecMin(SecNo) = mvarTStagSecNew(SecNo)
            mvarTStagSecMaxTime(SecNo) = 0
            mvarTStagSecMinTime(SecNo) = 0
            mvarEnthalpyStaticSecMax(SecNo) = mvarEnthalpyStaticSecNew(SecNo)
            mvarEnthalpyStaticSecMin(SecNo) = mvarEnthalpyStaticSecNew(SecNo)
            mvarEnthalpyStaticSecMaxTime(SecNo) = 0
            mvarEnthalpyStaticSecMinTime(SecNo) = 0
            mvarEnthalpyStagSecMax(SecNo) = mvarEnthalpyStagSecNew(SecNo)
            mvarEnthalpyStagSecMin(SecNo) = mvarEnthalpyStagSecNew(SecNo)
            mvarEnthalpyStagSecMaxTime(SecNo) = 0
            mvarEnthalpyStagSecMinTime(SecNo) = 0
            mvarFlowUpSecMax(SecNo) = OutputFlowPipe
            mvarFlowUpSecMin(SecNo) = OutputFlowPipe
            mvarFlowUpSecMaxTime(SecNo) = 0
            mvarFlowUpSecMinTime(SecNo) = 0
            mvarVelSecMax(SecNo) = mvarVelSecNew(SecNo)
            mvarVelSecMin(SecNo) = mvarVelSecNew(SecNo)
            mvarVelSecMaxTime(SecNo) = 0
            mvarVelSecMinTime(SecNo) = 0
            mvarMachSecMax(SecNo) = mvarMachSecNew(SecNo)
            mvarMachSecMin(SecNo) = mvarMachSecNew(SecNo)
            mvarMachSecMaxTime(SecNo) = 0
            mvarMachSecMinTime(SecNo) = 0
            mvarRhoStaticSecMax(SecNo) = mvarRhoStaticSecNew(SecNo)
            mvarRhoStaticSecMin(SecNo) = mvarRhoStaticSecNew(SecNo)
            mvarRhoStaticSecMaxTime(SecNo) = 0
            mvarRhoStaticSecMinTime(SecNo) = 0
            mvarRhoStagSecMax(SecNo) = mvarRhoStagSecNew(SecNo)
            mvarRhoStagSecMin(SecNo) = mvarRhoStagSecNew(SecNo)
            mvarRhoStagSecMaxTime(SecNo) = 0
            mvarRhoStagSecMinTime(SecNo) = 0
            mvarREUpSecMax(SecNo) = mvarREUpSecNew(SecNo)
            mvarREUpSecMin(SecNo) = mvarREUpSecNew(SecNo)
            mvarREUpSecMaxTime(SecNo) = 0
            mvarREUpSecMinTime(SecNo) = 0
            mvarSonicVelStaticSecMax(SecNo) = mvarSonicVelStaticSecNew(SecNo)
            mvarSonicVelStaticSecMin(SecNo) = mvarSonicVelStaticSecNew(SecNo)
            mvarSonicVelStaticSecMaxTime(SecNo) = 0
            mvarSonicVelStaticSecMinTime(SecNo) = 0
            mvarBetaSecMax(SecNo) = mvarBetaSecNew(SecNo)
            mvarBetaSecMin(SecNo) = mvarBetaSecNew(SecNo)
            mvarBetaSecMaxTime(SecNo) = 0
            mvarBetaSecMinTime(SecNo) = 0
            mvarGammaSecMax(SecNo) = mvarGammaSecNew(SecNo)
            mvarGammaSecMin(SecNo) = mvarGammaSecNew(SecNo)
            mvarGammaSecMaxTime(SecNo) = 0
            mvarGammaSecMinTime(SecNo) = 0
            mvarCpSpecificHeatSecMax(SecNo) = mvarCpSpecificHeatSecNew(SecNo)
            mvarCpSpecificHeatSecMin(SecNo) = mvarCpSpecificHeatSecNew(SecNo)
            mvarCpSpecificHeatSecMaxTime(SecNo) = 0
            mvarCpSpecificHeatSecMinTime(SecNo) = 0
            mvarDynamicViscositySecMax(SecNo) = mvarDynamicViscositySecNew(SecNo)
            mvarDynamicViscositySecMin(SecNo) = mvarDynamicViscositySecNew(SecNo)
            mvarDynamicViscositySecMaxTime(SecNo) = 0
            mvarDynamicViscositySecMinTime(SecNo) = 0
            mvarTemperatureSaturationSecMax(SecNo) = mvarTemperatureSaturationSecNew(SecNo)
            mvarTemperatureSaturationSecMin(SecNo) = mvarTemperatureSaturationSecNew(SecNo)
            mvarTemperatureSaturationSecMaxTime(SecNo) = 0
            mvarTemperatureSaturationSecMinTime(SecNo) = 0
            mvarTemperatureSuperheatSecMax(SecNo) = mvarTemperatureSuperheatSecNew(SecNo)
            mvarTemperatureSuperheatSecMin(SecNo) = mvarTemperatureSuperheatSecNew(SecNo)
            mvarTemperatureSuperheatSecMaxTime(SecNo) = 0
            mvarTemperatureSuperheatSecMinTime(SecNo) = 0
            ' The wall grid exists only for these models. Node 1 is the inner surface and the last
            ' node is the outer surface.
            If HeatTransferModel > HTModels.HTModel_Constant_Surface Then
                'USING THE COMPUTATIONAL GRID
                mvarTemperatureInnerSurfSecMax(SecNo) = mvarThermal_TemperatureNew(1, SecNo)
                mvarTemperatureInnerSurfSecMin(SecNo) = mvarThermal_TemperatureNew(1, SecNo)
                mvarTemperatureInnerSurfSecMaxTime(SecNo) = 0
                mvarTemperatureInnerSurfSecMinTime(SecNo) = 0
                mvarTemperatureOuterSurfSecMax(SecNo) = mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, SecNo)
                mvarTemperatureOuterSurfSecMin(SecNo) = mvarThermal_TemperatureNew(mvarThermal_NumberRadialThermalNodes - 1, SecNo)
                mvarTemperatureOuterSurfSecMaxTime(SecNo) = 0
                mvarTemperatureOuterSurfSecMinTime(SecNo) = 0
            End If
        Next SecNo

    End Sub

    Friend Sub ClearOutput()

        Dim Index As Int32 = 0

        ' Only indices 1 and 2 are cleared.
        For Index = 1 To 2
            OutputASonic(Index) = 0
            OutputEnthalpyStag(Index) = 0
            OutputGamma(Index) = 0
            OutputMachNumber(Index) = 0
            OutputPressureStag(Index) = 0
            OutputRg(Index) = 0
            OutputRhoStatic(Index) = 0
            OutputTemperatureStag(Index) = 0
            OutputZ(Index) = 0
            OutputTemperatureStatic(Index) = 0
            OutputPressureStatic(Index) = 0
        Next Index
        OutputFlowPipe = 0

    End Sub

    Friend Property OutputConc(ByVal FluidNumber As Integer) As Double
        Get

            ' An out-of-range fluid number returns 0. The setter ignores out-of-range values.
            If FluidNumber > 0 And FluidNumber <= mvarNumConcentrations Then
                OutputConc = mvarOutputConc(FluidNumber)

            End If

        End Get
        Set(Value As Double)
            If FluidNumber > 0 And FluidNumber <= mvarNumConcentrations Then
                mvarOutputConc(FluidNumber) = Value

            End If
        End Set
    End Property


End Class
