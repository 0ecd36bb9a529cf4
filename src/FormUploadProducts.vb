' Builds product-listing queries on the SQL connection ConPublic, shows their results in two grids
' and exports the current result as spreadsheet files. The shared ExportData table is what the
' 2007 export writes: sql_tb replaces it on each grid load, and the MU expansion path rebuilds it
' by merging one query per product. Products whose remark starts with MU{...} are expanded by
' 展开MU_Sql into one row per '#'-separated entry between the braces, plus one plain row. ButtonAuto
' chains non-MU rows, the MU expansion and, when the AutoExp setting is on, the export and opening
' of the file. Most errors are caught and written to logUpload.txt or to the form caption rather
' than raised.
Option Strict OFF
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.IO
Imports System.Text
Imports System.Data.OleDb

Public Class FormUploadProducts
    ''' <summary>
    ''' Read once when the form instance is created and baked into SQL_org, so a later change to the
    ''' setting needs a new form instance.
    ''' </summary>
    Dim UserID As String = My.Settings.SyncUserID
    ''' <summary>
    ''' Only the select list, with no FROM; each query below appends its own FROM, WHERE and ORDER
    ''' BY. Single quotes in UserID are doubled so they cannot end the literal; UserID "A1" with
    ''' UserCode "X9" gives identifier "A1-X9". Line feeds in Remark become &lt;br/&gt;. 展开MU_Sql
    ''' rewrites exact substrings of this text, so those fragments must stay character-identical.
    ''' </summary>
    Dim SQL_org As String = "SELECT  '" & Replace(UserID, "'", "''") & "' + '-' + Products.UserCode AS '商品标识', 
    Categories.CategoryName2 + ',' + Categories.CategoryName AS '中文分类名称', 
    Categories.CategoryName2 + ',' + Categories.CategoryName AS '英文分类名称',
    Categories.CategoryName2 + ',' + Categories.CategoryName AS '西班牙文分类名称', 
    '' AS '分类图片名称', 
    Products.Usercode AS '商品中文名称',
    Products.Usercode AS '商品英文名称', 
    Products.Usercode AS '商品西班牙文名称',
    CONVERT(nvarchar(MAX),Products.QuantityPerUnit)+'U/C' AS '描述标签', 
    '否' AS '推荐', 
    CONVERT(nvarchar(MAX),Products.QuantityPerUnit) AS '起订量',
    '-' AS '颜色',
    '-' AS '配置', 
    Products.UnitPrice  AS '原价', 
    Products.Discount AS '折扣', 
    Products.UnitsOnOrder AS '销量', 
    Products.UnitsInStock AS '库存', 
    Products.Usercode AS '条形码', 
    '否' AS '默认置顶', 
    '' AS '宝贝图名称',
    REPLACE(CONVERT(nvarchar(MAX), Products.Remark), CHAR(10), '<br/>') AS '宝贝详情' "


    Dim SQL_org_end As String = ""

    ''' <summary>
    ''' Adds MU, the remark text between the first '{' and the first '}', and BarCode; the
    ''' cell-click handler reads both by column name. If fn_find returns 1-based positions, remark
    ''' "MU{Red#Blue}" has '{' at 3 and '}' at 12, so SUBSTRING starts at 4 with length 12-3-1=8,
    ''' giving "Red#Blue".
    ''' </summary>
    Dim SQLMU As String = SQL_org & ",
    case when Products.remark is not null then SUBSTRING(CONVERT(nvarchar(MAX),Products.remark), dbo.fn_find('{',CONVERT(nvarchar(MAX),Products.remark),1) +1 ,   dbo.fn_find('}',CONVERT(nvarchar(MAX),Products.remark),1) - dbo.fn_find('{',CONVERT(nvarchar(MAX),Products.remark),1)-1) else '' end AS MU,
    Products.BarCode FROM Products LEFT OUTER JOIN Categories ON Products.CategoryID = Categories.CategoryID WHERE (Categories.CategoryName2 IS NOT NULL) and (Categories.CategoryName2 <>'') and remark like 'MU{%' ORDER BY Categories.CategoryName2, Categories.CategoryName,Products.Usercode"
    ''' <summary>
    ''' The WHERE on CategoryName2 discards the rows the LEFT JOIN keeps without a category, so only
    ''' categorised products appear.
    ''' </summary>
    Dim SQLAll As String = SQL_org & " FROM Products LEFT OUTER JOIN  Categories ON Products.CategoryID = Categories.CategoryID WHERE (Categories.CategoryName2 IS NOT NULL) and (Categories.CategoryName2 <>'') ORDER BY Categories.CategoryName2, Categories.CategoryName, Products.Usercode "

    ''' <summary>
    ''' The explicit IS NULL test is needed because NOT LIKE on a NULL remark is unknown and would
    ''' drop the row. Together with SQLMU this covers every categorised product exactly once.
    ''' </summary>
    Dim SQLNOTMU As String = SQL_org & " FROM Products LEFT OUTER JOIN Categories ON Products.CategoryID = Categories.CategoryID WHERE (Categories.CategoryName2 IS NOT NULL) and (Categories.CategoryName2 <>'') and (remark not like 'MU{%' or remark is null) ORDER BY Categories.CategoryName2, Categories.CategoryName, Products.Usercode"
    ''' <summary>
    ''' Returns only MU and BarCode for each MU product, with no category filter; 展开MU loops over
    ''' these rows.
    ''' </summary>
    Dim MuSqlStr As String = "
