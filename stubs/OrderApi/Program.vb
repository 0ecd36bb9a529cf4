' Stand-in for the two order APIs (the usertype-0 packet API and the usertype-1 YunApp order API),
' used for development and tests. This file: command line, the HTTP listener, lenient form parsing
' and routing; the orders and the endpoint logic are in OrderStore.vb.

Module Program

    Private Store As OrderStore

    Function Main(args As String()) As Integer
        Dim port As Integer = 18080
        Dim dataFile As String = "orders.json"
        For i As Integer = 0 To args.Length - 2 Step 2
            If args(i) = "--port" AndAlso Integer.TryParse(args(i + 1), port) Then Continue For
            If args(i) = "--data" Then dataFile = args(i + 1) Else Return Usage()
        Next
        If args.Length Mod 2 <> 0 Then Return Usage()
        If Not File.Exists(dataFile) Then
            Console.Error.WriteLine("OrderApiStub: data file not found: " & dataFile)
            Return 2
        End If
        Try
            Store = New OrderStore(Path.GetFullPath(dataFile))
        Catch ex As Exception
            Console.Error.WriteLine("OrderApiStub: cannot read data file: " & ex.Message)
            Return 2
        End Try

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        Try
            listener.Start()
        Catch ex As Exception
            Console.Error.WriteLine("OrderApiStub: cannot listen on 127.0.0.1:" & port & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("OrderApiStub listening on 127.0.0.1:" & port)
        Console.Out.Flush()

        While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub(state) Handle(ctx))
        End While
        Return 0
    End Function

    Private Function Usage() As Integer
        Console.Error.WriteLine("usage: mono OrderApiStub.exe [--port 18080] [--data orders.json]")
        Return 64
    End Function

    Private Sub Handle(ctx As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As JObject
        Dim path As String = ctx.Request.Url.AbsolutePath.TrimEnd("/"c)
        Try
            Dim body As String
            Using reader As New StreamReader(ctx.Request.InputStream, New UTF8Encoding(False))
                body = reader.ReadToEnd()
            End Using
            Dim known As Boolean = True
            Select Case path.ToLowerInvariant()
                Case "/process/resume/package/admin/getorder"
                    reply = Store.TtGetOrder(ParseQ(body))
                Case "/process/resume/package/admin/writebackorder"
                    reply = Store.TtWritebackOrder(ParseQ(body))
                Case "/process/resume/package/admin/writebackpackagestatus"
                    reply = Store.TtWritebackPackageStatus(ParseQ(body))
                Case "/getorderlist.do"
                    reply = Store.YaGetOrderList(ParseForm(body))
                Case "/updateorderlist.do"
                    reply = Store.YaUpdateOrderList(ParseForm(body))
                Case Else
                    known = False
                    status = 404
                    reply = New JObject(New JProperty("error", "not found: " & ctx.Request.Url.AbsolutePath))
            End Select
            If known AndAlso ctx.Request.HttpMethod <> "POST" Then
                status = 405
                reply = New JObject(New JProperty("error", "use POST"))
            End If
        Catch ex As Exception
            status = 500
            reply = New JObject(New JProperty("error", ex.Message))
        End Try
        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & status & " " & Summary(reply))
        Try
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(reply.ToString(Formatting.None))
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "application/json; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.OutputStream.Close()
        Catch ex As Exception
            Console.WriteLine("  reply not sent: " & ex.Message)
        End Try
    End Sub

    Private Function Summary(reply As JObject) As String
        For Each key In {"ack", "status", "error"}
            If reply(key) IsNot Nothing Then
                Dim msg = If(reply("errorMessage"), reply("msg"))
                Return key & "=" & reply(key).ToString() & If(msg Is Nothing, "", " " & msg.ToString())
            End If
        Next
        Return ""
    End Function

    ''' <summary>Splits a form body on '&amp;' and then on the first '='; values stay raw.</summary>
    Function ParseForm(body As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each part In body.Split("&"c)
            If part.Length = 0 Then Continue For
            Dim eq As Integer = part.IndexOf("="c)
            Dim key As String = Lenient(If(eq < 0, part, part.Substring(0, eq))).Trim()
            Dim value As String = If(eq < 0, "", part.Substring(eq + 1))
            If Not fields.ContainsKey(key) Then fields(key) = value
        Next
        Return fields
    End Function

    ''' <summary>A form value url-decoded when it holds only well-formed %XX escapes and decodes to
    ''' valid UTF-8 ('+' then counts as a space); otherwise as sent, since the program does not encode.</summary>
    Function Lenient(raw As String) As String
        If raw Is Nothing OrElse Not raw.Contains("%") Then Return raw
        If Text.RegularExpressions.Regex.IsMatch(raw, "%(?![0-9A-Fa-f]{2})") Then Return raw
        Try
            Dim bytes As New List(Of Byte)
            Dim i As Integer = 0
            While i < raw.Length
                If raw(i) = "%"c Then
                    bytes.Add(Convert.ToByte(raw.Substring(i + 1, 2), 16))
                    i += 3
                Else
                    Dim nextPct As Integer = raw.IndexOf("%"c, i)
                    If nextPct < 0 Then nextPct = raw.Length
                    bytes.AddRange(Encoding.UTF8.GetBytes(raw.Substring(i, nextPct - i).Replace("+", " ")))
                    i = nextPct
                End If
            End While
            Return New UTF8Encoding(False, True).GetString(bytes.ToArray())
        Catch ex As Exception
            Return raw
        End Try
    End Function

    ''' <summary>The JSON object in form field q: the whole rest of the body after "q=" first (so
    ''' '&amp;' inside the JSON is harmless), then the split field, raw then url-decoded.</summary>
    Function ParseQ(body As String) As JObject
        Dim candidates As New List(Of String)
        If body.StartsWith("q=", StringComparison.OrdinalIgnoreCase) Then candidates.Add(body.Substring(2))
        Dim fields = ParseForm(body)
        If fields.ContainsKey("q") Then
            candidates.Add(fields("q"))
            candidates.Add(Lenient(fields("q")))
        End If
        For Each c In candidates
            Dim jo = OrderStore.TryParseObject(c)
            If jo IsNot Nothing Then Return jo
        Next
        Return Nothing
    End Function

End Module
