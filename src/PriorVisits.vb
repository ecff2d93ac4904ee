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
        Private Shared ReadOnly VisitTables() As String = {"visits2", "soap", "soap2", "patient_complaints", "phys_exam_daily_treatments", "phys_exam_treatments", "phys_exam_diagnosis", "phys_exam_subluxation", "phys_exam_fixation", "phys_exam_custom", "phys_exam_daily_treatments_detail"}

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
            Dim cmd As New SqlCommand("select max(visit_id) from visits where patient_id = @patient_id and case_id = @case_id and visit_date = (select max(visit_date) from visits where patient_id = @patient_id and case_id = @case_id and visit_date < @visit_date)", gDBConnection3)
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
        End Sub

        ''' <summary>Given a visit date the copy is already made, so the window closes once shown.</summary>
        Private Sub PriorVisits_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            If Not btnCopy.Visible Then Close()
        End Sub

        Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopy.Click
            If lstVisits.SelectedItem Is Nothing Then Exit Sub
            gLastCopyVisitId = CopyVisit(CType(lstVisits.SelectedItem, KeyValuePair(Of Integer, String)).Key, VisitIdToOverlay, Today)
            Close()
        End Sub

        ''' <summary>
        ''' Copies a visit and its findings to this patient and case: into a new visit of the given
        ''' date, or, when overlayId is set, over that visit's findings (its own id, date, type and
        ''' kiosk mark stay). Returns the visit copied to.
        ''' </summary>
        Public Function CopyVisit(ByVal sourceId As Integer, ByVal overlayId As Integer, ByVal visitDate As Date) As Integer
            Dim targetId As Integer = overlayId
            Dim cmd As SqlCommand
            If targetId <= 0 Then
                targetId = swglobals.GetKey("visits", "visit_id")
                CopyRows("visits", sourceId, targetId, visitDate)
            Else
                Dim cols As IEnumerable(Of String) = Columns("visits").Except({"visit_id", "patient_id", "case_id", "visit_date", "visit_type_id", "from_kiosk", "row_version"})
                cmd = New SqlCommand("update visits set " & String.Join(", ", cols.Select(Function(c) c & " = s." & c)) & " from visits s where s.visit_id = @source_id and visits.visit_id = @target_id", gDBConnection3)
                cmd.Parameters.AddWithValue("@source_id", sourceId)
                cmd.Parameters.AddWithValue("@target_id", targetId)
                cmd.ExecuteNonQuery()
            End If
            For Each table As String In VisitTables
                cmd = New SqlCommand("delete from " & table & " where visit_id = @visit_id", gDBConnection3)
                cmd.Parameters.AddWithValue("@visit_id", targetId)
                cmd.ExecuteNonQuery()
                CopyRows(table, sourceId, targetId, visitDate)
            Next
            Return targetId
        End Function

        ''' <summary>The columns of a table, in their order.</summary>
        Private Function Columns(ByVal table As String) As List(Of String)
            Dim cols As New List(Of String)
            Dim dr As SqlDataReader = swglobals.ExecuteParameterized(gDBConnection3, "select column_name from information_schema.columns where table_name = @table_name order by ordinal_position", "@table_name", table)
            While dr.Read
                cols.Add(dr.GetString(0))
            End While
            dr.Close()
            Return cols
        End Function

        ''' <summary>
        ''' Copies a table's rows of one visit to another, with this patient, case and date. Rows
        ''' keyed by daily_id are copied one by one, each with a new key.
        ''' </summary>
        Private Sub CopyRows(ByVal table As String, ByVal sourceId As Integer, ByVal targetId As Integer, ByVal visitDate As Date)
            Dim cols As List(Of String) = Columns(table)
            Dim values As New Dictionary(Of String, String) From {{"visit_id", "@target_id"}, {"patient_id", "@patient_id"}, {"case_id", "@case_id"}, {"visit_date", "@visit_date"}, {"daily_id", "@new_id"}}
            Dim selectList As String = String.Join(", ", cols.Select(Function(c) If(values.ContainsKey(c), values(c), c)))
            Dim cmd As New SqlCommand("insert into " & table & " (" & String.Join(", ", cols) & ") select " & selectList & " from " & table & " where visit_id = @source_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@target_id", targetId)
            cmd.Parameters.AddWithValue("@patient_id", _patientId)
            cmd.Parameters.AddWithValue("@case_id", _caseId)
            cmd.Parameters.AddWithValue("@visit_date", visitDate)
            cmd.Parameters.AddWithValue("@source_id", sourceId)
            If Not cols.Contains("daily_id") Then
                cmd.ExecuteNonQuery()
                Exit Sub
            End If
            Dim ids As New List(Of Integer)
            Dim dr As SqlDataReader = swglobals.ExecuteParameterized(gDBConnection3, "select daily_id from " & table & " where visit_id = @source_id", "@source_id", sourceId)
            While dr.Read
                ids.Add(dr.GetInt32(0))
            End While
            dr.Close()
            cmd.CommandText &= " and daily_id = @daily_id"
            cmd.Parameters.AddWithValue("@daily_id", 0)
            cmd.Parameters.AddWithValue("@new_id", 0)
            For Each id As Integer In ids
                cmd.Parameters("@daily_id").Value = id
                cmd.Parameters("@new_id").Value = swglobals.GetKey(table, "daily_id")
                cmd.ExecuteNonQuery()
            Next
        End Sub
    End Class

End Namespace
