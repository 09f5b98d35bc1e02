' Stand-in for SQL Server: one client connection speaking TDS 7.4 (PRELOGIN, LOGIN7, SQL batch, RPC,
' transaction manager requests, attention), handing the statements to the Executor that runs them in PostgreSQL.
Imports System.Net.Sockets
Imports System.Globalization
Imports Npgsql

Public Class TdsSession
    Public Const PktSqlBatch As Byte = 1, PktRpc As Byte = 3, PktReply As Byte = 4, PktAttention As Byte = 6
    Public Const PktTransMgr As Byte = 14, PktLogin7 As Byte = 16, PktPrelogin As Byte = 18
    Public Const TokDone As Byte = &HFD, TokDoneProc As Byte = &HFE, TokDoneInProc As Byte = &HFF
    Public Const DoneMore As Integer = 1, DoneError As Integer = 2, DoneInXact As Integer = 4, DoneCount As Integer = &H10, DoneAttn As Integer = &H20

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private _packetSize As Integer = 4096
    Private _packetId As Byte = 1
    Public ReadOnly Out As New TdsWriter()
    Public Pg As NpgsqlConnection
    Public Login As String
    Public Database As String
    Private _loginDatabase As String
    Public Executor As Executor
    ''' <summary>
    ''' Fixed version sent in the PRELOGIN and LOGINACK replies, whatever the client asks for; a
    ''' real server reports its own build.
    ''' </summary>
    Public Shared ServerVersion As Version = New Version(11, 0, 7001, 0)
    ''' <summary>SQLSTANDIN_TRACE=1 logs every batch and RPC call.</summary>
    Public Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("SQLSTANDIN_TRACE") = "1"

    Public Sub New(client As TcpClient)
        _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim msg = ReadMessage()
                If msg Is Nothing Then Exit Do
                Dim type = msg.Item1, status = msg.Item2, body = msg.Item3
                Select Case type
                    Case PktPrelogin : HandlePrelogin(body)
                    Case PktLogin7 : If Not HandleLogin(body) Then Exit Do
                    Case PktSqlBatch, PktRpc, PktTransMgr
                        If Pg Is Nothing Then Exit Do
                        If (status And &H18) <> 0 Then ResetConnection()
                        HandleRequest(type, body)
                    Case PktAttention
                        ' Attention is read only after the previous request has run to the end and
                        ' been answered, so it cancels nothing; a real server stops the running
                        ' request and then sends this DONE with the attention flag.
                        Out.Clear()
                        WriteDone(TokDone, DoneAttn, 0, 0)
                        Flush()
                    Case Else
                        Exit Do
                End Select
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            Try
                If Pg IsNot Nothing Then Pg.Dispose()
            Catch
            End Try
            _client.Close()
        End Try
    End Sub

    ''' <summary>Reads the packets of one message: (type, status of the first packet, body).</summary>
    Private Function ReadMessage() As Tuple(Of Byte, Byte, Byte())
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Dim type As Byte = 0, firstStatus As Byte = 0, first = True
        Do
            If Not ReadFully(header, 8) Then Return Nothing
            Dim len = (CInt(header(2)) << 8) Or header(3)
            Dim data(len - 9) As Byte
            If len > 8 AndAlso Not ReadFully(data, len - 8) Then Return Nothing
            body.Write(data, 0, len - 8)
            If first Then
                type = header(0) : firstStatus = header(1) : first = False
            End If
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return Tuple.Create(type, firstStatus, body.ToArray())
    End Function

    Private Function ReadFully(buf As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim r = _stream.Read(buf, got, n - got)
            If r <= 0 Then Return False
            got += r
        End While
        Return True
    End Function

    ''' <summary>Sends what was written to Out as reply packets and clears it.</summary>
    Public Sub Flush(Optional type As Byte = PktReply)
        Dim data = Out.ToArray()
        Out.Clear()
        Dim chunk = _packetSize - 8
        Dim offset = 0
        Do
            Dim n = Math.Min(chunk, data.Length - offset)
            Dim last = offset + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = type
            pkt(1) = If(last, CByte(1), CByte(0))
            pkt(2) = CByte(((n + 8) >> 8) And &HFF)
            pkt(3) = CByte((n + 8) And &HFF)
            ' Bytes 4 and 5 of the header, the SPID, stay zero in every reply packet, where a real
            ' server puts the session's process id.
            pkt(6) = _packetId
            _packetId = CByte((_packetId + 1) And &HFF)
            Array.Copy(data, offset, pkt, 8, n)
            _stream.Write(pkt, 0, pkt.Length)
            offset += n
            If last Then Exit Do
        Loop
    End Sub

    Private Sub HandlePrelogin(body As Byte())
        ' Options: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS.
        Dim opts As New List(Of Tuple(Of Byte, Byte()))
        Dim v = ServerVersion
        opts.Add(Tuple.Create(CByte(0), New Byte() {CByte(v.Major), CByte(v.Minor), CByte(v.Build >> 8), CByte(v.Build And &HFF), 0, 0}))
        ' Encryption is answered as not supported, so the login packet and all data cross the wire
        ' unencrypted; a real SQL Server supports TLS, and a client that demands encryption cannot
        ' connect here.
        opts.Add(Tuple.Create(CByte(1), New Byte() {2}))
        opts.Add(Tuple.Create(CByte(2), New Byte() {0}))
        opts.Add(Tuple.Create(CByte(3), New Byte() {}))
        opts.Add(Tuple.Create(CByte(4), New Byte() {0}))
        Dim offset = opts.Count * 5 + 1
        For Each o In opts
            Out.WriteByte(o.Item1)
            Out.WriteByte(offset >> 8) : Out.WriteByte(offset And &HFF)
            Out.WriteByte(o.Item2.Length >> 8) : Out.WriteByte(o.Item2.Length And &HFF)
            offset += o.Item2.Length
        Next
        Out.WriteByte(&HFF)
        For Each o In opts
            Out.WriteBytes(o.Item2)
        Next
        Flush()
    End Sub

    Private Function HandleLogin(body As Byte()) As Boolean
        Dim r As New TdsReader(body)
        r.Pos = 8
        Dim requested = r.ReadInt32()
        Dim fieldAt = Function(pos As Integer) As String
                          Dim off = BitConverter.ToUInt16(body, pos)
                          Dim len = BitConverter.ToUInt16(body, pos + 2)
                          Return Encoding.Unicode.GetString(body, off, len * 2)
                      End Function
        Dim user = fieldAt(40)
        Dim pwOff = BitConverter.ToUInt16(body, 44), pwLen = BitConverter.ToUInt16(body, 46)
        Dim pwBytes(pwLen * 2 - 1) As Byte
        For i = 0 To pwBytes.Length - 1
            Dim b = body(pwOff + i) Xor &HA5
            pwBytes(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(pwBytes)
        Dim database = fieldAt(68)
        If requested >= 512 AndAlso requested <= 32767 Then _packetSize = requested Else _packetSize = 4096

        ' Only SQL logins are checked: a LOGIN7 with no user name, as sent for Windows integrated
        ' security, is refused, while a real SQL Server can authenticate it through SSPI.
        If user = "" OrElse Not Catalog.CheckLogin(user, password) Then
            Console.Error.WriteLine("login refused: " & If(user = "", "no SQL login (integrated security is not offered)", "user '" & user & "', wrong password or no such login"))
            WriteError(18456, 1, 14, "Login failed for user '" & user & "'.")
            WriteDone(TokDone, DoneError, 0, 0)
            Flush()
            Return False
        End If
        Try
            Pg = Catalog.OpenConnection()
            Login = user
            Dim db = If(database = "", "master", database)
            Dim real = Catalog.DatabaseName(Pg, db)
            If real Is Nothing Then
                Console.Error.WriteLine("login refused: user '" & user & "', no database '" & db & "'")
                WriteError(4060, 1, 11, "Cannot open database """ & db & """ requested by the login. The login failed.")
                WriteError(18456, 1, 14, "Login failed for user '" & user & "'.")
                WriteDone(TokDone, DoneError, 0, 0)
                Flush()
                Return False
            End If
            Executor = New Executor(Me)
            Executor.UseDatabase(real)
            Executor.Run("SET tds.login = " & Translator.Literal(user))
            _loginDatabase = real
        Catch ex As Exception
            WriteError(18456, 1, 14, "Login failed for user '" & user & "'. " & ex.Message)
            WriteDone(TokDone, DoneError, 0, 0)
            Flush()
            Return False
        End Try

        WriteEnvChange(1, Database, "master")
        WriteInfo(5701, 2, 0, "Changed database context to '" & Database & "'.")
        Dim coll As New TdsWriter()
        coll.WriteByte(7) : coll.WriteByte(5) : coll.WriteBytes(TdsType.DefaultCollation) : coll.WriteByte(0)
        Out.WriteSized(&HE3, coll)
        WriteEnvChange(2, "us_english", "")
        WriteInfo(5703, 1, 0, "Changed language setting to us_english.")
        Dim ack As New TdsWriter()
        ack.WriteByte(1)
        ' The LOGINACK always names TDS 7.4, whatever version the client's LOGIN7 asked for; a
        ' real server answers with the version it agrees on with that client.
        ack.WriteBytes(New Byte() {&H74, 0, 0, 4})
        ack.WriteBVarchar("Microsoft SQL Server")
        Dim v = ServerVersion
        ack.WriteBytes(New Byte() {CByte(v.Major), CByte(v.Minor), CByte(v.Build >> 8), CByte(v.Build And &HFF)})
        Out.WriteSized(&HAD, ack)
        WriteEnvChange(4, _packetSize.ToString(CultureInfo.InvariantCulture), "4096")
        WriteDone(TokDone, 0, 0, 0)
        Flush()
        Return True
    End Function

    Private Sub ResetConnection()
        Executor.ResetSession()
        If Not String.Equals(Database, _loginDatabase, StringComparison.OrdinalIgnoreCase) Then
            Dim old = Database
            Executor.UseDatabase(_loginDatabase)
            WriteEnvChange(1, Database, old)
        End If
        Dim ack As New TdsWriter()
        ack.WriteByte(18) : ack.WriteByte(0) : ack.WriteByte(0)
        Out.WriteSized(&HE3, ack)
    End Sub

    Private Sub HandleRequest(type As Byte, body As Byte())
        Catalog.CurrentPg = Pg
        Dim r As New TdsReader(body)
        ' ALL_HEADERS
        r.Pos = r.ReadInt32()
        Select Case type
            Case PktSqlBatch
                Dim sql = Encoding.Unicode.GetString(body, r.Pos, body.Length - r.Pos)
                If Trace Then Console.Error.WriteLine("batch: " & sql)
                Executor.ExecuteBatchRequest(sql)
            Case PktRpc
                Dim more = True
                While more AndAlso Not r.AtEnd
                    Dim rpcCall = ReadRpc(r)
                    If Trace Then Console.Error.WriteLine("rpc: " & If(rpcCall.ProcName, "#" & rpcCall.ProcId) & " " & String.Join(", ", rpcCall.Params.Select(Function(p) p.Name & "=" & TdsType.ToText(p.Value))))
                    more = Executor.ExecuteRpcRequest(rpcCall, Not r.AtEnd)
                    If Not r.AtEnd Then
                        Dim sep = r.Data(r.Pos)
                        If sep = &H80 OrElse sep = &HFF Then r.Pos += 1
                    End If
                End While
            Case PktTransMgr
                Dim req = r.ReadUInt16()
                Dim name = ""
                Try
                    If req = 5 Then r.ReadByte()
                    If req >= 5 AndAlso Not r.AtEnd Then name = r.ReadBVarchar()
                Catch ex As IndexOutOfRangeException
                End Try
                Executor.TransactionRequest(req, name)
        End Select
        Flush()
    End Sub

    Public Class RpcParam
        Public Name As String
        Public IsOutput As Boolean
        Public Type As TdsType
        Public Value As Object
    End Class

    Public Class RpcCall
        Public ProcName As String
        Public ProcId As Integer
        Public Params As New List(Of RpcParam)
    End Class

    Private Function ReadRpc(r As TdsReader) As RpcCall
        Dim c As New RpcCall()
        Dim nameLen = r.ReadUInt16()
        If nameLen = &HFFFF Then
            c.ProcId = r.ReadUInt16()
        Else
            c.ProcName = r.ReadUnicode(nameLen)
        End If
        r.ReadUInt16()
        While Not r.AtEnd
            Dim b = r.Data(r.Pos)
            If b = &H80 OrElse b = &HFF OrElse b = &HFE Then Exit While
            Dim p As New RpcParam()
            p.Name = r.ReadBVarchar()
            Dim status = r.ReadByte()
            p.IsOutput = (status And 1) <> 0
            p.Type = TdsType.ReadInfo(r)
            p.Value = p.Type.ReadValue(r)
            c.Params.Add(p)
        End While
        Return c
    End Function

    ' ---- tokens ----

    Public Sub WriteEnvChange(kind As Integer, newValue As String, oldValue As String)
        Dim w As New TdsWriter()
        w.WriteByte(kind)
        w.WriteBVarchar(newValue)
        w.WriteBVarchar(oldValue)
        Out.WriteSized(&HE3, w)
    End Sub

    Public Sub WriteEnvChangeBytes(kind As Integer, newValue As Byte(), oldValue As Byte())
        Dim w As New TdsWriter()
        w.WriteByte(kind)
        w.WriteByte(newValue.Length) : w.WriteBytes(newValue)
        w.WriteByte(oldValue.Length) : w.WriteBytes(oldValue)
        Out.WriteSized(&HE3, w)
    End Sub

    Private Sub WriteMessage(token As Integer, number As Integer, state As Integer, severity As Integer, message As String, proc As String, line As Integer)
        Dim w As New TdsWriter()
        w.WriteInt32(number)
        w.WriteByte(state)
        w.WriteByte(severity)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        w.WriteUsVarchar(message)
        w.WriteBVarchar(Environment.MachineName)
        w.WriteBVarchar(If(proc, ""))
        w.WriteInt32(line)
        Out.WriteSized(token, w)
    End Sub

    Public Sub WriteError(number As Integer, state As Integer, severity As Integer, message As String, Optional proc As String = "", Optional line As Integer = 1)
        WriteMessage(&HAA, number, state, severity, message, proc, line)
    End Sub

    Public Sub WriteInfo(number As Integer, state As Integer, severity As Integer, message As String)
        WriteMessage(&HAB, number, state, severity, message, "", 1)
    End Sub

    Public Sub WriteDone(token As Byte, status As Integer, curCmd As Integer, count As Long)
        Out.WriteByte(token)
        Out.WriteUInt16(status)
        Out.WriteUInt16(curCmd)
        Out.WriteInt64(count)
    End Sub

    Public Sub WriteColMetadata(names As IList(Of String), types As IList(Of TdsType))
        Out.WriteByte(&H81)
        Out.WriteUInt16(names.Count)
        For i = 0 To names.Count - 1
            ' The same fixed user type and flags go out for every column, whatever its nullability
            ' or identity; a real server sends each column's own values here.
            Out.WriteUInt32(0)
            Out.WriteUInt16(&H9)
            types(i).WriteInfo(Out)
            Out.WriteBVarchar(names(i))
        Next
    End Sub

    Public Sub WriteRow(types As IList(Of TdsType), values As Object())
        Out.WriteByte(&HD1)
        For i = 0 To types.Count - 1
            types(i).WriteValue(Out, values(i))
        Next
    End Sub

    Public Sub WriteReturnStatus(value As Integer)
        Out.WriteByte(&H79)
        Out.WriteInt32(value)
    End Sub

    Public Sub WriteReturnValue(ordinal As Integer, name As String, type As TdsType, value As Object)
        Out.WriteByte(&HAC)
        Out.WriteUInt16(ordinal)
        Out.WriteBVarchar(name)
        Out.WriteByte(1)
        Out.WriteUInt32(0)
        Out.WriteUInt16(&H9)
        type.WriteInfo(Out)
        type.WriteValue(Out, value)
    End Sub
End Class
