' Handlers that change one employee's settings: preferences, notification choices, GL company
' access, reassignment of the employee's items, billing title and default service. The public
' functions start with initRequest, read their input from parms and return the shared response
' object. The private subs take an already-prepared item, array or key instead of a request. Every
' database step calls RemoveParameters before adding its own parameters, because one parameter
' list on d is shared by all steps. Failures are mostly collected through appendError rather than
' thrown.
Imports GALTEVIO.Framework
Imports WJAPI
Imports Google.Dfa
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin

    Partial Public Class Employee
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Does nothing when item is Nothing. Any exception, such as a bad field value, is caught
        ''' and recorded through appendError, so the caller sees no throw. A negative return value
        ''' from sptUserPreferenceUpdate is also recorded as an error.
        ''' </summary>
        Private Sub updatePreferences(ByVal item As ASObject, ByVal key As Long)
            If item IsNot Nothing Then
                Try
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", key)
                    d.AddParameter("@TimesheetRequired", u.OverrideBlank(item("TimesheetRequired"), 0, ""))
                    ' The seven daily hour values and MinHoursPerWeek go through AddParameterDec
                    ' with a trailing 2, while the flag fields use AddParameter and pass an
                    ' integer 0 instead of 0.0.
                    d.AddParameterDec("@HoursMonday", u.OverrideBlank(item("HoursMonday"), 0.0, "", 2))
                    d.AddParameterDec("@HoursTuesday", u.OverrideBlank(item("HoursTuesday"), 0.0, "", 2))
                    d.AddParameterDec("@HoursWednesday", u.OverrideBlank(item("HoursWednesday"), 0.0, "", 2))
                    d.AddParameterDec("@HoursThursday", u.OverrideBlank(item("HoursThursday"), 0.0, "", 2))
                    d.AddParameterDec("@HoursFriday", u.OverrideBlank(item("HoursFriday"), 0.0, "", 2))
                    d.AddParameterDec("@HoursSaturday", u.OverrideBlank(item("HoursSaturday"), 0.0, "", 2))
                    d.AddParameterDec("@HoursSunday", u.OverrideBlank(item("HoursSunday"), 0.0, "", 2))
                    d.AddParameter("@RequireMinimumHours", u.OverrideBlank(item("RequireMinimumHours"), 0, ""))
                    d.AddParameter("@RequireMinHoursPerWeek", u.OverrideBlank(item("RequireMinHoursPerWeek"), 0, ""))
                    d.AddParameterDec("@MinHoursPerWeek", u.OverrideBlank(item("MinHoursPerWeek"), 0.0, "", 2))
                    d.ExecNonQuery("sptUserPreferenceUpdate")
                    If d.ReturnValue < 0 Then appendError("There was an error updating Preferences")
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Saves one notification setting for the user in parms("UserKey") and writes an event
        ''' describing the change. The stored values are read first because the log text comes from
        ''' comparing them with the submitted ones.
        ''' </summary>
        Function updateNotifications(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Access is denied only when the caller has neither adminemployee nor admineditlogin.
            ' VB's And evaluates both hasRight calls, unlike AndAlso.
            If Not hasRight("adminemployee", True) And Not hasRight("admineditlogin", True) Then Return setResponseAccessDenied()

            'get data package
            packageSetup(data, "", "", "UseGLCompany", "adminEmployees", "")

            Dim item As New ASObject
            Dim notificationID As String = u.OverrideBlank(parms("notification")("NotificationID"))
            Dim key As Long = u.OverrideBlank(parms("UserKey"), 0, "")
            Dim logText As String = ""
            Dim dt As DataTable
            Dim valueOriginal As Integer = 0
            Dim value2Original As Integer = 0
            Dim value3Original As String = ""
            Dim selectedOriginal As Integer = 0

            'Get the old value for the notification
            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            dt = d.ExecuteDataTable("sptUserNotificationGetList")
            ' Scans every row rather than stopping at the first match, so if several rows share
            ' the NotificationID the last one supplies the original values. selectedOriginal is
            ' never reset to 0 inside the loop. When no row matches, the originals stay 0, 0, ""
            ' and 0.
            For i = 0 To dt.Rows.Count - 1
                If (dt.Rows(i)("NotificationID") = notificationID) Then
                    valueOriginal = u.OverrideBlank(dt.Rows(i)("Value"), 0, "")
                    value2Original = u.OverrideBlank(dt.Rows(i)("Value2"), 0, "")
                    value3Original = u.OverrideBlank(dt.Rows(i)("Value3"), "")
                    If (u.OverrideBlank(dt.Rows(i)("UserKey"), 0, "") = key) Then
                        selectedOriginal = 1
                    End If

                End If
            Next

            'Update the notification
            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            d.AddParameter("@NotificationID", parms("notification")("NotificationID"))
            d.AddParameter("@Value", u.DBValue(parms("notification")("Value")))
            d.AddParameter("@Value2", u.DBValue(parms("notification")("Value2")))
            d.AddParameter("@Value3", u.DBValue(parms("notification")("Value3")))
            d.AddParameter("@Selected", u.OverrideNull(parms("notification")("Selected"), 0))
            d.ExecNonQuery("sptUserNotificationUpdate")

            ' The event is logged only when sptUserNotificationUpdate did not return a negative
            ' value.
            If d.ReturnValue < 0 Then
                appendError("There was an error updating notifications")
            Else
                ' Example: the notification was on (selectedOriginal 1) and Selected 0 is
                ' submitted, giving "Turned Off Notification: <name>". A change from 0 to 1 gives
                ' "Turned On". Any other combination falls through to the value comparison.
                If (selectedOriginal = 1 And u.OverrideNull(parms("notification")("Selected"), 0) = 0) Then
                    logText = "Turned Off Notification: " & parms("notification")("NotificationName")
                ElseIf (selectedOriginal = 0 And u.OverrideBlank(parms("notification")("Selected"), 0, "") = 1) Then
                    logText = "Turned On Notification: " & parms("notification")("NotificationName")
                Else
                    ' Example: original Value 5 and submitted Value 7, with Value2 and Value3
                    ' unchanged, gives "Updated Notification: <name> - Updated Value: <ValueText>;
                    ' ". If no value differs, only the prefix is logged. Value and Value2 are
                    ' compared as numbers with a 0 fallback, and Value3 as a string with an empty
                    ' fallback.
                    logText = logText & "Updated Notification: " & parms("notification")("NotificationName") & " - "
                    If (Not u.OverrideBlank(parms("notification")("Value"), 0, "") = valueOriginal) Then
                        logText = logText & "Updated Value: " & parms("notification")("ValueText") & "; "
                    End If
                    If (Not u.OverrideBlank(parms("notification")("Value2"), 0, "") = value2Original) Then
                        logText = logText & "Updated Value2: " & parms("notification")("Value2Text") & "; "
                    End If
                    If (u.OverrideBlank(parms("notification")("Value3"), "") <> value3Original) Then
                        logText = logText & "Updated Value3: " & parms("notification")("Value3Text") & "; "
                    End If
                End If

                ' The event is recorded against key, the employee being edited, not the caller's
                ' userKey.
                f.LogEvent(companyKey, userKey, "Admin Employees", key, "Updated a Notification", 0, logText, f.GetUserName(key))

            End If

            ' The key map is filled even when the update failed. OldKey and NewKey are both the
            ' NotificationID, so a client mapping old keys to new ones sees no change.
            response("key") = u.OverrideBlank(parms("notification")("NotificationID"))
            item("OldKey") = u.OverrideBlank(parms("notification")("NotificationID"))
            item("NewKey") = u.OverrideBlank(parms("notification")("NotificationID"))
            response("keyMap") = item

            Return response
        End Function

        ''' <summary>
        ''' Copies one user's notification settings to another in a single
        ''' sptUserNotificationUpdateCopy call. Exceptions and negative return values are recorded
        ''' through appendError, not thrown.
        ''' </summary>
        Private Sub updateNotificationsCopy(ByVal copyFromUserKey As Long, ByVal copyToUserKey As Long)
            Try
                d.RemoveParameters()
                d.AddParameter("@CopyFromUserKey", copyFromUserKey)
                d.AddParameter("@CopyToUserKey", copyToUserKey)
                d.ExecNonQuery("sptUserNotificationUpdateCopy")
                If d.ReturnValue < 0 Then appendError("There was an error updating notifications")
            Catch ex As Exception
                appendError(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Replaces the user's GL company access: all existing rows are deleted, then one row is
        ''' inserted for each item whose Selected is 1. Passing Nothing leaves access unchanged. An
        ''' empty array still runs the delete, so it removes all access.
        ''' </summary>
        Private Sub updateGLCompanies(ByVal items As Array, ByVal key As Long)
            If items Is Nothing Then Exit Sub

            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            ' The delete sits outside the Try, so an exception here propagates to the caller
            ' instead of going to appendError.
            d.ExecNonQuery("sptUserGLCompanyAccessDelete")

            Try
                ' An exception partway through stops the loop. Rows inserted before it remain and
                ' later selected companies are not added, while the delete has already run.
                For i As Long = 0 To items.Length - 1
                    Dim item As ASObject = items(i)
                    If item("Selected") = 1 Then
                        d.RemoveParameters()
                        d.AddParameter("@UserKey", key)
                        d.AddParameter("@GLCompanyKey", item("GLCompanyKey"))
                        d.ExecNonQuery("sptUserGLCompanyAccessInsert")
                    End If
                Next i
            Catch ex As Exception
                appendError(ex.Message)
            End Try

        End Sub

        'Reassign Checked Items To
        Public Function reassignUserItems(ByVal request As ASObject) As ASObject
            ' Moves the categories ticked in parms("options") from the employee in
            ' parms("employeeKey") to AssignCheckedItemsToKey. Each chk flag switches one category
            ' on or off for sptUserReassignItems.
            If Not initRequest(request) Then Return response

            Dim item As ASObject = parms("options")

            ' This local userKey hides the class-level userKey, so @UserKey here is the employee
            ' whose items are moved, not the caller.
            Dim userKey As Long = u.OverrideBlank(parms("employeeKey"), 0, "")

            Try
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@UpdateToUserKey", u.OverrideBlank(item("AssignCheckedItemsToKey"), 0, ""))
                d.AddParameter("@UpdateTimeApprover", u.OverrideBlank(item("chkTimeApprover"), 0, ""))
                d.AddParameter("@UpdateBackupApprover", u.OverrideBlank(item("chkBackupApprover"), 0, ""))
                d.AddParameter("@UpdateExpenseApprover", u.OverrideBlank(item("chkExpenseApprover"), 0, ""))
                d.AddParameter("@UpdateCreditCardApprover", u.OverrideBlank(item("chkCreditCardApprover"), 0, ""))
                d.AddParameter("@UpdatePrivateReports", u.OverrideBlank(item("chkPrivateReports"), 0, ""))
                d.AddParameter("@UpdatePublicMeetings", u.OverrideBlank(item("chkPublicMeetings"), 0, ""))
                d.AddParameter("@UpdatePersonalCalendar", u.OverrideBlank(item("chkPersonalCalendar"), 0, ""))
                d.AddParameter("@UpdateApprovals", u.OverrideBlank(item("chkApprovals"), 0, ""))
                d.AddParameter("@ResetOrderLimits", u.OverrideBlank(item("chkResetOrderLimits"), 0, ""))
                d.AddParameter("@UpdateAssignments", u.OverrideBlank(item("chkAssignments"), 0, ""))
                d.AddParameter("@UpdateTemplates", u.OverrideBlank(item("chkTemplates"), 0, ""))
                d.AddParameter("@UpdateTypes", u.OverrideBlank(item("chkTypes"), 0, ""))
                d.AddParameter("@UpdateForms", u.OverrideBlank(item("chkForms"), 0, ""))
                d.AddParameter("@UpdateProjectRequestDefinitions", u.OverrideBlank(item("chkProjectRequestDefinitions"), 0, ""))
                d.AddParameter("@UpdateProjectManagement", u.OverrideBlank(item("chkProjectManagement"), 0, ""))
                d.AddParameter("@UpdateContactManagement", u.OverrideBlank(item("chkContactManagement"), 0, ""))
                d.AddParameter("@UpdateTeamsList", u.OverrideBlank(item("chkTeamLists"), 0, ""))
                d.AddParameter("@UpdateScheduleReports", u.OverrideBlank(item("chkScheduledReports"), 0, ""))
                d.AddParameter("@UpdateSupervisor", u.OverrideBlank(item("chkSupervisor"), 0, ""))
                d.AddParameter("@UpdateScheduledTransactions", u.OverrideBlank(item("chkScheduledTransactions"), 0, ""))
                ' The return value of sptUserReassignItems is not examined. Only exceptions reach
                ' appendError before setResponse builds the reply.
                d.ExecNonQuery("sptUserReassignItems")

            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return setResponse()

        End Function

        Function updateBillingTitle(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim item As ASObject = parms("options")

            ' The local userKey is the employee being changed. Me.userKey is used below to pass
            ' the caller separately as @UserKey.
            Dim userKey As Long = u.OverrideBlank(item("UserKey"), 0, "")

            Try
                d.RemoveParameters()
                d.AddParameter("@UserKey", Me.userKey)
                d.AddParameter("@ActionOnUserKey", userKey)
                d.AddParameter("@TitleKey", u.OverrideBlank(item("TitleKey"), 0, ""))
                d.AddParameter("@UpdateEntries", u.OverrideBlank(item("UpdateEntries"), 0, ""))
                d.AddParameter("@StartDate", item("StartDate"))
                d.AddParameter("@EndDate", item("EndDate"))
                d.ExecNonQuery("sptUserTitleUpdate")
                ' Known return codes reach appendError as the bare code text, so the client must
                ' turn them into messages. Any other return value, including 0, adds no error.
                Select Case d.ReturnValue
                    Case -1 : appendError("-1") 'error
                    Case -2 : appendError("-2") 'error: end date (updatedateto) must be after start date (updatedatefrom)
                    Case 1 : appendError("1") 'error: invalid timesheet header
                    Case 2 : appendError("2") 'error: invalid user
                End Select

            Catch ex As Exception
                appendError(ex.Message)
            End Try

            'Get new billing title
            Dim query As String
            Dim dr As DataRow

            'Get billing title
            query = "select u.TitleKey, t.TitleName "
            ' The title is read back even if the update failed, so the client receives whatever
            ' TitleKey is currently stored. The left join keeps the user row when TitleKey matches
            ' no title, and TitleName then falls back to an empty string. userKey is a Long, so
            ' the concatenation always yields a numeric literal.
            query += " from tUser u (nolock) "
            query += " left join tTitle t (nolock) on u.TitleKey = t.TitleKey "
            query += " where u.UserKey = " & userKey
            d.RemoveParameters()
            dr = d.ExecuteDataRow(CommandType.Text, query)
            ' If no user row is found, TitleKey and TitleName are left out of the response.
            If d.Populated Then
                response("TitleKey") = u.OverrideNull(dr("TitleKey"), 0)
                response("TitleName") = u.OverrideNull(dr("TitleName"), "")
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Follows the same shape as updateBillingTitle, but sends the default service and
        ''' department to sptUserUpdateService, then returns the stored default service. StartDate
        ''' and EndDate are passed straight from options without conversion.
        ''' </summary>
        Function updateTimeEntries(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim item As ASObject = parms("options")

            Dim userKey As Long = u.OverrideBlank(item("UserKey"), 0, "")

            Try
                d.RemoveParameters()
                d.AddParameter("@UserKey", Me.userKey)
                d.AddParameter("@ActionOnUserKey", userKey)
                d.AddParameter("@ServiceKey", u.OverrideBlank(item("DefaultServiceKey"), 0, ""))
                d.AddParameter("@DepartmentKey", u.OverrideBlank(item("DepartmentKey"), 0, ""))
                d.AddParameter("@StartDate", item("StartDate"))
                d.AddParameter("@EndDate", item("EndDate"))
                d.ExecNonQuery("sptUserUpdateService")
                ' Unlike updateBillingTitle, there is no case for return code 1. Any unlisted code
                ' adds no error.
                Select Case d.ReturnValue
                    Case -1 : appendError("-1") 'error
                    Case -2 : appendError("-2") 'error: end date (updatedateto) must be after start date (updatedatefrom)
                    Case 2 : appendError("2") 'error: invalid user
                End Select

            Catch ex As Exception
                appendError(ex.Message)
            End Try

            'Get new default service
            Dim query As String
            Dim dr As DataRow

            ' The service Description is aliased as ServiceDescription, the name the response
            ' uses. Through the left join, a user with no matching service gets an empty
            ' description.
            query = "select u.DefaultServiceKey, s.Description as ServiceDescription "
            query += " from tUser u (nolock) "
            query += " left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey "
            query += " where u.UserKey = " & userKey
            d.RemoveParameters()
            dr = d.ExecuteDataRow(CommandType.Text, query)
            If d.Populated Then
                response("DefaultServiceKey") = u.OverrideNull(dr("DefaultServiceKey"), 0)
                response("ServiceDescription") = u.OverrideNull(dr("ServiceDescription"), "")
            End If

            Return setResponse()

        End Function

    End Class

End Namespace
