' Declares the fields of Summary, a partial form class deriving from swfrmStandard; Partial lets
' its methods and layout code sit in other parts that compile into this one class. Private Dim
' fields hold integer ids, sizes, Boolean flags, untyped lists, text values and one SqlDataReader.
' A few Public fields are the only members here that code outside the assembly can set or read.
' The Friend WithEvents fields reference grids, a chart, an ink picture, rich text boxes and sw
' controls, so handlers in the class can attach to them with Handles clauses.
Imports Melralin.Solutions.swWindowControls
Imports System.Data.SqlClient


Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Inside a class, Dim declares a Private field, so everything declared with Dim is reachable
    ''' only from code in Summary's own parts.
    ''' </summary>
    Dim fgColumnsHidden As Boolean
    Dim SQL As String
    ''' <summary>
    ''' One reader field is shared by all members; while a SqlDataReader is open its SqlConnection
    ''' is busy serving it, so a reader left open here blocks other commands on that connection.
    ''' </summary>
    Dim dr As SqlDataReader
    ''' <summary>
    ''' Integer fields start at 0 in each new instance, so code that reads an id before it is
    ''' assigned sees 0 rather than an error.
    ''' </summary>
    Dim PatientId As Integer
    Dim VisitId As Integer
    Dim CurrentVisitId As Integer   'When loading from the cover screens the visit is the current visit
    '(when loading from the scheduler it's the visit being viewed in the summaries)
    Dim CaseId As Integer
    Dim CaseProviderId As Integer
    ''' <summary>
    ''' Date is a value type, so VisitDt is never Nothing; before assignment it holds Date's default
    ''' value.
    ''' </summary>
    Dim VisitDt As Date
    Dim WfId As Integer
    Dim _mdiHeight As Integer
    Dim _mdiWidth As Integer
    Dim _Height As Integer
    Dim _Width As Integer
    Dim _PanelHeight As Integer
    Dim _PanelWidth As Integer
    ''' <summary>
    ''' These Boolean flags start False for every new Summary instance and change only when code in
    ''' the class assigns them.
    ''' </summary>
    Dim _loadedVisitHistory As Boolean
    Dim _loadedTrends As Boolean
    Dim _loadedNotes As Boolean
    Dim _loadedSummary2Dates As Boolean
    Dim ComplaintsAvailable As Boolean
    Dim _rtf As swWindowControls.RTFCell
    Dim OrigHeight As Integer
    Dim OrigComplaintPoint As Point
    Dim _row As C1.Win.C1FlexGrid.Row
    Dim _col As C1.Win.C1FlexGrid.Column 'That was clicked on in the flex grid
    ''' <summary>
    ''' ArrayList fields are Nothing until assigned a New list, so calling Count or Add on one
    ''' before then throws NullReferenceException.
    ''' </summary>
    Dim GraphComplaintAreas As ArrayList
    Dim VisitDates As ArrayList
    Dim GraphVisitDates As ArrayList
    Dim VisitIds As ArrayList
    Dim hole_value As Single
    Dim GraphCount As Integer
    Dim bLoading As Boolean
    ''' <summary>
    ''' Elements of a non-generic ArrayList are typed as Object, so values read from these lists
    ''' must be converted back to their real type before use.
    ''' </summary>
    Dim _CaseId As ArrayList
    Dim _CaseProviderId As ArrayList
    Dim _CaseCount As ArrayList
    Public bContraIndicationExists As Boolean    'Need to remember if there is anything in the treatment plan flex grid
    Dim ActivatedCount As Integer
    Dim DefaultExamWfId As Integer
    Dim DefaultSOAPWfId As Integer
    Dim ExternalId As String
    ''' <summary>
    ''' Public fields, unlike the Dim fields, can be set by the code that creates the form before it
    ''' is shown.
    ''' </summary>
    Public MyAction As String
    Public DiagnosisComments As String
    ''' <summary>
    ''' An unset GoToDate holds Date's default value, which callers cannot tell apart from a
    ''' deliberately chosen date with that value.
    ''' </summary>
    Public GoToDate As Date
    Public CalledFrom As Integer
    ''' <summary>
    ''' Assigning a new control to a WithEvents field detaches the Handles-bound handlers from the
    ''' old object and attaches them to the new one.
    ''' </summary>
    Friend WithEvents cbIncludePlan As swWindowControls.swCheckBox
    Friend WithEvents cbIncludeAssessment As swWindowControls.swCheckBox
    Friend WithEvents cbIncludeObjective As swWindowControls.swCheckBox
    Friend WithEvents cbHistorySmallFont As swWindowControls.swCheckBox
    Public _VisitTypeId As Integer
    ''' <summary>
    ''' Font objects wrap a GDI+ resource and implement IDisposable.
    ''' </summary>
    Dim fgHistoryFont As Font
    Dim SOAPBinds As ArrayList
    Friend WithEvents SwPrint As swWindowControls.swButton
    Friend WithEvents fgMod As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents printStyle As swWindowControls.swComboBox
    Dim SOAPDescription As ArrayList
    Dim chiropractor As String
    Dim address As String
    Dim phone As String
    Dim pName As String
    ''' <summary>
    ''' SolidBrush, like the Font and Image fields nearby, implements IDisposable and holds
    ''' unmanaged graphics memory until disposed.
    ''' </summary>
    Dim _bdrBrush As SolidBrush 'Setups what the border drawing object looks like
    Dim _bdrOutside As Int32    'Width of the gray portion of the border
    Dim _bdrInside As Int32     'Width of the inner black portion of the border
    Dim _bdrMargins As System.Drawing.Printing.Margins   'Margins of the image cell border being drawn
    Dim OrigInkBmp As Image
    Dim _Complaints As ArrayList
    Dim loadedFromScheduler As Boolean

    ''' <summary>
    ''' Components added to this IContainer are disposed together when the container itself is
    ''' disposed.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' From here on, every field is a Friend WithEvents control reference, visible anywhere in the
    ''' assembly.
    ''' </summary>
    Friend WithEvents pnlPicture As swWindowControls.swPanel
    Friend WithEvents pnlTreatments As swWindowControls.swPanel
    Friend WithEvents pnlChiefComplaint As swWindowControls.swPanel
    Friend WithEvents pnlMisc As swWindowControls.swPanel
    Friend WithEvents txtCaseId As swWindowControls.swTextBox
    Friend WithEvents txtPatientId As swWindowControls.swTextBox
    Friend WithEvents SwPanel2 As swWindowControls.swPanel
    Friend WithEvents SwLabel2 As swWindowControls.swLabel
    Friend WithEvents SwLabel3 As swWindowControls.swLabel
    Friend WithEvents SwPanel5 As swWindowControls.swPanel
    Friend WithEvents SwLabel4 As swWindowControls.swLabel
    Friend WithEvents SwPanel6 As swWindowControls.swPanel
    ''' <summary>
    ''' Visual Basic names are case-insensitive, so the lower-case melralin.solutions qualifier
    ''' resolves to the same namespace as Melralin.Solutions.
    ''' </summary>
    Friend WithEvents ipMain As melralin.solutions.inkcontrols.swInkPicture
    Friend WithEvents picMain As System.Windows.Forms.PictureBox
    Friend WithEvents fgTreatments As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SwPanel7 As swWindowControls.swPanel
    Friend WithEvents pbExpandContract As swWindowControls.swButton
    Friend WithEvents SwPanel8 As swWindowControls.swPanel
    Friend WithEvents SwLabel5 As swWindowControls.swLabel
    Friend WithEvents txtTolerated As swWindowControls.swTextBox
    Friend WithEvents txtDiagnosis As swWindowControls.swTextBox
    Friend WithEvents cmbCaseType As swWindowControls.swComboBox
    ''' <summary>
    ''' The tab control's pages are the separate fields TabPage1 through TabPage5.
    ''' </summary>
    Friend WithEvents SwTabControl1 As swWindowControls.swTabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents SwLabel6 As swWindowControls.swLabel
    Friend WithEvents SwPanel10 As swWindowControls.swPanel
    Friend WithEvents SwPanel11 As swWindowControls.swPanel
    Friend WithEvents SwPanel13 As swWindowControls.swPanel
    Friend WithEvents txtManagementPlan As swWindowControls.swTextBox
    Friend WithEvents SwPanel14 As swWindowControls.swPanel
    Friend WithEvents SwLabel7 As swWindowControls.swLabel
    Friend WithEvents pnlManagementPlan As swWindowControls.swPanel
    Friend WithEvents pnlContraindications As swWindowControls.swPanel
    Friend WithEvents SwPanel12 As swWindowControls.swPanel
    Friend WithEvents SwPanel15 As swWindowControls.swPanel
    Friend WithEvents pnlOther As swWindowControls.swPanel
    Friend WithEvents SwPanel17 As swWindowControls.swPanel
    Friend WithEvents SwPanel18 As swWindowControls.swPanel
    Friend WithEvents SwLabel8 As swWindowControls.swLabel
    Friend WithEvents lblXray As swWindowControls.swLabel
    Friend WithEvents pnlXray As swWindowControls.swPanel
    Friend WithEvents txtXRayDesc As swWindowControls.swTextBox
    Friend WithEvents txtAccidentDescription As swWindowControls.swTextBox
    ''' <summary>
    ''' swButtonGeneric and swButton are distinct types, so a handler written for one button field
    ''' cannot be pointed at the other kind without checking that both raise the same events.
    ''' </summary>
    Friend WithEvents btnExam As swWindowControls.swButtonGeneric
    Friend WithEvents txtContraindications As swWindowControls.swTextBox
    Friend WithEvents txtMedicalHistory As swWindowControls.swTextBox
    Friend WithEvents pbVisitDates As swWindowControls.swButtonGeneric
    Friend WithEvents rtbPlan As swWindowControls.swRichTextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents SwLabel9 As swWindowControls.swLabel
    Friend WithEvents SwLabel10 As swWindowControls.swLabel
    Friend WithEvents dtpToDt As swWindowControls.swDateTimePicker
    Friend WithEvents dtpFromDt As swWindowControls.swDateTimePicker
    Friend WithEvents cbShowAll As swWindowControls.swCheckBox
    Friend WithEvents fgHistory As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pbRefresh As swWindowControls.swButton
    Friend WithEvents fgComplaints As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents txtChiefComplaints As swWindowControls.swTextBox
    Friend WithEvents pbSoapToday As swWindowControls.swButtonGeneric
    Friend WithEvents pbExamToday As swWindowControls.swButtonGeneric
    Friend WithEvents pnlContraInd As swWindowControls.swPanel
    Friend WithEvents pnlContraIndTitle As swWindowControls.swPanel
    Friend WithEvents pnlImages As swWindowControls.swPanel
    Friend WithEvents fgImages As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' The combo boxes cmbToDt and cmbFromDt are separate controls from the date pickers dtpToDt
    ''' and dtpFromDt, with no link between them declared here.
    ''' </summary>
    Friend WithEvents cmbToDt As swWindowControls.swComboBox
    Friend WithEvents SwLabel11 As swWindowControls.swLabel
    Friend WithEvents cmbFromDt As swWindowControls.swComboBox
    Friend WithEvents SwLabel12 As swWindowControls.swLabel
    Friend WithEvents rbPain As swWindowControls.swRadioButton
    Friend WithEvents rbSymptoms As swWindowControls.swRadioButton
    Friend WithEvents fgGraphComplaintAreas As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' C1Chart comes from the C1.Win.C1Chart namespace, apart from the C1FlexGrid grids used
    ''' elsewhere in the form.
    ''' </summary>
    Friend WithEvents C1Chart1 As C1.Win.C1Chart.C1Chart
    Friend WithEvents pbGraph As System.Windows.Forms.Button
    Friend WithEvents pbGraphPrint As System.Windows.Forms.Button
    Friend WithEvents cmbCases As swWindowControls.swComboBox
    Friend WithEvents lblCases As System.Windows.Forms.Label
    Friend WithEvents txtVisitsAllowed As swWindowControls.swTextBox
    ''' <summary>
    ''' Despite the txt prefix, txtVisitCount and txtOverVisitsAllowed are swLabel controls, not
    ''' text boxes, so they display text but take no typed input.
    ''' </summary>
    Friend WithEvents txtVisitCount As swWindowControls.swLabel
    Friend WithEvents txtOverVisitsAllowed As swWindowControls.swLabel
    Friend WithEvents pnlComplaintsHeader As swWindowControls.swPanel
    Friend WithEvents lblChiefcomplaints As swWindowControls.swLabel
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents SwPanel3 As swWindowControls.swPanel
    Friend WithEvents SwPanel4 As swWindowControls.swPanel
    Friend WithEvents SwLabel1 As swWindowControls.swLabel
    Friend WithEvents SwPanel16 As swWindowControls.swPanel
    Friend WithEvents SwPanel19 As swWindowControls.swPanel
    Friend WithEvents SwLabel13 As swWindowControls.swLabel
    Friend WithEvents rtbNotes As swWindowControls.swRichTextBox
    Friend WithEvents rtbMyNotes As swWindowControls.swRichTextBox
    Friend WithEvents pnlNotes As swWindowControls.swPanel
    Friend WithEvents pnlMyNotes As swWindowControls.swPanel
    ''' <summary>
    ''' These four fields use the plain Windows Forms Label instead of swLabel, so styling applied
    ''' only to sw controls does not reach them.
    ''' </summary>
    Friend WithEvents lblLastExam As System.Windows.Forms.Label
    Friend WithEvents lblLastVisit As System.Windows.Forms.Label
    Friend WithEvents lblVisitsSince As System.Windows.Forms.Label
    Friend WithEvents lblVisitsSincelbl As System.Windows.Forms.Label
    Friend WithEvents txtMyNotes As swWindowControls.swTextBox
    Friend WithEvents lblXrayDate As swWindowControls.swLabel
    Friend WithEvents lblPlanDate As swWindowControls.swLabel
    Friend WithEvents pbFutureAppointments As swWindowControls.swButtonGeneric
    Friend WithEvents btnScrollDown As swWindowControls.swButtonGeneric
    Friend WithEvents btnScrollUp As swWindowControls.swButtonGeneric
    Friend WithEvents pnlSubluxations As swWindowControls.swPanel
    Friend WithEvents fgSubluxation As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SwLabel15 As swWindowControls.swLabel
    Friend WithEvents lblSubluxations As swWindowControls.swLabel
    ''' <summary>
    ''' pnlSubluxationTitle is the last control field; the class part ends without methods.
    ''' </summary>
    Friend WithEvents pnlSubluxationTitle As swWindowControls.swPanel
End Class
