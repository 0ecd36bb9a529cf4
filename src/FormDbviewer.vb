' Lists up to 2000 matching orders from SQL Server in DataGridView1 when the form loads or Button1
' is clicked, with Button2 rerunning the same query under a different remark prefix. All queries
' go through sql_tb, which fills a fresh DataTable over the shared ModuleMain.ConPublic connection
' and binds it to the given grid. Clicking a cell in DataGridView1 loads that row's order details
' into DataGridView2. toexcel writes a DataTable into a new workbook through the ACE OLEDB
' provider and returns "Fin" or an error text.
Imports System.Data.SqlClient
Public Class FormDbviewer
    ''' <summary>
    ''' The inner query keeps orders whose fjson is valid JSON with a UKEY, whose Status matches,
    ''' and whose Remark starts with the prefix; Button2 depends on that prefix text appearing here
    ''' exactly. REPLACE before JSON_VALUE lets a STEP or 拆箱 key be read as Step or Unboxing.
    ''' Remarks over 300 characters are cut and end with '...'. Style 103 formats dates as
    ''' dd/mm/yyyy. The left joins keep orders with no matching supplier or config row.
    ''' </summary>
    Private sqlstrrefresh As String = "SELECT   TOP (2000)  a.OrderID, a.参考号 ,Suppliers.CompanyName AS 商家, CONVERT(varchar(100), a.OrderDate, 103) AS OrderDate,  
                  '[' + CAST(a.EmployeeID AS nvarchar) + ']' + Config.UserID AS Employee, 
                CASE WHEN Status = N'已结账|' THEN '完成' ELSE '' END + a.步骤 AS Status, CASE WHEN len(CAST(a.Remark AS nvarchar(MAX))) 
                > 300 THEN SUBSTRING(a.Remark, 0, 300) + '...' ELSE a.Remark END AS Remark, a.拆箱, a.ShipSN,a.fjson
FROM      (SELECT   OrderID, CONVERT(varchar(100), OrderDate, 103) AS OrderDate, JSON_VALUE(REPLACE(fjson, 'STEP', 'Step'), 
                                 '$.Step') AS 步骤, JSON_VALUE(fjson, '$.UKEY') AS 参考号, 
                                 JSON_VALUE(REPLACE(fjson, '拆箱', 'Unboxing'), '$.Unboxing') AS 拆箱, Remark, Status, JSON_VALUE(fjson, 
                                 '$.ShipSN') AS ShipSN, EmployeeID, JSON_VALUE(fjson, '$.SupplierID') AS SupplierID,fjson
                 FROM      Orders
                 WHERE   (ISJSON(fjson) > 0) AND (JSON_VALUE(fjson, '$.UKEY') IS NOT NULL) AND 
                                 (Status = N'服务中') AND (CONVERT(nvarchar(255), Remark) LIKE '新网络订单%')) AS a LEFT OUTER JOIN
                Suppliers ON a.SupplierID = Suppliers.SupplierID LEFT OUTER JOIN
                Config ON a.EmployeeID = Config.EmployeeID
ORDER BY a.OrderID DESC"
    ''' <summary>
    ''' Each export gets a new file named from the current Ticks, so repeated exports write separate
    ''' files.
    ''' </summary>
    Private Function toexcel(dt As DataTable) As String

        Try

            ' An empty table creates no file and still returns "Fin".
            If dt.Rows.Count = 0 Then

            Else

                Dim mdbpath As String = String.Format("D:\00客户临时数据\ds_{0}.xlsx", Now.Ticks.ToString())

                Dim strCon As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & mdbpath & ";Extended Properties=""Excel 12.0 Xml;"""
                Dim AdoCon As New OleDb.OleDbConnection(strCon)
                AdoCon.Open()
                Try

                    Dim colfilter As String = ""
                    Dim colfield As String = ""
                    Dim i As Integer = 0
                    ' Every column is declared as ntext, and the bracketed column list is reused
                    ' for each INSERT.
                    While i < dt.Columns.Count

                        colfilter = colfilter + String.Format("[{0}] ntext ,", dt.Columns(i))
                        colfield = colfield + String.Format("[{0}],", dt.Columns(i))

                        i += 1
                    End While
                    If colfilter.Length = 0 Then

                    Else
                        colfilter = colfilter.TrimEnd(",")
                        colfield = colfield.TrimEnd(",")

                        Dim cmd As New OleDb.OleDbCommand(colfilter, AdoCon)
                        Try

                            ' On a new workbook this DELETE fails, and the catch creates Sheet1
                            ' with the column definitions instead.
                            cmd.CommandText = "DELETE FROM [Sheet1$];"
                            cmd.ExecuteNonQuery()

                        Catch ex As Exception


                            colfilter = "CREATE TABLE [Sheet1] (" + colfilter + ")"
                            cmd.CommandText = colfilter
                            cmd.ExecuteNonQuery()

                        End Try

                        Dim datarow(dt.Columns.Count - 1) As Object


                        For Each dr As DataRow In dt.Rows

                            Try
                                colfilter = ""

                                datarow = dr.ItemArray
                                cmd.Parameters.Clear()

                                i = 0
                                While i < dt.Columns.Count


                                    colfilter = colfilter + "?,"
                                    ' OLEDB binds ? placeholders by position, so only the order of
                                    ' added parameters matters. ToString turns DBNull into an
                                    ' empty string.
                                    cmd.Parameters.AddWithValue("@p" & i, datarow(i).ToString())

                                    i += 1
                                End While

                                If colfilter.Length = 0 Then

                                Else
                                    colfilter = colfilter.TrimEnd(",")
                                    cmd.CommandText = "INSERT INTO [Sheet1] (" + colfield + ") VALUES ( " + colfilter + ")"
                                    cmd.ExecuteNonQuery()
                                End If


                            Catch ex As Exception
                                ' A failing row stops the export at that row, and rows inserted
                                ' before it stay in the file.
                                Return "Err1:" + ex.Message
                            End Try




                        Next


                    End If
                Catch ex As Exception
                    Return "Err:" + ex.Message
                Finally
                    ' The connection is closed on both success and the error returns above.
                    AdoCon.Close()
                End Try

            End If

        Catch ex As Exception
            ' The Err0, Err and Err1 prefixes show which Try level caught the failure.
            Return "Err0:" + ex.Message
        Finally

        End Try
        Return "Fin"
    End Function

    Private Sub FormDbviewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        refresh1()


    End Sub

    Private Sub sql_tb(sqlstr As String, DataGridViewx1 As DataGridView)

        Try
            Me.Text = "读取中..."
            ' Rows.Clear throws on a bound grid, so the data source is dropped first and any error
            ' is ignored.
            Try
                DataGridViewx1.DataSource = Nothing
                DataGridViewx1.Rows.Clear()
            Catch ex As Exception

            End Try
            Dim SelectCommand As New SqlCommand(sqlstr, ModuleMain.ConPublic)
            Dim SqlDatAdpt As New SqlDataAdapter  '数据集
            SelectCommand.CommandType = CommandType.Text
            SqlDatAdpt.SelectCommand = SelectCommand
            Dim dt As New DataTable()
            ' If the shared connection is closed, Fill opens it and closes it again afterwards.
            SqlDatAdpt.Fill(dt)
            DataGridViewx1.DataSource = dt

            Me.Text = "记录行数:" & DataGridViewx1.RowCount
            Cursor = System.Windows.Forms.Cursors.Arrow

        Catch ex As Exception
            ' On failure, the message is appended to TextBoxMsg and the title keeps the loading
            ' text.
            TextBoxMsg.Text += vbCrLf + vbCrLf + ex.Message
        End Try


    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        refresh1()
    End Sub
    Private Sub refresh1()

        sql_tb(sqlstrrefresh, DataGridView1)


    End Sub


    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        Try
            ' The row is taken from the current cell, not from the event arguments. Any failure,
            ' such as a missing value, is silently ignored. CInt keeps the concatenated SQL
            ' numeric.
            Dim OrderID As Integer = CInt(Me.DataGridView1.Rows(Me.DataGridView1.CurrentCell.RowIndex).Cells("OrderID").Value)
            Dim SQL2 As String = "SELECT top 2000 *  FROM [Order Details] where [OrderID]=" & OrderID


            sql_tb(SQL2, DataGridView2)
        Catch ex As Exception

        End Try


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Dropping the leading character makes the LIKE match remarks that begin with the shorter
        ' prefix.
        sql_tb(sqlstrrefresh.Replace("新网络订单", "网络订单"), DataGridView1)
    End Sub
End Class
