' Server-side handlers for a shared class: saving a user's theme, counting pending notifications
' and calendar reminders, marking, searching and loading logged messages, and returning blockout
' days. Each public handler first calls initRequest and returns the existing response if it fails.
' It then runs queries through the shared data object d, clearing its parameters before each call.
' Results go into the shared data collection, and setResponse returns them. The private
' getBlockoutDays helper fills data for loadBlockoutDays.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.CommonFunctions
Imports GALTEVIO.Framework.Logger



Namespace WJAPP.Modules.Common
Partial Public Class Common
    Inherits RemoteObjectHandler

    '--- Theme Update ----------------------------------------------------------------------
    Public Function updateBrainThemes(ByVal request As ASObject) As ASObject

        ' If initialization fails, the prepared response is returned as is and no query runs.
        If Not initRequest(request, True) Then Return response

        ' d is shared by every handler, so parameters left from an earlier call are cleared before
        ' new ones are added.
        d.RemoveParameters()
        d.AddParameter("@userKey", userKey)
        ' A missing themeKey falls back to 1.
        d.AddParameter("@themeKey", u.OverrideNull(parms.Item("themeKey"), 1))

        ' The parameterized update touches only the calling user's row.
        Dim sql As String = "Update tUser Set Theme = @themeKey "
        sql &= "Where UserKey = @userKey"
        d.ExecNonQuery(CommandType.Text, sql)

        Return setResponse()

    End Function

    '--- Notifications --------------------------------------------------------------------
    Public Function getNotificationCount(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        ' When the AdminSite app setting is 1, the response is returned without any count. A blank
        ' setting is treated as 0.
        If u.OverrideBlank(u.GetAppSetting("AdminSite"), 0) = 1 Then Return setResponse()

        ' If calendarReminderOnly is true, this whole block is skipped, so data gets no "count"
        ' entry.
        If Not u.OverrideBlank(parms.Item("calendarReminderOnly"), False) Then
            ' packageSetup places the myNotifications settings under data("init")("session"), and
            ' the next line reads them from there.
            packageSetup(data, , , , "myNotifications")
            Dim settings As ASObject = data.Item("init")("session")("myNotifications")

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            ' A blank setting defaults to 1, meaning included. The exceptions are Forecast,
            ' ChangeRequest and TrackingForms, which default to 0, and Quote, which is always 0.
            d.AddParameter("@Timesheet", u.OverrideBlank(settings.Item("NotiTimeSheets"), 1))
            d.AddParameter("@ExpenseReport", u.OverrideBlank(settings.Item("NotiExpenseReports"), 1))
            d.AddParameter("@BackupApprovals", u.OverrideBlank(settings.Item("NotiBackupApprovals"), 1))
            d.AddParameter("@PO", u.OverrideBlank(settings.Item("NotiPurchaseOrders"), 1))
            d.AddParameter("@IO", u.OverrideBlank(settings.Item("NotiInsertionOrders"), 1))
            d.AddParameter("@BO", u.OverrideBlank(settings.Item("NotiBroadcastOrders"), 1))
            d.AddParameter("@Quote", 0)
            d.AddParameter("@Voucher", u.OverrideBlank(settings.Item("NotiVendorInvoices"), 1))
            d.AddParameter("@CreditCard", u.OverrideBlank(settings.Item("NotiCreditCC"), 1))
            d.AddParameter("@Invoice", u.OverrideBlank(settings.Item("NotiClientInvoices"), 1))
            d.AddParameter("@Estimate", u.OverrideBlank(settings.Item("NotiEstimates"), 1))
            d.AddParameter("@ProjectRequest", u.OverrideBlank(settings.Item("NotiProjectRequests"), 1))
            d.AddParameter("@BWReview", u.OverrideBlank(settings.Item("NotiBillingToReview"), 1))
            d.AddParameter("@BWApprove", u.OverrideBlank(settings.Item("NotiBillingToApprove"), 1))
            d.AddParameter("@MyCal", u.OverrideBlank(settings.Item("NotiMyMeetings"), 1))
            d.AddParameter("@OtherCal", u.OverrideBlank(settings.Item("NotiOthersMeetings"), 1))
            d.AddParameter("@Deliverable", u.OverrideBlank(settings.Item("NotiDeliverables"), 1))
            d.AddParameter("@Forecast", u.OverrideBlank(settings.Item("NotiForecasts"), 0))
            d.AddParameter("@ChangeRequest", u.OverrideBlank(settings.Item("NotiChanges"), 0))
            d.AddParameter("@TrackingForms", u.OverrideBlank(settings.Item("NotiTrackingForms"), 0))
            d.AddParameter("@Meeting", u.OverrideBlank(settings.Item("NotiMeeting"), 1))
            d.AddParameter("@CountOnly", 1)
            ' With CountOnly set to 1, the total is read from d.ReturnValue straight after the
            ' call, not from a result set.
            d.ExecNonQuery("sptDashboardGetApprovals")
            Dim count As Long = d.ReturnValue

            ' Credit card connector entries are added when NotiCreditCCC is blank or positive.
            ' Their count is the number of rows the procedure returns.
            If u.OverrideBlank(settings.Item("NotiCreditCCC"), 1) > 0 Then
                Dim connManager As New AppSession("user", userKey)
                Dim cc As ASObject = connManager.getSettings(userKey, "creditCardConnector")
                ' ShowExpenseReportItems comes from the user's creditCardConnector settings loaded
                ' through AppSession.
                Dim ShowExpenseReportItems As Short = cc.Item("creditCardConnector")("ShowExpenseReportItems")
                d.RemoveParameters()

                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@ShowExpenseReportItems", ShowExpenseReportItems)

                dt = d.ExecuteDataTable("sptCCEntryGLAccountCount")

                If d.Populated Then
                    count += dt.Rows.Count
                End If


            End If

            ' Rejected items are counted only when NotiShowRejected is exactly 1, and it defaults
            ' to 0. This call passes fewer item types than the approvals call.
            If u.OverrideBlank(settings.Item("NotiShowRejected"), 0) = 1 Then
                d.RemoveParameters()

                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Timesheet", u.OverrideBlank(settings.Item("NotiTimeSheets"), 1))
                d.AddParameter("@ExpenseReport", u.OverrideBlank(settings.Item("NotiExpenseReports"), 1))
                d.AddParameter("@PO", u.OverrideBlank(settings.Item("NotiPurchaseOrders"), 1))
                d.AddParameter("@IO", u.OverrideBlank(settings.Item("NotiInsertionOrders"), 1))
                d.AddParameter("@BO", u.OverrideBlank(settings.Item("NotiBroadcastOrders"), 1))
                d.AddParameter("@Voucher", u.OverrideBlank(settings.Item("NotiVendorInvoices"), 1))
                d.AddParameter("@CreditCard", u.OverrideBlank(settings.Item("NotiCreditCC"), 1))
                d.AddParameter("@Invoice", u.OverrideBlank(settings.Item("NotiClientInvoices"), 1))
                d.AddParameter("@Estimate", u.OverrideBlank(settings.Item("NotiEstimates"), 1))
                d.AddParameter("@ProjectRequest", u.OverrideBlank(settings.Item("NotiProjectRequests"), 1))
                d.AddParameter("@CountOnly", 1)
                d.AddParameter("@ChangeRequest", u.OverrideBlank(settings.Item("NotiChanges"), 0))
                d.ExecNonQuery("sptDashboardGetRejected")
                count += d.ReturnValue
            End If

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CountOnly", 1)
            ' Unread messages are counted from the TotalCount column of the single returned row. A
            ' null value adds 0.
            Dim row1 As DataRow = d.ExecuteDataRow("sptEmailSendLogGetUnread")
            count += u.OverrideNull(row1.Item("TotalCount"), 0)

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Timesheet", u.OverrideBlank(settings.Item("NotiTimeUnsubmitted"), 1))
            d.AddParameter("@CountOnly", 1)
            ' The returned row is ignored, and only the procedure's return value is added.
            d.ExecuteDataRow("sptDashboardGetUnsubmitted")
            count += d.ReturnValue

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CountOnly", 1)
            d.ExecuteDataRow("sptDashboardGetTimers")
            count += d.ReturnValue

            ' For example, 3 approvals, 2 card rows, rejected counting off, 4 unread messages, 1
            ' unsubmitted timesheet and 0 timers give a count of 10.
            data.Item("count") = count

        End If

        ' notificationCountOnly stops here, so the reminder lookup is skipped.
        If u.OverrideBlank(parms.Item("notificationCountOnly"), False) Then Return setResponse()

        ' Any exception in the reminder lookup is caught and discarded, so the response still goes
        ' out with whatever data has been set so far.
        Try
            ' -1 means the caller sent no value. In that case the stored CalendarReminder is used,
            ' and null becomes 0. If no user row is found, the value stays -1.
            Dim remind As Integer = u.OverrideBlank(parms.Item("calendarReminder"), -1)
            If remind = -1 Then
                Dim row As DataRow = f.GetUserRow(userKey)
                If row IsNot Nothing Then
                    remind = u.OverrideNull(row.Item("CalendarReminder"), 0)
                End If
            End If
            data.Item("calendarReminder") = remind
            ' The reminder list is loaded only for modes 0 and 2.
            If remind = 0 Or remind = 2 Then data.Item("reminderList") = loadMeetingReminders()

        Catch ex As Exception

        End Try

        Return setResponse()

    End Function
    ''' <summary>
    ''' Fills data with blockout days from the ListManager for a window running from one day after a
    ''' year ago to one day before five years ahead.
    ''' </summary>
    Private Sub getBlockoutDays(Optional ByVal companyOnly As Boolean = False)

        Dim listManager As New ListManager
        Dim r As BlockoutDays

        With listManager
            .companyKey = companyKey
            .userKey = userKey
            r = .getBlockOutOnScheduleAll(companyOnly, True, Nothing, Today.AddYears(-1).AddDays(1), Today.AddYears(5).AddDays(-1), True, "Common/getBlockoutDays", 0)
        End With

        ' cacheStatus and blockoutCache are passed through unchanged from the BlockoutDays result.
        data.Item("cacheStatus") = r.cacheStatus
        data.Item("blockoutDays") = r.blockoutCache
        ' The expiry is two hours from now, expressed in the user's local time through
        ' timeZoneIndex.
        data.Item("blockoutDaysExpire") = u.ToLocalTime(Now.ToUniversalTime.AddHours(2), timeZoneIndex)

    End Sub

    '--- Messages ------------------------------------------------------------------------
    Public Function clearMessages(request As ASObject) As ASObject

        ' Marks logged messages as read for the caller. A blank key is sent as 0.
        If Not initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@Type", parms.Item("type"))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ActionDate", u.DBValue(parms.Item("date")))
        d.AddParameter("@EmailSendLogKey", u.OverrideBlank(parms.Item("key"), 0))
        d.ExecNonQuery("sptEmailSendLogMarkRead")

        Return setResponse()

    End Function
    Public Function searchMessages(request As ASObject) As ASObject

        ' Searches the caller's logged messages by text and by an optional date range.
        If Not initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@SearchText", u.DBValue(parms.Item("searchText")))
        d.AddParameter("@StartDate", u.DBValue(parms.Item("StartDate")))
        d.AddParameter("@EndDate", u.DBValue(parms.Item("EndDate")))

        ' ActionDate values are converted to the user's local time before the table is added under
        ' "messages".
        addTable(u.TableToLocalTime(d.ExecuteDataTable("sptEmailSendLogSearchRead"), "ActionDate", timeZoneIndex), "messages")

        Return setResponse()

    End Function
    Public Function loadMessage(request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response
        ' Loading a single message needs the adminViewLog right. The lookup is scoped by
        ' companyKey rather than by the calling user.
        If Not hasRight("adminViewLog") Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@EmailSendLogKey", u.DBValue(parms.Item("EmailSendLogKey")))

        data.Item("message") = d.ExecuteASObject("sptEmailSendLogGetMessage")
        ' ActionDate and SentDate in the returned object are converted to the user's local time.
        u.ASObjectToLocalTime(data.Item("message"), "ActionDate,SentDate", timeZoneIndex)

        Return setResponse()

    End Function

    '--  Blockout days
    Public Function loadBlockoutDays(request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        ' companyOnly defaults to False and is sent back in data so the caller can see which scope
        ' was used.
        Dim companyOnly As Boolean = u.OverrideBlank(parms.Item("companyOnly"), False)
        getBlockoutDays(companyOnly)
        data.Item("companyOnly") = companyOnly

        Return setResponse()

    End Function

End Class
End Namespace
