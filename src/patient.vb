Imports System.Data.SqlClient
Imports System.IO
Imports Melralin.Solutions.globals

Namespace Global.Melralin.Solutions.chirowrite.patient

    ''' <summary>
    ''' Shows a note that goes with an image: the visit's x-ray text.
    ''' </summary>
    Public Class AssociatedNote
        Inherits Form

        Public ReadOnly txtNote As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}

        Public Sub New(ByVal NoteText As String)
            Text = "Associated Note"
            Size = New Size(500, 350)
            txtNote.Text = NoteText
            Controls.Add(txtNote)
        End Sub
    End Class

    ''' <summary>
    ''' A viewer of one of the patient's images, at the size of the window.
    ''' </summary>
    Public Class PatientImagesMockup
        Inherits Form

        Public ReadOnly picImage As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}

        Public Sub New(ByVal PatientId As Integer, ByVal ImageId As String, ByVal Image As Image, ByVal NarrativePath As String, ByVal VisitId As Integer)
            Text = "Image " & ImageId & If(NarrativePath <> "", " (" & NarrativePath & ")", "")
            Size = New Size(700, 600)
            picImage.Image = Image
            Controls.Add(picImage)
        End Sub
    End Class

    ''' <summary>
    ''' Shows the text of one alert: a positive id is a patient alert, a negative one a case alert.
    ''' </summary>
    Public Class AlertViewer
        Inherits Form

        Public ReadOnly txtAlert As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .Font = New Font("Microsoft Sans Serif", 12)}

        Public Sub New(ByVal PatientId As Integer, ByVal AlertId As Integer, ByVal Show As Integer)
            Size = New Size(450, 250)
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(txtAlert)
            Dim cmd As New SqlCommand("select description, alert_text from " & If(AlertId > 0, "patient_alerts", "case_alerts") & " where alert_id = @alert_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@alert_id", Math.Abs(AlertId))
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            If dr.Read Then
                Text = "Alert: " & swglobals.sNullToEmpty(dr(0))
                txtAlert.Text = swglobals.sNullToEmpty(dr(1))
            End If
            dr.Close()
        End Sub
    End Class

    ''' <summary>
    ''' The visit dates of a case, marked in bold on a calendar that opens on the latest one.
    ''' </summary>
    Public Class PatientCalendar
        Inherits Form

        Public ReadOnly calVisits As New MonthCalendar With {.Dock = DockStyle.Fill, .CalendarDimensions = New Size(3, 2)}

        Public Sub New(ByVal Owner As Form, ByVal PatientId As Integer, ByVal CaseId As Integer)
            Text = "Visit Dates"
            Controls.Add(calVisits)
            ClientSize = calVisits.Size
            Dim dates As New List(Of Date)
            Dim cmd As New SqlCommand("select visit_date from visits where patient_id = @patient_id and case_id = @case_id order by visit_date", gDBConnection3)
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@case_id", CaseId)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            While dr.Read
                dates.Add(swglobals.dtNullToEmpty(dr(0)).Date)
            End While
            dr.Close()
            calVisits.BoldedDates = dates.ToArray
            If dates.Count > 0 Then calVisits.SetDate(dates(dates.Count - 1))
        End Sub
    End Class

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

    ''' <summary>
    ''' The X-ray exchange file of a patient: images that the X-ray system leaves in the folder
    ''' gXrayExchangePath\patientId.
    ''' </summary>
    Public Class BiokinemetricsPatientInfoFile

        Private ReadOnly _patientId As Integer

        Public Sub New(ByVal PatientId As Integer)
            _patientId = PatientId
        End Sub

        ''' <summary>
        ''' Registers each image of the exchange folder in patient_images once, shown on the
        ''' summary when ShowOnSummary.
        ''' </summary>
        Public Sub ImportXray(ByVal ShowOnSummary As Boolean)
            Dim folder As String = gXrayExchangePath & "\" & _patientId.ToString
            If gXrayExchangePath = "" OrElse Not Directory.Exists(folder) Then Exit Sub
            For Each file As String In Directory.GetFiles(folder)
                swglobals.RegisterPatientImage(_patientId, folder & "\" & Path.GetFileName(file), "X-Ray " & Path.GetFileNameWithoutExtension(file), ShowOnSummary)
            Next
        End Sub
    End Class

End Namespace
