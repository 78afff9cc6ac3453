' Builds a bill of materials for the current pipe network and either shows it in LST_Data when the
' form loads or writes it to a text file on export. Both paths call CreatePipeInfo first. It
' groups pipes by material key or by diameter text, and it rebuilds AddLossCatUsed from the pipes'
' additional losses, which the later section checks read. Each Create*Data method then fills a
' fresh string array with one entry per junction or per fitting unit, sorted so that equal entries
' sit together, and returns the count by reference. DisplayData and FileData collapse each run of
' equal entries into one row with a quantity.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms

''' <summary>
''' The report methods only read PipeObj, JctObj, the Jct* collections and AddLossMgr. The form's
''' own state is the three fields below, and CreatePipeInfo recomputes them on every run.
''' </summary>
Friend Class BillOfMaterials_Form
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Count of distinct material keys (Material, Size and MaterialType) that CreatePipeInfo found.
	''' It also marks where the trimmed DStrings list ends.
	''' </summary>
	Private NumberOfMaterials As Integer
	''' <summary>
	''' Count of distinct diameter texts among pipes whose Material is "None". CreatePipeInfo both
	''' sets and reads it.
	''' </summary>
	Private NumberOfSizes As Integer
	
	''' <summary>
	''' One flag per additional-loss category, indexes 0 to 7. A flag is set when any pipe carries a
	''' loss of that category. The Area Changes (0), Elbows (1), Valves (2), Check Valves (3),
	''' Orifices (4) and category-6 sections open on these flags even when no junction of their kind
	''' exists, so CreatePipeInfo must run before those checks.
	''' </summary>
	Dim AddLossCatUsed(7) As Boolean
	
	''' <summary>
	''' Used by the Cancel button and also called at the end of an export to dismiss the form.
	''' </summary>
	Private Sub BTN_Cancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_Cancel.Click
            Me.Close()
	End Sub
	
	
	''' <summary>
	''' Writes the same sections as LoadList, in the same order and under the same conditions, to a
	''' file. Where LoadList uses tabs, each counted row here is written as a leading comma, the
	''' entry text, a comma and the quantity. That gives every row an empty first field, the item
	''' text and its count.
	''' </summary>
	Private Sub BTN_Export_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_Export.Click
		Dim InfoIndex As Integer
		' Fixed capacity of 10000 entries. Index 0 is never written, so it stays Nothing and the
		' loop below treats the first entry as a heading.
		Dim InfoString(10000) As String
		Dim I, J, K As Integer
        Dim ErrMessage As String
        Dim FileNum As Integer
        ' The dialog belongs to FORMMDI. Setting sfd to Nothing only drops this local reference,
        ' which is why the file name is read back later from FORMMDI.CMDialogSave.
        Dim sfd As SaveFileDialog = FORMMDI.CMDialogSave
        With sfd
            .CheckPathExists = True
            .Title = "Export As"
            .Filter = "Text (*.txt)|*.txt|Data (*.dat)|*.dat"
            .DefaultExt = "txt"
            .FileName = "*.txt"
        End With

        Dim result As DialogResult
        result = sfd.ShowDialog
        sfd = Nothing

        ' Cancel writes nothing and leaves the form open.
        If result = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' Any error number still pending in Err is translated by CMDialogErrorCheck, shown and
        ' cleared. The export then stops before any file is opened.
        If Err.Number Then
            ErrMessage = "The following error occurred while saving to file:" & vbCrLf & vbCrLf
            ErrMessage = ErrMessage & "".PadLeft(6) & CMDialogErrorCheck(Err.Number)
            ShowMessage(ErrMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me, -1, MessageBoxDefaultButton.Button1, Nothing, 0)
            Err.Clear()
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        ' FreeFile supplies an unused file number. Output mode creates the file, or empties it if
        ' it already exists.
        FileNum = FreeFile()
        FileOpen(FileNum, FORMMDI.CMDialogSave.FileName(), OpenMode.Output)
        ' Closing the form does not end this handler. The rest of the method still runs and writes
        ' the file, using only the form's fields and the shared model objects.
        Me.Close()
        ' Recomputes the pipe groups and AddLossCatUsed, so the file reflects the model at the
        ' moment of export rather than when the form loaded.
        CreatePipeInfo(InfoString, InfoIndex)

        ' J counts consecutive identical entries. Headings (the first entry and any entry after an
        ' empty one), the segment-count line and the total-length line print as they are. Every
        ' other entry is a segment length, and each run of equal lengths prints once with its
        ' count. Example: "100 ft", "100 ft", "50 ft" print ",100 ft,2" and then ",50 ft,1".
        J = 1
        For I = 1 To InfoIndex
            ' Empty entries close each group in CreatePipeInfo and become a line holding a single
            ' space.
            If String.IsNullOrEmpty(InfoString(I)) Then
                PrintLine(FileNum, " ")
            ElseIf String.IsNullOrEmpty(InfoString(I - 1)) Then
                J = 1
                PrintLine(FileNum, InfoString(I))
            ElseIf InfoString(I).IndexOf("Number of Pipe Segments") >= 0 Then
                PrintLine(FileNum, InfoString(I))
            ElseIf InfoString(I).IndexOf("Total Length of Pipe") >= 0 Then
                PrintLine(FileNum, InfoString(I))
            ElseIf InfoString(I) = InfoString(I + 1) Then
                J = J + 1
            Else
                PrintLine(FileNum, "," & InfoString(I) & "," & Str(J).Trim)
                J = 1
            End If
        Next I
        ' The Elbows heading is written before the passes, so it can stand alone if every pass
        ' returns zero entries.
        If (NumberOfComponentTypes(6) > 0) Or AddLossCatUsed(1) Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Elbows")
            Dim LossTypeString As String
            Dim ElboutType As Integer
            Dim LossType As Integer
            ' Pass 0 uses the name "None". Each later pass takes one category-1 type name from
            ' AddLossMgr(1) and lists the pipe additional losses whose type matches that name.
            For K = 0 To AddLossMgr(1).NumTypes
                If K = 0 Then '---No Losses Due To Elbows
                    LossTypeString = "None"
                Else
                    LossTypeString = AddLossMgr(1).TypeName(K)
                End If
                Select Case LossTypeString
                    Case Is = "None"
                        LossType = 6
                        ' 3 is the only ElboutType value that CreateBendData treats specially. The
                        ' codes assigned in the other cases differ from 3, so those passes list
                        ' additional losses alone.
                        ElboutType = 3
                    Case Is = "Standard Threaded"
                        LossType = 6
                        ElboutType = 1
                    Case Is = "Mitre"
                        LossType = 6
                        ElboutType = 2
                    Case Is = "Smooth Flanged"
                        LossType = 6
                        ElboutType = 0
                    Case Else
                        LossType = 6
                        ElboutType = -1
                End Select
                ' A fresh array is needed before every Create call. FileData compares the last
                ' entry with the slot after it, and a leftover entry from an earlier, longer list
                ' in that slot could match and inflate the final count.
                ReDim InfoString(10000)
                CreateBendData(InfoString, InfoIndex, ElboutType, LossTypeString)
                If InfoIndex > 0 Then
                    ' A pass whose type name is empty is labelled "User Specified". The per-type
                    ' label and Total line are written only when the pass found entries.
                    If EmptyString(LossTypeString) Then
                        PrintLine(FileNum, "User Specified")
                    Else
                        PrintLine(FileNum, LossTypeString)
                    End If
                    ' Total counts individual units, including every unit of a multi-quantity
                    ' fitting, not the number of printed rows.
                    PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                    FileData(FileNum, InfoString, InfoIndex)
                End If
            Next K
        End If
        ' Category 6 covers tee, screen and general-component losses, so this one flag also opens
        ' the Screens and General Components sections. The Tees and Wyes heading is written only
        ' if CreateTeeData returns entries.
        If (NumberOfComponentTypes(7) > 0) Or AddLossCatUsed(6) Then
            ReDim InfoString(10000)
            CreateTeeData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, " ")
                PrintLine(FileNum, "Tees and Wyes")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If

        ' The Branches heading is written whenever branch junctions exist. Its rows are pipe-count
        ' labels rather than diameters.
        If NumberOfComponentTypes(1) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Branches")
            ReDim InfoString(10000)
            CreateBranchData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If NumberOfComponentTypes(11) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Dead Ends")
            ReDim InfoString(10000)
            CreateDeadEndData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If NumberOfComponentTypes(16) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Spray Discharge Exits")
            ReDim InfoString(10000)
            CreateSprayData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If (NumberOfComponentTypes(8) > 0) Or AddLossCatUsed(2) Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Valves")
            Dim LossTypeString As String
            Dim VALVEType As Integer
            Dim LossType As Integer
            ' Pass 0 ("None") gives VALVEType 1, which makes CreateValveData list every valve
            ' junction. Named passes give -1 and list only category-2 losses carrying that name.
            For K = 0 To AddLossMgr(2).NumTypes
                If K = 0 Then '---No Losses Due To Valves
                    LossTypeString = "None"
                Else
                    LossTypeString = AddLossMgr(2).TypeName(K)
                End If
                Select Case LossTypeString
                    Case Is = "None"
                        LossType = 8
                        VALVEType = 1
                    Case Else
                        LossType = 8
                        VALVEType = -1
                End Select
                ReDim InfoString(10000)
                CreateValveData(InfoString, InfoIndex, VALVEType, LossTypeString)
                If InfoIndex > 0 Then
                    If EmptyString(LossTypeString) Then
                        PrintLine(FileNum, "User Specified")
                    Else
                        PrintLine(FileNum, LossTypeString)
                    End If
                    PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                    FileData(FileNum, InfoString, InfoIndex)
                End If
            Next K
        End If
        ' Three passes, for control valve type codes 0, 1 and 2, labelled PRV's, PSV's and FCV's.
        ' CVHeadingDone makes the shared heading appear once, just before the first pass that
        ' returns entries, and is reset each time the section starts.
        If NumberOfComponentTypes(9) > 0 Then
            Dim CVHeadingDone As Boolean = False
            ReDim InfoString(10000)
            CreateControlValveData(InfoString, InfoIndex, 0)
            If InfoIndex > 0 Then
                If Not CVHeadingDone Then
                    PrintLine(FileNum, " ")
                    PrintLine(FileNum, "Control Valves")
                    CVHeadingDone = True
                End If
                PrintLine(FileNum, "PRV's")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
            ReDim InfoString(10000)
            CreateControlValveData(InfoString, InfoIndex, 1)
            If InfoIndex > 0 Then
                If Not CVHeadingDone Then
                    PrintLine(FileNum, " ")
                    PrintLine(FileNum, "Control Valves")
                    CVHeadingDone = True
                End If
                PrintLine(FileNum, "PSV's")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
            ReDim InfoString(10000)
            CreateControlValveData(InfoString, InfoIndex, 2)
            If InfoIndex > 0 Then
                If Not CVHeadingDone Then
                    PrintLine(FileNum, " ")
                    PrintLine(FileNum, "Control Valves")
                    CVHeadingDone = True
                End If
                PrintLine(FileNum, "FCV's")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If (NumberOfComponentTypes(10) > 0) Or AddLossCatUsed(3) Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Check Valves")
            Dim LossTypeString As String
            Dim CheckValveType As Integer
            Dim LossType As Integer
            ' Pass 0 gives CheckValveType 3, so CreateCheckValveData lists only check valve
            ' junctions whose own ValveType is 3. Named passes give -1 and list no junctions, only
            ' category-3 losses of that name.
            For K = 0 To AddLossMgr(3).NumTypes
                If K = 0 Then '---No Losses Due To CheckValves
                    LossTypeString = "None"
                Else
                    LossTypeString = AddLossMgr(3).TypeName(K)
                End If
                Select Case LossTypeString
                    Case Is = "None"
                        LossType = 8
                        CheckValveType = 3
                    Case Else
                        LossType = 8
                        CheckValveType = -1
                End Select
                ReDim InfoString(10000)
                CreateCheckValveData(InfoString, InfoIndex, CheckValveType, LossTypeString)
                If InfoIndex > 0 Then
                    If EmptyString(LossTypeString) Then
                        PrintLine(FileNum, "User Specified")
                    Else
                        PrintLine(FileNum, LossTypeString)
                    End If
                    PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                    FileData(FileNum, InfoString, InfoIndex)
                End If
            Next K
        End If
        ' Three-way valves have no additional-loss counterpart here, so only the junction count
        ' opens this section.
        If NumberOfComponentTypes(27) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Three-Way Valves")
            ReDim InfoString(10000)
            CreateThreeWayValveData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        ' Relief valves are split by their ValveType: 1 is listed as internal and 2 as at exit. A
        ' junction with any other code appears in neither list.
        If NumberOfComponentTypes(21) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Relief Valves")
            ReDim InfoString(10000)
            CreateReliefValveData(InfoString, InfoIndex, 1)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Relief Valves Internal")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
            ReDim InfoString(10000)
            CreateReliefValveData(InfoString, InfoIndex, 2)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Relief Valves at Exit")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        ' Every category-4 additional loss is counted as an orifice, whatever its type name.
        If (NumberOfComponentTypes(12) > 0) Or AddLossCatUsed(4) Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Orifices")
            ReDim InfoString(10000)
            CreateOrificeData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        ' Screens combine screen junctions with category-6 losses whose type name is "Screen".
        If (NumberOfComponentTypes(14) > 0) Or AddLossCatUsed(6) Then
            ReDim InfoString(10000)
            CreateScreenData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, " ")
                PrintLine(FileNum, "Screens")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If NumberOfComponentTypes(13) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Venturis")
            ReDim InfoString(10000)
            CreateVenturiData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        ' A code of 2 gives contractions and 1 gives expansions. Each sub-list gets its own label,
        ' and ACHeadingDone writes the Area Changes heading once.
        If (NumberOfComponentTypes(5) > 0) Or AddLossCatUsed(0) Then
            Dim ACHeadingDone As Boolean = False
            ReDim InfoString(10000)
            CreateAreaChangeData(InfoString, InfoIndex, 2)
            If InfoIndex > 0 Then
                If Not ACHeadingDone Then
                    PrintLine(FileNum, " ")
                    PrintLine(FileNum, "Area Changes")
                    ACHeadingDone = True
                End If
                PrintLine(FileNum, "Contractions")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
            ReDim InfoString(10000)
            CreateAreaChangeData(InfoString, InfoIndex, 1)
            If InfoIndex > 0 Then
                If Not ACHeadingDone Then
                    PrintLine(FileNum, " ")
                    PrintLine(FileNum, "Area Changes")
                    ACHeadingDone = True
                End If
                PrintLine(FileNum, "Expansions")
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If NumberOfComponentTypes(15) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Heat Exchangers")
            ReDim InfoString(10000)
            CreateHexData(InfoString, InfoIndex)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        ' Pass 0 lists every general component junction (CompType 0). The "Screen" and "Tee"
        ' passes switch the name to "None", so they match category-6 losses named "None" instead
        ' of screen or tee losses. Any other name lists only the category-6 losses with that name.
        If (NumberOfComponentTypes(20) > 0) Or AddLossCatUsed(6) Then
            Dim CGHeadingDone As Boolean = False
            Dim LossTypeString As String
            Dim CompType As Integer
            Dim LossType As Integer
            For K = 0 To AddLossMgr(6).NumTypes
                If K = 0 Then 'No losses
                    LossTypeString = "None"
                Else
                    LossTypeString = AddLossMgr(6).TypeName(K)
                End If
                Select Case LossTypeString
                    Case Is = "None"
                        LossType = 20
                        CompType = 0
                    Case Is = "Screen"
                        ' This keeps screen and tee losses out of this section, since the Screens
                        ' and Tees and Wyes sections count them. The label written for this pass
                        ' also becomes "None".
                        LossTypeString = "None"
                        LossType = 20
                        CompType = -1
                    Case Is = "Tee"
                        LossTypeString = "None"
                        LossType = 20
                        CompType = -1
                    Case Else
                        LossType = 20
                        CompType = -1
                End Select
                ReDim InfoString(10000)
                CreateGenCompData(InfoString, InfoIndex, CompType, LossTypeString)
                If InfoIndex > 0 Then
                    If Not CGHeadingDone Then
                        PrintLine(FileNum, " ")
                        PrintLine(FileNum, "General Components")
                        CGHeadingDone = True
                    End If
                    If EmptyString(LossTypeString) Then
                        PrintLine(FileNum, "User Specified")
                    Else
                        PrintLine(FileNum, LossTypeString)
                    End If
                    PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                    FileData(FileNum, InfoString, InfoIndex)
                End If
            Next K
        End If
        ' Pumps, jet pumps and reservoirs are listed by name rather than by diameter, using
        ' junction types 17, 18 and 2.
        If NumberOfComponentTypes(17) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Pumps")
            ReDim InfoString(10000)
            CreateMiscData(InfoString, InfoIndex, 17)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If NumberOfComponentTypes(18) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Jet Pumps")
            ReDim InfoString(10000)
            CreateMiscData(InfoString, InfoIndex, 18)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        If NumberOfComponentTypes(2) > 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "Reservoirs")
            ReDim InfoString(10000)
            CreateMiscData(InfoString, InfoIndex, 2)
            If InfoIndex > 0 Then
                PrintLine(FileNum, "Total= " & ToSTR(InfoIndex))
                FileData(FileNum, InfoString, InfoIndex)
            End If
        End If
        ' The file is closed before the Cancel handler runs. That handler calls Me.Close again on
        ' the form already closed above.
        FileClose(FileNum)
        Cursor.Current = Cursors.Default
        BTN_Cancel_Click(BTN_Cancel, New System.EventArgs())
	End Sub
	
	''' <summary>
	''' Opens the Bill_of_Materials help topic through HelpSource.
	''' </summary>
	Private Sub BTN_Help_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_Help.Click
		HelpSource.RENVEVIAHelp(HelpSource.HelpEnum.Bill_of_Materials).OpenHelpFile()
    End Sub
	''' <summary>
	''' Has no Handles clause, so it runs only when called from code. It shows a fixed description
	''' of the report in an information box.
	''' </summary>
	Private Sub BTN_Info_Click()
		Dim Info As String
		Info = "A Bill of Materials is a summary of all materials, components and fittings that have been specified for a project. This summary can be printed out for review and documentation," & " or it can be exported to file in a format ready for spreadsheet software. Once opened within a spreadsheet, pricing information can be entered in adjacent columns to obtain the cost of the specified materials."
        ShowMessage(Info, MessageBoxButtons.OK, MessageBoxIcon.Information, Me, -1, MessageBoxDefaultButton.Button1, Nothing, 0)
    End Sub
    ''' <summary>
    ''' Lists contractions (AreaChangeType 2) or expansions (any other value; the callers pass 1).
    ''' Entries come from two sources: area change junctions whose Transition equals the type, and
    ''' category-0 pipe losses. For contractions a loss counts when its LossID is 1 or 3, otherwise
    ''' when it is 2 or 4.
    ''' </summary>
    Private Sub CreateAreaChangeData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal AreaChangeType As Integer)
        Dim I, IT, EndIndex As Integer
        ' ACValues holds the sort key (inside diameter in feet) and ACStrings the text shown. The
        ' two arrays stay paired through the sort.
        Dim ACValues(10000) As Single
        Dim ACStrings(10000) As String
        ' In EXE_Mode an error skips only the failing statement. A failed lookup then leaves that
        ' entry's value or text unset, but still counted, instead of stopping the report.
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(5)
            With JctAreaChange(I)
                If .JAreaChange.Transition = AreaChangeType Then
                    EndIndex = EndIndex + 1
                    ' The junction's first pipe number can be negative, so its absolute value is
                    ' converted to a pipe index. That pipe's diameter stands for the fitting.
                    IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                    ACValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    ' A CustomName other than "None" is appended, so custom-named fittings form
                    ' their own rows even on the same diameter.
                    If .CustomName = "None" Then
                        ACStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                    Else
                        ACStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                    End If
                End If
            End With
        Next I
        Dim J As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        Dim I1, J1 As Integer
        For I = 1 To MaxPipeIndex
            ' Pipe losses add entries without a custom name, so they merge with unnamed junctions
            ' that have the same diameter text.
            If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                PipeFtgLoss = PipeObj(I).AddLossObj
                For J = 1 To PipeFtgLoss.NumAddLosses
                    ' PipeFtgLoss(J) gives the loss's category. Area changes are category 0.
                    If PipeFtgLoss(J) = 0 Then
                        If AreaChangeType = 2 Then
                            If PipeFtgLoss.LossID(J) = 1 Or PipeFtgLoss.LossID(J) = 3 Then
                                ' One entry is added per unit. A loss with Quantity 3 on a pipe
                                ' whose ID text is "2 in" adds three "2 in" entries, which later
                                ' print as one row with quantity 3.
                                For I1 = 1 To PipeFtgLoss.Quantity(J)
                                    EndIndex = EndIndex + 1
                                    ACValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                    ACStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                                Next I1
                            End If
                        Else
                            If PipeFtgLoss.LossID(J) = 2 Or PipeFtgLoss.LossID(J) = 4 Then
                                For J1 = 1 To PipeFtgLoss.Quantity(J)
                                    EndIndex = EndIndex + 1
                                    ACValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                    ACStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                                Next J1
                            End If
                        End If
                    End If
                Next J
                PipeFtgLoss = Nothing
            End If
        Next I
        ' Sorting by the value in feet follows actual size across units, e.g. 0.5 ft (6 in) comes
        ' before 0.333 ft (4 in). It also places entries of the same diameter next to each other
        ' for run counting.
        SortSingleArrayWithStringDescending(ACValues, ACStrings, EndIndex)
        ' InfoIndex returns the count. Slots beyond it in InfoString are left as the caller
        ' supplied them.
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = ACStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' A junction bend carries a K factor and no elbow type, so junction bends (type 6) are
    ''' listed on the "None" pass (ElbowType 3). Category 1 additional losses are matched by type
    ''' name.
    ''' </summary>
    Private Sub CreateBendData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal ElbowType As Integer, ByVal LossTypeString As String)
        Dim I, IT, EndIndex As Integer
        Dim BDValues(10000) As Single
        Dim BDStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        ' Each junction of JctType 6 is described by its first pipe's diameter text plus any
        ' custom name.
        If ElbowType = 3 Then
            For I = 1 To MaxJctIndex
                If JctObj(I).JctType = 6 Then
                    EndIndex = EndIndex + 1
                    IT = PipeIndexFromTag(System.Math.Abs(JctObj(I).PipeNumber(1)))
                    BDValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    If JctObj(I).CustomName = "None" Then
                        BDStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                    Else
                        BDStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & JctObj(I).CustomName
                    End If
                End If
            Next I
        End If
        Dim J, I1 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        ' With an empty type name no pipe losses are examined. Such a pass returns only junction
        ' bends, or nothing when ElbowType is not 3.
        If Not EmptyString(LossTypeString) Then
            For I = 1 To MaxPipeIndex
                If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                    PipeFtgLoss = PipeObj(I).AddLossObj
                    For J = 1 To PipeFtgLoss.NumAddLosses
                        ' Only category-1 losses count, and only when the AddLossType of their
                        ' AddLossMgr item equals the pass name. Each one adds one entry per unit
                        ' of Quantity.
                        If PipeFtgLoss(J) = 1 Then
                            If AddLossMgr.AddLossItem(PipeFtgLoss.LossIndex(J)).AddLossType = LossTypeString Then
                                For I1 = 1 To PipeFtgLoss.Quantity(J)
                                    EndIndex = EndIndex + 1
                                    BDValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                    BDStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                                Next I1
                            End If
                        End If
                    Next J
                    PipeFtgLoss = Nothing
                End If
            Next I
        End If
        ' Uses the same descending sort by diameter in feet as the other lists, so both the list
        ' and the file show the largest size first.
        SortSingleArrayWithStringDescending(BDValues, BDStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = BDStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Adds one "N pipe branch" entry per branch junction (JctType 1), where N is its
    ''' NumberOfPipes. Example: branches with 4, 3, 3 and 3 pipes give "4 pipe branch" with 1 and "3
    ''' pipe branch" with 3.
    ''' </summary>
    Private Sub CreateBranchData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, J, EndIndex As Integer
        Dim BPValues(10000) As Integer
        Dim BPStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To MaxJctIndex
            If JctObj(I).JctType = 1 Then
                EndIndex = EndIndex + 1
                BPValues(EndIndex) = JctObj(I).NumberOfPipes
                BPStrings(EndIndex) = ToSTR(JctObj(I).NumberOfPipes) & " " & "pipe branch"
            End If
        Next I
        ' The integer sort variant is used because the key is a pipe count, not a diameter.
        ' Largest counts come first.
        SortIntegerArrayWithStringDescending(BPValues, BPStrings, EndIndex)
        InfoIndex = EndIndex
        For J = 1 To InfoIndex
            InfoString(J) = BPStrings(J)
        Next J
    End Sub

    ''' <summary>
    ''' Lists control valve junctions whose JControlValve.ValveType equals ValveType (the callers
    ''' pass 0, 1 and 2). Each is described by its first pipe's diameter text plus any custom name.
    ''' No pipe losses are added.
    ''' </summary>
    Private Sub CreateControlValveData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal ValveType As Integer)
        Dim I, IT, EndIndex As Integer
        Dim CVValues(10000) As Single
        Dim CVStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(9)
            With JctControlValve(I)
                If .JControlValve.ValveType = ValveType Then
                    EndIndex = EndIndex + 1
                    IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                    CVValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    If .CustomName = "None" Then
                        CVStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                    Else
                        CVStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                    End If
                End If
            End With
        Next I
        SortSingleArrayWithStringDescending(CVValues, CVStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = CVStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Lists every dead end junction by its first pipe's diameter text. CustomName is ignored, so
    ''' all dead ends with the same diameter text form a single row.
    ''' </summary>
    Private Sub CreateDeadEndData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, IT, EndIndex As Integer
        Dim DEValues(10000) As Single
        Dim DEStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(11)
            EndIndex = EndIndex + 1
            IT = PipeIndexFromTag(System.Math.Abs(JctDeadEnd(I).PipeNumber(1)))
            DEValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
            DEStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
        Next I
        SortSingleArrayWithStringDescending(DEValues, DEStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = DEStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Combines general component junctions, added only when GenCompType is 0 or more, with
    ''' category-6 pipe losses whose type name equals LossTypeString.
    ''' </summary>
    Private Sub CreateGenCompData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal GenCompType As Integer, ByVal LossTypeString As String)
        Dim I, IT, EndIndex As Integer
        Dim GCValues(10000) As Single
        Dim GCStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        ' Junctions are not filtered by kind: any non-negative GenCompType lists all general
        ' components. Both callers pass 0 only on the "None" pass.
        If GenCompType >= 0 Then
            For I = 1 To NumberOfComponentTypes(20)
                With JctGenComp(I)
                    EndIndex = EndIndex + 1
                    IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                    GCValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    If .CustomName = "None" Then
                        GCStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                    Else
                        GCStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                    End If
                End With
            Next I
        End If
        Dim J, I1 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        If Not EmptyString(LossTypeString) Then
            For I = 1 To MaxPipeIndex
                If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                    PipeFtgLoss = PipeObj(I).AddLossObj
                    For J = 1 To PipeFtgLoss.NumAddLosses
                        ' Category 6 is shared with tees and screens, so the type-name match below
                        ' is what limits this list to one kind of loss.
                        If PipeFtgLoss(J) = 6 Then
                            If AddLossMgr.AddLossItem(PipeFtgLoss.LossIndex(J)).AddLossType = LossTypeString Then
                                For I1 = 1 To PipeFtgLoss.Quantity(J)
                                    EndIndex = EndIndex + 1
                                    GCValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                    GCStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                                Next I1
                            End If
                        End If
                    Next J
                    PipeFtgLoss = Nothing
                End If
            Next I
        End If
        SortSingleArrayWithStringDescending(GCValues, GCStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = GCStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Lists every heat exchanger junction by its first pipe's diameter text, with any custom name
    ''' appended.
    ''' </summary>
    Private Sub CreateHexData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, IT, EndIndex As Integer
        Dim HXValues(10000) As Single
        Dim HXStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(15)
            With JctHeatExch(I)
                EndIndex = EndIndex + 1
                IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                HXValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                If .CustomName = "None" Then
                    HXStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                Else
                    HXStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                End If
            End With
        Next I
        SortSingleArrayWithStringDescending(HXValues, HXStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = HXStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Lists every junction of the given JctType by its CustomName, or by Name when CustomName is
    ''' "None". The entries are text only. Sort_String_Array puts identical names next to each
    ''' other, so each name prints as one row with its count.
    ''' </summary>
    Private Sub CreateMiscData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal JctType As Integer)
        Dim I, EndIndex As Integer
        Dim Values(10000) As Single
        Dim Strings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        Dim J As Integer
        For J = 1 To MaxJctIndex
            If JctObj(J).JctType = JctType Then
                EndIndex = EndIndex + 1
                If JctObj(J).CustomName = "None" Then
                    Strings(EndIndex) = JctObj(J).Name
                Else
                    Strings(EndIndex) = JctObj(J).CustomName
                End If
            End If
        Next J
        Sort_String_Array(Strings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = Strings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Combines orifice junctions with every category-4 pipe loss. Unlike the elbow and valve
    ''' lists, these losses are not filtered by type name.
    ''' </summary>
    Private Sub CreateOrificeData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, IT, EndIndex As Integer
        Dim ORValues(10000) As Single
        Dim ORStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        Dim J, I1 As Integer
        For I = 1 To NumberOfComponentTypes(12)
            With JctOrifice(I)
                EndIndex = EndIndex + 1
                IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                ORValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                If .CustomName = "None" Then
                    ORStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                Else
                    ORStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                End If
            End With
        Next I
        Dim PipeFtgLoss As PipeFittingLoss
        For I = 1 To MaxPipeIndex
            If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                PipeFtgLoss = PipeObj(I).AddLossObj
                For J = 1 To PipeFtgLoss.NumAddLosses
                    If PipeFtgLoss(J) = 4 Then
                        For I1 = 1 To PipeFtgLoss.Quantity(J)
                            EndIndex = EndIndex + 1
                            ORValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                            ORStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                        Next I1
                    End If
                Next J
                PipeFtgLoss = Nothing
            End If
        Next I
        SortSingleArrayWithStringDescending(ORValues, ORStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = ORStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Fills PipeStr with the pipe part of the bill. First comes one group per distinct material
    ''' key, then one group per distinct diameter text among pipes with Material "None". Each group
    ''' is a heading, a segment count, a total length in the first preferred unit, the segment
    ''' length texts longest first, and an empty entry. PipeInfoIndex returns the number of entries
    ''' written, and AddLossCatUsed is rebuilt at the end.
    ''' </summary>
    Private Sub CreatePipeInfo(ByRef PipeStr() As String, ByRef PipeInfoIndex As Integer)
        Dim IPipe As Integer
        Dim IPSort As Integer
        Dim IP As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim NumSegs As Integer
        Dim UnitConv As Single
        Dim TotlPLen As Single
        Dim PipeLengthStr() As String
        ' All work arrays are 1-based and sized to the number of pipes.
        ReDim PipeLengthStr(MaxPipeIndex)
        Dim LValues() As Single
        ReDim LValues(MaxPipeIndex)
        Dim LStrings() As String
        ReDim LStrings(MaxPipeIndex)
        Dim LengthPtr() As Integer
        ReDim LengthPtr(MaxPipeIndex)
        Dim LengthPtr2() As Integer
        ReDim LengthPtr2(MaxPipeIndex)
        Dim DValues() As Single
        ReDim DValues(MaxPipeIndex)
        Dim DStrings() As String
        ReDim DStrings(MaxPipeIndex)
        Dim MatlPtr() As Integer
        ReDim MatlPtr(MaxPipeIndex)
        Dim DiaPtr() As Integer
        ReDim DiaPtr(MaxPipeIndex)
        ' In EXE_Mode an error skips only the failing statement, so a bad pipe record leaves gaps
        ' rather than stopping the list.
        If EXE_Mode Then On Error Resume Next

        ' LengthPtr starts as pipe order, and LStrings holds each pipe's length text for the
        ' string sort that follows.
        For IPipe = 1 To MaxPipeIndex
            LengthPtr(IPipe) = IPipe
            LStrings(IPipe) = ToSTR(PipeObj(IPipe).LengthTotal) & " " & PipeObj(IPipe).LengthUnits
        Next IPipe
        SortStringArrayWithIntegerDescending(LStrings, LengthPtr, MaxPipeIndex)
        ' This loop only uses LengthPtr to visit pipes. It writes LengthPtr2 and LValues at each
        ' pipe's own index, so LengthPtr2 ends as 1..MaxPipeIndex and LValues(p) is pipe p's
        ' length in feet, whatever order the string sort produced.
        For IPSort = 1 To MaxPipeIndex
            IPipe = LengthPtr(IPSort)
            LengthPtr2(IPipe) = IPipe
            LValues(IPipe) = PipeObj(IPipe).LengthTotalFeet
        Next IPSort
        ' LengthPtr is reset to pipe order so the next sort can carry pipe numbers alongside the
        ' lengths.
        For IPSort = 1 To MaxPipeIndex
            LengthPtr(IPSort) = LengthPtr2(IPSort)
        Next IPSort
        ' After this sort, LValues(i) is the i-th longest length in feet and LengthPtr(i) is the
        ' pipe it belongs to. The group loops below rely on this pairing: they read the text from
        ' PipeObj(LengthPtr(i)) and add LValues(i) to the total.
        SortSingleArrayWithIntegerDescending(LValues, LengthPtr, MaxPipeIndex)

        ' Each pipe goes into exactly one list. A pipe with a material puts its material key in
        ' DStrings; otherwise its ID text goes in LStrings. The other list gets the "zzzzzzzzzzz"
        ' placeholder at that position.
        For IPipe = 1 To MaxPipeIndex
            MatlPtr(IPipe) = IPipe
            If PipeObj(IPipe).Material <> "None" Then
                DStrings(IPipe) = PipeObj(IPipe).Material & " " & PipeObj(IPipe).Size & " " & PipeObj(IPipe).MaterialType
                ' The code relies on the sorts placing this placeholder after every real key,
                ' because the counting loops below stop at the first placeholder they meet.
                LStrings(IPipe) = "zzzzzzzzzzz"
            Else
                LStrings(IPipe) = ToSTR(PipeObj(IPipe).ID) & " " & PipeObj(IPipe).IDUnits
                DStrings(IPipe) = "zzzzzzzzzzz"
            End If
        Next IPipe
        Sort_String_Array(DStrings, MaxPipeIndex)
        ' MatlPtr moves with LStrings, so MatlPtr(i) stays the pipe whose ID text is in
        ' LStrings(i).
        SortStringArrayWithIntegerDescending(LStrings, MatlPtr, MaxPipeIndex)

        ' The sorts have made duplicates adjacent, so walking from the end and replacing each
        ' entry equal to its predecessor leaves one copy of each key. Example: keys A, A, B become
        ' A, placeholder, B; the next sort gives A, B, placeholder.
        For I = MaxPipeIndex To 2 Step -1
            If DStrings(I) = DStrings(I - 1) Then DStrings(I) = "zzzzzzzzzzz"
            If LStrings(I) = LStrings(I - 1) Then LStrings(I) = "zzzzzzzzzzz"
        Next I
        ' Sorting again moves the new placeholders behind the distinct keys, keeping MatlPtr
        ' paired with LStrings.
        Sort_String_Array(DStrings, MaxPipeIndex)
        SortStringArrayWithIntegerDescending(LStrings, MatlPtr, MaxPipeIndex)
        For I = 1 To MaxPipeIndex
            If DStrings(I) = "zzzzzzzzzzz" Then Exit For
        Next I
        ' If no placeholder is found, the loop ends with I = MaxPipeIndex + 1, so the count is
        ' MaxPipeIndex. With the first placeholder at position 3, the count is 2.
        NumberOfMaterials = I - 1
        If NumberOfMaterials >= 1 Then
            ' Trimming drops the placeholders. With zero materials the array is left untrimmed and
            ' the material groups are skipped.
            ReDim Preserve DStrings(NumberOfMaterials)
        End If
        J = 0
        ' J and IPipe advance together, so DiaPtr(i) gets the pipe of the i-th distinct ID text.
        ' DValues(i) gets that pipe's diameter in inches (feet times 12; 0.5 ft gives 6).
        For IPipe = 1 To MaxPipeIndex
            If LStrings(IPipe) = "zzzzzzzzzzz" Then Exit For
            J = J + 1
            IP = MatlPtr(J)
            DiaPtr(IPipe) = IP
            DValues(IPipe) = PipeObj(IP).IDFeet(diaChangeEnum.diaInput) * 12
        Next IPipe
        ' Same exit rule as for materials: the position of the first placeholder minus one, or
        ' MaxPipeIndex when there is none.
        NumberOfSizes = IPipe - 1
        If NumberOfSizes >= 1 Then
            ReDim Preserve LStrings(NumberOfSizes)
        End If
        If NumberOfSizes >= 1 Then
            ReDim Preserve DValues(NumberOfSizes)
        End If
        ' Text order does not follow size: as text, "10 in" sorts before "8 in". Sorting the
        ' numeric diameters and rebuilding LStrings through DiaPtr lists the diameter groups from
        ' largest to smallest actual size.
        SortSingleArrayWithIntegerDescending(DValues, DiaPtr, NumberOfSizes)
        For K = 1 To NumberOfSizes
            IP = DiaPtr(K)
            LStrings(K) = ToSTR(PipeObj(IP).ID) & " " & PipeObj(IP).IDUnits
        Next K

        PipeInfoIndex = 0
        If NumberOfMaterials > 0 Then
            ' Lengths are summed in feet and converted once per group with this factor, into the
            ' unit named by PreferredUnits(0).
            UnitConv = Convert_From_Feet(ParameterData.PreferredUnits(0))
            For J = 1 To NumberOfMaterials
                ' Cleared for each group so that only this group's segment texts are copied out.
                ReDim PipeLengthStr(MaxPipeIndex)
                NumSegs = 0
                TotlPLen = 0
                ' Visiting pipes through LengthPtr keeps each group's lengths longest first, which
                ' lets the readers count equal lengths as runs. Example: segments of 100, 100 and
                ' 50 ft give a count of 3 and a total of 250 ft before conversion.
                For I = 1 To MaxPipeIndex
                    IPipe = LengthPtr(I)
                    If DStrings(J) = PipeObj(IPipe).Material & " " & PipeObj(IPipe).Size & " " & PipeObj(IPipe).MaterialType Then
                        NumSegs = NumSegs + 1
                        PipeLengthStr(NumSegs) = ToSTR(PipeObj(IPipe).LengthTotal) & " " & PipeObj(IPipe).LengthUnits
                        TotlPLen = TotlPLen + LValues(I)
                    End If
                Next I
                PipeInfoIndex = PipeInfoIndex + 1
                ' The material key itself is the group heading. The readers treat it as a heading
                ' because it is the first entry or follows an empty one.
                PipeStr(PipeInfoIndex) = DStrings(J)
                PipeInfoIndex = PipeInfoIndex + 1
                PipeStr(PipeInfoIndex) = "Number of Pipe Segments= " & ToSTR(NumSegs)
                PipeInfoIndex = PipeInfoIndex + 1
                PipeStr(PipeInfoIndex) = "Total Length of Pipe= " & ToSTR(TotlPLen * UnitConv) & " " & ParameterData.PreferredUnits(0)
                For I = 1 To NumSegs
                    PipeInfoIndex = PipeInfoIndex + 1
                    PipeStr(PipeInfoIndex) = PipeLengthStr(I)
                Next I
                PipeInfoIndex = PipeInfoIndex + 1
                ' The empty entry separates groups. Readers print it as a blank line and treat the
                ' next entry as a heading.
                PipeStr(PipeInfoIndex) = ""
            Next J
        End If

        If NumberOfSizes > 0 Then
            UnitConv = Convert_From_Feet(ParameterData.PreferredUnits(0))
            For J = 1 To NumberOfSizes
                ReDim PipeLengthStr(MaxPipeIndex)
                NumSegs = 0
                TotlPLen = 0
                For I = 1 To MaxPipeIndex
                    IPipe = LengthPtr(I)
                    ' Matching is by ID text, so every pipe whose ID and units read the same as
                    ' the group key joins the group.
                    If LStrings(J) = ToSTR(PipeObj(IPipe).ID) & " " & PipeObj(IPipe).IDUnits Then
                        NumSegs = NumSegs + 1
                        PipeLengthStr(NumSegs) = ToSTR(PipeObj(IPipe).LengthTotal) & " " & PipeObj(IPipe).LengthUnits
                        TotlPLen = TotlPLen + LValues(I)
                    End If
                Next I
                PipeInfoIndex = PipeInfoIndex + 1
                ' The label marks these groups as pipes without a material, so they read
                ' differently from the material headings above.
                PipeStr(PipeInfoIndex) = "Diameter: " & LStrings(J) & " (unspecified material)"
                PipeInfoIndex = PipeInfoIndex + 1
                PipeStr(PipeInfoIndex) = "Number of Pipe Segments= " & ToSTR(NumSegs)
                PipeInfoIndex = PipeInfoIndex + 1
                PipeStr(PipeInfoIndex) = "Total Length of Pipe= " & ToSTR(TotlPLen * UnitConv) & " " & ParameterData.PreferredUnits(0)
                For I = 1 To NumSegs
                    PipeInfoIndex = PipeInfoIndex + 1
                    PipeStr(PipeInfoIndex) = PipeLengthStr(I)
                Next I
                PipeInfoIndex = PipeInfoIndex + 1
                PipeStr(PipeInfoIndex) = ""
            Next J
        End If
        ' Rebuilt from scratch on each call, so the flags reflect only the loss categories present
        ' on the pipes right now.
        For I = 0 To 7
            AddLossCatUsed(I) = False
        Next I
        Dim J2 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        For IPipe = 1 To MaxPipeIndex
            If PipeObj(IPipe).AddLossObj.NumAddLosses > 0 Then
                PipeFtgLoss = PipeObj(IPipe).AddLossObj
                For J2 = 1 To PipeFtgLoss.NumAddLosses
                    ' The category returned by PipeFtgLoss(J2) is used directly as the index into
                    ' the 0 to 7 flag array.
                    AddLossCatUsed(PipeFtgLoss(J2)) = True
                Next J2
                PipeFtgLoss = Nothing
            End If
        Next IPipe
    End Sub

    ''' <summary>
    ''' Combines screen junctions with category-6 pipe losses whose type name is "Screen", adding
    ''' one entry per unit of Quantity.
    ''' </summary>
    Private Sub CreateScreenData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim SName As String
        Dim I, IT, EndIndex As Integer
        Dim SCValues(10000) As Single
        Dim SCStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        SName = "Screen"
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(14)
            With JctScreen(I)
                EndIndex = EndIndex + 1
                IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                SCValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                If .CustomName = "None" Then
                    SCStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                Else
                    SCStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                End If
            End With
        Next I
        Dim J As Integer
        Dim I1 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        For I = 1 To MaxPipeIndex
            If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                PipeFtgLoss = PipeObj(I).AddLossObj
                For J = 1 To PipeFtgLoss.NumAddLosses
                    If PipeFtgLoss(J) = 6 Then
                        ' The type name separates screens from tees and general components, which
                        ' share category 6.
                        If AddLossMgr.AddLossItem(PipeFtgLoss.LossIndex(J)).AddLossType = SName Then
                            For I1 = 1 To PipeFtgLoss.Quantity(J)
                                EndIndex = EndIndex + 1
                                SCValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                SCStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                            Next I1
                        End If
                    End If
                Next J
                PipeFtgLoss = Nothing
            End If
        Next I
        SortSingleArrayWithStringDescending(SCValues, SCStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = SCStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Lists every spray discharge junction by its first pipe's diameter text, with any custom name
    ''' appended.
    ''' </summary>
    Private Sub CreateSprayData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, IT, EndIndex As Integer
        Dim DSValues(10000) As Single
        Dim DSStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(16)
            With JctSpray(I)
                EndIndex = EndIndex + 1
                IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                DSValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                If .CustomName = "None" Then
                    DSStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                Else
                    DSStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                End If
            End With
        Next I
        SortSingleArrayWithStringDescending(DSValues, DSStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = DSStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Lists each three-way valve junction by its first connected pipe, found through
    ''' GetNthPipeIndex from the junction index rather than from PipeNumber(1).
    ''' </summary>
    Private Sub CreateThreeWayValveData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim J, I, IT, EndIndex As Integer
        Dim CVValues(10000) As Single
        Dim CVStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(27)
            With JctThreeWayValve(I)
                EndIndex = EndIndex + 1
                J = 1
                IT = GetNthPipeIndex(.JctIndex, J, False)
                CVValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                If .CustomName = "None" Then
                    CVStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                Else
                    CVStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                End If
            End With
        Next I
        SortSingleArrayWithStringDescending(CVValues, CVStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = CVStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Combines tee/wye junctions with category-6 pipe losses whose type name is "Tee". Junction
    ''' entries never include a custom name, so all tees with the same diameter text share one row.
    ''' </summary>
    Private Sub CreateTeeData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim SName As String
        Dim I, J, IT, EndIndex As Integer
        Dim TEValues(10000) As Single
        Dim TEStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        SName = "Tee"
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(7)
            With JctTeeWye(I)
                ' TYType chooses which connected pipe gives the size: 0 or 1 uses the first, 2 the
                ' second, 3 the third. A junction with any other TYType is not counted.
                If .JTeeWye.TYType <= 1 Then
                    EndIndex = EndIndex + 1
                    J = 1
                    IT = GetNthPipeIndex(.JctIndex, J, False)
                    TEValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    TEStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                ElseIf .JTeeWye.TYType = 2 Then
                    EndIndex = EndIndex + 1
                    J = 2
                    IT = GetNthPipeIndex(.JctIndex, J, False)
                    TEValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    TEStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits

                ElseIf .JTeeWye.TYType = 3 Then
                    EndIndex = EndIndex + 1
                    J = 3
                    IT = GetNthPipeIndex(.JctIndex, J, False)
                    TEValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    TEStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                End If
            End With
        Next I
        Dim I1 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        For I = 1 To MaxPipeIndex
            If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                PipeFtgLoss = PipeObj(I).AddLossObj
                For J = 1 To PipeFtgLoss.NumAddLosses
                    If PipeFtgLoss(J) = 6 Then
                        If AddLossMgr.AddLossItem(PipeFtgLoss.LossIndex(J)).AddLossType = SName Then
                            For I1 = 1 To PipeFtgLoss.Quantity(J)
                                EndIndex = EndIndex + 1
                                TEValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                TEStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                            Next I1
                        End If
                    End If
                Next J
                PipeFtgLoss = Nothing
            End If
        Next I
        SortSingleArrayWithStringDescending(TEValues, TEStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = TEStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Combines valve junctions, added only when ValveType is greater than 0, with category-2 pipe
    ''' losses whose type name equals LossTypeString.
    ''' </summary>
    Private Sub CreateValveData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal ValveType As Integer, ByVal LossTypeString As String)
        Dim I, IT, EndIndex As Integer
        Dim VLValues(10000) As Single
        Dim VLStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        ' Junction valves are not filtered by their own type, so any positive ValveType lists all
        ' of them.
        If ValveType > 0 Then
            For I = 1 To NumberOfComponentTypes(8)
                With JctValve(I)
                    EndIndex = EndIndex + 1
                    IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                    VLValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                    If .CustomName = "None" Then
                        VLStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                    Else
                        VLStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                    End If
                End With
            Next I
        End If
        Dim J, I1 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        If Not EmptyString(LossTypeString) Then
            For I = 1 To MaxPipeIndex
                If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                    PipeFtgLoss = PipeObj(I).AddLossObj
                    For J = 1 To PipeFtgLoss.NumAddLosses
                        If PipeFtgLoss(J) = 2 Then
                            If AddLossMgr.AddLossItem(PipeFtgLoss.LossIndex(J)).AddLossType = LossTypeString Then
                                For I1 = 1 To PipeFtgLoss.Quantity(J)
                                    EndIndex = EndIndex + 1
                                    VLValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                    VLStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                                Next I1
                            End If
                        End If
                    Next J
                    PipeFtgLoss = Nothing
                End If
            Next I
        End If
        SortSingleArrayWithStringDescending(VLValues, VLStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = VLStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Lists every venturi junction by its first pipe's diameter text, with any custom name
    ''' appended.
    ''' </summary>
    Private Sub CreateVenturiData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, IT, EndIndex As Integer
        Dim VRValues(10000) As Single
        Dim VRStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        For I = 1 To NumberOfComponentTypes(13)
            With JctVenturi(I)
                EndIndex = EndIndex + 1
                IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                VRValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                If .CustomName = "None" Then
                    VRStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                Else
                    VRStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                End If
            End With
        Next I
        SortSingleArrayWithStringDescending(VRValues, VRStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = VRStrings(I)
        Next I
    End Sub


    ''' <summary>
    ''' Adds one list row per run of identical entries: tab, entry, tab, run length. It relies on
    ''' InfoString(InfoIndex + 1) being empty so the last run ends at InfoIndex, which is why
    ''' callers ReDim the array before each fill.
    ''' </summary>
    Private Sub DisplayData(ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, NumPerDiameter As Integer
        NumPerDiameter = 1
        For I = 1 To InfoIndex
            ' Create*Data entries are not normally empty; when one is, it becomes a blank row and
            ' restarts the count.
            If String.IsNullOrEmpty(InfoString(I)) Then
                LST_Data.RENVEVIAListAdd(" ", -1)
                NumPerDiameter = 1
            ElseIf InfoString(I) = InfoString(I + 1) Then
                NumPerDiameter = NumPerDiameter + 1
            Else
                LST_Data.RENVEVIAListAdd(vbTab & InfoString(I) & vbTab & Str(NumPerDiameter).Trim, -1)
                NumPerDiameter = 1
            End If
        Next I
    End Sub


    ''' <summary>
    ''' File version of DisplayData. Each run of identical entries becomes one line: a comma, the
    ''' entry, a comma and the count. Example: "6 in", "6 in", "4 in" give ",6 in,2" and ",4 in,1".
    ''' </summary>
    Private Sub FileData(ByRef FileNum As Integer, ByRef InfoString() As String, ByRef InfoIndex As Integer)
        Dim I, NumPerDiameter As Integer
        NumPerDiameter = 1
        For I = 1 To InfoIndex
            If String.IsNullOrEmpty(InfoString(I)) Then
                PrintLine(FileNum, " ")
                NumPerDiameter = 1
            ElseIf InfoString(I) = InfoString(I + 1) Then
                NumPerDiameter = NumPerDiameter + 1
            Else
                PrintLine(FileNum, "," & InfoString(I) & "," & Str(NumPerDiameter).Trim)
                NumPerDiameter = 1
            End If
        Next I
    End Sub


    Private Sub BillForm_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000
        If eventArgs.Modifiers = Keys.Control And eventArgs.KeyCode = Keys.K Then
        ElseIf KeyCode = System.Windows.Forms.Keys.F1 Then
            ' F1 opens this form's help topic, the same as the Help button.
            BTN_Help_Click(BTN_Help, New System.EventArgs())
            KeyCode = 0
        End If
    End Sub

    ''' <summary>
    ''' AddLossMgr.SetupAddLossInfo is called before LoadList, whose per-type passes read the
    ''' AddLossMgr type counts and names.
    ''' </summary>
    Private Sub BillForm_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        SetFonts(Me)
        ' In EXE_Mode, errors in the rest of the load skip only the failing statement, so the form
        ' still opens.
        If EXE_Mode Then On Error Resume Next
        SetFormStyles(Me, 0)
        AddLossMgr.SetupAddLossInfo()
        LoadList()
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Shows the full bill in LST_Data: the pipe groups from CreatePipeInfo, then the component
    ''' sections in the same order and under the same conditions as the export. Rows are added
    ''' through DisplayData. IT is reused as the entry count returned by each fill call.
    ''' </summary>
    Private Sub LoadList()
        Dim IT As Integer
        ' PipeStr(0) is never written, so the first pipe entry is treated as a heading.
        Dim PipeStr(10000) As String
        CreatePipeInfo(PipeStr, IT)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        With LST_Data
            ' Every row of the bill is added between BindStart and BindEnd.
            .BindStart()
            J = 1
            ' Same run counting as the export. Here a run of equal lengths prints as tab, length
            ' text, tab, count.
            For I = 1 To IT
                If String.IsNullOrEmpty(PipeStr(I)) Then
                    .RENVEVIAListAdd(" ", -1)
                ElseIf String.IsNullOrEmpty(PipeStr(I - 1)) Then
                    J = 1
                    .RENVEVIAListAdd(PipeStr(I), -1)
                ElseIf PipeStr(I).IndexOf("Number of Pipe Segments") >= 0 Then
                    .RENVEVIAListAdd(PipeStr(I), -1)
                ElseIf PipeStr(I).IndexOf("Total Length of Pipe") >= 0 Then
                    .RENVEVIAListAdd(PipeStr(I), -1)
                ElseIf PipeStr(I) = PipeStr(I + 1) Then
                    J = J + 1
                Else
                    .RENVEVIAListAdd(vbTab & PipeStr(I) & vbTab & Str(J).Trim, -1)
                    J = 1
                End If
            Next I
            Dim LossTypeString As String
            ' ElboutType is reused below as the type code passed for valves, check valves and
            ' general components.
            Dim ElboutType As Integer
            Dim LossType As Integer
            ' AddLossCatUsed was just rebuilt by CreatePipeInfo, so sections open for loss
            ' categories present on any pipe even with no matching junction.
            If (NumberOfComponentTypes(6) > 0) Or AddLossCatUsed(1) Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Elbows", -1)
                For K = 0 To AddLossMgr(1).NumTypes
                    If K = 0 Then '---No Losses Due To Elbows
                        LossTypeString = "None"
                    Else
                        LossTypeString = AddLossMgr(1).TypeName(K)
                    End If
                    Select Case LossTypeString
                        Case Is = "None"
                            LossType = 6
                            ElboutType = 3
                        Case Is = "Standard Threaded"
                            LossType = 6
                            ElboutType = 1
                        Case Is = "Mitre"
                            LossType = 6
                            ElboutType = 2
                        Case Is = "Smooth Flanged"
                            LossType = 6
                            ElboutType = 0
                        Case Else
                            LossType = 6
                            ElboutType = -1
                    End Select
                    ' Fresh array before each fill, so the run counting in DisplayData cannot
                    ' match a leftover entry after the last one.
                    ReDim PipeStr(10000)
                    CreateBendData(PipeStr, IT, ElboutType, LossTypeString)
                    If IT > 0 Then
                        If EmptyString(LossTypeString) Then
                            .RENVEVIAListAdd("User Specified", -1)
                        Else
                            .RENVEVIAListAdd(LossTypeString, -1)
                        End If
                        .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                        DisplayData(PipeStr, IT)
                    End If
                Next K
            End If
            ' The Tees and Wyes heading is written only when entries exist, unlike Elbows, where
            ' the heading precedes the passes.
            If (NumberOfComponentTypes(7) > 0) Or AddLossCatUsed(6) Then
                ReDim PipeStr(10000)
                CreateTeeData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd(" ", -1)
                    .RENVEVIAListAdd("Tees and Wyes", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(1) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Branches", -1)
                ReDim PipeStr(10000)
                CreateBranchData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(11) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Dead Ends", -1)
                ReDim PipeStr(10000)
                CreateDeadEndData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(16) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Spray Discharge Exits", -1)
                ReDim PipeStr(10000)
                CreateSprayData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If (NumberOfComponentTypes(8) > 0) Or AddLossCatUsed(2) Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Valves", -1)
                For K = 0 To AddLossMgr(2).NumTypes
                    If K = 0 Then '---No Losses Due To Valves
                        LossTypeString = "None"
                    Else
                        LossTypeString = AddLossMgr(2).TypeName(K)
                    End If
                    Select Case LossTypeString
                        Case Is = "None"
                            LossType = 8
                            ' 1 makes CreateValveData list every valve junction on the "None"
                            ' pass; -1 limits named passes to pipe losses.
                            ElboutType = 1
                        Case Else
                            LossType = 8
                            ElboutType = -1
                    End Select
                    ReDim PipeStr(10000)
                    CreateValveData(PipeStr, IT, ElboutType, LossTypeString)
                    If IT > 0 Then
                        If EmptyString(LossTypeString) Then
                            .RENVEVIAListAdd("User Specified", -1)
                        Else
                            .RENVEVIAListAdd(LossTypeString, -1)
                        End If
                        .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                        DisplayData(PipeStr, IT)
                    End If
                Next K
            End If
            If NumberOfComponentTypes(9) > 0 Then
                Dim CVHeadingDone As Boolean = False
                ReDim PipeStr(10000)
                CreateControlValveData(PipeStr, IT, 0)
                If IT > 0 Then
                    If Not CVHeadingDone Then
                        .RENVEVIAListAdd(" ", -1)
                        .RENVEVIAListAdd("Control Valves", -1)
                        CVHeadingDone = True
                    End If
                    .RENVEVIAListAdd("PRV's", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
                ReDim PipeStr(10000)
                CreateControlValveData(PipeStr, IT, 1)
                If IT > 0 Then
                    If Not CVHeadingDone Then
                        .RENVEVIAListAdd(" ", -1)
                        .RENVEVIAListAdd("Control Valves", 1)
                        CVHeadingDone = True
                    End If
                    .RENVEVIAListAdd("PSV's", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
                ReDim PipeStr(10000)
                CreateControlValveData(PipeStr, IT, 2)
                If IT > 0 Then
                    If Not CVHeadingDone Then
                        .RENVEVIAListAdd(" ", -1)
                        .RENVEVIAListAdd("Control Valves", -1)
                        CVHeadingDone = True
                    End If
                    .RENVEVIAListAdd("FCV's", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If (NumberOfComponentTypes(10) > 0) Or AddLossCatUsed(3) Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Check Valves", -1)
                For K = 0 To AddLossMgr(3).NumTypes
                    If K = 0 Then '---No Losses Due To Valves
                        LossTypeString = "None"
                    Else
                        LossTypeString = AddLossMgr(3).TypeName(K)
                    End If
                    Select Case LossTypeString
                        Case Is = "None"
                            LossType = 8
                            ' 3 is compared with each check valve junction's own ValveType; -1
                            ' lists no junctions.
                            ElboutType = 3
                        Case Else
                            LossType = 8
                            ElboutType = -1
                    End Select
                    ReDim PipeStr(10000)
                    CreateCheckValveData(PipeStr, IT, ElboutType, LossTypeString)
                    If IT > 0 Then
                        If EmptyString(LossTypeString) Then
                            .RENVEVIAListAdd("User Specified", -1)
                        Else
                            .RENVEVIAListAdd(LossTypeString, -1)
                        End If
                        .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                        DisplayData(PipeStr, IT)
                    End If
                Next K
            End If
            If NumberOfComponentTypes(27) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Three-Way Valves", -1)
                ReDim PipeStr(10000)
                CreateThreeWayValveData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(21) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Relief Valves", -1)
                ReDim PipeStr(10000)
                CreateReliefValveData(PipeStr, IT, 1)
                If IT > 0 Then
                    .RENVEVIAListAdd("Relief Valves Internal", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
                ReDim PipeStr(10000)
                CreateReliefValveData(PipeStr, IT, 2)
                If IT > 0 Then
                    .RENVEVIAListAdd("Relief Valves at Exit", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If (NumberOfComponentTypes(12) > 0) Or AddLossCatUsed(4) Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Orifices", -1)
                ReDim PipeStr(10000)
                CreateOrificeData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            ' Shares category 6 with tees and general components; the heading appears only if
            ' screens were found.
            If (NumberOfComponentTypes(14) > 0) Or AddLossCatUsed(6) Then
                ReDim PipeStr(10000)
                CreateScreenData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd(" ", -1)
                    .RENVEVIAListAdd("Screens", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(13) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Venturis", -1)
                ReDim PipeStr(10000)
                CreateVenturiData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If (NumberOfComponentTypes(5) > 0) Or AddLossCatUsed(0) Then
                Dim ACHeadingDone As Boolean = False
                ReDim PipeStr(10000)
                ' 2 selects contractions and 1 expansions, each under its own label below the
                ' single Area Changes heading.
                CreateAreaChangeData(PipeStr, IT, 2)
                If IT > 0 Then
                    If Not ACHeadingDone Then
                        .RENVEVIAListAdd(" ", -1)
                        .RENVEVIAListAdd("Area Changes", -1)
                        ACHeadingDone = True
                    End If
                    .RENVEVIAListAdd("Contractions", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
                ReDim PipeStr(10000)
                CreateAreaChangeData(PipeStr, IT, 1)
                If IT > 0 Then
                    If Not ACHeadingDone Then
                        .RENVEVIAListAdd(" ", -1)
                        .RENVEVIAListAdd("Area Changes", -1)
                        ACHeadingDone = True
                    End If
                    .RENVEVIAListAdd("Expansions", -1)
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(15) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Heat Exchangers", -1)
                ReDim PipeStr(10000)
                CreateHexData(PipeStr, IT)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If (NumberOfComponentTypes(20) > 0) Or AddLossCatUsed(6) Then
                Dim CGHeadingDone As Boolean = False
                For K = 0 To AddLossMgr(6).NumTypes
                    If K = 0 Then 'No losses
                        LossTypeString = "None"
                    Else
                        LossTypeString = AddLossMgr(6).TypeName(K)
                    End If
                    Select Case LossTypeString
                        Case Is = "None"
                            LossType = 20
                            ' 0 on the "None" pass lists all general component junctions; the
                            ' other passes use -1 and list only pipe losses.
                            ElboutType = 0
                        Case Is = "Screen"
                            ' Renamed so that screen and tee losses stay in their own sections;
                            ' the label for this pass then reads "None".
                            LossTypeString = "None"
                            LossType = 20
                            ElboutType = -1
                        Case Is = "Tee"
                            LossTypeString = "None"
                            LossType = 20
                            ElboutType = -1
                        Case Else
                            LossType = 20
                            ElboutType = -1
                    End Select
                    ReDim PipeStr(10000)
                    CreateGenCompData(PipeStr, IT, ElboutType, LossTypeString)
                    If IT > 0 Then
                        If Not CGHeadingDone Then
                            .RENVEVIAListAdd(" ", -1)
                            .RENVEVIAListAdd("General Components", -1)
                            CGHeadingDone = True
                        End If
                        If EmptyString(LossTypeString) Then
                            .RENVEVIAListAdd("User Specified", -1)
                        Else
                            .RENVEVIAListAdd(LossTypeString, -1)
                        End If
                        .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                        DisplayData(PipeStr, IT)
                    End If
                Next K
            End If
            ' Pumps, jet pumps and reservoirs are listed by junction name, sorted as text, with a
            ' count per repeated name.
            If NumberOfComponentTypes(17) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Pumps", -1)
                ReDim PipeStr(10000)
                CreateMiscData(PipeStr, IT, 17)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(18) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Jet Pumps", -1)
                ReDim PipeStr(10000)
                CreateMiscData(PipeStr, IT, 18)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            If NumberOfComponentTypes(2) > 0 Then
                .RENVEVIAListAdd(" ", -1)
                .RENVEVIAListAdd("Reservoirs", -1)
                ReDim PipeStr(10000)
                CreateMiscData(PipeStr, IT, 2)
                If IT > 0 Then
                    .RENVEVIAListAdd("Total= " & ToSTR(IT), -1)
                    DisplayData(PipeStr, IT)
                End If
            End If
            ' Closes the BindStart block once every section has been added.
            .BindEnd()
        End With
    End Sub

    ''' <summary>
    ''' Lists relief valve junctions whose JReliefValve.ValveType equals ValveType, by first pipe
    ''' diameter text and custom name. A ValveType of 0 or less returns an empty list.
    ''' </summary>
    Private Sub CreateReliefValveData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal ValveType As Integer)
        Dim I, IT, EndIndex As Integer
        Dim RVValues(10000) As Single
        Dim RVStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        If ValveType > 0 Then
            For I = 1 To NumberOfComponentTypes(21)
                With JctReliefValve(I)
                    ' The callers pass 1 and 2, so a relief valve with any other ValveType is
                    ' counted in neither list.
                    If .JReliefValve.ValveType = ValveType Then
                        EndIndex = EndIndex + 1
                        IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                        RVValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                        If .CustomName = "None" Then
                            RVStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                        Else
                            RVStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                        End If
                    End If
                End With
            Next I
        End If
        SortSingleArrayWithStringDescending(RVValues, RVStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = RVStrings(I)
        Next I
    End Sub

    ''' <summary>
    ''' Combines check valve junctions whose own ValveType equals ValveType (only when ValveType is
    ''' greater than 0) with category-3 pipe losses whose type name equals LossTypeString.
    ''' </summary>
    Private Sub CreateCheckValveData(ByRef InfoString() As String, ByRef InfoIndex As Integer, ByVal ValveType As Integer, ByVal LossTypeString As String)
        Dim I, IT, EndIndex As Integer
        Dim CKValues(10000) As Single
        Dim CKStrings(10000) As String
        If EXE_Mode Then On Error Resume Next
        EndIndex = 0
        If ValveType > 0 Then
            For I = 1 To NumberOfComponentTypes(10)
                With JctCheckValve(I)
                    If .JCheckValve.ValveType = ValveType Then
                        EndIndex = EndIndex + 1
                        IT = PipeIndexFromTag(System.Math.Abs(.PipeNumber(1)))
                        CKValues(EndIndex) = PipeObj(IT).IDFeet(diaChangeEnum.diaInput)
                        If .CustomName = "None" Then
                            CKStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits
                        Else
                            CKStrings(EndIndex) = ToSTR(PipeObj(IT).ID) & " " & PipeObj(IT).IDUnits & " " & .CustomName
                        End If
                    End If
                End With
            Next I
        End If
        Dim J As Integer
        Dim I1 As Integer
        Dim PipeFtgLoss As PipeFittingLoss
        If Not EmptyString(LossTypeString) Then
            For I = 1 To MaxPipeIndex
                If PipeObj(I).AddLossObj.NumAddLosses > 0 Then
                    PipeFtgLoss = PipeObj(I).AddLossObj
                    For J = 1 To PipeFtgLoss.NumAddLosses
                        ' Category 3 holds the check valve losses; the type-name match below
                        ' splits them into one list per AddLossMgr(3) type.
                        If PipeFtgLoss(J) = 3 Then
                            If AddLossMgr.AddLossItem(PipeFtgLoss.LossIndex(J)).AddLossType = LossTypeString Then
                                For I1 = 1 To PipeFtgLoss.Quantity(J)
                                    EndIndex = EndIndex + 1
                                    CKValues(EndIndex) = PipeObj(I).IDFeet(diaChangeEnum.diaInput)
                                    CKStrings(EndIndex) = ToSTR(PipeObj(I).ID) & " " & PipeObj(I).IDUnits
                                Next I1
                            End If
                        End If
                    Next J
                    PipeFtgLoss = Nothing
                End If
            Next I
        End If
        SortSingleArrayWithStringDescending(CKValues, CKStrings, EndIndex)
        InfoIndex = EndIndex
        For I = 1 To InfoIndex
            InfoString(I) = CKStrings(I)
        Next I
    End Sub
	
	''' <summary>
	''' Prints the rows already in LST_Data, so it shows what LoadList produced at load time, not a
	''' fresh computation.
	''' </summary>
	Private Sub BTN_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Print.Click
		' The extra parentheses pass LST_Data as an expression, that is by value, so PrintText
		' cannot replace the form's control reference even if its parameter is ByRef.
		Printer_Mod.PrintText((LST_Data))
	End Sub
End Class
