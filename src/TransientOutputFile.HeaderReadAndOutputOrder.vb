' Reads and prepares the layout of a transient output file, which holds a header of numbered
' values followed by per-time-step records for pipes, junctions, pumps, valves, heat exchangers,
' tanks and optional data groups. ReadHeaderInfo works out from FileVersion how many header
' records there are, loads them into a value array and copies fixed slots into the class's counts,
' flags and times. It then reads an optional ambient-pressure table placed after them.
' SetupOutputOrder fills the same counts from the current model for writing: it gives each
' archived output parameter its position in the record and sums the values written per calculation
' step. WriteCostReportData appends pipe, junction and added-loss cost values at the current file
' position and stores the resulting position in LastRecord, with binary or one-value-per-line
' ASCII access chosen by ASCIIFile.
Partial Friend Class TransientOutputFile

    ''' <summary>
    ''' Returns False when FileVersion matches no known header layout. On success the class's
    ''' counts, flags and times reflect the header, and NumGeneralHeaderLines holds the number of
    ''' header records including any ambient-pressure table.
    ''' </summary>
    Private Function ReadHeaderInfo() As Boolean
        Dim j As Integer
        Dim FileLine As String
        Dim i As Integer
        ' Indexed by header record number, so slot j holds record j; slot 58 is the highest any
        ' layout uses, and only version 16 reaches it.
        Dim Values(0 To 58) As Single
        Dim XTSVersion As appNumbers, XTSVerNumber As Single
        Dim NumDARecs As Integer
        ' In EXE_Mode, read and conversion errors are skipped, so a short or malformed header
        ' leaves the affected slots at zero instead of raising.
        If EXE_Mode Then
            On Error Resume Next
        End If

        ' FileVersion drives every branch below, so it must be current before the Select.
        Call GetVersion()
        ' Fixed header record count per version; the mapping below reads slots past 31 only for
        ' versions whose count reaches them.
        Select Case FileVersion
            Case 1
                NumGeneralHeaderLines = 0
            Case 2
                NumGeneralHeaderLines = 31
            Case 3
                NumGeneralHeaderLines = 39
            Case 4
                ' Version 4 has two layouts, told apart by the application number written in the
                ' file: 41 records for appNumberFathom and 43 for appNumberArrow, whose two extra
                ' slots hold fluid counts.
                Call GetAppNumAndVersionWritten(XTSVersion, XTSVerNumber)
                Select Case XTSVersion
                    Case appNumbers.appNumberFathom
                        NumGeneralHeaderLines = 41
                    Case appNumbers.appNumberArrow
                        NumGeneralHeaderLines = 43
                End Select
            Case 5
                NumGeneralHeaderLines = 47
            Case 6
                NumGeneralHeaderLines = 50
            Case 7
                NumGeneralHeaderLines = 52
            Case 8
                NumGeneralHeaderLines = 53
            Case 9
                NumGeneralHeaderLines = 55
            Case 10, 11, 12 'This group before the first calculation of unfull pipe capacity
                NumGeneralHeaderLines = 55
            Case 13
                NumGeneralHeaderLines = 56
            Case 14, 15
                NumGeneralHeaderLines = 57
            Case 16
                NumGeneralHeaderLines = 58
            Case Else
                Return False
        End Select

        ' Record 1 is not read here. Binary mode reads by record number, but ASCII mode reads
        ' lines in sequence and converts each one to Single, so slot j only matches record j if
        ' the reader is already past the first line.
        For j = 2 To NumGeneralHeaderLines
            If Not ASCIIFile Then
                FileGet(OutFileNum, Values(j), j)
            Else
                FileLine = LineInput(OutFileNum)
                Values(j) = FileLine
            End If
        Next j

        ' Slots 5 to 31 mean the same in every version; from here on, any field set under a
        ' version test keeps its previous value when reading an older file.
        NumPipesInFile = Values(5)
        NumParamsPerPipeStatic = CInteger(Values(6), False)
        NumParamsPerPipe = CInteger(Values(7), False)
        NumJctsInFile = Values(8)
        NumParamsPerJctStatic = CInteger(Values(9), False)
        NumParamsPerJct = CInteger(Values(10), False)
        NumPumpsInFile = Values(11)
        NumParamsPerPump = CInteger(Values(12), False)
        NumValvesInFile = Values(13)
        NumParamsPerValve = CInteger(Values(14), False)
        NumHexsInFile = Values(15)
        NumParamsPerHex = CInteger(Values(16), False)
        NumTanksInFile = Values(17)
        NumParamsPerTank = CInteger(Values(18), False)
        ' Slot 58 exists only in version 16 headers, so older files leave NumParamsPerPipeHT as it
        ' was.
        If (FileVersion >= 16) Then
            NumParamsPerPipeHT = CInteger(Values(58), False)
        End If
        NumGSCVariables = Values(19)
        NumGSCGoals = Values(20)
        NumDataSets = Values(21)
        VarPropsSetting = CInteger(Values(22), False)
        PAmbient = Values(23)
        XTSFlag = CInteger(Values(24), False)
        GSCFlag = CInteger(Values(25), False)
        SizingFlag = CInteger(Values(26), False)
        NumTimeSteps = Values(27)
        Frequency = Values(28)
        DeltaTime = Values(29)
        StartTime = Values(30)
        StopTime = Values(31)
        ' Slots 40 and 41 are shared. From version 5 they hold SSLFlag and NumParamsPerSlurry,
        ' while in version 4 they hold either fluid counts or cost-report counts, depending on the
        ' application number.
        If FileVersion >= 5 Then
            SSLFlag = CInteger(Values(40), False)
            NumParamsPerSlurry = CInteger(Values(41), False)
        Else
        End If
        If FileVersion >= 3 Then
            NumOptPipesInFile = CInteger(Values(32), False)
            NumParamsPerOptPipe = CInteger(Values(33), False)
            NumOptPumpsInFile = CInteger(Values(34), False)
            NumParamsPerOptPump = CInteger(Values(35), False)
            NumOptCVsInFile = CInteger(Values(36), False)
            NumParamsPerOptCV = CInteger(Values(37), False)
            NumOptGenJctsInFile = CInteger(Values(38), False)
            NumParamsPerOptGenJct = CInteger(Values(39), False)
        End If
        ' Fluid counts sit in slots 40-43 in the version 4 appNumberArrow layout and in slots
        ' 42-45 from version 5 on; other files do not set them here.
        If FileVersion = 4 And XTSVersion = appNumbers.appNumberArrow Then
            FileFluidSource = CInteger(Values(40), False)
            NumPureFluidsInFile = CInteger(Values(41), False)
            NumFluidPramsPerPipe = CInteger(Values(42), False)
            NumFluidPramsPerJct = CInteger(Values(43), False)
        ElseIf FileVersion >= 5 Then
            FileFluidSource = CInteger(Values(42), False)
            NumPureFluidsInFile = CInteger(Values(43), False)
            NumFluidPramsPerPipe = CInteger(Values(44), False)
            NumFluidPramsPerJct = CInteger(Values(45), False)
        Else
        End If
        ' The other version 4 layout has only 41 records, so its two cost-report counts occupy
        ' slots 40 and 41.
        If FileVersion = 4 And XTSVersion <> appNumbers.appNumberArrow Then
            NumParamsPerPipeCostReport = CInteger(Values(40), False)
            NumParamsPerJctCostReport = CInteger(Values(41), False)
        ElseIf FileVersion >= 5 Then
            NumParamsPerPipeCostReport = CInteger(Values(46), False)
            NumParamsPerJctCostReport = CInteger(Values(47), False)
        Else
        End If
        If FileVersion >= 6 Then
            PAmbientVariation = CInteger(Values(48), False)
            SubZeroDensity = Values(49)
            NumPAmbientTablePairs = CInteger(Values(50), False)
            ' The table object is replaced even when NumPAmbientTablePairs is zero, so a table
            ' from an earlier read does not carry over for version 6 or later files.
            PAmbientTable = New RawDataSet
        Else
        End If
        If FileVersion >= 7 Then
            CavitationModelUsed = CInteger(Values(51), False)
            PipeOutputSupportsPartiallyFull = Values(52)
        Else
        End If
        If FileVersion >= 8 Then
            TotalNumDARecords = CInteger(Values(53), False)
            NumDARecs = ComponentData.DesignAlertMgr.GetTotalDAOutputRecords()
        Else
        End If
        If FileVersion >= 9 Then
            NumForceSets = CInteger(Values(54), False)
            NumParmsPerForceSet = CInteger(Values(55), False)
        Else
        End If
        ' Unlike the fields above, these are reset first, so a file before version 13 reads with
        ' no axial-point parameters and the table marked not done.
        NumAxPointParams = 0
        OverallTotalAxPointRecs = 0
        AxPointTableDone = False
        If FileVersion >= 13 Then
            NumAxPointParams = CInteger(Values(56), False)
        Else
        End If
        ' Likewise reset, so files before version 14 report mode 0.
        FilePipeRadialTempMode = 0
        If FileVersion >= 14 Then
            FilePipeRadialTempMode = CInteger(Values(57), False)
        Else
        End If

        ' The ambient-pressure table follows the general header as (time, pressure) pairs, with
        ' pair i at records NumGeneralHeaderLines + 2i - 1 and + 2i. For a version 6 file with 50
        ' header records and 3 pairs, the pairs are records 51-52, 53-54 and 55-56.
        If FileVersion >= 6 Then
            If NumPAmbientTablePairs > 0 Then
                Dim ETime As Single, TablePAmbient As Single
                For i = 1 To NumPAmbientTablePairs
                    If Not ASCIIFile Then
                        FileGet(OutFileNum, ETime, NumGeneralHeaderLines + i * 2 - 1)
                        FileGet(OutFileNum, TablePAmbient, NumGeneralHeaderLines + i * 2)
                    Else
                        FileLine = LineInput(OutFileNum)
                        ETime = FileLine
                        FileLine = LineInput(OutFileNum)
                        TablePAmbient = FileLine
                    End If
                    ' Pairs are appended in file order, and the table is converted to solver units
                    ' once, after the last pair is added.
                    PAmbientTable.AddXYData(ETime, TablePAmbient, 1, 0, False)
                Next i
                PAmbientTable.SetupArraysInSolverUnits(-1, -1, -1, False, -1)
                ' Extended past the table (to 56 in the example above), so afterwards it counts
                ' every header record, table included.
                NumGeneralHeaderLines = NumGeneralHeaderLines + NumPAmbientTablePairs * 2
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets the component and parameter counts for writing from the current model, not from a file,
    ''' using each output parameter definition's archive level to decide whether it is archived and
    ''' where.
    ''' </summary>
    Private Sub SetupOutputOrder()
        Dim TempOutput As Boolean

        Dim VarPropsNoFluid As Boolean
        Dim HeatTransfer As Boolean
        Dim n As Integer

        If EXE_Mode Then
            On Error Resume Next
        End If

        ' Fixed choices for this layout: parameters archived only for variable properties are left
        ' out, and heat-transfer parameters are included.
        VarPropsNoFluid = False
        HeatTransfer = True

        ' Included pipe parameters get positions 1, 2, ... in PipeParamRecOrder in order of n, and
        ' excluded entries keep their default after ReDim. Static-area parameters are numbered
        ' separately in PipeParamRecOrderStatic and do not count toward NumParamsPerPipe. Example:
        ' if parameters 1 and 3 are Always, 2 is StaticArea and 4 is VarProps, then parameters 1
        ' and 3 get positions 1 and 2, parameter 2 gets static position 1, and NumParamsPerPipe
        ' becomes 2.
        NumPipesInFile = MaxPipeIndex
        NumParamsPerPipe = 0
        ReDim PipeParamRecOrder(196)
        NumParamsPerPipeStatic = 0
        ReDim PipeParamRecOrderStatic(196)
        For n = 1 To 196
            TempOutput = False
            Select Case PipeOutputParams(n).ArchiveTransient
                Case archivelevelEnum.archivelevelStaticArea
                    NumParamsPerPipeStatic = NumParamsPerPipeStatic + 1
                    PipeParamRecOrderStatic(n) = NumParamsPerPipeStatic

                Case archivelevelEnum.archivelevelAlways
                    TempOutput = True

                Case archivelevelEnum.archivelevelVarProps
                    TempOutput = VarPropsNoFluid

                Case archivelevelEnum.archivelevelHeatTransfer
                    TempOutput = HeatTransfer

                Case archivelevelEnum.archivelevelXTS
                    If XTSEnabled Then TempOutput = True
            End Select
            If TempOutput Then
                NumParamsPerPipe = NumParamsPerPipe + 1
                PipeParamRecOrder(n) = NumParamsPerPipe
            End If
        Next n

        ' Junctions follow the pipe scheme, with 69 parameter definitions and their own static
        ' numbering.
        NumJctsInFile = MaxJctIndex
        NumParamsPerJct = 0
        ReDim JctParamRecOrder(69)
        NumParamsPerJctStatic = 0
        ReDim JctParamRecOrderStatic(69)
        For n = 1 To 69
            TempOutput = False
            Select Case JctOutputParams(n).ArchiveTransient
                Case archivelevelEnum.archivelevelStaticArea
                    NumParamsPerJctStatic = NumParamsPerJctStatic + 1
                    JctParamRecOrderStatic(n) = NumParamsPerJctStatic

                Case archivelevelEnum.archivelevelAlways
                    TempOutput = True

                Case archivelevelEnum.archivelevelVarProps
                    TempOutput = VarPropsNoFluid

                Case archivelevelEnum.archivelevelHeatTransfer
                    TempOutput = HeatTransfer

                Case archivelevelEnum.archivelevelXTS
                    ' Unlike the other groups, junction XTS parameters also require the transient
                    ' XTS analysis type.
                    If XTSEnabled And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then _
                        TempOutput = True
            End Select
            If TempOutput Then
                NumParamsPerJct = NumParamsPerJct + 1
                JctParamRecOrder(n) = NumParamsPerJct
            End If
        Next n

        NumParamsPerPump = 0
        ReDim PumpParamRecOrder(55)
        ' Pumps, valves, heat exchangers and tanks have no static numbering, so StaticArea
        ' parameters are simply excluded. With no components of a type, the loop is skipped and
        ' its parameter count stays 0.
        NumPumpsInFile = NumberOfComponentTypes(objtypesEnum.objtypePump)
        If NumPumpsInFile > 0 Then
            For n = 1 To 55
                TempOutput = False
                Select Case PumpSumOutputParams(n).ArchiveTransient
                    Case archivelevelEnum.archivelevelStaticArea

                    Case archivelevelEnum.archivelevelAlways
                        TempOutput = True

                    Case archivelevelEnum.archivelevelVarProps
                        TempOutput = VarPropsNoFluid

                    Case archivelevelEnum.archivelevelHeatTransfer
                        TempOutput = HeatTransfer

                    Case archivelevelEnum.archivelevelXTS
                        If XTSEnabled Then TempOutput = True
                End Select
                If TempOutput Then
                    NumParamsPerPump = NumParamsPerPump + 1
                    PumpParamRecOrder(n) = NumParamsPerPump
                End If
            Next n
        End If

        NumParamsPerValve = 0
        ReDim ValveParamRecOrder(26)
        ' Safety valves are counted twice, so each one adds twice NumParamsPerValve to the
        ' per-step total.
        NumValvesInFile = NumberOfComponentTypes(objtypesEnum.objtypeCheckValve) + NumberOfComponentTypes(objtypesEnum.objtypePRV) + _
                          NumberOfComponentTypes(objtypesEnum.objtypePRVReliefCV) + NumberOfComponentTypes(objtypesEnum.objtypeControlValve) + 2 * NumberOfComponentTypes(objtypesEnum.objtypeSafetyValve)
        If NumValvesInFile > 0 Then
            For n = 1 To 26
                TempOutput = False
                Select Case ValveSumOutputParams(n).ArchiveTransient
                    Case archivelevelEnum.archivelevelStaticArea

                    Case archivelevelEnum.archivelevelAlways
                        TempOutput = True

                    Case archivelevelEnum.archivelevelVarProps
                        TempOutput = VarPropsNoFluid

                    Case archivelevelEnum.archivelevelHeatTransfer
                        TempOutput = HeatTransfer

                    Case archivelevelEnum.archivelevelXTS
                        If XTSEnabled Then TempOutput = True
                End Select
                If TempOutput Then
                    NumParamsPerValve = NumParamsPerValve + 1
                    ValveParamRecOrder(n) = NumParamsPerValve
                End If
            Next n
        End If

        NumParamsPerHex = 0
        ReDim HexParamRecOrder(22)
        NumHexsInFile = NumberOfComponentTypes(objtypesEnum.objtypeHeatEx)
        If NumHexsInFile > 0 Then
            For n = 1 To 22
                TempOutput = False
                Select Case HexSumOutputParams(n).ArchiveTransient
                    Case archivelevelEnum.archivelevelStaticArea

                    Case archivelevelEnum.archivelevelAlways
                        TempOutput = True

                    Case archivelevelEnum.archivelevelVarProps
                        TempOutput = VarPropsNoFluid

                    Case archivelevelEnum.archivelevelHeatTransfer
                        TempOutput = HeatTransfer

                    Case archivelevelEnum.archivelevelXTS
                        If XTSEnabled Then TempOutput = True
                End Select
                If TempOutput Then
                    NumParamsPerHex = NumParamsPerHex + 1
                    HexParamRecOrder(n) = NumParamsPerHex
                End If
            Next n
        End If

        NumParamsPerTank = 0
        ReDim TankParamRecOrder(16)
        NumTanksInFile = NumberOfComponentTypes(objtypesEnum.objtypeTank)
        If NumTanksInFile > 0 Then
            For n = 1 To 16
                TempOutput = False
                Select Case TankSumOutputParams(n).ArchiveTransient
                    Case archivelevelEnum.archivelevelStaticArea

                    Case archivelevelEnum.archivelevelAlways
                        TempOutput = True

                    Case archivelevelEnum.archivelevelVarProps
                        TempOutput = VarPropsNoFluid

                    Case archivelevelEnum.archivelevelHeatTransfer
                        TempOutput = HeatTransfer

                    Case archivelevelEnum.archivelevelXTS
                        If XTSEnabled Then TempOutput = True
                End Select
                If TempOutput Then
                    NumParamsPerTank = NumParamsPerTank + 1
                    TankParamRecOrder(n) = NumParamsPerTank
                End If
            Next n
        End If

        ' Pipe heat-transfer parameters are included only at the Always and HeatTransfer levels;
        ' VarProps and XTS entries stay out whatever XTSEnabled is.
        NumParamsPerPipeHT = 0
        ReDim PipeHTParamRecOrder(30)
        For n = 1 To 30
            TempOutput = False
            Select Case PipeHTOutputParams(n).ArchiveTransient
                Case archivelevelEnum.archivelevelStaticArea

                Case archivelevelEnum.archivelevelAlways
                    TempOutput = True
                Case archivelevelEnum.archivelevelVarProps

                Case archivelevelEnum.archivelevelHeatTransfer
                    TempOutput = HeatTransfer

                Case archivelevelEnum.archivelevelXTS

            End Select
            If TempOutput Then
                NumParamsPerPipeHT = NumParamsPerPipeHT + 1
                PipeHTParamRecOrder(n) = NumParamsPerPipeHT
            End If
        Next n

        NumGSCVariables = 0
        NumGSCGoals = 0

        ' Optimisation output covers only pipes whose IsPipeDiscreteOrDependent is true, and only
        ' when automated sizing is used. The other optimisation groups, slurry and GSC counts are
        ' zero in this layout.
        If IsAutomatedSizingUsedAny() Then
            NumParamsPerOptPipe = 0
            ReDim OptPipeParamRecOrder(19)
            NumOptPipesInFile = 0
            For n = 1 To MaxPipeIndex
                If PipeObj(n).IsPipeDiscreteOrDependent Then NumOptPipesInFile = NumOptPipesInFile + 1
            Next n
            If NumOptPipesInFile > 0 Then
                For n = 1 To 19
                    TempOutput = False
                    Select Case PipeOptOutputParams(n).ArchiveTransient
                        Case archivelevelEnum.archivelevelStaticArea

                        Case archivelevelEnum.archivelevelAlways
                            TempOutput = True

                        Case archivelevelEnum.archivelevelVarProps
                            TempOutput = VarPropsNoFluid

                        Case archivelevelEnum.archivelevelHeatTransfer
                            TempOutput = HeatTransfer

                        Case archivelevelEnum.archivelevelXTS
                            If XTSEnabled Then TempOutput = True
                    End Select
                    If TempOutput Then
                        NumParamsPerOptPipe = NumParamsPerOptPipe + 1
                        OptPipeParamRecOrder(n) = NumParamsPerOptPipe
                    End If
                Next n
            End If
        Else
            NumParamsPerOptPipe = 0
            NumOptPipesInFile = 0
        End If

        NumOptPumpsInFile = 0
        NumParamsPerOptPump = 0
        NumOptCVsInFile = 0
        NumParamsPerOptCV = 0
        NumOptGenJctsInFile = 0
        NumParamsPerOptGenJct = 0
        NumParamsPerSlurry = 0

        FileFluidSource = ComponentData.SystemData.ProjectFluid(1).FluidType
        NumPureFluidsInFile = GetNumberOfPureChempakRefpropFluids()
        ' Set only for the two single-pure fluid types; any other fluid type leaves
        ' PureFluidIDSplitCount at its previous value.
        If FileFluidSource = FluidTypeEnum.FluidTypeSinglePureChempak Then
            PureFluidIDSplitCount = 1
        ElseIf FileFluidSource = FluidTypeEnum.FluidTypeSinglePureRefProp Then
            PureFluidIDSplitCount = 3
        End If

        ' PureFluidID is sized 0 to the fluid count and filled from 1, so slot 0 is unused. The
        ' fixed parameter ID lists below are counted once per pure fluid in the per-step total.
        If NumPureFluidsInFile > 0 Then
            ReDim PureFluidID(0 To NumPureFluidsInFile)
            For n = 1 To NumPureFluidsInFile
                PureFluidID(n) = GetPureFluidIR(n)
            Next n


            NumFluidPramsPerPipe = 6
            ReDim FluidPipeParamID(NumFluidPramsPerPipe)
            FluidPipeParamID(1) = 56 'Viscosity
            FluidPipeParamID(2) = 57 'Reynolds Number
            FluidPipeParamID(3) = 123 'Inlet fluid mass fraction
            FluidPipeParamID(4) = 124 'Outlet fluid mass fraction
            FluidPipeParamID(5) = 125 'Inlet base fluid mass fraction
            FluidPipeParamID(6) = 126 'Outlet base fluid mass fraction

            NumFluidPramsPerJct = 2
            ReDim FluidJctParamID(NumFluidPramsPerJct)
            FluidJctParamID(1) = 31 'Enthalpy
            FluidJctParamID(2) = 32 'Mass fraction
        Else
            NumFluidPramsPerPipe = 0
            NumFluidPramsPerJct = 0
        End If

        ' Values written per calculation step, with static-area parameters excluded; heat-transfer
        ' and slurry values count per pipe, and fluid values per component per pure fluid.
        ' Example: 10 pipes with 5 parameters and 8 junctions with 3 give 50 + 24. With 2 pure
        ' fluids, the fluid terms add 10 × 2 × 6 = 120 and 8 × 2 × 2 = 32.
        NumPointsPerCalculationStep = NumPipesInFile * NumParamsPerPipe + _
                                      NumJctsInFile * NumParamsPerJct + _
                                      NumPumpsInFile * NumParamsPerPump + _
                                      NumValvesInFile * NumParamsPerValve + _
                                      NumHexsInFile * NumParamsPerHex + _
                                      NumTanksInFile * NumParamsPerTank + _
                                      NumPipesInFile * NumParamsPerPipeHT + _
                                       NumGSCVariables + _
                                       NumGSCGoals + _
                                       NumOptPipesInFile * NumParamsPerOptPipe + _
                                       NumOptPumpsInFile * NumParamsPerOptPump + _
                                       NumOptCVsInFile * NumParamsPerOptCV + _
                                       NumOptGenJctsInFile * NumParamsPerOptGenJct + _
                                       NumPipesInFile * NumParamsPerSlurry + _
                                       NumPipesInFile * NumPureFluidsInFile * NumFluidPramsPerPipe + _
                                       NumJctsInFile * NumPureFluidsInFile * NumFluidPramsPerJct


    End Sub

    ''' <summary>
    ''' Writes three blocks: pipe costs, junction costs, then pipe added-loss costs. Within a block,
    ''' cost types run from Material to TotalCombined, and each type with a positive entry in the
    ''' cost-report order array gets one value per component in index order. Example: with 2 flagged
    ''' pipe types and 5 pipes, the first block holds 10 values, 5 per type.
    ''' </summary>
    Friend Sub WriteCostReportData()
        Dim value As Single
        Dim [cType] As optobjCostTypeEnum
        Dim PipeIdx As Integer
        ' With no cost-report parameters nothing is written and LastRecord is left unchanged.
        If NumParamsPerPipeCostReport + NumParamsPerJctCostReport = 0 Then Exit Sub

        For [cType] = optobjCostTypeEnum.optobjCostTypeMaterial To optobjCostTypeEnum.optobjCostTotalCombined
            If PipeParamRecOrderCostReport([cType]) > 0 Then
                For PipeIdx = 1 To MaxPipeIndex
                    value = PipeObj(PipeIdx).GetCostForType([cType], objtypesEnum.objtypePipe)
                    If Not ASCIIFile Then
                        ' FilePut without a record number writes at the current position, so the
                        ' blocks follow one another directly after the last value written.
                        FilePut(OutFileNum, value)
                    Else
                        PrintLine(OutFileNum, value)
                    End If
                Next PipeIdx
            End If
        Next [cType]

        For [cType] = optobjCostTypeEnum.optobjCostTypeMaterial To optobjCostTypeEnum.optobjCostTotalCombined
            If JctParamRecOrderCostReport([cType]) > 0 Then
                ' PipeIdx indexes junctions in this loop.
                For PipeIdx = 1 To MaxJctIndex
                    value = JctObj(PipeIdx).GetCostForType([cType])
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, value)
                    Else
                        PrintLine(OutFileNum, value)
                    End If
                Next PipeIdx
            End If
        Next [cType]

        ' Added-loss costs reuse the pipe flags, so they appear for the same cost types as the
        ' first block.
        For [cType] = optobjCostTypeEnum.optobjCostTypeMaterial To optobjCostTypeEnum.optobjCostTotalCombined
            If PipeParamRecOrderCostReport([cType]) > 0 Then
                For PipeIdx = 1 To MaxPipeIndex
                    value = PipeObj(PipeIdx).GetCostForType([cType], objtypesEnum.objtypeAddLoss)
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, value)
                    Else
                        PrintLine(OutFileNum, value)
                    End If
                Next PipeIdx
            End If
        Next [cType]
        ' Seek gives the position of the next write, so LastRecord points just past the last cost
        ' value.
        LastRecord = Seek(OutFileNum)

    End Sub

End Class
