' Writes one time step of transient results to an already open output file, either as binary
' Single values through FilePut or as one text line per value through PrintLine, chosen by
' ASCIIFile. WriteXStreamOutput writes pipes first, then junctions that have transient output,
' then applied force sets, so the position of each value in a step depends on that order.
' WriteXStreamNULLOutput walks the same objects and writes the flag from GetSpecialOutputFlags(4,
' False) in place of every pipe, junction and force-set value. Both methods end by storing the
' file position in LastRecord. ReadRecord reads one value back by record number.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic

Partial Friend Class TransientOutputFile

    ''' <summary>
    ''' Only checks whether the file is open and then returns, so it writes nothing and leaves
    ''' LastRecord unchanged.
    ''' </summary>
    Friend Sub WriteTransWHOutput()
        If Not FileIsOpen Then Exit Sub

    End Sub   'WriteTransWHOutput

    ''' <summary>
    ''' Writes whatever the pipe, junction and force-set objects currently hold, so it should be
    ''' called once their values for the step are set.
    ''' </summary>
    Friend Sub WriteXStreamOutput() 'write a record for each section in each pipe to XStream Explorer Output file
        ' A closed file makes this return silently, with no values written and LastRecord left as
        ' it was.
        If Not FileIsOpen Then Exit Sub

        Dim iPipe As Integer
        For iPipe = 1 To MaxPipeIndex
            With PipeObj(iPipe)

                ' Type 0 writes every section from 0 through NSections, so NSections of 10 gives
                ' 11 sections; any other value writes only the sections listed by the user.
                If .TransientOutputType = 0 Then 'use standard sections
                    ' nSection is a Long here but the callee takes an Integer; Option Strict Off
                    ' allows the implicit narrowing.
                    Dim nSection As Long
                    For nSection = 0 To .NSections
                        WritePipeSectionParametersXStream(iPipe, nSection, False)
                    Next
                Else 'user is specifying which sections to write output for
                    Dim N, nSection As Integer
                    ' The user list is read from index 1; a count of zero writes no section values
                    ' for this pipe.
                    For N = 1 To .NumTransientOutputSections
                        nSection = .TransientOutputSectionsUser(N)
                        WritePipeSectionParametersXStream(iPipe, nSection, False)
                    Next
                End If

            End With
        Next iPipe

        'JUNCTION OUTPUT******************************************************
        Dim iJct As Integer
        For iJct = 1 To MaxJctIndex
            Dim JP As JunctionCommon
            JP = JctObj(iJct)
            ' Junctions with TransientOutput of 0 add nothing to the step; the GoTo jumps past the
            ' Select to the loop's Next.
            If JP.TransientOutput = 0 Then GoTo NextJct

            ' Each type writes a fixed number of values: check 1, control valve 3, pump 3, relief
            ' valve 2, spray 1, tank 5, valve 3, and any other type 1. The null writer keeps the
            ' same counts.
            Select Case JP.JctType
                Case JunctionCommon.eJctType.jtCheck
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, CSng(JP.JCheckValve.LastCv))
                    Else
                        PrintLine(OutFileNum, CSng(JP.JCheckValve.LastCv))
                    End If
                Case JunctionCommon.eJctType.jtControl
                    ' A negative LastCv still takes three slots, filled with NaN, so the control
                    ' valve count stays at three.
                    If JP.JControlValve.LastCv < 0 Then
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, System.Single.NaN)
                            FilePut(OutFileNum, System.Single.NaN)
                            FilePut(OutFileNum, System.Single.NaN)
                        Else
                            PrintLine(OutFileNum, System.Single.NaN)
                            PrintLine(OutFileNum, System.Single.NaN)
                            PrintLine(OutFileNum, System.Single.NaN)
                        End If
                    Else
                        ' With Cv_user_input, LastCv is converted by Cv_To_Kv and the opening is
                        ' looked up from that value; other loss types pass LastCv directly to the
                        ' lookup.
                        If JP.JControlValve.LossType = ValveLossCalculation.Cv_user_input Then
                            If Not ASCIIFile Then
                                'For Cv_user_input the CV loss type, which is K, should be computed 
                                Dim KValue As Single
                                ' KValue is used only for the opening lookup; the first value
                                ' written is still the raw LastCv.
                                KValue = Cv_To_Kv(JP.JControlValve.LastCv)
                                FilePut(OutFileNum, CSng(JP.JControlValve.LastCv))
                                ' Dividing by 100 gives the opening as a fraction, so an opening
                                ' of 45 is written as 0.45.
                                FilePut(OutFileNum, CSng(JP.JControlValve.GetOpenPctFromCV(KValue) / 100))
                                FilePut(OutFileNum, CSng(JP.JControlValve.LastXT))
                            Else
                                Dim KValue As Single
                                KValue = Cv_To_Kv(JP.JControlValve.LastCv)
                                PrintLine(OutFileNum, CSng(JP.JControlValve.LastCv))
                                PrintLine(OutFileNum, CSng(JP.JControlValve.GetOpenPctFromCV(KValue) / 100))
                                PrintLine(OutFileNum, CSng(JP.JControlValve.LastXT))
                            End If
                        Else  'ordinary control valve with Cv curve entry
                            If Not ASCIIFile Then
                                FilePut(OutFileNum, CSng(JP.JControlValve.LastCv))
                                FilePut(OutFileNum, CSng(JP.JControlValve.GetOpenPctFromCV(JP.JControlValve.LastCv) / 100))
                                FilePut(OutFileNum, CSng(JP.JControlValve.LastXT))
                            Else
                                PrintLine(OutFileNum, CSng(JP.JControlValve.LastCv))
                                ' Same order as the binary branch: Cv, opening fraction, then
                                ' LastXT, one per line.
                                PrintLine(OutFileNum, CSng(JP.JControlValve.GetOpenPctFromCV(JP.JControlValve.LastCv) / 100))
                                PrintLine(OutFileNum, CSng(JP.JControlValve.LastXT))
                            End If
                        End If 'control valve loss type
                    End If 'cv<0 not entered; control valve open
                ' Pump values go in the order speed, power, motor torque.
                Case JunctionCommon.eJctType.jtPump
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, CSng(JP.JPump.LastSpeed))
                        FilePut(OutFileNum, CSng(JP.JPump.LastPower))
                        FilePut(OutFileNum, CSng(JP.JPump.LastTorqueMotor))
                    Else
                        PrintLine(OutFileNum, CSng(JP.JPump.LastSpeed))
                        PrintLine(OutFileNum, CSng(JP.JPump.LastPower))
                        PrintLine(OutFileNum, CSng(JP.JPump.LastTorqueMotor))
                    End If
                ' Relief valve writes two values: Cv, then valve flow.
                Case JunctionCommon.eJctType.jtReliefValve
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, CSng(JP.JReliefValve.LastCv))
                    Else
                        PrintLine(OutFileNum, CSng(JP.JReliefValve.LastCv))
                    End If
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, CSng(JP.JReliefValve.LastValveFlow))
                    Else
                        PrintLine(OutFileNum, CSng(JP.JReliefValve.LastValveFlow))
                    End If
                Case JunctionCommon.eJctType.jtSpray
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, CSng(JP.JSpray.ExitFlowrate))
                    Else
                        PrintLine(OutFileNum, CSng(JP.JSpray.ExitFlowrate))
                    End If
                ' Tank values go in the order pressure, temperature, mass, internal energy,
                ' volume.
                Case JunctionCommon.eJctType.jtTank
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, CSng(JP.JTank.TransientTankPressure))
                        FilePut(OutFileNum, CSng(JP.JTank.TransientTankTemperature))
                        FilePut(OutFileNum, CSng(JP.JTank.TransientTankMass))
                        FilePut(OutFileNum, CSng(JP.JTank.TransientInternalEnergy))
                        FilePut(OutFileNum, CSng(JP.JTank.TransientVolume))
                    Else
                        PrintLine(OutFileNum, CSng(JP.JTank.TransientTankPressure))
                        PrintLine(OutFileNum, CSng(JP.JTank.TransientTankTemperature))
                        PrintLine(OutFileNum, CSng(JP.JTank.TransientTankMass))
                        PrintLine(OutFileNum, CSng(JP.JTank.TransientInternalEnergy))
                        PrintLine(OutFileNum, CSng(JP.JTank.TransientVolume))
                    End If
                Case JunctionCommon.eJctType.jtValve
                    ' For Cv_user_input, the opening is looked up from LastKv rather than LastCv;
                    ' both branches still write LastCv as the first value and pass False as the
                    ' second lookup argument.
                    If JP.JValve.LossType = ValveLossCalculation.Cv_user_input Then
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, CSng(JP.JValve.LastCv))
                            FilePut(OutFileNum, CSng(JP.JValve.GetOpenPctFromCV(JP.JValve.LastKv, False) / 100))
                            FilePut(OutFileNum, CSng(JP.JValve.LastXt))
                        Else
                            PrintLine(OutFileNum, CSng(JP.JValve.LastCv))
                            PrintLine(OutFileNum, CSng(JP.JValve.GetOpenPctFromCV(JP.JValve.LastKv, False) / 100))
                            PrintLine(OutFileNum, CSng(JP.JValve.LastXt))
                        End If
                    Else
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, CSng(JP.JValve.LastCv))
                            FilePut(OutFileNum, CSng(JP.JValve.GetOpenPctFromCV(JP.JValve.LastCv, False) / 100))
                            FilePut(OutFileNum, CSng(JP.JValve.LastXt))
                        Else
                            PrintLine(OutFileNum, CSng(JP.JValve.LastCv))
                            PrintLine(OutFileNum, CSng(JP.JValve.GetOpenPctFromCV(JP.JValve.LastCv, False) / 100))
                            PrintLine(OutFileNum, CSng(JP.JValve.LastXt))
                        End If
                    End If
                ' Other junction types still take one slot: 0.0 in binary, or an empty line in
                ' text, so later values keep their positions.
                Case Else
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, 0.0F)
                    Else
                        PrintLine(OutFileNum, "") 'empty line for junctions that cannot write any output
                    End If
            End Select 'jct type
