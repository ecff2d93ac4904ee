Option Strict Off
Option Explicit On 
Imports swfrmStandard.swfrmStandard
Imports swWindowControls
Imports swinkcontrols
Imports System.Drawing.Printing
Imports dbHelper
Imports swgLobals
Imports Microsoft.Ink
Imports Melralin.SchedulerShared
Imports System.Data.SqlClient

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Summary))
        Me.pnlPicture = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtMyNotes = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.SwPanel7 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.lblVisitsSince = New System.Windows.Forms.Label()
        Me.lblVisitsSincelbl = New System.Windows.Forms.Label()
        Me.lblLastExam = New System.Windows.Forms.Label()
        Me.lblLastVisit = New System.Windows.Forms.Label()
        Me.txtOverVisitsAllowed = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pbExpandContract = New Melralin.Solutions.swWindowControls.swButton()
        Me.txtVisitCount = New Melralin.Solutions.swWindowControls.swLabel()
        Me.picMain = New System.Windows.Forms.PictureBox()
        Me.ipMain = New melralin.solutions.inkcontrols.swInkPicture()
        Me.pnlTreatments = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtTolerated = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.SwLabel5 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.SwPanel8 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.fgTreatments = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SwPanel2 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlChiefComplaint = New Melralin.Solutions.swWindowControls.swPanel()
        Me.fgComplaints = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.txtChiefComplaints = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.pnlComplaintsHeader = New Melralin.Solutions.swWindowControls.swPanel()
        Me.lblChiefcomplaints = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlMisc = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel6 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtDiagnosis = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.SwPanel5 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlContraInd = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtContraindications = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.pnlContraIndTitle = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.txtCaseId = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.txtPatientId = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.cmbCaseType = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.SwTabControl1 = New Melralin.Solutions.swWindowControls.swTabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.pnlSubluxations = New Melralin.Solutions.swWindowControls.swPanel()
        Me.fgSubluxation = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.pnlSubluxationTitle = New Melralin.Solutions.swWindowControls.swPanel()
        Me.lblSubluxations = New Melralin.Solutions.swWindowControls.swLabel()
        Me.SwLabel15 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlImages = New Melralin.Solutions.swWindowControls.swPanel()
        Me.fgImages = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.txtVisitsAllowed = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.pnlOther = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel17 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtAccidentDescription = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.SwPanel18 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel8 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlXray = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel12 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtXRayDesc = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.SwPanel15 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.lblXrayDate = New Melralin.Solutions.swWindowControls.swLabel()
        Me.lblXray = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlManagementPlan = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel13 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtManagementPlan = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.rtbPlan = New Melralin.Solutions.swWindowControls.swRichTextBox()
        Me.SwPanel14 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.lblPlanDate = New Melralin.Solutions.swWindowControls.swLabel()
        Me.SwLabel7 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlContraindications = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel11 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.txtMedicalHistory = New Melralin.Solutions.swWindowControls.swTextBox()
        Me.SwPanel10 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel6 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.printStyle = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.fgMod = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SwPrint = New Melralin.Solutions.swWindowControls.swButton()
        Me.cbHistorySmallFont = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.cbIncludePlan = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.cbIncludeAssessment = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.cbIncludeObjective = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.pbRefresh = New Melralin.Solutions.swWindowControls.swButton()
        Me.fgHistory = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.dtpToDt = New Melralin.Solutions.swWindowControls.swDateTimePicker()
        Me.dtpFromDt = New Melralin.Solutions.swWindowControls.swDateTimePicker()
        Me.cbShowAll = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.SwLabel10 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.SwLabel9 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.pbGraphPrint = New System.Windows.Forms.Button()
        Me.pbGraph = New System.Windows.Forms.Button()
        Me.C1Chart1 = New C1.Win.C1Chart.C1Chart()
        Me.fgGraphComplaintAreas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.rbPain = New Melralin.Solutions.swWindowControls.swRadioButton()
        Me.rbSymptoms = New Melralin.Solutions.swWindowControls.swRadioButton()
        Me.cmbToDt = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.SwLabel11 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.cmbFromDt = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.SwLabel12 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.pnlMyNotes = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel16 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.rtbMyNotes = New Melralin.Solutions.swWindowControls.swRichTextBox()
        Me.SwPanel19 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel13 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlNotes = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwPanel3 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.rtbNotes = New Melralin.Solutions.swWindowControls.swRichTextBox()
        Me.SwPanel4 = New Melralin.Solutions.swWindowControls.swPanel()
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.btnExam = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pbVisitDates = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pbSoapToday = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pbExamToday = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnScrollDown = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.btnScrollUp = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.cmbCases = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.lblCases = New System.Windows.Forms.Label()
        Me.pbFutureAppointments = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPicture.SuspendLayout()
        Me.SwPanel7.SuspendLayout()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ipMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTreatments.SuspendLayout()
        Me.SwPanel8.SuspendLayout()
        CType(Me.fgTreatments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SwPanel2.SuspendLayout()
        Me.pnlChiefComplaint.SuspendLayout()
        CType(Me.fgComplaints, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlComplaintsHeader.SuspendLayout()
        Me.pnlMisc.SuspendLayout()
        Me.SwPanel6.SuspendLayout()
        Me.SwPanel5.SuspendLayout()
        Me.pnlContraInd.SuspendLayout()
        Me.pnlContraIndTitle.SuspendLayout()
        Me.SwTabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnlSubluxations.SuspendLayout()
        CType(Me.fgSubluxation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSubluxationTitle.SuspendLayout()
        Me.pnlImages.SuspendLayout()
        CType(Me.fgImages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.pnlOther.SuspendLayout()
        Me.SwPanel17.SuspendLayout()
        Me.SwPanel18.SuspendLayout()
        Me.pnlXray.SuspendLayout()
        Me.SwPanel12.SuspendLayout()
        Me.SwPanel15.SuspendLayout()
        Me.pnlManagementPlan.SuspendLayout()
        Me.SwPanel13.SuspendLayout()
        Me.SwPanel14.SuspendLayout()
        Me.pnlContraindications.SuspendLayout()
        Me.SwPanel11.SuspendLayout()
        Me.SwPanel10.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.fgMod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgGraphComplaintAreas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.pnlMyNotes.SuspendLayout()
        Me.SwPanel16.SuspendLayout()
        Me.SwPanel19.SuspendLayout()
        Me.pnlNotes.SuspendLayout()
        Me.SwPanel3.SuspendLayout()
        Me.SwPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btnScrollDown)
        Me.pnlStandard.Controls.Add(Me.btnScrollUp)
        Me.pnlStandard.Controls.Add(Me.pbFutureAppointments)
        Me.pnlStandard.Controls.Add(Me.pbExamToday)
        Me.pnlStandard.Controls.Add(Me.pbSoapToday)
        Me.pnlStandard.Controls.Add(Me.pbVisitDates)
        Me.pnlStandard.Controls.Add(Me.btnExam)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 520)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnExam, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbVisitDates, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbSoapToday, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbExamToday, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbFutureAppointments, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnScrollUp, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnScrollDown, 0)
        '
        'pnlPicture
        '
        Me.pnlPicture.BackColor = System.Drawing.Color.Transparent
        Me.pnlPicture.Controls.Add(Me.txtMyNotes)
        Me.pnlPicture.Controls.Add(Me.SwPanel7)
        Me.pnlPicture.Controls.Add(Me.picMain)
        Me.pnlPicture.Controls.Add(Me.ipMain)
        Me.pnlPicture.Location = New System.Drawing.Point(0, 0)
        Me.pnlPicture.Name = "pnlPicture"
        Me.pnlPicture.Size = New System.Drawing.Size(416, 240)
        Me.pnlPicture.TabIndex = 1
        Me.pnlPicture.ZColumnName = ""
        Me.pnlPicture.ZPanelType = 1
        '
        'txtMyNotes
        '
        Me.txtMyNotes.BackColor = System.Drawing.Color.White
        Me.txtMyNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMyNotes.EnableSpellChecking = False
        Me.txtMyNotes.Location = New System.Drawing.Point(0, 32)
        Me.txtMyNotes.Multiline = True
        Me.txtMyNotes.Name = "txtMyNotes"
        Me.txtMyNotes.ReadOnly = True
        Me.txtMyNotes.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMyNotes.Size = New System.Drawing.Size(416, 208)
        Me.txtMyNotes.TabIndex = 18
        Me.txtMyNotes.Visible = False
        Me.txtMyNotes.WordWrap = False
        Me.txtMyNotes.Z_Val_FieldReference = Nothing
        Me.txtMyNotes.Z_Val_MaskEdit = ""
        Me.txtMyNotes.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtMyNotes.Z_Val_Required = False
        Me.txtMyNotes.Z_Val_ShowErrorIcon = False
        Me.txtMyNotes.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtMyNotes.Z_Val_ValidText = Nothing
        Me.txtMyNotes.ZColumnName = ""
        Me.txtMyNotes.ZControlId = 0
        Me.txtMyNotes.ZDataType = Nothing
        Me.txtMyNotes.ZIsKey = False
        Me.txtMyNotes.ZNotesMiscKey = False
        Me.txtMyNotes.ZScreenPartId = 0
        Me.txtMyNotes.ZTableName = Nothing
        '
        'SwPanel7
        '
        Me.SwPanel7.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel7.Controls.Add(Me.lblVisitsSince)
        Me.SwPanel7.Controls.Add(Me.lblVisitsSincelbl)
        Me.SwPanel7.Controls.Add(Me.lblLastExam)
        Me.SwPanel7.Controls.Add(Me.lblLastVisit)
        Me.SwPanel7.Controls.Add(Me.txtOverVisitsAllowed)
        Me.SwPanel7.Controls.Add(Me.pbExpandContract)
        Me.SwPanel7.Controls.Add(Me.txtVisitCount)
        Me.SwPanel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel7.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel7.Name = "SwPanel7"
        Me.SwPanel7.Size = New System.Drawing.Size(416, 32)
        Me.SwPanel7.TabIndex = 17
        Me.SwPanel7.ZColumnName = ""
        Me.SwPanel7.ZPanelType = 1
        '
        'lblVisitsSince
        '
        Me.lblVisitsSince.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVisitsSince.Location = New System.Drawing.Point(176, 16)
        Me.lblVisitsSince.Name = "lblVisitsSince"
        Me.lblVisitsSince.Size = New System.Drawing.Size(80, 16)
        Me.lblVisitsSince.TabIndex = 24
        '
        'lblVisitsSincelbl
        '
        Me.lblVisitsSincelbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVisitsSincelbl.Location = New System.Drawing.Point(96, 16)
        Me.lblVisitsSincelbl.Name = "lblVisitsSincelbl"
        Me.lblVisitsSincelbl.Size = New System.Drawing.Size(72, 16)
        Me.lblVisitsSincelbl.TabIndex = 23
        Me.lblVisitsSincelbl.Text = "Visits Since:"
        '
        'lblLastExam
        '
        Me.lblLastExam.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastExam.Location = New System.Drawing.Point(176, 2)
        Me.lblLastExam.Name = "lblLastExam"
        Me.lblLastExam.Size = New System.Drawing.Size(80, 16)
        Me.lblLastExam.TabIndex = 22
        '
        'lblLastVisit
        '
        Me.lblLastVisit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastVisit.Location = New System.Drawing.Point(96, 2)
        Me.lblLastVisit.Name = "lblLastVisit"
        Me.lblLastVisit.Size = New System.Drawing.Size(68, 16)
        Me.lblLastVisit.TabIndex = 21
        Me.lblLastVisit.Text = "Last Exam:"
        '
        'txtOverVisitsAllowed
        '
        Me.txtOverVisitsAllowed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtOverVisitsAllowed.BackColor = System.Drawing.Color.Transparent
        Me.txtOverVisitsAllowed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOverVisitsAllowed.ForeColor = System.Drawing.Color.Red
        Me.txtOverVisitsAllowed.Location = New System.Drawing.Point(400, 0)
        Me.txtOverVisitsAllowed.Name = "txtOverVisitsAllowed"
        Me.txtOverVisitsAllowed.Size = New System.Drawing.Size(64, 32)
        Me.txtOverVisitsAllowed.TabIndex = 8
        Me.txtOverVisitsAllowed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.txtOverVisitsAllowed.ZControlId = 0
        '
        'pbExpandContract
        '
        Me.pbExpandContract.Location = New System.Drawing.Point(0, 8)
        Me.pbExpandContract.Name = "pbExpandContract"
        Me.pbExpandContract.Size = New System.Drawing.Size(75, 23)
        Me.pbExpandContract.TabIndex = 0
        Me.pbExpandContract.Text = "Expand"
        Me.pbExpandContract.ZControlId = 0
        '
        'txtVisitCount
        '
        Me.txtVisitCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtVisitCount.BackColor = System.Drawing.Color.Transparent
        Me.txtVisitCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVisitCount.Location = New System.Drawing.Point(288, 0)
        Me.txtVisitCount.Name = "txtVisitCount"
        Me.txtVisitCount.Size = New System.Drawing.Size(112, 32)
        Me.txtVisitCount.TabIndex = 7
        Me.txtVisitCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.txtVisitCount.ZControlId = 0
        '
        'picMain
        '
        Me.picMain.BackColor = System.Drawing.Color.White
        Me.picMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picMain.Location = New System.Drawing.Point(0, 0)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(416, 240)
        Me.picMain.TabIndex = 16
        Me.picMain.TabStop = False
        Me.picMain.Visible = False
        '
        'ipMain
        '
        Me.ipMain.BackColor = System.Drawing.Color.White
        Me.ipMain.Enabled = False
        Me.ipMain.Image = CType(resources.GetObject("ipMain.Image"), System.Drawing.Image)
        Me.ipMain.InkEnabled = False
        Me.ipMain.Location = New System.Drawing.Point(0, 0)
        Me.ipMain.MarginX = -2147483648
        Me.ipMain.MarginY = -2147483648
        Me.ipMain.Name = "ipMain"
        Me.ipMain.Size = New System.Drawing.Size(632, 553)
        Me.ipMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.ipMain.TabIndex = 0
        Me.ipMain.ZColumnName = "summary_image"
        Me.ipMain.ZControlId = 0
        Me.ipMain.ZTableName = Nothing
        '
        'pnlTreatments
        '
        Me.pnlTreatments.BackColor = System.Drawing.Color.Transparent
        Me.pnlTreatments.Controls.Add(Me.txtTolerated)
        Me.pnlTreatments.Controls.Add(Me.SwLabel5)
        Me.pnlTreatments.Controls.Add(Me.SwPanel8)
        Me.pnlTreatments.Controls.Add(Me.SwPanel2)
        Me.pnlTreatments.Location = New System.Drawing.Point(16, 264)
        Me.pnlTreatments.Name = "pnlTreatments"
        Me.pnlTreatments.Size = New System.Drawing.Size(328, 240)
        Me.pnlTreatments.TabIndex = 2
        Me.pnlTreatments.ZColumnName = ""
        Me.pnlTreatments.ZPanelType = 1
        '
        'txtTolerated
        '
        Me.txtTolerated.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtTolerated.BackColor = System.Drawing.Color.White
        Me.txtTolerated.EnableSpellChecking = False
        Me.txtTolerated.Location = New System.Drawing.Point(200, 200)
        Me.txtTolerated.Name = "txtTolerated"
        Me.txtTolerated.ReadOnly = True
        Me.txtTolerated.Size = New System.Drawing.Size(120, 24)
        Me.txtTolerated.TabIndex = 7
        Me.txtTolerated.Z_Val_FieldReference = Nothing
        Me.txtTolerated.Z_Val_MaskEdit = ""
        Me.txtTolerated.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtTolerated.Z_Val_Required = False
        Me.txtTolerated.Z_Val_ShowErrorIcon = False
        Me.txtTolerated.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtTolerated.Z_Val_ValidText = Nothing
        Me.txtTolerated.ZColumnName = Nothing
        Me.txtTolerated.ZControlId = 0
        Me.txtTolerated.ZDataType = Nothing
        Me.txtTolerated.ZIsKey = False
        Me.txtTolerated.ZNotesMiscKey = False
        Me.txtTolerated.ZScreenPartId = 0
        Me.txtTolerated.ZTableName = Nothing
        '
        'SwLabel5
        '
        Me.SwLabel5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SwLabel5.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel5.Location = New System.Drawing.Point(8, 200)
        Me.SwLabel5.Name = "SwLabel5"
        Me.SwLabel5.Size = New System.Drawing.Size(192, 23)
        Me.SwLabel5.TabIndex = 6
        Me.SwLabel5.Text = "Treatments Tolerated With:"
        Me.SwLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel5.ZControlId = 0
        '
        'SwPanel8
        '
        Me.SwPanel8.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SwPanel8.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel8.Controls.Add(Me.fgTreatments)
        Me.SwPanel8.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel8.Name = "SwPanel8"
        Me.SwPanel8.Size = New System.Drawing.Size(328, 160)
        Me.SwPanel8.TabIndex = 5
        Me.SwPanel8.ZColumnName = ""
        Me.SwPanel8.ZPanelType = 1
        '
        'fgTreatments
        '
        Me.fgTreatments.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgTreatments.BackColor = System.Drawing.Color.White
        Me.fgTreatments.ColumnInfo = resources.GetString("fgTreatments.ColumnInfo")
        Me.fgTreatments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgTreatments.ExtendLastCol = True
        Me.fgTreatments.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgTreatments.Location = New System.Drawing.Point(0, 0)
        Me.fgTreatments.Name = "fgTreatments"
        Me.fgTreatments.Rows.Count = 1
        Me.fgTreatments.Rows.DefaultSize = 23
        Me.fgTreatments.Size = New System.Drawing.Size(328, 160)
        Me.fgTreatments.StyleInfo = resources.GetString("fgTreatments.StyleInfo")
        Me.fgTreatments.TabIndex = 4
        '
        'SwPanel2
        '
        Me.SwPanel2.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel2.Controls.Add(Me.SwLabel2)
        Me.SwPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel2.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel2.Name = "SwPanel2"
        Me.SwPanel2.Size = New System.Drawing.Size(328, 32)
        Me.SwPanel2.TabIndex = 0
        Me.SwPanel2.ZColumnName = ""
        Me.SwPanel2.ZPanelType = 1
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel2.Location = New System.Drawing.Point(0, 8)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(176, 23)
        Me.SwLabel2.TabIndex = 0
        Me.SwLabel2.Text = "Last Visit Treatments"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = 0
        '
        'pnlChiefComplaint
        '
        Me.pnlChiefComplaint.BackColor = System.Drawing.Color.Transparent
        Me.pnlChiefComplaint.Controls.Add(Me.fgComplaints)
        Me.pnlChiefComplaint.Controls.Add(Me.txtChiefComplaints)
        Me.pnlChiefComplaint.Controls.Add(Me.pnlComplaintsHeader)
        Me.pnlChiefComplaint.Location = New System.Drawing.Point(448, 24)
        Me.pnlChiefComplaint.Name = "pnlChiefComplaint"
        Me.pnlChiefComplaint.Size = New System.Drawing.Size(272, 200)
        Me.pnlChiefComplaint.TabIndex = 3
        Me.pnlChiefComplaint.ZColumnName = ""
        Me.pnlChiefComplaint.ZPanelType = 1
        '
        'fgComplaints
        '
        Me.fgComplaints.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgComplaints.AllowEditing = False
        Me.fgComplaints.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgComplaints.ColumnInfo = "2,0,0,0,0,115,Columns:0{Width:14;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Caption:""Details"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.fgComplaints.ExtendLastCol = True
        Me.fgComplaints.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgComplaints.Location = New System.Drawing.Point(0, 32)
        Me.fgComplaints.Name = "fgComplaints"
        Me.fgComplaints.Rows.Count = 1
        Me.fgComplaints.Rows.DefaultSize = 25
        Me.fgComplaints.Size = New System.Drawing.Size(217, 168)
        Me.fgComplaints.StyleInfo = resources.GetString("fgComplaints.StyleInfo")
        Me.fgComplaints.TabIndex = 3
        '
        'txtChiefComplaints
        '
        Me.txtChiefComplaints.BackColor = System.Drawing.Color.White
        Me.txtChiefComplaints.EnableSpellChecking = False
        Me.txtChiefComplaints.Location = New System.Drawing.Point(0, 32)
        Me.txtChiefComplaints.Multiline = True
        Me.txtChiefComplaints.Name = "txtChiefComplaints"
        Me.txtChiefComplaints.ReadOnly = True
        Me.txtChiefComplaints.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtChiefComplaints.Size = New System.Drawing.Size(272, 168)
        Me.txtChiefComplaints.TabIndex = 2
        Me.txtChiefComplaints.Z_Val_FieldReference = Nothing
        Me.txtChiefComplaints.Z_Val_MaskEdit = ""
        Me.txtChiefComplaints.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtChiefComplaints.Z_Val_Required = False
        Me.txtChiefComplaints.Z_Val_ShowErrorIcon = False
        Me.txtChiefComplaints.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtChiefComplaints.Z_Val_ValidText = Nothing
        Me.txtChiefComplaints.ZColumnName = "chief_complaint"
        Me.txtChiefComplaints.ZControlId = 0
        Me.txtChiefComplaints.ZDataType = Nothing
        Me.txtChiefComplaints.ZIsKey = False
        Me.txtChiefComplaints.ZNotesMiscKey = False
        Me.txtChiefComplaints.ZScreenPartId = 0
        Me.txtChiefComplaints.ZTableName = Nothing
        '
        'pnlComplaintsHeader
        '
        Me.pnlComplaintsHeader.BackColor = System.Drawing.Color.Transparent
        Me.pnlComplaintsHeader.Controls.Add(Me.lblChiefcomplaints)
        Me.pnlComplaintsHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlComplaintsHeader.Name = "pnlComplaintsHeader"
        Me.pnlComplaintsHeader.Size = New System.Drawing.Size(272, 32)
        Me.pnlComplaintsHeader.TabIndex = 1
        Me.pnlComplaintsHeader.ZColumnName = ""
        Me.pnlComplaintsHeader.ZPanelType = 1
        '
        'lblChiefcomplaints
        '
        Me.lblChiefcomplaints.BackColor = System.Drawing.Color.Transparent
        Me.lblChiefcomplaints.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChiefcomplaints.Location = New System.Drawing.Point(0, 8)
        Me.lblChiefcomplaints.Name = "lblChiefcomplaints"
        Me.lblChiefcomplaints.Size = New System.Drawing.Size(176, 23)
        Me.lblChiefcomplaints.TabIndex = 0
        Me.lblChiefcomplaints.Text = "Chief Complaint(s)"
        Me.lblChiefcomplaints.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblChiefcomplaints.ZControlId = 0
        '
        'pnlMisc
        '
        Me.pnlMisc.BackColor = System.Drawing.Color.Transparent
        Me.pnlMisc.Controls.Add(Me.SwPanel6)
        Me.pnlMisc.Controls.Add(Me.SwPanel5)
        Me.pnlMisc.Controls.Add(Me.pnlContraInd)
        Me.pnlMisc.Controls.Add(Me.pnlContraIndTitle)
        Me.pnlMisc.Location = New System.Drawing.Point(368, 264)
        Me.pnlMisc.Name = "pnlMisc"
        Me.pnlMisc.Size = New System.Drawing.Size(272, 200)
        Me.pnlMisc.TabIndex = 4
        Me.pnlMisc.ZColumnName = ""
        Me.pnlMisc.ZPanelType = 1
        '
        'SwPanel6
        '
        Me.SwPanel6.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel6.Controls.Add(Me.txtDiagnosis)
        Me.SwPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel6.Location = New System.Drawing.Point(0, 136)
        Me.SwPanel6.Name = "SwPanel6"
        Me.SwPanel6.Size = New System.Drawing.Size(272, 64)
        Me.SwPanel6.TabIndex = 3
        Me.SwPanel6.ZColumnName = ""
        Me.SwPanel6.ZPanelType = 1
        '
        'txtDiagnosis
        '
        Me.txtDiagnosis.BackColor = System.Drawing.Color.White
        Me.txtDiagnosis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDiagnosis.EnableSpellChecking = False
        Me.txtDiagnosis.Location = New System.Drawing.Point(0, 0)
        Me.txtDiagnosis.Multiline = True
        Me.txtDiagnosis.Name = "txtDiagnosis"
        Me.txtDiagnosis.ReadOnly = True
        Me.txtDiagnosis.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDiagnosis.Size = New System.Drawing.Size(272, 64)
        Me.txtDiagnosis.TabIndex = 0
        Me.txtDiagnosis.WordWrap = False
        Me.txtDiagnosis.Z_Val_FieldReference = Nothing
        Me.txtDiagnosis.Z_Val_MaskEdit = ""
        Me.txtDiagnosis.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtDiagnosis.Z_Val_Required = False
        Me.txtDiagnosis.Z_Val_ShowErrorIcon = False
        Me.txtDiagnosis.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtDiagnosis.Z_Val_ValidText = Nothing
        Me.txtDiagnosis.ZColumnName = ""
        Me.txtDiagnosis.ZControlId = 0
        Me.txtDiagnosis.ZDataType = Nothing
        Me.txtDiagnosis.ZIsKey = False
        Me.txtDiagnosis.ZNotesMiscKey = False
        Me.txtDiagnosis.ZScreenPartId = 0
        Me.txtDiagnosis.ZTableName = Nothing
        '
        'SwPanel5
        '
        Me.SwPanel5.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel5.Controls.Add(Me.SwLabel4)
        Me.SwPanel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel5.Location = New System.Drawing.Point(0, 104)
        Me.SwPanel5.Name = "SwPanel5"
        Me.SwPanel5.Size = New System.Drawing.Size(272, 32)
        Me.SwPanel5.TabIndex = 2
        Me.SwPanel5.ZColumnName = ""
        Me.SwPanel5.ZPanelType = 1
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel4.Location = New System.Drawing.Point(0, 8)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(100, 23)
        Me.SwLabel4.TabIndex = 0
        Me.SwLabel4.Text = "Diagnosis"
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel4.ZControlId = 0
        '
        'pnlContraInd
        '
        Me.pnlContraInd.BackColor = System.Drawing.Color.Transparent
        Me.pnlContraInd.Controls.Add(Me.txtContraindications)
        Me.pnlContraInd.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlContraInd.Location = New System.Drawing.Point(0, 32)
        Me.pnlContraInd.Name = "pnlContraInd"
        Me.pnlContraInd.Size = New System.Drawing.Size(272, 72)
        Me.pnlContraInd.TabIndex = 1
        Me.pnlContraInd.ZColumnName = ""
        Me.pnlContraInd.ZPanelType = 1
        '
        'txtContraindications
        '
        Me.txtContraindications.BackColor = System.Drawing.Color.White
        Me.txtContraindications.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtContraindications.EnableSpellChecking = False
        Me.txtContraindications.Location = New System.Drawing.Point(0, 0)
        Me.txtContraindications.Multiline = True
        Me.txtContraindications.Name = "txtContraindications"
        Me.txtContraindications.ReadOnly = True
        Me.txtContraindications.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtContraindications.Size = New System.Drawing.Size(272, 72)
        Me.txtContraindications.TabIndex = 0
        Me.txtContraindications.Z_Val_FieldReference = Nothing
        Me.txtContraindications.Z_Val_MaskEdit = ""
        Me.txtContraindications.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtContraindications.Z_Val_Required = False
        Me.txtContraindications.Z_Val_ShowErrorIcon = False
        Me.txtContraindications.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtContraindications.Z_Val_ValidText = Nothing
        Me.txtContraindications.ZColumnName = "contraindications"
        Me.txtContraindications.ZControlId = 0
        Me.txtContraindications.ZDataType = Nothing
        Me.txtContraindications.ZIsKey = False
        Me.txtContraindications.ZNotesMiscKey = False
        Me.txtContraindications.ZScreenPartId = 0
        Me.txtContraindications.ZTableName = Nothing
        '
        'pnlContraIndTitle
        '
        Me.pnlContraIndTitle.BackColor = System.Drawing.Color.Transparent
        Me.pnlContraIndTitle.Controls.Add(Me.SwLabel3)
        Me.pnlContraIndTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlContraIndTitle.Location = New System.Drawing.Point(0, 0)
        Me.pnlContraIndTitle.Name = "pnlContraIndTitle"
        Me.pnlContraIndTitle.Size = New System.Drawing.Size(272, 32)
        Me.pnlContraIndTitle.TabIndex = 0
        Me.pnlContraIndTitle.ZColumnName = ""
        Me.pnlContraIndTitle.ZPanelType = 1
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel3.Location = New System.Drawing.Point(0, 8)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(168, 23)
        Me.SwLabel3.TabIndex = 0
        Me.SwLabel3.Text = "Contra Indications"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel3.ZControlId = 0
        '
        'txtCaseId
        '
        Me.txtCaseId.EnableSpellChecking = False
        Me.txtCaseId.Location = New System.Drawing.Point(568, 488)
        Me.txtCaseId.Name = "txtCaseId"
        Me.txtCaseId.Size = New System.Drawing.Size(100, 24)
        Me.txtCaseId.TabIndex = 5
        Me.txtCaseId.Visible = False
        Me.txtCaseId.Z_Val_FieldReference = Nothing
        Me.txtCaseId.Z_Val_MaskEdit = ""
        Me.txtCaseId.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtCaseId.Z_Val_Required = False
        Me.txtCaseId.Z_Val_ShowErrorIcon = False
        Me.txtCaseId.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtCaseId.Z_Val_ValidText = Nothing
        Me.txtCaseId.ZColumnName = "case_id"
        Me.txtCaseId.ZControlId = 0
        Me.txtCaseId.ZDataType = "Number"
        Me.txtCaseId.ZIsKey = True
        Me.txtCaseId.ZNotesMiscKey = False
        Me.txtCaseId.ZScreenPartId = 0
        Me.txtCaseId.ZTableName = Nothing
        '
        'txtPatientId
        '
        Me.txtPatientId.EnableSpellChecking = False
        Me.txtPatientId.Location = New System.Drawing.Point(456, 488)
        Me.txtPatientId.Name = "txtPatientId"
        Me.txtPatientId.Size = New System.Drawing.Size(100, 24)
        Me.txtPatientId.TabIndex = 6
        Me.txtPatientId.Visible = False
        Me.txtPatientId.Z_Val_FieldReference = Nothing
        Me.txtPatientId.Z_Val_MaskEdit = ""
        Me.txtPatientId.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtPatientId.Z_Val_Required = False
        Me.txtPatientId.Z_Val_ShowErrorIcon = False
        Me.txtPatientId.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtPatientId.Z_Val_ValidText = Nothing
        Me.txtPatientId.ZColumnName = "patient_id"
        Me.txtPatientId.ZControlId = 0
        Me.txtPatientId.ZDataType = "Number"
        Me.txtPatientId.ZIsKey = True
        Me.txtPatientId.ZNotesMiscKey = False
        Me.txtPatientId.ZScreenPartId = 0
        Me.txtPatientId.ZTableName = Nothing
        '
        'cmbCaseType
        '
        Me.cmbCaseType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCaseType.Location = New System.Drawing.Point(584, 0)
        Me.cmbCaseType.Name = "cmbCaseType"
        Me.cmbCaseType.Size = New System.Drawing.Size(328, 26)
        Me.cmbCaseType.TabIndex = 7
        Me.cmbCaseType.ZColumnName = "case_type_id"
        Me.cmbCaseType.ZComboBoxId = 4
        Me.cmbCaseType.ZControlId = 0
        Me.cmbCaseType.ZDataType = "Number"
        Me.cmbCaseType.ZIsKey = False
        Me.cmbCaseType.ZTableName = Nothing
        '
        'SwTabControl1
        '
        Me.SwTabControl1.Controls.Add(Me.TabPage1)
        Me.SwTabControl1.Controls.Add(Me.TabPage2)
        Me.SwTabControl1.Controls.Add(Me.TabPage3)
        Me.SwTabControl1.Controls.Add(Me.TabPage4)
        Me.SwTabControl1.Controls.Add(Me.TabPage5)
        Me.SwTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwTabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.SwTabControl1.Location = New System.Drawing.Point(80, 0)
        Me.SwTabControl1.Name = "SwTabControl1"
        Me.SwTabControl1.SelectedIndex = 0
        Me.SwTabControl1.Size = New System.Drawing.Size(850, 520)
        Me.SwTabControl1.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.pnlSubluxations)
        Me.TabPage1.Controls.Add(Me.pnlImages)
        Me.TabPage1.Controls.Add(Me.pnlPicture)
        Me.TabPage1.Controls.Add(Me.pnlMisc)
        Me.TabPage1.Controls.Add(Me.pnlChiefComplaint)
        Me.TabPage1.Controls.Add(Me.pnlTreatments)
        Me.TabPage1.Controls.Add(Me.txtVisitsAllowed)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(842, 489)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Summary 1"
        '
        'pnlSubluxations
        '
        Me.pnlSubluxations.BackColor = System.Drawing.Color.Transparent
        Me.pnlSubluxations.Controls.Add(Me.fgSubluxation)
        Me.pnlSubluxations.Controls.Add(Me.pnlSubluxationTitle)
        Me.pnlSubluxations.Location = New System.Drawing.Point(416, 144)
        Me.pnlSubluxations.Name = "pnlSubluxations"
        Me.pnlSubluxations.Size = New System.Drawing.Size(200, 200)
        Me.pnlSubluxations.TabIndex = 7
        Me.pnlSubluxations.Visible = False
        Me.pnlSubluxations.ZColumnName = ""
        Me.pnlSubluxations.ZPanelType = 1
        '
        'fgSubluxation
        '
        Me.fgSubluxation.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgSubluxation.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgSubluxation.ColumnInfo = resources.GetString("fgSubluxation.ColumnInfo")
        Me.fgSubluxation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgSubluxation.ExtendLastCol = True
        Me.fgSubluxation.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgSubluxation.Location = New System.Drawing.Point(0, 32)
        Me.fgSubluxation.Name = "fgSubluxation"
        Me.fgSubluxation.Rows.Count = 1
        Me.fgSubluxation.Rows.DefaultSize = 25
        Me.fgSubluxation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fgSubluxation.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.fgSubluxation.Size = New System.Drawing.Size(200, 168)
        Me.fgSubluxation.StyleInfo = resources.GetString("fgSubluxation.StyleInfo")
        Me.fgSubluxation.TabIndex = 4
        '
        'pnlSubluxationTitle
        '
        Me.pnlSubluxationTitle.BackColor = System.Drawing.Color.Transparent
        Me.pnlSubluxationTitle.Controls.Add(Me.lblSubluxations)
        Me.pnlSubluxationTitle.Controls.Add(Me.SwLabel15)
        Me.pnlSubluxationTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSubluxationTitle.Location = New System.Drawing.Point(0, 0)
        Me.pnlSubluxationTitle.Name = "pnlSubluxationTitle"
        Me.pnlSubluxationTitle.Size = New System.Drawing.Size(200, 32)
        Me.pnlSubluxationTitle.TabIndex = 1
        Me.pnlSubluxationTitle.ZColumnName = ""
        Me.pnlSubluxationTitle.ZPanelType = 1
        '
        'lblSubluxations
        '
        Me.lblSubluxations.BackColor = System.Drawing.Color.Transparent
        Me.lblSubluxations.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubluxations.Location = New System.Drawing.Point(0, 8)
        Me.lblSubluxations.Name = "lblSubluxations"
        Me.lblSubluxations.Size = New System.Drawing.Size(168, 23)
        Me.lblSubluxations.TabIndex = 1
        Me.lblSubluxations.Text = "Subluxations"
        Me.lblSubluxations.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSubluxations.Visible = False
        Me.lblSubluxations.ZControlId = 0
        '
        'SwLabel15
        '
        Me.SwLabel15.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel15.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel15.Location = New System.Drawing.Point(0, 8)
        Me.SwLabel15.Name = "SwLabel15"
        Me.SwLabel15.Size = New System.Drawing.Size(176, 23)
        Me.SwLabel15.TabIndex = 0
        Me.SwLabel15.Text = "Chief Complaint(s)"
        Me.SwLabel15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel15.ZControlId = 0
        '
        'pnlImages
        '
        Me.pnlImages.BackColor = System.Drawing.Color.Transparent
        Me.pnlImages.Controls.Add(Me.fgImages)
        Me.pnlImages.Location = New System.Drawing.Point(216, 224)
        Me.pnlImages.Name = "pnlImages"
        Me.pnlImages.Size = New System.Drawing.Size(272, 128)
        Me.pnlImages.TabIndex = 5
        Me.pnlImages.ZColumnName = ""
        Me.pnlImages.ZPanelType = 1
        '
        'fgImages
        '
        Me.fgImages.AllowEditing = False
        Me.fgImages.ColumnInfo = "0,0,0,0,0,115,Columns:"
        Me.fgImages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgImages.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgImages.Location = New System.Drawing.Point(0, 0)
        Me.fgImages.Name = "fgImages"
        Me.fgImages.Rows.Count = 0
        Me.fgImages.Rows.DefaultSize = 25
        Me.fgImages.Rows.Fixed = 0
        Me.fgImages.Size = New System.Drawing.Size(272, 128)
        Me.fgImages.StyleInfo = resources.GetString("fgImages.StyleInfo")
        Me.fgImages.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.fgImages, "Text")
        '
        'txtVisitsAllowed
        '
        Me.txtVisitsAllowed.EnableSpellChecking = False
        Me.txtVisitsAllowed.Location = New System.Drawing.Point(752, 16)
        Me.txtVisitsAllowed.MaxLength = 3
        Me.txtVisitsAllowed.Name = "txtVisitsAllowed"
        Me.txtVisitsAllowed.Size = New System.Drawing.Size(64, 24)
        Me.txtVisitsAllowed.TabIndex = 6
        Me.txtVisitsAllowed.Z_Val_FieldReference = Nothing
        Me.txtVisitsAllowed.Z_Val_MaskEdit = ""
        Me.txtVisitsAllowed.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtVisitsAllowed.Z_Val_Required = False
        Me.txtVisitsAllowed.Z_Val_ShowErrorIcon = False
        Me.txtVisitsAllowed.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtVisitsAllowed.Z_Val_ValidText = ""
        Me.txtVisitsAllowed.ZColumnName = "visits_allowed"
        Me.txtVisitsAllowed.ZControlId = 0
        Me.txtVisitsAllowed.ZDataType = "Smallint"
        Me.txtVisitsAllowed.ZIsKey = False
        Me.txtVisitsAllowed.ZNotesMiscKey = False
        Me.txtVisitsAllowed.ZScreenPartId = 0
        Me.txtVisitsAllowed.ZTableName = Nothing
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.pnlOther)
        Me.TabPage2.Controls.Add(Me.pnlXray)
        Me.TabPage2.Controls.Add(Me.pnlManagementPlan)
        Me.TabPage2.Controls.Add(Me.pnlContraindications)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(842, 489)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Summary 2"
        '
        'pnlOther
        '
        Me.pnlOther.BackColor = System.Drawing.Color.Transparent
        Me.pnlOther.Controls.Add(Me.SwPanel17)
        Me.pnlOther.Controls.Add(Me.SwPanel18)
        Me.pnlOther.Location = New System.Drawing.Point(336, 200)
        Me.pnlOther.Name = "pnlOther"
        Me.pnlOther.Size = New System.Drawing.Size(320, 184)
        Me.pnlOther.TabIndex = 8
        Me.pnlOther.ZColumnName = ""
        Me.pnlOther.ZPanelType = 1
        '
        'SwPanel17
        '
        Me.SwPanel17.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel17.Controls.Add(Me.txtAccidentDescription)
        Me.SwPanel17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel17.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel17.Name = "SwPanel17"
        Me.SwPanel17.Size = New System.Drawing.Size(320, 152)
        Me.SwPanel17.TabIndex = 1
        Me.SwPanel17.ZColumnName = ""
        Me.SwPanel17.ZPanelType = 1
        '
        'txtAccidentDescription
        '
        Me.txtAccidentDescription.BackColor = System.Drawing.Color.White
        Me.txtAccidentDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAccidentDescription.EnableSpellChecking = False
        Me.txtAccidentDescription.Location = New System.Drawing.Point(0, 0)
        Me.txtAccidentDescription.Multiline = True
        Me.txtAccidentDescription.Name = "txtAccidentDescription"
        Me.txtAccidentDescription.ReadOnly = True
        Me.txtAccidentDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtAccidentDescription.Size = New System.Drawing.Size(320, 152)
        Me.txtAccidentDescription.TabIndex = 4
        Me.txtAccidentDescription.Z_Val_FieldReference = Nothing
        Me.txtAccidentDescription.Z_Val_MaskEdit = ""
        Me.txtAccidentDescription.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtAccidentDescription.Z_Val_Required = False
        Me.txtAccidentDescription.Z_Val_ShowErrorIcon = False
        Me.txtAccidentDescription.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtAccidentDescription.Z_Val_ValidText = Nothing
        Me.txtAccidentDescription.ZColumnName = "accident_description"
        Me.txtAccidentDescription.ZControlId = 0
        Me.txtAccidentDescription.ZDataType = Nothing
        Me.txtAccidentDescription.ZIsKey = False
        Me.txtAccidentDescription.ZNotesMiscKey = False
        Me.txtAccidentDescription.ZScreenPartId = 0
        Me.txtAccidentDescription.ZTableName = Nothing
        '
        'SwPanel18
        '
        Me.SwPanel18.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel18.Controls.Add(Me.SwLabel8)
        Me.SwPanel18.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel18.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel18.Name = "SwPanel18"
        Me.SwPanel18.Size = New System.Drawing.Size(320, 32)
        Me.SwPanel18.TabIndex = 0
        Me.SwPanel18.ZColumnName = ""
        Me.SwPanel18.ZPanelType = 1
        '
        'SwLabel8
        '
        Me.SwLabel8.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel8.Location = New System.Drawing.Point(8, 8)
        Me.SwLabel8.Name = "SwLabel8"
        Me.SwLabel8.Size = New System.Drawing.Size(184, 23)
        Me.SwLabel8.TabIndex = 3
        Me.SwLabel8.Text = "Accident Description"
        Me.SwLabel8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel8.ZControlId = 0
        '
        'pnlXray
        '
        Me.pnlXray.BackColor = System.Drawing.Color.Transparent
        Me.pnlXray.Controls.Add(Me.SwPanel12)
        Me.pnlXray.Controls.Add(Me.SwPanel15)
        Me.pnlXray.Location = New System.Drawing.Point(0, 200)
        Me.pnlXray.Name = "pnlXray"
        Me.pnlXray.Size = New System.Drawing.Size(320, 184)
        Me.pnlXray.TabIndex = 7
        Me.pnlXray.ZColumnName = ""
        Me.pnlXray.ZPanelType = 1
        '
        'SwPanel12
        '
        Me.SwPanel12.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel12.Controls.Add(Me.txtXRayDesc)
        Me.SwPanel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel12.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel12.Name = "SwPanel12"
        Me.SwPanel12.Size = New System.Drawing.Size(320, 152)
        Me.SwPanel12.TabIndex = 1
        Me.SwPanel12.ZColumnName = ""
        Me.SwPanel12.ZPanelType = 1
        '
        'txtXRayDesc
        '
        Me.txtXRayDesc.BackColor = System.Drawing.Color.White
        Me.txtXRayDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtXRayDesc.EnableSpellChecking = False
        Me.txtXRayDesc.Location = New System.Drawing.Point(0, 0)
        Me.txtXRayDesc.Multiline = True
        Me.txtXRayDesc.Name = "txtXRayDesc"
        Me.txtXRayDesc.ReadOnly = True
        Me.txtXRayDesc.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtXRayDesc.Size = New System.Drawing.Size(320, 152)
        Me.txtXRayDesc.TabIndex = 4
        Me.txtXRayDesc.Z_Val_FieldReference = Nothing
        Me.txtXRayDesc.Z_Val_MaskEdit = ""
        Me.txtXRayDesc.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtXRayDesc.Z_Val_Required = False
        Me.txtXRayDesc.Z_Val_ShowErrorIcon = False
        Me.txtXRayDesc.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtXRayDesc.Z_Val_ValidText = Nothing
        Me.txtXRayDesc.ZColumnName = ""
        Me.txtXRayDesc.ZControlId = 0
        Me.txtXRayDesc.ZDataType = Nothing
        Me.txtXRayDesc.ZIsKey = False
        Me.txtXRayDesc.ZNotesMiscKey = False
        Me.txtXRayDesc.ZScreenPartId = 0
        Me.txtXRayDesc.ZTableName = Nothing
        '
        'SwPanel15
        '
        Me.SwPanel15.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel15.Controls.Add(Me.lblXrayDate)
        Me.SwPanel15.Controls.Add(Me.lblXray)
        Me.SwPanel15.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel15.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel15.Name = "SwPanel15"
        Me.SwPanel15.Size = New System.Drawing.Size(320, 32)
        Me.SwPanel15.TabIndex = 0
        Me.SwPanel15.ZColumnName = ""
        Me.SwPanel15.ZPanelType = 1
        '
        'lblXrayDate
        '
        Me.lblXrayDate.BackColor = System.Drawing.Color.Transparent
        Me.lblXrayDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXrayDate.Location = New System.Drawing.Point(136, 8)
        Me.lblXrayDate.Name = "lblXrayDate"
        Me.lblXrayDate.Size = New System.Drawing.Size(160, 23)
        Me.lblXrayDate.TabIndex = 4
        Me.lblXrayDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblXrayDate.ZControlId = 0
        '
        'lblXray
        '
        Me.lblXray.BackColor = System.Drawing.Color.Transparent
        Me.lblXray.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXray.Location = New System.Drawing.Point(8, 8)
        Me.lblXray.Name = "lblXray"
        Me.lblXray.Size = New System.Drawing.Size(160, 23)
        Me.lblXray.TabIndex = 3
        Me.lblXray.Text = "XRay Notes"
        Me.lblXray.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblXray.ZControlId = 0
        '
        'pnlManagementPlan
        '
        Me.pnlManagementPlan.BackColor = System.Drawing.Color.Transparent
        Me.pnlManagementPlan.Controls.Add(Me.SwPanel13)
        Me.pnlManagementPlan.Controls.Add(Me.SwPanel14)
        Me.pnlManagementPlan.Location = New System.Drawing.Point(336, 0)
        Me.pnlManagementPlan.Name = "pnlManagementPlan"
        Me.pnlManagementPlan.Size = New System.Drawing.Size(320, 184)
        Me.pnlManagementPlan.TabIndex = 6
        Me.pnlManagementPlan.ZColumnName = ""
        Me.pnlManagementPlan.ZPanelType = 1
        '
        'SwPanel13
        '
        Me.SwPanel13.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel13.Controls.Add(Me.txtManagementPlan)
        Me.SwPanel13.Controls.Add(Me.rtbPlan)
        Me.SwPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel13.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel13.Name = "SwPanel13"
        Me.SwPanel13.Size = New System.Drawing.Size(320, 152)
        Me.SwPanel13.TabIndex = 1
        Me.SwPanel13.ZColumnName = ""
        Me.SwPanel13.ZPanelType = 1
        '
        'txtManagementPlan
        '
        Me.txtManagementPlan.BackColor = System.Drawing.Color.White
        Me.txtManagementPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtManagementPlan.EnableSpellChecking = False
        Me.txtManagementPlan.Location = New System.Drawing.Point(0, 0)
        Me.txtManagementPlan.Multiline = True
        Me.txtManagementPlan.Name = "txtManagementPlan"
        Me.txtManagementPlan.ReadOnly = True
        Me.txtManagementPlan.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtManagementPlan.Size = New System.Drawing.Size(320, 152)
        Me.txtManagementPlan.TabIndex = 4
        Me.txtManagementPlan.Visible = False
        Me.txtManagementPlan.Z_Val_FieldReference = Nothing
        Me.txtManagementPlan.Z_Val_MaskEdit = ""
        Me.txtManagementPlan.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtManagementPlan.Z_Val_Required = False
        Me.txtManagementPlan.Z_Val_ShowErrorIcon = False
        Me.txtManagementPlan.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtManagementPlan.Z_Val_ValidText = Nothing
        Me.txtManagementPlan.ZColumnName = ""
        Me.txtManagementPlan.ZControlId = 0
        Me.txtManagementPlan.ZDataType = Nothing
        Me.txtManagementPlan.ZIsKey = False
        Me.txtManagementPlan.ZNotesMiscKey = False
        Me.txtManagementPlan.ZScreenPartId = 0
        Me.txtManagementPlan.ZTableName = Nothing
        '
        'rtbPlan
        '
        Me.rtbPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbPlan.Location = New System.Drawing.Point(0, 0)
        Me.rtbPlan.Name = "rtbPlan"
        Me.rtbPlan.ReadOnly = True
        Me.rtbPlan.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbPlan.Size = New System.Drawing.Size(320, 152)
        Me.rtbPlan.TabIndex = 9
        Me.rtbPlan.Text = ""
        Me.rtbPlan.ZColumnName = Nothing
        Me.rtbPlan.ZControlId = 0
        Me.rtbPlan.ZIsKey = False
        Me.rtbPlan.ZTableName = Nothing
        '
        'SwPanel14
        '
        Me.SwPanel14.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel14.Controls.Add(Me.lblPlanDate)
        Me.SwPanel14.Controls.Add(Me.SwLabel7)
        Me.SwPanel14.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel14.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel14.Name = "SwPanel14"
        Me.SwPanel14.Size = New System.Drawing.Size(320, 32)
        Me.SwPanel14.TabIndex = 0
        Me.SwPanel14.ZColumnName = ""
        Me.SwPanel14.ZPanelType = 1
        '
        'lblPlanDate
        '
        Me.lblPlanDate.BackColor = System.Drawing.Color.Transparent
        Me.lblPlanDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPlanDate.Location = New System.Drawing.Point(176, 8)
        Me.lblPlanDate.Name = "lblPlanDate"
        Me.lblPlanDate.Size = New System.Drawing.Size(128, 23)
        Me.lblPlanDate.TabIndex = 4
        Me.lblPlanDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPlanDate.ZControlId = 0
        '
        'SwLabel7
        '
        Me.SwLabel7.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel7.Location = New System.Drawing.Point(8, 8)
        Me.SwLabel7.Name = "SwLabel7"
        Me.SwLabel7.Size = New System.Drawing.Size(160, 23)
        Me.SwLabel7.TabIndex = 3
        Me.SwLabel7.Text = "Management Plan"
        Me.SwLabel7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel7.ZControlId = 0
        '
        'pnlContraindications
        '
        Me.pnlContraindications.BackColor = System.Drawing.Color.Transparent
        Me.pnlContraindications.Controls.Add(Me.SwPanel11)
        Me.pnlContraindications.Controls.Add(Me.SwPanel10)
        Me.pnlContraindications.Location = New System.Drawing.Point(0, 0)
        Me.pnlContraindications.Name = "pnlContraindications"
        Me.pnlContraindications.Size = New System.Drawing.Size(320, 184)
        Me.pnlContraindications.TabIndex = 5
        Me.pnlContraindications.ZColumnName = ""
        Me.pnlContraindications.ZPanelType = 1
        '
        'SwPanel11
        '
        Me.SwPanel11.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel11.Controls.Add(Me.txtMedicalHistory)
        Me.SwPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel11.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel11.Name = "SwPanel11"
        Me.SwPanel11.Size = New System.Drawing.Size(320, 152)
        Me.SwPanel11.TabIndex = 1
        Me.SwPanel11.ZColumnName = ""
        Me.SwPanel11.ZPanelType = 1
        '
        'txtMedicalHistory
        '
        Me.txtMedicalHistory.BackColor = System.Drawing.Color.White
        Me.txtMedicalHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMedicalHistory.EnableSpellChecking = False
        Me.txtMedicalHistory.Location = New System.Drawing.Point(0, 0)
        Me.txtMedicalHistory.Multiline = True
        Me.txtMedicalHistory.Name = "txtMedicalHistory"
        Me.txtMedicalHistory.ReadOnly = True
        Me.txtMedicalHistory.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMedicalHistory.Size = New System.Drawing.Size(320, 152)
        Me.txtMedicalHistory.TabIndex = 4
        Me.txtMedicalHistory.Z_Val_FieldReference = Nothing
        Me.txtMedicalHistory.Z_Val_MaskEdit = ""
        Me.txtMedicalHistory.Z_Val_RegExPattern = Melralin.Solutions.swWindowControls.swTextBox.RegularExpressionModes.strict_US_format
        Me.txtMedicalHistory.Z_Val_Required = False
        Me.txtMedicalHistory.Z_Val_ShowErrorIcon = False
        Me.txtMedicalHistory.Z_Val_ValidationMode = Melralin.Solutions.swWindowControls.swTextBox.ValidationModes.Data_Entry_Validation
        Me.txtMedicalHistory.Z_Val_ValidText = Nothing
        Me.txtMedicalHistory.ZColumnName = "medical_history"
        Me.txtMedicalHistory.ZControlId = 0
        Me.txtMedicalHistory.ZDataType = Nothing
        Me.txtMedicalHistory.ZIsKey = False
        Me.txtMedicalHistory.ZNotesMiscKey = False
        Me.txtMedicalHistory.ZScreenPartId = 0
        Me.txtMedicalHistory.ZTableName = Nothing
        '
        'SwPanel10
        '
        Me.SwPanel10.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel10.Controls.Add(Me.SwLabel6)
        Me.SwPanel10.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel10.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel10.Name = "SwPanel10"
        Me.SwPanel10.Size = New System.Drawing.Size(320, 32)
        Me.SwPanel10.TabIndex = 0
        Me.SwPanel10.ZColumnName = ""
        Me.SwPanel10.ZPanelType = 1
        '
        'SwLabel6
        '
        Me.SwLabel6.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel6.Location = New System.Drawing.Point(8, 8)
        Me.SwLabel6.Name = "SwLabel6"
        Me.SwLabel6.Size = New System.Drawing.Size(160, 23)
        Me.SwLabel6.TabIndex = 3
        Me.SwLabel6.Text = "Medical History"
        Me.SwLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel6.ZControlId = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.printStyle)
        Me.TabPage3.Controls.Add(Me.fgMod)
        Me.TabPage3.Controls.Add(Me.SwPrint)
        Me.TabPage3.Controls.Add(Me.cbHistorySmallFont)
        Me.TabPage3.Controls.Add(Me.cbIncludePlan)
        Me.TabPage3.Controls.Add(Me.cbIncludeAssessment)
        Me.TabPage3.Controls.Add(Me.cbIncludeObjective)
        Me.TabPage3.Controls.Add(Me.pbRefresh)
        Me.TabPage3.Controls.Add(Me.fgHistory)
        Me.TabPage3.Controls.Add(Me.dtpToDt)
        Me.TabPage3.Controls.Add(Me.dtpFromDt)
        Me.TabPage3.Controls.Add(Me.cbShowAll)
        Me.TabPage3.Controls.Add(Me.SwLabel10)
        Me.TabPage3.Controls.Add(Me.SwLabel9)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(842, 489)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "History"
        '
        'printStyle
        '
        Me.printStyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.printStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.printStyle.Items.AddRange(New Object() {"Style A", "Style B"})
        Me.printStyle.Location = New System.Drawing.Point(732, 37)
        Me.printStyle.Name = "printStyle"
        Me.printStyle.Size = New System.Drawing.Size(75, 26)
        Me.printStyle.TabIndex = 13
        Me.printStyle.ZColumnName = ""
        Me.printStyle.ZComboBoxId = 4
        Me.printStyle.ZControlId = 0
        Me.printStyle.ZDataType = "Number"
        Me.printStyle.ZIsKey = False
        Me.printStyle.ZTableName = Nothing
        '
        'fgMod
        '
        Me.fgMod.AllowEditing = False
        Me.fgMod.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgMod.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgMod.ColumnInfo = "10,1,0,0,0,115,Columns:"
        Me.fgMod.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.fgMod.ExtendLastCol = True
        Me.fgMod.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgMod.Location = New System.Drawing.Point(627, 89)
        Me.fgMod.Name = "fgMod"
        Me.fgMod.Rows.Count = 1
        Me.fgMod.Rows.DefaultSize = 23
        Me.fgMod.Size = New System.Drawing.Size(201, 116)
        Me.fgMod.StyleInfo = resources.GetString("fgMod.StyleInfo")
        Me.fgMod.TabIndex = 12
        Me.fgMod.Visible = False
        '
        'SwPrint
        '
        Me.SwPrint.Location = New System.Drawing.Point(702, 38)
        Me.SwPrint.Name = "SwPrint"
        Me.SwPrint.Size = New System.Drawing.Size(75, 23)
        Me.SwPrint.TabIndex = 11
        Me.SwPrint.Text = "Print"
        Me.SwPrint.ZControlId = 0
        '
        'cbHistorySmallFont
        '
        Me.cbHistorySmallFont.BackColor = System.Drawing.Color.Transparent
        Me.cbHistorySmallFont.Location = New System.Drawing.Point(592, 37)
        Me.cbHistorySmallFont.Name = "cbHistorySmallFont"
        Me.cbHistorySmallFont.Size = New System.Drawing.Size(104, 24)
        Me.cbHistorySmallFont.TabIndex = 10
        Me.cbHistorySmallFont.Text = "Small Font"
        Me.cbHistorySmallFont.UseVisualStyleBackColor = False
        Me.cbHistorySmallFont.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.cbHistorySmallFont.ZColumnName = Nothing
        Me.cbHistorySmallFont.ZControlId = 0
        Me.cbHistorySmallFont.ZDatabaseValue = Nothing
        Me.cbHistorySmallFont.ZIsKey = False
        Me.cbHistorySmallFont.ZSaveValue = Nothing
        Me.cbHistorySmallFont.ZTableName = Nothing
        '
        'cbIncludePlan
        '
        Me.cbIncludePlan.BackColor = System.Drawing.Color.Transparent
        Me.cbIncludePlan.Location = New System.Drawing.Point(421, 34)
        Me.cbIncludePlan.Name = "cbIncludePlan"
        Me.cbIncludePlan.Size = New System.Drawing.Size(163, 24)
        Me.cbIncludePlan.TabIndex = 9
        Me.cbIncludePlan.Text = "Include Plan"
        Me.cbIncludePlan.UseVisualStyleBackColor = False
        Me.cbIncludePlan.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.cbIncludePlan.ZColumnName = Nothing
        Me.cbIncludePlan.ZControlId = 0
        Me.cbIncludePlan.ZDatabaseValue = Nothing
        Me.cbIncludePlan.ZIsKey = False
        Me.cbIncludePlan.ZSaveValue = Nothing
        Me.cbIncludePlan.ZTableName = Nothing
        '
        'cbIncludeAssessment
        '
        Me.cbIncludeAssessment.BackColor = System.Drawing.Color.Transparent
        Me.cbIncludeAssessment.Location = New System.Drawing.Point(212, 34)
        Me.cbIncludeAssessment.Name = "cbIncludeAssessment"
        Me.cbIncludeAssessment.Size = New System.Drawing.Size(163, 24)
        Me.cbIncludeAssessment.TabIndex = 8
        Me.cbIncludeAssessment.Text = "Include Assessment"
        Me.cbIncludeAssessment.UseVisualStyleBackColor = False
        Me.cbIncludeAssessment.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.cbIncludeAssessment.ZColumnName = Nothing
        Me.cbIncludeAssessment.ZControlId = 0
        Me.cbIncludeAssessment.ZDatabaseValue = Nothing
        Me.cbIncludeAssessment.ZIsKey = False
        Me.cbIncludeAssessment.ZSaveValue = Nothing
        Me.cbIncludeAssessment.ZTableName = Nothing
        '
        'cbIncludeObjective
        '
        Me.cbIncludeObjective.BackColor = System.Drawing.Color.Transparent
        Me.cbIncludeObjective.Location = New System.Drawing.Point(11, 34)
        Me.cbIncludeObjective.Name = "cbIncludeObjective"
        Me.cbIncludeObjective.Size = New System.Drawing.Size(163, 24)
        Me.cbIncludeObjective.TabIndex = 7
        Me.cbIncludeObjective.Text = "Include Objective"
        Me.cbIncludeObjective.UseVisualStyleBackColor = False
        Me.cbIncludeObjective.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.cbIncludeObjective.ZColumnName = Nothing
        Me.cbIncludeObjective.ZControlId = 0
        Me.cbIncludeObjective.ZDatabaseValue = Nothing
        Me.cbIncludeObjective.ZIsKey = False
        Me.cbIncludeObjective.ZSaveValue = Nothing
        Me.cbIncludeObjective.ZTableName = Nothing
        '
        'pbRefresh
        '
        Me.pbRefresh.Location = New System.Drawing.Point(702, 12)
        Me.pbRefresh.Name = "pbRefresh"
        Me.pbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.pbRefresh.TabIndex = 6
        Me.pbRefresh.Text = "Refresh"
        Me.pbRefresh.ZControlId = 0
        '
        'fgHistory
        '
        Me.fgHistory.AllowEditing = False
        Me.fgHistory.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgHistory.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgHistory.ColumnInfo = resources.GetString("fgHistory.ColumnInfo")
        Me.fgHistory.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.fgHistory.ExtendLastCol = True
        Me.fgHistory.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgHistory.Location = New System.Drawing.Point(3, 63)
        Me.fgHistory.Name = "fgHistory"
        Me.fgHistory.Rows.Count = 1
        Me.fgHistory.Rows.DefaultSize = 23
        Me.fgHistory.Size = New System.Drawing.Size(831, 423)
        Me.fgHistory.StyleInfo = resources.GetString("fgHistory.StyleInfo")
        Me.fgHistory.TabIndex = 5
        '
        'dtpToDt
        '
        Me.dtpToDt.Checked = False
        Me.dtpToDt.Location = New System.Drawing.Point(336, 8)
        Me.dtpToDt.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDt.Name = "dtpToDt"
        Me.dtpToDt.Size = New System.Drawing.Size(224, 24)
        Me.dtpToDt.TabIndex = 4
        Me.dtpToDt.ZColumnName = Nothing
        Me.dtpToDt.ZControlId = 0
        Me.dtpToDt.ZIsKey = False
        Me.dtpToDt.ZTableName = Nothing
        '
        'dtpFromDt
        '
        Me.dtpFromDt.Checked = False
        Me.dtpFromDt.Location = New System.Drawing.Point(64, 8)
        Me.dtpFromDt.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDt.Name = "dtpFromDt"
        Me.dtpFromDt.Size = New System.Drawing.Size(224, 24)
        Me.dtpFromDt.TabIndex = 3
        Me.dtpFromDt.ZColumnName = Nothing
        Me.dtpFromDt.ZControlId = 0
        Me.dtpFromDt.ZIsKey = False
        Me.dtpFromDt.ZTableName = Nothing
        '
        'cbShowAll
        '
        Me.cbShowAll.BackColor = System.Drawing.Color.Transparent
        Me.cbShowAll.Location = New System.Drawing.Point(592, 8)
        Me.cbShowAll.Name = "cbShowAll"
        Me.cbShowAll.Size = New System.Drawing.Size(104, 24)
        Me.cbShowAll.TabIndex = 2
        Me.cbShowAll.Text = "Show All"
        Me.cbShowAll.UseVisualStyleBackColor = False
        Me.cbShowAll.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.cbShowAll.ZColumnName = Nothing
        Me.cbShowAll.ZControlId = 0
        Me.cbShowAll.ZDatabaseValue = Nothing
        Me.cbShowAll.ZIsKey = False
        Me.cbShowAll.ZSaveValue = Nothing
        Me.cbShowAll.ZTableName = Nothing
        '
        'SwLabel10
        '
        Me.SwLabel10.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel10.Location = New System.Drawing.Point(304, 8)
        Me.SwLabel10.Name = "SwLabel10"
        Me.SwLabel10.Size = New System.Drawing.Size(40, 23)
        Me.SwLabel10.TabIndex = 1
        Me.SwLabel10.Text = "To:"
        Me.SwLabel10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel10.ZControlId = 0
        '
        'SwLabel9
        '
        Me.SwLabel9.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel9.Location = New System.Drawing.Point(8, 8)
        Me.SwLabel9.Name = "SwLabel9"
        Me.SwLabel9.Size = New System.Drawing.Size(64, 23)
        Me.SwLabel9.TabIndex = 0
        Me.SwLabel9.Text = "From:"
        Me.SwLabel9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel9.ZControlId = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.pbGraphPrint)
        Me.TabPage4.Controls.Add(Me.pbGraph)
        Me.TabPage4.Controls.Add(Me.C1Chart1)
        Me.TabPage4.Controls.Add(Me.fgGraphComplaintAreas)
        Me.TabPage4.Controls.Add(Me.rbPain)
        Me.TabPage4.Controls.Add(Me.rbSymptoms)
        Me.TabPage4.Controls.Add(Me.cmbToDt)
        Me.TabPage4.Controls.Add(Me.SwLabel11)
        Me.TabPage4.Controls.Add(Me.cmbFromDt)
        Me.TabPage4.Controls.Add(Me.SwLabel12)
        Me.TabPage4.Location = New System.Drawing.Point(4, 27)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(842, 489)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Trends"
        '
        'pbGraphPrint
        '
        Me.pbGraphPrint.Location = New System.Drawing.Point(816, 8)
        Me.pbGraphPrint.Name = "pbGraphPrint"
        Me.pbGraphPrint.Size = New System.Drawing.Size(75, 32)
        Me.pbGraphPrint.TabIndex = 24
        Me.pbGraphPrint.Text = "Print"
        '
        'pbGraph
        '
        Me.pbGraph.Location = New System.Drawing.Point(728, 8)
        Me.pbGraph.Name = "pbGraph"
        Me.pbGraph.Size = New System.Drawing.Size(75, 32)
        Me.pbGraph.TabIndex = 23
        Me.pbGraph.Text = "Graph"
        '
        'C1Chart1
        '
        Me.C1Chart1.BackColor = System.Drawing.Color.White
        Me.C1Chart1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!)
        Me.C1Chart1.Location = New System.Drawing.Point(8, 144)
        Me.C1Chart1.Name = "C1Chart1"
        Me.C1Chart1.PropBag = resources.GetString("C1Chart1.PropBag")
        Me.C1Chart1.Size = New System.Drawing.Size(900, 424)
        Me.C1Chart1.TabIndex = 22
        '
        'fgGraphComplaintAreas
        '
        Me.fgGraphComplaintAreas.ColumnInfo = resources.GetString("fgGraphComplaintAreas.ColumnInfo")
        Me.fgGraphComplaintAreas.ExtendLastCol = True
        Me.fgGraphComplaintAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgGraphComplaintAreas.Location = New System.Drawing.Point(8, 48)
        Me.fgGraphComplaintAreas.Name = "fgGraphComplaintAreas"
        Me.fgGraphComplaintAreas.Rows.Count = 7
        Me.fgGraphComplaintAreas.Rows.DefaultSize = 23
        Me.fgGraphComplaintAreas.Rows.Fixed = 0
        Me.fgGraphComplaintAreas.Size = New System.Drawing.Size(900, 88)
        Me.fgGraphComplaintAreas.StyleInfo = resources.GetString("fgGraphComplaintAreas.StyleInfo")
        Me.fgGraphComplaintAreas.TabIndex = 21
        '
        'rbPain
        '
        Me.rbPain.BackColor = System.Drawing.Color.Transparent
        Me.rbPain.Location = New System.Drawing.Point(184, 8)
        Me.rbPain.Name = "rbPain"
        Me.rbPain.Size = New System.Drawing.Size(72, 24)
        Me.rbPain.TabIndex = 20
        Me.rbPain.Text = "Pain"
        Me.rbPain.UseVisualStyleBackColor = False
        Me.rbPain.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.rbPain.ZColumnName = ""
        Me.rbPain.ZControlId = 0
        Me.rbPain.ZDatabaseValue = Nothing
        Me.rbPain.ZFamily = 0
        Me.rbPain.ZIsKey = False
        Me.rbPain.ZSaveValue = Nothing
        Me.rbPain.ZTableName = Nothing
        '
        'rbSymptoms
        '
        Me.rbSymptoms.BackColor = System.Drawing.Color.Transparent
        Me.rbSymptoms.Location = New System.Drawing.Point(16, 8)
        Me.rbSymptoms.Name = "rbSymptoms"
        Me.rbSymptoms.Size = New System.Drawing.Size(104, 24)
        Me.rbSymptoms.TabIndex = 19
        Me.rbSymptoms.Text = "Symptoms"
        Me.rbSymptoms.UseVisualStyleBackColor = False
        Me.rbSymptoms.ZCheckedColor = Melralin.Solutions.swWindowControls.swCheckBox.ColorChoices.Random
        Me.rbSymptoms.ZColumnName = ""
        Me.rbSymptoms.ZControlId = 0
        Me.rbSymptoms.ZDatabaseValue = Nothing
        Me.rbSymptoms.ZFamily = 1
        Me.rbSymptoms.ZIsKey = False
        Me.rbSymptoms.ZSaveValue = Nothing
        Me.rbSymptoms.ZTableName = Nothing
        '
        'cmbToDt
        '
        Me.cmbToDt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToDt.Location = New System.Drawing.Point(528, 8)
        Me.cmbToDt.Name = "cmbToDt"
        Me.cmbToDt.Size = New System.Drawing.Size(168, 26)
        Me.cmbToDt.TabIndex = 15
        Me.cmbToDt.ZColumnName = Nothing
        Me.cmbToDt.ZComboBoxId = 0
        Me.cmbToDt.ZControlId = 0
        Me.cmbToDt.ZDataType = Nothing
        Me.cmbToDt.ZIsKey = False
        Me.cmbToDt.ZTableName = Nothing
        '
        'SwLabel11
        '
        Me.SwLabel11.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel11.Location = New System.Drawing.Point(496, 8)
        Me.SwLabel11.Name = "SwLabel11"
        Me.SwLabel11.Size = New System.Drawing.Size(32, 23)
        Me.SwLabel11.TabIndex = 14
        Me.SwLabel11.Text = "To:"
        Me.SwLabel11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel11.ZControlId = 0
        '
        'cmbFromDt
        '
        Me.cmbFromDt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromDt.Location = New System.Drawing.Point(320, 8)
        Me.cmbFromDt.Name = "cmbFromDt"
        Me.cmbFromDt.Size = New System.Drawing.Size(168, 26)
        Me.cmbFromDt.TabIndex = 13
        Me.cmbFromDt.ZColumnName = Nothing
        Me.cmbFromDt.ZComboBoxId = 0
        Me.cmbFromDt.ZControlId = 0
        Me.cmbFromDt.ZDataType = Nothing
        Me.cmbFromDt.ZIsKey = False
        Me.cmbFromDt.ZTableName = Nothing
        '
        'SwLabel12
        '
        Me.SwLabel12.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel12.Location = New System.Drawing.Point(272, 8)
        Me.SwLabel12.Name = "SwLabel12"
        Me.SwLabel12.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel12.TabIndex = 12
        Me.SwLabel12.Text = "From:"
        Me.SwLabel12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel12.ZControlId = 0
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.pnlMyNotes)
        Me.TabPage5.Controls.Add(Me.pnlNotes)
        Me.TabPage5.Location = New System.Drawing.Point(4, 27)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(842, 489)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Notes"
        '
        'pnlMyNotes
        '
        Me.pnlMyNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMyNotes.BackColor = System.Drawing.Color.Transparent
        Me.pnlMyNotes.Controls.Add(Me.SwPanel16)
        Me.pnlMyNotes.Controls.Add(Me.SwPanel19)
        Me.pnlMyNotes.Location = New System.Drawing.Point(400, 0)
        Me.pnlMyNotes.Name = "pnlMyNotes"
        Me.pnlMyNotes.Size = New System.Drawing.Size(440, 488)
        Me.pnlMyNotes.TabIndex = 8
        Me.pnlMyNotes.ZColumnName = ""
        Me.pnlMyNotes.ZPanelType = 1
        '
        'SwPanel16
        '
        Me.SwPanel16.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel16.Controls.Add(Me.rtbMyNotes)
        Me.SwPanel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel16.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel16.Name = "SwPanel16"
        Me.SwPanel16.Size = New System.Drawing.Size(440, 456)
        Me.SwPanel16.TabIndex = 1
        Me.SwPanel16.ZColumnName = ""
        Me.SwPanel16.ZPanelType = 1
        '
        'rtbMyNotes
        '
        Me.rtbMyNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbMyNotes.Location = New System.Drawing.Point(0, 0)
        Me.rtbMyNotes.Name = "rtbMyNotes"
        Me.rtbMyNotes.ReadOnly = True
        Me.rtbMyNotes.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbMyNotes.Size = New System.Drawing.Size(440, 456)
        Me.rtbMyNotes.TabIndex = 9
        Me.rtbMyNotes.Text = ""
        Me.rtbMyNotes.ZColumnName = Nothing
        Me.rtbMyNotes.ZControlId = 0
        Me.rtbMyNotes.ZIsKey = False
        Me.rtbMyNotes.ZTableName = Nothing
        '
        'SwPanel19
        '
        Me.SwPanel19.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel19.Controls.Add(Me.SwLabel13)
        Me.SwPanel19.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel19.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel19.Name = "SwPanel19"
        Me.SwPanel19.Size = New System.Drawing.Size(440, 32)
        Me.SwPanel19.TabIndex = 0
        Me.SwPanel19.ZColumnName = ""
        Me.SwPanel19.ZPanelType = 1
        '
        'SwLabel13
        '
        Me.SwLabel13.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel13.Location = New System.Drawing.Point(8, 8)
        Me.SwLabel13.Name = "SwLabel13"
        Me.SwLabel13.Size = New System.Drawing.Size(160, 23)
        Me.SwLabel13.TabIndex = 3
        Me.SwLabel13.Text = "My Notes"
        Me.SwLabel13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel13.ZControlId = 0
        '
        'pnlNotes
        '
        Me.pnlNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlNotes.BackColor = System.Drawing.Color.Transparent
        Me.pnlNotes.Controls.Add(Me.SwPanel3)
        Me.pnlNotes.Controls.Add(Me.SwPanel4)
        Me.pnlNotes.Location = New System.Drawing.Point(0, 0)
        Me.pnlNotes.Name = "pnlNotes"
        Me.pnlNotes.Size = New System.Drawing.Size(400, 488)
        Me.pnlNotes.TabIndex = 7
        Me.pnlNotes.ZColumnName = ""
        Me.pnlNotes.ZPanelType = 1
        '
        'SwPanel3
        '
        Me.SwPanel3.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel3.Controls.Add(Me.rtbNotes)
        Me.SwPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SwPanel3.Location = New System.Drawing.Point(0, 32)
        Me.SwPanel3.Name = "SwPanel3"
        Me.SwPanel3.Size = New System.Drawing.Size(400, 456)
        Me.SwPanel3.TabIndex = 1
        Me.SwPanel3.ZColumnName = ""
        Me.SwPanel3.ZPanelType = 1
        '
        'rtbNotes
        '
        Me.rtbNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotes.Location = New System.Drawing.Point(0, 0)
        Me.rtbNotes.Name = "rtbNotes"
        Me.rtbNotes.ReadOnly = True
        Me.rtbNotes.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbNotes.Size = New System.Drawing.Size(400, 456)
        Me.rtbNotes.TabIndex = 9
        Me.rtbNotes.Text = ""
        Me.rtbNotes.ZColumnName = Nothing
        Me.rtbNotes.ZControlId = 0
        Me.rtbNotes.ZIsKey = False
        Me.rtbNotes.ZTableName = Nothing
        '
        'SwPanel4
        '
        Me.SwPanel4.BackColor = System.Drawing.Color.Transparent
        Me.SwPanel4.Controls.Add(Me.SwLabel1)
        Me.SwPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.SwPanel4.Location = New System.Drawing.Point(0, 0)
        Me.SwPanel4.Name = "SwPanel4"
        Me.SwPanel4.Size = New System.Drawing.Size(400, 32)
        Me.SwPanel4.TabIndex = 0
        Me.SwPanel4.ZColumnName = ""
        Me.SwPanel4.ZPanelType = 1
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLabel1.Location = New System.Drawing.Point(8, 8)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(160, 23)
        Me.SwLabel1.TabIndex = 3
        Me.SwLabel1.Text = "Notes"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'btnExam
        '
        Me.btnExam.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExam.Image = CType(resources.GetObject("btnExam.Image"), System.Drawing.Image)
        Me.btnExam.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnExam.Location = New System.Drawing.Point(8, 88)
        Me.btnExam.Name = "btnExam"
        Me.btnExam.Size = New System.Drawing.Size(64, 72)
        Me.btnExam.TabIndex = 3
        Me.btnExam.Text = "Exam"
        Me.btnExam.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnExam.ZControlId = 0
        '
        'pbVisitDates
        '
        Me.pbVisitDates.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbVisitDates.Location = New System.Drawing.Point(8, 168)
        Me.pbVisitDates.Name = "pbVisitDates"
        Me.pbVisitDates.Size = New System.Drawing.Size(64, 64)
        Me.pbVisitDates.TabIndex = 4
        Me.pbVisitDates.Text = "Visit Dates"
        Me.pbVisitDates.ZControlId = 0
        '
        'pbSoapToday
        '
        Me.pbSoapToday.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbSoapToday.Location = New System.Drawing.Point(8, 264)
        Me.pbSoapToday.Name = "pbSoapToday"
        Me.pbSoapToday.Size = New System.Drawing.Size(64, 64)
        Me.pbSoapToday.TabIndex = 5
        Me.pbSoapToday.Text = "SOAP Today"
        Me.pbSoapToday.ZControlId = 0
        '
        'pbExamToday
        '
        Me.pbExamToday.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbExamToday.Location = New System.Drawing.Point(8, 336)
        Me.pbExamToday.Name = "pbExamToday"
        Me.pbExamToday.Size = New System.Drawing.Size(64, 64)
        Me.pbExamToday.TabIndex = 6
        Me.pbExamToday.Text = "Exam Today"
        Me.pbExamToday.ZControlId = 0
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 100
        Me.ToolTip1.AutoPopDelay = 30000
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.ReshowDelay = 20
        '
        'btnScrollDown
        '
        Me.btnScrollDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnScrollDown.Image = CType(resources.GetObject("btnScrollDown.Image"), System.Drawing.Image)
        Me.btnScrollDown.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnScrollDown.Location = New System.Drawing.Point(8, 496)
        Me.btnScrollDown.Name = "btnScrollDown"
        Me.btnScrollDown.Size = New System.Drawing.Size(64, 64)
        Me.btnScrollDown.TabIndex = 9
        Me.btnScrollDown.Text = "Scroll Down"
        Me.btnScrollDown.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.btnScrollDown, "Scroll down in the list")
        Me.btnScrollDown.Visible = False
        Me.btnScrollDown.ZControlId = 0
        '
        'btnScrollUp
        '
        Me.btnScrollUp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnScrollUp.Image = CType(resources.GetObject("btnScrollUp.Image"), System.Drawing.Image)
        Me.btnScrollUp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnScrollUp.Location = New System.Drawing.Point(8, 416)
        Me.btnScrollUp.Name = "btnScrollUp"
        Me.btnScrollUp.Size = New System.Drawing.Size(64, 64)
        Me.btnScrollUp.TabIndex = 8
        Me.btnScrollUp.Text = "Scroll Up"
        Me.btnScrollUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.btnScrollUp, "Scroll up in the list")
        Me.btnScrollUp.Visible = False
        Me.btnScrollUp.ZControlId = 0
        '
        'cmbCases
        '
        Me.cmbCases.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCases.Location = New System.Drawing.Point(528, 0)
        Me.cmbCases.Name = "cmbCases"
        Me.cmbCases.Size = New System.Drawing.Size(400, 26)
        Me.cmbCases.TabIndex = 9
        Me.cmbCases.ZColumnName = "case_type_id"
        Me.cmbCases.ZComboBoxId = 4
        Me.cmbCases.ZControlId = 0
        Me.cmbCases.ZDataType = "Number"
        Me.cmbCases.ZIsKey = False
        Me.cmbCases.ZTableName = Nothing
        '
        'lblCases
        '
        Me.lblCases.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCases.BackColor = System.Drawing.SystemColors.Control
        Me.lblCases.Location = New System.Drawing.Point(472, 0)
        Me.lblCases.Name = "lblCases"
        Me.lblCases.Size = New System.Drawing.Size(56, 23)
        Me.lblCases.TabIndex = 10
        Me.lblCases.Text = "Cases:"
        Me.lblCases.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbFutureAppointments
        '
        Me.pbFutureAppointments.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbFutureAppointments.Location = New System.Drawing.Point(8, 88)
        Me.pbFutureAppointments.Name = "pbFutureAppointments"
        Me.pbFutureAppointments.Size = New System.Drawing.Size(64, 64)
        Me.pbFutureAppointments.TabIndex = 7
        Me.pbFutureAppointments.Text = "Future Appt's"
        Me.pbFutureAppointments.Visible = False
        Me.pbFutureAppointments.ZControlId = 0
        '
        'Summary
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(930, 520)
        Me.Controls.Add(Me.lblCases)
        Me.Controls.Add(Me.cmbCases)
        Me.Controls.Add(Me.SwTabControl1)
        Me.Controls.Add(Me.txtPatientId)
        Me.Controls.Add(Me.txtCaseId)
        Me.Controls.Add(Me.cmbCaseType)
        Me.Name = "Summary"
        Me.Text = "Patient Travel Card"
        Me.ZScreenId = 204
        Me.ZTableName = "cases"
        Me.Controls.SetChildIndex(Me.cmbCaseType, 0)
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.txtCaseId, 0)
        Me.Controls.SetChildIndex(Me.txtPatientId, 0)
        Me.Controls.SetChildIndex(Me.SwTabControl1, 0)
        Me.Controls.SetChildIndex(Me.cmbCases, 0)
        Me.Controls.SetChildIndex(Me.lblCases, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPicture.ResumeLayout(False)
        Me.pnlPicture.PerformLayout()
        Me.SwPanel7.ResumeLayout(False)
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ipMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTreatments.ResumeLayout(False)
        Me.pnlTreatments.PerformLayout()
        Me.SwPanel8.ResumeLayout(False)
        CType(Me.fgTreatments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SwPanel2.ResumeLayout(False)
        Me.pnlChiefComplaint.ResumeLayout(False)
        Me.pnlChiefComplaint.PerformLayout()
        CType(Me.fgComplaints, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlComplaintsHeader.ResumeLayout(False)
        Me.pnlMisc.ResumeLayout(False)
        Me.SwPanel6.ResumeLayout(False)
        Me.SwPanel6.PerformLayout()
        Me.SwPanel5.ResumeLayout(False)
        Me.pnlContraInd.ResumeLayout(False)
        Me.pnlContraInd.PerformLayout()
        Me.pnlContraIndTitle.ResumeLayout(False)
        Me.SwTabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.pnlSubluxations.ResumeLayout(False)
        CType(Me.fgSubluxation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSubluxationTitle.ResumeLayout(False)
        Me.pnlImages.ResumeLayout(False)
        CType(Me.fgImages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.pnlOther.ResumeLayout(False)
        Me.SwPanel17.ResumeLayout(False)
        Me.SwPanel17.PerformLayout()
        Me.SwPanel18.ResumeLayout(False)
        Me.pnlXray.ResumeLayout(False)
        Me.SwPanel12.ResumeLayout(False)
        Me.SwPanel12.PerformLayout()
        Me.SwPanel15.ResumeLayout(False)
        Me.pnlManagementPlan.ResumeLayout(False)
        Me.SwPanel13.ResumeLayout(False)
        Me.SwPanel13.PerformLayout()
        Me.SwPanel14.ResumeLayout(False)
        Me.pnlContraindications.ResumeLayout(False)
        Me.SwPanel11.ResumeLayout(False)
        Me.SwPanel11.PerformLayout()
        Me.SwPanel10.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        CType(Me.fgMod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgGraphComplaintAreas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.pnlMyNotes.ResumeLayout(False)
        Me.SwPanel16.ResumeLayout(False)
        Me.SwPanel19.ResumeLayout(False)
        Me.pnlNotes.ResumeLayout(False)
        Me.SwPanel3.ResumeLayout(False)
        Me.SwPanel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
