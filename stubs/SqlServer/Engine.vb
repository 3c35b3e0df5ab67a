' Stand-in for Microsoft SQL Server: runs the T-SQL batches of one client connection, statement by statement,
' on that connection's own PostgreSQL connection, and keeps every answer until the batch has ended.
Public Enum ColKind
    Bit
    Int4
    Int8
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
End Class

Public Class Engine
    Private ReadOnly Pg As NpgsqlConnection
    Private ReadOnly Database As String
    Private Tr As Translator
    Private Results As List(Of Result)

    Public Sub New(ByVal db As String)
        Database = db
        Dim b As New NpgsqlConnectionStringBuilder With {
            .Host = "127.0.0.1", .Port = Settings.PgPort, .Username = "postgres",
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
        ' Any exception ends the rest of the batch and adds one result that holds only the message
        ' text. SQL Server goes on with the next statement after an error that ends only that
        ' statement, and it reports an error number, severity and state along with the message.
        Try
            For Each s In TSql.Parse(sql, TSql.Tokenize(sql), 0)
                Exec(s)
            Next
        Catch ex As Exception
            Dim pe = TryCast(ex, PostgresException)
            Results.Add(New Result With {.ErrorText = If(pe IsNot Nothing, pe.MessageText, ex.Message)})
            If pe Is Nothing AndAlso TypeOf ex IsNot TSqlException Then Console.Error.WriteLine(ex.ToString())
        End Try
        Return Results
    End Function

    Private Sub Exec(ByVal s As Stmt)
        Select Case s.Kind
            Case "BLOCK"
                For Each b In s.Body
                    Exec(b)
                Next
            Case "IF"
                If Truth(s.Cond) Then
                    Exec(s.Body(0))
                ElseIf s.ElseStmt IsNot Nothing Then
                    Exec(s.ElseStmt)
                End If
            Case "DECLARE"
                For Each d In Tr.Declarations(s.Toks)
                    Tr.Vars(d.Item1) = d.Item2
                    SetVar(d.Item1, d.Item3)
                Next
            Case "MODULE"
                CreateModule(s)
            Case Else
                Statement(s)
        End Select
    End Sub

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
            Case "SELECT"
                Run(Tr.Sql(t, True), &HC1, True)
            Case "INSERT", "UPDATE", "DELETE"
                Run(Tr.Sql(t, False), If(u = "INSERT", &HC3, If(u = "DELETE", &HC4, &HC5)), False)
            Case "CREATE"
                Run(Tr.Sql(Tr.ColumnDefs(t), False), 0, False)
            Case "DROP"
                Run(Tr.Sql(t, False), 0, False)
                If t.Count > 2 AndAlso (t(1).Is("FUNCTION") OrElse t(1).Is("VIEW")) Then
                    Scalar("DELETE FROM tsql.objtext WHERE name = " & TSql.Lit(t(t.Count - 1).Text.ToLowerInvariant()))
                End If
            Case "EXEC", "EXECUTE"
                ExecProc(t.GetRange(1, t.Count - 1))
            Case Else
                ExecProc(t)
        End Select
    End Sub

    ' EXEC name args: sp_helptext, or a procedure of the database (CALL).
    Private Sub ExecProc(ByVal t As List(Of Tok))
        Dim p = 1
        While p + 1 < t.Count AndAlso t(p).IsSym(".")
            p += 2
        End While
        Dim args = If(p < t.Count, TSql.SplitTop(t.GetRange(p, t.Count - p), ","), New List(Of List(Of Tok)))
        If t(p - 1).Is("sp_helptext") Then
            HelpText(args(0)(args(0).Count - 1).Text)
            Return
        End If
        Run("CALL " & Tr.Render(t.GetRange(0, p)) & "(" & String.Join(", ", args.Select(Function(a) Tr.Sql(a, False))) & ")", 0, False)
    End Sub

    ' sp_helptext: the text the view or function was created with.
    Private Sub HelpText(ByVal name As String)
        Dim body = Scalar("SELECT body FROM tsql.objtext WHERE name = " & TSql.Lit(name.ToLowerInvariant()))
        If body Is Nothing Then Throw New TSqlException("The object '" & name & "' does not exist in database '" & Database & "' or is invalid for this operation.")
        ' The whole stored text comes back as a single row here, whereas SQL Server's sp_helptext
        ' returns the text split into one row per line.
        Dim r As New Result With {.Columns = New List(Of ColInfo) From {New ColInfo With {.Name = "Text", .Kind = ColKind.NVarChar}}, .HasCount = True, .Count = 1, .Command = &HC1}
        r.Rows.Add(New String() {body})
        Finish(r)
        Results.Add(r)
    End Sub

    ' CREATE VIEW, ALTER VIEW or CREATE FUNCTION; the T-SQL text is kept for sp_helptext (as CREATE).
    Private Sub CreateModule(ByVal s As Stmt)
        Dim t = s.Toks
        Dim p = 3
        While t(p).IsSym(".")
            p += 2
        End While
        Dim key = t(p - 1).Text.ToLowerInvariant()
        Dim name = Tr.Render(t.GetRange(2, p - 2))
        If t(1).Is("VIEW") Then
            If t(0).Is("ALTER") Then Scalar("DROP VIEW IF EXISTS " & name)
            Run("CREATE VIEW " & name & " AS " & Tr.Sql(t.GetRange(p + 1, t.Count - p - 1), False), 0, False)
        Else
            Run(New Translator().Routine(t, name, p), 0, False)
        End If
        Dim src = RegularExpressions.Regex.Replace(s.Source, "^\s*ALTER\b", "CREATE", RegularExpressions.RegexOptions.IgnoreCase)
        Scalar("INSERT INTO tsql.objtext VALUES (" & TSql.Lit(key) & ", " & TSql.Lit(src) & ") ON CONFLICT (name) DO UPDATE SET body = excluded.body")
    End Sub

    Private Function Scalar(ByVal sql As String) As String
        Using c As New NpgsqlCommand(sql, Pg)
            c.AllResultTypesAreUnknown = True
            Dim v = c.ExecuteScalar()
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, Nothing, CStr(v))
        End Using
    End Function

    ' Runs one PostgreSQL statement; its result set is kept when rows is set, else only counted.
    Private Sub Run(ByVal sql As String, ByVal cmd As Integer, ByVal rows As Boolean)
        Dim res As New Result With {.HasCount = True, .Command = cmd}
        Using c As New NpgsqlCommand(sql, Pg)
            c.AllResultTypesAreUnknown = True
            Using r = c.ExecuteReader()
                If rows AndAlso r.FieldCount > 0 Then
                    res.Columns = New List(Of ColInfo)
                    Dim schema = r.GetColumnSchema()
                    For i = 0 To r.FieldCount - 1
                        Dim col As New ColInfo With {.Name = r.GetName(i), .Kind = KindOf(r.GetDataTypeName(i)), .Scale = -1}
                        If col.Name = "?column?" Then col.Name = ""
                        If col.Kind = ColKind.Decimal AndAlso schema(i).NumericScale.HasValue AndAlso schema(i).NumericScale.Value >= 0 AndAlso schema(i).NumericScale.Value <= 38 Then col.Scale = schema(i).NumericScale.Value
                        res.Columns.Add(col)
                    Next
                End If
                While r.Read()
                    If res.Columns IsNot Nothing Then
                        Dim row(r.FieldCount - 1) As String
                        For i = 0 To r.FieldCount - 1
                            If Not r.IsDBNull(i) Then row(i) = r.GetString(i)
                        Next
                        res.Rows.Add(row)
                    End If
                    res.Count += 1
                End While
                If r.FieldCount = 0 Then
                    res.HasCount = r.RecordsAffected >= 0
                    res.Count = Math.Max(0, r.RecordsAffected)
                End If
            End Using
        End Using
        If res.Columns IsNot Nothing Then Finish(res)
        Results.Add(res)
    End Sub

    ' bit is a smallint domain, which PostgreSQL sends as smallint; the stand-in makes no other smallint.
    Private Shared Function KindOf(ByVal pgType As String) As ColKind
        Dim facets = pgType.IndexOf("("c)
        If facets >= 0 Then pgType = pgType.Remove(facets, pgType.IndexOf(")"c) - facets + 1)
        Select Case pgType
            Case "smallint" : Return ColKind.Bit
            Case "integer" : Return ColKind.Int4
            Case "bigint" : Return ColKind.Int8
            Case "double precision", "real" : Return ColKind.Float8
            Case "numeric" : Return ColKind.Decimal
            Case "timestamp without time zone" : Return ColKind.DateTime
            Case Else : Return ColKind.NVarChar
        End Select
    End Function

    ' Settles what only the rows tell: the scale of a numeric without one, and nvarchar(max).
    Private Shared Sub Finish(ByVal res As Result)
        For i = 0 To res.Columns.Count - 1
            Dim c = res.Columns(i)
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
