' Server-side remoting handler that lists, inserts, updates and deletes percentage allocations of
' charge codes against an entity, which is a project unless the request names another. Insert and
' Update follow the same path: read the request, let GetValidateProjectTaskParms load service
' URLs, expenditure type, non-labor resource and person number into protected fields, then let
' ValidateForm call the JSON validation service and resolve the charge code key before the stored
' procedure runs. Because those fields and entityKey are shared instance state, that order must be
' kept. A successful validation can also attach a client to the project, which is reported back as
' RefreshProject. The task-manager methods store company-level validation parameters and write a
' validation result onto each charge code row.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web.Script.Serialization
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Projects
    ''' <summary>
    ''' Each public function takes the client's ASObject request, runs initRequest first and returns
    ''' the object built by setResponse.
    ''' </summary>
    Public Class ChargeCodes
        Inherits RemoteObjectHandler

        Protected mlCBCodeKey As Long
        Protected msProjectNumber As String
        Protected msTaskNumber As String
        Protected msValidateProjectTaskURL As String = ""
        Protected msExpenditureType As String = ""
        Protected msPersonNumber As String = ""
        Protected msNonLaborResource As String = ""
        ''' <summary>
        ''' Held as a string because it is copied raw from the request's EIDate; ValidateForm
        ''' replaces a blank or unparseable value with today's short date before converting it.
        ''' </summary>
        Protected mdteEIDate As String = Now.ToShortDateString
        Protected msValidateProjectTaskURLJSON As String = ""
        ''' <summary>
        ''' Set to 1 when a successful validation assigned a client to the project; reset to 0 at
        ''' the start of ValidateForm and returned to the caller as RefreshProject.
        ''' </summary>
        Protected mlRefreshProject As Integer = 0
        ''' <summary>
        ''' Shared between the request methods, ValidateForm and ValidateProjectTaskExternalJSON,
        ''' where it is passed on as the project key for createClient.
        ''' </summary>
        Private entityKey As Long

        ''' <summary>
        ''' Get a list of charge codes for a project
        ''' </summary>
        Public Function GetList(ByVal request As ASObject) As ASObject
            ' When initRequest fails, the already prepared response goes back and no database call
            ' is made.
            If Not initRequest(request) Then Return response

            ' A blank Entity falls back to tProject and a blank EntityKey to 0.
            Dim sEntity As String = u.OverrideBlank(parms("Entity"), "tProject")
            entityKey = u.OverrideBlank(parms("EntityKey"), 0, "")

            d.RemoveParameters()
            d.AddParameter("@Entity", sEntity)
            d.AddParameter("@EntityKey", entityKey)
            ' The rows are returned to the client under the name chargeCodes.
            addTable(d.ExecuteDataTable(CommandType.StoredProcedure, "sptCBCodePercentGetList"), "chargeCodes")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Update an existing charge code
        ''' </summary>
        ''' <param name="request"></param>
        ''' <returns></returns>
        Public Function Update(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            ' Taken as sent; ValidateForm normalises it before it is converted to a date.
            mdteEIDate = parms("EIDate")

            Dim chargeCode As Object = parms("chargeCode")
            ' The key of the row being edited; it is also passed with each error so the client can
            ' attach the message to that row.
            Dim lOrigRow As Long = u.OverrideBlank(chargeCode("CBCodePercentKey"), 0, "")
            Dim sEntity As String = u.OverrideBlank(chargeCode("Entity"), "tProject")
            entityKey = u.OverrideBlank(chargeCode("EntityKey"), 0, "")
            ' A blank percentage becomes 0.
            Dim fPercent As Double = u.OverrideBlank(chargeCode("Percentage"), 0D, "", 2)
            msProjectNumber = u.OverrideBlank(chargeCode("ProjectNumber"), "")
            msTaskNumber = u.OverrideBlank(chargeCode("TaskNumber"), "")

            ' Must run before ValidateForm, which sends the expenditure type, non-labor resource
            ' and person number loaded here to the service.
            GetValidateProjectTaskParms(entityKey)
            ' On False nothing is written; the validation errors have already been appended to the
            ' response.
            If ValidateForm() Then

                d.RemoveParameters()
                d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, u.DBValue(lOrigRow))
                d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey)
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, sEntity)
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, entityKey)
                d.AddParameterDec("@Percentage", fPercent)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.ExecNonQuery("sptCBCodePercentUpdate")

                ' Negative return values are business rejections: -1 when the new percentage would
                ' push the entity's total above 100 (for example 60 and 30 already allocated plus
                ' 20 here), -2 when the code is already allocated to this entity.
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then appendError("This amount will cause the total allocated to be greater than 100%", "row", lOrigRow, "chargeCodes")
                    If d.ReturnValue = -2 Then appendError("This code is already used for this project", "row", lOrigRow, "chargeCodes")
                End If

            End If

            ' Sent even when validation failed, so the client can reload the project if a client
            ' was assigned during validation.
            data.Add("RefreshProject", mlRefreshProject)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Insert a new charge code
        ''' </summary>
        ''' <returns></returns>
        Public Function Insert(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            mdteEIDate = parms("EIDate")

            Dim chargeCode As Object = parms("chargeCode")
            ' Both keys start as the client's own row key; newRow is replaced by the new identity
            ' only when the insert succeeds, so on failure the key map pairs the key with itself.
            Dim lOrigRow As Long = u.OverrideBlank(chargeCode("CBCodePercentKey"), 0, "")
            Dim newRow As Long = u.OverrideBlank(chargeCode("CBCodePercentKey"), 0, "")
            Dim sEntity As String = u.OverrideBlank(chargeCode("Entity"), "tProject")
            entityKey = u.OverrideBlank(chargeCode("EntityKey"), 0, "")
            Dim fPercent As Double = u.OverrideBlank(chargeCode("Percentage"), 0D, "", 2)
            msProjectNumber = u.OverrideBlank(chargeCode("ProjectNumber"), "")
            msTaskNumber = u.OverrideBlank(chargeCode("TaskNumber"), "")

            GetValidateProjectTaskParms(entityKey)
            If ValidateForm() Then

                d.RemoveParameters()

                d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey)
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, sEntity)
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, entityKey)
                d.AddParameterDec("@Percentage", fPercent)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                ' Output parameter that receives the identity of the inserted row.
                d.AddIdentity("@oIdentity")

                d.ExecNonQuery("sptCBCodePercentInsert")

                ' The return value is only inspected when the call itself raised no error.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then appendError("This amount will cause the total allocated to be greater than 100%", "row", newRow, "chargeCodes")
                        If d.ReturnValue = -2 Then appendError("This code is already used for this project", "row", newRow, "chargeCodes")
                    Else
                        newRow = d.GetIdentity("@oIdentity")

                    End If
                End If
            End If

            ' The key map always goes back, letting the client swap its provisional row key for
            ' the database key.
            Dim oKeyMap As New KeyMap
            oKeyMap.addKey("chargeCodes", lOrigRow, newRow)
            data("keyMap") = oKeyMap.getList

            data.Add("RefreshProject", mlRefreshProject)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Delete a charge code
        ''' </summary>
        ''' <returns></returns>
        Public Function Delete(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' A missing key becomes 0.
            Dim lId As Long = u.OverrideBlank(parms("CBCodePercentKey"), 0, "")

            d.RemoveParameters()

            d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, lId)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)

            d.ExecNonQuery("sptCBCodePercentDelete")

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    ' A -1 return value means the procedure refused the delete; the error is tied
                    ' to the row without a key.
                    If d.ReturnValue = -1 Then appendError("This value could not be deleted", "row")
                End If
            End If

            Return setResponse()

        End Function

        Private Function ValidateForm() As Boolean

            ' Guarantees the Date conversion below succeeds: for example "" or "abc" both become
            ' today's short date string.
            If Len(mdteEIDate) = 0 Then mdteEIDate = Now.ToShortDateString
            If Not IsDate(mdteEIDate) Then
                mdteEIDate = Now.ToShortDateString
            End If
            ' Cleared first so a value left from an earlier validation on this instance is not
            ' reported again.
            mlRefreshProject = 0

            ' The task number is made URL-safe here because ValidateProjectTaskExternalJSON
            ' appends it to the query string without escaping it.
            Dim tNumber As String = u.URLSafe(msTaskNumber)
            Dim dteEI As Date = mdteEIDate

            ' The service is only called when no utility errors have been recorded so far.
            If u.ErrorCount = 0 Then
                'Null Changed to pass empty value to web service since that is what was doing before
                If ValidateProjectTaskExternalJSON(entityKey, msValidateProjectTaskURLJSON, msProjectNumber, tNumber, "", "", msExpenditureType, dteEI, msPersonNumber, msNonLaborResource) Then
                    ' A failed procedure call leaves 0 here; whether the form is valid is then
                    ' decided by errorsExist alone.
                    mlCBCodeKey = ValidateProjectTask()
                Else
                    Return False
                End If
            End If

            ' Errors appended anywhere during validation, including by the service call, make the
            ' form invalid.
            If errorsExist Then
                Return False
            Else
                Return True
            End If

        End Function

        Public Function ValidateProjectTaskExternal(ByVal sURL As String, ByVal sProjectNumber As String, ByVal sTaskNumber As String, ByVal lTaskID As Long, ByVal sWoNo As String, ByVal sExpenditureType As String, ByVal ExpenditureItemDate As DateTime, ByVal sPersonNumber As String, ByVal sNonLaborResource As String) As Boolean
            Return True
        End Function

        Private Sub GetValidateProjectTaskParms(ByVal lProjectKey As Long)
            ' Both URLs come from application settings, with built-in defaults used when a setting
            ' is blank.
            msValidateProjectTaskURL = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURL"), "http://services-dev.example/services-public/ProjectValidation.ws")
            msValidateProjectTaskURLJSON = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURLJSON"), "https://api-dev.example/ptv/validate")

            Dim sSQL As String

            ' Expenditure type and non-labor resource come from the project view row for this
            ' project; with no row, the fields keep their previous values, which start as empty
            ' strings.
            sSQL = "Select NonLaborResource, ExpenditureType From vPRIVEBEX "
            sSQL += " Where ProjectKey = " & lProjectKey
            Dim drTemp As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)
            If d.Populated Then
                msExpenditureType = u.OverrideNull(drTemp("ExpenditureType"), "")
                msNonLaborResource = u.OverrideNull(drTemp("NonLaborResource"), "")
            End If

            ' The current user's SystemID is sent to the service as the person number.
            sSQL = "Select SystemID From tUser (NOLOCK) Where UserKey = " & userKey
            drTemp = d.ExecuteDataRow(CommandType.Text, sSQL)
            If d.Populated Then
                msPersonNumber = u.OverrideNull(drTemp("SystemID"), "")

            End If

        End Sub

        ''' <summary>
        ''' Validate project/task combination
        ''' </summary>
        ''' <returns>Charge code key, or 0 on error</returns>
        Private Function ValidateProjectTask() As Long

            ' Looks up an active charge code by company, project number and task number; the
            ' procedure's return value is the key, and any call error yields 0. The task number
            ' here is the unencoded value, unlike the one sent to the service.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, msProjectNumber)
            d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, msTaskNumber)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
            d.ExecNonQuery("sptCBCodeValidate")

            If d.ErrorCount = 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If

        End Function

        Public Function getValidationParamsForTaskManager(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The resolved service URL goes to sptCBParamsGet as @DefaulURL together with the
            ' company key.
            Dim url As String = ""
            ' try to read app setting
            url = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURL"), "http://services-dev.example/services-public/ProjectValidation.ws")

            ' load parameters
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@DefaulURL", url)

            Dim dt As DataTable = d.ExecuteDataTable("sptCBParamsGet")
            ' Only the first row is used, so the procedure must return at least one row.
            Dim parms As ASObject = u.getASObjectFromDataRow(dt.Rows(0))

            data.Add("parameters", parms)

            Return setResponse()
        End Function

        Public Function updateValidationParamsForTaskManager(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' This local parms shadows the field, so Me.parms is needed to read the request's own
            ' parameters.
            Dim parms As ASObject = CType(Me.parms("parameters"), ASObject)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@URL", u.OverrideBlank(parms("URL"), ""))
            d.AddParameter("@PersonNumber", u.OverrideBlank(parms("PersonNumber"), ""))
            ' A blank date is stored as database null rather than an empty string.
            If u.OverrideBlank(parms("ExpenditureItemDate"), "").Length = 0 Then
                d.AddParameter("@ExpenditureItemDate", DBNull.Value)
            Else
                d.AddParameter("@ExpenditureItemDate", u.OverrideBlank(parms("ExpenditureItemDate"), ""))
            End If

            d.ExecNonQuery("sptCBParamsUpdate")
            Return setResponse()

        End Function

        ''' <summary>
        ''' Revalidates every row from sptCBCodePercentGetTMList against the service, using the
        ''' company's stored URL, person number and date, and records "OK" or the last error message
        ''' on each row.
        ''' </summary>
        Public Function ValidateProjectTaskForTaskManager(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim sProjectNumber As String
            Dim sTaskNumber As String
            Dim sNLR As String
            Dim sExpenditureType As String
            Dim sURL As String = ""
            Dim sPersonNumber As String = ""
            Dim sWoNo As String = ""
            ' Today is used unless the company's stored parameters supply a date.
            Dim sExpenditureItemDate As String = Now.ToShortDateString
            Dim sStatus As String
            Dim lChargeCodeKey As Long

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim drParms As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCBParamsGet")
            If d.Populated Then
                sURL = u.OverrideNull(drParms("URL"), "")
                ' The stored person number is used only when it is greater than 0; otherwise an
                ' empty string is sent.
                If u.OverrideNull(drParms("PersonNumber")) > 0 Then
                    sPersonNumber = drParms("PersonNumber").ToString
                Else
                    sPersonNumber = ""
                End If

                ' A non-empty stored date replaces today's date.
                If u.OverrideNull(drParms("ExpenditureItemDate"), "").Length > 0 Then
                    sExpenditureItemDate = u.OverrideNull(drParms("ExpenditureItemDate"), "")
                End If
            End If

            d.RemoveParameters()
            Dim dvCodes As DataView = d.ExecuteDataView(CommandType.StoredProcedure, "sptCBCodePercentGetTMList")
            For Each drCode In dvCodes
                lChargeCodeKey = u.OverrideNull(drCode("CBCodePercentKey"), 0L)
                sProjectNumber = u.OverrideNull(drCode("ProjectNumber"), "")
                sTaskNumber = u.URLSafe(u.OverrideNull(drCode("TaskNumber"), ""))
                sNLR = u.OverrideNull(drCode("NonLaborResource"), "")
                sExpenditureType = u.OverrideNull(drCode("ExpenditureType"), "")
                ' The Boolean result is converted to the string "True" or "False"; task ID and
                ' work order number are sent empty.
                sStatus = ValidateProjectTaskExternalJSON(entityKey, sURL, sProjectNumber, sTaskNumber, "", sWoNo, sExpenditureType, sExpenditureItemDate, sPersonNumber, sNLR)

                Dim validationError As String = String.Empty
                If (sStatus = "True") Then
                    validationError = "OK"
                Else
                    ' When the call failed, the loop leaves the message of the last recorded
                    ' error; with no errors the stored text stays empty.
                    If errorsExist Then
                        For Each err As ASObject In CType(response("errors"), IEnumerable)
                            validationError = CType(err("message"), String)
                        Next
                    End If

                End If

                d.RemoveParameters()
                d.AddParameter("@CBCodePercentKey", lChargeCodeKey)
                d.AddParameter("@ValidationError", validationError)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptCBCodePercentSetValidation", True)

                ' Errors are cleared after each row so one row's failure does not carry into the
                ' next row or into the final response.
                clearAllErrors()

            Next

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns an empty string when the service reports the pair as valid; otherwise it returns
        ''' an HTML message containing the error code, the error text and the encoded input
        ''' parameters. An exception becomes a "could not be validated" message instead of
        ''' propagating.
        ''' </summary>
        Private Function ValidateProjectTaskExternalForTaskManager(ByVal sURL As String, ByVal sProjectNumber As String, ByVal sTaskNumber As String, ByVal lTaskID As Long, ByVal sWoNo As String, ByVal sExpenditureType As String, ByVal ExpenditureItemDate As DateTime, ByVal sPersonNumber As String, ByVal sNonLaborResource As String) As String

            Dim sError As String
            Dim sErrorCode As String
            Dim validationResult As String
            Dim dteEI As DateTime = ExpenditureItemDate

            Dim service As New ProjectValidationService(sURL)
            Dim projectValidation As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation

            'Input params debug information
            Dim debug As String
            ' Every input is HTML-encoded before being joined into the message, since the text is
            ' shown as HTML.
            debug = "<br><b>Input Parameters used are:</b>"
            debug += " URL=" + System.Net.WebUtility.HtmlEncode(sURL) + ""
            debug += ", Project Number=" + System.Net.WebUtility.HtmlEncode(sProjectNumber)
            debug += ", Task Number=" + System.Net.WebUtility.HtmlEncode(sTaskNumber)
            debug += ", Task ID=" & lTaskID
            debug += ", WoNo=" + System.Net.WebUtility.HtmlEncode(sWoNo)
            debug += " , Expenditure Type=" + System.Net.WebUtility.HtmlEncode(sExpenditureType)
            debug += ", Expenditure Item Date=" + System.Net.WebUtility.HtmlEncode(ExpenditureItemDate.ToShortDateString)
            debug += ", Person Number=" + System.Net.WebUtility.HtmlEncode(sPersonNumber)
            debug += ", NLR=" + System.Net.WebUtility.HtmlEncode(sNonLaborResource)

            Try
                projectValidation = service.validateProjectTask(sProjectNumber, sTaskNumber, lTaskID, sWoNo, sExpenditureType, dteEI, sPersonNumber, sNonLaborResource)
                If (projectValidation.valid) Then
                    ValidateProjectTaskExternalForTaskManager = ""
                Else
                    sError = System.Net.WebUtility.HtmlEncode(projectValidation.errorMessage)
                    sErrorCode = System.Net.WebUtility.HtmlEncode(projectValidation.errorMessageCode)
                    validationResult = "The Project/Task numbers are not valid. <br>Error Code: " + sErrorCode + "<br>Error: " + sError + debug
                    ValidateProjectTaskExternalForTaskManager = validationResult
                End If

            Catch ex As Exception
                sError = System.Net.WebUtility.HtmlEncode(ex.Message)
                validationResult = "The Project/Task numbers could not be validated.<br>Error: " + sError + debug
                ValidateProjectTaskExternalForTaskManager = validationResult
            End Try

        End Function

        ''' <summary>
        ''' Returns -1 when the project was given a client, either an existing one or a newly
        ''' created one, and 0 when nothing changed: blank client ID, project key 0, a client
        ''' already assigned, or a failed creation.
        ''' </summary>
        Private Function createClient(ByVal projectKey As Long, ByVal clientID As String, ByVal clientName As String) As Long

            If clientID.Length = 0 Then Return 0
            If projectKey = 0 Then Return 0

            ' See if a client is already assigned.
            Dim sSQL As String = "select ClientKey from tProject where ProjectKey = " & projectKey
            d.RemoveParameters()
            Dim drTemp As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)
            Dim lClientKey As Long
            If d.Populated Then
                lClientKey = u.OverrideNull(drTemp("ClientKey"), 0L)
            End If
            ' A project that already has a client is left alone.
            If lClientKey > 0 Then Return 0

            ' See if client exists
            lClientKey = f.ValidClient(companyKey, clientID)

            ' A positive key from ValidClient means a client with that ID exists, so it is linked
            ' directly.
            If lClientKey > 0 Then

                ' Update Project
                sSQL = "update tProject set ClientKey = " & lClientKey & ", AccountManager = " & userKey & " where ProjectKey = " & projectKey
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sSQL, True)
                Return -1

            Else

                ' Create Client

                Dim oClientAPI As New WJAPP.Modules.Billing.Client
                Dim cMsg As New RemoteObjectRequest(companyKey, userKey)
                Dim oResult As New ASObject
                Dim oClient As New ASObject
                ' CompanyKey 0 marks a new record; the client is billable and gets the custom
                ' fields defined for the company's field set.
                oClient("CompanyKey") = 0
                oClient("CustomerID") = clientID
                oClient("CompanyName") = clientName
                oClient("BillableClient") = 1
                Dim cf As New CFManager
                Dim keys As New ArrayList
                Dim fsKey As Long = cf.getFieldSetKey("Company", companyKey)
                Dim args As New ASObject
                oClient("CF") = cf.loadCF(fsKey, 0, False, userKey)
                cMsg.clearParams()
                cMsg.addParam("companyData", oClient)

                ' The new client's key is read from the CompanyKey of the returned data; a missing
                ' data object leaves it at 0, so the project is not updated.
                oResult = oClientAPI.updateData(cMsg)

                lClientKey = 0
                If Not IsNothing(oResult("data")) Then
                    lClientKey = u.OverrideBlank(oResult("data")("CompanyKey"), 0, "")
                End If

                If lClientKey > 0 Then

                    ' Update Project
                    sSQL = "update tProject set ClientKey = " & lClientKey & ", AccountManager = " & userKey & " where ProjectKey = " & projectKey
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, sSQL, True)
                    Return -1

                Else

                    Return 0

                End If

            End If

        End Function

        ''' <summary>
        ''' Sends the project/task details as a query string in a POST, parses the JSON reply and
        ''' returns True only when it reports valid. On a valid reply it may also link a client to
        ''' the project; invalid replies and exceptions append an HTML error that includes the
        ''' encoded inputs and return False.
        ''' </summary>
        Public Function ValidateProjectTaskExternalJSON(ByVal projectKey As Long, ByVal sURL As String, ByVal sProjectNumber As String, ByVal sTaskNumber As String, ByVal sTaskID As String, ByVal sWoNo As String, ByVal sExpenditureType As String, ByVal ExpenditureItemDate As DateTime, ByVal sPersonNumber As String, ByVal sNonLaborResource As String) As Boolean

            Dim dteEI As Date = ExpenditureItemDate
            Dim sError As String
            Dim sErrorCode As String
            Dim sName As String
            Dim sNumber As String
            Dim debug As String

            'Input params debug information
            debug = "<br><b>Input Parameters used are:</b><br>"
            debug += "URL=" + System.Net.WebUtility.HtmlEncode(sURL) + "<br>"
            debug += "Project Number=" + System.Net.WebUtility.HtmlEncode(sProjectNumber) + "<br>"
            debug += "Task Number=" + System.Net.WebUtility.HtmlEncode(sTaskNumber) + "<br>"
            debug += "Task ID=" + System.Net.WebUtility.HtmlEncode(sTaskID) + "<br>"
            debug += "WoNo=" + System.Net.WebUtility.HtmlEncode(sWoNo) + "<br>"
            debug += "Expenditure Type=" + System.Net.WebUtility.HtmlEncode(sExpenditureType) + "<br>"
            ' The date is formatted as a two-digit day, three-letter month and four-digit year,
            ' the same form used in the query string.
            debug += "Expenditure Item Date=" + System.Net.WebUtility.HtmlEncode(ExpenditureItemDate.ToString("dd-MMM-yyyy")) + "<br>"
            debug += "Person Number=" + System.Net.WebUtility.HtmlEncode(sPersonNumber) + "<br>"
            debug += "NLR=" + System.Net.WebUtility.HtmlEncode(sNonLaborResource)

            Dim oResult As ASObject
            Dim json As New WJsonSerializer

            Dim str As String = "projectNumber=" + QueryValue(sProjectNumber)
            ' Not passed through QueryValue, so callers send a task number that is already
            ' URL-safe.
            str += "&taskNumber=" + sTaskNumber
            str += "&taskId=" + QueryValue(sTaskID)
            str += "&workOrderNumber=" + QueryValue(sWoNo)
            str += "&expenditureType=" + QueryValue(sExpenditureType)
            str += "&expenditureItemDate=" + QueryValue(ExpenditureItemDate.ToString("dd-MMM-yyyy"))
            str += "&personNumber=" + QueryValue(sPersonNumber)
            str += "&nonLaborResource=" + QueryValue(sNonLaborResource)
            ' infoNeeded=Y asks for the project details read back below on a valid reply.
            str += "&infoNeeded=Y"

            Try
                ' The request body is empty; all inputs travel in the query string.
                oResult = json.DeserializeObject(HTTPService.Send(sURL + "?" + str, "", HTTPService.HTTPMethod.HTTP_POST, "application/xml; charset=utf8"))
                If (oResult("valid")) Then
                    ' Client ID and client name are both taken from the project's
                    ' owningOrganizationName.
                    sNumber = u.OverrideBlank(oResult("project")("owningOrganizationName"), "")
                    sName = u.OverrideBlank(oResult("project")("owningOrganizationName"), "")

                    If (createClient(projectKey, sNumber, sName) <> 0) Then
                        mlRefreshProject = 1
                    End If
                    ValidateProjectTaskExternalJSON = True
                Else
                    ' Error details are read from the top level of the reply, or from a nested
                    ' error object when one is present.
                    If IsNothing(oResult("error")) Then
                        sError = System.Net.WebUtility.HtmlEncode(u.OverrideBlank(oResult("errorMessage"), ""))
                        sErrorCode = System.Net.WebUtility.HtmlEncode(u.OverrideBlank(oResult("errorMessageCode"), ""))
                        appendError("<br>Error Code: " & sErrorCode & "<br>Error: " & sError + debug)
                        ValidateProjectTaskExternalJSON = False
                    Else
                        sError = System.Net.WebUtility.HtmlEncode(u.OverrideBlank(oResult("error")("errorMessage"), ""))
                        sErrorCode = System.Net.WebUtility.HtmlEncode(u.OverrideBlank(oResult("error")("errorMessageCode"), ""))

                        appendError("<br>Error Code: " & sErrorCode & "<br>Error: " & sError + debug)
                        ValidateProjectTaskExternalJSON = False

                    End If


                End If

            Catch ex As Exception
                sError = System.Net.WebUtility.HtmlEncode(ex.Message)

                appendError("The Project/Task numbers could not be validated.<br>Error: " & sError + debug)
                ValidateProjectTaskExternalJSON = False
            End Try


        End Function

        ''' <summary>
        ''' Returns an empty string for Nothing and percent-encodes everything else, for example "A
        ''' B&amp;C" becomes "A%20B%26C".
        ''' </summary>
        Private Shared Function QueryValue(ByVal value As String) As String
            Return Uri.EscapeDataString(If(value, ""))
        End Function



    End Class
End Namespace
