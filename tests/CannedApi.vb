''' <summary>
''' A test helper: an HTTP listener on 127.0.0.1 that answers every POST with the body set in Reply
''' and keeps the last request body, for the parsing and write-back rules of the API classes.
''' </summary>
Public Class CannedApi
    Implements IDisposable
    Public Const Url As String = "http://127.0.0.1:18099"
    Public Reply As String = "{}"
    Public LastBody As String
    Private ReadOnly listener As New Net.HttpListener()

    Public Sub New()
        listener.Prefixes.Add(Url & "/")
        listener.Start()
        listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(result As IAsyncResult)
        If Not listener.IsListening Then Return
        Dim context = listener.EndGetContext(result)
        listener.BeginGetContext(AddressOf Answer, Nothing)
        Using reader As New StreamReader(context.Request.InputStream, Text.Encoding.UTF8)
            LastBody = reader.ReadToEnd()
        End Using
        Dim bytes = Text.Encoding.UTF8.GetBytes(Reply)
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ''' <summary>The JSON that a usertype-0 call sent in its form field q.</summary>
    Public Function SentData() As Newtonsoft.Json.Linq.JObject
        Return Newtonsoft.Json.Linq.JObject.Parse(Net.WebUtility.UrlDecode(LastBody.Substring(2)))("data")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class
