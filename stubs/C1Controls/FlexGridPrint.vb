' Stand-in for the ComponentOne FlexGrid printing (C1.Win.C1FlexGrid.GridPrinter): outside code that can't be had.
Imports System.Drawing.Printing

Namespace C1.Win.C1FlexGrid

    <Flags()> Public Enum PrintGridFlags
        ActualSize = 0
        ExtendLastCol = 1
        FitToPageWidth = 2
        FitToPage = 4
    End Enum

    ''' <summary>How the grid prints: the document, page header and footer (tabs split each into
    ''' left, center and right parts; {0} is the page number, {1} the page count) and scaling.</summary>
    Public Class GridPrinter
        Private ReadOnly _doc As GridPrintDocument

        Friend Sub New(ByVal grid As C1FlexGrid)
            _doc = New GridPrintDocument(grid, Me)
        End Sub

        Public ReadOnly Property PrintDocument() As PrintDocument
            Get
                Return _doc
            End Get
        End Property

        Public Property Header() As String = ""
        Public Property Footer() As String = ""
        Public Property HeaderFont() As Font
        Public Property FooterFont() As Font
        Public Property PrintGridFlags() As PrintGridFlags = PrintGridFlags.ActualSize
    End Class

    ''' <summary>Prints the visible rows and columns over as many pages as they need, down then
    ''' across, repeating the fixed rows and columns on every page.</summary>
    Friend Class GridPrintDocument
        Inherits PrintDocument
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _p As GridPrinter
        Private _pages As List(Of Integer())
        Private _page As Integer
        Private _scale As Single
        Private _rowTop(), _colLeft() As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal p As GridPrinter)
            _grid = grid
            _p = p
        End Sub

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            MyBase.OnBeginPrint(e)
            _pages = Nothing
            _page = 0
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            If PrintController.IsPreview Then
                DrawPage(e.Graphics, e.MarginBounds)
            Else
                ' Mono's libgdiplus misplaces text drawn on printer pages, so the page is drawn on
                ' a 200 dpi bitmap (whose units are also hundredths of an inch) and printed whole.
                Dim ps As PageSettings = e.PageSettings
                Dim w As Integer = If(ps.Landscape, ps.PaperSize.Height, ps.PaperSize.Width)
                Dim h As Integer = If(ps.Landscape, ps.PaperSize.Width, ps.PaperSize.Height)
                Using bmp As New Bitmap(w * 2, h * 2)
                    bmp.SetResolution(100, 100)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        g.ScaleTransform(2, 2)
                        DrawPage(g, e.MarginBounds)
                    End Using
                    e.Graphics.DrawImage(bmp, New Rectangle(0, 0, w, h))
                End Using
            End If
            _page += 1
            e.HasMorePages = _page < _pages.Count
        End Sub

        ''' <summary>Draws header, footer and this page's cells in hundredths of an inch.</summary>
        Private Sub DrawPage(ByVal g As Graphics, ByVal mb As Rectangle)
            Dim hf As Font = If(_p.HeaderFont, _grid.Font), ff As Font = If(_p.FooterFont, _grid.Font)
            Dim hh As Integer = DrawParts(g, _p.Header, hf, mb, False)
            Dim fh As Integer = DrawParts(g, _p.Footer, ff, mb, False)
            Dim area As Rectangle = Rectangle.FromLTRB(mb.Left, mb.Top + hh + If(hh > 0, 8, 0), mb.Right, mb.Bottom - fh - If(fh > 0, 8, 0))
            If _pages Is Nothing Then Paginate(area)
            DrawParts(g, _p.Header, hf, New Rectangle(mb.X, mb.Y, mb.Width, hh), True)
            DrawParts(g, _p.Footer, ff, New Rectangle(mb.X, mb.Bottom - fh, mb.Width, fh), True)
            If _pages.Count = 0 Then Return
            Dim pg() As Integer = _pages(_page)
            Dim fr As Integer = _grid.Rows.FixedCount, fc As Integer = _grid.Cols.FixedCount
            Dim fhy As Integer = _rowTop(fr), fwx As Integer = _colLeft(fc)
            Dim w As Integer = fwx + _colLeft(pg(3) + 1) - _colLeft(pg(2))
            Dim h As Integer = fhy + _rowTop(pg(1) + 1) - _rowTop(pg(0))
            Dim state As Drawing2D.GraphicsState = g.Save()
            g.TranslateTransform(area.X, area.Y)
            g.ScaleTransform(_scale, _scale)
            _grid.PaintGrid(g, _rowTop, _colLeft, pg(0), pg(1), pg(2), pg(3), fwx - _colLeft(pg(2)), fhy - _rowTop(pg(0)), New Rectangle(0, 0, w, h), True)
            g.Restore(state)
        End Sub

        ''' <summary>Measures (draw = False) or draws the tab-separated parts of a header or footer;
        ''' returns the height they take.</summary>
        Private Function DrawParts(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal rect As Rectangle, ByVal draw As Boolean) As Integer
            If String.IsNullOrEmpty(text) Then Return 0
            Dim count As Integer = If(_pages Is Nothing, 1, _pages.Count)
            Dim parts() As String = text.Replace("{0}", (_page + 1).ToString).Replace("{1}", count.ToString).Split(ControlChars.Tab)
            Dim h As Single = 0
            For i As Integer = 0 To Math.Min(parts.Length, 3) - 1
                Using sf As New StringFormat
                    sf.Alignment = CType(i, StringAlignment)
                    If draw Then
                        g.DrawString(parts(i), font, Brushes.Black, rect, sf)
                    Else
                        h = Math.Max(h, g.MeasureString(parts(i), font, rect.Width, sf).Height)
                    End If
                End Using
            Next
            Return CInt(Math.Ceiling(h))
        End Function

        ''' <summary>Splits the visible rows and columns into pages that fit the area, after
        ''' scaling (FitToPageWidth, FitToPage) and widening the last column (ExtendLastCol).</summary>
        Private Sub Paginate(ByVal area As Rectangle)
            Dim flags As PrintGridFlags = _p.PrintGridFlags
            Dim rows As RowCollection = _grid.Rows, cols As ColumnCollection = _grid.Cols
            _rowTop = C1FlexGrid.Positions(rows)
            _colLeft = C1FlexGrid.Positions(cols)
            Dim totalW As Integer = _colLeft(cols.Count), totalH As Integer = _rowTop(rows.Count)
            _scale = 1
            If (flags And PrintGridFlags.FitToPage) <> 0 Then
                _scale = CSng(Math.Min(1, Math.Min(area.Width / Math.Max(1, totalW), area.Height / Math.Max(1, totalH))))
            ElseIf (flags And PrintGridFlags.FitToPageWidth) <> 0 Then
                _scale = CSng(Math.Min(1, area.Width / Math.Max(1, totalW)))
            End If
            Dim aw As Integer = CInt(Math.Floor(area.Width / _scale)), ah As Integer = CInt(Math.Floor(area.Height / _scale))
            If (flags And PrintGridFlags.ExtendLastCol) <> 0 OrElse _grid.ExtendLastCol Then _colLeft = _grid.ExtendPositions(_colLeft, aw)
            Dim colPages As List(Of Integer()) = Split(_colLeft, cols.FixedCount, cols.Count, aw)
            Dim rowPages As List(Of Integer()) = Split(_rowTop, rows.FixedCount, rows.Count, ah)
            _pages = New List(Of Integer())
            For Each cp As Integer() In colPages
                For Each rp As Integer() In rowPages
                    _pages.Add(New Integer() {rp(0), rp(1), cp(0), cp(1)})
                Next
            Next
        End Sub

        ''' <summary>Runs of scrollable items (first, last) whose size plus the fixed ones fits the
        ''' space; an item bigger than the space gets a page of its own.</summary>
        Private Shared Function Split(ByVal pos() As Integer, ByVal fixedCount As Integer, ByVal count As Integer, ByVal space As Integer) As List(Of Integer())
            Dim runs As New List(Of Integer())
            Dim room As Integer = space - pos(fixedCount)
            Dim i As Integer = fixedCount
            If i >= count Then runs.Add(New Integer() {i, i - 1})
            Do While i < count
                Dim first As Integer = i
                Do
                    i += 1
                Loop While i < count AndAlso pos(i + 1) - pos(first) <= room
                If pos(i) > pos(first) OrElse runs.Count = 0 Then runs.Add(New Integer() {first, i - 1})
            Loop
            Return runs
        End Function
    End Class
End Namespace
