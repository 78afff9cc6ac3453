Imports System.IO
Imports C1.C1Report
Imports System.Windows.Forms
Imports System.Math

Imports CodeBase.CommonFileIO
Imports CodeBase.CommonFiles
Imports CodeBase.CommonNumbers
Imports CodeBase.CommonStrings
Imports CodeBase.TextOutputFile
Imports CodeBase.Control_Room.ControlInfo_Mod
Imports CodeBase.customFileItems_Module
Imports CodeBase.DataCollection_Module
Imports CodeBase.Scenario_Mgr
Imports CodeBase.Units_Mod

Partial Friend Class TransientOutputFile

#Region "Max/Min Functions"

       'data functions
       Friend Function GetMaxMinWHValueOverall(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, _
                                               ByRef nSec As Long, ByRef MaxMin As MaxMinEnum, _
                                               Optional ByRef Units As String = "None", _
                                               Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

           'This returns the max/min value over all time of the variable Param
           'If PipeTag <> 0, then returns the max/min value for the particular pipe
           'If PipeTag = 0, then returns the max/min value for all pipes.

           Dim MaxMinVal As Single
           ' Scans every section of one pipe, or of all pipes in the file when PipeTag is 0, and
           ' returns the extreme; nSec receives the section where it was found.
           Dim MaxML As Single
           Dim nPipe As Long
           Dim FirstPipe As Integer
           Dim LastPipe As Integer
           Dim nPipeIndex As Integer
           Dim IsPressureUnits As Boolean
           Dim AmbientPressure As Single

           'assign the max (or min) value to the max (or min) input
           If MaxMin = MaxMinEnum.MaxFlag Then
               ' Starting sentinels, so that the first valid value always replaces them.
               MaxMinVal = -1.0E+30
           Else 'minflag
               MaxMinVal = 1.0E+30
           End If

           If PipeTag = 0 Then
               'using assignment for all pipes, rather than one specific pipe
               FirstPipe = 1
               LastPipe = NumPipesInFile
           Else
               'only initialize to the one pipe
               nPipeIndex = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
               FirstPipe = nPipeIndex
               LastPipe = nPipeIndex
           End If

           '-------------------------
           'need special handling for pressure (abs and gauge) and headloss

           IsPressureUnits = False
           If Not ReturnInBaseUnits Then
               If IsUnitsInFamily(6, Units) Then
                   If Not IsPressAbsolute(Units) Then
                       'gauge/headloss pressure units - special handling needed
                       IsPressureUnits = True
                   End If
               End If
           End If
           '-------------------------

           For nPipeIndex = FirstPipe To LastPipe
               ' Sections run from 0 to PipeNumComputeSec inclusive, one more point than the
               ' number of compute sections.
               For nPipe = 0 To PipeNumComputeSec(nPipeIndex)

                   '-------------------------
                   'need special handling for pressure (abs and gauge) and headloss
                   If IsPressureUnits Then
                       If PipeTag > 0 Then
                           MaxML = GetMaxMinTransWHSummaryValue(Param, PipeTag, nPipe, MaxMin, "None", True)
                       Else
                           ' PipeIndexTable maps a file pipe index back to its tag, which the
                           ' summary reader takes.
                           MaxML = GetMaxMinTransWHSummaryValue(Param, PipeIndexTable(nPipeIndex), nPipe, MaxMin, "None", True)
                       End If

                       ' Values at or below flag 0 are no-data markers and skip the conversion,
                       ' so the filter below still sees them unchanged.
                       If MaxML > GetSpecialOutputFlags(0, True) Then
                           'need to convert value: convert to abs pressure using current pressure in pipe, convert back to gauge
                           'only absolute pressure values are stored in the file

                           'get the ambient pressure at the current time, assume one pressure for all JC's for now
                           AmbientPressure = GetPAmbientTransValue(GetPipeZSecElev(nPipeIndex, nPipe))

                           ' Ambient pressure is taken at this section's elevation, so the gauge
                           ' result depends on where along the pipe the value lies.
                           MaxML = ConvertPressure(MaxML, UnitFamily(6).BaseUnit, Units, AmbientPressure)

                       End If

                       '-------------------------
                   Else
                       If PipeTag > 0 Then
                           'only calling do the reading/calculation once, rather than for each pipe
                           MaxML = GetMaxMinTransWHSummaryValue(Param, PipeTag, nPipe, MaxMin, Units, ReturnInBaseUnits)
                       Else
                           'more efficient to get all the records for the pipe at once
                           MaxML = GetMaxMinTransWHSummaryValue(Param, PipeIndexTable(nPipeIndex), nPipe, MaxMin, Units, ReturnInBaseUnits)
                       End If

                   End If

                   ' Infinite and NaN values are skipped so they cannot become the max or min.
                   If Not (Single.IsInfinity(MaxML) Or Single.IsNaN(MaxML)) Then

                       If MaxML > GetSpecialOutputFlags(0, True) Then
                           If MaxMin = MaxMinEnum.MaxFlag And MaxML > MaxMinVal Then
                               MaxMinVal = MaxML
                               ' nSec is only written when a value improves, so if nothing
                               ' qualifies the caller's nSec is left as it was passed in.
                               nSec = nPipe
                           ElseIf MaxMin = MaxMinEnum.MinFlag And MaxML < MaxMinVal Then
                               MaxMinVal = MaxML
                               nSec = nPipe
                           End If
                       End If

                   End If

               Next nPipe

           Next nPipeIndex

           'Force a "-" in times with no data
           If MaxMinVal < GetSpecialOutputFlags(0, True) OrElse _
               MaxMinVal > -GetSpecialOutputFlags(0, True) Then
               ' Results below flag 0 or above its negation are reported as the flag 3 value,
               ' which shows as a dash.
               MaxMinVal = CSng(GetSpecialOutputFlags(3, False))
           End If

           Return MaxMinVal

       End Function

       ''' <returns>Array of 3 floats, 1) min, 2) max</returns>
       Friend Function GetHiLowWHValueOverall(ByRef Param As transFilePipeEnum, _
                                              ByRef PipeTags() As Integer, _
                                              ByRef MaxMin As MaxMinEnum, _
                                              Optional ByRef Units As String = "None", _
                                              Optional ByRef ReturnInBaseUnits As Boolean = False) _
                                              As Single()

           'This returns the lowest and highest value over all time of the variable Param
           'for the pipes in PipeTags()
           'If no pipe in PipeTags() is found, then both values are 0.

           Dim HiLow(2) As Single
           ' Index 0 holds the low and index 1 the high; the third element, index 2, stays 0. The
           ' same MaxMin record is read for every section, so both ends come from either the max
           ' or the min history. If pipes are found but no value passes the filters, 1e30 and
           ' -1e30 are returned.
           HiLow(0) = 1.0E+30
           HiLow(1) = -1.0E+30

           Dim MaxMinVal As Single
           Dim TimeStep As Long
           Dim IsPressureUnits As Boolean
           Dim AmbientPressure As Single
           'these are the indexes into the pipes in the pipelines
           Dim PipeIndexes As Dictionary(Of Integer, Integer)

           'need special handling for pressure (abs and gauge) and headloss
           IsPressureUnits = False
           If Not ReturnInBaseUnits Then
               If IsUnitsInFamily(6, Units) Then
                   If Not IsPressAbsolute(Units) Then
                       'gauge/headloss pressure units - special handling needed
                       IsPressureUnits = True
                   End If
               End If
           End If

           'always need to call this bc we use the values
           PipeIndexes = GetFilePipeIndexes(PipeTags)
           If PipeIndexes.Count = 0 Then
               'no pipes selected, values are 0
               HiLow(0) = 0
               ' Only an empty lookup gives zeros; pipes whose values are all no-data do not.
               HiLow(1) = 0
           Else
               For Each FilePipeIndex In PipeIndexes.Values
                   ' The tag is read back for each pipe because the summary reader takes a tag,
                   ' not a file index.
                   Dim PipeTag = CInt(GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputTag, 0))
                   ' TimeStep counts sections here, 0 to PipeNumComputeSec inclusive.
                   For TimeStep = 0 To PipeNumComputeSec(FilePipeIndex)
                       If IsPressureUnits Then
                           'read the value in base units (absolute pressure)
                           MaxMinVal = GetMaxMinXStreamSummaryValue(Param, PipeTag, TimeStep, MaxMin, "None", True)
                           ' Values at or below flag 0 are no-data markers and skip the conversion.
                           If MaxMinVal > GetSpecialOutputFlags(0, True) Then
                               'get the ambient pressure at the current time, assume one pressure for all JC's for now
                               AmbientPressure = GetPAmbientTransValue(GetPipeZSecElev(FilePipeIndex, TimeStep))
                               ' Stored absolute pressure is turned into the requested gauge or head
                               ' unit with the ambient pressure at this section's elevation.
                               MaxMinVal = ConvertPressure(MaxMinVal, UnitFamily(6).BaseUnit, Units, AmbientPressure)
                           End If
                       Else
                           MaxMinVal = GetMaxMinXStreamSummaryValue(Param, PipeTag, TimeStep, MaxMin, Units, ReturnInBaseUnits)
                       End If

                       If Not (Single.IsInfinity(MaxMinVal) Or Single.IsNaN(MaxMinVal)) Then
                           ' Values at or below flag 0 are no-data and are left out of both ends.
                           If MaxMinVal > GetSpecialOutputFlags(0, True) Then
                               'else treat as a NoData value and ignore it
                               If MaxMinVal < HiLow(0) Then
                                   HiLow(0) = MaxMinVal
                               End If
                               If MaxMinVal > HiLow(1) Then
                                   HiLow(1) = MaxMinVal
                               End If
                           End If
                       End If

                   Next TimeStep

               Next FilePipeIndex

           End If


           Return HiLow

       End Function

       Function GetFilePipeIndexes(PipeTags As Integer()) As Dictionary(Of Integer, Integer)

           'this returns the dictionary of pipe tags to indexes into the pipes in the file
           'if no pipes match incoming PipeTags() returns empty dictionary

           Dim PipeIndexes As New Dictionary(Of Integer, Integer)

           Try
               For Each PipeTag In PipeTags
                   ' Add throws on a repeated tag, and the lookup may throw too; either ends the
                   ' loop, and the pipes added so far are returned. A Nothing array also lands in
                   ' the catch and gives an empty dictionary.
                   PipeIndexes.Add(PipeTag, GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0))
               Next PipeTag
               Return PipeIndexes
           Catch
               Return PipeIndexes
           End Try

       End Function

       ''' <summary>
       ''' Returns 0 (Nothing) when no file is open; otherwise it hands the call on unchanged.
       ''' </summary>
       Friend Function GetMaxMinTransWHSummaryValue(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, _
                                                     ByRef nSec As Long, ByRef MaxMin As MaxMinEnum, _
                                                     Optional ByRef Units As String = "None", _
                                                     Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

           'This returns the Max/Min value of the variable Param for the given pipe and
           'the given location.  If nSec > number of compute sections, then returns the value to the
           'right of the regular segments.

           If Not FileIsOpen Then Return Nothing

           Return GetMaxMinXStreamSummaryValue(Param, PipeTag, nSec, MaxMin, Units, ReturnInBaseUnits)

       End Function
       ''' <summary>
       ''' Turns a pipe, section and parameter into the record holding its max or min value, or the
       ''' time of it when isTime is set.
       ''' </summary>
       Friend Function GetParamRecordNumber_PipeMaxMin_XStream( _
           ByRef Param As transFilePipeEnum, ByRef FilePipeIndex As Integer, ByRef nSection As Long, _
           ByRef MaxMin As MaxMinEnum, ByVal isTime As Boolean) As Long

           'Don't need to check version, assume >= 6, since use pipedia (i.e., translated file)

           Dim NumWHSummaryRec As Long
           NumWHSummaryRec = NumWHSummaryRecPerPipe

           'get start record for the section
           Dim recnum As Long
           ' Record number = pipe start + section × NumWHSummaryRecPerPipe +
           ' StartingWHSummaryRecord + parameter offset. For example, start 100, section 2,
           ' stride 84, header 5 and offset 11 give 284.
           recnum = PipeWHSumStartRec(FilePipeIndex) + nSection * NumWHSummaryRec
           'add start record number for Header info (common data)
           recnum = recnum + StartingWHSummaryRecord

           'get offset record for the param we want
           Dim Offset As Long
           Offset = GetParamRecordNumberOffset_PipeMaxMin_XStream(Param, MaxMin, isTime)

           recnum = recnum + Offset
           Return recnum

       End Function

       Friend Function GetParamRecordNumberOffset_PipeMaxMin_XStream(ByRef Param As transFilePipeEnum, _
                                                      ByRef MaxMin As MaxMinEnum, ByVal isTimeOffset As Boolean) As Long

           'this returns the offset order, not the order in the file (it depends on compressible or incompressible flow
           'for some params)

           Dim Offset As Integer = -1

           'This should work for compressible or incompressible flow due to - on min or average
           'Average value is still available - just not due to Max/Min request.
           'Transient max/min calcs and subsequent output values were not modified.

           'here, order of params is as in the file.  Doesn't change for comp/incompress
           'this is for all pipes - assume these are the same for a given version

           Select Case Param
               ' Parameters that share a case share one stored record: HGL with static pressure,
               ' EGL with stagnation pressure, and volume flow with velocity.
               Case transFilePipeEnum.transFilePipePressureStatic _
                   , transFilePipeEnum.transFilePipeHGL
                   Offset = 0

               Case transFilePipeEnum.transFilePipePressureStag _
                   , transFilePipeEnum.transFilePipeEGL
                   Offset = 1

               Case transFilePipeEnum.transFilePipeTemperature
                   Offset = 2

               Case transFilePipeEnum.transFilePipeTemperatureStag
                   Offset = 3

               Case transFilePipeEnum.transFilePipeEnthalpy
                   Offset = 4

               Case transFilePipeEnum.transFilePipeEnthalpyStag
                   Offset = 5

               Case transFilePipeEnum.transFilePipeMassFlow
                   Offset = 6

               Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeVelocity
                   Offset = 7

               Case transFilePipeEnum.transFilePipeMachNumber
                   Offset = 8

               Case transFilePipeEnum.transFilePipeDensity
                   Offset = 9

               Case transFilePipeEnum.transFilePipeDensityStag
                   Offset = 10

               Case transFilePipeEnum.transFilePipeReynoldsNum
                   Offset = 11

               Case transFilePipeEnum.transFilePipeSonicVelocity
                   ' Sonic velocity takes slot 12 from NUM_PIPE_TRANSOUT_XSTREAM while the later
                   ' slots are literals from 13 on, so the constant and these literals must stay
                   ' in step.
                   Offset = NUM_PIPE_TRANSOUT_XSTREAM

               Case transFilePipeEnum.transFilePipeBeta
                   Offset = 13

               Case transFilePipeEnum.transFilePipeGamma
                   Offset = 14

               Case transFilePipeEnum.transFilePipeSpecHeat
                   Offset = 15

               Case transFilePipeEnum.transFilePipeDynamicViscosity
                   Offset = 16

               Case transFilePipeEnum.transFilePipeTemperatureSaturation
                   Offset = 17

               Case transFilePipeEnum.transFilePipeTemperatureSuperheat
                   Offset = 18

               Case transFilePipeEnum.transFilePipeTemperatureInnerSurface
                   Offset = 19

               Case transFilePipeEnum.transFilePipeTemperatureOuterSurface
                   Offset = 20

               Case transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeMassFlowDown, _
                   transFilePipeEnum.transFilePipeVolFlowUp, transFilePipeEnum.transFilePipeVolFlowDown, _
                   transFilePipeEnum.transFilePipeReynoldsNumUp, transFilePipeEnum.transFilePipeReynoldsNumDown
                   'not available
           End Select

           Dim MaxMinOffset As Long
           ' A parameter without a case leaves Offset at -1; outside EXE mode this is logged and
           ' offset 0 is returned, which is the static pressure max record.
           If Not EXE_Mode And Offset = -1 Then
               Console.WriteLine("Given parameter is not a max/min variable for xStream: " + Param.ToString())
               Return 0
           End If

           ' Each parameter owns four consecutive records: max, time of max, min, time of min.
           ' For example, temperature (offset 2) gives 8 for its max, 9 for the time of its max,
           ' 10 for its min and 11 for the time of its min.
           Select Case MaxMin
               Case MaxMinEnum.MaxFlag
                   MaxMinOffset = 4 * Offset
               Case MaxMinEnum.MinFlag
                   MaxMinOffset = 2 + 4 * Offset
           End Select

           ' The time record always directly follows its value record, so this +1 has to be
           ' applied after the max/min choice above.
           If isTimeOffset Then MaxMinOffset = MaxMinOffset + 1
           Return MaxMinOffset
       End Function

       Friend Function GetMaxMinXStreamSummaryValue(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, _
                                                   ByRef nSection As Long, ByRef MaxMin As MaxMinEnum, _
                                                   Optional ByRef Units As String = "None", _
                                                   Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

           'This returns the Max/Min value of the variable Param for the given pipe and
           'the given section number

           Dim recnum As Long
           Dim vari As Single

           ' Nothing for a Single is 0, so a closed file also reads as zero.
           If Not FileIsOpen Then Return Nothing

           Try
               Dim ParamVal As Single
               'get number of pipe in FileIndex
               Dim FilePipeIndex As Integer
               FilePipeIndex = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)

               'special handling for elevation
               If Param = transFilePipeEnum.transFilePipeElevation Then
                   ' Elevation comes from section geometry, not from the summary records.
                   ParamVal = GetPipeZSecElev(FilePipeIndex, nSection)
                   If Not ReturnInBaseUnits Then
                       ConvertValue(TransObjTypeEnum.TransObjTypePipe, ParamVal, Units, "None", -1)
                   End If
                   Return ParamVal
               End If

               'if we add a complete user defined output stream then we can't be dependent on the order alone
               recnum = GetParamRecordNumber_PipeMaxMin_XStream(Param, FilePipeIndex, nSection, MaxMin, False)
               ReadRecord(recnum, vari)

               'if asked for the value in the base the returned value saved in the file
               If Not ReturnInBaseUnits _
                   AndAlso Math.Abs(vari) > Math.Abs(GetSpecialOutputFlags(0, True)) Then
                   'not data flag if negative value.  This flag is returned by particular station (not section), 
                   'not by GetMaxMinXStreamSummaryValue
                   Return vari
               End If

               ' Reaching here, either base units were asked for or the value's magnitude is no
               ' larger than flag 0's; larger ones were returned above as read, without
               ' conversion.
               Select Case Param
                   Case transFilePipeEnum.transFilePipeVolFlow
                       'IRVOL(JTP)=VOL/GC/AREA(JC) = velocity, so multiply by area
                       ParamVal = vari * GetPipeInputValue(FilePipeIndex, PipeInputDataEnum.pipeinputArea, 0)

                   ' The record is still read first, but for this parameter the flag 3 value is
                   ' returned in place of it.
                   Case transFilePipeEnum.transFilePipeTemperatureSelectLoc
                       'temperature is missing at ends of the pipe since
                       'it is averaged between 2 solution parameters in the iteration loop
                       'at the remaining grid points
                       Return GetSpecialOutputFlags(3, False)

                   Case Else
                       ParamVal = vari
               End Select

               If ReturnInBaseUnits Then
                   Return ParamVal
               End If

               Select Case Param
                   Case transFilePipeEnum.transFilePipeTemperatureSuperheat
                       ' Superheat is a temperature difference, so it only takes a scale factor;
                       ' the absolute temperatures below go through ConvertTemperature from deg.
                       ' R.
                       Return ParamVal * Convert_From_DeltaRankine(Units)
                   Case transFilePipeEnum.transFilePipeTemperature _
                       , transFilePipeEnum.transFilePipeTemperatureStag _
                       , transFilePipeEnum.transFilePipeTemperatureSaturation
                       Return ConvertTemperature(ParamVal, "deg. R", Units)

                   Case Else
                       Return ConvertValue(TransObjTypeEnum.TransObjTypePipe, ParamVal, Units, "None", -1)
               End Select

           Catch ex As Exception
               'record not found
               Debug.WriteLine("Record number not found: " & recnum)
               ' A failed read returns 0.0, which callers cannot tell from a real zero.
               Return 0.0
           End Try

       End Function

       ''' <summary>
       ''' Reads the record just after the value record, which holds when the max or min occurred.
       ''' </summary>
       Friend Function GetMaxMinXStreamSummaryValueTime(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, _
                                                   ByRef nSection As Long, ByRef MaxMin As MaxMinEnum, _
                                                   Optional ByRef Units As String = "None", _
                                                   Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

           'This returns the time of the Max/Min value of the variable Param for the given pipe and
           'the given section number

           Dim recnum As Long
           Dim ParamVal As Single
           Dim FilePipeIndex As Integer

           If Not FileIsOpen Then Return Nothing

           Try
               If Param = transFilePipeEnum.transFilePipeElevation Then
                   ' Elevation has no time of occurrence, so 0 is returned.
                   Return 0.0
               End If

               'get number of pipe in FileIndex
               FilePipeIndex = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)

               'if we add a complete user defined output stream then we can't be dependent on the order alone
               recnum = GetParamRecordNumber_PipeMaxMin_XStream(Param, FilePipeIndex, nSection, MaxMin, True)
               ReadRecord(recnum, ParamVal)

               'if asked for the value in the base the returned value saved in the file
               If Not ReturnInBaseUnits AndAlso CommonStrings.UnitsExist(Units) Then
                   ' Stored times are in seconds; they are scaled only when a known unit is
                   ' given, otherwise they stay in seconds.
                   ParamVal *= GetConversionFactor(24, "seconds", Units)
               End If

               Return ParamVal
           Catch ex As Exception
               'record not found
               Return 0.0
           End Try

       End Function

       Friend Function GetMaxMinTransWHSummaryValueTime(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, _
                                                         ByRef nSec As Long, ByRef MaxMin As MaxMinEnum, _
                                                         Optional ByRef Units As String = "None", _
                                                         Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

           'This returns the time of the Max/Min value of the variable Param for the given pipe and
           'the given location.

           Return GetMaxMinXStreamSummaryValueTime(Param, PipeTag, nSec, MaxMin, Units, ReturnInBaseUnits)
       End Function

       ''' <summary>
       ''' Declared without a return type, so it returns Object, and always Nothing; the results
       ''' come back through the ByRef arguments in the default "None" units.
       ''' </summary>
       Friend Function GetMaxAndMinStaticPressureOverAllTime(ByRef PipeTag As Integer, ByRef nSec As Long,
                                                             ByRef LocalPressureStaticMax As Single,
                                                             ByRef LocalPressureStaticMin As Single)

           If Not FileIsOpen Then Return Nothing

           LocalPressureStaticMax = GetMaxMinXStreamSummaryValue(transFilePipeEnum.transFilePipePressureStatic, PipeTag, nSec, MaxMinEnum.MaxFlag)
           LocalPressureStaticMin = GetMaxMinXStreamSummaryValue(transFilePipeEnum.transFilePipePressureStatic, PipeTag, nSec, MaxMinEnum.MinFlag)

       End Function

#End Region

       Friend Sub CloseAndDeleteFile()
           ' Errors are ignored only in EXE mode; otherwise a failing close or delete raises to
           ' the caller.
           If EXE_Mode Then On Error Resume Next

           'close current file
           If OutFileNum > 0 Then FileClose(OutFileNum)
           ' Reset so that a repeated call skips FileClose.
           OutFileNum = 0
           FileIsOpen = False

           ' The file has to be closed above before Kill, since an open file cannot be deleted on
           ' Windows.
           With ScenarioMgr.ActiveScenario
               'delete current file
               If FileExists(.TransientOutputFileNameFullPath) Then
                   Kill(.TransientOutputFileNameFullPath)
               End If

               .TransientOutputFileName = ""

           End With

           'clear data arrays
           ClearFileInfoData()

       End Sub

       ''' <summary>
       ''' Reads the header. Record 1 is the version, and from version 7 on records 2 and 3 hold
       ''' the app number and app version. Any error jumps to the handler and is swallowed.
       ''' </summary>
       Private Sub GetVersion()

           On Error GoTo ErrorHandler

           ' Reset first, so a failed first read leaves 0 and not an earlier file's version; the
           ' app fields keep their earlier values.
           FileVersion = 0
           If Not ASCIIFile Then
               Dim vari As Single
               'version number is first 4 bytes of file
               FileGet(OutFileNum, vari, 1)
               ' The version is stored as a Single and turned into an integer here.
               FileVersion = CInteger(vari, False)

               If FileVersion >= 7 Then
                   'app num is 2nd 4 bytes, version num is 3rd 4 bytes 
                   'note - these may not exist in earlier versions of files, but
                   'that is ok since we have default values for app and version num
                   FileGet(OutFileNum, vari, 2)
                   OrigFileAppNum = CInteger(vari, False)
                   FileGet(OutFileNum, vari, 3)
                   OrigFileAppVer = CInteger(vari, False)
               End If
           Else
               Dim strl As String

               Seek(OutFileNum, 1)
               strl = LineInput(OutFileNum)
               FileVersion = CInteger(strl, False)

               If FileVersion >= 7 Then
                   'app num and version num are on records 2 and 3 - assume these are strings
                   'note - these may not exist in earlier versions of files, but
                   'that is ok since we have default values for app and version num
                   strl = LineInput(OutFileNum)
                   OrigFileAppNum = CInteger(strl, False)
                   strl = LineInput(OutFileNum)
                   OrigFileAppVer = CInteger(strl, False)
                   ' ReadHeaderInfo reads the text header on from line 2, so the file is left there.
                   Seek(OutFileNum, 1)
                   strl = LineInput(OutFileNum)
               End If
           End If

           Exit Sub

ErrorHandler:

       End Sub

       ''' <summary>
       ''' The defaults are set first, so a read that raises leaves them in place for fields not
       ''' yet read; errors are not caught here.
       ''' </summary>
       Private Sub GetAppNumAndVersionWritten(ByRef AppNumWritten As appNumbers, ByRef AppVerWritten As Single)

           AppNumWritten = appNumbers.appNumberCurrent
           AppVerWritten = 0


           If Not ASCIIFile Then
               'records 2 thru 3 contain the AppNum and Version Written
               'note - these records may not yet exist in this output file
               Dim vari As Single
               FileGet(OutFileNum, vari, 2)
               AppNumWritten = CInteger(vari, False)
               FileGet(OutFileNum, vari, 3)
               ' Kept as a Single, not made an integer as in GetVersion.
               AppVerWritten = vari
           Else
               'lines 2 thru 3 contain the AppNum and Version Written
               'note - these lines may not yet exist in this output file
               Dim strl As String

               Seek(OutFileNum, 1)
               strl = LineInput(OutFileNum)
               strl = LineInput(OutFileNum)
               AppNumWritten = CInteger(strl, False)
               strl = LineInput(OutFileNum)
               AppVerWritten = CSng(strl)
           End If

       End Sub

       ''' <summary>
       ''' Determines if the file contains the requested parameter for the given object
       ''' </summary>
       Private Function ParameterOK(ByRef ObjectType As TransObjTypeEnum, ByRef ObjectIndex As Integer, _
                                     ByRef ParamType As Integer, ByRef CheckFluidID As Long) As Boolean

           ' A parameter number is valid from 1 up to each type's upper bound; 0 is never
           ' accepted. Numbers out of range, and the cost-report types, return False.
           ParameterOK = False
           Select Case ObjectType
               Case TransObjTypeEnum.TransObjTypePipe
                   If (ParamType > 0 And ParamType <= 196) Then
                       ' A positive record order means the parameter is in the file; the static
                       ' order is checked when the first one is not.
                       If PipeParamRecOrder(ParamType) > 0 Then
                           ParameterOK = True
                       Else
                           If PipeParamRecOrderStatic(ParamType) > 0 Then
                               ParameterOK = True
                           End If
                       End If
                   End If

               Case TransObjTypeEnum.TransObjTypeJct
                   If (ParamType > 0 And ParamType <= 69) Then
                       If JctParamRecOrder(ParamType) > 0 Then
                           ParameterOK = True
                       Else
                           If JctParamRecOrderStatic(ParamType) > 0 Then
                               ParameterOK = True
                           End If
                       End If
                   End If

               Case TransObjTypeEnum.TransObjTypePump
                   If (ParamType > 0 And ParamType <= 55) Then
                       If PumpParamRecOrder(ParamType) > 0 Then ParameterOK = True
                   End If

               Case TransObjTypeEnum.TransObjTypeValve
                   If (ParamType > 0 And ParamType <= 26) Then
                       If ValveParamRecOrder(ParamType) > 0 Then ParameterOK = True
                   End If

               Case TransObjTypeEnum.TransObjTypeHex
                   If (ParamType > 0 And ParamType <= 22) Then
                       If HexParamRecOrder(ParamType) > 0 Then ParameterOK = True
                   End If

               Case TransObjTypeEnum.TransObjTypeTank
                   If (ParamType > 0 And ParamType <= 16) Then
                       If TankParamRecOrder(ParamType) > 0 Then ParameterOK = True
                   End If

               Case TransObjTypeEnum.TransObjTypePipeHT
                   If (ParamType > 0 And ParamType <= 30) Then
                       If PipeHTParamRecOrder(ParamType) > 0 Then ParameterOK = True
                   End If

               Case TransObjTypeEnum.TransObjTypeOptPipe
                   ' Optimizer pipe output is offered only when automated sizing is used
                   ' anywhere.
                   If IsAutomatedSizingUsedAny() Then
                       If (ParamType > 0 And ParamType <= 19) Then
                           If OptPipeParamRecOrder(ParamType) > 0 Then ParameterOK = True
                       End If
                   Else
                       ParameterOK = False
                   End If

               ' Optimizer pump, control valve and general junction outputs are never offered.
               Case TransObjTypeEnum.TransObjTypeOptPump
                   ParameterOK = False

               Case TransObjTypeEnum.TransObjTypeOptCV
                   ParameterOK = False

               Case TransObjTypeEnum.TransObjTypeOptGenJct
                   ParameterOK = False

               Case TransObjTypeEnum.TransObjTypeSlurry
                   ' Slurry output is offered only when SSLFlag is 2.
                   If SSLFlag = 2 Then
                       If (ParamType > 0 And ParamType <= 88) Then
                           If SlurryParamRecOrder(ParamType) > 0 Then ParameterOK = True
                       End If
                   End If

               Case TransObjTypeEnum.TransObjTypeFluidPipeInfo
                   Dim ii As Integer

                   If NumPureFluidsInFile > 0 Then
                       ' The parameter must be in the file's ID list, and the fluid must also
                       ' resolve to a nonzero object.
                       For ii = 1 To NumFluidPramsPerPipe
                           If FluidPipeParamID(ii) = ParamType Then
                               ParameterOK = True
                               Exit For
                           End If
                       Next ii
                       If ParameterOK Then
                           'check that the fluid is in the pipeline
                           If GetFluidObjectFromIR(CheckFluidID, 0) = 0 Then
                               ParameterOK = False
                           End If
                       End If
                   End If

               Case TransObjTypeEnum.TransObjTypeFluidJctInfo
                   Dim ii As Integer

                   If NumPureFluidsInFile > 0 Then
                       For ii = 1 To NumFluidPramsPerJct
                           If FluidJctParamID(ii) = ParamType Then
                               ParameterOK = True
                               Exit For
                           End If
                       Next ii
                       If ParameterOK Then
                           'check that the fluid is in the pipeline
                           If GetFluidObjectFromIR(CheckFluidID, 0) = 0 Then
                               ParameterOK = False
                           End If
                       End If
                   End If

               Case TransObjTypeEnum.TransObjTypePipeCostReport
                   'is handled elsewhere
               Case TransObjTypeEnum.TransObjTypeJctCostReport
                   'is handled elsewhere
               Case TransObjTypeEnum.TransObjTypeAddLossCostReport
                   'is handled elsewhere
           End Select

       End Function

End Class
