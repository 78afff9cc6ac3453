Imports Northwoods.Go

''' <summary>
''' A pipe on the workspace diagram: the line through its points (RealLink, points numbered from
''' 0), the junction ports at its ends and its label. It works on its own, before or without
''' being put in a diagram document.
''' </summary>
Friend Class AFTView_Pipe
    Inherits GoObject
    Implements IGoLink

    Private mAFTLabel As AFTDiagramLabel

    ''' <summary>The pipe shown.</summary>
    Friend AFTPipe As Pipe_Cls

    Friend ReadOnly Property RealLink As New GoStroke With {.Parent = Me}

    Public Property FromPort As GoPort Implements IGoLink.FromPort
    Public Property ToPort As GoPort Implements IGoLink.ToPort

    ''' <summary>A link with no points whose label shows LabelText.</summary>
    Friend Sub New(ByVal LabelText As String)
        AFTLabel = New AFTDiagramLabel With {.Text = LabelText}
    End Sub

    Friend Property AFTLabel As AFTDiagramLabel
        Get
            Return mAFTLabel
        End Get
        Set(value As AFTDiagramLabel)
            mAFTLabel = value
            mAFTLabel.Parent = Me
            InvalidateViews()
        End Set
    End Property

    ''' <summary>The pipe's one label (the same object as AFTLabel), which also carries the symbol text.</summary>
    Friend ReadOnly Property Label As AFTDiagramLabel
        Get
            Return mAFTLabel
        End Get
    End Property

    ''' <summary>The box around the line's points.</summary>
    Public Overrides Property Bounds As RectangleF
        Get
            Return RealLink.Bounds
        End Get
        Set(value As RectangleF)
            RealLink.Bounds = value
        End Set
    End Property

    ''' <summary>
    ''' The Visual Report's sections of the line, keyed by result point: pairs of points, one pair
    ''' for each piece of the line the section covers (GeneratePointsForPipeColoring).
    ''' </summary>
    Friend SectionCoords As Dictionary(Of Integer, List(Of PointF))
    Friend SectionGaps As Dictionary(Of Integer, List(Of PointF))
    Friend SectionEnds As Dictionary(Of Integer, List(Of PointF))
    Friend SectionTriangles As Dictionary(Of Integer, List(Of PointF()))

    Private mColorBlend As Drawing2D.ColorBlend

    ''' <summary>
    ''' The colours along the line, one per result point (positions 0 at the first point to 1 at
    ''' the last); with none the plain line is drawn.
    ''' </summary>
    Friend Property ColorBlend As Drawing2D.ColorBlend
        Get
            Return mColorBlend
        End Get
        Set(value As Drawing2D.ColorBlend)
            mColorBlend = value
            InvalidateViews()
        End Set
    End Property

    Public Overrides Sub Paint(g As System.Drawing.Graphics)
        If mColorBlend Is Nothing Then
            RealLink.Paint(g)
        Else
            PaintColored(g)
        End If
        mAFTLabel.Paint(g)
    End Sub

    ''' <summary>
    ''' A wide line in the blend's colours: each section in its own colour when the sections are
    ''' known, else each fiftieth of the line in the colour the blend gives at its middle.
    ''' </summary>
    Private Sub PaintColored(g As System.Drawing.Graphics)
        Using Pen As New Pen(Color.Black, 5)
            If SectionCoords IsNot Nothing AndAlso SectionCoords.Count = mColorBlend.Colors.Length Then
                For Each Section As KeyValuePair(Of Integer, List(Of PointF)) In SectionCoords
                    Pen.Color = mColorBlend.Colors(Section.Key)
                    For i As Integer = 0 To Section.Value.Count - 2 Step 2
                        g.DrawLine(Pen, Section.Value(i), Section.Value(i + 1))
                    Next
                Next
                Return
            End If
            Dim Points As New List(Of PointF)
            For i As Integer = 0 To RealLink.PointsCount - 1
                Points.Add(RealLink.GetPoint(i))
            Next
            Dim Total As Single = 0
            For i As Integer = 1 To Points.Count - 1
                Total += Graphics.Distance(Points(i - 1), Points(i))
            Next
            If Total = 0 Then Return
            Const Pieces As Integer = 50
            For Piece As Integer = 0 To Pieces - 1
                Pen.Color = BlendColorAt((Piece + 0.5F) / Pieces)
                g.DrawLine(Pen, PointAlong(Points, Total * Piece / Pieces), PointAlong(Points, Total * (Piece + 1) / Pieces))
            Next
        End Using
    End Sub

    Private Shared Function PointAlong(Points As List(Of PointF), Length As Single) As PointF
        For i As Integer = 1 To Points.Count - 1
            Dim Piece As Single = Graphics.Distance(Points(i - 1), Points(i))
            If Length <= Piece OrElse i = Points.Count - 1 Then Return Graphics.GetPointOnLine(Points(i - 1), Points(i), Math.Min(Length, Piece))
            Length -= Piece
        Next
        Return Points(0)
    End Function

    ''' <summary>The blend's colour at Position (0 to 1), mixed between the two colours around it.</summary>
    Private Function BlendColorAt(Position As Single) As Color
        With mColorBlend
            For i As Integer = 1 To .Positions.Length - 1
                If Position <= .Positions(i) Then
                    Dim Width As Single = .Positions(i) - .Positions(i - 1)
                    Dim T As Single = If(Width <= 0, 1, (Position - .Positions(i - 1)) / Width)
                    Dim A As Color = .Colors(i - 1), B As Color = .Colors(i)
                    Return Color.FromArgb(CInt(A.R + (CInt(B.R) - A.R) * T), CInt(A.G + (CInt(B.G) - A.G) * T), CInt(A.B + (CInt(B.B) - A.B) * T))
                End If
            Next
            Return .Colors(.Colors.Length - 1)
        End With
    End Function

End Class
