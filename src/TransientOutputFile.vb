' Describes the record layout of one transient output file and gives callers lookups into it. The
' fields hold per-object counts, parameters per object, the starting record of each section, and
' tag-to-index tables for each object kind. ClearFileInfoData zeroes the layout and marks it
' absent, so the layout must be reloaded before the lookups or the checks mean anything.
' CheckMultiScenFile compares this file's time-step settings against values taken from another
' file. GetObjIndexFromTag and GetFluidObjectFromIR turn object tags or fluid IDs into the 1-based
' positions used to reach their data, and dbgConvertFileToASCII dumps the layout and every raw
' record to a text file.
Imports System.IO
Imports System.IO.Directory
Imports System.Math

Partial Friend Class TransientOutputFile
    ' Class that handles access to a transout file
    ' and exposes its data to the various clients

#Region " Class Declarations "

    Private FileVersion As Integer
    Friend FileIsOpen As Boolean
    ''' <summary>
    ''' ClearFileInfoData sets this False, so True means the counts and section starts below
    ''' describe the currently loaded file.
    ''' </summary>
    Friend FileInfoExists As Boolean
    ''' <summary>
    ''' ClearFileInfoData resets this to False along with the layout, so any axial point table built
    ''' for an earlier file is treated as not yet built.
    ''' </summary>
    Private AxPointTableDone As Boolean
    Friend OutFileName As String
    ''' <summary>
    ''' VB file number that dbgConvertFileToASCII reads records from with FileGet and EOF, so it
    ''' must refer to a file that is already open when that method runs.
    ''' </summary>
    Private OutFileNum As Integer
    Private RecordLength As Integer
    Private ASCIIFile As Boolean
    Friend ScenarioIndexForFile As Integer

    ' These values are common to all Runs
    Private NumGeneralHeaderLines As Integer
    Private NumPAmbientTablePairs As Integer
    ''' <summary>
    ''' Record numbers at which each section of the file begins. ClearFileInfoData sets all of them
    ''' to zero, so a zero here means the layout has not been loaded or was cleared.
    ''' </summary>
    Private StartingSumTagRecord As Long
    Private StartingPipeInputRecord As Long
    Private StartingJctInputRecord As Long
    Private StartingTransWHDescRecord As Long
    Private StartingStaticRecord As Long
    Private StartingTransRecord As Long
    Private StartingTransWHRecord As Long
    Private StartingWHSummaryRecord As Long
    Private TotalPipeWHSumRecords As Long
    Private StartingDesignAlertRecord As Long
    Private StartingForceSetMaxMinRecord As Long
    Private StartingCostReportRecord As Long
    Private StartingRunCompleteRecord As Long

    ''' <summary>
    ''' Records per calculation step, per water-hammer step and per pipe in the water-hammer
    ''' summary. These let a reader step from a section start to the block of records it needs, and
    ''' ClearFileInfoData resets them to zero.
    ''' </summary>
    Private NumPointsPerCalculationStep As Long
    Private NumPointsPerTransWHStep As Long
    Private NumWHSummaryRecPerPipe As Long
    Private ForcePartOffset As Long

    ' These values are populated from the data datatables
    Private OrigFileAppNum As GlobalDeclarations.appNumbers ' General_Header
    Private OrigFileAppVer As Integer ' //"v.rr" - All other digits are dropped ' General_Header
    'version = 3, release  = 0, modification_Level = 3000 => versionRelease = 30
    Private PipeInputRec() As Long
    Private PipeInputData As List(Of PipeInputStruct)

    Private PipeLenElev As Dictionary(Of String, Tuple(Of Single, Single))
    Private PipeZSecDict As Dictionary(Of Integer, List(Of Single))

    Private JctInputRec() As Long
    Private JctInputData As List(Of JctInputStruct)

    Private NumPipesInFile As Integer
    ''' <summary>
    ''' Maps a pipe tag to its index. GetObjIndexFromTag answers pipe, slurry and pipe HT requests
    ''' from this one table, so those three object kinds share pipe indexing.
    ''' </summary>
    Friend PipeTagTable As Dictionary(Of Integer, Integer) ' Hashtable ' PipeTag, PipeIndex
    Friend PipeIndexTable As Dictionary(Of Integer, Integer) ' Hashtable ' PipeTag, PipeIndex

    Private NumParamsPerPipe As Integer
    ''' <summary>
    ''' Order of the per-pipe parameters inside a step's record block. NumParamsPerPipe gives the
    ''' count, and the debug dump prints only that count.
    ''' </summary>
    Private PipeParamRecOrder() As Integer
    Private NumParamsPerPipeStatic As Integer
    Private PipeParamRecOrderStatic() As Integer

    Private NumJctsInFile As Integer
    Friend JctTagTable As Dictionary(Of Integer, Integer) ' Hashtable 'Jct Tag, Jct index
    Friend JctIndexTable As Dictionary(Of Integer, Integer) '
    Private NumParamsPerJct As Integer
    Private JctParamRecOrder() As Integer
    Private NumParamsPerJctStatic As Integer
    Private JctParamRecOrderStatic() As Integer

    Private NumPumpsInFile As Integer
    ''' <summary>
    ''' Same tag-to-index role as the pipe and junction tables, used by GetObjIndexFromTag for pump
    ''' requests.
    ''' </summary>
    Private PumpTagTable As Dictionary(Of Integer, Integer) ' Hashtable 'Pump Tag, Pump index
    Private PumpObjIndex() As Integer ' Identical to array PackagedPumpTags()
    Private NumParamsPerPump As Integer
    Private PumpParamRecOrder() As Integer

    Private NumValvesInFile As Integer
    Private ValveTagTable As Dictionary(Of Integer, Integer) ' Hashtable 'Valve Tag, Valve index
    Private ValveObjIndex() As Integer ' Identical to array PackagedValveTags()
    Private NumParamsPerValve As Integer
    Private ValveParamRecOrder() As Integer

    Private NumHexsInFile As Integer
    Private HexTagTable As Dictionary(Of Integer, Integer) ' Hashtable 'Hex Tag, Hex index
    Private HexObjIndex() As Integer ' Identical to array PackagedHexTags()
    Private NumParamsPerHex As Integer
    Private HexParamRecOrder() As Integer

    Private NumTanksInFile As Integer
    Private TankTagTable As Dictionary(Of Integer, Integer) ' Hashtable 'Tank Tag, Tank index
    Private TankObjIndex() As Integer ' Identical to array PackagedTankTags()
    Private NumParamsPerTank As Integer
    Private TankParamRecOrder() As Integer

    Private NumParamsPerPipeHT As Integer
    Private PipeHTParamRecOrder() As Integer

    Private NumGSCVariables As Integer
    Private GSCVariableTags() As Integer
    Private GSCVariableParamRecOrder() As Integer

    Private NumGSCGoals As Integer
    Private GSCGoalTags() As Integer
    Private GSCGoalParamRecOrder() As Integer
    Private NumDataSets As Integer

    Private VarPropsSetting As fluidVariablePropertiesEnum
    Friend PAmbient As Single
    Friend PAmbientVariation As Integer
    Private SubZeroDensity As Single
    Private PAmbientTable As RawDataSet
    Private CavitationModelUsed As Integer
    Private PipeOutputSupportsPartiallyFull As Integer
    Friend XTSFlag As Integer
    Private GSCFlag As Integer
    Private SizingFlag As Integer
    Private SSLFlag As Integer
    Private NumTimeSteps As Integer
    Private Frequency As Integer
    Private DeltaTime As Single
    Private StartTime As Single
    Private StopTime As Single
    '
    ' General Header
    '

    ' PipeParamsOptimized // Section 1 "ID OptPipes and Required Input PropsVars
    '
    Private NumOptPipesInFile As Integer
    ''' <summary>
    ''' Unlike the typed dictionaries above, this table is an untyped Hashtable. Its Item returns an
    ''' Object, which GetObjIndexFromTag converts to Integer on return.
    ''' </summary>
    Private OptPipeTagTable As Hashtable ' 'OptPipeTag, OptPipeIndex
    Private OptPipeObjIndex() As Integer ' Identical to array OptimizedPipeTags()
    Private NumParamsPerOptPipe As Integer
    Private OptPipeParamRecOrder() As Integer
    '
    ' PumpParamsOptimized
    '
    Private NumOptPumpsInFile As Integer
    Private OptPumpTagTable As Hashtable ' 'OptPumpTag, OptPumpIndex
    Private OptPumpObjIndex() As Integer ' Identical to array OptimizedPumpTags()
    Private NumParamsPerOptPump As Integer
    Private OptPumpParamRecOrder() As Integer
    '
    ' CVParamsOptimized
    '
    Private NumOptCVsInFile As Integer
    Private OptCVTagTable As Hashtable ' 'OptCVTag, OptCVIndex
    Private OptCVObjIndex() As Integer ' Identical to array OptimizedCVTags()
    Private NumParamsPerOptCV As Integer
    Private OptCVParamRecOrder() As Integer
    '
    ' GenJctParamsOptimized
    '
    Private NumOptGenJctsInFile As Integer
    Private OptGenJctTagTable As Hashtable ' 'OptGenJctTag, OptGenJctIndex
    Private OptGenJctObjIndex() As Integer ' Identical to array OptGenJctTags()
    Private NumParamsPerOptGenJct As Integer
    Private OptGenJctParamRecOrder() As Integer
    '
    ' SlurryParams
    '
    Private NumParamsPerSlurry As Integer
    Private SlurryParamRecOrder() As Integer
    '
    ' PureFluidVariables 
    '
    Private FileFluidSource As Integer
    Private NumPureFluidsInFile As Integer
    ''' <summary>
    ''' Fluid IDs indexed from 1 to NumPureFluidsInFile. GetFluidObjectFromIR searches only that
    ''' range, so element 0 is never matched and the array needs an upper bound of at least
    ''' NumPureFluidsInFile.
    ''' </summary>
    Private PureFluidID() As Long
    ''' <summary>
    ''' ClearFileInfoData resets this to 1 rather than 0, so a cleared layout still reports one
    ''' split.
    ''' </summary>
    Private PureFluidIDSplitCount As Integer
    Private NumFluidPramsPerPipe As Integer
    Private FluidPipeParamID() As Integer
    Private NumFluidPramsPerJct As Integer
    Private FluidJctParamID() As Integer
    '
    ' Pipe Axial Point Data
    '
    Private NumAxPointParams As Integer
    Private OverallTotalAxPointRecs As Long

    ' the starting rec for a specified pipe
    Private PipeStartRec() As Long
    Private JctStartRec() As Long
    Friend PipeNumComputeSec() As Integer
    Private PipeWHSumStartRec() As Long

    Friend PipeTransWHOutType() As Integer
    Friend PipeNumOutputSections() As Integer
    Friend PipeSecNums(,) As Integer
    Private JctNumTransWHParams() As Integer
    Private WritePressure As Boolean
    Private WriteFlowUp As Boolean
    Private WriteFlowDown As Boolean
    Private WriteVaporVolume As Boolean
    Private WriteReynoldNumUp As Boolean
    Private WriteReynoldNumDown As Boolean
    Private FilePipeRadialTempMode As Integer
    Private PipeNumRadialTemps() As Integer
    Private TotalNumDARecords As Integer
    Private NumForceSets As Integer
    Private NumParmsPerForceSet As Integer
    Private ForceSetIDs() As Integer
    Private NumParamsPerPipeCostReport As Integer
    Private PipeParamRecOrderCostReport() As Integer
    Private NumParamsPerJctCostReport As Integer
    Private JctParamRecOrderCostReport() As Integer   'XStream format not implemented
    Private NumRunCompleteRecords As Integer
    ''' <summary>
    ''' ClearFileInfoData resets this to 0 together with LastRecord.
    ''' </summary>
    Friend RunCompleteStatus As Integer
    Friend LastRecord As Long

    ''' <summary>
    ''' Also used in the debug dump's file name, which it turns into "transout12.asc".
    ''' </summary>
    Private Const NUM_PIPE_TRANSOUT_XSTREAM As Integer = 12
    Private Const NUM_PIPE_TRANSOUT_MAXMIN_XSTREAM As Integer = 21

