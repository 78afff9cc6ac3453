''' <summary>
''' Stand-in for the screen recorder that saves the Visual Report's animation as a movie. The
''' recorder is not part of this program: nothing is recorded, and saving a movie refuses (the
''' report then says the file could not be saved).
''' </summary>
Friend Class AFTScreenRecorder

    Friend Recording As Boolean

    Friend Sub RecordStop()
        Recording = False
    End Sub

    Friend Function RecordCopy(ByVal FileName As String) As Boolean
        Return False
    End Function

    Friend Function RecordCopyToWMV(ByVal FileName As String) As Boolean
        Return False
    End Function

End Class
