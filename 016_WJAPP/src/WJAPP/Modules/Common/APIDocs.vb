' Serves API documentation data to a Fluorine remoting client and relays test calls to the API.
' loadDocs returns the module list and sample calls, with the sample JSON pretty-printed by
' FormatJson. getDetails returns the parameter and detail tables for one key. submitRequest
' forwards a call to the API only after IsApiUrl accepts its URL, then formats the reply. Each
' public method calls initRequest before any database work, returns response if that fails, and
' otherwise fills tables and data and returns setResponse().
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Text

Namespace WJAPP.Modules.Common
Public Class APIDocsX
    Inherits RemoteObjectHandler

    Private Const INDENT_STRING As String = "    "

    ''' <summary>
    ''' Reformats JSON in a single pass without validating it, tracking whether it is inside a
    ''' string literal so brackets, commas and colons in strings are copied untouched; existing
    ''' whitespace is kept. For example, {"a":1} becomes "{", a newline, four spaces and "a": 1,
    ''' then a newline and "}".
    ''' </summary>
    Public Shared Function FormatJson(str As String) As String
        Dim indent = 0
        Dim quoted As Boolean = False
        Dim sb As New StringBuilder
        For i As Integer = 0 To str.Length - 1
            Dim ch As Char = str(i)
            Select Case ch
                Case "{"c, "["c
                    sb.Append(ch)
                    If Not quoted Then
                        sb.AppendLine()
                        ' The count is raised before the spaces are written, so content inside a
                        ' bracket sits one level deeper than the bracket itself.
                        Enumerable.Range(0, System.Threading.Interlocked.Increment(indent)).ForEach(Function(item) sb.Append(INDENT_STRING))
                    End If
                Case "}"c, "]"c
                    If Not quoted Then
                        sb.AppendLine()
                        ' Lowering the count before writing the closer aligns it with its opener.
                        ' With more closers than openers the count goes negative and
                        ' Enumerable.Range throws.
                        Enumerable.Range(0, System.Threading.Interlocked.Decrement(indent)).ForEach(Function(item) sb.Append(INDENT_STRING))
                    End If
                    sb.Append(ch)
                Case """"c
                    sb.Append(ch)
                    Dim escaped As Boolean = False
                    Dim index = i
                    ' Counts the backslashes just before the quote; an odd count means the quote
                    ' is escaped. For \\" two backslashes flip escaped twice, so the quote still
                    ' ends the string.
                    While index > 0 AndAlso str(System.Threading.Interlocked.Decrement(index)) = "\"c
                        escaped = Not escaped
                    End While
                    If Not escaped Then
                        quoted = Not quoted
                    End If
                Case ","c
                    sb.Append(ch)
                    If Not quoted Then
                        sb.AppendLine()
                        ' After a comma the next item starts on a new line at the current depth.
                        Enumerable.Range(0, indent).ForEach(Function(item) sb.Append(INDENT_STRING))
                    End If
                Case ":"c
                    sb.Append(ch)
                    If Not quoted Then
                        sb.Append(" ")
                    End If
                Case Else
                    sb.Append(ch)
            End Select
        Next
        Return sb.ToString()
    End Function
    Public Function loadDocs(request As ASObject) As ASObject
        Dim encAuth As String = request("authentication")
        ' The decrypted token is split on "|". Only with exactly four fields is the third read as
        ' the company key, and a positive key changes the second initRequest argument.
        Dim auth As String = util.Decrypt(encAuth, True, False)
        Dim authCodes() As String = Split(auth, "|")
        Dim companyKey As Long = 0
        ' The string is converted implicitly to Long, so a non-numeric third field throws here.
        If authCodes.Length = 4 Then companyKey = authCodes(2)

        If companyKey > 0 Then
            If Not initRequest(request, True, False) Then Return response
        Else
            If Not initRequest(request, False, False) Then Return response
        End If

        db.RemoveParameters(False)
        db.AddParameter("@Section", "Modules", 0, 0)

        ' The first result table is the module list. The second holds samples with SampleRequest
        ' and SampleResponse columns.
        Dim ds As DataSet = db.ExecuteDataset("sptImportExportGetList")

        Dim samples As DataTable = ds.Tables(1)
        samples.Columns.Add("prettyRequest")
        samples.Columns.Add("prettyResponse")
        Dim row As Object
        For Each row In samples.Rows
            ' A DBNull value becomes an empty string through ToString, and FormatJson returns it
            ' unchanged.
            row("prettyRequest") = FormatJson(row("SampleRequest").ToString)
            row("prettyResponse") = FormatJson(row("SampleResponse").ToString)
        Next
        
        addTable(ds.Tables(0), "modules", "")
        addTable(samples, "samples", "")

        ' IsApiUrl builds its base from the same prefix, so URLs built from it pass that check.
        Dim urlPrefix = util.GetAppSetting("PublicSiteAddress") & "/api/beta1/"
        data("urlPrefix") = urlPrefix

        Dim userRow = acct.GetUserRow(userKey)

        ' The sandbox is shown only when a user row exists with a non-blank PublicUserToken, which
        ' is the token submitRequest sends.
        Dim showSandbox As Boolean = False
        If Not IsNothing(userRow) Then
            If util.OverrideBlank(userRow("PublicUserToken"), String.Empty) <> String.Empty Then
                showSandbox = True
            End If
        End If

        data("showSandbox") = showSandbox

        Return setResponse()
    End Function
    Public Function getDetails(request As ASObject) As ASObject
        If Not initRequest(request, False, False) Then Return response

        db.RemoveParameters(False)
        db.AddParameter("@ImportExportKey", parms("key"), 0, 0)

        addTable(db.ExecuteDataTable("sptImportExportParmsGet"), "parameters", "")

        ' Parameters are not cleared after the first call, so this procedure receives
        ' @ImportExportKey as well as the flag.
        db.AddParameter("@ExcludeNullApiFieldName", 1L, 0, 0)

        addTable(db.ExecuteDataTable("sptImportExportDetailGet"), "details", "")

        data.Add("key", parms("key"))

        Return setResponse()
    End Function
    Public Function submitRequest(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim url As String = parms("url")
        Dim httpMethod As String = parms("method")

        ' The URL is checked against the API base before any request is made.
        If Not IsApiUrl(url) Then Throw New ArgumentException("url")

        Dim myHTTPRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
        myHTTPRequest.ContentType = "application/json"
        Dim userRow = acct.GetUserRow(userKey)
        Dim prefRow = acct.GetPreferenceRow(companyKey)

        myHTTPRequest.Headers("APIAccessToken") = prefRow("APIAccessToken")
        myHTTPRequest.Headers("UserToken") = userRow("PublicUserToken")
        myHTTPRequest.Method = httpMethod
        Dim outStr As String = String.Empty
        Try
            Dim myHttpWebResponse As System.Net.HttpWebResponse = myHTTPRequest.GetResponse()
            Dim myWebSource As System.IO.Stream = myHttpWebResponse.GetResponseStream()
            Dim myStreamReader As New System.IO.StreamReader(myWebSource)
            outStr = myStreamReader.ReadToEnd()
            myStreamReader.Close()
            myWebSource.Close()
        Catch ex As Net.WebException
            ' A failure with no response, such as a connection error, yields the exception
            ' message. Otherwise the error body is used, and if it parses as JSON it is replaced
            ' by Newtonsoft's serialized form.
            If ex.Response Is Nothing Then
                outStr = ex.Message
            Else
                Using errResponse As System.Net.WebResponse = ex.Response
                    Using objReader As New System.IO.StreamReader(errResponse.GetResponseStream())
                        Dim x As String = objReader.ReadToEnd()
                        outStr = x
                        Try
                            Dim obj As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(x)
                            If obj IsNot Nothing Then outStr = obj.ToString()
                        Catch jsonEx As Newtonsoft.Json.JsonException
                            ' A body that is not JSON is returned as received.
                        End Try
                    End Using
                End Using
            End If

        End Try
        data("myResponse") = FormatJson(outStr)
        Return setResponse()
    End Function
    Private Function IsApiUrl(url As String) As Boolean
        Dim baseUri As Uri = Nothing
        Dim target As Uri = Nothing
        If Not Uri.TryCreate(util.GetAppSetting("PublicSiteAddress") & "/api/beta1/", UriKind.Absolute, baseUri) Then Return False
        If String.IsNullOrEmpty(url) OrElse Not Uri.TryCreate(url, UriKind.Absolute, target) Then Return False
        Return String.Equals(target.Scheme, baseUri.Scheme, StringComparison.OrdinalIgnoreCase) AndAlso
            String.Equals(target.Host, baseUri.Host, StringComparison.OrdinalIgnoreCase) AndAlso
            target.Port = baseUri.Port AndAlso
            target.AbsolutePath.StartsWith(baseUri.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Module Extensions
    <System.Runtime.CompilerServices.Extension> _
    Public Sub ForEach(Of T)(ByVal ie As IEnumerable(Of T), ByVal action As Action(Of T))
        Dim i As T
        For Each i In ie
            action(i)
        Next
    End Sub
End Module

End Namespace
