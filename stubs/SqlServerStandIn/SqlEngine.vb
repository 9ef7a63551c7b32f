' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): runs the statements of one client
' connection against the SQLite file of its current database, and writes what SQL Server would
' answer: result sets, row counts, environment changes and errors.
Imports System.Globalization
Imports Mono.Data.Sqlite

''' <summary>A parameter of an RPC (sp_executesql): its name and value.</summary>
Friend NotInheritable Class RpcParameter
    Public Name As String
    Public Value As Object
End Class

Friend NotInheritable Class SqlEngine
    Private Const CmdSelect As UShort = &HC1
    Private ReadOnly _catalog As DatabaseCatalog
    Private ReadOnly _loginDatabase As String
    Private _conn As SqliteConnection
    Private _vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private _out As TdsTokenWriter

    Public Database As DatabaseEntry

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
        _conn = New SqliteConnection("Data Source=" & _catalog.PathOf(entry) & ";Version=3;Default Timeout=30")
        _conn.Open()
        Database = entry
        ' The server-wide catalog views that the suite reads, filled from the catalog before each use.
        Using cmd = _conn.CreateCommand()
            cmd.CommandText = "CREATE TEMP TABLE sys_databases (name TEXT COLLATE NOCASE, database_id INTEGER); " &
                "CREATE TEMP TABLE sys_master_files (database_id INTEGER, name TEXT COLLATE NOCASE, physical_name TEXT);"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Close()
        If _conn IsNot Nothing Then
            _conn.Dispose()
            _conn = Nothing
        End If
    End Sub

    ''' <summary>The reset that a pooled connection asks for before it is used again.</summary>
    Public Sub Reset()
        Dim entry = _catalog.Find(_loginDatabase)
        ' Only the database is put back, and only if the login database exists; SQL Server's reset
        ' also clears session state such as temporary tables.
        If entry IsNot Nothing AndAlso (entry IsNot Database OrElse _conn Is Nothing) Then Open(entry)
    End Sub

    ' ---- Requests ----

    Public Sub ExecuteBatch(sql As String, out As TdsTokenWriter)
        RunRequest(sql, New List(Of RpcParameter), out)
        out.Done(&HFD, If(out.HadError, TdsTokenWriter.DoneError, 0US), 0, 0)
    End Sub

    Public Sub ExecuteRpc(sql As String, parameters As List(Of RpcParameter), out As TdsTokenWriter)
        out.InProc = True
        RunRequest(sql, parameters, out)
        If Not out.HadError Then out.ReturnStatus(0)
        out.Done(&HFE, If(out.HadError, TdsTokenWriter.DoneError, 0US), 0, 0)
    End Sub

    Private Sub RunRequest(sql As String, parameters As List(Of RpcParameter), out As TdsTokenWriter)
        _out = out
        _vars = parameters.ToDictionary(Function(p) p.Name, Function(p) p.Value, StringComparer.OrdinalIgnoreCase)
        Try
            If Database.Dropped Then
                Close()
                Throw New SqlServerError(911, 16, "Database '" & Database.Name & "' does not exist. Make sure that the name is entered correctly.")
            End If
            TSqlText.ParseBatch(sql).ForEach(AddressOf Run)
        Catch ex As SqlServerError
            out.Error(ex)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is NullReferenceException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
            ' T-SQL beyond what the stand-in reads ends as an error the client sees, not a broken connection.
            out.Error(New SqlServerError(50000, 16, "The SQL Server stand-in could not run this batch: " & ex.Message))
        End Try
    End Sub

    ' ---- Statements ----

    Private Sub Run(s As Stmt)
        If TypeOf s Is IfStmt Then
            Dim st = DirectCast(s, IfStmt)
            Dim test As New List(Of Tok) From {Tok.W("SELECT"), Tok.W("CASE"), Tok.W("WHEN")}
            test.AddRange(st.Condition)
            test.AddRange({Tok.W("THEN"), New Tok(TokKind.Num, "1"), Tok.W("ELSE"), New Tok(TokKind.Num, "0"), Tok.W("END")})
            ' IF runs its condition as a SELECT CASE in SQLite, so only conditions that SQLite can
            ' evaluate after translation work, and there is no ELSE branch, unlike SQL Server.
            If Convert.ToInt64(Query(SqliteTranslator.Expr(test)).Rows(0)(0), CultureInfo.InvariantCulture) = 1 Then Run(st.ThenPart)
        ElseIf TypeOf s Is BlockStmt Then
            DirectCast(s, BlockStmt).Body.ForEach(AddressOf Run)
        Else
            Simple(DirectCast(s, SimpleStmt).Tokens)
        End If
    End Sub

    Private Sub Simple(tokens As List(Of Tok))
        ' Only these statement kinds run; DELETE, DECLARE, SET, EXEC and any other start give
        ' error 102 here, where SQL Server would run them.
        Select Case tokens(0).Text.ToUpperInvariant()
            Case "SELECT", "INSERT", "UPDATE"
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
                Dim kind = tokens.FirstOrDefault(Function(t) t.IsWord("DATABASE", "TABLE", "INDEX"))
                If kind Is Nothing Then Throw New SqlServerError(40000, 16, "CREATE " & tokens(1).Text.ToUpperInvariant() & " is not supported by the SQL Server stand-in.")
                Select Case kind.Text.ToUpperInvariant()
                    Case "DATABASE" : _catalog.Create(tokens(2).Text)
                    Case "TABLE" : RunPlain(TSqlText.Render(SqliteTranslator.CreateTable(tokens)))
                    Case Else : RunPlain(TSqlText.Render(SqliteTranslator.Expr(tokens)))
                End Select
                _out.StatementDone(-1, 0)
            Case "DROP", "ALTER"
                ' DROP and ALTER reach only databases: DROP TABLE or ALTER TABLE give error 40000
                ' here, and ALTER DATABASE checks only that the database exists and applies none
                ' of its options.
                If Not tokens(1).IsWord("DATABASE") Then Throw New SqlServerError(40000, 16, tokens(0).Text.ToUpperInvariant() & " " & tokens(1).Text.ToUpperInvariant() & " is not supported by the SQL Server stand-in.")
                If tokens(0).IsWord("DROP") Then
                    _catalog.Drop(tokens(2).Text)
                ElseIf _catalog.Find(tokens(2).Text) Is Nothing Then
                    Throw New SqlServerError(5011, 14, "User does not have permission to alter database '" & tokens(2).Text & "', the database does not exist, or the database is not in a state that allows access checks.")
                End If
                ' SET SINGLE_USER WITH ROLLBACK IMMEDIATE: the stand-in holds no other session's transaction to end.
                _out.StatementDone(-1, 0)
            Case Else
                Throw TSqlText.SyntaxError(tokens(0))
        End Select
    End Sub

    ' ---- Data statements ----

    Private Sub DataStatement(tokens As List(Of Tok))
        Dim result = Query(SqliteTranslator.Expr(tokens))
        If result.Rows IsNot Nothing Then
            Dim columns = TypeColumns(result)
            _out.ColMetadata(columns)
            For Each row In result.Rows
                _out.Row(columns, row)
            Next
            _out.StatementDone(result.Rows.Count, CmdSelect)
        Else
            _out.StatementDone(Math.Max(0, result.RecordsAffected), If(tokens(0).IsWord("INSERT"), &HC3US, &HC5US))
        End If
    End Sub

    ''' <summary>The SQL Server type of each column, from its declared type or else from its first value.</summary>
    Private Shared Function TypeColumns(result As QueryResult) As List(Of TdsColumn)
        Dim columns As New List(Of TdsColumn)
        For i = 0 To result.Names.Count - 1
            Dim column = i
            Dim t = SqlType.Parse(result.DeclaredTypes(i))
            If t Is Nothing Then
                Dim sample = result.Rows.Select(Function(r) r(column)).FirstOrDefault(Function(v) Not TypeOf v Is DBNull)
                ' With no declared type, a column is typed from its first non-null value: Long as
                ' int, and anything else, or no value at all, as nvarchar, where SQL Server takes
                ' the type from the schema.
                t = New SqlType(If(TypeOf sample Is Long, TdsKind.Int, TdsKind.NVarChar))
            End If
            For Each row In result.Rows
                row(i) = t.Convert(row(i))
                If t.Kind = TdsKind.NVarChar AndAlso TypeOf row(i) Is String AndAlso CStr(row(i)).Length > 4000 Then t.IsMax = True
            Next
            columns.Add(New TdsColumn With {.Name = result.Names(i), .Type = t})
        Next
        Return columns
    End Function

    ' ---- SQLite ----

    Friend NotInheritable Class QueryResult
        Public Names As New List(Of String)
        Public DeclaredTypes As New List(Of String)
        Public Rows As List(Of Object())
        Public RecordsAffected As Integer
    End Class

    Private Sub RunPlain(sql As String)
        Query(sql, Enumerable.Empty(Of String)())
    End Sub

    Private Function Query(tokens As List(Of Tok)) As QueryResult
        Return Query(TSqlText.Render(tokens), tokens.Where(Function(t) t.Kind = TokKind.Var).Select(Function(t) t.Text).Distinct(StringComparer.Ordinal))
    End Function

    Private Function Query(sql As String, variables As IEnumerable(Of String)) As QueryResult
        If sql.Contains("sys_databases") OrElse sql.Contains("sys_master_files") Then RefreshServerCatalog()
        Dim result As New QueryResult()
        Try
            Using cmd = _conn.CreateCommand()
                cmd.CommandText = sql
                For Each name In variables
                    Dim value As Object = Nothing
                    If Not _vars.TryGetValue(name, value) Then Throw New SqlServerError(137, 15, "Must declare the scalar variable """ & name & """.")
                    ' SQLite keeps dates as text, in the form that SqlType.Convert reads back.
                    If TypeOf value Is DateTime Then value = DirectCast(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
                    cmd.Parameters.AddWithValue(name, If(value, DBNull.Value))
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

    Private Sub RefreshServerCatalog()
        Using cmd = _conn.CreateCommand()
            cmd.CommandText = "DELETE FROM temp.sys_databases; DELETE FROM temp.sys_master_files;"
            cmd.ExecuteNonQuery()
            For Each e In _catalog.Snapshot()
                cmd.Parameters.Clear()
                ' Each database has a data file and a log file, as on SQL Server.
                cmd.CommandText = "INSERT INTO temp.sys_databases VALUES (@n, @id); " &
                    "INSERT INTO temp.sys_master_files VALUES (@id, @n, @p), (@id, @n || '_log', @p || '-journal');"
                cmd.Parameters.AddWithValue("@n", e.Name)
                cmd.Parameters.AddWithValue("@id", CLng(e.Id))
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
            ' Every unique violation reports 2627 as a PRIMARY KEY, with the column list where SQL
            ' Server names the constraint; SQL Server gives 2601 for a unique index.
            Return New SqlServerError(2627, 14, "Violation of PRIMARY KEY constraint on " & cols & ". Cannot insert duplicate key in object 'dbo." & cols.Split("."c)(0) & "'.")
        End If
        If message.Contains("NOT NULL constraint failed: ") Then
            Dim parts = detail("NOT NULL constraint failed: ").Split("."c)
            ' The message always ends with INSERT fails, even for an UPDATE, where SQL Server says
            ' UPDATE fails.
            Return New SqlServerError(515, 16, "Cannot insert the value NULL into column '" & parts(parts.Length - 1) & "', table '" & Database.Name & ".dbo." & parts(0) & "'; column does not allow nulls. INSERT fails.", 2)
        End If
        ' Any already exists message, for an index as well as a table, becomes 2714 here; SQL
        ' Server reports a duplicate index name with error 1913.
        If message.Contains("already exists") Then Return New SqlServerError(2714, 16, "There is already an object named '" & message.Split(" "c)(1) & "' in the database.", 6)
        If message.Contains("syntax error") Then
            Dim near = message.IndexOf("near """, StringComparison.Ordinal)
            Return New SqlServerError(102, 15, "Incorrect syntax near '" & If(near >= 0, message.Substring(near + 6).Split(""""c)(0), "") & "'.")
        End If
        Return New SqlServerError(50000, 16, message)
    End Function
End Class
