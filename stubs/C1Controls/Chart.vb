' Stand-in for the ComponentOne Chart control (C1.Win.C1Chart), outside code that can't be had: an XY line chart drawn with GDI+.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Linq

Namespace C1.Win.C1Chart

    Public Enum Chart2DTypeEnum
        XYPlot
    End Enum

    Public Enum AnnotationMethodEnum
        Values
        ValueLabels
    End Enum

    Public Enum SymbolShapeEnum
        None
        Dot
        Box
        Tri
        Diamond
        Star
        Cross
        Circle
        Square
    End Enum

    ' Every part of the chart knows its chart, so a change to it repaints the control.
    Public MustInherit Class ChartPart
        Friend Owner As C1Chart
        Protected Sub Changed()
            If Owner IsNot Nothing Then Owner.PartChanged()
        End Sub
    End Class

    Public Class Title
        Inherits ChartPart
        Private _text As String = ""
        Private _visible As Boolean = True
        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = If(value, "") : Changed()
            End Set
        End Property
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value : Changed()
            End Set
        End Property
    End Class

    Public Class Legend
        Inherits ChartPart
        Private _visible As Boolean
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value : Changed()
            End Set
        End Property
    End Class

    Public Class ValueLabel
        Public NumericValue As Double
        Public Text As String
    End Class

    Public Class ValueLabelsCollection
        Inherits ChartPart
        Implements IEnumerable
        Private ReadOnly _items As New List(Of ValueLabel)
        Public Function Add(ByVal value As Double, ByVal text As String) As ValueLabel
            Dim vl As New ValueLabel With {.NumericValue = value, .Text = text}
            _items.Add(vl) : Changed()
            Return vl
        End Function
        Public Sub Clear()
            _items.Clear() : Changed()
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As ValueLabel
            Get
                Return _items(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Axis
        Inherits ChartPart
        Private _text As String = ""
        Private _min, _max As Double
        Private _autoMin As Boolean = True, _autoMax As Boolean = True
        Private _anno As AnnotationMethodEnum = AnnotationMethodEnum.Values
        Private _rotation As Integer
        Public ReadOnly ValueLabels As New ValueLabelsCollection

        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = If(value, "") : Changed()
            End Set
        End Property
        ' Setting Min or Max turns the automatic end off, as in the real control.
        Public Property Min() As Double
            Get
                Return _min
            End Get
            Set(ByVal value As Double)
                _min = value : _autoMin = False : Changed()
            End Set
        End Property
        Public Property Max() As Double
            Get
                Return _max
            End Get
            Set(ByVal value As Double)
                _max = value : _autoMax = False : Changed()
            End Set
        End Property
        Public Property AutoMin() As Boolean
            Get
                Return _autoMin
            End Get
            Set(ByVal value As Boolean)
                _autoMin = value : Changed()
            End Set
        End Property
        Public Property AutoMax() As Boolean
            Get
                Return _autoMax
            End Get
            Set(ByVal value As Boolean)
                _autoMax = value : Changed()
            End Set
        End Property
        Public Property AnnoMethod() As AnnotationMethodEnum
            Get
                Return _anno
            End Get
            Set(ByVal value As AnnotationMethodEnum)
                _anno = value : Changed()
            End Set
        End Property
        ' Degrees, counter-clockwise.
        Public Property AnnotationRotation() As Integer
            Get
                Return _rotation
            End Get
            Set(ByVal value As Integer)
                _rotation = value : Changed()
            End Set
        End Property
    End Class

    Public Class Area
        Public ReadOnly AxisX As New Axis
        Public ReadOnly AxisY As New Axis
    End Class

    Public Class ChartDataArray
        Inherits ChartPart
        Private _values As Double() = New Double() {}
        ' Takes any array of numbers (dates become OLE automation dates).
        Public Sub CopyDataIn(ByVal data As Object)
            Dim list As New List(Of Double)
            If data IsNot Nothing Then
                For Each v As Object In CType(data, IEnumerable)
                    If TypeOf v Is Date Then
                        list.Add(CDate(v).ToOADate())
                    ElseIf v Is Nothing OrElse TypeOf v Is DBNull Then
                        list.Add(Double.NaN)
                    Else
                        list.Add(Convert.ToDouble(v, CultureInfo.InvariantCulture))
                    End If
                Next
            End If
            _values = list.ToArray() : Changed()
        End Sub
        Public ReadOnly Property Length() As Integer
            Get
                Return _values.Length
            End Get
        End Property
        Default Public Property Item(ByVal index As Integer) As Double
            Get
                Return _values(index)
            End Get
            Set(ByVal value As Double)
                _values(index) = value : Changed()
            End Set
        End Property
    End Class

    ' Style settings are made right after AddNewSeries, which has already asked for a repaint.
    Public Class LineStyle
        Public Property Color As Color = Color.Black
        Public Property Thickness As Integer = 1
    End Class

    Public Class SymbolStyle
        Public Property Shape As SymbolShapeEnum = SymbolShapeEnum.Box
        Public Property Color As Color = Color.Black
        Public Property Size As Integer = 5
    End Class

    Public Class ChartDataSeries
        Public Property Label As String = ""
        Public ReadOnly X As New ChartDataArray
        Public ReadOnly Y As New ChartDataArray
        Public ReadOnly LineStyle As New LineStyle
        Public ReadOnly SymbolStyle As New SymbolStyle
    End Class

    Public Class ChartDataSeriesCollection
        Inherits ChartPart
        Implements IEnumerable
        Private ReadOnly _items As New List(Of ChartDataSeries)
        Private Shared ReadOnly Palette As Color() = {Color.DarkBlue, Color.DarkRed, Color.DarkGreen, Color.DarkOrange, Color.Purple, Color.Teal, Color.Brown, Color.DeepPink, Color.Olive, Color.SteelBlue, Color.Gray, Color.Crimson}
        Private Shared ReadOnly Shapes As SymbolShapeEnum() = {SymbolShapeEnum.Box, SymbolShapeEnum.Dot, SymbolShapeEnum.Tri, SymbolShapeEnum.Diamond, SymbolShapeEnum.Star, SymbolShapeEnum.Cross, SymbolShapeEnum.Circle}

        ' A new series gets the next colour and symbol of a fixed palette.
        Public Function AddNewSeries() As ChartDataSeries
            Dim s As New ChartDataSeries
            Dim n As Integer = _items.Count
            s.LineStyle.Color = Palette(n Mod Palette.Length)
            s.SymbolStyle.Color = s.LineStyle.Color
            s.SymbolStyle.Shape = Shapes(n Mod Shapes.Length)
            s.X.Owner = Owner
            s.Y.Owner = Owner
            _items.Add(s) : Changed()
            Return s
        End Function
        Public Sub Clear()
            _items.Clear() : Changed()
        End Sub
        Public Sub RemoveAt(ByVal index As Integer)
            _items.RemoveAt(index) : Changed()
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As ChartDataSeries
            Get
                Return _items(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class ChartData
        Inherits ChartPart
        Private _hole As Object
        Public ReadOnly SeriesList As New ChartDataSeriesCollection
        ' A Y value equal to Hole is a gap: no symbol there and the line breaks.
        Public Property Hole() As Object
            Get
                Return _hole
            End Get
            Set(ByVal value As Object)
                _hole = value : Changed()
            End Set
        End Property
        Friend Function IsGap(ByVal v As Double) As Boolean
            If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Return True
            If _hole Is Nothing OrElse TypeOf _hole Is DBNull Then Return False
            Return v = Convert.ToDouble(_hole, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class ChartGroup
        Public ChartType As Chart2DTypeEnum = Chart2DTypeEnum.XYPlot
        Public ReadOnly ChartData As New ChartData
    End Class

    Public Class ChartGroups
        Public ReadOnly Group0 As New ChartGroup
        Public ReadOnly Group1 As New ChartGroup
        Default Public ReadOnly Property Item(ByVal index As Integer) As ChartGroup
            Get
                Return If(index = 0, Group0, Group1)
            End Get
        End Property
    End Class

    Public Class C1Chart
        Inherits Control
        Implements ISupportInitialize

        Private _propBag As String = ""
        Private _initializing As Boolean
        Public ReadOnly Header As New Title
        Public ReadOnly Legend As New Legend
        Public ReadOnly ChartArea As New Area
        Public ReadOnly ChartGroups As New ChartGroups

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            Dim parts As New List(Of ChartPart) From {Header, Legend}
            For Each a As Axis In New Axis() {ChartArea.AxisX, ChartArea.AxisY}
                parts.Add(a) : parts.Add(a.ValueLabels)
            Next
            For Each grp As ChartGroup In New ChartGroup() {ChartGroups.Group0, ChartGroups.Group1}
                parts.Add(grp.ChartData) : parts.Add(grp.ChartData.SeriesList)
            Next
            For Each p As ChartPart In parts
                p.Owner = Me
            Next
        End Sub

        ' The designer's settings string is kept as it is; the settings themselves are made in code.
        <DefaultValue("")>
        Public Property PropBag() As String
            Get
                Return _propBag
            End Get
            Set(ByVal value As String)
                _propBag = If(value, "")
            End Set
        End Property

        ' Back to an empty chart: no series, no value labels, no header text, automatic axes.
        Public Sub Reset()
            Dim wasInitializing As Boolean = _initializing
            _initializing = True
            Header.Text = ""
            For Each a As Axis In New Axis() {ChartArea.AxisX, ChartArea.AxisY}
                a.ValueLabels.Clear()
                a.AutoMin = True
                a.AutoMax = True
            Next
            ChartGroups.Group0.ChartData.SeriesList.Clear()
            ChartGroups.Group1.ChartData.SeriesList.Clear()
            _initializing = wasInitializing
            PartChanged()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Invalidate()
        End Sub

        Friend Sub PartChanged()
            If Not _initializing Then Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            DrawChart(e.Graphics, ClientRectangle)
            MyBase.OnPaint(e)
        End Sub

        ' An image of the chart as it shows, scaled to sz pixels (fonts grow with it).
        Public Function GetImage(ByVal sz As Size) As Image
            Dim bmp As New Bitmap(Math.Max(1, sz.Width), Math.Max(1, sz.Height))
            Using g As Graphics = Graphics.FromImage(bmp)
                g.ScaleTransform(bmp.Width / CSng(Math.Max(1, Width)), bmp.Height / CSng(Math.Max(1, Height)))
                DrawChart(g, New Rectangle(0, 0, Width, Height))
            End Using
            Return bmp
        End Function

        ' Draws the whole chart into bounds (the screen and GetImage both use it).
        Private Sub DrawChart(ByVal g As Graphics, ByVal bounds As Rectangle)
            Dim oldSmoothing As SmoothingMode = g.SmoothingMode
            Dim oldClip As Region = g.Clip
            g.SetClip(bounds)
            Using back As New SolidBrush(BackColor)
                g.FillRectangle(back, bounds)
            End Using
            Dim fore As Color = If(ForeColor.IsEmpty, Color.Black, ForeColor)
            Dim series As New List(Of ChartDataSeries)
            ' Only Group0's series are drawn here. In ComponentOne's C1Chart, Group1 is plotted as
            ' well, against a second Y axis; this stub has no such axis and never draws Group1.
            Dim data As ChartData = ChartGroups.Group0.ChartData
            For Each s As ChartDataSeries In data.SeriesList
                series.Add(s)
            Next
            Dim area As RectangleF = RectangleF.Inflate(bounds, -6, -6)
            Using textBrush As New SolidBrush(fore), gridPen As New Pen(Color.Gainsboro), axisPen As New Pen(fore), headerFont As New Font(Font.FontFamily, Font.Size * 1.2F, FontStyle.Bold)
                ' Header on top.
                If Header.Visible AndAlso Header.Text <> "" Then
                    Dim hs As SizeF = g.MeasureString(Header.Text, headerFont, CInt(area.Width))
                    g.DrawString(Header.Text, headerFont, textBrush, New RectangleF(area.X, area.Y, area.Width, hs.Height), Centered(StringAlignment.Near))
                    area.Y += hs.Height + 4 : area.Height -= hs.Height + 4
                End If
                ' Legend box on the right.
                Dim lineH As Single = Font.GetHeight(g)
                Dim legendW As Single = 0
                If Legend.Visible AndAlso series.Count > 0 Then
                    For Each s As ChartDataSeries In series
                        legendW = Math.Max(legendW, g.MeasureString(If(s.Label, ""), Font).Width)
                    Next
                    legendW += 40
                    Dim box As New RectangleF(area.Right - legendW, area.Y + (area.Height - lineH * series.Count - 8) / 2, legendW, lineH * series.Count + 8)
                    g.DrawRectangle(axisPen, box.X, box.Y, box.Width, box.Height)
                    For i As Integer = 0 To series.Count - 1
                        Dim s As ChartDataSeries = series(i)
                        Dim cy As Single = box.Y + 4 + lineH * i + lineH / 2
                        Using p As New Pen(s.LineStyle.Color, Math.Max(1, s.LineStyle.Thickness))
                            g.DrawLine(p, box.X + 4, cy, box.X + 28, cy)
                        End Using
                        DrawSymbol(g, s.SymbolStyle, New PointF(box.X + 16, cy))
                        g.DrawString(If(s.Label, ""), Font, textBrush, box.X + 34, cy - lineH / 2)
                    Next
                    area.Width -= legendW + 8
                End If
                ' Axis titles.
                Dim ax As Axis = ChartArea.AxisX, ay As Axis = ChartArea.AxisY
                If ay.Text <> "" Then
                    Dim st As GraphicsState = g.Save()
                    g.TranslateTransform(area.X, area.Y + area.Height / 2)
                    g.RotateTransform(-90)
                    g.DrawString(ay.Text, Font, textBrush, 0, 0, Centered(StringAlignment.Near))
                    g.Restore(st)
                    area.X += lineH + 2 : area.Width -= lineH + 2
                End If
                If ax.Text <> "" Then
                    g.DrawString(ax.Text, Font, textBrush, New RectangleF(area.X, area.Bottom - lineH, area.Width, lineH), Centered(StringAlignment.Near))
                    area.Height -= lineH + 2
                End If
                ' Ranges from the data, widened to round steps where automatic.
                Dim xs As New List(Of Double), ys As New List(Of Double)
                For Each s As ChartDataSeries In series
                    For i As Integer = 0 To Math.Min(s.Y.Length, If(s.X.Length = 0, s.Y.Length, s.X.Length)) - 1
                        If Not data.IsGap(s.Y(i)) Then
                            xs.Add(PointX(s, i)) : ys.Add(s.Y(i))
                        End If
                    Next
                Next
                If xs.Count = 0 AndAlso ax.AnnoMethod = AnnotationMethodEnum.ValueLabels Then
                    For Each vl As ValueLabel In ax.ValueLabels
                        xs.Add(vl.NumericValue)
                    Next
                End If
                Dim plotH As Single = area.Height - lineH - 8
                Dim yMin, yMax, yStep, xMin, xMax, xStep As Double
                AxisRange(ay, ys, Math.Max(2, CInt(plotH / (lineH * 2))), True, yMin, yMax, yStep)
                AxisRange(ax, xs, 8, ax.AnnoMethod = AnnotationMethodEnum.Values, xMin, xMax, xStep)
                ' Y tick labels fix the left margin, X labels (maybe turned) the bottom one.
                Dim yLabels As New List(Of KeyValuePair(Of Double, String))
                For v As Double = yMin To yMax + yStep / 1000 Step yStep
                    yLabels.Add(New KeyValuePair(Of Double, String)(v, Math.Round(v, 10).ToString("G", CultureInfo.CurrentCulture)))
                Next
                Dim xLabels As New List(Of KeyValuePair(Of Double, String))
                If ax.AnnoMethod = AnnotationMethodEnum.ValueLabels Then
                    For Each vl As ValueLabel In ax.ValueLabels
                        If vl.NumericValue >= xMin - 0.000001 AndAlso vl.NumericValue <= xMax + 0.000001 Then xLabels.Add(New KeyValuePair(Of Double, String)(vl.NumericValue, vl.Text))
                    Next
                Else
                    For v As Double = xMin To xMax + xStep / 1000 Step xStep
                        xLabels.Add(New KeyValuePair(Of Double, String)(v, Math.Round(v, 10).ToString("G", CultureInfo.CurrentCulture)))
                    Next
                End If
                Dim yLabelW As Single = 0
                For Each kv As KeyValuePair(Of Double, String) In yLabels
                    yLabelW = Math.Max(yLabelW, g.MeasureString(kv.Value, Font).Width)
                Next
                Dim angle As Double = ax.AnnotationRotation * Math.PI / 180
                Dim xLabelH As Single = lineH, xLabelW As Single = 0
                For Each kv As KeyValuePair(Of Double, String) In xLabels
                    Dim sz As SizeF = g.MeasureString(kv.Value, Font)
                    xLabelH = Math.Max(xLabelH, CSng(sz.Width * Math.Abs(Math.Sin(angle)) + sz.Height * Math.Abs(Math.Cos(angle))))
                    xLabelW = Math.Max(xLabelW, CSng(sz.Width * Math.Abs(Math.Cos(angle))))
                Next
                ' Labels turned left hang to the left of their tick, so they may need more room there.
                Dim plot As New RectangleF(area.X + Math.Max(yLabelW + 6, If(ax.AnnotationRotation > 0, xLabelW, 0)), area.Y + lineH / 2, 0, 0)
                plot.Width = Math.Max(10, area.Right - plot.X - If(ax.AnnotationRotation = 0, xLabelW / 2, If(ax.AnnotationRotation < 0, xLabelW, 4)))
                plot.Height = Math.Max(10, area.Bottom - plot.Y - xLabelH - 6)
                Dim toX As Func(Of Double, Single) = Function(v) CSng(plot.X + (v - xMin) / (xMax - xMin) * plot.Width)
                Dim toY As Func(Of Double, Single) = Function(v) CSng(plot.Bottom - (v - yMin) / (yMax - yMin) * plot.Height)
                ' Grid, ticks and annotations.
                For Each kv As KeyValuePair(Of Double, String) In yLabels
                    Dim y As Single = toY(kv.Key)
                    g.DrawLine(gridPen, plot.X, y, plot.Right, y)
                    g.DrawLine(axisPen, plot.X - 4, y, plot.X, y)
                    g.DrawString(kv.Value, Font, textBrush, plot.X - 5, y, New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center})
                Next
                Dim lastRight As Single = Single.MinValue
                For Each kv As KeyValuePair(Of Double, String) In xLabels
                    Dim x As Single = toX(kv.Key)
                    g.DrawLine(gridPen, x, plot.Y, x, plot.Bottom)
                    g.DrawLine(axisPen, x, plot.Bottom, x, plot.Bottom + 4)
                    Dim st As GraphicsState = g.Save()
                    g.TranslateTransform(x, plot.Bottom + 5)
                    If ax.AnnotationRotation = 0 Then
                        ' Level labels that would run into the one before are left out.
                        Dim w As Single = g.MeasureString(kv.Value, Font).Width
                        If x - w / 2 > lastRight + 4 Then
                            g.DrawString(kv.Value, Font, textBrush, 0, 0, Centered(StringAlignment.Near))
                            lastRight = x + w / 2
                        End If
                    Else
                        ' Turned labels end (or, turned the other way, start) at their tick.
                        g.RotateTransform(-ax.AnnotationRotation)
                        Dim align As StringAlignment = If(ax.AnnotationRotation > 0, StringAlignment.Far, StringAlignment.Near)
                        g.DrawString(kv.Value, Font, textBrush, 0, 0, New StringFormat With {.Alignment = align, .LineAlignment = StringAlignment.Center})
                    End If
                    g.Restore(st)
                Next
                g.DrawLine(axisPen, plot.X, plot.Y, plot.X, plot.Bottom)
                g.DrawLine(axisPen, plot.X, plot.Bottom, plot.Right, plot.Bottom)
                ' Series: polylines broken at holes, then symbols.
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.SetClip(RectangleF.Inflate(plot, 8, 8), CombineMode.Intersect)
                For Each s As ChartDataSeries In series
                    Dim runs As New List(Of List(Of PointF)) From {New List(Of PointF)}
                    For i As Integer = 0 To Math.Min(s.Y.Length, If(s.X.Length = 0, s.Y.Length, s.X.Length)) - 1
                        If data.IsGap(s.Y(i)) Then
                            If runs(runs.Count - 1).Count > 0 Then runs.Add(New List(Of PointF))
                        Else
                            runs(runs.Count - 1).Add(New PointF(toX(PointX(s, i)), toY(s.Y(i))))
                        End If
                    Next
                    Using p As New Pen(s.LineStyle.Color, Math.Max(1, s.LineStyle.Thickness))
                        For Each run As List(Of PointF) In runs
                            If run.Count > 1 Then g.DrawLines(p, run.ToArray())
                        Next
                    End Using
                    For Each run As List(Of PointF) In runs
                        For Each pt As PointF In run
                            DrawSymbol(g, s.SymbolStyle, pt)
                        Next
                    Next
                Next
            End Using
            g.SmoothingMode = oldSmoothing
            g.Clip = oldClip
        End Sub

        Private Shared Function PointX(ByVal s As ChartDataSeries, ByVal i As Integer) As Double
            Return If(s.X.Length = 0, i, s.X(i))
        End Function

        Private Shared Function Centered(ByVal lineAlign As StringAlignment) As StringFormat
            Return New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = lineAlign}
        End Function

        ' Axis range: fixed ends where not automatic, else the data range widened to round steps
        ' (or, for an axis annotated with value labels, by a small margin).
        Private Shared Sub AxisRange(ByVal a As Axis, ByVal values As List(Of Double), ByVal maxTicks As Integer, ByVal roundEnds As Boolean, ByRef lo As Double, ByRef hi As Double, ByRef stepSize As Double)
            Dim dLo As Double = If(values.Count > 0, values.Min(), 0), dHi As Double = If(values.Count > 0, values.Max(), 1)
            If Not a.AutoMin Then dLo = a.Min
            If Not a.AutoMax Then dHi = a.Max
            If dHi < dLo Then
                Dim t As Double = dHi : dHi = dLo : dLo = t
            End If
            If dHi = dLo Then
                If a.AutoMin Then dLo -= 1
                If a.AutoMax OrElse dHi = dLo Then dHi += 1
            End If
            Dim raw As Double = (dHi - dLo) / Math.Max(1, maxTicks)
            Dim mag As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            stepSize = mag * 10
            For Each m As Double In New Double() {1, 2, 2.5, 5, 10}
                If raw <= m * mag Then stepSize = m * mag : Exit For
            Next
            Dim pad As Double = (dHi - dLo) * 0.03
            lo = If(Not a.AutoMin, dLo, If(roundEnds, Math.Floor(dLo / stepSize) * stepSize, dLo - pad))
            hi = If(Not a.AutoMax, dHi, If(roundEnds, Math.Ceiling(dHi / stepSize) * stepSize, dHi + pad))
        End Sub

        Private Shared Sub DrawSymbol(ByVal g As Graphics, ByVal st As SymbolStyle, ByVal c As PointF)
            If st.Shape = SymbolShapeEnum.None OrElse st.Size <= 0 Then Exit Sub
            Dim r As Single = st.Size / 2.0F
            Dim box As New RectangleF(c.X - r, c.Y - r, st.Size, st.Size)
            Using b As New SolidBrush(st.Color), p As New Pen(st.Color, 1.5F)
                Select Case st.Shape
                    Case SymbolShapeEnum.Dot
                        g.FillEllipse(b, box)
                    Case SymbolShapeEnum.Circle
                        g.DrawEllipse(p, box)
                    Case SymbolShapeEnum.Box
                        g.FillRectangle(b, box)
                    Case SymbolShapeEnum.Square
                        g.DrawRectangle(p, box.X, box.Y, box.Width, box.Height)
                    Case SymbolShapeEnum.Tri
                        g.FillPolygon(b, New PointF() {New PointF(c.X, c.Y - r), New PointF(c.X + r, c.Y + r), New PointF(c.X - r, c.Y + r)})
                    Case SymbolShapeEnum.Diamond
                        g.FillPolygon(b, New PointF() {New PointF(c.X, c.Y - r), New PointF(c.X + r, c.Y), New PointF(c.X, c.Y + r), New PointF(c.X - r, c.Y)})
                    Case SymbolShapeEnum.Cross
                        g.DrawLine(p, c.X - r, c.Y, c.X + r, c.Y)
                        g.DrawLine(p, c.X, c.Y - r, c.X, c.Y + r)
                    Case SymbolShapeEnum.Star
                        g.DrawLine(p, c.X - r, c.Y, c.X + r, c.Y)
                        g.DrawLine(p, c.X, c.Y - r, c.X, c.Y + r)
                        g.DrawLine(p, c.X - r * 0.7F, c.Y - r * 0.7F, c.X + r * 0.7F, c.Y + r * 0.7F)
                        g.DrawLine(p, c.X - r * 0.7F, c.Y + r * 0.7F, c.X + r * 0.7F, c.Y - r * 0.7F)
                End Select
            End Using
        End Sub
    End Class

End Namespace
