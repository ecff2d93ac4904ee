' Stand-in for the Microsoft Tablet PC Ink API (Microsoft.Ink), outside code that can't be had: ink strokes in plain pixels of the control they sit on.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Text

Namespace Microsoft.Ink

    Public Class DrawingAttributes
        Public Property Color As Color = Color.Black
        ' Pen width in pixels.
        Public Property Width As Single = 2
        Public Function Clone() As DrawingAttributes
            Return New DrawingAttributes With {.Color = Color, .Width = Width}
        End Function
    End Class

    Public Class Stroke
        Private ReadOnly _points As Point()
        Public Property DrawingAttributes As DrawingAttributes
        Friend Sub New(ByVal points As Point(), ByVal attributes As DrawingAttributes)
            _points = If(points, New Point() {})
            DrawingAttributes = If(attributes, New DrawingAttributes)
        End Sub
        ''' <summary>
        ''' These are pixels of the attached control in this stub, unlike Microsoft.Ink, where
        ''' stroke points are in HIMETRIC ink-space units and the Renderer converts them to pixels.
        ''' </summary>
        Public Function GetPoints() As Point()
            Return CType(_points.Clone(), Point())
        End Function
    End Class

    Public Class Strokes
        Implements IEnumerable(Of Stroke)
        Friend Owner As Ink
        Private ReadOnly _items As New List(Of Stroke)

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As Stroke
            Get
                Return _items(index)
            End Get
        End Property
        Public Sub Add(ByVal stroke As Stroke)
            _items.Add(stroke) : Changed()
        End Sub
        Public Sub Remove(ByVal stroke As Stroke)
            If _items.Remove(stroke) Then Changed()
        End Sub
        Public Sub Clear()
            _items.Clear() : Changed()
        End Sub
        Friend Sub Replace(ByVal strokes As List(Of Stroke))
            _items.Clear()
            _items.AddRange(strokes)
            Changed()
        End Sub
        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.OnInkChanged()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of Stroke) Implements IEnumerable(Of Stroke).GetEnumerator
            Return _items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Ink
        Private ReadOnly _strokes As New Strokes
        ' Raised whenever strokes are added, removed or loaded.
        Public Event InkChanged As EventHandler

        Public Sub New()
            _strokes.Owner = Me
        End Sub

        Public ReadOnly Property Strokes() As Strokes
            Get
                Return _strokes
            End Get
        End Property

        ' Makes a stroke with default drawing attributes and adds it to this ink.
        Public Function CreateStroke(ByVal points As Point()) As Stroke
            Return CreateStroke(points, New DrawingAttributes)
        End Function

        Friend Function CreateStroke(ByVal points As Point(), ByVal attributes As DrawingAttributes) As Stroke
            Dim s As New Stroke(CType(points.Clone(), Point()), attributes)
            _strokes.Add(s)
            Return s
        End Function

        Public Sub DeleteStroke(ByVal stroke As Stroke)
            _strokes.Remove(stroke)
        End Sub

        Public Sub DeleteStrokes()
            _strokes.Clear()
        End Sub

        ' UTF-8 text, one stroke a line: "#RRGGBB width;x,y x,y ...".
        Public Function Save() As Byte()
            Dim sb As New StringBuilder
            For Each s As Stroke In _strokes
                Dim c As Color = s.DrawingAttributes.Color
                sb.AppendFormat(CultureInfo.InvariantCulture, "#{0:X2}{1:X2}{2:X2} {3:0.##};", c.R, c.G, c.B, s.DrawingAttributes.Width)
                Dim first As Boolean = True
                For Each p As Point In s.GetPoints()
                    If Not first Then sb.Append(" "c)
                    sb.Append(p.X.ToString(CultureInfo.InvariantCulture)).Append(","c).Append(p.Y.ToString(CultureInfo.InvariantCulture))
                    first = False
                Next
                sb.Append(ControlChars.Lf)
            Next
            Return Encoding.UTF8.GetBytes(sb.ToString())
        End Function

        ' Replaces the strokes with those saved in data; Nothing or empty gives no strokes.
        Public Sub Load(ByVal data As Byte())
            Dim list As New List(Of Stroke)
            Dim text As String = If(data Is Nothing, "", Encoding.UTF8.GetString(data))
            For Each raw As String In text.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim line As String = raw.Trim().TrimStart(ChrW(&HFEFF))
                If line = "" Then Continue For
                Dim attributes As New DrawingAttributes
                If line.StartsWith("#") Then
                    Dim semi As Integer = line.IndexOf(";"c)
                    If semi < 0 Then Throw New FormatException("Ink stroke without ';' after its attributes: " & line)
                    Dim head As String() = line.Substring(1, semi - 1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    attributes.Color = Color.FromArgb(255, Color.FromArgb(Convert.ToInt32(head(0), 16)))
                    If head.Length > 1 Then attributes.Width = Single.Parse(head(1), CultureInfo.InvariantCulture)
                    line = line.Substring(semi + 1)
                End If
                Dim pts As New List(Of Point)
                For Each pair As String In line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    Dim xy As String() = pair.Split(","c)
                    If xy.Length <> 2 Then Throw New FormatException("Ink point is not x,y: " & pair)
                    pts.Add(New Point(CInt(Math.Round(Double.Parse(xy(0), CultureInfo.InvariantCulture))), CInt(Math.Round(Double.Parse(xy(1), CultureInfo.InvariantCulture)))))
                Next
                list.Add(New Stroke(pts.ToArray(), attributes))
            Next
            _strokes.Replace(list)
        End Sub

        Friend Sub OnInkChanged()
            RaiseEvent InkChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class Renderer
        ''' <summary>
        ''' This stub draws the stored points as pixels with no ink-space-to-pixel transform, unlike
        ''' Microsoft.Ink's Renderer, which converts through its view and object transforms.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByVal strokes As Strokes)
            If strokes Is Nothing Then Exit Sub
            For Each s As Stroke In strokes
                Draw(g, s)
            Next
        End Sub

        ' An antialiased polyline with the stroke's colour and width; a single point is a dot.
        Public Sub Draw(ByVal g As Graphics, ByVal stroke As Stroke)
            DrawPoints(g, stroke.GetPoints(), stroke.DrawingAttributes)
        End Sub

        Friend Shared Sub DrawPoints(ByVal g As Graphics, ByVal pts As Point(), ByVal attributes As DrawingAttributes)
            If pts.Length = 0 Then Exit Sub
            Dim oldMode As SmoothingMode = g.SmoothingMode
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim w As Single = Math.Max(1.0F, attributes.Width)
            If pts.Length = 1 Then
                Using b As New SolidBrush(attributes.Color)
                    g.FillEllipse(b, pts(0).X - w / 2, pts(0).Y - w / 2, w, w)
                End Using
            Else
                Using p As New Pen(attributes.Color, w)
                    p.StartCap = LineCap.Round : p.EndCap = LineCap.Round : p.LineJoin = LineJoin.Round
                    g.DrawLines(p, pts)
                End Using
            End If
            g.SmoothingMode = oldMode
        End Sub
    End Class

    ' Draws an Ink over a control and, when enabled, collects new strokes from its mouse.
    Public Class InkOverlay
        Implements IDisposable
        Private _control As Control
        Private _ink As Ink
        Private _current As List(Of Point)
        Public Property Enabled As Boolean
        Public Property Renderer As New Renderer
        Public Property DefaultDrawingAttributes As New DrawingAttributes

        Public Sub New(ByVal attachedControl As Control)
            Ink = New Ink
            Me.AttachedControl = attachedControl
        End Sub

        Public Property Ink() As Ink
            Get
                Return _ink
            End Get
            Set(ByVal value As Ink)
                If _ink IsNot Nothing Then RemoveHandler _ink.InkChanged, AddressOf InkChanged
                _ink = If(value, New Ink)
                AddHandler _ink.InkChanged, AddressOf InkChanged
                InkChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property AttachedControl() As Control
            Get
                Return _control
            End Get
            Set(ByVal value As Control)
                If _control IsNot Nothing Then
                    RemoveHandler _control.Paint, AddressOf ControlPaint
                    RemoveHandler _control.MouseDown, AddressOf ControlMouseDown
                    RemoveHandler _control.MouseMove, AddressOf ControlMouseMove
                    RemoveHandler _control.MouseUp, AddressOf ControlMouseUp
                    _control.Invalidate()
                End If
                _control = value
                _current = Nothing
                If _control IsNot Nothing Then
                    AddHandler _control.Paint, AddressOf ControlPaint
                    AddHandler _control.MouseDown, AddressOf ControlMouseDown
                    AddHandler _control.MouseMove, AddressOf ControlMouseMove
                    AddHandler _control.MouseUp, AddressOf ControlMouseUp
                    _control.Invalidate()
                End If
            End Set
        End Property

        Private Sub InkChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _control IsNot Nothing Then _control.Invalidate()
        End Sub

        Private Sub ControlPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
            Renderer.Draw(e.Graphics, _ink.Strokes)
            If _current IsNot Nothing Then Renderer.DrawPoints(e.Graphics, _current.ToArray(), DefaultDrawingAttributes)
        End Sub

        Private Sub ControlMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            ' Only the left mouse button starts a stroke in this stub; Microsoft.Ink's InkOverlay
            ' also collects ink from a tablet pen.
            If Enabled AndAlso e.Button = MouseButtons.Left Then _current = New List(Of Point) From {e.Location}
        End Sub

        Private Sub ControlMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            If _current Is Nothing OrElse _current(_current.Count - 1) = e.Location Then Exit Sub
            _current.Add(e.Location)
            _control.Invalidate()
        End Sub

        ' The finished stroke joins the ink with a copy of the default attributes.
        Private Sub ControlMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If _current Is Nothing Then Exit Sub
            If _current(_current.Count - 1) <> e.Location Then _current.Add(e.Location)
            Dim pts As Point() = _current.ToArray()
            _current = Nothing
            _ink.CreateStroke(pts, DefaultDrawingAttributes.Clone())
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            AttachedControl = Nothing
            If _ink IsNot Nothing Then RemoveHandler _ink.InkChanged, AddressOf InkChanged
        End Sub
    End Class

    ' A PictureBox whose image carries ink: the strokes are drawn over the image and, when
    ' InkEnabled, the mouse draws new ones.
    Public Class InkPicture
        Inherits PictureBox
        Private ReadOnly _overlay As InkOverlay

        Public Sub New()
            _overlay = New InkOverlay(Me) With {.Enabled = True}
        End Sub

        Public Property Ink() As Ink
            Get
                Return _overlay.Ink
            End Get
            Set(ByVal value As Ink)
                _overlay.Ink = value
            End Set
        End Property

        Public Property InkEnabled() As Boolean
            Get
                Return _overlay.Enabled
            End Get
            Set(ByVal value As Boolean)
                _overlay.Enabled = value
            End Set
        End Property

        Public Property Renderer() As Renderer
            Get
                Return _overlay.Renderer
            End Get
            Set(ByVal value As Renderer)
                _overlay.Renderer = value
            End Set
        End Property

        Public Property DefaultDrawingAttributes() As DrawingAttributes
            Get
                Return _overlay.DefaultDrawingAttributes
            End Get
            Set(ByVal value As DrawingAttributes)
                _overlay.DefaultDrawingAttributes = value
            End Set
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _overlay.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
