' Turns mobile page requests into a JSON-style reply and provides helpers for building it. The
' flow starts in initRequest or readAuthentication. These read the method name, authentication
' token, transaction id and parameters from the form, query string or the "a" cookie, and set
' userKey and companyKey. initRequest also creates oResponse with its shared data container. The
' add, append and package methods then fill that reply, and sendResponse stamps the elapsed time
' and writes it out. Other helpers emit JavaScript fragments and data-parms attribute strings for
' page markup.
Imports GALTEVIO.Modules
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.IO.Compression
Imports System
Imports com.TheSilentGroup.Fluorine
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports GALTEVIO.Framework.Converters

Namespace Global.GALTEVIO.Framework

    Partial Public Class MobilePage
        Inherits Page

#Region " Private variables "
        ''' <summary>
        ''' renderUI is never read or written inside this class.
        ''' </summary>
        Public renderUI As Boolean
        ''' <summary>
        ''' Collects one JavaScript var statement per addInitVar call, in the order of the calls.
        ''' </summary>
        Public initData As String = ""

        ''' <summary>
        ''' Serializer used by all the Serialize/Deserialize helpers and by addTable for column
        ''' metadata.
        ''' </summary>
        Private ser As New WJsonSerializer()

        ''' <summary>
        ''' Version of the assembly that holds this page class, as a dotted string.
        ''' </summary>
        Public versionNumber As String = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()

        ''' <summary>
        ''' Reply envelope. initRequest creates it with tranID and data. appendError, appendWarning
        ''' and setEndTime add errors, warnings and serverDuration, and sendResponse serializes it.
        ''' </summary>
        Protected oResponse As ASObject
        ''' <summary>
        ''' Request envelope. initRequest fills TranID, methodName, authentication and parameters
        ''' before passing it to RemoteObjectHandler.initRequest.
        ''' </summary>
        Protected oRequest As New ASObject
        ''' <summary>
        ''' Set to -1 by readAuthentication before parsing, or taken from the handler after a
        ''' successful initRequest.
        ''' </summary>
        Public companyKey As Long
        Public userKey As Long
        ''' <summary>
        ''' Same object as oResponse("data"), so tables and rows added here appear in the serialized
        ''' reply.
        ''' </summary>
        Public data As ASObject
        ''' <summary>
        ''' Incoming parameters, either deserialized from a "params" JSON field or copied field by
        ''' field from the form or query string.
        ''' </summary>
        Public parms As ASObject

        ''' <summary>
        ''' logKey stays 0 unless set elsewhere, and setEndTime records completion only when it is
        ''' positive.
        ''' </summary>
        Protected logID As String = "", logKey As Long = 0, methodName As String = ""
        Protected logUserKey As Long = 0
        ''' <summary>
        ''' Created by initRequest from the authenticated company and user keys.
        ''' </summary>
        Protected ro As RemoteObjectRequest
        Protected cboSettings As ComboSettings

        Protected dv As DataView
        Protected dt As DataTable
        Protected r As DataRow
        ''' <summary>
        ''' Captured when the page object is constructed, so serverDuration covers the page's whole
        ''' life up to setEndTime.
        ''' </summary>
        Private startTime As DateTime = Now()
        Private endTime As DateTime

        ''' <summary>
        ''' Options for the leading entries of lookup lists built by packageLookup. With the
        ''' defaults, a list begins with a single "(None)" entry whose data is an empty string.
        ''' </summary>
        Public class ComboSettings
            Public all As Boolean = false
            Public allText As String = ""
            Public allValue As Integer = -1
            Public isEmpty As Boolean = true
            Public prompts As System.Collections.ArrayList

            ''' <summary>
            ''' The constructor defaults allText to "All". allValue is taken as Long and stored in
            ''' an Integer field.
            ''' </summary>
            Public Sub new(Optional ByVal all As Boolean = false, Optional ByVal allText As String = "All", Optional ByVal allValue As Long = -1, Optional ByVal isEmpty As Boolean = True, Optional prompts As System.Collections.ArrayList = Nothing)
                me.all = all
                me.allText = allText
                me.allValue = allValue
                me.isEmpty = isEmpty
                me.prompts = prompts
            End Sub
        End Class

