' Serves as the shared base page: it reads the caller's authentication token, builds a request
' object holding the method name, transaction id and parameters, and checks it through a
' RemoteObjectHandler. Once initRequest returns True, oResponse and its data child exist; the add,
' append and error-query helpers fill or read that one object, and sendResponse stamps the timing
' and writes it out. QS gives page code its values from an encrypted "QS" parameter, which BuildQS
' decrypts into a hashtable once per page instance, or from the plain query string. Other helpers
' emit JavaScript variables, trim DataTable columns and write short success or failure replies.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports MELVOTRO.WJRpt
Imports GALTEVIO.Framework.Enums
Imports WJAPI
Imports GALTEVIO.Framework.Converters
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Security.Cryptography
Imports nsoftware.IPWorksSSL
Imports System.Reflection
Imports com.TheSilentGroup

Namespace WJAPP.Framework
Public Class MobilePage
    Inherits System.Web.UI.Page
    'Methods
    'Note: if oResponse is ever null .. appendError takes cares of that.

    Public renderUI As Boolean 'if true, render the page UI, if false, return as text/html 
    ''' <summary>
    ''' Accumulates one JavaScript "var" declaration per addInitVar call, each ending in CRLF, for
    ''' the page to emit as script.
    ''' </summary>
    Public initData As String = ""
    Private ser As New WJsonSerializer
    Public versionNumber As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    ''' <summary>
    ''' Created by initRequest with "tranID" and "data" keys; appendError also creates it on demand.
    ''' </summary>
    Protected oResponse As Fluorine.ASObject 'response object
    Protected oRequest As New Fluorine.ASObject 'request object
    Public companyKey As Int64
    Public userKey As Int64
    ''' <summary>
    ''' The same instance stored under oResponse("data"), so whatever addTable and addRow add here
    ''' is serialized by sendResponse.
    ''' </summary>
    Public data As Fluorine.ASObject 'request object
    ''' <summary>
    ''' Filled by initRequest, either from the whole "params" JSON field or one entry per form or
    ''' query-string field.
    ''' </summary>
    Public parms As Fluorine.ASObject
    Protected logID As String = ""
    ''' <summary>
    ''' When above zero, setEndTime passes it to the log-completion stored procedure.
    ''' </summary>
    Protected logKey As Int64 = 0
    Protected methodName As String = ""
    Protected logUserKey As Int64 = 0
    Protected ro As RemoteObjectRequest
    Protected dv As DataView
    Protected dt As DataTable
    Protected r As DataRow
    Protected f As New Functions
    Protected d As New DAL
    Protected u As New GALTEVIO.Framework.Utilities
    ''' <summary>
    ''' Returns the same Functions instance as f, so both names share its state.
    ''' </summary>
    Protected ReadOnly Property bi As Functions
        Get
            Return f
        End Get
    End Property
    Protected permissions As Rights
    Protected isClientVendorLogin As Boolean = False

    ''' <summary>
    ''' Set when the page object is built; setEndTime measures the reported server duration from
    ''' this moment.
    ''' </summary>
    Private startTime As DateTime = Now
    Private endTime As DateTime

    Private Params As New Collections.Specialized.NameValueCollection

    ''' <summary>
    ''' When True, QS uses the decrypted hashtable only if a usable encrypted QS value was found,
    ''' else the plain query string; when False it always reads the hashtable.
    ''' </summary>
    Protected DualModeQS As Boolean = True
    ''' <summary>
    ''' Built lazily by BuildQS on the first QS call; mbUseQS is True only when a QS value was
    ''' present and decrypted to a non-empty string.
    ''' </summary>
    Private mhQS As Hashtable
    Private mbUseQS As Boolean

    Public cacheString = "?v=1.0" 'placed at the end of js/css files

    ''' <summary>
    ''' When True, a failed handler validation in initRequest returns False without the logout
    ''' redirect.
    ''' </summary>
    Protected fromEmailBase As Boolean = False
    Public formatOutput As Boolean = False

    Private serializer As New WJsonSerializer
#Region "Method Overrides"
    ''' <summary>
    ''' Token priority is the authString argument, then Request("a"), then QS("a"). A found token is
    ''' copied to the "a" response cookie only when the request has no such cookie or it is blank,
    ''' so an existing cookie is not replaced. With no token, the request cookie's value is used.
    ''' </summary>
    Public Sub readAuthentication(Optional ByVal authString As String = "")

        Dim auth As String = ""
        ' Both keys start at -1 before parseAuth receives them by reference.
        userKey = -1
        companyKey = -1

        Dim networkCookie As String = u.OverrideBlank(authString, u.OverrideBlank(Request("a"), QS("a")))
        If networkCookie.Length > 0 Then
            If Request.Cookies("a") Is Nothing Then
                Response.Cookies("a").Value = networkCookie
            Else
                If u.OverrideBlank(Request.Cookies("a").Value).Length = 0 Then
                    Response.Cookies("a").Value = networkCookie
                End If
            End If
            auth = networkCookie
        Else
            If Not Request.Cookies("a") Is Nothing Then
                auth = u.OverrideBlank(Request.Cookies("a").Value)
            End If
        End If
        u.parseAuth(auth, userKey, companyKey)

    End Sub
    Protected Sub setGuestAuthentication(ByVal _companyKey As Int64)
        ' Issues a token with user key 0 for the given company, so the visitor acts as a guest of
        ' that company.
        Response.Cookies("a").Value = u.getEncryptedAuthToken(0, _companyKey, 10, "", "session")
    End Sub

    ''' <summary>
    ''' Reads the method name (and, on POST, TranID), resolves the token, parses parameters, then
    ''' lets the handler validate. Returns False after redirecting when no usable token exists or
    ''' validation fails; on True, keys, ro, oResponse and data are all ready, which the response
    ''' helpers depend on.
    ''' </summary>
    Protected Overridable Function initRequest(Optional ByVal validateTicket As Boolean = True) As Boolean
        'this function should be in a version in each implementation

        Dim handler As New RemoteObjectHandler
        If Request.HttpMethod.ToUpper = "POST" Then
            oRequest("TranID") = u.OverrideBlank(Request.Form("TranID"))
            oRequest("methodName") = u.OverrideBlank(Request("m"))
        Else
            oRequest("methodName") = u.OverrideBlank(Request.QueryString("m"))
        End If
        If validateTicket Then
            ' A token in the request wins and is mirrored into the cookie only if the cookie is
            ' missing or blank, as in readAuthentication.
            Dim auth As String = u.OverrideBlank(Request("a"))
            If auth.Length > 0 Then
                oRequest("authentication") = auth
                If Request.Cookies("a") Is Nothing Then
                    Response.Cookies("a").Value = auth
                Else
                    If u.OverrideBlank(Request.Cookies("a").Value).Length = 0 Then
                        Response.Cookies("a").Value = auth
                    End If
                End If
            Else
                ' No cookie sends the visitor to default.aspx keeping the encrypted QS; a blank
                ' cookie does the same with m=logout.
                If Request.Cookies("a") Is Nothing Then
                    Response.Redirect("default.aspx?QS=" & u.OverrideBlank(Request.QueryString("QS")))
                    Return False
                Else
                    If u.OverrideBlank(Request.Cookies("a").Value).Trim.Length = 0 Then
                        Response.Redirect("default.aspx?m=logout&QS=" & u.OverrideBlank(Request.QueryString("QS")))
                        Return False
                    End If
                    oRequest("authentication") = Request.Cookies("a").Value

                End If
            End If
        End If 'parse parameters
        ' A non-empty "params" form field is deserialized as the whole parameter object; otherwise
        ' every form field (POST) or every query-string key (GET) becomes a parameter under its
        ' own name.
        parms = New Fluorine.ASObject
        If Request.HttpMethod.ToUpper = "POST" Then
            If u.OverrideBlank(Request.Form("params")).Length > 0 Then
                parms = DeserializeObject(Request.Form("params"))
            Else

                For i As Int16 = 0 To Request.Form.Count - 1
                    parms(Request.Form.Keys(i)) = Request.Form(i)
                Next
            End If

        Else

            For i As Int16 = 0 To Request.QueryString.Count - 1
                parms(Request.QueryString.GetKey(i)) = Request.QueryString(Request.QueryString.GetKey(i))
            Next

        End If
        oRequest("parameters") = parms


        'request is loaded, validation begins here
        If Not handler.initRequest(oRequest, validateTicket, False) Then
            If Not fromEmailBase Then
                Response.Redirect("default.aspx?m=logout&QS=" & u.OverrideBlank(Request.QueryString("QS")))
            End If
            Return False
        End If

        userKey = handler.userKey
        companyKey = handler.companyKey
        ' Permissions are only read when the ticket was validated; otherwise the field keeps its
        ' prior value.
        If validateTicket Then permissions = handler.permissions

        ro = New RemoteObjectRequest(companyKey, userKey)

        methodName = oRequest("methodName")
        oResponse = New Fluorine.ASObject
        oResponse("tranID") = oRequest("TranID") 'set transaction id, nothing done to this outside of passing it back to the client
        data = New Fluorine.ASObject
        oResponse("data") = data
        isClientVendorLogin = handler.isClientVendorLogin

        Return True
    End Function
   
    ''' <summary>
    ''' Values that parse as an invariant-culture number are written bare, others quoted and
    ''' JavaScript-escaped; e.g. ("rate","12.5") gives var rate=12.5; while ("name","O'Neil") gives
    ''' var name='O\'Neil';.
    ''' </summary>
    Protected Sub addInitVar(ByVal varName As String, ByVal varValue As String)
        If Double.TryParse(varValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, Nothing) Then
            initData &= "var " & varName & "=" & varValue & ";" & vbCrLf
        Else
            initData &= "var " & varName & "='" & HttpUtility.JavaScriptStringEncode(varValue) & "';" & vbCrLf
        End If
    End Sub

   
    ''' <summary>
    ''' Uses comma as the delimiter only when a comma appears after the first character, otherwise
    ''' pipe; "Name,Age" and "Name|Age" both keep just the Name and Age columns. Matching is
    ''' case-sensitive, and columns are removed from the passed table itself.
    ''' </summary>
    Protected Sub filterTableColumns(ByRef table As DataTable, ByVal fields As String)

        Dim delim As String = "|"
        If fields.IndexOf(",") > 0 Then delim = ","
        Dim alFields As New ArrayList(fields.Split(delim))
        If alFields.Count = 0 Then Exit Sub
        ' Walks backwards so RemoveAt does not shift the indexes still to be visited.
        For i As Int32 = table.Columns.Count - 1 To 0 Step -1
            If Not alFields.Contains(table.Columns(i).ColumnName) Then
                table.Columns.RemoveAt(i)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Copies each listed column into item under the same key, with the same delimiter rule as
    ''' filterTableColumns; a name that is not a column makes row.Item throw.
    ''' </summary>
    Protected Sub mapFieldsToObject(ByVal item As Fluorine.ASObject, ByVal row As DataRow, ByVal fields As String)
        Dim delim As String = "|"
        If fields.IndexOf(",") > 0 Then delim = ","
        Dim alFields As New ArrayList(fields.Split(delim))
        If alFields.Count = 0 Then Exit Sub
        For i As Int32 = 0 To alFields.Count - 1
            item(alFields(i)) = row.Item(alFields(i))
        Next
    End Sub

    Protected Function errorBox() As String
        Return "<ul id=""pageErrors"" style=""display:none""><li><div class=""errorBox""></div></li></ul> "
    End Function
    Protected Function packageParmsForInitObj() As String
        ' Wraps the serialized parameters in eval( ) so the text can be embedded as a script
        ' expression.
        Return "eval(" & SerializeASObject(parms) & ")"
    End Function

    ''' <summary>
    ''' Reads the whole request body into memory, then rebuilds it line by line so every line ends
    ''' in CRLF whatever the original line endings were.
    ''' </summary>
    Private Function readBody() As String

        Dim len As Int64 = Request.InputStream.Length
        Dim bytes(len) As Byte

        Request.InputStream.Read(bytes, 0, Request.InputStream.Length)

        Dim reader As New System.IO.MemoryStream(bytes)
        Dim StreamReader As New System.IO.StreamReader(reader)

        Dim b As New System.Text.StringBuilder
        Dim cLine As String = ""
        Do
            cLine = StreamReader.ReadLine
            b.Append(cLine & vbCrLf)
        Loop While Not cLine Is Nothing


        StreamReader.Close()
        Return b.ToString()
    End Function

    '############################ response object access ###################################
    Function SerializeASObject(ByVal value As Fluorine.ASObject) As String
        Return ser.SerializeASObject(value)
    End Function
    Function SerializeDataTable(ByVal value As DataTable, Optional ByVal restrictFields As String = Nothing) As String
        ' The filter removes columns from the caller's table, so it stays narrowed after
        ' serialization.
        If Not restrictFields Is Nothing Then
            filterTableColumns(value, restrictFields)
        End If
        Return ser.SerializeDataTable(value)
    End Function
    Function SerializeDataRow(ByVal value As DataRow, Optional ByVal restrictFields As String = Nothing) As String
        If Not restrictFields Is Nothing Then
            ' Filtering works on the row's whole table, so every row of that table loses the
            ' columns.
            filterTableColumns(value.Table, restrictFields)
        End If
        Return ser.SerializeDataRow(value)
    End Function
    Function SerializeField(ByVal row As DataRow, ByVal fld As String) As String
        Return ser.SerializeField(row, fld)
    End Function
    Function SerializeArray(ByVal value As Array) As String
        Return ser.SerializeArray(value)
    End Function
    Function DeserializeObject(ByVal val As String) As Fluorine.ASObject
        Return ser.DeserializeObject(val)
    End Function
    Function DeserializeArray(ByVal val As String) As Array
        Return ser.DeserializeArray(val)
    End Function

    Sub returnSuccess()
        ' Written straight to the response, outside oResponse, for callers that need only a
        ' status.
        Response.Write("{success:true}")
    End Sub
    Sub returnFailure()
        Response.Write("{success:false}")
    End Sub


    Protected Sub setEndTime()
        endTime = Now
        ' Ticks are 100-nanosecond units, 10,000,000 per second; a 25,000,000-tick difference
        ' reports 2.5 seconds.
        oResponse("serverDuration") = (endTime.Ticks - startTime.Ticks) / 10000000

        If logKey > 0 Then
            ' Failures of the log update only go to debug output so the response is still sent.
            Try
                d.RemoveParameters()
                d.AddParameter("@DBLogKey", logKey)
                d.ExecNonQuery("sptDBLogUpdateComplete")
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
            End Try

        End If
    End Sub
    Protected Sub sendResponse()
        ' Needs oResponse to exist, i.e. a successful initRequest or an earlier appendError.
        setEndTime()
        Response.Write(SerializeASObject(oResponse))


    End Sub
    'Response object helpers

    Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Int64 = 0, Optional ByVal errorType As String = "")
        ' Each error holds message, entity, rowIndex and errorType; the "errors" list is created
        ' on first use.
        If oResponse Is Nothing Then oResponse = New Fluorine.ASObject
        If oResponse.ContainsKey("errors") = False Then
            oResponse("errors") = New ArrayList
        End If

        Dim err As New Fluorine.ASObject
        Dim errs As ArrayList = oResponse("errors")
        err.Add("message", message)
        err.Add("entity", entity)
        err.Add("rowIndex", rowindexOrKey)
        err.Add("errorType", errorType)
        errs.Add(err)
    End Sub
    Sub appendWarning(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Int64 = 0, Optional ByVal errorType As String = "")
        ' Same entry shape as appendError, under "warnings"; unlike appendError this needs
        ' oResponse to exist already.
        If oResponse.ContainsKey("warnings") = False Then
            oResponse("warnings") = New ArrayList
        End If

        Dim err As New Fluorine.ASObject
        Dim errs As ArrayList = oResponse("warnings")
        err.Add("message", message)
        err.Add("entity", entity)
        err.Add("rowIndex", rowindexOrKey)
        err.Add("errorType", errorType)
        errs.Add(err)
    End Sub
    ''' <summary>
    ''' A Nothing table adds an empty list under the name. With dataOnly the table is added
    ''' directly; otherwise it is wrapped with rows, success=True and metaData naming "rows" as root
    ''' plus the serialized columns.
    ''' </summary>
    Sub addTable(ByVal tbl As DataTable, Optional ByVal tableName As String = "table", Optional ByVal restrictFields As String = "", Optional ByVal dataOnly As Boolean = True)

        Dim table As New Fluorine.ASObject
        Dim metaData As New Fluorine.ASObject
        If tbl Is Nothing Then
            data.Add(tableName, New ArrayList)
            Exit Sub
        End If

        If restrictFields.Length > 0 Then
            filterTableColumns(tbl, restrictFields)
        End If

        If dataOnly Then
            data.Add(tableName, tbl)
        Else

            metaData("root") = "rows"
            metaData("fields") = ser.SerializeColumns(tbl)

            table("rows") = tbl
            table("success") = True
            table("metaData") = metaData


            data.Add(tableName, table)
        End If

    End Sub
    ''' <summary>
    ''' A Nothing row adds an empty object; otherwise the row is converted to an object after any
    ''' column filtering of its whole table.
    ''' </summary>
    Sub addRow(ByVal row As DataRow, Optional ByVal tableName As String = "table", Optional ByVal restrictFields As String = "")

        If row Is Nothing Then
            data.Add(tableName, New Fluorine.ASObject)
            Exit Sub
        End If

        Dim table As New Fluorine.ASObject
        Dim metaData As New Fluorine.ASObject

        If restrictFields.Length > 0 Then
            filterTableColumns(row.Table, restrictFields)
        End If

        data.Add(tableName, u.getASObjectFromDataRow(row))

    End Sub

    ReadOnly Property errorsExist As Boolean
        Get
            ' True only when the "errors" key exists, holds a list and that list has at least one
            ' entry.
            If oResponse.ContainsKey("errors") = False Then ' If there is no errors key, then errors don't exist
                Return False
            End If


            Dim errs As ArrayList = oResponse("errors")
            If Not IsNothing(errs) Then
                If errs.Count > 0 Then 'if the errors key is there  and the array has atleast one error, return true
                    Return True
                End If
            End If
            Return False 'if we get here, then we know the errors object exists but has no errors.
        End Get
    End Property

    ''' <summary>
    ''' Compares each error's entity with the argument; errors appended without an entity carry "",
    ''' so errorsExistForEntity("") finds them.
    ''' </summary>
    Public Function errorsExistForEntity(ByVal entity As String) As Boolean


        If oResponse.ContainsKey("errors") = False Then
            Return False
        End If

        Dim errs As ArrayList = oResponse("errors")
        If Not IsNothing(errs) Then
            Dim errArr As Array = errs.ToArray

            Dim errObj As Fluorine.ASObject
            For i As Int64 = 0 To errArr.Length - 1
                errObj = errArr(i)
                If errObj("entity") = entity Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the matching error objects in order, or an empty array when there is no "errors"
    ''' list or nothing matches.
    ''' </summary>
    Function getErrorsForEntity(ByVal entity As String) As Array
        Dim errors As New ArrayList
        If oResponse.ContainsKey("errors") Then
            Dim errs As ArrayList = oResponse("errors")
            If Not IsNothing(errs) Then
                Dim errArr As Array = errs.ToArray
                Dim err As Fluorine.ASObject
                For i As Int64 = 0 To errArr.Length - 1
                    err = errArr(i)
                    If err("entity") = entity Then
                        errors.Add(err)
                    End If
                Next
            End If
        End If
        Return errors.ToArray
    End Function

    Public Sub AddParam(ByVal Key As String, ByVal Val As String)
        ' NameValueCollection.Add appends, so adding the same key twice leaves both values joined
        ' by a comma.
        Params.Add(Key, Val)
    End Sub

    ''' <summary>
    ''' On a postback without ForceQS the value comes only from the posted form, bypassing the
    ''' encrypted set; ForceQS skips that check and always goes through the hashtable logic.
    ''' </summary>
    Protected Overridable Function QS(ByVal Key As String, Optional ByVal ForceQS As Boolean = False) As String
        If ForceQS Then
            If mhQS Is Nothing Then
                BuildQS()
            End If
            If DualModeQS Then
                If mbUseQS Then
                    Return u.OverrideBlank(mhQS.Item(Key))
                Else
                    Return u.OverrideBlank(Request.QueryString(Key))
                End If
            Else
                Return u.OverrideBlank(mhQS.Item(Key))
            End If
        Else
            If IsPostBack Then
                'Hide the querystring data from postbacks
                Return u.OverrideBlank(Request.Form(Key))
            Else
                If mhQS Is Nothing Then
                    BuildQS()
                End If
                If DualModeQS Then
                    If mbUseQS Then
                        Return u.OverrideBlank(mhQS.Item(Key))
                    Else
                        Return u.OverrideBlank(Request.QueryString(Key))
                    End If
                Else
                    Return u.OverrideBlank(mhQS.Item(Key))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Takes the encrypted string from the form on postback, else the query string, decrypts it and
    ''' splits on "&amp;". Each item's key is the text before its first "=", and the value has "|"
    ''' turned back into "&amp;", so "next=a.aspx?x=1|y=2" gives next = "a.aspx?x=1&amp;y=2". The
    ''' first occurrence of a key wins and items without "=" are skipped.
    ''' </summary>
    Private Sub BuildQS()
        mhQS = New Hashtable
        Dim sQS As String
        Dim lPos As Int64
        If IsPostBack Then
            sQS = u.OverrideBlank(Request.Form("QS"))
        Else
            sQS = u.OverrideBlank(Request.QueryString("QS"))
        End If
        If Len(sQS) > 0 Then
            mbUseQS = True
            Dim sDecrypt As String = u.Decrypt(sQS, True)
            If sDecrypt.Length > 0 Then
                Dim as1 As String() = sDecrypt.Split("&")
                Dim Item As String
                Dim As1Len As Int16 = as1.Length - 1
                Dim i As Int16
                For i = 0 To As1Len
                    Item = u.OverrideBlank(as1(i))
                    lPos = InStr(Item, "=")
                    If lPos > 0 Then
                        If Not mhQS.Contains(Left(Item, lPos - 1)) Then
                            mhQS.Add(Left(Item, lPos - 1), Replace(Mid(Item, lPos + 1), "|", "&"))
                        End If
                    End If
                Next i
            Else
                mbUseQS = False
            End If
        Else
            mbUseQS = False
        End If

    End Sub
    Protected Function responseErrorsExist(ByVal response As Fluorine.ASObject) As Boolean
        ' Delegates to the shared RemoteObjectRequest check so pages and remote calls judge errors
        ' the same way.
        Return RemoteObjectRequest.responseErrorsExist(response)
    End Function
    Protected Function getResponseErrorMessage(ByVal response As Fluorine.ASObject) As String
        Return RemoteObjectRequest.getResponseErrorMessage(response)
    End Function
    ''' <summary>The company's file-store settings (the WebDAV service reads them for each call).</summary>
    Protected Function getWebDAVServerOptions(ByVal companyKey As Long) As WebDAVServerOptions
        Return f.GetWebDAVServerOptions(companyKey)
    End Function
    ''' <summary>Ends the page with the message as its whole answer, as a finished authorization does.</summary>
    Protected Sub printEndPage(ByVal message As String)
        Response.Write(message)
        ' Response.End stops the rest of the page's processing, so nothing after this call runs
        ' for the request.
        Response.End()
    End Sub
#End Region
End Class
End Namespace
