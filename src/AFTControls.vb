Imports C1.Win.C1FlexGrid.Classic

''' <summary>An entry of the program's list controls: the text shown and the value it stands for.</summary>
Friend Class AFTListItem
    Friend ReadOnly Text As String
    Friend ReadOnly Value As Integer

    Friend Sub New(ByVal Text As String, ByVal Value As Integer)
        Me.Text = Text
        Me.Value = Value
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

''' <summary>
''' List box filled by BindStart, AFTListAdd(text, value) ..., BindEnd; AFTList(i) is the entry
''' shown at position i.
''' </summary>
Friend Class AFTListBox
    Inherits ListBox

    Friend ReadOnly AFTList As New List(Of AFTListItem)

    ''' <summary>Empties the list and holds drawing until BindEnd.</summary>
    Friend Sub BindStart()
        BeginUpdate()
        Items.Clear()
        AFTList.Clear()
    End Sub

    Friend Sub AFTListAdd(ByVal Text As String, ByVal Value As Integer)
        Dim Item As New AFTListItem(Text, Value)
        AFTList.Add(Item)
        Items.Add(Item)
    End Sub

    Friend Sub BindEnd()
        EndUpdate()
    End Sub
End Class

''' <summary>
''' The list box of the program's dialogs (the bill of materials): an AFTListBox filled by
''' RENVEVIAListAdd.
''' </summary>
Friend Class RENVEVIAListBox
    Inherits AFTListBox

    Friend Property SelectedIndexLast As Integer

    Friend Sub RENVEVIAListAdd(ByVal Text As String, ByVal Value As Integer)
        AFTListAdd(Text, Value)
    End Sub
End Class

''' <summary>Checked list box filled like AFTListBox.</summary>
Friend Class AFTCheckedListBox
    Inherits CheckedListBox

    Friend ReadOnly AFTList As New List(Of AFTListItem)

    Friend Sub BindStart()
        BeginUpdate()
        Items.Clear()
        AFTList.Clear()
    End Sub

    Friend Sub AFTListAdd(ByVal Text As String, ByVal Value As Integer)
        Dim Item As New AFTListItem(Text, Value)
        AFTList.Add(Item)
        Items.Add(Item)
    End Sub

    Friend Sub BindEnd()
        EndUpdate()
    End Sub
End Class

''' <summary>Drop-down list filled like AFTListBox.</summary>
Friend Class AFTComboBox
    Inherits ComboBox

    Friend ReadOnly AFTList As New List(Of AFTListItem)

    Friend Sub New()
        DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Friend Sub BindStart()
        BeginUpdate()
        Items.Clear()
        AFTList.Clear()
    End Sub

    Friend Sub AFTListAdd(ByVal Text As String, ByVal Value As Integer)
        Dim Item As New AFTListItem(Text, Value)
        AFTList.Add(Item)
        Items.Add(Item)
    End Sub

    Friend Sub BindEnd()
        EndUpdate()
    End Sub

    ''' <summary>The value of the entry showing Text; -1 when no entry shows it.</summary>
    Friend Function AFTListGetValue(ByVal Text As String) As Integer
        For Each Item As AFTListItem In AFTList
            If Item.Text = Text Then Return Item.Value
        Next
        Return -1
    End Function

    ''' <summary>Selects the entry that stands for Value; with NoneIfMissing a value not in the list clears the selection.</summary>
    Friend Sub AFTListSetSelectedItem(ByVal Value As Integer, ByVal NoneIfMissing As Boolean)
        For i As Integer = 0 To AFTList.Count - 1
            If AFTList(i).Value = Value Then
                SelectedIndex = Items.IndexOf(AFTList(i))
                Exit Sub
            End If
        Next
        If NoneIfMissing Then SelectedIndex = -1
    End Sub
End Class

