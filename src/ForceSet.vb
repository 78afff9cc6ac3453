''' <summary>
''' A force set: the axial force the fluid puts on the piping between a point on one pipe
''' (FromPipeTag, FromPipeLength from its inlet) and a point on another or the same pipe, along the
''' pipes joining them. Each time step gives three parts, lbf, positive in the From-to-To
''' direction: the pressure part (gauge static pressure times area at the From point less that at
''' the To point), the friction part (minus the wall friction along the path) and the momentum
''' part (momentum flux at the To point less that at the From point). The force with friction adds
''' the friction part and the force with momentum subtracts the momentum part, so in steady flow
''' the force with both is zero.
''' </summary>
Friend Class ForceSet

    ''' <summary>Which parts a force includes (index of the *Includes arrays): bit 1 friction, bit 2 momentum.</summary>
    Friend Enum includetypeEnum
        includetypeNone = 0
        includetypeFriction = 1
        includetypeMomentum = 2
        includetypeAll = 3
    End Enum

    Private Const Gc As Double = 32.174

    Friend ForceSetID As Integer
    Friend Name As String = ""
    ''' <summary>Only applied force sets are computed and written to the output file.</summary>
    Friend Apply As Boolean = True
    Friend FromPipeTag As Integer
    Friend ToPipeTag As Integer
    ''' <summary>Distance from the pipe's inlet, in ForceSetManager.ForceSetLengthUnits.</summary>
    Friend FromPipeLength As Single
    Friend ToPipeLength As Single

    ''' <summary>The three parts at the current time step, lbf.</summary>
    Friend ForceWOFricMomentAtTimestep As Single
    Friend ForceFrictionPartTimestep As Single
    Friend ForceMomentumPartTimestep As Single

    ''' <summary>Run summary per include type: maximum and its time, minimum and its time, average, RMS.</summary>
    Friend MaxForceIncludes(3) As Single
    Friend MaxForceTimeIncludes(3) As Single
    Friend MinForceIncludes(3) As Single
    Friend MinForceTimeIncludes(3) As Single
    Friend AvgForceIncludes(3) As Single
    Friend RMSForceIncludes(3) As Single

    Private Structure PathSegment
        Dim PipeIndex As Integer
        Dim FirstStation As Integer
        Dim LastStation As Integer
    End Structure

    ''' <summary>The stations from the From point to the To point, pipe by pipe.</summary>
    Private ReadOnly mvarPath As New List(Of PathSegment)
    Private mvarNumSamples As Long
    Private ReadOnly mvarSum(3) As Double
    Private ReadOnly mvarSumSquares(3) As Double

    ''' <summary>The force including the parts IncludeType names.</summary>
    Friend Function ForceIncluding(ByVal IncludeType As includetypeEnum) As Single
        Dim Force As Single = ForceWOFricMomentAtTimestep
        If (IncludeType And includetypeEnum.includetypeFriction) <> 0 Then Force += ForceFrictionPartTimestep
        If (IncludeType And includetypeEnum.includetypeMomentum) <> 0 Then Force -= ForceMomentumPartTimestep
        Return Force
    End Function

    ''' <summary>
    ''' Finds the pipes from the From point to the To point (the fewest pipes joined at junctions)
    ''' and the stations of the two points. False when a pipe is missing or no path joins them.
    ''' </summary>
    Friend Function BuildPath(ByVal LengthUnits As String) As Boolean
        mvarPath.Clear()
        Dim FromPipe As Integer = Workspace_Mod.PipeIndexFromTag(FromPipeTag)
        Dim ToPipe As Integer = Workspace_Mod.PipeIndexFromTag(ToPipeTag)
        If FromPipe = 0 OrElse ToPipe = 0 Then Return False
        Dim ToFeet As Double = Units_Mod.Convert_To_Feet(LengthUnits)
        Dim FromStation As Integer = StationAt(FromPipe, FromPipeLength * ToFeet)
        Dim ToStation As Integer = StationAt(ToPipe, ToPipeLength * ToFeet)

        Dim Previous As New Dictionary(Of Integer, Integer) From {{FromPipe, 0}}
        Dim Pending As New Queue(Of Integer)
        Pending.Enqueue(FromPipe)
        Do While Pending.Count > 0 AndAlso Not Previous.ContainsKey(ToPipe)
            Dim Pipe As Integer = Pending.Dequeue()
            For Other As Integer = 1 To GlobalDeclarations.MaxPipeIndex
                If Not Previous.ContainsKey(Other) AndAlso SharedJct(Pipe, Other) > 0 Then
                    Previous(Other) = Pipe
                    Pending.Enqueue(Other)
                End If
            Next
        Loop
        If Not Previous.ContainsKey(ToPipe) Then Return False

        Dim Pipes As New List(Of Integer)
        Dim Walk As Integer = ToPipe
        Do While Walk <> 0
            Pipes.Insert(0, Walk)
            Walk = Previous(Walk)
        Loop
        For k As Integer = 0 To Pipes.Count - 1
            Dim Pipe As Integer = Pipes(k)
            Dim NSec As Integer = GlobalDeclarations.PipeObj(Pipe).NSections
            Dim Segment As New PathSegment With {.PipeIndex = Pipe}
            If k = 0 Then
                Segment.FirstStation = FromStation
            Else
                Segment.FirstStation = If(SharedJct(Pipes(k - 1), Pipe) = EndJcts(Pipe)(0), 0, NSec)
            End If
            If k = Pipes.Count - 1 Then
                Segment.LastStation = ToStation
            Else
                Segment.LastStation = If(SharedJct(Pipe, Pipes(k + 1)) = EndJcts(Pipe)(1), NSec, 0)
            End If
            mvarPath.Add(Segment)
        Next
        Return True
    End Function

    ''' <summary>The station nearest a distance (feet) from the pipe's inlet.</summary>
    Private Shared Function StationAt(ByVal PipeIndex As Integer, ByVal DistanceFeet As Double) As Integer
        With GlobalDeclarations.PipeObj(PipeIndex)
            If .NSections <= 0 OrElse .LengthTotalFeet <= 0 Then Return 0
            Return CInt(Math.Max(0, Math.Min(.NSections, Math.Round(DistanceFeet / .LengthTotalFeet * .NSections))))
        End With
    End Function

    ''' <summary>The junction indexes at the inlet and outlet of a pipe (0 when not connected).</summary>
    Private Shared Function EndJcts(ByVal PipeIndex As Integer) As Integer()
        With GlobalDeclarations.PipeObj(PipeIndex)
            Return {Workspace_Mod.JctIndexFromTag(.UpstreamJctLabel), Workspace_Mod.JctIndexFromTag(.DownstreamJctLabel)}
        End With
    End Function

    ''' <summary>A junction both pipes connect to; 0 when none (or the same pipe).</summary>
    Private Shared Function SharedJct(ByVal PipeA As Integer, ByVal PipeB As Integer) As Integer
        If PipeA = PipeB Then Return 0
        Dim B() As Integer = EndJcts(PipeB)
        For Each Jct As Integer In EndJcts(PipeA)
            If Jct > 0 AndAlso (Jct = B(0) OrElse Jct = B(1)) Then Return Jct
        Next
        Return 0
    End Function

    ''' <summary>True when the path has been found (BuildPath).</summary>
    Friend ReadOnly Property HasPath As Boolean
        Get
            Return mvarPath.Count > 0
        End Get
    End Property

    ''' <summary>The three parts from the pipes' current (new) station values.</summary>
    Friend Sub CalcForcesForCurrentTimeStep()
        Dim PAmbient As Double = ComponentData.SystemData.PAmbientPSIA
        Dim First As PathSegment = mvarPath(0)
        Dim Last As PathSegment = mvarPath(mvarPath.Count - 1)
        Dim PressureFrom, PressureTo, MomentumFrom, MomentumTo As Double
        With GlobalDeclarations.PipeObj(First.PipeIndex)
            PressureFrom = (.PStaticSecNew(First.FirstStation) - PAmbient) * 144 * .Area
            MomentumFrom = .RhoStaticSecNew(First.FirstStation) * .VelSecNew(First.FirstStation) ^ 2 * .Area / Gc
        End With
        With GlobalDeclarations.PipeObj(Last.PipeIndex)
            PressureTo = (.PStaticSecNew(Last.LastStation) - PAmbient) * 144 * .Area
            MomentumTo = .RhoStaticSecNew(Last.LastStation) * .VelSecNew(Last.LastStation) ^ 2 * .Area / Gc
        End With

        ' Wall friction along the path: f dx/D rho V|V|/(2 gc) A per section, signed by the
        ' direction the path runs through the pipe.
        Dim Friction As Double = 0
        For Each Segment As PathSegment In mvarPath
            Dim Direction As Integer = Math.Sign(Segment.LastStation - Segment.FirstStation)
            If Direction = 0 Then Continue For
            With GlobalDeclarations.PipeObj(Segment.PipeIndex)
                Dim dx As Double = .LengthTotalFeet / .NSections
                Dim D As Double = .IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                Dim A As Double = .Area
                For k As Integer = Math.Min(Segment.FirstStation, Segment.LastStation) To Math.Max(Segment.FirstStation, Segment.LastStation) - 1
                    Dim f As Double = (.ffactorSecNew(k) + .ffactorSecNew(k + 1)) / 2
                    Dim Rho As Double = (.RhoStaticSecNew(k) + .RhoStaticSecNew(k + 1)) / 2
                    Dim V As Double = (.VelSecNew(k) + .VelSecNew(k + 1)) / 2
                    Friction += Direction * f * dx / D * Rho * V * Math.Abs(V) / (2 * Gc) * A
                Next
            End With
        Next

        ForceWOFricMomentAtTimestep = CSng(PressureFrom - PressureTo)
        ForceFrictionPartTimestep = CSng(-Friction)
        ForceMomentumPartTimestep = CSng(MomentumTo - MomentumFrom)
    End Sub

    ''' <summary>Clears the run summary.</summary>
    Friend Sub ResetSummary()
        mvarNumSamples = 0
        For j As Integer = 0 To 3
            mvarSum(j) = 0
            mvarSumSquares(j) = 0
            MaxForceIncludes(j) = 0 : MaxForceTimeIncludes(j) = 0
            MinForceIncludes(j) = 0 : MinForceTimeIncludes(j) = 0
            AvgForceIncludes(j) = 0 : RMSForceIncludes(j) = 0
        Next
    End Sub

    ''' <summary>Adds the current forces (at Time, seconds) to the run summary.</summary>
    Friend Sub UpdateSummary(ByVal Time As Single)
        For j As Integer = 0 To 3
            Dim Force As Single = ForceIncluding(CType(j, includetypeEnum))
            If mvarNumSamples = 0 OrElse Force > MaxForceIncludes(j) Then
                MaxForceIncludes(j) = Force
                MaxForceTimeIncludes(j) = Time
            End If
            If mvarNumSamples = 0 OrElse Force < MinForceIncludes(j) Then
                MinForceIncludes(j) = Force
                MinForceTimeIncludes(j) = Time
            End If
            mvarSum(j) += Force
            mvarSumSquares(j) += CDbl(Force) * Force
        Next
        mvarNumSamples += 1
    End Sub

    ''' <summary>Sets the average and RMS of the run.</summary>
    Friend Sub FinalizeSummary()
        If mvarNumSamples = 0 Then Exit Sub
        For j As Integer = 0 To 3
            AvgForceIncludes(j) = CSng(mvarSum(j) / mvarNumSamples)
            RMSForceIncludes(j) = CSng(Math.Sqrt(mvarSumSquares(j) / mvarNumSamples))
        Next
    End Sub

End Class

''' <summary>Force-set summary values an output-file query asks for.</summary>
Friend Enum ForceSumOutputEnum
    forcesumoutputMaxPositiveForce
    forcesumoutputMaxPositiveForceTime
    forcesumoutputMaxNegativeForce
    forcesumoutputMaxAbsForce
    forcesumoutputMaxAbsForceTime
    forcesumoutputAvgForce
    forcesumoutputRMS
