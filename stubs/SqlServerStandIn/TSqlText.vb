' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): reads the T-SQL that the suite
' sends. The lexer turns a batch into tokens, the parser groups them into statements, IF/ELSE,
' BEGIN...END and TRY/CATCH blocks. It is not a full T-SQL grammar: statements are told apart by
' the keywords that start them, as SQL Server itself allows without semicolons.
Imports System.Text

Friend Enum TokKind
    Word
    Quoted
    Str
    Num
    Var
    SysVar
    Bin
    Sym
End Enum

Friend NotInheritable Class Tok
    Public ReadOnly Kind As TokKind
    Public ReadOnly Text As String

    Public Sub New(kind As TokKind, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub

    Public Function IsWord(ParamArray words As String()) As Boolean
        If Kind <> TokKind.Word Then Return False
        For Each word In words
            If String.Equals(Text, word, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsSym(s As String) As Boolean
        Return Kind = TokKind.Sym AndAlso Text = s
    End Function

    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TokKind.Word OrElse Kind = TokKind.Quoted
        End Get
    End Property

    Public Function NameIs(name As String) As Boolean
        Return IsName AndAlso String.Equals(Text, name, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function Render() As String
        Select Case Kind
            Case TokKind.Quoted
                Return """" & Text.Replace("""", """""") & """"
            Case TokKind.Str
                Return "'" & Text.Replace("'", "''") & "'"
            Case TokKind.Bin
                Return "X'" & Text & "'"
            Case TokKind.Word
                If Text.StartsWith("#", StringComparison.Ordinal) Then Return """" & Text & """"
                Return Text
            Case Else
                Return Text
        End Select
    End Function

    Public Overrides Function ToString() As String
        Return Render()
    End Function

    Public Shared Function W(text As String) As Tok
        Return New Tok(TokKind.Word, text)
    End Function

    Public Shared Function S(text As String) As Tok
        Return New Tok(TokKind.Sym, text)
    End Function

    Public Shared Function Lit(text As String) As Tok
        Return New Tok(TokKind.Str, text)
    End Function
End Class

Friend MustInherit Class Stmt
End Class

Friend NotInheritable Class SimpleStmt
    Inherits Stmt
    Public ReadOnly Tokens As List(Of Tok)
    Public Sub New(tokens As List(Of Tok))
        Me.Tokens = tokens
    End Sub
End Class

Friend NotInheritable Class BlockStmt
    Inherits Stmt
    Public ReadOnly Body As New List(Of Stmt)
End Class

Friend NotInheritable Class IfStmt
    Inherits Stmt
    Public Condition As List(Of Tok)
    Public ThenPart As Stmt
    Public ElsePart As Stmt
    Public IsLoop As Boolean
End Class

Friend NotInheritable Class TryStmt
    Inherits Stmt
    Public ReadOnly TryBody As New List(Of Stmt)
    Public ReadOnly CatchBody As New List(Of Stmt)
End Class

Friend NotInheritable Class TSqlText
    Private Shared ReadOnly StatementWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "SET", "DECLARE", "PRINT", "RETURN",
        "USE", "EXEC", "EXECUTE", "IF", "WHILE", "BEGIN", "RAISERROR", "THROW", "TRUNCATE", "MERGE", "COMMIT",
        "ROLLBACK", "SAVE", "GO", "BREAK", "CONTINUE"}

    Private ReadOnly _t As List(Of Tok)
    Private _p As Integer

    Private Sub New(tokens As List(Of Tok))
        _t = tokens
    End Sub

    Public Shared Function ParseBatch(sql As String) As List(Of Stmt)
        Dim parser As New TSqlText(Tokenize(sql))
        Dim result As New List(Of Stmt)
        While parser._p < parser._t.Count
            Dim s = parser.ParseStatement()
            If s IsNot Nothing Then result.Add(s)
        End While
        Return result
    End Function

    Public Shared Function Tokenize(sql As String) As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim i = 0
        Dim n = sql.Length
        While i < n
            Dim c = sql(i)
            Dim nx As Char = If(i + 1 < n, sql(i + 1), ControlChars.NullChar)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < n AndAlso sql(i) <> ControlChars.Lf
                    i += 1
                End While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                Dim depth = 0
                Do
                    If i + 1 < n AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then
                        depth += 1
                        i += 2
                    ElseIf i + 1 < n AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then
                        depth -= 1
                        i += 2
                    Else
                        i += 1
                    End If
                Loop While depth > 0 AndAlso i < n
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1
                list.Add(New Tok(TokKind.Str, ReadDelimited(sql, i, "'"c)))
            ElseIf c = "["c Then
                list.Add(New Tok(TokKind.Quoted, ReadDelimited(sql, i, "]"c)))
            ElseIf c = """"c Then
                list.Add(New Tok(TokKind.Quoted, ReadDelimited(sql, i, """"c)))
            ElseIf c = "@"c Then
                Dim start = i
                i += 1
                If i < n AndAlso sql(i) = "@"c Then i += 1
                While i < n AndAlso IsWordChar(sql(i))
                    i += 1
                End While
                Dim text = sql.Substring(start, i - start)
                list.Add(New Tok(If(text.StartsWith("@@", StringComparison.Ordinal), TokKind.SysVar, TokKind.Var), text))
            ElseIf c = "0"c AndAlso (nx = "x"c OrElse nx = "X"c) Then
                Dim start = i + 2
                i = start
                While i < n AndAlso Uri.IsHexDigit(sql(i))
                    i += 1
                End While
                Dim hex = sql.Substring(start, i - start)
                If hex.Length Mod 2 = 1 Then hex = "0" & hex
                list.Add(New Tok(TokKind.Bin, hex))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                Dim start = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i))
                        i += 1
                    End While
                End If
                list.Add(New Tok(TokKind.Num, sql.Substring(start, i - start)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim start = i
                While i < n AndAlso (IsWordChar(sql(i)) OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                    i += 1
                End While
                list.Add(New Tok(TokKind.Word, sql.Substring(start, i - start)))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "!<" OrElse two = "!>" OrElse two = "||" OrElse
                   two = "+=" OrElse two = "-=" OrElse two = "*=" OrElse two = "/=" Then
                    list.Add(New Tok(TokKind.Sym, two))
                    i += 2
                Else
                    list.Add(New Tok(TokKind.Sym, c.ToString()))
                    i += 1
                End If
            End If
        End While
        Return list
    End Function

    Private Shared Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c
    End Function

    Private Shared Function ReadDelimited(sql As String, ByRef i As Integer, closing As Char) As String
        Dim sb As New StringBuilder()
        i += 1
        While i < sql.Length
            If sql(i) = closing Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = closing Then
                    sb.Append(closing)
                    i += 2
                    Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i))
            i += 1
        End While
        Throw New SqlServerError(105, 15, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
    End Function

    Private ReadOnly Property Cur As Tok
        Get
            Return If(_p < _t.Count, _t(_p), Nothing)
        End Get
    End Property

    Private Function Peek(offset As Integer) As Tok
        Return If(_p + offset < _t.Count, _t(_p + offset), Nothing)
    End Function

    Private Function ParseStatement() As Stmt
        Dim t = Cur
        If t.IsSym(";") OrElse t.IsWord("GO") Then
            _p += 1
            Return Nothing
        End If
        If t.IsWord("IF", "WHILE") Then
            _p += 1
            Dim result As New IfStmt With {.IsLoop = t.IsWord("WHILE"), .Condition = ReadCondition()}
            result.ThenPart = ParseRequired()
            While Cur IsNot Nothing AndAlso Cur.IsSym(";")
                _p += 1
            End While
            If Not result.IsLoop AndAlso Cur IsNot Nothing AndAlso Cur.IsWord("ELSE") Then
                _p += 1
                result.ElsePart = ParseRequired()
            End If
            Return result
        End If
        If t.IsWord("BEGIN") Then
            Dim nx = Peek(1)
            If nx IsNot Nothing AndAlso nx.IsWord("TRY") Then
                _p += 2
                Dim result As New TryStmt()
                ParseUntilEnd(result.TryBody, "TRY")
                If Cur Is Nothing OrElse Not Cur.IsWord("BEGIN") OrElse Peek(1) Is Nothing OrElse Not Peek(1).IsWord("CATCH") Then
                    Throw SyntaxError(Cur)
                End If
                _p += 2
                ParseUntilEnd(result.CatchBody, "CATCH")
                Return result
            End If
            If nx Is Nothing OrElse Not nx.IsWord("TRAN", "TRANSACTION", "DISTRIBUTED") Then
                _p += 1
                Dim block As New BlockStmt()
                ParseUntilEnd(block.Body, Nothing)
                Return block
            End If
        End If
        If t.IsWord("END", "ELSE") OrElse t.IsSym(")") Then Throw SyntaxError(t)
        Return New SimpleStmt(ReadSimple())
    End Function

    Private Function ParseRequired() As Stmt
        Do
            If Cur Is Nothing Then Throw SyntaxError(Nothing)
            Dim s = ParseStatement()
            If s IsNot Nothing Then Return s
        Loop
    End Function

    Private Sub ParseUntilEnd(body As List(Of Stmt), kind As String)
        Do
            If Cur Is Nothing Then Throw SyntaxError(Nothing)
            If Cur.IsWord("END") AndAlso (kind Is Nothing OrElse (Peek(1) IsNot Nothing AndAlso Peek(1).IsWord(kind))) Then
                _p += If(kind Is Nothing, 1, 2)
                Return
            End If
            Dim s = ParseStatement()
            If s IsNot Nothing Then body.Add(s)
        Loop
    End Sub

    Private Function ReadCondition() As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim depth = 0
        Dim caseDepth = 0
        While Cur IsNot Nothing
            Dim t = Cur
            If t.IsSym("(") Then
                depth += 1
            ElseIf t.IsSym(")") Then
                depth -= 1
            ElseIf depth = 0 Then
                If t.IsWord("CASE") Then
                    caseDepth += 1
                ElseIf t.IsWord("END") AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf caseDepth = 0 AndAlso t.Kind = TokKind.Word AndAlso StatementWords.Contains(t.Text) Then
                    Exit While
                End If
            End If
            list.Add(t)
            _p += 1
        End While
        If list.Count = 0 Then Throw SyntaxError(Cur)
        Return list
    End Function

    Private Function ReadSimple() As List(Of Tok)
        Dim start = _p
        Dim head = _t(_p)
        _p += 1
        If head.IsWord("CREATE", "ALTER") Then
            Dim k = _p
            If _t.Count > k + 1 AndAlso _t(k).IsWord("OR") Then k += 2
            If k < _t.Count AndAlso _t(k).IsWord("PROCEDURE", "PROC", "FUNCTION", "TRIGGER") Then
                _p = _t.Count
                Return _t.GetRange(start, _p - start)
            End If
        End If
        Dim depth = 0
        Dim caseDepth = 0
        Dim seenSet = False
        Dim seenRows = False
        While _p < _t.Count
            Dim t = _t(_p)
            Dim prev = _t(_p - 1)
            If t.IsSym("(") Then
                depth += 1
            ElseIf t.IsSym(")") Then
                If depth = 0 Then Exit While
                depth -= 1
            ElseIf depth = 0 Then
                If t.IsSym(";") Then Exit While
                If t.Kind = TokKind.Word Then
                    If t.IsWord("CASE") Then
                        caseDepth += 1
                    ElseIf t.IsWord("END") Then
                        If caseDepth = 0 Then Exit While
                        caseDepth -= 1
                    ElseIf t.IsWord("ELSE") Then
                        If caseDepth = 0 Then Exit While
                    ElseIf t.IsWord("VALUES") Then
                        seenRows = True
                    ElseIf StatementWords.Contains(t.Text) Then
                        Dim goesOn = False
                        If t.IsWord("SELECT") Then
                            goesOn = prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse
                                (head.IsWord("INSERT") AndAlso Not seenRows) OrElse
                                (head.IsWord("CREATE", "ALTER") AndAlso prev.IsWord("AS")) OrElse
                                (head.IsWord("WITH") AndAlso prev.IsSym(")"))
                            If goesOn Then seenRows = True
                        ElseIf t.IsWord("SET") Then
                            goesOn = (head.IsWord("UPDATE") AndAlso Not seenSet) OrElse head.IsWord("ALTER")
                            seenSet = True
                        ElseIf t.IsWord("DELETE", "UPDATE") Then
                            goesOn = prev.IsWord("ON")
                        ElseIf t.IsWord("ROLLBACK") Then
                            goesOn = prev.IsWord("WITH")
                        End If
                        If Not goesOn Then Exit While
                    End If
                End If
            End If
            _p += 1
        End While
        Return _t.GetRange(start, _p - start)
    End Function

    Public Shared Function SyntaxError(t As Tok) As SqlServerError
        If t Is Nothing Then Return New SqlServerError(102, 15, "Incorrect syntax near the end of the batch.")
        Return New SqlServerError(102, 15, "Incorrect syntax near '" & t.Text & "'.")
    End Function

    ''' <summary>Index of the ")" that closes the "(" at <paramref name="open"/>.</summary>
    Public Shared Function MatchParen(tokens As List(Of Tok), open As Integer) As Integer
        Dim depth = 0
        For i = open To tokens.Count - 1
            If tokens(i).IsSym("(") Then
                depth += 1
            ElseIf tokens(i).IsSym(")") Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Throw SyntaxError(tokens(open))
    End Function

    ''' <summary>Splits tokens(start..[end]-1) at the commas that are not inside parentheses.</summary>
    Public Shared Function SplitTop(tokens As List(Of Tok), start As Integer, [end] As Integer) As List(Of List(Of Tok))
        Dim parts As New List(Of List(Of Tok))
        Dim current As New List(Of Tok)
        Dim depth = 0
        For i = start To [end] - 1
            Dim t = tokens(i)
            If t.IsSym("(") Then depth += 1
            If t.IsSym(")") Then depth -= 1
            If depth = 0 AndAlso t.IsSym(",") Then
                parts.Add(current)
                current = New List(Of Tok)
            Else
                current.Add(t)
            End If
        Next
        If current.Count > 0 OrElse parts.Count > 0 Then parts.Add(current)
        Return parts
    End Function

    ''' <summary>Index of the first word among <paramref name="words"/> at parenthesis depth 0, or -1.</summary>
    Public Shared Function FindTop(tokens As List(Of Tok), start As Integer, ParamArray words As String()) As Integer
        Dim depth = 0
        For i = start To tokens.Count - 1
            Dim t = tokens(i)
            If t.IsSym("(") Then
                depth += 1
            ElseIf t.IsSym(")") Then
                depth -= 1
            ElseIf depth = 0 AndAlso t.IsWord(words) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Shared Function Render(tokens As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder()
        For Each t In tokens
            If sb.Length > 0 Then sb.Append(" "c)
            sb.Append(t.Render())
        Next
        Return sb.ToString()
    End Function
End Class
