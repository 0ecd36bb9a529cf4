Imports MySql.Data.MySqlClient
Imports System.IO
''' <summary>
''' Main sync form. It checks the selected order source, turns each fetched row whose package status
''' matches into a local order with a JSON summary, and writes the new status back to the source. A
''' timer repeats this. The form also has menu items for browsing MySQL tables and registering
''' users.
''' </summary>
Public Class SyncOrders
    Inherits System.Windows.Forms.Form
    Public PrestashopCon As String = "server=shop.example;uid=sa;pwd=PRESTASHOP_DB_PASSWORD;database=pres"
    ''' <summary>
    ''' The database name is completed with the saved YunAppDB suffix. CheckNew rebuilds this string
    ''' from the selected source's API_008 value, so the MySQL browsing menus always point at the
    ''' database of the last checked source.
    ''' </summary>
    Public YunAppCon As String = "server=www2.shop.example;uid=root;pwd=YUNAPP_DB_PASSWORD;database=marke" + My.Settings.YunAppDB
    ''' <summary>
    ''' CheckNew reads these four values from the selected SyncOrders row. usertype chooses the "0"
    ''' (ClassTongtu) or "1" (ClassYunApp) branch everywhere below. posVerifyCustomerPhone "1" turns
    ''' on the customer lookup by phone. posUnit "2" switches detail saving to SaveDetailsPosUnit.
    ''' </summary>
    Dim usertype As String
    Dim posSupplierID As String
    Dim posVerifyCustomerPhone As String
    Dim posUnit As String

    Dim YunAppDB As String
    ''' <summary>
    ''' Process sets Table and ColumnsTotal, and 生成一张单据 reads them for every row. The two must be
    ''' set together before any row is handled.
    ''' </summary>
    Dim Table As DataTable
    Dim ColumnsTotal As Integer
    ''' <summary>
    ''' Process resets this count of created orders to 0. 生成一张单据 adds one only after an order has
    ''' passed every step, and the timer tick reports the total.
    ''' </summary>
    Dim sucess As Integer
    ''' <summary>
    ''' Negated character class, so Regex.Replace removes every character that is not an ASCII
    ''' letter, digit, CJK ideograph or one of the listed punctuation marks. For example, "AB 12'x"
    ''' becomes "AB12x".
    ''' </summary>
    Dim TxtFilterRule As String = "[^a-zA-Z\d\u4e00-\u9fa5.\-(){}\[\]<>@#$%*/\\]"
    ''' <summary>
    ''' One batch reference per Process run, written into the header text of every order that run
    ''' creates.
    ''' </summary>
    Dim 批次 As String

    Public AppPath As String = Application.StartupPath

    ''' <summary>
    ''' Opens the shared local SQL Server connection, loads the lists, fixes the download interval
    ''' and starts the repeat timer. If the connection fails, the timer is never started.
    ''' </summary>
    Private Sub SyncOrders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Any result other than the literal "ERROR" is taken as a usable connection string.
            Dim DBstr As String = exp_sql_ConnectionString(False, My.Settings.ConnectionString, "")
            If DBstr <> "ERROR" Then
                ConPublic = New SqlClient.SqlConnection(DBstr)

                Try

                    ConPublic.Open()
                    TextBoxMsg.Text = "本地数据连接成功。"


                    ' RefreshCfg finds ConPublic already holding the same connection string, so it
                    ' reuses this open connection instead of opening a new one.
                    RefreshCfg()

                    ' The interval is in milliseconds. 0 means unset and becomes 30 minutes
                    ' (1,800,000). Anything below 5 minutes is raised to 300,000. The floor
                    ' applies only here, at form load.
                    If My.Settings.DownloadOrders = 0 Then
                        My.Settings.DownloadOrders = 30 * 60 * 1000
                        My.Settings.Save()

                    ElseIf My.Settings.DownloadOrders < 5 * 60 * 1000 Then
                        My.Settings.DownloadOrders = 5 * 60 * 1000
                        My.Settings.Save()
                    End If


                    ' Milliseconds to minutes for the spinner, e.g. 1,800,000 / 1000 / 60 = 30.
                    NumericUpDown2.Value = My.Settings.DownloadOrders / 1000 / 60
                    timerInit()


                Catch ex As Exception
                    ' Removing the date text followed by a space from Now.ToString leaves only the
                    ' time of day in front of the message.
                    TextBoxMsg.Text = Now.ToString.Replace(CStr(Now.Date) + " ", "") + " 出现故障 "
                    Log("请检查主机是否连线.")

                End Try
            Else
                TextBoxMsg.Text = Now.ToString.Replace(CStr(Now.Date) + " ", "") + " 出现故障 "

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Disabling and then re-enabling restarts the countdown from zero, so the label's time, now
    ''' plus the interval, is when the next tick will fire.
    ''' </summary>
    Private Sub timerInit()
        TimerRepeatDownloadOrders.Enabled = False
        TimerRepeatDownloadOrders.Interval = My.Settings.DownloadOrders
        TimerRepeatDownloadOrders.Enabled = True
        LabelAutoDownloadOrders.Text = "下次下载时间：" & Now.AddMilliseconds(TimerRepeatDownloadOrders.Interval())


    End Sub
    Private Sub ButtonCheckNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCheckNew.Click
        CheckNew()
    End Sub
    ''' <summary>
    ''' Loads the selected source's settings with one query per column and pushes the API values
    ''' into the class for its usertype. It then fetches orders filtered by the chosen package
    ''' status and logs each line of the returned text. Last, it binds the grid to
    ''' tbOrderBatchTongtool, the table that Process later walks. For "PrestaShop", nothing is
    ''' fetched and the grid keeps its old content.
    ''' </summary>
    Private Sub CheckNew()
        MessageOrder1.Text = ""
        usertype = SQL_quiry1("SELECT  usertype   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
        ' An empty usertype stops here, before the generate button is disabled, so its state is
        ' left unchanged.
        If usertype.Length = 0 Then
            MessageOrder1.Text = "请选择有效的同步源！"
            Return
        End If
        Button生成单据.Enabled = False
        posSupplierID = SQL_quiry1("SELECT  posSupplierID   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)

        posVerifyCustomerPhone = SQL_quiry1("SELECT  posVerifyCustomerPhone   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
        posUnit = SQL_quiry1("SELECT  posUnit   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)

        YunAppDB = SQL_quiry1("SELECT  API_008   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
        ' Only the in-memory setting changes here. It is written to disk the next time
        ' My.Settings.Save runs.
        My.Settings.YunAppDB = YunAppDB
        YunAppCon = "server=www2.shop.example;uid=root;pwd=YUNAPP_DB_PASSWORD;database=marke" + YunAppDB

        Select Case usertype

            Case "0"
                ClassTongtu.API_URL = SQL_quiry1("SELECT API_URL  FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassTongtu.API_getOrder = SQL_quiry1("SELECT API_getOrder   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassTongtu.API_writebackOrder = SQL_quiry1("SELECT API_writebackOrder   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassTongtu.API_writebackPackageStatus = SQL_quiry1("SELECT API_writebackPackageStatus   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassTongtu.API_token = SQL_quiry1("SELECT API_token   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                Try
                    ' StringSplitOptions.None keeps blank lines, so an empty line in the result
                    ' still adds an empty log entry. Errors from the Tongtool fetch are swallowed.
                    For Each i As String In ClassTongtu.ttCheckNew(DropDownList包裹状态.SelectedValue).ToString.Split({Environment.NewLine}, StringSplitOptions.None)
                        ListBoxLog.Items.Add(i)
                    Next
                Catch ex As Exception

                End Try
                GridView1.DataSource = tbOrderBatchTongtool

            Case "1"
                ClassYunApp.API_URL = SQL_quiry1("SELECT API_URL  FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassYunApp.API_getOrder = SQL_quiry1("SELECT API_getOrder   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassYunApp.API_writebackPackageStatus = SQL_quiry1("SELECT API_writebackPackageStatus   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ClassYunApp.API_token = SQL_quiry1("SELECT API_token   FROM [SyncOrders] where ID=" & ListBoxImpType.SelectedValue, False, False)
                ' Unlike branch "0", exceptions from this fetch are not caught here. They
                ' propagate to the caller, and Button生成单据 stays disabled.
                For Each i As String In ClassYunApp.YunAppCheckNew(DropDownList包裹状态.SelectedValue).ToString.Split({Environment.NewLine}, StringSplitOptions.None)
                    ListBoxLog.Items.Add(i)
                Next
                GridView1.DataSource = tbOrderBatchTongtool


            Case "PrestaShop"

        End Select
        Button生成单据.Enabled = True
    End Sub

    ''' <summary>
    ''' Once the list holds more than 5000 entries it is cleared completely, not trimmed. Every
    ''' message is also appended to log.txt in the current directory, after a timestamp line.
    ''' </summary>
    Protected Sub Log(ByVal i As String)
        If ListBoxLog.Items.Count > 5000 Then ListBoxLog.Items.Clear()
        ListBoxLog.Items.Add(i)
        My.Computer.FileSystem.WriteAllText("log.txt", Now.ToString & vbCrLf & i & vbCrLf, True)


    End Sub

    Private Sub Button生成单据_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button生成单据.Click
        Process()
    End Sub
    ''' <summary>
    ''' Walks the fetched table and creates an order for each row whose column 3 status equals the
    ''' waiting status of the current usertype. Debug mode creates one for every row. The button is
    ''' left disabled at the end, so CheckNew must run again before another generation.
    ''' </summary>
    Protected Sub Process()
        sucess = 0
        ListBoxLog.Items.Clear()
        Button生成单据.Enabled = False

        MessageOrder1.Text = "正在处理数据，请稍候......"
        Log(MessageOrder1.Text)

        Table = ModuleMain.tbOrderBatchTongtool
        ColumnsTotal = Table.Columns.Count

        批次 = 新参考号("")

        For Each row As DataRow In Table.Rows
            ' "WAIT_UPLOAD" remains the expected status for any usertype other than "0" or "1".
            Dim ptS As String = "WAIT_UPLOAD"

            Select Case usertype

                Case "0"   '自己接口，
                    ptS = "WAIT_UPLOAD"

                Case "1"  '服务器接口
                    ptS = "待发货"

            End Select


            ' Or evaluates both sides. With istongtoolDebug set, the status filter is bypassed
            ' entirely.
            If row(3).ToString = ptS Or istongtoolDebug Then 生成一张单据(row, ListBoxImpType.Text)
        Next
        MessageOrder1.Text = "完成！成功导入单据：" + CStr(sucess)
        Log(MessageOrder1.Text)

        ShowMessage("完成！成功导入单据：" + CStr(sucess))

        Button生成单据.Enabled = False
    End Sub
    ''' <summary>
    ''' Columns used: 1 external customer key, 3 package status, 6 name, 7–8 street lines, 9 city,
    ''' 10 postcode, 11 country, 12 phone, 13 quantity-and-item list, 14 order number. Steps run in
    ''' order: create the order, add its detail lines, mark it 服务中, log the sale, store the JSON and
    ''' optional CustomerID, add the Remark, then write back to the source. Any exception is logged
    ''' and the row is not counted, even if earlier steps already wrote data.
    ''' </summary>
    Private Sub 生成一张单据(ByVal row As DataRow, ByVal title As String)

        Try

            Dim 收货人客户名称 = row(1)

            If 收货人客户名称 IsNot Nothing AndAlso row(1) IsNot Nothing AndAlso row(13) IsNot Nothing Then
                'clear
                收货人客户名称 = System.Text.RegularExpressions.Regex.Replace(收货人客户名称.ToString, TxtFilterRule, "")
                ' A key that the filter reduces to nothing is skipped silently: no log entry and
                ' no count.
                If 收货人客户名称.Length = 0 Then Return
                Log("生成一张单据 - ")
                Log("客户号 " + 收货人客户名称.ToString)
                Log("数量+货号 " + row(13).ToString)

                Dim txtHeader As New System.Text.StringBuilder

                txtHeader.AppendLine(title + "订单号 " + row(14).ToString)
                txtHeader.AppendLine(title + "内部号 " + 收货人客户名称.ToString)

                Dim 电话 As String = row(12).ToString
                txtHeader.AppendLine("电话 " + 电话)

                txtHeader.AppendLine("姓名 " + row(6).ToString)
                txtHeader.AppendLine("街道 " + row(7).ToString)
                txtHeader.AppendLine("街道2 " + row(8).ToString)
                txtHeader.AppendLine("邮编 " + row(10).ToString)
                txtHeader.AppendLine("城市 " + row(9).ToString)
                txtHeader.AppendLine("收货国家 " + row(11).ToString)

                txtHeader.AppendLine("数量+货号 " + row(13).ToString)

                ' Apostrophes become ‘ before the header text is passed on. New_OrderID, set here,
                ' is the ID every later update in this method targets.
                New_OrderID = NewOrder("新网络订单[批次]" + 批次 + "   " + vbCrLf + txtHeader.ToString.Replace("'", "‘"), "生成网络订单号", "")

                处理商品名称数量整行(row(13).ToString)

                SQL_quiry1("Update Orders set Status=N'服务中' where OrderID=" & New_OrderID, False, False)
                Set_log_sale(New_OrderID, "web新网络订单[" + title + "][批量]", 9999)

                Dim sbO As New System.Text.StringBuilder
                ' Pipe-joins every column with a trailing pipe, e.g. values a, b, c give "a|b|c|".
                ' The result is stored later under "row".
                For n As Integer = 0 To ColumnsTotal - 1
                    sbO.Append(row(n).ToString & "|")
                Next

                Dim fjson As String = ""
                ' Fresh reference with prefix argument "C". It goes into the JSON as UKEY and, for
                ' usertype "0", is passed to the write-back.
                Dim UUkey = 新参考号("C")
                ' If building the JSON fails, fjson stays empty and the update below stores an
                ' empty fjson.
                Try
                    Dim o As New Newtonsoft.Json.Linq.JObject()
                    o.Add(New Newtonsoft.Json.Linq.JProperty("UKEY", UUkey))
                    o.Add(New Newtonsoft.Json.Linq.JProperty("STEP", "VIP【生成网络订单】"))
                    o.Add(New Newtonsoft.Json.Linq.JProperty("ExUKEY", 收货人客户名称.ToString))
                    o.Add(New Newtonsoft.Json.Linq.JProperty("ttPacketStatus", row(3).ToString))
                    o.Add(New Newtonsoft.Json.Linq.JProperty("SupplierID", posSupplierID))
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cPhone", 电话)) '手机号
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cName", row(6).ToString)) '名字
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cAdress", row(7).ToString)) '地址1
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cAdress2", row(8).ToString))  '地址2
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cPostcode", row(10).ToString))  '邮编
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cCity", row(9).ToString))  '城市
                    o.Add(New Newtonsoft.Json.Linq.JProperty("cCountry", row(11).ToString)) '国家
                    Select Case usertype

                        Case "0"
                            o.Add(New Newtonsoft.Json.Linq.JProperty("token", ClassTongtu.API_token))

                        Case "1"
                            o.Add(New Newtonsoft.Json.Linq.JProperty("token", ClassYunApp.API_token))

                    End Select

                    fjson = Newtonsoft.Json.JsonConvert.SerializeObject(o)
                Catch ex As Exception

                End Try
                '处理fjson
                Dim sql_cus As String = ""

                Try
                    ' The lookup runs only when the flag is "1" and a phone exists. It matches the
                    ' Phone column, or an fjson containing "app":"True","username":"<phone>", with
                    ' or without a "vip" prefix on the phone. Single quotes are doubled first so
                    ' the value stays inside the SQL string literal.
                    If posVerifyCustomerPhone = "1" Then
                        If 电话.Length > 0 Then
                            Dim 电话SQL As String = 电话.Replace("'", "''")

                            sql_cus = SQL_quiry1("SELECT  Top 1 CustomerID FROM  Customers WHERE   (Phone = N'" + 电话SQL + "') or [fjson] like '%" + Chr(34) + "app" + Chr(34) + ":" + Chr(34) + "True" + Chr(34) + "," + Chr(34) + "username" + Chr(34) + ":" + Chr(34) + 电话SQL + Chr(34) + "," + "%' " & _
                                  " or [fjson] like '%" + Chr(34) + "app" + Chr(34) + ":" + Chr(34) + "True" + Chr(34) + "," + Chr(34) + "username" + Chr(34) + ":" + Chr(34) + "vip" + 电话SQL + Chr(34) + "," + "%' ", True, False)


                            ' A match like 42 becomes ",CustomerID=42" and is appended to the
                            ' update's SET list. With no match, the customer is left unchanged.
                            If sql_cus.Length > 0 Then sql_cus = ",CustomerID=" + sql_cus

                        End If
                    End If
                Catch ex As Exception

                End Try
                '更新fjson

                Dim sql As String = "update Orders set fjson=N'" + fjson.Replace("'", "''") + "'" + sql_cus + " where OrderID=" & New_OrderID

                ' One statement stores the JSON and, when a customer was found, the CustomerID.
                SQL_quiry1(sql, False, False)

                Dim OrderStr As String = sbO.ToString.Replace("'", "‘")
                ' Header lines are flattened into one pipe-separated string before being stored
                ' under "Remark".
                Dim OrderStr1 As String = txtHeader.ToString.Replace(vbCrLf, "|").Replace("'", "‘")


                ' Passes the flattened header as "Remark" and the raw column dump as "row", along
                ' with the query that reads this order's current fjson and an update template
                ' containing the literal fjsonnew.
                fjsonadd("Remark", OrderStr1, _
                         "SELECT fjson FROM Orders where  OrderID =" & New_OrderID, _
                         " UPDATE Orders SET fjson = N'fjsonnew'  WHERE ([OrderID] = " & New_OrderID & ")", _
                         "row", _
                         OrderStr)

                ' Normal mode reports the order back: usertype "0" with status "A" and UUkey,
                ' usertype "1" with "待收货". In debug mode, usertype "1" writes back "待发货", the
                ' status rows are fetched with, and usertype "0" writes nothing.
                If Not istongtoolDebug Then
                    Log("生成一张单据:")
                    Select Case usertype

                        Case "0"
                            Log(ClassTongtu.ttWritebackOrder(收货人客户名称.ToString, "A", Nothing, Nothing, UUkey, Nothing))
                        Case "1"
                            Log(ClassYunApp.YunAppWritebackOrder(收货人客户名称.ToString, "待收货", Nothing, Nothing, Nothing, Nothing))

                    End Select
                Else
                    Log("生成一张单据-Debug ")
                    Select Case usertype

                        Case "0"

                        Case "1"
                            Log("生成一张单据      Debug " + ClassYunApp.YunAppWritebackOrder(收货人客户名称.ToString, "待发货", Nothing, Nothing, Nothing, Nothing))

                    End Select

                End If
                ' Reached only when every step above ran without throwing.
                sucess += 1
            Else
                Log("NULL!! 生成一张单据失败！ " & "")
            End If
        Catch ex As Exception
            Log(" 生成一张单据失败！ " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Comma-separated items, e.g. "2x A01,1x B02" gives "2x A01" and "1x B02".
    ''' </summary>
    Private Sub 处理商品名称数量整行(ByVal line As String)
        Debug.Print(" 处理行 " & line)

        For Each sLine As String In line.Split(",")
            处理商品名称数量单行(sLine)
        Next

    End Sub


    ''' <summary>
    ''' Splits on lowercase "x": "2x A01" gives quantity 2 and item "A01" after trimming. A segment
    ''' without "x" is ignored. Only the first two parts are used, and a non-numeric quantity makes
    ''' CInt throw, which 生成一张单据 catches after the order already exists.
    ''' </summary>
    Private Sub 处理商品名称数量单行(ByVal line As String)

        Dim ss As String() = line.Split("x")
        If ss.Length > 1 Then

            Select Case posUnit
                Case "2"
                    SaveDetailsPosUnit(ss(1).Trim, CInt(ss(0).Trim), 0, 0, 0, False, 0)
                Case Else
                    SaveDetailsII(ss(1).Trim, CInt(ss(0).Trim), 0, 0, 0, False, 2)
            End Select


            Debug.Print("*" & ss(1).Trim & "*" & ss(0).Trim & "*")
        End If

    End Sub

    ''' <summary>
    ''' Takes column 1 of the grid's current row as the key and writes "待收货" through ClassYunApp
    ''' whatever the usertype. It then re-runs the check. Having no current cell lands in the Catch
    ''' and is logged.
    ''' </summary>
    Private Sub ButtonModStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonModStatus.Click
        Try

            Dim 收货人客户名称 = GridView1.Rows(GridView1.CurrentCell.RowIndex).Cells(1).Value.ToString

            Log(ClassYunApp.YunAppWritebackOrder(收货人客户名称, "待收货", Nothing, Nothing, Nothing, Nothing))

            ButtonCheckNew.PerformClick()

        Catch ex As Exception
            Log("err:" + ex.Message)

        End Try
    End Sub

    Private Sub ComboBoxSyncOrderUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSyncOrderUser.SelectedIndexChanged
    End Sub

    Private Sub ButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click
        RefreshCfg()

    End Sub
    ''' <summary>
    ''' Reopens the local connection only when the connection string changed or none exists. It then
    ''' fills the user combo and the source list. Each block has its own Try, so a failed user load
    ''' does not stop the sources from loading.
    ''' </summary>
    Private Sub RefreshCfg()
        Dim DBstr As String = exp_sql_ConnectionString(False, My.Settings.ConnectionString, "")
        If DBstr <> "ERROR" Then
            If (ConPublic Is Nothing) OrElse DBstr <> ConPublic.ConnectionString Then
                ConPublic = New SqlClient.SqlConnection(DBstr)
                Try
                    ConPublic.Open()
                Catch ex As Exception
                    TextBoxMsg.Text = Now.ToString.Replace(CStr(Now.Date) + " ", "") + " 出现故障 "
                    Log("请检查主机是否连线.")
                    Return
                End Try
            End If

            Try
                Dim SQLCommand As String = "SELECT  EmployeeID ,UserID  FROM Config ORDER BY UserID"
                Dim Staff_Table As DataTable = GetData(SQLCommand)
                ComboBoxSyncOrderUser.DataSource = Nothing
                ComboBoxSyncOrderUser.Items.Clear()

                ' DataSource is cleared before Items.Clear, because a bound list does not allow
                ' direct item changes.
                ComboBoxSyncOrderUser.DataSource = Staff_Table
                ComboBoxSyncOrderUser.DisplayMember = "UserID"
                ComboBoxSyncOrderUser.ValueMember = "EmployeeID"
                ' Mono matches SelectedValue by Equals, where .NET converts the saved text to the int EmployeeID.
                ComboBoxSyncOrderUser.SelectedValue = CInt(My.Settings.SyncOrderUser)
                EmployeID = IIf(My.Settings.SyncOrderUser.Length = 0, 1, My.Settings.SyncOrderUser)
            Catch ex As Exception

            End Try
            Try
                Dim SQLCommand As String = "SELECT ID,CompanyName,Remark,API_URL,API_getOrder,API_writebackOrder,API_writebackPackageStatus,API_token,usertype FROM SyncOrders"
                Dim tb As DataTable = GetData(SQLCommand)
                ListBoxImpType.DataSource = Nothing
                ListBoxImpType.Items.Clear()

                ListBoxImpType.DataSource = tb
                ListBoxImpType.DisplayMember = "CompanyName"
                ListBoxImpType.ValueMember = "ID"
                ' Restores the saved source. The selection change loads its package-status
                ' options.
                ListBoxImpType.SelectedValue = My.Settings.SyncOrderSource

                API_URL.DataBindings.Clear()
                ' The text boxes bind to the same DataTable as the list box, so they follow its
                ' current row and show the selected source's API fields.
                API_URL.DataBindings.Add(New Binding("Text", tb, "API_URL"))

                API_getOrder.DataBindings.Clear()
                API_getOrder.DataBindings.Add(New Binding("Text", tb, "API_getOrder"))

                API_writebackOrder.DataBindings.Clear()
                API_writebackOrder.DataBindings.Add(New Binding("Text", tb, "API_writebackOrder"))

                API_writebackPackageStatus.DataBindings.Clear()
                API_writebackPackageStatus.DataBindings.Add(New Binding("Text", tb, "API_writebackPackageStatus"))

                API_token.DataBindings.Clear()
                API_token.DataBindings.Add(New Binding("Text", tb, "API_token"))

            Catch ex As Exception

            End Try

        Else
            TextBoxMsg.Text = Now.ToString.Replace(CStr(Now.Date) + " ", "") + " 出现故障 "

        End If
    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Saves both selections and the interval in milliseconds, e.g. 30 minutes becomes
        ' 1,800,000. The timer is then restarted so the new interval takes effect immediately.
        My.Settings.SyncOrderUser = ComboBoxSyncOrderUser.SelectedValue
        My.Settings.SyncOrderSource = ListBoxImpType.SelectedValue
        My.Settings.DownloadOrders = CInt(NumericUpDown2.Value * 1000 * 60)
        My.Settings.Save()

        EmployeID = My.Settings.SyncOrderUser
        '定时器
        timerInit()
    End Sub

    Private Sub TimerClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerClose.Tick
        TimerClose.Enabled = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' With no local connection string configured, the tick does nothing. The timer is disabled
    ''' while CheckNew and Process run, so queued ticks cannot start an overlapping run. Finally
    ''' re-enables it, which also restarts the countdown.
    ''' </summary>
    Private Sub TimerRepeatDownloadOrders_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRepeatDownloadOrders.Tick
        If My.Settings.ConnectionString.Length = 0 Then Return

        TextBoxMsg.Text = Now & " 开始下载订单"


        TimerRepeatDownloadOrders.Enabled = False
        Try
            CheckNew()
            Process()

            TextBoxMsg.Text = Now & " 已下载订单" & sucess & "。"
            ' Counts orders still marked 服务中 whose Remark starts with 新网络订单, the prefix of the
            ' header text handed to NewOrder.
            ToolStripStatusLabelNewOrder.Text = ModuleMain.SQL_quiry1("SELECT  count(*)  FROM  Orders  WHERE    [Status]=N'服务中'  and convert(nvarchar(255),Remark) like '新网络订单%'", True, False)
        Finally
            TimerRepeatDownloadOrders.Enabled = True
        End Try


    End Sub

    Private Sub 查看订单ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 查看订单ToolStripMenuItem.Click
        FormDbviewer.Show()
    End Sub

    Private Sub ListBoxImpType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxImpType.SelectedIndexChanged
        Try


            ' The subquery takes the selected source's usertype, so only the status names defined
            ' for that type are offered. StatusValue is what the check functions receive.
            Dim SQLCommand As String = String.Format("SELECT ID,usertype,StatusName,StatusValue  FROM SyncConfig where usertype=(SELECT  usertype   FROM [SyncOrders] where ID={0})", ListBoxImpType.SelectedValue)
            Dim tb As DataTable = GetData(SQLCommand)
            DropDownList包裹状态.DataSource = Nothing
            DropDownList包裹状态.Items.Clear()

            DropDownList包裹状态.DataSource = tb
            DropDownList包裹状态.DisplayMember = "StatusName"
            DropDownList包裹状态.ValueMember = "StatusValue"

        Catch ex As Exception

        End Try

    End Sub

    Private Sub SyncOrders_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Any answer other than 0000 cancels closing, including Cancel, which returns an empty
        ' string. TimerClose's Me.Close goes through this prompt too.
        If InputBox("退出代码 0000", "退出后不能再自动收取订单") <> "0000" Then
            e.Cancel = True
        End If
    End Sub

    Private Sub 打开目录ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 打开目录ToolStripMenuItem.Click
        OpenWithDesktop(AppPath)
    End Sub


    Private Sub 注册客户ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DialogNewUser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            GridViewMysql("Select * From user Order by id desc", YunAppCon)
        End If

        DialogNewUser.Dispose()
    End Sub


    ''' <summary>
    ''' ASCII encoding turns non-ASCII characters into "?" before hashing. The 16-byte digest is
    ''' written as 32 lowercase hex characters.
    ''' </summary>
    Public Function MD5Crypto(ByVal Password As String) As String
        '创建MD5对象
        Dim Md5Provider As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        '将需要加密的字符串转换为字节数组
        Dim sourceBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(Password)
        '用Md5加密
        Dim outputBytes() As Byte = Md5Provider.ComputeHash(sourceBytes)
        '定义StringBuilder对象：sbOutput
        Dim sbOutput As New System.Text.StringBuilder
        '遍历sbOutput附加outputBytes(i).ToString("x2")
        Dim i As Integer
        For i = 0 To outputBytes.Length - 1
            sbOutput.Append(outputBytes(i).ToString("x2"))
        Next
        ' 最后，将字符串返回！
        Return sbOutput.ToString
    End Function
    ''' <summary>
    ''' The password is hashed as password{username}, e.g. "abc" for user "tom" hashes "abc{tom}".
    ''' Empty email, phone and name default from the username. sno comes from the current tick
    ''' count, and regist_time is the local-format text of Now.
    ''' </summary>
    Function NewUser(ByVal username As String, _
                     ByVal password As String, _
                     ByVal phone As String, _
                     Optional ByVal name As String = "", _
                     Optional ByVal email As String = "", _
                     Optional ByVal connectionString As String = "server=shop.example;uid=sa;pwd=PRESTASHOP_DB_PASSWORD;database=pres") As Boolean
        Dim sno As String = Now.Ticks.ToString
        password = MD5Crypto(password + "{" + username + "}")

        ' Only Length is checked, so these parameters must not be Nothing when passed.
        If email.Length = 0 Then email = username + "@shop.example"
        If phone.Length = 0 Then phone = username
        If name.Length = 0 Then name = username

        '新客户注册


        Dim str As String = String.Format("INSERT INTO `user` (  `sno`, `username`, `password`, `name`, `phone`, `email`, `birthDay`, `limit_num`, `regist_time`, `last_login_time`, `enable`, `priority`, `roleType`, `recvAddr`, `pic`, `del`, `pcLastLoginTime`, `mobileLastLoginTime`) VALUES ( '{0}', '{1}', '{2}', '{3}', '{4}', '{5}', NULL, '1', '{6}', NULL, '1', '1', 'customer', NULL , NULL, '0', NULL, NULL);", _
                                          sno, MySqlHelper.EscapeString(If(username, "")), password, MySqlHelper.EscapeString(If(name, "")), MySqlHelper.EscapeString(If(phone, "")), MySqlHelper.EscapeString(If(email, "")), Now.ToString)

        Try

            Dim qstr As String = String.Format("select count(*) From `user` where `username` = '{0}'", MySqlHelper.EscapeString(If(username, "")))

            ' exMysql returns "" on any error, and Val("") is 0, so a failed duplicate check does
            ' not block the insert.
            If Val(exMysql(qstr, connectionString)) <> 0 Then
                MsgBox("用户名已存在！")
                Return False
            End If


            Using myConnection As New MySqlConnection(connectionString)

                myConnection.Open()
                Dim myCommand As New MySqlCommand(str, myConnection)

                Dim o As Object = myCommand.ExecuteScalar()
                If o IsNot Nothing Then o = o.ToString Else o = ""
                myConnection.Close()
            End Using

        Catch ex As MySqlException
            ' Only error numbers 0 and 1045 show a message. Every failure returns False.
            Select Case ex.Number
                Case 0
                    MessageBox.Show("Cannot connect to server. Contact administrator")
                Case 1045
                    MessageBox.Show("Invalid username/password, please try again")
            End Select

            Return False
        Catch ex As Exception
            Return False

        End Try
        Return True
    End Function


    '已检查  exMysql 函数 执行SQL语句

    ' GRIDVIEWMYSQL
    Protected Sub GridViewMysql(Optional ByVal sqlstr As String = "SELECT * FROM ps_product LIMIT 100", Optional ByVal connectionString As String = "server=shop.example;uid=sa;pwd=PRESTASHOP_DB_PASSWORD;database=pres")

        ' DataSource is cleared before Rows.Clear, because clearing rows of a bound grid throws.
        Dim tablemysql As DataTable = GetDataMysql(sqlstr, connectionString)
        GridView1.DataSource = Nothing
        GridView1.Rows.Clear()
        GridView1.DataSource = tablemysql
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row as text. A missing result, or any exception,
    ''' yields "".
    ''' </summary>
    Public Function exMysql(ByVal queryString As String, Optional ByVal connectionString As String = "server=shop.example;uid=sa;pwd=PRESTASHOP_DB_PASSWORD;database=pres") As String
        Try
            Using myConnection As New MySqlConnection(connectionString)
                myConnection.Open()

                Dim myCommand As New MySqlCommand(queryString, myConnection)

                Dim o As Object = myCommand.ExecuteScalar()
                If o IsNot Nothing Then o = o.ToString Else o = ""
                myConnection.Close()

                Return CStr(o)
            End Using
        Catch
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' The adapter opens and closes the connection itself during Fill. On failure the table is
    ''' returned empty or partly filled, with a message only for errors 0 and 1045.
    ''' </summary>
    Public Function GetDataMysql(ByVal queryString As String, Optional ByVal connectionString As String = "server=shop.example;uid=sa;pwd=PRESTASHOP_DB_PASSWORD;database=pres") As DataTable
        Dim dt As New DataTable


        Try
            Dim myConnection As New MySqlConnection(connectionString)

            Dim adapter As New MySqlDataAdapter(queryString, myConnection)


            adapter.Fill(dt)
        Catch ex As MySqlException
            Select Case ex.Number
                Case 0
                    MessageBox.Show("Cannot connect to server. Contact administrator")
                Case 1045
                    MessageBox.Show("Invalid username/password, please try again")
            End Select

        Catch ex As Exception

        End Try

        Return dt

    End Function
    ''' <summary>
    ''' The YunApp browsing items use YunAppCon, so they show the database of the last checked
    ''' source, capped at 100 rows where LIMIT is given.
    ''' </summary>
    Private Sub YunApp商品表ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YunApp商品表ToolStripMenuItem1.Click
        GridViewMysql("SELECT * FROM goods LIMIT 100", YunAppCon)
    End Sub

    Private Sub YunApp类别表ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YunApp类别表ToolStripMenuItem.Click
        GridViewMysql("Select * From classify LIMIT 100", YunAppCon)
    End Sub

    Private Sub YunApp客户表ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YunApp客户表ToolStripMenuItem1.Click
        GridViewMysql("Select * From user Order by id desc", YunAppCon)
    End Sub

    ''' <summary>
    ''' Refreshes the user grid only after the dialog returns OK. The dialog is disposed either way,
    ''' so the next use creates a fresh instance.
    ''' </summary>
    Private Sub 注册用户ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 注册用户ToolStripMenuItem.Click
        If DialogNewUser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            GridViewMysql("Select * From user Order by id desc", YunAppCon)
        End If

        DialogNewUser.Dispose()
    End Sub

    Private Sub YunApp订单ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YunApp订单ToolStripMenuItem1.Click
        GridViewMysql("Select * From _orderlist Order by id desc", YunAppCon)
    End Sub


    Private Sub YunApp上传商品表ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YunApp上传商品表ToolStripMenuItem1.Click
        FormUploadProducts.Show()
    End Sub

    ''' <summary>
    ''' Opens the same upload form as the YunApp上传商品表 menu item.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        FormUploadProducts.Show()

    End Sub

End Class
