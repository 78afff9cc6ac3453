Imports System.IO

''' <summary>
''' Help pages: one HTML page per topic in the Help folder beside the program.
''' </summary>
Module HelpSource

    Friend Enum HelpEnum
        None = -1
        SupersonicFlow
        Bill_of_Materials
        Layers_VisualReport
    End Enum

    ''' <summary>The page of a help topic.</summary>
    Friend Function HelpPage(ByVal Topic As HelpEnum) As String
        Return Path.Combine(My.Application.Info.DirectoryPath, "Help", Topic.ToString & ".htm")
    End Function

    Friend Function RENVEVIAHelp(ByVal Topic As HelpEnum) As HelpTopic
        Return New HelpTopic(Topic)
    End Function

    Friend Class HelpTopic
        Private ReadOnly Topic As HelpEnum

        Friend Sub New(ByVal Topic As HelpEnum)
            Me.Topic = Topic
        End Sub

        ''' <summary>Opens the topic's page in the default browser, or says that it is not installed.</summary>
        Friend Sub OpenHelpFile()
            Dim Page As String = HelpPage(Topic)
            If File.Exists(Page) Then
                Try
                    Process.Start(New ProcessStartInfo(Page) With {.UseShellExecute = True})
                Catch ex As ComponentModel.Win32Exception
                    ' No browser is set up to open pages (a machine without a desktop).
                    Common_Mod.ShowMessage("No program is set up to open the help page " & Page & ".", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Else
                Common_Mod.ShowMessage("The help page " & Page & " is not installed.", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub
    End Class

End Module
