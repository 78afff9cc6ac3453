' Reads transient force histories from the transient output file, and writes and reads back the
' block of pipe and junction input data that sits in front of the time-step results.
' SetupAndWriteInputData puts each pipe's and junction's values down as consecutive Single
' records. It records where each block starts in PipeInputRec and JctInputRec, and sets
' StartingJctInputRecord and StartingTransWHDescRecord from the running record count.
' ReadInputData walks the same layout from StartingPipeInputRecord, rebuilding those tables and
' filling PipeInputData, PipeLenElev and JctInputData, so the two methods must agree on field
' order and counts. GetRangeForceValues uses class-wide header values (StartingTransWHRecord,
' Frequency, NumPointsPerTransWHStep, ForcePartOffset) to locate each sampled force value, reading
' binary files by record number and ASCII files as text lines.
Imports System.Text

Partial Friend Class TransientOutputFile


#Region "Variables"
#Region "FileVariables"
#End Region 'End FileVariables
#Region "PipeVariables"
#End Region 'End PipeVariables
#Region "JctVariables"
#End Region 'End JctVariables
#Region "Arrays"
#End Region 'End Arrays
#Region "TimeVariables"
#End Region 'End TimeVariables
#Region "ForceVariables"
#End Region 'End ForceVariables
#End Region 'Variables


    ''' <summary>
    ''' Fills TransientForceArray with one force value per sampled time step between the two times,
    ''' using elements 1 to NumPoints and leaving element 0 unused; when ReturnXValues is True,
    ''' RangeX gets the matching times at the same indexes. Each value is the stored force, plus the
    ''' friction record when IncludeFriction is set, minus the momentum record when IncludeMomentum
    ''' is set.
    ''' </summary>
    Friend Sub GetRangeForceValues(ByRef NumPoints As Long, ByVal IncludeMomentum As Boolean, ByVal IncludeFriction As Boolean, ByRef ForceSetID As Integer, ByRef TransientForceArray() As Single, ByRef StartTimeSeconds As Single, ByRef StopTimeSeconds As Single, Optional ByRef ReturnXValues As Boolean = False, Optional ByRef RangeX() As Single = Nothing)

        Dim ForceSetIndexInFile As Integer
        Dim StartTimeStep As Long
        Dim StopTimeStep As Long
        Dim TimeStepCount As Long
        Dim CurrentTransWHPtr As Long
        Dim MomentumValue As Single
        Dim CurrentForceDataPtr As Long
        Dim CurrentLine As String
        Dim FrictionForceVal As Single
        ' Any exception is swallowed here. The method then returns with NumPoints set to 0, so
        ' no partly filled data is reported.
        Try
            'Get the index of the current transient force set in the transient output file.
            ForceSetIndexInFile = GetForceSetIndexInFile(ForceSetID)
            ' An ID absent from ForceSetIDs gives 0, which is reported as no points.
            If ForceSetIndexInFile = 0 Then
                NumPoints = 0
                Exit Sub
            End If

            'Get the starting time step and the stop time step.
            StartTimeStep = GetNearestTimeStepInFile(StartTimeSeconds)
            StopTimeStep = GetNearestTimeStepInFile(StopTimeSeconds)
            ' When the start time maps to a later step than the stop time, the method returns
            ' before NumPoints or either array is touched, so the caller keeps the values it
            ' passed in.
            If StartTimeStep > StopTimeStep Then Exit Sub

            'Get the total number of points to display for the force value.
            NumPoints = CommonNumbers.NearLong(CDbl(StopTimeStep - StartTimeStep) / Frequency + 1)
            ' NumPoints above counts the steps sampled every Frequency steps, ends included: steps
            ' 10 to 50 with Frequency 10 give 40 / 10 + 1 = 5 points. The arrays are sized to
            ' NumPoints so that indexes 1 to NumPoints are valid.
            ReDim TransientForceArray(CInt(NumPoints))
            If ReturnXValues = True Then
                ReDim RangeX(CInt(NumPoints))
            End If

            'Loop through results and place magnitude into forces array.
            For TimeStepCount = 1 To NumPoints
                'Determine which time step is to be queried.
                CurrentTransWHPtr = (TimeStepCount - 1) * Frequency + StartTimeStep

                'Calculate the result pointer to the transient wave header information.
                CurrentForceDataPtr = StartingTransWHRecord
                ' Each saved step occupies NumPointsPerTransWHStep records from
                ' StartingTransWHRecord, and the step divided by Frequency (truncated by Int)
                ' picks the saved block. With StartTimeStep 10, Frequency 10 and the second point,
                ' the step is 20 and the block is 2, so the pointer moves on 2 *
                ' NumPointsPerTransWHStep records.
                CurrentForceDataPtr = CLng(CurrentForceDataPtr + (NumPointsPerTransWHStep * Int(CDbl(CurrentTransWHPtr) / Frequency)))
                'Add the offset of the force data within the time step.
                CurrentForceDataPtr = CurrentForceDataPtr + ForcePartOffset
                'Calculate the force set location.
                CurrentForceDataPtr = CurrentForceDataPtr + ((ForceSetIndexInFile - 1) * 3)

                ' Each force set holds three consecutive records (force, friction, momentum),
                ' hence the (index - 1) * 3 step above and the + 1 and + 2 reads below.
                If ReturnXValues = True Then
                    ' The X value is the absolute time of the sampled step: the step number times
                    ' DeltaTime, shifted by StartTime.
                    RangeX(CInt(TimeStepCount)) = CurrentTransWHPtr * DeltaTime + StartTime
                End If

                If ASCIIFile = False Then
                    FileGet(OutFileNum, MomentumValue, CurrentForceDataPtr)
                    If IncludeFriction = True Then
                        FileGet(OutFileNum, FrictionForceVal, CurrentForceDataPtr + 1)
                        MomentumValue = MomentumValue + FrictionForceVal
                    End If
                    If IncludeMomentum = True Then
                        ' FrictionForceVal is reused here to hold the momentum record, which is
                        ' subtracted rather than added.
                        FileGet(OutFileNum, FrictionForceVal, CurrentForceDataPtr + 2)
                        MomentumValue = MomentumValue - FrictionForceVal
                    End If
                Else
                    ' Text files are positioned with Seek at the same pointer, and one line is
                    ' parsed per value, in the same order as the binary reads.
                    Seek(OutFileNum, CurrentForceDataPtr)
                    CurrentLine = LineInput(OutFileNum)
                    'Read force value.
                    MomentumValue = CommonNumbers.CSingle(CurrentLine)
                    If IncludeFriction = True Then
                        Seek(OutFileNum, CurrentForceDataPtr + 1)
                        CurrentLine = LineInput(OutFileNum)
                        'Read friction value.
                        FrictionForceVal = CommonNumbers.CSingle(CurrentLine)

                        MomentumValue = MomentumValue + FrictionForceVal
                    End If
                    If IncludeMomentum = True Then
                        Seek(OutFileNum, CurrentForceDataPtr + 2)
                        CurrentLine = LineInput(OutFileNum)
                        'Read momentum value.
                        FrictionForceVal = CommonNumbers.CSingle(CurrentLine)

                        MomentumValue = MomentumValue - FrictionForceVal
                    End If
                End If


                ' Index TimeStepCount starts at 1, matching the RangeX entry for the same step.
                TransientForceArray(CInt(TimeStepCount)) = MomentumValue
            Next
        Catch ex As Exception
            NumPoints = 0
        End Try

    End Sub

    ''' <summary>
    ''' Linear search of ForceSetIDs over positions 1 to NumForceSets. It returns the first matching
    ''' position, so with duplicate IDs the earliest wins, and it returns 0 when nothing matches,
    ''' which GetRangeForceValues treats as not found.
    ''' </summary>
    Friend Function GetForceSetIndexInFile(ByVal ForceSetID As Integer) As Integer

        For CurrentPointCount As Integer = 1 To NumForceSets
            If ForceSetIDs(CurrentPointCount) = ForceSetID Then
                Return CurrentPointCount
            End If
        Next

        Return 0

    End Function

    ''' <summary>
    ''' ReadInputData tests FileVersion to decide whether each junction stores its own count of
    ''' type-specific items (versions above 11) or the count is derived from the junction type.
    ''' </summary>
    Friend Function GetFileVersion() As Integer

        Return FileVersion

    End Function

    ''' <summary>
    ''' Writes the input-data block as consecutive Single values from the file's current position,
    ''' so the start records it saves are right only when that position is StartingPipeInputRecord.
    ''' TotalInputRecLength counts the records written so far and is the offset of every block
    ''' start. ReadInputData walks the layout produced here, so any field added here needs the
    ''' matching read there.
    ''' </summary>
    Friend Sub SetupAndWriteInputData()
        Dim TotalInputRecLength As Long
        Dim CurrentPipeRef As Pipe_Cls
        Dim CurrentJctRef As JunctionCommon
        Dim ViscosityVal As Single
        Dim PipeSegCount As Integer
        Dim CurrentPipeIndexCount As Integer
        Dim CurrentJctIndexCount As Integer

        TotalInputRecLength = 0

        'Write the pipe data first.
        ReDim PipeInputRec(GlobalDeclarations.MaxPipeIndex)

        ' Pipes are written in index order 1 to MaxPipeIndex, and block k belongs to PipeObj(k).
        For CurrentPipeIndexCount = 1 To GlobalDeclarations.MaxPipeIndex
            CurrentPipeRef = GlobalDeclarations.PipeObj(CurrentPipeIndexCount)

            ' Start record of this pipe's block. Each block is 10 fixed values plus 2 per length
            ' segment, so a pipe with 3 segments takes 16 records and the next pipe starts 16
            ' later.
            PipeInputRec(CurrentPipeIndexCount) = StartingPipeInputRecord + TotalInputRecLength
            If ASCIIFile = False Then
                ' ViscosityVal is a scratch Single throughout this method; here it carries the
                ' density Rho.
                ViscosityVal = CurrentPipeRef.Rho
                FilePut(OutFileNum, ViscosityVal) 'Fluid density
                FilePut(OutFileNum, CSng(CurrentPipeRef.Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))) 'Cross sectional area
                FilePut(OutFileNum, CSng(CurrentPipeRef.HToP)) 'Friction loss factor
                FilePut(OutFileNum, CSng(CurrentPipeRef.UpstreamJctLabel)) 'Upstream junction tag
                FilePut(OutFileNum, CSng(CurrentPipeRef.DownstreamJctLabel)) 'Downstream junction tag
                FilePut(OutFileNum, CSng(CurrentPipeRef.LengthTotalFeet)) 'Pipe length
                FilePut(OutFileNum, CSng(CurrentPipeRef.NumLengthSegments)) 'Number of length segments
                FilePut(OutFileNum, CSng(CurrentPipeRef.BeginElevFeet)) 'Begin elevation feet
                ' Records 9 and 10 of the pipe block are written as zero; ReadInputData loads them
                ' into AP and VP.
                FilePut(OutFileNum, CSng(0))
                FilePut(OutFileNum, CSng(0))
                TotalInputRecLength = TotalInputRecLength + 10
                ' Each segment adds its length and then its end elevation.
                For PipeSegCount = 1 To CurrentPipeRef.NumLengthSegments
                    FilePut(OutFileNum, CSng(CurrentPipeRef.LengthSegmentLengthFeet(PipeSegCount)))
                    FilePut(OutFileNum, CSng(CurrentPipeRef.LengthSegmentEndElevFeet(PipeSegCount)))
                    TotalInputRecLength = TotalInputRecLength + 2
                Next
            Else
            End If

            CurrentPipeRef = Nothing
        Next

        ' Junction data starts right after the last pipe block.
        StartingJctInputRecord = StartingPipeInputRecord + TotalInputRecLength

        ReDim JctInputRec(GlobalDeclarations.MaxJctIndex)

        For CurrentJctIndexCount = 1 To GlobalDeclarations.MaxJctIndex
            CurrentJctRef = GlobalDeclarations.JctObj(CurrentJctIndexCount)

            ' TotalInputRecLength already includes every pipe record, so this gives the absolute
            ' start of the junction's block, measured from the same base as the pipes.
            JctInputRec(CurrentJctIndexCount) = StartingPipeInputRecord + TotalInputRecLength
            If ASCIIFile = False Then
                ' Eight fixed values: type, two elevations, a zero, special condition, exit flag,
                ' a zero and the number of connected pipes. ReadInputData reads the first zero as
                ' Rho and the second as JctSpecByteFlag.
                FilePut(OutFileNum, CSng(CurrentJctRef.JctType))
                FilePut(OutFileNum, CSng(CurrentJctRef.JctElevation(1)))
                FilePut(OutFileNum, CSng(CurrentJctRef.JctElevation(2)))
                FilePut(OutFileNum, CSng(0))
                FilePut(OutFileNum, CSng(CurrentJctRef.SpecialCondition))
                'Exit type flag
                FilePut(OutFileNum, CSng(SolveMod.Is_Exit_Type(CurrentJctIndexCount)))
                FilePut(OutFileNum, CSng(0))
                FilePut(OutFileNum, CSng(CurrentJctRef.NumberOfPipes))
                TotalInputRecLength = TotalInputRecLength + 8
                ' CurrentPipeIndexCount is reused here as the connection counter, since the pipe
                ' loop has finished; one record is written per connected pipe number.
                For CurrentPipeIndexCount = 1 To CurrentJctRef.NumberOfPipes
                    FilePut(OutFileNum, CSng(CurrentJctRef.PipeNumber(CurrentPipeIndexCount)))
                    TotalInputRecLength = TotalInputRecLength + 1
                Next
                ' The count of type-specific items comes before the items. For versions above 11,
                ' ReadInputData reads exactly this many records next, so it must equal what the
                ' Select Case below writes: 1 for orifice, spray, tank and valve, 9 for pump, 2
                ' for relief valve, none for other types.
                FilePut(OutFileNum, CSng(GetNumJctSpecInputItems(CType(CurrentJctRef.JctType, GlobalDeclarations.JunctionTypeEnum))))
                TotalInputRecLength = TotalInputRecLength + 1

                Select Case CurrentJctRef.JctType
                    Case GlobalDeclarations.JunctionTypeEnum.jOrifice
                        ' Non-exit orifices store a zero placeholder, so the item count stays 1
                        ' either way.
                        If SolveMod.Is_Exit_Type(CurrentJctIndexCount) = True Then
                            ViscosityVal = Junction_Mod.ConvertExitValueToPressure(CurrentJctIndexCount, CType(CurrentJctRef.JOrifice.BackPressureType, GlobalDeclarations.PressureTypeEnum), CurrentJctRef.JOrifice.BackPressure, CurrentJctRef.JOrifice.BackPressureUnits, 2)
                            FilePut(OutFileNum, ViscosityVal)
                        Else
                            FilePut(OutFileNum, CSng(0))
                        End If
                        TotalInputRecLength = TotalInputRecLength + 1
                    Case GlobalDeclarations.JunctionTypeEnum.jPump
                        ' Pump items are rated speed, exit pressure, flow type, high and low AOR
                        ' flows, POR upper and lower, pump type and transient model, nine in all.
                        FilePut(OutFileNum, CSng(CurrentJctRef.JPump.RatedSpeed))
                        If SolveMod.Is_Exit_Type(CurrentJctIndexCount) = True Then
                            ViscosityVal = Junction_Mod.ConvertExitValueToPressure(CurrentJctIndexCount, CType(CType(CurrentJctRef.JPump, Pump_Cls).SubmergedPumpSurfaceType, GlobalDeclarations.PressureTypeEnum), CType(CurrentJctRef.JPump, Pump_Cls).SubmergedPumpPressure, CType(CurrentJctRef.JPump, Pump_Cls).SubmergedPumpPressureUnits, 1)
                            FilePut(OutFileNum, ViscosityVal) 'Pressure on an exit node
                        Else
                            FilePut(OutFileNum, CSng(0)) 'Pressure on an exit node
                        End If
                        ' Only a pump with a selected configuration has AOR and POR limits;
                        ' otherwise -1 fills all four of those slots.
                        If CType(CurrentJctRef.JPump, Pump_Cls).CurrentConfig > 0 Then
                            Dim PumpConfigRef As PumpConfig = CType(CurrentJctRef.JPump, Pump_Cls).PumpConfig(CType(CurrentJctRef.JPump, Pump_Cls).CurrentConfig)
                            FilePut(OutFileNum, CSng(GlobalDeclarations.JctObj(CurrentJctIndexCount).JPump.FlowType))
                            ' AOR flows are converted with Convert_To_CFS for volume flow and with
                            ' Convert_To_lbm_s otherwise; when the configuration has no flow
                            ' units, -1 is stored in place of a flow.
                            If CommonStrings.UnitsExist(PumpConfigRef.AORFlowUnits) = True Then
                                If GlobalDeclarations.JctObj(CurrentJctIndexCount).JPump.FlowType = GlobalDeclarations.PumpFlowTypeEnum.ptFlowVolume Then
                                    ViscosityVal = PumpConfigRef.AORHighFlowFullSpeed * Units_Mod.Convert_To_CFS(PumpConfigRef.AORFlowUnits)
                                Else
                                    ViscosityVal = PumpConfigRef.AORHighFlowFullSpeed * Units_Mod.Convert_To_lbm_s(PumpConfigRef.AORFlowUnits)
                                End If
                                FilePut(OutFileNum, ViscosityVal)
                            Else
                                FilePut(OutFileNum, CSng(-1))
                            End If
                            ' The low AOR flow repeats the same units test and conversion as the
                            ' high one.
                            If CommonStrings.UnitsExist(PumpConfigRef.AORFlowUnits) = True Then
                                If GlobalDeclarations.JctObj(CurrentJctIndexCount).JPump.FlowType = GlobalDeclarations.PumpFlowTypeEnum.ptFlowVolume Then
                                    ViscosityVal = PumpConfigRef.AORLowFlowFullSpeed * Units_Mod.Convert_To_CFS(PumpConfigRef.AORFlowUnits)
                                Else
                                    ViscosityVal = PumpConfigRef.AORLowFlowFullSpeed * Units_Mod.Convert_To_lbm_s(PumpConfigRef.AORFlowUnits)
                                End If
                                FilePut(OutFileNum, ViscosityVal)
                            Else
                                FilePut(OutFileNum, CSng(-1))
                            End If
                            FilePut(OutFileNum, PumpConfigRef.PORUpper)
                            FilePut(OutFileNum, PumpConfigRef.PORLower)
                            PumpConfigRef = Nothing
                        Else
                            FilePut(OutFileNum, CSng(GlobalDeclarations.JctObj(CurrentJctIndexCount).JPump.FlowType))
                            FilePut(OutFileNum, CSng(-1))
                            FilePut(OutFileNum, CSng(-1))
                            FilePut(OutFileNum, CSng(-1)) 'Upper limit on pump flow operating range
                            FilePut(OutFileNum, CSng(-1)) 'Lower limit on pump flow operating range
                        End If
                        FilePut(OutFileNum, CSng(CType(CurrentJctRef.JPump, Pump_Cls).PumpType)) 'Pump type flag
                        FilePut(OutFileNum, CSng(CType(CurrentJctRef.JPump, Pump_Cls).TransientModel))
                        TotalInputRecLength = TotalInputRecLength + 9
                    Case GlobalDeclarations.JunctionTypeEnum.jReliefValve
                        FilePut(OutFileNum, CSng(CType(CurrentJctRef.JReliefValve, ReliefValve_Cls).BackPressureSolver))
                        FilePut(OutFileNum, CSng(CType(CurrentJctRef.JReliefValve, ReliefValve_Cls).ValveType))
                        TotalInputRecLength = TotalInputRecLength + 2
                    Case GlobalDeclarations.JunctionTypeEnum.jSpray
                        ' Spray junctions always store an exit pressure, without the exit-type
                        ' test used for orifices and valves.
                        ViscosityVal = Junction_Mod.ConvertExitValueToPressure(CurrentJctIndexCount, CType(CType(CurrentJctRef.JSpray, SprayHead_Cls).ExitPressureType, GlobalDeclarations.PressureTypeEnum), CType(CurrentJctRef.JSpray, SprayHead_Cls).ExitPressure, CType(CurrentJctRef.JSpray, SprayHead_Cls).ExitPressureUnits, 2)
                        FilePut(OutFileNum, ViscosityVal)
                        TotalInputRecLength = TotalInputRecLength + 1
                    Case GlobalDeclarations.JunctionTypeEnum.jTank
                        FilePut(OutFileNum, CSng(CType(CurrentJctRef.JTank, Tank_Cls).BottomTankElevationFt)) 'Elevation of bottom of tank
                        TotalInputRecLength = TotalInputRecLength + 1
                    Case GlobalDeclarations.JunctionTypeEnum.jValve
                        ' As with orifices, non-exit valves store a zero, so the item count stays
                        ' 1.
                        If SolveMod.Is_Exit_Type(CurrentJctIndexCount) = True Then
                            ViscosityVal = Junction_Mod.ConvertExitValueToPressure(CurrentJctIndexCount, CType(CurrentJctRef.JValve.BackPressureType, GlobalDeclarations.PressureTypeEnum), CurrentJctRef.JValve.BackPressure, CurrentJctRef.JValve.BackPressureUnits, 2)
                            FilePut(OutFileNum, ViscosityVal)
                        Else
                            FilePut(OutFileNum, CSng(0))
                        End If
                        TotalInputRecLength = TotalInputRecLength + 1
                End Select
            Else
            End If

            CurrentJctRef = Nothing
        Next

        ' The transient wave header description follows right after the last junction block.
        StartingTransWHDescRecord = StartingPipeInputRecord + TotalInputRecLength


    End Sub

    ''' <summary>
    ''' Walks the input-data block from StartingPipeInputRecord and rebuilds PipeInputRec,
    ''' JctInputRec, StartingJctInputRecord and StartingTransWHDescRecord. Binary files are read by
    ''' explicit record number from CurrentLocation. Text files are read line by line from the
    ''' current position, with CurrentLocation still advanced so that the record tables come out the
    ''' same.
    ''' </summary>
    Private Sub ReadInputData()
        Dim CurrentLocation As Long
        Dim SingleValue As Single
        Dim StringItem As String
        Dim CurrentJunctionNum As Integer
        Dim NumJctInputItems As Integer
        Dim PipeNumItem As Integer

        ReDim PipeInputRec(NumPipesInFile)

        ' CurrentLocation points one record before the next value, so + 1 is the first pipe
        ' record.
        CurrentLocation = StartingPipeInputRecord - 1
        PipeZSecCalculaded = False

        PipeInputData = New List(Of PipeInputStruct)
        PipeLenElev = New Dictionary(Of String, Tuple(Of Single, Single))

        Dim TempPipeStruct As PipeInputStruct
        Dim TempJctStruct As JctInputStruct

        TempPipeStruct = New PipeInputStruct()

        ' An empty entry at index 0 makes list indexes match the 1-based pipe numbers.
        PipeInputData.Add(TempPipeStruct)

        For CurrentPipeNum As Integer = 1 To NumPipesInFile
            PipeInputRec(CurrentPipeNum) = CurrentLocation + 1
            TempPipeStruct = New PipeInputStruct()

            TempPipeStruct = New PipeInputStruct()
            ' The pipe tag comes from PipeIndexTable, not from the file.
            TempPipeStruct.PipeTag = PipeIndexTable(CurrentPipeNum)
            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 1)
                TempPipeStruct.Rho = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.Rho = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 2)
                TempPipeStruct.Area = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.Area = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 3)
                TempPipeStruct.HtoP = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.HtoP = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 4)
                ' Junction tags are stored as Single and turned back into integers with CInt.
                TempPipeStruct.UpJctTag = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.UpJctTag = CInt(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 5)
                TempPipeStruct.DownJctTag = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.DownJctTag = CInt(StringItem)
            End If


            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 6)
                TempPipeStruct.LenTotFeet = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.LenTotFeet = CommonNumbers.CSingle(StringItem)
            End If


            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 7)
                TempPipeStruct.NumLenSegs = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.NumLenSegs = CInt(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 8)
                TempPipeStruct.BeginElevFeet = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.BeginElevFeet = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 9)
                TempPipeStruct.AP = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.AP = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 10)
                TempPipeStruct.VP = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempPipeStruct.VP = CommonNumbers.CSingle(StringItem)
            End If

            'Start Len Seg info.
            CurrentLocation = CurrentLocation + 10

            Dim BeginLenSegLen As Single
            Dim BeginLenSegElev As Single
            'Loop through the length segments, reading and storing the elevation and lengths.
            For LenSegCount As Integer = 1 To TempPipeStruct.NumLenSegs
                ' Each segment is a length record followed by an end-elevation record, the order
                ' SetupAndWriteInputData writes them in.
                CurrentLocation = CurrentLocation + 1
                If ASCIIFile = False Then
                    FileGet(OutFileNum, BeginLenSegLen, CurrentLocation)
                Else
                    StringItem = LineInput(OutFileNum)
                    BeginLenSegLen = CommonNumbers.CSingle(StringItem)
                End If
                CurrentLocation = CurrentLocation + 1
                If ASCIIFile = False Then
                    FileGet(OutFileNum, BeginLenSegElev, CurrentLocation)
                Else
                    StringItem = LineInput(OutFileNum)
                    BeginLenSegElev = CommonNumbers.CSingle(StringItem)
                End If
                Dim CurrentPipeLenElev As Tuple(Of Single, Single)
                CurrentPipeLenElev = Tuple.Create(BeginLenSegLen, BeginLenSegElev)
                StringItem = CStr(TempPipeStruct.PipeTag) & ":" & CStr(LenSegCount)
                ' Keys look like "12:3" for segment 3 of pipe tag 12; Dictionary.Add throws if the
                ' same tag and segment appear twice.
                PipeLenElev.Add(StringItem, CurrentPipeLenElev)
            Next

            ' EndElevFeet is the elevation of the last segment. With no segments the loop doesn't
            ' run, and BeginLenSegElev keeps the value it held from an earlier pipe, or 0 for the
            ' first pipe, since a local declared in a loop body keeps its value between
            ' iterations.
            TempPipeStruct.EndElevFeet = BeginLenSegElev

            PipeInputData.Add(TempPipeStruct)
        Next

        ReDim JctInputRec(NumJctsInFile)
        ' Junction records begin right after the last pipe segment.
        StartingJctInputRecord = CurrentLocation + 1


        JctInputData = New List(Of JctInputStruct)

        TempJctStruct = New JctInputStruct()

        ' Index 0 placeholder, as for pipes, so list indexes match junction numbers.
        JctInputData.Add(TempJctStruct)

        For CurrentJunctionNum = 1 To NumJctsInFile
            JctInputRec(CurrentJunctionNum) = CurrentLocation + 1
            TempJctStruct = New JctInputStruct()
            TempJctStruct = New JctInputStruct()
            TempJctStruct.JctTag = JctIndexTable(CurrentJunctionNum)
            ' The same eight fixed fields as the writer are read in order; the fourth and seventh
            ' land in Rho and JctSpecByteFlag.
            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 1)
                TempJctStruct.JctType = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.JctType = CInt(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 2)
                TempJctStruct.UpElev = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.UpElev = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 3)
                TempJctStruct.DownElev = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.DownElev = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 4)
                TempJctStruct.Rho = SingleValue
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.Rho = CommonNumbers.CSingle(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 5)
                TempJctStruct.SpecCond = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.SpecCond = CInt(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 6)
                TempJctStruct.IsExitType = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.IsExitType = CInt(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 7)
                TempJctStruct.JctSpecByteFlag = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.JctSpecByteFlag = CInt(StringItem)
            End If

            If ASCIIFile = False Then
                FileGet(OutFileNum, SingleValue, CurrentLocation + 8)
                TempJctStruct.NumPipes = CInt(SingleValue)
            Else
                StringItem = LineInput(OutFileNum)
                TempJctStruct.NumPipes = CInt(StringItem)
            End If

            CurrentLocation = CurrentLocation + 8
            Dim PipeInfoStringBuilder As StringBuilder = New StringBuilder()
            Dim JctSpecInfoStringBuilder As StringBuilder
            For NumPipesPointCount As Integer = 1 To TempJctStruct.NumPipes
                CurrentLocation = CurrentLocation + 1
                If ASCIIFile = False Then
                    FileGet(OutFileNum, SingleValue, CurrentLocation)
                    PipeNumItem = CInt(SingleValue)
                Else
                    StringItem = LineInput(OutFileNum)
                    PipeNumItem = CInt(StringItem)
                End If
                If NumPipesPointCount = 1 Then
                    ' Connected pipe numbers are joined with colons, for example 3, 7 and 12 give
                    ' "3:7:12"; a junction with no pipes gives an empty string.
                    PipeInfoStringBuilder.Append(PipeNumItem.ToString())
                Else
                    PipeInfoStringBuilder.Append(":").Append(PipeNumItem.ToString())
                End If
            Next
            TempJctStruct.PipeTagList = PipeInfoStringBuilder.ToString()

            ' Files of version 11 or lower have no stored item count, so the count is derived from
            ' the junction type; newer files read the count record that SetupAndWriteInputData
            ' writes after the pipe list.
            If Not (FileVersion > 11) Then
                NumJctInputItems = GetNumJctSpecInputItems(CType(TempJctStruct.JctType, GlobalDeclarations.JunctionTypeEnum))
            Else
                CurrentLocation = CurrentLocation + 1
                If ASCIIFile = False Then
                    FileGet(OutFileNum, SingleValue, CurrentLocation)
                    NumJctInputItems = CInt(SingleValue)
                Else
                    StringItem = LineInput(OutFileNum)
                    NumJctInputItems = CInt(StringItem)
                End If
            End If
            JctSpecInfoStringBuilder = New StringBuilder()
            For NumInputItemsCount As Integer = 1 To NumJctInputItems
                CurrentLocation = CurrentLocation + 1
                If ASCIIFile = False Then
                    FileGet(OutFileNum, SingleValue, CurrentLocation)
                Else
                    StringItem = LineInput(OutFileNum)
                    SingleValue = CommonNumbers.CSingle(StringItem)
                End If
                If NumInputItemsCount = 1 Then
                    ' Items are joined the same way as the pipe list, each formatted by
                    ' Single.ToString; for example, items 1.5 and 0 give "1.5:0".
                    JctSpecInfoStringBuilder.Append(SingleValue.ToString())
                Else
                    JctSpecInfoStringBuilder.Append(":").Append(SingleValue.ToString())
                End If
            Next

            TempJctStruct.JctSpecData = JctSpecInfoStringBuilder.ToString()
            JctInputData.Add(TempJctStruct)
        Next

        ' The transient wave header description starts after the last junction item, which matches
        ' the value SetupAndWriteInputData sets when the item counts agree.
        StartingTransWHDescRecord = CurrentLocation + 1

    End Sub


End Class
