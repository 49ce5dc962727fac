' Exposes project requests and their spec sheets as API endpoints by overriding APIBase's DELETE,
' GET, POST and PUT handlers, each of which writes into inherited response collections instead of
' returning a value. DELETE and GET read a single key from the query string. A DELETE runs only
' when the AllowAPIDeletes app setting converts to True. POST and PUT take a batch of 1 to 100
' items from parms("array"). Each item's client-side field names are mapped onto internal names
' and passed through an EDI import, and a success or error entry is appended for that item, so one
' failing item does not stop the rest of the batch. PUT first resolves a field-set key, so that
' custom fields are mapped against the matching field set.
Imports com.TheSilentGroup.Fluorine
Imports DN = WJAPP.Modules.CreativeServices
Imports WJAPP.Framework
Imports WJAPP.Modules
Imports WJAPI.APIBase
Imports SC = System.Net
Imports System.Web
Imports System.Web.Script.Serialization


Namespace WJAPP.API
    ''' <summary>
    ''' Handles the project request endpoint; companyKey, userKey, request, parms and the data,
    ''' errors and gridKey collections it uses are inherited members and are not set anywhere in
    ''' this class.
    ''' </summary>
    Public Class Requests
        Inherits APIBase
#Region "Constructor..."

        ''' <summary>
        ''' Only records the route path; all request state the handlers read comes from the base
        ''' class.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

#End Region

#Region "Handlers..."

#Region "DELETE..."

        Public Overrides Sub deleteHandler()
            ' Unless this converts to True, the caller gets responseInvalid and no delete call is
            ' made.
            Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            If (allowDeletes = False) Then
                responseInvalid()
                Exit Sub
            End If

            Dim obj As New Modules.Projects.Request
            ' The remote request carries the caller's company and user keys, so the delete is
            ' issued in that caller's scope.
            Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim data As New ASObject

            Try
                If request.QueryString.HasKeys Then

                    ' A missing requestKey, an empty requestKey and a query string with no keys
                    ' all end in the same -504 entry on the errors list.
                    If request.QueryString("requestKey") IsNot Nothing AndAlso request.QueryString("requestKey").Length > 0 Then

                        remoteRequest.clearParams()
                        ' The key arrives in the encrypted form that POST and PUT hand out and is
                        ' decrypted before being sent as RequestKey.
                        remoteRequest.addParam("RequestKey", Decrypt(request.QueryString("requestKey")))

                        obj.deleteRequest(remoteRequest)

                        data.Add("message", "Project Request Deleted.")
                        appendSuccess(data)

                    Else
                        errors.Add("-504")
                    End If

                Else
                    errors.Add("-504")
                End If

            Catch ex As System.Exception
                ' Any exception from decrypting or deleting becomes one generic error entry
                ' carrying the exception message; the empty Finally adds nothing.
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

#End Region
#Region "GET..."

        Public Overrides Sub getHandler()
            Dim reqData As New ASObject
            Dim obj As New Modules.Projects.Request

            Dim requestKey As Long = 0
            Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim data As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    ' If requestKey is absent or blank, the handler adds nothing to the data or
                    ' errors collections.
                    If u.OverrideBlank(request.QueryString("requestKey")).Length > 0 Then
                        ' The decrypted value is assigned to a Long, so Visual Basic converts it
                        ' implicitly at this point.
                        requestKey = Decrypt(request.QueryString("requestKey"))

                        remoteRequest.clearParams()
                        remoteRequest.addParam("RequestKey", requestKey)

                        reqData = obj.getRequestByKey(remoteRequest)

                        ' Access is checked only after the fetch; on denial the fetched record is
                        ' cleared and replaced with a -905 error, so none of it reaches the
                        ' response.
                        If obj.accessDenied Then
                            reqData.Clear()
                            reqData.Add("error", responseErrors("-905", "specSheets"))
                            appendError(reqData)
                            Exit Sub

                        Else
                            ' Me.data is the inherited response payload, which is a different
                            ' object from the local data declared above.
                            Me.data.Add("request", reqData)

                        End If
                    End If

                End If

            Catch ex As System.Exception
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

