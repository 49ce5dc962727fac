' Serves campaign API calls on top of APIBase. GET returns one campaign with its segments,
' projects and templates, looked up by an encrypted campaignKey or a plain campaignID. POST and
' PUT run the same batch upsert over the rows in parms("array"). DELETE removes a campaign only
' when the AllowAPIDeletes setting allows it. For each PUT row, blank fields are filled from a
' matching request record, the row is mapped to import field names by addCampaignFields, and the
' result goes to an EDI import object, with success or error reported per row. Keys leave the API
' encrypted and are decrypted on the way in; request, parms, data, db, companyKey and userKey come
' from the base class.
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports System.Web.Extensions
Imports System.Web.Script.Serialization
Imports WJAPP.Modules.Common
Imports System.IO
Imports System.Web


Namespace WJAPP.API
Public Class Campaigns : Inherits APIBase
    ''' <summary>
    ''' Stores the routing path after the base constructor has set up shared request state.
    ''' </summary>
    Sub New(ByVal path As String)
        MyBase.New()
        Me.path = path
    End Sub

    ''' <summary>
    ''' campaignKey wins over campaignID when both are present; with neither query key, nothing is
    ''' added to data and the response carries no campaign.
    ''' </summary>
    Public Overrides Sub getHandler()

        Dim response As New ASObject
        Dim mgr As New WJAPP.Modules.Campaigns.Production
        Dim campaignKey As Long = 0
        Dim rro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim resultData As New ASObject

        Try
            If request.QueryString.HasKeys Then

                If OverrideBlank(request.QueryString("campaignKey")).Length > 0 Then


                    ' The key arrives encrypted and is decrypted to the numeric key before the
                    ' lookup.
                    campaignKey = Decrypt(request.QueryString("campaignKey"))

                    rro.clearParams()
                    rro.addParam("campaignKey", campaignKey)
                    response = mgr.getCampaignProjects(rro)

                    ' A denied lookup clears any partial result and returns a -905 error before
                    ' data is touched, so no campaign fields leak out.
                    If mgr.accessDenied Then
                        response.Clear()
                        response.Add("error", responseErrors("-905", "campaign"))
                        appendError(response)
                        Exit Sub
                    End If

                    ' The campaign comes back as a list and only its first row is returned; if the
                    ' list is empty, an empty ASObject is serialized instead.
                    Dim tmp2 As New ASObject
                    If response("data")("campaign").count > 0 Then
                        tmp2 = response("data")("campaign")(0)
                    End If

                    data.Add("campaign", getArrayListFromASObject(tmp2))
                    data.Add("segments", getArrayListFromDataTable(response("data")("segments")))
                    data.Add("projects", getArrayListFromDataTable(response("data")("projects")))
                    data.Add("templates", getArrayListFromDataTable(response("data")("templates")))

                ElseIf request.QueryString("campaignID") IsNot Nothing Then
                    If request.QueryString("campaignID").Length > 0 Then

                        ' The ID branch passes the caller's text unchanged; unlike campaignKey, it
                        ' is not decrypted.
                        rro.clearParams()
                        rro.addParam("campaignID", request.QueryString("campaignID"))
                        response = mgr.getCampaignProjectsByCampaignID(rro)

                        If mgr.accessDenied Then
                            response.Clear()
                            response.Add("error", responseErrors("-905", "deliverable"))
                            appendError(response)
                            Exit Sub
                        End If


                        data.Add("campaign", getArrayListFromASObject(response("data")("campaign")))
                        data.Add("segments", getArrayListFromDataTable(response("data")("segments")))
                        data.Add("projects", getArrayListFromDataTable(response("data")("projects")))
                        data.Add("templates", getArrayListFromDataTable(response("data")("templates")))


                    End If

                End If
            End If


        Catch ex As Exception
            ' Any exception, including a missing key in the manager's result, is turned into a
            ' single error message instead of a failed request.
            appendError("Unknown error: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' POST and PUT share one code path, so both accept the same batch body.
    ''' </summary>
    Public Overrides Sub postHandler()

        putHandler()

    End Sub

    ''' <summary>
    ''' Validates the batch size, then processes each row on its own, so one bad row does not stop
    ''' the others.
    ''' </summary>
    Public Overrides Sub putHandler()

        Dim con As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Campaign, companyKey, userKey)
        Dim campaignData As New ASObject
        Dim response As New ASObject
        Dim item As New ASObject
        Dim arrCount As Integer

        'items in data are sent as params, which include query strings from the url
        Dim mgr As New WJAPP.Modules.Projects.Setup
        Dim rro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim metaData As ASObject
        Dim requestKey As Long
        Dim projData As ASObject

        ' Accepts 1 to 100 rows: 101 rows are rejected whole with -900 and 429, and an empty array
        ' with -901 and 400, both before any row is processed.
        If parms("array").Length > 100 Then
            CType(item, Hashtable).Clear()
            CType(item, Hashtable).Add("error", responseErrors("-900", "campaign"))
            appendError(item)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            Exit Sub

        ElseIf parms("array").Length = 0 Then
            CType(item, Hashtable).Clear()
            CType(item, Hashtable).Add("error", responseErrors("-901", "campaign"))
            appendError(item)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        ' Fresh objects for each row keep values from the last row out of the next one; the EDI
        ' object and rro are reused across rows.
        For Each row As Object In parms("array")
            item = New ASObject
            response = New ASObject
            campaignData = New ASObject
            arrCount = 0
            requestKey = 0

            If OverrideBlank(row("itemKey")).Length > 0 Then
                addField(campaignData, row, "ItemKey", "itemKey", True)
            End If

            ' Request enrichment runs only when the row has both a requestID and a clientID.
            If OverrideBlank(row("requestID"), "") <> "" Then
                If OverrideBlank(row("clientID"), "") <> "" Then

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@RequestID", row("requestID"))
                    ' The request is read by ID within the caller's company; when no row matches,
                    ' metaData is empty and enrichment is skipped.
                    metaData = getASObjectFromDataRow(db.ExecuteDataRow("sptRequestGetByID"))

                    If metaData.Count > 0 Then
                        requestKey = OverrideNull(metaData("RequestKey"), 0L)
                        ' Only blank row values are filled, so values the caller sent always win;
                        ' the row itself is changed, so the success echo shows the filled-in
                        ' values.
                        If OverrideBlank(row("projectName"), "") = "" Then row("projectName") = metaData("Subject")
                        If OverrideBlank(row("clientProjectNumber"), "") = "" Then row("clientProjectNumber") = metaData("ClientProjectNumber")
                        If OverrideBlank(row("description"), "") = "" Then row("description") = metaData("ProjectDescription")
                        If OverrideBlank(row("completeDate"), "") = "" Then row("completeDate") = metaData("DueDate")
                    End If

                    ' Copies request custom field values onto the campaign's custom fields; it
                    ' needs a resolved request key and an existing CF entry.
                    If requestKey > 0 And campaignData("CF") IsNot Nothing Then

                        rro.clearParams()
                        rro.addParam("RequestKey", requestKey)
                        projData = mgr.getRequestCFInfo(rro)

                        campaignData("CF_Request") = projData("data")("projectRequest")("CF")

                        If campaignData("CF_Request") IsNot Nothing Then
                            Dim tmpFOR As Integer
                            Dim fdk As Short

                            If (campaignData("CF_Request")("fields").Length > 0) And (campaignData("CF").Count > 0) Then

                                ' For each request field with MapTo above 0 and a value, the value
                                ' is written to values under "f" plus the key and to every
                                ' campaign field whose FieldDefKey matches; for example, MapTo 12
                                ' with value X sets values("f12") to X.
                                For tmpFOR = 0 To CInt(campaignData("CF_Request")("fields").Length - 1)

                                    fdk = campaignData("CF_Request")("fields")(tmpFOR)("MapTo")
                                    Dim fn As String = "f" & fdk.ToString

                                    If fdk > 0 And campaignData("CF_Request")("fields")(tmpFOR)("FieldValue") IsNot Nothing Then

                                        ' MapToID = FieldDefKey
                                        If campaignData("CF")("values") IsNot Nothing Then campaignData("CF")("values")(fn) = campaignData("CF_Request")("fields")(tmpFOR)("FieldValue")

                                        For tmpFOR2 As Integer = 0 To CInt(campaignData("CF")("fields").Length - 1)
                                            If campaignData("CF")("fields")(tmpFOR2)("FieldDefKey") = fdk Then
                                                campaignData("CF")("fields")(tmpFOR2)("FieldValue") = campaignData("CF_Request")("fields")(tmpFOR)("FieldValue")
                                            End If
                                        Next

                                    End If
                                Next

                            End If

                        End If
                    End If

                End If
            End If

            ' Mapping runs after enrichment so filled-in row values reach the import data.
            addCampaignFields(campaignData, row)

            con.parentChildMode = True
            ' The mode flag is set on every pass before ProcessData gets the mapped campaign for
            ' this row.
            response = con.ProcessData(campaignData, True)

            ' The saved campaign key is encrypted before it goes back to the caller.
            If response.ContainsKey("CampaignKey") Then item.Add("campaignKey", Encrypt(response("CampaignKey")))

            If response.ContainsKey("errors") Then
                ' The row's gridKey is copied to the shared gridKey before the error is built, so
                ' the caller can match the error to its grid row.
                If OverrideBlank(row("gridKey")).Length > 0 Then gridKey = row("gridKey")
                item.Add("error", responseErrors(response, "campaignSettings", StatusCodes.BAD_REQUEST))
                appendError(item)

            Else
                ' Success echoes the row as processed, not the stored record.
                item.Add("data", row)
                appendSuccess(item)

            End If

        Next


    End Sub

    ''' <summary>
    ''' Deletes are off unless AllowAPIDeletes converts to True; a missing or unreadable setting
    ''' falls back to False.
    ''' </summary>
    Public Overrides Sub deleteHandler()

        Dim canDelete As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)

        If canDelete = False Then
            responseInvalid()
            Exit Sub
        End If

        Dim mgr As New WJAPP.Modules.Campaigns.Dashboard
        Dim rro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim campaignData As New ASObject

        Try

            If request.QueryString.HasKeys Then
                If request.QueryString("campaignKey") IsNot Nothing Then
                    If request.QueryString("campaignKey").Length > 0 Then

                        CType(campaignData, Hashtable).Clear()
                        rro.clearParams()
                        ' The encrypted key is run through OverrideBlank, decrypted, and passed to
                        ' the dashboard delete.
                        rro.addParam("campaignKey", Decrypt(OverrideBlank(request.QueryString("campaignKey"))))
                        campaignData = mgr.delete(rro)
                        ' The delete result is returned with a fixed confirmation message added.
                        CType(campaignData, Hashtable).Add("message", "Campaign Deleted.")
                        appendSuccess(campaignData)

                    Else
                        ' No query string, a missing campaignKey and an empty one all give the
                        ' same -504 error.
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If

        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Copies API field names from the row into the import's field names, with nested segment rows
    ''' placed under details.
    ''' </summary>
    Private Sub addCampaignFields(ByVal campaignData As ASObject, ByVal item As ASObject)

        Dim detailsData As New ArrayList
        Dim itemData As New ASObject

        ' Passes the base class's import flag along with each campaign.
        campaignData("isImport") = isImport
        addField(campaignData, item, "CampaignKey", "campaignKey", True)
        addField(campaignData, item, "UserKey", "userKey")
        addField(campaignData, item, "CompanyKey", "companyKey")
        addField(campaignData, item, "CampaignID", "campaignID")
        addField(campaignData, item, "CampaignName", "campaignName")
        ' Some API names differ from their targets: clientID fills ClientKey, accountManager fills
        ' AEKey, opportunityID fills LeadKey and requestID fills RequestKey.
        addField(campaignData, item, "ClientKey", "clientID")
        addField(campaignData, item, "ClientCampaignNumber", "clientCampaignNumber")
        addField(campaignData, item, "CurrencyID", "currencyID")
        addField(campaignData, item, "Description", "description")
        addField(campaignData, item, "Objective", "objective")
        addField(campaignData, item, "StartDate", "startDate")
        addField(campaignData, item, "EndDate", "endDate")
        addField(campaignData, item, "AEKey", "accountManager")
        addField(campaignData, item, "Active", "active")
        addField(campaignData, item, "CustomFieldKey", "customFieldKey")
        addField(campaignData, item, "GetActualsBy", "getActualsBy")
        addField(campaignData, item, "LayoutKey", "layout")
        addField(campaignData, item, "MultipleSegments", "multipleSegments")
        addField(campaignData, item, "BillBy", "billBy")
        addField(campaignData, item, "OneLinePer", "oneLinePer")
        addField(campaignData, item, "ContactKey", "contact")
        addField(campaignData, item, "GLCompanyKey", "gLCompany")
        addField(campaignData, item, "ClientDivisionKey", "clientDivision")
        addField(campaignData, item, "ClientProductKey", "clientProduct")
        addField(campaignData, item, "NextProjectNum", "nextProjectNum")
        addField(campaignData, item, "LeadKey", "opportunityID")
        addField(campaignData, item, "PMKey", "projectManager")
        addField(campaignData, item, "UseCampaignBudget", "useCampaignBudget")
        addField(campaignData, item, "ExpensesNotIncluded", "expensesNotIncluded")
        addField(campaignData, item, "BillByFF", "billByFF")
        addField(campaignData, item, "CopyCampaignID", "copyCampaignID")
        addField(campaignData, item, "CopyProjects", "copyProjects")
        addField(campaignData, item, "CopyCampaignFiles", "copyCampaignFiles")
        addField(campaignData, item, "CopyEstimates", "copyEstimates")
        addField(campaignData, item, "RequestKey", "requestID")


        ' Campaign custom fields are gathered into the CF entry using the CF_Campaign_ prefix,
        ' which the request copy in putHandler reads from.
        addCustomFields("Campaign", "CF_Campaign_", campaignData, item, "CF", "CustomFieldKey", 0L)

        ' details is added only when the row has a non-null details value; otherwise campaignData
        ' has no details key at all.
        If CType(item, Hashtable).ContainsKey("details") Then
            If Not IsNothing(CType(item, Hashtable)("details")) Then
                For Each detailRow As ASObject In CType(item, Hashtable)("details")
                    ' Each segment takes the parent row's importMap, when one is present, before
                    ' its own fields are mapped.
                    If CType(item, Hashtable).ContainsKey("importMap") Then detailRow("importMap") = CType(item, Hashtable)("importMap")
                    itemData = New ASObject
                    addField(itemData, detailRow, "CampaignSegmentKey", "campaignSegmentKey", True)
                    addField(itemData, detailRow, "SegmentName", "segmentName")
                    addField(itemData, detailRow, "SegmentDescription", "segmentDescription")
                    addField(itemData, detailRow, "SegmentPlanStartDate", "segmentPlanStartDate")
                    addField(itemData, detailRow, "SegmentPlanEndDate", "segmentPlanEndDate")
                    addField(itemData, detailRow, "Action", "action")
                    addField(itemData, detailRow, "ChildGridKey", "childGridKey")

                    detailsData.Add(itemData)
                Next
                ' Segments are stored as an array in input order, one mapped entry per detail row.
                CType(campaignData, Hashtable).Add("details", detailsData.ToArray)
            End If
        End If

    End Sub


End Class
End Namespace
