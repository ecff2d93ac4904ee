' Builds a printable summary by spreading each visible row of fgHistory into a five-line S-O-A-P-T
' block in fgMod, then sizes and styles that grid. MergeFlexCells lets equal adjacent cells in
' fgMod merge, which joins the repeated values written to column 1. ModifyFlexGrid writes fgMod by
' computed row index, so fgHistory must already be filled and its row order sets the layout. Two
' query helpers read through swglobals.gDBConnection2: one counts a case's visits since its count
' start date, the other shows the next appointment in the form title.
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports melralin.solutions.globals
Imports melralin.solutions.globals.swglobals


Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Form Variables"

#Region "Form Level Variables"
#End Region

#End Region

#Region " Windows Form Designer generated code "


    Private Sub ModifyFlexGrid()

        Dim myRow As Row
        Dim rowpos As Integer = 0
        Dim SOAP As New ArrayList
        Dim lastColumn As Integer = 5
        Dim i, j, col, fgHistoryColumnCount As Integer

        fgHistoryColumnCount = 5
        Dim tempList As New ArrayList

        'this an arraylist to contain the column information for 
        'each visit_date column.
        'the soap row does need to be added to the list because 
        'we are decalaring the array list manually

        SOAP.Add("S")
        SOAP.Add("O")
        SOAP.Add("A")
        SOAP.Add("P")
        SOAP.Add("T")

        'add the fixed row count
        If fgMod.Rows.Count < fgHistory.Rows.Count Then
            ' Inserts 10000 hidden rows so the index-based writes below stay inside the grid; a
            ' row becomes visible only when note text is written to it.
            For i = 0 To 9999
                fgMod.AddItem("0", i)
                fgMod.Rows(i).Visible = False
            Next
        End If

        For Each myRow In fgHistory.Rows

            For col = 0 To lastColumn
                ' Section heading rows and hidden history rows produce no text.
                If Not (fgHistory(rowpos, col) = "Subjective" Or fgHistory(rowpos, col) = "Objective" Or fgHistory(rowpos, col) = "Treatments Performed" Or fgHistory(rowpos, col) = "Plan" Or fgHistory(rowpos, col) = "Assessment") And fgHistory.Rows(rowpos).IsVisible Then
                    If Not col = 0 Then

                        ' Each pass appends all five fields again. When every pass on the row has
                        ' added, item col (1 to 5) gives Subjective, Objective, Assessment, Plan,
                        ' then Treatments from the second copy, matching the S-O-A-P-T labels.
                        tempList.Add(fgHistory(rowpos, "colTreatments"))
                        tempList.Add(fgHistory(rowpos, "colSubjective"))
                        tempList.Add(fgHistory(rowpos, "colObjective"))
                        tempList.Add(fgHistory(rowpos, "colAssessment"))
                        tempList.Add(fgHistory(rowpos, "colPlan"))

                        ' Each history row r owns fgMod rows 5r to 5r+4; for r = 2, col = 1 writes
                        ' row 10 and col = 5 writes row 14.
                        fgMod.Rows(col + rowpos * fgHistoryColumnCount - 1).Visible = True
                        fgMod(col + rowpos * fgHistoryColumnCount - 1, 3) = tempList.Item(col)
                        ' Strips RTF markers so plain text shows: \rtf1 and braces are removed,
                        ' and each \par becomes a line break.
                        fgMod(col + rowpos * fgHistoryColumnCount - 1, 3) = Replace(fgMod(col + rowpos * fgHistoryColumnCount - 1, 3), "\rtf1", "")
                        fgMod(col + rowpos * fgHistoryColumnCount - 1, 3) = Replace(fgMod(col + rowpos * fgHistoryColumnCount - 1, 3), "{", "")
                        fgMod(col + rowpos * fgHistoryColumnCount - 1, 3) = Replace(fgMod(col + rowpos * fgHistoryColumnCount - 1, 3), "}", "")
                        fgMod(col + rowpos * fgHistoryColumnCount - 1, 3) = Replace(fgMod(col + rowpos * fgHistoryColumnCount - 1, 3), "\par", vbCrLf)
                    End If
                End If


                ' Copies the row's first cell to column 1 on rows 5r to 5r+5; the next history row
                ' overwrites row 5(r+1), so each block carries its own value.
                If Not fgHistory(rowpos, 0) = "Visit Date" Then
                    fgMod(col + rowpos * fgHistoryColumnCount, 1) = fgHistory(rowpos, 0)
                End If


                For j = 1 To 5
                    ' Labels go to rows 5r+5 to 5r+9, the block of the next history row; for r =
                    ' 0, rows 5 to 9 get S through T.
                    fgMod(j + rowpos * fgHistoryColumnCount + 4, 2) = SOAP.Item(j - 1)
                    fgMod.AutoSizeCol(2)

                    ' Hides a labelled row while its text cell is empty; writing text there later
                    ' makes it visible again.
                    If fgMod(j + rowpos * fgHistoryColumnCount + 4, 3) = Nothing Then fgMod.Rows(j + rowpos * fgHistoryColumnCount + 4).Visible = False
                Next

            Next

            ' Cleared for each history row so index col reads fields from the current row only.
            tempList.Clear()


            'hide the first five rows they are the soap header
            'and coresponding rows

            fgMod.Rows(0).Visible = False
            fgMod.Rows(1).Visible = False
            fgMod.Rows(2).Visible = False
            fgMod.Rows(3).Visible = False
            fgMod.Rows(4).Visible = False
            fgMod.Cols(0).Visible = False

            rowpos = rowpos + 1

        Next

        fgMod.AllowResizing = True
        fgMod.Cols(1).Width = 150
        fgMod.Cols(2).Width = 20
        fgMod.Cols(3).Width = 700
        fgMod.Styles("Normal").WordWrap = True
        ' Word wrap is set first so AutoSizeRows grows each row to the wrapped height of the
        ' 700-wide text column.
        fgMod.AutoSizeRows()
        fgMod.Styles.Normal.Border.Color = Color.Black
        fgColumnsHidden = True

    End Sub

    Private Sub MergeFlexCells()

        Dim i As Integer
        ' RestrictCols, with merging allowed on every column, merges adjacent cells that hold
        ' equal values.
        fgMod.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols

        For i = fgMod.Cols.Fixed To fgMod.Cols.Count - 1
            fgMod.Cols(i).AllowMerging = True
        Next

        fgMod.Cols(0).Width = 100

    End Sub
    Private Function GetVisitCountFromStartDate(ByVal CaseId As Integer) As Integer

        Dim strSql As String
        strSql = "SELECT  c.visits_allowed, c.visit_count_start_dt, p.first_name, p.last_name " & _
                 "FROM cases c, visits v, patient p " & _
                    "WHERE v.case_id = c.case_id and p.patient_id=c.patient_id and c.case_id=" & CaseId.ToString & " and v.visit_date >= c.visit_count_start_dt"

        Dim dRdr As SqlDataReader
        dRdr = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection2, System.Data.CommandType.Text, strSql)
        Dim visitCount As Integer

        ' Counts one joined row per visit on or after the case's start date; the result is 0 when
        ' none match.
        While dRdr.Read
            visitCount += 1
        End While

        dRdr.Close()

        Return visitCount

    End Function

    Private Sub GetNextAppointmentDate()
        If swglobals.gSchedulerEnabled Then
            'Try to get the appointment date from the database
            Dim strSql As String
            ' The cutoff is tomorrow as yyyy-MM-dd, so only appointments after the start of
            ' tomorrow qualify; statuses 3 and 4 are excluded, but a null status is kept.
            strSql = "SELECT  a.start_dt  " & _
                     "FROM appointments a " & _
                       "WHERE a.case_id=" & CaseId.ToString & " AND a.patient_id = " & PatientId.ToString & "and a.start_dt > '" & _
                                 Now.AddDays(1).ToString("u").Substring(0, 10) & "' "
            strSql += " and (status_id not in (3,4) or status_id is null) ORDER BY a.start_dt DESC "


            Dim dRdr As SqlDataReader
            dRdr = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection2, System.Data.CommandType.Text, strSql)


            ' Rows arrive latest first and each one overwrites the title, so the earliest
            ' qualifying appointment is left showing; with no rows the title is unchanged.
            While dRdr.Read

                Me.Text = "Patient Travel Card (Next Appointment: " & dtNullToEmpty(dRdr.Item("start_dt")).ToString("MM/dd/yy ddd hh:mm tt") & ")"

            End While

            dRdr.Close()

        End If
    End Sub

#End Region

End Class ' Summary
