' Loads a patient's active cases into the case combo box, with parallel lists holding each entry's
' case id, provider id and visit count, and reloads the screen for whichever case gets selected.
' Choosing a case, either by the user or automatically on a launch from the Scheduler, finds the
' latest visit of that case, clears the lazily loaded sections and reruns the form load. Alerts
' are gathered from patient and case alert rows by their occurrence rules into one list, with case
' alert ids negated, and each one opens its own viewer. Smaller handlers toggle check cells in the
' complaint area grid and fill the subluxation grid for the current visit.
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports C1.Win.C1Chart
Imports System.Data.SqlClient
Imports Melralin.SystemFramework
Imports Melralin.SystemFramework.Data
Imports System.Drawing.Printing
Imports C1.Win.C1Report
Imports Melralin.SystemFramework.Cryptography
Imports Melralin.WorxFlow.Stencil
Imports Melralin.Solutions.Globals
Imports Melralin.Solutions.swDBHelper
Imports Microsoft.Ink
Imports C1.Win.C1PrintDocument
Imports C1.Win.C1Preview
Imports Melralin.Solutions.chirowrite.patient
Imports Melralin.Solutions.chirowrite.WorxFlow
Imports Melralin.SystemFramework.ComponentModel
Imports Melralin.Solutions.swWindowControls

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Global Variables"

