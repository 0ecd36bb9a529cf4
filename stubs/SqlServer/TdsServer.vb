' Stand-in for Microsoft SQL Server, used for development and tests only: the TDS 7.4 protocol side,
' just what Mono's System.Data.SqlClient needs (PRELOGIN without TLS, LOGIN7, SQLBatch, RPC
' sp_executesql, attention). Every answer comes from SqlEngine; written from the [MS-TDS] spec.
Public Class TdsServer
    Private ReadOnly engine As SqlEngine
    Private ReadOnly user As String
    ''' <summary>
    ''' Unlike SQL Server, which always checks the password of a SQL login, a Nothing password here
    ''' lets any password through. The user name is still compared in Login.
    ''' </summary>
    Private ReadOnly password As String   ' Nothing = any password is accepted
    Private Shared lastSpid As Integer = 50

    Public Sub New(engine As SqlEngine, user As String, password As String)
        Me.engine = engine : Me.user = user : Me.password = password
    End Sub

    ' Serves one client connection until it closes; runs on its own thread.
    Public Sub Serve(client As TcpClient)
        Dim spid = Interlocked.Increment(lastSpid)
        Try
            Using client
                client.NoDelay = True
                Dim conn As New TdsConnection(client.GetStream(), spid, engine, user, password)
                conn.Run()
            End Using
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("SqlServerStub: connection " & spid & ": " & ex.ToString())
        End Try
    End Sub
End Class

' One client connection: packet framing, request decoding and token stream replies.
Friend Class TdsConnection
    Private Const ServerName As String = "SqlServerStub"
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' Latin1_General_CI_AS
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private ReadOnly stream As Stream, spid As Integer, engine As SqlEngine, user As String, password As String
    Private packetSize As Integer = 4096

    Public Sub New(stream As Stream, spid As Integer, engine As SqlEngine, user As String, password As String)
        Me.stream = stream : Me.spid = spid : Me.engine = engine : Me.user = user : Me.password = password
    End Sub

    Public Sub Run()
        Dim type As Integer
        Dim msg = ReadMessage(type)
        If msg IsNot Nothing AndAlso type = &H12 Then PreLogin(msg) : msg = ReadMessage(type)
        If msg Is Nothing OrElse type <> &H10 OrElse Not Login(msg) Then Return
        Do
            msg = ReadMessage(type)
            If msg Is Nothing Then Return
            Select Case type
                Case 1   ' SQLBatch: ALL_HEADERS, then the UCS-2 text
                    Dim skip = BitConverter.ToInt32(msg, 0)
                    Dim text = Encoding.Unicode.GetString(msg, skip, msg.Length - skip)
                    Reply(Sub(w) WriteResults(w, Execute(text, NewParams()), False))
                Case 3   ' RPC
                    Reply(Sub(w) Rpc(w, msg))
                Case 6   ' Attention: everything already ran, so just acknowledge it
                    Reply(Sub(w) Done(w, &HFD, &H20, 0, 0))
                ' SQL Server also serves bulk load (type 7) and transaction manager requests (type
                ' 14). Here those, and any other type, get error 50000 and the connection stays
                ' open.
                Case Else
                    Reply(Sub(w)
                              ErrorToken(w, 50000, 16, "SqlServerStub does not support TDS request type " & type & ".")
                              Done(w, &HFD, 2, 0, 0)
                          End Sub)
            End Select
        Loop
    End Sub

    ' ---- packets ----

    ' Reads one client message (one or more packets up to EOM); Nothing when the client is gone.
    ' Header status flags other than EOM (such as RESETCONNECTION 0x08) are accepted and ignored.
    Private Function ReadMessage(ByRef type As Integer) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        type = -1
        Do
            If Not ReadExact(header) Then Return Nothing
            If type < 0 Then type = header(0)
            Dim length = header(2) * 256 + header(3)
            If length < 8 Then Throw New IOException("bad TDS packet length " & length)
            Dim data(length - 9) As Byte
            If Not ReadExact(data) Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExact(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = stream.Read(buf, got, buf.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends one reply message (type 4, tabular result), split into packets of the negotiated size.
    Private Sub SendMessage(payload As Byte())
        Dim pos = 0, id = 1, last = False
        Do
            Dim n = Math.Min(packetSize - 8, payload.Length - pos)
            last = pos + n >= payload.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(last, 1, 0) : p(2) = (n + 8) >> 8 : p(3) = (n + 8) And 255
            p(4) = (spid >> 8) And 255 : p(5) = spid And 255 : p(6) = id And 255
            Buffer.BlockCopy(payload, pos, p, 8, n)
            stream.Write(p, 0, p.Length)
            pos += n : id += 1
        Loop Until last
        stream.Flush()
    End Sub

    Private Sub Reply(build As Action(Of BinaryWriter))
        Dim ms As New MemoryStream()
        Using w As New BinaryWriter(ms, Encoding.Unicode)
            build(w)
            w.Flush()
            SendMessage(ms.ToArray())
        End Using
    End Sub

    ' ---- PRELOGIN and LOGIN7 ----

    Private Sub PreLogin(msg As Byte())
        Dim p = 0
        While p + 4 < msg.Length AndAlso msg(p) <> &HFF
            Dim off = msg(p + 1) * 256 + msg(p + 2), len = msg(p + 3) * 256 + msg(p + 4)
            ' SQL Server would start a TLS handshake when the client asks for encryption. This
            ' stub only logs the request, answers that encryption is not supported, and goes on in
            ' clear text.
            If msg(p) = 1 AndAlso len >= 1 AndAlso (msg(off) = 1 OrElse msg(off) = 3) Then
                Console.Error.WriteLine("SqlServerStub: client asks for encryption (TLS), which this stand-in does not support")
            End If
            p += 5
        End While
        ' VERSION 11.0.2100, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT ok, THREADID (empty), MARS off
        Dim opts = New Byte()() {New Byte() {11, 0, 8, 52, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim head As New MemoryStream(), data As New MemoryStream()
        Dim offset = opts.Length * 5 + 1
        For k = 0 To opts.Length - 1
            head.Write(New Byte() {k, offset >> 8, offset And 255, 0, opts(k).Length}, 0, 5)
            data.Write(opts(k), 0, opts(k).Length)
            offset += opts(k).Length
        Next
        head.WriteByte(&HFF)
        data.WriteTo(head)
        SendMessage(head.ToArray())
    End Sub

    Private Function Login(m As Byte()) As Boolean
        Dim str = Function(at As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2)
        Dim loginUser = str(40), database = str(68)
        Dim pw(BitConverter.ToUInt16(m, 46) * 2 - 1) As Byte
        For k = 0 To pw.Length - 1   ' client sent each byte nibble-swapped then XOR 0xA5
            Dim x = m(BitConverter.ToUInt16(m, 44) + k) Xor &HA5
            pw(k) = ((x << 4) Or (x >> 4)) And &HFF
        Next
        Dim loginPassword = Encoding.Unicode.GetString(pw)
        If Not String.Equals(loginUser, user, StringComparison.OrdinalIgnoreCase) OrElse
           (password IsNot Nothing AndAlso loginPassword <> password) Then
            Reply(Sub(w)
                      ErrorToken(w, 18456, 14, "Login failed for user '" & loginUser & "'.")
                      Done(w, &HFD, 2, 0, 0)
                  End Sub)
            Return False
        End If
        ' Any database name is accepted and echoed back in the ENVCHANGE. SQL Server would refuse
        ' the login if that database did not exist or could not be opened.
        If database = "" Then database = "master"
        Dim size = BitConverter.ToInt32(m, 8)
        If size = 0 Then size = 4096
        size = Math.Max(512, Math.Min(32767, size))
        Reply(Sub(w)
                  EnvChange(w, 1, database, "master")
                  EnvChange(w, 2, "us_english", "")
                  Token(w, &HE3, Sub(b)
                                     b.Write(CByte(7)) : b.Write(CByte(Collation.Length)) : b.Write(Collation) : b.Write(CByte(0))
                                 End Sub)
                  Token(w, &HAD, Sub(b)
                                     b.Write(CByte(1)) : b.Write(New Byte() {&H74, 0, 0, 4})   ' SQL_TSQL, TDS 7.4
                                     BVarChar(b, ServerName) : b.Write(New Byte() {11, 0, 8, 52})
                                 End Sub)
                  EnvChange(w, 4, size.ToString(Inv), "4096")
                  Done(w, &HFD, 0, 0, 0)
              End Sub)
        packetSize = size
        Return True
    End Function

    ' ---- RPC (sp_executesql) ----

    Private Sub Rpc(w As BinaryWriter, m As Byte())
        Dim r As New Reader(m, BitConverter.ToInt32(m, 0))
        Dim nameLen = r.U16()
        Dim proc = If(nameLen = &HFFFF, "#" & r.U16(), r.Str(nameLen))
        r.U16()   ' option flags
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Dim results As List(Of SqlResult)
        Try
            While r.Pos < m.Length AndAlso m(r.Pos) <> &HFF AndAlso m(r.Pos) <> &H80
                Dim name = r.Str(r.U8())
                r.U8()   ' status flags
                values.Add(New KeyValuePair(Of String, Object)(name, ReadParam(r)))
            End While
            ' SQL Server runs any stored procedure, given by name or by id, such as sp_prepare or
            ' sp_prepexec. Here everything except sp_executesql (id 10 or a name ending in
            ' sp_executesql) gets error 2812.
            If proc <> "#10" AndAlso Not proc.ToLowerInvariant().EndsWith("sp_executesql") Then
                results = Fail(2812, "Could not find stored procedure '" & proc & "'.")
            ElseIf values.Count = 0 OrElse Not TypeOf values(0).Value Is String Then
                results = Fail(8144, "Procedure sp_executesql expects parameter '@statement'.")
            Else
                Dim params = NewParams()
                ' The second parameter, the declaration list, is skipped unread. Declared types
                ' are therefore never checked, and OUTPUT parameters are never sent back as SQL
                ' Server would send them.
                For Each kv In values.Skip(2)
                    params(If(kv.Key.StartsWith("@"), kv.Key, "@" & kv.Key)) = kv.Value
                Next
                results = Execute(CStr(values(0).Value), params)
            End If
        Catch ex As Exception
            results = Fail(8016, "SqlServerStub could not read RPC parameter: " & ex.Message)
        End Try
        WriteResults(w, results, True)
    End Sub

    ' Reads TYPE_INFO and the value of one RPC parameter; returns Nothing, Integer, Long, Double,
    ' Boolean, String (also for dates and GUIDs) or Byte().
    Private Shared Function ReadParam(r As Reader) As Object
        Dim t = r.U8()
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C   ' INTN BITN FLTN MONEYN DATETIMN GUID DECIMALN NUMERICN
                r.U8()   ' max length
                Dim scale = 0
                If t = &H6A OrElse t = &H6C Then r.U8() : scale = r.U8()
                Dim len = r.U8()
                If len = 0 Then Return Nothing
                Dim b = r.Bytes(len)
                Select Case t
                    Case &H26
                        Select Case len
                            Case 1 : Return CInt(b(0))
                            Case 2 : Return CInt(BitConverter.ToInt16(b, 0))
                            Case 4 : Return BitConverter.ToInt32(b, 0)
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E
                        If len = 4 Then Return BitConverter.ToInt32(b, 0) / 10000.0
                        Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
                    Case &H6F
                        Dim d As Date
                        If len = 4 Then
                            d = New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Else
                            d = New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
                        End If
                        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
                    Case &H24 : Return New Guid(b).ToString().ToUpperInvariant()
                    Case Else   ' decimal: sign byte (1 = positive), then the magnitude little-endian
                        Dim v = 0.0
                        For k = len - 1 To 1 Step -1
                            v = v * 256 + b(k)
                        Next
                        v /= Math.Pow(10, scale)
                        Return If(b(0) = 0, -v, v)
                End Select
            Case &H28, &H29, &H2A, &H2B   ' DATEN TIMEN DATETIME2N DATETIMEOFFSETN
                Dim scale = If(t = &H28, 0, r.U8())
                Dim len = r.U8()
                If len = 0 Then Return Nothing
                Dim b = r.Bytes(len)
                Dim timeLen = If(t = &H28, 0, If(scale <= 2, 3, If(scale <= 4, 4, 5)))
                Dim ticks = 0L
                For k = timeLen - 1 To 0 Step -1
                    ticks = ticks * 256 + b(k)
                Next
                ticks *= CLng(Math.Pow(10, 7 - scale))
                If t = &H29 Then Return New Date(ticks).ToString("HH:mm:ss.fff", Inv)
                Dim days = b(timeLen) Or (CInt(b(timeLen + 1)) << 8) Or (CInt(b(timeLen + 2)) << 16)
                Dim d = New Date(1, 1, 1).AddDays(days).AddTicks(ticks)
                ' The offset is added to the UTC time and then dropped from the text. SQL Server
                ' keeps the offset as part of a datetimeoffset value.
                If t = &H2B Then d = d.AddMinutes(BitConverter.ToInt16(b, timeLen + 3))   ' stored as UTC
                Return d.ToString(If(t = &H28, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss.fff"), Inv)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD   ' NVARCHAR NCHAR VARCHAR CHAR VARBINARY BINARY
                Dim maxLen = r.U16()
                If t <> &HA5 AndAlso t <> &HAD Then r.Bytes(5)   ' collation
                Dim b As Byte()
                If maxLen = &HFFFF Then
                    b = r.Plp()
                Else
                    Dim len = r.U16()
                    b = If(len = &HFFFF, Nothing, r.Bytes(len))
                End If
                If b Is Nothing Then Return Nothing
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(b)
                If t = &HA7 OrElse t = &HAF Then Return Encoding.GetEncoding(28591).GetString(b)
                Return b
            ' SQL Server also accepts types such as XML, sql_variant, text, ntext, image and
            ' table-valued parameters. Here they throw, and Rpc turns that into error 8016.
            Case Else
                Throw New NotSupportedException("TDS type 0x" & t.ToString("X2"))
        End Select
    End Function

    ' ---- replies ----

    Private Function Execute(sql As String, params As Dictionary(Of String, Object)) As List(Of SqlResult)
        Try
            Return engine.Execute(sql, params)
        Catch ex As Exception
            Return Fail(50000, ex.Message)
        End Try
    End Function

    Private Shared Function NewParams() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    End Function

    Private Shared Function Fail(number As Integer, message As String) As List(Of SqlResult)
        Return New List(Of SqlResult) From {New SqlResult With {.RowCount = -1, .ErrorNumber = number, .ErrorMessage = message}}
    End Function

    ' Batch: each result ends with DONE (MORE unless last). RPC: DONEINPROC per result, RETURNSTATUS, DONEPROC.
    Private Shared Sub WriteResults(w As BinaryWriter, results As List(Of SqlResult), rpc As Boolean)
        Dim doneToken = If(rpc, &HFF, &HFD), failed = False
        If results Is Nothing Then results = New List(Of SqlResult)
        For i = 0 To results.Count - 1
            Dim r = results(i)
            Dim more = If(rpc OrElse i < results.Count - 1, 1, 0)
            If r.ErrorMessage IsNot Nothing Then
                ErrorToken(w, If(r.ErrorNumber = 0, 50000, r.ErrorNumber), 16, r.ErrorMessage)
                Done(w, doneToken, 2 Or If(rpc, 1, 0), 0, 0)
                failed = True
                Exit For
            ElseIf r.Columns IsNot Nothing Then
                Dim rows = If(r.Rows, New List(Of Object()))
                WriteResultSet(w, r.Columns, rows)
                Done(w, doneToken, &H10 Or more, &HC1, rows.Count)
            Else
                Done(w, doneToken, If(r.RowCount >= 0, &H10, 0) Or more, &HC3, Math.Max(r.RowCount, 0))
            End If
        Next
        If rpc Then
            w.Write(CByte(&H79)) : w.Write(If(failed, 1, 0))
            Done(w, &HFE, If(failed, 2, 0), 0, 0)
        ElseIf results.Count = 0 Then
            Done(w, &HFD, 0, 0, 0)
        End If
    End Sub

    Private Shared Sub WriteResultSet(w As BinaryWriter, columns As List(Of SqlColumn), rows As List(Of Object()))
        Dim n = columns.Count
        Dim kinds(n - 1) As String, plp(n - 1) As Boolean
        For c = 0 To n - 1
            Dim kind = If(columns(c).TypeName, "nvarchar").ToLowerInvariant()
            ' SQL Server describes dates, decimals and its other types with their own TDS types.
            ' Here every declared type other than these five is sent as nvarchar text.
            If Array.IndexOf({"int", "bigint", "float", "bit", "varbinary"}, kind) < 0 Then kind = "nvarchar"
            For Each row In rows   ' widen the type when a value does not fit the declared one
                While Not Fits(kind, row(c))
                    kind = If(kind = "bit", "int", If(kind = "int", "bigint", If(kind = "bigint", "float", "nvarchar")))
                End While
                Dim bytes = TryCast(row(c), Byte()), text = If(kind = "nvarchar", AsText(row(c)), Nothing)
                If (bytes IsNot Nothing AndAlso bytes.Length > 8000) OrElse (text IsNot Nothing AndAlso text.Length > 4000) Then plp(c) = True
            Next
            kinds(c) = kind
        Next
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For c = 0 To n - 1
            w.Write(0) : w.Write(CUShort(1))   ' user type, flags: nullable
            Select Case kinds(c)
                Case "int" : w.Write(New Byte() {&H26, 4})
                Case "bigint" : w.Write(New Byte() {&H26, 8})
                Case "float" : w.Write(New Byte() {&H6D, 8})
                Case "bit" : w.Write(New Byte() {&H68, 1})
                Case "varbinary" : w.Write(CByte(&HA5)) : w.Write(CUShort(If(plp(c), &HFFFF, 8000)))
                Case Else : w.Write(CByte(&HE7)) : w.Write(CUShort(If(plp(c), &HFFFF, 8000))) : w.Write(Collation)
            End Select
            BVarChar(w, columns(c).Name)
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For c = 0 To n - 1
                Dim v = row(c)
                If TypeOf v Is DBNull Then v = Nothing
                Select Case kinds(c)
                    Case "int", "bigint", "float", "bit"
                        Dim size = If(kinds(c) = "int", 4, If(kinds(c) = "bit", 1, 8))
                        w.Write(CByte(If(v Is Nothing, 0, size)))
                        If v Is Nothing Then Continue For
                        If kinds(c) = "float" Then w.Write(Convert.ToDouble(v, Inv)) : Continue For
                        Dim x = If(TypeOf v Is Boolean, If(CBool(v), 1L, 0L), Convert.ToInt64(v, Inv))
                        If size = 4 Then w.Write(CInt(x)) Else If size = 1 Then w.Write(CByte(If(x <> 0, 1, 0))) Else w.Write(x)
                    Case Else
                        Dim b As Byte() = If(v Is Nothing, Nothing, If(kinds(c) = "varbinary", CType(v, Byte()), Encoding.Unicode.GetBytes(AsText(v))))
                        If Not plp(c) Then
                            w.Write(CUShort(If(b Is Nothing, &HFFFF, b.Length)))
                            If b IsNot Nothing Then w.Write(b)
                        ElseIf b Is Nothing Then
                            w.Write(-1L)
                        Else
                            w.Write(CLng(b.Length))
                            If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                            w.Write(0)
                        End If
                End Select
            Next
        Next
    End Sub

    Private Shared Function Fits(kind As String, v As Object) As Boolean
        If v Is Nothing OrElse TypeOf v Is DBNull OrElse kind = "nvarchar" Then Return True
        If kind = "varbinary" Then Return TypeOf v Is Byte()
        If TypeOf v Is Boolean Then Return kind <> "float"
        If Not (TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse
                TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal) Then Return False
        If kind = "float" Then Return True
        Dim d = Convert.ToDouble(v, Inv)
        If d <> Math.Floor(d) Then Return False
        If kind = "bigint" Then Return Math.Abs(d) < 9.2E+18
        If kind = "bit" Then Return d = 0 OrElse d = 1
        Return d >= Integer.MinValue AndAlso d <= Integer.MaxValue
    End Function

    Private Shared Function AsText(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        Return Convert.ToString(v, Inv)
    End Function

    Private Shared Sub Done(w As BinaryWriter, token As Integer, status As Integer, curCmd As Integer, count As Long)
        w.Write(CByte(token)) : w.Write(CUShort(status)) : w.Write(CUShort(curCmd)) : w.Write(count)
    End Sub

    Private Shared Sub ErrorToken(w As BinaryWriter, number As Integer, severity As Integer, message As String)
        Token(w, &HAA, Sub(b)
                           b.Write(number) : b.Write(CByte(1)) : b.Write(CByte(severity))
                           b.Write(CUShort(message.Length)) : b.Write(Encoding.Unicode.GetBytes(message))
                           ' The line number is always 1 and the procedure name is always empty,
                           ' while SQL Server reports the batch line where the error arose.
                           BVarChar(b, ServerName) : BVarChar(b, "") : b.Write(1)
                       End Sub)
    End Sub

    Private Shared Sub EnvChange(w As BinaryWriter, type As Integer, newValue As String, oldValue As String)
        Token(w, &HE3, Sub(b)
                           b.Write(CByte(type)) : BVarChar(b, newValue) : BVarChar(b, oldValue)
                       End Sub)
    End Sub

    ' Writes a token whose body is preceded by its USHORT length.
    Private Shared Sub Token(w As BinaryWriter, token As Integer, body As Action(Of BinaryWriter))
        Dim ms As New MemoryStream()
        Dim b As New BinaryWriter(ms)
        body(b) : b.Flush()
        w.Write(CByte(token)) : w.Write(CUShort(ms.Length)) : w.Write(ms.ToArray())
    End Sub

    Private Shared Sub BVarChar(w As BinaryWriter, s As String)
        s = If(s, "")
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Little-endian reader over a client message.
    Private Class Reader
        Private ReadOnly m As Byte()
        Public Pos As Integer
        Public Sub New(m As Byte(), pos As Integer)
            Me.m = m : Me.Pos = pos
        End Sub
        Public Function Bytes(n As Integer) As Byte()
            If Pos + n > m.Length Then Throw New EndOfStreamException("RPC message too short")
            Dim b(n - 1) As Byte
            Buffer.BlockCopy(m, Pos, b, 0, n) : Pos += n
            Return b
        End Function
        Public Function U8() As Integer
            Return Bytes(1)(0)
        End Function
        Public Function U16() As Integer
            Return BitConverter.ToUInt16(Bytes(2), 0)
        End Function
        Public Function Str(chars As Integer) As String
            Return Encoding.Unicode.GetString(Bytes(chars * 2))
        End Function
        ' PLP value: ULONGLONG total length (all ones = NULL), then chunks (ULONG length) until a 0 chunk.
        Public Function Plp() As Byte()
            If BitConverter.ToInt64(Bytes(8), 0) = -1 Then Return Nothing
            Dim ms As New MemoryStream()
            Do
                Dim n = BitConverter.ToInt32(Bytes(4), 0)
                If n = 0 Then Return ms.ToArray()
                ms.Write(Bytes(n), 0, n)
            Loop
        End Function
    End Class
End Class
