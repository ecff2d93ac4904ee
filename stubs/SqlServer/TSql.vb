' Stands in for Microsoft SQL Server (TDS endpoint over PostgreSQL): the T-SQL that PostgreSQL refuses
' (declare, @variables, if [not] exists, begin/end, else, set rowcount, select @v = ..., a number glued
' to a keyword) is taken here; each plain statement goes to PostgreSQL with @variables bound as parameters.
Imports System.Globalization
Imports System.Text.RegularExpressions

Class Tok
	Public Kind As Char   ' w word, q quoted name, s string, n number, v @variable, p punctuation
	Public Text As String
	Public Start, [Stop] As Integer

	Public Function Isw(ByVal ParamArray words As String()) As Boolean
		If Kind <> "w"c Then Return False
		For Each w As String In words
			If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
		Next
		Return False
	End Function
End Class

Class Var
	Public Type As NpgsqlDbType
	Public Value As Object
End Class

Class Stmt
	Public Kind As String        ' plain, block, if
	Public Toks As List(Of Tok)  ' plain: the statement; if: the condition
	Public Body As New List(Of Stmt)
End Class

Partial Class TdsSession
	Private Shared ReadOnly DollarTag As New Regex("\G\$[A-Za-z_]*\$")
	Private toks As List(Of Tok)
	Private pos As Integer
	Private vars As Dictionary(Of String, Var)

	' The whole batch is parsed before any of it runs.
	Private Sub RunBatch(ByVal sql As String, ByVal params As Dictionary(Of String, Var))
		vars = If(params, New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase))
		toks = Lex(sql)
		pos = 0
		For Each s As Stmt In ParseList(False)
			Exec(s)
		Next
	End Sub

	Private Shared Function Lex(ByVal sql As String) As List(Of Tok)
		Dim list As New List(Of Tok)
		Dim i As Integer = 0, n As Integer = sql.Length
		Do While i < n
			Dim c As Char = sql(i), s As Integer = i, kind As Char = "p"c
			If Char.IsWhiteSpace(c) Then
				i += 1
				Continue Do
			ElseIf c = "-"c AndAlso At(sql, i + 1) = "-"c Then
				i = sql.IndexOf(ChrW(10), i)
				If i < 0 Then i = n
				Continue Do
			ElseIf c = "/"c AndAlso At(sql, i + 1) = "*"c Then
				i = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
				i = If(i < 0, n, i + 2)
				Continue Do
			ElseIf c = "'"c OrElse c = """"c Then
				kind = If(c = "'"c, "s"c, "q"c)
				i += 1
				Do While i < n
					If sql(i) = c Then
						If At(sql, i + 1) <> c Then Exit Do
						i += 1
					End If
					i += 1
				Loop
				i = Math.Min(i + 1, n)
			ElseIf c = "$"c AndAlso Char.IsDigit(At(sql, i + 1)) Then
				i += 1
				Do While Char.IsDigit(At(sql, i)) : i += 1 : Loop
			ElseIf c = "$"c AndAlso DollarTag.Match(sql, i).Success Then
				Dim tag As String = DollarTag.Match(sql, i).Value
				Dim e As Integer = sql.IndexOf(tag, i + tag.Length, StringComparison.Ordinal)
				i = If(e < 0, n, e + tag.Length)
				kind = "s"c
			ElseIf c = "@"c AndAlso (IsIdent(At(sql, i + 1)) OrElse At(sql, i + 1) = "@"c) Then
				kind = "v"c
				i += 1
				Do While IsIdent(At(sql, i)) OrElse At(sql, i) = "@"c OrElse At(sql, i) = "#"c : i += 1 : Loop
			ElseIf Char.IsDigit(c) Then
				kind = "n"c
				Do While Char.IsDigit(At(sql, i)) OrElse At(sql, i) = "."c : i += 1 : Loop
				If Char.ToLower(At(sql, i)) = "e"c AndAlso (Char.IsDigit(At(sql, i + 1)) OrElse ("+-".Contains(At(sql, i + 1)) AndAlso Char.IsDigit(At(sql, i + 2)))) Then
					i += 2
					Do While Char.IsDigit(At(sql, i)) : i += 1 : Loop
				End If
			ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
				kind = "w"c
				Do While IsIdent(At(sql, i)) OrElse At(sql, i) = "$"c OrElse At(sql, i) = "#"c : i += 1 : Loop
			Else
				Dim two As String = If(i + 1 < n, sql.Substring(i, 2), "")
				i += If(two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "::" OrElse two = "||", 2, 1)
			End If
			list.Add(New Tok With {.Kind = kind, .Text = sql.Substring(s, i - s), .Start = s, .Stop = i})
		Loop
		Return list
	End Function

	Private Shared Function At(ByVal s As String, ByVal i As Integer) As Char
		Return If(i < s.Length, s(i), ChrW(0))
	End Function

	Private Shared Function IsIdent(ByVal c As Char) As Boolean
		Return Char.IsLetterOrDigit(c) OrElse c = "_"c
	End Function

	Private Function ParseList(ByVal inBlock As Boolean) As List(Of Stmt)
		Dim list As New List(Of Stmt)
		Do While pos < toks.Count
			If toks(pos).Text = ";" Then
				pos += 1
			ElseIf inBlock AndAlso toks(pos).Isw("end") Then
				pos += 1
				Return list
			Else
				list.Add(ParseOne())
			End If
		Loop
		If inBlock Then Throw New Exception("Incorrect syntax: BEGIN without END.")
		Return list
	End Function

	Private Function ParseOne() As Stmt
		Do While pos < toks.Count AndAlso toks(pos).Text = ";" : pos += 1 : Loop
		If pos >= toks.Count Then Throw New Exception("Incorrect syntax near the end of the batch.")
		Dim s As New Stmt, t As Tok = toks(pos)
		If t.Isw("begin") AndAlso Not (pos + 1 < toks.Count AndAlso toks(pos + 1).Isw("tran", "transaction")) Then
			pos += 1
			s.Kind = "block"
			s.Body = ParseList(True)
		ElseIf t.Isw("if") Then
			pos += 1
			s.Kind = "if"
			s.Toks = Collect(True)
			s.Body.Add(ParseOne())
			Do While pos < toks.Count AndAlso toks(pos).Text = ";" : pos += 1 : Loop
			If pos < toks.Count AndAlso toks(pos).Isw("else") Then
				pos += 1
				s.Body.Add(ParseOne())
			End If
		ElseIf t.Isw("else", "end") Then
			Throw New Exception("Incorrect syntax near '" & t.Text & "'.")
		Else
			s.Kind = "plain"
			s.Toks = Collect(False)
		End If
		Return s
	End Function

	' The tokens of one statement (or an IF condition): up to a keyword at nesting level 0 that
	' starts the next statement, as T-SQL needs no semicolons.
	Private Function Collect(ByVal cond As Boolean) As List(Of Tok)
		Dim list As New List(Of Tok)
		Dim verb As String = If(cond, "", toks(pos).Text.ToLowerInvariant())
		Dim dml As Boolean = cond OrElse Array.IndexOf({"select", "insert", "update", "delete", "with", "set", "declare"}, verb) >= 0
		Dim depth As Integer = 0, cases As Integer = 0
		Dim sawValues, sawSelect, sawSet, sawMain As Boolean
		Dim sawUpdate As Boolean = verb = "update"
		Do While pos < toks.Count
			Dim t As Tok = toks(pos)
			Dim k As String = If(t.Kind = "w"c, t.Text.ToLowerInvariant(), "")
			If depth = 0 AndAlso t.Text = ";" Then Exit Do
			If k = "case" Then cases += 1
			If cases > 0 AndAlso (k = "end" OrElse k = "else") Then
				If k = "end" Then cases -= 1
			ElseIf depth = 0 AndAlso list.Count > 0 AndAlso k <> "" Then
				Dim prev As String = list(list.Count - 1).Text.ToLowerInvariant()
				Dim joins As Boolean = Array.IndexOf({"union", "all", "except", "intersect", "as", "do", "on", "for"}, prev) >= 0
				Dim split As Boolean = False
				Select Case k
					Case "end", "else" : split = True
					Case "begin", "declare", "if" : split = dml OrElse prev = ")"
					Case "select" : split = Not joins AndAlso Not (verb = "insert" AndAlso Not sawValues AndAlso Not sawSelect) AndAlso Not (verb = "with" AndAlso Not sawMain)
					Case "insert", "update", "delete" : split = Not joins AndAlso Not (verb = "with" AndAlso Not sawMain)
					Case "set" : split = Not (sawUpdate AndAlso Not sawSet)
				End Select
				If split AndAlso Not dml AndAlso k <> "end" AndAlso k <> "else" Then split = prev = ")"
				If split Then Exit Do
				If k = "values" Then sawValues = True
				If k = "select" Then sawSelect = True
				If k = "update" Then sawUpdate = True
				If k = "set" Then sawSet = True
				If k = "select" OrElse k = "insert" OrElse k = "update" OrElse k = "delete" Then sawMain = True
			End If
			If t.Text = "(" Then depth += 1
			If t.Text = ")" Then depth -= 1
			list.Add(t)
			pos += 1
		Loop
		If list.Count = 0 Then Throw New Exception("Incorrect syntax near '" & If(pos < toks.Count, toks(pos).Text, "end of batch") & "'.")
		Return list
	End Function

	Private Sub Exec(ByVal s As Stmt)
		If cancelled Then Throw New OperationCanceledException("Operation cancelled by user.")
		mark = ms.Length
		Select Case s.Kind
			Case "block"
				For Each c As Stmt In s.Body
					Exec(c)
				Next
			Case "if"
				Dim ps As New List(Of NpgsqlParameter)
				If Convert.ToInt32(Scalar("select case when " & Build(s.Toks, ps) & " then 1 else 0 end", ps)) = 1 Then
					Exec(s.Body(0))
				ElseIf s.Body.Count > 1 Then
					Exec(s.Body(1))
				End If
			Case Else
				Plain(s.Toks)
		End Select
	End Sub

	Private Sub Plain(ByVal ts As List(Of Tok))
		Dim ps As New List(Of NpgsqlParameter)
		If ts(0).Isw("declare") Then
			DeclareVars(ts)
		ElseIf ts(0).Isw("set") Then
			' set rowcount n, set nocount on|off, set @v = expr; other session options mean nothing here
			If ts.Count > 2 AndAlso ts(1).Isw("rowcount") Then
				' SQL Server's SET ROWCOUNT also caps INSERT, UPDATE and DELETE, but rowLimit here
				' only stops the reading of rows in WriteRows and SelectAssign, so a data change
				' still touches every matching row.
				rowLimit = Convert.ToInt32(If(ts(2).Kind = "v"c, Lookup(ts(2).Text).Value, ts(2).Text))
			ElseIf ts.Count > 2 AndAlso ts(1).Isw("nocount") Then
				noCount = ts(2).Isw("on")
			ElseIf ts.Count > 3 AndAlso ts(1).Kind = "v"c AndAlso ts(2).Text = "=" Then
				Assign(ts(1).Text, Scalar("select " & Build(ts.GetRange(3, ts.Count - 3), ps), ps))
			End If
		ElseIf ts(0).Isw("select") AndAlso ts.Count > 2 AndAlso ts(1).Kind = "v"c AndAlso ts(2).Text = "=" Then
			SelectAssign(ts)
		Else
			Dim code As Integer = 0
			If ts(0).Isw("insert") Then code = &HC3
			If ts(0).Isw("update") Then code = &HC5
			If ts(0).Isw("delete") Then code = &HC4
			Dim sql As String = Build(ts, ps)
			Using cmd As NpgsqlCommand = NewCommand(sql, ps)
				Using r As NpgsqlDataReader = cmd.ExecuteReader()
					If r.FieldCount > 0 Then
						WriteRows(r)
					Else
						r.Close()
						StatementDone(code, r.RecordsAffected)
					End If
				End Using
			End Using
			current = Nothing
		End If
	End Sub

	' declare @a int, @b varchar(3) [= expr], ...
	Private Sub DeclareVars(ByVal ts As List(Of Tok))
		Dim i As Integer = 1
		Do While i < ts.Count
			If ts(i).Kind <> "v"c OrElse i + 1 >= ts.Count Then Throw New Exception("Incorrect syntax near '" & ts(i).Text & "'.")
			Dim v As New Var
			' A second DECLARE of the same name silently replaces the variable, where SQL Server
			' rejects the batch.
			vars(ts(i).Text) = v
			i += 1
			If ts(i).Isw("as") Then i += 1
			' Only the type name is kept, and a length such as varchar(3) is skipped, so a value
			' is never cut to length as SQL Server would cut it, tinyint takes negatives, and date
			' keeps its time part.
			v.Type = PgType(ts(i).Text)
			i += 1
			Dim init As New List(Of Tok), inInit As Boolean = False, depth As Integer = 0
			Do While i < ts.Count
				Dim t As Tok = ts(i)
				i += 1
				If depth = 0 AndAlso t.Text = "," Then Exit Do
				If inInit Then
					init.Add(t)
				ElseIf depth = 0 AndAlso t.Text = "=" Then
					inInit = True
				End If
				If t.Text = "(" Then depth += 1
				If t.Text = ")" Then depth -= 1
			Loop
			If init.Count > 0 Then
				Dim ps As New List(Of NpgsqlParameter)
				v.Value = Coerce(Scalar("select " & Build(init, ps), ps), v.Type)
			End If
		Loop
	End Sub

	' select @v = expr, @w = col from ...: each row read assigns (so with set rowcount 1 and an
	' order by, the first one); no row leaves the variables as they were.
	Private Sub SelectAssign(ByVal ts As List(Of Tok))
		Dim targets As New List(Of String), kept As New List(Of Tok) From {ts(0)}
		Dim depth As Integer = 0, itemStart As Boolean = True, inFrom As Boolean = False
		Dim i As Integer = 1
		Do While i < ts.Count
			Dim t As Tok = ts(i)
			If depth = 0 AndAlso t.Isw("from") Then inFrom = True
			If Not inFrom AndAlso depth = 0 AndAlso itemStart AndAlso t.Kind = "v"c AndAlso i + 1 < ts.Count AndAlso ts(i + 1).Text = "=" Then
				targets.Add(t.Text)
				i += 2
				itemStart = False
				Continue Do
			End If
			itemStart = depth = 0 AndAlso t.Text = ","
			If t.Text = "(" Then depth += 1
			If t.Text = ")" Then depth -= 1
			kept.Add(t)
			i += 1
		Loop
		Dim ps As New List(Of NpgsqlParameter)
		Dim rows As Integer = 0
		Using cmd As NpgsqlCommand = NewCommand(Build(kept, ps), ps)
			Using r As NpgsqlDataReader = cmd.ExecuteReader()
				Do While (rowLimit = 0 OrElse rows < rowLimit) AndAlso r.Read()
					' SQL Server refuses a SELECT that mixes assignments with plain columns, but
					' here it runs, and each target takes the result column at its own index among
					' the items kept.
					For c As Integer = 0 To Math.Min(targets.Count, r.FieldCount) - 1
						Assign(targets(c), r.GetValue(c))
					Next
					rows += 1
				Loop
			End Using
		End Using
		current = Nothing
		StatementDone(&HC1, rows)
	End Sub

	' The statement text for PostgreSQL: @variables become $n parameters, and a number glued to a
	' word ("5and") gets its space.
	Private Function Build(ByVal ts As List(Of Tok), ByVal ps As List(Of NpgsqlParameter)) As String
		Dim sb As New StringBuilder
		Dim index As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
		For i As Integer = 0 To ts.Count - 1
			Dim t As Tok = ts(i)
			If i > 0 AndAlso (t.Start <> ts(i - 1).Stop OrElse (ts(i - 1).Kind = "n"c AndAlso t.Kind = "w"c)) Then sb.Append(" "c)
			If t.Kind = "v"c Then
				Dim v As Var = Lookup(t.Text)
				Dim n As Integer
				If Not index.TryGetValue(t.Text, n) Then
					ps.Add(New NpgsqlParameter With {.NpgsqlDbType = v.Type, .Value = If(v.Value, DBNull.Value)})
					n = ps.Count
					index(t.Text) = n
				End If
				sb.Append("$" & n.ToString)
				' a string parameter of unknown type needs one for "is null"
				If v.Type = NpgsqlDbType.Unknown AndAlso i + 1 < ts.Count AndAlso ts(i + 1).Isw("is") Then sb.Append("::text")
			Else
				sb.Append(t.Text)
			End If
		Next
		Return sb.ToString()
	End Function

	Private Function NewCommand(ByVal sql As String, ByVal ps As List(Of NpgsqlParameter)) As NpgsqlCommand
		Dim cmd As New NpgsqlCommand(sql, pg)
		cmd.Parameters.AddRange(ps.ToArray())
		current = cmd
		Return cmd
	End Function

	Private Function Scalar(ByVal sql As String, ByVal ps As List(Of NpgsqlParameter)) As Object
		Using cmd As NpgsqlCommand = NewCommand(sql, ps)
			Dim v As Object = cmd.ExecuteScalar()
			current = Nothing
			Return If(TypeOf v Is DBNull, Nothing, v)
		End Using
	End Function

	Private Function Lookup(ByVal name As String) As Var
		Dim v As Var = Nothing
		If Not vars.TryGetValue(name, v) Then Throw New Exception("Must declare the scalar variable """ & name & """.")
		Return v
	End Function

	Private Sub Assign(ByVal name As String, ByVal value As Object)
		Dim v As Var = Lookup(name)
		v.Value = Coerce(value, v.Type)
	End Sub

	Private Shared Function PgType(ByVal name As String) As NpgsqlDbType
		Select Case name.ToLowerInvariant()
			Case "int", "integer" : Return NpgsqlDbType.Integer
			Case "bigint" : Return NpgsqlDbType.Bigint
			Case "smallint", "tinyint" : Return NpgsqlDbType.Smallint
			Case "bit" : Return NpgsqlDbType.Boolean
			Case "float", "real" : Return NpgsqlDbType.Double
			Case "decimal", "numeric", "money", "smallmoney" : Return NpgsqlDbType.Numeric
			Case "datetime", "datetime2", "smalldatetime", "date" : Return NpgsqlDbType.Timestamp
			Case "varbinary", "binary", "image" : Return NpgsqlDbType.Bytea
			Case Else : Return NpgsqlDbType.Text
		End Select
	End Function

	Private Shared Function Coerce(ByVal v As Object, ByVal type As NpgsqlDbType) As Object
		If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
		Select Case type
			Case NpgsqlDbType.Integer : Return Convert.ToInt32(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Bigint : Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Smallint : Return Convert.ToInt16(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Boolean : Return Convert.ToBoolean(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Double : Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Numeric : Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Text : Return Convert.ToString(v, CultureInfo.InvariantCulture)
			Case NpgsqlDbType.Timestamp
				Dim d As DateTime = Convert.ToDateTime(v, CultureInfo.InvariantCulture)
				If d.Kind = DateTimeKind.Utc Then d = d.ToLocalTime()
				Return DateTime.SpecifyKind(d, DateTimeKind.Unspecified)
		End Select
		Return v
	End Function
End Class
