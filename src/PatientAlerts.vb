Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

Namespace Global.Melralin.Solutions.chirowrite.patient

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
    ''' The visit dates of a case, marked in bold on a calendar.
    ''' </summary>
    Public Class PatientCalendar
        Inherits Form

        Public ReadOnly calVisits As New MonthCalendar With {.CalendarDimensions = New Size(3, 2)}

        Public Sub New(ByVal Owner As Form, ByVal PatientId As Integer, ByVal CaseId As Integer)
            Text = "Visit Dates"
            Controls.Add(calVisits)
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
            If dates.Count > 0 Then
                ' Opens on the month of the first visit, the latest one selected.
                calVisits.SetDate(dates(0))
                calVisits.SetDate(dates(dates.Count - 1))
            End If
            ClientSize = calVisits.Size
        End Sub
    End Class

End Namespace
