' Property procedures for one pipe: cross-section geometry, diameter, area, roughness, length and
' elevation segments, heat-transfer values, tag and name, and vertex coordinates. Setters for
' dimensions and their units start the matching recalculation (CalcPipeArea, DuctSizeChange,
' IDChange, RoughnessChange, SetPipeLength, SetPipeElevs, CalcSinePipe), mostly only once
' UnitsExist accepts the relevant unit string, so a value and its units can be set in either
' order. Diameter, area, eps and roughness getters take a diaChangeEnum selector that picks the
' user-input value or the solver value, optionally reduced by internal insulation or by a
' percentage ScalingFactor. Indexed arrays are 1-based with a stored count, and out-of-range
' indexes return the type's default instead of raising. Many accessors switch to On Error Resume
' Next only when EXE_Mode is set.
Option Strict Off
Option Explicit On


Imports EGIS.Network
Imports EGIS.ShapeFileLib
Imports EGIS.Controls
Imports EGIS.Projecting
Imports Northwoods.Go
Imports Northwoods.Go.Draw

Partial Friend Class Pipe_Cls

#Region "   Property Procedures"


    '******************************************************************************
    'Sets a value representing the Pipe cross section.
    'Physical Parameters:
    '   0 – Pipe                                                Solver Parameters
    '   1 – Upper Semicircle Half Arch                          P18
    '   2 – Lower Semicircle Arch                               P17
    '   3 - Circular Arch                                       P19
    '   4 – Rectangular                                         P1
    '   10-99 – Multidimensional Pipe (see also NumMDParams)    P2-P16
    Friend Property Geometry() As Integer
        Get
            Geometry = mvarGeometry
        End Get
        Set(ByVal Value As Integer)
            ' Errors are swallowed only when EXE_Mode is true; otherwise they reach the caller.
            ' The equality check below stops an unchanged geometry from starting a full area
            ' recalculation.
            If EXE_Mode Then On Error Resume Next
            If mvarGeometry = Value Then Exit Property
            mvarGeometry = Value
            ' Area depends on which cross-section formula applies, so a geometry change must
            ' recompute it from the input dimensions.
            CalcPipeArea(diaChangeEnum.diaInput, False)            'force area recalc
        End Set
    End Property
    ''' <summary>
    ''' Index runs from 1 to mvarNumMDParameters; any other index leaves the result at 0.
    ''' </summary>
    Friend ReadOnly Property MDParam(ByVal Index As Integer) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumMDParameters Then
                MDParam = mvarMDParameters(Index)
            End If
        End Get
    End Property
    ''' <summary>
    ''' First non-circular dimension. Zero or negative input is stored as 0, so -2.5 becomes 0.
    ''' </summary>
    Friend Property NonCylinderDimension1() As Single
        Get
            NonCylinderDimension1 = mvarNonCylinderDimension1
        End Get
        Set(ByVal Value As Single)

            If mvarNonCylinderDimension1 = Value Then Exit Property
            ' The guard above compares the raw Value, so setting -1 while 0 is stored passes the
            ' guard, stores 0 again and repeats the recalculation.
            If Value > 0 Then mvarNonCylinderDimension1 = Value Else mvarNonCylinderDimension1 = 0

            ' Recalculation waits until the units are valid. A dimension loaded before its units
            ' is stored but not used, and the units setter below runs the recalculation later.
            ' Geometry 4 takes the DuctSizeChange path; all other geometries recompute area
            ' directly.
            If UnitsExist(mvarNonCylinderDimension1Units) Then
                Select Case Geometry
                    Case 4
                        DuctSizeChange()
                    Case Else
                        CalcPipeArea(diaChangeEnum.diaInput, False)
                End Select
            End If
        End Set
    End Property
    ''' <summary>
    ''' Second non-circular dimension. It keeps the same clamping, units gate and geometry-4
    ''' branching as the first.
    ''' </summary>
    Friend Property NonCylinderDimension2() As Single
        Get
            NonCylinderDimension2 = mvarNonCylinderDimension2
        End Get
        Set(ByVal Value As Single)
            If mvarNonCylinderDimension2 = Value Then Exit Property
            If Value > 0 Then mvarNonCylinderDimension2 = Value Else mvarNonCylinderDimension2 = 0

            If UnitsExist(mvarNonCylinderDimension2Units) Then
                Select Case Geometry
                    Case 4
                        DuctSizeChange()
                    Case Else
                        CalcPipeArea(diaChangeEnum.diaInput, False)
                End Select
            End If
        End Set
    End Property
    Friend Property NonCylinderDimension1Units() As String
        Get
            NonCylinderDimension1Units = mvarNonCylinderDimension1Units
        End Get
        Set(ByVal Value As String)

            ' Any string is stored, including one UnitsExist rejects. Only a recognised unit
            ' starts the recalculation with the current dimension value.
            If mvarNonCylinderDimension1Units = Value Then Exit Property
            mvarNonCylinderDimension1Units = Value

            If UnitsExist(mvarNonCylinderDimension1Units) Then
                Select Case Geometry
                    Case 4
                        DuctSizeChange()
                    Case Else
                        CalcPipeArea(diaChangeEnum.diaInput, False)
                End Select
            End If

        End Set
    End Property
    Friend Property NonCylinderDimension2Units() As String
        Get
            NonCylinderDimension2Units = mvarNonCylinderDimension2Units
        End Get
        Set(ByVal Value As String)
            ' This mirrors NonCylinderDimension1Units for the second dimension, so setting either
            ' units value alone is enough to recompute the area.
            If mvarNonCylinderDimension2Units = Value Then Exit Property
            mvarNonCylinderDimension2Units = Value

            If UnitsExist(mvarNonCylinderDimension2Units) Then
                Select Case Geometry
                    Case 4
                        DuctSizeChange()
                    Case Else
                        CalcPipeArea(diaChangeEnum.diaInput, False)
                End Select
            End If
        End Set
    End Property
    '******************************************************************************
    'Read-only property to return the Number of Multi-dimension array members
    Friend ReadOnly Property NumMDParams() As Integer
        Get
            NumMDParams = mvarNumMDParameters
        End Get
    End Property
    '******************************************************************************
    'Friend Sets/returns the total pipe heat flux (W/ft2)
    Friend Property PipeHeatFlux() As Single
        Get
            PipeHeatFlux = mvarPipeHeatFlux
        End Get
        Set(ByVal Value As Single)
            mvarPipeHeatFlux = Value
        End Set
    End Property
    Friend ReadOnly Property PipeHeatFluxWithConvection() As Single
        Get
            ' Read-only here; the value is written elsewhere in the class.
            PipeHeatFluxWithConvection = mvarPipeHeatFluxWithConvection
        End Get

    End Property

    Friend Property PipeHeatRate() As Single
        Get
            PipeHeatRate = mvarPipeHeatRate
        End Get
        Set(ByVal Value As Single)
            mvarPipeHeatRate = Value
        End Set
    End Property
    '******************************************************************************
    Friend Overloads Property PipeWallHT() As PipeHeatTransfer
        Get
            ' The wall heat-transfer object is returned and stored as a reference, with errors
            ' suppressed in EXE_Mode.
            If EXE_Mode Then On Error Resume Next
            PipeWallHT = mvarPipeWallHT
        End Get

        Set(ByVal value As PipeHeatTransfer)
            If EXE_Mode Then On Error Resume Next
            mvarPipeWallHT = value
        End Set
    End Property
    '******************************************************************************
    Friend Property SpecialCondition() As Integer
        Get
            SpecialCondition = mvarSpecialCondition
        End Get
        Set(ByVal Value As Integer)
            mvarSpecialCondition = Value
            ' The solver copy is overwritten on every set, so both values always match right after
            ' this setter runs.
            SpecialConditionSolver = mvarSpecialCondition
        End Set
    End Property
    ' **********************************************************************************************************
    Friend Property ThicknessUnits() As String
        Get
            ThicknessUnits = mvarThicknessUnits
        End Get
        Set(ByVal Value As String)
            mvarThicknessUnits = Value
            ' Only resistance entries 2 through 5 receive the new units; any other entries in
            ' mvarHTResistance keep theirs.
            For iSect As Integer = 2 To 5
                mvarHTResistance(iSect).ThicknessUnits = mvarThicknessUnits
            Next
        End Set
    End Property
    ' **********************************************************************************************************
    Friend Property TransientOutputSectionsUser(ByVal Index As Integer) As Integer
        Get
            TransientOutputSectionsUser = mvarTransientOutputSectionsUser(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarTransientOutputSectionsUser(Index) = Value
            ' The value is stored first and then checked against the current NSections. With
            ' NSections = 10, a request for 12 is stored as -1. Values up to NSections, including
            ' negatives, are kept. Index itself is not range-checked.
            If mvarTransientOutputSectionsUser(Index) > NSections Then mvarTransientOutputSectionsUser(Index) = -1
        End Set
    End Property
    '******************************************************************************
    ''' <summary>Beginning elevation of pipe.</summary>
    ''' <remarks>The elevation units must be defined before using this property.</remarks>
    Friend Property BeginElevation() As Single
        Get
            BeginElevation = mvarBeginElevation
        End Get
        Set(ByVal Value As Single)
            ' The feet value and sine are refreshed only when the elevation units are valid. If
            ' they are not, the raw value changes but mvarBeginElevationFeet keeps its old value
            ' until SetPipeElevs runs from the ElevationUnits setter.
            If Value = mvarBeginElevation Then Exit Property
            mvarBeginElevation = Value
            If UnitsExist(mvarElevationUnits) Then
                ' Feet elevation is the unit factor times the raw value; with a factor of 3, an
                ' elevation of 10 becomes 30.
                mvarBeginElevationFeet = Convert_To_Feet(mvarElevationUnits) * mvarBeginElevation
                CalcSinePipe()
            End If
        End Set
    End Property
    Friend ReadOnly Property BeginElevFeet() As Single
        Get
            ' Cached feet value from the BeginElevation setter. LengthSegmentEndElevFeet(0) also
            ' returns it.
            Return mvarBeginElevationFeet
        End Get
    End Property

    Friend ReadOnly Property GetNumErrorArray() As Integer
        Get
            GetNumErrorArray = mvarNumErrorArray
        End Get
    End Property
    Friend ReadOnly Property GetErrorArray(ByVal Index As Integer) As String
        Get
            ' The error list is 1-based with mvarNumErrorArray entries. Outside that range the
            ' result is Nothing.
            If Index > 0 And Index <= mvarNumErrorArray Then
                GetErrorArray = mvarErrorArray(Index)
            End If
        End Get
    End Property

#Region " ElevationUnits "
    ''' <summary>Units of pipe elevations.</summary>
    ''' <remarks>Must be a valid length unit.</remarks>
    Friend Property ElevationUnits() As String
        Get
            ElevationUnits = mvarElevationUnits
        End Get
        Set(ByVal Value As String)
            ' The guard reads the current value through the getter. In VB string comparison both
            ' Nothing and "" equal vbNullString, so either one is stored as "None".
            If ElevationUnits = Value Then Exit Property
            If Value <> vbNullString Then
                mvarElevationUnits = Value
            Else
                mvarElevationUnits = "None"
            End If
            ' Segment elevations are rebuilt after every actual units change, even when the new
            ' units are "None".
            SetPipeElevs()
        End Set
    End Property
#End Region
    '******************************************************************************
    'Returns the number of length/elevation (x,y,z) increments
    Friend ReadOnly Property NumLengthSegments() As Integer
        Get
            NumLengthSegments = mvarNumLengthSegments
        End Get

    End Property
    '******************************************************************************
    'Returns actual length increments in problem engr units.
    'Note that the first increment will always be zero.
    'If only one segment, then LengthSegmentLength(1) and LengthTotal will be equal (in engr and actual units)
    'If more than one segment, then LengthTotal is the equivalent length
    'If Index is out of bounds, then 0 is returned.
    Friend Property LengthSegmentLength(ByVal Index As Integer) As Single
        Get
            ' Returns 0 for indexes outside 1..mvarNumLengthSegments.
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumLengthSegments Then
                LengthSegmentLength = mvarLengthSegmentLength(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If Index > 0 And Index <= mvarNumLengthSegments Then
                ' Writes only the engineering-unit array. The feet array and totals are not
                ' updated here, so callers must set LengthSegmentLengthFeet as well to keep them
                ' consistent.
                mvarLengthSegmentLength(Index) = Value
            End If
        End Set
    End Property
    Friend ReadOnly Property LengthSegmentEndElev(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            ' Index 0 returns 0 here, unlike the feet version below, which returns the beginning
            ' elevation.
            If Index > 0 And Index <= mvarNumLengthSegments Then
                LengthSegmentEndElev = mvarLengthSegmentEndElev(Index)
            End If
        End Get
    End Property
    Friend ReadOnly Property LengthSegmentEndElevFeet(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumLengthSegments Then
                LengthSegmentEndElevFeet = mvarLengthSegmentEndElevFeet(Index)
            ElseIf Index = 0 Then
                LengthSegmentEndElevFeet = BeginElevFeet
            End If
        End Get
    End Property
    Friend Property LengthSegmentLengthFeet(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumLengthSegments Then
                LengthSegmentLengthFeet = mvarLengthSegmentLengthFeet(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            ' Writes only the feet array and silently ignores indexes outside
            ' 1..mvarNumLengthSegments.
            If Index > 0 And Index <= mvarNumLengthSegments Then
                mvarLengthSegmentLengthFeet(Index) = Value
            End If
        End Set
    End Property
    '***************************************************************************
    'Returns the total Equivalent Length in the current engr units (mvarLengthUnits)
    Friend ReadOnly Property LengthTotal() As Single
        Get
            If EXE_Mode Then On Error Resume Next
            ' When the length units are not valid, the getter returns 0 even if a total is stored.
            If UnitsExist(mvarLengthUnits) Then
                LengthTotal = mvarLengthTotal
            End If
        End Get
    End Property
    '******************************************************************************
    'Returns/sets the pipe temperature or pressure in the engr units. Used when sending stream
    'to an engineering stream. Location can be inlet (1), outlet (2)
    Friend Property OutputTemperatureStag(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            ' Units: din_DegR, DIN_DegF, DIN_DegC, DIN_K.
            If Location = 1 Then
                OutputTemperatureStag = mvarPipeTempInlet
            Else
                OutputTemperatureStag = mvarPipeTempOutlet
            End If
        End Get
        Set(ByVal Value As Double)
            If EXE_Mode Then On Error Resume Next
            ' Units: din_DegR, DIN_DegF, DIN_DegC, DIN_K.
            If Location = 1 Then
                mvarPipeTempInlet = Value
            Else
                mvarPipeTempOutlet = Value
            End If
        End Set
    End Property
    Friend Property OutputPressureStag(ByVal Location As Integer) As Double
        Get
            If EXE_Mode Then On Error Resume Next
            ' Same location rule as OutputTemperatureStag: 1 is the inlet and every other value is
            ' the outlet.
            If Location = 1 Then
                OutputPressureStag = mvarPipePressureInlet
            Else
                OutputPressureStag = mvarPipePressureOutlet
            End If
        End Get
        Set(ByVal Value As Double)
            If EXE_Mode Then On Error Resume Next
            If Location = 1 Then
                mvarPipePressureInlet = Value
            Else
                mvarPipePressureOutlet = Value
            End If
        End Set
    End Property

    '***************************************************************************
    'Returns the Number of Constraints contiguous to the Pipe.
    Friend ReadOnly Property NumConstraints() As Integer
        Get
            NumConstraints = mvarNumConstraints
        End Get
    End Property
    '***************************************************************************
    'Returns the Constraint Name of the External Pipe Constraint
    '(i.e, those constraints not passed to the Solver), specified by Index.
    Friend ReadOnly Property ConstraintName(ByVal Index As Integer) As String
        Get
            If EXE_Mode Then On Error Resume Next
            ' Unlike most indexed getters here, an out-of-range index explicitly returns an empty
            ' string rather than Nothing.
            If Index <= 0 Or Index > mvarNumConstraints Then
                ConstraintName = ""
            Else
                ConstraintName = mvarConstraintName(Index)
            End If
        End Get
    End Property
    '******************************************************************************
    'Returns ambient temperature in Degrees Rankine (Degrees Fahrenheit + 460).
    Friend ReadOnly Property AmbientTemperatureDegR() As Single
        Get
            AmbientTemperatureDegR = mvarAmbientTemperatureDegR
        End Get
    End Property

    '******************************************************************************
    'Sets/returns Convection coefficient
    Friend Property AmbientConvectionCoef() As Single
        Get
            AmbientConvectionCoef = mvarAmbientConvectionCoef
        End Get
        Set(ByVal value As Single)
            mvarAmbientConvectionCoef = value
        End Set
    End Property
    '******************************************************************************
    'Returns the ratio of the coil diameter to the tube diameter for WNH calculations.
    Friend ReadOnly Property Coil_D_Ratio() As Single
        Get
            Coil_D_Ratio = mvarCoil_D_Ratio
        End Get
    End Property
    '***************************************************************************
    Friend ReadOnly Property eps(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolver) As Single
        Get
            ' Input selectors always return the user roughness value mvareps. Every other
            ' selector, including the default diaSolver, uses epsSolver when it is positive and
            ' falls back to mvareps otherwise.
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    eps = mvareps
                Case Else                                           'requires scaled diameter and length
                    If epsSolver > 0 Then
                        eps = epsSolver
                    Else
                        eps = mvareps
                    End If
            End Select
        End Get

    End Property
    '******************************************************************************
    'Returns the number of Verticies Pipe (GoStroke)
    Friend ReadOnly Property NumVerticies() As Integer
        Get
            ' The point count comes from the diagram link. DirectCast raises an
            ' InvalidCastException if RealLink is not a GoStroke.
            Return DirectCast(mGoPipe.RealLink, GoStroke).PointsCount
        End Get
    End Property
    '******************************************************************************
    Friend ReadOnly Property Area(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Single
        Get
            ' Default selector is diaSolverReduced. Internal insulation takes precedence over
            ' ScalingFactor. Selectors not listed, such as the ANS-sized ones, leave Area at 0.
            Select Case diaChangeType
                Case diaChangeEnum.diaInput
                    Area = mvarArea
                Case diaChangeEnum.diaInputReduced
                    If InternalInsulationExists Then
                        Area = ReducedAreaForInternalInsulation(diaChangeEnum.diaInput, False)
                    ElseIf ScalingFactor(diaChangeEnum.diaInput) > 0 Then
                        ' Area scales with the square of the diameter reduction. For a scaling
                        ' factor of 10 the multiplier is (90/100)^2 = 0.81, so an input area of
                        ' 2.0 becomes 1.62.
                        Area = mvarArea * ((100.0 - ScalingFactor(diaChangeEnum.diaInput)) / 100.0) ^ 2
                    Else
                        Area = mvarArea
                    End If
                Case diaChangeEnum.diaSolver
                    Area = mvarSolverAreaSqFt
                Case diaChangeEnum.diaSolverReduced
                    If InternalInsulationExists Then
                        Area = mvarSolverAreaSqFtReduced
                    ElseIf ScalingFactor(diaChangeType) > 0 Then
                        Area = mvarSolverAreaSqFt * ((100.0 - ScalingFactor(diaChangeType)) / 100.0) ^ 2
                    Else
                        Area = mvarSolverAreaSqFt
                    End If
            End Select
            ' Every branch is multiplied by the parallel-pipe count, giving the total flow area.
            ' For example, 1.62 with 3 parallel pipes returns 4.86. IDFeet has no such multiplier.
            Area = Area * mvarNumParallelPipes
        End Get
    End Property
    Friend ReadOnly Property LengthTotalFeet() As Single
        Get
            LengthTotalFeet = mvarLengthTotalFeet
        End Get
    End Property
    '******************************************************************************
    Friend ReadOnly Property IDFeet(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            ' Diameter reduction is linear, not squared. For an input ID of 0.5 ft and a scaling
            ' factor of 10, the reduced ID is 0.5 * 90 / 100 = 0.45 ft.
            Select Case diaChangeType
                Case diaChangeEnum.diaInput
                    IDFeet = mvarIDFeet
                Case diaChangeEnum.diaInputReduced
                    If InternalInsulationExists Then
                        IDFeet = ReducedHydraulicDiameterForInternalInsulation(diaChangeEnum.diaInput, False)
                    ElseIf ScalingFactor(diaChangeEnum.diaInput) > 0 Then
                        IDFeet = mvarIDFeet * (100.0 - ScalingFactor(diaChangeEnum.diaInput)) / 100.0
                    Else
                        IDFeet = mvarIDFeet
                    End If
                Case diaChangeEnum.diaSolver
                    IDFeet = mvarSolverIDFeet
                Case diaChangeEnum.diaSolverReduced
                    If InternalInsulationExists Then
                        IDFeet = mvarSolverIDFeetReduced
                    ElseIf ScalingFactor(diaChangeType) > 0 Then
                        IDFeet = mvarSolverIDFeet * (100.0 - ScalingFactor(diaChangeType)) / 100.0
                    Else
                        IDFeet = mvarSolverIDFeet
                    End If
                ' Both ANS-sized selectors return the same value with no insulation or scaling
                ' reduction. The sized diameter is read from the transient output file, which is
                ' opened first if needed.
                Case diaChangeEnum.diaANSSized, diaChangeEnum.diaANSSizedReduced
                    Try
                        Dim FileWasOpen As Boolean = TransOutFile.FileIsOpen
                        If Not FileWasOpen Then
                            TransOutFile.OpenFile(False, -1, False, False)
                        End If
                        ' The arrays cover every pipe index, but only the slot for this pipe,
                        ' found from its tag through PipeIndexFromTag, is filled and read.
                        Dim PipeIDs(MaxPipeIndex) As Double
                        Dim PipeIndices(MaxPipeIndex) As Integer
                        Dim iPipe As Integer = PipeIndexFromTag(Number)
                        PipeIndices(iPipe) = iPipe
                        GetPipeOptOutputVars(1, PipeIndices, PipeIDs, 4, "feet", iPipe, True, True)
                        ' The sized ID is used only when it exceeds the value from
                        ' GetSpecialOutputFlags(0, True). Otherwise, or if any step throws, the
                        ' input ID in feet is returned.
                        If PipeIDs(iPipe) > GetSpecialOutputFlags(0, True) Then
                            IDFeet = PipeIDs(iPipe)
                        Else
                            IDFeet = mvarIDFeet
                        End If
                    Catch ex As Exception
                        IDFeet = mvarIDFeet
                    End Try
            End Select
        End Get
    End Property
    '******************************************************************************
    Friend Property ID() As Single
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            If mvarID = Value Then Exit Property
            ' Zero or negative input is stored as 0, and IDChange runs after each actual change.
            If Value > 0 Then
                mvarID = Value
            Else
                mvarID = 0
            End If
            IDChange()
        End Set
    End Property
    Friend Property IDUnits() As String
        Get
            IDUnits = mvarIDUnits
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            ' There is no early exit here, so IDChange runs on every assignment with valid units,
            ' even when the units are unchanged.
            If mvarIDUnits <> Value Then
                mvarIDUnits = Value
            End If
            If UnitsExist(mvarIDUnits) Then
                IDChange()
            End If
        End Set
    End Property
    Friend Property OptimizeFlag() As Integer
        Get
            OptimizeFlag = mvarOptimizeFlag
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            mvarOptimizeFlag = Value
        End Set
    End Property
    Friend Property LengthUnits() As String
        Get
            LengthUnits = mvarLengthUnits
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            ' Value is trimmed before storing. Empty elevation units are defaulted to "None" so
            ' that elevation code later sees a non-empty string.
            mvarLengthUnits = Value.Trim()
            If mvarElevationUnits = "" Then
                mvarElevationUnits = "None"
            End If
            If UnitsExist(mvarLengthUnits) Then
                SetPipeLength()
            End If
        End Set
    End Property
    '******************************************************************************
    Friend Property Roughness() As Single
        Get
            Roughness = mvarRoughness
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            If mvarRoughness = Value Then Exit Property
            mvarRoughness = Value
            ' Setting the input roughness also overwrites the solver copy, so RoughnessSelect
            ' returns the same value for both kinds of selector until the solver value is changed
            ' elsewhere.
            mvarSolverRoughness = mvarRoughness
            RoughnessChange()
        End Set
    End Property
    Friend ReadOnly Property RoughnessSelect(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolver) As Single
        Get
            ' Selectors outside the input and solver groups, such as the ANS-sized ones, return 0.
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    RoughnessSelect = mvarRoughness
                Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                    RoughnessSelect = mvarSolverRoughness
            End Select
        End Get
    End Property
    Friend Property RoughnessUnits() As String
        Get
            RoughnessUnits = mvarRoughnessUnits
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            ' Unrecognised units are stored as "None". The comparison uses the trimmed value.
            If mvarRoughnessUnits <> Value.Trim() Then
                If UnitsExist(Value) Then
                    mvarRoughnessUnits = Value.Trim()
                Else
                    mvarRoughnessUnits = "None"
                End If
                RoughnessChange()
            End If
            ' The solver units are synchronised separately, so one assignment can call
            ' RoughnessChange twice. If both input and solver units are A and the value is B, the
            ' first block stores B and recalculates, then the second block copies B to the solver
            ' units and recalculates again.
            If mvarSolverRoughnessUnits <> mvarRoughnessUnits Then
                mvarSolverRoughnessUnits = mvarRoughnessUnits
                RoughnessChange()
            End If
        End Set
    End Property
    Friend ReadOnly Property RoughnessUnitsSelect(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolver) As String
        Get
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    RoughnessUnitsSelect = mvarRoughnessUnits
                Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                    RoughnessUnitsSelect = mvarSolverRoughnessUnits
            End Select
        End Get
    End Property
    Friend Property RoughnessType() As Integer
        Get
            RoughnessType = mvarRoughnessType
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            If mvarRoughnessType = Value Then Exit Property
            mvarRoughnessType = Value
            ' As with Roughness, the solver copy of the type is reset on every actual change
            ' before RoughnessChange runs.
            mvarSolverRoughnessType = mvarRoughnessType
            RoughnessChange()
        End Set
    End Property
    Friend ReadOnly Property RoughnessTypeSelect(Optional ByVal diaChangeType As diaChangeEnum = diaChangeEnum.diaSolver) As Integer
        Get
            ' Selectors not listed return 0.
            Select Case diaChangeType
                Case diaChangeEnum.diaInput, diaChangeEnum.diaInputReduced
                    RoughnessTypeSelect = mvarRoughnessType
                Case diaChangeEnum.diaSolver, diaChangeEnum.diaSolverReduced
                    RoughnessTypeSelect = mvarSolverRoughnessType
            End Select
        End Get
    End Property
    '******************************************************************************
    Friend Property Number() As Integer
        Get
            Number = mvarNumber
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            If Value = mvarNumber Then Exit Property
            ' Tag validation and registry updates are skipped while loading. Graph, junction and
            ' layer renumbering below still run in that case.
            If Not LoadFlag Then
                Dim TagOK As Boolean = PipeTagRegister.IsTagOKToUse(Value)
                ' Tag 100000 is allowed during renumbering even when the register rejects it.
                If Not TagOK And Value = 100000 And RenumberFlag Then
                    TagOK = True
                End If
                If Not TagOK Then
                    ' On rejection the user is told and the number is left unchanged.
                    ShowMessage("Pipe P" & ToSTR(mvarNumber) & " cannot be changed to P" & ToSTR(Value) & ".", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, HelpSource.HelpEnum.None, MessageBoxDefaultButton.Button1, Nothing, 0)
                    Exit Property
                End If
                ' Each registry is told to move from the old tag to the new one. All of these
                ' calls read mvarNumber, so the field must stay at the old value until the end.
                PipeTagRegister.ChangeTag(mvarNumber, Value, ScenarioMgr.CurrentPathName, PipeIndex, 0)
                ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).ChangeScenarioJctPipe(objtypesEnum.objtypePipe, mvarNumber, Value, mvarName, 0)
                ScenarioMgr.ChangeChildrenTags(2, ScenarioMgr.CurrentPathName, mvarNumber, Value, mvarName, 0)
                Bookmarks.ChangeBookmarkTag(mvarNumber, Value, 2)
                WkspGroups.ChangeObjTag(objtypesEnum.objtypePipe, mvarNumber, Value)
                ForceSetManager.ChangeObjTag(mvarNumber, Value)
            End If
            ' An old number of 0 means no graph items exist yet for this pipe.
            If mvarNumber <> 0 Then
                Graph.GraphItemsUpdatePipeTags(mvarNumber, Value)
            End If
            If NumDesignAlerts > 0 Then
                DesignAlertMgr.ReMapAllObjectsAndSets()
            End If
            If Not ThisIsATempObj Then
                GraphicsChange = True
            End If
            ChangeJctsOnNumChange(mvarNumber, Value)
            LayerRenumberObject(mvarNumber, Value, True)
            ' The new number is assigned only after every renumbering call above has used the old
            ' one.
            mvarNumber = Value
            If Not LoadFlag Then
                UpdateLabel(True)
            End If
        End Set
    End Property
    Friend Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            ' The name is cleaned before comparison, so an input that differs only in what
            ' Clean_String removes counts as no change.
            Dim NewName As String = Clean_String(Value, Nothing)
            If mvarName <> NewName Then
                mvarName = NewName
                If Not ThisIsATempObj Then
                    GraphicsChange = True
                End If
            End If
        End Set
    End Property
    Friend Property NSections() As Integer
        Get
            NSections = mvarNSections
        End Get
        Set(ByVal Value As Integer)
            ' No validation is done here. TransientOutputSectionsUser checks against NSections
            ' only when a section is set, so reducing NSections later does not revisit stored
            ' sections.
            mvarNSections = Value
        End Set
    End Property
    Friend ReadOnly Property GetErrorString() As String
        Get
            GetErrorString = mvarErrorString
            ' Reading the error string clears it, so a second read returns "" until a new error is
            ' stored.
            mvarErrorString = ""
        End Get
    End Property
    Friend Property NumParallelPipes() As Integer
        Get
            NumParallelPipes = mvarNumParallelPipes
        End Get
        Set(ByVal Value As Integer)
            mvarNumParallelPipes = Value
            ' The count is clamped to at least 1; for example, 0 or -3 is stored as 1.
            If mvarNumParallelPipes < 1 Then mvarNumParallelPipes = 1
        End Set
    End Property
    Friend ReadOnly Property YCenter() As Single
        Get
            ' This is the midpoint of the first and last vertices only, ignoring intermediate
            ' bends. A first Y of 10 and a last Y of 30 give 20.
            YCenter = 0.5 * (mvarY(1) + mvarY(DirectCast(mGoPipe.RealLink, GoStroke).PointsCount))
        End Get
    End Property
    Friend ReadOnly Property XCenter() As Single
        Get
            ' Same endpoint midpoint for X. A first X of 4 and a last X of 12 give 8.
            XCenter = 0.5 * (mvarX(1) + mvarX(DirectCast(mGoPipe.RealLink, GoStroke).PointsCount))
        End Get
    End Property
    Friend ReadOnly Property CostDBDesc(ByVal Index As Integer) As String
        Get
            ' Returns Nothing for indexes outside 1..mvarNumCostDBsUsed.
            If Index > 0 And Index <= mvarNumCostDBsUsed Then CostDBDesc = mvarCostDBDesc(Index)
        End Get
    End Property
    Friend Property CostMultUnits() As String
        Get
            CostMultUnits = mvarCostMultUnits
        End Get
        Set(ByVal Value As String)
            ' Units outside family 22 are ignored, and the previous value is kept without any
            ' message.
            If IsUnitsInFamily(22, Value) Then mvarCostMultUnits = Value
        End Set
    End Property
    '******************************************************************************
    Friend Property Xwksp(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            ' The X workspace getter accepts index 0, whereas the other coordinate getters treat 0
            ' as out of range and return 0.
            If Index < 0 Or Index > DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                Xwksp = 0
            Else
                Xwksp = mvarX(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            ' Writes are limited to indexes 1 through the current vertex count of the diagram
            ' stroke; other indexes are ignored.
            If Index > 0 And Index <= DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                mvarX(Index) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The actual-coordinate arrays are kept separately from the workspace ones; no conversion
    ''' between them happens here.
    ''' </summary>
    Friend Property XActual(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            If Index <= 0 Or Index > DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                XActual = 0
            Else
                XActual = mvarXactual(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            ' Bounds follow the live stroke point count, so entries past the current vertex count
            ' cannot be read or written through these properties.
            If Index > 0 And Index <= DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                mvarXactual(Index) = Value
            End If
        End Set
    End Property
    Friend Property YActual(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            If Index <= 0 Or Index > DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                YActual = 0
            Else
                YActual = mvarYactual(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                mvarYactual(Index) = Value
            End If
        End Set
    End Property
    Friend Property Ywksp(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            ' Index 0 and indexes past the vertex count read as 0 for the Y workspace coordinate.
            If Index <= 0 Or Index > DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                Ywksp = 0
            Else
                Ywksp = mvarY(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                mvarY(Index) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Z actual coordinate, stored and bounded like XActual and YActual.
    ''' </summary>
    Friend Property ZActual(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            If Index <= 0 Or Index > DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                ZActual = 0
            Else
                ZActual = mvarZactual(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                mvarZactual(Index) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Z workspace coordinate, stored and bounded like Ywksp.
    ''' </summary>
    Friend Property Zwksp(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next
            If Index <= 0 Or Index > DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                Zwksp = 0
            Else
                Zwksp = mvarZ(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= DirectCast(mGoPipe.RealLink, GoStroke).PointsCount Then
                mvarZ(Index) = Value
            End If
        End Set
    End Property

#End Region

End Class
