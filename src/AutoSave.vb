Friend Class AutoSave

    Private mvarNumMinutes As Integer
    Private mvarNumMinuesToAutoSave As Integer

    Friend AutoSaveStarted As Boolean

    Private Sub Class_Initialize_Renamed()
        mvarNumMinutes = 0
        mvarNumMinuesToAutoSave = 10
    End Sub
    Friend Sub New()

        Class_Initialize_Renamed()
    End Sub

    Friend Sub Increment()
        Dim Title As String

        mvarNumMinutes = mvarNumMinutes + 1

        ' Counts calls to Increment; demo and viewer editions never save, however high the count
        ' climbs.
        If mvarNumMinutes >= mvarNumMinuesToAutoSave And DemoType = 0 And ViewerVersion = False Then

            ' While a save is flagged or the worker is busy, the count keeps rising, so the save
            ' starts on the first call after both clear.
            If AutoSaveStarted = False And FORMMDI.AutoSave_BackgroundWorker.IsBusy = False Then
                AutoSaveStarted = True
                Title = ToUpperAFT(ProjectName).Trim

                If Title <> "UNTITLED" Then

                    FORMMDI.AutoSaveThreadInProgress = True
                    CloseMSOutputFiles()
                    TransOutFile.CloseFile(False)
                    FORMMDI.displayStatus("Auto saving model...")
                    FORMMDI.AutoSave_BackgroundWorker.RunWorkerAsync()

                End If

                ' Reset even for untitled projects, which then wait a full interval before the
                ' next check.
                mvarNumMinutes = 0

            End If

        End If

    End Sub
    Friend Sub StartAutoSave()

        If DemoType = 0 Then
            mvarNumMinutes = 0
            FORMMDI.TIM_AutoSave.Enabled = True
        Else
            mvarNumMinutes = 0
            FORMMDI.TIM_AutoSave.Enabled = False
        End If

    End Sub
    Friend Sub StopAutoSave()
        Try

            mvarNumMinutes = 0
            FORMMDI.TIM_AutoSave.Enabled = False

        Catch ex As Exception

        End Try

    End Sub

    Friend Property NumMinuesToAutoSave() As Integer
        Get
            NumMinuesToAutoSave = mvarNumMinuesToAutoSave
        End Get
        Set(value As Integer)
            ' Only 1 to 59 is kept; anything else, e.g. 0 or 60, becomes 10 and 10 is written back
            ' to the preferences.
            If value > 0 And value < 60 Then
                mvarNumMinuesToAutoSave = value
            Else
                mvarNumMinuesToAutoSave = 10
                GeneralPref.AutoSaveMinutes = mvarNumMinuesToAutoSave
            End If
        End Set
    End Property

End Class
