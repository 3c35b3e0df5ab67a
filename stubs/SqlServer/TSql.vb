' Stand-in for Microsoft SQL Server: reads T-SQL (tokens and statements) and writes the PostgreSQL that does
' the same work. Functions, operators and views that PostgreSQL can hold live in the schema tsql (Setup.vb);
' here only what can't be held there is rewritten: [brackets], string and case-kept column aliases, Convert,
' T-SQL types, variables, and a T-SQL function body (as PL/pgSQL).
Public Enum TokKind
    Word
    QIdent
    Str
    Num
    Var
    Sym
    Raw
End Enum

Public Class Tok
    Public Kind As TokKind
    Public Text As String
    Public Pre As String = " "
    Public Start As Integer

    Public Function [Is](ByVal word As String) As Boolean
        Return Kind = TokKind.Word AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsSym(ByVal s As String) As Boolean
        Return Kind = TokKind.Sym AndAlso Text = s
    End Function

    Public ReadOnly Property Up As String
        Get
            Return If(Kind = TokKind.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property

    Public Shared Function Make(ByVal kind As TokKind, ByVal text As String, Optional ByVal pre As String = " ") As Tok
        Return New Tok With {.Kind = kind, .Text = text, .Pre = pre}
    End Function
End Class

Public Class TSqlException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class Stmt
    Public Kind As String
    Public Toks As New List(Of Tok)
    Public Cond As List(Of Tok)
    Public Body As New List(Of Stmt)
    Public ElseStmt As Stmt
    Public Source As String
End Class

Public Module TSql
    ''' <summary>
    ''' WHILE, PRINT, GOTO, BEGIN TRY and other T-SQL statement words are not in this set, so they
    ''' don't end the statement before them as they would in SQL Server.
    ''' </summary>
    Public ReadOnly StatementStarts As New HashSet(Of String)(Split("SELECT INSERT UPDATE DELETE DECLARE SET IF ELSE BEGIN END RETURN CREATE ALTER DROP EXEC EXECUTE"))
    Friend ReadOnly NotExprEnd As New HashSet(Of String)(Split("SELECT DISTINCT ALL AND OR NOT THEN ELSE WHEN CASE LIKE IN IS BETWEEN AS ON BY FROM WHERE EXISTS"))
    Friend ReadOnly Keywords As New HashSet(Of String)(NotExprEnd.Concat(Split("END NULL GROUP ORDER HAVING UNION")))
    Friend ReadOnly ListEnds As New HashSet(Of String)(Split("FROM WHERE GROUP HAVING ORDER UNION"))

    Public Function Tokenize(ByVal sql As String) As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim i = 0
        Dim pre As New StringBuilder
        While i < sql.Length
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                pre.Append(c)
                i += 1
                Continue While
            End If
            If c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                End While
                pre.Append(" ")
                Continue While
            End If
            Dim t As New Tok With {.Pre = pre.ToString(), .Start = i}
            pre.Clear()
            ' Only 'strings' and [names] are read as quoted tokens. A "double-quoted" name, which
            ' SQL Server takes as an identifier by default, becomes separate symbol and word
            ' tokens. N'text' gives a word N followed by a string.
            If c = "'"c OrElse c = "["c Then
                Dim close = If(c = "["c, "]"c, c)
                Dim sb As New StringBuilder
                i += 1
                Do
                    If i >= sql.Length Then Throw New TSqlException("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                    If sql(i) = close Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                            sb.Append(close)
                            i += 2
                            Continue Do
                        End If
                        i += 1
                        Exit Do
                    End If
                    sb.Append(sql(i))
                    i += 1
                Loop
                t.Kind = If(c = "'"c, TokKind.Str, TokKind.QIdent)
                t.Text = sb.ToString()
            ElseIf Char.IsDigit(c) Then
                Dim s = i
                While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                t.Kind = TokKind.Num
                t.Text = sql.Substring(s, i - s)
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c Then
                Dim s = i
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c)
                    i += 1
                End While
                t.Kind = If(c = "@"c, TokKind.Var, TokKind.Word)
                t.Text = sql.Substring(s, i - s)
            Else
                Dim two = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                ' Only <>, <= and >= are joined into one symbol. SQL Server's != gives two
                ' symbols, ! and =.
                If two = "<>" OrElse two = "<=" OrElse two = ">=" Then
                    t.Text = two
                    i += 2
                Else
                    t.Text = c
                    i += 1
                End If
                t.Kind = TokKind.Sym
            End If
            list.Add(t)
        End While
        Return list
    End Function

    ' ---- statements -------------------------------------------------------------------------------

    ' The statements of t from p on; sql is the text the tokens were read from ("" inside a function body).
    Public Function Parse(ByVal sql As String, ByVal t As List(Of Tok), ByVal p As Integer) As List(Of Stmt)
        Dim list As New List(Of Stmt)
        While True
            SkipSemis(t, p)
            If p >= t.Count Then Exit While
            list.Add(ParseStmt(sql, t, p))
        End While
        Return list
    End Function

    Friend Sub SkipSemis(ByVal t As List(Of Tok), ByRef p As Integer)
        While p < t.Count AndAlso t(p).IsSym(";")
            p += 1
        End While
    End Sub

    Private Function ParseStmt(ByVal sql As String, ByVal t As List(Of Tok), ByRef p As Integer) As Stmt
        Dim u = t(p).Up
        If u = "BEGIN" Then
            Dim s As New Stmt With {.Kind = "BLOCK"}
            p += 1
            While True
                SkipSemis(t, p)
                If p >= t.Count Then Throw New TSqlException("Incorrect syntax: BEGIN without END.")
                If t(p).Is("END") Then Exit While
                s.Body.Add(ParseStmt(sql, t, p))
            End While
            p += 1
            Return s
        End If
        If u = "IF" Then
            Dim s As New Stmt With {.Kind = u}
            Dim e = Collect(t, p + 1, u)
            s.Cond = t.GetRange(p + 1, e - p - 1)
            p = e
            s.Body.Add(ParseStmt(sql, t, p))
            SkipSemis(t, p)
            If p < t.Count AndAlso t(p).Is("ELSE") Then
                p += 1
                s.ElseStmt = ParseStmt(sql, t, p)
            End If
            Return s
        End If
        If (u = "CREATE" OrElse u = "ALTER") AndAlso p + 2 < t.Count AndAlso (t(p + 1).Is("FUNCTION") OrElse t(p + 1).Is("VIEW")) Then
            Dim s As New Stmt With {.Kind = "MODULE", .Toks = t.GetRange(p, t.Count - p), .Source = If(sql = "", "", sql.Substring(t(p).Start))}
            p = t.Count
            Return s
        End If
        Dim j = Collect(t, p + 1, u)
        Dim st As New Stmt With {.Kind = "SQL", .Toks = t.GetRange(p, j - p)}
        If u = "DECLARE" OrElse u = "SET" OrElse u = "RETURN" Then st.Kind = u
        p = j
        Return st
    End Function

    ' The end of a statement (or an IF condition) that starts with the word first: the next statement
    ' keyword at paren depth 0 that does not belong to this statement.
    Private Function Collect(ByVal t As List(Of Tok), ByVal from As Integer, ByVal first As String) As Integer
        Dim depth = 0
        Dim caseDepth = 0
        Dim seenSet = False
        Dim i = from
        While i < t.Count
            Dim k = t(i)
            If k.IsSym("(") Then
                depth += 1
            ElseIf k.IsSym(")") Then
                depth -= 1
            ElseIf k.IsSym(";") AndAlso depth = 0 Then
                Exit While
            ElseIf k.Kind = TokKind.Word AndAlso depth = 0 Then
                Dim u = k.Up
                If u = "CASE" Then
                    caseDepth += 1
                ElseIf u = "END" AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf caseDepth = 0 AndAlso StatementStarts.Contains(u) Then
                    Dim prev = t(i - 1).Up
                    Dim keep = (u = "SELECT" AndAlso (prev = "UNION" OrElse prev = "ALL")) OrElse (u = "SET" AndAlso first = "UPDATE" AndAlso Not seenSet)
                    If Not keep Then Exit While
                    If u = "SET" Then seenSet = True
                End If
            End If
            i += 1
        End While
        Return i
    End Function

    ' ---- expressions and statements to PostgreSQL -------------------------------------------------

    Public Function Q(ByVal name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Public Function Lit(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Friend Function MatchParen(ByVal t As List(Of Tok), ByVal open As Integer) As Integer
        Dim d = 0
        For i = open To t.Count - 1
            If t(i).IsSym("(") Then d += 1
            If t(i).IsSym(")") Then
                d -= 1
                If d = 0 Then Return i
            End If
        Next
        Throw New TSqlException("Incorrect syntax: missing ')'.")
    End Function

    Public Function SplitTop(ByVal t As List(Of Tok), ByVal sep As String) As List(Of List(Of Tok))
        Dim parts As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim d = 0
        For Each k In t
            If k.IsSym("(") Then d += 1
            If k.IsSym(")") Then d -= 1
            If d = 0 AndAlso k.IsSym(sep) Then
                parts.Add(cur)
                cur = New List(Of Tok)
            Else
                cur.Add(k)
            End If
        Next
        parts.Add(cur)
        Return parts
    End Function

    ' A T-SQL type (a word and an optional (n) or (p,s)) at t(i) as a PostgreSQL type; a column's text is
    ' case-insensitive.
    Public Function MapType(ByVal t As List(Of Tok), ByRef i As Integer, Optional ByVal column As Boolean = False) As String
        Dim name = t(i).Text
        i += 1
        Dim size = ""
        If i < t.Count AndAlso t(i).IsSym("(") Then
            Dim e = MatchParen(t, i)
            size = "(" & String.Join(",", t.GetRange(i + 1, e - i - 1).Where(Function(k) Not k.IsSym(",")).Select(Function(k) k.Text)) & ")"
            i = e + 1
        End If
        Select Case name.ToUpperInvariant()
            Case "BIT" : Return "tsql.bit"
            ' Both types become integer, so values beyond their SQL Server ranges (0 to 255 for
            ' tinyint) are stored where SQL Server raises an overflow.
            Case "SMALLINT", "TINYINT" : Return "integer"
            ' PostgreSQL's timestamp keeps microseconds. SQL Server's datetime rounds to steps of
            ' about 3 ms.
            Case "DATETIME" : Return "timestamp"
            Case "VARCHAR" : Return "varchar" & size & If(column, " COLLATE tsql.ci", "")
            Case Else : Return name & size
        End Select
    End Function
End Module

' Turns the tokens of one statement into PostgreSQL text. Variables are literals (RPC parameters), session
' variables of the batch (tsql.getvar) or, inside a function body, PL/pgSQL variables named "@name".
Public Class Translator
    Public Params As New Dictionary(Of String, String)
    Public Vars As New Dictionary(Of String, String)
    Public Local As Boolean
    Public TopAliases As New List(Of String)

    Public Function VarRef(ByVal name As String) As String
        Dim key = name.ToLowerInvariant()
        If Params.ContainsKey(key) Then Return Params(key)
        ' Inside a function body, any variable is quoted as a PL/pgSQL name without checking a
        ' declaration. SQL Server reports "Must declare the scalar variable" when the function is
        ' created.
        If Local Then Return Q(key)
        If Vars.ContainsKey(key) Then Return "(tsql.getvar(" & Lit(key.Substring(1)) & ")::" & Vars(key) & ")"
        Throw New TSqlException("Must declare the scalar variable """ & name & """.")
    End Function

    ' Renders tokens; result tells whether the outermost SELECT list names the result columns as written.
    Public Function Sql(ByVal toks As List(Of Tok), ByVal result As Boolean) As String
        Dim t = Rewrite(toks)
        TopAliases.Clear()
        t = SelectLists(t, result, True)
        If result Then OrderBy(t)
        Return Render(t)
    End Function

    Public Function Render(ByVal t As List(Of Tok)) As String
        Dim sb As New StringBuilder
        For Each k In t
            sb.Append(If(sb.Length = 0, "", If(k.Pre = "", If(NeedsSpace(sb, k), " ", ""), k.Pre)))
            Select Case k.Kind
                Case TokKind.QIdent : sb.Append(Q(k.Text.ToLowerInvariant()))
                Case TokKind.Str : sb.Append(Lit(k.Text))
                Case TokKind.Var : sb.Append(VarRef(k.Text))
                Case Else : sb.Append(k.Text)
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Shared Function NeedsSpace(ByVal sb As StringBuilder, ByVal k As Tok) As Boolean
        Dim last = sb(sb.Length - 1)
        Return (Char.IsLetterOrDigit(last) OrElse last = """"c OrElse last = "'"c) AndAlso k.Kind <> TokKind.Sym
    End Function

    ' Convert(type, x) as CAST.
    Private Function Rewrite(ByVal src As List(Of Tok)) As List(Of Tok)
        Dim t As New List(Of Tok)(src)
        Dim i = 0
        While i < t.Count
            Dim k = t(i)
            If k.Is("CONVERT") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsSym("(") Then
                Dim e = MatchParen(t, i + 1)
                Dim args = SplitTop(t.GetRange(i + 2, e - i - 2), ",")
                Dim p = 0
                Dim typ = MapType(args(0), p)
                Dim repl As New List(Of Tok) From {Tok.Make(TokKind.Word, "CAST", k.Pre), Tok.Make(TokKind.Sym, "(", "")}
                ' Only the type and the expression are used. A third style argument, as in
                ' Convert(varchar, d, 120), is dropped, so the text format SQL Server would pick
                ' from it is not applied.
                repl.AddRange(args(1))
                repl.Add(Tok.Make(TokKind.Raw, "AS " & typ))
                repl.Add(Tok.Make(TokKind.Sym, ")", ""))
                t.RemoveRange(i, e - i + 1)
                t.InsertRange(i, repl)
            End If
            i += 1
        End While
        Return t
    End Function

    ' Each SELECT list: T-SQL aliases ('text', [text], expr alias) become AS "name". In the
    ' outermost list of a result the names keep the case they are written in, and plain column references
    ' get that name too; elsewhere names are folded to lower case as PostgreSQL does with plain names.
    Public Function SelectLists(ByVal t As List(Of Tok), ByVal result As Boolean, ByVal outer As Boolean) As List(Of Tok)
        Dim out As New List(Of Tok)
        Dim depth = 0
        Dim topSeen = Not outer
        Dim i = 0
        While i < t.Count
            Dim k = t(i)
            out.Add(k)
            If k.IsSym("(") Then depth += 1
            If k.IsSym(")") Then depth -= 1
            i += 1
            If Not k.Is("SELECT") Then Continue While
            Dim isTop = result AndAlso depth = 0 AndAlso Not topSeen
            If depth = 0 Then topSeen = True
            ' Only DISTINCT and ALL are passed over after SELECT. T-SQL's TOP n is not rewritten
            ' and stays at the front of the first list item.
            While i < t.Count AndAlso (t(i).Is("DISTINCT") OrElse t(i).Is("ALL"))
                out.Add(t(i))
                i += 1
            End While
            Dim items As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim d = 0
            While i < t.Count
                Dim x = t(i)
                If d = 0 AndAlso (x.IsSym(")") OrElse x.IsSym(";") OrElse (x.Kind = TokKind.Word AndAlso ListEnds.Contains(x.Up))) Then Exit While
                If x.IsSym("(") Then d += 1
                If x.IsSym(")") Then d -= 1
                If d = 0 AndAlso x.IsSym(",") Then
                    items.Add(cur)
                    cur = New List(Of Tok)
                Else
                    cur.Add(x)
                End If
                i += 1
            End While
            items.Add(cur)
            For n = 0 To items.Count - 1
                If n > 0 Then out.Add(Tok.Make(TokKind.Sym, ",", ""))
                out.AddRange(AliasItem(SelectLists(items(n), False, False), isTop))
            Next
        End While
        Return out
    End Function

    Private Function AliasItem(ByVal it As List(Of Tok), ByVal top As Boolean) As List(Of Tok)
        Dim n = it.Count
        If n = 0 Then Return it
        If n >= 3 AndAlso it(n - 2).Is("AS") Then
            it(n - 1) = AliasName(it(n - 1), top)
            Return it
        End If
        ' Only the alias forms "expr AS name" and "expr name" are recognised. SQL Server's "name =
        ' expr" form is left as written, which PostgreSQL reads as a comparison.
        If n >= 2 AndAlso IsAliasTok(it(n - 1)) AndAlso EndsExpr(it(n - 2)) Then
            it(n - 1) = AliasName(it(n - 1), top)
            it.Insert(n - 1, Tok.Make(TokKind.Word, "AS"))
            Return it
        End If
        If Not top OrElse it(n - 1).IsSym("*") Then Return it
        Dim colRef = True
        For j = 0 To n - 1
            If (j Mod 2 = 0 AndAlso Not IsAliasTok(it(j))) OrElse (j Mod 2 = 1 AndAlso Not it(j).IsSym(".")) OrElse it(j).Kind = TokKind.Str Then colRef = False
        Next
        If n Mod 2 = 0 Then colRef = False
        it.Add(Tok.Make(TokKind.Word, "AS"))
        it.Add(Tok.Make(TokKind.Raw, Q(If(colRef, it(n - 1).Text, "?column?"))))
        If colRef Then TopAliases.Add(it(n - 1).Text)
        Return it
    End Function

    Private Function AliasName(ByVal k As Tok, ByVal top As Boolean) As Tok
        If k.Kind = TokKind.Word AndAlso Not top Then Return k
        If top Then TopAliases.Add(k.Text)
        Return Tok.Make(TokKind.Raw, Q(If(top, k.Text, k.Text.ToLowerInvariant())), k.Pre)
    End Function

    Private Shared Function IsAliasTok(ByVal k As Tok) As Boolean
        Return k.Kind = TokKind.Str OrElse k.Kind = TokKind.QIdent OrElse (k.Kind = TokKind.Word AndAlso Not Keywords.Contains(k.Up))
    End Function

    Private Shared Function EndsExpr(ByVal k As Tok) As Boolean
        Select Case k.Kind
            Case TokKind.Num, TokKind.Str, TokKind.QIdent, TokKind.Var : Return True
            Case TokKind.Sym : Return k.Text = ")"
            Case TokKind.Word : Return Not NotExprEnd.Contains(k.Up)
        End Select
        Return False
    End Function

    ' The outermost ORDER BY: names of the result's columns as written, and NULLs first as in SQL Server.
    Public Sub OrderBy(ByVal t As List(Of Tok))
        Dim d = 0
        Dim at = -1
        For i = 0 To t.Count - 2
            If t(i).IsSym("(") Then d += 1
            If t(i).IsSym(")") Then d -= 1
            If d = 0 AndAlso t(i).Is("ORDER") AndAlso t(i + 1).Is("BY") Then at = i + 2
        Next
        If at < 0 Then Return
        Dim e = at
        d = 0
        While e < t.Count AndAlso Not (d = 0 AndAlso t(e).IsSym(";"))
            If t(e).IsSym("(") Then d += 1
            If t(e).IsSym(")") Then d -= 1
            e += 1
        End While
        Dim items = SplitTop(t.GetRange(at, e - at), ",")
        Dim out As New List(Of Tok)
        For n = 0 To items.Count - 1
            Dim it = items(n)
            If n > 0 Then out.Add(Tok.Make(TokKind.Sym, ",", ""))
            If it.Count = 1 AndAlso (it(0).Kind = TokKind.Word OrElse it(0).Kind = TokKind.QIdent) Then
                Dim name = TopAliases.Find(Function(a) String.Equals(a, it(0).Text, StringComparison.OrdinalIgnoreCase))
                If name IsNot Nothing Then it(0) = Tok.Make(TokKind.Raw, Q(name), it(0).Pre)
            End If
            out.AddRange(it)
            If it.Count > 0 Then out.Add(Tok.Make(TokKind.Raw, If(it(it.Count - 1).Is("DESC"), "NULLS LAST", "NULLS FIRST")))
        Next
        t.RemoveRange(at, e - at)
        t.InsertRange(at, out)
    End Sub

    ' CREATE TABLE: T-SQL column types and IDENTITY.
    Public Function ColumnDefs(ByVal t As List(Of Tok)) As List(Of Tok)
        If Not t(1).Is("TABLE") Then Return t
        Dim open = t.FindIndex(Function(k) k.IsSym("("))
        Dim close = MatchParen(t, open)
        Dim out As New List(Of Tok)(t.GetRange(0, open + 1))
        For Each d In SplitTop(t.GetRange(open + 1, close - open - 1), ",")
            If out.Count > open + 1 Then out.Add(Tok.Make(TokKind.Sym, ",", ""))
            out.Add(d(0))
            Dim w = 1
            out.Add(Tok.Make(TokKind.Raw, MapType(d, w, True)))
            While w < d.Count
                If d(w).Is("IDENTITY") Then
                    out.Add(Tok.Make(TokKind.Raw, "GENERATED BY DEFAULT AS IDENTITY"))
                    ' The (seed, increment) after IDENTITY is skipped, so numbering follows
                    ' PostgreSQL's identity defaults (1, then +1) rather than the seed and step
                    ' SQL Server would use.
                    If w + 1 < d.Count AndAlso d(w + 1).IsSym("(") Then w = MatchParen(d, w + 1)
                Else
                    out.Add(d(w))
                End If
                w += 1
            End While
        Next
        out.Add(Tok.Make(TokKind.Sym, ")", ""))
        Return out
    End Function

    ' ---- assignments: SELECT @v = expr [, ...] FROM ... ------------------------------------------------

    ' The assignments of the first SELECT list, and the statement with each item replaced by its expression
    ' wrapped in the text before and after (the variable's name stands for {0}).
    Public Function Assignments(ByVal toks As List(Of Tok), ByVal before As String, ByVal after As String, ByVal names As List(Of String)) As List(Of Tok)
        Dim t = Rewrite(toks)
        Dim e = 1
        Dim d = 0
        While e < t.Count AndAlso Not (d = 0 AndAlso (t(e).IsSym(";") OrElse (t(e).Kind = TokKind.Word AndAlso ListEnds.Contains(t(e).Up))))
            If t(e).IsSym("(") Then d += 1
            If t(e).IsSym(")") Then d -= 1
            e += 1
        End While
        Dim out As New List(Of Tok) From {t(0)}
        Dim n = 0
        For Each it In SplitTop(t.GetRange(1, e - 1), ",")
            If it.Count < 3 OrElse it(0).Kind <> TokKind.Var OrElse Not it(1).IsSym("=") Then Throw New TSqlException("A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.")
            If n > 0 Then out.Add(Tok.Make(TokKind.Sym, ",", ""))
            names.Add(it(0).Text.ToLowerInvariant())
            out.Add(Tok.Make(TokKind.Raw, String.Format(before, it(0).Text.ToLowerInvariant().Substring(1), n + 1)))
            out.AddRange(SelectLists(it.GetRange(2, it.Count - 2), False, False))
            out.Add(Tok.Make(TokKind.Raw, String.Format(after, it(0).Text.ToLowerInvariant().Substring(1), n + 1), ""))
            n += 1
        Next
        Dim rest = SelectLists(t.GetRange(e, t.Count - e), False, False)
        TopAliases.Clear()
        OrderBy(rest)
        out.AddRange(rest)
        Return out
    End Function

    ' DECLARE @a [AS] type [= expr], ...: (name, PostgreSQL type, initial value tokens or Nothing).
    Public Function Declarations(ByVal toks As List(Of Tok)) As List(Of Tuple(Of String, String, List(Of Tok)))
        Dim list As New List(Of Tuple(Of String, String, List(Of Tok)))
        For Each it In SplitTop(toks.GetRange(1, toks.Count - 1), ",")
            Dim p = If(it(1).Is("AS"), 2, 1)
            Dim typ = MapType(it, p)
            Dim init As List(Of Tok) = Nothing
            If p < it.Count AndAlso it(p).IsSym("=") Then init = it.GetRange(p + 1, it.Count - p - 1)
            list.Add(Tuple.Create(it(0).Text.ToLowerInvariant(), typ, init))
        Next
        Return list
    End Function

    ' ---- CREATE FUNCTION name (@a type, ...) RETURNS type AS <T-SQL body>, as PL/pgSQL --------------------

    ' t(p) is the parameter list after the function's name.
    Public Function Routine(ByVal t As List(Of Tok), ByVal name As String, ByVal p As Integer) As String
        Dim e = MatchParen(t, p)
        Dim pars As New List(Of String)
        For Each it In SplitTop(t.GetRange(p + 1, e - p - 1), ",")
            Dim k = If(it(1).Is("AS"), 2, 1)
            pars.Add(Q(it(0).Text.ToLowerInvariant()) & " " & MapType(it, k))
        Next
        p = e + 2
        Dim returns = MapType(t, p)
        Local = True
        Dim decls As New StringBuilder("DECLARE ""_r"" record;" & vbLf)
        Dim code = PlBody(Parse("", t, p + 1), decls)
        Return "CREATE FUNCTION " & name & "(" & String.Join(", ", pars) & ") RETURNS " & returns &
            " LANGUAGE plpgsql AS $tsql$" & vbLf & decls.ToString() & "BEGIN" & vbLf & code & "END $tsql$"
    End Function

    Private Function PlBody(ByVal body As List(Of Stmt), ByVal decls As StringBuilder) As String
        Dim sb As New StringBuilder
        For Each s In body
            Select Case s.Kind
                Case "BLOCK"
                    sb.Append(PlBody(s.Body, decls))
                Case "IF"
                    sb.Append("IF " & Sql(s.Cond, False) & " THEN" & vbLf & PlBody(s.Body, decls))
                    If s.ElseStmt IsNot Nothing Then sb.Append("ELSE" & vbLf & PlBody(New List(Of Stmt) From {s.ElseStmt}, decls))
                    sb.Append("END IF;" & vbLf)
                Case "DECLARE"
                    For Each d In Declarations(s.Toks)
                        decls.Append(Q(d.Item1) & " " & d.Item2 & ";" & vbLf)
                        If d.Item3 IsNot Nothing Then sb.Append(Q(d.Item1) & " := " & Sql(d.Item3, False) & ";" & vbLf)
                    Next
                Case "SET"
                    sb.Append(Q(s.Toks(1).Text.ToLowerInvariant()) & " := " & Sql(s.Toks.GetRange(3, s.Toks.Count - 3), False) & ";" & vbLf)
                Case "RETURN"
                    sb.Append("RETURN " & Sql(s.Toks.GetRange(1, s.Toks.Count - 1), False) & ";" & vbLf)
                Case Else
                    ' SELECT @v = expr [, ...] FROM ...: the last row's values.
                    Dim names As New List(Of String)
                    Dim query = Render(Assignments(s.Toks, "", " AS c{1}", names))
                    sb.Append("FOR ""_r"" IN " & query & " LOOP" & vbLf)
                    For n = 0 To names.Count - 1
                        sb.Append(Q(names(n)) & " := ""_r"".c" & (n + 1) & ";" & vbLf)
                    Next
                    sb.Append("END LOOP;" & vbLf)
            End Select
        Next
        Return sb.ToString()
    End Function

    Public Shared Function IsAssignment(ByVal s As Stmt) As Boolean
        Return s.Kind = "SQL" AndAlso s.Toks(0).Is("SELECT") AndAlso s.Toks.Count > 2 AndAlso s.Toks(1).Kind = TokKind.Var AndAlso s.Toks(2).IsSym("=")
    End Function
End Class
