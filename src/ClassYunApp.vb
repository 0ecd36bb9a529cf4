' Fetches orders from a second order service, maps them onto the same ttPacket and ttPickingArray
' objects and the shared ModuleMain.tbOrderBatchTongtool table used for the first service, and
' writes a new status back for a single order. Unlike ClassTongtu, requests go out as plain form
' fields rather than a JSON body in q, while replies are still parsed as JSON. YunAppCheckNew
' rebuilds the table with the same sixteen-column layout and returns the shared LogBuffer. The
' writeback returns the reply's status and msg text, or Failure.
Imports System.Text
Imports Newtonsoft
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

Public Class ClassYunApp

    ''' <summary>
    ''' YunApp token
    ''' </summary>
    Public Shared API_token As String
    Public Shared API_URL As String = "http://www2.orderapi.example"
    Public Shared API_getOrder As String = "/getOrderList.do"
    ''' <summary>
    ''' YunAppWritebackOrder posts order status updates to this path.
    ''' </summary>
    Public Shared API_writebackPackageStatus As String = "/updateOrderList.do"

    ''' <summary>
    ''' This log buffer is separate from ClassTongtu.LogBuffer, and this class never clears it.
    ''' </summary>
    Public Shared LogBuffer As New StringBuilder
    ''' <summary>
    ''' Appended to by YunAppCheckNew and never cleared here; separate from the lists in
    ''' ClassTongtu.
    ''' </summary>
    Public Shared ALttPacket As New ArrayList
    Public Shared ALttPickingArray As New ArrayList


    ''' <summary>
    ''' 初始化Datatable结构
    ''' </summary>
    Public Shared Sub YunAppInitOrderBatchColumns()
        ' Each fetch function assigns a new table and then calls its own column setup, so the
        ' column names shown depend on which service was fetched last. Row values are matched to
        ' columns by position.
        If ModuleMain.tbOrderBatchTongtool.Columns.Count = 0 Then
            Dim strArray As String() = {"操作", "内部号", "跟踪号", "包裹状态", "最后更新时间", "物流商系统单号", "收件人姓名", "收件人街道", "收件人街道2", "收件人城市", "收件人邮编", "收件人国家", "收件人电话", "货号x数量", "订单号", "类型"}
            For i As Integer = 0 To strArray.Length - 1
                Dim column As DataColumn = New DataColumn()
                column.DataType = GetType(String)
                column.ColumnName = strArray(i)
                ModuleMain.tbOrderBatchTongtool.Columns.Add(column)
            Next
        End If
    End Sub


    ''' <summary>
    ''' 记录Log
    ''' </summary>
    Public Shared Sub Log(ByVal i As String)
        LogBuffer.AppendLine(i)
    End Sub


    ''' <summary>
    ''' 获取YunApp新订单
    ''' </summary>
    Public Shared Function YunAppCheckNew(ByVal status As String) As StringBuilder
        Log("获取订单信息：")
        ' status is sent as given, including an empty string; ClassTongtu instead turns an empty
        ' status into null.
        Dim wStatus As String = status

        ' The start of the range is fixed and the end is the current local time, so each call
        ' covers every order created since that fixed point.
        Dim CreateTimeStart As String = "2011-11-11 14:49"
        ' createTimeEnd is written like createTimeStart, whatever the machine's culture.
        Dim CreateTimeEnd As String = Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim str = New StringBuilder()
        ' Each value is URL-encoded and each pair ends in &, and TrimEnd strips only the last &.
        ' With token t and status s, the body begins token=t&status=s&createTimeStart=.
        str.AppendFormat("{0}={1}&", "token", Net.WebUtility.UrlEncode(API_token))
        str.AppendFormat("{0}={1}&", "status", Net.WebUtility.UrlEncode(wStatus))
        str.AppendFormat("{0}={1}&", "createTimeStart", Net.WebUtility.UrlEncode(CreateTimeStart))
        str.AppendFormat("{0}={1}&", "createTimeEnd", Net.WebUtility.UrlEncode(CreateTimeEnd))
        Dim StrPostData As String
        StrPostData = str.ToString.TrimEnd("&"c)

        Dim result As String = WebRequestPost.postRequest(API_URL & API_getOrder, StrPostData, "Accept-Language:cn")

        Log("通途返回信息：" + result)

        Try
            Dim jo As JObject = JsonConvert.DeserializeObject(result)
            If jo IsNot Nothing And jo.HasValues Then

                Dim jodata As JObject = JsonConvert.DeserializeObject(jo("data").ToString)
                ' The table is replaced only once data is a non-empty object, so a reply without
                ' data keeps the previous table.
                If jodata IsNot Nothing AndAlso jodata.HasValues Then

                    ModuleMain.tbOrderBatchTongtool = New DataTable
                    YunAppInitOrderBatchColumns()
                    Dim jarr As JArray = JsonConvert.DeserializeObject(jodata("list").ToString)
                    If jarr IsNot Nothing AndAlso jarr.HasValues Then
                        For Each j In jarr
                            Log("orderId  :   " & j("orderId").ToString)
                            Log("orderDate  :   " & j("orderDate").ToString)
                            Log("status  :   " & j("status").ToString)

                            Dim ttpacket As New ttPacket

                            ' Each element of data.list becomes one ttPacket: orderId serves as
                            ' the packet id, and status and orderDate fill the status and
                            ' sync-time fields.
                            ttpacket.ttPacketId = j("orderId").ToString
                            ' This service supplies no tracking, carrier or sales record values,
                            ' so those fields are set to empty strings and their columns show
                            ' blank.
                            ttpacket.trackingNumber = ""
                            ttpacket.carrierOrderId = ""
                            ttpacket.ttPacketStatus = j("status").ToString
                            ttpacket.lastsyncTime = j("orderDate").ToString
                            ttpacket.salesRecordNumber = ""

                            ' The recipient comes from the nested client object. When client is
                            ' empty, the recipient fields are not assigned here, and the row gets
                            ' whatever ttPacket holds by default.
                            Dim jodata2 As JObject = JsonConvert.DeserializeObject(j("client").ToString)
                            If jodata2 IsNot Nothing AndAlso jodata2.HasValues Then
                                ttpacket.recipientName = jodata2("name").ToString
                                ttpacket.recipientAddress1 = jodata2("address").ToString
                                ttpacket.recipientAddress2 = ""
                                ttpacket.recipientCity = ""
                                ttpacket.recipientPostalCode = ""
                                ttpacket.recipientCountryEnName = ""
                                ttpacket.recipientTelephone = jodata2("phone").ToString
                            End If

                            Dim pickingArray As New ttPickingArray
                            Dim jarrSku As JArray = JsonConvert.DeserializeObject(j("details").ToString)
                            If jarrSku IsNot Nothing AndAlso jarrSku.HasValues Then
                                For Each j3 In jarrSku

                                    pickingArray.quantity = j3("quantity").ToString
                                    ' barCode fills the sku field, so skuquantity reads like 3x
                                    ' followed by the barcode.
                                    pickingArray.sku = j3("barCode").ToString
                                    pickingArray.productName = j3("productName").ToString
                                    Log("sku  :   " & pickingArray.sku & " [" & pickingArray.productName & "] x " & pickingArray.quantity)
                                    ALttPickingArray.Add(pickingArray)

                                    ttpacket.skuquantity += pickingArray.quantity & "x" & pickingArray.sku & ","

                                Next
                            Else
                                Log("不存在有效订单详单。")
                            End If
                            ' Trims the trailing comma as in ClassTongtu. Len of Nothing is 0, so
                            ' orders without details are left unchanged.
                            If Len(ttpacket.skuquantity) > 2 Then ttpacket.skuquantity = ttpacket.skuquantity.Remove(ttpacket.skuquantity.Length - 1, 1)
                            ' The packet goes into ALttPacket before its row is added. The row's
                            ' last column is payType, read straight from the order and not kept on
                            ' the packet.
                            ALttPacket.Add(ttpacket)

                            '赋值到Datatable
                            ModuleMain.tbOrderBatchTongtool.Rows.Add(IIf(ttpacket.ttPacketStatus = "WAIT_UPLOAD", "导入", ""), ttpacket.ttPacketId, ttpacket.trackingNumber _
                                                                     , ttpacket.ttPacketStatus, ttpacket.lastsyncTime, ttpacket.carrierOrderId, ttpacket.recipientName, ttpacket.recipientAddress1 _
                                                                     , ttpacket.recipientAddress2, ttpacket.recipientCity, ttpacket.recipientPostalCode, ttpacket.recipientCountryEnName _
                                                                     , ttpacket.recipientTelephone, ttpacket.skuquantity, ttpacket.salesRecordNumber, j("payType").ToString)

                            Log("======================")
                        Next

                    Else
                        ' The position markers follow ClassTongtu: 01 the reply object, 02 the
                        ' data object, 03 its list.
                        Log("不存在有效订单。位置03")
                    End If
                Else
                    Log("不存在有效订单。位置02")
                End If
            Else
                Log("不存在有效订单。位置01")
            End If
            Log("获取订单信息处理完成")
            Log("======================")
        Catch ex As Exception
            ' Any parse error, such as a missing key in one order, is logged and skips all later
            ' orders; rows already added remain.
            Log(" ERR: " & ex.Message)
        End Try

        Return LogBuffer
    End Function


    ''' <summary>
    ''' 回写YunApp订单状态
    ''' </summary>
    ''' <param name="ttPacketId">订单id</param>
    ''' <param name="orderStatus">新的订单状态</param>
    ''' <param name="trackingNumber">新的跟踪号</param>
    ''' <param name="failureReason">失败原因</param>
    ''' <param name="logisticsSysId">物流系统的运单号</param>
    ''' <param name="uploadCarrier">物流渠道名称</param>
    Public Shared Function YunAppWritebackOrder(ByVal ttPacketId As String, Optional ByVal orderStatus As String = "待收货", _
                                           Optional ByVal trackingNumber As String = Nothing, Optional ByVal failureReason As String = Nothing, _
                                           Optional ByVal logisticsSysId As String = Nothing, Optional ByVal uploadCarrier As String = Nothing) As String
        Debug.Print("回写 [A 已在物流公司系统下单]到YunApp")

        ' Only the token, the status and the order id (sent as sno) go into the body, and here
        ' they are placed without URL-encoding.
        Dim str = New StringBuilder()
        str.AppendFormat("{0}={1}&", "token", API_token)
        str.AppendFormat("{0}={1}&", "status", orderStatus)
        str.AppendFormat("{0}={1}&", "sno", ttPacketId)
        Dim StrPostData As String
        StrPostData = str.ToString.TrimEnd("&"c)


        ' The reply's status and msg are returned joined by three spaces. A reply that cannot be
        ' parsed, or lacks either key, ends as Failure.
        Dim resultA As String = WebRequestPost.postRequest(API_URL & API_writebackPackageStatus, StrPostData, "Accept-Language:cn")
        Debug.Print("YunApp返回信息：" + resultA)

        Try
            Dim jores As JObject = JsonConvert.DeserializeObject(resultA)
            If jores IsNot Nothing And jores.HasValues Then
                Return jores("status").ToString & "   " & jores("msg").ToString
            End If
        Catch ex As Exception
        End Try
        Return "Failure"
    End Function


End Class
