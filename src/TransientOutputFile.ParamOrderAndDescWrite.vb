' Writes the descriptive header blocks of the transient output file and works out where each later
' block starts. WriteOutputParamOrder writes, for each object category, which parameter fills each
' output slot, then sets StartingSumTagRecord. The two SetupAndWrite...Desc routines write
' per-pipe and per-junction layout counts for water hammer or XStream output, fill the
' start-offset arrays and set StartingStaticRecord. WriteStaticArea writes the static values and
' chains the start records of the transient, summary, design alert, force and cost report blocks.
' Every value is written as a Single, and the offset sums count one record per value; in the water
' hammer case WriteStaticArea reads counts that the setup routines fill, so they must run first.
Option Strict Off
Option Explicit On

Partial Friend Class TransientOutputFile

    'XStream now uses an ASCII file for reading and writing
    'condensed variables


    Private Sub WriteOutputParamOrder()
        ' In EXE_Mode, a runtime error in the rest of the routine is skipped and execution resumes
        ' at the next statement; otherwise errors go to the caller.
        If EXE_Mode Then
            On Error Resume Next
        End If
        Dim i As Integer
        ' Inverse map, reused for each category: the index is the output slot and the value is the
        ' parameter number in that slot; zero means the slot is empty.
        Dim ParamRecOrderLeft() As Integer

        'pipe transient output
        ReDim ParamRecOrderLeft(196)
        ' Inverts PipeParamRecOrder, which maps parameter number to slot, where 0 or less means
        ' the parameter is not selected. Example: PipeParamRecOrder(5)=1 and
        ' PipeParamRecOrder(12)=2 give ParamRecOrderLeft(1)=5 and ParamRecOrderLeft(2)=12.
        For i = 1 To 196
            If PipeParamRecOrder(i) > 0 Then
                ' A nonzero entry means two parameters claim the same slot; this is logged, and
                ' the later parameter number overwrites the earlier one.
                If ParamRecOrderLeft(PipeParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(PipeParamRecOrder(i)) = i
            End If
        Next i
        ' Only the first NumParamsPerPipe slots are written, in slot order, and a slot no
        ' parameter claimed goes out as 0. With the example above and NumParamsPerPipe=2, the
        ' values 5 and 12 are written.
        For i = 1 To NumParamsPerPipe
            ' Binary output writes each value as a Single with FilePut; ASCII output writes one
            ' value per line with PrintLine.
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i
        'pipe static output
        ReDim ParamRecOrderLeft(196)
        ' The ReDim above clears the map, so entries from the transient pass are not taken as
        ' duplicates; static slots use the same inversion and duplicate check.
        For i = 1 To 196
            If PipeParamRecOrderStatic(i) > 0 Then
                If ParamRecOrderLeft(PipeParamRecOrderStatic(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(PipeParamRecOrderStatic(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerPipeStatic
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'junction transient output
        ReDim ParamRecOrderLeft(69)
        ' Junction parameters are numbered 1 to 69, so the map is resized and cleared to that
        ' bound before inverting.
        For i = 1 To 69
            If JctParamRecOrder(i) > 0 Then
                If ParamRecOrderLeft(JctParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(JctParamRecOrder(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerJct
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'junction static output
        ReDim ParamRecOrderLeft(69)
        For i = 1 To 69
            If JctParamRecOrderStatic(i) > 0 Then
                If ParamRecOrderLeft(JctParamRecOrderStatic(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(JctParamRecOrderStatic(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerJctStatic
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'pump output
        ReDim ParamRecOrderLeft(55)
        ' The same invert-then-write pattern repeats for pumps, valves, heat exchangers, tanks and
        ' pipe heat transfer, each map sized to its own parameter range.
        For i = 1 To 55
            If PumpParamRecOrder(i) > 0 Then
                If ParamRecOrderLeft(PumpParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(PumpParamRecOrder(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerPump
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'valve output
        ReDim ParamRecOrderLeft(26)
        For i = 1 To 26
            If ValveParamRecOrder(i) > 0 Then
                If ParamRecOrderLeft(ValveParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(ValveParamRecOrder(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerValve
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'hex output
        ReDim ParamRecOrderLeft(22)
        For i = 1 To 22
            If HexParamRecOrder(i) > 0 Then
                If ParamRecOrderLeft(HexParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(HexParamRecOrder(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerHex
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'tank output
        ReDim ParamRecOrderLeft(16)
        For i = 1 To 16
            If TankParamRecOrder(i) > 0 Then
                If ParamRecOrderLeft(TankParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(TankParamRecOrder(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerTank
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'pipeHT output
        ReDim ParamRecOrderLeft(30)
        For i = 1 To 30
            If PipeHTParamRecOrder(i) > 0 Then
                If ParamRecOrderLeft(PipeHTParamRecOrder(i)) <> 0 Then
                    WriteLog()
                End If
                ParamRecOrderLeft(PipeHTParamRecOrder(i)) = i
            End If
        Next i
        For i = 1 To NumParamsPerPipeHT
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
            Else
                PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
            End If
        Next i

        'optimization section
        If IsAutomatedSizingUsedAny() = True Then
            ' This block is written only when automated sizing is used somewhere, so whether it
            ' appears in the file depends on that test; only optimization pipe parameters are
            ' written here.
            ReDim ParamRecOrderLeft(19)
            For i = 1 To 19
                If OptPipeParamRecOrder(i) > 0 Then
                    If ParamRecOrderLeft(OptPipeParamRecOrder(i)) <> 0 Then
                        WriteLog()
                    End If
                    ParamRecOrderLeft(OptPipeParamRecOrder(i)) = i
                End If
            Next i
            For i = 1 To NumParamsPerOptPipe
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
                Else
                    PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
                End If
            Next i
        End If


        'slurry output
        If SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
            'slurry output
            ReDim ParamRecOrderLeft(88)
            ' Slurry slots are written only in settling slurry mode; in any other mode the block
            ' is absent.
            For i = 1 To 88
                If SlurryParamRecOrder(i) > 0 Then
                    If ParamRecOrderLeft(SlurryParamRecOrder(i)) <> 0 Then
                        WriteLog()
                    End If
                    ParamRecOrderLeft(SlurryParamRecOrder(i)) = i
                End If
            Next i
            For i = 1 To NumParamsPerSlurry
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(ParamRecOrderLeft(i)))
                Else
                    PrintLine(OutFileNum, CSng(ParamRecOrderLeft(i)))
                End If
            Next i
        End If

        'fluid
        If NumPureFluidsInFile > 0 Then
            'fluid ids
            Dim msg1, msg2, msg3 As String
            ' A RefProp fluid is written as one numeric ID, while an IR fluid is written as three
            ' values split from its ID.
            If FileFluidSource = FluidSource.FluidSource_RefProp Then
                For i = 1 To NumPureFluidsInFile
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(PureFluidID(i)))
                    Else
                        PrintLine(OutFileNum, CSng(PureFluidID(i)))
                    End If
                Next i
            ElseIf FileFluidSource = FluidSource.FluidSource_IR Then
                For i = 1 To NumPureFluidsInFile
                    'break IRFluidID into comma delimited substrings
                    Call SplitFluidIRToStrings(PureFluidID(i), msg1, msg2, msg3)
                    ' SplitFluidIRToStrings fills msg1 to msg3 from the fluid ID; CSng then
                    ' converts each part, so each part has to be a numeric string.
                    If ASCIIFile = False Then
                        'convert these to singles
                        FilePut(OutFileNum, CSng(msg1))
                        FilePut(OutFileNum, CSng(msg2))
                        FilePut(OutFileNum, CSng(msg3))
                    Else
                        PrintLine(OutFileNum, CSng(msg1))
                        PrintLine(OutFileNum, CSng(msg2))
                        PrintLine(OutFileNum, CSng(msg3))
                    End If
                Next i
            End If

            'fluid pipe
            For i = 1 To NumFluidPramsPerPipe
                ' Fluid pipe and junction parameter IDs follow the fluid IDs; all three fluid
                ' groups are skipped when the file has no pure fluids.
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(FluidPipeParamID(i)))
                Else
                    PrintLine(OutFileNum, CSng(FluidPipeParamID(i)))
                End If
            Next i

            'fluid junction
            For i = 1 To NumFluidPramsPerJct
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(FluidJctParamID(i)))
                Else
                    PrintLine(OutFileNum, CSng(FluidJctParamID(i)))
                End If
            Next i
        End If


        ' Start of the summary tag block: the general header lines, plus each category's slot
        ' count, plus PureFluidIDSplitCount values per fluid, plus one to move past the last
        ' header record.
        StartingSumTagRecord = NumGeneralHeaderLines + NumParamsPerPipe + NumParamsPerPipeStatic + NumParamsPerJct + NumParamsPerJctStatic + NumParamsPerPump + NumParamsPerValve + NumParamsPerHex + NumParamsPerTank + NumParamsPerPipeHT + NumParamsPerOptPipe + NumParamsPerOptPump + NumParamsPerOptCV + NumParamsPerOptGenJct + NumParamsPerSlurry + NumPureFluidsInFile * PureFluidIDSplitCount + NumFluidPramsPerPipe + NumFluidPramsPerJct + NumParamsPerPipeCostReport + NumParamsPerJctCostReport + 1
    End Sub

    ''' <summary>
    ''' Writes each static pipe and junction parameter for every object, then derives the start
    ''' record of each later block. Values are grouped by parameter, in ascending parameter number:
    ''' all pipes for one static parameter, then all pipes for the next. The start records build on
    ''' StartingStaticRecord, so it must already be set.
    ''' </summary>
    Private Sub WriteStaticArea()
        If EXE_Mode Then
            On Error Resume Next
        End If
        Dim pipeParamCount As Integer
        Dim jctParamCount As Integer
        Dim ParamCounter As Integer
        Dim i As Integer
        ' Holds one value per object at indexes 1 to the object count; it is resized and reused
        ' for junctions.
        Dim PipeValues() As Double
        Dim RectPos As Integer

        'fill up pipe tag info foreach column (pipe number)
        ReDim PipeValues(NumPipesInFile)
        pipeParamCount = 0
        ' Scans all 196 pipe parameter numbers; only those with a static slot produce output.
        For ParamCounter = 1 To 196
            With PipeOutputParams(ParamCounter)
                If PipeParamRecOrderStatic(ParamCounter) > 0 Then
                    pipeParamCount = pipeParamCount + 1
                    RectPos = RectPos + NumPipesInFile
                    Dim DummyString As String = ""
                    Dim ObjectIndex As Integer = 0
                    Dim UnitFromBase As Boolean = False
                    Dim ReportDescription As Boolean = False
                    ' GetPipeOutputVars fills PipeValues with this parameter's value for every
                    ' pipe; the other local arguments are not read afterwards.
                    Call GetPipeOutputVars(PipeValues, ParamCounter, DummyString, ObjectIndex, UnitFromBase, ReportDescription, -1, False)
                    For i = 1 To NumPipesInFile
                        If ASCIIFile = False Then
                            FilePut(OutFileNum, CSng(PipeValues(i)))
                        Else
                            PrintLine(OutFileNum, CSng(PipeValues(i)))
                        End If
                    Next i
                End If
            End With
        Next ParamCounter
        ' Logs a mismatch between the static pipe parameters found and NumParamsPerPipeStatic,
        ' because the offsets below are computed from that count.
        If pipeParamCount <> NumParamsPerPipeStatic Then
            WriteLog()
        End If

        'fill up Jct tag info foreach column (JCT number)
        ReDim PipeValues(NumJctsInFile)
        jctParamCount = 0
        For ParamCounter = 1 To 69
            With JctOutputParams(ParamCounter)
                If JctParamRecOrderStatic(ParamCounter) > 0 Then
                    jctParamCount = jctParamCount + 1
                    RectPos = RectPos + NumJctsInFile
                    Dim DummyString As String = ""
                    Dim ObjectIndex As Integer = 0
                    Dim UnitFromBase As Boolean = False
                    ' Junction values come from GetJctOutputVars in the same pattern, into the
                    ' buffer resized to the junction count.
                    Call GetJctOutputVars(PipeValues, ParamCounter, DummyString, ObjectIndex, UnitFromBase, -1, False, 3, True)
                    For i = 1 To NumJctsInFile
                        If ASCIIFile = False Then
                            FilePut(OutFileNum, CSng(PipeValues(i)))
                        Else
                            PrintLine(OutFileNum, CSng(PipeValues(i)))
                        End If
                    Next i
                End If
            End With
        Next ParamCounter
        If jctParamCount <> NumParamsPerJctStatic Then
            WriteLog()
        End If
        ' The static block has one record per object per static parameter. Example: 10 pipes with
        ' 4 static parameters and 8 junctions with 3 give StartingTransRecord =
        ' StartingStaticRecord + 40 + 24.
        StartingTransRecord = StartingStaticRecord + (NumPipesInFile * NumParamsPerPipeStatic) + (NumJctsInFile * NumParamsPerJctStatic)
        ' The water hammer layout applies only when the original application number is one of the
        ' two listed and the call is a water hammer analysis; all other files use the layout in
        ' the Else branch.
        If ((OrigFileAppNum = appNumbers.appNumberImpulse) Or (OrigFileAppNum = appNumbers.appNumberXStream)) And (XTSFlag = CallType.WHAnalysisCall) Then
            ' One calculation step of points is reserved before the stored water hammer steps
            ' begin.
            StartingTransWHRecord = StartingTransRecord + NumPointsPerCalculationStep
            ' Only every Frequency-th step is stored. Example: NumTimeSteps 1000 and Frequency 10
            ' give Int(101) = 101 stored steps; 1005 steps also give 101, because Int truncates
            ' 101.5.
            StartingWHSummaryRecord = StartingTransWHRecord + Int(NumTimeSteps / Frequency + 1) * NumPointsPerTransWHStep 'the division accounts for how many frequency time steps are used
            Dim summaryRecs As Integer = 0
            ' Summary size uses the same formula as the PipeWHSumStartRec offsets, (compute
            ' sections + 1) * NumWHSummaryRecPerPipe per pipe; both values come from the setup
            ' routines below. Example: 10 sections at 16 records each give 176.
            For i = 1 To NumPipesInFile
                summaryRecs = CInt(summaryRecs + (PipeNumComputeSec(i) + 1) * NumWHSummaryRecPerPipe)
            Next
            StartingDesignAlertRecord = StartingWHSummaryRecord + summaryRecs
            ' Design alerts, force set max/min and the cost report follow in that order; each
            ' start is the previous start plus the size of the previous block.
            StartingForceSetMaxMinRecord = StartingDesignAlertRecord + TotalNumDARecords
            StartingCostReportRecord = StartingForceSetMaxMinRecord + NumForceSets * NumParmsPerForceSet
        Else
            ' A transient file holds Int(NumTimeSteps / Frequency + 1) stored steps of
            ' NumPointsPerCalculationStep records each.
            If NumTimeSteps > 0 Then
                'add in frequency division factor instead of number of time steps
                StartingCostReportRecord = StartingTransRecord + Int(NumTimeSteps / Frequency + 1) * (NumPointsPerCalculationStep)
            Else
                'SS file has a place for all junctions and pipes even though the SS file does not have output points for all of them
                ',  just add in somplace holders
                StartingCostReportRecord = StartingTransRecord + (NumPointsPerCalculationStep)
            End If
            ' Without water hammer output, the design alert and force set blocks are empty, so
            ' their starts equal the cost report start.
            StartingDesignAlertRecord = StartingCostReportRecord
            StartingForceSetMaxMinRecord = StartingCostReportRecord
        End If
    End Sub

    ''' <summary>
    ''' Writes the water hammer layout description and sets per-object record offsets. Four groups
    ''' are written in order: three values per pipe, one output-section count per pipe, five user
    ''' section numbers per pipe, then one output count per junction. Along the way it fills
    ''' PipeStartRec and JctStartRec with each object's offset within one stored step, totals
    ''' NumPointsPerTransWHStep, and fills PipeWHSumStartRec for the summary block.
    ''' </summary>
    Private Sub SetupAndWriteTransWHDesc()
        Dim i As Integer
        Dim j As Integer
        Dim NumOutPerStep As Integer
        Dim CurRec As Long
        Dim PipeHeadRec As Integer
        ' Both counters start at zero because the loops below only add to them.
        NumPointsPerTransWHStep = 0
        CurRec = 0
        ' Arrays are sized by NumPipesInFile and NumJctsInFile, but the loops run to MaxPipeIndex
        ' and MaxJctIndex, so those indexes must not exceed the file counts.
        ReDim PipeStartRec(NumPipesInFile)
        ReDim JctStartRec(NumJctsInFile)
        ReDim PipeWHSumStartRec(NumPipesInFile)
        ReDim PipeNumComputeSec(NumPipesInFile)
        ReDim PipeTransWHOutType(NumPipesInFile)
        ReDim PipeNumOutputSections(NumPipesInFile)
        ReDim PipeSecNums(NumPipesInFile, 5)
        ReDim PipeNumRadialTemps(NumPipesInFile)
        ReDim JctNumTransWHParams(NumJctsInFile)

        Dim NumOut As Integer
        ' Three values are written per pipe in the first loop; this count feeds the
        ' StartingStaticRecord formula at the end.
        Dim NumWHParams As Integer = 3

        ' Cavitation model 0 stores pressure and upstream flow per output section; any other model
        ' also stores downstream flow, liquid volume and void fraction, for 5 values. The Write
        ' flags also set the summary record size further down.
        If CavitationModelUsed = 0 Then 'micro reaction and no cavitation
            WritePressure = True
            WriteFlowUp = True
            WriteFlowDown = False
            WriteVaporVolume = False
            NumOutPerStep = 2 'for pressure and flow up
            WriteReynoldNumUp = True
            WriteReynoldNumDown = False
        Else 'no micro reaction and 2 region cavitation, or no micro reaction and Gab Souza
            WritePressure = True
            WriteFlowUp = True
            WriteFlowDown = True
            WriteVaporVolume = True
            NumOutPerStep = 5 'for pressure, flow up, flow down, liquid vol and void frac 
            WriteReynoldNumUp = True
            WriteReynoldNumDown = True
        End If
        ' SSLFlag 2 adds three more values per output section.
        If SSLFlag = 2 Then 'LSS model
            NumOutPerStep = NumOutPerStep + 3
        End If


        For i = 1 To MaxPipeIndex
            ' Called before the pipe's section counts are read in this loop and the next.
            PipeObj(i).SetupTransOutSections()
            PipeNumComputeSec(i) = PipeObj(i).NSections
            PipeTransWHOutType(i) = PipeObj(i).TransientOutputType
            'Note that PipeNumRadialTemps(i) is assigned to static sections in GetPipeOutputVars routine
            If FilePipeRadialTempMode = PipeRadialTempModeEnum.Radial1PhaseNodePipeTempMode Then
                ' Radial temperatures per output section: none in node mode, two in surface/mid
                ' mode, one fewer than the radial thermal nodes in bulk mode; any other mode
                ' leaves the cleared value 0.
                PipeNumRadialTemps(i) = 0
            ElseIf FilePipeRadialTempMode = PipeRadialTempModeEnum.Radial1PhaseSurfMidTempMode Then
                PipeNumRadialTemps(i) = 2
            ElseIf FilePipeRadialTempMode = PipeRadialTempModeEnum.Radial1PhaseBulkMode Then
                PipeNumRadialTemps(i) = PipeObj(i).Thermal_NumberRadialThermalNodes - 1
            End If
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(PipeNumComputeSec(i)))
                FilePut(OutFileNum, CSng(PipeTransWHOutType(i)))
                FilePut(OutFileNum, CSng(PipeNumRadialTemps(i)))
            Else
                PrintLine(OutFileNum, CSng(PipeNumComputeSec(i)))
                PrintLine(OutFileNum, CSng(PipeTransWHOutType(i)))
                PrintLine(OutFileNum, CSng(PipeNumRadialTemps(i)))
            End If
        Next i
        For i = 1 To MaxPipeIndex
            PipeNumOutputSections(i) = PipeObj(i).NumTransientOutputSections
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(PipeNumOutputSections(i)))
            Else
                PrintLine(OutFileNum, CSng(PipeNumOutputSections(i)))
            End If
            ' Offsets are relative to the start of one stored step, with pipes first, then
            ' junctions, then forces.
            PipeStartRec(i) = CurRec
            ' Each output section carries NumOutPerStep values plus its radial temperatures.
            ' Example: 3 sections, NumOutPerStep 5 and 2 radial temperatures give 15 + 6 = 21
            ' records, or 22 when partially full output is supported.
            PipeHeadRec = (PipeObj(i).NumTransientOutputSections * NumOutPerStep) + PipeObj(i).NumTransientOutputSections * PipeNumRadialTemps(i)
            If PipeOutputSupportsPartiallyFull Then
                PipeHeadRec = PipeHeadRec + 1
            End If
            CurRec = CurRec + PipeHeadRec
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + PipeHeadRec
        Next i
        For i = 1 To MaxPipeIndex
            For j = 1 To 5
                ' Exactly five user section numbers are written per pipe, which matches the + 5 in
                ' StartingStaticRecord.
                PipeSecNums(i, j) = PipeObj(i).TransientOutputSectionsUser(j)
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(PipeSecNums(i, j)))
                Else
                    PrintLine(OutFileNum, CSng(PipeSecNums(i, j)))
                End If
            Next j
        Next i

        For i = 1 To MaxJctIndex
            ' A junction with transient output enabled gets at least one record per step even if
            ' its type reports zero; a disabled junction gets none but still has its 0 count
            ' written.
            If JctObj(i).TransientOutput Then
                NumOut = JctObj(i).SpecificJunctionType.NumTransientOutput
                If NumOut = 0 Then
                    NumOut = 1
                End If

            Else
                NumOut = 0
            End If
            JctNumTransWHParams(i) = NumOut
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(NumOut))
            Else
                PrintLine(OutFileNum, CSng(NumOut))
            End If
            JctStartRec(i) = CurRec
            CurRec = CurRec + NumOut
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + NumOut
        Next i
        ' ForcePartOffset marks where force records begin inside a step; each force set then adds
        ' three values.
        ForcePartOffset = NumPointsPerTransWHStep
        NumPointsPerTransWHStep = NumPointsPerTransWHStep + (NumForceSets * 3)


        'setup WH summary reclength variables
        NumWHSummaryRecPerPipe = 0
        ' Summary records per compute section come from the flags: 8 for pressure, 4 each for
        ' upstream and downstream flow and Reynolds number, 2 for vapor volume, and 8 more for
        ' SSLFlag 2. Cavitation model 0 gives 8+4+4 = 16, other models give 26, and SSLFlag 2 adds
        ' 8.
        If WritePressure Then
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 8
        End If
        If WriteFlowUp Then
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4
        End If
        If WriteFlowDown Then
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4
        End If
        If WriteVaporVolume Then
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 2
        End If
        If WriteReynoldNumUp Then
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4
        End If
        If WriteReynoldNumDown Then
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 4
        End If
        If SSLFlag = 2 Then
            'LSS
            NumWHSummaryRecPerPipe = NumWHSummaryRecPerPipe + 8
        End If
        CurRec = 0
        ' Summary offsets count compute sections plus one, so a pipe with 10 sections at 16
        ' records each spans 176 records; WriteStaticArea sizes the summary block the same way.
        For i = 1 To MaxPipeIndex
            PipeWHSumStartRec(i) = CurRec
            CurRec = CurRec + (PipeNumComputeSec(i) + 1) * NumWHSummaryRecPerPipe
        Next
        ' The description block holds NumWHParams + 1 + 5 = 9 values per pipe and one per
        ' junction, matching the four write loops. Example: 4 pipes and 6 junctions put
        ' StartingStaticRecord 42 records after StartingTransWHDescRecord.
        StartingStaticRecord = StartingTransWHDescRecord + (NumPipesInFile * (NumWHParams + 1 + 5)) + NumJctsInFile
    End Sub


    ''' <summary>
    ''' Writes the same four description groups, in the same order, as SetupAndWriteTransWHDesc and
    ''' fills the same offset arrays, so both give the same StartingStaticRecord for equal object
    ''' counts. Here each output section has a fixed NUM_PIPE_TRANSOUT_XSTREAM values, with no
    ''' partially full record, no SSLFlag term and a fixed summary size.
    ''' </summary>
    Private Sub SetupAndWriteXStreamDesc()
        Dim i As Integer
        Dim j As Integer
        Dim NumOut As Integer
        Dim NumWHParams As Integer = 3

        'XStream
        Dim NumOutPerStep As Integer
        Dim CurRec As Long
        Dim PipeHeadRec As Integer
        NumPointsPerTransWHStep = 0
        CurRec = 0
        ReDim PipeStartRec(NumPipesInFile)
        ReDim JctStartRec(NumJctsInFile)
        ReDim PipeWHSumStartRec(NumPipesInFile)
        ReDim PipeNumComputeSec(NumPipesInFile)
        ReDim PipeTransWHOutType(NumPipesInFile)
        ReDim PipeNumOutputSections(NumPipesInFile)
        ReDim PipeSecNums(NumPipesInFile, 5)
        ReDim PipeNumRadialTemps(NumPipesInFile)
        ReDim JctNumTransWHParams(NumJctsInFile)

        'XStream
        NumOutPerStep = NUM_PIPE_TRANSOUT_XSTREAM

        ' Per-pipe header values are computed and written exactly as in the water hammer routine.
        For i = 1 To MaxPipeIndex
            PipeObj(i).SetupTransOutSections()
            PipeNumComputeSec(i) = PipeObj(i).NSections
            PipeTransWHOutType(i) = PipeObj(i).TransientOutputType
            'Note that PipeNumRadialTemps(i) is assigned to static sections in GetPipeOutputVars routine
            If FilePipeRadialTempMode = PipeRadialTempModeEnum.Radial1PhaseNodePipeTempMode Then
                PipeNumRadialTemps(i) = 0
            ElseIf FilePipeRadialTempMode = PipeRadialTempModeEnum.Radial1PhaseSurfMidTempMode Then
                PipeNumRadialTemps(i) = 2
            ElseIf FilePipeRadialTempMode = PipeRadialTempModeEnum.Radial1PhaseBulkMode Then
                PipeNumRadialTemps(i) = PipeObj(i).Thermal_NumberRadialThermalNodes - 1
            End If
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(PipeNumComputeSec(i)))
                FilePut(OutFileNum, CSng(PipeTransWHOutType(i)))
                FilePut(OutFileNum, CSng(PipeNumRadialTemps(i)))
            Else
                PrintLine(OutFileNum, CSng(PipeNumComputeSec(i)))
                PrintLine(OutFileNum, CSng(PipeTransWHOutType(i)))
                PrintLine(OutFileNum, CSng(PipeNumRadialTemps(i)))
            End If
        Next i
        For i = 1 To MaxPipeIndex
            PipeNumOutputSections(i) = PipeObj(i).NumTransientOutputSections
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(PipeNumOutputSections(i)))
            Else
                PrintLine(OutFileNum, CSng(PipeNumOutputSections(i)))
            End If
            PipeStartRec(i) = CurRec
            ' Records per pipe per step are output sections times (NumOutPerStep + radial
            ' temperatures), with no extra partially full record.
            PipeHeadRec = (PipeObj(i).NumTransientOutputSections * NumOutPerStep) + PipeObj(i).NumTransientOutputSections * PipeNumRadialTemps(i)
            CurRec = CurRec + PipeHeadRec
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + PipeHeadRec
        Next i
        For i = 1 To MaxPipeIndex
            For j = 1 To 5
                PipeSecNums(i, j) = PipeObj(i).TransientOutputSectionsUser(j)
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(PipeSecNums(i, j)))
                Else
                    PrintLine(OutFileNum, CSng(PipeSecNums(i, j)))
                End If
            Next j
        Next i

        'JUNCTIONS
        For i = 1 To MaxJctIndex
            If JctObj(i).TransientOutput Then
                NumOut = JctObj(i).SpecificJunctionType.NumTransientOutput
                If NumOut = 0 Then
                    NumOut = 1
                End If

            Else
                NumOut = 0
            End If
            JctNumTransWHParams(i) = NumOut
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(NumOut))
            Else
                PrintLine(OutFileNum, CSng(NumOut))
            End If
            JctStartRec(i) = CurRec
            CurRec = CurRec + NumOut
            NumPointsPerTransWHStep = NumPointsPerTransWHStep + NumOut
        Next i
        'FORCE LOGICS 'NOTE FORCES ARE NOT IN THE TRANSIENT FILE FOR THE WITH HAMMER FILE
        'adding in the in, force, static pressure for the forces sets
        ForcePartOffset = NumPointsPerTransWHStep 'this value offsets to forces and normalizes record count

        ' Three values per force set are appended after all pipe and junction records in a step.
        NumPointsPerTransWHStep = NumPointsPerTransWHStep + (NumForceSets * 3)


        'setup WH summary reclength variables
        NumWHSummaryRecPerPipe = 7 * 6 * 2  'XStream
        ' The summary size per compute section is fixed at 7 * 6 * 2 = 84 whatever the cavitation
        ' settings, so a pipe with 10 sections spans (10 + 1) * 84 = 924 records.
        CurRec = 0
        For i = 1 To MaxPipeIndex
            PipeWHSumStartRec(i) = CurRec
            CurRec = CurRec + (PipeNumComputeSec(i) + 1) * NumWHSummaryRecPerPipe
        Next
        ' Uses the same nine values per pipe plus one per junction as the water hammer layout.
        StartingStaticRecord = StartingTransWHDescRecord + (NumPipesInFile * (NumWHParams + 1 + 5)) + NumJctsInFile
    End Sub

End Class
