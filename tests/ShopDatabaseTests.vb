Imports Newtonsoft.Json.Linq

''' <summary>ModuleMain's database rules and 查看订单, against the SQL Server stand-in.</summary>
<TestFixture>
Public Class ShopDatabaseTests

    ''' <summary>
    ''' Inserts an Orders row for customer 1 and employee 1 and returns the new OrderID as text from
    ''' scope_identity(); each value goes straight inside an N'...' literal, so a single quote in it
    ''' would end the literal.
    ''' </summary>
    Private Shared Function NewRow(status As String, remark As String, fjson As String) As String
        Return SQL_quiry1("INSERT INTO Orders (CustomerID, EmployeeID, Status, Remark, fjson) VALUES (1, 1, N'" & status & "', N'" & remark & "', N'" & fjson & "') select scope_identity()")
    End Function

    <Test>
    Public Sub ConnectionStringFillsDefaultsAndRetriesWithPw2014()
        ' From the short form, an empty catalog becomes ds_shop, a missing sixth field becomes
        ' user sa, the password is PW2014 and a 15-second timeout is added.
        Dim expected = "Data Source=127.0.0.1\,1433;Initial Catalog=ds_shop;Persist Security Info=True;User ID=sa;Password=" & PW2014 & ";Connect Timeout=15"
        Assert.AreEqual(expected, exp_sql_ConnectionString(False, "127.0.0.1,,1433,v14,null"))
        ' A token of three or more characters is shifted back by 5; a wrong result is retried with PW2014.
        Assert.AreEqual(expected, exp_sql_ConnectionString(False, "127.0.0.1,ds_shop,1433,xyzzy,null,sa"))
        ' An unknown user gives text starting with 连接错误, or ERROR when main is passed as the extra
        ' argument.
        StringAssert.StartsWith(" 连接错误 ", exp_sql_ConnectionString(False, "127.0.0.1,ds_shop,1433,v14,null,nobody"))
        Assert.AreEqual("ERROR", exp_sql_ConnectionString(False, "127.0.0.1,ds_shop,1433,v14,null,nobody", "main"))
    End Sub

    <Test>
    Public Sub SqlQuiry1AnswersEmptyFalseOrTheValue()
        ' SQL_quiry1 answers false for an empty query or a failed connection, an empty string for
        ' NULL or a failing statement, and otherwise the first value as text.
        Assert.AreEqual("false", SQL_quiry1(""))
        Assert.AreEqual("", SQL_quiry1("SELECT NULL"))
        Assert.AreEqual("", SQL_quiry1("SELECT Nothing FROM NoSuchTable"))
        Assert.AreEqual("2", SQL_quiry1("SELECT count(*) FROM Config"))
        ' ConPublic is swapped for a connection to port 1 with a one-second timeout, expected to
        ' fail, and restored in the Finally so later tests keep the working connection.
        Dim saved = ConPublic
        ConPublic = New SqlClient.SqlConnection("Data Source=127.0.0.1,1;User ID=sa;Password=x;Connect Timeout=1")
        Try
            Assert.AreEqual("false", SQL_quiry1("SELECT 1"))
        Finally
            ConPublic = saved
        End Try
    End Sub

    <Test>
    Public Sub FjsonaddReplacesDeletesAndRestartsOnBadJson()
        Dim id = NewRow("测试", "fjsonadd", "{""A"":""1"",""UKEY"":""x""}")
        Dim read = "SELECT fjson FROM Orders WHERE OrderID=" & id
        Dim write = " UPDATE Orders SET fjson = N'fjsonnew'  WHERE ([OrderID] = " & id & ")"
        ' fjsonadd reads the JSON with read, changes one key and writes the result through write,
        ' where fjsonnew marks the place of the new JSON; a quote in the value, as in y'1, is kept
        ' intact.
        fjsonadd("UKEY", "y'1", read, write)
        Assert.AreEqual("{""A"":""1"",""UKEY"":""y'1""}", SQL_quiry1(read))
        ' A Nothing value removes A, and the extra pair adds STEP after the keys already there.
        fjsonadd("A", Nothing, read, write, "STEP", "新单")
        Assert.AreEqual("{""UKEY"":""y'1"",""STEP"":""新单""}", SQL_quiry1(read))
        ' Invalid JSON in the column is dropped, leaving an object with only the new key.
        SQL_quiry1("UPDATE Orders SET fjson = N'oops' WHERE OrderID=" & id)
        fjsonadd("UKEY", "z", read, write)
        Assert.AreEqual("{""UKEY"":""z""}", SQL_quiry1(read))
    End Sub

    <Test>
    Public Sub NewOrderInsertsALockedOrderWithReferenceAndLog()
        Dim settings = Global.SyncOrders.My.MySettings.Default
        ' Turned on only around NewOrder and reset in the Finally, so other tests run with it off.
        settings.OrderCheckStockInDefaultAlmacen = True
        Try
            Dim id As Integer = NewOrder("新网络订单 单元")
            Assert.Greater(id, 0)
            Assert.AreEqual("锁定中" & My.Computer.Name, SQL_quiry1("SELECT Status FROM Orders WHERE OrderID=" & id))
            Assert.AreEqual("新网络订单 单元", SQL_quiry1("SELECT Remark FROM Orders WHERE OrderID=" & id))
            Dim fjson = JObject.Parse(SQL_quiry1("SELECT fjson FROM Orders WHERE OrderID=" & id))
            ' The reference is eight digits, a dot, six digits, a dot, three digits and a
            ' one-letter suffix: S for this order, C for the direct 新参考号 call below.
            StringAssert.IsMatch("^\d{8}\.\d{6}\.\d{3}S$", fjson("UKEY").ToString())
            StringAssert.StartsWith("新单", fjson("STEP").ToString())
            StringAssert.EndsWith("{生成网络订单号}", SQL_quiry1("SELECT Employye FROM Sys_log_All WHERE OrderID=" & id))
        Finally
            settings.OrderCheckStockInDefaultAlmacen = False
        End Try
        StringAssert.IsMatch("^\d{8}\.\d{6}\.\d{3}C$", 新参考号("C"))
    End Sub

    <Test>
    Public Sub SetLogSaleIsSkippedWithMainNoDateTime()
        Dim settings = Global.SyncOrders.My.MySettings.Default
        ' The text is stored without its apostrophe; with MainNoDateTime on, the call answers
        ' false and writes nothing, so the count stays at one.
        Assert.AreEqual("ok", Set_log_sale("-7", "it's logged", 1.5))
        Assert.AreEqual("its logged", SQL_quiry1("SELECT Employye FROM Sys_log_All WHERE OrderID=-7"))
        settings.MainNoDateTime = True
        Try
            Assert.AreEqual("false", Set_log_sale("-7", "skipped", 0))
        Finally
            settings.MainNoDateTime = False
        End Try
        Assert.AreEqual("1", SQL_quiry1("SELECT count(*) FROM Sys_log_All WHERE OrderID=-7"))
    End Sub

    <Test>
    Public Sub SaveDetailsPrefixLooseAndPackedLinesAndSuffixVariants()
        Dim id As Integer = NewRow("测试", "details", "{}")
        Dim name = Function(qty As Integer) SQL_quiry1("SELECT ProductName FROM [Order Details] WHERE OrderID=" & id & " AND Quantity=" & qty)
        ' Each line has its own quantity so its name can be read back: 1 gets 【散】, 2 (via U-B2)
        ' gets 【包】, 3 and 4 no prefix, 5 the variant in front, and 6, an unknown code, no row at
        ' all.
        SaveDetailsII("B2", 1, 0, 0, id)
        SaveDetailsII("U-B2", 2, 1, 0, id)
        SaveDetailsII("B2", 3, 1, 1, id)
        SaveDetailsII("B2", 4, 0, 0, id, False, 0)
        SaveDetailsPosUnit("A1{Blue}", 5, 0, 0, id)
        SaveDetailsII("NOPE", 6, 0, 0, id)
        SaveDetailsII("B2", 24, 2, 2, id)
        Assert.AreEqual({"【散】演示商品 B2", "【包】演示商品 B2", "演示商品 B2", "演示商品 B2", "{Blue}演示商品 A1", ""}, {name(1), name(2), name(3), name(4), name(5), name(6)})
        ' The line of quantity 24 passes 2 as the fourth argument, and that value is expected in
        ' Bultos2nd.
        Assert.AreEqual("2", SQL_quiry1("SELECT Bultos2nd FROM [Order Details] WHERE OrderID=" & id & " AND Quantity=24"))
    End Sub

    <Test>
    Public Sub DbviewerListsNetOrdersAndShowsTheirDetails()
        ' Of these four rows only the first, with a UKEY, status 服务中 and a remark starting 新网络订单,
        ' is expected in the list; the others lack a UKEY, have status 已结账| or have another
        ' remark.
        Dim listed = NewRow("服务中", "新网络订单 查看", "{""UKEY"":""V1"",""STEP"":""VIP""}")
        Dim noKey = NewRow("服务中", "新网络订单 无键", "{""STEP"":""VIP""}")
        Dim closed = NewRow("已结账|", "新网络订单 结账", "{""UKEY"":""V2""}")
        Dim manual = NewRow("服务中", "网络订单 手工", "{""UKEY"":""V3""}")
        SaveDetailsII("C3", 7, 0, 0, CInt(listed))
        Using viewer As New FormDbviewer()
            viewer.Show()
            Application.DoEvents()
            Dim ids = Function() viewer.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("OrderID").Value.ToString()).ToList()
            CollectionAssert.Contains(ids(), listed)
            Assert.IsEmpty(ids().Intersect({noKey, closed, manual}))
            Dim row = viewer.DataGridView1.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("OrderID").Value.ToString() = listed)
            Assert.AreEqual("V1", row.Cells("参考号").Value)
            ' The Status column shows the fjson STEP, VIP here, and not the Orders status.
            Assert.AreEqual("VIP", row.Cells("Status").Value)
            viewer.DataGridView1.CurrentCell = row.Cells("OrderID")
            ' The protected OnCellContentClick is invoked by reflection to run the click handler
            ' that fills DataGridView2 with the order's lines.
            GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(viewer.DataGridView1, {New DataGridViewCellEventArgs(0, row.Index)})
            Assert.AreEqual("【散】Demo product C3", viewer.DataGridView2.Rows(0).Cells("ProductName").Value)
            ' Button2 switches the list so that the order with the 网络订单 remark shows and the 新网络订单
            ' one does not.
            viewer.Button2.PerformClick()
            CollectionAssert.Contains(ids(), manual)
            CollectionAssert.DoesNotContain(ids(), listed)
        End Using
    End Sub

End Class
