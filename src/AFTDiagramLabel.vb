Imports Northwoods.Go

''' <summary>
''' A text label on the workspace diagram: its text at (Left, Top) in TextColor and Font, and a
''' short symbol text (SCLabelText, e.g. the closed or fitting symbol) drawn after it in SCLabelColor.
''' Width and Height are those of the text in the font.
''' </summary>
Friend Class AFTDiagramLabel
    Inherits GoObject

    Private mText As String = ""

    Friend Property Left As Single
    Friend Property Top As Single
    Friend Property TextColor As Color = Color.Black
    Friend Property Font As Font = Control.DefaultFont
    Friend Property SCLabelText As String = ""
    Friend Property SCLabelColor As Color = Color.Black
    ''' <summary>What the label belongs to (on the Visual Report: minus the pipe index, or the junction index).</summary>
    Friend Property Tag As Object

    Friend Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            mText = If(value, "")
            InvalidateViews()
        End Set
    End Property

    Friend ReadOnly Property Width As Single
        Get
            Return TextRenderer.MeasureText(mText, Font).Width
        End Get
    End Property

    Friend ReadOnly Property Height As Single
        Get
            Return TextRenderer.MeasureText(mText, Font).Height
        End Get
    End Property

    Public Overrides Property Bounds As RectangleF
        Get
            Return New RectangleF(Left, Top, Width, Height)
        End Get
        Set(value As RectangleF)
            Left = value.X
            Top = value.Y
            InvalidateViews()
        End Set
    End Property

    Public Overrides Sub Paint(g As System.Drawing.Graphics)
        ' DrawString, unlike TextRenderer, follows the view's zoom and scroll.
        Using TextBrush As New SolidBrush(TextColor)
            g.DrawString(mText, Font, TextBrush, Left, Top)
        End Using
        If Not String.IsNullOrEmpty(SCLabelText) Then
            Using SymbolBrush As New SolidBrush(SCLabelColor)
                g.DrawString(SCLabelText, Font, SymbolBrush, Left + Width, Top)
            End Using
        End If
    End Sub

End Class
