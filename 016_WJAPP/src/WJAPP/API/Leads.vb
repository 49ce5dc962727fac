' Serves the REST endpoints for leads: each verb handler reads the request (the parsed body array
' in parms, or the path and query string), calls the CM Leads module or the EDI lead importer, and
' writes results through appendError, appendSuccess and the data collection. Keys leave the API
' encrypted, so delete and get decrypt the keys they receive, and generateLeadResponse encrypts
' the keys it sends out. Writes go through addLeadFields, which renames camelCase API fields to
' the column names ProcessData receives. Reads go through generateLeadResponse, which renames the
' other way and flattens custom fields. The batch verbs accept 1 to 100 records and append one
' outcome per record.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework

Namespace WJAPP.API
    ''' <summary>
    ''' The constructor stores path and getHandler parses it; companyKey, userKey, parms, request,
    ''' data, context, gridKey and isImport are not declared in this class.
    ''' </summary>
    Public Class Leads
        Inherits APIBase

        ' The record readers below call OverrideBlank/OverrideNull through the name Utilities.
        Private ReadOnly Utilities As GALTEVIO.Framework.Utilities = u

#Region " Constructors "
        ''' <summary>
        ''' getHandler splits this path on "/" and dispatches on its last segment, so it must be set
        ''' before any handler runs.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub
#End Region

#Region " Rest Methods "
        ''' <summary>
        ''' Expects parms("array") to hold records that each carry an encrypted leadKey. Each key is
        ''' decrypted into UserLeadKey and deleted on its own, so a denial on one record appends an
        ''' error for that record and the loop goes on to the rest.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            'Deletes Leads
            Dim lead As Modules.CM.Leads = New Modules.CM.Leads
            Dim ro As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            Dim resp As ASObject = New ASObject
            Dim resp2 As ASObject
            'Verify RateLimit
            If parms.Item("array").Length > 100 Then
                ' Batch limit: 101 records gets error -900 with 429, while exactly 100 goes ahead.
                ' The handler exits before the loop, so a rejected batch deletes nothing.
                resp.Clear()
                resp.Add("error", responseErrors(-900, "lead"))
                appendError(resp)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms.Item("array").Length = 0 Then      'Verify Leads were passed in post body
                ' An empty array gets -901 with 400 rather than a success with no entries.
                resp.Clear()
                resp.Add("error", responseErrors(-901, "lead"))
                appendError(resp)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            'Loop through Leads and Delete them
            For Each rec In parms.Item("array")
                Dim fields As ASObject = New ASObject
                fields("UserLeadKey") = Decrypt(Utilities.OverrideBlank(rec("leadKey")))
                resp.Clear()

                ' ro is shared across iterations, so its params are cleared before each record's
                ' fields are added.
                ro.clearParams()
                ro.addParam("lead", fields)
                resp2 = lead.delete(ro)
                ' Denial is signalled through accessDenied in the module reply, which is read with
                ' False passed as the default.
                If Utilities.OverrideBlank(resp2.Item("accessDenied"), False) Then
                    resp.Add("error", responseErrors(-905, "lead"))
                    appendError(resp)
                Else
                    resp.Add("message", "Lead Deleted.")
                    appendSuccess(resp)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Dispatches on the last path segment, ignoring case: "search" filters by query
        ''' parameters, "recent" lists recent leads, and any other segment loads one lead by the
        ''' userLeadKey query parameter. For example, path "v1/Leads/Search" ends in "Search", which
        ''' lowercases to "search". Results go into data under "lead", and each error branch appends
        ''' its error and ends the handler.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim pathArray As Array = Utilities.OverrideBlank(path).Split("/")
            Dim userLeadKey As Int64 = 0

            Dim lead As Modules.CM.Leads = New Modules.CM.Leads(True)
            Dim ro As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            Dim resp As ASObject = New ASObject

            ' Set before any branch calls the module.
            lead.userKey = userKey
            Select Case pathArray(pathArray.Length - 1).ToLower()
                Case Is = "search"
                    ' This is a substring test on the raw query text, so search runs if any of the
                    ' three words appears anywhere in it. For example, "?name=acme" qualifies,
                    ' while "?getFavorites=1" alone gets -909.
                    If request.Url.Query.Contains("name") _
                        Or request.Url.Query.Contains("companyKey") _
                        Or request.Url.Query.Contains("dateUpdated") Then

                        Dim criteriaOptions As ASObject = New ASObject
                        ' companyKey arrives encrypted, like the other keys the API hands out, so
                        ' it is decrypted before it is used as a criterion.
                        criteriaOptions.Add("companyKey", Decrypt(Utilities.OverrideBlank(request.QueryString("companyKey"))))
                        criteriaOptions.Add("searchText", Utilities.OverrideBlank(request.QueryString("name")))
                        ' The favorites and recents flags are read with 0 and an empty string
                        ' passed to OverrideBlank, so a request without them still sends a value
                        ' for each criterion.
                        criteriaOptions.Add("getFavorites", Utilities.OverrideBlank(request.QueryString("getFavorites"), 0, ""))
                        criteriaOptions.Add("getRecents", Utilities.OverrideBlank(request.QueryString("getRecents"), 0, ""))
                        criteriaOptions.Add("dateUpdated", Utilities.OverrideBlank(request.QueryString("dateUpdated")))

                        ro.clearParams()
                        ro.addParam("criteriaOptions", criteriaOptions)
                        Dim respNew = lead.getList(ro)
                        ' Search results come from the searchResults table, while the recent
                        ' branch reads the recents table of the same reply.
                        Dim dt As DataTable = respNew.item("data").Item("searchResults")
                        Dim list = New ArrayList

                        If Utilities.OverrideBlank(respNew.item("accessDenied"), False) Then
                            resp.Clear()
                            resp.Add("error", responseErrors(-905, "lead"))
                            appendError(resp)
                            Exit Sub
                        Else
                            ' When the table is missing, an empty list is still written under
                            ' "lead".
                            If dt IsNot Nothing Then
                                For Each dr In dt.Rows
                                    list.Add(generateLeadResponse(Utilities.getASObjectFromDataRow(dr)))
                                Next
                            End If
                            data.Add("lead", list)
                        End If
                    Else
                        resp.Clear()
                        resp.Add("error", responseErrors(-909, "lead"))
                        appendError(resp)
                        Exit Sub
                    End If
                Case Is = "recent"
                    ' Fixed criteria: no company, text or date filter, with only the recents flag
                    ' set to 1.
                    Dim criteriaOptions As ASObject = New ASObject
                    criteriaOptions.Add("companyKey", String.Empty)
                    criteriaOptions.Add("searchText", String.Empty)
                    criteriaOptions.Add("getFavorites", 0)
                    criteriaOptions.Add("getRecents", 1)
                    criteriaOptions.Add("dateUpdated", String.Empty)

                    ro.clearParams()
                    ro.addParam("criteriaOptions", criteriaOptions)
                    Dim respNew = lead.getList(ro)
                    Dim dt As DataTable = respNew.item("data").Item("recents")
                    Dim list = New ArrayList

                    If Utilities.OverrideBlank(respNew.item("accessDenied"), False) Then
                        resp.Clear()
                        resp.Add("error", responseErrors(-905, "lead"))
                        appendError(resp)
                        Exit Sub
                    Else
                        If dt IsNot Nothing Then
                            For Each dr In dt.Rows
                                list.Add(generateLeadResponse(Utilities.getASObjectFromDataRow(dr)))
                            Next
                        End If
                        data.Add("lead", list)
                        ' Set only on this branch, after a successful listing; nothing in this
                        ' class clears it.
                        isRecentHook = True
                    End If
                Case Else
                    ' Decrypting a malformed userLeadKey can throw, and the catch below maps those
                    ' failures to -908.
                    Try
                        'Verify Query value was valid
                        If request.QueryString.HasKeys Then
                            ' When userLeadKey is absent, neither inner branch runs and no "lead"
                            ' entry is written.
                            If request.QueryString("userLeadKey") IsNot Nothing Then

                                'Verify leadKey has a value
                                If request.QueryString("userLeadKey").Length > 0 Then
                                    userLeadKey = Decrypt(request.QueryString("userLeadKey"))

                                    ro.clearParams()
                                    ro.addParam("userLeadKey", userLeadKey)
                                    Dim respNew = lead.loadLead(ro)

                                    If respNew.item("accessDenied") Then
                                        resp.Clear()
                                        resp.Add("error", responseErrors(-905, "lead"))
                                        appendError(resp)
                                        Exit Sub
                                    Else
                                        ' loadLead returns the lead as an ASObject plus a separate
                                        ' addressList table. The addresses are merged into the
                                        ' lead object so that generateLeadResponse can include
                                        ' them.
                                        Dim leadData As ASObject = respNew.item("data").Item("lead")
                                        Dim adata As ASObject = New ASObject
                                        Dim arr As ArrayList = New ArrayList
                                        For Each dr As DataRow In respNew.item("data").Item("addressList").Rows
                                            ' Each address is wrapped as an object with a single
                                            ' "address" member, and AddressKey is encrypted like
                                            ' the other keys.
                                            Dim t As ASObject = New ASObject
                                            Dim a As ASObject = New ASObject
                                            a.Add("addressKey", Encrypt(dr("AddressKey")))
                                            a.Add("addressName", Utilities.OverrideBlank(dr("AddressName")))
                                            a.Add("address1", Utilities.OverrideBlank(dr("Address1")))
                                            a.Add("address2", Utilities.OverrideBlank(dr("Address2")))
                                            a.Add("address3", Utilities.OverrideBlank(dr("Address3")))
                                            a.Add("city", Utilities.OverrideBlank(dr("City")))
                                            a.Add("state", Utilities.OverrideBlank(dr("State")))
                                            a.Add("postalCode", Utilities.OverrideBlank(dr("PostalCode")))
                                            a.Add("country", Utilities.OverrideBlank(dr("Country")))
                                            t.Add("address", a)
                                            arr.Add(t)
                                        Next
                                        leadData.Add("addresses", arr)
                                        ' isZap=1 wraps the single lead in a one-item list,
                                        ' matching the list shape of search and recent; otherwise
                                        ' "lead" holds a bare object.
                                        If Utilities.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                                            Dim list = New ArrayList
                                            list.Add(generateLeadResponse(leadData))
                                            data.Add("lead", list)
                                        Else
                                            'Add Lead data to response
                                            data.Add("lead", generateLeadResponse(leadData))
                                        End If
                                    End If
                                Else
                                    ' -906: userLeadKey is present but empty.
                                    resp.Clear()
                                    resp.Add("error", responseErrors(-906, "lead"))
                                    appendError(resp)
                                    Exit Sub
                                End If
                            End If
                        Else
                            ' -907: the query string has no keys at all.
                            resp.Clear()
                            resp.Add("error", responseErrors(-907, "lead"))
                            appendError(resp)
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ' Decrypt failures are recognised by their message text, so these two
                        ' strings must match the exception messages exactly. For example, a key
                        ' containing a character that is not valid Base-64 yields -908.
                        If ex.Message.Contains("Length of the data to decrypt is invalid.") Or ex.Message.Contains("Invalid character in a Base-64 string") Then
                            resp.Clear()
                            resp.Add("error", responseErrors(-908, "lead"))
                            appendError(resp)
                            Exit Sub
                        Else
                            ' Any other exception is appended as a plain string error carrying its
                            ' message.
                            appendError("Unknown error: " & ex.Message)
                        End If
                    Finally
                    End Try
            End Select
        End Sub

        ''' <summary>
        ''' Builds the outgoing lead from a record keyed by column names, renaming each value to a
        ''' camelCase API name. UserLeadKey, CompanyKey, AddedByKey and UpdatedByKey are encrypted,
        ''' and the other plain values pass through OverrideBlank. Two output names don't follow
        ''' their column: ProjectTypeName becomes oppProjectTypeName and LeadOwnerName becomes
        ''' ownerName.
        ''' </summary>
        Private Function generateLeadResponse(dataLead As ASObject) As ASObject
            Dim resp As ASObject = New ASObject
            resp.Add("userLeadKey", Encrypt(dataLead("UserLeadKey")))
            resp.Add("companyKey", Encrypt(dataLead("CompanyKey")))
            resp.Add("firstName", Utilities.OverrideBlank(dataLead("FirstName")))
            resp.Add("middleName", Utilities.OverrideBlank(dataLead("MiddleName")))
            resp.Add("lastName", Utilities.OverrideBlank(dataLead("LastName")))
            resp.Add("salutation", Utilities.OverrideBlank(dataLead("Salutation")))
            resp.Add("phone1", Utilities.OverrideBlank(dataLead("Phone1")))
            resp.Add("phone2", Utilities.OverrideBlank(dataLead("Phone2")))
            resp.Add("cell", Utilities.OverrideBlank(dataLead("Cell")))
            resp.Add("fax", Utilities.OverrideBlank(dataLead("Fax")))
            resp.Add("pager", Utilities.OverrideBlank(dataLead("Pager")))
            resp.Add("title", Utilities.OverrideBlank(dataLead("Title")))
            resp.Add("email", Utilities.OverrideBlank(dataLead("Email")))
            resp.Add("companyName", Utilities.OverrideBlank(dataLead("CompanyName")))
            resp.Add("companyPhone", Utilities.OverrideBlank(dataLead("CompanyPhone")))
            resp.Add("companyFax", Utilities.OverrideBlank(dataLead("CompanyFax")))
            resp.Add("companyWebsite", Utilities.OverrideBlank(dataLead("CompanyWebsite")))
            resp.Add("companySourceKey", Utilities.OverrideBlank(dataLead("CompanySourceKey")))
            resp.Add("companyTypeKey", Utilities.OverrideBlank(dataLead("CompanyTypeKey")))
            resp.Add("oppSubject", Utilities.OverrideBlank(dataLead("OppSubject")))
            resp.Add("oppAmount", Utilities.OverrideBlank(dataLead("OppAmount")))
            resp.Add("oppProjectTypeKey", Utilities.OverrideBlank(dataLead("OppProjectTypeKey")))
            resp.Add("oppProjectTypeName", Utilities.OverrideBlank(dataLead("ProjectTypeName")))
            resp.Add("oppDescription", Utilities.OverrideBlank(dataLead("OppDescription")))
            resp.Add("contactMethod", Utilities.OverrideBlank(dataLead("ContactMethod")))
            resp.Add("doNotCall", Utilities.OverrideBlank(dataLead("DoNotCall")))
            resp.Add("doNotEmail", Utilities.OverrideBlank(dataLead("DoNotEmail")))
            resp.Add("doNotMail", Utilities.OverrideBlank(dataLead("DoNotMail")))
            resp.Add("doNotFax", Utilities.OverrideBlank(dataLead("DoNotFax")))
            resp.Add("active", Utilities.OverrideBlank(dataLead("Active")))
            resp.Add("folderName", Utilities.OverrideBlank(dataLead("FolderName")))
            resp.Add("userCustomFieldKey", Utilities.OverrideBlank(dataLead("UserCustomFieldKey")))
            resp.Add("companyCustomFieldKey", Utilities.OverrideBlank(dataLead("CompanyCustomFieldKey")))
            resp.Add("userKey", Utilities.OverrideBlank(dataLead("UserKey")))
            resp.Add("timeZoneIndex", Utilities.OverrideBlank(dataLead("TimeZoneIndex")))
            resp.Add("ownerKey", Utilities.OverrideBlank(dataLead("OwnerKey")))
            resp.Add("ownerName", Utilities.OverrideBlank(dataLead("LeadOwnerName")))
            resp.Add("cMFolderKey", Utilities.OverrideBlank(dataLead("CMFolderKey")))
            resp.Add("department", Utilities.OverrideBlank(dataLead("Department")))
            resp.Add("userRole", Utilities.OverrideBlank(dataLead("UserRole")))
            resp.Add("assistant", Utilities.OverrideBlank(dataLead("Assistant")))
            resp.Add("assistantPhone", Utilities.OverrideBlank(dataLead("AssistantPhone")))
            resp.Add("assistantEmail", Utilities.OverrideBlank(dataLead("AssistantEmail")))
            resp.Add("birthday", Utilities.OverrideBlank(dataLead("Birthday")))
            resp.Add("spouseName", Utilities.OverrideBlank(dataLead("SpouseName")))
            resp.Add("children", Utilities.OverrideBlank(dataLead("Children")))
            resp.Add("anniversary", Utilities.OverrideBlank(dataLead("Anniversary")))
            resp.Add("hobbies", Utilities.OverrideBlank(dataLead("Hobbies")))
            resp.Add("comments", Utilities.OverrideBlank(dataLead("Comments")))
            resp.Add("gLCompanyKey", Utilities.OverrideBlank(dataLead("GLCompanyKey")))
            resp.Add("dateAdded", Utilities.OverrideBlank(dataLead("DateAdded")))
            resp.Add("dateUpdated", Utilities.OverrideBlank(dataLead("DateUpdated")))
            resp.Add("addedByKey", Encrypt(dataLead("AddedByKey")))
            resp.Add("updatedByKey", Encrypt(dataLead("UpdatedByKey")))
            ' Records without a non-blank addresses entry get no addresses member; in this class,
            ' only the single-lead path attaches one before calling here.
            If Utilities.OverrideBlank(dataLead("addresses")).Length > 0 Then resp.Add("addresses", dataLead("addresses"))
            ' The three custom field groups are copied as they are, then also flattened into
            ' individual members below.
            resp.Add("cf_Company", dataLead("CF_Company"))
            resp.Add("cf_Contact", dataLead("CF_Contact"))
            resp.Add("cf_Opportunity", dataLead("CF_Opportunity"))

            ' Each group holds a fields list and a values object keyed by "f" plus FieldDefKey.
            ' For example, FieldName "Region" with FieldDefKey 12 gives member
            ' "cf_general_Region", holding values("f12") passed through OverrideNull. Company and
            ' contact share the cf_general_ prefix, so a FieldName present in both groups produces
            ' the same member name twice.
            If Utilities.OverrideBlank(dataLead("CF_Company")).Length > 0 Then
                For Each field In dataLead("CF_Company")("fields")
                    resp.Add("cf_general_" & field("FieldName"), Utilities.OverrideNull(dataLead("CF_Company")("values")("f" & field("FieldDefKey"))))
                Next
            End If
            If Utilities.OverrideBlank(dataLead("CF_Contact")).Length > 0 Then
                For Each field In dataLead("CF_Contact")("fields")
                    resp.Add("cf_general_" & field("FieldName"), Utilities.OverrideNull(dataLead("CF_Contact")("values")("f" & field("FieldDefKey"))))
                Next
            End If
            If Utilities.OverrideBlank(dataLead("CF_Opportunity")).Length > 0 Then
                For Each field In dataLead("CF_Opportunity")("fields")
                    ' Opportunity fields take the cf_lead_ prefix, in line with the CF_Lead_
                    ' prefix addLeadFields uses for incoming lead custom fields.
                    resp.Add("cf_lead_" & field("FieldName"), Utilities.OverrideNull(dataLead("CF_Opportunity")("values")("f" & field("FieldDefKey"))))
                Next
            End If
            Return resp
        End Function


        ''' <summary>
        ''' Creates leads through the EDI lead importer, making one ProcessData call per record with
        ''' False as the second argument. Each record gets its own success or error entry, and a
        ''' batch over 100 or empty stops before any record is processed.
        ''' </summary>
        Public Overrides Sub postHandler()
            'Handles Post Command  - used to create a lead
            Dim leadEdi As EDI = New EDI(EDI.ImportType.Leads, companyKey, userKey)
            Dim le As ASObject = New ASObject
            Dim le2 As ASObject = New ASObject
            Dim resp As ASObject = New ASObject

            'Verify RateLimit
            If parms.Item("array").Length > 100 Then
                resp.Clear()
                resp.Add("error", responseErrors(-900, "lead"))
                appendError(resp)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms.Item("array").Length = 0 Then      'Verify Leads were passed in post body
                resp.Clear()
                resp.Add("error", responseErrors(-901, "lead"))
                appendError(resp)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            'Loops through leads
            For Each lead In parms.Item("array")
                ' Fresh objects are made for each record so that fields mapped from one lead never
                ' carry into the next.
                resp = New ASObject
                le2 = New ASObject
                le = New ASObject

                addLeadFields(le, lead)

                le2 = leadEdi.ProcessData(le, False)

                ' The encrypted leadKey reaches the client only on success; on error, a separate
                ' object r is appended instead of resp.
                If le2.ContainsKey("leadKey") Then resp.Add("leadKey", Encrypt(le2("leadKey")))

                If le2.ContainsKey("errors") Then
                    Dim r As ASObject = New ASObject
                    ' gridKey is assigned before the error is built. When the record's gridKey is
                    ' blank, the field keeps whatever value it already held.
                    If Utilities.OverrideBlank(lead("gridKey")).Length > 0 Then gridKey = lead("gridKey")
                    ' This responseErrors overload takes the whole ProcessData reply plus a status
                    ' code, rather than a numeric error code.
                    r.Add("error", responseErrors(le2, "lead", StatusCodes.BAD_REQUEST))
                    appendError(r)
                Else
                    ' A success echoes the submitted record as it was received, not the stored
                    ' values.
                    resp.Add("data", lead)
                    appendSuccess(resp)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Follows the same per-record flow and batch limits as postHandler; the only difference is
        ''' the True passed to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            'Handles Put Command - used to update or create a lead
            Dim leadEdi As EDI = New EDI(EDI.ImportType.Leads, companyKey, userKey)
            Dim le As ASObject = New ASObject
            Dim le2 As ASObject = New ASObject
            Dim resp As ASObject = New ASObject

            'Verify RateLimit
            If parms.Item("array").Length > 100 Then
                resp.Clear()
                resp.Add("error", responseErrors(-900, "lead"))
                appendError(resp)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms.Item("array").Length = 0 Then      'Verify Leads were passed in post body
                resp.Clear()
                resp.Add("error", responseErrors(-901, "lead"))
                appendError(resp)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            'Loops through leads
            For Each lead In parms.Item("array")
                resp = New ASObject
                le2 = New ASObject
                le = New ASObject

                addLeadFields(le, lead)

                le2 = leadEdi.ProcessData(le, True)

                If le2.ContainsKey("leadKey") Then resp.Add("leadKey", Encrypt(le2("leadKey")))

                If le2.ContainsKey("errors") Then
                    Dim r As ASObject = New ASObject
                    If Utilities.OverrideBlank(lead("gridKey")).Length > 0 Then gridKey = lead("gridKey")
                    r.Add("error", responseErrors(le2, "lead", StatusCodes.BAD_REQUEST))
                    appendError(r)
                Else
                    resp.Add("data", lead)
                    appendSuccess(resp)
                End If
            Next
        End Sub
