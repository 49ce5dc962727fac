' Answers remote calls from an admin client for maintenance work: running SQL locally or relaying
' it to other servers' data.aspx endpoints, encrypting and decrypting values and registration
' strings, generating grid markup and code text from query or stored procedure metadata, and
' reporting on companies, users, activations, file storage and backups. Each public method first
' passes the request to initRequest or initAdminSiteRequest, then reads inputs from the inherited
' parms, writes results into data, and returns setResponse. Many methods are gated on isAdminSite,
' which checks the caller's host address against one fixed address and the IPv6 loopback. Relayed
' calls post a form naming a class path and a method such as selectData or executeSQL to the
' remote endpoint. The field mlCompanyKey is shared by the company methods and overwritten by each
' call that reads a company key.
#Region "Namespaces"

Imports System
Imports System.Web
Imports System.Net
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataObjects
Imports WJAPP.Modules.WJApp
Imports System.Text
Imports GALTEVIO.Framework.Globals
Imports System.IO
Imports GALTEVIO.Framework.Converters
Imports WJAPI
#End Region

Namespace WJAPP.Modules.JaldeLio
''' <summary>
''' Inherits RemoteObjectHandler, which supplies the request helpers used throughout (initRequest,
''' setResponse, setResponseAccessDenied, appendError, addTable) and the shared parms, data, dt, d,
''' u and f members.
''' </summary>
Public Class ToolsX
	Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Methods"

	''' <summary>
	''' Company key of the current call, set by each company-scoped method before it builds SQL; as
	''' a class field it keeps its value between calls on the same instance, and GetFileStorage
	''' rewrites it once per company while looping.
	''' </summary>
	Dim mlCompanyKey As Long

    ''' <summary>
    ''' Returns True only when the request's host address equals the fixed admin server address or
    ''' the IPv6 loopback "::1"; any other address, including the IPv4 loopback, returns False.
    ''' </summary>
    Private Function isAdminSite() As Boolean
        ' verify we are coming from the internal admin site server
        Dim remoteAddress As String = HttpContext.Current.Request.UserHostAddress
        ' The address is compared as an exact string, so another textual form of the same address
        ' does not match.
        If remoteAddress = "203.0.113.17" Then
            Return True
        ElseIf HttpContext.Current.Request.UserHostAddress = "::1" Then
            ' allow for testing from local development machine
            d = New GALTEVIO.Framework.DAL(u.GetAppSetting("JaldeLioConnectionString"))
            Return True
        Else
            Return False
        End If
    End Function

    ' The admin site's own server calls carry a placeholder ticket that initRequest refuses, so the
    ' request is read whatever initRequest finds, and only a call from the admin site goes on
    Private Function initAdminSiteRequest(ByVal request As ASObject) As Boolean
        initRequest(request)
        Return isAdminSite()
    End Function

    ''' <summary>
    ''' Does no work beyond initRequest; when initRequest fails, the prepared response is returned
    ''' instead of setResponse.
    ''' </summary>
    Public Function loadTools(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Return setResponse()
    End Function

    Public Function loadServers(ByVal request As ASObject) As ASObject
        ' The call is refused only when initRequest fails and the caller is also not the admin
        ' site; VB And evaluates both sides, so isAdminSite always runs here.
        If Not initRequest(request, , ) And Not isAdminSite() Then Return response

        ' Replaces d with a connection from the AdminDB app setting, so the server list comes from
        ' that database rather than the one prepared for the request.
        d = New GALTEVIO.Framework.DAL(u.GetAppSetting("AdminDB"))
        ' Only rows with Active = 1 are returned, ordered by ServerName, under data("servers").
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text,
        "select * From tServer Where Active = 1 Order By ServerName")
        data("servers") = dt

        Return setResponse()
    End Function

    Public Function loadDashboard(ByVal request As ASObject) As ASObject
        ' Unlike most methods, initRequest is given True as a second argument; packageSetup runs
        ' only when loaded("loaded") is false.
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data)

        ' Parameters are cleared once, so the five stored procedures below run with no parameters
        ' left from earlier use of d; each result table goes into its own data key.
        d.RemoveParameters()
        Dim dt As DataTable = d.ExecuteDataTable("spDashboardGetByStage")
        data("issuesByStageList") = dt

        Dim dtAss As DataTable = d.ExecuteDataTable("spDashboardGetByAssignment")
        data("issuesByAssignmentList") = dtAss

        Dim dtPri As DataTable = d.ExecuteDataTable("spDashboardGetByPriority")
        data("issuesByPriorityList") = dtPri

        Dim dtWk As DataTable = d.ExecuteDataTable("spDashboardGetIssueCounts")
        data("issuesByWeekList") = dtWk

        Dim dtSrv As DataTable = d.ExecuteDataTable("sptServerGetCheckList")
        data("serverStatusList") = dtSrv
        Return setResponse()
    End Function

    ''' <summary>
    ''' Gated only by the caller's address. Reads a base URL, SQL text, an optional selection range
    ''' and a query type, then relays the SQL either to that URL or to the server described by the
    ''' server object.
    ''' </summary>
    Public Function execSQL(ByVal request As ASObject) As ASObject
        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        Dim strURL As String = parms("url")
        Dim strSQL As String = parms("sql")
        ' selStart and selEnd arrive as text and pass through u.OverrideBlank with 0 before
        ' becoming Long offsets into the SQL.
        Dim selStart As Long = u.OverrideBlank(parms("selStart"), 0, "")
        Dim selEnd As Long = u.OverrideBlank(parms("selEnd"), 0, "")
        Dim server As ASObject = parms("server")
        If strURL.IndexOf("localhost") > 0 Then
            strURL = u.EndsWith(strURL, "/") & "data.aspx"
        Else
            strURL = u.EndsWith(strURL, "/") & "platinum/data.aspx"
        End If

        ' When a selection is sent, only the selected text is relayed; for example selStart 10 and
        ' selEnd 29 on "select 1; select * from tUser" keep "select * from tUser". Equal offsets
        ' send the whole text.
        If selStart <> selEnd Then strSQL = strSQL.Substring(selStart, selEnd - selStart)

        Try
            ' Types 0 and 1 send to strURL; types 2 to 4 ignore strURL and hand the server object
            ' to applyToServers with the gather flag shown in each case. Any other value relays
            ' nothing.
            Dim method As Long = u.OverrideBlank(parms("queryType"), 0, "")
            Select Case method
                Case 0 ' Select
                    ' The remote reply is stored as the raw response string, not parsed, so the
                    ' client receives whatever text the remote endpoint returned.
                    data("results") = callServer(strURL, "selectData", strSQL)
                Case 1 ' Execute
                    data("results") = callServer(strURL, "executeSQL", strSQL)
                Case 2 ' Select Across Servers
                    applyToServers(server, True, strSQL)
                Case 3 ' Execute Across Servers
                    applyToServers(server, True, strSQL)
                Case 4 ' Execute Across Servers
                    applyToServers(server, False, strSQL)
            End Select
        Catch ex As Exception
            data("error") = ex.Message
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds one URL from a single server object and relays the SQL to it; gather True calls the
    ''' remote selectData, False calls executeSQL.
    ''' </summary>
    Private Sub applyToServers(ByVal server As ASObject, ByVal gather As Boolean, ByVal sql As String)
        Dim method As String = "executeSQL"
        If gather Then method = "selectData"
        Dim name As String = server("ServerName")
        Dim address As String = server("Address")
        Dim port As String = ":" & u.OverrideBlank(server("Port"), "80")
        Dim protocol As String
        If server("UseSSL") = 1 Then
            If port = ":443" Then port = ""
            protocol = "https://"
        Else
            If port = ":80" Then port = ""
            protocol = "http://"
        End If

        Try
            ' Unlike execSQL and the public callServer, this path always uses /platinum/data.aspx,
            ' even for a localhost address.
            Dim url As String = protocol & address & port & "/platinum/data.aspx"
            ' data("results") holds this server's reply; a failure goes through appendError rather
            ' than data("error") and leaves results unset.
            data("results") = callServer(url, method, sql)
        Catch ex As Exception
            appendError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Posts a JSON-serialized parameter object to a server's data.aspx and returns the reply
    ''' deserialized into an ASObject. Failures from the HTTP call or the deserializer propagate to
    ''' the caller.
    ''' </summary>
    Public Function callServer(server As ASObject, method As String, Optional inputParms As ASObject = Nothing) As ASObject
        Using client As New WebClient()
            Dim data As New System.Collections.Specialized.NameValueCollection

            Dim paramData As String = ""
            Dim oSer As New Converters.WJsonSerializer
            Dim name As String = server("ServerName")
            Dim address As String = server("Address")
            Dim port As String = ":" & u.OverrideBlank(server("Port"), "80")
            Dim protocol As String
            If inputParms IsNot Nothing Then
                ' Dates in the parameters are written as year-month-day, a literal T, then
                ' hour:minute:second, with no time zone part.
                paramData = oSer.SerializeASObject(inputParms, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

            Else
                ' With no inputParms, paramData is left empty and the inherited parms is replaced
                ' with a new empty ASObject, so anything read into parms earlier is gone for code
                ' that runs after this call.
                parms = New ASObject
            End If


            ' Same default-port rule as applyToServers: ":443" is dropped under https and ":80"
            ' under http.
            If server("UseSSL") = 1 Then
                If port = ":443" Then port = ""
                protocol = "https://"
            Else
                If port = ":80" Then port = ""
                protocol = "http://"
            End If
            Dim url As String

            ' Here IndexOf > -1 matches "localhost" at any position, including the start, and
            ' selects the root data.aspx instead of /platinum/data.aspx.
            If address.IndexOf("localhost") > -1 Then
                url = protocol & address & port & "/data.aspx"

            Else
                url = protocol & address & port & "/platinum/data.aspx"
            End If
            ' The form carries a transaction id of 0, the class path "Modules.JaldeLio.Tools", the
            ' method name, a fixed "a" field, the JSON params and app "internal".
            data.Add("tranID", 0)
            data.Add("c", "Modules.JaldeLio.Tools")
            data.Add("m", method)
            data.Add("a", "00000")
            data.Add("params", paramData)
            data.Add("app", "internal")

            ' ServicePointManager.SecurityProtocol is process-wide, so this choice of TLS 1.0 or
            ' 1.2 also applies to every later outgoing connection in the application, not only
            ' this client.
            System.Net.ServicePointManager.SecurityProtocol = (System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls12)
            ' UploadValues sends a form-urlencoded POST and blocks until the reply arrives; a
            ' non-success HTTP status raises a WebException.
            Dim result As Byte() = client.UploadValues(url, "POST", data)
            Return oSer.DeserializeObject((New UTF8Encoding).GetString(result))
        End Using
    End Function

    ''' <summary>
    ''' Overload chosen when a URL string and SQL string are passed, as execSQL and applyToServers
    ''' do; it sends the same form fields but returns the reply as text instead of deserializing it.
    ''' </summary>
    Private Function callServer(url As String, method As String, sql As String) As String
        Using client As New WebClient()
            Dim data As New System.Collections.Specialized.NameValueCollection

            data.Add("tranID", 0)
            data.Add("c", "Modules.JaldeLio.Tools")
            data.Add("m", method)
            data.Add("a", "00000")
            data.Add("app", "internal")
            ' The params value is built by concatenation as {sql:"..."}, with the key unquoted and
            ' the SQL text placed between the double quotes exactly as received.
            data.Add("params", "{sql:""" & sql & """}")
            System.Net.ServicePointManager.SecurityProtocol = (System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls12)
            Dim result As Byte() = client.UploadValues(url, "POST", data)
            ' Reply bytes are decoded as UTF-8 and returned unchanged.
            Return (New UTF8Encoding).GetString(result)
        End Using
    End Function

    ''' <summary>
    ''' Runs parms("sql") as a text command and returns the rows together with a description of each
    ''' result column. Gated only by the caller's address.
    ''' </summary>
    Public Function selectData(request As ASObject) As ASObject
        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            ' This local d shadows the shared one, so the query runs on a DAL created with no
            ' connection argument rather than on the connection prepared for the request.
            Dim d As New GALTEVIO.Framework.DAL
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, parms("sql"))

            ' Each column is described by name, the short .NET type name such as Int32 or String,
            ' and DataColumn.MaxLength, which is -1 when no length limit is set.
            Dim columns As New ArrayList
            For Each c As DataColumn In dt.Columns
                Dim column As New ASObject
                column("name") = c.ColumnName
                column("type") = c.DataType.Name
                column("size") = c.MaxLength
                columns.Add(column)
            Next
            data("columns") = columns.ToArray
            data("results") = dt
        Catch ex1 As SqlClient.SqlException
            data("error") = ex1.Message
        Catch ex As Exception
            data("error") = ex.Message
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Unlike selectData, this runs on the shared d; whatever ExecNonQuery returns is placed in
    ''' data("results").
    ''' </summary>
    Public Function executeSQL(request As ASObject) As ASObject
        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            data("results") =
            d.ExecNonQuery(CommandType.Text, parms("sql"), True)
        Catch ex1 As SqlClient.SqlException
            data("error") = ex1.Message
        Catch ex As Exception
            data("error") = ex.Message
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Encrypts parms("source"); the guard refuses only when initRequest fails and the caller is
    ''' not the admin site.
    ''' </summary>
    Public Function encrypt(ByVal request As ASObject) As ASObject
        If Not initRequest(request) And Not isAdminSite() Then Return response
        ' Encoding applies only when newVersion is true and encode is above 0: encode 2 gives
        ' UrlTokenEncode of the encrypted text's UTF-8 bytes, encode 1 gives UrlEncode of the
        ' encrypted text, and every other case returns u.Encrypt output with the newVersion flag.
        If u.DBBool(parms("newVersion")) And u.OverrideBlank(parms("encode"), 0, "") > 0 Then
            If parms("encode") = 2 Then
                Dim state As Byte() = Encoding.UTF8.GetBytes(u.Encrypt(parms("source"), True, True, False))
                ' UrlTokenEncode produces base64 using '-' and '_' with a trailing digit for the
                ' padding count, so decrypt must be called with the same encode value to reverse
                ' it.
                data("results") = HttpServerUtility.UrlTokenEncode(state)
            Else
                data("results") = HttpUtility.UrlEncode(u.Encrypt(parms("source"), True, True, False))
            End If
        Else
            data("results") = u.Encrypt(parms("source"), True, u.DBBool(parms("newVersion")), False)

        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Reverses encrypt; the client must send the same newVersion and encode values that were used
    ''' for encryption, or the wrong decoding runs before u.Decrypt.
    ''' </summary>
    Public Function decrypt(ByVal request As ASObject) As ASObject
        If Not initRequest(request) And Not isAdminSite() Then Return response
        If u.DBBool(parms("newVersion")) And u.OverrideBlank(parms("encode"), 0, "") > 0 Then
            If parms("encode") = 2 Then
                Dim state As Byte() = HttpServerUtility.UrlTokenDecode(parms("source"))
                Dim value As String = Encoding.UTF8.GetString(state)
                data("results") = u.Decrypt(value, True, True)

            Else
                ' The URL-decoded source is written back into parms before decrypting, so later
                ' reads of parms("source") in this call see the decoded text.
                parms("source") = HttpUtility.UrlDecode(parms("source"))
                data("results") = u.Decrypt(parms("source"), True, True)
            End If
        Else
            data("results") = u.Decrypt(parms("source"), True, u.DBBool(parms("newVersion")))
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds a pipe-separated string of machine, users, companies, a subscription flag and the
    ''' stop date, then encrypts it with Encryptor using the fixed key shown; for example machine
    ''' M1, users 5, companies 2 and subscription 1 give "M1|5|2|1|" followed by the stop date
    ''' value.
    ''' </summary>
    Public Function getRegistration(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The address check is inline rather than through isAdminSite, so the loopback case does
        ' not replace d; callers from other addresses get a response with no results instead of
        ' access denied.
        If HttpContext.Current.Request.UserHostAddress = "203.0.113.17" Or
        HttpContext.Current.Request.UserHostAddress() = "::1" Then
            Dim sep As String = "|"
            Dim stringData As String = parms("machine") & sep & parms("users") & sep & parms("companies")
            ' Any subscription value other than 1 writes 0.
            If u.OverrideBlank(parms("subscription"), 0, "") = 1 Then
                stringData &= sep & 1
            Else
                stringData &= sep & 0
            End If

            stringData &= sep & u.OverrideBlank(parms("stopdate"))

            Dim e As New Encryptor
            data("results") = e.Encrypt(stringData, "REGISTRATION_KEY_PLACEHOLDER", True)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Decrypts a registration code and splits it back into the fields getRegistration joined; only
    ''' the admin address or loopback get results.
    ''' </summary>
    Public Function decryptRegistration(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        If HttpContext.Current.Request.UserHostAddress = "203.0.113.17" Or
        HttpContext.Current.Request.UserHostAddress() = "::1" Then
            Dim regCode As String = parms("regcode")
            Dim e As New Encryptor
            Dim stringData As String = e.Decrypt(regCode, "", True)
            Dim br() As String
            br = stringData.Split("|")
            ' Parts are read back in the order getRegistration wrote them: machine, users,
            ' companies, subscription, stopdate. A code yielding fewer than three parts sets
            ' machine to "ERR".
            If br.Length > 2 Then
                data("machine") = br(0)
                data("users") = br(1)
                data("companies") = br(2)
                data("subscription") = br(3)
                data("stopdate") = br(4)
                data("regcode") = regCode
            Else
                data("machine") = "ERR"
            End If


        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Dispatches on processOptions("processOption"): only option 1 does work, deleting
    ''' attachments; options 2 to 5 report that no action exists, and anything else, including a
    ''' missing option, asks the user to choose one.
    ''' </summary>
    Public Function runProcess(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim processOptions As ASObject = parms("processOptions")
        Dim processOptn As Long = u.OverrideBlank(processOptions("processOption"), 0, "")

        Select Case processOptn
            Case 1
                ' userKey is taken from the top-level parms while every other input comes from
                ' processOptions.
                deleteAtttachments(parms("userKey"), processOptions)

            Case 2
                appendError("There is no Action for this Option")
            Case 3
                appendError("There is no Action for this Option")
            Case 4
                appendError("There is no Action for this Option")
            Case 5
                appendError("There is no Action for this Option")
            Case Else
                appendError("You must select an Option")
        End Select

        Return setResponse()

    End Function

    Public Function loadAttachmentTypes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Returns each distinct non-empty AssociatedEntity value once, in both the k and l
        ' columns, in alphabetical order.
        data("attachmentTypes") = d.ExecuteDataTable(CommandType.Text, "select AssociatedEntity as k, AssociatedEntity as l from tAttachment (nolock) where AssociatedEntity <> '' AND AssociatedEntity IS NOT NULL group by AssociatedEntity order by AssociatedEntity")
        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes the attachments listed in a per-request key table named from the entity, company key
    ''' and issue number, but only when the company key matches the user's own company. Problems are
    ''' reported through appendError instead of exceptions.
    ''' </summary>
    Private Sub deleteAtttachments(userKey As Long, processOptions As ASObject)
        Dim companyKey As Integer = u.OverrideBlank(processOptions("companyKey"), 0, "")
        Dim globalChangeNumber As Integer = u.OverrideBlank(processOptions("issueNumber"), 0, "")
        Dim entity As String = u.OverrideBlank(processOptions("AttachmentType"))
        Dim userCompanyKey As Long
        Dim sql As String = String.Empty
        Dim getEntityKeysTableSql As String = String.Empty

        userKey = u.OverrideBlank(userKey, 0, "")
        f.GetUserRow(userKey)
        ' The user row is converted to an ASObject and stored in data("user"), so the response
        ' carries it and the user's CompanyKey is read back from it on the next line.
        data("user") = u.getASObjectFromDataRow(f.GetUserRow(userKey), False)

        userCompanyKey = u.OverrideNull(data("user")("CompanyKey"), 0)
        Dim entityKey As Long

        ' The table name is entity_company_issue_EntityKeys; for example entity Issue, companyKey
        ' 12 and issueNumber 345 give Issue_12_345_EntityKeys.
        sql = entity & "_" & companyKey.ToString & "_" & globalChangeNumber.ToString & "_EntityKeys"
        ' Proceeds only when the submitted companyKey equals the user's company, so deletion is
        ' limited to key tables named for that company.
        If (companyKey = userCompanyKey) Then
            ' Wrapping in brackets with every ] doubled keeps the name one identifier; for example
            ' a]b becomes [a]]b].
            getEntityKeysTableSql = "SELECT EntityKey FROM [" & sql.Replace("]", "]]") & "]"
            Try
                ' Writes the inherited dt field; a missing table raises an error that is appended,
                ' and the method stops before deleting anything.
                dt = d.ExecuteDataTable(CommandType.Text, getEntityKeysTableSql)
            Catch ex As Exception
                appendError(ex.Message)
                Return
            End Try

            If (dt IsNot Nothing) Then
                For Each dataRow As DataRow In dt.Rows
                    entityKey = dataRow.Item("EntityKey")
                    ' Each EntityKey row leads to one f.DeleteAttachments call with the entity
                    ' name, that key, the user's company and the user key.
                    f.DeleteAttachments(entity, entityKey, userCompanyKey, userKey)
                Next

            Else
                ' Reached only when ExecuteDataTable returns Nothing; an empty table loops zero
                ' times and reports nothing.
                appendError("No " & entity & " records where returned")
            End If
        Else
            appendError("The CompanyKey you entered does not match the CompanyKey for this User Login")
        End If

    End Sub


    ''' <summary>
    ''' Requires both a successful initRequest and the admin address. Runs the client's SQL, on the
    ''' default connection or the one supplied, and emits one col element per result column.
    ''' </summary>
    Public Function getGridColumns(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not isAdminSite() Then Return setResponseAccessDenied()

        Dim connection As String = u.OverrideBlank(parms("connection"))
        Dim sql As String = parms("sql")
        ' 10 and 15 are the fallbacks passed to u.OverrideBlank for the number and string widths
        ' that getFieldWidth chooses between.
        Dim defaultWidthNumber As Integer = u.OverrideBlank(parms("defaultWidthNumber"), 10, "")
        Dim defaultWidthString As Integer = u.OverrideBlank(parms("defaultWidthString"), 15, "")
        Dim addEditable As Integer = u.OverrideBlank(parms("addEditable"), 0, "")
        Dim prefix As String = u.OverrideBlank(parms("prefix"), "")

        'Get columns from SQL
        Dim d2 As New DAL()
        ' A non-empty connection parameter replaces the DAL with one built on that connection
        ' string.
        If connection.Length > 0 Then d2 = New DAL(connection)
        Dim dt2 As DataTable = d2.ExecuteDataTable(CommandType.Text, sql)
        Dim colSB As New StringBuilder()
        ' For example column OrderDate of type DateTime, no prefix, addEditable 1 and string width
        ' 15 give <col id="orderDate" width="15" label="|0|Order Date|"
        ' editable="false">@OrderDate:d</col>.
        For Each c As DataColumn In dt2.Columns
            Dim colName As String = c.ColumnName
            Dim colDataType As String = c.DataType.ToString
            Dim colWidth As Integer = getFieldWidth(colDataType, defaultWidthNumber, defaultWidthString)
            Dim colFormat1 As String = getFieldFormat1(colDataType)
            Dim colFormat2 As String = getFieldFormat2(colDataType)
            If prefix.Length > 0 Then
                colSB.Append("<col id=""" & prefix & colName & """")
            Else
                ' Without a prefix the id is the column name with its first letter lowercased;
                ' with a prefix it is the prefix followed by the unchanged column name.
                colSB.Append("<col id=""" & lowerFirstChar(colName) & """")
            End If
            colSB.Append(" width=""" & colWidth & """")
            colSB.Append(" label=""|0|" & getLabelFromFieldName(colName) & "|""")
            ' The editable="false" attribute is added only when addEditable is exactly 1.
            If addEditable = 1 Then colSB.Append(" editable=""false""")
            If colFormat1.Length > 0 Then colSB.Append(" " & colFormat1 & " ")
            colSB.Append(">")
            colSB.Append("@" & colName)
            colSB.Append(colFormat2)
            colSB.Append("</col>" & vbCrLf)
        Next

        data("columns") = colSB.ToString()

        Return setResponse()
    End Function
    ''' <summary>
    ''' Runs the same kind of query as getGridColumns and emits one object literal per column, each
    ''' followed by a comma and a line break, the last included; for example OrderDate without a
    ''' prefix gives {id:"orderDate", label:"Order Date"},.
    ''' </summary>
    Public Function getGridOptions(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not isAdminSite() Then Return setResponseAccessDenied()

        Dim connection As String = u.OverrideBlank(parms("connection"))
        Dim sql As String = parms("sql")
        Dim prefix As String = u.OverrideBlank(parms("prefix"))

        'Get columns from SQL
        Dim d2 As New DAL()
        If connection.Length > 0 Then d2 = New DAL(connection)
        Dim dt2 As DataTable = d2.ExecuteDataTable(CommandType.Text, sql)
        Dim sb As New StringBuilder()
        For Each c As DataColumn In dt2.Columns
            Dim colName As String = c.ColumnName
            sb.Append("{")
            If prefix.Length > 0 Then
                ' With a prefix the id keeps the column name unchanged and the output has two
                ' spaces after "id:".
                sb.Append("id:  """ & prefix & colName & """")
            Else
                sb.Append("id:""" & lowerFirstChar(colName) & """")
            End If
            sb.Append(",")
            sb.Append(" label:""" & getLabelFromFieldName(colName) & """")
            sb.Append("},")
            sb.Append(vbCrLf)
        Next

        data("options") = sb.ToString()

        Return setResponse()
    End Function

    ''' <summary>
    ''' fieldType is the full type name from DataType.ToString, such as System.Int32; String and
    ''' DateTime get the string width, and every other type, including Int64, Double and Boolean,
    ''' gets the number width.
    ''' </summary>
    Public Function getFieldWidth(ByVal fieldType As String, ByVal defaultWidthNumber As Integer, ByVal defaultWidthString As Integer) As Integer
        Dim retVal As Integer
        Select Case fieldType
            Case "System.Int32", "System.Int16", "System.Byte", "System.Decimal"
                retVal = defaultWidthNumber
            Case "System.String", "System.DateTime"
                retVal = defaultWidthString
            Case Else
                retVal = defaultWidthNumber
        End Select
        Return retVal
    End Function

    Public Function getFieldFormat1(ByVal fieldType As String) As String
        Dim retVal As String = ""
        Select Case fieldType
            Case "System.Int32", "System.Int16", "System.Decimal"   ' number types default to right align 
            Case "System.Byte", "System.String", "System.DateTime"  ' default to left align 
            Case Else
        End Select
        Return retVal
    End Function

    Public Function getFieldFormat2(ByVal fieldType As String) As String
        Dim retVal As String = ""
        Select Case fieldType
            Case "System.Int32", "System.Int16", "System.Decimal"
                retVal = ":n2"
            Case "System.Byte"
                retVal = ":yesno"
            Case "System.DateTime"
                retVal = ":d"
            Case "System.String"
            Case Else
        End Select
        Return retVal
    End Function

    ''' <summary>
    ''' Lowercases only the first character, for example CompanyKey becomes companyKey; an empty
    ''' name makes Substring throw.
    ''' </summary>
    Public Function lowerFirstChar(ByVal fieldName As String) As String
        Dim leftChar As String = fieldName.Substring(0, 1)
        Dim theRest As String = fieldName.Substring(1, Len(fieldName) - 1)
        Return leftChar.ToLower & theRest
    End Function
    ''' <summary>
    ''' Keeps the first character and inserts a space before each later character that changes under
    ''' ToLower; for example CompanyKey gives "Company Key" and UserID gives "User I D". Digits and
    ''' underscores never get a space.
    ''' </summary>
    Public Function getLabelFromFieldName(ByVal fieldName As String) As String
        Dim retVal As String = fieldName.Substring(0, 1)
        For i = 1 To fieldName.Length - 1
            If fieldName.Substring(i, 1).ToLower = fieldName.Substring(i, 1) Then
                retVal &= fieldName.Substring(i, 1)
            Else
                retVal &= " " & fieldName.Substring(i, 1)
            End If
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Reads a stored procedure's parameters from sys.parameters and returns VB source text that
    ''' clears d, adds each parameter with a conversion chosen by its SQL type reading from
    ''' xxx(...), and then calls the procedure.
    ''' </summary>
    Public Function getSPDef(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Inputs come from parms("processOptions"), while getAPIDef and getTestStub read
        ' connection and SPName from the top level of parms.
        Dim connection As String = u.OverrideBlank(parms("processOptions")("connection"))
        Dim spName As String = parms("processOptions")("SPName")

        Dim spSQL As String = "select  "
        spSQL &= "   'Parameter_name' = name,  "
        spSQL &= "   'Type'   = type_name(user_type_id),  "
        spSQL &= "   'Length'   = max_length,  "
        spSQL &= "   'Prec'   = case when type_name(system_type_id) = 'uniqueidentifier' "
        spSQL &= "              then precision  "
        spSQL &= "              else OdbcPrec(system_type_id, max_length, precision) end,  "
        spSQL &= "   'Scale'   = OdbcScale(system_type_id, scale),  "
        spSQL &= "   'Param_order'  = parameter_id,  "
        spSQL &= "   'Collation'   = convert(sysname, "
        spSQL &= "                   case when system_type_id in (35, 99, 167, 175, 231, 239)  "
        spSQL &= "                   then ServerProperty('collation') end)  "
        ' Single quotes in the name are doubled inside object_id('...'); an unknown procedure
        ' gives a NULL object_id and no rows, so the output is only the RemoveParameters line and
        ' the two call lines.
        spSQL &= "  from sys.parameters where object_id = object_id('" & spName.Replace("'", "''") & "')"

        Dim d As New DAL
        If connection.Length > 0 Then d = New DAL(connection)

        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, spSQL)

        Dim retVal As String = "d.RemoveParameters()" & vbCrLf
        For Each dr As DataRow In dt.Rows
            ' dr("type") finds the Type column because DataRow falls back to a case-insensitive
            ' column name match when no exact match exists.
            If dr("type") = "decimal" Then
                retVal &= "d.AddParameterDec(""" & dr("Parameter_name") & """, "
            Else
                retVal &= "d.AddParameter(""" & dr("Parameter_name") & """, "
            End If
            ' A parameter named @CompanyKey is always bound to a companyKey variable, whatever its
            ' SQL type.
            If dr("Parameter_name") = "@CompanyKey" Then
                retVal &= "companyKey)"
            Else
                ' For example an int parameter @UserKey produces d.AddParameter("@UserKey",
                ' u.OverrideBlank(xxx("UserKey"), 0)); types not listed here, such as bit or
                ' nvarchar, leave the line ending after the comma.
                Select Case dr("Type")
                    Case "int"
                        retVal &= "u.OverrideBlank(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """), 0)" & ")"
                    Case "tinyint"
                        retVal &= "u.OverrideBlank(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """), 0)" & ")"
                    Case "varchar"
                        retVal &= "u.DBValue(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """)" & "))"
                    Case "decimal"
                        retVal &= "u.OverrideBlank(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """), 0.0R)" & ")"
                    Case "money"
                        retVal &= "u.OverrideBlank(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """), 0.0R)" & ")"
                    Case "smalldatetime"
                        retVal &= "u.DBDateValue(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """)" & "))"
                    Case "datetime"
                        retVal &= "u.DBDateValue(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """)" & "))"
                    Case "text"
                        retVal &= "u.DBValue(xxx(""" & dr("Parameter_name").ToString.Replace("@", "") & """), 0))"
                End Select
            End If
            retVal &= vbCrLf
        Next

        ' Both an ExecNonQuery line and an ExecDataTable line are always appended, with the
        ' procedure name inserted unchanged.
        retVal &= vbCrLf & "d.ExecNonQuery(""" & spName & """)"
        retVal &= vbCrLf & "d.ExecDataTable(""" & spName & """)"

        data("options") = retVal

        Return setResponse()
    End Function
    Public Function getAPIDef(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim connection As String = u.OverrideBlank(parms("connection"))
        Dim spName As String = parms("SPName")

        Dim spSQL As String = "select  "
        spSQL &= "   'Parameter_name' = name,  "
        spSQL &= "   'Type'   = type_name(user_type_id),  "
        spSQL &= "   'Length'   = max_length,  "
        spSQL &= "   'Prec'   = case when type_name(system_type_id) = 'uniqueidentifier' "
        spSQL &= "              then precision  "
        spSQL &= "              else OdbcPrec(system_type_id, max_length, precision) end,  "
        spSQL &= "   'Scale'   = OdbcScale(system_type_id, scale),  "
        spSQL &= "   'Param_order'  = parameter_id,  "
        spSQL &= "   'Collation'   = convert(sysname, "
        spSQL &= "                   case when system_type_id in (35, 99, 167, 175, 231, 239)  "
        spSQL &= "                   then ServerProperty('collation') end)  "
        spSQL &= "  from sys.parameters where object_id = object_id('" & spName.Replace("'", "''") & "')"

        Dim d As New DAL
        If connection.Length > 0 Then d = New DAL(connection)

        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, spSQL)

        Dim retVal As String = ""
        For Each dr As DataRow In dt.Rows
            Dim paramName As String = dr("Parameter_name").ToString.Replace("@", "")
            Dim pName2 As String = paramName.Substring(0, 1).ToLower & paramName.Substring(1)
            retVal &= "addField(xxx, item, """ & paramName & """, " & pName2 & """)" & vbCrLf
        Next

        data("options") = retVal

        Return setResponse()
    End Function
    Public Function getTestStub(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim connection As String = u.OverrideBlank(parms("connection"))
        Dim spName As String = parms("SPName")

        Dim spSQL As String = "select  "
        spSQL &= "   'Parameter_name' = name,  "
        spSQL &= "   'Type'   = type_name(user_type_id),  "
        spSQL &= "   'Length'   = max_length,  "
        spSQL &= "   'Prec'   = case when type_name(system_type_id) = 'uniqueidentifier' "
        spSQL &= "              then precision  "
        spSQL &= "              else OdbcPrec(system_type_id, max_length, precision) end,  "
        spSQL &= "   'Scale'   = OdbcScale(system_type_id, scale),  "
        spSQL &= "   'Param_order'  = parameter_id,  "
        spSQL &= "   'Collation'   = convert(sysname, "
        spSQL &= "                   case when system_type_id in (35, 99, 167, 175, 231, 239)  "
        spSQL &= "                   then ServerProperty('collation') end)  "
        spSQL &= "  from sys.parameters where object_id = object_id('" & spName.Replace("'", "''") & "')"

        Dim d As New DAL
        If connection.Length > 0 Then d = New DAL(connection)

        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, spSQL)

        Dim retVal As String = ""
        For Each dr As DataRow In dt.Rows
            Dim paramName As String = dr("Parameter_name").ToString.Replace("@", "")
            Dim pName2 As String = paramName.Substring(0, 1).ToLower & paramName.Substring(1)
            retVal &= "public string " & pName2 & ";" & vbCrLf
        Next

        data("options") = retVal

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns every active user whose OwnerCompanyKey is null; the Administrator column is
    ''' included in the output but is not used as a filter.
    ''' </summary>
    Public Function GetAllAdministratorUsers(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        Dim q As String = "Select CompanyKey, UserKey, FirstName, LastName, Email, UserID, Password, Administrator from tUser Where Active = 1 and OwnerCompanyKey is null "
        d.RemoveParameters()

        addTable(d.ExecuteDataTable(CommandType.Text, q))

        Return setResponse()

    End Function
    Public Function GetFullUsers(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        Try
            ' A CompanyKey that cannot be converted to Long falls back to 0, and the query then
            ' runs for company key 0.
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try

        ' Matches users of the company and users whose OwnerCompanyKey points to it, excluding
        ' client or vendor logins and blank UserIDs; unlike GetClientUsers, inactive users are
        ' included.
        Dim q As String = "Select * from tUser Where (CompanyKey = " & mlCompanyKey & " OR OwnerCompanyKey = " & mlCompanyKey & ") and ClientVendorLogin = 0 and Len(UserID) > 0"
        d.RemoveParameters()

        addTable(d.ExecuteDataTable(CommandType.Text, q))

        Return setResponse()

    End Function

    Public Function GetClientUsers(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        Try
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try

        ' The client and vendor counterpart of GetFullUsers: only active users with
        ' ClientVendorLogin = 1.
        Dim q As String = "Select * from tUser Where (CompanyKey = " & mlCompanyKey & " OR OwnerCompanyKey = " & mlCompanyKey & ") and Active = 1 and ClientVendorLogin = 1 and Len(UserID) > 0"
        d.RemoveParameters()

        addTable(d.ExecuteDataTable(CommandType.Text, q))

        Return setResponse()

    End Function

    Public Function GetCompanies(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        ' Lists active, unlocked, top-level companies; the inner join drops companies without a
        ' tPreference row, while the left join keeps companies without a default address, with
        ' null address columns.
        Dim sSQL As String = "Select tCompany.CompanyKey, tCompany.CompanyName, tAddress.Address1, tAddress.Address2, tAddress.Address3, tAddress.City, tAddress.State, tAddress.PostalCode, tAddress.Country, tPreference.DateJoined from tCompany inner join tPreference on tCompany.CompanyKey = tPreference.CompanyKey left outer join tAddress on tCompany.DefaultAddressKey = tAddress.AddressKey Where tCompany.Active = 1 And tCompany.Locked = 0 and tCompany.OwnerCompanyKey is null"
        d.RemoveParameters()

        dt = d.ExecuteDataTable(CommandType.Text, sSQL)

        ' The result is kept in the inherited dt and added to the response under the name
        ' companies.
        addTable(dt, "companies")

        Return setResponse()

    End Function

    Public Function GetCompanyInfo(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try
        ' select * over both tables returns CompanyKey twice, once from each table.
        Dim q As String = "Select * from tCompany inner join tPreference on tCompany.CompanyKey = tPreference.CompanyKey Where tCompany.CompanyKey = " & mlCompanyKey
        d.RemoveParameters()

        addTable(d.ExecuteDataTable(CommandType.Text, q))

        Return setResponse()

    End Function
    Public Function LockCompany(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try
        ' Locked companies then drop out of GetCompanies and out of the company list
        ' GetFileStorage builds when no key is given.
        Dim q As String = "Update tCompany set Locked = 1 where CompanyKey = " & mlCompanyKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, q, True)

        Return setResponse()

    End Function
    Public Function UnlockCompany(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try
        ' Reverses LockCompany by clearing the Locked flag for the given company.
        Dim q As String = "Update tCompany set Locked = 0 where CompanyKey = " & mlCompanyKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, q, True)

        Return setResponse()

    End Function

    ''' <summary>
    ''' If the CompanyKey conversion fails, ProductVersion is never read, so the update runs for
    ''' company 0 with an empty version; a null version is also written as empty, and single quotes
    ''' are doubled.
    ''' </summary>
    Public Function SetProductVersion(request As ASObject) As ASObject
        Dim newVer As String = ""
        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
            newVer = parms("ProductVersion")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try
        Dim q As String = "Update tPreference Set ProductVersion = '" & If(newVer, "").Replace("'", "''") & "' Where CompanyKey = " & mlCompanyKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, q, True)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Unlike the other company methods, the key is passed as a stored procedure parameter rather
    ''' than concatenated into SQL.
    ''' </summary>
    Public Function CompanyPerformance(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        addTable(d.ExecuteDataTable("spCompanyPerformance"))

        Return setResponse()

    End Function
    Public Function CompanyPerformance2(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Dim mnMonth As Integer
        Dim mnYear As Integer
        ' If either value fails to convert, both are reset together to month 1 and year 1900, even
        ' when Month alone had converted.
        Try
            mnMonth = parms("Month")
            mnYear = parms("Year")
        Catch ex As Exception
            mnMonth = 1
            mnYear = 1900
        End Try
        d.RemoveParameters()
        d.AddParameter("@Month", CLng(mnMonth))
        d.AddParameter("@Year", CLng(mnYear))

        addTable(d.ExecuteDataTable("spCompanyPerformance2"))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns one spCompanyPerformanceDaily table per day, starting at Date and stopping before
    ''' the earlier of Date plus 15 days or today; for example a Date ten days ago gives ten tables,
    ''' while today or a future date gives an empty array.
    ''' </summary>
    Public Function CompanyPerformanceDaily(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Dim useDate As String
        Dim daysData As ArrayList
        Dim dDateStop As Date
        Dim dt As DataTable
        Try
            useDate = parms("Date")
        Catch ex As Exception
            useDate = Today().ToShortDateString()
        End Try
        daysData = New ArrayList
        ' CDate parses the date string using the server's current culture, and each pass reparses
        ' it.
        dDateStop = CDate(useDate).AddDays(15)
        If dDateStop > Today Then dDateStop = Today
        While CDate(useDate) < dDateStop
            d.RemoveParameters()
            d.AddParameter("@UsageDate", CObj(useDate))

            dt = d.ExecuteDataTable("spCompanyPerformanceDaily")
            ' Each table is named with that day's date string; after the first pass useDate holds
            ' a date formatted back into text by VB's conversion, not the client's original
            ' format.
            dt.TableName = "Data_" & useDate
            daysData.Add(dt.Copy())
            useDate = CDate(useDate).AddDays(1)
        End While
        data("days") = daysData.ToArray()
        Return setResponse()

    End Function

    ''' <summary>
    ''' Reads the sptUserGetTransfer rows and returns each as an ASObject with camelCase keys;
    ''' nothing is written to the database.
    ''' </summary>
    Public Function UpdateUsers(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim usersData As ArrayList
        Dim userObj As ASObject
        usersData = New ArrayList
        dt = d.ExecuteDataTable("sptUserGetTransfer")
        For Each dr In dt.Rows
            userObj = New ASObject
            userObj("firstName") = u.OverrideNull(dr("FirstName"))
            userObj("lastName") = u.OverrideNull(dr("LastName"))
            userObj("email") = u.OverrideNull(dr("Email"))
            userObj("userID") = u.OverrideNull(dr("UserID"))
            userObj("password") = u.OverrideNull(dr("Password"))
            userObj("administrator") = u.OverrideNull(dr("Administrator"), 0)
            userObj("phone") = u.OverrideNull(dr("Phone"))
            userObj("title") = u.OverrideNull(dr("Title"))
            userObj("active") = u.OverrideNull(dr("Active"), 0)
            ' userKey, companyKey and companyName are copied as they are, while the other fields
            ' pass through u.OverrideNull.
            userObj("userKey") = dr("UserKey")
            userObj("companyKey") = dr("CompanyKey")
            userObj("companyName") = dr("CompanyName")
            userObj("version") = u.OverrideNull(dr("ProductVersion"))
            userObj("securityGroupHeader") = u.OverrideNull(dr("SecurityGroupHeader"))
            userObj("updatedDate") = u.OverrideNull(dr("DateUpdated")) ' DateTime
            userObj("dateAdded") = u.OverrideNull(dr("DateAdded")) ' DateTime
            userObj("marketingRight") = u.OverrideNull(dr("MarketingRight"))
            usersData.Add(userObj)
        Next
        data("users") = usersData.ToArray()
        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns activation log entries joined to their users; a row qualifies when it is still
    ''' active and was activated on or before Date1, or was deactivated on or after Date2;
    ''' still-active client or vendor logins are left out. If either date fails to read, a fixed
    ''' wide range is used instead.
    ''' </summary>
    Public Function GetActivations(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        Dim d1 As String
        Dim d2 As String
        Dim q As String

        Try
            d1 = parms("Date1")
            d2 = parms("Date2")
        Catch ex As Exception
            d1 = "1/1/1900"
            d2 = "1/1/2050"
        End Try

        q = "Select tActivationLog.*, tUser.FirstName, tUser.LastName, tUser.CompanyKey, tUser.OwnerCompanyKey, ISNULL(tUser.RightLevel, 0) AS RightLevel from tActivationLog inner join tUser on tActivationLog.UserKey = tUser.UserKey Where "
        q &= " NOT (DateDeactivated IS NULL and tUser.ClientVendorLogin = 1) AND "
        ' The dates are placed in the SQL as quoted strings with single quotes doubled, so SQL
        ' Server parses them under its own date settings.
        q &= " ((DateDeactivated IS NULL and DateActivated <= '" & If(d1, "").Replace("'", "''") & "') "
        q &= " OR DateDeactivated >= '" & If(d2, "").Replace("'", "''") & "')"
        d.RemoveParameters()

        addTable(d.ExecuteDataTable(CommandType.Text, q))

        Return setResponse()

    End Function

    Public Function GetUserCount(request As ASObject) As ASObject
        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()


        Dim q As String
        ' For each top-level company, counts active, non-client-or-vendor users with a UserID,
        ' including users owned by it; companies are not filtered on Active or Locked.
        q = "Select CompanyKey, (Select count(*) from tUser (nolock) Where (CompanyKey = c.CompanyKey or OwnerCompanyKey = c.CompanyKey) and Active = 1 and ClientVendorLogin = 0 and Len(UserID) > 0) as UserCount"
        q &= " from tCompany c (nolock)"
        q &= " Where c.OwnerCompanyKey is null"
        d.RemoveParameters()

        dt = d.ExecuteDataTable(CommandType.Text, q)

        addTable(dt, "users")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reports file storage per company in FileSizeData: a cached size when a recent one exists,
    ''' otherwise a live measurement. The size value stays -2 when nothing could be determined, is
    ''' -1 when the folder is missing or the config read fails, and is 0 when the WebDAV server list
    ''' query returns rows.
    ''' </summary>
    Public Function GetFileStorage(ByVal request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()

        Dim dr As DataRow
        Dim NeedNew As Boolean = False
        Dim OpenFileStorageIssue = False
        Dim dTotalSize As Double = -2
        Dim dFileSizeDate As DateTime
        Dim fsObj As ASObject
        Dim fsList As ArrayList = New ArrayList()
        Dim companysToCheck As ArrayList = New ArrayList()

        mlCompanyKey = u.OverrideBlank(parms("CompanyKey"), 0, "")
        ' A positive CompanyKey checks only that company; otherwise all active, unlocked,
        ' top-level companies are checked.
        If mlCompanyKey > 0 Then
            fsObj = New ASObject()
            fsObj("CompanyKey") = mlCompanyKey
            companysToCheck.Add(fsObj)

        Else
            Dim c As String = "SELECT CompanyKey FROM tCompany (nolock) WHERE tCompany.Active = 1 AND tCompany.Locked = 0 AND tCompany.OwnerCompanyKey IS NULL"
            d.RemoveParameters()
            companysToCheck = d.ExecuteArrayList(CommandType.Text, c)

        End If

        For Each fsObj In companysToCheck
            Dim fsReturnObj As New ASObject
            mlCompanyKey = fsObj("CompanyKey")
            ' The per-company values are reset on every pass, so one company's result does not
            ' carry into the next.
            OpenFileStorageIssue = False
            dTotalSize = -2
            dFileSizeDate = Nothing
            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", mlCompanyKey)
                dr = d.ExecuteDataRow("sptWebDAVFileGetSizeInfo")
                If dr IsNot Nothing Then
                    ' FileSizeDate is used only when present; otherwise dFileSizeDate stays
                    ' Nothing, the DateTime minimum, which fails the ten-day test.
                    If u.OverrideNull(dr("FileSizeDate"), "") > "" Then
                        dFileSizeDate = dr("FileSizeDate")
                    End If
                    ' A recorded size newer than ten days is used as is and no live measurement
                    ' follows; an older or missing date marks OpenFileStorageIssue and leads to a
                    ' live measurement.
                    If dFileSizeDate > Now.AddDays(-10) Then
                        dTotalSize = u.OverrideNull(dr("TotalWebDAVFileSize"), 0)
                        NeedNew = True
                    Else
                        NeedNew = False
                        OpenFileStorageIssue = True
                    End If
                Else
                    NeedNew = False
                End If
            Catch
                ' Any failure reading the stored size info also leads to a live measurement.
                NeedNew = False
            End Try
            If NeedNew = False Then
                If f.usingWebDAV(mlCompanyKey) = True Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", mlCompanyKey)
                    Dim dt As DataTable
                    Dim oNode As Xml.XmlNode
                    Dim xDoc As Xml.XmlDocument
                    Dim nodeList As Xml.XmlNodeList

                    dt = d.ExecuteDataTable("sptWebDavServerGetList")
                    ' When sptWebDavServerGetList returns rows, the size is recorded as 0;
                    ' otherwise the folder is read from the DAVFilePath setting in
                    ' files\Web.config under the application root.
                    If d.Populated = True Then
                        dTotalSize = 0
                    Else
                        Try
                            Dim configPath As String = u.EndsWith(HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "files\Web.config"
                            Dim folderPath As String
                            If File.Exists(configPath) Then
                                xDoc = New System.Xml.XmlDocument()
                                xDoc.Load(configPath)
                                nodeList = xDoc.SelectNodes("/configuration/appSettings/add[@key='DAVFilePath']")
                                If Not nodeList Is Nothing Then
                                    If nodeList.Count > 0 Then
                                        oNode = nodeList(0)
                                        If Not oNode Is Nothing Then
                                            folderPath = u.XMLGetAttrValue(oNode, "value")
                                            If folderPath.Length > 0 Then
                                                ' The company key is appended as a folder name, for
                                                ' example key 12 gives the DAV path followed by \12;
                                                ' if the config file or the setting is absent, the
                                                ' size stays -2.
                                                dTotalSize = getFolderSize(u.EndsWith(folderPath, "\") & mlCompanyKey)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            dTotalSize = -1
                        End Try
                    End If
                Else
                    ' Companies not using WebDAV are measured under the FileRoot app setting,
                    ' using the same per-key folder naming.
                    dTotalSize = getFolderSize(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & mlCompanyKey)
                End If

            End If
            fsReturnObj("CompanyKey") = mlCompanyKey
            fsReturnObj("FileStorage") = dTotalSize
            ' The issue flag is sent as the text "True" or "False", not as a Boolean.
            fsReturnObj("OpenFileStorageIssue") = OpenFileStorageIssue.ToString()
            fsList.Add(fsReturnObj)

        Next
        data("FileSizeData") = fsList.ToArray()
        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds up the lengths of the files directly in the folder in bytes; subfolders are not
    ''' counted, an empty folder gives 0 and a missing folder gives -1.
    ''' </summary>
    Private Function getFolderSize(path As String) As Double
        Dim dirInfo As DirectoryInfo
        Dim fInfo As FileInfo()
        Dim tInfo As FileInfo
        Dim totalSize As Double = 0

        dirInfo = New DirectoryInfo(path)
        If dirInfo.Exists Then
            fInfo = dirInfo.GetFiles()
            For Each tInfo In fInfo
                totalSize += tInfo.Length
            Next
        Else
            totalSize = -1

        End If

        Return totalSize

    End Function

    ''' <summary>
    ''' Runs spCompanyBackup directly, writing to c:\backup\; any previous file named after the key,
    ''' for example c:\backup\12.bak for key 12, is deleted first. Any failure is appended as an
    ''' error.
    ''' </summary>
    Public Function BackupCompany(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
            Dim withPassword As Integer = 0
            Try
                withPassword = parms("WithPassword")

            Catch ex As Exception
                withPassword = 0
            End Try
            ' The command timeout is raised to 1200 for this call only through d, since the backup
            ' procedure can run far longer than ordinary queries.
            d.CommandTimeOut = 1200
            ' delete existing backup file
            If u.FileExists("c:\backup\" & mlCompanyKey & ".bak") Then
                IO.File.Delete("c:\backup\" & mlCompanyKey & ".bak")
            End If
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
            d.AddParameter("@BackupPath", SqlDbType.VarChar, 1000, "c:\backup\")
            d.AddParameter("@WithPassword", SqlDbType.Int, 16, withPassword)
            d.ExecNonQuery("spCompanyBackup")

        Catch ex As Exception
            appendError(ex.Message)
        End Try


        Return setResponse()

    End Function
    ''' <summary>
    ''' Does not back up anything itself: it stores WithPassword plus one in tCompany.DoBackup, so 0
    ''' becomes 1 and 1 becomes 2. CompanyKey is read outside any Try, so a key that fails to
    ''' convert raises an exception.
    ''' </summary>
    Public Function BackupCompanyFromService(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        mlCompanyKey = parms("CompanyKey")
        Dim withPassword As Integer = 0
        Try
            withPassword = parms("WithPassword")

        Catch ex As Exception
            withPassword = 0
        End Try
        withPassword += 1
        Dim q As String = "update tCompany set DoBackup = " & withPassword & " where CompanyKey = " & mlCompanyKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, q, True)
        Return setResponse()

    End Function
    Public Function GetBackupLog(request As ASObject) As ASObject

        If Not initAdminSiteRequest(request) Then Return setResponseAccessDenied()
        Try
            mlCompanyKey = parms("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try
        Dim q As String
        ' Returns the company's backup log rows, newest DateCreated first.
        q = "select * from tBackupLog (nolock) where CompanyKey = " & mlCompanyKey & " order by DateCreated desc "

        d.RemoveParameters()

        addTable(d.ExecuteDataTable(CommandType.Text, q))

        Return setResponse()

    End Function


#End Region

End Class
End Namespace
