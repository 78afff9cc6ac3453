''' <summary>
''' A junction of the model (an element of GlobalDeclarations.JctObj). It holds what every junction
''' has: identity, elevation, the connected pipes, the diagram settings and the transient run state;
''' the data of its type are in the type's object (JValve, JPump, JTank ...; SpecificJunctionType).
''' Connected pipes are kept as signed pipe numbers: +n when pipe n ends at the junction (flows in),
''' -n when pipe n starts there. JctType numbers are listed in JunctionTypes.vb.
''' </summary>
Friend Class JunctionCommon

    ''' <summary>Junction types as the output writer names them.</summary>
    Friend Enum eJctType
        jtTank = 2
        jtValve = 8
        jtControl = 9
        jtCheck = 10
        jtSpray = 16
        jtPump = 17
        jtReliefValve = 21
    End Enum

    Private mvarJctType As Integer
    Private mvarSubObjects As New Dictionary(Of Type, JunctionSpecific)

    Friend Number As Integer
    Friend Name As String = ""
    ''' <summary>Name used in the bill of materials; "None" when the user gave none.</summary>
    Friend CustomName As String = "None"
    ''' <summary>SpecCondEnum: 0 dynamic, 1 closed, 2 open / lossless; -1 also dynamic.</summary>
    Friend SpecialCondition As Integer
    Friend Elevation As Single
    Friend ElevationUnits As String = ""
    Friend DesignFactor As Single = 1
    ''' <summary>What holds the junction closed; empty when it is not closed.</summary>
    Friend JctClosedBy As String = ""
    Friend ThisIsATempObj As Boolean
    ''' <summary>Raw data file of a resistance curve given by XY data.</summary>
    Friend RawDataFileName As String = ""
    ''' <summary>Steady stagnation pressure at the junction (psia).</summary>
    Friend OutputPressureStag As Single
    ''' <summary>Sonic flow area limits (CdA, ft2); 0 means no limit.</summary>
    Friend SonicCdASolver As Double
    Friend SonicCdAReverseSolver As Double
    ''' <summary>Cost amounts by optobjCostTypeEnum, entries 1 to the upper bound.</summary>
    Friend CostType() As Integer = {0}
    Friend CostTypeAmount() As Double = {0}

    ''' <summary>The junction's own diagram object, as a pipe has its link.</summary>
    Friend GoJunction As AFTView_Junction
    ''' <summary>Icon variant and RotateFlipType; -1 takes the toolbox default.</summary>
    Friend IconIndex As Integer = -1
    Friend IconRotation As Integer = -1
    Friend WSLabelColor As Color
    Friend VRLabelX As Single
    Friend VRLabelY As Single
    ''' <summary>Text of the junction's diagram label, set by UpdateJctLabel.</summary>
    Friend LabelText As String = ""

    Private mvarPipeTags As New List(Of Integer)
    Private mvarPipeIdx As New List(Of Integer)
    ''' <summary>Flow areas (ft2) of pipes 1 and 2 by diameter basis, from UpdatePipeAreaForLoss.</summary>
    Private mvarPipeArea(2, 5) As Single

    ' Transient run state.
    Friend TransientChoked As Boolean
    Friend TransientExists As Boolean
    ''' <summary>Nonzero when the output file stores values of this junction each step.</summary>
    Friend TransientOutput As Integer
    ''' <summary>Event running: 0 none, 1 first, 2 second.</summary>
    Friend TransEventFlag As Integer
    Friend EventStartTime As Single
    ''' <summary>Conditions of a multi-condition event (event parameter 31), per event (0 first, 1 second).</summary>
    Friend EventConditions(1) As List(Of Events_Mod.EventCondition)
    Friend TimeLastEvent As Single
    Friend LocalPressureMatrix As New List(Of List(Of Double))
    Private mvarMessages As New List(Of KeyValuePair(Of Single, String))

    Friend Sub New()
        GoJunction = New AFTView_Junction With {.AFTJunction = Me}
    End Sub

