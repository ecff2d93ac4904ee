' Fills the history grid with one row per visit of the current patient and case, newest first.
' Each row holds the visit date and provider name, plus RTF text for the subjective, treatments,
' assessment, plan and objective columns. The text is built from the visit's own fields, from
' custom screen phrases, and from helper methods that each take the visit id and the column
' string. The outer visits reader stays open for the whole loop, so every per-visit lookup inside
' it runs on gDBConnection2. The include checkboxes decide which columns are built and written.
' Each row's height is then set to fit its tallest measured cell.
Option Strict Off
Imports System.Data.SqlClient
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.globals
Imports C1.Win.C1FlexGrid
Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Rebuilds fgHistory from scratch, keeping only row 0. Rows are written in reader order, and
    ''' the "index" column counts them from 0.
    ''' </summary>
    Private Sub BuildPatientHistory()
        Dim cr As C1.Win.C1FlexGrid.Row
        Dim rs As SqlDataReader, rs1 As SqlDataReader
        Dim SubjectiveStr As String
        Dim ObjectiveStr As String
        Dim rowcounter As Integer
        Dim TreatmentsStr As String
        Dim DoctorName As String = ""
        Dim vid As String
        Dim sqlVisits As String
        Dim sqlVisitDetail As String
        Dim sqlProvider As String
        Dim InitialComplaintsText As String
        Dim ReassessmentComplaintsText As String
        Dim SubjectivePhrase, TreatmentsPhrase, AssessmentPhrase, ObjectivePhrase, PlanPhrase, FixationStr As String
        Dim AssessmentStr, PlanStr, SubluxationStr, OverallStr As String
        Dim ProviderFullName As String = ""

        SubjectivePhrase = ""
        TreatmentsPhrase = ""
        AssessmentPhrase = ""
        ObjectivePhrase = ""
        PlanPhrase = ""
        ObjectiveStr = ""
        AssessmentStr = ""
        PlanStr = ""
        SubluxationStr = ""
        FixationStr = ""
        rowcounter = 0
        InitialComplaintsText = ""
        ReassessmentComplaintsText = ""

        'remove all rows
        Me.fgHistory.Rows.RemoveRange(1, Me.fgHistory.Rows.Count - 1)
        ' The case provider's name is the fallback shown under the date of any visit whose
        ' treating_provider_id is null or zero. If no provider row matches, the fallback stays
        ' empty.
        sqlProvider = "select last_name, first_name from providers where provider_id = " & Me.CaseProviderId.ToString
        ' This reader runs on gDBConnection1 and is closed before the visits reader opens on the
        ' same connection. A SqlConnection normally allows only one open reader at a time.
        rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sqlProvider)
        If rs1.Read Then
            ProviderFullName = sNullToEmpty(rs1("last_name"))
            ' The name is "last" alone when first_name is empty, otherwise "last, first", for
            ' example "A, B".
            If sNullToEmpty(rs1("first_name")) <> "" Then
                ProviderFullName = ProviderFullName & ", " & sNullToEmpty(rs1("first_name"))
            End If
        End If
        rs1.Close()
        ' Later code reads several columns by position, so the select list order must not change:
        ' rs(2) is overall_pain, rs(3) overall_health, rs(4) subjective_comments, rs(5) notes,
        ' rs(9) OtherText and rs(10) plan_comments. The outer joins keep visits that have no soap,
        ' treatment or visits2 row, and those columns come back null, which sNullToEmpty turns
        ' into "".
        sqlVisits = "select a.visit_id, visit_date, overall_pain, overall_health, b.subjective_comments, c.notes, treating_provider_id, ExacerbationText, NewConditionText, OtherText, plan_comments, assessment_status, assessment_change, d.complaints_opening_notes, d.complaints_notes from visits a left outer join soap b on a.visit_id = b.visit_id left outer join phys_exam_daily_treatments c on a.visit_id = c.visit_id left outer join visits2 d on a.visit_id = d.visit_id where patient_id = " & PatientId.ToString & " and case_id = " & Me.CaseId.ToString
        If cbShowAll.Checked = False Then
            ' Format "u" yields "yyyy-MM-dd HH:mm:ssZ", so the first 10 characters are the date
            ' alone. BETWEEN includes both end dates.
            sqlVisits = sqlVisits & " and visit_date between '" & Me.dtpFromDt.Value.ToString("u").Substring(0, 10) & "' and '" & Me.dtpToDt.Value.ToString("u").Substring(0, 10) & "'"
        End If
        ' Visits sort by visit_date (column 2) descending, and visits on the same date by visit_id
        ' descending.
        sqlVisits = sqlVisits & " order by 2 desc, 1 desc"
        rs = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sqlVisits)
        ' Every per-visit string is cleared here so that no text carries over from the previous
        ' row.
        Do While rs.Read
            SubjectiveStr = ""
            TreatmentsStr = ""
            OverallStr = ""
            AssessmentStr = ""
            PlanStr = ""
            ObjectiveStr = ""
            SubjectivePhrase = ""
            TreatmentsPhrase = ""
            AssessmentPhrase = ""
            ObjectivePhrase = ""
            PlanPhrase = ""
            SubluxationStr = ""
            FixationStr = ""
            ' Opening complaint notes are placed at the very start of the subjective text, and
            ' reassessment notes at its very end.
            InitialComplaintsText = sNullToEmpty(rs("complaints_opening_notes"))
            ReassessmentComplaintsText = sNullToEmpty(rs("complaints_notes"))

            cr = Me.fgHistory.Rows.Add
            ' vid holds the visit id as text and is spliced into every per-visit query below.
            vid = rs(0).ToString
            'The first column has the visit date
            Me.fgHistory(cr.Index, 0) = dtNullToEmpty(rs("visit_date")).ToShortDateString
            Me.fgHistory.Item(cr.Index, "index") = rowcounter
            ' If the treating provider id has no providers row, nothing is appended under the
            ' date. DoctorName is only added after a successful read, so a stale value from an
            ' earlier visit is never shown.
            If intNullToEmpty(rs("treating_provider_id")) <> 0 Then
                sqlVisitDetail = "select last_name, first_name from providers where provider_id = " & intNullToEmpty(rs("treating_provider_id")).ToString
                rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
                If rs1.Read Then
                    DoctorName = sNullToEmpty(rs1("last_name"))
                    If sNullToEmpty(rs1("first_name")) <> "" Then
                        DoctorName = DoctorName & ", " & sNullToEmpty(rs1("first_name"))
                    End If
                    Me.fgHistory.Item(cr.Index, 0) = Me.fgHistory.Item(cr.Index, 0) + vbCrLf + DoctorName
                End If
                rs1.Close()
            Else
                Me.fgHistory.Item(cr.Index, 0) = Me.fgHistory.Item(cr.Index, 0) + vbCrLf + ProviderFullName
            End If
            ' A status of "Same" gives "Overall: Same". Any other status is prefixed by the change
            ' plus "ly", so a change of "Slight" with a status of "Better" gives "Overall:
            ' Slightly Better". Without a change, the status is shown alone.
            If sNullToEmpty(rs("assessment_status")) <> "" Then
                If sNullToEmpty(rs("assessment_status")) = "Same" Then
                    AssessmentStr = AssessmentStr & "Overall: " & sNullToEmpty(rs("assessment_status"))
                Else
                    If sNullToEmpty(rs("assessment_change")) <> "" Then
                        AssessmentStr = AssessmentStr & "Overall: " & sNullToEmpty(rs("assessment_change")) & "ly " & sNullToEmpty(rs("assessment_status"))
                    Else
                        AssessmentStr = AssessmentStr & "Overall: " & sNullToEmpty(rs("assessment_status"))
                    End If
                End If
            End If

            ' BuildSubjective appends numbered complaints to both strings. SubjectiveStr is empty
            ' here. AssessmentStr may already hold the "Overall:" line, so the complaint
            ' assessments follow it.
            BuildSubjective(vid, SubjectiveStr, AssessmentStr) ' Build the subjective field for each visit


            buildTreatments(vid, TreatmentsStr) ' Build the treatment field for each visit

            ' With a box unchecked, PlanStr or ObjectiveStr stays empty, and its column is not
            ' written for this row.
            If cbIncludePlan.Checked Then
                BuildPlan(vid, PlanStr)
            End If
            If cbIncludeObjective.Checked Then
                BuildObjective1(vid, ObjectiveStr)
            End If

            ' Pain and health are joined by an RTF paragraph break. The pair is then placed ahead
            ' of the complaint list in the subjective text.
            If sNullToEmpty(rs(2)) <> "" Then
                OverallStr = "Overall Pain Today: " & sNullToEmpty(rs(2))
            End If
            If sNullToEmpty(rs(3)) <> "" Then
                If OverallStr <> "" Then
                    OverallStr = OverallStr & " \par Overall Health Today: " & sNullToEmpty(rs(3))
                Else
                    OverallStr = "Overall Health Today: " & sNullToEmpty(rs(3))
                End If
            End If
            If OverallStr <> "" Then
                SubjectiveStr = OverallStr & " \par " & SubjectiveStr
            End If
            ' "\par" is the RTF paragraph break. Each CRLF in free text becomes one so that line
            ' breaks survive once the cell is shown as RTF.
            If sNullToEmpty(rs(4)) <> "" Then
                SubjectiveStr = SubjectiveStr & " \par " & sNullToEmpty(rs(4)).Replace(vbCrLf, " \par ")
            End If
            If sNullToEmpty(rs(5)) <> "" Then
                TreatmentsStr = TreatmentsStr & " \par " & sNullToEmpty(rs(5)).Replace(vbCrLf, " \par ")
            End If
            ' These extra assessment lines are added only when the assessment column is shown.
            ' Each one starts on a new paragraph, even when AssessmentStr is still empty.
            If cbIncludeAssessment.Checked Then
                If sNullToEmpty(rs("NewConditionText")) <> "" Then
                    AssessmentStr = AssessmentStr & " \par New Condition:" & sNullToEmpty(rs("NewConditionText")).Replace(vbCrLf, " \par ")
                End If
                If sNullToEmpty(rs("ExacerbationText")) <> "" Then
                    AssessmentStr = AssessmentStr & " \par Exacerbation:" & sNullToEmpty(rs("ExacerbationText")).Replace(vbCrLf, " \par ")
                End If
                If sNullToEmpty(rs(9)) <> "" Then
                    AssessmentStr = AssessmentStr & " \par Other:" & sNullToEmpty(rs(9)).Replace(vbCrLf, " \par ")
                End If
            End If
            ' Custom screen phrases for the visit are joined with two spaces. The category literal
            ' picks the column they belong to.
            SubjectivePhrase = ""
            sqlVisitDetail = "select phrase from phys_exam_custom a, custom_screens b Where a.visit_id = " & vid & " and a.screen_id = b.screen_id and a.button_id = b.button_id and b.category = '" & "Subjective" & "'"
            rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
            While rs1.Read
                If SubjectivePhrase = "" Then
                    SubjectivePhrase = SubjectivePhrase + sNullToEmpty(rs1("phrase"))
                Else
                    SubjectivePhrase = SubjectivePhrase + "  " + sNullToEmpty(rs1("phrase"))
                End If
            End While
            rs1.Close()
            ' The paragraph break is added only when there is earlier text, so an empty column
            ' does not start with a blank line.
            If SubjectivePhrase <> "" Then
                If SubjectiveStr = "" Then
                    SubjectiveStr = SubjectiveStr & SubjectivePhrase
                Else
                    SubjectiveStr = SubjectiveStr & "\par " & SubjectivePhrase
                End If
            End If


            TreatmentsPhrase = ""
            ' The doubled apostrophe escapes the quote inside the SQL string literal, so the
            ' category compared is "Today's Treatments".
            sqlVisitDetail = "select phrase from phys_exam_custom a, custom_screens b Where a.visit_id = " & vid & " and a.screen_id = b.screen_id and a.button_id = b.button_id and b.category = '" & "Today''s Treatments" & "'"
            rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
            While rs1.Read
                If TreatmentsPhrase = "" Then
                    TreatmentsPhrase = TreatmentsPhrase + sNullToEmpty(rs1("phrase"))
                Else
                    TreatmentsPhrase = TreatmentsPhrase + "  " + sNullToEmpty(rs1("phrase"))
                End If
            End While
            rs1.Close()
            If TreatmentsPhrase <> "" Then
                If TreatmentsStr = "" Then
                    TreatmentsStr = TreatmentsStr & TreatmentsPhrase
                Else
                    TreatmentsStr = TreatmentsStr & "\par " & TreatmentsPhrase
                End If
            End If
            ' The final subjective order is: opening complaint notes, overall pain and health,
            ' numbered complaints, subjective comments, custom phrases, then reassessment notes.
            If InitialComplaintsText <> "" Then
                SubjectiveStr = InitialComplaintsText + " \par " + SubjectiveStr
            End If
            If ReassessmentComplaintsText <> "" Then
                SubjectiveStr = SubjectiveStr + " \par " + ReassessmentComplaintsText
            End If
            ' Wrapping the text in "{\rtf1 ... }" makes the grid cell render it as RTF.
            Me.fgHistory(cr.Index, "colSubjective") = "{\rtf1 " & SubjectiveStr & " }"
            Me.fgHistory(cr.Index, "colTreatments") = "{\rtf1 " & TreatmentsStr & " }"
            ' When the box is unchecked, colAssessment is never written, so the new row's cell
            ' stays empty.
            If cbIncludeAssessment.Checked Then

                sqlVisitDetail = "select phrase from phys_exam_custom a, custom_screens b Where a.visit_id = " & vid & " and a.screen_id = b.screen_id and a.button_id = b.button_id and b.category = '" & "Assessment" & "'"
                rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
                While rs1.Read
                    If AssessmentPhrase = "" Then
                        AssessmentPhrase = AssessmentPhrase + sNullToEmpty(rs1("phrase"))
                    Else
                        AssessmentPhrase = AssessmentPhrase + "  " + sNullToEmpty(rs1("phrase"))
                    End If
                End While
                rs1.Close()
                If AssessmentPhrase <> "" Then
                    If AssessmentStr = "" Then
                        AssessmentStr = AssessmentStr & AssessmentPhrase
                    Else
                        AssessmentStr = AssessmentStr & "\par " & AssessmentPhrase
                    End If
                End If

                Me.fgHistory(cr.Index, "colAssessment") = "{\rtf1 " & AssessmentStr & " }"
            End If


            If cbIncludePlan.Checked Then
                ' Plan comments from the visit row are separated from any text returned by
                ' BuildPlan by a blank paragraph.
                If sNullToEmpty(rs(10)) <> "" Then
                    If PlanStr = "" Or PlanStr = Nothing Then
                        PlanStr = sNullToEmpty(rs(10))
                    Else
                        PlanStr = PlanStr & " \par " & " \par" & sNullToEmpty(rs(10))
                    End If
                End If

                sqlVisitDetail = "select phrase from phys_exam_custom a, custom_screens b Where a.visit_id = " & vid & " and a.screen_id = b.screen_id and a.button_id = b.button_id and b.category = '" & "Plan" & "'"
                rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
                While rs1.Read
                    If PlanPhrase = "" Then
                        PlanPhrase = PlanPhrase + sNullToEmpty(rs1("phrase"))
                    Else
                        PlanPhrase = PlanPhrase + "  " + sNullToEmpty(rs1("phrase"))
                    End If
                End While
                rs1.Close()
                If PlanPhrase <> "" Then
                    If PlanStr = "" Then
                        PlanStr = PlanStr & PlanPhrase
                    Else
                        PlanStr = PlanStr & "\par " & PlanPhrase
                    End If
                End If

                Me.fgHistory(cr.Index, "colPlan") = "{\rtf1 " & PlanStr & " }"
            End If

            If cbIncludeObjective.Checked Then
                sqlVisitDetail = "select phrase from phys_exam_custom a, custom_screens b Where a.visit_id = " & vid & " and a.screen_id = b.screen_id and a.button_id = b.button_id and b.category = '" & "Objective" & "'"
                rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
                While rs1.Read
                    If ObjectivePhrase = "" Then
                        ObjectivePhrase = ObjectivePhrase + sNullToEmpty(rs1("phrase"))
                    Else
                        ObjectivePhrase = ObjectivePhrase + "  " + sNullToEmpty(rs1("phrase"))
                    End If
                End While
                rs1.Close()
                If ObjectivePhrase <> "" Then
                    If ObjectiveStr = "" Then
                        ObjectiveStr = ObjectiveStr & ObjectivePhrase
                    Else
                        ObjectiveStr = ObjectiveStr & "\par " & ObjectivePhrase
                    End If
                End If

                ' Only areas whose prior_subluxation is null are listed, joined by a comma and two
                ' spaces. When gUseJointDysfunction is set, the heading becomes "Joint
                ' Dysfunctions: ".
                sqlVisitDetail = "select b.area from phys_exam_subluxation a, subluxation_areas b Where a.visit_id = " & vid & " and a.prior_subluxation is null and b.subluxation_area_id = a.subluxation_area_id "
                rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
                Do While rs1.Read
                    If SubluxationStr = "" Then
                        SubluxationStr = SubluxationStr & sNullToEmpty(rs1("area"))
                    Else
                        SubluxationStr = SubluxationStr & ",  " & sNullToEmpty(rs1("area"))
                    End If
                Loop
                rs1.Close()
                If SubluxationStr <> "" Then
                    Dim Heading As String = "Subluxation Complexes: "
                    If gUseJointDysfunction Then
                        Heading = "Joint Dysfunctions: "
                    End If
                    ObjectiveStr = ObjectiveStr & "\par " & Heading & SubluxationStr
                End If
                ' colObjective is written here and again after the fixations. The second write
                ' replaces this one and includes any fixation line.
                Me.fgHistory(cr.Index, "colObjective") = "{\rtf1 " & ObjectiveStr & " }"

                ' Fixation areas are looked up in subluxation_areas through fixation_area_id, and
                ' only those whose prior_fixation is null are listed.
                sqlVisitDetail = "select b.area from phys_exam_fixation a, subluxation_areas b Where a.visit_id = " & vid & " and a.prior_fixation is null and b.subluxation_area_id = a.fixation_area_id "
                rs1 = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sqlVisitDetail)
                Do While rs1.Read
                    If FixationStr = "" Then
                        FixationStr = FixationStr & sNullToEmpty(rs1("area"))
                    Else
                        FixationStr = FixationStr & ",  " & sNullToEmpty(rs1("area"))
                    End If
                Loop
                rs1.Close()
                If FixationStr <> "" Then
                    Dim Heading As String = "Fixations: "
                    If gUseJointDysfunction Then
                        Heading = "Joint Dysfunctions: "
                    End If
                    ObjectiveStr = ObjectiveStr & "\par " & Heading & FixationStr
                End If
                Me.fgHistory(cr.Index, "colObjective") = "{\rtf1 " & ObjectiveStr & " }"
            End If
            ' Both grids get the same font, set once per visit inside the loop. When the case has
            ' no visits in range, the fonts are left unchanged.
            If cbHistorySmallFont.Checked Then
                Me.fgHistory.Font = New Drawing.Font(Me.fgHistory.Font.FontFamily, 8)
                Me.fgMod.Font = New Drawing.Font(Me.fgMod.Font.FontFamily, 8)
            Else
                Me.fgHistory.Font = New Drawing.Font(fgHistoryFont, FontStyle.Regular)
                Me.fgMod.Font = New Drawing.Font(fgHistoryFont, FontStyle.Regular)
            End If
            ' The row takes the tallest of the measured cells, the assessment only when it is shown.
            ' For example, heights of 40, 85, 0, 0 and 60 give a row height of 85.
            Dim TreatmentsHeight, SubjectiveHeight, AssessmentHeight, PlanHeight, ObjectiveHeight As Integer
            ' Each column's text is measured at that column's current width, so the row height
            ' follows the widths at the time the grid is rebuilt.
            TreatmentsHeight = GetDisplayHeight("{\rtf1 " & TreatmentsStr & " }", Me.fgHistory.Cols("colTreatments").Width)
            SubjectiveHeight = GetDisplayHeight("{\rtf1 " & SubjectiveStr & " }", Me.fgHistory.Cols("colSubjective").Width)
            If cbIncludeAssessment.Checked Then AssessmentHeight = GetDisplayHeight("{\rtf1 " & AssessmentStr & " }", Me.fgHistory.Cols("colAssessment").Width)
            PlanHeight = GetDisplayHeight("{\rtf1 " & PlanStr & " }", Me.fgHistory.Cols("colPlan").Width)
            ObjectiveHeight = GetDisplayHeight("{\rtf1 " & ObjectiveStr & " }", Me.fgHistory.Cols("colObjective").Width)
            cr.Height = TreatmentsHeight
            If SubjectiveHeight > cr.Height Then
                cr.Height = SubjectiveHeight
            End If
            If AssessmentHeight > cr.Height Then
                cr.Height = AssessmentHeight
            End If
            If PlanHeight > cr.Height Then
                cr.Height = PlanHeight
            End If
            If ObjectiveHeight > cr.Height Then
                cr.Height = ObjectiveHeight
            End If
            ' rowcounter rises only after a row is fully built, keeping the "index" values in step
            ' with reader order.
            rowcounter += 1
        Loop
        ' Each per-visit reader was already closed inside the loop, so only the outer visits
        ' reader is still open here.
        rs.Close()
    End Sub

    ''' <summary>
    ''' Appends numbered complaints to the caller's strings. Numbers come from the complaint's
    ''' position, so assessment numbers match the subjective ones even when some complaints have no
    ''' assessment. For example, a first complaint with area "Neck", feeling "Better" and pain "3",
    ''' followed by a second complaint with no feeling, gives "1. Neck: Better, 3 \par 2.
    ''' &lt;area&gt;: \par &lt;full text&gt;".
    ''' </summary>
    Private Sub BuildSubjective(ByVal VisitId As String, ByRef Subjective As String, ByRef Assessment As String)
        Dim Complaints As ArrayList = PatientComplaintsPopulate(VisitId)
        Dim Complaint As structPatientCompliants
        For i As Integer = 0 To Complaints.Count - 1
            Complaint = CType(Complaints(i), structPatientCompliants)
            If Subjective = "" Then
                Subjective &= (i + 1).ToString & ". " & Complaint.ComplaintArea & ":"
            Else
                Subjective &= " \par " & (i + 1).ToString & ". " & Complaint.ComplaintArea & ":"
            End If
            Dim spacer As String = " "
            ' Pain level is shown only together with a feeling. Without a feeling, the full
            ' complaint text goes on its own paragraph, and its line breaks become plain spaces
            ' rather than "\par".
            If Not Complaint.FeelingToday = "" Then
                Subjective &= spacer & Complaint.FeelingToday
                If Not Complaint.PainLevel = "" Then
                    Subjective &= ", " & Complaint.PainLevel
                End If
            Else
                Subjective &= " \par " & Replace(Complaint.FullText, vbCrLf, " ", 1, -1, CompareMethod.Text)
            End If
            ' Complaints without an assessment add nothing to the assessment string.
            If Not Complaint.AssessmentToday = "" Then
                If Assessment = "" Then
                    Assessment &= (i + 1).ToString & ". " & Complaint.ComplaintArea & ":"
                Else
                    Assessment &= " \par " & (i + 1).ToString & ". " & Complaint.ComplaintArea & ":"
                End If
                Assessment &= spacer & Complaint.AssessmentToday
            End If
        Next
    End Sub

End Class
