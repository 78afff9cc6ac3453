Imports Northwoods.Go

''' <summary>
''' The Visual Report's diagram: a view that keeps some of the drawing in sight when scrolled and
''' remembers where the mouse last went down (in document units).
''' </summary>
Friend Class RENVEVIADiagram
    Inherits GoView

    Friend LastMouseDownDoc As PointF

    ''' <summary>Scrolls back so that at least 20 units of the drawing stay in the view.</summary>
    Friend Sub AFTCheckBounds()
        Dim All As RectangleF = Document.Bounds
        If All.IsEmpty Then Exit Sub
        Dim ViewWidth As Single = Width / DocScale, ViewHeight As Single = Height / DocScale
        DocPosition = New PointF(Math.Max(All.Left - ViewWidth + 20, Math.Min(DocPosition.X, All.Right - 20)),
                                 Math.Max(All.Top - ViewHeight + 20, Math.Min(DocPosition.Y, All.Bottom - 20)))
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        LastMouseDownDoc = ConvertViewToDoc(e.Location)
        MyBase.OnMouseDown(e)
    End Sub

End Class

''' <summary>The pan tool: dragging with the left button moves the drawing.</summary>
Friend Class AFTPan
    Implements IGoTool

    Private ReadOnly View As GoView
    Private Last As Point
    Private Dragging As Boolean

    Friend Sub New(ByVal Diagram As GoView)
        View = Diagram
    End Sub

    Public Sub Start() Implements IGoTool.Start
        View.Cursor = Cursors.Hand
    End Sub

    Public Sub [Stop]() Implements IGoTool.Stop
        View.Cursor = Cursors.Default
    End Sub

    Public Sub DoMouseDown(e As MouseEventArgs) Implements IGoTool.DoMouseDown
        Dragging = e.Button = MouseButtons.Left
        Last = e.Location
    End Sub

    Public Sub DoMouseMove(e As MouseEventArgs) Implements IGoTool.DoMouseMove
        If Not Dragging Then Exit Sub
        View.DocPosition = New PointF(View.DocPosition.X - (e.X - Last.X) / View.DocScale, View.DocPosition.Y - (e.Y - Last.Y) / View.DocScale)
        Last = e.Location
    End Sub

    Public Sub DoMouseUp(e As MouseEventArgs) Implements IGoTool.DoMouseUp
        Dragging = False
    End Sub
End Class

''' <summary>
''' The Visual Report's colour legend: the parameter and its units over a bar of the colour scale,
''' with the scale's low and high ends.
''' </summary>
Friend Class GoAFTLegend
    Inherits GoObject

    Friend Colors() As Color
    Friend Title As String = ""
    Friend ScaleMin, ScaleMax As Single

    Public Overrides Sub Paint(g As System.Drawing.Graphics)
        Dim Box As RectangleF = Bounds
        g.FillRectangle(Brushes.White, Box)
        g.DrawRectangle(Pens.Black, Box.X, Box.Y, Box.Width, Box.Height)
        g.DrawString(Title, Control.DefaultFont, Brushes.Black, Box.X + 4, Box.Y + 2)
        Dim Bar As New RectangleF(Box.X + 4, Box.Y + 20, Box.Width - 8, 12)
        For i As Integer = 0 To CInt(Bar.Width) - 1
            Using Pen As New Pen(Graphics.SelectColorFromSpectrum(Colors, ScaleMin + (ScaleMax - ScaleMin) * i / Bar.Width, ScaleMin, ScaleMax))
                g.DrawLine(Pen, Bar.X + i, Bar.Y, Bar.X + i, Bar.Bottom)
            End Using
        Next
        g.DrawString(ScaleMin.ToString("G5"), Control.DefaultFont, Brushes.Black, Bar.X, Bar.Bottom + 2)
        Dim High As String = ScaleMax.ToString("G5")
        g.DrawString(High, Control.DefaultFont, Brushes.Black, Bar.Right - g.MeasureString(High, Control.DefaultFont).Width, Bar.Bottom + 2)
    End Sub
End Class
