' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): rewrites the T-SQL forms that the
' suite uses into SQLite: [names], N'..', dbo., IDENTITY columns, string concatenation with +,
' DB_ID and DB_NAME, and the catalog views sys.databases and sys.master_files.
Friend NotInheritable Class SqliteTranslator
    Public Shared Function Expr(src As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok)
        Dim i = 0
        While i < src.Count
            Dim t = src(i)
            Dim nx = If(i + 1 < src.Count, src(i + 1), Nothing)
            Dim last = If(out.Count > 0, out(out.Count - 1), Nothing)
            If t.IsSym("(") Then
                Dim j = TSqlText.MatchParen(src, i)
                out.Add(t)
                out.AddRange(Expr(src.GetRange(i + 1, j - i - 1)))
                out.Add(src(j))
                i = j + 1
            ElseIf t.NameIs("dbo") AndAlso nx IsNot Nothing AndAlso nx.IsSym(".") Then
                i += 2
            ElseIf t.NameIs("sys") AndAlso nx IsNot Nothing AndAlso nx.IsSym(".") AndAlso i + 2 < src.Count Then
                out.Add(Tok.W("sys_" & src(i + 2).Text.ToLowerInvariant()))
                i += 3
            ElseIf t.IsWord("DB_ID", "DB_NAME") AndAlso nx IsNot Nothing AndAlso nx.IsSym("(") Then
                ' DB_ID(name) and DB_NAME(id) ask the server's catalog (DatabaseFunction).
                Dim j = TSqlText.MatchParen(src, i + 1)
                out.AddRange({Tok.W("tsql_database"), Tok.S("("), New Tok(TokKind.Str, t.Text.ToUpperInvariant()), Tok.S(",")})
                out.AddRange(Expr(src.GetRange(i + 2, j - i - 2)))
                out.Add(src(j))
                i = j + 1
            ElseIf t.IsSym("+") AndAlso ((last IsNot Nothing AndAlso last.Kind = TokKind.Str) OrElse (nx IsNot Nothing AndAlso nx.Kind = TokKind.Str)) Then
                out.Add(Tok.S("||"))
                i += 1
            Else
                out.Add(t)
                i += 1
            End If
        End While
        Return out
    End Function

    ' ---- Data definition ----

    Public Shared Function CreateTable(src As List(Of Tok)) As List(Of Tok)
        Dim open = src.FindIndex(Function(t) t.IsSym("("))
        If open < 0 Then Throw TSqlText.SyntaxError(src(src.Count - 1))
        Dim out As New List(Of Tok) From {Tok.W("CREATE"), Tok.W("TABLE")}
        out.AddRange(Expr(src.GetRange(2, open - 2)))
        out.Add(Tok.S("("))
        Dim defs = TSqlText.SplitTop(src, open + 1, TSqlText.MatchParen(src, open))
        For k = 0 To defs.Count - 1
            If k > 0 Then out.Add(Tok.S(","))
            ' PRIMARY KEY (a, b) reads the same in SQLite.
            out.AddRange(If(defs(k)(0).IsWord("PRIMARY"), defs(k), ColumnDef(defs(k))))
        Next
        out.Add(Tok.S(")"))
        Return out
    End Function

    ''' <summary>
    ''' A column of CREATE TABLE: NVARCHAR(MAX) as NVARCHAR(-1), text compared without case as
    ''' SQL Server's default collation does, and IDENTITY as SQLite's AUTOINCREMENT key.
    ''' </summary>
    Private Shared Function ColumnDef(def As List(Of Tok)) As List(Of Tok)
        Dim typeName = def(1).Text.ToUpperInvariant()
        Dim typeText = typeName
        Dim i = 2
        If i < def.Count AndAlso def(i).IsSym("(") Then
            Dim j = TSqlText.MatchParen(def, i)
            typeText &= "(" & String.Join(",", def.GetRange(i + 1, j - i - 1).Where(Function(t) Not t.IsSym(",")).Select(Function(t) If(t.IsWord("MAX"), "-1", t.Text))) & ")"
            i = j + 1
        End If
        Dim isIdentity = def.Any(Function(t) t.IsWord("IDENTITY"))
        Dim out As New List(Of Tok) From {def(0)}
        out.AddRange(If(isIdentity, {Tok.W("INTEGER"), Tok.W("PRIMARY"), Tok.W("KEY"), Tok.W("AUTOINCREMENT")}, {Tok.W(typeText)}))
        While i < def.Count
            If def(i).IsWord("IDENTITY") Then
                i = If(i + 1 < def.Count AndAlso def(i + 1).IsSym("("), TSqlText.MatchParen(def, i + 1) + 1, i + 1)
            ElseIf isIdentity AndAlso def(i).IsWord("PRIMARY") Then
                i += 2
            Else
                out.Add(def(i))
                i += 1
            End If
        End While
        If typeName.EndsWith("CHAR", StringComparison.Ordinal) Then out.AddRange({Tok.W("COLLATE"), Tok.W("NOCASE")})
        Return out
    End Function
End Class
