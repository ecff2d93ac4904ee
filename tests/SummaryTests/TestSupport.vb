Imports System.Reflection
Imports System.Threading
Imports melralin.solutions.summary

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as its start does, on one UI thread: the main window is opened once by
''' Start.OpenProgram (connections and settings from the test App.config, database clinic_test)
''' and every test opens its screens inside it. Each test starts from db/schema.sql and
''' db/sample.sql and from the settings of App.config.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Private Shared _main As Form
    Private Shared _settings As Dictionary(Of FieldInfo, Object)
    Private Shared ReadOnly _dialogHandlers As New List(Of Func(Of Form, Boolean))
    Private Shared _timer As Windows.Forms.Timer

    Protected Sub New()
        ResetDatabase()
        If _main Is Nothing Then StartUiThread()
        Ui(Sub()
               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                   If f IsNot _main Then f.Close() : f.Dispose()
               Next
               For Each kv In _settings
                   kv.Key.SetValue(Nothing, kv.Value)
               Next
               swglobals.gCaseImages = New ArrayList
               swglobals.LoadCaseImages()
           End Sub)
        _dialogHandlers.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogHandlers.Clear()
    End Sub

    Private Shared Sub StartUiThread()
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                _main = Start.OpenProgram(1, 1)
                                _settings = GetType(swglobals).GetFields(BindingFlags.Public Or BindingFlags.Static).Where(Function(f) Not f.IsInitOnly AndAlso Not f.IsLiteral AndAlso Not f.FieldType Is GetType(SqlClient.SqlConnection) AndAlso Not f.FieldType Is GetType(Form)).ToDictionary(Function(f) f, Function(f) f.GetValue(Nothing))
                                _timer = New Windows.Forms.Timer With {.Interval = 100}
                                AddHandler _timer.Tick, AddressOf AnswerDialogs
                                _timer.Start()
                                _main.Show()
                                ready.Set()
                                Application.Run(_main)
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>Reloads db/schema.sql and db/sample.sql into the test database.</summary>
    Public Shared Sub ResetDatabase()
        Dim root As String = RepoRoot()
        Dim db As String = New SqlClient.SqlConnectionStringBuilder(Configuration.ConfigurationManager.ConnectionStrings("clinic").ConnectionString).InitialCatalog
        Dim psi As New ProcessStartInfo("psql", "-q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U clinic -d " & db & " -f db/schema.sql -f db/sample.sql") With {
            .WorkingDirectory = root, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("PGPASSWORD") = "clinic"
        Using p As Process = Process.Start(psi)
            Dim err As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("psql: " & err)
        End Using
    End Sub

    Public Shared Function RepoRoot() As String
        Dim d As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not IO.File.Exists(IO.Path.Combine(d.FullName, "db", "schema.sql"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    ''' <summary>Runs the action on the UI thread and rethrows what it throws.</summary>
    Public Shared Sub Ui(ByVal action As Action)
        Dim err As Exception = Nothing
        _main.Invoke(Sub()
                         Try
                             action()
                         Catch ex As Exception
                             err = ex
                         End Try
                     End Sub)
        If err IsNot Nothing Then Throw New Exception(err.ToString(), err)
    End Sub

    Public Shared Function Ui(Of T)(ByVal f As Func(Of T)) As T
        Dim result As T
        Ui(Sub() result = f())
        Return result
    End Function

    ''' <summary>
    ''' Opens the Travel Card as the start does: the patient made current, then the screen shown
    ''' in the main window.
    ''' </summary>
    Public Shared Function OpenSummary(ByVal patientId As Integer, ByVal caseId As Integer, ByVal visitId As Integer) As Summary
        Return Ui(Function()
                      swglobals.LoadCurrentPatient(patientId)
                      swglobals.gnCurrentCaseId = caseId
                      Dim frm As New Summary(patientId, caseId, visitId)
                      frm.MdiParent = _main
                      frm.Show()
                      Application.DoEvents()
                      Return frm
                  End Function)
    End Function

    ''' <summary>
    ''' Answers the next modal window for which the handler returns True (it is called with each
    ''' open window until then).
    ''' </summary>
    Public Shared Sub OnDialog(ByVal handler As Func(Of Form, Boolean))
        SyncLock _dialogHandlers
            _dialogHandlers.Add(handler)
        End SyncLock
    End Sub

    ''' <summary>Clicks the button with the given caption on the next message box.</summary>
    Public Shared Sub AnswerMessageBox(ByVal caption As String)
        OnDialog(Function(f) ClickButton(f, caption))
    End Sub

    Public Shared Function ClickButton(ByVal parent As Control, ByVal caption As String) As Boolean
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Visible AndAlso c.Text.Replace("&", "") = caption Then
                CType(c, Button).PerformClick()
                Return True
            End If
            If ClickButton(c, caption) Then Return True
        Next
        Return False
    End Function

    Private Shared Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        SyncLock _dialogHandlers
            If _dialogHandlers.Count = 0 Then Exit Sub
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If f.Modal AndAlso f.Visible AndAlso _dialogHandlers(0)(f) Then
                    _dialogHandlers.RemoveAt(0)
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>The open windows of a type, newest last.</summary>
    Public Shared Function OpenForms(Of T As Form)() As List(Of T)
        Return Ui(Function() Application.OpenForms.OfType(Of T)().ToList())
    End Function

    ''' <summary>Calls a private method of the screen, as its event handlers do.</summary>
    Public Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return Ui(Function() target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args))
    End Function

    ''' <summary>Reads a field or control of the screen.</summary>
    Public Shared Function Field(Of T)(ByVal target As Object, ByVal name As String) As T
        Dim tp As Type = target.GetType()
        While tp IsNot Nothing
            Dim f As FieldInfo = tp.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If f IsNot Nothing Then Return CType(f.GetValue(target), T)
            Dim p As PropertyInfo = tp.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If p IsNot Nothing Then Return CType(p.GetValue(target), T)
            tp = tp.BaseType
        End While
        Throw New MissingMemberException(target.GetType().Name, name)
    End Function

    ''' <summary>What the screen shows in the area, cut to the screen.</summary>
    Public Shared Function Screenshot(ByVal area As Rectangle) As Bitmap
        area.Intersect(Windows.Forms.Screen.PrimaryScreen.Bounds)
        Dim bmp As New Bitmap(area.Width, area.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(area.Location, Point.Empty, area.Size)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' Saves a yellow BMP of the given size and pixel format and makes it, under the path as given
    ''' (backslashes allowed), the picture of case type 1; the case pictures are loaded again.
    ''' </summary>
    Public Shared Sub UseYellowCasePicture(ByVal file As String, ByVal size As Size, ByVal format As Imaging.PixelFormat)
        Using b As New Bitmap(size.Width, size.Height, format)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.Yellow)
            End Using
            b.Save(file.Replace("\", "/"), Imaging.ImageFormat.Bmp)
        End Using
        Scalar("update case_type set picture_path = '" & file & "' where case_type_id = 1")
        Ui(Sub() swglobals.LoadCaseImages())
    End Sub

    ''' <summary>Runs a query on the test database and returns the first column of the first row.</summary>
    Public Shared Function Scalar(ByVal sql As String) As Object
        Return Ui(Function() New SqlClient.SqlCommand(sql, swglobals.gDBConnection3).ExecuteScalar())
    End Function

End Class
