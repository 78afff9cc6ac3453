Imports System.IO

''' <summary>
''' The program's preferences file: an INI file ([Section] lines, then Key=Value lines) in the
''' user's application-data folder.
''' </summary>
Module INI_Mod

    Friend ReadOnly INIFileName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CodeBase", "CodeBase.ini")

    ''' <summary>The model files opened last, most recent first ([LastFiles] File1, File2 ...).</summary>
    Friend LastFiles As New List(Of String)

    ''' <summary>The file's sections by name, each with its keys; none when there is no file.</summary>
    Private Function ReadINI() As Dictionary(Of String, Dictionary(Of String, String))
        Dim Sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
        If Not File.Exists(INIFileName) Then Return Sections
        Dim Section As Dictionary(Of String, String) = Nothing
        For Each Line As String In File.ReadAllLines(INIFileName)
            Line = Line.Trim
            If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                Section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Sections(Line.Substring(1, Line.Length - 2)) = Section
            ElseIf Section IsNot Nothing AndAlso Line.Contains("=") Then
                Section(Line.Substring(0, Line.IndexOf("="c))) = Line.Substring(Line.IndexOf("="c) + 1)
            End If
        Next
        Return Sections
    End Function

    ''' <summary>Writes GeneralPref as the [GeneralPref] section, keeping the file's other sections.</summary>
    Friend Sub Write_INI_GeneralPref()
        Dim Sections As Dictionary(Of String, Dictionary(Of String, String)) = ReadINI()
        With GeneralPref
            Sections("GeneralPref") = New Dictionary(Of String, String) From {
                {"AutoSaveMinutes", .AutoSaveMinutes.ToString}, {"AutoSave", .AutoSave.ToString},
                {"GraphAnimationFilePreference", .GraphAnimationFilePreference}, {"ShowVisualReportWindow", .ShowVisualReportWindow.ToString}}
        End With
        Dim Text As New Text.StringBuilder
        For Each Section In Sections
            Text.AppendLine("[" & Section.Key & "]")
            For Each Entry In Section.Value
                Text.AppendLine(Entry.Key & "=" & Entry.Value)
            Next
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(INIFileName))
        File.WriteAllText(INIFileName, Text.ToString)
    End Sub

    ''' <summary>Reads the [LastFiles] section (File1, File2 ...) into LastFiles.</summary>
    Friend Sub Read_INI_LastFiles()
        LastFiles.Clear()
        Dim Section As Dictionary(Of String, String) = Nothing
        If Not ReadINI().TryGetValue("LastFiles", Section) Then Exit Sub
        Dim N As Integer = 1
        While Section.ContainsKey("File" & N)
            LastFiles.Add(Section("File" & N))
            N += 1
        End While
    End Sub

End Module