NextJct:
        Next iJct

        Dim FS As ForceSet
        Dim iFSet As Integer

        ' Only force sets with Apply set write anything; each writes three values, in the order
        ' force without friction momentum, friction part, momentum part.
        For iFSet = 1 To ForceSetManager.NumberofForceSets
            If ForceSetManager(iFSet).Apply Then
                FS = ForceSetManager(iFSet)
                With FS
                    If Not ASCIIFile Then
                        ' These are written without CSng, so in binary mode the number of bytes
                        ' follows the declared type of each property, unlike the junction values,
                        ' which are all Single.
                        FilePut(OutFileNum, .ForceWOFricMomentAtTimestep)
                    Else
                        PrintLine(OutFileNum, .ForceWOFricMomentAtTimestep)
                    End If
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, .ForceFrictionPartTimestep)
                    Else
                        PrintLine(OutFileNum, .ForceFrictionPartTimestep)
                    End If
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, .ForceMomentumPartTimestep)
                    Else
                        PrintLine(OutFileNum, .ForceMomentumPartTimestep)
                    End If
                End With 'FS
            End If
        Next iFSet

        ' Stores the file's next read or write position after this step's values.
        LastRecord = Seek(OutFileNum)
    End Sub 'WriteXStreamOutput

    ''' <summary>
    ''' Writes a step of placeholder values with the same junction and force-set counts as
    ''' WriteXStreamOutput.
    ''' </summary>
    Friend Sub WriteXStreamNULLOutput() 'write a record for each section in each pipe to XStream Explorer Output file
        If Not FileIsOpen Then Exit Sub

        Dim iPipe As Integer
        Dim NullValue As Single
        ' The flag is fetched once here and reused for every junction and force-set slot; the pipe
        ' writer fetches its own.
        NullValue = GetSpecialOutputFlags(4, False)

        For iPipe = 1 To MaxPipeIndex
            With PipeObj(iPipe)
                ' Section selection matches WriteXStreamOutput, so both writers cover the same
                ' pipe sections.
                If .TransientOutputType = 0 Then 'use standard sections
                    Dim nSection As Long
                    For nSection = 0 To .NSections
                        WritePipeSectionParametersXStream(iPipe, nSection, True)
                    Next
                Else 'user is specifying which sections to write output for
                    Dim N, nSection As Integer
                    For N = 1 To .NumTransientOutputSections
                        nSection = .TransientOutputSectionsUser(N)
                        WritePipeSectionParametersXStream(iPipe, nSection, True)
                    Next
                End If
            End With
        Next iPipe

        'JUNCTION OUTPUT******************************************************
        Dim iJct As Integer
        For iJct = 1 To MaxJctIndex
            Dim JP As JunctionCommon
            JP = JctObj(iJct)
            ' Junctions without transient output are skipped here too, as in WriteXStreamOutput.
            If JP.TransientOutput = 0 Then GoTo NextJct

            Select Case JP.JctType
                Case JunctionCommon.eJctType.jtCheck
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If
                Case JunctionCommon.eJctType.jtControl
                    ' Both branches write three values, matching the control valve case in
                    ' WriteXStreamOutput, which also writes three values in every branch,
                    ' including the NaN one.
                    If JP.JControlValve.LossType = ValveLossCalculation.Cv_user_input Then
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                        Else
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                        End If
                    Else
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                        Else
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                        End If
                    End If
                Case JunctionCommon.eJctType.jtPump
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                        FilePut(OutFileNum, NullValue)
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                        PrintLine(OutFileNum, NullValue)
                        PrintLine(OutFileNum, NullValue)
                    End If
                Case JunctionCommon.eJctType.jtReliefValve
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If
                Case JunctionCommon.eJctType.jtSpray
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If
                Case JunctionCommon.eJctType.jtTank
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                        FilePut(OutFileNum, NullValue)
                        FilePut(OutFileNum, NullValue)
                        FilePut(OutFileNum, NullValue)
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                        PrintLine(OutFileNum, NullValue)
                        PrintLine(OutFileNum, NullValue)
                        PrintLine(OutFileNum, NullValue)
                        PrintLine(OutFileNum, NullValue)
                    End If
                Case JunctionCommon.eJctType.jtValve
                    If JP.JValve.LossType = ValveLossCalculation.Cv_user_input Then
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                        Else
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                        End If
                    Else
                        If Not ASCIIFile Then
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                            FilePut(OutFileNum, NullValue)
                        Else
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                            PrintLine(OutFileNum, NullValue)
                        End If
                    End If
                ' As in the real writer, text mode writes an empty line, not the flag, for other
                ' junction types.
                Case Else
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, "") 'empty line for junctions that cannot write any output
                    End If
            End Select 'jct type
