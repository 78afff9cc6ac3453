' Reads per-time-step junction results from the pipes on either side of a junction, and stores and
' restores the design alert status and force set summary records in the output file. It also packs
' three numeric strings into one Long and splits it back. All file access goes through the shared
' OutFileNum. ASCIIFile picks binary FilePut/FileGet or line-based PrintLine/LineInput for every
' record. The write routines emit records in sequence, and the read routines locate them from
' StartingDesignAlertRecord and StartingForceSetMaxMinRecord, so both must use the same record
' layout.
Partial Friend Class TransientOutputFile

#Region "  Write Methods  "

    'Included to allow junction input DP results by Pipe
    Friend Sub GetRangeJctXStreamValuesFromPipes(Param As transJctOutEnum, JctTag As Integer, ByRef NumPoints As Long, _
                                       ByRef RangeValues() As Single, _
                                       ByVal StartTimeStep As Long, _
                                       ByVal factor As Single, _
                                       ByVal Units As String, _
                                       ByVal ReturnInBaseUnits As Boolean, _
                                       Optional ByRef ReturnXValues As Boolean = False, _
                                       Optional ByRef RangeX() As Single = Nothing)

        'This routine finds the difference in total pressure for a junction when it has more than one pipe

        Dim JctIndex As Integer = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctTag, 0)

        ' The junction result is built from two pipes found through GetJctUpOrDownPipeTag (side 1
        ' gives pipe A, side 2 gives pipe B), each read at one section through
        ' GetRangePipeXStreamValues. "In" requests read pipe A, "Out" requests read pipe B, and
        ' the two total-pressure differences subtract one pipe's stagnation pressure series from
        ' the other's.
        Dim PipeATag As Integer
        Dim PipeAIndex As Integer
        Dim PipeASec As Long
        Dim PipeASecIndex As Long
        ' The sign of the returned tag says which end of the pipe meets the junction: a positive
        ' tag uses section PipeNumComputeSec, and a negative tag uses section 0.
        PipeATag = GetJctUpOrDownPipeTag(JctIndex, 1)
        If PipeATag <> 0 Then
            ' The tag is made positive for the lookup because its sign only marks the pipe end,
            ' not a different pipe.
            PipeAIndex = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, System.Math.Abs(PipeATag), 0)
            If PipeATag > 0 Then
                PipeASec = PipeNumComputeSec(PipeAIndex)
            Else 'Neg side of pipe
                PipeASec = 0
            End If
            PipeASecIndex = GetPipeSectionIndex(PipeAIndex, PipeASec)
        Else
            ' A zero tag means there is no pipe on that side, so the index, section and section
            ' index all fall back to 0.
            PipeAIndex = 0
            PipeASec = 0
            PipeASecIndex = 0
        End If

        Dim PipeBTag As Integer
        Dim PipeBIndex As Integer
        Dim PipeBSec As Long
        Dim PipeBSecIndex As Long
        PipeBTag = GetJctUpOrDownPipeTag(JctIndex, 2)
        If PipeBTag <> 0 Then
            PipeBIndex = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, System.Math.Abs(PipeBTag), 0)
            If PipeBTag > 0 Then
                PipeBSec = PipeNumComputeSec(PipeBIndex)
            Else 'Neg side of pipe
                PipeBSec = 0
            End If
            PipeBSecIndex = GetPipeSectionIndex(PipeBIndex, PipeBSec)
        Else
            'Use 1st pipe?
            PipeBIndex = 0
            PipeBSec = 0
            PipeBSecIndex = 0
        End If

        ' For an exit junction with a BC exit spec, the single connected pipe is moved into the B
        ' slot and A is cleared. "Out" requests then read that pipe, and "In" requests are passed
        ' tag 0.
        If ((JctInputData(JctIndex).JctType = JctTypeEnum.JctTypeExit) AndAlso (JctInputData(JctIndex).IsExitType = ExitSpecEnum.ExitSpecBC)) Then
            PipeBTag = PipeATag
            PipeBIndex = PipeAIndex
            PipeBSec = PipeASec
            PipeBSecIndex = PipeASecIndex

            PipeATag = 0
            PipeAIndex = 0
            PipeASec = 0
            PipeASecIndex = 0
        End If

        'Get the number of points requested.
        'If there is more than one pipe on one side of the junction, we need to add stuff here
        'later. This will be a real pain
        Dim TotalPoints As Long = NumPoints
        Dim NTS As Long
        ' Each X value is the time of a sampled step, spaced Frequency steps apart. For example,
        ' with Frequency 5 and StartTimeStep 10, point 3 gives NTS = 2*5 + 10 = 20, so RangeX(3) =
        ' 20*DeltaTime + StartTime. RangeX is only touched when ReturnXValues is True and must
        ' then hold indices up to NumPoints.
        For Points As Long = 1 To TotalPoints
            NTS = ((Points - 1) * Frequency) + StartTimeStep  'Number of the TimeStep using the frequency.
            If ReturnXValues Then
                ' Me. is needed here because a local StartTime is declared below, and VB does not
                ' allow a local to be referred to before its declaration.
                RangeX(Points) = (NTS * DeltaTime) + Me.StartTime  'Finds the time based on the TimeStep number.
            End If
        Next Points
        Dim StartTime As Single
        ' This local StartTime is the start step converted to time with no offset added. It is
        ' what GetRangePipeXStreamValues receives as the start of the window.
        StartTime = StartTimeStep * DeltaTime    'This should get which millisecond corresponds to the TimeStep.

        Dim CurrentTime As Long
        ' The end step counts NumPoints consecutive steps from the start, without Frequency. For
        ' example, StartTimeStep 10 and NumPoints 4 give CurrentTime 13 and EndTime 13*DeltaTime.
        CurrentTime = StartTimeStep + NumPoints - 1
        Dim EndTime As Single
        EndTime = CurrentTime * DeltaTime     'Endtime in milliseconds.

        ' Dim with an upper bound of NumPoints gives indices 0 to NumPoints, which matches the
        ' 0-based subtraction loops below.
        Dim TempValues1(NumPoints) As Single
        Dim TempValues2(NumPoints) As Single

        ' The sign has already been used to choose the section, so only the magnitude is passed on
        ' to the pipe-level reader.
        PipeATag = Math.Abs(PipeATag)
        PipeBTag = Math.Abs(PipeBTag)

        'Based on what value was passed in, set the variable TempPipeParam equal to that enumeration.
        'This is for the pipe level routine called later.
        Select Case Param
            ' The pump total pressure rise is pipe B's stagnation pressure minus pipe A's,
            ' computed point by point from two separate reads into temporary arrays.
            Case transJctOutEnum.transJctOutPumpDPTotal
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStag
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, TempValues1, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

                TempPipeParam = transFilePipeEnum.transFilePipePressureStag
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, TempValues2, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

                ' The loop includes index 0, so RangeValues must be dimensioned to at least
                ' NumPoints, as TempValues1 and TempValues2 are.
                For j As Long = 0 To NumPoints
                    RangeValues(j) = TempValues2(j) - TempValues1(j)
                Next j

            ' The general total pressure drop reverses the pump case: pipe A's stagnation pressure
            ' minus pipe B's.
            Case transJctOutEnum.transJctOutAllDPTotal
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStag
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, TempValues1, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

                TempPipeParam = transFilePipeEnum.transFilePipePressureStag
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, TempValues2, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

                For j As Long = 0 To NumPoints
                    RangeValues(j) = TempValues1(j) - TempValues2(j)
                Next j

            ' Single-quantity cases need no combining, so the pipe reader writes straight into the
            ' caller's RangeValues. Every "In" case uses pipe A and its section.
            Case transJctOutEnum.transJctOutAllMdotIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeMassFlow
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)


            ' Every "Out" case uses pipe B and its section. After the exit-BC swap above, that is
            ' the only connected pipe.
            Case transJctOutEnum.transJctOutAllMdotOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeMassFlow
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllVolFlowIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeVolFlow
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)


            Case transJctOutEnum.transJctOutAllVolFlowOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeVolFlow
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllPStaticIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStatic
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllPStaticOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStatic
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllPStagIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStag
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)


            Case transJctOutEnum.transJctOutAllPStagOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipePressureStag
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)


            Case transJctOutEnum.transJctOutAllVelocityIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeVelocity
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllVelocityOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeVelocity
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllTempStaticIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeTemperature
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllTempStaticOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeTemperature
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllDensityStaticIn
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeDensity
                Call GetRangePipeXStreamValues(TempPipeParam, PipeATag, PipeASec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)

            Case transJctOutEnum.transJctOutAllDensityStaticOut
                Dim TempPipeParam As transFilePipeEnum = transFilePipeEnum.transFilePipeDensity
                Call GetRangePipeXStreamValues(TempPipeParam, PipeBTag, PipeBSec, _
                                                NumPoints, RangeValues, StartTime, EndTime, _
                                                StartTimeStep, CurrentTime, Units, ReturnInBaseUnits, False, Nothing)


            ' These requests have empty branches, so RangeValues is returned exactly as the caller
            ' passed it in.
            Case transJctOutEnum.transJctOutPumpDPFriction

            Case transJctOutEnum.transJctOutPumpDH

            Case transJctOutEnum.transJctOutAllDPFriction

            Case transJctOutEnum.transJctOutAllDH

            Case transJctOutEnum.transJctOutAllHGLIn

            Case transJctOutEnum.transJctOutAllHGLOut

            Case transJctOutEnum.transJctOutAllEGLIn

            Case transJctOutEnum.transJctOutAllEGLOut

        End Select

    End Sub

