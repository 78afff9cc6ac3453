' Writes one time step of transient solution results to an output file, reads single values or
' sampled time ranges back from it, and creates, opens and closes that file. WriteCurrentOutput
' appends each selected parameter of each component group in a fixed order as Single values,
' either as binary records or as text lines chosen by ASCIIFile. GetSingleValue locates a value
' through GetRecord and reads it back, and GetRangeValues calls it once per sampled step.
' CreateAndOpenFile writes the header, parameter order, tags, input data, descriptions and static
' area, and OpenFile reads those sections back in the same order. All methods share OutFileNum,
' FileIsOpen and FileInfoExists, and the reading and writing methods do nothing unless FileIsOpen
' is set.
Option Strict Off
Option Explicit On

Imports System.IO
Imports NationalInstruments.Analysis.Math
Imports NationalInstruments.Analysis.Dsp

Partial Friend Class TransientOutputFile

#Region "Private Data"
    'Pipe output declarations
    'Junction declarations
    'Pump declarations
    'Valve declarations
    'Heat Exchanger declarations
    'Tank declarations
    'Time Declarations
    'OptPipe sizing variable
    '#PURE FLUID DEPENDENCY
    'FluidPipeParam and FluidJctParam Declarations
    '#END PURE FLUID DEPENDENCY
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Appends one time step. Groups go out in this order: pipes, junctions, pumps, valves, heat
    ''' exchangers, tanks, pipe heat transfer, sized pipes, per-fluid pipe and junction data, then
    ''' axial points. Within each group the parameter is the outer loop and the object the inner
    ''' loop, so the block holds (selected parameters × objects) values; 3 selected pipe parameters
    ''' over 10 pipes give 30 values. LastRecord is updated at the end so it points past this step.
    ''' </summary>
    Friend Sub WriteCurrentOutput()
        '#PURE FLUID DEPENDENCY
        'Takes the current solution values and outputs them
        '#DISPLAY CHECK 6 FILE MODULE

        If Not FileIsOpen Then Exit Sub

        ' One-based buffer that is re-dimensioned to each group's object count; index 0 is never
        ' written to the file.
        Dim outValues() As Double
        Dim n As Integer
        Dim PipeIndex As Integer
        Dim CheckIsOn As Boolean
        Dim IVTag As String
        Dim PipeFlag As Boolean
        Dim FluidIndex As Integer

        ' ReDim gives indices 0 to NumPipesInFile, so the write loops below read indices 1 to
        ' NumPipesInFile.
        ReDim outValues(NumPipesInFile)
        'Pipe stuff
        For n = 1 To 196
            With ComponentData.PipeOutputParams(n)
                'Need the NumPipesInFile so always generate the data
                If PipeParamRecOrder(n) > 0 Then
                    ' These values are reset before every call, so each parameter's fetch starts
                    ' from the same inputs whatever the previous call left in them.
                    IVTag = ""
                    PipeIndex = 0
                    PipeFlag = False
                    CheckIsOn = False
                    ' Fills outValues with parameter n for every pipe in the file before any of
                    ' them is written.
                    SolveMod.GetPipeOutputVars(outValues, n, IVTag, PipeIndex, PipeFlag, CheckIsOn, -1, False)
                    ' PipeIndex is reused here as the object counter. The fetched IVTag, PipeIndex
                    ' and CheckIsOn values are not used after the call.
                    For PipeIndex = 1 To NumPipesInFile

                        If Not ASCIIFile Then
                            ' FilePut without a record number writes at the position after the
                            ' last read or write, so values land in consecutive records. In ASCII
                            ' mode each value takes its own line instead.
                            FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                        Else
                            PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                        End If
                    Next PipeIndex
                End If
            End With
        Next n
        'Jct stuff
        ReDim outValues(NumJctsInFile)
        ' Only junction parameters with a positive JctParamRecOrder are written. If NumJctsInFile
        ' is zero the inner loop writes nothing, but the fetch still runs.
        For n = 1 To 69
            With ComponentData.JctOutputParams(n)
                If JctParamRecOrder(n) > 0 Then
                    IVTag = ""
                    PipeIndex = 0
                    CheckIsOn = False
                    ' Reset of the same ByRef inputs as the pipe block. The junction object type
                    ' is passed explicitly.
                    SolveMod.GetJctOutputVars(outValues, n, IVTag, PipeIndex, CheckIsOn, -1, False, TransObjTypeEnum.TransObjTypeJunction, True)
                    For PipeIndex = 1 To NumJctsInFile

                        If Not ASCIIFile Then
                            FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                        Else
                            PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                        End If
                    Next PipeIndex
                End If
            End With
        Next n
        'Pump stuff
        If NumPumpsInFile > 0 Then
            ' The pump, valve, heat exchanger and tank blocks are skipped entirely when their
            ' count is zero, so those groups add no values to the step.
            ReDim outValues(NumPumpsInFile)
            'Does a viscous pump correction exist in any fluid index?
            Dim UseViscosityCorrection As Boolean
            ' Computed once and passed to every pump parameter fetch instead of being rechecked
            ' per parameter.
            UseViscosityCorrection = SolveMod.ViscousPumpCorrectionsExist(0)
            For n = 1 To 55
                With ComponentData.PumpSumOutputParams(n)
                    If PumpParamRecOrder(n) > 0 Then
                        ' PumpObjIndex and the pump count are handed over together, so the fetch
                        ' fills outValues from 1 to NumPumpsInFile.
                        SolveMod.GetPumpSumOutputVars(CommonNumbers.CInteger(NumPumpsInFile, False), PumpObjIndex, outValues, _
                            n, "", 0, UseViscosityCorrection, False, -1, False)
                        For PipeIndex = 1 To NumPumpsInFile

                            If Not ASCIIFile Then
                                FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                            Else
                                PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                            End If
                        Next PipeIndex
                    End If
                End With
            Next n
        End If
        'Valve stuff
        If NumValvesInFile > 0 Then
            ' Valve values follow the pump block directly, with one Single per valve for each
            ' selected valve parameter.
            ReDim outValues(NumValvesInFile)
            For n = 1 To 26
                With ComponentData.ValveSumOutputParams(n)
                    If ValveParamRecOrder(n) > 0 Then
                        SolveMod.GetValveSumOutputVars(CommonNumbers.CInteger(NumValvesInFile, False), ValveObjIndex, outValues, _
                            n, "", 0, False, -1, False)
                        For PipeIndex = 1 To NumValvesInFile

                            If Not ASCIIFile Then
                                FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                            Else
                                PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                            End If
                        Next PipeIndex
                    End If
                End With
            Next n
        End If
        'Hex stuff
        If NumHexsInFile > 0 Then
            ' Heat exchanger block, with the same layout as the valve block.
            ReDim outValues(NumHexsInFile)
            For n = 1 To 22
                With ComponentData.HexSumOutputParams(n)
                    If HexParamRecOrder(n) > 0 Then
                        SolveMod.GetHexSumOutputVars(CommonNumbers.CInteger(NumHexsInFile, False), HexObjIndex, outValues, _
                            n, "", 0, False, -1, False)
                        For PipeIndex = 1 To NumHexsInFile

                            If Not ASCIIFile Then
                                FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                            Else
                                PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                            End If
                        Next PipeIndex
                    End If
                End With
            Next n
        End If
        'Tank stuff
        If NumTanksInFile > 0 Then
            ' Tank block, with the same layout as the valve block.
            ReDim outValues(NumTanksInFile)
            For n = 1 To 16
                With ComponentData.TankSumOutputParams(n)
                    If TankParamRecOrder(n) > 0 Then     'Tank arrays are dimented to NumTanks
                        SolveMod.GetTankSumOutputVars(CommonNumbers.CInteger(NumTanksInFile, False), TankObjIndex, outValues, _
                            n, "", 0, False, -1, False)
                        For PipeIndex = 1 To NumTanksInFile

                            If Not ASCIIFile Then
                                FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                            Else
                                PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                            End If
                        Next PipeIndex
                    End If
                End With
            Next n
        End If
        'Now the PipeHT stuff (which is actually like a pipe output
        ReDim outValues(NumPipesInFile)
        ' Pipe heat-transfer parameters are indexed by pipe, which is why outValues is sized back
        ' to NumPipesInFile above.
        For n = 1 To 30
            With ComponentData.PipeHTOutputParams(n)
                If PipeHTParamRecOrder(n) > 0 Then
                    IVTag = ""
                    PipeIndex = 0
                    CheckIsOn = False
                    SolveMod.GetPipeHTOutputVars(outValues, n, IVTag, PipeIndex, CheckIsOn, False)

                    For PipeIndex = 1 To NumPipesInFile

                        If Not ASCIIFile Then
                            FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                        Else
                            PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                        End If
                    Next PipeIndex
                End If
            End With
        Next n

        ' The sized-pipe block is written only when automated sizing is in use and at least one
        ' such pipe is in the file.
        If IsAutomatedSizingUsedAny() Then
            'now the PipeOptOutput params
            If NumOptPipesInFile > 0 Then
                ReDim outValues(NumOptPipesInFile)
                For n = 1 To 19
                    With ComponentData.PipeOptOutputParams(n)
                        If OptPipeParamRecOrder(n) > 0 Then
                            SolveMod.GetPipeOptOutputVars(NumOptPipesInFile, OptPipeObjIndex, outValues, n, "", 0, _
                                False, False)
                            For PipeIndex = 1 To NumOptPipesInFile

                                If Not ASCIIFile Then
                                    FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                                Else
                                    PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                                End If
                            Next PipeIndex
                        End If
                    End With
                Next n
            End If
        End If
        '#PURE FLUID DEPENDENCY
        'FluidPipeParamsData goes here
        If NumPureFluidsInFile > 0 Then
            ' The parameter is the outer loop and the fluid the middle loop, so 2 parameters × 3
            ' fluids × 10 pipes write 60 values. Parameter 1 comes first for fluid 1 over pipes 1
            ' to 10, then parameter 1 for fluid 2, and so on.
            ReDim outValues(NumPipesInFile)
            For n = 1 To NumFluidPramsPerPipe
                For FluidIndex = 1 To NumPureFluidsInFile
                    ' FluidPipeParamID maps the loop position n to the parameter ID that the
                    ' solver fetch expects.
                    SolveMod.GetFluidPipeJctOutputVars(GlobalDeclarations.TransObjTypeEnum.TransObjTypeFluidPipeInfo, FluidPipeParamID(n), FluidIndex, 0, outValues)
                    For PipeIndex = 1 To NumPipesInFile
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                        Else
                            PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                        End If
                    Next PipeIndex
                Next FluidIndex
            Next n
            ' Same nested layout for junction fluid data, sized by NumJctsInFile.
            ReDim outValues(NumJctsInFile)
            For n = 1 To NumFluidPramsPerJct
                For FluidIndex = 1 To NumPureFluidsInFile
                    SolveMod.GetFluidPipeJctOutputVars(GlobalDeclarations.TransObjTypeEnum.TransObjTypeFluidJctInfo, FluidJctParamID(n), FluidIndex, 0, outValues)
                    For PipeIndex = 1 To NumJctsInFile
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, CType(outValues(PipeIndex), Single))
                        Else
                            PrintLine(OutFileNum, CType(outValues(PipeIndex), Single))
                        End If
                    Next PipeIndex
                Next FluidIndex
            Next n
        End If
        '#END PURE FLUID DEPENDENCY
        'Write the total number of axial points
        SOLVMOD2.UpdateTSatForAxialPoints()
        ' Long accumulator over every pipe slot up to MaxPipeIndex. Each pipe contributes
        ' NumCompSections + 1 points, so pipes with 4 and 9 sections give 5 + 10 = 15.
        Dim totalAxPoints As Long
        totalAxPoints = 0
        For PipeIndex = 1 To GlobalDeclarations.MaxPipeIndex
            'This will be zero for pipes that have not been used in the model.
            totalAxPoints = totalAxPoints + (GlobalDeclarations.PipeObj(PipeIndex).NumCompSections + 1)
        Next PipeIndex
        If Not ASCIIFile Then
            ' The total is stored as a Single like every other value in the step.
            FilePut(OutFileNum, CType(totalAxPoints, Single))
        Else
            PrintLine(OutFileNum, CType(totalAxPoints, Single))
        End If
        'This will be written for every scenario because number of pipes can change
        For PipeIndex = 1 To GlobalDeclarations.MaxPipeIndex
            If Not ASCIIFile Then
                ' The per-pipe point counts follow the total, one value per pipe slot in index
                ' order.
                FilePut(OutFileNum, CType((GlobalDeclarations.PipeObj(PipeIndex).NumCompSections + 1), Single))
            Else
                PrintLine(OutFileNum, CType((GlobalDeclarations.PipeObj(PipeIndex).NumCompSections + 1), Single))
            End If
        Next PipeIndex
        ' Holds the axial-point values of one pipe in indices 1 to NumCompSections + 1.
        Dim tempSingleArray() As Single
        Dim pipeInternalParams As PipeInternalParameters
        Dim p As Integer
        'Then write the axial-point values for each pipe
        'Just loop over the AxPointparamsEnum and write out for each enum
        For PipeIndex = 1 To GlobalDeclarations.MaxPipeIndex
            Dim PipeNumSec As Long
            PipeNumSec = GlobalDeclarations.PipeObj(PipeIndex).NumCompSections
            ' Re-dimensioned for each pipe because section counts differ between pipes.
            ReDim tempSingleArray(PipeNumSec + 1)
            ' Walks every value of PipeInternalParameters in the order Enum.GetValues returns
            ' them. Each pipe therefore writes NumAxPointParams × (sections + 1) values, and
            ' NumAxPointParams is set from the same enum in CreateAndOpenFile.
            For Each enumVal As Integer In [Enum].GetValues(GetType(PipeInternalParameters))
                pipeInternalParams = enumVal
                ' Fills tempSingleArray for this pipe and parameter, and the loop below writes its
                ' points 1 to PipeNumSec + 1.
                SOLVMOD2.GetPipeInternalVars(tempSingleArray, pipeInternalParams, "", PipeIndex, PipeNumSec, False)

                For p = 1 To (PipeNumSec + 1)

                    If Not ASCIIFile Then
                        ' The array already holds Single values, so no conversion is needed,
                        ' unlike the blocks above.
                        FilePut(OutFileNum, tempSingleArray(p))
                    Else
                        PrintLine(OutFileNum, tempSingleArray(p))
                    End If
                Next p
            Next
        Next PipeIndex
        ' Seek returns the next record number for a Random file and the byte position for a text
        ' file, marking where the next step will begin.
        LastRecord = Seek(OutFileNum) 'Next one to be written
        '#END DISPLAY CHECK 6 FILE MODULE
    End Sub
    ''' <summary>
    ''' Returns the default 0 when no file is open. An invalid object, parameter or fluid gives the
    ''' special flag value for code 3 instead of reading the file. The time step comes from
    ''' localTimeStep when it is zero or more, clamped to NumTimeSteps (500 with 300 steps reads
    ''' step 300). Otherwise the step nearest to Time is used.
    ''' </summary>
    Friend Function GetSingleValue(ByRef ObjectType As TransObjTypeEnum, ByRef ObjectIndexInFile As Integer, _
    ByRef ParamType As Integer, Optional ByRef Time As Single = 0.0F, _
    Optional ByRef localTimeStep As Integer = -1, Optional ByRef Units As String = "None", _
    Optional ByRef ReturnInBaseUnits As Boolean = True, _
    Optional ByRef ObjectFluidID As Long = 0) As Single
        '##ModelAccess
        'Given an ObjectType and Index in file, return the current value of the Paramtype, fluidID
        Const GetValue As Integer = 3
        Dim TimeStepNum As Integer
        Dim RecPtr As Long
        Dim FileValue As Single
        Dim Line As String

        If Not FileIsOpen Then Exit Function
        If Not ParameterOK(ObjectType, ObjectIndexInFile, ParamType, ObjectFluidID) Then
            ' Callers receive the flag value instead of a stored result.
            GetSingleValue = CType(GetSpecialOutputFlags(GetValue, False), Single)
            Exit Function
        End If
        TimeStepNum = localTimeStep
        ' The upper clamp runs before the negative check, so -1 falls through to the lookup by
        ' Time.
        If TimeStepNum > NumTimeSteps Then TimeStepNum = NumTimeSteps
        If TimeStepNum < 0 Then TimeStepNum = CInt(GetNearestTimeStepInFile(Time))
        ' GetRecord turns object, parameter, step and fluid into the file position read below.
        RecPtr = GetRecord(ObjectType, ObjectIndexInFile, ParamType, TimeStepNum, ObjectFluidID)
        If Not ASCIIFile Then
            ' For binary files RecPtr is a record number and one Single is read from it.
            FileGet(OutFileNum, FileValue, RecPtr)
        Else
            ' In text mode RecPtr is used as a byte position, and the whole line there is parsed
            ' as one value.
            Seek(OutFileNum, RecPtr)
            Line = LineInput(OutFileNum)
            If Not String.IsNullOrWhiteSpace(Line) Then
                ' A blank line yields 0. Any other text is converted with CType, which raises an
                ' error if the text is not numeric.
                FileValue = CType(Line, Single)
            Else
                FileValue = 0.0F
            End If
        End If
        If ReturnInBaseUnits Then
            GetSingleValue = FileValue
        Else
            ' The stored value is in base units. Otherwise it goes through ConvertValue with the
            ' requested Units.
            GetSingleValue = ConvertValue(ObjectType, FileValue, Units, "None", -1)
        End If
    End Function
    ''' <summary>
    ''' This function gets the single value for a Transient WaterHammer file
    ''' </summary>
    Friend Function GetSinglePipeTransWHValue(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, _
    ByRef nSec As Long, Optional ByRef Time As Single = 0.0F, _
    Optional ByRef localTimeStep As Long = -1, Optional ByRef Units As String = "None", _
    Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

        ' Delegates entirely to GetSinglePipeXStreamValue. Note that here ReturnInBaseUnits
        ' defaults to False, whereas GetSingleValue defaults to True.
        Dim val As Single = GetSinglePipeXStreamValue(Param, PipeTag, nSec, Time, localTimeStep, Units, ReturnInBaseUnits)
        Return val

    End Function
    ''' <summary>
    ''' Samples every Frequency-th step from StartStep to EndStep. Start 10, end 50 and Frequency 10
    ''' give (40 / 10) + 1 = 5 points at steps 10, 20, 30, 40 and 50. RangeValues and RangeX are
    ''' one-based. The method leaves all outputs untouched when the file is closed, the parameter is
    ''' invalid or the start step is after the end step.
    ''' </summary>
    Friend Sub GetRangeValues(ByRef ObjectType As TransObjTypeEnum, ByRef ObjectIndexInFile As Integer, _
    ByRef ParamType As Integer, ByRef NumPoints As Integer, ByRef RangeValues() As Single, _
    Optional ByRef timeStart As Single = 0.0F, Optional ByRef timeEnd As Single = -1.0F, _
    Optional ByRef timeStepStart As Integer = -1, Optional ByRef timeStepEnd As Integer = -1, _
    Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = True, _
    Optional ByRef ReturnXValues As Boolean = False, Optional ByRef RangeX() As Single = Nothing)
        'Fetches times and place the Paramtype values between time and time-1 in RangeValues() and the X
        'time values in RangeX()
        '##ModelAccess

        If Not FileIsOpen Then Exit Sub
        ' Range reads always use fluid ID 0.
        If Not ParameterOK(ObjectType, ObjectIndexInFile, ParamType, 0) Then Exit Sub
        Dim StartStep As Integer
        Dim EndStep As Integer
        Dim TimeStep As Integer
        Dim j As Integer
        Dim outVal As Single
        StartStep = timeStepStart
        If StartStep < 0 Then StartStep = CInt(GetNearestTimeStepInFile(timeStart))
        EndStep = timeStepEnd
        ' Only EndStep is clamped to NumTimeSteps. Both ends fall back to the nearest step for
        ' their time when negative.
        If EndStep > NumTimeSteps Then EndStep = NumTimeSteps
        If EndStep < 0 Then EndStep = CInt(GetNearestTimeStepInFile(timeEnd))
        If StartStep > EndStep Then Exit Sub
        ' NumPoints is an output, so the caller learns how many entries were filled.
        NumPoints = CommonNumbers.NearLong((EndStep - StartStep) / Frequency + 1, False)
        ReDim RangeValues(NumPoints)
        If ReturnXValues Then ReDim RangeX(NumPoints)
        For j = 1 To NumPoints
            TimeStep = (j - 1) * Frequency + StartStep
            ' X is the absolute time of the sampled step: step × DeltaTime + StartTime.
            If ReturnXValues Then RangeX(j) = (TimeStep * DeltaTime) + StartTime
            ' Each value is read in base units and converted here at most once.
            outVal = GetSingleValue(ObjectType, ObjectIndexInFile, ParamType, 0.0F, TimeStep, "None", True, 0)
            If ReturnInBaseUnits Then
                RangeValues(j) = outVal
            Else
                RangeValues(j) = ConvertValue(ObjectType, outVal, Units, "None", -1)
            End If
        Next j
    End Sub
    ''' <summary>
    ''' In EXE_Mode, errors are skipped under On Error Resume Next so that Err.Number can be tested
    ''' after FileOpen. Outside EXE_Mode, errors are not skipped. Any existing file is closed first.
    ''' The scenario's file name is always replaced with a new available name. Unless a checkpoint
    ''' is active, the old file is deleted before a new one is created.
    ''' </summary>
    Friend Sub CreateAndOpenFile()
        'Creates an output file using global data
        '##ModelAccess
        Dim Throwaway As Boolean

        If EXE_Mode Then
            On Error Resume Next
        End If

        'If it already exists, close it.
        If CommonFiles.FileExists(ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath) Then
            Throwaway = False
            ' ClearFileInfo is False here, so the info data read earlier is kept until the setup
            ' calls below overwrite it.
            CloseFile(Throwaway)
        End If

        OutFileNum = FreeFile()

        With ComponentData.ScenarioMgr.ActiveScenario

            If String.IsNullOrEmpty(.TransientOutputFileName) Then
                ' A name is assigned when the scenario has none yet.
                .TransientOutputFileName = GetAvailableTransientOutputFilename()
            Else
                If Not CheckpointIsActive Then
                    If CommonFiles.FileExists(.TransientOutputFileNameFullPath) Then
                        Kill(.TransientOutputFileNameFullPath)
                    End If
                End If
                ' Clearing the name first puts the scenario in the same state as the empty-name
                ' branch before a new name is requested.
                .TransientOutputFileName = ""
                .TransientOutputFileName = GetAvailableTransientOutputFilename()
            End If

            ' This check covers the newly chosen name, so a leftover file with that name is
            ' deleted before opening.
            If Not CheckpointIsActive Then
                If CommonFiles.FileExists(.TransientOutputFileNameFullPath) Then
                    Kill(.TransientOutputFileNameFullPath)
                End If
            End If

            If Not ASCIIFile Then
                Err.Clear()
                FileOpen(OutFileNum, .TransientOutputFileNameFullPath, OpenMode.Random,
                OpenAccess.Default, OpenShare.Default, RecordLength)
                ' Error 75 is retried once after a one-second delay. A second failure sets
                ' OUT_FILE_PERMISSIONS_ERROR and leaves without writing any header.
                If Err.Number = 75 Then  'Record locked - Happens first time sometimes, so try again
                    Common_Mod.Delay(1.0!)
                    Err.Clear()
                    FileOpen(OutFileNum, .TransientOutputFileNameFullPath, OpenMode.Random,
                    OpenAccess.Default, OpenShare.Default, RecordLength)
                    If Err.Number = 75 Then
                        SolveMod.SolverError = SolverErrorEnum.OUT_FILE_PERMISSIONS_ERROR
                        Exit Sub
                    End If
                End If
                If EXE_Mode Then
                    ' Error skipping ends here on the binary path. On the ASCII path it stays
                    ' active for the remaining setup.
                    On Error GoTo 0
                End If
            Else
                FileOpen(OutFileNum, .TransientOutputFileNameFullPath, OpenMode.Output, _
                OpenAccess.Default, OpenShare.Default)
            End If
        End With
        ' Because the version is set to 16 just here, the check below always takes the
        ' SetupAndWriteInputData branch in this method.
        FileVersion = 16
        ScenarioIndexForFile = ComponentData.ScenarioMgr.CurrentNumber
        NumAxPointParams = [Enum].GetValues(GetType(PipeInternalParameters)).Length 'Number of axPoint parameters
        OverallTotalAxPointRecs = 0
        ' These calls write the file's sections one after another, so their order is the file
        ' layout that OpenFile reads back.
        SetupOutputOrder()
        SetupAndWriteHeaderInfo()
        WriteOutputParamOrder()
        SetupAndWriteObjectTagsAndIDs()

        If Not FileVersion < 11 Then
            SetupAndWriteInputData()
        Else
            StartingTransWHDescRecord = StartingPipeInputRecord
        End If

        ' The description section depends on the originating application. Without one, the static
        ' area starts where the description would have begun.
        If OrigFileAppNum = appNumbers.appNumberImpulse Then
            SetupAndWriteTransWHDesc()
        ElseIf OrigFileAppNum = appNumbers.appNumberXStream Then
            SetupAndWriteXStreamDesc()
        Else
            StartingStaticRecord = StartingTransWHDescRecord
        End If

        'Write the static area
        'Has to come after the TransWH Description is written
        'Because the leakage values for each multi-orifice are written after each description
        WriteStaticArea()
        ' The flags are set only after every section is written, so the FileIsOpen guards
        ' elsewhere see a complete header.
        FileInfoExists = True
        FileIsOpen = True
    End Sub
    ''' <summary>
    ''' Returns at once if the file for the requested scenario is already open, with an index below
    ''' 1 meaning the current scenario. Otherwise it closes the current file and reopens the
    ''' scenario's file shared: Random for binary, Input for text. It then reads the sections in the
    ''' order CreateAndOpenFile wrote them. A missing file, an unreadable header or an incomplete
    ''' file leaves FileIsOpen False.
    ''' </summary>
    Friend Sub OpenFile(Optional ByRef SteadyRun As Boolean = False, Optional ByRef ScenarioIndex As Integer = -1, Optional ByRef ClearAndRereadFileInfo As Boolean = False, Optional IgnoreFileCompleteCheck As Boolean = False)
        'If scenario is consistent with the open file, just update the bottom scen data.
        'If scenario is different, make sure that way is open, get info
        'Then update the bottom scen data 
        '##ModelAccess
        If FileIsOpen AndAlso ScenarioIndexForFile = If(ScenarioIndex < 1, ComponentData.ScenarioMgr.CurrentNumber, ScenarioIndex) Then Exit Sub
        CloseFile(ClearAndRereadFileInfo)

        Dim n As Integer
        If ScenarioIndex < 1 Then
            n = ComponentData.ScenarioMgr.CurrentNumber
        Else
            n = ScenarioIndex
        End If
        ' A fresh file number is taken even when the file turns out not to exist, and CloseFile
        ' above has already reset it.
        OutFileNum = FreeFile()

        With ComponentData.ScenarioMgr.Scenario(n)
            If Not CommonFiles.FileExists(.TransientOutputFileNameFullPath) Then
                FileIsOpen = False
            Else
                If Not ASCIIFile Then
                    FileOpen(OutFileNum, .TransientOutputFileNameFullPath, OpenMode.Random, _
                    OpenAccess.Default, OpenShare.Shared, RecordLength)
                Else
                    FileOpen(OutFileNum, .TransientOutputFileNameFullPath, OpenMode.Input, _
                    OpenAccess.Default, OpenShare.Shared)
                End If
                ScenarioIndexForFile = n

                ' ReadHeaderInfo returning False sends control to the branch that closes the file
                ' and marks the info as missing.
                If ReadHeaderInfo Then
                    ReadOutputParamOrder()
                    ReadObjectTagsAndIDs()

                    ' Files older than version 11 store no input data, so it is taken from the
                    ' scenario. The description area then starts where pipe input would have.
                    If FileVersion >= 11 Then
                        ReadInputData()
                    Else
                        GetInputDataFromScenario()
                        StartingTransWHDescRecord = StartingPipeInputRecord
                    End If

                    If OrigFileAppNum = appNumbers.appNumberImpulse Then
                        ReadTransWHDesc()
                    ElseIf OrigFileAppNum = appNumbers.appNumberXStream Then
                        ReadXStreamDesc()
                    Else
                        StartingStaticRecord = StartingTransWHDescRecord
                    End If

                    ' Record pointers are set up only after all section sizes are known from the
                    ' reads above.
                    SetupStartingRecPointers()
                    ReadForceSetInfo(True)
                    'Now need to check if file is complete or not.
                    'Do this by reading all time steps - Should detect any problems
                    If Not IgnoreFileCompleteCheck Then
                        ' Unless the check is skipped, an incomplete file is closed and deleted,
                        ' and both flags are cleared.
                        If Not IsFileComplete() Then
                            CloseAndDeleteFile()
                            FileInfoExists = False
                            FileIsOpen = False
                            Exit Sub
                        End If
                    End If
                    FileInfoExists = True
                    FileIsOpen = True
                Else
                    ' Closes again using the caller's ClearAndRereadFileInfo choice before marking
                    ' the file as absent.
                    CloseFile(ClearAndRereadFileInfo)
                    FileInfoExists = False
                    FileIsOpen = False
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' OutFileNum 0 means no file is held, since FreeFile only returns numbers from 1 upward. Info
    ''' data is cleared only on request, so a later reopen can reuse it.
    ''' </summary>
    Friend Sub CloseFile(Optional ByRef ClearFileInfo As Boolean = False)
        'Closes the output file if it's open
        '##ModelAccess
        If OutFileNum > 0 Then FileClose(OutFileNum)
        OutFileNum = 0
        FileIsOpen = False
        If ClearFileInfo Then ClearFileInfoData()
    End Sub

#End Region
End Class
