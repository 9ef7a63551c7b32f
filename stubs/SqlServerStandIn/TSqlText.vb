' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): reads the T-SQL that the suite
' sends. The lexer turns a batch into tokens, the parser groups them into statements, IF and
' BEGIN...END blocks. It is not a full T-SQL grammar: statements are told apart by the keywords
' that start them, as SQL Server itself allows without semicolons.
Imports System.Text

Friend Enum TokKind
    Word
    Quoted
    Str
    Num
    Var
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

    Public Function NameIs(name As String) As Boolean
        Return (Kind = TokKind.Word OrElse Kind = TokKind.Quoted) AndAlso String.Equals(Text, name, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function Render() As String
        Select Case Kind
            Case TokKind.Quoted
                Return """" & Text.Replace("""", """""") & """"
            Case TokKind.Str
                Return "'" & Text.Replace("'", "''") & "'"
            Case Else
                Return Text
        End Select
    End Function

    Public Shared Function W(text As String) As Tok
        Return New Tok(TokKind.Word, text)
    End Function

    Public Shared Function S(text As String) As Tok
        Return New Tok(TokKind.Sym, text)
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
End Class

Friend NotInheritable Class TSqlText
    Private Shared ReadOnly StatementWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "CREATE", "ALTER", "DROP", "USE", "IF", "BEGIN"}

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
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1
                list.Add(New Tok(TokKind.Str, ReadDelimited(sql, i, "'"c)))
            ElseIf c = "["c Then
                list.Add(New Tok(TokKind.Quoted, ReadDelimited(sql, i, "]"c)))
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c Then
                Dim start = i
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c)
                    i += 1
                End While
                list.Add(New Tok(If(c = "@"c, TokKind.Var, TokKind.Word), sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(c) Then
                Dim start = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                list.Add(New Tok(TokKind.Num, sql.Substring(start, i - start)))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" Then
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

    Private Function ParseStatement() As Stmt
        Dim t = Cur
        If t.IsSym(";") Then
            _p += 1
            Return Nothing
        End If
        ' There is no ELSE: after the THEN statement, ELSE starts a statement of its own and fails
        ' as a syntax error.
        If t.IsWord("IF") Then
            _p += 1
            Dim result As New IfStmt With {.Condition = ReadCondition()}
            Do
                If Cur Is Nothing Then Throw SyntaxError(Nothing)
                result.ThenPart = ParseStatement()
            Loop While result.ThenPart Is Nothing
            Return result
        End If
        ' Every BEGIN opens a block, so BEGIN TRANSACTION or BEGIN TRY is read as a block whose
        ' first statement fails, unlike SQL Server.
        If t.IsWord("BEGIN") Then
            _p += 1
            Dim block As New BlockStmt()
            Do
                If Cur Is Nothing Then Throw SyntaxError(Nothing)
                If Cur.IsWord("END") Then Exit Do
                Dim s = ParseStatement()
                If s IsNot Nothing Then block.Body.Add(s)
            Loop
            _p += 1
            Return block
        End If
        If t.IsWord("END") OrElse t.IsSym(")") Then Throw SyntaxError(t)
        Return New SimpleStmt(ReadSimple())
    End Function

    Private Function ReadCondition() As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim depth = 0
        While Cur IsNot Nothing
            Dim t = Cur
            If t.IsSym("(") Then
                depth += 1
            ElseIf t.IsSym(")") Then
                depth -= 1
            ElseIf depth = 0 AndAlso t.Kind = TokKind.Word AndAlso StatementWords.Contains(t.Text) Then
                Exit While
            End If
            list.Add(t)
            _p += 1
        End While
        If list.Count = 0 Then Throw SyntaxError(Cur)
        Return list
    End Function

    ''' <summary>A statement runs up to a semicolon, the END of its block or the word that starts the next one.</summary>
    Private Function ReadSimple() As List(Of Tok)
        Dim start = _p
        _p += 1
        Dim depth = 0
        While _p < _t.Count
            Dim t = _t(_p)
            If t.IsSym("(") Then
                depth += 1
            ElseIf t.IsSym(")") Then
                If depth = 0 Then Exit While
                depth -= 1
            ElseIf depth = 0 AndAlso (t.IsSym(";") OrElse t.IsWord("END") OrElse (t.Kind = TokKind.Word AndAlso StatementWords.Contains(t.Text))) Then
                Exit While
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

    Public Shared Function Render(tokens As IEnumerable(Of Tok)) As String
        Return String.Join(" ", tokens.Select(Function(t) t.Render()))
    End Function
End Class