''' <summary>The program's grid (a FlexGrid).</summary>
Friend Class AFTGrid
    Inherits C1FlexGridClassic

    ''' <summary>Gives every cell of the row fresh cell data: no user data, no check box, the column's alignment.</summary>
    Friend Sub InitCellDataStructForRow(ByVal Row As Integer)
        For C As Integer = 0 To Cols - 1
            Cell(CellPropertySettings.flexcpData, Row, C) = Nothing
            Cell(CellPropertySettings.flexcpChecked, Row, C) = CellCheckedSettings.flexNoCheckbox
            Cell(CellPropertySettings.flexcpAlignment, Row, C) = Nothing
        Next
    End Sub
End Class

''' <summary>
''' Drop-down list of the units of one unit family (Units_Mod.Load_*_Units fill it); an item is
''' the unit's name.
''' </summary>
Friend Class AFTUnitComboBox
    Inherits ComboBox

    ''' <summary>Position of Units in the list; -1 when it is not there.</summary>
    Friend Function AFTListGetValue(ByVal Units As String) As Integer
        For i As Integer = 0 To Items.Count - 1
            If String.Equals(CStr(Items(i)), Units, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Selects Units (with ExactMatch only the same spelling and case); a unit not in the list leaves the selection as it was.</summary>
    Friend Sub AFTListSetSelectedItem(ByVal Units As String, ByVal ExactMatch As Boolean)
        Dim i As Integer = If(ExactMatch, Items.IndexOf(Units), AFTListGetValue(Units))
        If i > -1 Then SelectedIndex = i
    End Sub
End Class

''' <summary>
''' A group box whose heading is a check box (AFTText); its other controls are enabled only while
''' it is checked. CheckedChanged is raised when the check changes.
''' </summary>
Friend Class AFTCheckedGroupBox
    Inherits GroupBox

    Private ReadOnly HeaderCheck As New CheckBox With {.AutoSize = True, .Location = New Point(8, -1)}
    Friend Property AFTLineColor As Color = Color.LightGray

    Friend Event CheckedChanged()

    Friend Sub New()
        Controls.Add(HeaderCheck)
        AddHandler HeaderCheck.CheckedChanged, Sub()
                                                   EnableContents()
                                                   RaiseEvent CheckedChanged()
                                               End Sub
        EnableContents()
    End Sub

    Friend Property AFTText As String
        Get
            Return HeaderCheck.Text
        End Get
        Set(ByVal value As String)
            HeaderCheck.Text = value
        End Set
    End Property

    Friend Property AFTChecked As Boolean
        Get
            Return HeaderCheck.Checked
        End Get
        Set(ByVal value As Boolean)
            HeaderCheck.Checked = value
        End Set
    End Property

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If e.Control IsNot HeaderCheck Then e.Control.Enabled = HeaderCheck.Checked
    End Sub

    Private Sub EnableContents()
        For Each C As Control In Controls
            If C IsNot HeaderCheck Then C.Enabled = HeaderCheck.Checked
        Next
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim Top As Integer = HeaderCheck.Height \ 2
        Using P As New Pen(AFTLineColor)
            e.Graphics.DrawRectangle(P, 0, Top, Width - 1, Height - Top - 1)
        End Using
    End Sub
End Class

''' <summary>
''' A panel that folds up to its heading: the heading (HasHeader) is a button showing Caption and
''' the ExpandedImage or CollapsedImage; clicking it flips IsExpanded. Expanded, the panel is
''' ExpandedHeight high (or fills the rest of its container with ExpandToFillContainer), folded
''' HeaderHeight, within HeightMin and HeightMax when they are above 0. PanelExpanded or
''' PanelContracted is raised when IsExpanded changes.
''' </summary>
Friend Class AFTPanelXpand
    Inherits Panel

    Private ReadOnly HeaderButton As New Button With {.TextImageRelation = TextImageRelation.ImageBeforeText, .TextAlign = ContentAlignment.MiddleLeft,
                                                     .ImageAlign = ContentAlignment.MiddleLeft, .FlatStyle = FlatStyle.Flat}
    Private mIsExpanded As Boolean = True
    Private mHeaderHeight As Integer = 25
    Private mExpandedImage, mCollapsedImage As Image

    Friend Property BorderTop As Boolean
    Friend Property BorderBottom As Boolean
    Friend Property BorderLeft As Boolean
    Friend Property BorderRight As Boolean
    Friend Property BorderUnderHeader As Boolean
    Friend Property BorderColor As Color = SystemColors.ControlDark
    Friend Property ExpandedHeight As Integer = 100
    Friend Property ExpandToFillContainer As Boolean
    Friend Property HeightMax As Integer
    Friend Property HeightMin As Integer

    Friend Event PanelExpanded(ByVal p As AFTPanelXpand)
    Friend Event PanelContracted(ByVal p As AFTPanelXpand)

    Friend Sub New()
        HeaderButton.FlatAppearance.BorderSize = 0
        HeaderButton.Height = mHeaderHeight
        Controls.Add(HeaderButton)
        AddHandler HeaderButton.Click, Sub() IsExpanded = Not IsExpanded
        AddHandler Resize, Sub() LayoutHeader()
    End Sub

    Friend Property Caption As String
        Get
            Return HeaderButton.Text
        End Get
        Set(ByVal value As String)
            HeaderButton.Text = value
        End Set
    End Property

    Friend Property ExpandedImage As Image
        Get
            Return mExpandedImage
        End Get
        Set(ByVal value As Image)
            mExpandedImage = value
            LayoutHeader()
        End Set
    End Property

    Friend Property CollapsedImage As Image
        Get
            Return mCollapsedImage
        End Get
        Set(ByVal value As Image)
            mCollapsedImage = value
            LayoutHeader()
        End Set
    End Property

    Friend Property HasHeader As Boolean
        Get
            Return HeaderButton.Visible
        End Get
        Set(ByVal value As Boolean)
            HeaderButton.Visible = value
        End Set
    End Property

    Friend Property HeaderHeight As Integer
        Get
            Return mHeaderHeight
        End Get
        Set(ByVal value As Integer)
            mHeaderHeight = value
            LayoutHeader()
        End Set
    End Property

    ''' <summary>With it the heading button spans the panel's width; without, it is as wide as its content.</summary>
    Friend Property FillHeaderWithButton As Boolean = True

    Friend Property IsExpanded As Boolean
        Get
            Return mIsExpanded
        End Get
        Set(ByVal value As Boolean)
            Dim Changed As Boolean = value <> mIsExpanded
            mIsExpanded = value
            Dim H As Integer = If(value, If(ExpandToFillContainer AndAlso Parent IsNot Nothing, Parent.ClientSize.Height - Top, ExpandedHeight), mHeaderHeight)
            If HeightMax > 0 Then H = Math.Min(H, HeightMax)
            If HeightMin > 0 Then H = Math.Max(H, HeightMin)
            Height = H
            LayoutHeader()
            If Changed Then
                If value Then RaiseEvent PanelExpanded(Me) Else RaiseEvent PanelContracted(Me)
            End If
        End Set
    End Property

    ''' <summary>The expanded height grows with the form's scaling (a font larger than the designer's), as the panel's content does.</summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        ExpandedHeight = CInt(ExpandedHeight * factor.Height)
        MyBase.ScaleControl(factor, specified)
    End Sub

    Private Sub LayoutHeader()
        HeaderButton.Image = If(mIsExpanded, mExpandedImage, mCollapsedImage)
        HeaderButton.Bounds = New Rectangle(0, 0, If(FillHeaderWithButton, ClientSize.Width, HeaderButton.PreferredSize.Width), mHeaderHeight)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using P As New Pen(BorderColor)
            If BorderTop Then e.Graphics.DrawLine(P, 0, 0, Width - 1, 0)
            If BorderBottom Then e.Graphics.DrawLine(P, 0, Height - 1, Width - 1, Height - 1)
            If BorderLeft Then e.Graphics.DrawLine(P, 0, 0, 0, Height - 1)
            If BorderRight Then e.Graphics.DrawLine(P, Width - 1, 0, Width - 1, Height - 1)
            If BorderUnderHeader Then e.Graphics.DrawLine(P, 0, mHeaderHeight, Width - 1, mHeaderHeight)
        End Using
    End Sub
End Class
