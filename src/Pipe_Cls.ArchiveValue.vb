Option Strict Off
Option Explicit On

Partial Friend Class Pipe_Cls

#Region "Results Processing"

    ''' <summary>
    ''' InputType -1 returns the local flow regime and -2 the inlet demand pressure. Any other value
    ''' returns the not-available text with ReturnErrFlag set to -1.
    ''' </summary>
    Friend Sub GetArchiveOutputValue(ByRef ArchiveString As String, ByRef InputType As Integer, ByRef ReturnStringValue As String, ByRef ReturnErrFlag As Integer)

        'Will be passed a good archive string will return an output string. The ReturnErr flag is changed to -1 if no data was available
        'as will be the case for a dynamic element.

        If GlobalDeclarations.EXE_Mode Then
            ' In EXE mode a failed read does not stop the method, so a short or malformed record
            ' still returns a value.
            On Error Resume Next
        End If

        Dim InputNumber As Double
        ' Each read moves this position forward past the field it read.
        Dim LocationPoint As Integer = 1

        Dim SeparatorType As Integer = 0 'Set to 1 if two character separator required, other case will be the default single character (vb tab)

        ReturnErrFlag = 0 'pass back a good status unless no results

        'New code do not read heading as not saved
        Dim InputInteger As Integer 'Temp integer when reading the archived string
        Dim ErrFlag As Integer
        'if here then good data from dynamic element instance - start reading
        GetIntegerData(ArchiveString, LocationPoint, SeparatorType, InputInteger, ErrFlag) 'read past pipe number

        GetDoubleData(ArchiveString, LocationPoint, SeparatorType, InputNumber, ErrFlag) 'read past flow
        GetDoubleData(ArchiveString, LocationPoint, SeparatorType, InputNumber, ErrFlag) 'read inlet press

        If InputType = -2 Then
            ReturnStringValue = InputNumber.ToString
            Exit Sub
        End If

        ' Fields must be read in the order ArchiveOutput wrote them, since each read starts where
        ' the last one ended: the outlet pressure, then the other seven inlet/outlet pairs.
        For i As Integer = 1 To 15
            GetDoubleData(ArchiveString, LocationPoint, SeparatorType, InputNumber, ErrFlag)
        Next i
        GetIntegerData(ArchiveString, LocationPoint, SeparatorType, InputInteger, ErrFlag) 'read number of concentrations

        ' A concentration count of zero or less skips this loop.
        For i As Integer = 1 To InputInteger
            GetDoubleData(ArchiveString, LocationPoint, SeparatorType, InputNumber, ErrFlag)
        Next i
        GetIntegerData(ArchiveString, LocationPoint, SeparatorType, InputInteger, ErrFlag) 'read past model status
        GetIntegerData(ArchiveString, LocationPoint, SeparatorType, InputInteger, ErrFlag) 'local flow regime (choke status)

        If InputType = -1 Then
            ReturnStringValue = InputInteger.ToString
            Exit Sub
        End If

        ReturnStringValue = GetSpecialOutputTextNA()
        ReturnErrFlag = -1

    End Sub

#End Region

End Class
