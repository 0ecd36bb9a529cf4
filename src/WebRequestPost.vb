Imports System.Net
Imports System.Text

''' <summary>
''' 提交表单数据到接口
''' </summary>
Public Class WebRequestPost

    ''' <summary>
    ''' Posts postData as UTF-8 form data and returns the response body. header is "Name:Value".
    ''' Errors are not caught here; they reach the caller.
    ''' </summary>
    Public Shared Function postRequest(ByVal url As String, ByVal postData As String, ByVal header As String) As String
        Dim data As Byte() = Encoding.UTF8.GetBytes(postData)
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        request.ContentLength = data.Length
        If header IsNot Nothing AndAlso header.IndexOf(":") > 0 Then
            request.Headers.Add(header.Substring(0, header.IndexOf(":")), header.Substring(header.IndexOf(":") + 1))
        End If
        Using reqStream As IO.Stream = request.GetRequestStream()
            reqStream.Write(data, 0, data.Length)
        End Using
        Using response As WebResponse = request.GetResponse()
            Using reader As New IO.StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

End Class