#End Region

#Region " Functions and Methods "

    ' Check a pre-opened file for consistent time/step data.

    Friend Function CheckMultiScenFile(ByRef CheckSteps As Integer, ByRef CheckFrequency As Integer,
                                       ByRef CheckStartSeconds As Single, ByRef CheckDeltaTimeSeconds As Single
                                       ) As MultiScenErrorEnum

        ' Checks run in a fixed order: steps, then frequency, then start time, then delta time.
        ' Only the first mismatch is reported. For example, if the step counts match but both
        ' frequency and start time differ, the result is multiscenerrorXTSFrequency. The ByRef
        ' arguments are only read here, never changed.
        Dim errState As MultiScenErrorEnum = MultiScenErrorEnum.multiscenerrorNone

        If (Me.NumTimeSteps <> CheckSteps) Then
            errState = MultiScenErrorEnum.multiscenerrorXTSSteps
        ElseIf (Me.Frequency <> CheckFrequency) Then
            errState = MultiScenErrorEnum.multiscenerrorXTSFrequency
        ElseIf (Me.StartTime <> CheckStartSeconds) Then
            errState = MultiScenErrorEnum.multiscenerrorXTSStartTime
        ElseIf (Convert.ToSingle(Me.DeltaTime.ToString) <> CheckDeltaTimeSeconds) Then
            errState = MultiScenErrorEnum.multiscenerrorXTSDeltaTime
        End If

        ' multiscenerrorNone is returned only when all four values agree.
        Return errState

    End Function

    ''' <summary>
    ''' Resets the layout counts, section start records, time data and flags so another file's
    ''' information can be loaded into this object. Tag tables, parameter order arrays and per-pipe
    ''' arrays are not touched here and keep whatever they last held.
    ''' </summary>
    Friend Sub ClearFileInfoData()

        Me.NumGeneralHeaderLines = 0
        Me.StartingSumTagRecord = 0
        Me.StartingTransWHDescRecord = 0
        Me.StartingStaticRecord = 0
        Me.StartingTransRecord = 0
        Me.StartingTransWHRecord = 0
        Me.StartingWHSummaryRecord = 0
        Me.StartingDesignAlertRecord = 0
        Me.StartingCostReportRecord = 0
        Me.StartingPipeInputRecord = 0
        Me.StartingJctInputRecord = 0
        Me.StartingForceSetMaxMinRecord = 0
        Me.StartingRunCompleteRecord = 0
        Me.TotalPipeWHSumRecords = 0
        Me.TotalNumDARecords = 0
        Me.NumPointsPerCalculationStep = 0
        Me.NumPointsPerTransWHStep = 0
        Me.NumWHSummaryRecPerPipe = 0
        Me.NumPipesInFile = 0
        Me.NumParamsPerPipe = 0
        Me.NumParamsPerPipeStatic = 0
        Me.NumJctsInFile = 0
        Me.NumParamsPerJct = 0
        Me.NumParamsPerJctStatic = 0
        Me.NumPumpsInFile = 0
        Me.NumParamsPerPump = 0
        Me.NumValvesInFile = 0
        Me.NumParamsPerValve = 0
        Me.NumHexsInFile = 0
        Me.NumParamsPerHex = 0
        Me.NumTanksInFile = 0
        Me.NumParamsPerTank = 0
        Me.NumParamsPerPipeHT = 0
        Me.NumGSCVariables = 0
        Me.NumGSCGoals = 0
        Me.NumDataSets = 0
        ' XTSFlag comes back to 1, while GSCFlag, SizingFlag and SSLFlag come back to 0, so a
        ' cleared object does not report every flag as off.
        Me.XTSFlag = 1
        Me.GSCFlag = 0
        Me.SizingFlag = 0

        Me.NumTimeSteps = 0
        Me.Frequency = 0
        Me.DeltaTime = 0
        Me.StartTime = 0
        Me.StopTime = 0

        Me.NumOptPipesInFile = 0
        Me.NumParamsPerOptPipe = 0
        Me.NumOptPumpsInFile = 0
        Me.NumParamsPerOptPump = 0
        Me.NumOptCVsInFile = 0
        Me.NumParamsPerOptCV = 0
        Me.NumOptGenJctsInFile = 0
        Me.NumParamsPerOptGenJct = 0
        Me.SSLFlag = 0
        Me.NumParamsPerSlurry = 0
        Me.FileFluidSource = 0
        Me.NumPureFluidsInFile = 0
        Me.NumFluidPramsPerPipe = 0
        Me.NumFluidPramsPerJct = 0
        Me.PureFluidIDSplitCount = 1
        Me.NumParamsPerPipeCostReport = 0
        Me.NumParamsPerJctCostReport = 0
        Me.NumForceSets = 0
        Me.NumParmsPerForceSet = 0
        Me.NumRunCompleteRecords = 0
        Me.RunCompleteStatus = 0
        Me.LastRecord = 0

        ' Marking the info as absent is done last, after every count has been zeroed.
        Me.FileInfoExists = False
        Me.AxPointTableDone = False

    End Sub

    ' This method is used to create an ASCII transout file
    Friend Sub dbgConvertFileToASCII()

        ' For debugging purposes
        Dim dbgFileNum As Integer = FreeFile()
        Dim LineNum As Long
        ' Each record is read into a Single, so each dump line shows that record's bytes read as a
        ' Single, whichever section it belongs to.
        Dim Record As Single

        ' Open the output stream for writing
        FileOpen(dbgFileNum, BuildFilePath("transout" & NUM_PIPE_TRANSOUT_XSTREAM & ".asc", FilePathTypeEnum.filepathLastCalcDir, 0), OpenMode.Output)

        ' The header part of the dump lists the loaded counts, flags and section starts, so each
        ' raw record below can be matched to its section by its record number.
        PrintLine(dbgFileNum, "File Version = " & ToSTR(FileVersion))
        PrintLine(dbgFileNum, "# Pipes = " & ToSTR(NumPipesInFile))
        PrintLine(dbgFileNum, "# Pipe Params = " & ToSTR(NumParamsPerPipe))
        PrintLine(dbgFileNum, "# Pipe Static Params = " & ToSTR(NumParamsPerPipeStatic))

        PrintLine(dbgFileNum, "# Jcts = " & ToSTR(NumJctsInFile))
        PrintLine(dbgFileNum, "# Jct Params = " & ToSTR(NumParamsPerJct))
        PrintLine(dbgFileNum, "# Jct Static Params = " & ToSTR(NumParamsPerJctStatic))

        PrintLine(dbgFileNum, "# Compressors/Fans = " & ToSTR(NumPumpsInFile))
        PrintLine(dbgFileNum, "# Compressors/Fan Params = " & ToSTR(NumParamsPerPump))
        PrintLine(dbgFileNum, "# Valves = " & ToSTR(NumValvesInFile))
        PrintLine(dbgFileNum, "# Valve Params = " & ToSTR(NumParamsPerValve))
        PrintLine(dbgFileNum, "# Hex = " & ToSTR(NumHexsInFile))
        PrintLine(dbgFileNum, "# Hex Params = " & ToSTR(NumParamsPerHex))
        PrintLine(dbgFileNum, "# Tanks = " & ToSTR(NumTanksInFile))
        PrintLine(dbgFileNum, "# Tank Params = " & ToSTR(NumParamsPerTank))
        PrintLine(dbgFileNum, "# Pipe HT Params = " & ToSTR(NumParamsPerPipeHT))
        PrintLine(dbgFileNum, "# Variables = " & ToSTR(NumGSCVariables))
        PrintLine(dbgFileNum, "# Goals = " & ToSTR(NumGSCGoals))

        PrintLine(dbgFileNum, "# Opt Pipes = " & ToSTR(NumOptPipesInFile))
        PrintLine(dbgFileNum, "# Opt Pipes Params = " & ToSTR(NumParamsPerOptPipe))
        PrintLine(dbgFileNum, "# Opt Compresssors/Fans = " & ToSTR(NumOptPumpsInFile))
        PrintLine(dbgFileNum, "# Opt Compresssors/Fan Params = " & ToSTR(NumParamsPerOptPump))
        PrintLine(dbgFileNum, "# Opt CVs = " & ToSTR(NumOptCVsInFile))
        PrintLine(dbgFileNum, "# Opt CV Params = " & ToSTR(NumParamsPerOptCV))
        PrintLine(dbgFileNum, "# Opt Gen Jcts = " & ToSTR(NumOptGenJctsInFile))
        PrintLine(dbgFileNum, "# Opt Gen Jct Params = " & ToSTR(NumParamsPerOptGenJct))
        PrintLine(dbgFileNum, "# Slurry Params = " & ToSTR(NumParamsPerSlurry))

        PrintLine(dbgFileNum, "# Chempak Fluids = " & ToSTR(NumPureFluidsInFile))
        PrintLine(dbgFileNum, "# Pipe Fluid Params = " & ToSTR(NumFluidPramsPerPipe))
        PrintLine(dbgFileNum, "# Jct Fluid Params = " & ToSTR(NumFluidPramsPerJct))

        PrintLine(dbgFileNum, "# Pipe Cost Params = " & ToSTR(NumParamsPerPipeCostReport))
        PrintLine(dbgFileNum, "# Jct Cost Params = " & ToSTR(NumParamsPerJctCostReport))

        PrintLine(dbgFileNum, "NumDataSets = " & ToSTR(NumDataSets))

        PrintLine(dbgFileNum, "NumTimeSteps = " & ToSTR(NumTimeSteps))
        PrintLine(dbgFileNum, "Frequency = " & ToSTR(Frequency))
        PrintLine(dbgFileNum, "DeltaTime = " & ToSTR(DeltaTime))
        PrintLine(dbgFileNum, "StartTime = " & ToSTR(StartTime))
        PrintLine(dbgFileNum, "StopTime = " & ToSTR(StopTime))

        PrintLine(dbgFileNum, "CavitationModelUsed = " & ToSTR(CavitationModelUsed))
        PrintLine(dbgFileNum, "PipeOutputSupportsPartiallyFull = " & ToSTR(PipeOutputSupportsPartiallyFull))

        PrintLine(dbgFileNum, "TotalNumDARecords = " & ToSTR(TotalNumDARecords))
        PrintLine(dbgFileNum, "NumForceSets = " & ToSTR(NumForceSets))
        PrintLine(dbgFileNum, "NumParmsPerForceSet = " & ToSTR(NumParmsPerForceSet))
        PrintLine(dbgFileNum, "NumGeneralHeaderLines = " & ToSTR(NumGeneralHeaderLines))
        PrintLine(dbgFileNum, "NumPAmbientTablePairs = " & ToSTR(NumPAmbientTablePairs))

        PrintLine(dbgFileNum, "StartingSumTagRecord = " & ToSTR(Me.StartingSumTagRecord))
        PrintLine(dbgFileNum, "StartingPipeInputRecord = " & ToSTR(Me.StartingPipeInputRecord))
        PrintLine(dbgFileNum, "StartingJctInputRecord = " & ToSTR(Me.StartingJctInputRecord))
        PrintLine(dbgFileNum, "StartingStaticRecord = " & ToSTR(Me.StartingStaticRecord))
        PrintLine(dbgFileNum, "StartingTransRecord = " & ToSTR(StartingTransRecord))
        PrintLine(dbgFileNum, "StartingTransWHRecord = " & ToSTR(StartingTransWHRecord))
        PrintLine(dbgFileNum, "StartingWHSummaryRecord = " & ToSTR(StartingWHSummaryRecord))
        PrintLine(dbgFileNum, "StartingDesignAlertRecord = " & ToSTR(StartingDesignAlertRecord))
        PrintLine(dbgFileNum, "StartingForceSetMaxMinRecord = " & ToSTR(StartingForceSetMaxMinRecord))
        PrintLine(dbgFileNum, "StartingCostReportRecord = " & ToSTR(StartingCostReportRecord))
        PrintLine(dbgFileNum, "StartingRunCompleteRecord = " & ToSTR(StartingRunCompleteRecord))
        PrintLine(dbgFileNum, "OverallTotalAxPointRecs = " & ToSTR(OverallTotalAxPointRecs))

        PrintLine(dbgFileNum, "NumPointsPerCalculationStep = " & ToSTR(NumPointsPerCalculationStep))
        PrintLine(dbgFileNum, "NumPointsPerTransWHStep = " & ToSTR(NumPointsPerTransWHStep))
        PrintLine(dbgFileNum, "NumWHSummaryRecPerPipe = " & ToSTR(NumWHSummaryRecPerPipe))
        PrintLine(dbgFileNum, "TotalPipeWHSumRecords  = " & ToSTR(TotalPipeWHSumRecords))
        ' The separator marks where the layout summary ends and the raw record listing begins.
        PrintLine(dbgFileNum, "=========================================")
        ' VB random-access record numbers start at 1, so the counter is incremented before each
        ' FileGet. The loop reads forward until EOF on the transient file.
        LineNum = 0
        Do Until EOF(OutFileNum)
            LineNum += 1
            FileGet(OutFileNum, Record, LineNum)
            PrintLine(dbgFileNum, "Rec " & ToSTR(LineNum) & ": " & Record)
        Loop

        ' Only the dump file is closed here. The transient file's handle stays open for the other
        ' readers.
        FileClose(dbgFileNum)

    End Sub

    ''' <summary>
    ''' Resolves an object tag to its index, choosing the table by object type. A missing table or
    ''' an unknown tag returns Nothing, which becomes 0 for an Integer result, so 0 means not found.
    ''' Object types with no Case branch also fall through to RetVal, which is 0. SuggestedIndex is
    ''' accepted but plays no part in any branch.
    ''' </summary>
    Friend Function GetObjIndexFromTag(ByRef ObjectType As TransObjTypeEnum, ByRef Tag As Integer,
                                       Optional ByVal SuggestedIndex As Integer = 0) As Integer
        ' In EXE mode, runtime errors in the lookups are skipped instead of raised, so the caller
        ' still receives a value.
        If EXE_Mode Then
            On Error Resume Next
        End If
        Dim RetVal As Integer = 0

        Select Case ObjectType
            Case TransObjTypeEnum.TransObjTypePipe,
                 TransObjTypeEnum.TransObjTypeSlurry,
                 TransObjTypeEnum.TransObjTypePipeHT
                ' The IsNot Nothing check comes first so that, when the table was never built, the
                ' lookup returns 0 instead of throwing.
                If PipeTagTable IsNot Nothing AndAlso PipeTagTable.ContainsKey(Tag) Then
                    Return PipeTagTable.Item(Tag)
                Else
                    ' In a function returning Integer, Return Nothing gives 0, the same value as
                    ' RetVal's default.
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeJct
                If JctTagTable IsNot Nothing AndAlso JctTagTable.ContainsKey(Tag) Then
                    Return JctTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypePump
                If PumpTagTable IsNot Nothing AndAlso PumpTagTable.ContainsKey(Tag) Then
                    Return PumpTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeValve
                If ValveTagTable IsNot Nothing AndAlso ValveTagTable.ContainsKey(Tag) Then
                    Return ValveTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeHex
                If HexTagTable IsNot Nothing AndAlso HexTagTable.ContainsKey(Tag) Then
                    Return HexTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeTank
                If TankTagTable IsNot Nothing AndAlso TankTagTable.ContainsKey(Tag) Then
                    Return TankTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeOptPipe
                ' The Hashtable returns an Object, which is converted to Integer as it is
                ' returned.
                If OptPipeTagTable IsNot Nothing AndAlso OptPipeTagTable.ContainsKey(Tag) Then
                    Return OptPipeTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeOptPump
                If OptPumpTagTable IsNot Nothing AndAlso OptPumpTagTable.ContainsKey(Tag) Then
                    Return OptPumpTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeOptCV
                If OptCVTagTable IsNot Nothing AndAlso OptCVTagTable.ContainsKey(Tag) Then
                    Return OptCVTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeOptGenJct
                If OptGenJctTagTable IsNot Nothing AndAlso OptGenJctTagTable.ContainsKey(Tag) Then
                    Return OptGenJctTagTable.Item(Tag)
                Else
                    Return Nothing
                End If
            Case TransObjTypeEnum.TransObjTypeChempakIR
                ' Chempak IR tags are looked up through GetFluidObjectFromIR, not here. Outside
                ' EXE mode this branch asserts, and in every mode it returns 0.
                If Not EXE_Mode Then Debug.Assert(False)
        End Select
        Return RetVal
    End Function

    ''' <summary>
    ''' Finds the 1-based position of a fluid ID in PureFluidID, or returns 0 when the ID is absent
    ''' or NumPureFluidsInFile is 0. Example: with PureFluidID(1..3) = 101, 205, 330, Tag 205 and
    ''' SuggestedIndex 3, the guess fails because 330 is not 205, and the loop then returns 2.
    ''' </summary>
    Private Function GetFluidObjectFromIR(ByRef Tag As Long, Optional ByVal SuggestedIndex As Integer = 0) As Integer
        ' Put some logic to check to see if the passed guess is correct and if not
        ' then start the loop
        Dim Index As Integer = 0

        ' A correct positive guess returns at once without scanning. A guess of 0 or less skips
        ' straight to the scan.
        If SuggestedIndex > 0 Then
            ' The suggested index must lie within PureFluidID's bounds, since it is used as an
            ' index before any range check.
            If Me.PureFluidID(SuggestedIndex) = Tag Then
                Return SuggestedIndex
            End If
        End If

        ' Linear scan from 1, so when an ID occurs more than once the lowest matching position
        ' wins.
        For i As Integer = 1 To Me.NumPureFluidsInFile
            If PureFluidID(i) = Tag Then
                Index = i
                Exit For
            End If
        Next
        Return Index
    End Function

#End Region

End Class
