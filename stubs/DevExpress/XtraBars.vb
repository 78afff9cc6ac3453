' Stand-in for the DevExpress bars (XtraBars, XtraBars.Docking), tabs (XtraTab), the bar editors' repository items
' (XtraEditors.Repository) and the tool-tip controller (Utils), on plain WinForms controls: a bar
' is a ToolStrip, each bar item puts one ToolStrip item on the bar it is added to, and an edit
' item hosts the control its repository item makes. Only the members the program calls.
Imports System.ComponentModel

Namespace DevExpress.XtraBars

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)
    Public Delegate Sub ListItemClickEventHandler(sender As Object, e As ListItemClickEventArgs)

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Item As BarItem

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub
    End Class

    Public Class ListItemClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Index As Integer

        Public Sub New(index As Integer)
            Me.Index = index
        End Sub
    End Class

    Public Class BarItemImageOptions
        Private ReadOnly mOwner As BarItem
        Private mImage As Image

        Friend Sub New(owner As BarItem)
            mOwner = owner
        End Sub

        Public Property Image As Image
            Get
                Return mImage
            End Get
            Set(value As Image)
                mImage = value
                mOwner.UpdateLinks()
            End Set
        End Property
    End Class

    ''' <summary>A command of a bar; each bar it is added to shows it as one ToolStrip item.</summary>
    Public Class BarItem
        Inherits Component

        Private ReadOnly mLinks As New List(Of ToolStripItem)
        Private mCaption As String = ""
        Private mEnabled As Boolean = True

        Public ReadOnly Property ImageOptions As BarItemImageOptions
        Public Event ItemClick As ItemClickEventHandler

        Public Sub New()
            ImageOptions = New BarItemImageOptions(Me)
        End Sub

        Public Property Caption As String
            Get
                Return mCaption
            End Get
            Set(value As String)
                mCaption = value
                UpdateLinks()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(value As Boolean)
                mEnabled = value
                UpdateLinks()
            End Set
        End Property

        Public Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        ''' <summary>The ToolStrip item that shows this item on one more bar.</summary>
        Friend Function CreateLink() As ToolStripItem
            Dim Link As ToolStripItem = CreateToolStripItem()
            mLinks.Add(Link)
            UpdateLink(Link)
            Return Link
        End Function

        Protected Overridable Function CreateToolStripItem() As ToolStripItem
            Dim Button As New ToolStripButton
            AddHandler Button.Click, Sub() PerformClick()
            Return Button
        End Function

        Protected Overridable Sub UpdateLink(link As ToolStripItem)
            link.Text = mCaption
            link.Image = ImageOptions.Image
            link.Enabled = mEnabled
        End Sub

        Friend Sub UpdateLinks()
            For Each Link As ToolStripItem In mLinks
                UpdateLink(Link)
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>A button that stays down while Checked.</summary>
    Public Class BarCheckItem
        Inherits BarItem

        Private mChecked As Boolean

        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                mChecked = value
                UpdateLinks()
            End Set
        End Property

        ''' <summary>A click turns Checked over, then raises ItemClick.</summary>
        Protected Overrides Function CreateToolStripItem() As ToolStripItem
            Dim Button As New ToolStripButton
            AddHandler Button.Click, Sub()
                                         Checked = Not mChecked
                                         PerformClick()
                                     End Sub
            Return Button
        End Function

        Protected Overrides Sub UpdateLink(link As ToolStripItem)
            MyBase.UpdateLink(link)
            DirectCast(link, ToolStripButton).Checked = mChecked
        End Sub
    End Class

    ''' <summary>Text on a bar.</summary>
    Public Class BarStaticItem
        Inherits BarItem

        Protected Overrides Function CreateToolStripItem() As ToolStripItem
            Dim Label As New ToolStripLabel
            AddHandler Label.Click, Sub() PerformClick()
            Return Label
        End Function
    End Class

    ''' <summary>A drop-down button of a bar.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Protected Overrides Function CreateToolStripItem() As ToolStripItem
            ' The drop-down stays empty in this stub, since nothing can be added under the item. A
            ' DevExpress BarSubItem holds links to child items and lists them when it opens.
            Return New ToolStripDropDownButton
        End Function
    End Class

    ''' <summary>A drop-down button listing Strings; the one at ItemIndex is checked.</summary>
    Public Class BarListItem
        Inherits BarItem

        Private mItemIndex As Integer = -1

        Public ReadOnly Property Strings As New List(Of String)
        Public Event ListItemClick As ListItemClickEventHandler

        Public Property ItemIndex As Integer
            Get
                Return mItemIndex
            End Get
            Set(value As Integer)
                mItemIndex = value
                UpdateLinks()
            End Set
        End Property

        ''' <summary>The list is filled from Strings each time it opens.</summary>
        Protected Overrides Function CreateToolStripItem() As ToolStripItem
            Dim Button As New ToolStripDropDownButton
            AddHandler Button.DropDownOpening, Sub() UpdateLink(Button)
            Return Button
        End Function

        Protected Overrides Sub UpdateLink(link As ToolStripItem)
            MyBase.UpdateLink(link)
            Dim Button As ToolStripDropDownButton = DirectCast(link, ToolStripDropDownButton)
            Button.DropDownItems.Clear()
            For i As Integer = 0 To Strings.Count - 1
                Dim Index As Integer = i
                Dim Entry As New ToolStripMenuItem(Strings(i)) With {.Checked = (i = mItemIndex)}
                AddHandler Entry.Click, Sub()
                                            ItemIndex = Index
                                            RaiseEvent ListItemClick(Me, New ListItemClickEventArgs(Index))
                                        End Sub
                Button.DropDownItems.Add(Entry)
            Next
        End Sub
    End Class

    ''' <summary>An editor on a bar: Edit makes the control, EditValue is its value.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private mEditValue As Object
        Private ReadOnly mEditors As New List(Of Control)

        Public Property Edit As DevExpress.XtraEditors.Repository.RepositoryItem
        Public Property EditWidth As Integer = 100
        Public Event EditValueChanged As EventHandler

        ''' <summary>Setting a new value shows it in the editors and raises EditValueChanged.</summary>
        Public Property EditValue As Object
            Get
                Return mEditValue
            End Get
            Set(value As Object)
                If Object.Equals(value, mEditValue) Then Return
                mEditValue = value
                For Each Editor As Control In mEditors
                    Edit.ShowValue(Editor, value)
                Next
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Function CreateToolStripItem() As ToolStripItem
            Dim Editor As Control = Edit.CreateEditor(Me)
            Editor.Width = EditWidth
            mEditors.Add(Editor)
            Edit.ShowValue(Editor, mEditValue)
            If Caption = "" Then Return New ToolStripControlHost(Editor)
            Dim Row As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .BackColor = SystemColors.Control}
            Row.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Margin = New Padding(3, 6, 0, 0)})
            Row.Controls.Add(Editor)
            Return New ToolStripControlHost(Row)
        End Function

        Protected Overrides Sub UpdateLink(link As ToolStripItem)
            ' Only Enabled reaches an editor already on a bar. The caption label is built once in
            ' CreateToolStripItem, so a later Caption change does not show here, unlike
            ' DevExpress, which redraws the caption.
            link.Enabled = Enabled
        End Sub
    End Class

    ''' <summary>One bar's showing of an item.</summary>
    Public Class BarItemLink
        Public ReadOnly Property Item As BarItem
        Private ReadOnly mLink As ToolStripItem

        Friend Sub New(item As BarItem, link As ToolStripItem)
            Me.Item = item
            mLink = link
        End Sub

        Public Sub Refresh()
            mLink.Invalidate()
        End Sub
    End Class

    ''' <summary>A toolbar or status bar.</summary>
    Public Class Bar
        Inherits ToolStrip

        Public ReadOnly Property ItemLinks As New List(Of BarItemLink)

        Public Sub New()
            MyBase.New(New ToolStripItem() {})
            GripStyle = ToolStripGripStyle.Hidden
        End Sub

        Public Function AddItem(item As BarItem) As BarItemLink
            Dim Shown As ToolStripItem = item.CreateLink()
            Items.Add(Shown)
            Dim Link As New BarItemLink(item, Shown)
            ItemLinks.Add(Link)
            Return Link
        End Function
    End Class

    ''' <summary>The bar items of a window and the images they may use.</summary>
    Public Class BarManager
        Inherits Component

        Public Property Images As Object
        Public ReadOnly Property Items As New List(Of BarItem)
    End Class

    ''' <summary>The place on a window where toolbars are docked.</summary>
    Public Class StandaloneBarDockControl
        Inherits Panel

        Public Sub New()
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Docking

    Public Class DockPanel
        Inherits Panel
    End Class

    ''' <summary>The docked panels of a window; setting ActivePanel shows that panel in front.</summary>
    Public Class DockManager
        Inherits Component

        Private mActivePanel As DockPanel

        Public Property ActivePanel As DockPanel
            Get
                Return mActivePanel
            End Get
            Set(value As DockPanel)
                mActivePanel = value
                value.Visible = True
                value.BringToFront()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Delegate Sub ChangingEventHandler(sender As Object, e As ChangingEventArgs)

    ''' <summary>A value about to change; Cancel keeps the old one.</summary>
    Public Class ChangingEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object

        Public Sub New(oldValue As Object, newValue As Object)
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>The slider a RepositoryItemZoomTrackBar makes.</summary>
    Public Class TrackBarControl
        Inherits TrackBar

        Public ReadOnly Property Properties As Repository.RepositoryItemZoomTrackBar

        Public Sub New(properties As Repository.RepositoryItemZoomTrackBar)
            Me.Properties = properties
            ' The editor here is a plain WinForms TrackBar. A DevExpress zoom track bar also shows
            ' zoom-out and zoom-in buttons at its ends.
            AutoSize = False
            Height = 26
            TickStyle = TickStyle.None
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Makes and fills the editor controls of bar edit items.</summary>
    Public MustInherit Class RepositoryItem
        Inherits Component

        ''' <summary>A new editor whose changes by the user become Owner's EditValue.</summary>
        Public MustOverride Function CreateEditor(owner As DevExpress.XtraBars.BarEditItem) As Control
        Public MustOverride Sub ShowValue(editor As Control, value As Object)
    End Class

    ''' <summary>
    ''' A slider from Minimum to Maximum. A move by the user raises EditValueChanging (which may
    ''' cancel it) before it becomes the item's value; MouseDown and MouseUp come from the slider.
    ''' </summary>
    Public Class RepositoryItemZoomTrackBar
        Inherits RepositoryItem

        Private mMinimum As Integer
        Private mMaximum As Integer = 10
        Private ReadOnly mEditors As New List(Of DevExpress.XtraEditors.TrackBarControl)

        Public Property SmallChange As Integer = 1
        Public Event EditValueChanging As DevExpress.XtraEditors.Controls.ChangingEventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseUp As MouseEventHandler

        Public Property Minimum As Integer
            Get
                Return mMinimum
            End Get
            Set(value As Integer)
                mMinimum = value
                For Each Editor In mEditors
                    Editor.Minimum = Math.Min(value, Editor.Maximum)
                Next
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return mMaximum
            End Get
            Set(value As Integer)
                mMaximum = value
                For Each Editor In mEditors
                    Editor.Maximum = Math.Max(value, Editor.Minimum)
                Next
            End Set
        End Property

        Public Overrides Function CreateEditor(owner As DevExpress.XtraBars.BarEditItem) As Control
            Dim Editor As New DevExpress.XtraEditors.TrackBarControl(Me) With {.Minimum = mMinimum, .Maximum = Math.Max(mMinimum, mMaximum), .SmallChange = SmallChange}
            mEditors.Add(Editor)
            AddHandler Editor.MouseDown, Sub(s, e) RaiseEvent MouseDown(s, e)
            AddHandler Editor.MouseUp, Sub(s, e) RaiseEvent MouseUp(s, e)
            AddHandler Editor.ValueChanged,
                Sub()
                    If Object.Equals(owner.EditValue, Editor.Value) Then Return
                    Dim Args As New DevExpress.XtraEditors.Controls.ChangingEventArgs(owner.EditValue, Editor.Value)
                    RaiseEvent EditValueChanging(Editor, Args)
                    If Args.Cancel Then
                        ShowValue(Editor, owner.EditValue)
                    Else
                        owner.EditValue = Editor.Value
                    End If
                End Sub
            Return Editor
        End Function

        Public Overrides Sub ShowValue(editor As Control, value As Object)
            Dim Slider As TrackBar = DirectCast(editor, TrackBar)
            If value Is Nothing OrElse Not IsNumeric(value) Then Return
            Slider.Value = Math.Max(Slider.Minimum, Math.Min(Slider.Maximum, CInt(value)))
        End Sub
    End Class

    ''' <summary>A text box; KeyPress comes from the box before it takes the key.</summary>
    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Public Event KeyPress As KeyPressEventHandler

        Public Overrides Function CreateEditor(owner As DevExpress.XtraBars.BarEditItem) As Control
            Dim Box As New TextBox
            AddHandler Box.KeyPress, Sub(s, e) RaiseEvent KeyPress(s, e)
            ' In this stub every keystroke changes the item's EditValue and so raises
            ' EditValueChanged. In DevExpress the bar item's value changes only when the in-place
            ' editor posts its value, on Enter or when it loses focus.
            AddHandler Box.TextChanged, Sub() owner.EditValue = Box.Text
            Return Box
        End Function

        Public Overrides Sub ShowValue(editor As Control, value As Object)
            editor.Text = If(value Is Nothing, "", value.ToString)
        End Sub
    End Class

    ''' <summary>A link showing its value.</summary>
    Public Class RepositoryItemHyperLinkEdit
        Inherits RepositoryItem

        Public Overrides Function CreateEditor(owner As DevExpress.XtraBars.BarEditItem) As Control
            Dim Link As New LinkLabel With {.AutoSize = True}
            AddHandler Link.LinkClicked, Sub() owner.PerformClick()
            Return Link
        End Function

        Public Overrides Sub ShowValue(editor As Control, value As Object)
            editor.Text = If(value Is Nothing, "", value.ToString)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils

    ''' <summary>The tool tips of a window's bars (they show their own here).</summary>
    Public Class ToolTipController
        Inherits Component
    End Class

End Namespace

Namespace DevExpress.XtraTab

    Public Class XtraTabPage
        Inherits TabPage
    End Class

    ''' <summary>Tabs; SelectedTabPage is the tab shown.</summary>
    Public Class XtraTabControl
        Inherits TabControl

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
            End Set
        End Property
    End Class

End Namespace
