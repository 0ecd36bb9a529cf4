''' <summary>The YunApp menu against the YunApp shop database on MariaDB.</summary>
<TestFixture>
Public Class YunAppTests
    ''' <summary>
    ''' The form under test, opened once before all tests and shared by them, so each test sees
    ''' whatever grid state the previous one left.
    ''' </summary>
    Private main As Global.SyncOrders.SyncOrders

    <OneTimeSetUp>
    Public Sub OpenMain()
        main = Global.SyncOrders.My.MyProject.Forms.SyncOrders
        main.Show()
        ' Lets the newly shown form process its pending messages before any menu item is clicked.
        Application.DoEvents()
    End Sub

    <OneTimeTearDown>
    Public Sub CloseMain()
        main.Dispose()
    End Sub

    Private Function Column(name As String) As List(Of String)
        ' Skips the grid's blank new-row placeholder; a null cell value would make ToString throw.
        Return main.GridView1.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(name).Value.ToString()).ToList()
    End Function

    <Test>
    Public Sub MenuItemsShowTheirTables()
        main.YunApp商品表ToolStripMenuItem1.PerformClick()
        CollectionAssert.AreEqual({"A1", "B2"}, Column("barCode"))
        main.YunApp类别表ToolStripMenuItem.PerformClick()
        CollectionAssert.AreEqual({"饮料", "零食"}, Column("name"))
        main.YunApp客户表ToolStripMenuItem1.PerformClick()
        ' Negating each id turns a descending list into an ascending one, e.g. 3,2,1 becomes
        ' -3,-2,-1, so this checks the customers are listed by id, highest first.
        CollectionAssert.IsOrdered(Column("id").Select(Function(i) -CInt(i)))
        CollectionAssert.Contains(Column("username"), "demo")
        main.YunApp订单ToolStripMenuItem1.PerformClick()
        CollectionAssert.AreEqual({"Y1002", "Y1001"}, Column("sno"))
    End Sub

    <Test>
    Public Sub RegisterAddsANewUserAndListsTheUsers()
        ' Removes any `newuser1` left by an earlier run; otherwise registration would hit the
        ' existing-name path.
        main.exMysql("DELETE FROM `user` WHERE username = 'newuser1'", main.YunAppCon)
        StandIns.WithModal(Of DialogNewUser)(Sub() main.注册用户ToolStripMenuItem.PerformClick(),
            Sub(dialog)
                dialog.TextBoxUserName.Text = "newuser1"
                dialog.TextBoxPassword.Text = "secret"
                dialog.OK_Button.PerformClick()
            End Sub)
        ' The new user is expected in the first grid row, which the next lines inspect.
        Assert.AreEqual("newuser1", Column("username").First())
        Dim row = main.GridView1.Rows(0)
        Assert.AreEqual({"e5e19b84146bb78e24cc94d27e10112c", "newuser1@shop.example", "newuser1", "newuser1"},
                        {row.Cells("password").Value, row.Cells("email").Value, row.Cells("phone").Value, row.Cells("name").Value})
    End Sub

    <Test>
    Public Sub RegisterRefusesAnExistingName()
        Dim message As String = Nothing, stayedOpen As Boolean
        ' Cleared so the last assertion can show that a refused registration does not reload the
        ' grid.
        main.GridView1.DataSource = Nothing
        StandIns.WithModal(Of DialogNewUser)(Sub() main.注册用户ToolStripMenuItem.PerformClick(),
            Sub(dialog)
                dialog.TextBoxUserName.Text = "demo"
                dialog.TextBoxPassword.Text = "secret"
                StandIns.WithModal(Of Form)(Sub() dialog.OK_Button.PerformClick(),
                    Sub(box)
                        message = StandIns.MessageText(box)
                        box.Close()
                    End Sub)
                ' Read before Cancel, because Cancel closes the dialog.
                stayedOpen = dialog.Visible
                dialog.Cancel_Button.PerformClick()
            End Sub)
        Assert.AreEqual("用户名已存在！", message)
        Assert.IsTrue(stayedOpen)
        ' A count of exactly one shows the refusal inserted no duplicate row.
        Assert.AreEqual("1", main.exMysql("SELECT count(*) FROM `user` WHERE username = 'demo'", main.YunAppCon))
        Assert.IsNull(main.GridView1.DataSource)
    End Sub

End Class
