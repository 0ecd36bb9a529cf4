' Stand-in for the two order APIs (the usertype-0 packet API and the usertype-1 YunApp order API),
' used for development and tests. This file: the data file and the endpoint logic. The data file
' is re-read on every request and written back (pretty-printed) after every change, under one lock:
' {"usertype0": {"token": ..., "packets": [...]}, "usertype1": {"token": ..., "orders": [...]}}

Public Class OrderStore

    Private ReadOnly dataFile As String
    Private ReadOnly gate As New Object()

    Private Shared ReadOnly PacketFields As String() = {"ttPacketId", "trackingNumber", "carrierOrderId", "ttPacketStatus", "lastsyncTime",
        "salesRecordNumber", "recipientName", "recipientAddress1", "recipientAddress2", "recipientCity", "recipientPostalCode",
        "recipientCountryEnName", "recipientTelephone", "platformId"}
    Private Shared ReadOnly PacketOptional As String() = {"trackingNumber", "failureReason", "logisticsSysId", "uploadCarrier"}

    Public Sub New(path As String)
        dataFile = path
        Load()
    End Sub

    Public Shared Function TryParseObject(text As String) As JObject
        Try
            Return ParseObject(text)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Parses a JSON object, leaving date-like strings as strings.</summary>
    Private Shared Function ParseObject(text As String) As JObject
        Return JsonConvert.DeserializeObject(Of JObject)(text, New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None})
    End Function

    Private Function Load() As JObject
        Try
            Return ParseObject(File.ReadAllText(dataFile, Encoding.UTF8))
        Catch ex As JsonException
            Throw New InvalidDataException(dataFile & ": " & ex.Message)
        End Try
    End Function

    Private Sub Save(data As JObject)
        File.WriteAllText(dataFile, data.ToString(Formatting.Indented) & vbLf, New UTF8Encoding(False))
    End Sub

    Private Shared Function Str(t As JToken) As String
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return ""
        Return t.ToString()
    End Function

    ''' <summary>The objects in list data(name)(listName), plus the section's token.</summary>
    Private Shared Function Section(data As JObject, name As String, listName As String, ByRef token As String) As IEnumerable(Of JObject)
        Dim sec = TryCast(data(name), JObject)
        If sec Is Nothing Then Throw New InvalidDataException("data file has no """ & name & """ object")
        token = Str(sec("token"))
        Return Items(sec, listName)
    End Function

    ' ---------- usertype 0: packet API, JSON {token, data} in form field q ----------

    Private Shared Function Ack(Optional errorMessage As String = Nothing) As JObject
        Return New JObject(New JProperty("ack", If(errorMessage Is Nothing, "Success", "Failure")),
                           New JProperty("errorMessage", If(errorMessage, "")))
    End Function

    ''' <summary>Checks q and its token; returns the error message, or Nothing when it is fine.</summary>
    Private Shared Function CheckQ(token As String, q As JObject) As String
        If q Is Nothing Then Return "request field q must hold a JSON object {token, data}"
        If token = "" OrElse Str(q("token")) <> token Then Return "invalid token"
        Return Nothing
    End Function

    Public Function TtGetOrder(q As JObject) As JObject
        SyncLock gate
            Dim token As String = Nothing
            Dim packets = Section(Load(), "usertype0", "packets", token)
            Dim err = CheckQ(token, q)
            If err IsNot Nothing Then Return Ack(err)
            Dim req = If(TryCast(q("data"), JObject), New JObject())
            Dim status = Str(req("orderStatus"))
            Dim limit As Integer = 0
            Integer.TryParse(Str(req("limit")), limit)
            Dim found As New JArray()
            For Each p In packets
                If status <> "" AndAlso Str(p("ttPacketStatus")) <> status Then Continue For
                If limit > 0 AndAlso found.Count >= limit Then Exit For
                found.Add(PacketForReply(p))
            Next
            Dim reply = Ack()
            reply.Add("data", New JArray(New JObject(New JProperty("orderArray", found))))
            Return reply
        End SyncLock
    End Function

    ''' <summary>Adds each missing field as "" (the client reads them all and fails on a missing one).</summary>
    Private Shared Sub Fill(o As JObject, ParamArray fields As String())
        For Each f In fields
            If o(f) Is Nothing Then o(f) = ""
        Next
    End Sub

    ''' <summary>The objects in array o(name), which is created when missing.</summary>
    Private Shared Function Items(o As JObject, name As String) As IEnumerable(Of JObject)
        If TryCast(o(name), JArray) Is Nothing Then o(name) = New JArray()
        Return o(name).OfType(Of JObject)()
    End Function

    Private Shared Function PacketForReply(p As JObject) As JObject
        Dim copy = CType(p.DeepClone(), JObject)
        Fill(copy, PacketFields)
        For Each item In Items(copy, "pickingArray")
            Fill(item, "quantity", "sku", "productName")
        Next
        Return copy
    End Function

    ''' <summary>Finds the packet named by data.ttPacketId; sets err when it cannot.</summary>
    Private Shared Function FindPacket(data As JObject, q As JObject, ByRef err As String) As JObject
        Dim token As String = Nothing
        Dim packets = Section(data, "usertype0", "packets", token)
        err = CheckQ(token, q)
        If err IsNot Nothing Then Return Nothing
        Dim id = Str(If(TryCast(q("data"), JObject), New JObject())("ttPacketId"))
        If id = "" Then
            err = "data.ttPacketId is required"
            Return Nothing
        End If
        Dim packet = packets.FirstOrDefault(Function(p) Str(p("ttPacketId")) = id)
        If packet Is Nothing Then err = "packet " & id & " not found"
        Return packet
    End Function

    Public Function TtWritebackOrder(q As JObject) As JObject
        Return TtWriteback(q, "statusChange", "ttPacketStatus", PacketOptional)
    End Function

    Public Function TtWritebackPackageStatus(q As JObject) As JObject
        Return TtWriteback(q, "packetStatus", "packetStatus", {"freight", "weight", "currency"})
    End Function

    ''' <summary>Sets the packet's target field to data(required) and stores each optional field given.</summary>
    Private Function TtWriteback(q As JObject, required As String, target As String, optionalFields As String()) As JObject
        SyncLock gate
            Dim data = Load()
            Dim err As String = Nothing
            Dim packet = FindPacket(data, q, err)
            If packet Is Nothing Then Return Ack(err)
            Dim req = CType(q("data"), JObject)
            If Str(req(required)) = "" Then Return Ack("data." & required & " is required")
            packet(target) = Str(req(required))
            For Each f In optionalFields
                If req(f) IsNot Nothing AndAlso req(f).Type <> JTokenType.Null Then packet(f) = req(f).DeepClone()
            Next
            Save(data)
            Return Ack()
        End SyncLock
    End Function

    ' ---------- usertype 1: YunApp order API, plain form fields ----------

    Private Shared Function YaReply(ok As Boolean, msg As String) As JObject
        Return New JObject(New JProperty("status", If(ok, "1", "0")), New JProperty("msg", msg))
    End Function

    Private Shared Function Field(form As Dictionary(Of String, String), name As String) As String
        Return If(form.ContainsKey(name), Program.Lenient(form(name)), "")
    End Function

    Public Function YaGetOrderList(form As Dictionary(Of String, String)) As JObject
        SyncLock gate
            Dim token As String = Nothing
            Dim orders = Section(Load(), "usertype1", "orders", token)
            If token = "" OrElse Field(form, "token") <> token Then Return YaReply(False, "invalid token")
            Dim status = Field(form, "status").Trim()
            Dim list As New JArray()
            For Each o In orders
                If status <> "" AndAlso Str(o("status")) <> status Then Continue For
                list.Add(OrderForReply(o))
            Next
            Dim reply = YaReply(True, "ok")
            reply.Add("data", New JObject(New JProperty("list", list)))
            Return reply
        End SyncLock
    End Function

    Private Shared Function OrderForReply(o As JObject) As JObject
        Dim copy = CType(o.DeepClone(), JObject)
        Fill(copy, "orderId", "orderDate", "status", "payType")
        If TryCast(copy("client"), JObject) Is Nothing Then copy("client") = New JObject()
        Fill(CType(copy("client"), JObject), "name", "address", "phone")
        For Each item In Items(copy, "details")
            Fill(item, "quantity", "barCode", "productName")
        Next
        Return copy
    End Function

    Public Function YaUpdateOrderList(form As Dictionary(Of String, String)) As JObject
        SyncLock gate
            Dim data = Load(), token As String = Nothing
            Dim orders = Section(data, "usertype1", "orders", token)
            If token = "" OrElse Field(form, "token") <> token Then Return YaReply(False, "invalid token")
            Dim sno = Field(form, "sno").Trim()
            Dim status = Field(form, "status").Trim()
            If sno = "" OrElse status = "" Then Return YaReply(False, "sno and status are required")
            Dim order = orders.FirstOrDefault(Function(o) Str(o("orderId")) = sno)
            If order Is Nothing Then Return YaReply(False, "order " & sno & " not found")
            Dim previous = Str(order("status"))
            order("status") = status
            Save(data)
            Return YaReply(True, "order " & sno & " status " & previous & " -> " & status)
        End SyncLock
    End Function

End Class