#End Region

#Region " Public and Protected methods "

        ''' <summary>
        ''' Name/value pairs gathered by AddParam and copied into the report request by
        ''' RunDORLEMEXReport. NameValueCollection keeps repeated keys by joining their values.
        ''' </summary>
        Private Params As New System.Collections.Specialized.NameValueCollection

        Public cacheString As Object = "?v=1.0"
        Public formatOutput As Boolean = False
        Private serializer As New WJsonSerializer

        ''' <summary>
        ''' Resolves the auth token and keeps the "a" cookie in step with it, then fills userKey and
        ''' companyKey through parseAuth.
        ''' </summary>
        Public Sub readAuthentication(Optional ByVal authString As String = "")
            Dim sAuth As String = "", token As String = ""
            userKey = -1
            companyKey = -1

            ' Nested fallbacks: the explicit argument comes first, then the query string "a", then
            ' QS("a", False), then Request.Item("a").
            token = OverrideBlank(authString, OverrideBlank(Request.QueryString("a"), OverrideBlank(QS("a", False), OverrideBlank(Request.Item("a")))))
            ' When a token was supplied, the cookie is rewritten if it is absent, blank or
            ' different, so later requests without "a" reuse the latest token.
            If token.Length > 0 Then
                If Request.Cookies("a") Is Nothing Then
                    Response.Cookies("a").Value = token
                ElseIf OverrideBlank(Request.Cookies("a").Value).Length = 0 Then
                    Response.Cookies("a").Value = token
                ElseIf Not Request.Cookies("a").Value = token Then
                    Response.Cookies("a").Value = token
                End If
                sAuth = token
            Else
                ' With no token supplied, the cookie value is used. With no cookie, parseAuth
                ' receives an empty string and the keys start from -1.
                If Not Request.Cookies("a") Is Nothing Then
                    sAuth = OverrideBlank(Request.Cookies("a").Value)
                End If
            End If

            parseAuth(sAuth, userKey, companyKey, False)

        End Sub

        Protected Sub setGuestAuthentication(ByVal _companyKey As Long)
            ' Issues a guest token for user 0 under the given company and stores it in the "a"
            ' cookie, where readAuthentication's fallback will find it.
            Response.Cookies("a").Value = getEncryptedAuthToken(0, _companyKey, 10, "")
        End Sub

        ''' <summary>
        ''' Must succeed before any of the response helpers are used, because it creates oResponse
        ''' and data. It returns False after redirecting when authentication is missing or rejected.
        ''' </summary>
        Protected Overridable Function initRequest(Optional ByVal validateTicket As Boolean = True) As Boolean
            Dim ax As New RemoteObjectHandler
            Dim authString As String = ""

            ' POST takes TranID from the form and "m" from Request.Item, which searches the query
            ' string, form, cookies and server variables. GET reads "m" only from the query
            ' string.
            If Request.HttpMethod.ToUpper = "POST" Then
                oRequest("TranID") = OverrideBlank(Request.Form("TranID"))
                oRequest("methodName") = OverrideBlank(Request.Item("m"))
            Else
                oRequest("methodName") = OverrideBlank(Request.QueryString("m"))
            End If


            If validateTicket Then
                ' An explicit "a" value wins, and it only seeds the cookie when the cookie is
                ' absent or blank. It never overwrites an existing cookie, unlike
                ' readAuthentication.
                authString = OverrideBlank(Request.Item("a"))
                If authString.Length > 0 Then
                    oRequest("authentication") = authString
                    If Request.Cookies("a") Is Nothing Then
                        Response.Cookies("a").Value = authString
                    ElseIf OverrideBlank(Request.Cookies("a").Value).Length = 0 Then
                        Response.Cookies("a").Value = authString
                    End If
                Else
                    ' With no cookie at all the user goes to the default page. A blank cookie
                    ' instead sends them to the logout method, both keeping the QS query value.
                    If Request.Cookies("a") Is Nothing Then
                        Response.Redirect("default.aspx?QS=" & OverrideBlank(Request.QueryString("QS")))
                        Return False
                    ElseIf OverrideBlank(Request.Cookies("a").Value).Trim.Length = 0 Then
                        Response.Redirect("default.aspx?m=logout&QS=" & OverrideBlank(Request.QueryString("QS")))
                        Return False
                    Else
                        oRequest("authentication") = Request.Cookies("a").Value
                    End If
                End If
            End If

            parms = New ASObject
            ' A non-empty "params" form field is taken as JSON for the whole parameter object.
            ' Otherwise each form field, or on GET each query string key, becomes one entry.
            If Request.HttpMethod.ToUpper = "POST" Then
                If OverrideBlank(Request.Form("params")).Length > 0 Then
                    parms = DeserializeObject(Request.Form("params"))
                Else
                    For x As Int16 = 0 To CShort(Request.Form.Count - 1)
                        parms(Request.Form.Keys(x)) = Request.Form(x)
                    Next x
                End If
            Else
                For x As Int16 = 0 To CShort(Request.QueryString.Count - 1)
                    parms(Request.QueryString.GetKey(x)) = Request.QueryString(Request.QueryString.GetKey(x))
                Next x
            End If
            oRequest("parameters") = parms


            ' The handler checks the assembled request. Failure triggers a logout redirect, and on
            ' success it supplies the authoritative user and company keys.
            If Not ax.initRequest(oRequest, validateTicket, False) Then
                Response.Redirect("default.aspx?m=logout&QS=" & OverrideBlank(Request.QueryString("QS")))
                Return False
            End If

            userKey = ax.userKey
            companyKey = ax.companyKey
            ro = New RemoteObjectRequest(companyKey, userKey)

            methodName = oRequest("methodName")

            oResponse = New ASObject
            ' Echoes the client's TranID so the caller can match the reply to its request. On GET,
            ' TranID was never set and echoes as empty.
            oResponse("tranID") = oRequest("TranID")

            data = New ASObject
            oResponse("data") = data

            Return True

        End Function

        Protected Sub loadSession()
            ' Builds the session from userKey, so it needs initRequest or readAuthentication to
            ' have run first.
            s = New DBSession()
            s.Load("user", userKey, False)
        End Sub

