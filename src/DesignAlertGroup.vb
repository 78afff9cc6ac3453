''' <summary>
''' A named set of design alert parameters for one object type, together with the objects they apply
''' to. It saves and loads its parameters, keeps a tag-to-index object list, and posts the first
''' limit crossing of each object.
''' </summary>
Friend Class DesignAlertGroup

    Friend DASetID As Integer
    Friend DASetName As String
    Friend DASetObjType As ComponentData.objtypesEnum
    Friend ActionType As actiontypeEnum
    Friend NumDesignAlertParams As Integer
    ''' <summary>
    ''' Slot 0 is always allocated and never used. The upper bound equals NumDesignAlertParams after
    ''' every add, remove, clear and parse.
    ''' </summary>
    Friend DesignAlertParam() As DesignAlert 'array (1 to N) with parameters covered by this group
    ''' <summary>
    ''' The sorted keys give ascending tag order. GetObjectTagInList, GetObjectIndexInList and
    ''' ResetAllDAHitStatus rely on that order for positions.
    ''' </summary>
    Private ObjectDictionary As New SortedDictionary(Of Integer, Integer) 'pipe tag / pipe index pairs or jct tag / jct index pairs for objects valid for this DAGroup

    ''' <summary>
    ''' Within this class ActionType is only stored, copied, serialized and compared. No check here
    ''' reads it.
    ''' </summary>
    Friend Enum actiontypeEnum As Integer
        actiontypeAny_OR = 0
        actiontypeAll_AND = 1
    End Enum

    Public ReadOnly Property GetDASetId() As Integer
        Get
            Return Me.DASetID
        End Get
    End Property

    Public ReadOnly Property GetDASetName() As String
        Get
            Return Me.DASetName
        End Get
    End Property

    ''' <summary>
    ''' Appends one parameter and returns its 1-based index, or 0 if an exception occurs. The
    ''' parameter takes its ObjType from this group.
    ''' </summary>
    Friend Function AddDAParameter(ByRef NewParamType As Integer, ByRef NewMinMax As Integer, ByRef NewValue As Single, ByRef NewUnits As String) As Integer


        Try
            NumDesignAlertParams += 1
            ' ReDim Preserve keeps existing entries and grows the array by one slot, leaving slot
            ' 0 unused.
            ReDim Preserve DesignAlertParam(NumDesignAlertParams)
            DesignAlertParam(NumDesignAlertParams) = New DesignAlert
            With DesignAlertParam(NumDesignAlertParams)
                .ObjType = Me.DASetObjType
                .Parameter = NewParamType
                .MinMax = NewMinMax
                .Value = NewValue
                .Units = NewUnits
            End With

            Return NumDesignAlertParams
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A DAIndex of 0 lists every parameter, and any other value lists just that one. A DAIndex
    ''' above the count returns before BindStart, leaving the list box untouched. Each line is added
    ''' together with its 1-based parameter index. Exceptions are swallowed.
    ''' </summary>
    Friend Sub FillDAParamListBox(ByRef LocalListBox As AFTListBox, DAIndex As Integer)
        Dim ListLine As String
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        Dim DAParamIndex As Integer

        Try
            If DAIndex > NumDesignAlertParams Then
                Exit Sub
            End If
            If DAIndex = 0 Then
                StartIndex = 1
                EndIndex = NumDesignAlertParams
            Else
                StartIndex = DAIndex
                EndIndex = DAIndex
            End If

            LocalListBox.BindStart()
            For DAParamIndex = StartIndex To EndIndex
                ListLine = DesignAlertParam(DAParamIndex).GetDisplayString()
                LocalListBox.AFTListAdd(ListLine, DAParamIndex)
            Next
            LocalListBox.BindEnd()
            ' Adding items leaves nothing selected afterwards.
            LocalListBox.ClearSelected()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' An index outside 1 to the count is ignored. Later entries shift down by one, so order is
    ''' kept and indexes stay contiguous.
    ''' </summary>
    Friend Sub RemoveDAParameter(ByRef RevmoveIndex As Integer)
        Dim DAParamIndex As Integer

        If RevmoveIndex < 1 Or RevmoveIndex > NumDesignAlertParams Then Exit Sub
        For DAParamIndex = RevmoveIndex To NumDesignAlertParams - 1
            DesignAlertParam(DAParamIndex) = DesignAlertParam(DAParamIndex + 1)
        Next
        NumDesignAlertParams -= 1
        ReDim Preserve DesignAlertParam(NumDesignAlertParams)

    End Sub

    Friend Sub ClearAllDAParameters()
        NumDesignAlertParams = 0
        ' ReDim to 0 leaves only the unused slot, so the array is never Nothing and loops from 1
        ' To 0 do nothing. The object list is not cleared.
        ReDim DesignAlertParam(NumDesignAlertParams)
    End Sub

    ''' <summary>
    ''' OnlyParamData keeps this group's ID, name, type and action type, and copies only the
    ''' parameters and the object list. MakeNewID draws a fresh ID from DesignAlertMgr instead of
    ''' sharing the source's ID. Parameters are rebuilt from four fields, so hit records are not
    ''' copied. When OnlyParamData is set, they take this group's object type, not the source's.
    ''' </summary>
    Friend Sub CopyMeFrom(ByRef OtherDASet As DesignAlertGroup, ByRef OnlyParamData As Boolean, ByRef MakeNewID As Boolean)
        Dim DAParamIndex As Integer

        With OtherDASet

            If Not OnlyParamData Then
                If MakeNewID Then
                    Me.DASetID = DesignAlertMgr.GetNextDASetID
                Else
                    Me.DASetID = .DASetID
                End If
                Me.DASetName = .DASetName
                Me.DASetObjType = .DASetObjType
                Me.ActionType = .ActionType
            End If

            ' With the count at zero, AddDAParameter refills the array from slot 1 upward.
            Me.NumDesignAlertParams = 0            'Change the count to zero
            For DAParamIndex = 1 To .NumDesignAlertParams
                With .DesignAlertParam(DAParamIndex)
                    Me.AddDAParameter(.Parameter, .MinMax, .Value, .Units)
                End With
            Next DAParamIndex

            ' CopyObjectListTo clears the target first, so this group's previous object list is
            ' replaced, not merged.
            OtherDASet.CopyObjectListTo(Me.ObjectDictionary)
        End With
    End Sub

    ''' <summary>
    ''' Field order is ID, name, object type, action type, parameter count, then each parameter's
    ''' own fields, all comma separated. ParseData reads the fields in this exact order. The object
    ''' list is not written.
    ''' </summary>
    Friend Function BuildData() As String
        Dim RetValue As New Text.StringBuilder
        Dim DAParamIndex As Integer

        ' In EXE_Mode, a field that fails to build is skipped and the rest are still appended.
        If EXE_Mode Then On Error Resume Next

        RetValue.Append(Me.DASetID.ToString)                            'Integer
        ' RemoveFluidComma keeps commas in the name from splitting fields. ParseData reverses it
        ' with AddFluidComma.
        RetValue.Append("," & RemoveFluidComma(Me.DASetName, "", True))    'String
        RetValue.Append("," & CInteger(Me.DASetObjType, False).ToString) 'Integer
        RetValue.Append("," & CInteger(Me.ActionType, False).ToString)   'Integer
        RetValue.Append("," & Me.NumDesignAlertParams.ToString)         'Integer
        For DAParamIndex = 1 To Me.NumDesignAlertParams
            RetValue.Append("," & Me.DesignAlertParam(DAParamIndex).BuildData)
        Next


        Return RetValue.ToString
    End Function

    ''' <summary>
    ''' Reads fields in BuildData order. DataStart and TotalCount advance through the string as each
    ''' field is read, and TotalCount is returned. Any previous parameters are discarded. The object
    ''' list is left as it was.
    ''' </summary>
    Friend Function ParseData(ByRef DataString As String, IsBuildFile As Boolean) As Integer
        Dim TempData As String

        Dim DataStart As Integer
        Dim DataNum As Integer
        Dim TempInt As Integer
        Dim DAParamIndex As Integer
        Dim TotalCount As Integer

        If EXE_Mode Then On Error Resume Next

        DataStart = 1
        TempInt = 0     'Separator type
        GetIntegerData(DataString, DataStart, TempInt, DataNum, TotalCount)

        ' Only build files keep the stored ID. Other sources get the next free ID from
        ' DesignAlertMgr, so they cannot collide with existing groups.
        If IsBuildFile Then
            Me.DASetID = DataNum
        Else
            Me.DASetID = DesignAlertMgr.GetNextDASetID
        End If

        GetStringData(DataString, DataStart, TempInt, TempData, TotalCount, True)           'String
        Me.DASetName = AddFluidComma(TempData, True)


        GetIntegerData(DataString, DataStart, TempInt, DataNum, TotalCount)           'Integer
        Me.DASetObjType = DataNum
        GetIntegerData(DataString, DataStart, TempInt, DataNum, TotalCount)           'Integer
        Me.ActionType = DataNum
        GetIntegerData(DataString, DataStart, TempInt, DataNum, TotalCount)           'Integer
        Me.NumDesignAlertParams = DataNum
        ReDim Me.DesignAlertParam(Me.NumDesignAlertParams)  'Dimension our array
        For DAParamIndex = 1 To Me.NumDesignAlertParams
            Me.DesignAlertParam(DAParamIndex) = New DesignAlert
            DesignAlertParam(DAParamIndex).ParseData(DataString, DataStart, TempInt, TotalCount)
            ' The group's object type is set after each parameter parses, overriding whatever the
            ' parse left there.
            DesignAlertParam(DAParamIndex).ObjType = Me.DASetObjType  'Need to pass objtype down - used in DAParam
        Next DAParamIndex

        Return TotalCount

    End Function


    ''' <summary>
    ''' A tag already in the list is ignored. The index is looked up from the tag: pipe groups use
    ''' PipeIndexFromTag, and junction and summary groups use JctIndexFromTag. For any other type
    ''' the stored index stays 0. Exceptions are swallowed.
    ''' </summary>
    Friend Sub AddObjectTag(ObjectTag As Integer)
        Dim ObjectIndex As Integer

        Try
            If Me.ObjectDictionary.ContainsKey(ObjectTag) Then Exit Sub
            'Depending on the type, find the index of the pipe or jct, then add to the list and partial set
            Select Case Me.DASetObjType
                Case ComponentData.objtypesEnum.objtypePipe
                    ObjectIndex = PipeIndexFromTag(ObjectTag)

                Case ComponentData.objtypesEnum.objtypeJct, ComponentData.objtypesEnum.objtypePumpSummary, ComponentData.objtypesEnum.objtypeHexSummary,
                 ComponentData.objtypesEnum.objtypeValveSummary, ComponentData.objtypesEnum.objtypeTankSummary

                    ObjectIndex = JctIndexFromTag(ObjectTag)

            End Select

            Me.ObjectDictionary.Add(ObjectTag, ObjectIndex)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An index already in the list is ignored; this check scans the values. The tag is taken from
    ''' the object's Number. If that tag is already listed with another index, Add throws and the
    ''' list stays unchanged.
    ''' </summary>
    Friend Sub AddObjectIndex(ObjectIndex As Integer)
        Dim ObjectTag As Integer

        Try
            If Me.ObjectDictionary.ContainsValue(ObjectIndex) Then Exit Sub
            'Depending on the type, find the tag of the pipe or jct, then add to the list
            Select Case Me.DASetObjType
                Case ComponentData.objtypesEnum.objtypePipe
                    ObjectTag = PipeObj(ObjectIndex).Number

                Case ComponentData.objtypesEnum.objtypeJct, ComponentData.objtypesEnum.objtypePumpSummary, ComponentData.objtypesEnum.objtypeHexSummary,
                 ComponentData.objtypesEnum.objtypeValveSummary, ComponentData.objtypesEnum.objtypeTankSummary

                    ObjectTag = JctObj(ObjectIndex).Number

            End Select

            Me.ObjectDictionary.Add(ObjectTag, ObjectIndex)
        Catch ex As Exception

        End Try
    End Sub

    Friend Function IsObjectTagUsed(ByRef ObjectTag As Integer) As Boolean
        Return Me.ObjectDictionary.ContainsKey(ObjectTag)
    End Function

    ''' <summary>
    ''' ContainsValue scans every entry, so the cost grows with the list size.
    ''' </summary>
    Friend Function IsObjectIndexUsed(ByRef ObjectIndex As Integer) As Boolean
        Return Me.ObjectDictionary.ContainsValue(ObjectIndex)
    End Function

    ''' <summary>
    ''' Removing a tag that is not listed changes nothing.
    ''' </summary>
    Friend Sub RemoveObjectTag(ObjectTag As Integer)
        Try
            If Me.ObjectDictionary.Remove(ObjectTag) Then
                'Successfully removed the object
            Else
                'Failure or entry not in the dictionary
            End If
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub ClearAllObjects()
        Me.ObjectDictionary.Clear()
    End Sub

    Friend Sub CopyObjectListTo(ByRef TargetObjList As SortedDictionary(Of Integer, Integer))
        Dim ObjectTag As Integer

        ' The target is emptied first. Entries are then added in ascending tag order.
        TargetObjList.Clear()
        For Each ObjectTag In Me.ObjectDictionary.Keys
            TargetObjList.Add(ObjectTag, Me.ObjectDictionary(ObjectTag))
        Next ObjectTag
    End Sub

    Friend Function NumObjectsListed() As Integer
        Return Me.ObjectDictionary.Count
    End Function

    ''' <summary>
    ''' ListIndex is a 1-based position in ascending tag order. For example, with tags 3, 7 and 12,
    ''' position 2 returns the index stored for tag 7. A position below 1 or above the count returns
    ''' 0.
    ''' </summary>
    Friend Function GetObjectIndexInList(ListIndex As Integer) As Integer
        Dim Counter As Integer

        Counter = 0
        For Each ObjectIndex In Me.ObjectDictionary.Values
            Counter += 1
            If Counter = ListIndex Then Return ObjectIndex
        Next ObjectIndex

        Return 0
    End Function

    ''' <summary>
    ''' Same 1-based positions as GetObjectIndexInList. A position out of range returns 0.
    ''' </summary>
    Friend Function GetObjectTagInList(ListIndex As Integer) As Integer
        Dim Counter As Integer

        Counter = 0
        For Each ObjectTag In Me.ObjectDictionary.Keys
            Counter += 1
            If Counter = ListIndex Then Return ObjectTag
        Next ObjectTag

        Return 0
    End Function


    ''' <summary>
    ''' Records, for each parameter and each listed object, the first TimeStep at which the result
    ''' crosses the limit. An object that already has a hit for a parameter is skipped, so later
    ''' crossings never move the recorded time or location. MinMax 0 posts a hit when the value is
    ''' strictly below the limit and 1 when it is strictly above. An equal value, or any other
    ''' MinMax value, never hits. The limit comes per object from DAParamValueToCheck.
    ''' </summary>
    Friend Sub CheckDAHitStatus(TimeStep As Long)
        Dim DAParamIndex As Integer
        Dim ParamValue As Single
        Dim HitDA As Boolean

        Dim PipeTag As Integer
        Dim PipeIndex As Integer
        Dim SectionIndex As Long
        Dim JctTag As Integer
        Dim JctIndex As Integer
        Dim UpPipeIndex As Integer
        Dim DnPipeIndex As Integer
        Dim PBackDn As Single
        Dim Pressure_Is_Known As Integer

        For DAParamIndex = 1 To Me.NumDesignAlertParams
            Select Case Me.DASetObjType
                Case ComponentData.objtypesEnum.objtypePipe
                    ' For pipe groups the dictionary key is the pipe tag. PipeIndex is set to that
                    ' tag and keys the hit checks, the limit lookups and the hit list. JctIndex
                    ' takes the dictionary value that AddObjectTag filled from PipeIndexFromTag,
                    ' and it is the subscript into PipeObj.
                    For Each PipeTag In Me.ObjectDictionary.Keys 'We now have DAParamValueToCheck() which returns the DA Value times the slope or offset values
                        PipeIndex = PipeTag
                        'If already hit by this DA set, then we only need the first loc where it is reached
                        If Me.DesignAlertParam(DAParamIndex).HasObjectDAHitAlready(PipeIndex) Then
                            Continue For
                        Else
                            JctIndex = Me.ObjectDictionary(PipeTag)

                            'If we get here, no hits have already been posted for this DApipe set, so scan all sections
                            HitDA = False    'Claim no DAHit on this set

                            ' Sections 0 through NSections inclusive are scanned, which is
                            ' NSections + 1 values per pipe. The first section that crosses the
                            ' limit ends the scan. SectionIndex still holds that section when the
                            ' hit is posted, so it becomes the recorded location.
                            For SectionIndex = 0 To PipeObj(JctIndex).NSections

                                Select Case Me.DesignAlertParam(DAParamIndex).Parameter
                                    Case ComponentData.dalertTypeEnum.dalertPStagSecInHt
                                        'Convert to height if necessary
                                        If Me.DesignAlertParam(DAParamIndex).DAParamMustBeConverted(PipeIndex) Then
                                            ' This converts pressure to height: the pressure minus
                                            ' the ambient pressure at the section elevation,
                                            ' divided by HToP, plus the section elevation. For
                                            ' example, P 30, ambient 14.7, HToP 0.433 and ZSec 10
                                            ' give 15.3 / 0.433 + 10, which is about 45.3.
                                            ParamValue = (PipeObj(JctIndex).PStagSecNew(SectionIndex) - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(JctIndex).ZSec(SectionIndex), 0)) / PipeObj(JctIndex).HToP + PipeObj(JctIndex).ZSec(SectionIndex)

                                        End If

                                    Case ComponentData.dalertTypeEnum.dalertFlowUp, ComponentData.dalertTypeEnum.dalertFlowDn, ComponentData.dalertTypeEnum.dalertFlowUpAbs
                                        ParamValue = PipeObj(JctIndex).FlowUpSecNew(SectionIndex)
                                        If Me.DesignAlertParam(DAParamIndex).Parameter = ComponentData.dalertTypeEnum.dalertFlowUpAbs Then ParamValue = System.Math.Abs(ParamValue)

                                    Case ComponentData.dalertTypeEnum.dalertPStatSec
                                        ParamValue = PipeObj(JctIndex).PStaticSecNew(SectionIndex)

                                    Case ComponentData.dalertTypeEnum.dalertPStatSecInHt
                                        'Convert to height if necessary
                                        If Me.DesignAlertParam(DAParamIndex).DAParamMustBeConverted(PipeIndex) Then
                                            ParamValue = PipeObj(JctIndex).PStaticSecNew(SectionIndex)
                                            ParamValue = (ParamValue - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(JctIndex).ZSec(SectionIndex), 0)) / PipeObj(JctIndex).HToP + PipeObj(JctIndex).ZSec(SectionIndex)

                                        End If


                                    Case ComponentData.dalertTypeEnum.dalertPStagSec
                                        ParamValue = PipeObj(JctIndex).PStagSecNew(SectionIndex)

                                    Case ComponentData.dalertTypeEnum.dalertUSquaredL
                                        ' This is R times flow squared over the total length in
                                        ' feet. For example, R 2, flow 3 and length 100 give 2 * 9
                                        ' / 100 = 0.18.
                                        ParamValue = PipeObj(JctIndex).RSec(SectionIndex) * (PipeObj(JctIndex).FlowSecNew(SectionIndex) ^ 2) / (PipeObj(JctIndex).LengthTotalFeet)

                                    Case ComponentData.dalertTypeEnum.dalertSlurryVoid
                                        ' Only the settling slurry mode assigns a value in this
                                        ' case.
                                        If SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                                            ParamValue = PipeObj(JctIndex).VmVsmSecNew(SectionIndex)
                                        End If

                                    Case ComponentData.dalertTypeEnum.dalertTStatSec
                                        ParamValue = PipeObj(JctIndex).TStaticSecNew(SectionIndex)

                                    Case ComponentData.dalertTypeEnum.dalertTStagSec
                                        ParamValue = PipeObj(JctIndex).TStagSecNew(SectionIndex)

                                    Case ComponentData.dalertTypeEnum.dalertEnthalpyStatSec
                                        ParamValue = PipeObj(JctIndex).EnthalpyStaticSecNew(SectionIndex)

                                    Case 44 'Stagnation enthalpy
                                        ParamValue = PipeObj(JctIndex).EnthalpyStagSecNew(SectionIndex)


                                End Select

                                Select Case Me.DesignAlertParam(DAParamIndex).MinMax
                                    Case 0  'Looking for a min
                                        If ParamValue < Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(PipeIndex) Then
                                            HitDA = True
                                            ' This Exit For leaves only the section loop, because
                                            ' Select Case is not a loop. The pipe loop goes on, so
                                            ' several pipes can post a hit for the same parameter
                                            ' in one call.
                                            Exit For    'exit sec loop
                                        End If

                                    Case 1  'Looking for a MAX
                                        If ParamValue > Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(PipeIndex) Then
                                            HitDA = True
                                            Exit For    'exit sec loop
                                        End If
                                End Select

                            Next SectionIndex

                            'If the DA was hit, then add it to the time/loc list for the DASet
                            'We already checked in this loop to make sure we can only hit it once, so UpdateHitListTimeLoc
                            ' won't post duplicates.
                            If HitDA Then
                                Me.DesignAlertParam(DAParamIndex).UpdateHitListTimeLoc(PipeIndex, ComponentData.objtypesEnum.objtypePipe, JctIndex, TimeStep, SectionIndex)
                            End If

                        End If


                    Next PipeTag

                Case ComponentData.objtypesEnum.objtypeJct
                    For Each JctTag In Me.ObjectDictionary.Keys 'We now have DAParamValueToCheck() which returns the DA Value times the slope or offset values
                        'If already hit by this DA set, then we only need the first loc where it is reached
                        If Me.DesignAlertParam(DAParamIndex).HasObjectDAHitAlready(JctTag) Then
                            Continue For
                        Else
                            JctIndex = Me.ObjectDictionary(JctTag)

                            'We need to get the pipe indexes so use the pressure data from the pipe nearest the jct
                            UpPipeIndex = JctObj(JctIndex).PipeIndex(1)
                            DnPipeIndex = JctObj(JctIndex).PipeIndex(2)

                            'Get the jct index for a tag, then loop through the jcts, finding pipes going into and out of each
                            ' jct and grabbing and checking the data

                            'If we get here, no hits have already been posted for this DApipe set, so scan all sections
                            HitDA = False    'Claim no DAHit on this set

                            Select Case Me.DesignAlertParam(DAParamIndex).Parameter
                                Case ComponentData.dalertTypeEnum.dalertPdrop        'Pstatic of last upstream section
                                    ParamValue = PipeObj(UpPipeIndex).PStaticSecNew(PipeObj(UpPipeIndex).NSections)

                                Case ComponentData.dalertTypeEnum.dalertPstat        'Pstatic of nearest downstream section
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(DnPipeIndex).PStaticSecNew(0)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertPstag        'Pstag of last upstream section
                                    ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections)

                                Case ComponentData.dalertTypeEnum.dalertPBackDnJct       'Pstag of nearest downstream section
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(DnPipeIndex).PStagSecNew(0)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertPdropAmb     'Difference in last static pressures
                                    ParamValue = PipeObj(UpPipeIndex).PStaticSecNew(PipeObj(UpPipeIndex).NSections)
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, PBackDn, Pressure_Is_Known)
                                    Else
                                        PBackDn = PipeObj(DnPipeIndex).PStaticSecNew(0)
                                    End If
                                    ' Upstream last-section static pressure minus the downstream
                                    ' side. For example, 50 upstream and 42 downstream give 8.
                                    ParamValue = ParamValue - PBackDn

                                Case ComponentData.dalertTypeEnum.dalertPdropAmbStag
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, PBackDn, Pressure_Is_Known)
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) - PBackDn
                                    Else
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) -
                                                PipeObj(DnPipeIndex).PStagSecNew(0)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertPstagInHt     'Pstag in ht of H2O of last upstream section
                                    ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections)
                                    ' Heights use JctElevation(1) with the upstream pipe's HToP,
                                    ' and JctElevation(2) with the downstream pipe's HToP (the
                                    ' upstream pipe's where there is no downstream pipe).
                                    ParamValue = (ParamValue - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)) / PipeObj(UpPipeIndex).HToP + JctObj(JctIndex).JctElevation(1)

                                Case ComponentData.dalertTypeEnum.dalertPstatInHt     'Pstatic in ht of H2O of nearest downstream section
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(DnPipeIndex).PStaticSecNew(0)
                                    End If
                                    ParamValue = (ParamValue - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(2), 0)) / PipeObj(If(DnPipeIndex = 0, UpPipeIndex, DnPipeIndex)).HToP + JctObj(JctIndex).JctElevation(2)

                                Case ComponentData.dalertTypeEnum.dalertPstagUpInHt     'Pstag in ht of H2O of last upstream section
                                    ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections)
                                    ParamValue = (ParamValue - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)) / PipeObj(UpPipeIndex).HToP + JctObj(JctIndex).JctElevation(1)

                                Case ComponentData.dalertTypeEnum.dalertPBackDnInHt       'Pstag in ht of H2O of nearest downstream section
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(DnPipeIndex).PStagSecNew(0)
                                    End If
                                    ParamValue = (ParamValue - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(2), 0)) / PipeObj(If(DnPipeIndex = 0, UpPipeIndex, DnPipeIndex)).HToP + JctObj(JctIndex).JctElevation(2)

                            End Select

                            Select Case Me.DesignAlertParam(DAParamIndex).MinMax
                                Case 0  'Looking for a min
                                    If ParamValue < Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                        HitDA = True
                                    End If

                                Case 1  'Looking for a MAX
                                    If ParamValue > Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                        HitDA = True
                                    End If
                            End Select

                            'If the DA was hit, then add it to the time/loc list for the DASet
                            'We already checked in this loop to make sure we can only hit it once, so UpdateHitListTimeLoc
                            ' won't post duplicates.
                            If HitDA Then
                                Me.DesignAlertParam(DAParamIndex).UpdateHitListTimeLoc(JctTag, ComponentData.objtypesEnum.objtypeJct, JctIndex, TimeStep, 0)
                                ' Exit For here leaves the For Each over tags. At most one
                                ' junction per parameter is posted per call, and the remaining
                                ' junctions are checked on the next call. The pipe case above
                                ' behaves differently.
                                Exit For
                            End If

                        End If

                    Next JctTag 'Next jct with this tag (taking into account multiple physical jcts per tag)

                Case ComponentData.objtypesEnum.objtypePumpSummary
                    For Each JctTag In Me.ObjectDictionary.Keys 'We now have DAParamValueToCheck() which returns the DA Value times the slope or offset values
                        'If already hit by this DA set, then we only need the first loc where it is reached
                        If Me.DesignAlertParam(DAParamIndex).HasObjectDAHitAlready(JctTag) Then
                            Continue For
                        Else
                            JctIndex = Me.ObjectDictionary(JctTag)

                            'We need to get the pipe indexes so use the pressure data from the pipe nearest the jct
                            '>>> Must handle pump operations when the pump becomes submerged before we can call that pipe up and down <<<
                            UpPipeIndex = JctObj(JctIndex).PipeIndex(1)
                            DnPipeIndex = JctObj(JctIndex).PipeIndex(2)
                            ' For a submerged pump, pipe 1 is treated as the downstream pipe and
                            ' UpPipeIndex becomes 0. The zero sends the upstream-pressure cases
                            ' below to GetJctBackOrExitPressure.
                            If JctObj(JctIndex).JPump.SubmergedPump Then
                                DnPipeIndex = UpPipeIndex
                                UpPipeIndex = 0
                            End If

                            'Get the jct index for a tag, then loop through the jcts, finding pipes going into and out of each
                            ' jct and grabbing and checking the data

                            'If we get here, no hits have already been posted for this DApipe set, so scan all sections
                            HitDA = False    'Claim no DAHit on this set

                            Select Case Me.DesignAlertParam(DAParamIndex).Parameter
                                Case ComponentData.dalertTypeEnum.dalertPump_dPEnd, ComponentData.dalertTypeEnum.dalertPump_dPAmb 'Upstag - DnStag or BackDn Stag
                                    If Is_Exit_Type(JctIndex) OrElse UpPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                        ParamValue = PipeObj(DnPipeIndex).PStagSecNew(0) - ParamValue
                                    Else    'No special case since this could be the end of a pump at the end of the system
                                        ParamValue = PipeObj(DnPipeIndex).PStagSecNew(0) -
                                                PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertFlow, ComponentData.dalertTypeEnum.dalertFlowAbs
                                    ' Pump flow is taken at section 0 of the downstream pipe.
                                    ParamValue = PipeObj(DnPipeIndex).FlowUpSecNew(0)
                                    If Me.DesignAlertParam(DAParamIndex).Parameter = ComponentData.dalertTypeEnum.dalertFlowAbs Then ParamValue = System.Math.Abs(ParamValue)

                                Case ComponentData.dalertTypeEnum.dalertPump_RPM
                                    ParamValue = JctObj(JctIndex).JPump.LastSpeed

                                Case ComponentData.dalertTypeEnum.dalertPumpUpSta      'Pstatic of nearest upstream section OR
                                    '(in last sec of pump if exists)
                                    If Is_Exit_Type(JctIndex) OrElse UpPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(UpPipeIndex).PStaticSecNew(PipeObj(UpPipeIndex).NSections)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertPumpDnSta     'Pstatic of first section nearest downstream
                                    ParamValue = PipeObj(DnPipeIndex).PStaticSecNew(0)


                                Case ComponentData.dalertTypeEnum.dalertPumpUpStag     'Pstag of nearest upstream section
                                    If Is_Exit_Type(JctIndex) OrElse UpPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertPumpDnStag   'Pstag of nearest downstream section
                                    ParamValue = PipeObj(DnPipeIndex).PStagSecNew(0)
                            End Select

                            Select Case Me.DesignAlertParam(DAParamIndex).MinMax
                                Case 0  'Looking for a min
                                    If ParamValue < Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                        HitDA = True
                                    End If

                                Case 1  'Looking for a MAX
                                    If ParamValue > Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                        HitDA = True
                                    End If
                            End Select

                            'If the DA was hit, then add it to the time/loc list for the DASet
                            'We already checked in this loop to make sure we can only hit it once, so UpdateHitListTimeLoc
                            ' won't post duplicates.
                            If HitDA Then
                                Me.DesignAlertParam(DAParamIndex).UpdateHitListTimeLoc(JctTag, ComponentData.objtypesEnum.objtypePumpSummary, JctIndex, TimeStep, 0)
                                Exit For
                            End If

                        End If

                    Next JctTag 'Next jct with this tag (taking into account multiple physical jcts per tag)

                Case ComponentData.objtypesEnum.objtypeValveSummary
                    For Each JctTag In Me.ObjectDictionary.Keys 'We now have DAParamValueToCheck() which returns the DA Value times the slope or offset values
                        'If already hit by this DA set, then we only need the first loc where it is reached
                        If Me.DesignAlertParam(DAParamIndex).HasObjectDAHitAlready(JctTag) Then
                            Continue For
                        Else
                            JctIndex = Me.ObjectDictionary(JctTag)

                            'We need to get the pipe indexes so use the pressure data from the pipe nearest the jct
                            UpPipeIndex = JctObj(JctIndex).PipeIndex(1)
                            DnPipeIndex = JctObj(JctIndex).PipeIndex(2)

                            'If we get here, no hits have already been posted for this DApipe set, so scan all sections
                            HitDA = False    'Claim no DAHit on this set

                            Select Case Me.DesignAlertParam(DAParamIndex).Parameter
                                Case ComponentData.dalertTypeEnum.dalertValve_dPEnd
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) - ParamValue
                                    Else
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) -
                                                PipeObj(DnPipeIndex).PStagSecNew(0)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertValve_dPAmb
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) - ParamValue
                                    Else
                                        ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) -
                                                PipeObj(DnPipeIndex).PStagSecNew(0)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertValveCv  'Cv of valves or rv only
                                    Select Case JctObj(JctIndex).JctType
                                        Case JctTypeEnum.jctteeValve
                                            ' Cv is scaled by the square root of DesignFactor. For
                                            ' example, LastCv 50 with DesignFactor 4 gives 100.
                                            ParamValue = JctObj(JctIndex).JValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5
                                        Case JctTypeEnum.jctteeCheckValve
                                            ParamValue = JctObj(JctIndex).JCheckValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5
                                        Case JctTypeEnum.jctteeControlValve
                                            ' The control valve's Cv is used as is, with no
                                            ' DesignFactor scaling.
                                            ParamValue = JctObj(JctIndex).JControlValve.LastCv
                                        Case JctTypeEnum.jcteeRelief
                                            ParamValue = JctObj(JctIndex).JReliefValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5
                                    End Select

                                Case ComponentData.dalertTypeEnum.dalertValveKv
                                    Select Case JctObj(JctIndex).JctType
                                        Case JctTypeEnum.jctteeValve
                                            ParamValue = JctObj(JctIndex).JValve.LastKv * JctObj(JctIndex).DesignFactor ^ 0.5
                                        Case JctTypeEnum.jctteeCheckValve
                                            ParamValue = JctObj(JctIndex).JCheckValve.LastKv * JctObj(JctIndex).DesignFactor ^ 0.5
                                        Case JctTypeEnum.jctteeControlValve
                                            ' The control valve's Kv is derived from its LastCv
                                            ' through Cv_To_Kv.
                                            ParamValue = JctObj(JctIndex).JControlValve.LastCv
                                            ParamValue = Cv_To_Kv(ParamValue)
                                        Case JctTypeEnum.jcteeRelief
                                            ParamValue = JctObj(JctIndex).JReliefValve.LastKv * JctObj(JctIndex).DesignFactor ^ 0.5
                                    End Select

                                Case ComponentData.dalertTypeEnum.dalertValveK
                                    Select Case JctObj(JctIndex).JctType
                                        Case JctTypeEnum.jctteeValve
                                            ParamValue = JctObj(JctIndex).JValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5
                                        Case JctTypeEnum.jctteeCheckValve
                                            ParamValue = JctObj(JctIndex).JCheckValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5
                                        Case JctTypeEnum.jctteeControlValve
                                            ParamValue = JctObj(JctIndex).JControlValve.LastCv
                                        Case JctTypeEnum.jcteeRelief
                                            ParamValue = JctObj(JctIndex).JReliefValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5
                                    End Select
                                    ParamValue = K_From_Cv_Fathom(UpPipeIndex, ParamValue)

                                Case ComponentData.dalertTypeEnum.dalertValveOpenPct
                                    Select Case JctObj(JctIndex).JctType
                                        Case JctTypeEnum.jctteeValve
                                            If JctObj(JctIndex).JValve.LossType = JLSSTypeEnum.jlssFixedCV Then
                                                ParamValue = JctObj(JctIndex).JValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5

                                                ' PBackDn is reused here as a scratch value for the
                                                ' open percent. A percent above
                                                ' GetSpecialOutputFlags(0, True) is divided by 100,
                                                ' so 75 becomes 0.75. Otherwise the
                                                ' GetSpecialOutputFlags(4, False) value is stored.
                                                PBackDn = JctObj(JctIndex).JValve.GetOpenPctFromCV(ParamValue, False)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn / 100
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If

                                            ElseIf JctObj(JctIndex).JValve.LossType = JLSSTypeEnum.jlssFixedKV Then
                                                ParamValue = JctObj(JctIndex).JValve.LastKv * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JValve.GetOpenPctFromCV(ParamValue, False)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn / 100
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If
                                            End If

                                        Case JctTypeEnum.jctteeCheckValve
                                            ' Check valves and relief valves store the
                                            ' GetSpecialOutputFlags(4, False) value for open
                                            ' percent and for area.
                                            ParamValue = GetSpecialOutputFlags(4, False)

                                        Case JctTypeEnum.jctteeControlValve
                                            If JctObj(JctIndex).JControlValve.LossType = JLSSTypeEnum.jlssFixedCV Then
                                                ParamValue = JctObj(JctIndex).JControlValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JControlValve.GetOpenPctFromCV(ParamValue)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn / 100
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If

                                            ElseIf JctObj(JctIndex).JControlValve.LossType = JLSSTypeEnum.jlssFixedKV Then
                                                ParamValue = Cv_To_Kv(JctObj(JctIndex).JControlValve.LastCv) * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JControlValve.GetOpenPctFromCV(ParamValue)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn / 100
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If
                                            End If

                                        Case JctTypeEnum.jcteeRelief
                                            ParamValue = GetSpecialOutputFlags(4, False)

                                    End Select

                                Case ComponentData.dalertTypeEnum.dalertValveArea
                                    Select Case JctObj(JctIndex).JctType
                                        Case JctTypeEnum.jctteeValve
                                            If JctObj(JctIndex).JValve.LossType = JLSSTypeEnum.jlssFixedCV Then
                                                ParamValue = JctObj(JctIndex).JValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JValve.GetAreaFromCV(ParamValue)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ' The area from GetAreaFromCV is scaled by
                                                    ' Convert_To_Feet_Squared of the second Y unit in
                                                    ' OpenPctInfo.
                                                    ParamValue = PBackDn * Convert_To_Feet_Squared(JctObj(JctIndex).JValve.OpenPctInfo.YUnits(2))
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If

                                            ElseIf JctObj(JctIndex).JValve.LossType = JLSSTypeEnum.jlssFixedKV Then
                                                ParamValue = JctObj(JctIndex).JValve.LastKv * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JValve.GetAreaFromCV(ParamValue)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn * Convert_To_Feet_Squared(JctObj(JctIndex).JValve.OpenPctInfo.YUnits(2))
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If
                                            End If

                                        Case JctTypeEnum.jctteeCheckValve
                                            ParamValue = GetSpecialOutputFlags(4, False)

                                        Case JctTypeEnum.jctteeControlValve
                                            If JctObj(JctIndex).JControlValve.LossType = JLSSTypeEnum.jlssFixedCV Then
                                                ParamValue = JctObj(JctIndex).JControlValve.LastCv * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JControlValve.GetAreaFromCV(ParamValue)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn * Convert_To_Feet_Squared(JctObj(JctIndex).JControlValve.OpenPctInfo.YUnits(2))
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If

                                            ElseIf JctObj(JctIndex).JControlValve.LossType = JLSSTypeEnum.jlssFixedKV Then
                                                ParamValue = Cv_To_Kv(JctObj(JctIndex).JControlValve.LastCv) * JctObj(JctIndex).DesignFactor ^ 0.5

                                                PBackDn = JctObj(JctIndex).JControlValve.GetAreaFromCV(ParamValue)
                                                If PBackDn > GetSpecialOutputFlags(0, True) Then
                                                    ParamValue = PBackDn * Convert_To_Feet_Squared(JctObj(JctIndex).JControlValve.OpenPctInfo.YUnits(2))
                                                Else
                                                    ParamValue = GetSpecialOutputFlags(4, False)
                                                End If
                                            End If

                                        Case JctTypeEnum.jcteeRelief
                                            ParamValue = GetSpecialOutputFlags(4, False)

                                    End Select

                                Case ComponentData.dalertTypeEnum.dalertValveFlow
                                    ParamValue = PipeObj(UpPipeIndex).FlowUpSecNew(PipeObj(UpPipeIndex).NSections)

                                Case ComponentData.dalertTypeEnum.dalertValveFlowAbs
                                    ParamValue = System.Math.Abs(PipeObj(UpPipeIndex).FlowUpSecNew(PipeObj(UpPipeIndex).NSections))

                                Case ComponentData.dalertTypeEnum.dalertValvePStatUp
                                    ParamValue = PipeObj(UpPipeIndex).PStaticSecNew(PipeObj(UpPipeIndex).NSections)

                                Case ComponentData.dalertTypeEnum.dalertValvePStagDn
                                    If Is_Exit_Type(JctIndex) OrElse DnPipeIndex = 0 Then
                                        Call Junction_Mod.GetJctBackOrExitPressure(JctIndex, ParamValue, Pressure_Is_Known)
                                    Else
                                        ParamValue = PipeObj(DnPipeIndex).PStagSecNew(0)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertEnd_By_Pass_Valve_Active
                                Case ComponentData.dalertTypeEnum.dalertEnd_By_Pass_Valve_Normal
                                Case ComponentData.dalertTypeEnum.dalertDG1_By_Pass_Valve_Active
                                Case ComponentData.dalertTypeEnum.dalertDG1_By_Pass_Valve_Normal
                                Case ComponentData.dalertTypeEnum.dalertDG2_By_Pass_Valve_Active
                                Case ComponentData.dalertTypeEnum.dalertDG2_By_Pass_Valve_Normal
                            End Select

                            'Don't try to test a DA on an invalid result
                            If ParamValue > GetSpecialOutputFlags(0, True) Then
                                Select Case Me.DesignAlertParam(DAParamIndex).MinMax
                                    Case 0  'Looking for a min
                                        If ParamValue < Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                            HitDA = True
                                        End If

                                    Case 1  'Looking for a MAX
                                        If ParamValue > Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                            HitDA = True
                                        End If
                                End Select
                            End If

                            'If the DA was hit, then add it to the time/loc list for the DASet
                            'We already checked in this loop to make sure we can only hit it once, so UpdateHitListTimeLoc
                            ' won't post duplicates.
                            If HitDA Then
                                Me.DesignAlertParam(DAParamIndex).UpdateHitListTimeLoc(JctTag, ComponentData.objtypesEnum.objtypeValveSummary, JctIndex, TimeStep, 0)
                                Exit For
                            End If

                        End If

                    Next JctTag 'Next jct with this tag (taking into account multiple physical jcts per tag)

                Case ComponentData.objtypesEnum.objtypeHexSummary
                    For Each JctTag In Me.ObjectDictionary.Keys 'We now have DAParamValueToCheck() which returns the DA Value times the slope or offset values
                        'If already hit by this DA set, then we only need the first loc where it is reached
                        If Me.DesignAlertParam(DAParamIndex).HasObjectDAHitAlready(JctTag) Then
                            Continue For
                        Else
                            JctIndex = Me.ObjectDictionary(JctTag)

                            'We need to get the pipe indexes so use the pressure data from the pipe nearest the jct
                            UpPipeIndex = JctObj(JctIndex).PipeIndex(1)
                            DnPipeIndex = JctObj(JctIndex).PipeIndex(2)

                            'Get the jct index for a tag, then loop through the jcts, finding pipes going into and out of each
                            ' jct and grabbing and checking the data

                            'If we get here, no hits have already been posted for this DApipe set, so scan all sections
                            HitDA = False    'Claim no DAHit on this set

                            Select Case Me.DesignAlertParam(DAParamIndex).Parameter
                                Case ComponentData.dalertTypeEnum.dalertHex_dP
                                    ParamValue = PipeObj(UpPipeIndex).PStagSecNew(PipeObj(UpPipeIndex).NSections) -
                                            PipeObj(DnPipeIndex).PStagSecNew(0)

                                Case ComponentData.dalertTypeEnum.dalertHex_Flow
                                    ParamValue = PipeObj(DnPipeIndex).FlowUpSecNew(0)

                                Case ComponentData.dalertTypeEnum.dalertHex_TStat      'TStatic of last section
                                    ParamValue = PipeObj(UpPipeIndex).TStaticSecNew(PipeObj(UpPipeIndex).NSections)

                                Case ComponentData.dalertTypeEnum.dalertHex_TStat2     'TStatic of first downstream section
                                    ParamValue = PipeObj(DnPipeIndex).TStaticSecNew(0)

                                Case ComponentData.dalertTypeEnum.dalertHex_UT, ComponentData.dalertTypeEnum.dalertHex_QOT, ComponentData.dalertTypeEnum.dalertHex_Requested_TOut

                            End Select

                            'Don't test a DA on an invalid result
                            If ParamValue > GetSpecialOutputFlags(0, True) Then
                                Select Case Me.DesignAlertParam(DAParamIndex).MinMax
                                    Case 0  'Looking for a min
                                        If ParamValue < Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                            HitDA = True
                                        End If

                                    Case 1  'Looking for a MAX
                                        If ParamValue > Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(JctTag) Then
                                            HitDA = True
                                        End If
                                End Select
                            End If

                            'If the DA was hit, then add it to the time/loc list for the DASet
                            'We already checked in this loop to make sure we can only hit it once, so UpdateHitListTimeLoc
                            ' won't post duplicates.
                            If HitDA Then
                                Me.DesignAlertParam(DAParamIndex).UpdateHitListTimeLoc(JctTag, ComponentData.objtypesEnum.objtypeHexSummary, JctIndex, TimeStep, 0)
                                Exit For
                            End If

                        End If

                    Next JctTag 'Next pipe with this tag

                ' Force set groups are checked in CheckDAHitStatusForceSets, which receives the
                ' force values directly.
                Case ComponentData.objtypesEnum.objtypeForceSet
                    'This should never be called

            End Select

        Next DAParamIndex

    End Sub

    ''' <summary>
    ''' Checks the values of one force set, identified by ForceSetID, against every parameter of a
    ''' force set group. Groups of any other type do nothing here. ForceValues is indexed by the
    ''' include type index taken from MinMax.
    ''' </summary>
    Friend Sub CheckDAHitStatusForceSets(ForceSetID As Integer, ForceValues() As Single, TimeStep As Long)
        Dim DAParamIndex As Integer
        Dim ForceValue As Single
        Dim HitDA As Boolean

        Dim ForceSetIndex As Integer
        Dim IncludeTypeIndex As ForceSet.includetypeEnum

        For DAParamIndex = 1 To Me.NumDesignAlertParams
            Select Case Me.DASetObjType
                Case ComponentData.objtypesEnum.objtypeForceSet
                    For Each SetTag In Me.ObjectDictionary.Keys 'We now have DAParamValueToCheck() which returns the DA Value times the slope or offset values
                        'One of the keys in Me.ObjectDictionary is ForceSetID
                        If ForceSetID <> SetTag Then Continue For

                        'If already hit by this DA set, then we only need the first loc where it is reached
                        If Me.DesignAlertParam(DAParamIndex).HasObjectDAHitAlready(ForceSetID) Then
                            Continue For
                        Else
                            'If we get here, no hits have already been posted for this ForceSet, so scan all sections
                            HitDA = False    'Claim no DAHit on this set

                            ' MinMax is reused here to hold the force include type. A value of 1
                            ' is replaced, on the first check, by the negative of the include type
                            ' index read from the output control settings. Later calls recover the
                            ' index with Abs. The change stays in the parameter, so BuildData,
                            ' CopyMeFrom and IsEquivalentTo see the new MinMax afterwards. For
                            ' example, include type 3 turns MinMax 1 into -3, and every later call
                            ' reads index 3.
                            If Me.DesignAlertParam(DAParamIndex).MinMax = 1 Then
                                'This is a dP threshold value input - get the right options based on what was set for Output Display
                                IncludeTypeIndex = GetForceIncludeIndexFromOutputCtrl()
                                Me.DesignAlertParam(DAParamIndex).MinMax = -IncludeTypeIndex
                            Else
                                IncludeTypeIndex = System.Math.Abs(Me.DesignAlertParam(DAParamIndex).MinMax)
                            End If

                            Select Case Me.DesignAlertParam(DAParamIndex).Parameter
                                Case ComponentData.dalertTypeEnum.dalertModForce_Absolute 'mag value
                                    ' Only valid values are made positive. A value at or below
                                    ' GetSpecialOutputFlags(0, True) passes through unchanged, so
                                    ' the validity test below still rejects it.
                                    If ForceValues(IncludeTypeIndex) > GetSpecialOutputFlags(0, True) Then
                                        ForceValue = System.Math.Abs(ForceValues(IncludeTypeIndex))
                                    Else
                                        ForceValue = ForceValues(IncludeTypeIndex)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertModForce_Positive
                                    If ForceValues(IncludeTypeIndex) >= 0 Then
                                        ForceValue = ForceValues(IncludeTypeIndex)
                                    Else
                                        ' A negative force has no positive component, so the
                                        ' GetSpecialOutputFlags(4, False) value is stored in place
                                        ' of a reading.
                                        ForceValue = GetSpecialOutputFlags(4, False)
                                    End If

                                Case ComponentData.dalertTypeEnum.dalertModForce_Negative
                                    If ForceValues(IncludeTypeIndex) < 0 Then
                                        ForceValue = ForceValues(IncludeTypeIndex)
                                    Else
                                        ForceValue = GetSpecialOutputFlags(4, False)
                                    End If
                            End Select

                            'Don't process DA values on invalid results
                            If ForceValue > GetSpecialOutputFlags(0, True) Then
                                ' Negative force limits are crossed by going lower, and all other
                                ' force modes by going higher. For example, a limit of -500 is hit
                                ' by -600 but not by -400.
                                If Me.DesignAlertParam(DAParamIndex).Parameter = ComponentData.dalertTypeEnum.dalertModForce_Negative Then
                                    If ForceValue < Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(ForceSetID) Then
                                        HitDA = True
                                    End If
                                Else
                                    If ForceValue > Me.DesignAlertParam(DAParamIndex).DAParamValueToCheck(ForceSetID) Then
                                        HitDA = True
                                    End If
                                End If
                            End If

                            'If the DA was hit, then add it to the time/loc list for the DASet
                            'We already checked in this loop to make sure we can only hit it once, so UpdateHitListTimeLoc
                            ' won't post duplicates.
                            If HitDA Then
                                ' The force set index is looked up only when a hit is posted, and
                                ' only for the hit record.
                                ForceSetIndex = ForceSetManager.GetForceSetIndexFromID(ForceSetID)
                                Me.DesignAlertParam(DAParamIndex).UpdateHitListTimeLoc(ForceSetID, ComponentData.objtypesEnum.objtypeForceSet, ForceSetIndex, TimeStep, 0)
                                ' Only one key can equal ForceSetID, so this Exit For just skips
                                ' the keys that remain.
                                Exit For
                            End If

                        End If

                    Next SetTag 'Next pipe with this tag
            End Select

        Next DAParamIndex

    End Sub

    ''' <summary>
    ''' Clears every parameter's hit record. It hands each parameter parallel 1-based arrays of tags
    ''' and indexes in ascending tag order; slot 0 is unused and ListIndexes start at 0. For an
    ''' object type not listed below, the arrays stay Nothing and ObjectCount stays 0.
    ''' </summary>
    Friend Sub ResetAllDAHitStatus()
        Dim ObjectTags() As Integer
        Dim ObjectIndexes() As Integer
        Dim ListIndexes() As Integer
        Dim ObjectCount As Integer
        Dim DAParamIndex As Integer

        Select Case Me.DASetObjType
            Case ComponentData.objtypesEnum.objtypePipe
                'We will need to create the object list here, since we access object index by tag in a sorted dictionary
                ReDim ObjectTags(Me.ObjectDictionary.Count)
                ReDim ObjectIndexes(Me.ObjectDictionary.Count)
                ReDim ListIndexes(Me.ObjectDictionary.Count)
                ObjectCount = 0
                For Each MasterTag In Me.ObjectDictionary.Keys
                    ObjectCount += 1
                    ObjectTags(ObjectCount) = MasterTag
                    ObjectIndexes(ObjectCount) = Me.ObjectDictionary(MasterTag)
                    ListIndexes(ObjectCount) = 0
                Next MasterTag
            Case ComponentData.objtypesEnum.objtypeJct
                'We will need to create the object list here, since we access object index by tag in a sorted dictionary
                ReDim ObjectTags(Me.ObjectDictionary.Count)
                ReDim ObjectIndexes(Me.ObjectDictionary.Count)
                ReDim ListIndexes(Me.ObjectDictionary.Count)
                ObjectCount = 0
                For Each MasterTag In Me.ObjectDictionary.Keys
                    ObjectCount += 1
                    ObjectTags(ObjectCount) = MasterTag
                    ObjectIndexes(ObjectCount) = Me.ObjectDictionary(MasterTag)
                    ListIndexes(ObjectCount) = 0
                Next MasterTag

            Case ComponentData.objtypesEnum.objtypePumpSummary
                ReDim ObjectTags(Me.ObjectDictionary.Count)
                ReDim ObjectIndexes(Me.ObjectDictionary.Count)
                ReDim ListIndexes(Me.ObjectDictionary.Count)
                ObjectCount = 0
                For Each MasterTag In Me.ObjectDictionary.Keys
                    ObjectCount += 1
                    ObjectTags(ObjectCount) = MasterTag
                    ObjectIndexes(ObjectCount) = Me.ObjectDictionary(MasterTag)
                    ListIndexes(ObjectCount) = 0
                Next MasterTag

            Case ComponentData.objtypesEnum.objtypeValveSummary
                ReDim ObjectTags(Me.ObjectDictionary.Count)
                ReDim ObjectIndexes(Me.ObjectDictionary.Count)
                ReDim ListIndexes(Me.ObjectDictionary.Count)
                ObjectCount = 0
                For Each MasterTag In Me.ObjectDictionary.Keys
                    ObjectCount += 1
                    ObjectTags(ObjectCount) = MasterTag
                    ObjectIndexes(ObjectCount) = Me.ObjectDictionary(MasterTag)
                    ListIndexes(ObjectCount) = 0
                Next MasterTag

            Case ComponentData.objtypesEnum.objtypeHexSummary
                ReDim ObjectTags(Me.ObjectDictionary.Count)
                ReDim ObjectIndexes(Me.ObjectDictionary.Count)
                ReDim ListIndexes(Me.ObjectDictionary.Count)
                ObjectCount = 0
                For Each MasterTag In Me.ObjectDictionary.Keys
                    ObjectCount += 1
                    ObjectTags(ObjectCount) = MasterTag
                    ObjectIndexes(ObjectCount) = Me.ObjectDictionary(MasterTag)
                    ListIndexes(ObjectCount) = 0
                Next MasterTag

            Case ComponentData.objtypesEnum.objtypeForceSet
                ReDim ObjectTags(Me.ObjectDictionary.Count)
                ReDim ObjectIndexes(Me.ObjectDictionary.Count)
                ReDim ListIndexes(Me.ObjectDictionary.Count)
                ObjectCount = 0
                For Each MasterTag In Me.ObjectDictionary.Keys
                    ObjectCount += 1
                    ObjectTags(ObjectCount) = MasterTag
                    ObjectIndexes(ObjectCount) = Me.ObjectDictionary(MasterTag)
                    ListIndexes(ObjectCount) = 0
                Next MasterTag
        End Select

        For DAParamIndex = 1 To Me.NumDesignAlertParams
            Me.DesignAlertParam(DAParamIndex).ResetAllDAHitStatus(Me.DASetObjType, ObjectCount, ObjectTags, ObjectIndexes, ListIndexes)

        Next DAParamIndex
    End Sub

    ''' <summary>
    ''' Debug.Print output appears only in builds with DEBUG defined.
    ''' </summary>
    Friend Sub dbgPrintAllHitStatus()
        Dim DAParamIndex As Integer
        For DAParamIndex = 1 To Me.NumDesignAlertParams
            System.Diagnostics.Debug.Print("     **** #" & DAParamIndex.ToString & " - " & Me.DesignAlertParam(DAParamIndex).GetDisplayString & " ****")
            Me.DesignAlertParam(DAParamIndex).dbgPrintAllHitStatus()
        Next
    End Sub


    Friend Sub GetOutputDisplayStrings_DEAD(ByRef CheckObjectType As ComponentData.objtypesEnum, ByRef NumItemsInHitString As Integer,
                                            ByRef HitDispString() As String)

    End Sub

    Friend Sub AddDAHitsToMessageManager()
        Dim DAParamIndex As Integer

        For DAParamIndex = 1 To Me.NumDesignAlertParams
            Me.DesignAlertParam(DAParamIndex).AddDAHitsToMessageManager()
        Next DAParamIndex

    End Sub

    ''' <summary>
    ''' Two header records (set ID and parameter count) plus each parameter's own records. For
    ''' example, 3 parameters of 5 records each give 17. This count must match what
    ''' GetOutFileRecArray writes.
    ''' </summary>
    Friend Function GetTotalDAOutputRecords() As Integer
        Dim RetValue As Integer
        Dim DAParamIndex As Integer
        Dim TempCount As Integer

        'DA set id + num da params for this set
        RetValue = 2
        For DAParamIndex = 1 To Me.NumDesignAlertParams
            TempCount = Me.DesignAlertParam(DAParamIndex).GetTotalDAOutputRecords
            RetValue += TempCount
        Next

        Return RetValue

    End Function

    ''' <summary>
    ''' TempCount is the write cursor and is incremented before each write, so the first slot
    ''' written is TempCount + 1. The caller must size OutFileRecs from GetTotalDAOutputRecords. An
    ''' array that is too short stops writing silently.
    ''' </summary>
    Friend Sub GetOutFileRecArray(ByRef NumRecords As Integer, ByRef OutFileRecs() As Integer, ByRef TempCount As Integer)
        Dim DAParamIndex As Integer

        Try
            TempCount += 1
            OutFileRecs(TempCount) = Me.DASetID
            TempCount += 1
            OutFileRecs(TempCount) = Me.NumDesignAlertParams
            For DAParamIndex = 1 To Me.NumDesignAlertParams
                Me.DesignAlertParam(DAParamIndex).GetOutFileRecArray(NumRecords, OutFileRecs, TempCount)
            Next DAParamIndex

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' CurrentRecord is the read cursor and is incremented before each read. The first record read
    ''' is taken as the parameter count.
    ''' </summary>
    Friend Sub SetOutFileRecArray(ByRef NumRecords As Integer, ByRef OutFileRecs() As Integer,
                                  ByRef ReadNumNumRecsPerObj As Integer, ByRef CurrentRecord As Integer)
        Dim ParamID As Integer
        Dim DAParamIndex As Integer
        ' This local shadows the field of the same name. Reading records never changes the group's
        ' own object type.
        Dim DASetObjType As ComponentData.objtypesEnum
        Dim NumDAHitsListed As Integer

        Try
            'This function is a stub - we are not displaying and checking records in file in a tree manner. The messanger
            ' manager will check objects directly in file as it is required.
            CurrentRecord += 1
            NumDAHitsListed = OutFileRecs(CurrentRecord)
            For DAParamIndex = 1 To NumDAHitsListed
                CurrentRecord += 1
                ParamID = OutFileRecs(CurrentRecord)
                CurrentRecord += 1
                DASetObjType = OutFileRecs(CurrentRecord)
                Select Case DAParamIndex
                    Case Is > 0
                        Me.DesignAlertParam(DAParamIndex).SetOutFileRecArray(NumRecords, OutFileRecs,
                                                                             ReadNumNumRecsPerObj,
                                                                             CurrentRecord)
                    Case Else
                        'NOTE: This is the control word preceding the HitList records - when we actually display and
                        ' collect DA hits, we will have a nice table to look up the size of the HitList given the control
                        'word value. Then we will have a case statement to step by the correct # of records depending on 
                        ' the DAchecktypeEnum
                        CurrentRecord += 1
                        'NOTE: This is a dummy stub function. When we add real code, we will have to add to the dictionary
                        ' that gives us the # of records for each control word.
                        CurrentRecord += (OutFileRecs(CurrentRecord) * ReadNumNumRecsPerObj)
                End Select

            Next DAParamIndex
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The IDs must match, so a copy made with MakeNewID is never equivalent to its source.
    ''' Parameters are compared position by position, so reordered parameters differ. Object lists
    ''' are compared by tag and index regardless of order.
    ''' </summary>
    Friend Function IsEquivalentTo(OtherDAGroup As DesignAlertGroup) As Boolean
        Dim DAParamIndex As Integer

        With OtherDAGroup
            If Me.DASetID <> .DASetID Then Return False
            If Me.DASetName <> .DASetName Then Return False
            If Me.DASetObjType <> .DASetObjType Then Return False
            If Me.ActionType <> .ActionType Then Return False
            If Me.NumDesignAlertParams <> .NumDesignAlertParams Then Return False

            For DAParamIndex = 1 To Me.NumDesignAlertParams
                If Not Me.DesignAlertParam(DAParamIndex).IsEquivalentTo(.DesignAlertParam(DAParamIndex)) Then
                    Return False
                End If
            Next DAParamIndex

            'First make sure that they have the same number of objects, then check that all partial tags are identical
            If Me.ObjectDictionary.Count <> .ObjectDictionary.Count Then Return False

            ' Both lists hold the same number of entries at this point, so every tag found here
            ' with an equal index means the lists are identical.
            For Each OneTagPair In Me.ObjectDictionary
                If Not .ObjectDictionary.ContainsKey(OneTagPair.Key) Then Return False
                If .ObjectDictionary(OneTagPair.Key) <> OneTagPair.Value Then Return False
            Next OneTagPair

        End With

        Return True
    End Function

End Class 'DesignAlertGroup
