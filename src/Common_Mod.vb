Imports System.Text

''' <summary>
''' Helpers shared by the forms and the model objects: message boxes, the program's identity and
''' the special numbers that mark output values that do not exist.
''' </summary>
Module Common_Mod

    ''' <summary>Special output values (GetSpecialOutputFlags codes).</summary>
    Friend Enum FlagEnum
        ResultNotAvailable = 3
        NotApplicable = 4
    End Enum

    ' Special output values are FlagBase - code; every real value is above FlagBase.
    Private Const FlagBase As Single = -999990.0F

    ''' <summary>Opens Target with the application App names (the default web browser); Filename gets what was opened.</summary>
    Friend Function LaunchApp(ByVal Target As String, ByVal App As Enum_CodeBase, ByRef UseDefault As Boolean, ByRef Filename As String) As Boolean
        Filename = Target
        Process.Start(New ProcessStartInfo(Target) With {.UseShellExecute = UseDefault})
        Return True
    End Function

    ''' <summary>
    ''' The value stored in place of an output that does not exist: code 3 not available, 4 not
    ''' applicable. With AsLimit the result is the limit instead: a value above it is a real one,
    ''' every flag is at or below it.
    ''' </summary>
    Friend Function GetSpecialOutputFlags(ByVal Code As Integer, ByVal AsLimit As Boolean) As Single
        If AsLimit Then Return FlagBase
        Return FlagBase - Code
    End Function

    ''' <summary>The text shown for an output that does not apply.</summary>
    Friend Function GetSpecialOutputTextNA() As String
        Return "N/A"
    End Function

    Friend Function GetAppliedYesNo(ByVal Applied As Boolean) As String
        Return If(Applied, "Yes", "No")
    End Function

    ''' <summary>
    ''' A message box with the program's name as caption (unless Caption is given). A help topic
    ''' other than None adds a Help button that opens its page.
    ''' </summary>
    Friend Function ShowMessage(ByVal Text As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon,
                                Optional ByVal Owner As IWin32Window = Nothing, Optional ByVal HelpTopic As HelpSource.HelpEnum = HelpSource.HelpEnum.None,
                                Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                                Optional ByVal Caption As String = Nothing, Optional ByVal Options As MessageBoxOptions = 0) As DialogResult
        If String.IsNullOrEmpty(Caption) Then Caption = AFTAppName
        If HelpTopic = HelpSource.HelpEnum.None Then
            Return MessageBox.Show(Owner, Text, Caption, Buttons, Icon, DefaultButton, Options)
        End If
        Return MessageBox.Show(Owner, Text, Caption, Buttons, Icon, DefaultButton, Options, HelpSource.HelpPage(HelpTopic))
    End Function

    Friend Function ShowMessage(ByVal Text As StringBuilder, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon,
                                Optional ByVal Owner As IWin32Window = Nothing, Optional ByVal HelpTopic As HelpSource.HelpEnum = HelpSource.HelpEnum.None,
                                Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                                Optional ByVal Caption As String = Nothing, Optional ByVal Options As MessageBoxOptions = 0) As DialogResult
        Return ShowMessage(Text.ToString, Buttons, Icon, Owner, HelpTopic, DefaultButton, Caption, Options)
    End Function

    ''' <summary>Logs an exception and shows it after Text.</summary>
    Friend Function ShowMessage(ByVal ex As Exception, ByVal Owner As IWin32Window, ByVal Text As String) As DialogResult
        CommonFiles.WriteLog(ex)
        If Not String.IsNullOrEmpty(Text) Then Text &= vbNewLine & vbNewLine
        Return ShowMessage(Text & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, Owner)
    End Function

    ''' <summary>Logs and shows the error held in Err (for the On Error handlers).</summary>
    Friend Sub ErrorMsg()
        CommonFiles.WriteLog()
        ShowMessage("Error " & Err.Number & ": " & Err.Description, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>Waits Seconds while the windows keep responding.</summary>
    Friend Sub Delay(ByVal Seconds As Single)
        Dim Timer As Stopwatch = Stopwatch.StartNew
        Do While Timer.Elapsed.TotalSeconds < Seconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' The program's application number (an appNumbers value) from its name. A name it does not
    ''' know gives appNumberCurrent and a message in ErrorText.
    ''' </summary>
    Friend Function GetAppNumber(ByRef ErrorText As String) As Integer
        ErrorText = ""
        Select Case CommonStrings.ToUpperAFT(AppName)
            Case "XSTREAM" : Return appNumbers.appNumberXStream
            Case "FATHOM" : Return appNumbers.appNumberFathom
            Case "ARROW" : Return appNumbers.appNumberArrow
            Case "IMPULSE" : Return appNumbers.appNumberImpulse
            Case "MERCURY" : Return appNumbers.appNumberMercury
            Case "TITAN" : Return appNumbers.appNumberTitan
        End Select
        ErrorText = "Unknown application name: " & AppName
        Return appNumbers.appNumberCurrent
    End Function

    ''' <summary>The name of the application with that number (this program's own name for its own number).</summary>
    Friend Function GetAppNameFromNumber(ByVal Number As appNumbers) As String
        If Number = GetAppNumber("") Then Return AppName
        Return Number.ToString.Substring("appNumber".Length)
    End Function

    ''' <summary>The program's major version, the number after the name in AppNameVer ("xStream 3" gives 3).</summary>
    Friend Function GetAppVersion(ByRef ErrorText As String) As Single
        ErrorText = ""
        Dim Version As Single
        Dim Words() As String = If(AppNameVer, "").Trim.Split(" "c)
        If Single.TryParse(Words(Words.Length - 1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Version) Then Return Version
        ErrorText = "No version number in " & AppNameVer
        Return 0
    End Function

    ''' <summary>The text of a file-dialog or file error number, for the message that reports it.</summary>
    Friend Function CMDialogErrorCheck(ByVal ErrNumber As Integer) As String
        Return ErrorToString(ErrNumber)
    End Function

End Module
