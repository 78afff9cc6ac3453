' Checks whether a pipe has all its required input and copies one pipe's data onto another.
' IsPipeDefined starts from True and runs one check per required property. Each check appends a
' label to mvarPropDefString and a status of 1 (met) or 0 (missing) to mvarPropDefStatus, counted
' by mvarNumPropDefs, and any failure makes the result False. The result is stored in Defined, and
' the model checklist is notified only when it changes. CopyMeFrom holds LoadFlag True while it
' copies, which makes RoughnessChange return at once; it then clears the flag to recompute area,
' wall thickness, convection coefficients and wavespeed, and restores the flag.
' SaveRecentOutputToTempVars and LoadRecentOutputFromTempVars save and restore the same five
' output values.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic

Partial Class Pipe_Cls
    ''' <summary>
    ''' Every call rebuilds the checklist from scratch, so the labels and statuses always reflect
    ''' the current data. UpdateTheCheckList and FromLoad only control whether a change in status is
    ''' pushed to the model checklist; they never change the returned value.
    ''' </summary>
    Friend Function IsPipeDefined(Optional ByRef UpdateTheCheckList As Boolean = True, Optional ByVal FromLoad As Boolean = False) As Boolean
        '**********************************************************************************
        '*  modelData Object function: IsPipeDefined
        '*
        '*  Purpose:
        '*      Determines if the essential data is supplied for the Pipe.
        '*  Passed:
        '*      parameter        in/out  description
        '*      ------------------------------------
        '*      UpdateTheCheckList (input) Update then checklist object if True, otherwise don't change the
        '*                                 status.
        '*      FromLoad (input) If True, this is being called when loading from a database.  The function
        '*                       still returns a correct value but suppresses some tasks.
        '*  Returns: True|False
        '**********************************************************************************
        Dim PipeRoughnessNoErrorFromLib As Boolean
        Dim PipeRoughnessNoErrorNotFromLib As Boolean
        Dim X As Boolean
        Dim dia As Single

        ' These two flags are never reassigned. In the resistance loop below, a library or
        ' database conductivity source therefore passes when Material names a known material and
        ' fails otherwise.
        PipeRoughnessNoErrorFromLib = True
        PipeRoughnessNoErrorNotFromLib = False

        ' In EXE_Mode a run-time error skips to the next statement, so a check that throws leaves
        ' IsPipeDefined at its last value, which starts as True.
        If EXE_Mode Then On Error Resume Next


        IsPipeDefined = True

        ' Slots run from 1 to 20 and slot 0 is never used. The longest path through the checks
        ' (non-connector, temperature override, coil geometry, heat tracing by power, insulation,
        ' internal insulation, equivalent lengths) adds 16 entries.
        ReDim mvarPropDefString(20)
        ReDim mvarPropDefStatus(20)
        mvarNumPropDefs = 0

        ' Junction connectors get no length check; they are checked for matching end elevations
        ' further down instead.
        If Not isJctConnector Then
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "Pipe Length"
            ' Here a property counts as supplied when its units are set, not when its value is
            ' nonzero.
            If Not UnitsExist(mvarLengthUnits) Then
                IsPipeDefined = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If

        If UseTemperatureOverride Then
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "Temperature Override Value"
            If Not UnitsExist(TemperatureOverrideUnits) Then
                IsPipeDefined = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Pipe Inner Diameter"
        If Not UnitsExist(mvarIDUnits) Then
            IsPipeDefined = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Upstream Junction"
        ' A label of 0 means no upstream junction is attached, so an unconnected end fails the
        ' check.
        If UpstreamJctLabel = 0 Then
            IsPipeDefined = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Downstream Junction"
        If DownstreamJctLabel = 0 Then
            IsPipeDefined = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        ' For a connector, this check replaces any existing length segments with a single
        ' zero-length segment and takes the end elevations from the junctions. The connector
        ' passes when its begin elevation and the segment's end elevation are near each other,
        ' using the factor 1 - 0.00001 = 0.99999 that CopyMeFrom also uses.
        If isJctConnector Then
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "End Junctions Must be the Same Elevation For Zero-Length Connectors"

            'check to see if end elevations are within a tolerence
            ClearAllLengthSegments()
            AddLengthSegment(0, 0)
            SetEndElevationsToJcts()
            If Not NearRealNumbers(mvarBeginElevationFeet, mvarLengthSegmentEndElevFeet(1), 1 - 0.00001) Then
                IsPipeDefined = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If

        If Not isJctConnector Then
            X = True
            If X Then
                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "Roughness/Friction"

                ' Type 0 needs roughness units. Types 3 and 4 need a nonzero Roughness, so type 3
                ' with Roughness 0 records status 0. Every other type passes without a check.
                If mvarRoughnessType = 0 And Not UnitsExist(mvarRoughnessUnits) Then
                    IsPipeDefined = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                ElseIf mvarRoughnessType = 3 And mvarRoughness = 0 Then
                    IsPipeDefined = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                ElseIf mvarRoughnessType = 4 And mvarRoughness = 0 Then
                    IsPipeDefined = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If
            End If

            ' Only Geometry 3 needs a second dimension, and it is judged by
            ' NonCylinderDimension1Units.
            If Geometry = 3 Then
                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "Coil Diameter"
                If Not UnitsExist(NonCylinderDimension1Units) Then
                    IsPipeDefined = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If
            End If

            If IsHeatTransferModeled() Then
                'check for Heat Transfer data
                If HeatTransferModel = HT.HeatFlux Then
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    mvarPropDefString(mvarNumPropDefs) = "Heat Flux"
                    If Not UnitsExist(mvarU_Units) Or U = 0 Then
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    Else
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    End If
                ElseIf HeatTransferModel = HT.FixedHeatRate Then
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    mvarPropDefString(mvarNumPropDefs) = "Heat Rate"
                    If Not UnitsExist(mvarU_Units) Or U = 0 Then
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    Else
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    End If
                ElseIf HeatTransferModel = HT.Convection Or HeatTransferModel = HT.Convection_HeatFlux Or HeatTransferModel = HT.Convection_HeatTrace Or HeatTransferModel = HT.BuriedPipe Then
                    ' A buried pipe gets no convection coefficient entry. Its soil surface
                    ' temperature is read from the same ambient temperature units as the
                    ' convection models.
                    If HeatTransferModel <> HT.BuriedPipe Then
                        'check U value
                        mvarNumPropDefs = mvarNumPropDefs + 1
                        mvarPropDefString(mvarNumPropDefs) = "Convection Coefficient"
                        If Not UnitsExist(mvarU_Units) Then
                            IsPipeDefined = False
                            mvarPropDefStatus(mvarNumPropDefs) = 0
                        Else
                            mvarPropDefStatus(mvarNumPropDefs) = 1
                        End If
                    End If
                    'check ambient temperature
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    If HeatTransferModel = HT.BuriedPipe Then
                        mvarPropDefString(mvarNumPropDefs) = "Soil Surface Temperature"
                    Else
                        mvarPropDefString(mvarNumPropDefs) = "Ambient Temperature"
                    End If
                    If Not UnitsExist(mvarAmbientTemperatureUnits) Then
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    Else
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    End If

                    If HeatTransferModel = HT.BuriedPipe Then
                        'check for pipe depth
                        mvarNumPropDefs += 1
                        mvarPropDefString(mvarNumPropDefs) = "Buried Pipe Depth"
                        If Not UnitsExist(PipeSoilDepthUnits) Then
                            IsPipeDefined = False
                            mvarPropDefStatus(mvarNumPropDefs) = 0
                        Else
                            mvarPropDefStatus(mvarNumPropDefs) = 1
                        End If
                    End If

                    'Check for fluid velocity for conductivity from a material
                    If HeatTransferModel <> HT.BuriedPipe And Me.HTResistance(6).ConductivitySourceType > 0 And Me.HTResistance(6).ConvectionCoeff = 0 Then
                        mvarNumPropDefs = mvarNumPropDefs + 1
                        mvarPropDefString(mvarNumPropDefs) = "Fluid Velocity"
                        If Not UnitsExist(AmbientFluidVelocityUnits) Then
                            IsPipeDefined = False
                            mvarPropDefStatus(mvarNumPropDefs) = 0
                        Else
                            mvarPropDefStatus(mvarNumPropDefs) = 1
                        End If
                    End If

                    'check heat flux to boundary layer
                    If HeatTransferModel = HT.Convection_HeatFlux Then
                        mvarNumPropDefs = mvarNumPropDefs + 1
                        mvarPropDefString(mvarNumPropDefs) = "Heat Flux"
                        If Not UnitsExist(mvarHeatFluxWithConvectionUnits) Then
                            IsPipeDefined = False
                            mvarPropDefStatus(mvarNumPropDefs) = 0
                        Else
                            mvarPropDefStatus(mvarNumPropDefs) = 1
                        End If
                    ElseIf HeatTransferModel = HT.Convection_HeatTrace Then
                        ' Flux tracing shares the units field used by Convection_HeatFlux. Power
                        ' tracing instead requires both power per length and turns per length.
                        If TraceType = TraceTypeEnum.Flux Then
                            mvarNumPropDefs = mvarNumPropDefs + 1
                            mvarPropDefString(mvarNumPropDefs) = "Tracing Flux"
                            If Not UnitsExist(mvarHeatFluxWithConvectionUnits) Then
                                IsPipeDefined = False
                                mvarPropDefStatus(mvarNumPropDefs) = 0
                            Else
                                mvarPropDefStatus(mvarNumPropDefs) = 1
                            End If
                        Else
                            'check PowerPerLen
                            mvarNumPropDefs = mvarNumPropDefs + 1
                            mvarPropDefString(mvarNumPropDefs) = "Tracing Power"
                            If Not UnitsExist(PowerPerLenUnits) Then
                                IsPipeDefined = False
                                mvarPropDefStatus(mvarNumPropDefs) = 0
                            Else
                                mvarPropDefStatus(mvarNumPropDefs) = 1
                            End If
                            'check NumTurnsPerLen
                            mvarNumPropDefs = mvarNumPropDefs + 1
                            mvarPropDefString(mvarNumPropDefs) = "Tracing Turns"
                            If Not UnitsExist(NumTurnsPerLenUnits) Then
                                IsPipeDefined = False
                                mvarPropDefStatus(mvarNumPropDefs) = 0
                            Else
                                mvarPropDefStatus(mvarNumPropDefs) = 1
                            End If
                        End If
                    End If

                    'check for insulation Units (if heat loss with convection)
                    Dim HTDefined As Boolean
                    ' All six resistance layers are summarised under this one checklist entry, so
                    ' any failing layer sets just this entry to 0.
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    Dim i As Integer
                    mvarPropDefString(mvarNumPropDefs) = "Heat Transfer Resistance Information"

                    HTDefined = True
                    ' Empty resistance slots are skipped. Every present slot must report itself
                    ' defined for the current model. A type 2 layer whose conductivity source is
                    ' type 1, named "From Library" or "From Database", additionally needs Material
                    ' to be non-empty and found by GetMatNameIndex.
                    For i = 1 To 6
                        'only checking Get methods because the app knows when there's an error in the data to prevent 
                        'input of bad data (and this procedure will only be used to enable the calculate button or prevent 
                        'a calculation.
                        If Not mvarHTResistance(i) Is Nothing Then
                            HTDefined = HTDefined And mvarHTResistance(i).IsHTResistanceDefined(HeatTransferModel)

                            If mvarHTResistance(i).ResistanceType = 2 Then
                                If mvarHTResistance(i).ConductivitySourceType = 1 Then
                                    If mvarHTResistance(i).ConductivitySourceName = "From Library" OrElse mvarHTResistance(i).ConductivitySourceName = "From Database" Then
                                        If Not EmptyString(Material) AndAlso GetMatNameIndex(Material) <> 0 Then
                                            HTDefined = HTDefined And PipeRoughnessNoErrorFromLib
                                        Else
                                            HTDefined = HTDefined And PipeRoughnessNoErrorNotFromLib
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next i

                    If HTDefined Then
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    Else
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    End If

                ElseIf HeatTransferModel = HT.Isothermal Then
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    mvarPropDefString(mvarNumPropDefs) = "Ambient Temperature"
                    If Not UnitsExist(mvarAmbientTemperatureUnits) Then
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    Else
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    End If
                End If
            End If

            ' For every model other than Convection, an applied insulation layer (resistance 3,
            ' Applied = -1, which is VB True) needs a thickness above zero, so a thickness of 0
            ' fails.
            If HeatTransferModel <> HT.Convection Then
                If mvarHTResistance(3).Applied = -1 Then
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    mvarPropDefString(mvarNumPropDefs) = "Insulation Thickness"
                    If mvarHTResistance(3).Thickness <= 0 Then
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    Else
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    End If
                End If
            ElseIf HeatTransferModel <> HT.Convection And HeatTransferModel <> HT.Convection_HeatFlux And HeatTransferModel <> HT.Convection_HeatTrace And HeatTransferModel <> HT.BuriedPipe Then
                'check for insulation Units (if with no heat loss)
                If mvarHTResistance(3).Applied = -1 Then
                    mvarNumPropDefs = mvarNumPropDefs + 1
                    mvarPropDefString(mvarNumPropDefs) = "Insulation Thickness"
                    If mvarHTResistance(3).Thickness <= 0 Then
                        IsPipeDefined = False
                        mvarPropDefStatus(mvarNumPropDefs) = 0
                    Else
                        mvarPropDefStatus(mvarNumPropDefs) = 1
                    End If
                End If
            End If

            ' This check runs only when the inner diameter has units.
            ' ReducedHydraulicDiameterForInternalInsulation sets blnNegDiameter ByRef, and only
            ' that flag decides the status here.
            If UnitsExist(mvarIDUnits) And InternalInsulationExists Then
                mvarNumPropDefs += 1
                mvarPropDefString(mvarNumPropDefs) = "Internal Insulation Thicker than Pipe Dimensions"

                Dim blnNegDiameter As Boolean = False

                dia = ReducedHydraulicDiameterForInternalInsulation(diaChangeEnum.diaInput, blnNegDiameter)
                If blnNegDiameter Then
                    IsPipeDefined = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If

            End If


        End If


        'Equivalent Length Display option
        If ShowEquivalentLengths Then
            ' Equivalent length units are checked only when equivalent lengths are to be shown,
            ' and this applies to connectors as well.
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "Equivalent Length Units"
            If UnitsExist(EquivLengthUnits) = False Then
                IsPipeDefined = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If

        End If


        'update the CheckList database for specified component/property
        'if this is called from the load database or copy procedures (where a lot are being changed, FromLoad is True
        'and this is being bypassed
        If (Not (Defined = IsPipeDefined)) And (UpdateTheCheckList = True) And (FromLoad = False) Then
            ComponentData.SetModelDefinedStatus(1, IsPipeDefined)
            GraphicsChange = True
        End If

        ' Defined is updated on every call, so the next call compares against this result even
        ' when the checklist update was skipped.
        Defined = IsPipeDefined

        ' Runs on every call, whether or not the status changed. Pipes with no workspace label
        ' (WSLabelIndex 0) are skipped.
        If FORMMenus.tb_View_ShowObjectStatus.Pressed Then
            If WSLabelIndex > 0 Then UpdateWorkspaceLabels(WSLabelIndex)
        End If

    End Function

    ''' <summary>
    ''' Derives mvareps in feet from mvarSolverRoughness. Type 0 multiplies by the feet conversion
    ''' of the solver units, and type 10 by Convert_To_s2_ft5. Type 1 scales the relative roughness
    ''' by the inner diameter, for example 0.0001 × 0.5 ft = 0.00005 ft. Missing units and type 2
    ''' give 0, and all other types leave mvareps as it was.
    ''' </summary>
    Private Sub RoughnessChange()
        'updates the value of epsilon (mvareps) given the roughness's type and value
        'For f from Colebrook's and Altsul's correlations (not from Moody Diagram),
        'epsilon is set to 0 to not allow override of f_Turbulent determined from the correlation
        If EXE_Mode Then On Error Resume Next
        ' While LoadFlag is set, as it is for most of CopyMeFrom, no recalculation happens, so
        ' mvareps keeps its earlier value.
        If LoadFlag Then Exit Sub

        Select Case mvarRoughnessType   ' set roughness given the roughness type and value
            Case 0    'Roughness Height (epsilon)
                If UnitsExist(mvarSolverRoughnessUnits) Then mvareps = mvarSolverRoughness * Convert_To_Feet(mvarSolverRoughnessUnits) Else mvareps = 0
            Case 10
                If UnitsExist(mvarSolverRoughnessUnits) Then mvareps = mvarSolverRoughness * Convert_To_s2_ft5(mvarSolverRoughnessUnits) Else mvareps = 0
            Case 1
                mvareps = mvarRoughness * mvarSolverIDFeet
            Case 2
                mvareps = 0
            Case 8

            Case 9

        End Select

    End Sub

    ''' <summary>
    ''' The copy levels act as thresholds. Only level 1 copies the junction connections, levels 1
    ''' and 2 copy Number, and levels 1 to 4 copy the drawn vertices, status, workspace placement
    ''' and label fonts. Every other copied property is taken at all levels.
    ''' </summary>
    Friend Sub CopyMeFrom(ByRef OtherPipe As Pipe_Cls, ByRef CopyLevel As Integer)
        'copies properties and some other parameters of another component to this one, based on the copy level (a modelData.ObjectMgr parameter) of:
        '   1   Copy ALL properties.
        '   2   Copy the certain properties that are appropriate for the new component.
        '   3   Copy the this component's data onto another component.
        '   4   Paste the properties of the previously copied component onto this one.
        '   5   Copy certain properties when using Copy\Paste from MenuBar
        '******************************************************************************
        Dim i, j As Integer
        Dim costName As String
        Dim X_sngData As Single
        Dim firstB As Single
        Dim firstLength As Single
        Dim LoadFlagSave As Boolean
        Dim OtherPipeObj As Pipe_Cls

        If EXE_Mode Then On Error Resume Next

        ' LoadFlag is forced on so routines that check it, such as RoughnessChange, do not
        ' recompute from a half-copied pipe. The saved value is restored at the end.
        LoadFlagSave = LoadFlag
        LoadFlag = True

        ' B and total length are captured before they are overwritten, so the end of the method
        ' can tell whether sectioning must be redone.
        firstB = B
        firstLength = LengthTotalFeet

        OtherPipeObj = OtherPipe      'Need to use an object variable for faster processing and the With command causes problems


        If CopyLevel < 3 Then
            Number = OtherPipeObj.Number
        End If
        Name = OtherPipeObj.Name

        ' Units and begin elevation are set before the segments are rebuilt from the other pipe's
        ' segment lengths and end elevations, in the same order.
        ClearAllLengthSegments()
        mvarLengthUnits = OtherPipeObj.LengthUnits
        mvarElevationUnits = OtherPipeObj.ElevationUnits
        mvarBeginElevation = OtherPipeObj.BeginElevation
        For i = 1 To OtherPipeObj.NumLengthSegments
            AddLengthSegment(OtherPipeObj.LengthSegmentLength(i), OtherPipeObj.LengthSegmentEndElev(i))
        Next i

        If CopyLevel < 5 Then
            ' The drawn link loses its points and is rebuilt from the other pipe's workspace X/Y
            ' coordinates. ReDim sizes the actual X/Y/Z arrays to the vertex count and discards
            ' their old contents.
            mGoPipe.RealLink.ClearPoints()
            VertexType = OtherPipeObj.VertexType
            ReDim mvarXactual(OtherPipeObj.NumVerticies)
            ReDim mvarYactual(OtherPipeObj.NumVerticies)
            ReDim mvarZactual(OtherPipeObj.NumVerticies)
            For i = 1 To OtherPipeObj.NumVerticies
                mGoPipe.RealLink.AddPoint(New PointF(OtherPipeObj.Xwksp(i), OtherPipeObj.Ywksp(i)))
            Next i
        End If

        ActualXYZUnits = OtherPipeObj.ActualXYZUnits
        Defined = OtherPipeObj.Defined
        Locked = OtherPipeObj.Locked

        If CopyLevel < 2 Then
            UpstreamJctLabel = OtherPipeObj.UpstreamJctLabel
            DownstreamJctLabel = OtherPipeObj.DownstreamJctLabel
            UpstreamJctIndex = OtherPipeObj.UpstreamJctIndex
            DownstreamJctIndex = OtherPipeObj.DownstreamJctIndex
        End If

        isJctConnector = OtherPipeObj.isJctConnector
        Geometry = OtherPipeObj.Geometry
        ID = OtherPipeObj.ID
        IDUnits = OtherPipeObj.IDUnits
        ' ResetIDData runs after the ID fields are copied, and only for discrete or dependent
        ' pipes. IDChange then runs once the non-cylinder dimensions are in place.
        If OtherPipeObj.IsPipeDiscreteOrDependent Then ResetIDData()
        NonCylinderDimension1 = OtherPipeObj.NonCylinderDimension1
        NonCylinderDimension1Units = OtherPipeObj.NonCylinderDimension1Units
        NonCylinderDimension2 = OtherPipeObj.NonCylinderDimension2
        NonCylinderDimension2Units = OtherPipeObj.NonCylinderDimension2Units
        IDChange()
        RoughnessDB = OtherPipeObj.RoughnessDB
        RoughnessType = OtherPipeObj.RoughnessType

        Roughness = OtherPipeObj.Roughness
        RoughnessUnits = OtherPipeObj.RoughnessUnits

        Material = OtherPipeObj.Material
        Size = OtherPipeObj.Size
        MaterialType = OtherPipeObj.MaterialType

        Losses = OtherPipeObj.Losses
        PipeLossString = OtherPipeObj.PipeLossString
        NumberOfEquivLengthTypes = OtherPipeObj.NumberOfEquivLengthTypes
        PipeTotalEquivLengthFeet = OtherPipeObj.PipeTotalEquivLengthFeet
        ' The equivalent-length table has eight entries, indexed 0 to 7.
        For i = 0 To 7
            PipeEquivLengthTableQuantities(i) = OtherPipeObj.PipeEquivLengthTableQuantities(i)
        Next i
        DesignFactor(diaChangeEnum.diaInput) = OtherPipeObj.DesignFactor(diaChangeEnum.diaInput)
        DesignFactorLosses = OtherPipeObj.DesignFactorLosses
        DesignFactorHeatTransfer = OtherPipeObj.DesignFactorHeatTransfer


        NumParallelPipes = OtherPipeObj.NumParallelPipes

        InitialFlowType = OtherPipeObj.InitialFlowType
        InitialFlow = OtherPipeObj.InitialFlow
        InitialFlowUnits = OtherPipeObj.InitialFlowUnits


        FluidType = OtherPipeObj.FluidType

        FluidName = OtherPipeObj.FluidName

        FluidPressure = OtherPipeObj.FluidPressure
        FluidPressureUnits = OtherPipeObj.FluidPressureUnits

        FluidTemperature = OtherPipeObj.FluidTemperature
        FluidTemperatureUnits = OtherPipeObj.FluidTemperatureUnits

        FluidDensity = OtherPipeObj.FluidDensity
        FluidDensityUnits = OtherPipeObj.FluidDensityUnits

        FluidViscosity = OtherPipeObj.FluidViscosity
        FluidViscosityUnits = OtherPipeObj.FluidViscosityUnits

        FluidBulkModulus = OtherPipeObj.FluidBulkModulus
        FluidBulkModulusUnits = OtherPipeObj.FluidBulkModulusUnits

        FluidVaporPressure = OtherPipeObj.FluidVaporPressure
        FluidVaporPressureUnits = OtherPipeObj.FluidVaporPressureUnits

        FluidIndex = OtherPipeObj.FluidIndex

        PartialFullPct = OtherPipeObj.PartialFullPct
        WallThickness = OtherPipeObj.WallThickness
        WallThicknessUnits = OtherPipeObj.WallThicknessUnits
        ModulusElasticity = OtherPipeObj.ModulusElasticity
        ModulusElasticityUnits = OtherPipeObj.ModulusElasticityUnits
        PoissonRatio = OtherPipeObj.PoissonRatio
        B = OtherPipeObj.B
        NSections = OtherPipeObj.NSections

        WavespeedSource = OtherPipeObj.WavespeedSource
        Wavespeed = OtherPipeObj.Wavespeed
        WavespeedUnits = OtherPipeObj.WavespeedUnits

        RestraintType = OtherPipeObj.RestraintType
        RestraintValue = OtherPipeObj.RestraintValue

        SpecialCondition = OtherPipeObj.SpecialCondition

        ShowNameNum = OtherPipeObj.ShowNameNum

        If CopyLevel < 5 Then
            ModelStatus = OtherPipeObj.ModelStatus
            SolutionStatus = OtherPipeObj.SolutionStatus
            PipeClosedBy = OtherPipeObj.PipeClosedBy

            WorkspaceID = OtherPipeObj.WorkspaceID
            LabelX = OtherPipeObj.LabelX
            LabelY = OtherPipeObj.LabelY
            VRLabelX = OtherPipeObj.VRLabelX
            VRLabelY = OtherPipeObj.VRLabelY

            ShowOnWorkspace = OtherPipeObj.ShowOnWorkspace
            ShowInModelData = OtherPipeObj.ShowInModelData
            ShowInOutput = OtherPipeObj.ShowInOutput
            ShowOnVR = OtherPipeObj.ShowOnVR
        End If
        PipeColor = OtherPipeObj.PipeColor
        PipeStyle = OtherPipeObj.PipeStyle
        PipeThickness = OtherPipeObj.PipeThickness

        U_Units = "None"        'This is not workking right.  It needs to display the data even if U is 0
        HeatFluxWithConvectionUnits = "None"

        HeatTransferModel = OtherPipeObj.HeatTransferModel

        U = OtherPipeObj.U
        U_Units = OtherPipeObj.U_Units
        Internal_hc = OtherPipeObj.Internal_hc

        AmbientTemperature = OtherPipeObj.AmbientTemperature
        AmbientTemperatureUnits = OtherPipeObj.AmbientTemperatureUnits
        AmbientFluidDB = OtherPipeObj.AmbientFluidDB
        AmbientFluidType = OtherPipeObj.AmbientFluidType
        AmbientFluidName = OtherPipeObj.AmbientFluidName
        AmbientFluidID = OtherPipeObj.AmbientFluidID
        AmbientFluidPhase = OtherPipeObj.AmbientFluidPhase
        AmbientFluidPressure = OtherPipeObj.AmbientFluidPressure
        AmbientFluidPressureUnits = OtherPipeObj.AmbientFluidPressureUnits
        AmbientFluidVelocity = OtherPipeObj.AmbientFluidVelocity
        AmbientFluidVelocityUnits = OtherPipeObj.AmbientFluidVelocityUnits
        PipeSoilDepthUnits = OtherPipeObj.PipeSoilDepthUnits

        HTAreaRatio = OtherPipeObj.HTAreaRatio
        HeatFluxWithConvection = OtherPipeObj.HeatFluxWithConvection
        HeatFluxWithConvectionUnits = OtherPipeObj.HeatFluxWithConvectionUnits


        UseTemperatureOverride = OtherPipeObj.UseTemperatureOverride
        TemperatureOverride = OtherPipeObj.TemperatureOverride
        TemperatureOverrideUnits = OtherPipeObj.TemperatureOverrideUnits


        ShowEquivalentLengths = OtherPipeObj.ShowEquivalentLengths
        EquivLengthUnits = OtherPipeObj.EquivLengthUnits

        Notes = OtherPipeObj.Notes

        If CopyLevel < 5 Then
            WSLabelDefaultLocation = OtherPipeObj.WSLabelDefaultLocation
            WSLabelFontname = OtherPipeObj.WSLabelFontname
            WSLabelFontSize = OtherPipeObj.WSLabelFontSize
            WSLabelFontBold = OtherPipeObj.WSLabelFontBold
            WSLabelFontItalic = OtherPipeObj.WSLabelFontItalic
            WSLabelColor = OtherPipeObj.WSLabelColor
        End If
        mvarOptimizeFlag = OtherPipeObj.OptimizeFlag
        PipeSizeRangeName = OtherPipeObj.PipeSizeRangeName
        LinkData = OtherPipeObj.LinkData

        ' Constraints are cleared and re-added by name, so the result matches the other pipe's
        ' list in the same order.
        ClearConstraints()
        j = OtherPipeObj.NumConstraints
        For i = 1 To j
            costName = OtherPipeObj.ConstraintName(i)
            AddConstraint(costName)
        Next i

        StaticBoundaryAngle = OtherPipeObj.StaticBoundaryAngle
        StaticBoundaryAngleDownstream = OtherPipeObj.StaticBoundaryAngleDownstream
        MomentumMixingLossUpstream = OtherPipeObj.MomentumMixingLossUpstream

        ConductivityUnits = OtherPipeObj.ConductivityUnits
        ThicknessUnits = OtherPipeObj.ThicknessUnits

        ResistanceGeometry = OtherPipeObj.ResistanceGeometry

        ' ResistanceType is forced to the slot index on both pipes before each layer is copied, so
        ' the source object is changed too. Convection coefficients are refreshed once all six
        ' layers and their order are in place.
        For i = 1 To 6
            OtherPipeObj.HTResistance(i).ResistanceType = i
            mvarHTResistance(i).ResistanceType = i
            mvarHTResistance(i).CopyMeFrom(OtherPipeObj.HTResistance(i))
            mvarHTResistanceOrder(i) = OtherPipeObj.HTResistanceOrder(i)
        Next i
        UpdateConvCoefficients(0)


        TraceType = OtherPipeObj.TraceType
        PowerPerLen = OtherPipeObj.PowerPerLen
        PowerPerLenUnits = OtherPipeObj.PowerPerLenUnits
        NumTurnsPerLen = OtherPipeObj.NumTurnsPerLen
        NumTurnsPerLenUnits = OtherPipeObj.NumTurnsPerLenUnits
        NoSnap = OtherPipeObj.NoSnap

        ScalingFactor(diaChangeEnum.diaInput) = OtherPipeObj.ScalingFactor(diaChangeEnum.diaInput)

        ' Design alerts are rebuilt from the other pipe's set IDs and versions.
        ClearAllDesignAlerts()
        For i = 1 To OtherPipeObj.NumDesignAlerts
            AddDesignAlert(OtherPipeObj.DesignAlertSetID(i), OtherPipeObj.DesignAlertVersion(i))
        Next i

        'costs
        ClearAllCostDBs()
        ' Cost databases are re-added by description. Multipliers are copied only for the types
        ' already in this pipe's mvarCostMultType list, and SetCostMult writes each value into its
        ' matching slot.
        j = OtherPipeObj.NumCostDBsUsed
        For i = 1 To j
            costName = OtherPipeObj.CostDBDesc(i)
            AddCostDB(costName)
        Next i
        mvarCostMultUnits = OtherPipeObj.CostMultUnits
        For i = 1 To mvarNumCostMults
            X_sngData = OtherPipeObj.GetCostMult(mvarCostMultType(i))
            SetCostMult(mvarCostMultType(i), X_sngData)
        Next i


        ServiceUnits = OtherPipeObj.ServiceUnits
        ServiceStart = OtherPipeObj.ServiceStart
        ServiceEnd = OtherPipeObj.ServiceEnd
        ZeroCostIfOptIsInitial = OtherPipeObj.ZeroCostIfOptIsInitial

        TransientOutputType = OtherPipeObj.TransientOutputType
        NumTransientOutputSections = OtherPipeObj.NumTransientOutputSections
        ' The loop's upper bound is this pipe's NumTransientOutputSectionsUser, read after
        ' NumTransientOutputSections was copied.
        For i = 1 To NumTransientOutputSectionsUser
            TransientOutputSectionsUser(i) = OtherPipeObj.TransientOutputSectionsUser(i)
        Next i
        NumThermalPipeSections = OtherPipeObj.NumThermalPipeSections
        OutputFlowPipe = OtherPipeObj.OutputFlowPipe
        PipeHeatFlux = OtherPipeObj.PipeHeatFlux

        ReferencePressureType = OtherPipeObj.ReferencePressureType
        ReferencePressure = OtherPipeObj.ReferencePressure
        ReferencePressureUnits = OtherPipeObj.ReferencePressureUnits
        ReferencePressureLocation = OtherPipeObj.ReferencePressureLocation

        IncludeInSectioning = OtherPipeObj.IncludeInSectioning
        SegmentLenghtDisplayType = OtherPipeObj.SegmentLenghtDisplayType

        PipeInWhichLeg = OtherPipeObj.PipeInWhichLeg
        Selected = OtherPipeObj.Selected

        ' Only the local reference is released here. ScenarioName is then set to the current
        ' scenario path rather than copied.
        OtherPipeObj = Nothing      'Apparently, the With OtherPipeObj at the top of the procedure sets up a pointer and not a True copy, after this command,.
        'The values of OtherPipeObj become blank
        ScenarioName = ComponentData.ScenarioMgr.CurrentPathName
        ' LoadFlag is cleared so the recalculations below actually run; the caller's original
        ' value is restored afterwards.
        LoadFlag = False

        ' Area, wall thickness, convection coefficients and wavespeed are recomputed in this order
        ' from the freshly copied diameter and resistance data.
        CalcPipeArea(diaChangeEnum.diaInput, False)
        UpdateHTWallThickness(diaChangeEnum.diaInput)

        'new wavespeed, load it from any wavespeed calculations
        UpdateConvCoefficients(0)
        UpdateWavespeed()

        ' If either B or the total length in feet is not near its value before the copy, by the
        ' 0.99999 factor, SectioningChange is set so the pipe's sections are rebuilt. A copy that
        ' leaves both values unchanged clears the flag.
        If Not NearRealNumbers(firstB, B, 0.99999) Or Not NearRealNumbers(firstLength, LengthTotalFeet, 0.99999) Then
            SectioningChange = True
        Else
            SectioningChange = False
        End If

        LoadFlag = LoadFlagSave

    End Sub


    ''' <summary>
    ''' Saves flow and inlet/outlet pressure and temperature. LoadRecentOutputFromTempVars restores
    ''' exactly these five, so it is only meaningful after a save.
    ''' </summary>
    Friend Sub SaveRecentOutputToTempVars()
        mvarRecentOutputFlowPipe = OutputFlowPipe
        mvarRecentPipePressureInlet = mvarPipePressureInlet
        mvarRecentPipePressureOutlet = mvarPipePressureOutlet
        mvarRecentPipeTempInlet = mvarPipeTempInlet
        mvarRecentPipeTempOutlet = mvarPipeTempOutlet
    End Sub

    Friend Sub LoadRecentOutputFromTempVars()
        OutputFlowPipe = mvarRecentOutputFlowPipe
        mvarPipePressureInlet = mvarRecentPipePressureInlet
        mvarPipePressureOutlet = mvarRecentPipePressureOutlet
        mvarPipeTempInlet = mvarRecentPipeTempInlet
        mvarPipeTempOutlet = mvarRecentPipeTempOutlet
    End Sub


    ''' <summary>
    ''' Searches slots 1 to mvarNumCostMults and updates only the first slot whose type matches. An
    ''' unmatched type changes nothing and adds no slot.
    ''' </summary>
    Friend Sub SetCostMult(ByRef CostMultType As optobjCostTypeEnum, ByRef CostMultValue As Single)
        Dim i As Integer

        For i = 1 To mvarNumCostMults
            If mvarCostMultType(i) = CostMultType Then
                mvarCostMultValue(i) = CostMultValue
                Exit For
            End If
        Next i

    End Sub



End Class
