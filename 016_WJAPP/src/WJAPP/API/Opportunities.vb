' Serves an opportunity API. GET returns opportunities from a dashboard list, a recent list, or a
' single lookup by encrypted key, numeric ID, or company plus name. POST and PUT import batches of
' up to 100 records through an EDI Opportunities import. DELETE removes a batch by key. Reads pass
' stored rows through generateOpportunityResponse, which sends every key out through Encrypt.
' Writes go the other way: addOpportunityFields builds each import record, first looking up or
' creating the contact and linked company. Each row reports its own result through appendSuccess
' or appendError, so one batch can return a mix, using state such as parms, request, data, errors,
' companyKey, userKey and isImport that this class does not declare.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class Opportunities
    Inherits APIBase
    ''' <summary>
    ''' The path is kept so getHandler can choose its endpoint from the last path segment.
    ''' </summary>
    Public Sub New(path As String)
        Me.path = path
    End Sub
    Public Overrides Sub deleteHandler()
        Dim obj As New WJAPP.Modules.CM.Opportunity
        Dim request As New RemoteObjectRequest(companyKey, userKey)
        Dim response As New ASObject
        Dim success As New ASObject
        Dim opportunityKey As Long
        ' Batch guard: 101 items gives error -500 and an empty array gives -501, and in either
        ' case nothing is deleted. Unlike post and put, no status code is set here.
        If parms.Item("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-500", "opportunity"))
            appendError(response)
        ElseIf parms.Item("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-501", "opportunity"))
            appendError(response)
        Else
            ' Items with no opportunityKey are skipped with no error or success entry. Each
            ' deleted item adds its own success message, so three keys produce three messages.
            For Each item In parms.Item("array")
                If u.OverrideBlank(item("opportunityKey")).Length > 0 Then
                    ' Keys arrive in the same Encrypt form that reads send out, so they are
                    ' decrypted back to the numeric LeadKey before deletion.
                    opportunityKey = Decrypt(item("opportunityKey"))
                    ' One request object is reused for every item, so its params are cleared each
                    ' time to leave only this item's LeadKey.
                    request.clearParams()
                    request.addParam("LeadKey", opportunityKey)
                    obj.delete(request)
                    success = New ASObject
                    success.Add("message", "Opportunity Deleted.")
                    appendSuccess(success)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Routes on the last path segment: "list" and "recent" fill data with an array, and any other
    ''' segment does a single-record lookup driven by the query string.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)
        ' Example: the path "api/opportunities/List" yields "list". A path ending in "/" yields an
        ' empty last segment and falls through to the single-record lookup.
        Dim x As Array = u.OverrideBlank(path).Split("/"c)
        Dim endpoint As Object = x(x.Length - 1).ToLower()
        If endpoint = "list" Then
            ' A list request with no query string adds no "opportunity" entry to data at all.
            If request.QueryString.HasKeys() Then
                Dim dashboardObj As New WJAPP.Modules.CM.Dashboard
                remoteRequest.clearParams()
                remoteRequest.addParam("type", u.OverrideBlank(request.QueryString("type"), "byNeglected"))
                remoteRequest.addParam("key", u.OverrideBlank(request.QueryString("range"), 1, ""))
                Dim detailsResponse As ASObject = dashboardObj.loadDetail(remoteRequest)
                ' When the details table is Nothing the loop is skipped, and an empty array is
                ' returned rather than an error.
                Dim detailsTable As DataTable = detailsResponse.Item("data")("details")
                Dim details As New ArrayList
                If Not detailsTable Is Nothing Then
                    For Each row In detailsTable.Rows
                        details.Add(generateOpportunityResponse(u.getASObjectFromDataRow(row)))
                    Next
                End If
                data.Add("opportunity", details)
            End If
        ElseIf endpoint = "recent" Then
            Dim opp As New WJAPP.Modules.CM.Opportunity
            remoteRequest.clearParams()
            ' The recent list is scoped only by the caller's company key, with no other filter.
            remoteRequest.addParam("@CompanyKey", companyKey)
            Dim oppResponse As ASObject = opp.getRecentOpportunities(remoteRequest)
            Dim oppTable As DataTable = oppResponse.Item("data")("opportunities")
            Dim opps As New ArrayList
            If Not oppTable Is Nothing Then
                For Each row In oppTable.Rows
                    opps.Add(generateOpportunityResponse(u.getASObjectFromDataRow(row)))
                Next
            End If
            data.Add("opportunity", opps)
        Else
            Dim opportunityKey As Long = 0
            Dim oppObj As New WJAPP.Modules.CM.Opportunity
            Try
                ' Lookup precedence is opportunityKey, then id, then company plus name. The first
                ' parameter present decides the branch, even if it is empty, and an empty value
                ' gives -504.
                If request.QueryString.HasKeys() Then
                    If Not request.QueryString("opportunityKey") Is Nothing Then
                        If (request.QueryString("opportunityKey").Length > 0) Then
                            opportunityKey = Decrypt(request.QueryString("opportunityKey"))
                            remoteRequest.clearParams()
                            remoteRequest.addParam("LeadKey", opportunityKey)
                            Dim response As ASObject = oppObj.loadOpportunity(remoteRequest)
                            Dim opp As ASObject = response.Item("data")("tLead")
                            ' With isZap equal to 1 the single record is wrapped in a one-element
                            ' array, so the response has the same shape as the list endpoints. Any
                            ' other value returns the bare object.
                            If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                                Dim opps As New ArrayList
                                opps.Add(generateOpportunityResponse(opp))
                                data.Add("opportunity", opps)
                            Else
                                data.Add("opportunity", generateOpportunityResponse(opp))
                            End If
                        Else
                            errors.Add("-504")
                        End If
                    ElseIf Not request.QueryString("id") Is Nothing Then
                        If (request.QueryString("id").Length > 0) Then
                            ' Long.Parse throws on a non-numeric id such as "12a". The Catch below
                            ' turns that into an "Unknown error" entry instead of -504.
                            Dim id As Long = Long.Parse(request.QueryString("id").ToString)
                            remoteRequest.clearParams()
                            remoteRequest.addParam("id", id)
                            Dim response As ASObject = oppObj.getOpportunityByID(remoteRequest)
                            Dim opp As ASObject = response.Item("data")("opportunity")
                            data.Add("opportunity", generateOpportunityResponse(opp))
                        Else
                            errors.Add("-504")
                        End If
                    ElseIf (Not request.QueryString("opportunityCompany") Is Nothing And Not request.QueryString("opportunityName") Is Nothing) Then
                        If (request.QueryString("opportunityCompany").Length > 0 And request.QueryString("opportunityName").Length > 0) Then
                            Dim opportunityCompany As String = request.QueryString("opportunityCompany").ToString
                            Dim opportunityName As String = request.QueryString("opportunityName").ToString
                            remoteRequest.clearParams()
                            remoteRequest.addParam("oppCompany", opportunityCompany)
                            remoteRequest.addParam("oppName", opportunityName)
                            Dim response As ASObject = oppObj.getOpportunityByClientAndName(remoteRequest)
                            Dim opp As ASObject = response.Item("data")("opportunity")
                            If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                                isRecentHook = True
                                Dim opps As New ArrayList
                                ' This branch returns the row through camelCaseASObject, not
                                ' generateOpportunityResponse. Its field names and key handling
                                ' therefore follow camelCaseASObject rather than the mapped shape
                                ' the other branches return.
                                opps.Add(camelCaseASObject(opp))
                                data.Add("opportunity", opps)
                            Else
                                data.Add("opportunity", camelCaseASObject(opp))
                            End If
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
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Maps one stored opportunity row to the API shape used by every read path except the
    ''' company-plus-name lookup.
    ''' </summary>
    Private Function generateOpportunityResponse(ByVal opp As ASObject) As ASObject
        Dim opportunity As New ASObject
        ' Every key column goes out through Encrypt, matching the Decrypt applied to keys on
        ' input. opportunityID carries LeadID unencrypted, so the same number can be sent back as
        ' ?id=.
        opportunity.Add("opportunityKey", Encrypt(opp.Item("LeadKey")))
        opportunity.Add("phone", u.OverrideBlank(opp.Item("Phone1")))
        opportunity.Add("accountManagerKey", Encrypt(opp.Item("AccountManagerKey")))
        opportunity.Add("vallelor", u.OverrideBlank(opp.Item("VALLELOR")))
        opportunity.Add("bid", u.OverrideBlank(opp.Item("Bid")))
        opportunity.Add("competitors", u.OverrideBlank(opp.Item("Competitors")))
        opportunity.Add("folderName", u.OverrideBlank(opp.Item("FolderName")))
        opportunity.Add("glCompanyKey", Encrypt(u.OverrideBlank(opp.Item("GLCompanyKey"))))
        opportunity.Add("glCompany", u.OverrideBlank(opp.Item("GLCompany")))
        opportunity.Add("multipleSegments", u.OverrideBlank(opp.Item("MultipleSegments")))
        opportunity.Add("labor", u.OverrideBlank(opp.Item("Labor")))
        opportunity.Add("leadStatusKey", u.OverrideBlank(Encrypt(opp.Item("LeadStatusKey"))))
        opportunity.Add("contactKey", u.OverrideBlank(Encrypt(opp.Item("ContactKey"))))
        opportunity.Add("leadStageKey", u.OverrideBlank(Encrypt(opp.Item("LeadStageKey"))))
        opportunity.Add("margin", u.OverrideBlank(opp.Item("Margin")))
        opportunity.Add("mediaGross", u.OverrideBlank(opp.Item("MediaGross")))
        opportunity.Add("mediaPerc", u.OverrideBlank(opp.Item("MediaPerc")))
        opportunity.Add("months", u.OverrideBlank(opp.Item("Months")))
        opportunity.Add("outcome", u.OverrideBlank(opp.Item("Outcome")))
        opportunity.Add("outcomeComment", u.OverrideBlank(opp.Item("OutcomeComment")))
        ' AccountManagerName is exposed as opportunityOwner, the same field name that post and put
        ' accept for setting the owner.
        opportunity.Add("opportunityOwner", u.OverrideBlank(opp.Item("AccountManagerName")))
        opportunity.Add("companyName", u.OverrideBlank(opp.Item("CompanyName")))
        opportunity.Add("contactName", u.OverrideBlank(opp.Item("ContactName")))
        opportunity.Add("estimateType", u.OverrideBlank(opp.Item("EstimateType")))
        opportunity.Add("subject", u.OverrideBlank(opp.Item("Subject")))
        opportunity.Add("contactCompanyKey", u.OverrideBlank(Encrypt(opp.Item("ContactCompanyKey"))))
        opportunity.Add("comments", u.OverrideBlank(opp.Item("Comments")))
        opportunity.Add("updatedByKey", u.OverrideBlank(Encrypt(opp.Item("UpdatedByKey"))))
        opportunity.Add("leadStageName", u.OverrideBlank(opp.Item("LeadStageName")))
        opportunity.Add("email", u.OverrideBlank(opp.Item("Email")))
        opportunity.Add("lastActivitySubject", u.OverrideBlank(opp.Item("LastActivitySubject")))
        opportunity.Add("probability", u.OverrideBlank(opp.Item("Probability")))
        opportunity.Add("outsideCostsGross", u.OverrideBlank(opp.Item("OutsideCostsGross")))
        opportunity.Add("outsideCostsPerc", u.OverrideBlank(opp.Item("OutsideCostsPerc")))
        opportunity.Add("projectTypeName", u.OverrideBlank(opp.Item("ProjectTypeName")))
        opportunity.Add("leadStatusName", u.OverrideBlank(opp.Item("LeadStatusName")))
        opportunity.Add("modifiedByName", u.OverrideBlank(opp.Item("ModifiedByName")))
        opportunity.Add("lastActivityKey", u.OverrideBlank(Encrypt(opp.Item("LastActivityKey"))))
        opportunity.Add("saleAmount", u.OverrideBlank(opp.Item("SaleAmount")))
        opportunity.Add("subAmount", u.OverrideBlank(opp.Item("SubAmount")))
        opportunity.Add("opportunityID", u.OverrideBlank(opp.Item("LeadID")))
        opportunity.Add("divisionName", u.OverrideBlank(opp.Item("DivisionName")))
        opportunity.Add("productName", u.OverrideBlank(opp.Item("ProductName")))
        ' Dates are added as the raw column value when they have content. Otherwise the
        ' OverrideBlank result is added. The same pattern holds for the five date lines below.
        If u.OverrideBlank(opp.Item("LastActivityDate")).Length > 0 Then opportunity.Add("lastActivityDate", opp.Item("LastActivityDate")) Else opportunity.Add("lastActivityDate", u.OverrideBlank(opp.Item("LastActivityDate")))
        If u.OverrideBlank(opp.Item("BidDate")).Length > 0 Then opportunity.Add("bidDate", opp.Item("BidDate")) Else opportunity.Add("bidDate", u.OverrideBlank(opp.Item("BidDate")))
        If u.OverrideBlank(opp.Item("DateAdded")).Length > 0 Then opportunity.Add("dateAdded", opp.Item("DateAdded")) Else opportunity.Add("dateAdded", u.OverrideBlank(opp.Item("DateAdded")))
        If u.OverrideBlank(opp.Item("StartDate")).Length > 0 Then opportunity.Add("startDate", opp.Item("StartDate")) Else opportunity.Add("startDate", u.OverrideBlank(opp.Item("StartDate")))
        If u.OverrideBlank(opp.Item("DateUpdated")).Length > 0 Then opportunity.Add("dateUpdated", opp.Item("DateUpdated")) Else opportunity.Add("dateUpdated", u.OverrideBlank(opp.Item("DateUpdated")))
        If u.OverrideBlank(opp.Item("ActualCloseDate")).Length > 0 Then opportunity.Add("closedDate", opp.Item("ActualCloseDate")) Else opportunity.Add("closedDate", u.OverrideBlank(opp.Item("ActualCloseDate")))

        ' Get Custom Fields
        If Not opp.Item("CF") Is Nothing Then
            opportunity.Add("CF", opp.Item("CF"))
            opportunity.Add("cf", opp.Item("CF"))
        End If

        Return opportunity
    End Function
    ''' <summary>
    ''' Creates opportunities from a batch. Each item is checked, filled in and imported on its own,
    ''' so one failing item does not stop the rest.
    ''' </summary>
    Public Overrides Sub postHandler()
        Dim importObj As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Opportunities, companyKey, userKey)
        Dim response As New ASObject
        Dim opportunity As New ASObject
        Dim output As New ASObject
        ' The guards match delete's error codes, but they also set a status: more than 100 items
        ' gives TOO_MANY_REQUESTS and an empty array gives BAD_REQUEST.
        If parms.Item("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-500", "opportunity"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms.Item("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-501", "opportunity"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            For Each item In parms.Item("array")
                ' Fresh objects per item keep fields and results from one item out of the next.
                response = New ASObject
                opportunity = New ASObject
                output = New ASObject

                ' Subject is required
                If u.OverrideBlank(item("subject")).Length = 0 Then
                    response.Clear()
                    response.Add("error", responseErrors("-503", "opportunity"))
                    appendError(response)
                    setupResponse(context, StatusCodes.BAD_REQUEST)
                    Continue For
                End If

                ' CompanyKey or CompanyName or LinkedCompanyKey or LinkedCompanyName is required
                If u.OverrideBlank(item("companyKey")).Length = 0 And _
                    u.OverrideBlank(item("companyName")).Length = 0 And _
                    u.OverrideBlank(item("linkedCompanyKey")).Length = 0 And _
                    u.OverrideBlank(item("linkedCompanyName")).Length = 0 Then
                    response.Clear()
                    response.Add("error", responseErrors("-505", "opportunity"))
                    appendError(response)
                    setupResponse(context, StatusCodes.BAD_REQUEST)
                    Continue For
                End If

                ' LeadStatusKey or LeadStatusName 
                If u.OverrideBlank(item("leadStatusName")).Length = 0 And _
                    u.OverrideBlank(item("leadStatusKey")).Length = 0 Then
                    response.Clear()
                    response.Add("error", responseErrors("-506", "opportunity"))
                    appendError(response)
                    setupResponse(context, StatusCodes.BAD_REQUEST)
                    Continue For
                End If

                ' LeadStageKey or LeadStageName 
                If u.OverrideBlank(item("leadStageName")).Length = 0 And _
                    u.OverrideBlank(item("leadStageKey")).Length = 0 Then
                    response.Clear()
                    response.Add("error", responseErrors("-507", "opportunity"))
                    appendError(response)
                    setupResponse(context, StatusCodes.BAD_REQUEST)
                    Continue For
                End If

                ' If no opportunityOwner is provided, assign the default user as the owner and process the opportunity
                If u.OverrideBlank(item("opportunityOwner")).Length = 0 And _
                    u.OverrideBlank(item("accountManagerKey")).Length = 0 Then
                    ' With no owner given, the current user's first and last names are joined by a
                    ' space. This name is written into item, so it reaches AccountManagerKey
                    ' through the opportunityOwner mapping and is echoed in the success data.
                    Dim userData As DataRow = ag.GetUserRow(userKey)
                    item("opportunityOwner") = u.OverrideBlank(userData("FirstName")) & " " & u.OverrideBlank(userData("LastName"))
                End If


                ' Handle all user defined fields
                addOpportunityFields(opportunity, item)
                ' An empty record means addOpportunityFields cleared it after a contact or company
                ' import error that it has already reported.
                If opportunity.Count = 0 Then Continue For
                ' Post passes False here while put passes True, and this flag is the only
                ' difference in how the two handlers call the import.
                output = importObj.ProcessData(opportunity, False)
                ' The new key is added to response before the error check. Only the success path
                ' appends response, so failing items never expose it.
                If output.ContainsKey("leadKey") Then response.Add("opportunityKey", Encrypt(output.Item("leadKey")))

                If output.ContainsKey("errors") Then
                    Dim error_out As New ASObject
                    error_out.Add("error", responseErrors(output, "opportunity", StatusCodes.BAD_REQUEST))
                    appendError(error_out)
                Else
                    ' The echoed item includes anything addOpportunityFields wrote back into it,
                    ' such as a looked-up contactKey or linkedCompanyKey.
                    response.Add("data", item)
                    appendSuccess(response)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Upserts opportunities from a batch. It uses the same guards and per-item flow as post, but
    ''' checks only for a company.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim importObj As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Opportunities, companyKey, userKey)
        Dim response As New ASObject
        Dim opportunity As New ASObject
        Dim output As New ASObject
        If parms.Item("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-500", "opportunity"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms.Item("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-501", "opportunity"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            For Each item In parms.Item("array")
                response = New ASObject
                opportunity = New ASObject
                output = New ASObject
                ' An owner is filled in only for non-import calls whose item has no
                ' opportunityKey. Items that carry a key keep whatever owner they send.
                If Not isImport Then
                    If u.OverrideBlank(item("opportunityKey")).Length = 0 And u.OverrideBlank(item("opportunityOwner")).Length = 0 And u.OverrideBlank(item("accountManagerKey")).Length = 0 Then
                        Dim userData As DataRow = ag.GetUserRow(userKey)
                        item("opportunityOwner") = u.OverrideBlank(userData("FirstName")) & " " & u.OverrideBlank(userData("LastName"))
                    End If
                End If

                ' Put reports a missing company as -509 rather than post's -505, and it does not
                ' check subject, status or stage.
                If u.OverrideBlank(item("companyKey")).Length = 0 And u.OverrideBlank(item("companyName")).Length = 0 And u.OverrideBlank(item("linkedCompanyKey")).Length = 0 And u.OverrideBlank(item("linkedCompanyName")).Length = 0 Then
                    response.Clear()
                    response.Add("error", responseErrors("-509", "opportunity"))
                    appendError(response)
                    setupResponse(context, StatusCodes.BAD_REQUEST)
                    ' The failing item's gridKey is copied into the shared gridKey field. A later
                    ' failing item overwrites it, so after the batch it holds the last failure's
                    ' value.
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If
                    Continue For
                End If

                addOpportunityFields(opportunity, item)
                If opportunity.Count = 0 Then Continue For
                output = importObj.ProcessData(opportunity, True)
                If output.ContainsKey("leadKey") Then response.Add("opportunityKey", Encrypt(output.Item("leadKey")))
                If output.ContainsKey("errors") Then
                    Dim error_out As New ASObject
                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If
                    error_out.Add("error", responseErrors(output, "opportunity", StatusCodes.BAD_REQUEST))
                    appendError(error_out)
                Else
                    response.Add("data", item)
                    appendSuccess(response)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds the import record in dest from the request item in src, and also writes looked-up
    ''' keys back into src. Contact resolution must run before the ContactKey mappings, and
    ''' linked-company resolution before the LinkedCompanyKey mapping.
    ''' </summary>
    Private Sub addOpportunityFields(ByVal dest As ASObject, ByVal src As ASObject)
        ' Set before anything else, so dest is never empty unless an import error clears it.
        ' Callers rely on this for their Count check.
        dest.Item("isImport") = isImport
        ' Each addField call pairs a destination column with a camelCase source field. Several
        ' destination columns are fed first by a name field and then by a key field.
        addField(dest, src, "LeadKey", "opportunityKey", True)
        addField(dest, src, "Subject", "subject")
        addField(dest, src, "OpportunityID", "opportunityID")

        ' The contact is resolved only when a name is given without a key. A supplied contactKey
        ' always skips the lookup.
        If u.OverrideBlank(src.Item("contactName")).Length > 0 And u.OverrideBlank(src.Item("contactKey")).Length = 0 Then
            ' Contact is provided by name but not by key.  Get key by name (insert if necessary)
            d.RemoveParameters(False)
            d.AddParameter("CompanyKey", companyKey)
            d.AddParameter("FullName", src.Item("contactName"))
            Dim userData As DataRow = d.ExecuteDataRow("sptUserGetByFullName")
            If d.Populated Then
                ' The found key is stored in Encrypt form, so the contactKey mapping below treats
                ' it like a key the client sent.
                src.Item("contactKey") = Encrypt(userData.Item("UserKey"))
            Else
                ' Contact doesn't exist
                Dim nameSplit As Array = src.Item("contactName").split(" ")
                Dim validationFieldMap As New Hashtable
                Dim contactContent As New ASObject
                contactContent.Add("AddContact", 1)
                contactContent.Add("FirstName", nameSplit(0))
                If nameSplit.Length > 1 Then contactContent.Add("LastName", CStr(src.Item("contactName")).Substring(CStr(src.Item("contactName")).IndexOf(" ") + 1))
                contactContent.Add("validationFieldMap", validationFieldMap)

                ' Get Custom Fields
                addCustomFields("Contact", "CF_General_", contactContent, src)

                Dim returnData As New ASObject
                Dim contactImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Contacts, companyKey, userKey)
                ' After a successful import src.contactKey stays blank, so the new contact reaches
                ' the opportunity only through the contactName mapping below.
                returnData = contactImport.ProcessData(contactContent, False)
                If returnData.ContainsKey("errors") Then
                    Dim errors As New ASObject
                    errors.Add("error", returnData.Item("errors"))
                    appendError(errors)
                    ' On a contact import error this returns with dest emptied, and the calling
                    ' handler skips the row.
                    dest.Clear()
                    Exit Sub
                End If
            End If
        End If

        ' The name form is mapped before the key form for the same ContactKey column. After a
        ' successful lookup above, both are present.
        addField(dest, src, "ContactKey", "contactName", False)
        addField(dest, src, "ContactKey", "contactKey", True)
        addField(dest, src, "LinkedCompanyName", "linkedCompanyName", False)
        addField(dest, src, "LinkedCompanyName", "companyName", False)
        addField(dest, src, "AccountManagerKey", "opportunityOwner", False)
        addField(dest, src, "AccountManagerKey", "accountManagerKey", True)
        addField(dest, src, "CMFolderKey", "cMFolder", False)
        addField(dest, src, "ProjectTypeKey", "projectType", False)
        addField(dest, src, "ProjectTypeKey", "projectTypeKey", True)
        addField(dest, src, "Competitors", "competitors", False)
        addField(dest, src, "LeadOutcomeKey", "leadOutcome", False)
        addField(dest, src, "LeadOutcomeKey", "leadOutcomeKey", True)
        addField(dest, src, "CurrentStatus", "currentStatus", False)
        addField(dest, src, "OutcomeComment", "outcomeComment", False)
        addField(dest, src, "Probability", "probability", False)
        addField(dest, src, "SaleAmount", "saleAmount", False)
        addField(dest, src, "OutsideCostsGross", "outsideCostsGross", False)
        addField(dest, src, "MediaGross", "mediaGross", False)
        addField(dest, src, "OutsideCostsPerc", "outsideCostsPercentage", False)
        addField(dest, src, "MediaPerc", "mediaPercentage", False)
        addField(dest, src, "Vallelor", "vallelor", False)
        addField(dest, src, "SubAmount", "subAmount", False)
        addField(dest, src, "Margin", "margin", False)
        addField(dest, src, "Bid", "bid", False)
        addField(dest, src, "BidDate", "bidDate", False)
        addField(dest, src, "ActivityDate", "activityDate", False)
        addField(dest, src, "StartDate", "startDate", False)
        addField(dest, src, "EstCloseDate", "estCloseDate", False)
        addField(dest, src, "ActualCloseDate", "actualCloseDate", False)
        addField(dest, src, "Comments", "comments", False)
        addField(dest, src, "ActivityDate", "activityDate", False)
        addField(dest, src, "DateConverted", "dateConverted", False)
        addField(dest, src, "EstimateType", "estimateType", False)
        addField(dest, src, "Labor", "labor", False)
        addField(dest, src, "Months", "months", False)
        addField(dest, src, "TemplateProjectKey", "templateProjectKey", False)
        ' Status and stage each take a name or a key, in that order. Post requires at least one of
        ' each.
        addField(dest, src, "LeadStatusKey", "leadStatusName", False)
        addField(dest, src, "LeadStatusKey", "leadStatusKey", True)
        addField(dest, src, "LeadStageKey", "leadStageName", False)
        addField(dest, src, "LeadStageKey", "leadStageKey", True)


        ' Only linkedCompanyName triggers this lookup, not companyName. It runs after the name
        ' mappings but before the LinkedCompanyKey mapping, which needs the found key.
        If u.OverrideBlank(src.Item("linkedCompanyName")).Length > 0 And u.OverrideBlank(src.Item("linkedCompanyKey")).Length = 0 Then
            ' LinkedCompany is provided by name but not by key.  Get key by name (insert if necessary)
            d.RemoveParameters(False)
            d.AddParameter("OwnerCompanyKey", companyKey)
            d.AddParameter("CompanyName", src.Item("linkedCompanyName"))
            ' The company name is looked up within the caller's company through the
            ' OwnerCompanyKey parameter.
            Dim companyData As DataRow = d.ExecuteDataRow("sptCompanyGetbyCompanyName")
            If d.Populated Then
                src.Item("linkedCompanyKey") = Encrypt(companyData.Item("CompanyKey"))
            Else
                ' LinkedCompany doesn't exist
                Dim companyContent As New ASObject
                companyContent.Add("AddCompany", 1)
                ' The linkedCompanyName value is copied into the new company's CompanyName.
                addField(companyContent, src, "CompanyName", "linkedCompanyName", False)

                ' Get Custom Fields
                addCustomFields("Company", "CF_General_", companyContent, src)

                ' The company import gets the caller's user key in the record as well as in the
                ' EDI constructor.
                companyContent.Add("UserKey", userKey)
                Dim returnData As New ASObject
                Dim companyImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Companies, companyKey, userKey)
                returnData = companyImport.ProcessData(companyContent, False)
                If returnData.ContainsKey("errors") Then
                    Dim errors As New ASObject
                    errors.Add("error", returnData.Item("errors"))
                    appendError(errors)
                    ' Same early return as the contact case: dest is emptied and the row is
                    ' skipped.
                    dest.Clear()
                    Exit Sub
                End If
            End If
        End If

        ' This picks up a key found by the lookup. A newly created company leaves the key blank
        ' and relies on the LinkedCompanyName mapped earlier.
        addField(dest, src, "LinkedCompanyKey", "linkedCompanyKey", True)
        addField(dest, src, "TemplateProjectKey", "templateProjectKey", False)
        addField(dest, src, "MultipleSegments", "multipleSegments", False)
        addField(dest, src, "LayoutKey", "layoutKey", False)
        addField(dest, src, "ConvertEntity", "convertEntity", False)
        addField(dest, src, "ConvertEntityKey", "convertEntityKey", True)
        addField(dest, src, "GLCompanyKey", "glCompany", False)
        addField(dest, src, "GLCompanyKey", "glCompanyKey", True)
        addField(dest, src, "SpreadExpense", "spreadExpense", False)
        addField(dest, src, "ClientDivision", "clientDivision", False)
        addField(dest, src, "ClientDivisionKey", "clientDivisionKey", True)
        addField(dest, src, "ClientProduct", "clientProduct", False)
        addField(dest, src, "ClientProductKey", "clientProductKey", True)

        ' Get Custom Fields
        addCustomFields("Lead", "CF_Lead_", dest, src)
    End Sub
End Class
End Namespace
