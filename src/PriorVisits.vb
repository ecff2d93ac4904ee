Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

Namespace Global.Melralin.Solutions.chirowrite.patient

    ''' <summary>
    ''' Copies visits. Given a visit date it copies the case's latest visit before that date into
    ''' a new visit at once; with bCopyScenarioOnly it lists the predefined scenarios and copies
    ''' the chosen one into a new visit today, or onto VisitIdToOverlay. The new visit's id is
    ''' left in gLastCopyVisitId.
    ''' </summary>
    Public Class PriorVisits
        Inherits Form

        Public bCopyScenarioOnly As Boolean
        Public VisitIdToOverlay As Integer
        Public ReadOnly lstVisits As New ListBox With {.Dock = DockStyle.Fill}
        Public WithEvents btnCopy As New Button With {.Text = "Copy", .Dock = DockStyle.Bottom}
        Private ReadOnly _patientId As Integer
        Private ReadOnly _caseId As Integer

        ''' <summary>The tables that hold a visit's findings, copied with it.</summary>
        Private Shared ReadOnly VisitTables() As String = {"visits2", "soap", "soap2", "patient_complaints", "phys_exam_daily_treatments", "phys_exam_treatments", "phys_exam_diagnosis", "phys_exam_subluxation", "phys_exam_fixation", "phys_exam_custom"}

        Public Sub New(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal FormType As Integer)
            _patientId = PatientId
            _caseId = CaseId
            Text = "Prior Visits"
            Size = New Size(420, 360)
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(lstVisits)
            Controls.Add(btnCopy)
        End Sub

        Public Sub New(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal FormType As Integer, ByVal VisitDate As String)
            Me.New(PatientId, CaseId, FormType)
            btnCopy.Visible = False
            Dim cmd As New SqlCommand("select max(visit_id) from visits where patient_id = @patient_id and case_id = @case_id and visit_date < @visit_date", gDBConnection3)
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@case_id", CaseId)
            cmd.Parameters.AddWithValue("@visit_date", Date.Parse(VisitDate))
            Dim sourceId As Integer = swglobals.intNullToEmpty(cmd.ExecuteScalar())
            gLastCopyVisitId = If(sourceId > 0, CopyVisit(sourceId, 0, Date.Parse(VisitDate)), -1)
        End Sub

        Private Sub PriorVisits_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Dim cmd As SqlCommand
            If bCopyScenarioOnly Then
                Text = "Scenarios"
                cmd = New SqlCommand("select visit_id, description from scenario order by description", gDBConnection3)
            Else
                cmd = New SqlCommand("select visit_id, visit_date from visits where patient_id = @patient_id and case_id = @case_id order by visit_date desc", gDBConnection3)
                cmd.Parameters.AddWithValue("@patient_id", _patientId)
                cmd.Parameters.AddWithValue("@case_id", _caseId)
            End If
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            While dr.Read
                lstVisits.Items.Add(New KeyValuePair(Of Integer, String)(CInt(dr(0)), If(TypeOf dr(1) Is Date, CDate(dr(1)).ToShortDateString, swglobals.sNullToEmpty(dr(1)))))
            End While
            dr.Close()
            lstVisits.DisplayMember = "Value"
            If gLastCopyVisitId > 0 AndAlso Not bCopyScenarioOnly Then lstVisits.SelectedIndex = lstVisits.Items.IndexOf(lstVisits.Items.Cast(Of KeyValuePair(Of Integer, String)).FirstOrDefault(Function(v) v.Key = gLastCopyVisitId))
        End Sub

        Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopy.Click
            If lstVisits.SelectedItem Is Nothing Then Exit Sub
            gLastCopyVisitId = CopyVisit(CType(lstVisits.SelectedItem, KeyValuePair(Of Integer, String)).Key, VisitIdToOverlay, Today)
            Close()
        End Sub

        ''' <summary>
        ''' Copies a visit and its findings to this patient and case: into a new visit of the given
        ''' date, or, when overlayId is set, over that visit's findings. Returns the visit copied to.
        ''' </summary>
        Public Function CopyVisit(ByVal sourceId As Integer, ByVal overlayId As Integer, ByVal visitDate As Date) As Integer
            Dim targetId As Integer = overlayId
            If targetId <= 0 Then
                targetId = swglobals.GetKey("visits", "visit_id")
                CopyRows("visits", sourceId, targetId, visitDate)
            End If
            For Each table As String In VisitTables
                Dim cmd As New SqlCommand("delete from " & table & " where visit_id = @visit_id", gDBConnection3)
                cmd.Parameters.AddWithValue("@visit_id", targetId)
                cmd.ExecuteNonQuery()
                CopyRows(table, sourceId, targetId, visitDate)
            Next
            Return targetId
        End Function

        ''' <summary>
        ''' Copies a table's rows of one visit to another, with this patient, case and date.
        ''' </summary>
        Private Sub CopyRows(ByVal table As String, ByVal sourceId As Integer, ByVal targetId As Integer, ByVal visitDate As Date)
            Dim cols As New List(Of String)
            Dim cmd As New SqlCommand("select column_name from information_schema.columns where table_name = @table_name order by ordinal_position", gDBConnection3)
            cmd.Parameters.AddWithValue("@table_name", table)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            While dr.Read
                cols.Add(dr.GetString(0))
            End While
            dr.Close()
            Dim values As New Dictionary(Of String, String) From {{"visit_id", "@target_id"}, {"patient_id", "@patient_id"}, {"case_id", "@case_id"}, {"visit_date", "@visit_date"}}
            Dim selectList As String = String.Join(", ", cols.Select(Function(c) If(values.ContainsKey(c), values(c), c)))
            cmd = New SqlCommand("insert into " & table & " (" & String.Join(", ", cols) & ") select " & selectList & " from " & table & " where visit_id = @source_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@target_id", targetId)
            cmd.Parameters.AddWithValue("@patient_id", _patientId)
            cmd.Parameters.AddWithValue("@case_id", _caseId)
            cmd.Parameters.AddWithValue("@visit_date", visitDate)
            cmd.Parameters.AddWithValue("@source_id", sourceId)
            cmd.ExecuteNonQuery()
        End Sub
    End Class

End Namespace
