' Stand-in for Microsoft SQL Server: runs the T-SQL batches of one client connection, statement by statement,
' on that connection's own PostgreSQL connection, and keeps every answer until the batch has ended.
Public Enum ColKind
    Bit
    Int2
    Int4
    Int8
    Float4
    Float8
    [Decimal]
    DateTime
    NVarChar
End Enum

Public Class ColInfo
    Public Name As String
    Public Kind As ColKind
    Public Scale As Integer
    Public Max As Boolean
End Class

' One statement's answer: a result set (Columns and Rows as PostgreSQL text, Nothing for NULL), a row count,
' or an error.
Public Class Result
    Public Columns As List(Of ColInfo)
    Public Rows As New List(Of String())
    Public HasCount As Boolean
    Public Count As Long
    Public Command As Integer
    Public ErrorText As String
    Public ErrorNumber As Integer = 50000
End Class

Public Class Engine
    Private ReadOnly Pg As NpgsqlConnection
    Private ReadOnly Database As String
    Private Tr As Translator
    Private Results As List(Of Result)

    Public Sub New(ByVal db As String)
        Database = db
        Dim b As New NpgsqlConnectionStringBuilder With {
            .Host = Settings.PgHost, .Port = Settings.PgPort, .Username = Settings.PgUser,
            .Database = If(LCase(db) = "master", "postgres", LCase(db)),
            .SearchPath = "dbo,tsql,pg_catalog,public", .Options = "-c DateStyle=ISO,MDY",
            .Pooling = False, .CommandTimeout = 0, .Timeout = 15}
        Pg = New NpgsqlConnection(b.ConnectionString)
        Pg.Open()
        Setup.Ensure(Pg)
    End Sub

    Public Sub Close()
        Pg.Dispose()
    End Sub

    Public Function RunBatch(ByVal sql As String, ByVal params As Dictionary(Of String, String)) As List(Of Result)
        Results = New List(Of Result)
        Tr = New Translator With {.Params = params}
        Try
            For Each s In TSql.Parse(sql)
                If Not Exec(s) Then Exit For
            Next
        Catch ex As Exception
            Dim pe = TryCast(ex, PostgresException)
            Results.Add(New Result With {.ErrorText = If(pe IsNot Nothing, pe.MessageText, ex.Message)})
            If pe Is Nothing AndAlso TypeOf ex IsNot TSqlException Then Console.Error.WriteLine(ex.ToString())
        End Try
        Return Results
    End Function

    Private Function Exec(ByVal s As Stmt) As Boolean
        Select Case s.Kind
            Case "BLOCK"
                For Each b In s.Body
                    If Not Exec(b) Then Return False
                Next
            Case "IF"
                If Truth(s.Cond) Then Return Exec(s.Body(0))
                If s.ElseStmt IsNot Nothing Then Return Exec(s.ElseStmt)
            Case "WHILE"
                While Truth(s.Cond)
                    If Not Exec(s.Body(0)) Then Return False
                End While
            Case "DECLARE"
                For Each d In Tr.Declarations(s.Toks)
                    Tr.Vars(d.Item1) = d.Item2
                    SetVar(d.Item1, d.Item3)
                Next
            Case "SET"
                If s.Toks.Count > 3 AndAlso s.Toks(1).Kind = TokKind.Var AndAlso s.Toks(2).IsSym("=") Then
                    Tr.VarRef(s.Toks(1).Text)
                    SetVar(s.Toks(1).Text.ToLowerInvariant(), s.Toks.GetRange(3, s.Toks.Count - 3))
                End If
            Case "RETURN"
                Return False
            Case "MODULE"
                CreateModule(s)
            Case Else
                Statement(s)
        End Select
        Return True
    End Function

    Private Function Truth(ByVal cond As List(Of Tok)) As Boolean
        Return Scalar("SELECT CASE WHEN " & Tr.Sql(cond, False) & " THEN 1 ELSE 0 END") = "1"
    End Function

    Private Sub SetVar(ByVal name As String, ByVal value As List(Of Tok))
        Scalar("SELECT tsql.setvar(" & TSql.Lit(name.Substring(1)) & ", " & If(value Is Nothing, "NULL", "(" & Tr.Sql(value, False) & ")::text") & ")")
    End Sub

    Private Sub Statement(ByVal s As Stmt)
        Dim t = s.Toks
        If Translator.IsAssignment(s) Then
            Dim names As New List(Of String)
            Dim query = Tr.Render(Tr.Assignments(t, "tsql.setvar('{0}', (", ")::text)", names))
            For Each n In names
                Tr.VarRef(n)
            Next
            Run(query, &HC1, False)
            Return
        End If
        Dim u = t(0).Up
        Select Case u
            Case "SELECT", "WITH"
                Run(Tr.Sql(t, True), &HC1, True)
            Case "INSERT", "UPDATE", "DELETE"
                Run(Tr.Sql(t, False), If(u = "INSERT", &HC3, If(u = "DELETE", &HC4, &HC5)), False)
            Case "CREATE", "ALTER"
                Run(Tr.Sql(Tr.ColumnDefs(t), False), 0, False)
            Case "DROP"
                Run(Tr.Sql(t, False), 0, False)
                If t.Count > 2 AndAlso "FUNCTION PROCEDURE PROC VIEW".Split(" "c).Contains(t(1).Up) Then
                    Scalar("DELETE FROM tsql.objtext WHERE name = " & TSql.Lit(t(t.Count - 1).Text.ToLowerInvariant()))
                End If
            Case "TRUNCATE", "GRANT"
                Run(Tr.Sql(t, False), 0, False)
            Case "BEGIN", "COMMIT", "ROLLBACK"
                Run(If(u = "BEGIN", "BEGIN", u), 0, False)
            Case "USE"
                If t.Count > 1 AndAlso LCase(t(1).Text) <> LCase(Database) Then Throw New TSqlException("USE " & t(1).Text & ": this stand-in serves only the database named at login.")
            Case "PRINT", "GO", "SET"
            Case "EXEC", "EXECUTE"
                ExecProc(t.GetRange(1, t.Count - 1))
            Case Else
                ExecProc(t)
        End Select
    End Sub

    ' EXEC name args: sp_helptext, a PostgreSQL procedure (CALL) or a function (its rows are the result).
    Private Sub ExecProc(ByVal t As List(Of Tok))
        Dim p = 0
        While p < t.Count AndAlso (t(p).IsSym(".") OrElse ((t(p).Kind = TokKind.Word OrElse t(p).Kind = TokKind.QIdent) AndAlso (p = 0 OrElse t(p - 1).IsSym("."))))
            p += 1
        End While
        Dim name = t(p - 1).Text.ToLowerInvariant()
        Dim args As New List(Of String)
        If p < t.Count Then
            For Each a In TSql.SplitTop(t.GetRange(p, t.Count - p), ",")
                If a.Count > 2 AndAlso a(0).Kind = TokKind.Var AndAlso a(1).IsSym("=") Then a = a.GetRange(2, a.Count - 2)
                a.RemoveAll(Function(k) k.Is("OUTPUT") OrElse k.Is("OUT"))
                If name = "sp_helptext" Then
                    HelpText(a(a.Count - 1).Text)
                    Return
                End If
                args.Add(Tr.Sql(a, False))
            Next
        End If
        Dim kind = Scalar("SELECT p.prokind FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE p.proname = " &
                          TSql.Lit(name) & " AND n.nspname IN ('dbo', 'public') LIMIT 1")
        If kind Is Nothing Then Throw New TSqlException("Could not find stored procedure '" & t(p - 1).Text & "'.")
        Dim target = Tr.Render(t.GetRange(0, p)) & "(" & String.Join(", ", args) & ")"
        If kind = "p" Then Run("CALL " & target, 0, False) Else Run("SELECT * FROM " & target, &HC1, True)
    End Sub

    ' sp_helptext: the text the view or routine was created with, one row per line.
    Private Sub HelpText(ByVal name As String)
        Dim key = name.Substring(name.LastIndexOf("."c) + 1).Trim("["c, "]"c).ToLowerInvariant()
        Dim body = Scalar("SELECT body FROM tsql.objtext WHERE name = " & TSql.Lit(key))
        If body Is Nothing Then Throw New TSqlException("The object '" & name & "' does not exist in database '" & Database & "' or is invalid for this operation.")
        Dim r As New Result With {.Columns = New List(Of ColInfo) From {New ColInfo With {.Name = "Text", .Kind = ColKind.NVarChar}}, .HasCount = True, .Command = &HC1}
        For Each line In RegularExpressions.Regex.Split(body, "(?<=\n)")
            If line <> "" Then r.Rows.Add(New String() {line})
        Next
        r.Count = r.Rows.Count
        Results.Add(r)
    End Sub

    ' CREATE/ALTER VIEW, FUNCTION or PROCEDURE; the T-SQL text is kept for sp_helptext (as CREATE).
    Private Sub CreateModule(ByVal s As Stmt)
        Dim t = s.Toks
        Dim k = If(t(1).Is("OR"), 3, 1)
        Dim alter = t(0).Is("ALTER") OrElse k = 3
        Dim p = k + 1
        While p < t.Count AndAlso (t(p).IsSym(".") OrElse t(p).Kind = TokKind.Word OrElse t(p).Kind = TokKind.QIdent) AndAlso Not t(p).Is("AS")
            p += 1
        End While
        Dim key = t(p - 1).Text.ToLowerInvariant()
        Dim name = Tr.Render(t.GetRange(k + 1, p - k - 1))
        Select Case t(k).Up
            Case "VIEW"
                Dim a = p
                While Not t(a).Is("AS")
                    a += 1
                End While
                Dim cols = Tr.Render(t.GetRange(p, a - p))
                Run(If(alter, "DROP VIEW IF EXISTS " & name & "; ", "") & "CREATE VIEW " & name & " " & cols & " AS " &
                    Tr.Sql(t.GetRange(a + 1, t.Count - a - 1), False), 0, False)
            Case "FUNCTION", "PROCEDURE", "PROC"
                Run(New Translator().Routine(t, alter), 0, False)
            Case Else
                Throw New TSqlException("CREATE " & t(k).Text & " is not supported by this stand-in.")
        End Select
        Dim src = RegularExpressions.Regex.Replace(s.Source, "^\s*(CREATE\s+OR\s+ALTER|ALTER)\b", "CREATE", RegularExpressions.RegexOptions.IgnoreCase)
        Scalar("INSERT INTO tsql.objtext VALUES (" & TSql.Lit(key) & ", " & TSql.Lit(src) & ") ON CONFLICT (name) DO UPDATE SET body = excluded.body")
    End Sub

    Private Function Scalar(ByVal sql As String) As String
        Using c As New NpgsqlCommand(sql, Pg)
            c.AllResultTypesAreUnknown = True
            Dim v = c.ExecuteScalar()
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, Nothing, CStr(v))
        End Using
    End Function

    ' Runs PostgreSQL text; result sets are kept when rows is set, else only counted.
    Private Sub Run(ByVal sql As String, ByVal cmd As Integer, ByVal rows As Boolean)
        Dim found As New List(Of Result)
        Dim affected As Integer
        Dim bitCheck = False
        Using c As New NpgsqlCommand(sql, Pg)
            c.AllResultTypesAreUnknown = True
            Using r = c.ExecuteReader()
                Do
                    If r.FieldCount = 0 Then Continue Do
                    Dim res As New Result With {.HasCount = True, .Command = &HC1, .Columns = New List(Of ColInfo)}
                    Dim schema = r.GetColumnSchema()
                    For i = 0 To r.FieldCount - 1
                        Dim col As New ColInfo With {.Name = r.GetName(i), .Kind = KindOf(r.GetDataTypeName(i)), .Scale = -1}
                        If col.Name = "?column?" Then col.Name = ""
                        If col.Kind = ColKind.Decimal AndAlso schema(i).NumericScale.HasValue AndAlso schema(i).NumericScale.Value >= 0 AndAlso schema(i).NumericScale.Value <= 38 Then col.Scale = schema(i).NumericScale.Value
                        If col.Kind = ColKind.Int2 AndAlso schema(i).TableOID <> 0 Then
                            col.Name &= ChrW(0) & schema(i).TableOID & ":" & schema(i).ColumnAttributeNumber
                            bitCheck = True
                        End If
                        res.Columns.Add(col)
                    Next
                    While r.Read()
                        Dim row(r.FieldCount - 1) As String
                        For i = 0 To r.FieldCount - 1
                            If Not r.IsDBNull(i) Then row(i) = r.GetString(i)
                        Next
                        If rows Then res.Rows.Add(row)
                        res.Count += 1
                    End While
                    found.Add(res)
                Loop While r.NextResult()
                affected = r.RecordsAffected
            End Using
        End Using
        If found.Count = 0 Then found.Add(New Result With {.HasCount = affected >= 0, .Count = Math.Max(0, affected), .Command = cmd})
        Dim bits As New HashSet(Of String)
        If bitCheck Then
            Using c As New NpgsqlCommand("SELECT attrelid::text || ':' || attnum FROM pg_attribute WHERE atttypid = 'tsql.bit'::regtype", Pg)
                Using r = c.ExecuteReader()
                    While r.Read()
                        bits.Add(r.GetString(0))
                    End While
                End Using
            End Using
        End If
        For Each res In found
            If res.Columns IsNot Nothing Then
                If Not rows Then
                    res.Columns = Nothing
                Else
                    Finish(res, bits)
                End If
            End If
            Results.Add(res)
        Next
    End Sub

    Private Shared Function KindOf(ByVal pgType As String) As ColKind
        Dim facets = pgType.IndexOf("("c)
        If facets >= 0 Then pgType = pgType.Remove(facets, pgType.IndexOf(")"c) - facets + 1)
        Select Case pgType
            Case "smallint" : Return ColKind.Int2
            Case "integer" : Return ColKind.Int4
            Case "bigint", "oid" : Return ColKind.Int8
            Case "boolean" : Return ColKind.Bit
            Case "real" : Return ColKind.Float4
            Case "double precision" : Return ColKind.Float8
            Case "numeric" : Return ColKind.Decimal
            Case "timestamp without time zone", "timestamp with time zone", "date" : Return ColKind.DateTime
            Case Else : Return ColKind.NVarChar
        End Select
    End Function

    ' Settles what only the rows tell: bit columns, the scale of a numeric without one, and nvarchar(max).
    Private Shared Sub Finish(ByVal res As Result, ByVal bits As HashSet(Of String))
        For i = 0 To res.Columns.Count - 1
            Dim c = res.Columns(i)
            Dim z = c.Name.IndexOf(ChrW(0))
            If z >= 0 Then
                If bits.Contains(c.Name.Substring(z + 1)) Then c.Kind = ColKind.Bit
                c.Name = c.Name.Substring(0, z)
            End If
            If c.Kind = ColKind.Decimal AndAlso c.Scale < 0 Then
                Dim scale = 0
                Dim whole = 1
                For Each row In res.Rows
                    Dim v = row(i)
                    If v Is Nothing Then Continue For
                    Dim dot = v.IndexOf("."c)
                    whole = Math.Max(whole, If(dot < 0, v.Length, dot))
                    If dot >= 0 Then scale = Math.Max(scale, v.TrimEnd("0"c).Length - dot - 1)
                Next
                c.Scale = Math.Max(0, Math.Min(scale, 28 - whole))
            End If
            If c.Kind = ColKind.NVarChar Then
                For Each row In res.Rows
                    If row(i) IsNot Nothing AndAlso row(i).Length > 4000 Then c.Max = True
                Next
            End If
        Next
    End Sub
End Class
