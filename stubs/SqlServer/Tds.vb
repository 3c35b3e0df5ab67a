' Stand-in for Microsoft SQL Server: one client connection speaking TDS 7.4 (PRELOGIN, LOGIN7, SQL batch,
' RPC sp_executesql, ATTENTION), with SMP framing when the client asks for MARS. Each request is run to its
' end on the connection's Engine and its whole answer is buffered before it is sent.
Public Class TdsConnection
    Private ReadOnly Client As TcpClient
    Private Stream As NetworkStream
    Private PacketSize As Integer = 4096
    Private MarsAsked As Boolean
    Private Engine As Engine
    Private ReadOnly Sessions As New Dictionary(Of Integer, Session)

    Private Class Session
        Public Id As Integer = -1
        Public Pending As New MemoryStream
        Public Message As New MemoryStream
        Public MessageType As Integer = -1
        Public SeqOut As UInteger
        Public Received As UInteger
    End Class

    Public Sub New(ByVal c As TcpClient)
        Client = c
    End Sub

    Public Sub Run()
        Try
            Stream = Client.GetStream()
            Sessions(-1) = New Session
            Do
                Dim first = ReadExact(1)
                If first Is Nothing Then Exit Do
                If first(0) = &H53 Then
                    Dim rest = ReadExact(15)
                    If rest Is Nothing Then Exit Do
                    Dim h(15) As Byte
                    h(0) = first(0)
                    Array.Copy(rest, 0, h, 1, 15)
                    Dim sid As Integer = BitConverter.ToUInt16(h, 2)
                    Dim body = ReadExact(CInt(BitConverter.ToUInt32(h, 4)) - 16)
                    If body Is Nothing Then Exit Do
                    Select Case h(1)
                        Case 1
                            Sessions(sid) = New Session With {.Id = sid}
                        Case 4
                            Sessions.Remove(sid)
                        Case 8
                            Dim s = Sessions(sid)
                            s.Received += 1UI
                            SendSmp(s, 2, Nothing)
                            Feed(s, body)
                    End Select
                Else
                    Dim rest = ReadExact(7)
                    If rest Is Nothing Then Exit Do
                    Dim len = rest(1) * 256 + rest(2)
                    Dim body = ReadExact(len - 8)
                    If body Is Nothing Then Exit Do
                    Dim s = Sessions(-1)
                    If s.MessageType < 0 Then s.MessageType = first(0)
                    s.Message.Write(body, 0, body.Length)
                    If (rest(0) And 1) <> 0 Then Dispatch(s)
                End If
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If Engine IsNot Nothing Then Engine.Close()
            Client.Close()
        End Try
    End Sub

    Private Function ReadExact(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = Stream.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    ' SMP data carries TDS packets; they may be cut anywhere, so they are gathered per session.
    Private Sub Feed(ByVal s As Session, ByVal data As Byte())
        s.Pending.Write(data, 0, data.Length)
        Do
            Dim buf = s.Pending.ToArray()
            If buf.Length < 8 Then Exit Do
            Dim len = buf(2) * 256 + buf(3)
            If buf.Length < len Then Exit Do
            If s.MessageType < 0 Then s.MessageType = buf(0)
            s.Message.Write(buf, 8, len - 8)
            s.Pending = New MemoryStream
            s.Pending.Write(buf, len, buf.Length - len)
            If (buf(1) And 1) <> 0 Then Dispatch(s)
        Loop
    End Sub

    Private Sub Dispatch(ByVal s As Session)
        Dim type = s.MessageType
        Dim data = s.Message.ToArray()
        s.MessageType = -1
        s.Message = New MemoryStream
        Dim w As New TokenWriter
        Try
            Select Case type
                Case 18
                    SendMessage(s, PreLogin(data))
                    Return
                Case 16
                    Login(data, w)
                Case 1
                    Dim p = BitConverter.ToInt32(data, 0)
                    Dim sql = Encoding.Unicode.GetString(data, p, data.Length - p)
                    w.Results(Engine.RunBatch(sql, New Dictionary(Of String, String)), False)
                Case 3
                    Rpc(data, w)
                Case 6
                    ' ATTENTION only gets a DONE with the attention bit set, and nothing is
                    ' stopped. In this stub each request has already run to its end by then,
                    ' whereas SQL Server cancels the batch that is still running.
                    w.Done(&HFD, &H20, 0, 0)
                Case Else
                    ' Any other message type, such as a transaction manager request or a bulk
                    ' load, gets error 50000 in this stub, while SQL Server itself handles those
                    ' types.
                    Throw New NotSupportedException("TDS message type " & type & " is not supported by this stand-in.")
            End Select
        Catch ex As Exception When type <> 16
            Console.Error.WriteLine(ex.ToString())
            w = New TokenWriter
            ' Every failure is reported as error 50000, class 16, with the exception's text. SQL
            ' Server would send the number and severity of the actual error instead.
            w.Error(50000, 16, ex.Message)
            w.Done(&HFD, 2, 0, 0)
        End Try
        SendMessage(s, w.ToArray())
    End Sub

    Private Function PreLogin(ByVal d As Byte()) As Byte()
        Dim p = 0
        While p < d.Length AndAlso d(p) <> &HFF
            If d(p) = 4 Then MarsAsked = d(d(p + 1) * 256 + d(p + 2)) = 1
            p += 5
        End While
        ' VERSION 15.0.2000, ENCRYPTION not supported, INSTOPT ok, MARS as asked.
        Return New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                           15, 0, 7, &HD0, 0, 0, 2, 0, If(MarsAsked, CByte(1), CByte(0))}
    End Function

    Private Shared Function LoginString(ByVal d As Byte(), ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2)
    End Function

    Private Sub Login(ByVal d As Byte(), ByVal w As TokenWriter)
        Dim size = BitConverter.ToInt32(d, 8)
        If size >= 512 AndAlso size <= 32767 Then PacketSize = size
        ' Only the user name and the database are read from LOGIN7. The password is never checked,
        ' so any credentials log in to this stub, whereas SQL Server rejects a wrong password with
        ' error 18456.
        Dim user = LoginString(d, 40)
        Dim db = LoginString(d, 68)
        If db = "" Then db = "master"
        Try
            Engine = New Engine(db)
        Catch ex As Exception
            Console.Error.WriteLine("login to " & db & ": " & ex.Message)
            w.Error(4060, 11, "Cannot open database """ & db & """ requested by the login. The login failed.")
            w.Error(18456, 14, "Login failed for user '" & user & "'.")
            w.Done(&HFD, 2, 0, 0)
            Return
        End Try
        w.EnvChange(1, db, "master")
        w.EnvChangeCollation()
        w.EnvChange(2, "us_english", "")
        w.LoginAck()
        w.EnvChange(4, PacketSize.ToString(), "4096")
        w.Done(&HFD, 0, 0, 0)
    End Sub

    ' RPC sp_executesql (by its id, 10) with its statement, declarations and parameters.
    Private Sub Rpc(ByVal d As Byte(), ByVal w As TokenWriter)
        Dim p = BitConverter.ToInt32(d, 0)
        If BitConverter.ToUInt16(d, p) <> &HFFFF OrElse BitConverter.ToUInt16(d, p + 2) <> 10 Then Throw New NotSupportedException("Only the RPC sp_executesql is supported by this stand-in.")
        p += 6
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While p < d.Length
            Dim n = d(p)
            Dim name = Encoding.Unicode.GetString(d, p + 1, n * 2)
            p += 1 + n * 2 + 1
            values.Add(New KeyValuePair(Of String, Object)(name, ParamReader.Read(d, p)))
        End While
        Dim args As New Dictionary(Of String, String)
        For i = 2 To values.Count - 1
            args(LCase(values(i).Key)) = ParamReader.Literal(values(i).Value)
        Next
        w.Results(Engine.RunBatch(CStr(values(0).Value), args), True)
    End Sub

    Private Sub SendMessage(ByVal s As Session, ByVal payload As Byte())
        Dim max = PacketSize - 8
        Dim pos = 0
        Dim id = 1
        Do
            Dim n = Math.Min(max, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = 4
            pkt(1) = If(last, CByte(1), CByte(0))
            pkt(2) = CByte((n + 8) >> 8)
            pkt(3) = CByte((n + 8) And 255)
            ' The SPID in bytes 4 and 5 of the header is fixed at 52 for every connection, where
            ' SQL Server puts the session's own SPID.
            pkt(5) = 52
            pkt(6) = CByte(id And 255)
            Array.Copy(payload, pos, pkt, 8, n)
            If s.Id >= 0 Then SendSmp(s, 8, pkt) Else Stream.Write(pkt, 0, pkt.Length)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Sub SendSmp(ByVal s As Session, ByVal flags As Byte, ByVal data As Byte())
        Dim len = 16 + If(data Is Nothing, 0, data.Length)
        Dim b(len - 1) As Byte
        b(0) = &H53
        b(1) = flags
        BitConverter.GetBytes(CUShort(s.Id)).CopyTo(b, 2)
        BitConverter.GetBytes(CUInt(len)).CopyTo(b, 4)
        BitConverter.GetBytes(s.SeqOut).CopyTo(b, 8)
        BitConverter.GetBytes(s.Received + 4UI).CopyTo(b, 12)
        If data IsNot Nothing Then
            data.CopyTo(b, 16)
            s.SeqOut += 1UI
        End If
        Stream.Write(b, 0, len)
    End Sub
End Class

' Reads one RPC parameter (TYPE_INFO and value) of the types SqlClient sends here, intn and nvarchar, and
' writes it as a PostgreSQL literal.
Public Module ParamReader
    Public Function Read(ByVal d As Byte(), ByRef p As Integer) As Object
        Dim t = d(p)
        If t = &H26 Then
            Dim len = d(p + 2)
            p += 3 + len
            If len = 0 Then Return DBNull.Value
            Return If(len = 4, CLng(BitConverter.ToInt32(d, p - 4)), BitConverter.ToInt64(d, p - 8))
        End If
        If t <> &HE7 OrElse BitConverter.ToUInt16(d, p + 1) = &HFFFF Then Throw New NotSupportedException("Unsupported parameter type 0x" & Hex(t))
        Dim bytes As Integer = BitConverter.ToUInt16(d, p + 8)
        p += 10
        If bytes = &HFFFF Then Return DBNull.Value
        p += bytes
        Return Encoding.Unicode.GetString(d, p - bytes, bytes)
    End Function

    Public Function Literal(ByVal v As Object) As String
        If TypeOf v Is DBNull Then Return "NULL"
        If TypeOf v Is String Then Return TSql.Lit(CStr(v))
        Return CLng(v).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

' Builds a TDS token stream.
Public Class TokenWriter
    Private ReadOnly Buf As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Buf)
    Private Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Public Function ToArray() As Byte()
        W.Flush()
        Return Buf.ToArray()
    End Function

    Private Sub BVarchar(ByVal s As String)
        W.Write(CByte(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        W.Write(type)
        BVarchar(newValue)
        BVarchar(oldValue)
    End Sub

    Public Sub EnvChangeCollation()
        W.Write(CByte(&HE3))
        W.Write(CUShort(8))
        W.Write(CByte(7))
        W.Write(CByte(5))
        W.Write(Collation)
        W.Write(CByte(0))
    End Sub

    Public Sub LoginAck()
        Dim prog = "Microsoft SQL Server"
        W.Write(CByte(&HAD))
        W.Write(CUShort(1 + 4 + 1 + 2 * prog.Length + 4))
        W.Write(CByte(1))
        W.Write(New Byte() {&H74, 0, 0, 4})
        BVarchar(prog)
        W.Write(New Byte() {15, 0, 7, &HD0})
    End Sub

    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal cmd As Integer, ByVal count As Long)
        W.Write(token)
        W.Write(CUShort(status))
        W.Write(CUShort(cmd))
        W.Write(count)
    End Sub

    Public Sub [Error](ByVal number As Integer, ByVal cls As Byte, ByVal message As String)
        ' The server name is always "SqlServer", the procedure name is empty and the line number
        ' is 1. SQL Server reports its instance name and the line of the failing statement.
        Dim server = "SqlServer"
        W.Write(CByte(&HAA))
        W.Write(CUShort(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4))
        W.Write(number)
        W.Write(CByte(1))
        W.Write(cls)
        W.Write(CUShort(message.Length))
        W.Write(Encoding.Unicode.GetBytes(message))
        BVarchar(server)
        BVarchar("")
        W.Write(1)
    End Sub

    ' Every statement's answer; the last DONE has no MORE bit. In an RPC the statements end with
    ' DONEINPROC and the call with RETURNSTATUS and DONEPROC.
    Public Sub Results(ByVal list As List(Of Result), ByVal rpc As Boolean)
        Dim inner As Byte = If(rpc, CByte(&HFF), CByte(&HFD))
        For i = 0 To list.Count - 1
            Dim r = list(i)
            Dim more = If(rpc OrElse i < list.Count - 1, 1, 0)
            If r.ErrorText IsNot Nothing Then
                [Error](50000, 16, r.ErrorText)
                If Not rpc Then Done(&HFD, 2 Or more, 0, 0)
                Continue For
            End If
            If r.Columns IsNot Nothing Then
                ColMetadata(r)
                For Each row In r.Rows
                    WriteRow(r, row)
                Next
            End If
            Done(inner, more Or If(r.HasCount, &H10, 0), r.Command, r.Count)
        Next
        If rpc Then
            W.Write(CByte(&H79))
            W.Write(0)
            Dim failed = list.Count > 0 AndAlso list(list.Count - 1).ErrorText IsNot Nothing
            Done(&HFE, If(failed, 2, 0), 0, 0)
        ElseIf list.Count = 0 Then
            Done(&HFD, 0, 0, 0)
        End If
    End Sub

    Private Sub ColMetadata(ByVal r As Result)
        W.Write(CByte(&H81))
        W.Write(CUShort(r.Columns.Count))
        For Each c In r.Columns
            W.Write(0)
            W.Write(CUShort(9))
            Select Case c.Kind
                Case ColKind.Bit
                    W.Write(New Byte() {&H68, 1})
                Case ColKind.Int4
                    W.Write(New Byte() {&H26, 4})
                Case ColKind.Int8
                    W.Write(New Byte() {&H26, 8})
                Case ColKind.Float8
                    W.Write(New Byte() {&H6D, 8})
                Case ColKind.Decimal
                    W.Write(New Byte() {&H6A, 17, 38, CByte(c.Scale)})
                Case ColKind.DateTime
                    W.Write(New Byte() {&H6F, 8})
                Case ColKind.NVarChar
                    W.Write(CByte(&HE7))
                    W.Write(CUShort(If(c.Max, &HFFFF, 8000)))
                    W.Write(Collation)
            End Select
            BVarchar(c.Name)
        Next
    End Sub

    ' Each value with its length; NULL is length 0, for nvarchar all ones.
    Private Sub WriteRow(ByVal r As Result, ByVal row As String())
        Dim inv = Globalization.CultureInfo.InvariantCulture
        W.Write(CByte(&HD1))
        For i = 0 To r.Columns.Count - 1
            Dim c = r.Columns(i)
            Dim v = row(i)
            If v Is Nothing Then
                If c.Kind <> ColKind.NVarChar Then
                    W.Write(CByte(0))
                ElseIf c.Max Then
                    W.Write(&HFFFFFFFFFFFFFFFFUL)
                Else
                    W.Write(CUShort(&HFFFF))
                End If
                Continue For
            End If
            Select Case c.Kind
                Case ColKind.Bit
                    W.Write(CByte(1))
                    W.Write(CByte(If(v = "0", 0, 1)))
                Case ColKind.Int4
                    W.Write(CByte(4))
                    W.Write(Integer.Parse(v, inv))
                Case ColKind.Int8
                    W.Write(CByte(8))
                    W.Write(Long.Parse(v, inv))
                Case ColKind.Float8
                    W.Write(CByte(8))
                    W.Write(Double.Parse(v, inv))
                Case ColKind.Decimal
                    W.Write(CByte(17))
                    Dim neg = v.StartsWith("-")
                    Dim parts = v.TrimStart("-"c).Split("."c)
                    Dim frac = If(parts.Length > 1, parts(1), "")
                    frac = If(frac.Length >= c.Scale, frac.Substring(0, c.Scale), frac.PadRight(c.Scale, "0"c))
                    Dim mag = System.Numerics.BigInteger.Parse(parts(0) & frac, inv).ToByteArray()
                    Dim b(15) As Byte
                    Array.Copy(mag, b, Math.Min(16, mag.Length))
                    W.Write(CByte(If(neg, 0, 1)))
                    W.Write(b)
                Case ColKind.DateTime
                    Dim d = DateTime.Parse(v, inv, Globalization.DateTimeStyles.None)
                    Dim days = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                    Dim ticks = CUInt(Math.Min(25919999.0, Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                    W.Write(CByte(8))
                    W.Write(days)
                    W.Write(ticks)
                Case ColKind.NVarChar
                    Dim b = Encoding.Unicode.GetBytes(v)
                    If c.Max Then
                        W.Write(CULng(b.Length))
                        If b.Length > 0 Then
                            W.Write(b.Length)
                            W.Write(b)
                        End If
                        W.Write(0)
                    Else
                        W.Write(CUShort(b.Length))
                        W.Write(b)
                    End If
            End Select
        Next
    End Sub
End Class
