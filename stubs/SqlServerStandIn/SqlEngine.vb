' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): runs the statements of one client
' connection against the SQLite file of its current database, and writes what SQL Server would
' answer: result sets, row counts, environment changes and errors.
Imports System.Globalization
Imports Mono.Data.Sqlite

Friend NotInheritable Class SqlVariable
    Public Type As SqlType
    Public Value As Object
End Class

''' <summary>A parameter of an RPC (sp_executesql): its name, type, value and whether it is OUTPUT.</summary>
Friend NotInheritable Class RpcParameter
    Public Name As String
    Public Type As SqlType
    Public Value As Object
    Public IsOutput As Boolean
End Class

Friend NotInheritable Class SqlEngine
    Private Const CmdSelect As UShort = &HC1
    Private ReadOnly _catalog As DatabaseCatalog
    Private ReadOnly _loginDatabase As String
    Private _generation As Integer
    Private _conn As SqliteConnection
    Private _tranCount As Integer
    Private _tranId As Long
    Private _noCount As Boolean
    Private _rowCount As Long
    Private _vars As New Dictionary(Of String, SqlVariable)(StringComparer.OrdinalIgnoreCase)
    Private _out As TdsTokenWriter
    Private _returned As Boolean

    Public Database As DatabaseEntry
    Public LastError As SqlServerError

    Public Sub New(catalog As DatabaseCatalog, database As String)
        _catalog = catalog
        _loginDatabase = If(String.IsNullOrEmpty(database), "master", database)
        Dim entry = catalog.Find(_loginDatabase)
        If entry Is Nothing Then
            Throw New SqlServerError(4060, 11, "Cannot open database """ & _loginDatabase & """ requested by the login. The login failed.")
        End If
        Open(entry)
    End Sub

    Private Sub Open(entry As DatabaseEntry)
        Close()
        _conn = New SqliteConnection("Data Source=" & _catalog.PathOf(entry) & ";Version=3;BinaryGUID=False;Default Timeout=30")
        _conn.Open()
        Database = entry
        _generation = entry.Generation
        _tranCount = 0
        Dim db = entry.Name.Replace("'", "''")
        For Each statement In {
            "PRAGMA foreign_keys = ON",
            "CREATE TEMP TABLE sys_databases (name TEXT COLLATE NOCASE, database_id INTEGER, create_date DATETIME, state INTEGER, state_desc TEXT, user_access_desc TEXT, compatibility_level INTEGER, collation_name TEXT)",
            "CREATE TEMP TABLE sys_master_files (database_id INTEGER, file_id INTEGER, type INTEGER, type_desc TEXT, name TEXT COLLATE NOCASE, physical_name TEXT, state_desc TEXT, size INTEGER)",
            "CREATE TEMP VIEW sys_objects AS SELECT name COLLATE NOCASE AS name, rowid AS object_id, 1 AS schema_id, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS type, CASE type WHEN 'view' THEN 'VIEW' ELSE 'USER_TABLE' END AS type_desc FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%'",
            "CREATE TEMP VIEW sys_tables AS SELECT * FROM sys_objects WHERE type = 'U'",
            "CREATE TEMP VIEW sys_views AS SELECT * FROM sys_objects WHERE type = 'V'",
            "CREATE TEMP VIEW sys_schemas AS SELECT 'dbo' AS name, 1 AS schema_id",
            "CREATE TEMP VIEW sys_columns AS SELECT m.rowid AS object_id, p.name COLLATE NOCASE AS name, p.cid + 1 AS column_id, 1 - p.""notnull"" AS is_nullable FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table', 'view') AND m.name NOT LIKE 'sqlite%'",
            "CREATE TEMP VIEW sys_indexes AS SELECT i.name COLLATE NOCASE AS name, t.rowid AS object_id FROM main.sqlite_master i JOIN main.sqlite_master t ON t.name = i.tbl_name AND t.type = 'table' WHERE i.type = 'index'",
            "CREATE TEMP VIEW information_schema_tables AS SELECT '" & db & "' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%'",
            "CREATE TEMP VIEW information_schema_columns AS SELECT '" & db & "' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT, CASE p.""notnull"" WHEN 1 THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, " &
                "replace(lower(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE p.type END), 'integer', 'int') AS DATA_TYPE, " &
                "CASE WHEN instr(p.type, '(') > 0 AND p.type LIKE '%char%' THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table', 'view') AND m.name NOT LIKE 'sqlite%'"}
            Using cmd = _conn.CreateCommand()
                cmd.CommandText = statement
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Public Sub Close()
        If _conn IsNot Nothing Then
            _conn.Dispose()
            _conn = Nothing
        End If
    End Sub

    ''' <summary>Reopens the file when the database was set to SINGLE_USER or dropped by another connection.</summary>
    Private Sub EnsureOpen()
        If _conn IsNot Nothing AndAlso Not Database.Dropped AndAlso Database.Generation = _generation Then Return
        Dim entry = _catalog.Find(Database.Name)
        If entry Is Nothing Then
            Close()
            Throw New SqlServerError(911, 16, "Database '" & Database.Name & "' does not exist. Make sure that the name is entered correctly.")
        End If
        Open(entry)
    End Sub

    ''' <summary>The reset that a pooled connection asks for before it is used again.</summary>
    Public Sub Reset()
        If _tranCount > 0 Then RunPlain("ROLLBACK")
        _tranCount = 0
        _noCount = False
        Dim entry = _catalog.Find(_loginDatabase)
        If entry IsNot Nothing AndAlso (entry IsNot Database OrElse _conn Is Nothing) Then Open(entry)
    End Sub

    Public Function IsTextVariable(name As String) As Boolean
        Dim v As SqlVariable = Nothing
        Return _vars.TryGetValue(name, v) AndAlso v.Type IsNot Nothing AndAlso v.Type.IsText
    End Function

    ' ---- Requests ----

    Public Sub ExecuteBatch(sql As String, out As TdsTokenWriter)
        _vars = New Dictionary(Of String, SqlVariable)(StringComparer.OrdinalIgnoreCase)
        RunRequest(sql, out)
        out.Done(&HFD, If(out.HadError, TdsTokenWriter.DoneError, 0US), 0, 0)
    End Sub

    Public Sub ExecuteRpc(sql As String, parameters As List(Of RpcParameter), out As TdsTokenWriter)
        _vars = New Dictionary(Of String, SqlVariable)(StringComparer.OrdinalIgnoreCase)
        For Each p In parameters
            _vars(p.Name) = New SqlVariable With {.Type = p.Type, .Value = p.Value}
        Next
        out.InProc = True
        RunRequest(sql, out)
        If Not out.HadError Then
            out.ReturnStatus(0)
            For i = 0 To parameters.Count - 1
                If parameters(i).IsOutput Then out.ReturnValue(i + 2, parameters(i).Name, parameters(i).Type, _vars(parameters(i).Name).Value)
            Next
        End If
        out.Done(&HFE, If(out.HadError, TdsTokenWriter.DoneError, 0US), 0, 0)
    End Sub

    Private Sub RunRequest(sql As String, out As TdsTokenWriter)
        _out = out
        _returned = False
        LastError = Nothing
        Try
            EnsureOpen()
            Run(TSqlText.ParseBatch(sql))
        Catch ex As SqlServerError
            out.Error(ex)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is NullReferenceException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
            ' T-SQL beyond what the stand-in reads ends as an error the client sees, not a broken connection.
            out.Error(New SqlServerError(50000, 16, "The SQL Server stand-in could not run this batch: " & ex.Message))
        End Try
    End Sub

    ''' <summary>Transaction manager requests: SqlConnection.BeginTransaction, Commit, Rollback, Save.</summary>
    Public Sub TransactionRequest(kind As Integer, name As String, out As TdsTokenWriter)
        _out = out
        Try
            EnsureOpen()
            Dim descriptor = BitConverter.GetBytes(_tranId)
            Select Case kind
                Case 5
                    BeginTransaction()
                    _tranId += 1
                    out.EnvChangeBytes(8, BitConverter.GetBytes(_tranId), New Byte() {})
                Case 7
                    CommitTransaction()
                    out.EnvChangeBytes(9, New Byte() {}, descriptor)
                Case 8
                    If String.IsNullOrEmpty(name) Then
                        RollbackTransaction(Nothing)
                        out.EnvChangeBytes(10, New Byte() {}, descriptor)
                    Else
                        RollbackTransaction(name)
                    End If
                Case 9
                    RunPlain("SAVEPOINT """ & name.Replace("""", """""") & """")
            End Select
        Catch ex As SqlServerError
            out.Error(ex)
        End Try
        out.Done(&HFD, If(out.HadError, TdsTokenWriter.DoneError, 0US), 0, 0)
    End Sub

    Private Sub BeginTransaction()
        If _tranCount = 0 Then RunPlain("BEGIN")
        _tranCount += 1
    End Sub

    Private Sub CommitTransaction()
        If _tranCount = 0 Then Throw New SqlServerError(3902, 16, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        _tranCount -= 1
        If _tranCount = 0 Then RunPlain("COMMIT")
    End Sub

    Private Sub RollbackTransaction(savepoint As String)
        If _tranCount = 0 Then Throw New SqlServerError(3903, 16, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        If savepoint IsNot Nothing Then
            RunPlain("ROLLBACK TO """ & savepoint.Replace("""", """""") & """")
        Else
            RunPlain("ROLLBACK")
            _tranCount = 0
        End If
    End Sub

    ' ---- Statements ----

    Private Sub Run(statements As List(Of Stmt))
        For Each s In statements
            If _returned Then Return
            RunOne(s)
        Next
    End Sub

    Private Sub RunOne(s As Stmt)
        If TypeOf s Is IfStmt Then
            Dim st = DirectCast(s, IfStmt)
            If st.IsLoop Then
                While Not _returned AndAlso Condition(st.Condition)
                    RunOne(st.ThenPart)
                End While
            ElseIf Condition(st.Condition) Then
                RunOne(st.ThenPart)
            ElseIf st.ElsePart IsNot Nothing Then
                RunOne(st.ElsePart)
            End If
        ElseIf TypeOf s Is BlockStmt Then
            Run(DirectCast(s, BlockStmt).Body)
        ElseIf TypeOf s Is TryStmt Then
            Dim st = DirectCast(s, TryStmt)
            Try
                Run(st.TryBody)
            Catch ex As SqlServerError
                LastError = ex
                Run(st.CatchBody)
            End Try
        Else
            Simple(DirectCast(s, SimpleStmt).Tokens)
        End If
    End Sub

    Private Function Condition(tokens As List(Of Tok)) As Boolean
        Dim test As New List(Of Tok) From {Tok.W("CASE"), Tok.W("WHEN")}
        test.AddRange(tokens)
        test.AddRange({Tok.W("THEN"), New Tok(TokKind.Num, "1"), Tok.W("ELSE"), New Tok(TokKind.Num, "0"), Tok.W("END")})
        Dim value = Scalar(test)
        Return value IsNot Nothing AndAlso Convert.ToInt64(value, CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>Value of a T-SQL expression (SELECT expr).</summary>
    Private Function Scalar(expression As List(Of Tok)) As Object
        Dim selectTokens As New List(Of Tok) From {Tok.W("SELECT")}
        selectTokens.AddRange(expression)
        Dim result = Query(New SqliteTranslator(Me).Statement(selectTokens))
        If result.Rows Is Nothing OrElse result.Rows.Count = 0 Then Return Nothing
        Dim value = result.Rows(0)(0)
        Return If(TypeOf value Is DBNull, Nothing, value)
    End Function

    Private Sub Simple(tokens As List(Of Tok))
        Dim head = tokens(0).Text.ToUpperInvariant()
        Dim tr As New SqliteTranslator(Me)
        Select Case head
            Case "SELECT", "WITH", "INSERT", "UPDATE", "DELETE"
                DataStatement(tokens)
            Case "USE"
                Dim entry = _catalog.Find(tokens(1).Text)
                If entry Is Nothing Then Throw New SqlServerError(911, 16, "Database '" & tokens(1).Text & "' does not exist. Make sure that the name is entered correctly.")
                Dim old = Database.Name
                Open(entry)
                _out.EnvChange(1, entry.Name, old)
                _out.Message(False, 5701, 2, 0, "Changed database context to '" & entry.Name & "'.")
                _out.StatementDone(-1, 0)
            Case "CREATE"
                Dim kind = tokens.FirstOrDefault(Function(t) t.IsWord("DATABASE", "TABLE", "INDEX", "VIEW", "SCHEMA", "PROCEDURE", "PROC", "FUNCTION", "TRIGGER", "TYPE"))
                If kind Is Nothing Then Throw TSqlText.SyntaxError(tokens(1))
                Select Case kind.Text.ToUpperInvariant()
                    Case "DATABASE" : _catalog.Create(tokens(2).Text)
                    Case "TABLE" : RunPlain(TSqlText.Render(tr.CreateTable(tokens)))
                    Case "INDEX" : RunPlain(TSqlText.Render(tr.CreateIndex(tokens)))
                    Case "VIEW" : CreateView(tokens, tr)
                    Case "SCHEMA"
                    Case Else : Throw New SqlServerError(40000, 16, "CREATE " & kind.Text.ToUpperInvariant() & " is not supported by the SQL Server stand-in.")
                End Select
                _out.StatementDone(-1, 0)
            Case "DROP"
                Drop(tokens, tr)
                _out.StatementDone(-1, 0)
            Case "ALTER"
                If tokens(1).IsWord("DATABASE") Then
                    Dim entry = _catalog.Find(tokens(2).Text)
                    If entry Is Nothing Then Throw New SqlServerError(5011, 14, "User does not have permission to alter database '" & tokens(2).Text & "', the database does not exist, or the database is not in a state that allows access checks.")
                    ' SINGLE_USER WITH ROLLBACK IMMEDIATE ends the other connections' use of the file.
                    If entry IsNot Database Then entry.Generation += 1
                ElseIf tokens(1).IsWord("TABLE") Then
                    AlterTable(tokens, tr)
                ElseIf tokens(1).IsWord("VIEW") Then
                    CreateView(tokens, tr)
                Else
                    Throw New SqlServerError(40000, 16, "ALTER " & tokens(1).Text.ToUpperInvariant() & " is not supported by the SQL Server stand-in.")
                End If
                _out.StatementDone(-1, 0)
            Case "TRUNCATE"
                Dim table = TSqlText.Render(tr.Expr(tokens.GetRange(2, tokens.Count - 2)))
                RunPlain("DELETE FROM " & table)
                If Query("SELECT 1 FROM sqlite_master WHERE name = 'sqlite_sequence'").Rows.Count > 0 Then
                    RunPlain("DELETE FROM sqlite_sequence WHERE name = '" & table.Trim(""""c).Replace("'", "''") & "'")
                End If
                _out.StatementDone(-1, 0)
            Case "DECLARE"
                For Each part In TSqlText.SplitTop(tokens, 1, tokens.Count)
                    If part.Count < 2 OrElse part(0).Kind <> TokKind.Var Then Throw TSqlText.SyntaxError(part.FirstOrDefault())
                    Dim k = If(part(1).IsWord("AS"), 2, 1)
                    If part(k).IsWord("TABLE") Then Throw New SqlServerError(40000, 16, "Table variables are not supported by the SQL Server stand-in.")
                    Dim typeEnd = k + 1
                    If typeEnd < part.Count AndAlso part(typeEnd).IsSym("(") Then typeEnd = TSqlText.MatchParen(part, typeEnd) + 1
                    Dim v As New SqlVariable With {.Type = SqlType.Parse(String.Join("", part.GetRange(k, typeEnd - k).Select(Function(t) t.Text)))}
                    _vars(part(0).Text) = v
                    If typeEnd < part.Count AndAlso part(typeEnd).IsSym("=") Then Assign(part(0).Text, Scalar(part.GetRange(typeEnd + 1, part.Count - typeEnd - 1)))
                Next
            Case "SET"
                If tokens.Count > 2 AndAlso tokens(1).Kind = TokKind.Var Then
                    Dim name = tokens(1).Text
                    Dim expression = tokens.GetRange(3, tokens.Count - 3)
                    If tokens(2).Text.Length = 2 AndAlso tokens(2).Text.EndsWith("=", StringComparison.Ordinal) Then
                        expression.Insert(0, Tok.S("("))
                        expression.InsertRange(0, {tokens(1), Tok.S(tokens(2).Text.Substring(0, 1))})
                        expression.Add(Tok.S(")"))
                    ElseIf Not tokens(2).IsSym("=") Then
                        Throw TSqlText.SyntaxError(tokens(2))
                    End If
                    GetVariable(name)
                    Assign(name, Scalar(expression))
                ElseIf tokens.Count > 2 AndAlso tokens(1).IsWord("NOCOUNT") Then
                    _noCount = tokens(2).IsWord("ON")
                End If
            Case "PRINT"
                _out.Message(False, 0, 1, 0, Convert.ToString(Scalar(tokens.GetRange(1, tokens.Count - 1)), CultureInfo.InvariantCulture))
            Case "RAISERROR"
                Dim args = TSqlText.SplitTop(tokens, 2, TSqlText.MatchParen(tokens, 1))
                Dim text = Convert.ToString(Scalar(args(0)), CultureInfo.InvariantCulture)
                For k = 3 To args.Count - 1
                    Dim at = text.IndexOf("%"c)
                    If at < 0 OrElse at + 1 >= text.Length Then Exit For
                    text = text.Substring(0, at) & Convert.ToString(Scalar(args(k)), CultureInfo.InvariantCulture) & text.Substring(at + 2)
                Next
                Dim severity = Convert.ToInt32(Scalar(args(1)), CultureInfo.InvariantCulture)
                Dim state = If(args.Count > 2, Convert.ToByte(Scalar(args(2)), CultureInfo.InvariantCulture), CByte(1))
                If severity > 10 Then Throw New SqlServerError(50000, CByte(Math.Min(severity, 18)), text, state)
                _out.Message(False, 50000, state, CByte(severity), text)
            Case "THROW"
                If tokens.Count = 1 Then
                    If LastError Is Nothing Then Throw New SqlServerError(10704, 15, "To rethrow an error, a THROW statement must be used inside a CATCH block.")
                    Throw LastError
                End If
                Dim args = TSqlText.SplitTop(tokens, 1, tokens.Count)
                Throw New SqlServerError(Convert.ToInt32(Scalar(args(0)), CultureInfo.InvariantCulture), 16,
                    Convert.ToString(Scalar(args(1)), CultureInfo.InvariantCulture), Convert.ToByte(Scalar(args(2)), CultureInfo.InvariantCulture))
            Case "RETURN"
                _returned = True
            Case "BEGIN"
                BeginTransaction()
            Case "COMMIT"
                CommitTransaction()
            Case "ROLLBACK"
                Dim name = tokens.Skip(1).FirstOrDefault(Function(t) Not t.IsWord("TRAN", "TRANSACTION", "WORK"))
                RollbackTransaction(If(name IsNot Nothing AndAlso _tranCount > 0, name.Text, Nothing))
            Case "SAVE"
                RunPlain("SAVEPOINT """ & tokens(tokens.Count - 1).Text.Replace("""", """""") & """")
            Case "EXEC", "EXECUTE"
                Throw New SqlServerError(2812, 16, "Could not find stored procedure '" & If(tokens.Count > 1, tokens(1).Text, "") & "'.")
            Case Else
                Throw TSqlText.SyntaxError(tokens(0))
        End Select
    End Sub

    Private Sub CreateView(tokens As List(Of Tok), tr As SqliteTranslator)
        Dim viewAt = tokens.FindIndex(Function(t) t.IsWord("VIEW"))
        Dim asAt = TSqlText.FindTop(tokens, viewAt + 1, "AS")
        Dim header = tokens.GetRange(viewAt + 1, asAt - viewAt - 1).Where(Function(t) Not t.IsWord("WITH", "SCHEMABINDING")).ToList()
        Dim name = tr.Expr(header.TakeWhile(Function(t) Not t.IsSym("(")).ToList())
        If tokens(0).IsWord("ALTER") OrElse tokens(1).IsWord("OR") Then RunPlain("DROP VIEW IF EXISTS " & TSqlText.Render(name))
        RunPlain("CREATE VIEW " & TSqlText.Render(tr.Expr(header)) & " AS " & TSqlText.Render(tr.Statement(tokens.GetRange(asAt + 1, tokens.Count - asAt - 1))))
    End Sub

    Private Sub Drop(tokens As List(Of Tok), tr As SqliteTranslator)
        Dim kind = tokens(1).Text.ToUpperInvariant()
        Dim i = 2
        Dim ifExists = tokens.Count > 3 AndAlso tokens(2).IsWord("IF") AndAlso tokens(3).IsWord("EXISTS")
        If ifExists Then i = 4
        For Each part In TSqlText.SplitTop(tokens, i, tokens.Count)
            Select Case kind
                Case "DATABASE"
                    If Not ifExists OrElse _catalog.Find(part(0).Text) IsNot Nothing Then _catalog.Drop(part(0).Text)
                Case "TABLE", "VIEW"
                    RunPlain("DROP " & kind & If(ifExists, " IF EXISTS ", " ") & TSqlText.Render(tr.Expr(part)))
                Case "INDEX"
                    ' DROP INDEX name ON table, or DROP INDEX table.name.
                    Dim onAt = part.FindIndex(Function(t) t.IsWord("ON"))
                    Dim name = If(onAt > 0, part(onAt - 1), part(part.Count - 1))
                    RunPlain("DROP INDEX" & If(ifExists, " IF EXISTS ", " ") & name.Render())
                Case Else
                    Throw New SqlServerError(40000, 16, "DROP " & kind & " is not supported by the SQL Server stand-in.")
            End Select
        Next
    End Sub

    Private Sub AlterTable(tokens As List(Of Tok), tr As SqliteTranslator)
        Dim actionAt = TSqlText.FindTop(tokens, 2, "ADD", "DROP", "ALTER", "WITH", "CHECK", "NOCHECK")
        If actionAt < 0 Then Throw TSqlText.SyntaxError(tokens(tokens.Count - 1))
        Dim table = TSqlText.Render(tr.Expr(tokens.GetRange(2, actionAt - 2)))
        Dim action = tokens(actionAt)
        If action.IsWord("ADD") Then
            For Each def In TSqlText.SplitTop(tokens, actionAt + 1, tokens.Count)
                If def(0).IsWord("CONSTRAINT") AndAlso def.Count > 2 AndAlso def(2).IsWord("UNIQUE") Then
                    Dim open = def.FindIndex(Function(t) t.IsSym("("))
                    RunPlain("CREATE UNIQUE INDEX " & def(1).Render() & " ON " & table & " " & TSqlText.Render(tr.Expr(def.GetRange(open, TSqlText.MatchParen(def, open) - open + 1))))
                ElseIf Not def(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "DEFAULT") Then
                    Dim column = TSqlText.Render(tr.ColumnDef(def, False))
                    Try
                        RunPlain("ALTER TABLE " & table & " ADD COLUMN " & column)
                    Catch ex As SqlServerError When ex.Number = 4901
                        AddColumnByRebuild(table, column)
                    End Try
                End If
            Next
        ElseIf action.IsWord("DROP") AndAlso actionAt + 1 < tokens.Count AndAlso tokens(actionAt + 1).IsWord("COLUMN") Then
            For Each part In TSqlText.SplitTop(tokens, actionAt + 2, tokens.Count)
                RunPlain("ALTER TABLE " & table & " DROP COLUMN " & part(part.Count - 1).Render())
            Next
        End If
        ' ALTER COLUMN, DROP CONSTRAINT and CHECK/NOCHECK CONSTRAINT change nothing that SQLite stores.
    End Sub

    ''' <summary>
    ''' SQLite adds no column that is NOT NULL without a default, nor one whose default is not a
    ''' constant (DEFAULT GETDATE()); SQL Server does, so the table is built again with the column.
    ''' </summary>
    Private Sub AddColumnByRebuild(table As String, column As String)
        Dim name = table.Trim(""""c).Replace("'", "''")
        Dim createSql = CStr(Query("SELECT sql FROM main.sqlite_master WHERE type = 'table' AND name = '" & name & "' COLLATE NOCASE").Rows(0)(0))
        Dim indexes = Query("SELECT sql FROM main.sqlite_master WHERE type = 'index' AND sql IS NOT NULL AND tbl_name = '" & name & "' COLLATE NOCASE").Rows
        Dim columns = String.Join(", ", Query("SELECT name FROM pragma_table_info('" & name & "')").Rows.Select(Function(r) """" & CStr(r(0)).Replace("""", """""") & """"))
        RunPlain("PRAGMA foreign_keys = OFF")
        RunPlain("PRAGMA legacy_alter_table = ON")
        RunPlain("ALTER TABLE " & table & " RENAME TO ""__rebuild""")
        RunPlain(createSql.Substring(0, createSql.LastIndexOf(")"c)) & ", " & column & ")")
        RunPlain("INSERT INTO " & table & " (" & columns & ") SELECT " & columns & " FROM ""__rebuild""")
        RunPlain("DROP TABLE ""__rebuild""")
        For Each index In indexes
            RunPlain(CStr(index(0)))
        Next
        RunPlain("PRAGMA legacy_alter_table = OFF")
        RunPlain("PRAGMA foreign_keys = ON")
    End Sub

    ' ---- Data statements ----

    Private Sub DataStatement(tokens As List(Of Tok))
        Dim tr As New SqliteTranslator(Me)
        Dim assigned As List(Of String) = Nothing
        Dim hints As SqlType() = Nothing
        Dim work = tokens
        If tokens(0).IsWord("SELECT") Then
            Dim start = SelectListStart(tokens)
            Dim stop_ = TSqlText.FindTop(tokens, start, "FROM", "INTO", "WHERE", "UNION", "ORDER", "GROUP", "HAVING", "EXCEPT", "INTERSECT")
            If stop_ < 0 Then stop_ = tokens.Count
            Dim items = TSqlText.SplitTop(tokens, start, stop_)
            If items.Count > 0 AndAlso items(0).Count > 2 AndAlso items(0)(0).Kind = TokKind.Var AndAlso items(0)(1).IsSym("=") Then
                ' SELECT @a = x, @b = y FROM ...: the variables take the values of the last row.
                assigned = New List(Of String)
                work = tokens.GetRange(0, start)
                For Each item In items
                    If assigned.Count > 0 Then work.Add(Tok.S(","))
                    assigned.Add(item(0).Text)
                    GetVariable(item(0).Text)
                    work.AddRange(item.Skip(2))
                Next
                work.AddRange(tokens.Skip(stop_))
            Else
                hints = items.Select(Function(item) Hint(item)).ToArray()
                If items.Any(Function(item) item.Count > 0 AndAlso item(item.Count - 1).IsSym("*")) Then hints = Nothing
            End If
        End If
        Dim result = Query(tr.Statement(work))
        If result.Rows IsNot Nothing AndAlso assigned IsNot Nothing Then
            If result.Rows.Count > 0 Then
                Dim lastRow = result.Rows(result.Rows.Count - 1)
                For k = 0 To assigned.Count - 1
                    Assign(assigned(k), If(TypeOf lastRow(k) Is DBNull, Nothing, lastRow(k)))
                Next
            End If
            _rowCount = result.Rows.Count
            _out.StatementDone(If(_noCount, -1, _rowCount), CmdSelect)
        ElseIf result.Rows IsNot Nothing Then
            Dim columns = TypeColumns(result, hints)
            _out.ColMetadata(columns)
            For Each row In result.Rows
                _out.Row(columns, row)
            Next
            _rowCount = result.Rows.Count
            _out.StatementDone(If(_noCount, -1, _rowCount), CmdSelect)
        Else
            _rowCount = Math.Max(0, result.RecordsAffected)
            Dim cmd As UShort = If(tokens(0).IsWord("INSERT"), &HC3US, If(tokens(0).IsWord("DELETE"), &HC4US, &HC5US))
            _out.StatementDone(If(_noCount, -1, _rowCount), cmd)
        End If
    End Sub

    Private Shared Function SelectListStart(tokens As List(Of Tok)) As Integer
        Dim i = 1
        While i < tokens.Count AndAlso tokens(i).IsWord("DISTINCT", "ALL")
            i += 1
        End While
        If i < tokens.Count AndAlso tokens(i).IsWord("TOP") Then
            i += 1
            i = If(tokens(i).IsSym("("), TSqlText.MatchParen(tokens, i) + 1, i + 1)
        End If
        Return i
    End Function

    ''' <summary>The SQL Server type of a select-list item whose SQLite result carries none.</summary>
    Private Function Hint(item As List(Of Tok)) As SqlType
        Dim asAt = TSqlText.FindTop(item, 0, "AS")
        Dim expr = If(asAt > 0, item.GetRange(0, asAt), item)
        If expr.Count = 0 Then Return Nothing
        Dim first = expr(0)
        If expr.Count = 1 AndAlso first.Kind = TokKind.Var Then
            Dim v = GetVariable(first.Text)
            Return v.Type
        End If
        If first.Kind = TokKind.SysVar Then Return If(first.Text.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase), New SqlType(TdsKind.Decimal) With {.Precision = 38}, New SqlType(TdsKind.Int))
        If first.Kind <> TokKind.Word Then Return Nothing
        Select Case first.Text.ToUpperInvariant()
            Case "CAST", "TRY_CAST"
                Dim close = TSqlText.MatchParen(expr, 1)
                Dim typeAt = TSqlText.FindTop(expr, 2, "AS")
                If typeAt < 0 Then Return Nothing
                Return SqlType.Parse(String.Join("", expr.GetRange(typeAt + 1, close - typeAt - 1).Select(Function(t) t.Text)))
            Case "CONVERT", "TRY_CONVERT"
                Dim args = TSqlText.SplitTop(expr, 2, TSqlText.MatchParen(expr, 1))
                Return SqlType.Parse(String.Join("", args(0).Select(Function(t) t.Text)))
            Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return New SqlType(TdsKind.Decimal) With {.Precision = 38}
            Case "COUNT", "LEN", "CHARINDEX", "DATEDIFF", "DB_ID", "YEAR", "MONTH", "DAY", "DATALENGTH" : Return New SqlType(TdsKind.Int)
            Case "COUNT_BIG" : Return New SqlType(TdsKind.BigInt)
            Case "GETDATE", "SYSDATETIME", "GETUTCDATE", "SYSUTCDATETIME", "CURRENT_TIMESTAMP", "DATEADD" : Return New SqlType(TdsKind.DateTime)
            Case "NEWID" : Return New SqlType(TdsKind.Guid)
            Case Else : Return Nothing
        End Select
    End Function

    Private Function TypeColumns(result As QueryResult, hints As SqlType()) As List(Of TdsColumn)
        Dim columns As New List(Of TdsColumn)
        For column = 0 To result.Names.Count - 1
            Dim i = column
            Dim t = If(hints IsNot Nothing AndAlso i < hints.Length, hints(i), Nothing)
            If t IsNot Nothing Then t = New SqlType(t.Kind) With {.Precision = t.Precision, .Scale = t.Scale, .IsMax = t.IsMax}
            If t Is Nothing Then t = SqlType.Parse(result.DeclaredTypes(i))
            If t Is Nothing Then
                Dim sample = result.Rows.Select(Function(r) r(i)).FirstOrDefault(Function(v) Not TypeOf v Is DBNull)
                t = If(sample Is Nothing, New SqlType(TdsKind.NVarChar), SqlType.OfValue(sample))
            End If
            For Each row In result.Rows
                Dim v = row(i)
                If t.Kind = TdsKind.Int AndAlso (TypeOf v Is Long) AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then t.Kind = TdsKind.BigInt
                If t.Kind = TdsKind.Int AndAlso TypeOf v Is Double Then t.Kind = TdsKind.Float
                If t.Kind = TdsKind.NVarChar AndAlso TypeOf v Is String AndAlso CStr(v).Length > 4000 Then t.IsMax = True
                If t.Kind = TdsKind.VarBinary AndAlso TypeOf v Is Byte() AndAlso DirectCast(v, Byte()).Length > 8000 Then t.IsMax = True
            Next
            Dim converted As New List(Of Object)
            Try
                For Each row In result.Rows
                    converted.Add(t.Convert(row(i)))
                Next
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                ' A value that does not fit the declared type (SQLite stores any value in any column).
                t = New SqlType(TdsKind.NVarChar) With {.IsMax = True}
                converted = result.Rows.Select(Function(r) t.Convert(r(i))).ToList()
            End Try
            For r = 0 To result.Rows.Count - 1
                result.Rows(r)(i) = converted(r)
            Next
            columns.Add(New TdsColumn With {.Name = result.Names(i), .Type = t})
        Next
        Return columns
    End Function

    Private Function GetVariable(name As String) As SqlVariable
        Dim v As SqlVariable = Nothing
        If Not _vars.TryGetValue(name, v) Then Throw New SqlServerError(137, 15, "Must declare the scalar variable """ & name & """.")
        Return v
    End Function

    Private Sub Assign(name As String, value As Object)
        Dim v = GetVariable(name)
        If v.Type Is Nothing AndAlso value IsNot Nothing Then v.Type = SqlType.OfValue(value)
        Try
            v.Value = If(v.Type Is Nothing, value, v.Type.Convert(value))
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Throw New SqlServerError(245, 16, "Conversion failed when converting the value '" & Convert.ToString(value, CultureInfo.InvariantCulture) & "' to the type of variable " & name & ".")
        End Try
    End Sub

    ' ---- SQLite ----

    Friend NotInheritable Class QueryResult
        Public Names As New List(Of String)
        Public DeclaredTypes As New List(Of String)
        Public Rows As List(Of Object())
        Public RecordsAffected As Integer
    End Class

    Private Sub RunPlain(sql As String)
        Query(sql)
    End Sub

    Private Function Query(tokens As List(Of Tok)) As QueryResult
        Return Query(TSqlText.Render(tokens), tokens.Where(Function(t) t.Kind = TokKind.Var).Select(Function(t) t.Text).Distinct(StringComparer.Ordinal))
    End Function

    Private Function Query(sql As String, Optional variables As IEnumerable(Of String) = Nothing) As QueryResult
        If sql.Contains("sys_databases") OrElse sql.Contains("sys_master_files") Then RefreshServerCatalog()
        Dim result As New QueryResult()
        Try
            Using cmd = _conn.CreateCommand()
                cmd.CommandText = sql
                For Each name In If(variables, Enumerable.Empty(Of String)())
                    cmd.Parameters.AddWithValue(name, ToSqlite(VariableValue(name)))
                Next
                Using reader = cmd.ExecuteReader()
                    If reader.FieldCount = 0 Then
                        result.RecordsAffected = reader.RecordsAffected
                        Return result
                    End If
                    result.Rows = New List(Of Object())
                    For i = 0 To reader.FieldCount - 1
                        result.Names.Add(reader.GetName(i))
                        result.DeclaredTypes.Add(reader.GetDataTypeName(i))
                    Next
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        For i = 0 To reader.FieldCount - 1
                            Try
                                row(i) = reader.GetValue(i)
                            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
                                row(i) = reader.GetString(i)
                            End Try
                        Next
                        result.Rows.Add(row)
                    End While
                End Using
            End Using
        Catch ex As SqliteException
            Throw MapError(ex)
        End Try
        Return result
    End Function

    Private Function VariableValue(name As String) As Object
        If name.Equals("@__rowcount", StringComparison.OrdinalIgnoreCase) Then Return _rowCount
        If name.Equals("@__trancount", StringComparison.OrdinalIgnoreCase) Then Return CLng(_tranCount)
        Return GetVariable(name).Value
    End Function

    Private Shared Function ToSqlite(value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf value Is Guid Then Return DirectCast(value, Guid).ToString("D")
        If TypeOf value Is Decimal OrElse TypeOf value Is Single Then Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
        If TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
        Return value
    End Function

    Private Sub RefreshServerCatalog()
        Using cmd = _conn.CreateCommand()
            cmd.CommandText = "DELETE FROM temp.sys_databases; DELETE FROM temp.sys_master_files;"
            cmd.ExecuteNonQuery()
            For Each e In _catalog.Snapshot()
                cmd.Parameters.Clear()
                cmd.CommandText = "INSERT INTO temp.sys_databases VALUES (@n, @id, @c, 0, 'ONLINE', 'MULTI_USER', 150, 'SQL_Latin1_General_CP1_CI_AS'); " &
                    "INSERT INTO temp.sys_master_files VALUES (@id, 1, 0, 'ROWS', @n, @p, 'ONLINE', 1024); " &
                    "INSERT INTO temp.sys_master_files VALUES (@id, 2, 1, 'LOG', @n || '_log', @p || '-journal', 'ONLINE', 1024);"
                cmd.Parameters.AddWithValue("@n", e.Name)
                cmd.Parameters.AddWithValue("@id", CLng(e.Id))
                cmd.Parameters.AddWithValue("@c", e.Created.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
                cmd.Parameters.AddWithValue("@p", _catalog.PathOf(e))
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>SQLite's error as the SQL Server error that the same fault raises.</summary>
    Private Function MapError(ex As SqliteException) As SqlServerError
        Dim message = ex.Message.Replace(ControlChars.Cr, "").Split(ControlChars.Lf).Last().Trim()
        Dim detail = Function(prefix As String) message.Substring(message.IndexOf(prefix, StringComparison.Ordinal) + prefix.Length).Trim()
        If message.Contains("no such table: ") Then Return New SqlServerError(208, 16, "Invalid object name '" & detail("no such table: ") & "'.")
        If message.Contains("no such column: ") Then Return New SqlServerError(207, 16, "Invalid column name '" & detail("no such column: ") & "'.")
        If message.Contains("UNIQUE constraint failed: ") Then
            Dim cols = detail("UNIQUE constraint failed: ")
            Dim table = cols.Split("."c)(0)
            Return New SqlServerError(2627, 14, "Violation of UNIQUE KEY constraint on " & cols & ". Cannot insert duplicate key in object 'dbo." & table & "'.")
        End If
        If message.Contains("NOT NULL constraint failed: ") Then
            Dim parts = detail("NOT NULL constraint failed: ").Split("."c)
            Return New SqlServerError(515, 16, "Cannot insert the value NULL into column '" & parts(parts.Length - 1) & "', table '" & Database.Name & ".dbo." & parts(0) & "'; column does not allow nulls. INSERT fails.", 2)
        End If
        If message.Contains("FOREIGN KEY constraint failed") Then Return New SqlServerError(547, 16, "The statement conflicted with a FOREIGN KEY constraint in database '" & Database.Name & "'.")
        If message.Contains("already exists") Then Return New SqlServerError(2714, 16, "There is already an object named '" & message.Split(" "c)(1) & "' in the database.", 6)
        If message.Contains("syntax error") Then
            Dim near = message.IndexOf("near """, StringComparison.Ordinal)
            Return New SqlServerError(102, 15, "Incorrect syntax near '" & If(near >= 0, message.Substring(near + 6).Split(""""c)(0), "") & "'.")
        End If
        If message.Contains("no such function: ") Then Return New SqlServerError(195, 15, "'" & detail("no such function: ") & "' is not a recognized built-in function name.")
        If message.Contains("duplicate column name: ") Then Return New SqlServerError(2705, 16, "Column names in each table must be unique. Column name '" & detail("duplicate column name: ") & "' is specified more than once.")
        If message.StartsWith("Cannot add", StringComparison.Ordinal) Then Return New SqlServerError(4901, 16, message)
        If message.Contains("database is locked") Then Return New SqlServerError(1222, 16, "Lock request time out period exceeded.")
        Return New SqlServerError(50000, 16, message)
    End Function
End Class
