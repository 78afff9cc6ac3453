Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Edit > Global Pipe Edit: the grid of Pipe_Cls.FillEditGrid shows a working copy of the first
''' ticked pipe. A row's value is set on that copy by ChangePipeParams; OK copies the ticked rows
''' to every ticked pipe (CopyDataFromGrid) and lists the rows a pipe refused (GetErrorArray).
''' </summary>
Friend Class GlobalPipeEdit_Form
    Inherits Form

    ''' <summary>The grid rows whose value can be set here, and the parameter that sets it.</summary>
    Private Shared ReadOnly RowParameters As New Dictionary(Of Integer, ComponentData.ChangeParamsEnum) From {
        {Pipe_Cls.pipelistItems.pipelistLength, ComponentData.ChangeParamsEnum.prmPipeLength},
        {Pipe_Cls.pipelistItems.pipelistID, ComponentData.ChangeParamsEnum.prmPipeID},
        {Pipe_Cls.pipelistItems.pipelistRoughness, ComponentData.ChangeParamsEnum.prmPipeRoughnessValue},
        {Pipe_Cls.pipelistItems.pipelistDesignFactor, ComponentData.ChangeParamsEnum.prmPipeDesignFct},
        {Pipe_Cls.pipelistItems.pipelistScalingFactor, ComponentData.ChangeParamsEnum.prmPipeScaleFactor},
        {Pipe_Cls.pipelistItems.pipelistInitFlow, ComponentData.ChangeParamsEnum.prmPipeInitialGuessFlowrate},
        {Pipe_Cls.pipelistItems.pipelistAmbTemp, ComponentData.ChangeParamsEnum.prmPipeAmbTemp},
        {Pipe_Cls.pipelistItems.pipelistWallThickness, ComponentData.ChangeParamsEnum.prmPipeWallThickness},
        {Pipe_Cls.pipelistItems.pipelistModulusElasticity, ComponentData.ChangeParamsEnum.prmPipeModElasticity},
        {Pipe_Cls.pipelistItems.pipelistPoissonRatio, ComponentData.ChangeParamsEnum.prmPipePoissonRatio},
        {Pipe_Cls.pipelistItems.pipelistWavespeed, ComponentData.ChangeParamsEnum.prmPipeUserWavespeed}}

    Friend PipeList As New CheckedListBox With {.Dock = DockStyle.Left, .Width = 200, .CheckOnClick = True}
    Friend EditGrid As New C1FlexGridClassic With {.Dock = DockStyle.Fill, .FixedRows = 0, .FixedCols = 0}
    Friend ValueBox As New TextBox With {.Location = New Point(50, 8), .Width = 100}
    Friend UnitsBox As New TextBox With {.Location = New Point(200, 8), .Width = 100}
    ''' <summary>Values refused when set, and the rows the pipes refused on OK.</summary>
    Friend Refusals As New ListBox With {.Location = New Point(8, 40), .Size = New Size(900, 80)}
    ''' <summary>The pipe whose values the ticked rows carry.</summary>
    Friend SourcePipe As New Pipe_Cls With {.ThisIsATempObj = True}

    Friend Sub New()
        Text = "Global Pipe Edit"
        ClientSize = New Size(920, 640)
        StartPosition = FormStartPosition.CenterParent
        Dim Bottom As New Panel With {.Dock = DockStyle.Bottom, .Height = 160}
        Dim SetButton As New Button With {.Text = "Set Value", .Location = New Point(310, 6), .Width = 90}
        Dim OKButton As New Button With {.Text = "OK", .Location = New Point(740, 128)}
        Dim CancelBtn As New Button With {.Text = "Cancel", .Location = New Point(830, 128), .DialogResult = DialogResult.Cancel}
        Bottom.Controls.AddRange({New Label With {.Text = "Value", .Location = New Point(8, 11), .AutoSize = True}, ValueBox,
                                  New Label With {.Text = "Units", .Location = New Point(158, 11), .AutoSize = True}, UnitsBox, SetButton, Refusals, OKButton, CancelBtn})
        Controls.Add(EditGrid)
        Controls.Add(PipeList)
        Controls.Add(Bottom)
        CancelButton = CancelBtn
        AddHandler SetButton.Click, Sub() SetRowValue(EditGrid.Row, ValueBox.Text, UnitsBox.Text)
        AddHandler OKButton.Click, Sub() If ApplyToPipes() = 0 Then DialogResult = DialogResult.OK
        For i As Integer = 1 To MaxPipeIndex
            PipeList.Items.Add("P" & PipeObj(i).Number & " " & PipeObj(i).Name)
        Next
    End Sub

    ''' <summary>Ticks the pipes at these model indexes and shows the first one's values.</summary>
    Friend Sub ChoosePipes(ByVal Indexes As IEnumerable(Of Integer))
        For Each Index As Integer In Indexes
            PipeList.SetItemChecked(Index - 1, True)
        Next
        If Indexes.Any Then SourcePipe.CopyMeFrom(PipeObj(Indexes.First), 2)
        FillGrid()
    End Sub

    ''' <summary>Fills the grid from the source pipe; the rows ticked before stay ticked.</summary>
    Private Sub FillGrid()
        Dim Ticked As New List(Of Object)
        For R As Integer = 0 To EditGrid.Rows - 1
            If EditGrid.Cell(CellPropertySettings.flexcpChecked, R, 1) = CellCheckedSettings.flexChecked Then Ticked.Add(EditGrid.RowData(R))
        Next
        SourcePipe.FillEditGrid(EditGrid)
        For R As Integer = 0 To EditGrid.Rows - 1
            If Ticked.Contains(EditGrid.RowData(R)) Then EditGrid.Cell(CellPropertySettings.flexcpChecked, R, 1) = CellCheckedSettings.flexChecked
        Next
        EditGrid.ColWidth(0) = 0
        EditGrid.ColWidth(1) = 300
        EditGrid.ColWidth(2) = 3600
        EditGrid.ColWidth(3) = 3600
        EditGrid.ColWidth(4) = 2400
    End Sub

    ''' <summary>
    ''' Sets the value of grid row Row on the source pipe and ticks the row. A row that cannot be
    ''' set here, or a value the pipe refuses, is listed and returns False.
    ''' </summary>
    Friend Function SetRowValue(ByVal Row As Integer, ByVal Value As String, ByVal Units As String) As Boolean
        Dim Caption As String = CStr(EditGrid.Cell(CellPropertySettings.flexcpText, Row, 2))
        Dim Parameter As ComponentData.ChangeParamsEnum
        If Not RowParameters.TryGetValue(CInt(EditGrid.RowData(Row)), Parameter) Then
            Refusals.Items.Add(Caption & ": this value is not set here")
            Return False
        End If
        Dim Result As ChangeObjErrorEnum = SourcePipe.ChangePipeParams(Parameter, ComponentData.ChangeCodeEnum.chngSet, CSng(Val(Value)), CInt(Val(Value)), Value, Nothing, If(Units = "", Nothing, Units))
        If Result <> ChangeObjErrorEnum.chngerrNone Then
            Refusals.Items.Add(Caption & ": " & Value & " " & Units & " refused (" & Result.ToString & ")")
            Return False
        End If
        EditGrid.Cell(CellPropertySettings.flexcpChecked, Row, 1) = CellCheckedSettings.flexChecked
        FillGrid()
        Return True
    End Function

    ''' <summary>Copies the ticked rows to the ticked pipes; returns the number of refusals listed.</summary>
    Friend Function ApplyToPipes() As Integer
        Refusals.Items.Clear()
        For Each Index As Integer In PipeList.CheckedIndices
            With PipeObj(Index + 1)
                If .CopyDataFromGrid(SourcePipe, EditGrid) Then
                    For n As Integer = 1 To .GetNumErrorArray
                        Refusals.Items.Add(.GetErrorArray(n))
                    Next
                End If
            End With
        Next
        Return Refusals.Items.Count
    End Function

End Class
