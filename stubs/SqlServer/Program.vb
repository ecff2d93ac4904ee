' Stands in for Microsoft SQL Server (TDS endpoint over PostgreSQL): settings, listener and start.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
	Public PgHost As String = "127.0.0.1"
	Public PgPort As Integer = 5432

	' SqlServer.config holds key=value lines (ListenPort, PgHost, PgPort); "--port N" overrides ListenPort.
	Function Main(ByVal args As String()) As Integer
		Dim port As Integer = 14330
		Dim settings = ReadSettings()
		If settings.ContainsKey("ListenPort") Then port = CInt(settings("ListenPort"))
		If settings.ContainsKey("PgHost") Then PgHost = settings("PgHost")
		If settings.ContainsKey("PgPort") Then PgPort = CInt(settings("PgPort"))
		For i As Integer = 0 To args.Length - 2
			If args(i) = "--port" Then port = CInt(args(i + 1))
		Next
		Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)

		Dim listener As New TcpListener(IPAddress.Loopback, port)
		listener.Start()
		Console.WriteLine("listening on 127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port.ToString)
		Do
			Dim client As TcpClient = listener.AcceptTcpClient()
			client.NoDelay = True
			Dim session As New TdsSession(client)
			Dim t As New Thread(AddressOf session.Run)
			t.IsBackground = True
			t.Start()
		Loop
	End Function

	' The file is looked for beside the program and in the folders above it, so the one in
	' stubs/SqlServer is found from bin/Debug/net10.0.
	Private Function ReadSettings() As Dictionary(Of String, String)
		Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
		Dim dir As DirectoryInfo = New DirectoryInfo(AppContext.BaseDirectory)
		Do While dir IsNot Nothing
			Dim f As String = Path.Combine(dir.FullName, "SqlServer.config")
			If File.Exists(f) Then
				For Each line As String In File.ReadAllLines(f)
					Dim eq As Integer = line.IndexOf("="c)
					If eq > 0 AndAlso Not line.TrimStart().StartsWith("#") Then result(line.Substring(0, eq).Trim()) = line.Substring(eq + 1).Trim()
				Next
				Exit Do
			End If
			dir = dir.Parent
		Loop
		Return result
	End Function
End Module