#End Region

        ''' <summary>
        ''' Emits an unquoted JavaScript number when the value parses as an invariant-culture float,
        ''' otherwise an escaped single-quoted string. For example, ("n","42") gives var n=42; and
        ''' ("t","it's") gives var t='it\'s';.
        ''' </summary>
        Protected Sub addInitVar(ByVal varName As String, ByVal varValue As String)
            If Double.TryParse(varValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, Nothing) Then
                initData += "var " & varName & "=" & varValue & ";" & vbNewLine
            Else
                initData += "var " & varName & "='" & System.Web.HttpUtility.JavaScriptStringEncode(varValue) & "';" & vbNewLine
            End If
        End Sub

        ''' <summary>
        ''' Removes, in place, every column not named in fields, so the caller's table, and any row
        ''' bound to it, loses those columns for later use too.
        ''' </summary>
        Protected Sub filterTableColumns(ByRef table As DataTable, ByVal fields As String)
            Dim delim As String = "|"
            ' A comma after the first character switches the separator. "Name,Age" splits on
            ' commas, and "Name|Age" splits on the pipe.
            If fields.IndexOf(",") > 0 Then delim = ","
            Dim flds As New ArrayList(fields.Split(delim))
            If flds.Count = 0 Then Exit Sub

            ' Iterates from the last column down so RemoveAt does not shift columns still to be
            ' checked.
            For x As Integer = table.Columns.Count - 1 To 0 Step -1
                If Not flds.Contains(table.Columns(x).ColumnName) Then table.Columns.RemoveAt(x)
            Next
        End Sub

        ''' <summary>
        ''' Copies each listed column into item under the same key, using the same separator rule as
        ''' filterTableColumns. A name that is not a column of row makes DataRow.Item throw.
        ''' </summary>
        Protected Sub mapFieldsToObject(ByVal item As ASObject, ByVal row As DataRow, ByVal fields As String)
            Dim delim As String = "|"
            If fields.IndexOf(",") > 0 Then delim = ","
            Dim flds As New ArrayList(fields.Split(delim))
            If flds.Count = 0 Then Exit Sub

            For x As Integer = 0 To flds.Count - 1
                item(flds(x)) = row.Item(flds(x))
            Next
        End Sub

#Region " Custom Control methods "

        Protected Function errorBox() As String
            Return "<ul id=""pageErrors"" style=""display:none""><li><div class=""errorBox""></div></li></ul> "
        End Function

#End Region

        Protected Function packageParmsForInitObj() As String
            ' The JSON is escaped and wrapped in eval('(...)') so the page script rebuilds parms
            ' as an object. The parentheses make eval read the braces as an object literal, not a
            ' block.
            Return "eval('(" & System.Web.HttpUtility.JavaScriptStringEncode(SerializeASObject(parms)) & ")')"
        End Function

        '--------------------------------------------------------------------------------
        ' read the body of the request in case it's too big for form parameters
        '--------------------------------------------------------------------------------
        Private Function readBody() As String

            ' Buffers the whole request body in memory, then reads it back line by line, ending
            ' each line with vbNewLine.
            Dim length As Long = Request.InputStream.Length
            Dim binData(CInt(length)) As Byte

            Request.InputStream.Read(binData, 0, Request.InputStream.Length)
            Dim responseStream As System.IO.Stream = New IO.MemoryStream(binData)
            Dim responseReader As New IO.StreamReader(responseStream)

            Dim sb As New Text.StringBuilder
            Dim responseData As String = ""
            Do
                responseData = responseReader.ReadLine()
                sb.Append(responseData & vbNewLine)
            Loop Until responseData Is Nothing

            responseReader.Close()
            Return sb.ToString()

        End Function

        '--------------------------------------------------------------------------------
        ' Serialization Helpers
        '--------------------------------------------------------------------------------
        Public Function SerializeASObject(ByVal value As ASObject) As String
            ' Dates are written as year-month-day, 'T', then hours:minutes:seconds, with no
            ' fractional seconds or time zone.
            Return ser.SerializeASObject(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        End Function

        Public Function SerializeDataTable(ByVal value As DataTable, Optional ByVal restrictFields As String = Nothing) As String
            ' restrictFields removes columns from the passed table itself before serializing.
            If Not restrictFields Is Nothing Then filterTableColumns(value, restrictFields)
            Return ser.SerializeDataTable(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        End Function

        Public Function SerializeDataRow(ByVal value As DataRow, Optional ByVal restrictFields As String = Nothing) As String
            ' Filtering applies to the row's whole table, so sibling rows lose the same columns.
            If Not restrictFields Is Nothing Then filterTableColumns(value.Table, restrictFields)
            Return ser.SerializeDataRow(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        End Function

        Public Function SerializeField(ByVal row As DataRow, ByVal fld As String) As String
            ' "=" is handed to the serializer as the separator for the field output, which
            ' getPreferences appends after "wj.preferences.".
            Return ser.SerializeField(row, fld, "=")
        End Function

        Public Function SerializeArray(ByVal value As Array) As String
            Return ser.SerializeArray(value)
        End Function

        Public Function DeserializeObject(ByVal val As String) As ASObject
            Return ser.DeserializeObject(val)
        End Function

        Public Function DeserializeArray(ByVal val As String) As Array
            Return ser.DeserializeArray(val)
        End Function

        Public Sub returnSuccess()
            ' Writes a JavaScript object literal with an unquoted key, not strict JSON.
            Response.Write("{success:true}")
        End Sub

        Public Sub returnFailure()
            Response.Write("{success:false}")
        End Sub

        '--------------------------------------------------------------------------------
        ' Standard Response Methods
        '--------------------------------------------------------------------------------
        Protected Sub setEndTime()
            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds. A
            ' difference of 15,000,000 ticks yields 1.5.
            endTime = Now()
            oResponse("serverDuration") = (endTime.Ticks - startTime.Ticks) / 10000000

            ' When logKey is positive, completion is recorded under that key. Any exception goes
            ' only to debug output, so the reply is still sent.
            If logKey > 0 Then
                Try
                    d.RemoveParameters(False)
                    d.AddParameter("@DBLogKey", logKey, 0, 0)
                    d.ExecNonQuery("sptDBLogUpdateComplete")
                Catch ex As System.Exception
                    Debug.WriteLine(ex.Message)
                End Try
            End If
        End Sub

        Protected Sub sendResponse()
            ' Timing is stamped before serialization so serverDuration is included in the written
            ' reply.
            setEndTime()

            Response.Write(SerializeASObject(oResponse))
        End Sub

        Public Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional ByVal errorType As String = "")

            ' Creates the envelope and the errors list on first use, so errors can be recorded
            ' even before initRequest has built oResponse.
            If oResponse Is Nothing Then oResponse = New ASObject

            If Not oResponse.ContainsKey("errors") Then oResponse("errors") = New ArrayList

            ' Each entry carries message, entity, rowIndex and errorType. errorsExistForEntity and
            ' getErrorsForEntity match on entity.
            Dim a As New ASObject
            Dim errors As ArrayList = oResponse("errors")
            a.Add("message", message)
            a.Add("entity", entity)
            a.Add("rowIndex", rowindexOrKey)
            a.Add("errorType", errorType)
            errors.Add(a)

        End Sub

        Public Sub appendWarning(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional ByVal errorType As String = "")
            ' Adds entries shaped like appendError's under "warnings". It relies on oResponse
            ' already existing.
            If Not oResponse.ContainsKey("warnings") Then oResponse("warnings") = New ArrayList

            Dim a As New ASObject
            Dim warnings As ArrayList = oResponse("warnings")
            a.Add("message", message)
            a.Add("entity", entity)
            a.Add("rowIndex", rowindexOrKey)
            a.Add("errorType", errorType)
            warnings.Add(a)

        End Sub

        ''' <summary>
        ''' Adds a table to data under tableName. Data.Add rejects a name already used in the same
        ''' reply.
        ''' </summary>
        Public Sub addTable(ByVal tbl As DataTable, Optional ByVal tableName As String = "table", Optional restrictFields As String = "", Optional ByVal dataOnly As Boolean = True)
            Dim oTable As New ASObject
            Dim asMeta As New ASObject

            If tbl Is Nothing Then
                ' A missing table becomes an empty list so the client receives [] rather than
                ' null.
                data.Add(tableName, New ArrayList) 'json style empty array instead of nothing
            Else

                If restrictFields.Length > 0 Then
                    filterTableColumns(tbl, restrictFields)
                End If

                ' dataOnly sends the rows as they are. Otherwise the rows are wrapped with success
                ' and metaData, where metaData names "rows" as the root and lists the serialized
                ' column definitions.
                If dataOnly Then
                    data.Add(tableName, tbl)
                Else
                    asMeta("root") = "rows"
                    asMeta("fields") = ser.SerializeColumns(tbl)

                    oTable("rows") = tbl
                    oTable("success") = True
                    oTable("metaData") = asMeta
                    data.Add(tableName, oTable)
                End If

            End If
        End Sub

        ''' <summary>
        ''' A missing row becomes an empty object. Otherwise restrictFields trims the row's table in
        ''' place before the row is converted.
        ''' </summary>
        Public Sub addRow(ByVal row As DataRow, Optional ByVal tableName As String = "table", Optional restrictFields As String = "")
            If row Is Nothing Then
                data.Add(tableName, New ASObject)
            Else
                Dim oTable As New ASObject
                Dim asMeta As New ASObject

                If restrictFields.Length > 0 Then
                    filterTableColumns(row.Table, restrictFields)
                End If

                data.Add(tableName, getASObjectFromDataRow(row))
            End If
        End Sub

        ''' <summary>
        ''' True only when an "errors" list exists and holds at least one entry.
        ''' </summary>
        Public ReadOnly Property errorsExist() As Boolean
            Get
                Dim errors As ArrayList

                If oResponse.ContainsKey("errors") Then
                    errors = oResponse("errors")
                    If Not IsNothing(errors) Then
                        If errors.Count > 0 Then Return True
                    End If
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Scans a snapshot of the errors list and stops at the first entry whose entity equals the
        ''' argument.
        ''' </summary>
        Public Function errorsExistForEntity(ByVal entity As String) As Boolean
            Dim oError As ASObject
            Dim errors As ArrayList
            Dim errorsArray As Array

            If oResponse.ContainsKey("errors") Then
                errors = oResponse("errors")
                If Not IsNothing(errors) Then
                    errorsArray = errors.ToArray
                    For x As Long = 0 To errorsArray.Length - 1
                        oError = errorsArray(x)
                        If oError("entity") = entity Then Return True
                    Next
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns matching errors in the order they were added, or an empty array when none match
        ''' or no errors exist.
        ''' </summary>
        Public Function getErrorsForEntity(ByVal entity As String) As Array
            Dim oError As ASObject
            Dim errors As ArrayList
            Dim errorsArray As Array
            Dim entityErrors As New ArrayList

            If oResponse.ContainsKey("errors") Then
                errors = oResponse("errors")
                If Not IsNothing(errors) Then
                    errorsArray = errors.ToArray
                    For x As Long = 0 To errorsArray.Length - 1
                        oError = errorsArray(x)
                        If oError("entity") = entity Then entityErrors.Add(oError)
                    Next
                End If
            End If
            Return entityErrors.ToArray
        End Function


        ''' <summary>
        ''' Pairs added here are sent on the next RunDORLEMEXReport call made by this page.
        ''' </summary>
        Public Sub AddParam(ByVal Key As String, ByVal Val As String)
            Params.Add(Key, Val)
        End Sub

        ''' <summary>
        ''' Builds a report request and runs it through the late-bound run method of obj. It returns
        ''' a print-page link, or an empty string after copying any reported errors into this reply.
        ''' </summary>
        Public Function RunDORLEMEXReport(ByVal obj As Object, Optional ByVal aspxCaller As Boolean = False, Optional parentPage As System.Web.UI.Page = Nothing) As String
            Dim asParms, asRequest As New ASObject
            Dim asResponse As ASObject
            Dim key As Object, ret As String = ""

            asRequest("culture") = s.Culture
            asRequest("authentication") = getEncryptedAuthToken(s.UserKey, s.CompanyKey, 5, "")
            asRequest("aspxCaller") = aspxCaller

            ' Every AddParam pair is copied first. exportType is then set from the ExportType
            ' entry by way of OverrideBlank.
            For Each key In Params
                asParms(key) = Params(key)
            Next

            asParms("exportType") = OverrideBlank(Params("ExportType"), 2, "")
            asRequest("parameters") = asParms

            asResponse = obj.run(asRequest)

            ' When the reply contains errors, only their messages are kept, with no entity or row
            ' index.
            If asResponse.Contains("errors") Then
                For Each oError As Object In asResponse("errors")
                    Me.appendError(oError("message"))
                Next
            Else
                ' Backslashes in the returned file name become forward slashes. For example,
                ' "sub\a.pdf" becomes serverPath & "/report_files/sub/a.pdf", passed as
                ' ReportFileName to report_print.aspx.
                Dim serverPath As String = GetAppSetting("PublicSiteAddress")
                ret = asResponse("fileName")
                ret = BuildLink(serverPath & "/reports/report_print.aspx", "ReportFileName=" & serverPath & "/report_files/" & Replace(ret, "\", "/"), False)
            End If

            Return ret
        End Function

#Region " Lookup methods "
        ''' <summary>
        ''' Uses the default ComboSettings, so the list starts with a "(None)" entry and has no
        ''' "All" entry.
        ''' </summary>
        Protected Function packageLookup(ByVal tbl As DataTable, ByVal labelField As String, ByVal keyField As String, Optional ByVal additionalFields As String = "") As Array
            Return packageLookup(tbl, labelField, keyField, New MobilePage.ComboSettings(), additionalFields)
        End Function

        ''' <summary>
        ''' Turns each table row into a {label, data} item after the combo default entries.
        ''' additionalFields is pipe-separated and yields both an object and its serialized string.
        ''' </summary>
        Protected Function packageLookup(ByVal tbl As DataTable, ByVal labelField As String, ByVal keyField As String, ByVal settings As MobilePage.ComboSettings, Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "") As Array
            Dim list As New ArrayList
            Dim item As ASObject
            Dim aFields() As String = additionalFields.Split("|")

            setComboDefaults(list, settings)

            For Each row As DataRow In tbl.Rows
                item = New ASObject
                item("label") = row(labelField)
                item("data") = row(keyField)

                If additionalFields.Length > 0 Then
                    Dim extras As New ASObject
                    For Each fld As String In aFields
                        extras(fld) = row(fld)
                    Next

                    item("additionalFields") = extras
                    item("additionalFieldsString") = SerializeASObject(extras)

                End If

                ' With activeField given, only rows whose activeField value, after OverrideNull
                ' with default 0, equals 1 are added. Extras are still built for the rows that are
                ' skipped.
                If activeField.Length > 0 Then
                    If OverrideNull(row(activeField), 0) = 1 Then list.Add(item)
                Else
                    list.Add(item)
                End If

            Next

            Return list.ToArray
        End Function

        Protected Function packageLookup(ByVal arr As Array, ByVal labelField As String, ByVal keyField As String, Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "") As Array
            Return packageLookup(arr, labelField, keyField, New MobilePage.ComboSettings(), additionalFields, activeField)
        End Function

        ''' <summary>
        ''' Same output shape as the table overload, but each array element must be an ASObject. The
        ''' active test runs first, so inactive elements are skipped before any extras are built.
        ''' </summary>
        Protected Function packageLookup(ByVal arr As Array, ByVal labelField As String, ByVal keyField As String, ByVal settings As MobilePage.ComboSettings, Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "") As Array
            Dim list As New ArrayList
            Dim item, extras As ASObject
            Dim aFields() As String = additionalFields.Split("|")
            Dim active As Boolean

            setComboDefaults(list, settings)

            For Each row As ASObject In arr
                active = False
                If activeField.Length > 0 Then
                    If OverrideNull(row(activeField), 0) = 1 Then active = True
                Else
                    active = True
                End If

                If active Then
                    item = New ASObject
                    item("data") = row(keyField)
                    item("label") = row(labelField)

                    ' The item is added before its extras are attached. Because the list holds the
                    ' same object, the extras still appear in the result.
                    list.Add(item)

                    If additionalFields.Length > 0 Then
                        extras = New ASObject
                        For Each fld As String In aFields
                            extras(fld) = row(fld)
                        Next

                        item("additionalFields") = extras
                        item("additionalFieldsString") = SerializeASObject(extras)

                    End If

                End If
            Next

            Return list.ToArray
        End Function

        ''' <summary>
        ''' Puts the optional leading entries in a fixed order: "(None)" with empty data first, then
        ''' the "All" entry using allText and allValue.
        ''' </summary>
        Private Sub setComboDefaults(ByRef itemList As ArrayList, ByVal settings As MobilePage.ComboSettings)
            Dim item As New ASObject

            If Not settings.prompts Is Nothing Then
                If settings.prompts.Count > 0 Then
                End If
            End If

            ' The "(None)" entry is added only when settings.isEmpty is True.
            If settings.isEmpty Then
                item = New ASObject
                item("data") = ""
                item("label") = "(None)"
                itemList.Add(item)
            End If

            ' The "All" entry is added only when settings.all is True. With the constructor
            ' defaults it reads "All" with value -1.
            If settings.all Then
                item = New ASObject
                item("data") = settings.allValue
                item("label") = settings.allText
                itemList.Add(item)
            End If
        End Sub

        Protected Function useInitLoad(ByVal labelField As String, ByVal keyField As String, ByVal list As String, Optional ByVal additionalFields As String = "") As Array
            Return useInitLoad(labelField, keyField, list, New MobilePage.ComboSettings(), additionalFields)
        End Function

        ''' <summary>
        ''' Sends the list name, a null check time and the current companyKey and userKey to
        ''' spInitLoad, so one of the authentication methods must run first. The returned rows go
        ''' through packageLookup.
        ''' </summary>
        Protected Function useInitLoad(ByVal labelField As String, ByVal keyField As String, ByVal list As String, ByVal settings As MobilePage.ComboSettings, Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "") As Array
            d.RemoveParameters(False)
            d.AddParameter("@List", list, 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
            d.AddParameter("@UserKey", Me.userKey, 0, 0)

            Dim tbl As DataTable = d.ExecuteDataTable("spInitLoad")

            Return packageLookup(tbl, labelField, keyField, settings, additionalFields, activeField)

        End Function
#End Region

#Region " JavaScript preferences for initialization and other pages "
        ''' <summary>
        ''' Produces one JavaScript statement per pipe-separated right, loading the session first if
        ''' needed. For example, "edit|delete" yields wj.rights.edit=...;wj.rights.delete=...;.
        ''' </summary>
        Protected Function getRights(ByVal rights As String) As String
            If Not s.hasRights Then loadSession()
            Dim arr() As String = rights.Split("|")

            Dim right As String
            Dim output As String = ""
            For Each right In arr
                ' ToString.ToLower turns a Boolean True into true, so the output is valid
                ' JavaScript.
                output += "wj.rights." & right & "=" & s.Right(right).ToString.ToLower & ";"
            Next

            Return output
        End Function

        Protected Function getPreferences(ByVal prefs As String) As String
            ' Reads one preference row for the current company and emits a wj.preferences
            ' statement for each pipe-separated field name.
            Dim dr As DataRow = f.GetPreferenceRow(Me.companyKey)
            Dim arr() As String = prefs.Split("|")

            Dim pref As String
            Dim output As String = ""
            For Each pref In arr
                output += "wj.preferences." & SerializeField(dr, pref) & ";"
            Next

            Return output
        End Function

        Protected Function opportunityLookupParms(Optional ByVal activeOnly As Boolean = False, Optional ByVal requireCompany As Boolean = False) As String
            ' Boolean ToString yields "True"/"False". For example, opportunityLookupParms(True)
            ' gives data-parms="activeOnly=True&requireCompany=False".
            Return "data-parms=""activeOnly=" & activeOnly.ToString & "&requireCompany=" & requireCompany.ToString & """"
        End Function

        Protected Function projectLookupParms(Optional ByVal activeOption As ProjectActiveStatus = ProjectActiveStatus.All, Optional ByVal accountingTypeLookup As Boolean = False, Optional ByVal clientKey As Long = -1, Optional ByVal glCompanyKey As Long = -1) As String
            ' The enum is concatenated as its numeric value. The -1 defaults for clientKey and
            ' glCompanyKey are sent literally.
            Return "data-parms=""activeOption=" & activeOption & "&accountingTypeLookup=" & accountingTypeLookup.ToString & "&clientKey=" & clientKey.ToString & "&glCompanyKey=" & glCompanyKey.ToString & """"
        End Function

        Protected Function companyLookupParms(Optional ByVal activeOnly As Boolean = False, Optional ByVal parentCompaniesOnly As Boolean = False) As String
            Return "data-parms=""activeOnly=" & activeOnly.ToString & "&parentCompaniesOnly=" & parentCompaniesOnly.ToString & """"
        End Function

        Protected Function contactLookupParms(Optional ByVal activeOnly As Boolean = False, Optional ByVal searchMode As String = "contacts", Optional ByVal requireCompany As Boolean = False, Optional ByVal fullUsersOnly As Boolean = False) As String
            ' searchMode is lower-cased before it is placed in the attribute, so "Contacts" and
            ' "contacts" produce the same string.
            searchMode = OverrideBlank(searchMode).ToLower
            Return "data-parms=""searchMode=" & searchMode & "&requireCompany=" & requireCompany.ToString & "&activeOnly=" & activeOnly.ToString & "&fullUsersOnly=" & fullUsersOnly.ToString & """"
        End Function

        Protected Function taskLookupParms(Optional ByVal taskRestriction As TaskRestriction = Nothing, Optional ByVal restrictToUserAssigned As Boolean = False, Optional ByVal source As String = "", Optional ByVal entity As String = "", Optional ByVal entityKey As Long = Nothing)
            ' Omitted arguments give taskRestriction and entityKey as 0 and empty source and
            ' entity. source and entity are inserted without escaping.
            Return "data-parms=""taskRestriction=" & taskRestriction & "&restrictToUserAssigned=" & restrictToUserAssigned & "&source=" & source & "&entity=" & entity & "&entityKey=" & entityKey.ToString & """"
        End Function

#End Region

    End Class

End Namespace
