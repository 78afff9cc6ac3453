' Stand-in for the ComponentOne FlexGrid (classic, VSFlexGrid-style API): a control that keeps
' rows, columns and cells (text, check state, user data, alignment) and draws them, with scroll
' bars where they do not fit, and only the members the program calls. Column widths are in
' twips, as in the classic API.
Namespace C1.Win.C1FlexGrid

    Public Enum TextAlignEnum
        LeftCenter = 1
        LeftBottom = 2
        CenterTop = 3
        CenterBottom = 5
        RightBottom = 8
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid.Classic

    ''' <summary>What Cell() reads or writes for a cell.</summary>
    Public Enum CellPropertySettings
        flexcpText = 0
        flexcpAlignment = 2
        flexcpChecked = 5
        flexcpData = 20
    End Enum

    Public Enum CellCheckedSettings
        flexNoCheckbox = 0
        flexChecked = 1
        flexUnchecked = 2
    End Enum

    Partial Public Class C1FlexGridClassic
        Inherits Control

        Private Const TwipsPerPixel As Integer = 15
        Private Const DefaultColWidthTwips As Integer = 960

        Private Class GridCell
            Public Text As String = ""
            Public Data As Object
            Public Checked As CellCheckedSettings = CellCheckedSettings.flexNoCheckbox
            Public Alignment As Object 'TextAlignEnum, or Nothing for the column's alignment
        End Class

        Private Class GridRow
            Public Cells As New List(Of GridCell)
            Public Data As Object
        End Class

        Private ReadOnly mRows As New List(Of GridRow)
        Private ReadOnly mColWidth As New List(Of Integer)
        Private ReadOnly mColAlign As New List(Of Object)
        Private mRow, mCol, mRowSel, mColSel, mTopRow, mLeftCol As Integer
        Private mFixedRows As Integer = 1
        Private mFixedCols As Integer = 1

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = SystemColors.Window
            Cols = 10
            Rows = 50
            mRow = 1 : mCol = 1 : mRowSel = 1 : mColSel = 1
            Controls.AddRange({VBar, HBar})
            AddHandler VBar.Scroll, Sub() TopRow = VBar.Value
            AddHandler HBar.Scroll, Sub() LeftCol = HBar.Value
        End Sub

        Public Property Rows As Integer
            Get
                Return mRows.Count
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                While mRows.Count > value
                    mRows.RemoveAt(mRows.Count - 1)
                End While
                While mRows.Count < value
                    mRows.Add(NewRow())
                End While
                If mFixedRows > value Then mFixedRows = value
                If mRow >= value Then mRow = value - 1
                If mRowSel >= value Then mRowSel = value - 1
                If mTopRow >= value Then mTopRow = Math.Max(value - 1, 0)
                Invalidate()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return mColWidth.Count
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                While mColWidth.Count > value
                    mColWidth.RemoveAt(mColWidth.Count - 1)
                    mColAlign.RemoveAt(mColAlign.Count - 1)
                End While
                While mColWidth.Count < value
                    mColWidth.Add(DefaultColWidthTwips)
                    mColAlign.Add(Nothing)
                End While
                For Each r As GridRow In mRows
                    While r.Cells.Count > value
                        r.Cells.RemoveAt(r.Cells.Count - 1)
                    End While
                    While r.Cells.Count < value
                        r.Cells.Add(New GridCell)
                    End While
                Next
                If mFixedCols > value Then mFixedCols = value
                If mCol >= value Then mCol = value - 1
                If mColSel >= value Then mColSel = value - 1
                If mLeftCol >= value Then mLeftCol = Math.Max(value - 1, 0)
                Invalidate()
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return mFixedRows
            End Get
            Set(value As Integer)
                mFixedRows = Math.Max(0, Math.Min(value, Rows))
                Invalidate()
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return mFixedCols
            End Get
            Set(value As Integer)
                mFixedCols = Math.Max(0, Math.Min(value, Cols))
                Invalidate()
            End Set
        End Property

        ''' <summary>The current row; setting it also collapses the selection to that row.</summary>
        Public Property Row As Integer
            Get
                Return mRow
            End Get
            Set(value As Integer)
                mRow = value
                mRowSel = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The current column; setting it also collapses the selection to that column.</summary>
        Public Property Col As Integer
            Get
                Return mCol
            End Get
            Set(value As Integer)
                mCol = value
                mColSel = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The row at the far corner of the selection (the current row is the other corner).</summary>
        Public Property RowSel As Integer
            Get
                Return mRowSel
            End Get
            Set(value As Integer)
                mRowSel = value
                Invalidate()
            End Set
        End Property

        Public Property ColSel As Integer
            Get
                Return mColSel
            End Get
            Set(value As Integer)
                mColSel = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The text of the current cell.</summary>
        Public Shadows Property Text As String
            Get
                Return CellAt(mRow, mCol).Text
            End Get
            Set(value As String)
                CellAt(mRow, mCol).Text = If(value, "")
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The selected block as text: columns separated by tabs, rows by carriage returns.
        ''' Assigning it fills the block from its top-left cell; extra text past the block is dropped.
        ''' </summary>
        Public Property Clip As String
            Get
                Dim sb As New System.Text.StringBuilder
                For r As Integer = Math.Min(mRow, mRowSel) To Math.Max(mRow, mRowSel)
                    If sb.Length > 0 Then sb.Append(vbCr)
                    For c As Integer = Math.Min(mCol, mColSel) To Math.Max(mCol, mColSel)
                        If c > Math.Min(mCol, mColSel) Then sb.Append(vbTab)
                        sb.Append(CellAt(r, c).Text)
                    Next
                Next
                Return sb.ToString
            End Get
            Set(value As String)
                Dim lines() As String = If(value, "").Replace(vbCrLf, vbCr).Split(CChar(vbCr))
                Dim r0 As Integer = Math.Min(mRow, mRowSel)
                Dim c0 As Integer = Math.Min(mCol, mColSel)
                For i As Integer = 0 To Math.Min(lines.Length - 1, Math.Max(mRow, mRowSel) - r0)
                    Dim parts() As String = lines(i).Split(CChar(vbTab))
                    For j As Integer = 0 To Math.Min(parts.Length - 1, Math.Max(mCol, mColSel) - c0)
                        CellAt(r0 + i, c0 + j).Text = parts(j)
                    Next
                Next
                Invalidate()
            End Set
        End Property

        ''' <summary>Reads or writes one property of a cell.</summary>
        Public Property Cell(Setting As CellPropertySettings, Row As Integer, Col As Integer) As Object
            Get
                Dim c As GridCell = CellAt(Row, Col)
                Select Case Setting
                    Case CellPropertySettings.flexcpChecked
                        Return c.Checked
                    Case CellPropertySettings.flexcpData
                        Return c.Data
                    Case CellPropertySettings.flexcpAlignment
                        Return If(c.Alignment, mColAlign(Col))
                    Case Else
                        Return c.Text
                End Select
            End Get
            Set(value As Object)
                Dim c As GridCell = CellAt(Row, Col)
                Select Case Setting
                    Case CellPropertySettings.flexcpChecked
                        c.Checked = CType(value, CellCheckedSettings)
                    Case CellPropertySettings.flexcpData
                        c.Data = value
                    Case CellPropertySettings.flexcpAlignment
                        c.Alignment = value
                    Case Else
                        c.Text = If(value Is Nothing, "", value.ToString)
                End Select
                Invalidate()
            End Set
        End Property

        ''' <summary>User data kept with a row.</summary>
        Public Property RowData(Row As Integer) As Object
            Get
                Return mRows(Row).Data
            End Get
            Set(value As Object)
                mRows(Row).Data = value
            End Set
        End Property

        ''' <summary>Column width in twips.</summary>
        Public Property ColWidth(Col As Integer) As Integer
            Get
                Return mColWidth(Col)
            End Get
            Set(value As Integer)
                mColWidth(Col) = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Alignment of the column's cells that have none of their own.</summary>
        Public Property ColAlignment(Col As Integer) As TextAlignEnum
            Get
                Return If(mColAlign(Col), TextAlignEnum.LeftBottom)
            End Get
            Set(value As TextAlignEnum)
                mColAlign(Col) = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The first scrollable row shown below the fixed rows.</summary>
        Public Property TopRow As Integer
            Get
                Return Math.Max(mTopRow, mFixedRows)
            End Get
            Set(value As Integer)
                mTopRow = Math.Max(0, Math.Min(value, Rows - 1))
                Invalidate()
            End Set
        End Property

        ''' <summary>The first scrollable column shown right of the fixed columns.</summary>
        Public Property LeftCol As Integer
            Get
                Return Math.Max(mLeftCol, mFixedCols)
            End Get
            Set(value As Integer)
                mLeftCol = Math.Max(0, Math.Min(value, Cols - 1))
                Invalidate()
            End Set
        End Property

        ''' <summary>Appends a row; Item is split on tabs across the columns from column 0.</summary>
        Public Sub AddItem(Item As String)
            Dim r As GridRow = NewRow()
            Dim parts() As String = If(Item, "").Split(CChar(vbTab))
            For c As Integer = 0 To Math.Min(parts.Length, Cols) - 1
                r.Cells(c).Text = parts(c)
            Next
            mRows.Add(r)
            Invalidate()
        End Sub

        Private Function NewRow() As GridRow
            Dim r As New GridRow
            For c As Integer = 1 To Cols
                r.Cells.Add(New GridCell)
            Next
            Return r
        End Function

        Private Function CellAt(Row As Integer, Col As Integer) As GridCell
            Return mRows(Row).Cells(Col)
        End Function

        ' ---- display ----

        Private ReadOnly VBar As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}
        Private ReadOnly HBar As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False}

        ''' <summary>
        ''' Shows a scroll bar where the rows (or columns) do not fit; its range runs from the first
        ''' scrollable row to the last, and a page is the rows that fit at the end.
        ''' </summary>
        Private Sub UpdateScrollBars()
            Dim Heights As List(Of Integer) = Enumerable.Range(0, Rows).Select(Function(r) RowPixels(r)).ToList()
            Dim Widths As List(Of Integer) = mColWidth.Select(Function(w) Math.Max(w \ TwipsPerPixel, 1)).ToList()
            Dim NeedV As Boolean = Heights.Sum() > Height
            Dim NeedH As Boolean = Widths.Sum() > Width - If(NeedV, VBar.Width, 0)
            NeedV = Heights.Sum() > Height - If(NeedH, HBar.Height, 0)
            SetBar(VBar, NeedV, Heights, mFixedRows, Height - If(NeedH, HBar.Height, 0), TopRow)
            SetBar(HBar, NeedH, Widths, mFixedCols, Width - If(NeedV, VBar.Width, 0), LeftCol)
        End Sub

        Private Shared Sub SetBar(Bar As ScrollBar, Needed As Boolean, Sizes As List(Of Integer), Fixed As Integer, Room As Integer, First As Integer)
            Bar.Visible = Needed
            If Not Needed Then Return
            Room -= Sizes.Take(Fixed).Sum()
            Dim Page As Integer = 0
            Dim i As Integer = Sizes.Count - 1
            While i >= Fixed AndAlso Room >= Sizes(i)
                Room -= Sizes(i) : Page += 1 : i -= 1
            End While
            Bar.Minimum = Fixed
            Bar.Maximum = Sizes.Count - 1
            Bar.LargeChange = Math.Max(Page, 1)
            Bar.Value = Math.Max(Fixed, Math.Min(First, Sizes.Count - Bar.LargeChange))
        End Sub

        Private Function ColPixels(c As Integer) As Integer
            If ExtendLastCol AndAlso c = Cols - 1 Then Return Math.Max(mColWidth(c) \ TwipsPerPixel, Width - If(VBar.Visible, VBar.Width, 0) - OtherColsPixels(c))
            Return Math.Max(mColWidth(c) \ TwipsPerPixel, 1)
        End Function

        ''' <summary>
        ''' Each row here is as tall as the text with the most line feeds in it: lines times the
        ''' font height, plus 4 pixels. A cell with two lines therefore doubles its row. The
        ''' ComponentOne grid instead keeps each row at its set height and fits rows to their text
        ''' only when asked to autosize them.
        ''' </summary>
        Private Function RowPixels(r As Integer) As Integer
            Dim lines As Integer = 1
            For Each c As GridCell In mRows(r).Cells
                lines = Math.Max(lines, c.Text.Split(CChar(vbLf)).Length)
            Next
            Return lines * Font.Height + 4
        End Function

        ''' <summary>Rows (or columns) in display order: the fixed ones, then the scrolled ones.</summary>
        Private Function Shown(Count As Integer, Fixed As Integer, First As Integer) As List(Of Integer)
            Dim l As New List(Of Integer)
            For i As Integer = 0 To Fixed - 1
                l.Add(i)
            Next
            For i As Integer = Math.Max(First, Fixed) To Count - 1
                l.Add(i)
            Next
            Return l
        End Function

        Private Shared Function Flags(a As Object) As TextFormatFlags
            Dim f As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
            If a Is Nothing Then Return f Or TextFormatFlags.Left Or TextFormatFlags.VerticalCenter
            Select Case CType(a, TextAlignEnum)
                Case TextAlignEnum.LeftCenter : f = f Or TextFormatFlags.Left Or TextFormatFlags.VerticalCenter
                Case TextAlignEnum.LeftBottom : f = f Or TextFormatFlags.Left Or TextFormatFlags.Bottom
                Case TextAlignEnum.CenterTop : f = f Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.Top
                Case TextAlignEnum.CenterBottom : f = f Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.Bottom
                Case TextAlignEnum.RightBottom : f = f Or TextFormatFlags.Right Or TextFormatFlags.Bottom
            End Select
            Return f
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            UpdateScrollBars()
            Dim y As Integer = 0
            For Each r As Integer In Shown(Rows, mFixedRows, mTopRow)
                Dim h As Integer = RowPixels(r)
                Dim x As Integer = 0
                For Each c As Integer In Shown(Cols, mFixedCols, mLeftCol)
                    Dim w As Integer = ColPixels(c)
                    Dim rc As New Rectangle(x, y, w, h)
                    Dim cell As GridCell = CellAt(r, c)
                    Dim fixedCell As Boolean = r < mFixedRows OrElse c < mFixedCols
                    Dim selected As Boolean = Not fixedCell AndAlso HighLight <> C1.Win.C1FlexGrid.HighLightEnum.Never AndAlso
                        r >= Math.Min(mRow, mRowSel) AndAlso r <= Math.Max(mRow, mRowSel) AndAlso
                        c >= Math.Min(mCol, mColSel) AndAlso c <= Math.Max(mCol, mColSel)
                    Dim back As Color = If(fixedCell, SystemColors.Control, If(selected, SystemColors.Highlight, BackColor))
                    Dim fore As Color = If(selected, SystemColors.HighlightText, ForeColor)
                    Using b As New SolidBrush(back)
                        e.Graphics.FillRectangle(b, rc)
                    End Using
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, rc)
                    Dim textRc As Rectangle = Rectangle.Inflate(rc, -2, -2)
                    If cell.Checked <> CellCheckedSettings.flexNoCheckbox Then
                        Dim s As Integer = Math.Min(13, Math.Min(w, h) - 2)
                        If s > 2 Then
                            ControlPaint.DrawCheckBox(e.Graphics, x + 1, y + (h - s) \ 2, s, s,
                                If(cell.Checked = CellCheckedSettings.flexChecked, ButtonState.Checked, ButtonState.Normal))
                        End If
                        textRc = New Rectangle(textRc.X + s + 2, textRc.Y, Math.Max(textRc.Width - s - 2, 0), textRc.Height)
                    End If
                    TextRenderer.DrawText(e.Graphics, cell.Text, Font, textRc, fore, Flags(If(cell.Alignment, mColAlign(c))))
                    x += w
                    If x > Width Then Exit For
                Next
                y += h
                If y > Height Then Exit For
            Next
        End Sub

        ''' <summary>A click makes the cell under the mouse current and flips its check box if it has one.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            ' This stub handles only the press. Dragging does not extend the selection and no key
            ' moves the cursor, whereas the ComponentOne grid extends the selection as the mouse
            ' is dragged and moves the cursor with the arrow keys.
            MyBase.OnMouseDown(e)
            Dim y As Integer = 0
            For Each r As Integer In Shown(Rows, mFixedRows, mTopRow)
                Dim h As Integer = RowPixels(r)
                If e.Y < y + h Then
                    Dim x As Integer = 0
                    For Each c As Integer In Shown(Cols, mFixedCols, mLeftCol)
                        x += ColPixels(c)
                        If e.X < x Then
                            If r < mFixedRows OrElse c < mFixedCols Then Return
                            Row = r
                            Col = c
                            Dim cell As GridCell = CellAt(r, c)
                            ' Even when Editable allows changes, this stub has no text editor, so
                            ' a click can only flip a check box. In the ComponentOne grid an
                            ' editable cell also takes typed text.
                            If Editable = EditableSettings.flexEDNone Then Return
                            If cell.Checked = CellCheckedSettings.flexChecked Then
                                cell.Checked = CellCheckedSettings.flexUnchecked
                            ElseIf cell.Checked = CellCheckedSettings.flexUnchecked Then
                                cell.Checked = CellCheckedSettings.flexChecked
                            End If
                            Return
                        End If
                    Next
                    Return
                End If
                y += h
            Next
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            TopRow = Math.Max(mFixedRows, TopRow - Math.Sign(e.Delta) * 3)
        End Sub

    End Class

End Namespace
