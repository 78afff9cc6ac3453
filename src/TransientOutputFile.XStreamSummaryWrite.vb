' Dumps the extreme values each pipe section reached during a transient run, each paired with the
' time it occurred, into the output file that is already open. WriteXStreamSummaryOutput goes
' through the pipes from index 1 to MaxPipeIndex. Inside each pipe it goes through the sections
' from 0 to NSections and writes a fixed sequence of 84 values per section. The class-level
' members FileIsOpen, ASCIIFile and OutFileNum must be set before the call. ASCIIFile changes only
' how the values are encoded, not their order. After the last value, the file position is saved in
' LastRecord.
Imports NationalInstruments.Analysis.Math

Partial Class TransientOutputFile

    ''' <summary>
    ''' Returns nothing; its result is the data appended at the current file position, so it must be
    ''' called at the point in the output where a reader expects the summary block. Records are
    ''' written pipe by pipe: every section of pipe 1, then every section of pipe 2, and so on.
    ''' </summary>
    Friend Sub WriteXStreamSummaryOutput()
        ' Without an open file the method returns at once, so nothing is written and LastRecord
        ' keeps its previous value.
        If FileIsOpen = False Then Exit Sub

        Dim PipeLoopIndex As Int32
        Dim I As Long
        ' Pipe indexing starts at 1, so an entry at PipeObj index 0 is never written. If
        ' MaxPipeIndex is below 1 the loop body does not run, but LastRecord is still refreshed at
        ' the end.
        For PipeLoopIndex = 1 To MaxPipeIndex
            With PipeObj(PipeLoopIndex)
                ' The section count is read once per pipe. The loop below runs from 0 to GT
                ' inclusive, so a pipe with NSections = 10 gives 11 section records, or 11 × 84 =
                ' 924 values.
                Dim GT As Long = .NSections

                ' Each pass writes one section's record in a fixed order: pressure, temperature
                ' and enthalpy at 8 values each, then thirteen groups of 4 values, then 8 wall
                ' temperature values. Nothing in the stream labels the values, so a reader must
                ' take them in exactly this order.
                For I = 0 To GT
                    ' The binary-or-ASCII test is repeated for every group, but both branches of
                    ' each group write the same values in the same order. Adding a quantity
                    ' therefore means adding it to both branches at the same position.
                    If ASCIIFile = False Then
                        ' FilePut with record number -1 writes at the current position, so the
                        ' values follow one another with no gaps. CSng makes each value a Single
                        ' of four bytes. One section record is therefore 84 × 4 = 336 bytes, and
                        ' the 11-section pipe above takes 3696 bytes.
                        FilePut(OutFileNum, CSng(.PStaticSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.PStaticSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.PStaticSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.PStaticSecMinTime(I)), -1)
                        ' Each 8-value group gives the static maximum, its time, the static
                        ' minimum and its time, then the same four for the stagnation quantity.
                        FilePut(OutFileNum, CSng(.PStagSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.PStagSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.PStagSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.PStagSecMinTime(I)), -1)
                    Else
                        ' In ASCII mode each value goes on its own line, so a section record is 84
                        ' lines and a value's place is its line number within the record.
                        PrintLine(OutFileNum, CSng(.PStaticSecMax(I)))
                        PrintLine(OutFileNum, CSng(.PStaticSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.PStaticSecMin(I)))
                        PrintLine(OutFileNum, CSng(.PStaticSecMinTime(I)))
                        PrintLine(OutFileNum, CSng(.PStagSecMax(I)))
                        PrintLine(OutFileNum, CSng(.PStagSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.PStagSecMin(I)))
                        PrintLine(OutFileNum, CSng(.PStagSecMinTime(I)))
                    End If

                    ' Temperature uses the same 8-value static-then-stagnation layout as pressure,
                    ' placing these values at positions 9 to 16 of the section record.
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.TStaticSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.TStaticSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.TStaticSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.TStaticSecMinTime(I)), -1)
                        FilePut(OutFileNum, CSng(.TStagSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.TStagSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.TStagSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.TStagSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.TStaticSecMax(I)))
                        PrintLine(OutFileNum, CSng(.TStaticSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.TStaticSecMin(I)))
                        PrintLine(OutFileNum, CSng(.TStaticSecMinTime(I)))
                        PrintLine(OutFileNum, CSng(.TStagSecMax(I)))
                        PrintLine(OutFileNum, CSng(.TStagSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.TStagSecMin(I)))
                        PrintLine(OutFileNum, CSng(.TStagSecMinTime(I)))
                    End If

                    ' Enthalpy closes the 8-value groups and fills positions 17 to 24 of the
                    ' section record.
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.EnthalpyStaticSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStaticSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStaticSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStaticSecMinTime(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStagSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStagSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStagSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.EnthalpyStagSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.EnthalpyStaticSecMax(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStaticSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStaticSecMin(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStaticSecMinTime(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStagSecMax(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStagSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStagSecMin(I)))
                        PrintLine(OutFileNum, CSng(.EnthalpyStagSecMinTime(I)))
                    End If

                    ' From here on each group holds only four values: the maximum, the time of the
                    ' maximum, the minimum and the time of the minimum.
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.FlowUpSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.FlowUpSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.FlowUpSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.FlowUpSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.FlowUpSecMax(I)))
                        PrintLine(OutFileNum, CSng(.FlowUpSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.FlowUpSecMin(I)))
                        PrintLine(OutFileNum, CSng(.FlowUpSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.VelSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.VelSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.VelSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.VelSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.VelSecMax(I)))
                        PrintLine(OutFileNum, CSng(.VelSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.VelSecMin(I)))
                        PrintLine(OutFileNum, CSng(.VelSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.MachSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.MachSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.MachSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.MachSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.MachSecMax(I)))
                        PrintLine(OutFileNum, CSng(.MachSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.MachSecMin(I)))
                        PrintLine(OutFileNum, CSng(.MachSecMinTime(I)))
                    End If

                    ' Static and stagnation density are written as two separate 4-value groups, so
                    ' together they fill eight consecutive positions in the same order as the
                    ' earlier 8-value groups.
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.RhoStaticSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.RhoStaticSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.RhoStaticSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.RhoStaticSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.RhoStaticSecMax(I)))
                        PrintLine(OutFileNum, CSng(.RhoStaticSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.RhoStaticSecMin(I)))
                        PrintLine(OutFileNum, CSng(.RhoStaticSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.RhoStagSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.RhoStagSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.RhoStagSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.RhoStagSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.RhoStagSecMax(I)))
                        PrintLine(OutFileNum, CSng(.RhoStagSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.RhoStagSecMin(I)))
                        PrintLine(OutFileNum, CSng(.RhoStagSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.REUpSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.REUpSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.REUpSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.REUpSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.REUpSecMax(I)))
                        PrintLine(OutFileNum, CSng(.REUpSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.REUpSecMin(I)))
                        PrintLine(OutFileNum, CSng(.REUpSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.SonicVelStaticSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.SonicVelStaticSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.SonicVelStaticSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.SonicVelStaticSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.SonicVelStaticSecMax(I)))
                        PrintLine(OutFileNum, CSng(.SonicVelStaticSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.SonicVelStaticSecMin(I)))
                        PrintLine(OutFileNum, CSng(.SonicVelStaticSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.BetaSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.BetaSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.BetaSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.BetaSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.BetaSecMax(I)))
                        PrintLine(OutFileNum, CSng(.BetaSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.BetaSecMin(I)))
                        PrintLine(OutFileNum, CSng(.BetaSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.GammaSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.GammaSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.GammaSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.GammaSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.GammaSecMax(I)))
                        PrintLine(OutFileNum, CSng(.GammaSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.GammaSecMin(I)))
                        PrintLine(OutFileNum, CSng(.GammaSecMinTime(I)))
                    End If

                    ' Like every other value, these are converted with CSng, so both formats keep
                    ' only Single precision whatever the source fields hold.
                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.CpSpecificHeatSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.CpSpecificHeatSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.CpSpecificHeatSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.CpSpecificHeatSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.CpSpecificHeatSecMax(I)))
                        PrintLine(OutFileNum, CSng(.CpSpecificHeatSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.CpSpecificHeatSecMin(I)))
                        PrintLine(OutFileNum, CSng(.CpSpecificHeatSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.DynamicViscositySecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.DynamicViscositySecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.DynamicViscositySecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.DynamicViscositySecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.DynamicViscositySecMax(I)))
                        PrintLine(OutFileNum, CSng(.DynamicViscositySecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.DynamicViscositySecMin(I)))
                        PrintLine(OutFileNum, CSng(.DynamicViscositySecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.TemperatureSaturationSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureSaturationSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureSaturationSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureSaturationSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.TemperatureSaturationSecMax(I)))
                        PrintLine(OutFileNum, CSng(.TemperatureSaturationSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.TemperatureSaturationSecMin(I)))
                        PrintLine(OutFileNum, CSng(.TemperatureSaturationSecMinTime(I)))
                    End If

                    If ASCIIFile = False Then
                        FilePut(OutFileNum, CSng(.TemperatureSuperheatSecMax(I)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureSuperheatSecMaxTime(I)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureSuperheatSecMin(I)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureSuperheatSecMinTime(I)), -1)
                    Else
                        PrintLine(OutFileNum, CSng(.TemperatureSuperheatSecMax(I)))
                        PrintLine(OutFileNum, CSng(.TemperatureSuperheatSecMaxTime(I)))
                        PrintLine(OutFileNum, CSng(.TemperatureSuperheatSecMin(I)))
                        PrintLine(OutFileNum, CSng(.TemperatureSuperheatSecMinTime(I)))
                    End If

                    'Pipe temps
                    If ASCIIFile = False Then
                        ' The wall temperature array takes four indices. The first is fixed at 0,
                        ' the second is the section, and the third is written for 0 and then 1.
                        ' The fourth picks the maximum or minimum through MaxMinEnum. The result
                        ' is max, max time, min, min time for third index 0, then the same four
                        ' for index 1, filling positions 77 to 84.
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 0, MaxMinEnum.MaxFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 0, MaxMinEnum.MaxFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 0, MaxMinEnum.MinFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 0, MaxMinEnum.MinFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 1, MaxMinEnum.MaxFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 1, MaxMinEnum.MaxFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 1, MaxMinEnum.MinFlag)), -1)
                        FilePut(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 1, MaxMinEnum.MinFlag)), -1)
                    Else
                        ' The ASCII branch keeps the same index order, so both formats stay
                        ' aligned value for value.
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 0, MaxMinEnum.MaxFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 0, MaxMinEnum.MaxFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 0, MaxMinEnum.MinFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 0, MaxMinEnum.MinFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 1, MaxMinEnum.MaxFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 1, MaxMinEnum.MaxFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMin(0, I, 1, MaxMinEnum.MinFlag)))
                        PrintLine(OutFileNum, CSng(.TemperatureRadialSurfSecMaxMinTime(0, I, 1, MaxMinEnum.MinFlag)))
                    End If

                Next
            End With
        Next
        ' Seek reports the position where the next write would start, so LastRecord marks the end
        ' of the summary just written. For a file opened in binary mode, one 11-section pipe
        ' written from position 1 leaves LastRecord at 3697.
        LastRecord = Seek(OutFileNum)
    End Sub

End Class