End Enum

''' <summary>The model's force sets (Pipe_Mod.ForceSetManager), 1-based.</summary>
Friend Class ForceSetManager_Cls

    ''' <summary>Units of the force sets' FromPipeLength and ToPipeLength.</summary>
    Friend ForceSetLengthUnits As String = "feet"
    Private ReadOnly mvarSets As New List(Of ForceSet) From {Nothing}

    Friend ReadOnly Property NumberofForceSets As Integer
        Get
            Return mvarSets.Count - 1
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal Index As Integer) As ForceSet
        Get
            Return mvarSets(Index)
        End Get
    End Property

    ''' <summary>Adds a force set and returns its index.</summary>
    ''' <summary>Makes this manager hold copies of Source's force sets (their input: ID, name, applied, ends) and its length units.</summary>
    Friend Sub CopyMeFrom(ByVal Source As ForceSetManager_Cls)
        If Source Is Me Then Exit Sub
        ForceSetLengthUnits = Source.ForceSetLengthUnits
        mvarSets.RemoveRange(1, mvarSets.Count - 1)
        For i As Integer = 1 To Source.NumberofForceSets
            Dim S As ForceSet = Source(i)
            mvarSets.Add(New ForceSet With {.ForceSetID = S.ForceSetID, .Name = S.Name, .Apply = S.Apply, .FromPipeTag = S.FromPipeTag,
                                            .FromPipeLength = S.FromPipeLength, .ToPipeTag = S.ToPipeTag, .ToPipeLength = S.ToPipeLength})
        Next
    End Sub

    ''' <summary>True when Other holds the same force sets (same input, same order) in the same length units.</summary>
    Friend Function IsEquivalentTo(ByVal Other As ForceSetManager_Cls) As Boolean
        If Other Is Nothing OrElse Other.NumberofForceSets <> NumberofForceSets OrElse Other.ForceSetLengthUnits <> ForceSetLengthUnits Then Return False
        For i As Integer = 1 To NumberofForceSets
            Dim A As ForceSet = mvarSets(i), B As ForceSet = Other(i)
            If A.ForceSetID <> B.ForceSetID OrElse A.Name <> B.Name OrElse A.Apply <> B.Apply OrElse A.FromPipeTag <> B.FromPipeTag OrElse
               A.FromPipeLength <> B.FromPipeLength OrElse A.ToPipeTag <> B.ToPipeTag OrElse A.ToPipeLength <> B.ToPipeLength Then Return False
        Next
        Return True
    End Function

    Friend Function AddForceSet(ByVal NewSet As ForceSet) As Integer
        mvarSets.Add(NewSet)
        Return NumberofForceSets
    End Function

    ''' <summary>The index of the force set with ID ForceSetID; 0 when there is none.</summary>
    Friend Function GetForceSetIndexFromID(ByVal ForceSetID As Integer) As Integer
        For i As Integer = 1 To NumberofForceSets
            If mvarSets(i).ForceSetID = ForceSetID Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The number of applied force sets (of all sets when AppliedOnly is False).</summary>
    Friend Function NumAppliedForceSets(ByVal AppliedOnly As Boolean) As Integer
        Dim Count As Integer = 0
        For i As Integer = 1 To NumberofForceSets
            If mvarSets(i).Apply OrElse Not AppliedOnly Then Count += 1
        Next
        Return Count
    End Function

    ''' <summary>A pipe renumbered from OldTag to NewTag: the force sets that end on it follow.</summary>
    Friend Sub ChangeObjTag(ByVal OldTag As Integer, ByVal NewTag As Integer)
        For i As Integer = 1 To NumberofForceSets
            With mvarSets(i)
                If .FromPipeTag = OldTag Then .FromPipeTag = NewTag
                If .ToPipeTag = OldTag Then .ToPipeTag = NewTag
            End With
        Next
    End Sub

    ''' <summary>
    ''' Checks that each force set (each applied one when AppliedOnly) has its pipes, positions
    ''' within them and a path between them. ErrorFound is set when one does not; ShowMessages
    ''' names it to the user, and TurnOffBadSets stops applying it.
    ''' </summary>
    Friend Sub CheckForceSetsForProblems(ByRef ErrorFound As Boolean, ByVal ShowMessages As Boolean, ByVal TurnOffBadSets As Boolean, ByVal AppliedOnly As Boolean)
        ErrorFound = False
        Dim ToFeet As Double = Units_Mod.Convert_To_Feet(ForceSetLengthUnits)
        For i As Integer = 1 To NumberofForceSets
            Dim FS As ForceSet = mvarSets(i)
            If AppliedOnly AndAlso Not FS.Apply Then Continue For
            Dim Problem As String = ""
            Dim FromPipe As Integer = Workspace_Mod.PipeIndexFromTag(FS.FromPipeTag)
            Dim ToPipe As Integer = Workspace_Mod.PipeIndexFromTag(FS.ToPipeTag)
            If FromPipe = 0 Then
                Problem = "pipe P" & FS.FromPipeTag.ToString & " does not exist"
            ElseIf ToPipe = 0 Then
                Problem = "pipe P" & FS.ToPipeTag.ToString & " does not exist"
            ElseIf FS.FromPipeLength < 0 OrElse FS.FromPipeLength * ToFeet > GlobalDeclarations.PipeObj(FromPipe).LengthTotalFeet * 1.0001 Then
                Problem = "its start is not within pipe P" & FS.FromPipeTag.ToString
            ElseIf FS.ToPipeLength < 0 OrElse FS.ToPipeLength * ToFeet > GlobalDeclarations.PipeObj(ToPipe).LengthTotalFeet * 1.0001 Then
                Problem = "its end is not within pipe P" & FS.ToPipeTag.ToString
            ElseIf Not FS.BuildPath(ForceSetLengthUnits) Then
                Problem = "no pipes connect P" & FS.FromPipeTag.ToString & " and P" & FS.ToPipeTag.ToString
            End If
            If Problem <> "" Then
                ErrorFound = True
                If TurnOffBadSets Then FS.Apply = False
                If ShowMessages Then Common_Mod.ShowMessage("Force set " & FS.ForceSetID.ToString & " (" & FS.Name & "): " & Problem & ".", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Next
    End Sub

    ''' <summary>Prepares the applied force sets for a run on the current sectioning: finds their path stations and clears their summaries.</summary>
    Friend Sub CheckandUpdatePipeOutputStations()
        For i As Integer = 1 To NumberofForceSets
            If mvarSets(i).Apply Then
                mvarSets(i).BuildPath(ForceSetLengthUnits)
                mvarSets(i).ResetSummary()
            End If
        Next
    End Sub

End Class

Partial Module Pipe_Mod

    Friend ForceSetManager As New ForceSetManager_Cls

    ''' <summary>
    ''' Forces of every applied force set at the current time step (TimeStep at Time, seconds):
    ''' the three parts, the run summary, and the force-set design alerts.
    ''' </summary>
    Friend Sub CalcForceOutputValuesForCurrentTimeStep(ByVal TimeStep As Long, ByVal Time As Single)
        Dim ForceValues(3) As Single
        For i As Integer = 1 To ForceSetManager.NumberofForceSets
            Dim FS As ForceSet = ForceSetManager(i)
            If Not FS.Apply Then Continue For
            If Not FS.HasPath AndAlso Not FS.BuildPath(ForceSetManager.ForceSetLengthUnits) Then Continue For
            FS.CalcForcesForCurrentTimeStep()
            FS.UpdateSummary(Time)
            For j As Integer = 0 To 3
                ForceValues(j) = FS.ForceIncluding(CType(j, ForceSet.includetypeEnum))
            Next
            ComponentData.DesignAlertMgr.CheckDAHitStatusForceSets(FS.ForceSetID, ForceValues, TimeStep)
        Next
    End Sub

    ''' <summary>Sets the run averages and RMS values of the applied force sets.</summary>
    Friend Sub FinalizeAllForceCalcs()
        For i As Integer = 1 To ForceSetManager.NumberofForceSets
            If ForceSetManager(i).Apply Then ForceSetManager(i).FinalizeSummary()
        Next
    End Sub

    ''' <summary>The force parts the output settings include (OutputData.ForceIncludeFriction, ForceIncludeMomentum).</summary>
    Friend Function GetForceIncludeIndexFromOutputCtrl() As ForceSet.includetypeEnum
        Dim IncludeType As ForceSet.includetypeEnum = ForceSet.includetypeEnum.includetypeNone
        If ComponentData.OutputData.ForceIncludeFriction Then IncludeType = IncludeType Or ForceSet.includetypeEnum.includetypeFriction
        If ComponentData.OutputData.ForceIncludeMomentum Then IncludeType = IncludeType Or ForceSet.includetypeEnum.includetypeMomentum
        Return IncludeType
    End Function

End Module
