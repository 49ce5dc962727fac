' Utilities members the WJAPP (016) pages call.
Partial Public Class Utilities

    ''' <summary>
    ''' httpPostXML with request headers (the hook feed passes the API tokens this way). A GET sends no body.
    ''' </summary>
    Public Function httpPostXMLWithHeaders(ByVal endPoint As String, ByVal postData As String, ByVal timeout As Long, ByVal postType As String, ByVal contentType As String, ByVal headers As IDictionary) As String
        Try
            Return sendWithHeaders(endPoint, postData, timeout, postType, contentType, headers)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' httpPostXMLWithHeaders for the hook feed, which logs the answer: the reply's text, or the server's
    ''' error status ("... (410) Gone." tells it the hook was removed) or the failure's message.
    ''' </summary>
    Public Function httpPostXMLReturnStatusCode(ByVal endPoint As String, Optional ByVal postData As String = "", Optional ByVal timeout As Long = 180000, Optional ByVal postType As String = "POST", Optional ByVal contentType As String = "application/x-www-form-urlencoded|application/xml", Optional ByVal headers As IDictionary = Nothing) As String
        Try
            Return sendWithHeaders(endPoint, postData, timeout, postType, contentType, headers)
        Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
            Dim answer As HttpWebResponse = CType(ex.Response, HttpWebResponse)
            Return "The remote server returned an error:  (" & CInt(answer.StatusCode).ToString & ") " & answer.StatusDescription & "."
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>The request both of the above send (headers set, the body written unless the verb is GET); the reply's text.</summary>
    Private Function sendWithHeaders(ByVal endPoint As String, ByVal postData As String, ByVal timeout As Long, ByVal postType As String, ByVal contentType As String, ByVal headers As IDictionary) As String
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls12
        Dim request As HttpWebRequest = CType(WebRequest.Create(endPoint), HttpWebRequest)
        request.ContentType = contentType.Split("|"c)(0)
        request.Method = postType
        request.Timeout = CInt(timeout)
        If headers IsNot Nothing Then
            For Each key As Object In headers.Keys
                request.Headers(CStr(key)) = CStr(headers(key))
            Next
        End If
        If Not String.Equals(postType, "GET", StringComparison.OrdinalIgnoreCase) Then
            Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(postData)
            request.ContentLength = bytes.Length
            Using requestStream As Stream = request.GetRequestStream
                requestStream.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Using sr As New StreamReader(request.GetResponse.GetResponseStream(), Text.Encoding.UTF8)
            Return sr.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' A project's billing method key (the values of WJAPP's Projects.Setup.BillingMethodName).
    ''' </summary>
    Public Enum BillingMethodKey
        TimeMaterial = 1
        FixedFee = 2
    End Enum

    ''' <summary>
    ''' The approval status of a voucher or credit card charge (sptVoucherChangeStatus @Status: 2 submitted, 4 approved).
    ''' </summary>
    Public Enum ApprovalStatus
        Submitted = 2
        Approved = 4
    End Enum

    ''' <summary>The text with each fromDelimiter replaced by toDelimiter ("" for a blank value).</summary>
    Public Function convertDelimiter(ByVal value As Object, ByVal fromDelimiter As String, ByVal toDelimiter As String) As String
        Return OverrideBlank(value).Replace(fromDelimiter, toDelimiter)
    End Function

    ''' <summary>The whole text of the file at path (Production reads the HTML an unpacked e-mail was written to).</summary>
    Public Function ReadFile(ByVal path As String) As String
        Return System.IO.File.ReadAllText(path)
    End Function

    ''' <summary>The e-mail designs' names (their markup) for DBBool and for a number from a data value (0 when blank).</summary>
    Public Function OverrideDBBool(ByVal Val As Object) As Boolean
        Return DBBool(Val)
    End Function

    Public Function DBNumber(ByVal Val As Object) As Double
        Return OverrideNull(Val, 0.0)
    End Function

End Class

Namespace EmailMarkup
    ''' <summary>
    ''' u.DateFormat in the e-mail designs' markup: FormatDate in the session culture. It extends Utilities rather than
    ''' being a member, as a member of that name would hide Visual Basic's DateFormat enum from the classes built on
    ''' Utilities. The WJAPP site's web.config imports this namespace into its pages.
    ''' </summary>
    Public Module UtilitiesMarkup
        <System.Runtime.CompilerServices.Extension>
        Public Function DateFormat(ByVal u As Utilities, ByVal Val As Object, Optional ByVal iDateFormat As Integer = 0) As String
            Return u.FormatDate(Val, -1, iDateFormat)
        End Function
    End Module
End Namespace
