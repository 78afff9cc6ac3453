' Reads the layout section of a transient output file that is opened either for binary random
' access (FileGet by absolute record number) or as sequential ASCII text (LineInput).
' ReadOutputParamOrder reads the parameter-order blocks that follow the general header. It maps
' each element type's parameter identifiers to their positions within that element's per-step
' values, then derives the values per calculation step and the first record after the layout.
' ReadTransWHDesc reads the per-pipe and per-junction worst-hour description, which begins at
' StartingTransWHDescRecord. From it, it builds each element's start offset within a worst-hour
' step and the summary record layout. In ASCII mode every read consumes the next line, so the
' blocks must be read in exactly the order they appear in the file.
Partial Friend Class TransientOutputFile
#Region "Variables..."

    'File Specifics

    'Description of transient data at each time step

    'Fluid information  (previously called thermophysical information in CPT.DAT) 

    'Following two variables are for IR only

    'Following variables are for wholesale 3.0 (NOT for IR) only

    'The following variables come from T1TransientDataIOHandler...


    'Transient worst hour summary data

#End Region
#Region "Readin Class..."

    ''' <summary>
    ''' Each block has one entry per parameter of an element type. An entry's 1-based position is
    ''' where that parameter sits in the element's data, and its value is the parameter identifier,
    ''' so each array maps identifier to position. For example, if the third pipe entry reads 7,
    ''' then PipeParamRecOrder(7) = 3.
    ''' </summary>
    Private Sub ReadOutputParamOrder()

        ' In EXE_Mode any run-time error, such as a failed read or an out-of-range index, is
        ' skipped and reading continues with the next statement.
        If EXE_Mode Then On Error Resume Next
        ' Each order array is sized to a fixed upper bound, so identifiers read from the file must
        ' fall within it to be stored.
        ReDim PipeParamRecOrder(196)
        ReDim PipeParamRecOrderStatic(196)   '2018-03-21 added costs from PipeParamRecOrder

        Dim TotalRecsRead As Long, RecNum As Single, RecNumStr As String

        Dim RecFld As Integer, i As Integer, ThisRecNum As Integer
        RecFld = 0
        ' Binary record numbers are absolute. The first pipe entry is at record
        ' NumGeneralHeaderLines + 1, so the header line count must be set before this runs.
        TotalRecsRead = NumGeneralHeaderLines
        For i = 1 To NumParamsPerPipe
            If Not (ASCIIFile) Then
                ' The binary value is read as a Single and converted through its string form into
                ' an integer identifier.
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            ' Zero or negative entries are neither mapped nor counted. RecFld therefore counts
            ' only usable identifiers, and any shortfall against the block size is logged.
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                PipeParamRecOrder(ThisRecNum) = i
            End If
        Next i
        ' Advances past the whole block, skipped entries included, so the next block's record
        ' numbers stay aligned.
        TotalRecsRead = TotalRecsRead + NumParamsPerPipe
        If RecFld <> NumParamsPerPipe Then WriteLog()
        RecFld = 0
        For i = 1 To NumParamsPerPipeStatic
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                PipeParamRecOrderStatic(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerPipeStatic
        If RecFld <> NumParamsPerPipeStatic Then WriteLog()

        ' Junction maps are rebuilt the same way as the pipe maps, with dynamic values first and
        ' static values second.
        ReDim JctParamRecOrder(69)
        ReDim JctParamRecOrderStatic(69)
        RecFld = 0
        For i = 1 To NumParamsPerJct
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                JctParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerJct
        If RecFld <> NumParamsPerJct Then WriteLog()
        RecFld = 0
        For i = 1 To NumParamsPerJctStatic
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                JctParamRecOrderStatic(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerJctStatic
        If RecFld <> NumParamsPerJctStatic Then WriteLog()

        ' Pump, valve, heat exchanger, tank, pipe heat-transfer and optimisation-pipe blocks
        ' follow, each read and counted the same way.
        ReDim PumpParamRecOrder(55)
        RecFld = 0
        For i = 1 To NumParamsPerPump
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                PumpParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerPump
        If RecFld <> NumParamsPerPump Then WriteLog()

        ReDim ValveParamRecOrder(26)
        RecFld = 0
        For i = 1 To NumParamsPerValve
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                ValveParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerValve
        If RecFld <> NumParamsPerValve Then WriteLog()

        ReDim HexParamRecOrder(22)
        RecFld = 0
        For i = 1 To NumParamsPerHex
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                HexParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerHex
        If RecFld <> NumParamsPerHex Then WriteLog()

        ReDim TankParamRecOrder(16)
        RecFld = 0
        For i = 1 To NumParamsPerTank
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            ' Tank identifiers above 16 are ignored here, so they never index past the array. They
            ' are still left out of RecFld, so they trigger the log.
            If ThisRecNum > 0 And ThisRecNum <= 16 Then
                RecFld = RecFld + 1
                TankParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerTank
        If RecFld <> NumParamsPerTank Then WriteLog()

        ReDim PipeHTParamRecOrder(30)
        RecFld = 0
        For i = 1 To NumParamsPerPipeHT
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                PipeHTParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerPipeHT
        If RecFld <> NumParamsPerPipeHT Then WriteLog()

        ReDim OptPipeParamRecOrder(19)
        RecFld = 0
        For i = 1 To NumParamsPerOptPipe
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                OptPipeParamRecOrder(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerOptPipe
        If RecFld <> NumParamsPerOptPipe Then WriteLog()

        Dim ss1 As String, ss2 As String, ss3 As String
        ' Fluid records exist only when the file holds pure fluids. With zero fluids, neither the
        ' fluid IDs nor the fluid parameter lists are read, and the cost report blocks follow
        ' directly.
        If NumPureFluidsInFile > 0 Then
            ' A CPTDAT fluid ID takes one record. A ThermoFluids ID takes three records, which
            ' MakeFluidIRFromStrings combines into one value. Any other source reads no IDs and
            ' leaves TotalRecsRead unchanged.
            If FileFluidSource = FluidIRLib.FluidSources.CPTDAT Then
                PureFluidIDSplitCount = 1
                ReDim PureFluidID(NumPureFluidsInFile)
                For i = 1 To NumPureFluidsInFile
                    If Not (ASCIIFile) Then
                        FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                        PureFluidID(i) = CommonNumbers.CLong(CType(RecNum, String))
                    Else
                        RecNumStr = LineInput(OutFileNum)
                        PureFluidID(i) = CommonNumbers.CLong(RecNumStr)
                    End If
                Next i
                TotalRecsRead = TotalRecsRead + NumPureFluidsInFile * PureFluidIDSplitCount
            ElseIf FileFluidSource = FluidIRLib.FluidSources.ThermoFluids Then
                PureFluidIDSplitCount = 3
                ReDim PureFluidID(NumPureFluidsInFile)
                For i = 1 To NumPureFluidsInFile
                    If Not (ASCIIFile) Then
                        ' Fluid i occupies records (i-1)*3+1 through (i-1)*3+3 past TotalRecsRead.
                        ' For example, fluid 2 reads TotalRecsRead+4, +5 and +6.
                        FileGet(OutFileNum, RecNum, TotalRecsRead + ((i - 1) * PureFluidIDSplitCount) + CLng(1))
                        ss1 = RecNum.ToString()
                        FileGet(OutFileNum, RecNum, TotalRecsRead + ((i - 1) * PureFluidIDSplitCount) + CLng(2))
                        ss2 = RecNum.ToString()
                        FileGet(OutFileNum, RecNum, TotalRecsRead + ((i - 1) * PureFluidIDSplitCount) + CLng(3))
                        ss3 = RecNum.ToString()
                        PureFluidID(i) = MakeFluidIRFromStrings(ss1, ss2, ss3)
                    Else
                        ss1 = LineInput(OutFileNum)
                        ss2 = LineInput(OutFileNum)
                        ss3 = LineInput(OutFileNum)
                        PureFluidID(i) = MakeFluidIRFromStrings(ss1, ss2, ss3)
                    End If
                Next i
                TotalRecsRead = TotalRecsRead + NumPureFluidsInFile * PureFluidIDSplitCount
            End If

            'get fluid dependent parameter order
            ReDim FluidPipeParamID(NumFluidPramsPerPipe)
            ' Unlike the element blocks, these lists store the identifier at its position and are
            ' not inverted, and zero entries are kept.
            For i = 1 To NumFluidPramsPerPipe
                If Not (ASCIIFile) Then
                    FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                    FluidPipeParamID(i) = CommonNumbers.CInteger(CType(RecNum, String))
                Else
                    RecNumStr = LineInput(OutFileNum)
                    FluidPipeParamID(i) = CommonNumbers.CInteger(RecNumStr)
                End If
            Next i
            TotalRecsRead = TotalRecsRead + NumFluidPramsPerPipe
            ReDim FluidJctParamID(NumFluidPramsPerJct)
            For i = 1 To NumFluidPramsPerJct
                If Not (ASCIIFile) Then
                    FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                    FluidJctParamID(i) = CommonNumbers.CInteger(CType(RecNum, String))
                Else
                    RecNumStr = LineInput(OutFileNum)
                    FluidJctParamID(i) = CommonNumbers.CInteger(RecNumStr)
                End If
            Next i
            TotalRecsRead = TotalRecsRead + NumFluidPramsPerJct
        End If

        '2019-09-15T06:39:32
        ReDim PipeParamRecOrderCostReport(14)
        RecFld = 0
        For i = 1 To NumParamsPerPipeCostReport
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                PipeParamRecOrderCostReport(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerPipeCostReport
        If RecFld <> NumParamsPerPipeCostReport Then WriteLog()
        '2019-09-15T07:54:23
        ReDim JctParamRecOrderCostReport(14)
        RecFld = 0
        For i = 1 To NumParamsPerJctCostReport
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, TotalRecsRead + i)
                ThisRecNum = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                ThisRecNum = CommonNumbers.CInteger(RecNumStr)
            End If
            If ThisRecNum > 0 Then
                RecFld = RecFld + 1
                JctParamRecOrderCostReport(ThisRecNum) = i
            End If
        Next i
        TotalRecsRead = TotalRecsRead + NumParamsPerJctCostReport
        If RecFld <> NumParamsPerJctCostReport Then WriteLog()

        ' Values in one calculation step, as element counts times parameters per element plus
        ' per-fluid values for each pipe and junction. For example, 10 pipes with 20 parameters
        ' and 5 junctions with 8 give 240 before the remaining terms. Static and cost report
        ' parameters are not part of the step.
        NumPointsPerCalculationStep = NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + NumTanksInFile * NumParamsPerTank + NumPipesInFile * NumParamsPerPipeHT _
                                      + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe + NumOptPumpsInFile * NumParamsPerOptPump + NumOptCVsInFile * NumParamsPerOptCV + NumOptGenJctsInFile * NumParamsPerOptGenJct + NumPipesInFile * NumParamsPerSlurry _
                                        + NumPipesInFile * NumPureFluidsInFile * NumFluidPramsPerPipe + NumJctsInFile * NumPureFluidsInFile * NumFluidPramsPerJct

        ' Sums the general header and every parameter block, counting fluid IDs at
        ' PureFluidIDSplitCount records each. The +1 makes the result the first record after all
        ' of them.
        StartingSumTagRecord = NumGeneralHeaderLines + NumParamsPerPipe + NumParamsPerPipeStatic + NumParamsPerJct + NumParamsPerJctStatic + NumParamsPerPump _
            + NumParamsPerValve + NumParamsPerHex + NumParamsPerTank + NumParamsPerPipeHT + NumParamsPerOptPipe + NumParamsPerOptPump + NumParamsPerOptCV _
            + NumParamsPerOptGenJct + NumParamsPerSlurry + NumPureFluidsInFile * PureFluidIDSplitCount + NumFluidPramsPerPipe + NumFluidPramsPerJct + NumParamsPerPipeCostReport + NumParamsPerJctCostReport + 1
    End Sub

    ''' <summary>
    ''' Reads, in order, the per-pipe section counts, each pipe's output section count, five section
    ''' numbers per pipe, and each junction's value count. Running totals give each pipe's and
    ''' junction's start offset within one worst-hour step, the size of that step, and the summary
    ''' record offsets.
    ''' </summary>
    Private Sub ReadTransWHDesc()
        If EXE_Mode Then On Error Resume Next
        Dim Pipe As Integer, RecPos As Long, RecNum As Single, RecNumStr As String
        Dim PipeCount As Long, TotalMult As Long
        Dim Jct As Integer

        NumPointsPerTransWHStep = 0  'Init to 0 since will be incremented in following loops

        PipeCount = 0
        ReDim PipeStartRec(NumPipesInFile)
        ReDim JctStartRec(NumJctsInFile)
        ReDim PipeWHSumStartRec(NumPipesInFile)

        ReDim PipeNumComputeSec(NumPipesInFile)
        ReDim PipeTransWHOutType(NumPipesInFile)
        ReDim PipeNumOutputSections(NumPipesInFile)
        ReDim PipeSecNums(NumPipesInFile, 5)
        ReDim PipeNumRadialTemps(NumPipesInFile)
        ReDim JctNumTransWHParams(NumJctsInFile)

        ' TotalMult is the number of values written per output section. Without cavitation it is
        ' 2, for pressure and upstream flow. With cavitation, downstream flow and vapour volume
        ' make it 4, or 5 from file version 15.
        If CavitationModelUsed = 0 Then
            WritePressure = True
            WriteFlowUp = True
            WriteFlowDown = False
            WriteVaporVolume = False
            TotalMult = 2
            WriteReynoldNumUp = True
            WriteReynoldNumDown = False
        Else
            WritePressure = True
            WriteFlowUp = True
            WriteFlowDown = True
            WriteVaporVolume = True
            If FileVersion >= 15 Then
                TotalMult = 5
            Else
                TotalMult = 4
            End If
            WriteReynoldNumUp = True
            WriteReynoldNumDown = True
        End If
        ' SSLFlag 2 adds three more values per output section.
        If SSLFlag = 2 Then

            TotalMult = TotalMult + 3
        End If
        ' Binary reads add a 1-based offset, so starting one below makes the first read land on
        ' StartingTransWHDescRecord.
        RecPos = StartingTransWHDescRecord - 1

        Dim l1 As Long, NumFlds As Integer
        ' From version 14 each pipe also has a radial temperature count, giving three description
        ' records per pipe. In older files PipeNumRadialTemps stays 0 after ReDim, so it adds
        ' nothing to a pipe's size.
        If FileVersion >= 14 Then
            NumFlds = 3
        Else
            NumFlds = 2
        End If
        For Pipe = 1 To NumPipesInFile
            '2020-06-17T09:22:19 So was the data only output partially computed %Complete and PeriodOrStep or is this all?
            If Not (ASCIIFile) Then
                ' Pipe p's fields are at RecPos + (p-1)*NumFlds + 1 onward. With NumFlds 3, pipe 2
                ' reads RecPos+4, +5 and +6.
                FileGet(OutFileNum, RecNum, RecPos + ((Pipe - 1) * NumFlds) + 1)
                PipeNumComputeSec(Pipe) = CommonNumbers.CInteger(CType(RecNum, String))

                FileGet(OutFileNum, RecNum, RecPos + ((Pipe - 1) * NumFlds) + 2)
                PipeTransWHOutType(Pipe) = CommonNumbers.CInteger(CType(RecNum, String))

                If FileVersion >= 14 Then
                    FileGet(OutFileNum, RecNum, RecPos + ((Pipe - 1) * NumFlds) + 3)
                    PipeNumRadialTemps(Pipe) = CommonNumbers.CInteger(CType(RecNum, String))

                End If

            Else
                RecNumStr = LineInput(OutFileNum)
                PipeNumComputeSec(Pipe) = CommonNumbers.CInteger(RecNumStr)
                RecNumStr = LineInput(OutFileNum)
                PipeTransWHOutType(Pipe) = CommonNumbers.CInteger(RecNumStr)
                If FileVersion >= 14 Then
                    RecNumStr = LineInput(OutFileNum)
                    PipeNumRadialTemps(Pipe) = CommonNumbers.CInteger(RecNumStr)
                End If
            End If

        Next Pipe
        ' Output section counts follow the description records, one record per pipe.
        RecPos = RecPos + NumPipesInFile * NumFlds

        For Pipe = 1 To NumPipesInFile

            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, RecPos + Pipe)
                PipeNumOutputSections(Pipe) = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                PipeNumOutputSections(Pipe) = CommonNumbers.CInteger(RecNumStr)
            End If

            ' A pipe's start is the total size of all earlier pipes. Its size is sections ×
            ' (TotalMult + radial temps), plus one when partially full output is supported. For
            ' example, 4 sections with TotalMult 2 and 3 radial temps give 4*2 + 4*3 = 20, so the
            ' next pipe starts 20 later.
            PipeStartRec(Pipe) = PipeCount
            l1 = (PipeNumOutputSections(Pipe) * TotalMult) + (PipeNumOutputSections(Pipe) * PipeNumRadialTemps(Pipe))
            If PipeOutputSupportsPartiallyFull Then l1 = l1 + 1
            PipeCount = PipeCount + l1
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + l1
        Next Pipe

        '2022-08-09T11:18:17 Now reading PipeNumOutputSections from O/P, not Cfd.O/P
        RecPos = RecPos + NumPipesInFile
        ' Exactly five section numbers are stored per pipe, whatever its output section count.
        For Pipe = 1 To NumPipesInFile 'Get the output section numbers for each pipe from the output file record
            Dim CompSec As Integer
            For CompSec = 1 To 5
                If Not (ASCIIFile) Then
                    FileGet(OutFileNum, RecNum, RecPos + ((Pipe - 1) * 5) + CompSec)
                    PipeSecNums(Pipe, CompSec) = CommonNumbers.CInteger(CType(RecNum, String))
                Else
                    RecNumStr = LineInput(OutFileNum)
                    PipeSecNums(Pipe, CompSec) = CommonNumbers.CInteger(RecNumStr)
                End If

            Next CompSec
        Next Pipe

        ' Junction value counts follow the section numbers, one record per junction.
        RecPos = RecPos + NumPipesInFile * 5


        For Jct = 1 To NumJctsInFile
            If Not (ASCIIFile) Then
                FileGet(OutFileNum, RecNum, RecPos + Jct)
                JctNumTransWHParams(Jct) = CommonNumbers.CInteger(CType(RecNum, String))
            Else
                RecNumStr = LineInput(OutFileNum)
                JctNumTransWHParams(Jct) = CommonNumbers.CInteger(RecNumStr)
            End If
            ' Junction values follow all pipe values in the same running offset, so JctStartRec(1)
            ' equals the total number of pipe values. From here on TotalMult holds each junction's
            ' own count.
            TotalMult = JctNumTransWHParams(Jct)
            JctStartRec(Jct) = PipeCount
            PipeCount = PipeCount + TotalMult
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + TotalMult
        Next Jct
        RecPos = RecPos + NumJctsInFile


        ' Force values start right after every pipe and junction value. From version 10 each force
        ' set adds three values to the step.
        ForcePartOffset = NumPointsPerTransWHStep
        If Not FileVersion < 10 Then NumPointsPerTransWHStep = NumPointsPerTransWHStep + NumForceSets * 3 '2020-04-22T10:32:37 This is new order where Key Points listed later so 3 per force
        'or after CVs.  Energy, static pressures then dynamic pressures

        NumWHSummaryRecPerPipe = 0
        ' Summary records per compute section, driven by the flags set above. Without cavitation
        ' and from version 8, this is 8 + 4 + 4 = 16 for pressure, upstream flow and upstream
        ' Reynolds number.
        If WritePressure Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 8
        If WriteFlowUp Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4
        If WriteFlowDown Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4
        If WriteVaporVolume Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 2

        '2022-10-06T06:58:58 These were 8, 4 before, but only 4, 2 were written and NumWHSummaryRecPerPipe was 16 but only 12 written
        If FileVersion >= 8 Then
            If WriteReynoldNumUp Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4  '2022-10-06T06:54:50 Was 8 4
            If WriteReynoldNumDown Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4 '2022-10-06T06:54:50 Was 8 4
        End If
        If SSLFlag = 2 Then NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 8

        PipeCount = 0
        For Pipe = 1 To NumPipesInFile
            PipeWHSumStartRec(Pipe) = PipeCount
            ' Each pipe gets one summary group per compute section plus one. For example, 10
            ' compute sections at 16 records each take (10+1)*16 = 176 records before the next
            ' pipe's summary.
            PipeCount = PipeCount + (PipeNumComputeSec(Pipe) + 1) * NumWHSummaryRecPerPipe
        Next Pipe
        TotalPipeWHSumRecords = PipeCount

        'Static data
        StartingStaticRecord = StartingTransWHDescRecord + NumPipesInFile * (NumFlds + 1 + 5) + NumJctsInFile  '2020-06-16T20:42:26 Added num floes meters, should be only those for Transient data that match static summary data option as well as Transient Worst Hour data???

    End Sub
#End Region

End Class
