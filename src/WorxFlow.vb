Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

Namespace Global.Melralin.Solutions.WorxFlow

    ''' <summary>
    ''' The workflow window of the current visit (gnCurrentVisitId): the visit's date and type
    ''' under the workflow it was opened with.
    ''' </summary>
    Public Class WorxFlow
        Inherits Form

        Public ReadOnly WfId As Integer
        Public ReadOnly lblVisit As New Label With {.Dock = DockStyle.Fill, .Font = New Font("Microsoft Sans Serif", 12)}

        ''' <summary>
        ''' The constructor queries the database directly, so gDBConnection3 must already be open
        ''' and gnCurrentVisitId set before the window is created. The window title comes from the
        ''' workflow's description, looked up with the given id.
        ''' </summary>
        Public Sub New(ByVal wfId As Integer)
            Me.WfId = wfId
            Size = New Size(500, 200)
            Controls.Add(lblVisit)
            Dim cmd As New SqlCommand("select description from workflow where wf_id = @wf_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@wf_id", wfId)
            Text = "WorxFlow: " & swglobals.sNullToEmpty(cmd.ExecuteScalar())
            ' The comma join with its where clause acts as an inner join, so a visit whose
            ' visit_type_id has no visit_type row returns no row.
            cmd = New SqlCommand("select a.visit_date, b.description from visits a, visit_type b where a.visit_type_id = b.visit_type_id and a.visit_id = @visit_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@visit_id", gnCurrentVisitId)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            ' Only the first row is read. When nothing matches, the label keeps no text.
            If dr.Read Then
                lblVisit.Text = "Visit " & gnCurrentVisitId.ToString & ": " & swglobals.dtNullToEmpty(dr(0)).ToShortDateString & " " & swglobals.sNullToEmpty(dr(1))
            End If
            ' The reader is closed so the shared connection can run its next command; without MARS
            ' a connection allows only one open reader.
            dr.Close()
        End Sub

    End Class

End Namespace
