' Reads and writes the fixed-layout parts of a transient output file, which is stored either as
' numbered binary records of Singles or as ASCII text read one line at a time.
' SetupAndWriteHeaderInfo gathers counts, flags, timing and ambient-pressure settings into a
' numbered header array and writes it in slot order. UpdateHeaderForNewTruncatedTime later
' overwrites the data-set count, step count and stop time in place when a run ends early. On the
' reading side, ReadObjectTagsAndIDs maps each component's tag to its 1-based position.
' ReadXStreamDesc reads per-pipe and per-junction descriptors to find where each element's values
' sit inside one transient step and inside the pipe summary records. All routines share class
' fields such as counts, file version, starting record numbers and the open file number, so those
' must be set before each call.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic

Partial Friend Class TransientOutputFile

#Region "Output file read routines"
    ''' <summary>
    ''' Reads the descriptor block that starts at StartingTransWHDescRecord and turns it into
    ''' offsets. PipeStartRec and JctStartRec give each element's first value within one step,
    ''' NumPointsPerTransWHStep gives the values per step, PipeWHSumStartRec gives each pipe's first
    ''' summary record, and StartingStaticRecord points past the block. Binary mode fetches records
    ''' by absolute number. ASCII mode reads lines in sequence, so the file must already sit at the
    ''' block start.
    ''' </summary>
    Private Sub ReadXStreamDesc()

        ' In EXE mode a failed read or conversion is skipped and execution continues, leaving the
        ' previous value in VALUE or temp.
        If EXE_Mode Then On Error Resume Next

        'This will compute NumPointsPerTransWHStep
        NumPointsPerTransWHStep = 0
        Dim Pipecount, Jctcount As Integer
        Dim NumtoReadPerPipe As Long
        Dim NumToRead As Long
        Dim NumToSkip As Long

        'Static Variables Store (First four items are ints)
        '-------------------------------------------------------------------
        'Number of compute Sections(Total Number of computed x and P values)
        'Type of Trans WH output at that point (bitwise)
        'Number of output Sections
        'number of radial steps if full sim for a pipe
        '-------------------------------------------------------------------
        'Section numbers for each output point (5 total possible) Values>= 0
        '-------------------------------------------------------------------
        'Num points computed per pipe for a junction (by 
        '  Trans WH for mass continuaty or constant pressre
        'sum of static sections of junction
        '-----------------------------------------------------------------
        'Sim Data
        '-----------------------------------------------------------------
        'Num points computed or each pipe for a step 
        '-----------------------------------------------------------------
        'P and x values on Segments
        'Temp and Quality on Segments for Simulation
        'Force and Pressure on force nodes (3 values)
        'Junction P and elevation (2) (only for solve incompletely
        'Radial Temp values for pipe 

        Dim StCount As Long = 0
        ' Arrays are filled from index 1, so index 0 stays unused; reallocating also clears values
        ' left from an earlier read.
        ReDim PipeStartRec(NumPipesInFile)
        ReDim JctStartRec(NumJctsInFile)
        ReDim PipeWHSumStartRec(NumPipesInFile)
        ReDim PipeNumComputeSec(NumPipesInFile)
        ReDim PipeTransWHOutType(NumPipesInFile)
        ReDim PipeNumOutputSections(NumPipesInFile)
        ReDim PipeSecNums(NumPipesInFile, 5)
        ' Radial counts are only read from version 14 files; for older files they keep the zero
        ' from this ReDim, which drops the radial term from each pipe's per-step count.
        ReDim PipeNumRadialTemps(NumPipesInFile)
        ReDim JctNumTransWHParams(NumJctsInFile)

        ' Values stored per output section per step, before any radial temperatures.
        Dim FileNumParamsPerPipeSpecificLocation As Long
        If FileVersion >= 14 Then
            FileNumParamsPerPipeSpecificLocation = 12
        Else
            FileNumParamsPerPipeSpecificLocation = 11
        End If


        '  get first pipe data on output Sections
        NumToSkip = StartingTransWHDescRecord - 1
        Dim VALUE As Single
        Dim temp As String
        Dim tNum As Integer

        ' Size of the leading per-pipe group: compute section count and output type, plus the
        ' radial temperature count from version 14.
        Dim ParamsPerPipeIntStaticOutput As Integer
        If FileVersion >= 14 Then
            ParamsPerPipeIntStaticOutput = 3
        Else
            ParamsPerPipeIntStaticOutput = 2
        End If

        For Pipecount = 1 To NumPipesInFile
            If Not ASCIIFile Then
                ' Record number is block start + (pipe - 1) * group size + position in the group;
                ' at version 14, pipe 2's output type is at NumToSkip + 3 + 2.
                FileGet(OutFileNum, VALUE, NumToSkip + ((Pipecount - 1) * ParamsPerPipeIntStaticOutput) + 1)
                PipeNumComputeSec(Pipecount) = CInteger(VALUE, False)
                FileGet(OutFileNum, VALUE, NumToSkip + ((Pipecount - 1) * ParamsPerPipeIntStaticOutput) + 2)
                PipeTransWHOutType(Pipecount) = CInteger(VALUE, False)
                If FileVersion >= 14 Then
                    FileGet(OutFileNum, VALUE, NumToSkip + ((Pipecount - 1) * ParamsPerPipeIntStaticOutput) + 3)
                    PipeNumRadialTemps(Pipecount) = CInteger(VALUE, False)
                End If
            Else
                ' The ASCII branch reads the same values in the same order, one per line, so it
                ' only works if the text follows the binary record order exactly.
                temp = LineInput(OutFileNum)
                PipeNumComputeSec(Pipecount) = CInteger(temp, False)
                temp = LineInput(OutFileNum)
                PipeTransWHOutType(Pipecount) = CInteger(temp, False)
                If FileVersion >= 14 Then
                    temp = LineInput(OutFileNum)
                    PipeNumRadialTemps(Pipecount) = CInteger(temp, False)
                End If
            End If
        Next Pipecount

        '  get Num output Sections
        NumToSkip = NumToSkip + (NumPipesInFile * ParamsPerPipeIntStaticOutput)
        ' Each pipe's slice of a step is sections * (values per section + radial temps), stacked
        ' after the previous pipe. At version 14, pipe 1 with 3 sections and 4 radial temps takes
        ' 3*12 + 3*4 = 48 values from offset 0. Pipe 2 with 2 sections and no radial temps then
        ' starts at 48 and takes 24.
        For Pipecount = 1 To NumPipesInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + Pipecount)
                PipeNumOutputSections(Pipecount) = CInteger(VALUE, False)
            Else
                temp = LineInput(OutFileNum)
                PipeNumOutputSections(Pipecount) = CInteger(temp, False)
            End If
            PipeStartRec(Pipecount) = StCount
            NumtoReadPerPipe = (PipeNumOutputSections(Pipecount) * FileNumParamsPerPipeSpecificLocation) + (PipeNumOutputSections(Pipecount) * PipeNumRadialTemps(Pipecount))
            StCount = StCount + NumtoReadPerPipe
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + NumtoReadPerPipe
        Next Pipecount

        '  get Section Numbers for each possible location (5)
        NumToSkip = NumToSkip + NumPipesInFile
        ' Five section numbers per pipe follow the section counts and fill PipeSecNums columns 1
        ' to 5.
        For Pipecount = 1 To NumPipesInFile
            For tNum = 1 To 5
                If Not ASCIIFile Then
                    FileGet(OutFileNum, VALUE, NumToSkip + ((Pipecount - 1) * 5) + tNum)
                    PipeSecNums(Pipecount, tNum) = CInteger(VALUE, False)
                Else
                    temp = LineInput(OutFileNum)
                    PipeSecNums(Pipecount, tNum) = CInteger(temp, False)
                End If

            Next tNum
        Next Pipecount

        '  read Num points computed for each junction and num points/step
        NumToSkip = NumToSkip + (NumPipesInFile * 5)
        ' Junction slices follow the pipe slices in the same step, so StCount carries on from the
        ' pipe total; in the example above a junction with 5 values starts at 72 and the total
        ' becomes 77.
        For Jctcount = 1 To NumJctsInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + Jctcount)
                JctNumTransWHParams(Jctcount) = CInteger(VALUE, False)
            Else
                temp = LineInput(OutFileNum)
                JctNumTransWHParams(Jctcount) = CInteger(temp, False)
            End If
            NumToRead = JctNumTransWHParams(Jctcount)
            JctStartRec(Jctcount) = StCount
            StCount = StCount + NumToRead
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + NumToRead
        Next Jctcount

        NumToSkip = NumToSkip + NumJctsInFile

        ' Force values come after every pipe and junction value in a step, so their offset is the
        ' total before forces are added. Version 10 and later add three values per force set,
        ' taking the example from 77 to 83 with two sets.
        ForcePartOffset = NumPointsPerTransWHStep

        If FileVersion >= 10 Then
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + (NumForceSets * 3)
        End If

        ' Summary records per compute section for each pipe, chosen by file version.
        If FileVersion >= 14 Then
            NumWHSummaryRecPerPipe = 84
        Else
            NumWHSummaryRecPerPipe = 76
        End If

        'Set up Strow numbers for Max and PWH
        StCount = 0
        ' Summary records use their own numbering from 0, with (compute sections + 1) blocks per
        ' pipe. At version 14 a pipe with 10 compute sections takes 11 * 84 = 924 records, so the
        ' next pipe starts at 924.
        For Pipecount = 1 To NumPipesInFile
            PipeWHSumStartRec(Pipecount) = StCount
            'write out one extra max/min for each possible half step
            StCount = StCount + ((PipeNumComputeSec(Pipecount) + 1) * NumWHSummaryRecPerPipe)
        Next Pipecount

        ' The static start below skips, per pipe, the leading group, one section count and five
        ' section numbers, plus one value per junction; 2 pipes and 1 junction at version 14 give
        ' 2*(3+1+5)+1 = 19 records.
        TotalPipeWHSumRecords = StCount

        'set to starting record of static DB Prlocation records
        StartingStaticRecord = StartingTransWHDescRecord + (NumPipesInFile * (ParamsPerPipeIntStaticOutput + 1 + 5)) + NumJctsInFile

    End Sub

    ''' <summary>
    ''' Reads one tag per element, group after group, from StartingSumTagRecord: pipes, junctions,
    ''' pumps, valves, Hexs, tanks, then OptPipes. Each table maps tag to the element's 1-based
    ''' position, and all tables are recreated on each call.
    ''' </summary>
    Private Sub ReadObjectTagsAndIDs()
        Dim IndexCount As Integer
        Dim NumToSkip As Long
        Dim TempStr As String
        Dim VALUE As Single

        ' In EXE mode a failed read or a rejected duplicate-key Add is skipped. A repeated pipe or
        ' junction tag therefore keeps its first tag entry while the later element still gets its
        ' position-to-tag entry.
        If EXE_Mode Then On Error Resume Next

        ' tag and Type for pipes
        NumToSkip = StartingSumTagRecord - 1
        PipeTagTable = New Dictionary(Of Integer, Integer)
        PipeIndexTable = New Dictionary(Of Integer, Integer)
        For IndexCount = 1 To NumPipesInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)
                ' Pipes and junctions are stored both ways, so PipeTagTable(tag) gives the
                ' position and PipeIndexTable(position) gives the tag back.
                PipeTagTable.Add(CInteger(VALUE, False), IndexCount)
                PipeIndexTable.Add(IndexCount, CInteger(VALUE, False))
            Else
                TempStr = LineInput(OutFileNum)
                PipeTagTable.Add(CInteger(TempStr, False), IndexCount)
                PipeIndexTable.Add(IndexCount, CInteger(TempStr, False))
            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumPipesInFile

        ' tag and Type for junctions
        JctTagTable = New Dictionary(Of Integer, Integer)
        JctIndexTable = New Dictionary(Of Integer, Integer)
        For IndexCount = 1 To NumJctsInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)
                JctTagTable.Add(CInteger(VALUE, False), IndexCount)
                JctIndexTable.Add(IndexCount, CInteger(VALUE, False))
            Else
                TempStr = LineInput(OutFileNum)
                JctTagTable.Add(CInteger(TempStr, False), IndexCount)
                JctIndexTable.Add(IndexCount, CInteger(TempStr, False))
            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumJctsInFile

        ' tag and Type for pumps
        PumpTagTable = New Dictionary(Of Integer, Integer)
        For IndexCount = 1 To NumPumpsInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)
                PumpTagTable.Add(CInteger(VALUE, False), IndexCount)
            Else
                TempStr = LineInput(OutFileNum)
                PumpTagTable.Add(CInteger(TempStr, False), IndexCount)
            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumPumpsInFile

        ' tag and Type for valves
        ValveTagTable = New Dictionary(Of Integer, Integer)
        For IndexCount = 1 To NumValvesInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)

                ' A valve whose tag is already present is stored under the negated tag, so two
                ' valves tagged 7 at positions 2 and 5 give keys 7 to 2 and -7 to 5.
                If ValveTagTable.ContainsKey(CInteger(VALUE, False)) Then 'two valves with the same tag
                    ValveTagTable.Add(0 - CInteger(VALUE, False), IndexCount)
                Else 'assume its okay to just add it.
                    ValveTagTable.Add(CInteger(VALUE, False), IndexCount)
                End If

            Else
                TempStr = LineInput(OutFileNum)

                If ValveTagTable.ContainsKey(CInteger(TempStr, False)) Then 'two valves with the same tag
                    ValveTagTable.Add(0 - CInteger(TempStr, False), IndexCount)
                Else 'assume its okay to just add it.
                    ValveTagTable.Add(CInteger(TempStr, False), IndexCount)
                End If

            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumValvesInFile

        ' tag and Type for Hexs
        HexTagTable = New Dictionary(Of Integer, Integer)
        For IndexCount = 1 To NumHexsInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)
                HexTagTable.Add(CInteger(VALUE, False), IndexCount)
            Else
                TempStr = LineInput(OutFileNum)
                HexTagTable.Add(CInteger(TempStr, False), IndexCount)
            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumHexsInFile

        ' tag and Type for Tanks
        TankTagTable = New Dictionary(Of Integer, Integer)
        For IndexCount = 1 To NumTanksInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)
                TankTagTable.Add(CInteger(VALUE, False), IndexCount)
            Else
                TempStr = LineInput(OutFileNum)
                TankTagTable.Add(CInteger(TempStr, False), IndexCount)
            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumTanksInFile

        ' tag and Type for OptPipes
        OptPipeTagTable = New Hashtable
        For IndexCount = 1 To NumOptPipesInFile
            If Not ASCIIFile Then
                FileGet(OutFileNum, VALUE, NumToSkip + IndexCount)
                OptPipeTagTable.Add(CInteger(VALUE, False), IndexCount)
            Else
                TempStr = LineInput(OutFileNum)
                OptPipeTagTable.Add(CInteger(TempStr, False), IndexCount)
            End If
        Next IndexCount

        NumToSkip = NumToSkip + NumOptPipesInFile

        ' The pipe input block starts after every tag group. The sum also counts the GSC variable,
        ' GSC goal, OptPump, OptCV and OptGenJct groups, which this routine does not load. For
        ' example, 4 pipes, 3 junctions, 1 valve and nothing else give StartingSumTagRecord + 8.
        StartingPipeInputRecord = StartingSumTagRecord _
            + NumPipesInFile _
            + NumJctsInFile _
            + NumPumpsInFile _
            + NumValvesInFile _
            + NumHexsInFile _
            + NumTanksInFile _
            + NumGSCVariables _
            + NumGSCGoals _
            + NumOptPipesInFile _
            + NumOptPumpsInFile _
            + NumOptCVsInFile _
            + NumOptGenJctsInFile

    End Sub
#End Region


    ''' <summary>
    ''' Rewrites the stored data-set count, step count and stop time so they match a run that ended
    ''' at NewEndTimeStep, and does nothing when no file is open. Records 21, 27 and 31 use the same
    ''' numbers as HeaderVals slots 21, 27 and 31 in SetupAndWriteHeaderInfo.
    ''' </summary>
    Friend Sub UpdateHeaderForNewTruncatedTime(ByVal NewEndTimeStep As Long)

        If Not FileIsOpen Then Exit Sub

        ' Uses the same flag codes as SetupAndWriteHeaderInfo: 2 for XTS, 3 for WH, 4 for steady
        ' MOC and 1 otherwise. XTSFlag changes only in memory here. Ending at step 500 with
        ' frequency 10 gives 500 / 10 + 1 = 51 data sets.
        If XTSEnabled And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
            NumDataSets = (NewEndTimeStep / ComponentData.TransientControl.Frequency) + 1
            XTSFlag = 2
        ElseIf FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            NumDataSets = (NewEndTimeStep / ComponentData.TransientControl.Frequency) + 1
            XTSFlag = 3
        ElseIf FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteadyMOC Then
            NumDataSets = 1
            XTSFlag = 4
        Else
            NumDataSets = 1
            XTSFlag = 1
        End If

        FilePut(OutFileNum, CSng(NumDataSets), 21)


        ' For transient runs the stop time is rebuilt from the truncated step, so 500 steps of
        ' 0.01 s from a 2 s start give 7 s. Other types store zero steps and zero stop time.
        If XTSEnabled And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
            With ComponentData.TransientControl
                NumTimeSteps = NewEndTimeStep
                StopTime = (NewEndTimeStep * .TimeStepSeconds) + .StartTimeSeconds
            End With
        ElseIf FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            With ComponentData.TransientControl
                NumTimeSteps = NewEndTimeStep
                StopTime = (NewEndTimeStep * .TimeStepSeconds) + .StartTimeSeconds
            End With
        Else
            NumTimeSteps = 0
            StopTime = 0
        End If

        FilePut(OutFileNum, CSng(NumTimeSteps), 27)
        FilePut(OutFileNum, StopTime, 31)


    End Sub
    ''' <summary>
    ''' Fills HeaderVals and many matching class fields, then writes slots 1 to
    ''' NumGeneralHeaderLines in order: binary values at the current position, or one per text line
    ''' in ASCII mode. Slot 0 is never written.
    ''' </summary>
    Private Sub SetupAndWriteHeaderInfo()
        If EXE_Mode Then On Error Resume Next

        ' Sized for the largest fixed header; slots a version does not set stay zero but are still
        ' written when within NumGeneralHeaderLines.
        Dim HeaderVals(58) As Single
        Dim i, xstreamheadercount As Integer
        ' Version 8 and older headers end at slot 53, so slots 54 to 58 are never written for
        ' them.
        If FileVersion <= 8 Then
            NumGeneralHeaderLines = 53
        Else
            NumGeneralHeaderLines = 58
        End If
        ' The creating program's number and version are kept in fields and also written to slots 2
        ' and 3.
        OrigFileAppNum = GetAppNumber("")
        OrigFileAppVer = GetAppVersion("")
        'now that the header is setup correctly write it out
        '   File Format Version
        HeaderVals(1) = FileVersion
        '   Program version that created this file
        HeaderVals(2) = GetAppNumber("")
        HeaderVals(3) = GetAppVersion("")
        HeaderVals(4) = Now.ToOADate

        HeaderVals(5) = NumPipesInFile 'NumPipesInFile
        HeaderVals(6) = NumParamsPerPipeStatic 'NumParamsPerPipeStatic
        HeaderVals(7) = NumParamsPerPipe

        HeaderVals(8) = NumJctsInFile 'NumJctsInFile
        HeaderVals(9) = NumParamsPerJctStatic 'NumParamsPerJctStatic
        HeaderVals(10) = NumParamsPerJct 'NumParamsPerJct

        HeaderVals(11) = NumPumpsInFile 'NumPumpsInFile
        HeaderVals(12) = NumParamsPerPump 'NumParamsPerPump
        HeaderVals(13) = NumValvesInFile 'NumValvesInFile
        HeaderVals(14) = NumParamsPerValve 'NumParamsPerValve
        HeaderVals(15) = NumHexsInFile 'NumHexsInFile
        HeaderVals(16) = NumParamsPerHex 'NumParamsPerHex
        HeaderVals(17) = NumTanksInFile 'NumTanksInFile
        HeaderVals(18) = NumParamsPerTank 'NumParamsPerTank
        If FileVersion >= 16 Then
            HeaderVals(58) = NumParamsPerPipeHT
        End If

        HeaderVals(19) = NumGSCVariables 'NumGSCVariables
        HeaderVals(20) = NumGSCGoals 'NumGSCGoals

        'should we set this bit
        VarPropsSetting = fluidVariablePropertiesEnum.fluidVariablePropertiesConstant
        ' The variable-property setting is always written as constant.
        HeaderVals(22) = VarPropsSetting

        PAmbient = ComponentData.SystemData.PAmbientPSIA
        HeaderVals(23) = PAmbient

        ' Same flag codes and formula as UpdateHeaderForNewTruncatedTime, but with the full
        ' TotalTimeSteps: 2000 steps at frequency 20 give 101 data sets.
        If XTSEnabled And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
            NumDataSets = (ComponentData.TransientControl.TotalTimeSteps / ComponentData.TransientControl.Frequency) + 1
            XTSFlag = 2
        Else
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                NumDataSets = (ComponentData.TransientControl.TotalTimeSteps / ComponentData.TransientControl.Frequency) + 1
                XTSFlag = 3
            Else
                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteadyMOC Then
                    NumDataSets = 1
                    XTSFlag = 4
                Else
                    NumDataSets = 1
                    XTSFlag = 1
                End If
            End If
        End If

        HeaderVals(21) = NumDataSets
        HeaderVals(24) = XTSFlag
        ' GSCFlag is 1 only when GSC is enabled and the main form's access mode is use.
        If GSCEnabled And FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            GSCFlag = 1
        Else
            GSCFlag = 0
        End If
        HeaderVals(25) = GSCFlag
        SizingFlag = 0
        HeaderVals(26) = SizingFlag


        ' These are the timing slots 27 to 31; non-transient runs store zero steps and times,
        ' frequency 1 and a step of 1.0.
        If XTSEnabled And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
            With ComponentData.TransientControl
                NumTimeSteps = .TotalTimeSteps
                Frequency = .Frequency
                DeltaTime = .TimeStepSeconds
                StartTime = .StartTimeSeconds
                StopTime = .StopTimeSeconds
            End With
        Else
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                With ComponentData.TransientControl
                    NumTimeSteps = .TotalTimeSteps
                    Frequency = .Frequency
                    DeltaTime = .TimeStepSeconds
                    StartTime = .StartTimeSeconds
                    StopTime = .StopTimeSeconds
                    ' An active checkpoint replaces the stop time with the checkpoint stop and
                    ' recomputes steps and data sets, overwriting slot 21 set above.
                    If CheckpointIsActive Then
                        StopTime = CheckpointStopTimeSeconds
                        If CheckpointAppendMode Then
                            ' In append mode steps are counted from the original start time and
                            ' rounded to the nearest whole step, as the run's TotalTimeSteps is.
                            ' For example, start 0, stop 2.004 and step 0.01 give 200 steps.
                            NumTimeSteps = CommonNumbers.NearLong((CheckpointStopTimeSeconds - ComponentData.TransientControl.StartTimeSeconds) / ComponentData.TransientControl.TimeStepSeconds)
                            NumDataSets = (NumTimeSteps / ComponentData.TransientControl.Frequency) + 1
                        Else

                            ' Without append mode the run restarts at the checkpoint's current
                            ' time and partial steps are dropped. Current time 1.5, stop 2.004 and
                            ' step 0.01 give Floor(50.4) = 50 steps, and frequency 5 then gives 11
                            ' data sets.
                            StartTime = Checkpoint.AnalysisData.CurrentTime
                            NumTimeSteps = Math.Floor((CheckpointStopTimeSeconds - StartTime) / ComponentData.TransientControl.TimeStepSeconds)
                            NumDataSets = (NumTimeSteps / ComponentData.TransientControl.Frequency) + 1
                        End If
                        HeaderVals(21) = NumDataSets
                    End If
                End With
            Else
                NumTimeSteps = 0
                Frequency = 1
                DeltaTime = 1.0#
                StartTime = 0
                StopTime = 0
            End If
        End If
        HeaderVals(27) = NumTimeSteps
        HeaderVals(28) = Frequency
        HeaderVals(29) = DeltaTime
        HeaderVals(30) = StartTime
        HeaderVals(31) = StopTime
        HeaderVals(32) = NumOptPipesInFile
        HeaderVals(33) = NumParamsPerOptPipe
        HeaderVals(34) = NumOptPumpsInFile
        HeaderVals(35) = NumParamsPerOptPump
        HeaderVals(36) = NumOptCVsInFile
        HeaderVals(37) = NumParamsPerOptCV
        HeaderVals(38) = NumOptGenJctsInFile
        HeaderVals(39) = NumParamsPerOptGenJct
        SSLFlag = SlurryMode()
        HeaderVals(40) = SSLFlag
        HeaderVals(41) = NumParamsPerSlurry
        HeaderVals(42) = FileFluidSource
        HeaderVals(43) = NumPureFluidsInFile


        HeaderVals(44) = NumFluidPramsPerPipe  'Min Quality, Min Solid Fraction, Volume O, Surface Tension
        HeaderVals(45) = NumFluidPramsPerJct 'Volume O

        HeaderVals(46) = NumParamsPerPipeCostReport
        HeaderVals(47) = NumParamsPerJctCostReport

        ' Slots 48 to 50 hold the variation code (0 constant, 1 sub-zero density, 2 table), the
        ' density and the table pair count. Each case sets all three fields, and only the table
        ' case gives a nonzero pair count, which later appends the table.
        With ComponentData.SystemData
            Select Case .AmbientPressureVariation
                Case AmbientPressureVariationEnum.ConstantPressure
                    PAmbientVariation = 0
                    SubZeroDensity = 0.0#
                    NumPAmbientTablePairs = 0
                    HeaderVals(48) = PAmbientVariation
                    HeaderVals(48 + 1) = SubZeroDensity
                    HeaderVals(48 + 2) = NumPAmbientTablePairs
                Case AmbientPressureVariationEnum.SubZeroDensity
                    PAmbientVariation = 1
                    SubZeroDensity = .AmbientPressSubZeroDenity_Lbm_p_ft3
                    NumPAmbientTablePairs = 0
                    HeaderVals(48) = PAmbientVariation
                    HeaderVals(48 + 1) = SubZeroDensity
                    HeaderVals(48 + 2) = NumPAmbientTablePairs
                Case AmbientPressureVariationEnum.UseTable
                    PAmbientVariation = 2
                    SubZeroDensity = 0.0#
                    NumPAmbientTablePairs = .AmbientPressureTable.NumDataPoints
                    HeaderVals(48) = PAmbientVariation
                    HeaderVals(48 + 1) = SubZeroDensity
                    HeaderVals(48 + 2) = NumPAmbientTablePairs
            End Select
        End With

        ' A cavitation model is recorded only when one is selected and VaporDataExists(1) is true;
        ' otherwise 0 is stored.
        If (ComponentData.TransientControl.CavitationModel > 0) And VaporDataExists(1) Then
            CavitationModelUsed = ComponentData.TransientControl.CavitationModel
        Else
            CavitationModelUsed = 0
        End If

        ' The second = is a comparison, so the field receives the Boolean result of
        ' PipesSupportPartiallyFull = True.
        PipeOutputSupportsPartiallyFull = PipesSupportPartiallyFull = True
        TotalNumDARecords = ComponentData.DesignAlertMgr.GetTotalDAOutputRecords()

        ' Force sets apply from version 9; ReadXStreamDesc uses NumForceSets to add three values
        ' per set to each step.
        If FileVersion >= 9 Then
            NumForceSets = ForceSetManager.NumAppliedForceSets(True)
            NumParmsPerForceSet = 25
        Else
            NumForceSets = 0
            NumParmsPerForceSet = 0
        End If
        HeaderVals(51) = CavitationModelUsed
        HeaderVals(52) = PipeOutputSupportsPartiallyFull
        HeaderVals(53) = TotalNumDARecords
        If FileVersion >= 9 Then
            HeaderVals(54) = NumForceSets
            HeaderVals(55) = NumParmsPerForceSet
        End If
        If FileVersion >= 13 Then
            HeaderVals(56) = NumAxPointParams
        End If
        If FileVersion >= 14 Then
            HeaderVals(57) = PipeRadialTempMode
            FilePipeRadialTempMode = HeaderVals(57)
        End If

        If NumPAmbientTablePairs > 0 Then
            'the first 53 or 58 values are pre-set. add the values of the table
            NumGeneralHeaderLines = NumGeneralHeaderLines + (NumPAmbientTablePairs * 2)
            ' Preserve keeps the general values already set while adding two slots per table pair.
            ReDim Preserve HeaderVals(NumGeneralHeaderLines)
            For i = 1 To NumPAmbientTablePairs
                ' Table pairs are appended after the 53 or 58 general values, with X at base + 2i - 1
                ' and Y at base + 2i. For example, 3 pairs at version 9 or later grow the header to
                ' 64, with X in 59, 61, 63 and Y in 60, 62, 64.
                HeaderVals((NumGeneralHeaderLines - (NumPAmbientTablePairs * 2)) + (2 * i) - 1) = ComponentData.SystemData.AmbientPressureTable.XValueSolverUnits(i)
                HeaderVals((NumGeneralHeaderLines - (NumPAmbientTablePairs * 2)) + (2 * i)) = ComponentData.SystemData.AmbientPressureTable.YValueSolverUnits(i, 1)
            Next
        End If
        ' FilePut without a record number writes each value after the last, so the header lands in
        ' slot order from the current file position.
        For xstreamheadercount = 1 To NumGeneralHeaderLines
            If Not ASCIIFile Then
                FilePut(OutFileNum, HeaderVals(xstreamheadercount))
            Else
                PrintLine(OutFileNum, HeaderVals(xstreamheadercount))
            End If
        Next xstreamheadercount

    End Sub


End Class
