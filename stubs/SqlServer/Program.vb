' Stand-in for Microsoft SQL Server: the listener on the loopback port, and "load", which creates a database
' and runs a T-SQL script (batches separated by GO) through the listener with System.Data.SqlClient.
'   SqlServer.exe [--port N] [--pgport N]
'   SqlServer.exe load <database> <file.sql> [--port N]
Public Module Settings
    Public Port As Integer = 1433
    Public PgPort As Integer = 5433
End Module

Module Program
    Function Main(ByVal args As String()) As Integer
        Dim rest As New List(Of String)
        For i = 0 To args.Length - 1
            If args(i) = "--port" Then
                Settings.Port = CInt(args(i + 1))
                i += 1
            ElseIf args(i) = "--pgport" Then
                Settings.PgPort = CInt(args(i + 1))
                i += 1
            Else
                rest.Add(args(i))
            End If
        Next
        If rest.Count = 3 AndAlso rest(0) = "load" Then Return Load(rest(1), rest(2))
        Dim listener As New TcpListener(IPAddress.Loopback, Settings.Port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & Settings.Port & " (PostgreSQL 127.0.0.1:" & Settings.PgPort & ")")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(AddressOf New TdsConnection(client).Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Function

    Private Function Load(ByVal db As String, ByVal file As String) As Integer
        Dim server = "data source=127.0.0.1," & Settings.Port & ";User Id=sa;Password=sa;Pooling=false;Initial Catalog="
        Try
            Using cn As New SqlClient.SqlConnection(server & "master")
                cn.Open()
                Dim cmd As New SqlClient.SqlCommand("Select count(*) from sysdatabases where name = @name", cn)
                cmd.Parameters.AddWithValue("@name", db)
                If CInt(cmd.ExecuteScalar()) = 0 Then
                    Call New SqlClient.SqlCommand("Create Database [" & db & "]", cn).ExecuteNonQuery()
                End If
            End Using
            Using cn As New SqlClient.SqlConnection(server & db)
                cn.Open()
                ' A batch separator here is a line holding only GO, in any case. sqlcmd also
                ' accepts a repeat count such as GO 5, but a line like that is not split on here.
                For Each batch In RegularExpressions.Regex.Split(IO.File.ReadAllText(file), "^\s*GO\s*$", RegularExpressions.RegexOptions.Multiline Or RegularExpressions.RegexOptions.IgnoreCase)
                    If batch.Trim() = "" Then Continue For
                    Dim cmd As New SqlClient.SqlCommand(batch, cn)
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                Next
            End Using
        Catch ex As SqlClient.SqlException
            Console.Error.WriteLine(file & ": " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
