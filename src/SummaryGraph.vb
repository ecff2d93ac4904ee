Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Melralin.Solutions.globals.swglobals

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' The visit column behind each fixed item of the Trends list.
    ''' </summary>
    Private Shared ReadOnly GraphVisitColumns As New Dictionary(Of String, String) From {
        {"Overall Pain", "overall_pain"}, {"Overall Health", "overall_health"}, {"Oswestry", "oswestry"},
        {"Neck Disability", "neck_disability"}, {"Roland Morris", "roland_morris"}, {"(PDQ) Pain Disability", "pdq"}}

    ''' <summary>
    ''' Fills VisitIds and VisitDates with the case's visits, oldest first, and lists the dates
    ''' in From (oldest first) and To (newest first), so index 0 of both spans the whole case.
    ''' </summary>
    Private Sub loadVisitDates()
        VisitIds.Clear()
        VisitDates.Clear()
        cmbFromDt.Items.Clear()
        cmbToDt.Items.Clear()
        Dim cmd As New SqlCommand("select visit_id, visit_date from visits where patient_id = @patient_id and case_id = @case_id order by visit_date, visit_id", gDBConnection1)
        cmd.Parameters.AddWithValue("@patient_id", PatientId)
        cmd.Parameters.AddWithValue("@case_id", CaseId)
        Dim dr As SqlDataReader = cmd.ExecuteReader()
        While dr.Read
            VisitIds.Add(dr.GetInt32(0))
            VisitDates.Add(dtNullToEmpty(dr(1)))
        End While
        dr.Close()
        For i As Integer = 0 To VisitDates.Count - 1
            cmbFromDt.Items.Add(CStr(VisitDates(i)))
            cmbToDt.Items.Add(CStr(VisitDates(VisitDates.Count - 1 - i)))
        Next
        If VisitDates.Count > 0 Then
            cmbFromDt.SelectedIndex = 0
            cmbToDt.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Draws one line per checked item over the visits from From to To; a visit without a value
    ''' is a hole in the line.
    ''' </summary>
    Private Sub pbGraph_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbGraph.Click
        If cmbFromDt.SelectedIndex < 0 Or cmbToDt.SelectedIndex < 0 Then Exit Sub
        Dim first As Integer = cmbFromDt.SelectedIndex
        Dim last As Integer = VisitDates.Count - 1 - cmbToDt.SelectedIndex
        If first > last Then
            Dim t As Integer = first : first = last : last = t
        End If
        Dim ids As New List(Of Integer)
        GraphVisitDates.Clear()
        For i As Integer = first To last
            ids.Add(CInt(VisitIds(i)))
            GraphVisitDates.Add(VisitDates(i))
        Next

        C1Chart1.Reset()
        Dim group As C1.Win.C1Chart.ChartGroup = C1Chart1.ChartGroups.Group0
        group.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        group.ChartData.Hole = hole_value
        C1Chart1.Header.Text = If(rbPain.Checked, "Pain", "Symptoms")
        C1Chart1.Legend.Visible = True
        C1Chart1.ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
        C1Chart1.ChartArea.AxisX.AnnotationRotation = 45
        Dim x(ids.Count - 1) As Single
        For i As Integer = 0 To ids.Count - 1
            x(i) = i
            C1Chart1.ChartArea.AxisX.ValueLabels.Add(i, CDate(GraphVisitDates(i)).ToShortDateString)
        Next

        GraphCount = 0
        For r As Integer = 0 To fgGraphComplaintAreas.Rows.Count - 1
            For c As Integer = 0 To fgGraphComplaintAreas.Cols.Count - 1
                Dim label As String = CStr(fgGraphComplaintAreas(r, c))
                If label = "" OrElse fgGraphComplaintAreas.GetCellCheck(r, c) <> C1.Win.C1FlexGrid.CheckEnum.Checked Then Continue For
                Dim series As C1.Win.C1Chart.ChartDataSeries = group.ChartData.SeriesList.AddNewSeries()
                series.Label = label
                series.X.CopyDataIn(x)
                series.Y.CopyDataIn(GraphValues(label, r * 4 + c, ids))
                GraphCount += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' The values of one Trends item at the given visits: a fixed item's visit column, or the
    ''' pain or symptom level of the complaint area at position areaIndex of GraphComplaintAreas.
    ''' </summary>
    Private Function GraphValues(ByVal label As String, ByVal areaIndex As Integer, ByVal ids As List(Of Integer)) As Single()
        Dim cmd As SqlCommand
        If GraphVisitColumns.ContainsKey(label) Then
            cmd = New SqlCommand("select visit_id, " & GraphVisitColumns(label) & " from visits where patient_id = @patient_id and case_id = @case_id", gDBConnection1)
        Else
            cmd = New SqlCommand("select visit_id, " & If(rbPain.Checked, "pain_level", "symptom_level") & " from patient_complaints where patient_id = @patient_id and case_id = @case_id and image_areas_id = @image_areas_id", gDBConnection1)
            cmd.Parameters.AddWithValue("@image_areas_id", GraphComplaintAreas(areaIndex))
        End If
        cmd.Parameters.AddWithValue("@patient_id", PatientId)
        cmd.Parameters.AddWithValue("@case_id", CaseId)
        Dim values(ids.Count - 1) As Single
        For i As Integer = 0 To values.Length - 1
            values(i) = hole_value
        Next
        Dim dr As SqlDataReader = cmd.ExecuteReader()
        Dim v As Single
        While dr.Read
            If ids.Contains(dr.GetInt32(0)) AndAlso Single.TryParse(sNullToEmpty(dr(1)), v) Then values(ids.IndexOf(dr.GetInt32(0))) = v
        End While
        dr.Close()
        Return values
    End Function

    ''' <summary>
    ''' Prints the chart, landscape, through a preview: its image, shaped as on the screen, as
    ''' wide as the margins allow, at 200 dpi (page units are hundredths of an inch).
    ''' </summary>
    Private Sub pbGraphPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbGraphPrint.Click
        Dim doc As New PrintDocument
        doc.DocumentName = gnCurrentPatientName
        doc.DefaultPageSettings.Landscape = True
        AddHandler doc.PrintPage, Sub(s As Object, pe As PrintPageEventArgs)
                                      Dim r As Rectangle = pe.MarginBounds
                                      r.Height = Math.Min(r.Height, r.Width * C1Chart1.Height \ C1Chart1.Width)
                                      r.Width = Math.Min(r.Width, r.Height * C1Chart1.Width \ C1Chart1.Height)
                                      Using img As Image = C1Chart1.GetImage(New Size(r.Width * 2, r.Height * 2))
                                          pe.Graphics.DrawImage(img, r)
                                      End Using
                                  End Sub
        Dim prev As New C1.Win.C1Preview.C1PrintPreviewDialog
        prev.Document = doc
        prev.ShowDialog()
    End Sub

End Class
