' Stand-in for SQL Server, used only because SQL Server can't be had on this machine.
' This file: the TDS wire protocol (MS-TDS, versions 7.2 to 7.4) for one client connection: PRELOGIN, LOGIN7,
' SQL batches, RPC sp_executesql, attention; answers with LOGINACK/ENVCHANGE/COLMETADATA/ROW/DONE/ERROR tokens.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>Builds a token stream (little-endian, strings in UTF-16).</summary>
Class TdsWriter
    Public ReadOnly Buf As New MemoryStream()

    Sub B(v As Integer)
        Buf.WriteByte(CByte(v And &HFF))
    End Sub
    Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Sub U32(v As Long)
        For k = 0 To 3 : B(CInt((v >> (8 * k)) And &HFF)) : Next
    End Sub
    Sub U64(v As Long)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Sub Raw(bytes As Byte())
        Buf.Write(bytes, 0, bytes.Length)
    End Sub
    Sub BVar(s As String) ' B_VARCHAR: length in characters, one byte
        s = If(s, "")
        If s.Length > 255 Then s = s.Substring(0, 255)
        B(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub UsVar(s As String) ' US_VARCHAR: length in characters, two bytes
        U16(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    ''' <summary>A token whose body starts with its two-byte length.</summary>
    Sub Token(type As Integer, body As TdsWriter)
        B(type) : U16(CInt(body.Buf.Length)) : Raw(body.Buf.ToArray())
    End Sub
    Sub Done(type As Integer, status As Integer, curCmd As Integer, count As Long)
        B(type) : U16(status) : U16(curCmd) : U64(count)
    End Sub
    Sub Message(number As Integer, cls As Integer, text As String, Optional isError As Boolean = True)
        Dim m As New TdsWriter
        ' In this stub the line number is always 1 and the procedure name is always empty. SQL
        ' Server gives the line of the failing statement and the name of the procedure that raised
        ' the error.
        m.U32(number) : m.B(1) : m.B(cls) : m.UsVar(text) : m.BVar(TdsSession.ServerName) : m.BVar("") : m.U32(1)
        Token(If(isError, &HAA, &HAB), m)
    End Sub
    Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim m As New TdsWriter
        m.B(type) : m.BVar(newValue) : m.BVar(oldValue)
        Token(&HE3, m)
    End Sub
    Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte()) ' B_VARBYTE values
        Dim m As New TdsWriter
        m.B(type) : m.B(newValue.Length) : m.Raw(newValue) : m.B(oldValue.Length) : m.Raw(oldValue)
        Token(&HE3, m)
    End Sub
End Class

''' <summary>Reads the fields of a request message.</summary>
Class TdsReader
    Public ReadOnly P As Byte()
    Public Pos As Integer
    Sub New(payload As Byte())
        P = payload
    End Sub
    Function U8() As Integer
        Pos += 1 : Return P(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(P, Pos - 2)
    End Function
    Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(P, Pos - 4)
    End Function
    Function Take(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Buffer.BlockCopy(P, Pos, r, 0, n) : Pos += n
        Return r
    End Function
    Function Chars(n As Integer) As String
        Return Encoding.Unicode.GetString(Take(n * 2))
    End Function
    ''' <summary>Skips ALL_HEADERS (TDS 7.2+) at the start of a batch or RPC.</summary>
    Sub SkipHeaders()
        Dim total = BitConverter.ToInt32(P, 0)
        If total >= 4 AndAlso total <= P.Length Then Pos = total
    End Sub

    ''' <summary>One RPC parameter value: TYPE_INFO then the data.</summary>
    Function Value() As Object
        Dim t = U8()
        Select Case t
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim max = U16() : Pos += 5 ' collation
                Dim bytes As Byte()
                If max = &HFFFF Then
                    bytes = Plp()
                Else
                    Dim n = U16()
                    bytes = If(n = &HFFFF, Nothing, Take(n))
                End If
                If bytes Is Nothing Then Return Nothing
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(bytes), Encoding.Latin1.GetString(bytes))
            Case &H63, &H23 ' NTEXT, TEXT
                I32() : Pos += 5
                Dim n = I32()
                If n = -1 Then Return Nothing
                Dim bytes = Take(n)
                Return If(t = &H63, Encoding.Unicode.GetString(bytes), Encoding.Latin1.GetString(bytes))
            Case &H26, &H6D, &H68 ' INTN, FLTN, BITN
                U8()
                Dim n = U8()
                Dim bytes = Take(n)
                If n = 0 Then Return Nothing
                If t = &H6D Then Return If(n = 4, CDbl(BitConverter.ToSingle(bytes, 0)), BitConverter.ToDouble(bytes, 0))
                Select Case n
                    Case 1 : Return CLng(bytes(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(bytes, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(bytes, 0))
                    Case Else : Return BitConverter.ToInt64(bytes, 0)
                End Select
            Case Else
                Throw New TSqlException(8016, "Parameter type 0x" & t.ToString("X2") & " is not supported by this server.")
        End Select
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(P, Pos) : Pos += 8
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(Take(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function
End Class

''' <summary>One client connection, served on its own thread.</summary>
Class TdsSession
    ''' <summary>
    ''' The server name is a fixed value, and it also goes into every error and info message. SQL
    ''' Server reports its own instance name instead.
    ''' </summary>
    Public Const ServerName As String = "SQLSTANDIN"
    ' Turkish_CI_AS: LCID 0x041F, ignore case/kana/width, sort id 0
    Private Shared ReadOnly Collation As Byte() = {&H1F, &H4, &HD0, &H0, &H0}
    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private packetId As Integer = 1
    Private cat As Catalog
    Private inTran As Boolean

    Sub New(client As TcpClient, spid As Integer)
        Me.client = client
        Me.net = client.GetStream()
        Me.spid = spid
    End Sub

    Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim payload = ReadMessage(type, status)
                If payload Is Nothing Then Exit Do
                If (status And &H2) <> 0 Then Continue Do ' the client asked to ignore this message
                ' status bit 0x08/0x10 (reset connection, sent by the pool on reuse): only an open transaction is session state here
                If (status And &H18) <> 0 AndAlso inTran Then inTran = False : cat.EndTran("ROLLBACK")
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(payload) Then Exit Do
                    Case &H6 ' attention: the request has been answered in full already
                        Dim w As New TdsWriter
                        w.Done(&HFD, &H20, 0, 0)
                        Send(w)
                    Case &H1, &H3
                        If cat Is Nothing Then Exit Do
                        If type = &H1 Then SqlBatch(payload) Else Rpc(payload)
                    Case &HE
                        If cat Is Nothing Then Exit Do
                        TransactionManager(payload)
                    Case Else
                        Dim w As New TdsWriter
                        w.Message(50000, 16, "TDS message type 0x" & type.ToString("X2") & " is not supported by this server.")
                        w.Done(&HFD, 2, 0, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & spid & ": " & ex.ToString())
        Finally
            If inTran Then cat.EndTran("ROLLBACK")
            client.Close()
        End Try
    End Sub

    ''' <summary>Reads packets up to the one marked end-of-message; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream(), hdr(7) As Byte, first = True
        Do
            If Not ReadFull(hdr) Then Return Nothing
            If first Then type = hdr(0) : status = hdr(1) : first = False
            Dim body((CInt(hdr(2)) << 8 Or hdr(3)) - 9) As Byte
            If Not ReadFull(body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = net.Read(buf, got, buf.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends a tabular-result message split into packets of the negotiated size.</summary>
    Private Sub Send(w As TdsWriter)
        Dim data = w.Buf.ToArray(), pos = 0, max = packetSize - 8
        Do
            Dim n = Math.Min(max, data.Length - pos)
            Dim pkt(n + 7) As Byte
            pkt(0) = 4
            pkt(1) = If(pos + n >= data.Length, CByte(1), CByte(0))
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = CByte(spid >> 8) : pkt(5) = CByte(spid And &HFF)
            pkt(6) = CByte(packetId) : packetId = (packetId + 1) Mod 256
            Buffer.BlockCopy(data, pos, pkt, 8, n)
            net.Write(pkt, 0, pkt.Length)
            pos += n
        Loop While pos < data.Length
        net.Flush()
    End Sub

    ''' <summary>PRELOGIN answer: version, no encryption (ENCRYPT_NOT_SUP), no instance, no MARS.</summary>
    Private Sub PreLogin()
        ' The client's PRELOGIN options are never read, so the reply is the same whatever the
        ' client asks for, and the version sent is fixed. SQL Server negotiates encryption and
        ' MARS from the client's options and reports its actual build.
        Dim options = New(Integer, Byte())() {(0, New Byte() {16, 0, &H3, &HE8, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {}), (4, New Byte() {0})}
        Dim w As New TdsWriter, offset = options.Length * 5 + 1
        For Each o In options
            w.B(o.Item1) : w.B(offset >> 8) : w.B(offset) : w.B(0) : w.B(o.Item2.Length)
            offset += o.Item2.Length
        Next
        w.B(&HFF)
        For Each o In options : w.Raw(o.Item2) : Next
        Send(w)
    End Sub

    Private Function Login(p As Byte()) As Boolean
        Dim version = BitConverter.ToUInt32(p, 4)
        Dim requestedSize = BitConverter.ToInt32(p, 8)
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, at), BitConverter.ToUInt16(p, at + 2) * 2)
        Dim user = field(40), database = field(68)
        ' the password is obfuscated: each byte had its nibbles swapped, then was XORed with 0xA5
        Dim pw = Encoding.Unicode.GetBytes(field(44))
        For k = 0 To pw.Length - 1
            Dim b = pw(k) Xor &HA5
            pw(k) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim password = Encoding.Unicode.GetString(pw)
        Dim w As New TdsWriter
        If version < &H72000000UI Then
            w.Message(50000, 20, "This server speaks TDS 7.2 to 7.4 only.")
        ElseIf Not String.Equals(user, Program.User, StringComparison.OrdinalIgnoreCase) OrElse password <> Program.Password Then
            w.Message(18456, 14, "Login failed for user '" & user & "'.")
        Else
            Try
                cat = Catalog.Open(database)
            Catch ex As Exception
                Console.Error.WriteLine("catalog '" & database & "': " & ex.Message)
                w.Message(4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            End Try
        End If
        If cat Is Nothing Then
            w.Done(&HFD, 2, 0, 0)
            Send(w)
            Return False
        End If
        Dim newSize = If(requestedSize < 512 OrElse requestedSize > 32767, 4096, requestedSize)
        w.EnvChange(1, cat.Name, "master")
        Dim coll As New TdsWriter
        coll.B(7) : coll.B(5) : coll.Raw(Collation) : coll.B(0)
        w.Token(&HE3, coll)
        w.EnvChange(2, "us_english", "")
        w.Message(5701, 0, "Changed database context to '" & cat.Name & "'.", False)
        Dim ack As New TdsWriter
        Dim ackVersion = Math.Min(version, &H74000004UI)
        ack.B(1)
        For shift = 24 To 0 Step -8 : ack.B(CInt((ackVersion >> shift) And &HFF)) : Next ' big-endian here
        ack.BVar("Microsoft SQL Server") : ack.B(16) : ack.B(0) : ack.B(&H3) : ack.B(&HE8)
        w.Token(&HAD, ack)
        w.EnvChange(4, newSize.ToString(CultureInfo.InvariantCulture), packetSize.ToString(CultureInfo.InvariantCulture))
        w.Done(&HFD, 0, 0, 0)
        Send(w)
        packetSize = newSize
        Return True
    End Function

    Private Sub SqlBatch(p As Byte())
        Dim r As New TdsReader(p)
        r.SkipHeaders()
        Respond(cat.Execute(Encoding.Unicode.GetString(p, r.Pos, p.Length - r.Pos), Nothing), False)
    End Sub

    ''' <summary>BEGIN, COMMIT and ROLLBACK of SqlConnection.BeginTransaction; the catalog is this session's until the end.</summary>
    Private Sub TransactionManager(p As Byte())
        Dim r As New TdsReader(p)
        r.SkipHeaders()
        Dim request = r.U16(), descriptor = BitConverter.GetBytes(CLng(spid))
        Dim w As New TdsWriter
        ' Only begin (5), commit (7) and rollback (8) are handled here; savepoint (9), promote and
        ' distributed-transaction requests all get an error. SQL Server supports those requests.
        If request = 5 AndAlso Not inTran Then
            cat.BeginTran() : inTran = True
            w.EnvChangeBytes(8, descriptor, {})
        ElseIf (request = 7 OrElse request = 8) AndAlso inTran Then
            inTran = False : cat.EndTran(If(request = 7, "COMMIT", "ROLLBACK"))
            w.EnvChangeBytes(If(request = 7, 9, 10), {}, descriptor)
        Else
            w.Message(50000, 16, "Transaction request " & request & " is not supported by this server.")
            w.Done(&HFD, 2, 0, 0)
            Send(w)
            Return
        End If
        w.Done(&HFD, 0, 0, 0)
        Send(w)
    End Sub

    Private Sub Rpc(p As Byte())
        Dim proc As String = "", values As New List(Of KeyValuePair(Of String, Object))
        Try
            Dim r As New TdsReader(p)
            r.SkipHeaders()
            Dim nameLength = r.U16()
            If nameLength = &HFFFF Then
                Dim id = r.U16()
                proc = If(id = 10, "sp_executesql", "procedure id " & id)
            Else
                proc = r.Chars(nameLength)
            End If
            r.U16() ' option flags
            ' parameters, up to the end or to the next RPC of a batch (0x80 / 0xFF separators)
            While r.Pos < p.Length AndAlso p(r.Pos) <> &H80 AndAlso p(r.Pos) <> &HFF
                Dim name = r.Chars(r.U8())
                r.U8() ' status flags
                values.Add(New KeyValuePair(Of String, Object)(name, r.Value()))
            End While
        Catch ex As TSqlException
            Respond(New List(Of StmtResult) From {New StmtResult With {.ErrorNumber = ex.Number, .ErrorMessage = ex.Message}}, True)
            Return
        End Try
        Dim w As New TdsWriter
        ' Procedure names are matched only by their ending, and only sp_executesql actually runs.
        ' SQL Server runs any stored procedure and the other well-known procedure ids, such as
        ' sp_prepare, all of which give error 2812 here.
        If proc.EndsWith("sp_reset_connection", StringComparison.OrdinalIgnoreCase) Then
            w.Done(&HFE, 0, 0, 0)
            Send(w)
        ElseIf Not proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse values.Count = 0 Then
            Respond(New List(Of StmtResult) From {New StmtResult With {.ErrorNumber = 2812, .ErrorMessage = "Could not find stored procedure '" & proc & "'."}}, True)
        Else
            ' @stmt, @params (the declarations), then the named values
            Dim params As New Dictionary(Of String, Object)
            ' The declarations in @params are skipped, and no output values are ever sent back.
            ' SQL Server types the values by those declarations and returns OUTPUT parameters.
            For Each v In values.Skip(2)
                params(TSql.NormName(If(v.Key.StartsWith("@"), v.Key, "@" & v.Key))) = v.Value
            Next
            Respond(cat.Execute(If(CStr(values(0).Value), ""), params), True)
        End If
    End Sub

    ''' <summary>Result sets, counts and errors of the statements run; DONE for a batch, DONEINPROC/DONEPROC for RPC.</summary>
    Private Sub Respond(results As List(Of StmtResult), rpc As Boolean)
        Dim w As New TdsWriter, failed = False
        Dim doneType = If(rpc, &HFF, &HFD)
        For i = 0 To results.Count - 1
            Dim r = results(i)
            Dim more = If(rpc OrElse i < results.Count - 1, 1, 0)
            If r.ErrorMessage IsNot Nothing Then
                ' Every error is sent with severity 16, and nothing after the first error is sent.
                ' SQL Server keeps each error's own severity and carries on after many
                ' statement-level errors.
                w.Message(r.ErrorNumber, 16, r.ErrorMessage)
                If Not rpc Then w.Done(&HFD, 2, 0, 0)
                failed = True
                Exit For
            ElseIf r.Columns IsNot Nothing Then
                WriteResultSet(w, r)
                w.Done(doneType, more Or &H10, &HC1, r.Rows.Count)
            Else
                Dim curCmd = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, r.Verb)
                If curCmd >= 0 Then
                    w.Done(doneType, more Or &H10, &HC3 + curCmd, r.Affected)
                Else
                    w.Done(doneType, more, 0, 0)
                End If
            End If
        Next
        If rpc Then
            If Not failed Then w.B(&H79) : w.U32(0) ' RETURNSTATUS 0
            w.Done(&HFE, If(failed, 2, 0), 0, 0)
        ElseIf results.Count = 0 Then
            w.Done(&HFD, 0, 0, 0)
        End If
        Send(w)
    End Sub

    Private Enum ColType
        Text
        Int4
        Int8
        Float
        LongText
    End Enum

    ''' <summary>COLMETADATA and ROW tokens; each column's type is chosen from the values it holds.</summary>
    Private Shared Sub WriteResultSet(w As TdsWriter, r As StmtResult)
        ' Column types are inferred from the values in the rows rather than from any declared
        ' type, and every column is flagged nullable. The mapping is: all integers in int range
        ' give int, other all-integer columns give bigint, mixed numbers give float, and anything
        ' else gives nvarchar(4000) or nvarchar(max). SQL Server sends the declared types, so an
        ' empty result, which becomes all nvarchar here, can differ.
        Dim n = r.Columns.Length
        Dim types(n - 1) As ColType
        For c = 0 To n - 1
            Dim col = c
            Dim vals = r.Rows.Select(Function(row) row(col)).Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
            If vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is Long) Then
                types(c) = If(vals.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), ColType.Int4, ColType.Int8)
            ElseIf vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
                types(c) = ColType.Float
            Else
                types(c) = If(vals.Any(Function(v) AsText(v).Length > 4000), ColType.LongText, ColType.Text)
            End If
        Next
        w.B(&H81) : w.U16(n)
        For c = 0 To n - 1
            w.U32(0) : w.U16(1) ' user type, flags: nullable
            Select Case types(c)
                Case ColType.Int4 : w.B(&H26) : w.B(4)
                Case ColType.Int8 : w.B(&H26) : w.B(8)
                Case ColType.Float : w.B(&H6D) : w.B(8)
                Case ColType.Text : w.B(&HE7) : w.U16(8000) : w.Raw(Collation)
                Case ColType.LongText : w.B(&HE7) : w.U16(&HFFFF) : w.Raw(Collation)
            End Select
            w.BVar(r.Columns(c))
        Next
        For Each row In r.Rows
            w.B(&HD1)
            For c = 0 To n - 1
                Dim v = row(c)
                Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
                Select Case types(c)
                    Case ColType.Int4 : If isNull Then w.B(0) Else w.B(4) : w.U32(CLng(v))
                    Case ColType.Int8 : If isNull Then w.B(0) Else w.B(8) : w.U64(CLng(v))
                    Case ColType.Float : If isNull Then w.B(0) Else w.B(8) : w.Raw(BitConverter.GetBytes(Convert.ToDouble(v)))
                    Case ColType.Text
                        If isNull Then
                            w.U16(&HFFFF)
                        Else
                            Dim bytes = Encoding.Unicode.GetBytes(AsText(v))
                            w.U16(bytes.Length) : w.Raw(bytes)
                        End If
                    Case ColType.LongText ' PLP: total length, one chunk, terminator
                        If isNull Then
                            w.U64(-1)
                        Else
                            Dim bytes = Encoding.Unicode.GetBytes(AsText(v))
                            w.U64(bytes.Length)
                            If bytes.Length > 0 Then w.U32(bytes.Length) : w.Raw(bytes)
                            w.U32(0)
                        End If
                End Select
            Next
        Next
    End Sub

    Private Shared Function AsText(v As Object) As String
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(DirectCast(v, Byte()))
        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function
End Class
