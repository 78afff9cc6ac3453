' Extracts one display value from a delimited archive record by reading its fields in a fixed
' order and returning the one selected by InputType. Every read goes through GetIntegerData or
' GetStringData with the shared ArchivePtr cursor, so which field comes back depends entirely on
' how many fields were consumed before it; adding or removing a read shifts every later value. The
' leading header flags decide which layout applies, and a layout that does not carry the requested
' value yields the text from GetSpecialOutputTextNA. For InputType 17 to 19 the parse also
' overwrites the class field mvarMaxNumConstParams, so the call changes shared state.
Option Strict Off
Option Explicit On

Partial Friend Class Pipe_Cls

    '-----------------------

    Friend Sub GetOptArchiveOutputValue(ByRef ArchiveString As String, ByRef InputType As Integer, ByRef ReturnStringValue As String, ByRef ReturnErrFlag As Integer)

        ' When EXE_Mode is True, a runtime error in any read is skipped and execution continues
        ' with the next statement, so a short or malformed record leaves ReturnStringValue holding
        ' whatever was last assigned instead of raising.
        If EXE_Mode = True Then On Error Resume Next

        ' NumUasRadLocs is reused: first for the leading header integer, later for the supplement
        ' table's row count or for the value reported by InputType 14 to 16.
        Dim UasRadialPtr As Integer, NumUasRadLocs As Integer
        ' DensityType is scratch for every string read; each GetStringData call overwrites it, so
        ' only the last string read before the assignment is returned.
        Dim DensityType As String
        ' MaxUasRadLocs holds the integer inside the density block; InputType 14 requires it to be
        ' 0 and InputType 15 and 16 require 4, while the other types read it only to step past it.
        Dim MaxUasRadLocs As Integer
        Dim DensityFlag As Integer
        Dim SuppInfoPtr As Integer
        Dim IterationNum As Integer
        Dim NoVal As Integer
        Dim ArchivePtr As Integer
        Dim SepType As Integer
        ' Each read fills ReadErrFlag, but it is never checked here, so a failed read does not
        ' stop the parse.
        Dim ReadErrFlag As Integer

        ' The cursor starts at the first character and each read advances it, so the calls below
        ' must follow the archive's field order exactly.
        ArchivePtr = 1
        ' SepType 0 is passed unchanged to every read, so the whole record is parsed with one
        ' separator mode.
        SepType = 0
        ' Cleared up front so callers see 0 for every listed InputType; only the Case Else branch
        ' sets -1.
        ReturnErrFlag = 0

        ' The three header integers are read before the sizing check because every later field
        ' sits behind them.
        Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)
        Call GetIntegerData(ArchiveString, ArchivePtr, SepType, UasRadialPtr, ReadErrFlag)
        Call GetIntegerData(ArchiveString, ArchivePtr, SepType, DensityFlag, ReadErrFlag)
        ' With no automated sizing in use, the sub jumps to the end without touching
        ' ReturnStringValue, so the caller's incoming value is left as it was.
        If IsAutomatedSizingUsedAny() = False Then GoTo Finished

        ' Each InputType picks how many fields of the density block to skip before taking one. For
        ' example, InputType 1 reads a string, a string, an integer and a string, and returns that
        ' third string, while InputType 2 reads one more string and returns the fourth.
        Select Case InputType
        Case 1
            Select Case DensityFlag
            ' Only DensityFlag 1 or 5 lets the density block be read; any other flag is reported
            ' as not applicable.
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                ReturnStringValue = DensityType
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select
        Case 2
            Select Case DensityFlag
            ' Same prefix as InputType 1 plus one more string, so the value returned is the fourth
            ' string field.
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                ReturnStringValue = DensityType
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select

        Case 3
            Select Case DensityFlag
            ' Returns the fifth string field of the density block.
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                ReturnStringValue = DensityType
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select


        Case 7
            Select Case DensityFlag
            ' Returns the sixth string field: two strings, the integer, then four more strings.
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                ReturnStringValue = DensityType
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select

        Case 14

            Select Case DensityFlag
            ' InputType 14 reports a signed integer that sits after seven more strings, but only
            ' in the layout where MaxUasRadLocs is 0.
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)

                If MaxUasRadLocs = 0 Then
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    ' The integer reuses NumUasRadLocs. Positive values get an explicit plus sign,
                    ' so 3 becomes "+3", while zero and negatives are passed to ToSTR without a
                    ' prefix.
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)
                    If NumUasRadLocs > 0 Then
                        ReturnStringValue = "+" & CommonStrings.ToSTR(NumUasRadLocs)
                    Else
                        ReturnStringValue = CommonStrings.ToSTR(NumUasRadLocs)
                    End If

                Else
                    ' A layout with any other MaxUasRadLocs does not carry this value, so the
                    ' not-applicable text is returned.
                    ReturnStringValue = GetSpecialOutputTextNA()

                End If
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select

        Case 15

            Select Case DensityFlag
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)

                ' InputType 15 uses the layout where MaxUasRadLocs is 4 and reads eight strings
                ' before the signed integer, one more than InputType 14.
                If MaxUasRadLocs = 4 Then
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    ' The integer is formatted with the same plus-sign rule as InputType 14.
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)
                    If NumUasRadLocs > 0 Then
                        ReturnStringValue = "+" & CommonStrings.ToSTR(NumUasRadLocs)
                    Else
                        ReturnStringValue = CommonStrings.ToSTR(NumUasRadLocs)
                    End If

                Else
                    ReturnStringValue = GetSpecialOutputTextNA()

                End If
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select

        Case 16

            Select Case DensityFlag
            Case 1, 5
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)

                ' Same layout as InputType 15, with a ninth string before the signed integer.
                If MaxUasRadLocs = 4 Then
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)
                    If NumUasRadLocs > 0 Then
                        ReturnStringValue = "+" & CommonStrings.ToSTR(NumUasRadLocs)
                    Else
                        ReturnStringValue = CommonStrings.ToSTR(NumUasRadLocs)
                    End If

                Else
                    ReturnStringValue = GetSpecialOutputTextNA()

                End If
            Case Else
                ReturnStringValue = GetSpecialOutputTextNA()
            End Select

        Case 17
            ' InputType 17 to 19 need UasRadialPtr of at least 3; below that the value is reported
            ' as not applicable and the sub exits.
            If UasRadialPtr >= 3 Then

                Select Case DensityFlag
                ' With DensityFlag 1 or 5, the whole density block is skipped: two strings, an
                ' integer, nine strings and an integer. For other flags nothing is skipped here,
                ' and the table header is read straight after the record header.
                Case 1, 5
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)

                End Select

                ' The table header gives a row count followed by a per-row count; the row count
                ' overwrites NumUasRadLocs.
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag) 'num const params
                ' This writes the class field mvarMaxNumConstParams, so any other code reading it
                ' sees the value from the most recently parsed record.
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, mvarMaxNumConstParams, ReadErrFlag) 'constparams per iteration
                ' Skips rows times per-row integers; for example, 2 rows of 3 consume 6 pointers.
                ' A row or per-row count of 0 or less means the loops run zero times and read
                ' nothing.
                For IterationNum = 1 To NumUasRadLocs    ' max iterations
                    For NoVal = 1 To mvarMaxNumConstParams
                        Call GetIntegerData(ArchiveString, ArchivePtr, SepType, SuppInfoPtr, ReadErrFlag)  'pointers to supp info
                    Next NoVal
                Next IterationNum
                ' The first string after the table is the value returned for InputType 17.
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)

                ReturnStringValue = DensityType
            Else
                ReturnStringValue = GetSpecialOutputTextNA()
                ' Leaving here has the same effect as reaching Finished; ReturnErrFlag stays 0.
                Exit Sub

            End If

        Case 18
            If UasRadialPtr >= 3 Then

                Select Case DensityFlag
                Case 1, 5
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)

                End Select

                ' Same table skip as InputType 17; the table must be fully consumed before the
                ' trailing strings can be reached.
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag) 'num const params
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, mvarMaxNumConstParams, ReadErrFlag) 'constparams per iteration
                For IterationNum = 1 To NumUasRadLocs    ' max iterations
                    For NoVal = 1 To mvarMaxNumConstParams
                        Call GetIntegerData(ArchiveString, ArchivePtr, SepType, SuppInfoPtr, ReadErrFlag)  'pointers to supp info
                    Next NoVal
                Next IterationNum
                ' InputType 18 returns the second string after the table, so the first one is read
                ' and discarded.
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)

                ReturnStringValue = DensityType
            Else
                ReturnStringValue = GetSpecialOutputTextNA()
                Exit Sub

            End If

        Case 19
            ' Uses the same UasRadialPtr threshold and the same density-block and table layout as
            ' InputType 17 and 18.
            If UasRadialPtr >= 3 Then
                Select Case DensityFlag
                Case 1, 5
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, MaxUasRadLocs, ReadErrFlag)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                    Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag)

                End Select

                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, NumUasRadLocs, ReadErrFlag) 'num const params
                Call GetIntegerData(ArchiveString, ArchivePtr, SepType, mvarMaxNumConstParams, ReadErrFlag) 'constparams per iteration
                For IterationNum = 1 To NumUasRadLocs    ' max iterations
                    For NoVal = 1 To mvarMaxNumConstParams
                        Call GetIntegerData(ArchiveString, ArchivePtr, SepType, SuppInfoPtr, ReadErrFlag)  'pointers to supp info
                    Next NoVal
                Next IterationNum
                ' Three strings follow the table; only the third is kept.
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)
                Call GetStringData(ArchiveString, ArchivePtr, SepType, DensityType, ReadErrFlag, True)

                ' DensityType now holds the third trailing string, because the earlier two were
                ' overwritten.
                ReturnStringValue = DensityType
            Else
                ReturnStringValue = GetSpecialOutputTextNA()
                Exit Sub

            End If

        ' Any InputType not listed, such as 4 or 20, returns the not-applicable text and flags the
        ' error with -1.
        Case Else

            ReturnStringValue = GetSpecialOutputTextNA()
            ReturnErrFlag = -1
        End Select
' This is also the target of the early jump when no automated sizing is used; in that case
' ReturnErrFlag is 0 and ReturnStringValue is unchanged.
Finished:
    End Sub

End Class
