Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swWindowControls

Namespace Global.Melralin.SchedulerShared

    ''' <summary>
    ''' Shows a report in the print preview window, whose Print button prints it. Report 1 is the
    ''' visit history of a history grid as it stands when the viewer is made: each visible row with
    ''' its date cell, then the caption and text of each visible column, under a heading with the
    ''' patient's name.
    ''' </summary>
    Public Class ReportViewer
        Inherits C1.Win.C1Preview.C1PrintPreviewDialog

        Private WithEvents _document As New PrintDocument
        ''' <summary>Per visible row: the date cell, then caption and text of each filled visible column.</summary>
        Private ReadOnly _rows As New List(Of String())
        Private ReadOnly _font As Font
        Private ReadOnly _title As String
        Private _row As Integer

        Public Sub New(ByVal PatientId As Integer, ByVal ReportId As Integer, ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal FontSize As Integer, ByVal CaseId As Integer)
            For r As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
                If Not grid.Rows(r).Visible Then Continue For
                Dim cells As New List(Of String) From {CStr(grid(r, 0)) & ""}
                For c As Integer = 1 To grid.Cols.Count - 1
                    If grid.Cols(c).Visible AndAlso CStr(grid(r, c)) <> "" Then cells.AddRange({grid.Cols(c).Caption, CStr(grid(r, c))})
                Next
                _rows.Add(cells.ToArray)
            Next
            _font = New Font("Microsoft Sans Serif", FontSize)
            Dim cmd As New SqlCommand("select a.first_name, a.last_name, b.case_description from patient a, cases b where a.patient_id = b.patient_id and b.patient_id = @patient_id and b.case_id = @case_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@case_id", CaseId)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            If dr.Read Then _title = swglobals.sNullToEmpty(dr(0)) & " " & swglobals.sNullToEmpty(dr(1)) & " - " & swglobals.sNullToEmpty(dr(2))
            dr.Close()
            _document.DocumentName = _title
            Document = _document
            Text = "Visit History: " & _title
        End Sub

        Private Sub Document_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles _document.BeginPrint
            _row = 0
        End Sub

        Private Sub Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles _document.PrintPage
            If _document.PrintController.IsPreview Then
                e.HasMorePages = DrawPage(e.Graphics, e.MarginBounds)
                Exit Sub
            End If
            ' Mono's libgdiplus misplaces text drawn on printer pages, so the page is drawn on a
            ' 200 dpi bitmap (whose units are also hundredths of an inch) and printed whole.
            Using bmp As New Bitmap(e.PageBounds.Width * 2, e.PageBounds.Height * 2)
                bmp.SetResolution(100, 100)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.ScaleTransform(2, 2)
                    e.HasMorePages = DrawPage(g, e.MarginBounds)
                End Using
                e.Graphics.DrawImage(bmp, New Rectangle(0, 0, e.PageBounds.Width, e.PageBounds.Height))
            End Using
        End Sub

        ''' <summary>
        ''' Draws the title and the rows that fit in the area, each as a block: the date cell, then
        ''' each visible column's caption and text, and a line under it. True when rows are left.
        ''' </summary>
        Private Function DrawPage(ByVal g As Graphics, ByVal area As Rectangle) As Boolean
            Dim y As Integer = area.Top
            Dim cell As New RTFCell With {.Font = _font, .WordWrap = True}
            Using bold As New Font(_font, FontStyle.Bold)
                g.DrawString(_title, bold, Brushes.Black, area.Left, y)
                y += CInt(bold.GetHeight(g)) * 2
                While _row < _rows.Count
                    Dim height As Integer = RowHeight(cell, _rows(_row), area.Width)
                    If y + height > area.Bottom AndAlso y > area.Top + 50 Then Return True
                    y += DrawRow(g, cell, bold, _rows(_row), New Rectangle(area.Left, y, area.Width, area.Bottom - y))
                    _row += 1
                End While
            End Using
            Return False
        End Function

        Private Function RowHeight(ByVal cell As RTFCell, ByVal row() As String, ByVal width As Integer) As Integer
            Using bmp As New Bitmap(1, 1), bold As New Font(_font, FontStyle.Bold)
                bmp.SetResolution(100, 100)
                Using scratch As Graphics = Graphics.FromImage(bmp)
                    Return DrawRow(scratch, cell, bold, row, New Rectangle(0, 0, width, 100000))
                End Using
            End Using
        End Function

        Private Function DrawRow(ByVal g As Graphics, ByVal cell As RTFCell, ByVal bold As Font, ByVal row() As String, ByVal bounds As Rectangle) As Integer
            Dim y As Integer = bounds.Top
            g.DrawString(row(0), bold, Brushes.Black, bounds.Left, y)
            y += CInt(bold.GetHeight(g) * row(0).Split(CChar(vbLf)).Length)
            For i As Integer = 1 To row.Length - 2 Step 2
                Dim text As String = row(i + 1)
                g.DrawString(row(i), bold, Brushes.Black, bounds.Left + 10, y)
                y += CInt(bold.GetHeight(g))
                cell.Rtf = If(text.StartsWith("{\rtf"), text, text.Replace("\", "\\"))
                y += cell.RenderTo(g, New Rectangle(bounds.Left + 20, y, bounds.Width - 20, bounds.Bottom - y))
            Next
            g.DrawLine(Pens.Gray, bounds.Left, y + 2, bounds.Right, y + 2)
            Return y - bounds.Top + 6
        End Function

    End Class

End Namespace
