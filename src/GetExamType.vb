Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

''' <summary>
''' Lets the user pick one of the visit types of a kind ("SOAP" or "Exam"); the chosen
''' visit_type_id is left in gTempInteger1, 0 when cancelled.
''' </summary>
Public Class GetExamType
    Inherits Form

    ''' <summary>
    ''' ValueMember makes SelectedValue the row's visit_type_id, which the closing handler stores;
    ''' the description is only what the user sees.
    ''' </summary>
    Public ReadOnly lstTypes As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "description", .ValueMember = "visit_type_id"}
    ''' <summary>
    ''' Setting DialogResult on the button closes the form with that result without any click
    ''' handler.
    ''' </summary>
    Public ReadOnly btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
    Public ReadOnly btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal VisitType As String)
        Text = "Choose the " & VisitType & " type"
        Size = New Size(320, 300)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(lstTypes)
        Controls.Add(btnOK)
        Controls.Add(btnCancel)
        AcceptButton = btnOK
        CancelButton = btnCancel
        Dim table As New DataTable
        Dim da As New SqlDataAdapter("select visit_type_id, description from visit_type where visit_type = @visit_type order by visit_type_id", gDBConnection3)
        da.SelectCommand.Parameters.AddWithValue("@visit_type", VisitType)
        da.Fill(table)
        lstTypes.DataSource = table
        ' Reset here so closing by Cancel, the window box or with nothing selected leaves 0.
        gTempInteger1 = 0
    End Sub

    Private Sub GetExamType_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Reads the selection only after an OK close; CInt turns the bound id into the integer
        ' that callers read from gTempInteger1.
        If DialogResult = DialogResult.OK AndAlso lstTypes.SelectedValue IsNot Nothing Then gTempInteger1 = CInt(lstTypes.SelectedValue)
    End Sub

End Class
