' Edits one pipe's drawn path and its junction links, and writes or reads the pipe's solved
' results as delimited text. RemoveVertex and ReverseFlow work on the vertex arrays and on the
' diagram link mGoPipe. ReverseFlow, UpdateJctTag and ChangeJctsOnNumChange keep junction objects,
' event records and relief valves in step with this pipe's end labels and tag. ArchiveOutput
' writes results as one comma-separated line. UnarchiveOptimizationOutput reads sizing results
' from a string through a shared ReadLocation cursor, so its calls must match the writer's field
' order exactly.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Northwoods.Go

Partial Friend Class Pipe_Cls


    'Go5 vertices


    'Local variables modeling output data

    Friend Sub RemoveVertex(ByRef VertexNum As Integer)
        ' In EXE_Mode a runtime error does not stop the method; execution just continues with the
        ' next statement.
        If EXE_Mode Then On Error Resume Next
        Dim i As Integer


        ' Vertex numbers are 1-based, so valid values run from 1 to PointsCount. A link with only
        ' two points is left alone, so a pipe never drops below its two end points.
        If VertexNum <= 0 Or VertexNum > mGoPipe.RealLink.PointsCount Or mGoPipe.RealLink.PointsCount = 2 Then Exit Sub


        ' Each later vertex moves down one slot, overwriting VertexNum. With PointsCount = 4 and
        ' VertexNum = 2, slot 2 takes slot 3 and slot 3 takes slot 4, while slot 4 keeps its old
        ' value.
        For i = VertexNum To mGoPipe.RealLink.PointsCount - 1
            mvarX(i) = mvarX(i + 1)
            mvarY(i) = mvarY(i + 1)
            mvarZ(i) = mvarZ(i + 1)
        Next i

        ' ReDim Preserve resizes the actual-coordinate arrays to an upper bound of the current
        ' PointsCount and keeps their existing values.
        ReDim Preserve mvarXactual(mGoPipe.RealLink.PointsCount)
        ReDim Preserve mvarYactual(mGoPipe.RealLink.PointsCount)
        ReDim Preserve mvarZactual(mGoPipe.RealLink.PointsCount)

    End Sub

    Friend Sub ReverseFlow()
        Dim i As Integer
        Dim GoPort1, GoPort2 As GoPort
        Dim isLocked As Boolean
        Dim ContinueFlag As Boolean

        ' The ports are captured before the old link leaves the document, so the replacement link
        ' can be attached to the same two ports afterwards.
        GoPort1 = mGoPipe.FromPort()
        GoPort2 = mGoPipe.ToPort()

        If EXE_Mode Then On Error Resume Next

        ' Locked is saved here and written back once the new view object exists, so the lock state
        ' carries over to the replacement link.
        isLocked = Locked
        Call FORMWorkspace.DiagramWS.Document.LinksLayer.Remove(mGoPipe)

        'transfer point locations
        Dim wayPoints(mGoPipe.RealLink.PointsCount - 1) As PointF
        Dim w As Integer = 0
        ' The points are copied in reverse order: i counts down while w counts up. With 3 points,
        ' wayPoints(2) gets point 0, wayPoints(1) gets point 1 and wayPoints(0) gets point 2.
        For i = mGoPipe.RealLink.PointsCount - 1 To 0 Step -1
            wayPoints(i) = mGoPipe.RealLink.GetPoint(w)
            w = w + 1
        Next i

        ' A fresh view object replaces the old link and gets a back-reference to this pipe before
        ' any points are added.
        mGoPipe = New AFTView_Pipe("")
        mGoPipe.AFTPipe = Me

        For i = 0 To wayPoints.Length - 1
            mGoPipe.RealLink.AddPoint(wayPoints(i))
        Next i

        FORMWorkspace.DiagramWS.Document.Add(mGoPipe)
        FORMWorkspace.DiagramWS.Document.LinksLayer.MoveBefore(Nothing, mGoPipe) 'move this object to the backmost level in its layer so it is behind the viewnodes
        FORMWorkspace.DiagramWS.Selection.Add(mGoPipe)

        Locked = isLocked

        ' The old from-port is attached with AddSourceLink and the old to-port with
        ' AddDestinationLink. Together with the reversed points, this swaps the roles of the two
        ' ends on the diagram.
        If GoPort1 IsNot Nothing Then GoPort1.AddSourceLink(mGoPipe)
        If GoPort2 IsNot Nothing Then GoPort2.AddDestinationLink(mGoPipe)

        ' Each connected junction updates its own record of this pipe's direction while the labels
        ' still refer to the original ends. The result is overwritten below.
        If UpstreamJctLabel > 0 Then
            i = JctIndexFromTag(UpstreamJctLabel)
            ContinueFlag = JctObj(i).ReversePipeTag(mvarNumber)
        End If
        If DownstreamJctLabel > 0 Then
            i = JctIndexFromTag(DownstreamJctLabel)
            ContinueFlag = JctObj(i).ReversePipeTag(mvarNumber)
        End If
        ' The labels and indices are swapped after the junctions are notified, so each call above
        ' reached the junction it was meant for.
        SwapIntegers(UpstreamJctLabel, DownstreamJctLabel)
        SwapIntegers(UpstreamJctIndex, DownstreamJctIndex)

        ' The sign of InitialFlow flips only when its units are set, so an unset initial flow
        ' stays untouched.
        If UnitsExist(InitialFlowUnits) Then

            InitialFlow = -InitialFlow
        End If

        ' ContinueFlag is reset to True because UpdateLabel receives it by reference.
        ContinueFlag = True
        UpdateLabel(ContinueFlag)
        ' Force-set pipe directions are refreshed only when at least one force set exists, using
        ' this pipe's index looked up from its tag.
        If ForceSetManager.NumberofForceSets > 0 Then : UpdateForceSetPipeDirection(PipeIndexFromTag(mvarNumber))
        End If

        ' End elevations are taken again from the junctions, which are now on swapped ends.
        Call SetEndElevationsToJcts()

    End Sub
    ''' <summary>
    ''' A positive SgnPipeTag selects the downstream end; zero or negative selects the upstream end.
    ''' Returns the previous junction's RemovePipe result, -1 when PipeClosedBy is set, and 0
    ''' otherwise.
    ''' </summary>
    Friend Function UpdateJctTag(ByRef SgnPipeTag As Integer, ByRef JctTag As Integer, ByRef JctIndex As Integer, ByRef OnlyUpdateTag As Boolean, Optional ByVal FromLoad As Boolean = False) As Integer
        Dim CurrentJctIndex As Integer
        Dim JctNum As Integer
        Dim PrevJctIndex As Integer
        Dim ContinueFlag As Boolean


        UpdateJctTag = 0
        ' A JctIndex of zero with a positive tag means the caller did not know the index, so it is
        ' looked up from the tag.
        If JctIndex = 0 And JctTag > 0 Then
            CurrentJctIndex = JctIndexFromTag(JctTag)
        Else
            CurrentJctIndex = JctIndex
        End If

        If SgnPipeTag > 0 Then
            JctNum = DownstreamJctLabel
        Else
            JctNum = UpstreamJctLabel
        End If
        ' Example: with SgnPipeTag = 5, DownstreamJctLabel = 3 and JctTag = 7, the pipe is removed
        ' from junction 3 and then downstream is set to 7. Removal is skipped when both ends share
        ' one label or when OnlyUpdateTag is True.
        If JctNum <> JctTag And JctNum > 0 And JctTag > 0 And OnlyUpdateTag = False Then 'remove this pipe from the previously connected junction
            PrevJctIndex = JctIndexFromTag(JctNum)
            If PrevJctIndex > 0 Then
                If UpstreamJctLabel <> DownstreamJctLabel Then
                    UpdateJctTag = JctObj(PrevJctIndex).RemovePipe(mvarNumber)
                End If
            End If
        End If
        ' The label and index are written only when the end actually changes junction. Reassigning
        ' the same tag leaves the stored index as it was.
        If JctNum <> JctTag Then
            If SgnPipeTag > 0 Then
                DownstreamJctLabel = JctTag
                DownstreamJctIndex = CurrentJctIndex
            Else
                UpstreamJctLabel = JctTag
                UpstreamJctIndex = CurrentJctIndex
            End If
        End If
        ContinueFlag = True
        ' Whether the pipe is defined is recalculated after every end update. FromLoad is passed
        ' through to IsPipeDefined.
        ContinueFlag = IsPipeDefined(ContinueFlag, FromLoad)

        ' A non-empty PipeClosedBy overrides any RemovePipe result with -1.
        If String.IsNullOrEmpty(PipeClosedBy) = False Then
            UpdateJctTag = -1
        End If
    End Function
    Friend Sub ChangeJctsOnNumChange(ByRef OldTag As Integer, ByRef NewTag As Integer)
        Dim CurrentJctIndex As Integer
        Dim Jct As Object
        Dim EventType As Integer
        Dim JctEventIndex As Integer
        Dim EventIndex As Integer

        ' Both end junctions replace OldTag with NewTag in their own pipe lists. A label of zero
        ' means the end is unconnected and is skipped.
        If UpstreamJctLabel > 0 Then
            CurrentJctIndex = JctIndexFromTag(UpstreamJctLabel)
            If CurrentJctIndex > 0 Then
                JctObj(CurrentJctIndex).ChangePipeTag(OldTag, NewTag)
            End If
        End If
        If DownstreamJctLabel > 0 Then
            CurrentJctIndex = JctIndexFromTag(DownstreamJctLabel)
            If CurrentJctIndex > 0 Then
                JctObj(CurrentJctIndex).ChangePipeTag(OldTag, NewTag)
            End If
        End If
        'change all lookup tag references to the old number
        'Junction Location for Events
        For CurrentJctIndex = 1 To MaxJctIndex
            ' Jct is declared as Object, so with Option Strict Off its members are resolved at run
            ' time for whatever specific junction type is returned.
            Jct = JctObj(CurrentJctIndex).SpecificJunctionType
            If Jct.JctHasEvents Then
                If Jct.AbsoluteTime >= TransientTypeEnum.TransientTypeSingleEvent Then 'event storage has first id for pipes and junctions and 2nd for relief valves
                    JctEventIndex = 0
                    ' The loop always runs exactly twice, for event slots 0 and 1.
                    Do
                        EventType = EventParameterType(Jct.EventParameter(JctEventIndex))
                        ' Only event parameters whose type code is -1 or less are rewritten, and
                        ' only when OldTag is positive. Either object slot that holds OldTag takes
                        ' NewTag.
                        If EventType <= -1 And OldTag > 0 Then
                            If Jct.EventFirstObject(JctEventIndex) = OldTag Then
                                Jct.EventFirstObject(JctEventIndex) = NewTag
                            End If
                            If Jct.EventSecondObject(JctEventIndex) = OldTag Then
                                Jct.EventSecondObject(JctEventIndex) = NewTag
                            End If

                        End If

                        JctEventIndex = JctEventIndex + 1
                    Loop While JctEventIndex <= 1
                End If
            End If
            ' The late-bound reference is released before the next junction is processed.
            Jct = Nothing
        Next CurrentJctIndex

        'ReliefValve Tag
        For EventIndex = 1 To NumberOfComponentTypes(objtypesEnum.objtypeReliefValve)
            ' Relief valves that use remote sensing on the renumbered pipe are pointed at NewTag.
            ' Valves not using remote sensing keep their stored number.
            With JctReliefValve(EventIndex).JReliefValve
                If .UseRemoteSensing And .RemotePipeNumber = OldTag Then
                    .RemotePipeNumber = NewTag
                End If
            End With
        Next EventIndex

    End Sub

    Private Sub Class_Terminate_Renamed()

        ' The references to time-series storage, viscosity data, wall heat transfer, additional
        ' losses and resistance data are released. Heat-transfer resistance is cleared first by
        ' calling ClearHTResistance with 0.
        mvarMDStore = Nothing  'removes all static storage of time series data

        Call ClearAllDesignAlerts()


        mvarViscosityData = Nothing

        Call ClearHTResistance(0)
        mvarPipeWallHT = Nothing
        mvarAddLossObj = Nothing
        NSLResistanceData = Nothing
    End Sub

    Friend Function ArchiveOutput() As String

        ' Field order: number, flow, then inlet/outlet pairs of pressure, temperature, enthalpy,
        ' A, gamma, Mach, Rg and Z. Next come the concentration count and its values, model
        ' status, choke status, and the heat-transfer block. Any reader must follow this order.
        Dim OutString As New StringBuilder
        Dim i As Integer


        If EXE_Mode Then On Error Resume Next

        ' The pipe number goes through ToSTR only. Every measured value after it also passes
        ' through CDecimalWrite.
        OutString.Append(ToSTR(mvarNumber))
        OutString.Append("," & CDecimalWrite(ToSTR(OutputFlowPipe)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipePressureInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipePressureOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeTempInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeTempOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeEnthInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeEnthOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeAInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeAOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeGammaInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeGammaOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeMachInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeMachOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeRgInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeRgOutlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeZInlet)))
        OutString.Append("," & CDecimalWrite(ToSTR(mvarPipeZOutlet)))
        OutString.Append("," & ToSTR(mvarNumConcentrations))
        ' Concentrations are 1-based. A count of 0 writes only the count, with no values after it.
        For i = 1 To mvarNumConcentrations
            OutString.Append("," & CDecimalWrite(ToSTR(mvarOutputConc(i))))
        Next i
        OutString.Append("," & ToSTR(ModelStatus))

        OutString.Append("," & ToSTR(CInt(ChokeStatus)))
        ' The wall heat-transfer archive is appended only when heat transfer is modeled, enabled
        ' on this pipe, and its object exists. Otherwise a single 0 takes its place.
        If IsHeatTransferModeled() And CBool(HeatTransferModel) And mvarPipeWallHT IsNot Nothing Then
            OutString.Append("," & mvarPipeWallHT.ArchiveOutput())
        Else
            OutString.Append("," & ToSTR(0))
        End If

        Return OutString.ToString

    End Function
    Friend Sub UnarchiveOptimizationOutput(ByRef ArchiveString As String)
        If EXE_Mode Then On Error Resume Next

        Dim ReadLocation As Integer
        Dim NumItems As Integer
        Dim TotalItems As Integer
        Dim TempItems As Integer
        Dim TempSng As Single
        Dim TempString As String
        Dim TempInt, i, j As Integer
        Dim ErrFlag As Integer

        ' ReadLocation is a 1-based cursor that every Get call advances. NumItems counts the
        ' fields read. Skipping any call would misalign every read after it.
        ReadLocation = 1
        NumItems = 0
        ' The first three integers are consumed up front. TotalItems is overwritten later,
        ' TempItems = 1 marks that cost-type data follows, and TempInt is discarded.
        GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
        GetIntegerData(ArchiveString, ReadLocation, NumItems, TempItems, ErrFlag)
        GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)

        ' Nothing past the three header integers is read unless automated sizing is used. The rest
        ' of the layout then depends on this pipe's optimize flag.
        If IsAutomatedSizingUsedAny() Then
            Select Case mvarOptimizeFlag
                Case OptimizeFlagEnum.NotOptimized
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, mvarMaxNumConstParams, ErrFlag)
                    ' The constraint-status matrix is loaded only when the archived constraint
                    ' count matches the current mvarNumConstraints. Otherwise the same number of
                    ' integers is read and thrown away to keep the cursor aligned, and the status
                    ' is reset with 0.
                    If mvarMaxNumConstParams > 0 And TotalItems = mvarNumConstraints Then
                        ResetContinousConstraintStatus(mvarMaxNumConstParams)
                        For j = 1 To TotalItems
                            For i = 1 To mvarMaxNumConstParams
                                GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)
                                mvarContinousConstraintStatus(j, i) = TempInt
                            Next i
                        Next j
                    Else
                        For j = 1 To TotalItems
                            For i = 1 To mvarMaxNumConstParams
                                GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)
                            Next i
                        Next j
                        ResetContinousConstraintStatus(0)
                    End If
                    ' These two strings are read only to move the cursor past them.
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetSingleData(ArchiveString, ReadLocation, NumItems, OriginalTotalCost, ErrFlag)

                Case OptimizeFlagEnum.CalculatedSolve
                    ' Each cost entry is a triple of type integer, single amount and description
                    ' string. The pipe block is followed by the additional-loss block in the same
                    ' format.
                    If TempItems = 1 Then
                        TotalItems = 0
                        GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                        Call ResetCostTypeAmounts(TotalItems, objtypesEnum.objtypePipe)
                        ' The loop bound is mvarNumCostTypeAmounts as it stands after
                        ' ResetCostTypeAmounts, not the raw count just read.
                        For i = 1 To mvarNumCostTypeAmounts
                            GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                            CostType(i) = TotalItems
                            GetSingleData(ArchiveString, ReadLocation, NumItems, TempSng, ErrFlag)
                            CostTypeAmount(i) = TempSng
                            GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                            CostTypeDBDesc(i) = TempString
                        Next i

                        'also get cost type and times for additional loss objects
                        TotalItems = 0
                        GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                        Call ResetCostTypeAmounts(TotalItems, objtypesEnum.objtypeAddLoss)
                        For i = 1 To mvarNumAddLossCostTypeAmounts
                            GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                            AddLossCostType(i) = TotalItems
                            GetSingleData(ArchiveString, ReadLocation, NumItems, TempSng, ErrFlag)
                            AddLossCostTypeAmount(i) = TempSng
                            GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                            AddLossCostTypeDBDesc(i) = TempString
                        Next i

                    End If

                    GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, mvarMaxNumConstParams, ErrFlag)
                    If mvarMaxNumConstParams > 0 And TotalItems = mvarNumConstraints Then
                        ResetContinousConstraintStatus(mvarMaxNumConstParams)
                        For j = 1 To TotalItems
                            For i = 1 To mvarMaxNumConstParams
                                GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)
                                mvarContinousConstraintStatus(j, i) = TempInt
                            Next i
                        Next j
                    Else
                        For j = 1 To TotalItems
                            For i = 1 To mvarMaxNumConstParams
                                GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)
                            Next i
                        Next j
                        ResetContinousConstraintStatus(0)
                    End If
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetSingleData(ArchiveString, ReadLocation, NumItems, OriginalTotalCost, ErrFlag)

                Case OptimizeFlagEnum.FastOptimization, OptimizeFlagEnum.FullOptimization
                    ' Full and fast optimization add the solver geometry ahead of the cost and
                    ' constraint blocks. These blocks are otherwise laid out as in the
                    ' CalculatedSolve case.
                    GetSingleData(ArchiveString, ReadLocation, NumItems, mvarSolverIDFeet, ErrFlag)  'solver diameter
                    GetSingleData(ArchiveString, ReadLocation, NumItems, mvarSolverAreaSqFt, ErrFlag)  'solver area
                    'get geometry
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, Geometry, ErrFlag)
                    GetStringData(ArchiveString, ReadLocation, NumItems, Material, ErrFlag, True)
                    GetStringData(ArchiveString, ReadLocation, NumItems, SolverSize, ErrFlag, True)
                    GetStringData(ArchiveString, ReadLocation, NumItems, SolverMaterialType, ErrFlag, True)
                    ' For flat-oval geometry, width and height come from the material tables,
                    ' using the material, size and type just read.
                    If Geometry = PipeGeometry.FlatOval Then
                        mvarSolverDuctWidthFeet = GetMaterialDuctWidth_Feet(Material, SolverSize, SolverMaterialType)
                        mvarSolverDuctHeightFeet = GetMaterialDuctHeight_Feet(Material, SolverSize, SolverMaterialType)
                    End If
                    ' The area is recalculated from the solver dimensions before the continuous
                    ' sizing values are read.
                    Call CalcPipeArea(diaChangeEnum.diaSolver, True)
                    ' This string is read only to advance the cursor.
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetSingleData(ArchiveString, ReadLocation, NumItems, ContinuousDiaFt, ErrFlag)
                    GetSingleData(ArchiveString, ReadLocation, NumItems, ContinuousWidthFt, ErrFlag)
                    GetSingleData(ArchiveString, ReadLocation, NumItems, ContinuousHeightFt, ErrFlag)
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, DiaNumDiscreteFromCont, ErrFlag)
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, WidthNumDiscreteFromCont, ErrFlag)
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, HeightNumDiscreteFromCont, ErrFlag)
                    If TempItems = 1 Then
                        TotalItems = 0
                        GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                        Call ResetCostTypeAmounts(TotalItems, objtypesEnum.objtypePipe)
                        For i = 1 To mvarNumCostTypeAmounts
                            GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                            CostType(i) = TotalItems
                            GetSingleData(ArchiveString, ReadLocation, NumItems, TempSng, ErrFlag)
                            CostTypeAmount(i) = TempSng
                            GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                            CostTypeDBDesc(i) = TempString
                        Next i

                        'also get cost type and times for additional loss objects
                        TotalItems = 0
                        GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                        Call ResetCostTypeAmounts(TotalItems, objtypesEnum.objtypeAddLoss)
                        For i = 1 To mvarNumAddLossCostTypeAmounts
                            GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                            AddLossCostType(i) = TotalItems
                            GetSingleData(ArchiveString, ReadLocation, NumItems, TempSng, ErrFlag)
                            AddLossCostTypeAmount(i) = TempSng
                            GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                            AddLossCostTypeDBDesc(i) = TempString
                        Next i
                    End If
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, TotalItems, ErrFlag)
                    GetIntegerData(ArchiveString, ReadLocation, NumItems, mvarMaxNumConstParams, ErrFlag)

                    If mvarMaxNumConstParams > 0 And TotalItems = mvarNumConstraints Then
                        ResetContinousConstraintStatus(mvarMaxNumConstParams)
                        For j = 1 To TotalItems
                            For i = 1 To mvarMaxNumConstParams
                                GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)
                                mvarContinousConstraintStatus(j, i) = TempInt
                            Next i
                        Next j
                    Else
                        For j = 1 To TotalItems
                            For i = 1 To mvarMaxNumConstParams
                                GetIntegerData(ArchiveString, ReadLocation, NumItems, TempInt, ErrFlag)
                            Next i
                        Next j
                        ResetContinousConstraintStatus(0)
                    End If
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetStringData(ArchiveString, ReadLocation, NumItems, TempString, ErrFlag, True)
                    GetSingleData(ArchiveString, ReadLocation, NumItems, OriginalTotalCost, ErrFlag)

            End Select
        End If


    End Sub

End Class
