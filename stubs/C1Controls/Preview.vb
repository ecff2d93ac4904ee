' Stand-in for the ComponentOne print preview (C1.Win.C1Preview): outside code that can't be had.
Imports System.Drawing.Printing

Namespace C1.Win.C1Preview

    ''' <summary>A window that previews a PrintDocument, prints it and closes.</summary>
    Public Class C1PrintPreviewDialog
        Inherits Form
        Private ReadOnly _ctl As New C1PrintPreviewControl

        Public Sub New()
            Text = "Print Preview"
            Size = New Size(900, 700)
            StartPosition = FormStartPosition.CenterScreen
            _ctl.Dock = DockStyle.Fill
            Controls.Add(_ctl)
            _ctl.ToolBars.File.ToolStrip.Items.Add(C1PrintPreviewControl.Button("Close", Sub() Close()))
        End Sub

        Public ReadOnly Property PrintPreviewControl() As C1PrintPreviewControl
            Get
                Return _ctl
            End Get
        End Property

        Public Property Document() As PrintDocument
            Get
                Return _ctl.Document
            End Get
            Set(ByVal value As PrintDocument)
                _ctl.Document = value
                If value IsNot Nothing AndAlso value.DocumentName <> "" Then Text = "Print Preview - " & value.DocumentName
            End Set
        End Property
    End Class

    ''' <summary>Tool bars, a page list (navigation panel), the pages and a status bar.</summary>
    Public Class C1PrintPreviewControl
        Inherits UserControl
        Private ReadOnly _preview As New PrintPreviewControl
        ''' <summary>
        ''' In this stub the page list is a plain ListBox that holds only "Page n" entries; the
        ''' ComponentOne preview's navigation panel instead shows page thumbnails and the document
        ''' outline.
        ''' </summary>
        Private ReadOnly _nav As New ListBox
        ''' <summary>
        ''' In this stub the search pane is an empty Panel with no controls, so nothing can be
        ''' searched; the ComponentOne preview has a working text search pane here.
        ''' </summary>
        Private ReadOnly _search As New Panel
        Private ReadOnly _status As New StatusStrip
        Private ReadOnly _statusText As New ToolStripStatusLabel
        Private ReadOnly _bars As New PreviewToolBars
        Private ReadOnly _back As New Stack(Of Integer), _forward As New Stack(Of Integer)
        Private _doc As PrintDocument
        Private _pageCount, _counting As Integer
        Private _syncing As Boolean

        Public Sub New()
            _preview.Dock = DockStyle.Fill
            _preview.AutoZoom = True
            _nav.Dock = DockStyle.Left
            _nav.Width = 110
            _search.Dock = DockStyle.Right
            _search.Width = 200
            _search.Visible = False
            _status.Items.Add(_statusText)
            Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .WrapContents = True}
            For Each b As PreviewToolBar In New PreviewToolBar() {_bars.File, _bars.Navigation, _bars.Page, _bars.Zoom, _bars.Text}
                b.ToolStrip.GripStyle = ToolStripGripStyle.Hidden
                b.ToolStrip.Dock = DockStyle.None
                top.Controls.Add(b.ToolStrip)
            Next
            Controls.AddRange(New Control() {_preview, _nav, _search, top, _status})

            AddHandler _bars.File.Print.Click, Sub() PrintDocument()
            AddHandler _bars.File.Reflow.Click, Sub() _preview.InvalidatePreview()
            AddHandler _bars.Navigation.First.Click, Sub() GoToPage(0)
            AddHandler _bars.Navigation.Prev.Click, Sub() GoToPage(_preview.StartPage - 1)
            AddHandler _bars.Navigation.Next.Click, Sub() GoToPage(_preview.StartPage + 1)
            AddHandler _bars.Navigation.Last.Click, Sub() GoToPage(_pageCount - 1)
            AddHandler _bars.Navigation.HistoryPrev.Click, Sub() HistoryStep(_back, _forward)
            AddHandler _bars.Navigation.HistoryNext.Click, Sub() HistoryStep(_forward, _back)
            AddHandler _bars.Page.PageSetup.Click, Sub() PageSetup()
            AddHandler _bars.Page.SinglePage.Click, Sub() SetLayout(1, 1)
            AddHandler _bars.Page.TwoPages.Click, Sub() SetLayout(2, 1)
            AddHandler _bars.Page.FourPages.Click, Sub() SetLayout(2, 2)
            AddHandler _bars.Zoom.ZoomIn.Click, Sub() SetZoom(CurrentZoom() * 1.25)
            AddHandler _bars.Zoom.ZoomOut.Click, Sub() SetZoom(CurrentZoom() / 1.25)
            AddHandler _bars.Zoom.ZoomFactor.SelectedIndexChanged, Sub() ZoomFromText()
            AddHandler _bars.Zoom.ZoomFactor.KeyDown, Sub(s As Object, k As KeyEventArgs) If k.KeyCode = Keys.Enter Then ZoomFromText()
            AddHandler _bars.Zoom.DropZoomFactor.DropDownItemClicked, Sub(s As Object, e As ToolStripItemClickedEventArgs) DropZoom(e.ClickedItem.Text)
            AddHandler _preview.MouseDown, Sub(s As Object, e As MouseEventArgs) If _bars.Zoom.ZoomTool.Checked Then SetZoom(CurrentZoom() * If(e.Button = MouseButtons.Right, 0.8, 1.25))
            AddHandler _preview.StartPageChanged, Sub() ShowPage()
            AddHandler _nav.SelectedIndexChanged, Sub() If Not _syncing AndAlso _nav.SelectedIndex >= 0 Then GoToPage(_nav.SelectedIndex)
        End Sub

        Public Property Document() As PrintDocument
            Get
                Return _doc
            End Get
            Set(ByVal value As PrintDocument)
                If _doc IsNot Nothing Then
                    RemoveHandler _doc.BeginPrint, AddressOf DocBeginPrint
                    RemoveHandler _doc.PrintPage, AddressOf DocPrintPage
                    RemoveHandler _doc.EndPrint, AddressOf DocEndPrint
                    RemoveHandler _doc.QueryPageSettings, AddressOf DocQueryPageSettings
                End If
                _doc = value
                If _doc IsNot Nothing Then
                    AddHandler _doc.BeginPrint, AddressOf DocBeginPrint
                    AddHandler _doc.PrintPage, AddressOf DocPrintPage
                    AddHandler _doc.EndPrint, AddressOf DocEndPrint
                    AddHandler _doc.QueryPageSettings, AddressOf DocQueryPageSettings
                End If
                _preview.Document = value
            End Set
        End Property

        Public ReadOnly Property ToolBars() As PreviewToolBars
            Get
                Return _bars
            End Get
        End Property

        ''' <summary>The page list on the left.</summary>
        Public Property NavigationPanelVisible() As Boolean
            Get
                Return _nav.Visible
            End Get
            Set(ByVal value As Boolean)
                _nav.Visible = value
            End Set
        End Property

        ''' <summary>The text search pane on the right (hidden until shown).</summary>
        Public ReadOnly Property PreviewTextSearchPanel() As Panel
            Get
                Return _search
            End Get
        End Property

        Public Property StatusBarVisible() As Boolean
            Get
                Return _status.Visible
            End Get
            Set(ByVal value As Boolean)
                _status.Visible = value
            End Set
        End Property

        Friend Shared Function Button(ByVal text As String, ByVal onClick As Action) As ToolStripButton
            Dim b As New ToolStripButton(text)
            If onClick IsNot Nothing Then AddHandler b.Click, Sub() onClick()
            Return b
        End Function

        ' The page count is learned while the document renders, for the preview or the printer.
        Private Sub DocBeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
            _counting = 0
        End Sub

        Private Sub DocPrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            _counting += 1
        End Sub

        Private Sub DocEndPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
            _pageCount = _counting
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf PagesChanged)) Else PagesChanged()
        End Sub

        ' Mono's preview draws every page on a bitmap of the portrait paper size, cutting off
        ' landscape pages; previewing on the turned paper gives the same page on any runtime.
        Private Sub DocQueryPageSettings(ByVal sender As Object, ByVal e As QueryPageSettingsEventArgs)
            If Not _doc.PrintController.IsPreview OrElse Not e.PageSettings.Landscape Then Return
            Dim paper As PaperSize = e.PageSettings.PaperSize
            e.PageSettings.PaperSize = New PaperSize(paper.PaperName, paper.Height, paper.Width)
            e.PageSettings.Landscape = False
        End Sub

        Private Sub PagesChanged()
            _syncing = True
            _nav.Items.Clear()
            For i As Integer = 1 To _pageCount
                _nav.Items.Add("Page " & i)
            Next
            _syncing = False
            ShowPage()
        End Sub

        Private Sub ShowPage()
            Dim p As Integer = _preview.StartPage
            _syncing = True
            If p < _nav.Items.Count Then _nav.SelectedIndex = p
            _syncing = False
            Dim text As String = "Page " & (p + 1) & " of " & _pageCount
            _bars.Navigation.PageLabel.Text = text
            _statusText.Text = text & If(_preview.AutoZoom, "", "   Zoom " & CInt(_preview.Zoom * 100) & "%")
        End Sub

        Private Sub GoToPage(ByVal page As Integer)
            page = Math.Max(0, Math.Min(page, _pageCount - 1))
            If page = _preview.StartPage Then Return
            _back.Push(_preview.StartPage)
            _forward.Clear()
            _preview.StartPage = page
            ShowPage()
        End Sub

        ''' <summary>Back or forward through the pages shown before.</summary>
        Private Sub HistoryStep(ByVal from As Stack(Of Integer), ByVal [to] As Stack(Of Integer))
            If from.Count = 0 Then Return
            [to].Push(_preview.StartPage)
            _preview.StartPage = from.Pop()
            ShowPage()
        End Sub

        Private Sub PrintDocument()
            If _doc Is Nothing Then Return
            ' The preview leaves its own controller on the document; print through the standard one.
            Dim old As PrintController = _doc.PrintController
            Dim ps As PageSettings = _doc.DefaultPageSettings, paper As PaperSize = ps.PaperSize
            ' Under Mono, CUPS turns every landscape page after the first; landscape is printed
            ' on turned paper instead, which gives the same pages.
            Dim turn As Boolean = ps.Landscape AndAlso Type.GetType("Mono.Runtime") IsNot Nothing
            Try
                If turn Then
                    ps.Landscape = False
                    ps.PaperSize = New PaperSize(paper.PaperName, paper.Height, paper.Width)
                End If
                _doc.PrintController = New StandardPrintController
                _doc.Print()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Print")
            Finally
                _doc.PrintController = old
                If turn Then
                    ps.PaperSize = paper
                    ps.Landscape = True
                End If
            End Try
        End Sub

        Private Sub PageSetup()
            If _doc Is Nothing Then Return
            Using dlg As New PageSetupDialog
                dlg.Document = _doc
                If dlg.ShowDialog(Me) = DialogResult.OK Then _preview.InvalidatePreview()
            End Using
        End Sub

        Private Sub SetLayout(ByVal columns As Integer, ByVal rows As Integer)
            _preview.Columns = columns
            _preview.Rows = rows
            _preview.AutoZoom = True
            ShowPage()
        End Sub

        Private Sub SetZoom(ByVal zoom As Double)
            _preview.AutoZoom = False
            _preview.Zoom = Math.Max(0.05, Math.Min(zoom, 10))
            _bars.Zoom.ZoomFactor.Text = CInt(_preview.Zoom * 100) & "%"
            ShowPage()
        End Sub

        ''' <summary>The zoom in use; with AutoZoom, the one that fits the pages in the pane.</summary>
        Private Function CurrentZoom() As Double
            If Not _preview.AutoZoom OrElse _doc Is Nothing Then Return _preview.Zoom
            Dim b As Rectangle = _doc.DefaultPageSettings.Bounds
            Return Math.Min(_preview.ClientSize.Width / (b.Width * _preview.Columns + 20), _preview.ClientSize.Height / (b.Height * _preview.Rows + 20))
        End Function

        Private Sub ZoomFromText()
            Dim v As Double
            If Double.TryParse(_bars.Zoom.ZoomFactor.Text.Replace("%", "").Trim, v) AndAlso v > 0 Then SetZoom(v / 100)
        End Sub

        Private Sub DropZoom(ByVal choice As String)
            If choice = "Whole page" OrElse _doc Is Nothing Then
                _preview.AutoZoom = True
                ShowPage()
            ElseIf choice = "Page width" Then
                SetZoom((_preview.ClientSize.Width - 30) / (_doc.DefaultPageSettings.Bounds.Width * _preview.Columns))
            Else
                SetZoom(1)
            End If
        End Sub

        Public Class PreviewToolBar
            Public ReadOnly Property ToolStrip() As New ToolStrip
        End Class

        Public Class FileToolBar
            Inherits PreviewToolBar
            ''' <summary>Opening saved previews is not supported; the item is on no tool bar.</summary>
            Public ReadOnly Property Open() As New ToolStripButton("Open")
            Public ReadOnly Property Print() As New ToolStripButton("Print")
            Public ReadOnly Property Reflow() As New ToolStripButton("Reflow")

            Public Sub New()
                ToolStrip.Items.AddRange(New ToolStripItem() {Print, Reflow})
            End Sub
        End Class

        Public Class NavigationToolBar
            Inherits PreviewToolBar
            Public ReadOnly Property First() As New ToolStripButton("|<")
            Public ReadOnly Property Prev() As New ToolStripButton("<")
            Public ReadOnly Property PageLabel() As New ToolStripLabel("")
            Public ReadOnly Property [Next]() As New ToolStripButton(">")
            Public ReadOnly Property Last() As New ToolStripButton(">|")
            Public ReadOnly Property HistoryPrev() As New ToolStripButton("Back")
            Public ReadOnly Property HistoryNext() As New ToolStripButton("Forward")

            Public Sub New()
                ToolStrip.Items.AddRange(New ToolStripItem() {First, Prev, PageLabel, [Next], Last, HistoryPrev, HistoryNext})
            End Sub
        End Class

        Public Class PageToolBar
            Inherits PreviewToolBar
            Public ReadOnly Property PageSetup() As New ToolStripButton("Page Setup")
            Public ReadOnly Property SinglePage() As New ToolStripButton("1 Page")
            Public ReadOnly Property TwoPages() As New ToolStripButton("2 Pages")
            Public ReadOnly Property FourPages() As New ToolStripButton("4 Pages")

            Public Sub New()
                ToolStrip.Items.AddRange(New ToolStripItem() {PageSetup, SinglePage, TwoPages, FourPages})
            End Sub
        End Class

        ''' <summary>Text selection and search are not supported: the bar holds no items and
        ''' starts hidden.</summary>
        Public Class TextToolBar
            Inherits PreviewToolBar

            Public Sub New()
                ToolStrip.Visible = False
            End Sub
        End Class

        Public Class ZoomToolBar
            Inherits PreviewToolBar
            Public ReadOnly Property ZoomOut() As New ToolStripButton("-")
            Public ReadOnly Property ZoomIn() As New ToolStripButton("+")
            ''' <summary>When checked, a click on a page zooms in (right click: out).</summary>
            Public ReadOnly Property ZoomTool() As New ToolStripButton("Zoom Tool") With {.CheckOnClick = True}
            Public ReadOnly Property ZoomFactor() As New ToolStripComboBox With {.AutoSize = False, .Width = 70}
            Public ReadOnly Property DropZoomFactor() As New ToolStripDropDownButton("Fit")

            Public Sub New()
                ZoomFactor.Items.AddRange(New Object() {"25%", "50%", "75%", "100%", "150%", "200%"})
                DropZoomFactor.DropDownItems.Add("Whole page")
                DropZoomFactor.DropDownItems.Add("Page width")
                DropZoomFactor.DropDownItems.Add("Actual size")
                ToolStrip.Items.AddRange(New ToolStripItem() {ZoomOut, ZoomIn, ZoomTool, ZoomFactor, DropZoomFactor})
            End Sub
        End Class

        Public Class PreviewToolBars
            Public ReadOnly Property File() As New FileToolBar
            Public ReadOnly Property Navigation() As New NavigationToolBar
            Public ReadOnly Property Page() As New PageToolBar
            Public ReadOnly Property Text() As New TextToolBar
            Public ReadOnly Property Zoom() As New ZoomToolBar
        End Class
    End Class
End Namespace
