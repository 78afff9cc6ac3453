Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Helpers for the program's grids. A check-box grid (the global edit grid) has five columns:
''' 0 row marker, 1 check box (rows to apply), 2 caption (cell data: the row's combo type),
''' 3 value (cell data: the combo list offered for it), 4 note. RowData holds the row's item code.
''' </summary>
Module CommonControls

    Private Const CheckBoxGridCols As Integer = 5

    ''' <summary>
    ''' Aligns column Col: the first HeaderRows rows (the heading) with HeaderAlign, every other
    ''' row, including rows added later, with Align.
    ''' </summary>
    Friend Sub SetGridColAlignment(ByVal Grid As C1FlexGridClassic, ByVal Align As TextAlignEnum, ByVal Col As Integer, ByVal HeaderRows As Integer, ByVal HeaderAlign As TextAlignEnum)
        Grid.ColAlignment(Col) = Align
        For R As Integer = 0 To Math.Min(HeaderRows, Grid.Rows) - 1
            Grid.Cell(CellPropertySettings.flexcpAlignment, R, Col) = HeaderAlign
        Next
    End Sub

    ''' <summary>
    ''' Appends a row: a check box (ticked when Checked), Caption, Value and Note; ComboType is kept
    ''' with the caption and ComboList with the value; RowData is the row's item code.
    ''' Returns True once the row is in the grid.
    ''' </summary>
    Friend Function AddCheckBoxGridRow(ByVal Grid As C1FlexGridClassic, ByVal Caption As String, ByVal Value As String, ByVal ComboType As Integer, ByVal RowData As Integer, ByVal ComboList As String, ByVal Checked As Boolean, ByVal Note As String) As Boolean
        Dim R As Integer = AddCheckBoxGridLine(Grid, Caption, ComboType, RowData)
        Grid.Cell(CellPropertySettings.flexcpChecked, R, 1) = If(Checked, CellCheckedSettings.flexChecked, CellCheckedSettings.flexUnchecked)
        Grid.Cell(CellPropertySettings.flexcpText, R, 3) = Value
        Grid.Cell(CellPropertySettings.flexcpData, R, 3) = ComboList
        Grid.Cell(CellPropertySettings.flexcpText, R, 4) = Note
        Return Grid.Rows > R
    End Function

    ''' <summary>
    ''' Appends a section heading row with Caption; it has a check box (ticked when Checked) only
    ''' when ShowCheckBox. Returns True once the row is in the grid.
    ''' </summary>
    Friend Function AddCheckBoxGridHeaderSection(ByVal Grid As C1FlexGridClassic, ByVal Caption As String, ByVal RowData As Integer, ByVal ComboType As Integer, ByVal Checked As Boolean, ByVal ShowCheckBox As Boolean) As Boolean
        Dim R As Integer = AddCheckBoxGridLine(Grid, Caption, ComboType, RowData)
        If ShowCheckBox Then
            Grid.Cell(CellPropertySettings.flexcpChecked, R, 1) = If(Checked, CellCheckedSettings.flexChecked, CellCheckedSettings.flexUnchecked)
        End If
        Return Grid.Rows > R
    End Function

    Private Function AddCheckBoxGridLine(ByVal Grid As C1FlexGridClassic, ByVal Caption As String, ByVal ComboType As Integer, ByVal RowData As Integer) As Integer
        If Grid.Cols < CheckBoxGridCols Then Grid.Cols = CheckBoxGridCols
        Grid.Rows = Grid.Rows + 1
        Dim R As Integer = Grid.Rows - 1
        Grid.Cell(CellPropertySettings.flexcpText, R, 2) = Caption
        Grid.Cell(CellPropertySettings.flexcpData, R, 2) = ComboType
        Grid.RowData(R) = RowData
        Return R
    End Function


    ''' <summary>Disposes the controls inside Parent (and theirs), first taking off their undefined marks.</summary>
    Friend Sub DisposeControls(ByVal Parent As Control)
        For Each Child As Control In Parent.Controls.Cast(Of Control).ToArray()
            DisposeControls(Child)
            Graphics.HideControlUndefinedIcon(Child)
            Child.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Selects the item whose text is Text (with MatchCase the same case only). A text not in the
    ''' list is added and selected with AddIfMissing; otherwise FirstIfMissing selects the first
    ''' item and without it the selection stays.
    ''' </summary>
    Friend Sub Change_ComboBox_ListIndex(ByVal Combo As ComboBox, ByVal Text As String, ByVal AddIfMissing As Boolean, ByVal MatchCase As Boolean, ByVal FirstIfMissing As Boolean)
        For i As Integer = 0 To Combo.Items.Count - 1
            If String.Equals(Combo.Items(i).ToString, Text, If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) Then
                Combo.SelectedIndex = i
                Exit Sub
            End If
        Next
        If AddIfMissing Then
            Combo.SelectedIndex = Combo.Items.Add(Text)
        ElseIf FirstIfMissing AndAlso Combo.Items.Count > 0 Then
            Combo.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Sets the widths of the columns from FirstCol to fit their texts plus ExtraPixels (of the
    ''' fixed rows only with HeaderOnly); with ShrinkOnly a column never grows.
    ''' </summary>
    Friend Sub SizeGridGeneric(ByVal Grid As C1FlexGridClassic, ByVal ExtraPixels As Integer, ByVal FirstCol As Integer, ByVal HeaderOnly As Boolean, ByVal ShrinkOnly As Boolean)
        For C As Integer = FirstCol To Grid.Cols - 1
            Dim Widest As Integer = 0
            For R As Integer = 0 To If(HeaderOnly, Grid.FixedRows, Grid.Rows) - 1
                Widest = Math.Max(Widest, TextRenderer.MeasureText(CStr(Grid.Cell(CellPropertySettings.flexcpText, R, C)), Grid.Font).Width)
            Next
            Dim Twips As Integer = (Widest + ExtraPixels) * 15
            Grid.ColWidth(C) = If(ShrinkOnly, Math.Min(Grid.ColWidth(C), Twips), Twips)
        Next
    End Sub

    ''' <summary>
    ''' Gives a window the program's dialog font (the system's message-box font) at the size its
    ''' designer chose; its controls take it over unless they set their own.
    ''' </summary>
    Friend Sub SetFonts(ByVal Window As Form)
        Window.Font = New Font(SystemFonts.MessageBoxFont.FontFamily, Window.Font.SizeInPoints, Window.Font.Style)
    End Sub

    ''' <summary>Gives a dialog the main window's icon; Style 0, a plain dialog, also the standard control colour.</summary>
    Friend Sub SetFormStyles(ByVal Window As Form, ByVal Style As Integer)
        If FORMMDI IsNot Nothing Then Window.Icon = FORMMDI.Icon
        If Style = 0 Then Window.BackColor = SystemColors.Control
    End Sub

End Module
