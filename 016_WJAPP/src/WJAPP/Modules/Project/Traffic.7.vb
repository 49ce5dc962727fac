' Builds per-person schedule detail for a list of staff, using one combined schedule query and
' then splitting its result by user. getStaffDetail first resolves each requested user key and
' checks access for it. It then makes a single getStaffSchedule call on a separate Traffic
' instance, with a filter built from the request parameters. Next it walks every staff entry,
' copying the rows that belong to that user into lists on the entry. It also runs one stored
' procedure per user and reads that user's session settings. Grid definitions and phase timings go
' onto the shared response. DateComparer orders objects by their parsed EventStart value.
Imports WJFramework
Imports Google.DFA.LinkDFA
Imports System.Web
Imports System.Math
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports System.Web.Script.Serialization

Namespace WJAPP.Modules.Project
    Partial Public Class Traffic
        Inherits RemoteObjectHandler

        'Gets the data for for one or more staff. When more than one user key is passed in, 
        'the indicidual data is returned per user
        Function getStaffDetail(ByVal request As ASObject) As ASObject
            ' Each debug timing is (endTime.Ticks - startTime.Ticks) / 10000000, which gives
            ' seconds because a tick is 100 ns; 25,000,000 ticks reports 2.5. startTime is reset
            ' after each phase so each value covers one phase.
            Dim startTime As DateTime = Now
            Dim endTime As DateTime
            ' When initialisation fails, the response as it stands is returned and nothing below
            ' runs.
            If Not initRequest(request) Then Return response

            'Input Parameters
            Dim staff As Array = CType(parms.Item("staff"), Array)

            'Declare variables
            Dim uk As Long
            ' The nested request carries the caller's company and user keys, so the schedule call
            ' runs for the same caller.
            Dim roReq As New RemoteObjectRequest(companyKey, userKey)
            ' The schedule call goes through its own Traffic instance, and its result comes back
            ' as roResp.
            Dim traffic As New Traffic
            Dim roResp As ASObject
            ' Pipe-delimited key list sent to the schedule call; for staff keys 12 and 15 it ends
            ' up as "12|15".
            Dim userKeys As String = ""
            ' When this is nonzero, tasks whose hours come back as zero are still returned.
            Dim showAssignmentZeroAllocated As Long = OverrideBlank(parms.Item("showAssignmentZeroAllocated"), 0, "")
            'If we are coming from Resource Manager Detail, we use the selectedUserKey parameter to pass thru one user
            Dim usefilter As New ASObject
            usefilter.Item("StartDate") = parms.Item("startDate")
            usefilter.Item("EndDate") = parms.Item("endDate")
            usefilter.Item("DepartmentKey") = parms.Item("departmentKey")
            usefilter.Item("OfficeKey") = parms.Item("officeKey")
            usefilter.Item("GLCompanyKey") = OverrideBlank(parms.Item("glCompanyKey"), 0, "")
            usefilter.Item("ServiceKey") = parms.Item("serviceKey")
            ' Defaults to -1; any value <= 0 means the staff array, not a single user, decides who
            ' is queried.
            Dim selectedUserKey As Long = OverrideBlank(parms.Item("selectedUserKey"), -1, "")
            usefilter.Item("PredecessorsComplete") = OverrideBlank(parms.Item("PredecessorsComplete"), 0, "")
            usefilter.Item("ExcludeZeroHourTasks") = 0
            ' When no user is selected, this carries the -1 default.
            usefilter.Item("AssignedUserKey") = selectedUserKey
            usefilter.Item("loadBuckets") = True
            Dim loadBucketsForTasksExceedingRange As Boolean = OverrideBlank(parms.Item("loadBuckets"), False, "")

            'if we are doing only one user, skip the loop that builds userkey list.
            If selectedUserKey <= 0 Then
                'Loop through the staff submitted and make an array of userkeys
                For Each us As ASObject In staff
                    ' A blank UserKey becomes 0; -1 stands for the calling user and is replaced
                    ' below.
                    uk = OverrideBlank(us.Item("UserKey"), 0)

                    'If UserKey is -1, set uk to userKey.
                    If uk = -1 Then
                        uk = userKey
                        ' Writing the resolved key back lets later row matching compare against a
                        ' real key.
                        us.Item("UserKey") = uk
                    End If

                    'Check non-groupware access
                    If checkAccess("tUser", uk) = False Then Return setResponseAccessDenied()

                    ' Any staff entry failing the access check ends the whole call with access
                    ' denied, even if earlier entries passed.
                    userKeys &= uk.ToString & "|"
                Next
                ' Strips the trailing separator, "12|15|" becomes "12|15"; with an empty staff
                ' array userKeys stays "".
                If userKeys.EndsWith("|") Then userKeys = userKeys.Remove(userKeys.Length - 1)
            Else
                'Check non-groupware access for the selected user and the staff whose details are returned
                If checkAccess("tUser", selectedUserKey) = False Then Return setResponseAccessDenied()
                ' In this branch userKeys stays empty, so the query is driven by AssignedUserKey;
                ' the staff entries are still checked because their details are returned.
                For Each us As ASObject In staff
                    uk = OverrideBlank(us.Item("UserKey"), 0)
                    ' The resolved key is not written back here; that happens in the result loop.
                    If uk = -1 Then uk = userKey
                    If checkAccess("tUser", uk) = False Then Return setResponseAccessDenied()
                Next
            End If

            'Set init timing variables
            dba.AutoCloseConnection = False
            ' With auto-close off, the connection stays open for the repeated per-user status
            ' queries below; stale parameters on the shared dba are cleared first.
            dba.RemoveParameters()
            endTime = Now
            response.Item("debugSUMInitStaffDetail") = (endTime.Ticks - startTime.Ticks) / 10000000
            startTime = Now

            'Get the staffs' schedules

            usefilter.Item("UserKeys") = userKeys
            ' The request object is cleared so only the parameters added here reach
            ' getStaffSchedule.
            roReq.clearParams()
            roReq.addParam("Filter", usefilter)
            roReq.addParam("InvalidSlots", True)
            roReq.addParam("skipTime", False)
            roReq.addParam("skipUsers", True)
            roReq.addParam("skipRoles", True)
            roReq.addParam("loadBuckets", True) 'loading the buckets in the next call we minimize the number of calls
            roReq.addParam("includeTaskUserStatus", True)
            roReq.addParam("includeCompletedTasks", True)   ' Always Return Completed Status Tasks
            roReq.addParam("includePastTasks", True)   ' include tasks that are complete, but end before the query range.
            roReq.addParam("application", OverrideBlank(parms.Item("application")))
            ' One call fetches rows for all requested users; the loop below partitions them by
            ' UserKey.
            roResp = traffic.getStaffSchedule(roReq)
            response.Item("roTimings") = roResp.Item("timings")

            endTime = Now
            response.Item("debugSUMCallStaffSchedule") = (endTime.Ticks - startTime.Ticks) / 10000000
            startTime = Now

            ' On an error from the schedule call, staff entries are returned without a data item.
            If Not responseErrorsExist(roResp) Then
                For Each us As ASObject In staff
                    ' Fresh lists per staff member, so each entry only holds its own rows.
                    Dim calEvents As New ArrayList
                    Dim tasks As New ArrayList
                    Dim timeEvents As New ArrayList
                    Dim bucketTasks As New ArrayList
                    Dim daySlots As New ArrayList
                    Dim trafficTime As New ArrayList
                    Dim blockoutDays As New ArrayList
                    ' Rows are matched against us.Item("UserKey"), which is replaced with the
                    ' resolved key here.
                    uk = OverrideBlank(us.Item("UserKey"), 0)
                    ' Same -1 rule as above; the entry's key must be resolved before rows are
                    ' compared with it.
                    If uk = -1 Then uk = userKey
                    us.Item("UserKey") = uk

                    'Get the Task User Statuses for the user
                    dba.RemoveParameters()
                    ' The user key is passed both as the entity key and as the user, with
                    ' ReturnAll 0.
                    dba.AddParameter("@EntityKey", uk)
                    dba.AddParameter("@Entity", "user")
                    dba.AddParameter("@UserKey", uk)
                    dba.AddParameter("@ReturnAll", 0)
                    ' This is a separate database round trip for every staff member.
                    us.Item("taskUserStatus") = getArrayFromDataTable(dba.ExecuteDataTable("sptTaskUserStatusLoadDefaults"))

                    'Separate tasks
                    If roResp.Item("data").Item("trafficTasks") IsNot Nothing AndAlso _
                                roResp.Item("data").Item("trafficTasks").Item("rows") IsNot Nothing Then
                        ' The full task row set is scanned once per staff member.
                        For Each trafficTask As ASObject In roResp.Item("data").Item("trafficTasks").Item("rows")
                            'do all the tasks
                            If trafficTask.Item("UserKey") = us.Item("UserKey") Then
                                If showAssignmentZeroAllocated = 0 Then
                                    ' A blank Hours value counts as 0.0, and the value is read
                                    ' with a precision argument of 2, so a task with blank hours
                                    ' is left out in this mode.
                                    If OverrideBlank(trafficTask.Item("Hours"), 0.0, "", 2) = 0 Then
                                        'Do not include hours assigned if Truncated Hours is zero and showAssignmentZeroAllocated is false
                                    Else
                                        'include Task because hours are non-zero
                                        tasks.Add(trafficTask)
                                        If roResp.Item("data").Item("trafficBuckets") IsNot Nothing Then
                                            For Each bucket As ASObject In roResp.Item("data").Item("trafficBuckets")
                                                ' Buckets are linked by TaskUserKey and are
                                                ' collected only for tasks that were kept, so
                                                ' buckets of excluded tasks are not returned.
                                                If bucket.Item("TaskUserKey") = trafficTask.Item("TaskUserKey") Then
                                                    bucketTasks.Add(bucket)
                                                End If
                                            Next
                                        End If
                                    End If
                                Else
                                    'show "assigned" tasks with zero days allocated because the checkbox is on.
                                    tasks.Add(trafficTask)
                                    If roResp.Item("data").Item("trafficBuckets") IsNot Nothing Then
                                        For Each bucket As ASObject In roResp.Item("data").Item("trafficBuckets")
                                            If bucket.Item("TaskUserKey") = trafficTask.Item("TaskUserKey") Then
                                                bucketTasks.Add(bucket)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'Separate calendar events
                    If roResp.Item("data").Item("trafficCalendarEvents") IsNot Nothing AndAlso _
                                roResp.Item("data").Item("trafficCalendarEvents").Item("rows") IsNot Nothing Then
                        For Each cal As ASObject In roResp.Item("data").Item("trafficCalendarEvents").Item("rows")
                                If cal.Item("UserKey") = us.Item("UserKey") Then
                                    calEvents.Add(cal)
                                End If
                        Next
                    End If

                    'Separate blockout days
                    If roResp.Item("data").Item("blockoutDays") IsNot Nothing AndAlso roResp.Item("data").Item("blockoutDays").Rows.Count > 0 Then
                        For Each row As DataRow In roResp.Item("data").Item("blockoutDays").Rows
                            ' Rows for this user are kept; rows with UserKey -1 are added for
                            ' every staff member.
                            If row("UserKey") = us.Item("UserKey") Then
                                blockoutDays.Add(getASObjectFromDataRow(row))
                            ElseIf row("UserKey") = -1 Then
                                blockoutDays.Add(getASObjectFromDataRow(row))
                            End If
                        Next
                    End If

                    'Make a list of gridDayCols - the available slots for timings
                    If roResp.Item("data").Item("gridDayCols") IsNot Nothing Then
                        For Each col As ASObject In roResp.Item("data").Item("gridDayCols")
                            ' The column's own dataField entry is set to 0. The same column
                            ' objects go into every staff member's daySlots and into the
                            ' gridDayCols response, so this reset applies to all of them.
                            col.Item(col.Item("dataField")) = 0   'by default
                            daySlots.Add(col) 'the slot availability
                        Next
                    End If

                    'Separate meetings
                    If roResp.Item("data").Item("trafficTime") IsNot Nothing AndAlso roResp.Item("data").Item("trafficTime").Rows.Count > 0 Then
                        For Each row As DataRow In roResp.Item("data").Item("trafficTime").Rows
                            ' Only rows for this staff member's resolved key are converted and
                            ' kept.
                            If row("UserKey") = us.Item("UserKey") Then
                                trafficTime.Add(getASObjectFromDataRow(row))
                            End If
                        Next
                    End If

                    'Put all the data together
                    us.Item("data") = New ASObject
                    us.Item("data").Item("trafficTasks") = tasks
                    us.Item("data").Item("trafficCalendarEvents") = calEvents
                    us.Item("data").Item("blockoutDays") = blockoutDays
                    us.Item("data").Item("trafficBuckets") = bucketTasks
                    us.Item("data").Item("daySlots") = daySlots
                    us.Item("data").Item("trafficTime") = trafficTime
                    ' A blank InvalidSlots value becomes True.
                    us.Item("data").Item("InvalidSlots") = OverrideBlank(roResp.Item("data").Item("InvalidSlots"), True, "")
                    us.Item("UserKey") = uk
                    Dim sess As New AppSession("user", uk)
                    ' Each staff member gets their own "trafficRM" settings, read through a
                    ' session object created for that user.
                    us.Item("data").Item("sessionSettings") = sess.getSettings(uk, "trafficRM")
                Next
            End If
            ' This endTime closes the per-user loop phase reported as debugSUMLoopUsers.
            endTime = Now

            'Bring through grid columns
            If roResp.Item("data").Item("gridCols") IsNot Nothing Then response.Item("gridCols") = roResp.Item("data").Item("gridCols")
            ' The grid definitions from the schedule call are passed through unchanged for the
            ' client layout.
            If roResp.Item("data").Item("gridDayCols") IsNot Nothing Then response.Item("gridDayCols") = roResp.Item("data").Item("gridDayCols")
            If roResp.Item("data").Item("gridDays") IsNot Nothing Then response.Item("gridDays") = roResp.Item("data").Item("gridDays")

            'Timing variables
            response.Item("debugDETSetupSearch") = roResp.Item("debugSetupSearch")
            ' Phase timings from the nested call are exposed under debugDET names next to this
            ' method's debugSUM values.
            response.Item("debugDETInit") = roResp.Item("debugInit")
            response.Item("debugDETSetupSearch") = roResp.Item("debugSetupSearch")
            response.Item("debugDETBlockoutDays") = roResp.Item("debugBlockoutDays")
            response.Item("debugDETMeetings") = roResp.Item("debugMeetings")
            response.Item("debugDETTasks") = roResp.Item("debugTasks")
            response.Item("debugDETTheRest") = roResp.Item("debugTheRest")
            ' This covers the time from after the schedule call to the end of the staff loop.
            response.Item("debugSUMLoopUsers") = (endTime.Ticks - startTime.Ticks) / 10000000

            'Return the updated array
            data.Item("staff") = staff
            ' The staff entries were changed in place, with resolved keys and data items, and go
            ' back to the caller under "staff".
            Return setResponse()

        End Function

        ''' <summary>
        ''' Comparer for sorting items by their EventStart value parsed as a date.
        ''' </summary>
        Private Class DateComparer
            Implements Collections.IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim compareInt As Integer
                Try
                    ' x and y are indexed late-bound by "EventStart". Earlier dates sort first, so
                    ' "1/2" sorts before "1/5".
                    compareInt = DateTime.Parse(x("EventStart")).CompareTo(DateTime.Parse(y("EventStart")))
                Catch ex As Exception
                    ' When either value fails to parse, -1 is returned, placing x before y
                    ' whatever the order of the arguments.
                    compareInt = -1
                End Try
                Return compareInt
            End Function
        End Class

    End Class

End Namespace
