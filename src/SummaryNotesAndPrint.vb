' Loads a patient's notes, last-exam and related dates and medical history into the Summary form's
' controls from SQL queries, shows future appointments, and prints the visit history grid. Every
' query goes through ExecuteReader on the shared gDBConnection1 and is built from the current
' patient id, the visit id or the case id typed into txtCaseId. Printing depends on state other
' members leave behind: GetOfficeInfo fills the office fields used in the print header, and the
' column check boxes decide which fgHistory columns are visible when the grid is printed.
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper.dbHelper
Imports melralin.solutions.globals.swglobals

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard


    ''' <summary>
    ''' Origin 0 puts the visit's doctor notes into rtbMyNotes and any other value into txtMyNotes.
    ''' Origin 1 stops there, and any other value also rebuilds the patient's note history in
    ''' rtbNotes.
    ''' </summary>
    Private Sub LoadNotes(ByVal Origin As Integer)
        Dim dr As SqlDataReader
        Dim sNotes As String = ""
        Dim SQL As String = "select doctor_notes from phys_exam_daily_treatments where visit_id = " & VisitId.ToString
        dr = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
        ' Only the first row is used. With no row, the target box keeps its current text.
        If dr.Read Then
            If Origin = 0 Then
                rtbMyNotes.Text = sNullToEmpty(dr("doctor_notes"))
            Else
                txtMyNotes.Text = sNullToEmpty(dr("doctor_notes"))
            End If
        End If
        dr.Close()
        If Origin <> 1 Then
            ' "order by 2" sorts on create_dt, so the newest note comes first in the history.
            SQL = "select converted_notes, a.create_dt, b.description, c.name, a.screen_part_id from notes a, screen_part b, screens c where a.patient_id = " & gnCurrentPatientId.ToString & " and a.screen_part_id = b.screen_part_id and a.screen_id = c.screen_id order by 2 desc"
            dr = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
            While dr.Read
                ' Rows with empty converted_notes are skipped, so they add no heading and no
                ' separator.
                If sNullToEmpty(dr("converted_notes")) <> "" Then
                    ' Each entry is a bold "<short date> <description>" heading (\b ... \b0), a
                    ' \par line break, then the note text as-is, so any RTF control words in the
                    ' text take effect. The first entry has no leading separator, and later ones
                    ' are preceded by \par\par, which leaves a blank line between entries.
                    If sNotes = "" Then
                        sNotes = "\b " & dtNullToEmpty(dr("create_dt")).ToShortDateString & " " & sNullToEmpty(dr("description")) & "\b0 \par " & sNullToEmpty(dr("converted_notes"))
                    Else
                        sNotes = sNotes & " \par\par \b " & dtNullToEmpty(dr("create_dt")).ToShortDateString & " " & sNullToEmpty(dr("description")) & "\b0 \par " & sNullToEmpty(dr("converted_notes"))
                    End If
                End If
            End While
            dr.Close()
            ' If no note had text, rtbNotes is not touched and keeps whatever it showed before.
            If sNotes <> "" Then
                rtbNotes.Rtf = "{\rtf1 " & sNotes & "}"
            End If

        End If
    End Sub

    Private Sub GetLastExamDate()
        Dim dr As SqlDataReader
        Dim dLastExamDate As Date
        ' Finds the latest visit of the 'Exam' visit type for this patient and case.
        ' Convert.ToInt32 throws if txtCaseId does not hold an integer.
        Dim SQL As String = "select max(visit_date) from visits a, visit_type b where a.visit_type_id = b.visit_type_id and b.visit_type = 'Exam' and patient_id = " & gnCurrentPatientId.ToString & " and case_id = " & Convert.ToInt32(txtCaseId.Text).ToString
        dr = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
        If dr.Read Then
            If Not dr.IsDBNull(0) Then
                lblLastExam.Text = dtNullToEmpty(dr.Item(0)).ToShortDateString
                dLastExamDate = dtNullToEmpty(dr.Item(0))
            Else
                ' "N/A" is the marker checked below to decide whether to count later visits.
                lblLastExam.Text = "N/A"
            End If
        Else
            lblLastExam.Text = "N/A"
        End If
        dr.Close()
        If lblLastExam.Text <> "N/A" Then
            ' Format "u" starts with yyyy-MM-dd, so the first 10 characters give the exam date as
            ' a SQL date literal. Visits on any later date are counted for lblVisitsSince.
            SQL = "select count(*) from visits where patient_id = " & gnCurrentPatientId.ToString & " and case_id = " & Convert.ToInt32(txtCaseId.Text).ToString & " and visit_date > '" & dLastExamDate.ToString("u").Substring(0, 10) & "' "
            dr = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
            If dr.Read Then
                If Not dr.IsDBNull(0) Then
                    lblVisitsSince.Text = intNullToEmpty(dr.Item(0))
                Else
                    lblLastExam.Text = ""
                End If
            Else
                lblLastExam.Text = ""
            End If
            dr.Close()
        End If
    End Sub

    Private Sub LoadSummary2Dates()
        Dim dr As SqlDataReader
        Dim sSQL As String

        ' The change-plan date is looked up only when the plan box already has text. Otherwise
        ' lblPlanDate is left as it was.
        If rtbPlan.Text <> "" Then
            ' Takes the latest visit date whose soap2 row is marked 'Change Plan' for this patient
            ' and case.
            sSQL = "select max(visit_date) from visits a, soap2 b where a.visit_id = b.visit_id and b.objectiveplan = 'Change Plan' and patient_id = " & gnCurrentPatientId.ToString & " and case_id = " & Convert.ToInt32(txtCaseId.Text).ToString
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dr.Read Then
                If Not dr.IsDBNull(0) Then
                    lblPlanDate.Text = dtNullToEmpty(dr.Item(0)).ToShortDateString
                Else
                    lblPlanDate.Text = ""
                End If
            Else
                lblPlanDate.Text = ""
            End If
            dr.Close()
        End If

        If txtXRayDesc.Text <> "" Then
            ' The X-ray date comes from the visit with the highest visit_id that has a non-empty
            ' xray_desc, not from the latest visit_date. This lookup uses txtPatientId rather than
            ' the global patient id.
            sSQL = "select visit_date from visits where visit_id = "
            sSQL = sSQL & "(select max(visit_id) from visits where patient_id = " & Convert.ToInt32(txtPatientId.Text).ToString & " and case_id = " & Convert.ToInt32(txtCaseId.Text).ToString & " and xray_desc is not null and xray_desc != '')"
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dr.Read Then
                If Not dr.IsDBNull(0) Then
                    lblXrayDate.Text = dtNullToEmpty(dr.Item(0)).ToShortDateString
                Else
                    lblXrayDate.Text = ""
                End If
            Else
                lblXrayDate.Text = ""
            End If
            dr.Close()
        End If

        ' Pre-case history is put before the text already in txtMedicalHistory and post-case
        ' history after it, each joined by a line break. Calling this again adds both parts a
        ' second time.
        sSQL = "select medical_history_pre, medical_history_post from cases where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString
        Try
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dr.Read Then
                If sNullToEmpty(dr("medical_history_pre")) <> "" Then
                    txtMedicalHistory.Text = sNullToEmpty(dr("medical_history_pre")) & vbCrLf & txtMedicalHistory.Text
                End If
                If sNullToEmpty(dr("medical_history_post")) <> "" Then
                    txtMedicalHistory.Text = txtMedicalHistory.Text & vbCrLf & sNullToEmpty(dr("medical_history_post"))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem trying to obtain medical history.")
            Exit Sub
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub

    Public Sub PerformActions()

        If MyAction = "OpenNote" Then
            ' #12:00:00 AM# is the default Date value, so the jump happens only when a date was
            ' actually set. ActionToday gets the date as yyyy-MM-dd, taken from the first 10
            ' characters of the "u" format.
            If GoToDate <> #12:00:00 AM# Then
                ActionToday(1, GoToDate.ToString("u").Substring(0, 10))
            End If
        End If

    End Sub

    Private Sub pbFutureAppointments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbFutureAppointments.Click
        Dim FutureAppointmentsInfo As String = ""
        Dim dr As SqlDataReader
        Dim SQL As String = "select next_visit_dt1, next_visit_reason1, next_visit_dt2, next_visit_reason2, next_visit_dt3, next_visit_reason3 "
        SQL = SQL & " from checked_in where patient_id = " & gnCurrentPatientId.ToString
        ' Reads only the patient's most recent checked_in row, the one with the highest
        ' checked_in_id.
        SQL = SQL & " and checked_in_id = (select max(checked_in_id) from checked_in where patient_id = " & gnCurrentPatientId.ToString & ")"
        dr = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
        If dr.Read Then
            ' Each of the three slots is listed only when both its date and its reason are
            ' non-null, as "<short date><tab><reason>". Slots after the first are put on a new
            ' line, so a missing first slot leaves a leading blank line.
            If Not dr.IsDBNull(0) And Not dr.IsDBNull(1) Then
                FutureAppointmentsInfo = dtNullToEmpty(dr(0)).ToShortDateString & vbTab & sNullToEmpty(dr(1))
            End If
            If Not dr.IsDBNull(2) And Not dr.IsDBNull(3) Then
                FutureAppointmentsInfo = FutureAppointmentsInfo & vbCrLf & dtNullToEmpty(dr(2)).ToShortDateString & vbTab & sNullToEmpty(dr(3))
            End If
            If Not dr.IsDBNull(4) And Not dr.IsDBNull(5) Then
                FutureAppointmentsInfo = FutureAppointmentsInfo & vbCrLf & dtNullToEmpty(dr(4)).ToShortDateString & vbTab & sNullToEmpty(dr(5))
            End If

        End If
        dr.Close()
        If FutureAppointmentsInfo <> "" Then
            MessageBox.Show(FutureAppointmentsInfo, "Future Appointments")
        Else
            MessageBox.Show("No future appointments have been transfered to ChiroWrite at this time.", "Future Appointments")
        End If
    End Sub

    Private Sub btnScrollUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScrollUp.Click
        Dim tmpPoint As Point = fgHistory.ScrollPosition
        ' The grid's scroll offsets are zero or negative, so adding 100 pixels moves the view
        ' toward the top. The Down button subtracts 100.
        tmpPoint.Y = tmpPoint.Y + 100
        fgHistory.ScrollPosition = tmpPoint
    End Sub

    Private Sub btnScrollDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScrollDown.Click
        Dim tmpPoint As Point = fgHistory.ScrollPosition
        tmpPoint.Y = tmpPoint.Y - 100
        fgHistory.ScrollPosition = tmpPoint
    End Sub

    Private Sub cbIncludeObjective_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbIncludeObjective.CheckedChanged
        ' Hiding a column here also leaves it out of the printed history, since printing works
        ' from this grid.
        If cbIncludeObjective.Checked = True Then
            fgHistory.Cols("colObjective").Visible = True
        Else
            fgHistory.Cols("colObjective").Visible = False
        End If
    End Sub

    Private Sub cbIncludeAssessment_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbIncludeAssessment.CheckedChanged
        If cbIncludeAssessment.Checked = True Then
            fgHistory.Cols("colAssessment").Visible = True
        Else
            fgHistory.Cols("colAssessment").Visible = False
        End If
    End Sub

    Private Sub cbIncludePlan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbIncludePlan.CheckedChanged
        If cbIncludePlan.Checked = True Then
            fgHistory.Cols("colPlan").Visible = True
        Else
            fgHistory.Cols("colPlan").Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens when this box changes. SwPrint_Click reads it when printing starts.
    ''' </summary>
    Private Sub cbHistorySmallFont_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbHistorySmallFont.CheckedChanged


    End Sub

    Private Sub fgHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fgHistory.Click

    End Sub

    ''' <summary>
    ''' Uses the class-level SQL and dr fields rather than locals. It fills the chiropractor,
    ''' address and phone fields that the print header reads. If several rows match, the last one
    ''' wins. If none match, the fields keep their previous values.
    ''' </summary>
    Private Sub GetOfficeInfo()
        SQL = "select o.name, o.address1, o.city, o.state, o.zip, o.phone1, c.office_id, c.case_id "
        SQL = SQL & "from offices o, cases c "
        SQL = SQL & "where c.case_id = " & Convert.ToInt32(txtCaseId.Text).ToString & " "
        SQL = SQL & "AND o.office_id = c.office_id"
        dr = ExecuteReader(gDBConnection1, CommandType.Text, SQL)
        While dr.Read

            chiropractor = sNullToEmpty(dr.Item("name"))
            ' Address is formatted as "address1, city, state zip".
            address = sNullToEmpty(dr.Item("address1")) & ", " & sNullToEmpty(dr.Item("city")) & ", " & sNullToEmpty(dr.Item("state")) & " " & sNullToEmpty(dr.Item("zip"))
            phone = sNullToEmpty(dr.Item("phone1"))
        End While
        dr.Close()
    End Sub
    Private Sub SwPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SwPrint.Click
        Dim ReportHeader As String


        ' The small-font option sets both grids to 8 points. Otherwise both grids use the
        ' fgHistoryFont family in regular style.
        If cbHistorySmallFont.Checked = True Then
            fgHistory.Font = New Font(fgHistory.Font.FontFamily, 8)
            fgMod.Font = New Font(fgMod.Font.FontFamily, 8)
        Else
            fgHistory.Font = New Font(fgHistoryFont, FontStyle.Regular)
            fgMod.Font = New Font(fgHistoryFont, FontStyle.Regular)
        End If

        ' Style 0 prints through fgMod with a preview. Style 1 hands fgHistory to a report viewer.
        ' Any other index prints nothing.
        If printStyle.SelectedIndex = 0 Then
            ' Header is three blank lines, then the patient name and office name, the office
            ' address, the phone and today's short date, then three more blank lines.
            ReportHeader = vbCrLf & vbCrLf & vbCrLf & gnCurrentPatientName & vbTab & chiropractor & vbCrLf & address & vbCrLf & phone & vbTab & Format(Date.Now, "d") & vbCrLf & vbCrLf & vbCrLf

            fgMod.Refresh()
            fgMod.Hide()

            ' With the oldest-to-newest setting on, ModifyFlexGrid works on fgHistory sorted
            ' descending on column 6. fgHistory is then re-sorted ascending, so it stays ascending
            ' after printing.
            If gPrintTravelCardOldestToNewest = True Then
                fgHistory.Sort(SortFlags.Descending, 6)
            End If

            ModifyFlexGrid()

            If gPrintTravelCardOldestToNewest = True Then
                fgHistory.Sort(SortFlags.Ascending, 6)
            End If

            MergeFlexCells()

            ' Column 4 is hidden only for the printout. It is shown again after the modal preview
            ' closes.
            fgMod.Cols(4).Visible = False
            fgMod.PrintParameters.PrintDocument.DefaultPageSettings.Landscape = True
            fgMod.PrintParameters.Header = ReportHeader
            ' {0} and {1} are filled with the page number and the page count. The tab moves the
            ' text into a later section of the footer.
            fgMod.PrintParameters.Footer = vbTab & "Page {0} of {1}"
            fgMod.PrintParameters.PrintGridFlags = PrintGridFlags.FitToPageWidth
            fgMod.PrintParameters.PrintDocument.DocumentName = gnCurrentPatientName

            ' The preview shows fgMod's print document with navigation, search, status bar, file
            ' open, reflow, history, page, text and zoom controls hidden.
            Dim prev As New C1.Win.C1Preview.C1PrintPreviewDialog
            prev.Document = fgMod.PrintParameters.PrintDocument
            prev.PrintPreviewControl.NavigationPanelVisible = False
            prev.PrintPreviewControl.PreviewTextSearchPanel.Visible = False
            prev.PrintPreviewControl.StatusBarVisible = False
            prev.PrintPreviewControl.ToolBars.File.Open.Visible = False
            prev.PrintPreviewControl.ToolBars.File.Reflow.Visible = False
            prev.PrintPreviewControl.ToolBars.Navigation.HistoryPrev.Visible = False
            prev.PrintPreviewControl.ToolBars.Navigation.HistoryNext.Visible = False
            prev.PrintPreviewControl.ToolBars.Page.ToolStrip.Visible = False
            prev.PrintPreviewControl.ToolBars.Text.ToolStrip.Visible = False
            prev.PrintPreviewControl.ToolBars.Zoom.DropZoomFactor.Visible = False
            prev.PrintPreviewControl.ToolBars.Zoom.ZoomFactor.Visible = False
            prev.PrintPreviewControl.ToolBars.Zoom.ZoomTool.Visible = False
            prev.ShowDialog()

            fgMod.Cols(4).Visible = True
        End If


        If printStyle.SelectedIndex = 1 Then
            Dim r As Row
            ' Tabs in the treatments column are replaced with spaces in the grid cells themselves,
            ' so the on-screen grid keeps the change after the report.
            For Each r In fgHistory.Rows
                r.Item("colTreatments") = Replace(r.Item("colTreatments"), vbTab, " ")
            Next

            If gPrintTravelCardOldestToNewest = True Then
                fgHistory.Sort(SortFlags.Descending, 6)
            End If

            ' The viewer gets the patient id, fgHistory, the grid's font size rounded to an
            ' integer and the case id. BuildPatientHistory runs after the viewer is created and
            ' before it is shown.
            Dim rpt As New SchedulerShared.ReportViewer(PatientId, 1, fgHistory, CInt(fgHistory.Font.Size), Convert.ToInt32(txtCaseId.Text))
            BuildPatientHistory()
            rpt.StartPosition = FormStartPosition.CenterScreen
            rpt.ShowDialog()
        End If

    End Sub

End Class
