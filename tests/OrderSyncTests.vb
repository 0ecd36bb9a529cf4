Imports Newtonsoft.Json.Linq

''' <summary>检查, 导入单据, 改状态 and the download timer against the order API stand-in.</summary>
<TestFixture>
Public Class OrderSyncTests
    ''' <summary>
    ''' A new window is opened before each test and disposed after it, so no test sees another's
    ''' selections.
    ''' </summary>
    Private main As Global.SyncOrders.SyncOrders

    <SetUp>
    Public Sub OpenWithFreshOrders()
        ' orders.json is overwritten with the original copy before each test because the order API
        ' reads and writes this file; without it, a status change such as TT10001 becoming A would
        ' carry into the next test.
        File.Copy(Path.Combine(StandIns.Root, "stubs", "OrderApi", "orders.json"), StandIns.OrdersFile, True)
        main = MainWindowTests.OpenMain()
    End Sub

    <TearDown>
    Public Sub CloseMain()
        main.Dispose()
    End Sub

    ''' <summary>
    ''' Picks a source and a status, then presses 检查; the tests read the result from GridView1 and
    ''' tbOrderBatchTongtool.
    ''' </summary>
    Private Sub Check(source As Integer, status As String)
        main.ListBoxImpType.SelectedValue = source
        main.DropDownList包裹状态.SelectedValue = status
        main.ButtonCheckNew.PerformClick()
    End Sub

    ''' <summary>
    ''' Reads what the order API now holds for one packet or order straight from orders.json; First
    ''' throws if no entry's key equals id.
    ''' </summary>
    Private Shared Function Stored(section As String, list As String, key As String, id As String) As JObject
        Dim data = JObject.Parse(File.ReadAllText(StandIns.OrdersFile))
        Return DirectCast(data(section)(list), JArray).Cast(Of JObject).First(Function(p) p(key).ToString() = id)
    End Function

    Private Shared Function OrderOf(externalId As String) As String
        ' Finds the net order made from an external ID through the ExUKEY kept in fjson; when no
        ' row matches, SQL_quiry1 gives an empty string, which the YunApp import test relies on.
        Return SQL_quiry1("SELECT OrderID FROM Orders WHERE JSON_VALUE(fjson, '$.ExUKEY') = N'" & externalId & "'")
    End Function

    <Test>
    Public Sub CheckListsThePacketsOfTheChosenStatus()
        Check(1, "WAIT_UPLOAD")
        ' When AllowUserToAddRows is on the grid shows one extra new row, so it is left out of the
        ' count.
        Assert.AreEqual(2, main.GridView1.Rows.Count - If(main.GridView1.AllowUserToAddRows, 1, 0))
        Dim row = tbOrderBatchTongtool.Rows(0)
        ' Columns 0, 1, 3, 13 and 12 of the first row: the action, packet ID, status, the items as
        ' quantity x code joined by commas, and the phone.
        Assert.AreEqual({"导入", "TT10001", "WAIT_UPLOAD", "2xA1,1xB2", "13800138000"}, {row(0), row(1), row(3), row(13), row(12)})
        CollectionAssert.Contains(main.ListBoxLog.Items, "ttPacketId  :   TT10001")
        Assert.IsTrue(main.Button生成单据.Enabled)
    End Sub

    <Test>
    Public Sub CheckListsTheOrdersOfAYunAppSource()
        ' An empty status lists every order of the source, three here against two that wait for
        ' delivery; a variant in braces stays attached to its code, as in A1{Red}.
        Check(2, "待发货")
        Assert.AreEqual(2, tbOrderBatchTongtool.Rows.Count)
        Assert.AreEqual("2xA1{Red},12xB2", tbOrderBatchTongtool.Rows(0)(13))
        Check(2, "")
        Assert.AreEqual(3, tbOrderBatchTongtool.Rows.Count)
    End Sub

    <Test>
    Public Sub CheckWithoutAValidSourceAsksForOne()
        ' A source with no type is inserted, then picked after 刷新 reloads the list; 检查 must refuse
        ' it, and the Finally removes the row for later tests.
        SQL_quiry1("INSERT INTO SyncOrders (ID, CompanyName) VALUES (9, N'无类型')")
        Try
            main.TabControl1.SelectedTab = main.TabPage2
            main.ButtonRefresh.PerformClick()
            main.ListBoxImpType.SelectedValue = 9
            main.TabControl1.SelectedTab = main.TabPage1
            main.ButtonCheckNew.PerformClick()
            Assert.AreEqual("请选择有效的同步源！", main.MessageOrder1.Text)
        Finally
            SQL_quiry1("DELETE FROM SyncOrders WHERE ID = 9")
        End Try
    End Sub

    <Test>
    Public Sub ImportTurnsWaitUploadPacketsIntoNetOrders()
        Check(1, "WAIT_UPLOAD")
        main.Button生成单据.PerformClick()
        Assert.AreEqual("完成！成功导入单据：2", main.MessageOrder1.Text)

        Dim id = OrderOf("TT10001")
        Assert.AreEqual("服务中", SQL_quiry1("SELECT Status FROM Orders WHERE OrderID=" & id))
        StringAssert.StartsWith("新网络订单[批次]", SQL_quiry1("SELECT Remark FROM Orders WHERE OrderID=" & id))
        Dim fjson = JObject.Parse(SQL_quiry1("SELECT fjson FROM Orders WHERE OrderID=" & id))
        ' The fjson keys are compared in this exact order, so adding or reordering keys in the
        ' import breaks this assert.
        Assert.AreEqual({"UKEY", "STEP", "ExUKEY", "ttPacketStatus", "SupplierID", "cPhone", "cName", "cAdress", "cAdress2", "cPostcode", "cCity", "cCountry", "token", "Remark", "row"},
                        fjson.Properties().Select(Function(p) p.Name).ToArray())
        Assert.AreEqual("WAIT_UPLOAD", fjson("ttPacketStatus").ToString())
        Assert.AreEqual("tt-demo-token-7f3a91", fjson("token").ToString())
        Assert.AreEqual("【散】演示商品 A1", SQL_quiry1("SELECT ProductName FROM [Order Details] WHERE Quantity=2 AND OrderID=" & id))
        Assert.AreEqual("【散】演示商品 B2", SQL_quiry1("SELECT ProductName FROM [Order Details] WHERE Quantity=1 AND OrderID=" & id))
        ' The customer is matched by phone; TT10002's phone matches no one, so it keeps customer 1
        ' below.
        Assert.AreEqual(SQL_quiry1("SELECT CustomerID FROM Customers WHERE Phone=N'13800138000'"), SQL_quiry1("SELECT CustomerID FROM Orders WHERE OrderID=" & id))
        Assert.AreEqual("2", SQL_quiry1("SELECT count(*) FROM Sys_log_All WHERE OrderID=" & id))

        ' TT10002's phone belongs to no customer: the order keeps its fjson and the default customer.
        Assert.AreEqual("1", SQL_quiry1("SELECT CustomerID FROM Orders WHERE OrderID=" & OrderOf("TT10002")))
        ' After import the order API records TT10001 as A, while TT10003, which was WAIT_PICKING
        ' and not imported, keeps its status.
        Assert.AreEqual("A", Stored("usertype0", "packets", "ttPacketId", "TT10001")("ttPacketStatus").ToString())
        Assert.AreEqual("WAIT_PICKING", Stored("usertype0", "packets", "ttPacketId", "TT10003")("ttPacketStatus").ToString())

        ' A second check finds nothing, because the imported packets no longer have WAIT_UPLOAD.
        Check(1, "WAIT_UPLOAD")
        Assert.AreEqual(0, tbOrderBatchTongtool.Rows.Count)
    End Sub

    <Test>
    Public Sub ImportTurnsYunAppOrdersWaitingForDeliveryIntoNetOrders()
        ' With the empty status all three orders are listed, yet only two are imported: YA20261130
        ' keeps its status and gets no net order.
        Check(2, "")
        main.Button生成单据.PerformClick()
        Assert.AreEqual("完成！成功导入单据：2", main.MessageOrder1.Text)
        Dim id = OrderOf("YA20261201")
        Assert.AreEqual("{Red}演示商品 A1", SQL_quiry1("SELECT ProductName FROM [Order Details] WHERE OrderID=" & id & " AND BarCode=N'A1'"))
        Assert.AreEqual("演示商品 B2", SQL_quiry1("SELECT ProductName FROM [Order Details] WHERE OrderID=" & id & " AND Quantity=12"))
        Assert.AreEqual("待收货", Stored("usertype1", "orders", "orderId", "YA20261201")("status").ToString())
        Assert.AreEqual("已完成", Stored("usertype1", "orders", "orderId", "YA20261130")("status").ToString())
        Assert.AreEqual("", OrderOf("YA20261130"))
    End Sub

    <Test>
    Public Sub ModifyStatusWritesBackWaitingForReceiptAndChecksAgain()
        Check(2, "待发货")
        ' The current cell picks which order 改状态 writes back as 待收货; the list is then checked
        ' again and shows the one order left.
        main.GridView1.CurrentCell = main.GridView1.Rows(0).Cells(1)
        main.ButtonModStatus.PerformClick()
        Assert.AreEqual("待收货", Stored("usertype1", "orders", "orderId", "YA20261201")("status").ToString())
        Assert.AreEqual(1, tbOrderBatchTongtool.Rows.Count)
    End Sub

    <Test>
    Public Sub DownloadTimerChecksAndImportsByItself()
        main.ListBoxImpType.SelectedValue = 1
        main.DropDownList包裹状态.SelectedValue = "WAIT_UPLOAD"
        ' The timer's protected OnTick is invoked by reflection so a tick runs at once on the test
        ' thread; an exception inside it comes out wrapped in TargetInvocationException.
        Dim tick As Action = Sub() GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main.TimerRepeatDownloadOrders, {EventArgs.Empty})
        tick()
        Assert.AreEqual("完成！成功导入单据：2", main.MessageOrder1.Text)
        StringAssert.EndsWith(" 已下载订单2。", main.TextBoxMsg.Text)
        ' The status label is expected to equal the count of orders with status 服务中 and a remark
        ' starting 新网络订单.
        Assert.AreEqual(SQL_quiry1("SELECT count(*) FROM Orders WHERE Status=N'服务中' AND Remark LIKE N'新网络订单%'"), main.ToolStripStatusLabelNewOrder.Text)
        Assert.IsTrue(main.TimerRepeatDownloadOrders.Enabled)

        ' An order API that can't be reached fails the tick, and the timer stays armed.
        SQL_quiry1("UPDATE SyncOrders SET API_URL = N'http://127.0.0.1:9' WHERE ID = 2")
        Try
            ' Source 2 now points at an address the test expects to be unreachable, so the tick
            ' throws, yet the timer must stay enabled; the Finally restores the URL for later
            ' tests.
            main.ListBoxImpType.SelectedValue = 2
            Assert.Throws(Of Reflection.TargetInvocationException)(Sub() tick())
            Assert.IsTrue(main.TimerRepeatDownloadOrders.Enabled)
        Finally
            SQL_quiry1("UPDATE SyncOrders SET API_URL = N'http://127.0.0.1:18080' WHERE ID = 2")
        End Try
    End Sub

    <Test>
    Public Sub WritebackPackageStatusReportsDeliveredWithFreightWeightAndCurrency()
        Check(1, "WAIT_PICKING")
        ' The expected answer keeps its trailing spaces; the weight 0.25 is stored as 250, that is
        ' 0.25 x 1000, and an unknown packet answers with text starting Failure.
        Assert.AreEqual("Success   ", ClassTongtu.ttwritebackPackageStatus("TT10003", 4.5, 0.25, "CNY"))
        Dim packet = Stored("usertype0", "packets", "ttPacketId", "TT10003")
        Assert.AreEqual({"delivered", "4.5", "250", "CNY"}, {packet("packetStatus").ToString(), packet("freight").ToString(), packet("weight").ToString(), packet("currency").ToString()})
        StringAssert.StartsWith("Failure", ClassTongtu.ttwritebackPackageStatus("TT99999"))
    End Sub

End Class
