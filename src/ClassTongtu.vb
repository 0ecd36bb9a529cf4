' Fetches orders from the order API, parses each package and its picking lines into shared lists
' and into ModuleMain.tbOrderBatchTongtool, and posts status changes back for single packages.
' Every request wraps its payload as a JSON object holding the token and a data object, serialises
' it, URL-encodes it and sends it as the single form field q, so API_token must be set before any
' call. The two writeback functions reduce each reply to its ack and error text. LogBuffer,
' ALttPacket and ALttPickingArray are shared and only appended to in this class, so repeated
' fetches accumulate entries.
Imports System.Text
Imports Newtonsoft
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

Public Class ClassTongtu

    ''' <summary>
    ''' 通途token
    ''' </summary>
    Public Shared API_token As String
    Public Shared API_URL As String = "http://openapi.tongtool.com"
    Public Shared API_getOrder As String = "/process/resume/package/admin/getOrder"
    Public Shared API_writebackOrder As String = "/process/resume/package/admin/writebackOrder"
    Public Shared API_writebackPackageStatus As String = "/process/resume/package/admin/writebackPackageStatus"

    ''' <summary>
    ''' Never cleared in this class, so each returned log also holds the text of every earlier call.
    ''' </summary>
    Public Shared LogBuffer As New StringBuilder
    ''' <summary>
    ''' Filled by ttCheckNew with one ttPacket per parsed package; entries from earlier fetches
    ''' stay.
    ''' </summary>
    Public Shared ALttPacket As New ArrayList
    ''' <summary>
    ''' Receives one Add per picking line parsed by ttCheckNew.
    ''' </summary>
    Public Shared ALttPickingArray As New ArrayList


    ''' <summary>
    ''' 记录Log
    ''' </summary>
    Public Shared Sub Log(ByVal i As String)
        ' AppendLine adds the platform newline, so each message takes its own line in the returned
        ' buffer.
        LogBuffer.AppendLine(i)
    End Sub

    ''' <summary>
    ''' 获取通途新订单
    ''' </summary>
    Public Shared Function ttCheckNew(ByVal status As String) As StringBuilder
        ' Builds the getOrder request, posts it and rebuilds the order table from the reply. The
        ' return value is the shared LogBuffer itself, holding this call's messages after those of
        ' earlier calls.
        Log("获取订单信息：")
        'status =WAIT_DISPLAY (代发货), SEND_CONFIRM (代确认),WAIT_PICKING(等待JOC拣货),WAIT_PAY(代付款),WAIT_NEGOTIATION(等待协商),WAIT_WAYBILL(等待打印运单),WAIT_UPLOAD(等待上传物流商系统)~~

        Dim wStatus As String = IIf(status = "", Nothing, status)

        ' The since value is fixed. limit stays Nothing and, like an empty status turned into
        ' Nothing above, serialises as JSON null rather than as an empty string.
        Dim since As String = "2011-11-11 14:49"
        Dim limit As String = Nothing


        Dim jo1 As JObject = New JObject
        jo1.Add(New JProperty("limit", limit)) '可选，分批请求，查询的最大数量，默认1000，最大数量10000
        jo1.Add(New JProperty("orderStatus", wStatus)) '可选，订单状态
        jo1.Add(New JProperty("since", since))
        ' The posted JSON has the shape {token, data:{limit, orderStatus, since}}.
        Dim jReqOrder As JObject = New JObject
        jReqOrder.Add(New JProperty("token", API_token))
        jReqOrder.Add(New JProperty("data", jo1))
        Dim strreqOrder = JsonConvert.SerializeObject(jReqOrder)
        Dim result As String = WebRequestPost.postRequest(API_URL & API_getOrder, "q=" & Net.WebUtility.UrlEncode(strreqOrder), "Accept-Language:cn")

        Log("通途返回信息：" + result)

        ' Any exception while parsing is caught and logged, which abandons the rest of the reply
        ' but keeps rows already added. This includes a reply that is not a JSON object, or a
        ' package missing one of the keys read below: indexing a missing key yields Nothing, and
        ' ToString then throws.
        Try
            Dim jo As JObject = JsonConvert.DeserializeObject(result)
            ' The table is replaced only for a non-empty reply object; otherwise the previous
            ' table is left in place, rows and all.
            If jo IsNot Nothing And jo.HasValues Then
                ' A fresh DataTable has no columns, so InitOrderBatchColumns always adds all
                ' sixteen here.
                ModuleMain.tbOrderBatchTongtool = New DataTable
                InitOrderBatchColumns()
                ' data is read as an array of groups, each with its own orderArray of packages,
                ' hence the two nested loops.
                Dim jarr As JArray = JsonConvert.DeserializeObject(jo("data").ToString)
                If jarr IsNot Nothing AndAlso jarr.HasValues Then
                    For Each j In jarr

                        Dim jarrOrder As JArray = JsonConvert.DeserializeObject(j("orderArray").ToString)
                        If jarrOrder IsNot Nothing AndAlso jarrOrder.HasValues Then

                            For Each jo2 In jarrOrder
                                Log("ttPacketId  :   " & jo2("ttPacketId").ToString)
                                Log("lastsyncTime  :   " & jo2("lastsyncTime").ToString)
                                Log("ttPacketStatus  :   " & jo2("ttPacketStatus").ToString)

                                Dim ttpacket As New ttPacket

                                ' Every field is read with ToString, so a JSON null comes through
                                ' as an empty string.
                                ttpacket.ttPacketId = jo2("ttPacketId").ToString
                                ttpacket.trackingNumber = jo2("trackingNumber").ToString
                                ttpacket.carrierOrderId = jo2("carrierOrderId").ToString
                                ttpacket.ttPacketStatus = jo2("ttPacketStatus").ToString
                                ttpacket.lastsyncTime = jo2("lastsyncTime").ToString
                                ttpacket.salesRecordNumber = jo2("salesRecordNumber").ToString
                                ttpacket.recipientName = jo2("recipientName").ToString
                                ttpacket.recipientAddress1 = jo2("recipientAddress1").ToString
                                ttpacket.recipientAddress2 = jo2("recipientAddress2").ToString
                                ttpacket.recipientCity = jo2("recipientCity").ToString
                                ttpacket.recipientPostalCode = jo2("recipientPostalCode").ToString
                                ttpacket.recipientCountryEnName = jo2("recipientCountryEnName").ToString
                                ttpacket.recipientTelephone = jo2("recipientTelephone").ToString


                                Dim pickingArray As New ttPickingArray
                                Dim jarrSku As JArray = JsonConvert.DeserializeObject(jo2("pickingArray").ToString)
                                If jarrSku IsNot Nothing AndAlso jarrSku.HasValues Then
                                    For Each j3 In jarrSku

                                        pickingArray.ttPacketId = jo2("ttPacketId").ToString
                                        pickingArray.quantity = j3("quantity").ToString
                                        pickingArray.sku = j3("sku").ToString
                                        pickingArray.productName = j3("productName").ToString
                                        Log("sku  :   " & pickingArray.sku & " [" & pickingArray.productName & "] x " & pickingArray.quantity)
                                        ALttPickingArray.Add(pickingArray)

                                        ' Each picking line appends quantity, x, sku and a comma.
                                        ' For 2 of A1 and 1 of B2 this builds 2xA1,1xB2, which
                                        ' becomes 2xA1,1xB2 once the trailing comma is cut below.
                                        ttpacket.skuquantity += pickingArray.quantity & "x" & pickingArray.sku & ","

                                    Next
                                Else
                                    Log("不存在有效订单详单。")
                                End If
                                ' Removes the final comma. Len returns 0 for Nothing, so a package
                                ' without picking lines keeps skuquantity as ttPacket initialised
                                ' it.
                                If Len(ttpacket.skuquantity) > 2 Then ttpacket.skuquantity = ttpacket.skuquantity.Remove(ttpacket.skuquantity.Length - 1, 1)
                                ' The row below must list its 16 values in the column order of
                                ' InitOrderBatchColumns; only WAIT_UPLOAD packets get 导入 in
                                ' the first column.
                                ALttPacket.Add(ttpacket)

                                '赋值到Datatable
                                ModuleMain.tbOrderBatchTongtool.Rows.Add(IIf(ttpacket.ttPacketStatus = "WAIT_UPLOAD", "导入", ""), ttpacket.ttPacketId, ttpacket.trackingNumber _
                                                                         , ttpacket.ttPacketStatus, ttpacket.lastsyncTime, ttpacket.carrierOrderId, ttpacket.recipientName, ttpacket.recipientAddress1 _
                                                                         , ttpacket.recipientAddress2, ttpacket.recipientCity, ttpacket.recipientPostalCode, ttpacket.recipientCountryEnName _
                                                                         , ttpacket.recipientTelephone, ttpacket.skuquantity, ttpacket.salesRecordNumber, jo2("platformId").ToString)

                                Log("======================")
                            Next
                        Else
                            ' The position markers tell which level was empty: 01 the reply
                            ' object, 02 its data array, 03 one group's orderArray.
                            Log("不存在有效订单。位置03")
                        End If
                    Next

                Else
                    Log("不存在有效订单。位置02")
                End If
            Else
                Log("不存在有效订单。位置01")
            End If
            Log("获取订单信息处理完成")
            Log("======================")
        Catch ex As Exception
            Log(" ERR: " & ex.Message)
        End Try

        ' Returned even after an error, so callers always get the log. The parsed orders
        ' themselves are in the table and the shared lists.
        Return LogBuffer
    End Function

    ''' <summary>
    ''' 初始化Datatable结构
    ''' </summary>
    Public Shared Sub InitOrderBatchColumns()
        ' ModuleMain.tbOrderBatchTongtool must already exist, because its Columns collection is
        ' read first. A table that already has columns is left untouched.
        If ModuleMain.tbOrderBatchTongtool.Columns.Count = 0 Then
            Dim strArray As String() = {"操作", "通途内部号", "跟踪号", "包裹状态", "最后更新时间", "物流商系统单号", "收件人姓名", "收件人街道", "收件人街道2", "收件人城市", "收件人邮编", "收件人国家", "收件人电话", "货号x数量", "通途订单号", "平台类型"}
            For i As Integer = 0 To strArray.Length - 1
                Dim column As DataColumn = New DataColumn()
                ' Every column is typed String, so every row value is stored as text.
                column.DataType = GetType(String)
                column.ColumnName = strArray(i)
                ModuleMain.tbOrderBatchTongtool.Columns.Add(column)
            Next
        End If
    End Sub


    ''' <summary>
    ''' 备货失败回写通途状态
    ''' </summary>
    ''' <param name="ttPacketId">通途包裹id</param>
    ''' <param name="orderStatus">新的订单状态</param>
    ''' <param name="trackingNumber">新的跟踪号</param>
    ''' <param name="failureReason">失败原因</param>
    ''' <param name="logisticsSysId">物流系统的运单号</param>
    ''' <param name="uploadCarrier">物流渠道名称</param>
    Public Shared Function ttWritebackOrder(ByVal ttPacketId As String, Optional ByVal orderStatus As String = "A", _
                                            Optional ByVal trackingNumber As String = Nothing, Optional ByVal failureReason As String = Nothing, _
                                            Optional ByVal logisticsSysId As String = Nothing, Optional ByVal uploadCarrier As String = Nothing)

        ' Debug.Print writes only in debug builds and does not reach LogBuffer.
        Debug.Print("回写 [A 已在物流公司系统下单]到通途")

        ' data starts with the package id and the status code. Each optional field is added only
        ' when its argument is not Nothing, so an omitted argument leaves the key out while an
        ' empty string is still sent.
        Dim jo1 As JObject = New JObject
        jo1.Add(New JProperty("ttPacketId", ttPacketId))
        jo1.Add(New JProperty("statusChange", orderStatus)) '必须，回写状态 A 表示已经在物流商系统下单, U 表示上传出错

        If trackingNumber IsNot Nothing Then
            jo1.Add(New JProperty("trackingNumber", trackingNumber)) '可选，新的跟踪号，过程中获取的真实跟踪号
        End If
        If failureReason IsNot Nothing Then
            jo1.Add(New JProperty("failureReason", failureReason)) '可选，失败原因
        End If
        If logisticsSysId IsNot Nothing Then
            jo1.Add(New JProperty("logisticsSysId", logisticsSysId)) '可选，物流系统的运单号
        End If

        If uploadCarrier IsNot Nothing Then
            jo1.Add(New JProperty("uploadCarrier", uploadCarrier)) '可选，物流渠道名称，会自动根据物流渠道创建物流商，不需要手工预先创建。 (该参数与createWayBill中的createCarrier需要同样的渠道名称)
        End If

        Dim jo As JObject = New JObject
        jo.Add(New JProperty("token", API_token))
        jo.Add(New JProperty("data", jo1))
        Dim strResultA = JsonConvert.SerializeObject(jo)

        ' Posted the same way as the order query: the token and data JSON, URL-encoded, goes into
        ' the q form field.
        Dim resultA As String = WebRequestPost.postRequest(API_URL & API_writebackOrder, "q=" & Net.WebUtility.UrlEncode(strResultA), "Accept-Language:cn")
        Debug.Print("通途返回信息：" + resultA)

        ' A successful parse returns ack and errorMessage joined by three spaces. A reply that is
        ' not a JSON object, or lacks either key, falls into the empty Catch and ends as Failure.
        Try
            Dim jores As JObject = JsonConvert.DeserializeObject(resultA)
            If jores IsNot Nothing And jores.HasValues Then
                Return jores("ack").ToString & "   " & jores("errorMessage").ToString
            End If
        Catch ex As Exception
        End Try
        Return "Failure"
    End Function


    ''' <summary>
    ''' Reports a package as delivered, with optional freight, weight and currency, and returns the
    ''' reply text in the same way as ttWritebackOrder.
    ''' </summary>
    Public Shared Function ttwritebackPackageStatus(ByVal ttPacketId As String, Optional ByVal freight As Double = 0, Optional ByVal weight As Double = 0, _
                                           Optional ByVal currency As String = "EUR")
        Debug.Print("回写 [包裹状态信息重量运费]")

        ' The status sent is fixed; callers cannot choose another.
        Dim packetStatus As String = "delivered"

        Dim jo1 As JObject = New JObject
        jo1.Add(New JProperty("ttPacketId", ttPacketId))
        jo1.Add(New JProperty("packetStatus", packetStatus)) '必须，包裹状态
        ' Zero stands for not given: a freight or weight of 0 is left out of the request rather
        ' than sent as 0.
        If freight <> 0 Then
            jo1.Add(New JProperty("freight", freight)) '可选，运费
        End If
        If weight <> 0 Then
            ' weight is multiplied by 1000 before sending, so a caller's 0.25 goes out as 250.
            jo1.Add(New JProperty("weight", weight * 1000)) '可选，重量
        End If
        ' currency defaults to EUR and is left out only when a caller passes Nothing explicitly.
        If currency IsNot Nothing Then
            jo1.Add(New JProperty("currency", currency)) '可选，货币
        End If

        Dim jo As JObject = New JObject
        jo.Add(New JProperty("token", API_token))
        jo.Add(New JProperty("data", jo1))
        Dim strResultA = JsonConvert.SerializeObject(jo)

        Dim resultA As String = WebRequestPost.postRequest(API_URL & API_writebackPackageStatus, "q=" & Net.WebUtility.UrlEncode(strResultA), "Accept-Language:cn")
        Debug.Print("通途返回信息：" + resultA)

        ' Reply handling matches ttWritebackOrder: ack and errorMessage joined by three spaces, or
        ' Failure when the reply cannot be parsed or lacks a key.
        Try
            Dim jores As JObject = JsonConvert.DeserializeObject(resultA)
            If jores IsNot Nothing And jores.HasValues Then
                Return jores("ack").ToString & "   " & jores("errorMessage").ToString
            End If
        Catch ex As Exception
        End Try
        Return "Failure"


    End Function


End Class