NextJct:
        Next iJct

        Dim FS As ForceSet
        Dim iFSet As Integer

        For iFSet = 1 To ForceSetManager.NumberofForceSets
            ' Only applied force sets are filled, three values each, matching WriteXStreamOutput.
            If ForceSetManager(iFSet).Apply Then
                FS = ForceSetManager(iFSet)
                With FS
                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If

                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If

                    If Not ASCIIFile Then
                        FilePut(OutFileNum, NullValue)
                    Else
                        PrintLine(OutFileNum, NullValue)
                    End If
                End With 'FS
            End If
        Next iFSet

        ' Same as in WriteXStreamOutput: stores the position after this step's placeholder values.
        LastRecord = Seek(OutFileNum)

    End Sub 'WriteXStreamNullOutput

    ''' <summary>
    ''' Writes the values for one pipe section through WriteRecord, or only flag values when
    ''' WriteNullValue is True.
    ''' </summary>
    Private Sub WritePipeSectionParametersXStream(iPipe As Integer, nSection As Integer, WriteNullValue As Boolean)

        Dim NumPipeValues As Integer
        NumPipeValues = NUM_PIPE_TRANSOUT_XSTREAM

        ' The null path writes NUM_PIPE_TRANSOUT_XSTREAM plus PipeNumRadialTemps(iPipe) values and
        ' never reads nSection, so the section index has no effect on what it writes.
        If WriteNullValue Then
            Dim NullValue As Single
            NullValue = GetSpecialOutputFlags(4, False)
            For i As Integer = 1 To NumPipeValues + PipeNumRadialTemps(iPipe)
                WriteRecord(NullValue)
            Next
            Exit Sub
        End If

        With PipeObj(iPipe)
            ' Eleven per-section values follow in this fixed order, then the ambient temperature,
            ' which makes twelve before any radial temperatures.
            WriteRecord(.PStaticSecNew(nSection))
            WriteRecord(.TStaticSecNew(nSection))
            WriteRecord(.EnthalpyStaticSecNew(nSection))
            WriteRecord(.VelSecNew(nSection))
            WriteRecord(.RhoStaticSecNew(nSection))
            WriteRecord(.SonicVelStaticSecNew(nSection))
            WriteRecord(.BetaSecNew(nSection))
            WriteRecord(.GammaSecNew(nSection))
            WriteRecord(.CpSpecificHeatSecNew(nSection))
            WriteRecord(.DynamicViscositySecNew(nSection))
            WriteRecord(.TemperatureSaturationSecNew(nSection))

            ' The ambient temperature does not depend on nSection, so every section of a pipe gets
            ' the same value here.
            WriteRecord(.GetAmbientTemperature())

            'write the appropriate radial thermal temperatures
            Select Case FilePipeRadialTempMode
                ' Any mode value other than 1 or 2 adds no radial temperatures.
                Case 0
                    'skip
                Case 1
                    'inner and outer wall only
                    WriteRecord(.Thermal_TemperatureNew(0, nSection, 0))
                    ' Mode 1 adds two values read at radial index 0 of this section, with last
                    ' arguments 0 and 1.
                    WriteRecord(.Thermal_TemperatureNew(0, nSection, 1))
                ' Mode 2 runs iR from 1 to the node count minus 1, so 5 nodes give 4 values; node
                ' 0 is not written, and a count of 1 or less writes nothing.
                Case 2
                    'ALL radial nodes
                    For iR As Integer = 1 To .Thermal_NumberRadialThermalNodes - 1
                        WriteRecord(.Thermal_TemperatureNew(iR, nSection, -1))
                    Next iR 'r node
            End Select 'file pipe temp mode
        End With

    End Sub 'WritePipeSectionParametersXStream

    ''' <summary>
    ''' Single place where a value takes the binary or text form: 4 bytes through FilePut, or one
    ''' text line through PrintLine.
    ''' </summary>
    Private Sub WriteRecord(Value As Single)
        If Not ASCIIFile Then
            FilePut(OutFileNum, Value)
        Else
            PrintLine(OutFileNum, Value)
        End If
    End Sub 'WriteRecord

    ''' <summary>
    ''' Reads one value back from the output file at RecordNum into TempSingle.
    ''' </summary>
    Private Sub ReadRecord(RecordNum As Long, ByRef TempSingle As Single)
        ' A record number of 0 returns 0 without touching the file.
        If RecordNum = 0 Then
            TempSingle = 0
            Return 'zeros were written
        End If

        If Not ASCIIFile Then
            ' In binary mode RecordNum is passed to FileGet as the position to read from.
            FileGet(OutFileNum, TempSingle, RecordNum)
        Else
            ' In text mode the file is moved to RecordNum and one line is read and converted; both
            ' branches change the file position that the write methods also use.
            Seek(OutFileNum, RecordNum)
            Dim strRecord As String = LineInput(OutFileNum)
            TempSingle = CSingle(strRecord, False, False)
        End If
    End Sub 'ReadRecord

    ''' <summary>
    ''' Has no statements, so it writes nothing and, unlike the other writers, does not check
    ''' FileIsOpen.
    ''' </summary>
    Friend Sub WriteWHSummaryOutput()

    End Sub 'WriteWHSummaryOutput


End Class 'TransientOutputFile