#End Region
#Region "POST..."
        ''' <summary>
        ''' Creates requests in a batch. More than 100 items gets HTTP 429 and an empty array gets
        ''' HTTP 400, and in both cases the whole batch is rejected before any item is imported.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim import As New EDI(EDI.ImportType.Request, companyKey, userKey)
            Dim vals As New ASObject
            Dim result As New ASObject
            Dim data As New ASObject
            Dim i As Integer

            'Validate array count
            If parms("array").Length > 100 Then
                data.Clear()
                data.Add("error", responseErrors("-900", "requests"))
                appendError(data)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                data.Clear()
                data.Add("error", responseErrors("-901", "billingGroups"))
                appendError(data)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            ' Fresh data, result and vals objects for each item keep one item's outcome from
            ' leaking into the next; entries are appended in array order.
            For Each item As Object In parms("array")
                data = New ASObject
                result = New ASObject
                vals = New ASObject
                i = 0

                ' ItemKey is copied only when the item supplies one, so vals otherwise has no
                ' ItemKey entry at all.
                If u.OverrideBlank(item("itemKey")).Length > 0 Then
                    addField(vals, item, "ItemKey", "itemKey", True)
                End If

                addRequestFields(vals, item)
                ' The ASObject returned here drives the response: a requestKey entry is echoed
                ' back, and an errors entry decides between the error and success paths.
                result = import.ProcessData(vals)

                If result.ContainsKey("requestKey") Then
                    ' The new key is encrypted before it is returned, which is the form that the
                    ' GET and DELETE handlers decrypt from their requestKey query string.
                    data.Add("requestKey", Encrypt(result("requestKey")))

                End If

                If result.ContainsKey("errors") Then
                    ' The item's gridKey is copied to the inherited field before responseErrors
                    ' runs, so it is already set while the error entry is built.
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If

                    data.Add("error", responseErrors(result, "specSheets", StatusCodes.BAD_REQUEST))
                    appendError(data)

                Else
                    ' On success the original item is echoed back under data, next to the
                    ' encrypted requestKey when the import returned one.
                    data.Add("data", item)

                    appendSuccess(data)

                End If
            Next
        End Sub

#End Region
#Region "PUT..."
        ''' <summary>
        ''' Follows the same batch flow as postHandler, except that it resolves a field-set key from
        ''' each item's requestPrefix and passes True to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim import As New EDI(EDI.ImportType.Request, companyKey, userKey)
            Dim vals As New ASObject
            Dim result As New ASObject
            Dim data As New ASObject
            Dim i As Integer

            'Validate array count
            If parms("array").Length > 100 Then
                data.Clear()
                data.Add("error", responseErrors("-900", "requests"))
                appendError(data)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                data.Clear()
                data.Add("error", responseErrors("-901", "billingGroups"))
                appendError(data)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            For Each item As Object In parms("array")
                data = New ASObject
                result = New ASObject
                vals = New ASObject
                i = 0

                If u.OverrideBlank(item("itemKey")).Length > 0 Then
                    addField(vals, item, "ItemKey", "itemKey", True)
                End If

                'Get fieldSetKey to pass to result
                Dim prefix As String = item("requestPrefix")
                ' A prefix that matches no request definition yields 0, which is passed on and
                ' stored as FieldSetKey without further checks.
                Dim fieldSetKey As Long = getFieldSetKeyForRequestPrefix(prefix)

                ' The field-set key must be known before the fields are added, because the
                ' custom-field mapping inside addRequestFields uses it.
                addRequestFields(vals, item, fieldSetKey)

                result = import.ProcessData(vals, True)

                If result.ContainsKey("requestKey") Then
                    data.Add("requestKey", Encrypt(result("requestKey")))
                End If

                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If

                    data.Add("error", responseErrors(result, "specSheets", StatusCodes.BAD_REQUEST))
                    appendError(data)

                Else
                    data.Add("data", item)

                    appendSuccess(data)

                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Maps client field names to internal names. In each addField call the third argument is
        ''' the key written into requestData and the fourth is the key read from item, so "clientID"
        ''' lands in ClientKey. FieldSetKey is always written last; POST leaves the optional
        ''' parameter at its default, so POST requests always carry 0.
        ''' </summary>
        Private Sub addRequestFields(requestData As ASObject, item As ASObject, Optional fieldSetKey As Long = 0)

            ' The inherited isImport flag is copied onto every item's values, so each import call
            ' sees the same setting.
            requestData.Item("isImport") = isImport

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
            ' Custom fields for the RequestDef type use the CF_RequestDef_ prefix; the two skipped
            ' optional arguments keep their defaults, and fieldSetKey goes in the last position.
            addCustomFields("RequestDef", "CF_RequestDef_", requestData, item, , , fieldSetKey)

            requestData.Item("FieldSetKey") = fieldSetKey

        End Sub

        ''' <summary>
        ''' Looks up the request definition for this company and prefix and returns the FieldSetKey
        ''' of its first row. When the lookup returns no rows, or the populated check fails, result
        ''' keeps the default Long value 0, so callers get 0 in every no-match case.
        ''' </summary>
        Private Function getFieldSetKeyForRequestPrefix(requestPrefix As String) As Long

            Dim result As Long

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@RequestPrefix", requestPrefix)

            Dim dv As DataView = d.ExecuteDataView("sptRequestDefGetByPrefix")

            If d.Populated Then
                If dv.Count > 0 Then
                    ' Only the first row is used if several definitions match the prefix.
                    result = CLng(dv(0).Item("FieldSetKey"))
                Else
                    result = 0
                End If
            Else

            End If

            Return result

        End Function


#End Region
    End Class

    ''' <summary>
    ''' Handles request spec sheets the same way that Requests handles requests, but GET and DELETE
    ''' identify a sheet by specID rather than an encrypted key.
    ''' </summary>
    Public Class RequestSpecSheets
        Inherits APIBase
#Region "Constructor..."

        Public Sub New(path As String)
            Me.path = path
        End Sub

#End Region

#Region "Handlers..."

#Region "DELETE..."

        Public Overrides Sub deleteHandler()
            Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            If (allowDeletes = False) Then
                responseInvalid()
                Exit Sub
            End If

            Dim obj As New Modules.Projects.Specs
            Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim data As New ASObject

            Try
                If request.QueryString.HasKeys Then

                    If request.QueryString("specID") IsNot Nothing AndAlso request.QueryString("specID").Length > 0 Then
                        ' A spec sheet key of zero or below returns HTTP 404 with a JSON content
                        ' type, and no delete is attempted.
                        Dim specSheetKey As Integer = ag.validSpecSheet(companyKey, request.QueryString("specID"))
                        If specSheetKey <= 0 Then
                            appendError("The request spec sheet was not found.", "", 0, StatusCodes.NOT_FOUND)
                            setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                            Return
                        End If
                        remoteRequest.clearParams()
                        ' Unlike the request delete, the key sent here is the resolved one rather
                        ' than the raw query-string value.
                        remoteRequest.addParam("SpecSheetKey", specSheetKey)

                        obj.deleteSpec(remoteRequest)

                        data.Add("message", "Request Spec Sheet Deleted.")
                        appendSuccess(data)

                    Else
                        errors.Add("-504")
                    End If

                Else
                    errors.Add("-504")
                End If

            Catch ex As System.Exception
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

#End Region
#Region "GET..."

        Public Overrides Sub getHandler()
            Dim reqData As New ASObject
            Dim obj As New Modules.Projects.RequestSpecSheet

            Dim specSheetKey As Long = 0
            Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim data As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    If u.OverrideBlank(request.QueryString("specID")).Length > 0 Then
                        specSheetKey = ag.validSpecSheet(companyKey, request.QueryString("specID"))

                        remoteRequest.clearParams()
                        remoteRequest.addParam("specSheetKey", specSheetKey)

                        reqData = obj.getSingleSpecSheet(remoteRequest)

                        ' As with requests, access is checked only after the fetch, and a denied
                        ' record is cleared before the -905 error is appended.
                        If obj.accessDenied Then
                            reqData.Clear()
                            reqData.Add("error", responseErrors("-905", "specSheets"))
                            appendError(reqData)
                            Exit Sub

                        Else
                            ' The payload returned by getSingleSpecSheet nests the sheet under
                            ' data.spec; only that inner object is placed in the response.
                            Me.data.Add("specSheet", reqData("data")("spec"))

                        End If
                    End If
                End If

            Catch ex As System.Exception
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

#End Region
#Region "POST..."

        ''' <summary>
        ''' Creates spec sheets in a batch with the same 1 to 100 item limits and per-item error or
        ''' success entries as the request handlers.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim import As New EDI(EDI.ImportType.RequestSpecSheets, companyKey, userKey)
            Dim vals As New ASObject
            Dim result As New ASObject
            Dim data As New ASObject
            Dim i As Integer

            'Validate array count
            If parms("array").Length > 100 Then
                data.Clear()
                data.Add("error", responseErrors("-900", "billingGroups"))
                appendError(data)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                data.Clear()
                data.Add("error", responseErrors("-901", "billingGroups"))
                appendError(data)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            For Each item As Object In parms("array")
                data = New ASObject
                result = New ASObject
                vals = New ASObject
                i = 0

                If u.OverrideBlank(item("itemKey")).Length > 0 Then
                    addField(vals, item, "ItemKey", "itemKey", True)
                End If

                addSpecSheetFields(vals, item)

                result = import.ProcessData(vals)

                If result.ContainsKey("specSheetKey") Then
                    data.Add("specSheetKey", Encrypt(result("specSheets")))
                    ' The full spec ID is looked up from the raw specSheetKey returned by the
                    ' import and is returned to the client next to it.
                    Dim fsid As String = getFSID(result("specSheetKey"))
                    data.Add("fullSpecID", fsid)

                End If

                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If

                    data.Add("error", responseErrors(result, "specSheets", StatusCodes.BAD_REQUEST))
                    appendError(data)

                Else
                    data.Add("data", item)

                    appendSuccess(data)

                End If
            Next
        End Sub

