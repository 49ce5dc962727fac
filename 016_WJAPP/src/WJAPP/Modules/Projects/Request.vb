' Server-side handlers for work requests, called with an ASObject request and answering with an
' ASObject. Each function that takes a request calls initRequest first and returns response
' unchanged when that call fails. loadRequestModule does most of the work: it loads the request
' with its approval steps, splits, request definition, earliest allowed date, linked projects and
' campaigns, spec sheets and division or product lookups, all into data. copySpecSheet hands the
' copy to the Client module's Request handler and then rebuilds the spec list through
' getSpecSheetList. requestUpdatedRTN and getActiveUserFlag take no request.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Web
Imports WJAPP.Framework

Namespace WJAPP.Modules.Projects

	Partial Public Class Request
		Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation


		''' <summary>
		''' Public class for managing Work Request functions
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

        ''' <summary>
        ''' Whatever the caller passes for validateClientLogin, the base check always gets True;
        ''' only validateTicket is passed through as given.
        ''' </summary>
        Public Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
            Return MyBase.initRequest(request, validateTicket, True)
        End Function

        ''' <summary>
        ''' Sends a "requestUpdated" notification for the current company and logged-in user, with
        ''' requestKey and isDeleted as its payload.
        ''' </summary>
        Private Sub requestUpdatedRTN(ByVal requestKey As Long, Optional ByVal isDeleted As Boolean = False)
            Dim u As GALTEVIO.Framework.Utilities = New Utilities()
            Dim rtn As New ASObject
            rtn("requestKey") = requestKey
            rtn("isDeleted") = isDeleted
            u.realTimeNotification(companyKey, loggedUserKey, "requestUpdated", rtn)
        End Sub

        ''' <summary>
        ''' Builds the full editor payload for one request. Setup data is packaged only on the first
        ''' load, and everything after that is added to data on every call.
        ''' </summary>
        Function loadRequestModule(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim requestKey As Long

            requestKey = u.OverrideBlank(parms("RequestKey"), 0, "")

            ' A denied check returns before any request data is read.
            If Not checkAccess("tRequest", requestKey, "pr_viewrequests,client_prview") Then
                Return setResponseAccessDenied()
            End If

            Dim admin As Integer = 0
            Const viewRights As String = "pr_addrequests,pr_editrequests,pr_viewrequests,pr_deleterequests,pr_editapproval,client_prview,client_pradd,client_prdelete,client_prdeleteown,client_predit,client_praddnewspec,prjeditspecs,adminCreateProject,adminUserSettings,useActivities"
            Const viewPrefs As String = "Customizations,ProjectNumStyle,RequestRejectReason,SplitBilling,SplitBillingClientVisible,RequireCampaignProjectClientMatch,RequireProducts,RequireDivisions,OneProjectAllowedPerRequest,EmployeePrimaryContact"

            ' packageSetup and the WebDAV setup run only while the caller has not marked the
            ' module as loaded, so repeat calls skip them.
            If Not loaded("loaded") Then
                packageSetup(data, "", viewRights, viewPrefs, "clientPortal|projectRequestEdit", "tDeliverableType")
                GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If
            Dim r As Rights = New GALTEVIO.Framework.Rights(userKey, companyKey, True)
            r.loadPreferences(companyKey)

            ' Administrator is sent as 1 or 0, never as a Boolean.
            If r.Admin Then
                admin = 1
            End If
            data.Add("Administrator", admin)

            ' In the returned dataset, table 0 is the request, 1 the approval steps, 2 the step
            ' users, 3 the step notify users and 5 the splits; table 4 is not read here.
            Dim ds As DataSet = getData(requestKey)
            data("request") = u.getASObjectFromDataRow(ds.Tables(0))

            ' For a parent-company request, a missing or zero ParentCompanyKey falls back to
            ' ClientKey. For example, ParentCompany = 1, ParentCompanyKey null and ClientKey 42
            ' gives ParentCompanyKey 42.
            If u.OverrideNull(data("request")("ParentCompany"), 0) = 1 Or u.OverrideNull(data("request")("ParentCompanyKey"), 0) > 0 Then
                If data("request")("ParentCompanyKey") Is Nothing Or data("request")("ParentCompanyKey") = 0 Then data("request")("ParentCompanyKey") = u.OverrideNull(data("request")("ClientKey"), 0)
            End If

            ' An empty ClientName is filled from CompanyName, or "" when that is null too.
            If data("request")("ClientName") Is Nothing Or data("request")("ClientName") = "" Then data("request")("ClientName") = u.OverrideNull(data("request")("CompanyName"), "")

            ' This flag stays False unless the request has a RequestDefKey above 0 and the access
            ' call returns a positive value; it is sent as hasRightsToUseRequestDef.
            Dim isAnyDeliverablesEstInvoiced As Boolean = False
            If Me.isClientVendorLogin Then
                data.Add("isClientVendorLogin", 1)
            Else
                data.Add("isClientVendorLogin", 0)
            End If

            If u.OverrideBlank(data("request")("RequestDefKey"), 0, "") > 0 Then
                ' this is used only when creating via admin panel because all others should have already been advised
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@RequestDefKey", u.OverrideBlank(data("request")("RequestDefKey"), 0, ""))
                d.ExecNonQuery("sptRequestDefUserAccess")

                If d.ReturnValue > 0 Then isAnyDeliverablesEstInvoiced = True
            End If

            data.Add("hasRightsToUseRequestDef", isAnyDeliverablesEstInvoiced)

            data("splits") = ds.Tables(5)

            Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager()
            data("request")("CF") = cfm.loadCF(0, data("request")("CustomFieldKey"), False, userKey)

            Dim steps As DataView = ds.Tables(1).DefaultView
            Dim stepUsers As DataView = ds.Tables(2).DefaultView
            Dim stepNotifys As DataView = ds.Tables(3).DefaultView

            Dim arr As ArrayList = New ArrayList
            Dim stepKey As Integer

            ' The two RowFilters are reassigned on each step, so each step's ApprovalUsers and
            ' NotifyUsers hold only rows with its own ApprovalStepKey.
            For Each row As DataRow In steps.Table.Rows
                stepKey = row("ApprovalStepKey")

                stepUsers.RowFilter = "ApprovalStepKey = " + stepKey.ToString
                stepNotifys.RowFilter = "ApprovalStepKey = " + stepKey.ToString

                ' A step with no TimeZoneIndex takes the caller's zone, and its DueDate is
                ' converted with the step's zone. The step users' dates below are always converted
                ' with the caller's zone.
                row("TimeZoneIndex") = u.OverrideNull(row("TimeZoneIndex"), Me.timeZoneIndex)
                If IsDate(u.OverrideNull(row("DueDate"))) Then
                    row("DueDate") = u.ToLocalTime(row("DueDate"), row("TimeZoneIndex"))
                End If

                For Each rowView As DataRowView In stepUsers
                    If u.OverrideBlank(rowView("DueDate")).Length > 0 Then
                        ' After loading, the Original and current columns hold the same local
                        ' value, so the two differ only after the client edits the current one.
                        rowView("OriginalDueDate") = u.ToLocalTime(rowView("DueDate"), Me.timeZoneIndex)
                        rowView("DueDate") = u.ToLocalTime(rowView("DueDate"), Me.timeZoneIndex)
                    End If
                    If u.OverrideBlank(rowView("NextReminder")).Length > 0 Then
                        rowView("OriginalNextReminder") = u.ToLocalTime(rowView("NextReminder"), Me.timeZoneIndex)
                        rowView("NextReminder") = u.ToLocalTime(rowView("NextReminder"), Me.timeZoneIndex)
                    End If
                Next

                Dim aso As New ASObject
                aso = getASObjectFromDataRow(row, False)
                ' ToTable copies the rows that pass the filter at this moment, before the next
                ' step changes it.
                aso.Add("ApprovalUsers", getArrayFromDataTable(stepUsers.ToTable()))
                aso.Add("NotifyUsers", getArrayFromDataTable(stepNotifys.ToTable()))

                arr.Add(aso)
            Next

            data.Add("steps", arr.ToArray())

            Dim requestDef As ASObject = New ASObject
            ' The first row returned for the request's RequestDefKey becomes requestDef. MinDays,
            ' RestrictAfterApproval and DisplayDivisionProduct checks below read from it or from
            ' the request.
            requestDef = u.getASObjectFromDataRow(GetRequestDefInfo(data("request")("RequestDefKey")).Rows(0), False)
            data("requestDef") = requestDef

            ' By default minDate is today plus MinDays calendar days. When a blockout cache exists
            ' it is recomputed as MinDays working days instead.
            If u.OverrideBlank(requestDef("MinDays"), 0, "") > 0 Then
                Dim minDate As DateTime = Today.AddDays(requestDef("MinDays"))

                Dim lm As CommonFunctions.ListManager = New CommonFunctions.ListManager
                lm.companyKey = companyKey
                lm.userKey = userKey

                Dim blockouts As CommonFunctions.BlockoutDays = lm.getBlockOutOnScheduleAll(False, True, Nothing, DateTime.MinValue, DateTime.MinValue, True, "Project/Request/loadRequestModule")

                If blockouts.cacheExists Then
                    Dim dv As DataView = blockouts.blockoutCache.DefaultView
                    dv.RowFilter = "UserKey = -1"

                    ' Company-wide blockout dates (UserKey = -1) are collected as strings, and
                    ' duplicates are skipped. They are later matched against lm.getDayFormat
                    ' output, so both must share one date format.
                    Dim blkArray As New Hashtable
                    Dim calDate As String
                    ' Inside this loop the name d refers to the row view and hides the class
                    ' member d.
                    For Each d As DataRowView In dv
                        calDate = u.OverrideNull(d("CalendarDate"))
                        If Not blkArray.Contains(calDate) Then
                            blkArray.Add(calDate, calDate)
                        End If
                    Next

                    Dim currentDay As Integer = 0
                    Dim testDate As Date = Today
                    Dim dCount As Integer = 0
                    ' Counting starts tomorrow and skips Saturdays, Sundays and blockout dates.
                    ' For example, on a Friday with MinDays 2 and no blockouts, Monday counts 1
                    ' and Tuesday counts 2, so minDate is Tuesday rather than Sunday. The
                    ' 500-iteration cap ends the loop even if fewer days were counted, leaving the
                    ' last date tested.
                    Do While currentDay < requestDef("MinDays") And dCount < 500
                        dCount = dCount + 1
                        testDate = testDate.AddDays(1)
                        If testDate.DayOfWeek <> DayOfWeek.Saturday And testDate.DayOfWeek <> DayOfWeek.Sunday Then
                            Dim dateVal As String = lm.getDayFormat(testDate)
                            If Not blkArray.Contains(dateVal) Then
                                currentDay = currentDay + 1
                            End If
                        End If
                    Loop
                    minDate = testDate
                End If

                data("minDate") = minDate
            End If

            ' Only for definitions with RestrictAfterApproval = 1 are the security entries
            ' assigned to the request definition added as "security".
            If u.OverrideBlank(requestDef("RestrictAfterApproval"), 0, "") = 1 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", "tRequestDef")
                d.AddParameter("@EntityKey", u.OverrideBlank(data("request")("RequestDefKey"), 0, ""))
                data.Add("security", d.ExecuteDataTable("sptSecurityAccessGetAssigned"))
            End If

            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            ' The project and campaign lists are keyed only by RequestKey.
            addTable(d.ExecuteDataTable("sptRequestGetProjectList"), "projects")

            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            addTable(d.ExecuteDataTable("sptRequestGetCampaignList"), "campaigns")

            d.RemoveParameters()
            d.AddParameter("@Entity", "ProjectRequest")
            d.AddParameter("@EntityKey", requestKey)
            d.AddParameter("@UserKey", userKey)
            ' Every spec sheet gets its custom fields loaded from its own FieldSetKey, with a null
            ' CustomFieldKey treated as 0.
            Dim tSpecSheets2 As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")

            Dim specs As ArrayList = New ArrayList
            For Each row As DataRow In tSpecSheets2.Rows
                Dim spec As ASObject = New ASObject
                spec = u.getASObjectFromDataRow(row, False)
                spec("CF") = cfm.loadCF(row("FieldSetKey"), u.OverrideNull(row("CustomFieldKey"), 0), False, userKey)
                specs.Add(spec)
            Next
            data("specs") = specs.ToArray()

            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", "Spec")
            d.AddParameter("@Active", 1)
            ' These are the active custom field definitions for specs, owned by the current
            ' company, sent as "specCustomFields".
            Dim tblSpecCustomFields As DataTable = d.ExecuteDataTable("spCF_tFieldDefGetListModified")
            data("specCustomFields") = u.getArrayFromDataTable(tblSpecCustomFields)

            If Not data("request") Is Nothing Then
                ' Division and product lookups are added only when the request has
                ' DisplayDivisionProduct = 1. The division list is fetched with a null division
                ' key, and products are filtered to the request's selected division, or 0 when it
                ' is blank.
                If u.OverrideNull(data("request")("DisplayDivisionProduct"), 0) = 1 Then
                    Dim clientKey As Long = u.OverrideNull(data("request")("ClientKey"), 0)
                    d.RemoveParameters()
                    d.AddParameter("@ClientKey", clientKey)
                    d.AddParameter("@ClientDivisionKey", DBNull.Value)
                    Dim clientDivision As DataTable = d.ExecuteDataTable("sptClientDivisionGetActiveList")

                    Dim divisionLUA As Array = WJAPP.Framework.LookupUtils.packageLookupList(clientDivision, "DivisionName", "ClientDivisionKey")
                    data.Add("division", divisionLUA)

                    Dim selClientDivision As Long = u.OverrideBlank(data("request")("ClientDivisionKey"), 0, "")
                    d.RemoveParameters()
                    d.AddParameter("@ClientKey", clientKey)
                    d.AddParameter("@ClientDivisionKey", selClientDivision)
                    ' The clientDivision variable is reused here to hold the product rows.
                    clientDivision = d.ExecuteDataTable("sptClientProductGetDivisonList")

                    Dim productLUA As Array = WJAPP.Framework.LookupUtils.packageLookupList(clientDivision, "ProductName", "ClientProductKey")
                    data.Add("product", productLUA)
                End If
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the dataset whose table order loadRequestModule relies on; the current userKey
        ''' is passed with the request key.
        ''' </summary>
        Private Function getData(requestKey As Long) As DataSet
            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            d.AddParameter("@UserKey", userKey)
            Return d.ExecuteDataset("sptRequestGetApproval")
        End Function


        ''' <summary>
        ''' Returns the request object itself rather than going through setResponse. checkAccess
        ''' gets no rights list here, and RequestKey is read from parms without a default.
        ''' </summary>
        Function getRequestByKey(request) As ASObject
            If Not initRequest(request) Then Return response

            Dim requestKey As Long = parms("RequestKey")

            If Not checkAccess("tRequest", requestKey) Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            Dim row As DataRow = d.ExecuteDataRow("sptRequestGet")
            Dim aso As ASObject = u.getASObjectFromDataRow(row, False)

            If Not IsNothing(row) Then
                ' CF is attached only when a row was found and its CustomFieldKey is above 0.
                If u.OverrideBlank(row("CustomFieldKey"), 0, "") > 0 Then
                    Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager()
                    aso("CF") = cfm.loadCF(row("FieldSetKey"), u.OverrideNull(row("CustomFieldKey"), 0), False, userKey)
                End If
            End If

            d.RemoveParameters()
            d.AddParameter("@Entity", "ProjectRequest")
            d.AddParameter("@EntityKey", requestKey)
            Dim tSpecSheets2 As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")

            ' Spec sheets are attached as the raw DataTable, without per-sheet custom fields and
            ' without a UserKey parameter, unlike loadRequestModule.
            aso("specSheets") = tSpecSheets2

            Return aso

        End Function


        ''' <summary>
        ''' Lists the requests of status 0 for any request definition. Access needs either
        ''' pr_viewrequests or client_prview.
        ''' </summary>
        Function getRequestList(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not hasRight("pr_viewrequests") And Not hasRight("client_prview") Then
                Return setResponseAccessDenied()
            End If

            If Not loaded("loaded") Then
                Const viewCols As String = ""
                packageSetup(data, "", viewCols, "", "connectionsProjectRequests")
            End If

            ' The client filter comes from the caller's "companyKey" parameter, while the session
            ' companyKey is sent as @CompanyKey.
            Dim clientKey As Long = u.OverrideBlank(parms("companyKey"), 0, "")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Status", 0)
            d.AddParameter("@ClientKey", clientKey)
            d.AddParameter("@RequestDefKey", 0)
            addTable(d.ExecuteDataTable("sptRequestGetList"), "projectRequests")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Copies a spec sheet through the Client module and then returns the refreshed spec list
        ''' for this request.
        ''' </summary>
        Function copySpecSheet(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim clientRequest As New WJAPP.Modules.Client.Request()

            Dim requestKey As Long = u.OverrideBlank(parms("requestKey"), 0, "")

            response = clientRequest.copySpec(request)

            ' The new key is saved before response is replaced by the list call.
            Dim specSheetKey As Object = response("specSheetKey")

            Dim r As New RemoteObjectRequest(companyKey, userKey)
            r.clearParams()
            r("parameters")("entity") = "ProjectRequest"
            r("parameters")("entityKey") = requestKey
            ' getSpecSheetList runs initRequest and its own access check again on this newly built
            ' request, for the "ProjectRequest" entity and this requestKey.
            response = getSpecSheetList(r)

            response("SpecSheetKey") = specSheetKey

            Return setResponse()
        End Function


        ''' <summary>
        ''' Only the "ProjectRequest" entity is accepted; any other entity value is denied before
        ''' the access check runs.
        ''' </summary>
        Function getSpecSheetList(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim entity As String = u.OverrideBlank(parms("entity"), "")
            Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0, "")

            If entity <> "ProjectRequest" OrElse Not checkAccess("tRequest", entityKey, "pr_viewrequests,client_prview") Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            Dim tbl As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")
            ' CreatedByDate and DateUpdated are converted to the caller's time zone before the
            ' rows are copied into spec objects.
            u.TableToLocalTime(tbl, "CreatedByDate,DateUpdated", Me.timeZoneIndex)

            Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager

            Dim specs As ArrayList = New ArrayList
            For Each row As DataRow In tbl.Rows
                Dim spec As ASObject = New ASObject
                spec = u.getASObjectFromDataRow(row, False)
                spec("CF") = cfm.loadCF(row("FieldSetKey"), u.OverrideNull(row("CustomFieldKey"), 0), False, userKey)
                specs.Add(spec)
            Next
            data("specs") = specs.ToArray()

            ' Ends with setEndTime and returns response directly instead of calling setResponse.
            Me.setEndTime()
            Return response
        End Function


        Function getEmails(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            ' A blank type parameter becomes 1.
            Dim type As String = u.OverrideBlank(parms("type"), 1, "")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Type", type)
            addTable(d.ExecuteDataTable("sptUserGetListByType"), "emails")

            Return setResponse()

        End Function


        Function getProjectRequestFeed(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            ' Loads a request with its daily action-log feed, gated by the same rights as
            ' loadRequestModule.
            Dim entityKey As Long = u.OverrideBlank(parms("RequestKey"), 0, "")

            If Not checkAccess("tRequest", entityKey, "pr_viewrequests,client_prview") Then
                Return setResponseAccessDenied()
            End If

            Const viewRights As String = "pr_editrequests,pr_viewrequests,pr_deleterequests,pr_editapproval,client_prview,client_pradd,client_prdelete,client_predit,client_praddnewspec,prjeditspecs,adminCreateProject,adminUserSettings"
            Const viewPrefs As String = "Customizations,ProjectNumStyle,RequestRejectReason,SplitBilling,SplitBillingClientVisible,RequireCampaignProjectClientMatch,RequireProducts,RequireDivisions"

            If Not loaded("loaded") Then
                packageSetup(data, "", viewRights, viewPrefs, "clientPortal|projectRequestEdit", "")
            End If

            data.Add("request", u.getASObjectFromDataRow(f.GetProjectRequestRow(entityKey), False))

            d.RemoveParameters()
            ' The feed uses the entity name "Project Request" with a space, unlike the
            ' "ProjectRequest" used for spec sheets.
            d.AddParameter("@Entity", "Project Request")
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@All", 1)
            dt = d.ExecuteDataTable("sptActionLogGetDailyFeedForEntity")
            ' ActionDate is converted with time zone index 0 plus userKey, not with this handler's
            ' timeZoneIndex.
            u.TableToLocalTime(dt, "ActionDate", 0, userKey)
            addTable(dt, "feed")

            Return setResponse()

        End Function


        ''' <summary>
        ''' Maps 1 to 1 and every other value, such as 0, 2 or -1, to 0.
        ''' </summary>
        Public Function getActiveUserFlag(value As Integer) As Integer
            Select Case value
                Case 0
                    Return 0
                Case 1
                    Return 1
                Case Else
                    Return 0
            End Select
        End Function
    End Class
End Namespace
