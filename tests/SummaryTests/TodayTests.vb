Imports melralin.solutions.summary
Imports melralin.solutions.chirowrite.patient
Imports melralin.solutions.WorxFlow

''' <summary>SOAP Today, Exam Today, the Exam button and the start's OpenNote (visit 14 is the first new key).</summary>
Public Class TodayTests
    Inherits TestBase

    Private Shared Sub Click(ByVal frm As Form, ByVal button As String)
        ' The button is looked up by field name, ignoring case, and clicked on the UI thread, so
        ' its handler runs as a user's click would.
        Ui(Sub() Field(Of Button)(frm, button).PerformClick())
    End Sub

    Private Shared Function Visit(ByVal id As Integer) As String
        ' Gives one line per visit: patient, case, ISO date, type and from_kiosk. coalesce turns a
        ' NULL from_kiosk into "-", because in PostgreSQL a NULL makes the whole || chain NULL. So
        ' "... 2 -" means NULL, while "... 2 " ends with empty text.
        Return CStr(Scalar("select patient_id || ' ' || case_id || ' ' || to_char(visit_date, 'YYYY-MM-DD') || ' ' || visit_type_id || ' ' || coalesce(from_kiosk, '-') from visits where visit_id = " & id))
    End Function

    Private Shared Sub AssertWorkflow(ByVal wfId As Integer, ByVal label As String)
        ' Single fails unless exactly one WorxFlow window is open, so a test that opens a second
        ' one must close the first.
        Dim wf As WorxFlow = OpenForms(Of WorxFlow)().Single()
        Assert.Equal(wfId, wf.WfId)
        Assert.Equal(label, wf.lblVisit.Text)
    End Sub

    ''' <summary>
    ''' Uses the same yyyy-MM-dd form as to_char in Visit. It is computed once, when the class is
    ''' first used.
    ''' </summary>
    Private Shared ReadOnly Day As String = Today.ToString("yyyy-MM-dd")

    <Fact>
    Public Sub SoapTodayGivesACaseWithoutVisitsANewVisit()
        ' Case 6 has no visits, so SOAP Today inserts a Daily SOAP visit (type 2) with a NULL
        ' from_kiosk. It writes one audit row, links appointment 8 to the visit and opens workflow
        ' 2.
        Click(OpenSummary(4, 6, 0), "pbSoapToday")
        Assert.Equal("4 6 " & Day & " 2 -", Visit(14))
        Assert.Equal("201 14 Create Visit - SUMM New C", Scalar("select audit_type || ' ' || key_id || ' ' || description || ' ' || action from audit"))
        Assert.Equal(14, Scalar("select visit_id from appointments where appointment_id = 8"))
        AssertWorkflow(2, "Visit 14: " & Today.ToShortDateString & " Daily SOAP")
    End Sub

    <Fact>
    Public Sub SoapTodayCopiesTheLatestVisitWithItsFindings()
        Click(OpenSummary(1, 1, 6), "pbSoapToday")
        Assert.Equal("1 1 " & Day & " 2 ", Visit(14))
        For Each table In {"visits2", "soap", "soap2", "patient_complaints", "phys_exam_daily_treatments", "phys_exam_subluxation", "phys_exam_fixation", "phys_exam_custom", "phys_exam_daily_treatments_detail"}
            ' Every findings table has as many rows for the new visit 14 as for visit 6, the
            ' latest visit. Unlike a new visit, the copy has an empty from_kiosk rather than NULL.
            Assert.Equal(Scalar("select count(*) from " & table & " where visit_id = 6"), Scalar("select count(*) from " & table & " where visit_id = 14"))
        Next
        Assert.Equal("1 1 1,1 1 2,1 1 3,1 1 4", Scalar("select string_agg(patient_id || ' ' || case_id || ' ' || complaint_id, ',' order by complaint_id) from patient_complaints where visit_id = 14"))
        ' The self-join finds no daily_id shared between the two visits, so the copied detail rows
        ' get new keys.
        Assert.Equal(0L, Scalar("select count(*) from phys_exam_daily_treatments_detail a, phys_exam_daily_treatments_detail b where a.visit_id = 6 and b.visit_id = 14 and a.daily_id = b.daily_id"))
        Assert.Equal("Create Visit - SUMM Copy", Scalar("select description from audit where key_id = 14"))
        Assert.Empty(OpenForms(Of PriorVisits)())
        AssertWorkflow(2, "Visit 14: " & Today.ToShortDateString & " Daily SOAP")
    End Sub

    <Fact>
    Public Sub KioskVisitTodayIsReusedWithItsTypeRewritten()
        ' A visit for today marked 'Y' from the kiosk already exists. Exam Today reuses it,
        ' rewrites its type from 1 to 4 and clears the kiosk mark, so patient 4 still has one
        ' visit.
        Scalar("insert into visits (visit_id, patient_id, case_id, visit_date, visit_type_id, from_kiosk) values (50, 4, 6, current_date, 1, 'Y')")
        Click(OpenSummary(4, 6, 0), "pbExamToday")
        Assert.Equal("4 6 " & Day & " 4 ", Visit(50))
        Assert.Equal(1L, Scalar("select count(*) from visits where patient_id = 4"))
        Assert.Equal(50, Scalar("select visit_id from appointments where appointment_id = 8"))
        AssertWorkflow(1, "Visit 50: " & Today.ToShortDateString & " Initial Exam")
    End Sub

    <Fact>
    Public Sub AnyOtherVisitTodayOpensAsItIs()
        ' The same kind of visit without the kiosk mark is opened unchanged. It stays type 1
        ' (Brief SOAP), gets no treatment rows and is not linked to appointment 8, even with the
        ' treating-provider flag on.
        Scalar("insert into visits (visit_id, patient_id, case_id, visit_date, visit_type_id, from_kiosk) values (50, 4, 6, current_date, 1, '')")
        Ui(Sub() swglobals.gMakeLoggedOnProviderTreatingProvider = True)
        Click(OpenSummary(4, 6, 0), "pbSoapToday")
        Assert.Equal("4 6 " & Day & " 1 ", Visit(50))
        Assert.Equal(0L, Scalar("select count(*) from phys_exam_daily_treatments where visit_id = 50"))
        Assert.Equal(DBNull.Value, Scalar("select visit_id from appointments where appointment_id = 8"))
        AssertWorkflow(2, "Visit 50: " & Today.ToShortDateString & " Brief SOAP")
    End Sub

    <Fact>
    Public Sub AskedTypeIsTheOnePickedOrTheDefaultWhenCancelled()
        Ui(Sub()
                    swglobals.gAskSOAPType = True
                    swglobals.gAskExamType = True
                End Sub)
        Dim listed As String = ""
        ' The handler must be registered before the click, because the type dialog is modal and
        ' only the timer in TestBase can answer it. The list is read in display order, and index 2
        ' picks the third type, which ends up as type 3 on visit 14.
        OnDialog(Function(f)
                     Dim dlg = CType(f, GetExamType)
                     listed = String.Join(",", dlg.lstTypes.Items.Cast(Of DataRowView).Select(Function(r) r("description")))
                     dlg.lstTypes.SelectedIndex = 2
                     Return ClickButton(f, "OK")
                 End Function)
        Click(OpenSummary(4, 6, 0), "pbSoapToday")
        Assert.Equal("Brief SOAP,Daily SOAP,Extended SOAP", listed)
        Assert.Equal("4 6 " & Day & " 3 -", Visit(14))

        ' Cancelling the next type prompt leaves gTempInteger1 at 0, and the Exam Today visit gets
        ' the default type 4.
        AnswerMessageBox("Cancel")
        Click(OpenSummary(1, 1, 6), "pbExamToday")
        Assert.Equal(0, swglobals.gTempInteger1)
        Assert.Equal("1 1 " & Day & " 4 ", Visit(15))
    End Sub

    <Fact>
    Public Sub TreatingProviderIsTheAssignedOneFirstThenTheLoggedOnOne()
        Assert.Equal(1, swglobals.gnCurrentProviderId)
        Ui(Sub()
                    swglobals.gMakeAssignedProviderTreatingProvider = True
                    swglobals.gMakeLoggedOnProviderTreatingProvider = True
                    swglobals.gnCurrentProviderId = 2
                End Sub)
        Click(OpenSummary(4, 6, 0), "pbSoapToday")
        ' With both flags on, the treating provider is 2, taken from gnCurrentProviderId, while
        ' the creating employee stays provider 1.
        Assert.Equal("2 1", Scalar("select treating_provider_id || ' ' || create_employee_id from phys_exam_daily_treatments where visit_id = 14"))

        Ui(Sub()
                    swglobals.gMakeAssignedProviderTreatingProvider = False
                    swglobals.gLoggedOnProviderId = 2
                End Sub)
        Click(OpenSummary(1, 1, 6), "pbSoapToday")
        ' string_agg puts every treatment row of the copied visit into one string. Each row must
        ' show logged-on provider 2 and keep visit 6's tolerated text.
        Assert.Equal("2 Well, no soreness", Scalar("select string_agg(treating_provider_id || ' ' || tolerated, ',') from phys_exam_daily_treatments where visit_id = 15"))
    End Sub

    <Fact>
    Public Sub WorkflowIsTheCaseOrProgramDefault()
        Click(OpenSummary(1, 2, 8), "pbSoapToday")
        ' Case 2 carries its own workflow 4. The window is then closed so that the next
        ' AssertWorkflow finds only one.
        AssertWorkflow(4, "Visit 14: " & Today.ToShortDateString & " Daily SOAP")
        Ui(Sub() OpenForms(Of WorxFlow)().Single().Close())
        Ui(Sub() swglobals.gExternalExamWfId = 3)
        ' Case 6 has no workflow of its own, so the exam opens the program default set here,
        ' workflow 3, on visit 15.
        Click(OpenSummary(4, 6, 0), "pbExamToday")
        AssertWorkflow(3, "Visit 15: " & Today.ToShortDateString & " Initial Exam")
    End Sub

    Private Shared Sub PickScenario(ByVal index As Integer)
        Ui(Sub()
                    swglobals.gEnabledScenarios = True
                    swglobals.gAllowScenarioOverlayOnExistingVisit = True
                End Sub)
        ' The answers queue in order. The timer tries only the first queued handler on each tick,
        ' so "Yes" answers the message box before the PriorVisits list is handled.
        AnswerMessageBox("Yes")
        OnDialog(Function(f)
                     Dim dlg = CType(f, PriorVisits)
                     dlg.lstVisits.SelectedIndex = index
                     Return ClickButton(f, "Copy")
                 End Function)
    End Sub

    <Fact>
    Public Sub ScenarioIsCopiedIntoANewVisit()
        PickScenario(0)
        Click(OpenSummary(4, 6, 0), "pbExamToday")
        Assert.Equal("4 6 " & Day & " 4 ", Visit(14))
        Assert.Equal(14, swglobals.gLastCopyVisitId)
        ' The scenario's management plan comes from visit 11. Its complaints are rewritten to
        ' patient 4 and case 6.
        Assert.Equal(Scalar("select management_plan from visits where visit_id = 11"), Scalar("select management_plan from visits where visit_id = 14"))
        Assert.Equal("4 6", Scalar("select patient_id || ' ' || case_id from patient_complaints where visit_id = 14"))
        Assert.Equal(14, Scalar("select visit_id from appointments where appointment_id = 8"))
        AssertWorkflow(1, "Visit 14: " & Today.ToShortDateString & " Initial Exam")
    End Sub

    <Fact>
    Public Sub ScenarioOverlaysTheVisitOfToday()
        ' Today's visit of type 5 already has a soap row with text that the overlay must remove.
        Scalar("insert into visits (visit_id, patient_id, case_id, visit_date, visit_type_id, from_kiosk) values (50, 4, 6, current_date, 5, '')")
        Scalar("insert into soap (visit_id, subjective_comments) values (50, 'to be replaced')")
        PickScenario(1)
        Click(OpenSummary(4, 6, 0), "pbExamToday")
        ' The overlay keeps the visit's own type 5 and adds no visit, but replaces its diagnosis
        ' and soap text with those of the second scenario.
        Assert.Equal("4 6 " & Day & " 5 ", Visit(50))
        Assert.Equal(1L, Scalar("select count(*) from visits where patient_id = 4"))
        Assert.Equal("Cervical sprain/strain after a whiplash injury.", Scalar("select diagnosis from visits where visit_id = 50"))
        Assert.Equal(0L, Scalar("select count(*) from soap where subjective_comments = 'to be replaced'"))
        AssertWorkflow(1, "Visit 50: " & Today.ToShortDateString & " Re-Exam")
    End Sub

    <Fact>
    Public Sub ExamButtonInQuixoteModeOpensThatVisit()
        Ui(Sub()
                    swglobals.gRunningQuixote = True
                    swglobals.gQuixoteVisitId = 5
                End Sub)
        Dim frm = OpenSummary(1, 1, 6)
        ' In this mode the Exam button is captioned SOAP and opens visit 5, set as
        ' gQuixoteVisitId, instead of creating a visit.
        Assert.Equal("SOAP", Ui(Function() Field(Of Button)(frm, "btnExam").Text))
        Click(frm, "btnExam")
        Assert.Equal(5, swglobals.gnCurrentVisitId)
        AssertWorkflow(2, "Visit 5: " & Today.AddDays(-20).ToShortDateString & " Daily SOAP")
    End Sub

    <Fact>
    Public Sub OpenNoteCopiesTheLatestVisitBeforeThatDayAndLaunchSoapTodayAfterIt()
        Dim frm = OpenSummary(1, 1, 6)
        Ui(Sub()
               ' OpenNote with a date creates visit 14 on that day. Its tolerated text "Well"
               ' differs from visit 6's, so it was not copied from visit 6.
               frm.MyAction = "OpenNote"
               frm.GoToDate = Today.AddDays(-10)
               frm.PerformActions()
           End Sub)
        Assert.Equal("1 1 " & Today.AddDays(-10).ToString("yyyy-MM-dd") & " 2 ", Visit(14))
        Assert.Equal("Well", Scalar("select tolerated from phys_exam_daily_treatments where visit_id = 14"))
        ' SOAP Today afterwards copies visit 6's tolerated text into visit 15, not the text of
        ' visit 14 made just before.
        Ui(Sub() frm.LaunchSOAPToday())
        Assert.Equal("1 1 " & Day & " 2 ", Visit(15))
        Assert.Equal("Well, no soreness", Scalar("select tolerated from phys_exam_daily_treatments where visit_id = 15"))
    End Sub

    <Fact>
    Public Sub WithoutNewVisitRightOrReadOnlyBothButtonsAreOff()
        ' Each pass turns off one of the two rights. The end of the pass restores both, so the
        ' second pass tests only read-only.
        For Each setOff In New Action() {Sub() swglobals.gSecurityAllowNewVisit = False, Sub() swglobals.gSystemReadOnly = True}
            Ui(setOff)
            Dim frm = OpenSummary(4, 6, 0)
            Assert.False(Ui(Function() Field(Of Button)(frm, "pbSoapToday").Enabled OrElse Field(Of Button)(frm, "pbExamToday").Enabled))
            ' Even a direct call, which bypasses the disabled buttons, must create no visit.
            Ui(Sub() frm.LaunchSOAPToday())
            Assert.Equal(0L, Scalar("select count(*) from visits where patient_id = 4"))
            Ui(Sub()
                        swglobals.gSecurityAllowNewVisit = True
                        swglobals.gSystemReadOnly = False
                    End Sub)
        Next
    End Sub

End Class