#End Region
#Region "PUT..."

        ''' <summary>
        ''' Updates spec sheets in a batch. Before each item is imported, its field set is resolved
        ''' from fullSpecID or specSheetPrefix, and True is passed to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim import As New EDI(EDI.ImportType.RequestSpecSheets, companyKey, userKey)
            Dim vals As New ASObject
            Dim result As New ASObject
            Dim data As New ASObject
            Dim i As Integer

            'Validate array count
            If parms("array").Length > 100 Then
                data.Clear()
                data.Add("error", responseErrors("-900", "billingGroups"))
                appendError(data)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                data.Clear()
                data.Add("error", responseErrors("-901", "billingGroups"))
                appendError(data)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            For Each item As Object In parms("array")
                data = New ASObject
                result = New ASObject
                vals = New ASObject
                i = 0

                If u.OverrideBlank(item("itemKey")).Length > 0 Then
                    addField(vals, item, "ItemKey", "itemKey", True)
                End If

                ' Both identifiers are passed as empty strings when absent, so the field-set
                ' lookup always receives strings.
                Dim fullSpecID As String = u.OverrideBlank(item("fullSpecID"), String.Empty)
                Dim fsPrefix As String = u.OverrideBlank(item("specSheetPrefix"), String.Empty)
                Dim fieldSetKey As Long = getFieldSetKeyForFullSpecOrFSID(companyKey, fullSpecID, fsPrefix)

                addSpecSheetFields(vals, item, fieldSetKey)

                ' A field-set key of 0 appends a -902 error for the item, but the item is still
                ' passed to the import below.
                If fieldSetKey = 0 Then
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If

                    data.Clear()
                    data.Add("error", responseErrors("-902", "specSheets"))
                    appendError(data)
                End If

                result = import.ProcessData(vals, True)

                If result.ContainsKey("specSheetKey") Then
                    data.Add("specSheetKey", Encrypt(result("specSheets")))
                    ' fullSpecID is overwritten with the ID looked up for the returned key, so the
                    ' response reports that value rather than the one the client sent.
                    fullSpecID = getFSID(result("specSheetKey"))
                    data.Add("fullSpecID", fullSpecID)
                End If

                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If

                    data.Add("error", responseErrors(result, "specSheets", StatusCodes.BAD_REQUEST))
                    appendError(data)

                Else
                    data.Add("data", item)

                    appendSuccess(data)

                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Maps spec-sheet fields the same way addRequestFields does: specSheetPrefix goes to FSID,
        ''' and custom fields use the CF_Spec_ prefix. Unlike addRequestFields, this method never
        ''' writes a FieldSetKey entry; fieldSetKey is used only for the custom-field mapping.
        ''' </summary>
        Private Sub addSpecSheetFields(specSheetData As ASObject, item As ASObject, Optional fieldSetKey As Long = 0)

            specSheetData.Item("isImport") = isImport

            addField(specSheetData, item, "SpecSheetKey", "specID")
            addField(specSheetData, item, "RequestKey", "requestID")
            addField(specSheetData, item, "Subject", "subject")
            addField(specSheetData, item, "Description", "description")
            addField(specSheetData, item, "FSID", "specSheetPrefix")
            addField(specSheetData, item, "FullSpecID", "fullSpecID")
            addCustomFields("Spec", "CF_Spec_", specSheetData, item, , , fieldSetKey)

        End Sub

#End Region
    End Class
End Namespace
