' Stand-in for SQL Server used here (TDS front end on SQLite): runs T-SQL statements on SQLite,
' translating the T-SQL that the program and its schema use, and keeps the stored procedures.
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports Mono.Data.Sqlite


    Public Class Tok
        Public Kind As Char          ' w word, s string, p parameter, n number, o operator
        Public Text As String
        Public Space As Boolean      ' whitespace before it
        Public Function Up() As String
            If Kind <> "w"c Then Return Text
            Return Text.Trim("["c, "]"c, """"c).ToUpperInvariant()
        End Function
        Public Function Clone(Optional t As String = Nothing) As Tok
            Return New Tok With {.Kind = Kind, .Text = If(t, Text), .Space = Space}
        End Function
    End Class

    Public Class Proc
        Public Name As String
        Public Params As New List(Of String)                ' lower-case @names in order
        Public Defaults As New Dictionary(Of String, Object)
        Public Body As List(Of Tok)
    End Class

    Public Class Engine
        Private ReadOnly conn As SqliteConnection
        Public ReadOnly Gate As New Object()
        Private noCount As Boolean          ' SET NOCOUNT ON in the running batch or procedure
        Private ReadOnly procs As New Dictionary(Of String, Proc)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(dbFile As String, schemaFile As String)
            Dim isNew = Not File.Exists(dbFile)
            conn = New SqliteConnection("Data Source=" & dbFile)
            conn.Open()
            ' Other processes (the mail stand-in) may read the file too.
            Exec0("PRAGMA busy_timeout = 10000")
            Exec0("PRAGMA journal_mode = WAL")
            Exec0("CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY, source TEXT)")
            If isNew Then
                ' The schema, split at lines that are just GO.
                Dim batch As New StringBuilder()
                For Each line In File.ReadAllLines(schemaFile).Concat({"GO"})
                    If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                        If batch.ToString().Trim() <> "" Then
                            For Each o In Run(batch.ToString(), New Dictionary(Of String, Object))
                                If o.Kind = 2 Then Console.Error.WriteLine("schema: " & o.Message)
                            Next
                        End If
                        batch.Clear()
                    Else
                        batch.AppendLine(line)
                    End If
                Next
            End If
            Using cmd As New SqliteCommand("SELECT source FROM __procs", conn)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        DefineProc(Tokenize(r.GetString(0)), False)
                    End While
                End Using
            End Using
        End Sub

        Private Sub Exec0(sql As String)
            Using cmd As New SqliteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ' ---------- entry points (each takes the database lock) ----------

        Public Function Run(sql As String, params As Dictionary(Of String, Object)) As List(Of Outcome)
            Dim outs As New List(Of Outcome)
            SyncLock Gate
                noCount = False
                Try
                    For Each st In Split(Tokenize(sql))
                        Statement(st, params, outs)
                    Next
                Catch ex As Exception
                    outs.Add(Fail(ex))
                End Try
            End SyncLock
            Return outs
        End Function

        Public Function CallProc(name As String, args As Dictionary(Of String, Object)) As List(Of Outcome)
            Dim outs As New List(Of Outcome)
            SyncLock Gate
                noCount = False
                Try
                    RunProc(name, args, Nothing, outs)
                Catch ex As Exception
                    outs.Add(Fail(ex))
                End Try
            End SyncLock
            Return outs
        End Function

        Private Shared Function Fail(ex As Exception) As Outcome
            Dim msg = ex.Message
            If TypeOf ex Is SqliteException Then msg = msg.Replace(vbCrLf, " ").Replace(vbLf, " ")
            Return New Outcome With {.Kind = 2, .Message = msg}
        End Function

        ' SqlBulkCopy's metadata batch: @@trancount, the table's columns (no rows), their collations.
        Public Function BulkMetadata(table As String) As List(Of Outcome)
            Dim outs As New List(Of Outcome)
            SyncLock Gate
                Dim cols = TableColumns(table)
                If cols.Count = 0 Then
                    outs.Add(New Outcome With {.Kind = 2, .Message = "Invalid object name '" & table & "'."})
                    Return outs
                End If
                Dim tc As New ResultSet()
                ' Reports @@trancount as a fixed 0, and the collation rows below carry null
                ' tds_collation and collation_name for every column. SQL Server sends the
                ' session's real transaction count and each character column's collation.
                tc.Names.Add("") : tc.Kinds.Add(4) : tc.Identity.Add(False) : tc.Rows.Add({CObj(0)})
                outs.Add(New Outcome With {.Kind = 1, .Cmd = &HC1, .Count = 1, .Rows = tc})
                Dim meta As New ResultSet()
                Dim coll As New ResultSet()
                For Each n In {"colid", "name", "tds_collation", "collation_name"}
                    coll.Names.Add(n) : coll.Kinds.Add(If(n = "colid", 4, 3)) : coll.Identity.Add(False)
                Next
                For Each c In cols
                    meta.Names.Add(c.Name)
                    Dim k = DeclKind(c.Decl)
                    If k = 3 AndAlso (c.Decl.Contains("2147483647") OrElse c.Decl.ToLowerInvariant().Contains("text")) Then k = 5
                    If k < 0 Then k = 3
                    meta.Kinds.Add(k) : meta.Identity.Add(c.Identity)
                    coll.Rows.Add({CObj(coll.Rows.Count + 1), c.Name, DBNull.Value, DBNull.Value})
                Next
                outs.Add(New Outcome With {.Kind = 1, .Cmd = &HC1, .Count = 0, .Rows = meta})
                outs.Add(New Outcome With {.Kind = 1, .Cmd = &HC1, .Count = coll.Rows.Count, .Rows = coll})
            End SyncLock
            Return outs
        End Function

        ' Rows of a bulk load, put into the table by the column names the client sent.
        Public Function BulkInsert(table As String, names As List(Of String), rows As List(Of Object()), keepIdentity As Boolean) As List(Of Outcome)
            Dim outs As New List(Of Outcome)
            SyncLock Gate
                Try
                    Dim ident = TableColumns(table).Where(Function(c) c.Identity).Select(Function(c) c.Name).FirstOrDefault()
                    Dim use As New List(Of Integer)
                    For i = 0 To names.Count - 1
                        If keepIdentity OrElse Not String.Equals(names(i), ident, StringComparison.OrdinalIgnoreCase) Then use.Add(i)
                    Next
                    ' Rows go in through ordinary INSERTs, so SQLite triggers fire and CHECK
                    ' constraints apply on every bulk load. SqlBulkCopy by default skips both
                    ' unless FireTriggers or CheckConstraints is set.
                    Dim sql = "INSERT INTO [" & table & "] (" & String.Join(",", use.Select(Function(i) "[" & names(i) & "]")) &
                              ") VALUES (" & String.Join(",", use.Select(Function(i) "@c" & i)) & ")"
                    Using tx = conn.BeginTransaction()
                        For Each row In rows
                            Using cmd As New SqliteCommand(sql, conn, tx)
                                For Each i In use
                                    cmd.Parameters.Add(New SqliteParameter("@c" & i, If(row(i), DBNull.Value)))
                                Next
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        tx.Commit()
                    End Using
                    outs.Add(New Outcome With {.Kind = 0, .Count = rows.Count})
                Catch ex As Exception
                    outs.Add(Fail(ex))
                End Try
            End SyncLock
            Return outs
        End Function

        Private Class ColInfo
            Public Name As String
            Public Decl As String
            Public Identity As Boolean
        End Class

        ' Parameters that an INSERT (column list + VALUES) or an UPDATE ... SET puts straight into
        ' a number column.
        Private Function NumericTargets(st As List(Of Tok)) As HashSet(Of String)
            Dim result As New HashSet(Of String)
            Dim first = st(0).Up()
            Dim pairs As New List(Of Tuple(Of String, Tok))
            Dim table As String = Nothing
            If first = "INSERT" AndAlso st.Count > 3 Then
                Dim i = 1
                If st(i).Up() = "INTO" Then i += 1
                table = st(i).Up()
                If i + 1 >= st.Count OrElse st(i + 1).Text <> "(" Then Return result
                Dim cols = Items(st, i + 1)
                Dim v = FindTop(st, "VALUES", i + 1)
                If v < 0 OrElse v + 1 >= st.Count Then Return result
                Dim vals = Items(st, v + 1)
                For k = 0 To Math.Min(cols.Count, vals.Count) - 1
                    If cols(k).Count = 1 AndAlso vals(k).Count = 1 Then pairs.Add(Tuple.Create(cols(k)(0).Up(), vals(k)(0)))
                Next
            ElseIf first = "UPDATE" AndAlso st.Count > 3 Then
                table = st(1).Up()
                Dim setAt = FindTop(st, "SET", 1)
                If setAt < 0 Then Return result
                For k = setAt + 1 To st.Count - 3
                    If st(k).Kind = "w"c AndAlso st(k + 1).Text = "=" AndAlso st(k + 2).Kind = "p"c AndAlso
                       (k + 3 >= st.Count OrElse st(k + 3).Text = "," OrElse st(k + 3).Up() = "WHERE") Then
                        pairs.Add(Tuple.Create(st(k).Up(), st(k + 2)))
                    End If
                Next
            End If
            If pairs.Count = 0 Then Return result
            Dim kinds As Dictionary(Of String, Integer) = Nothing
            If Not colKinds.TryGetValue(table, kinds) Then
                kinds = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                For Each c In TableColumns(table.Trim("["c, "]"c))
                    kinds(c.Name) = DeclKind(c.Decl)
                Next
                colKinds(table) = kinds
            End If
            For Each pr In pairs
                Dim k As Integer
                If pr.Item2.Kind = "p"c AndAlso kinds.TryGetValue(pr.Item1, k) AndAlso (k = 2 OrElse k = 4 OrElse k = 8) Then
                    result.Add(pr.Item2.Text.ToLowerInvariant())
                End If
            Next
            Return result
        End Function
        Private ReadOnly colKinds As New Dictionary(Of String, Dictionary(Of String, Integer))(StringComparer.OrdinalIgnoreCase)

        ' The comma-separated items of the parenthesized list that starts at st(open).
        Private Shared Function Items(st As List(Of Tok), open As Integer) As List(Of List(Of Tok))
            Dim list As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim depth = 0
            For i = open To st.Count - 1
                Dim t = st(i)
                If t.Text = "(" Then depth += 1 : If depth = 1 Then Continue For
                If t.Text = ")" Then depth -= 1 : If depth = 0 Then Exit For
                If depth = 1 AndAlso t.Text = "," Then list.Add(cur) : cur = New List(Of Tok) : Continue For
                cur.Add(t)
            Next
            list.Add(cur)
            Return list
        End Function

        Private Function TableColumns(table As String) As List(Of ColInfo)
            Dim list As New List(Of ColInfo)
            Using cmd As New SqliteCommand("PRAGMA table_info([" & table & "])", conn)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim decl = If(r.IsDBNull(2), "", r.GetString(2))
                        list.Add(New ColInfo With {.Name = r.GetString(1), .Decl = decl,
                                 .Identity = Convert.ToInt64(r.GetValue(5)) > 0 AndAlso decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase)})
                    End While
                End Using
            End Using
            Return list
        End Function

        ' ---------- statements ----------

        Private Sub Statement(st As List(Of Tok), params As Dictionary(Of String, Object), outs As List(Of Outcome))
            If st.Count = 0 Then Return
            Dim first = st(0).Up()
            Select Case first
                Case "SET"
                    ' Only SET NOCOUNT has an effect. Every other SET, including SET @variable =
                    ' value, is accepted and does nothing, whereas SQL Server applies the option
                    ' or assigns the variable.
                    If st.Count > 2 AndAlso st(1).Up() = "NOCOUNT" Then noCount = (st(2).Up() = "ON")
                    Return
                ' A statement headed by one of these words is dropped. There are no transactions,
                ' so ROLLBACK undoes nothing. RETURN does not leave a running procedure, whose
                ' remaining statements still execute. PRINT sends no message. All of this differs
                ' from SQL Server.
                Case "GO", "USE", "PRINT", "BEGIN", "END", "COMMIT", "ROLLBACK", "RETURN"
                    Return
                Case "CREATE"
                    Dim second = If(st.Count > 1, st(1).Up(), "")
                    If second = "PROC" OrElse second = "PROCEDURE" Then DefineProc(st, True) : Return
                    If second = "TABLE" Then colKinds.Clear() : Execute(CreateTable(st), params, outs) : Return
                Case "ALTER"
                    If st.Count > 1 AndAlso (st(1).Up() = "PROC" OrElse st(1).Up() = "PROCEDURE") Then DefineProc(st, True) : Return
                Case "EXEC", "EXECUTE"
                    ExecStatement(st, params, outs) : Return
            End Select
            Execute(st, params, outs)
        End Sub

        ' Translates one statement, binds its parameters and runs it on SQLite.
        Private Sub Execute(st As List(Of Tok), params As Dictionary(Of String, Object), outs As List(Of Outcome))
            st = Translate(st, params)
            Dim first = st(0).Up()
            Dim binds As New Dictionary(Of String, Object)
            Dim numeric = NumericTargets(st)
            For Each t In st
                If t.Kind = "p"c AndAlso Not t.Text.StartsWith("@@") Then
                    Dim key = t.Text.ToLowerInvariant()
                    t.Text = key
                    Dim v As Object = Nothing
                    ' A variable the batch was not given binds as NULL instead of failing, whereas
                    ' SQL Server stops with a must-declare-the-scalar-variable error.
                    If Not params.TryGetValue(key, v) Then v = DBNull.Value
                    ' SQL Server stores an empty string sent for a number column as 0.
                    If numeric.Contains(key) AndAlso TypeOf v Is String AndAlso CStr(v).Trim() = "" Then v = 0L
                    binds(key) = If(v, DBNull.Value)
                End If
            Next
            Using cmd As New SqliteCommand(Join(st), conn)
                For Each kv In binds
                    cmd.Parameters.Add(New SqliteParameter(kv.Key, kv.Value))
                Next
                If first = "SELECT" OrElse first = "PRAGMA" OrElse first = "WITH" OrElse first = "VALUES" Then
                    Using r = cmd.ExecuteReader()
                        Dim rs = ReadAll(r)
                        outs.Add(New Outcome With {.Kind = 1, .Cmd = &HC1, .Count = rs.Rows.Count, .Rows = rs})
                    End Using
                Else
                    Dim n = cmd.ExecuteNonQuery()
                    Dim code = 0
                    Select Case first
                        Case "INSERT" : code = &HC3
                        Case "DELETE" : code = &HC4
                        Case "UPDATE" : code = &HC5
                    End Select
                    outs.Add(New Outcome With {.Kind = 0, .Cmd = code, .Count = If(code = 0 OrElse noCount, -1, n)})
                End If
            End Using
        End Sub

        ' Column types from the declared types (integer types as int/bigint; float, real, money,
        ' decimal, numeric as float; the rest nvarchar), computed columns from their values.
        Private Function ReadAll(r As SqliteDataReader) As ResultSet
            ' The reported column types differ from SQL Server's. Datetime and date columns come
            ' back as text; money, decimal and numeric come back as float; bit, tinyint and
            ' smallint come back as int. This happens because DeclKind folds declared types into
            ' these few kinds.
            Dim rs As New ResultSet()
            Dim n = r.FieldCount
            Dim decl(n - 1) As Integer
            For i = 0 To n - 1
                rs.Names.Add(r.GetName(i))
                decl(i) = -1
                Try
                    decl(i) = DeclKind(r.GetDataTypeName(i))
                Catch
                End Try
            Next
            While r.Read()
                Dim row(n - 1) As Object
                For i = 0 To n - 1
                    Dim v = r.GetValue(i)
                    If TypeOf v Is DateTime Then v = TdsReader.DateText(CDate(v))
                    If TypeOf v Is Boolean Then v = If(CBool(v), 1L, 0L)
                    row(i) = v
                Next
                rs.Rows.Add(row)
            End While
            For i = 0 To n - 1
                Dim k = decl(i)
                Dim need = 0
                For Each row In rs.Rows
                    Dim v = row(i)
                    If TypeOf v Is DBNull Then Continue For
                    Dim c As Integer
                    If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                        c = If(CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue, 8, 4)
                    ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                        c = 2
                    ElseIf TypeOf v Is String AndAlso k >= 0 AndAlso k <> 3 Then
                        Dim s = CStr(v).Trim()
                        Dim l As Long, d As Double
                        If s = "" OrElse Long.TryParse(s, l) Then
                            c = If(l > Integer.MaxValue OrElse l < Integer.MinValue, 8, 4)
                        ElseIf Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
                            c = 2
                        Else
                            c = 3
                        End If
                    Else
                        c = 3
                    End If
                    need = Combine(need, c)
                Next
                If k = 3 Then
                    need = 3
                ElseIf k >= 0 Then
                    need = Combine(k, need)
                ElseIf need = 0 Then
                    need = 3
                End If
                For Each row In rs.Rows
                    Dim v = row(i)
                    If TypeOf v Is DBNull Then Continue For
                    Select Case need
                        Case 4, 8
                            If TypeOf v Is String Then
                                v = If(CStr(v).Trim() = "", 0L, Long.Parse(CStr(v).Trim()))
                            End If
                            row(i) = If(need = 4, CObj(CInt(v)), CObj(CLng(v)))
                        Case 2
                            If TypeOf v Is String Then
                                Dim s = CStr(v).Trim()
                                row(i) = If(s = "", 0.0, Double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture))
                            Else
                                row(i) = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                            End If
                        Case Else
                            If TypeOf v Is Byte() Then
                                row(i) = Encoding.UTF8.GetString(CType(v, Byte()))
                            Else
                                row(i) = Convert.ToString(v, CultureInfo.InvariantCulture)
                            End If
                    End Select
                Next
                Dim col = i
                If need = 3 AndAlso rs.Rows.Any(Function(x) TypeOf x(col) Is String AndAlso CStr(x(col)).Length > 4000) Then need = 5
                rs.Kinds.Add(need) : rs.Identity.Add(False)
            Next
            Return rs
        End Function

        ' int(4) < bigint(8) < float(2) < text(3), as the wider type of two.
        Private Shared Function Combine(a As Integer, b As Integer) As Integer
            Dim rank = Function(k As Integer) Array.IndexOf({0, 4, 8, 2, 3}, k)
            Return If(rank(a) >= rank(b), a, b)
        End Function

        Private Shared Function DeclKind(decl As String) As Integer
            If decl Is Nothing Then Return -1
            Dim d = decl.ToLowerInvariant()
            Dim p = d.IndexOf("("c)
            If p >= 0 Then d = d.Substring(0, p)
            d = d.Trim()
            Select Case d
                Case "bigint" : Return 8
                Case "int", "integer", "smallint", "tinyint", "bit" : Return 4
                Case "float", "real", "money", "smallmoney", "decimal", "numeric", "double" : Return 2
                Case "nvarchar", "varchar", "char", "nchar", "text", "ntext", "datetime", "date", "smalldatetime",
                     "datetime2", "time", "uniqueidentifier", "xml", "sysname"
                    Return 3
            End Select
            Return -1
        End Function

        ' ---------- stored procedures ----------

        Private Sub DefineProc(st As List(Of Tok), store As Boolean)
            Dim p As New Proc()
            Dim i = 2
            Dim nameToks As New List(Of Tok)
            While i < st.Count AndAlso (st(i).Kind = "w"c OrElse st(i).Text = ".") AndAlso st(i).Up() <> "AS"
                nameToks.Add(st(i)) : i += 1
            End While
            p.Name = ObjectName(Join(nameToks))
            Dim depth = 0
            Dim current As String = Nothing
            While i < st.Count AndAlso Not (depth = 0 AndAlso st(i).Up() = "AS")
                Dim t = st(i)
                If t.Text = "(" Then depth += 1
                If t.Text = ")" Then depth -= 1
                If t.Kind = "p"c AndAlso (current Is Nothing OrElse (i > 0 AndAlso st(i - 1).Text = ",") OrElse depth = 1 AndAlso st(i - 1).Text = "(") Then
                    current = t.Text.ToLowerInvariant()
                    p.Params.Add(current)
                ElseIf t.Text = "=" AndAlso current IsNot Nothing AndAlso i + 1 < st.Count Then
                    Dim v = st(i + 1)
                    Dim neg = False
                    If v.Text = "-" AndAlso i + 2 < st.Count Then v = st(i + 2) : neg = True
                    p.Defaults(current) = Literal(v, neg)
                End If
                i += 1
            End While
            Dim body = st.Skip(i + 1).ToList()
            If body.Count > 1 AndAlso body(0).Up() = "BEGIN" AndAlso body(body.Count - 1).Up() = "END" Then
                body = body.Skip(1).Take(body.Count - 2).ToList()
            End If
            p.Body = body
            procs(p.Name) = p
            If store Then
                Using cmd As New SqliteCommand("INSERT OR REPLACE INTO __procs (name, source) VALUES (@n, @s)", conn)
                    cmd.Parameters.Add(New SqliteParameter("@n", p.Name))
                    cmd.Parameters.Add(New SqliteParameter("@s", Join(st)))
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Sub

        Private Shared Function Literal(t As Tok, neg As Boolean) As Object
            If t.Kind = "s"c Then Return t.Text.Substring(1, t.Text.Length - 2).Replace("''", "'")
            If t.Kind = "n"c Then
                Dim l As Long, d As Double
                If Long.TryParse(t.Text, l) Then Return If(neg, -l, l)
                If Double.TryParse(t.Text, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return If(neg, -d, d)
            End If
            Return DBNull.Value
        End Function

        Public Shared Function ObjectName(s As String) As String
            Dim parts = s.Split("."c)
            ' Only the last dotted part is kept, so the schema and database parts of a procedure
            ' name are ignored. Same-named procedures in different schemas therefore share one
            ' entry, unlike SQL Server.
            Return parts(parts.Length - 1).Trim().Trim("["c, "]"c, """"c)
        End Function

        Private Sub RunProc(name As String, args As Dictionary(Of String, Object), positional As List(Of Object), outs As List(Of Outcome))
            Dim p As Proc = Nothing
            If Not procs.TryGetValue(ObjectName(name), p) Then Throw New Exception("Could not find stored procedure '" & name & "'.")
            Dim vals As New Dictionary(Of String, Object)
            For k = 0 To p.Params.Count - 1
                Dim pn = p.Params(k)
                Dim v As Object = Nothing
                ' Named arguments that match none of the procedure's parameters are ignored, and
                ' surplus positional ones are dropped, where SQL Server rejects the call.
                If args IsNot Nothing AndAlso args.TryGetValue(pn, v) Then
                ElseIf positional IsNot Nothing AndAlso k < positional.Count Then
                    v = positional(k)
                ElseIf Not p.Defaults.TryGetValue(pn, v) Then
                    ' A parameter with neither an argument nor a default runs as NULL. SQL Server
                    ' instead refuses the call because the procedure expects a parameter that was
                    ' not supplied.
                    v = DBNull.Value
                End If
                vals(pn) = v
            Next
            Dim saved = noCount
            For Each st In Split(p.Body.Select(Function(t) t.Clone()).ToList())
                Statement(st, vals, outs)
            Next
            noCount = saved
        End Sub

        ' EXEC name @a = value, ... or EXEC name value, ...
        Private Sub ExecStatement(st As List(Of Tok), params As Dictionary(Of String, Object), outs As List(Of Outcome))
            Dim i = 1
            Dim nameToks As New List(Of Tok)
            While i < st.Count AndAlso (st(i).Kind = "w"c OrElse st(i).Text = ".")
                nameToks.Add(st(i)) : i += 1
            End While
            Dim named As New Dictionary(Of String, Object)
            Dim positional As New List(Of Object)
            While i < st.Count
                Dim pname As String = Nothing
                If st(i).Kind = "p"c AndAlso i + 1 < st.Count AndAlso st(i + 1).Text = "=" Then
                    pname = st(i).Text.ToLowerInvariant() : i += 2
                End If
                Dim neg = False
                If st(i).Text = "-" Then neg = True : i += 1
                Dim v As Object
                If st(i).Kind = "p"c Then
                    v = Nothing
                    If Not params.TryGetValue(st(i).Text.ToLowerInvariant(), v) Then v = DBNull.Value
                Else
                    ' An argument written as a word, such as DEFAULT, becomes NULL here, whereas
                    ' SQL Server's EXEC with DEFAULT passes the parameter's declared default.
                    v = Literal(st(i), neg)
                End If
                i += 1
                If pname Is Nothing Then positional.Add(v) Else named(pname) = v
                If i < st.Count AndAlso st(i).Text = "," Then i += 1
                ' OUTPUT and OUT markers are skipped and nothing is written back, so after EXEC
                ' the caller's variable keeps its old value, unlike SQL Server output parameters.
                While i < st.Count AndAlso st(i).Kind = "w"c AndAlso (st(i).Up() = "OUTPUT" OrElse st(i).Up() = "OUT")
                    i += 1
                End While
            End While
            RunProc(Join(nameToks), named, positional, outs)
        End Sub

        ' ---------- T-SQL to SQLite ----------

        Public Shared Function Tokenize(sql As String) As List(Of Tok)
            Dim list As New List(Of Tok)
            Dim i = 0
            Dim space = False
            Dim n = sql.Length
            While i < n
                Dim c = sql(i)
                Dim start = i
                Dim kind As Char = "o"c
                If Char.IsWhiteSpace(c) Then
                    space = True : i += 1 : Continue While
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                    While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                    space = True : Continue While
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                    Dim e = sql.IndexOf("*/", i + 2)
                    i = If(e < 0, n, e + 2) : space = True : Continue While
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1 : start = i
                    i += 1
                    While i < n
                        If sql(i) = "'"c Then
                            If i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 2 : Continue While
                            Exit While
                        End If
                        i += 1
                    End While
                    i = Math.Min(i + 1, n) : kind = "s"c
                ElseIf c = "["c Then
                    Dim e = sql.IndexOf("]"c, i)
                    i = If(e < 0, n, e + 1) : kind = "w"c
                ElseIf c = """"c Then
                    Dim e = sql.IndexOf(""""c, i + 1)
                    i = If(e < 0, n, e + 1) : kind = "w"c
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                    While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "$"c OrElse sql(i) = "#"c) : i += 1 : End While
                    kind = "w"c
                ElseIf c = "@"c Then
                    i += 1
                    If i < n AndAlso sql(i) = "@"c Then i += 1
                    While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "$"c OrElse sql(i) = "#"c) : i += 1 : End While
                    kind = "p"c
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c OrElse
                          ((sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c)))
                        If sql(i) = "e"c OrElse sql(i) = "E"c Then i += 1
                        i += 1
                    End While
                    kind = "n"c
                ElseIf i + 1 < n AndAlso {"<>", "!=", "<=", ">=", "||", "!<", "!>"}.Contains(sql.Substring(i, 2)) Then
                    i += 2
                Else
                    i += 1
                End If
                list.Add(New Tok With {.Kind = kind, .Text = sql.Substring(start, i - start), .Space = space})
                space = False
            End While
            Return list
        End Function

        Public Shared Function Join(toks As IEnumerable(Of Tok)) As String
            Dim sb As New StringBuilder()
            For Each t In toks
                If sb.Length > 0 AndAlso (t.Space OrElse (t.Kind <> "o"c AndAlso sb.Length > 0 AndAlso (Char.IsLetterOrDigit(sb(sb.Length - 1)) OrElse sb(sb.Length - 1) = "'"c))) Then sb.Append(" "c)
                sb.Append(t.Text)
            Next
            Return sb.ToString()
        End Function

        ' Splits a batch into statements: at semicolons, and at a statement keyword at the top level.
        Public Shared Function Split(toks As List(Of Tok)) As List(Of List(Of Tok))
            Dim result As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim depth = 0
            Dim starters = {"SELECT", "INSERT", "UPDATE", "DELETE", "TRUNCATE", "EXEC", "EXECUTE", "SET", "CREATE", "DROP", "ALTER", "GO", "PRINT", "USE", "COMMIT", "ROLLBACK", "RETURN"}
            For Each t In toks
                Dim inRoutine = cur.Count > 1 AndAlso (cur(0).Up() = "CREATE" OrElse cur(0).Up() = "ALTER") AndAlso
                                {"PROC", "PROCEDURE", "VIEW", "TRIGGER", "FUNCTION"}.Contains(cur(1).Up())
                If t.Text = ";" AndAlso depth = 0 AndAlso Not inRoutine Then
                    If cur.Count > 0 Then result.Add(cur)
                    cur = New List(Of Tok)
                    Continue For
                End If
                If t.Text = "(" Then depth += 1
                If t.Text = ")" Then depth -= 1
                If depth = 0 AndAlso t.Kind = "w"c AndAlso cur.Count > 0 AndAlso starters.Contains(t.Up()) Then
                    Dim head = cur(0).Up()
                    Dim prev = cur(cur.Count - 1).Up()
                    Dim w = t.Up()
                    Dim sameStatement =
                        (head = "CREATE" AndAlso cur.Count > 1 AndAlso {"PROC", "PROCEDURE", "VIEW", "TRIGGER", "FUNCTION"}.Contains(cur(1).Up())) OrElse
                        (head = "ALTER" AndAlso cur.Count > 1 AndAlso {"PROC", "PROCEDURE"}.Contains(cur(1).Up())) OrElse
                        (w = "SELECT" AndAlso {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(prev)) OrElse
                        (w = "SELECT" AndAlso head = "INSERT" AndAlso Not cur.Any(Function(x) x.Up() = "VALUES" OrElse x.Up() = "SELECT")) OrElse
                        (w = "SET" AndAlso head = "UPDATE" AndAlso Not cur.Any(Function(x) x.Up() = "SET")) OrElse
                        (w = "DELETE" AndAlso prev = "ON") OrElse (w = "UPDATE" AndAlso prev = "ON")
                    If Not sameStatement Then
                        result.Add(cur)
                        cur = New List(Of Tok)
                    End If
                End If
                cur.Add(t)
            Next
            If cur.Count > 0 Then result.Add(cur)
            Return result
        End Function

        Private Shared Function W(text As String, Optional space As Boolean = True) As Tok
            Return New Tok With {.Kind = "w"c, .Text = text, .Space = space}
        End Function

        Private Shared Function FindTop(st As List(Of Tok), word As String, from As Integer) As Integer
            Dim depth = 0
            For i = from To st.Count - 1
                If st(i).Text = "(" Then depth += 1
                If st(i).Text = ")" Then depth -= 1
                If depth = 0 AndAlso st(i).Kind = "w"c AndAlso st(i).Up() = word Then Return i
            Next
            Return -1
        End Function

        Private Function Translate(src As List(Of Tok), params As Dictionary(Of String, Object)) As List(Of Tok)
            Dim st As New List(Of Tok)
            For i = 0 To src.Count - 1
                Dim t = src(i)
                Dim u = t.Up()
                ' dbo. prefixes
                If t.Kind = "w"c AndAlso u = "DBO" AndAlso i + 1 < src.Count AndAlso src(i + 1).Text = "." Then Continue For
                If t.Text = "." AndAlso i > 0 AndAlso src(i - 1).Up() = "DBO" AndAlso src(i - 1).Kind = "w"c Then Continue For
                If t.Kind = "w"c AndAlso i + 1 < src.Count AndAlso src(i + 1).Text = "(" Then
                    Select Case u
                        Case "ISNULL" : t = t.Clone("IFNULL")
                        Case "LEN" : t = t.Clone("LENGTH")
                        ' SQL Server's SCOPE_IDENTITY is per session and per scope.
                        ' last_insert_rowid reads this engine's single shared connection instead,
                        ' so it gives the last rowid inserted by any caller, trigger inserts
                        ' included.
                        Case "SCOPE_IDENTITY" : t = t.Clone("last_insert_rowid")
                        Case "GETDATE"
                            t = t.Clone("strftime('%Y-%m-%d %H:%M:%f','now','localtime')")
                            st.Add(t) : i += 2 : Continue For   ' the "()" is dropped
                    End Select
                End If
                If t.Kind = "p"c AndAlso t.Text.StartsWith("@@") Then
                    Select Case t.Text.ToUpperInvariant()
                        Case "@@IDENTITY" : t = New Tok With {.Kind = "w"c, .Text = "last_insert_rowid()", .Space = t.Space}
                        ' changes() counts only rows changed by the last INSERT, UPDATE or DELETE,
                        ' whereas SQL Server's @@ROWCOUNT also counts the rows a SELECT returned.
                        Case "@@ROWCOUNT" : t = New Tok With {.Kind = "w"c, .Text = "changes()", .Space = t.Space}
                        ' Every other @@ variable, @@TRANCOUNT and @@ERROR among them, reads as
                        ' the constant 0 here rather than the value SQL Server would report.
                        Case Else : t = New Tok With {.Kind = "n"c, .Text = "0", .Space = t.Space}
                    End Select
                End If
                ' (max) sizes
                If t.Text = "(" AndAlso i + 2 < src.Count AndAlso src(i + 1).Up() = "MAX" AndAlso src(i + 2).Text = ")" Then
                    st.Add(t) : st.Add(New Tok With {.Kind = "n"c, .Text = "2147483647"}) : st.Add(src(i + 2).Clone())
                    i += 2 : Continue For
                End If
                If t.Text = "+" Then
                    Dim prev = If(st.Count > 0, st(st.Count - 1), Nothing)
                    Dim nxt = If(i + 1 < src.Count, src(i + 1), Nothing)
                    If IsLiteral(prev) OrElse IsLiteral(nxt) OrElse (IsText(prev, params) AndAlso IsText(nxt, params)) Then t = t.Clone("||")
                End If
                st.Add(t.Clone())
            Next
            If st.Count = 0 Then Return st
            Dim first = st(0).Up()
            ' truncate table T -> delete from T
            If first = "TRUNCATE" AndAlso st.Count > 2 Then
                ' Rewritten as DELETE, which leaves SQLite's AUTOINCREMENT counter in place.
                ' Identity values therefore continue past the highest one used instead of
                ' restarting at the seed, as they would after TRUNCATE TABLE in SQL Server.
                st = {W("DELETE", False), W("FROM")}.Concat(st.Skip(2)).ToList()
            End If
            ' select [distinct] top n / top(n) ... -> ... LIMIT n
            If first = "SELECT" Then
                Dim k = 1
                If st.Count > 1 AndAlso st(1).Up() = "DISTINCT" Then k = 2
                If st.Count > k + 1 AndAlso st(k).Up() = "TOP" Then
                    Dim nTok As Tok, cnt As Integer
                    If st(k + 1).Text = "(" Then nTok = st(k + 2) : cnt = 4 Else nTok = st(k + 1) : cnt = 2
                    st.RemoveRange(k, cnt)
                    st.Add(W("LIMIT")) : st.Add(nTok.Clone())
                    st(st.Count - 1).Space = True
                End If
            End If
            ' update top(n) T set ... where ... -> update T set ... where rowid in (select rowid from T where ... limit n)
            If (first = "UPDATE" OrElse first = "DELETE") AndAlso st.Count > 2 AndAlso st(1).Up() = "TOP" Then
                Dim nTok As Tok, cnt As Integer
                If st(2).Text = "(" Then nTok = st(3) : cnt = 4 Else nTok = st(2) : cnt = 2
                st.RemoveRange(1, cnt)
                If first = "DELETE" AndAlso st(1).Up() <> "FROM" Then st.Insert(1, W("FROM"))
                Dim table = st(1 + If(first = "DELETE", 1, 0))
                Dim wh = FindTop(st, "WHERE", 2)
                Dim cond As New List(Of Tok)
                If wh >= 0 Then
                    cond = st.Skip(wh + 1).ToList()
                    st.RemoveRange(wh, st.Count - wh)
                End If
                st.Add(W("WHERE")) : st.Add(W("rowid")) : st.Add(W("IN")) : st.Add(New Tok With {.Kind = "o"c, .Text = "(", .Space = True})
                st.Add(W("SELECT", False)) : st.Add(W("rowid")) : st.Add(W("FROM")) : st.Add(table.Clone()) : st(st.Count - 1).Space = True
                If cond.Count > 0 Then st.Add(W("WHERE")) : st.AddRange(cond)
                st.Add(W("LIMIT")) : st.Add(nTok.Clone()) : st(st.Count - 1).Space = True
                st.Add(New Tok With {.Kind = "o"c, .Text = ")"})
            End If
            Return st
        End Function

        Private Shared Function IsLiteral(t As Tok) As Boolean
            Return t IsNot Nothing AndAlso t.Kind = "s"c
        End Function

        Private Shared Function IsText(t As Tok, params As Dictionary(Of String, Object)) As Boolean
            If t Is Nothing Then Return False
            If t.Kind = "s"c Then Return True
            If t.Kind = "p"c Then
                Dim v As Object = Nothing
                Return params.TryGetValue(t.Text.ToLowerInvariant(), v) AndAlso TypeOf v Is String
            End If
            Return False
        End Function

        ' CREATE TABLE: IDENTITY(1,1) -> INTEGER PRIMARY KEY AUTOINCREMENT, text columns COLLATE NOCASE,
        ' dates kept as text, SQL Server-only clauses dropped.
        Private Function CreateTable(st As List(Of Tok)) As List(Of Tok)
            Dim open = st.FindIndex(Function(t) t.Text = "(")
            If open < 0 Then Return st
            Dim depth = 0, close = -1
            For i = open To st.Count - 1
                If st(i).Text = "(" Then depth += 1
                If st(i).Text = ")" Then depth -= 1 : If depth = 0 Then close = i : Exit For
            Next
            Dim defs As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            depth = 0
            For i = open + 1 To close - 1
                If st(i).Text = "(" Then depth += 1
                If st(i).Text = ")" Then depth -= 1
                If depth = 0 AndAlso st(i).Text = "," Then defs.Add(cur) : cur = New List(Of Tok) : Continue For
                cur.Add(st(i))
            Next
            If cur.Count > 0 Then defs.Add(cur)
            Dim identityCol As String = Nothing
            Dim outDefs As New List(Of List(Of Tok))
            For Each d In defs
                If d.Count = 0 Then Continue For
                Dim rest As New List(Of Tok)
                Dim k = 0
                Dim u0 = d(0).Up()
                If {"CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX"}.Contains(u0) Then
                    outDefs.Add(Clean(d))
                    Continue For
                End If
                Dim col As New List(Of Tok) From {d(0)}
                Dim typeName = If(d.Count > 1, d(1).Up().ToLowerInvariant(), "")
                k = 2
                Dim typeToks As New List(Of Tok)
                If d.Count > 1 Then typeToks.Add(W(typeName))
                If k < d.Count AndAlso d(k).Text = "(" Then
                    While k < d.Count
                        typeToks.Add(d(k)) : k += 1
                        If d(k - 1).Text = ")" Then Exit While
                    End While
                End If
                rest = Clean(d.Skip(k).ToList())
                Dim idx = rest.FindIndex(Function(t) t.Up() = "IDENTITY")
                If idx >= 0 Then
                    Dim e = idx + 1
                    If e < rest.Count AndAlso rest(e).Text = "(" Then
                        While e < rest.Count AndAlso rest(e).Text <> ")" : e += 1 : End While
                        e += 1
                    End If
                    rest.RemoveRange(idx, e - idx)
                    Dim pk = rest.FindIndex(Function(t) t.Up() = "PRIMARY")
                    If pk >= 0 Then rest.RemoveRange(pk, 2)
                    identityCol = d(0).Up()
                    ' The seed and increment are dropped. A column declared IDENTITY(1000,10)
                    ' still numbers its rows 1, 2, 3 as SQLite's AUTOINCREMENT does, not 1000,
                    ' 1010, 1020 as SQL Server would.
                    col.Add(W("INTEGER PRIMARY KEY AUTOINCREMENT"))
                Else
                    Select Case typeName
                        Case "datetime", "date", "smalldatetime", "datetime2", "time", "datetimeoffset"
                            ' Date and time columns are stored as nvarchar(30) text, so they sort
                            ' and compare as strings rather than as SQL Server datetime values.
                            col.Add(W("nvarchar(30)"))
                        Case Else
                            col.AddRange(typeToks.Select(Function(t) If(t.Up() = "MAX", New Tok With {.Kind = "n"c, .Text = "2147483647"}, t)))
                    End Select
                    If {"char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname"}.Contains(typeName) Then
                        Dim ci = rest.FindIndex(Function(t) t.Up() = "COLLATE")
                        If ci >= 0 Then rest.RemoveRange(ci, 2)
                        ' Any declared collation is replaced by NOCASE, which folds only ASCII
                        ' letters. A column declared with a case-sensitive SQL Server collation
                        ' therefore compares case-insensitively here, while accented letters that
                        ' differ only in case do not match.
                        col.Add(W("COLLATE")) : col.Add(W("NOCASE"))
                    End If
                End If
                col.AddRange(rest)
                outDefs.Add(col)
            Next
            ' A table-level primary key on the identity column is already there.
            If identityCol IsNot Nothing Then
                outDefs.RemoveAll(Function(d) (d(0).Up() = "CONSTRAINT" OrElse d(0).Up() = "PRIMARY") AndAlso
                                      d.Any(Function(t) t.Up() = "PRIMARY") AndAlso d.Any(Function(t) t.Up() = identityCol))
            End If
            Dim result As New List(Of Tok)(st.Take(open + 1))
            For j = 0 To outDefs.Count - 1
                If j > 0 Then result.Add(New Tok With {.Kind = "o"c, .Text = ","})
                result.AddRange(outDefs(j))
            Next
            result.Add(New Tok With {.Kind = "o"c, .Text = ")"})
            Return result
        End Function

        ' Drops CLUSTERED/NONCLUSTERED, WITH (...) and ON [PRIMARY] from a definition.
        Private Shared Function Clean(d As List(Of Tok)) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0
            While i < d.Count
                Dim u = d(i).Up()
                If u = "CLUSTERED" OrElse u = "NONCLUSTERED" Then i += 1 : Continue While
                If u = "WITH" AndAlso i + 1 < d.Count AndAlso d(i + 1).Text = "(" Then
                    Dim depth = 0
                    Do
                        If d(i).Text = "(" Then depth += 1
                        If d(i).Text = ")" Then depth -= 1
                        i += 1
                    Loop While i < d.Count AndAlso (depth > 0 OrElse d(i - 1).Text <> ")")
                    Continue While
                End If
                If u = "ON" AndAlso i + 1 < d.Count AndAlso d(i + 1).Up() = "PRIMARY" Then i += 2 : Continue While
                If u = "GETDATE" AndAlso i + 2 < d.Count AndAlso d(i + 1).Text = "(" Then
                    r.Add(d(i).Clone("(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))")) : i += 3 : Continue While
                End If
                r.Add(d(i)) : i += 1
            End While
            Return r
        End Function
    End Class

