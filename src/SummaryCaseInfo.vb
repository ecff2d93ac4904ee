' Fills the case-summary view of a patient form from the database: diagnosis text, treatment plan
' as RTF, management plan and x-ray description. Each comes from the newest visit of the current
' patient and case that holds that kind of data. It also picks the case-type picture for the ink
' panel and reads the chosen visit's type, workflow id, case and date. Its event handlers open the
' workflow and calendar windows and fill each summary tab the first time it is shown.
' GetLastVisitInfo may overwrite CaseId and sets WfId, VisitDt and DiagnosisComments, which
' LoadDiagnosis, LoadPlanInfo and btnExam_Click then read.
Imports System.IO
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.ChiroWrite.patient
Imports Melralin.Solutions.swWindowControls

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    Private Sub LoadDiagnosis()
        Dim bFirst As Boolean = True
        Dim sDiagnosisString As String
        Dim sFirstExamDates As String
        txtDiagnosis.Text = ""

        'link to get description from the diagnosis table for each on visit
        Dim strSql As String = "select b.code, b.description, b.diagnostic_id from phys_exam_diagnosis a, diagnostic_codes b where a.diagnostic_id = b.diagnostic_id and visit_id = "
        ' The subquery picks the highest visit_id among this patient's visits in this case that
        ' have at least one diagnosis row, so only that visit's diagnoses are listed, in their
        ' sequence_no order; the patient id text must convert to an integer.
        strSql += "(select max(a.visit_id) from visits a, phys_exam_diagnosis b where a.patient_id = " & CInt(txtPatientId.Text).ToString
        strSql += " and case_id = " & CaseId.ToString
        strSql += " and a.visit_id = b.visit_id ) order by a.sequence_no"

        Dim rdr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)

        While rdr.Read()
            ' For a row taking this branch, a second query counts this patient's case visits
            ' carrying the same diagnostic_id and finds the earliest visit date. It runs on the
            ' second connection because rdr still holds the first one open.
            If bFirst Then
                strSql = "select count(*), min(visit_date) from visits a, phys_exam_diagnosis b where  a.patient_id = " & CInt(txtPatientId.Text).ToString
                strSql += " and case_id = " & CaseId.ToString
                strSql += " and a.visit_id = b.visit_id and diagnostic_id = " & rdr("diagnostic_id").ToString
                Dim rdr2 As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, strSql)
                rdr2.Read()
                ' The count and the short date are joined with " - ", so a diagnosis seen on 3
                ' visits gives "3 - " followed by the earliest visit date.
                sFirstExamDates = rdr2(0).ToString & " - " & dtNullToEmpty(rdr2(1)).ToShortDateString
                rdr2.Close()
                ' The string starts as Nothing, which VB compares equal to "", so the first row
                ' starts the text and later rows are added after a CrLf; fields within a row are
                ' tab-separated.
                If sDiagnosisString = "" Or sDiagnosisString = Nothing Then
                    sDiagnosisString = sNullToEmpty(rdr(0)) & ControlChars.Tab & sFirstExamDates & ControlChars.Tab & sNullToEmpty(rdr(1))
                Else
                    sDiagnosisString = sDiagnosisString & ControlChars.CrLf & _
                        sNullToEmpty(rdr(0)) & ControlChars.Tab & sFirstExamDates & ControlChars.Tab & sNullToEmpty(rdr(1))
                End If
            Else
                If sDiagnosisString = "" Or sDiagnosisString = Nothing Then
                    sDiagnosisString = sNullToEmpty(rdr(0)) & ControlChars.Tab & sNullToEmpty(rdr(1))
                Else
                    sDiagnosisString = sDiagnosisString & ControlChars.CrLf & _
                        sNullToEmpty(rdr(0)) & ControlChars.Tab & sNullToEmpty(rdr(1))
                End If
            End If
        End While
        rdr.Close()

        ' With no diagnosis rows the string stays Nothing and the box keeps the empty text set at
        ' the start.
        If Not sDiagnosisString = Nothing Then
            txtDiagnosis.Text = sDiagnosisString
        End If

        ' DiagnosisComments, read from the visit row by GetLastVisitInfo, goes on its own line
        ' after the codes, or stands alone when there are none.
        If DiagnosisComments <> "" Then
            If txtDiagnosis.Text = "" Then
                txtDiagnosis.Text = DiagnosisComments
            Else
                txtDiagnosis.Text = txtDiagnosis.Text + vbCrLf + DiagnosisComments
            End If
        End If
    End Sub

    Private Sub LoadPlanInfo()
        rtbPlan.Rtf = ""

        ' The treatments come from the newest visit of this patient and case that has any
        ' treatment rows, sorted by the second column, the treatment description.
        Dim strSql As String = "select a.treatment_id, description, a.freq_count, a.freq_time, a.freq_duration, a.freq, a.freq_duration_span, a.diagnostic_id, a.purpose from phys_exam_treatments a, treatments b where a.visit_id = "
        strSql += "(select max(a.visit_id) from visits a where patient_id = " & PatientId.ToString
        strSql += " and case_id = " & CaseId.ToString
        strSql += " and exists(select * from phys_exam_treatments b where a.visit_id = b.visit_id)) and a.treatment_id = b.treatment_id order by 2"

        Dim rdr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)
        Dim PlanString As String
        Dim sDiagnosisName As String
        Dim nDiagnosis_Id As Integer
        While rdr.Read()
            ' An id of zero or less gives an empty diagnosis name; a positive id is passed on as
            ' its number in text.
            nDiagnosis_Id = intNullToEmpty(rdr("diagnostic_id"))
            If nDiagnosis_Id > 0 Then
                sDiagnosisName = nDiagnosis_Id.ToString
            Else
                sDiagnosisName = ""
            End If
            If PlanString = "" Or PlanString = Nothing Then
                PlanString = FormatSelectedTreatment(sNullToEmpty(rdr("description")), sNullToEmpty(rdr("freq_count")), sNullToEmpty(rdr("freq")), sNullToEmpty(rdr("freq_time")), sNullToEmpty(rdr("freq_duration")), _
                    sNullToEmpty(rdr("freq_duration_span")), sDiagnosisName, sNullToEmpty(rdr("purpose")), 2)
            Else
                ' Entries are joined with the RTF paragraph control " \par" because the whole text
                ' is later wrapped as an RTF document.
                PlanString = PlanString & " \par" & FormatSelectedTreatment(sNullToEmpty(rdr("description")), sNullToEmpty(rdr("freq_count")), sNullToEmpty(rdr("freq")), sNullToEmpty(rdr("freq_time")), sNullToEmpty(rdr("freq_duration")), _
                    sNullToEmpty(rdr("freq_duration_span")), sDiagnosisName, sNullToEmpty(rdr("purpose")), 2)
            End If
        End While
        rdr.Close()

        'check if there are plan comments in the plan
        strSql = "select plan_comments from soap where visit_id = "
        strSql += "(select max(a.visit_id) from visits a where patient_id = " & PatientId.ToString
        strSql += " and case_id = " & CaseId.ToString
        strSql += " and exists(select * from phys_exam_treatments b where a.visit_id = b.visit_id))"

        rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)
        Dim Comments As String
        While rdr.Read
            Comments = sNullToEmpty(rdr("plan_comments"))
            If Comments <> Nothing And Comments <> "" Then
                If PlanString = "" Or PlanString = Nothing Then
                    PlanString = Comments
                Else
                    ' Three \par marks put blank lines between the treatments and the comment, so
                    ' two treatments and a comment give "T1 \par T2 \par \par \par C".
                    PlanString = PlanString & " \par \par \par " & Comments
                End If
            End If
        End While
        rdr.Close()

        ' Without treatments or comments the box keeps the empty RTF set at the start.
        If PlanString <> Nothing And PlanString <> "" Then
            rtbPlan.Rtf = "{\rtf1 " & PlanString & "}"
        End If
    End Sub

    Private Sub LoadManagementPlan()
        txtManagementPlan.Text = ""
        'I don't know that we can get the management from the phys exam, due to possible mulitiples, by who
        Dim strSql As String = "select management_plan from visits where visit_id = "
        ' This selects the newest visit of the patient and case whose management_plan is neither
        ' null nor empty, so an older plan is shown when later visits left it blank; the case id
        ' here is read from the text box.
        strSql += "(select max(visit_id) from visits where patient_id = " & CInt(txtPatientId.Text).ToString
        strSql += " and case_id = " & CInt(txtCaseId.Text).ToString
        strSql += " and management_plan is not null and management_plan != '')"

        Dim rdr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)
        ' With no such visit the box stays empty.
        If rdr.Read Then
            txtManagementPlan.Text = sNullToEmpty(rdr(0))
        End If
        rdr.Close()
    End Sub

    Private Sub LoadXRay()
        txtXRayDesc.Text = ""
        Dim strSql As String = "select xray_desc from visits where visit_id = "
        ' Same pattern as the management plan: the newest visit with a non-empty xray_desc
        ' supplies the text.
        strSql += "(select max(visit_id) from visits where patient_id = " & CInt(txtPatientId.Text).ToString
        strSql += " and case_id = " & CInt(txtCaseId.Text).ToString
        strSql += " and xray_desc is not null and xray_desc != '')"

        Dim rdr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)
        If rdr.Read Then
            txtXRayDesc.Text = sNullToEmpty(rdr(0))
        End If
        rdr.Close()
    End Sub

    Private Sub pbExpandContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbExpandContract.Click
        ' In notes mode the button only swaps the notes box and the picture; otherwise it toggles
        ' the picture panel between an enlarged size and its stored size.
        If gDisplayMyNotesInsteadOfImage Then
            If txtMyNotes.Visible Then
                txtMyNotes.Visible = False
                picMain.Visible = True
            Else
                txtMyNotes.Visible = True
                picMain.Visible = False
            End If
        Else

            ' The button caption doubles as the state: "Expand" means the panel is at its normal
            ' size.
            If pbExpandContract.Text = "Expand" Then
                pnlPicture.Width = 632
                pnlPicture.Height = 553
                pbExpandContract.Text = "Shrink"

                ipMain.Visible = True
                picMain.Visible = False
                ' Bringing the enlarged panel to the front lets it cover neighbouring controls.
                pnlPicture.BringToFront()
            Else
                ipMain.Visible = False
                picMain.Visible = True
                pnlPicture.Width = _PanelWidth
                pnlPicture.Height = _PanelHeight
                pbExpandContract.Text = "Expand"
            End If
        End If
    End Sub

    Private Sub LoadCorrectImage()
        Dim newImage As Image = Nothing
        Dim rdr As SqlClient.SqlDataReader = Nothing
        ' A selected case type takes the preloaded image at the same index, so gCaseImages must be
        ' in the combo's item order.
        If cmbCaseType.SelectedIndex <> -1 Then
            ' use in memory image instead of the database image for faster response
            newImage = gCaseImages.Item(cmbCaseType.SelectedIndex)
        ElseIf BindingContext(myDataset, ZTableName).Current("case_type_id") > 0 Then
            Try
                ' With nothing selected, a positive case_type_id on the bound row leads to loading
                ' the picture file named in case_type.
                Dim sql As String = "select picture_path from case_type where case_type_id=" & BindingContext(myDataset, ZTableName).Current("case_type_id").ToString
                rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
                ' If several rows have a readable file, the last one read supplies the image.
                While rdr.Read
                    If sNullToEmpty(rdr("picture_path")) <> Nothing And sNullToEmpty(rdr("picture_path")) <> "" Then
                        'check existence of file
                        If File.Exists(sNullToEmpty(rdr("picture_path"))) Then
                            ' The copy needs no open file; the stream is closed on a failed load too.
                            Using Stream As New FileStream(sNullToEmpty(rdr("picture_path")), FileMode.Open, FileAccess.Read), picture As Image = Image.FromStream(Stream)
                                newImage = New Bitmap(picture)
                            End Using
                        End If
                    End If
                End While
                rdr.Close()
            Catch ex As Exception
                ' Any failure while querying or loading leaves no image, so the default bitmap is
                ' used below.
                newImage = Nothing
            Finally
                ' Closing here also covers the path where an exception skipped the earlier Close.
                If Not rdr Is Nothing Then
                    rdr.Close()
                End If
            End Try
        End If
        ' When no case picture was found, the original ink bitmap is shown and bExternalImage is
        ' cleared.
        If newImage IsNot Nothing Then
            ipMain.Image = newImage
            ipMain.bExternalImage = True
        Else
            ipMain.Image = OrigInkBmp
            ipMain.bExternalImage = False
        End If
    End Sub

    Private Sub GetLastVisitInfo()
        Dim strSql As String = "select visit_type, wf_id, case_id, visit_date, Diagnosis from visits a, visit_type b where visit_id = " & VisitId.ToString
        strSql += " and patient_id = " & PatientId.ToString
        strSql += " and a.visit_type_id = b.visit_type_id "

        Dim rdr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)

        Dim VisitType As String
        If rdr.Read() Then
            VisitType = sNullToEmpty(rdr(0))
            WfId = intNullToEmpty(rdr(1))
            ' A zero case id on the visit row leaves CaseId as it was.
            If intNullToEmpty(rdr(2)) <> 0 Then
                If VisitId = -4 Then
                    'do nothing if its the last
                Else
                    CaseId = intNullToEmpty(rdr(2))
                End If
            End If
            ' VisitDt and DiagnosisComments are kept for btnExam_Click and LoadDiagnosis.
            VisitDt = dtNullToEmpty(rdr(3))
            DiagnosisComments = sNullToEmpty(rdr("Diagnosis"))
        End If
        rdr.Close()

        ' In this mode the type and WfId are replaced from the gQuixoteVisitId row; if that row is
        ' missing, the button still takes the visit type read above.
        If gRunningQuixote Then
            strSql = "select visit_type, wf_id from visits a, visit_type b where visit_id = " & gQuixoteVisitId.ToString
            strSql += " and a.visit_type_id = b.visit_type_id "
            rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)
            If rdr.Read() Then
                VisitType = sNullToEmpty(rdr(0))
                WfId = intNullToEmpty(rdr(1))
            End If
            rdr.Close()
            'we reset the name of the button
            If VisitType <> Nothing And VisitType <> "" Then
                btnExam.Text = VisitType
            End If
        End If
    End Sub

    Private Sub btnExam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExam.Click
        ' The visit id, case and date are placed in globals before the workflow window is created.
        If gRunningQuixote Then
            gnCurrentVisitId = gQuixoteVisitId
        Else
            gnCurrentVisitId = CurrentVisitId
        End If
        gnCurrentCaseId = CaseId
        gCurrentVisitDate = VisitDt
        ' A WfId of 0 is replaced with -1 before it is passed to the WorxFlow constructor.
        If WfId = 0 Then
            WfId = -1
        End If

        Dim wf As New Melralin.Solutions.WorxFlow.WorxFlow(WfId)
        CenterWindowInTab(wf)
        wf.Show()

    End Sub

    Private Sub pbVisitDates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbVisitDates.Click
        ' The calendar opens for the current patient and case, centred in the tab area.
        Dim pc As New PatientCalendar(Nothing, PatientId, CaseId)
        CenterWindowInTab(pc)
        pc.Show()
    End Sub

    Private Sub SwTabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SwTabControl1.SelectedIndexChanged
        ' History is refreshed on every tab change, while each tab's heavier content is built only
        ' the first time that tab is selected, tracked by its _loaded flag.
        RefreshHistory()
        If (Not _loadedSummary2Dates) And SwTabControl1.SelectedIndex = 1 Then
            LoadSummary2Dates()
            _loadedSummary2Dates = True
        ElseIf (Not _loadedVisitHistory) And SwTabControl1.SelectedIndex = 2 Then
            ' The visit history starts with a from-date 30 days before now, set before its first
            ' build.
            dtpFromDt.Value = Now.AddDays(-30)
            BuildPatientHistory()
            _loadedVisitHistory = True
        ElseIf (Not _loadedTrends) And SwTabControl1.SelectedIndex = 3 Then
            ' The chart is reset before the complaint trends are drawn into it.
            C1Chart1.Reset()
            BuildGraphComplaints()
            _loadedTrends = True
        ElseIf (Not _loadedNotes) And SwTabControl1.SelectedIndex = 4 Then
            LoadNotes(0)
            _loadedNotes = True
        End If
        ' The scroll buttons are shown only while the visit-history tab is selected.
        If SwTabControl1.SelectedIndex = 2 Then
            btnScrollDown.Visible = True
            btnScrollUp.Visible = True
        Else
            btnScrollDown.Visible = False
            btnScrollUp.Visible = False
        End If
    End Sub
End Class
