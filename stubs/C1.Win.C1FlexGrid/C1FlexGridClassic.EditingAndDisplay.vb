' More of the ComponentOne FlexGrid stand-in: the enums and members the sectioning grid of the
' Analysis Setup uses (editing switch, clearing, cell texts by position, display settings).
Namespace C1.Win.C1FlexGrid

    Public Enum HighLightEnum
        Never = 0
        Always = 1
    End Enum

    Public Enum ShowSortPositionEnum
        None = 0
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid.Classic

    ''' <summary>Whether the user may change cells (here: flip their check boxes).</summary>
    Public Enum EditableSettings
        flexEDNone = 0
        flexEDKbdMouse = 2
    End Enum

    ''' <summary>Cell alignments of the classic API; the values are those of TextAlignEnum.</summary>
    Public Enum AlignmentSettings
        flexAlignLeftCenter = 1
    End Enum

    Partial Public Class C1FlexGridClassic
        Implements System.ComponentModel.ISupportInitialize

        Public Property Editable As EditableSettings = EditableSettings.flexEDKbdMouse
        ''' <summary>The last column stretches to the grid's right edge.</summary>
        Public Property ExtendLastCol As Boolean
        ''' <summary>With Never the selected cells are not marked.</summary>
        Public Property HighLight As C1.Win.C1FlexGrid.HighLightEnum = C1.Win.C1FlexGrid.HighLightEnum.Always
        ' Designer settings of the grid's look, outline tree and sorting, which this grid does not draw.
        Public Property ColumnInfo As String
        Public Property StyleInfo As String
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property TreeColor As Color = Color.DarkGray
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineCol As Integer = -1
        Public Property ShowSortPosition As C1.Win.C1FlexGrid.ShowSortPositionEnum

        ''' <summary>The text of the cell at Row, Col.</summary>
        Public Property TextMatrix(Row As Integer, Col As Integer) As String
            Get
                Return CStr(Cell(CellPropertySettings.flexcpText, Row, Col))
            End Get
            Set(value As String)
                Cell(CellPropertySettings.flexcpText, Row, Col) = value
            End Set
        End Property

        ''' <summary>Empties every cell's text; rows and columns stay.</summary>
        Public Sub Clear()
            For r As Integer = 0 To Rows - 1
                For c As Integer = 0 To Cols - 1
                    TextMatrix(r, c) = ""
                Next
            Next
        End Sub

        Private Function OtherColsPixels(LastCol As Integer) As Integer
            Dim w As Integer = 0
            For c As Integer = 0 To LastCol - 1
                If c < FixedCols OrElse c >= LeftCol Then w += Math.Max(ColWidth(c) \ 15, 1)
            Next
            Return w
        End Function

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub

    End Class

End Namespace
