''' <summary>
''' Messages and progress of a running solution: the progress window's message list, the
''' junction event messages of a transient (kept in time order), event checks before a run, and
''' elapsed-time text.
''' </summary>
Module Solver3

    ''' <summary>Junction transient messages of the current run: (time in seconds, text), in time order.</summary>
    Friend TransientMessagesByTime As New List(Of KeyValuePair(Of Single, String))

    ''' <summary>Adds a line to the progress window's message list.</summary>
    Friend Sub AddMessageToIterateForm(ByVal Text As String)
        FORMSolutionProgress.LST_Message.Items.Add(Text)
        FORMSolutionProgress.LST_Message.TopIndex = FORMSolutionProgress.LST_Message.Items.Count - 1
    End Sub

    ''' <summary>Adds a junction transient message after every message at the same or an earlier time.</summary>
    Friend Sub AddTransientMessageByTime(ByVal Time As Single, ByVal Text As String)
        Dim i As Integer = TransientMessagesByTime.Count
        Do While i > 0 AndAlso TransientMessagesByTime(i - 1).Key > Time
            i -= 1
        Loop
        TransientMessagesByTime.Insert(i, New KeyValuePair(Of Single, String)(Time, Text))
    End Sub

    ''' <summary>Forgets the junction transient messages of an earlier run.</summary>
    Friend Sub ClearTransientMessagesByTime()
        TransientMessagesByTime.Clear()
    End Sub

    ''' <summary>"&lt;type&gt; Junction &lt;number and name&gt; &lt;text&gt; at Time: &lt;t&gt; seconds", through the language table.</summary>
    Friend Function BuildEventMessage(ByVal Jct As Integer, ByVal CurrentTime As Single, ByVal ShortMessage As String) As String
        With JctObj(Jct)
            Return LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupEVENT_MESSAGES, "xxxx Junction yyyy " & ShortMessage & " at Time: zzzz seconds",
                                             ComponentData.JunctionTypeText(.JctType), .NumberAndName(False, 1, True), CStr(CurrentTime))
        End With
    End Function

    ''' <summary>True when some junction has events and transient data, so the run must watch for them.</summary>
    Friend Function CheckEventsExist() As Boolean
        For Jct As Integer = 1 To MaxJctIndex
            If JctObj(Jct).JctHasEvents AndAlso JctObj(Jct).TransientExists Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks that every pipe and junction an event watches exists. The first bad event is
    ''' reported, TransientSolverError is set and False is returned.
    ''' </summary>
    Friend Function CheckEventPipes() As Boolean
        For Jct As Integer = 1 To MaxJctIndex
            With JctObj(Jct)
                If Not .JctHasEvents Then Continue For
                For EventIndex As Integer = 0 To Events_Mod.EventCount(Jct) - 1
                    Dim Conditions As New List(Of Events_Mod.EventCondition)
                    If .EventParameter(EventIndex) = 31 Then
                        If .EventConditions(EventIndex) IsNot Nothing Then Conditions.AddRange(.EventConditions(EventIndex))
                    Else
                        ' The run calls this before JunctionCommon.SetupTransientData turns the watched
                        ' pipe and junction numbers into indexes, so the numbers are looked up here.
                        Dim Kind As Integer = Junction_Mod.EventParameterType(.EventParameter(EventIndex))
                        Conditions.Add(New Events_Mod.EventCondition With {.Parameter = JctObj(Jct).EventParameter(EventIndex),
                                       .FirstObjectIndex = JunctionCommon.EventObjectIndex(Kind, JctObj(Jct).SpecificJunctionType.EventFirstObject(EventIndex)),
                                       .SecondObjectIndex = JunctionCommon.EventObjectIndex(Kind, JctObj(Jct).SpecificJunctionType.EventSecondObject(EventIndex))})
                    End If
                    For Each Condition As Events_Mod.EventCondition In Conditions
                        Dim OK As Boolean = True
                        Select Case Events_Mod.EventObjectKind(Condition.Parameter)
                            Case 1 : OK = Condition.FirstObjectIndex >= 1 AndAlso Condition.FirstObjectIndex <= MaxPipeIndex
                            Case 2 : OK = Condition.FirstObjectIndex >= 1 AndAlso Condition.FirstObjectIndex <= MaxPipeIndex AndAlso
                                          Condition.SecondObjectIndex >= 1 AndAlso Condition.SecondObjectIndex <= MaxPipeIndex
                            Case 3 : OK = Condition.FirstObjectIndex >= 1 AndAlso Condition.FirstObjectIndex <= MaxJctIndex
                        End Select
                        If Not OK Then
                            AddMessageToIterateForm(String.Format("Event {0} of junction {1} refers to a pipe or junction that does not exist.", EventIndex + 1, .NumberAndName(False, 1, True)))
                            TransientSolverError = SolverErrorEnum.GASTRAN_TRANSIENT_SETUP_INPUT
                            Return False
                        End If
                    Next
                Next
            End With
        Next
        Return True
    End Function

    ''' <summary>Table time (seconds) at which event EventIndex (0-based) of a junction starts: the first time of that event's transient data.</summary>
    Friend Function GetEventStartTime(ByVal Jct As Integer, ByVal EventIndex As Integer) As Single
        Return JctObj(Jct).SpecificJunctionType.TransientData(EventIndex).XValueSolverUnits(1)
    End Function

    ''' <summary>Shows the time step reached on the progress window.</summary>
    Friend Sub UpdateFormIterateTimeStep(ByVal TimeStep As Integer)
        FORMSolutionProgress.ShowTimeStep(TimeStep)
    End Sub

    ''' <summary>Elapsed seconds as a number for "... took {0} seconds": three decimals, so short times keep their milliseconds.</summary>
    Friend Function TimeElapsedDisplay(ByVal Seconds As Double) As String
        Return String.Format("{0:F3}", Seconds)
    End Function

End Module
