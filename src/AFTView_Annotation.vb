Imports Northwoods.Go

''' <summary>
''' An annotation on a diagram: a text box at Location of Size, with a pointer Line from it.
''' AFTAnnotation is the annotation of the model it shows.
''' </summary>
Friend Class AFTView_Annotation
    Inherits GoObject

    Friend Text As String = ""
    Friend Location As PointF
    Friend Size As New SizeF(140, 36)
    Friend ReadOnly Line As New AFTDiagramAnnotationLine With {.parentAnnotation = Me}
    Friend AFTAnnotation As AFTAnnotation

    Public Overrides Property Bounds As RectangleF
        Get
            Return New RectangleF(Location, Size)
        End Get
        Set(value As RectangleF)
            Location = value.Location
            Size = value.Size
            InvalidateViews()
        End Set
    End Property

    Public Overrides Sub Paint(g As System.Drawing.Graphics)
        Line.Paint(g)
        g.FillRectangle(Brushes.LightYellow, Bounds)
        g.DrawRectangle(Pens.Black, Location.X, Location.Y, Size.Width, Size.Height)
        g.DrawString(Text, Control.DefaultFont, Brushes.Black, New RectangleF(Location.X + 3, Location.Y + 3, Size.Width - 6, Size.Height - 6))
    End Sub
End Class

''' <summary>An annotation's pointer: a line of two points; lockedalign keeps it joined to the box.</summary>
Friend Class AFTDiagramAnnotationLine
    Inherits GoStroke

    Friend parentAnnotation As AFTView_Annotation
    Friend Size As SizeF
    Friend lockedalign As Boolean

    Friend Sub SetPoints(ByVal Points() As PointF)
        ClearPoints()
        For Each P As PointF In Points
            AddPoint(P)
        Next
    End Sub
End Class

''' <summary>An annotation of the model: the copy of its view that is kept (GoAnnotation), and its state on the diagram.</summary>
Friend Class AFTAnnotation
    Friend ReadOnly GoAnnotation As New AFTView_Annotation
    ''' <summary>The annotation's view on the Visual Report.</summary>
    Friend View As AFTView_Annotation
    Friend LineClicked As Boolean
    Friend Selected As Boolean
End Class

''' <summary>
''' The model's annotations, numbered from 1 (0 means none). FormType 2 is the Visual Report:
''' its annotations are found, selected and moved on FORMVisual's diagram.
''' </summary>
Friend Class AnnotationManager

    Private ReadOnly Items As New List(Of AFTAnnotation) From {Nothing}

    Default Friend ReadOnly Property Item(ByVal Index As Integer) As AFTAnnotation
        Get
            Return Items(Index)
        End Get
    End Property

    Friend ReadOnly Property Count As Integer
        Get
            Return Items.Count - 1
        End Get
    End Property

    ''' <summary>Adds the annotation shown by View and returns its number.</summary>
    Friend Function AddAnnotation(ByVal View As AFTView_Annotation) As Integer
        Dim Annotation As New AFTAnnotation With {.View = View}
        View.AFTAnnotation = Annotation
        Items.Add(Annotation)
        StoreLocation(Count)
        Return Count
    End Function

    Friend Function GetAnnotationIndex(ByVal View As AFTView_Annotation) As Integer
        For i As Integer = 1 To Count
            If Items(i).View Is View Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The annotation whose box holds the point (X, Y in user units, 15 to a pixel of the window); 0 when none.</summary>
    Friend Function FindAnnotationClick(ByVal FormType As Integer, ByVal X As Single, ByVal Y As Single) As Integer
        Dim At As PointF = FORMVisual.DiagramVR.ConvertViewToDoc(New Point(CInt(Graphics.ConvertTwipsToPixelsX(X)), CInt(Graphics.ConvertTwipsToPixelsY(Y))))
        For i As Integer = Count To 1 Step -1
            If Items(i).View.Bounds.Contains(At) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>Clears every annotation's selection and line-click marks.</summary>
    Friend Sub HideHandles(ByVal FormType As Integer)
        For i As Integer = 1 To Count
            Items(i).Selected = False
            Items(i).LineClicked = False
        Next
    End Sub

    Friend Sub SelectAnnotation(ByVal FormType As Integer, ByVal Index As Integer)
        HideHandles(FormType)
        Items(Index).Selected = True
        FORMVisual.DiagramVR.Selection.Add(Items(Index).View)
    End Sub

    ''' <summary>Draws the annotations in front of everything else, in their order.</summary>
    Friend Sub SetZorders()
        For i As Integer = 1 To Count
            Dim Lay As GoLayer = Items(i).View.Layer
            If Lay IsNot Nothing Then Lay.Add(Items(i).View)
        Next
    End Sub

    Friend Sub MoveAnnotation(ByVal Index As Integer, ByVal DX As Single, ByVal DY As Single)
        With Items(Index).View
            .Location = New PointF(.Location.X + Graphics.ConvertTwipsToPixelsX(DX), .Location.Y + Graphics.ConvertTwipsToPixelsY(DY))
            .InvalidateViews()
        End With
        StoreLocation(Index)
    End Sub

    ''' <summary>Keeps the view's place, size and text in the annotation's kept copy.</summary>
    Friend Sub StoreLocation(ByVal Index As Integer)
        With Items(Index)
            .GoAnnotation.Location = .View.Location
            .GoAnnotation.Size = .View.Size
            .GoAnnotation.Text = .View.Text
        End With
    End Sub

End Class
