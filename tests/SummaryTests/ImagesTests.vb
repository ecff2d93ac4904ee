Imports System.Drawing.Imaging
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports melralin.solutions.chirowrite.patient

''' <summary>
''' The images strip, the image imports, the subluxation panel and the picture panel of Summary 1.
''' Image files are made in a temp folder that the rows and settings name with backslashes.
''' </summary>
Public Class ImagesTests
    Inherits TestBase

    ''' <summary>
    ''' The folder name is shared by every test. xUnit makes a new instance for each test, so the
    ''' constructor's delete gives each test an empty folder.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "summary-images")

    Public Sub New()
        If Directory.Exists(_dir) Then Directory.Delete(_dir, True)
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>A path in the temp folder as the program writes paths.</summary>
    Private Function Win(ByVal name As String) As String
        ' Slashes are swapped for backslashes so the database holds Windows-style paths. For
        ' example, a file under /tmp/summary-images is stored as \tmp\summary-images\... .
        Return Path.Combine(_dir, name).Replace("/", "\")
    End Function

    ''' <summary>
    ''' Creates any subfolders named in the path. A Nothing format writes just a PDF header line.
    ''' Any other format saves a blank 40 by 30 bitmap, the size later expected for thumbnails and
    ''' the viewer.
    ''' </summary>
    Private Sub SaveFile(ByVal name As String, ByVal format As ImageFormat)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(_dir, name)))
        If format Is Nothing Then File.WriteAllText(Path.Combine(_dir, name), "%PDF-1.4" & vbLf) : Return
        Using b As New Bitmap(40, 30)
            b.Save(Path.Combine(_dir, name), format)
        End Using
    End Sub

    ''' <summary>Images 1 (bmp of visit 1), 2 (jpg) and 3 (pdf) made; 5 added, missing.</summary>
    Private Function OpenWithImages(Optional ByVal moreSql As String = "") As C1FlexGrid
        swglobals.gDisplayImagesOnSummary = True
        SaveFile("xray.bmp", ImageFormat.Bmp)
        SaveFile("posture.jpg", ImageFormat.Jpeg)
        SaveFile("report.pdf", Nothing)
        ' Images 1 and 2 lose their narratives and point at the bitmap and the JPEG, and image 3
        ' points at the PDF. Image 5 moves to patient 1 with sequence 5, but its file is never
        ' made. moreSql runs last, so it can override these updates.
        Scalar("update patient_images set narrative_path = null, image_path = '" & Win("xray.bmp") & "' where image_id = 1; update patient_images set narrative_path = null, image_path = '" & Win("posture.jpg") & "' where image_id = 2; update patient_images set image_path = '" & Win("report.pdf") & "' where image_id = 3; update patient_images set patient_id = 1, sequence_no = 5 where image_id = 5; " & moreSql)
        Return Field(Of C1FlexGrid)(OpenSummary(1, 1, 6), "fgImages")
    End Function

    Private Sub Hover(ByVal grid As C1FlexGrid, ByVal col As Integer)
        ' The MouseMove is sent at x = column 0 width × col + 5 and y = 5, which assumes all
        ' columns are as wide as column 0. That point lies just inside the chosen column's cell.
        CallPrivate(grid, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, grid.Cols(0).Width * col + 5, 5, 0))
    End Sub

    <Fact>
    Public Sub StripShowsThumbnailsFileTypesAndMissingImagesWithBorders()
        Dim grid = OpenWithImages()
        Ui(Sub()
               ' There is one column each for images 1, 2, 3 and 5.
               Assert.Equal(4, grid.Cols.Count)
               Assert.Equal(New Size(40, 30), grid.GetCellImage(0, 0).Size)
               Assert.NotNull(grid.GetCellImage(0, 1))
               ' The PDF shows a text label with the image date instead of a thumbnail.
               Assert.Equal("Report (PDF)" & vbCrLf & Today.AddDays(-60).ToShortDateString, grid(0, 2))
               Assert.Equal("Can't Load", grid(0, 3))
               ' Only the first cell carries the Border style. The pixel check below finds green
               ' at its corner and not at the same spot in the next cell.
               Assert.Equal("Border", grid.GetCellStyle(0, 0).Name)
               Assert.Null(grid.GetCellStyle(0, 1))
               Using bmp As New Bitmap(grid.Width, grid.Height)
                   grid.DrawToBitmap(bmp, New Rectangle(Point.Empty, grid.Size))
                   Assert.Equal(Color.Green.ToArgb, bmp.GetPixel(1, 1).ToArgb)
                   Assert.NotEqual(Color.Green.ToArgb, bmp.GetPixel(grid.Cols(0).Width + 1, 1).ToArgb)
               End Using
           End Sub)
    End Sub

    <Fact>
    Public Sub HoveringAThumbnailShowsItsDescriptionWithTheFocusOnTheMainWindow()
        Dim grid = OpenWithImages()
        Ui(Sub()
               ' The main window is activated before the mouse enters the grid, matching the
               ' test's claim that the tip shows while focus is elsewhere.
               swglobals.gMdiWindowHandle.Activate()
               CallPrivate(grid, "OnMouseEnter", EventArgs.Empty)
           End Sub)
        Hover(grid, 0)
        ' Ten 50 ms pauses pump messages so that the tooltip's delay can pass.
        For i As Integer = 1 To 10
            Threading.Thread.Sleep(50)
            Ui(Sub() Application.DoEvents())
        Next
        ' Mono's own window of the tip.
        Dim tip = Ui(Function() CType(GetType(ToolTip).GetField("tooltip_window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Field(Of ToolTip)(grid.FindForm, "ToolTip1")), Control))
        Assert.Equal("True Lumbar X-Ray AP/Lateral", Ui(Function() tip.Visible & " " & tip.Text))
    End Sub

    <Fact>
    Public Sub ClickingAThumbnailOpensItsViewer()
        Dim grid = OpenWithImages()
        Hover(grid, 1)
        ' Hover sets the column under the mouse, then the private click handler opens that
        ' column's image, which is image 2.
        CallPrivate(grid.FindForm, "fgImages_Click", grid, EventArgs.Empty)
        Dim viewer = OpenForms(Of PatientImagesMockup).Single
        Assert.Equal(New Size(40, 30), Ui(Function() viewer.picImage.Image.Size))
        Assert.Equal("Image 2", viewer.Text)
        ' The viewer keeps its picture when the Travel Card closes and disposes its thumbnails.
        Ui(Sub() grid.FindForm.Close())
        Assert.Equal(New Size(40, 30), Ui(Function()
                                               viewer.Refresh()
                                               Return viewer.picImage.Image.Size
                                           End Function))
    End Sub

    ''' <summary>
    ''' Makes a program of the test's own the desktop's default one for PDF, PNG and text files: it
    ''' notes each file it is given in the file "opened".
    ''' </summary>
    Private Sub RegisterOpener()
        ' The script appends its first argument as a line to the file "opened", so every file the
        ' program hands off is recorded.
        Dim opener As String = Path.Combine(_dir, "opener")
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & Path.Combine(_dir, "opened") & "'" & vbLf)
        ' WaitForExit makes sure the script is executable before anything can try to run it.
        Process.Start("chmod", "+x " & opener).WaitForExit()
        Directory.CreateDirectory(Path.Combine(_dir, "xdg", "applications"))
        ' The desktop entry runs the script with the file path as %f. mimeapps.list maps PDF, PNG
        ' and plain text to that entry.
        File.WriteAllText(Path.Combine(_dir, "xdg", "applications", "opener.desktop"), "[Desktop Entry]" & vbLf & "Type=Application" & vbLf & "Name=Opener" & vbLf & "Exec=" & opener & " %f" & vbLf)
        File.WriteAllText(Path.Combine(_dir, "xdg", "mimeapps.list"), "[Default Applications]" & vbLf & "application/pdf=opener.desktop" & vbLf & "image/png=opener.desktop" & vbLf & "text/plain=opener.desktop" & vbLf)
        ' Setting these in the test process lets child processes started by the program inherit
        ' them, so the desktop's lookup sees the test folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_dir, "xdg"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_dir, "xdg"))
    End Sub

    <Fact>
    Public Sub FilesForTheDefaultProgramGoToItAndTheProgramStaysOpen()
        RegisterOpener()
        File.WriteAllText(Path.Combine(_dir, "narrative.txt"), "Standing posture, front view.")
        SaveFile("posture.png", ImageFormat.Png)
        ' Ties image 3 to visit 1, so clicking the PDF offers that visit's note.
        Scalar("update patient_images set visit_id = 1 where image_id = 3")
        Dim grid = OpenWithImages("update patient_images set image_path = '" & Win("posture.png") & "', narrative_path = '" & Win("narrative.txt") & "' where image_id = 2")
        ' The PDF offers the visit's note first, the PNG its narrative file; "Can't Load" opens nothing.
        For Each col In {2, 1, 3}
            ' "Yes" is queued only for the two columns that ask first.
            If col < 3 Then AnswerMessageBox("Yes")
            Hover(grid, col)
            CallPrivate(grid.FindForm, "fgImages_Click", grid, EventArgs.Empty)
        Next
        ' Answering Yes for the PDF opens the visit's note in an AssociatedNote window.
        Assert.StartsWith("Lumbar series (AP/lateral)", OpenForms(Of AssociatedNote).Single.txtNote.Text)
        Dim opened As String() = {}
        ' The opener runs on its own, so the test polls for up to five seconds until three lines
        ' are recorded.
        For i As Integer = 1 To 50
            If File.Exists(Path.Combine(_dir, "opened")) Then opened = File.ReadAllLines(Path.Combine(_dir, "opened"))
            If opened.Length = 3 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Names are sorted because the opens can finish in any order.
        Assert.Equal({"narrative.txt", "posture.png", "report.pdf"}, opened.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.True(Ui(Function() grid.FindForm.Visible))
    End Sub

    <Fact>
    Public Sub ExternalAnd2020ImagesAreMovedToThePatientFolderAndRegisteredOnce()
        swglobals.gAutoLoadExternalImages = True
        swglobals.gDisplayImagesOnSummary = True
        ' The import reads the test folder itself.
        swglobals.gExistingImagesPath = Win("")
        swglobals.gExternalXrays = "2020 X-Rays (Internal)"
        ' Of these five names, only the first two are expected to move; the other three stay.
        For Each name In {"EXT-1001-20240115-1.png", "1-20240220-2.png", "2-20240220-1.png", "1-scan.png", "1-2024-3.png"}
            File.WriteAllText(Path.Combine(_dir, name), "x")
        Next
        ' Names without an image part or a whole date stay; an import error would show a box at each load.
        For i As Integer = 1 To 2
            ' OK is queued on each pass in case a box appears. The second load must not register
            ' the moved files again.
            AnswerMessageBox("OK")
            Ui(Sub() OpenSummary(1, 1, 6).Close())
        Next
        Assert.Equal({"1-2024-3.png", "1-scan.png", "2-20240220-1.png"}, Directory.GetFiles(_dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' The date part is written with dashes and the image number follows " - ", so 20240115 and
        ' 1 give "2024-01-15 - 1". The file moves into a folder named after its prefix, under the
        ' patient's folder.
        Assert.Equal("2024-01-15 - 1", Scalar("select description from patient_images where image_path = '" & Win("1\EXT-1001\EXT-1001-20240115-1.png") & "'"))
        Assert.Equal("2024-02-20 - 2", Scalar("select description from patient_images where image_path = '" & Win("1\1\1-20240220-2.png") & "'"))
        ' New rows take ids above 5, so exactly two new rows means each file was registered once.
        Assert.Equal(2, CInt(Scalar("select count(*) from patient_images where patient_id = 1 and image_id > 5")))
        Assert.True(File.Exists(Path.Combine(_dir, "1", "EXT-1001", "EXT-1001-20240115-1.png")))
    End Sub

    <Fact>
    Public Sub XrayImportRegistersTheExchangeFolderImagesOnce()
        swglobals.gAutoXrayImport = True
        swglobals.gXrayExchangePath = Win("xray")
        ' Folders 1 and 2 sit under the exchange path; only folder 1's image is expected for this
        ' patient.
        SaveFile("xray/1/lateral.jpg", ImageFormat.Jpeg)
        SaveFile("xray/2/other.jpg", ImageFormat.Jpeg)
        For i As Integer = 1 To 2
            Ui(Sub() OpenSummary(1, 1, 6).Close())
        Next
        ' The description is "X-Ray " plus the file name without its extension, and
        ' display_on_summary is Y.
        Assert.Equal("1 X-Ray lateral Y", Scalar("select string_agg(patient_id || ' ' || description || ' ' || display_on_summary, ',') from patient_images where image_path = '" & Win("xray\1\lateral.jpg") & "'"))
        ' Two loads leave exactly one new row.
        Assert.Equal(1, CInt(Scalar("select count(*) from patient_images where image_id > 5")))
    End Sub

    <Fact>
    Public Sub ClosingReleasesTheThumbnails()
        Dim grid = OpenWithImages()
        ' The thumbnail is taken before the form closes. Reading Width of a disposed GDI+ Image
        ' throws ArgumentException, which shows the close released it.
        Dim thumb As Image = Ui(Function() grid.GetCellImage(0, 0))
        Ui(Sub() grid.FindForm.Close())
        Assert.Throws(Of ArgumentException)(Function() thumb.Width)
    End Sub

    <Fact>
    Public Sub SubluxationListShowsTheVisitFindings()
        swglobals.gDisplaySubluxOnSummary = True
        swglobals.gUseJointDysfunction = True
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Assert.True(Field(Of Panel)(frm, "pnlSubluxations").Visible)
               Assert.Equal("Joint Dysfunction", Field(Of Label)(frm, "lblSubluxations").Text)
               Dim grid = Field(Of C1FlexGrid)(frm, "fgSubluxation")
               ' Each row joins level, listing and row style. The visit's findings use the
               ' Selected style and come first; earlier ones use the Prior style.
               Assert.Equal({"C5 PRS Selected", "T6 PR Selected", "L4 PLI Selected", "L5 PRI Prior", "Sacrum P-R Prior"}, Enumerable.Range(1, grid.Rows.Count - 1).Select(Function(r) grid(r, 1) & " " & grid(r, 2) & " " & grid.Rows(r).Style.Name))
               Assert.Equal(Color.PaleGreen, grid.Styles("Selected").BackColor)
           End Sub)
    End Sub

    <Fact>
    Public Sub FullLengthSubluxationsListEveryAreaInTheChosenFont()
        swglobals.gDisplaySubluxOnSummary = True
        swglobals.gDisplaySubluxFullLength = True
        swglobals.gDisplaySubluxFontSize = "Small"
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               Dim grid = Field(Of C1FlexGrid)(frm, "fgSubluxation")
               ' Full length lists every active area plus the header row.
               Assert.Equal(CInt(Scalar("select count(*) from subluxation_areas where status = 'Active'")) + 1, grid.Rows.Count)
               Assert.Equal("C5 PRS Selected", grid(6, 1) & " " & grid(6, 2) & " " & grid.Rows(6).Style.Name)
               ' An area with no finding has an empty listing, which leaves two spaces between the
               ' level and Normal.
               Assert.Equal("C4  Normal", grid(5, 1) & " " & grid(5, 2) & " " & grid.Rows(5).Style.Name)
               ' The "Small" setting gives 8 points, and the panel moves to the top.
               Assert.Equal(8, grid.Font.SizeInPoints)
               Assert.Equal(0, Field(Of Panel)(frm, "pnlSubluxations").Top)
           End Sub)
        ' Large letters keep the short list of the visit's findings.
        swglobals.gDisplaySubluxFontSize = "Large"
        ' With "Large", the grid keeps the header plus the visit's five findings (6 rows) at 16
        ' points.
        Dim grid2 = Field(Of C1FlexGrid)(OpenSummary(1, 1, 6), "fgSubluxation")
        Assert.Equal(6, Ui(Function() grid2.Rows.Count))
        Assert.Equal(16, Ui(Function() grid2.Font.SizeInPoints))
    End Sub

    <Fact>
    Public Sub MyNotesTakeThePicturePlaceAndSwitchToggles()
        swglobals.gDisplayMyNotesInsteadOfImage = True
        Dim frm = OpenSummary(1, 1, 6)
        Dim notes = Field(Of TextBox)(frm, "txtMyNotes")
        Dim button = Field(Of Button)(frm, "pbExpandContract")
        Assert.Equal("Discuss an ergonomic workstation setup next visit.", Ui(Function() notes.Text))
        ' The notes start visible with the button reading "Switch". Each click swaps the notes and
        ' the main picture.
        Assert.Equal("Switch True", Ui(Function() button.Text & " " & notes.Visible))
        Ui(Sub() button.PerformClick())
        Assert.Equal("False True", Ui(Function() notes.Visible & " " & Field(Of PictureBox)(frm, "picMain").Visible))
        Ui(Sub() button.PerformClick())
        Assert.True(Ui(Function() notes.Visible))
    End Sub

    ''' <summary>Clicks and lets the X server's late resize notices of the panel arrive.</summary>
    Private Sub ClickAndSettle(ByVal button As Button)
        Ui(Sub() button.PerformClick())
        ' Ten 30 ms pauses pump messages so the panel's late resize notices are handled before the
        ' test reads sizes.
        For i As Integer = 1 To 10
            Threading.Thread.Sleep(30)
            Ui(Sub() Application.DoEvents())
        Next
    End Sub

    <Fact>
    Public Sub ExpandShowsThePictureWithItsInkAndShrinkPutsItBack()
        ' A 24-bit picture as big as the expanded panel, as case pictures usually are.
        UseYellowCasePicture(Win("case.bmp"), New Size(632, 553), PixelFormat.Format24bppRgb)
        Dim frm = OpenSummary(1, 1, 6)
        Dim panel = Field(Of Panel)(frm, "pnlPicture")
        Dim button = Field(Of Button)(frm, "pbExpandContract")
        ' The small size is recorded so that Shrink can be checked to restore it exactly.
        Dim small As Size = Ui(Function() panel.Size)
        ClickAndSettle(button)
        Ui(Sub()
               ' Expanded, the panel matches the picture's 632 by 553.
               Assert.Equal(New Size(632, 553), panel.Size)
               Assert.Equal("Shrink", button.Text)
               Dim ink = Field(Of melralin.solutions.inkcontrols.swInkPicture)(frm, "ipMain")
               Assert.True(ink.Visible)
               ' The visit's ink loads with three strokes.
               Assert.Equal(3, ink.ActiveInk.Strokes.Count)
               Dim inkColor As Integer = ink.ActiveInk.Strokes(0).DrawingAttributes.Color.ToArgb
               Using shown As Bitmap = Screenshot(New Rectangle(ink.PointToScreen(Point.Empty), ink.Size))
                   ' Yellow near the bottom centre shows that the picture is drawn under the ink.
                   ' Finding the first stroke's colour anywhere shows that the strokes are drawn
                   ' too.
                   Assert.Equal(Color.Yellow.ToArgb, shown.GetPixel(ink.Width \ 2, ink.Height - 5).ToArgb)
                   Assert.Contains(inkColor, Enumerable.Range(0, ink.Width * ink.Height).Select(Function(i) shown.GetPixel(i Mod ink.Width, i \ ink.Width).ToArgb))
               End Using
           End Sub)
        ClickAndSettle(button)
        ' Shrink restores the recorded size and shows picMain again with the button reading
        ' "Expand".
        Assert.Equal(small, Ui(Function() panel.Size))
        Assert.Equal("Expand True", Ui(Function() button.Text & " " & Field(Of PictureBox)(frm, "picMain").Visible))
    End Sub

End Class
