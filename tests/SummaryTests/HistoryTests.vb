Imports C1.Win.C1FlexGrid

''' <summary>The Summary 2, History and Notes tabs, printing the history, and switching cases.</summary>
Public Class HistoryTests
    Inherits TestBase

    ''' <summary>
    ''' Turns a day offset from today into the short date string the form shows. For example, D(-6)
    ''' is today minus six days in the current culture's format.
    ''' </summary>
    Private Shared Function D(ByVal days As Integer) As String
        Return Today.AddDays(days).ToShortDateString
    End Function

    ''' <summary>
    ''' Selects a tab by index and returns the history grid whatever the tab. In these tests, index
    ''' 1 is Summary 2, 2 is History, 3 holds the complaint graph lists and 4 is Notes.
    ''' </summary>
    Private Shared Function ShowTab(ByVal frm As Form, ByVal index As Integer) As C1FlexGrid
        Field(Of TabControl)(frm, "SwTabControl1").SelectedIndex = index
        Return Field(Of C1FlexGrid)(frm, "fgHistory")
    End Function

    Private Shared Sub Click(ByVal frm As Form, ByVal name As String)
        Field(Of Button)(frm, name).PerformClick()
    End Sub

    ''' <summary>Clicks Print on the preview window that opens, then closes it.</summary>
    Private Shared Sub PrintFromPreview(Optional ByVal seen As Action(Of Form) = Nothing)
        ' The handler must be registered before the click that opens the preview. It returns False
        ' for any form that is not the print preview dialog.
        OnDialog(Function(f)
                     If Not TypeOf f Is C1.Win.C1Preview.C1PrintPreviewDialog Then Return False
                     ' The callback runs while the preview is still open, before Print, so the
                     ' caller can read its title and private fields.
                     If seen IsNot Nothing Then seen(f)
                     ' Finds Print by walking from the preview's first control to its one
                     ' FlowLayoutPanel and that panel's tool strips. Single throws if there is not
                     ' exactly one panel, and First throws if no tool strip button has the text
                     ' "Print".
                     Dim bars = f.Controls(0).Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of ToolStrip)
                     bars.SelectMany(Function(b) b.Items.OfType(Of ToolStripButton)).First(Function(b) b.Text = "Print").PerformClick()
                     f.Close()
                     Return True
                 End Function)
    End Sub

    ''' <summary>
    ''' Counts the .pdf files in the PDF folder under HOME, giving 0 while the folder does not exist
    ''' yet. The tests expect the PDF printer to write its output there.
    ''' </summary>
    Private Shared Function PdfCount() As Integer
        Dim dir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Return If(IO.Directory.Exists(dir), IO.Directory.GetFiles(dir, "*.pdf").Length, 0)
    End Function

    ''' <summary>
    ''' The PDF may appear some time after the print call returns. This method polls every 250 ms
    ''' for up to 30 seconds until the count passes the one taken before printing. The caller must
    ''' pass a count taken before the print starts.
    ''' </summary>
    Private Shared Sub AssertPdfWritten(ByVal before As Integer)
        Dim until As Date = Now.AddSeconds(30)
        While PdfCount() <= before AndAlso Now < until
            Threading.Thread.Sleep(250)
        End While
        Assert.True(PdfCount() > before, "the PDF printer wrote no file")
    End Sub

    <Fact>
    Public Sub Summary2ShowsHistoryPlanXRayAndAccident()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               ShowTab(frm, 1)
               Assert.Equal("Prior episode of low back pain in 2015, resolved with chiropractic care." & vbCrLf & "Appendectomy 1998. Mild hypertension, controlled with medication." & vbCrLf & "No new injuries since the accident.", Field(Of TextBox)(frm, "txtMedicalHistory").Text)
               ' Splits the plan text on LF, trims each line and drops blank lines. The next
               ' assertion keeps each line up to and including its first " 2", so "Therapeutic
               ' Exercise 2 ..." becomes "Therapeutic Exercise 2".
               Dim plan = Field(Of RichTextBox)(frm, "rtbPlan").Text.Split(CChar(vbLf)).Select(Function(l) l.Trim).Where(Function(l) l <> "").ToArray
               Assert.Equal({"Chiropractic Adjustment (Diversified) 2", "Intersegmental Traction 2", "Therapeutic Exercise 2", "Progress to phase 2"}, plan.Select(Function(l) l.Substring(0, l.IndexOf(" 2") + 2)))
               Assert.Equal(D(-40), Field(Of Label)(frm, "lblPlanDate").Text)
               Assert.StartsWith("Lumbar series (AP/lateral)", Field(Of TextBox)(frm, "txtXRayDesc").Text)
               Assert.Equal(D(-85), Field(Of Label)(frm, "lblXrayDate").Text)
               Assert.StartsWith("Driver, stopped at a red light", Field(Of TextBox)(frm, "txtAccidentDescription").Text)
           End Sub)
    End Sub

    <Fact>
    Public Sub HistoryShowsTheLast30DaysAndScrolls()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Dim h = ShowTab(frm, 2)
               ' The range starts 30 days back, so only the visits 6 and 20 days ago fill rows 1
               ' and 2. Column 0 holds the date and the provider, separated by CrLf.
               Assert.Equal(Today.AddDays(-30), Field(Of DateTimePicker)(frm, "dtpFromDt").Value.Date)
               Assert.Equal({D(-6) & vbCrLf & "Keller, Anna", D(-20) & vbCrLf & "Keller, Anna"}, {h(1, 0), h(2, 0)})
               Assert.Contains("1. Low Back: Better, 3 \par 2. Neck:", CStr(h(1, "colSubjective")))
               Assert.Contains("Treatments Tolerated With: Well, no soreness", CStr(h(1, "colTreatments")))
               ' The expected row height is the largest of the five columns' heights. Each height
               ' is measured by the form's private GetDisplayHeight at that column's width. An
               ' empty cell is measured as an empty RTF document, so a null value cannot break the
               ' Max.
               Dim tallest = {"colSubjective", "colObjective", "colAssessment", "colPlan", "colTreatments"}.Max(Function(c) CInt(CallPrivate(frm, "GetDisplayHeight", If(CStr(h(1, c)), "{\rtf1  }"), h.Cols(c).Width)))
               Assert.Equal(tallest, h.Rows(1).Height)
               Assert.True(Field(Of Control)(frm, "btnScrollDown").Visible)

               ' With Show All ticked, Refresh loads every visit of the case: six visit rows plus
               ' the header row make 7.
               Field(Of CheckBox)(frm, "cbShowAll").Checked = True
               Click(frm, "pbRefresh")
               Assert.Equal(7, h.Rows.Count)
               Click(frm, "btnScrollDown")
               ' One click of Scroll Down moves the grid 100 pixels. ScrollPosition.Y goes
               ' negative as the content moves up.
               Assert.Equal(-100, h.ScrollPosition.Y)
               Click(frm, "btnScrollUp")
               Assert.Equal(0, h.ScrollPosition.Y)
               ShowTab(frm, 0)
               ' Going back to tab 0 hides the history's scroll buttons again.
               Assert.False(Field(Of Control)(frm, "btnScrollUp").Visible)
           End Sub)
    End Sub

    <Fact>
    Public Sub IncludeBoxesShowAndFillTheirColumnsAndSmallFontShrinks()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Dim h = ShowTab(frm, 2)
               ' The Objective column starts hidden. Ticking its box shows the column at once, but
               ' the column's text arrives only after Refresh.
               Assert.False(h.Cols("colObjective").Visible)
               For Each box In {"cbIncludeObjective", "cbIncludeAssessment", "cbIncludePlan", "cbHistorySmallFont"}
                   Field(Of CheckBox)(frm, box).Checked = True
               Next
               Assert.True(h.Cols("colObjective").Visible AndAlso h.Cols("colAssessment").Visible AndAlso h.Cols("colPlan").Visible)
               Click(frm, "pbRefresh")
               Assert.Contains("Posture: Level shoulders and pelvis \par Gait: Normal", CStr(h(1, "colObjective")))
               Assert.Contains("Subluxation Complexes: C5,  L4,  T6\par Fixations: C1,  L3", CStr(h(1, "colObjective")))
               Assert.StartsWith("{\rtf1 Overall: Significantly Improved \par 1. Low Back: Better", CStr(h(1, "colAssessment")))
               ' The whole RTF string is compared, so the spacing around each \par and the blank
               ' paragraph must match exactly.
               Assert.Equal("{\rtf1 Continue Plan \par  \parReduce to one visit a week; re-exam in four weeks.\par Continue the home stretching program. }", h(1, "colPlan"))
               ' The small-font box sets the history grid to 8 points.
               Assert.Equal(8, h.Font.Size)
           End Sub)
    End Sub

    <Fact>
    Public Sub PrintStyleAPreviewsLandscapeAndPrints()
        Dim frm = OpenSummary(1, 1, 6)
        ' The count is taken before printing, so AssertPdfWritten can tell that a new file
        ' appeared.
        Dim before As Integer = PdfCount()
        ' The preview handler is registered before SwPrint is clicked, because the preview opens
        ' during the click.
        PrintFromPreview()
        Ui(Sub()
               ShowTab(frm, 2)
               Field(Of ComboBox)(frm, "printStyle").SelectedIndex = 0
               Click(frm, "SwPrint")
               Dim m = Field(Of C1FlexGrid)(frm, "fgMod")
               ' In fgMod, the first visit starts at row 5. Column 1 holds the date and provider,
               ' column 2 the section letter, and column 3 the section text.
               Assert.Equal({D(-6) & vbCrLf & "Keller, Anna", "S"}, {m(5, 1), m(5, 2)})
               Assert.StartsWith(" Overall Pain Today: 3 " & vbCrLf & " Overall Health Today: 8", CStr(m(5, 3)))
               Dim p = m.PrintParameters
               ' The header puts three blank lines above and below the practice details. Tabs
               ' split each line into left and right parts, and the current short date follows the
               ' phone number.
               Assert.Equal(vbCrLf & vbCrLf & vbCrLf & "Robert Miller" & vbTab & "Riverside Chiropractic" & vbCrLf & "250 River Road, Springfield, IL 62701" & vbCrLf & "555-555-0123" & vbTab & Format(Date.Now, "d") & vbCrLf & vbCrLf & vbCrLf, p.Header)
               ' The print component fills {0} with the page number and {1} with the page count.
               Assert.Equal(vbTab & "Page {0} of {1}", p.Footer)
               Assert.True(p.PrintDocument.DefaultPageSettings.Landscape)
               Assert.Equal(PrintGridFlags.FitToPageWidth, p.PrintGridFlags)
           End Sub)
        AssertPdfWritten(before)
    End Sub

    ''' <summary>
    ''' The global is set before the form opens, so Style A prints the visits oldest first.
    ''' </summary>
    <Fact>
    Public Sub PrintStyleAOldestToNewestReversesTheOrder()
        swglobals.gPrintTravelCardOldestToNewest = True
        Dim frm = OpenSummary(1, 1, 6)
        ' Closes any dialog without printing; this test only reads the grid that is built for
        ' printing.
        OnDialog(Function(f)
                     f.Close()
                     Return True
                 End Function)
        Ui(Sub()
               Dim h = ShowTab(frm, 2)
               Field(Of ComboBox)(frm, "printStyle").SelectedIndex = 0
               Click(frm, "SwPrint")
               Dim m = Field(Of C1FlexGrid)(frm, "fgMod")
               ' Oldest first, the visit 20 days back starts at row 5 and the visit 6 days back
               ' five rows later. Substring(0, 10) keeps only the date, which assumes a
               ' ten-character short date.
               Assert.Equal({D(-20), D(-6)}, {CStr(m(5, 1)).Substring(0, 10), CStr(m(10, 1)).Substring(0, 10)})
               ' The on-screen history keeps newest first; only the printed copy is reversed.
               Assert.StartsWith(D(-6), CStr(h(1, 0)))
           End Sub)
    End Sub

    <Fact>
    Public Sub PrintStyleBShowsTheReportOldestFirstAndPrints()
        swglobals.gPrintTravelCardOldestToNewest = True
        Dim frm = OpenSummary(1, 1, 6)
        Dim before As Integer = PdfCount()
        ' These are filled by the preview callback while the preview is open, and checked after it
        ' closes.
        Dim title As String = "", rows As List(Of String()) = Nothing
        PrintFromPreview(Sub(f)
                             title = f.Text
                             rows = Field(Of List(Of String()))(f, "_rows")
                         End Sub)
        Ui(Sub()
               ShowTab(frm, 2)
               Field(Of ComboBox)(frm, "printStyle").SelectedIndex = 1
               Click(frm, "SwPrint")
           End Sub)
        Assert.Equal("Visit History: Robert Miller - Auto accident - rear-end collision", title)
        ' The report's first row starts with the oldest shown visit and its Subjective section.
        Assert.Equal({D(-20) & vbCrLf & "Keller, Anna", "Subjective"}, rows(0).Take(2))
        ' The last cell of that row must contain no tab characters.
        Assert.DoesNotContain(vbTab, rows(0).Last)
        AssertPdfWritten(before)
    End Sub

    <Fact>
    Public Sub NotesShowsThePatientsNotesNewestFirstAndMyNotes()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               ShowTab(frm, 4)
               Dim notes = Field(Of RichTextBox)(frm, "rtbNotes")
               ' Notes run newest first. Each note is a date-and-type line, then its text, with a
               ' blank line between notes.
               Assert.Equal({D(-10) & " Phone Call Notes", "Called to move Tuesday's appointment to Thursday.", "", D(-40) & " Daily Notes", "Patient asked about ergonomic chair options for work.", "", D(-85) & " Exam Notes", "Initial exam completed. X-rays taken of the lumbar and cervical spine."}, notes.Text.Split(CChar(vbLf)).Select(Function(l) l.Trim).ToArray)
               ' The first ten characters are the first header's date, which the form sets in
               ' bold.
               notes.Select(0, 10)
               Assert.True(notes.SelectionFont.Bold)
               Assert.Equal("Discuss an ergonomic workstation setup next visit.", Field(Of RichTextBox)(frm, "rtbMyNotes").Text)
           End Sub)
    End Sub

    <Fact>
    Public Sub PlanTreatmentsAreBoldOnFirstShowingSummary2()
        Dim frm = OpenSummary(1, 1, 6)
        ' The tab is shown in one call and checked in a separate call, so the formatting applied
        ' on first showing has finished first.
        Ui(Sub() ShowTab(frm, 1))
        Ui(Sub()
               Dim plan = Field(Of RichTextBox)(frm, "rtbPlan")
               plan.Select(0, 10)
               Assert.True(plan.SelectionFont.Bold)
               ' Only the treatment lines are bold; the "Progress" line stays regular.
               plan.Select(plan.Text.IndexOf("Progress"), 8)
               Assert.False(plan.SelectionFont.Bold)
           End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAnotherCaseReloadsTheScreenForItsLatestVisit()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Dim cases = Field(Of ComboBox)(frm, "cmbCases")
               ' Each case entry gives its description, then its last and first visit dates,
               ' separated by a comma and two spaces.
               Assert.Equal({"Sports Injury,  Last: " & D(-8) & ",  First: " & D(-25), "Auto accident - rear-end collision,  Last: " & D(-6) & ",  First: " & D(-85)}, cases.Items.Cast(Of String).ToArray)
               Dim h = ShowTab(frm, 2)
               ' Choosing the other case reloads the whole form for that case's latest visit,
               ' visit 8.
               cases.SelectedIndex = 0
               Assert.Equal(8, Field(Of Integer)(frm, "VisitId"))
               Assert.Equal({D(-8), D(-25)}, {CStr(h(1, 0)).Substring(0, 10), CStr(h(2, 0)).Substring(0, 10)})
               Assert.Equal("Shoulder", Field(Of C1FlexGrid)(frm, "fgTreatments")(1, 0))
               Assert.StartsWith("1. Shoulder", CStr(Field(Of C1FlexGrid)(frm, "fgComplaints")(1, 1)))
               Assert.False(Field(Of PictureBox)(frm, "picMain").Visible)
               ShowTab(frm, 1)
               ' That case has no X-ray, so the Summary 2 X-ray fields are empty.
               Assert.Equal({"", ""}, {Field(Of TextBox)(frm, "txtXRayDesc").Text, Field(Of Label)(frm, "lblXrayDate").Text})
           End Sub)
    End Sub

    <Fact>
    Public Sub TitleBarShowsTheNextAppointmentOfTheChosenCase()
        Dim frm = OpenSummary(1, 1, 6)
        ' The form's Location is relative to its parent, so Parent.PointToScreen turns it into
        ' screen coordinates. The capture is a 20-pixel strip across the top of the form.
        Dim titleBar = Function() Screenshot(New Rectangle(frm.Parent.PointToScreen(frm.Location), New Size(frm.Width, 20)))
        Dim before As Bitmap = Ui(Function() titleBar())
        Ui(Sub()
               Field(Of ComboBox)(frm, "cmbCases").SelectedIndex = 0
               Assert.StartsWith("Patient Travel Card (Next Appointment: " & Today.AddDays(5).ToString("MM/dd/yy"), frm.Text)
           End Sub)
        Dim after As Bitmap = Ui(Function()
                                     ' DoEvents lets the new title repaint before the second
                                     ' capture.
                                     Application.DoEvents()
                                     Return titleBar()
                                 End Function)
        ' The test passes if any single pixel on row 10 of the strip changed.
        Assert.Contains(True, Enumerable.Range(0, before.Width).Select(Function(x) before.GetPixel(x, 10) <> after.GetPixel(x, 10)))
    End Sub

    <Fact>
    Public Sub SwitchingCasesTwiceDoublesNoList()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Field(Of CheckBox)(frm, "cbIncludeObjective").Checked = True
               ' Tab 3 is shown first, so its complaint lists are built before the case is
               ' switched away and back.
               ShowTab(frm, 3)
               Dim cases = Field(Of ComboBox)(frm, "cmbCases")
               cases.SelectedIndex = 0
               cases.SelectedIndex = 1
               Dim h = ShowTab(frm, 2)
               ' The number of "Gait:" occurrences is the number of Split pieces minus one.
               ' Exactly one means the findings were not appended again by the second load.
               Assert.Equal(1, Split(CStr(h(1, "colObjective")), "Gait:").Length - 1)
               ' Each complaint area appears once after the two reloads.
               Assert.Equal({"Low Back", "Neck", "Head", "Upper Back"}, Field(Of ArrayList)(frm, "_Complaints").Cast(Of String).ToArray)
               ShowTab(frm, 3)
               Assert.Equal(4, Field(Of ArrayList)(frm, "GraphComplaintAreas").Count)
           End Sub)
    End Sub

    <Fact>
    Public Sub FromTheSchedulerOpensTheCasesLatestVisit()
        ' With this global set, the Objective text loads without ticking its box.
        swglobals.gAutoSelectIncludeObjective = True
        Dim frm = OpenSummary(1, 2, -4)
        Ui(Sub()
               Assert.Equal(8, Field(Of Integer)(frm, "VisitId"))
               Assert.Equal(0, Field(Of ComboBox)(frm, "cmbCases").SelectedIndex)
               Assert.Equal("Shoulder", Field(Of C1FlexGrid)(frm, "fgTreatments")(1, 0))
               Dim h = ShowTab(frm, 2)
               ' The exact RTF of the shoulder case's objective findings is compared, spaces and
               ' \par included.
               Assert.Equal("{\rtf1 Range of Motion: Right shoulder abduction 160 degrees \par Palpation: Tender supraspinatus insertion \par Orthopedic Tests: Empty can test mildly positive }", h(1, "colObjective"))
           End Sub)
    End Sub

End Class
