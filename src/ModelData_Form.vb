''' <summary>
''' Output > Model Data: a row per pipe (Pipe_Cls.LoadMDHeader, FillMDGrid) in the columns ticked
''' on the right (GeneralPipeDataObj: FillMDSelection from GetMDParamDictionary, SetMDParam,
''' SetMDDefaults); below, every model-data item of the pipe clicked (GetMDParameterValue) and
''' its undefined items (ShowSpecWindowStatus).
''' </summary>
Friend Class ModelData_Form
    Inherits Form

    Friend PipeGrid As New AFTGrid With {.Dock = DockStyle.Fill, .Rows = 1}
    Friend ColumnList As New AFTCheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Friend ItemList As New ListView With {.View = View.Details, .Dock = DockStyle.Fill, .FullRowSelect = True}
    Friend StatusList As New AFTListBox With {.Dock = DockStyle.Right, .Width = 320}

    Friend Sub New()
        Text = "Model Data"
        ClientSize = New Size(1100, 700)
        StartPosition = FormStartPosition.CenterScreen
        Dim Columns As New Panel With {.Dock = DockStyle.Right, .Width = 230}
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        Dim ApplyButton As New Button With {.Text = "Apply"}, DefaultsButton As New Button With {.Text = "Defaults"}
        Buttons.Controls.AddRange({ApplyButton, DefaultsButton})
        Columns.Controls.AddRange({ColumnList, Buttons, New Label With {.Text = "Columns", .Dock = DockStyle.Top}})
        Dim Selected As New Panel With {.Dock = DockStyle.Bottom, .Height = 250}
        ItemList.Columns.Add("Item", 220)
        ItemList.Columns.Add("Value", 280)
        Selected.Controls.AddRange({ItemList, StatusList})
        Controls.AddRange({PipeGrid, Columns, Selected})
        AddHandler ApplyButton.Click, AddressOf ApplyColumns
        AddHandler DefaultsButton.Click, Sub()
                                              GeneralPipeDataObj.SetMDDefaults()
                                              LoadTable()
                                          End Sub
        AddHandler PipeGrid.Click, Sub() If PipeGrid.Row > 0 Then ShowPipe(CInt(PipeGrid.RowData(PipeGrid.Row)))
        If GeneralPipeDataObj.NumMDParams = 0 Then GeneralPipeDataObj.SetMDDefaults()
        LoadTable()
    End Sub

    ''' <summary>The header, a row per pipe and the column choice.</summary>
    Friend Sub LoadTable()
        PipeGrid.Rows = 1
        GeneralPipeDataObj.LoadMDHeader(PipeGrid)
        For i As Integer = 1 To MaxPipeIndex
            PipeObj(i).FillMDGrid(0, PipeGrid)
        Next
        GeneralPipeDataObj.FillMDSelection(ColumnList)
    End Sub

    ''' <summary>The ticked columns become the choice (SetMDParam), and the table is built again.</summary>
    Private Sub ApplyColumns(sender As Object, e As EventArgs)
        For i As Integer = 0 To ColumnList.AFTList.Count - 1
            GeneralPipeDataObj.SetMDParam(ColumnList.AFTList(i).Value, ColumnList.GetItemChecked(i))
        Next
        LoadTable()
    End Sub

    ''' <summary>Every model-data item of the pipe at PipeIndex, and what it lacks.</summary>
    Friend Sub ShowPipe(ByVal PipeIndex As Integer)
        ItemList.BeginUpdate()
        ItemList.Items.Clear()
        For Each ID As ModelDataIDs In [Enum].GetValues(GetType(ModelDataIDs))
            ItemList.Items.Add(New ListViewItem({ID.ToString.Replace("mdPIPE_", ""), PipeObj(PipeIndex).GetMDParameterValue(ID)}))
        Next
        ItemList.EndUpdate()
        PipeObj(PipeIndex).ShowSpecWindowStatus(StatusList)
    End Sub

End Class
