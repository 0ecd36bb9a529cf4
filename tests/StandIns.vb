''' <summary>
''' Starts the SQL Server and order API stand-ins from stubs/ on fresh copies of their data for the
''' whole run, and points the program's settings at them.
''' </summary>
<SetUpFixture>
Public Class StandIns
    Public Const ConnectionString As String = "127.0.0.1,ds_shop,1433,v14,null,sa"
    Public Shared Root As String
    Public Shared OrdersFile As String
    Private Shared ReadOnly Processes As New List(Of Diagnostics.Process)

    <OneTimeSetUp>
    Public Sub StartStandIns()
        Root = TestContext.CurrentContext.TestDirectory
        Do Until File.Exists(Path.Combine(Root, "src", "SyncOrders.vbproj"))
            Root = Path.GetDirectoryName(Root)
        Loop
        Dim work As String = Path.Combine(Path.GetTempPath(), "syncorders-tests-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(work)
        OrdersFile = Path.Combine(work, "orders.json")
        File.Copy(Path.Combine(Root, "stubs", "OrderApi", "orders.json"), OrdersFile)
        Start("stubs/SqlServer/bin/Release/SqlServerStub.exe", String.Format("--port 1433 --data ""{0}"" --user sa --password ""{1}"" --sql ""{2}"" --sql ""{3}""",
              Path.Combine(work, "ds_shop.db"), PW2014, Path.Combine(Root, "src", "Database", "ds_shop.sql"), Path.Combine(Root, "stubs", "OrderApi", "shop-demo.sql")))
        Start("stubs/OrderApi/bin/Release/OrderApiStub.exe", String.Format("--port 18080 --data ""{0}""", OrdersFile))
        Directory.SetCurrentDirectory(work)
        Global.SyncOrders.My.MySettings.Default.Reset()
        Global.SyncOrders.My.MySettings.Default.ConnectionString = ConnectionString
        ConPublic = New SqlClient.SqlConnection(exp_sql_ConnectionString(False, ConnectionString))
    End Sub

    Private Shared Sub Start(exe As String, args As String)
        Dim p As New Diagnostics.Process()
        p.StartInfo = New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(Root, exe) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        p.Start()
        Processes.Add(p)
        Dim line As String = p.StandardOutput.ReadLine()
        If line Is Nothing OrElse line.IndexOf("listening") < 0 Then Throw New Exception(exe & " did not start: " & line)
    End Sub

    <OneTimeTearDown>
    Public Sub StopStandIns()
        For Each p As Diagnostics.Process In Processes
            If Not p.HasExited Then p.Kill()
        Next
    End Sub

    ''' <summary>
    ''' Runs action, answering the first modal window of type T that it opens with answer (a
    ''' message box when T is Form and no other window is expected).
    ''' </summary>
    Public Shared Sub WithModal(Of T As Form)(action As Action, answer As Action(Of T))
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim found = Application.OpenForms.Cast(Of Form).OfType(Of T).FirstOrDefault(Function(f) Not before.Contains(f) AndAlso f.Visible)
                                   If found IsNot Nothing Then
                                       timer.Stop()
                                       answer(found)
                                   End If
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>The text of a message box opened by MsgBox or MessageBox.Show.</summary>
    Public Shared Function MessageText(box As Form) As String
        Return box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
    End Function

    ''' <summary>
    ''' Runs the test class's Shared Sub job in a process of its own, as the program runs: under the
    ''' program's own app.config (SyncOrders.Tests.exe.config; Mono's settings provider reads the
    ''' config beside the entry assembly), and outside NUnit's agent, whose legacy policy keeps an
    ''' exception in a finalizer from ending the process. Returns what the job printed.
    ''' </summary>
    Public Shared Function RunAgain(testClass As Type, job As String) As String
        Dim p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", String.Format("""{0}"" {1} {2}", testClass.Assembly.Location, testClass.FullName, job)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        Return output
    End Function

    Public Shared Sub Main(args As String())
        ConPublic = New SqlClient.SqlConnection(exp_sql_ConnectionString(False, ConnectionString))
        Type.GetType(args(0)).GetMethod(args(1)).Invoke(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs action with a recording xdg-open first in PATH and returns what the desktop's opener
    ''' was handed, once it has been called count times (or after five seconds).
    ''' </summary>
    Public Shared Function Opened(count As Integer, action As Action) As String()
        Dim bin As String = Path.Combine(Path.GetTempPath(), "syncorders-opener-" & Guid.NewGuid.ToString("N"))
        Dim log As String = Path.Combine(bin, "opened.txt")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & log & """" & vbLf)
        Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """") With {.UseShellExecute = False}).WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & searchPath)
        Try
            action()
            Dim waited As Integer = 0
            Do Until (File.Exists(log) AndAlso File.ReadAllLines(log).Length = count) OrElse waited > 50
                Threading.Thread.Sleep(100)
                waited += 1
            Loop
            Return If(File.Exists(log), File.ReadAllLines(log), {})
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
    End Function
End Class
