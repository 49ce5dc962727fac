' Builds the dashboard notification payload for the signed-in user by reading their saved
' notification preferences and turning the results of several stored procedures into arrays of
' nodes on the shared data object. Each query reuses the shared d object: its parameters are
' cleared with RemoveParameters before each new set is added, then a row or table is fetched.
' Count rows are scanned column by column, and each positive column becomes a node carrying an id,
' an actionID, an actionKey, the column name and its count. Results go into data under approvals,
' backupapprovals, rejections, messages, unsubmitted and timers, and sometimes hasCC, entries and
' sysMessages. setResponse then returns the assembled data.
#Region " Imports "

Imports System.Data.SqlClient
Imports nsoftware.IPWorks
Imports System.Web
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports GALTEVIO.Framework
Imports wnvhtmltopdf
Imports ComponentSpace.SAML2
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports Chilkat
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Common

    Partial Public Class Common
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Entry point called with the client request; everything below writes into the shared
        ''' data, d, dt and response members, so the order of the sections matters only where a
        ''' section reuses dr or dt.
        ''' </summary>
        Public Function loadNotifications(ByVal request As ASObject) As ASObject
            ' When initRequest reports failure the method stops here and returns response as it
            ' stands, without running any query.
            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' Runs packageSetup only when the loaded flag is false; the call names
            ' "myNotifications", the same key read from data("init")("session") on the next
            ' statement.
            If loaded("loaded") = False Then packageSetup(data, "", "adminUserSettings", "", "myNotifications", "")

            'get saved preferences
            Dim preferences As ASObject = CType(data("init")("session")("myNotifications"), ASObject)

            'assemble parameters
            d.RemoveParameters(False)
            ' Each flag below is the user's preference passed through OverrideBlank; the second
            ' argument is 1 for most categories, but 0 for ChangeRequest and TrackingForms, and
            ' @Quote and @CountOnly are always sent as 0.
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Timesheet", u.OverrideBlank(preferences("NotiTimeSheets"), 1, ""), 0, 0)
            d.AddParameter("@ExpenseReport", u.OverrideBlank(preferences("NotiExpenseReports"), 1, ""), 0, 0)
            d.AddParameter("@BackupApprovals", u.OverrideBlank(preferences("NotiBackupApprovals"), 1, ""), 0, 0)
            d.AddParameter("@PO", u.OverrideBlank(preferences("NotiPurchaseOrders"), 1, ""), 0, 0)
            d.AddParameter("@IO", u.OverrideBlank(preferences("NotiInsertionOrders"), 1, ""), 0, 0)
            d.AddParameter("@BO", u.OverrideBlank(preferences("NotiBroadcastOrders"), 1, ""), 0, 0)
            d.AddParameter("@Quote", 0, 0, 0)
            d.AddParameter("@Voucher", u.OverrideBlank(preferences("NotiVendorInvoices"), 1, ""), 0, 0)
            d.AddParameter("@CreditCard", u.OverrideBlank(preferences("NotiCreditCC"), 1, ""), 0, 0)
            d.AddParameter("@Invoice", u.OverrideBlank(preferences("NotiClientInvoices"), 1, ""), 0, 0)
            d.AddParameter("@Estimate", u.OverrideBlank(preferences("NotiEstimates"), 1, ""), 0, 0)
            d.AddParameter("@ProjectRequest", u.OverrideBlank(preferences("NotiProjectRequests"), 1, ""), 0, 0)
            d.AddParameter("@BWReview", u.OverrideBlank(preferences("NotiBillingToReview"), 1, ""), 0, 0)
            d.AddParameter("@BWApprove", u.OverrideBlank(preferences("NotiBillingToApprove"), 1, ""), 0, 0)
            d.AddParameter("@MyCal", u.OverrideBlank(preferences("NotiMyMeetings"), 1, ""), 0, 0)
            d.AddParameter("@OtherCal", u.OverrideBlank(preferences("NotiOthersMeetings"), 1, ""), 0, 0)
            d.AddParameter("@Deliverable", u.OverrideBlank(preferences("NotiDeliverables"), 1, ""), 0, 0)
            d.AddParameter("@Forecast", u.OverrideBlank(preferences("NotiForecasts"), 1, ""), 0, 0)
            d.AddParameter("@ChangeRequest", u.OverrideBlank(preferences("NotiChanges"), 0, ""), 0, 0)
            d.AddParameter("@TrackingForms", u.OverrideBlank(preferences("NotiTrackingForms"), 0, ""), 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            ' The JE flag comes from the preference key "JEEntries", which does not use the Noti
            ' prefix that the other keys share.
            d.AddParameter("@JE", u.OverrideBlank(preferences("JEEntries"), 1, ""), 0, 0)
            d.AddParameter("@Meeting", u.OverrideBlank(preferences("NotiMeeting"), 1, ""), 0, 0)
            ' The procedure returns a single row whose columns are per-category counts; every loop
            ' below walks the columns of this row rather than a list of records.
            Dim dr As DataRow = d.ExecuteDataRow("sptDashboardGetApprovals")

            ' Collects one node per category that has a positive count; the array built from it
            ' becomes data("approvals").
            Dim sol As New ArrayList
            For Each col As DataColumn In dr.Table.Columns
                ' A column qualifies only when OverrideNull of its value, with 0 as the fallback,
                ' is greater than zero, so a zero count never produces a node.
                If u.OverrideNull(dr(col.ColumnName), 0) > 0 Then
                    Dim node As New ASObject
                    ' Maps the column name to the client-side id and actionID; a column with no
                    ' matching case still gets a node, but one without id or actionID.
                    Select Case col.ColumnName
                        Case "Timesheet"
                            node("id") = "time"
                            node("actionID") = "approvals.timesheets.list"
                            node("actionKey") = ""
                        Case "ExpenseReport"
                            node("id") = "er"
                            node("actionID") = "approvals.expensereports.list"
                            node("actionKey") = ""
                        Case "PO"
                            node("id") = "po"
                            node("actionID") = "approvals.purchaseorders.list"
                            node("actionKey") = ""
                        Case "IO"
                            node("id") = "io"
                            node("actionID") = "approvals.insertionorders.list"
                            node("actionKey") = ""
                        Case "BO"
                            node("id") = "bc"
                            node("actionID") = "approvals.broadcastorders.list"
                            node("actionKey") = ""
                        Case "Quote"
                            node("id") = "quote"
                            node("actionID") = ""
                            node("actionKey") = ""
                        Case "Voucher"
                            node("id") = "vo"
                            node("actionID") = "approvals.vouchers.list"
                            node("actionKey") = ""
                        Case "CreditCard"
                            node("id") = "cc"
                            node("actionID") = "approvals.creditcards.list"
                            node("actionKey") = ""
                        Case "Invoice"
                            node("id") = "inv"
                            node("actionID") = "approvals.invoices.list"
                            node("actionKey") = ""
                        Case "Estimate"
                            node("id") = "est"
                            node("actionID") = "approvals.estimates.list"
                            node("actionKey") = ""
                        Case "Deliverable"
                            node("id") = "deliv"
                            node("actionID") = "approvals.deliverables.list"
                            node("actionKey") = ""
                        Case "ProjectRequest"
                            node("id") = "prreq"
                            node("actionID") = "approvals.projectrequests.list"
                            node("actionKey") = ""
                        Case "ProjectRequestOthers"
                            node("id") = "prreqo"
                            node("actionID") = "approvals.projectrequests.list"
                            node("actionKey") = ""
                        Case "BWReview"
                            node("id") = "bwrev"
                            node("actionID") = "approvals.billingworksheets.list"
                            node("actionKey") = ""
                        Case "BWApprove"
                            node("id") = "bwapp"
                            node("actionID") = "approvals.billingworksheets.list"
                            node("actionKey") = ""
                        ' MyCal, OtherCal and Meeting all open approvals.meetings.list, and only
                        ' actionKey ("my", "other", "meeting") tells them apart.
                        Case "MyCal"
                            node("id") = "mycal"
                            node("actionID") = "approvals.meetings.list"
                            node("actionKey") = "my"
                        Case "OtherCal"
                            node("id") = "othcal"
                            node("actionID") = "approvals.meetings.list"
                            node("actionKey") = "other"
                        Case "Meeting"
                            node("id") = "meeting"
                            node("actionID") = "approvals.meetings.list"
                            node("actionKey") = "meeting"
                        Case "ChangeRequest"
                            node("id") = "crreq"
                            node("actionID") = "approvals.changerequests.list"
                            node("actionKey") = ""
                        Case "TrackingForms"
                            node("id") = "mytackingform"
                            node("actionID") = "approvals.forms.list"
                            node("actionKey") = ""
                        Case "JE"
                            node("id") = "je"
                            node("actionID") = "approvals.je.list"
                            node("actionKey") = ""
                        Case "Forecast"
                            node("id") = "fore"
                            node("actionID") = "approvals.revenueforecasts.list"
                            node("actionKey") = ""
                    End Select
                    ' Backup counts and ProjectRequestOthers are kept out of the main list because
                    ' the next loop reports them as backup approvals. Example: with Timesheet=3,
                    ' PO=0 and BackupTimeCount=2, approvals gets one node (id "time", count 3), PO
                    ' is skipped for being zero, and BackupTimeCount is skipped here.
                    If col.ColumnName <> "BackupExpenseReport" And col.ColumnName <> "BackupTimeCount" And col.ColumnName <> "ProjectRequestOthers" And col.ColumnName <> "BackupCCCount" _
                        And col.ColumnName <> "BackupMeetingCount" Then
                        node("col") = col.ColumnName
                        ' count holds the raw column value from the row rather than the
                        ' OverrideNull result; the value is positive at this point.
                        node("count") = dr(col.ColumnName)
                        sol.Add(node)
                    End If
                End If
            Next
            ' ToArray turns the ArrayList into a plain object array for the response; an empty
            ' array is stored when no category has a positive count.
            data("approvals") = sol.ToArray

            Dim backupsol As New ArrayList
            ' Second pass over the same row. Only the five backup-related columns are added here,
            ' each with a display label; a node created for any other positive column is
            ' discarded. Continuing the example, BackupTimeCount=2 gives a node with id "butime",
            ' label "Time Sheets" and count 2.
            For Each col As DataColumn In dr.Table.Columns
                If u.OverrideNull(dr(col.ColumnName), 0) > 0 Then
                    Dim node As New ASObject
                    Select Case col.ColumnName
                        ' The BackupTimeCount, ProjectRequestOthers and BackupCCCount nodes set no
                        ' actionKey, unlike BackupExpenseReport and BackupMeetingCount.
                        Case "BackupTimeCount"
                            node("id") = "butime"
                            node("actionID") = "approvals.timesheets.list"
                            node("col") = col.ColumnName
                            node("count") = dr(col.ColumnName)
                            node("label") = "Time Sheets"
                            backupsol.Add(node)
                        Case "BackupExpenseReport"
                            node("id") = "buer"
                            node("actionID") = "approvals.expensereports.list"
                            node("actionKey") = ""
                            node("col") = col.ColumnName
                            node("count") = dr(col.ColumnName)
                            node("label") = "Expense Reports"
                            backupsol.Add(node)
                        Case "ProjectRequestOthers"
                            node("id") = "prreqo"
                            node("actionID") = "approvals.projectrequests.list"
                            node("col") = col.ColumnName
                            node("count") = dr(col.ColumnName)
                            node("label") = "Project Request"
                            backupsol.Add(node)
                        Case "BackupCCCount"
                            node("id") = "bucc"
                            node("actionID") = "approvals.creditcards.list"
                            node("col") = col.ColumnName
                            node("count") = dr(col.ColumnName)
                            node("label") = "Credit Card Charges"
                            backupsol.Add(node)
                        Case "BackupMeetingCount"
                            node("id") = "bumeeting"
                            node("actionID") = "approvals.meetings.list"
                            node("actionKey") = "meeting"
                            node("col") = col.ColumnName
                            node("count") = dr(col.ColumnName)
                            node("label") = "Meetings To Approve"
                            backupsol.Add(node)
                    End Select
                End If
            Next
            data("backupapprovals") = backupsol.ToArray

            ' Reads the preference key "NotiCreditCCC", which is separate from "NotiCreditCC" used
            ' for the approval counts; it falls back to 1, and the credit card section runs
            ' whenever the result is above zero.
            If u.OverrideBlank(preferences("NotiCreditCCC"), 1, "") > 0 Then
                Dim appsession As New AppSession("user", CStr(userKey))
                ' Loads the user's creditCardConnector settings through a new AppSession keyed by
                ' the user key, so that ShowExpenseReportItems can be passed to the count
                ' procedure.
                Dim settings As ASObject = appsession.getSettings(userKey, "creditCardConnector")
                Dim ShowExpenseReportItems As Short = settings("creditCardConnector")("ShowExpenseReportItems")

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                ' The Short setting is widened with CLng before it is passed as a parameter.
                d.AddParameter("@ShowExpenseReportItems", CLng(ShowExpenseReportItems), 0, 0)
                dt = d.ExecuteDataTable("sptCCEntryGLAccountCount")
                ' hasCC stores the procedure's return value, and the returned table is added
                ' separately under "entries".
                data("hasCC") = d.ReturnValue

                data.Add("entries", dt)
            End If

            ' sol2 is created outside the If, so data("rejections") is always assigned: it is an
            ' empty array when NotiShowRejected is off.
            Dim sol2 As New ArrayList
            ' The fallback here is 0, so rejected items are shown only when the user has set
            ' NotiShowRejected to 1.
            If u.OverrideBlank(preferences("NotiShowRejected"), 0, "") = 1 Then
                d.RemoveParameters(False)
                d.AddParameter("@UserKey", userKey, 0, 0)
                ' Uses the same preference keys as the approvals query, minus BackupApprovals,
                ' Quote, report, calendar, deliverable, forecast and tracking-form flags.
                d.AddParameter("@Timesheet", u.OverrideBlank(preferences("NotiTimeSheets"), 1, ""), 0, 0)
                d.AddParameter("@ExpenseReport", u.OverrideBlank(preferences("NotiExpenseReports"), 1, ""), 0, 0)
                d.AddParameter("@PO", u.OverrideBlank(preferences("NotiPurchaseOrders"), 1, ""), 0, 0)
                d.AddParameter("@IO", u.OverrideBlank(preferences("NotiInsertionOrders"), 1, ""), 0, 0)
                d.AddParameter("@BO", u.OverrideBlank(preferences("NotiBroadcastOrders"), 1, ""), 0, 0)
                d.AddParameter("@Voucher", u.OverrideBlank(preferences("NotiVendorInvoices"), 1, ""), 0, 0)
                d.AddParameter("@CreditCard", u.OverrideBlank(preferences("NotiCreditCC"), 1, ""), 0, 0)
                d.AddParameter("@Invoice", u.OverrideBlank(preferences("NotiClientInvoices"), 1, ""), 0, 0)
                d.AddParameter("@Estimate", u.OverrideBlank(preferences("NotiEstimates"), 1, ""), 0, 0)
                d.AddParameter("@ProjectRequest", u.OverrideBlank(preferences("NotiProjectRequests"), 1, ""), 0, 0)
                d.AddParameter("@JE", u.OverrideBlank(preferences("JEEntries"), 1, ""), 0, 0)
                d.AddParameter("@Meeting", u.OverrideBlank(preferences("NotiMeeting"), 1, ""), 0, 0)
                d.AddParameter("@CountOnly", 0, 0, 0)
                d.AddParameter("@ChangeRequest", u.OverrideBlank(preferences("NotiChanges"), 0, ""), 0, 0)
                ' Reuses dr, replacing the approvals row, which the loops above have already
                ' finished reading.
                dr = d.ExecuteDataRow("sptDashboardGetRejected")
                For Each col As DataColumn In dr.Table.Columns
                    If u.OverrideNull(dr(col.ColumnName), 0) > 0 Then
                        Dim node As New ASObject
                        ' The rejected flag lets the client tell these nodes from approval nodes
                        ' that share the same ids, such as "time" or "po".
                        node("rejected") = 1
                        Select Case col.ColumnName
                            Case "Timesheet"
                                node("id") = "time"
                                node("actionID") = "approvals.timesheets.list"
                                node("actionKey") = ""
                            Case "ExpenseReport"
                                node("id") = "er"
                                node("actionID") = "approvals.expensereports.list"
                                node("actionKey") = ""
                            Case "PO"
                                node("id") = "po"
                                node("actionID") = "approvals.purchaseorders.list"
                                node("actionKey") = ""
                            Case "IO"
                                node("id") = "io"
                                node("actionID") = "approvals.insertionorders.list"
                                node("actionKey") = ""
                            Case "BO"
                                node("id") = "bc"
                                node("actionID") = "approvals.broadcastorders.list"
                                node("actionKey") = ""
                            Case "Voucher"
                                node("id") = "vo"
                                node("actionID") = "approvals.vouchers.list"
                                node("actionKey") = ""
                            Case "CreditCard"
                                node("id") = "cc"
                                node("actionID") = "approvals.creditcards.list"
                                node("actionKey") = ""
                            Case "Invoice"
                                node("id") = "inv"
                                node("actionID") = "approvals.invoices.list"
                                node("actionKey") = ""
                            Case "Estimate"
                                node("id") = "est"
                                node("actionID") = "approvals.estimates.list"
                                node("actionKey") = ""
                            Case "ProjectRequest"
                                node("id") = "prreq"
                                node("actionID") = "approvals.projectrequests.list"
                                node("actionKey") = ""
                            Case "ChangeRequest"
                                node("id") = "crreq"
                                node("actionID") = "approvals.changerequests.list"
                                node("actionKey") = ""
                            Case "JE"
                                node("id") = "je"
                                node("actionID") = "approvals.je.list"
                                node("actionKey") = ""
                            ' Meeting is the only rejected category given its own id and actionKey
                            ' ("rejectedMeeting") instead of reusing the approval id "meeting".
                            Case "Meeting"
                                node("id") = "rejectedMeeting"
                                node("actionID") = "approvals.meetings.list"
                                node("actionKey") = "rejectedMeeting"
                        End Select
                        ' Unlike the approvals pass, every positive column here is added with no
                        ' name filter.
                        node("col") = col.ColumnName
                        node("count") = dr(col.ColumnName)
                        sol2.Add(node)
                    End If
                Next
            End If
            data("rejections") = sol2.ToArray

            'unread email
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            ' Fetches unread email log entries; @CountOnly 0 asks for rows rather than a count.
            dt = d.ExecuteDataTable("sptEmailSendLogGetUnread")
            ' ActionDate values are shifted to the user's time zone by timeZoneIndex before
            ' addTable stores the table under "messages", so the client receives the converted
            ' times.
            u.TableToLocalTime(dt, "ActionDate", timeZoneIndex, 0, Nothing)
            addTable(dt, "messages", "")

            'unsubmitted
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            ' Unsubmitted time and meetings each use their own preference keys, both falling back
            ' to 1.
            d.AddParameter("@Timesheet", u.OverrideBlank(preferences("NotiTimeUnsubmitted"), 1, ""), 0, 0)
            d.AddParameter("@Meeting", u.OverrideBlank(preferences("NotiUnsubmittedMeeting"), 1, ""), 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            dr = d.ExecuteDataRow("sptDashboardGetUnsubmitted")
            Dim sol3 As New ArrayList
            For Each col As DataColumn In dr.Table.Columns
                ' As with rejections, any positive column is added; only UnsubmittedTime and
                ' UnsubmittedMeeting receive an id and an actionID.
                If u.OverrideNull(dr(col.ColumnName), 0) > 0 Then
                    Dim node As New ASObject
                    Select Case col.ColumnName
                        Case "UnsubmittedTime"
                            node("id") = "ustime"
                            node("actionID") = "approvals.timesheets.unsubmitted"
                            node("actionKey") = ""
                        Case "UnsubmittedMeeting"
                            ' The unsubmitted meeting node opens the same meetings list as
                            ' approvals, told apart by the actionKey "unsubmittedMeeting".
                            node("id") = "unsubmittedMeeting"
                            node("actionID") = "approvals.meetings.list"
                            node("actionKey") = "unsubmittedMeeting"
                    End Select
                    node("col") = col.ColumnName
                    node("count") = dr(col.ColumnName)
                    sol3.Add(node)
                End If
            Next
            data("unsubmitted") = sol3.ToArray

            'Timers
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CountOnly", 0, 0, 0)
            ' The timer count comes from d.ReturnValue after this call, not from the columns of
            ' the returned row.
            dr = d.ExecuteDataRow("sptDashboardGetTimers")
            ' timers is a single node rather than an array, and it is always set, even when the
            ' count is zero.
            Dim node2 As New ASObject
            node2("col") = "Timers"
            node2("count") = d.ReturnValue
            data("timers") = node2

            ' System messages load only when the preference equals exactly 1; this query, unlike
            ' the others, sends @CountOnly as 1.
            If u.OverrideBlank(preferences("NotiSystemMessages"), 1, "") = 1 Then
                d.RemoveParameters(False)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@CountOnly", 1, 0, 0)
                dt = d.ExecuteDataTable("sptSystemMessageGetOpenDORLEMEX")
                ' The table is added to data under "sysMessages" without local-time conversion,
                ' unlike the email messages above.
                data.Add("sysMessages", dt)
            End If

            ' setResponse is called last so that every key written above is in data when the
            ' response is built.
            Return setResponse()
        End Function

    End Class

End Namespace
