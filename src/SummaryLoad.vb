' Fills the patient summary screen for the current visit and case from the database and from the
' ink on the main ink control. LoadComplete runs the loaders in a fixed order and swaps the ink
' control for a flattened picture when strokes exist. It rearranges panels to make room for a
' subluxation list when global display settings ask for one. It also compares the case's visit
' count with the allowed visits, and can open the trends tab with a date range queried from this
' case's visits. LoadSOAPBinds, AutosizeImage and LoadDailyTreatments are helpers that fill shared
' bind lists, fit an image into a picture box and fill the treatments grid.
Imports melralin.solutions.globals
Imports melralin.solutions.swdbhelper

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Form Overrides "

    ''' <summary>
    ''' The base form's load runs first, and the balloon style is applied to ToolTip1 afterwards.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        '' add tooltip processing
        swGlobals.SetBalloonStyle(Me.ToolTip1)
    End Sub

#End Region

#Region "Form load code"
    ''' <summary>
    ''' Several steps depend on bLoading still being set. The panel layout and loadCases run before
    ''' bLoading is cleared further down, so those steps happen only while it is true.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        Dim inkStrokes As Microsoft.Ink.Strokes
        Dim dImage As Image
        Dim SQL As String = ""
        Dim binit As Boolean = False

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: LoadCompleteStart")
        LoadCorrectImage()

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before gRunningOnTabletPC")
        Try
            ' On a tablet the strokes come from the control's own Ink, otherwise from its
            ' _InkOverlay. Either way only the stroke count is used to decide whether to swap the
            ' controls.
            If gRunningOnTabletPC Then
                inkStrokes = Me.ipMain.Ink.Strokes
            Else
                inkStrokes = Me.ipMain._InkOverlay.Ink.Strokes
            End If

            If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before inkstrokes > 0")
            ' When strokes exist, GenerateCombinedImage2 flattens them into one image shown in
            ' picMain, and ipMain is hidden. Any failure here is only logged, so the rest of the
            ' summary still loads with the ink control as it was.
            If inkStrokes.Count > 0 Then
                dImage = Me.ipMain.GenerateCombinedImage2()
                Me.AutosizeImage(dImage, Me.picMain, PictureBoxSizeMode.CenterImage)
                Me.picMain.Visible = True
                Me.ipMain.Visible = False
            End If

        Catch ex As Exception
            LogErrorToFile(ex.ToString)

        End Try

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before LoadDailyTreatments")
        LoadDailyTreatments()
        ' The white EmptyArea colour is set after the treatment rows are loaded, so any grid space
        ' below the last row shows white.
        fgTreatments.Styles.EmptyArea.BackColor = Color.White
        LoadManagementPlan()
        LoadXRay()
        GetLastVisitInfo()
        LoadPlanInfo()
        LoadDiagnosis()

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before ComplaintsAvailable")
        ' The complaints grid is used when structured complaints exist or when the free text is
        ' empty. For example, with no structured complaints and text present, the text box fills
        ' the panel instead. If both are empty, the grid is shown but PopulateComplaints is not
        ' called.
        If ComplaintsAvailable Or Me.txtChiefComplaints.Text = "" Then
            Me.txtChiefComplaints.Visible = False
            Me.fgComplaints.Visible = True
            If ComplaintsAvailable = True Then PopulateComplaints()

            If gDisplaySubluxOnSummary Then
                ' The moves below add a fixed 210 pixels to panel positions and widths. Running
                ' them again would shift the panels a further 210, which is why this block is
                ' limited to the loading pass.
                If bLoading And VisitId >= -1 Then
                    Me.pnlSubluxations.Visible = True
                    Me.lblSubluxations.Visible = True
                    If gUseJointDysfunction Then
                        lblSubluxations.Text = "Joint Dysfunction"
                    End If

                    ' The subluxation panel takes the complaint panel's old position and height,
                    ' and the complaint panel moves 210 to the right and narrows by 210. For
                    ' example, a complaint panel at X=10 and 600 wide ends at X=220 and 390 wide,
                    ' with subluxations at X=10.
                    Me.pnlSubluxations.Location = New Point(Me.pnlChiefComplaint.Location.X, Me.pnlChiefComplaint.Location.Y)
                    Me.pnlSubluxations.Height = Me.pnlChiefComplaint.Height
                    Me.pnlChiefComplaint.Location = New Point(Me.pnlChiefComplaint.Location.X + 210, Me.pnlChiefComplaint.Location.Y)
                    Me.pnlChiefComplaint.Width = Me.pnlChiefComplaint.Width - 210
                    Me.pnlComplaintsHeader.SendToBack()
                    Me.pnlComplaintsHeader.Dock = DockStyle.Top

                    Me.fgComplaints.Dock = DockStyle.Fill

                    ' In full-length mode the images and misc panels shift the same 210. The
                    ' subluxation panel goes to the complaint panel's new X minus 210, which is
                    ' its original X, at the top. It then spans the tab control's height less 20.
                    If gDisplaySubluxFullLength Then
                        Me.pnlImages.Location = New Point(Me.pnlImages.Location.X + 210, Me.pnlImages.Location.Y)
                        Me.pnlImages.Width = Me.pnlImages.Width - 210
                        Me.pnlMisc.Location = New Point(Me.pnlMisc.Location.X + 210, Me.pnlMisc.Location.Y)
                        Me.pnlMisc.Width = Me.pnlMisc.Width - 210
                        Me.pnlSubluxations.Location = New Point(Me.pnlChiefComplaint.Location.X - 210, 0)
                        Me.pnlSubluxations.Height = Me.SwTabControl1.Height - 20
                        Me.pnlSubluxationTitle.Visible = False

                        ' A font size value other than these three strings leaves the subluxation
                        ' grid's font unchanged.
                        If gDisplaySubluxFontSize = "Small" Then
                            Me.fgSubluxation.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                        ElseIf gDisplaySubluxFontSize = "Medium" Then
                            Me.fgSubluxation.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                        ElseIf gDisplaySubluxFontSize = "Large" Then
                            Me.fgSubluxation.Font = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                        End If

                    End If

                End If

                ' Unlike the layout above, the subluxation areas are reloaded on every call while
                ' the display setting is on.
                LoadSubluxationAreas()

            Else
                Me.pnlComplaintsHeader.Dock = DockStyle.Top
                Me.pnlSubluxations.Visible = False
                Me.fgComplaints.Dock = DockStyle.Fill
            End If

        Else
            Me.txtChiefComplaints.Dock = DockStyle.Fill
            Me.txtChiefComplaints.Visible = True
            Me.fgComplaints.Visible = False
        End If

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before LoadCases")
        ' The case list is loaded only on the first pass. The visit count code below reads
        ' cmbCases and _CaseCount, which this load sets up.
        If bLoading Then Me.loadCases()

        If CalledFrom = 1 Then
            Me.btnExam.Visible = False
            Me.pbExamToday.Visible = False
            Me.pbSoapToday.Visible = False
        End If

        ' Clearing bLoading here ends the first-load-only steps for later calls.
        Me.bLoading = False

        Me.bSkipSave = True

        lblCases.BackColor = SystemColors.Control
        Me.cmbCaseType.Visible = False

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before VisitsAllowed")
        Me.txtOverVisitsAllowed.Text = ""
        Me.txtVisitCount.ForeColor = Color.Black
        ' _CaseCount is indexed by the selected case, so it must hold one entry per cmbCases item
        ' and a case must be selected; a patient with no active case has none and no count.
        If Me.cmbCases.SelectedIndex > -1 Then txtVisitCount.Text = "Visits: " & _CaseCount.Item(Me.cmbCases.SelectedIndex).ToString
        ' The "***" flag appears within three visits of the limit, and the count turns red at the
        ' limit. For example, with 8 visits of 10 allowed, 8+3=11 is at least 10, so the flag
        ' shows, but the text stays black. At 10 visits it turns red. txtVisitsAllowed must hold
        ' integer text for these conversions.
        If Me.txtVisitsAllowed.Text <> "" And Me.cmbCases.SelectedIndex > -1 Then

            txtVisitCount.Text = txtVisitCount.Text & " / " & txtVisitsAllowed.Text
            If _CaseCount.Item(Me.cmbCases.SelectedIndex) + 3 >= CType(txtVisitsAllowed.Text, Integer) Then Me.txtOverVisitsAllowed.Text = "***"
            If _CaseCount.Item(Me.cmbCases.SelectedIndex) >= CType(txtVisitsAllowed.Text, Integer) Then Me.txtVisitCount.ForeColor = Color.Red

        End If

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before GetLastExamDate")
        GetLastExamDate()

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before gDisplayMyNotesInsteadOfImage")
        ' My Notes replaces both the picture and the ink view, and the expand button's caption
        ' becomes "Switch".
        If gDisplayMyNotesInsteadOfImage Then
            Me.picMain.Visible = False
            Me.ipMain.Visible = False
            Me.txtMyNotes.Visible = True
            LoadNotes(1)
            Me.pbExpandContract.Text = "Switch"

        End If

        ' Without permission for new visits, both today buttons stay visible but disabled.
        If Not gSecurityAllowNewVisit Then
            Me.pbExamToday.Enabled = False
            Me.pbSoapToday.Enabled = False

        End If

        ' fgHistoryFont keeps a regular-style copy of the history grid's current font.
        fgHistoryFont = New Font(Me.fgHistory.Font, FontStyle.Regular)

        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: before LoadSOAPBinds")
        LoadSOAPBinds()
        If gSystemDebugLevel > 0 Then LogErrorToFile("SUMMARY: LoadCompleteEnd")
        ' dtTo is the visit date plus one day, so the between range includes the visit date
        ' itself. dtFrom is moved back by the chosen period below.
        If gDefaultTravelCardToTrends Then
            Dim dtFrom As Date = Me.VisitDt
            Dim dtTo As Date = Me.VisitDt.AddDays(1)
            Me.SwTabControl1.SelectTab(Me.TabPage4)

            '' set the trends to either pain or symptoms
            If gDefaultTrendsTo = "Symtopms" Then
                ' The setting is compared to these exact strings. Any other value leaves both
                ' radio buttons as they were.
                rbSymptoms.Checked = True
            ElseIf gDefaultTrendsTo = "Pain" Then
                rbPain.Checked = True
            End If

            '' now, we will load 1 of 4 possible date ranges, first, last 1 month, last 6 months or last 1 year

            '' check leading complaint
            If _Complaints.Count > 0 Then
                ' Every cell of the complaint area grid, header rows included, is checked when its
                ' value is one of the current complaints.
                For row As Integer = 0 To fgGraphComplaintAreas.Rows.Count - 1
                    For col As Integer = 0 To fgGraphComplaintAreas.Cols.Count - 1
                        If _Complaints.Contains(Me.fgGraphComplaintAreas(row, col)) Then
                            fgGraphComplaintAreas.SetCellCheck(row, col, C1.Win.C1FlexGrid.CheckEnum.Checked)
                        End If
                    Next
                Next

            End If

            ' "First Visit" selects the first entry of both date lists without a query and leaves
            ' binit false, so no graph is drawn automatically. The other cases ask for the
            ' earliest and latest visit of this case inside the window. The "u" format begins with
            ' year-month-day, so its first ten characters drop the time. An aggregate without
            ' grouping returns one row, and when no visit falls in the window both values are null
            ' and binit stays false.
            Select Case gDefaultTrendsGraph
                Case "First Visit"
                    Me.cmbFromDt.SelectedIndex = 0
                    Me.cmbToDt.SelectedIndex = 0

                Case "Last Month"
                    dtFrom = dtFrom.AddMonths(-1)
                    SQL = "select min(visit_date) min_date, max(visit_date) max_date from visits where case_id = " & CaseId.ToString & " and visit_date between '" & dtFrom.ToString("u").Substring(0, 10) & "' and '" & dtTo.ToString("u").Substring(0, 10) & "' "
                    dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)
                    Do While dr.Read()
                        If Not dr.IsDBNull(0) And Not dr.IsDBNull(1) Then
                            Me.cmbFromDt.Text = CStr(dtNullToEmpty(dr("min_date")))
                            Me.cmbToDt.Text = CStr(dtNullToEmpty(dr("max_date")))
                            binit = True
                        End If
                    Loop
                    dr.Close()

                Case "Last 6 Month"
                    dtFrom = dtFrom.AddMonths(-6)
                    SQL = "select min(visit_date) min_date, max(visit_date) max_date from visits where case_id = " & CaseId.ToString & " and visit_date between '" & dtFrom.ToString("u").Substring(0, 10) & "' and '" & dtTo.ToString("u").Substring(0, 10) & "' "
                    dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)
                    Do While dr.Read()
                        If Not dr.IsDBNull(0) And Not dr.IsDBNull(1) Then
                            Me.cmbFromDt.Text = CStr(dtNullToEmpty(dr("min_date")))
                            Me.cmbToDt.Text = CStr(dtNullToEmpty(dr("max_date")))
                            binit = True
                        End If
                    Loop
                    dr.Close()

                Case "Last Year"
                    dtFrom = dtFrom.AddYears(-1)
                    SQL = "select min(visit_date) min_date, max(visit_date) max_date from visits where case_id = " & CaseId.ToString & " and visit_date between '" & dtFrom.ToString("u").Substring(0, 10) & "' and '" & dtTo.ToString("u").Substring(0, 10) & "' "
                    dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, SQL)
                    Do While dr.Read()
                        If Not dr.IsDBNull(0) And Not dr.IsDBNull(1) Then
                            Me.cmbFromDt.Text = CStr(dtNullToEmpty(dr("min_date")))
                            Me.cmbToDt.Text = CStr(dtNullToEmpty(dr("max_date")))
                            binit = True
                        End If
                    Loop
                    dr.Close()

            End Select

            If binit Then
                ' Clicking the graph button in code draws the trends as if the user had pressed
                ' it.
                Me.pbGraph.PerformClick()
            End If

        End If

        GetNextAppointmentDate()


    End Function

#End Region

    ''' <summary>
    ''' Only report_bind rows for the SOAP table are read, and the columns named in the not-in list
    ''' are left out. Null columns or descriptions become empty strings.
    ''' </summary>
    Private Sub LoadSOAPBinds()
        Dim dr As SqlClient.SqlDataReader

        ' SOAPBinds and SOAPDescription are appended together, so index i in one list matches
        ' index i in the other. Both are emptied first, as every load of the screen calls this.
        Dim sql As String = "select bind_column, bind_description " & _
        "from report_bind where bind_table = 'SOAP' and bind_column not in ('ObjectivePlan','Plan_goals','Plan_Comments','ExacerbationText','NewConditionText','OtherText','overall_pain','overall_health','Subjective_Comments')"

        SOAPBinds.Clear() : SOAPDescription.Clear()
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        Do While dr.Read
            SOAPBinds.Add(sNullToEmpty(dr("bind_column")))
            SOAPDescription.Add(sNullToEmpty(dr("bind_description")))
        Loop
        dr.Close()
    End Sub

    ''' <summary>
    ''' Images are only scaled down, never enlarged. The scale is the larger of the width and height
    ''' ratios, so both sides fit. For example, 800x600 into a 400x400 box gives ratios 2 and 1.5,
    ''' so the scale is 2 and the result is 400x300. The passed image is cast, not copied, to
    ''' Bitmap, and is disposed at the end, so callers must not use it afterwards.
    ''' </summary>
    Public Sub AutosizeImage(ByVal ImageOrig As Image, ByVal picBox As PictureBox,
    Optional ByVal pSizeMode As PictureBoxSizeMode = Windows.Forms.PictureBoxSizeMode.CenterImage)

        Try
            Dim scale As Double
            Dim widthProp As Double
            Dim heightProp As Double
            Dim bmpThumb As Bitmap
            Dim grThumb As Graphics

            ' The box is emptied first, so on any error it is left blank and the message box shows
            ' the exception.
            picBox.Image = Nothing
            picBox.SizeMode = pSizeMode

            If Not ImageOrig Is Nothing Then
                Dim bmpPhoto As Bitmap = CType(ImageOrig, Bitmap)

                widthProp = bmpPhoto.Width / picBox.Width
                heightProp = bmpPhoto.Height / picBox.Height

                If widthProp > 1 Or heightProp > 1 Then

                    If widthProp > heightProp Then
                        scale = widthProp
                    Else
                        scale = heightProp
                    End If

                    bmpThumb = New Bitmap(CType(bmpPhoto.Width / scale, Integer), CType(bmpPhoto.Height / scale, Integer))
                    bmpThumb.SetResolution(bmpPhoto.HorizontalResolution, bmpPhoto.VerticalResolution)
                    grThumb = Graphics.FromImage(bmpThumb)
                    grThumb.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    grThumb.DrawImage(bmpPhoto, New Rectangle(0, 0, bmpPhoto.Width / scale, bmpPhoto.Height / scale), 0, 0, bmpPhoto.Width, bmpPhoto.Height, GraphicsUnit.Pixel)
                    grThumb.Dispose()

                Else

                    'just create a new bitmap immediately
                    bmpThumb = New Bitmap(bmpPhoto.Width, bmpPhoto.Height)
                    bmpThumb.SetResolution(bmpPhoto.HorizontalResolution, bmpPhoto.VerticalResolution)
                    grThumb = Graphics.FromImage(bmpThumb)
                    grThumb.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    grThumb.DrawImage(bmpPhoto, New Rectangle(0, 0, bmpPhoto.Width, bmpPhoto.Height), 0, 0, bmpPhoto.Width, bmpPhoto.Height, GraphicsUnit.Pixel)
                    grThumb.Dispose()

                End If
                bmpPhoto.Dispose()
                picBox.Image = bmpThumb

            Else
                picBox.Image = Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' All rows after the header row are removed before the visit check, so a VisitId of 0 leaves
    ''' an empty grid.
    ''' </summary>
    Private Sub LoadDailyTreatments()
        Dim dr As SqlClient.SqlDataReader
        Dim sql As String
        Dim row As C1.Win.C1FlexGrid.Row

        If Me.fgTreatments.Rows.Count > 1 Then
            Me.fgTreatments.Rows.RemoveRange(1, Me.fgTreatments.Rows.Count - 1)
        End If

        If Me.VisitId = 0 Then
            Exit Sub
        End If

        sql = "select daily_id, area, area_location, treatment_details, b.description, b.treatment_id " & _
            " from phys_exam_daily_treatments_detail a, treatments b " & _
            " where visit_id = " & Me.VisitId.ToString & " and a.treatment_id = b.treatment_id "

        ' "Type" sorts by category then area, and "Key" sorts by daily_id. Any other value sorts
        ' by the second selected column, which is area.
        If gTreatmentSortOrder = "Type" Then
            sql = sql & " order by treatment_cat_id, area "
        ElseIf gTreatmentSortOrder = "Key" Then
            sql = sql & " order by daily_id "

        Else
            sql = sql & " order by 2 "

        End If

        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        While dr.Read
            ' Columns 0 to 4 hold area, location, description, treatment id and details. Non-empty
            ' details are also appended to the description on a new line. The row is then made 40
            ' high so both lines show, while column 4 keeps the details alone.
            row = fgTreatments.Rows.Add
            fgTreatments.Item(row.Index, 0) = sNullToEmpty(dr("area"))
            fgTreatments.Item(row.Index, 1) = sNullToEmpty(dr("area_location"))
            fgTreatments.Item(row.Index, 2) = sNullToEmpty(dr("description"))
            fgTreatments.Item(row.Index, 3) = CType(dr("treatment_id"), String)
            fgTreatments.Item(row.Index, 4) = sNullToEmpty(dr("treatment_details"))
            If sNullToEmpty(dr("treatment_details")) <> "" Then
                fgTreatments.Item(row.Index, 2) = fgTreatments.Item(row.Index, 2) + vbNewLine + sNullToEmpty(dr("treatment_details"))
                row.Height = 40
            End If
        End While
        dr.Close()

        ' Only the first tolerated row is read. When none exists, txtTolerated keeps whatever text
        ' it already held.
        sql = "select tolerated from phys_exam_daily_treatments where visit_id = " & Me.VisitId.ToString
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        If dr.Read() Then
            Me.txtTolerated.Text = sNullToEmpty(dr("tolerated"))
        End If
        dr.Close()
    End Sub

End Class
