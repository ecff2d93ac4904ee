Imports System.Data.SqlClient
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swWindowControls

Namespace Global.Melralin.Solutions.swfrmStandard

    ''' <summary>
    ''' The base of the program's data screens. On load it reads the row of ZTableName keyed by
    ''' the controls marked ZIsKey into myDataset, binds every control that names a column to it
    ''' and then calls LoadComplete. The panel on the left holds the screen's buttons and Close.
    ''' </summary>
    Public Class swfrmStandard
        Inherits Form

        Friend WithEvents pnlStandard As swPanel
        Friend WithEvents swButtonClose As swButton
        Friend myDataset As DataSet
        Protected sSelectSQL As String = ""
        Protected sWhereSQL As String = ""
        Protected inkForm As Microsoft.Ink.Ink
        Protected inkForm2 As Microsoft.Ink.Ink
        Public bSkipAuditSetting As Boolean
        Public bSkipSave As Boolean
        Public Property AuditPatientId As Integer
        Public Property ZScreenId As Integer
        Public Property ZTableName As String = ""

        Public Sub New()
            ' The screens are laid out for Windows fonts; scaling them to this machine's font
            ' metrics would change the sizes the screens set.
            AutoScale = False
            myDataset = New DataSet
            pnlStandard = New swPanel With {.Dock = DockStyle.Left, .Width = 80}
            swButtonClose = New swButton With {.Text = "Close", .Dock = DockStyle.Bottom, .Height = 40}
            pnlStandard.Controls.Add(swButtonClose)
            Controls.Add(pnlStandard)
        End Sub

        Public Overridable Function LoadComplete(ByVal bnew As Boolean) As Boolean
            Return True
        End Function

        Public Overridable Function FormClosingCleanup() As Boolean
            Return True
        End Function

        Public Sub swfrmStandard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Dim keys As New List(Of swTextBox)
            FindControls(Me, keys, True)
            If sSelectSQL = "" Then sSelectSQL = "select * from " & ZTableName
            Dim cmd As New SqlCommand With {.Connection = gDBConnection1}
            If sWhereSQL = "" Then
                For Each key As swTextBox In keys
                    sWhereSQL &= If(sWhereSQL = "", " where ", " and ") & key.ZColumnName & " = @" & key.ZColumnName
                Next
            End If
            For Each key As swTextBox In keys
                cmd.Parameters.AddWithValue("@" & key.ZColumnName, If(key.ZDataType = "Number", CObj(CInt(key.Text)), key.Text))
            Next
            cmd.CommandText = sSelectSQL & sWhereSQL
            If myDataset.Tables.Contains(ZTableName) Then myDataset.Tables.Remove(ZTableName)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(myDataset, ZTableName)
            End Using
            Dim table As DataTable = myDataset.Tables(ZTableName)
            Dim bnew As Boolean = table.Rows.Count = 0
            Dim bound As New List(Of Control)
            FindControls(Me, bound, False)
            For Each ctl As Control In bound
                BindControl(ctl, table, bnew)
            Next
            LoadComplete(bnew)
        End Sub

        ''' <summary>
        ''' Collects the key text boxes (keysOnly) or every control that names a column.
        ''' </summary>
        Private Sub FindControls(Of T As Control)(ByVal parent As Control, ByVal found As List(Of T), ByVal keysOnly As Boolean)
            For Each ctl As Control In parent.Controls
                Dim col As String = ColumnOf(ctl)
                If col <> "" AndAlso (Not keysOnly OrElse (TypeOf ctl Is swTextBox AndAlso CType(ctl, swTextBox).ZIsKey)) Then found.Add(CType(ctl, T))
                FindControls(ctl, found, keysOnly)
            Next
        End Sub

        Private Shared Function ColumnOf(ByVal ctl As Control) As String
            If TypeOf ctl Is swTextBox Then Return CType(ctl, swTextBox).ZColumnName & ""
            If TypeOf ctl Is swComboBox Then Return CType(ctl, swComboBox).ZColumnName & ""
            If TypeOf ctl Is inkcontrols.swInkPicture Then Return CType(ctl, inkcontrols.swInkPicture).ZColumnName & ""
            Return ""
        End Function

        Private Sub BindControl(ByVal ctl As Control, ByVal table As DataTable, ByVal bnew As Boolean)
            Dim col As String = ColumnOf(ctl)
            If Not table.Columns.Contains(col) Then Exit Sub
            If TypeOf ctl Is inkcontrols.swInkPicture Then
                If inkForm Is Nothing Then inkForm = New Microsoft.Ink.Ink
                inkForm.Load(If(bnew OrElse IsDBNull(table.Rows(0)(col)), Nothing, CType(table.Rows(0)(col), Byte())))
                CType(ctl, inkcontrols.swInkPicture).ActiveInk = inkForm
            ElseIf TypeOf ctl Is swComboBox Then
                If CType(ctl, swComboBox).DataSource IsNot Nothing Then ctl.DataBindings.Add("SelectedValue", myDataset, ZTableName & "." & col)
            ElseIf Not CType(ctl, swTextBox).ZIsKey Then
                ctl.DataBindings.Add("Text", myDataset, ZTableName & "." & col)
            End If
        End Sub

        ''' <summary>
        ''' Removes the data bindings of a control and all the controls inside it.
        ''' </summary>
        Public Sub ClearBinds(ByVal parent As Control)
            parent.DataBindings.Clear()
            For Each ctl As Control In parent.Controls
                ClearBinds(ctl)
            Next
        End Sub

        ''' <summary>
        ''' Mono draws the title bar of a window inside the main window itself and keeps showing
        ''' the old title when the text changes; its frame is drawn again (no such type on Windows).
        ''' </summary>
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If IsMdiChild AndAlso IsHandleCreated AndAlso InvalidateFrame IsNot Nothing Then InvalidateFrame.Invoke(Nothing, New Object() {Handle})
        End Sub

        Private Shared ReadOnly InvalidateFrame As Reflection.MethodInfo = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")?.GetMethod("InvalidateNC", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)

        Private Sub swButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles swButtonClose.Click
            Close()
        End Sub

        Private Sub swfrmStandard_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
            FormClosingCleanup()
        End Sub

    End Class

End Namespace
