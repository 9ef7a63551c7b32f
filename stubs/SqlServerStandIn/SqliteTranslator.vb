' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): rewrites the T-SQL forms that the
' suite uses into SQLite: [names], N'..', dbo., TOP, OFFSET/FETCH, OUTPUT, IDENTITY columns, T-SQL
' types and functions (GETDATE, ISNULL, LEN, CAST/CONVERT, DB_ID, OBJECT_ID, ...) and the catalog
' views sys.* and INFORMATION_SCHEMA.*.
Imports System.Globalization

Friend NotInheritable Class SqliteTranslator
    Private Shared ReadOnly TextTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT", "SYSNAME", "XML", "UNIQUEIDENTIFIER"}
    Private Shared ReadOnly ConstraintWords As String() = {
        "NOT", "NULL", "CONSTRAINT", "PRIMARY", "UNIQUE", "REFERENCES", "CHECK", "IDENTITY", "COLLATE", "FOREIGN", "ROWGUIDCOL", "DEFAULT"}

    Private ReadOnly _engine As SqlEngine

    Public Sub New(engine As SqlEngine)
        _engine = engine
    End Sub

    Public Function Expr(src As List(Of Tok)) As List(Of Tok)
        Return Range(src, 0, src.Count)
    End Function

    ''' <summary>SELECT, INSERT, UPDATE, DELETE and WITH statements.</summary>
    Public Function Statement(src As List(Of Tok)) As List(Of Tok)
        Dim tokens As New List(Of Tok)(src)
        Dim returning As List(Of Tok) = Nothing
        If tokens(0).IsWord("INSERT", "UPDATE", "DELETE") Then
            Dim o = TSqlText.FindTop(tokens, 1, "OUTPUT")
            If o > 0 Then
                Dim e = TSqlText.FindTop(tokens, o + 1, "VALUES", "SELECT", "WHERE", "FROM", "DEFAULT", "INTO")
                If e < 0 Then e = tokens.Count
                returning = New List(Of Tok) From {Tok.W("RETURNING")}
                For Each item In TSqlText.SplitTop(tokens, o + 1, e)
                    If returning.Count > 1 Then returning.Add(Tok.S(","))
                    If item.Count > 2 AndAlso item(0).IsWord("INSERTED", "DELETED") AndAlso item(1).IsSym(".") Then item.RemoveRange(0, 2)
                    returning.AddRange(item)
                Next
                tokens.RemoveRange(o, e - o)
            End If
            If tokens(0).IsWord("INSERT") AndAlso Not tokens(1).IsWord("INTO") Then tokens.Insert(1, Tok.W("INTO"))
            If tokens(0).IsWord("DELETE") AndAlso Not tokens(1).IsWord("FROM") Then tokens.Insert(1, Tok.W("FROM"))
        End If
        Dim out = Expr(tokens)
        If returning IsNot Nothing Then out.AddRange(Expr(returning))
        Return out
    End Function

    Private Function Range(src As List(Of Tok), start As Integer, [end] As Integer) As List(Of Tok)
        Dim out As New List(Of Tok)
        Dim limit As List(Of Tok) = Nothing
        Dim i = start
        While i < [end]
            Dim t = src(i)
            Dim nx = If(i + 1 < [end], src(i + 1), Nothing)
            Dim last = If(out.Count > 0, out(out.Count - 1), Nothing)
            If t.IsSym("(") Then
                Dim j = TSqlText.MatchParen(src, i)
                out.Add(t)
                out.AddRange(Range(src, i + 1, j))
                out.Add(src(j))
                i = j + 1
            ElseIf t.IsName AndAlso nx IsNot Nothing AndAlso nx.IsSym(".") AndAlso t.NameIs("dbo") Then
                i += 2
            ElseIf t.IsName AndAlso nx IsNot Nothing AndAlso nx.IsSym(".") AndAlso (t.NameIs("sys") OrElse t.NameIs("INFORMATION_SCHEMA")) AndAlso i + 2 < [end] AndAlso src(i + 2).IsName Then
                out.Add(Tok.W(t.Text.ToLowerInvariant() & "_" & src(i + 2).Text.ToLowerInvariant()))
                i += 3
            ElseIf t.IsWord("TOP") AndAlso last IsNot Nothing AndAlso last.IsWord("SELECT", "DISTINCT", "ALL") AndAlso nx IsNot Nothing Then
                If nx.IsSym("(") Then
                    Dim j = TSqlText.MatchParen(src, i + 1)
                    limit = Range(src, i + 2, j)
                    i = j + 1
                Else
                    limit = New List(Of Tok) From {nx}
                    i += 2
                End If
                If i < [end] AndAlso src(i).IsWord("PERCENT") Then Throw TSqlText.SyntaxError(src(i))
            ElseIf t.IsWord("OFFSET") Then
                Dim rowsAt = FindWord(src, i + 1, [end], "ROW", "ROWS")
                Dim offset = Range(src, i + 1, rowsAt)
                Dim fetch As New List(Of Tok) From {New Tok(TokKind.Num, "-1")}
                i = rowsAt + 1
                If i < [end] AndAlso src(i).IsWord("FETCH") Then
                    Dim rowsAt2 = FindWord(src, i + 2, [end], "ROW", "ROWS")
                    fetch = Range(src, i + 2, rowsAt2)
                    i = rowsAt2 + 2
                End If
                out.Add(Tok.W("LIMIT"))
                out.AddRange(fetch)
                out.Add(Tok.W("OFFSET"))
                out.AddRange(offset)
            ElseIf t.Kind = TokKind.Word AndAlso nx IsNot Nothing AndAlso nx.IsSym("(") AndAlso FunctionCall(t.Text.ToUpperInvariant(), src, i + 2, TSqlText.MatchParen(src, i + 1), out) Then
                i = TSqlText.MatchParen(src, i + 1) + 1
            ElseIf t.IsWord("CURRENT_TIMESTAMP") Then
                out.AddRange(NowTokens(True))
                i += 1
            ElseIf t.IsWord("WITH") AndAlso out.Count > 0 AndAlso nx IsNot Nothing AndAlso nx.IsSym("(") Then
                ' Table hints such as WITH (NOLOCK) and index options have no SQLite counterpart.
                i = TSqlText.MatchParen(src, i + 1) + 1
            ElseIf t.IsWord("COLLATE") Then
                i += 2
            ElseIf t.Kind = TokKind.SysVar Then
                out.AddRange(SystemVariable(t))
                i += 1
            ElseIf t.IsSym("+") AndAlso (IsText(last) OrElse IsText(nx)) Then
                out.Add(Tok.S("||"))
                i += 1
            Else
                out.Add(t)
                i += 1
            End If
        End While
        If limit IsNot Nothing Then
            out.Add(Tok.W("LIMIT"))
            out.AddRange(limit)
        End If
        Return out
    End Function

    Private Shared Function FindWord(src As List(Of Tok), start As Integer, [end] As Integer, ParamArray words As String()) As Integer
        For k = start To [end] - 1
            If src(k).IsWord(words) Then Return k
        Next
        Throw TSqlText.SyntaxError(src(start - 1))
    End Function

    Private Function IsText(t As Tok) As Boolean
        If t Is Nothing Then Return False
        If t.Kind = TokKind.Str Then Return True
        Return t.Kind = TokKind.Var AndAlso _engine.IsTextVariable(t.Text)
    End Function

    Private Function SystemVariable(t As Tok) As List(Of Tok)
        Select Case t.Text.ToUpperInvariant()
            Case "@@ROWCOUNT" : Return New List(Of Tok) From {New Tok(TokKind.Var, "@__rowcount")}
            Case "@@TRANCOUNT" : Return New List(Of Tok) From {New Tok(TokKind.Var, "@__trancount")}
            Case "@@IDENTITY" : Return Sql("last_insert_rowid()")
            Case "@@ERROR" : Return Sql("0")
            Case "@@SPID" : Return Sql("51")
            Case "@@SERVERNAME" : Return New List(Of Tok) From {Tok.Lit(Environment.MachineName)}
            Case "@@VERSION" : Return New List(Of Tok) From {Tok.Lit("Microsoft SQL Server stand-in (SqlServerStandIn, SQLite storage)")}
            Case Else : Throw New SqlServerError(137, 15, "Must declare the scalar variable """ & t.Text & """.")
        End Select
    End Function

    Private Shared Function Sql(text As String, ParamArray parts As List(Of Tok)()) As List(Of Tok)
        Return TSqlText.Tokenize(String.Format(CultureInfo.InvariantCulture, text, parts.Select(Function(p) CObj(TSqlText.Render(p))).ToArray()))
    End Function

    Private Shared Function NowTokens(local As Boolean) As List(Of Tok)
        Return Sql(If(local, "strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime')", "strftime('%Y-%m-%d %H:%M:%f', 'now')"))
    End Function

    ''' <summary>Rewrites a T-SQL function call into <paramref name="out"/>; False leaves it as it is.</summary>
    Private Function FunctionCall(name As String, src As List(Of Tok), argStart As Integer, argEnd As Integer, out As List(Of Tok)) As Boolean
        Dim raw = TSqlText.SplitTop(src, argStart, argEnd)
        Dim a = raw.Select(Function(r) Expr(r)).ToList()
        Dim result As List(Of Tok)
        Select Case name
            Case "GETDATE", "SYSDATETIME" : result = NowTokens(True)
            Case "GETUTCDATE", "SYSUTCDATETIME" : result = NowTokens(False)
            Case "ISNULL" : result = Sql("IFNULL({0}, {1})", a(0), a(1))
            Case "LEN" : result = Sql("LENGTH(RTRIM({0}))", a(0))
            Case "DATALENGTH" : result = Sql("LENGTH(CAST({0} AS BLOB))", a(0))
            Case "SUBSTRING" : result = Sql("SUBSTR({0}, {1}, {2})", a(0), a(1), a(2))
            Case "CHARINDEX" : result = Sql("INSTR({0}, {1})", a(1), a(0))
            Case "LEFT" : result = Sql("SUBSTR({0}, 1, {1})", a(0), a(1))
            Case "RIGHT" : result = Sql("SUBSTR({0}, -({1}))", a(0), a(1))
            Case "NEWID" : result = Sql("newid()")
            Case "SCOPE_IDENTITY", "IDENT_CURRENT" : result = Sql("last_insert_rowid()")
            Case "COUNT_BIG" : result = Sql("COUNT({0})", a(0))
            Case "DB_ID"
                result = If(a.Count = 0, Sql(_engine.Database.Id.ToString(CultureInfo.InvariantCulture)), Sql("tsql_db_id({0})", a(0)))
            Case "DB_NAME"
                result = If(a.Count = 0, New List(Of Tok) From {Tok.Lit(_engine.Database.Name)}, Sql("tsql_db_name({0})", a(0)))
            Case "SCHEMA_ID" : result = Sql("1")
            Case "SCHEMA_NAME" : result = New List(Of Tok) From {Tok.Lit("dbo")}
            Case "OBJECT_ID"
                Dim kind = If(raw.Count > 1 AndAlso raw(1).Count = 1 AndAlso raw(1)(0).Kind = TokKind.Str, raw(1)(0).Text.Trim().ToUpperInvariant(), "")
                Dim types = If(kind = "U", "'table'", If(kind = "V", "'view'", If(kind = "", "'table', 'view', 'index'", "''")))
                result = Sql("(SELECT rowid FROM main.sqlite_master WHERE name = {0} COLLATE NOCASE AND type IN (" & types & "))", ObjectName(raw(0)))
            Case "COL_LENGTH"
                result = Sql("(SELECT 1 FROM pragma_table_info({0}) WHERE name = {1} COLLATE NOCASE)", ObjectName(raw(0)), a(1))
            Case "CAST", "TRY_CAST"
                Dim asAt = TSqlText.FindTop(raw(0), 0, "AS")
                If asAt < 0 Then Throw TSqlText.SyntaxError(src(argStart))
                result = CastTo(Expr(raw(0).GetRange(0, asAt)), raw(0)(asAt + 1).Text)
            Case "CONVERT", "TRY_CONVERT" : result = CastTo(a(1), raw(0)(0).Text)
            Case "YEAR" : result = Sql("CAST(strftime('%Y', {0}) AS INTEGER)", a(0))
            Case "MONTH" : result = Sql("CAST(strftime('%m', {0}) AS INTEGER)", a(0))
            Case "DAY" : result = Sql("CAST(strftime('%d', {0}) AS INTEGER)", a(0))
            Case "DATEADD" : result = DateAdd(raw(0)(0).Text.ToLowerInvariant(), a(1), a(2))
            Case "DATEDIFF" : result = DateDiff(raw(0)(0).Text.ToLowerInvariant(), a(1), a(2))
            Case "ERROR_MESSAGE" : result = New List(Of Tok) From {Tok.Lit(If(_engine.LastError Is Nothing, "", _engine.LastError.Message))}
            Case "ERROR_NUMBER" : result = Sql(If(_engine.LastError Is Nothing, "NULL", _engine.LastError.Number.ToString(CultureInfo.InvariantCulture)))
            Case "ERROR_SEVERITY" : result = Sql(If(_engine.LastError Is Nothing, "NULL", _engine.LastError.Class.ToString(CultureInfo.InvariantCulture)))
            Case "ERROR_STATE" : result = Sql(If(_engine.LastError Is Nothing, "NULL", _engine.LastError.State.ToString(CultureInfo.InvariantCulture)))
            Case Else : Return False
        End Select
        out.AddRange(result)
        Return True
    End Function

    ''' <summary>The object name of a literal such as N'[dbo].[Templates]' as an SQLite string.</summary>
    Private Function ObjectName(arg As List(Of Tok)) As List(Of Tok)
        If arg.Count = 1 AndAlso arg(0).Kind = TokKind.Str Then
            Dim parts = TSqlText.Tokenize(arg(0).Text).Where(Function(p) p.IsName).ToList()
            If parts.Count > 0 Then Return New List(Of Tok) From {Tok.Lit(parts(parts.Count - 1).Text)}
        End If
        Return Expr(arg)
    End Function

    Private Shared Function CastTo(value As List(Of Tok), typeName As String) As List(Of Tok)
        Select Case typeName.ToUpperInvariant()
            Case "DATE" : Return Sql("SUBSTR(CAST({0} AS TEXT), 1, 10)", value)
            Case "INT", "INTEGER", "BIGINT", "SMALLINT", "TINYINT", "BIT" : Return Sql("CAST({0} AS INTEGER)", value)
            Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY", "FLOAT", "REAL" : Return Sql("CAST({0} AS REAL)", value)
            Case "BINARY", "VARBINARY", "IMAGE" : Return Sql("CAST({0} AS BLOB)", value)
            Case Else : Return Sql("CAST({0} AS TEXT)", value)
        End Select
    End Function

    Private Shared Function DateAdd(unit As String, n As List(Of Tok), d As List(Of Tok)) As List(Of Tok)
        Dim factor = "1"
        Dim modifier = "days"
        Select Case unit
            Case "year", "yy", "yyyy" : modifier = "years"
            Case "quarter", "qq", "q" : modifier = "months" : factor = "3"
            Case "month", "mm", "m" : modifier = "months"
            Case "week", "wk", "ww" : factor = "7"
            Case "hour", "hh" : modifier = "hours"
            Case "minute", "mi", "n" : modifier = "minutes"
            Case "second", "ss", "s" : modifier = "seconds"
            Case "millisecond", "ms" : modifier = "seconds" : factor = "0.001"
        End Select
        Return Sql("strftime('%Y-%m-%d %H:%M:%f', {0}, CAST(({1}) * " & factor & " AS TEXT) || ' " & modifier & "')", d, n)
    End Function

    Private Shared Function DateDiff(unit As String, a As List(Of Tok), b As List(Of Tok)) As List(Of Tok)
        Select Case unit
            Case "year", "yy", "yyyy" : Return Sql("(CAST(strftime('%Y', {1}) AS INTEGER) - CAST(strftime('%Y', {0}) AS INTEGER))", a, b)
            Case "month", "mm", "m"
                Return Sql("((CAST(strftime('%Y', {1}) AS INTEGER) - CAST(strftime('%Y', {0}) AS INTEGER)) * 12 + CAST(strftime('%m', {1}) AS INTEGER) - CAST(strftime('%m', {0}) AS INTEGER))", a, b)
            Case "hour", "hh" : Return Sql("CAST((julianday({1}) - julianday({0})) * 24 AS INTEGER)", a, b)
            Case "minute", "mi", "n" : Return Sql("CAST((julianday({1}) - julianday({0})) * 1440 AS INTEGER)", a, b)
            Case "second", "ss", "s" : Return Sql("CAST((julianday({1}) - julianday({0})) * 86400 AS INTEGER)", a, b)
            Case Else : Return Sql("CAST(julianday(date({1})) - julianday(date({0})) AS INTEGER)", a, b)
        End Select
    End Function

    ' ---- Data definition ----

    Public Function CreateTable(src As List(Of Tok)) As List(Of Tok)
        Dim open = src.FindIndex(Function(t) t.IsSym("("))
        If open < 0 Then Throw TSqlText.SyntaxError(src(src.Count - 1))
        Dim nameTokens = Expr(src.GetRange(2, open - 2))
        Dim defs = TSqlText.SplitTop(src, open + 1, TSqlText.MatchParen(src, open))
        Dim identity As String = Nothing
        For Each def In defs
            If def.Count > 1 AndAlso Not def(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") AndAlso TSqlText.FindTop(def, 1, "IDENTITY") > 0 Then identity = def(0).Text
        Next
        Dim out As New List(Of Tok) From {Tok.W("CREATE")}
        If nameTokens(0).Text.StartsWith("#", StringComparison.Ordinal) Then out.Add(Tok.W("TEMP"))
        out.Add(Tok.W("TABLE"))
        out.AddRange(nameTokens)
        out.Add(Tok.S("("))
        Dim first = True
        For Each def In defs
            Dim piece As List(Of Tok)
            If def(0).IsWord("INDEX") Then Continue For
            If def(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then
                piece = TableConstraint(def, identity)
                If piece Is Nothing Then Continue For
            Else
                piece = ColumnDef(def, String.Equals(def(0).Text, identity, StringComparison.OrdinalIgnoreCase))
            End If
            If Not first Then out.Add(Tok.S(","))
            out.AddRange(piece)
            first = False
        Next
        out.Add(Tok.S(")"))
        Return out
    End Function

    Private Function TableConstraint(def As List(Of Tok), identity As String) As List(Of Tok)
        Dim tokens = def.Where(Function(t) Not t.IsWord("CLUSTERED", "NONCLUSTERED")).ToList()
        If tokens(0).IsWord("CONSTRAINT") Then tokens.RemoveRange(0, 2)
        Dim cut = TSqlText.FindTop(tokens, 1, "WITH", "ON")
        If cut > 0 AndAlso Not (tokens(cut).IsWord("ON") AndAlso cut + 1 < tokens.Count AndAlso tokens(cut + 1).IsWord("DELETE", "UPDATE")) Then
            tokens.RemoveRange(cut, tokens.Count - cut)
        End If
        If tokens(0).IsWord("PRIMARY") AndAlso identity IsNot Nothing Then
            Dim names = tokens.Where(Function(t) t.IsName AndAlso Not t.IsWord("PRIMARY", "KEY", "ASC", "DESC")).ToList()
            If names.Count = 1 AndAlso String.Equals(names(0).Text, identity, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            tokens.RemoveAt(1)
            tokens(0) = Tok.W("UNIQUE")
        End If
        Return Expr(tokens)
    End Function

    ''' <summary>A column definition of CREATE TABLE or ALTER TABLE ... ADD.</summary>
    Public Function ColumnDef(def As List(Of Tok), isIdentity As Boolean) As List(Of Tok)
        Dim out As New List(Of Tok) From {def(0)}
        If def.Count > 1 AndAlso def(1).IsWord("AS") Then
            out.AddRange(Expr(def.GetRange(1, def.Count - 1)))
            Return out
        End If
        Dim typeName = def(1).Text.ToUpperInvariant()
        Dim i = 2
        Dim typeText = typeName
        If i < def.Count AndAlso def(i).IsSym("(") Then
            Dim j = TSqlText.MatchParen(def, i)
            typeText &= "(" & String.Join(",", def.GetRange(i + 1, j - i - 1).Where(Function(t) Not t.IsSym(",")).Select(Function(t) If(t.IsWord("MAX"), "-1", t.Text))) & ")"
            i = j + 1
        End If
        out.Add(Tok.W(If(isIdentity, "INTEGER", typeText)))
        Dim notNull = False
        While i < def.Count
            Dim t = def(i)
            If t.IsWord("IDENTITY") Then
                i += 1
                If i < def.Count AndAlso def(i).IsSym("(") Then i = TSqlText.MatchParen(def, i) + 1
            ElseIf t.IsWord("PRIMARY") Then
                i += 2
                If Not isIdentity Then out.AddRange({Tok.W("PRIMARY"), Tok.W("KEY")})
            ElseIf t.IsWord("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL", "SPARSE", "FILESTREAM") Then
                i += 1
            ElseIf t.IsWord("CONSTRAINT", "COLLATE") Then
                i += 2
            ElseIf t.IsWord("NOT") AndAlso i + 1 < def.Count AndAlso def(i + 1).IsWord("NULL") Then
                notNull = True
                i += 2
            ElseIf t.IsWord("DEFAULT") Then
                Dim j = i + 1
                Do
                    If def(j).IsSym("(") Then j = TSqlText.MatchParen(def, j)
                    j += 1
                Loop While j < def.Count AndAlso Not def(j).IsWord(ConstraintWords)
                out.Add(Tok.W("DEFAULT"))
                out.Add(Tok.S("("))
                out.AddRange(Expr(def.GetRange(i + 1, j - i - 1)))
                out.Add(Tok.S(")"))
                i = j
            Else
                ' NULL, UNIQUE, CHECK (...), REFERENCES t (c) ON DELETE ...: up to the next constraint.
                Dim j = i
                Do
                    If def(j).IsSym("(") Then j = TSqlText.MatchParen(def, j)
                    j += 1
                Loop While j < def.Count AndAlso Not def(j).IsWord(ConstraintWords)
                out.AddRange(Expr(def.GetRange(i, j - i)))
                i = j
            End If
        End While
        If notNull Then out.AddRange({Tok.W("NOT"), Tok.W("NULL")})
        If isIdentity Then out.AddRange({Tok.W("PRIMARY"), Tok.W("KEY"), Tok.W("AUTOINCREMENT")})
        If TextTypes.Contains(typeName) Then out.AddRange({Tok.W("COLLATE"), Tok.W("NOCASE")})
        Return out
    End Function

    Public Function CreateIndex(src As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok) From {Tok.W("CREATE")}
        If src.Any(Function(t) t.IsWord("UNIQUE")) Then out.Add(Tok.W("UNIQUE"))
        Dim at = src.FindIndex(Function(t) t.IsWord("INDEX"))
        Dim open = src.FindIndex(Function(t) t.IsSym("("))
        Dim close = TSqlText.MatchParen(src, open)
        out.AddRange(Expr(src.GetRange(at, close - at + 1).Where(Function(t) Not t.IsWord("CLUSTERED", "NONCLUSTERED")).ToList()))
        Dim where = TSqlText.FindTop(src, close + 1, "WHERE")
        If where > 0 Then
            Dim stop_ = TSqlText.FindTop(src, where + 1, "WITH", "ON")
            out.AddRange(Expr(src.GetRange(where, If(stop_ < 0, src.Count, stop_) - where)))
        End If
        Return out
    End Function
End Class
