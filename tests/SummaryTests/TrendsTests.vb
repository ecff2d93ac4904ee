Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports melralin.solutions.summary

''' <summary>The Trends tab: the list of items, the visit dates, Graph, Print and the settings that open on it.</summary>
Public Class TrendsTests
    Inherits TestBase

    ' Case 1's visits 1-6, oldest first (days from today).
    Private Shared ReadOnly Days As Integer() = {-85, -70, -55, -40, -20, -6}
    ''' <summary>
    ''' The score items the grid lists after the complaint areas; the tests compare against this
    ''' exact order.
    ''' </summary>
    Private Shared ReadOnly Scores As String() = {"Overall Pain", "Overall Health", "Oswestry", "Neck Disability", "Roland Morris", "(PDQ) Pain Disability"}

    Private Shared Function OpenTrends(ByVal caseId As Integer) As Summary
        ' Opens the summary for case caseId, passing 6 as the third argument for case 1 and 8 for
        ' any other case.
        Dim frm = OpenSummary(1, caseId, If(caseId = 1, 6, 8))
        ' Index 3 is the Trends tab; selecting it is what fills the item grid, the date lists and
        ' the chart the tests read.
        Ui(Sub() Field(Of TabControl)(frm, "SwTabControl1").SelectedIndex = 3)
        Return frm
    End Function

    ''' <summary>The listed items (label, checked) as they stand in the grid, row by row.</summary>
    Private Shared Function Items(ByVal frm As Summary) As Dictionary(Of String, Boolean)
        ' Walks every cell row by row, then column by column, on the UI thread, so the keys come
        ' out in grid order; the tests rely on that order when they Take and Skip.
        Return Ui(Function()
                      Dim g = Field(Of C1FlexGrid)(frm, "fgGraphComplaintAreas")
                      Dim d As New Dictionary(Of String, Boolean)
                      For r As Integer = 0 To g.Rows.Count - 1
                          For c As Integer = 0 To g.Cols.Count - 1
                              ' An empty cell reads as "" through CStr and a hidden row is passed
                              ' over. A label met twice makes Add throw and fails the test.
                              If CStr(g(r, c)) <> "" AndAlso g.Rows(r).Visible Then d.Add(CStr(g(r, c)), g.GetCellCheck(r, c) = CheckEnum.Checked)
                          Next
                      Next
                      Return d
                  End Function)
    End Function

    ''' <summary>The drawn lines: label and its values at the graphed visits, "-" for a hole.</summary>
    Private Shared Function Lines(ByVal frm As Summary) As Dictionary(Of String, String)
        Return Ui(Function()
                      ' Only chart group 0 is read, and each of its series is one drawn line.
                      Dim data = Field(Of C1Chart)(frm, "C1Chart1").ChartGroups.Group0.ChartData
                      Dim d As New Dictionary(Of String, String)
                      For Each s As ChartDataSeries In data.SeriesList
                          ' Every Y value equal to the chart's Hole value becomes "-", so a line
                          ' missing visits 2 and 4 reads like "7,-,6,-,5,5".
                          d.Add(s.Label, String.Join(",", Enumerable.Range(0, s.Y.Length).Select(Function(i) If(s.Y(i) = CDbl(data.Hole), "-", s.Y(i).ToString))))
                      Next
                      Return d
                  End Function)
    End Function

    Private Shared Sub Click(ByVal frm As Summary, ByVal button As String)
        ' Clicks the button stored in the named field, on the UI thread, as a user click would.
        Ui(Sub() Field(Of Button)(frm, button).PerformClick())
    End Sub

    <Fact>
    Public Sub OpeningTheTabListsTheAreasAndScoresCheckedAndAClickTogglesOne()
        Dim frm = OpenTrends(1)
        Dim listed = Items(frm)
        ' The order of the four areas is not fixed, so they are sorted before comparing; the
        ' scores that follow must keep their order.
        Assert.Equal({"Head", "Low Back", "Right Neck", "Upper Back"}, listed.Keys.Take(4).OrderBy(Function(k) k).ToArray)
        Assert.Equal(Scores, listed.Keys.Skip(4).ToArray)
        Assert.True(listed.Values.All(Function(v) v))

        ' A click on the check box toggles it once: the grid's own toggle is refused by BeforeEdit.
        Dim grid = Field(Of C1FlexGrid)(frm, "fgGraphComplaintAreas")
        ' Finds which of the first four columns of row 0 holds "Upper Back".
        Dim col As Integer = Ui(Function() Enumerable.Range(0, 4).First(Function(c) CStr(grid(0, c)) = "Upper Back"))
        ' The grid's private check-box rectangle for that cell; the mouse events below land 2
        ' pixels inside its top-left corner.
        Dim box = CType(CallPrivate(grid, "CheckRect", 0, col), Rectangle)
        For Each expected As Boolean In {False, True}
            Dim m As New MouseEventArgs(MouseButtons.Left, 1, box.X + 2, box.Y + 2, 0)
            ' Move, down, up and then click copy a real click. It starts checked, so the first
            ' pass must give False and the second True, one flip per click.
            CallPrivate(grid, "OnMouseMove", m)
            CallPrivate(grid, "OnMouseDown", m)
            CallPrivate(grid, "OnMouseUp", m)
            CallPrivate(grid, "OnClick", EventArgs.Empty)
            Assert.Equal(expected, Items(frm)("Upper Back"))
        Next
    End Sub

    <Fact>
    Public Sub VisitDatesFillFromOldestFirstAndToNewestFirst()
        Dim frm = OpenTrends(1)
        Ui(Sub()
               Dim fromDt = Field(Of ComboBox)(frm, "cmbFromDt"), toDt = Field(Of ComboBox)(frm, "cmbToDt")
               ' Expected dates are built from Days with CStr, the same text the combos hold.
               Dim dates = Days.Select(Function(d) CStr(Today.AddDays(d))).ToArray
               Assert.Equal(dates, fromDt.Items.Cast(Of String).ToArray)
               Assert.Equal(dates.Reverse.ToArray, toDt.Items.Cast(Of String).ToArray)
               ' Index 0 is the oldest visit in From and the newest in To, so the default range
               ' covers every visit.
               Assert.Equal({0, 0}, {fromDt.SelectedIndex, toDt.SelectedIndex})
               ' LoadComplete picks a range by the text of a visit date.
               fromDt.Text = CStr(Today.AddDays(-40))
               toDt.Text = CStr(Today.AddDays(-20))
               ' -40 is the fourth-oldest visit, which gives From index 3. -20 is the
               ' second-newest, which gives To index 1.
               Assert.Equal({3, 1}, {fromDt.SelectedIndex, toDt.SelectedIndex})
           End Sub)
    End Sub

    <Fact>
    Public Sub GraphDrawsOneLinePerCheckedItemWithHolesOverTheVisitDates()
        Dim frm = OpenTrends(1)
        Click(frm, "pbGraph")
        Dim drawn = Lines(frm)
        ' All ten items start checked: four areas plus six scores, one line each.
        Assert.Equal(10, drawn.Count)
        Assert.Equal(10, Field(Of Integer)(frm, "GraphCount"))
        ' Six values, one per visit, oldest first. Holes mark visits where this item has no value.
        Assert.Equal("7,-,6,-,5,5", drawn("Right Neck"))
        Assert.Equal("-,-,-,-,-,8", drawn("Upper Back"))
        Assert.Equal("8,7,6,5,4,3", drawn("Overall Pain"))
        Assert.Equal("4,5,5,6,7,8", drawn("Overall Health"))
        Assert.Equal("46,-,-,30,-,18", drawn("Oswestry"))
        Assert.Equal("95,-,-,60,-,35", drawn("(PDQ) Pain Disability"))
        Ui(Sub()
               Dim chart = Field(Of C1Chart)(frm, "C1Chart1")
               Assert.Equal("Symptoms", chart.Header.Text)
               ' The X axis gets one label per visit, oldest first, in short date form.
               Assert.Equal(Days.Select(Function(d) Today.AddDays(d).ToShortDateString).ToArray, chart.ChartArea.AxisX.ValueLabels.Cast(Of ValueLabel).Select(Function(v) v.Text).ToArray)
               ' Pain levels instead of symptoms; an unchecked item loses its line.
               Field(Of RadioButton)(frm, "rbPain").Checked = True
               ' Row 6, column 0 holds Oswestry, as the later ContainsKey check shows.
               Field(Of C1FlexGrid)(frm, "fgGraphComplaintAreas").SetCellCheck(6, 0, CheckEnum.Unchecked)
           End Sub)
        Click(frm, "pbGraph")
        drawn = Lines(frm)
        ' With pain levels, the third visit's value changes from 6 to 5.
        Assert.Equal("7,-,5,-,5,5", drawn("Right Neck"))
        Assert.False(drawn.ContainsKey("Oswestry"))
        Assert.Equal(9, drawn.Count)
    End Sub

    <Theory>
    <InlineData(2, 1)>
    <InlineData(4, 3)>
    Public Sub GraphTakesTheVisitsFromToEitherWayRound(ByVal fromIndex As Integer, ByVal toIndex As Integer)
        Dim frm = OpenTrends(1)
        Ui(Sub()
               Field(Of ComboBox)(frm, "cmbFromDt").SelectedIndex = fromIndex
               Field(Of ComboBox)(frm, "cmbToDt").SelectedIndex = toIndex
           End Sub)
        Click(frm, "pbGraph")
        ' (2,1) selects -55 to -20, and (4,3) selects -20 to -55 because the To list runs newest
        ' first. Either way the graph covers visits 3 to 5, where Overall Pain is 8,7,6,5,4,3 cut
        ' down to 6,5,4.
        Assert.Equal("6,5,4", Lines(frm)("Overall Pain"))
        Assert.Equal("6,-,5", Lines(frm)("Right Neck"))
    End Sub

    <Fact>
    Public Sub ChoosingAnotherCaseListsItsOwnAreas()
        Dim frm = OpenTrends(1)
        Ui(Sub()
               ' The case combo and _CaseId share their order, so the list index of case 2 is its
               ' combo index.
               Field(Of ComboBox)(frm, "cmbCases").SelectedIndex = Field(Of ArrayList)(frm, "_CaseId").IndexOf(2)
               Field(Of TabControl)(frm, "SwTabControl1").SelectedIndex = 0
               ' Leaving the tab and coming back reloads it for the newly chosen case.
               Field(Of TabControl)(frm, "SwTabControl1").SelectedIndex = 3
           End Sub)
        Assert.Equal({"Right Shoulder"}.Concat(Scores).ToArray, Items(frm).Keys.ToArray)
        Click(frm, "pbGraph")
        ' Case 2 has two visits, so this line has two points.
        Assert.Equal("6,3", Lines(frm)("Right Shoulder"))
    End Sub

    <Fact>
    Public Sub PrintSendsTheChartThroughThePreviewToThePdfPrinter()
        Dim frm = OpenTrends(1)
        Click(frm, "pbGraph")
        ' A PDF counts only if it was written from one second before printing onward.
        Dim started As Date = Now.AddSeconds(-1)
        Dim printed As Integer
        ' Any other form is left alone. For the preview dialog, the handler counts printed pages,
        ' presses the toolbar's Print and closes the dialog.
        OnDialog(Function(f)
                     Dim dlg = TryCast(f, C1PrintPreviewDialog)
                     If dlg Is Nothing Then Return False
                     ' PrintPage also fires while the preview renders, so only pages from the real
                     ' print are counted.
                     AddHandler dlg.Document.PrintPage, Sub(s, e) If Not dlg.Document.PrintController.IsPreview Then printed += 1
                     dlg.PrintPreviewControl.ToolBars.File.Print.PerformClick()
                     dlg.Close()
                     Return True
                 End Function)
        Click(frm, "pbGraphPrint")
        Assert.Equal(1, printed)
        ' The page is landscape and holds the chart's image, shaped as on the screen.
        Dim chart = Field(Of C1Chart)(frm, "C1Chart1")
        Dim found As Boolean
        ' Polls up to 60 times, 500 ms apart, while the PDF printer writes its file.
        For i As Integer = 1 To 60
            ' Searches both spool folders that exist, including subfolders, for PDFs written since
            ' the start.
            For Each pdf In {"/root/PDF", "/var/spool/cups-pdf"}.Where(AddressOf IO.Directory.Exists).SelectMany(Function(d) IO.Directory.GetFiles(d, "*.pdf", IO.SearchOption.AllDirectories)).Where(Function(p) IO.File.GetLastWriteTime(p) >= started)
                Dim info = Run("pdfinfo", pdf), images = Run("pdfimages", "-list " & pdf).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim size = Text.RegularExpressions.Regex.Match(info, "Page size:\s+([\d.]+) x ([\d.]+)")
                ' pdfimages -list prints two header lines, so three lines means exactly one image.
                ' The page must be wider than it is tall.
                If images.Length <> 3 OrElse Not size.Success OrElse CDbl(size.Groups(1).Value) <= CDbl(size.Groups(2).Value) Then Continue For
                Dim cols = images(2).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' Columns 3 and 4 of the image line are its width and height. Their ratio must be
                ' within 0.01 of the chart's on-screen ratio.
                found = Math.Abs(CInt(cols(3)) / CInt(cols(4)) - chart.Width / chart.Height) < 0.01
                If found Then Exit For
            Next
            If found Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(found, "no landscape PDF with the chart's image")
    End Sub

    Private Shared Function Run(ByVal exe As String, ByVal args As String) As String
        ' The output is read to the end before WaitForExit, so a full output pipe cannot block the
        ' process while the test waits.
        Using p = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out
        End Using
    End Function

    <Theory>
    <InlineData("Last Month", "4,3")>
    <InlineData("First Visit", Nothing)>
    Public Sub SettingsOpenTheScreenOnTrendsWithTheRangeChosen(ByVal range As String, ByVal overallPain As String)
        ' These settings are read when the summary opens, so they are set first.
        Ui(Sub()
               swglobals.gDefaultTravelCardToTrends = True
               swglobals.gDefaultTrendsTo = "Pain"
               swglobals.gDefaultTrendsGraph = range
           End Sub)
        ' OpenSummary is called directly rather than OpenTrends, so the Trends tab must come from
        ' the settings.
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Assert.Equal(3, Field(Of TabControl)(frm, "SwTabControl1").SelectedIndex)
               Assert.True(Field(Of RadioButton)(frm, "rbPain").Checked)
               Dim fromDt = Field(Of ComboBox)(frm, "cmbFromDt"), toDt = Field(Of ComboBox)(frm, "cmbToDt")
               If overallPain Is Nothing Then
                   ' First Visit leaves both combos at their defaults.
                   Assert.Equal({0, 0}, {fromDt.SelectedIndex, toDt.SelectedIndex})
               Else
                   ' With these visits, Last Month runs from the -20 visit to the -6 visit, where
                   ' Overall Pain is 4 then 3.
                   Assert.Equal({CStr(Today.AddDays(-20)), CStr(Today.AddDays(-6))}, {fromDt.Text, toDt.Text})
               End If
           End Sub)
        ' Only the three date ranges draw the graph.
        If overallPain Is Nothing Then
            ' No range was applied, so the chart has no series yet.
            Assert.Empty(Lines(frm))
        Else
            Assert.Equal(overallPain, Lines(frm)("Overall Pain"))
        End If
    End Sub

End Class
