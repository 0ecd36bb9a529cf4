''' <summary>The main window's start, settings tab and closing, against the SQL Server stand-in.</summary>
<TestFixture>
Public Class MainWindowTests

    ''' <summary>Opens a new main window the way the program does; Load runs on Show.</summary>
    Public Shared Function OpenMain() As Global.SyncOrders.SyncOrders
        Dim form As New Global.SyncOrders.SyncOrders()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Test>
    Public Sub StartConnectsListsStaffAndSourcesAndArmsTheTimer()
        Global.SyncOrders.My.MySettings.Default.DownloadOrders = 0
        Using main = OpenMain()
            Assert.AreEqual("本地数据连接成功。", main.TextBoxMsg.Text)
            Assert.AreEqual(2, main.ComboBoxSyncOrderUser.Items.Count)
            Assert.AreEqual(2, main.ListBoxImpType.Items.Count)
            Assert.AreEqual("http://127.0.0.1:18080", main.API_URL.Text)
            Assert.IsTrue(main.TimerRepeatDownloadOrders.Enabled)
            Assert.AreEqual(30 * 60 * 1000, main.TimerRepeatDownloadOrders.Interval)
            Assert.AreEqual(30D, main.NumericUpDown2.Value)
            StringAssert.StartsWith("下次下载时间：", main.LabelAutoDownloadOrders.Text)
        End Using
    End Sub

    <Test>
    Public Sub RefreshReloadsStaffAndSources()
        Using main = OpenMain()
            SQL_quiry1("INSERT INTO Config (EmployeeID, UserID) VALUES (3, N'临时')")
            Try
                main.TabControl1.SelectedTab = main.TabPage2
                main.ButtonRefresh.PerformClick()
                Assert.AreEqual(3, main.ComboBoxSyncOrderUser.Items.Count)
            Finally
                SQL_quiry1("DELETE FROM Config WHERE EmployeeID = 3")
            End Try
        End Using
    End Sub

    <Test>
    Public Sub ChoosingASourceFillsItsOrderStatuses()
        Using main = OpenMain()
            main.ListBoxImpType.SelectedValue = 1
            Assert.AreEqual(7, main.DropDownList包裹状态.Items.Count)
            main.DropDownList包裹状态.SelectedValue = "WAIT_UPLOAD"
            Assert.AreEqual("等待上传物流商系统", main.DropDownList包裹状态.Text)
            main.ListBoxImpType.SelectedValue = 2
            Assert.AreEqual(4, main.DropDownList包裹状态.Items.Count)
        End Using
    End Sub

    <Test>
    Public Sub SaveKeepsUserSourceAndIntervalAndRearmsTheTimer()
        Dim settings = Global.SyncOrders.My.MySettings.Default
        Using main = OpenMain()
            main.TabControl1.SelectedTab = main.TabPage2
            main.ComboBoxSyncOrderUser.SelectedValue = 2
            main.ListBoxImpType.SelectedValue = 2
            main.NumericUpDown2.Value = 7
            main.Button1.PerformClick()
            Assert.AreEqual("2", settings.SyncOrderUser)
            Assert.AreEqual(2, settings.SyncOrderSource)
            Assert.AreEqual(7 * 60 * 1000, settings.DownloadOrders)
            Assert.AreEqual("2", EmployeID)
            Assert.AreEqual(7 * 60 * 1000, main.TimerRepeatDownloadOrders.Interval)
        End Using
    End Sub

    ''' <summary>
    ''' 保存 and a restart, each run as a process of SyncOrders.Tests.exe, whose config is the
    ''' program's own app.config: Mono's settings provider reads the config beside the entry assembly.
    ''' </summary>
    <Test>
    Public Sub SavedSettingsSurviveARestart()
        RunAgain("save")
        Assert.AreEqual("本地数据连接成功。|" & StandIns.ConnectionString & "|2|2|7", RunAgain("start"))
    End Sub

    Private Shared Function RunAgain(job As String) As String
        Dim p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & GetType(MainWindowTests).Assembly.Location & """ " & job) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        Return output
    End Function

    ''' <summary>The program's later runs for SavedSettingsSurviveARestart: "save" presses 保存, "start" prints what the window shows.</summary>
    Public Shared Sub Main(args As String())
        If args(0) = "save" Then Global.SyncOrders.My.MySettings.Default.ConnectionString = StandIns.ConnectionString
        Using main = OpenMain()
            main.TabControl1.SelectedTab = main.TabPage2
            If args(0) = "save" Then
                main.ComboBoxSyncOrderUser.SelectedValue = 2
                main.ListBoxImpType.SelectedValue = 2
                main.NumericUpDown2.Value = 7
                main.Button1.PerformClick()
            Else
                Console.WriteLine(String.Join("|", main.TextBoxMsg.Text, Global.SyncOrders.My.MySettings.Default.ConnectionString,
                                              main.ComboBoxSyncOrderUser.SelectedValue, main.ListBoxImpType.SelectedValue, main.NumericUpDown2.Value))
            End If
        End Using
    End Sub

    <Test>
    Public Sub ClosingAsksForTheExitCode()
        Dim main = OpenMain()
        StandIns.WithModal(Of Form)(Sub() main.Close(), Sub(box) AnswerInputBox(box, "1234"))
        Assert.IsFalse(main.IsDisposed)
        Assert.IsTrue(main.Visible)
        StandIns.WithModal(Of Form)(Sub() main.Close(), Sub(box) AnswerInputBox(box, "0000"))
        Assert.IsTrue(main.IsDisposed)
    End Sub

    <Test>
    Public Sub OpenFolderHandsTheProgramFolderToTheDesktopsOpener()
        Dim bin As String = Path.Combine(Path.GetTempPath(), "syncorders-opener-" & Guid.NewGuid.ToString("N"))
        Dim log As String = Path.Combine(bin, "opened.txt")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & log & """" & vbLf)
        Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """") With {.UseShellExecute = False}).WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & searchPath)
        Try
            Using main = OpenMain(), upload As New FormUploadProducts()
                main.打开目录ToolStripMenuItem.PerformClick()
                upload.ToolStrip打开目录.PerformButtonClick()
                Dim waited As Integer = 0
                Do Until (File.Exists(log) AndAlso File.ReadAllLines(log).Length = 2) OrElse waited > 50
                    Threading.Thread.Sleep(100)
                    waited += 1
                Loop
                CollectionAssert.AreEqual({main.AppPath, main.AppPath}, File.ReadAllLines(log))
            End Using
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
    End Sub

    Private Shared Sub AnswerInputBox(box As Form, code As String)
        box.Controls.OfType(Of TextBox).First().Text = code
        box.AcceptButton.PerformClick()
    End Sub

End Class
