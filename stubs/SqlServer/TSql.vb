' Stand-in for Microsoft SQL Server: reads T-SQL (tokens and statements) and writes the PostgreSQL that does
' the same work. Functions, operators and views that PostgreSQL can hold live in the schema tsql (Setup.vb);
' here only what can't be held there is rewritten: [brackets], string and case-kept column aliases, Convert,
' T-SQL types, variables, and T-SQL function bodies (as PL/pgSQL).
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
    Public Render As String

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
    Public ReadOnly StatementStarts As New HashSet(Of String)(Split("SELECT INSERT UPDATE DELETE DECLARE SET IF ELSE WHILE BEGIN END RETURN CREATE ALTER DROP EXEC EXECUTE TRUNCATE PRINT USE GRANT COMMIT ROLLBACK BREAK CONTINUE"))
    Friend ReadOnly NotExprEnd As New HashSet(Of String)(Split("SELECT DISTINCT ALL TOP AND OR NOT THEN ELSE WHEN CASE LIKE IN IS BETWEEN AS ON BY ESCAPE COLLATE FROM WHERE EXISTS"))
    Friend ReadOnly Keywords As New HashSet(Of String)(Split("SELECT DISTINCT ALL TOP AND OR NOT THEN ELSE WHEN CASE END LIKE IN IS BETWEEN AS ON BY ESCAPE COLLATE FROM WHERE NULL EXISTS GROUP ORDER HAVING UNION INTO"))
    Friend ReadOnly ListEnds As New HashSet(Of String)(Split("FROM INTO WHERE GROUP HAVING ORDER UNION EXCEPT INTERSECT FOR OPTION"))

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
            If c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
                pre.Append(" ")
                Continue While
            End If
            Dim t As New Tok With {.Pre = pre.ToString(), .Start = i}
            pre.Clear()
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then
                i += 1
                c = "'"c
            End If
            If c = "'"c OrElse c = "["c OrElse c = """"c Then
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
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s = i
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c OrElse
                        ((sql(i) = "+"c OrElse sql(i) = "-"c) AndAlso (sql(i - 1) = "e"c OrElse sql(i - 1) = "E"c)))
                    i += 1
                End While
                t.Kind = TokKind.Num
                t.Text = sql.Substring(s, i - s)
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s = i
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".IndexOf(sql(i)) >= 0)
                    i += 1
                End While
                t.Kind = If(c = "@"c, TokKind.Var, TokKind.Word)
                t.Text = sql.Substring(s, i - s)
            Else
                Dim two = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = "<=" OrElse two = ">=" OrElse two = "!<" OrElse two = "!>" Then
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

    Public Function Parse(ByVal sql As String) As List(Of Stmt)
        Dim t = Tokenize(sql)
        Dim p = 0
        Dim list As New List(Of Stmt)
        While True
            SkipSemis(t, p)
            If p >= t.Count Then Exit While
            list.Add(ParseStmt(sql, t, p))
        End While
        Return list
    End Function

    Public Function ParseStmtPublic(ByVal t As List(Of Tok), ByRef p As Integer) As Stmt
        Return ParseStmt("", t, p)
    End Function

    Friend Sub SkipSemis(ByVal t As List(Of Tok), ByRef p As Integer)
        While p < t.Count AndAlso t(p).IsSym(";")
            p += 1
        End While
    End Sub

    Private Function ParseStmt(ByVal sql As String, ByVal t As List(Of Tok), ByRef p As Integer) As Stmt
        SkipSemis(t, p)
        If p >= t.Count Then Return New Stmt With {.Kind = "BLOCK"}
        Dim u = t(p).Up
        Dim nxt = If(p + 1 < t.Count, t(p + 1).Up, "")
        If u = "BEGIN" AndAlso nxt <> "TRAN" AndAlso nxt <> "TRANSACTION" Then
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
        If u = "IF" OrElse u = "WHILE" Then
            Dim s As New Stmt With {.Kind = u}
            Dim e = Collect(t, p + 1, "IF")
            s.Cond = t.GetRange(p + 1, e - p - 1)
            p = e
            s.Body.Add(ParseStmt(sql, t, p))
            SkipSemis(t, p)
            If u = "IF" AndAlso p < t.Count AndAlso t(p).Is("ELSE") Then
                p += 1
                s.ElseStmt = ParseStmt(sql, t, p)
            End If
            Return s
        End If
        If (u = "CREATE" OrElse u = "ALTER") AndAlso p + 1 < t.Count Then
            Dim k = p + 1
            If t(k).Is("OR") AndAlso k + 2 < t.Count Then k += 2
            If "FUNCTION PROCEDURE PROC VIEW TRIGGER".Split(" "c).Contains(t(k).Up) Then
                Dim s As New Stmt With {.Kind = "MODULE", .Toks = t.GetRange(p, t.Count - p), .Source = If(sql = "", "", sql.Substring(t(p).Start))}
                p = t.Count
                Return s
            End If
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
        Dim seenBody = False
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
                Dim prev = If(i > 0, t(i - 1).Up, "")
                If u = "VALUES" Then seenBody = True
                If u = "CASE" Then
                    caseDepth += 1
                ElseIf u = "END" AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf caseDepth = 0 AndAlso StatementStarts.Contains(u) Then
                    Dim keep = False
                    Select Case u
                        Case "SELECT"
                            keep = prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse
                                ((first = "INSERT" OrElse first = "WITH") AndAlso Not seenBody)
                            If first = "INSERT" OrElse first = "WITH" Then seenBody = True
                        Case "SET"
                            keep = (first = "UPDATE" AndAlso Not seenSet) OrElse prev = "DELETE" OrElse prev = "UPDATE" OrElse first = "ALTER"
                            If first = "UPDATE" Then seenSet = True
                        Case "DELETE", "UPDATE", "INSERT"
                            keep = prev = "ON" OrElse (first = "WITH" AndAlso Not seenBody)
                            If first = "WITH" Then seenBody = True
                        Case "IF"
                            keep = "TABLE VIEW FUNCTION PROCEDURE PROC INDEX DATABASE SCHEMA TRIGGER".Split(" "c).Contains(prev)
                        Case "DROP", "ALTER"
                            keep = first = "ALTER"
                        Case "EXEC", "EXECUTE"
                            keep = first = "INSERT"
                    End Select
                    If Not keep Then Exit While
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

    ' A T-SQL type (one or two words and an optional (n), (p,s) or (max)) at t(i) as a PostgreSQL type.
    Public Function MapType(ByVal t As List(Of Tok), ByRef i As Integer, Optional ByVal column As Boolean = False) As String
        Dim written = t(i).Text
        Dim name = written.ToUpperInvariant()
        i += 1
        If name = "DOUBLE" AndAlso i < t.Count AndAlso t(i).Is("PRECISION") Then i += 1
        If (name = "CHAR" OrElse name = "CHARACTER" OrElse name = "NCHAR") AndAlso i < t.Count AndAlso t(i).Is("VARYING") Then
            name = "VARCHAR"
            i += 1
        End If
        Dim args As New List(Of String)
        If i < t.Count AndAlso t(i).IsSym("(") Then
            Dim e = MatchParen(t, i)
            For k = i + 1 To e - 1
                If Not t(k).IsSym(",") Then args.Add(t(k).Text)
            Next
            i = e + 1
        End If
        Dim a = If(args.Count > 0, "(" & String.Join(",", args) & ")", "")
        Select Case name
            Case "INT", "INTEGER" : Return "integer"
            Case "BIGINT" : Return "bigint"
            Case "SMALLINT", "TINYINT" : Return "smallint"
            Case "BIT" : Return "tsql.bit"
            Case "DECIMAL", "NUMERIC", "DEC" : Return "numeric" & If(args.Count > 0, a, "(18,0)")
            Case "MONEY" : Return "numeric(19,4)"
            Case "SMALLMONEY" : Return "numeric(10,4)"
            Case "FLOAT" : Return If(args.Count > 0 AndAlso Val(args(0)) <= 24, "real", "double precision")
            Case "REAL" : Return "real"
            Case "DOUBLE" : Return "double precision"
            Case "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "CHARACTER"
                If args.Count > 0 AndAlso args(0).ToUpperInvariant() = "MAX" Then Return "text" & If(column, " COLLATE tsql.ci", "")
                Return "varchar" & a & If(column, " COLLATE tsql.ci", "")
            Case "TEXT", "NTEXT", "XML" : Return "text" & If(column, " COLLATE tsql.ci", "")
            Case "SYSNAME" : Return "varchar(128)"
            Case "DATETIME", "SMALLDATETIME", "DATETIME2", "TIMESTAMP" : Return "timestamp"
            Case "DATETIMEOFFSET" : Return "timestamptz"
            Case "DATE" : Return "date"
            Case "TIME" : Return "time"
            Case "UNIQUEIDENTIFIER" : Return "uuid"
            Case "VARBINARY", "BINARY", "IMAGE" : Return "bytea"
            Case Else : Return written & a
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
            If k.Render IsNot Nothing Then
                sb.Append(k.Render)
                Continue For
            End If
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

    ' Convert(type, x[, style]) as CAST, T-SQL types in CAST, INFORMATION_SCHEMA views, DELETE/INSERT
    ' without FROM/INTO, and PROC for PROCEDURE.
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
                repl.AddRange(args(1))
                repl.Add(Tok.Make(TokKind.Raw, "AS " & typ))
                repl.Add(Tok.Make(TokKind.Sym, ")", ""))
                t.RemoveRange(i, e - i + 1)
                t.InsertRange(i, repl)
                Continue While
            End If
            If k.Is("CAST") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsSym("(") Then
                Dim e = MatchParen(t, i + 1)
                Dim d = 0
                For j = i + 2 To e - 1
                    If t(j).IsSym("(") Then d += 1
                    If t(j).IsSym(")") Then d -= 1
                    If d = 0 AndAlso t(j).Is("AS") AndAlso j + 1 < e Then
                        Dim p = j + 1
                        Dim typ = MapType(t, p)
                        t.RemoveRange(j + 1, e - j - 1)
                        t.Insert(j + 1, Tok.Make(TokKind.Raw, typ))
                        Exit For
                    End If
                Next
            End If
            If k.Is("INFORMATION_SCHEMA") AndAlso i + 2 < t.Count AndAlso t(i + 1).IsSym(".") Then
                t(i) = Tok.Make(TokKind.Word, "tsql", k.Pre)
                t(i + 2) = Tok.Make(TokKind.Word, t(i + 2).Text.ToLowerInvariant(), "")
            End If
            If i = 0 AndAlso k.Is("DELETE") AndAlso t.Count > 1 AndAlso Not t(1).Is("FROM") Then t.Insert(1, Tok.Make(TokKind.Word, "FROM"))
            If i = 0 AndAlso k.Is("INSERT") AndAlso t.Count > 1 AndAlso Not t(1).Is("INTO") Then t.Insert(1, Tok.Make(TokKind.Word, "INTO"))
            If k.Is("PROC") Then t(i) = Tok.Make(TokKind.Word, "PROCEDURE", k.Pre)
            i += 1
        End While
        Return t
    End Function

    ' Each SELECT list: T-SQL aliases ('text', [text], alias = expr, expr alias) become AS "name". In the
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
        If it(0).Kind = TokKind.Var AndAlso n >= 2 AndAlso it(1).IsSym("=") Then Return it
        If n >= 3 AndAlso it(n - 2).Is("AS") Then
            SetAlias(it(n - 1), top)
            Return it
        End If
        If n >= 2 AndAlso IsAliasTok(it(n - 1)) AndAlso EndsExpr(it(n - 2)) Then
            SetAlias(it(n - 1), top)
            it.Insert(n - 1, Tok.Make(TokKind.Word, "AS"))
            Return it
        End If
        If n >= 3 AndAlso IsAliasTok(it(0)) AndAlso it(1).IsSym("=") Then
            Dim a = it(0)
            Dim e = it.GetRange(2, n - 2)
            e.Add(Tok.Make(TokKind.Word, "AS"))
            e.Add(Tok.Make(a.Kind, a.Text))
            SetAlias(e(e.Count - 1), top)
            Return e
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

    Private Sub SetAlias(ByVal k As Tok, ByVal top As Boolean)
        If k.Kind = TokKind.Word AndAlso Not top Then Return
        k.Render = Q(If(top, k.Text, k.Text.ToLowerInvariant()))
        If top Then TopAliases.Add(k.Text)
    End Sub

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
        While e < t.Count AndAlso Not (d = 0 AndAlso (t(e).IsSym(";") OrElse t(e).Is("OPTION") OrElse t(e).Is("FOR")))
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

    ' CREATE TABLE and ALTER TABLE ... ADD: T-SQL column types and IDENTITY; no CLUSTERED, ASC/DESC or
    ' WITH (...) in keys, nor ON [PRIMARY] after the table.
    Public Function ColumnDefs(ByVal src As List(Of Tok)) As List(Of Tok)
        Dim t As New List(Of Tok)(src)
        t.RemoveAll(Function(k) k.Is("CLUSTERED") OrElse k.Is("NONCLUSTERED"))
        If t.Count < 3 OrElse Not t(1).Is("TABLE") Then Return t
        Dim create = t(0).Is("CREATE")
        Dim head As List(Of Tok)
        Dim defs As List(Of List(Of Tok))
        If create Then
            Dim open = t.FindIndex(Function(k) k.IsSym("("))
            If open < 0 Then Return t
            Dim close = MatchParen(t, open)
            head = t.GetRange(0, open + 1)
            defs = SplitTop(t.GetRange(open + 1, close - open - 1), ",")
        Else
            Dim add = t.FindIndex(Function(k) k.Is("ADD"))
            If add < 0 Then Return t
            head = t.GetRange(0, add)
            defs = SplitTop(t.GetRange(add + 1, t.Count - add - 1), ",")
        End If
        Dim out As New List(Of Tok)(head)
        For n = 0 To defs.Count - 1
            Dim d = defs(n)
            If n > 0 Then out.Add(Tok.Make(TokKind.Sym, ",", ""))
            If Not create Then out.Add(Tok.Make(TokKind.Word, "ADD"))
            Dim w As Integer
            If d.Count >= 2 AndAlso Not "CONSTRAINT PRIMARY UNIQUE FOREIGN CHECK INDEX".Split(" "c).Contains(d(0).Up) Then
                w = 1
                Dim typ = MapType(d, w, True)
                out.Add(d(0))
                out.Add(Tok.Make(TokKind.Raw, typ))
            Else
                w = 0
            End If
            While w < d.Count
                If d(w).Is("IDENTITY") OrElse d(w).Is("WITH") Then
                    If d(w).Is("IDENTITY") Then out.Add(Tok.Make(TokKind.Raw, "GENERATED BY DEFAULT AS IDENTITY"))
                    If w + 1 < d.Count AndAlso d(w + 1).IsSym("(") Then w = MatchParen(d, w + 1)
                ElseIf Not d(w).Is("ASC") AndAlso Not d(w).Is("DESC") Then
                    out.Add(d(w))
                End If
                w += 1
            End While
        Next
        If create Then out.Add(Tok.Make(TokKind.Sym, ")", ""))
        Return out
    End Function

    ' ---- assignments: SELECT @v = expr [, ...] FROM ... ------------------------------------------------

    ' The assignments of the first SELECT list, and the statement with each item replaced by its expression
    ' wrapped in the text before and after (the variable's name stands for {0}).
    Public Function Assignments(ByVal toks As List(Of Tok), ByVal before As String, ByVal after As String, ByVal names As List(Of String)) As List(Of Tok)
        Dim t = Rewrite(toks)
        Dim i = 1
        While i < t.Count AndAlso (t(i).Is("DISTINCT") OrElse t(i).Is("ALL"))
            i += 1
        End While
        Dim e = i
        Dim d = 0
        While e < t.Count AndAlso Not (d = 0 AndAlso (t(e).IsSym(";") OrElse (t(e).Kind = TokKind.Word AndAlso ListEnds.Contains(t(e).Up))))
            If t(e).IsSym("(") Then d += 1
            If t(e).IsSym(")") Then d -= 1
            e += 1
        End While
        Dim out As New List(Of Tok)(t.GetRange(0, i))
        Dim n = 0
        For Each it In SplitTop(t.GetRange(i, e - i), ",")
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
            If it.Count < 2 OrElse it(0).Kind <> TokKind.Var Then Throw New TSqlException("Incorrect syntax near DECLARE.")
            Dim p = If(it(1).Is("AS"), 2, 1)
            If it(p).Is("TABLE") OrElse it(p).Is("CURSOR") Then Throw New TSqlException("DECLARE " & it(p).Text & " is not supported by this stand-in.")
            Dim typ = MapType(it, p)
            Dim init As List(Of Tok) = Nothing
            If p < it.Count AndAlso it(p).IsSym("=") Then init = it.GetRange(p + 1, it.Count - p - 1)
            list.Add(Tuple.Create(it(0).Text.ToLowerInvariant(), typ, init))
        Next
        Return list
    End Function

    ' ---- CREATE/ALTER FUNCTION and PROCEDURE with a T-SQL body, as PL/pgSQL ---------------------------

    Public Function Routine(ByVal t As List(Of Tok), ByVal alter As Boolean) As String
        Dim p = 1
        If t(p).Is("OR") Then p += 2
        Dim isProc = Not t(p).Is("FUNCTION")
        p += 1
        Dim nameStart = p
        While p < t.Count AndAlso (t(p).IsSym(".") OrElse t(p).Kind = TokKind.Word OrElse t(p).Kind = TokKind.QIdent) AndAlso Not t(p).Is("AS")
            p += 1
        End While
        Dim name = Render(t.GetRange(nameStart, p - nameStart))
        Dim pars As New List(Of String)
        Dim parTokens As List(Of Tok)
        If p < t.Count AndAlso t(p).IsSym("(") Then
            Dim e = MatchParen(t, p)
            parTokens = t.GetRange(p + 1, e - p - 1)
            p = e + 1
        Else
            Dim e = p
            While e < t.Count AndAlso Not t(e).Is("AS") AndAlso Not t(e).Is("WITH")
                e += 1
            End While
            parTokens = t.GetRange(p, e - p)
            p = e
        End If
        For Each it In SplitTop(parTokens, ",")
            If it.Count = 0 Then Continue For
            Dim k = If(it.Count > 1 AndAlso it(1).Is("AS"), 2, 1)
            Dim typ = MapType(it, k)
            Dim def = ""
            If k < it.Count AndAlso it(k).IsSym("=") Then def = " DEFAULT " & Render(it.GetRange(k + 1, it.Count - k - 1))
            pars.Add(Q(it(0).Text.ToLowerInvariant()) & " " & typ & def)
        Next
        Dim returns = ""
        If t(p).Is("RETURNS") Then
            p += 1
            If t(p).Is("TABLE") OrElse t(p).Kind = TokKind.Var Then Throw New TSqlException("Table-valued functions are not supported by this stand-in.")
            returns = " RETURNS " & MapType(t, p)
        End If
        While p < t.Count AndAlso Not t(p).Is("AS")
            p += 1
        End While
        p += 1
        Dim body As New List(Of Stmt)
        While True
            SkipSemis(t, p)
            If p >= t.Count Then Exit While
            body.Add(ParseStmtPublic(t, p))
        End While
        Local = True
        Dim decls As New StringBuilder("DECLARE ""_r"" record;" & vbLf)
        Dim code = PlBody(body, decls)
        Return "CREATE " & If(alter, "OR REPLACE ", "") & If(isProc, "PROCEDURE ", "FUNCTION ") & name & "(" & String.Join(", ", pars) & ")" & returns &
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
                Case "WHILE"
                    sb.Append("WHILE " & Sql(s.Cond, False) & " LOOP" & vbLf & PlBody(s.Body, decls) & "END LOOP;" & vbLf)
                Case "DECLARE"
                    For Each d In Declarations(s.Toks)
                        decls.Append(Q(d.Item1) & " " & d.Item2 & ";" & vbLf)
                        If d.Item3 IsNot Nothing Then sb.Append(Q(d.Item1) & " := " & Sql(d.Item3, False) & ";" & vbLf)
                    Next
                Case "SET"
                    If s.Toks.Count > 3 AndAlso s.Toks(1).Kind = TokKind.Var AndAlso s.Toks(2).IsSym("=") Then
                        sb.Append(Q(s.Toks(1).Text.ToLowerInvariant()) & " := " & Sql(s.Toks.GetRange(3, s.Toks.Count - 3), False) & ";" & vbLf)
                    End If
                Case "RETURN"
                    sb.Append("RETURN " & Sql(s.Toks.GetRange(1, s.Toks.Count - 1), False) & ";" & vbLf)
                Case Else
                    If IsAssignment(s) Then
                        Dim names As New List(Of String)
                        Dim query = Render(Assignments(s.Toks, "", " AS c{1}", names))
                        sb.Append("FOR ""_r"" IN " & query & " LOOP" & vbLf)
                        For n = 0 To names.Count - 1
                            sb.Append(Q(names(n)) & " := ""_r"".c" & (n + 1) & ";" & vbLf)
                        Next
                        sb.Append("END LOOP;" & vbLf)
                    Else
                        sb.Append(Sql(ColumnDefs(s.Toks), False) & ";" & vbLf)
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

    Public Shared Function IsAssignment(ByVal s As Stmt) As Boolean
        If s.Kind <> "SQL" OrElse Not s.Toks(0).Is("SELECT") Then Return False
        Dim i = 1
        While i < s.Toks.Count AndAlso (s.Toks(i).Is("DISTINCT") OrElse s.Toks(i).Is("ALL"))
            i += 1
        End While
        Return i + 1 < s.Toks.Count AndAlso s.Toks(i).Kind = TokKind.Var AndAlso s.Toks(i + 1).IsSym("=")
    End Function
End Class
