Imports C1.Win.C1FlexGrid
Imports melralin.solutions.chirowrite.patient

''' <summary>The alerts the start launches, Visit Dates, Future Appt's and the complaint rows.</summary>
Public Class AlertsTests
    Inherits TestBase

    ''' <summary>
    ''' Opens the summary and launches the alerts. Then it returns each open AlertViewer's title
    ''' with its first seven characters cut off, so the assertions compare bare alert names. A
    ''' viewer title shorter than seven characters would make Substring throw.
    ''' </summary>
    Private Function LaunchedAlerts() As String()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub() frm.LaunchAlerts())
        Return Ui(Function() OpenForms(Of AlertViewer).Select(Function(v) v.Text.Substring(7)).ToArray)
    End Function

    <Fact>
    Public Sub LaunchAlertsOpensAViewerForEachAlertThatHoldsToday()
        ' Assert.Equal compares the ordered list. The test therefore fails on a missing alert, an
        ' extra alert, or a viewer found in a different order.
        Assert.Equal({"Insurance card", "Hearing", "Lien agreement", "Massage package",
                      "Police report", "PI documentation", "Progress report", "Questionnaires", "Re-exam", "Records request", "Shoulder ROM",
                      "Attorney", "Claim number"}, LaunchedAlerts())
        Dim viewers = OpenForms(Of AlertViewer)
        ' viewers(1) and viewers(12) index the same order as the list above, that is the second
        ' ("Hearing") and the thirteenth ("Claim number") viewers.
        Assert.Equal("Patient is hard of hearing in the left ear; speak on the right side.", viewers(1).txtAlert.Text)
        Assert.Equal("Auto insurance claim 77-4410-2; adjuster Dana Price, 555-555-0166.", viewers(12).txtAlert.Text)
    End Sub

    <Fact>
    Public Sub InactiveCaseAlertsOfNegativeTypeAreNotLaunched()
        ' The status is changed in the database before LaunchedAlerts opens a fresh summary, so
        ' the form reads the inactive row when it builds its alerts.
        Scalar("update case_alerts set status = 'InActive' where alert_id = 9")
        Assert.DoesNotContain("Claim number", LaunchedAlerts())
    End Sub

    <Fact>
    Public Sub EveryNVisitsAlertsFollowTheCaseVisitCount()
        ' Eight visits: every 4th shows; every 3rd and visit numbers 3, 6, 10 do not.
        Scalar("insert into visits (visit_id, patient_id, case_id, visit_date, visit_type_id, row_version) values (20, 1, 1, current_date - 3, 2, 1), (21, 1, 1, current_date - 1, 2, 1)")
        ' The launch comes after the insert, so the case's visit count includes both new visits.
        ' Eight is a multiple of 4 but not of 3, and that decides all three assertions.
        Dim shown = LaunchedAlerts()
        Assert.Contains("Every 4th visit", shown)
        Assert.DoesNotContain("Progress report", shown)
        Assert.DoesNotContain("Questionnaires", shown)
    End Sub

    <Fact>
    Public Sub VisitDatesShowsTheCaseVisitsOnACalendar()
        Dim frm = OpenSummary(1, 1, 6)
        ' Field reaches the form's private button by name, and PerformClick runs its handler as a
        ' real click would.
        Ui(Sub() Field(Of Button)(frm, "pbVisitDates").PerformClick())
        ' Single fails the test if the click opened no calendar, or more than one.
        Dim cal = OpenForms(Of PatientCalendar).Single.calVisits
        ' The bolded dates are compared in order, oldest first. The offsets are the case's six
        ' visit days counted back from today.
        Assert.Equal({-85, -70, -55, -40, -20, -6}.Select(Function(d) Today.AddDays(d)), Ui(Function() cal.BoldedDates))
        ' The selection lands on the latest visit, six days back.
        Assert.Equal(Today.AddDays(-6), Ui(Function() cal.SelectionStart))
        Dim first As Date = Today.AddDays(-85)
        ' The first month on show is the month of the earliest visit, starting on its 1st. If the
        ' visit 85 days back fell on the 19th of a month, the range would start on the 1st of that
        ' month.
        Assert.Equal(New Date(first.Year, first.Month, 1), Ui(Function() cal.GetDisplayRange(True).Start))
    End Sub

    <Fact>
    Public Sub FutureAppointmentsShowsTheLatestCheckInsNextVisits()
        ' The global is set before the form opens. The test later expects the Future Appointments
        ' button to be visible.
        swglobals.gPMPVersion = True
        Dim frm = OpenSummary(1, 1, 6)
        Dim button = Field(Of Button)(frm, "pbFutureAppointments")
        Dim texts As New List(Of String)
        For i As Integer = 1 To 2
            ' The handler is registered again on each pass, before the click. It stores the box's
            ' private msgbox_text and answers OK, so the click does not wait on the modal box.
            OnDialog(Function(f)
                         texts.Add(Field(Of String)(f, "msgbox_text"))
                         Return ClickButton(f, "OK")
                     End Function)
            Ui(Sub() button.PerformClick())
            ' A check-in row for patient 1 is added only between the two clicks. The second click
            ' then reports that there are no future appointments.
            If i = 1 Then Scalar("insert into checked_in (checked_in_id, patient_id) values (4, 1)")
        Next
        Assert.True(Ui(Function() button.Visible))
        ' The first message lists each appointment as short date, tab and visit type, with
        ' appointments separated by CrLf.
        Assert.Equal(Today.AddDays(3).ToShortDateString & vbTab & "Follow-up adjustment" & vbCrLf & Today.AddDays(10).ToShortDateString & vbTab & "Follow-up adjustment", texts(0))
        Assert.StartsWith("No future appointments", texts(1))
    End Sub

    <Fact>
    Public Sub ClickingAComplaintRowTogglesItsHeight()
        Dim grid = Field(Of C1FlexGrid)(OpenSummary(1, 1, 6), "fgComplaints")
        Dim heights As New List(Of Integer)
        For i As Integer = 1 To 2
            Ui(Sub()
                   grid.Row = 1
                   ' Makes row 1 current and calls the private click handler directly. The row's
                   ' height is recorded after each call, so two calls capture both toggle states.
                   CallPrivate(grid.FindForm, "fgComplaints_Click", grid, EventArgs.Empty)
                   heights.Add(grid.Rows(1).Height)
               End Sub)
        Next
        ' The first click grows the row past 60 pixels, and the second click puts it back at
        ' exactly 60.
        Assert.True(heights(0) > 60)
        Assert.Equal(60, heights(1))
    End Sub

End Class
