' These Summary form members find or create visits for the current patient and case, open a
' workflow window for a visit, set a visit's treating provider, fill the one-row fgImages strip
' and handle clicks and hovers on it, and build the grid of complaint areas offered for graphing.
' Visit ids come out of ExistsAnyVisit or InsertNewVisit through ByRef parameters and go into
' LaunchWorkflow, which stores the current visit and case in shared globals before it shows the
' workflow. GetImagesForDisplay gives each image column a "~"-joined UserData string of six
' fields: id or path, description, default-program flag, image path, narrative path and visit id.
' The click and mouse-move handlers split that string by position, so the field order must match
' in all three. Images placed in cells are clones held by the grid, and CleanupImages disposes
' them when the form closes.
Imports melralin.solutions.globals
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.chirowrite

Partial Public Class Summary
	Inherits swfrmStandard.swfrmStandard

	''' <summary>
	''' One batch returns one row. It gives -1 when the patient and case have no visit on or before
	''' visitDate, and -2 when earlier visits exist but none falls exactly on visitDate with a
	''' matching visit type. Otherwise it gives that visit's id and its from_kiosk value. The result
	''' goes into the ByRef arguments, and True is returned on every path, so callers must check
	''' visitId. If the query fails, the arguments keep the caller's values.
	''' </summary>
	Private Function ExistsAnyVisit(ByVal patientId As String, ByVal caseId As String, ByVal visitDate As String , ByRef visitId As Integer, ByRef FromKiosk As String) As Boolean
		Dim dr As SqlClient.SqlDataReader
		Dim strSelect As String = " declare @nVisitId int, @sFromKiosk varchar(3) "
		strSelect += " if exists (select * from visits where patient_id = " & patientId & " and case_id = " & caseId & " and visit_date <= '" & Replace(visitDate, "'", "''") & "') begin"
		' With rowcount 1 and the descending order, the assignment takes the highest visit_id for
		' that date.
		strSelect += " set rowcount 1 "
		strSelect += " select @nVisitId = visit_id, @sFromKiosk = from_kiosk from visits a, visit_type b where patient_id = " & patientId & " and case_id = " & caseId & " and visit_date = '" & Replace(visitDate, "'", "''") & "' and a.visit_type_id = b.visit_type_id "
		strSelect += " order by visit_id desc " 
		strSelect += " set rowcount 0 "
		' @nVisitId is still null here when no row matched the exact date and the visit_type join.
		strSelect += " if @nVisitId is null select -2,null else select @nVisitId,@sFromKiosk end else select -1,null"

		Try
			dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, strSelect)
			If dr.Read() Then
				visitId = dr.GetInt32(0)
				' from_kiosk may be null, so it goes through sNullToEmpty.
				FromKiosk = swglobals.sNullToEmpty(dr(1))
			End If
		Catch excSQL As Exception
			MessageBox.Show("There was a problem trying to check if a visit exists: " & excSQL.ToString)
		Finally
			If dr IsNot Nothing Then dr.Close()
		End Try

		Return True
	End Function

	''' <summary>
	''' A VisitId of 0 means the newest visit of this patient and case. Otherwise the workflow id
	''' comes from the visit's type. Origin 1 prefers the case's default SOAP workflow and then the
	''' global external one. Origin 2 falls back to the exam defaults. For example, VisitId 0 with
	''' Origin 2 leaves wfid at 0, so it becomes 2.
	''' </summary>
	Private Sub LaunchWorkflow(ByVal VisitId As Int32, ByVal Origin As Int32)
		Dim dr As SqlClient.SqlDataReader
		Dim sSelect As String
		Dim wfid As Int32
        If VisitId = 0 Then
			sSelect = "select max(visit_id) from visits where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString
			Try
				dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSelect)
				If dr.Read Then
					' When the case has no visits, max returns null and GetInt32 throws. The catch
					' shows a message, and VisitId stays 0, so the method exits below.
					VisitId = dr.GetInt32(0)
				End If
			Catch excSql As Exception
				MessageBox.Show("There was a problem trying to obtain last visit.")
			Finally
				If dr IsNot Nothing Then dr.Close()
			End Try

			If VisitId = 0 Then
				MessageBox.Show("Error creating new visit")
				Exit Sub
			End If

			' The current visit is stored globally before the workflow window is created.
			swglobals.gnCurrentVisitId = VisitId
		Else
			swglobals.gnCurrentVisitId = VisitId

			sSelect = "select wf_id from visits a, visit_type b where a.visit_type_id = b.visit_type_id and patient_id = " & PatientId.ToString & " and visit_id = " & VisitId.ToString
			Try
				dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSelect)
				If dr.Read Then
					' If no row matches, wfid stays 0 and the fallbacks below decide.
					wfid = dr.GetInt32(0)
				End If
			Catch excsql As Exception
				MessageBox.Show("There was a problem trying to determine what workflow to open.")
			Finally
				If dr IsNot Nothing Then dr.Close()
			End Try
		End If

		swglobals.gnCurrentCaseId = CaseId

		sSelect = "select default_exam_wf_id, default_soap_wf_id from cases where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString
		Try
			dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSelect)
			If dr.Read Then
				' The values pass through intNullToEmpty, and only positive values count as set
				' below.
				DefaultExamWfId = swglobals.intNullToEmpty(dr.Item(0))
				DefaultSOAPWfId = swglobals.intNullToEmpty(dr.Item(1))
			End If
		Catch excsql As Exception
			MessageBox.Show("There was a problem trying to copying a visit.")
		Finally
			If dr IsNot Nothing Then dr.Close()
		End Try

		' For SOAP origin the case default wins over the global external id. If both are unset,
		' the id from the visit type is kept.
		If Origin = 1 Then
			If DefaultSOAPWfId > 0 Then
				wfid = DefaultSOAPWfId
			ElseIf swglobals.gExternalSoapWfId > 0 Then
				wfid = swglobals.gExternalSoapWfId
			End If			
		End If

		' A zero id always becomes 2, and the Origin 2 branch is then skipped. Example: visit type
		' wf_id 5, Origin 2, no exam defaults: the id becomes 1.
		If wfid = 0 Then
			wfid = 2
		ElseIf Origin = 2 Then
			wfid = 1
			If DefaultExamWfId > 0 Then
				wfid = DefaultExamWfId
			ElseIf swglobals.gExternalExamWfId > 0 Then
				wfid = swglobals.gExternalExamWfId
			End If
		End If

		Dim WorxFlow1 As worxflow.WorxFlow
		WorxFlow1 = New worxflow.WorxFlow(wfid)
		swglobals.CenterWindowInTab(WorxFlow1)
		WorxFlow1.Show()
	End Sub

	''' <summary>
	''' The visit type is chosen in this order: _VisitTypeId, then ExamVisitTypeId, then "2" for
	''' Origin 1 or "4" otherwise. For example, Origin 1 with ExamVisitTypeId 7 and _VisitTypeId 0
	''' gives 7. The new key is written to VisitId before the insert, so the caller gets it even
	''' when False is returned.
	''' </summary>
	Private Function InsertNewVisit(ByRef VisitId As Integer, ByVal Origin As Integer, ByVal ExamVisitTypeId As Int32, ByVal VisitDate As String) As Boolean
        Dim sVisitType As String, nNewVisitId As Integer
		Dim lSQL As String

        If Origin = 1 Then
            sVisitType = "2"
        Else
            sVisitType = "4"
        End If

        If ExamVisitTypeId > 0 Then
            ' The integer is converted implicitly into the string used in the SQL.
            sVisitType = ExamVisitTypeId
        End If
		
		If _VisitTypeId > 0 Then
			sVisitType = _VisitTypeId
		End If

        nNewVisitId = swglobals.GetKey("visits", "visit_id")
        VisitId = nNewVisitId
    	
        lSQL = "insert into visits (patient_id,	case_id, visit_id, visit_date, visit_type_id, row_version) values (" & PatientId.ToString & "," & CaseId.ToString & "," & nNewVisitId.ToString & ",'" & Replace(VisitDate, "'", "''") & "', " & sVisitType & ", 1 )"

		Try
			dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, lSQL)
			' The audit entry is written only after the insert succeeded. If it throws, False is
			' also returned.
			swglobals.AuditInsert(201, PatientId, CaseId, nNewVisitId, "Create Visit - SUMM New", Today().ToShortDateString, "visits", "", "C")
		Catch exc As Exception
			MessageBox.Show("There was a problem trying to create a new visit.")
			Return False
		End Try

        Return True

    End Function

	''' <summary>
	''' Keeps one treatment row per visit in a single batch. It updates the provider when a row
	''' exists, and otherwise inserts a row stamped with the current employee, row_version 1 and
	''' dbo.offsetdate of the global time offset.
	''' </summary>
	Private Sub MakeAssignedProviderTreatingProvider(ByVal VisitId As Int32, ByVal ProviderId As Int32)
		Dim strSql As String = " if exists (select * from phys_exam_daily_treatments where visit_id = " & VisitId.ToString & ")"
		strSql += " begin "
		strSql += " update phys_exam_daily_treatments set treating_provider_id = " & ProviderId.ToString & " where visit_id = " & VisitId.ToString
		strSql += " end "
		strSql += " else "
		strSql += " begin "
		strSql += " insert into phys_exam_daily_treatments (visit_id, treating_provider_id, create_employee_id, row_version, create_dt ) values ("
		strSql += VisitId.ToString & "," & ProviderId.ToString & "," & swglobals.gnEmployeeId.ToString & ",1,dbo.offsetdate(" & swglobals.gTimeOffset.ToString & "))"
		strSql += " end "

		Try
			dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, strSql)
		Catch excSql As Exception
			MessageBox.Show("There was a problem updating treating provider: " & excSql.ToString)
		End Try
	End Sub

	''' <summary>
	''' Acts on the column under the mouse in the single image row. With the default-program flag
	''' "Y", it offers the narrative and then opens the image file. Otherwise a thumbnail opens the
	''' images window, and a text cell offers the narrative and then opens the path in field 0.
	''' </summary>
	Private Sub fgImages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgImages.Click
		Dim lSql As String
		Dim fields() As String
		Dim cIm As Image
		Dim sVisitDesc As String = ""
		Dim dr As SqlClient.SqlDataReader

		' MouseCol is -1 when the pointer is over no column.
		If fgImages.MouseCol = -1 Then
			Exit Sub
		End If

		'get user data from col
		Dim separator() As Char = "~".ToCharArray
		'get image if it exists
		cIm = fgImages.GetCellImage(_row.Index, fgImages.MouseCol)
		fields = CType(fgImages.Cols(fgImages.MouseCol).UserData, String).Split(separator)

		If fields(2) = "Y" Then
			' Field 5 is the visit id, written as a number by GetImagesForDisplay, with 0 when
			' there is none. A narrative file path in field 4 takes priority over the visit's
			' text.
			If fields(4) <> "" Or CType(fields(5), Integer) > 0 Then
				If MessageBox.Show("Would you like to open the associated narrative?", "Validation?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
					If fields(4) <> "" Then
						swglobals.OpenWithDefaultProgram(fields(4))
					ElseIf CType(fields(5), Integer) > 0 Then
						sVisitDesc = ""
						' lSql is still Nothing here, and concatenation treats Nothing as empty.
						lSql += " select xray_desc from visits where visit_id=" & fields(5)
						dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, lSql)
						' If several rows came back, the last one read would supply the text.
						While dr.Read()
							sVisitDesc = swglobals.sNullToEmpty(dr(0))
						End While
						dr.Close()
						Dim AssociatedNote1 As patient.AssociatedNote
						AssociatedNote1 = New patient.AssociatedNote(sVisitDesc)
						swglobals.CenterWindowInTab(AssociatedNote1)
						AssociatedNote1.Show()
					End If
				End If
			End If
			' With use_default_program "Y" the file, where it exists, opens in its default program,
			' whether or not a narrative was shown.
			If IO.File.Exists(fields(3)) Then swglobals.OpenWithDefaultProgram(fields(3))
		Else
			If cIm IsNot Nothing Then
				' display programed images
				Dim PatientImages As patient.PatientImagesMockup
				' The cell image is handed over together with the id, narrative path and visit id
				' from the column data.
				PatientImages = New patient.PatientImagesMockup(PatientId, fields(0), cIm, fields(4), CType(fields(5), Integer))
				swglobals.CenterWindowInTab(PatientImages)
				PatientImages.Show()
			Else
				If fields(4) <> "" Or CType(fields(5), Integer) > 0 Then
					If MessageBox.Show("Would you like to open the associated narrative?", "Validation?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
						If fields(4) <> "" Then
							swglobals.OpenWithDefaultProgram(fields(4))
						ElseIf CType(fields(5), Integer) > 0 Then
							sVisitDesc = ""
							lSql += " select xray_desc from visits where visit_id=" & fields(5)
							dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, lSql)
							While dr.Read()
								sVisitDesc = swglobals.sNullToEmpty(dr(0))
							End While
							dr.Close()
							Dim AssociatedNote1 As patient.AssociatedNote
							AssociatedNote1 = New patient.AssociatedNote(sVisitDesc)
							swglobals.CenterWindowInTab(AssociatedNote1)
							AssociatedNote1.Show()
						End If
					End If
				End If
				' A "Can't Load" cell keeps the image id in field 0 and has no file to open.
				If IO.File.Exists(fields(0)) Then swglobals.OpenWithDefaultProgram(fields(0))
			End If
		End If
	End Sub

	''' <summary>
	''' Adds one square column per patient image flagged for the summary, in sequence_no order. A
	''' file is loaded as a thumbnail only when its path has a backslash, its folder and file exist,
	''' and its last three characters are bmp, jpg, gif or tif. For example, "C:\x\scan.jpeg" ends
	''' in "peg" and is shown as type and date text.
	''' </summary>
	Private Sub GetImagesForDisplay()
		Dim ext, dir, sPath As String
		Dim dr As SqlClient.SqlDataReader
		Dim sSql As String
		Dim stream As IO.FileStream
		Dim iImage As Image
		Dim sNarrativeName As String = ""
		Dim nVisitId As Int32

		SetBorderStyle()

		sSql = "select image_id, image_dt, image_path, b.description type_desc, a.description, a.sequence_no, b.use_default_program, a.narrative_path, a.visit_id  from patient_images a, image_type b "
		sSql += " where patient_id = " & PatientId.ToString & " and a.image_type_id = b.image_type_id and display_on_summary = 'Y' order by a.sequence_no"
		dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSql)
		Do While dr.Read
			sNarrativeName = swglobals.sNullToEmpty(dr.Item("narrative_path"))
			nVisitId = swglobals.intNullToEmpty(dr.Item("visit_id"))
			_col = fgImages.Cols.Add
			' Column width equal to the row height makes each cell square.
			_col.Width = _row.Height
			_col.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.Scale
			_col.UserData = CStr(dr.Item("image_id")) & "~" & swglobals.sNullToEmpty(dr.Item("description")) & "~" & swglobals.sNullToEmpty(dr.Item("use_default_program")) & "~" & swglobals.sNullToEmpty(dr.Item("image_path")) & "~" & swglobals.sNullToEmpty(dr.Item("narrative_path")) & "~" & swglobals.intNullToEmpty(dr.Item("visit_id")).ToString

			sPath = swglobals.sNullToEmpty(dr.Item("image_path"))

			If sPath.LastIndexOf("\") > -1 Then
				dir = sPath.Substring(0, sPath.LastIndexOf("\"))
				ext = sPath.Substring(sPath.Length - 3, 3).ToLower
				If IO.Directory.Exists(dir) Then
					If IO.File.Exists(sPath) Then
						If ext = "bmp" Or ext = "jpg" Or ext = "gif" Or ext = "tif" Then
							Try
								stream = New IO.FileStream(sPath, IO.FileMode.Open, IO.FileAccess.Read)
								iImage = Image.FromStream(stream)

								' Image.FromStream needs its stream for the image's lifetime, so
								' the grid gets a clone and the original and the stream can then
								' be disposed.
								fgImages.SetCellImage(_row.Index, _col.Index, CType(iImage.Clone, Image))
								stream.Close()

								If iImage IsNot Nothing Then
									iImage.Dispose()
									iImage = Nothing
								End If

								If stream IsNot Nothing Then
									stream.Dispose()
									stream = Nothing
								End If

								' The border marks thumbnails that have a narrative file or a
								' linked visit.
								If sNarrativeName <> "" Or nVisitId <> 0 Then
									Dim cellrg As C1.Win.C1FlexGrid.CellRange = fgImages.GetCellRange(_row.Index, _col.Index)
									cellrg.Style = fgImages.Styles("Border")
								End If
							Catch exc As Exception
								If stream IsNot Nothing Then stream.Dispose() : stream = Nothing
								MsgBox(exc.ToString)
							End Try
						Else
							' Column 1 is image_dt.
							fgImages.Item(_row.Index, _col.Index) = swglobals.sNullToEmpty(dr.Item("type_desc")) & vbCrLf & CType(dr.Item(1), Date).ToShortDateString
							' For files not shown as thumbnails, field 0 becomes the file path,
							' which the click handler opens in its default program.
							_col.UserData = sPath & "~" & swglobals.sNullToEmpty(dr.Item("description")) & "~" & swglobals.sNullToEmpty(dr.Item("use_default_program")) & "~" & swglobals.sNullToEmpty(dr.Item("image_path")) & "~" & swglobals.sNullToEmpty(dr.Item("narrative_path")) & "~" & swglobals.intNullToEmpty(dr.Item("visit_id")).ToString
						End If
					Else
						' The folder exists, but the file does not.
						fgImages.Item(_row.Index, _col.Index) = "Can't Load"
					End If
				Else
					' The folder in the path does not exist.
					fgImages.Item(_row.Index, _col.Index) = "Can't Load"
				End If
			Else
				' There is no backslash, so no folder can be taken from the path.
				fgImages.Item(_row.Index, _col.Index) = "Can't Load"
			End If
		Loop

		dr.Close()

	End Sub

	''' <summary>
	''' Releases the grid images when the form closes.
	''' </summary>
	Public Overrides Function FormClosingCleanup() As Boolean
		CleanupImages()
	End Function

	''' <summary>
	''' Disposes the image in the image row of each column. Text cells return Nothing and are
	''' skipped. The forced collection then frees the bitmap memory.
	''' </summary>
	Private Sub CleanupImages()
		Dim c As C1.Win.C1FlexGrid.Column
		Dim cIm As Object

		For Each c In fgImages.Cols
			cIm = fgImages.GetCellImage(_row.Index, c.Index)
			If cIm IsNot Nothing Then
				cIm.Dispose()
				cIm = Nothing
			End If
		Next
		GC.Collect()
	End Sub

	''' <summary>
	''' Shows the description in field 1 as the tooltip, and resets the tooltip only when the text
	''' changes. A column without UserData makes the split throw, and the catch ignores it.
	''' </summary>
	Private Sub fgImages_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgImages.MouseMove
		Dim fields() As String

		If fgImages.MouseCol = -1 Then
			Exit Sub
		End If

		Try
			'get user data from col
			Dim separator() As Char = "~".ToCharArray
			fields = CType(fgImages.Cols(fgImages.MouseCol).UserData, String).Split(separator)

			Dim strDesc As String
			If fields(1) = "" Then
				ToolTip1.SetToolTip(fgImages, "")
				Exit Sub
			End If
			strDesc = fields(1)
			If strDesc <> ToolTip1.GetToolTip(fgImages) Then
				ToolTip1.SetToolTip(fgImages, strDesc)
			End If
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' For each distinct complaint area of this patient and case, it takes the complaint from the
	''' newest visit and labels it "body_side description". The labels are laid out four per row,
	''' then fixed outcome entries are added, empty rows are hidden, and the visit dates are loaded.
	''' </summary>
	Private Sub BuildGraphComplaints()
		Dim i As Int32
		Dim drData, drComplaint As SqlClient.SqlDataReader
		Dim sSQL As String
		Dim nColumn As Int32
        Dim lComplaint As String
		Dim cr As C1.Win.C1FlexGrid.Row

		i = 0
		' Another case may have been listed before: its areas and rows go first.
		GraphComplaintAreas.Clear()
		' Setting the count to 0 and then to 7 clears the text and checks left from earlier.
		fgGraphComplaintAreas.Rows.Count = 0
		fgGraphComplaintAreas.Rows.Count = 7
		'COMPLAINT AREAS
		nColumn = 0
		sSQL = "select distinct image_areas_id from patient_complaints where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString
		drData = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSQL)
		Do While drData.Read
			GraphComplaintAreas.Add(drData.Item(0))
			sSQL = "select a.image_areas_id, complaint_id, b.description, a.location, a.body_side, a.visit_id , c.visit_date from patient_complaints a, image_areas b, visits c where a.patient_id = " & PatientId.ToString & " and a.case_id = " & CaseId.ToString & " and a.image_areas_id = b.image_areas_id "
			sSQL += " and a.image_areas_id = " & drData.Item(0).ToString
			sSQL += " and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_id = c.visit_id"
			'order by visit_date desc to find the most recent visit for the graphs
			sSQL += " order by visit_date desc"
			' The second connection is used because drData still holds an open reader on the
			' first.
			drComplaint = dbHelper.ExecuteReader(swglobals.gDBConnection2, CommandType.Text, sSQL)
			If drComplaint.Read Then
				lComplaint = drComplaint.Item(4).ToString & " " & drComplaint.Item(2).ToString
				' Trim removes the leading space when body_side is empty.
				lComplaint = lComplaint.Trim
				' Areas fill columns 0 to 3 of a row. The 5th area wraps to row 1, column 0. Once
				' i has passed 4, the next area ends the loop.
				If i > 4 Then
					i = 4
					'exit if try to enter more than 5 rows
					drComplaint.Close()
					Exit Do
				ElseIf nColumn > 3 Then
					i += 1
					nColumn = 0
				End If
				fgGraphComplaintAreas.Item(i, nColumn) = lComplaint
				fgGraphComplaintAreas.SetCellCheck(i, nColumn, C1.Win.C1FlexGrid.CheckEnum.Checked)
				nColumn += 1
			End If
			drComplaint.Close()
		Loop
		drData.Close()
		' Rows 5 and 6 always hold the fixed overall and questionnaire entries.
		fgGraphComplaintAreas.Item(5, 0) = "Overall Pain"
		fgGraphComplaintAreas.SetCellCheck(5, 0, C1.Win.C1FlexGrid.CheckEnum.Checked)
		fgGraphComplaintAreas.Item(5, 1) = "Overall Health"
		fgGraphComplaintAreas.SetCellCheck(5, 1, C1.Win.C1FlexGrid.CheckEnum.Checked)

		fgGraphComplaintAreas.Item(6, 0) = "Oswestry"
		fgGraphComplaintAreas.SetCellCheck(6, 0, C1.Win.C1FlexGrid.CheckEnum.Checked)
		fgGraphComplaintAreas.Item(6, 1) = "Neck Disability"
		fgGraphComplaintAreas.SetCellCheck(6, 1, C1.Win.C1FlexGrid.CheckEnum.Checked)
		fgGraphComplaintAreas.Item(6, 2) = "Roland Morris"
		fgGraphComplaintAreas.SetCellCheck(6, 2, C1.Win.C1FlexGrid.CheckEnum.Checked)
		fgGraphComplaintAreas.Item(6, 3) = "(PDQ) Pain Disability"
		fgGraphComplaintAreas.SetCellCheck(6, 3, C1.Win.C1FlexGrid.CheckEnum.Checked)

		' Rows whose first cell is empty are hidden. For example, with three areas, rows 1 to 4
		' are hidden.
		For Each cr In fgGraphComplaintAreas.Rows
			If cr.Item(0) = "" Then
				fgGraphComplaintAreas.Rows(cr.Index).Visible = False
			End If
		Next cr

		Call loadVisitDates()
		rbSymptoms.Checked = True
	End Sub

End Class