#Region "Type"

    Friend Property JctType As Integer
        Get
            Return mvarJctType
        End Get
        Set(ByVal Value As Integer)
            If Value <> mvarJctType Then InitializeJctType(Value)
        End Set
    End Property

    ''' <summary>Makes the junction one of type NewType, with a new object for the type's data.</summary>
    Friend Sub InitializeJctType(ByVal NewType As Integer)
        mvarJctType = NewType
        mvarSubObjects.Clear()
        Dim Spec As JunctionSpecific = SpecificJunctionType
        If String.IsNullOrEmpty(Name) Then Name = Junction_Mod.JunctionTypeName(NewType)
    End Sub

    ''' <summary>The object holding the data of this junction's type.</summary>
    Friend ReadOnly Property SpecificJunctionType As JunctionSpecific
        Get
            Select Case mvarJctType
                Case 1 : Return JBranch
                Case 2 : Return JTank
                Case 3 : Return JFlowKnown
                Case 4 : Return JPresKnown
                Case 5 : Return JAreaChange
                Case 6 : Return JElbow
                Case 7 : Return JTeeWye
                Case 8 : Return JValve
                Case 9 : Return JControlValve
                Case 10 : Return JCheckValve
                Case 12 : Return JOrifice
                Case 13 : Return JVenturi
                Case 14 : Return JScreen
                Case 15 : Return JHeatExch
                Case 16 : Return JSpray
                Case 17 : Return JPump
                Case 20 : Return JGenComp
                Case 21 : Return JReliefValve
                Case Else : Return SubObject(Of JunctionSpecific)()
            End Select
        End Get
    End Property

    ''' <summary>The object of type T; one is made on first use.</summary>
    Private Function SubObject(Of T As {JunctionSpecific, New})() As T
        Dim Obj As JunctionSpecific = Nothing
        If Not mvarSubObjects.TryGetValue(GetType(T), Obj) Then
            Obj = New T
            Obj.ParentJunction = Me
            mvarSubObjects.Add(GetType(T), Obj)
        End If
        Return CType(Obj, T)
    End Function

    Friend ReadOnly Property JBranch As Branch_Cls
        Get
            Return SubObject(Of Branch_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JTeeWye As TeeWye_Cls
        Get
            Return SubObject(Of TeeWye_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JTank As Tank
        Get
            Return SubObject(Of Tank)()
        End Get
    End Property
    Friend ReadOnly Property JFlowKnown As FlowKnown_Cls
        Get
            Return SubObject(Of FlowKnown_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JPresKnown As PresKnown_Cls
        Get
            Return SubObject(Of PresKnown_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JAreaChange As AreaChange_Cls
        Get
            Return SubObject(Of AreaChange_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JElbow As Elbow_Cls
        Get
            Return SubObject(Of Elbow_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JValve As Valve_Cls
        Get
            Return SubObject(Of Valve_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JControlValve As ControlValve_Cls
        Get
            Return SubObject(Of ControlValve_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JCheckValve As CheckValve_Cls
        Get
            Return SubObject(Of CheckValve_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JOrifice As Orifice_Cls
        Get
            Return SubObject(Of Orifice_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JVenturi As Venturi_Cls
        Get
            Return SubObject(Of Venturi_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JScreen As Screen_Cls
        Get
            Return SubObject(Of Screen_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JHeatExch As HeatExch_Cls
        Get
            Return SubObject(Of HeatExch_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JSpray As SprayHead_Cls
        Get
            Return SubObject(Of SprayHead_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JPump As Pump
        Get
            Return SubObject(Of Pump)()
        End Get
    End Property
    Friend ReadOnly Property JGenComp As GenComp_Cls
        Get
            Return SubObject(Of GenComp_Cls)()
        End Get
    End Property
    Friend ReadOnly Property JReliefValve As ReliefValve_Cls
        Get
            Return SubObject(Of ReliefValve_Cls)()
        End Get
    End Property

#End Region

#Region "Identity and elevation"

    ''' <summary>
    ''' "J" (when ShowJ) and the number, then the name in brackets. With HideNameIfDefaultName an
    ''' empty name or the type's default name is left out.
    ''' </summary>
    Friend Function NumberAndName(Optional ByVal ShowJ As Boolean = True, Optional ByVal NumSpaces As Integer = 1, Optional ByVal HideNameIfDefaultName As Boolean = False) As String
        Dim Text As String = If(ShowJ, "J", "") & Number.ToString()
        If String.IsNullOrEmpty(Name) Then Return Text
        If HideNameIfDefaultName AndAlso Name = Junction_Mod.JunctionTypeName(mvarJctType) Then Return Text
        Return Text & "".PadLeft(NumSpaces) & "(" & Name & ")"
    End Function

    ''' <summary>This junction's index in JctObj; 0 when it is not in the model.</summary>
    Friend ReadOnly Property JctIndex As Integer
        Get
            For i As Integer = 1 To JctObj.Count - 1
                If JctObj(i) Is Me Then Return i
            Next
            Return 0
        End Get
    End Property

    ''' <summary>Elevation in feet at the inlet side (1) or outlet side (2); both are the junction elevation.</summary>
    Friend ReadOnly Property JctElevation(ByVal Side As Integer) As Single
        Get
            If String.IsNullOrEmpty(ElevationUnits) Then Return Elevation
            Return Elevation * Units_Mod.Convert_To_Feet(ElevationUnits)
        End Get
    End Property

    ''' <summary>Elevation in feet where pipe PipeNum connects.</summary>
    Friend ReadOnly Property PipeElevationFeet(ByVal PipeNum As Integer) As Single
        Get
            Dim Pos As Integer = PipeConnectedAt(PipeNum)
            Return JctElevation(If(Pos > 0 AndAlso mvarPipeTags(Pos - 1) > 0, 1, 2))
        End Get
    End Property

    Friend ReadOnly Property GetCostForType(ByVal LocalCostType As optobjCostTypeEnum) As Single
        Get
            For i As Integer = 1 To Math.Min(CostType.GetUpperBound(0), CostTypeAmount.GetUpperBound(0))
                If CostType(i) = LocalCostType Then Return CSng(CostTypeAmount(i))
            Next
            Return 0
        End Get
    End Property

    ''' <summary>Rebuilds the diagram label text.</summary>
    Friend Sub UpdateJctLabel(Optional ByVal UpdateLocation As Boolean = True)
        LabelText = NumberAndName(True, 1, True)
    End Sub

#End Region

#Region "Connected pipes"

    Friend ReadOnly Property NumberOfPipes As Integer
        Get
            Return mvarPipeTags.Count
        End Get
    End Property

    ''' <summary>Signed number of connected pipe i (1-based); 0 past the last.</summary>
    Friend ReadOnly Property PipeNumber(ByVal i As Integer) As Integer
        Get
            If i < 1 OrElse i > mvarPipeTags.Count Then Return 0
            Return mvarPipeTags(i - 1)
        End Get
    End Property

    ''' <summary>Index in PipeObj of connected pipe i; 0 past the last or when the pipe is not in the model.</summary>
    Friend ReadOnly Property PipeIndex(ByVal i As Integer) As Integer
        Get
            If i < 1 OrElse i > mvarPipeTags.Count Then Return 0
            Dim Tag As Integer = Math.Abs(mvarPipeTags(i - 1))
            Dim Idx As Integer = mvarPipeIdx(i - 1)
            If Idx < 1 OrElse Idx >= PipeObj.Count OrElse PipeObj(Idx) Is Nothing OrElse PipeObj(Idx).Number <> Tag Then
                Idx = FindPipeIndex(Tag)
                mvarPipeIdx(i - 1) = Idx
            End If
            Return Idx
        End Get
    End Property

    ''' <summary>PipeIndex(i) with the sign of the connection: + the pipe ends here, - it starts here.</summary>
    Friend ReadOnly Property PipeIndexSigned(ByVal i As Integer) As Integer
        Get
            Return Math.Sign(PipeNumber(i)) * PipeIndex(i)
        End Get
    End Property

    ''' <summary>The station of connected pipe i at the junction: its last section when it ends here, else 0.</summary>
    Friend Function PipeEndSection(ByVal i As Integer) As Integer
        If PipeNumber(i) > 0 Then Return PipeObj(PipeIndex(i)).NSections
        Return 0
    End Function

    ''' <summary>Position (1-based) of pipe PipeNum among the connected pipes, either end; 0 if not connected.</summary>
    Friend Function PipeConnectedAt(ByVal PipeNum As Integer) As Integer
        For i As Integer = 0 To mvarPipeTags.Count - 1
            If Math.Abs(mvarPipeTags(i)) = Math.Abs(PipeNum) Then Return i + 1
        Next
        Return 0
    End Function

    ''' <summary>Index of the first pipe that starts at the junction; 0 if none.</summary>
    Friend ReadOnly Property GetDownstreamPipeIndex As Integer
        Get
            For i As Integer = 1 To mvarPipeTags.Count
                If mvarPipeTags(i - 1) < 0 Then Return PipeIndex(i)
            Next
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Connects pipe end SignedPipeNum at Position (1-based; otherwise inflowing pipes go after the
    ''' other inflowing ones and outflowing pipes last). Returns 0 when connected, 1 when the junction
    ''' is closed, -1 when the junction already has all the pipes its type takes (unless
    ''' IgnoreMaxPipes).
    ''' </summary>
    Friend Function AddPipe(ByVal SignedPipeNum As Integer, Optional ByVal Position As Integer = -1, Optional ByVal IgnoreMaxPipes As Boolean = False, Optional ByVal FromLoad As Boolean = False) As Integer
        If Not String.IsNullOrEmpty(JctClosedBy) Then Return 1
        If mvarPipeTags.Contains(SignedPipeNum) Then Return 0
        If Not IgnoreMaxPipes AndAlso mvarPipeTags.Count >= Junction_Mod.MaxPipesForType(mvarJctType) Then Return -1
        InsertPipeTag(SignedPipeNum, Position)
        If Not FromLoad Then UpdatePipeAreaForLoss(diaChangeEnum.diaInput)
        Return 0
    End Function

    Private Sub InsertPipeTag(ByVal SignedPipeNum As Integer, ByVal Position As Integer)
        If Position < 1 OrElse Position > mvarPipeTags.Count + 1 Then
            Position = mvarPipeTags.Count + 1
            If SignedPipeNum > 0 Then
                Position = 1
                For i As Integer = 0 To mvarPipeTags.Count - 1
                    If mvarPipeTags(i) > 0 Then Position = i + 2
                Next
            End If
        End If
        mvarPipeTags.Insert(Position - 1, SignedPipeNum)
        mvarPipeIdx.Insert(Position - 1, FindPipeIndex(Math.Abs(SignedPipeNum)))
    End Sub

    ''' <summary>
    ''' Disconnects pipe end SignedPipeNum (the pipe's other sign when that is the only entry).
    ''' Returns 0 when removed, 1 when not connected, -1 when the junction is closed.
    ''' </summary>
    Friend Function RemovePipe(ByVal SignedPipeNum As Integer) As Integer
        If Not String.IsNullOrEmpty(JctClosedBy) Then Return -1
        Dim Pos As Integer = mvarPipeTags.IndexOf(SignedPipeNum)
        If Pos < 0 Then Pos = mvarPipeTags.IndexOf(-SignedPipeNum)
        If Pos < 0 Then Return 1
        mvarPipeTags.RemoveAt(Pos)
        mvarPipeIdx.RemoveAt(Pos)
        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds the connections from the pipes' end junction labels: pipes still connected keep
    ''' their place, new ones are added, gone ones dropped. Afterwards the label (UpdateLabel) and
    ''' the pipe areas are refreshed, except while a model is loading.
    ''' </summary>
    Friend Sub SetConnectedPipes(Optional ByVal UpdateLabel As Boolean = True, Optional ByVal FromLoad As Boolean = False)
        Dim Found As New List(Of Integer)
        For p As Integer = 1 To Math.Min(MaxPipeIndex, PipeObj.Count - 1)
            If PipeObj(p) Is Nothing Then Continue For
            If PipeObj(p).DownstreamJctLabel = Number Then Found.Add(PipeObj(p).Number)
            If PipeObj(p).UpstreamJctLabel = Number Then Found.Add(-PipeObj(p).Number)
        Next
        For i As Integer = mvarPipeTags.Count - 1 To 0 Step -1
            If Not Found.Contains(mvarPipeTags(i)) Then
                mvarPipeTags.RemoveAt(i)
                mvarPipeIdx.RemoveAt(i)
            End If
        Next
        For Each Tag As Integer In Found
            If Not mvarPipeTags.Contains(Tag) Then InsertPipeTag(Tag, -1)
        Next
        If FromLoad Then Exit Sub
        UpdatePipeAreaForLoss(diaChangeEnum.diaInput)
        If UpdateLabel Then UpdateJctLabel(False)
    End Sub

    ''' <summary>Turns the connection of pipe PipeNum around (the pipe was reversed). True if it is connected.</summary>
    Friend Function ReversePipeTag(ByVal PipeNum As Integer) As Boolean
        Dim Found As Boolean
        For i As Integer = 0 To mvarPipeTags.Count - 1
            If Math.Abs(mvarPipeTags(i)) = Math.Abs(PipeNum) Then
                mvarPipeTags(i) = -mvarPipeTags(i)
                Found = True
            End If
        Next
        Return Found
    End Function

    ''' <summary>Renumbers connected pipe OldTag to NewTag, keeping the end.</summary>
    Friend Sub ChangePipeTag(ByVal OldTag As Integer, ByVal NewTag As Integer)
        For i As Integer = 0 To mvarPipeTags.Count - 1
            If Math.Abs(mvarPipeTags(i)) = Math.Abs(OldTag) Then
                mvarPipeTags(i) = Math.Sign(mvarPipeTags(i)) * Math.Abs(NewTag)
                mvarPipeIdx(i) = FindPipeIndex(Math.Abs(NewTag))
            End If
        Next
    End Sub

    Private Shared Function FindPipeIndex(ByVal PipeNum As Integer) As Integer
        For p As Integer = 1 To PipeObj.Count - 1
            If PipeObj(p) IsNot Nothing AndAlso PipeObj(p).Number = PipeNum Then Return p
        Next
        Return 0
    End Function

    ''' <summary>Flow area (ft2) of connected pipe 1 or 2 at a diameter basis, as last stored by UpdatePipeAreaForLoss.</summary>
    Friend ReadOnly Property PipeAreaForLoss(ByVal PipeNum As Integer, ByVal diaChangeType As diaChangeEnum) As Single
        Get
            If PipeNum < 1 OrElse PipeNum > 2 Then Return 0
            Return mvarPipeArea(PipeNum, diaChangeType)
        End Get
    End Property

    ''' <summary>
    ''' Stores the flow areas of pipes 1 and 2 at the diameter basis (and its reduced form) that the
    ''' losses of the junction are based on, and the area change's transition.
    ''' </summary>
    Friend Sub UpdatePipeAreaForLoss(ByVal diaChangeType As diaChangeEnum)
        Dim LastDia As Integer = diaChangeType
        If LastDia Mod 2 = 0 AndAlso LastDia < mvarPipeArea.GetUpperBound(1) Then LastDia += 1
        For k As Integer = 1 To 2
            Dim Idx As Integer = PipeIndex(k)
            For d As Integer = diaChangeType To LastDia
                mvarPipeArea(k, d) = If(Idx > 0, PipeObj(Idx).Area(CType(d, diaChangeEnum)), 0)
            Next
        Next
        If mvarJctType = JunctionTypes.jnctypAREACHANGE Then JAreaChange.UpdateTransition()
    End Sub

#End Region

#Region "Transient run"

    Friend Property JctHasEvents As Boolean
        Get
            Return SpecificJunctionType.JctHasEvents
        End Get
        Set(ByVal Value As Boolean)
            SpecificJunctionType.JctHasEvents = Value
        End Set
    End Property

    Friend Property TransientSpecialCondition As Integer
        Get
            Return SpecificJunctionType.TransientSpecialCondition
        End Get
        Set(ByVal Value As Integer)
            SpecificJunctionType.TransientSpecialCondition = Value
        End Set
    End Property

    Friend ReadOnly Property EventParameter(ByVal i As Integer) As Integer
        Get
            Return SpecificJunctionType.EventParameter(i)
        End Get
    End Property
    Friend ReadOnly Property EventOperator(ByVal i As Integer) As Integer
        Get
            Return SpecificJunctionType.EventOperator(i)
        End Get
    End Property
    Friend ReadOnly Property EventValueSolver(ByVal i As Integer) As Single
        Get
            Return SpecificJunctionType.EventValueSolver(i)
        End Get
    End Property
    Friend ReadOnly Property EventFirstObjectIndex(ByVal i As Integer) As Integer
        Get
            Return SpecificJunctionType.EventFirstObjectIndex(i)
        End Get
    End Property
    Friend ReadOnly Property EventFirstLocation(ByVal i As Integer) As Integer
        Get
            Return SpecificJunctionType.EventFirstLocation(i)
        End Get
    End Property
    Friend ReadOnly Property EventSecondObjectIndex(ByVal i As Integer) As Integer
        Get
            Return SpecificJunctionType.EventSecondObjectIndex(i)
        End Get
    End Property
    Friend ReadOnly Property EventSecondLocation(ByVal i As Integer) As Integer
        Get
            Return SpecificJunctionType.EventSecondLocation(i)
        End Get
    End Property

    ''' <summary>The first transient data set of the junction's type.</summary>
    Friend ReadOnly Property TransientData0 As RawDataSet
        Get
            Return SpecificJunctionType.TransientData(0)
        End Get
    End Property

    ''' <summary>Sonic flow area limit (ft2) for forward, or with ReverseFlow for reverse, flow; 0 is no limit.</summary>
    Friend Function CdASolver(Optional ByVal ReverseFlow As Boolean = False) As Double
        If ReverseFlow AndAlso SonicCdAReverseSolver > 0 Then Return SonicCdAReverseSolver
        Return SonicCdASolver
    End Function

    ''' <summary>True for types whose values the output file stores each time step.</summary>
    Friend Function JctSupportsTransientDataInOutfile() As Boolean
        Return SpecificJunctionType.NumTransientOutput > 0
    End Function

    ''' <summary>Messages of the run (time in seconds, text), in the order they were added.</summary>
    Friend ReadOnly Property TransientMessages As List(Of KeyValuePair(Of Single, String))
        Get
            Return mvarMessages
        End Get
    End Property

    Friend Sub AddTransientMessage(ByVal Message As String, ByVal Time As Single)
        If String.IsNullOrEmpty(Message) Then Exit Sub
        mvarMessages.Add(New KeyValuePair(Of Single, String)(Time, Message))
    End Sub

    ''' <summary>
    ''' Readies the junction for a transient run (after the pipes are set up): clears the run state
    ''' (and the messages when ClearMessagesFlag), stores the pipe areas, turns the event object
    ''' numbers into indexes, decides whether the junction has a transient, and starts its type's
    ''' state from the steady solution.
    ''' </summary>
    Friend Sub SetupTransientData(ByVal ClearMessagesFlag As Boolean)
        If ClearMessagesFlag Then mvarMessages.Clear()
        TransientChoked = False
        TransEventFlag = 0
        EventStartTime = 0
        TimeLastEvent = 0
        LocalPressureMatrix.Clear()
        UpdatePipeAreaForLoss(diaChangeEnum.diaInput)
        UpdatePipeAreaForLoss(diaChangeEnum.diaSolver)

        Dim Spec As JunctionSpecific = SpecificJunctionType
        Spec.TransientSpecialCondition = 0
        For i As Integer = 0 To 1
            Dim Kind As Integer = Junction_Mod.EventParameterType(Spec.EventParameter(i))
            Spec.EventFirstObjectIndex(i) = EventObjectIndex(Kind, Spec.EventFirstObject(i))
            Spec.EventSecondObjectIndex(i) = EventObjectIndex(Kind, Spec.EventSecondObject(i))
        Next
        TransientExists = Spec.HasTransient
        Spec.SetupTransientRun()
    End Sub

    ''' <summary>Index of the pipe (Kind -1) or junction (Kind 1) numbered Tag; 0 otherwise.</summary>
    Friend Shared Function EventObjectIndex(ByVal Kind As Integer, ByVal Tag As Integer) As Integer
        If Tag <= 0 Then Return 0
        If Kind < 0 Then Return FindPipeIndex(Tag)
        If Kind > 0 Then
            For j As Integer = 1 To JctObj.Count - 1
                If JctObj(j) IsNot Nothing AndAlso JctObj(j).Number = Tag Then Return j
            Next
        End If
        Return 0
    End Function

