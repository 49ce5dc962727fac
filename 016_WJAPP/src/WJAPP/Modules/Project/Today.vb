' Serves the data behind the "Today" dashboards and their portlets to remote ASObject callers.
' Each public method first passes the request to initRequest and, if that fails, returns the
' response already prepared. Several methods also require "CLIENT" access. The load methods build
' comma-separated section, control and setting lists plus a pipe-separated return list and hand
' them to packageSetup, most of them only when the "loaded" flag is not set. The open-item methods
' send an OpenItemQuery value to spTodayPMOpenItems, getting either a count per item chosen by the
' user's pmToday settings or the full rows. The remaining methods return timers, meetings, graph
' data and the daily action-log feed, and each public method ends with setResponse.
Imports System.Data.SqlTypes
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Utility.Common
Imports WJ2

Namespace WJAPP.Modules.Project
    Public Class Today
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Today"

        ''' <summary>
        ''' Unlike the other load methods, this one has no loaded check, so packageSetup runs on
        ''' every call. Afterwards it adds the user's default service and rate level taken from
        ''' permissions.user.
        ''' </summary>
        Public Function loadToday(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            ' The access check runs only after initRequest succeeds. A denied user gets
            ' setResponseAccessDenied instead of the normal response, and nothing is packaged.
            If Not checkAccess("CLIENT") Then
                Return setResponseAccessDenied()
            End If

            Dim sections As String = "w_zipcode,w_citycode,w_unittype,w_location,pmTodaySection"
            ' The pieces joined by & _ become one comma-separated string, so each seam needs
            ' exactly one comma, either trailing on one piece or leading on the next, as the last
            ' piece shows.
            Dim controls As String = "adminUserSettings,approveadd,approveview,billingeditinvoice,billingviewinvoice," & _
                "billingpayments,billingviewretainers,purch_editpo,adminCreateProject,prjQuickAddTask," & _
                "useActivities,calUseCalendar,menu_myProjects,pr_addrequests,prjeditestimate,prjviewestimate," & _
                "pr_viewrequests,prjViewCampaign,prjViewToDos,prjViewTran,quote_edit,purch_editpayment," & _
                "purch_editvoucher,purch_viewvoucher,media_editio,media_editbc,requireUserTimeDetails," & _
                "requireTimeDetails,RequireCommentsOnTime,prjEditToDos,traffic_viewassignment,billingusetimesheet,prjInfo,prjMiscExpense" & _
                ",cr_addchanges,cr_viewchanges,cr_addchanges,cr_deletechanges,cr_editchanges,caladdmeetings,media_editplan"
            Dim settings As String = "UseToDo,ReqProjectOnTime,ShowServicesOnGrid,ReqServiceOnTime,RequireUserTimeDetails,RequireCommentsOnTime,ShowProjectManager,LoadNext50Conversations"
            ' Entries in rtn are separated by pipes, not commas like the other three lists, so a
            ' new entry here needs a "|" before it.
            Dim rtn As String = "myTasks|pmToday|pmToday_18|projectViews"
            ' packageSetup runs before the user-row fields below are written, so those three keys
            ' are set after whatever packageSetup put into data.
            packageSetup(data, sections, controls, settings, rtn)

            Dim row As System.Data.DataRow = permissions.user
            ' The user row's service key and description become the default service that this
            ' response offers.
            data("defaultServiceKey") = row("ServiceKey")
            data("defaultServiceName") = row("ServiceDescription")
            ' 1 is the fallback passed to OverrideBlank when the user row's RateLevel is blank.
            data("rateLevel") = u.OverrideBlank(row("RateLevel"), 1)

            Return setResponse()
        End Function

        Public Function loadMediaToday(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("CLIENT") Then
                Return setResponseAccessDenied()
            End If

            ' When the "loaded" flag is already set, no lists are packaged and setResponse returns
            ' only what earlier steps placed in data.
            If Not loaded("loaded") Then
                Dim sections As String = "w_zipcode,w_citycode,w_unittype,w_location,pmTodaySection"
                ' This is a shorter control list than loadToday's and adds adminsetup_media and
                ' media_editestimate.
                Dim controls As String = "adminUserSettings,useActivities,calUseCalendar," & _
                    "requireUserTimeDetails,requireTimeDetails,RequireCommentsOnTime,adminsetup_media,media_editestimate" & _
                    ",media_editio,media_editbc"
                Dim settings As String = "UseToDo"
                ' The media view returns mediaToday alongside myTasks, instead of pmToday and
                ' projectViews.
                Dim rtn As String = "myTasks|mediaToday"
                packageSetup(data, sections, controls, settings, rtn)
            End If

            Return setResponse()
        End Function

        Public Function loadAdminToday(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("CLIENT") Then
                Return setResponseAccessDenied()
            End If

            If Not loaded("loaded") Then
                Dim sections As String = "w_zipcode,w_citycode,w_unittype,w_location,pmTodaySection"
                ' Compared with loadToday, this list adds purch_viewpo, billinguseexpenses,
                ' adminViewLog and adminemployee and leaves out several estimate, invoice and
                ' change-request controls.
                Dim controls As String = "adminUserSettings,approveadd,approveview,billingeditinvoice,billingviewinvoice," & _
                    "billingpayments,billingviewretainers,purch_editpo,purch_viewpo,adminCreateProject,prjQuickAddTask," & _
                    "useActivities,calUseCalendar,menu_myProjects,pr_addrequests,prjeditestimate,pr_viewrequests," & _
                    "prjViewCampaign,prjViewToDos,prjViewTran,quote_edit,purch_editpayment,purch_editvoucher," & _
                    "requireUserTimeDetails,requireTimeDetails,RequireCommentsOnTime,prjEditToDos,traffic_viewassignment," & _
                    "billingusetimesheet,billinguseexpenses,adminViewLog,adminemployee,caladdmeetings"
                ' This matches loadToday's settings except that ShowProjectManager is absent.
                Dim settings As String = "UseToDo,ReqProjectOnTime,ShowServicesOnGrid,ReqServiceOnTime,RequireUserTimeDetails,RequireCommentsOnTime,LoadNext50Conversations"
                Dim rtn As String = "myTasks|adminToday"
                packageSetup(data, sections, controls, settings, rtn)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Return the items counts of the orders awaiting approval, new and in progress
        ''' </summary>
        ''' <param name="request">Has {userKey}</param>
        ''' <returns>an ASObject with success or fault and a object with the counts</returns>
        ''' <remarks>Copied from MediaWorksheets.getItemCounts (not used anymore)</remarks>
        Public Function getAdminItemsCounts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("CLIENT") Then
                Return setResponseAccessDenied()
            End If

            Return setResponse()
        End Function

#End Region

#Region "Purchasing Today"

        Public Function loadTodayPurchasing(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("CLIENT") Then
                Return setResponseAccessDenied()
            End If

            If Not loaded("loaded") Then
                ' The last section is purchasingTodaySection instead of pmTodaySection, and rtn
                ' holds a single entry, so there is no pipe.
                Dim sections As String = "w_zipcode,w_citycode,w_unittype,w_location,purchasingTodaySection"
                Dim controls As String = "adminUserSettings,purch_editpo,purch_editvoucher,useActivities,calUseCalendar,quote_edit" & _
                    ",RequireUserTimeDetails,RequireTimeDetails,RequireCommentsOnTime,cm_editacctinfo"
                Dim settings As String = "UseToDo"
                Dim rtn As String = "purchasingToday"
                packageSetup(data, sections, controls, settings, rtn)
            End If

            Return setResponse()
        End Function

#End Region

#Region "Item List"

        ''' <summary>
        ''' Only initRequest gates this method. Settings reach packageSetup as an empty string.
        ''' </summary>
        Public Function loadItemList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If

            If Not loaded("loaded") Then
                Dim sections As String = "w_zipcode,w_citycode,w_unittype,w_location"
                Dim controls As String = "adminUserSettings"
                Dim settings As String = ""
                ' The rtn list here adds openItemsList, pmToday_20 and pmToday_21 to the pmToday
                ' entries that loadToday asks for.
                Dim rtn As String = "myTasks|openItemsList|pmToday|pmToday_18|pmToday_20|pmToday_21"
                packageSetup(data, sections, controls, settings, rtn)
            End If

            Return setResponse()
        End Function

