Imports System.Drawing.Printing
Imports swfrmBase.swfrmBase
Imports Melralin.Solutions.swfrmStandard
Imports melralin.solutions.globals
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.chirowrite.patient

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Fields are set before InitializeComponent, and none of these lines touch a control. bLoading
    ''' starts True, so cmbCases_SelectedIndexChanged ignores any selection change raised while the
    ''' form is being built. Nothing in this constructor sets it back to False.
    ''' </summary>
    Public Sub New(ByVal pnPatientId As Integer, ByVal pnCaseId As Integer, ByVal pnVisitId As Integer)
        MyBase.New()

        ' The four lazy-load flags start False, so each section loads the first time it is shown.
        ' RefreshScreenForNewCase clears the same flags when the case changes.
        fgColumnsHidden = False
        _loadedVisitHistory = False
        _loadedTrends = False
        _loadedNotes = False
        _loadedSummary2Dates = False
        ComplaintsAvailable = False
        _rtf = New Melralin.Solutions.swWindowControls.RTFCell()
        GraphComplaintAreas = New ArrayList()
        VisitDates = New ArrayList()
        GraphVisitDates = New ArrayList()
        VisitIds = New ArrayList()
        hole_value = Single.MaxValue
        bLoading = True
        ' These three parallel lists start empty, so the indexes that loadCases appends line up
        ' with the rows of cmbCases.
        _CaseId = New ArrayList()
        _CaseProviderId = New ArrayList()
        _CaseCount = New ArrayList()
        ExternalId = ""
        CalledFrom = 0
        SOAPBinds = New ArrayList()
        SOAPDescription = New ArrayList()
        chiropractor = "Sample Clinic"
        address = "100 Example Street"
        phone = "555-555-0100"
        pName = gnCurrentPatientName
        _bdrMargins = New Margins(0, 0, 0, 0)
        ' This bitmap takes the form's size only until the lines below replace it with one sized
        ' to ipMain's image.
        OrigInkBmp = New Bitmap(Me.Width, Me.Height)
        _Complaints = New ArrayList()
        ' With this flag False, the first loadCases call fills the combo box items.
        loadedFromScheduler = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' InitializeComponent creates the controls, so these lines must follow it. txtCaseId must
        ' hold the case id because RefreshScreenForNewCase parses it and the count query below
        ' concatenates it.
        cmbCaseType.LoadComboBox()
        Me.txtPatientId.Text = pnPatientId.ToString
        Me.txtCaseId.Text = pnCaseId.ToString
        Me.VisitId = pnVisitId
        Me.PatientId = pnPatientId
        GetOfficeInfo()


        'Add any initialization after the InitializeComponent() call
        Me.AuditPatientId = pnPatientId

        Me.CaseId = pnCaseId

        '----------------------------------------sets the width and height of the form, relative to the mdi client window.
        Dim r As Rectangle
        ' The rectangle read here is the base for the form size below. For example, 1920 by 1080
        ' gives a form 1908 wide and 940 tall.
        r = Screen.GetBounds(gMdiWindowHandle)

        _mdiHeight = r.Height
        _mdiWidth = r.Width

        Me.Width = _mdiWidth - 12 'makes sure the window isnt too large.    There is a small amount of overflow for some reason.
        Me.Height = _mdiHeight - 140 '*this is the major height adjustment for the visit to test on all resolutions.
        '-------------------------------------------------------------------------------------------------------

        '-------------------------------------------------------------------
        'Re-size and re-position all of the panels.
        _Height = SwTabControl1.Height
        ' The tab size is split into four half-size quadrants. For example, a tab 1000 wide and
        ' 800 high gives _Width 980 and panels 490 by 400.
        _Width = SwTabControl1.Width - 20 'decrease so there is a slight margin on the right side.

        ' CInt rounds a .5 result to the even integer. For example, a height of 801 gives 400.5,
        ' which becomes 400.
        _PanelHeight = CInt(_Height / 2)
        _PanelWidth = CInt(_Width / 2)

        'Set the width and height for the panels.    pnlContraindications and pnlManagementPlan are done on the SoapNotes Control.
        pnlPicture.Width = _PanelWidth
        pnlPicture.Height = _PanelHeight

        pnlChiefComplaint.Width = _PanelWidth
        pnlChiefComplaint.Height = _PanelHeight

        pnlMisc.Width = _PanelWidth
        pnlMisc.Height = _PanelHeight - 40

        pnlTreatments.Width = _PanelWidth
        pnlTreatments.Height = _PanelHeight - 20 'smaller to take out some slack at the bottom of the Problems Grid

        'Position.
        pnlChiefComplaint.Location = New Point(pnlPicture.Location.X + pnlPicture.Width + 1, pnlPicture.Location.Y)
        ' Each position chains from pnlPicture's designer location, one pixel past its neighbour.
        ' Picture is top left, chief complaint top right, treatments below the picture and misc
        ' below the chief complaint.
        pnlTreatments.Location = New Point(pnlPicture.Location.X, pnlPicture.Location.Y + pnlPicture.Height + 1)
        pnlMisc.Location = New Point(pnlChiefComplaint.Location.X, pnlChiefComplaint.Location.Y + pnlChiefComplaint.Height + 1)
        '-------------------------------------------------------------------

        ipMain.Width = 632
        ipMain.Height = 553

        ' The placeholder is disposed before it is replaced. The new bitmap is a copy of ipMain's
        ' image as it stands at construction, at that image's own size. ipMain.Image must already
        ' be set here.
        OrigInkBmp.Dispose()
        OrigInkBmp = New Bitmap(ipMain.Image.Width, ipMain.Image.Height)
        Using g As Graphics = Graphics.FromImage(OrigInkBmp)
            g.DrawImage(ipMain.Image, 0, 0, OrigInkBmp.Width, OrigInkBmp.Height)
        End Using

        'The picture is just a non-functioning control that I put on the tab to form some lines.
        picMain.Width = _PanelWidth
        picMain.Height = _PanelHeight - 32

        ' The second tab mirrors the first. Contraindications and management plan sit on top,
        ' x-ray and other below them, and the lower pair is 40 pixels shorter.
        pnlContraindications.Width = _PanelWidth
        pnlContraindications.Height = _PanelHeight
        pnlManagementPlan.Width = _PanelWidth
        pnlManagementPlan.Height = _PanelHeight

        pnlXray.Width = _PanelWidth
        pnlXray.Height = _PanelHeight - 40
        pnlOther.Width = _PanelWidth
        pnlOther.Height = _PanelHeight - 40

        'Position.
        pnlManagementPlan.Location = New Point(pnlContraindications.Location.X + pnlContraindications.Width + 1, pnlContraindications.Location.Y)
        pnlXray.Location = New Point(pnlContraindications.Location.X, pnlContraindications.Location.Y + pnlContraindications.Height + 1)
        pnlOther.Location = New Point(pnlManagementPlan.Location.X, pnlManagementPlan.Location.Y + pnlManagementPlan.Height + 1)
        '-------------------------------------------------------------------


        'this needs to be here because once the form is initialized we turn off all of the buttons.    We dont want to see ANY default buttons without permission.

        If gRunningQuixote = False Then
            ' btnExam stays visible only when gRunningQuixote is set and gQuixoteVisitId is
            ' positive. Every other case hides it.
            btnExam.Visible = False
        Else
            If gQuixoteVisitId <= 0 Then
                btnExam.Visible = False
            End If
        End If

        ' Under gRunningQuixote the case picker is hidden, so the form keeps the case passed to
        ' the constructor.
        If gRunningQuixote Then
            pbExamToday.Visible = False
            pbSoapToday.Visible = False
            lblCases.Visible = False
            cmbCases.Visible = False
        End If

        'see if any complaints exist for the patient in the text box (if the form was called from the patient summary)
        Dim n As Integer
        Dim rdr As SqlClient.SqlDataReader
        ' This query finds whether complaints exist for the starting case and visit, the same
        ' check RefreshScreenForNewCase makes after a case change. txtCaseId.Text here is always
        ' the integer text of pnCaseId.
        Dim sSelect As String = "select count(*) from patient_complaints where patient_id = " & PatientId.ToString & " and case_id = " & txtCaseId.Text & " and visit_id = " & VisitId.ToString

        rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSelect)
        ' count(*) returns one row, so the Else branch only covers a failed read.
        If rdr.Read Then
            n = intNullToEmpty(rdr(0))

            If n > 0 Then
                ComplaintsAvailable = True
            Else
                ComplaintsAvailable = False
            End If

        Else
            ComplaintsAvailable = False
        End If
        rdr.Close()

        ' The x-ray import takes the patient id parsed back from txtPatientId, which holds
        ' pnPatientId.
        If gAutoXrayImport Then
            Dim inst As New BiokinemetricsPatientInfoFile(Convert.ToInt32(txtPatientId.Text))
            inst.ImportXray(True)
        End If

        ' In image mode the contraindication panels are hidden. pnlMisc keeps only its lower half,
        ' and pnlImages takes the freed space.
        If gDisplayImagesOnSummary Then
            Me.pnlContraIndTitle.Visible = False
            Me.pnlContraInd.Visible = False


            OrigHeight = pnlMisc.Height
            ' For example, a pnlMisc 360 high becomes 180 high and moves down by 180. The chief
            ' complaint panel also moves down 180, and pnlImages takes its old spot with height
            ' 180.
            pnlMisc.Height = CInt(pnlMisc.Height / 2)
            pnlMisc.Location = New Point(pnlMisc.Location.X, pnlMisc.Location.Y + OrigHeight - pnlMisc.Height)
            OrigComplaintPoint = pnlChiefComplaint.Location
            pnlChiefComplaint.Location = New Point(pnlChiefComplaint.Location.X, pnlChiefComplaint.Location.Y + OrigHeight - pnlMisc.Height)

            pnlImages.Location = OrigComplaintPoint
            pnlImages.Width = _PanelWidth
            pnlImages.Height = OrigHeight - pnlMisc.Height


            ' One image row is added and sized to nearly fill the grid height.
            _row = Me.fgImages.Rows.Add


            ''SWv3-54
            _row.Height = Me.fgImages.Height - 22

            'If external_id exists but external doc images have not been entered, import the images
            If gAutoLoadExternalImages Then
                ' ExternalId is read from one of two patient columns, depending on
                ' gEclipseEnabled. If no patient row is read, ExternalId keeps the empty string
                ' set earlier in the constructor.
                If gExistingImagesPath <> "" Then
                    Dim nExternalId As Integer

                    If gEclipseEnabled Then
                        sSelect = "select eclipse_patient_id from patient where patient_id = " & PatientId.ToString
                    Else
                        sSelect = "select external_patient_id from patient where patient_id = " & PatientId.ToString
                    End If

                    rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSelect)

                    If rdr.Read Then
                        If gEclipseEnabled Then
                            nExternalId = intNullToEmpty(rdr(0))
                            ExternalId = nExternalId.ToString
                        Else
                            ExternalId = sNullToEmpty(rdr(0))
                        End If

                    End If
                    rdr.Close()


                    swglobals.ImportExternalImages(ExternalId)

                    ' The external mode needs a real ExternalId, neither empty nor "0". The
                    ' internal mode uses the patient id for both folder levels, so patient 42 gets
                    ' the folder path\42\42.
                    If gExternalXrays = "2020 X-Rays (External)" And (ExternalId <> "" And ExternalId <> "0") Then
                        Set2020SubFolders(gnCurrentPatientId, ExternalId)
                    Else
                        If gExternalXrays = "2020 X-Rays (Internal)" Then
                            Set2020SubFolders(gnCurrentPatientId, gnCurrentPatientId)
                        End If
                    End If

                End If
            End If


            ' This call runs after the import steps above.
            GetImagesForDisplay()


        Else
            pnlImages.Visible = False
        End If


        ' These options can only turn the checkboxes on; a False global leaves the designer value.
        If gAutoSelectIncludeObjective Then
            cbIncludeObjective.Checked = True
        End If

        If gAutoSelectIncludeAssessment Then
            cbIncludeAssessment.Checked = True
        End If

        If gAutoSelectIncludePlan Then
            cbIncludePlan.Checked = True
        End If


        dtpFromDt.bSkipValueChangedFormating = True
        dtpToDt.bSkipValueChangedFormating = True

        bSkipAuditSetting = True

        If gPMPVersion Then
            pbFutureAppointments.Visible = True
        End If

        ' In read-only mode both today buttons are disabled, while the other setup above still
        ' runs.
        If gSystemReadOnly Then
            pbExamToday.Enabled = False
            pbSoapToday.Enabled = False

        End If


    End Sub

    ''' <summary>
    ''' The method scans the top level of gExistingImagesPath for files whose first dash-separated
    ''' part, with spaces removed, equals external_id. It moves them into
    ''' path\patient_id\external_id and registers each one in patient_images. For example, with
    ''' external_id "77", the file "77-12345678-5-2.png" has parts "77", "12345678", "5" and
    ''' "2.png". That gives image id "52", date text "1234-56-78" and the description "1234-56-78 -
    ''' 52".
    ''' </summary>
    Private Sub Set2020SubFolders(ByVal patient_id As Int32, ByVal external_id As String)
        Dim sTargetImageFolder As String
        Dim astrFiles() As String
        Dim sImagePath As String

        Try
            sTargetImageFolder = gExistingImagesPath & "\" & patient_id.ToString & "\" & external_id

            'THIS IS HOW THG46-JU88894.PNG IS RETAINED FROM THE EXTERNAL DATABSE FOLDER
            Dim astrToken() As Char = CType("-", Char())
            Dim sFileNameParts() As String
            Dim sFileName As String
            Dim sFile As String
            Dim sImageId As String


            ' GetFiles lists only files directly in the folder, so files already moved into
            ' subfolders are not scanned again.
            astrFiles = System.IO.Directory.GetFiles(gExistingImagesPath)

            For Each sFileName In astrFiles
                sFile = IO.Path.GetFileName(sFileName)
                sFileNameParts = sFile.Split(astrToken)
                sFileNameParts(0) = sFileNameParts(0).Replace(" ", "")

                ' The target folder is created when the first matching file is found, so patients
                ' with no matching files get no folder.
                If FileIO.FileSystem.DirectoryExists(sTargetImageFolder) = False Then

                    If sFileNameParts(0) = external_id.ToString Then
                        My.Computer.FileSystem.CreateDirectory(sTargetImageFolder)
                    End If

                End If

                ' A name needs an image part and a date part of at least yyyymmdd; any other stays.
                If sFileNameParts(0) = external_id.ToString AndAlso sFileNameParts.Length >= 3 AndAlso sFileNameParts(1).Replace(" ", "").Length >= 8 Then
                    ' Copy followed by delete moves the file. Overwrite True replaces a file of
                    ' the same name already in the target.
                    My.Computer.FileSystem.CopyFile(sFileName, sTargetImageFolder & "\" & sFile, True)
                    My.Computer.FileSystem.DeleteFile(sFileName)

                    ' Replace is case sensitive, so only the lowercase .png and .jpg endings are
                    ' stripped.
                    sFileNameParts(2) = sFileNameParts(2).Replace(".png", "")
                    sFileNameParts(2) = sFileNameParts(2).Replace(".jpg", "")
                    sImageId = sFileNameParts(2)

                    ' Parts three to five are appended with no separator, and any part after the
                    ' sixth is ignored.
                    If sFileNameParts.Length >= 4 Then
                        sFileNameParts(3) = sFileNameParts(3).Replace(".png", "")
                        sFileNameParts(3) = sFileNameParts(3).Replace(".jpg", "")
                        sImageId += sFileNameParts(3)
                    End If

                    If sFileNameParts.Length >= 5 Then
                        sFileNameParts(4) = sFileNameParts(4).Replace(".png", "")
                        sFileNameParts(4) = sFileNameParts(4).Replace(".jpg", "")
                        sImageId += sFileNameParts(4)
                    End If

                    If sFileNameParts.Length >= 6 Then
                        sFileNameParts(5) = sFileNameParts(5).Replace(".png", "")
                        sFileNameParts(5) = sFileNameParts(5).Replace(".jpg", "")
                        sImageId += sFileNameParts(5)
                    End If


                    Dim sDatePart As String = sFileNameParts(1)
                    Dim astrDatePairs() As String
                    Dim x As Integer
                    Dim sInsert As String
                    Dim sDate As String


                    sDatePart = sDatePart.Replace(" ", "")
                    ' The date part is cut into two-character pairs. Eight characters give four
                    ' pairs, an odd last character is dropped, and the date text joins pairs 0 and
                    ' 1, then pairs 2 and 3 with dashes.
                    ReDim astrDatePairs(sDatePart.Length \ 2 - 1)
                    For x = 0 To sDatePart.Length - 2 Step 2
                        astrDatePairs(x \ 2) = sDatePart.Substring(x, 2)
                    Next x

                    sDate = astrDatePairs(0) & astrDatePairs(1) & "-" & astrDatePairs(2) & "-" & astrDatePairs(3)

                    sImageId = sDate & " - " & sImageId

                    ' Single quotes are doubled because the path is placed inside a SQL string
                    ' literal.
                    sImagePath = (sTargetImageFolder & "\" & sFile).Replace("'", "''")

                    ' The batch inserts only when this patient has no row with this path, so a
                    ' rerun does not add duplicates. image_id is the largest id across all
                    ' patients plus one, and sequence_no the patient's largest plus one; each
                    ' starts at 1 on an empty table.
                    sInsert = "declare @nImageId int, @nSequenceNo int "
                    sInsert += "if not exists (select * from patient_images where patient_id = " & PatientId.ToString & " and image_path = '" & sImagePath & "') "
                    sInsert += " begin "
                    sInsert += " select @nImageId = max(image_id) from patient_images "
                    sInsert += " select @nSequenceNo = max(sequence_no) from patient_images where patient_id = " & PatientId.ToString
                    sInsert += " if @nImageId is null select @nImageId = 0 select @nImageId = @nImageId + 1 "
                    sInsert += " if @nSequenceNo is null select @nSequenceNo = 0 select @nSequenceNo = @nSequenceNo + 1 "
                    sInsert += "insert into patient_images (patient_id, image_id, image_type_id, sequence_no, image_dt, image_path, display_on_summary, row_version, description ) values ("
                    sInsert += PatientId.ToString & ", @nImageId, 1, @nSequenceNo, dbo.offsetdate(" & gTimeOffset.ToString & "), '" & sImagePath & "', 'Y', 1, '" & sImageId.Replace("'", "''") & "') "
                    sInsert += " end "
                    Try
                        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sInsert)
                    Catch ex As Exception
                        LogErrorToFile(ex.ToString)
                        LogErrorToFile(sInsert)
                        ' The file goes back to the import folder, to be registered at the next load.
                        My.Computer.FileSystem.MoveFile(sTargetImageFolder & "\" & sFile, sFileName, True)
                    End Try

                End If

            Next

        Catch ex As Exception
            ' An error outside the insert ends the whole scan. Files moved before it stay in the
            ' target folder.
            MsgBox(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' The method sets up the Border style, green brush and widths that fgImages_OwnerDrawCell and
    ''' GetBorderMargins read. Outer edges are 3 pixels wide and inner edges 1 pixel.
    ''' </summary>
    Private Sub SetBorderStyle()
        Dim cs As C1.Win.C1FlexGrid.CellStyle = fgImages.Styles.Add("Border")
        _bdrBrush = New SolidBrush(Color.Green)
        _bdrOutside = 3
        _bdrInside = 1

        ' OwnerDraw makes the grid raise OwnerDrawCell for each cell it paints.
        fgImages.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
    End Sub

    ''' <summary>
    ''' The handler only draws on cells styled Border. It paints the cell normally, then fills a
    ''' green strip along each edge whose margin is positive.
    ''' </summary>
    Private Sub fgImages_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles fgImages.OwnerDrawCell
        ' get our custom style (null if none)
        Dim cs As C1.Win.C1FlexGrid.CellStyle = fgImages.GetCellStyle(e.Row, e.Col)

        ' leave cells without the border style alone
        If cs Is Nothing OrElse cs.Name <> "Border" Then
            Return
        End If

        ' draw normally
        e.DrawCell()

        ' get border margins for this cell
        Dim m As Margins = GetBorderMargins(e.Row, e.Col)
        Dim g As Graphics = e.Graphics

        ' fill each border
        Dim rc As Rectangle
        ' Each strip is the cell bounds cut to the margin on one edge. For example, a 100 by 20
        ' cell with a top margin of 3 gets a 100 by 3 strip at its top.
        If m.Top > 0 Then
            rc = e.Bounds
            rc.Height = m.Top
            g.FillRectangle(_bdrBrush, rc)
        End If
        If m.Left > 0 Then
            rc = e.Bounds
            rc.Width = m.Left
            g.FillRectangle(_bdrBrush, rc)
        End If
        If m.Bottom > 0 Then
            rc = e.Bounds
            rc.Y = rc.Bottom - m.Bottom
            rc.Height = m.Bottom
            g.FillRectangle(_bdrBrush, rc)
        End If
        If m.Right > 0 Then
            rc = e.Bounds
            rc.X = rc.Right - m.Right
            rc.Width = m.Right
            g.FillRectangle(_bdrBrush, rc)
        End If
    End Sub

    ''' <summary>
    ''' Results come back in the shared _bdrMargins, which is reset on every call, so a caller must
    ''' use the values before the next call. Top and left are 3 unless that neighbour is also
    ''' Border, which makes them 0. Bottom and right are 3, or 1 when that neighbour is Border. Two
    ''' stacked Border cells therefore share a single 1-pixel line.
    ''' </summary>
    Private Function GetBorderMargins(ByVal row As Integer, ByVal col As Integer) As Margins
        ' init margins
        _bdrMargins.Left = 0
        _bdrMargins.Right = 0
        _bdrMargins.Top = 0
        _bdrMargins.Bottom = 0

        ' get our custom range (null if none)
        Dim rg As C1.Win.C1FlexGrid.CellRange = fgImages.GetCellRange(row, col)
        If rg.Style Is Nothing OrElse rg.Style.Name <> "Border" Then
            Return _bdrMargins
        End If

        ' get top margin
        _bdrMargins.Top = _bdrOutside
        ' The range is moved onto the neighbour to read its style, then moved back, so the later
        ' checks read this cell's own row and column. The first scrollable row keeps the outer top
        ' edge.
        If row > fgImages.Rows.Fixed Then
            ' start with border above
            rg.r1 = row - 1
            rg.r2 = row - 1
            If Not rg.Style Is Nothing AndAlso rg.Style.Name = "Border" Then
                _bdrMargins.Top = 0
            End If
            ' end with border for this cell
            rg.r1 = row
            rg.r2 = row
        End If

        ' get left margin
        _bdrMargins.Left = _bdrOutside
        If col > fgImages.Cols.Fixed Then
            ' start with border to the left
            rg.c1 = col - 1
            rg.c2 = col - 1
            If Not rg.Style Is Nothing AndAlso rg.Style.Name = "Border" Then
                _bdrMargins.Left = 0
            End If
            ' end with border for this cell
            rg.c1 = col
            rg.c2 = col
        End If

        'get bottom margin

        _bdrMargins.Bottom = _bdrOutside
        ' The last row has no row below, so it keeps the outer bottom edge; the last column is
        ' treated the same way for the right edge.
        If row < fgImages.Rows.Count - 1 Then
            ' start with border below
            rg.r1 = row + 1
            rg.r2 = row + 1
            If Not rg.Style Is Nothing AndAlso rg.Style.Name = "Border" Then
                _bdrMargins.Bottom = _bdrInside
            End If
            ' end with border for this cell
            rg.r1 = row
            rg.r2 = row
        End If

        'get right margin

        _bdrMargins.Right = _bdrOutside
        If col < fgImages.Cols.Count - 1 Then
            ' start with border to the right
            rg.c1 = col + 1
            rg.c2 = col + 1
            If Not rg.Style Is Nothing AndAlso rg.Style.Name = "Border" Then
                _bdrMargins.Right = _bdrInside
            End If
            ' end with border for this cell
            rg.c1 = col
            rg.c2 = col
        End If

        ' done
        Return _bdrMargins
    End Function

    ''' <summary>
    ''' References and combo data sources are cleared before the designer components are disposed.
    ''' The base Dispose runs whether or not disposing is True.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'this is for the RTF Control
            Me.rtbPlan.Rtf = Nothing
            _rtf = Nothing
            myDataset = Nothing
            Me.cmbCases.DataSource = Nothing
            Me.cmbCaseType.DataSource = Nothing

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
