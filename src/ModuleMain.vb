' Shared database state lives here: ConPublic, the current order id, the employee id and the user
' id, along with the helpers that use it. exp_sql_ConnectionString turns a comma-separated server
' spec into a SQL Server connection string and proves it by opening it once. GetData and
' SQL_quiry1 each open their own connection from ConPublic's connection string, so ConPublic must
' be assigned before either runs. NewOrder inserts an Orders row through SQL_quiry1, can stamp its
' fjson column through fjsonadd, and logs through Set_log_sale. The SaveDetails functions then
' copy product rows into Order Details, using New_OrderID when no id is given.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module ModuleMain
    ''' <summary>
    ''' Its connection string is the template for every query helper. advJSON and Set_log_sale run
    ''' commands on this object directly and open it when it is closed.
    ''' </summary>
    Public ConPublic As SqlClient.SqlConnection
    Public tbOrderBatchTongtool As New DataTable
    ''' <summary>
    ''' Default order id for SaveDetailsII and SaveDetailsPosUnit when their NewOrderID argument is
    ''' 0.
    ''' </summary>
    Public New_OrderID As Int32
    ''' <summary>
    ''' Used as the password when spec field 3 is "v14", and as the replacement password when the
    ''' first connection attempt fails.
    ''' </summary>
    Public PW2014 As String = "SQL_PASSWORD_PLACEHOLDER"
    Public EmployeName As String = ""
    ''' <summary>
    ''' NewOrder converts this text to Int32, so a non-numeric value makes NewOrder return 0.
    ''' </summary>
    Public EmployeID As String = "1"
    ''' <summary>
    ''' Appended to the log text in NewOrder and to the STEP value it writes into fjson.
    ''' </summary>
    Public UidPublic As String = ""
    Public istongtoolDebug As Boolean = False


    Public Class ttPacket
        Public ttPacketStatus As String
        Public trackingNumber As String
        Public carrierOrderId As String
        Public failureReason As String
        Public uploadCarrier As String
        ''' <summary>
        ''' Freight is the only numeric field here; every other field, counts included, is held as
        ''' text.
        ''' </summary>
        Public freight As Double
        Public ttPacketId As String
        Public lastsyncTime As String
        Public salesRecordNumber As String
        Public recipientName As String
        Public recipientAddress1 As String
        Public recipientAddress2 As String
        Public recipientCity As String
        Public recipientPostalCode As String
        Public recipientCountryEnName As String
        Public recipientTelephone As String
        Public skuquantity As String

    End Class
    Public Class ttPickingArray
        Public ttPacketId As String
        ''' <summary>
        ''' The quantity is kept as text, like every field in this holder.
        ''' </summary>
        Public quantity As String
        Public sku As String
        Public productName As String
    End Class

    ''' <summary>
    ''' Shifts each character's ASCII code up by offset when IsEncrypt is set and down otherwise, so
    ''' the same offset reverses it. For example, "A" (65) with offset 5 encrypts to "F" (70), and
    ''' "F" decrypts back to "A". An empty input returns an empty string.
    ''' </summary>
    Public Function IsEncryptString(ByVal EncryptString As String, ByVal offset As Integer, ByVal IsEncrypt As Boolean) As String
        Dim Str As String = String.Empty
        Dim sa As New System.Text.ASCIIEncoding
        For ix As Integer = 0 To EncryptString.Length - 1
            ' ASCIIEncoding turns any non-ASCII character into "?" (63) before the shift, so such
            ' characters do not round-trip.
            Dim ss1 As Byte() = sa.GetBytes(EncryptString(ix).ToString())
            Dim ss As Integer = Convert.ToInt32(ss1(0))
            If IsEncrypt Then
                ss = ss + offset
            Else
                ss = ss - offset
            End If
            Dim newBa(0) As Byte
            ' Convert.ToByte throws when the shifted code leaves 0..255. Decrypting a character
            ' whose code is below offset therefore aborts the whole call. Codes above 127 come
            ' back from GetString as "?".
            newBa(0) = Convert.ToByte(ss)
            Str = Str + sa.GetString(newBa)
        Next
        Return Str
    End Function


    ''' <summary>
    ''' Only a "&amp;pw=" found after position 0 triggers decoding. Everything after the first
    ''' "&amp;pw=" is shifted down by 5 and rejoined, so "host&amp;pw=Fjj" becomes
    ''' "host&amp;pw=Aee". Without the marker, or with it at the very start, the input comes back
    ''' unchanged.
    ''' </summary>
    Public Function enCrakPname(servername As String) As String
        If servername.IndexOf("&pw=") > 0 Then
            Dim str(2) As String
            str(0) = servername.Substring(0, servername.IndexOf("&pw="))
            str(1) = servername.Substring(servername.IndexOf("&pw=") + 4, servername.Length - servername.IndexOf("&pw=") - 4)
            str(1) = IsEncryptString(str(1), 5, False)
            servername = str(0) & "&pw=" & str(1)
        End If
        Return servername
    End Function
    ''' <summary>
    ''' Fetches the URL with an HTTP GET and returns the response body. It returns "F" when no
    ''' network is available or the body is empty, and "WebF" on any exception, which includes the
    ''' error statuses that GetResponse throws for.
    ''' </summary>
    Public Function getRegDDNS(ByVal ip As String) As String
        Try
            If My.Computer.Network.IsAvailable = False Then Return "F"
            Dim wReq As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(ip), System.Net.HttpWebRequest)
            Using wResp As System.Net.HttpWebResponse = CType(wReq.GetResponse(), System.Net.HttpWebResponse)
                Dim respStream As System.IO.Stream = wResp.GetResponseStream()
                ' The body is decoded with the system default encoding, not the one the response
                ' declares.
                Dim respStreamReader As System.IO.StreamReader = New System.IO.StreamReader(respStream, System.Text.Encoding.[Default])
                Dim ResponseText As String = respStreamReader.ReadToEnd()
                respStream.Close()
                If ResponseText.Length = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                    Return "F"
                End If
                Return ResponseText
            End Using
        Catch ex As Exception
            Return "WebF"
        End Try
    End Function
    ''' <summary>
    ''' Field order of ip is server, database (default ds_shop), port (default 1433), password
    ''' selector, instance name (default sqlexpress, where "null" means none) and user (default sa).
    ''' For "srv,shop2,,v14,null" the Data Source becomes "srv\,1433" with catalog shop2 and the
    ''' PW2014 password. On failure it returns "ERROR" when name is non-empty, and otherwise text
    ''' starting with " 连接错误 ". A failed lookup in DDNS mode returns "F" or "WebF" instead.
    ''' </summary>
    Public Function exp_sql_ConnectionString(ByVal DDNS As Boolean, ByVal ip As String, Optional name As String = "") As String
        Try
            Dim s() As String
            ' An empty ip still splits into one empty element, so s(0) always exists.
            s = ip.Split(",")
            Dim serverip As String = ip
            Dim databaseName As String = "ds_shop"
            Dim remort As String = "1433"
            ' A positive RemotePort setting replaces 1433, and a non-empty spec field 2 overrides
            ' both.
            If My.Settings.RemotePort > 0 Then
                remort = My.Settings.RemotePort.ToString
            End If
            Dim pwd As String
            pwd = IsEncryptString("ENCODED_SA_PASSWORD", 5, False)
            Dim sqlName As String = "sqlexpress"
            Dim pcname As String
            Dim MyConnectionString As String = ""
            Dim Username As String = ""

            If s.Length > 0 Then serverip = s(0)
            If s.Length > 1 Then If s(1).Length > 0 Then databaseName = s(1)
            If s.Length > 2 Then If s(2).Length > 0 Then remort = s(2)

            ' "v14" selects PW2014, and "ds" decodes a second built-in value with offset 10. Any
            ' other text longer than two characters is decoded with offset 5, as enCrakPname does.
            ' Shorter text keeps the default password, and a decoding exception leaves the default
            ' in place as well.
            If s.Length > 3 Then
                Try
                    If s(3) = "v14" Then
                        pwd = PW2014
                    ElseIf s(3) = "ds" Then
                        pwd = IsEncryptString("ENCODED_DS_PASSWORD", 10, False)
                    ElseIf s(3).Length > 2 Then
                        pwd = IsEncryptString(s(3), 5, False)
                    End If
                Catch
                End Try
            End If
            ' The single-line Else binds to the innermost If, so "null" clears the instance name,
            ' while an empty field keeps sqlexpress.
            If s.Length > 4 Then If s(4).Length > 0 Then If s(4) <> "null" Then sqlName = s(4) Else If s(4) = "null" Then sqlName = ""

            Username = "sa"
            If s.Length > 5 Then If s(5).Length > 0 Then Username = s(5)

            ' The trace masks the password and always prints User ID=sa, whatever Username holds.
            Debug.Print("链接  : " & serverip & "\" & sqlName & "," & remort & ";Initial Catalog=" & databaseName & ";Persist Security Info=True;User ID=sa;Password=******;Connect Timeout=" & My.Settings.RemoteConnectTimeOut)

            pcname = "\" & sqlName & "," & remort & ";Initial Catalog=" & databaseName & ";Persist Security Info=True;User ID=" & Username & ";Password=" & pwd & ";Connect Timeout=" & My.Settings.RemoteConnectTimeOut
            Dim scb As New SqlConnection

            ' The server field, with any "&pw=" part decoded, is sent to the lookup service. Text
            ' before the first colon of the reply becomes the host, so "abc:1433" yields "abc". A
            ' colon at position 0 is not cut.
            If DDNS Then
                Dim str As String = "http://ddns-service.example/sql/?user=" & enCrakPname(serverip)
                str = getRegDDNS(str)
                If str = "WebF" Or str = "F" Then
                    If name.Length > 0 Then str = "ERROR"
                    Return str
                Else
                    If str.IndexOf(":") > 0 Then str = str.Substring(0, str.IndexOf(":"))
                End If
                scb.ConnectionString = "Data Source=" & str & pcname
            Else
                scb.ConnectionString = "Data Source=" & serverip & pcname
            End If
            ' Lets the UI repaint before the blocking Open below.
            System.Windows.Forms.Application.DoEvents()

            ' Opening and closing once means a string is returned as success only after it has
            ' connected.
            Try
                scb.Open()
                scb.Close()
                MyConnectionString = scb.ConnectionString
            Catch ex As Exception

                ' The retry swaps the password text for PW2014 when the selector was not already
                ' "v14". With fewer than four spec fields, reading s(3) throws, so no retry runs
                ' and the first error is reported.
                Try
                    If s(3) <> "v14" Then
                        scb.ConnectionString = scb.ConnectionString.Replace(pwd, PW2014)
                        scb.Open()
                        scb.Close()
                        MyConnectionString = scb.ConnectionString
                    Else
                        MyConnectionString = " 连接错误 " & ex.Message
                        If name.Length > 0 Then MyConnectionString = "ERROR"
                    End If
                Catch ex2 As Exception
                    MyConnectionString = " 连接错误 " & ex.Message
                    If name.Length > 0 Then MyConnectionString = "ERROR"
                End Try

            End Try
            Return MyConnectionString
        Catch ex As Exception
            Return " 连接错误 " & ex.Message

        End Try
    End Function

    ''' <summary>
    ''' SqlDataAdapter.Fill opens and closes the closed connection itself. Any failure is swallowed
    ''' and the table is returned as it stands, so callers cannot tell an error from an empty
    ''' result. ConPublic is read outside the Try, so an unset ConPublic throws to the caller.
    ''' </summary>
    Public Function GetData(ByVal queryString As String) As DataTable

        Dim connectionString As String = ConPublic.ConnectionString
        Dim dTable As New DataTable()
        Try
            Dim connection As New SqlConnection(connectionString)
            Dim adapter As New SqlDataAdapter(queryString, connection)
            adapter.Fill(dTable)
        Catch ex As Exception
        End Try
        Return dTable
    End Function

    ''' <summary>
    ''' True when the text holds any CJK ideograph in the range U+4E00 to U+9FA5.
    ''' </summary>
    Public Function HasChinese(str As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(str, "[\u4e00-\u9fa5]")
    End Function

    ''' <summary>
    ''' Probes the server for JSON_VALUE on every call. When the probe answers 399,
    ''' "dbo.fn_parsejson(fjson, N'UKEY')" is rewritten as "JSON_VALUE(fjson, N'$.UKEY')". Text
    ''' containing Chinese characters, a failed probe or any error leaves the query unchanged.
    ''' </summary>
    Public Function advJSON(sqlstr1 As String) As String

        Try
            If HasChinese(sqlstr1) Then Return sqlstr1

            If ConPublic.State = ConnectionState.Closed Then ConPublic.Open()
            Dim cmd As New SqlCommand

            cmd.Connection = ConPublic
            cmd.CommandTimeout = 10 * 60
            cmd.CommandText = "SELECT JSON_VALUE('{""EDG"":""399"",""EGG"":""28""}', '$.EDG')"
            cmd.CommandType = CommandType.Text
            Dim result As Object = ""
            Try
                result = cmd.ExecuteScalar()
                If result.ToString = "399" Then
                    sqlstr1 = sqlstr1.Replace("dbo.fn_parsejson(fjson, N'", "JSON_VALUE(fjson, N'$.")
                    Return sqlstr1
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try


        Return sqlstr1

    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. "" comes back when there is no row, for
    ''' NULL, and also when the statement itself fails, because that error is only printed. "false"
    ''' means empty input or a connection failure, and text starting with "错误" marks the remaining
    ''' failures.
    ''' </summary>
    Public Function SQL_quiry1(ByVal Sql_str As String, Optional no_msg As Boolean = False, Optional debugMode As Boolean = False) As String
        If Sql_str.Length = 0 Then Return "false"
        ' IndexOf > 0 means a query that begins with fn_parsejson is not rewritten.
        If Sql_str.IndexOf("fn_parsejson") > 0 Then
            Sql_str = advJSON(Sql_str)
        End If
        If debugMode Then Debug.Print(Sql_str)
        Try
            My.Application.DoEvents()
            Dim cnSQL As SqlConnection
            ' Each call opens a private connection from ConPublic's string and closes it in
            ' Finally. ConPublic is only opened when closed and never runs this command.
            cnSQL = New SqlConnection
            cnSQL.ConnectionString = ConPublic.ConnectionString
            cnSQL.Open()
            Try
                If ConPublic.State = ConnectionState.Closed Then ConPublic.Open()
                Dim cmd As New SqlCommand

                cmd.Connection = cnSQL
                ' CommandTimeout is in seconds: 10 * 60 = 600 s, ten minutes.
                cmd.CommandTimeout = 10 * 60
                cmd.CommandText = Sql_str
                cmd.CommandType = CommandType.Text
                Dim result As Object = ""
                Try
                    result = cmd.ExecuteScalar()
                    ' DBNull also becomes "" through ToString.
                    If result IsNot Nothing Then
                        result = result.ToString()
                    Else
                        result = ""
                    End If
                Catch ex As Exception
                    Debug.Print("SQL_quiry1 ：Err - " & vbCrLf & Sql_str & vbCrLf & ex.Message)
                End Try
                Return result.ToString

            Catch ex As Exception

                ' The exact-text check keeps the drop statement from triggering the repair on
                ' itself. The result of the retried query is discarded, and the original error is
                ' still returned.
                If Sql_str.IndexOf("Vouchers") <> -1 And Sql_str <> "alter table Vouchers drop FK_Vouchers_Orders" Then
                    ' The query is tried again only when the repair itself got through.
                    If Not SQL_quiry1("alter table Vouchers drop FK_Vouchers_Orders").StartsWith("错误") Then SQL_quiry1(Sql_str)
                End If
                Return "错误" & ex.Message
            Finally
                cnSQL.Close()
            End Try
        Catch ex As Exception
            ' Failing to read ConPublic or to open the private connection lands here.
            Return "false"
        End Try
    End Function

    ''' <summary>
    ''' Reads the current JSON through fjsonOrgStr, removes key and key2, then appends key=value,
    ''' and key2=value2 when both are given. For example, {"A":"1","UKEY":"x"} with UKEY="y" becomes
    ''' {"A":"1","UKEY":"y"}. A Nothing value just deletes the key. The result is doubled for quotes
    ''' and substituted for "fjsonnew" in fjsonUpdateStr before that statement runs.
    ''' </summary>
    Public Sub fjsonadd(ByVal key As String, ByVal value As String, ByVal fjsonOrgStr As String, ByVal fjsonUpdateStr As String, Optional key2 As String = Nothing, Optional value2 As String = Nothing)
        Try

            Dim qryint As String = SQL_quiry1(fjsonOrgStr, True)
            Dim jsonSTR As String = ""

            Dim jsonObject As New JObject
            Try

                ' Empty text deserializes to Nothing, and a JSON array fails the cast. Either way
                ' the code starts from a new empty object, so prior content is dropped.
                jsonObject = DirectCast(JsonConvert.DeserializeObject(qryint), JObject)
                If jsonObject IsNot Nothing AndAlso jsonObject.HasValues Then
                    jsonObject.Remove(key)
                    If key2 IsNot Nothing Then
                        jsonObject.Remove(key2)
                    End If
                Else
                    jsonObject = New JObject
                End If

            Catch ex As Exception
                jsonObject = New JObject
            End Try
            If value IsNot Nothing Then jsonObject.Add(New JProperty(key, value))
            If key2 IsNot Nothing And value2 IsNot Nothing Then jsonObject.Add(New JProperty(key2, value2))
            jsonSTR = JsonConvert.SerializeObject(jsonObject)
            SQL_quiry1(fjsonUpdateStr.Replace("fjsonnew", jsonSTR.Replace("'", "''")))

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a placeholder Orders row and returns its new OrderID. The id comes back as scalar
    ''' text from SQL_quiry1 and is converted to Integer on return. A non-numeric result makes that
    ''' conversion throw, so 0 is returned after the log call has already run.
    ''' </summary>
    Public Function NewOrder(Optional ByVal Remark1 As String = "新网络订单", Optional ByVal Remark2 As String = "生成网络订单号", Optional ByVal OrderOnlineTxt As String = "") As Integer
        Try
            Dim CustomderID As Integer = 1
            Dim EmployeeID As Int32 = EmployeID
            Dim Status As Integer = 0
            Dim ShipVia As Integer = 0 'ShipVia 0网络订单 1采购订单 2 POS单 3 外来订单
            Dim UnitPricePuchase As Double = 0
            Dim UnitPrice As Double = 0
            Dim PriceBase As Double = 0
            Dim PriceIncTax As Double = 0
            Dim Bultos2nd As Double = 0
            Dim Bultos As Double = 0
            Dim QuantityPerUnit2nd As Double = 0
            ' False only when (LockTaxStyle or INVOICE_PERCENT = 100) holds together with
            ' DefaultTaxType = 1. Every other case gives True.
            Dim DefaultTaxInclude As Boolean = IIf((My.Settings.LockTaxStyle Or My.Settings.INVOICE_PERCENT = 100) And My.Settings.DefaultTaxType = 1, False, True)
            Dim QuantityPerUnit As Double = 0
            Dim Purchase As Double = 0
            Dim Purchase2 As Double = 0
            Dim changeValue As Double = 0
            Dim changeValue2 As Double = 0
            Dim SubTotal As Double = 0
            Dim Discount As Double = 0
            Dim Quantity As Int32 = 0
            Dim OrderDateTxt As String = ""
            Dim RequiredDateTxt As String = ""
            Try
                ' The order date is date-only text unless OrderSaveTime adds hours and minutes.
                OrderDateTxt = Format(Now, "yyyy-M-d")
                If My.Settings.OrderSaveTime Then OrderDateTxt = Format(Now, "yyyy-M-d H:mm")
            Catch ex As Exception

            End Try
            Dim RequiredTemp As Date

            Try
                ' Converting formatted text back to Date depends on the culture. If it fails, the
                ' fallback still produces the current time to the minute.
                RequiredTemp = Format(Now, "yyyy-M-d H:mm")
                RequiredDateTxt = Format(RequiredTemp, "yyyy-M-d H:mm")
            Catch ex As Exception
                RequiredDateTxt = Format(Now, "yyyy-M-d H:mm")
            End Try

            Dim ShipName As String = ""
            Dim ShipAddress As String = ""
            Dim ShipCity As String = ""
            Dim computerName As String = ""
            Dim ShipPostalCode As String = ""
            Try
                computerName = My.Computer.Name
            Catch ex As Exception
            End Try
            Try
                ShipCity = "服务中"
            Catch ex As Exception
            End Try

            Try
                ShipAddress = Remark1
            Catch ex As Exception

            End Try

            Dim strSubTotal As String = SubTotal.ToString
            Dim strUnitPricePuchase As String = UnitPricePuchase.ToString
            Dim strUnitPrice As String = UnitPrice.ToString
            Dim strchangeValue2 As String = changeValue2.ToString
            Dim strPriceBase As String = PriceBase.ToString
            Dim strPriceIncTax As String = PriceIncTax.ToString
            Dim strbultos2nd As String = Bultos2nd.ToString
            Dim strbultos As String = Bultos.ToString
            Dim strQuantityPerUnit2nd As String = QuantityPerUnit2nd.ToString
            Dim strQuantityPerUnit As String = QuantityPerUnit.ToString
            Dim strPurchase As String = Purchase.ToString
            Dim strPurchase2 As String = Purchase2.ToString
            Dim strchangeValue As String = changeValue.ToString
            ' DefaultTaxType applies when INVOICE_PERCENT is 100 or TaxTypeToAllType is set.
            ' Otherwise the tax type is 0.
            Dim TaxType_new As Int32 = IIf(My.Settings.INVOICE_PERCENT = 100 Or My.Settings.TaxTypeToAllType, My.Settings.DefaultTaxType, 0)

            Try
                ' Swaps a comma decimal separator for a dot, so numbers placed into the SQL text
                ' parse under cultures that write decimals with a comma.
                strSubTotal = SubTotal.ToString.Replace(",", ".")
                strUnitPricePuchase = UnitPricePuchase.ToString.Replace(",", ".")
                strUnitPrice = UnitPrice.ToString.Replace(",", ".")
                strPriceBase = PriceBase.ToString.Replace(",", ".")
                strPriceIncTax = PriceIncTax.ToString.Replace(",", ".")
                strbultos2nd = Bultos2nd.ToString.Replace(",", ".")
                strbultos = Bultos.ToString.Replace(",", ".")
                strQuantityPerUnit2nd = QuantityPerUnit2nd.ToString.Replace(",", ".")
                strQuantityPerUnit = QuantityPerUnit.ToString.Replace(",", ".")
                strPurchase = Purchase.ToString.Replace(",", ".")
                strPurchase2 = Purchase2.ToString.Replace(",", ".")
                strchangeValue2 = changeValue2.ToString.Replace(",", ".")
                strchangeValue = changeValue.ToString.Replace(",", ".")

            Catch ex As Exception

            End Try

            ' Overwrites the earlier "服务中" with a lock marker that names this machine.
            ShipCity = "锁定中" & computerName
            ' Values bind by position, not by variable name. Status receives the lock text,
            ' ShipAddress the computer name, Remark the Remark1 argument, TaxInclude the
            ' DefaultTaxInclude flag and TaxType the computed tax type. The trailing "select
            ' scope_identity()" makes the new OrderID the scalar result.
            Dim strSQL As String = "INSERT INTO [Orders] ([CustomerID], [EmployeeID], [OrderDate],  [Final], [Status],  [FacturaID], [AlbaranID], [RequiredDate],  [ShipName], [ShipAddress],   [Remark],  [SubTotal], [ValueAddTax], [Receivd], [PayMode], [Cash], [VISA],  [PayOthers], [TaxInclude],  [Profits], [TaxC], [PriceBase],  [PriceIncTax], [AttachTax],[ShipPostalCode],[Discount],[Bank],[TaxType]) VALUES ( " & CustomderID & "," & EmployeeID & ",N'" & OrderDateTxt & "',N'" & ShipName.Replace("'", "''") & "',N'" & ShipCity.Replace("'", "''") & "'," & Status & "," & ShipVia & ",N'" & RequiredDateTxt & "',N'" & strSubTotal & "',N'" & computerName.Replace("'", "''") & "',N'" & ShipAddress.Replace("'", "''") & "',N'" & strUnitPricePuchase & "'," & strUnitPrice & "," & strPriceBase & ",N'" & ShipPostalCode.Replace("'", "''") & "'," & strPriceIncTax & "," & strbultos2nd & "," & strbultos & ",N'" & DefaultTaxInclude & "'," & strQuantityPerUnit & "," & strPurchase & "," & strPurchase2 & "," & strchangeValue & "," & strchangeValue2 & ",N'" & Quantity & "'," & Discount & "," & strQuantityPerUnit2nd & "," & TaxType_new & ") select scope_identity()"
            Dim Ordersqry As String = SQL_quiry1(strSQL, True)

            If My.Settings.OrderCheckStockInDefaultAlmacen Then
                ' Writes UKEY as a server-time reference ending in "S" and STEP as "新单" plus
                ' UidPublic.
                fjsonadd("UKEY", 新参考号("S"), "SELECT fjson FROM Orders where  OrderID =" & Ordersqry, " UPDATE Orders SET fjson = N'fjsonnew'  WHERE ([OrderID] = " & Ordersqry & ")", "STEP", "新单" & UidPublic)
            End If

            Set_log_sale(Ordersqry, "(" & My.Computer.Name & ")" & UidPublic & " {生成网络订单号}", 0)
            Return Ordersqry
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Always returns "", so the debug text in Set_log_sale starts with a line break.
    ''' </summary>
    Function dsDebug(Optional ByVal fun As String = "") As String
        Return ""
    End Function
    ''' <summary>
    ''' Appends an audit row to Sys_log_All, creating the table when it is missing, and returns "ok"
    ''' or "false". With MainNoDateTime set, nothing is written and "false" is returned.
    ''' </summary>
    Public Function Set_log_sale(ByVal OrderID As String, ByVal EmployyeAndStatus As String, ByVal SubTotal As Double) As String
        Try
            If My.Settings.DebugDispSQL Then config_log(dsDebug() & vbCrLf & EmployyeAndStatus)
            If My.Settings.MainNoDateTime Then Return "false"
            Dim SQLNOW As String = Format(Now, "yyyy-M-d H:mm:ss")

            ' If Open throws, the outer Catch returns "false" rather than looping again.
            Do While ConPublic.State = ConnectionState.Closed
                ConPublic.Open()
            Loop

            Dim cmd As New SqlCommand
            cmd.Connection = ConPublic
            cmd.CommandTimeout = 10 * 60

            Try
                cmd.CommandText = "if NOT exists(select * from sysobjects where name= N'Sys_log_All') CREATE TABLE [Sys_log_All]([ID] [int] IDENTITY(1,1) NOT NULL,[OrderID] [int] NULL,[OrderDate] [datetime] NULL,[Employye] [ntext] NULL,[SubTotal] [money] NULL) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "INSERT INTO Sys_log_All ([OrderID],[OrderDate],[Employye],[SubTotal]) VALUES (@OrderID,@OrderDate,@Employye,@SubTotal)"
                cmd.Parameters.Clear()
                ' OrderID is sent as text and converted by the server, so a non-numeric id fails
                ' the insert and falls into the Catch.
                cmd.Parameters.AddWithValue("@OrderID", OrderID)
                ' The timestamp goes over as "yyyy-M-d H:mm:ss" text for the server to convert to
                ' datetime.
                cmd.Parameters.AddWithValue("@OrderDate", SQLNOW)
                ' Single quotes are stripped on this path only. The fallback insert below keeps
                ' them.
                cmd.Parameters.AddWithValue("@Employye", EmployyeAndStatus.Replace("'", ""))
                cmd.Parameters.AddWithValue("@SubTotal", SubTotal)
                cmd.ExecuteNonQuery()

                If My.Settings.DebugDispSQL Then config_log("[单据号] " & OrderID & " [信息] " & EmployyeAndStatus)
                Return "ok"
            Catch ex As Exception
                Try
                    ' This CREATE has no existence check. When the table already exists it throws,
                    ' and the call returns "false".
                    cmd.CommandText = "CREATE TABLE [Sys_log_All]([ID] [int] IDENTITY(1,1) NOT NULL,[OrderID] [int] NULL,[OrderDate] [datetime] NULL,[Employye] [ntext] NULL,[SubTotal] [money] NULL) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "INSERT INTO Sys_log_All ([OrderID],[OrderDate],[Employye],[SubTotal]) VALUES (@OrderID,@OrderDate,@Employye,@SubTotal)"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@OrderID", OrderID)
                    cmd.Parameters.AddWithValue("@OrderDate", SQLNOW)
                    cmd.Parameters.AddWithValue("@Employye", EmployyeAndStatus)
                    cmd.Parameters.AddWithValue("@SubTotal", SubTotal)
                    cmd.ExecuteNonQuery()
                    Return "ok"
                Catch ex2 As Exception
                    Return "false"
                End Try
            Finally
            End Try
        Catch ex As Exception
            Return "false"
        End Try
    End Function
    ''' <summary>
    ''' 生成订单参考号
    ''' </summary>
    Public Function 新参考号(attTxt As String) As String
        ' Style 121 server time, with dashes and colons removed and the space turned into ".",
        ' gives the shape "yyyymmdd.hhmmss.mmm", followed by attTxt. When the query yields
        ' nothing, only attTxt remains.
        Return SQL_quiry1("select REPLACE(REPLACE(REPLACE(CONVERT(VARCHAR(24), GETDATE(), 121), '-', ''), ' ', '.'), ':', '')", True) & attTxt
    End Function

    ''' <summary>
    ''' Copies the first Products row whose BarCode or UserCode equals the code into Order Details
    ''' for the order. It returns True whatever happens, because SQL_quiry1 reports failures only in
    ''' its return text, which is ignored.
    ''' </summary>
    Public Function SaveDetailsII(ByVal SQL_BarCode As String, ByVal SQL_Quantity As Int32, Optional SQL_Bultos As Int32 = 0, Optional SQL_Bultos2nd As Int32 = 0, Optional NewOrderID As Int32 = 0, Optional useUsercode As Boolean = False, Optional suptype As Int32 = 2) As Boolean
        If NewOrderID = 0 Then NewOrderID = New_OrderID
        Dim strBaoSan As String = ""
        ' When suptype > 0, both package counts at 0 prefix the name with "【散】". Bultos > 0 with
        ' Bultos2nd = 0 prefixes "【包】", and any other combination adds nothing. suptype defaults
        ' to 2 here but to 0 in SaveDetailsPosUnit.
        If suptype > 0 Then
            If SQL_Bultos = 0 And SQL_Bultos2nd = 0 Then
                strBaoSan = "N'【散】' + "
            ElseIf SQL_Bultos > 0 And SQL_Bultos2nd = 0 Then
                strBaoSan = "N'【包】' + "
            End If
        End If
        Dim WhereDirection As String = "(BarCode = N'" & SQL_BarCode.Replace("'", "''") & "') or (UserCode = N'" & SQL_BarCode.Replace("'", "''") & "')"

        Dim strSQL As New System.Text.StringBuilder
        ' The package counts are computed in SQL, so 24 with QuantityPerUnit 6 stores Bultos 4. A
        ' zero QuantityPerUnit or QuantityPerUnit2nd makes the insert fail without notice.
        strSQL.Append("INSERT INTO [Order Details] ([OrderID] ,[ProductID],[BarCode],[UserCode],[ProductName],[UnitPricePuchase],[UnitPrice],[QuantityPerUnit2nd],[QuantityPerUnit],[Quantity],[Discount],[Tax],[Bultos2nd],[Bultos]) Select TOP(1) " & NewOrderID & " AS OrderID, ProductID, BarCode, UserCode, " & strBaoSan & "ProductName as ProductName , PricePurchase AS UnitPricePuchase,UnitPrice, QuantityPerUnit2nd, QuantityPerUnit, " & SQL_Quantity & " AS Quantity, Discount ,Tax," & SQL_Quantity & "/QuantityPerUnit2nd as [Bultos2nd], " & SQL_Quantity & "/QuantityPerUnit AS [Bultos] " & " FROM Products " & " WHERE " & WhereDirection & ";")
        SQL_quiry1(strSQL.ToString)
        Return True
    End Function
    Public Function SaveDetailsPosUnit(ByVal SQL_BarCode As String, ByVal SQL_Quantity As Int32, Optional SQL_Bultos As Int32 = 0, Optional SQL_Bultos2nd As Int32 = 0, Optional NewOrderID As Int32 = 0, Optional useUsercode As Boolean = False, Optional suptype As Int32 = 0) As Boolean

        If NewOrderID = 0 Then NewOrderID = New_OrderID
        Dim add_UserDefined As String = ""

        ' "8412345{red}" looks up "8412345" and prefixes the product name with "{red}". A value
        ' ending in "}" with no "{" is looked up as it is.
        If SQL_BarCode.EndsWith("}") AndAlso SQL_BarCode.IndexOf("{") >= 0 Then
            Dim barcyt As String = SQL_BarCode
            SQL_BarCode = barcyt.Substring(0, SQL_BarCode.IndexOf("{"))
            ' The suffix is whatever remains after deleting the code text from the full value. It
            ' is quoted so SQL concatenates it ahead of any 【散】/【包】 prefix and ProductName.
            add_UserDefined = "N'" & barcyt.Replace(SQL_BarCode, "").Replace("'", "''") & "' + "
        End If

        Dim strBaoSan As String = ""
        If suptype > 0 Then
            If SQL_Bultos = 0 And SQL_Bultos2nd = 0 Then
                strBaoSan = "N'【散】' + "
            ElseIf SQL_Bultos > 0 And SQL_Bultos2nd = 0 Then
                strBaoSan = "N'【包】' + "
            End If
        End If
        Dim WhereDirection As String = "(BarCode = N'" & SQL_BarCode.Replace("'", "''") & "') or (UserCode = N'" & SQL_BarCode.Replace("'", "''") & "')"

        Dim strSQL As New System.Text.StringBuilder
        strSQL.Append("INSERT INTO [Order Details] ([OrderID] ,[ProductID],[BarCode],[UserCode],[ProductName],[UnitPricePuchase],[UnitPrice],[QuantityPerUnit2nd],[QuantityPerUnit],[Quantity],[Discount],[Tax],[Bultos2nd],[Bultos]) Select TOP(1) " & NewOrderID & " AS OrderID, ProductID, BarCode, UserCode, " & add_UserDefined & strBaoSan & "ProductName as ProductName , PricePurchase AS UnitPricePuchase,UnitPrice, QuantityPerUnit2nd, QuantityPerUnit, " & SQL_Quantity & " AS Quantity, Discount ,Tax," & SQL_Quantity & "/QuantityPerUnit2nd as [Bultos2nd], " & SQL_Quantity & "/QuantityPerUnit AS [Bultos] " & " FROM Products " & " WHERE " & WhereDirection & ";")
        SQL_quiry1(strSQL.ToString)
        Return True
    End Function
    Public Sub config_log(ByVal info As String, Optional write As Boolean = True)
        If My.Settings.DebugDispSQL Then
        End If

    End Sub
    Public Sub ShowMessage(ByVal message As String)

    End Sub
    ' Mono's shell-execute does not hand a folder or URL on to the desktop's opener, so there xdg-open is started itself.
    Public Sub OpenWithDesktop(ByVal target As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' Quoting keeps a target containing spaces as a single argument to xdg-open.
            Process.Start("xdg-open", """" & target & """")
        Else
            Process.Start(target)
        End If
    End Sub


End Module