#End Region

    Private Sub loadCases()
        '*****************************************************************************************
        'Description:   Load all Cases to the combo box, with newest at the top
        '
        'Parameters:    None
        '
        'Returns:       None
        '*****************************************************************************************
        Dim sSQL As String
        ' Counts rows as they are read, so it matches the combo box index of the case on that row.
        Dim Row As Integer = 0
        Dim SelectedRow As Integer
        Dim bSelected As Boolean
        Dim InitialDesc As String
        Dim UserDesc As String
        Dim CaseLabel As String
        Dim dataReader As SqlDataReader

        ' The left join gives a case with no visits one row, with a null first visit date and a
        ' count of 1, so the count alone cannot tell no visits from one visit. Ordering by case_id
        ' descending puts the newest case first.
        sSQL = "select a.case_id, a.provider_id, b.description case_desc, case_description, start_visit_count_at, min(d.visit_date) visit_date, max(d.visit_date) max_date, count(*) cnt, visit_count_start_dt " & _
            " from cases a " & _
            " left outer join case_type b on a.case_type_id = b.case_type_id " & _
            " left outer join visits d on a.patient_id = d.patient_id and a.case_id = d.case_id " & _
            " where a.patient_id = " & gnCurrentPatientId.ToString & _
            "  and (a.status is null or a.status != 'InActive') " & _
            " group by a.case_id, a.provider_id, b.description, case_description, start_visit_count_at, visit_count_start_dt order by 1 desc"
        dataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        While dataReader.Read()
            ' These lists are filled in the same order as the combo box items, and the selection
            ' handler reads them by SelectedIndex, so the three lists and the items must stay
            ' aligned.
            _CaseId.Add(dataReader("case_id"))
            InitialDesc = sNullToEmpty(dataReader("case_desc"))
            UserDesc = sNullToEmpty(dataReader("case_description"))
            _CaseProviderId.Add(intNullToEmpty(dataReader("provider_id")))
            ' Column 5 is the first visit date, so a count of 1 with a null date means the case
            ' has no visits and its count is 0.
            If intNullToEmpty(dataReader("cnt")) = 1 And dataReader.IsDBNull(5) Then
                _CaseCount.Add(0)
            Else
                Dim dtStartVisitCount As Date
                Dim StartVisitCount As Integer
                Dim Count As Integer
                dtStartVisitCount = dtNullToEmpty(dataReader("visit_count_start_dt"))
                ' A date that comes back as year 1 is treated as unset; otherwise the count comes
                ' from the visits on or after the start date.
                If dtStartVisitCount.ToString("u").Substring(0, 10) <> "0001-01-01" Then
                    Count = GetVisitCountFromStartDate(intNullToEmpty(dataReader("case_id")))
                    _CaseCount.Add(Count)
                Else
                    Count = intNullToEmpty(dataReader("cnt"))
                    ' The visit numbering continues from start_visit_count_at: with 5 visits and a
                    ' start of 10, the count is 5 + 9 = 14, so the first visit counts as 10.
                    StartVisitCount = intNullToEmpty(dataReader("start_visit_count_at"))
                    If StartVisitCount > 0 Then StartVisitCount -= 1
                    _CaseCount.Add(Count + StartVisitCount)
                End If

            End If
            'Use User Description if available
            If UserDesc <> "" Then
                CaseLabel = UserDesc
            Else
                CaseLabel = InitialDesc
            End If
            ' A midnight literal with no date is the default Date, which stands here for a missing
            ' date. The last visit date is appended before the first visit date.
            If dtNullToEmpty(dataReader("max_date")) <> #12:00:00 AM# Then

                CaseLabel += ",  Last: " & CType(dataReader("max_date"), Date).ToShortDateString
            End If

            If dtNullToEmpty(dataReader("visit_date")) <> #12:00:00 AM# Then
                CaseLabel += ",  First: " & CType(dataReader("visit_date"), Date).ToShortDateString
            End If

            ' Once a Scheduler launch has set loadedFromScheduler, later calls leave the combo
            ' items as they are.
            If Not loadedFromScheduler Then cmbCases.Items.Add(CaseLabel)

            ' The case already held in CaseId is reselected, and its provider becomes the current
            ' one.
            If CaseId = dataReader.GetInt32(0) Then
                SelectedRow = Row
                CaseProviderId = intNullToEmpty(dataReader("provider_id"))
                bSelected = True
            End If
            Row += 1
        End While
        dataReader.Close()

        If bSelected Then
            ' Setting SelectedIndex raises SelectedIndexChanged, which reloads the case only when
            ' bLoading is False.
            cmbCases.SelectedIndex = SelectedRow
        ElseIf cmbCases.Items.Count > 0 Then
            ' A patient with no active case keeps an empty list with nothing selected.
            cmbCases.SelectedIndex = 0
            ' With no matching case, the newest case becomes the current one.
            CaseId = _CaseId(0)
        End If
        'We need to find out if we were launched from the Scheduler.  THEN, we need to autoload the first visit
        If VisitId = -4 And cmbCases.SelectedIndex > -1 Then
            loadedFromScheduler = True
            txtCaseId.Text = _CaseId.Item(cmbCases.SelectedIndex).ToString
            CaseId = _CaseId.Item(cmbCases.SelectedIndex)
            CaseProviderId = _CaseProviderId.Item(cmbCases.SelectedIndex)
            RefreshScreenForNewCase(cmbCases, New System.EventArgs)
            GetOfficeInfo()
        End If
    End Sub
    ''' <summary>
    ''' Copies the chosen entry's case id and provider from the parallel lists, then rebuilds the
    ''' screen for that case.
    ''' </summary>
    Private Sub cmbCases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCases.SelectedIndexChanged
        If Not bLoading Then
            txtCaseId.Text = _CaseId.Item(cmbCases.SelectedIndex).ToString
            CaseId = _CaseId.Item(cmbCases.SelectedIndex)
            CaseProviderId = _CaseProviderId.Item(cmbCases.SelectedIndex)
            RefreshScreenForNewCase(sender, e)
            GetOfficeInfo()
        End If
    End Sub

    Private Sub RefreshScreenForNewCase(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sSQL As String
        'Get Visit Info
        Dim drVisitId As SqlDataReader
        Dim iCaseId As Integer

        ' If the text does not parse, iCaseId stays 0, and the queries below then match case_id 0.
        Integer.TryParse(txtCaseId.Text, iCaseId)

        'Get the VisitId
        sSQL = "select max(visit_id) from visits where patient_id = " & PatientId.ToString & " and case_id = " & iCaseId.ToString
        drVisitId = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        If drVisitId.Read Then
            VisitId = intNullToEmpty(drVisitId.Item(0))
        Else
            VisitId = -1
        End If
        drVisitId.Close()
        'Clear out the history info
        fgHistory.Rows.RemoveRange(1, fgHistory.Rows.Count - 1)
        Me.C1Chart1.Reset()
        ' Clearing these flags makes each lazily loaded section reload for the new visit; the
        ' dates that section sets only when the case has them are cleared with them.
        lblPlanDate.Text = "" : lblXrayDate.Text = ""
        _loadedVisitHistory = False
        _loadedTrends = False
        _loadedSummary2Dates = False
        _loadedNotes = False
        sSelectSQL = ""
        sWhereSQL = ""
        myDataset = New DataSet
        ClearBinds(Me)

        ' Fresh Ink objects drop the strokes of the previous visit, and the live picture replaces
        ' their flattened image until LoadComplete flattens the new case's strokes.
        inkForm = New Ink
        ' A new Ink object per form drops the strokes drawn for the earlier visit.
        inkForm2 = New Ink
        picMain.Visible = False : ipMain.Visible = True

        ' Complaints are counted for the new visit only, and ComplaintsAvailable is set from
        ' whether any exist.
        sSQL = "select count(*) from patient_complaints where patient_id = " & PatientId.ToString & " and case_id = " & iCaseId.ToString & " and visit_id = " & VisitId.ToString
        Dim iCount As Integer
        Dim dr As SqlDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        If dr.Read Then
            iCount = intNullToEmpty(dr(0))
            If iCount > 0 Then
                ComplaintsAvailable = True
            Else
                ComplaintsAvailable = False
            End If
        Else
            ComplaintsAvailable = False
        End If
        dr.Close()

        ' The form load runs last, so it rebuilds against the new VisitId and the reset flags and
        ' data set; then the tab on show reloads, the others when they are chosen.
        Me.swfrmStandard_Load(sender, e)
        SwTabControl1_SelectedIndexChanged(sender, e)
    End Sub


    ''' <summary>
    ''' Clicking a cell flips its check state. A MouseRow below 0 means the click was outside the
    ''' data rows, and nothing changes.
    ''' </summary>
    Private Sub fgGraphComplaintAreas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgGraphComplaintAreas.Click
        If fgGraphComplaintAreas.MouseRow < 0 Then Exit Sub
        If fgGraphComplaintAreas.GetCellCheck(fgGraphComplaintAreas.MouseRow, fgGraphComplaintAreas.MouseCol) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
            fgGraphComplaintAreas.SetCellCheck(fgGraphComplaintAreas.MouseRow, fgGraphComplaintAreas.MouseCol, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
        Else
            fgGraphComplaintAreas.SetCellCheck(fgGraphComplaintAreas.MouseRow, fgGraphComplaintAreas.MouseCol, C1.Win.C1FlexGrid.CheckEnum.Checked)
        End If
    End Sub

    Private Sub fgGraphComplaintAreas_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgGraphComplaintAreas.BeforeEdit
        ' Cancelling every edit keeps the grid's own editor closed, so the Click handler above is
        ' what changes the checks.
        e.Cancel = True

    End Sub

    ''' <summary>
    ''' Patient and case alerts that apply are gathered first, then case-type alerts of negative
    ''' type; each id gets its own non-modal AlertViewer.
    ''' </summary>
    Public Sub LaunchAlerts()
        Dim AlertIds As New ArrayList
        Dim AlertIdsCase As New ArrayList
        Dim Counter As Integer

        ' AlertIds comes back with patient alert ids as they are and case alert ids negated, so
        ' one list holds both kinds, told apart by sign.
        GetAlerts(PatientId, AlertIds, 1, 1)

        If AlertIds.Count > 0 Then
            While Counter < AlertIds.Count
                Dim Viewer As New AlertViewer(PatientId, AlertIds(Counter), 1)
                Viewer.Show()
                Counter += 1
            End While
        End If

        GetAlerts(PatientId, AlertIdsCase, 1, 2)

        Counter = 0
        If AlertIdsCase.Count > 0 Then
            While Counter < AlertIdsCase.Count
                Dim Viewer As New AlertViewer(PatientId, AlertIdsCase(Counter), 1)
                Viewer.Show()
                Counter += 1
            End While
        End If
    End Sub
    ''' <summary>
    ''' Appends the ids of the alerts due now to AlertIds. "Next Time" and "Every Time" always
    ''' qualify, "After ? Date" needs a start date at or before now, and "Between ? Dates" needs
    ''' both dates set with now between them, inclusive. Any other occurs value adds nothing, and
    ''' patient alerts have no "Every ? Visits" branch.
    ''' </summary>
    Private Sub GetAlerts(ByVal PatientId As Integer, ByRef AlertIds As ArrayList, ByVal Show As Integer, ByVal AlertType As Integer)
        Dim sSQL As String

        Dim drAlert As SqlDataReader
        Dim drCount As SqlDataReader
        Dim sql As String
        Dim Count As Integer
        Dim Remainder As Double
        Dim bDisplay As Boolean
        Dim Data() As String
        ' The delimiter array for Split holds a single comma.
        Dim sDelimiter(0) As Char
        Dim Counter1 As Integer
        sDelimiter(0) = ","c


        'patient alerts
        ' Type 1 takes positive alert types shown on patient selection. Any other type takes
        ' negative alert types whatever their show_when.
        If AlertType = 1 Then
            sSQL = "select alert_id, occurs, counter, start_dt, end_dt, counter_multiple, case_id "
            sSQL = sSQL & " from patient_alerts "
            sSQL = sSQL & " where alert_type_id > 0 and patient_id = " & PatientId.ToString & " and status = 'Active' and show_when = 'Patient Selected'"
        Else
            sSQL = "select alert_id, occurs, counter, start_dt, end_dt, counter_multiple, case_id "
            sSQL = sSQL & " from patient_alerts "
            sSQL = sSQL & " where alert_type_id < 0 and patient_id = " & PatientId.ToString & " and status = 'Active'"

        End If
        drAlert = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        While drAlert.Read
            If sNullToEmpty(drAlert("occurs")) = "Next Time" Then
                AlertIds.Add(drAlert("alert_id"))
            ElseIf sNullToEmpty(drAlert("occurs")) = "Every Time" Then
                AlertIds.Add(drAlert("alert_id"))
            ElseIf sNullToEmpty(drAlert("occurs")) = "After ? Date" Then
                If dtNullToEmpty(drAlert("start_dt")) <> #12:00:00 AM# Then
                    If Date.Now() >= dtNullToEmpty(drAlert("start_dt")) Then
                        AlertIds.Add(drAlert("alert_id"))
                    End If
                End If
            ElseIf sNullToEmpty(drAlert("occurs")) = "Between ? Dates" Then
                ' Display starts as True and is turned off by any failed check, so a missing start
                ' or end date also hides the alert.
                bDisplay = True
                If dtNullToEmpty(drAlert("start_dt")) <> #12:00:00 AM# Then
                    If Date.Now() < dtNullToEmpty(drAlert("start_dt")) Then
                        bDisplay = False
                    End If
                Else
                    bDisplay = False
                End If
                If dtNullToEmpty(drAlert("end_dt")) <> #12:00:00 AM# Then
                    If Date.Now() > dtNullToEmpty(drAlert("end_dt")) Then
                        bDisplay = False
                    End If
                Else
                    bDisplay = False
                End If
                If bDisplay Then
                    AlertIds.Add(drAlert("alert_id"))
                End If
            End If
        End While
        drAlert.Close()

        'case alerts
        If AlertType = 1 Then
            sSQL = "select alert_id, occurs, counter, start_dt, end_dt, counter_multiple, case_id "
            sSQL = sSQL & " from case_alerts "
            ' Case alerts are matched by the case types of the patient's active cases or cases
            ' with no status, not by case id.
            sSQL = sSQL & " where alert_type_id > 0 and case_type_id in (select case_type_id from cases where patient_id=" & PatientId.ToString & " and (status='Active' or status is null)) and status = 'Active' and show_when = 'Patient Selected'"
        Else
            sSQL = "select alert_id, occurs, counter, start_dt, end_dt, counter_multiple, case_id "
            sSQL = sSQL & " from case_alerts "
            sSQL = sSQL & " where alert_type_id < 0 and  case_type_id in (select case_type_id from cases where patient_id=" & PatientId.ToString & " and (status = 'Active' or status is null)) and status = 'Active'"
        End If

        drAlert = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        While drAlert.Read
            If sNullToEmpty(drAlert("occurs")) = "Next Time" Then
                ' Negating the id marks it as a case alert for the viewer list.
                AlertIds.Add(drAlert("alert_id") * -1)
            ElseIf sNullToEmpty(drAlert("occurs")) = "Every Time" Then
                AlertIds.Add(drAlert("alert_id") * -1)
            ElseIf sNullToEmpty(drAlert("occurs")) = "Every ? Visits" Then
                ' The visit count uses the case_id stored on the alert row. It runs on the second
                ' connection because drAlert still has a reader open on the first.
                sql = "select count(*) from visits where patient_id = " & PatientId.ToString & " and case_id = " & drAlert("case_id").ToString
                drCount = ExecuteReader(gDBConnection2, CommandType.Text, sql)
                drCount.Read()
                Count = drCount(0)
                drCount.Close()
                If sNullToEmpty(drAlert("counter_multiple")) <> "" Then
                    'Multi alert
                    Counter1 = 0
                    ' The value is a comma-separated list of visit numbers: with "3, 6,10" and 6
                    ' visits, the trimmed "6" matches and the alert is added. A number listed
                    ' twice adds the id twice.
                    Data = sNullToEmpty(drAlert("counter_multiple")).Split(sDelimiter)
                    While Counter1 < Data.Length
                        If Data(Counter1).Trim = Count.ToString.Trim Then
                            AlertIds.Add(drAlert("alert_id") * -1)
                        End If
                        Counter1 += 1
                    End While

                ElseIf Count > 0 And intNullToEmpty(drAlert("counter")) > 0 Then
                    Remainder = Count Mod intNullToEmpty(drAlert("counter"))
                    If Remainder = 0 Then
                        AlertIds.Add(drAlert("alert_id") * -1)
                    End If
                End If
            ElseIf sNullToEmpty(drAlert("occurs")) = "After ? Date" Then
                If dtNullToEmpty(drAlert("start_dt")) <> #12:00:00 AM# Then
                    If Date.Now() >= dtNullToEmpty(drAlert("start_dt")) Then
                        AlertIds.Add(drAlert("alert_id") * -1)
                    End If
                End If
            ElseIf sNullToEmpty(drAlert("occurs")) = "Between ? Dates" Then
                bDisplay = True
                If dtNullToEmpty(drAlert("start_dt")) <> #12:00:00 AM# Then
                    If Date.Now() < dtNullToEmpty(drAlert("start_dt")) Then
                        bDisplay = False
                    End If
                Else
                    bDisplay = False
                End If
                If dtNullToEmpty(drAlert("end_dt")) <> #12:00:00 AM# Then
                    If Date.Now() > dtNullToEmpty(drAlert("end_dt")) Then
                        bDisplay = False
                    End If
                Else
                    bDisplay = False
                End If
                If bDisplay Then
                    AlertIds.Add(drAlert("alert_id") * -1)
                End If
            End If
        End While
        drAlert.Close()
    End Sub

    Public Sub LaunchSOAPToday()
        ' Raises the button's Click event, so the SOAP-today action runs as if the user had
        ' pressed it.
        pbSoapToday.PerformClick()
    End Sub

    ''' <summary>
    ''' Fills the subluxation grid for VisitId. Areas found for the current visit are shaded pale
    ''' green, and areas that have a prior_subluxation value are shaded yellow.
    ''' </summary>
    Private Sub LoadSubluxationAreas()
        Dim dr As SqlDataReader
        Dim oRow As C1.Win.C1FlexGrid.Row
        Dim sSQL As String

        ' Clears every row but the header before refilling.
        fgSubluxation.Rows.RemoveRange(1, fgSubluxation.Rows.Count - 1)
        fgSubluxation.Styles.Add("Selected")
        fgSubluxation.Styles("Selected").BackColor = System.Drawing.Color.PaleGreen
        fgSubluxation.Styles.Add("Prior")
        fgSubluxation.Styles("Prior").BackColor = Color.FromArgb(255, 255, 128)

        ' Full-length display at a font size other than Large lists every active area, with the
        ' visit's areas shaded. Otherwise only the visit's own areas are listed.
        If gDisplaySubluxFullLength And gDisplaySubluxFontSize <> "Large" Then
            'Display all areas 
            sSQL = "select subluxation_area_id, area, default_desc from subluxation_areas where status = 'Active' order by seq_no"
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            While dr.Read()
                oRow = fgSubluxation.Rows.Add
                oRow.Style = fgSubluxation.Styles("Normal")
                ' Column 0 holds the area id, which the second query below matches against.
                oRow.Item(0) = intNullToEmpty(dr("subluxation_area_id"))
                oRow.Item(1) = sNullToEmpty(dr("area"))
            End While
            dr.Close()


            sSQL = "select subluxation_area_id, description, prior_subluxation from phys_exam_subluxation where visit_id = " & VisitId.ToString
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            While dr.Read()
                ' Every grid row is scanned for each subluxation record and matched on the id in
                ' column 0; the header row is skipped.
                For Each oRow In fgSubluxation.Rows
                    If oRow.Index <> 0 Then
                        If fgSubluxation.Item(oRow.Index, 0) = dr.GetInt32(0) Then
                            ' An empty prior_subluxation marks a current finding (Selected). Any
                            ' value marks a prior one (Prior).
                            If sNullToEmpty(dr.Item(2)) = "" Then
                                oRow.Style = fgSubluxation.Styles("Selected")
                                fgSubluxation.Item(oRow.Index, 2) = sNullToEmpty(dr("description"))
                            Else
                                oRow.Style = fgSubluxation.Styles("Prior")
                                fgSubluxation.Item(oRow.Index, 2) = sNullToEmpty(dr("description"))
                            End If
                        End If
                    End If
                Next
            End While
            dr.Close()
        Else
            ' Joins to subluxation_areas for the area name and its seq_no ordering; column 0 is
            ' left empty in this mode.
            sSQL = "select a.subluxation_area_id, b.area, a.description, a.prior_subluxation from phys_exam_subluxation a, subluxation_areas b where a.subluxation_area_id = b.subluxation_area_id and visit_id = " & VisitId.ToString & " order by seq_no "
            Debug.WriteLine("SQL: " & sSQL)
            dr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

            While dr.Read()
                oRow = fgSubluxation.Rows.Add
                oRow.Style = fgSubluxation.Styles("Normal")
                fgSubluxation.Item(oRow.Index, 1) = sNullToEmpty(dr("area"))
                fgSubluxation.Item(oRow.Index, 2) = sNullToEmpty(dr("description"))
                If sNullToEmpty(dr.Item(3)) = "" Then
                    'Current Symptom
                    oRow.Style = fgSubluxation.Styles("Selected")
                Else
                    oRow.Style = fgSubluxation.Styles("Prior")
                End If
            End While
            dr.Close()

            If gDisplaySubluxFontSize = "Large" Then
                ' Large font only reaches this branch, where column 1 is set to a width of 60.
                fgSubluxation.Cols(1).Width = 60
            End If
        End If


        ' Paints the grid space below the last row white, whatever the row styles are.
        fgSubluxation.Styles.EmptyArea.BackColor = Color.White

    End Sub


End Class
