' Stands in for Microsoft SQL Server (TDS endpoint over PostgreSQL): one client connection, the TDS side
' (PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql, attention) and the tokens of the answers.
Imports System.Globalization
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Tasks

Partial Class TdsSession
	''' <summary>
	''' Serves one client connection: Run reads whole messages, answers PRELOGIN and LOGIN7 at once,
	''' and runs each batch or RPC on a task so that an attention can cancel the command held in
	''' current. Answer tokens build up in the shared ms buffer, and SendPackets sends it and clears
	''' it. Unlike SQL Server, this stub offers no TLS, PostgreSQL checks the login, and error texts
	''' are PostgreSQL's own.
	''' </summary>
	Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}  ' Latin1_General_CI_AS, code page 1252
	Private Shared nextSpid As Integer = 50

	Private ReadOnly client As TcpClient
	Private ReadOnly net As NetworkStream
	Private ReadOnly spid As Integer
	Private ReadOnly gate As New Object
	Private pg As NpgsqlConnection
	Private packetSize As Integer = 4096
	Private packetId As Integer
	Private ReadOnly ms As New MemoryStream
	Private ReadOnly bw As BinaryWriter
	Private lastDone As Long = -1   ' where the newest DONE/DONEINPROC token starts
	Private mark As Long            ' where the running statement's output starts
	Private doneToken As Integer = &HFD
	Private rowLimit As Integer     ' set rowcount; 0 = no limit
	Private noCount As Boolean
	Private cancelled As Boolean
	Private current As NpgsqlCommand

	Public Sub New(ByVal c As TcpClient)
		client = c
		net = c.GetStream()
		bw = New BinaryWriter(ms)
		spid = Interlocked.Increment(nextSpid)
	End Sub

	' Reads requests; batches and RPCs run on a task so that an attention (cancel) can come in meanwhile.
	Public Sub Run()
		Dim work As Task = Nothing
		Try
			Do
				Dim type, status As Byte
				Dim msg As Byte() = ReadMessage(type, status)
				If msg Is Nothing Then Exit Do
				If type = 6 Then
					SyncLock gate
						cancelled = True
						Dim c As NpgsqlCommand = current
						If c IsNot Nothing Then
							Try
								c.Cancel()
							Catch
							End Try
						End If
					End SyncLock
					If work IsNot Nothing Then work.Wait()
					Done(&HFD, &H20, 0, 0)
					SendPackets()
					cancelled = False
					Continue Do
				End If
				If work IsNot Nothing Then work.Wait()
				' Only rowcount and nocount go back to their defaults here, whereas SQL Server's
				' connection reset also restores the other SET options and drops temporary tables;
				' the PostgreSQL session is left as it was.
				If (status And &H18) <> 0 Then rowLimit = 0 : noCount = False ' reset connection
				Select Case type
					Case &H12 : Prelogin()
					Case &H10 : If Not Login(msg) Then Exit Do
					Case 1, 3 : work = Task.Run(Sub() Execute(type, msg))
					Case Else : Exit Do
				End Select
			Loop
		Catch ex As Exception
			' the client went away
		Finally
			Try
				If work IsNot Nothing Then work.Wait()
			Catch
			End Try
			If pg IsNot Nothing Then pg.Dispose()
			client.Close()
		End Try
	End Sub

	Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
		Dim body As New MemoryStream
		Dim hdr(7) As Byte
		Do
			If Not ReadFull(hdr) Then Return Nothing
			type = hdr(0) : status = hdr(1)
			Dim buf(hdr(2) * 256 + hdr(3) - 9) As Byte
			If Not ReadFull(buf) Then Return Nothing
			body.Write(buf, 0, buf.Length)
			If (hdr(1) And 1) <> 0 Then Return body.ToArray()
		Loop
	End Function

	Private Function ReadFull(ByVal buf As Byte()) As Boolean
		Dim got As Integer = 0
		Do While got < buf.Length
			Dim n As Integer = net.Read(buf, got, buf.Length - got)
			If n <= 0 Then Return False
			got += n
		Loop
		Return True
	End Function

	' Sends what was written to ms as tabular-result packets.
	Private Sub SendPackets()
		Dim data As Byte() = ms.ToArray()
		Dim off As Integer = 0
		Do
			Dim n As Integer = Math.Min(packetSize - 8, data.Length - off)
			Dim last As Boolean = off + n >= data.Length
			Dim p(n + 7) As Byte
			p(0) = 4 : p(1) = CByte(If(last, 1, 0)) : p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And 255)
			p(4) = CByte((spid >> 8) And 255) : p(5) = CByte(spid And 255) : p(6) = CByte(packetId And 255)
			packetId += 1
			Buffer.BlockCopy(data, off, p, 8, n)
			net.Write(p, 0, p.Length)
			off += n
			If last Then Exit Do
		Loop
		ms.SetLength(0)
		lastDone = -1
	End Sub

	Private Sub Prelogin()
		' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS off
		Dim data As Byte()() = {New Byte() {16, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
		Dim off As Integer = data.Length * 5 + 1
		For i As Integer = 0 To data.Length - 1
			B(i) : B(off >> 8) : B(off) : B(0) : B(data(i).Length)
			off += data(i).Length
		Next
		B(&HFF)
		For Each d As Byte() In data
			bw.Write(d)
		Next
		SendPackets()
	End Sub

	' LOGIN7: the user, password and database go on to PostgreSQL.
	Private Function Login(ByVal m As Byte()) As Boolean
		Dim user As String = LoginText(m, 40), db As String = LoginText(m, 68)
		Dim po As Integer = BitConverter.ToUInt16(m, 44)
		Dim pw(BitConverter.ToUInt16(m, 46) * 2 - 1) As Byte
		For i As Integer = 0 To pw.Length - 1
			Dim x As Integer = m(po + i) Xor &HA5
			pw(i) = CByte(((x << 4) Or (x >> 4)) And 255)
		Next
		Dim csb As New NpgsqlConnectionStringBuilder()
		csb.Host = PgHost : csb.Port = PgPort : csb.Username = user : csb.Password = Encoding.Unicode.GetString(pw)
		' An empty database name falls back to the user name, as PostgreSQL does, not to the
		' login's default database as in SQL Server.
		csb.Database = If(db = "", user, db) : csb.CommandTimeout = 0
		Try
			pg = New NpgsqlConnection(csb.ConnectionString)
			pg.Open()
		Catch ex As Exception
			pg = Nothing
			WriteError(18456, 14, "Login failed for user '" & user & "'. " & ErrorText(ex))
			Done(&HFD, 2, 0, 0)
			SendPackets()
			Return False
		End Try
		EnvChange(1, csb.Database, "master")
		Dim p As Long = Begin(&HE3) : B(7) : B(5) : bw.Write(Collation) : B(0) : EndLen(p)
		' The TDS version and server version are fixed, unlike SQL Server, which answers with the
		' version it negotiated.
		p = Begin(&HAD) : B(1) : bw.Write(New Byte() {&H74, 0, 0, 4}) : BStr("Microsoft SQL Server") : bw.Write(New Byte() {16, 0, 0, 0}) : EndLen(p)
		Dim size As Integer = BitConverter.ToInt32(m, 8)
		If size < 512 OrElse size > 32767 Then size = 4096
		EnvChange(4, size.ToString, packetSize.ToString)
		Done(&HFD, 0, 0, 0)
		SendPackets()
		packetSize = size
		Return True
	End Function

	Private Shared Function LoginText(ByVal m As Byte(), ByVal at As Integer) As String
		Return Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2)
	End Function

	' Runs one SQL batch (type 1) or RPC (type 3); an error ends the request with an ERROR token.
	Private Sub Execute(ByVal type As Byte, ByVal m As Byte())
		Dim rpc As Boolean = type = 3
		doneToken = If(rpc, &HFF, &HFD)
		ms.SetLength(0) : lastDone = -1 : mark = 0
		Try
			If rpc Then
				RunRpc(m)
			Else
				Dim h As Integer = If(m.Length >= 4, BitConverter.ToInt32(m, 0), 0)  ' ALL_HEADERS
				If h < 4 OrElse h > m.Length Then h = 0
				RunBatch(Encoding.Unicode.GetString(m, h, m.Length - h), Nothing)
				If lastDone >= 0 AndAlso lastDone + 13 = ms.Length Then
					ms.GetBuffer()(CInt(lastDone) + 1) = CByte(ms.GetBuffer()(CInt(lastDone) + 1) And &HFE)  ' last DONE: no DONE_MORE
				Else
					Done(&HFD, 0, 0, 0)
				End If
			End If
		Catch ex As Exception
			current = Nothing
			ms.SetLength(mark) : ms.Position = mark
			Dim pe As PostgresException = TryCast(ex, PostgresException)
			' Only five PostgreSQL states map to SQL Server numbers, and all others become 50000.
			' Any error ends the whole batch, where SQL Server goes on after statement-level
			' errors such as a key violation.
			Dim num As Integer = 50000
			If pe IsNot Nothing Then
				Select Case pe.SqlState
					Case "23505" : num = 2627
					Case "23503" : num = 547
					Case "42P01" : num = 208
					Case "42703" : num = 207
					Case "42601" : num = 102
				End Select
			End If
			WriteError(num, 16, ErrorText(ex))
			Done(If(rpc, &HFE, &HFD), 2, 0, 0)
		End Try
		SyncLock gate
			If cancelled Then ms.SetLength(0) Else SendPackets()
		End SyncLock
	End Sub

	Private Shared Function ErrorText(ByVal ex As Exception) As String
		If TypeOf ex Is PostgresException Then Return CType(ex, PostgresException).MessageText
		Return ex.Message
	End Function

	' RPC: sp_executesql (statement, declarations, then the typed values) and sp_reset_connection.
	Private Sub RunRpc(ByVal m As Byte())
		Dim p As Integer = BitConverter.ToInt32(m, 0)
		Dim name As String
		Dim nl As Integer = BitConverter.ToUInt16(m, p) : p += 2
		If nl = &HFFFF Then
			name = If(BitConverter.ToUInt16(m, p) = 10, "sp_executesql", "procedure id " & BitConverter.ToUInt16(m, p).ToString)
			p += 2
		Else
			name = Encoding.Unicode.GetString(m, p, nl * 2) : p += nl * 2
		End If
		p += 2
		Dim names As New List(Of String), vals As New List(Of Var)
		Do While p < m.Length AndAlso m(p) <> &H80 AndAlso m(p) <> &HFF
			names.Add(Encoding.Unicode.GetString(m, p + 1, m(p) * 2)) : p += 1 + m(p) * 2 + 1
			vals.Add(ReadValue(m, p))
		Loop
		' Only these two procedures are known. Output parameters are never sent back, as only
		' RETURNSTATUS 0 follows, whereas SQL Server returns a RETURNVALUE for each one.
		If name.EndsWith("sp_reset_connection", StringComparison.OrdinalIgnoreCase) Then
			rowLimit = 0 : noCount = False
		ElseIf name.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) AndAlso vals.Count > 0 Then
			Dim decl As MatchCollection = Regex.Matches(If(vals.Count > 1, Convert.ToString(vals(1).Value), ""), "@[\w@#$]+")
			Dim params As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
			For i As Integer = 2 To vals.Count - 1
				Dim key As String = names(i)
				If key = "" AndAlso i - 2 < decl.Count Then key = decl(i - 2).Value
				If Not key.StartsWith("@") Then key = "@" & key
				params(key) = vals(i)
			Next
			RunBatch(Convert.ToString(vals(0).Value), params)
		Else
			Throw New Exception("Could not find stored procedure '" & name & "'.")
		End If
		B(&H79) : I32(0)  ' RETURNSTATUS
		Done(&HFE, 0, 0, 0)
	End Sub

	' One RPC parameter: TYPE_INFO then the value, as a typed variable.
	Private Shared Function ReadValue(ByVal m As Byte(), ByRef p As Integer) As Var
		Dim t As Integer = m(p) : p += 1
		Dim max As Integer = 0, size As Integer = -1, scale As Integer = 0, data As Byte() = Nothing
		Select Case t
			Case &H1F : size = 0
			Case &H30, &H32 : size = 1
			Case &H34 : size = 2
			Case &H38, &H3A, &H3B, &H7A : size = 4
			Case &H3C, &H3D, &H3E, &H7F : size = 8
			Case &H24, &H26, &H68, &H6D, &H6E, &H6F : max = m(p) : p += 1
			Case &H6A, &H6C : max = m(p) : scale = m(p + 2) : p += 3
			Case &H28
			Case &H29, &H2A : scale = m(p) : p += 1
			Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF
				max = BitConverter.ToUInt16(m, p) : p += 2
				If t = &HA7 OrElse t = &HAF OrElse t = &HE7 OrElse t = &HEF Then p += 5
				size = -2
				If max = &HFFFF Then
					data = ReadPlp(m, p)
				Else
					Dim l As Integer = BitConverter.ToUInt16(m, p) : p += 2
					If l <> &HFFFF Then data = Slice(m, p, l)
				End If
			Case &H22, &H23, &H63
				p += If(t = &H22, 4, 9)
				size = -2
				Dim pl As Integer = m(p) : p += 1
				If pl > 0 Then
					p += pl + 8
					Dim l As Integer = BitConverter.ToInt32(m, p) : p += 4
					data = Slice(m, p, l)
				End If
			Case Else
				Throw New Exception("The parameter type 0x" & t.ToString("X2") & " is not supported.")
		End Select
		If size = -1 Then
			Dim l As Integer = m(p) : p += 1
			If l > 0 Then data = Slice(m, p, l)
		ElseIf size > 0 Then
			data = Slice(m, p, size)
		End If

		Dim v As New Var
		Dim n As Integer = If(data Is Nothing, max, data.Length)
		Select Case t
			Case &H32, &H68
				v.Type = NpgsqlDbType.Boolean
				If data IsNot Nothing Then v.Value = data(0) <> 0
			Case &H30, &H34, &H38, &H7F, &H26
				v.Type = If(n = 8, NpgsqlDbType.Bigint, If(n = 4, NpgsqlDbType.Integer, NpgsqlDbType.Smallint))
				If data IsNot Nothing Then v.Value = If(n = 8, BitConverter.ToInt64(data, 0), If(n = 4, BitConverter.ToInt32(data, 0), If(n = 2, CObj(BitConverter.ToInt16(data, 0)), CShort(data(0)))))
			Case &H3B, &H3E, &H6D
				v.Type = NpgsqlDbType.Double
				If data IsNot Nothing Then v.Value = If(n = 4, CDbl(BitConverter.ToSingle(data, 0)), BitConverter.ToDouble(data, 0))
			Case &H3C, &H7A, &H6E
				v.Type = NpgsqlDbType.Numeric
				If data IsNot Nothing Then v.Value = If(n = 4, BitConverter.ToInt32(data, 0), (CLng(BitConverter.ToInt32(data, 0)) << 32) Or BitConverter.ToUInt32(data, 4)) / 10000D
			Case &H3A, &H3D, &H6F
				v.Type = NpgsqlDbType.Timestamp
				If data IsNot Nothing AndAlso n = 4 Then
					v.Value = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
				ElseIf data IsNot Nothing Then
					v.Value = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddTicks(CLng(BitConverter.ToUInt32(data, 4)) * 100000L \ 3L)
				End If
			Case &H28, &H2A
				v.Type = NpgsqlDbType.Timestamp
				If data IsNot Nothing Then
					Dim d As Integer = data(n - 3) Or (CInt(data(n - 2)) << 8) Or (CInt(data(n - 1)) << 16)
					v.Value = New DateTime(1, 1, 1).AddDays(d).AddTicks(LittleEndian(data, n - 3) * CLng(10 ^ (7 - scale)))
				End If
			Case &H29
				v.Type = NpgsqlDbType.Time
				If data IsNot Nothing Then v.Value = New TimeSpan(LittleEndian(data, n) * CLng(10 ^ (7 - scale)))
			Case &H6A, &H6C
				v.Type = NpgsqlDbType.Numeric
				If data IsNot Nothing Then
					Dim mag(15) As Byte
					Array.Copy(data, 1, mag, 0, Math.Min(n - 1, 12))
					v.Value = New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), data(0) = 0, CByte(scale))
				End If
			Case &H24
				v.Type = NpgsqlDbType.Uuid
				If data IsNot Nothing Then v.Value = New Guid(data)
			Case &HA5, &HAD, &H22
				v.Type = NpgsqlDbType.Bytea
				v.Value = data
			Case &HA7, &HAF, &H23
				v.Type = NpgsqlDbType.Unknown  ' strings: PostgreSQL infers the type, as SQL Server converts
				' Text is decoded as code page 1252 whatever collation the client sent, since the
				' five collation bytes were skipped; SQL Server uses the collation's own code
				' page.
				If data IsNot Nothing Then v.Value = Encoding.GetEncoding(1252).GetString(data)
			Case Else
				v.Type = NpgsqlDbType.Unknown
				If data IsNot Nothing Then v.Value = Encoding.Unicode.GetString(data)
		End Select
		Return v
	End Function

	Private Shared Function Slice(ByVal m As Byte(), ByRef p As Integer, ByVal n As Integer) As Byte()
		Dim r(n - 1) As Byte
		Array.Copy(m, p, r, 0, n)
		p += n
		Return r
	End Function

	Private Shared Function LittleEndian(ByVal d As Byte(), ByVal n As Integer) As Long
		Dim v As Long = 0
		For i As Integer = n - 1 To 0 Step -1
			v = (v << 8) Or d(i)
		Next
		Return v
	End Function

	Private Shared Function ReadPlp(ByVal m As Byte(), ByRef p As Integer) As Byte()
		Dim total As Long = BitConverter.ToInt64(m, p) : p += 8
		If total = -1 Then Return Nothing
		Dim r As New MemoryStream
		Do
			Dim n As Integer = BitConverter.ToInt32(m, p) : p += 4
			If n = 0 Then Exit Do
			r.Write(m, p, n) : p += n
		Loop
		Return r.ToArray()
	End Function

	' COLMETADATA and ROW tokens for a PostgreSQL result, then DONE with the row count. The rows are
	' read first: a bigint with no table column behind it (count(*), sum()) goes as int when it fits.
	Private Sub WriteRows(ByVal r As NpgsqlDataReader)
		Dim schema = r.GetColumnSchema()
		Dim n As Integer = r.FieldCount
		Dim kinds(n - 1) As Char
		For i As Integer = 0 To n - 1
			Dim ft As Type = r.GetFieldType(i)
			kinds(i) = "t"c
			If ft Is GetType(Integer) Then kinds(i) = "i"c
			If ft Is GetType(Long) Then kinds(i) = If(schema(i).TableOID = 0, "i"c, "l"c)
			If ft Is GetType(Short) Then kinds(i) = "s"c
			If ft Is GetType(Boolean) Then kinds(i) = "b"c
			If ft Is GetType(Double) OrElse ft Is GetType(Single) OrElse ft Is GetType(Decimal) Then kinds(i) = "f"c
			If ft Is GetType(DateTime) OrElse ft Is GetType(DateOnly) Then kinds(i) = "d"c
			If ft Is GetType(Byte()) Then kinds(i) = "x"c
		Next
		Dim rows As New List(Of Object())
		Do While (rowLimit = 0 OrElse rows.Count < rowLimit) AndAlso r.Read()
			Dim row(n - 1) As Object
			For i As Integer = 0 To n - 1
				If r.IsDBNull(i) Then Continue For
				Select Case kinds(i)
					Case "f"c : row(i) = r.GetDouble(i)
					Case "d"c : row(i) = r.GetDateTime(i)
					Case "t"c : row(i) = Convert.ToString(r.GetValue(i), CultureInfo.InvariantCulture)
					Case Else : row(i) = r.GetValue(i)
				End Select
				If kinds(i) = "i"c AndAlso TypeOf row(i) Is Long AndAlso (CLng(row(i)) > Integer.MaxValue OrElse CLng(row(i)) < Integer.MinValue) Then kinds(i) = "l"c
			Next
			rows.Add(row)
		Loop
		B(&H81) : U16(n)
		For i As Integer = 0 To n - 1
			' Every column is flagged nullable, decimals go as float, and text or unknown types go
			' as nvarchar(max); SQL Server reports the real nullability, type and length.
			I32(0) : U16(1)  ' user type, nullable
			Select Case kinds(i)
				Case "i"c : B(&H26) : B(4)
				Case "l"c : B(&H26) : B(8)
				Case "s"c : B(&H26) : B(2)
				Case "b"c : B(&H68) : B(1)
				Case "f"c : B(&H6D) : B(8)
				Case "d"c : B(&H6F) : B(8)
				Case "x"c : B(&HA5) : U16(&HFFFF)
				Case Else : B(&HE7) : U16(&HFFFF) : bw.Write(Collation)
			End Select
			BStr(r.GetName(i))
		Next
		For Each row As Object() In rows
			B(&HD1)
			For i As Integer = 0 To n - 1
				Dim v As Object = row(i)
				If v Is Nothing Then
					If kinds(i) = "x"c OrElse kinds(i) = "t"c Then I64(-1) Else B(0)
					Continue For
				End If
				Select Case kinds(i)
					Case "i"c : B(4) : I32(Convert.ToInt32(v))
					Case "l"c : B(8) : I64(Convert.ToInt64(v))
					Case "s"c : B(2) : bw.Write(CShort(v))
					Case "b"c : B(1) : B(If(CBool(v), 1, 0))
					Case "f"c : B(8) : bw.Write(CDbl(v))
					Case "d"c : B(8) : WriteDate(CDate(v))
					Case "x"c : Plp(CType(v, Byte()))
					Case Else : Plp(Encoding.Unicode.GetBytes(CStr(v)))
				End Select
			Next
		Next
		StatementDone(&HC1, rows.Count)
	End Sub

	' datetime: days since 1900-01-01 and 1/300 seconds since midnight.
	Private Sub WriteDate(ByVal d As DateTime)
		If d.Kind = DateTimeKind.Utc Then d = d.ToLocalTime()
		Dim days As Integer = (d.Date - New DateTime(1900, 1, 1)).Days
		Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 3.0 / 100000.0))
		If ticks >= 25920000 Then days += 1 : ticks = 0
		I32(days) : I32(CInt(ticks))
	End Sub

	Private Sub Plp(ByVal data As Byte())
		I64(data.Length)
		If data.Length > 0 Then I32(data.Length) : bw.Write(data)
		I32(0)
	End Sub

	Private Sub StatementDone(ByVal cmd As Integer, ByVal count As Integer)
		Done(doneToken, If(count >= 0 AndAlso Not noCount, &H11, 1), cmd, Math.Max(count, 0))
	End Sub

	Private Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal cmd As Integer, ByVal count As Long)
		lastDone = ms.Position
		B(token) : U16(status) : U16(cmd) : I64(count)
	End Sub

	Private Sub WriteError(ByVal number As Integer, ByVal cls As Integer, ByVal text As String)
		Dim p As Long = Begin(&HAA)
		' The line number is always 1, unlike SQL Server, which gives the line of the failing
		' statement.
		I32(number) : B(1) : B(cls) : U16(text.Length) : Str(text) : BStr("SqlServer") : BStr("") : I32(1)
		EndLen(p)
	End Sub

	Private Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
		Dim p As Long = Begin(&HE3)
		B(type) : BStr(newValue) : BStr(oldValue)
		EndLen(p)
	End Sub

	Private Function Begin(ByVal token As Integer) As Long
		B(token)
		Dim p As Long = ms.Position
		U16(0)
		Return p
	End Function

	Private Sub EndLen(ByVal p As Long)
		Dim e As Long = ms.Position
		ms.Position = p : U16(CInt(e - p - 2)) : ms.Position = e
	End Sub

	Private Sub B(ByVal v As Integer)
		ms.WriteByte(CByte(v And 255))
	End Sub

	Private Sub U16(ByVal v As Integer)
		bw.Write(CUShort(v And &HFFFF))
	End Sub

	Private Sub I32(ByVal v As Integer)
		bw.Write(v)
	End Sub

	Private Sub I64(ByVal v As Long)
		bw.Write(v)
	End Sub

	Private Sub Str(ByVal s As String)
		bw.Write(Encoding.Unicode.GetBytes(s))
	End Sub

	Private Sub BStr(ByVal s As String)
		If s.Length > 255 Then s = s.Substring(0, 255)
		B(s.Length) : Str(s)
	End Sub
End Class