#End Region

#Region "Model file"

    ''' <summary>
    ''' The junction's model-file record, comma separated: type, number, name, custom name,
    ''' elevation and units, special condition, design factor, closed by, raw data file, the sonic
    ''' CdA limits (forward and reverse), icon and rotation, label colour (OLE, -1 none), label
    ''' position, the connected pipes (count, then each signed pipe number: + the pipe ends here,
    ''' - it starts here), the costs (count, then type and amount), the conditions of each of the
    ''' two events (count, then parameter, operator, value, first object and location, second
    ''' object and location), then the data of the junction's type (JunctionSpecific.BuildData).
    ''' </summary>
    Friend Function BuildData() As String
        Dim Record As New Text.StringBuilder
        AddFields(Record, mvarJctType, Number, Name, CustomName, Elevation, ElevationUnits, SpecialCondition, DesignFactor,
                  JctClosedBy, RawDataFileName, SonicCdASolver, SonicCdAReverseSolver, IconIndex, IconRotation,
                  If(WSLabelColor.IsEmpty, -1, ColorTranslator.ToOle(WSLabelColor)), VRLabelX, VRLabelY, mvarPipeTags.Count)
        For Each Tag As Integer In mvarPipeTags
            AddFields(Record, Tag)
        Next
        Dim NumCosts As Integer = Math.Min(CostType.GetUpperBound(0), CostTypeAmount.GetUpperBound(0))
        AddFields(Record, NumCosts)
        For i As Integer = 1 To NumCosts
            AddFields(Record, CostType(i), CostTypeAmount(i))
        Next
        For e As Integer = 0 To 1
            Dim Conditions As List(Of Events_Mod.EventCondition) = If(EventConditions(e), New List(Of Events_Mod.EventCondition))
            AddFields(Record, Conditions.Count)
            For Each C As Events_Mod.EventCondition In Conditions
                AddFields(Record, C.Parameter, C.EventOperator, C.ValueSolver, C.FirstObjectIndex, C.FirstLocation, C.SecondObjectIndex, C.SecondLocation)
            Next
        Next
        SpecificJunctionType.BuildData(Record)
        Return Record.ToString
    End Function

    ''' <summary>Reads a record BuildData wrote; a field that is missing or of the wrong kind throws a ModelFileException.</summary>
    Friend Sub ParseData(ByVal DataString As String)
        Dim Index As Integer = 1
        InitializeJctType(ReadInteger(DataString, Index))
        Number = ReadInteger(DataString, Index)
        Name = ReadText(DataString, Index)
        CustomName = ReadText(DataString, Index)
        Elevation = ReadSingle(DataString, Index)
        ElevationUnits = ReadText(DataString, Index)
        SpecialCondition = ReadInteger(DataString, Index)
        DesignFactor = ReadSingle(DataString, Index)
        JctClosedBy = ReadText(DataString, Index)
        RawDataFileName = ReadText(DataString, Index)
        SonicCdASolver = ReadDouble(DataString, Index)
        SonicCdAReverseSolver = ReadDouble(DataString, Index)
        IconIndex = ReadInteger(DataString, Index)
        IconRotation = ReadInteger(DataString, Index)
        Dim LabelColor As Integer = ReadInteger(DataString, Index)
        WSLabelColor = If(LabelColor = -1, Color.Empty, ColorTranslator.FromOle(LabelColor))
        VRLabelX = ReadSingle(DataString, Index)
        VRLabelY = ReadSingle(DataString, Index)
        mvarPipeTags.Clear()
        mvarPipeIdx.Clear()
        For i As Integer = 1 To ReadInteger(DataString, Index)
            mvarPipeTags.Add(ReadInteger(DataString, Index))
            mvarPipeIdx.Add(0)
        Next
        Dim NumCosts As Integer = ReadInteger(DataString, Index)
        ReDim CostType(NumCosts), CostTypeAmount(NumCosts)
        For i As Integer = 1 To NumCosts
            CostType(i) = ReadInteger(DataString, Index)
            CostTypeAmount(i) = ReadDouble(DataString, Index)
        Next
        For e As Integer = 0 To 1
            Dim Count As Integer = ReadInteger(DataString, Index)
            EventConditions(e) = If(Count > 0, New List(Of Events_Mod.EventCondition), Nothing)
            For i As Integer = 1 To Count
                EventConditions(e).Add(New Events_Mod.EventCondition With {.Parameter = ReadInteger(DataString, Index), .EventOperator = ReadInteger(DataString, Index),
                    .ValueSolver = ReadSingle(DataString, Index), .FirstObjectIndex = ReadInteger(DataString, Index), .FirstLocation = ReadInteger(DataString, Index),
                    .SecondObjectIndex = ReadInteger(DataString, Index), .SecondLocation = ReadInteger(DataString, Index)})
            Next
        Next
        SpecificJunctionType.ParseData(DataString, Index)
        If Index <= DataString.Length Then Throw New ModelFileException("the junction record has more fields than its type reads")
    End Sub

