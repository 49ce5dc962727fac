' Adds an httpPostXML overload that sends extra request headers; without headers it hands the call
' to the framework's own overload unchanged.
Namespace Support
    ''' <summary>The Task Manager's name for 018's Utilities.</summary>
    Public Class Utilities
        Inherits GALTEVIO.Framework.Utilities

        ''' <summary>018's httpPostXML, with request headers added when given.</summary>
        Public Overloads Function httpPostXML(ByVal endPoint As String, ByVal postData As String, ByVal timeout As Long, ByVal postType As String, ByVal contentType As String, ByVal headers As Specialized.NameValueCollection) As String
            If headers Is Nothing OrElse headers.Count = 0 Then Return httpPostXML(endPoint, postData, timeout, postType, contentType)
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(endPoint), HttpWebRequest)
                request.Headers.Add(headers)
                request.Method = postType
                request.ContentType = contentType
                ' The timeout is in milliseconds; a value above Int32 range makes CInt throw, and
                ' the call returns "".
                request.Timeout = CInt(timeout)
                Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(postData)
                ' Counts bytes rather than characters: "é" is one character but two UTF-8 bytes.
                request.ContentLength = bytes.Length
                Using rs As Stream = request.GetRequestStream
                    rs.Write(bytes, 0, bytes.Length)
                End Using
                Using sr As New StreamReader(request.GetResponse.GetResponseStream, System.Text.Encoding.UTF8)
                    Return sr.ReadToEnd
                End Using
            Catch ex As Exception
                ' Any failure, including an HTTP error status that GetResponse raises, returns "",
                ' so callers cannot tell it apart from an empty reply.
                Return ""
            End Try
        End Function
    End Class
End Namespace
