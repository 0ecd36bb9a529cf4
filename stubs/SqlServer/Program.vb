' Stand-in for Microsoft SQL Server, used for development and tests only: command line entry point.
' Usage: SqlServerStub.exe [--port N] [--data FILE] [--user NAME] [--password TEXT] [--sql FILE]...
Module Program
    Sub Main(args As String())
        Dim port = 1433, dataFile = "SqlServerStub.db", user = "sa"
        Dim password As String = Nothing  ' Nothing = any password is accepted
        Dim scripts As New List(Of String)
        Dim i = 0
        While i < args.Length
            Dim name = args(i).ToLowerInvariant()
            If i + 1 >= args.Length Then Usage("missing value for " & args(i))
            Dim value = args(i + 1)
            Select Case name
                Case "--port" : port = Integer.Parse(value)
                Case "--data" : dataFile = value
                Case "--user" : user = value
                Case "--password" : password = value
                Case "--sql" : scripts.Add(File.ReadAllText(value))
                Case Else : Usage("unknown option " & args(i))
            End Select
            i += 2
        End While
        Dim server As New TdsServer(New SqlEngine(dataFile, scripts), user, password)
        ' Only loopback connections are accepted, so unlike SQL Server, which can listen on every
        ' network address, this stub cannot be reached from another machine.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SqlServerStub listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() server.Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub Usage(problem As String)
        Console.Error.WriteLine("SqlServerStub: " & problem)
        Console.Error.WriteLine("usage: SqlServerStub.exe [--port N] [--data FILE] [--user NAME] [--password TEXT] [--sql FILE]...")
        Environment.Exit(2)
    End Sub
End Module
