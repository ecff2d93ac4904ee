Imports System.Data.SqlClient
Imports System.IO

Namespace Global.Melralin.Solutions.globals

    ''' <summary>
    ''' The program-wide state the screens share: the open connections, the current patient,
    ''' case and visit, the settings (loaded from appSettings by LoadSettings) and the small
    ''' helpers every screen calls.
    ''' </summary>
    Public Module swglobals

#Region "Connections and current patient"
        ''' <summary>
        ''' SqlClient allows only one open reader per connection unless MARS is on. The shown
        ''' helpers split the work across these three: 1 reads patients and case types, 2 looks up
        ''' diagnosis codes, and 3 handles complaints, keys, audit rows, appointments and images. So
        ''' a FormatSelectedTreatment call still runs while a reader on connection 1 or 3 is open.
        ''' </summary>
        Public gDBConnection1 As SqlConnection
        Public gDBConnection2 As SqlConnection
        Public gDBConnection3 As SqlConnection
        ''' <summary>
        ''' CenterWindowInTab exits without doing anything while this is Nothing, so it must be set
        ''' before windows are opened through that helper.
        ''' </summary>
        Public gMdiWindowHandle As Form

        Public gnCurrentPatientId As Integer
        ''' <summary>
        ''' LoadCurrentPatient builds this as first name, one space, then last name, so a patient
        ''' with no names gives a single space.
        ''' </summary>
        Public gnCurrentPatientName As String = ""
        Public gCurrentPatientFirstName As String = ""
        Public gCurrentPatientLastName As String = ""
        Public gnCurrentCaseId As Integer
        Public gnCurrentVisitId As Integer
        Public gCurrentVisitDate As Date
        Public gnCurrentProviderId As Integer
        Public gLoggedOnProviderId As Integer
        Public gnEmployeeId As Integer
        Public gQuixoteVisitId As Integer
        Public gLastCopyVisitId As Integer = -1
        Public gTempInteger1 As Integer
        ''' <summary>
        ''' LoadCaseImages fills this with one Bitmap per case_type row, in CaseTypeSQL order. Index
        ''' n is therefore the picture of the n-th entry of a list that uses the same query.
        ''' </summary>
        Public gCaseImages As New ArrayList
#End Region

#Region "Settings (appSettings keys named as the fields)"
        ''' <summary>
        ''' LoadSettings finds these fields by their exact, case-sensitive name. A field with no
        ''' matching appSettings key keeps the initial value written here.
        ''' </summary>
        Public gSystemDebugLevel As Integer
        Public gTimeOffset As Integer
        Public gSystemReadOnly As Boolean
        Public gSecurityAllowNewVisit As Boolean = True
        Public gRunningOnTabletPC As Boolean
        Public gRunningQuixote As Boolean
        Public gSchedulerEnabled As Boolean
        Public gPMPVersion As Boolean
        Public gEclipseEnabled As Boolean
        Public gEnabledScenarios As Boolean
        Public gAllowScenarioOverlayOnExistingVisit As Boolean
        Public gAskExamType As Boolean
        Public gAskSOAPType As Boolean
        Public gMakeAssignedProviderTreatingProvider As Boolean
        Public gMakeLoggedOnProviderTreatingProvider As Boolean
        Public gExternalExamWfId As Integer
        Public gExternalSoapWfId As Integer
        Public gDisplayImagesOnSummary As Boolean
        Public gDisplayMyNotesInsteadOfImage As Boolean
        Public gDisplaySubluxOnSummary As Boolean
        Public gDisplaySubluxFullLength As Boolean
        Public gDisplaySubluxFontSize As String = "Medium"
        Public gUseJointDysfunction As Boolean
        Public gAutoSelectIncludeObjective As Boolean
        Public gAutoSelectIncludeAssessment As Boolean
        Public gAutoSelectIncludePlan As Boolean
        Public gAutoLoadExternalImages As Boolean
        Public gAutoXrayImport As Boolean
        Public gExistingImagesPath As String = ""
        Public gExternalXrays As String = ""
        Public gXrayExchangePath As String = ""
        Public gDefaultTravelCardToTrends As Boolean
        Public gDefaultTrendsTo As String = ""
        Public gDefaultTrendsGraph As String = ""
        Public gPrintTravelCardOldestToNewest As Boolean
        Public gTreatmentSortOrder As String = ""
        ''' <summary>
        ''' Read through ColorTranslator.FromHtml, so a setting may be an HTML colour such as
        ''' "#90EE90" or a known name such as "LightGreen".
        ''' </summary>
        Public gCheckedColor1 As Color = Color.LightGreen
        Public gCheckedColor2 As Color = Color.Khaki
        Public gCheckedColor3 As Color = Color.LightCoral
        ''' <summary>
        ''' Defaults to a file in the user's temp folder; LogErrorToFile appends to whatever path
        ''' this holds at the time of the call.
        ''' </summary>
        Public gErrorLogFile As String = Path.Combine(Path.GetTempPath(), "travelcard-errors.log")
#End Region

        ''' <summary>
        ''' One entry of a visit's structured complaints, as PatientComplaintsPopulate returns them.
        ''' </summary>
        Public Structure structPatientCompliants
            ''' <summary>
            ''' PatientComplaintsPopulate fills these six fields in order from result columns 0 to
            ''' 5, with NULLs turned into "".
            ''' </summary>
            Public ComplaintArea As String
            Public FullText As String
            Public FeelingToday As String
            Public PainLevel As String
            Public AssessmentToday As String
            Public Severity As String
        End Structure

        ''' <summary>
        ''' Sets every field above whose name is an appSettings key to that key's value.
        ''' </summary>
        Public Sub LoadSettings(ByVal settings As System.Collections.Specialized.NameValueCollection)
            Dim fld As System.Reflection.FieldInfo
            ' A key that matches no field is skipped. A value that cannot be converted throws and
            ' ends the loop, so keys after it in AllKeys are not applied.
            For Each key As String In settings.AllKeys
                fld = GetType(swglobals).GetField(key)
                If fld Is Nothing Then Continue For
                If fld.FieldType Is GetType(Color) Then
                    ' Color has no IConvertible conversion from a string, which is why
                    ' Convert.ChangeType cannot be used for it.
                    fld.SetValue(Nothing, ColorTranslator.FromHtml(settings(key)))
                Else
                    ' The invariant culture makes parsing independent of the machine's locale:
                    ' "True"/"False" for Boolean, and digits with no group separators for Integer.
                    ' For example, gSystemDebugLevel with the value "2" becomes the Integer 2.
                    ' String fields take the text unchanged.
                    fld.SetValue(Nothing, Convert.ChangeType(settings(key), fld.FieldType, Globalization.CultureInfo.InvariantCulture))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Makes the given patient current: id, names and the provider of the patient's office.
        ''' </summary>
        Public Sub LoadCurrentPatient(ByVal patientId As Integer)
            ' The id is stored before the query runs, so it changes even when no patient row is
            ' found.
            gnCurrentPatientId = patientId
            Dim dr As SqlDataReader = ExecuteParameterized(gDBConnection1, "select first_name, last_name from patient where patient_id = @patient_id", "@patient_id", patientId)
            If dr.Read Then
                gCurrentPatientFirstName = sNullToEmpty(dr("first_name"))
                gCurrentPatientLastName = sNullToEmpty(dr("last_name"))
                gnCurrentPatientName = gCurrentPatientFirstName & " " & gCurrentPatientLastName
            End If
            ' Closing the reader frees connection 1 for the next command; no other command can run
            ' on it while the reader is open.
            dr.Close()
        End Sub

        ''' <summary>
        ''' Reads the picture of each case type, in the order the case type combo lists them; a
        ''' missing file gives the blank default picture. Pictures are kept as 32-bit bitmaps: Mono
        ''' draws nothing in a control that a 24-bit image covers whole.
        ''' </summary>
        Public Sub LoadCaseImages()
            ' Cleared first so that calling this again replaces the list instead of appending to
            ' it.
            gCaseImages.Clear()
            Dim dr As SqlDataReader = swdbhelper.dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, CaseTypeSQL)
            Dim sPath As String
            While dr.Read
                sPath = sNullToEmpty(dr("picture_path"))
                If sPath <> "" AndAlso File.Exists(sPath) Then
                    ' Image.FromStream needs its stream to stay open for the image's whole
                    ' lifetime. Copying into a new Bitmap gives an independent image, so the Using
                    ' block can close the file and dispose the original; the picture file is not
                    ' left locked.
                    Using fs As New FileStream(sPath, FileMode.Open, FileAccess.Read), picture As Image = Image.FromStream(fs)
                        gCaseImages.Add(New Bitmap(picture))
                    End Using
                Else
                    ' The blank placeholder takes the place of a missing picture, so list
                    ' positions still match the row positions.
                    gCaseImages.Add(New Bitmap(300, 400))
                End If
            End While
            dr.Close()
        End Sub

        ''' <summary>
        ''' case_type_id breaks ties between equal seq_no values, which keeps the order stable from
        ''' one call to the next.
        ''' </summary>
        Public Const CaseTypeSQL As String = "select case_type_id, description, picture_path from case_type order by seq_no, case_type_id"

        ''' <summary>
        ''' Both Nothing and DBNull give ""; anything else gives its ToString.
        ''' </summary>
        Public Function sNullToEmpty(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString
        End Function

        Public Function intNullToEmpty(ByVal value As Object) As Integer
            ' Nothing, DBNull and "" all give 0. Otherwise CInt converts, which rounds half to
            ' even (2.5 gives 2) and throws on text that is not numeric.
            If value Is Nothing OrElse IsDBNull(value) OrElse value.ToString = "" Then Return 0
            Return CInt(value)
        End Function

        Public Function dtNullToEmpty(ByVal value As Object) As Date
            ' Empty input gives New Date, the default value of midnight on 1 January of year 1.
            ' Text goes through CDate, which parses using the current culture.
            If value Is Nothing OrElse IsDBNull(value) OrElse value.ToString = "" Then Return New Date
            Return CDate(value)
        End Function

        ''' <summary>
        ''' Runs a query with one named parameter on the given connection.
        ''' </summary>
        Public Function ExecuteParameterized(ByVal cn As SqlConnection, ByVal sql As String, ByVal name As String, ByVal value As Object) As SqlDataReader
            ' AddWithValue picks the SQL type from the .NET type of value. The returned reader
            ' keeps the connection busy until the caller closes it.
            Dim cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue(name, value)
            Return cmd.ExecuteReader()
        End Function

        ''' <summary>
        ''' The structured complaints of a visit, in the order they were entered.
        ''' </summary>
        Public Function PatientComplaintsPopulate(ByVal VisitId As Object) As ArrayList
            ' A patient id of -1 makes the query's "@patient_id = -1" branch true, so every
            ' complaint of the visit is returned whatever its patient and case.
            Return PatientComplaintsPopulate(-1, -1, VisitId)
        End Function

        ''' <summary>
        ''' When PatientId is not -1, only complaints that match both PatientId and CaseId on that
        ''' visit are returned.
        ''' </summary>
        Public Function PatientComplaintsPopulate(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal VisitId As Object) As ArrayList
            Dim list As New ArrayList
            ' c is a Structure, so each list.Add stores a boxed copy. Reusing c for the next row
            ' does not change entries already added.
            Dim c As structPatientCompliants
            ' The join with image_areas supplies the area description, so a complaint with no
            ' matching image_areas row is not returned. Ordering by complaint_id gives the order
            ' of entry.
            Dim cmd As New SqlCommand("select b.description, a.complaint_text, a.feeling_today, a.pain_level, a.assessment_today, a.severity from patient_complaints a, image_areas b where a.image_areas_id = b.image_areas_id and a.visit_id = @visit_id and (@patient_id = -1 or (a.patient_id = @patient_id and a.case_id = @case_id)) order by a.complaint_id", gDBConnection3)
            ' VisitId is converted with CInt, so it must be a value CInt accepts, such as an
            ' Integer or a numeric string.
            cmd.Parameters.AddWithValue("@visit_id", CInt(VisitId))
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@case_id", CaseId)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            While dr.Read
                c.ComplaintArea = sNullToEmpty(dr(0))
                c.FullText = sNullToEmpty(dr(1))
                c.FeelingToday = sNullToEmpty(dr(2))
                c.PainLevel = sNullToEmpty(dr(3))
                c.AssessmentToday = sNullToEmpty(dr(4))
                c.Severity = sNullToEmpty(dr(5))
                list.Add(c)
            End While
            dr.Close()
            Return list
        End Function

        ''' <summary>
        ''' One treatment of a plan as an RTF fragment: the treatment in bold, then its frequency,
        ''' duration, diagnosis code and purpose where given.
        ''' </summary>
        Public Function FormatSelectedTreatment(ByVal Description As String, ByVal FreqCount As String, ByVal Freq As String, ByVal FreqTime As String, ByVal FreqDuration As String, ByVal FreqDurationSpan As String, ByVal DiagnosticId As String, ByVal Purpose As String, ByVal Format As Integer) As String
            ' In RTF, \b turns bold on and \b0 turns it off. The space after each control word is
            ' a delimiter and is not shown. Description is inserted as it is, so any RTF control
            ' characters in it take effect.
            Dim s As String = "\b " & Description & "\b0 "
            ' Example: Description "Adjustment", count "3", "times", "per week", duration "4",
            ' "weeks" and purpose "improve" give "\b Adjustment\b0  3 times per week for 4 weeks -
            ' improve". That displays as a bold "Adjustment" followed by one space.
            If FreqCount <> "" Then s &= " " & FreqCount & " " & Freq & " " & FreqTime
            If FreqDuration <> "" Then s &= " for " & FreqDuration & " " & FreqDurationSpan
            ' "" and "0" both mean no diagnosis. Any other value is passed through CInt, so it
            ' must be numeric.
            If DiagnosticId <> "" AndAlso DiagnosticId <> "0" Then
                Dim dr As SqlDataReader = ExecuteParameterized(gDBConnection2, "select code from diagnostic_codes where diagnostic_id = @diagnostic_id", "@diagnostic_id", CInt(DiagnosticId))
                ' Where the id has no row in diagnostic_codes, the code in brackets is simply left
                ' out.
                If dr.Read Then s &= " (" & sNullToEmpty(dr(0)) & ")"
                dr.Close()
            End If
            If Purpose <> "" Then s &= " - " & Purpose
            Return s
        End Function

        ''' <summary>
        ''' The next key of a table's key column, taken from the keys table.
        ''' </summary>
        Public Function GetKey(ByVal TableName As String, ByVal ColumnName As String) As Integer
            ' The counter is raised first and read afterwards, so the value returned is the new
            ' last_key. For example, a stored 41 becomes 42 and 42 is returned.
            Dim cmd As New SqlCommand("update keys set last_key = last_key + 1 where table_name = @table_name and column_name = @column_name", gDBConnection3)
            cmd.Parameters.AddWithValue("@table_name", TableName)
            cmd.Parameters.AddWithValue("@column_name", ColumnName)
            cmd.ExecuteNonQuery()
            ' The same command object is reused, so the two parameters added for the update also
            ' serve the select.
            cmd.CommandText = "select last_key from keys where table_name = @table_name and column_name = @column_name"
            ' If no keys row matches, ExecuteScalar returns Nothing and CInt(Nothing) is 0.
            Return CInt(cmd.ExecuteScalar())
        End Function

        Public Sub AuditInsert(ByVal AuditType As Integer, ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal KeyId As Integer, ByVal Description As String, ByVal Detail As String, ByVal TableName As String, ByVal ColumnName As String, ByVal Action As String)
            ' The timestamp is worked out on the server by dbo.offsetdate from gTimeOffset, and
            ' the employee always comes from gnEmployeeId rather than from a parameter.
            Dim cmd As New SqlCommand("insert into audit (audit_type, patient_id, case_id, key_id, description, detail, table_name, column_name, action, employee_id, audit_dt) values (@audit_type, @patient_id, @case_id, @key_id, @description, @detail, @table_name, @column_name, @action, @employee_id, dbo.offsetdate(@offset))", gDBConnection3)
            cmd.Parameters.AddWithValue("@audit_type", AuditType)
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@case_id", CaseId)
            cmd.Parameters.AddWithValue("@key_id", KeyId)
            cmd.Parameters.AddWithValue("@description", Description)
            cmd.Parameters.AddWithValue("@detail", Detail)
            cmd.Parameters.AddWithValue("@table_name", TableName)
            cmd.Parameters.AddWithValue("@column_name", ColumnName)
            cmd.Parameters.AddWithValue("@action", Action)
            cmd.Parameters.AddWithValue("@employee_id", gnEmployeeId)
            cmd.Parameters.AddWithValue("@offset", gTimeOffset)
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Opens a window inside the main window, centred in its client area.
        ''' </summary>
        Public Sub CenterWindowInTab(ByVal frm As Form)
            If gMdiWindowHandle Is Nothing Then Exit Sub
            ' Setting MdiParent makes the form a child of the main window. With StartPosition
            ' Manual, the Location set below is the one used when the form is shown; this method
            ' does not show the form.
            frm.MdiParent = gMdiWindowHandle
            frm.StartPosition = FormStartPosition.Manual
            Dim client As Size = gMdiWindowHandle.ClientSize
            ' Integer division centres the form, and Math.Max keeps a form larger than the client
            ' area at the top or left edge. For example, a 1000x700 client area and an 800x900
            ' form give a location of (100, 0).
            frm.Location = New Point(Math.Max(0, (client.Width - frm.Width) \ 2), Math.Max(0, (client.Height - frm.Height) \ 2))
        End Sub

        ''' <summary>
        ''' Ties the patient's appointment on the visit's day that has no visit yet to the visit.
        ''' </summary>
        Public Sub LinkVisitWithAppointment(ByVal VisitId As Integer, ByVal PatientName As String)
            Dim cmd As New SqlCommand("select visit_date from visits where visit_id = @visit_id", gDBConnection3)
            cmd.Parameters.AddWithValue("@visit_id", VisitId)
            ' When the visit does not exist, ExecuteScalar returns Nothing, which dtNullToEmpty
            ' turns into the default date.
            Dim day As Date = dtNullToEmpty(cmd.ExecuteScalar()).Date
            ' The half-open window from day up to day+1 covers every start time on that calendar
            ' day. Only appointments with no visit yet are changed, and every one of them that
            ' matches is linked.
            cmd.CommandText = "update appointments set visit_id = @visit_id where patient_id = @patient_id and visit_id is null and start_dt >= @day and start_dt < @next_day"
            ' The patient comes from gnCurrentPatientId rather than from the visit, so the visit
            ' has to belong to the current patient.
            cmd.Parameters.AddWithValue("@patient_id", gnCurrentPatientId)
            cmd.Parameters.AddWithValue("@day", day)
            cmd.Parameters.AddWithValue("@next_day", day.AddDays(1))
            ' A result of zero rows is not an error to the caller; it only adds a line to the
            ' error log file.
            If cmd.ExecuteNonQuery() = 0 Then LogErrorToFile("No appointment of " & PatientName & " on " & day.ToShortDateString & " to link with visit " & VisitId.ToString)
        End Sub

        ''' <summary>
        ''' Registers an image file of a patient in patient_images, once per path.
        ''' </summary>
        Public Sub RegisterPatientImage(ByVal PatientId As Integer, ByVal ImagePath As String, ByVal Description As String, ByVal ShowOnSummary As Boolean)
            Dim cmd As New SqlCommand("select count(*) from patient_images where patient_id = @patient_id and image_path = @image_path", gDBConnection3)
            cmd.Parameters.AddWithValue("@patient_id", PatientId)
            cmd.Parameters.AddWithValue("@image_path", ImagePath)
            ' An existing row with the same patient and exact path string ends the call, so
            ' importing the same file twice registers it once.
            If CInt(cmd.ExecuteScalar()) > 0 Then Exit Sub
            cmd.CommandText = "select max(image_id) from patient_images"
            ' image_id is taken across all patients; sequence_no, below, is counted for this
            ' patient only. On an empty table MAX returns NULL, intNullToEmpty turns that into 0,
            ' and the first value is 1.
            cmd.Parameters.AddWithValue("@image_id", intNullToEmpty(cmd.ExecuteScalar()) + 1)
            cmd.CommandText = "select max(sequence_no) from patient_images where patient_id = @patient_id"
            cmd.Parameters.AddWithValue("@sequence_no", intNullToEmpty(cmd.ExecuteScalar()) + 1)
            ' The summary flag is stored as the text "Y" or "N".
            cmd.Parameters.AddWithValue("@display_on_summary", If(ShowOnSummary, "Y", "N"))
            cmd.Parameters.AddWithValue("@description", Description)
            cmd.Parameters.AddWithValue("@offset", gTimeOffset)
            ' Parameters have been added step by step to one command, so this insert uses all of
            ' them. The image type and row_version are fixed at 1.
            cmd.CommandText = "insert into patient_images (patient_id, image_id, image_type_id, sequence_no, image_dt, image_path, display_on_summary, row_version, description) values (@patient_id, @image_id, 1, @sequence_no, dbo.offsetdate(@offset), @image_path, @display_on_summary, 1, @description)"
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Imports the current patient's images that the external system leaves in
        ''' gExistingImagesPath as externalId-yyyymmdd-n.ext: each is moved into the patient's folder
        ''' gExistingImagesPath\patientId\externalId and registered once, described "yyyy-mm-dd - n".
        ''' </summary>
        Public Sub ImportExternalImages(ByVal ExternalId As String)
            ' Nothing is done for an empty or "0" id, or when the source folder does not exist.
            If ExternalId = "" OrElse ExternalId = "0" OrElse Not Directory.Exists(gExistingImagesPath) Then Exit Sub
            Dim folder As String = gExistingImagesPath & "\" & gnCurrentPatientId.ToString & "\" & ExternalId
            Dim name As String
            Dim parts() As String
            ' The dash in the pattern means only names that start with the id followed by a dash
            ' are matched. The Substring below relies on that prefix.
            For Each file As String In Directory.GetFiles(gExistingImagesPath, ExternalId & "-*")
                name = Path.GetFileName(file)
                ' Example: with id "A17", patient 42 and the file "A17-12345678-2.jpg", parts
                ' becomes {"12345678", "2"}. The file moves to
                ' gExistingImagesPath\42\A17\A17-12345678-2.jpg.
                parts = Path.GetFileNameWithoutExtension(name).Substring(ExternalId.Length + 1).Split("-"c)
                ' Passing True means an existing file of the same name in the destination is
                ' overwritten.
                FileIO.FileSystem.MoveFile(file, folder & "\" & name, True)
                ' An 8-character first part gets dashes inserted at positions 6 and then 4, so
                ' "12345678" becomes "1234-56-78 - " and the description is "1234-56-78 - 2". A
                ' name with no second dash keeps its single part as the description.
                If parts.Length > 1 AndAlso parts(0).Length = 8 Then parts(0) = parts(0).Insert(6, "-").Insert(4, "-") & " - "
                RegisterPatientImage(gnCurrentPatientId, folder & "\" & name, String.Concat(parts), True)
            Next
        End Sub

        Public Sub LogErrorToFile(ByVal message As String)
            ' The "u" format gives a sortable date and time. AppendAllText creates the file if it
            ' does not exist yet.
            File.AppendAllText(gErrorLogFile, Now.ToString("u") & " " & message & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Opens a file in the desktop's default program, as the shell does on Windows: the path,
        ''' its backslashes made slashes, goes to xdg-open (Mono's Process.Start refuses data files).
        ''' </summary>
        Public Sub OpenWithDefaultProgram(ByVal FilePath As String)
            ' The quotes keep a path that contains spaces together as one argument.
            ' UseShellExecute False starts xdg-open directly as a program.
            Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("xdg-open", ControlChars.Quote & FilePath.Replace("\", "/") & ControlChars.Quote) With {.UseShellExecute = False})
        End Sub

        ''' <summary>
        ''' Balloon tips, shown also while the main window has the focus (Mono shows the tips of a
        ''' window inside the main window only when ShowAlways is set).
        ''' </summary>
        Public Sub SetBalloonStyle(ByVal tip As ToolTip)
            tip.IsBalloon = True
            tip.ShowAlways = True
        End Sub

    End Module

End Namespace
