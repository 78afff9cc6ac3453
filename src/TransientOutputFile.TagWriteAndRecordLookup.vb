' Writes object tags into the transient output file during setup, and turns object, parameter and
' time-step requests into record numbers for reading the file back. SetupAndWriteObjectTagsAndIDs
' writes one single-precision value per tag in a fixed group order. It also fills tag-to-index
' dictionaries and per-type index arrays, and its final sum fixes where pipe input records start.
' GetRecord, GetTransWHRecord and GetAxPointRecord each add a section start, a time-step block and
' an offset for the object and parameter, relying on counts, order tables and axial-point lists
' that are set elsewhere in the class. GetMaxMinAxialPointValue reads one axial-point parameter
' across a range of steps and reduces it to a maximum or minimum.
Option Strict Off
Option Explicit On

Imports DevExpress.Utils.Drawing.Helpers
Imports System.Diagnostics.Tracing
Imports System.IO

Partial Friend Class TransientOutputFile

    Private PipeZSecCalculaded As Boolean = False

    ''' <summary>
    ''' Per time step, holds one entry per file pipe (zero-based) with the record of that pipe's
    ''' first axial point; GetAxPointRecord reads it with StepIndex and FilePipeIndex - 1.
    ''' </summary>
    Private AxPointStartRecListByStep As New List(Of List(Of Long))
    ''' <summary>
    ''' Per time step, holds the axial-point count of each file pipe (zero-based); it is the stride
    ''' between one parameter's block and the next for that pipe.
    ''' </summary>
    Private NumPipeAxPointsByStep As New List(Of List(Of Integer))
    ''' <summary>
    ''' Indexed by time step; GetRecord adds entry 0 for XStream files, and for other non-Impulse
    ''' files it adds the entry for the current step when that step is above zero.
    ''' </summary>
    Private AxPointsTotalRecOffsetForStep As New List(Of Long)

    ''' <summary>
    ''' Used to write IDs and tags to files during the setup.
    ''' It also records the file record in which the tags are stored, so we
    ''' Can easily read a certain tag and it's record in the start file to be able
    ''' to load the FlowMaster objects in the same order for automated sizing appliation
    ''' Or in the graphing file to make sure all of the FlowMaster objects are
    ''' Matched correctly to the file objects.
    ''' </summary>
    Private Sub SetupAndWriteObjectTagsAndIDs()

        Dim FileJct As Integer
        Dim FilePipe As Integer
        Dim ObjIndex As Integer

        'Write all Object IDs (tags)
        If EXE_Mode Then On Error Resume Next '

        'Output the tags for each type of object in Order
        PipeTagTable = New Dictionary(Of Integer, Integer)
        ' Pipe tags are written first, one record each. The dictionary maps each tag to its
        ' 1-based file pipe index so a tag read later can be matched to its slot. In EXE mode a
        ' failing statement, such as Add with a tag already present (which throws), is skipped and
        ' the loop goes on.
        For FilePipe = 1 To MaxPipeIndex
            PipeTagTable.Add(PipeObj(FilePipe).Number, FilePipe)
            If Not ASCIIFile Then
                ' FilePut writes the tag as a 4-byte single at the current file position, the same
                ' size as the RecordLength of 4 set at construction; ASCII output writes one line
                ' per tag instead.
                FilePut(OutFileNum, CSng(PipeObj(FilePipe).Number))
            Else
                PrintLine(OutFileNum, CSng(PipeObj(FilePipe).Number))
            End If
        Next FilePipe
        ' Junction tags follow the pipes, each mapped to its file junction index; every junction
        ' is written here, so the pump, valve, hex and tank junctions appear again in their own
        ' groups below.
        JctTagTable = New Dictionary(Of Integer, Integer)
        For FileJct = 1 To MaxJctIndex
            JctTagTable.Add(JctObj(FileJct).Number, FileJct)
            If ASCIIFile = False Then
                FilePut(OutFileNum, CSng(JctObj(FileJct).Number))
            Else
                PrintLine(OutFileNum, CSng(JctObj(FileJct).Number))
            End If
        Next FileJct

        ' Each subgroup table maps a tag to a 1-based position within the group, and the ObjIndex
        ' array maps that position back to the file junction index. For example, if junctions 4
        ' and 9 have JctType 17, PumpTagTable gets tag(4)->1 and tag(9)->2, with PumpObjIndex(1)=4
        ' and PumpObjIndex(2)=9.
        PumpTagTable = New Dictionary(Of Integer, Integer)
        ' Sized from the count held elsewhere in the class; slot 0 stays unused because positions
        ' start at 1.
        ReDim PumpObjIndex(NumPumpsInFile)
        ObjIndex = 0
        For FileJct = 1 To MaxJctIndex
            If JctObj(FileJct).JctType = 17 Then
                ObjIndex = ObjIndex + 1
                PumpTagTable.Add(JctObj(FileJct).Number, ObjIndex)
                PumpObjIndex(ObjIndex) = FileJct
                If Not ASCIIFile Then
                    FilePut(OutFileNum, CSng(JctObj(FileJct).Number))
                Else
                    PrintLine(OutFileNum, CSng(JctObj(FileJct).Number))
                End If
            End If
        Next FileJct
        ' A mismatch between the pumps found and the expected count is only logged; the method
        ' continues, and the record offsets below still use NumPumpsInFile.
        If PumpTagTable.Count <> NumPumpsInFile Then
            WriteLog()
        End If

        ValveTagTable = New Dictionary(Of Integer, Integer)
        ReDim ValveObjIndex(NumValvesInFile)
        ObjIndex = 0
        For FileJct = 1 To MaxJctIndex
            Select Case JctObj(FileJct).JctType
                ' Junctions of these types each take one valve position;
                ' NUM_PIPE_TRANSOUT_MAXMIN_XSTREAM is used here as a type value.
                Case 8, 9, 10, NUM_PIPE_TRANSOUT_MAXMIN_XSTREAM, 27

                    ObjIndex = ObjIndex + 1
                    ValveTagTable.Add(JctObj(FileJct).Number, ObjIndex)
                    ValveObjIndex(ObjIndex) = FileJct
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(JctObj(FileJct).Number))
                    Else
                        PrintLine(OutFileNum, CSng(JctObj(FileJct).Number))
                    End If

            End Select

            ' A JctType 27 junction gets a second valve position straight after its first. The key
            ' is the negated tag and ValveObjIndex holds the negated file index, so the two
            ' entries can be told apart, while the value written is the plain tag both times. The
            ' count check below therefore expects such junctions to be counted twice.
            If JctObj(FileJct).JctType = 27 Then
                ObjIndex = ObjIndex + 1
                ValveTagTable.Add(-JctObj(FileJct).Number, ObjIndex)
                ValveObjIndex(ObjIndex) = -FileJct
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(JctObj(FileJct).Number))
                Else
                    PrintLine(OutFileNum, CSng(JctObj(FileJct).Number))
                End If
            End If
        Next FileJct
        ' ObjIndex is compared here rather than the dictionary count, and the type 27 entries use
        ' distinct negative keys; a mismatch is only logged.
        If ObjIndex <> NumValvesInFile Then
            WriteLog()
        End If

        ' Junctions of JctType 15 form this group and those of JctType 2 the next, both built the
        ' same way as the pump group.
        HexTagTable = New Dictionary(Of Integer, Integer)
        ReDim HexObjIndex(NumHexsInFile)
        ObjIndex = 0
        For FileJct = 1 To MaxJctIndex
            If JctObj(FileJct).JctType = 15 Then
                ObjIndex = ObjIndex + 1
                HexTagTable.Add(JctObj(FileJct).Number, ObjIndex)
                HexObjIndex(ObjIndex) = FileJct
                If ASCIIFile = False Then
                    FilePut(OutFileNum, CSng(JctObj(FileJct).Number))
                Else
                    PrintLine(OutFileNum, CSng(JctObj(FileJct).Number))
                End If
            End If
        Next
        If ObjIndex <> NumHexsInFile Then
            WriteLog()
        End If

        TankTagTable = New Dictionary(Of Integer, Integer)
        ReDim TankObjIndex(NumTanksInFile)
        ObjIndex = 0
        For FileJct = 1 To MaxJctIndex
            If JctObj(FileJct).JctType = 2 Then
                ObjIndex = ObjIndex + 1
                TankTagTable.Add(JctObj(FileJct).Number, ObjIndex)
                TankObjIndex(ObjIndex) = FileJct
                If Not ASCIIFile Then
                    FilePut(OutFileNum, CSng(JctObj(FileJct).Number))
                Else
                    PrintLine(OutFileNum, CSng(JctObj(FileJct).Number))
                End If
            End If
        Next
        If ObjIndex <> NumTanksInFile Then
            WriteLog()
        End If

        'Set up dummy arrays for GSC variables and goals until the GSC changes are made
        ReDim GSCVariableTags(0)
        ' These single-slot arrays are what GetRecord reads for variable and goal records through
        ' ObjectIndex.
        ReDim GSCVariableParamRecOrder(0)
        ReDim GSCGoalTags(0)
        ReDim GSCGoalParamRecOrder(0)

        ' This group is written only when automated sizing is used in any form; otherwise no tags
        ' are written for it and OptPipeTagTable is left as it was.
        If IsAutomatedSizingUsedAny() Then
            OptPipeTagTable = New Hashtable
            ReDim OptPipeObjIndex(NumOptPipesInFile)
            ObjIndex = 0
            For FilePipe = 1 To MaxPipeIndex
                If PipeObj(FilePipe).IsPipeDiscreteOrDependent Then
                    ObjIndex = ObjIndex + 1
                    ' Unlike the junction subgroups, this table maps the tag to the file pipe
                    ' index rather than the position in the group; OptPipeObjIndex holds the
                    ' position-to-pipe mapping.
                    OptPipeTagTable.Add(PipeObj(FilePipe).Number, FilePipe)
                    OptPipeObjIndex(ObjIndex) = FilePipe
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(PipeObj(FilePipe).Number))
                    Else
                        PrintLine(OutFileNum, CSng(PipeObj(FilePipe).Number))
                    End If
                End If
            Next FilePipe
            If ObjIndex <> NumOptPipesInFile Then
                WriteLog()
            End If
        End If

        ' Each counted tag takes one record, so pipe input starts after every counted group. For
        ' example, StartingSumTagRecord 10 with 3 pipes, 2 junctions, 1 pump and all other counts
        ' 0 gives 16. The sum uses the counts rather than the entries written above, so it
        ' includes the GSC, optimized pump, CV and general junction counts.
        StartingPipeInputRecord = StartingSumTagRecord + NumPipesInFile + NumJctsInFile + NumPumpsInFile + _
                                NumValvesInFile + NumHexsInFile + NumTanksInFile + NumGSCVariables + NumGSCGoals + _
                                NumOptPipesInFile + NumOptPumpsInFile + NumOptCVsInFile + NumOptGenJctsInFile
        'NumOptPipesInFile should = Nums of OptPipes in file
        'NumOptPumpsInFile should = Nums of OptPumps in file
    End Sub

    ''' <summary>
    ''' Sets the default state used by New: no file described or open, binary output, and 4-byte
    ''' records so each holds one single-precision value.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        FileInfoExists = False
        FileIsOpen = False
        RecordLength = 4
        ASCIIFile = False
        If EXE_Mode Then
            ASCIIFile = False
        End If

    End Sub
    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Returns the absolute record of one axial point's parameter. It adds the pipe's first record
    ''' for the step, a block of that pipe's axial-point count for each earlier parameter, and the
    ''' 1-based point. For example, start 500, parameter 3, 20 points on the pipe and AxPoint 5 give
    ''' 500 + 40 + 5 = 545.
    ''' </summary>
    Private Function GetAxPointRecord(ByRef FilePipeIndex As Integer, ByRef AxPoint As Long, ByRef AxPointParam As PipeInternalParameters, Optional ByRef localTimeStep As Long = 0) As Long
        Dim StepIndex As Integer
        Dim nRec As Long

        ' With no axial records in the file the function returns its default of 0.
        If OverallTotalAxPointRecs = 0 Then
            Exit Function
        End If

        'AxPointsTotalRecOffsetForStep is the total number of AxPoint records for all pipes in all Time Steps up to but not including the request time step
        'AxPointStartRecListByStep(StepIndex)(FilePipeIndex - 1) is the record number for the first Axial Point for the requested Pipe
        'AxPoint is the record number of the Axial Point on the requested pipe but counted from 1 on each Pipe

        'Find the step index based on localTimeStep, and the global time sting index fo rstep 0, assuming all time step lengths are identical
        StepIndex = Int((localTimeStep) / Frequency)

        ' Int floors the quotient, so localTimeStep 25 with Frequency 10 gives step 2; a step
        ' index past the end of the lists throws.
        nRec = AxPointStartRecListByStep(StepIndex)(FilePipeIndex - 1)
        ' CInt turns the enum parameter into its number, so parameter 1 adds nothing and selects
        ' the first block.
        nRec = nRec + CInt(AxPointParam - 1) * NumPipeAxPointsByStep(StepIndex)(FilePipeIndex - 1)
        nRec = nRec + AxPoint

        GetAxPointRecord = nRec

    End Function

    ''' <param name="SectionIndex">Optional Parameter. If supplied then this value is used as the index to the section that you are interested in.
    ''' Otherwise the object specified by <see>FilePipeIndex</see> will be searched for the record of the supplied <see>nSec</see>.</param>
    ''' <param name="LiqFullRecord">Optional parameter. Ingored if <see>SectionIndex</see> is supplied. Otherwise this is used to indicate that
    ''' the user want to get the liq full record if it is included in the file.  The results sections only output the liq full record if the
    ''' user requestesd the minore loss information. However, for state output (Such as used to reinitialize another project or produce a pipe tape)
    ''' always outputs all three cross section definitions</param>
    Private Function GetTransWHRecord(Optional ByRef FilePipeIndex As Integer = 0, Optional ByRef nSec As Long = 0, Optional ByRef jct As Integer = 0, Optional ByRef localTimeStep As Long = 0, Optional ByRef SectionIndex As Long = -1, Optional ByRef LiqFullRecord As Boolean = False) As Long
        ' Builds the record as the section start, plus one block of NumPointsPerTransWHStep per
        ' saved step, plus the object's start record within the step. Pipes then add the optional
        ' leading record and a section offset. When FilePipeIndex is above 0, jct is ignored; when
        ' neither is positive the result is 0.
        Dim nRec As Long

        If FilePipeIndex > 0 Then
            nRec = StartingTransWHRecord
            ' For example, StartingTransWHRecord 1000, NumPointsPerTransWHStep 300, localTimeStep
            ' 20 and Frequency 10 give 1000 + 600; PipeStartRec(3) = 40 then gives 1640.
            nRec = nRec + NumPointsPerTransWHStep * Int(localTimeStep / Frequency)
            nRec = nRec + PipeStartRec(FilePipeIndex)
            ' With LiqFullRecord set, the pipe's base record is returned without the
            ' leading-record skip or any section offset, so SectionIndex has no effect.
            If LiqFullRecord = False Then
                ' Any nonzero value counts as true here. One extra leading record per pipe is
                ' skipped before the sections; XStream files write no such record.
                If PipeOutputSupportsPartiallyFull AndAlso OrigFileAppNum <> appNumbers.appNumberXStream Then
                    nRec = nRec + 1
                End If
                ' Zero counts as supplied; only a negative value such as the default -1 makes the
                ' section be looked up from nSec.
                If SectionIndex >= 0 Then
                    'Record index supplied by user
                    nRec = nRec + SectionIndex
                Else
                    nRec = nRec + GetPipeSectionIndex(FilePipeIndex, nSec)
                End If
            End If

        ElseIf jct > 0 Then
            ' Junctions use the same step block but no section offset; the result is the
            ' junction's start record within that step.
            nRec = StartingTransWHRecord
            nRec = nRec + NumPointsPerTransWHStep * Int(localTimeStep / Frequency)
            nRec = nRec + JctStartRec(jct)
        End If
        GetTransWHRecord = nRec

    End Function

    ''' <summary>
    ''' Returns the absolute record of one parameter of one object. It starts from a time-step base,
    ''' adds the start of the object's group in the fixed group order, then adds (rParamIndex - 1) *
    ''' count + ObjectIndex. For example, 4 pipes, PipeParamRecOrder(p) = 3 and ObjectIndex 2 add 8
    ''' + 2 to the base. A ParamIndex of 0 or less gives the group's first record; a parameter
    ''' missing from the order table gives the record just before the group.
    ''' </summary>
    Private Function GetRecord(ByRef ObjectType As TransObjTypeEnum, ByRef ObjectIndex As Integer, ByRef ParamIndex As Integer, Optional ByRef localTimeStep As Integer = 0, Optional ByRef ObjectFluidID As Long = 0) As Long
        Dim nRec As Long
        Dim rParamIndex As Integer
        Dim j As Integer
        Dim kObjectFluidID As Integer

        ' Starts one below the first transient record so that adding a 1-based offset lands on it.
        nRec = StartingTransRecord - 1

        ' For Impulse files no time-step offset is added, so localTimeStep has no effect; for
        ' XStream files only the step-0 axial offset is added.
        If OrigFileAppNum = appNumbers.appNumberImpulse Then

        ElseIf OrigFileAppNum = appNumbers.appNumberXStream Then
            If OverallTotalAxPointRecs > 0 Then
                nRec = nRec + AxPointsTotalRecOffsetForStep(0)
            End If
        Else  'FlowMaster or VT
            ' Other files are laid out as equal blocks of NumPointsPerCalculationStep per saved
            ' step. For example, localTimeStep 30, Frequency 10 and 500 points per step add 1500,
            ' and axial records of earlier steps are added on top when the step is above 0.
            Dim TotalTimeStep As Integer
            TotalTimeStep = Int(localTimeStep / Frequency)
            nRec = nRec + NumPointsPerCalculationStep * TotalTimeStep
            If OverallTotalAxPointRecs > 0 And TotalTimeStep > 0 Then
                nRec = nRec + AxPointsTotalRecOffsetForStep(TotalTimeStep)
            End If
        End If
        Select Case ObjectType
            Case TransObjTypeEnum.TransObjTypePipe
                If ParamIndex > 0 Then
                    rParamIndex = PipeParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPipesInFile + ObjectIndex
                    Else
                        ' A parameter absent from the transient order may sit in the static
                        ' section. That section is addressed from StartingStaticRecord with no
                        ' time-step offset, replacing the base built above.
                        rParamIndex = PipeParamRecOrderStatic(ParamIndex)
                        If rParamIndex > 0 Then
                            nRec = StartingStaticRecord - 1 + (rParamIndex - 1) * NumPipesInFile + ObjectIndex
                        End If
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeJct
                ' Each later group starts after every earlier group, and a group's size is its
                ' object count times its parameters per object; the sums below extend this one
                ' group at a time.
                nRec = nRec + NumPipesInFile * NumParamsPerPipe
                If ParamIndex > 0 Then
                    rParamIndex = JctParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumJctsInFile + ObjectIndex
                    Else
                        rParamIndex = JctParamRecOrderStatic(ParamIndex)
                        If rParamIndex > 0 Then
                            nRec = StartingStaticRecord - 1
                            nRec = nRec + NumPipesInFile * NumParamsPerPipeStatic
                            nRec = nRec + (rParamIndex - 1) * NumJctsInFile + ObjectIndex
                        End If
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypePump
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct
                If ParamIndex > 0 Then
                    rParamIndex = PumpParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPumpsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeValve
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * NumParamsPerPump
                If ParamIndex > 0 Then
                    rParamIndex = ValveParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumValvesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeHex
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve
                If ParamIndex > 0 Then
                    rParamIndex = HexParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumHexsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeTank
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex
                If ParamIndex > 0 Then
                    rParamIndex = TankParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumTanksInFile + ObjectIndex

                    End If
                Else
                    nRec = nRec + 1
                End If

            ' Pipe heat-transfer records come after the tanks and are indexed by pipe, like the
            ' main pipe group.
            Case TransObjTypeEnum.TransObjTypePipeHT
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank
                If ParamIndex > 0 Then
                    rParamIndex = PipeHTParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPipesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeVariable
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT
                If ParamIndex > 0 Then
                    ' Variable and goal records take one record each, chosen by ObjectIndex
                    ' through the order array; ParamIndex only decides between that record and the
                    ' group's first.
                    rParamIndex = GSCVariableParamRecOrder(ObjectIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + rParamIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeGoal
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables
                If ParamIndex > 0 Then
                    rParamIndex = GSCGoalParamRecOrder(ObjectIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + rParamIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeOptPipe
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals
                If ParamIndex > 0 Then
                    rParamIndex = OptPipeParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumOptPipesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeOptPump
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe
                If ParamIndex > 0 Then
                    rParamIndex = OptPumpParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumOptPumpsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeOptCV
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe + NumOptPumpsInFile * NumParamsPerOptPump
                If ParamIndex > 0 Then
                    rParamIndex = OptCVParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumOptCVsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeOptGenJct
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe + NumOptPumpsInFile * NumParamsPerOptPump + NumOptCVsInFile * NumParamsPerOptCV
                If ParamIndex > 0 Then
                    rParamIndex = (OptGenJctParamRecOrder(ParamIndex))
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumOptGenJctsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeSlurry
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe + NumOptPumpsInFile * NumParamsPerOptPump + NumOptCVsInFile * NumParamsPerOptCV + NumOptGenJctsInFile * NumParamsPerOptGenJct
                If ParamIndex > 0 Then
                    rParamIndex = SlurryParamRecOrder(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPipesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            ' Fluid pipe records hold one block per fluid parameter, and each block holds one
            ' sub-block of NumPipesInFile records per pure fluid.
            Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe + NumOptPumpsInFile * NumParamsPerOptPump + NumOptCVsInFile * NumParamsPerOptCV + NumOptGenJctsInFile * NumParamsPerOptGenJct + NumPipesInFile * NumParamsPerSlurry

                If ParamIndex > 0 Then
                    rParamIndex = 0
                    ' The parameter's position is found by a linear search of FluidPipeParamID; if
                    ' it is not found, rParamIndex stays 0 and no offset is added.
                    For j = 1 To NumFluidPramsPerPipe
                        If FluidPipeParamID(j) = ParamIndex Then
                            rParamIndex = j
                            Exit For
                        End If
                    Next
                    kObjectFluidID = GetFluidObjectFromIR(ObjectFluidID, 0)
                    If rParamIndex > 0 And kObjectFluidID > 0 Then
                        ' For example, 5 pipes, 2 pure fluids, parameter position 2, fluid 2 and
                        ' pipe 3 add 10 + 5 + 3 = 18 to the group start.
                        nRec = nRec + (rParamIndex - 1) * NumPureFluidsInFile * NumPipesInFile + (kObjectFluidID - 1) * NumPipesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            Case TransObjTypeEnum.TransObjTypeFluidJctInfo
                nRec = nRec + NumPipesInFile * NumParamsPerPipe + NumJctsInFile * NumParamsPerJct + NumPumpsInFile * _
                NumParamsPerPump + NumValvesInFile * NumParamsPerValve + NumHexsInFile * NumParamsPerHex + _
                NumTanksInFile * NumParamsPerTank + _
                NumPipesInFile * NumParamsPerPipeHT + NumGSCVariables + NumGSCGoals + NumOptPipesInFile * NumParamsPerOptPipe + NumOptPumpsInFile * NumParamsPerOptPump + NumOptCVsInFile * _
                NumParamsPerOptCV + NumOptGenJctsInFile * NumParamsPerOptGenJct + NumPipesInFile * NumParamsPerSlurry + NumPipesInFile * NumPureFluidsInFile * NumFluidPramsPerPipe
                ' The junction fluid group follows the whole pipe fluid group and uses the same
                ' layout, with NumJctsInFile records per fluid sub-block.
                If ParamIndex > 0 Then
                    rParamIndex = 0
                    For j = 1 To NumFluidPramsPerJct
                        If FluidJctParamID(j) = ParamIndex Then
                            rParamIndex = j
                            Exit For
                        End If
                    Next
                    kObjectFluidID = GetFluidObjectFromIR(ObjectFluidID, 0)
                    If rParamIndex > 0 And kObjectFluidID > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPureFluidsInFile * NumJctsInFile + (kObjectFluidID - 1) * NumJctsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

            ' Cost-report records form their own section starting at StartingCostReportRecord; the
            ' time-step base is discarded.
            Case TransObjTypeEnum.TransObjTypePipeCostReport
                nRec = StartingCostReportRecord - 1
                If ParamIndex > 0 Then
                    rParamIndex = PipeParamRecOrderCostReport(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPipesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If
            Case TransObjTypeEnum.TransObjTypeJctCostReport
                nRec = StartingCostReportRecord - 1
                nRec = nRec + NumPipesInFile * NumParamsPerPipeCostReport
                If ParamIndex > 0 Then
                    rParamIndex = JctParamRecOrderCostReport(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumJctsInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If
            ' Added-loss records follow the pipe and junction cost blocks and use the pipe cost
            ' order and pipe count for their offset.
            Case TransObjTypeEnum.TransObjTypeAddLossCostReport
                nRec = StartingCostReportRecord - 1
                nRec = nRec + NumPipesInFile * NumParamsPerPipeCostReport + NumJctsInFile * NumParamsPerJctCostReport
                If ParamIndex > 0 Then
                    rParamIndex = PipeParamRecOrderCostReport(ParamIndex)
                    If rParamIndex > 0 Then
                        nRec = nRec + (rParamIndex - 1) * NumPipesInFile + ObjectIndex
                    End If
                Else
                    nRec = nRec + 1
                End If

        End Select
        GetRecord = nRec

    End Function

    ''' <summary>
    ''' What type of data to access on the Par
    ''' </summary>
    ''' <remarks>
    ''' Used when it doesn't depend on Results
    ''' </remarks>
    Friend Function GetMaxMinAxialPointValue(ByRef ObjectIndexInFile As Integer, ByRef OutputParameter As GraphProfileEnum,
                                             ByVal AxPoint As Long, ByRef MaxMin As MaxMinEnum, Optional ByRef AllTime As Boolean =
                                             True, Optional ByRef timeStart As Single = 0, Optional ByRef timeEnd As Single = -1,
                                             Optional ByRef timeStepStart As Integer = -1, Optional ByRef timeStepEnd As Integer = -1,
                                             Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = True
                                             ) As Single
        ' Reads the chosen axial-point parameter in base units at every step in the range, then
        ' reduces the values with MaxMinSet; a range of zero or fewer steps returns 0.
        Dim MaxValue As Single
        Dim NumSteps As Long
        Dim i As Long

        ' AllTime covers steps 0 to NumTimeSteps, hence the + 1. Explicit steps are used instead
        ' of times when both are 0 or above; for example, steps 5 to 8 give 4.
        If AllTime Then
            NumSteps = NumTimeSteps + 1
        ElseIf timeStepStart >= 0 And timeStepEnd >= 0 Then
            NumSteps = timeStepEnd - timeStepStart + 1
        Else
            ' The steps nearest the times are passed back through the ByRef step parameters.
            timeStepStart = GetNearestTimeStepInFile(timeStart)
            timeStepEnd = GetNearestTimeStepInFile(timeEnd)
            NumSteps = timeStepEnd - timeStepStart + 1
        End If

        ' An end step before the start step, such as start 8 and end 5, gives -2 and leaves with
        ' 0.
        If NumSteps <= 0 Then
            Exit Function
        End If

        ' Values go in slots 1 to NumSteps, offset from timeStepStart.
        Dim SelectedParameterValues(NumSteps) As Single

        ' For AllTime the ByRef range and times are overwritten with the full range, and the
        ' caller sees these values after the call.
        If AllTime Then
            timeStepStart = 0
            timeStepEnd = NumTimeSteps
            timeStart = 0
            timeEnd = -1
        End If
        For i = timeStepStart To timeStepEnd
            SelectedParameterValues(i - timeStepStart + 1) = GetAxialPointParameter(OutputParameter, ObjectIndexInFile, AxPoint, 0, i, "None", True)
        Next i

        MaxValue = MaxMinSet(SelectedParameterValues, MaxMin)

        ' Conversion is done once on the reduced value, from base units to Units, using the pipe
        ' object type.
        If ReturnInBaseUnits Then
            GetMaxMinAxialPointValue = MaxValue
        Else
            GetMaxMinAxialPointValue = ConvertValue(TransObjTypeEnum.TransObjTypePipe, MaxValue, Units, "None", -1)
        End If
    End Function

End Class 'TransientOutputFile