#End Region

#Region "  Design Alert Related Methods"
    ''' <summary>
    ''' Pulls TotalNumDARecords status integers from the design alert manager and appends them at
    ''' the current file position, one record per alert. Any exception is swallowed, so a failed
    ''' write leaves no trace for the caller.
    ''' </summary>
    Friend Sub WriteWHDesignAlertStatus()
        Try
            Dim NumDARecs As Integer
            NumDARecs = TotalNumDARecords 'This is from the count variable stored within the design alert manager.
            Dim DesignAlertStatus() As Integer
            ' ReDim to NumDARecs gives slots 0 to NumDARecs. Only slots 1 to NumDARecs are
            ' written, matching the 1-based loop in ReadWHDesignAlertStatus.
            ReDim DesignAlertStatus(NumDARecs)
            Call ComponentData.DesignAlertMgr.GetOutFileRecArray(NumDARecs, DesignAlertStatus)
            For index As Integer = 1 To NumDARecs
                ' A binary file takes each Integer as a fixed record. An ASCII file takes one
                ' printed line per value.
                If Not ASCIIFile Then
                    FilePut(OutFileNum, DesignAlertStatus(index))
                Else
                    PrintLine(OutFileNum, DesignAlertStatus(index))
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads the block written by WriteWHDesignAlertStatus back into the design alert manager,
    ''' starting at StartingDesignAlertRecord. The file is opened on demand, and all errors are
    ''' swallowed.
    ''' </summary>
    Friend Sub ReadWHDesignAlertStatus()
        Try
            If Not FileIsOpen Then
                OpenFile(False, -1, False, False)
            End If
            ' With no alert records there is nothing to read, so the manager is left unchanged.
            If TotalNumDARecords = 0 Then Exit Sub

            Dim StartRecord As Long
            'Start file at first record to store data into dataBLR
            StartRecord = StartingDesignAlertRecord - 1
            ' StartingDesignAlertRecord values of 1 or less make StartRecord non-positive, and
            ' that is treated as "no design alert block stored".
            If StartRecord <= 0 Then Exit Sub

            Dim NumDARecs As Integer
            NumDARecs = TotalNumDARecords 'This is from the count variable stored within the design alert manager.
            Dim DesignAlertStatus() As Integer
            ReDim DesignAlertStatus(NumDARecs)
            Dim DummyLong As Integer
            Dim StrBuff As String
            For index As Integer = 1 To NumDARecs
                ' The counter is advanced before each read, so the first read lands exactly on
                ' StartingDesignAlertRecord and the next ones on the records that follow it.
                StartRecord = StartRecord + 1
                If Not ASCIIFile Then
                    FileGet(OutFileNum, DummyLong, StartRecord)
                Else
                    Seek(OutFileNum, StartRecord)
                    StrBuff = LineInput(OutFileNum)
                    ' In the ASCII path a blank line reads as 0. Any other text is converted to
                    ' Integer implicitly, and text that is not a number throws, which the Catch
                    ' silently absorbs, leaving the rest unread.
                    If Not String.IsNullOrWhiteSpace(StrBuff) Then
                        DummyLong = StrBuff
                    Else
                        DummyLong = 0
                    End If
                End If

                DesignAlertStatus(index) = DummyLong
            Next
            ' The whole array, including the unused slot 0, is handed to the manager only after
            ' every record has been read.
            Call ComponentData.DesignAlertMgr.SetOutFileRecArray(NumDARecs, DesignAlertStatus)
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Appends one block per applied force set: its ID, then 24 Single values. Unapplied sets are
    ''' skipped, so ForceSetIDs lists only the written IDs, packed from index 1 in manager order.
    ''' </summary>
    Friend Sub WriteForceSetInfo()
        Dim i As Integer
        Dim j As Integer
        Dim Value As Double
        Dim ax As Integer
        Dim ForceSet As ForceSet
        Dim LCount As Integer = 0
        Try
            ' ReDim discards the previous IDs. The array is sized from NumForceSets, not from
            ' NumberofForceSets.
            ReDim ForceSetIDs(NumForceSets)
            For i = 1 To ForceSetManager.NumberofForceSets
                If ForceSetManager(i).Apply Then
                    ForceSet = ForceSetManager(i)
                    LCount = LCount + 1
                    ForceSetIDs(LCount) = ForceSet.ForceSetID
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, ForceSet.ForceSetID)
                    Else
                        PrintLine(OutFileNum, ForceSet.ForceSetID)
                    End If
                    ' Each set is written as 4 include types (j = 0 to 3), each with 6 values in a
                    ' fixed order: Max, MaxTime, Min, MinTime, Avg, RMS. That gives 1 + 24 = 25
                    ' records per set, the stride that ReadForceSetInfo and
                    ' GetForceSetSingleMaxMinValue rely on.
                    For j = 0 To 3
                        For ax = 1 To 6 '6 is the number of forcesense arrays
                            Select Case ax
                                Case 1 'Max Force
                                    Value = ForceSet.MaxForceIncludes(j)
                                Case 2
                                    Value = ForceSet.MaxForceTimeIncludes(j)
                                Case 3
                                    Value = ForceSet.MinForceIncludes(j)
                                Case 4
                                    Value = ForceSet.MinForceTimeIncludes(j)
                                Case 5
                                    Value = ForceSet.AvgForceIncludes(j)
                                Case 6
                                    Value = ForceSet.RMSForceIncludes(j)
                            End Select
                            If Not ASCIIFile Then
                                ' Values are narrowed from Double to Single, so the readers fetch
                                ' Singles and any extra precision is lost.
                                FilePut(OutFileNum, CSng(Value))
                            Else
                                PrintLine(OutFileNum, CSng(Value))
                            End If
                        Next
                    Next
                End If
            Next i
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the force set blocks back into the matching ForceSet objects in ForceSetManager and
    ''' rebuilds ForceSetIDs in file order. FromFileOpen lets a caller already in the middle of
    ''' opening the file skip the OpenFile call.
    ''' </summary>
    Friend Sub ReadForceSetInfo(Optional ByVal FromFileOpen As Boolean = False)
        Dim i As Integer
        Dim StartRecord As Long
        Dim ASingleValue As Single
        Dim StrBuff As String
        Dim MaxMinIDNum As Integer
        Dim IsAllBlank As Boolean
        Dim MaxArrayCount As Integer
        Dim Index As Integer
        Dim ForceArray As ForceSet
        Try
            If Not FileIsOpen AndAlso Not FromFileOpen Then
                OpenFile(False, -1, False, False)
            End If

            ' ForceSetIDs is reset before any early exit, so it never keeps IDs from an earlier
            ' file.
            ReDim ForceSetIDs(NumForceSets)
            If NumForceSets = 0 Then Exit Sub
            ' The routine also returns without reading when XTSFlag is Yes, when
            ' StartingForceSetMaxMinRecord is 1 or less, or when FileVersion is below 9.
            If XTSFlag = ApplicationDef.YesNoEnum.Yes Then Exit Sub

            StartRecord = StartingForceSetMaxMinRecord - 1
            If StartRecord <= 0 Then Exit Sub

            Select Case FileVersion
                Case Is < 9
                    Exit Sub
            End Select
            MaxArrayCount = 6
            For i = 1 To NumForceSets
                StartRecord = StartRecord + 1
                If Not ASCIIFile Then
                    FileGet(OutFileNum, MaxMinIDNum, StartRecord)
                Else
                    Seek(OutFileNum, StartRecord)
                    StrBuff = LineInput(OutFileNum)
                    If Not String.IsNullOrWhiteSpace(StrBuff) Then
                        MaxMinIDNum = StrBuff
                    Else
                        MaxMinIDNum = 0
                    End If
                End If

                ' The ID read from the file decides which set is filled, so a file's blocks may be
                ' in a different order from the manager's sets.
                Index = ForceSetManager.GetForceSetIndexFromID(MaxMinIDNum)
                ForceSetIDs(i) = MaxMinIDNum
                ' GetForceSetIndexFromID is expected to return 0 or less for an unknown ID. The
                ' known-ID branch fills the set's arrays in the same j-then-ax order used by
                ' WriteForceSetInfo.
                If Index > 0 Then
                    ForceArray = ForceSetManager(Index)

                    For j As Integer = 0 To 3
                        IsAllBlank = True
                        For ax As Integer = 1 To MaxArrayCount
                            StartRecord = StartRecord + 1
                            If Not ASCIIFile Then
                                FileGet(OutFileNum, ASingleValue, StartRecord)
                            Else
                                Seek(OutFileNum, StartRecord)
                                StrBuff = LineInput(OutFileNum)
                                If Not String.IsNullOrWhiteSpace(StrBuff) Then
                                    ' ASCII text is converted to Single implicitly, and a blank
                                    ' line becomes 0.
                                    ASingleValue = StrBuff
                                Else
                                    ASingleValue = 0
                                End If
                            End If
                            Select Case ax
                                Case 1 'Maximum Force
                                    ForceArray.MaxForceIncludes(j) = ASingleValue
                                Case 2 'Maximum Force Time
                                    ForceArray.MaxForceTimeIncludes(j) = ASingleValue
                                Case 3 'Minimum Force
                                    ForceArray.MinForceIncludes(j) = ASingleValue
                                Case 4 'Minimum Force Time
                                    ForceArray.MinForceTimeIncludes(j) = ASingleValue
                                Case 5 'Average Force
                                    ForceArray.AvgForceIncludes(j) = ASingleValue
                                Case 6 'RMS
                                    ForceArray.RMSForceIncludes(j) = ASingleValue
                            End Select
                        Next
                    Next
                Else
                    ' For an ID the manager does not know, the 24 value records are skipped, so
                    ' the next iteration still lands on the following set's ID record.
                    StartRecord = StartRecord + (MaxArrayCount * 4)
                End If
            Next i
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns a list for one force set and include type: the chosen value first, then either its
    ''' time or a NotApplicable flag. A single -999 means no force set data is stored at all, and 0
    ''' followed by ResultNotAvailable means the ID is not in the file. If an exception occurs,
    ''' whatever was added so far is returned.
    ''' </summary>
    Friend Function GetForceSetSingleMaxMinValue(ForceSetID As Integer,
                                         ForceSetParameter As ForceSumOutputEnum,
                                         InlcudeFlag As ForceSet.includetypeEnum) As List(Of Single)
        Dim StartTime As Long
        Dim EndTime As Long
        Dim ForceSetIdFound As Integer
        Dim StrBuff As String
        Dim ForceSetCount As Integer
        Dim MaxArrayCount As Integer
        Dim ReturnValues As New List(Of Single)
        Dim ValueToAdd As Single
        Dim ValueToAdd2 As Single
        Dim ForceSetIndex As Integer
        Dim Index2 As Integer

        Try
            If Not FileIsOpen Then
                OpenFile(False, -1, False, False)
            End If
            If NumForceSets = 0 Then
                ' -999 as the only element is the "no data in this file" result. It is also
                ' returned for a non-positive start record and for file versions below 9.
                ReturnValues.Add(-999)
                Return ReturnValues
            End If
            If StartingForceSetMaxMinRecord <= 0 Then
                ReturnValues.Add(-999)
                Return ReturnValues
            End If
            Select Case FileVersion
                Case Is < 9
                    ReturnValues.Add(-999)
                    Return ReturnValues
            End Select
            MaxArrayCount = 6
            'check to make sure we a re looking for right forceset
            For ForceSetCount = 1 To NumForceSets
                ' Each set takes 25 records (the ID plus 4 times 6 values), so set k's ID sits at
                ' Start + (k-1)*25. For example, with Start 100, set 3's ID is record 150. After
                ' Exit For, StartTime still holds that ID record.
                StartTime = StartingForceSetMaxMinRecord + (ForceSetCount - 1) + ((ForceSetCount - 1) * MaxArrayCount * 4)
                If Not ASCIIFile Then
                    FileGet(OutFileNum, ForceSetIdFound, StartTime)
                Else
                    Seek(OutFileNum, StartTime)
                    StrBuff = LineInput(OutFileNum)
                    If Not String.IsNullOrWhiteSpace(StrBuff) Then
                        ForceSetIdFound = StrBuff
                    Else
                        ForceSetIdFound = 0
                    End If
                End If
                If ForceSetIdFound = ForceSetID Then
                    ForceSetIndex = ForceSetCount
                    Exit For
                End If
            Next

            ' ForceSetIndex is only set on a match, so 0 here means the requested ID was not
            ' found.
            If ForceSetIndex = 0 Then
                ReturnValues.Add(0)
                ReturnValues.Add(GetSpecialOutputFlags(FlagEnum.ResultNotAvailable, False))
                Return ReturnValues
            Else

                ' The include type selects one of the four 6-value groups. For example, include
                ' type 2 skips 12 records to the third group.
                Index2 = MaxArrayCount * InlcudeFlag

                Select Case ForceSetParameter
                    ' Offsets within a group follow the write order, counting from the ID record:
                    ' +1 Max, +2 MaxTime, +3 Min, +4 MinTime, +5 Avg, +6 RMS. Positive force reads
                    ' the Max record and negative force reads the Min record.
                    Case ForceSumOutputEnum.forcesumoutputMaxPositiveForce
                        StartTime = StartTime + 1 + Index2
                        EndTime = 0
                    Case ForceSumOutputEnum.forcesumoutputMaxNegativeForce
                        StartTime = StartTime + 3 + Index2
                        EndTime = 0
                    ' Absolute force reads both Max (StartTime) and Min (EndTime, two records
                    ' later) so the two can be compared after both reads.
                    Case ForceSumOutputEnum.forcesumoutputMaxAbsForce
                        StartTime = StartTime + 1 + Index2
                        EndTime = StartTime + 2
                    Case ForceSumOutputEnum.forcesumoutputAvgForce
                        StartTime = StartTime + 5 + Index2
                        EndTime = 0
                    Case ForceSumOutputEnum.forcesumoutputRMS
                        StartTime = StartTime + 6 + Index2
                        EndTime = 0
                    Case ForceSumOutputEnum.forcesumoutputMaxAbsForceTime

                    Case ForceSumOutputEnum.forcesumoutputMaxPositiveForceTime

                End Select
                If StartTime > 0 Then
                    If Not ASCIIFile Then
                        FileGet(OutFileNum, ValueToAdd, StartTime)
                    Else
                        Seek(OutFileNum, StartTime)
                        StrBuff = LineInput(OutFileNum)
                        If Not String.IsNullOrWhiteSpace(StrBuff) Then
                            ValueToAdd = StrBuff
                        Else
                            ValueToAdd = 0
                        End If
                    End If
                End If
                ' EndTime stays 0 in every case except absolute force, so the second read is made
                ' only for that comparison.
                If EndTime > 0 Then
                    If Not ASCIIFile Then
                        FileGet(OutFileNum, ValueToAdd2, EndTime)
                    Else
                        Seek(OutFileNum, EndTime)
                        StrBuff = LineInput(OutFileNum)
                        If Not String.IsNullOrWhiteSpace(StrBuff) Then
                            ValueToAdd2 = StrBuff
                        Else
                            ValueToAdd2 = 0
                        End If
                    End If
                End If

                Select Case ForceSetParameter
                    Case ForceSumOutputEnum.forcesumoutputMaxAbsForceTime, ForceSumOutputEnum.forcesumoutputMaxPositiveForceTime

                    ' For Max and Min the time is stored in the record right after the value, so
                    ' StartTime moves there to fetch it below.
                    Case ForceSumOutputEnum.forcesumoutputMaxPositiveForce, ForceSumOutputEnum.forcesumoutputMaxNegativeForce 'Maximum positive and negative values are stored 1st

                        ReturnValues.Add(ValueToAdd)
                        StartTime = StartTime + 1
                    ' The larger magnitude wins, with Max kept on a tie. For example, with ID at
                    ' 100, include type 2, Max 5 at record 113 and Min -8 at record 115, the
                    ' result is -8, and its time is read from record 116.
                    Case ForceSumOutputEnum.forcesumoutputMaxAbsForce 'Maximum absolute value is stored 1st and then negative if that is greater in abs value
                        If Math.Abs(ValueToAdd) >= Math.Abs(ValueToAdd2) Then
                            ReturnValues.Add(ValueToAdd)
                            StartTime = StartTime + 1
                        Else
                            ReturnValues.Add(ValueToAdd2)
                            StartTime = EndTime + 1
                        End If
                    ' Average and RMS have no time record, so StartTime is cleared and the second
                    ' element becomes the NotApplicable flag.
                    Case ForceSumOutputEnum.forcesumoutputAvgForce, ForceSumOutputEnum.forcesumoutputRMS 'Average and RMS have no time
                        ReturnValues.Add(ValueToAdd)
                        StartTime = 0
                End Select

                ' StartTime is positive here when a time record follows the value just read. That
                ' record is read as a Single and appended as the second element.
                If StartTime > 0 Then  'Then Times need to get appended
                    If Not ASCIIFile Then
                        FileGet(OutFileNum, ValueToAdd, StartTime)
                    Else
                        Seek(OutFileNum, StartTime)
                        StrBuff = LineInput(OutFileNum)
                        If Not String.IsNullOrWhiteSpace(StrBuff) Then
                            ValueToAdd = StrBuff
                        Else
                            ValueToAdd = 0
                        End If
                    End If
                    ReturnValues.Add(ValueToAdd)
                Else
                    ReturnValues.Add(GetSpecialOutputFlags(FlagEnum.NotApplicable, False))
                End If
            End If


        Catch ex As Exception

        End Try

        Return ReturnValues
    End Function

#Region "  multiplier methods  "

    ''' <summary>
    ''' Builds one Long by zero-padding the trimmed strings to 7, 6 and 6 digits and joining them.
    ''' For example, "12", "3" and "45" become "0000012000003000045", which is 12000003000045.
    ''' Strings longer than their width are not cut, so they shift the later fields.
    ''' </summary>
    Private Function MakeFluidIRFromStrings(TempString As String,
                                    TempString2 As String,
                                    TempString3 As String) As Long
        TempString = TempString.Trim.PadLeft(7, "0"c)
        TempString2 = TempString2.Trim.PadLeft(6, "0"c)
        TempString3 = TempString3.Trim.PadLeft(6, "0"c)
        Dim NewNumber As String = TempString & TempString2 & TempString3
        ' CLng throws on text that is not numeric, and on a 19-digit result above Long.MaxValue,
        ' which happens when the first field exceeds 9223372.
        Return CLng(NewNumber)
    End Function

    ''' <summary>
    ''' Reverses MakeFluidIRFromStrings by padding the number to 19 digits and cutting it at offsets
    ''' 0, 7 and 13. The parts come back zero-padded, for example "0000012", "000003" and "000045",
    ''' rather than as the trimmed originals.
    ''' </summary>
    Private Sub SplitFluidIRToStrings(LocalFluidIR As Long,
                                      ByRef TempString As String,
                                      ByRef TempString2 As String,
                                      ByRef TempString3 As String)
        Dim NewNumber As String = LocalFluidIR.ToString
        ' Padding restores the leading zeros that ToString drops. Without it, a short number would
        ' be cut at the wrong offsets, and Substring would throw on anything under 19 characters.
        NewNumber = NewNumber.PadLeft(19, "0"c)
        TempString = NewNumber.Substring(0, 7)
        TempString2 = NewNumber.Substring(7, 6)
        TempString3 = NewNumber.Substring(13, 6)
    End Sub

#End Region

End Class
