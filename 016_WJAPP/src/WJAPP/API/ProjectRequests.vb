' Serves the project-request API verbs. GET reads one request by its decrypted key, DELETE removes
' one when an app setting allows it, and POST and PUT send batches of up to 100 items through an
' EDI request importer, reporting a success or error entry for each item. LoadAPIDetail builds a
' camel-cased detail record and hands it to ProjectRequestApprovalClientKeyPolicy, which strips
' clientKey and restores an encrypted one only when the client row, billing flag, displayed
' identity and view right all check out. Before import, field-set keys for custom fields are
' looked up from the request's stored row or from its prefix. Request keys arrive encrypted and go
' through Decrypt, and results pass through Encrypt.
Imports WJAPP.Modules
Imports WJAPP.Modules.Clients
Imports System.Data.SqlClient
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Public Class ProjectRequests : Inherits APIBase

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Deletes stay off unless the AllowAPIDeletes setting converts to True, with False passed
        ''' as the default, so a disabled endpoint answers through responseInvalid and never touches
        ''' the data.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            If Not allowDeletes Then
                responseInvalid()

            Else
                Dim req As New Modules.Projects.Request()
                Dim p As New RemoteObjectRequest(companyKey, userKey)
                Dim requestResult As New ASObject

                Try
                    ' Three nested checks each add error -504: no query keys, no requestKey entry,
                    ' or an empty requestKey. Only a non-empty key is decrypted and passed as
                    ' RequestKey to deleteRequest.
                    If request.QueryString.HasKeys() Then
                        If request.QueryString("requestKey") IsNot Nothing Then
                            If request.QueryString("requestKey").Length > 0 Then
                                p.clearParams()
                                p.addParam("RequestKey", Decrypt(request.QueryString("requestKey")))
                                req.deleteRequest(p)

                                requestResult.Add("message", "Project Request Deleted.")
                                appendSuccess(requestResult)

                            Else
                                errors.Add("-504")
                            End If
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Catch ex As Exception
                    ' An exception from decryption or deletion is reported as an unknown error
                    ' carrying its message and is not rethrown.
                    appendError("Unknown error: " & ex.Message)
                Finally

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Adds one request under data("request"). With no query keys or a blank requestKey,
        ''' nothing is added and no error is raised.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim result As New ASObject
            Dim req As New Modules.Projects.Request()
            Dim requestKey As Long = 0

            Dim p As New RemoteObjectRequest(companyKey, userKey)
            Dim requestResult As New ASObject

            Try
                If request.QueryString.HasKeys() Then
                    If u.OverrideBlank(request.QueryString("requestKey")).Length > 0 Then
                        requestKey = Decrypt(request.QueryString("requestKey"))
                        p.clearParams()
                        p.addParam("RequestKey", requestKey)
                        result = req.getRequestByKey(p)

                        ' accessDenied is read after the lookup, so the fetched data is cleared
                        ' and replaced by error -905, and Exit Sub keeps it out of data.
                        If req.accessDenied Then
                            result.Clear()
                            result.Add("error", responseErrors("-905", "specSheets"))
                            appendError(result)
                            Exit Sub
                        End If
                        data.Add("request", result)
                    End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' Access is checked before existence, so a denied lookup is reported as denied even when
        ''' the record would have been empty. Every result is tagged with the entity name
        ''' projectrequests and the key.
        ''' </summary>
        Friend Function LoadAPIDetail(ByVal key As Long) As APIEntityDetailResult
            Dim req As New Modules.Projects.Request()
            Dim p As New RemoteObjectRequest(companyKey, userKey)
            p.addParam("RequestKey", key)

            Dim request = req.getRequestByKey(p)
            If req.accessDenied Then
                Return APIEntityDetailResult.DeniedResult("projectrequests", key)
            End If

            ' Nothing, a response carrying errors, and an empty response all count as not found.
            If request Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(request) OrElse request.Count = 0 Then
                Return APIEntityDetailResult.NotFoundResult("projectrequests", key)
            End If

            ' The policy edits the camel-cased copy but reads ClientKey, CompanyName and
            ' CustomerID from the original response. The lambdas capture companyKey and one Rights
            ' instance, so client lookup, rights checks and encryption stay outside the policy.
            Dim camelCaseData As ASObject = camelCaseASObject(request)
            Dim rights As New Rights(userKey, companyKey)
            ProjectRequestApprovalClientKeyPolicy.Apply(
                camelCaseData,
                request,
                companyKey,
                Function(clientKey) companyData.GetCompanyRow(clientKey),
                Function(clientKey) rights.checkAccess(companyKey, "tCompany", clientKey, "cm_viewclientlist"),
                Function(clientKey) Encrypt(clientKey))

            ' A spec-sheet DataTable is swapped for the array list from getArrayListFromDataTable,
            ' while other types are left as camelCaseASObject produced them.
            If request.ContainsKey("specSheets") AndAlso TypeOf request("specSheets") Is DataTable Then
                camelCaseData("specSheets") = getArrayListFromDataTable(request("specSheets"))
            End If
            Return APIEntityDetailResult.AllowedResult("projectrequests", key, camelCaseData)
        End Function

        ''' <summary>
        ''' The batch must hold 1 to 100 items. For example, 101 items answer 429 and 0 items answer
        ''' 400, and nothing is processed in either case. Each item gets fresh result, processResult
        ''' and inputData objects, so values never carry over from one item to the next.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim importer As New Framework.EDI(Framework.EDI.ImportType.Request, companyKey, userKey)
            Dim inputData As New ASObject
            Dim processResult As New ASObject
            Dim result As New ASObject

            Dim i As Integer

            If parms("array").Length > 100 Then
                result.Clear()
                result.Add("error", responseErrors("-900", "requests"))
                appendError(result)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                result.Clear()
                result.Add("error", responseErrors("-901", "billingGroups"))
                appendError(result)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each item In parms("array")

                    result = New ASObject
                    processResult = New ASObject
                    inputData = New ASObject

                    i = 0

                    ' ItemKey is copied only when itemKey is non-blank.
                    If u.OverrideBlank(item("itemKey")).Length > 0 Then
                        addField(inputData, item, "ItemKey", "itemKey")
                    End If

                    ' Unlike putHandler, only the prefix is used to find the field set for custom
                    ' fields.
                    Dim requestPrefix As String = item("requestPrefix")
                    Dim fieldSetKey As Long = getFieldSetKeyForRequestPrefix(requestPrefix)
                    addRequestFields(inputData, item, fieldSetKey)

                    processResult = importer.ProcessData(inputData)

                    ' The requestKey is encrypted before it is returned, and it is added even when
                    ' the same item also reports errors.
                    If processResult.ContainsKey("requestKey") Then
                        result.Add("requestKey", Encrypt(processResult("requestKey")))
                    End If

                    ' On errors, a supplied gridKey is written to the shared gridKey member before
                    ' appendError, so that member holds the value of the latest failing item that
                    ' had one.
                    If processResult.ContainsKey("errors") Then
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = item("gridKey")
                        End If
                        result.Add("error", responseErrors(processResult, "specSheets", StatusCodes.BAD_REQUEST))
                        appendError(result)
                    Else
                        result.Add("requestID", processResult("requestID"))
                        result.Add("data", item)
                        appendSuccess(result)
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Uses the same 1 to 100 batch limits as postHandler, but passes True as the second
        ''' argument to ProcessData, and its success entries omit requestID.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim importer As New Framework.EDI(Framework.EDI.ImportType.Request, companyKey, userKey)
            Dim inputData As New ASObject
            Dim processResult As New ASObject
            Dim result As New ASObject

            Dim i As Integer

            If parms("array").Length > 100 Then
                result.Clear()
                result.Add("error", responseErrors("-900", "requests"))
                appendError(result)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                result.Clear()
                result.Add("error", responseErrors("-901", "specSheets"))
                appendError(result)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each item In parms("array")

                    result = New ASObject
                    processResult = New ASObject
                    inputData = New ASObject

                    i = 0

                    If u.OverrideBlank(item("itemKey")).Length > 0 Then
                        addField(inputData, item, "ItemKey", "itemKey")
                    End If

                    Dim requestPrefix As String = u.OverrideBlank(item("requestPrefix"), "")
                    Dim requestID As String = u.OverrideBlank(item("requestID"), "")

                    ' An item with neither requestPrefix nor requestID is rejected with -1, and
                    ' Exit Sub ends the whole batch. Earlier items have already been processed and
                    ' reported, while later items never reach the importer.
                    If requestPrefix.Length = 0 And requestID.Length = 0 Then
                        result.Clear()
                        result.Add("error", responseErrors("-1", "specSheets"))
                        appendError(result)
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = item("gridKey")
                        End If
                        setupResponse(context, StatusCodes.BAD_REQUEST)
                        Exit Sub

                    End If

                    ' The field set comes from the stored request when requestID resolves to a
                    ' positive FieldSetKey, and otherwise from the prefix.
                    Dim fieldSetKey As Long = getFieldSetKeyForRequest(requestID, requestPrefix)
                    addRequestFields(inputData, item, fieldSetKey)

                    processResult = importer.ProcessData(inputData, True)

                    If processResult.ContainsKey("requestKey") Then
                        result.Add("requestKey", Encrypt(processResult("requestKey")))
                    End If

                    If processResult.ContainsKey("errors") Then
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = item("gridKey")
                        End If
                        result.Add("error", responseErrors(processResult, "specSheets", StatusCodes.BAD_REQUEST))
                        appendError(result)
                    Else
                        result.Add("data", item)
                        appendSuccess(result)
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Maps camelCase API names onto the importer's PascalCase columns; for example,
        ''' requestPrefix feeds RequestDefKey and clientID feeds ClientKey. FieldSetKey is written
        ''' with the same value used to select the custom fields, so the importer and the
        ''' custom-field mapping agree.
        ''' </summary>
        Private Sub addRequestFields(ByVal requestData As ASObject, ByVal item As ASObject, Optional ByVal fieldSetKey As Long = 0)
            requestData("isImport") = Me.isImport

            addField(requestData, item, "RequestDefKey", "requestPrefix")
            addField(requestData, item, "ClientKey", "clientID")
            addField(requestData, item, "CampaignID", "campaignID")
            addField(requestData, item, "EnteredByKey", "enteredBy")
            addField(requestData, item, "NotifyEmail", "notifyEmail")
            addField(requestData, item, "RequestID", "requestID")
            addField(requestData, item, "RequestedBy", "requestedBy")
            addField(requestData, item, "Subject", "subject")
            addField(requestData, item, "ClientProjectNumber", "clientProjectNumber")
            addField(requestData, item, "ProjectDescription", "projectDescription")
            addField(requestData, item, "DueDate", "dueDate")
            addField(requestData, item, "SkipApprovalProcess", "skipApprovalProcess")
            addField(requestData, item, "Status", "status")
            addCustomFields("RequestDef", "CF_RequestDef_", requestData, item, "CF", "CustomFieldKey", fieldSetKey)

            requestData("FieldSetKey") = fieldSetKey
        End Sub

        ''' <summary>
        ''' Runs sptRequestDefGetByPrefix for the company and prefix and returns the first row's
        ''' FieldSetKey. No rows gives 0, and when p.Populated is False the unassigned Long also
        ''' stays 0.
        ''' </summary>
        Private Function getFieldSetKeyForRequestPrefix(ByVal requestPrefix As String) As Long
            p.RemoveParameters()
            p.AddParameter("@CompanyKey", companyKey)
            p.AddParameter("@RequestPrefix", requestPrefix)
            Dim fieldSetKey As Long
            Dim RequestDef As DataView = p.ExecuteDataView("sptRequestDefGetByPrefix")
            If p.Populated Then
                If RequestDef.Count > 0 Then
                    fieldSetKey = RequestDef(0)("FieldSetKey")
                Else
                    fieldSetKey = 0
                End If
            Else

            End If

            Return fieldSetKey
        End Function

        ''' <summary>
        ''' A non-blank requestID is validated against the company, its row is read with
        ''' sptRequestGet, and a FieldSetKey above 0 is returned. If any step fails (an ID giving
        ''' key 0, no row, or a FieldSetKey not above 0), the method falls back to the prefix
        ''' lookup.
        ''' </summary>
        Private Function getFieldSetKeyForRequest(ByVal requestID As String, ByVal requestPrefix As String) As Long
            If u.OverrideBlank(requestID, "").Length > 0 Then
                Dim requestKey As Long = companyData.ValidProjectRequestID(companyKey, requestID)
                If requestKey > 0 Then
                    p.RemoveParameters()
                    p.AddParameter("@RequestKey", requestKey)
                    Dim requestDetail As DataRow = p.ExecuteDataRow("sptRequestGet")
                    If Not IsNothing(requestDetail) Then
                        Dim requestFieldSetKey As Long = u.OverrideNull(requestDetail("FieldSetKey"), 0)
                        If requestFieldSetKey > 0 Then

                            Return requestFieldSetKey
                        End If
                    End If
                End If
            End If

            Return getFieldSetKeyForRequestPrefix(requestPrefix)
        End Function
    End Class


    ''' <summary>
    ''' Decides whether an API detail record may carry the encrypted client key. For any non-Nothing
    ''' record, clientKey is removed first and only put back when every check passes, so any failure
    ''' leaves the record without one. The private constructor leaves Apply and its helpers as
    ''' shared members only.
    ''' </summary>
    Public NotInheritable Class ProjectRequestApprovalClientKeyPolicy
        Private Sub New()
        End Sub

        Public Shared Sub Apply(ByVal record As ASObject,
                                ByVal source As ASObject,
                                ByVal ownerCompanyKey As Long,
                                ByVal resolveClient As Func(Of Long, DataRow),
                                ByVal canViewClient As Func(Of Long, Boolean),
                                ByVal encryptClientKey As Func(Of Long, String))
            If record Is Nothing Then
                Return
            End If

            ' Removal comes before the argument checks, so even a call with a missing delegate or
            ' a non-positive owner key strips any clientKey copied from the source.
            record.Remove("clientKey")

            If source Is Nothing OrElse resolveClient Is Nothing OrElse canViewClient Is Nothing OrElse encryptClientKey Is Nothing OrElse ownerCompanyKey <= 0 Then
                Return
            End If

            Dim resolvedClientKey As Long
            ' ClientKey must parse to a positive Long. For example, 42 or "42" pass, while 0, -3,
            ' "abc", Nothing and DBNull all stop here.
            If Not tryPositiveLong(readValue(source, "ClientKey"), resolvedClientKey) Then
                Return
            End If

            Dim client As DataRow = resolveClient(resolvedClientKey)
            ' OrElse stops at the first failure, so canViewClient runs only after the row checks
            ' pass. The client must belong to the caller's company, be billable, and show the same
            ' name and customer ID as the record.
            If client Is Nothing OrElse
               Not rowLongEquals(client, "OwnerCompanyKey", ownerCompanyKey) OrElse
               Not rowBoolean(client, "BillableClient") OrElse
               Not displayedIdentityMatches(source, record, client) OrElse
               Not canViewClient(resolvedClientKey) Then
                Return
            End If

            Dim encryptedClientKey As String = encryptClientKey(resolvedClientKey)
            ' A blank encryption result leaves clientKey absent rather than set to empty text.
            If Not String.IsNullOrWhiteSpace(encryptedClientKey) Then
                record("clientKey") = encryptedClientKey
            End If
        End Sub

        ''' <summary>
        ''' Compares CompanyName and CustomerID across the source, the record (as companyName and
        ''' customerID) and the client row. A field that is blank in the source is skipped, and a
        ''' non-blank one must match ordinally, case included, in both the record and the row. If
        ''' both source fields are blank, hasIdentity stays False and the check fails.
        ''' </summary>
        Private Shared Function displayedIdentityMatches(ByVal source As ASObject, ByVal record As ASObject, ByVal client As DataRow) As Boolean
            Dim hasIdentity As Boolean = False
            For Each sourceFieldName In New String() {"CompanyName", "CustomerID"}
                Dim expected As String = valueText(readValue(source, sourceFieldName))
                If expected.Length = 0 Then
                    Continue For
                End If

                hasIdentity = True
                ' Only the first letter is lowered; for example, CustomerID becomes customerID.
                Dim recordFieldName As String = Char.ToLowerInvariant(sourceFieldName(0)) & sourceFieldName.Substring(1)
                If Not String.Equals(valueText(readValue(record, recordFieldName)), expected, StringComparison.Ordinal) OrElse
                   Not String.Equals(valueText(readRowValue(client, sourceFieldName)), expected, StringComparison.Ordinal) Then
                    Return False
                End If
            Next

            Return hasIdentity
        End Function

        Private Shared Function readValue(ByVal value As ASObject, ByVal fieldName As String) As Object
            If value Is Nothing OrElse Not value.ContainsKey(fieldName) Then
                Return Nothing
            End If

            Return value(fieldName)
        End Function

        Private Shared Function readRowValue(ByVal row As DataRow, ByVal fieldName As String) As Object
            ' A Nothing row, a missing column and DBNull all read as Nothing, which callers treat
            ' as absent.
            If row Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) OrElse row.IsNull(fieldName) Then
                Return Nothing
            End If

            Return row(fieldName)
        End Function

        ''' <summary>
        ''' result is reset to 0 first, so it is 0 whenever the parse fails. For example, "7"
        ''' returns True with 7, "0" parses but fails the positive test, and "1.5" fails
        ''' Long.TryParse.
        ''' </summary>
        Private Shared Function tryPositiveLong(ByVal value As Object, ByRef result As Long) As Boolean
            result = 0
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return False
            End If

            Return Long.TryParse(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture), result) AndAlso result > 0
        End Function

        ''' <summary>
        ''' Because actual must be positive, a non-positive expected value can never match.
        ''' </summary>
        Private Shared Function rowLongEquals(ByVal row As DataRow, ByVal fieldName As String, ByVal expected As Long) As Boolean
            Dim actual As Long
            Return tryPositiveLong(readRowValue(row, fieldName), actual) AndAlso actual = expected
        End Function

        ''' <summary>
        ''' A numeric string decides the result by itself, so "1" is True and "0" or "2" is False.
        ''' Otherwise the text must parse as Boolean True, so True passes and "yes" fails both
        ''' parses.
        ''' </summary>
        Private Shared Function rowBoolean(ByVal row As DataRow, ByVal fieldName As String) As Boolean
            Dim value As Object = readRowValue(row, fieldName)
            If value Is Nothing Then
                Return False
            End If

            Dim numericValue As Long
            If Long.TryParse(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture), numericValue) Then
                Return numericValue = 1
            End If

            Dim boolValue As Boolean
            Return Boolean.TryParse(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture), boolValue) AndAlso boolValue
        End Function

        ''' <summary>
        ''' Nothing and DBNull both become empty text, so displayedIdentityMatches can skip them by
        ''' length.
        ''' </summary>
        Private Shared Function valueText(ByVal value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return String.Empty
            End If

            Return Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