SELECT   CASE WHEN Products.remark IS NOT NULL THEN SUBSTRING(CONVERT(nvarchar(MAX), Products.remark), 
                dbo.fn_find('{', CONVERT(nvarchar(MAX), Products.remark), 1) + 1, dbo.fn_find('}', CONVERT(nvarchar(MAX), 
                Products.remark), 1) - dbo.fn_find('{', CONVERT(nvarchar(MAX), Products.remark), 1) - 1) ELSE '' END AS MU, 
                Products.BarCode
FROM      Products LEFT OUTER JOIN
                Categories ON Products.CategoryID = Categories.CategoryID
WHERE   (Products.Remark LIKE 'MU{%')
ORDER BY Categories.CategoryName2, Categories.CategoryName
"
    ''' <summary>
    ''' Source for toexcel. sql_tb replaces it, and the MU buttons reset it to an empty table before
    ''' merging into it.
    ''' </summary>
    Private ExportData As DataTable


    ''' <summary>
    ''' Returns the new file name, or "Err0:" plus the message when opening the workbook fails.
    ''' Failures at the sheet or row level are only logged, so the name is still returned.
    ''' </summary>
    Private Function toexcel(ByVal dt As DataTable) As String
        Dim strFileName As String = Nothing
        Try
            ' An empty table leaves through Exit Try, which skips to the final Return with
            ' strFileName still Nothing.
            If dt.Rows.Count = 0 Then
                Exit Try
            End If

            ' The name is relative to the working directory, while ButtonAuto looks for it under
            ' SyncOrders.AppPath, so those two folders must coincide.
            strFileName = String.Format("ds_{0}.xlsx", Now.Ticks.ToString)


            ' Mono's OleDbConnection throws from its constructor and then from its finalizer, which ends the program.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New PlatformNotSupportedException()
            ' HDR=YES makes the first sheet row the header, so columns are addressed by the
            ' DataTable column names.
            Dim ConnStr As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + strFileName + ";Extended Properties=""Excel 12.0 Xml;HDR=YES"""
            Dim Conn As OleDbConnection = New OleDbConnection(ConnStr)
            Conn.Open()
            Try


                Dim strCrtTab As String = ""
                Dim strSqlCol As String = ""
                Dim j As Integer
                For j = 0 To dt.Columns.Count - 1
                    ' Every column is declared ntext, so all values are stored as text whatever
                    ' their source type.
                    strCrtTab = strCrtTab + String.Format("[{0}] ntext ,", dt.Columns(j))
                    strSqlCol = strSqlCol + String.Format("[{0}],", dt.Columns(j))

                Next
                If strCrtTab.Length > 0 Then
                    strCrtTab = strCrtTab.TrimEnd(",")
                    strSqlCol = strSqlCol.TrimEnd(",")
                    Dim cmd As OleDbCommand = New OleDbCommand(strCrtTab, Conn)


                    Try
                        ' On a fresh workbook no Sheet1 exists and the DELETE throws, which sends
                        ' control to the CREATE TABLE in the Catch.
                        cmd.CommandText = "DELETE FROM [Sheet1$];"
                        cmd.ExecuteNonQuery()

                    Catch ex As Exception
                        strCrtTab = "CREATE TABLE [Sheet1] (" + strCrtTab + ")"
                        cmd.CommandText = strCrtTab
                        cmd.ExecuteNonQuery()


                    End Try

                    Dim arr(dt.Columns.Count - 1) As Object


                    For Each x As DataRow In dt.Rows

                        Try
                            strCrtTab = ""
                            arr = x.ItemArray
                            For j = 0 To dt.Columns.Count - 1
                                ' Each value becomes a quoted literal with its single quotes
                                ' doubled; DBNull turns into an empty string.
                                strCrtTab = strCrtTab + String.Format("'{0}',", arr(j).ToString.Replace("'", "''"))
                            Next
                            If strCrtTab.Length > 0 Then
                                strCrtTab = strCrtTab.TrimEnd(",")

                                ' One INSERT per row. A failing row is logged as Err2 and skipped,
                                ' so the sheet can end up with fewer rows than dt.
                                cmd.CommandText = "INSERT INTO [Sheet1] (" + strSqlCol + ") VALUES ( " + strCrtTab + ")"
                                cmd.ExecuteNonQuery()

                            End If

                        Catch ex As Exception
                            Dim Tips As String = "Err2:" & ex.Message
                            My.Computer.FileSystem.WriteAllText("logUpload.txt", Now.ToString & vbCrLf & Tips & vbCrLf, True)

                        End Try
                    Next

                End If

            Catch ex As Exception
                Dim Tips As String = "Err1:" & ex.Message
                My.Computer.FileSystem.WriteAllText("logUpload.txt", Now.ToString & vbCrLf & Tips & vbCrLf, True)
            Finally
                ' Runs even after an Err1 failure, and that error is not returned to the caller.
                Conn.Close()
            End Try

        Catch ex As Exception
            Dim Tips As String = "Err0:" & ex.Message
            My.Computer.FileSystem.WriteAllText("logUpload.txt", Now.ToString & vbCrLf & Tips & vbCrLf, True)
            Return "Err0:" & ex.Message
        End Try

        Return strFileName

    End Function

    Private Sub FormUploadProducts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    '执行SQL语句,显示表数据
    Private Sub sql_tb(ByVal sqlstr As String, ByVal DataGridViewx1 As DataGridView)
        ' Errors are appended to the status label. ExportData then keeps its previous table even
        ' though the grid has already been cleared.
        Try
            Me.Text = "读取中..."

            Try
                ' Unbinding first lets Rows.Clear work on an unbound grid; any failure here is
                ' ignored so the query still runs.
                DataGridViewx1.DataSource = Nothing
                DataGridViewx1.Rows.Clear()
            Catch ex As Exception

            End Try

            ' Shows the exact SQL being run.
            Me.RichTextBox1.Text = sqlstr

            Dim cmd As SqlCommand = New SqlCommand(sqlstr, ConPublic)
            Dim da As SqlDataAdapter
            da = New SqlDataAdapter
            cmd.CommandType = CommandType.Text
            da.SelectCommand = cmd

            Dim dt As DataTable
            dt = New DataTable

            da.Fill(dt)

            DataGridViewx1.DataSource = dt

            Me.Text = "记录行数:" & DataGridViewx1.RowCount
            Me.Cursor = Cursors.Arrow

            ' Reached only after a successful Fill.
            ExportData = dt

        Catch ex As Exception
            TextBoxMsg.Text &= vbCrLf & vbCrLf & ex.Message
        End Try
    End Sub

    Private Sub ButtonAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAll.Click
        Call refresh1()
    End Sub
    Private Sub refresh1()
        sql_tb(SQLAll, DataGridView1)
    End Sub

    ''' <summary>
    ''' Works only while DataGridView1 holds the SQLMU result, because only that query has BarCode
    ''' and MU columns. On any other result the column lookup throws, and the message is shown in
    ''' the caption.
    ''' </summary>
    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

        Try
            Dim BarCode As String = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex).Cells("BarCode").Value.ToString
            Dim MuStr As String = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex).Cells("MU").Value.ToString

            Me.Text = BarCode

            ' The expanded rows go to DataGridView2 and also replace ExportData.
            sql_tb(展开MU_Sql(BarCode, MuStr), DataGridView2)

        Catch ex As Exception
            Me.Text = ex.Message
        End Try

    End Sub

    Private Function 展开MU_Sql(ByVal BarCode As String, ByVal MuStr As String) As String
        Dim strMuSql As String = ""
        Try

            ' If a Replace pattern no longer matches SQL_org exactly, it changes nothing and that
            ' column stays unexpanded, without any error.
            strMuSql = String.Format("declare @BarCode varchar(50) ; set @BarCode ='{0}'; 
            declare @MuStr varchar(50) ; set @MuStr ='{1}';", Replace(BarCode, "'", "''"), Replace(MuStr, "'", "''")) & SQL_org.
                Replace("Products.Usercode AS '条形码'", "Products.Usercode + case when len(b.MuStr)>0 then '{' + b.MuStr + '}' else '' end AS '条形码'").
                Replace("'-' AS '颜色',", "case when len(b.MuStr)>0 then   b.MuStr  else '-' end AS '颜色',") &
                "  FROM Products LEFT OUTER JOIN Categories ON Products.CategoryID = Categories.CategoryID  INNER JOIN
                    (SELECT   @BarCode AS barcode, tid AS MuStr FROM      dbo.fn_split(@MuStr, '#') union  SELECT   @BarCode AS barcode, '' AS MuStr ) AS b ON Products.BarCode = b.barcode
                WHERE remark like 'MU{%' ORDER BY Categories.CategoryName2, Categories.CategoryName, Products.Usercode,颜色 desc"



        Catch ex As Exception
            Me.Text = ex.Message
        End Try

        Return strMuSql

    End Function


    ''' <summary>
    ''' The caption shows the returned file name or error text.
    ''' </summary>
    Private Sub ButtonExcel2007_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExcel2007.Click
        Me.Text = toexcel(ExportData)
        MsgBox(My.Forms.SyncOrders.AppPath)
    End Sub

    Private Sub ButtonMuAllExt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMuAllExt.Click
        ' Starting from an empty table lets Merge take its schema from the first merged result.
        ExportData = New DataTable

        展开MU()

        DataGridView2.DataSource = ExportData

        Me.Text = "记录行数:" & DataGridView2.RowCount
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Each product is expanded with its own query. A failure for one product is shown in the
    ''' caption and the loop moves on.
    ''' </summary>
    Private Sub 展开MU()
        Dim strMusql As String = ""

        Dim cmd As SqlCommand = New SqlCommand(MuSqlStr, ConPublic)
        Dim da As SqlDataAdapter
        da = New SqlDataAdapter
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Dim dt As DataTable
        dt = New DataTable
        da.Fill(dt)

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                Try
                    Dim BarCode As String = dt.Rows(i)("BarCode").ToString
                    Dim MuStr As String = dt.Rows(i)("MU").ToString

                    Me.Text = BarCode

                    strMusql = 展开MU_Sql(BarCode, MuStr)
                    合并数据(strMusql)

                Catch ex As Exception
                    Me.Text = ex.Message
                End Try

            Next
        End If
    End Sub

    ''' <summary>
    ''' The tables have no primary key, so Merge appends rows rather than matching them, and columns
    ''' are aligned by name from SQL_org.
    ''' </summary>
    Private Sub 合并数据(ByVal sqlstr As String)
        Dim cmd As SqlCommand = New SqlCommand(sqlstr, ConPublic)
        Dim da As SqlDataAdapter
        da = New SqlDataAdapter
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Dim dt As DataTable
        dt = New DataTable
        da.Fill(dt)
        ExportData.Merge(dt)
    End Sub

    Private Sub ButtonMu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMu.Click
        sql_tb(SQLMU, DataGridView1)
    End Sub

    Private Sub ButtonAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAuto.Click
        ' Rows without MU come first, followed by the expanded MU rows.
        ExportData = New DataTable

        合并数据(SQLNOTMU)
        展开MU()

        DataGridView2.DataSource = ExportData

        Me.Text = "记录行数:" & DataGridView2.RowCount


        If My.Settings.AutoExp = True Then

            Dim strFilename As String = toexcel(ExportData)
            Me.Text = strFilename

            ' When toexcel returns Nothing or an Err0 text, no such file exists and the message
            ' box is shown. Otherwise the file and its folder are opened.
            If My.Computer.FileSystem.FileExists(My.Forms.SyncOrders.AppPath & "\" & strFilename) Then
                Process.Start(My.Forms.SyncOrders.AppPath & "\" & strFilename)
                Process.Start(My.Forms.SyncOrders.AppPath)
            Else
                MsgBox("有错误")
            End If

        End If


        Me.Cursor = Cursors.Arrow


    End Sub

    Private Sub ButtonNotMu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNotMu.Click
        sql_tb(SQLNOTMU, DataGridView1)
    End Sub

    Private Sub ButtonExcel2003_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExcel2003.Click
        ' Exports from the grid rather than from ExportData, preferring DataGridView2 when it has
        ' rows.
        Me.Text = toexcel2003(If(DataGridView2.RowCount > 0, DataGridView2, DataGridView1))
        MsgBox(My.Forms.SyncOrders.AppPath)

    End Sub


    ''' <summary>
    ''' Writes tab-separated UTF-16 text under an .xls name, covering visible columns only. It
    ''' always returns "Fin"; errors are only logged.
    ''' </summary>
    Private Function toexcel2003(ByVal DataGridViewEXP As DataGridView) As String


        Try
            If DataGridViewEXP.Rows.Count = 0 Then
                Exit Try
            End If

            Dim SheetName = String.Format("ds_{0}.xls", Now.Ticks.ToString)
            Dim myStream As New FileStream(SheetName, FileMode.Create)

            ' With Encoding.Unicode the StreamWriter writes a byte-order mark, which lets readers
            ' detect UTF-16.
            Dim sw As StreamWriter = New StreamWriter(myStream, System.Text.Encoding.Unicode)
            Dim c As Integer
            Dim r As Integer
            Dim strvalue As String = ""
            Dim lienm As String = ""
            For c = 0 To DataGridViewEXP.Columns.Count - 1
                If DataGridViewEXP.Columns(c).Visible = True Then '将标题放入文件
                    lienm = DataGridViewEXP.Columns(c).HeaderText
                    sw.Write(lienm & vbTab)
                End If
            Next
            sw.Write(vbCrLf)

            For r = 0 To DataGridViewEXP.Rows.Count - 1 '写入文件内容

                For c = 0 To DataGridViewEXP.Columns.Count - 1
                    Try
                        If DataGridViewEXP.Columns(c).Visible = True Then
                            ' An empty value still writes a tab, so later cells keep their column.
                            If DataGridViewEXP.Item(c, r).Value IsNot Nothing AndAlso DataGridViewEXP.Item(c, r).Value IsNot DBNull.Value Then
                                strvalue = DataGridViewEXP.Item(c, r).Value.ToString
                                ' Mono types a bound cell as Object; both runtimes keep the type on the column.
                                If DataGridViewEXP.Columns(c).ValueType.ToString = "System.String" Then

                                    ' The leading apostrophe marks string cells as text, for
                                    ' example so that 00123 is not read as a number.
                                    strvalue = "'" & strvalue
                                End If
                                sw.Write(strvalue & vbTab)
                            Else
                                sw.Write(vbTab)
                            End If
                        End If
                    Catch ex As Exception
                        Dim Tips As String = "Err1:" & ex.Message
                        My.Computer.FileSystem.WriteAllText("logUpload.txt", Now.ToString & vbCrLf & Tips & vbCrLf, True)
                    End Try
                Next
                ' Data rows end with a bare LF while the header ends with CRLF, and every line
                ' also ends with a tab.
                sw.Write(vbLf)
            Next
            sw.Close()
            myStream.Close()
            sw.Dispose()
            myStream.Dispose()
        Catch ex As Exception
            Dim Tips As String = "Err0:" & ex.Message
            My.Computer.FileSystem.WriteAllText("logUpload.txt", Now.ToString & vbCrLf & Tips & vbCrLf, True)
        End Try

        Return "Fin"

    End Function

    Private Sub ToolStrip打开目录_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip打开目录.ButtonClick
        OpenWithDesktop(My.Forms.SyncOrders.AppPath)
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        OpenWithDesktop("http://download.example/res/download/Excel2007_Pack.rar")
    End Sub
End Class