#End Region

#Region "timers"

        Public Function loadTimers(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If

            ' Parameters are cleared first so that none left over from an earlier call in the same
            ' request are sent along with @UserKey.
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            ' The timer list for the current user is added through addTable without a table name,
            ' whereas loadGraphs and loadMM both name their tables.
            addTable(d.ExecuteDataTable("sptTimerGetList"))

            Return setResponse()
        End Function

#End Region

#Region "pmToday portlet - Open Items"

        Private Enum OpenItemQuery
            UnapprovedPurchaseOrders = 1
            OpenOrders = 2
            EstimatesWaitingOnInternalApproval = 3
            EstimatesWaitingOnClientApproval = 4
            OpenRequestsForQuote = 5
            UnapprovedVendorInvoices = 6
            BillingWorksheetsToApprove = 7
            ProjectsGoingOverBudget = 8
            TasksDueButNotDone = 9
            TasksCompletedButNotReviewed = 10
            ProjectsWithScheduleWarnings = 11
            ProjectWithScheduleIssues = 12
            ActiveTasks = 13
            OpenActivities = 14
            DailyDeliverableStatus = 16
            OverdueBillingWorksheets = 17
            UnapprovedRequests = 18
            RequestsNoProject = 19
            UnapprovedRequestsOthers = 20
            UnapprovedChangeRequests = 21
            OverworkedAssignments = 22
        End Enum

        ''' <summary>
        ''' Return our selected open item counts for relavent fields
        ''' </summary>
        ''' <returns>an ASObject with success or fault and a hashtable of the count values</returns>
        ''' <remarks></remarks>
        Public Function getOpenItemsCounts(ByVal request As ASObject) As ASObject
            ' The counts returned depend on which pmToday setting keys equal "1". Each such key
            ' gets one call to the stored procedure, so enabling more items means more queries per
            ' request.
            If Not initRequest(request, True) Then
                Return response
            End If

            Dim settings As New ASObject
            Dim OpenItemsCounts As New ASObject
            '-----Retrieve settings (as defined in loadsettings)-----
            Dim session As New GALTEVIO.Framework.AppSession(userKey)
            ' The saved "pmToday" preferences are loaded for the current user, and the inner
            ' "pmToday" entry becomes the settings map that every check below reads.
            Dim pref As String = "pmToday"
            'copied from MediaWorksheet
            settings = session.getSettings(userKey, pref)("pmToday") 'default user key to the current user
            ' includeOthers is read from the saved settings before any client settings are merged.
            ' An IncludeOthers value sent by the client therefore does not change it, and a blank
            ' saved value gives 0.
            Dim includeOthers As Integer = u.OverrideBlank(settings("IncludeOthers"), 0)

            'If we have parms for settings, override the saved settings
            If parms.ContainsKey("settings") Then
                'loop through the returned parms and update our returned settings object by matching what is sent
                Dim returnedSettings As ASObject = parms("settings")
                ' Client values win here: each key the client sent keeps the client's value, and
                ' saved keys the client left out are filled in from the saved settings.
                For Each dictEntry As DictionaryEntry In settings
                    ' For example, saved {OpenOrders:1, OpenActivities:1} merged with client
                    ' {OpenOrders:0} gives {OpenOrders:0, OpenActivities:1}, so OpenOrders is
                    ' skipped and OpenActivities is counted.
                    If Not returnedSettings.ContainsKey(dictEntry.Key) Then returnedSettings(dictEntry.Key) = dictEntry.Value 'keep the saved value for settings the client did not send
                Next
                'If we were changing settings here that we wanted to save, we would do that in the returnedSettings
                settings = returnedSettings
            End If
            '---------------------------------------------------------

            Dim aid As String = u.OverrideBlank(parms("aid"))
            ' A non-empty topicRTN turns on logging in getItemCount, and the value "refreshCounts"
            ' also sets @ClearCache.
            Dim topicRTN As String = u.OverrideBlank(parms("topicRTN"))
            'If we are getting a topic back, then that could auto run this function again on the client (forcing us to do a true refresh all by turning on some flags)
            Dim batchID As String = ""
            ' The same GUID is passed to every getItemCount call in this request, so each count
            ' that gets logged carries one shared batch ID. With no topicRTN, batchID stays empty.
            If topicRTN.Length > 0 Then batchID = Guid.NewGuid.ToString

            ' A count is fetched only when its setting compares equal to "1". A missing key or any
            ' other value leaves that key out of openItemsCounts altogether, rather than setting
            ' it to zero.
            If settings("UnapprovedPurchaseOrders") = "1" Then OpenItemsCounts("UnapprovedPurchaseOrders") = getItemCount(OpenItemQuery.UnapprovedPurchaseOrders, includeOthers, aid, batchID, topicRTN)

            If settings("OpenOrders") = "1" Then OpenItemsCounts("OpenOrders") = getItemCount(OpenItemQuery.OpenOrders, includeOthers, aid, batchID, topicRTN)

            If settings("EstimatesWaitingOnInternalApproval") = "1" Then OpenItemsCounts("EstimatesWaitingOnInternalApproval") = getItemCount(OpenItemQuery.EstimatesWaitingOnInternalApproval, includeOthers, aid, batchID, topicRTN)

            If settings("EstimatesWaitingOnClientApproval") = "1" Then OpenItemsCounts("EstimatesWaitingOnClientApproval") = getItemCount(OpenItemQuery.EstimatesWaitingOnClientApproval, includeOthers, aid, batchID, topicRTN)

            If settings("OpenRequestsForQuote") = "1" Then OpenItemsCounts("OpenRequestsForQuote") = getItemCount(OpenItemQuery.OpenRequestsForQuote, includeOthers, aid, batchID, topicRTN)

            If settings("UnapprovedVendorInvoices") = "1" Then OpenItemsCounts("UnapprovedVendorInvoices") = getItemCount(OpenItemQuery.UnapprovedVendorInvoices, includeOthers, aid, batchID, topicRTN)

            ' From here through DailyDeliverableStatus and OverdueBillingWorksheets, 0 is passed
            ' for includeOthers whatever the setting says. The four request counts below pass
            ' includeOthers again, and OverworkedAssignments passes 0.
            If settings("ProjectsGoingOverBudget") = "1" Then OpenItemsCounts("ProjectsGoingOverBudget") = getItemCount(OpenItemQuery.ProjectsGoingOverBudget, 0, aid, batchID, topicRTN)

            If settings("TasksDueButNotDone") = "1" Then OpenItemsCounts("TasksDueButNotDone") = getItemCount(OpenItemQuery.TasksDueButNotDone, 0, aid, batchID, topicRTN)

            If settings("TasksCompletedButNotReviewed") = "1" Then OpenItemsCounts("TasksCompletedButNotReviewed") = getItemCount(OpenItemQuery.TasksCompletedButNotReviewed, 0, aid, batchID, topicRTN)

            If settings("ProjectsWithScheduleWarnings") = "1" Then OpenItemsCounts("ProjectsWithScheduleWarnings") = getItemCount(OpenItemQuery.ProjectsWithScheduleWarnings, 0, aid, batchID, topicRTN)

            If settings("ProjectWithScheduleIssues") = "1" Then OpenItemsCounts("ProjectWithScheduleIssues") = getItemCount(OpenItemQuery.ProjectWithScheduleIssues, 0, aid, batchID, topicRTN)

            If settings("OpenActivities") = "1" Then OpenItemsCounts("OpenActivities") = getItemCount(OpenItemQuery.OpenActivities, 0, aid, batchID, topicRTN)

            If settings("DailyDeliverableStatus") = "1" Then OpenItemsCounts("DailyDeliverableStatus") = getItemCount(OpenItemQuery.DailyDeliverableStatus, 0, aid, batchID, topicRTN)

            If settings("OverdueBillingWorksheets") = "1" Then OpenItemsCounts("OverdueBillingWorksheets") = getItemCount(OpenItemQuery.OverdueBillingWorksheets, 0, aid, batchID, topicRTN)

            ' UnapprovedRequests, UnapprovedRequestsOthers, RequestsNoProject and
            ' UnapprovedChangeRequests all receive the saved includeOthers value.
            If settings("UnapprovedRequests") = "1" Then OpenItemsCounts("UnapprovedRequests") = getItemCount(OpenItemQuery.UnapprovedRequests, includeOthers, aid, batchID, topicRTN)

            If settings("UnapprovedRequestsOthers") = "1" Then OpenItemsCounts("UnapprovedRequestsOthers") = getItemCount(OpenItemQuery.UnapprovedRequestsOthers, includeOthers, aid, batchID, topicRTN)

            If settings("RequestsNoProject") = "1" Then OpenItemsCounts("RequestsNoProject") = getItemCount(OpenItemQuery.RequestsNoProject, includeOthers, aid, batchID, topicRTN)

            If settings("UnapprovedChangeRequests") = "1" Then OpenItemsCounts("UnapprovedChangeRequests") = getItemCount(OpenItemQuery.UnapprovedChangeRequests, includeOthers, aid, batchID, topicRTN)

            '6-6-2016  Billing Timesheet functionality is phased out.  Warning on Timesheet Top Sheet worksheet will
            '   also be phased out going forward.
            If settings("OverworkedAssignments") = "1" Then OpenItemsCounts("OverworkedAssignments") = getItemCount(OpenItemQuery.OverworkedAssignments, 0, aid, batchID, topicRTN)

            ' Only the enabled counts appear in this object, so the client sees a key only for
            ' items switched on in settings.
            data.Add("openItemsCounts", OpenItemsCounts)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Get the total count for the given scope in the given query
        ''' </summary>
        ''' <param name="OpenItemQuery">The type of query</param>
        ''' <param name="includeOthers">1=include (default) or 0=don't include (My Stuff Only)</param>
        ''' <param name="aid">App instance id</param>
        ''' <param name="batchID">Batch Id</param>
        ''' <returns>the count for that element based on the filtered scope (either active or including others)</returns>
        ''' <remarks>As used by getOpenItemsCounts to retrieve each element's count</remarks>
        Private Function getItemCount(ByVal OpenItemQuery As OpenItemQuery, Optional ByVal includeOthers As Integer = 0, Optional ByVal aid As String = "", Optional ByVal batchID As String = "", Optional ByVal topicRTN As String = "") As Integer
            ' Logging happens only when topicRTN is set. Any exception it throws is swallowed, so
            ' a logging failure never stops the count query that follows.
            If topicRTN.Length > 0 Then
                Try
                    u.logClientRTNRequest(0, userKey, aid, batchID, "Today.getOpenItemsCounts", 0, 0, "topicRTN:" & topicRTN & "; OpenItemQuery:" & OpenItemQuery.ToString)
                Catch ex As Exception
                    'NOOP
                End Try
            End If

            'Execute the query for a count
            Dim itemCount As Integer = 0
            d.RemoveParameters()
            ' The enum is sent as its numeric value. For example, OpenOrders goes out as 2.
            d.AddParameter("@ListEnum", OpenItemQuery)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            ' @CountOnly is 1 here and False in getOpenItemList. The same procedure serves both
            ' the count and the row list.
            d.AddParameter("@CountOnly", 1)
            d.AddParameter("@IncludeOthers", includeOthers)

            'topicRTN.Length > 0 is only true when someone calls refreshCounts
            d.AddParameter("@ClearCache", u.DBBoolValue(topicRTN = "refreshCounts"))
            ' @ClearCache is true only when topicRTN is "refreshCounts". Any other non-empty
            ' topicRTN is logged above but still reads without clearing.
            d.ExecNonQuery("spTodayPMOpenItems")
            ' The count comes from the procedure's return value after ExecNonQuery, not from a
            ' result set. No rows are read here.
            itemCount = d.ReturnValue
            'End of query

            Return itemCount
        End Function

        ''' <summary>
        ''' Return the raw data for a given open item query
        ''' </summary>
        ''' <param name="request">{openItemQuery,addOthers}</param>
        ''' <returns>A table of open item results or nothing</returns>
        ''' <remarks>Also used by widgets</remarks>
        Public Function getOpenItemList(ByVal request As ASObject) As ASObject
            ' This public overload unpacks the request and calls the private DataTable overload of
            ' the same name, which the counts path does not use.
            If Not initRequest(request, True) Then
                Return response
            End If

            ' 0 is the fallback for a blank openItemQuery, and 0 matches no OpenItemQuery member.
            ' It is still passed unchanged to the procedure as @ListEnum.
            Dim OpenItemQuery As OpenItemQuery = u.OverrideBlank(parms("openItemQuery"), 0)
            ' The client key for this flag is addOthers, while the procedure parameter is
            ' @IncludeOthers.
            Dim includeOthers As Integer = u.OverrideBlank(parms("addOthers"), 0)
            data.Add("openItemsList", getOpenItemList(OpenItemQuery, includeOthers))
            Return setResponse()
        End Function

        ''' <summary>
        ''' The rows are stored in the inherited dt field as well as returned, so dt afterwards
        ''' holds the last list loaded.
        ''' </summary>
        Private Function getOpenItemList(ByVal OpenItemQuery As OpenItemQuery, Optional ByVal includeOthers As Integer = 0) As DataTable
            d.RemoveParameters()
            d.AddParameter("@ListEnum", OpenItemQuery)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            ' @CountOnly False asks for rows. This call sends no @ClearCache parameter, unlike
            ' getItemCount.
            d.AddParameter("@CountOnly", False)
            d.AddParameter("@IncludeOthers", includeOthers)
            dt = d.ExecuteDataTable("spTodayPMOpenItems")
            Return dt
        End Function

#End Region

#Region "events"

        Public Function getEvents(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If

            ' The same request is handed to User.Today.loadTodayMeetingsAndTime, and only its
            ' events and calendarList entries are copied into data.
            Dim todayMeetings As ASObject = User.Today.loadTodayMeetingsAndTime(request)

            data("events") = todayMeetings("events")
            data("calendarList") = todayMeetings("calendarList")

            Return setResponse()
        End Function

#End Region

#Region "graphs"

        ''' <summary>
        ''' The date range and company come from code and session, not from parms, so the request
        ''' only has to pass initRequest.
        ''' </summary>
        Public Function loadGraphs(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If

            d.RemoveParameters()
            ' These parameter names have no "@" prefix, unlike the open-item and feed calls.
            ' loadMM uses the same style.
            d.AddParameter("CompanyKey", companyKey)
            d.AddParameter("StartDate", "1/1/2000")
            d.AddParameter("EndDate", "12/31/2017")
            ' Revenue by account manager
            d.AddParameter("UserKey", userKey)

            ' The revenue table is added under the name revByAcctMgr.
            addTable(d.ExecuteDataTable("spGraphRevByActMgrWJ"), "revByAcctMgr")

            Return setResponse()
        End Function

        ''' <summary>
        ''' The graph parm selects the procedure, and both branches store their result under the
        ''' same table name, graphData.
        ''' </summary>
        Public Function loadMM(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If

            Dim graph As String = u.OverrideBlank(parms("graph"))

            ' Any graph value other than "vallelor" or "agirev" runs no query and still returns a
            ' normal response.
            Select Case graph
                Case "vallelor"
                    ' Run Procedures
                    d.RemoveParameters()
                    d.AddParameter("CompanyKey", companyKey)
                    ' NbrPeriods is fixed at 12 here and in the "agirev" branch.
                    d.AddParameter("NbrPeriods", 12)
                    ' GLCompanyKey is sent as DBNull rather than a key, so no GL company value is
                    ' passed.
                    d.AddParameter("GLCompanyKey", System.DBNull.Value)
                    d.AddParameter("UserKey", userKey)

                    addTable(d.ExecuteDataTable("spDBMetricVALLELORTrend"), "graphData")
                Case "agirev"
                    ' This branch adds parameters without clearing d first, unlike the "vallelor"
                    ' branch.
                    d.AddParameter("CompanyKey", companyKey)
                    d.AddParameter("FullTimeHours", 2080)
                    d.AddParameter("LaborBudgetKey", System.DBNull.Value)
                    d.AddParameter("NbrPeriods", 12)
                    d.AddParameter("GLCompanyKey", System.DBNull.Value)
                    d.AddParameter("UserKey", userKey)
                    addTable(d.ExecuteDataTable("spDBMetricVALLELORBillingsFTE"), "graphData")
            End Select

            Return setResponse()
        End Function

#End Region

#Region "Daily Feed for PM today"
        ''' <summary>
        ''' returns data for the daily feed
        ''' </summary>
        ''' <param name="request">actionDate</param>
        ''' <returns></returns>
        Public Function getDailyFeed(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If

            ' currentDate and ActionDate read the same actionDate parm. One is a Date used for the
            ' time-zone offset, and the other is a string sent as @FeedDate. Both fall back to
            ' MyBase.Today.
            Dim currentDate As Date = u.OverrideBlank(parms("actionDate"), MyBase.Today)
            Dim ActionDate As String = u.OverrideBlank(parms("actionDate"), MyBase.Today.ToShortDateString)
            ' currentUserOnly stays a Boolean, while the next three flags arrive as integers.
            Dim currentUserOnly As Boolean = u.OverrideBlank(parms("currentUserOnly"), False)
            Dim showTimeEntries As Integer = u.OverrideBlank(parms("showTime"), 0)
            Dim weekly As Integer = u.OverrideBlank(parms("weekly"), 0)
            Dim showBlankProjects As Integer = u.OverrideBlank(parms("showBlankProjects"), 0)
            ' Each integer flag becomes a Boolean by comparing it with 0, so any non-zero value
            ' turns it on. For example, weekly=2 gives True, and a blank weekly gives 0 and so
            ' False.
            data("dailyFeed") = getDailyFeed(ActionDate, u.OverrideBlank(parms("projectOption"), 0), currentDate, currentUserOnly, showTimeEntries <> 0, weekly <> 0, showBlankProjects <> 0)
            Return setResponse()
        End Function


        ''' <summary>
        ''' The user row's TimeZone is used twice: before the query to work out the UTC offset, and
        ''' after it to convert ActionDate in the returned rows.
        ''' </summary>
        Private Function getDailyFeed(ByVal ActionDate As String, ByVal projectOption As Long, ByVal currentDate As Date, Optional ByVal currentUserOnly As Boolean = False, Optional ByVal showTimeEntries As Boolean = False, Optional ByVal weekly As Boolean = False, Optional ByVal showBlankProjects As Boolean = False) As DataTable
            Dim row As DataRow = f.GetUserRow(userKey)
            Dim offset As TimeSpan = u.getTimeZoneOffset(currentDate, row("TimeZone"))
            Dim feedUserKey As Long
            If currentUserOnly Then
                feedUserKey = userKey
            Else
                ' -1 is sent as @UserKey when the feed is not limited to the current user.
                ' @SessionUserKey still carries the real user either way.
                feedUserKey = -1
            End If
            d.RemoveParameters()
            d.AddParameter("@UserKey", feedUserKey)                             ' User
            ' DepartmentKey and GLCompanyKey are always -1 here, and no request parm sets them.
            d.AddParameter("@DepartmentKey", -1)
            d.AddParameter("@ProjectOption", projectOption)
            d.AddParameter("@GLCompanyKey", -1)
            d.AddParameter("@SessionUserKey", userKey)                          '3-12-2015 added for user filters
            d.AddParameter("@FeedDate", ActionDate)
            ' Only the whole-hour part of the offset is sent. An offset of 5 hours 30 minutes
            ' sends 5.
            d.AddParameter("@UTCOffsetHours", offset.Hours)
            d.AddParameter("@ShowTimeEntries", showTimeEntries)               '4-12-2016 added for hiding/showing time entries on the feed
            d.AddParameter("@Weekly", weekly)                                 '3-11-2017 weeklyVisibilityBit
            d.AddParameter("@ShowBlankProjects", showBlankProjects)           '3-11-2017 Add catch to omit blank projects (ALL counts will be zero)

            ' The rows are stored in the inherited dt field and returned from it.
            dt = d.ExecuteDataTable("sptActionLogGetList")
            ' The ActionDate column is passed through TableToLocalTime with the user's TimeZone,
            ' and EntitySubject through ActivityToConversation, before dt is returned. No value is
            ' taken back from either call.
            u.TableToLocalTime(dt, "ActionDate", row("TimeZone"), userKey)
            u.ActivityToConversation(dt, "EntitySubject")
            Return dt
        End Function
#End Region

    End Class
End Namespace
