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

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "summary-images")

    Public Sub New()
        If Directory.Exists(_dir) Then Directory.Delete(_dir, True)
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>A path in the temp folder as the program writes paths.</summary>
    Private Function Win(ByVal name As String) As String
        Return Path.Combine(_dir, name).Replace("/", "\")
    End Function

    Private Sub SaveFile(ByVal name As String, ByVal format As ImageFormat)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(_dir, name)))
        If format Is Nothing Then File.WriteAllText(Path.Combine(_dir, name), "#!/bin/sh" & vbLf & "echo opened > '" & Path.Combine(_dir, "opened") & "'" & vbLf) : Return
        Using b As New Bitmap(40, 30)
            b.Save(Path.Combine(_dir, name), format)
        End Using
    End Sub

    ''' <summary>Images 1 (bmp of visit 1), 2 (jpg) and 3 (pdf) made; 5 added, missing.</summary>
    Private Function OpenWithImages() As C1FlexGrid
        swglobals.gDisplayImagesOnSummary = True
        SaveFile("xray.bmp", ImageFormat.Bmp)
        SaveFile("posture.jpg", ImageFormat.Jpeg)
        SaveFile("report.pdf", Nothing)
        Scalar("update patient_images set narrative_path = null, image_path = '" & Win("xray.bmp") & "' where image_id = 1; update patient_images set narrative_path = null, image_path = '" & Win("posture.jpg") & "' where image_id = 2; update patient_images set image_path = '" & Win("report.pdf") & "' where image_id = 3; update patient_images set patient_id = 1, sequence_no = 5 where image_id = 5")
        Return Field(Of C1FlexGrid)(OpenSummary(1, 1, 6), "fgImages")
    End Function

    Private Sub Hover(ByVal grid As C1FlexGrid, ByVal col As Integer)
        CallPrivate(grid, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, grid.Cols(0).Width * col + 5, 5, 0))
    End Sub

    <Fact>
    Public Sub StripShowsThumbnailsFileTypesAndMissingImagesWithBorders()
        Dim grid = OpenWithImages()
        Ui(Sub()
               Assert.Equal(4, grid.Cols.Count)
               Assert.Equal(New Size(40, 30), grid.GetCellImage(0, 0).Size)
               Assert.NotNull(grid.GetCellImage(0, 1))
               Assert.Equal("Report (PDF)" & vbCrLf & Today.AddDays(-60).ToShortDateString, grid(0, 2))
               Assert.Equal("Can't Load", grid(0, 3))
               Assert.Equal("Border", grid.GetCellStyle(0, 0).Name)
               Assert.Null(grid.GetCellStyle(0, 1))
               Using bmp As New Bitmap(grid.Width, grid.Height)
                   grid.DrawToBitmap(bmp, New Rectangle(Point.Empty, grid.Size))
                   Assert.Equal(Color.Green.ToArgb, bmp.GetPixel(1, 1).ToArgb)
                   Assert.NotEqual(Color.Green.ToArgb, bmp.GetPixel(grid.Cols(0).Width + 1, 1).ToArgb)
               End Using
           End Sub)
        Hover(grid, 0)
        Assert.Equal("Lumbar X-Ray AP/Lateral", Ui(Function() Field(Of ToolTip)(grid.FindForm, "ToolTip1").GetToolTip(grid)))
    End Sub

    <Fact>
    Public Sub ClickingAThumbnailOpensItsViewer()
        Dim grid = OpenWithImages()
        Hover(grid, 1)
        CallPrivate(grid.FindForm, "C1FlexGrid1_Click", grid, EventArgs.Empty)
        Dim viewer = OpenForms(Of PatientImagesMockup).Single
        Assert.Equal(New Size(40, 30), Ui(Function() viewer.picImage.Image.Size))
        Assert.Equal("Image 2", viewer.Text)
    End Sub

    <Fact>
    Public Sub DefaultProgramFileOffersTheVisitNarrativeAndStartsTheFile()
        Scalar("update patient_images set visit_id = 1 where image_id = 3")
        Dim grid = OpenWithImages()
        ' The pdf is a script: started as an executable, it leaves a file behind.
        Process.Start("chmod", "+x " & Path.Combine(_dir, "report.pdf")).WaitForExit()
        AnswerMessageBox("Yes")
        Hover(grid, 2)
        CallPrivate(grid.FindForm, "C1FlexGrid1_Click", grid, EventArgs.Empty)
        Assert.StartsWith("Lumbar series (AP/lateral)", OpenForms(Of AssociatedNote).Single.txtNote.Text)
        For i As Integer = 1 To 50
            If File.Exists(Path.Combine(_dir, "opened")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Path.Combine(_dir, "opened")))
    End Sub

    <Fact>
    Public Sub ExternalAnd2020ImagesAreMovedToThePatientFolderAndRegisteredOnce()
        swglobals.gAutoLoadExternalImages = True
        swglobals.gDisplayImagesOnSummary = True
        swglobals.gExistingImagesPath = Win("")
        swglobals.gExternalXrays = "2020 X-Rays (Internal)"
        For Each name In {"EXT-1001-20240115-1.png", "1-20240220-2.png", "2-20240220-1.png"}
            File.WriteAllText(Path.Combine(_dir, name), "x")
        Next
        For i As Integer = 1 To 2
            Ui(Sub() OpenSummary(1, 1, 6).Close())
        Next
        Assert.Equal({"2-20240220-1.png"}, Directory.GetFiles(_dir).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal("2024-01-15 - 1", Scalar("select description from patient_images where image_path = '" & Win("1\EXT-1001\EXT-1001-20240115-1.png") & "'"))
        Assert.Equal("2024-02-20 - 2", Scalar("select description from patient_images where image_path = '" & Win("1\1\1-20240220-2.png") & "'"))
        Assert.Equal(2, CInt(Scalar("select count(*) from patient_images where patient_id = 1 and image_id > 5")))
        Assert.True(File.Exists(Path.Combine(_dir, "1", "EXT-1001", "EXT-1001-20240115-1.png")))
    End Sub

    <Fact>
    Public Sub XrayImportRegistersTheExchangeFolderImagesOnce()
        swglobals.gAutoXrayImport = True
        swglobals.gXrayExchangePath = Win("xray")
        SaveFile("xray/1/lateral.jpg", ImageFormat.Jpeg)
        SaveFile("xray/2/other.jpg", ImageFormat.Jpeg)
        For i As Integer = 1 To 2
            Ui(Sub() OpenSummary(1, 1, 6).Close())
        Next
        Assert.Equal("1 X-Ray lateral Y", Scalar("select string_agg(patient_id || ' ' || description || ' ' || display_on_summary, ',') from patient_images where image_path = '" & Win("xray\1\lateral.jpg") & "'"))
        Assert.Equal(1, CInt(Scalar("select count(*) from patient_images where image_id > 5")))
    End Sub

    <Fact>
    Public Sub ClosingReleasesTheThumbnails()
        Dim grid = OpenWithImages()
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
               Assert.Equal(CInt(Scalar("select count(*) from subluxation_areas where status = 'Active'")) + 1, grid.Rows.Count)
               Assert.Equal("C5 PRS Selected", grid(6, 1) & " " & grid(6, 2) & " " & grid.Rows(6).Style.Name)
               Assert.Equal("C4  Normal", grid(5, 1) & " " & grid(5, 2) & " " & grid.Rows(5).Style.Name)
               Assert.Equal(8, grid.Font.SizeInPoints)
               Assert.Equal(0, Field(Of Panel)(frm, "pnlSubluxations").Top)
           End Sub)
        ' Large letters keep the short list of the visit's findings.
        swglobals.gDisplaySubluxFontSize = "Large"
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
        Assert.Equal("Switch True", Ui(Function() button.Text & " " & notes.Visible))
        Ui(Sub() button.PerformClick())
        Assert.Equal("False True", Ui(Function() notes.Visible & " " & Field(Of PictureBox)(frm, "picMain").Visible))
        Ui(Sub() button.PerformClick())
        Assert.True(Ui(Function() notes.Visible))
    End Sub

    ''' <summary>Clicks and lets the X server's late resize notices of the panel arrive.</summary>
    Private Sub ClickAndSettle(ByVal button As Button)
        Ui(Sub() button.PerformClick())
        For i As Integer = 1 To 10
            Threading.Thread.Sleep(30)
            Ui(Sub() Application.DoEvents())
        Next
    End Sub

    <Fact>
    Public Sub ExpandShowsThePictureWithItsInkAndShrinkPutsItBack()
        Dim frm = OpenSummary(1, 1, 6)
        Dim panel = Field(Of Panel)(frm, "pnlPicture")
        Dim button = Field(Of Button)(frm, "pbExpandContract")
        Dim small As Size = Ui(Function() panel.Size)
        ClickAndSettle(button)
        Ui(Sub()
               Assert.Equal(New Size(632, 553), panel.Size)
               Assert.Equal("Shrink", button.Text)
               Dim ink = Field(Of melralin.solutions.inkcontrols.swInkPicture)(frm, "ipMain")
               Assert.True(ink.Visible)
               Assert.Equal(3, ink.ActiveInk.Strokes.Count)
           End Sub)
        ClickAndSettle(button)
        Assert.Equal(small, Ui(Function() panel.Size))
        Assert.Equal("Expand True", Ui(Function() button.Text & " " & Field(Of PictureBox)(frm, "picMain").Visible))
    End Sub

End Class