#End Region

    ''' <summary>
    ''' Copies another junction's data into this one. CopyLevel 1 and 2 (a full copy, as for a
    ''' backup) include the number, name, elevation, connected pipes and diagram settings; higher
    ''' levels (copy and paste of properties) keep this junction's own.
    ''' </summary>
    Friend Sub CopyMeFrom(ByVal Other As JunctionCommon, ByVal CopyLevel As Integer)
        If Other Is Nothing OrElse Other Is Me Then Exit Sub
        If CopyLevel <= 2 Then
            Number = Other.Number
            Name = Other.Name
            Elevation = Other.Elevation
            ElevationUnits = Other.ElevationUnits
            mvarPipeTags = New List(Of Integer)(Other.mvarPipeTags)
            mvarPipeIdx = New List(Of Integer)(Other.mvarPipeIdx)
            mvarPipeArea = CType(Other.mvarPipeArea.Clone(), Single(,))
            JctClosedBy = Other.JctClosedBy
            IconIndex = Other.IconIndex
            IconRotation = Other.IconRotation
            WSLabelColor = Other.WSLabelColor
            VRLabelX = Other.VRLabelX
            VRLabelY = Other.VRLabelY
            LabelText = Other.LabelText
            For e As Integer = 0 To 1
                EventConditions(e) = If(Other.EventConditions(e) Is Nothing, Nothing, Other.EventConditions(e).Select(Function(C) New Events_Mod.EventCondition With {
                    .Parameter = C.Parameter, .EventOperator = C.EventOperator, .ValueSolver = C.ValueSolver, .FirstObjectIndex = C.FirstObjectIndex,
                    .FirstLocation = C.FirstLocation, .SecondObjectIndex = C.SecondObjectIndex, .SecondLocation = C.SecondLocation}).ToList())
            Next
        End If
        If mvarJctType <> Other.mvarJctType Then InitializeJctType(Other.mvarJctType)
        CustomName = Other.CustomName
        SpecialCondition = Other.SpecialCondition
        DesignFactor = Other.DesignFactor
        RawDataFileName = Other.RawDataFileName
        OutputPressureStag = Other.OutputPressureStag
        SonicCdASolver = Other.SonicCdASolver
        SonicCdAReverseSolver = Other.SonicCdAReverseSolver
        CostType = CType(Other.CostType.Clone(), Integer())
        CostTypeAmount = CType(Other.CostTypeAmount.Clone(), Double())
        For Each Entry As KeyValuePair(Of Type, JunctionSpecific) In Other.mvarSubObjects
            Dim Mine As JunctionSpecific = Nothing
            If Not mvarSubObjects.TryGetValue(Entry.Key, Mine) Then
                Mine = CType(Activator.CreateInstance(Entry.Key, True), JunctionSpecific)
                Mine.ParentJunction = Me
                mvarSubObjects.Add(Entry.Key, Mine)
            End If
            Mine.CopyMeFrom(Entry.Value)
        Next
    End Sub

End Class
