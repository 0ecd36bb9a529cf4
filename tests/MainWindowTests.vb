''' <summary>The main window's start, settings tab and closing, against the SQL Server stand-in.</summary>
<TestFixture>
Public Class MainWindowTests

    ''' <summary>Opens a new main window the way the program does; Load runs on Show.</summary>
    Public Shared Function OpenMain() As Global.SyncOrders.SyncOrders
        ' Show raises Load, and DoEvents drains the queued messages so the controls that Load
        ' fills are ready before the caller reads them; the caller owns the returned form and must
        ' dispose or close it.
        Dim form As New Global.SyncOrders.SyncOrders()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Test>
    Public Sub StartConnectsListsStaffAndSourcesAndArmsTheTimer()
        ' Changed before the window opens, so whatever Load reads from it is already 0; the timer
        ' is then expected armed at 30 minutes, 30*60*1000 = 1,800,000 ms, matching the 30 in
        ' NumericUpDown2.
        Global.SyncOrders.My.MySettings.Default.DownloadOrders = 0
        Using main = OpenMain()
            Assert.AreEqual("本地数据连接成功。", main.TextBoxMsg.Text)
            ' Two staff and two sources come from the seeded database; other tests that add rows
            ' remove them again so these counts hold.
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
            ' A third Config row added after Load shows whether 刷新 rereads the table; the Finally
            ' deletes it so later tests that count two Config rows still pass.
            SQL_quiry1("INSERT INTO Config (EmployeeID, UserID) VALUES (3, N'临时')")
            Try
                ' PerformClick only clicks a button that can be selected, so the tab holding the
                ' button is brought forward first.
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
            ' Setting SelectedValue raises the source list's change event, which refills the
            ' status drop-down: seven entries for source 1, four for source 2.
            main.ListBoxImpType.SelectedValue = 1
            Assert.AreEqual(7, main.DropDownList包裹状态.Items.Count)
            main.DropDownList包裹状态.SelectedValue = "WAIT_UPLOAD"
            Assert.AreEqual("等待上传物流商系统", main.DropDownList包裹状态.Text)
            main.ListBoxImpType.SelectedValue = 2
            Assert.AreEqual(4, main.DropDownList包裹状态.Items.Count)
        End Using
    End Sub

    ''' <summary>保存, then a restart: each a run of its own (StandIns.RunAgain) under the program's own config.</summary>
    <Test>
    Public Sub SaveKeepsUserSourceAndIntervalAcrossARestartAndRearmsTheTimer()
        ' Each step runs in a separate process so that what 保存 stores is read back from the config
        ' file on a real restart: employee 2 and 7*60*1000 = 420,000 ms, then the message, the
        ' connection string and the 2, 2, 7 chosen before.
        Assert.AreEqual("2|" & 7 * 60 * 1000, StandIns.RunAgain(GetType(MainWindowTests), "SaveInARunOfItsOwn"))
        Assert.AreEqual("本地数据连接成功。|" & StandIns.ConnectionString & "|2|2|7", StandIns.RunAgain(GetType(MainWindowTests), "StartInARunOfItsOwn"))
    End Sub

    ''' <summary>Presses 保存 and prints the staff that orders are then made by and the timer's interval.</summary>
    Public Shared Sub SaveInARunOfItsOwn()
        ' Set here because this process starts from StandIns.Main, which opens ConPublic but does
        ' not touch the program's settings.
        Global.SyncOrders.My.MySettings.Default.ConnectionString = StandIns.ConnectionString
        Using main = OpenMain()
            main.TabControl1.SelectedTab = main.TabPage2
            main.ComboBoxSyncOrderUser.SelectedValue = 2
            main.ListBoxImpType.SelectedValue = 2
            main.NumericUpDown2.Value = 7
            ' EmployeID is printed with the interval to show both the chosen staff and the rearmed
            ' timer after saving.
            main.Button1.PerformClick()
            Console.WriteLine(EmployeID & "|" & main.TimerRepeatDownloadOrders.Interval)
        End Using
    End Sub

    ''' <summary>Prints the message, the connection string, staff, source and interval that the window starts with.</summary>
    Public Shared Sub StartInARunOfItsOwn()
        Using main = OpenMain()
            main.TabControl1.SelectedTab = main.TabPage2
            Console.WriteLine(String.Join("|", main.TextBoxMsg.Text, Global.SyncOrders.My.MySettings.Default.ConnectionString,
                                          main.ComboBoxSyncOrderUser.SelectedValue, main.ListBoxImpType.SelectedValue, main.NumericUpDown2.Value))
        End Using
    End Sub

    <Test>
    Public Sub ClosingAsksForTheExitCode()
        Dim main = OpenMain()
        ' The first close is answered with 1234, which is expected to be refused so the window
        ' stays open and visible; only 0000 lets it close and dispose.
        StandIns.WithModal(Of Form)(Sub() main.Close(), Sub(box) AnswerInputBox(box, "1234"))
        Assert.IsFalse(main.IsDisposed)
        Assert.IsTrue(main.Visible)
        StandIns.WithModal(Of Form)(Sub() main.Close(), Sub(box) AnswerInputBox(box, "0000"))
        Assert.IsTrue(main.IsDisposed)
    End Sub

    <Test>
    Public Sub OpenFolderHandsTheProgramFolderToTheDesktopsOpener()
        Using main = OpenMain(), upload As New FormUploadProducts()
            ' The main window's menu item and the upload form's toolstrip button are each expected
            ' to hand AppPath to xdg-open, recorded in call order.
            CollectionAssert.AreEqual({main.AppPath, main.AppPath}, StandIns.Opened(2, Sub()
                                                                                       main.打开目录ToolStripMenuItem.PerformClick()
                                                                                       upload.ToolStrip打开目录.PerformButtonClick()
                                                                                   End Sub))
        End Using
    End Sub

    ''' <summary>
    ''' Puts the code into the input box's first TextBox and presses its AcceptButton; First throws
    ''' if the box holds no TextBox.
    ''' </summary>
    Public Shared Sub AnswerInputBox(box As Form, code As String)
        box.Controls.OfType(Of TextBox).First().Text = code
        box.AcceptButton.PerformClick()
    End Sub

End Class
