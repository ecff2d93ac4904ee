' Builds rich-text summary fragments for a visit from database rows and shows them in grids, and
' starts today's SOAP or exam visit. The build routines append entries to a ByRef string, joining
' them with the RTF paragraph mark " \par ". The history grid paints any cell whose text is RTF
' through the hidden _rtf control. The "today" buttons pass an origin (1 from the SOAP button, 2
' from the exam button) and today's date to ActionToday, which finds, creates or copies the visit,
' then links the scheduler and provider and launches the workflow. Dialogs report back through
' shared globals such as gTempInteger1 and gLastCopyVisitId, which are read right after each
' dialog closes.
Imports System.Data.SqlClient
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Appends to the text the caller passes in. If that text is empty, the first line gets no
    ''' leading " \par ", so callers should start from an empty string.
    ''' </summary>
    Private Sub buildTreatments(ByVal VisitId As String, ByRef Treatments As String)
        ' builds the list of daily treatments for the visit as rtf text, one line per treatment area
        Dim sql As String
        Dim Reader As SqlDataReader
        Dim TabPadding As String

        ' "order by 2" sorts the rows by the second selected column, area, so each area's lines
        ' come out in that order.
        sql = "select daily_id, area, area_location, treatment_details, b.description, b.treatment_id " & _
                " from phys_exam_daily_treatments_detail a, treatments b " & _
                " where visit_id = " & VisitId & " and a.treatment_id = b.treatment_id order by 2"

        Reader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)

        Do While Reader.Read()

            ' The separator goes only between lines, so the result never starts with an empty
            ' paragraph.
            If Treatments = "" Then
                Treatments = Treatments & sNullToEmpty(Reader("area"))
            Else
                Treatments = Treatments & " \par " & sNullToEmpty(Reader("area"))
            End If

            TabPadding = vbTab
            ' Short area names get an extra tab so the location column still lines up. For
            ' example, "Neck" (4 characters) gets two tabs and "Lumbar" (6 characters) gets one.
            If Len(sNullToEmpty(Reader("area"))) < 5 Then TabPadding = vbTab & vbTab

            Treatments = Treatments & TabPadding & sNullToEmpty(Reader("area_location"))

            TabPadding = vbTab
            ' Same alignment rule for the description column: an empty location, "Left" or "Right"
            ' is short enough to need two tabs. Any other location gets one.
            If sNullToEmpty(Reader("area_location")) = "" Then TabPadding = vbTab & vbTab Else If sNullToEmpty(Reader("area_location")) = "Left" Or sNullToEmpty(Reader("area_location")) = "Right" Then TabPadding = vbTab & vbTab

            Treatments = Treatments & TabPadding & sNullToEmpty(Reader("description"))
            ' Non-empty details go on their own RTF line, indented four tabs beneath the
            ' treatment.
            If Not sNullToEmpty(Reader("treatment_details")) = "" Then Treatments = Treatments & " \par " & vbTab & vbTab & vbTab & vbTab & sNullToEmpty(Reader("treatment_details"))
        Loop

        ' The reader is closed before the same connection runs the next command.
        Reader.Close()
        ' Only the first row is read. Its tolerated text is added once, after all treatment lines.
        sql = "select tolerated from phys_exam_daily_treatments where visit_id = " & VisitId

        Reader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)
        If Reader.Read() Then
            If Not sNullToEmpty(Reader("tolerated")) = "" Then Treatments = Treatments & " \par Treatments Tolerated With: " & sNullToEmpty(Reader("tolerated"))
        End If

        Reader.Close()


    End Sub

    ''' <summary>
    ''' Unlike buildTreatments, this replaces Plan outright. It puts the soap2 objective plan text
    ''' first, then each prescribed treatment formatted by FormatSelectedTreatment.
    ''' </summary>
    Private Sub BuildPlan(ByVal VisitId As String, ByRef Plan As String)
        Dim sqlPlan As String
        Dim sFullWPText As String = ""
        Dim sDiagnosticId As String = ""

        sqlPlan = "select a.treatment_id, description, a.freq_count, a.freq_time, a.freq_duration, a.freq, a.freq_duration_span, " & _
                   "a.diagnostic_id, a.purpose from phys_exam_treatments a, treatments b where a.visit_id = " & VisitId & _
                   " and a.treatment_id = b.treatment_id order by 2"

        Dim ReaderPlan As SqlDataReader = dbHelper.ExecuteReader(gDBConnection3, CommandType.Text, sqlPlan)

        While ReaderPlan.Read()

            ' A diagnostic id of zero or less is passed on as an empty string rather than "0".
            Dim nCurDiagnosticId As Integer = intNullToEmpty(ReaderPlan("diagnostic_id"))

            If nCurDiagnosticId > 0 Then
                sDiagnosticId = nCurDiagnosticId.ToString
            Else
                sDiagnosticId = ""
            End If

            ' Comparing a String to Nothing in VB is the same as comparing it to "", so both tests
            ' check for an empty result so far.
            If sFullWPText = "" Or sFullWPText = Nothing Then
                sFullWPText = FormatSelectedTreatment( _
                                                                sNullToEmpty(ReaderPlan("description")), _
                                                                sNullToEmpty(ReaderPlan("freq_count")), _
                                                                sNullToEmpty(ReaderPlan("freq")), _
                                                                sNullToEmpty(ReaderPlan("freq_time")), _
                                                                sNullToEmpty(ReaderPlan("freq_duration")), _
                                                                sNullToEmpty(ReaderPlan("freq_duration_span")), _
                                                               sDiagnosticId, _
                                                                sNullToEmpty(ReaderPlan("purpose")), _
                                                                2)
            Else
                sFullWPText = sFullWPText & " \par " & FormatSelectedTreatment( _
                                                                   sNullToEmpty(ReaderPlan("description")), _
                                                                   sNullToEmpty(ReaderPlan("freq_count")), _
                                                                   sNullToEmpty(ReaderPlan("freq")), _
                                                                   sNullToEmpty(ReaderPlan("freq_time")), _
                                                                   sNullToEmpty(ReaderPlan("freq_duration")), _
                                                                   sNullToEmpty(ReaderPlan("freq_duration_span")), _
                                                                   sDiagnosticId, _
                                                                   sNullToEmpty(ReaderPlan("purpose")), _
                                                                   2)
            End If
        End While

        ReaderPlan.Close()


        sqlPlan = "select objectiveplan, plan_goals, plan_comments from soap2 where visit_id = " & VisitId

        ReaderPlan = dbHelper.ExecuteReader(gDBConnection3, CommandType.Text, sqlPlan)

        ' Each soap2 row's plan text is put in front of what has been built so far. If there are
        ' several rows, the last one read ends up first.
        While ReaderPlan.Read()
            Dim sFullPlanText As String = sNullToEmpty(ReaderPlan("objectiveplan"))

            If Not sFullPlanText = Nothing And Not sFullPlanText = "" Then
                If sFullWPText = "" Or sFullWPText = Nothing Then
                    sFullWPText = sFullPlanText
                Else
                    ' Worked example: plan "A" with treatments "T1 \par T2" gives "A \par \par T1
                    ' \par T2", with a blank line between the plan and the treatments.
                    sFullWPText = sFullPlanText & " \par \par " & sFullWPText
                End If
            End If
        End While

        ReaderPlan.Close()

        ' Strips the RTF bold-on and bold-off control words, so the plan shows without bold. Only
        ' these exact spacings, "\b " and " \b0", are removed.
        sFullWPText = sFullWPText.Replace("\b ", "")
        sFullWPText = sFullWPText.Replace(" \b0", "")

        Plan = sFullWPText
    End Sub

    ''' <summary>
    ''' SOAPBinds and SOAPDescription are read in step by index: entry i of SOAPBinds names a soap
    ''' column, and entry i of SOAPDescription is its label. Only the visit's first soap row is
    ''' used, and only non-empty answers produce a "label: value" line.
    ''' </summary>
    Private Sub BuildObjective1(ByVal VisitId As String, ByRef Objective As String)
        Dim i As Integer
        Dim Reader As SqlDataReader
        Dim SOAPList As String
        SOAPList = "select * from soap where visit_id = " & VisitId

        'loop through the soap answers and find matching forms.  If there is a form, read the
        'contents of the form.  If the content is not null, populate the string used to add to 
        ' summary screen contents.  NOTE:  the description of the form is pulled from the soap table
        ' on the form itself in the description property.  A forced relationship is established between
        ' the description of the form and the binding id of the radio button (or check box) in the
        ' soap table.

        Reader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SOAPList)

        If Reader.Read() Then
            For i = 0 To SOAPBinds.Count - 1
                If sNullToEmpty(Reader(SOAPBinds(i).ToString)) <> "" Then
                    If Objective = "" Then
                        Objective = SOAPDescription(i).ToString & ": " & sNullToEmpty(Reader(SOAPBinds(i).ToString))
                    Else
                        Objective = Objective & " \par " & SOAPDescription(i).ToString & ": " & sNullToEmpty(Reader(SOAPBinds(i).ToString))
                    End If
                End If
            Next
        End If
        Reader.Close()
    End Sub

    ''' <summary>
    ''' Produces the same text as BuildObjective1, but runs one single-column query per SOAPBinds
    ''' entry instead of one query for the whole row.
    ''' </summary>
    Private Sub BuildObjective2(ByVal VisitId As String, ByRef Objective As String)
        Dim i As Integer
        Dim Reader As SqlDataReader
        Dim SOAPList As String

        For i = 0 To SOAPBinds.Count - 1
            SOAPList = "select " & SOAPBinds(i).ToString & " from soap where visit_id = " & VisitId
            Reader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, SOAPList)
            If Reader.Read() Then
                If sNullToEmpty(Reader(SOAPBinds(i).ToString)) <> "" Then
                    If Objective = "" Then
                        Objective = SOAPDescription(i).ToString & ": " & sNullToEmpty(Reader(SOAPBinds(i).ToString))
                    Else
                        Objective = Objective & " \par " & SOAPDescription(i).ToString & ": " & sNullToEmpty(Reader(SOAPBinds(i).ToString))
                    End If
                End If
            End If
            Reader.Close()
        Next

    End Sub

    ' this is how we set the rich text box control display inside a cell of the flexgrid
    Private Sub fgHistory_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles fgHistory.OwnerDrawCell
        ' Only cells whose display text starts with "{\rtf" are painted here. For any other cell
        ' e.Handled stays False, and the grid draws it normally.
        Dim sCellData As String = fgHistory.GetDataDisplay(e.Row, e.Col)

        If sCellData.StartsWith("{\rtf") Then

            ' let the control draw the background
            e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Background)

            'Set the property values so the RichTextBox will match the grid settings.
            e.Style.WordWrap = False
            ' Matching the grid style's font and colours makes the rendered RTF look like the
            ' cells around it.
            _rtf.Font = e.Style.Font

            ' copy RTF contents to the hidden rich text box control
            _rtf.WordWrap = False
            _rtf.Rtf = sCellData

            ' draw text into the cell
            _rtf.ForeColor = e.Style.ForeColor
            _rtf.BackColor = e.Style.BackColor
            ' Paints the loaded RTF straight onto the grid's Graphics, clipped to this cell's
            ' bounds.
            _rtf.RenderTo(e.Graphics, e.Bounds)

            ' let the control draw the border
            e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Border)
            ' Without this, the grid would also draw the raw RTF text over the rendered content.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns a pixel height for RTF text wrapped to the given column width, using a throwaway
    ''' RichTextBox set to the grid's font.
    ''' </summary>
    Private Function GetDisplayHeight(ByVal sRTF As String, ByVal iColWidth As Integer) As Integer
        Dim rtb As New RichTextBox
        Dim lastCharIndex As Integer
        Dim iNumberOfLines As Integer, iMaxformattedTextHeight As Integer

        With rtb
            .Font = New Font(Me.fgHistory.Font.FontFamily, Me.fgHistory.Font.Size)
            .Width = iColWidth
            .Rtf = sRTF

            'final char position
            lastCharIndex = .TextLength - 1

            'necessary for GetPositionFromCharIndex
            'see MSDN documentation
            .SelectionLength = 0

            'get line # where last char is at
            iNumberOfLines = .GetLineFromCharIndex(lastCharIndex)
            iMaxformattedTextHeight = 0

            If .TextLength > 0 Then
                ' Walks back from the last character while it is still on the last line. It tracks
                ' the lowest bottom edge found: the top Y, plus the selected character's font
                ' height, plus one.
                Do While lastCharIndex >= 0 And iNumberOfLines = .GetLineFromCharIndex(lastCharIndex)
                    .[Select](lastCharIndex, 1)
                    iMaxformattedTextHeight = Math.Max(iMaxformattedTextHeight, _
                                                       .GetPositionFromCharIndex(lastCharIndex).Y + _
                                                       .SelectionFont.Height + 1)

                    lastCharIndex -= 1
                Loop

                ' GetLineFromCharIndex gives a zero-based line index, so adding one turns the last
                ' line's index into a line count.
                iNumberOfLines = .GetLineFromCharIndex(.TextLength) + 1

                ' The returned height is the line count times (grid font height + 1). For example,
                ' text that wraps to 3 lines with a 15-pixel font gives 3 × 16 = 48.
                iMaxformattedTextHeight = iNumberOfLines * (fgHistory.Font.Height + 1)
            Else
                'Use this, if no text in the rtf box
                iMaxformattedTextHeight = .Font.Height + 1
            End If
        End With
        ' The font was created in this method at the top of the With block, so it is disposed
        ' along with the box.
        rtb.Font.Dispose() : rtb.Dispose()
        Return iMaxformattedTextHeight
    End Function

    Private Sub cbShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbShowAll.CheckedChanged
        ' With "show all" checked the date range does not apply, so both date pickers are
        ' disabled.
        If cbShowAll.Checked Then
            dtpFromDt.Enabled = False
            dtpToDt.Enabled = False
        Else
            dtpFromDt.Enabled = True
            dtpToDt.Enabled = True
        End If
    End Sub

    Private Sub pbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbRefresh.Click
        RefreshHistory()
    End Sub

    Private Sub RefreshHistory()
        ' Clears every row, including row 0.
        fgMod.Rows.RemoveRange(0, fgMod.Rows.Count)
        ' The five columns starting at index 4 are removed only once. The fgColumnsHidden flag
        ' stops later refreshes from removing further columns.
        If Not fgColumnsHidden Then
            fgColumnsHidden = True
            fgMod.Cols.RemoveRange(4, 5)
        End If
        BuildPatientHistory()
    End Sub

    ''' <summary>
    ''' Reloads the complaints grid below its header row. It colours each row's first cell and keeps
    ''' _Complaints holding the complaint areas in grid row order, so grid row i + 1 matches list
    ''' entry i.
    ''' </summary>
    Private Sub PopulateComplaints()
        Dim Complaints As ArrayList
        Dim i As Integer
        Dim Rw As C1.Win.C1FlexGrid.Row
        Dim Complaint As Melralin.Solutions.globals.swglobals.structPatientCompliants

        fgComplaints.Rows.RemoveRange(1, fgComplaints.Rows.Count - 1)
        _Complaints.Clear()
        Complaints = PatientComplaintsPopulate(PatientId, CaseId, VisitId)

        For i = 0 To Complaints.Count - 1
            Complaint = CType(Complaints(i), Melralin.Solutions.globals.swglobals.structPatientCompliants)
            Rw = fgComplaints.Rows.Add
            ' 60 is the collapsed row height. fgComplaints_Click toggles between this height and
            ' an auto-sized one.
            Rw.Height = 60
            Dim cr As C1.Win.C1FlexGrid.CellRange = fgComplaints.GetCellRange(i + 1, 0)

            ' Today's assessment, when present, decides the colour: "Better", "Same" and "Worse"
            ' map to gCheckedColor1, 2 and 3. Any other value gets CornflowerBlue.
            If Not Complaint.AssessmentToday = "" Then
                If Complaint.AssessmentToday = "Better" Then
                    cr.StyleNew.BackColor = gCheckedColor1
                ElseIf Complaint.AssessmentToday = "Same" Then
                    cr.StyleNew.BackColor = gCheckedColor2
                ElseIf Complaint.AssessmentToday = "Worse" Then
                    cr.StyleNew.BackColor = gCheckedColor3
                Else
                    cr.StyleNew.BackColor = Color.CornflowerBlue
                End If
            Else
                ' Without an assessment, severity or pain level decides, tested in this order. So
                ' severity "Mild" with pain "9" still gets gCheckedColor1, because the first
                ' branch matches first.
                If Complaint.Severity = "Mild" Or Complaint.PainLevel = "0" Or Complaint.PainLevel = "1" Or Complaint.PainLevel = "2" Or Complaint.PainLevel = "3" Then
                    cr.StyleNew.BackColor = gCheckedColor1
                ElseIf Complaint.Severity = "Moderate" Or Complaint.Severity = "Mild to Moderate" Or Complaint.PainLevel = "4" Or Complaint.PainLevel = "5" Or Complaint.PainLevel = "6" Or Complaint.PainLevel = "7" Then
                    cr.StyleNew.BackColor = gCheckedColor2
                ElseIf Complaint.Severity = "Severe" Or Complaint.Severity = "Moderate to Severe" Or Complaint.PainLevel = "8" Or Complaint.PainLevel = "9" Or Complaint.PainLevel = "10" Then
                    cr.StyleNew.BackColor = gCheckedColor3
                Else
                    cr.StyleNew.BackColor = Color.CornflowerBlue
                End If
            End If

            ' _Complaints is emptied with the grid above, so it lines up with the grid rows.
            _Complaints.Add(Complaint.ComplaintArea)
            ' The cell shows a 1-based number, the area, a line break and the full complaint text.
            fgComplaints(i + 1, 1) = (i + 1).ToString & ". " & Complaint.ComplaintArea & vbCrLf & Complaint.FullText
        Next
    End Sub


    Private Sub fgComplaints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fgComplaints.Click
        If fgComplaints.Rows.Count > 1 Then
            ' Row 0 is the header, so clicks on it, or with no data rows, are ignored.
            If fgComplaints.Row > 0 Then
                ' A row at exactly 60 pixels is expanded to fit its text. Any other height is
                ' collapsed back to 60.
                If fgComplaints.Rows(fgComplaints.Row).Height = 60 Then
                    fgComplaints.AutoSizeRow(fgComplaints.Row)
                Else
                    fgComplaints.Rows(fgComplaints.Row).Height = 60
                End If
            End If
        End If
    End Sub

    Private Sub pbSoapToday_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbSoapToday.Click
        ' The "u" format gives "yyyy-MM-dd HH:mm:ssZ", so the first 10 characters are the date,
        ' e.g. "2000-01-31".
        ActionToday(1, Today.ToString("u").Substring(0, 10))
    End Sub

    Private Sub pbExamToday_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbExamToday.Click
        Dim VisitId As Integer = 0
        Dim FromKiosk As String = ""
        Dim dv As Melralin.Solutions.chirowrite.patient.PriorVisits

        ' With scenarios enabled, a scenario copy is offered when no visit exists today (negative
        ' id). It is also offered for an existing visit when overlaying is allowed. Otherwise the
        ' normal exam path runs.
        If gEnabledScenarios Then
            ExistsAnyVisit(PatientId, CaseId, Today.ToString("u").Substring(0, 10), VisitId, FromKiosk)
            If VisitId < 0 Or (gAllowScenarioOverlayOnExistingVisit And VisitId > 0) Then
                If MessageBox.Show("Do you wish to copy a predefined Scenario?", "Scenario Check", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' Reset to -1 before the dialog, so the check after it treats any other value
                    ' as a visit the copy produced.
                    gLastCopyVisitId = -1
                    dv = New Melralin.Solutions.chirowrite.patient.PriorVisits(PatientId, CaseId, 0)
                    dv.bCopyScenarioOnly = True
                    ' A positive id means the scenario is laid over today's existing visit instead
                    ' of creating a new one.
                    If VisitId > 0 Then dv.VisitIdToOverlay = VisitId
                    dv.ShowDialog()
                    If gLastCopyVisitId <> -1 Then
                        If gSchedulerEnabled Then LinkVisitWithAppointment(gLastCopyVisitId, gCurrentPatientFirstName + " " + gCurrentPatientLastName)
                        LaunchWorkflow(gLastCopyVisitId, 2)
                    End If
                Else
                    ActionToday(2, Today.ToString("u").Substring(0, 10))
                End If
            Else
                ActionToday(2, Today.ToString("u").Substring(0, 10))
            End If
        Else
            ActionToday(2, Today.ToString("u").Substring(0, 10))
        End If
    End Sub

    ''' <summary>
    ''' The lookup's result drives the path. A visit id of -1 inserts a new visit, -2 copies the
    ''' last visit, and any other id reuses the visit found. Kiosk-created visits also get their
    ''' type fixed and their kiosk flag cleared.
    ''' </summary>
    Private Sub ActionToday(ByVal Origin As Integer, ByVal VisitDate As String)
        Dim bLinkVisitWithScheduler As Boolean
        Dim bMakeAssignedProviderTreatingProvider As Boolean
        Dim VisitId As Integer = 0, ExamVisitTypeId As Integer = -1, FromKiosk As String = "", sql As String
        Dim VisitTypeId As Integer
        Dim dlg As GetExamType
        Dim dlgSOAP As GetExamType

        ' Exams start the id at -1 before the lookup; SOAP starts it at 0.
        If Origin = 2 Then VisitId = -1
        bMakeAssignedProviderTreatingProvider = False
        bLinkVisitWithScheduler = False
        ExistsAnyVisit(PatientId, CaseId, VisitDate, VisitId, FromKiosk)
        If VisitId < 0 Or FromKiosk = "Y" Then
            ' first if dialog for exams
            If gAskExamType And Origin = 2 And _VisitTypeId = 0 Then
                dlg = New GetExamType("Exam")
                dlg.ShowDialog()
                If gTempInteger1 > 0 Then ExamVisitTypeId = gTempInteger1
            End If
            ' Next if dialog for SOAP
            If gAskSOAPType And Origin = 1 And _VisitTypeId = 0 Then
                dlgSOAP = New GetExamType("SOAP")
                dlgSOAP.ShowDialog()
                If gTempInteger1 > 0 Then ExamVisitTypeId = gTempInteger1
            End If

        End If
        If FromKiosk = "Y" Then
            If Origin = 1 Then
                ' The default type is 2 for SOAP and 4 for exam. A type chosen in the dialog
                ' overrides the default, and a preset _VisitTypeId overrides both.
                VisitTypeId = 2
            Else
                VisitTypeId = 4
            End If
            If ExamVisitTypeId > 0 Then VisitTypeId = ExamVisitTypeId
            If _VisitTypeId > 0 Then VisitTypeId = _VisitTypeId
            ' Clearing from_kiosk along with setting the type means this visit is not handled as a
            ' kiosk visit again.
            sql = " update visits set from_kiosk = '', visit_type_id = " & VisitTypeId.ToString & " where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString & _
                    " and visit_id = " & VisitId.ToString
            Try
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
            Catch ex As Exception
                MessageBox.Show("There was a problem updating visit type.")
            End Try
        End If
        ' The treating provider is assigned only for visits that were just created, copied or came
        ' from the kiosk, not for visits that already existed.
        If FromKiosk = "Y" Or VisitId = -1 Or VisitId = -2 Then bMakeAssignedProviderTreatingProvider = True
        If VisitId = -1 Then
            bLinkVisitWithScheduler = True
            ' If the insert fails, the method stops before the scheduler link, provider assignment
            ' and workflow launch.
            If Not InsertNewVisit(VisitId, Origin, ExamVisitTypeId, VisitDate) Then Exit Sub
        ElseIf VisitId = -2 Then
            bLinkVisitWithScheduler = True
            CopyLastVisit(VisitDate, Origin, ExamVisitTypeId, VisitDate)
            ' CopyLastVisit leaves the copied visit's id in gLastCopyVisitId, so it is picked up
            ' from there.
            VisitId = gLastCopyVisitId
        Else
        End If
        If gSchedulerEnabled And (bLinkVisitWithScheduler Or FromKiosk = "Y") Then LinkVisitWithAppointment(VisitId, gCurrentPatientFirstName + " " + gCurrentPatientLastName)
        ' The assigned provider setting is tested first; the logged-on provider is used only when
        ' that branch does not apply.
        If bMakeAssignedProviderTreatingProvider And gMakeAssignedProviderTreatingProvider And gnCurrentProviderId > 0 Then
            Call MakeAssignedProviderTreatingProvider(VisitId, gnCurrentProviderId)
        ElseIf bMakeAssignedProviderTreatingProvider And gMakeLoggedOnProviderTreatingProvider And gLoggedOnProviderId > 0 Then
            Call MakeAssignedProviderTreatingProvider(VisitId, gLoggedOnProviderId)
        End If
        LaunchWorkflow(VisitId, Origin)
    End Sub

    ''' <summary>
    ''' Picks the form type and visit type from the origin. Exam (2) uses form type 3 and default
    ''' visit type 4, SOAP keeps 2 and 2, a chosen type overrides the default, and _VisitTypeId
    ''' overrides everything.
    ''' </summary>
    Private Sub CopyLastVisit(ByVal NewDate As String, ByVal Origin As Integer, ByVal ExamVisitTypeId As Integer, ByVal VisitDate As String)
        Dim formCopyForm As Melralin.Solutions.chirowrite.patient.PriorVisits
        Dim sql As String
        Dim FormType As Integer = 2
        Dim ExamTypeId As Integer = 2

        If Origin = 2 Then
            FormType = 3
            ExamTypeId = 4
            If ExamVisitTypeId > 0 Then ExamTypeId = ExamVisitTypeId
        End If
        If Origin = 1 Then
            If ExamVisitTypeId > 0 Then ExamTypeId = ExamVisitTypeId
        End If
        If _VisitTypeId > 0 Then ExamTypeId = _VisitTypeId
        formCopyForm = New Melralin.Solutions.chirowrite.patient.PriorVisits(PatientId, CaseId, FormType, VisitDate)
        ' Show returns at once rather than waiting for the form to close. The update below uses
        ' whatever gLastCopyVisitId holds at that moment.
        formCopyForm.Show()
        sql = " update visits set visit_date = '" & NewDate & "', visit_type_id = " & ExamTypeId.ToString & " where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString & _
                " and visit_id = " & gLastCopyVisitId.ToString
        Try
            ' The update and the audit record share one Try, so a failure in either shows the same
            ' message.
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
            Call AuditInsert(201, PatientId, CaseId, gLastCopyVisitId, "Create Visit - SUMM Copy", Today.ToShortDateString, "visits", "", "C")
        Catch ex As Exception
            MessageBox.Show("There was a problem trying to copying a visit.")
        End Try

    End Sub

End Class
