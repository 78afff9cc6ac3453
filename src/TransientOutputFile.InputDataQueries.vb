Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Text

Partial Friend Class TransientOutputFile
    ' this file contains high level functions and associated data items for getting data from the transient output file
    '  - pipe/jct input data
    '  - XY Profile and Time Plot data
    '  - Max/Min Design Values
    '**************************   Data Items for Pipe, Jct Input Data  ***********************************
    ' when the File Version is 9 or higher, these input data items may be from the scenario in solve or in results
    ' executables , depending on what RunInputAvailable was set to

    '**************************   Data Items for XY Profile and Time Plots  ***********************************

    '***********************************specific to pipe computed sections

    '****************************  Data Items for Max/Min Design Values **********************************

    '****************************  Data Items for Run Completion Status  **********************************

    Private Sub GetInputDataFromScenario()

        'get the input data needed for this file from the scenario chosen for Solve

        Dim JctIndex, PipeIndex As Integer
        Dim SpecAuxSingle As Single

        'set up the tables for pipes - there are two tables just like for the Solver Data object
        'one for transient-related data pipe by pipe
        'and separately compiled complete set linking pipe to index in the transient data table


        ReDim PipeInputRec(NumPipesInFile)
        PipeZSecCalculaded = False
        PipeInputData = New List(Of PipeInputStruct)
        Dim PipeInputFirstItem As New PipeInputStruct
        ' Slot 0 is an empty placeholder so that file pipe index i (1 to NumPipesInFile) is also
        ' the list position of that pipe's data. Index 0 returns zeros from the getters.
        PipeInputData.Add(PipeInputFirstItem) 'add an empty first element becuase of some array positions covered by indices from outside world
        PipeLenElev = New Dictionary(Of String, System.Tuple(Of Single, Single))
        Dim i As Integer
        Dim NextRecPointer As Long = 0
        For i = 1 To NumPipesInFile
            ' Record offset of this pipe's input block. Each pipe takes 10 fixed records plus 2
            ' per length segment, so a pipe with 3 segments uses 16 records and the next pipe
            ' starts 16 records later.
            PipeInputRec(i) = StartingPipeInputRecord + NextRecPointer
            Dim thisPipeTransInputData As New PipeInputStruct
            Dim strkey As String
            Dim ElevAtEnd, LenAtEnd As Single
            thisPipeTransInputData = New PipeInputStruct

            thisPipeTransInputData.PipeTag = PipeIndexTable(i)
            PipeIndex = PipeIndexFromTag(thisPipeTransInputData.PipeTag)
            With PipeObj(PipeIndex)
                thisPipeTransInputData.Rho = .rho
                thisPipeTransInputData.Area = .Area(diaChangeEnum.diaSolverReduced)
                thisPipeTransInputData.HtoP = .HToP
                thisPipeTransInputData.UpJctTag = .UpstreamJctLabel
                thisPipeTransInputData.DownJctTag = .DownstreamJctLabel
                thisPipeTransInputData.LenTotFeet = .LengthTotalFeet
                thisPipeTransInputData.NumLenSegs = .NumLengthSegments
                thisPipeTransInputData.BeginElevFeet = .BeginElevFeet
                thisPipeTransInputData.AP = 0 ' changed in solve data setup if needed
                thisPipeTransInputData.VP = 0 '"" ""
                ' These 10 records must stay in step with the fixed pipe fields in the file;
                ' changing the count shifts every later pipe and junction offset.
                NextRecPointer += 10
                For j = 1 To thisPipeTransInputData.NumLenSegs
                    LenAtEnd = .LengthSegmentLengthFeet(j)
                    ElevAtEnd = .LengthSegmentEndElevFeet(j)
                    Dim newPipeLenElevDat As System.Tuple(Of Single, Single)
                    newPipeLenElevDat = System.Tuple.Create(Of Single, Single)(LenAtEnd, ElevAtEnd)
                    strkey = thisPipeTransInputData.PipeTag & ":" & j
                    ' Key is "tag:segment", for example "12:3" for segment 3 of pipe tag 12.
                    ' Dictionary.Add throws if two file pipes share a tag, and the lookups below
                    ' depend on this exact key format.
                    PipeLenElev.Add(key:=strkey, value:=newPipeLenElevDat)
                    ' One length record and one elevation record per segment.
                    NextRecPointer += 2
                Next j
                ' The end elevation is the end elevation of the last length segment, which is also
                ' what a negative SegNum returns from GetPipeInputValue.
                thisPipeTransInputData.EndElevFeet = ElevAtEnd

                PipeInputData.Add(thisPipeTransInputData)
            End With
        Next i

        ReDim JctInputRec(NumJctsInFile)
        JctInputData = New List(Of JctInputStruct)
        Dim JctInputFirstItem As New JctInputStruct
        JctInputData.Add(JctInputFirstItem)
        For i = 1 To NumJctsInFile
            ' Junction blocks continue straight after the last pipe block, so this offset depends
            ' on every pipe's segment count.
            JctInputRec(i) = StartingPipeInputRecord + NextRecPointer
            Dim thisJctTransInputData As New JctInputStruct
            thisJctTransInputData = New JctInputStruct

            thisJctTransInputData.JctTag = JctIndexTable(i)
            JctIndex = JctIndexFromTag(thisJctTransInputData.JctTag)
            With JctObj(JctIndex)
                thisJctTransInputData.JctType = .JctType
                thisJctTransInputData.UpElev = .JctElevation(1)
                thisJctTransInputData.DownElev = .JctElevation(2)
                thisJctTransInputData.Rho = 0 ' default to zero
                thisJctTransInputData.SpecCond = .SpecialCondition
                thisJctTransInputData.IsExitType = Is_Exit_Type(JctIndex) 'convert from boolean to integer
                thisJctTransInputData.JctSpecByteFlag = 0 'not used, needed for socket
                thisJctTransInputData.NumPipes = .NumberOfPipes
                ' Each junction takes 8 fixed records, then 1 per connected pipe, then its
                ' type-specific count below.
                NextRecPointer += 8

                'local string builder instance 
                Dim thisJctsPipeTagList As New StringBuilder

                For j = 1 To thisJctTransInputData.NumPipes
                    If j = 1 Then
                        ' Pipes are joined with ":" in connection order. GetJctUpOrDownPipeTag
                        ' treats the first entry as location 1 and the second as location 2.
                        thisJctsPipeTagList.Append(.PipeNumber(j).ToString)
                    Else
                        thisJctsPipeTagList.Append(":").Append(.PipeNumber(j).ToString)
                    End If

                    NextRecPointer += 1
                Next

                thisJctTransInputData.PipeTagList = thisJctsPipeTagList.ToString

                'additional data for some junction types - use the existing pointers to address this unload
                Dim SpecDataThisJct As New StringBuilder
                ' The number of ":"-separated values added here and the NextRecPointer increment
                ' for each type must match the new-file counts in GetNumJctSpecInputItems. For a
                ' pump that is 9: rated speed, exit pressure, flow type, AOR high, AOR low, POR
                ' upper, POR lower, pump type and transient model.
                Select Case .JctType
                    Case JunctionTypeEnum.PUMP
                        'pump speed - first item
                        SpecDataThisJct.Append(.JPump.RatedSpeed.ToString)
                        If Is_Exit_Type(JctIndex) Then
                            SpecAuxSingle = ConvertExitValueToPressure(JctIndex, CType(.JPump.SubmergedPumpSurfaceType, GlobalDeclarations.PressureTypeEnum),
                                            .JPump.SubmergedPumpPressure, .JPump.SubmergedPumpPressureUnits, 1)
                            SpecDataThisJct.Append(":").Append(SpecAuxSingle.ToString)
                        Else
                            SpecAuxSingle = 0
                            SpecDataThisJct.Append(":").Append(SpecAuxSingle.ToString)
                        End If
                        Dim PumpConfigData As PumpConfig
                        PumpConfigData = .JPump.PumpConfig(.JPump.CurrentConfig)
                        SpecDataThisJct.Append(":").Append(JctObj(JctIndex).JPump.FlowType.ToString)
                        If UnitsExist(PumpConfigData.AORFlowUnits) Then
                            If JctObj(JctIndex).JPump.FlowType = 0 Then
                                SpecAuxSingle = PumpConfigData.AORHighFlowFullSpeed * Convert_To_CFS(PumpConfigData.AORFlowUnits)
                            Else
                                SpecAuxSingle = PumpConfigData.AORHighFlowFullSpeed * Convert_To_lbm_s(PumpConfigData.AORFlowUnits, -1, -1)
                            End If
                        Else
                            SpecAuxSingle = CType(GetSpecialOutputFlags(3, False), Single)
                        End If
                        SpecDataThisJct.Append(":").Append(SpecAuxSingle.ToString)
                        If UnitsExist(PumpConfigData.AORFlowUnits) Then
                            If JctObj(JctIndex).JPump.FlowType = 0 Then
                                SpecAuxSingle = PumpConfigData.AORLowFlowFullSpeed * Convert_To_CFS(PumpConfigData.AORFlowUnits)
                            Else
                                SpecAuxSingle = PumpConfigData.AORLowFlowFullSpeed * Convert_To_lbm_s(PumpConfigData.AORFlowUnits, -1, -1)
                            End If
                        Else
                            SpecAuxSingle = CType(GetSpecialOutputFlags(3, False), Single)
                        End If
                        SpecDataThisJct.Append(":").Append(SpecAuxSingle.ToString)
                        SpecDataThisJct.Append(":").Append(PumpConfigData.PORUpper.ToString)
                        SpecDataThisJct.Append(":").Append(PumpConfigData.PORLower.ToString)

                        SpecDataThisJct.Append(":").Append(.JPump.PumpType.ToString)
                        SpecDataThisJct.Append(":").Append(.JPump.TransientModel.ToString)
                        PumpConfigData = Nothing
                        ' Nine pump values, matching the nine fields appended above.
                        NextRecPointer += 9
                    Case JunctionTypeEnum.RELIEF_VALVE
                        SpecDataThisJct.Append(.JReliefValve.BackPressureSolver.ToString)
                        SpecDataThisJct.Append(":").Append(.JReliefValve.ValveType.ToString)
                        NextRecPointer += 2
                    Case JunctionTypeEnum.SPRAY
                        SpecAuxSingle = ConvertExitValueToPressure(JctIndex, CType(.JSpray.ExitPressureType, GlobalDeclarations.PressureTypeEnum),
                                        .JSpray.ExitPressure, .JSpray.ExitPressureUnits, 2) 'value is in PSI
                        SpecDataThisJct.Append(SpecAuxSingle.ToString)
                        NextRecPointer += 1
                    Case JunctionTypeEnum.TANK
                        SpecDataThisJct.Append(.JTank.BottomTankElevationFt.ToString)
                        NextRecPointer += 1
                    Case JunctionTypeEnum.VALVE
                        If Is_Exit_Type(JctIndex) Then
                            SpecAuxSingle = ConvertExitValueToPressure(JctIndex, CType(.JValve.BackPressureType, GlobalDeclarations.PressureTypeEnum),
                                            .JValve.BackPressure, .JValve.BackPressureUnits, 2)
                            SpecDataThisJct.Append(SpecAuxSingle.ToString)
                        Else
                            SpecAuxSingle = 0
                            SpecDataThisJct.Append(SpecAuxSingle.ToString)
                        End If
                        NextRecPointer += 1
                    Case Else
                        'do not expect that any other junction types would be hit here
                        'except GAS_ACCUMULATOR, SURGE_TANK, and ORIFICE
                End Select
                ' Stored as one ":"-separated string. GetJctSpecInputData splits it and reads it
                ' with a 1-based item index.
                thisJctTransInputData.JctSpecData = SpecDataThisJct.ToString
                JctInputData.Add(thisJctTransInputData)
            End With
        Next i

    End Sub

    ''' <summary>
    ''' The transient data starts right after the static block. For example, 5 pipes with 4 static
    ''' params and 3 junctions with 2 give 26 records after StartingStaticRecord. The offsets below
    ''' are cumulative, so each depends on all earlier ones and must be computed in this order.
    ''' </summary>
    Private Sub SetupStartingRecPointers()

        'base version of this code is derived from setupstartingrecpointers procedure of Solver Data Obtain
        'includes adjustments so that the StartingXX pointers reflect the actual record positions in this output file

        StartingTransRecord = StartingStaticRecord + (NumPipesInFile * NumParamsPerPipeStatic + NumJctsInFile * NumParamsPerJctStatic)

        ' Runs before the offsets that add OverallTotalAxPointRecs.
        If NumAxPointParams > 0 Then
            BuildAxPointsStartingTable()
        End If

        'if it is either Impulse or xstream and Time Plot/Flag = 3
        If (OrigFileAppNum = appNumbers.appNumberImpulse Or OrigFileAppNum = appNumbers.appNumberXStream) And XTSFlag = 3 Then

            'long file offsets associated with Full Moc data
            StartingTransWHRecord = StartingTransRecord + NumPointsPerCalculationStep
            ' The first calculation step is followed by the axial point records, and only after
            ' that does the WH data begin.
            StartingTransWHRecord += OverallTotalAxPointRecs

            ' when frequency comes in play, the # of records for FM will still be # of pipe calculations OR axial points
            ' the number of trans times that the output file captures is an issue for dealing with the LL dates
            'special case for WH Summary data that does not capture all times.
            'use the int function to get the index for the last time step captured
            'and add 1 because we start at 0
            StartingWHSummaryRecord = StartingTransWHRecord + (Int(NumTimeSteps / Frequency) + 1) * NumPointsPerTransWHStep
            StartingDesignAlertRecord = StartingWHSummaryRecord + (TotalPipeWHSumRecords) ' includes validation allowance
            StartingForceSetMaxMinRecord = StartingDesignAlertRecord + TotalNumDARecords
            StartingCostReportRecord = StartingForceSetMaxMinRecord + NumForceSets * NumParmsPerForceSet
            ' In this layout the run-complete data begins where the cost report section starts.
            StartingRunCompleteRecord = StartingCostReportRecord
        Else
            'print values for FM - all non-zero timed data written only at the very end of the run
            If NumTimeSteps > 0 Then
                ' Same captured-step count as above: Int(NumTimeSteps / Frequency) + 1 steps of
                ' NumPointsPerCalculationStep records each.
                StartingTransWHRecord = StartingTransRecord + (Int(NumTimeSteps / Frequency) + 1) * NumPointsPerCalculationStep
                StartingTransWHRecord += OverallTotalAxPointRecs 'more related to Impulse Axpoint data
            Else
                ' With no time steps, only the single initial step is reserved and no division by
                ' Frequency occurs.
                StartingTransWHRecord = StartingTransRecord + NumPointsPerCalculationStep
                StartingTransWHRecord += OverallTotalAxPointRecs
            End If
            'pointers to data in-file for data written only at the end of the run
            StartingWHSummaryRecord = StartingTransWHRecord
            ' These sections have zero length in this layout, so they all share one start record.
            StartingDesignAlertRecord = StartingWHSummaryRecord
            StartingForceSetMaxMinRecord = StartingDesignAlertRecord
            StartingCostReportRecord = StartingForceSetMaxMinRecord
            ' Run-complete data follows the cost report records. The pipe cost report count
            ' appears twice in this sum, and the reader relies on this exact total.
            StartingRunCompleteRecord = StartingCostReportRecord + (NumPipesInFile * NumParamsPerPipeCostReport +
                                                    NumJctsInFile * NumParamsPerJctCostReport + NumPipesInFile * NumParamsPerPipeCostReport)

        End If

    End Sub

    Friend Function GetJctInputValue(ByVal FileJctIndex As Integer, ByVal JctParam As JctInputDataEnum) As Single
        'return the value of the specified parameter if it exists
        'else return 0

        Try
            ' Any failure, such as an index outside the list, is swallowed and the function
            ' returns 0. A return of 0 cannot be told apart from a stored zero.
            Select Case JctParam
                Case JctInputDataEnum.jctinputTag
                    GetJctInputValue = JctInputData(FileJctIndex).JctTag
                Case JctInputDataEnum.jctinputJctType
                    GetJctInputValue = JctInputData(FileJctIndex).JctType
                Case JctInputDataEnum.jctinputUpElev
                    GetJctInputValue = JctInputData(FileJctIndex).UpElev
                Case JctInputDataEnum.jctinputDownElev
                    GetJctInputValue = JctInputData(FileJctIndex).DownElev
                Case JctInputDataEnum.jctinputRho
                    GetJctInputValue = JctInputData(FileJctIndex).Rho
                Case JctInputDataEnum.jctinputSpecCond
                    GetJctInputValue = JctInputData(FileJctIndex).SpecCond
                Case JctInputDataEnum.jctinputIsExitType
                    GetJctInputValue = JctInputData(FileJctIndex).IsExitType
            End Select
        Catch ex As Exception
            'do nothing
        End Try
    End Function

    Friend Function GetPipeInputValue(ByVal FilePipeIndex As Integer, ByVal PipeParam As PipeInputDataEnum, Optional SegNum As Long = 0) As Single
        'return the value of the specified parameter if it exists
        'else return 0

        Try
            ' Tags are returned as Single, which holds whole numbers exactly only up to
            ' 16,777,216.
            Select Case PipeParam
                Case PipeInputDataEnum.pipeinputTag
                    GetPipeInputValue = PipeInputData(FilePipeIndex).PipeTag
                Case PipeInputDataEnum.pipeinputRho
                    GetPipeInputValue = PipeInputData(FilePipeIndex).Rho
                Case PipeInputDataEnum.pipeinputArea
                    GetPipeInputValue = PipeInputData(FilePipeIndex).Area
                Case PipeInputDataEnum.pipeinputHtoP
                    GetPipeInputValue = PipeInputData(FilePipeIndex).HtoP
                Case PipeInputDataEnum.pipeinputUpJctTag
                    GetPipeInputValue = PipeInputData(FilePipeIndex).UpJctTag
                Case PipeInputDataEnum.pipeinputDownJctTag
                    GetPipeInputValue = PipeInputData(FilePipeIndex).DownJctTag
                Case PipeInputDataEnum.pipeinputLenTotFeet
                    GetPipeInputValue = PipeInputData(FilePipeIndex).LenTotFeet
                Case PipeInputDataEnum.pipeinputNumLenSegs
                    GetPipeInputValue = PipeInputData(FilePipeIndex).NumLenSegs
                Case PipeInputDataEnum.pipeinputBeginElevFeet
                    GetPipeInputValue = PipeInputData(FilePipeIndex).BeginElevFeet
                Case PipeInputDataEnum.pipeinputAP
                    GetPipeInputValue = PipeInputData(FilePipeIndex).AP
                Case PipeInputDataEnum.pipeinputVapPres
                    GetPipeInputValue = PipeInputData(FilePipeIndex).VP
                Case PipeInputDataEnum.pipeinputEndElevFeet
                    GetPipeInputValue = PipeInputData(FilePipeIndex).EndElevFeet
                Case PipeInputDataEnum.pipeinputSegLens
                    ' SegNum > 0 gives that segment's length, or 0 if the segment does not exist.
                    ' SegNum <= 0 gives the whole pipe length.
                    If SegNum > 0 Then
                        Dim strkey As String
                        strkey = PipeInputData(FilePipeIndex).PipeTag & ":" & SegNum
                        If PipeLenElev.ContainsKey(key:=strkey) Then
                            GetPipeInputValue = PipeLenElev(strkey).Item1
                        Else
                            Return 0
                        End If
                    Else
                        Return PipeInputData(FilePipeIndex).LenTotFeet 'length of all pipe segments
                    End If
                Case PipeInputDataEnum.pipeinputSegElevs
                    ' SegNum > 0 gives the end elevation of that segment, 0 gives the begin
                    ' elevation, and a negative value gives the end elevation of the last segment.
                    If SegNum > 0 Then
                        Dim strkey As String
                        strkey = PipeInputData(FilePipeIndex).PipeTag & ":" & SegNum
                        If PipeLenElev.ContainsKey(key:=strkey) Then
                            GetPipeInputValue = PipeLenElev(strkey).Item2
                        Else
                            Return 0
                        End If
                    ElseIf SegNum = 0 Then
                        Return PipeInputData(FilePipeIndex).BeginElevFeet 'elevation at the beginning of the pipe
                    Else
                        Dim strkey As String
                        strkey = PipeInputData(FilePipeIndex).PipeTag & ":" & PipeInputData(FilePipeIndex).NumLenSegs
                        If PipeLenElev.ContainsKey(key:=strkey) Then
                            GetPipeInputValue = PipeLenElev(strkey).Item2
                        Else
                            Return 0
                        End If
                    End If

            End Select
        Catch ex As Exception
            'do nothing
        End Try
    End Function

    Friend Function GetPipeCumLengthToSeg(ByVal FilePipeIndex As Integer, SegNum As Long) As Single
        'need total length on a pipe to a specified segment identifed by the LEFT segment length
        ' segNum 0 or less returns the total length of the pipe
        ' segNum = total num Seg = total length
        Dim CumLength As Single = 0.0
        ' Adds segments 1 to SegNum. Segments that do not exist add nothing, so a SegNum past the
        ' last segment gives the sum of all of them. With segments of 100, 50 and 25 ft, SegNum 2
        ' gives 150.
        If SegNum > 0 Then
            For i As Long = 1 To SegNum
                Dim strkey As String
                strkey = PipeInputData(FilePipeIndex).PipeTag & ":" & i
                If PipeLenElev.ContainsKey(key:=strkey) Then
                    CumLength += PipeLenElev(strkey).Item1
                End If
            Next

            Return CumLength
        Else
            Return PipeInputData(FilePipeIndex).LenTotFeet 'length of all pipe segments
        End If
    End Function

    ''' <summary>
    ''' Builds a list of PipeNumComputeSec(i) + 1 elevations for each pipe, for sections 0 to N.
    ''' PipeNumComputeSec must be filled before the first call. The result is cached until
    ''' GetInputDataFromScenario resets the flag.
    ''' </summary>
    Private Sub SetUpPipeZSec()
        'CDATA at least - maybe for ImpulseLIte and Impulse - XDATA and the size limit prevent creating a table of a couple of million 
        'values of Single - the y val for all secs of all pipes
        'so - we do the calcs on the fly.

        If PipeZSecCalculaded Then Exit Sub

        'for each (pipenumber, secindex), store the elev

        Dim LenBelow, LenAbove, ElevBelow, ElevAbove, StationLen, BegElev, endelev As Single
        Dim SegIndex As Integer
        Dim j As Integer

        PipeZSecDict = New Dictionary(Of Integer, List(Of Single)) 'store the elevations
        'one list of elevations at each section for every pipe
        For i As Integer = 1 To NumPipesInFile
            Dim Zlist As List(Of Single)
            Zlist = New List(Of Single) 'store the elevatiosn

            BegElev = GetPipeInputValue(i, PipeInputDataEnum.pipeinputBeginElevFeet)
            endelev = GetPipeInputValue(i, PipeInputDataEnum.pipeinputEndElevFeet)
            ElevBelow = BegElev
            ElevAbove = BegElev
            LenBelow = 0
            LenAbove = 0
            SegIndex = 0
            StationLen = 0

            For j = 0 To PipeNumComputeSec(i)

                ' Both end sections take the stored end elevations exactly, with no interpolation.
                If j = 0 Then
                    Zlist.Add(BegElev)
                ElseIf j = PipeNumComputeSec(i) Then
                    Zlist.Add(endelev)
                ElseIf GetPipeInputValue(i, PipeInputDataEnum.pipeinputNumLenSegs) = 1 Then
                    ' A pipe with a single segment is a straight line, so section j is placed at
                    ' fraction j/N between the begin and end elevations.
                    If BegElev = endelev Then
                        Zlist.Add(BegElev)
                    Else
                        Zlist.Add(Interpolate_Y(j, 0, PipeNumComputeSec(i), BegElev, endelev))
                    End If


                Else
                    'continue working down the length of the pipe computing the position relative to the pipe pos/elev table

                    StationLen = GetPipeInputValue(i, PipeInputDataEnum.pipeinputLenTotFeet) * j / PipeNumComputeSec(i)

                    ' Sections are visited in increasing station order, so the segment walk
                    ' continues from where the previous section left off instead of starting
                    ' again. For example, with a 300 ft pipe and N = 3, section 1 sits at station
                    ' 100 ft.
                    While StationLen > LenAbove
                        SegIndex += 1
                        LenBelow = LenAbove
                        LenAbove += GetPipeInputValue(i, PipeInputDataEnum.pipeinputSegLens, SegIndex)
                        ElevBelow = ElevAbove
                        ElevAbove = GetPipeInputValue(i, PipeInputDataEnum.pipeinputSegElevs, SegIndex)
                    End While

                    Zlist.Add(Interpolate_Y(StationLen, LenBelow, LenAbove, ElevBelow, ElevAbove))

                End If
            Next j
            ' Keyed by file pipe index, matching the index used by GetPipeZSecElev.
            PipeZSecDict.Add(key:=i, value:=Zlist)
        Next i

        PipeZSecCalculaded = True

    End Sub

    Friend Function GetZSecForAllPipes() As Dictionary(Of Integer, List(Of Single))
        'get a table of all pipes
        If PipeZSecCalculaded = False Then Call SetUpPipeZSec()
        Return PipeZSecDict
    End Function

    Friend Function GetPipeZSecElev(ByVal FilePipeIndex As Integer, ByVal SecNum As Integer) As Single
        'this may be somewhat important for some applications - Impulse for example . . .

        If PipeZSecCalculaded = False Then Call SetUpPipeZSec()
        If PipeZSecDict.ContainsKey(key:=FilePipeIndex) Then
            ' An out-of-range section or pipe returns 0, which cannot be told apart from a real
            ' elevation of 0.
            If SecNum >= 0 And SecNum < PipeZSecDict(key:=FilePipeIndex).Count Then
                Return PipeZSecDict(key:=FilePipeIndex)(SecNum)
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function

    Private Function GetLiquidElevation(ByVal FilePipeIndex As Integer, ByVal LiquidMass As Single, ByVal LiquidMassWhenFull As Single) As Single
        'return the elevation that a fixed density liquid column will be positioned at, given a total mass and mass when full(at this elevation and temperature)
        Dim PipeFullPercent As Single
        ' Single division does not throw. A zero full mass gives Infinity, which is handled as
        ' full, or NaN if the mass is also zero.
        PipeFullPercent = 100.0F * LiquidMass / LiquidMassWhenFull

        'here we return the elevation from interpolation on the percent full

        Dim UpStreamElev, DownStreamElev As Single
        UpStreamElev = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputBeginElevFeet)
        DownStreamElev = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputEndElevFeet)

        ' Above 99.9 percent the level is taken as the higher end of the pipe.
        If PipeFullPercent > 99.9 Then
            If UpStreamElev > DownStreamElev Then
                Return UpStreamElev
            Else
                Return DownStreamElev
            End If
        Else
            ' 0 percent maps to the lower end and 100 percent to the higher end, so with ends at
            ' 10 ft and 30 ft, 25 percent lies a quarter of the way up from 10 ft.
            If UpStreamElev > DownStreamElev Then
                Return Interpolate_Y(PipeFullPercent, 0.0, 100.0, DownStreamElev, UpStreamElev)
            Else
                Return Interpolate_Y(PipeFullPercent, 0.0, 100.0, UpStreamElev, DownStreamElev)
            End If
        End If
    End Function

    Private Function GetNearestStationForLiquidLevel(ByVal FilePipeIndex As Integer, ByVal LiquidMass As Single, ByVal LiquidMassWhenFull As Single) As Single
        'use this to identify a location to which the length for the liquid should be added.
        Dim UpStreamElev, DownStreamElev As Single
        Dim PipeFullPercent As Single
        PipeFullPercent = 100.0F * LiquidMass / LiquidMassWhenFull 'as number, e.g. 33.333
        Dim SegIndex As Long
        Dim RawSegIndex As Single

        UpStreamElev = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputBeginElevFeet)
        DownStreamElev = GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputEndElevFeet)

        ' Stations are section numbers 0 to N counted from the upstream end. A full pipe maps to
        ' the higher end and an empty one to the lower end.
        If PipeFullPercent > 99.9 Then

            If UpStreamElev > DownStreamElev Then
                Return 0
            Else
                Return PipeNumComputeSec(FilePipeIndex)
            End If

        ElseIf PipeFullPercent < 0.1 Then
            If UpStreamElev > DownStreamElev Then
                'the highest point on the pipe is the pipe number of computed sections
                Return PipeNumComputeSec(FilePipeIndex)
            Else
                Return 0
            End If
        Else
            RawSegIndex = (PipeFullPercent / 100) * PipeNumComputeSec(FilePipeIndex)

            ' If the rounded station is 3 with 10 sections and the upstream end is higher, the
            ' value returned below is 10 - 3 = 7, because the count runs from the lower end.
            SegIndex = CommonNumbers.NearLong(RawSegIndex, True)
            ' Station 0 is raised to 1, so a partly filled pipe never returns the lower end
            ' itself.
            If SegIndex = 0 Then
                SegIndex = 1 'add vapor to the first segment (not the segment before the first segment)
            End If
            If UpStreamElev > DownStreamElev Then
                'segments are counted from the top of the pipe, so the count has to adjust
                Return PipeNumComputeSec(FilePipeIndex) - SegIndex
            Else
                Return SegIndex
            End If
        End If

    End Function

    Private Function GetJctUpOrDownPipeTag(ByVal FileJctIndex As Integer, ByVal Location As Integer) As Integer
        ' Get the upstream pipe index at the junction for the input Junction object tag.
        ' Return 0 if the specified index is not valid.
        Dim tempJctPipeTags() As String = JctInputData(FileJctIndex).PipeTagList.Split(":"c)
        ' Location 1 is the first pipe in the junction's list and location 2 is the second. Any
        ' other location, or a list too short, returns 0.
        If Location = 1 And tempJctPipeTags.GetUpperBound(0) >= 0 Then
            Return CInt(tempJctPipeTags(0)) '
        ElseIf Location = 2 And tempJctPipeTags.GetUpperBound(0) >= 1 Then
            Return CInt(tempJctPipeTags(1)) '
        Else
            Return 0
        End If
    End Function

    Private Function GetNumJctSpecInputItems(ByVal JctType As JunctionTypeEnum) As Integer
        'return the number of Jct type specific items
        If FileVersion = 11 Then ' old file types
            ' File version 11 uses the old per-type counts. Every other version uses the new
            ' counts, which must match the values written in GetInputDataFromScenario.
            Select Case JctType
                Case JunctionTypeEnum.PUMP
                    Return 2
                Case JunctionTypeEnum.SURGE_TANK
                    Return 1
                Case JunctionTypeEnum.WEIR
                    Return 2
                Case JunctionTypeEnum.VALVE
                    Return 1
                Case JunctionTypeEnum.SPRAY
                    Return 1
                Case Else
                    Return 0
            End Select
        Else 'new file types
            Select Case JctType
                Case JunctionTypeEnum.GAS_ACCUMULATOR
                    Return 4
                Case JunctionTypeEnum.ORIFICE
                    Return 1
                Case JunctionTypeEnum.PUMP
                    Return 9
                Case JunctionTypeEnum.RELIEF_VALVE
                    Return 2
                Case JunctionTypeEnum.SPRAY
                    Return 1
                Case JunctionTypeEnum.SURGE_TANK
                    Return 1
                Case JunctionTypeEnum.TANK
                    Return 1
                Case JunctionTypeEnum.VALVE
                    Return 1
                Case JunctionTypeEnum.WEIR
                    Return 2
            End Select
        End If
        Return 0
    End Function

    Friend Function GetJctSpecInputData(ByVal FileJctIndex As Integer, ByVal DataItemIndex As jctspecinputdataEnum) As Single
        'for the jct index and requested index get the value in the file for the jct type specific value
        'or return zero.
        If (FileJctIndex <= 0) Or (FileJctIndex > NumJctsInFile) Then
            'invalid requested file index
            Return 0.0F
        End If
        ' Only junctions numbered 1 to NumJctsInFile reach this point, so list slot 0 is never
        ' used.
        Dim iNumJctSpecInputItems As Integer =
                GetNumJctSpecInputItems(CType(JctInputData(FileJctIndex).JctType,
                                              JunctionTypeEnum))
        If iNumJctSpecInputItems = 0 Then
            'there are no Jct Spec data items for this Jct Type
            Return 0.0F
        End If
        'has to be greater than zero -  since the stored array is 0 based, decrement by one
        Dim tempJctSpecData() As String = JctInputData(FileJctIndex).JctSpecData.Split(":"c)
        ' DataItemIndex is 1-based. Item 1 of a pump is its rated speed. An index past the stored
        ' items returns 0 rather than throwing.
        If (DataItemIndex <= 0) Or ((DataItemIndex - 1) > tempJctSpecData.GetUpperBound(0)) Then
            'the data item is not within the limits
            Return 0.0F
        End If
        Return CSng(tempJctSpecData(DataItemIndex - 1))
    End Function

    ''' <summary>
    ''' If NetArea or D is zero, the Single result is Infinity or NaN, not an exception.
    ''' </summary>
    Private Function PipeReynoldsNum_Fathom(ByVal FilePipeIndex As Integer,
                                            ByVal LocalMdot As Single) As Single
        'return a new Reynolds number using a modified variable
        'based on the total area, the net area of the tube bundle and the usable diameter

        Dim TotalArea, NetArea, D As Single

        TotalArea = GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeParam.pipeparamTotalArea, 0, -1, "None", True, 0)
        NetArea = GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeParam.pipeparamBundleNetArea, 0, -1, "None", True, 0)
        D = GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeParam.pipeparamUsableDiam, 0, -1, "None", True, 0)

        'create a modified Re using Total Area and Mdot
        Return LocalMdot * TotalArea / (NetArea * D)

    End Function


    Friend Function GetTimeStepSecondsForData() As Single
        'return the time step in seconds when set-up data for the transient output retrieval has been done
        'and when file version is 9 or greater.

        GetTimeStepSecondsForData = DeltaTime

    End Function

    Friend Function GetNumberOfTimeSteps() As Integer
        'return the number of time steps when set-up data for the transient output retrieval has been done
        'and when file version is 9 or greater.
        Return NumTimeSteps
    End Function

    Friend Function GetFrequencyForData() As Integer
        'return the output frequency when set-up data for the transient output retrieval has been done
        'and when file version is 9 or greater.
        Return Frequency
    End Function

    Friend Function GetStartTimeSecondsForData() As Single
        'return the start time in seconds when set-up data for the transient output retrieval has been done
        'and when file version is 9 or greater.
        Return StartTime
    End Function

    Friend Function GetStopTimeSecondsForData() As Single
        'return the stop time in seconds when set-up data for the transient output retrieval has been done
        'and when file version is 9 or greater.
        Return StopTime
    End Function

    Private Function IsFileComplete() As Boolean
        'returns TRUE when initial output file has been completed and written it's first 'true' record.
        Dim DumVal As Single

        ' A start record of 0 means the record offsets were never set up.
        If StartingCostReportRecord = 0 Then
            'this File has no static data and is invalid
            Return False
        Else
            Try
                ' The binary check reads the record just before the cost report start. If that
                ' read fails because the file is shorter, the method returns False.
                If ASCIIFile = False Then
                    'make sure the binary output file has been written
                    'by confirming that the file pointer is not past the end of the file
                    FileGet(OutFileNum, DumVal, StartingCostReportRecord - 1)
                Else
                    ' The ASCII check only proves that one more line can be read from the current
                    ' position.
                    Dim DumString As String = LineInput(OutFileNum)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' The local NumTimeSteps hides the field of the same name, and Me.NumTimeSteps is the file's
    ''' last step. TimeInSeconds is ByRef but is not changed.
    ''' </summary>
    Friend Function GetNearestTimeStepInFile(ByRef TimeInSeconds As Single) As Long
        'return the nearest time step in file if it is present or else return zero

        Dim NumTimeSteps As Long
        Dim Mult As Long

        If DeltaTime = 0 Then
            Return 0
        ElseIf Frequency = 1 Then
            NumTimeSteps = NearLong((TimeInSeconds - StartTime) / DeltaTime, True)
            If NumTimeSteps > Me.NumTimeSteps Then NumTimeSteps = Me.NumTimeSteps
        Else
            NumTimeSteps = NearLong((TimeInSeconds - StartTime) / DeltaTime, True)
            ' The step is rounded to the nearest multiple of Frequency. For example, with start 0,
            ' step 0.01 s, Frequency 5 and 98 steps, a time of 0.99 s gives step 99, which rounds
            ' to 100 and is stepped back to 95.
            Mult = NearLong(NumTimeSteps / Frequency, True)
            'get the nearest multiple of the frequency - step back one multiple if it is past the last time step
            NumTimeSteps = Mult * Frequency
            If NumTimeSteps > Me.NumTimeSteps Then NumTimeSteps -= Frequency
        End If
        ' Times before StartTime give a negative step, which is clamped to the first step.
        If NumTimeSteps < 0 Then NumTimeSteps = 0

        Return NumTimeSteps

    End Function

    ''' <summary>
    ''' Writes a count of 3, then the status, the last step and the last time. ReadRunCompleteStatus
    ''' reads them back in this same order.
    ''' </summary>
    Friend Sub WriteRunCompleteStatus(ByVal StatusVal As Integer, ByVal LastValidTimeStep As Integer, ByVal LastValidTime As Single)
        'write StatusVal to the output file following the run complete record.

        'write the run complete code and run terminated data to the output file

        NumRunCompleteRecords = 3 ' assume data coming from solver, new data being written . . .

        ' NumRunCompleteRecords is already set to 3 at this point even when nothing gets written.
        If FileIsOpen = False Then
            'quit here
            Exit Sub
        End If

        WriteRecord(NumRunCompleteRecords)
        WriteRecord(StatusVal)
        WriteRecord(LastValidTimeStep)
        WriteRecord(LastValidTime)
        ' Records the position after the run-complete data so that later writes can append past
        ' it.
        LastRecord = Seek(OutFileNum)
    End Sub

    Friend Sub ReadRunCompleteStatus()
        'in versions 9 or greater, the final result type written to the file from Solve/SurgeMax
        '  is the result Run Complete status and the info related to the Last Full Step successfully completed


        ' prior to this time period that extra data is written at the end (starting record for this data is zero)
        Dim SingleVal As Single
        Dim Index As Long
        Index = StartingRunCompleteRecord

        ' A start of 0 leaves the existing status values unchanged.
        If Index = 0 Then
            Exit Sub
        Else

            Try
                ReadRecord(Index, SingleVal)
                NumRunCompleteRecords = CInt(SingleVal)
            Catch ex As Exception
                ' If the count cannot be read, all status values are reset to 0 and the block
                ' below is skipped.
                NumRunCompleteRecords = 0 ' shows data not present to calling function
                RunCompleteStatus = 0 ' current way of indicating run completed successfully
                RunCompleteFlag = 0
                RunTerminatedTimeStep = 0
                RunTerminatedTime = 0
            End Try
            Try
                ' The reads must follow the write order: status, then time step, then time. If a
                ' read fails partway, only RunCompleteStatus is reset, and any values already read
                ' are kept.
                If NumRunCompleteRecords >= 1 Then
                    'first value retrieved is a run Complete Flag and it is set here when the read is successful
                    ReadRecord(Index + 1, SingleVal)
                    RunCompleteStatus = CInt(SingleVal)
                    RunCompleteFlag = RunCompleteStatus
                    'second value is a long integer value that is stored in the single output value here
                    'but when there is success this value should never be the max long integer value
                    ReadRecord(Index + 2, SingleVal)
                    RunTerminatedTimeStep = CInt(SingleVal)
                    'third - new value is a single value for the time
                    ReadRecord(Index + 3, SingleVal)
                    RunTerminatedTime = SingleVal
                End If
            Catch ex As Exception
                RunCompleteStatus = 0
            End Try
        End If

    End Sub


End Class
