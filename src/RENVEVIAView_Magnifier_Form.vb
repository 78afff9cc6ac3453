Imports Northwoods.Go

''' <summary>
''' The magnifier: a small window that follows the mouse over a diagram and shows the drawing
''' around it enlarged (MagnifierZoom) in a window of MagnifierSize.
''' </summary>
Friend Class RENVEVIAView_Magnifier_Form
    Inherits Form

    Friend Enum MagnifierZoomEnum
        Zoom50
        Zoom100
        Zoom200
    End Enum

    Friend Enum MagnifierSizeEnum
        Small
        Medium
        Large
    End Enum

    Friend MagnifierVisible As Boolean
    Private mZoom As MagnifierZoomEnum = MagnifierZoomEnum.Zoom100
    Private mSize As MagnifierSizeEnum = MagnifierSizeEnum.Medium
    Private ReadOnly Diagram As GoView
    ''' <summary>Shows the diagram's document at the magnifier's scale.</summary>
    Private ReadOnly Lens As New GoView With {.Dock = DockStyle.Fill, .AllowSelect = False}

    Friend Sub New(ByVal Magnified As GoView)
        Diagram = Magnified
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "Magnifier"
        Lens.Document = Magnified.Document
        Controls.Add(Lens)
        AddHandler Magnified.MouseMove, AddressOf Diagram_MouseMove
        AddHandler Magnified.Paint, Sub() Lens.Invalidate()
        ApplySize()
    End Sub

    ''' <summary>Enlargement over the diagram's own scale: 50 %, 100 % or 200 % more.</summary>
    Friend Property MagnifierZoom As MagnifierZoomEnum
        Get
            Return mZoom
        End Get
        Set(value As MagnifierZoomEnum)
            mZoom = value
            Lens.Invalidate()
        End Set
    End Property

    Friend Property MagnifierSize As MagnifierSizeEnum
        Get
            Return mSize
        End Get
        Set(value As MagnifierSizeEnum)
            mSize = value
            ApplySize()
        End Set
    End Property

    ''' <summary>The magnifier shows without taking the keyboard from the diagram's window (Esc there hides it).</summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub ApplySize()
        Dim Side As Integer = {120, 200, 300}(mSize)
        ClientSize = New Size(Side, Side)
    End Sub

    ''' <summary>Centres the lens on the document point under the mouse, beside the pointer.</summary>
    Private Sub Diagram_MouseMove(sender As Object, e As MouseEventArgs)
        If Not MagnifierVisible Then Exit Sub
        Lens.DocScale = Diagram.DocScale * {1.5F, 2.0F, 3.0F}(mZoom)
        Dim At As PointF = Diagram.ConvertViewToDoc(e.Location)
        Lens.DocPosition = New PointF(At.X - Lens.Width / 2 / Lens.DocScale, At.Y - Lens.Height / 2 / Lens.DocScale)
        Location = Diagram.PointToScreen(New Point(e.X + 20, e.Y + 20))
        If Not Visible Then Show(Diagram.FindForm)
    End Sub

End Class
