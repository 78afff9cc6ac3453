' Stand-in for the Northwoods Go diagram library: a document of objects in layers, shown by a
' view control; strokes that keep their points, images, ports and link ends. Only the members
' the program calls (and what those need).
Imports System.Collections
Imports System.Linq

Namespace Northwoods.Go

    Public Enum GoPickInRectangleStyle
        ''' <summary>Only objects whose Selectable is set, touching the rectangle.</summary>
        SelectableOnly = 4
    End Enum

    ''' <summary>The ends of a link: the port it leaves and the port it enters.</summary>
    Public Interface IGoLink
        Property FromPort As GoPort
        Property ToPort As GoPort
    End Interface

    Public Class GoObject
        Private mBounds As RectangleF

        Public Property Movable As Boolean = True
        Public Property Resizable As Boolean = True
        Public Property Selectable As Boolean = True

        ''' <summary>The layer holding the object (Nothing when it is in no document).</summary>
        Public Property Layer As GoLayer

        ''' <summary>The object this one is a part of (Nothing for a top-level object).</summary>
        Public Property Parent As GoObject

        Public Overridable Property Bounds As RectangleF
            Get
                Return mBounds
            End Get
            Set(value As RectangleF)
                mBounds = value
                InvalidateViews()
            End Set
        End Property

        Public ReadOnly Property Center As PointF
            Get
                Dim b As RectangleF = Bounds
                Return New PointF(b.X + b.Width / 2, b.Y + b.Height / 2)
            End Get
        End Property

        ''' <summary>Asks every view of the object's document to redraw.</summary>
        Public Sub InvalidateViews()
            Dim top As GoObject = Me
            While top.Parent IsNot Nothing
                top = top.Parent
            End While
            If top.Layer Is Nothing Then Return
            For Each v As GoView In top.Layer.Document.Views
                v.Invalidate()
            Next
        End Sub

        Public Overridable Sub Paint(g As System.Drawing.Graphics)
        End Sub
    End Class

    ''' <summary>A polyline; its points are numbered from 0.</summary>
    Public Class GoStroke
        Inherits GoObject

        Private ReadOnly mPoints As New List(Of PointF)

        Public Property PenColor As Color = Color.Black

        Public ReadOnly Property PointsCount As Integer
            Get
                Return mPoints.Count
            End Get
        End Property

        ''' <summary>Adds a point at the end and returns its index.</summary>
        Public Function AddPoint(p As PointF) As Integer
            mPoints.Add(p)
            InvalidateViews()
            Return mPoints.Count - 1
        End Function

        Public Function AddPoint(x As Single, y As Single) As Integer
            Return AddPoint(New PointF(x, y))
        End Function

        Public Function GetPoint(i As Integer) As PointF
            Return mPoints(i)
        End Function

        Public Sub SetPoint(i As Integer, p As PointF)
            mPoints(i) = p
            InvalidateViews()
        End Sub

        Public Sub ClearPoints()
            mPoints.Clear()
            InvalidateViews()
        End Sub

        ''' <summary>The box around the points; setting it moves the points with the box.</summary>
        Public Overrides Property Bounds As RectangleF
            Get
                If mPoints.Count = 0 Then Return RectangleF.Empty
                Dim x0 As Single = mPoints.Min(Function(p) p.X), y0 As Single = mPoints.Min(Function(p) p.Y)
                Return RectangleF.FromLTRB(x0, y0, mPoints.Max(Function(p) p.X), mPoints.Max(Function(p) p.Y))
            End Get
            Set(value As RectangleF)
                Dim old As RectangleF = Bounds
                For i As Integer = 0 To mPoints.Count - 1
                    mPoints(i) = New PointF(mPoints(i).X + value.X - old.X, mPoints(i).Y + value.Y - old.Y)
                Next
                InvalidateViews()
            End Set
        End Property

        Public Overrides Sub Paint(g As System.Drawing.Graphics)
            If mPoints.Count < 2 Then Return
            Using pen As New Pen(PenColor)
                g.DrawLines(pen, mPoints.ToArray)
            End Using
        End Sub
    End Class

    Public Class GoImage
        Inherits GoObject

        Private mImage As Image

        Public Property Image As Image
            Get
                Return mImage
            End Get
            Set(value As Image)
                mImage = value
                InvalidateViews()
            End Set
        End Property

        Public Overrides Sub Paint(g As System.Drawing.Graphics)
            If mImage IsNot Nothing Then g.DrawImage(mImage, Bounds)
        End Sub
    End Class

    ''' <summary>A place links attach to.</summary>
    Public Class GoPort
        Inherits GoObject

        ''' <summary>Attaches a link coming into this port: the port becomes the link's ToPort.</summary>
        Public Sub AddSourceLink(link As IGoLink)
            link.ToPort = Me
        End Sub

        ''' <summary>Attaches a link going out of this port: the port becomes the link's FromPort.</summary>
        Public Sub AddDestinationLink(link As IGoLink)
            link.FromPort = Me
        End Sub
    End Class

    ''' <summary>Walks a collection's objects (a copy taken when the walk starts).</summary>
    Public Class GoCollectionEnumerator
        Implements IEnumerator(Of GoObject)

        Private ReadOnly mItems As IEnumerator(Of GoObject)

        Friend Sub New(items As List(Of GoObject))
            mItems = items.ToList.GetEnumerator
        End Sub

        Public ReadOnly Property Current As GoObject Implements IEnumerator(Of GoObject).Current
            Get
                Return mItems.Current
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return mItems.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return mItems.MoveNext
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            mItems.Reset()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mItems.Dispose()
        End Sub
    End Class

    Public Class GoCollection
        Implements IEnumerable(Of GoObject)

        Protected ReadOnly Items As New List(Of GoObject)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Overridable Function Add(obj As GoObject) As GoObject
            If Not Items.Contains(obj) Then Items.Add(obj)
            Return obj
        End Function

        Public Function GetEnumerator() As GoCollectionEnumerator
            Return New GoCollectionEnumerator(Items)
        End Function

        Private Function GetEnumerator0() As IEnumerator(Of GoObject) Implements IEnumerable(Of GoObject).GetEnumerator
            Return GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The objects selected in a view.</summary>
    Public Class GoSelection
        Inherits GoCollection

        Private ReadOnly mView As GoView

        Public Sub New(view As GoView)
            mView = view
        End Sub

        ''' <summary>Selects the object; the view then raises ObjectGotSelection.</summary>
        Public Overrides Function Add(obj As GoObject) As GoObject
            If Items.Contains(obj) Then Return obj
            MyBase.Add(obj)
            mView.Invalidate()
            mView.RaiseObjectGotSelection(obj)
            Return obj
        End Function

        Public Sub Remove(obj As GoObject)
            If Items.Remove(obj) Then mView.Invalidate()
        End Sub

        Public Sub Clear()
            Items.Clear()
            mView.Invalidate()
        End Sub

        ''' <summary>The first object selected; Nothing when none is.</summary>
        Public ReadOnly Property First As GoObject
            Get
                Return If(Items.Count = 0, Nothing, Items(0))
            End Get
        End Property
    End Class

    Public Class GoSelectionEventArgs
        Inherits EventArgs

        Public ReadOnly Property GoObject As GoObject

        Public Sub New(obj As GoObject)
            GoObject = obj
        End Sub
    End Class

    ''' <summary>Text drawn at its bounds' top left.</summary>
    Public Class GoText
        Inherits GoObject

        Public Property Text As String = ""

        Public Overrides Sub Paint(g As System.Drawing.Graphics)
            g.DrawString(Text, Control.DefaultFont, Brushes.Black, Bounds.Location)
        End Sub
    End Class

    ''' <summary>What a view does with the mouse: the view hands it every press, move and release.</summary>
    Public Interface IGoTool
        Sub Start()
        Sub [Stop]()
        Sub DoMouseDown(e As MouseEventArgs)
        Sub DoMouseMove(e As MouseEventArgs)
        Sub DoMouseUp(e As MouseEventArgs)
    End Interface

    ''' <summary>A view's default tool: a left press selects the front-most selectable object under it, or clears the selection.</summary>
    Public Class GoToolSelecting
        Implements IGoTool

        Private ReadOnly mView As GoView

        Public Sub New(view As GoView)
            mView = view
        End Sub

        Public Sub Start() Implements IGoTool.Start
        End Sub

        Public Sub [Stop]() Implements IGoTool.Stop
        End Sub

        Public Sub DoMouseDown(e As MouseEventArgs) Implements IGoTool.DoMouseDown
            If e.Button <> MouseButtons.Left OrElse Not mView.AllowSelect Then Return
            Dim At As PointF = mView.ConvertViewToDoc(e.Location)
            Dim Hit As GoCollection = mView.PickObjectsInRectangle(True, False, New RectangleF(At.X - 2, At.Y - 2, 4, 4), GoPickInRectangleStyle.SelectableOnly, Nothing, 1)
            mView.Selection.Clear()
            For Each Obj As GoObject In Hit
                mView.Selection.Add(Obj)
            Next
        End Sub

        Public Sub DoMouseMove(e As MouseEventArgs) Implements IGoTool.DoMouseMove
        End Sub

        Public Sub DoMouseUp(e As MouseEventArgs) Implements IGoTool.DoMouseUp
        End Sub
    End Class

    ''' <summary>An ordered list of a document's objects; the first is drawn first (backmost).</summary>
    Public Class GoLayer
        Implements IEnumerable(Of GoObject)

        Private ReadOnly mObjects As New List(Of GoObject)

        Public ReadOnly Property Document As GoDocument

        Public Sub New(document As GoDocument)
            Me.Document = document
        End Sub

        Public Sub Add(obj As GoObject)
            If obj.Layer IsNot Nothing Then obj.Layer.Remove(obj)
            mObjects.Add(obj)
            obj.Layer = Me
            obj.InvalidateViews()
        End Sub

        Public Sub Remove(obj As GoObject)
            If mObjects.Remove(obj) Then
                obj.InvalidateViews()
                obj.Layer = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Moves Obj (from whatever layer holds it) into this layer just behind Dest; with Dest
        ''' Nothing it goes to the very back.
        ''' </summary>
        Public Sub MoveBefore(dest As GoObject, obj As GoObject)
            If obj.Layer IsNot Nothing Then obj.Layer.mObjects.Remove(obj)
            Dim i As Integer = If(dest Is Nothing, 0, Math.Max(mObjects.IndexOf(dest), 0))
            mObjects.Insert(i, obj)
            obj.Layer = Me
            obj.InvalidateViews()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of GoObject) Implements IEnumerable(Of GoObject).GetEnumerator
            Return mObjects.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mObjects.GetEnumerator
        End Function
    End Class

    ''' <summary>The objects of a diagram: links are kept behind the other objects.</summary>
    Public Class GoDocument
        Public ReadOnly Property LinksLayer As GoLayer
        Public ReadOnly Property DefaultLayer As GoLayer
        Friend ReadOnly Views As New List(Of GoView)

        Public Sub New()
            LinksLayer = New GoLayer(Me)
            DefaultLayer = New GoLayer(Me)
        End Sub

        ''' <summary>Back to front.</summary>
        Public ReadOnly Property Layers As GoLayer()
            Get
                Return {LinksLayer, DefaultLayer}
            End Get
        End Property

        Public Sub Add(obj As GoObject)
            DefaultLayer.Add(obj)
        End Sub

        ''' <summary>Takes the object out of the layer holding it (nothing happens for Nothing).</summary>
        Public Sub Remove(obj As GoObject)
            If obj IsNot Nothing AndAlso obj.Layer IsNot Nothing Then obj.Layer.Remove(obj)
        End Sub

        ''' <summary>The box around all the objects.</summary>
        Public ReadOnly Property Bounds As RectangleF
            Get
                Dim All As RectangleF = RectangleF.Empty
                For Each Lay As GoLayer In Layers
                    For Each Obj As GoObject In Lay
                        All = If(All.IsEmpty, Obj.Bounds, RectangleF.Union(All, Obj.Bounds))
                    Next
                Next
                Return All
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A control that shows a document: a document point P is drawn at (P - DocPosition) * DocScale.
    ''' The mouse goes to Tool.
    ''' </summary>
    Public Class GoView
        Inherits Control

        Private mDocument As GoDocument
        Private mDocScale As Single = 1
        Private mDocPosition As PointF
        Private mTool As IGoTool

        Public ReadOnly Property Selection As GoSelection
        Public Property DefaultTool As IGoTool
        Public Property AllowSelect As Boolean = True
        Public Event ObjectGotSelection As EventHandler(Of GoSelectionEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            Selection = New GoSelection(Me)
            Document = New GoDocument
            DefaultTool = New GoToolSelecting(Me)
            mTool = DefaultTool
        End Sub

        Public Property Tool As IGoTool
            Get
                Return mTool
            End Get
            Set(value As IGoTool)
                mTool = If(value, DefaultTool)
            End Set
        End Property

        ''' <summary>Drawing scale: 1 draws a document unit as one pixel.</summary>
        Public Property DocScale As Single
            Get
                Return mDocScale
            End Get
            Set(value As Single)
                If value <= 0 Then Return
                mDocScale = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The document point at the view's top left corner.</summary>
        Public Property DocPosition As PointF
            Get
                Return mDocPosition
            End Get
            Set(value As PointF)
                mDocPosition = value
                Invalidate()
            End Set
        End Property

        Public Function ConvertViewToDoc(p As Point) As PointF
            Return New PointF(p.X / mDocScale + mDocPosition.X, p.Y / mDocScale + mDocPosition.Y)
        End Function

        ''' <summary>Scrolls by lines (a tenth of the view each) across and down.</summary>
        Public Sub ScrollLine(dx As Single, dy As Single)
            DocPosition = New PointF(mDocPosition.X + dx * Width / 10 / mDocScale, mDocPosition.Y + dy * Height / 10 / mDocScale)
        End Sub

        ''' <summary>Scales and scrolls so that the whole document fills the view, with a margin.</summary>
        Public Sub RescaleToFit()
            Dim All As RectangleF = mDocument.Bounds
            If All.IsEmpty OrElse Width <= 0 OrElse Height <= 0 Then Return
            All.Inflate(20, 20)
            mDocScale = Math.Min(Width / All.Width, Height / All.Height)
            DocPosition = New PointF(All.X - (Width / mDocScale - All.Width) / 2, All.Y - (Height / mDocScale - All.Height) / 2)
        End Sub

        Friend Sub RaiseObjectGotSelection(obj As GoObject)
            RaiseEvent ObjectGotSelection(Me, New GoSelectionEventArgs(obj))
        End Sub

        ''' <summary>A press takes the keyboard to the view, then goes to the tool.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
            mTool.DoMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            mTool.DoMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            mTool.DoMouseUp(e)
        End Sub

        Public Property Document As GoDocument
            Get
                Return mDocument
            End Get
            Set(value As GoDocument)
                If mDocument IsNot Nothing Then mDocument.Views.Remove(Me)
                mDocument = value
                mDocument.Views.Add(Me)
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The document objects whose bounds touch Rect, front-most first, at most Max of them,
        ''' added to Coll (a new collection when Nothing). The view holds no objects of its own,
        ''' so only the document is searched, when Doc is set.
        ''' </summary>
        Public Function PickObjectsInRectangle(doc As Boolean, view As Boolean, rect As RectangleF, style As GoPickInRectangleStyle, coll As GoCollection, max As Integer) As GoCollection
            If coll Is Nothing Then coll = New GoCollection
            If Not doc Then Return coll
            For Each lay As GoLayer In mDocument.Layers.Reverse
                For Each obj As GoObject In lay.Reverse
                    If coll.Count >= max Then Return coll
                    If style = GoPickInRectangleStyle.SelectableOnly AndAlso Not obj.Selectable Then Continue For
                    If obj.Bounds.IntersectsWith(rect) OrElse rect.Contains(obj.Bounds) Then coll.Add(obj)
                Next
            Next
            Return coll
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.ScaleTransform(mDocScale, mDocScale)
            e.Graphics.TranslateTransform(-mDocPosition.X, -mDocPosition.Y)
            For Each lay As GoLayer In mDocument.Layers
                For Each obj As GoObject In lay
                    obj.Paint(e.Graphics)
                    If Selection.Contains(obj) Then e.Graphics.DrawRectangle(Pens.Blue, Rectangle.Round(obj.Bounds))
                Next
            Next
        End Sub
    End Class

End Namespace
