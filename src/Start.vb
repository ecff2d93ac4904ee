Imports System.Configuration
Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

''' <summary>
''' The start: Summary.exe patientId caseId visitId [OpenNote yyyy-mm-dd]. A visitId of -4 means
''' the screen was opened from the scheduler.
''' </summary>
Public Module Start

    Public Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Dim main As Form = OpenProgram(CInt(args(0)), CInt(args(1)))
        Dim frm As New Summary(CInt(args(0)), CInt(args(1)), CInt(args(2)))
        If args.Length >= 4 AndAlso args(3) = "OpenNote" Then
            frm.MyAction = "OpenNote"
            frm.GoToDate = Date.ParseExact(args(4), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        main.Show()
        frm.MdiParent = main
        frm.Show()
        frm.LaunchAlerts()
        frm.PerformActions()
        Application.Run(main)
    End Sub

    ''' <summary>
    ''' Opens the connections, loads the settings, the patient and the case-type pictures, and
    ''' makes the main window the screens open in.
    ''' </summary>
    Public Function OpenProgram(ByVal patientId As Integer, ByVal caseId As Integer) As Form
        Dim cs As String = ConfigurationManager.ConnectionStrings("clinic").ConnectionString
        gDBConnection1 = New SqlConnection(cs)
        gDBConnection2 = New SqlConnection(cs)
        gDBConnection3 = New SqlConnection(cs)
        gDBConnection1.Open()
        gDBConnection2.Open()
        gDBConnection3.Open()
        swglobals.LoadSettings(ConfigurationManager.AppSettings)
        swglobals.LoadCurrentPatient(patientId)
        gnCurrentCaseId = caseId
        ' The case's assigned provider, whom gMakeAssignedProviderTreatingProvider makes treating provider.
        Dim cmd As New SqlCommand("select provider_id from cases where case_id = @case_id", gDBConnection1)
        cmd.Parameters.AddWithValue("@case_id", caseId)
        gnCurrentProviderId = swglobals.intNullToEmpty(cmd.ExecuteScalar())
        swglobals.LoadCaseImages()
        gMdiWindowHandle = New Form With {.IsMdiContainer = True, .Text = "Clinic", .StartPosition = FormStartPosition.Manual, .Bounds = Screen.PrimaryScreen.WorkingArea}
        Return gMdiWindowHandle
    End Function

End Module
