' Stand-in for DevExpress XtraEditors' SvgImageBox (the DevExpress library is not served here):
' a plain control that paints its area in its item fill colour, with the members the program calls.
Namespace DevExpress.XtraEditors

    ''' <summary>Colours of an SvgImageBox's items in one state.</summary>
    Public Class SvgImageItemAppearance
        Public Property FillColor As Color = Color.Empty
    End Class

    ''' <summary>Item colours of an SvgImageBox by state.</summary>
    Public Class SvgImageBoxItemAppearances
        Public ReadOnly Property Normal As New SvgImageItemAppearance
    End Class

    ''' <summary>A box showing an image; with none, its area is painted in the normal fill colour (or its back colour).</summary>
    Public Class SvgImageBox
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public ReadOnly Property ItemAppearance As New SvgImageBoxItemAppearances

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim Fill As Color = If(ItemAppearance.Normal.FillColor.IsEmpty, BackColor, ItemAppearance.Normal.FillColor)
            Using b As New SolidBrush(Fill)
                e.Graphics.FillRectangle(b, ClientRectangle)
            End Using
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub

    End Class

End Namespace
