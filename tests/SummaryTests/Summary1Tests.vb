Imports C1.Win.C1FlexGrid

''' <summary>The Summary 1 tab, as the screen opens on a patient's latest visit.</summary>
Public Class Summary1Tests
    Inherits TestBase

    ''' <summary>
    ''' Opens patient 1, case 1 at visit 6 and makes every check inside one Ui call, so the controls
    ''' are read on the UI thread that owns them. The expected values come from db/sample.sql, which
    ''' the base constructor reloads before each test, so dates are given relative to Today.
    ''' </summary>
    <Fact>
    Public Sub OpensOnTheVisitWithItsSummary()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               ' The size is checked against the screen that holds the main window, so the test
               ' passes on any monitor: on a 1920x1080 screen the form must be 1908 wide and 940
               ' high.
               Dim screen As Rectangle = Windows.Forms.Screen.GetBounds(swglobals.gMdiWindowHandle)
               Assert.Equal(screen.Width - 12, frm.Width)
               Assert.Equal(screen.Height - 140, frm.Height)
               ' StartsWith is used because the title goes on after the date. The date uses the
               ' fixed MM/dd/yy pattern, not the culture's short date.
               Assert.StartsWith("Patient Travel Card (Next Appointment: " & Today.AddDays(3).ToString("MM/dd/yy"), frm.Text)
               Dim tabs = Field(Of TabControl)(frm, "SwTabControl1")
               Assert.Equal({"Summary 1", "Summary 2", "History", "Trends", "Notes"}, tabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray)

               Dim treatments = Field(Of C1FlexGrid)(frm, "fgTreatments")
               ' Row 0 of the grid is its header, so row 1 is the first treatment. The grid
               ' indexer takes (row, column).
               Assert.Equal("C5", treatments(1, 0))
               Assert.Equal("Right", treatments(1, 1))
               ' The search runs over rows 1 to Count-1, so the hot pack may sit in any row. The
               ' cell holds the name and its detail joined by CR LF.
               Assert.Contains("Hot Pack" & vbCrLf & "10 min moist heat", Enumerable.Range(1, treatments.Rows.Count - 1).Select(Function(r) CStr(treatments(r, 2))))
               Assert.Equal("Well, no soreness", Field(Of TextBox)(frm, "txtTolerated").Text)

               Dim complaints = Field(Of C1FlexGrid)(frm, "fgComplaints")
               ' Five rows are the header plus four complaints, the same four complaint_ids that
               ' SOAP Today later copies from visit 6.
               Assert.Equal(5, complaints.Rows.Count)
               Assert.StartsWith("1. Low Back" & vbCrLf & "Constant aching low back pain", CStr(complaints(1, 1)))
               ' Each of the first three complaint rows has its own checked colour in column 0, in
               ' row order. The colours are compared with the globals as App.config sets them, not
               ' with fixed values.
               Assert.Equal(swglobals.gCheckedColor1, complaints.GetCellStyle(1, 0).BackColor)
               Assert.Equal(swglobals.gCheckedColor2, complaints.GetCellStyle(2, 0).BackColor)
               Assert.Equal(swglobals.gCheckedColor3, complaints.GetCellStyle(3, 0).BackColor)

               Dim diagnosis As String = Field(Of TextBox)(frm, "txtDiagnosis").Text
               ' The diagnosis text holds tab-separated fields: code, a "2 - " prefix with the
               ' date, then the description. Contains allows other diagnoses around it.
               Assert.Contains("S33.5XXA" & vbTab & "2 - " & Today.AddDays(-85).ToShortDateString & vbTab & "Sprain of ligaments of lumbar spine", diagnosis)
               Assert.Equal("Osteopenia: no high-velocity thrusts to the thoracic spine.", Field(Of TextBox)(frm, "txtContraindications").Text)

               Assert.Equal("Visits: 6 / 8", Field(Of Label)(frm, "txtVisitCount").Text)
               Assert.Equal("***", Field(Of Label)(frm, "txtOverVisitsAllowed").Text)
               Assert.Equal(Today.AddDays(-85).ToShortDateString, Field(Of Label)(frm, "lblLastExam").Text)
               Assert.Equal("5", Field(Of Label)(frm, "lblVisitsSince").Text)

               Dim picture = Field(Of melralin.solutions.inkcontrols.swInkPicture)(frm, "ipMain")
               Assert.Equal(3, picture._InkOverlay.Ink.Strokes.Count)
               Assert.True(Field(Of PictureBox)(frm, "picMain").Visible)
           End Sub)
    End Sub

    <Fact>
    Public Sub OpensForAPatientWithNoActiveCase()
        ' Marks all of patient 4's cases inactive before the form opens.
        Scalar("update cases set status = 'InActive' where patient_id = 4")
        ' As the start opens it, and as the scheduler does (-4).
        For Each visitId In {0, -4}
            Dim frm = OpenSummary(4, 6, visitId)
            ' Both values are read in one Ui call and joined into one string, so a failure shows
            ' the item count and the visibility together. Each pass expects an empty case list on
            ' a form that is still visible.
            Assert.Equal("0 True", Ui(Function() Field(Of ComboBox)(frm, "cmbCases").Items.Count & " " & frm.Visible))
        Next
    End Sub

    <Fact>
    Public Sub WithoutStructuredComplaintsShowsTheChiefComplaintText()
        ' Patient 2 has only free-text complaints, so the text box replaces the grid. The count
        ' shows no "/ limit" part.
        Dim frm = OpenSummary(2, 3, 10)
        Ui(Sub()
               Dim text = Field(Of TextBox)(frm, "txtChiefComplaints")
               Assert.True(text.Visible)
               Assert.StartsWith("Tension headaches three to four times a week", text.Text)
               Assert.False(Field(Of C1FlexGrid)(frm, "fgComplaints").Visible)
               Assert.Equal("Visits: 6", Field(Of Label)(frm, "txtVisitCount").Text)
           End Sub)
    End Sub

    <Fact>
    Public Sub VisitCountFollowsTheCaseRules()
        ' Case 2 counts from its visit_count_start_dt.
        Dim frm = OpenSummary(1, 2, 8)
        Ui(Sub() Assert.Equal("Visits: 1 / 12", Field(Of Label)(frm, "txtVisitCount").Text))
        ' At the limit the count turns red; a case without an exam has no last exam.
        Scalar("update cases set visits_allowed = 6 where case_id = 1; update visits set visit_type_id = 2 where visit_id = 1")
        ' The form is opened again because it reads the changed rows only when it opens. Case 1
        ' now allows 6 visits and visit 6 is its sixth.
        frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Assert.Equal(Color.Red, Field(Of Label)(frm, "txtVisitCount").ForeColor)
               Assert.Equal("N/A", Field(Of Label)(frm, "lblLastExam").Text)
           End Sub)
    End Sub

    <Fact>
    Public Sub CountAndHeadingsFitTheirLabelsInTheScreensFont()
        Dim frm = OpenSummary(1, 2, 8)
        Ui(Sub()
               For Each name In {"txtVisitCount", "SwLabel3", "SwLabel4"}
                   Dim l = Field(Of Label)(frm, name)
                   ' Each label's text is measured in the label's own font. The message names the
                   ' text that would be cut.
                   Assert.True(TextRenderer.MeasureText(l.Text, l.Font).Width <= l.Width, l.Text & " is cut")
               Next
           End Sub)
    End Sub

    <Fact>
    Public Sub PictureIsTheCaseTypePictureWithTheInkOverIt()
        ' Writes a 300x400 yellow bitmap to the temp folder, makes it case type 1's picture and
        ' reloads the case images. This happens before the form opens, so the form shows the new
        ' picture.
        UseYellowCasePicture(IO.Path.Combine(IO.Path.GetTempPath(), "casetype1.bmp"), New Size(300, 400), Imaging.PixelFormat.Format32bppArgb)
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Dim ip = Field(Of melralin.solutions.inkcontrols.swInkPicture)(frm, "ipMain")
               Dim combined As Bitmap = CType(ip.GenerateCombinedImage2(), Bitmap)
               ' Colours are compared with ToArgb because Color equality also compares the
               ' known-colour name, so Color.Yellow never equals a colour returned by GetPixel.
               Assert.Equal(Color.Yellow.ToArgb, combined.GetPixel(5, 5).ToArgb)
               Dim stroke = ip._InkOverlay.Ink.Strokes(0)
               Dim p As Point = stroke.GetPoints()(1)
               ' The pixel is read at the stroke point's own coordinates. The ink colour there
               ' shows that the strokes are drawn over the case picture.
               Assert.Equal(stroke.DrawingAttributes.Color.ToArgb, combined.GetPixel(p.X, p.Y).ToArgb)
           End Sub)
    End Sub

End Class
