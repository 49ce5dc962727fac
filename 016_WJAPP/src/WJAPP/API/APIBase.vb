' Handles JSON API requests for derived endpoint classes. processRequest reads and normalizes the
' body so parameters always sit under "array", loads the company's rate limits and sends the HTTP
' verb to the matching abstract handler. In its Finally block, buildResponse turns the per-request
' errors, success and failure lists, data and gridKey into one JSON envelope and settles the
' status code. The protected helpers convert between the API shape (camelCase names, encrypted
' keys, flat custom fields) and the internal shape (Pascal-case EDI records, DataTables,
' custom-field objects). Each step is written to the API log under the request's guid. The shared
' lists exist only after processRequest has started.
Imports System.Data
Imports GALTEVIO.Framework
Imports System.Text
Imports System.Web
Imports System.IO
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    ''' <summary>
    ''' processRequest, the log routines and the rate check read the public request fields context,
    ''' request, response, path, guid, companyKey, userKey, the tokens and ip. These must be set
    ''' before processRequest runs. Derived classes supply the four verb handlers and call the
    ''' protected helpers from them.
    ''' </summary>
    Public MustInherit Class APIBase
        Inherits GALTEVIO.Framework.Utilities
        ''' <summary>
        ''' Each instance gets one DAL, one Utilities and one Functions object. The ReadOnly aliases
        ''' below point at these same three objects, so parameters added through db or p are the
        ''' ones that d.RemoveParameters clears.
        ''' </summary>
        Protected d As New GALTEVIO.Framework.DAL
        Protected u As New GALTEVIO.Framework.Utilities
        Protected ag As New GALTEVIO.Framework.Functions
        ' The same DAL, utilities and functions under the other names the endpoints use.
        Protected ReadOnly db As GALTEVIO.Framework.DAL = d, p As GALTEVIO.Framework.DAL = d
        Protected ReadOnly app As GALTEVIO.Framework.Utilities = u, gu As GALTEVIO.Framework.Utilities = u
        Protected ReadOnly companyData As GALTEVIO.Framework.Functions = ag, validator As GALTEVIO.Framework.Functions = ag
        Protected ReadOnly Jevent As GALTEVIO.Framework.Functions = ag, ProjectFunctions As GALTEVIO.Framework.Functions = ag, bizActivity As GALTEVIO.Framework.Functions = ag
        ''' <summary>
        ''' Rights for the current user. addCustomFields creates it on first need and reuses it for
        ''' the rest of the request.
        ''' </summary>
        Protected r As Rights
        ''' <summary>
        ''' processRequest fills this with the raw request text. It is parsed into parms only when
        ''' it is longer than three characters.
        ''' </summary>
        Protected body As String = ""
        Protected jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer
        ''' <summary>
        ''' processRequest creates errors, success and failure fresh at its start, and buildResponse
        ''' emits them as the "errors", "success" and "failure" arrays. Helpers that append to them
        ''' need processRequest to have created them first.
        ''' </summary>
        Protected errors As ArrayList
        Protected success As ArrayList
        Protected failure As ArrayList
        Protected data As ASObject 'This is response data.
        ''' <summary>
        ''' After bodyToArray this always holds an "array" entry. It stays Nothing when the body is
        ''' three characters or shorter.
        ''' </summary>
        Protected parms As ASObject 'This is an incoming request parms object.
        ''' <summary>
        ''' When true, buildResponse writes pollingData verbatim instead of the serialized envelope.
        ''' </summary>
        Protected isPolling As Boolean = False
        Protected pollingData As String
        ''' <summary>
        ''' When true, buildResponse wraps the serialized envelope in square brackets, so the body
        ''' is a one-element JSON array.
        ''' </summary>
        Protected isRecentHook As Boolean = False
        ''' <summary>
        ''' setDBRateLimits loads these company limits. A value of zero means the company set none,
        ''' and validRateLimit then falls back to the app settings.
        ''' </summary>
        Protected apiDatasetRateLimit As Integer
        Protected apiNoDatasetRateLimit As Integer
        Protected apiReportMinuteRateLimit As Integer
        Protected apiReportActiveRateLimit As Integer
        Protected apiReportCFMaximum As Integer
        ''' <summary>
        ''' Defaults to 100000 when the company row leaves it blank. When no company row comes back
        ''' it keeps its earlier value, which is zero on a new instance.
        ''' </summary>
        Protected apiReportLimit As Integer
        ''' <summary>
        ''' Stays -1 until a caller sets it. It is written to every log row and passed to the
        ''' Rights, custom-field, email and EDI helpers.
        ''' </summary>
        Public userKey As Long = -1
        Public companyKey As Long
        Public context As HttpContext
        Public request As HttpRequest
        Public response As HttpResponse
        Public myEvent As String = ""
        Public path As String = ""
        ''' <summary>
        ''' Log id for the request. Every sptApiLog call sends it as ApiLogKey, buildResponse
        ''' returns it as "logid", and the unhandled-error path reports it back as an error message.
        ''' </summary>
        Public guid As String = ""
        Public ip As String = ""
        Public userToken As String = ""
        Public apiAccessToken As String = ""
        Public reportKey As Long
        ''' <summary>
        ''' Set from a failing entry's gridKey. buildResponse echoes it only when it is not empty,
        ''' and when several entries fail the last one wins.
        ''' </summary>
        Public gridKey As String = ""
        ''' <summary>
        ''' addField fills this across every call on the instance and attaches it to each
        ''' destination record. All records built in one request therefore share one growing map
        ''' keyed by destination field name.
        ''' </summary>
        Public validationFieldMap As New Hashtable
        Public validationFieldMapDetail As New Hashtable
        ''' <summary>
        ''' Values are the HTTP codes written to the response. None and its alias Empty are 0, which
        ''' createErrorObj treats as "no status" and leaves out of error objects.
        ''' </summary>
        Public Enum StatusCodes
            MULTISTATUS = 207
            BAD_REQUEST = 400
            NOT_FOUND = 404
            FORBIDDEN = 403
            INTERNAL_SERVER_ERROR = 500
            METHOD_NOT_ALLOWED = 405
            NO_CONTENT = 204
            OK = 200
            CREATED = 201
            MOVED_PERMANENTLY = 301
            UNAUTHORIZED = 401
            TOO_MANY_REQUESTS = 429
            None = 0
            Empty = None
        End Enum
        ''' <summary>
        ''' The handlers run inside processRequest's Try block. An exception they throw is logged
        ''' and, unless the status is already 400, becomes a 500 carrying the logid. buildResponse
        ''' still runs afterwards.
        ''' </summary>
        Public MustOverride Sub getHandler()
        Public MustOverride Sub postHandler()
        Public MustOverride Sub putHandler()
        Public MustOverride Sub deleteHandler()

        ''' <summary>
        ''' When true, POST and PUT skip the row-count log update, and toImportRecord copies the
        ''' flag onto each EDI record.
        ''' </summary>
        Public isImport As Boolean = False

        ''' <summary>
        ''' Order of work: create the per-request lists, read the body, parse it, load the company
        ''' limits, then dispatch. Only the GET branch passes through validRateLimit. Every exit,
        ''' including the early Returns, goes through Finally.
        ''' </summary>
        Public Sub processRequest()
            Try
                log(" [APIBase Process Request] ", context.Request.HttpMethod)
                errors = New ArrayList
                success = New ArrayList
                failure = New ArrayList
                data = New ASObject
                ' VB array bounds make this buffer Length + 1 bytes, and the read fills the first
                ' Length of them. Rewinding the stream to position 0 first means the whole body is
                ' read even if something has already consumed it.
                Dim receiveStream(request.InputStream.Length) As Byte
                request.InputStream.Position = 0
                request.InputStream.Read(receiveStream, 0, request.InputStream.Length)
                body = u.ByteString(receiveStream)
                ' The verb is upper-cased so the Select below matches any casing. A blank request
                ' type falls to the unsupported-method branch and gets 405.
                Dim method As String = u.OverrideBlank(request.RequestType).ToUpper
                log("[ Path] " & path & vbCrLf & "; [Body] " & u.OverrideBlank(body))
                ' A body of three characters or fewer, such as an empty string or "{}", counts as
                ' no body. parms then stays Nothing, and POST and PUT are rejected with 400 below.
                If body.Length > 3 Then
                    Try
                        ' Invalid JSON returns early here, but Finally still runs. buildResponse
                        ' then sends the "Invalid JSON object" error with the 400 set just before.
                        parms = bodyToArray(jsonSer.DeserializeObject(body))
                    Catch ex As Exception
                        appendError("Invalid JSON object")
                        setupResponse(context, StatusCodes.BAD_REQUEST)
                        Return
                    End Try
                End If
                ' Company limits are loaded for every verb before dispatch, although only the GET
                ' branch checks them.
                setDBRateLimits()
                Select Case method
                    Case "GET"
                        ' When the limit is hit, validRateLimit has already appended the error and
                        ' set 429. The handler is skipped and Finally sends that envelope.
                        If (validRateLimit()) Then
                            getHandler()
                        End If
                    Case "POST"
                        If parms Is Nothing Then
                            appendError("An http POST requires a body of parameters", "", Nothing, StatusCodes.BAD_REQUEST)
                            setupResponse(context, StatusCodes.BAD_REQUEST)
                            Return
                        End If
                        If Not isImport Then
                            ' Counts the entries in the normalized "array", so a single-object
                            ' body logs 1.
                            logPostPutCount(parms.Item("array").Length)
                        End If
                        postHandler()
                    Case "PUT"
                        If parms Is Nothing Then
                            appendError("An http put requires a body of parameters", "", Nothing, StatusCodes.BAD_REQUEST)
                            setupResponse(context, StatusCodes.BAD_REQUEST)
                            Return
                        End If
                        If Not isImport Then
                            logPostPutCount(parms.Item("array").Length)
                        End If
                        putHandler()
                    Case "DELETE"
                        deleteHandler()
                    Case Else
                        appendError("unsupported method", "", Nothing, StatusCodes.METHOD_NOT_ALLOWED)
                        setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED)
                End Select
            Catch ex As Exception
                ' The message and stack trace go to both the API log and the event log before the
                ' status is decided.
                log("error:" & ex.Message & ", Stack Trace:" & ex.StackTrace, context.Request.HttpMethod, True)
                ag.LogEvent(userKey, "DORLEMEX-Private", Nothing, "error:" & ex.Message & ", Stack Trace:" & ex.StackTrace)
                ' A 400 set earlier is kept together with its errors, for example when addField
                ' cannot decrypt a key and throws, so the caller sees that field message rather
                ' than a generic failure. Any other status becomes 500 with "logid: " and the guid
                ' appended as an error.
                If context.Response.StatusCode = 400 Then

                Else
                    appendError("logid: " & guid, "", Nothing, StatusCodes.INTERNAL_SERVER_ERROR)
                    setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR)
                End If
            Finally
                ' Paths whose lower-cased text contains "report" get no envelope from here. The
                ' exceptions are paths containing expensereports, expensereportitems or
                ' reportgroups. The match is by substring, so any path with "report" anywhere in
                ' it is affected.
                If Not path.ToLower.Contains("report") Then 'if this is not report
                    buildResponse()
                ElseIf path.ToLower().Contains("expensereports") Or path.ToLower().Contains("expensereportitems") Or path.ToLower().Contains("reportgroups") Then
                    buildResponse()
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Returns True when the call may go ahead. When the limit is exceeded it appends the
        ''' error, sets 429 and returns False.
        ''' </summary>
        Private Function validRateLimit() As Boolean
            ' The header value is decrypted with Decrypt. When it equals a fixed marker string,
            ' the check returns True before the call is counted.
            Dim windu As String = u.OverrideBlank(context.Request.Headers("x-windu"))
            ' breeze api does not pass in a usertoken into the header (usertoken is in the body)
            ' we just bypass the below usertoken check for Breeze  
            ' windu is an encrypted string. It is currently used by breeze. we decrypt windu and check if it is breeze.
            If Decrypt(windu) = "SkipAPIRateLimitFromTM2020" Then
                Return True
            End If

            ' A positive company value wins. Otherwise the APIDatasetRateLimit setting is used,
            ' and 20 when that is blank. For example, company 0 and no setting gives 20 calls per
            ' minute.
            Dim apiDatasetPerMinute As Integer = IIf(apiDatasetRateLimit > 0, apiDatasetRateLimit, u.OverrideBlank(u.GetAppSetting("APIDatasetRateLimit"), 20))
            ' Same fallback for all other endpoints: a positive company value, then the
            ' APINoDatasetRateLimit setting, then 50.
            Dim apiNoDatasetPerMinute As Integer = IIf(apiNoDatasetRateLimit > 0, apiNoDatasetRateLimit, u.OverrideBlank(u.GetAppSetting("APINoDatasetRateLimit"), 50))

            Dim rateLimitHit As Boolean = False
            Dim limitMessage As String = ""
            ' The stored procedure receives company, user token and path and returns the current
            ' per-minute count in the CurrentRate output parameter. The comparison is strictly
            ' greater: with a limit of 50, a count of 50 passes and 51 gets 429.
            d.RemoveParameters()
            d.AddParameter("CompanyKey", companyKey)
            d.AddParameter("UserToken", userToken)
            d.AddParameter("Path", path)
            d.AddParameter("CurrentRate", SqlDbType.Int, ParameterDirection.Output)
            d.ExecuteDataRow("sptApiLogRateLimit")
            ' Endpoints whose type is Projects use the dataset limit. Every other endpoint uses
            ' the non-dataset limit.
            If TypeOf Me Is Projects Then
                If u.OverrideNull(d.GetParameterValue("CurrentRate"), 0) > apiDatasetPerMinute Then
                    rateLimitHit = True
                    limitMessage = "You are allowed " & apiDatasetPerMinute & " calls per minute."
                End If
            Else
                If u.OverrideNull(d.GetParameterValue("CurrentRate"), 0) > apiNoDatasetPerMinute Then
                    rateLimitHit = True
                    limitMessage = "You are allowed " & apiNoDatasetPerMinute & " calls per minute."
                End If
            End If
            If rateLimitHit Then
                ' This local hides the response field. It is only the error object appended to
                ' errors, and the HTTP response itself is untouched until setupResponse.
                Dim response As New ASObject
                response.Add("error", "You've exceeded the allowed number of requests per minute.  Please wait and retry your request. " & limitMessage)
                appendError(response)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Reads the company's limit row. When no row comes back, the fields keep what they held,
        ''' so a new instance falls back to the app settings in validRateLimit.
        ''' </summary>
        Private Sub setDBRateLimits()
            d.RemoveParameters()
            d.AddParameter("CompanyKey", companyKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptApiRateLimitGet")
            If d.Populated Then
                apiDatasetRateLimit = u.OverrideBlank(dr("ApiDatasetRateLimit"), 0)
                apiNoDatasetRateLimit = u.OverrideBlank(dr("ApiNoDatasetRateLimit"), 0)
                apiReportMinuteRateLimit = u.OverrideBlank(dr("ApiReportMinuteRateLimit"), 0)
                apiReportActiveRateLimit = u.OverrideBlank(dr("ApiReportActiveRateLimit"), 0)
                apiReportCFMaximum = u.OverrideBlank(dr("ApiReportCFMaximum"), 0)
                apiReportLimit = u.OverrideBlank(dr("ApiReportLimit"), 100000)
            End If
        End Sub

        ''' <summary>
        ''' Makes handlers always iterate parms("array"). A body without an "array" key is wrapped
        ''' as one entry, so {"name":"x"} becomes {"array":[{"name":"x"}]}. A body that already has
        ''' one is returned unchanged.
        ''' </summary>
        Private Function bodyToArray(val As Object) As ASObject
            If Not val.ContainsKey("array") Then
                Dim obj As ASObject = New ASObject
                Dim list As New ArrayList
                list.Add(val)
                obj.Add("array", list.ToArray())
                Return obj
            Else
                Return CType(val, ASObject)
            End If
        End Function

        ''' <summary>
        ''' Runs in processRequest's Finally, so it sees whatever the handler or an error path left
        ''' in the lists and in the status code. It decides the final status and writes the body.
        ''' </summary>
        Public Sub buildResponse()
            Dim resp As New ASObject
            resp.Add("logid", guid)
            resp.Add("event", myEvent)
            If gridKey.Length > 0 Then
                resp.Add("gridKey", gridKey)
            End If
            If errors.Count > 0 Then resp.Add("errors", errors.ToArray())
            If success.Count > 0 Then resp.Add("success", success.ToArray())
            If failure.Count > 0 Then resp.Add("failure", failure.ToArray())

            ' Any success together with errors or failures gives 207. Errors or failures alone
            ' give 400 only while the status is still 200, so an earlier 403, 404 or 429 survives.
            ' No errors or failures always gives 200, replacing any status set before.
            If errors.Count > 0 Or failure.Count > 0 Then
                If success.Count > 0 Then
                    setupResponse(context, StatusCodes.MULTISTATUS)
                Else
                    If context.Response.StatusCode = 200 Then
                        setupResponse(context, StatusCodes.BAD_REQUEST)
                    End If
                End If
            Else
                ' Return 200 because 207 does not work in our C# api
                setupResponse(context, StatusCodes.OK)
            End If
            ' data appears in the envelope only when it holds at least one entry.
            If Not data Is Nothing Then
                If data.Count > 0 Then resp.Item("data") = data
            End If

            If isPolling Then
                log(pollingData, "", True)
                response.Write(pollingData)
            Else

                ' Dates are serialized as local date and time with no zone and no fractional
                ' seconds. The envelope is serialized separately for the log, the debug file log
                ' and the response.
                log(jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), "", True)
                writeToFileLog(jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                If errors.Count > 0 And path.Contains("todo") Then
                    emailNotifier()
                End If
                If isRecentHook Then
                    response.Write("[" & jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss") & "]")
                Else
                    response.Write(jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                End If

            End If
        End Sub

        ''' <summary>
        ''' This method returns responses as a generic asobject with reponse.message = your message text.
        ''' </summary>
        ''' <param name="errNumber"></param>
        ''' <param name="entity"></param>
        ''' <param name="status"></param>
        ''' <returns></returns>
        Protected Function responseErrors(errNumber As Integer, entity As String, Optional status As APIBase.StatusCodes = Nothing) As Array
            ' Looks up the pipe-delimited error text for entity and number and keeps only its
            ' third segment as the message. A caller passing the text "-905" has it narrowed to
            ' -905. Text with fewer than three segments yields an empty array, otherwise an array
            ' with one error object.
            Dim arr As New ArrayList
            Dim msg As String = ErrorStrings.getErrorString(entity, errNumber)
            Dim parts As String() = msg.Split("|")
            If parts.Length >= 3 Then
                ' 99 is not a StatusCodes member. It appends a notice to the message, and since 99
                ' is above zero the error object also carries "status": 99.
                If status = 99 Then
                    Dim noticeMsg As String = ". ** NOTE: please use message property of the object as error will deprecated in April 2021 **"
                    arr.Add(createErrorObj(u.OverrideBlank(parts(2) & noticeMsg), status))
                Else
                    arr.Add(createErrorObj(u.OverrideBlank(parts(2)), status))
                End If
            End If
            Return arr.ToArray
        End Function

        ''' <summary>
        ''' send in a response object, and it will pull the msg out of it.
        ''' </summary>
        ''' <param name="respObj"></param>
        ''' <param name="entity"></param>
        ''' <param name="status"></param>
        ''' <returns></returns>
        Public Function responseErrors(respObj As ASObject, Optional entity As String = "", Optional status As APIBase.StatusCodes = APIBase.StatusCodes.BAD_REQUEST) As Array
            ' Converts the "errors" list of a module result, such as the EDI ProcessData result,
            ' into API error objects. It returns an empty array when that list is missing or
            ' empty.
            Dim arr As New ArrayList
            If Not respObj.Item("errors") Is Nothing Then
                If respObj.Item("errors").Count > 0 Then
                    For Each itm As ASObject In respObj.Item("errors")
                        Dim itmEntity As String = u.OverrideBlank(itm.Item("entity"))

                        ' A blank or "row" entity on an error item falls back to the entity passed
                        ' in. Any other item entity is used for the lookup.
                        If itmEntity = "" Or itmEntity = "row" Then
                            itmEntity = entity
                        Else
                            itmEntity = u.OverrideBlank(itm.Item("entity"))
                        End If

                        Dim msg As String
                        ' A numeric message is an error number looked up for the entity. Text is
                        ' used as it is. Either way, a pipe-delimited result keeps its third
                        ' segment, and anything with fewer than three segments is kept whole.
                        If IsNumeric(itm.Item("message")) Then
                            Dim errNumber As Integer = itm.Item("message")
                            msg = ErrorStrings.getErrorString(itmEntity, errNumber)
                        Else
                            msg = itm.Item("message")
                        End If
                        Dim parts As String() = msg.Split("|")
                        If parts.Length >= 3 Then
                            arr.Add(createErrorObj(u.OverrideBlank(parts(2)), status))
                        Else
                            arr.Add(createErrorObj(msg, status))
                        End If

                        ' This sits inside the loop over errors, so the detail list is rebuilt and
                        ' appended after each error object. Two errors with three detail lines
                        ' give message, list, message, list, with each list holding
                        ' errorDetailLine1 to errorDetailLine3 objects built by a recursive call
                        ' using the outer entity and status.
                        If respObj.ContainsKey("details") Then
                            Dim linedArr As New ArrayList
                            Dim linedData As ASObject
                            Dim detailCount = 0
                            For Each linedResp As ASObject In respObj.Item("details")
                                linedData = New ASObject
                                detailCount += 1
                                Dim linedErr As Array = responseErrors(linedResp, entity, status)
                                linedData.Add("errorDetailLine" & detailCount.ToString, linedErr)
                                ' ChildGridKey is carried over so the caller can match a detail
                                ' line's errors to its own row.
                                If Not linedResp.Item("ChildGridKey") Is Nothing Then
                                    linedData.Add("ChildGridKey", linedResp.Item("ChildGridKey"))
                                End If

                                linedArr.Add(linedData)
                            Next
                            arr.Add(linedArr)
                        End If
                    Next
                End If
            End If
            Return arr.ToArray
        End Function

        ''' <summary>
        ''' This method returns just the message portion of the getErrorString Method as a string.
        ''' </summary>
        ''' <param name="entity"></param>
        ''' <param name="message"></param>
        ''' <returns></returns>
        Protected Function getErrorString(entity As String, message As String) As String
            ' A non-numeric message fails CInt, and lookup text with fewer than three segments
            ' fails the index. Both land in the Catch and return the message unchanged.
            Dim msg As String
            Try
                msg = ErrorStrings.getErrorString(entity, CInt(message))
                Dim parts As String() = msg.Split("|")
                msg = u.OverrideBlank(parts(2), "")
            Catch ex As Exception
                msg = message
            End Try
            Return msg
        End Function

        Protected Sub appendSuccess(errObj As ASObject)
            success.Add(errObj)
        End Sub

        Protected Sub appendFailure(errObj As ASObject)
            failure.Add(errObj)
        End Sub

        ''' <summary>
        ''' Error objects go into errors in whatever shape the caller built. Several helpers pass an
        ''' {"error": ...} wrapper rather than a bare message object.
        ''' </summary>
        Protected Sub appendError(errObj As ASObject)
            errors.Add(errObj)
        End Sub

        ''' <summary>
        ''' errorKey is an error number in text. It narrows to the Integer overload of
        ''' responseErrors, so the error object carries no status.
        ''' </summary>
        Protected Sub addError(errorKey As String, errorEntity As String)
            Dim resp As New ASObject
            resp.Clear()
            resp.Add("error", responseErrors(errorKey, errorEntity))
            appendError(resp)
        End Sub

        ''' <summary>
        ''' Adds error -905 for the entity with status 403 inside the error object and sets the
        ''' response to 403. buildResponse keeps that 403 as long as nothing succeeded.
        ''' </summary>
        Protected Sub appendAccessDenied(errorEntity As String)
            Dim resp As New ASObject
            resp.Add("error", responseErrors("-905", errorEntity, StatusCodes.FORBIDDEN))
            appendError(resp)
            setupResponse(context, StatusCodes.FORBIDDEN, 0)
        End Sub

        Protected Sub appendError(message As String, Optional entity As String = "", Optional code As Long = Nothing, Optional status As StatusCodes = Nothing)
            ' Builds the error object through createErrorObj, so a status of None is left out.
            appendError(createErrorObj(message, status))
        End Sub

        ''' <summary>
        ''' Produces {"status": 400, "message": "..."} for status 400. A status of 0 gives only
        ''' {"message": "..."}.
        ''' </summary>
        Private Function createErrorObj(message As String, Optional status As StatusCodes = Nothing) As ASObject
            Dim obj As New ASObject
            If status > 0 Then
                obj("status") = status
            End If

            obj("message") = message 'code is deprecated from api
            Return obj
        End Function

        ''' <summary>
        ''' Encrypts through the framework and then URL-token-encodes the UTF-8 bytes, so the result
        ''' holds only URL-safe characters. Decrypt reverses both steps. A DB null returns the text
        ''' "null", a blank value returns "", and numbers arrive as their string form.
        ''' </summary>
        Shared Function Encrypt(val As String) As String
            Dim u As New GALTEVIO.Framework.Utilities
            If u.IsValueDBNull(val) Then Return "null"
            If u.OverrideBlank(val).Length > 0 Then
                Dim byteVal As Byte() = ASCIIEncoding.UTF8.GetBytes(u.Encrypt(val))
                Return HttpServerUtility.UrlTokenEncode(byteVal)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Accepts both values made by Encrypt and older plain base64 values.
        ''' </summary>
        Shared Function Decrypt(val As String) As String
            Dim u As New GALTEVIO.Framework.Utilities
            ' The input is URL-decoded first.
            Dim decodedString As String = HttpUtility.UrlDecode(val)
            If val.Length = 0 Then Return ""
            Dim decVal As String
            ' A decoded value containing "==" is taken as plain base64 and decrypted directly. If
            ' that throws, it retries with the undecoded input, because URL decoding turns "+"
            ' into a space.
            If decodedString.Contains("==") Then
                Try
                    decVal = u.Decrypt(decodedString)
                Catch ex As Exception
                    ' To support existing encryptedValues that are base64 encoded and contain character (like /)
                    decVal = u.Decrypt(val)
                End Try
            Else
                Try
                    ' Otherwise the value is URL-token-decoded to bytes and decrypted. If that
                    ' throws, the decoded text is decrypted directly. An exception from that last
                    ' attempt goes to the caller; addField and tryResolveLegacyAPIKey catch it.
                    Dim encVal As Byte() = HttpServerUtility.UrlTokenDecode(decodedString)
                    decVal = u.Decrypt(ASCIIEncoding.UTF8.GetString(encVal))
                Catch ex As Exception
                    decVal = u.Decrypt(decodedString)
                End Try
            End If

            Return decVal
        End Function

        ''' <summary>
        ''' Copies one request field from srcField to destField, decrypting encrypted keys. It then
        ''' records the field's import descriptor in validationFieldMap and attaches that map to
        ''' dest.
        ''' </summary>
        Protected Sub addField(dest As ASObject, src As ASObject, destField As String, srcField As String, Optional isEncrypted As Boolean = False, Optional defaultValue As Object = Nothing)
            If src.ContainsKey(srcField) Then
                ' An encrypted key whose decrypted text is numeric becomes a Long, so an encrypted
                ' "1234" arrives as 1234. Other decrypted text stays a string. Blank values skip
                ' decryption and take the plain-copy path.
                If isEncrypted And u.OverrideBlank(src.Item(srcField)).Length > 0 Then
                    Try
                        ' in some scenario user imports tb record, key is decrypted here then converted back to encrypted down the lin
                        If u.IsStringNumeric(Decrypt(u.OverrideBlank(src.Item(srcField)))) Then
                            dest.Item(destField) = Long.Parse(Decrypt(u.OverrideBlank(src.Item(srcField))))
                        Else
                            dest.Item(destField) = Decrypt(u.OverrideBlank(src.Item(srcField)))
                        End If
                    Catch
                        ' A value that will not decrypt adds a field error, sets 400 and throws.
                        ' processRequest's Catch sees the 400 and sends this error instead of a
                        ' 500.
                        Dim error_ As New ASObject
                        Dim message As String = "There is a problem with " & srcField & ". Please verify the value you're passing in."
                        error_.Add("error", message)
                        appendError(error_)
                        setupResponse(context, StatusCodes.BAD_REQUEST)
                        Throw New Exception()
                    End Try
                Else
                    'update here added line below since getting errors with not decrypting if already decrypted string
                    If Not IsNothing(src.Item(srcField)) Then
                        ' Plain values are converted to text and trimmed at both ends, so numbers
                        ' arrive in dest as strings. Nothing is skipped.
                        dest.Item(destField) = src.Item(srcField).ToString.TrimStart.TrimEnd
                    End If
                End If
            ElseIf Not defaultValue Is Nothing Then
                ' An absent field gets the default in both dest and src, so later reads of src
                ' treat it as sent.
                dest.Item(destField) = defaultValue
                src.Item(srcField) = defaultValue
            End If
            Dim obj As New Hashtable
            ' This Boolean is used to determine whether or not to use the add method for the validationFieldMapDetail hashtable, when creating detail level validationFieldMaps.
            Dim setHeader As Boolean = False

            ' importMap is a list of field descriptors sent with the entry. Only descriptors whose
            ' apiValue equals srcField are considered.
            If src.Contains("importMap") Then
                Dim importMaps = src.Item("importMap")
                For i = 0 To importMaps.Length - 1
                    ' Each obj is a hashtable with properties appName, apiValue, label, listName, dataType
                    ' TM5-20301 Need validationFieldMap with duplicate field names so add object by Api Value
                    obj = importMaps(i)

                    ' The first match goes into validationFieldMap under destField. A later match
                    ' for an already mapped field goes into validationFieldMapDetail when its
                    ' section is "detail", and only the first such match is kept. A "header"
                    ' duplicate ends the scan.
                    If obj("apiValue") = srcField Then
                        If Not validationFieldMap.ContainsKey(destField) Then
                            validationFieldMap.Add(destField, obj)
                        Else
                            ' Check for Detail level fields
                            If obj("section") = "detail" And validationFieldMap.ContainsKey(destField) Then
                                If Not validationFieldMapDetail.ContainsKey(destField) Then
                                    validationFieldMapDetail.Add(destField, obj)
                                    setHeader = False
                                End If
                                ' also check for header level duplicates on detail entities
                            ElseIf obj("section") = "header" And validationFieldMap.ContainsKey(destField) Then
                                setHeader = True
                            End If
                        End If
                        If setHeader Then
                            Exit For
                        End If
                    End If
                Next
            Else
                ' Without importMap, only a rename is recorded, with the API name as label.
                ' srcField "projectKey" into destField "ProjectKey" records label "projectKey";
                ' identical names record nothing.
                If srcField <> destField Then
                    If Not validationFieldMap.ContainsKey(destField) Then
                        ' Use case where apiValue and appName are different, resulting in srcField and destField being different as well
                        ' apiValue = srcField and appName = destField
                        ' If entities import (trade) is updated, add support for importMap/validationFieldMap here
                        obj("label") = srcField
                        validationFieldMap.Add(destField, obj)
                    End If
                End If
            End If
            ' Add subobject validationFieldMapDetail if any detail level fields with importMap/validationFieldMap were added
            If validationFieldMapDetail.Count > 0 Then
                ' The detail map is attached only once it has entries, while the header map is
                ' attached on every call, even when empty. Both are the instance's own tables, so
                ' every record built in the request refers to the same maps.
                dest.Item("validationFieldMapDetail") = validationFieldMapDetail
            End If
            ' Add parent object validationFieldMap
            dest.Item("validationFieldMap") = validationFieldMap
        End Sub

        ''' <summary>
        ''' Sends each entry of the body (1 to 100) to the EDI import of the given type, the way the
        ''' InsertionOrders endpoint does, and reports each entry on its own with its new key encrypted
        ''' under the entity's name (e.g. purchaseOrderKey). parentChild sends the lines in "details".
        ''' </summary>
        Protected Sub importEntries(ByVal importType As WJAPP.Framework.EDI.ImportType, ByVal entity As String, ByVal keyField As String, Optional ByVal parentChild As Boolean = False)
            ' One EDI importer serves all entries of the request.
            Dim ei As New WJAPP.Framework.EDI(importType, companyKey, userKey)
            Dim response As New ASObject
            ' More than 100 entries gives 429 with error -900, and none gives 400 with -901; in
            ' both cases no entry is processed. The 0 passed as status keeps the status out of the
            ' error object.
            If parms("array").Length > 100 Then
                response.Add("error", responseErrors("-900", entity, 0))
                appendError(response)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                response.Add("error", responseErrors("-901", entity, 0))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else
                ' Each entry is processed and reported on its own. buildResponse turns a mix of
                ' results into 207, all failures into 400 and all successes into 200.
                For Each entry As ASObject In parms("array")
                    response = New ASObject
                    ei.parentChildMode = parentChild
                    Dim result As ASObject = ei.ProcessData(toImportRecord(entry), False)
                    ' A blank or zero key leaves the key out. For entity "purchaseOrder" and a
                    ' result key of 5012, the response gets "purchaseOrderKey" set to
                    ' Encrypt(5012), on failures as well as successes.
                    Dim key As Long = u.OverrideBlank(result(keyField), 0, "")
                    If key > 0 Then response.Add(entity & "Key", Encrypt(key))
                    If result.ContainsKey("errors") Then
                        ' The failing entry's gridKey becomes the response-level gridKey; with
                        ' several failures the last one wins.
                        If u.OverrideBlank(entry("gridKey")).Length > 0 Then gridKey = entry("gridKey")
                        response.Add("error", responseErrors(result, entity, StatusCodes.BAD_REQUEST))
                        appendError(response)
                    Else
                        ' The success echoes the entry as sent, not the stored record.
                        response.Add("data", entry)
                        appendSuccess(response)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The EDI record for one API entry: each field under its EDI (Pascal case) name, encrypted keys
        ''' decrypted, and the "details" lines mapped the same way.
        ''' </summary>
        Protected Function toImportRecord(ByVal src As ASObject) As ASObject
            ' Every record carries isImport, and every field copied through addField also brings
            ' the shared validationFieldMap.
            Dim dest As New ASObject
            dest("isImport") = isImport
            ' Iterates a copy of the key list, so the loop does not depend on writes made to src
            ' while it runs.
            For Each name As String In New ArrayList(src.Keys)
                If name = "gridKey" Then Continue For
                ' A "details" collection of objects is converted line by line through recursion. A
                ' "details" value that is a string goes through addField like any other field.
                If name = "details" AndAlso TypeOf src(name) Is IEnumerable AndAlso Not TypeOf src(name) Is String Then
                    Dim lines As New ArrayList
                    For Each line As ASObject In src(name)
                        lines.Add(toImportRecord(line))
                    Next
                    dest("details") = lines
                ElseIf name.Length > 0 Then
                    ' Only the first letter is upper-cased, so "vendorKey" becomes "VendorKey". It
                    ' is decrypted because the name ends with "Key"; the check is case-sensitive,
                    ' so "vendorkey" is copied as plain text. gridKey and empty names are skipped.
                    addField(dest, src, Char.ToUpper(name(0)) & name.Substring(1), name, name.EndsWith("Key"))
                End If
            Next
            Return dest
        End Function

        ''' <summary>
        ''' Adds the vendor key, ID, name and full name fields to the response, or only the encrypted companion
        ''' of the key field when the response already holds one.
        ''' </summary>
        Protected Sub setVendorResponseFields(dest As ASObject, vendorKeyValue As Object, vendorIDValue As Object, vendorNameValue As Object, Optional prefix As String = "")
            ' With no prefix the fields are vendorKey, vendorID, vendorName and vendorFullName.
            ' With prefix "billTo" they are billToKey, billToVendorID, billToVendorName and
            ' billToVendorFullName.
            Dim entityPrefix As String = If(prefix.Length = 0, "vendor", prefix & "Vendor")
            Dim keyFieldName As String = If(prefix.Length = 0, "vendorKey", prefix & "Key")
            ' The lookup ignores case and returns the stored spelling, so the companion name
            ' follows the existing key's casing.
            Dim responseKeyFieldName As String = findResponseField(dest, keyFieldName)
            If Not responseKeyFieldName Is Nothing Then
                ' The response already has the key field: only add its encrypted companion.
                addEncryptedKeyCompanion(dest, responseKeyFieldName)
                Return
            End If

            ' No key field in the response: add the vendor key, ID, name and full name.
            Dim vendorKey As Long = u.OverrideBlank(vendorKeyValue, 0L, "")
            Dim vendorID As String = u.OverrideBlank(vendorIDValue, String.Empty)
            Dim vendorName As String = u.OverrideBlank(vendorNameValue, String.Empty)
            ' A key of zero or less is stored as Nothing rather than as an encrypted zero.
            dest.Add(keyFieldName, If(vendorKey > 0, APIBase.Encrypt(vendorKey), Nothing))
            dest.Add(entityPrefix & "ID", vendorID)
            dest.Add(entityPrefix & "Name", vendorName)
            ' The two parts are joined with " - " only when both exist: "V100" and "Paper Co" give
            ' "V100 - Paper Co". With one part missing the other stands alone, and both blank give
            ' "".
            dest.Add(entityPrefix & "FullName", If(vendorID.Length > 0 AndAlso vendorName.Length > 0, vendorID & " - " & vendorName, vendorID & vendorName))
        End Sub

        ''' <summary>
        ''' Sets companyAddressName and homeCurrencyID on the record and, by order kind, billAtName,
        ''' orderDisplayModeName, printOptionName and flightIntervalName, taken from the purchaseOrder
        ''' object of the source.
        ''' </summary>
        Protected Sub addOrderEditDetailFields(record As ASObject, source As ASObject, Optional poKind As Integer = 0)
            ' Does nothing unless source holds an ASObject under "purchaseOrder". poKind 0, the
            ' default, sets only the address and currency fields.
            If record Is Nothing OrElse source Is Nothing OrElse Not source.ContainsKey("purchaseOrder") Then Return
            Dim poObj = TryCast(source("purchaseOrder"), ASObject)
            If poObj Is Nothing Then Return
            ' A missing or zero CompanyAddressKey gives "Use Company Default Address"; otherwise
            ' the name is looked up in source("addresses").
            record("companyAddressName") = getOrderCompanyAddressName(source, u.OverrideBlank(poObj("CompanyAddressKey"), 0L))
            Dim homeCurrencyID As Object = Nothing
            ' homeCurrencyID comes from init.prefs.CurrencyID and is set to Nothing when any step
            ' of that path is missing.
            If source.ContainsKey("init") Then
                Dim initObj = TryCast(source("init"), ASObject)
                If initObj IsNot Nothing AndAlso initObj.ContainsKey("prefs") Then
                    Dim prefsObj = TryCast(initObj("prefs"), ASObject)
                    If prefsObj IsNot Nothing AndAlso prefsObj.ContainsKey("CurrencyID") Then
                        homeCurrencyID = prefsObj("CurrencyID")
                    End If
                End If
            End If
            record("homeCurrencyID") = homeCurrencyID
            ' billAtName / orderDisplayModeName / printOptionName apply to both purchase order (1) and release (2)
            If poKind = 1 OrElse poKind = 2 Then
                ' Blank values default to 0. A missing BillAt therefore reads "Gross", while a
                ' missing OrderDisplayMode or PrintOption has no case for 0 and reads as an empty
                ' string.
                record("billAtName") = getOrderEditOptionName("billAt", CInt(u.OverrideBlank(poObj("BillAt"), 0L)))
                record("orderDisplayModeName") = getOrderEditOptionName("orderDisplayMode", CInt(u.OverrideBlank(poObj("OrderDisplayMode"), 0L)))
                record("printOptionName") = getOrderEditOptionName("printOption", CInt(u.OverrideBlank(poObj("PrintOption"), 0L)))
            End If
            ' flightIntervalName applies to releases only (2)
            If poKind = 2 Then
                ' A missing FlightInterval defaults to 2, which reads "Weekly".
                record("flightIntervalName") = getOrderEditOptionName("flightInterval", CInt(u.OverrideBlank(poObj("FlightInterval"), 2L)))
            End If
        End Sub

        ''' <summary>
        ''' addresses must be a DataTable with AddressKey and AddressName columns, or the result is
        ''' Nothing. The first row whose key matches wins. A null name or no match also gives
        ''' Nothing.
        ''' </summary>
        Private Function getOrderCompanyAddressName(source As ASObject, companyAddressKey As Long) As Object
            If companyAddressKey <= 0 Then Return "Use Company Default Address"
            If Not source.ContainsKey("addresses") Then Return Nothing
            Dim dt = TryCast(source("addresses"), DataTable)
            If dt Is Nothing OrElse Not dt.Columns.Contains("AddressKey") OrElse Not dt.Columns.Contains("AddressName") Then Return Nothing
            For Each row As DataRow In dt.Rows
                If u.OverrideBlank(row("AddressKey"), 0L) = companyAddressKey Then
                    Return If(row.IsNull("AddressName"), Nothing, row("AddressName"))
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps a stored option number to its display text. An unknown option type or number gives
        ''' an empty string.
        ''' </summary>
        Private Function getOrderEditOptionName(optionType As String, value As Integer) As String
            Select Case optionType
                Case "billAt"
                    Select Case value
                        Case 0 : Return "Gross"
                        Case 1 : Return "Net"
                        Case 2 : Return "Commission Only"
                    End Select
                Case "orderDisplayMode"
                    Select Case value
                        Case 1 : Return "Net Only"
                        Case 2 : Return "Gross Only"
                        Case 3 : Return "Gross and Net"
                    End Select
                Case "printOption"
                    Select Case value
                        Case 1 : Return "All Lines"
                        Case 2 : Return "Open Lines Only"
                    End Select
                Case "flightInterval"
                    Select Case value
                        Case 1 : Return "Daily"
                        Case 2 : Return "Weekly"
                        Case 3 : Return "Summary"
                    End Select
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Unlike setVendorResponseFields, the plain numeric key stays in vendorKey and an
        ''' encrypted copy is added as encryptedVendorKey. A key of 0 gives vendorKey 0 and
        ''' encryptedVendorKey Nothing. An existing vendorKey holding text gets no companion,
        ''' because the companion needs a numeric value.
        ''' </summary>
        Protected Sub setLegacyVendorResponseFields(dest As ASObject, vendorKeyValue As Object, vendorIDValue As Object, vendorNameValue As Object)
            Dim keyFieldName As String = findResponseField(dest, "vendorKey")
            If keyFieldName Is Nothing Then
                ' Only add the vendor fields when no vendorKey was provided; an existing vendorKey is not overwritten.
                Dim vendorKey As Long = u.OverrideBlank(vendorKeyValue, 0L, "")
                Dim vendorID As String = u.OverrideBlank(vendorIDValue, String.Empty)
                Dim vendorName As String = u.OverrideBlank(vendorNameValue, String.Empty)
                dest.Add("vendorKey", vendorKey)
                dest.Add("vendorID", vendorID)
                dest.Add("vendorName", vendorName)
                dest.Add("vendorFullName", If(vendorID.Length > 0 AndAlso vendorName.Length > 0, vendorID & " - " & vendorName, vendorID & vendorName))
                keyFieldName = "vendorKey"
            End If
            addEncryptedKeyCompanion(dest, keyFieldName)
        End Sub

        ''' <summary>
        ''' Does nothing when dest is Nothing or the key is zero or less.
        ''' </summary>
        Protected Sub setProjectResponseKey(dest As ASObject, projectKeyValue As Object)
            If dest Is Nothing Then Return
            Dim projectKey As Long = u.OverrideBlank(projectKeyValue, 0L, "")
            If projectKey <= 0 Then Return
            Dim keyFieldName As String = findResponseField(dest, "projectKey")
            Dim encryptedKey As String = APIBase.Encrypt(projectKey)
            If keyFieldName Is Nothing Then
                dest.Add("projectKey", encryptedKey)
            Else
                ' If the existing field already holds the same encrypted text, nothing changes.
                ' Otherwise, for example a raw 42, encryptedProjectKey is added unless the record
                ' already has one.
                Dim keyValue As Object = dest.Item(keyFieldName)
                If keyValue IsNot Nothing AndAlso Not Convert.IsDBNull(keyValue) AndAlso String.Equals(Convert.ToString(keyValue), encryptedKey, StringComparison.Ordinal) Then Return
                If findResponseField(dest, "encryptedProjectKey") Is Nothing Then
                    dest.Add("encryptedProjectKey", encryptedKey)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Accepts a DataTable or any list of ASObject rows.
        ''' </summary>
        Protected Sub addProjectResponseKeys(rows As Object)
            Dim dt As DataTable = TryCast(rows, DataTable)
            If dt IsNot Nothing Then
                ' For a DataTable, the encryptedProjectKey column is added once, and rows whose
                ' ProjectKey is zero or less keep a null there.
                If Not dt.Columns.Contains("ProjectKey") Then Return
                If Not dt.Columns.Contains("encryptedProjectKey") Then
                    dt.Columns.Add("encryptedProjectKey", GetType(String))
                End If
                For Each row As DataRow In dt.Rows
                    Dim projectKey As Long = u.OverrideBlank(row("ProjectKey"), 0L, "")
                    If projectKey > 0 Then
                        row("encryptedProjectKey") = APIBase.Encrypt(projectKey)
                    End If
                Next
            Else
                Dim items As IEnumerable = TryCast(rows, IEnumerable)
                If items Is Nothing Then Return
                For Each rowValue As Object In items
                    Dim rowObj As ASObject = TryCast(rowValue, ASObject)
                    If rowObj Is Nothing Then Continue For
                    Dim keyFieldName As String = findResponseField(rowObj, "projectKey")
                    ' Only rows whose projectKey holds a numeric type are handled, so rows whose
                    ' key is already encrypted text are left as they are.
                    If keyFieldName IsNot Nothing AndAlso rowObj.Item(keyFieldName) IsNot Nothing AndAlso Not Convert.IsDBNull(rowObj.Item(keyFieldName)) AndAlso isNumericResponseValue(rowObj.Item(keyFieldName)) Then
                        setProjectResponseKey(rowObj, rowObj.Item(keyFieldName))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Case-insensitive lookup that returns the key's stored spelling, the first match in key
        ''' order, or Nothing when absent.
        ''' </summary>
        Private Function findResponseField(dest As ASObject, requestedName As String) As String
            For Each responseKey As String In dest.Keys
                If String.Equals(responseKey, requestedName, StringComparison.OrdinalIgnoreCase) Then
                    Return responseKey
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds an encrypted copy of a numeric key field. It does nothing when the value is null,
        ''' non-numeric, or the companion already exists.
        ''' </summary>
        Private Sub addEncryptedKeyCompanion(dest As ASObject, keyFieldName As String)
            Dim keyValue As Object = dest.Item(keyFieldName)
            If keyValue Is Nothing OrElse Convert.IsDBNull(keyValue) OrElse Not isNumericResponseValue(keyValue) Then Return

            ' The companion name keeps the key's leading case: "vendorKey" gives
            ' "encryptedVendorKey" and "VendorKey" gives "EncryptedVendorKey".
            Dim encryptedKeyFieldName As String = If(Char.IsUpper(keyFieldName.Chars(0)), "Encrypted", "encrypted") & Char.ToUpperInvariant(keyFieldName.Chars(0)) & keyFieldName.Substring(1)
            If Not findResponseField(dest, encryptedKeyFieldName) Is Nothing Then Return

            Dim keyYValue As Long = Convert.ToInt64(keyValue)
            ' A key of zero or less gives a companion of Nothing.
            dest.Add(encryptedKeyFieldName, If(keyYValue > 0, APIBase.Encrypt(keyYValue), Nothing))
        End Sub

        ''' <summary>
        ''' Only numeric CLR types pass. Numeric text such as "42", Booleans and dates return False,
        ''' so values that are already encrypted strings are never encrypted again.
        ''' </summary>
        Private Function isNumericResponseValue(value As Object) As Boolean
            Select Case Type.GetTypeCode(value.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Accepts a key as plain digits or as encrypted text. "123" gives 123 and True; an
        ''' encrypted "123" decrypts to the same result; anything else gives False.
        ''' </summary>
        Protected Function tryResolveLegacyAPIKey(value As Object, ByRef key As Long) As Boolean
            key = 0

            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return False

            Dim rawValue As String = Convert.ToString(value).Trim()
            If rawValue.Length = 0 Then Return False

            Dim parsedKey As Long
            If Long.TryParse(rawValue, parsedKey) Then
                key = parsedKey
                ' Plain "0" or "-3" returns False, but key still holds the parsed 0 or -3.
                Return key > 0
            End If

            ' Decrypted text that is not a number, or a decryption that throws, returns False with
            ' key 0.
            Try
                If Long.TryParse(Decrypt(rawValue), parsedKey) Then
                    key = parsedKey
                    Return key > 0
                End If
            Catch
                key = 0
                Return False
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Returns 0.0 when the field is missing or the conversion throws. roundingNumber is passed
        ''' through to OverrideBlank.
        ''' </summary>
        Protected Function GetFieldValueNumeric(src As ASObject, srcField As String, roundingNumber As Long) As Double
            Dim ret As Double = 0.0
            Try
                If src.ContainsKey(srcField) Then
                    ret = u.OverrideBlank(src.Item(srcField), 0.0, "", roundingNumber)
                End If
            Catch ex As Exception
                ret = 0.0
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Returns "" when the field is missing or the conversion throws.
        ''' </summary>
        Protected Function GetFieldValueString(src As ASObject, srcField As String) As String
            Dim ret As String = ""
            Try
                If src.ContainsKey(srcField) Then
                    ret = u.OverrideBlank(src.Item(srcField), "")
                End If
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Builds the custom-field object stored under dest(cfKeyLabel), made of the field
        ''' definitions, values keyed "f" &amp; FieldDefKey, and an empty hier. It also writes CF
        ''' metadata entries into dest and, on POST, default values into src.
        ''' </summary>
        Protected Sub addCustomFields(cfEntity As String, cfPrefix As String, ByRef dest As ASObject, ByRef src As ASObject, Optional cfKeyLabel As String = "CF", Optional entityCFFieldName As String = "CustomFieldKey", Optional fieldSetKey As Long = 0)
            Dim cfMgr As New GALTEVIO.Framework.CFManager
            Dim cfPrefixLabel As String = "CF"
            Dim loadCFDest As ASObject
            Dim cf As New ASObject
            Dim vals As New ASObject
            Dim cfFields As New ArrayList
            ' A Static local keeps its value between calls on the same instance. The first call
            ' writes CF1Key, CF1Prefix and the rest, and the second writes CF2, so several
            ' entities' custom fields can sit in one dest without clashing.
            Static cfEntityCount As Integer = 0
            cfEntityCount += 1
            cfPrefixLabel += cfEntityCount.ToString

            ' A fieldSetKey of zero or less is resolved from the entity and the company.
            If u.OverrideBlank(fieldSetKey, 0) <= 0 Then
                fieldSetKey = cfMgr.getFieldSetKey(cfEntity, companyKey)
            End If

            ' These entries record which dest entry holds the CF object, the source prefix, the
            ' entity and its key field name.
            dest(cfPrefixLabel + "Key") = cfKeyLabel
            dest(cfPrefixLabel + "Prefix") = cfPrefix
            dest(cfPrefixLabel + "Entity") = cfEntity
            dest(cfPrefixLabel + "EntityKeyField") = entityCFFieldName

            loadCFDest = cfMgr.loadCF(fieldSetKey, 0, False, userKey)
            For Each cfField As ASObject In loadCFDest.Item("fields")
                ' On POST, fields that have a default value and are absent from src are added to
                ' src. src is passed ByRef, so the caller's object changes, and the defaults are
                ' saved like sent values.
                If context.Request.HttpMethod = "POST" Then
                    If u.OverrideBlank(cfField("DefaultValue"), "").Length > 0 And Not src.ContainsKey(cfPrefix & cfField("FieldName")) Then
                        src.Add(cfPrefix & cfField("FieldName"), cfField("DefaultValue"))
                    End If
                End If
                ' A field's source name is cfPrefix followed by FieldName; for example, prefix
                ' "cf" and FieldName "Color" look for "cfColor".
                If src.ContainsKey(cfPrefix & cfField("FieldName")) Then
                    ' if the field is required, then add the value to the response object.
                    ' if the field is required to display when a specific value is selected, then only add the required field value to the response object if "the required value is selected" e.g. selectedLabTests.Value
                    If cfField("Required") = 0 Or (cfField("Required") = 1 And cfField("DisplayWhen") = 0) Or (cfField("Required") = 1 And cfField("DisplayWhen") = 1 And u.OverrideBlank(src.Item(cfPrefix & cfField("DisplayWhenFieldDefName"))) = u.OverrideBlank(cfField("DisplayWhenValue"))) Then
                        ' Required values other than 0 or 1 never qualify. A conditional field
                        ' counts only when the source value of cfPrefix plus
                        ' DisplayWhenFieldDefName equals DisplayWhenValue as text.
                        cfFields.Add(cfField)
                        ' For DisplayType 3, a value containing a four-digit, two-digit, two-digit
                        ' dash pattern anywhere in its text is parsed and rewritten in the user's
                        ' short date pattern taken from Rights.Culture. Other text, and Nothing,
                        ' are handled as the branches below show.
                        If cfField("DisplayType") = 3 Then
                            If Not IsNothing(src.Item(cfPrefix & cfField("FieldName"))) Then
                                If Regex.Match(src.Item(cfPrefix & cfField("FieldName")), "(\d{4})-(\d{2})-(\d{2})").Success Then
                                    If r Is Nothing Then
                                        r = New Rights(userKey, True)
                                    End If
                                    Dim ci As CultureInfo = u.ci(r.Culture)
                                    vals.Add("f" & cfField("FieldDefKey"), (CDate(src.Item(cfPrefix & cfField("FieldName"))).ToString(ci.DateTimeFormat.ShortDatePattern)))
                                Else
                                    vals.Add("f" & cfField("FieldDefKey"), src.Item(cfPrefix & cfField("FieldName")))
                                End If
                            End If
                        ElseIf cfField("DisplayType") = 10 Then
                            Dim selectedItems = src.Item(cfPrefix & cfField("FieldName")) 'This can either be an array like [1128356,1128357,1128358], or it can be 1128356,1128357,1128358
                            Dim selectedItemArray As [String]() = New [String](-1) {}
                            If Not IsNothing(selectedItems) Then
                                ' Splits on commas, trims each piece and drops the trailing comma,
                                ' so "1, 2 ,3" becomes "1,2,3". Nothing gives "".
                                selectedItemArray = selectedItems.Split(",")
                            End If
                            Dim returnString As String = String.Empty
                            For Each sel As String In selectedItemArray
                                returnString += sel.Trim() + ","
                            Next
                            If returnString <> String.Empty Then
                                If returnString.Substring(returnString.Length - 1, 1) = "," Then
                                    returnString = returnString.Substring(0, returnString.Length - 1)
                                End If
                            End If
                            vals.Add("f" & cfField("FieldDefKey"), returnString)
                        ElseIf cfField("DisplayType") = 13 Then
                            ' multiRadio button 
                            Dim checkedItems As String = src.Item(cfPrefix & cfField("FieldName")) 'This can either be an array like [1128356|1128357,1128358], or it can be 1128356|1128357|1128358
                            Dim checkedItemArray As [String]() = New [String](-1) {}
                            If Not IsNothing(checkedItems) Then
                                ' Same handling with "|" as the separator, so "a | b" becomes
                                ' "a|b".
                                checkedItemArray = checkedItems.Split("|")
                            End If
                            Dim returnString As String = String.Empty
                            For Each sel As String In checkedItemArray
                                returnString += sel.Trim() + "|"
                            Next
                            If returnString <> String.Empty Then
                                If returnString.Substring(returnString.Length - 1, 1) = "|" Then
                                    returnString = returnString.Substring(0, returnString.Length - 1)
                                End If
                            End If
                            vals.Add("f" & cfField("FieldDefKey"), returnString)
                        Else
                            ' Every other display type is stored unchanged under "f" &
                            ' FieldDefKey.
                            vals.Add("f" & cfField("FieldDefKey"), src.Item(cfPrefix & cfField("FieldName")))
                        End If
                    End If
                End If
            Next
            ' The CF object replaces anything already stored under cfKeyLabel in dest.
            cf.Add("fields", cfFields.ToArray)
            cf.Add("values", vals)
            cf.Add("hier", New ArrayList().ToArray)
            dest(cfKeyLabel) = cf
        End Sub

        ''' <summary>
        ''' Differs from addCustomFields in four ways. The counter is an ordinary local, so the
        ''' metadata is always written as CF1. No defaults are added. Values are stored without date
        ''' or list reformatting. dest also gets FieldSetKey.
        ''' </summary>
        Protected Sub addCustomFieldsForDetailRows(cfEntity As String, cfPrefix As String, ByRef dest As ASObject, ByRef src As ASObject, Optional cfKeyLabel As String = "CF", Optional entityCFFieldName As String = "CustomFieldKey", Optional fieldSetKey As Long = 0)
            Dim cfMgr As New GALTEVIO.Framework.CFManager
            Dim cfPrefixLabel As String = "CF"
            Dim loadCFDest As ASObject
            Dim cf As New ASObject
            Dim vals As New ASObject
            Dim cfFields As New ArrayList
            Dim cfEntityCount As Integer = 0
            cfEntityCount += 1
            cfPrefixLabel += cfEntityCount.ToString

            If u.OverrideBlank(fieldSetKey, 0) <= 0 Then
                fieldSetKey = cfMgr.getFieldSetKey(cfEntity, companyKey)
            End If

            dest(cfPrefixLabel + "Key") = cfKeyLabel
            dest(cfPrefixLabel + "Prefix") = cfPrefix
            dest(cfPrefixLabel + "Entity") = cfEntity
            dest(cfPrefixLabel + "EntityKeyField") = entityCFFieldName

            loadCFDest = cfMgr.loadCF(fieldSetKey, 0, False, userKey)
            For Each cfField As ASObject In loadCFDest.Item("fields")
                If src.ContainsKey(cfPrefix & cfField("FieldName")) Then
                    ' if the field is required, then add the value to the response object.
                    ' if the field is required to display when a specific value is selected, then only add the required field value to the response object if "the required value is selected" e.g. selectedLabTests.Value
                    If cfField("Required") = 0 Or (cfField("Required") = 1 And cfField("DisplayWhen") = 0) Or (cfField("Required") = 1 And cfField("DisplayWhen") = 1 And u.OverrideBlank(src.Item(cfPrefix & cfField("DisplayWhenFieldDefName"))) = u.OverrideBlank(cfField("DisplayWhenValue"))) Then
                        cfFields.Add(cfField)
                        vals.Add("f" & cfField("FieldDefKey"), src.Item(cfPrefix & cfField("FieldName")))
                    End If
                End If
            Next
            cf.Add("fields", cfFields.ToArray)
            cf.Add("values", vals)
            cf.Add("hier", New ArrayList().ToArray)
            dest(cfKeyLabel) = cf
            dest("FieldSetKey") = fieldSetKey
        End Sub

        ''' <summary>
        ''' keyMap elements are read late-bound through OldKey and NewKey. When an old key repeats,
        ''' its first pair wins. With a pair -1 to 501, a detail line whose keyName value is -1 gets
        ''' Encrypt(501).
        ''' </summary>
        Protected Sub setDetailKeys(item As ASObject, keyMap As Array, keyName As String)
            ' cycle through the detail lines of the item, using keyMap to map the sequence.
            ' if the old key matches the item detail key, swap it with the new key
            If item.Item("details") Is Nothing Then Exit Sub
            Dim map As New Hashtable
            Dim oldKey, newKey As Long
            Dim uniqueKey As String
            For eq As Long = 0 To keyMap.Length - 1
                oldKey = keyMap(eq).OldKey
                newKey = keyMap(eq).NewKey
                If Not map.ContainsKey(oldKey) Then
                    map.Add(oldKey, newKey)
                End If
            Next
            For Each detailItem In item.Item("details")
                oldKey = u.OverrideBlank(detailItem(keyName), 0)
                ' Lines whose key is 0 or has no mapping keep their value.
                If oldKey <> 0 And map.ContainsKey(oldKey) Then
                    newKey = map.Item(oldKey)
                    uniqueKey = Encrypt(newKey)
                    detailItem(keyName) = uniqueKey
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds a fixed error and sets 400.
        ''' </summary>
        Protected Sub responseInvalid()
            Dim obj As New ASObject
            obj.Add("error", "unsupported method - invalid Request")
            appendError(obj)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        End Sub

        ''' <summary>
        ''' Adds a fixed "Unauthorized" error and sets 401. buildResponse keeps 401 when nothing
        ''' succeeded.
        ''' </summary>
        Protected Sub responseUnauthorized()
            Dim obj As New ASObject
            obj.Add("error", "Unauthorized")
            appendError(obj)
            setupResponse(context, StatusCodes.UNAUTHORIZED)
        End Sub

        ''' <summary>
        ''' Turns each DataTable row into an ASObject with camelCase names and encrypted key
        ''' columns. Numbers, dates and text are each handled by their own rule. A Nothing table
        ''' gives an empty list.
        ''' </summary>
        Protected Function getArrayListFromDataTable(dt As DataTable, Optional ignoreFieldList As ArrayList = Nothing, Optional fieldMap As ASObject = Nothing) As ArrayList
            Dim arr As New ArrayList
            Dim rowData As ASObject
            Dim roundingNumber As Integer = 3
            If fieldMap Is Nothing Then fieldMap = New ASObject
            If dt Is Nothing Then Return arr
            For Each dr As DataRow In dt.Rows
                rowData = New ASObject

                For Each dc As DataColumn In dt.Columns
                    ' A key column is any column whose lower-cased name ends in "key".
                    If dc.ColumnName.ToLower.EndsWith("key") Then
                        ' With an ignore list, listed columns (matched by lower-cased name) are
                        ' dropped. Every other key column is encrypted, and a zero or blank key
                        ' still comes out as Encrypt of 0 rather than "". fieldMap renames only
                        ' key columns.
                        If Not ignoreFieldList Is Nothing Then
                            If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                If Not fieldMap(dc.ColumnName) Is Nothing Then
                                    rowData.Add(toCamelCase(CStr(fieldMap(dc.ColumnName))), Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0)))
                                Else
                                    rowData.Add(toCamelCase(dc.ColumnName), Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0)))
                                End If
                            End If
                        Else
                            ' Time and transaction key columns are encrypted from the value's
                            ' text, so non-numeric keys survive.
                            If dc.ColumnName.ToLower = "time_key" Or dc.ColumnName.ToLower = "timekey" Or dc.ColumnName.ToLower = "transaction_key" Or dc.ColumnName.ToLower = "transactionkey" Then
                                rowData.Add(toCamelCase(dc.ColumnName), Encrypt(u.OverrideBlank(dr(dc.ColumnName).ToString)))
                            Else
                                If Not fieldMap(dc.ColumnName) Is Nothing Then
                                    ' Other key columns give "" for zero or blank and the
                                    ' encrypted value otherwise.
                                    rowData.Add(toCamelCase(CStr(fieldMap(dc.ColumnName))), IIf(u.OverrideBlank(dr(dc.ColumnName), 0) = 0, "", Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0))))
                                Else
                                    rowData.Add(toCamelCase(dc.ColumnName), IIf(u.OverrideBlank(dr(dc.ColumnName), 0) = 0, "", Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0))))
                                End If
                            End If

                        End If
                    Else
                        ' The numeric test is on the value, not the column type, so numeric text
                        ' also enters this branch.
                        If IsNumeric(dr(dc.ColumnName)) Then
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                    rowData.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), 0, "", 2))
                                End If
                            Else
                                ' Without an ignore list, string columns holding numeric text stay
                                ' text.
                                If dc.DataType.Name.ToLower = "string" Then
                                    rowData.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName)))
                                ElseIf dc.DataType.Name.ToLower = "decimal" Then
                                    ' Positive decimals are rounded to 3 places, or to 6 for
                                    ' exchangerate: 1.23456 becomes 1.235, and an exchange rate of
                                    ' 1.2345678 becomes 1.234568.
                                    If dc.ColumnName.ToLower = "exchangerate" Then
                                        roundingNumber = 6
                                    Else
                                        roundingNumber = 3
                                    End If
                                    ' Zero and negative decimals skip Math.Round and go through
                                    ' OverrideBlank with the same arguments as the other numeric
                                    ' columns.
                                    If u.OverrideBlank(dr(dc.ColumnName), 0, "", 2) > 0.0 Then
                                        rowData.Add(toCamelCase(dc.ColumnName), Math.Round(dr(dc.ColumnName), roundingNumber))
                                    Else
                                        rowData.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), 0, "", 2))
                                    End If
                                Else
                                    rowData.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), 0, "", 2))
                                End If
                            End If
                        ElseIf IsDate(dr(dc.ColumnName)) Then
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                    ' Date values stay Date objects and are left to the
                                    ' serializer's date format.
                                    rowData.Add(toCamelCase(dc.ColumnName), dr(dc.ColumnName))
                                End If
                            Else
                                rowData.Add(toCamelCase(dc.ColumnName), dr(dc.ColumnName))
                            End If
                        Else
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                    ' Any other value becomes text, with null giving "".
                                    rowData.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), String.Empty))
                                End If
                            Else
                                rowData.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), String.Empty))
                            End If

                        End If
                    End If
                Next
                arr.Add(rowData)
            Next
            Return arr
        End Function

        ''' <summary>
        ''' A missing column gives 0 or "" for that field. A spec sheet key of 0 becomes "" rather
        ''' than encrypted.
        ''' </summary>
        Protected Function getSpecSheetSummaries(dt As DataTable) As ArrayList
            Dim arr As New ArrayList
            If dt Is Nothing Then Return arr
            For Each dr As DataRow In dt.Rows
                Dim rowData As New ASObject
                Dim specSheetKey As Long = If(dt.Columns.Contains("SpecSheetKey"), u.OverrideBlank(dr("SpecSheetKey"), 0, ""), 0)
                Dim subject As String = If(dt.Columns.Contains("Subject"), u.OverrideBlank(dr("Subject"), String.Empty), String.Empty)
                Dim version As Integer = If(dt.Columns.Contains("Version"), u.OverrideBlank(dr("Version"), 0, ""), 0)

                rowData.Add("specSheetKey", IIf(specSheetKey = 0, "", Encrypt(specSheetKey)))
                rowData.Add("subject", subject)
                rowData.Add("version", version)
                arr.Add(rowData)
            Next
            Return arr
        End Function

        ''' <summary>
        ''' Returns one entry per recipient with RecipientName and an encrypted UserKey. Rows are
        ''' visited in the order set below, so a duplicate keeps its first row in that order.
        ''' </summary>
        Protected Function getOrderNotifyItems(dt As DataTable) As ArrayList
            Dim arr As New ArrayList
            If dt Is Nothing Then Return arr

            Dim seenKeys As New HashSet(Of Long)
            Dim seenNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim sortExpression As String = String.Empty
            ' Rows are sorted by UserName or, failing that, Name, then by UserKey, depending on
            ' which columns exist.
            If dt.Columns.Contains("UserName") Then
                sortExpression = "UserName ASC"
            ElseIf dt.Columns.Contains("Name") Then
                sortExpression = "Name ASC"
            End If
            If dt.Columns.Contains("UserKey") Then
                sortExpression = sortExpression & If(sortExpression.Length > 0, ", ", String.Empty) & "UserKey ASC"
            End If

            For Each dr As DataRow In dt.Select(String.Empty, sortExpression)
                ' This local hides the userKey field of the instance.
                Dim userKey As Long = If(dt.Columns.Contains("UserKey"), u.OverrideBlank(dr("UserKey"), 0, ""), 0)
                Dim recipientName As String = If(dt.Columns.Contains("UserName"), u.OverrideBlank(dr("UserName"), String.Empty), String.Empty)
                If recipientName.Length = 0 AndAlso dt.Columns.Contains("Name") Then
                    recipientName = u.OverrideBlank(dr("Name"), String.Empty)
                End If

                ' Rows with a user key are de-duplicated by key. Rows without one are
                ' de-duplicated by name, ignoring case, and rows with neither key nor name are
                ' dropped.
                If userKey > 0 Then
                    If Not seenKeys.Add(userKey) Then Continue For
                Else
                    If recipientName.Length = 0 OrElse Not seenNames.Add(recipientName) Then Continue For
                End If

                Dim rowData As New ASObject
                rowData("RecipientName") = recipientName
                rowData("UserKey") = If(userKey > 0, APIBase.Encrypt(userKey), Nothing)

                arr.Add(rowData)
            Next

            Return arr
        End Function

        ''' <summary>
        ''' Flattens one ASObject into a one-element list holding a converted copy. Keys are
        ''' camelCased, key fields are encrypted, and custom fields are spread into top-level
        ''' entries.
        ''' </summary>
        Protected Function getArrayListFromASObject(ob As ASObject, Optional ignoreFieldList As ArrayList = Nothing) As ArrayList
            Dim arr As New ArrayList
            Dim rowData As New ASObject

            For Each key In ob.Keys
                If key.ToLower.EndsWith("key") Then
                    ' With an ignore list, listed key fields are dropped and the rest are
                    ' encrypted even when zero.
                    If Not ignoreFieldList Is Nothing Then
                        If Not ignoreFieldList.Contains(key.ToLower) Then

                            rowData.Add(toCamelCase(key), Encrypt(u.OverrideBlank(ob(key), 0L)))
                        End If
                    Else
                        ' Guid keys are encrypted from their text. Other zero or blank keys give
                        ' "" and the rest are encrypted.
                        If ob(key).GetType().ToString() = "System.Guid" Then
                            rowData.Add(toCamelCase(key), Encrypt(u.OverrideBlank(ob(key).ToString(), String.Empty)))
                        Else
                            If u.OverrideBlank(ob(key), 0L) = 0 Then
                                rowData.Add(toCamelCase(key), "")
                            Else
                                rowData.Add(toCamelCase(key), Encrypt(u.OverrideBlank(ob(key), 0L)))
                            End If
                        End If
                    End If
                Else
                    If key.ToLower = "cf" Then ' left as possible datacollection?
                        ' The "cf" entry is replaced by one entry per field with a
                        ' QualifiedFieldName, holding its value from values under "f" &
                        ' FieldDefKey.
                        For Each cfField In ob.Item(key).Item("fields")
                            If u.OverrideBlank(cfField.Item("QualifiedFieldName")).Length > 0 Then
                                rowData.Add(cfField.Item("QualifiedFieldName"), u.OverrideBlank(ob.Item(key).Item("values").Item("f" & cfField.Item("FieldDefKey"))))
                            End If
                        Next
                    Else
                        ' numeric strings are not parsed as numbers (TM5-1566)
                        If IsNumeric(ob(key)) AndAlso Not ob(key).GetType() Is GetType(String) Then
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(key.ToLower()) Then
                                    rowData.Add(toCamelCase(key), u.OverrideBlank(ob(key), 0, "", 2))
                                End If
                            Else
                                rowData.Add(toCamelCase(key), u.OverrideBlank(ob(key), 0, "", 2))
                            End If
                        ElseIf IsDate(ob(key)) Then
                            ' Dates become ISO text through FormatISODate. IsDate also accepts
                            ' text, so a string that reads as a date is reformatted too.
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(key.ToLower()) Then
                                    rowData.Add(toCamelCase(key), u.FormatISODate(CDate(ob(key))))
                                End If
                            Else
                                rowData.Add(toCamelCase(key), u.FormatISODate(CDate(ob(key))))
                            End If
                        ElseIf ob(key).GetType().ToString() = "System.Object[]" Then
                            ' Each element of an object array is converted recursively, without
                            ' the ignore list, under the name plus its index. "Details" with two
                            ' lines gives "details0" and "details1", each a one-element list.
                            Dim i As Integer = 0
                            For Each detail As ASObject In ob(key)
                                rowData.Add(toCamelCase(key) & i.ToString(), getArrayListFromASObject(detail))
                                i += 1
                            Next
                        Else
                            ' Anything else becomes text, with null giving "".
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(key.ToLower()) Then
                                    rowData.Add(toCamelCase(key), u.OverrideBlank(ob(key), String.Empty))
                                End If
                            Else
                                rowData.Add(toCamelCase(key), u.OverrideBlank(ob(key), String.Empty))
                            End If
                        End If
                    End If

                End If
            Next
            arr.Add(rowData)
            Return arr
        End Function

        ''' <summary>
        ''' Lower-cases only the first letter of each key, leaving values unchanged. Every list item
        ''' must be an ASObject.
        ''' </summary>
        Protected Function camelCaseArayListOfASObjects(myList As ArrayList) As ArrayList
            Dim returnList As New ArrayList

            For i = 0 To myList.Count - 1
                Dim objFromList As ASObject = myList.Item(i)
                Dim returnObj As New ASObject

                For Each entry As DictionaryEntry In objFromList
                    returnObj.Add(toCamelCase(entry.Key), entry.Value)
                Next
                returnList.Add(returnObj)
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' Custom fields under "cf" are spread into top-level entries by QualifiedFieldName. Fields
        ''' ending in "key" are encrypted from their text, so a blank key stays "". Everything else
        ''' is copied with a camelCase name.
        ''' </summary>
        Protected Function camelCaseASObject(data As ASObject) As ASObject
            Dim returnObject As New ASObject
            For Each entry As DictionaryEntry In data
                If entry.Key.ToLower = "cf" Then
                    For Each cfField In entry.Value.Item("fields")
                        If u.OverrideBlank(cfField.Item("QualifiedFieldName")).Length > 0 Then
                            returnObject.Add(cfField.Item("QualifiedFieldName"), u.OverrideBlank(entry.Value.Item("values").Item("f" & cfField.Item("FieldDefKey"))))
                        End If
                    Next
                ElseIf entry.Key.ToLower.EndsWith("key") Then
                    returnObject.Add(toCamelCase(entry.Key), APIBase.Encrypt(u.OverrideBlank(entry.Value, String.Empty)))
                Else
                    returnObject.Add(toCamelCase(entry.Key), entry.Value)
                End If
            Next
            Return returnObject
        End Function

        ''' <summary>
        ''' Lower-cases only the first character, so "ProjectKey" becomes "projectKey" and "ID"
        ''' becomes "iD".
        ''' </summary>
        Public Shared Function toCamelCase(val As String) As String
            Return val.Substring(0, 1).ToLower + val.Substring(1)
        End Function

        ''' <summary>
        ''' Non-empty text is parsed with CDate under the current culture. Empty text comes back as
        ''' "" rather than Nothing.
        ''' </summary>
        Protected Function isoDate(value As String)
            If value.Length > 0 Then
                Return CDate(value)
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' Shared, so it can be called without an instance. When no status is given it sets 207.
        ''' Each call overwrites the status and content type and adds the CORS headers.
        ''' Content-Length is sent only when a positive length is passed, and every call here passes
        ''' 0 or omits it.
        ''' </summary>
        Public Shared Sub setupResponse(context As HttpContext, Optional statusCode As StatusCodes = StatusCodes.MULTISTATUS, Optional contentLength As Integer = 0, Optional contentType As String = "application/json")
            Dim response As HttpResponse = context.Response
            response.StatusCode = statusCode
            response.ContentType = contentType
            response.Charset = "UTF-8"
            response.AddHeader("Access-Control-Allow-Origin", "*")
            response.AddHeader("Access-Control-Allow-Headers", "usertoken, apiaccesstoken, content-type")
            If contentLength > 0 Then
                response.AddHeader("Content-Length", contentLength)
            End If
        End Sub

        ''' <summary>
        ''' Writes only when the DebugAPI app setting is true; a blank setting counts as false.
        ''' </summary>
        Public Shared Sub writeToFileLog(message As String)
            Dim u As New GALTEVIO.Framework.Utilities
            If u.OverrideBlank(u.GetAppSetting("DebugAPI"), False, "") Then
                u.writeToLog(message, "ApiLog.wjlog")
            End If
        End Sub

        ''' <summary>
        ''' Inserts one API log row under guid. A local DAL is used, so the parameters queued on the
        ''' shared d are left untouched.
        ''' </summary>
        Public Sub log(msg As String, Optional verb As String = "", Optional isResponse As Boolean = False)
            Dim d As New GALTEVIO.Framework.DAL
            Dim u As New GALTEVIO.Framework.Utilities
            Dim logPath As String
            ' A blank path falls back to the request's PATH_INFO through HttpContext.Current.
            If path.Length = 0 Then
                logPath = HttpContext.Current.Request.ServerVariables("PATH_INFO")
            Else
                logPath = path
            End If

            ' The verb defaults to the HTTP method only for request entries; response entries keep
            ' the verb they are given.
            If verb = "" And Not isResponse Then
                verb = context.Request.HttpMethod
            End If

            d.RemoveParameters()
            d.AddParameter("ApiLogKey", guid)
            d.AddParameter("CompanyKey", companyKey)
            d.AddParameter("UserKey", userKey)
            d.AddParameter("ApiAccessToken", u.OverrideBlank(apiAccessToken))
            d.AddParameter("UserToken", u.OverrideBlank(userToken))
            d.AddParameter("IP", ip)
            d.AddParameter("Path", logPath)
            d.AddParameter("Verb", verb)
            d.AddParameter("Message", msg + vbCrLf)
            d.AddParameter("IsResponse", isResponse)
            d.AddParameter("ReportKey", reportKey)
            d.AddParameter("IsImport", u.BoolToDB(isImport))
            If isResponse Then
                ' Response entries record the status code at the time of logging. buildResponse
                ' logs after it has set the final status.
                d.AddParameter("ResponseCode", context.Response.StatusCode)
            End If

            d.ExecNonQuery("sptApiLogInsert")
        End Sub

        ''' <summary>
        ''' Updates the log row for guid with the number of entries in a POST or PUT.
        ''' </summary>
        Public Sub logPostPutCount(count As Long)
            Dim d As New GALTEVIO.Framework.DAL
            Dim u As New GALTEVIO.Framework.Utilities
            d.RemoveParameters()
            d.AddParameter("ApiLogKey", guid)
            d.AddParameter("CompanyKey", companyKey)
            d.AddParameter("NumberOfRows", count)
            d.ExecNonQuery("sptApiLogUpdateCount")
        End Sub

        ''' <summary>
        ''' The start call records the start time and the column count, and the end call records the
        ''' end time and the row count, both on the row for guid.
        ''' </summary>
        Public Sub logReport(count As Long, Optional isStart As Boolean = False)
            Dim d As New GALTEVIO.Framework.DAL
            Dim u As New GALTEVIO.Framework.Utilities
            d.RemoveParameters()
            d.AddParameter("ApiLogKey", guid)
            d.AddParameter("CompanyKey", companyKey)
            If isStart Then
                d.AddParameter("StartQuery", Now)
                d.AddParameter("NumberOfColumns", count)
                d.ExecNonQuery("sptApiLogInsertReportStart")
            Else
                d.AddParameter("EndQuery", Now)
                d.AddParameter("NumberOfRows", count)
                d.ExecNonQuery("sptApiLogInsertReportEnd")
            End If
        End Sub

        ''' <summary>
        ''' Sends the entry-errors alert for this request's log id. Recipients come from the
        ''' ApiLogEmails app setting.
        ''' </summary>
        Public Sub emailNotifier()
            Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
            Dim data As New ASObject
            With email
                data("apiLogKey") = guid
                ' The mail is built and sent only when processEmailPage returns a positive value.
                If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.authCaptureAPIEntryErrors, 0, data) > 0 Then
                    .addTo(u.OverrideBlank(u.GetAppSetting("ApiLogEmails")), "apialerts@mailhost.example")
                    .subject = .localizeSubject("|36805|Api todo Error|", GALTEVIO.Framework.EmailV2.EmailType.authCaptureAPIEntryErrors)
                    .from = "api@mailhost.example"
                    .sendMail()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Looks up the spec sheet by its full spec ID and returns its FieldSetKey, or 0 when the
        ''' lookup is populated but has no rows. When the lookup is not populated, it validates
        ''' fieldSetID through the Functions object instead.
        ''' </summary>
        Protected Function getFieldSetKeyForFullSpecOrFSID(companyKey As Long, fullSpecID As String, fieldSetID As String, Optional overrideIfBlank As Long = 0) As Long
            Dim retVal As Long = 0
            Dim ss As DataView

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ID", fullSpecID)
            ss = d.ExecuteDataView("sptSpecSheetValid")
            If d.Populated Then
                If ss.Count > 0 Then
                    retVal = ss.Item(0).Item("FieldSetKey")
                Else
                    'return 0 - cannot find ss
                    retVal = 0
                End If
            Else
                retVal = ag.validFieldSetID(companyKey, fieldSetID)
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Loads the spec through the spec module's edit initializer and returns its FullSpecID, or
        ''' "" when that value is Nothing.
        ''' </summary>
        Protected Function getFSID(key As Long) As String
            Dim returnVal As String = String.Empty
            Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim specObj As New WJAPP.Modules.Projects.Specs
            Dim retObj As ASObject
            request.clearParams()
            request.addParam("specSheetKey", key)

            retObj = specObj.initEditSingle(request)
            If Not IsNothing(retObj.Item("data").Item("spec").Item("FullSpecID")) Then
                returnVal = retObj.Item("data").Item("spec").Item("FullSpecID")
            End If

            Return returnVal
        End Function

        ''' <summary>
        ''' A spec sheet whose CF object has no fields is rejected. The entry's gridKey is recorded,
        ''' outputResponse is cleared and filled with error -902, that error is appended, and the
        ''' function returns False.
        ''' </summary>
        Protected Function validSpecSheet(specSheetData As ASObject, item As ASObject, ByRef outputResponse As ASObject) As Boolean
            If specSheetData("CF").Item("fields").length = 0 Then
                If u.OverrideBlank(item("gridKey")).Length > 0 Then
                    gridKey = item("gridKey")
                End If

                outputResponse.Clear()
                outputResponse.Add("error", responseErrors("-902", "specSheets"))
                appendError(outputResponse)
                Return False
            End If
            Return True
        End Function

        Protected Sub New()

        End Sub

    End Class
End Namespace
