''' <summary>
''' ClassTongtu's and ClassYunApp's parsing of replies with nothing in them, and the optional fields
''' of their write-backs, against canned replies.
''' </summary>
<TestFixture>
Public Class ApiRulesTests
    ''' <summary>
    ''' One fake endpoint serves the whole fixture. Each test sets Reply before the call it answers,
    ''' then inspects what the code sent through SentData and LastBody.
    ''' </summary>
    Private api As CannedApi

    <OneTimeSetUp>
    Public Sub StartCannedApi()
        api = New CannedApi()
        ClassTongtu.API_URL = CannedApi.Url
        ClassYunApp.API_URL = CannedApi.Url
    End Sub

    <OneTimeTearDown>
    Public Sub StopCannedApi()
        api.Dispose()
    End Sub

    ''' <summary>
    ''' The shared log buffer is cleared first, so the returned text holds only the messages from
    ''' this one ttCheckNew call.
    ''' </summary>
    Private Function TongtuLog(reply As String) As String
        api.Reply = reply
        ClassTongtu.LogBuffer.Clear()
        Return ClassTongtu.ttCheckNew("").ToString()
    End Function

    Private Function YunAppLog(reply As String) As String
        api.Reply = reply
        ClassYunApp.LogBuffer.Clear()
        Return ClassYunApp.YunAppCheckNew("").ToString()
    End Function

    <Test>
    Public Sub TongtuEmptyRepliesKeepOrReplaceTheTableAtEachPosition()
        ' A named table is set first, so the asserts can tell whether an empty reply leaves it in
        ' place (position 01) or replaces it with a fresh 16-column table (position 02).
        tbOrderBatchTongtool = New DataTable("kept")
        StringAssert.Contains("不存在有效订单。位置01", TongtuLog("{}"))
        Assert.AreEqual("kept", tbOrderBatchTongtool.TableName)
        StringAssert.Contains("不存在有效订单。位置02", TongtuLog("{""ack"":""Success"",""data"":[]}"))
        Assert.AreEqual(16, tbOrderBatchTongtool.Columns.Count)
        Assert.AreEqual(0, tbOrderBatchTongtool.Rows.Count)
        StringAssert.Contains("不存在有效订单。位置03", TongtuLog("{""data"":[{""orderArray"":[]}]}"))
        StringAssert.Contains(" ERR: ", TongtuLog("not json"))
        ' orderStatus must be present and set to JSON null: a missing property would give Nothing
        ' and fail on ToObject.
        Assert.IsNull(api.SentData()("orderStatus").ToObject(Of String))
    End Sub

    <Test>
    Public Sub YunAppEmptyRepliesKeepOrReplaceTheTableAtEachPosition()
        tbOrderBatchTongtool = New DataTable("kept")
        StringAssert.Contains("不存在有效订单。位置01", YunAppLog("{}"))
        StringAssert.Contains("不存在有效订单。位置02", YunAppLog("{""status"":""1"",""data"":{}}"))
        ' For YunApp, an empty data object at position 02 still leaves the old table in place.
        Assert.AreEqual("kept", tbOrderBatchTongtool.TableName)
        StringAssert.Contains("不存在有效订单。位置03", YunAppLog("{""data"":{""list"":[]}}"))
        Assert.AreEqual(16, tbOrderBatchTongtool.Columns.Count)
        StringAssert.Contains("status=&", api.LastBody)
    End Sub

    <Test>
    Public Sub APacketWithoutPickingArrayOrAnOrderWithoutClientKeepsTheOthers()
        Dim data = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(StandIns.Root, "stubs", "OrderApi", "orders.json")))
        Dim packets = data("usertype0")("packets")
        ' Only the first packet loses its pickingArray, and the row count must still equal the
        ' number of packets, so that packet is not dropped.
        packets(0)("pickingArray") = Newtonsoft.Json.Linq.JValue.CreateNull()
        TongtuLog("{""data"":[{""orderArray"":" & packets.ToString() & "}]}")
        Assert.AreEqual(packets.Count(), tbOrderBatchTongtool.Rows.Count)
        Dim orders = data("usertype1")("orders")
        orders(0)("client") = Newtonsoft.Json.Linq.JValue.CreateNull()
        YunAppLog("{""data"":{""list"":" & orders.ToString() & "}}")
        Assert.AreEqual(orders.Count(), tbOrderBatchTongtool.Rows.Count)
    End Sub

    <Test>
    Public Sub WritebackOrderSendsOnlyTheOptionalFieldsGiven()
        api.Reply = "{""ack"":""Success"",""errorMessage"":""""}"
        Assert.AreEqual("Success   ", ClassTongtu.ttWritebackOrder("TT1", "U", Nothing, "no stock"))
        ' Because Nothing is passed as the third argument, only these three properties, in this
        ' order, may appear in the request.
        Assert.AreEqual({"ttPacketId", "statusChange", "failureReason"}, api.SentData().Properties().Select(Function(p) p.Name).ToArray())
        ClassYunApp.YunAppWritebackOrder("Y1")
        Assert.AreEqual("token=" & ClassYunApp.API_token & "&status=待收货&sno=Y1", api.LastBody)
        api.Reply = "{}"
        ' A reply without an ack field gives "Failure".
        Assert.AreEqual("Failure", ClassTongtu.ttWritebackOrder("TT1"))
    End Sub

    <Test>
    Public Sub WritebackPackageStatusLeavesOutZeroFreightAndWeight()
        api.Reply = "{""ack"":""Success"",""errorMessage"":""""}"
        ClassTongtu.ttwritebackPackageStatus("TT1", 0, 0, Nothing)
        ' Zero freight, zero weight and Nothing are all left out, leaving only the id and the
        ' status.
        Assert.AreEqual({"ttPacketId", "packetStatus"}, api.SentData().Properties().Select(Function(p) p.Name).ToArray())
        ClassTongtu.ttwritebackPackageStatus("TT1")
        ' When the optional arguments are omitted, currency defaults to EUR.
        Assert.AreEqual("EUR", api.SentData()("currency").ToString())
    End Sub

End Class