#End Region

#Region " Helper Methods "

        ''' <summary>
        ''' Copies request fields into the EDI record, taking each value from the API name (last
        ''' argument) and storing it under the import column name. Some input names differ from what
        ''' generateLeadResponse sends back: opportunitySubject, opportunityAmount,
        ''' opportunityProjectTypeKey and opportunityDescription come in but go out as oppSubject
        ''' and the like, and glCompanyKey comes in but goes out as gLCompanyKey.
        ''' </summary>
        Private Sub addLeadFields(dest As ASObject, src As ASObject)
            ' isImport is copied onto every record, so ProcessData receives it each time.
            dest("isImport") = isImport
            ' leadKey is mapped only when it is not blank, and it is the only field passed with
            ' True; a record without one has no UserLeadKey entry.
            If Utilities.OverrideBlank(src("leadKey")).Length > 0 Then addField(dest, src, "UserLeadKey", "leadKey", True)
            addField(dest, src, "FirstName", "firstName")
            addField(dest, src, "MiddleName", "middleName")
            addField(dest, src, "LastName", "lastName")
            addField(dest, src, "Salutation", "salutation")
            addField(dest, src, "Phone1", "phone1")
            addField(dest, src, "Phone2", "phone2")
            addField(dest, src, "Cell", "cell")
            addField(dest, src, "Fax", "fax")
            addField(dest, src, "Pager", "pager")
            addField(dest, src, "Title", "title")
            addField(dest, src, "Email", "email")
            addField(dest, src, "CompanyName", "companyName")
            addField(dest, src, "CompanyPhone", "companyPhone")
            addField(dest, src, "CompanyFax", "companyFax")
            addField(dest, src, "CompanyWebsite", "companyWebsite")
            addField(dest, src, "CompanySourceKey", "companySourceKey")
            addField(dest, src, "CompanyTypeKey", "companyTypeKey")
            addField(dest, src, "OppSubject", "opportunitySubject")
            addField(dest, src, "OppAmount", "opportunityAmount")
            addField(dest, src, "OppProjectTypeKey", "opportunityProjectTypeKey")
            addField(dest, src, "OppDescription", "opportunityDescription")
            addField(dest, src, "ContactMethod", "contactMethod")
            addField(dest, src, "DoNotMail", "doNotMail")
            addField(dest, src, "DoNotFax", "doNotFax")
            addField(dest, src, "DoNotCall", "doNotCall")
            addField(dest, src, "DoNotEmail", "doNotEmail")
            addField(dest, src, "Active", "active")
            addField(dest, src, "TimeZoneIndex", "timeZoneIndex")
            addField(dest, src, "OwnerKey", "ownerKey")
            addField(dest, src, "CMFolderKey", "cMFolderKey")
            addField(dest, src, "Department", "department")
            addField(dest, src, "UserRole", "userRole")
            addField(dest, src, "Assistant", "assistant")
            addField(dest, src, "AssistantPhone", "assistantPhone")
            addField(dest, src, "AssistantEmail", "assistantEmail")
            addField(dest, src, "Birthday", "birthday")
            addField(dest, src, "SpouseName", "spouseName")
            addField(dest, src, "Children", "children")
            addField(dest, src, "Anniversary", "anniversary")
            addField(dest, src, "Hobbies", "hobbies")
            addField(dest, src, "Comments", "comments")
            addField(dest, src, "GLCompanyKey", "glCompanyKey")
            addField(dest, src, "GLCompanies", "glCompanies")          '---- contains a list of GLCompanyKeys
            addField(dest, src, "MarketingLists", "marketingLists")
            ' Address fields use one-letter prefixes: c for Business, h for Home and o for Other.
            ' For example, cCity maps to BusinessCity and hCity maps to HomeCity.
            addField(dest, src, "BusinessAddress1", "cAddress1")
            addField(dest, src, "BusinessAddress2", "cAddress2")
            addField(dest, src, "BusinessAddress3", "cAddress3")
            addField(dest, src, "BusinessCity", "cCity")
            addField(dest, src, "BusinessState", "cState")
            addField(dest, src, "BusinessPostalCode", "cPostalCode")
            addField(dest, src, "BusinessCountry", "cCountry")
            addField(dest, src, "HomeAddress1", "hAddress1")
            addField(dest, src, "HomeAddress2", "hAddress2")
            addField(dest, src, "HomeAddress3", "hAddress3")
            addField(dest, src, "HomeCity", "hCity")
            addField(dest, src, "HomeState", "hState")
            addField(dest, src, "HomePostalCode", "hPostalCode")
            addField(dest, src, "HomeCountry", "hCountry")
            addField(dest, src, "OtherAddress1", "oAddress1")
            addField(dest, src, "OtherAddress2", "oAddress2")
            addField(dest, src, "OtherAddress3", "oAddress3")
            addField(dest, src, "OtherCity", "oCity")
            addField(dest, src, "OtherState", "oState")
            addField(dest, src, "OtherPostalCode", "oPostalCode")
            addField(dest, src, "OtherCountry", "oCountry")
            addField(dest, src, "CompanyKey", "companyKey")
            addField(dest, src, "UserCustomFieldKey", "userCustomFieldKey")
            addField(dest, src, "CompanyCustomFieldKey", "companyCustomFieldKey")
            addField(dest, src, "UserKey", "userKey")
            ' The custom field groups are read from CF1, CF2 and CF3. Company and Contact use the
            ' CF_General_ prefix, while Lead uses CF_Lead_, and the remaining arguments are the
            ' same for all three.
            addCustomFields("Company", "CF_General_", dest, src, "CF1", "CustomFieldKey", 0)
            addCustomFields("Contact", "CF_General_", dest, src, "CF2", "CustomFieldKey", 0)
            addCustomFields("Lead", "CF_Lead_", dest, src, "CF3", "CustomFieldKey", 0)
        End Sub


#End Region
    End Class
End Namespace
