Imports Northwoods.Go

''' <summary>A junction on the workspace diagram: its icon (Image), whose bounds are the junction's.</summary>
Friend Class AFTView_Junction
    Inherits GoObject

    ''' <summary>The junction shown.</summary>
    Friend AFTJunction As JunctionCommon

    Friend ReadOnly Property Image As New GoImage With {.Parent = Me}

    Public Overrides Property Bounds As RectangleF
        Get
            Return Image.Bounds
        End Get
        Set(value As RectangleF)
            Image.Bounds = value
        End Set
    End Property

    ''' <summary>Drawn with a highlight frame (while objects are dragged).</summary>
    Friend AFTPaintSelected As Boolean

    Public Overrides Sub Paint(g As System.Drawing.Graphics)
        Image.Paint(g)
        If AFTPaintSelected Then g.DrawRectangle(Pens.Orange, Rectangle.Round(Bounds))
    End Sub

End Class
