Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swWindowControls

Namespace Global.Melralin.SchedulerShared

    ''' <summary>
    ''' Shows a report in a print preview that prints. Report 1 is the visit history of a
    ''' history grid: each visible row with its date cell, then the caption and text of each
    ''' visible column, under a heading with the patient's name.
    ''' </summary>
    Public Class ReportViewer
        Inherits Form

        Public WithEvents Document As New PrintDocument
        Public ReadOnly Preview As New PrintPreviewControl With {.Dock = DockStyle.Fill}
        Public WithEvents btnPrint As New Button With {.Text = "Print", .Dock = DockStyle.Top}
        Private ReadOnly _grid As C1.Win.C1FlexGrid.C1FlexGrid
        Private ReadOnly _font As Font
        Private ReadOnly _title As String
        Private _row As Integer

        Public Sub New(ByVal PatientId As Integer, ByVal ReportId As Integer, ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal FontSize As Integer, ByVal CaseId As Integer)
            _grid = grid
            _font = New Font("Microsoft Sans Serif", FontSize)
            Dim cmd As New SqlCommand("select a.first_name, a.last_name, b.case_description from patient a, cases b where a.patient_id = b.patient_id and b.patient_id = @patient_id and b.case_id = @case_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@case_id", CaseId)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            If dr.Read Then _title = swglobals.sNullToEmpty(dr(0)) & " " & swglobals.sNullToEmpty(dr(1)) & " - " & swglobals.sNullToEmpty(dr(2))
            dr.Close()
            Text = "Visit History: " & _title
            Size = New Size(900, 700)
            Document.DocumentName = _title
            Controls.Add(Preview)
            Controls.Add(btnPrint)
        End Sub

        Private Sub ReportViewer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Preview.Document = Document
        End Sub

        Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click
            Document.Print()
        End Sub

        Private Sub Document_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles Document.BeginPrint
            _row = _grid.Rows.Fixed
        End Sub

        ''' <summary>
        ''' Draws the rows that fit on the page, each as a block: the date cell, then each
        ''' visible column's caption and text, and a line under it.
        ''' </summary>
        Private Sub Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Document.PrintPage
            Dim area As Rectangle = e.MarginBounds
            Dim y As Integer = area.Top
            Dim cell As New RTFCell With {.Font = _font, .WordWrap = True}
            Using bold As New Font(_font, FontStyle.Bold)
                e.Graphics.DrawString(_title, bold, Brushes.Black, area.Left, y)
                y += CInt(bold.GetHeight(e.Graphics)) * 2
                While _row < _grid.Rows.Count
                    If _grid.Rows(_row).Visible Then
                        Dim height As Integer = RowHeight(e.Graphics, cell, _row, area.Width)
                        If y + height > area.Bottom AndAlso y > area.Top + 50 Then
                            e.HasMorePages = True
                            Exit Sub
                        End If
                        y += DrawRow(e.Graphics, cell, bold, _row, New Rectangle(area.Left, y, area.Width, area.Bottom - y))
                    End If
                    _row += 1
                End While
            End Using
        End Sub

        Private Function RowHeight(ByVal g As Graphics, ByVal cell As RTFCell, ByVal row As Integer, ByVal width As Integer) As Integer
            Using bmp As New Bitmap(1, 1), scratch As Graphics = Graphics.FromImage(bmp), bold As New Font(_font, FontStyle.Bold)
                Return DrawRow(scratch, cell, bold, row, New Rectangle(0, 0, width, 100000))
            End Using
        End Function

        Private Function DrawRow(ByVal g As Graphics, ByVal cell As RTFCell, ByVal bold As Font, ByVal row As Integer, ByVal bounds As Rectangle) As Integer
            Dim y As Integer = bounds.Top
            g.DrawString(CStr(_grid(row, 0)), bold, Brushes.Black, bounds.Left, y)
            y += CInt(bold.GetHeight(g) * CStr(_grid(row, 0)).Split(CChar(vbLf)).Length)
            For col As Integer = 1 To _grid.Cols.Count - 1
                Dim text As String = CStr(_grid(row, col))
                If Not _grid.Cols(col).Visible OrElse String.IsNullOrEmpty(text) Then Continue For
                g.DrawString(_grid.Cols(col).Caption, bold, Brushes.Black, bounds.Left + 10, y)
                y += CInt(bold.GetHeight(g))
                cell.Rtf = If(text.StartsWith("{\rtf"), text, text.Replace("\", "\\"))
                y += cell.RenderTo(g, New Rectangle(bounds.Left + 20, y, bounds.Width - 20, bounds.Bottom - y))
            Next
            g.DrawLine(Pens.Gray, bounds.Left, y + 2, bounds.Right, y + 2)
            Return y - bounds.Top + 6
        End Function

    End Class

End Namespace
