''' <summary>上传商品 (FormUploadProducts) against products that the test puts into the shop database.</summary>
<TestFixture>
Public Class UploadProductsTests
    ''' <summary>
    ''' A new form for each test, shown in SetUp and disposed in TearDown.
    ''' </summary>
    Private form As FormUploadProducts

    <OneTimeSetUp>
    Public Sub AddProducts()
        ' Category 90 and the products M1, whose Remark holds the variants Red and Blue, and N1,
        ' with no Remark, are added once for the fixture and left in the database afterwards.
        SQL_quiry1("INSERT INTO Categories (CategoryID, CategoryName, CategoryName2) VALUES (90, N'测试类', N'Test')")
        SQL_quiry1("INSERT INTO Products (BarCode, UserCode, ProductName, UnitPrice, QuantityPerUnit, QuantityPerUnit2nd, Remark, CategoryID) VALUES (N'M1', N'M1', N'变体', 2.5, 6, 12, N'MU{Red#Blue}', 90)")
        SQL_quiry1("INSERT INTO Products (BarCode, UserCode, ProductName, UnitPrice, QuantityPerUnit, QuantityPerUnit2nd, Remark, CategoryID) VALUES (N'N1', N'N1', N'单品', 1, 1, 12, NULL, 90)")
    End Sub

    <SetUp>
    Public Sub OpenForm()
        ' SyncUserID is set to SHOP before each form opens, so the 商品标识 column reads SHOP-M1 and
        ' SHOP-N1.
        Global.SyncOrders.My.MySettings.Default.SyncUserID = "SHOP"
        form = New FormUploadProducts()
        form.Show()
        Application.DoEvents()
    End Sub

    <TearDown>
    Public Sub CloseForm()
        form.Dispose()
        ' AutoExp is reset because ticking CheckBox1 writes it straight into the settings.
        Global.SyncOrders.My.MySettings.Default.AutoExp = False
    End Sub

    ''' <summary>
    ''' Values of one column, skipping the new row; a cell without a value makes ToString throw.
    ''' </summary>
    Private Shared Function Column(grid As DataGridView, name As String) As List(Of String)
        Return grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(name).Value.ToString()).ToList()
    End Function

    <Test>
    Public Sub ListsAllMuAndNonMuProductsWithTheExportColumns()
        form.ButtonAll.PerformClick()
        ' The category column joins the English and Chinese names, giving Test,测试类 for category
        ' 90.
        Assert.AreEqual(21, form.DataGridView1.Columns.Count)
        Assert.AreEqual("商品标识", form.DataGridView1.Columns(0).HeaderText)
        CollectionAssert.IsSubsetOf({"SHOP-M1", "SHOP-N1"}, Column(form.DataGridView1, "商品标识"))
        Assert.AreEqual("Test,测试类", form.DataGridView1.Rows.Cast(Of DataGridViewRow).First(Function(r) "SHOP-M1".Equals(r.Cells(0).Value)).Cells("中文分类名称").Value)
        form.ButtonMu.PerformClick()
        CollectionAssert.Contains(Column(form.DataGridView1, "条形码"), "M1")
        CollectionAssert.DoesNotContain(Column(form.DataGridView1, "条形码"), "N1")
        ' The MU column holds the text inside Remark's braces, Red#Blue for M1.
        Assert.AreEqual("Red#Blue", form.DataGridView1.Rows.Cast(Of DataGridViewRow).First(Function(r) "M1".Equals(r.Cells("BarCode").Value)).Cells("MU").Value)
        form.ButtonNotMu.PerformClick()
        CollectionAssert.Contains(Column(form.DataGridView1, "条形码"), "N1")
        CollectionAssert.DoesNotContain(Column(form.DataGridView1, "条形码"), "M1")
    End Sub

    <Test>
    Public Sub ClickOnAnMuProductExpandsItsVariants()
        form.ButtonMu.PerformClick()
        Dim row = form.DataGridView1.Rows.Cast(Of DataGridViewRow).First(Function(r) "M1".Equals(r.Cells("BarCode").Value))
        form.DataGridView1.CurrentCell = row.Cells(0)
        ' Clicking an MU row expands it in DataGridView2: one line per variant in Remark order as
        ' code{variant}, then the plain code with colour -.
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.DataGridView1, {New DataGridViewCellEventArgs(0, row.Index)})
        CollectionAssert.AreEqual({"M1{Red}", "M1{Blue}", "M1"}, Column(form.DataGridView2, "条形码"))
        CollectionAssert.AreEqual({"Red", "Blue", "-"}, Column(form.DataGridView2, "颜色"))
    End Sub

    <Test>
    Public Sub ExpandAllAndFullAutoShowTheVariants()
        form.ButtonMuAllExt.PerformClick()
        Dim codes = Column(form.DataGridView2, "条形码")
        CollectionAssert.IsSubsetOf({"M1{Red}", "M1{Blue}", "M1"}, codes)
        CollectionAssert.DoesNotContain(codes, "N1")
        ' ButtonAuto places non-MU products ahead of the expanded variants, so N1 comes before
        ' M1{Red}.
        form.ButtonAuto.PerformClick()
        codes = Column(form.DataGridView2, "条形码")
        Assert.Less(codes.IndexOf("N1"), codes.IndexOf("M1{Red}"))
    End Sub

    <Test>
    Public Sub Excel2003WritesTheGridAsTabSeparatedUnicodeText()
        form.ButtonNotMu.PerformClick()
        ' The exports already in the working folder are noted so the new file is found by
        ' difference; Single throws unless exactly one new file appears.
        Dim before = Directory.GetFiles(".", "ds_*.xls")
        StandIns.WithModal(Of Form)(Sub() form.ButtonExcel2003.PerformClick(), Sub(box) box.Close())
        Dim file = Directory.GetFiles(".", "ds_*.xls").Except(before).Single()
        ' The export is read as UTF-16 text and split on both CRLF and LF.
        Dim lines = IO.File.ReadAllText(file, Text.Encoding.Unicode).Split({vbCrLf, vbLf}, StringSplitOptions.None)
        StringAssert.StartsWith("商品标识" & vbTab & "中文分类名称" & vbTab, lines(0))
        ' Text cells begin with an apostrophe while numbers do not, so 配置 is '- and 原价 is 1.
        Dim n1 = lines.Single(Function(l) l.StartsWith("'SHOP-N1" & vbTab & "'Test,测试类" & vbTab))
        StringAssert.Contains(vbTab & "'-" & vbTab & "1" & vbTab, n1) ' text 配置, then the number 原价
    End Sub

    <Test>
    Public Sub Excel2007NeedsTheWindowsAceProvider()
        ' EXCEL 2007 runs in its own process so the finalizers that follow it cannot end the NUnit
        ' run; without the ACE provider its reported title starts with Err0:.
        StringAssert.StartsWith("Err0:", StandIns.RunAgain(GetType(UploadProductsTests), "Excel2007InARunOfItsOwn"))
        Dim shown As String = Nothing
        ' Ticking 自动 sets AutoExp at once; ButtonAuto then tries the export, and the message box
        ' must read 有错误.
        form.CheckBox1.Checked = True
        Assert.IsTrue(Global.SyncOrders.My.MySettings.Default.AutoExp)
        StandIns.WithModal(Of Form)(Sub() form.ButtonAuto.PerformClick(),
                                    Sub(box)
                                        shown = StandIns.MessageText(box)
                                        box.Close()
                                    End Sub)
        Assert.AreEqual("有错误", shown)
    End Sub

    ''' <summary>EXCEL 2007, then the finalizers, which must not end the run; prints the title it reports.</summary>
    Public Shared Sub Excel2007InARunOfItsOwn()
        Using form As New FormUploadProducts()
            form.Show()
            form.ButtonAll.PerformClick()
            StandIns.WithModal(Of Form)(Sub() form.ButtonExcel2007.PerformClick(), Sub(box) box.Close())
            ' Forcing collection and waiting for finalizers makes any exception they raise happen
            ' in this process before the title is printed.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Console.WriteLine(form.Text)
        End Using
    End Sub

    <Test>
    Public Sub PatchLinkHandsItsUrlToTheDesktopsOpener()
        ' The LinkLabel's protected OnLinkClicked is invoked with its first link; the URL must
        ' reach xdg-open while the form stays open.
        Dim click = GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        CollectionAssert.AreEqual({"http://download.example/res/download/Excel2007_Pack.rar"},
                                  StandIns.Opened(1, Sub() click.Invoke(form.LinkLabel1, {New LinkLabelLinkClickedEventArgs(form.LinkLabel1.Links(0))})))
        Assert.IsTrue(form.Visible)
    End Sub

    <Test>
    Public Sub ShopMarkBoxKeepsSyncUserIdForTheNextWindow()
        ' Typing in the box writes SyncUserID at once, so a second form built afterwards uses
        ' SHOP2 as the mark prefix.
        form.TextBoxUserID.Text = "SHOP2"
        Assert.AreEqual("SHOP2", Global.SyncOrders.My.MySettings.Default.SyncUserID)
        Using again As New FormUploadProducts()
            again.Show()
            again.ButtonNotMu.PerformClick()
            CollectionAssert.Contains(Column(again.DataGridView1, "商品标识"), "SHOP2-N1")
        End Using
    End Sub

    ''' <summary>The program's own start and end (My.Application), then a start of its own: each a run of its own (StandIns.RunAgain).</summary>
    <Test>
    Public Sub ShopMarkAndAutoAreSavedWhenTheProgramEnds()
        ' The first run prints a new mark it typed before the program ended; the second, a fresh
        ' process, must open with that mark and 自动 ticked, showing both were saved at the end.
        Dim typed As String = StandIns.RunAgain(GetType(UploadProductsTests), "TypeBoxesAndEndInARunOfItsOwn")
        StringAssert.StartsWith("SHOP-", typed)
        Assert.AreEqual(typed & "|True", StandIns.RunAgain(GetType(UploadProductsTests), "BoxesInARunOfItsOwn"))
    End Sub

    ''' <summary>
    ''' Starts the program, types a new 商品标识 and ticks 自动 in 上传商品 (opened from the menu), closes
    ''' the main window with 0000 and prints the 商品标识 typed once the program has ended.
    ''' </summary>
    Public Shared Sub TypeBoxesAndEndInARunOfItsOwn()
        ' Settings are reset and pointed at the database here because this process does not run
        ' StandIns' setup.
        Global.SyncOrders.My.MySettings.Default.Reset()
        Global.SyncOrders.My.MySettings.Default.ConnectionString = StandIns.ConnectionString
        ' Six hex characters of a new GUID give a mark that no earlier run has saved.
        Dim typed As String = "SHOP-" & Guid.NewGuid.ToString("N").Substring(0, 6)
        ' The entry point called below runs the message loop and blocks, so every step is done
        ' from this timer, which polls until the main window is up.
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim main = Application.OpenForms.OfType(Of Global.SyncOrders.SyncOrders).FirstOrDefault()
                                   If main Is Nothing OrElse Not main.TimerRepeatDownloadOrders.Enabled Then Return ' until Load has armed the timer
                                   timer.Stop()
                                   ' ToolStripMenuItem1 opens 上传商品; Single throws unless exactly
                                   ' one such form is open.
                                   main.ToolStripMenuItem1.PerformClick()
                                   Dim upload = Application.OpenForms.OfType(Of FormUploadProducts).Single()
                                   upload.TextBoxUserID.Text = typed
                                   upload.CheckBox1.Checked = True
                                   upload.Close()
                                   ' Answering 0000 lets the main window close, which ends the
                                   ' entry point's message loop so the mark is printed.
                                   StandIns.WithModal(Of Form)(Sub() main.Close(), Sub(box) MainWindowTests.AnswerInputBox(box, "0000"))
                               End Sub
        timer.Start()
        ' The program's own entry point runs with no arguments, so its start and end code runs as
        ' in a normal launch.
        GetType(Global.SyncOrders.SyncOrders).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        Console.WriteLine(typed)
    End Sub

    ''' <summary>Prints what 上传商品 shows in 商品标识 and 自动 when it opens.</summary>
    Public Shared Sub BoxesInARunOfItsOwn()
        ' Nothing is changed here: the form only shows what it reads from the settings saved by
        ' the earlier run.
        Using form As New FormUploadProducts()
            form.Show()
            Console.WriteLine(form.TextBoxUserID.Text & "|" & form.CheckBox1.Checked)
        End Using
    End Sub

End Class
